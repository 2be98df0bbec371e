using System;

namespace com.prideren.omne.om
{
    /// <summary>The licence check's HTTP proxy helper (License.cs): OMHttp's proxy part.</summary>
    internal class PrivHttp : OMHttp
    {
    }
}
