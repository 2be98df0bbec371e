// Title:        OMClientPacketStream.cs
//
// Created:      September 09, 1997
//
// Description:  This class defines DatagramSocket-based connections
//               between processes... the Client form of the OMPacketStream
//               formstream... for creation of push/pull 'datagram' messaging
//               connections over.
//
using System;

namespace com.prideren.omne.om
{
public class OMClientPacketStream : OMPacketStream
{
    /// <summary>
    /// Constructor: Defines a OMPacketStream that functions in 'client mode'
    /// which executes attempts to connect to a 'server', prepared to accept
    /// and qualify incoming requests from a client... The client side
    /// requires the Host to query for a Datagram service and the Port
    /// number of the service to proceed.
    /// </summary>
    public OMClientPacketStream(
        string  sHostName,
        int              iPort,
        string  sName
    )
    {
        if ((sHostName == null) || (sName == null))
        {
            throw OMErrors.OMcreate(     // NullObjectMsg
                OMTags.m_NullObjectMsg, this, "OMClientPacketStream"
                );
        }
        
        if ((iPort < 0) || (iPort > 65535))
        {
            throw OMErrors.OMcreate(     // BadParamsMsg
                OMTags.m_BadParamsMsg, this, "OMClientPacketStream"
                );
        }

        initClientPacketStream(sHostName, iPort, sName);
    }

    ~OMClientPacketStream()
    {
        OMclosePacketStream();
    }

    /// <summary>
    /// Method: Enables clean closure of the PacketStream.
    /// </summary>
    public virtual void OMclosePacketStream()
    {
        if (PRO_oDatagramSocket != null)
        {
            PRO_oDatagramSocket.Close();
        }
    }

    // Call this from within constructor
    protected internal virtual void initClientPacketStream(
        string  sHostName,
        int     iPort,
        string  sName
    )
    {
        System.Net.Sockets.UdpClient        oPacketStream = null;
        System.Net.IPAddress   oIPAddress = null;

        // Host Determination
    
        try
        {
           oIPAddress = System.Net.Dns.GetHostByName(sHostName).AddressList[0];
        }
        catch (Exception e)
        {
            throw OMErrors.OMcreate(
                1001, this, "initClientPacketStream"
            );
        }

        // End of Host Determination

        // Datagram Socket Determination

        try
        {
            oPacketStream = new System.Net.Sockets.UdpClient();
            oPacketStream.Connect(oIPAddress, iPort);
        }
        catch (System.ObjectDisposedException e)
        {
            throw OMErrors.OMcreate(
                1001, this, "initClientPacketStream"
            );
        }
        catch (System.ArgumentException e)
        {
            throw OMErrors.OMcreate(     // BadParamsMsg
                OMTags.m_BadParamsMsg, this, "initClientPacketStream"
            );
        }
        catch (System.Net.Sockets.SocketException e)
        {
            throw OMErrors.OMcreate(
                1001, this, "initClientPacketStream"
            );
        }

        // End of Socket Determination

        OMsetName(sName);
        OMsetPacketStream(oPacketStream);
        OMsetType(3);
    }
}

}
