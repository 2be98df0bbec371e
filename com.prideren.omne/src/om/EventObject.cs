/*
 * Base event that holds the non-null object raising it. The source is marked non-serialized and
 * GetObjectData adds nothing, so a serialized event carries no data.
 */
using System;
using System.Runtime.Serialization;

namespace com.prideren.omne.om
{

	[Serializable]
	public class EventObject : ISerializable
	{
		[NonSerialized]
		protected internal object oSource;

		public EventObject(object oSource)
		{
			if (oSource == null)
			{
				throw OMErrors.OMcreate(OMErrors.NO_HANDLE_ERROR, this, "EventObject");
			}
			this.oSource = oSource;
		}

		public virtual object getSource()
		{
			return oSource;
		}

		public void GetObjectData(SerializationInfo oInfo, StreamingContext oContext)
		{
		}

		public override string ToString()
		{
			return GetType().FullName + "[Source=" + oSource + "]";
		}
	}

}
