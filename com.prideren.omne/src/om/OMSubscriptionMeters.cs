namespace com.prideren.omne.om
{
/// <summary>
///  The <tt>OMSubscriptionMeters</tt> extends the OMMeters class specifically for subscription
///  objects(OMSubscriptions). It keeps track of information relevant to additions, petitions,
///  matches, etc.
/// </summary>
/// 
/// <remarks> This class tracks information specific to the OMSubscription classes.</remarks>
public class OMSubscriptionMeters : OMMeters
{
	/// <summary>
	/// the number of additions to the subscription list
	/// </summary>
	protected internal long PRO_lAdditions;

	/// <summary>
	/// the number of removals from the subscription list
	/// </summary>
	protected internal long PRO_lRemovals;

	/// <summary>
	/// the number of attempted matches made by the subscription object
	/// </summary>
	protected internal long PRO_lMatches;

	/// <summary>
	/// the number of good matches made (subscribed)
	/// </summary>
	protected internal long PRO_lGoodMatches;

	/// <summary>
	/// the number of bad matches, or petitions (not subscribed).
	/// </summary>
	protected internal long PRO_lBadMatches;

	/// <summary>
	/// Creates a new instance of <tt>OMSubscriptionMeters</tt>
	/// and initializes it.
	/// </summary>
	public OMSubscriptionMeters()
	{
		initOMSubscriptionMeters();
	}

	/// <summary>	
	///  The <tt>OMincAdditions</tt> method increments the count of additions made
	///  to the list of subscriptions by one.
	/// </summary>

	public void OMincAdditions()
	{
		PRO_lAdditions++;
	}

	/// <summary>
	///  The <tt>OMincRemovals</tt> method increments the count of removals
	///  made by one.
	/// </summary>

	public void OMincRemovals()
	{
		PRO_lRemovals++;
	}

	/// <summary>
	///  The <tt>OMincMatches</tt> method increments the count of matches
	///  made by one.
	/// </summary>

	public void OMincMatches()
	{
		PRO_lMatches++;
	}

	/// <summary>
	///  The <tt>OMincGoodMatches</tt> method increments the count of good matches made
	///  by one.
	/// </summary>

	public void OMincGoodMatches()
	{
		PRO_lGoodMatches++;
	}

	/// <summary>
	///  The <tt>OMincBadMatches</tt> method increments the count of bad matches
	///  by one.
	/// </summary>

	public void OMincBadMatches()
	{
		PRO_lBadMatches++;
	}

	/// <summary>
	///  The <tt>OMgetAdditions</tt> method returns the count of additions made to the 
	///  list of subscriptions.
	/// </summary>
	///
	/// <returns> This returns the current number of additions made.</returns>

	public long OMgetAdditions()
	{
		return PRO_lAdditions;
	}

	/// <summary>
	///  The <tt>OMgetRemovals</tt> method returns the count of removals made.
	/// </summary>
	///
	/// <returns> This returns the current number of removals made.</returns>

	public long OMgetRemovals()
	{
		return PRO_lRemovals;
	}

	/// <summary>
	///  The <tt>OMgetMatches</tt> method returns the count of matches made.
	/// </summary>
	///
	/// <returns> This returns the current number of matches made.</returns>

	public long OMgetMatches()
	{
		return PRO_lMatches;
	}

	/// <summary>
	///  The <tt>OMgetGoodMatches</tt> method returns the count of good matches made.
	/// </summary>
	///
	/// <returns> This returns the current number of good matches made.</returns>

	public long OMgetGoodMatches()
	{
		return PRO_lGoodMatches;
	}

	/// <summary>
	///  The <tt>OMgetBadMatches</tt> method returns the count of bad matches made.
	/// </summary>
	///
	/// <returns> This returns the current number of bad matches made.</returns>

	public long OMgetBadMatches()
	{
		return PRO_lBadMatches;
	}

	/// <summary>
	/// <tt>OMreset</tt> resets all counters for this subscription meter (except the
	/// count of iterations).
	/// </summary>
	public override void OMreset()
	{
		PRO_lAdditions = 0;
		PRO_lRemovals = 0;
		PRO_lMatches = 0;
		PRO_lGoodMatches = 0;
		PRO_lBadMatches = 0;
		base.OMreset();
	}

	/// <summary>
	/// <tt>initOMSubscriptionMeters</tt> initializes an OMSubscriptionMeters
	/// instance.
	/// </summary>
	protected internal virtual void initOMSubscriptionMeters()
	{
		PRO_lAdditions = 0;
		PRO_lRemovals = 0;
		PRO_lMatches = 0;
		PRO_lGoodMatches = 0;
		PRO_lBadMatches = 0;
	}
} // class OMSubscriptionMeters
}
