/*
 * Dispatches each name-message read from a channel. A non-empty response field goes to
 * OMhandleResponse, a non-empty request field goes to OMhandleRequest, and a message with neither
 * field goes to OMhandleElse; the response and else hooks are empty virtual methods. A request
 * runs through the page encoder PRO_oPageEnc. Its output is collected in PRI_oMsgList in a fixed
 * order: an optional text banner, the page's messages, an optional footer and a final status
 * message. The list is then sent on the channel given by setChannel. The open_channel page looks
 * up a named OmneChannel in the verse and opens it.
 */
using System;
using System.Collections;
using System.Text;
using System.Globalization;

using com.prideren.omne.om;
using com.prideren.omne.callbacks;

namespace com.prideren.omne.omnechannel
{
	public class OmneChannelRqRpCB:OMStdNmCB
	{
		/// <summary>
		/// Outgoing messages for the request in progress, kept in send order. OMhandleRequest
		/// clears the list first, so it is reused for each request.
		/// </summary>
		private IList PRI_oMsgList;
		/// <summary>
		/// Null until setChannel is called. While it is null, built responses are not sent.
		/// </summary>
		private OmneChannel PRI_oChannel;

		public OmneChannelRqRpCB()
		{
			PRI_oMsgList = new ArrayList();
			PRI_oChannel = null;
		}

		public virtual void setChannel(OmneChannel oChannel)
		{
			PRI_oChannel = oChannel;
		}

		/// <summary>
		/// Messages with no fields are dropped. The response field is checked first, so a message
		/// carrying both fields counts as a response. If the chosen field's first value is empty,
		/// no handler runs, and OMhandleElse runs only when neither field exists.
		/// </summary>
		public override void OMcall(System.String sDeviceName, OMNM oReadNM, System.Object oContext)
		{
			System.String sRequest = null;
			System.String sResponse = null;
		
			if (oReadNM.OMgetNumberOfFields() == 0)
				return;
		
			if (oReadNM.OMgetFieldCount(OMReqPrc_Fields.response) > 0)
			{
				sResponse = oReadNM.OMgetDataString(OMReqPrc_Fields.response, 0);
				if (sResponse.Length > 0)
				{
					OMhandleResponse(sDeviceName, sResponse, oReadNM, oContext);
					return ;
				}
			}
			else if (oReadNM.OMgetFieldCount(OMReqPrc_Fields.request) > 0)
			{
				sRequest = oReadNM.OMgetDataString(OMReqPrc_Fields.request, 0);
				if (sRequest.Length > 0)
				{
					OMhandleRequest(sDeviceName, sRequest, oReadNM, oContext);
					return ;
				}
			}
			else
			{
				OMhandleElse(sDeviceName, oReadNM, oContext);
			}
		}

		public virtual void OMhandleRequest(System.String sDeviceName, System.String sRequest, OMNM oReadNM, System.Object oContext)
		{
			OMMessage pMsg;
			// Used when the request has no language field. Only an exact ordinal match with
			// "english" adds the header and footer.
			System.String sLang = "no_known_language";
			int iError = 0;

			PRI_oMsgList.Clear();
		
			pMsg = new OMMessage();
		
		
			if (oReadNM.OMgetFieldCount(OMReqPrc_Fields.language) > 0)
			{
				sLang = oReadNM.OMgetDataString(OMReqPrc_Fields.language, 0);
			}
		
			if (String.CompareOrdinal(sLang, "english") == 0)
			{
				addTextHeader(sRequest, oReadNM, sLang);
			}
		
			// The timing covers only srvcRequest, read from the wall clock, and is passed on in
			// seconds: 1500 ms becomes 1.5.
			System.DateTime startDate = DateTime.Now;		// for calculating elapsed time
			DateTime endDate;						// for calculating elapsed time
			TimeSpan dateDiff;						// for calculating elapsed time
			double dElapsed;
			try
			{
				srvcRequest(sDeviceName, sRequest, oReadNM, pMsg, sLang);
			}
			catch (OMException e)
			{
				iError = e.OMgetFirstError();
			}
			endDate = DateTime.Now;
		
			dateDiff = endDate.Subtract(startDate);			// for calculating elapsed time
		
			dElapsed = dateDiff.TotalMilliseconds;
			
			addResponseMsgs(pMsg);
		
			if ((String.CompareOrdinal(sLang, "english") == 0) && (iError == 0))
			{
				addTextFooter(sRequest, oReadNM, sLang);
			}
		
			// finishResponse must come first, because it stamps the collected messages and appends
			// the status message last.
			finishResponse(sRequest, oReadNM, dElapsed / (1000), iError);
			sendResponse();
		}

		public virtual void OMhandleResponse(System.String sDeviceName, System.String sResponse, OMNM oReadNM, System.Object oContext)
		{
			return;
		}

		public virtual void OMhandleElse(System.String sDeviceName, OMNM oReadNM, System.Object oContext)
		{
			return;
		}


		/// <summary>
		/// Callers pass the request string as sResponse, so every reply echoes the request, plus
		/// its language, pipe and route fields when present.
		/// </summary>
		protected internal virtual void finishResponseMsg(System.String sResponse, OMNM oReadNM, OMNM oWriteNM)
		{
			oWriteNM.OMaddData(OMReqPrc_Fields.response, sResponse);
			//	copy the input special fields, if any.
		
			if (oReadNM.OMgetFieldCount(OMReqPrc_Fields.language) > 0)
			{
				System.String sValue = oReadNM.OMgetDataString(OMReqPrc_Fields.language, 0);
				oWriteNM.OMaddData(OMReqPrc_Fields.language, sValue);
			}
			if (oReadNM.OMgetFieldCount(OMReqPrc_Fields.request_res_pipe) > 0)
			{
				oReadNM.OMcopyField(oWriteNM, OMReqPrc_Fields.request_res_pipe);
			}
			if (oReadNM.OMgetFieldCount(OMReqPrc_Fields.request_res_route) > 0)
			{
				oReadNM.OMcopyField(oWriteNM, OMReqPrc_Fields.request_res_route);
			}
		}

		protected internal virtual void finishResponse(System.String sRequest, OMNM oReadNM, double dElapsed, int iError)
		{
			OMNM pNM;
			// Messages with no fields stay unstamped but are still sent.
			for (int i = 0; i < PRI_oMsgList.Count; i++)
			{
				pNM = ((OMNM) PRI_oMsgList[i]);
				if (pNM.OMgetNumberOfFields() > 0)
				{
					finishResponseMsg(sRequest, oReadNM, pNM);
				}
			}
			pNM = new OMNM();
			finishResponseMsg(sRequest, oReadNM, pNM);
		
			// The special_key field is copied and the elapsed seconds are added as text.
			// Convert.ToString uses the current culture, so 1.5 may appear as "1,5".
			if (oReadNM.OMgetFieldCount(OMReqPrc_Fields.special) > 0)
			{
				oReadNM.OMcopyField(pNM, OMReqPrc_Fields.special_key);
				pNM.OMaddData(OMReqPrc_Fields.special, System.Convert.ToString(dElapsed));
			}
			// Success is an ok field with no data. Failure puts the numeric code and then its
			// description into ok.
			if (iError == 0)
			{
				pNM.OMaddField(OMReqPrc_Fields.ok);
			}
			else
			{
				pNM.OMaddData(OMReqPrc_Fields.ok, System.Convert.ToString(iError));
				pNM.OMaddData(OMReqPrc_Fields.ok, OMErrors.OMgetErrorDesc(iError));
			}
			PRI_oMsgList.Add(pNM);
		}

		protected internal virtual void sendResponse()
		{
			if (PRI_oChannel != null)
			{
				for (int i = 0; i < PRI_oMsgList.Count; i++)
				{
					PRI_oChannel.sendMsg((OMNM) PRI_oMsgList[i]);
				}
			}
		}

		/// <summary>
		/// Builds a text box: a top rule with the admin name and "(admin@domain)", the
		/// right-aligned tagline, the time on the left and the date on the right, and the request
		/// roughly centred. The whole box goes into one text message that is added first.
		/// </summary>
		protected internal virtual void addTextHeader(System.String sRequest, OMNM oReadNM, System.String sLang)
		{
			OMNM oNM = new OMNM();
			StringBuilder sBuf = new StringBuilder();
			Calendar calendar = new GregorianCalendar();
			System.DateTime tNow = DateTime.Now;
		
			/* Create string to show the Current Systemtime */
			StringBuilder sTime = new StringBuilder();
		
			// Time parts are zero-padded, so 9:05:07 becomes "09:05:07". The date is
			// year-month-day with the month and day padded.
			if (calendar.GetHour(tNow) < 10)
				sTime.Append("0");
		
			sTime.Append(calendar.GetHour(tNow));
			sTime.Append(":");
		
			if (calendar.GetMinute(tNow) < 10)
				sTime.Append("0");
		
			sTime.Append(calendar.GetMinute(tNow));
			sTime.Append(":");
		
			if (calendar.GetSecond(tNow) < 10)
				sTime.Append("0");
		
			sTime.Append(calendar.GetSecond(tNow));
		
			System.String sTime_s = sTime.ToString();
		
			/* Create string to show the Current Systemdate */
			StringBuilder sDate = new StringBuilder();
			sDate.Append(calendar.GetYear(tNow));
			sDate.Append("-");
		
			if (calendar.GetMonth(tNow) < 10)
				sDate.Append("0");
		
			sDate.Append(calendar.GetMonth(tNow));
			sDate.Append("-");
		
			if (calendar.GetDayOfMonth(tNow) < 10)
				sDate.Append("0");
		
			sDate.Append(calendar.GetDayOfMonth(tNow));
		
			System.String sDate_s = sDate.ToString();
			
			System.String sAdminName = PRO_oVerse.OMgetAdminName();

			StringBuilder sUser = new StringBuilder();
			sUser.Append("(");
			sUser.Append(sAdminName);
			sUser.Append("@");
			
			sUser.Append(OMMisc.OMgetEnv("MML_DOMAIN_NAME"));
			sUser.Append(")");
		
			System.String sUser_s = sUser.ToString();
			System.String sNameL1 = "Powered by OMNE(r)";
			
			int size;
			int k = 0;
			
		
			// The width is the largest of three row lengths. Admin "ops" with "(ops@lab)" gives
			// 23, and the tagline gives 19. Time "09:05:07", request "status" and a 10-character
			// date give 1+8+1+6+1+10+1 = 28, so totalColumns is 28.
			size = 5 + sAdminName.Length + 1 + sUser_s.Length + 1 + 3 + 1;
			if (k < size) { k = size; }

			size = sNameL1.Length + 1;
			if (k < size) { k = size; }

			size = 1 + sTime_s.Length + 1 + sRequest.Length + 1 + sDate_s.Length + 1;
			if (k < size) { k = size; }

			int totalColumns = k;
		
			
			/* Create top row */
			sBuf = new StringBuilder();
			sBuf.Append(" ");
		
			int loop;
		
			for (loop=0; loop<3; ++loop)
				sBuf.Append("-");
		
			sBuf.Append(" ");
			sBuf.Append(sAdminName);
			sBuf.Append(" ");
			sBuf.Append(sUser_s);
			sBuf.Append(" ");
		
			for (loop=0; loop<(totalColumns-1-sAdminName.Length-1-sUser_s.Length-3-1); ++loop)
				sBuf.Append("-");
		
			sBuf.Append(" ");
			sBuf.Append("\n");
		
			/* Create first line */
			sBuf.Append("|");
		
			for (loop=0; loop<totalColumns; ++loop)
				sBuf.Append(" ");
		
			sBuf.Append("|");
			sBuf.Append("\n");
		
			/* Create one-line Comment */
			sBuf.Append("|");
		
			for (loop=0; loop<totalColumns-sNameL1.Length-1; ++loop)
				sBuf.Append(" ");
		
			sBuf.Append(sNameL1);
			sBuf.Append(" ");
			sBuf.Append("|");
			sBuf.Append("\n");
		
			/* Create middle blank line */
			sBuf.Append("|");
		
			for (loop=0; loop<totalColumns; ++loop)
				sBuf.Append(" ");
		
			sBuf.Append("|");
			sBuf.Append("\n");
		
			/* Create time and date row */
			sBuf.Append("|");
			sBuf.Append(" ");
			sBuf.Append(sTime_s);
		
			for (loop=0; loop<(totalColumns-sTime_s.Length-1-sDate_s.Length-1); ++loop)
				sBuf.Append(" ");
		
			sBuf.Append(sDate_s);
			sBuf.Append(" ");
			sBuf.Append("|");
			sBuf.Append("\n");
		
			/* Create line with Request in the middle */
			sBuf.Append("|");
		
			int iRequestCol;
		
			// With width 28 and "status" the request gets (28-6)/2-1 = 10 leading spaces. The
			// floor is 1 plus the time length, which is 9 here, so 10 stands, and 28-10-6-1 = 11
			// spaces follow.
			iRequestCol = (totalColumns-sRequest.Length)/2 - 1;

			if (iRequestCol < 1 + sTime_s.Length) { iRequestCol = 1 + sTime_s.Length; }
		
			for (loop=0; loop<iRequestCol; ++loop)
				sBuf.Append(" ");
		
			sBuf.Append(sRequest);

			for (loop=0; loop<(totalColumns-iRequestCol-sRequest.Length-1); ++loop)
				sBuf.Append(" ");
		
		
			sBuf.Append(" ");
			sBuf.Append("|");
			sBuf.Append("\n");
		
			/* Create bottom row */
			sBuf.Append(" ");
		
			for (loop=0; loop<totalColumns; ++loop)
				sBuf.Append("-");
		
			sBuf.Append("\n");
			sBuf.Append("\n");
		
			oNM.OMaddData(OMReqPrc_Fields.text, sBuf.ToString());
		
			PRI_oMsgList.Add(oNM);
		}

		protected internal virtual void addTextFooter(System.String sRequest, OMNM oReadNM, System.String sLang)
		{
			OMNM oNM = new OMNM();
			oNM.OMaddData(OMReqPrc_Fields.text, "\nDone.\n");
			PRI_oMsgList.Add(oNM);
		}

		/// <summary>
		/// Walks the OMMessage with OMfirst and OMnext and stores a copy of each message, because
		/// pNM itself moves on to the next one. An OMException whose last error is OMErrors.last
		/// ends the walk quietly; any other is rethrown.
		/// </summary>
		protected internal virtual void addResponseMsgs(OMMessage oMsg)
		{
			try
			{
				OMNM pNM = new OMNM(oMsg);
				bool bRv = pNM.OMfirst();
				while (bRv)
				{
					PRI_oMsgList.Add(pNM.OMcopy());
					bRv = pNM.OMnext();
				}
			}
			catch (OMException e)
			{
				if (e.OMgetLastError() != OMErrors.last)
				{
					throw e;
				}
			}
		}

		/// <summary>
		/// Without a page encoder the write message stays empty, and the request still ends with an
		/// OK status.
		/// </summary>
		protected internal virtual void srvcRequest(System.String sDeviceName, System.String sRequest, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			if (PRO_oPageEnc != null)
			{
				PRO_oPageEnc.OMrunPage(sDeviceName, sRequest, oReadNM, oWriteMsg, sLang);
			}
		}
	}


	/*
	 * ************** open_channel ***************
	 */
	public class open_channel:OMPage
	{
		public open_channel()
		{
			OMsetHelp("MNM_OMNECHANNEL_NAME 1 data" + '\n');
		}

		/// <summary>
		/// The verse key is the channel name plus ":OmneChannel". A missing object gives
		/// page_param_bad, an object of another type gives page_param_type, and only then does
		/// openChannel run.
		/// </summary>
		public override void OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			System.String sChannel = getParam(oReadNM, OMReqPrc_Fields.channel);
			System.Object oChannel = oVerse.OMfetchObject(sChannel + ":OmneChannel");

			if (oChannel == null)
				throw OMErrors.OMcreate(OMErrors.page_param_bad, this, "open_channel");

			OmneChannel pChannel;
			try
			{
				pChannel = (OmneChannel) oChannel;
			}
			catch (System.InvalidCastException)
			{
				throw OMErrors.OMcreate(OMErrors.page_param_type, this, "open_channel");
			}

			pChannel.openChannel();
		}
	}
}
