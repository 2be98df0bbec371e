using System.Reflection;
using com.prideren.omne.om;

namespace Runtime.Tests
{
    /// <summary>Tests begin behind the licence check: this sets the runtime's licensed flag.</summary>
    static class Licensed
    {
        public static void Enable()
        {
            typeof(OMPrimal).GetField("PRO_bLicensed", BindingFlags.Static | BindingFlags.NonPublic).SetValue(null, true);
        }
    }
}
