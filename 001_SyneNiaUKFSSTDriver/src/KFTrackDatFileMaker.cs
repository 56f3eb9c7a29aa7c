using System;
using System.IO;
using SyneNia.UKFSSTDriver.Properties;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using log4net;

namespace SyneNia.UKFSSTDriver
{
    /// <summary>
    /// This class is used to create the .Dat files that KFTrack looks for when it initializes
    /// </summary>
    class KFTrackDatFileMaker : DatFileMaker
    {
        /// <summary>
        /// Singleton Logger instance.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(typeof(KFTrackDatFileMaker));

        /// <summary>
        /// This method will write an input file for kftrack.exe to <c>outputFile</c>.
        /// </summary>
        /// <param name="parentWin">The parent form that we are supposed to be located on top of</param>
        /// <param name="paramBase">An possibly <c>null</c> instance of <see cref="KFilterParam"/>, if this value is not
        /// null it will be cast to the appropirate derived type of <see cref="KFilterParam"/> and saved directly. If 
        /// this value is not given (null), some default values will be assigned.</param>
        /// <param name="outputFile">A <see cref="System.String"/> path to the file that should be written.</param>
        /// <param name="dt">A <see cref="System.Data.DataTable"/> that contains the track.</param>
        /// <param name="ipr">A <see cref="IProgressReporter"/> that will provide updates for this track.</param>
        /// <param name="neededURL">The URL of the GET request for *.nc file with sst data.</param>
        /// <param name="fileNameSuggestion">A <see cref="System.String"/> that should be embedded in the resulting
        /// SST MAT file request.</param>
        public override void MakeInput(Control parentWin, IProgressReporter ipr, DataTable dt, string outputFile, 
            KFilterParam paramBase, string neededURL, string fileNameSuggestion)
        {

            int step = 0;
            // A null paramBase gets the default KFTrackParam; any other must be a KFTrackParam.
            KFTrackParam param = (KFTrackParam)paramBase ?? new KFTrackParam();

            //If the files exists lets delete it and start over
            if (File.Exists(outputFile))
            {
                File.Delete(outputFile);
            }

            //Make sure the temp directory exists
            log.Info("Making sure files exist.");
            if (!Directory.Exists(TEMP_FOLDER))
            {
                Directory.CreateDirectory(TEMP_FOLDER);
            }


            ipr.ProgressReport("Writing file.", step++, 1);
            using (StreamWriter writer = new StreamWriter(outputFile))
            {
                // Line breaks are written as explicit "\n", not Environment.NewLine, so the file
                // layout does not depend on the platform.
                writer.Write("#Auto generated data file from R-KFtrack ");
                writer.Write("\n#");
                writer.Write(DateTime.Now.ToString("ddd MMM dd HH:mm:ss yyyy"));
                writer.Write("\n# Number of data points\n  ");
                // Rows whose fields are all empty are left out below, and so of the count.
                writer.Write(dt.Rows.Cast<DataRow>().Count(r => !Array.TrueForAll(r.ItemArray, o => o is DBNull)));
                writer.Write("\n#\n# 1 if first point is true release position; 0 otherwise\n  ");
                writer.Write(param.FixFirst ? "1" : "0");
                writer.Write("\n#\n# 1 if last point is true recapture position; 0 otherwise\n  ");
                writer.Write(param.FixLast ? "1" : "0");
                writer.Write("\n#\n# active parameters \n# u\tv\tD\tbx\tby\tsx\tsy\ta0\tb0\tvscale\n");
                writer.Write("  ");
                writer.Write(param.UActive ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.VActive ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.DActive ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.BXActive ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.BYActive ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.SXActive ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.SYActive ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.A0Active ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.B0Active ? 1 : 0);
                writer.Write("\t");
                writer.Write(param.VScaleActive ? 1 : 0);
                // The en-US culture forces a decimal point whatever the user's locale. "R" writes
                // doubles so they round-trip without loss.
                CultureInfo ci = new CultureInfo("en-us");
                writer.Write("\n#\n# initial values \n# u\tv\tD\tbx\tby\tsx\tsy\ta0\tb0\tvscale\n");
                writer.Write("  ");
                writer.Write(param.U.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.V.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.D.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.BX.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.BY.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.SX.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.SY.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.A0.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.B0.ToString("R", ci));
                writer.Write("\t");
                writer.Write(param.VScale.ToString("R", ci));
                writer.Write("\n#\n# latitude errors \n# cos\tdev\tdeviation penalty weight\tspecified flag\n  ");
                // VarFlag selects the latitude error line. 0 gives all zeros, 1 sets cos, 2 sets
                // dev plus the derivative penalty, and 3 sets the specified flag.
                if (param.VarFlag.Equals(KFilterParam.UNIFORM))
                {
                    writer.Write("0\t0\t0\t0");
                }
                else if (param.VarFlag.Equals(KFilterParam.SOLSTICE))
                {
                    writer.Write("1\t0\t0\t0");
                }
                else if (param.VarFlag.Equals(KFilterParam.SPECIFIED))
                {
                    writer.Write("0\t0\t0\t1");
                }
                else if (param.VarFlag.Equals(KFilterParam.DAILY))
                {
                    writer.Write("0\t1\t");
                    writer.Write(param.DerivativePenalty.ToString("R", ci));
                    writer.Write("\t0");
                }
                else
                {
                    // Any other VarFlag throws after the header has already been written, leaving
                    // a partial file behind.
                    throw new Exception("Invalid param.VarFlag found: " + param.VarFlag +
                        " param.Tostring " + param);
                }
                writer.Write("\n#\n# Positions \n# day\tmonth\tyear\tlong\tlati\tvlon\tvlat\tvlonlat (last three optional)");
                foreach (DataRow row in dt.Rows)
                {
                    // A row whose CompiledDate fails is tolerated only when every field is DBNull.
                    // Such a row is logged and left out of the file.
                    if (row.Table.Columns.Contains("CompiledDate"))
                    {
                        try
                        {
                            DateTime date = (DateTime)row["CompiledDate"];
                            writer.Write("\n  ");
                            writer.Write(date.Day);
                            writer.Write("\t");
                            writer.Write(date.Month);
                            writer.Write("\t");
                            writer.Write(date.Year);
                        }
                        catch (Exception ex)
                        {
                            foreach (object obj in row.ItemArray)
                            {
                                if (!obj.Equals(DBNull.Value))
                                {
                                    log.Error("Row has erroneous date data.", ex);
                                    throw new InvalidDataException("Row does not proper date data: " + row.ItemArray);
                                }
                            }
                            log.Info("Null line found.", ex);
                            continue;
                        }
                    }
                    else
                    {
                        log.Error("Row does not have date data.");
                        throw new InvalidDataException("Row does not have date data: " + row.ItemArray);
                    }
                    writer.Write("\t");
                    // A DBNull longitude or latitude leaves an empty field between the tabs.
                    // Values use four decimals, so 12.345678 becomes "12.3457".
                    object cell = row["Longitude"];
                    if (!cell.GetType().Equals(typeof(DBNull)))
                    {
                        double d = Convert.ToDouble(cell);
                        writer.Write(d.ToString("F4", ci));
                    }
                    writer.Write("\t");
                    cell = row["Latitude"];
                    if (!cell.GetType().Equals(typeof(DBNull)))
                    {
                        double d = Convert.ToDouble(cell);
                        writer.Write(d.ToString("F4", ci));
                    }
                }


                writer.Write("\n  \n");
                writer.Flush();
                writer.Close();
            }
            ipr.OperationSuccess();
        }
    }
}
