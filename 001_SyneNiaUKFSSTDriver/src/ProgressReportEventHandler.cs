using System;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// An event raised when we want to report a progress update
    /// </summary>
    /// <param name="report">A <see cref="System.String"/> value</param>
    /// <param name="step">An <see cref="System.Int32"/> value</param>
    /// <param name="max">An <see cref="System.Int32"/> value</param>
    public delegate void ProgressReportEventHandler(string report, int step, int max);
}
