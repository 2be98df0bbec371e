using System.Text;
using om = com.prideren.omne.om;


namespace com.prideren.omne.ose 
{
	public class RqInfo : com.prideren.omne.om.OMPrimal
	{
		public const int MAX_FIELDS = 65536;
		
		//reserved request fields
		//and some request parser fields
		internal static int MNM_RSVD_MIN = om.OMFieldIds.MNM_RSVD_MNM_MIN;
		internal static int MNM_RSVD_MAX = om.OMFieldIds.MNM_RSVD_MNM_MAX;
		
		internal static int[] PRO_aiRsvd = new int[] {20005,
													   20011,
													   10102,
													   20023,
													   20024,
													   20019,
													   20027,
													   0};		
		
		//**group attributes passed in by user
		protected internal int[] PRO_aiKeys = null;
		protected internal string PRO_sRqName = null;

		/**
          *i  A request info constructor -- sets the class variables
          *i  @reqParam aiKeys the array that holds the key fields for this watch 
		     (empty if none)
          *i  @reqParam sRqName the name of the request
        *i  @return nothing
          *i  @exception OMException is thrown if aiKeys or sRqName is null, a key is
          *i  out of range or reserved, or sRqName is empty
		*/
		protected internal RqInfo(int[] aiKeys, string sRqName)
		{
			if ((aiKeys == null) || (sRqName == null))
			{
				throw om.OMErrors.OMcreate(om.OMErrors.NO_HANDLE_ERROR,this,
					                                           "RqInfo");
			}
			
			//make sure field ids are legal
			for (int i = 0; i < aiKeys.Length; i++) 
			{
				if ( (aiKeys[i] < 0) || (aiKeys[i] > (MAX_FIELDS))) 
				{
					throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
						"RqInfo");				
				}
				
				//make sure we aren't using anything in the reserved range

				if ((aiKeys[i] >= MNM_RSVD_MIN ) && 
					(aiKeys[i] <= MNM_RSVD_MAX ))
				{
					throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
						"RqInfo");				
				}
				
				for (int j = 0; j < PRO_aiRsvd.Length; j++)
				{
					if (aiKeys[i] == PRO_aiRsvd[j])
					{
						throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
							"RqInfo");				
					}
				}
			}
			
			if (sRqName.Length == 0) 
			{
				throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,"RqInfo");				
			}
			
			PRO_aiKeys = new int[aiKeys.Length];

			for (int i = 0; i < aiKeys.Length; i++) 
			{
				PRO_aiKeys[i] = aiKeys[i];
			}
			
			PRO_sRqName = new string(sRqName.ToCharArray());

		}

		
		/**
          *i Function to return the request name.
          *i Caller is returned the management name being used for this request.
          *i 
          *i @return request name
          *i @reqParam void
          *i                                                                 
         */	
		public virtual string getRqName()
		{
			return PRO_sRqName;
		}
		
		/**
          *i Function to return the keys.
          *i Caller is returned the keys in an array.
          *i 
          *i @return array of keys
          *i @reqParam void
          *i                                                                 
         */
		public virtual int[] getKeys()
		{
			return PRO_aiKeys;
		}

		
		/**
          *i  Outputs request info to standard output.

          *i Function that dumps data accessable by the Public API. Useful for debugging.
          *i Will output it to standard output.

          *i @return void
          *i @reqParam void
          *i @exception void
        */

		public virtual void OMdump()
		{
			StringBuilder oBuffer = new StringBuilder();
			
			OMdump(oBuffer);
			
			System.Console.Out.WriteLine(oBuffer.ToString());		
		}
		
		/**
          *i  Outputs request info to a string buffer.

          *i Function that dumps data accessable by the Public API. Useful for debugging.
          *i Will output it to a string buffer

          *i @return void
          *i @reqParam oBuffer output stream
          *i @exception void
        */
		public virtual void OMdump(StringBuilder oBuffer)
		{	
			oBuffer.Append("Request Name : " + getRqName() + "\n");
			
			oBuffer.Append("        Keys : ");
			
			for (int i = 0; i < PRO_aiKeys.Length; i++)
			{
				oBuffer.Append(PRO_aiKeys[i] + " ");
			}

			oBuffer.Append("\n\n");	
		}

	}
}
