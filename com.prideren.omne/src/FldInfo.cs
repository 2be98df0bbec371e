/// <summary>
/// Internal class tagging information from NM fields to subscription
/// numbers. Used when managing Subscriptions.
/// </summary>
internal class FldInfo
{
	// public variables
	public int iSubscribers;
	public int iNum;
	// constructors
	internal FldInfo(int iNum)
	{
		iSubscribers = 1;
		this.iNum = iNum;
	}
}
