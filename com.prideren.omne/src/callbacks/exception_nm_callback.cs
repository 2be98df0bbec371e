using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task to read a rtd and throws a
/// null pointer exception.<br>
/// </summary>
public class exception_nm_callback : OMStdNmCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public exception_nm_callback()
    {

    }


    /// <summary>
    /// Change the OMNmCallback method to not have to
    /// take a reference to the OMVerse object.<br>
    /// </summary>
    public override void OMcall(String sDeviceName, OMNM oNm,
                               Object oContext)
    {
        bool bNextMsg = oNm.OMfirst();
        while (bNextMsg)
        {
            if (oNm.OMgetFieldCount(OMTags.OM_CLS_INDEX) > 0)
            {
                string s = oNm.OMgetDataString (OMTags.OM_CLS_INDEX, 0);
                if (s != null && s.CompareTo ("kill") == 0)
                {
                    Console.Out.WriteLine(System.Threading.Thread.CurrentThread +
                                          "  throwing null pointer exception");
                    throw new System.NullReferenceException();
                }
            }
            bNextMsg = oNm.OMnext();
        }
    }
}
}
