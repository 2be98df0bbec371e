using System;
using System.Collections;
using System.Reflection;

namespace com.prideren.omne.om
{
	public class OMEnc : OMPrimal
	{
		public const int CALLBACK_TYPE = 1;
		public const int PAGE_TYPE = 2;
		public const int TYPE_PAGE = PAGE_TYPE;

		protected internal String					PRO_sName;
		protected internal ArrayList				PRO_oPackageList;
		protected internal int					PRO_iType;
		protected internal int					PRO_iRefCount = 0;
		protected internal IDictionary			PRO_oPageCache;
		protected internal bool					PRO_bCacheable = true;
		protected internal IDictionary			PRO_oPageSuccessMeters;
		protected internal IDictionary			PRO_oPageFailureMeters;
		protected internal IDictionary			PRO_oPageMap;
		protected internal IList					PRO_oPageList;

		public OMEnc( String sName, int iType )
		{
			if( sName == null )
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMEnc");

			PRO_sName = sName;
			PRO_oPackageList = new ArrayList();
			PRO_iType = iType;
			PRO_iRefCount = 0;
			PRO_oPageCache = Hashtable.Synchronized(new Hashtable());
			PRO_bCacheable = true;
			PRO_oPageSuccessMeters = Hashtable.Synchronized(new Hashtable());
			PRO_oPageFailureMeters = Hashtable.Synchronized(new Hashtable());
			PRO_oPageMap = Hashtable.Synchronized(new Hashtable());
			PRO_oPageList = ArrayList.Synchronized(new ArrayList());
		}

		/*
		 * Sets cacheable
		 */
		public virtual void OMsetCacheable()
		{
			lock( this )
			{
				PRO_bCacheable = true;
			}
		}

		/*
		 * Sets not cacheable
		 */
		public virtual void OMclearCacheable()
		{
			lock( this )
			{
				PRO_bCacheable = false;
			}
		}

		/*
		 *	Flush page cache
		 */
		public virtual void OMflushCache()
		{
			lock( this )
			{
				PRO_oPageCache.Clear();
			}
		}

		/*
		 * Return true if cacheable
		 */
		public virtual bool OMgetCacheable()
		{
			return PRO_bCacheable;
		}

		/*
		 * Returns the size of the cache in number of pages
		 */
		public virtual int OMgetCacheSize()
		{
			return PRO_oPageCache.Count;
		}

		/*
		 * Returns encyclopedia name
		 */
		public virtual String OMgetName()
		{
			return PRO_sName;
		}

		/*
		 * Returns type of encyclopedia (OMEnc.CALLBACK_TYPE, OMEnc.PAGE_TYPE)
		 */
		public virtual int OMgetType()
		{
			return PRO_iType;
		}

		/*
		 * Increases encyclopedia reference count
		 */
		public virtual void OMincRefCount()
		{
			lock( this )
			{
				PRO_iRefCount++;
			}
		}

		/*
		 * Decreases encyclopedia reference count
		 */
		public virtual void OMdecRefCount()
		{
			lock( this )
			{
				PRO_iRefCount--;
			}
		}

		/*
		 * Returns reference count of encyclopedia
		 */
		public virtual int OMgetRefCount()
		{
			return PRO_iRefCount;
		}

		/*
		 * Returns table of page success meters
		 * in aggregate for application. (Key:String, Value: Integer)
		 */
		public virtual IDictionary OMgetSuccessMeters()
		{
			return PRO_oPageSuccessMeters;
		}

		/*
		 * Returns table of page failure meters
		 * in aggregate for application. (Key:String, Value: Integer)
		 */
		public virtual IDictionary OMgetFailureMeters()
		{
			return PRO_oPageFailureMeters;
		}

		/*
		 * Increases page success meter
		 */
		public virtual void OMincSuccessMeters(String sPage)
		{
			int		iSMeter = 0;

			lock( PRO_oPageSuccessMeters )
			{
				if( PRO_oPageSuccessMeters.Contains(sPage ) )
					iSMeter = (int)PRO_oPageSuccessMeters[sPage];

				iSMeter++;

				PRO_oPageSuccessMeters[sPage] = iSMeter;
			}
		}

		/*
		 * Increases page failure meter
		 */
		public virtual void OMincFailureMeters( String sPage )
		{
			int		iFMeter = 0;

			lock( PRO_oPageFailureMeters )
			{
				if( PRO_oPageFailureMeters.Contains(sPage ) )
					iFMeter = (int)PRO_oPageFailureMeters[sPage];

				iFMeter++;

				PRO_oPageFailureMeters[sPage] = iFMeter;
			}
		}

		/*
		 * Adds page name with environment-dependent page lexical reference 
		 */
		public virtual void OMaddPageRef( String sLexRef, String sPage )
		{
			lock( this )
			{
				if( sLexRef == null || sLexRef.Length == 0 ||
					sPage == null || sPage.Length == 0 )
				{
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMaddPageRef");
				}

				if( PRO_oPageMap.Contains( sLexRef ) )
					throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,this,"OMaddPageRef");

				PRO_oPageMap[sLexRef] = sPage;
				PRO_oPageList.Add( sLexRef );
			}
		}

		/*
		 * Adds page name
		 */
		public virtual void OMaddPageRef( String sPage )
		{
			OMaddPageRef( sPage, sPage );
		}

		/*
		 * Removes page name
		 */
		public virtual void OMremovePageRef( String  sLexRef )
		{
			lock( this )
			{
				if( sLexRef == null )
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMremovePageRef");

				if( !PRO_oPageMap.Contains( sLexRef ) )
					throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR,this,"OMremovePageRef");

				PRO_oPageMap.Remove(sLexRef );
				PRO_oPageList.Remove(sLexRef );
			}
		}

		/*
		 * Returns pages list
		 */
		public virtual IEnumerator OMgetPageList()
		{
			return PRO_oPageList.GetEnumerator();
		}

		/*
		 * Adds package name
		 */
		public virtual void OMaddPackage( String sPackage )
		{
			lock( this )
			{
				if( sPackage == null )
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMaddPackage");

				if( PRO_oPackageList.Contains(sPackage) )
					throw OMErrors.OMcreate(OMErrors.ALREADY_EXISTS_ERROR,this,"OMaddPackage");

				PRO_oPackageList.Add( sPackage );
			}
		}

		/*
		 * Removes package name
		 */
		public virtual void OMremovePackage( String sPackage )
		{
			lock( this )
			{
				if( sPackage == null  )
					throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"OMremovePackage");

				if( ! PRO_oPackageList.Contains(sPackage) )
					throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR,this,"OMremovePackage");

				PRO_oPackageList.Remove( sPackage );
			}
		}

		/*
		 *	Returns package list
		 */
		public virtual IList OMgetPackageList()
		{
			return new ArrayList(PRO_oPackageList);
		}

		/*
		 *	Returns object of a configured page
		 */
		public virtual Object OMgetObject( String sLexRef )
		{
			String	sPage = null;
			Object	oInstance;

			lock( this )
			{

				// configured page
				if( ( sPage = getConfiguredPage( sLexRef ) ) == null )
					throw OMErrors.OMcreate( OMErrors.NO_DATA_ERROR, this, "OMgetObject" );

				oInstance = getObject( sPage );
			}

			return oInstance;
		}

		// get a page regardless of configured or unconfigured
		protected internal virtual Object getObject( String sPage )
		{
			Object	oInstance = null;

			if( ( oInstance = getCachedObject( sPage ) ) == null )
			{
				if( isFullyQualifiedPage(sPage) )	// fully qualified
				{
					oInstance = getQualifiedObject(sPage);
				}
				else
				{
					// page not found in the cache
					oInstance = getUnqualifiedObject(sPage);
				}
			}

			// page found nowhere
			if( oInstance == null )
				throw OMErrors.OMcreate( OMErrors.NO_DATA_ERROR, this, "OMgetObject" );

			return oInstance;
		}

		// returns the page that is configured
		protected internal virtual String getConfiguredPage( String sLexRef )
		{
			if( sLexRef == null )
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR,this,"getConfiguredPage");

			return (String)PRO_oPageMap[sLexRef];
		}

		// check if page is fully qualified
		protected internal virtual bool isFullyQualifiedPage( String sPage )
		{
			if( sPage.IndexOf('.') == -1 )
				return false;		// not fully qualified
			else
				return true;	// fully qualified
		}

		// get page without fully qualified
		protected internal virtual Object getUnqualifiedObject( String sPage )
		{
			Object	oInstance = null;
			String	sPackage = null;
			IEnumerator	oList = PRO_oPackageList.GetEnumerator();

			while( oInstance == null && oList.MoveNext() )
			{
				sPackage = (String)oList.Current;

				try
				{
					oInstance = createInstance(sPackage + ".", sPage);
				}
				catch( OMException oEx )
				{
					//try anyway if not configured or not found
					if( oEx.OMgetLastError() != OMErrors.NO_DATA_ERROR )
						throw oEx;
				}
			}

			return oInstance;
		}

		// get page with fully qualified
		protected internal virtual Object getQualifiedObject( String sPage )
		{
			Object	oInstance = null;

			try
			{
				oInstance = createInstance(null, sPage);
			}
			catch( OMException oEx )
			{
				if( oEx.OMgetLastError() != OMErrors.NO_DATA_ERROR )
					throw oEx;
			}

			return oInstance;
		}

		// get page from the page cache
		protected internal virtual Object getCachedObject( String sPage )
		{
			Object		oInstance = null;
			Type		oClass = null;

			if( PRO_bCacheable )
			{
				if( ( oClass = (Type)PRO_oPageCache[sPage] ) != null )
				{
					try
					{
						oInstance = Activator.CreateInstance(oClass);
					}
					catch( System.UnauthorizedAccessException )
					{
						throw OMErrors.OMcreate(OMErrors.CREATE_ERROR,this,"getCachedObject");
					}
					catch( System.Exception )
					{
						throw OMErrors.OMcreate(OMErrors.CREATE_ERROR,this,"getCachedObject");
					}
				}
			}

			return oInstance;
		}

		// input : Fully qualified name or unqualified without fully qualified part
		protected internal virtual Object createInstance( String sPackage,
			String sPage )
		{
			Type		oPageClass = null;
			Object		oInstance = null;
			String		sFullyQualifiedName = null;
			Assembly	oAssembly = Assembly.GetCallingAssembly();

			if( sPackage != null )	// unqualified
				sFullyQualifiedName = sPackage + sPage;
			else	// fully qualified
				sFullyQualifiedName = sPage;

			try
			{
				oPageClass = oAssembly.GetType(sFullyQualifiedName, true, false);
			}
			catch (System.TypeLoadException)
			{
				// particular type (class or something) not found in the assembly
				// expand search to other assembly
				AppDomain		oDomain = AppDomain.CurrentDomain;
				Assembly[] 		oAssemblyArray = oDomain.GetAssemblies();

				int				iCount = 0;

				while( oAssemblyArray.Length > iCount )
				{
					try
					{
						oPageClass = oAssemblyArray[iCount].GetType(sFullyQualifiedName, true, false);
						oAssembly = oAssemblyArray[iCount];
						break;
					}
					catch (System.TypeLoadException )
					{
						iCount++;
					}
				}

				if( oPageClass == null )	// not found in any assemblies
					throw OMErrors.OMcreate(OMErrors.NO_DATA_ERROR,this,"createInstance");
			}

			// cache it
			if( PRO_bCacheable )
				PRO_oPageCache[sPage] = oPageClass;

			try
			{
				// take it into object
				oInstance = oAssembly.CreateInstance(sFullyQualifiedName, false);
			}
			catch (System.ArgumentException)	// if given object is not of the right type
			{
				throw OMErrors.OMcreate(OMErrors.CREATE_ERROR,this,"getObject");
			}

			return oInstance;
		}

	}	// class OMEnc
}	// namespace com.prideren.omne.om
