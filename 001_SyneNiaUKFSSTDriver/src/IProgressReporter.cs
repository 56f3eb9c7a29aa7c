using System;
using System.Windows.Forms;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// This class was separated out to provide an abstraction from the java access software.
    /// </summary>
    public interface IProgressReporter
    {
        /// <summary>
        /// An event raised when you want to send error messages back to the calling form/environment
        /// </summary>
        /// <param name="errorMessage"></param>
        void ReportError(string errorMessage);

        /// <summary>
        /// An event raised to indicate to the calling environment that the current operations was 
        /// successful.
        /// </summary>
        void OperationSuccess();

        /// <summary>
        /// An event raised when we want to report a progress update
        /// </summary>
        /// <param name="report">A <see cref="System.String"/> value</param>
        /// <param name="step">An <see cref="System.Int32"/> value</param>
        /// <param name="max">An <see cref="System.Int32"/> value</param>
        void ProgressReport(string report, int step, int max);

        /// <summary>
        /// This returns the button the user pressed, so the caller can branch on the user's answer.
        /// </summary>
        DialogResult MessageUser(string message, string caption, 
            MessageBoxButtons boxButtons, MessageBoxIcon icon);

        DialogResult MessageUser(string message, string caption, MessageBoxButtons boxButtons, 
            MessageBoxIcon icon, MessageBoxDefaultButton defBtn);

        /// <summary>
        /// Callers read this right after a nested operation, such as writing the dat file, to
        /// decide whether to continue.
        /// </summary>
        bool EndedWithSuccess { get; }

        /// <summary>
        /// This holds the reason for the last failure and is read together with EndedWithSuccess.
        /// </summary>
        string ErrorString { get; set; }

        void Report(string report);

        /// <summary>
        /// Every AddLayer should be matched by a RemoveLayer once the nested operation finishes.
        /// </summary>
        void AddLayer();

        void RemoveLayer();

        /// <summary>
        /// Execute calls this after killing kftrack.exe on a cancel request, instead of
        /// OperationSuccess.
        /// </summary>
        void ProcessAborted();

        DialogResult ShowFormAsDialog(Form form);

        /// <summary>
        /// This method is really intended to be used in dealing with how a running script 
        /// responds to being aborted.
        /// </summary>
        /// <returns>Whether the user has asked the program to stop running</returns>
        bool CancelRequested();
    }
}
