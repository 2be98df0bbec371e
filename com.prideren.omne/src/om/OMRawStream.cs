using System;
using System.IO;

namespace com.prideren.omne.om
{

	// -------------------
	// CLASS : OMRawStream
	// -------------------

	public class OMRawStream : OMPrimal
	{

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// *
		/// </summary>
		///
		public OMRawStream ()
		{

			initOMRawStream ();

		}

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param oIn - StreamReader to be used by this OMRawStream instance
		/// </summary>
		///
		public OMRawStream (StreamReader oIn)
		{

			initOMRawStream (oIn);

		}

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param oOut - StreamWriter to be used by this OMRawStream instance
		/// </summary>
		///
		public OMRawStream (StreamWriter oOut)
		{

			initOMRawStream (oOut);

		}

		/// <summary>
		/// **
		/// * Constructor <p>
		/// * 			
		/// * 
		/// * @param oIn - StreamReader to be used by this OMRawStream instance
		/// * @param oOut - StreamWriter to be used by this OMRawStream instance
		/// 
		/// </summary>
		///
		public OMRawStream (StreamReader oIn, StreamWriter oOut)
		{

			initOMRawStream (oIn, oOut);

		}

		/// <summary>
		/// **
		/// * Gets name for this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// 
		/// * @return String - name of this OMRawStream instance
		/// </summary>
		///
		public virtual System.String OMgetName()
		{

			return PRO_sName;

		}

		/// <summary>
		/// **
		/// * Sets name for this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param sName - name to be set
		///
		/// 
		/// </summary>
		///
		public virtual void OMsetName(System.String sName)
		{

			PRO_sName = sName;

		}

		/// <summary>
		/// **
		/// * Gets meters for this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// 
		/// * @return OMStreamMeters - meters for this OMRawStream instance
		/// </summary>
		///
		public virtual OMStreamMeters OMgetMeters()
		{

			return PRO_oMeters;

		}

		/// <summary>
		/// **
		/// * Resets meters for this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		public virtual void OMresetMeters()
		{

			PRO_oMeters.OMreset();

		}

		/// <summary>
		/// **
		/// * Gets raw buffer for this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// 
		/// * @return OMByteBuffer representing the OMRawStream's RawBuffer
		/// </summary>
		///
		public virtual OMByteBuffer OMgetRawBuffer()
		{

			return PRO_oRawBuffer;

		}

		/// <summary>
		/// **
		/// * Closes input stream for this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		public virtual void OMcloseInputStream()
		{

			try
			{

				if (PRO_iType == OUTPUTONLY)
				{
					throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMcloseInputStream");
				}

				if (PRO_oIn == null)
				{
					throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMcloseInputStream");
				}

				try
				{
					PRO_oIn.Close();
				}
				catch (System.IO.IOException)
				{
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMcloseInputStream");
				}

				PRO_oIn = null;

			} // try catch
			catch (System.SystemException rex)
			 {

				OMMisc.OMlog(this + " RuntimeException : " + rex);
			 } // try catch

		} // OMcloseInputStream method

		////////////////////////////////////////////////////////////////////////////
		// Group: I/O Methods
		////////////////////////////////////////////////////////////////////////////


		/// <summary>
		/// **
		/// * Closes output stream for this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		public virtual void OMcloseOutputStream()
		{

			try
			{

				if (PRO_iType == INPUTONLY)
				{
					throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "OMcloseOutputStream");
				}

				if (PRO_oOut == null)
				{
					throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "OMcloseInputStream");
				}

				try
				{
					PRO_oOut.Close();
				}
				catch (System.IO.IOException)
				{
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMcloseOutputStream");
				}

				PRO_oOut = null;

			} // try
			catch (System.SystemException rex)
			 {

				OMMisc.OMlog(this + " RuntimeException : " + rex);

			 } // try catch

		} // OMcloseOutputStream method

		/// <summary>
		/// **
		/// * Initializes this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		protected internal virtual void initOMRawStream()
		{

			System.String sEnv;
			int iInitSize;

			if ((sEnv = com.prideren.omne.om.OMMisc.OMgetEnv(OMTags.INPUT_BUFFER_SIZE)) != null)
			{
				iInitSize = System.Convert.ToInt32(sEnv);
			}
			else // does not have envvar set
			 {
				iInitSize = OMTags.DEFAULT_BUFFER_SIZE;
			 } // does not have envvar set

			PRO_oMeters = new OMStreamMeters();

			PRO_oRawBuffer = new OMByteBuffer(iInitSize);

		} // initOMRawStream method

		/// <summary>
		/// **
		/// * Initializes this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param oOut - StreamWriter to be used by this OMRawStream instance
		/// </summary>
		///
		protected internal virtual void initOMRawStream(StreamWriter oOut)
		{

			if (oOut == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "initOMRawStream");
			}

			initOMRawStream();

			PRO_oIn = null;

			oOut.AutoFlush = true;

			PRO_oOut = oOut.BaseStream;

			PRO_iType = OUTPUTONLY;

		} // initOMRawStream method

////////////////////////////////////////////////////////////////////////////
// Group: Initialization Methods
////////////////////////////////////////////////////////////////////////////

		/// <summary>
		/// **
		/// * Initializes this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param oIn - StreamReader to be used by this OMRawStream instance
		/// </summary>
		///
		protected internal virtual void initOMRawStream(StreamReader oIn)
		{

			if (oIn == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "initOMRawStream");
			}

			initOMRawStream();

			PRO_oIn = oIn.BaseStream;

			PRO_oOut = null;

			PRO_iType = INPUTONLY;

		} // initOMRawStream method

		/// <summary>
		/// **
		/// * Initializes this OMRawStream instance <p>
		/// * 			
		/// * 
		/// * @param oIn - StreamReader to be used by this OMRawStream instance
		/// * @param oOut - StreamWriter to be used by this OMRawStream instance 
		/// </summary>
		///
		protected internal virtual void initOMRawStream(StreamReader oIn, StreamWriter oOut)
		{

			if (oIn == null || oOut == null)
			{
				throw OMErrors.OMcreate(OMError.OM_NULL_POINTER, this, "initOMRawStream");
			}

			initOMRawStream();

			oOut.AutoFlush = true;

			PRO_oIn = oIn.BaseStream;

			PRO_oOut = oOut.BaseStream;

			PRO_iType = INPUTOUTPUT;

		} // initOMRawStream method

		/// <summary>
		/// **
		/// * Destructor <p>
		/// * 			
		/// * 
		/// * @param none
		/// </summary>
		///
		~OMRawStream()
		{

			if (PRO_oIn != null)
			{
				try
				{
					PRO_oIn.Close();
				}
				catch (System.Exception)
				{
				} // close stale input stream

				PRO_oIn = null;
			} // close stale input stream

			if (PRO_oOut != null)
			{
				try
				{
					PRO_oOut.Close();
				}
				catch (System.Exception)
				{
				} // close stale output stream

				PRO_oOut = null;
			} // close stale output stream

		} // destructor

		/// <summary>
		/// **
		/// * Writes all bytes in buffer <p>
		/// *	
		/// * 
		/// * @param ayData - contains bytes to be written
		/// </summary>
		///
		protected internal virtual void writeBytes(byte[] ayData)
		{

			int iLen;

			iLen = ayData.Length;

			try
			{

				PRO_oOut.Write(ayData, 0, iLen);

				if (iLen > PRO_oMeters.OMgetLargestPhysicalSent())
				{
					PRO_oMeters.OMsetLargestPhysicalSent(iLen);
				}

				PRO_oMeters.OMincPhysicalWrites();

				PRO_oMeters.OMincBytesSent(iLen);

			} // try
			catch (System.NullReferenceException)
			 {
				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "writeBytes");
			 } // catch null pointer
			catch (System.IO.IOException)
			 {
				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "initOMRawStream");
			 }

		} // writeBytes method

////////////////////////////////////////////////////////////////////////////
// Group: helper methods
////////////////////////////////////////////////////////////////////////////

		/// <summary>
		/// **
		/// * Writes bytes from beginning of buffer <p>
		/// *	
		/// * 
		/// * @param ayData - contains bytes to be written
		/// * @param iLen - number of bytes to be written starting from beginning
		/// </summary>
		///
		protected internal virtual void writeBytes(byte[] ayData, int iLen)
		{

			if (iLen > ayData.Length)
			{
				throw OMErrors.OMcreate(OMError.OM_INVALID_OP, this, "writeBytes");
			}

			try
			{

				PRO_oOut.Write(ayData, 0, iLen);

				if (iLen > PRO_oMeters.OMgetLargestPhysicalSent())
				{
					PRO_oMeters.OMsetLargestPhysicalSent(iLen);
				}

				PRO_oMeters.OMincPhysicalWrites();

				PRO_oMeters.OMincBytesSent(iLen);

			} // try
			catch (System.IO.IOException)
			 {
				throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "writeBytes");
			 } // try

		} // writeBytes method

		/// <summary>
		/// **
		/// * Read bytes directly into buffer <p>
		/// *	
		/// * 
		/// * @param ayData - buffer to be read bytes into
		/// * @param iLength - number of bytes to be read
		/// </summary>
		///
		public virtual bool OMreadBuffered(byte[] ayData, int iLength)
		{

			byte[] ayOverFlow;
			int iCurLen;
			int iPhysLen;
			int iDataNeeded;
			int iLastRead;
			int iReqRead;
			int iNumRead;

			int iRead = 0;
			int i = 0;
			int iGrowSize = 0;
			int iRemainingInBuff = 0;
			int iRelevantPartPos = 0;


			iCurLen = PRO_oRawBuffer.OMgetCurLen();
			iRemainingInBuff = iCurLen - PRO_iOffset;

			/*   if we have enough data, just get it from the internal buffer   */
			if (iRemainingInBuff >= iLength)
			{

				ayOverFlow = PRO_oRawBuffer.OMgetData();

				Array.Copy(ayOverFlow, PRO_iOffset, ayData, 0, iLength);

				PRO_iOffset += iLength;

				if (PRO_iOffset == iCurLen)
				{
					PRO_oRawBuffer.OMreset();
					PRO_iOffset = 0;
				}

				return true;

			} // if we have enough data

			iPhysLen = PRO_oRawBuffer.OMgetPhysLen();

			/*   we have some data or will get some before the buffer overflows   */
			iDataNeeded = iLength - iRemainingInBuff;

			iRelevantPartPos = 0;

			if (iDataNeeded > (iPhysLen - iCurLen))
			{

				ayOverFlow = PRO_oRawBuffer.OMgetData();

				Array.Copy(ayOverFlow, PRO_iOffset, ayData, 0, iRemainingInBuff);

				iRelevantPartPos = iRemainingInBuff;

				PRO_oRawBuffer.OMreset();
				PRO_iOffset = 0;

				iCurLen = 0;

				if (iDataNeeded > iPhysLen)
				{

					if (iDataNeeded <= (2 * iPhysLen))
					{
						iGrowSize = 2 * iPhysLen;
					}
					else
					{
						iGrowSize = iDataNeeded;
					}

					PRO_oRawBuffer.OMgrow(iGrowSize);
					iPhysLen = PRO_oRawBuffer.OMgetPhysLen();
					iCurLen = PRO_oRawBuffer.OMgetCurLen();

				} // need to grow buffer

			} // need to preserve relevant part

			iReqRead = iPhysLen - iCurLen;

			ayOverFlow = PRO_oRawBuffer.OMgetData();

			i = iCurLen;

			iNumRead = 0;

			while (iNumRead < iDataNeeded)
			{

				try
				{

					iRead = PRO_oIn.Read(ayOverFlow, i, iReqRead);

					if (iRead == 0)
					{
						PRO_oRawBuffer.OMsetCurLen(i);
						return false;
					}

					PRO_oMeters.OMincPhysicalReads();

					PRO_oMeters.OMincBytesRecv(iRead);

					if (iRead > PRO_oMeters.OMgetLargestPhysicalRcvd())
					{
						PRO_oMeters.OMsetLargestPhysicalRcvd(iRead);
					}

				} // try
				catch (System.NullReferenceException)
				 {
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMreadBuffered");
				 } // catch null pointer
				catch (System.IO.IOException)
				 {
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMreadBuffered");
				 } // catch IOException (READ ONLY, O.K.)

				iLastRead = iRead;

				i = i + iLastRead;

				iNumRead = iNumRead + iLastRead;

				iReqRead = iReqRead - iLastRead;

			} // while need to read more until length is reached

			PRO_oRawBuffer.OMsetCurLen(i);

			Array.Copy(ayOverFlow, PRO_iOffset, ayData, iRelevantPartPos, iLength - iRelevantPartPos);

			PRO_iOffset += iLength - iRelevantPartPos;

			if (PRO_iOffset == i)
			{
				PRO_oRawBuffer.OMreset();
				PRO_iOffset = 0;
			}

			return true;

		} // OMreadBuffered( byte[], int )


		/// <summary>
		/// **
		/// * Read bytes directly into buffer <p>
		/// *	
		/// * 
		/// * @param ayData - buffer to be read bytes into
		/// * @param iOffSet - where to start writing bytes at
		/// * @param iLength - number of bytes to be read
		/// </summary>
		///
		public virtual bool OMreadBuffered(byte[] ayData, int iOffSet, int iLength)
		{

			byte[] ayOverFlow;
			int iCurLen;
			int iPhysLen;
			int iDataNeeded;
			int iLastRead;
			int iReqRead;
			int iNumRead;

			int iRead = 0;
			int i = 0;
			int iGrowSize = 0;
			int iRemainingInBuff = 0;
			int iRelevantPartPos = 0;


			iCurLen = PRO_oRawBuffer.OMgetCurLen();
			iRemainingInBuff = iCurLen - PRO_iOffset;

			/*   if we have enough data, just get it from the internal buffer   */
			if (iRemainingInBuff >= iLength)
			{

				ayOverFlow = PRO_oRawBuffer.OMgetData();

				Array.Copy(ayOverFlow, PRO_iOffset, ayData, iOffSet, iLength);

				PRO_iOffset += iLength;

				if (PRO_iOffset == iCurLen)
				{
					PRO_oRawBuffer.OMreset();
					PRO_iOffset = 0;
				}

				return true;

			} // if we have enough data

			iPhysLen = PRO_oRawBuffer.OMgetPhysLen();

			/*   we have some data or will get some before the buffer overflows   */
			iDataNeeded = iLength - iRemainingInBuff;

			iRelevantPartPos = 0;

			if (iDataNeeded > (iPhysLen - iCurLen))
			{

				ayOverFlow = PRO_oRawBuffer.OMgetData();

				Array.Copy(ayOverFlow, PRO_iOffset, ayData, iOffSet, iRemainingInBuff);

				iRelevantPartPos = iRemainingInBuff;

				PRO_oRawBuffer.OMreset();
				PRO_iOffset = 0;

				iCurLen = 0;

				if (iDataNeeded > iPhysLen)
				{

					if (iDataNeeded <= (2 * iPhysLen))
					{
						iGrowSize = 2 * iPhysLen;
					}
					else
					{
						iGrowSize = iDataNeeded;
					}

					PRO_oRawBuffer.OMgrow(iGrowSize);
					iPhysLen = PRO_oRawBuffer.OMgetPhysLen();
					iCurLen = PRO_oRawBuffer.OMgetCurLen();

				} // need to grow buffer

			} // need to preserve relevant part

			iReqRead = iPhysLen - iCurLen;

			ayOverFlow = PRO_oRawBuffer.OMgetData();

			i = iCurLen;

			iNumRead = 0;

			while (iNumRead < iDataNeeded)
			{

				try
				{

					iRead = PRO_oIn.Read(ayOverFlow, i, iReqRead);

					if (iRead == 0)
					{
						PRO_oRawBuffer.OMsetCurLen(i);
						return false;
					}

					PRO_oMeters.OMincPhysicalReads();

					PRO_oMeters.OMincBytesRecv(iRead);

					if (iRead > PRO_oMeters.OMgetLargestPhysicalRcvd())
					{
						PRO_oMeters.OMsetLargestPhysicalRcvd(iRead);
					}

				} // try
				catch (System.NullReferenceException)
				 {
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMreadBuffered");
				 } // catch null pointer
				catch (System.IO.IOException)
				 {
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMreadBuffered");
				 } // catch IOException (READ ONLY, O.K.)

				iLastRead = iRead;

				i = i + iLastRead;

				iNumRead = iNumRead + iLastRead;

				iReqRead = iReqRead - iLastRead;

			} // while need to read more until length is reached

			PRO_oRawBuffer.OMsetCurLen(i);

			Array.Copy(ayOverFlow, PRO_iOffset, ayData, iRelevantPartPos + iOffSet, iLength - iRelevantPartPos);

			PRO_iOffset += iLength - iRelevantPartPos;

			if (PRO_iOffset == i)
			{
				PRO_oRawBuffer.OMreset();
				PRO_iOffset = 0;
			}

			return true;

		} // OMreadBuffered( byte[], int, int )

		/// <summary>
		/// **
		/// * Read bytes directly into buffer <p>
		/// *	
		/// * 
		/// * @param ayData - buffer to be read bytes into
		/// * @param iLength - number of bytes to be read
		/// </summary>
		///
		public virtual bool OMreadDirect(byte[] ayData, int iLength)
		{

			int iRead = 0;
			int iReqRead;
			int iNumRead;
			int i = 0;

			iReqRead = iLength;

			iNumRead = 0;

			while (iNumRead < iLength)
			{

				try
				{

					iRead = PRO_oIn.Read(ayData, i, iReqRead);

					if (iRead <= 0)
					{
						return false;
					}

					PRO_oMeters.OMincPhysicalReads();

					PRO_oMeters.OMincBytesRecv(iRead);

					if (iRead > PRO_oMeters.OMgetLargestPhysicalRcvd())
					{
						PRO_oMeters.OMsetLargestPhysicalRcvd(iRead);
					}

				} // try
				catch (System.NullReferenceException)
				 {
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMreadDirect");
				 } // catch null pointer
				catch (System.IO.IOException)
				 {
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMreadDirect");
				 } // catch IOException (READ ONLY, O.K.)

				i = i + iRead;

				iNumRead = iNumRead + iRead;

				iReqRead = iReqRead - iRead;

			} // while need to read more until length is reached

			return true;

		} // OMreadDirect( byte[], int )

		/// <summary>
		/// **
		/// * Read bytes while emptying raw buffer <p>
		/// *	
		/// * 
		/// * @param ayData - buffer to be read bytes into
		/// * @param iOffSet - where to start writing bytes at
		/// * @param iLength - number of bytes to be read
		/// </summary>
		///
		public virtual bool OMreadDirect(byte[] ayData, int iOffSet, int iLength)
		{

			int iRead = 0;
			int iReqRead;
			int iNumRead;
			int i = 0;

			iReqRead = iLength;

			iNumRead = 0;

			while (iNumRead < iLength)
			{

				try
				{

					iRead = PRO_oIn.Read(ayData, iOffSet + i, iReqRead);

					if (iRead <= 0)
					{
						return false;
					}

					PRO_oMeters.OMincPhysicalReads();

					PRO_oMeters.OMincBytesRecv(iRead);

					if (iRead > PRO_oMeters.OMgetLargestPhysicalRcvd())
					{
						PRO_oMeters.OMsetLargestPhysicalRcvd(iRead);
					}

				} // try
				catch (System.NullReferenceException)
				 {
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMreadDirect");
				 } // catch null pointer
				catch (System.IO.IOException)
				 {
					throw OMErrors.OMcreate(OMError.OM_INSTR_FAILED, this, "OMreadDirect");
				 } // catch IOException (READ ONLY, O.K.)

				i = i + iRead;

				iNumRead = iNumRead + iRead;

				iReqRead = iReqRead - iRead;

			} // while need to read more until length is reached

			return true;

		} // OMreadDirect

		/////////////////////////////////////////////////////////////
		// Group: Instance Variables
		/////////////////////////////////////////////////////////////
		protected internal int PRO_iType;
		protected internal int PRO_iOffset;
		protected internal Stream PRO_oIn;
		protected internal Stream PRO_oOut;
		protected internal OMStreamMeters PRO_oMeters;
		protected internal OMByteBuffer PRO_oRawBuffer;
		protected internal System.String PRO_sName;

	} // OMRawStream

} // com.prideren.omne.om
