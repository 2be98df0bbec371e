/*
 * Keeps subscriptions, each a set of NM fields paired with a caller context, and reports which
 * subscriptions a message satisfies. Each field gets an integer number from a pool that getNum and
 * putNum manage, reusing freed numbers. A subscription stores its numbers sorted. It is listed in
 * PRI_oSubList and indexed in PRI_oSubMap by an IntKey of those numbers. OMmatch turns a message's
 * fields into numbers and keeps every subscription whose numbers are all present. find leaves the
 * key it built in PRI_oKey, and removeMultiKey depends on it, so OMremove calls find first.
 */
using System;
using System.Collections;
using System.Text;

namespace com.prideren.omne.om
{
    public partial class OMSubscriptions : OMPrimal
    {
        /// <summary>
        /// Runs before initSubscriptions in the constructor, so the pool's first number is
        /// FIRST_MAPPING.
        /// </summary>
        private void InitBlock()
        {
            PRI_oNextNum = OMSubscriptions.FIRST_MAPPING;
        }
        // Constants
        protected internal const int NO_MAPPING = 0;
        /// <summary>
        /// Numbers start at 1, so NO_MAPPING (0) is never a real number and findFld can return it
        /// to mean the field has no number.
        /// </summary>
        protected internal const int FIRST_MAPPING = 1;
        protected internal const int NO_INDEX = -1;

        /// <summary>
        /// One slot for every field id from 0 to OMNM_DELETED_FIELD, 65536 slots in all, used to
        /// size PRI_oActiveFlds.
        /// </summary>
        protected internal const int MAX_FIELDS = OMTags.OMNM_DELETED_FIELD + 1;

        // Private Member Variables
        private int PRI_oNextNum;
        /// <summary>
        /// Counts additions, removals and match outcomes; OMgetMeters hands out this same object.
        /// </summary>
        private OMSubscriptionMeters PRI_oMeters = null;
        /// <summary>
        /// Numbers currently handed out by getNum; putNum searches it and rejects a number not
        /// found here.
        /// </summary>
        private System.Collections.IList PRI_oInUseList = null;
        /// <summary>
        /// Numbers given back by putNum; getNum takes from the end, so the most recently freed
        /// number is reused first.
        /// </summary>
        private System.Collections.IList PRI_oFreeList = null;
        /// <summary>
        /// Every subscription in the order added; OMmatch scans in this order, which decides the
        /// one match single mode keeps.
        /// </summary>
        private System.Collections.IList PRI_oSubList = null;
        /// <summary>
        /// Cleared at the start of every OMmatch call and returned from it, so a list already
        /// returned is overwritten by the next call.
        /// </summary>
        private System.Collections.IList PRI_oMatchList = null;

        /// <summary>
        /// IntKey of sorted numbers to a list of subscriptions with exactly that set; a list holds
        /// more than one only when unique mode is off.
        /// </summary>
        private System.Collections.IDictionary PRI_oSubMap = null;
        /// <summary>
        /// Field to FldInfo; findFld reads a field's number from here.
        /// </summary>
        private System.Collections.IDictionary PRI_oFldToNum = null;
        /// <summary>
        /// Number back to field; OMdump reads it to print each subscription's fields.
        /// </summary>
        private System.Collections.IDictionary PRI_oNumToFld = null;
        /// <summary>
        /// Indexed by field id; OMmatch ignores every field whose entry here is not above zero.
        /// </summary>
        private int[] PRI_oActiveFlds = null;
        private bool PRI_bSingleMode = false;
        /// <summary>
        /// Unique mode is on by default, so OMadd rejects a field set that already has a
        /// subscription.
        /// </summary>
        private bool PRI_bUniqueMode = true;

        /// <summary>
        /// Scratch buffer for a message's numbers in OMmatch; it is replaced when too small and
        /// never shrunk.
        /// </summary>
        private int[] PRI_aiNum = null;
        /// <summary>
        /// Sorted numbers built by find and wrapped into PRI_oKey by findMultiKey.
        /// </summary>
        private int[] PRI_aiSubSeq = null;
        /// <summary>
        /// Set only by findMultiKey; removeMultiKey removes under this key, so it is correct only
        /// right after a find that returned a subscription.
        /// </summary>
        private IntKey PRI_oKey = null;
        /// <summary>
        /// Shared field whose id OMmatch overwrites for each incoming field that has data, to look
        /// up a second number for that id.
        /// </summary>
        private OMField PRI_oTmpFld = null;

        // Constructors
        public OMSubscriptions()
        {
            InitBlock();
            initSubscriptions();
        }

        // Public Methods
        public virtual void OMadd(OMField[] oFldArr, System.Object oContext)
        {
            Subscription oSub = null;
            if (oFldArr == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMadd");
            }
            // find sorts numbers before lookup, so the same fields given in another order still
            // count as already existing.
            if (PRI_bUniqueMode && OMfind(oFldArr) != null)
            {
                throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR, this, "OMadd");
            }
            // addFld supplies one number per field, in the order of the array.
            int[] aiNum = new int[oFldArr.Length];
            for (int i = 0, ii = oFldArr.Length; i < ii; i++)
            {
                aiNum[i] = addFld(oFldArr[i]);
            }

            // Sorting makes the key independent of field order: numbers 5 and 2 become [2,5]
            // whichever field came first.
            System.Array.Sort(aiNum);
            oSub = new Subscription(aiNum, oContext);

            // The subscription goes last in PRI_oSubList and last in its PRI_oSubMap list, so it
            // is the one find returns for this set.
            PRI_oSubList.Add(oSub);
            addMultiKey(oSub, aiNum);
            PRI_oMeters.OMincAdditions();
        }

        /// <summary>
        /// Removes the newest subscription with exactly these fields and returns its context, or
        /// throws NO_DATA_ERROR if none exists. find must run first: it sets PRI_oKey, and
        /// removeMultiKey drops the same last list entry that find returned.
        /// </summary>
        public virtual System.Object OMremove(OMField[] oFldArr)
        {
            if (oFldArr == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMremove");
            }
            Subscription oSub = find(oFldArr);
            if (oSub == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "OMremove");
            }
            // Each of the subscription's numbers is handed to removeFld before the key entry and
            // list entry are dropped.
            for (int i = 0, ii = oSub.aiNum.Length; i < ii; i++)
            {
                removeFld(oSub.aiNum[i]);
            }
            removeMultiKey();
            // Subscription does not override Equals, so IndexOf matches by reference and finds
            // exactly this object.
            int iIndex = PRI_oSubList.IndexOf(oSub);
            if (iIndex != -1)
            {
                PRI_oSubList.RemoveAt(iIndex);
            }
            else
            {
                throw OMErrors.OMcreate(OMErrors.INTERNAL_ERROR, this, "OMremove");
            }
            PRI_oMeters.OMincRemovals();
            return (oSub.oContext);
        }

        /// <summary>
        /// Returns the context of the newest subscription with exactly these fields, in any order,
        /// or null. A stored null context also gives null, so null alone does not tell the two
        /// cases apart.
        /// </summary>
        public virtual System.Object OMfind(OMField[] oFldArr)
        {
            if (oFldArr == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMfind");
            }
            Subscription oSub;
            if ((oSub = find(oFldArr)) == null)
            {
                return null;
            }
            return oSub.oContext;
        }

        public virtual System.Collections.IList OMmatch(OMNM oNM)
        {
            if (oNM == null)
            {
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMmatch");
            }
            Subscription oSub;
            OMField oFld;
            bool bMatch;
            int iPos;

            // Each field can add up to two numbers. For example, a 10-field message needs 20
            // slots, so the initial 16-slot buffer is replaced.
            int iMaxNum = (int) oNM.OMgetNumberOfFields();
            int iNextNum = 0;

            if (PRI_aiNum.Length < (2 * iMaxNum))
            {
                PRI_aiNum = new int[2 * iMaxNum];
            }

            PRI_oMatchList.Clear();
            // fields can be duplex, data part comes with 1 indicating a field to
            // have a data value and 0 otherwise.
            for (oFld = oNM.OMgetFirstField(); oFld != null; oFld = oNM.OMgetNextField())
            {
                // Field ids index PRI_oActiveFlds directly; an id outside 0 to 65535 would throw
                // IndexOutOfRangeException.
                if (PRI_oActiveFlds[oFld.OMgetFieldId()] > 0)
                {
                    if ((iPos = findFld(oFld)) != NO_MAPPING)
                    {
                        PRI_aiNum[iNextNum] = iPos;
                        iNextNum++;
                    }
                    // When the field has data, PRI_oTmpFld carrying the same id is looked up too.
                    // One field can therefore supply the numbers of both forms a subscription may
                    // have been made with.
                    if (oFld.OMgetCurLen() > 0)
                    {
                        PRI_oTmpFld.OMsetFieldId(oFld.OMgetFieldId());
                        if ((iPos = findFld(PRI_oTmpFld)) != NO_MAPPING)
                        {
                            PRI_aiNum[iNextNum] = iPos;
                            iNextNum++;
                        }
                    }
                }
            }

            // Only the filled part is sorted, so each check below can use a binary search over it.
            System.Array.Sort(PRI_aiNum, 0, iNextNum);
            int[] aiNum = new int[iNextNum];
            for (int i = 0; i < iNextNum; i++)
            {
                aiNum[i] = PRI_aiNum[i];
            }

            // A subscription matches when every one of its numbers is among the message's numbers.
            // Message [2,5,7] matches [2,7] but not [2,3], and a subscription with no numbers
            // matches every message.
            for (int i = 0, ii = ((IList)PRI_oSubList).Count; i < ii; i++)
            {
                oSub = (Subscription)PRI_oSubList[i];
                bMatch = true;
                for (int j = 0, jj = oSub.aiNum.Length; j < jj; j++)
                {
                    if (System.Array.BinarySearch(aiNum, 0, iNextNum, oSub.aiNum[j]) < 0)
                    {
                        bMatch = false;
                        break;
                    }
                }
                if (bMatch)
                {
                    PRI_oMatchList.Add(oSub.oContext);
                    // In single mode, only the first match in PRI_oSubList order is returned.
                    if (PRI_bSingleMode)
                    {
                        break;
                    }
                }
            }

            // Every call counts as a match; it also counts as bad when nothing matched and as good
            // otherwise.
            PRI_oMeters.OMincMatches();

            if (((int)((ICollection)PRI_oMatchList).Count) == 0)
            {
                PRI_oMeters.OMincBadMatches();
            }
            else
            {
                PRI_oMeters.OMincGoodMatches();
            }

            // The shared PRI_oMatchList itself is returned, not a copy.
            return PRI_oMatchList;
        }

        /// <summary>
        /// In single mode, OMmatch stops at the first matching subscription.
        /// </summary>
        public virtual void OMsetSingleMode(bool bMode)
        {
            PRI_bSingleMode = bMode;
        }

        public virtual bool OMgetSingleMode()
        {
            return PRI_bSingleMode;
        }

        /// <summary>
        /// With unique mode off, OMadd accepts an existing field set. Such subscriptions share one
        /// PRI_oSubMap list, and find, OMfind and OMremove reach the newest first.
        /// </summary>
        public virtual void OMsetUniqueMode(bool bMode)
        {
            PRI_bUniqueMode = bMode;
        }

        public virtual bool OMgetUniqueMode()
        {
            return PRI_bUniqueMode;
        }

        /// <summary>
        /// Returns the live meters, whose counts keep changing after the call.
        /// </summary>
        public OMSubscriptionMeters OMgetMeters()
        {
            return PRI_oMeters;
        }

        public void OMresetMeters()
        {
            PRI_oMeters.OMreset();
        }

        /// <summary>
        /// Builds the same text as the StringBuilder overload and writes it to standard output.
        /// </summary>
        public virtual void OMdump()
        {
            System.Text.StringBuilder oBuf = new System.Text.StringBuilder();
            OMdump(oBuf);
            System.Console.Out.WriteLine(oBuf.ToString());
        }

        /// <summary>
        /// Appends a header, then one line per subscription. Each field prints as its id and 0 when
        /// its current length is 0, or its id, 1 and its data string; the numbers follow in
        /// parentheses. Example: "#0\t12 0 15 1 abc  ( 2 5 )".
        /// </summary>
        public virtual void OMdump(System.Text.StringBuilder oBuf)
        {

            Subscription oSub;
            OMField oFld;
            int iIndex;

            oBuf.Append("<OMSubscriptons> (");
            oBuf.Append(GetHashCode());
            oBuf.Append(")\n");
            for (int i = 0; i < ((int)((ICollection)PRI_oSubList).Count); i++)
            {
                oSub = (Subscription)PRI_oSubList[i];
                oBuf.Append(("#" + i + "\t"));
                for (int j = 0; j < oSub.aiNum.Length; j++)
                {
                    iIndex = oSub.aiNum[j];
                    oFld = (OMField)PRI_oNumToFld[iIndex];
                    if (oFld.OMgetCurLen() == 0)
                    {
                        oBuf.Append(oFld.OMgetFieldId()).Append(" 0 ");
                    }
                    else
                    {
                        oBuf.Append(oFld.OMgetFieldId()).Append(" 1 ").Append(oFld.OMgetDataString()).Append(" ");
                    }
                }
                oBuf.Append(" ( ");
                for (int j = 0; j < oSub.aiNum.Length; j++)
                {
                    oBuf.Append(oSub.aiNum[j]).Append(" ");
                }
                oBuf.Append(")");
                oBuf.Append('\n');
            }
        }

        // Private Methods
        private void addMultiKey(Subscription oSub, int[] aiNum)
        {
            // The key holds the subscription's own array, not a copy, so that array must stay
            // unchanged while the subscription is stored.
            System.Collections.IList oList;
            IntKey oKey = new IntKey(aiNum);
            oList = (System.Collections.IList)PRI_oSubMap[oKey];
            if (oList == null)
            {
                oList = new System.Collections.ArrayList();
                oList.Add(oSub);
                PRI_oSubMap[oKey] = oList;
            }
            else
            {
                oList.Add(oSub);
            }
        }

        /// <summary>
        /// Returns the last subscription added under PRI_aiSubSeq's key, or null. Keeping the key
        /// in PRI_oKey lets removeMultiKey reach the same list later.
        /// </summary>
        private Subscription findMultiKey()
        {
            Subscription oSub;

            PRI_oKey = new IntKey(PRI_aiSubSeq);

            System.Collections.IList oList = (System.Collections.IList)PRI_oSubMap[PRI_oKey];
            if (oList == null)
            {
                return null;
            }
            else
            {
                int iSize = ((int)((ICollection)oList).Count);
                oSub = (Subscription)oList[iSize - 1];
                return oSub;
            }
        }

        /// <summary>
        /// Drops the last entry under PRI_oKey, the same entry findMultiKey returned. When it was
        /// the only entry, the key is removed too, so no empty list stays in the map.
        /// </summary>
        private void removeMultiKey()
        {
            System.Collections.IList oList = (System.Collections.IList)PRI_oSubMap[PRI_oKey];
            if (oList != null)
            {
                int iSize = ((int)((ICollection)oList).Count);
                oList.RemoveAt(iSize - 1);
                if (iSize == 1)
                {
                    PRI_oSubMap.Remove(PRI_oKey);
                }
            }
        }

        /// <summary>
        /// If any field has no number, no subscription can contain it, so null returns at once and
        /// PRI_oKey keeps its old value. Sorting matches the order OMadd stored.
        /// </summary>
        private Subscription find(OMField[] oFldArr)
        {
            int iNum;

            PRI_aiSubSeq = new int[oFldArr.Length];
            for (int i = 0, ii = oFldArr.Length; i < ii; i++)
            {
                iNum = findFld(oFldArr[i]);
                if (iNum == NO_MAPPING)
                {
                    return null;
                }
                PRI_aiSubSeq[i] = iNum;
            }
            System.Array.Sort(PRI_aiSubSeq);
            return findMultiKey();
        }

        // Protected Internal Methods
        protected internal virtual int findFld(OMField oFld)
        {
            // Gives the field's number from its FldInfo, or NO_MAPPING when the field has no
            // entry.
            FldInfo oFldInfo = (FldInfo)PRI_oFldToNum[oFld];
            if (oFldInfo != null)
            {
                return oFldInfo.iNum;
            }
            else
            {
                return NO_MAPPING;
            }
        }

        /// <summary>
        /// Reuses the most recently freed number, else issues PRI_oNextNum and advances it; either
        /// way the number joins the in-use list. After 1, 2 and 3 are issued and 2 is put back, the
        /// next call returns 2, not 4.
        /// </summary>
        protected internal virtual int getNum()
        {
            int iNum;
            int iTmpNum;
            if (PRI_oFreeList.Count < 1)
            {
                iNum = PRI_oNextNum;
                PRI_oInUseList.Add(PRI_oNextNum);
                PRI_oNextNum++;
            }
            else
            {
                iTmpNum = (int)PRI_oFreeList[PRI_oFreeList.Count - 1];
                PRI_oFreeList.RemoveAt(PRI_oFreeList.Count - 1);
                PRI_oInUseList.Add(iTmpNum);
                iNum = iTmpNum;
            }
            return iNum;
        }

        /// <summary>
        /// A number never issued, at or above PRI_oNextNum, throws BAD_INPUT_ERROR. An issued
        /// number that is not in use, such as one put back twice, throws INTERNAL_ERROR. The search
        /// is linear in the in-use count.
        /// </summary>
        protected internal virtual void putNum(int iNum)
        {
            int iInUseNum;
            bool bFound = false;
            if (iNum >= PRI_oNextNum)
            {
                throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "putNum");
            }

            for (int i = 0, ii = ((int)((ICollection)PRI_oInUseList).Count); i < ii; i++)
            {
                iInUseNum = (int)PRI_oInUseList[i];
                if (iNum == iInUseNum)
                {
                    PRI_oInUseList.RemoveAt(i);
                    bFound = true;
                    break;
                }
            }
            if (bFound == false)
            {
                throw OMErrors.OMcreate(OMErrors.INTERNAL_ERROR, this, "putNum");
            }
            PRI_oFreeList.Add(iNum);
        }


        /// <summary>
        /// Starts empty: PRI_aiNum has 16 slots and grows in OMmatch, and PRI_oActiveFlds has
        /// MAX_FIELDS slots, all zero.
        /// </summary>
        protected internal virtual void initSubscriptions()
        {
            PRI_oInUseList = new System.Collections.ArrayList();
            PRI_oFreeList = new System.Collections.ArrayList();
            PRI_oSubList = new System.Collections.ArrayList();
            PRI_oMatchList = new System.Collections.ArrayList();
            PRI_oFldToNum = new Hashtable();
            PRI_oNumToFld = new Hashtable();
            PRI_oSubMap = new Hashtable();
            PRI_oActiveFlds = new int[MAX_FIELDS];
            PRI_oMeters = new OMSubscriptionMeters();
            PRI_aiNum = new int[16];
            PRI_oTmpFld = new OMField(0, "");
        }
    }
}
