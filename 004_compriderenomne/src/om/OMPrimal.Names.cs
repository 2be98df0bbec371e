using System;

namespace com.prideren.omne.om
{
public partial class OMPrimal
{
}
}
