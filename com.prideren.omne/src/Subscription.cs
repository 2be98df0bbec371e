/// <summary>
/// Internal class wrapping up information about a particular
/// subscription.
/// </summary>
internal class Subscription
{
	// public variables
	public int[] aiNum;
	public object oContext;
	
	// constructors
	internal Subscription(int[] aiNum, object oContext)
	{
		this.aiNum = aiNum;
		this.oContext = oContext;
	}
}
