namespace com.prideren.omne.om
{
	/// <summary> The OMQueueDeviceInfo class represents information that the OMNE
	/// classes use to control and manage an OMNE Queue Device created
	/// when the OMopenQueue method is called.
	/// </summary>
	/// <seealso cref="com.prideren.omne.om.OMQueueDevice">
	/// </seealso>
	public class OMQueueDeviceInfo:OMDeviceInfo
	{
		/// <summary> PRO_oDevice<p>
		/// Reference to the OMNE Queue Device.<p>
		/// </summary>
		protected internal OMQueueDevice PRO_oDevice;

		protected internal OMQueueDeviceInfo(string sDeviceName, string sRelatedDevice, OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose, System.Object oContext, OMNotifier oController):base(sDeviceName, null, sRelatedDevice, null, 4, oCallback, oFinishOpen, oStartClose, oContext, oController)
		{
		}

		public virtual void  OMsetDevice(OMQueueDevice oDevice)
		{
			PRO_oDevice = oDevice;
		}

		public override OMDevice OMgetDevice()
		{
			return PRO_oDevice;
		}

		/// <summary> Retrieves the queue meters of the open device.
		/// </summary>
		/// <returns> the queue meters; NULL while the device is not open.
		/// </returns>
		public virtual OMQueueMeters OMgetQueueMeters()
		{
			return (OMQueueMeters) OMgetDeviceMeters();
		}

		public override void  OMclear()
		{
			OMsetDevice(null);
			base.OMclear();
		}
	}
}
