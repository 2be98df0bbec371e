namespace com.prideren.omne.om {
public class OMLogMeters: OMMeters {

	private long PRI_lLogCalls;		// # of calls to OMlog
	private long PRI_lLogNetCalls;	// # of calls to OMlogNet

	public OMLogMeters() {
		PRI_lLogCalls = 0;
		PRI_lLogNetCalls = 0;
	}

   /**
    * Increments the # of Log Calls from Applications.
    * @return none
    */
	public virtual void OMincLogCalls() {
		PRI_lLogCalls++;
	}

   /**
    * Increments the # of LogNet Calls from Applications.
    * @return none
    */
	public virtual void OMincLogNetCalls() {
		PRI_lLogNetCalls++;
	}

	public virtual long OMgetLogCalls() {
		return PRI_lLogCalls;
	}

	public virtual long OMgetLogNetCalls() {
		return PRI_lLogNetCalls;
	}

   /**
    * Called from Application and Client Threads
    * @return none
    */
	override public void OMreset(){
		PRI_lLogCalls = 0;
		PRI_lLogNetCalls = 0;
		base.OMreset();
	}
}

}
