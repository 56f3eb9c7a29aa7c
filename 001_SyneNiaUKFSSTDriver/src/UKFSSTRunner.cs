/*
 * Drives the external UKFSST executable and loads its results into a DataSet. Execute finds the
 * executable, makes sure the nominal track table is loaded, and rebuilds a working folder under
 * the user's application data. It then has UKFSSTDatFileMaker write UKFSST.dat there, runs the
 * program with redirected output while polling for cancellation, and calls Import. Import reads
 * ukfsst.par, ukfsst.std, mpt.out and pred.out from that folder into the parameters and DataSet,
 * then builds a SeaSurfaceTemp table. Both methods change the process-wide current directory and
 * pass problems through the inherited Error string, which Execute checks to decide between success
 * and failure. ConvertGhrsstUrl builds download addresses for remote SST files.
 */
using System;
using System.Net;
using System.Text;
using System.Data;
using System.Threading;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;
using log4net;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// Runs the ukfsst executble
    /// </summary>
    public class UKFSSTRunner : KFilterRunner
    {
        //Constants used to identify input methods.
        public const string  LAST_SST       = "last SST";
        /// <summary>
        /// Labels for the input choices that need no download; the constants after these are remote
        /// sources or path fragments.
        /// </summary>
        public const string  SST_FROM_FILE  = "from file";
        public const string SST_REYNOLDS = "http://atlas.nmfs.hawaii.edu/cgi-bin/reynolds_extract.py";
        public const string SST_GAC_8 = "http://atlas.nmfs.hawaii.edu/cgi-bin/gac8day_extract.py";
        public const string SST_GAC_3 = "http://atlas.nmfs.hawaii.edu/cgi-bin/gac3day_extract.py";
        /// <summary>
        /// Folder fragments end in / because ConvertGhrsstUrl appends the year straight after them.
        /// Only this fragment and SST_GHRSST_REMSS_L4 are accepted there.
        /// </summary>
        public const string SST_GHRSST_REMSS       = "L2P_GRIDDED/AMSRE/REMSS/";
        /// <summary>
        /// Placed between the two date stamps of a level-2 file name.
        /// </summary>
        public const string SST_GHRSST_REMSS_DATA_SET_NAME = "AMSRE-REMSS-L2P_GRIDDED_25-amsre_";
        public const string SST_GHRSST_REMSS_L4 = "L4/GLOB/REMSS/mw_ir_OI/";
        /// <summary>
        /// Ends in fv0 so that a single version digit completes it, as in fv02.
        /// </summary>
        public const string SST_GHRSST_REMSS_L4_DATA_SET_NAME_START = "REMSS-L4HRfnd-GLOB-v01-fv0";
        public const string SST_GHRSST_REMSS_L4_DATA_SET_NAME_END = "-mw_ir_OI";
        /// <summary>
        /// Suffix used for versions 4 and 8 in ConvertGhrsstUrl.
        /// </summary>
        public const string SST_GHRSST_REMSS_L4_DATA_SET_NAME_END2 = "-mw_ir_rt_OI";

        protected static readonly ILog log = LogManager.GetLogger(typeof(UKFSSTRunner));

        /// <summary>
        /// Imports last run of the ukfsst. Doesn't affect configurations
        /// </summary>
        /// <param name="inputFile"></param>
        /// <param name="param"></param>
        /// <param name="ds"></param>
        public override void Import(string inputFile, KFilterParam initBase, out KFilterParam param, DataSet ds)
        {
            log.Info("Import last analysis.");
            // The cast throws InvalidCastException if initBase is another KFilterParam type. A
            // null passes through and selects loading the saved parameters below.
            UKFSSTParams init = (UKFSSTParams)initBase;
            
            //Load data from input file if needed
            if (!ds.Tables.Contains(KFilterRunner.TABLE_NOMINAL_TRACK))
            {
                // Runs only when the track table is absent, so a DataSet already filled by Execute
                // is not read again.
                ReadInputFile(inputFile, ds);
            }

            //Get the folder for application
            string folder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\SyneNia\\UKFSSTDriver";
            // Relative names used below, such as ukfsstParam.xml, ukfsst.par and the .out files,
            // resolve against the current directory set here. Both folders must already exist, as
            // Execute creates them.
            Directory.SetCurrentDirectory(folder);
            
            // Get the WorkingFolder for UKFSST results
            string tempFolder = folder + "\\WorkingFolder";
            Directory.SetCurrentDirectory(tempFolder); 

            // Import Schema in a WorkingFolder
            FileStream fs = new FileStream(tempFolder+"\\Schema.ini", FileMode.Create);
            // Schema.ini is written from the embedded resource into the working folder, replacing
            // any existing copy.
            fs.Write(Properties.Resources.Schema, 0, Properties.Resources.Schema.Length);
            fs.Flush();
            fs.Close();

            //Load old params
            if (init == null){
                try
                {
                    // ukfsstParam.xml is the file Execute saves after a clean run. Because Execute
                    // deletes the working folder at its start, the file only lasts until the next
                    // run.
                    param = KFilterParam.LoadFromXML("ukfsstParam.xml");
                }
                catch (Exception ex)
                {
                    log.Error("Exception occured when loading old parameters.", ex);
                    // Falls back to fresh parameters filled from ukfsst.dat. A failure there is
                    // only recorded in Error, and the import carries on.
                    param = new UKFSSTParams();
                    string datFile = Directory.GetCurrentDirectory() + "\\ukfsst.dat";
                    try
                    {
                        GetParametersFromDATFile(param, datFile);
                    }
                    catch (Exception e)
                    {
                        Error = "Error in dat file " + datFile + ": " + e.Message;
                        log.Error(Error, e);
                    }
                }
                }
            else
            {
                param = new UKFSSTParams(init);
            }

            try
            {
                // Each missing result file adds a line to Error but does not stop the import, so
                // partial results still load. Error is only appended to here, never cleared.
                if (!File.Exists("ukfsst.par"))
                {
                    if (!string.IsNullOrEmpty(Error)) Error += Environment.NewLine;
                    Error = Error + "No ukfsst.par file was found, this could mean that there was no solution to minimization problem";
                }
                else
                {
                    param.ParseParFile("ukfsst.par");
                    if (!param.Converges)
                    {
                        Error = Error + "The ukfsst.par file was found but indicates that convergence criteria were not met";
                    }
                }

                if (!File.Exists("ukfsst.std"))
                {
                    if (!string.IsNullOrEmpty(Error)) Error += Environment.NewLine;
                    Error = Error + " No ukfsst.std file was found, this could mean that the hessian was not estimated";
                }
                else
                {
                    param.ParseStdFile("ukfsst.std");
                }

                if (!File.Exists("mpt.out"))
                {
                    if (!string.IsNullOrEmpty(Error)) Error += Environment.NewLine;
                    Error = Error + " No mpt.out file was found";
                }
                else
                {
                    // Fills the most probable track table from mpt.out; pred.out below fills the
                    // predicted track.
                    ParseFile("mpt.out", ds, KFilterRunner.TABLE_MOST_PROBABLE_TRACK);
                }

                if (!File.Exists("pred.out"))
                {
                    if (!string.IsNullOrEmpty(Error)) Error += Environment.NewLine;
                    Error = Error + " No pred.out file was found";
                }
                else
                {
                    ParseFile("pred.out", ds, KFilterRunner.TABLE_PREDICTED_TRACK);
                }

            }
            catch (Exception ex)
            {
                log.Error("Error occurred when parsing output files from UKFSST.exe", ex);
                if (!string.IsNullOrEmpty(Error)) Error += Environment.NewLine;
                Error = Error + "Error occurred when parsing output files from UKFSST.exe" + Environment.NewLine + ex.Message;
                // Returns before the SST table is built, leaving param as already assigned.
                return;
            }

            log.Info("Creating SST table.");
            // Columns are added without a type, so they hold text, and NaN marks a missing value.
            DataTable sstTable = new DataTable("SeaSurfaceTemp");
            sstTable.Columns.Add("o");
            sstTable.Columns.Add("p");
            sstTable.Columns.Add("smooth");
            int count = 0;

            double o,p,smooth;
            // Walks all three tables by row index. Each row takes the observed SST from the
            // nominal track, if it has that column, plus the predicted and the smoothed SST, with
            // NaN wherever a table is shorter or the cell is DBNull.
            do
            {
                o = Double.NaN;
                p = Double.NaN;
                smooth = Double.NaN;

                object temp;
                //copy observation
                if (ds.Tables.Contains(KFilterRunner.TABLE_NOMINAL_TRACK) &&
                    count < ds.Tables[KFilterRunner.TABLE_NOMINAL_TRACK].Rows.Count)
                {
                    temp = DBNull.Value;
                    if (ds.Tables[KFilterRunner.TABLE_NOMINAL_TRACK].Columns.Contains(KFilterRunner.COL_SST))
                    {
                        temp = ds.Tables[KFilterRunner.TABLE_NOMINAL_TRACK].Rows[count][KFilterRunner.COL_SST];
                    }

                    // Tested by type because a DBNull cell cannot be converted to double.
                    if (!temp.GetType().Equals(typeof(System.DBNull)))
                    {
                        o = Convert.ToDouble(temp);
                    }
                }

                //copy prediction
                if (ds.Tables.Contains(KFilterRunner.TABLE_PREDICTED_TRACK) &&
                    count < ds.Tables[KFilterRunner.TABLE_PREDICTED_TRACK].Rows.Count)
                {
                    temp = ds.Tables[KFilterRunner.TABLE_PREDICTED_TRACK].Rows[count][KFilterRunner.COL_SST];
                    if (!temp.GetType().Equals(typeof(System.DBNull)))
                    {
                        p = Convert.ToDouble(temp);
                    }
                }

                //copy smooth
                if (ds.Tables.Contains(KFilterRunner.TABLE_MOST_PROBABLE_TRACK) &&
                    count < ds.Tables[KFilterRunner.TABLE_MOST_PROBABLE_TRACK].Rows.Count)
                {
                    temp = ds.Tables[KFilterRunner.TABLE_MOST_PROBABLE_TRACK].Rows[count][KFilterRunner.COL_SST];
                    if (!temp.GetType().Equals(typeof(System.DBNull)))
                    {
                        smooth = Convert.ToDouble(temp);
                    }
                }

                DataRow r = sstTable.NewRow();
                r["o"] = o;
                r["p"] = p;
                r["smooth"] = smooth;
                sstTable.Rows.Add(r);
                // Double.Equals, unlike ==, treats NaN as equal to NaN. The loop condition
                // therefore ends after the first index where all three values are missing, even if
                // later rows exist.
                ++count;
            } while (!smooth.Equals(Double.NaN) || !p.Equals(Double.NaN) || !o.Equals(Double.NaN));

            // Removes that final all-NaN row. For example, tables of 3, 5 and 5 rows fill rows 0
            // to 4, row 5 ends the loop and is dropped, leaving 5 rows.
            sstTable.Rows.RemoveAt(sstTable.Rows.Count - 1);
            ds.Tables.Add(sstTable);
            // Marks the new rows as unchanged so they do not show as pending additions.
            sstTable.AcceptChanges();
            log.Info("UKFSST results import complete.");
        }

        /// <summary>
        /// Runs the ukfsst.exe executable, providing it with an input file produced by the
        /// dat file maker class. The dat file maker class depends on the type of SST data input
        /// selected by the user.
        /// </summary>
        /// <param name="inputFile"></param>
        /// <param name="param"></param>
        /// <param name="ds"></param>
        public override void Execute(string inputFile, string trackName, Control parent, IProgressReporter ipr, KFilterParam init, out KFilterParam param, ref DataSet ds, string sstURL)
        {
            try
            {
                int count = 0;
                // Reset so that Error holds only this run's messages; the success check after
                // Import compares Error with the empty string.
                Error = "";

                // locate UKFSST executable
                ipr.ProgressReport("Finding UKFSST executable.", count++, 5);
                // The default location is UKFSST.exe next to this application's executable, saved
                // to settings on first use.
                if (Properties.Settings.Default.UKFSSTExeFile == null || Properties.Settings.Default.UKFSSTExeFile.Equals(""))
                {
                    Properties.Settings.Default.UKFSSTExeFile = Directory.GetParent(Application.ExecutablePath) + "\\UKFSST.exe";
                    Properties.Settings.Default.Save();
                }

                if (!File.Exists(Properties.Settings.Default.UKFSSTExeFile))
                {
                    OpenFileDialog ofd = new OpenFileDialog();
                    ofd.FileName = "ukfsst.exe";
                    ofd.Filter = "UKFSST.exe file|*.exe";
                    DialogResult result = DialogResult.Cancel;
                    // The dialog is shown through parent.Invoke so that it runs on the thread that
                    // owns parent; the lambda captures the result.
                    parent.Invoke((MethodInvoker)(() =>
                    {
                        result = ofd.ShowDialog(parent);
                    }));

                    if (result.Equals(DialogResult.OK))
                    {
                        Properties.Settings.Default.UKFSSTExeFile = ofd.FileName;
                        Properties.Settings.Default.Save();
                    }
                    else
                    {
                        // Cancelling the file dialog ends the run with no parameters but still
                        // reports the operation as successful.
                        param = null;
                        ipr.OperationSuccess();
                        return;
                    }
                }

                //make sure the input table is present
                //Load data from input file if needed
                ipr.ProgressReport("Reading input file if needed.", count++, 5);
                // A missing table with no input file is an error. The table loaded here also stops
                // Import from reading inputFile a second time.
                if (!ds.Tables.Contains(KFilterRunner.TABLE_NOMINAL_TRACK))
                {
                    if (File.Exists(inputFile))
                    {
                        ReadInputFile(inputFile, ds);
                    }
                    else
                    {
                        throw new InvalidDataException("NominalTrack is not populted in DataSet and input file does not exist");
                    }
                }

                //Get WorkingFolder
                string folder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\SyneNia\\UKFSSTDriver";
                Directory.CreateDirectory(folder);
                // The current directory moves to the parent before WorkingFolder is deleted,
                // because Windows cannot delete a folder that is a process's current directory.
                Directory.SetCurrentDirectory(folder);
                folder = folder + "\\WorkingFolder";
                try
                {
                    // Deleting the whole folder ensures Import never picks up result files left
                    // over from an earlier run.
                    Directory.Delete(folder, true); // kills working directory
                }
                catch (DirectoryNotFoundException)
                {
                    log.Info("Working directory not yet created, creating now.");
                }
                catch (IOException ex)
                {
                    // A locked folder aborts the run; the outer handler adds a prefix to this
                    // message and rethrows.
                    Error = "Directory " + folder + " is in use by some other application. This application would like to use it. " + ex.Message;
                    log.Error(Error, ex);
                    throw;
                }

                //Get a new directory if needed
                Directory.CreateDirectory(folder);
                Directory.SetCurrentDirectory(folder);
                string datFile = folder + "\\UKFSST.dat";


                //Create input file for ukfsst.exe
                ipr.ProgressReport("Creating DAT file (input to UKFSST.exe) ukfsst.dat", count++, 5);
                log.Info("Creating DAT file, output file path is " + datFile);
                try
                {
                    UKFSSTDatFileMaker makeDatFile = new UKFSSTDatFileMaker();
                    // AddLayer and RemoveLayer nest the dat file maker's own progress reports
                    // inside this step.
                    ipr.AddLayer();
                    makeDatFile.MakeInput(parent, ipr, ds.Tables[KFilterRunner.TABLE_NOMINAL_TRACK], datFile, init, sstURL, trackName);
                    ipr.RemoveLayer();
                    if (!ipr.EndedWithSuccess)
                    {
                        Error = "Error occured creating input file for UKFSST.exe." + Environment.NewLine +
                        ipr.ErrorString;
                        param = null;
                        return;
                    }
                }
                catch (WebException ex)
                {
                    // Download failures are the one case handled without throwing: the error goes
                    // to ipr and the method returns with param null.
                    log.Error("Error downloading SST data", ex);
                    Error = "The URI formed by combining BaseAddress and address is invalid.\r\n-or- filename is null \r\n-or- The file does not exist.\r\n-or- An error occurred while downloading data.";
                                       
                    ipr.ReportError("Error downloading SST data, either file does not exist or an internet connection error has occured.");
                    param = null;
                    return;
                }
                catch (IOException ex)
                {
                    log.Error("A file or directory maybe in use by some other application. This application would like to use it.", ex);
                    Error = "A file or directory maybe in use by some other application. This application would like to use it." + ex.Message;
                    // Rethrown; the outer catch then prefixes Error with Error occured.
                    throw;
                }
                catch (Exception ex)
                {
                    log.Error("Unknown error occured while producing input for UKFSST", ex);
                    Error = "Unknown error occured while producing input for UKFSST " + Environment.NewLine + ex.Message;
                    throw;
                }

                // The child process inherits this current directory, which holds UKFSST.dat and is
                // where Import later looks for output.
                Directory.SetCurrentDirectory(folder);
                using Process p = new System.Diagnostics.Process();
                p.StartInfo.FileName = Properties.Settings.Default.UKFSSTExeFile; //exe full path
                p.StartInfo.UseShellExecute = false; //so we can redirect
                p.StartInfo.RedirectStandardOutput = true; //grab output
                p.StartInfo.RedirectStandardError = true; //grab output
                p.StartInfo.CreateNoWindow = true;

                // currentLogger gives the inherited output handlers, wired up next, access to ipr.
                // It is cleared after the run and on the error paths.
                currentLogger = ipr;
                p.OutputDataReceived += new DataReceivedEventHandler(OutputDataReceived);
                p.ErrorDataReceived += new DataReceivedEventHandler(ErrorDataReceived);

                ipr.ProgressReport("Running UKFSST.exe.", count++, 5);
                try
                {
                    p.Start();
                    p.PriorityBoostEnabled = true;
                    // Asynchronous reads keep both redirected pipes drained, so the child cannot
                    // stall on a full output buffer.
                    p.BeginOutputReadLine();
                    p.BeginErrorReadLine();
                    // Polls every 50 ms while pumping UI messages, so the window stays responsive
                    // and a cancel request is noticed.
                    while (!p.HasExited)
                    {
                        System.Windows.Forms.Application.DoEvents();
                        System.Threading.Thread.Sleep(50);
                        if (ipr.CancelRequested())
                        {
                            // Cancelling kills the child and returns with param null, skipping
                            // Import.
                            p.Kill();
                            ipr.ProcessAborted();
                            param = null;
                            return;
                        }
                        if (!p.Responding)
                        {
                            System.Media.SystemSounds.Question.Play();
                        }
                    }
                }
                catch (InvalidOperationException ex)
                { //if iterations are small p is not actually alive at this point, no worries
                    if (!ex.Message.Contains("Process has exited"))
                    {//oops, this really is a problem
                        log.Error("Error occured when starting UKFSST.exe ", ex);
                        Error = "Error occured when starting UKFSST.exe " + Environment.NewLine + ex.Message;
                        currentLogger = null;
                        throw;
                    }
                }
                catch (Exception ex)
                {
                    log.Error("Error occured when starting UKFSST.exe ", ex);
                    Error = "Error occured when starting UKFSST.exe " + Environment.NewLine + ex.Message;
                    currentLogger = null;
                    throw;
                }
                //Import results
                currentLogger = null;
                ipr.ProgressReport("Importing results.", count, 5);
                // Import reads results relative to the current directory, which is still the
                // working folder.
                Import(inputFile, init, out param, ds);
                // Success needs parameters and no message from any step. A non-empty Error reports
                // failure even when parameters were read.
                if (param != null && Error == "")
                {
                    // Saved into the working folder, where Import loads it when no init is given.
                    param.SaveToXML("ukfsstParam.xml");
                    log.Info("UKFSST execution complete.");
                    ipr.OperationSuccess();
                }
                else if (Error == "")
                {
                    log.Error("UKFSST execution completed, but no results produced.");
                    ipr.ReportError("No results to import.");
                }
                else
                {
                    log.Error(Error);
                    ipr.ReportError(Error);
                    param = null;
                }
            }
            catch (Exception ex)
            {
                // Every exception ends here: Error gets a prefix, param is cleared and the
                // exception is rethrown to the caller.
                Error = "Error occured " + Error;
                log.Error(Error, ex);
                param = null;
                throw;
            }
        } // public void Execute()

        /// <summary>
        /// Builds the address as the fixed base + type + year + / + three-digit day of year + / +
        /// fileName. For example, SST_GHRSST_REMSS on 5 Feb 2008 gives the folder 2008/036/ and the
        /// file 20080205-AMSRE-REMSS-L2P_GRIDDED_25-amsre_20080205v5-v01.nc.gz.
        /// </summary>
        public static string ConvertGhrsstUrl(string type, DateTime date, string L4Version, out string fileName)
        {
            StringBuilder url = new StringBuilder();
            url.Append("ftp://podaac.jpl.nasa.gov/allData/ghrsst/data/");
            url.Append(type);
            url.Append(date.Year).Append('/');
            url.Append(date.DayOfYear.ToString("000")).Append('/');
            fileName = "";

            

            if (type.Equals(SST_GHRSST_REMSS))
            {
                StringBuilder file = new StringBuilder(date.ToString("yyyyMMdd-"));
                file.Append(SST_GHRSST_REMSS_DATA_SET_NAME);
                file.Append(date.ToString("yyyyMMdd")).Append("v5-v01");
                file.Append(".nc.gz");
                fileName = file.ToString();
            }
            else if (type.Equals(SST_GHRSST_REMSS_L4))
            {
                // L4Version must parse as a whole number, or Convert throws FormatException.
                // Values above 8 match no branch, so fileName stays empty and the URL ends with
                // the day folder.
                Int16 version = Convert.ToInt16(L4Version);
                if (version <= 3)
                {
                    StringBuilder file = new StringBuilder(date.ToString("yyyyMMdd-"));
                    file.Append(SST_GHRSST_REMSS_L4_DATA_SET_NAME_START);
                    // Appended exactly as typed: 2 gives fv02, while 02 would give fv002.
                    file.Append(L4Version);
                    file.Append(SST_GHRSST_REMSS_L4_DATA_SET_NAME_END);
                    file.Append(".nc.gz");
                    fileName = file.ToString();
                }
                else if (version == 4)
                {
                    StringBuilder file = new StringBuilder(date.ToString("yyyyMMdd-"));
                    file.Append(SST_GHRSST_REMSS_L4_DATA_SET_NAME_START);
                    file.Append("3");
                    file.Append(SST_GHRSST_REMSS_L4_DATA_SET_NAME_END2);
                    file.Append(".nc.gz");
                    fileName = file.ToString();
                }
                else if(version <= 7){
                    // Versions 5 to 7 name the file two days after date, while the folder still
                    // uses date's day of year. Version 6 on 1 Jan 2008 gives folder 2008/001/ and
                    // file 20080103-REMSS-L4HRfnd-GLOB-v01-fv02-mw_ir_OI.nc.gz.
                    DateTime nextDay = date.AddDays(2);
                    StringBuilder file = new StringBuilder(nextDay.ToString("yyyyMMdd-"));
                    file.Append(SST_GHRSST_REMSS_L4_DATA_SET_NAME_START);
                    file.Append((version-4).ToString("0"));
                    file.Append(SST_GHRSST_REMSS_L4_DATA_SET_NAME_END);
                    file.Append(".nc.gz");
                    fileName = file.ToString();
                }
                else if (version == 8)
                {
                    // Uses the same two-day shift as versions 5 to 7, with the fv03 real-time
                    // suffix.
                    StringBuilder file = new StringBuilder(date.AddDays(2).ToString("yyyyMMdd-"));
                    file.Append(SST_GHRSST_REMSS_L4_DATA_SET_NAME_START);
                    file.Append("3");
                    file.Append(SST_GHRSST_REMSS_L4_DATA_SET_NAME_END2);
                    file.Append(".nc.gz");
                    fileName = file.ToString();
                }

            }
            else
            {
                // Every other type is rejected, including the other source constants in this
                // class.
                throw new NotSupportedException("Type " + type + " is not yet supported.");
            }
            url.Append(fileName);
            return url.ToString();
        }

    }// class UKFSSTRunner
}
