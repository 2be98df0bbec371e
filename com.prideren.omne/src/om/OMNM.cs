using System;
namespace com.prideren.omne.om
{
   //[
   /// <summary>
   /// The <code>OMNM</code> class is utilized to represent and manage
   /// an indexed collection of items in a fast and efficient manner. The
   /// key values uniquely identify one or more items.
   /// <p>
   /// Order of data items on a single key can be maintained (if necessary).
   /// An arbitrary number of ordered items may be accessed, by index,
   /// within a given key.
   /// <p>
   /// The default instantiation of the <code>OMNM</code> class provides
   /// a hash table for fast access of index items.  Keys should be added in a
   /// shotgun fashion until all necessary keys are known, then the
   /// subsequent access should occur when all keys are known and unlikely
   /// to change.
   /// <p>
   /// This is an updated description of the class- to make it similar to the
   /// <code>OMFIX</code> and <code>OMSTRUCT</code>
   /// </summary>
   /// @version 1.0, 12/01/00
   //]
   public class OMNM : OMPrimal
   {
      //[
      /// <summary>
      /// Minimum supportable field</summary>
      /// <summary>
      /// Maximum supportable field
      /// </summary>
      /// <summary>
      /// This is the number of bytes that make up the false message type</summary>
      /// <summary>
      /// This is the number of bytes that make up the field count header</summary>
      /// <summary>
      /// This is the number of bytes that make up the field header</summary>
      /// <summary>
      /// This is the number of bytes that make up the data length header
      /// </summary>
      //]
      public const int MIN_FIELD_ID = 0;
      public const int MAX_FIELD_ID = 65534;

      /// <summary>
      /// Field ids of the local broker / domain server protocol (OMResolver),
      /// taken from the free part of the reserved range 32000-32767.</summary>
      public const int OM_NM_TYPE = 32001;
      public const int OM_NM_VALUE = 32002;
      public const int OM_NM_OMSERVER_NAME = 32003;
      public const int OM_NM_DESTINATION = 32004;
      public const int OM_NM_DOMAIN = 32005;
      protected internal const int MESSAGE_TYPE_HEADER_LEN = 2;
      protected internal const int FIELD_COUNT_HEADER_LEN = 4;
      protected internal const int FIELD_HEADER_LEN = 2;
      protected internal const int DATA_HEADER_LEN = 4;

      //[
      /// <summary>
      /// Constructor
      /// <p>
      /// Create a new <code>OMNM</code> object
      /// @internal
      /// </summary>
      //]
      public OMNM()
      {
         initOMNM(true);
      }

      //[
      /// <summary>
      /// Constructor
      /// <p>
      /// Create an <code>OMNM</code> object from a message
      /// to parse.  This can be either a <code>OMMessage</code>
      /// object or a <code>OMByteBuffer</code> object.
      /// The messages contained within the <code>OMMessage</code>  or
      /// <code>OMByteBuffer</code> are expected to be encoded
      /// in a particular manner. see {@link OMEncoder OMEncoder}
      /// </summary>
      /// <param name="oMsgToParse">
      /// </param>
      //]
      public OMNM(OMMessage oMsgToParse)
      {
         if (oMsgToParse == null)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_ARG, this, "OMNM");
         }
         if (oMsgToParse.OMgetMsgLen() == 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_BUFFER, this, "OMNM");
         }
         Msg = oMsgToParse;
      }

      //[
      /// <summary>
      /// Constructor
      /// <p>
      /// Create an <code>OMNM</code> object from a message
      /// to parse.  This can be either a <code>OMMessage</code>
      /// object or a <code>OMByteBuffer</code> object.
      /// The messages contained within the <code>OMMessage</code>  or
      /// <code>OMByteBuffer</code> are expected to be encoded
      /// in a particular manner. see {@link OMEncoder OMEncoder}
      /// </summary>
      /// <param name="oBufToParse">
      /// </param>
      //]
      public OMNM(OMByteBuffer oBufToParse)
      {
         if (oBufToParse == null)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_ARG, this, "OMNM");
         }
         if (oBufToParse.OMgetCurLen() == 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_BUFFER, this, "OMNM");
         }
         Buf = oBufToParse;
      }

      //[
      /// <summary>
      /// Iteration operator to determine whether more messages will be able to
      /// be parsed.  Will return <code>true</code> if more data is in the
      /// buffer to parse.  This method allows the iteration of multiple
      /// messages contained within a single buffer.
      /// <p>
      /// Will also return false if interation is disabled
      /// </summary>
      /// <returns> <code>true</code> if more data in buffer.  <code>false</code> if no more
      /// data can be found to parse
      /// </returns>
      //]
      public virtual bool OMmore()
      {
         if (PRO_iCurPtr < PRO_lMsgLength)
         {
            return true; //more to parse
         }
         return false; // no more to parse
      }
      //[
      /// <summary>
      /// Iteration operator to move the parsing to the next message
      /// in the buffer.  This method allows the iteration of multiple
      /// messages contained within a single buffer.
      /// <p>
      /// Will return false if iteration is disabled or if there are no
      /// messages left to parse
      /// </summary>
      /// <returns> <code>true</code> if the method is able to successfully
      /// begin parsing the next buffer.
      /// <code>false</code> if no more data can be found to parse
      /// or no more data messages in the buffer
      /// </returns>
      //]
      public virtual bool OMnext()
      {
         if (!PRO_bWalkEnabled)
         {
            return false;
         }
         //if no more data, return
         if (!OMmore())
         {
            return false;
         }
         //clear any existing info
         resetAll();
         //check id
         checkID();
         //get field count
         PRO_lNumFields = getFieldCount();
         //if no store, create one
         if (PRO_oStore == null)
         {
            int iEstSize;
            if (PRO_lNumFields < 32)
            {
               iEstSize = 47;
            }
            else if (PRO_lNumFields < 64)
            {
               iEstSize = 101;
            }
            else if (PRO_lNumFields < 256)
            {
               iEstSize = 499;
            }
            else
            {
               iEstSize = 1009;
            }

            PRO_oStore = new OMList(iEstSize);
         }
         while (PRO_lCurFields + PRO_lDelFields < PRO_lNumFields)
         {
            parseField();
         }

         PRO_lTotalMessages++;

         return true;
      }
      ////[
      /// <summary>
      /// move back to the beginning of the collection.
      /// Currently is a no-op.
      /// </summary>
      /// <returns> <code>true</code>
      /// </returns>
      //]
      public virtual bool OMfirst()
      {
         return true;
      }

      //[
      /// <summary>
      /// This method allows existing <code>OMNM</code> collections to be
      /// reparsed from a different message buffer containing an
      /// <code>OMNM</code> collection.
      /// </summary>
      /// <param name="oMsgToParse">
      /// </param>
      //]
      public virtual void OMsetMsg(OMMessage oMsgToParse)
      {
         if (oMsgToParse == null)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_ARG, this, "OMsetMsg");
         }
         if (oMsgToParse.OMgetMsgLen() == 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_BUFFER, this, "OMsetMsg");
         }
         Msg = oMsgToParse;
      }

      //[
      /// <summary>
      /// Parse a buffer containing an <code>OMNM</code>
      /// object.
      /// </summary>
      /// <param name="oBufToParse">
      /// </param>
      //]
      public virtual void OMsetBuf(OMByteBuffer oBufToParse)
      {
         if (oBufToParse == null)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_ARG, this, "OMsetBuf");
         }
         if (oBufToParse.OMgetCurLen() == 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_BUFFER, this, "OMsetBuf");
         }
         Buf = oBufToParse;
      }

      //[
      /// <summary>
      /// Method to quickly populate/parse a message with a string.
      /// <p>
      /// String must be composed of 1 or more groups of data information
      /// in the format of <code>"<field>  <# of element(s)>  <element>
      /// ... <element>..."</code>
      /// <p>
      /// For example = <code>"0 4 RYLS 3 SUNW 3 INTC 1 TIBX"</code>.
      /// This means to store 4 string values in field 0 and to store
      /// 3 strings on field 3.  Also Store a single string "TIBX" in field 1.
      /// </summary>
      /// <param name="sInput">
      /// </param>
      //]
      public virtual void OMaddAll(string sInput)
      {
         if (sInput == null)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_ARG, this, "OMaddAll");
         }
         OMTokenizer oTokenizer = new OMTokenizer(sInput);
         while (oTokenizer.OMhasMoreTokens())
         {
            string sData;
            string sField = oTokenizer.OMgetNextToken();
            string sNumElements;
            int iElements, iField;
            try
            {
               iField = System.Int32.Parse(sField);
            }
            catch (System.FormatException)
            {
               throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMaddAll");
            }
            if (!oTokenizer.OMhasMoreTokens())
            {
               throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMaddAll");
            }
            sNumElements = oTokenizer.OMgetNextToken();
            try
            {
               iElements = System.Int32.Parse(sNumElements);
            }
            catch (System.FormatException)
            {
               throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMaddAll");
            }
            if (iElements > 0)
            {
               for (int iCount = 0; iCount < iElements; iCount++)
               {
                  if (!oTokenizer.OMhasMoreTokens())
                  {
                     throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMaddAll");
                  }
                  sData = oTokenizer.OMgetNextToken();
                  OMaddData(iField, sData);
               }
            }
            else if (iElements == 0)
            {
               OMaddField(iField);
            }
            else
            {
               throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMaddAll");
            }
         }
      }

      //[
      /// <summary>
      /// Method to add a field with a unique field identifier.
      /// <p>
      /// Method is used to add a field to the message with a
      /// primitive type.  The OMByteBuffer is automatically
      /// appended on subsequent <code>OMwriteMsg()</code>
      /// or <code>OMwriteBuf()</code> calls.
      /// </summary>
      /// <param name="iFieldId">- field identifier
      /// </param>
      //]
      public virtual void OMaddField(int iFieldId)
      {
         OMField oField;
         try
         {
            oField = new OMField(iFieldId);
         }
         catch (OMException ex)
         {
            throw OMErrors.OMappend(ex, OMError.ErrBAD_FIELD, this, "OMaddField");
         }
         insertField(oField);
      }

      //[
      /// <summary>
      /// Method to copy a field with of an OMNM collection to another
      /// OMNM collection.
      /// </summary>
      /// <param name="oToNM">The destination collection.
      /// </param>
      /// <param name="iField">The field to be copied.
      /// </param>
      //]
      public virtual void OMcopyField(OMNM oToNM, int iField)
      {
         System.Collections.IList oFldList = OMgetFieldItems(iField);
         for (int i = 0, iSize = oFldList.Count; i < iSize; ++i)
         {
            oToNM.OMaddData((OMField)oFldList[i]);
         }
      }
      //[
      /// <summary>
      /// Method to add a field with a unique field identifier and one
      /// summary byte of data to the collection of  existing fields.
      /// <p>
      /// Method is used to add a field to the message with a
      /// primitive type.  The OMByteBuffer is automatically
      /// appended on subsequent <code>OMwriteMsg()</code>
      /// or <code>OMwriteBuf()</code> calls.
      /// </summary>
      /// <param name="iFieldId">- field identifier
      /// </param>
      /// <param name="ayData">- byte array to store
      /// </param>
      //]
      public virtual void OMaddData(int iFieldId, byte[] ayData)
      {
         OMField oField;
         try
         {
            oField = new OMField(iFieldId, ayData);
         }
         catch (OMException ex)
         {
            throw OMErrors.OMappend(ex, OMError.ErrBAD_FIELD, this, "OMaddData");
         }
         insertField(oField);
      }

      //[
      /// <summary>
      /// Method to add a field with a unique field identifier
      /// and the summary contents of the <code>OMByteBuffer</code>. Through multiple invocations of
      /// <code>OMaddField()</code> or <code>OMaddData()</code> multiple items can be associated with
      /// the same index.
      /// <p>
      /// </summary>
      /// <param name="iFieldId">the field identifier
      /// </param>
      /// <param name="sData">a string with data (non-parse mode)
      /// </param>
      //]
      public virtual void OMaddData(int iFieldId, string sData)
      {
         OMField oField;
         try
         {
            oField = new OMField(iFieldId, sData);
         }
         catch (OMException ex)
         {
            throw OMErrors.OMappend(ex, OMError.ErrBAD_FIELD, this, "OMaddData");
         }
         insertField(oField);
      }

      //[
      /// <summary>
      /// Method to add an <code>OMField</code> object to the existing
      /// OMNM collection of data.
      /// </summary>
      /// <param name="oField">
      /// </param>
      //]
      public virtual void OMaddData(OMField oField)
      {
         if (oField == null)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_ARG, this, "OMaddData");
         }
         insertField(oField);
      }

      //[
      /// <summary>
      /// Method to delete all items associated with the specified
      /// key (field identifier).
      /// </summary>
      /// <param name="iFieldId">the field identifier
      /// </param>
      //]
      public virtual void OMdeleteField(int iFieldId)
      {
         if (iFieldId < MIN_FIELD_ID || iFieldId > MAX_FIELD_ID)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMdeleteField");
         }
         //decrement the length
         int iField = iFieldId;
         OMField oField = (OMField)PRO_oStore.OMgetFirstKeyedItem(iField);
         while (oField != null)
         {
            PRO_lTotalDataBytes -= oField.OMgetCurLen();
            oField = (OMField)PRO_oStore.OMgetNextKeyedItem();
         }
         //decrement the field count
         PRO_lCurFields -= PRO_oStore.OMgetCount(iField);
         //delete
         PRO_oStore.OMremoveKey(iField);
         //need to reset iterator
         PRO_oSeqList = null;
      }

      //[
      /// <summary>
      /// Method to delete the item (if one exists) associated with
      /// the specified key (field identifier) at the specific index
      /// </summary>
      /// <param name="iFieldId">the field identifier
      /// </param>
      /// <param name="iIndex">the index where an item may exist
      /// </param>
      //]
      public virtual OMField OMdeleteData(int iFieldId, int iIndex)
      {
         OMField oField = null;
         if (iFieldId < MIN_FIELD_ID || iFieldId > MAX_FIELD_ID || iIndex < 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMdeleteData");
         }
         //decrement the length
         int iField = iFieldId;
         if ((oField = (OMField)PRO_oStore.OMremove(iField, iIndex)) != null)
         {
            PRO_lTotalDataBytes -= oField.OMgetCurLen();
            PRO_lCurFields--;
         }
         else
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_BUFFER, this, "OMdeleteData");
         }
         //need to reset iterator
         PRO_oSeqList = null;

         return oField;
      }

      //[
      /// <summary>
      /// Method to return the number of items associated with
      /// a given key
      /// </summary>
      /// <param name="iField">the field identifier
      /// </param>
      //]
      public virtual int OMgetFieldCount(int iField)
      {
         if (iField < MIN_FIELD_ID || iField > MAX_FIELD_ID)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMgetFieldCount");
         }
         return PRO_oStore.OMgetCount(iField);
      }

      //[
      /// <summary>
      /// Method to return a collection of OMField objects that represent
      /// all fields at a specified field identifier.
      /// <p>
      /// </summary>
      /// <param name="iField">the field identifier
      /// </param>
      //]
      public virtual System.Collections.IList OMgetFieldItems(int iField)
      {
         if (iField < MIN_FIELD_ID || iField > MAX_FIELD_ID)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMgetFieldItems");
         }
         System.Collections.IList oReturn = PRO_oStore.OMgetKeyedList(iField);
         if (oReturn == null)
         {
            return new System.Collections.ArrayList();
         }
         return new System.Collections.ArrayList(oReturn);
      }

      //[
      /// <summary>
      /// Method to return a collection of OMField objects that represent
      /// all fields in an OMNM collection.
      /// </summary>
      /// <returns> a collection of OMField objects.  Note: these objects
      /// are for information <b>ONLY</b>.  They are not the actual
      /// collection of objects used to maintain the OMNM collection.
      /// If fields are updated, then these updates would not be captured
      /// by the original <code>OMNM</code> collection.
      /// </returns>
      //]
      public virtual System.Collections.IList OMgetFieldList()
      {
         return PRO_oStore.OMgetKeyList();
      }

      //[
      /// <summary>
      /// Method to return a String representing the contents at
      /// the field/index combination.
      /// </summary>
      /// <param name="iField">the field identifier
      /// </param>
      /// <param name="iIndex">the index to where the item may exist
      /// </param>
      /// <returns> a String representing the item at the desired
      /// location
      /// </returns>
      //]
      public virtual string OMgetDataString(int iField, int iIndex)
      {
         int iTmpField;
         OMField oField = null;
         string sData = null;
         if (iField < MIN_FIELD_ID || iField > MAX_FIELD_ID || iIndex < 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMgetDataString");
         }
         iTmpField = iField;
         if ((oField = (OMField)PRO_oStore.OMget(iTmpField, iIndex)) != null)
         {
            sData = oField.OMgetDataString();
         }
         return sData;
      }

      //[
      /// <summary>
      /// Method to return the OMByteBuffer representing the contents
      /// at the field/index combination.
      /// </summary>
      /// <param name="iField">the field identifier
      /// </param>
      /// <param name="iIndex">the index to where the item may exist
      /// </param>
      /// <returns> an OMByteBuffer representing the item at the desired
      /// location
      /// </returns>
      //]
      public virtual OMByteBuffer OMgetDataItem(int iField, int iIndex)
      {
         int iTmpField;
         OMField oField = null;
         OMByteBuffer oBuf = null;
         if (iField < MIN_FIELD_ID || iField > MAX_FIELD_ID || iIndex < 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "OMgetDataItem");
         }
         iTmpField = iField;
         if ((oField = (OMField)PRO_oStore.OMget(iTmpField, iIndex)) != null)
         {
            oBuf = oField.OMgetData();
         }
         return oBuf;
      }

      //[
      /// <summary>
      /// Method to create an <code>OMMessage</code> object from
      /// the OMNM collection of OMField objects.
      /// <p>
      /// The <code>OMEncoder</code> message can then be used as a
      /// native message on all communication mechanisms supported in OMNE.
      /// <p>
      /// Because this object creates a <code>OMMessage</code> object a
      /// additional flag should probably be set to false when creating the
      /// message object. see
      /// {@link OMMessage#OMMessage(OMByteBuffer)
      /// OMByteBuffer}
      /// </summary>
      /// <returns> a <code>OMMessage</code> object
      /// </returns>
      //]
      public virtual OMMessage OMwriteMsg()
      {
         OMField oField;
         OMByteBuffer oMsg = new OMByteBuffer();
         OMMessage oNewMsg;
         byte[] ayFieldCnt = new byte[MESSAGE_TYPE_HEADER_LEN + FIELD_COUNT_HEADER_LEN];
         byte[] ayFieldNum = new byte[FIELD_HEADER_LEN + DATA_HEADER_LEN];
         //add the id
         writeID(ayFieldCnt, 0);
         //add the number of fields
         writeUInt(PRO_lCurFields, ayFieldCnt, 2);
         //append to msg
         oMsg.OMappend(ayFieldCnt);
         //now go through each of objects and append info to msg

         try
         {
            for (oField = OMgetFirstField(); oField != null; oField = OMgetNextField())
            {
               //write out the field id
               writeFieldId(ayFieldNum, 0, oField.OMgetFieldId());
               //write out the length
               writeUInt(oField.OMgetCurLen(), ayFieldNum, 2);
               //append the header info
               oMsg.OMappend(ayFieldNum);
               //if any data, append it...
               if (oField.OMgetCurLen() > 0)
               {
                  oField.OMappend(oMsg);
               }
            }
         }
         catch (OMException ex)
         {
            throw OMErrors.OMappend(ex, OMError.ErrBUF_APPEND, this, "OMwriteMsg");
         }
         //create a new msg object
         try
         {
            oNewMsg = new OMMessage(oMsg, false);
            oNewMsg.OMsetType(OMMessageType.DEFAULT_MSG);
         }
         catch (OMException ex)
         {
            throw OMErrors.OMappend(ex, OMError.ErrBAD_FIELD, this, "OMwriteMsg");
         }
         return oNewMsg;
      }

      //[
      /// <summary>
      /// Method to create and OMByteBuffer representing the
      /// OMNM collection of  OMField objects.
      /// <p>
      /// The byte buffer can be broken up into multiple individual messages
      /// for use on a more native medium.
      /// </summary>
      /// <returns> a <code>OMByteBuffer</code> object. null if no entries
      /// </returns>
      //]
      public virtual OMByteBuffer OMwriteBuf()
      {
         OMField oField;
         OMByteBuffer oBuf = new OMByteBuffer();
         byte[] ayFieldCnt = new byte[MESSAGE_TYPE_HEADER_LEN + FIELD_COUNT_HEADER_LEN];
         byte[] ayFieldNum = new byte[FIELD_HEADER_LEN + DATA_HEADER_LEN];
         //add the id
         writeID(ayFieldCnt, 0);
         //add the number of fields
         writeUInt(PRO_lCurFields, ayFieldCnt, 2);
         //append to msg
         oBuf.OMappend(ayFieldCnt);
         //now go through each of objects and append info to msg
         try
         {
            for (oField = OMgetFirstField(); oField != null; oField = OMgetNextField())
            {
               //write out the field id
               writeFieldId(ayFieldNum, 0, oField.OMgetFieldId());
               //write out the length
               writeUInt(oField.OMgetCurLen(), ayFieldNum, 2);
               //append the header info
               oBuf.OMappend(ayFieldNum);
               //if any data, append it...
               if (oField.OMgetCurLen() > 0)
               {
                  oField.OMappend(oBuf);
               }
            }
         }
         catch (OMException ex)
         {
            throw OMErrors.OMappend(ex, OMError.ErrBUF_APPEND, this, "OMwriteBuf");
         }
         return oBuf;
      }

      //[
      /// <summary>
      /// Copy all field elements from this <code>OMNM</code> collection
      /// to a different <code>OMNM</code> collection.  <code>OMField</code>
      /// objects are provided as a pointer to the memory stored in the
      /// collection. (i.e. these fields are not deleted, if removed)
      /// </summary>
      /// <returns> a new collection
      /// </returns>
      //]
      public virtual OMNM OMcopy()
      {
         OMField oField;
         OMNM oNM;
         try
         {
            oNM = new OMNM();

            //now go through each of objects and create list
            for (oField = OMgetFirstField(); oField != null; oField = OMgetNextField())
            {
               oNM.OMaddData(oField);
            }
         }
         catch (OMException ex)
         {
            throw OMErrors.OMappend(ex, OMError.ErrBUF_APPEND, this, "OMcopy");
         }
         return oNM;
      }

      //[
      /// <summary>
      /// This method returns the number of fields in the
      /// OMNM collection.
      /// </summary>
      /// <returns> the number of fields in the OMNM collection
      /// </returns>
      //]
      public virtual long OMgetNumberOfFields()
      {
         return PRO_lCurFields;
      }

      //[
      /// <summary>
      /// This method returns the number of deleted fields in the
      /// OMNM collection.  Deleted fields are ones that were unable
      /// to be parsed.  They can be the result of unregistered
      /// types.
      /// </summary>
      /// <returns> the number of deleted fields in the OMNM collection
      /// </returns>
      //]
      public virtual long OMgetNumberOfDelFields()
      {
         return PRO_lDelFields;
      }

      //[
      /// <summary>
      /// This method returns the number of total data bytes
      /// stored in the OMNM collection.
      /// </summary>
      /// <returns> the number of total data bytes
      /// stored in the OMNM collection.
      /// </returns>
      //]
      public virtual long OMgetTotalDataBytes()
      {
         return PRO_lTotalDataBytes;
      }

      //[
      /// <summary>
      /// This method returns the current length of any message created
      /// from an OMNM collection.
      /// </summary>
      /// <returns> the current length of any message created from an
      /// OMNM collection
      /// </returns>
      //]
      public virtual long OMgetCurMsgLen()
      {
         //+6 ("BB" + fieldcount(4) + (ID + Size(4))*X) + (Sizes of Items) headers info
         return 6 + 6 * PRO_lCurFields + PRO_lTotalDataBytes;
      }

      //[
      /// <summary>
      /// Method to return the first OMField item in the OMNM collection, or null
      /// if no item exists.
      /// </summary>
      /// <returns> a OMField item, if one exists
      /// </returns>
      //]
      public virtual OMField OMgetFirstField()
      {
         if (PRO_oSeqList != null)
         {
            PRO_iSeqCount = PRO_oSeqList.Count;
            PRO_iCurItem = 0;
            return OMgetNextField();
         }
         return (OMField)PRO_oStore.OMgetFirstItem();
      }

      //[
      /// <summary>
      /// Method to return the next OMField item in the OMNM collection, or null
      /// if no other item exists.  Note: This method is order independent and
      /// will not return fields in the same order as a normal OMNM message is
      /// laid out.
      /// </summary>
      /// <returns> a OMField item, if one exists
      /// </returns>
      //]
      public virtual OMField OMgetNextField()
      {
         if (PRO_oSeqList != null)
         {
            if (PRO_iCurItem < PRO_iSeqCount)
            {
               return (OMField) PRO_oSeqList[PRO_iCurItem++];
            }
            return null;
         }
         return (OMField)PRO_oStore.OMgetNextItem();
      }

      //[
      /// <summary>
      /// Method to reset an existing OMNM collection
      /// @internal
      /// </summary>
      //]
      public virtual void OMreset()
      {
         resetAll();
      }

      //[
      /// <summary>
      /// Method to enable iteration through each message
      /// in an encoded buffer.
      /// <p>
      /// When iteration is disabled, this class behaves like
      /// the <code>OMFIX</code> class.  When enabled each
      /// call to <code>OMnext()</code> will allow automatic
      /// message extraction.  Default is enable.
      /// </summary>
      //]
      public virtual void OMenableWalk()
      {
         PRO_bWalkEnabled = true;
      }

      //[
      /// <summary>
      /// Method to disable iteration through each message
      /// in an encoded buffer.
      /// <p>
      /// When iteration is disabled, this class behaves like
      /// the <code>OMFIX</code> class.
      /// </summary>
      //]
      public virtual void OMdisableWalk()
      {
         PRO_bWalkEnabled = false;
      }

      //[
      /// <summary>
      /// Method to enable sequential iteration through each field
      /// in a message
      /// <p>
      /// When enabled OMNM will store all references to the fields
      /// in a vector that may be accessed through {@link #OMgetSeqFldList}
      /// or <code>OMgetFirstField</code> and <code>OMgetNextField</code>.
      /// The list will be in parse order.  Default is disabled.
      /// <p>
      /// </summary>
      //]
      public virtual void OMenableSeqAccess(bool bSeqAccess)
      {
         if (bSeqAccess)
         {
            if (!PRO_bSeqAccess)
            {
               PRO_oSeqList = new System.Collections.ArrayList();
               PRO_bSeqAccess = true;
            }
         }
         else
         {
            if (PRO_bSeqAccess)
            {
               PRO_oSeqList = null;
               PRO_bSeqAccess = false;
            }
         }
      }

      //[
      /// <summary>
      /// Method to retrieve the vector generated by {@link #OMenableSeqAccess}.
      /// </summary>
      /// <returns> a <code>java.util.Vector</code> object or null if the
      /// type is not used.
      /// </returns>
      //]
      public virtual System.Collections.IList OMgetSeqFldList()
      {
         return PRO_oSeqList;
      }

      //[
      /// <summary>
      /// Method to dump the contents of an OMNM collection to a
      /// StringBuffer.
      /// </summary>
      //]
      public virtual void OMdump()
      {
         System.Text.StringBuilder oBuf = new System.Text.StringBuilder();
         OMdump(oBuf);
         System.Console.Out.WriteLine(oBuf.ToString());
      }

      //[
      /// <summary>
      /// Method to dump the contents of an OMNM collection to a
      /// StringBuffer.
      /// </summary>
      /// <param name="oBuf">a StringBuffer to append to
      /// </param>
      //]
      public virtual void OMdump(System.Text.StringBuilder oBuf)
      {
         for (OMField oField = OMgetFirstField(); oField != null; oField = OMgetNextField())
         {
            oBuf.Append(" " + oField.OMgetFieldId());
            if (oField.OMgetCurLen() > 0)
            {
               oBuf.Append(" 1 ");
               string sData = oField.OMgetDataString();
               oBuf.Append(sData);
            }
            else
            {
               oBuf.Append(" 0 ");
            }
         }
         oBuf.Append("\n");
      }

      //[
      /// <summary>
      /// Method used to set the internal <code>OMMessage</code> that is
      /// to be parsed.  This message is not actually parsed into
      /// OMFields until there is an interation through the message.
      /// <p></summary>
      /// <param name="oMsgTo">Parse.  New message to parse
      /// </param>
      /// @internal
      //]
      protected internal virtual OMMessage Msg
      {
         set
         {
            initOMNM(false);
            PRO_oMsgToParse = value;
            PRO_oBufToParse = PRO_oMsgToParse.OMgetBuffer();
            PRO_ayMsg = PRO_oMsgToParse.OMgetData();
            PRO_lMsgLength = PRO_oMsgToParse.OMgetMsgLen();
            if (!OMnext())
            {
               throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "setMsg");
            }
         }
      }
      //[
      /// <summary>
      /// Method used to set the buffer that is to be parsed by the
      /// OMNM object.  Should have the <code>OMByteBuffer</code> memory in a
      /// valid format.
      /// <p></summary>
      /// <param name="oBuf">The buffer to parse
      /// </param>
      /// @internal
      //]
      protected internal virtual OMByteBuffer Buf
      {
         set
         {
            initOMNM(false);
            PRO_oMsgToParse = null;
            PRO_oBufToParse = value;
            PRO_ayMsg = PRO_oBufToParse.OMgetData();
            PRO_lMsgLength = PRO_oBufToParse.OMgetCurLen();
            if (!OMnext())
            {
               throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "setBuf");
            }
         }
      }

      //[
      /// <summary>
      /// This method writes the canned ID to the 2 byte buffer
      /// at the specified location.
      /// <p></summary>
      /// <param name="ayData">buffer to write ID in
      /// </param>
      /// <param name="iIndex">the index to insert the ID
      /// @internal
      //]
      protected internal virtual void writeID(byte[] ayData, int iIndex)
      {
         ayData[iIndex] = PRO_ayID[0];
         ayData[1 + iIndex] = PRO_ayID[1];
      }

      //[
      /// <summary>
      /// This method write the unsigned short value as a field id into the byte
      /// buffer specified.
      /// </summary>
      /// <param name="ayData">the buffer to write the field in
      /// </param>
      /// <param name="iIndex">the index to start writing at
      /// </param>
      /// <param name="iFieldId">the field identifier
      /// @internal
      //]
      protected internal virtual void writeFieldId(byte[] ayData, int iIndex, int iFieldId)
      {
         OMMisc.OMconvertUShortToBytes(ayData, iIndex, iFieldId);
      }

      //[
      /// <summary>
      /// This method write an unsigned integer value into the specified location
      /// in the bytebuffer specified.
      /// </summary>
      /// <param name="lValue">the value
      /// </param>
      /// <param name="ayData">the buffer to write the field in
      /// </param>
      /// <param name="iIndex">the index to start writing at
      /// @internal
      //]
      protected internal virtual void writeUInt(long lValue, byte[] ayData, int iIndex)
      {
         OMMisc.OMconvertUIntToBytes(ayData, iIndex, lValue);
      }

      //[
      /// <summary>
      /// This method parses the current field at the current offset
      /// and updates the appropriate indices.
      /// <p>
      /// @internal
      /// </summary>
      //]
      protected internal virtual void parseField()
      {
         if (PRO_lMsgLength < 2 + PRO_iCurPtr)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "parseField");
         }
         int iField = OMMisc.OMconvertBytesToUShort(PRO_ayMsg, PRO_iCurPtr);
         PRO_iCurPtr += 2;

         if (PRO_lMsgLength < 4 + PRO_iCurPtr)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "parseField");
         }
         long lFieldLength = OMMisc.OMconvertBytesToUInt(PRO_ayMsg, PRO_iCurPtr);
         PRO_iCurPtr += 4;
         if (lFieldLength < 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "parseField");
         }

         //now that we have the data length, compare against our int
         if ((int)lFieldLength < 0)
         {
            throw OMErrors.OMcreate(OMError.ErrMSG_TOO_BIG, this, "parseField");
         }

         OMField oField;
         try
         {
            oField = new OMField(iField, PRO_ayMsg, (int)lFieldLength, PRO_iCurPtr);
         }
         catch (OMException ex)
         {
            throw OMErrors.OMappend(ex, OMError.ErrBAD_FIELD, this, "parseField");
         }
         // the parsing just checks the index
         PRO_iCurPtr += (int)lFieldLength;
         //insert the field
         if (OMReservedFields.DELETED_FIELD != iField)
         {
            insertField(oField);
         }
         else
         {
            PRO_lDelFields++;
         }
      }

      //[
      /// <summary>
      /// This method inserts a field into the store
      /// </summary>
      /// <param name="oField">the field to insert
      /// @internal
      //]
      protected internal virtual void insertField(OMField oField)
      {
         int iField = oField.OMgetFieldId();
         PRO_oStore.OMadd(iField, oField);
         if (PRO_oSeqList != null)
         {
            PRO_oSeqList.Add(oField);
         }
         //update counters
         PRO_lCurFields++;
         PRO_lTotalDataBytes += oField.OMgetCurLen();
      }

      //[
      /// <summary>
      /// This method check's the id of the OMNM message
      /// to be extracted from the OMMessage.
      /// <p>
      /// @internal
      /// </summary>
      //]
      protected internal virtual void checkID()
      {
         if (PRO_lMsgLength < 2 + PRO_iCurPtr)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "checkID");
         }

         if (PRO_ayMsg[PRO_iCurPtr] != PRO_ayID[0] || PRO_ayMsg[PRO_iCurPtr + 1] != PRO_ayID[1])
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "checkID");
         }
         //update the ptr
         PRO_iCurPtr += 2;
      }

      //[
      /// <summary>
      /// This method gets the field count of the parsed
      /// OMNM messaeg and updates the index.  Is used in
      /// conjunction with <code>checkID(), getFieldCount()</code>.  * <p>
      /// @internal
      /// </summary>
      /// <returns> the number of fields within the OMNM object
      //]
      protected internal virtual long getFieldCount()
      {
         if (PRO_lMsgLength < 4 + PRO_iCurPtr)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "getFieldCount");
         }

         long lReturn = OMMisc.OMconvertBytesToUInt(PRO_ayMsg, PRO_iCurPtr);
         if (lReturn < 0)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "getFieldCount");
         }
         if (lReturn > System.Int32.MaxValue)
         {
            throw OMErrors.OMcreate(OMError.ErrBAD_PARAM, this, "getFieldCount");
         }
         PRO_iCurPtr += 4;
         return lReturn;
      }

      //[
      /// <summary>
      /// resets all but the hash table for a fresh msg/buffer to parse
      /// <p>
      /// @internal
      /// </summary>
      //]
      protected internal virtual void resetAll()
      {
         if (PRO_oStore != null)
         {
            PRO_oStore.OMreset();
         }
         if (PRO_oSeqList != null)
         {
            PRO_oSeqList.Clear();
         }
         else if (PRO_bSeqAccess)
         {
            PRO_oSeqList = new System.Collections.ArrayList();
         }
         PRO_lNumFields = 0;
         PRO_lCurFields = 0;
         PRO_lDelFields = 0;
         PRO_lTotalDataBytes = 0;
      }

      //[
      /// <summary>
      /// Method to initalize all the OMfields of the object
      /// <p>
      /// </summary>
      /// <param name="bCreateHash">flag to create the hash (only on constructor)
      /// @internal
      //]
      protected internal virtual void initOMNM(bool bCreateHash)
      {
         PRO_ayID = new byte[2];
         PRO_ayID[0] = (byte)'B';
         PRO_ayID[1] = (byte)'B';
         if (bCreateHash)
         {
            PRO_oStore = new OMList(47);
         }
         else
         {
            PRO_oStore = null;
         }
         PRO_oMsgToParse = null;
         PRO_oBufToParse = null;
         PRO_ayMsg = null;
         PRO_lMsgLength = 0;
         PRO_lNumFields = 0;
         PRO_lCurFields = 0;
         PRO_lDelFields = 0;
         PRO_lTotalDataBytes = 0;
         PRO_lTotalMessages = 0;
         PRO_iCurPtr = 0;
         PRO_bWalkEnabled = true;
      }
      protected internal OMList PRO_oStore;
      protected internal OMMessage PRO_oMsgToParse;
      protected internal OMByteBuffer PRO_oBufToParse;
      protected internal long PRO_lMsgLength;
      protected internal long PRO_lNumFields;
      protected internal long PRO_lCurFields;
      protected internal long PRO_lDelFields;
      protected internal long PRO_lTotalDataBytes;
      protected internal long PRO_lTotalMessages;
      protected internal int PRO_iCurPtr;
      protected internal byte[] PRO_ayMsg;
      protected internal byte[] PRO_ayID;
      protected internal bool PRO_bWalkEnabled = true;
      protected internal bool PRO_bSeqAccess = false;
      protected internal System.Collections.IList PRO_oSeqList = null;
      protected internal int PRO_iSeqCount;
      protected internal int PRO_iCurItem;
   }
}
