using System;

namespace com.prideren.omne.om
{
/// <summary>
/// Error names the pages use unqualified; each is the
/// OMErrors code of the same meaning.<br>
/// </summary>
public partial class OMPrimal
{
    protected const int OM_ERR_DV_NOT_IN_LIST = OMErrors.NO_SUCH_DEVICE;
    protected const int OM_ERR_ENC_NOT_IN_LIST = OMErrors.NO_SUCH_ENC;
    protected const int OM_ERR_PQ_NOT_ACTIVE = OMErrors.DEVICE_NOT_OPEN;
    protected const int OM_ERR_ENC_REFERENCED = OMErrors.IN_USE_ERROR;
    protected const int OM_ERR_BUG = OMErrors.INTERNAL_ERROR;
}
}
