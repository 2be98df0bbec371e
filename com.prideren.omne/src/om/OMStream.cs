using System;
using System.Net;

namespace com.prideren.omne.om
{

	// --------------------
	// CLASS : OMStream
	// --------------------

	/// <summary>
	/// * This class <code>OMStream</code> represents a member of the 
	/// * family of classes that abstracts 
	/// * a transport, in the communication sense of the word. An <code>OMStream</code>
	/// * can assume many forms, each with its specialized function. Many instances
	/// * of <code>OMStream</code> may coexist within an application to serve each
	/// * a multitude of purposes. For each transporting need,
	/// * the user of this API will define an <code>OMStream</code>.
	/// * 
	/// * This class <code>OMStream</code> abstracts the transport of data and permits 
	/// * safe moving of essential data between peers on a communication line. It distills
	/// * down essential requirements of sending and receiving structured data. It
	/// * integrates well with an <code>OMGraphSchema</code>, consuming or producing from it 
	/// * data encoded per the schema it reflects. In a sense, it bridges the semantic
	/// * chasm created by the existence of an OMGraph with its own syntax and the
	/// * physical existence of data. In the process of bridging, it performs
	/// * sufficient validation or cross-validation within itself.
	/// * 
	/// * @see com.prideren.omne.om.OMGraphSchema
	/// * @see com.prideren.omne.om.OMStreamMeters
	/// 
	/// * @version 11.0
	/// 
	/// </summary>

	public class OMStream : OMRawStream
	{

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param none 
		/// </summary>
		///
		public OMStream()
		{

			initOMStream();

		}

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param oIn - StreamReader to be used by this OMStream instance
		/// </summary>
		///
		public OMStream(System.IO.StreamReader oIn) : base(oIn)
		{

			initOMStream();

		}

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param oOut - StreamWriter to be used by this OMStream instance
		/// </summary>
		///
		public OMStream(System.IO.StreamWriter oOut) : base(oOut)
		{

			initOMStream();

		}

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param oIn - StreamReader to used by this OMStream instance
		/// * @param oOut - StreamWriter to be used by this OMStream instance
		/// 
		/// </summary>
		///
		public OMStream(System.IO.StreamReader oIn, System.IO.StreamWriter oOut) : base(oIn, oOut)
		{

			initOMStream();

		}

////////////////////////////////////////////////////////////////////////////
// Group: Input/Output stream Methods
////////////////////////////////////////////////////////////////////////////



		/// <summary>
		/// **
		/// * Gets message from this OMStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// 
		/// * @return OMMessage - message from this OMStream instance
		/// </summary>
		///
		public virtual OMMessage OMgetMessage()
		{

			OMMessage oMsg = null;
			OMByteBuffer oBuf = null;


			if (PRO_iType == OUTPUTONLY)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMgetMessage");
			}

			oBuf = unwrapMessage();

			if (oBuf == null)
			{
				return null;
			}

			oMsg = new OMMessage(oBuf, false);

			PRO_oMeters.OMincLogicalReads();

			return oMsg;

		} // OMgetMessage method

		/// <summary>
		/// **
		/// * Gets message as raw buffer from this OMStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// 
		/// * @return OMByteBuffer - buffer with message from this OMStream instance
		/// </summary>
		///
		public virtual OMByteBuffer OMgetBuf()
		{

			OMByteBuffer oBuf = null;


			if (PRO_iType == OUTPUTONLY)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMgetBuf");
			}

			oBuf = unwrapMessage();

			if (oBuf == null)
			{
				return null;
			}

			PRO_oMeters.OMincLogicalReads();

			return oBuf;

		} // OMgetBuf method

		/// <summary>
		/// **
		/// * Gets message as buffer in the parameter list from this OMStream instance <p>
		/// * 			
		/// * 
		/// * @param oBuf - buffer to be filled with data from next message
		/// 
		/// * @return boolean - flag, true if buffer has data, false if no data
		/// </summary>
		///
		public virtual bool OMgetBuf(OMByteBuffer oBuf)
		{

			if (PRO_iType == OUTPUTONLY)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMgetBuf");
			}

			if (!unwrapMessage(oBuf))
			{
				return false;
			}

			PRO_oMeters.OMincLogicalReads();

			return true;

		} // OMgetBuf method

		/// <summary>
		/// **
		/// * Gets message from this OMStream instance directly <p>
		/// * 			
		/// * This function is identical to OMgetMessage except that it does not internally
		/// * buffer the characters read from the OMStream. This function can thus
		/// * guarantee that enough bytes are read before returning. This function needs to
		/// * be used when external factors, such as encryption of the incoming stream, rules
		/// * out partial reads: the decryption needs full blocks of characters for decryption, and
		/// * can not function if the bytes are fed byte by byte, which is what 
		/// * happens in internally buffered OMgetMessage.
		/// 
		/// * 
		/// * @param none
		/// 
		/// * @return OMMessage - message from this OMStream instance
		/// </summary>
		///

		public virtual OMMessage OMgetMsgDirect()
		{

			OMMessage oMsg = null;
			OMByteBuffer oBuf = null;


			if (PRO_iType == OUTPUTONLY)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMgetMsgDirect");
			}

			oBuf = unwrapMessageDirect();

			if (oBuf == null)
			{
				return null;
			}

			oMsg = new OMMessage(oBuf, false);

			PRO_oMeters.OMincLogicalReads();

			return oMsg;

		} // OMgetMsgDirect method

		/// <summary>
		/// **
		/// * Gets message as raw buffer from this OMStream instance directly <p>
		/// * 			
		/// * This function is identical to OMgetBuf except that it does not internally
		/// * buffer the characters read from the OMStream. This function can thus
		/// * guarantee that enough bytes are read before returning. This function needs to
		/// * be used when external factors, such as encryption of the incoming stream, rules
		/// * out partial reads: the decryption needs full blocks of characters for decryption, and
		/// * can not function if the bytes are fed byte by byte, which is what 
		/// * happens in internally buffered OMgetBuf.
		/// * 
		/// * 
		/// * @param none
		/// 
		/// * @return OMByteBuffer - buffer with message from this OMStream instance
		/// </summary>
		///

		public virtual OMByteBuffer OMgetBufDirect()
		{

			OMByteBuffer oBuf = null;


			if (PRO_iType == OUTPUTONLY)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMgetBufDirect");
			}

			oBuf = unwrapMessageDirect();

			if (oBuf == null)
			{
				return null;
			}

			PRO_oMeters.OMincLogicalReads();

			return oBuf;

		} // OMgetBufDirect method

		/// <summary>
		/// **
		/// * Gets message as buffer in the parameter list from this OMStream instance 
		/// * directly <p>
		/// * 			
		/// * This function is identical to OMgetBuf except that it does not internally
		/// * buffer the characters read from the OMStream. This function can thus
		/// * guarantee that enough bytes are read before returning. This function needs to
		/// * be used when external factors, such as encryption of the incoming stream, rules
		/// * out partial reads: the decryption needs full blocks of characters for decryption, and
		/// * can not function if the bytes are fed byte by byte, which is what 
		/// * happens in internally buffered OMgetBuf.
		/// * 
		/// * @param oBuf - buffer to be filled with data from next message
		/// 
		/// * @return boolean - flag, true if buffer has data, false if no data
		/// </summary>
		///

		public virtual bool OMgetBufDirect(OMByteBuffer oBuf)
		{

			if (PRO_iType == OUTPUTONLY)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMgetBufDirect");
			}

			if (!unwrapMessageDirect(oBuf))
			{
				return false;
			}

			PRO_oMeters.OMincLogicalReads();

			return true;

		} // OMgetBufDirect method

		/// <summary>
		/// **
		/// * Puts message into this OMStream instance <p>
		/// * 			
		/// * 
		/// * @param oMsg - message to be put into this OMStream instance
		/// </summary>
		///
		public virtual void OMputMessage(OMMessage oMsg)
		{

			OMByteBuffer oBuf = null;


			if (PRO_iType == INPUTONLY)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMputMessage");
			}

			if (oMsg == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMputMessage");
			}

			oBuf = wrapMessage(oMsg);

			writeBytes(oBuf.OMgetData(), oBuf.OMgetCurLen());

			PRO_oMeters.OMincLogicalWrites();

		} // OMputMessage method

		/// <summary>
		/// **
		/// * Puts message from raw buffer into this OMStream instance <p>
		/// * 			
		/// * 
		/// * @param oBuf - buffer containing message to be put into OMStream
		/// </summary>
		///
		public virtual void OMputBuf(OMByteBuffer oBuf)
		{

			OMByteBuffer oOutBuf = null;


			if (PRO_iType == INPUTONLY)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMputBuf");
			}

			if (oBuf == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMputBuf");
			}

			oOutBuf = wrapMessage(oBuf);

			writeBytes(oOutBuf.OMgetData(), oOutBuf.OMgetCurLen());

			PRO_oMeters.OMincLogicalWrites();

		} // OMputBuf method

		/// <summary>
		/// **
		/// * Closes stream of this OMStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		public virtual void OMcloseStream()
		{
			if (PRO_oIn != null)
			{
				OMcloseInputStream();
			}

			if (PRO_oOut != null)
			{
				OMcloseOutputStream();
			}
		} // OMcloseStream method

////////////////////////////////////////////////////////////////////////////
// Group: Helper Methods
////////////////////////////////////////////////////////////////////////////

		/// <summary>
		/// **
		/// * Wraps message in variable length framing <p>
		/// * 			
		/// * 
		/// * @param oMsg - message to be wrapped
		/// 
		/// * @return OMByteBuffer - variable length framed message
		/// </summary>
		///
		protected internal virtual OMByteBuffer wrapMessage(OMMessage oMsg)
		{

			int iMsgLen = 0;
			byte[] ayLenBytes = null;
			OMByteBuffer oBuf = null;

			iMsgLen = oMsg.OMgetMsgLen();

			ayLenBytes = OMMisc.OMconvertIntToBytes(iMsgLen);

			oBuf = new OMByteBuffer(iMsgLen + OS_HEADER_LEN);

			/* append the frame */
			oBuf.OMappend(ayLenBytes);
			oBuf.OMappend(oMsg.OMgetData(), iMsgLen);

			if (iMsgLen > PRO_oMeters.OMgetLargestLogicalSent())
			{
				PRO_oMeters.OMsetLargestLogicalSent(iMsgLen);
			}

			return oBuf;

		} // wrapMessage method

		/// <summary>
		/// **
		/// * Wraps message in variable length framing <p>
		/// * 			
		/// * 
		/// * @param oBuf - message to be wrapped
		/// 
		/// * @return OMByteBuffer - variable length framed message
		/// </summary>
		///

		protected internal virtual OMByteBuffer wrapMessage(OMByteBuffer oBuf)
		{

			int iMsgLen = 0;
			byte[] ayLenBytes = null;
			OMByteBuffer oNewBuf = null;

			iMsgLen = oBuf.OMgetCurLen();

			ayLenBytes = OMMisc.OMconvertIntToBytes(iMsgLen);

			oNewBuf = new OMByteBuffer(iMsgLen + OS_HEADER_LEN);

			/* append the frame */
			oNewBuf.OMappend(ayLenBytes);
			oNewBuf.OMappend(oBuf.OMgetData(), iMsgLen);

			if (iMsgLen > PRO_oMeters.OMgetLargestLogicalSent())
			{
				PRO_oMeters.OMsetLargestLogicalSent(iMsgLen);
			}

			return oNewBuf;

		} // wrapMessage method

		/// <summary>
		/// **
		/// * Unwraps message directing raw buffered read <p>
		/// * 			
		/// * 
		/// * @param none
		/// 
		/// * @return OMByteBuffer - unwrapped message
		/// </summary>
		///

		protected internal virtual OMByteBuffer unwrapMessage()
		{

			long iMsgLen = 0;
			int i1Len = 0;
			OMByteBuffer oBuf = null;


			if (!OMreadBuffered(PRO_ayHeader, OS_HEADER_LEN))
			{

				return null;

			} // read failed

			iMsgLen = OMMisc.OMconvertBytesToUInt(PRO_ayHeader);

			if (iMsgLen <= 0)
			{

				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "unwrapMessage");
			} // invalid msg len

			if (iMsgLen > System.Int32.MaxValue)
			{

				throw OMErrors.OMcreate(OMError.OM_INVALID_BUFSIZE, this, "unwrapMessage");
			} // invalid buffer size

			i1Len = (int)iMsgLen;

			oBuf = new OMByteBuffer(i1Len);

			if (iMsgLen > PRO_oMeters.OMgetLargestLogicalRcvd())
			{
				PRO_oMeters.OMsetLargestLogicalRcvd(iMsgLen);
			}

			/* read the bytes of the message */
			if (!OMreadBuffered(oBuf.OMgetData(), i1Len))
			{

				throw OMErrors.OMcreate(OMError.OM_INSTR_EXHAUST, this, "unwrapMessage");
			} // could not read all the bytes
			oBuf.OMsetCurLen(i1Len);
			return oBuf;

		} // unwrapMessage method

		/// <summary>
		/// **
		/// * Unwraps message into supplied buffer directing raw buffered read <p>
		/// * 			
		/// * 
		/// * @param oBuffer - buffer to be filled
		/// 
		/// * @return boolean - unwrapped message flag, true if buffer has data, false otherwise
		/// </summary>
		///

		protected internal virtual bool unwrapMessage(OMByteBuffer oBuffer)
		{

			long iMsgLen = 0;
			int i1Len = 0;
			int iBufPos = 0;


			if (!OMreadBuffered(PRO_ayHeader, OS_HEADER_LEN))
			{

				return false;

			} // read failed

			iMsgLen = OMMisc.OMconvertBytesToUInt(PRO_ayHeader);

			if (iMsgLen <= 0)
			{

				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "unwrapMessage");
			} // invalid msg len

			if (iMsgLen > System.Int32.MaxValue)
			{

				throw OMErrors.OMcreate(OMError.OM_INVALID_BUFSIZE, this, "unwrapMessage");
			} // invalid buffer size

			i1Len = (int)iMsgLen;

			iBufPos = oBuffer.OMgetCurLen();
			if (i1Len > (oBuffer.OMgetPhysLen() - iBufPos))
			{
				oBuffer.OMgrow(i1Len);
			}

			if (iMsgLen > PRO_oMeters.OMgetLargestLogicalRcvd())
			{
				PRO_oMeters.OMsetLargestLogicalRcvd(iMsgLen);
			}

			/* read the bytes of the message into the buffer and update current length */
			if (!OMreadBuffered(oBuffer.OMgetData(), iBufPos, i1Len))
			{

				throw OMErrors.OMcreate(OMError.OM_INSTR_EXHAUST, this, "unwrapMessage");
			} // could not read all the bytes
			oBuffer.OMsetCurLen(iBufPos + i1Len);
			return true;

		} // unwrapMessage method

		/// <summary>
		/// **
		/// * Unwraps message directing unbuffered read <p>
		/// * 			
		/// * 
		/// * This function is identical to unwrapMessage except that it does not internally
		/// * buffer the characters read from the OMStream. This function can thus
		/// * guarantee that enough bytes are read before returning. This function needs to
		/// * be used when external factors, such as encryption of the incoming stream, rules
		/// * out partial reads: the decryption needs full blocks of characters for decryption, and
		/// * can not function if the bytes are fed byte by byte, which is what 
		/// * happens in internally buffered unwrapMessage.
		/// 
		/// * 
		/// * @param non
		/// 
		/// * @return OMByteBuffer - unwrapped message
		/// </summary>
		///

		protected internal virtual OMByteBuffer unwrapMessageDirect()
		{

			long iMsgLen = 0;
			int i1Len = 0;
			OMByteBuffer oBuf = null;


			if (!OMreadDirect(PRO_ayHeader, OS_HEADER_LEN))
			{

				return null;

			} // read failed

			iMsgLen = OMMisc.OMconvertBytesToUInt(PRO_ayHeader);

			if (iMsgLen <= 0)
			{

				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "unwrapMessageDirect");
			} // invalid msg len

			if (iMsgLen > System.Int32.MaxValue)
			{

				throw OMErrors.OMcreate(OMError.OM_INVALID_BUFSIZE, this, "unwrapMessageDirect");
			} // invalid buffer size

			i1Len = (int)iMsgLen;

			oBuf = new OMByteBuffer(i1Len);

			if (iMsgLen > PRO_oMeters.OMgetLargestLogicalRcvd())
			{
				PRO_oMeters.OMsetLargestLogicalRcvd(iMsgLen);
			}

			/* read the bytes of the message */
			if (!OMreadDirect(oBuf.OMgetData(), i1Len))
			{

				throw OMErrors.OMcreate(OMError.OM_INSTR_EXHAUST, this, "unwrapMessageDirect");
			} // could not read all the bytes
			oBuf.OMsetCurLen(i1Len);
			return oBuf;

		} // unwrapMessageDirect method

		/// <summary>
		/// **
		/// * Unwraps message into supplied buffer directing unbuffered read <p>
		/// * 			
		/// * 
		/// * This function is identical to unwrapMessage except that it does not internally
		/// * buffer the characters read from the OMStream. This function can thus
		/// * guarantee that enough bytes are read before returning. This function needs to
		/// * be used when external factors, such as encryption of the incoming stream, rules
		/// * out partial reads: the decryption needs full blocks of characters for decryption, and
		/// * can not function if the bytes are fed byte by byte, which is what 
		/// * happens in internally buffered unwrapMessage.
		/// * 
		/// * @param oBuffer - buffer to be filled
		/// 
		/// * @return boolean - unwrapped message flag, true if buffer has data, false otherwise
		/// </summary>
		///

		protected internal virtual bool unwrapMessageDirect(OMByteBuffer oBuffer)
		{

			long iMsgLen = 0;
			int i1Len = 0;
			int iBufPos = 0;


			if (!OMreadDirect(PRO_ayHeader, OS_HEADER_LEN))
			{

				return false;

			} // read failed

			iMsgLen = OMMisc.OMconvertBytesToUInt(PRO_ayHeader);

			if (iMsgLen <= 0)
			{

				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "unwrapMessageDirect");
			} // invalid msg len

			if (iMsgLen > System.Int32.MaxValue)
			{

				throw OMErrors.OMcreate(OMError.OM_INVALID_BUFSIZE, this, "unwrapMessageDirect");
			} // invalid buffer size

			i1Len = (int)iMsgLen;

			iBufPos = oBuffer.OMgetCurLen();
			if (i1Len > (oBuffer.OMgetPhysLen() - iBufPos))
			{
				oBuffer.OMgrow(i1Len);
			}

			if (iMsgLen > PRO_oMeters.OMgetLargestLogicalRcvd())
			{
				PRO_oMeters.OMsetLargestLogicalRcvd(iMsgLen);
			}

			/* read the bytes of the message into the buffer and update current length */
			if (!OMreadDirect(oBuffer.OMgetData(), iBufPos, i1Len))
			{

				throw OMErrors.OMcreate(OMError.OM_INSTR_EXHAUST, this, "unwrapMessageDirect");
			} // could not read all the bytes
			oBuffer.OMsetCurLen(iBufPos + i1Len);
			return true;

		} // unwrapMessageDirect method


		/// <summary>
		/// **
		/// * Sets addresses used by this OMStream instance <p>
		/// * 			
		/// * 
		/// * @param oLocEndPoint - IPEndPoint representing the local address
		/// * @param oRemEndPoint - IPEndPoint representing the remote address
		/// </summary>
		///
		protected internal void setAddresses(IPEndPoint oLocEndPoint, IPEndPoint oRemEndPoint)
		{

			System.Net.IPAddress oLocIPAddr = null;
			System.Net.IPAddress oRemIPAddr = null;
			System.String sHostName = null;
			System.String sIPv4 = null;
			int iPort = 0;


			// Setting address of this system
			oLocIPAddr = oLocEndPoint.Address;
			iPort = oLocEndPoint.Port;
			sIPv4 = oLocIPAddr.ToString();
			sHostName = System.Net.Dns.GetHostByAddress(oLocIPAddr).HostName;
			PRO_oMeters.OMsetLocalAddress(new OMAddress(sHostName, sIPv4, iPort, oLocIPAddr));

			// Setting address of peer
			oRemIPAddr = oRemEndPoint.Address;
			iPort = oRemEndPoint.Port;
			sIPv4 = oRemIPAddr.ToString();
			sHostName = "unknown";
			try
			{
				sHostName = System.Net.Dns.GetHostByAddress(oRemIPAddr).HostName;
			}
			catch (System.Exception)
			{
				// The GetHostByAddress method may throw SocketException in case of failure
				// to resolve the IP address into a host name. In such cases, we still want
				// to have a valid OMStream even though it doesn't have a valid peer name;
				// hence, this block.
			}
			PRO_oMeters.OMsetPeerAddress(new OMAddress(sHostName, sIPv4, iPort, oRemIPAddr));

		} // setAddresses method

		/// <summary>
		/// **
		/// * Initializes this OMStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		protected internal virtual void initOMStream()
		{

			PRO_ayHeader = new byte[OS_HEADER_LEN];

		} // initOMStream method

		////////////////////////////////////////////////////////////////////////////
		// Group: Instance Variables
		////////////////////////////////////////////////////////////////////////////
		protected internal byte[] PRO_ayHeader;

		////////////////////////////////////////////////////////////////////////////
		// Group: Static Variables
		////////////////////////////////////////////////////////////////////////////
		protected internal const int OS_HEADER_LEN = 4;

	} // OMStream

} // com.prideren.omne.om
