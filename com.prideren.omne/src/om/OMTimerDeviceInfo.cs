namespace com.prideren.omne.om
{
	/// <summary> The OMTimerDeviceInfo class represents information that the OMNE
	/// classes use to control and manage an OMNE Timer Device created
	/// by the OMNE device subsystem when a the OMopen method is called.
	/// <p>Methods are provided to facilitate the management of
	/// information for devices of this type by
	/// derived classes.
	/// 
	/// 
	/// </summary>
	/// <seealso cref="com.prideren.omne.om.OMTimerDevice">
	/// </seealso>
	/// <seealso cref="com.prideren.omne.om.OMDeviceInfo">
	/// </seealso>
	
	public class OMTimerDeviceInfo:OMDeviceInfo
	{
		/// <summary> PRO_lFrequency<p>
		/// Frequency for the device.<p>
		/// </summary>
		protected internal long PRO_lFrequency;
		
		/// <summary> PRO_oDevice<p>
		/// Reference to the OMNE Timer Device.<p>
		/// </summary>
		protected internal OMTimerDevice PRO_oDevice;
		
        
		
		protected internal OMTimerDeviceInfo(string sDeviceName, string sRelatedDevice, long lFrequency, OMTimerCallback oCallback, OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose, System.Object oContext):this(sDeviceName, sRelatedDevice, lFrequency, oCallback, oFinishOpen, oStartClose, oContext, null)
		{
		}
        /// <summary> Constructs information ('info') for an OMNE device.<p>
		/// The IN and OUT parameters are initialized and
		/// the state is found in PRE_DEFINED.
		/// </summary>
		protected internal OMTimerDeviceInfo(string sDeviceName, string sRelatedDevice, long lFrequency, OMTimerCallback oCallback, OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose, System.Object oContext, OMNotifier oController):base(sDeviceName, null, sRelatedDevice, null, 1, oCallback, oFinishOpen, oStartClose, oContext, oController)
		{
			OMsetFrequency(lFrequency);
		}
		/// <summary> Sets device information.<p>
		/// Primarily a service to subclasses.
		/// 
		/// </summary>
		/// <param name="oDevice">reference to the OMNE device.
		/// 
		/// </param>
		public virtual void  OMsetDevice(OMTimerDevice oDevice)
		{
			PRO_oDevice = oDevice;
		}
		/// <summary> Retrieves the I/O delegate instance for this device instance.
		/// 
		/// </summary>
		/// <returns> reference to the OMNE timer device for this device info;
		/// NULL if none was defined.
		/// </returns>
		public override OMDevice OMgetDevice()
		{
			return PRO_oDevice;
		}
		/// <summary> Retrieves the device frequency.
		/// 
		/// </summary>
		/// <returns> device frequency.
		/// </returns>
		public virtual long OMgetFrequency()
		{
			return PRO_lFrequency;
		}
		/// <summary> Sets device frequency.<p>
		/// 
		/// </summary>
		/// <param name="lFrequency">specifies the device frequency.
		/// 
		/// </param>
		public virtual void  OMsetFrequency(long lFrequency)
		{
			if (lFrequency <= 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMsetFrequency");
			}
			PRO_lFrequency = lFrequency;
		}
		/// <summary> Clears all device information.<p>
		/// For OMClear()'s subclass.<p>
		/// Re-Initializes the information and leaves the state at PRE_DEFINED.
		/// </summary>
		public override void  OMclear()
		{
			OMsetDevice(null);
			base.OMclear();
		}
	}
}
