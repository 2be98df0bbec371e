/*
 * Keeps message-level counters for a channel alongside the byte, read, write and reset meters
 * inherited from OMStreamMeters. Requests, implicit requests, responses, other and empty messages
 * are counted separately for the received and sent sides. Each side also has an overall message
 * total and one largest value. Counters only move upward through the inc methods, while the
 * largest values are written directly by their setters. accumulate folds another instance into
 * this one, so several channels can be totalled. reset zeroes this class's fields before handing
 * the inherited meters to OMreset.
 */
using com.prideren.omne.om;

namespace com.prideren.omne.omnechannel
{
	public class OmneChannelMeters:OMStreamMeters
	{
		/// <summary>
		/// Received-side counts. Nothing here keeps the total and the per-kind counts in step, so
		/// the caller decides which inc methods each message bumps.
		/// </summary>
		protected internal long PRO_lMsgsRcvd;
		protected internal long PRO_lRqsRcvd;
		protected internal long PRO_lImplicitRqsRcvd;
		protected internal long PRO_lRpsRcvd;
		protected internal long PRO_lElseRcvd;
		protected internal long PRO_lEmptyRcvd;
		protected internal long PRO_lLargestMsgRcvd;

		/// <summary>
		/// Sent-side counterparts of the received fields, with the same update rules.
		/// </summary>
		protected internal long PRO_lMsgsSent;
		protected internal long PRO_lRpsSent;
		protected internal long PRO_lRqsSent;
		protected internal long PRO_lImplicitRqsSent;
		protected internal long PRO_lElseSent;
		protected internal long PRO_lEmptySent;
		protected internal long PRO_lLargestMsgSent;

		public OmneChannelMeters()
		{
			PRO_lMsgsRcvd = 0;
			PRO_lRqsRcvd = 0;
			PRO_lImplicitRqsRcvd = 0;
			PRO_lRpsRcvd = 0;
			PRO_lElseRcvd = 0;
			PRO_lEmptyRcvd = 0;
			PRO_lLargestMsgRcvd = 0;

			PRO_lMsgsSent = 0;
			PRO_lRqsSent = 0;
			PRO_lImplicitRqsSent = 0;
			PRO_lRpsSent = 0;
			PRO_lElseSent = 0;
			PRO_lEmptySent = 0;
			PRO_lLargestMsgSent = 0;
		}

		/// <summary>
		/// this() zeroes the counters first, then accumulate adds oMeters. The new object's message
		/// counters therefore hold oMeters' current values and do not follow its later changes.
		/// </summary>
		public OmneChannelMeters(OmneChannelMeters oMeters) : this()
		{
			accumulate(oMeters);
		}

		/// <summary>
		/// Counts, including the inherited reset, byte and read/write totals, are summed. Each
		/// largest value takes the bigger of the two: counts 3 and 4 give 7, while largest values
		/// 500 and 800 give 800. A null oMeters throws NullReferenceException at the first call.
		/// </summary>
		public virtual void accumulate(OmneChannelMeters oMeters)
		{
			PRO_lResetCount += oMeters.OMgetResetCount();
			PRO_lBytesRecv += oMeters.OMgetBytesRecv();
			PRO_lBytesSent += oMeters.OMgetBytesSent();

			PRO_lLogicalReads += oMeters.OMgetLogicalReads();
			PRO_lPhysicalReads += oMeters.OMgetPhysicalReads();
			PRO_lLogicalWrites += oMeters.OMgetLogicalWrites();
			PRO_lPhysicalWrites += oMeters.OMgetPhysicalWrites();
			PRO_lMsgsRcvd += oMeters.getMsgsRcvd();
			PRO_lRqsRcvd += oMeters.getRqsRcvd();
			PRO_lImplicitRqsRcvd += oMeters.getImplicitRqsRcvd();
			PRO_lRpsRcvd += oMeters.getRpsRcvd();
			PRO_lElseRcvd += oMeters.getElseRcvd();
			PRO_lEmptyRcvd += oMeters.getEmptyRcvd();

			PRO_lMsgsSent += oMeters.getMsgsSent();
			PRO_lRqsSent += oMeters.getRqsSent();
			PRO_lImplicitRqsSent += oMeters.getImplicitRqsSent();
			PRO_lRpsSent += oMeters.getRpsSent();
			PRO_lElseSent += oMeters.getElseSent();
			PRO_lEmptySent += oMeters.getEmptySent();

			// Summing maxima would overstate the largest message, so each is replaced only when
			// the other one is bigger.
			if (PRO_lLargestLogicalRcvd < oMeters.OMgetLargestLogicalRcvd())
				PRO_lLargestLogicalRcvd = oMeters.OMgetLargestLogicalRcvd();
			if (PRO_lLargestPhysicalRcvd < oMeters.OMgetLargestPhysicalRcvd())
				PRO_lLargestPhysicalRcvd = oMeters.OMgetLargestPhysicalRcvd();
			if (PRO_lLargestLogicalSent < oMeters.OMgetLargestLogicalSent())
				PRO_lLargestLogicalSent = oMeters.OMgetLargestLogicalSent();
			if (PRO_lLargestPhysicalSent < oMeters.OMgetLargestPhysicalSent())
				PRO_lLargestPhysicalSent = oMeters.OMgetLargestPhysicalSent();
			if (PRO_lLargestMsgRcvd < oMeters.getLargestMsgRcvd())
				PRO_lLargestMsgRcvd = oMeters.getLargestMsgRcvd();
			if (PRO_lLargestMsgSent < oMeters.getLargestMsgSent())
				PRO_lLargestMsgSent = oMeters.getLargestMsgSent();
		}

		public virtual long getMsgsRcvd()
		{
			return PRO_lMsgsRcvd;
		}

		public virtual void incMsgsRcvd()
		{
			PRO_lMsgsRcvd++;
		}


		public virtual long getRqsRcvd()
		{
			return PRO_lRqsRcvd;
		}

		public virtual void incRqsRcvd()
		{
			PRO_lRqsRcvd++;
		}

		public virtual long getImplicitRqsRcvd()
		{
			return PRO_lImplicitRqsRcvd;
		}

		public virtual void incImplicitRqsRcvd()
		{
			PRO_lImplicitRqsRcvd++;
		}

		public virtual long getRpsRcvd()
		{
			return PRO_lRpsRcvd;
		}

		public virtual void incRpsRcvd()
		{
			PRO_lRpsRcvd++;
		}

		public virtual long getElseRcvd()
		{
			return PRO_lElseRcvd;
		}

		public virtual void incElseRcvd()
		{
			PRO_lElseRcvd++;
		}


		public virtual long getLargestMsgRcvd()
		{
			return PRO_lLargestMsgRcvd;
		}

		/// <summary>
		/// Overwrites even with a smaller value, so keeping a running maximum is up to the caller.
		/// </summary>
		public virtual void setLargestMsgRcvd(long lLargest)
		{
			PRO_lLargestMsgRcvd = lLargest;
		}


		public virtual long getMsgsSent()
		{
			return PRO_lMsgsSent;
		}

		public virtual void incMsgsSent()
		{
			PRO_lMsgsSent++;
		}

		public virtual long getRqsSent()
		{
			return PRO_lRqsSent;
		}

		public virtual void incRqsSent()
		{
			PRO_lRqsSent++;
		}

		public virtual long getImplicitRqsSent()
		{
			return PRO_lImplicitRqsSent;
		}

		public virtual void incImplicitRqsSent()
		{
			PRO_lImplicitRqsSent++;
		}

		public virtual long getRpsSent()
		{
			return PRO_lRpsSent;
		}

		public virtual void incRpsSent()
		{
			PRO_lRpsSent++;
		}

		public virtual long getElseSent()
		{
			return PRO_lElseSent;
		}

		public virtual void incElseSent()
		{
			PRO_lElseSent++;
		}

		public virtual long getEmptyRcvd()
		{
			return PRO_lEmptyRcvd;
		}

		public virtual void incEmptyRcvd()
		{
			PRO_lEmptyRcvd++;
		}

		public virtual long getEmptySent()
		{
			return PRO_lEmptySent;
		}

		public virtual void incEmptySent()
		{
			PRO_lEmptySent++;
		}


		public virtual long getLargestMsgSent()
		{
			return PRO_lLargestMsgSent;
		}

		public virtual void setLargestMsgSent(long lLargest)
		{
			PRO_lLargestMsgSent = lLargest;
		}

		/// <summary>
		/// Only this class's fields are zeroed here. The inherited meters, including the reset
		/// count that accumulate sums, are left to OMreset.
		/// </summary>
		public virtual void reset()
		{
			PRO_lMsgsRcvd = 0;
			PRO_lRqsRcvd = 0;
			PRO_lImplicitRqsRcvd = 0;
			PRO_lRpsRcvd = 0;
			PRO_lElseRcvd = 0;
			PRO_lEmptyRcvd = 0;
			PRO_lLargestMsgRcvd = 0;

			PRO_lMsgsSent = 0;
			PRO_lRqsSent = 0;
			PRO_lImplicitRqsSent = 0;
			PRO_lRpsSent = 0;
			PRO_lElseSent = 0;
			PRO_lEmptySent = 0;
			PRO_lLargestMsgSent = 0;

			base.OMreset();
		}
	}
}
