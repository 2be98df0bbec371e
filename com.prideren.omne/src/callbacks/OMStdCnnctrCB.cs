using System;
using com.prideren.omne.om;

namespace com.prideren.omne.callbacks
{


/// <summary>
/// Opens a server stream.<br>
/// </summary>
public class OMStdCnnctrCB : OMStdCB, OMConnectorCallback
{

    /// <summary>
    /// References to encyclopedia for the custom callback.<br>
    /// of the connector that opens the server stream.<br>
    /// </summary>
    protected internal OMEnc PRO_oCallbackEnc;


    /// <summary>
    /// References Reference to the callback that is upto the
    /// opened server stream device.<br>
    /// </summary>
    protected internal String PRO_sStreamCB;


    /// <summary>
    ///- References encyclopedia of the connector device that will
    /// be assigned to the incoming server device.
    /// </summary>
    protected internal String PRO_sStreamEnc;


    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public OMStdCnnctrCB()
    {
        OMsetType (OMTags.CONNECTOR_CALLBACK);
    }

    /// <summary>
    /// Sets a callback encyclopedia for the custom callback.<br>
    /// -If input is null then <br>
    ///   + Throw exception (OMErrors.NULL_INPUT).<br>
    /// </summary>
    public virtual void OMsetCallbackEnc (OMEnc oEnc)
    {
        if (oEnc == null)
            throw OMErrors.OMcreate (
                       OMErrors.NULL_INPUT,
                       this, "OMsetCallbackEnc");
        PRO_oCallbackEnc = oEnc;
    }


    /// <summary>
    /// Returns the callback encyclopeida.<br>
    /// </summary>
    public virtual OMEnc OMgetCallbackEnc ()
    {
        return PRO_oCallbackEnc;
    }


    /// <summary>
    /// References the Reference to the callback that is upto the
    /// stream being opened.<br>
    /// -If there is no input throw exception (OMErrors.INVALID_ARGUMENT).
    /// </summary>
    public virtual void  OMsetStreamCB (String sStreamCB)
    {
        if (sStreamCB == null)
            throw OMErrors.OMcreate (
                       OMErrors.INVALID_ARGUMENT,
                       this, "OMsetStreamCB");

        PRO_sStreamCB = sStreamCB;
    }

    /// <summary>
    /// Returns the Reference to the callback that is upto the
    /// stream being opened.<br>
    /// </summary>
    public virtual String OMgetStreamCB ()
    {
         return PRO_sStreamCB;
    }

    /// <summary>
    /// References encyclopaedia of the connector device that will
    /// be assigned to the incoming stream.<br>
    /// -If there is no input throw exception (OMErrors.INVALID_ARGUMENT).
    /// </summary>
    public virtual void  OMsetStreamEnc (String sStreamEnc)
    {
        if (sStreamEnc == null)
            throw OMErrors.OMcreate (
                       OMErrors.INVALID_ARGUMENT,
                       this, "OMsetStreamEnc");
        PRO_oVerse.OMgetPageEncRef (sStreamEnc);

        PRO_sStreamEnc = sStreamEnc;
    }

    /// <summary>
    /// Unsets the reference to the callback that gives
    /// the encyclopedia to  assign to incoming stream device.<br>
    /// </summary>
    public virtual void OMunsetStreamEnc()
    {
        PRO_oVerse.OMputEncRef(PRO_sStreamEnc);
        PRO_sStreamEnc = "";
    }

    /// <summary>
    /// References the Reference to an incoming stream encyclopedia.<br>
    /// </summary>
    public virtual String OMgetStreamEnc ()
    {
        return PRO_sStreamEnc;
    }


    /// <summary>
    /// Called for an incoming server device connection;
    /// does nothing by default.<br>
    /// </summary>
    public virtual void OMcall(String sDeviceName, OMServerStream oServer,
                               Object oContext)
    {

    }
}
}
