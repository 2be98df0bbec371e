/*
 * Lists every entry of the verse's object store, one line per entry, using each value's string
 * form. Keys are not printed, and lines follow the dictionary's enumeration order. The text is
 * returned as one MNM_CONSOLE_DATA item.
 */
using System.Collections;
using System.Text;
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
   public class display_object_store : OMPage   {   
      public display_object_store()   {
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sDeviceName,
                                     OMNM oReadNM, OMMessage oWriteMsg,
                                     string sLang)     {

	 IDictionaryEnumerator      oIter = null;
         StringBuilder oData = new StringBuilder();
	 OMNM writeNM = new OMNM();

	 oIter = oVerse.OMgetObjectStore().GetEnumerator();
	 while(oIter.MoveNext())   {
	    oData.Append( oIter.Value+"\n");
	 }

	 writeNM.OMaddData(OM.MNM_CONSOLE_DATA,oData.ToString());
         oWriteMsg.OMappendMsg(writeNM.OMwriteMsg());
      }
   }
}
