using System;

namespace com.prideren.omne.om
{
	using System;
	using System.Collections;
	using System.Text;


	// ===========================================================================
	//                              GENERIC REQUEST
	// ===========================================================================

	/// <summary>
	/// A generic request object that can handle any kind of response that the
	/// request might have.
	/// </summary>
	public class OMRequest : Observable
	{

		// ------------------------------------------------------------------------
		//  INTERFACE
		// ------------------------------------------------------------------------

		// below used to specify response limits (0 means unlimited)
		public const int MAX_RP_COUNT = 1;
		public const int UNBOUNDED = 0;
		public const int NO_RESPONSE_LIMIT = 0;


		// ------------------------------------------------------------------------
		//  PRIVATE METHODS & ATTRIBUTES
		// ------------------------------------------------------------------------

		/// <summary>
		/// List of response records.
		/// </summary>
		private IList PRI_oCurRpList;

		/// <summary>
		/// List of response records.
		/// </summary>
		private IList PRI_oFinRpList;

		/// <summary>
		/// True if the request is done.
		/// </summary>
		private bool PRI_bDone;

		/// <summary>
		/// True if matching responses to requests.
		/// </summary>
		private bool PRI_bMatchRqs;

		/// <summary>
		/// True if storing response messages.
		/// </summary>
		private bool PRI_bStoreMsgs;

		/// <summary>
		/// True if demuxing responses.
		/// </summary>
		private bool PRI_bDemuxRps;

		/// <summary>
		/// Name of the reqeust.
		/// </summary>
		private string PRI_sRequest;

		/// <summary>
		/// Time of the request.
		/// </summary>
		private long PRI_lStartTime;

		/// <summary>
		/// Expiration time.
		/// </summary>
		private long PRI_lTimeOut;

		/// <summary>
		/// Total number of messages received.
		/// </summary>
		private long PRI_lTotalRpMsgs;

		/// <summary>
		/// Response count.
		/// </summary>
		private long PRI_lTotalRps;

		/// <summary>
		/// Marks this request as unique.
		/// </summary>
		private string PRI_sMark;

		/// <summary>
		/// Marks the index at which the the value of the mark field.
		/// </summary>
		private int PRI_iMark;

		/// <summary>
		/// Count of filled response records.
		/// </summary>
		private int PRI_iRpCount;

		/// <summary>
		/// Maximum response count.
		/// </summary>
		private int PRI_iMaxRpCount;

		/// <summary>
		/// Request message.
		/// </summary>
		private OMMessage PRI_oRqMsg;

		/// <summary>
		/// Requester context
		/// </summary>
		private object PRI_oContext;

		/// <summary>
		/// Index for current response record.
		/// </summary>
		private int PRI_iRpItemIndex;

		// ------------------------------------------------------------------------
		//  PUBLIC METHODS
		// ------------------------------------------------------------------------

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="sRequest">  request string </param>
		public OMRequest(string sRequest) : this(sRequest, false, true, true, null)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="sRequest"> request string </param>
		/// <param name="oContext"> user defined context </param>
		public OMRequest(string sRequest, object oContext) : this(sRequest, false, true, true, oContext)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="sRequest">  request string </param>
		/// <param name="bMatchRqs"> match requests flag </param>
		public OMRequest(string sRequest, bool bMatchRqs) : this(sRequest, bMatchRqs, true, true, null)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="sRequest">   request string </param>
		/// <param name="bMatchRqs">  match requests flag </param>
		/// <param name="bStoreMsgs"> store messages flag </param>
		/// <param name="bDemuxRps">  demux responses flag </param>
		/// <param name="oContext">   user defined context </param>
		/// <exception cref="OMException"> passes through any exception that may be thrown </exception>
		public OMRequest(string sRequest, bool bMatchRqs, bool bStoreMsgs, bool bDemuxRps, object oContext)
		{
			if (sRequest == null || sRequest.Length == 0)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMRequest");
			}

			initRequest(sRequest, bMatchRqs, bStoreMsgs, bDemuxRps, null, oContext);
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="oRqNM"> a request name value message template </param>
		public OMRequest(OMNM oRqNM) : this(oRqNM, false, true, true, null)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="oRqNM">     a request name value message template </param>
		/// <param name="oContext">  user defined context </param>
		public OMRequest(OMNM oRqNM, object oContext) : this(oRqNM, false, true, true, oContext)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="oRqNM">     a request name value message template. </param>
		/// <param name="bMatchRqs"> match requests flag. </param>
		public OMRequest(OMNM oRqNM, bool bMatchRqs) : this(oRqNM, bMatchRqs, true, true, null)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="oMsg">      a request message. </param>
		/// <param name="bMatchRqs"> match requests flag. </param>
		/// <param name="bStoreMsgs"> store messages flag. </param>
		/// <param name="bDemuxRps"> demux responses flag. </param>
		/// <param name="oContext">  user defined context. </param>
		/// <exception cref="OMException"> passes through any exception that may be thrown. </exception>
		public OMRequest(OMMessage oMsg, bool bMatchRqs, bool bStoreMsgs, bool bDemuxRps, object oContext) : this(new OMNM(oMsg), bMatchRqs, bStoreMsgs, bDemuxRps, oContext)
		{
		}

		/// <summary>
		/// Constructor.
		/// </summary>
		/// <param name="oRqNM">     OMNM for the request </param>
		/// <param name="bMatchRqs"> match requests flag </param>
		/// <param name="bStoreMsgs"> store messages flag </param>
		/// <param name="bDemuxRps"> demux responses flag </param>
		/// <param name="oContext">  user defined context </param>
		/// <exception cref="OMException"> passes through any exception that may be thrown </exception>
		public OMRequest(OMNM oRqNM, bool bMatchRqs, bool bStoreMsgs, bool bDemuxRps, object oContext)
		{
			if (oRqNM == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMRequest");
			}

			if (oRqNM.OMgetFieldCount(0) == 0)
				throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMRequest");

			string sRequest = oRqNM.OMgetDataString(0, 0);

			initRequest(sRequest, bMatchRqs, bStoreMsgs, bDemuxRps, oRqNM, oContext);
		}

		/// <summary>
		/// Get the request string.
		/// </summary>
		/// <returns> The request string. </returns>
		public virtual string OMgetRequest()
		{
			return PRI_sRequest;
		}

		/// <summary>
		/// Check if request is done.
		/// </summary>
		/// <returns> true if done; false otherwise. </returns>
		public virtual bool OMisDone()
		{
			return PRI_bDone;
		}

		/// <summary>
		/// Get the request timeout.
		/// </summary>
		/// <returns> The request timeout in milliseconds. </returns>
		public virtual long OMgetTimeOut()
		{
			return PRI_lTimeOut;
		}

		/// <summary>
		/// Get the number of current responses.
		/// </summary>
		/// <returns> the number of current responses </returns>
		public virtual int OMgetRpCount()
		{
			return PRI_iRpCount;
		}

		/// <summary>
		/// Get the total number of responses since request creation.
		/// </summary>
		/// <returns> the total number of responses </returns>
		public virtual long OMgetTotalRpCount()
		{
			return PRI_lTotalRps;
		}

		/// <summary>
		/// Get the total number of response messages since request creation.
		/// </summary>
		/// <returns> the total number of response messages </returns>
		public virtual long OMgetTotalMsgCount()
		{
			return PRI_lTotalRpMsgs;
		}

		/// <summary>
		/// Get the context info
		/// </summary>
		/// <returns> the user defined context object </returns>
		public virtual object OMgetContext()
		{
			return PRI_oContext;
		}

		/// <summary>
		/// Get the max number of responses allowed.
		/// </summary>
		/// <returns> The maximum number of responses allowed. </returns>
		public virtual int OMgetMaxRpCount()
		{
			return PRI_iMaxRpCount;
		}

		/// <summary>
		/// Get a copy of the request.
		/// </summary>
		/// <returns>  the request </returns>
		public virtual OMNM OMgetRqNM()
		{
			return new OMNM(PRI_oRqMsg);
		}

		/// <summary>
		/// Get a copy of the request message.
		/// </summary>
		/// <returns> the request </returns>
		public virtual OMMessage OMgetRqMsg()
		{
			return PRI_oRqMsg;
		}

		/// <summary>
		/// Set the maximum response count.
		/// </summary>
		/// <param name="iMaxRpCount"> maximum response count </param>
		/// <exception cref="OMException"> passes through any exception that may be thrown </exception>
		public virtual void OMsetMaxRpCount(int iMaxRpCount)
		{
			if (iMaxRpCount < 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMsetMaxRpCount");
			}

			PRI_iMaxRpCount = iMaxRpCount;
		}

		/// <summary>
		/// Set the timeout parameter.
		/// </summary>
		/// <param name="lTimeOut"> timeout in milliseconds </param>
		/// <exception cref="OMException"> passes through any exception that may be thrown </exception>
		public virtual void OMsetTimeOut(long lTimeOut)
		{
			if (lTimeOut < 0L)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMsetTimeOut");
			}

			PRI_lTimeOut = lTimeOut;
		}

		/// <summary>
		/// Restart the internal clock - helps determine request timeout.
		/// </summary>
		public virtual void OMstartClock()
		{
			PRI_lStartTime = (DateTime.Now.Ticks - 621355968000000000L) / 10000L;
		}

		/// <summary>
		/// Get the ID for this request.
		/// </summary>
		/// <returns> ID for this request. </returns>
		public string OMgetId()
		{
			return PRI_sMark;
		}

		/// <summary>
		/// Get matching flag.
		/// </summary>
		/// <returns> Matching flag. </returns>
		public bool OMmatchingRqs()
		{
			return PRI_bMatchRqs;
		}

		/// <summary>
		/// Get store flag.
		/// </summary>
		/// <returns> Store flag. </returns>
		public bool OMstoringRpMsgs()
		{
			return PRI_bStoreMsgs;
		}

		/// <summary>
		/// Get demux flag.
		/// </summary>
		/// <returns> Demux flag. </returns>
		public bool OMDemuxingRps()
		{
			return PRI_bDemuxRps;
		}

		/// <summary>
		/// Interface method used by subscribers to incorporate new response
		/// data into this request's response records.
		/// </summary>
		/// <param name="oRpNM"> the response data </param>
		/// <returns> true if successful; false otherwise </returns>
		/// <exception cref="OMException"> passes through any exception that may be thrown </exception>
		public bool OMconsume(OMNM oRpNM)
		{
			lock (this)
			{
				if (oRpNM == null)
				{
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMconsume");
				}

				OMResponse oRp;

				string value = oRpNM.OMgetDataString(32767, 0);

				// If response doesn't match request then it doesn't belong here!
				if (value == null)
				{
					return false;
				}

				if (PRI_bMatchRqs)
				{
					// check if response is one of our requests
					value = oRpNM.OMgetDataString(32760, this.PRI_iMark);
					// response wasn't for us, probably resent to several publishers and
					// this wasn't the right one.
					if ((value == null) || (value.CompareTo(this.PRI_sMark) != 0))
					{
						return false;
					}
				}

				// If a response is coming from an external server, then there must be
				// field that uniquely identifies this server.
				// If this server originated the response then we will tag the message.
				string sSrvrName;
				string sSrvrRpNum;

				if (oRpNM.OMgetFieldCount(32747) >= 2)
				{
					sSrvrName = oRpNM.OMgetDataString(32747, 0);
					sSrvrRpNum = oRpNM.OMgetDataString(32747, 1);

					if (sSrvrName == null)
					{
						return false;
					}

					if (sSrvrRpNum == null)
					{
						sSrvrRpNum = "";
					}
				}
				else
				{
					sSrvrName = "";
					sSrvrRpNum = "";
				}

				oRp = findResponse(sSrvrName, sSrvrRpNum);

				// look for response code and string
				int iCount = oRpNM.OMgetFieldCount(32766);

				if (iCount > 0)
				{
					value = oRpNM.OMgetDataString(32766, 0);

					if (iCount > 1)
					{
						oRp.PRO_iCode = Convert.ToInt32(value);
						oRp.PRO_sCode = oRpNM.OMgetDataString(32766, 1);
					}
					else
					{
						oRp.PRO_iCode = 0;
						oRp.PRO_sCode = OMErrors.OMgetErrorDesc(0);
					}

					oRp.PRO_lEndTime = (DateTime.Now.Ticks - 621355968000000000L) / 10000L;

					if (oRp.PRO_lStartTime == 0L)
						oRp.PRO_lStartTime = oRp.PRO_lEndTime;

					if (PRI_bStoreMsgs)
					{
						oRp.PRO_oRpCodeMsg = oRpNM.OMcopy();
					}

					PRI_bDone = true;

					PRI_iRpCount++;
					PRI_lTotalRps++;

					PRI_oFinRpList.Add(oRp);
					PRI_oCurRpList.RemoveAt(PRI_iRpItemIndex);

					// We have a full response record as this stage so notify subscribers
					this.setChanged();
				}
				else
				{
					PRI_bDone = false;

					if (oRp.PRO_lStartTime == 0L)
						oRp.PRO_lStartTime = (DateTime.Now.Ticks - 621355968000000000L) / 10000L;

					if (PRI_bStoreMsgs)
					{
						oRp.PRO_oRpMsgs.Add(oRpNM.OMcopy());
					}

					PRI_lTotalRpMsgs++;
				}
			  return true;
			}
		}

		/// <summary>
		/// Get request's response specified by RpIndex.
		/// </summary>
		/// <param name="iRpIndex"> the index of the response record </param>
		/// <returns> The response record specified by RpIndex. </returns>
		/// <exception cref="OMException"> passes through any exception that may be thrown </exception>
		public OMResponse OMgetRp(int iRpIndex)
		{
			if (iRpIndex < 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetRp");
			}

			OMResponse oRp;

			lock (this)
			{
				oRp = (OMResponse) PRI_oFinRpList[iRpIndex];
			}

			return oRp;
		}

		/// <summary>
		/// Dumps the request and all its responses to string.
		/// </summary>
		/// <param name="bDumpMsgs">     if true dump messages for each response </param>
		public virtual void OMdump(bool bDumpMsgs)
		{
			StringBuilder oBuf = new StringBuilder();

			OMdump(bDumpMsgs, oBuf);

			Console.Out.WriteLine(oBuf.ToString());
		}

		/// <summary>
		/// Dumps the request and all its responses to string.
		/// </summary>
		/// <param name="bDumpMsgs">     if true dump messages for each response </param>
		/// <param name="oBuf">          return buffer </param>
		public void OMdump(bool bDumpMsgs, StringBuilder oBuf)
		{
			OMResponse oRp;
			IList oMsgs;
			OMNM oMsg;
			int i, iMsgCount, iRpCount, iMsgIdx;

			double dTime;
			string sTime;

			lock (this)
			{
				oBuf.Append("<OMRequest> (" + GetHashCode() + ")\n");

				oBuf.Append("                Request : " + PRI_sRequest + "\n");
				oBuf.Append("              Responses : " + PRI_iRpCount + "\n");
				oBuf.Append("        Total Responses : " + PRI_lTotalRps + "\n");
				oBuf.Append("Total Response Messages : " + PRI_lTotalRpMsgs + "\n");

				if (PRI_iMaxRpCount == UNBOUNDED)
				{
					oBuf.Append("          Max responses : unlimited\n");
				}
				else
				{
					oBuf.Append("          Max responses : " + PRI_iMaxRpCount + "\n");
				}

				if (PRI_lTimeOut == NO_RESPONSE_LIMIT)
				{
					oBuf.Append("                Timeout : unlimited\n");
				}
				else
				{
					oBuf.Append("                Timeout : " + PRI_lTimeOut / 1000.0f + " seconds\n");
				}

				oBuf.Append("        Store responses : " + PRI_bStoreMsgs + "\n");
				oBuf.Append("        Match responses : " + PRI_bMatchRqs + "\n");
				oBuf.Append("  Demultiplex responses : " + PRI_bDemuxRps + "\n");
				oBuf.Append("\n");

				for (i = 0, iRpCount = PRI_oFinRpList.Count; i < iRpCount; i++)
				{
					oRp = (OMResponse) PRI_oFinRpList[i];

					oBuf.Append("      Response code # " + i + " : " + oRp.PRO_iCode + " (" + oRp.PRO_sCode + ")\n");
					oBuf.Append("     Server unique name : ");
					if (oRp.PRO_sSrvrName != null)
					{
						oBuf.Append(oRp.PRO_sSrvrName);
					}
					oBuf.Append("\n");
					oBuf.Append(" Server response number : ");
					if (oRp.PRO_sSrvrRpNum != null)
					{
						oBuf.Append(oRp.PRO_sSrvrRpNum);
					}
					oBuf.Append("\n");

					dTime = (oRp.PRO_lStartTime - oRp.PRO_lRqStartTime) / 1000.0;
					sTime = OMMisc.OMfmtDbl(dTime, 2);

					oBuf.Append("    Response start time : " + sTime + " seconds\n");

					dTime = (oRp.PRO_lEndTime - oRp.PRO_lRqStartTime) / 1000.0;
					sTime = OMMisc.OMfmtDbl(dTime, 2);

					oBuf.Append("      Response end time : " + sTime + " seconds\n");

					if (PRI_bStoreMsgs)
					{
						oMsgs = oRp.PRO_oRpMsgs;

						if (oMsgs == null)
						{
							iMsgCount = 0;
						}
						else
						{
							iMsgCount = oMsgs.Count;
						}

						oBuf.Append("          Message count : " + iMsgCount + "\n\n");

						if (bDumpMsgs && iMsgCount > 0)
						{
							for (iMsgIdx = 0; iMsgIdx < oMsgs.Count; iMsgIdx++)
							{
								oMsg = (OMNM) oMsgs[iMsgIdx];
								if (oMsg != null)
								{
									oMsg.OMdump(oBuf);
									oBuf.Append("\n");
								}
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Clears request's response records and resets the timeout.
		/// </summary>
		public void OMreset()
		{
			lock (this)
			{
				this.setChanged();

				// Empty out the responses
				this.PRI_oCurRpList.Clear();
				this.PRI_oFinRpList.Clear();

				// Reset internal parameters
				this.PRI_bDone = false;
				this.PRI_lTimeOut = 0L;
				this.PRI_iRpCount = 0;
				this.PRI_iRpItemIndex = -1;

				this.PRI_lStartTime = (DateTime.Now.Ticks - 621355968000000000L) / 10000L;
			}
		}

		// ------------------------------------------
		//  PROTECTED METHODS
		// ------------------------------------------

		/// <summary>
		/// Finds a response in the list of current responses, creating it if it
		/// is not there yet.
		/// </summary>
		/// <param name="sSrvrName">   is the unique response producer's ID </param>
		/// <param name="sSrvrRpNum">  is the unique response's ID </param>
		/// <returns> The response record. </returns>
		protected internal OMResponse findResponse(string sSrvrName, string sSrvrRpNum)
		{
			OMResponse oRp = null;
			bool bFound = false;
			int iCurIndex = 0;
			int iCount = PRI_oCurRpList.Count;

			for (; iCurIndex < iCount; iCurIndex++)
			{
				oRp = (OMResponse) PRI_oCurRpList[iCurIndex];

				if (oRp.PRO_sSrvrName.CompareTo(sSrvrName) == 0 && oRp.PRO_sSrvrRpNum.CompareTo(sSrvrRpNum) == 0)
				{
					bFound = true;
					PRI_iRpItemIndex = iCurIndex;
					break;
				}
			}

			// First time this response arrived so create bookkeeping structure
			if (! bFound)
			{
				oRp = new OMResponse(sSrvrName, sSrvrRpNum, PRI_lStartTime);
				PRI_oCurRpList.Add(oRp);
				PRI_iRpItemIndex = PRI_oCurRpList.Count - 1;
			}

			return oRp;
		}

		/// <summary>
		/// Initialize the request.
		/// </summary>
		/// <param name="sRequest">    request string </param>
		/// <param name="bMatchRqs">   match requests flag </param>
		/// <param name="bStoreMsgs">  store messages flag </param>
		/// <param name="bDemuxRps">   demux responses flag </param>
		/// <param name="oRqNM">       request message template </param>
		/// <param name="oContext">    user defined context </param>
		protected internal virtual void initRequest(string sRequest, bool bMatchRqs, bool bStoreMsgs, bool bDemuxRps, OMNM oRqNM, object oContext)
		{
			PRI_sRequest = sRequest;
			PRI_bMatchRqs = bMatchRqs;
			PRI_bStoreMsgs = bStoreMsgs;
			PRI_bDemuxRps = bDemuxRps;
			PRI_bDone = false;
			PRI_iRpCount = 0;
			PRI_iMaxRpCount = OMRequest.MAX_RP_COUNT;
			PRI_oContext = oContext;
			PRI_lTimeOut = NO_RESPONSE_LIMIT;
			PRI_lTotalRps = 0L;
			PRI_lTotalRpMsgs = 0L;
			PRI_iRpItemIndex = -1;

			PRI_oCurRpList = new ArrayList();
			PRI_oFinRpList = new ArrayList();

			OMNM oNmTmp;

			if (oRqNM == null)
			{
				oNmTmp = new OMNM();
				oNmTmp.OMaddData(0, sRequest);
			}
			else
			{
				oNmTmp = oRqNM;
			}

			if (bMatchRqs)
			{
				PRI_iMark = oNmTmp.OMgetFieldCount(32760);
				PRI_sMark = Convert.ToString(this.GetHashCode());
				oNmTmp.OMaddData(32760, PRI_sMark);
			}
			else
			{
				PRI_sMark = null;
				PRI_iMark = 0;
			}

			if (bDemuxRps)
			{
				oNmTmp.OMaddField(32747);
			}

			PRI_oRqMsg = oNmTmp.OMwriteMsg();
			PRI_lStartTime = (DateTime.Now.Ticks - 621355968000000000L) / 10000L;

			this.setChanged();
		}
	}
}
