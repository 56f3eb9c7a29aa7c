Option Strict Off
Option Explicit On

Imports Google.KML
Partial Module modPublic

#Region "KML tracks"

   ''' <summary>
   ''' The positions of one track, in message order, as Kalman records (position, errors in
   ''' degrees, time): "Unfiltered" the light-based estimates with a latitude, "Argos" the external
   ''' Argos fixes, "KFTrack" and "UKFSST" the filter outputs, "Trackit" and "Trackitsst" the
   ''' Trackit results of each message's event (dusk for midnight records, else dawn). Rejected
   ''' messages are left out.
   ''' </summary>
   Private Function KMLTrackPoints(ByVal name As String) As List(Of Kalman)
      Dim points As New List(Of Kalman)
      Dim p As Kalman
      Dim t As KalmanWithDate
      Dim i As Integer
      Dim messageTime As Date

      If name = "Argos" Then
         If LocalLocations IsNot Nothing Then
            For Each a As ArgosLocation In LocalLocations
               If a.Enabled Then
                  p = New Kalman
                  p.Enabled = True
                  p.Latitude = a.Latitude
                  p.Longitude = a.Longitude
                  p.TimeDate = a.Passtime
                  points.Add(p)
               End If
            Next
         End If
         Return points
      End If
      For i = 0 To LocHeader.Nloc - 1
         With LocMessage(i)
            If .Rejected Or .UserRejected Then Continue For
            ' As in the CSV export, a midday is dated 12 hours after its MidSomething.
            messageTime = If(.Midnight, .MidSomething, .MidSomething.AddHours(12))
            Select Case name
               Case "Unfiltered"
                  p = New Kalman
                  p.Enabled = .LatProcessed
                  p.Latitude = .Latitude
                  p.LatError = (.LatNorth - .LatSouth) / 2
                  p.Longitude = .Longitude
                  p.LongError = .LonSD
                  p.TimeDate = messageTime
               Case "KFTrack"
                  p = .KFtrack
               Case "UKFSST"
                  p = .UKFSST
                  ' The UKFSST results carry no date of their own: they take their message's.
                  p.TimeDate = messageTime
               Case Else
                  If name = "Trackit" Then
                     t = IIf(.Midnight, .Dusk.Trackit, .Dawn.Trackit)
                  Else
                     t = IIf(.Midnight, .Dusk.TrackitSST, .Dawn.TrackitSST)
                  End If
                  p = New Kalman
                  p.Enabled = t.Enabled
                  p.Latitude = t.Latitude
                  p.LatError = t.LatError
                  p.Longitude = t.Longitude
                  p.LongError = t.LongError
                  p.TimeDate = t.TimeDate
            End Select
         End With
         If p.Enabled Then points.Add(p)
      Next
      Return points
   End Function

   ''' <summary>
   ''' A folder holding the track as a line and one dated point per position, in the track's colour.
   ''' </summary>
   Private Function MakeKMLPoints(ByVal name As String, ByVal points As List(Of Kalman), ByVal trackColor As Color) As geContainer
      Dim folder As New geFolder(name)
      Dim line As New geLineString
      Dim track As New gePlacemark(name & " track", line)
      track.Style = New geStyle
      track.Style.LineColor = trackColor
      track.Style.LineWidth = 2
      folder.Features.Add(track)
      For Each p As Kalman In points
         Dim c As New geCoordinates(p.Latitude, Long180(p.Longitude))
         line.Coordinates.Add(c)
         Dim pm As New gePlacemark(Format(p.TimeDate, "dd-MMM-yyyy HH:mm"), New gePoint(c))
         pm.TimeStamp = p.TimeDate
         pm.Style = New geStyle
         pm.Style.IconColor = trackColor
         pm.Style.IconScale = 0.5
         folder.Features.Add(pm)
      Next
      Return folder
   End Function

   ''' <summary>
   ''' Adds to track a folder of ellipses, one per position, with semi-axes LongError and LatError
   ''' (degrees), filled half transparent in the track's colour.
   ''' </summary>
   Private Sub AddKMLBlobs(ByVal track As geContainer, ByVal name As String, ByVal points As List(Of Kalman), ByVal trackColor As Color)
      Dim blobs As New geFolder(name & " errors")
      Dim i As Integer
      For Each p As Kalman In points
         If p.LatError <= 0 Or p.LongError <= 0 Then Continue For
         Dim ellipse As New gePolygon
         For i = 0 To 35
            ellipse.OuterBoundary.Add(New geCoordinates(p.Latitude + p.LatError * Math.Sin(i * Math.PI / 18), _
               Long180(p.Longitude + p.LongError * Math.Cos(i * Math.PI / 18))))
         Next
         Dim pm As New gePlacemark(Format(p.TimeDate, "dd-MMM-yyyy HH:mm"), ellipse)
         pm.TimeStamp = p.TimeDate
         pm.Style = New geStyle
         pm.Style.PolyColor = Color.FromArgb(64, trackColor)
         pm.Style.LineColor = trackColor
         blobs.Features.Add(pm)
      Next
      track.Features.Add(blobs)
   End Sub

   Public Function MakeKMLTrack(ByVal name As String, ByVal trackColor As Color) As geContainer
      Return MakeKMLPoints(name, KMLTrackPoints(name), trackColor)
   End Function

   Public Function MakeKMLTrackitTrack(ByVal suffix As String, ByVal trackColor As Color) As geContainer
      Return MakeKMLPoints("Trackit" & suffix, KMLTrackPoints("Trackit" & suffix), trackColor)
   End Function

   Public Sub AddKMLErrorBlobs(ByVal track As geContainer, ByVal name As String, ByVal trackColor As Color)
      AddKMLBlobs(track, name, KMLTrackPoints(name), trackColor)
   End Sub

   Public Sub AddKMLTrackitErrorBlobs(ByVal track As geContainer, ByVal suffix As String, ByVal trackColor As Color)
      AddKMLBlobs(track, "Trackit" & suffix, KMLTrackPoints("Trackit" & suffix), trackColor)
   End Sub

   ''' <summary>
   ''' The deploy and pop-up (or recovery) positions that are known (latitude within ±90), dated.
   ''' </summary>
   Public Function MakeKMLDeployPopup(ByVal name As String, ByVal markColor As Color) As geContainer
      Dim folder As New geFolder(name)
      Dim ends() As EndPoint = {LocHeader.Deploy, LocHeader.Popup}
      Dim names() As String = {"Deploy", "Pop-up"}
      For i As Integer = 0 To 1
         If Math.Abs(ends(i).Lat) < 90 Then
            Dim pm As New gePlacemark(names(i), New gePoint(New geCoordinates(ends(i).Lat, Long180(ends(i).Lon))))
            pm.TimeStamp = ends(i).TimeDate
            pm.Style = New geStyle
            pm.Style.IconColor = markColor
            folder.Features.Add(pm)
         End If
      Next
      Return folder
   End Function

#End Region

End Module
