using System;
using System.Text;

using om = com.prideren.omne.om;

namespace com.prideren.omne.ose 
{
	public class WatchInfo : com.prideren.omne.om.OMPrimal
	{

		/**
          *i Constant for request info -- a watch of images
        */
		public const int WATCH_IMAGE = 1;
		
		/**
          *i Constant for request info -- a watch of updates
        */
		public const int WATCH_UPDATES = 2;

		/**
          *i Constant for request info -- a watch of image and updates
        */
		public const int WATCH_IMAGE_AND_UPDATES = 3;

		
		/**
          *i Request info -- the request info object this watch is based on (if any)
        */
		protected internal RqInfo PRO_oRqInfo = null;

		/**
          *i Request info -- keysfor this watch
        */
		protected internal string[] PRO_asKeys = null;
		
		/**
          *i Request info -- field data
        */
		protected internal string[] PRO_asData = null;

		/**
          *i Request info -- fields
        */
		protected internal int[] PRO_aiFlds = null;

		/**
          *i Request information used when making the watch -- the notifier for the watch
        */
		protected internal WatchCb PRO_oNotify = null;

		/**
          *i Request information used when making the watch -- the context for the watch
        */
		protected internal Object PRO_oContext = null;

		/**
          *i Request Information used when making watch -- the type of watch
        */
		protected internal int PRO_iType = 0;
		
		/**
          *i Internal information -- the outgoing request
        */
		protected internal om.OMRequest PRO_oRequest = null;

		/**
          *i Stats -- the number of updates processed
        */
		protected internal long PRO_lUpdates = 0;
		
		/**
          *i Stats -- the number of images processed
        */
		protected internal long PRO_lImages = 0;

		/**
          *i Stats -- the number of ignored messages
        */
		protected internal long PRO_lIgnored = 0;

		/**
          *i Internal Information -- whether files the callback on a timeout
        */
		protected internal bool PRO_bTimeOut = false;

		/**
          *i Internal Information -- whether a flash is notified or not
        */
		protected internal bool PRO_bNotifyFlash = false;
		
		/**
          *i Internal Information -- state of the current flash
        */
		protected internal bool PRO_bFlashState = false;
		
		/**
          *i Internal Information -- the last time the data was updated
        */
		protected internal long PRO_lLastMsg = 0;

		/**
          *i Internal Information -- if a flash is notified, its interval
        */
		protected internal long PRO_lFlashInterval = 0;

		/**
          *i Internal Information -- flasher object
        */
		protected internal Flasher PRO_oFlasher = null;

		/**
          *i Internal Information -- whether this watch is enabled
        */
		protected internal bool PRO_bEnabled = false;


		protected internal bool PRO_bDeleted = false;

		/**
          *i A request info constructor -- set the class variables
          *i @reqParam oRqInfo the request info object this watch is based on
          *i @reqParam asKeys array that holds the request info keys for this watch
          *i @reqParam iType the type of watch
          *i @reqParam oNotify watch context callback function
          *i @reqParam oContext client context that is passed by the engine
          *i   in a callback
        *i @return nothing
          *i @exception OMException is thrown if oRqInfo, asKeys or oNotify is null,
          *i   a key is empty, or iType is not a valid watch type
		*/
		protected internal WatchInfo(RqInfo oRqInfo, string[] asKeys, int iType,
			                    WatchCb oNotify,
								Object oContext, bool bTimeOut, 
				                    bool bNotifyFlash, long lFlashInterval, 
								bool bEnabled)
		{
			if ((oRqInfo == null) || (asKeys == null) || (oNotify == null))
			{
				throw om.OMErrors.OMcreate(om.OMErrors.NO_HANDLE_ERROR,this,
					                                                    "WatchInfo");
			}

			for (int i = 0; i < asKeys.Length; i++) 
			{
				if ((asKeys[i] == null) || (asKeys[i].Length == 0))
				{
					throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
						"WatchInfo");				
				}
			}
				
			if ((iType != WATCH_IMAGE) && (iType != WatchInfo.WATCH_UPDATES) && 
				(iType != WatchInfo.WATCH_IMAGE_AND_UPDATES))
			{
				throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,"WatchInfo");				
			}

			PRO_asKeys = new string[asKeys.Length];

			for (int i = 0; i < asKeys.Length; i++) 
			{
				PRO_asKeys[i] = asKeys[i];
			}
			
			PRO_oFlasher = new Flasher();
			PRO_oRqInfo = oRqInfo;	
			PRO_oNotify = oNotify;
			PRO_oContext = oContext;
			PRO_iType = iType;
			PRO_bTimeOut = bTimeOut;
			PRO_bNotifyFlash = bNotifyFlash;
			PRO_lFlashInterval = lFlashInterval;
			PRO_bFlashState = false;
			PRO_bEnabled = bEnabled;
		
		}
		
		/**
          *i A field style constructor -- set the class variables
          *i @reqParam aiFlds array that holds the field ids for this watch
          *i @reqParam asData array that holds the field data
          *i @reqParam oNotify watch context callback function
          *i @reqParam oContext client context that is passed by the engine in a callback
          *i @reqParam bNotifyFlash whether to notify the flash callback, if any
          *i @reqParam lFlashInterval how long the flash stays on if notified
        *i @return nothing
          *i @exception OMException is thrown if aiFlds, asData or oNotify is null,
          *i   the arrays differ in length, or a field id is out of range or reserved
		*/
		public WatchInfo(int[] aiFlds, string[] asData, WatchCb oNotify, Object oContext, 
			                bool bNotifyFlash, long lFlashInterval, bool bEnabled)
		{
			if ((aiFlds == null) || (asData == null) || (oNotify == null))
			{
				throw om.OMErrors.OMcreate(om.OMErrors.NO_HANDLE_ERROR,this,"WatchInfo");
			}
			
			if (aiFlds.Length != asData.Length)
			{
				throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,"WatchInfo");				
			}

			for (int i = 0; i < aiFlds.Length; i++) 
			{
				if ((aiFlds[i] < 0) || (aiFlds[i] > (RqInfo.MAX_FIELDS))) 
				{
					throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
						"WatchInfo");				
				}
				
				//make sure we aren't using anything in the reserved range

				if ((aiFlds[i] >= RqInfo.MNM_RSVD_MIN ) && 
					(aiFlds[i] <= RqInfo.MNM_RSVD_MAX ))
				{
					throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
						"WatchInfo");				
				}
				
				for (int j = 0; j < RqInfo.PRO_aiRsvd.Length; j++)
				{
					if (aiFlds[i] == RqInfo.PRO_aiRsvd[j])
					{
						throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
							"WatchInfo");				
					}
				}
			}

			PRO_asData = new string[asData.Length];
			PRO_aiFlds = new int[aiFlds.Length];

			for (int i = 0; i < asData.Length; i++) 
			{
				if (asData[i] != null)
				{
					PRO_asData[i] = asData[i];
				}

				PRO_aiFlds[i] = aiFlds[i];
			}
						
			PRO_oFlasher = new Flasher();
			PRO_oRqInfo = null;	
			PRO_oNotify = (oNotify);
			PRO_oContext = oContext;
			PRO_iType = (WATCH_UPDATES);
			PRO_bTimeOut = false;
			PRO_bNotifyFlash = bNotifyFlash;
			PRO_lFlashInterval = lFlashInterval;
			PRO_bFlashState = false;
			PRO_bEnabled = bEnabled;
		}

		/**
          *i Function to return the watch type.
          *i Caller is returned the watch type, an int value corresponding to either
          *i WATCH_IMAGE, WATCH_UPDATES, or WATCH_IMAGE_AND_UPDATES.
          *i 
          *i @return watch type
          *i   value caller is returned 
          *i @reqParam void
          *i                                                                 
         */
		public virtual int getType()
		{
			return PRO_iType;
		}
		
		/**
          *i Function to return the keys in this watch.
          *i Caller is returned the keys in the user watch that is based
          *i on a request info object
          *i 
          *i @return keys
          *i   value caller is returned 
          *i @reqParam void
          *i                                                                 
         */
		public virtual string[] getKeys()
		{
			return PRO_asKeys;
		}

		/**
          *i Function to return the data and the data fields this watch
          *i Caller is returned the corresponding data and fields for this watch,
		     only if it is field based
          *i 
          *i @return field data
          *i   value caller is returned 
          *i @reqParam void
          *i                                                                 
         */
		public virtual string[] getFldData()
		{
			return PRO_asData;
		}

		/**
          *i Function to return the field ids this watch
          *i Caller is returned the corresponding field ids for this watch,
		     only if it is field based
          *i 
          *i @return field ids
          *i   value caller is returned 
          *i @reqParam void
          *i                                                                 
         */
		public virtual int[] getFldIds()
		{
			return PRO_aiFlds;
		}

		/**
          *i Function to get the current client context for this watch.
          *i Caller is returned the current context.
          *i 
          *i @return object client context
          *i @reqParam void
          *i                                                                 
         */
		public virtual Object getContext()
		{
			return PRO_oContext;
		}

		/**
          *i Function to get the corresponding OmneStreamEngine request object for this watch.
          *i Caller is returned the current request.
          *i 
          *i @return request object
          *i @reqParam void
          *i                                                                 
         */
		public virtual om.OMRequest getRqObj()
		{
			return PRO_oRequest;
		}

		/**
          *i Function to return the request info object this watch is based on.
          *i Caller is returned the request info object this watch is based on, or null if not 
		     based on a request info object
          *i 
          *i @return request info object based on
          *i @reqParam void
          *i                                                                 
         */
		public virtual RqInfo getRqInfo()
		{
			return PRO_oRqInfo;
		}

		/**
          *i Function to get the current updates count for this watch.
          *i Caller is returned the number of update messages received for this watch.
          *i 
          *i @return updates 
          *i @reqParam void
          *i                                                                 
         */
		public virtual long getUpdatesCount()
		{
			return PRO_lUpdates;
		}

		/**
          *i Function to get the current images count for this watch.
          *i Caller is returned the number of image messages received for this watch.
          *i 
          *i @return images
          *i @reqParam void
          *i                                                                 
         */
		public virtual long getImagesCount()
		{
			return PRO_lImages;
		}

		/**
          *i Function to get the number of ignored messages for this watch.
          *i Caller is returned the number of messages received for this watch
		     that do not go to the client.
          *i 
          *i @return ignored messages 
          *i @reqParam void
          *i                                                                 
         */
		public virtual long getIgnoredCount()
		{
			return PRO_lIgnored;
		}

		/**
          *i Sets the flash interval for this watch. If a flash callback is notified,
          *i   the interval sets the time the flash is on in milliseconds.
          *i @reqParam lFlashInterval the flash interval
          *i @return void
          *i @exception OMException is thrown if the supplied interval is not positive
          *i   non-zero
		*/
		public virtual void setFlashInterval(long lFlashInterval) 
		{
			
			if (lFlashInterval <= 0)
			{
				throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
					"setFlashInterval");					
			}
			
			PRO_lFlashInterval = lFlashInterval;
		}

		/**
		* Gets the flash interval for this watch.
		* @reqParam void
		* @return long flashInterval
		* @exception void
		*/
		public virtual long getFlashInterval() 
		{
			return PRO_lFlashInterval;
		}

		/**
		* Determines whether the flash callback will be notified or not.
		* @reqParam void
		* @return boolean true if the flash callback will be notified, false otherwise
		* @exception void
		*/		
		public virtual bool isFlashEnabled() 
		{
			return PRO_bNotifyFlash;
		}

		/**
		  *i Sets the enableFlash to true, allowing flash callback to be notified.
		  *i @reqParam void
		  *i @return void
		  *i @exception void
		*/
		public virtual void enableFlash() 
		{
			PRO_bNotifyFlash = true;
		}

		/**
		  *i Sets the enableFlash to FALSE, thus not allowing for flash callbacks.
		  *i @reqParam void
		  *i @return void
		  *i @exception void
		*/
		public virtual void disableFlash() 
		{
			PRO_bNotifyFlash = false;
		}

		/**
		  *i Function that determines if this watch is enabled for notification or not.
		  *i If one calls disable(), then the watch is disabled and callbacks are ignored.
		  *i If one then calls enable() again, the watch is re-activated.

		  *i @return Returns is watch is enabled for callback or not.
		  *i @reqParam void
		*/
		
		public virtual bool isEnabled() 
		{

			return PRO_bEnabled;
		}

		/**
		  *i Sets the flag enabled for this watch to TRUE.
		  *i If one calls disable(), then the watch is disabled and callbacks are ignored.
		  *i If one then calls enable() again, the watch is re-activated.

		  *i @reqParam void
		  *i @return void
		*/
		
		public virtual void enable() 
		{
			PRO_bEnabled = true;
		}

		/**
		  *i Sets the flag enabled for this watch to FALSE.
		  *i If one calls disable(), then the watch is disabled and callbacks are ignored.
		  *i If one then calls enable() again, the watch is re-activated.

		  *i @reqParam void
		  *i @return void
		*/
		
		public virtual void disable() 
		{
			PRO_bEnabled = false;			
		}
			
		/**
          *i Function that dumps data accessable by the Public API. Useful for debugging.
          *i Will output it to standard output.

          *i @return void
          *i @reqParam bShowRq whether or not to dump our corresponding request
          *i @exception void
        */
		
		public virtual void dump(bool bShowRq)
		{
			StringBuilder oBuffer = new StringBuilder();

			dump(oBuffer, bShowRq);

			Console.Out.WriteLine(oBuffer.ToString());


		}

		/**
          *i Function that dumps data accessable by the Public API. Useful for debugging.
          *i Will output it to a string buffer.
          *i @return void
          *i @reqParam bShowRq whether or not to dump our corresponding request
          *i @exception void
        */
		public virtual void dump(StringBuilder oBuffer, bool bShowRq)
		{

			string sType;
					
			switch (getType())
			{
				case WATCH_IMAGE:
					sType = "image";
					break;
				case WATCH_UPDATES:
					sType = "updates";
					break;
				case WATCH_IMAGE_AND_UPDATES:
					sType = "image and updates";
					break;
				default:
					sType = "unknown";
					break;
			}
			string[] asKeys;
			int[] aiKeys;

			if (PRO_oRqInfo != null)
			{
				asKeys = getKeys();
				aiKeys = PRO_oRqInfo.getKeys();

			}
			else
			{
				asKeys = PRO_asData;
				aiKeys = PRO_aiFlds;
			}


			oBuffer.Append("      Watch Type : " + sType + "\n");
			oBuffer.Append("            Keys : ");
			
			for (int i = 0; i < asKeys.Length; i++)
			{
				if (asKeys[i] != null)
				{
					oBuffer.Append(aiKeys[i] + " 1 " + asKeys[i] + " ");
				}
				else
				{
					oBuffer.Append(aiKeys[i] + " 0 ");
				}
			}

			oBuffer.Append("\n");
			if (PRO_bEnabled)
			{
				oBuffer.Append("          Status : enabled\n");
			}
			else
			{
				oBuffer.Append("          Status : disabled\n");
			}
			oBuffer.Append(" Timeout Enabled : " + PRO_bTimeOut + "\n");
			oBuffer.Append("   Flash Enabled : " + PRO_bNotifyFlash + "\n");				
			
			oBuffer.Append(" Update messages : " + getUpdatesCount() + "\n");
			oBuffer.Append("  Image messages : " + getImagesCount() + "\n");
			oBuffer.Append("Ignored messages : " + getIgnoredCount() + "\n");
			

			oBuffer.Append("\n");
			
			if (bShowRq && (PRO_oRequest != null))
			{
				PRO_oRequest.OMdump(false,oBuffer);
			}

			oBuffer.Append("\n\n");


		}


		
		
		/**
          *i Function to build the updates req
          *i  @reqParam void
          *i  @return OMNM message if successful (throws exception otherwise)
          *i  @exception OMException 
		 */
		protected internal om.OMNM buildUpdatesRq() 
		{
			om.OMNM	oNM = new om.OMNM();
			int i;

			//the fields
			if (PRO_oRqInfo != null)
			{
				int[] theFlds;
				
				theFlds = PRO_oRqInfo.getKeys();

				for (i = 0; i < PRO_asKeys.Length; i++)
				{
					oNM.OMaddData(theFlds[i], PRO_asKeys[i]);
				}
			}
			else
			{
				//field style
				
				for (i = 0; i < PRO_asData.Length; i++)
				{
					//if data field is not null

					if (PRO_asData[i] != null)
					{
						oNM.OMaddData(PRO_aiFlds[i], PRO_asData[i]);					
					}
					else 
					{
						oNM.OMaddData(om.OMFieldIds.MNM_FIELD_LIST,
							          Convert.ToString(PRO_aiFlds[i]));			
					}					
				}
			}

			//the remaining mandatory fields
			oNM.OMaddData(om.OMFieldIds.MNM_REQUEST, "subscribe");



			return oNM;
		}

		/**
          *i Function to build the cancel updates req
          *i  @reqParam void
          *i  @return OMNM message if successful (throws exception otherwise)
          *i  @exception OMException 
		 */
		protected internal om.OMNM buildCancelUpdatesRq() 
		{
			om.OMNM	oNM = new om.OMNM();
			int i;

			//the fields
			if (PRO_oRqInfo != null)
			{
				int[] theFlds;
				
				theFlds = PRO_oRqInfo.getKeys();

				for (i = 0; i < PRO_asKeys.Length; i++)
				{
					oNM.OMaddData(theFlds[i], PRO_asKeys[i]);
				}
			}
			else
			{
				//field style
				
				for (i = 0; i < PRO_asData.Length; i++)
				{
					//if data field is not null

					if (PRO_asData[i] != null)
					{
						oNM.OMaddData(PRO_aiFlds[i], PRO_asData[i]);					
					}
					else 
					{
						oNM.OMaddData(om.OMFieldIds.MNM_FIELD_LIST,
							          Convert.ToString(PRO_aiFlds[i]));			
					}					
				}
			}

			//the remaining mandatory fields
			oNM.OMaddData(om.OMFieldIds.MNM_REQUEST, "unsubscribe");



			return oNM;
		}

		/**
          *i Function to build the image req
          *i  @reqParam void
          *i  @return OMNM message if successful (throws exception otherwise)
          *i  @exception OMException 
		 */
		protected internal om.OMNM buildImageRq() 
		{
	
			int[] theFlds;
			om.OMNM oNM = new om.OMNM();
			int i;


			theFlds = PRO_oRqInfo.getKeys();


			for (i = 0; i < PRO_asKeys.Length; i++)
			{
				oNM.OMaddData(theFlds[i], PRO_asKeys[i]);
			}

			oNM.OMaddData(om.OMFieldIds.MNM_REQUEST, PRO_oRqInfo.getRqName());

			return oNM;
		}
	
	}

	public class Flasher : om.Observable
	{

		public Flasher() 
		{		
		}

		public void change() 
		{
			setChanged();
		}

	}
}
