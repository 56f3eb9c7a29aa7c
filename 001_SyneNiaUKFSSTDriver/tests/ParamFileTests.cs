using System;
using System.IO;
using SyneNia.UKFSSTDriver;
using Xunit;

public class ParamFileTests
{
    [Fact]
    public void SavedKFTrackParametersLoadBackAsTheSameTypeAndValues()
    {
        string file = Path.GetTempFileName();
        KFTrackParam p = new KFTrackParam();
        p.U = 1.5; p.SY = 2.25; p.VarFlag = KFilterParam.SOLSTICE; p.DActive = false;
        p.SaveToXML(file);

        KFTrackParam back = Assert.IsType<KFTrackParam>(KFilterParam.LoadFromXML(file));
        Assert.Equal(1.5, back.U);
        Assert.Equal(2.25, back.SY);
        Assert.Equal(KFilterParam.SOLSTICE, back.VarFlag);
        Assert.False(back.DActive);
    }
}
