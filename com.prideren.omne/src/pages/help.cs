using System;
using System.Collections;
using System.Text;

using com.prideren.omne.om;

namespace com.prideren.omne.pages
{
	public class help : OMPage
	{
		public help()
		{
		} // end of help constructor

		public override void	OMrunPage(OMNEVerse oVerse, String sDeviceName, 
		OMNM oReadNM, OMMessage oWriteMsg, String sLang)
		{
			// Create context variables
			StringBuilder	sbData = new StringBuilder(8192);
			OMNM		oSndNM = new OMNM();
			String		sEncName = "";
			OMEnc		oEnc = null;
			IEnumerator	iter = null;
			bool		bDumpSpecified = false;

			// Write help contents only if language is english
			if (sLang.CompareTo("english") != 0)
			{
				return;
			}//if (sLang.CompareTo("english") != 0)

			// If encyclopaedia name is specified, retrieve the
			// name and get the reference to the
			// encyclopaedia object
			if (oReadNM.OMgetFieldCount(DI_ENC_NAME) > 0)
			{
				sEncName = getParam(oReadNM, DI_ENC_NAME);
				if ((oEnc = oVerse.OMgetEnc(sEncName)) == null)
				{
					throw OMErrors.OMcreate(OM_ERR_ENC_NOT_IN_LIST,this,"help");
				}//if((oEnc=...
				bDumpSpecified = true;
			}//if (oReadNM.OMgetFieldCount(DI_ENC_NAME) > 0)


			// Dump the info about the encyclopaedia if specified
			if (bDumpSpecified)
			{
				dumpSpecifiedEncInfo(oEnc, sbData);
			}//if (bDumpSpecified)
			// Else Dump the info about all encs
			else
			{
				iter = ((IEnumerable)oVerse.OMgetEncList()).GetEnumerator();
				while (iter.MoveNext())
				{
					oEnc = ((OMEnc)iter.Current);
					dumpSpecifiedEncInfo(oEnc, sbData);
					sbData.Append("\n");
				}//while (iter.MoveNext())
			}//else

			// Add the data to be sent to the generic client
			oSndNM.OMaddData(DI_MSG, sbData.ToString());

			// Enqueue the help output message
			oWriteMsg.OMappendMsg(oSndNM.OMwriteMsg());
		} // end of OMrunPage

		protected internal virtual void	dumpSpecifiedEncInfo(OMEnc oEnc, 
		StringBuilder oData)
		{
			IEnumerator	iter = null;
			String		sPageName = "";

			// Return if this is not a page encyclopaedia
			if (oEnc.OMgetType() != OMEnc.TYPE_PAGE)
			{
				return;
			}//if (oEnc.OMgetType...

			// Dump Encyclopaedia name
			oData.Append(" Encyclopaedia Name : " + oEnc.OMgetName() + "\n");

			// Dump subscriber count
			oData.Append("        Subscribers : " + oEnc.OMgetRefCount() 
			+ "\n");
			oData.Append("\n");

			// Get list of page routines and dump
			if ((iter = oEnc.OMgetPageList()) != null)
			{
				while (iter.MoveNext())
				{
					sPageName = (String)iter.Current;
					oData.Append("              " + sPageName + "\n");
				}//while (iter.MoveNext())
			}//if ((iter = oEnc.OMgetPageList()) != null)

		} // end of dumpSpecifiedEncInfo


	} // end of class help
}
