/*
 * Holds the settings of a connector device (its physical name, broadcast flag and protocol number)
 * on top of the shared device record, plus a link to the live OMConnectorDevice. Every constructor
 * passes CONNECTOR_DEVICE, with null group and category, to the base. OMConnectorDevice.doOpen
 * attaches itself through OMsetDevice and doClose detaches it, so the base's enable, disable,
 * close and enabled checks reach a device only in between.
 */
using System;

namespace com.prideren.omne.om
{
	public class OMConnectorInfo : OMDeviceInfo
	{
		protected internal OMConnectorDevice	PRO_oDevice;
		protected internal bool		PRO_bBroadcast;
		protected internal int		PRO_iProtocol;

		/// <summary>
		/// The protocol is stored here without a check, unlike the OMConnectorDevice constructor,
		/// which accepts only 17 or 18.
		/// </summary>
		protected internal OMConnectorInfo( String sDeviceName, 
			String sPhysicalDevice, String sRelatedDevice,
			bool bBroadcast, OMConnectorCallback oCallback,
			OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose,
			Object oContext, OMNotifier oController, int iProtocol ) : 
		base( sDeviceName, null, sRelatedDevice, null,
			OMDeviceInfo.CONNECTOR_DEVICE, oCallback,
			oFinishOpen, oStartClose, oContext, oController )	// null:sGroupName, sCategory
		{
			OMsetPhysicalName( sPhysicalDevice );
			PRO_bBroadcast = bBroadcast;
			PRO_iProtocol = iProtocol;
		}

		protected internal OMConnectorInfo( String sDeviceName, 
			String sPhysicalDevice, String sRelatedDevice,
			bool bBroadcast, OMConnectorCallback oCallback,
			OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose,
			Object oContext, OMNotifier oController ) : 
		base( sDeviceName, null, sRelatedDevice, null,
			OMDeviceInfo.CONNECTOR_DEVICE, oCallback, 
			oFinishOpen, oStartClose, oContext, oController )	// null:sGroupName, sCategory
		{
			OMsetPhysicalName( sPhysicalDevice );
			PRO_bBroadcast = bBroadcast;
			// When no protocol is given, both shorter constructors default to 17.
			PRO_iProtocol = 17;
		}

		protected internal OMConnectorInfo( String sDeviceName, 
			String sPhysicalDevice, String sRelatedDevice,
			bool bBroadcast, OMConnectorCallback oCallback,
			OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose,
			Object oContext ) : 
		base( sDeviceName, null, sRelatedDevice, null,
			OMDeviceInfo.CONNECTOR_DEVICE, oCallback, 
			oFinishOpen, oStartClose, oContext, null )	// null:oController, sGroupName, sCategory
		{
			OMsetPhysicalName( sPhysicalDevice );
			PRO_bBroadcast = bBroadcast;
			PRO_iProtocol = 17;
		}

		// Getter/Setter
		public virtual void OMsetBroadcastFlag()
		{
			PRO_bBroadcast = true;
		}
		public virtual void OMclearBroadcastFlag()
		{
			PRO_bBroadcast = false;
		}
		public virtual bool OMgetBroadcastFlag() 
		{ 
			return PRO_bBroadcast;
		}
		public virtual void OMsetDevice( OMConnectorDevice oDevice )
		{
			PRO_oDevice = oDevice;
		}
		/// <summary>
		/// Overrides the base, which returns null. A null result here makes OMisDeviceEnabled
		/// return false and makes OMcloseDevice, OMenableDevice and OMdisableDevice throw
		/// NO_HANDLE_ERROR.
		/// </summary>
		public override OMDevice OMgetDevice()
		{
			return PRO_oDevice;
		}

		public virtual int OMgetProtocol()
		{
			return PRO_iProtocol;
		}
	
		public override void OMclear()
		{
			OMsetDevice( null );
			base.OMclear();
		}
	}	// class OMConnectorInfo
}	// namespace com.prideren.omne.om
