/*
 * Holds an abstract base for filter runners plus static helpers they share. ReadInputFile loads a
 * track file into the NominalTrack table, using the ODBC text driver for txt or csv files and Jet
 * OLE DB for Excel files. It gives the columns common names, adds a combined date column and moves
 * negative longitudes into the 0–360 range. GetParametersFromDATFile reads two fix flags from an
 * earlier .dat file. The output handlers forward a child process's console lines to currentLogger.
 * ExportToCSV writes every table of a result DataSet side by side. Subclasses supply Import and
 * Execute; the COM class calls Execute and then the static export methods.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Odbc;
using System.Data.OleDb;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using log4net;
using System.Globalization;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// This class is an abstract wrapper class around the running of a generic kalman filter or other. 
    /// Please sub type this class to make specific helpers for specific filters.
    /// </summary>
    public abstract partial class KFilterRunner
    {
        /// <summary>
        /// Table names shared between runners and exporters.
        /// </summary>
        public const string TABLE_NOMINAL_TRACK = "NominalTrack";
        public const string TABLE_PREDICTED_TRACK = "PredTrack";
        public const string TABLE_MOST_PROBABLE_TRACK = "MostProbTrack";

        /// <summary>
        /// These column names decide what OkToExport keeps, because it matches on the substrings
        /// SST, Lat, Long and Date.
        /// </summary>
        public const string COL_COMPOSITE_DATE = "CompiledDate";
        public const string COL_LONGITUDE = "Longitude";
        public const string COL_LATITUDE = "Latitude";
        public const string COL_SST = "SST";

        private static readonly ILog log = LogManager.GetLogger(typeof(KFilterRunner));

        /// <summary>
        /// Abstract controll to import the SST and Track files from a dat file.
        /// </summary>
        /// <param name="inputFile">Where is the existing .dat file.</param>
        /// <param name="init">Control for the setup</param>
        /// <param name="param">The output control.</param>
        /// <param name="ds">Where the export will be sent to.</param>
        public abstract void Import(string inputFile, KFilterParam init, out KFilterParam param, DataSet ds);

        /// <summary>
        /// Execute the filter program in question.
        /// The filter is NOT run in the same AppDomain. It is passed off to another executable.
        /// </summary>
        /// <param name="inputFile">the file to analyse.</param>
        /// <param name="trackName"> A name to associate with the data track being analysed</param>
        /// <param name="parentWindow"> create a stream to this window to monitor and log. Can be null.</param>
        /// <param name="ipr">Receives progress reports.</param>
        /// <param name="init">Control for the setup</param>
        /// <param name="param">The output control.</param>
        /// <param name="ds">returns the result.</param>
        /// <param name="sstURL">The SST source.</param>
        public abstract void Execute(string inputFile, string trackName, Control parentWindow, IProgressReporter ipr, KFilterParam init, out KFilterParam param, ref DataSet ds, string sstURL);

        /// <summary>
        /// The error string.
        /// </summary>
        public string Error { get; set; }

        #region Reading a dat file
        /// <summary>
        /// Read an input file. It could be a file from war/open.
        /// </summary>
        /// <param name="inputFile">the input file</param>
        /// <param name="ds">the output data set. Will create a table named NominalTrack. Also re-format it to have a compiled DateTime.</param>
        public static void ReadInputFile(string inputFile, DataSet ds)
        {
            log.Info("Reading track data");

            FileInfo fi = new FileInfo(inputFile);
            if (!fi.Exists)
            {
                throw new FileNotFoundException("Could not find file " + inputFile);
            }

            // The test is a substring match on the extension, so ".csv" and ".txt" take the
            // text-driver path and every other extension goes to the Excel reader.
            if (fi.Extension.ToLower().Contains("txt") ||
                fi.Extension.ToLower().Contains("csv"))
            {
                ParseFile(inputFile, ds, TABLE_NOMINAL_TRACK);

                DataTable dt = ds.Tables[TABLE_NOMINAL_TRACK];
                // Added after the fill, empty; the row loop below fills it.
                dt.Columns.Add(COL_COMPOSITE_DATE, typeof(DateTime));

                // Renames source headers so later code can rely on Longitude, Latitude and SST
                // whichever source wrote the file.
                if (dt.Columns.Contains("Long"))
                    dt.Columns["Long"].ColumnName = COL_LONGITUDE;

                if (dt.Columns.Contains("Lat"))
                    dt.Columns["Lat"].ColumnName = COL_LATITUDE;

                if (dt.Columns.Contains("SSTTemp"))
                    dt.Columns["SSTTemp"].ColumnName = COL_SST;

                // dawnSST is used only when no SST column exists after the renames.
                if (!dt.Columns.Contains(COL_SST))
                {
                    log.Warn("Input file does not contain SST data, attempting to fix.");

                    if (dt.Columns.Contains("dawnSST"))
                    {
                        log.Info("Using dawnSST as SST");

                        dt.Columns["dawnSST"].ColumnName = COL_SST;
                    }
                }

                // The date source is chosen from which columns exist, not from the row values, so
                // every row takes the same branch. The order is Year/Month/Day, then "Date /
                // Time", then Date with Time, then Date alone, then Day with Time. For example
                // Year 2012, Month 3, Day 7 gives 7 March 2012 at midnight.
                foreach (DataRow dr in dt.Rows)
                {
                    try
                    {
                        if (dt.Columns.Contains("Year"))
                        {
                            //then this file came from the web portal
                            DateTime dtm = new DateTime(Convert.ToInt32(dr["Year"]),
                                                        Convert.ToInt32(dr["Month"]),
                                                        Convert.ToInt32(dr["Day"]));
                            dr[COL_COMPOSITE_DATE] = dtm;

                        }
                        else
                            if (dt.Columns.Contains("Date / Time"))
                            {
                                //then the file is a uk driver file
                                if (dr["Date / Time"] != null)
                                    dr[COL_COMPOSITE_DATE] = dr["Date / Time"];

                            }
                            else
                                if (dt.Columns.Contains("Date")
                                    && dt.Columns.Contains("Time"))
                                {
                                    // The casts need the text driver to have typed both columns as
                                    // DateTime. The ApplicationException thrown on failure is
                                    // caught by the outer catch of this loop, so the row keeps a
                                    // null date and the loop goes on.
                                    try
                                    {
                                        DateTime dtm = (DateTime)dr["Date"];
                                        DateTime tme = (DateTime)dr["Time"];

                                        // The calendar date comes from Date and the time of day
                                        // from Time; any date part that Time carries is dropped.
                                        DateTime cmp = new DateTime(dtm.Year, dtm.Month, dtm.Day, tme.Hour, tme.Minute, tme.Second, tme.Millisecond);
                                        dr[COL_COMPOSITE_DATE] = cmp;
                                    }
                                    catch (Exception e1)
                                    {
                                        log.Error("Could not parse date from csv file " + dr["Date"], e1);

                                        throw new ApplicationException("Could not parse date from csv file.", e1);
                                    }
                                } else
                                if (dt.Columns.Contains("Date"))
                                {
                                    try
                                    {
                                        // This format allows no other shape, for example "3/7/2012
                                        // 1:05:00 PM". A value the text driver has already typed
                                        // as a DateTime is converted to text in the en-US culture,
                                        // which writes this pattern whatever the machine's culture.
                                        DateTime cmp = DateTime.ParseExact(Convert.ToString(dr["Date"], new CultureInfo("en-US")), "M/d/yyyy h:mm:ss tt", CultureInfo.InvariantCulture);
                                        dr[COL_COMPOSITE_DATE] = cmp;
                                    }
                                    catch (Exception e2)
                                    {
                                        log.Error("Could not parse date from csv file " + dr["Date"], e2);

                                        throw new ApplicationException("Could not parse date from csv file.", e2);
                                    }
                                } else
                                if (dt.Columns.Contains("Day")
                                    && dt.Columns.Contains("Time"))
                                {
                                    try
                                    {
                                        DateTime dtm = (DateTime)dr["Day"];
                                        DateTime tme = (DateTime)dr["Time"];

                                        DateTime cmp = new DateTime(dtm.Year, dtm.Month, dtm.Day, tme.Hour, tme.Minute, tme.Second, tme.Millisecond);
                                        dr[COL_COMPOSITE_DATE] = cmp;
                                    }
                                    catch (Exception e3)
                                    {
                                        log.Error("Could not parse date from csv file " + dr["Day"], e3);

                                        throw new ApplicationException("Could not parse date from csv file.", e3);
                                    }
                                }

                        // Runs for every row whatever the date branch. For example -10.5 becomes
                        // 349.5, while values of 0 or more are left as they are.
                        double longitude = Convert.ToDouble(dr[COL_LONGITUDE]);
                        if (longitude < 0)
                        {
                            dr[COL_LONGITUDE] = longitude + 360;
                        }
                    }
                    catch (Exception ex)
                    {
                        log.Warn("Row could not parse date time.", ex);
                        dr[COL_COMPOSITE_DATE] = DBNull.Value;

                    }
                }
                // Marks the edits and renames as unchanged rows.
                dt.AcceptChanges();
            }
            else
                GetInputDataFromXLSFile(inputFile, ds, TABLE_NOMINAL_TRACK);

            log.Info(ds.Tables[TABLE_NOMINAL_TRACK].Rows.Count + " rows imported.");
        }

        /// <summary>
        /// Parse a file. 
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="ds"></param>
        /// <param name="tableName"></param>
        protected static void ParseFile(string fileName, DataSet ds, string tableName)
        {
            // The .out file is copied line by line to a .txt path with double spaces halved. Each
            // Replace pass turns four spaces into two, so longer runs are not collapsed to one.
            // The name change replaces every ".out" anywhere in the path.
            if (fileName.Contains(".out"))
            {
                File.Delete(fileName.Replace(".out", ".txt"));
                using (StreamReader sr1 = new StreamReader(fileName))
                {
                    using (StreamWriter sw = new StreamWriter(fileName.Replace(".out", ".txt")))
                    {
                        while (sr1.Peek() > -1)
                        {
                            string line = sr1.ReadLine();
                            line = line.Replace("  ", " ");
                            sw.WriteLine(line);
                        }
                        sw.Flush();
                        sw.Close();
                    }
                    sr1.Close();
                }

                fileName = fileName.Replace(".out", ".txt");
            }
            else
                if (Path.GetFileName(fileName).ToLower().Contains(".gpe."))
                {
                    // The text driver reads a copy placed next to the original, whose name alone is
                    // lower-cased and stripped of "gpe.".
                    string copy = Path.Combine(Path.GetDirectoryName(fileName), Path.GetFileName(fileName).ToLower().Replace(@"gpe.", "."));
                    File.Copy(fileName, copy, true);
                    fileName = copy;
                }

            FileInfo fi = new FileInfo(fileName);
            string directoryName = fi.DirectoryName;

            // The text driver treats a directory as the database and each file in it as a table,
            // so Dbq is the folder and the query names the file.
            string connectionString = "Driver={Microsoft Text Driver (*.txt; *.csv)};Dbq="
                + directoryName + ";Extensions=asc,csv,tab,txt;Persist Security Info=False";

            OdbcConnection odbcCon = new OdbcConnection(connectionString.Trim());
            try
            {
                odbcCon.Open();

                // Doubling "]" keeps a file name containing a bracket valid inside the
                // bracket-quoted table name.
                string sqlToFill = "select * from [" + fi.Name.Trim().Replace("]", "]]") + "]";

                OdbcDataAdapter adapter = new OdbcDataAdapter(sqlToFill, odbcCon);

                // Creates a table with this name in the DataSet, with column types inferred by the
                // driver.
                adapter.Fill(ds, tableName);
            }
            finally
            {
                odbcCon.Close();
            }
        }

        /// <summary>
        /// Import a user excel file into a input file.
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="ds">Output</param>
        /// <param name="tableName"></param>
        protected static void GetInputDataFromXLSFile(string fileName, DataSet ds, string tableName)
        {
            log.Info("using Provider=Microsoft.Jet.OLEDB.4.0 to access file.");
            // Jet 4.0 with Excel 8.0 reads .xls workbooks; HDR=YES takes the first sheet row as
            // the column names.
            string connectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + fileName
                        + ";Extended Properties=\"Excel 8.0;HDR=YES;\"";
            OleDbConnection oleCon = new OleDbConnection(connectionString);

            DataTable dt = new DataTable();

            try
            {
                oleCon.Open();

                // Reads only these four named columns from the Locations sheet.
                OleDbDataAdapter adapter = new OleDbDataAdapter("SELECT [Time & Date of Midnight or Midday], [Latitude], [Longitude], [Sea Surface Temperature (SST)] FROM[Locations$]", oleCon);

                adapter.Fill(dt);
            }
            finally
            {
                oleCon.Close();
            }

            DataTable results = new DataTable(tableName);
            // Columns added without a type are strings, so Day, Month and Year hold text and only
            // CompiledDate is typed.
            results.Columns.Add("Day");
            results.Columns.Add("Month");
            results.Columns.Add("Year");
            results.Columns.Add(COL_COMPOSITE_DATE, typeof(DateTime));
            results.Columns.Add(COL_LONGITUDE);
            results.Columns.Add(COL_LATITUDE);
            results.Columns.Add(COL_SST);

            foreach (DataRow dr in dt.Rows)
            {
                try
                {
                    object dtObj = dr["Time & Date of Midnight or Midday"];
                    // Rows with an empty date cell are skipped.
                    if (!dtObj.GetType().Equals(typeof(DBNull)))
                    {
                        DateTime dt1 = (DateTime)dtObj;
                        DataRow row = results.NewRow();
                        row["Year"] = dt1.Year;
                        row["Month"] = dt1.Month;
                        row["Day"] = dt1.Day;
                        row[COL_COMPOSITE_DATE] = dt1;
                        row[COL_LATITUDE] = dr[COL_LATITUDE];
                        double longitude = Convert.ToDouble(dr[COL_LONGITUDE]);
                        if (longitude < 0)
                        {
                            row[COL_LONGITUDE] = longitude + 360;

                        }
                        else
                            row[COL_LONGITUDE] = longitude;


                        row[COL_SST] = dr["Sea Surface Temperature (SST)"];

                        // The row is added last, so a row that throws on the way is logged and
                        // left out entirely.
                        results.Rows.Add(row);
                    }
                }
                catch (Exception ex)
                {
                    log.Error("Unknown error occured when parsing excel file.", ex);
                }
            }
            // Adding fails with DuplicateNameException if the DataSet already has a table with
            // this name.
            ds.Tables.Add(results);
        }
        #endregion

        /// <summary>
        /// Handler for a child process's redirected standard output. A null line marks end of
        /// stream and, like blank lines, is ignored. Each other line goes to currentLogger.Report,
        /// and any exception from the reporter is logged rather than passed on.
        /// </summary>
        protected void OutputDataReceived(object sender, DataReceivedEventArgs e)
        {

            Application.DoEvents();
            if (string.IsNullOrEmpty(e.Data))
                return;
            if (string.IsNullOrEmpty(e.Data.Trim()))
                return;

            if (currentLogger != null)
            {
                try
                {
                    currentLogger.Report(e.Data);
                }
                catch (Exception ex)
                {
                    log.Info("Could not report data. " + e.Data, ex);
                }
            }

        }

        protected void ErrorDataReceived(object sender, DataReceivedEventArgs e)
        {
            // Same as OutputDataReceived, except the line is prefixed with "ERROR" and no space,
            // so "bad value" is reported as "ERRORbad value".
            Application.DoEvents();
            if (string.IsNullOrEmpty(e.Data))
                return;
            if (string.IsNullOrEmpty(e.Data.Trim()))
                return;

            if (currentLogger != null)
            {
                try
                {
                    currentLogger.Report("ERROR" + e.Data);
                }
                catch (Exception ex)
                {
                    log.Info("Could not report data. " + e.Data, ex);
                }
            }
        }

        /// <summary>
        /// Replaces each run of whitespace with one comma, so "12  3.4\t5" becomes "12,3.4,5" and "
        /// a" becomes ",a"; null or empty input is returned unchanged.
        /// </summary>
        public static string RemoveWhitespace(string str)
        {
            if (string.IsNullOrEmpty(str))
                return str;

            Regex re = new Regex(@"\s+");

            try
            {
                return re.Replace(str, ",");
            }
            catch (Exception Ex)
            {
                log.Error("Could not remove white space from string " + str, Ex);
                return str;
            }
        }

        /// <summary>
        /// Read by the two output handlers, which report nothing while it is null.
        /// </summary>
        protected IProgressReporter currentLogger;

        /// <summary>
        /// Load an old .dat file that was created from prior executions of the the ukfsst.exe driver.
        /// </summary>
        protected static void GetParametersFromDATFile(KFilterParam param, string fileName)
        {
            if (File.Exists(fileName))
            {
                using (StreamReader sr = new StreamReader(fileName))
                {
                    while (sr.Peek() >= 0)
                    {
                        string line = sr.ReadLine();

                        // The value sits on the line after its label. Any "1" in it sets the flag,
                        // so "1" and "10" give true and "0" gives false. A label on the last line
                        // gives a null next line, which makes Trim throw.
                        if (line.Contains("first point is true release position"))
                        {
                            string nextLine = sr.ReadLine();
                            param.FixFirst = nextLine.Trim().Contains("1");
                        }
                        else
                            if (line.Contains("last point is true recapture position"))
                            {
                                string nextLine = sr.ReadLine();
                                param.FixLast = nextLine.Trim().Contains("1");
                            }
                    }
                }
            }
            else
            {
                throw new ApplicationException("Old DAT File not found.");
            }
        }

        #region Exporting Functions

        /// <summary>
        /// Export to an output CSV file.
        /// </summary>
        /// <param name="dataSet"></param>
        /// <param name="name"></param>
        /// <param name="fileName"></param>
        public static void ExportToCSV(DataSet dataSet, string name, string fileName)
        {
            // The file opens with ";" and the title on one line, for example ";GLS Tracks for
            // t12.csv".
            StringBuilder output = new StringBuilder(";");
            output.AppendLine(name);
            foreach (DataTable dt in dataSet.Tables)
            {
                foreach (DataColumn col in dt.Columns)
                {
                    // Columns whose names contain "Date" are all headed "Date"; other exported
                    // columns get the table name as a prefix, for example "PredTrackLatitude".
                    if (OkToExport(col.ColumnName))
                        if (col.ColumnName.Contains("Date"))
                            output.Append("Date,");
                        else
                            output.Append(dt.TableName).Append(col.ColumnName).Append(",");
                }
            }
            // Turns the trailing comma of the header row into a line break.
            output.Replace(",", Environment.NewLine, output.Length - 1, 1);

            int rowNum = 0;
            bool anyTableHadRow = true;
            int truncatePos = Int32.MaxValue;
            // Row n of every table goes on output line n. A table with fewer rows gets one NaN per
            // exported column. The loop ends after a pass in which no table had a row, so that
            // last pass writes a line made only of NaN.
            while (anyTableHadRow)
            {
                anyTableHadRow = false;
                int tableNum = 0;
                foreach (DataTable dt in dataSet.Tables)
                {
                    if (rowNum < dt.Rows.Count)
                    {
                        anyTableHadRow = true;
                        DataRow row = dt.Rows[rowNum];
                        int colNum = 0;
                        foreach (object obj in row.ItemArray)
                        {
                            if (OkToExport(dt.Columns[colNum].ColumnName))
                            {
                                // Dates are written as dd-MMM-yyyy in the current culture, for
                                // example 07-Mar-2012; DBNull writes as an empty field.
                                if (obj.GetType().Equals(typeof(DateTime)))
                                    output.Append(((DateTime)obj).ToString("dd-MMM-yyyy")).Append(",");
                                else
                                    output.Append(obj).Append(",");
                            }
                            colNum++;
                        }
                    }
                    else
                    {
                        // This position is updated on every pass once the first table has run out,
                        // so it ends at the start of the last, all-NaN line. For example, with
                        // tables of 5 and 7 rows it lands on output row 7, and only that line is
                        // cut; rows 5 and 6 keep their NaN padding.
                        if (tableNum == 0)
                            truncatePos = output.Length;
                        foreach (DataColumn col in dt.Columns)
                        {
                            if (OkToExport(col.ColumnName))
                                output.Append("NaN").Append(",");
                        }
                    }
                    tableNum++;
                }
                output.Replace(",", Environment.NewLine, output.Length - 1, 1);
                rowNum++;
            }
            if (truncatePos < output.Length)
                output.Remove(truncatePos, output.Length - truncatePos);
            File.WriteAllText(fileName, output.ToString());
        }

        /// <summary>
        /// Case-sensitive substring match, so Latitude, Longitude, CompiledDate, dawnSST and "Date
        /// / Time" all pass, while Day, Month and Year do not.
        /// </summary>
        private static bool OkToExport(string export)
        {
            return (export.Contains(COL_SST) ||
                    export.Contains("Lat") ||
                    export.Contains("Long") ||
                    export.Contains("Date")
                );
        }
        #endregion

    }
}
