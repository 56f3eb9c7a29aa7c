/*
 * Checks KFilterRunner's CSV and KML exporters and DatFileMaker's zip, unzip and gunzip helpers.
 * Every test works on files in new temporary folders. The expected strings set the formats: the
 * CSV header and date style, KML coordinates, the sorting and filtering of unzipped names, and
 * refusal of zip entries that leave the target folder.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using ICSharpCode.SharpZipLib.GZip;
using ICSharpCode.SharpZipLib.Zip;
using SyneNia.UKFSSTDriver;
using Xunit;

public class ExportAndPackageTests
{
    private static string NewFolder()
    {
        // A random folder name keeps the tests apart. The trailing separator lets file names be
        // appended directly.
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        Directory.CreateDirectory(dir);
        return dir;
    }

    [Fact]
    public void ExportToCSVWritesTheTablesSideBySideAndFillsShortOnesWithNaN()
    {
        DataSet ds = new DataSet();
        DataTable mpt = ds.Tables.Add(KFilterRunner.TABLE_MOST_PROBABLE_TRACK);
        mpt.Columns.Add("CompiledDate", typeof(DateTime));
        mpt.Columns.Add("Latitude", typeof(double));
        mpt.Columns.Add("Psmooth11", typeof(double));
        mpt.Rows.Add(new DateTime(2005, 3, 15), 10.5, 1.0);
        mpt.Rows.Add(new DateTime(2005, 3, 16), 11.25, 1.0);
        DataTable pred = ds.Tables.Add(KFilterRunner.TABLE_PREDICTED_TRACK);
        pred.Columns.Add("Longitude", typeof(double));
        pred.Rows.Add(200.5);

        string file = Path.GetTempFileName();
        KFilterRunner.ExportToCSV(ds, "Track", file);

        Assert.Equal(new[] { ";Track", "Date,MostProbTrackLatitude,PredTrackLongitude", "15-Mar-2005,10.5,200.5", "16-Mar-2005,11.25,NaN" },
            File.ReadAllLines(file));
    }

    [Fact]
    public void ExportToKMLWritesOneTrackPerPositionTable()
    {
        DataSet ds = new DataSet();
        DataTable mpt = ds.Tables.Add(KFilterRunner.TABLE_MOST_PROBABLE_TRACK);
        mpt.Columns.Add("Latitude", typeof(double));
        mpt.Columns.Add("Longitude", typeof(double));
        // Longitude 200 is expected back as -160, while 170 stays 170.
        mpt.Rows.Add(10.5, 200.0);
        mpt.Rows.Add(11.0, 170.0);
        // A table without position columns, which must produce no Placemark, hence the count of 1.
        ds.Tables.Add("SeaSurfaceTemp").Columns.Add("o");

        string file = Path.GetTempFileName();
        KFilterRunner.ExportToKML(ds, "GLS Tracks", file);

        System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
        doc.Load(file);
        System.Xml.XmlNamespaceManager ns = new System.Xml.XmlNamespaceManager(doc.NameTable);
        ns.AddNamespace("k", "http://www.opengis.net/kml/2.2");
        Assert.Equal("GLS Tracks", doc.SelectSingleNode("/k:kml/k:Document/k:name", ns).InnerText);
        System.Xml.XmlNodeList tracks = doc.SelectNodes("//k:Placemark", ns);
        Assert.Equal(1, tracks.Count);
        // The value 11.0 is written as "11" under the invariant culture.
        Assert.Equal("-160,10.5,0 170,11,0", tracks[0].SelectSingleNode("k:LineString/k:coordinates", ns).InnerText);
    }

    [Fact]
    public void ZippedFilesUnzipBackSortedWithTheirContents()
    {
        string src = NewFolder();
        File.WriteAllText(src + "RS2005074_2005081.txt", "10\t200\t25.5");
        File.WriteAllText(src + "AG2005066_2005073.txt", "11\t201\t24.5");
        File.WriteAllText(src + "Schema.ini", "[x]");
        string zip = src + "package";
        // Schema.ini is zipped along with the two data files. The archive name is given without
        // ".zip", which the later read adds.
        DatFileMaker.ZipFiles(new List<string> { src + "RS2005074_2005081.txt", src + "AG2005066_2005073.txt", src + "Schema.ini" }, zip);

        string dest = NewFolder();
        // Passing true is followed by the check that the archive is gone afterwards.
        IList<string> files = DatFileMaker.UnZipFiles(zip + ".zip", dest, true);

        // Expected sorted by name, with AG before RS, and without Schema.ini.
        Assert.Equal(new[] { dest + "AG2005066_2005073.txt", dest + "RS2005074_2005081.txt" }, files);
        Assert.Equal("10\t200\t25.5", File.ReadAllText(files[1]));
        Assert.False(File.Exists(zip + ".zip"));
    }

    // Zipping leaves no input file open, so a file can be written again right after.
    [Fact]
    public void ZippedFilesCanBeWrittenAgainRightAfter()
    {
        string src = NewFolder();
        File.WriteAllText(src + "RS2005074_2005081.txt", "10\t200\t25.5");
        DatFileMaker.ZipFiles(new List<string> { src + "RS2005074_2005081.txt" }, src + "package");

        File.WriteAllText(src + "RS2005074_2005081.txt", "11\t201\t24.5");

        Assert.Equal("11\t201\t24.5", File.ReadAllText(src + "RS2005074_2005081.txt"));
    }

    [Fact]
    public void AZipEntryOutsideTheFolderIsRefused()
    {
        string dir = NewFolder();
        string zip = dir + "evil.zip";
        // A hand-built archive whose one entry climbs out of the destination with "../".
        using (ZipOutputStream s = new ZipOutputStream(File.Create(zip)))
        {
            s.PutNextEntry(new ZipEntry("../escaped.txt"));
            byte[] data = Encoding.ASCII.GetBytes("x");
            s.Write(data, 0, data.Length);
        }
        string dest = dir + "out" + Path.DirectorySeparatorChar;
        // Unzipping must throw and must leave no file beside the destination folder.
        Assert.Throws<InvalidDataException>(() => DatFileMaker.UnZipFiles(zip, dest, false));
        Assert.False(File.Exists(dir + "escaped.txt"));
    }

    [Fact]
    public void UnGZipFileWritesTheFileWithoutItsSuffix()
    {
        string dir = NewFolder();
        string gz = dir + "grid.nc.gz";
        using (GZipOutputStream s = new GZipOutputStream(File.Create(gz)))
        {
            byte[] data = Encoding.ASCII.GetBytes("CDF grid");
            s.Write(data, 0, data.Length);
        }
        string dest = dir + "nc" + Path.DirectorySeparatorChar;
        // The destination folder does not exist yet. The result drops the ".gz" suffix, and
        // passing true is followed by the check that the .gz is deleted.
        string result = DatFileMaker.UnGZipFile(gz, dest, true);
        Assert.Equal(dest + "grid.nc", result);
        Assert.Equal("CDF grid", File.ReadAllText(result));
        Assert.False(File.Exists(gz));
    }
}
