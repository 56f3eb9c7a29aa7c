' Defines the position, calibration, filter and header records the program keeps in memory and
' writes to binary files, plus an elevation grid lookup. WorldMap reads a 2161 by 1081 grid of
' 16-bit heights from a file beside the executable in its constructor, then answers lookups by
' longitude and latitude in one-sixth-degree steps. The header, location, dawn/dusk and
' calibration types each make deep copies of themselves with a BinaryFormatter round trip through
' a memory stream, so every type nested in them must be serializable. Wcg2Binder limits which
' types a binary read may create.
Option Strict On
Option Explicit On
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Module modStructures
	Public Structure mapsegment
        Public startIndex As Short
        Public endIndex As Short
		Public minLon As Single
		Public maxLon As Single
		Public minLat As Single
		Public maxLat As Single
		Public land As Boolean
	End Structure
	Public Class WorldMap
		''' <summary>
		''' Indexed as (longitude index, latitude index), bounds 0..2160 and 0..1080, one cell per
		''' sixth of a degree; index 1080 on the first axis is longitude 0 and index 540 on the
		''' second is latitude 0.
		''' </summary>
		Private _map(2160, 1080) As Short
		Default ReadOnly Property Height(ByVal Lon As Single, _
		ByVal Lat As Single) As Short
			Get
				Dim i As Integer
				Dim j As Integer
				' A latitude beyond the poles returns 0 without touching the grid.
				If Math.Abs(Lat) > 90 Then
					Height = 0
					Exit Property
				End If
				' CInt rounds to the nearest integer, with ties to even, so Lon -10.1 gives -60.6
				' and then -61.
				i = CInt(Lon * 6)
				j = CInt(Lat * 6)
                ' Wraps the longitude step into -1080..1080 so any longitude maps onto the grid,
                ' e.g. Lon 190 gives 1140, then -1020, and array index 60 after the offset below.
                While i > 1080
                    i = i - 2160
                End While
                While i < -1080
                    i = i + 2160
                End While
				' Latitude steps above the north edge are held at 540, the last row.
				If j > 540 Then j = 540
				If j < -540 Then i = -540
				' Shifts signed steps to array indices, e.g. Lat 45 gives 270 and then index 810.
				i = i + 1080
				j = j + 540
				Height = _map(i, j)
			End Get
		End Property
		Public Sub New()
			Dim i As Short
			Dim j As Short
			' FileMode.Open throws if the elevation file is not in the application folder, so a
			' WorldMap cannot be built without it.
			Dim fs As New FileStream(My.Application.Info.DirectoryPath & "\world.10min.elevation", _
			FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
			Dim br As New BinaryReader(fs)
			Try
				' The file stores rows north first: the first row (i = 0) lands at latitude index
				' 1080, which is +90, and each row holds 2161 values starting at longitude index
				' 0, which is -180. The file must hold at least 2161 × 1081 little-endian Int16
				' values (4,672,082 bytes), or ReadInt16 throws EndOfStreamException.
				For i = 0 To 1080
					For j = 0 To 2160
						_map(j, 1080 - i) = br.ReadInt16
					Next
				Next
			Finally
				' Runs even when a read throws, so the file handle is released on a short or
				' missing file.
				fs.Close()
				br.Close()
			End Try
			fs = Nothing
			br = Nothing
		End Sub
	End Class
	<Serializable()> Public Structure ArgosLocation
		Dim Passtime As Date
        Public Quality As Short
		Public Latitude As Single
		Public Longitude As Single
		Dim Enabled As Boolean
	End Structure
	<Serializable()> Public Structure LongitudeFit
		Dim DayLL As Single
		Dim Slope As Single
		Dim Time As Date
        Public CloudCover As Short
		Public Longitude As Single
		Public LongSD As Single
		Dim Midnight As Date
        Public Threshold As Short
	End Structure
	<Serializable()> Public Structure EndPoint
		Dim Lat As Single
		Dim Lon As Single
		Dim TimeDate As Date
		Dim TimeErrorSeconds As Integer
	End Structure
	<Serializable()> Public Structure LatCalEntry
		Dim Enabled As Boolean
		''' <summary>
		''' VBFixedArray(11) sets an upper bound of 11, so 12 elements, for VB file I/O only; in
		''' memory the arrays stay Nothing until LatCalType's constructor allocates them.
		''' </summary>
		<VBFixedArray(11)> Public LL() As Short
		<VBFixedArray(11)> Public zenith() As Single
        Public CloudCover As Short
	End Structure
    <Serializable()> Public Structure OffLand
        Public Enabled As Boolean
        Public Latitude As Single
        Public LatSouth As Single
        Public LatNorth As Single
        Public Longitude As Single
        Public LongError As Single
    End Structure
	<Serializable()> Public Structure booleanDawnDusk
		Dim Dawn As Boolean
		Dim Dusk As Boolean
	End Structure
	<Serializable()> Public Structure longDawnDusk
		Dim Dawn As Integer
		Dim Dusk As Integer
	End Structure
	<Serializable()> Public Structure dateDawnDusk
		Dim Dawn As Date
		Dim Dusk As Date
	End Structure
	<Serializable()> Public Structure singleDawnDusk
		Dim Dawn As Single
		Dim Dusk As Single
	End Structure
	<Serializable()> Public Structure integerDawnDusk
        Public Dawn As Short
        Public Dusk As Short
	End Structure
	<Serializable()> Public Structure LatCalPairedEntry
        Public Index As Short
		Public LocType As Short
		Public Latitude As Single
		Public Longitude As Single
		Public Dawn As LatCalEntry
		Public Dusk As LatCalEntry
        Public CommonCloudCover As Short
    End Structure
    <Serializable()> Public Structure Kalman
        Public Enabled As Boolean
        Public Latitude As Single
        Public LatError As Single
        Public Longitude As Single
        Public LongError As Single
        Public Psmooth11 As Single
        Public Psmooth12 As Single
        Public Psmooth21 As Single
        Public Psmooth22 As Single
        Public TimeDate As Date
        Public SST As Single
    End Structure
    ''' <summary>
    ''' Holds the same fields as Kalman except SST; DawnOrDusk uses it for its Trackit and
    ''' TrackitSST fields.
    ''' </summary>
    <Serializable()> Public Structure KalmanWithDate
        Public Enabled As Boolean
        Public Latitude As Single
        Public LatError As Single
        Public Longitude As Single
        Public LongError As Single
        Public Psmooth11 As Single
        Public Psmooth12 As Single
        Public Psmooth21 As Single
        Public Psmooth22 As Single
        Public TimeDate As Date
    End Structure
    <Serializable()> Public Structure singleBestCurrent
        Public Best As Single
        Public Current As Single
    End Structure
    <Serializable()> Public Structure integerBestCurrent
        Public Best As Short
        Public Current As Short
    End Structure
    <Serializable()> Public Structure FilterParams
        Implements System.Runtime.Serialization.ISerializable
        ''' <summary>
        ''' Each field is written by GetObjectData and read back by the serialization constructor
        ''' under its own name; a field added to one but not the other is lost or left at its
        ''' default on read.
        ''' </summary>
        Public MaxLatMSD As Single
        Public MaxLatU As Short
        Public MaxDeltaCC As Short
        ''' <summary>
        ''' Files written while the MSD limit was a whole number hold it as a Short; GetSingle reads
        ''' either.
        ''' </summary>
        Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MaxLatMSD = info.GetSingle("MaxLatMSD")
            MaxLatU = info.GetInt16("MaxLatU")
            MaxDeltaCC = info.GetInt16("MaxDeltaCC")
        End Sub
        ''' <summary>
        ''' The key strings must match the ones the serialization constructor reads, or
        ''' deserialization throws.
        ''' </summary>
        Public Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
            info.AddValue("MaxLatMSD", MaxLatMSD)
            info.AddValue("MaxLatU", MaxLatU)
            info.AddValue("MaxDeltaCC", MaxDeltaCC)
        End Sub
    End Structure
    Public Class gFitFormat
        Public gT1 As Double = 0
        Public gS As Double = 0
        Public gChi As Double = 99999.0#
        Public CloudCover As Short = 0
    End Class
    <Serializable()> Public Class V2HeaderFormat
        Public CurrentId As Integer
        Public Nloc As Short
        Public LatCalibrated As Boolean
        Public LongAllProcessed As Boolean
        Public LatAllProcessed As Boolean
        Public Model As Short
        Public ZtoLLcoef(4) As Double
        Public Deploy As EndPoint
        Public Popup As EndPoint
        Public Hemisphere As Short
        ''' <summary>
        ''' Two bytes, indices 0 and 1.
        ''' </summary>
        Public Major(1) As Byte
        Public Minor As Short
        Public Revision As Short
        Public Use360long As Boolean
        Public MinLL As Short
        Public MaxLL As Short
        Public LowLL As Short
        Public HighLL As Short
        Public AutoMinMaxLL As Boolean
        Public HasArgos As Boolean
        Public Instrument As Short
        Public AnalysisMajor As Short
        Public Source As Short
        Public AnalysisMinor As Short
        Public AnalysisRevision As Short
        Public nLL As Short
        Public StartDate As Date
        Public EndDate As Date
        Public EkstromLimits As Boolean
        Public HillLimits As Boolean
        ''' <summary>
        ''' Holds 37 NUL characters until Title is set; after a set, its length is that of the
        ''' assigned string.
        ''' </summary>
        Dim iTitle(36) As Char
        ''' <summary>
        ''' The getter returns the whole buffer, so an unset title comes back as 37 NUL characters
        ''' rather than an empty string; the setter needs a non-Nothing value because it calls
        ''' ToCharArray on it.
        ''' </summary>
        Public Property Title() As String
            Get
                Dim t As String
                t = New String(iTitle)
                Title = t
            End Get
            Set(ByVal Value As String)
                iTitle = Value.ToCharArray()
            End Set
        End Property
        Public minZ As Short
        Public maxZ As Short
        Public TargetLL As Short
        Public ExtArgosEnabled As Boolean
        Public KFTrackEnabled As Boolean
        Public UKFSSTEnabled As Boolean
        Public TrackitEnabled As Boolean
        Public TrackitSSTEnabled As Boolean
        Public KeepOffLand As Boolean
        Public ExtArgosDisplayed As Boolean
        Public RawDisplayed As Boolean
        Public UserRejectedDisplayed As Boolean
        Public RawActiveDisplayed As Boolean
        Public RawPopupDisplayed As Boolean
        Public KFTrackDisplayed As Boolean
        Public UKFSSTDisplayed As Boolean
        Public TrackitDisplayed As Boolean
        Public TrackitSSTDisplayed As Boolean
        Public RawColor As System.Drawing.Color
        Public UserRejectedColor As System.Drawing.Color
        Public RawColorActive As System.Drawing.Color
        Public RawColorPopup As System.Drawing.Color
        Public ExtArgosColor As System.Drawing.Color
        Public KFTrackColor As System.Drawing.Color
        Public UKFSSTColor As System.Drawing.Color
        Public TrackitColor As System.Drawing.Color
        Public TrackitSSTColor As System.Drawing.Color
        Public Filter As FilterParams
        ''' <summary>
        ''' Replaces H with a new deep copy; the object H pointed to before is left unchanged, and
        ''' the copy shares no arrays or nested objects with Me. Serialize throws if any field's
        ''' type is not marked serializable.
        ''' </summary>
        Public Sub CopyTo(ByRef H As V2HeaderFormat)
            Dim ms As New MemoryStream
            Dim bf As New BinaryFormatter
            bf.Serialize(ms, Me)
            ' Rewinds the stream so Deserialize reads from the start of what was just written.
            ms.Position = 0
            H = CType(bf.Deserialize(ms), V2HeaderFormat)
            ms = Nothing
            bf = Nothing
        End Sub
    End Class
    <Serializable()> Public Class VxLocFormat
        Public Record As Short
        Public Dawn As DawnOrDusk
        Public Dusk As DawnOrDusk
        Public Type As DawnDuskType
        Public MidSomething As Date
        Public Midnight As Boolean
        Public Longitude As Single
        Public LonSD As Single
        Public Latitude As Single
        Public LatSouth As Single
        Public LatNorth As Single
        Public LatMSD As Single
        Public LatLLCount As Short
        Public LatProcessed As Boolean
        Public LatOffset As Short
        Public LatUncertainty As Single
        Public Rejected As Boolean
        Public UserRejected As Boolean
        Public DeepestDailyDepth As Single
        ''' <summary>
        ''' Buffers of 161 and 93 characters, exposed as strings by the Comments and SysComments
        ''' properties below.
        ''' </summary>
        Dim iComments(160) As Char
        Dim iSysComments(92) As Char
        Public K As Integer
        Public Argos As ArgosLocation
        Public KFtrack As Kalman
        Public UKFSST As Kalman
        ''' <summary>
        ''' The DawnOrDusk arrays start as Nothing because VBFixedArray does not allocate; this
        ''' fills each with 12 elements so callers can index 0..11 straight away.
        ''' </summary>
        Public Sub New()
            Dawn.LL = New Short(11) {}
            Dawn.TimeDate = New Date(11) {}
            Dawn.Depth = New Short(11) {}
            Dusk.LL = New Short(11) {}
            Dusk.TimeDate = New Date(11) {}
            Dusk.Depth = New Short(11) {}
        End Sub
        Public Sub CopyTo(ByRef R As VxLocFormat)
            Dim ms As New MemoryStream
            Dim bf As New BinaryFormatter
            bf.Serialize(ms, Me)
            ms.Position = 0
            R = CType(bf.Deserialize(ms), VxLocFormat)
            ms = Nothing
            bf = Nothing
        End Sub
        Public Property SysComments() As String
            Get
                SysComments = New String(iSysComments)
            End Get
            Set(ByVal Value As String)
                iSysComments = Value.ToCharArray()
            End Set
        End Property
        Public Property Comments() As String
            Get
                Comments = New String(iComments)
            End Get
            Set(ByVal Value As String)
                iComments = Value.ToCharArray()
            End Set
        End Property

    End Class
    <Serializable()> Public Class V4LocFormat
        Public Record As Short
        Public Dawn As DawnOrDusk
        Public Dusk As DawnOrDusk
        Public Type As Short
        Public MidSomething As Date
        Public Midnight As Boolean
        Public Longitude As Single
        Public LonSD As Single
        Public Latitude As Single
        Public LatSouth As Single
        Public LatNorth As Single
        Public LatMSD As Single
        Public LatLLCount As Short
        Public LatProcessed As Boolean
        Public LatOffset As Short
        Public LatUncertainty As Single
        Public Rejected As Boolean
        Public UserRejected As Boolean
        Public DeepestDailyDepth As Single
        Dim iComments(160) As Char
        Dim iSysComments(92) As Char
        Public K As Integer
        Public Argos As ArgosLocation
        Public KFtrack As Kalman
        Public UKFSST As Kalman
        Public Sub New()
            Dawn.LL = New Short(11) {}
            Dawn.TimeDate = New Date(11) {}
            Dawn.Depth = New Short(11) {}
            Dusk.LL = New Short(11) {}
            Dusk.TimeDate = New Date(11) {}
            Dusk.Depth = New Short(11) {}
        End Sub
        ''' <summary>
        ''' Builds this record field by field from a VxLocFormat, so the two types can hold the same
        ''' data even though their Type fields differ in type.
        ''' </summary>
        Public Sub New(ByVal v5 As VxLocFormat)
            Dawn.LL = New Short(11) {}
            Dawn.TimeDate = New Date(11) {}
            Dawn.Depth = New Short(11) {}
            Dusk.LL = New Short(11) {}
            Dusk.TimeDate = New Date(11) {}
            Dusk.Depth = New Short(11) {}
            Record = v5.Record
            ' CopyTo replaces the arrays just allocated with deep copies of v5's, so the new
            ' record shares no arrays with v5.
            v5.Dawn.CopyTo(Dawn)
            v5.Dusk.CopyTo(Dusk)
            ' The DawnDuskType value is stored as its Short number.
            Type = CShort(v5.Type)
            MidSomething = v5.MidSomething
            Midnight = v5.Midnight
            Longitude = v5.Longitude
            LonSD = v5.LonSD
            Latitude = v5.Latitude
            LatSouth = v5.LatSouth
            LatNorth = v5.LatNorth
            LatMSD = v5.LatMSD
            LatLLCount = v5.LatLLCount
            LatProcessed = v5.LatProcessed
            LatOffset = v5.LatOffset
            LatUncertainty = v5.LatUncertainty
            Rejected = v5.Rejected
            UserRejected = v5.UserRejected
            DeepestDailyDepth = v5.DeepestDailyDepth
            ' Goes through the properties, so each character buffer is rebuilt from the string and
            ' takes that string's length.
            Comments = v5.Comments
            SysComments = v5.SysComments
            K = v5.K
            Argos = v5.Argos
            KFtrack = v5.KFtrack
            UKFSST = v5.UKFSST
        End Sub

        Public Sub CopyTo(ByRef R As V4LocFormat)
            Dim ms As New MemoryStream
            Dim bf As New BinaryFormatter
            bf.Serialize(ms, Me)
            ms.Position = 0
            R = CType(bf.Deserialize(ms), V4LocFormat)
            ms = Nothing
            bf = Nothing
        End Sub

        Public Property SysComments() As String
            Get
                SysComments = New String(iSysComments)
            End Get
            Set(ByVal Value As String)
                iSysComments = Value.ToCharArray()
            End Set
        End Property
        Public Property Comments() As String
            Get
                Comments = New String(iComments)
            End Get
            Set(ByVal Value As String)
                iComments = Value.ToCharArray()
            End Set
        End Property
    End Class
    <Serializable()> Public Structure DawnOrDusk
        <VBFixedArray(11)> Public TimeDate() As Date
        Public Timeoffset As Integer
        <VBFixedArray(11)> Public LL() As Short
        Public LLcount As Short
        <VBFixedArray(11)> Public Depth() As Short
        Public minDepth As Short
        Public maxDepth As Short
        Public DeepestDailyDepth As Single
        Public ShallowAtten As Single
        Public DeepAtten As Single
        Public SST As Single
        Public SSTtime As Date
        Public SSTdepth As Short
        Public Repeats As Short
        Public LLscale As Single
        Public LongFit As LongitudeFit
        Public CloudCover As Short
        Public TravelMetric As Short
        Public FoundPrevious As Boolean
        Public Trackit As KalmanWithDate
        Public TrackitSST As KalmanWithDate
        ''' <summary>
        ''' Me is boxed and serialized, so the copy gets its own TimeDate, LL and Depth arrays;
        ''' plain structure assignment would copy only the array references.
        ''' </summary>
        Public Sub CopyTo(ByRef H As DawnOrDusk)
            Dim ms As New MemoryStream
            Dim bf As New BinaryFormatter
            bf.Serialize(ms, Me)
            ms.Position = 0
            H = CType(bf.Deserialize(ms), DawnOrDusk)
            ms = Nothing
            bf = Nothing
        End Sub
    End Structure
	Public Structure trackit
		Dim TimeDate As Date
		Dim SST As Single
		Dim Depth As Single
		Public LL As Short
	End Structure
	<Serializable()> Public Class LatCalType
		''' <summary>
		''' Four paired entries, indices 0 to 3, each with its own Dawn and Dusk arrays.
		''' </summary>
		Public entries(3) As LatCalPairedEntry
		Public Sub New()
			Dim i As Short
			For i = 0 To 3
				' Allocates each 12-element array that VBFixedArray only declares, so every
				' entry's LL and zenith can be indexed 0..11 as soon as the object exists.
				ReDim entries(i).Dawn.LL(11)
				ReDim entries(i).Dawn.zenith(11)
				ReDim entries(i).Dusk.LL(11)
				ReDim entries(i).Dusk.zenith(11)
			Next
		End Sub
		Public Sub CopyTo(ByRef L As LatCalType)
			Dim ms As New MemoryStream
			Dim bf As New BinaryFormatter
			bf.Serialize(ms, Me)
			ms.Position = 0
			L = CType(bf.Deserialize(ms), LatCalType)
			ms = Nothing
			bf = Nothing
		End Sub
	End Class
	''' <summary>
	''' Lets a .wcg2 file name only the types the program writes into it: its own records, the
	''' Kalman filter parameters and System.Drawing.Color. Any other type stops the read.
	''' </summary>
	Public Class Wcg2Binder
		Inherits System.Runtime.Serialization.SerializationBinder
		''' <summary>
		''' Called by the formatter for each type name in the stream. Only the simple assembly name
		''' is compared, so version and culture in the stored name do not matter.
		''' </summary>
		Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
			Dim t As Type = Nothing
			Select Case New System.Reflection.AssemblyName(assemblyName).Name
				Case GetType(Wcg2Binder).Assembly.GetName().Name
					' Any type name from this program's own assembly is allowed; Assembly.GetType
					' returns Nothing for a name it does not hold.
					t = GetType(Wcg2Binder).Assembly.GetType(typeName)
				Case GetType(SyneNia.UKFSSTDriver.KFilterParam).Assembly.GetName().Name
					' Any type in the assembly that defines KFilterParam is allowed on the same
					' terms.
					t = GetType(SyneNia.UKFSSTDriver.KFilterParam).Assembly.GetType(typeName)
				Case GetType(System.Drawing.Color).Assembly.GetName().Name
					' From System.Drawing's assembly, only the exact full name of Color is
					' accepted.
					If typeName = GetType(System.Drawing.Color).FullName Then t = GetType(System.Drawing.Color)
			End Select
			' An unlisted assembly or an unknown type name leaves t as Nothing, and this exception
			' ends the whole deserialize call.
			If t Is Nothing Then Throw New System.Runtime.Serialization.SerializationException("A .wcg2 file holds no " & typeName)
			Return t
		End Function
	End Class
End Module
