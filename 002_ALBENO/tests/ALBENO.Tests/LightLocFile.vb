Imports System.IO
Imports System.Text

''' <summary>
''' Writes a small light-location file as DAP hands it to ALBENO: a header line, a Begin and an End
''' row, and one row per dusk and dawn of an MK10 tag that stays at (Lat, Lon). Light levels follow
''' the sun's zenith angle, and each row carries its K checksum, made by the format's rule with the
''' program's own CRC16 and Hash.
''' </summary>
Friend Module LightLocFile
    Public Const Lat As Double = 35
    Public Const Lon As Double = -150
    Public ReadOnly FirstDay As New Date(2020, 6, 10)
    Public Const Days As Integer = 6
    Private Const Delta As Integer = 10 ' minutes between the light levels of a row
    Private Const nLL As Integer = 9    ' light levels per row of an MK10 tag

    ''' <summary>Writes the file and returns the number of dusk and dawn rows.</summary>
    Public Function Write(ByVal path As String) As Integer
        Dim sb As New StringBuilder("Index,DeployID,Ptt,Instr,Day,Time,Time Offset,Count,InitLocQ,InitLocTime,InitLat,InitLong,SSTTime,SSTDepth,SSTTemp,Type,Delta,MinDepth,MaxDepth,AttenShallow,AttenDeep,TravelMetric,FoundPrevious,K")
        For i As Integer = 0 To 11
            sb.Append(",LL" & i & ",Depth" & i)
        Next
        sb.AppendLine()
        EndRow(sb, "Begin", FirstDay)
        Dim rows As Integer = 0
        For d As Integer = 0 To Days - 1
            ' West of Greenwich the dusk (about 05:30 UTC here) comes before the dawn (about 14:00).
            For Each isDusk As Boolean In {True, False}
                rows += 1
                Row(sb, rows, isDusk, FirstSample(FirstDay.AddDays(d), isDusk))
            Next
        Next
        EndRow(sb, "End", FirstDay.AddDays(Days))
        File.WriteAllText(path, sb.ToString())
        Return rows
    End Function

    Private Sub EndRow(ByVal sb As StringBuilder, ByVal type As String, ByVal t As Date)
        sb.AppendLine(String.Format(",T1,54321,MK10,{0:dd-MMM-yyyy},{0:HH:mm:ss},0,,,{0:dd-MMM-yyyy HH:mm},{1},{2},,,,{3}", t, Lat, Lon, type))
    End Sub

    Private Sub Row(ByVal sb As StringBuilder, ByVal index As Integer, ByVal isDusk As Boolean, ByVal t As Date)
        Dim ll(nLL - 1) As Integer
        For i As Integer = 0 To nLL - 1
            ll(i) = LightLevel(Zenith(t.AddMinutes(i * Delta)))
        Next
        sb.Append(String.Format("{0},T1,54321,MK10,{1:dd-MMM-yyyy},{1:HH:mm:ss},0,1,,,,,,,,{2},{3},0,40,,,,,{4}", _
            index, t, If(isDusk, "Dusk", "Dawn"), Delta, K(t, Delta, ll)))
        For i As Integer = 0 To 11
            sb.Append(If(i < nLL, "," & ll(i) & ",20", ",,"))
        Next
        sb.AppendLine()
    End Sub

    ''' <summary>
    ''' The K of a row: CRC16 from &amp;HFFFF over the hashed month, day, year, hour and minute of its
    ''' first sample, the minutes between samples and each light level.
    ''' </summary>
    Public Function K(ByVal t As Date, ByVal delta As Integer, ByVal ll() As Integer) As Integer
        Dim crc As Integer = &HFFFF
        For Each v As Integer In New Integer() {t.Month, t.Day, t.Year, t.Hour, t.Minute, delta}.Concat(ll)
            crc = ALBENO.modPublic.CRC16(crc, ALBENO.modPublic.Hash(CShort(Math.Abs(v))))
        Next
        Return crc
    End Function

    ''' <summary>The tag's light level for a solar zenith angle: a dark level of 20 plus the daylight curve.</summary>
    Private Function LightLevel(ByVal zenith As Double) As Integer
        Return CInt(20 + 126 * Math.Exp(-Math.Exp((zenith - 97.1) * 0.29)))
    End Function

    ''' <summary>
    ''' The first sample of a row on that UTC day: at dusk when the zenith angle rises through 87
    ''' degrees, at dawn so that the last sample is where it falls through 87.
    ''' </summary>
    Private Function FirstSample(ByVal day As Date, ByVal isDusk As Boolean) As Date
        For m As Integer = 0 To 24 * 60 - 1
            Dim a As Double = Zenith(day.AddMinutes(m)), b As Double = Zenith(day.AddMinutes(m + 1))
            If isDusk And a < 87 And b >= 87 Then Return day.AddMinutes(m)
            If Not isDusk And a >= 87 And b < 87 Then Return day.AddMinutes(m - (nLL - 1) * Delta)
        Next
        Throw New InvalidOperationException("no twilight on " & day.ToString())
    End Function

    ''' <summary>The sun's zenith angle in degrees at (Lat, Lon) at UTC time t (low-precision almanac).</summary>
    Private Function Zenith(ByVal t As Date) As Double
        Const rad As Double = Math.PI / 180
        Dim n As Double = t.ToOADate() - 36526.5 ' days from J2000
        Dim g As Double = (357.528 + 0.9856003 * n) * rad
        Dim lambda As Double = (280.46 + 0.9856474 * n + 1.915 * Math.Sin(g) + 0.02 * Math.Sin(2 * g)) * rad
        Dim eps As Double = (23.439 - 0.0000004 * n) * rad
        Dim ra As Double = Math.Atan2(Math.Cos(eps) * Math.Sin(lambda), Math.Cos(lambda))
        Dim dec As Double = Math.Asin(Math.Sin(eps) * Math.Sin(lambda))
        Dim ha As Double = (280.46061837 + 360.98564736629 * n + Lon) * rad - ra
        Return Math.Acos(Math.Sin(Lat * rad) * Math.Sin(dec) + Math.Cos(Lat * rad) * Math.Cos(dec) * Math.Cos(ha)) / rad
    End Function
End Module
