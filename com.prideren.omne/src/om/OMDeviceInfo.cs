/*
 * Keeps the record shared between a device and the code that configures it: names, callbacks,
 * context, controller, status, meters, open and close counts, recovery flags and a requesting
 * thread's hash code. State, most recovery flags and the handler are read and written under
 * lock(this), while the other accessors take no lock. OMlockState and OMunlockState go through a
 * separate rendezvous rather than the object's monitor. OMgetDevice returns null here, so the
 * device operations only act through a subclass that overrides it.
 */
using System;
using System.Threading;

namespace com.prideren.omne.om
{
	public class OMDeviceInfo : OMPrimal
	{
		/// <summary>
		/// Values for PRO_iType; OMConnectorInfo, for instance, passes CONNECTOR_DEVICE.
		/// </summary>
		public const int TIMER_DEVICE		= 1;
		public const int IO_DEVICE		= 2;
		public const int CONNECTOR_DEVICE	= 3;
		public const int QUEUE_DEVICE		= 4;
		public const int EXT_DEVICE		= 5;
		public const int ANY_DEVICE		= 6;

		protected internal int			PRO_iType;
		protected internal String			PRO_sDeviceName;
		protected internal String			PRO_sGroupName;
		protected internal String			PRO_sPhysicalName;
		protected internal String			PRO_sAka;
		protected internal String			PRO_sCategory;
		protected internal String			PRO_sRelatedDevice;
		protected internal OMCallback		PRO_oCallback;
		protected internal OMOpenCloseCallback	PRO_oFinishOpen;
		protected internal OMOpenCloseCallback	PRO_oStartClose;
		/// <summary>
		/// The end notifier and the salvager name are only stored and returned by this class, and
		/// nothing here calls them.
		/// </summary>
		protected internal OMOpenCloseCallback	PRO_oEndNotifier;
		protected internal String			PRO_sSalvager;
		protected internal OMNotifier		PRO_oController;
		protected internal OMStatus		PRO_oStatus;
		protected internal OMDeviceMeters	PRO_oDeviceMeters;
		protected internal Object			PRO_oContext;		// user information
		/// <summary>
		/// There are three separate recovery flags. PRO_bRecoveryFlag and PRO_bRecovery start false
		/// and are accessed under lock, while PRO_bEnableRecoveryFlag starts true and is set and
		/// read without a lock.
		/// </summary>
		protected internal bool			PRO_bRecoveryFlag;
		protected internal bool			PRO_bEnableRecoveryFlag;

		/// <summary>
		/// These counts only ever go up, without a lock. In OMConnectorDevice a failing finish-open
		/// callback throws before the open count moves, but close counts even when start-close
		/// fails, so one failed open followed by one close leaves 0 and 1.
		/// </summary>
		protected internal long			PRO_lOpenCount;
		protected internal long			PRO_lCloseCount;

		// Handler who requested Open
		protected internal int			PRO_iHandler;

		/// <summary>
		/// Created with 1 in the constructor and used only by OMlockState and OMunlockState.
		/// </summary>
		protected internal OMRendezvous		PRO_oSyncer;

		// State Recovery : false - disable, true - enable
		protected internal bool			PRO_bRecovery = false;

		protected internal OMDeviceInfo( String sDeviceName, String sGroupName, 
			String sRelatedDevice, String sCategory, int iType, OMCallback oCallback,
			OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose, Object oContext,
			OMNotifier oController)
		{
			// Only the device name is required; every other argument may be null and is stored as
			// given.
			if( sDeviceName == null )
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMDeviceInfo");

			// pre-constructed info
			PRO_iType = iType;
			PRO_sDeviceName = sDeviceName;
			PRO_sGroupName = sGroupName; 
			PRO_sRelatedDevice = sRelatedDevice;
			PRO_sCategory = sCategory;
			// post-constructed info
			PRO_sAka = "";
			// Each record gets a fresh status. OMsetStatus may later swap in the device's own
			// status object, as OMConnectorDevice.doOpen does, after which state changes go to
			// that shared object.
			PRO_oStatus = new OMStatus(); 
			PRO_bRecoveryFlag = false; 
			PRO_bEnableRecoveryFlag = true;
			PRO_oDeviceMeters = null;

			PRO_iHandler = 0;
			PRO_oSyncer = new OMRendezvous(1);

			OMsetCallback(oCallback);
			OMsetFinishOpen(oFinishOpen);
			OMsetStartClose(oStartClose);
			OMsetContext(oContext);
			OMsetController(oController);
		}

		public virtual void OMincOpenCount()
		{
			PRO_lOpenCount++;
		}
		public virtual void OMincCloseCount()
		{
			PRO_lCloseCount++;
		}

		public virtual long OMgetOpenCount()
		{
			return PRO_lOpenCount;
		}
		public virtual long OMgetCloseCount()
		{
			return PRO_lCloseCount;
		}

		// Getter/Setter
		public virtual int OMgetType()
		{
			return PRO_iType;
		}
		public virtual String OMgetDeviceName()
		{
			return PRO_sDeviceName;
		}
		public virtual String OMgetRelatedDevice()
		{
			return PRO_sRelatedDevice;
		}
		public virtual OMCallback OMgetCallback()
		{
			return PRO_oCallback;
		}
		public virtual OMOpenCloseCallback OMgetFinishOpen()
		{
			return PRO_oFinishOpen;
		}
		public virtual OMOpenCloseCallback OMgetStartClose()
		{
			return PRO_oStartClose;
		}
		public virtual String OMgetSalvager()
		{
			return PRO_sSalvager;
		}
		public virtual OMOpenCloseCallback OMgetEndNotifier()
		{
			return PRO_oEndNotifier;
		}
		public virtual void OMsetCallback( OMCallback oCallback )
		{
			PRO_oCallback = oCallback;
		}
		public virtual void OMsetFinishOpen( OMOpenCloseCallback oCallback )
		{
			PRO_oFinishOpen = oCallback;
		}
		public virtual void OMsetStartClose( OMOpenCloseCallback oCallback )
		{
			PRO_oStartClose = oCallback;
		}
		public virtual void OMsetSalvager( String sCallback )
		{
			PRO_sSalvager = sCallback;
		}
		public virtual void OMsetEndNotifier( OMOpenCloseCallback oCallback )
		{
			PRO_oEndNotifier = oCallback;
		}
		public virtual void OMsetRelatedDevice( String sRelatedDevice )
		{
			PRO_sRelatedDevice = sRelatedDevice;
		}
		public virtual Object OMgetContext()
		{
			return PRO_oContext;
		}
		public virtual void OMsetContext( Object oContext )
		{
			PRO_oContext = oContext;
		}
		public virtual OMNotifier OMgetController()
		{
			return PRO_oController;
		}
		public virtual void OMsetController( OMNotifier oController )
		{
			PRO_oController = oController;
		}
		public virtual void OMsetEnableRecovery()
		{
			PRO_bEnableRecoveryFlag = true;
		}
		public virtual void OMclearEnableRecovery()
		{
			PRO_bEnableRecoveryFlag = false;
		}
		public virtual bool  OMgetEnableRecovery()
		{
			return PRO_bEnableRecoveryFlag;
		}
		public virtual void OMsetPhysicalName( String sName )
		{
			PRO_sPhysicalName = sName;
		}
		public virtual String OMgetPhysicalName()
		{
			return PRO_sPhysicalName;
		}
		public virtual void OMsetAka( String sAka )
		{
			PRO_sAka = sAka;
		}
		public virtual String OMgetAka()
		{
			return PRO_sAka;
		}
		public virtual void OMsetGroupName( String sGroupName )
		{
			PRO_sGroupName = sGroupName;
		}
		public virtual String OMgetGroupName()
		{
			return PRO_sGroupName;
		}
		public virtual void OMsetCategory( String sCategory )
		{
			PRO_sCategory = sCategory;
		}
		public virtual String OMgetCategory()
		{
			return PRO_sCategory;
		}
		public virtual OMDeviceMeters OMgetDeviceMeters()
		{
			return PRO_oDeviceMeters;
		}
		public virtual void OMsetDeviceMeters( OMDeviceMeters oMeters )
		{
			PRO_oDeviceMeters = oMeters;
		}
  
		/// <summary>
		/// The lock covers the null check and the call together; the status can be null only after
		/// OMsetStatus(null).
		/// </summary>
		public virtual void OMsetState( int iState )
		{
			lock( this )
			{
				if( PRO_oStatus == null )
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMsetState");

				PRO_oStatus.OMsetState( iState );
			}
		}

		public virtual int OMgetState()
		{
			lock( this )
			{
				if( PRO_oStatus == null )
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMgetState");

				return PRO_oStatus.OMgetState();
			}
		}

		public virtual bool OMgetEnableStateRcvry()
		{
			lock( this )
			{
				return PRO_bRecovery;
			}
		}

		public virtual void OMsetEnableStateRcvry( bool bFlag )
		{
			lock( this )
			{
				if( bFlag )
					PRO_bRecovery = true;
				else
					PRO_bRecovery = false;
			}
		}

		public virtual void OMsetRecoveryFlag()
		{
			lock( this )
			{
				PRO_bRecoveryFlag = true;
			}
		}
		public virtual void OMclearRecoveryFlag()
		{
			lock( this )
			{
				PRO_bRecoveryFlag = false;
			}
		}
		public virtual bool OMgetRecoveryFlag()
		{
			lock( this )
			{
				return PRO_bRecoveryFlag;
			}
		}

		public virtual void OMlockState()
		{
			// Waits on the syncer for at most OMMisc.OMgetSynchTimeOut(), and throws SYNCH_ERROR
			// when that timed call returns false.
			if( ! PRO_oSyncer.OMsignalTimed( 1, 
				-1, false, OMMisc.OMgetSynchTimeOut() ) )
			{
				throw OMErrors.OMcreate( OMErrors.SYNCH_ERROR, this, "OMlockState" );
			}
		}

		public virtual void OMunlockState()
		{
			// Unlike OMlockState, this signal has no timeout and no failure check.
			PRO_oSyncer.OMsignal( 0, 
				1, true );
		}

		/// <summary>
		/// Stores a thread hash code; it starts at 0 and is compared by OMisHandler.
		/// </summary>
		public virtual void OMsetHandler( int iHashCode )
		{
			lock( this )
			{
				PRO_iHandler = iHashCode;
			}
		}

		// if someone requested an action for him/herself, return true
		public virtual bool OMisHandler()
		{
			bool		bRet;

			lock( this )
			{
				// A thread that stored its own Thread.CurrentThread.GetHashCode() through
				// OMsetHandler gets true here, and any thread with a different hash code gets
				// false.
				int currentHashCode = Thread.CurrentThread.GetHashCode();

				if (currentHashCode == PRO_iHandler)
					bRet = true;
				else
					bRet = false;
			}

			return bRet;
		}

		public virtual OMDevice OMgetDevice()
		{
			return null;
		}

		/// <summary>
		/// Returns false when no device is attached, which is always the case in this base class.
		/// Otherwise it mirrors the device's own status rather than this record's.
		/// </summary>
		public virtual bool OMisDeviceEnabled()
		{
			OMDevice			oDevice;

			oDevice = OMgetDevice();

			if( oDevice == null )
				return false;

			if( oDevice.OMgetStatus().OMisEnabled() )
				return true;

			return false;
		}

		/// <summary>
		/// Throws NO_HANDLE_ERROR instead of doing nothing when no device is attached; the enable
		/// and disable methods below follow the same rule.
		/// </summary>
		public virtual void OMcloseDevice()
		{
			OMDevice		oDevice = OMgetDevice();

			if( oDevice == null )
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMcloseDevice");

			oDevice.OMclose();
		}

		public virtual void OMenableDevice()
		{
			OMDevice		oDevice = OMgetDevice();

			if( oDevice == null )
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMenableDevice");

			oDevice.OMenable();
		}

		public virtual void OMdisableDevice()
		{
			OMDevice		oDevice = OMgetDevice();

			if( oDevice == null )
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMdisableDevice");

			oDevice.OMdisable();
		}

		public virtual OMStatus OMgetStatus()
		{
			return PRO_oStatus;
		}

		public virtual void OMsetStatus( OMStatus oStatus )
		{
			PRO_oStatus = oStatus;
		}

		/// <summary>
		/// Drops the meters and replaces the status with a new one, so a status object that was
		/// shared with a device is no longer seen through this record.
		/// </summary>
		public virtual void OMclear()
		{
			OMsetDeviceMeters(null);
			OMsetStatus( new OMStatus() );
		}
	}	// class OMDeviceInfo
}	// namespace com.prideren.omne.om
