using System;
using System.Net.Sockets;
using System.Collections;
using System.Security.Cryptography.X509Certificates;
using System.Security.Authentication;

namespace com.prideren.omne.om
{
	public class OMResolver : OMPrimal
	{
	private const String LOC_BROK_ADDR = "MML_LOC_BROK_ADDR";
	private const String DOMAIN_NAME = "MML_DOMAIN_NAME";
	private const String DMN_SRVR_ADDR = "MML_DMN_SRVR_ADDR";

	private const String MLB_RESOLVE_REQUEST = "mrv_lb";
	private const String DMN_LIST_REQUEST = "mrv_show_tree";
	private const String MLB_UPDATE_REQUEST = "mrv_lb_set_info";
	private const String MLB_DELETE_REQUEST = "mrv_lb_delete";

	private const String LOC_BROK_SEP_STR = "@";
	private const String DMN_ADDR_SEP = "~";
	private const int LOC_BROK_SEP = 64;
	private const int PORT_SEP = 58;
	private const int IP_SEP = 46;

	private OMClientStream PRI_oMLBStream;
	private OMClientStream PRI_oDMNStream;

	OMAddress    PRI_oDMNAddr;
	OMAddress    PRI_oMLBAddr;
	OMAddress    PRI_oAddrToResolve;
	OMAddress    PRI_oProxyAddr;
	String  PRI_sProxyAddr;
	int PRI_iProxyPort;

	OMNM PRI_oRespMsg;

	Boolean PRI_bDone;
	Boolean PRI_bFlag;
	
	ArrayList PRI_oMLBList;

	/************************ Constructors  ***************************/
	/**
	 * Default constructor, resolves addresses using the "local" broker and name.
	 * @exception OMException if MML_LOC_BROK_ADDR is not defined or invalid.
	 */
    public OMResolver()
	{
		if (OMMisc.OMgetEnv(LOC_BROK_ADDR) == null)
			throw OMErrors.OMcreate(OMErrors.ENVIRONMENT_ERROR, this, "OMResolver");

		// find the address of the local broker (MLB)
		PRI_oMLBAddr = parseAddr(OMMisc.OMgetEnv(LOC_BROK_ADDR));

		if (PRI_oMLBAddr.OMgetType() != OMAddress.OM_ADDR_IP_PORT && PRI_oMLBAddr.OMgetType() != OMAddress.OM_ADDR_HOST_PORT)
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMResolver");
        
		// Check to see if proxy address is defined, if so, set the variable
		if (OMMisc.OMgetEnv("MML_REP_PROXY_ADDR") != null)
		{
			PRI_oProxyAddr = parseAddr(OMMisc.OMgetEnv("MML_REP_PROXY_ADDR"));

			if (PRI_oProxyAddr.OMgetType () != OMAddress.OM_ADDR_IP_PORT && PRI_oProxyAddr.OMgetType() != OMAddress.OM_ADDR_HOST_PORT)
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMResolver");

			if(PRI_oProxyAddr.OMgetAddress () == null){
				PRI_sProxyAddr = PRI_oProxyAddr.OMgetHost ();
				PRI_iProxyPort = PRI_oProxyAddr.OMgetPort ();
			} else {
				PRI_sProxyAddr = PRI_oProxyAddr.OMgetAddress ();
				PRI_iProxyPort = PRI_oProxyAddr.OMgetPort ();
			}
		}
		else
		{
			PRI_oProxyAddr = null;
			PRI_sProxyAddr = null;
			PRI_iProxyPort = 0;
		}
	}
    

	/**
     * Delete an entry from the Resolver.  This entry may have been added using an
	 * OMResolver constructor using sDeviceName or through OMupdateMLB (without the 
	 * sDomainName).
	 * @param sDeviceName The device name to delete from the resolver.
	 * @exception OMException Any validation or internal errors.
	 */
	public virtual void OMdeleteFromMLB(String sDeviceName)
	{
        deleteFromMLB(OMMisc.OMgetEnv(DOMAIN_NAME), sDeviceName);
	}

    /**
     * Delete an entry from the Resolver.  This entry may have been added using an
	 * OMResolver constructor using sDeviceName and sDomainName or through OMupdateMLB
	 * with the sDomainName
	 * @param sDomainName The Domain name that sDeviceName is a member of, defined by
	 * the MML_DOMAIN_NAME
	 * @param sDeviceName The device name to delete from the resolver.
	 * @exception OMException Any validation or internal errors.
     */
    public virtual void OMdeleteFromMLB(String sDomainName, String sDeviceName)
	{
        deleteFromMLB(sDomainName, sDeviceName);
	}
    

	/**
	 * Add or update a local device name to network address association in the 
	 * Resolver.  Device name is assumed to be in the domain defined by the
	 * MML_DOMAIN_NAME environment variable.
	 * @param sDeviceName The device name to update in the resolver.
	 * @param sHostName Hostname of where the device resides on the network.
	 * @param iPort TCP port number in which the device opens for connecting clients.
	 * @exception OMException Any validation or internal errors.
	 */
	public virtual void OMupdateMLB(String sDeviceName, String sHostName, int iPort)
	{
        updateMLB(OMMisc.OMgetEnv(DOMAIN_NAME), sDeviceName, sHostName, iPort);
	}

	/**
	 * Add or update a local device name to network address association in the 
	 * Resolver.  This method will add a device name that is not in the domain 
	 * defined by the MML_DOMAIN_NAME environment variable.
	 * @param sDomainName The Domain name that sDeviceName is a member of, defined by
	 * MML_DOMAIN_NAME
	 * @param sDeviceName The device name to update in the resolver.
	 * @param sHostName Hostname of where the device resides on the network.
	 * @param iPort TCP port number in which the device opens for connecting clients.
	 * @exception OMException Any validation or internal errors.
	 */
    public virtual void OMupdateMLB(String sDomainName, String sDeviceName, 
        String sHostName, int iPort)
	{
        updateMLB(sDomainName, sDeviceName, sHostName, iPort);
	}


	/**
	 * Format checks the sAddr to insure it is a valid format.
	 * This method parses a String to see if it is a valid host name,
	 * IP address, or a format checks it as a device name. 
	 * @param sAddr The String to determine the type of.
	 * @return An address type as defined in {@OMAddress}.
	 * @exception OMException Addr is NULL or Invalid.
	 */
    public static OMAddress OMresolveAddrType(String sAddr)
        {
    	if (sAddr == null)
			throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, "OMResolver", "OMresolveAddrType");
        
        return (parseAddr(sAddr));
    }

    /**
	 * Resolves a String to its IP address/Port or host/Port 
	 * equivalent if possible. This is the main resolve method.
	 * This class will resolve a host name (valid DNS name), an IP address
	 * (Four dot formatted decimal address), or a device name (A device name
	 * configured in your MML_LOC_BROK_ADDR or in your MLB configuration like
	 * Quotes or optfeed@omne)).
	 * @param sAddr The String to resolve and return.
	 * @return The resolved address in the form of and {@OMAddress} 
	 * @exception OMException Addr is NULL or Invalid.
	 */


    public virtual OMAddress OMresolveAddr(String sAddr)
    {
		OMAddress retAddr = null;

		if (sAddr == null)
			throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMresolveAddr");
		
        PRI_oAddrToResolve = parseAddr(sAddr);
        
        if (PRI_oAddrToResolve.OMgetType() == OMAddress.OM_ADDR_LOCAL)
		{
			getActiveMLB(OMMisc.OMgetEnv(DOMAIN_NAME));
		}
        else if (PRI_oAddrToResolve.OMgetType() == OMAddress.OM_ADDR_REMOTE) 
		{
			getActiveMLB(PRI_oAddrToResolve.OMgetDomain());
		}
		else if (PRI_oAddrToResolve.OMgetType() == OMAddress.OM_ADDR_HOST_PORT)
		{
			return PRI_oAddrToResolve;
		}
		else if (PRI_oAddrToResolve.OMgetType() == OMAddress.OM_ADDR_IP_PORT)
		{
			return PRI_oAddrToResolve;
		}
        
        try
        {
            retAddr = resolveWithBroker(PRI_oAddrToResolve);
        }
        catch (OMException e)
        {
            throw e;
        }
        finally
        {
            extinguish();
        }

		return retAddr;
    }
	

	/************************ Private resolver methods ******************************/
	

	/**
	 * Get a list of MLBs from the DMN. Internal use only.
	 * @param String domain name to return the list of MLBs
	 * @return ArrayList list of MLBs for the given domain
	 */
	private ArrayList getMLBList(String sDomain)
	{
		ArrayList oMLBList = new ArrayList();
		String sAddr = null;
		String sDMNAddrs = null;
		String[] asDMNAddrList = null;
		Boolean bConnected = false;

		sDMNAddrs = OMMisc.OMgetEnv(DMN_SRVR_ADDR);
		
		if (sDMNAddrs == null)
			throw OMErrors.OMcreate(OMErrors.ENVIRONMENT_ERROR, this, "OMResolver");

		asDMNAddrList = sDMNAddrs.Split(DMN_ADDR_SEP.ToCharArray());

		for (int i=0; i < asDMNAddrList.Length; i++)
		{
			PRI_oDMNAddr = parseAddr(asDMNAddrList[i]);
                    
			if (PRI_oDMNAddr.OMgetType() == OMAddress.OM_ADDR_IP_PORT) 
				sAddr = PRI_oDMNAddr.OMgetAddress();
            else if (PRI_oDMNAddr.OMgetType() == OMAddress.OM_ADDR_HOST_PORT)
				sAddr = PRI_oDMNAddr.OMgetHost();
			else
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMResolver");

			try
			{
				PRI_oDMNStream = new OMClientStream (sAddr, 
					PRI_oDMNAddr.OMgetPort(), "OMResolver");

				bConnected = true;
				break;
			}
			catch (OMException e)
			{
				continue;
			}
		}
	
		if (!bConnected)
			throw OMErrors.OMcreate(OMErrors.CREATE_ERROR, this, "OMResolver");
        
		sendDomainReq(sDomain);
        
		PRI_bDone = false;
		PRI_bFlag = false;
		while(!PRI_bDone)
		{
			recvDMNResponse();
			parseDomainResp(oMLBList);
		}
        
		if (!PRI_bFlag)
			throw OMErrors.OMcreate(OMErrors.ERR_FOUND, this, "getMLBList");

		return(oMLBList);
	}

	/**
	 * Performs the actual resolve of anything but HOST:PORT and IP:PORT. Internal use only,
	 * Called from OMresolveAddr.
	 * @param OMAddress the address to resolve
	 * @return OMAddress the resolved address
	 */
	private OMAddress resolveWithBroker(OMAddress oAddr)
	{
		sendResolveReq(oAddr.OMgetName());

		PRI_bDone = false;
		PRI_bFlag = false;
		while(!PRI_bDone)
		{
			recvMLBResponse();
			parseResolveResp(oAddr);
		}

		if (!PRI_bFlag)
			throw OMErrors.OMcreate(OMErrors.ERR_FOUND, this, "resolveWithBroker");

		OMAddress retAddr = new OMAddress(oAddr);

		if (retAddr.OMgetType() == OMAddress.OM_ADDR_REMOTE)
		{
			retAddr.OMsetName(oAddr.OMgetName() + LOC_BROK_SEP_STR + oAddr.OMgetDomain());
		}

		return(retAddr);
	}

	/**
	 * Queries the DMN for an active MLB for the given domain. 
	 * Keeps a connection in PRI_oMLBStream. Internal use only.
	 * sDomain Domain which to obtain an active MLB for.
	 */
	private void getActiveMLB(String sDomain)
	{
		OMAddress oAddr = null;
		String sAddr = null;

		// Domain name is ours, no need to query the DMN, just try
		// our local MLB
		if (OMMisc.OMgetEnv(DOMAIN_NAME).CompareTo(sDomain) == 0)
		{

			if (PRI_oMLBAddr.OMgetType() == OMAddress.OM_ADDR_IP_PORT)
				sAddr = PRI_oMLBAddr.OMgetAddress();
			else if (PRI_oMLBAddr.OMgetType() == OMAddress.OM_ADDR_HOST_PORT)
				sAddr = PRI_oMLBAddr.OMgetHost();
			else
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "getActiveMLB");

			try
			{
				PRI_oMLBStream = new OMClientStream (sAddr, 
					PRI_oMLBAddr.OMgetPort(), "resolver");

				return;
			}
			catch (OMException e)
			{
				if (e.OMgetLastError () != 1)
					throw e;
			}
			
		}

		// domain name != MML_DOMAIN_NAME or local MLB not available, 
		// query DMN and go through the complete list.

		PRI_oMLBList = getMLBList(sDomain);

		for (int i = 0; i < PRI_oMLBList.Count; i++)
		{
			oAddr = parseAddr((String) PRI_oMLBList[i]);

			if (oAddr.OMgetType() == OMAddress.OM_ADDR_IP_PORT)
				sAddr = oAddr.OMgetAddress();
			else if (oAddr.OMgetType() == OMAddress.OM_ADDR_HOST_PORT)
				sAddr = oAddr.OMgetHost();
			else
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "getActiveMLB");

			try
			{
				PRI_oMLBStream = new OMClientStream (sAddr, 
					oAddr.OMgetPort(), "resolver");
			
				return;
			}
			catch (OMException e)
			{
				if (e.OMgetLastError () != 1)
					throw e;
			}
		}
        
		throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "getActiveMLB");
	}
	
	private void parseResp()
	{
		Boolean bHaveFields;
		OMByteBuffer oTmp = null;

		PRI_bFlag = false;
		PRI_bDone = false;
        
		try
		{
			bHaveFields = PRI_oRespMsg.OMfirst();
            
			while (bHaveFields && !PRI_bDone)
			{
				if (PRI_oRespMsg.OMgetNumberOfFields() != 0)
				{
					if (PRI_oRespMsg.OMgetFieldCount(OMNM.OM_NM_VALUE) > 0)
					{
						oTmp = PRI_oRespMsg.OMgetDataItem(OMNM.OM_NM_VALUE, 0);
						if (oTmp.OMgetCurLen() > 0)
							throw OMErrors.OMcreate(OMErrors.ERR_NACK, this, "parseResp");
						PRI_bFlag = true;
						PRI_bDone = true;
					}
				}

				bHaveFields = PRI_oRespMsg.OMnext();
			}
		}
		catch (OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "parseResp");
		}
	}

	private void parseResolveResp(OMAddress oAddr)
	{
		Boolean bHaveFields;
		String sAddr = null;
		String sName = null;
		OMByteBuffer oTmp = null;
		OMAddress tmpAddr = new OMAddress();

		try
		{
			bHaveFields = PRI_oRespMsg.OMfirst();
            
			while (bHaveFields && !PRI_bDone)
			{
				if (PRI_oRespMsg.OMgetNumberOfFields() != 0)
				{
					if (PRI_oRespMsg.OMgetFieldCount(OMNM.OM_NM_VALUE) > 0)
					{
						oTmp = PRI_oRespMsg.OMgetDataItem(OMNM.OM_NM_VALUE, 0);
						if (oTmp.OMgetCurLen() > 0)
							throw OMErrors.OMcreate(OMErrors.ERR_NACK, this, "parseResolveResp");
						PRI_bDone = true;
					}

					if (PRI_oRespMsg.OMgetFieldCount(OMNM.OM_NM_OMSERVER_NAME) > 0)
					{
						sName = PRI_oRespMsg.OMgetDataString(OMNM.OM_NM_OMSERVER_NAME, 0);

						if (sName.Length == 0)
							throw OMErrors.OMcreate(OMErrors.ERR_FOUND, this, "parseResolveResp");

						if (oAddr.OMgetName().CompareTo(sName) != 0)
							throw OMErrors.OMcreate (OMErrors.ERR_NACK, this, "parseResolveResp");
					}
                    
					if (PRI_oRespMsg.OMgetFieldCount(OMNM.OM_NM_DESTINATION) > 0)
					{
						sAddr = PRI_oRespMsg.OMgetDataString(OMNM.OM_NM_DESTINATION, 0);
						if (sAddr.Length == 0)
							throw OMErrors.OMcreate(OMErrors.ERR_FOUND, this, "parseResolveResp");
                        
						tmpAddr = parseAddr(sAddr);
                        
						if (tmpAddr.OMgetType() == OMAddress.OM_ADDR_IP_PORT)
							oAddr.OMsetAddress(tmpAddr.OMgetAddress());
						else if(tmpAddr.OMgetType() == OMAddress.OM_ADDR_HOST_PORT)
							oAddr.OMsetHost(tmpAddr.OMgetHost());
						else
							throw OMErrors.OMcreate (OMErrors.ERR_NACK, this, "parseResolveResp");
                        
						oAddr.OMsetPort(tmpAddr.OMgetPort());
						PRI_bFlag = true;
					}
				}

				bHaveFields = PRI_oRespMsg.OMnext();
			}
		}
		catch (OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "parseResolveResp");
		}
	}

	private void parseDomainResp(ArrayList oMLBList)
	{
		Boolean bHaveFields;
		OMByteBuffer oTmp = null;
		String sAddr = null;

		try
		{
			bHaveFields = PRI_oRespMsg.OMfirst();
            
			while (bHaveFields && !PRI_bDone)
			{
				if (PRI_oRespMsg.OMgetNumberOfFields() != 0)
				{
					if (PRI_oRespMsg.OMgetFieldCount(OMNM.OM_NM_VALUE) > 0)
					{
						oTmp = PRI_oRespMsg.OMgetDataItem(OMNM.OM_NM_VALUE, 0);
						if (oTmp.OMgetCurLen() > 0)
							throw OMErrors.OMcreate(OMErrors.ERR_NACK, this, "parseDomainResp");
						PRI_bDone = true;
					}
                    
					if (PRI_oRespMsg.OMgetFieldCount(OMNM.OM_NM_DESTINATION) > 0)
					{
						sAddr = PRI_oRespMsg.OMgetDataString(OMNM.OM_NM_DESTINATION, 0);

						if (sAddr.Length == 0)
							throw OMErrors.OMcreate(OMErrors.ERR_FOUND, this, "parseDomainResp");

						oMLBList.Add (sAddr);

						PRI_bFlag = true;
					}
				}

				bHaveFields = PRI_oRespMsg.OMnext();
			}
		}
		catch (OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "parseDomainResp");
		}
	}

	private void recvMLBResponse()
	{
		OMMessage oRespMsg;

		try
		{
			if ((oRespMsg = PRI_oMLBStream.OMgetMessage()) == null)
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "recvMLBResponse");

			PRI_oRespMsg = new OMNM(oRespMsg);
		}
		catch(OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "recvMLBResponse");
		}
	}

	private void recvDMNResponse()
	{
		OMMessage oRespMsg;

		try
		{
			if ((oRespMsg = PRI_oDMNStream.OMgetMessage()) == null)
				throw OMErrors.OMcreate(OMErrors.IO_ERROR, this, "recvDMNResponse");

			PRI_oRespMsg = new OMNM(oRespMsg);
		}
		catch(OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "recvDMNResponse");
		}
	}

	private void sendDeleteReq(String sDeviceName)
	{
		try
		{
			OMNM oMsg = new OMNM();
			OMMessage oReqMsg;

			oMsg.OMaddData(OMNM.OM_NM_TYPE, MLB_DELETE_REQUEST);
			oMsg.OMaddData(OMNM.OM_NM_OMSERVER_NAME, sDeviceName);
            
			oReqMsg = oMsg.OMwriteMsg();

			PRI_oMLBStream.OMputMessage(oReqMsg);
		}
		catch(OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "sendDeleteReq");
		}
	}

	private void sendUpdateReq(String sDeviceName, String sAddress)
	{
		try
		{
			OMNM oReqMsg = new OMNM();
			OMMessage oMsg;

			oReqMsg.OMaddData(OMNM.OM_NM_TYPE, MLB_UPDATE_REQUEST);
			oReqMsg.OMaddData(OMNM.OM_NM_OMSERVER_NAME, sDeviceName);
			oReqMsg.OMaddData(OMNM.OM_NM_DESTINATION, sAddress);

			oMsg = oReqMsg.OMwriteMsg();

			PRI_oMLBStream.OMputMessage (oMsg);
		}
		catch(OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "sendUpdateReq");
		}
	}

	private void sendResolveReq(String sAddr)
	{
		try
		{
			OMNM oMsg = new OMNM();
			OMMessage oReqMsg;

			oMsg.OMaddData (OMNM.OM_NM_TYPE, MLB_RESOLVE_REQUEST);
			oMsg.OMaddData (OMNM.OM_NM_OMSERVER_NAME, sAddr);

			oReqMsg = oMsg.OMwriteMsg();
			PRI_oMLBStream.OMputMessage (oReqMsg);
		}
		catch(OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "sendResolveReq");
		}
	}

	private void sendDomainReq (String sDomain)
	{
		try
		{
			OMNM oMsg = new OMNM();
			OMMessage oReqMsg;

			oMsg.OMaddData (OMNM.OM_NM_TYPE, DMN_LIST_REQUEST);
			oMsg.OMaddData (OMNM.OM_NM_DOMAIN, sDomain);

			oReqMsg = oMsg.OMwriteMsg ();

			PRI_oDMNStream.OMputMessage (oReqMsg);
		}
		catch (OMException e)
		{
			throw OMErrors.OMappend(e, OMErrors.ERR_SRVR_ERR, this, "sendDomainReq");
		}
	}

	private static OMAddress parseAddr (String sAddr)
	{
		OMAddress tmpAddr1 = parseType (sAddr);
		OMAddress retAddr;
                
		if (tmpAddr1.OMgetType() == OMAddress.OM_ADDR_REMOTE)
		{
			OMAddress tmpAddr2;
			tmpAddr2 = parseType (tmpAddr1.OMgetName());
                    
			if (tmpAddr2.OMgetType() != OMAddress.OM_ADDR_LOCAL)
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, "OMResolver", "parseAddr");
                    
			tmpAddr2.OMsetDomain (tmpAddr1.OMgetDomain());
			tmpAddr2.OMsetType (OMAddress.OM_ADDR_REMOTE);
			retAddr = tmpAddr2;
		}
		else
			retAddr = tmpAddr1;
        
        
		return retAddr;
	}

	private static OMAddress parseType (String sAddr)
	{
		int iPos, iStrPos, iStrPrevPos, iStrLen;
		int iDotCount, iNumCount, iInt, iPort;
		String sToken, sPort;
		Boolean bHasPort = false;
		Boolean bError;

		OMAddress retAddr = new OMAddress();

		iPos = sAddr.IndexOf ((Char.ConvertFromUtf32 (LOC_BROK_SEP)[0]));
        
		if (iPos != -1)
		{
			// check validity and return
			if (iPos == 0 || iPos == (sAddr.Length - 1))
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, "OMResolver", "parseType");
            
			retAddr.OMsetDomain (sAddr.Substring (iPos+1, sAddr.Length - (iPos+1)));
			retAddr.OMsetName (sAddr.Substring (0, iPos));
			retAddr.OMsetType (OMAddress.OM_ADDR_REMOTE);
            
			return retAddr;
		}

		iStrLen = sAddr.Length;
		sToken = sAddr.Substring (0, iStrLen);

		// there still may be a :
		iPos = sToken.IndexOf(Char.ConvertFromUtf32 (PORT_SEP)[0]);
        
		if (iPos != -1)
		{
			// check validity and return
			if (iPos == 0 || iPos == (sToken.Length - 1))
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, "OMResolver", "parseType");

			sPort = sToken.Substring (iPos+1, sToken.Length - (iPos+1));
			try
			{
				iPort = Int32.Parse (sPort);
			}
			catch (FormatException e)
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, "OMResolver", "parseType");
			}

			if (iPort < OMnlayer.OM_MIN_PORT || iPort > OMnlayer.OM_MAX_PORT)
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, "OMResolver", "parseType");
            
			retAddr.OMsetPort (iPort);
			bHasPort = true;
			iStrLen = iPos;
		}
		else
		{
			iStrLen = sToken.Length;
		}

		iStrPos = 0;
		iDotCount = 0;
		iNumCount = 0;
		iInt = 0;
		bError = false;
		sToken = sToken.Substring (0, iStrLen);

		while (iStrPos < sToken.Length && 
			((iStrPrevPos = sToken.IndexOf (Char.ConvertFromUtf32 (IP_SEP)[0],iStrPos)) != -1)) // Check valid IP.
		{
			if (iStrPrevPos == iStrPos) // I.E. 1.2..3
			{
				bError = true;
				break;
			}

			sPort = sToken.Substring (iStrPos, iStrPrevPos - iStrPos);
			iStrPos = (iStrPrevPos+1);

			try
			{
				iInt = Int32.Parse (sPort);
				iNumCount++;
			}
			catch (FormatException e)
			{
				bError = true;
				break;
			}

			if (iInt < 0 || iInt > 255)
			{
				bError = true;
				break;
			}

			iDotCount++;
		}

		if (iStrPos < sToken.Length) // Still stuff left over.
		{
			sPort = sToken.Substring (iStrPos, sToken.Length - iStrPos);
			try
			{
				iInt = Int32.Parse (sPort);
				iNumCount++;
			}
			catch (FormatException e)
			{
				bError = true;
			}

			if (iInt < 0 || iInt > 255)
			{
				bError = true;
			}
		}

		if (bHasPort)
		{
			if (!bError && iDotCount == 3 && iNumCount == 4)
			{	// Is IP type
				retAddr.OMsetType (OMAddress.OM_ADDR_IP_PORT);
				retAddr.OMsetAddress (sToken);
			}
			else
			{
				retAddr.OMsetType(OMAddress.OM_ADDR_HOST_PORT);
				retAddr.OMsetHost (sToken);
			}
			retAddr.OMsetName (sAddr);
		}
		else
		{
			retAddr.OMsetName (sAddr);
			retAddr.OMsetType (OMAddress.OM_ADDR_LOCAL);
		}
		return retAddr;
	}

	/**
	 * Internal method to handle updateMLB().
	 */
    private void updateMLB(String sDomainName, String sDeviceName, String sHostName, int iPort)
	{
		if (sDeviceName == null || sHostName == null || sDomainName == null)
			throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMupdateMLB");

		if (iPort < OMnlayer.OM_MIN_PORT || iPort > OMnlayer.OM_MAX_PORT)
			throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMupdateMLB");

		try
		{
			getActiveMLB(sDomainName);
			sendUpdateReq (sDeviceName, sHostName + ":" + iPort);

			PRI_bDone = false;
			PRI_bFlag = false;
			while(!PRI_bDone)
			{
				recvMLBResponse();
				parseResp();
			}

			if (!PRI_bFlag)
				throw OMErrors.OMcreate(OMErrors.ERR_FOUND, this, "OMupdateMLB");
		}
		catch (OMException e)
		{
			throw e;
		}
		finally
		{
			extinguish();
		}
	}

	/**
	 * Internal method to handle deleteFromMLB().
	 */
    private void deleteFromMLB(String sDomainName, String sDeviceName)
	{
	    if (sDeviceName == null || sDomainName == null)
			throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "OMdeletFromMLB");

		try
		{
			getActiveMLB(sDomainName);

			sendDeleteReq (sDeviceName);

			PRI_bDone = false;
			PRI_bFlag = false;
			while(!PRI_bDone)
			{
				recvMLBResponse();
				parseResp();
			}

			if (!PRI_bFlag)
				throw OMErrors.OMcreate(OMErrors.ERR_FOUND, this, "OMdeleteFromMLB");
		}
		catch (OMException e)
		{
			throw e;
		}
		finally
		{
			extinguish();
		}
	}
    /**
     * Destructor, calls extinguish() to close the stream 
     */
    ~OMResolver()
    {
        extinguish();
    }

	/**
	 * Closes the device, this should be called any time an exception is caught
	 * in the constructors or any of the listed methods.
	 */
    protected internal virtual void extinguish()
	{
        if (PRI_oMLBStream != null)
        {
            try
            {
                PRI_oMLBStream.OMcloseStream();
                PRI_oMLBStream = null;
            }
            catch (Exception ex)
            {
            }
        }

        if (PRI_oDMNStream != null)
        {
            try
            {
                PRI_oDMNStream.OMcloseStream();
                PRI_oDMNStream = null;
            }
            catch (Exception ex)
            {
            }
        }
	}
}
}
