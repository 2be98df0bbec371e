using System;

namespace com.prideren.omne.om
{
internal class LicTimer
{
}
}
