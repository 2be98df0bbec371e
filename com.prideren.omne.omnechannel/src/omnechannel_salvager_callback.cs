using System;
using com.prideren.omne.om;
using com.prideren.omne.omnechannel;
using com.prideren.omne.callbacks;
namespace com.prideren.omne.omnechannel {
public class omnechannel_salvager_callback: OMStdTimerCB{
	  private  static  long BLINK = 1L;
	private  bool PRI_bInit;
	private  bool PRI_bFirstPass;
	public omnechannel_salvager_callback() {
		PRI_bInit = true;
		 PRI_bFirstPass = true;
	}
	public override void  OMcall( string sDeviceName , Object oContext) {
		 OMDeviceInfo oMyDevInfo  =  this.PRO_oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TIMER, false) ;
		 OMDeviceInfo oMyParent  =  this.PRO_oVerse.OMgetDeviceInState(oMyDevInfo.OMgetRelatedDevice(), OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_IO, false) ;
		 OmneChannel oChannel  =  (OmneChannel) oContext ;
		// RECOVERY PIECE
		 if(oChannel.PRO_bExtinguish )
		 {
			// channel has begun closing - abandon recovery!
			oChannel.extinguishTimer( sDeviceName );
			return ;
		 }
		if(!oChannel.PRO_oRcvryTimerSem.OMsignalTimed(1, -1, false  , BLINK )) {
			return ;
		}
		try {
		string sDevice;
		int iDevice;
		lock(oChannel) {
			if(PRI_bInit)
				{
				// re-initialize everything:
				oChannel.PRO_iCurDv = 0;
				oChannel.PRO_sCurTransport = null;
				oChannel.PRO_sCurPhysDv = null;
				oChannel.PRO_bInRecovery = true;
				oChannel.PRO_sRecoveryTimer = sDeviceName;
				oChannel.PRO_bSuspended = false;
				PRI_bInit = false;
				oChannel.PRO_lTpBreakCount++;
				// fire recovery callback:
				oChannel.notifyCaller(oMyParent.OMgetDeviceName(), OmneChannel.EV_IN_RECOVERY, OMConnectionEvent.OM_CONNECTION_BROKEN);
				if(!oChannel.PRO_bInRecovery)
					{
					// recovery has been aborted!
					 return;
					}
				}
				else
				{
				if(oChannel.PRO_sRecoveryTimer == null)
					{
					// callback got fired again!
					oChannel.extinguishTimer(sDeviceName);
					 return;
					}
				if(!oChannel.PRO_bInRecovery)
					{
					oChannel.extinguishTimer(sDeviceName);
					OMMisc.OMlog("Recovery of "  + oChannel.PRO_sChannel  +  " has been abandoned."  );
					 return;
					}
				// if there are no datasources associated with this provider,
				// then informers are in use - we should leave well enough alone
				// and just report the break.
				if(oChannel.PRO_oPhysDvList.Count == 0)
				{
				return ;
				}
				oChannel.PRO_iCurDv++;
				oChannel.PRO_iCurDv %= oChannel.PRO_oPhysDvList.Count;
				}
				iDevice = oChannel.PRO_iCurDv;
				sDevice = oChannel.getTransport(iDevice);
				if(isOpen(sDevice)) {
					oChannel.extinguishTimer(sDeviceName);
					oChannel.PRO_sCurTransport = sDevice;
					oChannel.PRO_sCurPhysDv = oChannel.getPhysicalDevice(iDevice);
					oChannel.PRO_iCurDv = iDevice;
					OMMisc.OMlog("The recovery of "  + oChannel.PRO_sChannel  +  " has been satisfied by the opening of "  + sDevice  +  "."  );
					return ;
				}
				if(iDevice == oChannel.PRO_oPhysDvList.Count - 1) {
					// finished one iteration of recovery.  Now use larger timer.
					if(PRI_bFirstPass) {
						this.resetFreq((OMTimerDeviceInfo) oMyDevInfo, oChannel.PRO_lRecoverFreq, oChannel.PRO_oVerse);
					}
					PRI_bFirstPass = false;
				}
				OMMisc.OMlog("Attempting to recover "  + oChannel.PRO_sChannel  +  " by opening "  + sDevice  +  "."  );
				try {
					oChannel.open(false);
				}
				catch (Exception e) {
					// Eat any exceptions - move to next transport on the list
					return ;
				}
				// check to see if we got the connection.
				if(isOpen(sDevice)) {
					oChannel.extinguishTimer(sDeviceName);
					oChannel.PRO_sCurTransport = sDevice;
					oChannel.PRO_sCurPhysDv = oChannel.getPhysicalDevice(iDevice);
					oChannel.PRO_iCurDv = iDevice;
					OMMisc.OMlog("The recovery of "  + oChannel.PRO_sChannel  +  " has been satisfied by the opening of "  + sDevice  +  "."  );
					return ;
				}
			}
		}
		finally {
			oChannel.PRO_oRcvryTimerSem.OMsignal(0, 1, true);
		}
	}
	private void  resetFreq( OMTimerDeviceInfo oTimerInfo , long lFreq , OMNEVerse oVerse) {
		// store the new frequency in the DeviceInfo structure, so that
		// it is used the next time the timer is set up.
		oTimerInfo.OMsetFrequency(lFreq);
		// change it immediately, if you can
		 if(oTimerInfo.OMgetState( ) != 2) {
			 OMTimerDevice oTimer  =  (OMTimerDevice)  oTimerInfo.OMgetDevice() ;
			if(oTimer != null)
				oTimer.OMsetTimerFreq(lFreq);
		}
	}
	private  bool isOpen( string sDevice) {
		 OMDeviceInfo oData  =  this.PRO_oVerse.OMgetDeviceInState(sDevice, OMTags.DEV_STATE_OPEN, OMTags.DEV_IO, false) ;
		if(oData != null ) {
			return true;
		}
		else {
			return false;
		}
	}
}
} // end namespace com.prideren.omne.omnechannel
