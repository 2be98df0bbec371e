using System;

namespace com.prideren.omne.om
{
    public partial class OMSubscriptions
    {
        /// <summary>
        /// Maps a field (id and data) to its subscription number, giving it a
        /// new number on first use; counts the subscribers of the mapping.
        /// </summary>
        protected internal virtual int addFld(OMField oFld)
        {
            FldInfo oFldInfo = (FldInfo)PRI_oFldToNum[oFld];
            if (oFldInfo != null)
            {
                oFldInfo.iSubscribers++;
                return oFldInfo.iNum;
            }
            oFldInfo = new FldInfo(getNum());
            PRI_oFldToNum[oFld] = oFldInfo;
            PRI_oNumToFld[oFldInfo.iNum] = oFld;
            PRI_oActiveFlds[oFld.OMgetFieldId()]++;
            return oFldInfo.iNum;
        }

        /// <summary>
        /// Drops one subscriber of the field mapped to iNum; the mapping and
        /// its number are freed with the last subscriber.
        /// </summary>
        protected internal virtual void removeFld(int iNum)
        {
            OMField oFld = (OMField)PRI_oNumToFld[iNum];
            if (oFld == null)
            {
                throw OMErrors.OMcreate(OMErrors.INTERNAL_ERROR, this, "removeFld");
            }
            FldInfo oFldInfo = (FldInfo)PRI_oFldToNum[oFld];
            if (--oFldInfo.iSubscribers > 0)
            {
                return;
            }
            PRI_oFldToNum.Remove(oFld);
            PRI_oNumToFld.Remove(iNum);
            PRI_oActiveFlds[oFld.OMgetFieldId()]--;
            putNum(iNum);
        }
    }
}
