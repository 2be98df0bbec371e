namespace com.prideren.omne.om
{
    public class OMLexedEnc : OMPageEnc
    {
        public const int MIN_PERMISSION_LEVEL = 0;
        public const int MAX_PERMISSION_LEVEL = 16;
        /* These are fields value we know about in the page table.  All
        others are ignored.*/
        protected const int LEXICAL_REFERENCE = 0;
        protected const int PAGE = 1;
        protected const int HELP_FORMAT = 2;
        protected const int PERMISSION_LEVEL = 3;
        protected const int IS_FULLY_QUALIFIED = 4;
        /* We will load the page references out of this table */
        protected internal OMTbl PRO_oPageTbl;

        /*  Access the page references through a hash and a list */
        protected internal System.Collections.IDictionary PRO_oLexRefHash;
        protected internal System.Collections.IList PRO_oLexRefList;

        /* Only check if a page is defined when a user adds a page reference if
        the user wants us to.  We very well may add pages to the encyclopedia
        before they are added.  If we are loading a page reference - we want to
        check because a page reference but no page is a sloppy operational
        practice and should blow up.  If we are providing a user with an API
        which does not control the toolkit, then we want to prevent anne
        common errors*/
        protected internal bool PRO_bCheckPages;

        public OMLexedEnc(OMNEVerse oController, System.String sName): base(oController, sName)
        {
            /* Create a page table structure */
            initOMLexedEnc();
        }

        public virtual void OMaddPageTbl(System.String sTblName)
        {
            System.String sLexRef = null;
            System.String sPage = null;
            System.String sHelpFormat = null;
            System.String sFullyQual = null;
            bool bFullyQualified = false;
            int iPermissionLevel = 0;
            int iRowIndex;

            lock (this)
            {
                /* open the page table */
                PRO_oPageTbl.OMloadTbl(sTblName);
                for (iRowIndex = 0; iRowIndex < PRO_oPageTbl.OMgetNumRows(); iRowIndex++)
                {
                    sLexRef = PRO_oPageTbl.OMgetItem(iRowIndex, OMLexedEnc.LEXICAL_REFERENCE);
                    sPage = PRO_oPageTbl.OMgetItem(iRowIndex, OMLexedEnc.PAGE);
                    if (PRO_oPageTbl.OMisDefined(iRowIndex, OMLexedEnc.HELP_FORMAT))
                    {
                        sHelpFormat = PRO_oPageTbl.OMgetItem(iRowIndex, OMLexedEnc.HELP_FORMAT);
                    }
                    else
                    {
                        sHelpFormat = null;
                    }
                    if (PRO_oPageTbl.OMisDefined(iRowIndex, OMLexedEnc.PERMISSION_LEVEL))
                    {
                        iPermissionLevel = System.Int32.Parse(PRO_oPageTbl.OMgetItem(iRowIndex, OMLexedEnc.PERMISSION_LEVEL));
                    }
                    else
                    {
                        iPermissionLevel = 0;
                    }
                    if (PRO_oPageTbl.OMisDefined(iRowIndex, OMLexedEnc.IS_FULLY_QUALIFIED))
                    {
                        sFullyQual = PRO_oPageTbl.OMgetItem(iRowIndex, OMLexedEnc.IS_FULLY_QUALIFIED);
                        if (sFullyQual.CompareTo(OMConsts.YES) == 0)
                        {
                            bFullyQualified = true;
                        }
                        else if (sFullyQual.CompareTo(OMConsts.NO) == 0)
                        {
                            bFullyQualified = false;
                        }
                        else
                        {
                            throw OMErrors.OMcreate(OMConsts.OM_INVALID_VALUE, this, "OMaddPageTbl");
                        }
                    }
                    else
                    {
                        bFullyQualified = false;
                    }
                    OMaddPageRef(sLexRef, sPage, sHelpFormat, iPermissionLevel, bFullyQualified);
                }
                PRO_oPageTbl.OMclearTbl();
            }
        }

        public override void OMaddPageRef(System.String sLexRef)
        {
            OMaddPageRef(sLexRef, sLexRef, null, 0, false);
        }

        public override void OMaddPageRef(System.String sLexRef, System.String sPage)
        {
            OMaddPageRef(sLexRef, sPage, null, 0, false);
        }

        public virtual void OMaddPageRef(System.String sLexRef, System.String sPage, System.String sHelp, int iPermissionLevel, bool bFullyQualified)
        {
            OMLexRefEntry oPageRefEntry;

            lock (this)
            {
                /* cannot be null */
                if (sLexRef == null || sPage == null)
                {
                    throw OMErrors.OMcreate(OMConsts.OM_NULL_OBJECT, this, "OMaddPageRef");
                }
                /* check if permission level is in range */
                if (iPermissionLevel < OMLexedEnc.MIN_PERMISSION_LEVEL || iPermissionLevel > OMLexedEnc.MAX_PERMISSION_LEVEL)
                {
                    throw OMErrors.OMcreate(OMConsts.OM_INVALID_VALUE, this, "OMaddPageRef");
                }
                /* check for name clash */
                if (PRO_oLexRefHash.Contains(sLexRef))
                {
                    throw OMErrors.OMcreate(OMConsts.OM_ILL_FORMED_CONFIG, this, "OMaddPageRef");
                }
                /* check that page is defined */
                if (PRO_bCheckPages)
                {
                    OMPage oPage = (OMPage) getObject(sPage);
                }
                /* OMmake a new entry and add it to the hash and key the hash by the lex ref */
                oPageRefEntry = new OMLexRefEntry(sLexRef, sPage, sHelp, iPermissionLevel, bFullyQualified);
                PRO_oLexRefHash[sLexRef] = oPageRefEntry;
                PRO_oLexRefList.Add(sLexRef);
            }
        }

        public override OMLexRefEntry OMgetPageRef(System.String sLexRef)
        {
            OMLexRefEntry oLexRef = null;
            if (sLexRef == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_NULL_OBJECT, this, "OMgetPageRef");
            }
            if ((oLexRef = (OMLexRefEntry) PRO_oLexRefHash[sLexRef]) == null)
            {
                throw OMErrors.OMcreate(OMConsts.OM_LEXED_REF_NOT_FOUND, this, "OMgetPageRef");
            }
            return oLexRef;
        }

        public override void OMremovePageRef(System.String sLexRef)
        {
            lock (this)
            {
                if (sLexRef == null)
                {
                    throw OMErrors.OMcreate(OMConsts.OM_NULL_OBJECT, this, "OMremovePageRef");
                }
                if ((OMLexRefEntry) PRO_oLexRefHash[sLexRef] == null)
                {
                    throw OMErrors.OMcreate(OMConsts.OM_LEXED_REF_NOT_FOUND, this, "OMremovePageRef");
                }
                PRO_oLexRefHash.Remove(sLexRef);
                PRO_oLexRefList.Remove(sLexRef);
            }
        }

        public override System.Collections.IEnumerator OMgetPageList()
        {
            return PRO_oLexRefList.GetEnumerator();
        }

        public virtual bool OMgetCheckFlg()
        {
            return PRO_bCheckPages;
        }

        public virtual void OMenableCheck()
        {
            PRO_bCheckPages = true;
        }
        public virtual void OMdisableCheck()
        {
            PRO_bCheckPages = false;
        }

        protected internal override System.String getConfiguredPage(System.String sLexRef)
        {
            return OMgetPageRef(sLexRef).OMgetPage();
        }

        protected internal virtual void initOMLexedEnc()
        {
            PRO_oPageTbl = new OMTbl();
            PRO_oLexRefHash = new System.Collections.Hashtable();
            PRO_oLexRefList = new System.Collections.ArrayList();
            PRO_bCheckPages = true;
        }
    }
}
