using System;
using System.IO;
using com.prideren.zenberix.om;

namespace com.prideren.omne.om
{
/// <summary>
/// OMStore implements a random-access file to store fixed-size records..
/// </summary>
/// 
/// <remarks> OMStore implements the underlying store intended to support
/// persistent queues and the storage of system state as output when the
/// core Omneverse module is gracefully closed. This class is only a data
/// storage mechanism - it does not provide a recover mechanism. Any application
/// built to use this class must provide for queue implementation.
/// The store may be opened in one of three modes: OM_STORE_READ,
/// OM_STORE_WRITE, or OM_STORE_APPEND.
/// For read or write access, all records must be the same length
/// (otherwise Omneverse will not be able to figure out where the last record is).
/// In order to avoid running out of memory when the file is large,memory required
/// to store each record is allocated dynamically when a read or write is done.
/// This class doesn't attempt to provide a general purpose mass-storage class with
/// lots of control over file sharing, random access, etc.</remarks>
public class OMStore : OMPrimal
{
	/// <summary>
	///  the type of operations allowed on this store
	/// </summary>
	private int PRI_iType;

	/// <summary>
	///  the length of the fixed-length record
	/// </summary>
	private int PRI_iRecLen;

	/// <summary>
	///  Number of records that have been got or put, and whose file position is known
	/// </summary>
	private long PRI_lNumRecs;

	/// <summary>
	///  FileInfo object describing the file being defined
	/// </summary>
	private FileInfo PRI_oFile;

	/// <summary>
	///  to access the random access file
	/// </summary>
	private FileStream PRI_oRAFile;

	/// <summary>
	///  the buffer for holding records
	/// </summary>
	private OMByteBuffer PRI_oBuffer;

	/// <summary>
	///  the metering mechanism
	/// </summary>
	private OMStoreMeters PRI_oMeters;

	/// <summary>
	///  <tt>OMStore</tt> constructs an OMStore object given the file name, and
	///  the record length.
	///  The file is opened in OM_STORE_WRITE mode.
	/// </summary>
	/// 
	/// <param name="sFile">name of the file in which information is to be stored.</param>
	/// 
	/// <param name="iRecLen">the fixed length of each record. Must be greater than zero.</param>
	/// 
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred:  A parameter has been passed which is not valid, e. g.
	/// iRecLen <= 0 (code 9011) and the SecurityManager screened and prohibited a file access
	/// (code 1003)
	/// </exception>
	/// 
	/// <remarks> Since sDirName is null, the file will be read from the
	/// current directory.</remarks>
	public OMStore(String sFile, int iRecLen) :
		this(null, sFile, 3, iRecLen)
	{
	}

	/// <summary>
	///  <tt>OMStore</tt> constructs an OMStore object given the name of the 
	///  directory and the file to read/write records from/to in the specified mode.
	/// </summary>
	/// 
	/// <param name="sDir"> The name of the directory; must exist, else exception will be generated.
	///    If this is <tt>null</tt>, the file is assumed to be located in the
	///    current directory.</param>
	/// 
	/// <param name="sFile"> name of the file in which information is to be stored or from which it is to be read</param>
	/// 
	/// <param name="iType"> The mode in which this OMStore is to be opened: 
	/// valid values are 
	///  OM_STORE_READ, OM_STORE_WRITE, OM_STORE_APPEND</param> 
	///
	/// <param name="iRecLen"> the fixed length of each record. Must be greater than zero.</param>
	/// 
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred:  A parameter has been passed which is not valid, e.g:
	/// file name is NULL(code 9011), iRecLen <= 0 (code 9011), iType is not a valid mode
	/// (code 9011), and the SecurityManager screened and prohibited a
	/// file access (code 1003).
	/// </exception>
	///
	/// <remarks> The file is created if it does not exist yet. </remarks>
	public OMStore(String sDir, String sFile, int iType, int iRecLen)
	{
		if (sFile == null || sFile.Length == 0)
			throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMStore");

		if (iRecLen <= 0)
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMStore");

		if (sDir != null && sDir.Length > 0)
			PRI_oFile = new FileInfo(sDir + "\\" + sFile);
		else
			PRI_oFile = new FileInfo(sFile);
		
		long lLength;

		try
		{
			switch (iType)
			{
				case 1:
					PRI_oRAFile = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.Read);
					break;

				case 2:
				case 3:
					PRI_oRAFile = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
					break;

				default:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMStore");
			}
		}
		catch (System.ArgumentException exc)
		{
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMStore");
		}
		catch (System.IO.FileNotFoundException exc)
		{
			throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMStore");
		}
		catch (System.Security.SecurityException exc)
		{
			throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMStore");
		}

		try
		{
			lLength = PRI_oRAFile.Length;
		}
		catch (System.IO.IOException exc)
		{
			throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMStore");
		}
		
		if (lLength % iRecLen != 0)
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMStore");

		PRI_oBuffer = new OMByteBuffer(iRecLen);
		PRI_oMeters = new OMStoreMeters();

		PRI_iType = iType;
		PRI_iRecLen = iRecLen;
		PRI_lNumRecs = lLength / iRecLen;
	}

	/// <summary>
	/// <tt>OMreset</tt> clears the underlying file, resetting it as an empty store.
	/// </summary>
	///
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred: file is in READ mode (code 6001), file does not exist for READ mode (code 6009)
	/// and the SecurityManager screened and prohibited a file access (code 1003).
	/// </exception>
	///
	/// <remarks> In order to clear the underlying file, it is necessary to close the file, delete it, create
	/// a new File object that is identical to the old one and then reopen the file in
	/// WRITE mode.</remarks>
	public virtual void OMreset()
	{
		String sDir;		// Name of directory
		String sName;		// Name of actual file
		
		lock (this)
		{
			switch (PRI_iType)
			{
				case 1:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMreset");

				case 2:
				case 3:
					break;

				default:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMreset");
			}
			
			sDir = PRI_oFile.DirectoryName;		// Name of directory
			sName = PRI_oFile.Name;				// Name of actual file

			this.OMdelete();					// Close then delete
			PRI_oFile = new FileInfo(sDir + "\\" + sName);	// Recreate File object

			try
			{
				PRI_oRAFile = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
			}
			catch (System.ArgumentException exc)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMreset");
			}
			catch (System.IO.FileNotFoundException exc)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMreset");
			}
			catch (System.Security.SecurityException exc)
			{
				throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMreset");
			}
	
			PRI_lNumRecs = 0;
			PRI_oMeters.OMreset();
		}
	}

	/// <summary>
	/// <tt>OMdelete</tt> closes the underlying file, and deletes it.
	/// </summary>
	///      
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred: file is in READ mode (code 6001), while closing the file cuased an I/O error (code 1001)
	/// and the SecurityManager screened and prohibited a file access (code 1003).
	/// </exception>
	/// 
	/// <remarks>Once the file is reposessed, this Store can no longer be used.</remarks>		
	public virtual void OMdelete()
	{
		lock (this)
		{
			switch (PRI_iType)
			{
				case 1:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdelete");

				case 2:
				case 3:
					break;

				default:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdelete");
			}

			if (PRI_oRAFile != null)
			{
				try
				{
					PRI_oRAFile.Close();
				}
				catch (IOException exc)
				{
					throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMdelete");
				}
			}

			try
			{
				if (System.IO.File.Exists(PRI_oFile.FullName))
					System.IO.File.Delete(PRI_oFile.FullName);
			}
			catch (System.Security.SecurityException exc)
			{
				throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMdelete");
			}

			PRI_oRAFile = null;
		}
	}

	/// <summary>
	/// <tt>OMrename</tt> renames the underlying file in the same directory.
	/// </summary>
	///      
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred: file name is NULL (code 9011), file is in READ mode (code 6001), 
	/// during rename it has been detected that the specified file name already exists (code 9008), 
	/// an error was encountered while renaming the file, a I/O error(code 1001) or the SecurityManager 
	/// screened and prohibited the rename attemp (code 1003).
	/// </exception>
	public virtual void OMrename(String sName)
	{
		String sPath;		// pathname of new file
		
		lock (this)
		{
			switch (PRI_iType)
			{
				case 1:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrename");

				case 2:
				case 3:
					break;

				default:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrename");
			}

			if (sName == null || sName.Length == 0)
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMrename");

			try
			{
				if (System.IO.File.Exists(sName))
					throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "OMrename");

				sPath = PRI_oFile.DirectoryName + "\\" + sName;		// New pathname
				PRI_oRAFile.Close();								// Has to be closed for move to work
				System.IO.File.Move(PRI_oFile.FullName, sPath);
				PRI_oFile = new FileInfo(sPath);					// New File object with new name
				// Open it again for syncrhonous reads and writes
				PRI_oRAFile = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
			}
			catch (System.Security.SecurityException exc)
			{
				throw OMErrors.OMcreate(OMErrors.SECURITY_ERROR, this, "OMrename");
			}
			catch (System.IO.IOException exc)
			{
				if (!PRI_oRAFile.CanRead)
				{
					try
					{
						PRI_oRAFile = new FileStream(PRI_oFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite);
					}
					catch (System.Exception)
					{
						// ignoring
					}
				}
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMrename");
			}
			catch (System.UnauthorizedAccessException exc)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrename");
			}
			catch (System.NotSupportedException exc)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMrename");
			}
		}
	}

	/// <summary>
	/// <tt>OMclose</tt> closes the underlying file.
	/// </summary>
	///
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that while closing the file, an I/O error (code 1001)
	/// occured.
	/// </exception>
	///
	/// <remarks> If the file is not closed, the memory consumed by it will not be freed up until garbage collection
	/// occurs, as references to it might still exist somewhere.</remarks>
	public virtual void OMclose()
	{
		lock (this)
		{
			if (PRI_oRAFile != null)
			{
				try
				{
					PRI_oRAFile.Close();
				}
				catch (IOException exc)
				{
					throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "OMclose");
				}
			}

			PRI_oRAFile = null;
		}
	}


	/// <summary>
	/// <tt>OMgetRec</tt> gets a record at a certain (logical) address.
	/// </summary>
	///
	/// <param name="lRec">The address of the record to be read.</param>
	///
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred:  The file is in a mode that can't be read (code 6001)
	/// no file exists (code 6009), attempt to be read beyond end of file (code 9005)
	/// a read error occured (code 1001).
	/// </exception>
	///
	/// <remarks> The record is read into the store's own buffer, which is returned; its contents
	/// are replaced by the next call.
	/// When the file is opened for synchronous reads and writes, the contents of the file are immediately transferred (there is no buffering), so no buffer management
	/// is required on the part of the program. If an attempt is made to read beyond the
	/// current end of file such that a record cannot be retrieved, a OM_Exceeded_File exception
	/// will be thrown (once again within a OMException class). In addition, the file must be
	/// a multiple of the block size, or the OM_Illegal_Len exception will be thrown; this
	/// might happen if there was no space left on the device when an attempt was made to
	/// write, because the last part of a block might not have been written. In this case the
	/// store file would have to be viewed as an emergency store, and the information in all
	/// of the blocks up to but not including the incomplete one rescued. It probably is
	/// not worth a great deal of effort because it is unlikely that the caller will be able to
	/// deal with the information rescued in such circumstances; like any other part of Omneverse,
	/// this module is written under the assumption that if the machine fails, the data on it is
	/// expendable. </remarks>
	public virtual OMByteBuffer OMgetRec(long lRec)
	{
		OMByteBuffer oBuffer;

		lock (this)
		{
			switch (PRI_iType)
			{
				case 1:
				case 3:
					break;
				default:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetRec");
			}

			PRI_oBuffer.OMreset();
			this.getRec(lRec, PRI_oBuffer);
			oBuffer = PRI_oBuffer;
		}

		return oBuffer;
	}

	/// <summary>
	/// <tt>OMgetRec</tt> gets a record at a certain (logical) address, writing it into the
	/// provided buffer.
	/// </summary>
	///     
	/// <param name="lRec">The address of the record to be read.</param>
	///
	/// <param name="oBuffer">A reference to a buffer into which the result is copied.</param>
	///     
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred:  The file is in a mode that can't be read (code 6001)
	/// no file exists (code 6009), attempt to be read beyond end of file (code 9005)
	/// a read error occured (code 1001) or a NULL buffer was passed for result (code 9011).
	/// </exception>
	///     
	/// <remarks> The buffer is automatically grown if necessary.
	/// When the file is opened for synchronous reads and writes, the contents of the file are immediately transferred (there is no buffering), so no buffer management
	/// is required on the part of the program. If an attempt is made to read beyond the
	/// current end of file such that a record cannot be retrieved, a OM_Exceeded_File exception
	/// will be thrown (once again within a OMException class). In addition, the file must be
	/// a multiple of the block size, or the OM_Illegal_Len exception will be thrown; this
	/// might happen if there was no space left on the device when an attempt was made to
	/// write, because the last part of a block might not have been written. In this case the
	/// store file would have to be viewed as an emergency store, and the information in all
	/// of the blocks up to but not including the incomplete one rescued. It probably is
	/// not worth a great deal of effort because it is unlikely that the caller will be able to
	/// deal with the information rescued in such circumstances; like any other part of Omneverse,
	/// this module is written under the assumption that if the machine fails, the data on it is
	/// expendable.</remarks>		
	public virtual void OMgetRec(long lRec, OMByteBuffer oBuffer)
	{
		lock (this)
		{
			switch (PRI_iType)
			{
				case 1:
				case 3:
					break;
				default:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetRec");
			}

			if (oBuffer == null)
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMgetRec");

			this.getRec(lRec, oBuffer);
		}
	}

	/// <summary>
	/// <tt>OMputRec</tt> puts a record at a specified address in the file.
	/// </summary>
	///
	/// <param name="lRec">The logical address to write at.</param>
	///
	/// <param name="oBuffer">A buffer into which the bytes to write are stored.</param>
	///
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred: file is in READ mode (can't write it)(code 6001), no file exists (code 9008)
	/// a write error occured(code 1001), or a NULL buffer was passed (code 9011)
	/// </exception>
	///
	/// <remarks> When the file is opened for synchronous reads and writes, the contents of the file are immediately transferred (there is no buffering), so no buffer management
	/// is required on the part of the program. If an attempt is made to read beyond the
	/// current end of file such that a record cannot be retrieved, a OM_Exceeded_File exception
	/// will be thrown (once again within a OMException class). In addition, the file must be
	/// a multiple of the block size, or the OM_Illegal_Len exception will be thrown; this
	/// might happen if there was no space left on the device when an attempt was made to
	/// write, because the last part of a block might not have been written. In this case the
	/// store file would have to be viewed as an emergency store, and the information in all
	/// of the blocks up to but not including the incomplete one rescued. It probably is
	/// not worth a great deal of effort because it is unlikely that the caller will be able to
	/// deal with the information rescued in such circumstances; like any other part of Omneverse,
	/// this module is written under the assumption that if the machine fails, the data on it is
	/// an expendable.</remarks>		
	public virtual void OMputRec(long lRec, OMByteBuffer oBuffer)
	{
		lock (this)
		{
			switch (PRI_iType)
			{
				case 1:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMputRec");

				case 2:
				case 3:
					if (oBuffer == null)
						throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMputRec");

					this.putRec(lRec, oBuffer);
					break;

				default:
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMputRec");
			}
		}
	}

	/// <summary>
	/// <tt>OMgetRecLen</tt> returns the length of the record in this store.
	/// </summary>
	/// 
	/// <returns>The length of each record.</returns>
	public virtual int OMgetRecLen()
	{
		return PRI_iRecLen;
	}

	/// <summary>
	/// <tt>OMgetNumRecs</tt> returns the number of records in this store.
	/// </summary>
	/// 
	/// <returns>The number of records in this store.</returns>
	public virtual long OMgetNumRecs()
	{
		return PRI_lNumRecs;
	}

	/// <summary>
	/// <tt>OMgetType</tt> returns the access permissions for this store.
	/// </summary>
	/// 
	/// <returns> A code indicating READ, WRITE, or APPEND.</returns>	
	public virtual int OMgetType()
	{
		return PRI_iType;
	}


	/// <summary>
	/// <tt>OMgetName</tt> returns the name of the file associated with this store.
	/// </summary>
	/// 
	/// <returns>The name of the file associated with this OMStore.</returns>		
	public virtual String OMgetName()
	{
		return PRI_oFile.Name;
	}

	/// <summary>
	/// <tt>OMgetMeters</tt> returns the metering object associated with this store.
	/// </summary>
	///
	/// <returns>A reference to the metering information associated with this store.</returns>		
	public virtual OMStoreMeters OMgetMeters()
	{
		return PRI_oMeters;
	}

	/// <summary>
	/// <tt>OMresetMeters</tt> resets the metering data in this stroe object.
	/// </summary>
	public virtual void OMresetMeters()
	{
		PRI_oMeters.OMreset();
	}

	/// <summary>
	/// <tt>getRec</tt> attempts to access a specific record in the file. It should not be called 
	/// directly by the programmer, and has safeguards for exceptions.
	/// </summary>
	///     
	/// <param name="lRec">The logical address of the record to access.</param>
	///
	/// <param name="oBuffer">The buffer into which the access is to be stored.</param>
	///
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred:  An I/O Error has occurred while trying to seek to a randomfile
	/// position - the position is a Long value (code 1020), the specified file does not exist
	/// (code 6956), the record cannot be read since it is past the end of the file (code 9005)
	/// and an I/O error occurs while reading from the varying abstract class Stream. 
	/// </exception>
	///     
	/// <remarks>Since multiple reads can't occur simultaneously, getRec is NOT declared synchronized and
	/// must only be invoked from within the OMgetRec procedure.</remarks>		
	protected internal virtual void getRec(long lRec, OMByteBuffer oBuffer)
	{
		if (PRI_oRAFile == null)
			throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getRec");

		if (lRec > PRI_lNumRecs - 1)
			throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "getRec");

		if (lRec < 0)
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "getRec");

		int iCurLen;

		iCurLen = oBuffer.OMgetCurLen();

		if (oBuffer.OMgetPhysLen() - iCurLen < PRI_iRecLen)
			oBuffer.OMgrow(PRI_iRecLen);

		try
		{
			PRI_oRAFile.Seek(PRI_iRecLen * lRec, SeekOrigin.Begin);
			PRI_oRAFile.Read(oBuffer.OMgetData(), iCurLen, PRI_iRecLen);
		}
		catch (System.IO.EndOfStreamException exc)
		{
			throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "getRec");
		}
		catch (System.IO.IOException exc)
		{
			throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "getRec");
		}

		oBuffer.OMsetCurLen(iCurLen + PRI_iRecLen);
		PRI_oMeters.OMincFetches();
	}

	/// <summary>
	/// <tt>putRec</tt> puts bytes in a record in a file in an unsynchronized procedure.
	/// </summary>
	///
	/// <param name="lRec">The logical address of the record in the file to write to</param>
	///
	/// <param name="oBuffer">The buffer into which the results are to be placed</param>
	///
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	///  have occurred:  An I/O Error has occurred while trying to seek to a randomfile
	/// position - the position is a* Long value (code 1020),  a record cannot be written
	///  if the file does not exist, or cannot be written to a negative address in the file
	/// (code 9011)an I/O error occurs while writing to the varying abstract class Stream (code 1001)
	/// or a bad value was given for the Length (it must equal the Record length) (code 9011).
	/// </exception>
	///     
	/// <remarks> Since multiple writes can't occur simultaneously, putRec is NOT declared synchronized and
	/// must only be invoked from within the OMputRec procedure.</remarks>		
	protected internal virtual void putRec(long lRec, OMByteBuffer oBuffer)
	{
		if (PRI_oRAFile == null)
			throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "putRec");

		if (lRec < 0 || oBuffer.OMgetCurLen() != PRI_iRecLen)
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "putRec");

		try
		{
			PRI_oRAFile.Seek(PRI_iRecLen * lRec, SeekOrigin.Begin);
			PRI_oRAFile.Write(oBuffer.OMgetData(), 0, PRI_iRecLen);
		}
		catch (System.IO.IOException exc)
		{
			throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "putRec");
		}

		if (lRec > PRI_lNumRecs - 1)
			PRI_lNumRecs = lRec + 1;

		PRI_oMeters.OMincStores();
	}

	/// <summary>
	/// <tt>extinguish</tt> implements the destroer, and tries to deallocate the 
	/// resources used up by the store.
	/// </summary>
	/// 
	/// <exception cref="OMException">
	/// The associated error code and description can be located in the Error Chain
	/// when an exception occurs. It indicates that one of the following errors may
	/// have occurred:   A file-not-closed error (code 6004) An I/O error occurred while closing
	/// the file (code 1015).
	/// </exception>
	///
	/// <remarks> The finalizer calls this procedure to close the file if it exists when the store
	/// is cleaned up. This method should not be called directly.
	/// </remarks>
	protected internal virtual void extinguish()
	{
		if (PRI_oRAFile != null)
		{
			try
			{
				PRI_oRAFile.Close();
				PRI_oRAFile = null;
			}
			catch (System.Exception dc)
			{
			}
		}
	}

	~OMStore()
	{
		extinguish();
	}
}; // end of OMStore class implementation
}
