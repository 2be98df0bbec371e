/*
 * Stores numbered variable-length records by appending blocks (12-byte header, payload, 4-byte
 * trailer) to a data file named with .d, while an OMStore named with .i holds a fixed 12-byte
 * entry per record number giving block offset, payload size and a valid flag. Replacing or
 * deleting a record marks the old header and index entry INVALID in place instead of removing
 * bytes. Reads go from index entry to block and check the two against each other. OMrecreateIndex
 * rebuilds the index by scanning blocks, and OMrecreateData compacts by copying live records into
 * a new store. Helpers pass decoded entries through shared instance fields.
 */
using com.prideren.omne.om;
namespace com.prideren.zenberix.om
{
	using System;
	using System.IO;
	
	public class OMMsgStore : OMPrimal
	{
		public const string DATA_SUFFIX = ".d";
		public const string INDEX_SUFFIX = ".i";
		/// <summary>
		/// Returned by the buffer forms of OMgetFirstRec and OMgetNextRec when no further valid
		/// record exists.
		/// </summary>
		public const long NO_RECORD = (long) (- 1);
		
		/// <summary>
		/// Flag byte kept in both index entries and block headers; readIndex, readData and
		/// OMrecreateIndex treat any other value as corruption and fail with BAD_INPUT_ERROR.
		/// </summary>
		protected static byte VALID = (byte) 1;
		protected static byte INVALID = (byte) 0;
		
		/// <summary>
		/// OMrecreateData appends this and a counter to the store name to find an unused name for
		/// the compaction copy.
		/// </summary>
		protected const string TEMP_SUFFIX = "_temporary";
		
		private string PRI_sName;
		private string PRI_sDir;
		private FileInfo PRI_oFile;
		private FileStream PRI_oData;
		private OMStore PRI_oIndex;
		/// <summary>
		/// IX_LEN-byte scratch that readIndex decodes from and writeIndex encodes into.
		/// </summary>
		private OMByteBuffer PRI_oIndexBuf;
		/// <summary>
		/// Grown on demand to hold one whole block (header, payload, trailer) for readData and
		/// writeData.
		/// </summary>
		private OMByteBuffer PRI_oDataBuf;
		/// <summary>
		/// Result buffer returned by OMgetRec(long) and wrapped by the entry-returning iterators;
		/// each of those calls resets and refills it, so an earlier result shares its contents and
		/// loses them.
		/// </summary>
		private OMByteBuffer PRI_oResBuf;
		/// <summary>
		/// HDR_LEN-byte scratch for writeHdr.
		/// </summary>
		private OMByteBuffer PRI_oHdrBuf;
		private OMMsgStoreMeters PRI_oMeters;
		private int PRI_iType;
		
		private byte[] PRI_ayIx;
		private byte[] PRI_ayData;
		private byte[] PRI_ayHdr;
		/// <summary>
		/// Decoded or pending index entry: readIndex fills these, and writeIndex encodes whatever
		/// they hold, so callers set all three before calling writeIndex.
		/// </summary>
		private long PRI_lIxOffSet;
		private long PRI_lIxSize;
		private byte PRI_bIxValid;
		/// <summary>
		/// Header fields that writeHdr encodes, and that readData fills from the block it reads.
		/// </summary>
		private long PRI_lHdrSize;
		private long PRI_lHdrNum;
		private byte PRI_bHdrValid;
		/// <summary>
		/// Iteration cursor over record numbers; set to PRE_INDEX before the first read so
		/// getNextRec's pre-increment starts at 0.
		/// </summary>
		private long PRI_lCurRec;
		
		/// <summary>
		/// Every field is 4 bytes wide, so index entries and headers are 12 bytes and the trailer
		/// 4; a block with a 10-byte payload takes 12 + 10 + 4 = 26 bytes.
		/// </summary>
		protected const int IX_OFFSET_LEN = 4;
		protected const int IX_SIZE_LEN = 4;
		protected const int IX_FLAG_LEN = 4;
		protected const int HDR_SIZE_LEN = 4;
		protected const int HDR_NUM_LEN = 4;
		protected const int HDR_FLAG_LEN = 4;
		protected const int TRAILER_SIZE_LEN = 4;
		
		/// <summary>
		/// Offsets follow from the widths: size at 4 and flag at 8 in both layouts; only the first
		/// byte of each flag field is read or written.
		/// </summary>
		protected const int IX_OFFSET_OFF = 0;
		protected static int IX_SIZE_OFF = IX_OFFSET_OFF + IX_OFFSET_LEN;
		protected static int IX_FLAG_OFF = IX_SIZE_OFF + IX_SIZE_LEN;
		protected const int HDR_SIZE_OFF = 0;
		protected static int HDR_NUM_OFF = HDR_SIZE_OFF + HDR_SIZE_LEN;
		protected static int HDR_FLAG_OFF = HDR_NUM_OFF + HDR_NUM_LEN;
		protected const int TRAILER_SIZE_OFF = 0;
		
		protected static int IX_LEN = IX_OFFSET_LEN
			+ IX_SIZE_LEN + IX_FLAG_LEN;
		protected static int HDR_LEN = HDR_SIZE_LEN + HDR_NUM_LEN + HDR_FLAG_LEN;
		protected static int TRAILER_LEN = TRAILER_SIZE_LEN;
		
		protected static long PRE_INDEX = (long) (- 1);
		
		/// <summary>
		/// Opens the named store in the current directory for writing, without rebuilding the
		/// index.
		/// </summary>
		public OMMsgStore(string sName):this((string) null, sName, OMisam.WRITE, false)
		{
		}
		
		/// <summary>
		/// sDir may be null or empty, which gives a relative path. READ opens the data file
		/// read-only and refuses bRecreate; CREATE and WRITE open it read-write; all three create
		/// an empty file if none exists, and any other iType is rejected.
		/// </summary>
		public OMMsgStore(string sDir, string sName, int iType, bool bRecreate)
		{
			if (sName == null || sName.Length == 0)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMMsgStore");
			}
			
			if (sDir != null && sDir.Length > 0)
			{
				PRI_oFile = new FileInfo(sDir + "\\" + sName + DATA_SUFFIX);
			}
			else
			{
				PRI_oFile = new FileInfo(sName + DATA_SUFFIX);
			}
			try
			{
				switch (iType)
				{
					
					case OMisam.READ: 
						if (bRecreate)
						{
							throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMMsgStore");
						}
						PRI_oData = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.Read);
						break;
					
					
					case OMisam.CREATE: 
					case OMisam.WRITE: 
						PRI_oData = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
						break;
					
					
					default: 
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMMsgStore");
					}
			}
			catch (System.ArgumentException)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMMsgStore");
			}
			catch (System.IO.FileNotFoundException)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMMsgStore");
			}
			catch (System.Security.SecurityException)
			{
				throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMMsgStore");
			}
			
			
			PRI_sName = sName;
			PRI_sDir = sDir;
			PRI_oIndexBuf = new OMByteBuffer(IX_LEN);
			PRI_oHdrBuf = new OMByteBuffer(HDR_LEN);
			PRI_oDataBuf = new OMByteBuffer();
			PRI_oResBuf = new OMByteBuffer();
			PRI_oMeters = new OMMsgStoreMeters();
			PRI_iType = iType;
			
			// With bRecreate the index is rebuilt from the data file instead of being opened as it
			// is; on failure the data stream is closed before the error is rethrown as
			// CREATE_ERROR.
			if (bRecreate)
			{
				try
				{
					OMrecreateIndex();
				}
				catch (OMException e)
				{
					try
					{
						PRI_oData.Close();
					}
					catch (System.Exception)
					{
						// ignoring
					}
					throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR, this, "OMMsgStore");
				}
			}
			else
			{
				try
				{
					PRI_oIndex = new OMStore(sDir, sName + INDEX_SUFFIX, iType, IX_LEN);
					// A nonempty data file with an empty index means the index does not describe
					// it; that empty index is removed and opening fails, while opening with
					// bRecreate true rebuilds it instead.
					if (PRI_oData.Length != 0 && PRI_oIndex.OMgetNumRecs() == 0)
					{
						try
						{
							PRI_oIndex.OMdelete();
							PRI_oIndex.OMclose();
						}
						catch (System.Exception)
						{
							// ignoring
						}
						throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMMsgStore");
					}
				}
				catch (OMException e)
				{
					// Index failures close the data stream before the error is rethrown wrapped as
					// CREATE_ERROR.
					try
					{
						PRI_oData.Close();
					}
					catch (System.Exception)
					{
						// ignoring
					}
					throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR, this, "OMMsgStore");
				}
			}
		}
		
		/// <summary>
		/// Empties the store: closes and deletes the data file, recreates it empty at the same
		/// path, then resets the index store and the meters. Only CREATE and WRITE modes pass.
		/// </summary>
		public virtual void OMreset()
		{
			lock (this)
			{
				switch (PRI_iType)
				{
					case OMisam.CREATE: 
					case OMisam.WRITE: 
						break;
					
					default: 
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMreset");
					}
				
				string sDir = PRI_oFile.DirectoryName;
				string sName = PRI_oFile.Name;
				
				if (PRI_oData != null)
				{
					try
					{
						PRI_oData.Close();
					}
					catch (System.IO.IOException)
					{
						throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMreset");
					}
				}
				try
				{
					if (File.Exists(PRI_oFile.FullName))
					{
						File.Delete(PRI_oFile.FullName);
					}
				}
				catch (System.Security.SecurityException)
				{
					throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMreset");
				}
				
				// FileInfo.Name keeps the .d suffix, so the rebuilt path matches the old one.
				PRI_oFile = new FileInfo(sDir + "\\" + sName);
				try
				{
					PRI_oData = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
				}
				catch (System.ArgumentException)
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMreset");
				}
				catch (System.IO.FileNotFoundException)
				{
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMreset");
				}
				catch (System.Security.SecurityException)
				{
					throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMreset");
				}
				
				try
				{
					// If the index cannot be reset, the new empty data file is closed and removed
					// so that no data file is left without its index.
					PRI_oIndex.OMreset();
				}
				catch (OMException e)
				{
					try
					{
						PRI_oData.Close();
						if (File.Exists(PRI_oFile.FullName))
						{
							File.Delete(PRI_oFile.FullName);
						}
					}
					catch (System.Exception)
					{
						// ignoring
					}
					throw OMErrors.OMappend(e, OMErrors.CREATE_ERROR, this, "OMreset");
				}
				PRI_oMeters.OMreset();
			}
		}
		
		/// <summary>
		/// Closes and removes both files and clears the handles; after this, methods that check for
		/// an open data stream fail with NO_HANDLE_ERROR.
		/// </summary>
		public virtual void  OMdelete()
		{
			lock (this)
			{
				switch (PRI_iType)
				{
					
					case OMisam.CREATE: 
					case OMisam.WRITE: 
						break;
					
					default: 
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdelete");
					}
				
				if (PRI_oData != null)
				{
					try
					{
						PRI_oData.Close();
					}
					catch (System.IO.IOException)
					{
						throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMdelete");
					}
				}
				try
				{
					if (File.Exists(PRI_oFile.FullName))
					{
						File.Delete(PRI_oFile.FullName);
					}
				}
				catch (System.Security.SecurityException)
				{
					throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMdelete");
				}
				PRI_oIndex.OMdelete();
				PRI_oIndex = null;
				PRI_oData = null;
			}
		}
		
		/// <summary>
		/// Closes both files but leaves them on disk, then clears the data and index handles.
		/// </summary>
		public virtual void OMclose()
		{
			lock (this)
			{
				if (PRI_oData != null)
				{
					try
					{
						PRI_oData.Close();
					}
					catch (System.IO.IOException)
					{
						throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMdelete");
					}
				}
				PRI_oIndex.OMclose();
				PRI_oIndex = null;
				PRI_oData = null;
			}
		}
		
		/// <summary>
		/// Renames both files within the data file's directory: the data file is closed, moved to
		/// the new name plus .d and reopened read-write, then the index store is renamed to the new
		/// name plus .i. Fails with ALREADY_EXISTS_ERROR when File.Exists finds the new name plus
		/// .d.
		/// </summary>
		public virtual void OMrename(System.String sName)
		{
			lock (this)
			{
				if (PRI_oData == null)
				{
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMrename");
				}
				
				switch (PRI_iType)
				{
					
					case OMisam.CREATE: 
					case OMisam.WRITE: 
						break;
					
					default: 
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrename");
					}
				
				if (sName == null || sName.Length == 0)
				{
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMrename");
				}
				
				System.String sNewName;
				
				try
				{
					if (File.Exists(sName + DATA_SUFFIX))
					{
						throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "OMrename");
					}
					
					sNewName = PRI_oFile.DirectoryName + "\\" + sName + DATA_SUFFIX;
					
					PRI_oData.Close();
					File.Move(PRI_oFile.FullName, sNewName);
					
					PRI_oFile = new FileInfo(sNewName);
					PRI_oData = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
				}
				catch (System.Security.SecurityException)
				{
					throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMrename");
				}
				catch (System.IO.IOException)
				{
					// A failed move or reopen can leave the stream closed, so it is reopened at
					// whatever path PRI_oFile holds (the old one if the move failed, the new one
					// if only the reopen did) before IO_ERROR is raised.
					if (!PRI_oData.CanRead)
					{
						try
						{
							PRI_oData = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
						}
						catch (System.Exception)
						{
							// ignoring
						}
					}
					throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMrename");
				}
				catch (System.UnauthorizedAccessException)
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrename");
				}
				catch (System.NotSupportedException)
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrename");
				}
				
				PRI_oIndex.OMrename(sName + INDEX_SUFFIX);
			}
		}
		
		/// <summary>
		/// Throws the index away and rebuilds it by walking the data file block by block from
		/// offset 0. Each header gives payload size, record number and flag, and the next block
		/// starts HDR_LEN + size + TRAILER_LEN bytes later. VALID blocks get an index entry at
		/// their record number; INVALID ones are skipped.
		/// </summary>
		public void  OMrecreateIndex()
		{
			lock (this)
			{
				if (PRI_oData == null)
				{
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMrecreateIndex");
				}
				
				switch (PRI_iType)
				{
					
					case OMisam.CREATE: 
					case OMisam.WRITE: 
						break;
					
					default: 
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrecreateIndex");
					}
				
				if (PRI_oIndex != null)
				{
					PRI_oIndex.OMdelete();
				}
				
				var oHdrBuf = new OMByteBuffer(HDR_LEN);
				
				PRI_oIndex = new OMStore(PRI_sDir, PRI_sName + INDEX_SUFFIX, PRI_iType, IX_LEN);
				
				long lDataLen;
				
				try
				{
					lDataLen = PRI_oData.Length;
				}
				catch (System.IO.IOException)
				{
					throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMrecreateIndex");
				}
				
				long lCurPtr = 0;
				long lCurLeft = lDataLen - lCurPtr;
				byte[] ayHdr = oHdrBuf.OMgetData();
				long lDataSize;
				long lRec;
				long lNextPtr;
				byte iFlag;
				
				oHdrBuf.OMsetCurLen(HDR_LEN);
				try
				{
					PRI_oData.Seek(0, 0);
				}
				catch (System.IO.EndOfStreamException)
				{
					throw OMErrors.OMcreate(OMErrors.OS_ERROR, this, "OMrecreateIndex");
				}
				catch (System.IO.IOException)
				{
					throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMrecreateIndex");
				}
				// Example: blocks with 10- and 5-byte payloads sit at offsets 0 and 26 and end at
				// 47; once lCurPtr reaches 47 in a 47-byte file, lCurLeft is 0 and the loop stops.
				while (lCurLeft > 0)
				{
					// A remainder shorter than a header, or a block running past the end of the
					// file, marks the file as truncated and fails with BAD_INPUT_ERROR.
					if (lCurLeft < HDR_LEN)
					{
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrecreateIndex");
					}
					try
					{
						PRI_oData.Read(oHdrBuf.OMgetData(), 0, HDR_LEN);
					}
					catch (System.IO.EndOfStreamException)
					{
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrecreateIndex");
					}
					catch (System.IO.IOException)
					{
						throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMrecreateIndex");
					}
					lDataSize   = OMMisc.OMconvertBytesToUInt(ayHdr, HDR_SIZE_OFF);
					lRec        = OMMisc.OMconvertBytesToUInt(ayHdr, HDR_NUM_OFF);
					iFlag       = ayHdr[HDR_FLAG_OFF];
					
					// Length of the whole block, header and trailer included, counted from
					// lCurPtr.
					lNextPtr = HDR_LEN + lDataSize + TRAILER_LEN;
					if (lNextPtr > lCurLeft)
					{
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrecreateIndex");
					}
					
					// Only the current copy of a record is VALID, since putRec and OMdelRec mark
					// superseded headers INVALID; should two VALID blocks share a number, the
					// later block's writeIndex runs last.
					if (iFlag == VALID)
					{
						PRI_lIxOffSet = lCurPtr;
						PRI_lIxSize   = lDataSize;
						PRI_bIxValid  = VALID;
						
						writeIndex(lRec);
					}
					else if (iFlag != INVALID)
					{
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrecreateIndex");
					}
					
					try
					{
						PRI_oData.Seek(lCurPtr + lNextPtr, 0);
					}
					catch (System.IO.IOException)
					{
						throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMrecreateIndex");
					}
					lCurPtr += lNextPtr;
					lCurLeft = lDataLen - lCurPtr;
				}
			}
		}
		
		/// <summary>
		/// Compacts the data file: every live record is copied into a new store, which leaves the
		/// invalidated blocks behind, then this store's files are deleted and the copy is renamed
		/// into place. Reading needs READ or WRITE mode and writing needs CREATE or WRITE, so the
		/// copy only passes those checks in WRITE mode.
		/// </summary>
		public void  OMrecreateData()
		{
			lock (this)
			{
				OMMsgStore oNewStore = null;
				OMMsgStoreEntry oEntry;
				string sTempName;
				int iTempNum = 0;
				bool bCreatedNew = false;
				bool bSwapped = false;
				bool bDeletedOld = false;
				bool bFail = false;
				OMException oFail = null;
				
				if (PRI_oData == null)
				{
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMrecreateData");
				}
				
				switch (PRI_iType)
				{
					
					case OMisam.CREATE: 
					case OMisam.WRITE: 
						break;
					
					default: 
						throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrecreateData");
					}
				
				try
				{
					// Tries the name with _temporary0, _temporary1 and so on until one opens with
					// an empty data file and an empty index; stores that already hold data are
					// closed and left on disk.
					while (!bCreatedNew)
					{
						sTempName = PRI_sName + TEMP_SUFFIX + iTempNum;
						oNewStore = new OMMsgStore(PRI_sDir, sTempName, PRI_iType, false);
						
						if (oNewStore.PRI_oData.Length == 0 && oNewStore.PRI_oIndex.OMgetNumRecs() == 0)
						{
							bCreatedNew = true;
						}
						else
						{
							oNewStore.OMclose();
							iTempNum++;
						}
					} // choose non-existing name;
					
					for (oEntry = OMgetFirstRec(); oEntry != null; oEntry = OMgetNextRec())
					{
						oNewStore.OMputRec(oEntry.OMgetRecNum(), oEntry.OMgetBuf());
					}
					// From here on the original files may be gone, so the cleanup below deletes
					// the new store only while bDeletedOld is still false.
					bDeletedOld = true;
					OMdelete();
					oNewStore.OMrename(PRI_sName);
					// Takes over the copy's file and handles; suppressing its finalizer stops that
					// object from closing the streams this store now owns.
					PRI_oFile = oNewStore.PRI_oFile;
					PRI_oData = oNewStore.PRI_oData;
					PRI_oIndex = oNewStore.PRI_oIndex;
					GC.SuppressFinalize(oNewStore);
					bSwapped = true;
					OMresetMeters();
				}
				catch (OMException e)
				{
					bFail = true;
					oFail = OMErrors.OMappend(e, OMErrors.UNSPECIFIED_ERROR, this, "OMrecreateData");
				}
				catch (System.Exception)
				{
					bFail = true;
					oFail = OMErrors.OMcreate(OMErrors.UNSPECIFIED_ERROR, this, "OMrecreateData");
				}
				finally
				{
					// On any failure before the swap, the temporary store is closed, and also
					// deleted if the originals were not yet touched; the saved error is rethrown
					// afterwards.
					if (!bSwapped && oNewStore != null)
					{
						try
						{
							if (!bDeletedOld)
							{
								oNewStore.OMdelete();
							}
							oNewStore.OMclose();
						}
						catch (System.Exception)
						{
							// ignoring
						}
					}
					if (bFail)
					{
						throw oFail;
					}
				}
			}
		}
		
		public virtual System.String OMgetName()
		{
			return PRI_sName;
		}
		
		public virtual int OMgetType()
		{
			return PRI_iType;
		}
		
		/// <summary>
		/// Returns the shared result buffer (see PRI_oResBuf). A missing or deleted record appends
		/// nothing, because getRec's false result is not passed on. Only READ and WRITE modes pass.
		/// </summary>
		public virtual OMByteBuffer OMgetRec(long lRec)
		{
			switch (PRI_iType)
			{
				
				case OMisam.READ: 
				case OMisam.WRITE: 
					break;
				
				default: 
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetRec");
				}
			
			PRI_oResBuf.OMreset();
			
			getRec(lRec, PRI_oResBuf);
			return PRI_oResBuf;
		}
		
		/// <summary>
		/// Appends the record's payload to the caller's buffer without clearing it first; a missing
		/// or deleted record appends nothing and is not reported.
		/// </summary>
		public virtual void OMgetRec(long lRec, OMByteBuffer oBuffer)
		{
			switch (PRI_iType)
			{
				
				case OMisam.READ: 
				case OMisam.WRITE: 
					break;
				
				default: 
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetRec");
				}
			
			if (oBuffer == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMgetRec");
			}
			
			getRec(lRec, oBuffer);
		}
		
		/// <summary>
		/// Stores or replaces a record; only CREATE and WRITE modes pass.
		/// </summary>
		public virtual void OMputRec(System.Int64 lRec, OMByteBuffer oBuffer)
		{
			switch (PRI_iType)
			{
				
				default: 
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMputRec");
				
				
				case OMisam.CREATE: 
				case OMisam.WRITE: 
					if (oBuffer == null)
					{
						throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMputRec");
					}
					putRec(lRec, oBuffer);
					break;
				}
		}
		
		/// <summary>
		/// Deletes by setting the flag to INVALID in both the index entry and the block header,
		/// leaving offset and size as they are, so lookups and OMrecreateIndex both skip it; only
		/// OMrecreateData reclaims the space. Returns false if the record is absent or already
		/// deleted.
		/// </summary>
		public virtual bool OMdelRec(long lRec)
		{
			if (PRI_oData == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMdelRec");
			}
			
			switch (PRI_iType)
			{
				
				case OMisam.CREATE: 
				case OMisam.WRITE: 
					break;
				
				default: 
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdelRec");
				}
			
			if (lRec < 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdelRec");
			}
			
			if (!readIndex(lRec))
			{
				return false;
			}
			
			PRI_bIxValid = INVALID;
			writeIndex(lRec);
			
			PRI_lHdrSize    = PRI_lIxSize;
			PRI_lHdrNum     = lRec;
			PRI_bHdrValid   = INVALID;
			writeHdr(PRI_lIxOffSet);
			
			PRI_oMeters.OMincDeletions();
			return true;
		}
		
		/// <summary>
		/// Restarts iteration by putting the cursor before record 0, then returns the first valid
		/// record with its number, or null. The entry holds the shared result buffer, so the next
		/// such call overwrites its contents.
		/// </summary>
		public virtual OMMsgStoreEntry OMgetFirstRec()
		{
			switch (PRI_iType)
			{
				
				case OMisam.READ: 
				case OMisam.WRITE: 
					break;
				
				default: 
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetFirstRec");
				}
			
			PRI_oResBuf.OMreset();
			PRI_lCurRec = PRE_INDEX;
			if (getNextRec(PRI_oResBuf))
			{
				return new OMMsgStoreEntry(PRI_oResBuf, PRI_lCurRec);
			}
			else
			{
				return null;
			}
		}
		
		/// <summary>
		/// Buffer form: appends the first valid record to oBuffer and returns its number, or
		/// NO_RECORD.
		/// </summary>
		public virtual long OMgetFirstRec(OMByteBuffer oBuffer)
		{
			switch (PRI_iType)
			{
				
				case OMisam.READ: 
				case OMisam.WRITE: 
					break;
				
				default: 
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetFirstRec");
				}
			
			if (oBuffer == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMgetFirstRec");
			}
			
			PRI_lCurRec = PRE_INDEX;
			if (getNextRec(oBuffer))
			{
				return PRI_lCurRec;
			}
			else
			{
				return NO_RECORD;
			}
		}
		
		/// <summary>
		/// Continues from the cursor left by the previous iteration call; the returned entry shares
		/// the result buffer, as OMgetFirstRec's does.
		/// </summary>
		public virtual OMMsgStoreEntry OMgetNextRec()
		{
			switch (PRI_iType)
			{
				
				case OMisam.READ: 
				case OMisam.WRITE: 
					break;
				
				default: 
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetNextRec");
				}
			
			PRI_oResBuf.OMreset();
			if (getNextRec(PRI_oResBuf))
			{
				return new OMMsgStoreEntry(PRI_oResBuf, PRI_lCurRec);
			}
			else
			{
				return null;
			}
		}
		
		public virtual long OMgetNextRec(OMByteBuffer oBuffer)
		{
			switch (PRI_iType)
			{
				
				case OMisam.READ: 
				case OMisam.WRITE: 
					break;
				
				default: 
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetNextRec");
				}
			
			if (oBuffer == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMgetNextRec");
			}
			
			if (getNextRec(oBuffer))
			{
				return PRI_lCurRec;
			}
			else
			{
				return NO_RECORD;
			}
		}
		
		public virtual OMMsgStoreMeters OMgetMeters()
		{
			return PRI_oMeters;
		}
		
		public virtual void OMresetMeters()
		{
			PRI_oMeters.OMreset();
		}
		
		/// <summary>
		/// Looks up the index entry, reads and checks the block, then appends its payload, which
		/// starts HDR_LEN bytes into the block, to oBuf. Returns false without appending if
		/// readIndex or readData returns false.
		/// </summary>
		protected internal virtual bool getRec(long lRec, OMByteBuffer oBuf)
		{
			if (PRI_oData == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getRec");
			}
			
			if (lRec < 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "getRec");
			}
			
			if (!readIndex(lRec))
			{
				return false;
			}
			if (!readData(lRec))
			{
				return false;
			}
			oBuf.OMappend(PRI_ayData, (int) PRI_lIxSize, HDR_LEN);
			PRI_oMeters.OMincFetches();
			return true;
		}
		
		/// <summary>
		/// Appends the new block at the end of the data file and points the index at it. An
		/// existing valid copy first has its header marked INVALID in place, so OMrecreateIndex and
		/// OMrecreateData scans don't bring it back. Example: in an empty store, record 3 with 10
		/// bytes takes bytes 0–25, entries 0–2 become INVALID fillers, and entry 3 gets offset 26 −
		/// 12 − 4 − 10 = 0 and size 10.
		/// </summary>
		protected internal virtual void putRec(long lRec, OMByteBuffer oBuf)
		{
			if (PRI_oData == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "putRec");
			}
			
			if (readIndex(lRec))
			{
				PRI_lHdrSize    = PRI_lIxSize;
				PRI_lHdrNum     = lRec;
				PRI_bHdrValid   = INVALID;
				writeHdr(PRI_lIxOffSet);
			}
			writeData(lRec, oBuf);
			
			// Filler entries for the numbers from the index's record count up to lRec − 1 keep the
			// index dense; each has zero offset, zero size and INVALID.
			PRI_lIxSize     = 0;
			PRI_lIxOffSet   = 0;
			PRI_bIxValid    = INVALID;
			for (int i = (int) PRI_oIndex.OMgetNumRecs(); i < lRec; i++)
			{
				writeIndex(i);
			}
			try
			{
				// The block was just appended, so it starts at the file length minus the block
				// length.
				PRI_lIxOffSet = PRI_oData.Length - HDR_LEN - TRAILER_LEN - oBuf.OMgetCurLen();
			}
			catch (System.IO.IOException)
			{
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "putRec");
			}
			PRI_lIxSize     = oBuf.OMgetCurLen();
			PRI_bIxValid    = VALID;
			writeIndex(lRec);
			PRI_oMeters.OMincStores();
		}
		
		/// <summary>
		/// Decodes the index entry for lRec into the PRI_lIx fields. Returns false for a number the
		/// index store reports as NO_DATA_ERROR or for an INVALID entry. Other store errors are
		/// rethrown, and an unknown flag, a negative offset or a non-positive size fail with
		/// BAD_INPUT_ERROR.
		/// </summary>
		protected internal virtual bool readIndex(long lRec)
		{
			PRI_oIndexBuf.OMreset();
			try
			{
				PRI_oIndex.OMgetRec(lRec, PRI_oIndexBuf);
			}
			catch (OMException e)
			{
				if (e.OMgetLastError() == OMErrors.NO_DATA_ERROR)
				{
					return false;
				}
				else
				{
					throw e;
				}
			}
			
			PRI_ayIx        = PRI_oIndexBuf.OMgetData();
			PRI_lIxOffSet   = OMMisc.OMconvertBytesToUInt(PRI_ayIx, IX_OFFSET_OFF);
			PRI_lIxSize     = OMMisc.OMconvertBytesToUInt(PRI_ayIx, IX_SIZE_OFF);
			PRI_bIxValid    = PRI_ayIx[IX_FLAG_OFF];
			
			if (PRI_bIxValid == INVALID)
			{
				return false;
			}
			
			if (PRI_bIxValid != VALID)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "readIndex");
			}
			
			if (PRI_lIxOffSet < 0 || PRI_lIxSize <= 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "readIndex");
			}
			
			return true;
		}
		
		/// <summary>
		/// Reads the whole block at the offset set by the last readIndex and decodes its header
		/// into the PRI_lHdr fields. An INVALID header returns false; a header whose number or size
		/// differs from the index entry fails with BAD_INPUT_ERROR, which catches an index pointing
		/// at the wrong block.
		/// </summary>
		protected internal virtual bool readData(long lRec)
		{
			int dataLen = HDR_LEN + (int) PRI_lIxSize + TRAILER_LEN;
			PRI_oDataBuf.OMreset();
			if (PRI_oDataBuf.OMgetPhysLen() < dataLen)
			{
				PRI_oDataBuf.OMgrow(dataLen);
			}
			try
			{
				PRI_oData.Seek(PRI_lIxOffSet, 0);
				PRI_oData.Read(PRI_oDataBuf.OMgetData(), 0, dataLen);
			}
			catch (System.IO.EndOfStreamException)
			{
				return false;
			}
			catch (System.IO.IOException)
			{
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "readData");
			}
			PRI_oDataBuf.OMsetCurLen(dataLen);
			PRI_ayData = PRI_oDataBuf.OMgetData();
			PRI_lHdrSize    = OMMisc.OMconvertBytesToUInt(PRI_ayData, HDR_SIZE_OFF);
			PRI_lHdrNum     = OMMisc.OMconvertBytesToUInt(PRI_ayData, HDR_NUM_OFF);
			PRI_bHdrValid   = PRI_ayData[HDR_FLAG_OFF];
			
			if (PRI_bHdrValid == INVALID)
			{
				return false;
			}
			
			if (PRI_bHdrValid != VALID)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "readData");
			}
			
			if (PRI_lHdrNum != lRec || PRI_lHdrSize != PRI_lIxSize)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "readData");
			}
			
			return true;
		}
		
		/// <summary>
		/// Encodes the current PRI_lIx fields as an index entry and stores it at lRec.
		/// </summary>
		protected internal virtual void writeIndex(long lRec)
		{
			PRI_ayIx = PRI_oIndexBuf.OMgetData();
			OMMisc.OMconvertUIntToBytes(PRI_ayIx, IX_OFFSET_OFF, PRI_lIxOffSet);
			OMMisc.OMconvertUIntToBytes(PRI_ayIx, IX_SIZE_OFF, PRI_lIxSize);
			PRI_ayIx[IX_FLAG_OFF] = PRI_bIxValid;
			PRI_oIndexBuf.OMsetCurLen(IX_LEN);
			PRI_oIndex.OMputRec(lRec, PRI_oIndexBuf);
		}
		
		/// <summary>
		/// Overwrites the 12-byte header at lOffSet from the PRI_lHdr fields and leaves payload and
		/// trailer untouched; this is how a block is invalidated in place.
		/// </summary>
		protected internal virtual void writeHdr(long lOffSet)
		{
			PRI_ayHdr = PRI_oHdrBuf.OMgetData();
			OMMisc.OMconvertUIntToBytes(PRI_ayHdr, HDR_SIZE_OFF, PRI_lHdrSize);
			OMMisc.OMconvertUIntToBytes(PRI_ayHdr, HDR_NUM_OFF, PRI_lHdrNum);
			PRI_ayHdr[HDR_FLAG_OFF] = PRI_bHdrValid;
			PRI_oHdrBuf.OMsetCurLen(HDR_LEN);
			try
			{
				PRI_oData.Seek(lOffSet, 0);
				PRI_oData.Write(PRI_ayHdr, 0, HDR_LEN);
			}
			catch (System.IO.IOException)
			{
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "writeHdr");
			}
		}
		
		/// <summary>
		/// Builds a block in PRI_oDataBuf (a header with payload size, record number and VALID,
		/// then the payload, then a 4-byte trailer word) and appends it at the end of the file.
		/// </summary>
		protected internal virtual void writeData(long lRec, OMByteBuffer oBuf)
		{
			PRI_oDataBuf.OMreset();
			if (PRI_oDataBuf.OMgetPhysLen() < HDR_LEN + oBuf.OMgetCurLen() + TRAILER_LEN)
			{
				PRI_oDataBuf.OMgrow(HDR_LEN + oBuf.OMgetCurLen() + TRAILER_LEN);
			}
			PRI_ayData = PRI_oDataBuf.OMgetData();
			OMMisc.OMconvertUIntToBytes(PRI_ayData, HDR_SIZE_OFF, oBuf.OMgetCurLen());
			OMMisc.OMconvertUIntToBytes(PRI_ayData, HDR_NUM_OFF, lRec);
			PRI_ayData[HDR_FLAG_OFF] = VALID;
			PRI_oDataBuf.OMsetCurLen(HDR_LEN);
			PRI_oDataBuf.OMappend(oBuf);
			OMMisc.OMconvertUIntToBytes(PRI_ayData, PRI_oDataBuf.OMgetCurLen(), TRAILER_SIZE_LEN);
			
			PRI_oDataBuf.OMsetCurLen(HDR_LEN + oBuf.OMgetCurLen() + TRAILER_LEN);
			try
			{
				PRI_oData.Seek(PRI_oData.Length, 0);
				PRI_oData.Write(PRI_ayData, 0, PRI_oDataBuf.OMgetCurLen());
			}
			catch (System.IO.IOException)
			{
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "writeData");
			}
		}
		
		/// <summary>
		/// Moves the cursor to the next number with a valid index entry, then reads its block and
		/// appends the payload. The loop pre-increments, so from PRE_INDEX the first number tried
		/// is 0; once the cursor reaches the index record count, false is returned. A valid index
		/// entry whose block is not VALID fails with NO_DATA_ERROR.
		/// </summary>
		protected internal virtual bool getNextRec(OMByteBuffer oBuf)
		{
			if (PRI_oData == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getNextRec");
			}
			
			while (PRI_lCurRec < PRI_oIndex.OMgetNumRecs())
			{
				if (readIndex(PRI_lCurRec = PRI_lCurRec + 1))
				{
					break;
				}
			}
			if (PRI_lCurRec == PRI_oIndex.OMgetNumRecs())
			{
				return false;
			}
			
			if (!readData(PRI_lCurRec))
			{
				throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "getNextRec");
			}
			oBuf.OMappend(PRI_ayData, (int) PRI_lIxSize, HDR_LEN);
			PRI_oMeters.OMincFetches();
			return true;
		}
		
		/// <summary>
		/// Closes the data stream and passes the index to extinguish if either handle is still
		/// held.
		/// </summary>
		~OMMsgStore()
		{
			if (PRI_oData != null)
			{
				try
				{
					PRI_oData.Close();
					PRI_oData = null;
				}
				catch (System.Exception)
				{
					// ignoring
				}
			}
			if (PRI_oIndex != null)
			{
				PRI_oIndex.extinguish();
				PRI_oIndex = null;
			}
		}
	}
}
