/*
 * Device description that adds an external object name and parameter string to OMDeviceInfo and
 * keeps a typed reference to the open OMExtDevice; the base is built with the fixed value 5 and
 * null for the unused arguments.
 */
using System;

namespace com.prideren.omne.om
{
  public class OMExtDeviceInfo : OMDeviceInfo
  {

    protected internal OMExtDevice PRO_oDevice;
    protected internal String PRO_sExtObject;
    protected internal String PRO_sExtParam;

    protected internal OMExtDeviceInfo(String sDeviceName, 
				       String sRelatedDevice, 
				       OMOpenCloseCallback oFinishOpen, 
				       OMOpenCloseCallback oStartClose, 
				       String sExtObject,
				       String sExtParam, 
				       Object oContext, 
				       OMNotifier oController) : 
      base ( sDeviceName, null, sRelatedDevice, null, 
	     5, null, 
	     oFinishOpen, oStartClose, 
	     oContext, oController) 
    {
      OMsetExtObject (sExtObject);
      OMsetExtParam (sExtParam);
    }

    public virtual void OMsetExtObject (String sObject)
    {
      PRO_sExtObject = sObject;
    }

    public virtual String OMgetExtObject ()
    {
      return PRO_sExtObject;
    }

    public virtual void OMsetExtParam (String sParam)
    {
      PRO_sExtParam = sParam;
    }

    public virtual String OMgetExtParam ()
    {
      return PRO_sExtParam;
    }

    public virtual void OMsetDevice (OMExtDevice oDevice)
    {
      PRO_oDevice = oDevice;
    }

    /// <summary>
    /// Returns null whenever no device is open, since doClose sets it to null.
    /// </summary>
    public override OMDevice OMgetDevice()
    {
      return PRO_oDevice;
    }

    /// <summary>
    /// Drops the device reference before the base clear runs.
    /// </summary>
    public override void OMclear ()
    {
      OMsetDevice (null);
      base.OMclear ();
    }
  }
}
