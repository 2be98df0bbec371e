/*
 * Groups items under keys, keeping for each key an ArrayList of its items in insertion order
 * inside a Hashtable, along with running totals of keys and items. Adding appends to a key's list
 * and creates that list on first use. Removing deletes a key once its list empties, so every
 * stored list holds at least one item. Two cursor-style walks keep their state in instance fields:
 * OMgetFirstKeyedItem then OMgetNextKeyedItem walk one key's list, and OMgetFirstItem then
 * OMgetNextItem walk every list in Hashtable order. Both walks use PRO_oItemsList, so starting one
 * disturbs the other.
 */
using System;
using System.Collections;

namespace com.prideren.omne.om{

public class OMList:OMPrimal{

	/// <summary>
	/// Number of keys that have a non-empty list, kept in step with PRO_oBackbone by each add,
	/// remove and reset.
	/// </summary>
	protected internal long PRO_lNumKeys;
	/// <summary>
	/// Sum of all list lengths; OMremoveKey subtracts a whole list at once.
	/// </summary>
	protected internal long PRO_lNumItems;
	protected internal Hashtable PRO_oBackbone;
	/// <summary>
	/// Enumerator over the Hashtable's values (the per-key lists) for the all-items walk; null when
	/// no such walk is active.
	/// </summary>
	protected internal IEnumerator PRO_oKeysList;
	/// <summary>
	/// Enumerator over the list currently being walked, used by both walks and set to null when a
	/// walk runs out.
	/// </summary>
	protected internal IEnumerator PRO_oItemsList;
	protected internal IList PRO_oCurKey;

/**********************************************************************************
 * PUBLIC METHODS
 **********************************************************************************/
	public OMList(){
		initOMList(0);
	}
	public OMList(int iInitialSize){
		initOMList(iInitialSize);
	}

	public virtual void OMadd(Object oKey, Object oItem){
		if(oKey == null || oItem == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMadd");
		}
		
		IList oList;
		// Hashtable's indexer yields null for a missing key, so this branch creates the key's list
		// and counts the new key.
		if (PRO_oBackbone[oKey] == null) // does not exist yet
		{
			oList = new ArrayList();
			oList.Add(oItem);
			PRO_oBackbone[oKey] = oList;
			PRO_lNumKeys++;
		}
		else {
			oList = (ArrayList)PRO_oBackbone[oKey];
			oList.Add(oItem);
		}
		PRO_lNumItems++;
	}
	/// <summary>
	/// Removes by position within a key's list. A missing key returns null without error, but an
	/// index past the end of an existing list throws: with two items, index 2 gives Count 2 &lt; 3.
	/// </summary>
	public virtual Object OMremove(Object oKey, int iIndex){
		if(oKey == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMremove");
		}
		
		if (iIndex < 0){
			throw OMErrors.OMcreate(OMError.INVALID_INDEX, this, "OMremove");
		}
		
		IList oList = (ArrayList)PRO_oBackbone[oKey];
		Object oItem = null;
		if (oList != null){
			if (oList.Count < (iIndex + 1)){
				throw OMErrors.OMcreate(OMError.INVALID_INDEX, this, "OMremove");
			}
			oItem = oList[iIndex];
			oList.RemoveAt(iIndex);
			// Dropping the emptied key keeps every stored list non-empty, so PRO_lNumKeys counts
			// only keys that still hold items.
			if(oList.Count == 0){
				PRO_oBackbone.Remove(oKey);
				PRO_lNumKeys--;
			}
			PRO_lNumItems--;
		}
		
		return oItem;
	}

	/// <summary>
	/// Removes only the first item equal to oVal, found by IList.IndexOf, which compares with
	/// Equals. Returns the stored instance, or null when the key or value is absent.
	/// </summary>
	public Object OMremove(Object oKey, Object oVal){
		if(oKey == null || oVal == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMremove");
		}
		
		Object oItem = null;
		
		IList oList = (IList)PRO_oBackbone[oKey];
		if (oList != null){
			int index = oList.IndexOf(oVal);
			if (index >= 0){
				oItem = oList[index];
				oList.RemoveAt(index);
				if (oList.Count == 0)
				{
					PRO_oBackbone.Remove(oKey);
					PRO_lNumKeys--;
				}
				PRO_lNumItems--;
			}
		}
		
		return oItem;
	}

	/// <summary>
	/// Unlike OMremove, an index past the end returns null instead of throwing; a missing key also
	/// returns null.
	/// </summary>
	public virtual Object OMget(Object oKey, int iIndex){
		if(oKey == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMget");
		}
		
		if (iIndex < 0){
			throw OMErrors.OMcreate(OMError.INVALID_INDEX, this, "OMget");
		}
		
		IList oList = (ArrayList)PRO_oBackbone[oKey];
		Object oItem = null;
		if (oList != null){
			if (oList.Count < (iIndex + 1))
				return null;
			oItem = oList[iIndex];
		}
		
		return oItem;
	}

	/// <summary>
	/// Starts a walk over one key's items and returns the first. A missing key returns null and
	/// leaves any earlier walk state in place.
	/// </summary>
	public virtual Object OMgetFirstKeyedItem(Object oKey){
		if(oKey == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMgetFirstKeyedItem");
		}
		
	    IList oList = (ArrayList)PRO_oBackbone[oKey];
		if(oList != null){
	    	PRO_oItemsList = oList.GetEnumerator();
		}
	    else{
	    	return null;
		}
	    return OMgetNextKeyedItem();
	}

	/// <summary>
	/// Needs a walk begun by OMgetFirstKeyedItem or OMgetFirstItem. When the items run out it
	/// clears PRO_oItemsList, so a further call throws until a new walk starts. Changing the list
	/// during the walk makes ArrayList's enumerator throw on MoveNext.
	/// </summary>
	public virtual Object OMgetNextKeyedItem(){
		if(PRO_oItemsList == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMgetNextKeyedItem");
		}
		
		if (!PRO_oItemsList.MoveNext())
		{
			PRO_oItemsList = null;
			return null;
		}
		else{
			return PRO_oItemsList.Current;
		}
	}

	public virtual Object OMgetFirstItem()
	{
		// The lock on SyncRoot covers only creating the enumerators and taking the first list; the
		// rest of the walk runs outside it.
		lock( PRO_oBackbone.SyncRoot ) {
			PRO_oKeysList = PRO_oBackbone.Values.GetEnumerator();
			if (PRO_oKeysList.MoveNext())
			{
				PRO_oCurKey = (ArrayList)PRO_oKeysList.Current;
				PRO_oItemsList = PRO_oCurKey.GetEnumerator();
			}
			else {
				return null;
			}
		}
		return OMgetNextItem();
	}

    public virtual Object OMgetNextItem(){
	    if ((PRO_oKeysList == null) || (PRO_oItemsList == null)){
	    	throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMgetNextItem");
		}

	    if (PRO_oItemsList.MoveNext()){
	    	return PRO_oItemsList.Current;
		}
		// When the current list is used up, moves on to the next key's list, skipping any list
		// that yields nothing. Reaching the end clears both enumerators, so the next call throws.
		while(PRO_oKeysList.MoveNext()){
			PRO_oCurKey = (ArrayList) PRO_oKeysList.Current;
			PRO_oItemsList = PRO_oCurKey.GetEnumerator();
			if (PRO_oItemsList.MoveNext()){
				return PRO_oItemsList.Current;
			}
		}
		PRO_oKeysList = null;
		PRO_oItemsList = null;
		return null;
    }

    public virtual int OMgetCount(Object oKey){
		if(oKey == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMgetCount");
		}
		
		IList oList = (ArrayList)PRO_oBackbone[oKey];
		if (oList == null){
			return 0;
		}
		else{
			return oList.Count;
		}
    }

    /// <summary>
    /// Returns the stored list itself, or null for a missing key; adding or removing through it
    /// leaves PRO_lNumKeys and PRO_lNumItems unchanged.
    /// </summary>
    public virtual ArrayList OMgetKeyedList(Object oKey){
	    if(oKey == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMgetKeyedList");
		}
	    return (ArrayList)PRO_oBackbone[oKey];
    }

    /// <summary>
    /// Copies the keys into a new ArrayList that is separate from the Hashtable.
    /// </summary>
    public ArrayList OMgetKeyList(){
    	ArrayList oReturnList = new ArrayList();
		IDictionaryEnumerator myEnumerator = PRO_oBackbone.GetEnumerator();
		while(myEnumerator.MoveNext())
			oReturnList.Add(myEnumerator.Entry.Key);
		
		return oReturnList;
    }

    /// <summary>
    /// Unlike OMremove, a missing key throws INVALID_KEY here; the item total drops by the whole
    /// list's length.
    /// </summary>
    public virtual void OMremoveKey(Object oKey){
		if(oKey == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMremoveKey");
		}
		
		IList oList = (ArrayList)PRO_oBackbone[oKey];
		if (oList == null){
			throw OMErrors.OMcreate(OMError.INVALID_KEY, this, "OMremoveKey");
		}
		PRO_lNumItems -= oList.Count;
		PRO_oBackbone.Remove(oKey);
		PRO_lNumKeys--;
    }

    public virtual int OMgetKeyCount(){
		return (int) PRO_lNumKeys;
    }

    public virtual int OMgetTotalCount(){
		return (int) PRO_lNumItems;
    }

    public virtual void OMreset(){
		PRO_oBackbone.Clear();
		PRO_lNumKeys = 0;
		PRO_lNumItems = 0;
    }



/**********************************************************************************
 * PROTECTED or PACKAGE-PRIVATE METHODS
 **********************************************************************************/

    protected internal virtual void initOMList(int iInitialSize){
		// A negative size is rejected; zero takes Hashtable's default capacity, and any other
		// value presizes it.
		if (iInitialSize < 0)
			throw OMErrors.OMcreate(OMError.INVALID_INDEX, this, "initOMList");
		if (iInitialSize == 0)
			PRO_oBackbone = new Hashtable();
		else
			PRO_oBackbone = new Hashtable(iInitialSize);
		PRO_lNumKeys = 0;
		PRO_lNumItems = 0;
    }
}

}
