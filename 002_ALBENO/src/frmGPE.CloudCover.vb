' Searches, for one location record, the integer cloud-cover offsets added to dusk and dawn light
' levels that give the lowest chi-square when light level is fitted against solar zenith.
' Qualifying samples fill the shared xd and yd arrays, dusk first and dawn after them. Each trial
' offset is scored by LeastSqX1.FitData using LLZenithFunction. The dusk offset is searched first;
' dawn is searched only when no dusk offset beats zero.
Imports System.Math
Imports MathLibX.Statistics
Imports MathLibX

Partial Friend Class frmGPE
    Inherits System.Windows.Forms.Form

    Public WithEvents lblMSDTitle As System.Windows.Forms.Label
    Public WithEvents mnuOpenTrack As ToolStripMenuItem

    ''' <summary>
    ''' Returns the best chi-square and leaves the chosen offsets in the record's CloudCover fields.
    ''' The result stays 1.0E+10 when no sample qualifies or the first fit fails.
    ''' </summary>
    Public Function CalcBestCC(ByRef Rec As Short) As Double
        Dim S(5) As Double
        Dim Z(23) As Short
        Dim A(5) As Double, B(3, 3) As Double, CC As Double, UB As Double
        Dim N As Long, NZ As Short, NCC As Long, MMaxZ As Short, I As Long
        Dim Y As Long
        Dim D As Date

        CalcBestCC = 1.0E+10 'use a big chi**2
        MMaxZ = LocHeader.maxZ

        ' A failing fit only sets Err here, and each search loop checks Err after FitData to stop.
        On Error Resume Next
        With LocMessage(Rec)
            .Dawn.CloudCover = 0
            .Dusk.CloudCover = 0
            Array.Clear(sig, 0, sig.Length)
            N = 0
            Y = 0
            For I = 0 To LocHeader.nLL - 1
                If .Dusk.LL(I) > 0 Then
                    Z(N) = Abs(.Dusk.LL(I))
                    yd(N) = Z(N)
                    D = .Dusk.TimeDate(I)
                    xd(N) = solarzenith(.Argos.Latitude, .Argos.Longitude, D, False)
                    ' A dusk sample at or above minZ can raise the peak Y even when its zenith is
                    ' past maxZ. Only samples within maxZ advance N, so a rejected slot is
                    ' overwritten by the next sample.
                    If xd(N) >= LocHeader.minZ Then
                        If yd(N) > Y Then Y = CLng(yd(N))
                        If xd(N) <= MMaxZ Then N += 1
                    End If
                End If
            Next
            ' NZ marks the end of the dusk samples, so dawn samples take indices NZ to N-1 and
            ' each search shifts one group only.
            NZ = CShort(N)
            For I = 0 To LocHeader.nLL - 1
                If .Dawn.LL(I) > 0 Then
                    Z(N) = Abs(.Dawn.LL(I))
                    yd(N) = Z(N)
                    D = .Dawn.TimeDate(I)
                    xd(N) = solarzenith(.Argos.Latitude, .Argos.Longitude, D, False)
                    If xd(N) >= LocHeader.minZ And xd(N) <= MMaxZ Then N += 1
                End If
            Next
            If N > 0 Then

                .Dusk.CloudCover = 0
                Do
                    For I = 0 To NZ - 1
                        ' The offset is added to the raw levels in Z, not to yd, so every pass
                        ' shifts from the original values.
                        yd(I) = CShort(Z(I) + .Dusk.CloudCover)
                        If yd(I) > Y Then Y = CLng(yd(I))
                    Next

                    MinLL = LocHeader.MinLL
                    NCC = 3
                    Select Case LocHeader.Model
                        Case 0
                            ' A(2) starts as the peak level above MinLL. A model outside 0 to 2
                            ' leaves A as it was.
                            A(0) = 97 : A(1) = 0.15 : A(2) = Y - LocHeader.MinLL 'good faith estimates
                        Case 1
                            A(0) = 94 : A(1) = 0.3 : A(2) = Y - LocHeader.MinLL 'good faith estimates
                        Case 2
                            A(0) = 94 : A(1) = 0.3 : A(2) = Y - LocHeader.MinLL 'good faith estimates
                    End Select

                    Err.Clear()
                    LeastSqX1.FitData(N, NCC, xd, yd, sig, AddressOf LLZenithFunction, A, B, CC, UB)

                    If Err.Number = 0 Then
                        ' The search keeps climbing while chi-square falls and stops at the first
                        ' offset that is no better, at a failed fit, or after offset 30.
                        If CC < CalcBestCC Then
                            CalcBestCC = CC
                            .Dusk.CloudCover += 1S
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop While .Dusk.CloudCover <= 30
                ' The counter sits one past the last improving offset. For example, gains at 0, 1
                ' and 2 and a worse fit at 3 leave 3, which steps back to 2. A failed fit at 0
                ' leaves 0.
                If .Dusk.CloudCover > 0 Then .Dusk.CloudCover -= 1S
                ' Offset 0 has already been scored as CalcBestCC, so dusk is restored to its raw
                ' levels and the dawn search starts at 1.
                If .Dusk.CloudCover = 0 Then
                    Y = 0
                    For I = 0 To NZ - 1
                        yd(I) = Z(I)
                        If yd(I) > Y Then Y = CLng(yd(I))
                    Next
                    .Dawn.CloudCover = 1
                    Do
                        Array.Clear(sig, 0, sig.Length)
                        ' Y covers only the dawn samples here, so the amplitude guess follows the
                        ' shifted dawn levels.
                        Y = 0
                        For I = NZ To N - 1
                            yd(I) = CShort(Z(I) + .Dawn.CloudCover)
                            If yd(I) > Y Then Y = CLng(yd(I))
                        Next

                        MinLL = LocHeader.MinLL
                        NCC = 3
                        Select Case LocHeader.Model
                            Case 0
                                A(0) = 97 : A(1) = 0.15 : A(2) = Y - LocHeader.MinLL 'good faith estimates
                            Case 1
                                A(0) = 94 : A(1) = 0.3 : A(2) = Y - LocHeader.MinLL 'good faith estimates
                            Case 2
                                A(0) = 94 : A(1) = 0.3 : A(2) = Y - LocHeader.MinLL 'good faith estimates
                        End Select
                        Err.Clear()
                        LeastSqX1.FitData(N, NCC, xd, yd, sig, AddressOf LLZenithFunction, A, B, CC, UB)
                        If Err.Number = 0 Then
                            If CC < CalcBestCC Then
                                CalcBestCC = CC
                                .Dawn.CloudCover += 1S
                            Else
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                    Loop While .Dawn.CloudCover <= 30
                    ' Gains at 1 and 2 and a worse fit at 3 leave 2, while no gain at 1 leaves 0.
                    .Dawn.CloudCover -= 1S
                End If
            End If
        End With

    End Function

End Class
