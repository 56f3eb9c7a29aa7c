/*
 * Tests the KFTrack path end to end. Full runs call the executable named in Settings, Import reads
 * hand-written output files in the shared working folder, the dat-file maker is checked, and
 * KFilterCOMClass is driven as a COM caller would, including how an error reaches it. Several
 * tests first empty the working folder under the user's application data, so their results depend
 * on what is in that folder when they run.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SyneNia.UKFSSTDriver;
using SyneNia.UKFSSTDriver.Properties;
using Xunit;

// Runs go through the kftrack stand-in (stubs/kftrack, copied beside this assembly) and read its
// outputs through the ODBC text driver registered in $ODBCSYSINI/odbcinst.ini.
public class KFTrackRunTests
{
    /// <summary>
    /// Built with backslash separators, which the paths below rely on too.
    /// </summary>
    private static readonly string driverFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        + @"\SyneNia\UKFSSTDriver";
    private static readonly string workingFolder = driverFolder + @"\WorkingFolder";

    /// <summary>
    /// A silent reporter: it keeps the last error and the success flag, answers No to every message
    /// and Cancel to every dialog, and never asks to cancel.
    /// </summary>
    private class Reporter : IProgressReporter
    {
        public bool EndedWithSuccess { get; set; }
        public string ErrorString { get; set; }
        /// <summary>
        /// An error also clears success, so a later failure cannot leave an earlier success
        /// standing.
        /// </summary>
        public void ReportError(string errorMessage) { ErrorString = errorMessage; EndedWithSuccess = false; }
        public void OperationSuccess() { EndedWithSuccess = true; }
        public void ProgressReport(string report, int step, int max) { }
        public DialogResult MessageUser(string m, string c, MessageBoxButtons b, MessageBoxIcon i) { return DialogResult.No; }
        public DialogResult MessageUser(string m, string c, MessageBoxButtons b, MessageBoxIcon i, MessageBoxDefaultButton d) { return DialogResult.No; }
        public void Report(string report) { }
        public void AddLayer() { }
        public void RemoveLayer() { }
        public void ProcessAborted() { }
        public DialogResult ShowFormAsDialog(Form form) { return DialogResult.Cancel; }
        public bool CancelRequested() { return false; }
    }

    /// <summary>
    /// Takes longitude, latitude pairs. The date is 1 March 2010 plus i days, and i steps by 2, so
    /// four pairs fall on 1, 3, 5 and 7 March.
    /// </summary>
    private static DataSet Nominal(params double[] lonLat)
    {
        DataTable dt = new DataTable(KFilterRunner.TABLE_NOMINAL_TRACK);
        dt.Columns.Add(KFilterRunner.COL_COMPOSITE_DATE, typeof(DateTime));
        dt.Columns.Add(KFilterRunner.COL_LONGITUDE, typeof(double));
        dt.Columns.Add(KFilterRunner.COL_LATITUDE, typeof(double));
        for (int i = 0; i < lonLat.Length; i += 2)
            dt.Rows.Add(new DateTime(2010, 3, 1).AddDays(i), lonLat[i], lonLat[i + 1]);
        DataSet ds = new DataSet();
        ds.Tables.Add(dt);
        return ds;
    }

    // The working folder emptied, as Execute leaves it before the program runs.
    private static void EmptyWorkingFolder()
    {
        // Deleted recursively and recreated, so no output of an earlier test can be found.
        if (Directory.Exists(workingFolder))
            Directory.Delete(workingFolder, true);
        Directory.CreateDirectory(workingFolder);
    }

    [Fact]
    public void KFTrackRunFillsBothTracksAndReturnsTheParFileParameters()
    {
        // The program beside the test assembly. Setting it here overrides the empty default.
        Settings.Default.KFTrackExeFile = Path.Combine(Path.GetDirectoryName(typeof(KFTrackRunTests).Assembly.Location), "kftrack.exe");
        KFTrackParam init = new KFTrackParam();
        init.D = 150;
        init.DerivativePenalty = 5;
        DataSet ds = Nominal(200.5, 20.25, 201, 21, 201.75, 21.5, 202.25, 22.5);
        KFilterParam param;

        // The DataSet is passed by ref and comes back holding the most probable and predicted
        // track tables.
        new KFTrackRunner().Execute("", "track", null, new Reporter(), init, out param, ref ds, "");

        DataTable mpt = ds.Tables[KFilterRunner.TABLE_MOST_PROBABLE_TRACK];
        Assert.Equal(4, mpt.Rows.Count);
        Assert.Equal(201.75, Convert.ToDouble(mpt.Rows[2][KFilterRunner.COL_LONGITUDE]));
        Assert.Equal(21.5, Convert.ToDouble(mpt.Rows[2][KFilterRunner.COL_LATITUDE]));
        // Column 1 of the third row is expected to read 3/5/2010, the third position's date.
        Assert.Equal("3/5/2010", mpt.Rows[2][1].ToString());
        Assert.True(Convert.ToDouble(mpt.Rows[2]["Psmooth22"]) > 0);
        Assert.Equal("22.5", ds.Tables[KFilterRunner.TABLE_PREDICTED_TRACK].Rows[3][KFilterRunner.COL_LATITUDE].ToString());
        // The default switches: D, by, sx, sy, and a0, b0 of the solstice variance.
        Assert.Equal(6, param.NumParams);
        Assert.True(param.NegLogLike > 0);
        Assert.True(param.Converges);
        Assert.Equal(150, param.D);
        Assert.Equal(5, param.DerivativePenalty);
        Assert.Equal(0.001, param.A0);
        Assert.True(param.DStdDev > 0);
        // Execute leaves the parameters as XML in the working folder.
        Assert.True(File.Exists(workingFolder + @"\KFTrackParam.xml"));
    }

    [Fact]
    public void ImportWithoutTheMptFileReportsItAndGivesNoParameters()
    {
        EmptyWorkingFolder();
        KFTrackRunner runner = new KFTrackRunner();
        KFilterParam param;

        // With the working folder empty, there is no output to import.
        runner.Import("", new KFTrackParam(), out param, Nominal(200, 20));

        Assert.Null(param);
        // The file name looked for is built from the default parameter set's switches.
        Assert.Equal("No mpt_*.out file was found, application looking for mpt_001011110.dat", runner.Error);
    }

    [Fact]
    public void OutputsThatCannotBeReadGiveNoParameters()
    {
        EmptyWorkingFolder();
        // An mpt file with three header lines and one row, next to a par file that lacks its
        // header.
        File.WriteAllText(workingFolder + @"\mpt_001011110.dat", "#\n#\n#\n0 3/1/2010 200 20 0 0 0 0 200 20\n");
        File.WriteAllText(workingFolder + @"\kftrack.par", "no header here\n");
        KFTrackRunner runner = new KFTrackRunner();
        KFilterParam param;

        runner.Import("", new KFTrackParam(), out param, Nominal(200, 20));

        Assert.Null(param);
        // Import reports the par file problem through Error and hands back no parameters.
        Assert.Contains("There was an error in the par file.", runner.Error);
    }

    // With no parameter set, the dat file is written from the default one.
    [Fact]
    public void DatFileWithoutParametersIsWrittenFromTheDefaults()
    {
        DataTable dt = Nominal(200, 20, 201, 21).Tables[0];
        string withNull = Path.GetTempFileName(), withDefaults = Path.GetTempFileName();

        // The same table is written once with null parameters and once with a new default set.
        // Both files are compared from their third line onwards.
        new KFTrackDatFileMaker().MakeInput(null, new Reporter(), dt, withNull, null, "", "track");
        new KFTrackDatFileMaker().MakeInput(null, new Reporter(), dt, withDefaults, new KFTrackParam(), "", "track");

        // the second line is the time of writing
        Assert.Equal(File.ReadAllLines(withDefaults).Skip(2), File.ReadAllLines(withNull).Skip(2));
    }

    // A row with every field empty is left out of the positions and of their count.
    [Fact]
    public void AnEmptyRowIsLeftOutOfTheDatFileAndItsCount()
    {
        DataTable dt = Nominal(200, 20, 201, 21).Tables[0];
        // An empty row between the two positions.
        dt.Rows.InsertAt(dt.NewRow(), 1);
        string dat = Path.GetTempFileName();

        new KFTrackDatFileMaker().MakeInput(null, new Reporter(), dt, dat, new KFTrackParam(), "", "track");

        string text = File.ReadAllText(dat);
        // The count is 2, not 3.
        Assert.Contains("# Number of data points\n  2\n", text);
        // Each position is written as day, month, year, longitude and latitude with four decimals.
        // The file ends with an indented empty line.
        Assert.EndsWith("(last three optional)\n  1\t3\t2010\t200.0000\t20.0000\n  3\t3\t2010\t201.0000\t21.0000\n  \n", text);
    }

    // Import finds the file named from the parameter set's switches; with no parameters and no saved
    // XML, it takes the first mpt file and decodes the switches back from its name.
    [Fact]
    public void MptFileNameBuiltFromTheSwitchesDecodesBackToThem()
    {
        EmptyWorkingFolder();
        // The first seven digits of this name, 1101001, match the seven switches set below in the
        // same order.
        File.WriteAllText(workingFolder + @"\mpt_110100101.dat", "#\n#\n#\n0 3/1/2010 200 20 0 0 0 0 200 20\n");
        KFTrackParam p = new KFTrackParam();
        p.UActive = true; p.VActive = true; p.DActive = false; p.BXActive = true; p.BYActive = false;
        p.SXActive = false; p.SYActive = true; p.VarFlag = KFilterParam.DAILY;
        KFTrackRunner runner = new KFTrackRunner();
        KFilterParam param;

        // With explicit switches, Import must find the file by its built name.
        runner.Import("", p, out param, Nominal(200, 20));
        Assert.DoesNotContain("No mpt_", runner.Error ?? "");

        // With null parameters, the switches are recovered from the file name found.
        runner.Import("", null, out param, Nominal(200, 20));
        Assert.NotNull(param);
        Assert.Equal(new[] { true, true, false, true, false, false, true },
            new[] { param.UActive, param.VActive, param.DActive, param.BXActive, param.BYActive, param.SXActive, param.SYActive });
        Assert.Equal(KFilterParam.DAILY, param.VarFlag);
    }

    // A track file with these rows, in a folder of its own.
    private static string TrackFile(string rows)
    {
        // A new folder per test, so the outputs written beside the track file do not mix.
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(dir);
        string track = Path.Combine(dir, "track.csv");
        File.WriteAllText(track, "Date,Longitude,Latitude\n" + rows);
        return track;
    }

    // What an outside caller does through COM: the run starts from the caller's parameters, every
    // callback reaches its subscriber, and the track is exported.
    [Fact]
    public void TheCOMClassRunsKFTrackFromTheCallersParametersAndExportsTheTrack()
    {
        Settings.Default.KFTrackExeFile = Path.Combine(Path.GetDirectoryName(typeof(KFTrackRunTests).Assembly.Location), "kftrack.exe");
        // Three positions, expected to give a header-and-name CSV of five lines.
        string track = TrackFile("3/1/2010,200.5,20.25\n3/3/2010,201,21\n3/5/2010,201.75,21.5\n");
        string dir = Path.GetDirectoryName(track);
        KFilterCOMClass com = new KFilterCOMClass();
        List<string> calls = new List<string>();
        com.ReportErrorCB += m => calls.Add("error " + m);
        com.ProgressReportCB += (r, step, max) => calls.Add("progress");
        com.OperationSuccessCB += () => calls.Add("success");
        com.ReportCB += r => calls.Add("report");
        com.AddLayerCB += () => calls.Add("add");
        com.RemoveLayerCB += () => calls.Add("remove");
        com.ProcessAbortedCB += () => calls.Add("aborted");
        KFTrackParam result;

        // A return of 0 means success. The caller's D of 345 must survive into the returned
        // parameters.
        Assert.Equal(0, com.RunKFTrackFilter(track, new KFTrackParam { D = 345 }, out result, Path.Combine(dir, "t.kml"), Path.Combine(dir, "t.csv")));

        Assert.Equal(345, result.D);
        Assert.Contains("success", calls);
        Assert.DoesNotContain(calls, c => c.StartsWith("error"));
        string[] csv = File.ReadAllLines(Path.Combine(dir, "t.csv"));
        Assert.Equal(5, csv.Length);
        // The last line is the third position, whose longitude is 201.75.
        Assert.Contains("201.75", csv[4]);
        Assert.True(File.Exists(Path.Combine(dir, "t.kml")));
    }

    // A COM caller need not subscribe to any callback.
    [Fact]
    public void TheCOMClassRunsKFTrackWithNoCallbackSubscribed()
    {
        Settings.Default.KFTrackExeFile = Path.Combine(Path.GetDirectoryName(typeof(KFTrackRunTests).Assembly.Location), "kftrack.exe");
        // Two positions, so four CSV lines are expected.
        string track = TrackFile("3/1/2010,200.5,20.25\n3/3/2010,201,21\n");
        KFTrackParam result;

        string csv = Path.Combine(Path.GetDirectoryName(track), "t.csv");
        Assert.Equal(0, new KFilterCOMClass().RunKFTrackFilter(track, new KFTrackParam { D = 345 }, out result, "no", csv));

        Assert.Equal(345, result.D);
        Assert.Equal(4, File.ReadAllLines(csv).Length);
    }

    // A filter program that writes nothing: the caller learns why the run failed, also with no
    // subscriber to the error callback.
    [Fact]
    public void TheRunnersErrorReachesACOMCallerThatTakesNoErrorCallback()
    {
        // A program that exits without writing any output file.
        Settings.Default.KFTrackExeFile = "/bin/true";
        string track = TrackFile("3/1/2010,200.5,20.25\n3/3/2010,201,21\n");
        KFilterCOMClass com = new KFilterCOMClass();
        // Every callback is subscribed except ReportErrorCB and ProcessAbortedCB.
        com.ProgressReportCB += (r, step, max) => { };
        com.OperationSuccessCB += () => { };
        com.ReportCB += r => { };
        com.AddLayerCB += () => { };
        com.RemoveLayerCB += () => { };
        KFTrackParam result;

        // With no error subscriber, the failure must come back as an ApplicationException.
        ApplicationException ex = Assert.Throws<ApplicationException>(() => com.RunKFTrackFilter(track, new KFTrackParam(), out result, "no", "no"));

        // The message combines the run failure with the runner's import error.
        Assert.Equal("Process did not end successfully: No mpt_*.out file was found, application looking for mpt_001011110.dat", ex.Message);
    }
}
