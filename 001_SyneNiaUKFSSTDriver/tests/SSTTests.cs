/*
 * Tests the SST side of the driver: GHRSST download addresses, the dat file's observations and
 * grid list, cutting a box out of a gzipped netCDF grid into a text grid, the Reynolds query
 * address, and NetCDFReader on classic netCDF files. Private static converters are reached through
 * reflection. The netCDF inputs are built in memory by Nc, which sizes the header with one Header
 * pass, lays out variable offsets, writes the header again with them and appends the data through
 * Values. Each test writes into its own temporary folder, deleted in Dispose.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SyneNia.NetCDFInterface;
using SyneNia.UKFSSTDriver;
using Xunit;

public class SSTTests : IDisposable
{
    /// <summary>
    /// xUnit builds a new instance for each test, so every test gets a uniquely named folder.
    /// </summary>
    private readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ssttests-" + Guid.NewGuid().ToString("N"))).FullName;

    public void Dispose()
    {
        Directory.Delete(dir, true);
    }

    /// <summary>
    /// For 2010-01-05 the path carries year 2010 and day of year 005; versions 6 and 8 name a file
    /// dated 2010-01-07 under that same day folder, version 9 gives only the folder, and an unknown
    /// type throws.
    /// </summary>
    [Theory]
    [InlineData(UKFSSTRunner.SST_GHRSST_REMSS, "1", "L2P_GRIDDED/AMSRE/REMSS/2010/005/20100105-AMSRE-REMSS-L2P_GRIDDED_25-amsre_20100105v5-v01.nc.gz")]
    [InlineData(UKFSSTRunner.SST_GHRSST_REMSS_L4, "2", "L4/GLOB/REMSS/mw_ir_OI/2010/005/20100105-REMSS-L4HRfnd-GLOB-v01-fv02-mw_ir_OI.nc.gz")]
    [InlineData(UKFSSTRunner.SST_GHRSST_REMSS_L4, "4", "L4/GLOB/REMSS/mw_ir_OI/2010/005/20100105-REMSS-L4HRfnd-GLOB-v01-fv03-mw_ir_rt_OI.nc.gz")]
    [InlineData(UKFSSTRunner.SST_GHRSST_REMSS_L4, "6", "L4/GLOB/REMSS/mw_ir_OI/2010/005/20100107-REMSS-L4HRfnd-GLOB-v01-fv02-mw_ir_OI.nc.gz")]
    [InlineData(UKFSSTRunner.SST_GHRSST_REMSS_L4, "8", "L4/GLOB/REMSS/mw_ir_OI/2010/005/20100107-REMSS-L4HRfnd-GLOB-v01-fv03-mw_ir_rt_OI.nc.gz")]
    [InlineData(UKFSSTRunner.SST_GHRSST_REMSS_L4, "9", "L4/GLOB/REMSS/mw_ir_OI/2010/005/")]
    [InlineData("L4/OTHER/", "1", null)]
    public void GhrsstAddressesNameTheDatedFileOfEachVersion(string type, string version, string expected)
    {
        // The lambda assigns name only when it runs, so name is read only after url() has been
        // called.
        string name = null;
        Func<string> url = () => UKFSSTRunner.ConvertGhrsstUrl(type, new DateTime(2010, 1, 5), version, out name);
        if (expected == null)
        {
            Assert.Throws<NotSupportedException>(url);
            return;
        }
        Assert.Equal("ftp://podaac.jpl.nasa.gov/allData/ghrsst/data/" + expected, url());
        // The out name is the address's last segment, which for version 9's folder address is the
        // empty string.
        Assert.Equal(expected.Substring(expected.LastIndexOf('/') + 1), name);
    }

    [Fact]
    public void DatFileListsTheGridsOfAPackageAndOfTheLastRunWithRoundedMidDates()
    {
        // Each name holds a start and an end as year and day of year, and the mid-day is rounded
        // up: 2010001 to 2010008 gives day 4.5, hence January 5, and 2010365 to 2011001 gives day
        // 365.5 of 2010, hence 2011-01-01.
        string[] names = { "AG2010001_2010008.xyz", "RS2010027_2010029_sst.xyz", "RS2010040_2010040_sst.xyz", "RS2010365_2011001.xyz" };
        // Grids are packed in reverse order, yet the dat file must list them in the order of
        // names.
        var grids = names.Reverse().Select(n => Path.Combine(dir, n)).ToList();
        foreach (string g in grids)
            File.WriteAllText(g, "10\t200\t20.5\n");
        string package = Path.Combine(dir, "track.SSTZIP");
        DatFileMaker.ZipFiles(grids, package);

        DataTable dt = new DataTable();
        dt.Columns.Add("CompiledDate", typeof(DateTime));
        dt.Columns.Add("Longitude", typeof(double));
        dt.Columns.Add("Latitude", typeof(double));
        dt.Columns.Add("SST", typeof(double));
        dt.Rows.Add(new DateTime(2010, 1, 10), 200.5, 10.25, 21.5);
        // The second row has only a longitude, so four observations are counted: three from the
        // first row and one from the second.
        dt.Rows.Add(new DateTime(2010, 1, 20), 201.0, DBNull.Value, DBNull.Value);
        UKFSSTParams param = new UKFSSTParams();
        param.FixFirst = true; param.FixLast = false;
        string dat = Path.Combine(dir, "ukfsst.dat");

        // Both SST sources must produce the same dat text from the same four grids.
        foreach (string source in new[] { UKFSSTRunner.SST_FROM_FILE, UKFSSTRunner.LAST_SST })
        {
            // "last SST" takes the grids the package left, beside what an http download leaves
            if (source == UKFSSTRunner.LAST_SST)
            {
                File.WriteAllText(UKFSSTDatFileMaker.SST_FOLDER_NAME + "URLOfSSTFiles.txt", "http://host/x.py\n");
                File.Copy(package, UKFSSTDatFileMaker.SST_FOLDER_NAME + "sstdownload.SSTZIP");
            }
            Reporter ipr = new Reporter();
            // lastSSTfileUsed is static and shared between runs, so it is reset in finally even
            // when MakeInput throws.
            UKFSSTDatFileMaker.lastSSTfileUsed = package;
            try
            {
                new UKFSSTDatFileMaker().MakeInput(null, ipr, dt, dat, param, source, "track");
            }
            finally
            {
                UKFSSTDatFileMaker.lastSSTfileUsed = "";
            }
            // The Reporter keeps the last reported error, which becomes the failure message.
            Assert.True(ipr.EndedWithSuccess, ipr.ErrorString);

            string text = File.ReadAllText(dat);
            // Each observation line holds the value, a code 1, 2 or 3 matching longitude, latitude
            // and SST, a flag, and the row number.
            Assert.Contains("#nobs\n 4\n  200.5\t\t1\t\t1\t\t1\n  10.25\t\t2\t\t1\t\t1\n  21.5\t\t3\t\t1\t\t1\n  201\t\t1\t\t0\t\t2\n", text);
            // After the split, the count sits at index 1, the grid paths at 3 to 6, the mid-date
            // heading at 7 and the dates from 8; Skip(8) yielding exactly four dates means no
            // newline follows the last date.
            string[] lines = text.Substring(text.IndexOf("#Number of sst data files")).Split('\n');
            Assert.Equal(" 4", lines[1]);
            Assert.Equal(names.Select(n => UKFSSTDatFileMaker.SST_FOLDER_NAME + n), lines.Skip(3).Take(4));
            Assert.Equal("#Corresponding mid-dates (rounded upwards)", lines[7]);
            Assert.Equal(new[] { "2010 1 5", "2010 1 28", "2010 2 9", "2011 1 1" }, lines.Skip(8));
        }
    }

    [Fact]
    public void NetcdfGridBecomesATextGridOfTheBoxAlsoAcross180()
    {
        // 12 longitudes -165..165 every 30 degrees, 6 latitudes -25..25 every 10; a cell holds
        // lat index + lon index / 100 degrees C; the cells at lat 5 and 15, lon 135 and 165 are land.
        float[] lats = { -25, -15, -5, 5, 15, 25 };
        float[] lons = Enumerable.Range(0, 12).Select(i => -165f + 30 * i).ToArray();
        // A raw cell of i*100+j, scaled by 0.01 and offset by 273.15, comes out of the converter
        // as i + j/100, so latitude 15 (i 4) at longitude -75 (j 3) reads 4.03.
        short[] sst = new short[lats.Length * lons.Length];
        for (int i = 0; i < lats.Length; i++)
            for (int j = 0; j < lons.Length; j++)
                sst[i * lons.Length + j] = (short)(i * 100 + j);
        // -32768 equals the _FillValue given below, which marks these cells as missing.
        foreach (int cell in new[] { 3 * 12 + 10, 3 * 12 + 11, 4 * 12 + 10, 4 * 12 + 11 })
            sst[cell] = -32768;
        // The start_date and stop_date give days 27 and 28, which the output file name
        // RS2010027_2010028_sst.xyz carries.
        byte[] nc = Nc(1, 1, new object[] { "time", 0, "lat", lats.Length, "lon", lons.Length },
            new object[] { "southernmost_latitude", new[] { -25f }, "easternmost_longitude", new[] { 165f },
                "spatial_resolution", "30 degree", "start_date", "2010-01-27", "stop_date", "2010-01-28" },
            new NcVar("lat", new[] { 1 }, lats), new NcVar("lon", new[] { 2 }, lons),
            new NcVar("analysed_sst", new[] { 0, 1, 2 }, sst, "_FillValue", new short[] { -32768 },
                "add_offset", new[] { 273.15f }, "scale_factor", new[] { 0.01f }));
        string gz = Path.Combine(dir, "20100127-grid.nc.gz");
        using (var s = new GZipStream(File.Create(gz), CompressionMode.Compress))
            s.Write(nc, 0, nc.Length);

        MethodInfo convert = typeof(UKFSSTDatFileMaker).GetMethod("ConvertNetcdfToSSTFile", BindingFlags.NonPublic | BindingFlags.Static);
        var files = new List<string>();
        // The arguments after the folder are latitudes -10..10 and longitudes -50..20; the output
        // reaches one 30-degree cell past each edge, giving latitudes -15..15 and longitudes
        // -75..45.
        convert.Invoke(null, new object[] { gz, dir + "/", -10.0, 10.0, -50.0, 20.0, files });
        string grid = Assert.Single(files);
        Assert.Equal("RS2010027_2010028_sst.xyz", Path.GetFileName(grid));
        string[] lines = File.ReadAllLines(grid);
        // rows -15..15 from north to south, columns -75..45 written as 285..45
        Assert.Equal(4 * 5, lines.Length);
        // The last line, latitude -15 (i 1) and longitude 45 (j 7), holds 1.07.
        Assert.Equal("15\t285\t4.03", lines[0]);
        Assert.Equal("-15\t45\t1.07", lines[19]);

        // a box from 150 to 200 east takes 135, 165 and, past 180, -165 and -135 as 195 and 225
        files.Clear();
        convert.Invoke(null, new object[] { gz, dir + "/", -10.0, 10.0, 150.0, 200.0, files });
        lines = File.ReadAllLines(Assert.Single(files));
        // At latitude 15 the land cells at 135 and 165 are left out; -165 becomes 195 with value
        // 4, written without trailing zeros, and -135 becomes 225.
        Assert.Equal(new[] { "15\t195\t4", "15\t225\t4.01", "5\t195\t3", "5\t225\t3.01", "-5\t135\t2.1", "-5\t165\t2.11", "-5\t195\t2" },
            lines.Take(7).ToArray());
        Assert.Equal(4 * 4 - 4, lines.Length);

        // a box holding only land gives no grid
        files.Clear();
        // Latitudes 6..14 and longitudes 140..160 reach only the four land cells, and afterwards
        // the file written earlier under the same name is gone.
        convert.Invoke(null, new object[] { gz, dir + "/", 6.0, 14.0, 140.0, 160.0, files });
        Assert.Empty(files);
        Assert.False(File.Exists(grid));
    }

    // The grids are written with decimal points also where the culture writes decimal commas.
    [Fact]
    public void NetcdfGridIsWrittenWithDecimalPointsInACommaCulture()
    {
        CommaCulture.Run(NetcdfGridBecomesATextGridOfTheBoxAlsoAcross180);
    }

    // The Reynolds server is asked for the box with decimal points also where the culture writes
    // decimal commas.
    [Fact]
    public void ReynoldsAddressHasDecimalPointsInACommaCulture()
    {
        // The arguments are the start and end dates, the latitude range, the longitude range and
        // the server address; days of year count from 0, so January 1 gives day1=0 and January 10
        // gives day2=9, and 40.0 is written as 40.
        MethodInfo url = typeof(UKFSSTDatFileMaker).GetMethod("GetReynoldsSSTURL", BindingFlags.NonPublic | BindingFlags.Static);
        object address = CommaCulture.Run(() => url.Invoke(null, new object[] { new DateTime(2010, 1, 1), new DateTime(2010, 1, 10), -5.5, 40.0, 195.5, 210.25, "http://host/x.py" }));

        Assert.Equal("http://host/x.py?lon1=195.5&lon2=210.25&lat1=-5.5&lat2=40&year1=2010&day1=0&year2=2010&day2=9", address);
    }

    [Fact]
    public void NetCDFReaderReadsHeadersAndBlocksOfClassicFiles()
    {
        foreach (int version in new[] { 1, 2 })
        {
            // two record variables, so each record slice is padded: sst's 9 shorts take 20 bytes
            short[] sst = Enumerable.Range(0, 2 * 3 * 3).Select(i => (short)(i - 5)).ToArray();
            // Here lat is fixed, while time and sst grow along the record dimension, so sst holds
            // two 3x3 slices.
            byte[] nc = Nc(version, 2, new object[] { "time", 0, "lat", 3, "lon", 3 },
                new object[] { "title", "grid", "southernmost_latitude", new[] { -10.5f } },
                new NcVar("lat", new[] { 1 }, new[] { -10.5f, 0f, 10.5f }, "units", "degrees_north"),
                new NcVar("time", new[] { 0 }, new[] { 7, 8 }),
                new NcVar("sst", new[] { 0, 1, 2 }, sst, "_FillValue", new short[] { -1 }, "scale_factor", new[] { 0.5f }));
            string file = Path.Combine(dir, "f" + version + ".nc");
            File.WriteAllBytes(file, nc);

            NetCDFReader reader = new NetCDFReader(file);
            reader.ImportFile();
            Assert.Equal("grid", new string((char[])reader.GetAttribute("title")));
            Assert.Equal(new[] { -10.5f }, reader.GetAttribute("southernmost_latitude"));
            // units belongs to lat, not to the file, so the file-level lookup finds nothing.
            Assert.Null(reader.GetAttribute("units"));
            Assert.Null(reader.GetVariable("analysed_sst"));
            NetCDFVar lat = reader.GetVariable("lat");
            Assert.Equal(new[] { -10.5f, 0f, 10.5f }, lat.GetData());
            Assert.Equal("degrees_north", new string((char[])lat.GetAttribute("units")));
            Assert.Equal(new[] { 7, 8 }, reader.GetVariable("time").GetData());
            NetCDFVar v = reader.GetVariable("sst");
            Assert.Equal(new short[] { -1 }, v.GetAttribute("_FillValue"));
            Assert.Equal(new[] { 0.5f }, v.GetAttribute("scale_factor"));
            // Start (1,1,1) with count (1,2,2) reads record 1, rows 1..2 and columns 1..2: flat
            // index 9+3+1 = 13 holds 13-5 = 8, followed by 9, 11 and 12.
            short[,,] block = (short[,,])v.GetData(new[] { 1, 1, 1 }, new[] { 1, 2, 2 });
            Assert.Equal(new short[,,] { { { 8, 9 }, { 11, 12 } } }, block);
            Assert.Equal(sst, v.GetData());
        }
        string notNc = Path.Combine(dir, "g.nc");
        File.WriteAllText(notNc, "HDF5 file");
        // Without the classic netCDF magic bytes at its start, the file is refused.
        Assert.Throws<InvalidDataException>(() => new NetCDFReader(notNc).ImportFile());
    }

    /// <summary>
    /// Dims holds indexes into Nc's dimension name/length list, not lengths, and Atts holds name,
    /// value pairs.
    /// </summary>
    private sealed class NcVar
    {
        public readonly string Name;
        public readonly int[] Dims;
        public readonly Array Data;
        public readonly object[] Atts;

        public NcVar(string name, int[] dims, Array data, params object[] atts)
        {
            Name = name; Dims = dims; Data = data; Atts = atts;
        }
    }

    /// <summary>
    /// A classic netCDF file (version 1, or 2 with 64-bit offsets). dims and atts are name, value
    /// pairs; a dimension of length 0 is the record dimension; text attributes are strings.
    /// </summary>
    private static byte[] Nc(int version, int numRecs, object[] dims, object[] atts, params NcVar[] vars)
    {
        // A variable counts as a record variable when its first dimension has length 0; vsize is
        // its byte size per record, or in total otherwise, padded to four.
        Func<NcVar, bool> isRecord = v => v.Dims.Length > 0 && (int)dims[2 * v.Dims[0] + 1] == 0;
        Func<NcVar, int> vsize = v => Pad4(Size(v.Data) * v.Data.Length / (isRecord(v) ? numRecs : 1));
        // The first pass writes zero offsets to a throwaway stream only to learn the header
        // length; offset fields have a fixed width, so the real offsets leave that length
        // unchanged.
        int headerSize = Header(new MemoryStream(), version, numRecs, dims, atts, vars, new long[vars.Length]);
        long[] begins = new long[vars.Length];
        long next = headerSize;
        // Fixed variables follow the header back to back, and record variables come after them at
        // offsets within the first record; in the reader test, lat takes 12 bytes, then time 4 and
        // sst 20, so a record spans 24 bytes.
        for (int i = 0; i < vars.Length; i++)
            if (!isRecord(vars[i])) { begins[i] = next; next += vsize(vars[i]); }
        NcVar[] recVars = vars.Where(isRecord).ToArray();
        // a single record variable is not padded within a record
        Func<NcVar, int> stride = v => recVars.Length == 1 ? Size(v.Data) * v.Data.Length / numRecs : vsize(v);
        for (int i = 0; i < vars.Length; i++)
            if (isRecord(vars[i])) { begins[i] = next; next += stride(vars[i]); }

        MemoryStream s = new MemoryStream();
        Header(s, version, numRecs, dims, atts, vars, begins);
        foreach (NcVar v in vars.Where(v => !isRecord(v)))
            Values(s, v.Data, 0, v.Data.Length, true);
        // All fixed data is written first, then each record's slice of every record variable in
        // turn; a lone record variable is written unpadded, matching stride.
        for (int r = 0; r < numRecs; r++)
            foreach (NcVar v in recVars)
            {
                int n = v.Data.Length / numRecs;
                Values(s, v.Data, r * n, n, recVars.Length > 1);
            }
        return s.ToArray();
    }

    /// <summary>
    /// Writes the magic bytes with the version, the record count, the dimensions and the global
    /// attributes, then each variable's name, dimension ids, attributes, type, padded size and
    /// offset; the returned length serves Nc as the header size.
    /// </summary>
    private static int Header(MemoryStream s, int version, int numRecs, object[] dims, object[] atts, NcVar[] vars, long[] begins)
    {
        s.Write(new byte[] { (byte)'C', (byte)'D', (byte)'F', (byte)version }, 0, 4);
        Int(s, numRecs);
        // 10 and 11 are the classic format's tags for the dimension and variable lists, each
        // followed by its element count.
        Int(s, 10); Int(s, dims.Length / 2);
        for (int i = 0; i < dims.Length; i += 2) { Name(s, (string)dims[i]); Int(s, (int)dims[i + 1]); }
        Atts(s, atts);
        Int(s, 11); Int(s, vars.Length);
        for (int i = 0; i < vars.Length; i++)
        {
            NcVar v = vars[i];
            Name(s, v.Name);
            Int(s, v.Dims.Length);
            foreach (int d in v.Dims) Int(s, d);
            Atts(s, v.Atts);
            Int(s, Type(v.Data));
            bool record = (int)dims[2 * v.Dims[0] + 1] == 0;
            Int(s, Pad4(Size(v.Data) * v.Data.Length / (record ? numRecs : 1)));
            // Version 2 offsets take eight bytes, high word first.
            if (version == 2) Int(s, (int)(begins[i] >> 32));
            Int(s, (int)begins[i]);
        }
        return (int)s.Length;
    }

    private static void Atts(MemoryStream s, object[] atts)
    {
        // 12 tags a non-empty attribute list, and an empty list is written as two zero words.
        Int(s, atts.Length == 0 ? 0 : 12); Int(s, atts.Length / 2);
        for (int i = 0; i < atts.Length; i += 2)
        {
            Name(s, (string)atts[i]);
            // A string becomes a char array, so it gets the text type and one byte per character.
            Array a = atts[i + 1] as Array ?? ((string)atts[i + 1]).ToCharArray();
            Int(s, Type(a)); Int(s, a.Length);
            Values(s, a, 0, a.Length, true);
        }
    }

    private static void Name(MemoryStream s, string name)
    {
        Int(s, name.Length);
        Values(s, name.ToCharArray(), 0, name.Length, true);
    }

    private static void Int(MemoryStream s, int v)
    {
        s.Write(new[] { (byte)(v >> 24), (byte)(v >> 16), (byte)(v >> 8), (byte)v }, 0, 4);
    }

    /// <summary>
    /// Each element is written big-endian, with BitConverter's bytes reversed on little-endian
    /// machines and a char written as its low byte; padding fills the stream to a multiple of four.
    /// </summary>
    private static void Values(MemoryStream s, Array a, int from, int count, bool pad)
    {
        for (int i = from; i < from + count; i++)
        {
            object o = a.GetValue(i);
            byte[] b = o is char ? new[] { (byte)(char)o } : o is short ? BitConverter.GetBytes((short)o)
                : o is int ? BitConverter.GetBytes((int)o) : BitConverter.GetBytes((float)o);
            if (BitConverter.IsLittleEndian) Array.Reverse(b);
            s.Write(b, 0, b.Length);
        }
        while (pad && s.Length % 4 != 0) s.WriteByte(0);
    }

    /// <summary>
    /// These are the classic type codes: 2 text, 3 short, 4 int and 5 float, with any other array
    /// labelled float.
    /// </summary>
    private static int Type(Array a)
    {
        return a is char[] ? 2 : a is short[] ? 3 : a is int[] ? 4 : 5;
    }

    private static int Size(Array a)
    {
        return a is char[] ? 1 : a is short[] ? 2 : 4;
    }

    private static int Pad4(int n)
    {
        // Rounds up to a multiple of four, so 18 becomes 20.
        return (n + 3) / 4 * 4;
    }

    /// <summary>
    /// Stands in for the progress interface: it keeps the last error, answers every question with
    /// No or Cancel and never requests cancelling, so MakeInput runs unattended.
    /// </summary>
    private sealed class Reporter : IProgressReporter
    {
        public bool EndedWithSuccess { get { return ErrorString == null; } }
        public string ErrorString { get; set; }
        public void ReportError(string errorMessage) { ErrorString = errorMessage; }
        public void OperationSuccess() { }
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
}
