namespace com.prideren.omne.om
{
    /// <summary>
    /// Open modes of OMMsgStore, passed on to its OMStore index
    /// (OMStore: 1 read, 2 write, 3 read and write).
    /// </summary>
    public class OMisam
    {
        public const int READ = 1;
        public const int CREATE = 2;
        public const int WRITE = 3;
    }
}
