/*
 * Holds the outcome of one request: a numeric code with its text, start and end times, the request
 * start time, the reply messages, a code message, and the server's name and reply number. The
 * getters hand back the stored fields directly.
 */
using System;
using System.Collections;

namespace com.prideren.omne.om
{
	public class OMResponse
	{
		protected internal int    PRO_iCode;
        protected internal String PRO_sCode;
		protected internal long   PRO_lStartTime;
		protected internal long   PRO_lEndTime;
		protected internal long   PRO_lRqStartTime;
		protected internal IList  PRO_oRpMsgs;
		protected internal OMNM   PRO_oRpCodeMsg;
		protected internal String PRO_sSrvrName;
		protected internal String PRO_sSrvrRpNum;

		/// <summary>
		/// Only the request start time, server name and reply number come from the caller; the code
		/// and times stay zero, and the texts and code message stay null, until assigned through
		/// the protected internal fields.
		/// </summary>
		protected internal OMResponse(String sSrvrName, String sSrvrRpNum, long lRqStartTime)
		{
			PRO_iCode = 0;
			PRO_sCode = null;
			PRO_lStartTime = 0;
			PRO_lEndTime = 0;
			PRO_lRqStartTime = lRqStartTime;
			PRO_oRpMsgs = new ArrayList();
			PRO_oRpCodeMsg = null;
			PRO_sSrvrName = sSrvrName;
			PRO_sSrvrRpNum = sSrvrRpNum;
		}
		public int OMgetRpCode() 
		{
			return PRO_iCode;
		}

		public String OMgetRpCodeDesc()
		{
			return PRO_sCode;
		}

		public long OMgetStartTime()
		{
			return PRO_lStartTime;
		}

		public long OMgetEndTime()
		{
			return PRO_lEndTime;
		}

		/// <summary>
		/// Returns the list itself, not a copy, so a caller's changes show up here.
		/// </summary>
		public IList OMgetRpMsgs()
		{
			return PRO_oRpMsgs;
		}

		public OMNM OMgetRpCodeMsg()
		{
			return PRO_oRpCodeMsg;
		}

		public String OMgetSrvrName()
		{
			return PRO_sSrvrName;
		}

		public String OMgetSrvrRpNum()
		{
			return PRO_sSrvrRpNum;
		}
	}
}
