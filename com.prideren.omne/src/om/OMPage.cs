/*
 * Base class for request handlers that read parameters from an incoming OMNM and write results
 * into an outgoing message. OMcallPage wraps the subclass's OMrunPage and counts the outcome in
 * the encoder's success or failure meters for the request name. The getParam and getOptParam
 * helpers fetch a field occurrence as a string.
 */
using System;
using System.Net.Sockets;

namespace com.prideren.omne.om
{
	public abstract class OMPage : OMPrimal
	{
		/// <summary>
		/// Help text returned by OMgetHelp; it starts with a default message, and OMsetHelp
		/// replaces it but never with null.
		/// </summary>
		protected internal string PRO_sHelpFmt;

		public abstract void OMrunPage(OMNEVerse oVerse, 
                                       string sDeviceName,
                                       OMNM oReadNM, 
                                       OMMessage oWriteMsg, 
                                       string sLang);

		public OMPage() : base()
		{
		    PRO_sHelpFmt = "No help specified.\n";
		}	
		
        /// <summary>
        /// Only an OMException counts as a failure and is rethrown. An exception of any other type
        /// leaves success true, so it is counted in the success meters while it propagates.
        /// </summary>
        public virtual void OMcallPage(OMNEVerse oVerse,
                                       OMPageEnc oEnc,
                                       string sRequest,
                                       string sDeviceName, 
                                       OMNM oReadNM,
                                       OMMessage oWriteMsg,
                                       string sLang)
        {
            bool success = true;
            try
            {
                OMrunPage(oVerse, sDeviceName, oReadNM, oWriteMsg, sLang);
            }
            catch(OMException e)
            {
                success = false;
                throw e;
            }
            finally
            {
                if (success)
                {
                    oEnc.OMincSuccessMeters(sRequest);
                }else{
                    oEnc.OMincFailureMeters(sRequest);
                }
            }           
        }

        public virtual void OMsetHelp(String sHelp)
        {
            if (sHelp == null)
                throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this,
                                        "OMsetHelp");
            PRO_sHelpFmt = sHelp;
        }

        public virtual string OMgetHelp()
        {
            return PRO_sHelpFmt;
        }

        protected internal virtual string getParam(com.prideren.omne.om.OMNM oReadNM, int iFieldId)
        { return getParam(oReadNM, iFieldId, 0); }

        protected internal virtual string getOptParam(com.prideren.omne.om.OMNM oReadNM, int iFieldId)
        { return getOptParam(oReadNM, iFieldId, 0); }
		
        /// <summary>
        /// A required parameter must exist at iIndex and be non-empty. Example: a field with one
        /// occurrence and iIndex 1 gives a count of 1, which is not greater than 1, so
        /// NO_DATA_ERROR is thrown.
        /// </summary>
        protected internal virtual string getParam(com.prideren.omne.om.OMNM oReadNM, int iFieldId, int iIndex)
        {
            string sParam = null;
            if (oReadNM.OMgetFieldCount(iFieldId) > iIndex)
            {
                sParam = oReadNM.OMgetDataString(iFieldId, iIndex);
            }
            else
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "getParam");
            }
            
            if (sParam.Length == 0)
            {
                throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "getParam");
            }
            
            return sParam;
        }

        /// <summary>
        /// An absent occurrence yields "", but one that is present and empty throws, so a returned
        /// "" always means the field was missing.
        /// </summary>
        protected internal virtual string getOptParam(com.prideren.omne.om.OMNM oReadNM, int iFieldId, int iIndex)
        {
            string sParam = "";
            if (oReadNM.OMgetFieldCount(iFieldId) > iIndex)
            {
                sParam = oReadNM.OMgetDataString(iFieldId, iIndex);
                if (sParam.Length == 0)
{
                    throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "getOptParam");
}
            }
            
            return sParam;
        }
	}
}
