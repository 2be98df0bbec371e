using System;

namespace com.prideren.omne.om
{
	using System;
	using System.Collections;

	// ===========================================================================
	//                                  OBSERVABLE
	// ===========================================================================

	/// <summary>
	/// Implementation of the standard Smalltalk Observable object.
	/// It provides a mechanism for notifing zero or more registered Observer objects
	/// when some state of the Observable object has changed.
	/// </summary>
	public class Observable
	{
		// ------------------------------------------------------------------------
		//  PRIVATE METHODS & ATTRIBUTES
		// ------------------------------------------------------------------------

		/// <summary>
		/// List of Observers.
		/// </summary>
		private ArrayList oObserverList;

		/// <summary>
		/// The state of the Observable
		/// </summary>
		private bool changed = false;

		// ------------------------------------------------------------------------
		//  PUBLIC METHODS
		// ------------------------------------------------------------------------

		/// <summary>
		/// No arg Constructor.
		/// </summary>
		public Observable()
		{
			oObserverList = ArrayList.Synchronized(new ArrayList());
		}

		/// <summary>
		/// Adds an observer to the list of observers.  An observer can only be
		/// added once to ths list.
		/// </summary>
		/// <param name="o"> the Observer to be added </param>
		/// <exception cref="System.NullReferenceException"> if the param Observer is null </exception>
		public virtual void addObserver(Observer o)
		{
			lock (this)
			{
				if (o == null)
				{
					throw new NullReferenceException();
				}

				if (!oObserverList.Contains(o))
				{
					oObserverList.Add(o);
				}
			}
		}

		/// <summary>
		/// Removes an Observer from the list of observers.
		/// </summary>
		/// <param name="oObs"> the Observer to be removed </param>
		public virtual void deleteObserver(Observer oObs)
		{
			lock (this)
			{
				if (oObserverList.Contains(oObs))
				{
					oObserverList.Remove(oObs);
				}
			}
		}

		/// <summary>
		/// Notify all of the Observers on the list of an update in the Observable.
		/// </summary>
		public virtual void notifyObservers()
		{
			notifyObservers(null);
		}

		/// <summary>
		/// Notify all of the Observers on the list of an update in the Observable.
		/// <p>
		/// Please note: notifyObservers does not call the Observers inside a
		/// synchronized block, and does not remove any Observers from the list once
		/// they are notified.  If the Observable has changed it will notify all members
		/// of the list.  The clearChanged() method will reset the flag.
		/// </summary>
		/// <param name="arg"> additional information that can be passed to the Observer </param>
		public virtual void notifyObservers(object arg)
		{
			object[] arrLocals;

			int iIdx;

			lock (this)
			{
				if (!this.changed)
				{
					return;
				}

				arrLocals = this.oObserverList.ToArray();

				clearChanged();
			}

			// We don't want the update method to be in a synchronized block!
			// The Observer's should clean up their own mess.
			for (iIdx = arrLocals.Length - 1; iIdx >= 0; iIdx--)
			{
				((Observer) arrLocals[iIdx]).update(this, arg);
			}
		}

		/// <summary>
		/// Removes all Observers from the list of Observers.
		/// </summary>
		public virtual void deleteObservers()
		{
			int iSize;

			lock (this)
			{
				iSize = this.oObserverList.Count;
				this.oObserverList.RemoveRange(0, iSize);
			}
		}

		// ------------------------------------------
		//  PROTECTED METHODS
		// ------------------------------------------

		/// <summary>
		/// Indicates that the Observable has change.
		/// Must be called before notifyObservers(), or else edge triggered state is not
		/// activated and notifyObservers() do not provide notifications to those who are
		/// actually interested.
		/// </summary>
		protected internal virtual void setChanged()
		{
			lock (this)
			{
				this.changed = true;
			}
		}

		/// <summary>
		/// Indicates that the Observable has not change.
		/// This happens when notifyObservers() is called and automatically clears the
		/// change.
		/// </summary>
		protected internal virtual void clearChanged()
		{
			lock (this)
			{
				this.changed = false;
			}
		}

		/// <summary>
		/// Returns true is the Observable has changed; false otherwise.
		/// </summary>
		/// <returns> true if changed; false otherwise </returns>
		public virtual bool hasChanged()
		{
			lock (this)
			{
				return changed;
			}
		}

		/// <summary>
		/// Return the number of observers on the list.
		/// </summary>
		/// <returns> the number of observers on the list </returns>
		public virtual int countObservers()
		{
			lock (this)
			{
				return oObserverList.Count;
			}
		}
	}
}
