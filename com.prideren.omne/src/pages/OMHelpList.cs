using System;

using com.prideren.omne.om;
using com.prideren.omne.callbacks;

// The pages OMNEVerse.setHelpList registers that have no file of their
// own, one class per page name, and the base of those that set or clear
// one name of a device.
namespace com.prideren.omne.pages
{
	/// <summary>
	/// Base of the pages that set or clear one name of a device
	/// (the device named in the request, else the current one) and,
	/// in english, confirm it: "The NAME for DEVICE has been set to VALUE."
	/// (or "has been unset.")<br>
	/// </summary>
	public abstract class OMDeviceNamePage : OMPage
	{
		protected internal abstract void setName(OMDeviceInfo oDvInfo, String sValue);

		protected internal virtual void runPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang, String sName, String sValue)
		{
			String		sDeviceName = getOptParam(oReadNM, DI_DEVICE_NAME);
			OMDeviceInfo	oDvInfo = null;
			OMNM		oSndNM = null;

			if (sDeviceName.Length == 0)
			{
				sDeviceName = sCurDevice;
			}
			if ((oDvInfo = oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, GetType().Name);
			}
			setName(oDvInfo, sValue);

			if (sLang.CompareTo("english") == 0)
			{
				oSndNM = new OMNM();
				oSndNM.OMaddData(DI_MSG, "The " + sName + " for " + sDeviceName
				+ (sValue.Length == 0 ? " has been unset" : " has been set to " + sValue) + ".\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}
		}
	}

	/// <summary>Sets the group name of a device.</summary>
	public class set_group_name : OMDeviceNamePage
	{
		public set_group_name()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data] MNM_GROUP_NAME 1 data\n");
		}

		protected internal override void setName(OMDeviceInfo oDvInfo, String sValue)
		{
			oDvInfo.OMsetGroupName(sValue);
		}

		public override void OMrunPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			runPage(oVerse, sCurDevice, oReadNM, oWriteMsg, sLang, "group name", getParam(oReadNM, OMFieldIds.MNM_GROUP_NAME));
		}
	}

	/// <summary>Clears the group name of a device.</summary>
	public class unset_group_name : set_group_name
	{
		public unset_group_name()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data]\n");
		}

		public override void OMrunPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			runPage(oVerse, sCurDevice, oReadNM, oWriteMsg, sLang, "group name", "");
		}
	}

	/// <summary>Clears the aka of a device (twin of set_device_aka).</summary>
	public class unset_device_aka : OMDeviceNamePage
	{
		public unset_device_aka()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data]\n");
		}

		protected internal override void setName(OMDeviceInfo oDvInfo, String sValue)
		{
			oDvInfo.OMsetAka(sValue);
		}

		public override void OMrunPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			runPage(oVerse, sCurDevice, oReadNM, oWriteMsg, sLang, "aka", "");
		}
	}

	/// <summary>Clears the category of a device (twin of set_device_category).</summary>
	public class unset_device_category : OMDeviceNamePage
	{
		public unset_device_category()
		{
			OMsetHelp("[MNM_DEVICE_NAME 1 data]\n");
		}

		protected internal override void setName(OMDeviceInfo oDvInfo, String sValue)
		{
			oDvInfo.OMsetCategory(sValue);
		}

		public override void OMrunPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			runPage(oVerse, sCurDevice, oReadNM, oWriteMsg, sLang, "category", "");
		}
	}

	/// <summary>Clears the related device name of a device (twin of set_device_related_name).</summary>
	public class unset_device_related_name : OMPage
	{
		public unset_device_related_name()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data\n");
		}

		public override void OMrunPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			OMDeviceInfo oDvInfo = oVerse.OMgetDeviceInState(getParam(oReadNM, DI_DEVICE_NAME), OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

			if (oDvInfo == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, "unset_device_related_name");
			}
			oDvInfo.OMsetRelatedDevice("");
		}
	}

	/// <summary>
	/// Drops the page encyclopaedia a device references (twin of
	/// set_device_enc).<br>
	/// </summary>
	public class unset_device_enc : OMPage
	{
		public unset_device_enc()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data\n");
		}

		public override void OMrunPage(OMNEVerse oVerse, String sCurDevice,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			String		sDeviceName = getParam(oReadNM, DI_DEVICE_NAME);
			OMDeviceInfo	oDvInfo = null;
			OMStdCB		oStdCB = null;
			OMNM		oSndNM = null;

			if ((oDvInfo = oVerse.OMgetDeviceInState(sDeviceName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false)) == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, "unset_device_enc");
			}

			switch (oDvInfo.OMgetType())
			{
				case DEVICE_TYPE_THREADED_IO:
				case DEVICE_TYPE_TIMER:
				case DEVICE_TYPE_PORT_QUEUE:
				{
					oStdCB = ((OMStdCB)oDvInfo.OMgetCallback());
					if (oStdCB.OMgetPageEnc() != null)
					{
						oVerse.OMputEncRef((OMEnc)oStdCB.OMgetPageEnc());
					}
					oStdCB.OMsetPageEnc(null);
					break;
				}
				case DEVICE_TYPE_CONNECTOR:
				{
					((OMStdCnnctrCB)oDvInfo.OMgetCallback()).OMunsetStreamEnc();
					break;
				}
				default:
				{
					throw OMErrors.OMcreate(OM_ERR_BUG, this, "unset_device_enc");
				}
			}

			if (sLang.CompareTo("english") == 0)
			{
				oSndNM = new OMNM();
				oSndNM.OMaddData(DI_MSG, "Device " + sDeviceName
				+ " references no encyclopaedia.\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}
		}
	}

	/// <summary>Unsets an environment variable (twin of set_env).</summary>
	public class unset_env : OMPage
	{
		public unset_env()
		{
			OMsetHelp("MNM_ENVIRONMENT_VARIABLE 1 data\n");
		}

		public override void OMrunPage(OMNEVerse oVerse, String sDeviceName,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// return if the language is not English
			if (sLang.CompareTo("english") != 0)
			{
				return;
			}
			OMMisc.OMunsetEnv(getParam(oReadNM, DI_ENVIRONMENT_VARIABLE));
		}
	}

	/// <summary>Sets the unique name of the verse.</summary>
	public class set_unique_name : OMPage
	{
		public set_unique_name()
		{
			OMsetHelp("MNM_UNIQUE_NAME 1 data\n");
		}

		public override void OMrunPage(OMNEVerse oVerse, String sDeviceName,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			oVerse.OMsetUniqueName(getParam(oReadNM, OMFieldIds.MNM_UNIQUE_NAME));
		}
	}

	/// <summary>
	/// Sets how long, in seconds, the runtime waits on a synchronous
	/// step (OMMisc.OMsetSynchTimeOut; MML_SYNCH_TIMEOUT at start).<br>
	/// </summary>
	public class set_synch_timeout : OMPage
	{
		public set_synch_timeout()
		{
			OMsetHelp("MNM_TIME 1 data\n");
		}

		public override void OMrunPage(OMNEVerse oVerse, String sDeviceName,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			try
			{
				OMMisc.OMsetSynchTimeOut((long) (1000.0 * double.Parse(getParam(oReadNM, OMFieldIds.MNM_TIME))));
			}
			catch (FormatException)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "set_synch_timeout");
			}
		}
	}

	/// <summary>Shuts the verse down: removes all its devices and encyclopaedias.</summary>
	public class shutdown : OMPage
	{
		public override void OMrunPage(OMNEVerse oVerse, String sDeviceName,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			oVerse.OMshutdown();
		}
	}

	/// <summary>Turns the page cache of an encyclopaedia on or off.</summary>
	public class toggle_cacheable : OMPage
	{
		public toggle_cacheable()
		{
			OMsetHelp("MNM_ENC_NAME 1 data\n");
		}

		public override void OMrunPage(OMNEVerse oVerse, String sDeviceName,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			OMEnc oEnc = oVerse.OMgetEnc(getParam(oReadNM, DI_ENC_NAME));

			if (oEnc == null)
			{
				throw OMErrors.OMcreate(OM_ERR_ENC_NOT_IN_LIST, this, "toggle_cacheable");
			}
			if (oEnc.OMgetCacheable())
				oEnc.OMclearCacheable();
			else
				oEnc.OMsetCacheable();
			OMtellToggle(oWriteMsg, sLang, "Caching of " + oEnc.OMgetName(), oEnc.OMgetCacheable());
		}

		/// <summary>In english, writes "WHAT is now on|off."</summary>
		public static void OMtellToggle(OMMessage oWriteMsg, String sLang, String sWhat, bool bOn)
		{
			if (sLang.CompareTo("english") == 0)
			{
				OMNM oSndNM = new OMNM();
				oSndNM.OMaddData(DI_MSG, sWhat + " is now " + (bOn ? "on" : "off") + ".\n");
				oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
			}
		}
	}

	/// <summary>Turns the verse's diagnostic logging on or off.</summary>
	public class toggle_logging : OMPage
	{
		public override void OMrunPage(OMNEVerse oVerse, String sDeviceName,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			if (oVerse.OMloggingEnabled())
				oVerse.OMdisableLogging();
			else
				oVerse.OMenableLogging();
			toggle_cacheable.OMtellToggle(oWriteMsg, sLang, "Logging", oVerse.OMloggingEnabled());
		}
	}

	/// <summary>
	/// Turns on or off whether a broken device is recovered
	/// (OMDeviceInfo enable recovery flag).<br>
	/// </summary>
	public class toggle_recovery : OMPage
	{
		public toggle_recovery()
		{
			OMsetHelp("MNM_DEVICE_NAME 1 data\n");
		}

		public override void OMrunPage(OMNEVerse oVerse, String sDeviceName,
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			String sName = getParam(oReadNM, DI_DEVICE_NAME);
			OMDeviceInfo oDvInfo = oVerse.OMgetDeviceInState(sName, OMTags.DEV_STATE_IN_ANY_STATE, OMTags.DEV_TYPE_IN_ANY_TYPE, false);

			if (oDvInfo == null)
			{
				throw OMErrors.OMcreate(OM_ERR_DV_NOT_IN_LIST, this, "toggle_recovery");
			}
			if (oDvInfo.OMgetEnableRecovery())
				oDvInfo.OMclearEnableRecovery();
			else
				oDvInfo.OMsetEnableRecovery();
			toggle_cacheable.OMtellToggle(oWriteMsg, sLang, "Recovery of " + sName, oDvInfo.OMgetEnableRecovery());
		}
	}
}
