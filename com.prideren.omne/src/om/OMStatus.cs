namespace com.prideren.omne.om
{
/// <summary>
/// <tt>OMStatus</tt> maintains information about a communications device's state, 
/// and provides synchronized access to it.
/// </summary>
/// 
/// <remarks> Device state is essentially whether the device is open, and whether
/// it is enabled for receiving documents over its physical communications channel.</remarks>
public class OMStatus : OMPrimal
{

	/// <summary>
	/// The Device is not open, and no activity is in progress.
	/// Documents will be queued into the others, but not transmitted.
	/// </summary>
	public const int DEVICE_CLOSED = 2;

	/// <summary>
	/// The Device is in the process of being opened.
	/// Documents will be queued into others, but not transmitted on this device yet.
	/// </summary>
	public const int DEVICE_OPEN_IN_PROGRESS = 3;

	/// <summary>
	/// The Device is in the process of finishing opening.
	/// Documents will queue into others, but not transmitted on this device yet.
	/// </summary>
	public const int DEVICE_FINISH_OPEN_IN_PROGRESS = 4;

	/// <summary>
	/// The device is now ready to be transmitted.
	/// </summary>
	public const int DEVICE_OPEN = 5;

	/// <summary>
	/// The Device is in the process of being closed, which means the 
	/// the device is currently transmitting.
	/// </summary>
	public const int DEVICE_START_CLOSE_IN_PROGRESS = 6;

	/// <summary>
	/// The Device is in the process of being shut down, which means the
	/// device is blocked and not transmitting.
	/// </summary>
	public const int DEVICE_CLOSE_IN_PROGRESS = 7;

	/// <summary>
	/// Used for finding a device when its current state doesn't matter.
	/// </summary>
	public const int DEVICE_STATE_ANY = 8;

	/// <summary>
	/// The Rendezvous object to be used to wait until the desired state 
	/// has been achieved.
	/// </summary>
	private OMRendezvous PRI_oBlock;

	/// <summary>
	/// the flag indicating whether the communications device is enabled.
	/// </summary>
	private bool PRI_bEnabled;

	/// <summary>
	/// the flag indicating whether the communications device is locked.
	/// </summary>
	private bool PRI_bLocked;

	/// <summary>
	/// the device's current state.
	/// </summary>
	private int PRI_iState;

	/// <summary>
	/// <tt>OMStatus</tt> creates and initializes a new instance of an OMStatus object.
	/// Initial Device state is <tt>DEVICE_CLOSED</tt>, and device is disabled.
	/// </summary>
	/// 
	/// <remarks>This procedure creates a new instance of an OMStatus object.</remarks>	
	public OMStatus()
	{
		PRI_bLocked = false;
		PRI_bEnabled = false;
		PRI_iState = DEVICE_CLOSED;
		PRI_oBlock = new OMRendezvous();
	}

	/// <summary>
	/// <tt>OMgetState</tt> returns the device state it has recorded, 
	/// <em>not</em> waiting for a state change.
	/// </summary>
	/// 
	/// <returns> The device's current internal state. </returns>
	/// 
	/// <remarks> This procedure returns an int representing the current device state.
	///    Except for a call to OMstopDevice, which does not call this procedure,
	///    all requests that may affect the state are sent to the managers to conduct. 
	///    The managers then invoke OMsetState to complete the request by defining the
	///    new state.
	/// </remarks>
	public virtual int OMgetState()
	{
		int iState;

		lock (this)
		{
			iState = PRI_iState;
		}

		return iState;
	}

	/// <summary>
	/// <tt>OMsetState</tt> sets the Device's state, but does <em>not</em>
	/// block waiting for the change to occur.
	/// </summary>
	/// 
	/// <param name="iState">
	///    The desired state. Accepted values are: 
	///     <tt>DEVICE_OPEN_IN_PROGRESS</tt>, 
	///     <tt>DEVICE_OPEN</tt>, 
	///     <tt>DEVICE_START_CLOSE_IN_PROGRESS</tt>, 
	///     <tt>DEVICE_CLOSE_IN_PROGRESS</tt>, and
	///     <tt>DEVICE_CLOSED</tt>
	/// </param>
	///     
	/// <remarks> When an open or close request is "Requested" of the OmneVerse machine, by which
	/// access to this procedure is obtained, the OmneVerse's Managers actually progress through
	/// the requested state change. Once a state change has occured, the manager invokes this
	/// procedure to reset the device's state as a record of the change. </remarks>
	public virtual void OMsetState(int iState)
	{
		lock (this)
		{
			PRI_iState = iState;
		}
	}

	/// <summary>
	/// <tt>OMlock</tt> locks a device, or blocks waiting for it to become
	/// available (unlocked), depending on the device's current status with respect to locking.
	/// </summary>
	/// 
	/// <returns> True if successful, False if device is already locked
	///     </returns>
	///
	/// <remarks>If the device is already locked, this procedure returns false. Otherwise,
	/// the status of the command is returned as "True". </remarks>
	public virtual bool OMlock()
	{
		PRI_oBlock.OMsignal(0, 0, false);  // send reset signal

		lock (this)
		{
			if (PRI_bLocked)
				return false;

			PRI_oBlock.OMset(-1);    // Wait for rendezvous

			PRI_bLocked = true;
			return true;
		}
	}

	/// <summary>
	/// <tt>OMunlock</tt> releases a lock on a device.
	/// </summary>
	/// 
	/// <remarks> Removes the locked status of the device. If there are other threads waiting on this
	/// device, they are released.</remarks>
	/// <returns> True if device was locked, false if not. </returns>
	public virtual bool OMunlock()
	{
		lock (this)
		{
			if (!PRI_bLocked)
				return false;

			PRI_oBlock.OMsignal(-1, 1, true);   // Release device
			PRI_bLocked = false;
			return true;
		}
	}

	/// <summary>
	/// <tt>OMisEnabled</tt> determines whether the device is enabled.
	/// </summary>
	/// 
	/// <returns> True means enabled, False means disabled </returns>
	/// 
	/// <remarks> The device is either enabled or disabled. If it is disabled, putDocs on this
	/// device will not proceed.</remarks>
	public virtual bool OMisEnabled()
	{
		bool bEnabled;

		lock (this)
		{
			bEnabled = PRI_bEnabled;
		}

		return bEnabled;
	}

	/// <summary>
	/// <tt>OMsetEnable</tt> enables a infrastructure OMEmitDevice.
	/// </summary>
	/// 
	/// <remarks> OMsetEnable is not semantically grouped with OMsetDisable, although
	/// logically it is. OMsetEnable only occurs by the OMController explicitily invoking OMEmitDevice.putDocs
	/// where the device is enabled. Users simply can not enable a device, while they can
	/// force it to become disabled via OMsetDisable, which instigates a state change from open to
	/// close and a state change to disabled. </remarks>
	public virtual void OMsetEnable()
	{
		lock (this)
		{
			PRI_bEnabled = true;
		}
	}

	/// <summary> 
	/// <tt>OMsetDisable</tt> disables the infrastructure OMEmitDevice.
	/// </summary>
	/// 
	/// <remarks> OMsetDisable and OMsetEnable are not semantically grouped, as OMsetDisable
	/// is accessible to the system/user while OMsetEnable is not. OMsetDisable forces
	/// state changes from open to close and sets the device to disabled. </remarks>
	public virtual void OMsetDisable()
	{
		lock (this)
		{
			PRI_bEnabled = false;
		}
	}

}; // end of OMStatus class implementation
}
