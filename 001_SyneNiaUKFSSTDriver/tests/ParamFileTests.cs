/*
 * Tests how filter parameters are saved, loaded and parsed: XML round trips in which the loader
 * picks the parameter class from the file, and the par and std text files a filter run leaves. Par
 * and Std are shared fixtures, and each test fills the par header's gradient slot through
 * string.Format. VarFlag is set before parsing because it decides which variance terms are read.
 */
using System;
using System.IO;
using SyneNia.UKFSSTDriver;
using Xunit;

public class ParamFileTests
{
    private static string Write(string text)
    {
        string file = Path.GetTempFileName();
        File.WriteAllText(file, text);
        return file;
    }

    [Fact]
    public void SavedParametersLoadBackAsTheSameTypeAndValues()
    {
        string file = Path.GetTempFileName();
        KFTrackParam kf = new KFTrackParam { U = 1.5, SY = 2.25, VarFlag = KFilterParam.SOLSTICE, DActive = false, VScale = 3 };
        kf.SaveToXML(file);
        // Both saves overwrite one file, so the class that comes back is chosen from the file's
        // content.
        KFTrackParam kfBack = Assert.IsType<KFTrackParam>(KFilterParam.LoadFromXML(file));
        // Elements are compared with Equals, so VScale, set from the int 3, must come back as the
        // double 3.0.
        Assert.Equal(new object[] { 1.5, 2.25, KFilterParam.SOLSTICE, false, 3.0 }, new object[] { kfBack.U, kfBack.SY, kfBack.VarFlag, kfBack.DActive, kfBack.VScale });

        UKFSSTParams uk = new UKFSSTParams { BSST = 0.7, R = 150, RActive = true, FixFirst = true };
        uk.SaveToXML(file);
        UKFSSTParams ukBack = Assert.IsType<UKFSSTParams>(KFilterParam.LoadFromXML(file));
        Assert.Equal(new object[] { 0.7, 150.0, true, true }, new object[] { ukBack.BSST, ukBack.R, ukBack.RActive, ukBack.FixFirst });
    }

    [Fact]
    public void AFileWithNeitherRootNameIsRefused()
    {
        Assert.Throws<ApplicationException>(() => KFilterParam.LoadFromXML(Write("<?xml version=\"1.0\"?>\n<Other />\n")));
        // A missing file surfaces as FileNotFoundException, not as the ApplicationException given
        // for a wrong root.
        Assert.Throws<FileNotFoundException>(() => KFilterParam.LoadFromXML(Path.Combine(Path.GetTempPath(), "no-such-param.xml")));
    }

    /// <summary>
    /// The header says 9 parameters though thirteen values follow, and NumParams takes the header's
    /// 9; vx, vy, vsst and radius fill SX, SY, SSST and R.
    /// </summary>
    private const string Par =
        "# Number of parameters = 9 Objective function value = 123.5 Maximum gradient component = {0}\n" +
        "# uu:\n0.5\n# vv:\n-0.25\n# D:\n100\n# bx:\n0.1\n# by:\n0.2\n# vx:\n1.5\n# vy:\n2.5\n" +
        "# a0:\n0.01\n# b0:\n0.02\n# bsst:\n0.3\n# vsst:\n0.4\n# radius:\n180\n# vscale:\n1.25\n";

    private const string Std =
        "index name value std.dev\n1 uu 0.5 0.05\n2 vv -0.25 0.025\n3 D 100 10\n4 a0 0.01 0.001\n5 b0 0.02 0.002\n" +
        "6 bsst 0.3 0.03\n7 vsst 0.4 0.04\n8 vscale 1.25 0.125\n";

    [Fact]
    public void AParAndStdPairFillTheUKFSSTParameters()
    {
        UKFSSTParams p = new UKFSSTParams { VarFlag = KFilterParam.SOLSTICE };
        p.ParseParFile(Write(string.Format(Par, "4.2e-05")));
        p.ParseStdFile(Write(Std));

        Assert.Equal(9, p.NumParams);
        Assert.Equal(123.5, p.NegLogLike);
        Assert.Equal(4.2e-05, p.MaxGradComp);
        // A gradient of 4.2e-05 passes the convergence test that 0.5 fails in the test below.
        Assert.True(p.Converges);
        Assert.Equal(new[] { 0.5, -0.25, 100, 0.1, 0.2, 1.5, 2.5, 0.01, 0.02, 0.3, 0.4, 180 },
            new[] { p.U, p.V, p.D, p.BX, p.BY, p.SX, p.SY, p.A0, p.B0, p.BSST, p.SSST, p.R });
        Assert.Equal(new[] { 0.05, 0.025, 10, 0.001, 0.002, 0.03, 0.04 },
            new[] { p.UStdDev, p.VStdDev, p.DStdDev, p.A0StdDev, p.B0StdDev, p.BSSTStdDev, p.SSSTStdDev });
    }

    // The filters write decimal points, which are read as such also where the culture writes
    // decimal commas.
    [Fact]
    public void AParAndStdPairAreReadInACommaCulture()
    {
        CommaCulture.Run(AParAndStdPairFillTheUKFSSTParameters);
    }

    [Fact]
    public void AGradientAboveTheCriterionDoesNotConverge()
    {
        KFTrackParam p = new KFTrackParam();
        p.ParseParFile(Write(string.Format(Par, "0.5")));
        Assert.False(p.Converges);
        Assert.Equal(0.5, p.MaxGradComp);
    }

    [Theory]
    [InlineData(KFilterParam.UNIFORM, double.NaN, double.NaN, 7.0)]
    [InlineData(KFilterParam.SOLSTICE, 0.01, 0.02, 7.0)]
    [InlineData(KFilterParam.DAILY, double.NaN, double.NaN, 7.0)]
    [InlineData(KFilterParam.SPECIFIED, double.NaN, double.NaN, 1.25)]
    public void TheVarFlagDecidesWhichVarianceTermsAreRead(int varFlag, double a0, double b0, double vScale)
    {
        // VScale starts at 7 to show whether parsing replaces it: only SPECIFIED takes 1.25 and
        // its deviation 0.125, and only SOLSTICE reads A0 and B0, which stay NaN otherwise.
        KFTrackParam p = new KFTrackParam { VarFlag = varFlag, VScale = 7 };
        p.ParseParFile(Write(string.Format(Par, "1e-05")));
        p.ParseStdFile(Write(Std));
        Assert.Equal(varFlag, p.VarFlag);
        Assert.Equal(a0, p.A0);
        Assert.Equal(b0, p.B0);
        Assert.Equal(vScale, p.VScale);
        Assert.Equal(varFlag == KFilterParam.SPECIFIED ? 0.125 : 0, p.VScaleStdDev);
    }

    [Fact]
    public void AParFileWithoutItsHeaderOrMissingIsAnError()
    {
        // The name/value lines alone are refused when the header line is missing.
        Assert.Throws<ApplicationException>(() => new UKFSSTParams().ParseParFile(Write("# uu:\n0.5\n")));
        Assert.Throws<FileNotFoundException>(() => new UKFSSTParams().ParseParFile(Path.Combine(Path.GetTempPath(), "no-such.par")));
    }
}
