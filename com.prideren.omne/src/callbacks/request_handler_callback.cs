using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{
/// <summary>
/// Stream callback of a device that requests are sent on; keeps the
/// outstanding OMRequests, keyed by request name.<br>
/// </summary>
public class request_handler_callback : OMStdStreamCB
{
    protected internal OMList PRO_oRqList = new OMList();

    /// <summary>
    /// Keeps a request sent to this callback's device.<br>
    /// </summary>
    public virtual void OMaddRequest(OMRequest oRq)
    {
        lock (PRO_oRqList)
        {
            PRO_oRqList.OMadd(oRq.OMgetRequest(), oRq);
        }
    }

    /// <summary>
    /// The outstanding requests (key = request name).<br>
    /// </summary>
    public virtual OMList OMgetRqList()
    {
        return PRO_oRqList;
    }
}
}
