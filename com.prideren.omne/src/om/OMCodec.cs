/*
 * Reversible byte codec keyed by a passphrase. Encoding writes an 8-byte header (four magic bytes,
 * a 2-byte algorithm number and two skipped bytes), then adds one key byte to each clear byte;
 * decoding checks that header and subtracts the same key bytes. mutateKey supplies the key bytes
 * from a code phrase built from the passphrase and reworks that phrase once per passphrase length
 * of bytes, feeding the latest ciphertext back in. Both directions keep their working state in the
 * PRO_ fields, so one instance handles one call at a time.
 */
namespace com.prideren.omne.om
{
	public class OMCodec : OMPrimal
	{
		protected internal static byte[] CODEC_MAGIC = new byte[]{0xc0, 0xde, 0xed, 0xc};
		public const int CODEC_MIN_PASSPHRASE_LEN = 8;
		protected internal const int CODEC_ALGORITHM_FIRST = 1;
		protected internal const int CODEC_ALGORITHM_LAST = 1;
		protected internal const int CODEC_ALGORITHM_DEFAULT = 1;
		protected internal const int CODEC_DIRECTION_NONE = 0;
		protected internal const int CODEC_DIRECTION_ENCODE = 1;
		protected internal const int CODEC_DIRECTION_DECODE = 2;
		protected internal const int CODEC_EVOLUTE_MAGIC_1 = 7;
		protected internal const int CODEC_HEADER_SIZE = 8;
		protected internal string PRO_sPassPhrase;
		protected internal int PRO_iAlgorithm;
		protected internal int PRO_iDirection;
		/// <summary>
		/// PRO_iCodePtr indexes the coded buffer and PRO_iClearPtr the clear buffer; after the
		/// 8-byte header both advance together, one byte per step.
		/// </summary>
		protected internal int PRO_iCodePtr;
		protected internal int PRO_iClearPtr;
		/// <summary>
		/// Counts mutateKey calls since the current encode or decode began; a value of zero
		/// triggers the flip of odd code phrase bytes.
		/// </summary>
		protected internal int PRO_iMutation;
		/// <summary>
		/// Position in the code phrase of the next key byte; it cycles from 0 to passphrase length
		/// minus 1 and is not reset by OMencode or OMdecode, so it carries over between calls.
		/// </summary>
		protected internal int PRO_iKeyIndex;
		protected internal OMMessage PRO_oInMsg;
		protected internal OMByteBuffer PRO_oBuildBuffer;
		protected internal OMByteBuffer PRO_oCodePhrase;


		public OMCodec(string sPassPhrase)
		{
			if (sPassPhrase == null)
			{
				throw OMErrors.OMcreate(11, this, "OMCodec");
			}

			if (sPassPhrase.Length < CODEC_MIN_PASSPHRASE_LEN)
			{
				throw OMErrors.OMcreate(6, this, "OMCodec");
			}

			PRO_iDirection = CODEC_DIRECTION_NONE;
			PRO_sPassPhrase = sPassPhrase;

			// The code phrase holds the passphrase appended twice; mutateKey mixes all of it, but
			// only its first passphrase-length bytes serve as key bytes.
			PRO_oCodePhrase = new OMByteBuffer(2 * PRO_sPassPhrase.Length);
			PRO_oCodePhrase.OMappend(PRO_sPassPhrase);
			PRO_oCodePhrase.OMappend(PRO_sPassPhrase);
		}

		public virtual OMMessage OMdecode(OMMessage oCodedMsg)
		{
			if (oCodedMsg == null)
			{
				throw OMErrors.OMcreate(11, this, "OMdecode");
			}

			// At least one payload byte must follow the 8-byte header, so a 9-byte message decodes
			// to one byte.
			if (oCodedMsg.OMgetMsgLen() <= CODEC_HEADER_SIZE)
			{
				throw OMErrors.OMcreate(7, this, "OMdecode");
			}

			PRO_iDirection = CODEC_DIRECTION_DECODE;
			PRO_oInMsg = oCodedMsg;
			PRO_iMutation = 0;
			PRO_iCodePtr = 0;
			PRO_iClearPtr = 0;
			PRO_oBuildBuffer = new OMByteBuffer(oCodedMsg.OMgetMsgLen() - CODEC_HEADER_SIZE);

			byte[] oInBuffer, oOutBuffer, oCodePhrase;
			int iMsgLen;
			oInBuffer = PRO_oInMsg.OMgetData();
			oOutBuffer = PRO_oBuildBuffer.OMgetData();
			oCodePhrase = PRO_oCodePhrase.OMgetData();


			// readHeader validates magic and algorithm and leaves PRO_iCodePtr at 8, where the
			// payload starts.
			readHeader();

			iMsgLen = PRO_oInMsg.OMgetMsgLen();

			while (PRO_iCodePtr < iMsgLen)
			{
				mutateKey();

				// Subtraction wraps in the byte cast and undoes the encoder's addition: coded 0x05
				// with key 0xF5 gives back 0x10.
				oOutBuffer[PRO_iClearPtr] = (byte)(oInBuffer[PRO_iCodePtr] - oCodePhrase[PRO_iKeyIndex]);

				PRO_iCodePtr++;
				PRO_iClearPtr++;
			}

			PRO_oBuildBuffer.OMsetCurLen(PRO_iClearPtr);
			return new OMMessage(PRO_oBuildBuffer);
		}



		public virtual OMMessage OMencode(OMMessage oClearMsg)
		{
			if (oClearMsg == null)
			{
				throw OMErrors.OMcreate(11, this, "OMencode");
			}
			if (oClearMsg.OMgetMsgLen() <= 0)
			{
				throw OMErrors.OMcreate(7, this, "OMencode");
			}

			PRO_iDirection = CODEC_DIRECTION_ENCODE;
			PRO_iAlgorithm = CODEC_ALGORITHM_DEFAULT;
			PRO_oInMsg = oClearMsg;
			PRO_iMutation = 0;
			PRO_iCodePtr = 0;
			PRO_iClearPtr = 0;
			PRO_oBuildBuffer = new OMByteBuffer(oClearMsg.OMgetMsgLen() + CODEC_HEADER_SIZE);

			byte[] oInBuffer, oOutBuffer, oCodePhrase;
			int iMsgLen;
			oInBuffer = PRO_oInMsg.OMgetData();
			oOutBuffer = PRO_oBuildBuffer.OMgetData();
			oCodePhrase = PRO_oCodePhrase.OMgetData();


			writeHeader();

			iMsgLen = PRO_oInMsg.OMgetMsgLen();

			while (PRO_iClearPtr < iMsgLen)
			{
				mutateKey();

				// Addition wraps modulo 256 in the byte cast: clear 0x10 plus key 0xF5 gives
				// 0x105, stored as 0x05.
				oOutBuffer[PRO_iCodePtr] = (byte)(oInBuffer[PRO_iClearPtr] + oCodePhrase[PRO_iKeyIndex]);

				PRO_iCodePtr++;
				PRO_iClearPtr++;
			}

			// The coded length is payload plus header, so 20 clear bytes give 28 coded bytes.
			PRO_oBuildBuffer.OMsetCurLen(PRO_iCodePtr);
			return new OMMessage(PRO_oBuildBuffer);
		}



		protected internal virtual void mutateKey()
		{
			int i, j;
			int iKeyHash = 0;
			int iPhraseLen = 0;
			int iPassLen = 0;
			byte[] oCodePhrase = null;
			byte[] oBuffer = null;

			oCodePhrase = PRO_oCodePhrase.OMgetData();
			iPhraseLen = PRO_oCodePhrase.OMgetCurLen();
			iPassLen = PRO_sPassPhrase.Length;

			// Adding 128 modulo 256 flips the top bit of each odd-position byte; this runs on the
			// first mutateKey of every encode or decode and acts on the code phrase as earlier
			// calls left it.
			if (PRO_iMutation == 0)
			{
				for (i = 0; i < iPhraseLen; i++)
				{
					if (i % 2 != 0)
					{
						oCodePhrase[i] = (byte)((oCodePhrase[i] + 128) % 256);
					}
				}
			}

			// Both directions read ciphertext here, the output buffer when encoding and the input
			// message when decoding, so both sides feed the key from the same bytes.
			switch (PRO_iDirection)
			{
				case CODEC_DIRECTION_ENCODE:
					oBuffer = PRO_oBuildBuffer.OMgetData();
					break;
				case CODEC_DIRECTION_DECODE:
					oBuffer = PRO_oInMsg.OMgetData();
					break;
			}

			// The code phrase is reworked only when the key index is 0, that is once per
			// passphrase length of bytes.
			if (PRO_iKeyIndex == 0)
			{
				if (PRO_iMutation > 0)
				{
					// On later wraps the last passphrase-length coded bytes overwrite the start of
					// the code phrase; with an 8-character passphrase on a fresh codec the first
					// such wrap has PRO_iCodePtr 16 and copies coded bytes 8 to 15.
					for (i = 0; i < iPassLen; i++)
					{
						oCodePhrase[i] = oBuffer[PRO_iCodePtr - iPassLen + i];
					}
				}

				for (i = 0; i < iPhraseLen; i++)
				{
					// The hash is the byte sum modulo 256; adding 256 each step does not change
					// the result.
					iKeyHash += oCodePhrase[i];
					iKeyHash += 256;
					iKeyHash %= 256;
				}

				// A hash that is a multiple of 64 gets 7 added, so 128 becomes 135; the hash is
				// therefore never 0 and the next loop always shifts every byte.
				if (iKeyHash % 64 == 0)
				{
					iKeyHash += CODEC_EVOLUTE_MAGIC_1;
					iKeyHash %= 256;
				}

				for (i = 0; i < iPhraseLen; i++)
				{
					oCodePhrase[i] = (byte)(oCodePhrase[i] + iKeyHash);
					oCodePhrase[i] = (byte)(oCodePhrase[i] % 256);
				}

				for (i = 0; i < iPhraseLen; i++)
				{
					// Each byte swaps places with the byte at its own value modulo the phrase
					// length; with 16 bytes, a byte of 37 swaps with index 5.
					j = (oCodePhrase[i] + 256) % iPhraseLen;
					byte iTemp = oCodePhrase[j];
					oCodePhrase[j] = oCodePhrase[i];
					oCodePhrase[i] = iTemp;
				}
			}

			PRO_iMutation++;
			PRO_iKeyIndex++;
			PRO_iKeyIndex %= iPassLen;
		}


		protected internal virtual void readHeader()
		{
			byte[] oBuffer = new byte[2];
			int i;
			int iVal;

			// The first four bytes must equal CODEC_MAGIC, otherwise error 6 is raised.
			for (i = PRO_iCodePtr; i < (PRO_iCodePtr + 4); i++)
			{
				if (PRO_oInMsg.OMgetData()[i] != CODEC_MAGIC[i - PRO_iCodePtr])
				{
					throw OMErrors.OMcreate(6, this, "readHeader");
				}
			}

			PRO_iCodePtr += 4;

			for (i = PRO_iCodePtr; i < (PRO_iCodePtr + 2); i++)
			{
				oBuffer[i - PRO_iCodePtr] = PRO_oInMsg.OMgetData()[i];
			}

			iVal = OMMisc.OMconvertBytesToUShort(oBuffer);
			int iAlgorithm = iVal;
			// Only algorithm 1 is accepted; any other value raises error 6.
			if (iAlgorithm == CODEC_ALGORITHM_DEFAULT)
			{
				PRO_iAlgorithm = iVal;
			}
			else
			{
				throw OMErrors.OMcreate(6, this, "readHeader");
			}

			PRO_iCodePtr += 2;
			// The last two header bytes are skipped unread, and writeHeader does not write them
			// either.
			PRO_iCodePtr += 2;
		}

		protected internal virtual void writeHeader()
		{
			byte[] oBuffer;
			int i;

			for (i = PRO_iCodePtr; i < (PRO_iCodePtr + 4); i++)
			{
				PRO_oBuildBuffer.OMgetData()[i] = CODEC_MAGIC[i - PRO_iCodePtr];
			}

			PRO_iCodePtr += 4;
			oBuffer = OMMisc.OMconvertUShortToBytes(PRO_iAlgorithm);
			for (i = PRO_iCodePtr; i < (PRO_iCodePtr + 2); i++)
			{
				PRO_oBuildBuffer.OMgetData()[i] = oBuffer[i - PRO_iCodePtr];
			}

			PRO_iCodePtr += 2;
			PRO_iCodePtr += 2;
			// Setting the current length to 8 marks the header as written before payload bytes
			// follow.
			PRO_oBuildBuffer.OMsetCurLen(PRO_iCodePtr);
		}

	}

}
