' Shared module state and helpers for a light-level geolocation program: global record arrays
' (LocHeader, LocMessage, CLoc) plus Win32 registry, key-state and file-association imports.
' Longitude is worked out in a fixed order: FitDawnDusk fills bestDusk and bestDawn for the record
' at CLoc, CalculateLongitude pairs points on those two fits to estimate local midnight and
' longitude, and AcceptLongitude copies the result into LocMessage(CLoc) and the grid. Smaller
' routines parse comma-separated text, angles and dates, compute a CRC, convert times to
' longitude, pick SST values and write tracks to KML. Many routines read or change these globals
' rather than taking parameters, so CLoc, LocHeader and PlotStartDate must be set before they are
' called.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports Google.KML
Imports MathLibX
Imports SyneNia.UKFSSTDriver
Partial Module modPublic
   'License info
   Public LicenseOK As Boolean 'license check done flag & OK flag

   Public Const KEY_PRESSED As Integer = &H1000
   Public Declare Sub SetWindowPos Lib "user32" (ByVal hWnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal CY As Integer, ByVal wFlags As Integer)
   Public Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As Integer, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As Integer) As Integer
   Public Declare Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As IntPtr, ByRef lpcbData As Integer) As Integer
   ''' <summary>
   ''' This declares the same entry point with a String buffer so text data can be read. The IntPtr
   ''' form, given no buffer, is used to probe the type and size.
   ''' </summary>
   Private Declare Function RegQueryValueExStr Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As Integer, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByVal lpData As String, ByRef lpcbData As Integer) As Integer
   Public Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As Integer) As Integer
   Private Declare Function AssocQueryString Lib "shlwapi.dll" Alias "AssocQueryStringA" (ByVal flags As ASSOCF, ByVal str As ASSOCSTR, ByVal pszAssoc As String, ByVal pszExtra As String, ByVal pszOut As String, ByRef pcchOut As Long) As UInteger
   Public Declare Function GetKeyState Lib "user32" (ByVal nVirtKey As Integer) As Integer

   Private Enum ASSOCF
      ASSOCF_INIT_NOREMAPCLSID = &H1
      ASSOCF_INIT_BYEXENAME = &H2
      ASSOCF_OPEN_BYEXENAME = &H2
      ASSOCF_INIT_DEFAULTTOSTAR = &H4
      ASSOCF_INIT_DEFAULTTOFOLDER = &H8
      ASSOCF_NOUSERSETTINGS = &H10
      ASSOCF_NOTRUNCATE = &H20
      ASSOCF_VERIFY = &H40
      ASSOCF_REMAPRUNDLL = &H80
      ASSOCF_NOFIXUPS = &H100
      ASSOCF_IGNOREBASECLASS = &H200
      ASSOCF_INIT_IGNOREUNKNOWN = &H400
   End Enum

   Private Enum ASSOCSTR
      ASSOCSTR_COMMAND = 1
      ASSOCSTR_EXECUTABLE = 2
      ASSOCSTR_FRIENDLYDOCNAME = 3
      ASSOCSTR_FRIENDLYAPPNAME = 4
      ASSOCSTR_NOOPEN = 5
      ASSOCSTR_SHELLNEWVALUE = 6
      ASSOCSTR_DDECOMMAND = 7
      ASSOCSTR_DDEIFEXEC = 8
      ASSOCSTR_DDEAPPLICATION = 9
      ASSOCSTR_DDETOPIC = 10
      ASSOCSTR_INFOTIP = 11
      ASSOCSTR_QUICKTIP = 12
      ASSOCSTR_TILEINFO = 13
      ASSOCSTR_CONTENTTYPE = 14
      ASSOCSTR_DEFAULTICON = 15
      ASSOCSTR_SHELLEXTENSION = 16
      ASSOCSTR_MAX = 17
   End Enum

   Public Enum ColumnPosition
      colRecord = 0
      colDate = 1
      colTime = 2
      colMid = 3
      colLon = 4
      colRepeat = 5
      colOffset = 6
      colCloudCover = 7
      colscale = 8
      colN = 9
      collat = 10
      colLatMSD = 11
      colLatU = 12
      colSLat = 13
      colNLat = 14
      colLL = 15
      colDep = 39
      colTotal = 63
   End Enum

   Public Enum Inputs
      DONTKNOW = 0
      WCLL = 1
      WCG2 = 2
      NOSE = 2 'Sources up to this code (Srcs.DAP, Srcs.PAT) hold 12 light levels per record
   End Enum

#Region "Global Public Variables"
   Public NumIds As Short
   Public NumLines As Integer
   Public Dirty, InvokedByDAP As Boolean
   Public Saved As Boolean
   Public InputType As Inputs
   Public ID(100) As String
   Public idcnt(100) As Short
   Public idYear(100) As Short
   Public InputFileTitle As String
   Public InputFilename As String
   Public InputFile As String
   Public DroppedFile As String
   Public OutputFileBaseName As String
   Public BackupFile As String
   Public DAPfile As String
   Public InputPath As String
   Public DAPpath As String
   Public RetrieverProject As String
   Public wcgPath As String
   Public wcgFile As String
   Public wchPath As String
   Public wchFile As String
   Public csvPath As String
   Public csvFile As String
   Public CLoc As Short
   Public PlotStartDate As Date 'Start date for plot
   Public PlotEndDate As Date
   Public Map(1, 8243) As Single
   Public mapindex(282) As mapsegment
   Public nSection As Short
   Public nEntry As Short
   Public xd(200) As Double
   Public yd(200) As Double
   Public sig(200) As Double
   Public CurrentLatRecord As Short
   Public Lat As Single
   Public MinLL As Short
   Public LatOffsets(320) As singleDawnDusk
   Public LatMSD(320) As singleBestCurrent
   Public LatNs(320) As integerBestCurrent
   Public LatLon(320) As singleBestCurrent
   Public LatCal As New LatCalType
   Public LastKFTrackParam As KFTrackParam
   Public LastUKFSSTParam As UKFSSTParams
   Public Quiet As Boolean 'If False, show messages, If True turn off message display
   Public prevRow As Short
   ''' <summary>
   ''' Indexed by the instrument codes defined by the loc constants below, so index 20 (locMINIPAT)
   ''' is "MiniPAT" and index 7 (locMk7) is "Mk7"; codes without an instrument hold "undefined".
   ''' </summary>
   Public InstrumentName() As String = New String() {"Not Set", "Archive", "PAT2", "PAT3", "PAT4", "Splash", "undefined", _
      "Mk7", "Mk8", "Mk9", "Mk10", "undefined", "undefined", "undefined", "undefined", "undefined", "undefined", "undefined", "undefined", _
      "undefined", "MiniPAT"}

   ''' <summary>
   ''' Same indexing as InstrumentName: entries are True only at indexes 5, 9, 10 and 20, which are
   ''' locSPLASH, locMk9, locMk10 and locMINIPAT.
   ''' </summary>
   Public CanBeAutoCalibrated() As Boolean = New Boolean() {False, False, False, False, False, _
     True, False, False, False, True, True, False, _
     False, False, False, False, False, False, _
     False, False, True}
   Public LocHeader As New V2HeaderFormat
   Public LocMessage() As V4LocFormat
   Public LocalLocations() As ArgosLocation
   Public bestDusk As LongitudeFit
   Public bestDawn As LongitudeFit
#End Region

   Public AutoRun As Boolean
   Public AbortAutoRun As Boolean

   Public Const colRecordWidth As Short = 405
   Public Const colDateWidth As Short = 900
   Public Const colTimeWidth As Short = 750
   Public Const colMidWidth As Short = 435
   Public Const colLonWidth As Short = 1020
   Public Const colScaleWidth As Short = 870
   Public Const colNWidth As Short = 555
   Public Const colRepeatWidth As Short = 690
   Public Const colOffsetWidth As Short = 555
   Public Const colCloudCoverWidth As Short = 690
   Public Const colVelocityWidth As Short = 0
   Public Const colLatWidth As Short = 765
   Public Const colLatMSDWidth As Short = 660
   Public Const colLatUWidth As Short = 945
   Public Const colSLatWidth As Short = 675
   Public Const colNLatWidth As Short = 675
   Public Const colLLWidth As Short = 435
   Public Const colDepWidth As Short = 435

   Public Const HKEY_LOCAL_MACHINE As Integer = &H80000002
   Public Const KEY_QUERY_VALUE As Integer = 1
   Private Const REG_SZ As Short = 1
   Private Const REG_BINARY As Short = 3

   Public Const locArchive As Short = 1
   Public Const locPAT2 As Short = 2
   Public Const locPAT3 As Short = 3
   Public Const locPAT4 As Short = 4
   Public Const locSPLASH As Short = 5
   Public Const locMk7 As Short = 7
   Public Const locMk8 As Short = 8
   Public Const locMk9 As Short = 9
   Public Const locMk10 As Short = 10
   Public Const locMINIPAT As Short = 20

#Region "LatWidth Parameters and Functions"
   Public Const LatError As Double = 0.5 'Degrees latitude due to LL errors
#End Region

#Region "Longitude Parameters"
   Public LonChisq As Single
#End Region

#Region "Graph Parameters"
   Public Const darkLL As Short = 60 'Cutoff LL for dark/bright
   Public Const BrightMaxDeltaLL As Short = 1
   Public Const DarkMinDeltaLL As Short = 5
#End Region

   ''' <summary>
   ''' Advances a CRC over one byte, least significant bit first. For each of the 8 bits, the
   ''' feedback bit is the XOR of the low CRC bit and the low data bit (their sum is 1 only when
   ''' they differ). The CRC shifts right and, on feedback 1, is XORed with 40961, then masked to 16
   ''' bits. Only the low 8 bits of i8 are read, and a caller chains bytes by passing each result
   ''' back in as crc.
   ''' </summary>
   Public Function CRC16(ByRef crc As Integer, ByRef i8 As Short) As Integer
      Dim i As Short
      Dim pCRC As Integer
      Dim a8, p1 As Short

      pCRC = crc
      a8 = i8
      For i = 1 To 8
         p1 = (pCRC And 1) + (a8 And 1)
         pCRC = pCRC \ 2
         a8 = a8 \ 2
         If p1 = 1 Then pCRC = pCRC Xor 40961
         pCRC = pCRC And &HFFFF
      Next i
      CRC16 = pCRC
   End Function

   ''' <summary>
   ''' Reads lines from an already open VB file handle and returns the first one that is neither
   ''' empty nor starts with ";". Appending ";" makes an empty line look like a comment line, so it
   ''' is skipped too.
   ''' </summary>
   Public Function GetTitle(Optional ByRef handle As Short = 1) As String
      Dim s As String

      On Error GoTo BadGetTitle

recheck:
      s = LineInput(handle)
      If Left(s & ";", 1) <> ";" Then
         GetTitle = s
         Exit Function
      End If
      If Not EOF(handle) Then GoTo recheck

' Reaching end of file after only skipped lines falls through to this label, so that case returns
' "" just as a read error does.
BadGetTitle:
      GetTitle = ""
   End Function

   ''' <summary>
   ''' An empty string yields the zero OLE Automation date, which other routines here compare
   ''' against to mean "not set". A numeric string is read as an OLE Automation day count whose
   ''' fraction is the time of day. Anything else goes through CDate.
   ''' </summary>
   Public Function getDate(ByRef s As String) As Date
      If s = "" Then
         getDate = Date.FromOADate(0)
      ElseIf IsNumeric(s) Then
         getDate = Date.FromOADate(Val(s))
      Else
         getDate = CDate(s)
      End If
   End Function

   ''' <summary>
   ''' Returns the f-th comma-separated field of s (1-based), with one pair of enclosing double
   ''' quotes removed. ce is the start of the current field, ct its last character and cf its
   ''' number. For "a,b,c", f=2 stops at the second comma and gives Mid(s,3,1)="b". f=3 finds no
   ''' closing comma, so ct becomes Len(s) and the result is "c". f=4 leaves cf=3&lt;f and returns
   ''' "".
   ''' </summary>
   Public Function GetSubString(ByRef s As String, ByRef f As Short) As String
      Dim ce, ct, cf, i As Short

      If f = -1 Then
         GetSubString = ""
         Exit Function
      End If
      ce = 1
      ct = 0
      cf = 1
      For i = 1 To Len(s)
         If Mid(s, i, 1) = "," Then
            ct = i - 1
            If cf = f Then
               ' An empty field, where the closing comma comes right after its start (as in "a,,c"
               ' with f=2), sets cf to -1 so the cf<f test below returns "".
               If ct < ce Then cf = -1
               Exit For
            Else
               ce = i + 1
               cf = cf + 1
            End If
         End If
      Next i
      ' The last field has no trailing comma, so it runs to the end of the string.
      If cf = f And ct < ce Then ct = Len(s)
      If cf < f Then GetSubString = "" : Exit Function
      GetSubString = Mid(s, ce, ct - ce + 1)
      ' Splitting happens at every comma first; quotes are only stripped from the extracted field
      ' afterwards.
      If Left(GetSubString, 1) = """" And Right(GetSubString, 1) = """" Then
         GetSubString = Mid(GetSubString, 2, Len(GetSubString) - 2)
      End If
   End Function

   ''' <summary>
   ''' Returns the 1-based column number of ColName in a comma-separated header line, or -1 when it
   ''' is absent. The name is searched first as ",name," in the middle, then as the leading or
   ''' trailing field. The number is one plus the count of commas outside double quotes, up to the
   ''' match position.
   ''' </summary>
   Public Function findCol(ByRef s As String, ByRef ColName As String) As Short
      Dim i, j, k As Short
      Dim q As Boolean

      i = InStr(s, "," & ColName & ",")
      If i = 0 Then
         If Left(s, Len(ColName)) = ColName Then
            i = 1
         ElseIf Right(s.TrimEnd, Len(ColName)) = ColName Then
            ' This points i at the comma before the last field so that comma is counted. For
            ' "Date,Time,Lon" and "Lon", i = 13-3 = 10, the commas at 5 and 10 are counted, and
            ' the result is 3. "Time" matches at 5 and gives 2.
            i = Len(s.TrimEnd) - Len(ColName)
         Else
            Return -1
         End If
      End If
      j = 1
      q = False
      For k = 1 To i
         If Mid(s, k, 1) = ControlChars.Quote Then
            q = Not q
         End If
         If Mid(s, k, 1) = "," And Not q Then j = j + 1
      Next k
      findCol = j
   End Function

   ''' <summary>
   ''' Busy-waits for d seconds by polling Timer, which counts seconds since midnight. The thread
   ''' stays occupied the whole time, and d = 0 returns at once.
   ''' </summary>
   Public Sub Delay(ByRef d As Single)
      Dim time1 As Single
      Dim time2 As Single
      On Error Resume Next
      'Introduces delay of d seconds
      If d = 0 Then Exit Sub
      time1 = CSng(DateAndTime.Timer)
recalcDelay:
      time2 = CSng(DateAndTime.Timer)
      ' Timer restarts at midnight. A drop of more than a second below the start time is taken as
      ' that rollover, and 86400 seconds are added back.
      If time2 < time1 - 1 Then time2 = time2 + 86400
      If time2 < time1 + d Then GoTo recalcDelay
   End Sub

   ''' <summary>
   ''' Opens the key under hKey for query access, reads the named value as text through
   ''' RegQueryStringValue, then closes the key. The result is "" whenever that read yields nothing.
   ''' </summary>
   Public Function GetRegistryString(ByRef hKey As Integer, ByRef strPath As String, ByRef strValue As String) As String
      Dim keyhand As Integer

      RegOpenKeyEx(hKey, strPath, 0, KEY_QUERY_VALUE, keyhand)
      GetRegistryString = RegQueryStringValue(keyhand, strValue)
      RegCloseKey(keyhand)
   End Function

   ''' <summary>
   ''' Maps c to 0..255 by XORing it with the character code at position (c Mod 8)+1 of the fixed
   ''' string below and keeping the low 8 bits. The same c always gives the same result, and the key
   ''' character cycles every 8 values of c.
   ''' </summary>
   Public Function Hash(ByRef c As Short) As Short
      Dim a, b As Short
      Dim h As String
      'hash c into a number between 0 and 255
      h = "JaneDoe7, ExampleMaker"
      a = Asc(Mid(h, (c Mod 8) + 1, 1))
      b = (c Xor a) And &HFF
      Hash = b
   End Function

   ''' <summary>
   ''' Reads a registry value in two steps. A first call with no buffer returns the value's type and
   ''' byte size. Only when the type is REG_SZ is a null-filled buffer of that size allocated and
   ''' filled by the string form of the call; the text is then cut at the first null character. A
   ''' failure or any other type leaves the result "".
   ''' </summary>
   Public Function RegQueryStringValue(ByVal hKey As Integer, ByVal strValueName As String) As String
      Dim lResult, lValueType, lDataBufSize As Integer
      Dim strBuf As String
      Dim value As Short

      RegQueryStringValue = ""
      lResult = RegQueryValueEx(hKey, strValueName, 0, lValueType, IntPtr.Zero, lDataBufSize)
      If lResult = 0 Then
         If lValueType = REG_SZ Then
            strBuf = New String(Chr(0), lDataBufSize)
            lResult = RegQueryValueExStr(hKey, strValueName, 0, 0, strBuf, lDataBufSize)
            If lResult = 0 Then
               RegQueryStringValue = Left(strBuf, InStr(1, strBuf, vbNullChar) - 1)
            End If
         ElseIf lValueType = REG_BINARY Then
            lResult = RegQueryValueEx(hKey, strValueName, 0, 0, value, lDataBufSize)
            If lResult = 0 Then

            End If

         End If
      End If
   End Function

   Public Function GetAngle(ByRef s As String) As Single

      ' Reads degrees, minutes and seconds in turn, consuming the caller's string. For example,
      ' "-45 30 36" gives -45 - 0.5 - 0.01 = -45.51. Minutes and seconds take the sign of the
      ' degrees; with 0 degrees they count as positive.
      GetAngle = cVal(s, True)
      GetAngle = GetAngle + If(GetAngle < 0, -1, 1) * cVal(s, False) / 60
      GetAngle = GetAngle + If(GetAngle < 0, -1, 1) * cVal(s, False) / 3600

   End Function

#Region "zenith processing"
   ''' <summary>
   ''' Returns -1 when z is below the calibrated zenith window, 0 inside it and +1 above it, relying
   ''' on CShort(True) being -1 in VB. With minZ &lt;= z &lt;= maxZ both tests are True and give -1
   ''' - (-1) = 0. z &gt; maxZ gives 0 - (-1) = 1, and z &lt; minZ gives -1 - 0 = -1. Uncalibrated
   ''' headers always get 0.
   ''' </summary>
   Function ZenithInLimits(ByRef z As Single) As Short
      If Not LocHeader.LatCalibrated Then Return 0
      Return CShort(z <= LocHeader.maxZ) - CShort(z >= LocHeader.minZ)
   End Function

   ''' <summary>
   ''' Uses the identity arcsin x = atan(x / sqrt(1 - x^2)), which holds only for |X| &lt; 1. The
   ''' result is in radians.
   ''' </summary>
   Public Function ArcSin(ByRef X As Double) As Double
      ArcSin = Math.Atan(X / Math.Sqrt(1 - X * X))
   End Function

   'time of Longitude-calibration event to led to fit for longitude
   Public Function CalcLong(ByRef Midnight As Date) As Single
      Dim yr As Short 'year
      Dim mon As Short 'month
      Dim T, M, L, eps, Alpha As Double
      Dim equationOfTime As Single
      Dim degToRad As Double

      degToRad = Math.PI / 180

      ' Months are shifted so the year starts in March, with January and February becoming months
      ' 10 and 11 of the previous year. This lets Int(30.6*mon+0.5) count the days before the
      ' month without a leap-day rule: April gives Int(31.1) = 31 and January gives 306.
      If Month(Midnight) > 2 Then
         yr = Year(Midnight)
         mon = Month(Midnight) - 3
      Else
         yr = Year(Midnight) - 1
         mon = Month(Midnight) + 9
      End If

      ' T is the elapsed time in Julian centuries of 36525 days from a fixed epoch. It is built
      ' from the day count since the 1976 base year plus the time-of-day fraction.
      T = (Midnight.ToOADate - Int(Midnight.ToOADate) + DateAndTime.Day(Midnight) + Int(30.6 * mon + 0.5) + Int(365.25 * (yr - 1976)) - 8707.5) / 36525
      ' M is the Sun's mean anomaly, eps the equation of centre, L the Sun's ecliptic longitude
      ' and Alpha the reduction to the equator, all in degrees. Their difference times 4 gives
      ' minutes, because the Earth turns one degree every 4 minutes.
      M = 357.528 + 35999.05 * T
      eps = 1.915 * Math.Sin(degToRad * M) + 0.02 * Math.Sin(degToRad * (M * 2))
      L = 280.46 + eps + 36000.77 * T
      Alpha = 2.466 * Math.Sin(degToRad * (2 * L)) - 0.053 * Math.Sin(degToRad * (4 * L))
      equationOfTime = (Alpha - eps) * 4 '   'this is the time difference from true solar noon in minutes
      ' For example, an event at 06:00 has fraction 0.25, giving 360 - 90 = 270 degrees less the
      ' equation-of-time term, which is divided by 4 to turn minutes back into degrees. The loop
      ' below then wraps that to about -90.
      CalcLong = CSng(360 - (Midnight.ToOADate - Int(Midnight.ToOADate)) * 360 - equationOfTime / 4)
      While CalcLong > 180
         CalcLong = CalcLong - 360
      End While
      If LocHeader.Use360long And CalcLong < 0 Then CalcLong = CalcLong + 360
   End Function

   ''' <summary>
   ''' Scans every non-rejected record's dawn and dusk light levels, ignoring zero and negative
   ''' entries, and stores the smallest and largest in LowLL and HighLL. The starting values 255 and
   ''' 0 stay unchanged if no positive level exists. With AutoMinMaxLL set, MinLL becomes LowLL - 5,
   ''' capped at 60: LowLL 30 gives 25, and LowLL 80 gives 60.
   ''' </summary>
   Public Sub FindMaxMinLL()
      Dim i, j As Short
      LocHeader.LowLL = 255 : LocHeader.HighLL = 0
      For i = 0 To LocHeader.Nloc - 1
         If Not LocMessage(i).Rejected Then
            For j = 0 To LocHeader.nLL - 1
               If LocMessage(i).Dawn.LL(j) > 0 Then
                  If LocMessage(i).Dawn.LL(j) < LocHeader.LowLL Then LocHeader.LowLL = LocMessage(i).Dawn.LL(j)
                  If LocMessage(i).Dawn.LL(j) > LocHeader.HighLL Then LocHeader.HighLL = LocMessage(i).Dawn.LL(j)
               End If
               If LocMessage(i).Dusk.LL(j) > 0 Then
                  If LocMessage(i).Dusk.LL(j) < LocHeader.LowLL Then LocHeader.LowLL = LocMessage(i).Dusk.LL(j)
                  If LocMessage(i).Dusk.LL(j) > LocHeader.HighLL Then LocHeader.HighLL = LocMessage(i).Dusk.LL(j)
               End If
            Next j
         End If
      Next i
      If LocHeader.AutoMinMaxLL Then
         LocHeader.MinLL = LocHeader.LowLL - 5
         If LocHeader.MinLL > 60 Then LocHeader.MinLL = 60
      End If
   End Sub

   'Extracts the next number from the string
   Public Function cVal(ByRef s As String, ByRef first As Boolean) As Single
      Dim i As Short
      cVal = 0
      If s = "" Then Exit Function

      For i = 1 To Len(s)
         If IsNumeric(Mid(s, i, 1)) Or (first And Mid(s, i, 1) = "-") Or Mid(s, i, 1) = "." Or Mid(s, i, 1) = "," Then Exit For
      Next i
      If i > Len(s) Then Exit Function
      s = Mid(s, i)

      ' The scan starts at the second character so a leading '-' is kept. If the run reaches the
      ' end of s, i ends at Len(s)+1 and the whole remainder is converted.
      For i = 2 To Len(s)
         If Not IsNumeric(Mid(s, i, 1)) And Not (Mid(s, i, 1) = ".") And Not (Mid(s, i, 1) = ",") Then Exit For
      Next i
      cVal = CSng(Left(s, i - 1))
      s = Mid(s, i)
   End Function

   ''' <summary>
   ''' Returns the expected light level at zenith angle X for the model chosen by LocHeader.Model.
   ''' co(0) is the zenith at the transition, co(1) its steepness and co(2) the height above MinLL.
   ''' At X = co(0), the exponential model gives MinLL + co(2)/e, and the hyperbolic and arctangent
   ''' models give MinLL + co(2)/2. A Model outside 0..2 returns 0.
   ''' </summary>
   Public Function LLZenithFunction(ByVal X As Double, ByVal co() As Double, ByVal numco As Long) As Double
      'This  function returns an expected LL for known parameters and a given zenith angle
      Dim ll As Double

      Select Case LocHeader.Model
         Case 0 'exponential
            ll = MinLL + co(2) * Math.Exp(-Math.Exp((X - co(0)) * co(1)))
         Case 1 'hyperbolic
            ll = MinLL + co(2) / (1 + Math.Exp((X - co(0)) * co(1)))
         Case 2 'arctangent
            ll = MinLL + co(2) * (0.5 + Math.Atan(-(X - co(0)) * co(1)) / Math.PI)
      End Select
      Return ll
   End Function
#End Region

#Region "Dawn-Dusk Photo Ice responses"


   ''' <summary>
   ''' Gives how many copies of a point at this zenith go into the fit: 4 well inside the window,
   ''' tapering to 0 within 2 of either edge. With maxZ = 96, zenith 95 gives 2*(96-95) = 2; with
   ''' minZ = 90, zenith 91 gives -2*(90-91) = 2. CShort rounds fractional results, so 95.6 gives 1.
   ''' The maxZ case is tested first.
   ''' </summary>
   Public Function ZenithWeight(ByVal zenith As Single) As Short
      'Need to match zenith to day-length LL to find out how many more data points will be included in the fit.
      Select Case zenith
         Case Is > LocHeader.maxZ - 2
            ZenithWeight = CShort(2 * (LocHeader.maxZ - zenith))
         Case Is < LocHeader.minZ + 2
            ZenithWeight = CShort(-2 * (LocHeader.minZ - zenith))
         Case Else
            ZenithWeight = 4
      End Select
   End Function

   'Routines to fit rise-time data
   Public Sub FitDawnDusk(ByVal Lat As Single, ByVal Lon As Single)
      'Fits exponential (linear semilog) to dusk or dawn light-level versus time data and assigns the time when light-level drops
      'to sensor threshold value (zero light) as the dusk/dawn terminator for fitting longitude.
      Dim i, j, n As Short
      Dim LLtoFit() As Short = New Short(200) {}
      Dim LLrange As Short 'Range of input light levels to fit
      Dim c() As Double = New Double(4) {}
      Dim x0 As Double
      Dim Lsq As Double
      Dim order As Integer
      Dim Maxll As Short
      Dim zen As Single
      Dim Processed As Boolean

      On Error GoTo FitDDFail 'To keep things running if the fit fails
      LLrange = 40
      'Fit dusk latitudes
      Maxll = 0
      Processed = LocMessage(CLoc).LatProcessed
FitDusk:
      ' Points are chosen in one of two ways. With latitude calibration on and the record already
      ' processed, only positive levels whose solar zenith lies in the calibration window are
      ' used, each repeated ZenithWeight times. Otherwise a positive level is kept when it is
      ' within LLrange (40) of the running maximum, or while fewer than four points have been
      ' kept. A rejected point is overwritten at the same index n on the next pass.
      n = 0
      For i = 0 To LocHeader.nLL - 1
         xd(n) = LocMessage(CLoc).Dusk.TimeDate(i).ToOADate - PlotStartDate.ToOADate
         LLtoFit(n) = LocMessage(CLoc).Dusk.LL(i)
         'if auto-calibration is done, consider limiting LL to fit to those within the zenith angle window
         If LocHeader.LatCalibrated And Processed And LLtoFit(n) > 0 Then
            zen = solarzenith(Lat, Lon, LocMessage(CLoc).Dusk.TimeDate(i), False)
            If zen >= LocHeader.minZ And zen <= LocHeader.maxZ Then
               If LLtoFit(n) > Maxll Then Maxll = LLtoFit(n)
               'Include all data in near zenith calibration window
               For j = 1 To ZenithWeight(zen) - 1
                  'Create additional weight by copying the point to the next elements of xd and LLtoFit
                  xd(n + j) = xd(n)
                  LLtoFit(n + j) = LLtoFit(n)
               Next j
               ' n advances by the weight, so a weight of 0 drops the point and a weight of 4
               ' keeps it plus three copies.
               n = n + ZenithWeight(zen)
            End If
         Else
            If LLtoFit(n) > Maxll Then Maxll = LLtoFit(n)
            If LLtoFit(n) > 0 And (LLtoFit(n) > Maxll - LLrange Or n < 4) Then n = n + 1
         End If
      Next i
      ' Three or fewer points from the zenith window are too few, so the scan is repeated once
      ' with the plain selection rule.
      If n <= 3 And Processed Then 'Try again if auto-calibration is on
         Processed = False
         GoTo FitDusk
      End If
      ' Adding 1 keeps the brightest point's log argument positive. With Maxll 100 raised to 101,
      ' level 100 gives ln(1/101), about -4.6, instead of ln(0).
      Maxll = Maxll + 1 'prevents divide by zero
      ' Only c(0) and c(1), the intercept and slope of a straight line, are read back from
      ' polyfit. x0, kept in Lsq, is the fit measure compared in the loop below.
      order = 2 ' Order polynomial
      For i = 0 To n - 1
         yd(i) = Math.Log((Maxll - LLtoFit(i)) / Maxll)
      Next i
      c(0) = 0 : c(1) = 0 'initialize result array
      frmGPE.LeastSqX1.polyfit(n, order, xd, yd, c, x0)
      If c(1) = 0 Then GoTo FitDDFail 'keeps program from crashing
      ' c(0)/c(1) is the terminator's offset in days from PlotStartDate, so more than 10 days
      ' either way counts as a failed fit.
      If Math.Abs(c(0) / c(1)) > 10 Then GoTo FitDDFail 'Prevents Terminator being fit to fall through beginning of plot
      bestDusk.Time = PlotStartDate.AddDays(-c(0) / c(1))
      bestDusk.Slope = CSng(c(1))
      Lsq = x0
      bestDusk.CloudCover = 0 : bestDusk.DayLL = Maxll
      'Try fitting to longer range
      For i = 1 To 50
         For j = 0 To n - 1
            yd(j) = Math.Log((Maxll + i - LLtoFit(j)) / (Maxll + i))
         Next j
         'Test x0 for asymptotic increase
         frmGPE.LeastSqX1.polyfit(n, order, xd, yd, c, x0)
         If x0 * (1 + i / 50) >= Lsq Or Math.Abs(c(0) / c(1)) > 5 Then Exit For
         bestDusk.Time = PlotStartDate.AddDays(-c(0) / c(1))
         bestDusk.Slope = CSng(c(1))
         Lsq = x0
         bestDusk.CloudCover = i
         bestDusk.DayLL = Maxll + i
      Next i

      'Repeat for dawn data; save in bestDawn if fit is successful/reasonable
      Maxll = 0
      Processed = LocMessage(CLoc).LatProcessed
FitDawn:
      n = 0
      ' Dawn levels are scanned from the last index down, the reverse of dusk. The running maximum
      ' and the first-four-points rule therefore apply from the other end of the dawn series.
      For i = LocHeader.nLL - 1 To 0 Step -1
         xd(n) = LocMessage(CLoc).Dawn.TimeDate(i).ToOADate - PlotStartDate.ToOADate
         LLtoFit(n) = LocMessage(CLoc).Dawn.LL(i)
         If LocHeader.LatCalibrated And Processed And LLtoFit(n) > 0 Then
            zen = solarzenith(Lat, Lon, LocMessage(CLoc).Dawn.TimeDate(i), False)
            If zen >= LocHeader.minZ And zen <= LocHeader.maxZ Then
               If LLtoFit(n) > Maxll Then Maxll = LLtoFit(n)
               'Include all data in near zenith calibration window
               For j = 1 To ZenithWeight(zen) - 1
                  'Create additional weight by copying the point to the next elements of xd and LLtoFit
                  xd(n + j) = xd(n)
                  LLtoFit(n + j) = LLtoFit(n)
               Next j
               n = n + ZenithWeight(zen)
            End If
         Else
            If LLtoFit(n) > Maxll Then Maxll = LLtoFit(n)
            If LLtoFit(n) > 0 And (LLtoFit(n) > Maxll - LLrange Or n < 4) Then n = n + 1
         End If
      Next i
      If n <= 3 And Processed Then 'Try again if auto-calibration is on
         Processed = False
         GoTo FitDawn
      End If
      Maxll = Maxll + 1 'prevents divide by zero
      For i = 0 To n - 1
         yd(i) = Math.Log((Maxll - LLtoFit(i)) / Maxll)
      Next i
      frmGPE.LeastSqX1.polyfit(n, order, xd, yd, c, x0)
      If c(1) = 0 Then GoTo FitDDFail  'keeps program from crashing
      If Math.Abs(c(0) / c(1)) > 10 Then GoTo FitDDFail  'Prevents Terminator being fit to fall through beginning of plot
      bestDawn.Time = PlotStartDate.AddDays(-c(0) / c(1))
      bestDawn.Slope = CSng(c(1))
      Lsq = x0
      bestDawn.CloudCover = 0 : bestDawn.DayLL = Maxll
      'Try fitting to longer range
      For i = 1 To 50
         For j = 0 To n - 1
            yd(j) = Math.Log((Maxll + i - LLtoFit(j)) / (Maxll + i))
         Next j
         'Test x0 for asymptotic increase
         frmGPE.LeastSqX1.polyfit(n, order, xd, yd, c, x0)
         ' Here a rejected refit ends the whole routine, since the dawn refit is the last step.
         If x0 * (1 + i / 50) >= Lsq Or Math.Abs(c(0) / c(1)) > 5 Then Exit Sub
         bestDawn.Time = PlotStartDate.AddDays(-c(0) / c(1))
         bestDawn.Slope = CSng(c(1))
         Lsq = x0
         bestDawn.CloudCover = i
         bestDawn.DayLL = Maxll + i
      Next i
      Exit Sub
FitDDFail:
      Return
   End Sub

#End Region

#Region "Longitude Calculations"

   ''' <summary>
   ''' Copies the latest CalculateLongitude result into record CLoc and into grid row CLoc + 1. A
   ''' zero bestDusk.Midnight is the failure flag, in which case the record is left as it was and
   ''' LonChisq gets the large value 999999; otherwise LonChisq is 0.
   ''' </summary>
   Public Sub AcceptLongitude()
      Dim s As String
      If bestDusk.Midnight <> Date.FromOADate(0) Then
         LocMessage(CLoc).MidSomething = bestDusk.Midnight
         LocMessage(CLoc).Longitude = bestDusk.Longitude
         LocMessage(CLoc).LonSD = bestDusk.LongSD
         LocMessage(CLoc).Dawn.LongFit = bestDawn
         LocMessage(CLoc).Dusk.LongFit = bestDusk
         With frmGPE.flxMessage
            .Row = CLoc + 1
            .Col = ColumnPosition.colTime : .CellForeColor = Color.Blue
            .Col = ColumnPosition.colLon : .CellForeColor = Color.Blue
            .set_TextMatrix(CLoc + 1, ColumnPosition.colTime, Format(LocMessage(CLoc).MidSomething, "HH:mm:ss"))
            .set_TextMatrix(CLoc + 1, ColumnPosition.colDate, Format(LocMessage(CLoc).MidSomething, "dd-MMM-yy"))
            ' Negative longitudes are shown as positive with a W suffix. Positive ones get E,
            ' except in 0..360 mode, where no suffix is added.
            If LocMessage(CLoc).Longitude < 0 Then
               s = Format(-LocMessage(CLoc).Longitude, "##0.00") & "W"
            Else
               If LocHeader.Use360long Then
                  s = Format(LocMessage(CLoc).Longitude, "##0.00")
               Else
                  s = Format(LocMessage(CLoc).Longitude, "##0.00") & "E"
               End If
            End If
            .set_TextMatrix(CLoc + 1, ColumnPosition.colLon, s)
            ' The cloud-cover cell shows the dusk and dawn values separated by " | ".
            .set_TextMatrix(CLoc + 1, ColumnPosition.colCloudCover, Format(LocMessage(CLoc).Dusk.CloudCover, "") & " | " & _
               Format(LocMessage(CLoc).Dawn.CloudCover, ""))
            frmGPE.DisplayRecord(False)
         End With
         LonChisq = 0
      Else
         LonChisq = 999999.0#
      End If
   End Sub

   ''' <summary>
   ''' Estimates local midnight from the fitted curves in bestDusk and bestDawn. For each qualifying
   ''' dusk point, the rate of change of the dusk curve is computed. The routine then solves for the
   ''' dawn time tDawn at which the dawn curve changes at the same rate in the opposite direction.
   ''' The midpoint of that dusk/dawn pair is one midnight estimate; the mean of the midpoints gives
   ''' the midnight and, through CalcLong, the longitude, and their spread gives LongSD.
   ''' </summary>
   Public Sub CalculateLongitude(ByVal ShowLines As Boolean, ByVal ShowGraph As Boolean)
      'Fit longitude using observations of latitude correction parallel to terminator
      Dim i, n As Short
      Dim Depth As Short
      Dim TestTime As Date
      Dim duskRate As Double
      Dim current As integerDawnDusk
      Dim darkOffset As Integer
      Dim duskLL As Long
      Dim dawnLL As Single
      Dim tDusk, tDawn, lon, sd As Double
      Dim s As Short
      Dim sumLong, sumLong2 As Double

      On Error GoTo Longfail
      With frmGPE
         ' Positive levels are plotted as size-5 crosses and nonzero non-positive ones as size-1
         ' crosses at their absolute value. Depth is drawn in blue, scaled as (Depth + 40)/2.
         If ShowGraph Then 'Replot Dawn and dusk data for reference
            For i = 0 To LocHeader.nLL - 1
               If LocMessage(CLoc).Dusk.LL(i) <> 0 Then
                  If LocMessage(CLoc).Dusk.LL(i) > 0 Then
                     s = 5
                  Else
                     s = 1
                  End If
                  .gPlot.PlotCross(LocMessage(CLoc).Dusk.TimeDate(i), Math.Abs(LocMessage(CLoc).Dusk.LL(i)), Pens.Black, s)
                  .gPlot.PlotCross(LocMessage(CLoc).Dusk.TimeDate(i), (LocMessage(CLoc).Dusk.Depth(i) + 40) / 2, Pens.Blue, s)
               End If
               If LocMessage(CLoc).Dawn.LL(i) <> 0 Then
                  If LocMessage(CLoc).Dawn.LL(i) > 0 Then
                     s = 5
                  Else
                     s = 1
                  End If
                  .gPlot.PlotCross(LocMessage(CLoc).Dawn.TimeDate(i), Math.Abs(LocMessage(CLoc).Dawn.LL(i)), Pens.Black, s)
                  .gPlot.PlotCross(LocMessage(CLoc).Dawn.TimeDate(i), (LocMessage(CLoc).Dawn.Depth(i) + 40) / 2, Pens.Blue, s)
               End If
            Next i
            ' Dawn and dusk slopes must have opposite signs. This check runs only when ShowGraph
            ' is set; a record that fails it is rejected and the fit flagged as failed.
            If bestDawn.Time = Date.FromOADate(0) Or bestDusk.Time = Date.FromOADate(0) Or bestDusk.Slope * bestDawn.Slope > 0 Then
               LocMessage(CLoc).Rejected = True
               LocMessage(CLoc).SysComments = "Bad longitude slope for dusk or dawn"
               GoTo Longfail
            End If
            'Draw fit to dusk data
            TestTime = LocMessage(CLoc).Dusk.TimeDate(0).AddHours(-1)
            .gPlot.gSet(TestTime, bestDusk.DayLL * (1 - Math.Exp((TestTime.ToOADate - bestDusk.Time.ToOADate) * bestDusk.Slope)))
            Do
               TestTime = TestTime.AddMinutes(2)
               .gPlot.Line(TestTime, bestDusk.DayLL * (1 - Math.Exp((TestTime.ToOADate - bestDusk.Time.ToOADate) * bestDusk.Slope)), Pens.LimeGreen)
            Loop While TestTime <= LocMessage(CLoc).Dusk.TimeDate(LocHeader.nLL - 1).AddHours(1)
            'Draw fit to dawn data
            TestTime = LocMessage(CLoc).Dawn.TimeDate(0).AddHours(-1)
            .gPlot.gSet(TestTime, bestDawn.DayLL * (1 - Math.Exp((TestTime.ToOADate - bestDawn.Time.ToOADate) * bestDawn.Slope)))
            Do
               TestTime = TestTime.AddMinutes(2)
               .gPlot.Line(TestTime, bestDawn.DayLL * (1 - Math.Exp((TestTime.ToOADate - bestDawn.Time.ToOADate) * bestDawn.Slope)), Pens.LimeGreen)
            Loop While TestTime <= LocMessage(CLoc).Dawn.TimeDate(LocHeader.nLL - 1).AddHours(1)
            .pctPlot.Refresh()
         End If

         Err.Clear()
         n = 0 : sumLong = 0 : Depth = 0 : sumLong2 = 0
         For i = 0 To LocHeader.nLL - 1
            ' Only positive dusk levels above the current dusk level less darkOffset are paired.
            If LocMessage(CLoc).Dusk.LL(i) > 0 And LocMessage(CLoc).Dusk.LL(i) > current.Dusk - darkOffset Then
               tDusk = LocMessage(CLoc).Dusk.TimeDate(i).ToOADate
               duskLL = bestDusk.DayLL * (1 - Math.Exp((tDusk - bestDusk.Time.ToOADate) * bestDusk.Slope))
               ' duskRate is the time derivative of the dusk model at tDusk. The next line solves
               ' the dawn model's derivative, -DayLL*Slope*exp(Slope*(t - Time)), equal to
               ' -duskRate for t. A negative log argument gives NaN, which fails the range test
               ' below and skips that pair.
               duskRate = -bestDusk.DayLL * bestDusk.Slope * Math.Exp((tDusk - bestDusk.Time.ToOADate) * bestDusk.Slope)
               tDawn = Math.Log(duskRate / (bestDawn.Slope * bestDawn.DayLL)) / bestDawn.Slope + bestDawn.Time.ToOADate
               ' The pair is used only when tDawn falls inside the recorded dawn window.
               If tDawn > LocMessage(CLoc).Dawn.TimeDate(0).ToOADate And tDawn <= LocMessage(CLoc).Dawn.TimeDate(LocHeader.nLL - 1).ToOADate Then
                  TestTime = Date.FromOADate((tDusk + tDawn) / 2)
                  dawnLL = bestDawn.DayLL * (1 - Math.Exp((tDawn - bestDawn.Time.ToOADate) * bestDawn.Slope))
                  If dawnLL > current.Dawn - darkOffset Then
                     If ShowLines Then
                        .pctPlot.ForeColor = Color.Magenta
                        .gPlot.gSet(tDusk, LocMessage(CLoc).Dusk.LL(i))
                        .gPlot.Line(tDusk, i * 3 + 3, Pens.Magenta)
                        .gPlot.Line(tDawn, i * 3 + 3, Pens.Magenta)
                        .gPlot.Line(tDawn, dawnLL, Pens.Magenta)
                        .gPlot.Line(TestTime, 0, TestTime, 255, Pens.Magenta)
                     End If
                     ' Depth accumulates the dawn-minus-dusk level differences. It is averaged
                     ' later and assigned as cloud cover to the dusk side when positive and to the
                     ' dawn side otherwise.
                     Depth = Depth + (dawnLL - duskLL)
                     ' Times are summed relative to ScaleLeft, which is added back after
                     ' averaging.
                     sumLong = sumLong + TestTime.ToOADate - .gPlot.ScaleLeft
                     sumLong2 = sumLong2 + (TestTime.ToOADate - .gPlot.ScaleLeft) ^ 2
                     n = n + 1
                  End If
               End If
            End If
         Next i
      End With
      If n > 0 Then
         TestTime = Date.FromOADate(frmGPE.gPlot.ScaleLeft + sumLong / n)
         ' Sample standard deviation in days with the n/(n-1) correction. A single pair has
         ' exactly zero variance and takes the else branch, so n - 1 = 0 is never divided by.
         If (sumLong2 / n - (sumLong / n) ^ 2) > 0 Then
            sd = Math.Sqrt((sumLong2 / n - (sumLong / n) ^ 2) * n / (n - 1))
         Else
            sd = 0
         End If
         Depth = CShort(Depth / n)
         lon = CalcLong(TestTime)
         bestDusk.Midnight = TestTime
         bestDusk.Longitude = CSng(lon)
         ' Days times 360 gives degrees, so an SD of 0.002 day becomes 0.72 degrees; values under
         ' 0.1 are raised to 0.1.
         bestDusk.LongSD = CSng(sd * 360)
         If bestDusk.LongSD < 0.1 Then bestDusk.LongSD = 0.1
         bestDawn.Midnight = bestDusk.Midnight
         bestDawn.Longitude = bestDusk.Longitude
         bestDawn.LongSD = bestDusk.LongSD
         If Depth > 0 Then
            bestDawn.CloudCover = 0 : bestDusk.CloudCover = Depth
         Else
            bestDawn.CloudCover = -Depth : bestDusk.CloudCover = 0
         End If
      Else
' Reached by any runtime error or a failed slope check, as well as when no pair qualified.
Longfail:
         bestDusk.Longitude = 0 : bestDawn.Longitude = 0 : bestDusk.Midnight = Date.FromOADate(0) 'Places a flag in the main routine to use the old longitude
      End If
      frmGPE.Refresh()
   End Sub

#End Region

#Region "KML Functions"

   ''' <summary>
   ''' Builds one KML document with a folder for each enabled source, in a fixed order: raw
   ''' locations, Argos, deploy/popup points, KFTrack, UKFSST and the two Trackit variants. The four
   ''' filtered tracks get error blobs added. The document is written as the bytes from ToKML,
   ''' replacing any file already at fileName.
   ''' </summary>
   Public Sub ExportToKML(ByVal name As String, ByVal fileName As String)
      Dim kmlDoc As New geDocument
      'Export KML (Google Earth) File
      kmlDoc.Name = name
      kmlDoc.Features.Add(MakeKMLTrack("Unfiltered", LocHeader.RawColor))
      If LocHeader.ExtArgosEnabled Then
         kmlDoc.Features.Add(MakeKMLTrack("Argos", LocHeader.ExtArgosColor))
      End If
      ' An absolute latitude of 90 or more on both the deploy and popup positions means neither is
      ' set, so that folder is left out.
      If Math.Abs(LocHeader.Deploy.Lat) < 90 Or Math.Abs(LocHeader.Popup.Lat) < 90 Then
         kmlDoc.Features.Add(MakeKMLDeployPopup("Deploy/Recover/Popup", LocHeader.RawColorPopup))
      End If
      If LocHeader.KFTrackEnabled Then
         Dim track As geContainer = MakeKMLTrack("KFTrack", LocHeader.KFTrackColor)
         AddKMLErrorBlobs(track, "KFTrack", LocHeader.KFTrackColor)
         kmlDoc.Features.Add(track)
      End If
      If LocHeader.UKFSSTEnabled Then
         Dim track As geContainer = MakeKMLTrack("UKFSST", LocHeader.UKFSSTColor)
         AddKMLErrorBlobs(track, "UKFSST", LocHeader.UKFSSTColor)
         kmlDoc.Features.Add(track)
      End If
      If LocHeader.TrackitEnabled Then
         Dim track As geContainer = MakeKMLTrackitTrack("", LocHeader.TrackitColor)
         AddKMLTrackitErrorBlobs(track, "", LocHeader.TrackitColor)
         kmlDoc.Features.Add(track)
      End If
      If LocHeader.TrackitSSTEnabled Then
         Dim track As geContainer = MakeKMLTrackitTrack("sst", LocHeader.TrackitSSTColor)
         AddKMLTrackitErrorBlobs(track, "sst", LocHeader.TrackitSSTColor)
         kmlDoc.Features.Add(track)
      End If
      Dim kml As New geKML(kmlDoc)
      System.IO.File.WriteAllBytes(fileName, kml.ToKML)

   End Sub
#End Region

   ''' <summary>
   ''' Wraps a longitude into -180..180 by whole turns: 190 gives -170, and -540 gives -180.
   ''' </summary>
   Public Function Long180(ByVal longitude As Double) As Double
      Do While longitude > 180
         longitude -= 360
      Loop
      Do While longitude < -180
         longitude += 360
      Loop
      Return longitude
   End Function

   ''' <summary>
   ''' Picks the SST for record i, where a zero SSTtime marks that side as missing. With both sides
   ''' present, the shallower reading (smaller SSTdepth) wins and a tie goes to dusk. With neither
   ''' present, NaN is returned.
   ''' </summary>
   Public Function getSST(ByVal i As Short) As Single
      If LocMessage(i).Dawn.SSTtime = Date.FromOADate(0) Then
         If LocMessage(i).Dusk.SSTtime = Date.FromOADate(0) Then
            Return Single.NaN
         Else
            Return LocMessage(i).Dusk.SST
         End If
      ElseIf LocMessage(i).Dusk.SSTtime = Date.FromOADate(0) Then
         Return LocMessage(i).Dawn.SST
      ElseIf LocMessage(i).Dawn.SSTdepth < LocMessage(i).Dusk.SSTdepth Then
         Return LocMessage(i).Dawn.SST
      Else
         Return LocMessage(i).Dusk.SST
      End If
   End Function

   ''' <summary>
   ''' Resets the track colours and display flags to defaults, showing every layer except
   ''' user-rejected points, and sets Dirty.
   ''' </summary>
   Public Sub InitColors()
      LocHeader.RawColor = Color.White
      LocHeader.UserRejectedColor = Color.FromArgb(255, 255, 213, 213)
      LocHeader.RawColorActive = Color.Cyan
      LocHeader.RawColorPopup = Color.Yellow
      LocHeader.ExtArgosColor = Color.LimeGreen
      LocHeader.KFTrackColor = Color.Magenta
      LocHeader.UKFSSTColor = Color.Brown
      LocHeader.TrackitColor = Color.Blue
      LocHeader.TrackitSSTColor = Color.PaleVioletRed

      LocHeader.RawDisplayed = True
      LocHeader.UserRejectedDisplayed = False
      LocHeader.RawActiveDisplayed = True
      LocHeader.RawPopupDisplayed = True
      LocHeader.ExtArgosDisplayed = True
      LocHeader.KFTrackDisplayed = True
      LocHeader.UKFSSTDisplayed = True
      LocHeader.TrackitDisplayed = True
      LocHeader.TrackitSSTDisplayed = True
      Dirty = True
   End Sub

   ''' <summary>
   ''' Looks up the executable registered to open files with the given extension, through the
   ''' Windows shell association API. "" is returned when the lookup fails.
   ''' </summary>
   Function FindApplication(Extension As String) As String
      Dim p As Integer = Extension.LastIndexOf(".")
      Dim sz As String
      Dim ret As UInteger
      Dim len As Long

      ' LastIndexOf is 0-based and Mid is 1-based, so Mid(p + 1) starts at the dot. "data.csv"
      ' gives ".csv", and "csv" without a dot also becomes ".csv".
      If (p >= 0) Then
         Extension = Mid(Extension, p + 1)
      Else
         Extension = "." & Extension
      End If

      ' 260 characters is the usual Windows path limit. len goes in as the buffer size and comes
      ' back as the length written, including the terminating null, which the Left call drops.
      sz = Space(260)
      len = 260
      ret = AssocQueryString(ASSOCF.ASSOCF_INIT_IGNOREUNKNOWN, ASSOCSTR.ASSOCSTR_EXECUTABLE, Extension, "open", sz, len)
      ' A return of 0 is S_OK.
      If ret = 0 Then
         FindApplication = Left(sz, len - 1)
      Else
         FindApplication = ""
      End If

   End Function

End Module
