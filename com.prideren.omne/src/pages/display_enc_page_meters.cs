using System;
using System.Text;
using System.Collections;
using com.prideren.omne;
using com.prideren.omne.om;

namespace com.prideren.omne.pages
{

	//This class is used to handle the following lexicon-based commands:
	//"display enc page meters".
	public class display_enc_page_meters : OMPage
	{
		public display_enc_page_meters()
		{
			OMsetHelp("[MNM_ENC_NAME 1 data]\n");
		}
		
		public override void  OMrunPage(OMNEVerse oVerse, System.String sDeviceName, OMNM oReadNM, OMMessage oWriteMsg, System.String sLang)
		{
			StringBuilder msg = new StringBuilder(8192);
			OMNM resultNM = new OMNM();
			System.String val = "";
			OMEnc enc = null;
			System.Collections.IEnumerator events = null;
			bool bFound = false;
			
			//If the language is not english, ignore requests.
			if (sLang.CompareTo("english") != 0)
				return ;
			
			//Are they looking for an encyclopaedia name?
			if (oReadNM.OMgetFieldCount(OMFIELD.ENC_NAME) > 0)
			{
				val = getParam(oReadNM, OMFIELD.ENC_NAME);
				
				//Get the encyclopaedia by name.
				if ((enc = oVerse.OMgetEnc(val)) == null)
				{
					throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR, this, "display_enc_page_meters");
				}
				
				bFound = true;
			}
			
			//Found one on this pass?  Dump it.
			if (bFound)
			{
				//We need to display this info.
				dumpSpecifiedEncMeters(enc, msg);
			}
			else
			{
				//Go through the list of encyclopaedias.
				events = oVerse.OMgetEncList().GetEnumerator();
				while (events.MoveNext())
				{
					//We need to display info about this encyclopaedia.
					enc = (OMEnc) events.Current;
					dumpSpecifiedEncMeters(enc, msg);
					msg.Append("\n");
				}
			}
			
			//Put the data in the nm.
			resultNM.OMaddData(OMFIELD.ALPHA_DATA, msg.ToString());
			oWriteMsg.OMappendMsg(resultNM.OMwriteMsg());
		}
		
		protected internal virtual void  dumpSpecifiedEncMeters(OMEnc oEnc, StringBuilder oData)
		{
			System.Collections.IEnumerator events;
			System.Collections.IDictionary success, failure, dispatched;
			System.String pageKey, strVal;
			int succount = 0, faicount = 0, noko_count = 0;
			
			success = oEnc.OMgetSuccessMeters();
			failure = oEnc.OMgetFailureMeters();
			if (success == null)
			{
				return ;
			}
			
			if (failure.Contains("no_known_object"))
			{
				noko_count = (int) failure["no_known_object"];
			}
			else
			{
				noko_count = 0;
			}
			
			//First write out the header line.
			oData.Append(" Encyclopaedia : " + oEnc.OMgetName() + "          Unknown Pages : ");
			oData.Append(noko_count + "\n");
			oData.Append("\n         Success       Fail            Page\n");
			
			//We will maintain a list of the names we dump.
			dispatched = System.Collections.Hashtable.Synchronized(new System.Collections.Hashtable());
			
			//List the pages in the success list.
			events = success.Keys.GetEnumerator();
			while (events.MoveNext())
			{
				//Write out page information for this one.
				pageKey = (System.String) events.Current;
				succount = (int) success[pageKey];
				if (failure.Contains(pageKey))
				{
					faicount = (int) failure[pageKey];
				}
				else
				{
					faicount = 0;
				}
				
				
				strVal = System.Convert.ToString(succount);
				for (int i = 16; i > strVal.Length; i--)
				{
					oData.Append(" ");
				}
				oData.Append(strVal);
				
				strVal = System.Convert.ToString(faicount);
				for (int i = 11; i > strVal.Length; i--)
				{
					oData.Append(" ");
				}
				oData.Append(strVal);
				oData.Append("      " + pageKey + "\n");
				
				//Put this into the list of done items.
				dispatched[pageKey] = pageKey;
			}
			
			//List pages that failed but no success.
			events = failure.Keys.GetEnumerator();
			while (events.MoveNext())
			{
				//Write out page information for this one.
				pageKey = (System.String) events.Current;
				if (pageKey.CompareTo("no_known_object") != 0 && !dispatched.Contains(pageKey))
				{
					faicount = (int) failure[pageKey];
					if (success.Contains(pageKey))
					{
						succount = (int) success[pageKey];
					}
					else
					{
						succount = 0;
					}
					
					
					strVal = System.Convert.ToString(succount);
					for (int i = 16; i > strVal.Length; i--)
					{
						oData.Append(" ");
					}
					oData.Append(strVal);
					
					strVal = System.Convert.ToString(faicount);
					for (int i = 11; i > strVal.Length; i--)
					{
						oData.Append(" ");
					}
					oData.Append(strVal);
					oData.Append("      " + pageKey + "\n");
				}
			}
		}
	}
}
