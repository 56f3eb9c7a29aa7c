namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// An event raised when you want to send error messages back to the calling
    /// form/environment
    /// </summary>
    /// <param name="errorMessage"></param>
    public delegate void ReportErrorEventHandler(string errorMessage);
}
