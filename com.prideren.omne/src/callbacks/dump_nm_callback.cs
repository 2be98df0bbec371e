using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// Schedule a task to dump a nm read from a device.<br>
/// </summary>
public class dump_nm_callback : OMStdNmCB
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public dump_nm_callback()
    {

    }


    /// <summary>
    /// Change the OMNmCallback method to no longer require
    /// a reference to the OMVerse.<br>
    /// </summary>
    public override void OMcall(String sDeviceName, OMNM oReadNm,
                               Object oContext)
    {
        oReadNm.OMdump();
    }
}

}
