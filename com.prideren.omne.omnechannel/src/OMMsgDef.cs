using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Field ids and error codes of the channel pages.
	/// </summary>
	public class OMMsgDef
	{
		public const int MNM_OMNECHANNEL_NAME = OMFieldIds.MNM_OMNECHANNEL_NAME;
		public const int MNM_DEVICE_NAME = OMFieldIds.MNM_DEVICE_NAME;
		public const int MNM_TM_EXEC_FREQUENCY = OMFieldIds.MNM_TM_EXEC_FREQUENCY;
		public const int MNM_BUFFER_LOGICAL_MAX_LEN = OMFieldIds.MNM_BUFFER_LOGICAL_MAX_LEN;
		/// <summary>The text output of a page.</summary>
		public const int MNM_OMLIST = OMFieldIds.MNM_TEXT;
		/// <summary>No such object.</summary>
		public const int OM_NOVOBJ = OMErrors.NO_DATA_ERROR;
		/// <summary>The object found is not of the type asked for.</summary>
		public const int OM_INDMD = OMErrors.BAD_INPUT_ERROR;
	}
}
