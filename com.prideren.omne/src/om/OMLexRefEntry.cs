/*
 * Holds one lexical reference as an unchanging record: the reference name, the page it maps to,
 * optional help text, a permission level and a fully-qualified flag, all fixed by the constructor
 * and read through getters.
 */
namespace com.prideren.omne.om
{
    public class OMLexRefEntry : OMPrimal
    {
        private System.String PRI_sLexRef;
        private System.String PRI_sPage;
        private System.String PRI_sHelp;
        private int PRI_iPermissionLevel;
        private bool PRI_bFullyQualified;

        protected internal OMLexRefEntry(System.String sLexRef, System.String sPage, System.String sHelp, int iPermissionLevel, bool bFullyQualified)
        {
            PRI_sLexRef = sLexRef;
            PRI_sPage = sPage;
            // Null help stays null and any other value is stored as given, so OMgetHelp may return
            // null.
            if (sHelp != null)
                PRI_sHelp = sHelp;
            else
                PRI_sHelp = null;
            PRI_iPermissionLevel = iPermissionLevel;
            PRI_bFullyQualified = bFullyQualified;
        }


        /* getters */
        public virtual System.String OMgetPage()
        {
            return PRI_sPage;
        }
        public virtual System.String OMgetLexRef()
        {
            return PRI_sLexRef;
        }
        public virtual System.String OMgetHelp()
        {
            return PRI_sHelp;
        }
        public virtual int OMgetPermissionLevel()
        {
            return PRI_iPermissionLevel;
        }
        public virtual bool OMisFullyQualified()
        {
            return PRI_bFullyQualified;
        }
    }
}
