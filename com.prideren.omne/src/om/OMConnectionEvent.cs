/*
 * Connection event that carries a source and one of four type codes, 1 to 4, which eType also
 * names; setType rejects any other code with BAD_INPUT_ERROR.
 */
namespace com.prideren.omne.om
{
	public class OMConnectionEvent : EventObject
	{
		public const int OM_CONNECTION_NO_TYPE = 1;
		public const int OM_CONNECTION_OPENED = 2;
		public const int OM_CONNECTION_CLOSED = 3;
		public const int OM_CONNECTION_BROKEN = 4;
		protected internal int PRO_iType;

		/// <summary>
		/// The connection event types by name.<br>
		/// </summary>
		public enum eType
		{
			UNKNOWN = OM_CONNECTION_NO_TYPE,
			CONNECTED = OM_CONNECTION_OPENED,
			CLOSED = OM_CONNECTION_CLOSED,
			BROKEN = OM_CONNECTION_BROKEN
		}

		public OMConnectionEvent(object oSource) : base(oSource)
		{
			// Without a type argument the event gets OM_CONNECTION_NO_TYPE.
			PRO_iType = OM_CONNECTION_NO_TYPE;
		}

		public OMConnectionEvent(object oSource, int iType) : base(oSource)
		{
			setType(iType);
		}

		public virtual int getType()
		{
			return PRO_iType;
		}

		public virtual void setType(int iType)
		{
			int iNewType = iType;
			// The empty branches only admit the four known codes; anything else reaches the throw
			// and PRO_iType keeps its old value.
			if (iNewType == OM_CONNECTION_NO_TYPE)
			{
			}
			else if (iNewType == OM_CONNECTION_OPENED)
			{
			}
			else if (iNewType == OM_CONNECTION_CLOSED)
			{
			}
			else if (iNewType == OM_CONNECTION_BROKEN)
			{
			}
			else
			{
				throw OMErrors.OMcreate(OMErrors.BAD_INPUT_ERROR, this, "OMConnectionEvent");
			}
			PRO_iType = iType;
		}
	}

}
