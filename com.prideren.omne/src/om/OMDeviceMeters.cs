using System;

namespace com.prideren.omne.om
{
	public class OMDeviceMeters :OMMeters
	{
		protected internal long		PRO_lSrvcCount = 0;
		protected internal long		PRO_lUnsrvcCount = 0;

		public OMDeviceMeters()
		{
			initOMDeviceMeters();
		}

		public OMDeviceMeters( OMDeviceMeters oMeters )
		{
			DateTime	tTime = DateTime.Now;

			// update time in the end
			tTime = oMeters.OMgetCreationTime();

			// system related variables
			PRO_lSrvcCount = oMeters.OMgetSrvcCount();
			PRO_lUnsrvcCount = oMeters.OMgetUnsrvcCount();

			PRO_oCreationTime =  tTime;
		}

		// Getter/Setter
		// use value semantics
		public virtual long OMgetSrvcCount()
		{
			return PRO_lSrvcCount;
		}
		public virtual void OMincSrvcCount()
		{
			PRO_lSrvcCount++;
		}
		public virtual long OMgetUnsrvcCount()
		{
			return PRO_lUnsrvcCount;
		}
		public virtual void OMincUnsrvcCount()
		{
			PRO_lUnsrvcCount++;
		}

		public override void OMreset()
		{
			// system related variables
			PRO_lSrvcCount = 0;
			PRO_lUnsrvcCount = 0;

			base.OMreset();
		}

		// Internal methods
		protected internal virtual void initOMDeviceMeters()
		{
			// system related variables
			PRO_lSrvcCount = 0;
			PRO_lUnsrvcCount = 0;
		}

	}	// class OMDeviceMeters
}	// namespace com.prideren.omne.om
