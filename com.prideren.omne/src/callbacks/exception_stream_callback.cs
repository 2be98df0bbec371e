using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task to read a message from a device
/// and throw a null pointer exception.<br>
/// </summary>
public class exception_stream_callback : OMStdStreamCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public exception_stream_callback()
    {

    }


    /// <summary>
    /// Change the OMStreamCallback method so that it no longer
    /// takes a reference to OMVerse as input.<br>
    /// </summary>
    public override void OMcall(string sDeviceName, OMMessage oReadMsg,
                               Object oContext)
    {
        OMNM oNm = new OMNM (oReadMsg);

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
