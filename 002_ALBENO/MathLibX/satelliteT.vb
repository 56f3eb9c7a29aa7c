''' <summary>
''' The sun's position (NOAA solar calculator equations, after Meeus). Times are UTC, latitudes
''' north and longitudes east positive, angles in degrees.
''' </summary>
Public Module satelliteT

    Private Const Rad As Double = Math.PI / 180

    ' Declination (degrees) and equation of time (minutes) at time t.
    Private Sub SunAt(ByVal t As Date, ByRef decl As Double, ByRef eqTime As Double)
        Dim jc As Double = (t.ToOADate() + 2415018.5 - 2451545.0) / 36525
        Dim l0 As Double = (280.46646 + jc * (36000.76983 + jc * 0.0003032)) Mod 360
        Dim m As Double = 357.52911 + jc * (35999.05029 - 0.0001537 * jc)
        Dim e As Double = 0.016708634 - jc * (0.000042037 + 0.0000001267 * jc)
        Dim c As Double = Math.Sin(m * Rad) * (1.914602 - jc * (0.004817 + 0.000014 * jc)) +
            Math.Sin(2 * m * Rad) * (0.019993 - 0.000101 * jc) + Math.Sin(3 * m * Rad) * 0.000289
        Dim omega As Double = 125.04 - 1934.136 * jc
        Dim lambda As Double = l0 + c - 0.00569 - 0.00478 * Math.Sin(omega * Rad)
        Dim eps As Double = 23 + (26 + (21.448 - jc * (46.815 + jc * (0.00059 - jc * 0.001813))) / 60) / 60 +
            0.00256 * Math.Cos(omega * Rad)
        decl = Math.Asin(Math.Sin(eps * Rad) * Math.Sin(lambda * Rad)) / Rad
        Dim y As Double = Math.Tan(eps * Rad / 2) ^ 2
        eqTime = 4 / Rad * (y * Math.Sin(2 * l0 * Rad) - 2 * e * Math.Sin(m * Rad) +
            4 * e * y * Math.Sin(m * Rad) * Math.Cos(2 * l0 * Rad) -
            0.5 * y * y * Math.Sin(4 * l0 * Rad) - 1.25 * e * e * Math.Sin(2 * m * Rad))
    End Sub

    ''' <summary>
    ''' The sun's zenith angle at lat, lon at time t. With refraction True the apparent angle
    ''' (corrected for atmospheric refraction) is returned, otherwise the geometric one.
    ''' </summary>
    Public Function solarzenith(ByVal lat As Double, ByVal lon As Double, ByVal t As Date, ByVal refraction As Boolean) As Single
        Dim decl, eqTime As Double
        SunAt(t, decl, eqTime)
        Dim hourAngle As Double = (t.TimeOfDay.TotalMinutes + eqTime + 4 * lon) / 4 - 180
        Dim cz As Double = Math.Sin(lat * Rad) * Math.Sin(decl * Rad) +
            Math.Cos(lat * Rad) * Math.Cos(decl * Rad) * Math.Cos(hourAngle * Rad)
        Dim z As Double = Math.Acos(Math.Max(-1, Math.Min(1, cz))) / Rad
        If refraction Then z -= RefractionAt(90 - z)
        Return CSng(z)
    End Function

    ' Atmospheric refraction (degrees) at true elevation h (degrees), as in the NOAA calculator.
    Private Function RefractionAt(ByVal h As Double) As Double
        If h > 85 Then Return 0
        Dim te As Double = Math.Tan(h * Rad)
        If h > 5 Then Return (58.1 / te - 0.07 / te ^ 3 + 0.000086 / te ^ 5) / 3600
        If h > -0.575 Then Return (1735 + h * (-518.2 + h * (103.4 + h * (-12.79 + h * 0.711)))) / 3600
        Return -20.772 / te / 3600
    End Function

    ''' <summary>
    ''' The time (UTC) at which the sun's centre rises through zenith on the local day of day.
    ''' Raises an error when the sun stays above or below that zenith all day.
    ''' </summary>
    Public Function sunrise(ByVal lat As Double, ByVal lon As Double, ByVal day As Date, ByVal zenith As Double) As Date
        Return Crossing(lat, lon, day, zenith, -1)
    End Function

    ''' <summary>
    ''' The time (UTC) at which the sun's centre sets through zenith on the local day of day.
    ''' Raises an error when the sun stays above or below that zenith all day.
    ''' </summary>
    Public Function sunset(ByVal lat As Double, ByVal lon As Double, ByVal day As Date, ByVal zenith As Double) As Date
        Return Crossing(lat, lon, day, zenith, 1)
    End Function

    ' The local day is the mean solar day at lon containing day; side is -1 for rising, 1 for setting.
    Private Function Crossing(ByVal lat As Double, ByVal lon As Double, ByVal day As Date, ByVal zenith As Double, ByVal side As Integer) As Date
        Dim noon As Date = day.AddHours(lon / 15).Date.AddHours(12 - lon / 15)
        Dim t As Date = noon
        For i As Integer = 1 To 4
            Dim decl, eqTime As Double
            SunAt(t, decl, eqTime)
            Dim ch As Double = Math.Cos(zenith * Rad) / (Math.Cos(lat * Rad) * Math.Cos(decl * Rad)) -
                Math.Tan(lat * Rad) * Math.Tan(decl * Rad)
            If Math.Abs(ch) > 1 OrElse Double.IsNaN(ch) Then
                Throw New ArithmeticException(If(ch > 1, "The sun stays below", "The sun stays above") & " zenith " & zenith & " on " & noon.ToShortDateString() & " at latitude " & lat & ".")
            End If
            t = noon.AddMinutes(side * 4 * Math.Acos(ch) / Rad - eqTime)
        Next
        Return t
    End Function

End Module
