namespace com.prideren.omne.om
{
	public class OMConnectorMeters : OMDeviceMeters
	{
		// system related variables
		private OMAddress		PRI_oLocalAddress = null;

		public OMConnectorMeters()
		{
			initOMConnectorMeters();
		}

		public OMConnectorMeters( OMConnectorMeters oMeters ) : 
		base(oMeters)
		{
			// system related variables
			PRI_oLocalAddress = new OMAddress( oMeters.OMgetLocalAddress() );
		}

		// Getter/Setter
		// use value semantics
		public virtual void OMsetLocalAddress( OMAddress oAddr )
		{
			PRI_oLocalAddress = oAddr;
		}
		public virtual OMAddress OMgetLocalAddress()
		{
			return PRI_oLocalAddress;
		}

		// Internal methods
		protected internal virtual void initOMConnectorMeters()
		{
			// system related variables
			// The only member variables in this class that are not inherited
			PRI_oLocalAddress = null;
		}

	}	// class OMConnectorMeters
}	// namespace com.prideren.omne.om
