namespace com.prideren.omne.om
{
/// <summary>
/// The kinds of named message a watch callback is notified with.<br>
/// </summary>
public class OMNMType
{
    /// <summary>
    /// A message the server pushed to a watch (the stream engine's update type).<br>
    /// </summary>
    public const int OMNM_RSP = 2;
}
}
