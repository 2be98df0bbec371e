using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Names the pages and streams use unqualified: field ids (OMFieldIds),
/// device types (OMDeviceInfo), IO sub-types (OMIODeviceInfo) and
/// stream directions (OMTags).<br>
/// </summary>
public partial class OMPrimal
{
    protected internal const int DI_DEVICE_NAME = OMFieldIds.MNM_DEVICE_NAME;
    protected internal const int DI_DEVICE_AKA = OMFieldIds.MNM_DEVICE_AKA;
    protected internal const int DI_RELATED_DEVICE_NAME = OMFieldIds.MNM_DEVICE_RELATED_NAME;
    protected internal const int DI_ENC_NAME = OMFieldIds.MNM_ENC_NAME;
    protected internal const int DI_PAGE_RTN_NAME = OMFieldIds.MNM_PAGE_ROUTINE_NAME;
    protected internal const int DI_PACKAGE = OMFieldIds.MNM_PACKAGE;
    protected internal const int DI_ENVIRONMENT_VARIABLE = OMFieldIds.MNM_ENVIRONMENT_VARIABLE;
    protected internal const int DI_ENVIRONMENT_VALUE = OMFieldIds.MNM_ENVIRONMENT_VALUE;
    protected internal const int DI_MSG = OMFieldIds.MNM_TEXT;

    protected internal const int DEVICE_TYPE_TIMER = OMDeviceInfo.TIMER_DEVICE;
    protected internal const int DEVICE_TYPE_THREADED_IO = OMDeviceInfo.IO_DEVICE;
    protected internal const int DEVICE_TYPE_CONNECTOR = OMDeviceInfo.CONNECTOR_DEVICE;
    protected internal const int DEVICE_TYPE_PORT_QUEUE = OMDeviceInfo.QUEUE_DEVICE;
    protected internal const int DEVICE_TYPE_EXTERNAL = OMDeviceInfo.EXT_DEVICE;

    protected internal const int DEVICE_IO_TYPE_TCP_CLIENT = OMIODeviceInfo.CLIENT_TYPE;
    protected internal const int DEVICE_IO_TYPE_TCP_SERVER = OMIODeviceInfo.SERVER_TYPE;
    protected internal const int DEVICE_IO_TYPE_INPUT_FILE = OMIODeviceInfo.INPUT_FILE_TYPE;
    protected internal const int DEVICE_IO_TYPE_OUTPUT_FILE = OMIODeviceInfo.OUTPUT_FILE_TYPE;

    protected internal const int INPUTONLY = OMTags.INPUT_TAG;
    protected internal const int OUTPUTONLY = OMTags.OUTPUT_TAG;
    protected internal const int INPUTOUTPUT = OMTags.IN_OUT_TAG;
}
}
