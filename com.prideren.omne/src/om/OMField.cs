/*
 * Pairs a field id with a slice of a byte array, given by offset and length, and caches its string
 * form. The public setters check the id range and reset the offset to zero. OMgetData,
 * OMgetDataString and OMappend read only the slice, and equality and hashing use the id and the
 * slice bytes.
 */
using System;

namespace com.prideren.omne.om
{
  public class OMField : OMPrimal
  {
    protected internal byte[] PRO_ayData = null;
    protected internal int PRO_iFieldId = 0;
    protected internal int PRO_iOffSet = 0;
    protected internal int PRO_iLen = 0;
    protected internal String PRO_sData = null;

    public OMField (int iFieldId)
    {
      OMsetFieldId (iFieldId);
    }

    public OMField (int iFieldId, byte[] ayData)
    {
      OMsetFieldId (iFieldId);
      OMsetData (ayData);
    }

    public OMField (int iFieldId, String sData)
    {
      OMsetFieldId (iFieldId);
      OMsetData (sData);
    }

    public OMField (int iFieldId, OMByteBuffer oData)
    {
      OMsetFieldId (iFieldId);
      OMsetData (oData);
    }

    public virtual void OMsetFieldId (int iFieldId)
    {
      // Accepts 0 through 65535 inclusive, so ids above the reserved 32000 to 32767 block are
      // allowed too.
      if ((iFieldId < OMFieldIds.MNM_MIN_FIELD_ID) ||
	  (iFieldId > OMFieldIds.MNM_MAX_FIELD_ID))
	{
	  throw OMErrors.OMcreate (OMErrors.BAD_INPUT_ERROR, this, "OMsetFieldId");
	}
      
      PRO_iFieldId = iFieldId;
    }

    public virtual void OMsetData (OMByteBuffer oData)
    {
      if (oData == null)
	{
	  // A null buffer yields NO_HANDLE_ERROR, while the byte-array and string overloads below use
	  // NO_DATA_ERROR.
	  throw OMErrors.OMcreate (OMErrors.NO_HANDLE_ERROR, this, "OMsetData");
	} 
      PRO_ayData = oData.OMgetData ();
      PRO_iLen = oData.OMgetCurLen ();
      PRO_iOffSet = 0;
      PRO_sData =  null;
    }
    
    public virtual void OMsetData (byte[] ayData)
    {
      if (ayData == null)
	{
	  throw OMErrors.OMcreate (OMErrors.NO_DATA_ERROR, this, "OMsetData");
	} 
      // Keeps the caller's array itself, so later writes to that array change this field's
      // content.
      PRO_ayData = ayData;
      PRO_iLen = ayData.Length;
      PRO_iOffSet = 0;
      PRO_sData =  null;
    }
    
    public virtual void OMsetData (String sData)
    {
      if (sData == null)
	{
	  throw OMErrors.OMcreate (OMErrors.NO_DATA_ERROR, this, "OMsetData");
	} 
      PRO_ayData = OMMisc.OMtoBytes (sData);
      PRO_iLen = PRO_ayData.Length;
      PRO_iOffSet = 0;
      // The string is kept so OMgetDataString can return it without converting back.
      PRO_sData =  sData;
    }

    public virtual int OMgetFieldId ()
    {
      return PRO_iFieldId;
    }

    public int OMgetCurLen ()
    {
      return PRO_iLen;
    }

    public void OMappend (OMByteBuffer oBuf)
    {
      if (PRO_iLen > 0)
	{
	  oBuf.OMappend (PRO_ayData, PRO_iLen, PRO_iOffSet);
	}
    }

    public virtual OMByteBuffer OMgetData ()
    {
      if (PRO_iLen == 0) 
	{
	  return new OMByteBuffer ();
	}

      return new OMByteBuffer (PRO_ayData, PRO_iOffSet, PRO_iLen);
    }

    public virtual String OMgetDataString ()
    {
      if (PRO_sData != null)  return PRO_sData;
      
      if (PRO_iLen == 0) 
	{
	  PRO_sData = "";
	} 
      else
	{
	  PRO_sData = OMMisc.OMtoString (PRO_ayData, PRO_iOffSet, PRO_iLen);
	}

      return PRO_sData;
    }

    public override int GetHashCode ()
    {
      int iHash = PRO_iFieldId;
      for (int i = 0; i < PRO_iLen; i++)
	{
	  // Multiplies by 31 and adds each byte, wrapping on overflow; id 5 with bytes 1,2 gives
	  // 5*31+1=156, then 156*31+2=4838.
	  iHash = iHash*31;
	  iHash+=PRO_ayData [PRO_iOffSet + i];
	}
      
      return iHash;
    }

    public override bool Equals (Object oObj)
    {
      OMField oField;
      if ((oField = oObj as OMField) != null)
	{
	  if ( PRO_iFieldId == oField.PRO_iFieldId) 
	    {
	      if ( PRO_iLen == oField.PRO_iLen)
		{
		  for (int i = 0; i < PRO_iLen; i++)
		    {
		      // Only the slice bytes are compared, so equal fields may sit at different offsets in
		      // different arrays.
		      if (PRO_ayData[PRO_iOffSet + i] != oField.PRO_ayData[oField.PRO_iOffSet + i])
			{
			  return false;
			}
		    }
		  return true;
		}
	      else 
		return false;
	    } 
	  else 
	    return false;
	}
      else 
	return false;
    }


    /// <summary>
    /// Unlike the public constructors, skips the id range check and takes the slice as given.
    /// </summary>
    protected internal OMField(int iFieldId, byte[] ayData, int iLen, int iOffSet)
    {
      PRO_iFieldId = iFieldId;
      PRO_ayData = ayData;
      PRO_iLen = iLen;
      PRO_iOffSet = iOffSet;
      PRO_sData = null;
    }
  }
}
