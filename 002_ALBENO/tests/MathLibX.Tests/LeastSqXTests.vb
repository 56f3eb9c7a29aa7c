Imports Xunit

Public Class LeastSqXTests

    <Fact>
    Public Sub PolyfitFindsALineAtTheCallersDayOffsetsAndRefusesTooFewPoints()
        ' Twilight samples a few minutes apart, 150 days after the plot start, as FitDawnDusk makes them.
        Dim x(200) As Double, y(200) As Double, c(4) As Double, fit As Double
        For i As Integer = 0 To 9
            x(i) = 150.75 + i * 0.002
            y(i) = -4.5 + 30 * x(i)
        Next
        Dim lsq As New LeastSqX()
        lsq.polyfit(10, 2, x, y, c, fit)
        Assert.Equal(-4.5, c(0), 5)
        Assert.Equal(30.0, c(1), 6)
        Assert.True(fit < 0.000000001)
        ' An outlier makes the fit measure larger: callers keep the fit with the lower one.
        y(3) += 0.5
        Dim worse As Double
        lsq.polyfit(10, 2, x, y, c, worse)
        Assert.True(worse > 0.1)
        Assert.ThrowsAny(Of Exception)(Sub() lsq.polyfit(1, 2, x, y, c, fit))
    End Sub

    ' LLZenithFunction of the program, exponential model (Model 0) with MinLL 10.
    Private Shared Function LLZenith(ByVal X As Double, ByVal co() As Double, ByVal numco As Long) As Double
        Return 10 + co(2) * Math.Exp(-Math.Exp((X - co(0)) * co(1)))
    End Function

    <Fact>
    Public Sub FitDataRecoversTheZenithCurveFromTheCallersStart()
        Dim x(200) As Double, y(200) As Double, sig(200) As Double
        Dim truth() As Double = {93.5, 0.25, 180}
        Dim n As Integer = 0
        For z As Double = 85 To 105 Step 0.5
            x(n) = z
            ' Rounding to whole levels, as the tag records them.
            y(n) = Math.Round(LLZenith(z, truth, 3))
            n += 1
        Next
        Dim co() As Double = {97, 0.15, 190 - 10, 0, 0, 0}, covar(3, 3) As Double, chisq As Double, last As Double
        Dim lsq As New LeastSqX()
        lsq.FitData(n, 3, x, y, sig, AddressOf LLZenith, co, covar, chisq, last)
        Assert.Equal(93.5, co(0), 1)
        Assert.Equal(0.25, co(1), 2)
        Assert.Equal(180.0, co(2), 0)
        Dim sum As Double = 0
        For i As Integer = 0 To n - 1
            sum += (y(i) - LLZenith(x(i), co, 3)) ^ 2
        Next
        Assert.Equal(sum, chisq, 6)
        Assert.True(chisq < n * 0.25)
        For i As Integer = 0 To 2
            Assert.True(covar(i, i) > 0)
            Assert.Equal(covar(i, (i + 1) Mod 3), covar((i + 1) Mod 3, i), 9)
        Next
    End Sub

    <Fact>
    Public Sub FitDataRaisesAnErrorWhenTheDataCannotFixTheCoefficients()
        ' Every sample at one zenith: slope and midpoint cannot both be found.
        Dim x(200) As Double, y(200) As Double, sig(200) As Double
        For i As Integer = 0 To 9
            x(i) = 95 : y(i) = 60
        Next
        Dim co() As Double = {97, 0.15, 50}, covar(3, 3) As Double, chisq As Double, last As Double
        Assert.ThrowsAny(Of Exception)(Sub() Call New LeastSqX().FitData(10, 3, x, y, sig, AddressOf LLZenith, co, covar, chisq, last))
    End Sub

End Class
