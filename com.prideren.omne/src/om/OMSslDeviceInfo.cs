using System;
using System.IO;
using System.Threading;

namespace com.prideren.omne.om
{
/// <summary>
///  <tt>OMSslDeviceInfo</tt> subclasses the more generic <tt>OMIODeviceInfo</tt> to carry the 
///  additional fields required to create an OMSslClientStream or an OMSslServerStream devices.
///  </summary>
/// 
/// <remarks> 
/// Only OMSslClientStream or OMSslServerStream devices
///  can be constructed from OMSslDeviceInfo instances.
/// </remarks>
public class OMSslDeviceInfo : OMIODeviceInfo
{
	/// <summary>
	/// the complete pathname of the Certificate file
	/// </summary>
	protected string PRO_sCertFile;

	/// <summary>
	/// <tt>OMSslDeviceInfo</tt> saves information about an SSL device in an 
	/// instance. Exceptions that may be thrown by this class describe a bad parameter 
	/// that was passed to the constructor or an anomoly that occurred during its execution.
	/// </summary>
	/// 
	/// <param name="sDeviceName">The name to be given to the device. Should be
	/// all lower case, since the OMNEVerse implementation converts all upper
	/// to lower case to do name comparisons.</param>
	/// 
	/// <param name="sPhysicalName"> A Machine name for the device.
	/// For a SSL device, it's in the form "_machine_name@port_name"</param>
	/// 
	/// <param name="sRelatedDevice"> A String used to find a call back function from
	/// the callback registry if oCallback is null.</param>
	/// <param name="bBroadcast"> indicates if this device broadcasts its status to all devices</param>
	/// 
	/// <param name="oCallback"> The function to call when a document
	/// is received on this device.</param>
	/// 
	/// <param name="oFinishOpen"> The function to call when a manager
	/// is requested to finish opening a specific device.</param>
	/// 
	/// <param name="oStartClose"> The function to call when a manager
	/// is requested to start closing a specific device.</param>
	/// 
	/// <param name="oEndNotifier"> The function to call when the device
	/// is closed. Although this is not used by the OM Core module, it
	/// is passed to the managers and can be used to notify a specified
	/// entity.</param>
	/// 
	/// <param name="sSalvager"> The device to which documents that
	/// failed the subscription test are sent.</param>
	/// 
	/// <param name="oContext">Object that will be associated with the device</param>
	/// 
	/// <param name="iType">The purpose for which the device is used.</param>
	/// 
	/// <param name="lRecoverFrequency">The rate at which attempts are made to
	/// recover a device if it crashes, for example due to an exception being
	/// thrown. The value is expressed in milliseconds.</param>
	///	
	/// <param name="sRecoverDevice">The device that is informed in event of a device failure</param>
	/// 
	/// <param name="oController">The object of type <tt>OMNEVerse</tt> that is the OmneVerse run-time environment.</param>
	/// 
	/// <param name="iPriority">the initial priority of the new device's thread.
	///	If this parameter is lower than -- 50, or greater than 50, it is truncated
	/// to the nearest value within that range.</param>
	/// 
	/// <param name="iProtocol"> the protocol type for this device. Acceptable values
	/// are: OM_PROT_OVERSTARTED or OM_PROT_SOCKSTARTED</param>
	/// 
	/// <param name="sCertFile">The complete pathname of the Certificate file</param>
    ///
    /// <exception cref="OMException">
    /// The associated error code and description can be located in the Error Chain
    /// when an exception occurs. It indicates that one of the following errors may
    /// have occurred: the DeviceName class failed to construct (code 8008)
    /// a bad parameter was passed to the class such as a NULL string,
    /// a bad socket type, a bad port, or bad device type (code 9011)
    /// the PhysicalName for the Device was invalid (code 1015)
    /// the OMDevice failed to construct (code 1012)
    /// </exception>
    /// 
    /// <remarks> A device is the fundamental unit of operation in Omneverse. An OMSslClientStream or an OMSslServerStream
    /// class expects an OMSslDeviceInfo with non-null sCertFile values to be able to connect to remote hosts/wait for connection requests</remarks>
    protected internal OMSslDeviceInfo(String sDeviceName, String sPhysicalName, String sRelatedDevice, bool bBroadcast,
        OMStreamCallback oCallback, OMOpenCloseCallback oFinishOpen, OMOpenCloseCallback oStartClose,
        OMOpenCloseCallback oEndNotifier, String sSalvager, Object oContext, int iType, long lRecoverFrequency,
        String sRecoverDevice, OMNEVerse oController, System.Threading.ThreadPriority iPriority, int iProtocol, String sCertFile) :
        base(sDeviceName, sPhysicalName, null, sRelatedDevice, bBroadcast, oCallback, oFinishOpen, oStartClose,
            oEndNotifier, sSalvager, oContext, iType, lRecoverFrequency, sRecoverDevice, oController, iPriority, iProtocol)
    {
        this.OMsetCertFile(sCertFile);
    }

    /// <summary>
    /// <tt>OMsetCertFile</tt> sets the Certificate File name for an OMSslDeviceInfo, used to
    /// create OMSslClientStream or OMSslServerStream devices
    /// </summary>
    /// 
    /// <param name="sCertFile"> a name to identify the Certificate file. This is expected to be
    /// the pathname of the Certificate file in the directory in which the OmneVerse program is being run</param>
    ///
    /// <remarks> An SSL device expects a non-null
    /// Certificate File name so that it can obtain the certificates used for SSL communications.
    /// </remarks>
    public void OMsetCertFile(String sCertFile)
    {
        PRO_sCertFile = sCertFile;
    }

    /// <summary>
    ///  <tt>OMgetCertFile()</tt> returns the Certificate File name for an OMSslDeviceInfo object.
    /// </summary>
    public String OMgetCertFile()
    { return PRO_sCertFile; }
}
}
