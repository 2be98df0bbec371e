using System;

using om = com.prideren.omne.om;
using oc = com.prideren.omne.omnechannel;

namespace com.prideren.omne.ose 
{
	public class OseEnc : om.OMLexedEnc
	{
		
		protected internal oc.OmneChannel PRO_oChannel = null;

		protected internal OmneStreamEngine PRO_oEngine = null;

		/**
          *i Public constructor. Calls the super constructor in OMLexedEnc.
          *i Sets the class variables.
          *i @reqParam oController the OMNEVerse context
          *i @reqParam sName the name for this encapsulator
          *i @return nothing
          */
		public OseEnc (om.OMNEVerse oController, string sName) : 
			base(oController,sName) 
		{
			initOMLexedEnc();
		}


		/**
		  *i Sets the OmneChannel for this ose..
		  *i @param oChannel OmneChannel for this engine
		  */
		public virtual void setChannel(oc.OmneChannel oChannel)
		{
			PRO_oChannel = oChannel;
		}

		/**
		  *i Sets the OmneStreamEngine for this ose..
		  *i @param oEngine OmneStreamEngine for this engine
		  */
		public virtual void setEngine(OmneStreamEngine oEngine)
		{
			PRO_oEngine = oEngine;
		}

		/**
	      *i this pool caches objects -- this function gets an object
	           from the pool 
	      *i this override sets the channel and engine
	      *i @return Object the cached page or null if none
	      */
		protected override Object getCachedObject(string sPage)
		{
			Object oObj = base.getCachedObject(sPage);

			if (oObj == null)
			{
				return oObj;
			}

			OseStdPage oPage;

			try 
			{
				oPage = (OseStdPage)oObj;
			}
			catch (System.InvalidCastException e)
			{
				throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
					                                       "getCachedObj");
			}

			oPage.setChannel(this.PRO_oChannel);
			oPage.setEngine(this.PRO_oEngine);

			return oPage;
		}

		/**
	      *i creates a new instance of an object -- note this omverse ensures that
	      *i the object is of the proper type -- sets the channel and engine.
	      *i @param sPackage the name of the package this object should be located in
	                 or an empty string if none
	      *i @param sPage the name of the object to construct
	      *i @return Object the new page
	      */
		protected override Object createInstance(string sPackage, 
			                                      string sPage)
		{
			Object oObj = base.createInstance(sPackage,sPage);

			OseStdPage oPage;

			try 
			{
				oPage = (OseStdPage)oObj;
			}
			catch (System.InvalidCastException e)
			{
				throw om.OMErrors.OMcreate(om.OMErrors.BAD_INPUT_ERROR,this,
					"createInstance");
			}

			oPage.setChannel(this.PRO_oChannel);
			oPage.setEngine(this.PRO_oEngine);

			return oPage;
		}

		/**
	      *i  this is a helper function that initializes all the object level member 
		         variables
	      *i  note that this function does NOT allocate space for these  
		         member variables, just sets them to null/zero
	      *i  @return nothing
	      */
		protected override void initOMLexedEnc()
		{
			base.initOMLexedEnc();

			
			PRO_oChannel = null;
			PRO_oEngine = null;
		}


	}
}
