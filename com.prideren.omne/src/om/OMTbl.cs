/*
 * Keeps a growable two-dimensional table of byte buffers, stored as rows of TblVal cells, and
 * moves it between memory and three kinds of file. A format file is read whole by readFmtFile into
 * PRO_oBuffer and parsed by loadFmt; it lists column names with optional defaults. An ini file can
 * be parsed by loadIni only after a format is loaded, and it fills one row per "/" section by
 * matching names to format positions. A table file of length-prefixed binary messages is read and
 * written one row per message by loadRowFromTbl and writeRowFromTbl. Every write goes through
 * updateItem, which grows rows and columns on demand and keeps PRO_oColCount and PRO_iNumItems in
 * step with PRO_oTable.
 */
using System;
using System.Text;
using System.Collections;
namespace com.prideren.omne.om
{
	/// <summary> Reference class. Defines a two-dimensional table of byte arrays.
	/// Note that any calls to methods which take an item index have an
	/// underlying implementation that handles the conversion of a
	/// given item name to an item index.
	/// </summary>
	
	public class OMTbl : OMPrimal
	{
        /// <summary>
        /// Runs only once until OMclearFmt resets the flag; if loadFmt fails, the flag stays false,
        /// but PRO_oFormat may keep the entries already added before the failure.
        /// </summary>
        public virtual void OMloadFmt(System.String sFileName)
		{
			if (sFileName == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMloadFmt");
			}
			if (PRO_yLoadedFmt)
			{
				throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "OMloadFmt");
			}
			// Must come before loadFmt, which parses whatever readFmtFile left in PRO_oBuffer.
			readFmtFile(sFileName);
			try
			{
				loadFmt();
			}
			catch (OMException e)
			{
				throw OMErrors.OMappend(e, OMErrors.BAD_INPUT_ERROR, this, "OMloadFmt");
			}
			PRO_yLoadedFmt = true;
		}
        /// <summary>
        /// Needs a loaded format because loadRowFromIni maps each ini name to a column by its
        /// position in PRO_oFormat; each call appends its rows after the existing ones.
        /// </summary>
        public virtual void OMloadIni(System.String sFileName)
		{
			if (sFileName == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMloadIni");
			}
			if (!PRO_yLoadedFmt)
			{
				throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMloadIni");
			}
			readIniFile(sFileName);
			try
			{
				loadIni();
			}
			catch (OMException e)
			{
				throw OMErrors.OMappend(e, OMErrors.BAD_INPUT_ERROR, this, "OMloadIni");
			}
		}
        /// <summary>
        /// Each message from the stream holds one row in the layout written by writeRowFromTbl;
        /// values are merged into the current table, so loading onto a non-empty table overwrites
        /// only the cells named in the file.
        /// </summary>
        public virtual void OMloadTbl(System.String sFileName)
		{
			OMMessage oMsg = null;
			if (sFileName == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMloadTbl");
			}
			PRO_oTblFile = new OMFileStream(1, sFileName, "input_table_file");
			while ((oMsg = PRO_oTblFile.OMgetMessage()) != null)
			{
				loadRowFromTbl(oMsg);
			}
			PRO_oTblFile.OMcloseStream();
		}

		/// <summary> Dump the data in this table in
		/// a printable format.
		/// 
		/// </summary>
		/// <exception cref="OMException">int  _OM_EXCEPTION<p>
		/// Out of memory<br></exception>
		public virtual void OMdump()
		{
			StringBuilder oBuf = new StringBuilder();
			OMdump(oBuf);
			Console.Out.WriteLine(oBuf.ToString());
		}
		
        /// <summary>
        /// A row with no defined cell prints nothing, not even its row header; a cell is labelled
        /// by the format name at its column when a format is loaded and has that many entries,
        /// otherwise as "col j".
        /// </summary>
        public virtual void OMdump(StringBuilder oBuf)
		{
			oBuf.Append("<OMTbl> (" + GetHashCode() + ")\n");
			for (int i = 0; i < PRO_oColCount.Count; i++)
			{
				TblVal oVal;
				string sFmt;
				FmtVal oFmtVal;
				
				int iCnt = (int) PRO_oColCount[i];
				ArrayList oRow = (ArrayList) PRO_oTable[i];
				bool yPrintRow = false;
				for (int j = 0; j < iCnt; j++)
				{
					oVal = (TblVal) oRow[j];
					if (oVal.isDefined())
					{
						if (!yPrintRow)
						{
							oBuf.Append("row " + i + " : \n");
							yPrintRow = true;
						}
						if (PRO_yLoadedFmt)
						{
							if (PRO_oFormat.Count >= (j + 1))
							{
								oFmtVal = (FmtVal) PRO_oFormat[j];
								sFmt = "\t" + oFmtVal.Fmt;
							}
							else
							{
								sFmt = "\tcol " + j;
							}
						}
						else
						{
							sFmt = "\tcol " + j;
						}
						oBuf.Append(sFmt + " : " + oVal.Val.OMgetDataString() + "\n");
					}
				}
			}
		}
		
        public virtual void OMdumpFmt()
		{
			StringBuilder oBuf = new StringBuilder();
			OMdumpFmt(oBuf);
			Console.Out.WriteLine(oBuf.ToString());
		}
		
        public virtual void OMdumpFmt(StringBuilder oBuf)
		{
			FmtVal oVal;
			for (int i = 0; i < PRO_oFormat.Count; i++)
			{
				oVal = (FmtVal) PRO_oFormat[i];
				oBuf.Append("Format # " + i + "  : " + oVal.Fmt + "\nhas default : " + oVal.hasDef()
					 + "\nDefault     : " + oVal.Def + "\n\n\n");
			}
		}

        /// <summary>
        /// Rows without any defined cell produce no message, so a reload recreates inner empty rows
        /// through updateItem's row growth but not trailing ones.
        /// </summary>
        public virtual void OMwriteTbl(System.String sFileName)
		{
			if (sFileName == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMwriteTbl");
			}
			PRO_oTblFile = new OMFileStream(2, sFileName, "output_table_file");
			for (int i = 0, iMax = OMgetNumRows(); i < iMax; i++)
			{
				writeRowFromTbl(i);
			}
			PRO_oTblFile.OMcloseStream();
		}
        /// <summary>
        /// Leaves the table data untouched; only the column names and defaults are dropped, and
        /// OMloadFmt may then run again.
        /// </summary>
        public virtual void OMclearFmt()
		{
			PRO_oFormat = new ArrayList();
			PRO_yLoadedFmt = false;
		}
        public virtual string OMgetItem(int iRow, int iCol)
		{
			// The || chain short-circuits, so OMgetNumCols, which throws for a row out of range,
			// is reached only for a valid iRow.
			if ((iRow < 0) || (iCol < 0) || (iRow > OMgetNumRows() - 1) || (iCol > OMgetNumCols(iRow) - 1))
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetItem");
			}
			ArrayList oCol = (ArrayList) PRO_oTable[iRow];
			TblVal oVal = (TblVal) oCol[iCol];
			// A cell inside the row's bounds may still be the undefined placeholder left by
			// padding or deletion.
			if (!oVal.isDefined())
			{
				throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMgetItem");
			}
			return oVal.Val.OMgetDataString();
		}
        /// <summary>
        /// Same checks as OMgetItem, but answers false instead of throwing for any out-of-range or
        /// undefined cell.
        /// </summary>
        public virtual bool OMisDefined(int iRow, int iCol)
		{
			if ((iRow < 0) || (iCol < 0) || (iRow > OMgetNumRows() - 1) || (iCol > OMgetNumCols(iRow) - 1))
			{
				return false;
			}
			ArrayList oCol = (ArrayList) PRO_oTable[iRow];
			TblVal oVal = (TblVal) oCol[iCol];
			if (!oVal.isDefined())
			{
				return false;
			}
			return true;
		}
		
		
		
        /// <summary>
        /// Only the lower bounds are checked here; indices past the current size are accepted and
        /// the table grows to hold them.
        /// </summary>
        public virtual void OMupdateItem(int iRow, int iCol, string sValue)
		{
			if (sValue == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMupdateItem");
			}
			if ((iRow < 0) || (iCol < 0))
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMupdateItem");
			}
			updateItem(iRow, iCol, OMMisc.OMtoBytes(sValue));
		}
        public virtual void OMdeleteItem(int iRow, int iCol)
		{
			if ((iRow < 0) || (iCol < 0) || (iRow > OMgetNumRows() - 1) || (iCol > OMgetNumCols(iRow) - 1))
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdeleteItem");
			}
			ArrayList oCol = (ArrayList) PRO_oTable[iRow];
			TblVal oVal = (TblVal) oCol[iCol];
			if (!oVal.isDefined())
			{
				throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMdeleteItem");
			}
			// The cell becomes the shared undefined marker rather than being removed, so the row
			// keeps its length and later column indices do not shift.
			oCol[iCol] = PRO_oEmptyVal;
			// Balances the increment made when the cell became defined.
			PRO_iNumItems--;
		}
        public virtual void OMdeleteRow(int iRow)
		{
			if ((iRow < 0) || (iRow > OMgetNumRows() - 1))
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdeleteRow");
			}
			// First set all items in the row to undefined
			for (int i = 0; i < OMgetNumCols(iRow); i++)
			{
				try
				{
					OMdeleteItem(iRow, i);
				}
				catch (OMException e)
				{
					// We ignore any UNDEFINED exceptions, as we still need
					// to delete the row.
					if (e.OMgetLastError() != OMErrors.NO_DATA_ERROR)
					{
						throw e;
					}
				}
			}
			// Then just add another empty row
			ArrayList oCol;
			// create the row
			oCol = new ArrayList(DEF_COLS);
			for (int j = 0; j < DEF_COLS; j++)
			{
				oCol.Add(PRO_oEmptyVal);
			}
			PRO_oTable.Add(oCol);
			PRO_oColCount.Add(DEF_COLS);
		}
        /// <summary>
        /// The row count comes from PRO_oColCount, which addRow and OMclearTbl keep at one entry
        /// per row of PRO_oTable.
        /// </summary>
        public virtual int OMgetNumRows()
		{
			return PRO_oColCount.Count;
		}
        public virtual int OMgetNumItems()
		{
			return PRO_iNumItems;
		}
        /// <summary>
        /// An index past the last row gives NO_DATA_ERROR rather than BAD_INPUT_ERROR, so a missing
        /// row can be told apart from a negative index.
        /// </summary>
        public virtual int OMgetNumCols(int iRow)
		{
			ArrayList oCol = null;
			if (iRow < 0)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetNumCols");
			}
			if ((iRow + 1) > PRO_oColCount.Count)
			{
				throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMgetNumCols");
			}
			oCol = (ArrayList) PRO_oTable[iRow];
			return oCol.Count;
		}
		/// <summary>
		/// Every new cell refers to the same PRO_oEmptyVal; later writes replace the list slot
		/// rather than changing that object.
		/// </summary>
		protected internal virtual void  addRow(int iNumCols)
		{
			ArrayList oCol = new ArrayList(iNumCols);
			for (int i = 0; i < iNumCols; i++)
			{
				oCol.Add(PRO_oEmptyVal);
			}
			PRO_oTable.Add(oCol);
			PRO_oColCount.Add(iNumCols);
		}
		/// <summary>
		/// Reads the whole file into a fresh PRO_oBuffer and sets its current length to the file
		/// length. FileNotFoundException derives from IOException, so it must be caught first to
		/// map a missing file to NO_DATA_ERROR rather than IO_ERROR.
		/// </summary>
		protected internal virtual void  readFmtFile(System.String sFileName)
		{
			try
			{
				int iLength;
				PRO_oFmtFile = new System.IO.FileStream(sFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read);
				iLength = (int) PRO_oFmtFile.Length;
				PRO_oBuffer = new OMByteBuffer(iLength);
				PRO_oFmtFile.Read(PRO_oBuffer.OMgetData(), 0, iLength);
				PRO_oBuffer.OMsetCurLen(iLength);
				PRO_oFmtFile.Close();
			}
			catch (System.IO.FileNotFoundException)
			{
				throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "readFmtFile");
			}
			catch (System.IO.IOException)
			{
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "readFmtFile");
			}
		}
		/// <summary>
		/// Same as readFmtFile, but for the ini file; it replaces PRO_oBuffer, so loadIni must run
		/// before another file is read.
		/// </summary>
		protected internal virtual void  readIniFile(System.String sFileName)
		{
			try
			{
				int iLength;
				PRO_oIniFile = new System.IO.FileStream(sFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read);
				iLength = (int) PRO_oIniFile.Length;
				PRO_oBuffer = new OMByteBuffer(iLength);
				PRO_oIniFile.Read(PRO_oBuffer.OMgetData(), 0, iLength);
				PRO_oBuffer.OMsetCurLen(iLength);
				PRO_oIniFile.Close();
			}
			catch (System.IO.FileNotFoundException)
			{
				throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "readIniFile");
			}
			catch (System.IO.IOException)
			{
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "readIniFile");
			}
		}
		/// <summary>
		/// Each token is a column name; when the next token is the ":" separator, the token after
		/// it becomes that column's default. For the token sequence a : x b this adds (a, default
		/// x) and then (b, no default). A trailing ":" with no value is rejected, and because
		/// entries are appended, column numbers follow the order of names in the file.
		/// </summary>
		protected internal virtual void  loadFmt()
		{
			System.String sNext;
			System.String sPeek;
			System.String sValue;
			FmtVal oFmtVal;
			bool yHasDef;
			PRO_oTokenizer.OMsetStream(PRO_oBuffer.OMgetDataString());
			while (PRO_oTokenizer.OMhasMoreTokens())
			{
				yHasDef = false;
				sValue = null;
				sNext = PRO_oTokenizer.OMgetNextToken();
				if (PRO_oTokenizer.OMhasMoreTokens())
				{
					sPeek = PRO_oTokenizer.OMpeekNextToken();
					if (sPeek.CompareTo(TBL_DEFAULT_SEPARATOR) == 0)
					{
						// we have a default value
						PRO_oTokenizer.OMgetNextToken();
						if (PRO_oTokenizer.OMhasMoreTokens())
						{
							sValue = PRO_oTokenizer.OMgetNextToken();
						}
						else
						{
							throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMloadFmt");
						}
						yHasDef = true;
					}
				}
                
				if (yHasDef)
				{
					oFmtVal = new FmtVal(sNext, true, sValue);
				}
				else
				{
					oFmtVal = new FmtVal(sNext, false, null);
				}
				PRO_oFormat.Add(oFmtVal);
			}
		}
		/// <summary>
		/// The buffer must open with "/" and each section must start with it; loadRowFromIni
		/// consumes tokens up to the next "/" or the end, so each pass handles one row.
		/// </summary>
		protected internal virtual void  loadIni()
		{
			System.String sNext;
			PRO_oTokenizer.OMsetStream(PRO_oBuffer.OMgetDataString());
			while (PRO_oTokenizer.OMhasMoreTokens())
			{
				sNext = PRO_oTokenizer.OMgetNextToken();
				if (sNext.CompareTo(TBL_ROW_INITIALIZER) != 0)
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "loadIni");
				}
				loadRowFromIni();
				
			}
		}
		protected internal virtual void  loadRowFromTbl(OMMessage oMsg)
		{
			long lRow, lCol, lLen;
			System.String sItem;
			int iOffset = 0;
			byte[] ayTmp = new byte[4];
			// Layout is a 4-byte row index, then zero or more groups of a 4-byte column, a 4-byte
			// length and that many value bytes; row 3 holding "ab" in column 1 takes 4+4+4+2 = 14
			// bytes.
			if (oMsg.OMgetMsgLen() < 4)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "loadRowFromTbl");
			}
			byte[] ayMsg = oMsg.OMgetData();
			for (int i = 0; i < 4; i++)
			{
				ayTmp[i] = ayMsg[iOffset + i];
			}
			lRow = OMMisc.OMconvertBytesToUInt(ayTmp);
			iOffset += 4;
			// Each field is checked against the bytes remaining before it is read, so a truncated
			// message gives BAD_INPUT_ERROR.
			while (iOffset < ayMsg.Length)
			{
				if ((ayMsg.Length - iOffset) < 4)
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "loadRowFromTbl");
				}
				for (int i = 0; i < 4; i++)
				{
					ayTmp[i] = ayMsg[iOffset + i];
				}
				lCol = OMMisc.OMconvertBytesToUInt(ayTmp);
				iOffset += 4;
                
				if ((ayMsg.Length - iOffset) < 4)
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "loadRowFromTbl");
				}
				for (int i = 0; i < 4; i++)
				{
					ayTmp[i] = ayMsg[iOffset + i];
				}
				lLen = OMMisc.OMconvertBytesToUInt(ayTmp);
				iOffset += 4;
				if ((ayMsg.Length - iOffset) < lLen)
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "loadRowFromTbl");
				}
                
				sItem = OMMisc.OMtoString(ayMsg, iOffset, (int) lLen);
				iOffset += (int) lLen;
				// Values go through OMupdateItem, so a row or column index past the current size
				// grows the table.
				OMupdateItem((int) lRow, (int) lCol, sItem);
			}
            
		}
		/// <summary>
		/// The new row's index is the current row count, so the row is appended; if it ends up with
		/// no value and no default, nothing is created and the next section reuses the same index.
		/// </summary>
		protected internal virtual void  loadRowFromIni()
		{
			System.String sNext;
			System.String sSeparator;
			System.String sValue;
            
			FmtVal oFmtVal;
			int iRow = PRO_oColCount.Count;
			while (PRO_oTokenizer.OMhasMoreTokens())
			{
				sSeparator = null;
				sValue = null;
                
				sNext = PRO_oTokenizer.OMpeekNextToken();
				if (sNext.CompareTo(TBL_ROW_INITIALIZER) == 0)
				{
					// This is the next row
					break;
				}
				sNext = PRO_oTokenizer.OMgetNextToken();
                
				if (!PRO_oTokenizer.OMhasMoreTokens())
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "loadIni");
				}
				// Each entry is three tokens (name, "=", value); a missing or wrong separator or a
				// missing value is rejected.
				sSeparator = PRO_oTokenizer.OMgetNextToken();
				if (sSeparator.CompareTo(TBL_VALUE_SEPARATOR) != 0)
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "loadIni");
				}
				if (!PRO_oTokenizer.OMhasMoreTokens())
				{
					throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "loadIni");
				}
				sValue = PRO_oTokenizer.OMgetNextToken();
                
				// The column is the position of the first format entry with this name; a name not
				// in the format is dropped silently, and a repeated name overwrites the earlier
				// value.
				for (int i = 0, iMax = PRO_oFormat.Count; i < iMax; i++)
				{
					oFmtVal = (FmtVal) PRO_oFormat[i];
					if (oFmtVal.Fmt.CompareTo(sNext) == 0)
					{
						OMupdateItem(iRow, i, sValue);
						// Marks the entry as given in this row so the default pass below skips it.
						oFmtVal.setRowFlag();
						break;
					}
				}
			}
			// Fills defaults for the columns this row did not name and clears every flag, so the
			// next row starts with none set.
			for (int i = 0, iMax = PRO_oFormat.Count; i < iMax; i++)
			{
				oFmtVal = (FmtVal) PRO_oFormat[i];
				if (!oFmtVal.hasRow())
				{
					if (oFmtVal.hasDef())
					{
						OMupdateItem(iRow, i, oFmtVal.Def);
					}
				}
				oFmtVal.clearRowFlag();
			}
		}
        /// <summary>
        /// Builds one message in loadRowFromTbl's layout, with the row index first and one column,
        /// length and value group per defined cell; a row with no defined cell sends nothing.
        /// </summary>
        protected internal virtual void  writeRowFromTbl(int iRow)
		{
			OMByteBuffer oMsg = new OMByteBuffer();
			TblVal oVal;
			ArrayList oRow;
			int i, iMax, iLen;
			bool yHasVal = false;
			oRow = (ArrayList) PRO_oTable[iRow];
			oMsg.OMappend(OMMisc.OMconvertIntToBytes(iRow));
			for (i = 0, iMax = OMgetNumCols(iRow); i < iMax; i++)
			{
				oVal = (TblVal) oRow[i];
				if (oVal.isDefined())
				{
					yHasVal = true;
					iLen = oVal.Val.OMgetCurLen();
					oMsg.OMappend(OMMisc.OMconvertIntToBytes(i));
					oMsg.OMappend(OMMisc.OMconvertIntToBytes(iLen));
					oMsg.OMappend(oVal.Val);
				}
			}
			if (yHasVal)
			{
				PRO_oTblFile.OMputMessage(new OMMessage(oMsg, false));
			}
		}
		/// <summary>
		/// With 2 rows and iRow 4, the first loop adds 4 - 2 + 1 = 3 rows, making index 4 valid.
		/// With a row of 2 cells and iCol 5, it pads 3 undefined cells at indices 2 to 4, adds the
		/// value at 5 and sets the count to 6.
		/// </summary>
		protected internal virtual void  updateItem(int iRow, int iCol, byte[] ayValue)
		{
			TblVal oVal = null;
			TblVal oOldVal = null;
			OMByteBuffer oBuf = null;
			ArrayList oCol = null;
			oBuf = new OMByteBuffer(ayValue);
			int r;
			int i;
			int j;
			if ((iRow) > (PRO_oColCount.Count - 1))
			{
				i = PRO_oColCount.Count;
				for (j = 0; j <= (iRow - i); j++)
				{
					addRow(DEF_COLS);
				}
			}
			oCol = (ArrayList) PRO_oTable[iRow];
			r = (int) PRO_oColCount[iRow];
			if ((iCol) > (r - 1))
			{
				for (j = 0; j < (iCol - r); j++)
				{
					oCol.Add(PRO_oEmptyVal);
				}
				oVal = new TblVal(oBuf, true);
				oCol.Add(oVal);
				PRO_iNumItems++;
				PRO_oColCount[iRow] = (iCol + 1);
			}
			else
			{
				oVal = new TblVal(oBuf, true);
				oOldVal = (TblVal) oCol[iCol];
				oCol[iCol] = oVal;
				// PRO_iNumItems counts defined cells, so replacing a defined value leaves it
				// unchanged.
				if (!oOldVal.isDefined())
				{
					PRO_iNumItems++;
				}
			}
		}
        /// <summary>
        /// Holds FmtVal entries in file order; a cell's column index is its entry's position here.
        /// </summary>
        protected internal System.Collections.ArrayList PRO_oFormat;
        /// <summary>
        /// Each element is an ArrayList of TblVal for one row; PRO_oColCount holds the matching
        /// length at the same index.
        /// </summary>
        protected internal System.Collections.ArrayList PRO_oTable;
        protected internal System.Collections.ArrayList PRO_oColCount;
        protected internal OMTokenizer PRO_oTokenizer;
        protected internal System.IO.FileStream PRO_oFmtFile;
        protected internal System.IO.FileStream PRO_oIniFile;
        protected internal OMFileStream PRO_oTblFile;
        /// <summary>
        /// Holds the bytes of the last format or ini file read, shared between the reader and the
        /// parser that follows it.
        /// </summary>
        protected internal OMByteBuffer PRO_oBuffer;
        /// <summary>
        /// Single undefined cell reused for every padded or deleted slot.
        /// </summary>
        protected internal TblVal PRO_oEmptyVal;
		
        protected internal const int DEF_COLS = 2; // default num of cols
        protected internal bool PRO_yLoadedFmt;
        /// <summary>
        /// Number of defined cells, maintained by updateItem and OMdeleteItem.
        /// </summary>
        protected internal int PRO_iNumItems;
		/// <summary>
		/// Tokens in the format and ini files: "=" goes between a name and its value, ":" comes
		/// before a default, and "/" opens each ini row.
		/// </summary>
		public const string TBL_VALUE_SEPARATOR = "=";
		public const string TBL_DEFAULT_SEPARATOR = ":";
		public const string TBL_ROW_INITIALIZER = "/";
        public OMTbl()
		{
			initTbl();
		}
		
        /// <summary>
        /// Drops all rows and items but keeps the loaded format.
        /// </summary>
        public virtual void  OMclearTbl()
		{
			PRO_oTable = new ArrayList();
			PRO_oColCount = new ArrayList();
			PRO_iNumItems = 0;
		}
		/// <summary> Initialize the class
		/// 
		/// </summary>
		/// <exception cref="OMException">int  _OM_EXCEPTION<p>
		/// Out of memory<br></exception>
		protected internal virtual void  initTbl()
		{
			try
			{
				// Both row lists start empty together, and the format flag starts false, so
				// OMloadIni is refused until OMloadFmt succeeds.
				PRO_oFormat = new ArrayList();
				PRO_oColCount = new ArrayList();
				PRO_oTable = new ArrayList();
				PRO_oTokenizer = new OMTokenizer();
				PRO_oEmptyVal = new TblVal(null, false);
				PRO_oBuffer = null;
				PRO_oFmtFile = null;
				PRO_oIniFile = null;
				PRO_oTblFile = null;
				PRO_yLoadedFmt = false;
				PRO_iNumItems = 0;
			}
			catch (OMException oEx)
			{
				throw OMErrors.OMappend(oEx, OMErrors.CREATE_ERROR, this, "initTbl");
			}
		}
	}
	/// <summary>
	/// A column from a format file holds a name, an optional default, and a per-row flag that
	/// loadRowFromIni sets and clears while filling one row.
	/// </summary>
	internal class FmtVal
	{
		public virtual string Fmt
		{
			get
			{
				return PRI_sFmt;
			}
			
		}
		private string PRI_sFmt;
		public virtual string Def
		{
			get
			{
				return PRI_sDef;
			}
			
		}
		private string PRI_sDef;
		private bool PRI_yHasDef;
		private bool PRI_yHasRow;
        public virtual bool hasDef()
		{
			return PRI_yHasDef;
		}
        public virtual void  setRowFlag()
		{
			PRI_yHasRow = true;
		}
        public virtual void  clearRowFlag()
		{
			PRI_yHasRow = false;
		}
        public virtual bool hasRow()
		{
			return PRI_yHasRow;
		}
		public FmtVal(string sFmt, bool yHasDef, string sDef)
		{
			PRI_sFmt = sFmt;
			PRI_yHasDef = yHasDef;
			PRI_sDef = sDef;
			PRI_yHasRow = false;
		}
	}

    /// <summary>
    /// The shared empty marker has a null buffer and is undefined, so Val should be read only after
    /// isDefined() returns true.
    /// </summary>
    public class TblVal
	{
		public virtual OMByteBuffer Val
		{
			get
			{
				return PRI_oVal;
			}
			
		}
		private OMByteBuffer PRI_oVal;
		private bool PRI_yisDefined;
		public TblVal(OMByteBuffer oVal, bool yisDefined)
		{
			PRI_oVal = oVal;
			PRI_yisDefined = yisDefined;
		}
		public virtual bool isDefined()
		{
			return PRI_yisDefined;
		}
	}
}
