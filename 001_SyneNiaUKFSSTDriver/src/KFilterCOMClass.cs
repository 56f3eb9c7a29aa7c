/*
 * Runs one of two track filters on an input file for COM clients and passes the runner's progress
 * back to them as COM events. RunUKFSSTFilter and RunKFTrackFilter both hand off to RunFilter.
 * RunFilter picks a runner, shows a progress form and calls the runner's Execute with this object
 * as its IProgressReporter. It then exports the resulting DataSet to KML and/or CSV. During
 * Execute the runner calls back into the IProgressReporter methods, which log and then raise the
 * matching event. ReportError and OperationSuccess set EndedWithSuccess, which RunFilter reads
 * once Execute returns to decide whether the run failed.
 */
using System;
using System.Data;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using log4net;
using log4net.Config;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// ComSourceInterfaces publishes the events of IKFilterCOMEvents as COM connection points.
    /// ClassInterfaceType.None generates no class interface, so COM clients reach the members
    /// through IKFilterCOMClass.
    /// </summary>
    [ComSourceInterfaces(typeof(IKFilterCOMEvents))]
    [ClassInterface(ClassInterfaceType.None)]
    public class KFilterCOMClass : IKFilterCOMClass, IProgressReporter
    {

        /// <summary>
        /// One logger is shared by every instance; RunFilter configures it from LogConfig.xml on
        /// each run.
        /// </summary>
        protected static readonly ILog log = LogManager.GetLogger(typeof(KFilterCOMClass));
        
        #region Constructors
        public KFilterCOMClass()
        {

        }
        #endregion

        #region internal test functionality.
        public int Test(int incrementMe)
        {
            // Returns the argument plus one, for example 4 gives 5; assigning to the parameter
            // changes nothing the caller sees.
            return incrementMe = incrementMe + 1;
        }
        #endregion

        #region Public interface

        /// <summary>
        /// Activate the export drivers for the UKFSST
        /// </summary>
        /// <param name="trackCSVFile"></param>
        /// <param name="sstSource"></param>
        /// <param name="param"></param>
        /// <param name="outParam"></param>
        /// <param name="kmlFile"></param>
        /// <param name="csvFile"></param>
        /// <returns></returns>
        public int RunUKFSSTFilter(string trackCSVFile, string sstSource, UKFSSTParams param, out UKFSSTParams outParam, string kmlFile, string csvFile)
        {
            KFilterParam outParam2;
            // The UKFSST parameters travel as the base KFilterParam. The cast below throws
            // InvalidCastException if the runner returns some other non-null subtype.
            int outInt = RunFilter(ExportFiltersAvailable.UKFSST, trackCSVFile, sstSource, param, out outParam2, kmlFile, csvFile);

            outParam = (UKFSSTParams)outParam2;
            return outInt;
        }

        /// <summary>
        /// Activate the export drivers for the KFTrack
        /// </summary>
        /// <param name="trackCSVFile"></param>
        /// <param name="param"></param>
        /// <param name="outParam"></param>
        /// <param name="kmlFile"></param>
        /// <param name="csvFile"></param>
        /// <returns></returns>
        public int RunKFTrackFilter(string trackCSVFile, KFTrackParam param, out KFTrackParam outParam, string kmlFile, string csvFile)
        {
            KFilterParam outParam2;
            // The KFTrack path has no SST source, so an empty string goes through to Execute.
            int outInt = RunFilter(ExportFiltersAvailable.KFTrack, trackCSVFile, "", param, out outParam2, kmlFile, csvFile);

            outParam = (KFTrackParam)outParam2;
            return outInt;
        }
        
        /// <summary>
        /// Activate the export drivers for the kalman filters.
        /// </summary>
        /// <param name="filterType"></param>
        /// <param name="trackCSVFile"></param>
        /// <param name="sstSource"></param>
        /// <param name="init"></param>
        /// <param name="outParam"></param>
        /// <param name="kmlFile"></param>
        /// <param name="csvFile"></param>
        /// <returns></returns>
        private int RunFilter(ExportFiltersAvailable filterType, string trackCSVFile, string sstSource, KFilterParam init, out KFilterParam outParam, string kmlFile, string csvFile)
        {

            // The relative path resolves against the process's current directory, not the
            // assembly's folder.
            log4net.Config.XmlConfigurator.ConfigureAndWatch(new FileInfo("LogConfig.xml"));

            log.Info("Running a filter on input file " + trackCSVFile);

            KFilterRunner runner = null;
            DataSet ds = null;

            log.Info("Using sstSource " + sstSource);

            log.Info("Using input parameters " + init);
            // Each filter type gets its own runner and a DataSet named after it; any other value
            // throws before the form is shown.
            switch (filterType)
            {
                case ExportFiltersAvailable.UKFSST:
                    log.Debug("Creating UKFSST filter.");

                    runner = new UKFSSTRunner();
                    ds = new DataSet("UKFSSTResults");
                    break;
                case ExportFiltersAvailable.KFTrack:
                    log.Debug("Creating KFTrack filter.");

                    runner = new KFTrackRunner();
                    ds = new DataSet("KFTrackResults");
                    break;
                default:
                    throw new NotSupportedException("Unknown filter type " + filterType);
            }

            // Set to true before the run, so only a ReportError call during Execute marks the run
            // as failed.
            EndedWithSuccess = true;

            using UKFSSTComForm comForm = new UKFSSTComForm();
            // The form is shown modelessly and passed to Execute as the parent window. The using
            // declaration disposes it when the method exits.
            comForm.Show();

            // A callback event that no COM client has subscribed to is not raised, here and below.
            ProgressReportCB?.Invoke("Executing filter", 0, 1);

            try
            {
                FileInfo fi = new FileInfo(trackCSVFile);
                string name = Path.GetFileNameWithoutExtension(fi.Name);

                // Clears any cancel request left over from a previous run on this instance.
                cancel = false;
                // The file name without extension becomes the track name, so "C:\tags\t12.csv"
                // gives "t12". The DataSet is passed by ref, so the runner may replace it.
                runner.Execute(trackCSVFile, name, comForm, this, init, out outParam, ref ds,sstSource);


            }
            catch (Exception ex)
            {
                log.Error("Unknown error occured while running filter: ", ex);
                // Any exception from the runner is rethrown as an ApplicationException with the
                // same message; the finally block still closes the form.
                throw new ApplicationException(ex.Message, ex);

            }
            finally
            {
                comForm.Close();
            }

            // A runner can report an error without throwing. That case is caught here, after the
            // form has closed, and the message uses runner.Error rather than ErrorString.
            if (!EndedWithSuccess)
            {
                log.Error("Process did not end successfully.");
                throw new ApplicationException("Process did not end successfully: " + runner.Error);
            }

            // Passing the literal "no" skips an export. The comparison is case-sensitive, so "No"
            // is taken as a file name; a null argument throws NullReferenceException.
            if (!kmlFile.Equals("no"))
            {
                KFilterRunner.ExportToKML(ds, "GLS Tracks for " + trackCSVFile, kmlFile);
            }
            if (!csvFile.Equals("no"))
            {
                KFilterRunner.ExportToCSV(ds, "GLS Tracks for " + trackCSVFile, csvFile);
            }
            // Success always returns 0; every failure surfaces as an exception.
            return 0; //Done
        }
        #endregion

        /// <summary>
        /// Reset at the start of each run and returned by CancelRequested, so runners can poll for
        /// a cancel request.
        /// </summary>
        protected bool cancel;

        public bool CancelRequested()
        {
            return cancel;
        }

        #region Implementation of IProgressReporter

        /// <summary>
        /// Records the message and marks the run as failed, which makes RunFilter throw once
        /// Execute returns.
        /// </summary>
        public void ReportError(string errorMessage)
        {
            ErrorString = errorMessage;
            EndedWithSuccess = false;
            log.Error(ErrorString);
            ReportErrorCB?.Invoke(errorMessage);
        }


        public void OperationSuccess()
        {
            log.Info("Operation success");

            // Setting this back to true lets a later success override an earlier ReportError
            // during the same run.
            EndedWithSuccess = true;
            OperationSuccessCB?.Invoke();
        }

        public void ProgressReport(string report, int step, int max)
        {

            // Logs, for example, "Executing filter 0/1".
            log.Debug(report + " " + step + "/" + max);

            ProgressReportCB?.Invoke(report, step, max);
        }

        /// <summary>
        /// Display a messagebox.
        /// </summary>
        /// <param name="message"></param>
        /// <param name="caption"></param>
        /// <param name="boxButtons"></param>
        /// <param name="icon"></param>
        /// <returns></returns>
        public DialogResult MessageUser(string message, string caption, MessageBoxButtons boxButtons, MessageBoxIcon icon)
        {
            log.Info("Messaging user " + message);

            // There is no owner window, and the second button is the default.
            return MessageBox.Show(null, message, caption, boxButtons, icon, MessageBoxDefaultButton.Button2);
        }

        public DialogResult MessageUser(string message, string caption, MessageBoxButtons boxButtons, MessageBoxIcon icon, MessageBoxDefaultButton defBtn)
        {
            log.Info("Messaging user " + message);

            return MessageBox.Show(null, message, caption, boxButtons, icon, defBtn);
        }


        /// <summary>
        /// Written by ReportError and OperationSuccess during Execute, and read by RunFilter
        /// afterwards.
        /// </summary>
        public bool EndedWithSuccess{ get; set; }

        public string ErrorString { get; set; }

        public void Report(string report)
        {
            log.Info(report);

            ReportCB?.Invoke(report);
        }

        /// <summary>
        /// Marks the start of a nested subtask for listeners; RemoveLayer marks its end.
        /// </summary>
        public void AddLayer()
        {
            log.Info("New subtask");

            AddLayerCB?.Invoke();
        }

        public void RemoveLayer()
        {
            log.Info("Subtask complete");

            RemoveLayerCB?.Invoke();
        }


        public void ProcessAborted()
        {
            log.Info("Process aborted.");

            ProcessAbortedCB?.Invoke();
        }

        /// <summary>
        /// Show a windows form as a dialog box. This is a best practice for windows to have inside the dll rather than make it doing outside.
        /// </summary>
        /// <param name="form"></param>
        /// <returns></returns>
        public DialogResult ShowFormAsDialog(Form form)
        {
            log.Info("Showing form to user.");

            // Modal, so this blocks the calling thread until the user closes the form.
            return form.ShowDialog();
        }

        #endregion

        #region IKFilterCOMClass Members
        #region events

        /// <summary>
        /// Each event stays null until a COM client subscribes, and the reporter methods raise them
        /// only when they are non-null.
        /// </summary>
        public event ReportErrorEventHandler ReportErrorCB;

        public event ProgressReportEventHandler ProgressReportCB;

        public event OperationSuccessEventHandler OperationSuccessCB;

        public event ReportEventHandler ReportCB;

        public event AddLayerHandler AddLayerCB;

        public event RemoveLayerHandler RemoveLayerCB;

        public event ProcessAbortedHandler ProcessAbortedCB;

        #endregion

        #endregion
    }
}
