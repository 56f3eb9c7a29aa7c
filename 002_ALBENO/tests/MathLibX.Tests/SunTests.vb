Imports Xunit

Public Class SunTests

    ' Almanac values for 1992 October 13.0: apparent declination -7.78507 degrees, equation of
    ' time +13 min 42.7 s (Meeus, Astronomical Algorithms, examples 25.a and 28.a).
    Private Const Decl As Double = -7.78507
    Private Const EqTime As Double = 13 + 42.7 / 60
    Private Shared ReadOnly Day As New Date(1992, 10, 13, 0, 0, 0)

    <Fact>
    Public Sub SolarZenithAtAKnownPlaceAndTimeMatchesTheAlmanac()
        Dim lat As Double = 40, lon As Double = -75
        Dim h As Double = ((EqTime + 4 * lon) / 4 - 180) * Math.PI / 180
        Dim r As Double = Math.PI / 180
        Dim expected As Double = Math.Acos(Math.Sin(lat * r) * Math.Sin(Decl * r) + Math.Cos(lat * r) * Math.Cos(Decl * r) * Math.Cos(h)) / r
        Assert.InRange(solarzenith(lat, lon, Day, False), expected - 0.03, expected + 0.03)
    End Sub

    <Fact>
    Public Sub SunriseAndSunsetFallOnTheLocalDayAtTheAskedZenith()
        ' On the equator the sun crosses zenith 90 six hours from local noon, whatever its
        ' declination: 03:46:17 UTC at 30 E, less the equation of time.
        Dim rise As Date = sunrise(0, 30, Day.AddHours(4), 90)
        Assert.InRange(rise, New Date(1992, 10, 13, 3, 45, 50), New Date(1992, 10, 13, 3, 46, 40))
        ' At 120 W the evening of October 12 (local) ends after midnight UTC.
        Dim dusk As Date = sunset(0, -120, Day.AddHours(1), 90)
        Assert.InRange(dusk, New Date(1992, 10, 13, 1, 45, 50), New Date(1992, 10, 13, 1, 46, 40))
        ' Off the equator the declination counts: the time found has the sun at that zenith.
        Dim civil As Date = sunset(55, 10, Day.AddHours(16), 96)
        Assert.InRange(solarzenith(55, 10, civil, False), 95.99F, 96.01F)
        Assert.InRange(civil, Day.AddHours(16), Day.AddHours(18))
    End Sub

    <Fact>
    Public Sub SunriseAndSunsetRaiseAnErrorInPolarNightAndPolarDay()
        Assert.ThrowsAny(Of Exception)(Function() sunrise(80, 0, New Date(1992, 12, 21), 96))
        Assert.ThrowsAny(Of Exception)(Function() sunset(80, 0, New Date(1992, 6, 21), 90))
    End Sub

End Class
