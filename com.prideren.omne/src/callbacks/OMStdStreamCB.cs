using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{


/// <summary>
/// Schedule a task to read a message from a device.<br>
/// </summary>
public class OMStdStreamCB : OMStdCB, OMStreamCallback
{
    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public OMStdStreamCB()
    {
        OMsetType (OMTags.STREAM_CALLBACK);
    }


    /// <summary>
    /// Called whenever a message is received; does nothing
    /// by default.<br>
    /// </summary>
        public virtual void OMcall(string sDeviceName, OMMessage oMsg,
                                   Object oContext){}
}
}
