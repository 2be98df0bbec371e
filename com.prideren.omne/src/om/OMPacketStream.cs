// Title:        OMPacketStream.cs
//
// Created:      September 09, 1997
//
// Description:  This class defines DatagramSocket-based connections
//               between processes.  Communication is either synchronous
//               or asynchronous, but not both, and is based on the type
//               of PacketStream.
//
//               For reading messages from, and writing messages to,
//               the connection, the equivalent of a message 'buffer'
//               is used (the OMMessage class is this 'buffer').  The
//                OMMessage 'buffer' must have issued the init() method,
//               prior to use.  The OMMessage buffer is automatically flushed
//               after every putMessage(), to ensure that correct data is
//               sent.  The OMMessage buffer is automatically 'reset' after
//               each getMessage() ... since we don't need data buffered,
//               or at least re-sent, once it has been read by the receiver.
//
using System;

namespace com.prideren.omne.om
{
public class OMPacketStream : OMPrimal
{
   public static int    MAX_DATAGRAM_LEN = 32768;     // Max length of message
 
   protected internal System.Net.Sockets.UdpClient       PRO_oDatagramSocket;
   protected internal OMStreamMeters   PRO_oMeters;       // Stats
   protected internal OMByteBuffer     PRO_oBuffer;       // InputStream Buffer
   protected internal int              PRO_iType;         // Socket Type
   protected internal string           PRO_sName;         // Name of OMPacketStream

   /// <summary>
   /// Constructor: Defines a non-connected OMPacketStream.
   /// </summary>
   public OMPacketStream()
   {
      initOMPacketStream();
   }


   /// <summary>
   /// Method: Allows applications to get the name of the OMPacketStream.
   /// </summary>
   public virtual string OMgetName()
   {
      return PRO_sName;
   }

   /// <summary>
   /// Method: Allows applications to set the name of the OMPacketStream.
   /// </summary>
   public virtual void OMsetName(
      string   sName
   )
   {
      PRO_sName = sName;
   }

   /// <summary>
   /// Method: Allows applications to grab statistical info specific
   /// to this PacketStream.
   /// </summary>
   public virtual OMStreamMeters OMgetMeters()
   {
      return PRO_oMeters;
   }

   /// <summary>
   /// Method: Allows applications to reset the statistical info
   /// specific to this PacketStream.
   /// </summary>
   public virtual void OMresetMeters()
   {
      PRO_oMeters.OMreset();
   }

   /// <summary>
   /// Method: Allows applications to set the Socket for this OMPacketStream.
   /// </summary>
   public virtual void OMsetPacketStream(
      System.Net.Sockets.UdpClient   oSocket
   )
   {
      if (oSocket == null)
      {
         throw OMErrors.OMcreate(         // NullObjectMsg
            OMTags.m_NullObjectMsg, this, "OMsetPacketStream"
         );
      }
   
      PRO_oDatagramSocket = oSocket;
   }

   /// <summary>
   /// Method: Sets the type of this OMPacketStream (1, 2 or 3).
   /// </summary>
   public virtual void OMsetType(
      int   iType
   )
   {
      int    iRet = iType;

      switch (iRet)
      {
      case 1:
      case 2:
      case 3:
         PRO_iType = iType;
         break;

      default:
         throw OMErrors.OMcreate(   // BadParamsMsg
            OMTags.m_BadParamsMsg, this, "OMsetType"
         );
      }
   }

   /// <summary>
   /// Method: Used to produce a formatted buffer full of data and put to
   /// the InputStream portion of the OMPacketStream.
   /// </summary>
   public virtual void OMputMessage(
      OMMessage oMsg
   )
   {
      int      iLen = 0;
      byte[]   pbAux = null;

      if ((PRO_oDatagramSocket == null) || (oMsg == null))
      {
         throw OMErrors.OMcreate(         // NullObjectMsg
            OMTags.m_NullObjectMsg, this, "OMputMessage"
         );
      }

      if (oMsg.OMgetMsgLen() > MAX_DATAGRAM_LEN)
      {
         throw OMErrors.OMcreate(         // MessageTooLargeMsg
            OMTags.m_MessageTooLargeMsg, this, "OMputMessage"
         );
      }

      switch (PRO_iType)
      {
      case 2:
      case 3:
         break;
 
      default:
         throw OMErrors.OMcreate(   // BadParamsMsg
            OMTags.m_BadParamsMsg, this, "OMputMessage"
         );
      }

      if (oMsg == null)
      {
         throw OMErrors.OMcreate(         // NullObjectMsg
            OMTags.m_NullObjectMsg, this, "OMputMessage"
         );
      }

      iLen = oMsg.OMgetMsgLen();
      pbAux = OMMisc.OMconvertIntToBytes(iLen);
      PRO_oBuffer.OMreset();
      PRO_oBuffer.OMappend(pbAux);
      PRO_oBuffer.OMappend(oMsg.OMgetBuffer());

      try
      {
         PRO_oDatagramSocket.Send(PRO_oBuffer.OMgetData(),
                                   PRO_oBuffer.OMgetCurLen());
      }
      catch (System.ArgumentException e)
      {
         throw OMErrors.OMcreate(         // BadParamsMsg
            OMTags.m_BadParamsMsg, this, "OMputMessage"
         );
      }
      catch (System.ObjectDisposedException e)
      {
        // If field has gone bad, no use throwing an exception.
      }
      catch (System.InvalidOperationException e)
      {
          throw OMErrors.OMcreate
          (
              OMTags.m_FatalIOErrorMsg, this, "OMputMessage"
          );
      }
      catch (System.Net.Sockets.SocketException e)
      {
          throw OMErrors.OMcreate
          (
              OMTags.m_FatalIOErrorMsg, this, "OMputMessage"
          );
      }

      // Update the logical message

      if (iLen > PRO_oMeters.OMgetLargestLogicalSent())
      {
         PRO_oMeters.OMsetLargestLogicalSent(iLen);
      }

      // Update the physical message

      if (PRO_oBuffer.OMgetCurLen() >
          PRO_oMeters.OMgetLargestPhysicalSent())
      {
         PRO_oMeters.OMsetLargestPhysicalSent(PRO_oBuffer.OMgetCurLen());
      }

      PRO_oMeters.OMincBytesSent(PRO_oBuffer.OMgetCurLen());
      PRO_oMeters.OMincLogicalWrites();
      PRO_oMeters.OMincPhysicalWrites();
   }

   /// <summary>
   /// Method: Used for applications who have their own protocol for
   /// what to read off of the socket.  This method returns a
   /// UdpClient instead of an Buffer.  This leaves
   /// the application to decide how many and what type of reads to
   /// do, etc., off of the stream.  This creates the potential
   /// for de-synchronizing the reads from the writes, which might be
   /// done via an OMPacketStream.  Use with care.
   /// </summary>
   public virtual System.Net.Sockets.UdpClient OMgetPacketStream()
   {
      return PRO_oDatagramSocket;
   }

   /// <summary>
   /// Method: Obtains the message from the datagram socket in the
   /// OMPacketStream.  This method does all the tests necessary to
   /// assure that the received datagram is valid.
   /// </summary>
   public virtual OMMessage OMgetMessage(
   )
   {
      byte[]         pbHead = null;
      long           lMsgLen = 0;
      byte[]      pbData;
      OMMessage      oMsg = null;
      OMByteBuffer   oBuffer;

      if (PRO_oDatagramSocket == null)
      {
         throw OMErrors.OMcreate(         // NullObjectMsg
            OMTags.m_NullObjectMsg, this, "OMgetMessage"
         );
      }

      switch (PRO_iType)
      {
      case 2:
         throw OMErrors.OMcreate(
            11, this, "OMgetMessage"
         );

      case 1:
      case 3:
      default:
         //
         // Read the Datagram...
         //
		   PRO_oBuffer.OMreset();

		   try
		   {
			  System.Net.IPEndPoint	remoteEP	= new
				  System.Net.IPEndPoint(System.Net.IPAddress.Any, 0);
			  pbData = PRO_oDatagramSocket.Receive (ref remoteEP);
		   }
		   catch (System.Net.Sockets.SocketException ioe)
		   {
			  throw OMErrors.OMcreate (OMTags.m_FatalIOErrorMsg, this,
				  "OMgetMessage");
		   }

         if (pbData == null || pbData.Length < 4)
         {
            throw OMErrors.OMcreate(         // ReceivedTooLittleMsg
               OMTags.m_ReceivedTooLittleMsg, this, "OMgetMessage"
            );
         }

         // How big is the incoming Datagram...
         pbHead = new byte[4];
         Array.Copy(pbData, 0, pbHead, 0, 4);
         lMsgLen = OMMisc.OMconvertBytesToUInt(pbHead);

         if (lMsgLen <= 0)
         {
            throw OMErrors.OMcreate(         // BadParamsMsg
               OMTags.m_BadParamsMsg, this, "OMgetMessage"
            );
         }

         if (lMsgLen > MAX_DATAGRAM_LEN)
         {
            throw OMErrors.OMcreate(         // MessageTooLargeMsg
               OMTags.m_MessageTooLargeMsg, this, "OMgetMessage"
            );
         }

         //
         // Internal sanity check that not more than what was
         // received will be retrieved in the OMMessage
         // (OMByteBuffer constructor)
         //

         if (lMsgLen > pbData.Length - 4)
         {
            throw OMErrors.OMcreate(         // ReceivedTooLittleMsg
               OMTags.m_ReceivedTooLittleMsg, this, "OMgetMessage"
            );
         }

         // update data
         if (lMsgLen > PRO_oMeters.OMgetLargestLogicalRcvd())
         {
            PRO_oMeters.OMsetLargestLogicalRcvd(lMsgLen);
         }

         //
         // Assign the OMByteBuffer to a newly created OMMessage
         //

         try
         {
            oBuffer = new OMByteBuffer((int)lMsgLen);
            oBuffer.OMappend(pbData, (int)lMsgLen, 4);
            oMsg    = new OMMessage(oBuffer, false);
         }
         catch (OMException oe)
         {
            throw OMErrors.OMcreate(         // InvalidMessageMsg
               OMTags.m_InvalidMessageMsg, this, "OMgetMessage"
            );
         }

         // update data
         PRO_oMeters.OMincLogicalReads();
         PRO_oMeters.OMincPhysicalReads();
         PRO_oMeters.OMincBytesRecv(4+(int)lMsgLen);

         return oMsg;
      }
   }

   // Call this from within constructor
   virtual protected internal void initOMPacketStream()
   {
      PRO_oMeters = new OMStreamMeters();
      PRO_oBuffer = new OMByteBuffer(4+MAX_DATAGRAM_LEN);
   }
}
}
