using com.prideren.omne.om;


namespace com.prideren.omne.callbacks
{
/// <summary>
/// Definition of all method signatures that can (optionally)
/// be registered with OMNEVerse for custom functionality<br>
/// Due custmize the functionality of the OMVerse CORE, create
/// a sub-class of OMStdCned and write you functionality in
/// the callback method. <br>
/// </summary>
public class OMStdCB : OMPrimal
{
    /// <summary>
    /// References to OMVerse Controller object.
    /// </summary>
    protected internal OMNEVerse PRO_oVerse;


    /// <summary>
    /// References to message  encyclopaedia to
    /// be used for queueing message on output device.<br>
    /// </summary>
    protected internal OMPageEnc PRO_oPageEnc;


    /// <summary>
    /// Callback type.<br>
    /// </summary>
    protected internal  int PRO_iType;


    /// <summary>
    /// Default Constructor.<br>
    /// </summary>
    public OMStdCB()
    {
    }

    /// <summary>
    /// Sets the callback type of device.<br>
    /// </summary>
    public virtual void OMsetType (int iType)
    {
        PRO_iType = iType;
    }

    /// <summary>
    /// Gets the callback type.<br>
    /// </summary>
    public virtual int OMgetType ()
    {
        return PRO_iType;
    }

    /// <summary>
    /// Sets an Encyclopaedia object to be used for
    /// queueing messages to output device.<br>
    /// </summary>
    public virtual void OMsetPageEnc (OMPageEnc oEnc)
    {
        PRO_oPageEnc = oEnc;
    }

    /// <summary>
    /// Returns the encyclopedia.<br>
    /// </summary>
    public virtual OMPageEnc OMgetPageEnc ()
    {
        return PRO_oPageEnc;
    }

    /// <summary>
    /// References OMVerse Controller object.<br>
    /// -If input is null <br>
    ///   + Throw exception (OMErrors.NULL_INPUT)<br>
    /// </summary>
    public virtual void OMsetController (OMNEVerse oVerse)
    {
        if (oVerse == null)
            throw OMErrors.OMcreate (
                       OMErrors.NULL_INPUT,
                       this, "OMsetController");

        PRO_oVerse = oVerse;
    }
}
}
