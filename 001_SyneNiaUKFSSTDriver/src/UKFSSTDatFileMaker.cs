/*
 * Builds the text input (dat) file for a track-filter run from a table of dated positions and a
 * set of gridded sea-surface-temperature files. MakeInput first calls GetSSTData, which takes one
 * of three routes. It can reuse the grids left in the SST folder, unpack a saved SSTZIP package,
 * or download fresh data: one zipped package over HTTP (GetReynoldsData), or one NetCDF file per
 * distinct date, each turned into a latitude/longitude/temperature text grid (GetGHRSSTData and
 * ConvertNetcdfToSSTFile). MakeInput then writes the header, parameter flags, initial values,
 * dates, observations, and the list of SST files with their mid-dates. The SST folder, the NetCDF
 * cache folder and lastSSTfileUsed are static and shared across runs, and a URL record written by
 * SaveLastDownloaded lets CheckIfLastDownloaded skip a repeated HTTP download.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using System.Globalization;
using System.Net;
using log4net;
using log4net.Config;
using System.Text;
using SyneNia.NetCDFInterface;

namespace SyneNia.UKFSSTDriver {
    /// <summary>
    /// Holds no instance state: everything apart from the MakeInput override is static and passes
    /// data through parameters, the folders on disk and the static fields below.
    /// </summary>
    public class UKFSSTDatFileMaker : DatFileMaker {
        /// <summary>
        /// Static logger object.
        /// </summary>
        protected static readonly ILog log = LogManager.GetLogger(typeof(UKFSSTDatFileMaker));

        /// <summary>
        /// The path to where the SST Data will be downloaded.
        /// </summary>
        public static string SST_FOLDER_NAME = DatFileMaker.TEMP_FOLDER + "sstfiles\\";

        /// <summary>
        /// The path to where the NetCDF data will be temporarily stored.
        /// </summary>
        public static string NETCDF_FILES_TEMP_LOCATION = DatFileMaker.TEMP_FOLDER + "netcdfFiles\\";

        /// <summary>
        /// The last SST package file that was used or saved.
        /// </summary>
        public static string lastSSTfileUsed = "";

        ///<summary>This method calls other methods that gather the required data for the dat file.</summary>
        public override void MakeInput(Control parentWindow, IProgressReporter ipr, DataTable dt, string outputFile, KFilterParam paramBase, string sstURL, string fileNameSuggestion) {
            int progressInt = 0;

            // The cast throws InvalidCastException if the caller passes any other KFilterParam
            // type.
            UKFSSTParams param = (UKFSSTParams)paramBase;

            // before we start let's make sure we can delete the output files
            if (File.Exists(outputFile)) {
                // Deleting up front means a run that fails or stops early below leaves no stale
                // output from an earlier run in place.
                File.Delete(outputFile);
            }

            log.Info("Making sure files exist.");

            // The SST and NetCDF folders used later are subfolders of TEMP_FOLDER.
            if (!Directory.Exists(TEMP_FOLDER)) {
                Directory.CreateDirectory(TEMP_FOLDER);
            }

            ipr.ProgressReport("Getting SST files", progressInt++, 5);
            // AddLayer nests the progress reports made inside GetSSTData under this step;
            // RemoveLayer is called right after, whatever GetSSTData returned.
            ipr.AddLayer();
            // In its download branch GetSSTData removes rows with a missing latitude or longitude
            // from dt, so the row count and row numbers written below are taken after that
            // removal.
            IList<String> sstFileList = GetSSTData(parentWindow, ipr, dt, SST_FOLDER_NAME, sstURL, fileNameSuggestion);
            ipr.RemoveLayer();
            
            // The reporter's success state comes from the SST sub-steps; if they reported an error
            // or an abort, the run ends here with no output file.
            if (!ipr.EndedWithSuccess) {
                log.Error("Getting SST data was not successful.");
                return;
            }

            // Null is returned on a cancelled dialog, a missing package or a download with no
            // data, and both null and an empty list stop the run before anything is written.
            if (sstFileList == null || sstFileList.Count == 0) {
                ipr.ReportError("Getting SST data was not successful, SST file list is empty.");
                return;
            }

            ipr.ProgressReport("Writing file.", progressInt, 5);

            // write the dat file
            using (StreamWriter sw = new StreamWriter(outputFile)) {
				// Each section below is a '#' label line followed by its values on indented lines,
				// and all line ends are written as '\n' whatever the platform.
				sw.Write("#Auto generated data file from KCLInterface");
				sw.Write("\n#");
				sw.Write(DateTime.Now.ToString("ddd MMM dd HH:mm:ss yyyy"));

                sw.Write("\n# Number of data points\n  ");
                // Counts every row in dt, including rows whose Longitude, Latitude or SST cells
                // are DBNull; such cells are only skipped in the observation list.
                sw.Write(dt.Rows.Count);
                sw.Write("\n#");


                sw.Write("\n# 1 if first point is true release position; 0 otherwise\n  ");
                sw.Write(param.FixFirst ? "1" : "0");
                sw.Write("\n#");

                sw.Write("\n# 1 if last point is true recapture position; 0 otherwise\n  ");
                sw.Write(param.FixLast ? "1" : "0");
                sw.Write("\n#");

                // values params
                sw.Write("\n# active parameters\n# u\tv\tD\tbx\tby\tbsst\tsx\tsy\tssst\ta0\tb0\n");
                sw.Write(" ");
                // Twelve 0/1 flags are written on one tab-separated line, in the order U, V, D,
                // BX, BY, BSST, SX, SY, SSST, A0, B0 and finally R.
                sw.Write(param.UActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.VActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.DActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.BXActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.BYActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.BSSTActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.SXActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.SYActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.SSSTActive ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.A0Active ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.B0Active ? 1 : 0);
                sw.Write("\t");
                sw.Write(param.RActive ? 1 : 0);

                // The en-us culture combined with the round-trip "R" format always gives '.' as
                // the decimal separator and enough digits to read each double back exactly,
                // whatever the culture of the machine.
                CultureInfo ci = new CultureInfo("en-us");

                sw.Write("\n#");
                sw.Write("\n# initial values\n# u\tv\tD\tbx\tby\tbsst\tsx\tsy\tssst\ta0\tb0\n");
                sw.Write(" ");
                sw.Write(param.U.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.V.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.D.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.BX.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.BY.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.BSST.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.SX.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.SY.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.SSST.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.A0.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.B0.ToString("R", ci));
                sw.Write("\t");
                sw.Write(param.R.ToString("R", ci));

                sw.Write("\n#");
                sw.Write("\n# latitude errors\n# Variance structure 0=uniform 1=solstice\n  ");
                // Any VarFlag other than KFilterParam.UNIFORM is written as 1.
                sw.Write(param.VarFlag == KFilterParam.UNIFORM ? "0" : "1");

                sw.Write("\n#");
                sw.Write("\n# Positions\n# year\tmonth\tday");
                // positions

                DateTime compiledDate;

                // One line per row with the year, month and day of CompiledDate, dropping the time
                // of day. A table without that column throws on its first row, after the header
                // has already been written; an empty table writes no lines.
                foreach (DataRow dr in dt.Rows) {
                    if (dr.Table.Columns.Contains("CompiledDate")) {
                        // The direct cast needs a non-null DateTime in every row.
                        compiledDate = (DateTime)dr["CompiledDate"];

                        sw.Write("\n  ");
                        sw.Write(compiledDate.Year);
                        sw.Write("\t");
                        sw.Write(compiledDate.Month);
                        sw.Write("\t");
                        sw.Write(compiledDate.Day);
                    } else {
                        log.Error("Row does not have date data.");
                        throw new InvalidDataException("Row does not have date data: " + dr.ItemArray);
                    }
                }
                // The observation count has to come before the observation lines, so the lines are
                // collected in a StringBuilder first and written only after counting.
                sw.Write("\n\n#nobs\n ");

                    // process sst file arg
                StringBuilder dataString = new StringBuilder();
                int count = 0;
                // Each row gives up to three observation lines: the value, a type code (1
                // longitude, 2 latitude, 3 SST), the fixed flag, and the 1-based row number.
                // Example: two rows with FixFirst set and the second row missing SST give five
                // lines, the three for row 1 flagged 1, and a count of 5.
                for (int i = 0; i < dt.Rows.Count; i++) {
                    int fix = 0;

                    // Only the first row can take FixFirst and only the last row FixLast; with a
                    // single row, either setting marks it fixed.
                    if (i == 0 && param.FixFirst) {
                        fix = 1;
                    } else if (i == dt.Rows.Count - 1 && param.FixLast) {
                        fix = 1;
                    } 

                    object cell = dt.Rows[i]["Longitude"];
                    // A DBNull cell is left out entirely rather than written as a placeholder,
                    // while the row's other cells are still written and counted.
                    if (!cell.GetType().Equals(typeof(DBNull))) {
                        double value = Convert.ToDouble(cell);

                        dataString.Append("\n  ");
                        dataString.Append(value.ToString("R", ci));
                        dataString.Append("\t\t1\t\t");
                        dataString.Append(fix); // last 0 or 1 to determine if fixed location
                        dataString.Append("\t\t");
                        dataString.Append(i + 1);

                        count++;
                    }

                    cell = dt.Rows[i]["Latitude"];
                    if (!cell.GetType().Equals(typeof(DBNull))) {
                        double value = Convert.ToDouble(cell);

                        dataString.Append("\n  ");
                        dataString.Append(value.ToString("R", ci));
                        dataString.Append("\t\t2\t\t");
                        dataString.Append(fix); // last 0 or 1 to determine if fixed location
                        dataString.Append("\t\t");
                        dataString.Append(i + 1);

                        count++;
                    }

                    cell = dt.Rows[i]["SST"];
                    if (!cell.GetType().Equals(typeof(DBNull))) {
                        double value = Convert.ToDouble(cell);

                        dataString.Append("\n  ");
                        dataString.Append(value.ToString("R", ci));
                        dataString.Append("\t\t3\t\t");
                        dataString.Append(fix); // last 0 or 1 to determine if fixed location
                        dataString.Append("\t\t");
                        dataString.Append(i + 1);

                        count++;
                    }
                }

                sw.Write(count);
                sw.Write(dataString.ToString());

                

                /*
         * 
         * Build the #sstnames list
         * 
         */
                sw.Write("\n\n");

                sw.Write("#Number of sst data files\n ");
                // The count is followed by one file per line, in the same order that the mid-date
                // loop below walks.
                sw.Write(sstFileList.Count);

                sw.Write("\n#List of file names");

                foreach (String sstFile in sstFileList) {
                    sw.Write("\n");
                    
                    // convert to the oldfashion ugly dos file path because
                    // overlord doesn't like long file paths with spaces
                    StringBuilder shortFileName = new StringBuilder(255);
                    GetShortPathName(sstFile, shortFileName, shortFileName.Capacity);

                    sw.Write(shortFileName.ToString());
                }


                /*
                 * 
                 * Build the #sstdates list
                 * 
                 * this assumes the file name has a date of the
                 * form YYYYDDD_YYYYDDD
                 * 
                 * first YYYYDDD is the start date, the SECOND YYYYDDD is 
                 * the end date
                 * 
                 * YYYY is the year in 4 digits with no seperator
                 * DDD is the julian day of the year in 3 digits (e.g. 027 
                 *  for the 27th day of the year)
                 * 
                 * we use the middle date between the start date and the
                 * end date
                 * 
                 * we round up to the next day if our middle date comes after 
                 * mid day 
                 * 
                 */

                sw.Write("\n#Corresponding mid-dates (rounded upwards)");

                // Needs "\RS20" or "\AG20" directly before the YYYYDDD_YYYYDDD part of each path.
                // The index points at the backslash, so the first year starts 3 characters later,
                // its day 7 later, and the second year 11 later, after the underscore at index+10.
                // Grids written by ConvertNetcdfToSSTFile follow this layout.
                foreach (String sstFile in sstFileList) {
                    // look for the AG20 or the RS20
                    int index = sstFile.IndexOf("\\RS20");

                    // if RS not found look for AG
                    if (index == -1) {
                        index = sstFile.IndexOf("\\AG20");
                    }

                    // assuming data is in for YYYYDDD get that and the middle 4 for year
                    string yearStr = sstFile.Substring(index+3, 4);
                    string jDayStr = sstFile.Substring(index+7, 3);

                    string yearEnd = sstFile.Substring(index + 11, 4);
                    string jDayEnd = sstFile.Substring(index + 15, 3);

                    // Each year is parsed on its own, so a range crossing a new year, such as
                    // 2003360_2004002, still gives correct start and end dates.
                    int year = Int32.Parse(yearStr);
                    int yearE = Int32.Parse(yearEnd);
                    int jDay = Int32.Parse(jDayStr);
                    int jDayE = Int32.Parse(jDayEnd);

                    // parse out the date start
                    DateTime firstDate = new DateTime(year, 1, 1);

                    // then advance by the number of days
                    firstDate = firstDate.AddDays(jDay - 1);

                    // Day 001 maps to 1 January, hence the jDay - 1 offset applied to the first
                    // day of the year.
                    DateTime secondDate = new DateTime(yearE, 1, 1);

                    // then advance by the number of days
                    secondDate = secondDate.AddDays(jDayE - 1);

                    // find the difference between the two datas
                    TimeSpan diff = secondDate - firstDate;

                    DateTime date;
                    // Example: RS2004001_2004008 gives 1 Jan and 8 Jan, 168 hours apart; half of
                    // that is 84 hours, so the mid-date is 4 Jan 12:00, which the noon rule below
                    // moves to 5 Jan. A single-day file stays at midnight and keeps its own date.
                    if (firstDate.Equals(secondDate)) {
                        date = firstDate;
                    } else {
                        date = firstDate.AddHours(diff.TotalHours / 2d);
                    }
                    
                   
                    // We move the date forward if it comes after 12 pm because
                    // there is information about the middle of the day in the sst
                    // data
                    if (date.TimeOfDay >= new TimeSpan(12, 0, 0)) {
                        date = date.AddDays(1);
                    }

                    // Each mid-date is written as year, month and day separated by spaces, one
                    // line per SST file, so the n-th date belongs to the n-th file listed above.
                    sw.Write("\n");
                    sw.Write(date.Year);
                    sw.Write(" ");
                    sw.Write(date.Month);
                    sw.Write(" ");
                    sw.Write(date.Day);
                }

                sw.Flush();
                sw.Close();
            }

            // Success is reported only once the whole file has been written and closed.
            ipr.OperationSuccess();
        } // end MakeInput()

        /// <summary>
        /// Gets the sst data for the program.
        /// </summary>
        /// <param name="dataTable">the filtered table data</param>
        /// <returns>the location of the sst data downloaded.</returns>
        private static IList<String> GetSSTData(Control parent, IProgressReporter ipr, DataTable dataTable, string outputDir,
                string sstURL, string fileNameSuggestion) {
            // Returns null on a cancelled dialog, a missing package or a download that found no
            // data; otherwise it returns the grid paths that MakeInput lists in the dat file.
            IList<String> outputList = null;

            // "last SST" reuses the grids (RS20... and AG20... files) the previous run left in
            // outputDir, in name order; the download and its URL record stay out of the list.
            if (sstURL.Equals("last SST")) {
                List<String> grids = new List<String>();
                foreach (string filePath in Directory.GetFiles(outputDir)) {
                    string name = Path.GetFileName(filePath);
                    if (name.StartsWith("RS20") || name.StartsWith("AG20")) {
                        grids.Add(outputDir + name);
                    }
                }
                // Ordinal sorting puts every AG20 name before every RS20 name, and within a prefix
                // orders files by start date, since the fixed-width YYYYDDD digits sort the same
                // way as the dates.
                grids.Sort(StringComparer.Ordinal);
                outputList = grids;
            } else if (sstURL.Equals("from file")) {
                // they have selected an existing file containintng all the SST files

                log.Info("Getting previously saved SST data");

                // The folder is emptied before unzipping so that grids from an earlier run cannot
                // mix with the package's contents.
                DirectoryInfo directoryInfo = new DirectoryInfo(outputDir);
                if (directoryInfo.Exists) {
                    directoryInfo.Delete(true);
                }

                directoryInfo.Create();

                OpenFileDialog ofd = new OpenFileDialog();
                ofd.Filter = "SST Files Package (*.SSTZIP)|*.SSTZIP";

                // Once a package has been remembered, it is reopened without asking; the dialog
                // appears only when no package is remembered yet.
                if (lastSSTfileUsed != "") {
                    ofd.FileName = lastSSTfileUsed;
                } else {
                    ofd.FileName = fileNameSuggestion + ".SSTZIP";


                    DialogResult resultOFD = DialogResult.Cancel;
                    // Invoke runs the dialog on the thread that owns parent and blocks until it
                    // closes, so resultOFD holds the user's choice when the next line reads it.
                    parent.Invoke(new MethodInvoker(
                                delegate {
                                    resultOFD =
                                        ofd.ShowDialog(parent);
                                }));

                    // Only Cancel counts as a refusal; any other dialog result goes on to unzip
                    // the selected name.
                    if (resultOFD.Equals(DialogResult.Cancel)) {
                        log.Error("Selection of SSTZIP file canceled, cannot continue.");
                        ipr.ReportError("Selection of SSTZIP file canceled, cannot continue.");
                        lastSSTfileUsed = "";
                        return null;
                    }
                }

                try {
                    // The list UnZipFiles returns for the package becomes the SST file list as it
                    // stands; a missing package comes back as FileNotFoundException, handled
                    // below.
                    outputList = UnZipFiles(ofd.FileName, outputDir, false);
                    lastSSTfileUsed = ofd.FileName;
                } catch (FileNotFoundException e) {
                    log.Error("Could not find SSTZIP file, it appears not to exist.", e);
                    ipr.ReportError("Could not find SSTZIP file, it appears not to exist.");
                    lastSSTfileUsed = "";
                    return null;
                }
            } else {

                log.Debug("Find minimum and maximum lat and long.");

                // find the min and max lat and long
                double maxLat = double.MinValue;
                double maxLong = double.MinValue;
                double minLat = double.MaxValue;
                double minLong = double.MaxValue;

                // Rows are collected first and removed after the loop, because removing rows from
                // the DataRowCollection while enumerating it would end the enumeration with an
                // exception.
                IList<DataRow> rowsToRemove = new List<DataRow>();
                // iterate through the data points
                foreach (DataRow dr in dataTable.Rows) {
                    object latObj = dr["Latitude"];
                    object longObj = dr["Longitude"];

                    if (!latObj.GetType().Equals(typeof(DBNull)) && !longObj.GetType().Equals(typeof(DBNull))) {

                        double lat = Convert.ToDouble(latObj);
                        double lon = Convert.ToDouble(longObj);

                        if (lat < minLat) {
                            minLat = lat;
                        }

                        if (lat > maxLat) {
                            maxLat = lat;
                        }

                        if (lon < minLong) {
                            minLong = lon;
                        }

                        if (lon > maxLong) {
                            maxLong = lon;
                        }
                    } else {
                        log.Debug("Null row found.");
                        rowsToRemove.Add(dr);
                    }
                }

                foreach (DataRow removedRow in rowsToRemove) {
                    // This changes the caller's table, so MakeInput later counts and numbers rows
                    // without these entries.
                    dataTable.Rows.Remove(removedRow);
                }

                // expand the min and max latitudes and longitudes so that
                // we have a bounding box to download sst data for
                minLong -= 5;
                maxLong += 5;

                minLat -= 15;
                minLat = Math.Max(minLat, -90.0);

                maxLat += 15;
                maxLat = Math.Min(maxLat, 90.0);

                DateTime minDate;
                DateTime maxDate;

                if (dataTable.Columns.Contains("CompiledDate")) {
                    // DateTime, not nullable
                    minDate = (DateTime)dataTable.Rows[0]["CompiledDate"];
                    maxDate = (DateTime)dataTable.Rows[dataTable.Rows.Count - 1]["CompiledDate"];
                } else {
                    throw new InvalidDataException("Input file does not seem to contain date information.");
                }

                // The range is padded by 10 days on each side, then the end is capped at this
                // moment yesterday, because the latest day's data is not requested.
                minDate = minDate.AddDays(-10);
                maxDate = maxDate.AddDays(10);

                // if date is after today, get sst data just up to yesterday
                if (maxDate > DateTime.Now.AddDays(-1)) {
                    maxDate = DateTime.Now.AddDays(-1);
                }

                // check if the url has http in it, if it does we download
                // a packaged set of SST files over http
                if (sstURL.ToLower().Contains("http")) {
                    GetReynoldsData(ipr, sstURL, outputDir, minDate, maxDate, minLat, maxLat, minLong, maxLong, out outputList);
                } else {
                    GetGHRSSTData(ipr, sstURL, outputDir, minDate, maxDate, minLat, maxLat, minLong, maxLong, 
                        dataTable, out outputList);
                }

                if (ipr.EndedWithSuccess && outputList != null && outputList.Count > 0) {
                    // The offer to save is made only after a successful download that produced at
                    // least one file.
                    if (ipr.MessageUser("Would you like to save this SST file package for later use?", "Save for later?",
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            == DialogResult.Yes) {
                        SaveFileDialog sfd = new SaveFileDialog();
                        sfd.Filter = "SST Files Package (*.SSTZIP)|*.SSTZIP";
                        sfd.RestoreDirectory = true;
                        sfd.FileName = fileNameSuggestion + ".SSTZIP";

                        DialogResult resultSFD = DialogResult.Cancel;
                        parent.Invoke(new MethodInvoker(
                                    delegate {
                                        resultSFD =
                                            sfd.ShowDialog(parent);
                                    }));

                        if (resultSFD.Equals(DialogResult.OK)) {

                            // ZipFiles packs exactly the returned paths, so a later "from file"
                            // run can unzip the same grids into the SST folder, and its path is
                            // remembered for reuse.
                            ZipFiles(outputList, sfd.FileName);
                            lastSSTfileUsed = sfd.FileName;
                        }
                    }
                } else if (ipr.EndedWithSuccess && outputList != null && outputList.Count == 0) {
                    // Success with an empty list means no grid had any valid value for the box,
                    // which is reported as an error and returned as null.
                    ipr.ReportError("No SST data available for this location. Please try a different SST source.");
                    return null;
                }
            }

            return outputList;
        }

        /// <summary>
        /// Downloads one zipped package of SST text files for the box and date range, unzips it
        /// into outputDir and strips lines containing NaN, with files receiving the unzipped paths.
        /// All of this is skipped when the URL record in outputDir matches the new URL; a download
        /// or unzip error reports the error and returns before OperationSuccess.
        /// </summary>
        private static void GetReynoldsData(IProgressReporter ipr, String sstURL, String outputDir,
             DateTime minDate, DateTime maxDate, double minLat, double maxLat, double minLong, double maxLong,
             out IList<String> files) {
            // construct url
            String sstWebsite = GetReynoldsSSTURL(minDate, maxDate, minLat, maxLat, minLong, maxLong, sstURL);

            // only download a new sst file if the last one is different
            bool isLastDownLoaded = CheckIfLastDownloaded(sstWebsite, outputDir, out files);
            // On a match, files already holds the paths read from the record and no network access
            // happens.
            if (!isLastDownLoaded) {
                // Wiping the folder also removes the old URL record, so a download that fails
                // partway cannot later be mistaken for a cached one.
                DirectoryInfo directoryInfo = new DirectoryInfo(outputDir);
                if (directoryInfo.Exists) {
                    directoryInfo.Delete(true);
                }

                directoryInfo.Create();

                // The package itself is saved inside outputDir, next to the files it unpacks.
                String fileLocation = outputDir + "sstdownload.SSTZIP";

                ipr.ProgressReport("Downloading SST data from " + sstWebsite + " to " + fileLocation, 0, 1);

                try {
                    System.IO.Directory.CreateDirectory(outputDir);
                    WebClient client = new WebClient();

                    client.DownloadFile(sstWebsite, fileLocation);
                } catch (WebException e) {
                    log.Error("Error occured when downloading sst data", e);

                    ipr.ReportError("Error downloading SST data, either file does not exist or an internet connection error has occured.");
                    return;
                }

                // unzip directory
                ipr.ProgressReport("Unzipping files", 0, 1);

                try {
                    files = UnZipFiles(fileLocation, outputDir, false);
                } catch (FileNotFoundException e) {
                    log.Error("SST file downloaded does not exists - this should not happen.", e);
                    ipr.ReportError("Error in downloaded SST file.");
                    return;
                }

                int count = 0;
                int totalFiles = files.Count;

                int badLineCount = 0;

                // Each file is rewritten through a temporary file, with progress reported per file
                // against the total file count.
                foreach (String sstFile in files) {
                    ipr.ProgressReport("Purging invalid lines from SST files", count++, totalFiles);

                    // purge the bad not-a-number lines
                    using (StreamReader sr = new StreamReader(sstFile)) {
                        using (StreamWriter sw = new StreamWriter(outputDir + "\\tempdata.sst")) {
                            while (sr.Peek() > -1) {
                                String str = sr.ReadLine();
                                // The match ignores case and looks anywhere in the line, so any
                                // line containing the letters "nan" is dropped, not only numeric
                                // NaN values.
                                if (!str.ToLower().Contains("nan")) {
                                    // If not NaN, write the line to the
                                    // temporary file
                                    sw.WriteLine(str);
                                } else {
                                    badLineCount++;
                                }
                            }

                            sw.Flush();
                            sw.Close();
                        }

                        // replace contents of original file with temp file
                        sr.Close();
                        File.Delete(sstFile);
                        File.Move(outputDir + "\\tempdata.sst", sstFile);
                    }
                }
                log.Info(badLineCount + " lines with not-a-number found.");

                // The record is written only after a full download and purge, listing the final
                // paths, so the next identical request can reuse them.
                SaveLastDownloaded(files, outputDir, sstWebsite);
            }

            // Reached both when the cached files are reused and after a fresh download.
            ipr.OperationSuccess();
        }

        /// <summary>
        /// Gets the url for downloading the reynolds data to the local directory.
        /// </summary>
        /// <param name="minDate">the earliest date</param>
        /// <param name="maxDate">the latest date</param>
        /// <param name="minLat">the most southern latitude</param>
        /// <param name="maxLat">the most northern latitude</param>
        /// <param name="minLong">the most western longitude</param>
        /// <param name="maxLong">the most eastern longitude</param>
        /// <returns>the url for downloading the reynolds data to the local directory.</returns>
        private static String GetReynoldsSSTURL(DateTime minDate, DateTime maxDate,
                double minLat, double maxLat, double minLong, double maxLong, String sstURL) {
            // Example: longitude -75 to -55, latitude 15 to 55, and dates 5 Jan 2004 to 1 Mar 2004
            // append ?lon1=-75&lon2=-55&lat1=15&lat2=55&year1=2004&day1=4&year2=2004&day2=60. Days
            // are zero-based day-of-year values, and numbers use the invariant culture so decimals
            // use '.'.
            StringBuilder sb = new StringBuilder(sstURL);
            sb.Append("?lon1=").Append(minLong.ToString(CultureInfo.InvariantCulture)).Append("&lon2=").Append(maxLong.ToString(CultureInfo.InvariantCulture));
            sb.Append("&lat1=").Append(minLat.ToString(CultureInfo.InvariantCulture)).Append("&lat2=").Append(maxLat.ToString(CultureInfo.InvariantCulture));
            sb.Append("&year1=").Append(minDate.Year).Append("&day1=")
                .Append(minDate.DayOfYear - 1);
            sb.Append("&year2=").Append(maxDate.Year).Append("&day2=")
                .Append(maxDate.DayOfYear - 1);

            return sb.ToString();
        }

        /// <summary>
        /// Gets the GHRSST SST Data.
        /// </summary>
        private static void GetGHRSSTData(IProgressReporter ipr, String sstURL, String outputDir,
             DateTime minDate, DateTime maxDate, double minLat, double maxLat, double minLong, double maxLong,
             DataTable dataTable, out IList<String> files) {
            // delete any excess sst files
            DirectoryInfo directoryInfo = new DirectoryInfo(outputDir);

            if (directoryInfo.Exists) {
                directoryInfo.Delete(true);
            }

            directoryInfo.Create();

            // download each sst file
            WebClient client = new WebClient();

            files = new List<String>();

            ipr.ProgressReport("Downloading SST data", 0, 1);

            // The number of days in the padded range, used only as the progress total.
            int dateCount = Convert.ToInt32(Math.Ceiling((maxDate - minDate).TotalDays));
            int counter = 0;

            // Rows are visited in table order, and a file is fetched only when a row's date
            // differs from the previous fetched date. Consecutive rows on the same day therefore
            // share one download, and days without rows are never fetched.
            DateTime dateTimeToCheck = minDate;

            foreach (DataRow row in dataTable.Rows) {

                if (row.Table.Columns.Contains("CompiledDate")) {
                    // we know it is datetime because it is not nullable
                    DateTime compiledDate = (DateTime)row["CompiledDate"];
                    compiledDate = compiledDate.Date;

                    // if it's not a different date, go on
                    if (compiledDate == dateTimeToCheck) {
                        continue;
                    }

                    dateTimeToCheck = compiledDate;

                    // Cancellation is checked once per distinct date; an abort leaves files null.
                    if (ipr.CancelRequested()) {
                        files = null;
                        ipr.ProcessAborted();
                        return;
                    }

                    ipr.ProgressReport("Downloading SST file for date " + dateTimeToCheck, counter, dateCount);
                    // 1 day composite - a lot more files but easiser to deal with NaNs
                    int periodInt = 1;

                    string outFileName;
                    // ConvertGhrsstUrl returns the download URL and gives, through outFileName,
                    // the name under which the file is kept in the cache folder.
                    string urlStr = UKFSSTRunner.ConvertGhrsstUrl(sstURL, dateTimeToCheck, periodInt.ToString("0"), out outFileName);

                    // where to save the downloaded file
                    if (!System.IO.Directory.Exists(UKFSSTDatFileMaker.NETCDF_FILES_TEMP_LOCATION)) {
                        System.IO.Directory.CreateDirectory(UKFSSTDatFileMaker.NETCDF_FILES_TEMP_LOCATION);
                    }

                    String localNetcdfFilePath = UKFSSTDatFileMaker.NETCDF_FILES_TEMP_LOCATION + outFileName;

                    // if the file doesn't exist, download it
                    if (!System.IO.File.Exists(localNetcdfFilePath)) {
                        log.Debug("Downloading URL " + urlStr + " to file name " + outFileName);

                        // Ends with break once a download completes or is given up. For the
                        // "L4/GLOB/REMSS/mw_ir_OI/" source only, a failure builds a new URL with
                        // the next longer period and tries again, up to a period of 8.
                        while (true) {
                            try {
                                client.DownloadFile(urlStr, localNetcdfFilePath);

                                // aparently this condition can occur when
                                // a forbidden message is received
                                if (!System.IO.File.Exists(localNetcdfFilePath)) {
                                    if ((sstURL == "L4/GLOB/REMSS/mw_ir_OI/") && (periodInt < 8)) {
                                        // try a longer period
                                        ++periodInt;
                                        string outFileName2;
                                        urlStr = UKFSSTRunner.ConvertGhrsstUrl(sstURL, dateTimeToCheck, periodInt.ToString("0"), out outFileName2);
                                        continue;
                                    } else {
                                        log.Warn("The downloaded file does not exist, SST data may not be available for " + dateTimeToCheck.ToLongDateString());
                                        ipr.ProgressReport("No SST file is available for date " + dateTimeToCheck, counter, dateCount);
                                        // An empty path marks this date as skipped in the step
                                        // below.
                                        localNetcdfFilePath = "";
                                    }
                                }

                                break;
                            } catch (WebException e) {

                                if ((sstURL == "L4/GLOB/REMSS/mw_ir_OI/") && (periodInt < 8)) {
                                    // try a longer period
                                    ++periodInt;
                                    string outFileName2;
                                    urlStr = UKFSSTRunner.ConvertGhrsstUrl(sstURL, dateTimeToCheck, periodInt.ToString("0"), out outFileName2);
                                    continue;
                                } else {
                                    log.Info("Error downloading, SST data may not exist for " + dateTimeToCheck.ToLongDateString(), e);
                                    ipr.ProgressReport("No SST file is available for date " + dateTimeToCheck, counter, dateCount);
                                    localNetcdfFilePath = "";
                                    break;
                                }
                            }
                        }
                    } else {
                        log.Info("URL " + urlStr + "already downloaded to file name " + outFileName);
                    }

                    // skip if we didn't get this file for some reason
                    if (!String.IsNullOrEmpty(localNetcdfFilePath)) {

                        // aparently it is possible that there is no error
                        // downloading the file but that the file size
                        // is zero,
                        System.IO.FileInfo file = new System.IO.FileInfo(localNetcdfFilePath);
                        // A zero-length file is skipped but stays in the cache folder, so later
                        // runs find it there and skip the date again without downloading it.
                        long size = file.Length;
                        if (size == 0) {
                            log.Info("File size is 0, SST Data may not exist for this " + dateTimeToCheck.ToLongDateString());
                        } else {


                            try {
                                ipr.ProgressReport("Interpreting downloaded NetCDF file", counter, dateCount);
                                log.Info("Interpreting NetCDF file " + localNetcdfFilePath);
                                // Conversion adds a grid to files only when it has at least one
                                // valid value. Any exception is logged and the date skipped, so
                                // files can end up empty, which GetSSTData reports as no data
                                // available.
                                ConvertNetcdfToSSTFile(localNetcdfFilePath, outputDir,
                                    minLat, maxLat, minLong, maxLong, files);
                            } catch (InvalidDataException e) {
                                log.Error("Error in downloaded NetCDF SST data for " + dateTimeToCheck.ToLongDateString(), e);
                            } catch (Exception e) {
                                log.Error("Error in downloaded NetCDF SST data for " + dateTimeToCheck.ToLongDateString(), e);
                            }
                        }
                    }

                    // Counts processed distinct dates, for progress only.
                    ++counter;
                } else {
                    log.Error("Row does not have date data.");
                    throw new InvalidDataException("Row does not have date data: " + row.ItemArray);
                }
            }
        }

        /// <summary>
        /// Decompresses one gzip NetCDF file, reads the SST grid and its lat/lon axes, cuts out the
        /// box, and writes an RSyyyyddd_yyyyddd_sst.xyz text grid into outputDir with rows of
        /// latitude, longitude (0 to 360) and Celsius. Its path is added to files only if it has a
        /// value; a missing variable or attribute throws InvalidDataException.
        /// </summary>
        private static void ConvertNetcdfToSSTFile(String gZipFile,
            String outputDir,
            double minLat, double maxLat, double minLong, double maxLong,
            ICollection<String> files) {

            log.Debug("Decompressing gzip file");

            // The decompressed copy is deleted at the end of this method, while the downloaded
            // gzip stays in the cache folder.
            string netCdfFile = UnGZipFile(gZipFile, UKFSSTDatFileMaker.NETCDF_FILES_TEMP_LOCATION, false);

            log.Debug("Decoding netcdf file " + netCdfFile);

            NetCDFReader reader = new NetCDFReader(netCdfFile);
            reader.ImportFile();

            // UKMO-L4LRfnd-GLOB-v01-fv01-OSTIA.nc files have this one but analyzed sst does not
            NetCDFVar sstVar = reader.GetVariable("sea_surface_temperature");
            if (sstVar == null) {
                sstVar = reader.GetVariable("analysed_sst");
                if (sstVar == null) {
                    throw new InvalidDataException("Error in downloaded SST files, sea surface temperture variable should not be null");
                }
            }
            NetCDFVar latVar = reader.GetVariable("lat");
            if (latVar == null) {
                throw new InvalidDataException("Error in downloaded SST files, latitude variable should not be null");
            }

            NetCDFVar lonVar = reader.GetVariable("lon");
            if (lonVar == null) {
                throw new InvalidDataException("Error in downloaded SST files, longitude variable should not be null");
            }

            Array attribute = reader.GetAttribute("southernmost_latitude");
            if (attribute == null) {
                throw new InvalidDataException("Error in downloaded SST files, sourthernmost_latitude attribute should not be null");
            }
            float southernmostLatitude = (float)attribute.GetValue(0);

            attribute = reader.GetAttribute("easternmost_longitude");
            if (attribute == null) {
                throw new InvalidDataException("Error in downloaded SST files, easternmost_longitude attribute should not be null");
            }
            float easternmostLongitude = (float)attribute.GetValue(0);

            attribute = reader.GetAttribute("spatial_resolution");
            if (attribute == null) {
                throw new InvalidDataException("Error in downloaded SST files, spatial_resolution attribute should not be null");
            }
            String spatialStr = new String((char[])attribute);
            // The number is taken from the text before the first space of this character
            // attribute, so the attribute must contain a space.
            float spatialResolution = Convert.ToSingle(spatialStr.Substring(0, spatialStr.IndexOf(" ")), CultureInfo.InvariantCulture);

            attribute = reader.GetAttribute("start_date");
            if (attribute == null) {
                throw new InvalidDataException("Error in downloaded SST files, start_date attribute should not be null");
            }
            String startStr = new String((char[])attribute);
            // Both dates must be exactly yyyy-MM-dd, or ParseExact throws FormatException, which
            // the caller's general catch logs before skipping the date.
            DateTime startDate = DateTime.ParseExact(startStr, "yyyy-MM-dd", CultureInfo.InvariantCulture);

            attribute = reader.GetAttribute("stop_date");
            if (attribute == null) {
                throw new InvalidDataException("Error in downloaded SST files, stop_date attribute should not be null");
            }
            startStr = new String((char[])attribute);
            DateTime stopDate = DateTime.ParseExact(startStr, "yyyy-MM-dd", CultureInfo.InvariantCulture);

            attribute = sstVar.GetAttribute("_FillValue");
            if (attribute == null) {
                throw new InvalidDataException("Error in downloaded SST files, _FillValue attribute should not be null");
            }
            // These unboxing casts need the attributes to be stored as exactly short and float;
            // another stored type throws InvalidCastException.
            short fillValue = (short)attribute.GetValue(0);

            attribute = sstVar.GetAttribute("add_offset");
            if (attribute == null) {
                throw new InvalidDataException("Error in downloaded SST files, add_offset attribute should not be null");
            }
            float addOffest = (float)attribute.GetValue(0);

            attribute = sstVar.GetAttribute("scale_factor");
            if (attribute == null) {
                throw new InvalidDataException("Error in downloaded SST files, scale_factor attribute should not be null");
            }
            float scaleFactor = (float)attribute.GetValue(0);


            // bring the longitudes within the range [-180, 180] if necessary
            double minLongActual = minLong;
            double maxLongActual = maxLong;
            if (minLongActual > 180.0) {
                minLongActual -= 360.0;
            }
            if (minLongActual < -180.0) {
                minLongActual += 360.0;
            }
            if (maxLongActual > 180.0) {
                maxLongActual -= 360.0;
            }
            if (maxLongActual < -180.0) {
                maxLongActual += 360.0;
            }

            // reduce data to area of interest
            float[] latAll = (float[])latVar.GetData();
            float[] lonAll = (float[])lonVar.GetData();
            // Requires an ascending latitude axis. The search stops at the first latitude at or
            // above minLat and then steps back one, so the cut starts at the last grid latitude
            // below minLat; if the second entry is already at or above minLat, the cut starts at
            // index 0.
            int latMinIndex = 0;
            do {
                latMinIndex++;
            } while (latAll[latMinIndex] < minLat);
            latMinIndex--;
            // Stops at the first latitude at or above maxLat, or at the last index. Example on
            // axis 0, 1, 2, …: box 2.5 to 4.5 gives indices 2 to 5.
            int latMaxIndex = latMinIndex;
            do {
                latMaxIndex++;
                if (latMaxIndex == latAll.Length) {
                    latMaxIndex--;
                    break;
                }
            } while (latAll[latMaxIndex] < maxLat);

            int lonMinIndex = 0;
            do {
                lonMinIndex++;
            } while (lonAll[lonMinIndex] < minLongActual);
            lonMinIndex--;
            // Searched from index 0 rather than from lonMinIndex, so when the box crosses 180 the
            // maximum index ends up below the minimum index.
            int lonMaxIndex = 0;
            do {
                lonMaxIndex++;
                if (lonMaxIndex == lonAll.Length) {
                    lonMaxIndex--;
                    break;
                }
            } while (lonAll[lonMaxIndex] < maxLongActual);

            float[] latArr = new float[latMaxIndex - latMinIndex + 1];
            Array.Copy(latAll, latMinIndex, latArr, 0, latArr.Length);

            float[] lonArr;
            if (lonMaxIndex >= lonMinIndex) {
                lonArr = new float[lonMaxIndex - lonMinIndex + 1];
                Array.Copy(lonAll, lonMinIndex, lonArr, 0, lonArr.Length);
            } else {
                lonArr = new float[lonAll.Length+1 - lonMinIndex + lonMaxIndex];
                Array.Copy(lonAll, lonMinIndex, lonArr, 0, lonAll.Length - lonMinIndex);
                Array.Copy(lonAll, 0, lonArr, lonAll.Length - lonMinIndex, lonMaxIndex+1);
                for (int i = 0; i <= lonMaxIndex; i++) {
                    lonArr[i + lonAll.Length - lonMinIndex] += 360.0f;
                }
            }


            // Origin and shape give the start and the extent for the time, latitude and longitude
            // dimensions; only the first time step is read.
            int[] origin = { 0, latMinIndex, lonMinIndex };
            int[] shape = { 1, latMaxIndex - latMinIndex + 1, 0 };

            Array wholeShortsArr;
            if (lonMaxIndex >= lonMinIndex) {
                shape[2] = lonMaxIndex - lonMinIndex + 1;
                wholeShortsArr = (short[,,])sstVar.GetData(origin, shape);
            } else {
                // In the wrapped case two blocks are read, the eastern tail and the western head,
                // and they are joined row by row in the same order as lonArr.
                shape[2] = lonAll.Length - lonMinIndex;
                short[,,] wholeShortsArr1 = (short[,,])sstVar.GetData(origin, shape);

                origin[2] = 0;
                shape[2] = lonMaxIndex + 1;
                short[,,] wholeShortsArr2 = (short[,,])sstVar.GetData(origin, shape);

                wholeShortsArr = new short[1, latMaxIndex - latMinIndex + 1, lonAll.Length + 1 - lonMinIndex + lonMaxIndex];
                for (int j = 0; j < latMaxIndex - latMinIndex + 1; j++) {
                    int i = 0;
                    for (; i < lonAll.Length - lonMinIndex; i++) {
                        ((short[,,])wholeShortsArr)[0, j, i] = wholeShortsArr1[0, j, i];
                    }
                    for (int x = 0; x <= lonMaxIndex; x++) {
                        ((short[,,])wholeShortsArr)[0, j, i + x] = wholeShortsArr2[0, j, x];
                    }
                }
            }

            log.Debug("Writing new SST File for date: ");

            int linesCount = 0;
            // Example: start and stop dates of 5 Jan 2004 give RS2004005_2004005_sst.xyz, the name
            // pattern that MakeInput parses for mid-dates.
            String newFile = outputDir + "RS" + startDate.Year.ToString("0000")
                + startDate.DayOfYear.ToString("000") + "_" + stopDate.Year.ToString("0000")
                + stopDate.DayOfYear.ToString("000") + "_sst.xyz";
            using (StreamWriter sw = new StreamWriter(newFile, false)) {

                // Written from the northernmost row to the southernmost, each row west to east,
                // with only cells that differ from the fill value.
                for (int i = latArr.Length - 1; i >= 0; i--) {
                    for (int j = 0; j < lonArr.Length; j++) {

                        float lonFloat = lonArr[j];
                        // Negative longitudes get 360 added so every written longitude lies in 0
                        // to 360; the wrapped values already exceed 180 and are left unchanged.
                        if (lonFloat < 0) {
                            lonFloat += 360;
                        }

                        if (((short[,,])wholeShortsArr)[0, i, j] != fillValue) {
                            linesCount++;

                            // "###.###" writes up to three decimals with no forced zeros, so 0.5
                            // becomes ".5".
                            sw.Write(latArr[i].ToString("###.###", CultureInfo.InvariantCulture));
                            sw.Write("\t");
                            sw.Write(lonFloat.ToString("###.###", CultureInfo.InvariantCulture));

                            sw.Write("\t");
                            // Raw value times scale plus offset gives Kelvin, and subtracting
                            // 273.15 gives Celsius with up to two decimals. Example: raw 1000 with
                            // scale 0.01 and offset 273.15 gives 283.15 K, written as 10.
                            sw.WriteLine((((short[,,])wholeShortsArr)[0, i, j] * scaleFactor + addOffest - 273.15f).ToString("#0.##", CultureInfo.InvariantCulture));
                        }
                    }
                }

                sw.Flush();
                sw.Close();
			}
            // A grid with no valid cell is deleted and left out of files.
            if (linesCount > 0) {
                files.Add(newFile);
            } else {
                log.Warn("No valid SST found in file " + netCdfFile);
                File.Delete(newFile);
            }

            // delete the netcdf file if it exists
            if (File.Exists(netCdfFile)) {
                File.Delete(netCdfFile);
            }
        }

        /// <summary>
        /// Reads the record written by SaveLastDownloaded: its first line is the URL, and every
        /// later line is a file path. Only when the trimmed first line equals the trimmed URL are
        /// the paths returned and true reported; otherwise files stays null.
        /// </summary>
        private static bool CheckIfLastDownloaded(String url, String outputDir, out IList<String> files) {
            bool alreadyDownloaded = false;
            String filename = outputDir + "\\URLOfSSTFiles.txt";

            files = null;
            if (File.Exists(filename)) {
                using (StreamReader sr = new StreamReader(filename)) {
                    String line = sr.ReadLine().Trim();
                    if (!String.IsNullOrEmpty(line) && line.Equals(url.Trim())) {
                        log.Info("Reusing SST data already downloaded.");
                        files = new List<String>();
                        while (sr.Peek() > -1) {
                            files.Add(sr.ReadLine().Trim());
                        }

                        alreadyDownloaded = true;
                    }
                }
            }

            return alreadyDownloaded;
        }

        /// <summary>
        /// Writes the URL on the first line and then one path per line, replacing any previous
        /// record, in the layout CheckIfLastDownloaded reads back.
        /// </summary>
        private static void SaveLastDownloaded(IEnumerable<String> files, String outputDir, String url) {
            String filename = outputDir + "\\URLOfSSTFiles.txt";
            using (StreamWriter sw = new StreamWriter(filename)) {
                sw.WriteLine(url);
                log.Info("URL accessed " + url);
                foreach (String file in files) {
                    sw.WriteLine(file);
                    log.Info("file -> " + file);
                }
                sw.Flush();
                sw.Close();
            }
        }
    }
}
