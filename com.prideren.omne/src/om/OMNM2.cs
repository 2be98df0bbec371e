namespace com.prideren.omne.om
{
	using System;
	using System.Collections;

    public class OMNM2 : OMNM
    {
        protected internal const int FIELD_ARRAY_SIZE = 65536; 
        protected internal const int NO_INDEX = -1; 
        protected internal const int EXTRA_SPACE = 512; 

                                        //*******************************
        protected OMByteBuffer PRO_oBuildBuf = null; 
        protected IList PRO_oFldList = null; 
        protected int[] PRO_aiFldIndex = null; 
        protected int[] PRO_aiFldsInUse = null; 
        protected int PRO_iNumFldsInUse = 0; 
        protected int PRO_iStartPtr = 0; 
        protected bool PRO_bHaveBuilt = false; 
        protected bool PRO_bNeedToWrite = false; 
        protected IList PRO_oCurItemList = null; 
        protected int PRO_iCurItemIndex = 0; 
        protected int PRO_iCurFldIndex = 0; 
        protected int PRO_iItemCount = 0; 
        protected int PRO_iFldCount = 0; 
        protected int PRO_iExtraSpace = 0; 
        //*******************************


        public OMNM2(int iExtra) : base()
        {
            OMsetExtraSpace(iExtra);
        }

        //****************************************
        // CONSTRUCTORS
        //****************************************

        public OMNM2() : base()
        { }

        public OMNM2(OMMessage oMsgToParse) : base(oMsgToParse)
        { }

        public OMNM2(OMByteBuffer oBufToParse) : base(oBufToParse)
        { }


        //*******************************
        //*******************************    PublicAPI Impl
        //*******************************


        public override bool OMnext()
        {
            if (! PRO_bWalkEnabled) return false;

            if (! OMmore()) return false;

            // sets up read indexes for new message
            resetAll();

            // checks for proper Message format
            // sets up offsets and #fields
            checkID();

            // scan two-octet field header first
            // enables pre-scan of field directory with no data copy
            PRO_lNumFields = getFieldCount();

            // read in field headers, create and insert OMField descriptors
            while (PRO_lCurFields + PRO_lDelFields < PRO_lNumFields)
            { parseField(); }

            // only if read succeeds
            PRO_lTotalMessages++;
            return true;
        }

        public override void OMaddData(int iFieldId, byte[] ayData)
        {
            OMField oField = new OMField(iFieldId, ayData, ayData.Length, 0);
            insertField(oField);

            if (PRO_bHaveBuilt)
            {
                // if room in current message buffer for field head write


                if (PRO_oBuildBuf.OMgetAvailable() >= 6 +
                                                      oField.OMgetCurLen())
                {
                    buildFld(oField);
                }

                // make a new message buffer, flag it to be rebuilt on
                //  a write since fields are pointing to underlying byte[]
                else
                {
                    PRO_oBuildBuf = buildBuf(true);
                    PRO_bHaveBuilt = true;
                    PRO_bNeedToWrite = false;
                }
            }

            // there is no current message buffer to add to

            else
            {
                PRO_oBuildBuf = buildBuf(true);
                PRO_bHaveBuilt = true;
                PRO_bNeedToWrite = false;
            }

        }

        public override void OMaddData(int iFieldId, string sData)
        {
            byte[] ayStr = OMMisc.OMtoBytes(sData);

            OMaddData(iFieldId, ayStr);
        }
        
        public override void OMaddData(OMField oField)
        {
            insertField(oField);

            if (PRO_bHaveBuilt)
            {
                // if room in current message buffer for field header write

                if (PRO_oBuildBuf.OMgetAvailable() >= 6 +
                                                      oField.OMgetCurLen())
                {
                    buildFld(oField);
                }

                // make a new message buffer, flag it to be rebuilt on
                //  a write since fields are pointing to underlying byte[]


                else
                {
                    PRO_oBuildBuf = buildBuf(true);
                    PRO_bHaveBuilt = true;
                    PRO_bNeedToWrite = false;
                }
            }

            // there is no current message build buffer

            else
            {
                PRO_oBuildBuf = buildBuf(true);
                PRO_bHaveBuilt = true;
                PRO_bNeedToWrite = false;
            }

        }

        public override void OMdeleteField(int iFieldId)
        {
            OMField oField = null;

            if (iFieldId < 0 || iFieldId > MAX_FIELD_ID) 
            { throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdeleteField"); }

            int iOffSet = PRO_aiFldIndex[iFieldId];
            if (iOffSet == NO_INDEX)
            { throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMdeleteField"); }

            // get the occurrence(s) of this field
            IList oFldArray = (IList)PRO_oFldList[iOffSet];


            for(int i = 0, n = oFldArray.Count; i < n; i++)
            {
                // if found, update stats
                oField = (OMField)oFldArray[i];
                PRO_lTotalDataBytes -= oField.OMgetCurLen();
                PRO_lCurFields -= 1;
            }

            // clear all field label(s)
            oFldArray.Clear();
            PRO_bNeedToWrite = true;
            PRO_oSeqList = null;

        }
        
        public override OMField OMdeleteData(int iFieldId, int iIndex)
        {
            // return value
            OMField oField = null;
            if (iFieldId < 0 || iFieldId > MAX_FIELD_ID || iIndex < 0) 
            { throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMdeleteData"); }

            int iOffSet = PRO_aiFldIndex[iFieldId];
            if (iOffSet == NO_INDEX)
            { throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMdeleteData"); }

            // get offset to occurrence of this field
            IList oList = (IList)PRO_oFldList[iOffSet];

            if (oList.Count < iIndex + 1)
            { throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMdeleteData"); }

            // found, update stats
            oField = (OMField)oList[iIndex];

            PRO_lTotalDataBytes -= oField.OMgetCurLen();
            PRO_lCurFields -= 1;

            PRO_bNeedToWrite = true;
            PRO_oSeqList = null;

            // remove the field from list of this field's occurrences
            oList.RemoveAt(iIndex);

            // force the field's copy-out - END of set's modifiability
            string sForZeroCost = oField.OMgetDataString();

            return oField;
        }

        public override int OMgetFieldCount(int iField)
        {
            if (iField < 0 || iField > MAX_FIELD_ID)  
            { throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetFieldCount"); }

            // get index entry for requested field
            int iOffSet = PRO_aiFldIndex[iField];

            // if message field directory is empty or requested field is not present
            if (iOffSet == NO_INDEX) return 0;

            // get offset to occurrence of field if there is one
            IList ary = (IList)PRO_oFldList[iOffSet];

            return ary.Count;
        }

        public override IList OMgetFieldItems(int iField)
        {
            if (iField < 0 || iField > MAX_FIELD_ID)  
            { throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetFieldItems"); }

            // get index entry for requested field
            int iOffSet = PRO_aiFldIndex[iField];

            // if message field directory is empty or requested field is not present
            if (iOffSet == NO_INDEX) return new ArrayList();

            // get offset to occurrence of field if there is one
            IList ary = (IList)PRO_oFldList[iOffSet];

            return new ArrayList(ary);
        }

        public override IList OMgetFieldList()
        {
            // store return values
            IList oRtnList = new ArrayList();

            IList oFldArray;
            OMField oField;
            for(int i = 0, n = PRO_oFldList.Count; i < n; i++)
            {
                // get list of field(s) in use
                oFldArray = (IList)PRO_oFldList[i];

                if (oFldArray.Count > 0)
                {
                    // all occurrences are of same type, use get(0)
                    oField = (OMField)oFldArray[0];

                    // store in list to be returned
                    oRtnList.Add(oField.OMgetFieldId());
                }
            }

            return oRtnList;
        }


        public override string OMgetDataString(int iField, int iIndex)
        {
            if (iField < 0 || iField > MAX_FIELD_ID || iIndex < 0)  
            { throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetDataString"); }

            // get index entry for requested field
            int iOffSet = PRO_aiFldIndex[iField];

            // if message field directory is empty or requested field is not present
            if (iOffSet == NO_INDEX) return null;

            // get offset to occurrence of field if there is one
            IList oList = (IList)PRO_oFldList[iOffSet];
            if (oList.Count < iIndex + 1) return null;

            // if field present, copy to user's storage
            OMField oField = (OMField)oList[iIndex];
            return oField.OMgetDataString();
        }

        public override OMByteBuffer OMgetDataItem(int iField, int iIndex)
        {
            if (iField < 0 || iField > MAX_FIELD_ID || iIndex < 0)  
            { throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMgetDataItem"); }

            // get index entry for requested field
            int iOffSet = PRO_aiFldIndex[iField];

            // if message field directory is empty or requested field is not present
            if (iOffSet == NO_INDEX) return null;

            // get offset to occurrence of field if there is one
            IList oList = (IList)PRO_oFldList[iOffSet];
            if (oList.Count < iIndex + 1) return null;

            // if field present
            OMField oField = (OMField)oList[iIndex];
            return oField.OMgetData();
        }

        public override OMMessage OMwriteMsg()
        {
            // if there have been no modifications to the message 
            if (! PRO_bNeedToWrite)
            {
                // if the message has not been made modifiable
                if (! PRO_bHaveBuilt)
                {
                    OMByteBuffer oBuf = new OMByteBuffer(PRO_ayMsg, PRO_iStartPtr, 
                                                        (PRO_iCurPtr - PRO_iStartPtr));
                    return new OMMessage(oBuf, false);
                }

                // if the message has been made modifiable and there have been no modifications
                else return new OMMessage(PRO_oBuildBuf, true);
            }

            // if the message has been modified at some point
            PRO_oBuildBuf = buildBuf(true);
            PRO_bHaveBuilt = true;
            PRO_bNeedToWrite = false;
            return new OMMessage(PRO_oBuildBuf, true);
        }

        public override OMByteBuffer OMwriteBuf()
        {
            // if there have been no modifications to the message 
            if (! PRO_bNeedToWrite)
            {
                // if the message has not been made modifiable
                if (! PRO_bHaveBuilt)
                {
                    OMByteBuffer oBuf = new OMByteBuffer(PRO_ayMsg, PRO_iStartPtr, 
                                                        (PRO_iCurPtr - PRO_iStartPtr));
                    return oBuf;
                }

                // if the message has been made modifiable and there have been no modifications
                else return new OMByteBuffer(PRO_oBuildBuf);
            }

            // if the message has been modified at some point
            PRO_oBuildBuf = buildBuf(true);
            PRO_bHaveBuilt = true;
            PRO_bNeedToWrite = false;
            return new OMByteBuffer(PRO_oBuildBuf);
        }

        //*******************************
        //*******************************    Walker Impl
        //*******************************

        public override OMField OMgetFirstField()
        {
            if (PRO_oSeqList != null)
            {
                PRO_iSeqCount = PRO_oSeqList.Count;
                PRO_iCurItem = 0;
                return OMgetNextField();
            }
            else
            {
                // if no fields read return NULL
                if (PRO_lCurFields == 0) return null;

                // how many possible occurrences?
                PRO_iFldCount = PRO_oFldList.Count;

                // if no possibles return NULL
                if (PRO_iFldCount == 0) return null;

                // get 1st list while set up to get fields
                PRO_iCurFldIndex = 0;
                PRO_oCurItemList = (IList)PRO_oFldList[PRO_iCurFldIndex];

                // how many in found array and start pointers
                PRO_iItemCount = PRO_oCurItemList.Count;
                PRO_iCurItemIndex = 0;

                return OMgetNextField();
            }
        }
        

        public override OMField OMgetNextField()
        {
            if (PRO_oSeqList != null)
            {
                if (PRO_iCurItem < PRO_iSeqCount)
                {
                    return (OMField)PRO_oSeqList[PRO_iCurItem++];
                }
                else return null;
            }
            else
            {
                // if at end of current list...
                if (PRO_iCurItemIndex == PRO_iItemCount)
                {
                    bool bFound = false;
                    while (! bFound)
                    {
                        // if at end of list list, tear down and exit
                        if (PRO_iCurFldIndex == (PRO_iFldCount - 1)) return null;

                        // get next list
                        PRO_iCurFldIndex += 1;
                        PRO_oCurItemList = (IList)PRO_oFldList[PRO_iCurFldIndex];
                        
                        PRO_iItemCount = PRO_oCurItemList.Count;
                        PRO_iCurItemIndex = 0;

                        if (PRO_iItemCount > 0) bFound = true;
                    }
                }

                // else, a value or a list exists to start - get it
                return (OMField)PRO_oCurItemList[PRO_iCurItemIndex++];
            }
        }
        

        public virtual void OMsetExtraSpace(int iExtra)
        {
            if (iExtra < 0)
            { throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMsetExtraSpace"); }

            PRO_iExtraSpace = iExtra;
        }


        //*******************************
        //*******************************    PCH Protections/Behaviors
        //*******************************


        protected internal virtual OMByteBuffer buildBuf(bool bResetFlds)
        {
            // make buffer big enough for header + fields + data + extra
            OMByteBuffer oBuf = new OMByteBuffer(6 + 
                                                (int)(PRO_lCurFields * 6) +
                                                 (int)PRO_lTotalDataBytes + PRO_iExtraSpace);

            // get internal byte buffer
            byte[] ayBuf = oBuf.OMgetData();

            // initial offset to write fields, skipping header
            int iHeaderIndex = 6;

            // write id and number of fields - leave cur length to last
            writeID(ayBuf, 0);
            writeUInt(PRO_lCurFields, ayBuf, 2);
            
            // set up to walk fields
            OMField oField;
            for(oField = OMgetFirstField(); oField != null; oField = OMgetNextField())
            {
                // write fieldid
                writeFieldId(ayBuf, iHeaderIndex, oField.OMgetFieldId());
                iHeaderIndex += 2;

                // write field length
                writeUInt(oField.OMgetCurLen(), ayBuf, iHeaderIndex);
                iHeaderIndex += 4;

                // set cur length to current index to prep for data write
                oBuf.OMsetCurLen(iHeaderIndex);

                // copy out field data
                if (oField.OMgetCurLen() > 0)
                {
                    oField.OMappend(oBuf);
                }

                if (bResetFlds)
                {
                    // if lazy nm, reset ref to built location in new msg
                    oField.PRO_ayData = ayBuf;
                    oField.PRO_iOffSet = iHeaderIndex;
                }

                // set index for next field write to just after this data field
                iHeaderIndex += oField.PRO_iLen;
            }

            return oBuf;
        }


        protected internal virtual void buildFld(OMField oFld)
        {
            byte[] ayData = PRO_oBuildBuf.OMgetData();
            int iIndex = PRO_oBuildBuf.OMgetCurLen();

            writeFieldId(ayData, iIndex, oFld.OMgetFieldId());
            iIndex += 2;
            writeUInt(oFld.OMgetCurLen(), ayData, iIndex);
            iIndex += 4;

            PRO_oBuildBuf.OMsetCurLen(iIndex);
            if (oFld.OMgetCurLen() > 0) oFld.OMappend(PRO_oBuildBuf); 
            oFld.PRO_ayData = ayData;
            oFld.PRO_iOffSet = iIndex;

            writeUInt(PRO_lCurFields, ayData, 2);

        }


        protected internal override void insertField(OMField oField)
        {
            // which field is being added?
            int iFieldId = oField.OMgetFieldId();

            // get index at desired field location
            int iOffSet = PRO_aiFldIndex[iFieldId];

            // if no entry at index, create and append in the newly created array
            IList oFldArray;
            if (iOffSet == NO_INDEX)
            {
                // reciprocal index; new array will start here
                iOffSet = PRO_oFldList.Count;

                // create new array
                oFldArray = new ArrayList();
                PRO_oFldList.Add(oFldArray);

                // fill in offset to array location
                PRO_aiFldIndex[iFieldId] = iOffSet;

                // store actual occurring offsets
                PRO_aiFldsInUse[PRO_iNumFldsInUse] = iFieldId;
                ++PRO_iNumFldsInUse;
            }

            // recently added to or newly created above
            // offset is valid access
            else oFldArray = (IList)PRO_oFldList[iOffSet];

            // add field to message
            oFldArray.Add(oField);
            if (PRO_oSeqList != null) PRO_oSeqList.Add(oField);

            // update message stats
            PRO_lCurFields += 1;
            PRO_lTotalDataBytes += oField.OMgetCurLen();
        }


        // gets it ready for the next message
        protected internal override void resetAll()
        {
            // prepare index arrays for new message data

            base.resetAll();

            // reset those field(s) used in the last message
            PRO_oFldList.Clear();
            for(int i = 0; i < PRO_iNumFldsInUse; i++)
            {
                int iFieldId = PRO_aiFldsInUse[i];
                PRO_aiFldIndex[iFieldId] = NO_INDEX;
            }
            PRO_iNumFldsInUse = 0;

            PRO_oBuildBuf = null;
            PRO_iStartPtr = PRO_iCurPtr;
            PRO_bHaveBuilt = false;
            PRO_bNeedToWrite = false;

            PRO_oCurItemList = null;
            PRO_iCurItemIndex = -1;
            PRO_iCurFldIndex = -1;
            PRO_iItemCount = 0;
            PRO_iFldCount = 0;
        }


        protected internal override void initOMNM(bool bCreateStore)
        {
            // per messages
            base.initOMNM(false);

            // previous messages - could be run > once
            if (PRO_aiFldIndex == null)
            {
                PRO_oFldList = new ArrayList();
                PRO_aiFldIndex = new int[FIELD_ARRAY_SIZE];
                PRO_aiFldsInUse = new int[FIELD_ARRAY_SIZE];
                PRO_iNumFldsInUse = 0;

                // set to provide for extra space in built messages

                PRO_iExtraSpace = EXTRA_SPACE;

                for (int i = 0; i < FIELD_ARRAY_SIZE; i++) PRO_aiFldIndex[i] = NO_INDEX;
            }
        }
    }
}
