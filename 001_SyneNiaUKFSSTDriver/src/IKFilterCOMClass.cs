using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// An interface exposed for COM interop so you can acces the UKSFSST from R.
    /// </summary>
    public interface IKFilterCOMClass
    {
        /// <summary>
        /// This echoes an increment, so a COM caller can check it is connected.
        /// </summary>
        int Test(int incrementMe);
                
        /// <summary>
        /// The int result is the status, and the parameters come back through outParam. The kmlFile
        /// and csvFile arguments name output paths.
        /// </summary>
        int RunUKFSSTFilter(string trackCSVFile, string sstSource, UKFSSTParams param,
            out UKFSSTParams outParam, string kmlFile, string csvFile);

        /// <summary>
        /// This is the kftrack counterpart of RunUKFSSTFilter, with the same shape apart from the
        /// missing SST source.
        /// </summary>
        int RunKFTrackFilter(string trackCSVFile, KFTrackParam param, 
            out KFTrackParam outParam, string kmlFile, string csvFile);

    }


    /// <summary>
    /// This is the source of events for com, because of the convoluted way visual studio
    /// setups events source / listeners in COM we will explicitely call each event.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IKFilterCOMEvents
    {
        /// <summary>
        /// An event raised when you want to send error messages back to the calling
        /// form/environment
        /// </summary>
        /// <param name="errorMessage"></param>
        void ReportErrorCB(string errorMessage);

        /// <summary>
        /// An event raised to indicate to the calling environment that it ended successfully
        /// and we are done doing stuff.
        /// </summary>
        void OperationSuccessCB();

        /// <summary>
        /// An event raised when we want to report a progress update
        /// </summary>
        /// <param name="report">A <see cref="System.String"/> value</param>
        /// <param name="step">An <see cref="System.Int32"/> value</param>
        /// <param name="max">An <see cref="System.Int32"/> value</param>
        void ProgressReportCB(string report, int step, int max);

        /// <summary>
        /// An event raised so we can update the label of the progress bar
        /// </summary>
        /// <param name="report">A string value</param>
        void ReportCB(string report);

        /// <summary>
        /// An event raised when the calling function wants the windows forms user
        /// interface state changed to a waiting state and becomes disabled.
        /// </summary>
        void AddLayerCB();

        /// <summary>
        /// An event raised when the calling function wants the windows forms user
        /// interface state returned from the waiting state.
        /// </summary>
        void RemoveLayerCB();

        /// <summary>
        /// An event raised to indicate that the script model was aborted during execution
        /// </summary>
        void ProcessAbortedCB();
    }
}
