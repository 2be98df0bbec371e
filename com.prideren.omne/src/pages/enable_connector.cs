/*
 * Enables the connector named by the required MNM_DEVICE_NAME parameter by passing that name to
 * OMenableConnector; no reply is appended.
 */
using com.prideren.omne.om;
namespace com.prideren.omne.pages
{
   public class enable_connector : OMPage   {   
      public enable_connector()   {
      }


      public override void OMrunPage(OMNEVerse oVerse, 
				     string sCurDevice,
                                     OMNM oReadNM, OMMessage oWriteMsg,
                                     string sLang)     {

	 oVerse.OMenableConnector(getParam(oReadNM,OM.MNM_DEVICE_NAME));
      }
   }
}
