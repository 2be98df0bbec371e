using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{

/// <summary>
/// An abstract type of callback that indicates that
/// an OMOpenCloseCallback type of callback needs to
/// be registered with OMNEVerse for executing device specific
/// tasks upon successful open and/or errors in Reading
/// and/or Writing the Message for sending at the time a
/// device is opened.<br>
/// </summary>
public class OMStdOpenCloseCB : OMStdCB, OMOpenCloseCallback
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public OMStdOpenCloseCB()
    {
        OMsetType (OMTags.OPENCLOSE_CALLBACK);
    }


    /// <summary>
    /// Change the OMOpenCloseCallback method to take
    /// simply take the device name as input parameter.<br>
    /// </summary>
    public virtual  void OMcall (String sDeviceName,
                                Object oContext)
    {

    }
}
}
