namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// An event raised when you need to send a report to the form
    /// </summary>
    /// <param name="report">A string value</param>
    public delegate void ReportEventHandler(string report);
}
