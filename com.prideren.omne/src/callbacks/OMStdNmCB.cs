using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{


/// <summary>
/// An abstract type of callback that indicates that an OMNmCallback type of
/// callback needs to be registered with OMNEVerse for
/// executing device specific tasks way ahead of the
/// device's RECEIVEORBLOCK state.<br>
/// </summary>
public class OMStdNmCB : OMStdCB, OMNmCallback
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public OMStdNmCB()
    {
        OMsetType (OMTags.NM_CALLBACK);
    }

    /// <summary>
    /// Change the OMNmCallback method to no longer require
    /// a reference to the OMVerse.<br>
    /// </summary>
    public virtual void OMcall(String sDeviceName, OMNM oReadNm,
                               Object oContext)
    {
    }
}
}
