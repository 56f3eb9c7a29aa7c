' Stands in for the Google KML library (namespace Google.KML), which can't be had here: a small object model
' of a KML 2.2 document, written out as UTF-8 XML by geKML.ToKML.
'
' API:
'   geDocument, geFolder (both geContainer): Name, Description, Features As List(Of geFeature); New geFolder(name).
'   gePlacemark (a geFeature): Name, Description, TimeStamp As Date? (written as UTC "Z"), Style As geStyle
'     (inline, optional), Geometry As geGeometry; New gePlacemark(name, geometry).
'   geCoordinates (Structure): New geCoordinates(latitude, longitude[, altitude]) - degrees; KML order is lon,lat.
'   gePoint(New(coordinates)), geLineString(Coordinates As List(Of geCoordinates), Tessellate = True),
'   gePolygon(OuterBoundary As List(Of geCoordinates): the ring is closed on writing if it is not already).
'   geStyle: LineColor, LineWidth, IconColor, IconScale, IconHref, PolyColor (System.Drawing.Color; an empty
'     colour or Nothing leaves that part out; alpha is kept, so Color.FromArgb(128, c) is half transparent),
'     PolyOutline.
'   New geKML(document).ToKML() As Byte(): <kml xmlns="http://www.opengis.net/kml/2.2"><Document>...</kml>.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml

Namespace Google.KML

    Public MustInherit Class geFeature
        Public Name As String
        Public Description As String

        Protected MustOverride ReadOnly Property Element As String

        ''' <summary>What follows name and description inside the element.</summary>
        Protected MustOverride Sub WriteContent(ByVal w As XmlWriter)

        Friend Sub Write(ByVal w As XmlWriter)
            w.WriteStartElement(Element)
            If Name IsNot Nothing Then w.WriteElementString("name", Name)
            If Description IsNot Nothing Then w.WriteElementString("description", Description)
            WriteContent(w)
            w.WriteEndElement()
        End Sub
    End Class

    Public MustInherit Class geContainer
        Inherits geFeature
        Public ReadOnly Features As New List(Of geFeature)

        Protected Overrides Sub WriteContent(ByVal w As XmlWriter)
            For Each f As geFeature In Features
                f.Write(w)
            Next
        End Sub
    End Class

    Public Class geDocument
        Inherits geContainer
        Protected Overrides ReadOnly Property Element As String = "Document"
    End Class

    Public Class geFolder
        Inherits geContainer
        Protected Overrides ReadOnly Property Element As String = "Folder"

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class gePlacemark
        Inherits geFeature
        Public TimeStamp As Date?
        Public Style As geStyle
        Public Geometry As geGeometry
        Protected Overrides ReadOnly Property Element As String = "Placemark"

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal geometry As geGeometry)
            Me.Name = name
            Me.Geometry = geometry
        End Sub

        Protected Overrides Sub WriteContent(ByVal w As XmlWriter)
            If TimeStamp.HasValue Then
                w.WriteStartElement("TimeStamp")
                w.WriteElementString("when", TimeStamp.Value.ToString("yyyy-MM-dd\THH:mm:ss\Z", CultureInfo.InvariantCulture))
                w.WriteEndElement()
            End If
            If Style IsNot Nothing Then Style.Write(w)
            If Geometry IsNot Nothing Then Geometry.Write(w)
        End Sub
    End Class

    Public Structure geCoordinates
        Public Latitude As Double
        Public Longitude As Double
        Public Altitude As Double

        Public Sub New(ByVal latitude As Double, ByVal longitude As Double, Optional ByVal altitude As Double = 0)
            Me.Latitude = latitude
            Me.Longitude = longitude
            Me.Altitude = altitude
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(CultureInfo.InvariantCulture, "{0:0.######},{1:0.######},{2:0.##}", Longitude, Latitude, Altitude)
        End Function
    End Structure

    Public MustInherit Class geGeometry
        Friend MustOverride Sub Write(ByVal w As XmlWriter)

        Protected Shared Sub WriteCoordinates(ByVal w As XmlWriter, ByVal points As IEnumerable(Of geCoordinates))
            w.WriteElementString("coordinates", String.Join(" ", points.Select(Function(p) p.ToString())))
        End Sub
    End Class

    Public Class gePoint
        Inherits geGeometry
        Public Coordinates As geCoordinates

        Public Sub New(ByVal coordinates As geCoordinates)
            Me.Coordinates = coordinates
        End Sub

        Friend Overrides Sub Write(ByVal w As XmlWriter)
            w.WriteStartElement("Point")
            WriteCoordinates(w, {Coordinates})
            w.WriteEndElement()
        End Sub
    End Class

    Public Class geLineString
        Inherits geGeometry
        Public ReadOnly Coordinates As New List(Of geCoordinates)
        ''' <summary>Follow the ground between points.</summary>
        Public Tessellate As Boolean = True

        Friend Overrides Sub Write(ByVal w As XmlWriter)
            w.WriteStartElement("LineString")
            If Tessellate Then w.WriteElementString("tessellate", "1")
            WriteCoordinates(w, Coordinates)
            w.WriteEndElement()
        End Sub
    End Class

    Public Class gePolygon
        Inherits geGeometry
        Public ReadOnly OuterBoundary As New List(Of geCoordinates)

        Friend Overrides Sub Write(ByVal w As XmlWriter)
            Dim ring As New List(Of geCoordinates)(OuterBoundary)
            If ring.Count > 0 AndAlso Not ring(0).Equals(ring(ring.Count - 1)) Then ring.Add(ring(0))
            w.WriteStartElement("Polygon")
            w.WriteStartElement("outerBoundaryIs")
            w.WriteStartElement("LinearRing")
            WriteCoordinates(w, ring)
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteEndElement()
        End Sub
    End Class

    Public Class geStyle
        Public IconColor As Color
        Public IconScale As Single = 1
        ''' <summary>Address of the icon image; Nothing leaves the viewer's default icon.</summary>
        Public IconHref As String
        Public LineColor As Color
        Public LineWidth As Single = 1
        Public PolyColor As Color
        Public PolyOutline As Boolean = True

        Friend Sub Write(ByVal w As XmlWriter)
            w.WriteStartElement("Style")
            If Not IconColor.IsEmpty OrElse IconHref IsNot Nothing Then
                w.WriteStartElement("IconStyle")
                If Not IconColor.IsEmpty Then w.WriteElementString("color", KmlColor(IconColor))
                w.WriteElementString("scale", IconScale.ToString(CultureInfo.InvariantCulture))
                If IconHref IsNot Nothing Then
                    w.WriteStartElement("Icon")
                    w.WriteElementString("href", IconHref)
                    w.WriteEndElement()
                End If
                w.WriteEndElement()
            End If
            If Not LineColor.IsEmpty Then
                w.WriteStartElement("LineStyle")
                w.WriteElementString("color", KmlColor(LineColor))
                w.WriteElementString("width", LineWidth.ToString(CultureInfo.InvariantCulture))
                w.WriteEndElement()
            End If
            If Not PolyColor.IsEmpty Then
                w.WriteStartElement("PolyStyle")
                w.WriteElementString("color", KmlColor(PolyColor))
                w.WriteElementString("outline", If(PolyOutline, "1", "0"))
                w.WriteEndElement()
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>KML colours are aabbggrr.</summary>
        Private Shared Function KmlColor(ByVal c As Color) As String
            Return String.Format("{0:x2}{1:x2}{2:x2}{3:x2}", c.A, c.B, c.G, c.R)
        End Function
    End Class

    ''' <summary>Writes a document as a KML 2.2 file.</summary>
    Public Class geKML
        Private ReadOnly document As geDocument

        Public Sub New(ByVal document As geDocument)
            Me.document = document
        End Sub

        ''' <summary>The whole file as UTF-8 bytes, without a byte-order mark.</summary>
        Public Function ToKML() As Byte()
            Using buffer As New MemoryStream()
                Using w As XmlWriter = XmlWriter.Create(buffer, New XmlWriterSettings With {.Indent = True, .Encoding = New UTF8Encoding(False)})
                    w.WriteStartElement("kml", "http://www.opengis.net/kml/2.2")
                    document.Write(w)
                    w.WriteEndElement()
                End Using
                Return buffer.ToArray()
            End Using
        End Function
    End Class

End Namespace
