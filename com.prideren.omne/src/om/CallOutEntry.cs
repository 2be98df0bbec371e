using System;

namespace com.prideren.omne.om
{
    /// <summary>
    /// One scheduled callout of OMCallOut: the object to notify, its context,
    /// the absolute wake time (ms) and whether it is handled on its own thread.
    /// </summary>
    public class CallOutEntry
    {
        private long PRI_lWakeTime;
        private object PRI_oObject;
        private object PRI_oContext;
        private bool PRI_bAsync;

        public CallOutEntry(long lWakeTime, object oObj, object oContext, bool bAsync)
        {
            PRI_lWakeTime = lWakeTime;
            PRI_oObject = oObj;
            PRI_oContext = oContext;
            PRI_bAsync = bAsync;
        }

        public long WakeTime
        {
            get { return PRI_lWakeTime; }
        }

        public object Object
        {
            get { return PRI_oObject; }
        }

        public object Context
        {
            get { return PRI_oContext; }
        }

        /// <summary>true when the entry is to be handled asynchronously.</summary>
        public bool handleAsync()
        {
            return PRI_bAsync;
        }
    }
}
