namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// An event raised to indicate to the calling environment that the current operation was successful
    /// and we are done doing stuff.
    /// </summary>
    public delegate void OperationSuccessEventHandler();
}
