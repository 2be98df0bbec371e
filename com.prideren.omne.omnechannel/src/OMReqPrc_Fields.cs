using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	/// <summary>
	/// Field ids of a request and its reply, as the request processor names them.
	/// </summary>
	public class OMReqPrc_Fields
	{
		public const int request = OMFieldIds.MNM_REQUEST;
		public const int response = OMFieldIds.MNM_RESPONSE;
		public const int ok = OMFieldIds.MNM_RESPONSE_CODE;
		public const int language = OMFieldIds.MNM_RESPONSE_LANG;
		public const int text = OMFieldIds.MNM_TEXT;
		public const int channel = OMFieldIds.MNM_OMNECHANNEL_NAME;
		public const int transport = OMFieldIds.MNM_DEVICE_NAME;
		public const int enc_name = OMFieldIds.MNM_ENC_NAME;
		/// <summary>Asks for the elapsed time of the request in the reply.</summary>
		public const int special = OMFieldIds.MNM_REQUEST_TIME;
		public const int special_key = OMFieldIds.MNM_REQUEST_KEY;
		/// <summary>Where the reply is to go; copied from request to reply (free reserved ids).</summary>
		public const int request_res_pipe = 32748;
		public const int request_res_route = 32759;
	}
}
