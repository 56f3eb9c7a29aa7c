using System;
using System.Data;
using System.IO;
using SyneNia.UKFSSTDriver;
using Xunit;

// Reads go through the ODBC text driver registered in $ODBCSYSINI/odbcinst.ini.
public class ReadInputFileTests
{
    private static DataTable Read(string csv, string name = "track.csv")
    {
        string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        string file = Path.Combine(dir, name);
        Directory.CreateDirectory(Path.GetDirectoryName(file));
        File.WriteAllText(file, csv);
        DataSet ds = new DataSet();
        try { KFilterRunner.ReadInputFile(file, ds); }
        finally { Directory.Delete(dir, true); }
        return ds.Tables[KFilterRunner.TABLE_NOMINAL_TRACK];
    }

    // Each header form the code dates rows from; the second row's date is null where it is no date.
    [Theory]
    [InlineData("Year,Month,Day,Long,Lat,SSTTemp\n2005,3,15,-10.5,20.25,18.5\n2005,13,16,-11,21,18\n", "2005-03-15 00:00:00", null)]
    [InlineData("Date / Time,Longitude,Latitude,SST\n2005-03-15 04:35:00,-10.5,20.25,18.5\n2005-03-16 05:10:20,-11,21,18\n", "2005-03-15 04:35:00", "2005-03-16 05:10:20")]
    [InlineData("Date,Time,Longitude,Latitude,dawnSST\n3/15/2005,04:35:00,-10.5,20.25,18.5\n3/45/2005,05:10:20,-11,21,18\n3/17/2005,06:00:00,-12,22,19\n", "2005-03-15 04:35:00", null)]
    [InlineData("Date,Longitude,Latitude,SST\n3/7/2012 1:05:00 PM,-10.5,20.25,18.5\nnot a date,-11,21,18\n", "2012-03-07 13:05:00", null)]
    [InlineData("Day,Time,Longitude,Latitude,SST\n3/15/2005,04:35:00,-10.5,20.25,18.5\n3/16/2005,17:10:20,-11,21,18\n", "2005-03-15 04:35:00", "2005-03-16 17:10:20")]
    public void EachHeaderFormGivesCompiledDatesAndSharedColumns(string csv, string first, string second)
    {
        DataTable dt = Read(csv);

        Assert.Equal(csv.Split('\n').Length - 2, dt.Rows.Count);
        Assert.Equal(first, ((DateTime)dt.Rows[0][KFilterRunner.COL_COMPOSITE_DATE]).ToString("yyyy-MM-dd HH:mm:ss"));
        object d2 = dt.Rows[1][KFilterRunner.COL_COMPOSITE_DATE];
        Assert.Equal(second, d2 is DateTime ? ((DateTime)d2).ToString("yyyy-MM-dd HH:mm:ss") : null);
        Assert.Equal(349.5, Convert.ToDouble(dt.Rows[0][KFilterRunner.COL_LONGITUDE]));
        Assert.Equal(20.25, Convert.ToDouble(dt.Rows[0][KFilterRunner.COL_LATITUDE]));
        Assert.Equal(18.5, Convert.ToDouble(dt.Rows[0][KFilterRunner.COL_SST]));
    }

    // A single Date column that the driver types as dates is dated also where the culture is not en-US.
    [Fact]
    public void DatesTypedByTheDriverAreReadInAnyCulture()
    {
        DataTable dt = CommaCulture.Run(() => Read("Date,Longitude,Latitude,SST\n3/7/2012 1:05:00 PM,-10.5,20.25,18.5\n3/8/2012 2:10:00 AM,-11,21,18\n"));

        Assert.Equal(new DateTime(2012, 3, 7, 13, 5, 0), dt.Rows[0][KFilterRunner.COL_COMPOSITE_DATE]);
        Assert.Equal(new DateTime(2012, 3, 8, 2, 10, 0), dt.Rows[1][KFilterRunner.COL_COMPOSITE_DATE]);
    }

    // A *.GPE.csv track is read through a copy beside it, also in a folder whose path has capitals.
    [Fact]
    public void AGpeTrackInAFolderWithCapitalsIsRead()
    {
        DataTable dt = Read("Date / Time,Longitude,Latitude,SST\n2005-03-15 04:35:00,-10.5,20.25,18.5\n", Path.Combine("Data", "Bluefin.GPE.csv"));

        Assert.Equal(1, dt.Rows.Count);
        Assert.Equal(20.25, Convert.ToDouble(dt.Rows[0][KFilterRunner.COL_LATITUDE]));
    }
}
