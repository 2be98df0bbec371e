/*
 * Holds a message body as an OMByteBuffer tagged with an integer type. Every constructor sets that
 * type to OMConstants.OM_MSG, except the one taking another OMMessage, which copies its type.
 * Appends add bytes to the held buffer, and OMgetBuffer returns that buffer object itself.
 */
namespace com.prideren.omne.om{
public class OMMessage : OMPrimal{

	protected internal int PRO_iType = 0;  // OM_NETMSG or plain
	protected internal OMByteBuffer PRO_oData = null;  // contents

	public OMMessage(){
		PRO_iType = OMConstants.OM_MSG;
		PRO_oData = new OMByteBuffer();
	}

	public OMMessage(byte[] ayData){
		if(ayData == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMMessage");
		}

		PRO_iType = OMConstants.OM_MSG;
		PRO_oData = new OMByteBuffer(ayData);
	}

	public OMMessage(OMByteBuffer oData, bool bCopy){
		initOMMessage(oData, bCopy);
	}

	public OMMessage(OMByteBuffer oData){
		initOMMessage(oData, true);
	}

	public OMMessage(OMMessage oMsg){
		if(oMsg == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMMessage");
		}

		PRO_iType = oMsg.OMgetType();
		PRO_oData = new OMByteBuffer(oMsg.OMgetBuffer());
	}
	
	public virtual void OMappendBuf(OMByteBuffer oBuffer){
		if(oBuffer == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMappend");
		}
		PRO_oData.OMappend(oBuffer);
	}

	public virtual void OMappendMsg(OMMessage oMsg){
		if(oMsg == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "OMappendMsg");
		}
		PRO_oData.OMappend(oMsg.OMgetBuffer());
	}

	public virtual void OMsetType(int iType){
		PRO_iType = iType;
	}

	public virtual int OMgetType(){
		return PRO_iType;
	}

	public virtual int OMgetMsgLen(){
		return PRO_oData.OMgetCurLen();
	}

	public virtual byte[] OMgetData(){
		return PRO_oData.OMgetData();
	}

	public virtual OMByteBuffer OMgetBuffer(){
		return PRO_oData;
	}

	protected internal virtual void initOMMessage(OMByteBuffer oData, bool bCopy){
		if(oData == null){
			throw OMErrors.OMcreate(OMError.NULL_PARAMETERS, this, "initOMMessage");
		}
		PRO_iType = OMConstants.OM_MSG;
		// With bCopy false the message keeps the caller's own buffer object, so appends made
		// through either one are seen by both. With true it builds a new OMByteBuffer from oData.
		if(bCopy){
			PRO_oData = new OMByteBuffer(oData);
		}
		else {
			PRO_oData = oData;
		}
	}
}

}
