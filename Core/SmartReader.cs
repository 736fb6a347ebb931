namespace HDDObserver.Implementation
{
    /// <summary>
    /// Reads a physical drive's identify data and S.M.A.R.T. attributes in the service process.
    /// </summary>
    public class SmartReader
    {
    }
}
