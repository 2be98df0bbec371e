using System;

namespace com.prideren.omne.om
{
	using System;
	using System.Threading;

	/// <summary>
	/// A simple rendezvous mechanism that uses a wait/notify synchronization paradigm.
	/// </summary>
	public class OMRendezvous : OMPrimal
	{
		// ------------------------------------------------------------------------
		//  PRIVATE METHODS & ATTRIBUTES
		// ------------------------------------------------------------------------

		/// <summary>
		/// The actual semaphore value.
		/// </summary>
		private int PRI_iSemaphore;

		// ------------------------------------------------------------------------
		//  PUBLIC METHODS
		// ------------------------------------------------------------------------

		/// <summary>
		/// Constructor - Initializes the semaphore to zero.
		/// </summary>
		public OMRendezvous() : base()
		{
			PRI_iSemaphore = 0;
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="iValue"> sets semaphore equal to this value </param>
		public OMRendezvous(int iValue) : base()
		{
			PRI_iSemaphore = iValue;
		}

		/// <summary>
		/// Sets semaphore to the specified value.
		/// </summary>
		/// <param name="iValue"> the new value of the semaphore. </param>
		public virtual void OMset(int iValue)
		{
			lock (this)
			{
				this.PRI_iSemaphore = iValue;
			}
		}

		/// <summary>
		/// Wait until the semaphore is at least the value specified in
		/// <tt>iNeed</tt>, then add the value specified in <tt>iChange</tt> to the
		/// current value of the semaphore.  If <tt>bSignal</tt> is true, then
		/// wake up all threads waiting on this semaphore's rendezvous.
		/// </summary>
		/// <param name="iNeed">    the required value of the semaphore </param>
		/// <param name="iChange">  the value added to the semaphore </param>
		/// <param name="bSignal">  if true wake up blocked threads  </param>
		public virtual void OMsignal(int iNeed, int iChange, bool bSignal)
		{
			lock (this)
			{
				while (this.PRI_iSemaphore < iNeed)
				{
					try
					{
						System.Threading.Monitor.Wait(this);
					}
					catch (ThreadInterruptedException e)
					{
					}
				}

				this.PRI_iSemaphore += iChange;

				if (bSignal)
				{
					System.Threading.Monitor.PulseAll(this);
				}
			}
		}

		/// <summary>
		/// Wait until either of two conditions are met:
		/// <ul>
		/// <li><p> TimeOut has expired or
		/// <li><p> Semaphore is at least the value specified in
		/// <tt>iNeed</tt>, then add the value specified in <tt>iChange</tt>
		/// to the current value of the semaphore.
		/// </ul>
		/// <p> If <tt>bSignal</tt> is true, then wake up all threads waiting on this
		/// semaphore's rendezvous.  If the time-out has expired, then no further
		/// action is taken.  If the time-out has expired, then the return code for
		/// this function is false; otherwise it is true.
		/// </summary>
		/// <param name="iNeed">    the required value of the semaphore </param>
		/// <param name="iChange">  the value added to the semaphore </param>
		/// <param name="bSignal">  if true wake up blocked threads  </param>
		/// <param name="lTimeOut"> how long to wait in milliseconds before timing out </param>
		/// <returns> If the time-out has expired, then the return code for this
		/// function is false; otherwise it is true.
		/// </returns>
		public virtual bool OMsignalTimed(int iNeed, int iChange, bool bSignal, long lTimeOut)
		{
			lock (this)
			{
				bool bAcquired = false;
				DateTime start = DateTime.Now;
				long elapsed = 0;


				while (!bAcquired)
				{
					if (this.PRI_iSemaphore < iNeed)
					{
						if (elapsed >= lTimeOut)
						{
							break;
						}

						try
						{
							System.Threading.Monitor.Wait(this, TimeSpan.FromMilliseconds(lTimeOut - elapsed));
						}
						catch (ThreadInterruptedException e)
						{
						}

						DateTime finish = DateTime.Now;

						elapsed = (long)finish.Subtract(start).TotalMilliseconds;
					}
					else
					{
						bAcquired = true;
						this.PRI_iSemaphore += iChange;
					}
				}

				if (!bAcquired)
				{
					return false;
				}

				if (bSignal)
				{
					System.Threading.Monitor.PulseAll(this);
				}

				return true;
			}
		}

		/// <summary>
		/// Wait until the semaphore is at least the value specified in
		/// <tt>iNeed</tt>, then set the semaphore to zero.  If <tt>bSignal</tt> is
		/// true, then wake up all threads waiting on this semaphore's rendezvous.
		/// </summary>
		/// <param name="iNeed">    the required value of the semaphore </param>
		/// <param name="bSignal">  if true wake up blocked threads  </param>
		public virtual void OMsignalAndReset(int iNeed, bool bSignal)
		{
			lock (this)
			{
				while (this.PRI_iSemaphore < iNeed)
				{
					try
					{
						System.Threading.Monitor.Wait(this);
					}
					catch (ThreadInterruptedException e)
					{
					}
				}

				this.PRI_iSemaphore = 0;

				if (bSignal)
				{
					System.Threading.Monitor.PulseAll(this);
				}
			}
		}
	}
}
