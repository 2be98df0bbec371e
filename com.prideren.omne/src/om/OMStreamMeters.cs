using System;

namespace com.prideren.omne.om
{
/// <summary>
/// <tt>OMStreamMeters</tt> extends a metering class specifically for stream metering.
/// It keeps track of information relevant to stream IO, such as the addresses of the endpoints,
/// and the number of bytes sent and received.
/// </summary>
/// 
/// <remarks> This class tracks information pertinent to OMStreams (data sent, times
/// read/written, largest packets sent, etc.). </remarks>
public class OMStreamMeters : OMMeters
{
	/// <summary>
	/// the address of the local end of the stream
	/// </summary>
	protected internal OMAddress PRO_oLocalAddress;

	/// <summary>
	/// the address of the remote end of the stream
	/// </summary>
	protected internal OMAddress PRO_oPeerAddress;

	/// <summary>
	/// the number of Bytes that were Received
	/// </summary>
	protected internal long PRO_lBytesRecv;

	/// <summary>
	/// the number of Bytes that were Sent
	/// </summary>
	protected internal long PRO_lBytesSent;

	/// <summary>
	/// the number of logical reads from OmneVerse
	/// </summary>
	protected internal long PRO_lLogicalReads;

	/// <summary>
	/// the number of reads from streams
	/// </summary>
	protected internal long PRO_lPhysicalReads;

	/// <summary>
	/// the number of logical writes from objects
	/// </summary>
	protected internal long PRO_lLogicalWrites;

	/// <summary>
	/// the number of writes to streams
	/// </summary>
	protected internal long PRO_lPhysicalWrites;

	/// <summary>
	/// the length in physical bytes of the largest incoming packet
	/// </summary>
	protected internal long PRO_lLargestPhysicalRcvd;

	/// <summary>
	/// the length of the largest logical incoming packet
	/// </summary>
	protected internal long PRO_lLargestLogicalRcvd;

	/// <summary>
	/// the length of the largest physical outgoing packet
	/// </summary>
	protected internal long PRO_lLargestPhysicalSent;

	/// <summary>
	/// the length of the largest logical outgoing packet
	/// </summary>
	protected internal long PRO_lLargestLogicalSent;

	/// <summary>
	/// the time (in milliseconds) when last read occurred
	/// </summary>
	protected internal long PRO_lLastReadTime;

	/// <summary>
	/// the time (in milliseconds) when last write occurred
	/// </summary>
	protected internal long PRO_lLastWriteTime;

	/// <summary>
	/// <tt>OMStreamMeters</tt> initializes a new OMStreamMeters instance
	/// with all counters set to zero and no addresses.
	/// </summary>
	public OMStreamMeters()
	{
		PRO_lBytesRecv = 0;
		PRO_lBytesSent = 0;
		PRO_lLogicalReads = 0;
		PRO_lPhysicalReads = 0;
		PRO_lLogicalWrites = 0;
		PRO_lPhysicalWrites = 0;
		PRO_lLargestLogicalRcvd = 0;
		PRO_lLargestPhysicalRcvd = 0;
		PRO_lLargestLogicalSent = 0;
		PRO_lLargestPhysicalSent = 0;
		PRO_lLastReadTime = 0;
		PRO_lLastWriteTime = 0;
		PRO_oLocalAddress = null;
		PRO_oPeerAddress = null;
	}

	/// <summary>
	/// <tt>OMsetLocalAddress</tt> sets the address of the local end of the stream 
	/// represented by the OMStreamMeters instance.
	/// </summary>
	/// 
	/// <param name="oAddr">The address to set local end to</param>
	public virtual void OMsetLocalAddress(OMAddress oAddr)
	{
		PRO_oLocalAddress = oAddr;
	}

	/// <summary>
	/// <tt>OMsetPeerAddress</tt> sets the address of the remote end of the stream 
	/// represented by the OMStreamMeters instance.
	/// </summary>
	/// 
	/// <param name="oAddr">The address to set remote end to</param>
	public virtual void OMsetPeerAddress(OMAddress oAddr)
	{
		PRO_oPeerAddress = oAddr;
	}

	/// <summary>
	/// <tt>OMgetLocalAddress</tt> returns the address of the local
	/// endpoint of this stream.
	/// </summary>
	/// 
	/// <returns>The <tt>OMAddress</tt> of the local end of the stream.</returns>
	public virtual OMAddress OMgetLocalAddress()
	{
		return PRO_oLocalAddress;
	}

	/// <summary>
	/// <tt>OMgetPeerAddress</tt> returns the address of the remote
	/// endpoint of this stream.
	/// </summary>
	/// 
	/// <returns>The <tt>OMAddress</tt> of the remote end of the stream.</returns>
	public virtual OMAddress OMgetPeerAddress()
	{
		return PRO_oPeerAddress;
	}

	/// <summary>
	/// <tt>OMgetLargestLogicalRcvd</tt> returns the length of the
	/// logical length of the largest message received on this stream during this session.
	/// </summary>
	/// 
	/// <returns>The length of the logical largest message received.</returns>
	public virtual long OMgetLargestLogicalRcvd()
	{
		return PRO_lLargestLogicalRcvd;
	}

	/// <summary>
	/// <tt>OMgetLargestPhysicalRcvd</tt> returns the length of the
	/// physical length of the largest message received on this stream during this session.
	/// </summary>
	/// 
	/// <returns>The length of the physical largest message received.</returns>		
	public virtual long OMgetLargestPhysicalRcvd()
	{
		return PRO_lLargestPhysicalRcvd;
	}


	/// <summary>
	/// <tt>OMsetLargestPhysicalRcvd</tt> sets the length of the
	/// physical length of the largest message received on this stream during this session.
	/// </summary>
	/// 
	/// <param name="lLen">The length of the physical largest message received.</param>
	public virtual void OMsetLargestPhysicalRcvd(long lLen)
	{
		PRO_lLargestPhysicalRcvd = lLen;
	}

	/// <summary>
	/// <tt>OMsetLargestLogicalRcvd</tt> sets the length of the
	/// logical length of the largest message received on this stream during this session.
	/// </summary>
	/// 
	/// <param name="lLen">The length of the logical largest message received.</param>
	public virtual void OMsetLargestLogicalRcvd(long lLen)
	{
		PRO_lLargestLogicalRcvd = lLen;
	}

	/// <summary>
	/// <tt>OMgetLargestLogicalSent</tt> returns the length of the
	/// largest logical message sent on this stream during this session.
	/// </summary>
	/// 
	/// <returns>The length of the logical largest message sent.</returns>		
	public virtual long OMgetLargestLogicalSent()
	{
		return PRO_lLargestLogicalSent;
	}

	/// <summary>
	/// <tt>OMgetLargestPhysicalSent</tt> returns the length of the
	/// physical length of the largest message sent on this stream during this session.
	/// </summary>
	/// 
	/// <returns>The length of the physical largest message sent.</returns>		
	public virtual long OMgetLargestPhysicalSent()
	{
		return PRO_lLargestPhysicalSent;
	}

	/// <summary>
	/// <tt>OMsetLargestPhysicalSent</tt> sets the length of the
	/// physical length of the largest message sent on this stream during this session.
	/// </summary>
	/// 
	/// <param name="lLen">The length of the physical largest message sent.</param>
	public virtual void OMsetLargestPhysicalSent(long lLen)
	{
		PRO_lLargestPhysicalSent = lLen;
	}

	/// <summary>
	/// <tt>OMsetLargestLogicalSent</tt> sets the length of the
	/// logical length of the largest message sent on this stream during this session.
	/// </summary>
	/// 
	/// <param name="lLen">The length of the logical largest message sent.</param>
	public virtual void OMsetLargestLogicalSent(long lLen)
	{
		PRO_lLargestLogicalSent = lLen;
	}

	/// <summary>
	/// <tt>OMgetBytesRecv</tt> returns the number of Bytes received on this stream.
	/// </summary>
	/// 
	/// <returns>The total number of bytes received, or 0 if none received.</returns>
	public virtual long OMgetBytesRecv()
	{
		return PRO_lBytesRecv;
	}

	/// <summary>
	/// <tt>OMincBytesRecv</tt> adds the specified number of Bytes to the number
	/// of Bytes received here.
	/// </summary>
	/// 
	/// <param name="lBytes">The number of received bytes to add to the total amount of bytes received.</param>
	public virtual void OMincBytesRecv(long lBytes)
	{
		PRO_lBytesRecv += lBytes;
	}


	/// <summary>
	/// <tt>OMgetBytesSent</tt> returns the number of Bytes sent by this stream.
	/// </summary>
	/// 
	/// <returns>The total number of bytes sent.</returns>
	public virtual long OMgetBytesSent()
	{
		return PRO_lBytesSent;
	}

	/// <summary>
	/// <tt>OMincBytesSent</tt> adds the specified number of Bytes to the number of
	/// Bytes sent.
	/// </summary>
	/// 
	/// <param name="lBytes">The number to add to the total number of Bytes sent.</param>
	public virtual void OMincBytesSent(long lBytes)
	{
		PRO_lBytesSent += lBytes;
	}

	/// <summary>
	/// <tt>OMgetLogicalReads</tt> returns the number of times read
	/// was called on this stream.
	/// </summary>
	/// 
	/// <returns>The number of logical reads OmneVerse has made on the stream.</returns>		
	public virtual long OMgetLogicalReads()
	{
		return PRO_lLogicalReads;
	}

	/// <summary>
	/// <tt>OMgetPhysicalReads</tt> returns the number of times read
	/// was called between OmneVerse and the stream.
	/// </summary>
	/// 
	/// <returns>The number of physical reads this stream has performed.</returns>		
	public virtual long OMgetPhysicalReads()
	{
		return PRO_lPhysicalReads;
	}

	/// <summary>
	/// <tt>OMgetLogicalWrites</tt> returns the number of times OmneVerse
	/// attempted to write to this stream.
	/// </summary>
	/// 
	/// <returns>The number of logical writes OmneVerse has attempted on this stream.</returns>		
	public virtual long OMgetLogicalWrites()
	{
		return PRO_lLogicalWrites;
	}

	/// <summary>
	/// <tt>OMgetPhysicalWrites</tt> returns the number of times writes
	/// were called between Omnverse and this stream.
	/// </summary>
	/// 
	/// <returns>The number of physical writes this stream has performed.</returns>	
	public virtual long OMgetPhysicalWrites()
	{
		return PRO_lPhysicalWrites;
	}

	/// <summary>
	/// <tt>OMincLogicalReads</tt> increments the number of logical reads
	/// from OmneVerse by a value of 1.
	/// </summary>
	public virtual void OMincLogicalReads()
	{
		PRO_lLogicalReads++;
	}

	/// <summary>
	/// <tt>OMincLogicalWrites</tt> increments the number of logical writes
	/// from OmneVerse by a value of 1.
	/// </summary>
	public virtual void OMincLogicalWrites()
	{
		PRO_lLogicalWrites++;
	}

	/// <summary>
	/// <tt>OMincPhysicalReads</tt> increments the number of physical reads
	/// performed by the stream by a value of 1, and sets the lastReadTime
	/// to the current time.
	/// </summary>
	public virtual void OMincPhysicalReads()
	{
		PRO_lPhysicalReads++;
		PRO_lLastReadTime = (DateTime.Now.Ticks - 621355968000000000L) / 10000L;  // in milliseconds
	}

	/// <summary>
	/// <tt>OMincPhysicalWrites</tt> increments the number of physical writes
	/// performed by the stream by a value of 1, and sets the lastWriteTime
	/// to the current time.
	/// </summary>
	public virtual void OMincPhysicalWrites()
	{
		PRO_lPhysicalWrites++;
		PRO_lLastWriteTime = (DateTime.Now.Ticks - 621355968000000000L) / 10000L;  // in milliseconds
	}

	/// <summary>
	/// <tt>OMgetLastReadTime</tt> returns the last time physical reads
	/// were called on this stream.
	/// </summary>
	/// 
	/// <returns>The time pyhsical reads were last called on this stream as a long
	/// in milliseconds.</returns>
	public virtual long OMgetLastReadTime()
	{
		return PRO_lLastReadTime;
	}

	/// <summary>
	/// <tt>OMgetLastWriteTime</tt> returns the last time physical writes
	/// were called on this stream.
	/// </summary>
	/// 
	/// <returns>The time pyhsical writes were last called on this stream as a long
	/// in milliseconds.</returns>
	public virtual long OMgetLastWriteTime()
	{
		return PRO_lLastWriteTime;
	}

	/// <summary>
	/// <tt>OMgetFmtLastReadTime</tt> returns the last time physical reads
	/// were called on this stream.
	/// </summary>
	/// 
	/// <returns>The time pyhsical reads were last called on this stream as a string.</returns>
	public virtual String OMgetFmtLastReadTime()
	{
		DateTime oTime = new DateTime(PRO_lLastReadTime * 10000L + 621355968000000000L);
		return OMMisc.OMgetFmtTime(oTime, 3);
	}

	/// <summary>
	/// <tt>OMgetFmtLastReadDate</tt> returns the day of the last time physical reads
	/// were called on this stream.
	/// </summary>
	/// 
	/// <returns>the day that pyhsical reads were last called on this stream as a string.</returns>
	public virtual String OMgetFmtLastReadDate()
	{
		DateTime oTime = new DateTime(PRO_lLastReadTime * 10000L + 621355968000000000L);
		return OMMisc.OMgetFmtTime(oTime, 1);
	}

	/// <summary>
	/// <tt>OMgetFmtLastWriteTime</tt> returns the last time physical writes
	/// were called on this stream.
	/// </summary>
	/// 
	/// <returns>The time pyhsical writes were last called on this stream as a string.</returns>
	public virtual String OMgetFmtLastWriteTime()
	{
		DateTime oTime = new DateTime(PRO_lLastWriteTime * 10000L + 621355968000000000L);
		return OMMisc.OMgetFmtTime(oTime, 3);
	}

	/// <summary>
	/// <tt>OMgetFmtLastWriteDate</tt> returns the day of the last time physical writes
	/// were called on this stream.
	/// </summary>
	/// 
	/// <returns>the day that pyhsical writes were last called on this stream as a string.</returns>
	public virtual String OMgetFmtLastWriteDate()
	{
		DateTime oTime = new DateTime(PRO_lLastWriteTime * 10000L + 621355968000000000L);
		return OMMisc.OMgetFmtTime(oTime, 1);
	}

	/// <summary>
	/// <tt>OMreset</tt> resets all counters for this device, except the
	/// count of iterations.
	/// </summary>
	public override void OMreset()
	{
		PRO_lBytesRecv = 0;
		PRO_lBytesSent = 0;
		PRO_lLogicalReads = 0;
		PRO_lPhysicalReads = 0;
		PRO_lLogicalWrites = 0;
		PRO_lPhysicalWrites = 0;
		PRO_lLargestLogicalRcvd = 0;
		PRO_lLargestPhysicalRcvd = 0;
		PRO_lLargestLogicalSent = 0;
		PRO_lLargestPhysicalSent = 0;
		base.OMreset();
	}

}; // end of class OMStreamMeters
}
