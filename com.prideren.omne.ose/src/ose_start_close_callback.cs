using System;

using om = com.prideren.omne.om;
using oc = com.prideren.omne.omnechannel;
using cb = com.prideren.omne.callbacks;

namespace com.prideren.omne.ose 
{	
	public class ose_start_close_callback : cb.OMStdOpenCloseCB
	{
		/**
          *i Function callback for the start Close operation 
          *i @reqParam sDeviceName device name on the OmneChannel
          *i @reqParam oContext boxed OmneStreamEngine context
          */
		public ose_start_close_callback () : base()
		{
		}


				
		public override void OMcall(string sDeviceName, Object oContext) 
		{
			OmneStreamEngine oVE = (OmneStreamEngine)oContext;
		}
	}

}
