/// <summary>
/// Lets an int array serve as a hashtable key compared by contents: GetHashCode folds elements in
/// order as hash*31+element, Equals compares length then each element. For example, {2,5} hashes to
/// 2*31+5 = 67. The array is stored without copying.
/// </summary>
internal class IntKey
{
	// public variables
	public int[] aiNum;
	// constructors
	internal IntKey(int[] aiNum)
	{
		this.aiNum = aiNum;
	}
	
	/// <returns> the hashcode
	/// </returns>
	public override int GetHashCode()
	{
		int hash = 0;
		for (int i = 0, ii = aiNum.Length; i < ii; i++)
		{
			hash *= 31;
			hash += aiNum[i];
		}
		return hash;
	}
	
	/// <param name="oObj">
	/// </param>
	/// <returns> the result
	/// </returns>
	public override bool Equals(System.Object oObj)
	{
		IntKey oIK;
		if ((oIK = oObj as IntKey) != null)
		{
			if (aiNum.Length == oIK.aiNum.Length)
			{
				for (int i = 0, ii = aiNum.Length; i < ii; i++)
				{
					if (aiNum[i] != oIK.aiNum[i])
					{
						return false;
					}
				}
				return true;
			}
			else
			{
				return false;
			}
		}
		else
		{
			return false;
		}
	}
}
