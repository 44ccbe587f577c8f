' Helpers for drawing nozzles, flanges and the shell. Several functions turn stored enumeration
' codes into drawing text: flange type, pressure class, nominal pipe size and wall schedule. The
' class and size lookups pick their table from the nozzle type, or from the standard named in the
' flange's type text. Other routines adjust geometry before drawing, such as moving a nozzle's
' standout clear of the shell or normalising an envelope to a section window. They then emit lines
' and dimension arrows, reading scale and unit settings from Details, while the Is... predicates
' classify a nozzle list mostly by text in its first nozzle.
Imports LorreVio.STDrawings
Imports System.Math

Partial Module DrawSubroutines


    ''' <summary>
    ''' Moves the nozzle standout out beyond the shell's outer surface plus the flange height, then
    ''' always recomputes the pipe length, so the length matches the standout even when nothing was
    ''' moved. Example: diameter 1000, thickness 10 and flange height 50 give a radius of 510; a
    ''' standout of 500 gives 500 - 510 - 50 = -60, below the tolerance, so a piped nozzle is reset
    ''' to 200 + 510 + 50 = 760.
    ''' </summary>
    Private Function CheckNozzleStandout(ByRef Noz As SPNozzle, ByRef Cyl As SPCylinder)
        Const OneFrac As Double = 0.0001 'tolerance for one
        ' Half the diameter plus one wall thickness, the surface the standout is measured against.
        Dim fShellRadius As Single = 0.5 * Cyl.Diameter + Cyl.Thickness

        ' Because of the tolerance, a standout exactly equal to radius plus flange height, or
        ' within 0.0001 above it, also counts as too short and is reset.
        If Noz.Standout - fShellRadius - Noz.FlangeHeightL < OneFrac Then 'small minor shift in tubesheet
            ' Flange-only nozzles and openings get no extra 200 of pipe and are placed exactly at
            ' shell radius plus flange height.
            If (Noz.NozzleType <> eNozzleType.nFlangeOnly) And (Noz.NozzleType <> eNozzleType.nOpening) Then
                Noz.Standout = 200 + fShellRadius + Noz.FlangeHeightL
            Else
                Noz.Standout = fShellRadius + Noz.FlangeHeightL
            End If
        End If
        CalculateNozzlePipeLength(Noz, Cyl)
    End Function

    ''' <summary>
    ''' Maps a flange type code to its label and, through the ByRef ShortString, to a short standard
    ''' name. Codes 1 to 19 give numbered Loose, Integral or Optional types and leave ShortString
    ''' empty. Codes 20 to 24 give B16.5 flanges and 25 to 26 give B16.47 flanges. Any other code
    ''' assigns no label, so the function returns Nothing with ShortString empty.
    ''' </summary>
    Private Function GetFlangeTypeFromEnumeration(ByRef iFlange As Short, ByRef ShortString As String) As String
        ' code in this method uses values returned by the TubeSheetData.FlangeType property
        ' which are defined in the Flange_Enumeration.xls file; column 3 shows the mapping of legacy flange type numbers

        ShortString = "" 'default value

        Select Case iFlange
            Case 1
                GetFlangeTypeFromEnumeration = "1 Loose"
            Case 2
                GetFlangeTypeFromEnumeration = "1a Loose"
            Case 3
                GetFlangeTypeFromEnumeration = "2 Loose"
            Case 4
                GetFlangeTypeFromEnumeration = "2a Loose"
            Case 5
                GetFlangeTypeFromEnumeration = "3 Loose"
            Case 6
                GetFlangeTypeFromEnumeration = "3a Loose"
            Case 7
                GetFlangeTypeFromEnumeration = "4 Loose"
            Case 8
                GetFlangeTypeFromEnumeration = "4a Loose"
            Case 9
                GetFlangeTypeFromEnumeration = "5 Integral"
            Case 10
                GetFlangeTypeFromEnumeration = "6 Integral"
            Case 11
                GetFlangeTypeFromEnumeration = "6a Integral"
            Case 12
                GetFlangeTypeFromEnumeration = "7 Integral"
            Case 13
                GetFlangeTypeFromEnumeration = "8 Optional"
            Case 14
                GetFlangeTypeFromEnumeration = "8a Optional"
            Case 15
                GetFlangeTypeFromEnumeration = "9 Optional"
            Case 16
                GetFlangeTypeFromEnumeration = "9a Optional"
            Case 17
                GetFlangeTypeFromEnumeration = "10 Optional"
            Case 18
                GetFlangeTypeFromEnumeration = "10a Optional"
            Case 19
                GetFlangeTypeFromEnumeration = "11 Optional"
            ' From here on the labels begin with "ASME B16.5" or "ASME B16.47", the same text that
            ' GetRatingFromEnumeration and GetNPSFromEnumeration search for in a flange's
            ' FlangeTypeString.
            Case 20 'welding neck
                GetFlangeTypeFromEnumeration = "ASME B16.5 Welding Neck"
                ShortString = "B16.5"
            Case 21 'slip on
                GetFlangeTypeFromEnumeration = "ASME B16.5 Slip on Welding"
                ShortString = "B16.5"
            Case 22 'lapped
                GetFlangeTypeFromEnumeration = "ASME B16.5 Lapped"
                ShortString = "B16.5"
            Case 23 'threaded
                GetFlangeTypeFromEnumeration = "ASME B16.5 Threaded"
                ShortString = "B16.5"
            Case 24 'socket welded
                GetFlangeTypeFromEnumeration = "ASME B16.5 Socket Welded"
                ShortString = "B16.5"
            Case 25 'ASME B16.47 Series A
                GetFlangeTypeFromEnumeration = "ASME B16.47 Series A"
                ShortString = "B16.47"
            Case 26
                GetFlangeTypeFromEnumeration = "ASME B16.47 Series B"
                ShortString = "B16.47"
        End Select
    End Function

    ''' <summary>
    ''' Returns the pressure class text for a nozzle. LFWN, H-type and S-type nozzles read their own
    ''' Rating, and full couplings use a two-entry table. Every other type falls back to the
    ''' attached flange, with the table chosen by the standard named in its type text. A code
    ''' outside the chosen table gives an empty string.
    ''' </summary>
    Private Function GetRatingFromEnumeration(ByRef Noz As SPNozzle) As String
        If (Noz.NozzleType = eNozzleType.nLFWN) Or (Noz.NozzleType = eNozzleType.nHType) Or (Noz.NozzleType = eNozzleType.nSType) Then
            Select Case Noz.Rating
                Case 1
                    GetRatingFromEnumeration = "150"
                Case 2
                    GetRatingFromEnumeration = "300"
                Case 3
                    GetRatingFromEnumeration = "400"
                Case 4
                    GetRatingFromEnumeration = "600"
                Case 5
                    GetRatingFromEnumeration = "900"
                Case 6
                    GetRatingFromEnumeration = "1500"
                Case 7
                    GetRatingFromEnumeration = "2500"
                Case Else
                    GetRatingFromEnumeration = ""
            End Select
        ElseIf (Noz.NozzleType = eNozzleType.nFullCoupling) Then
            Select Case Noz.Rating
                Case 1
                    GetRatingFromEnumeration = "3000"
                Case 2
                    GetRatingFromEnumeration = "6000"
                Case Else
                    GetRatingFromEnumeration = ""
            End Select
        Else
            ' InStr returns the 1-based match position and any non-zero position counts as True,
            ' so this matches the text anywhere in FlangeTypeString.
            If InStr(Noz.NozzleFlange.FlangeTypeString, "ASME B16.5") Then
                Select Case Noz.NozzleFlange.Rating
                    Case 1
                        GetRatingFromEnumeration = "150"
                    Case 2
                        GetRatingFromEnumeration = "300"
                    Case 3
                        GetRatingFromEnumeration = "400"
                    Case 4
                        GetRatingFromEnumeration = "600"
                    Case 5
                        GetRatingFromEnumeration = "900"
                    Case 6
                        GetRatingFromEnumeration = "1500"
                    Case 7
                        GetRatingFromEnumeration = "2500"
                    Case Else
                        GetRatingFromEnumeration = ""
                End Select
            ElseIf InStr(Noz.NozzleFlange.FlangeTypeString, "ASME B16.47") Then
                Select Case Noz.NozzleFlange.Rating
                    Case 1
                        GetRatingFromEnumeration = "75"
                    Case 2
                        GetRatingFromEnumeration = "150"
                    Case 3
                        GetRatingFromEnumeration = "300"
                    Case 4
                        GetRatingFromEnumeration = "400"
                    Case 5
                        GetRatingFromEnumeration = "600"
                    Case 6
                        GetRatingFromEnumeration = "900"
                    Case Else
                        GetRatingFromEnumeration = ""
                End Select
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the nominal pipe size as text ending in an inch mark (the doubled quote in each
    ''' literal). Nozzle types in the 1 to nSTypeOversize range, and nozzles with a B16.5 flange,
    ''' use the small-size tables. B16.47 flanges use a separate table from 26 to 60 inches. Unknown
    ''' codes give an empty string, and a nozzle matching no condition gets Nothing.
    ''' </summary>
    Private Function GetNPSFromEnumeration(ByRef Noz As SPNozzle) As String
        ' The range test relies on the numeric order of eNozzleType: every type valued from 1 up
        ' to nSTypeOversize is treated as carrying its own NPS.
        If ((Noz.NozzleType > 0) And (Noz.NozzleType <= eNozzleType.nSTypeOversize)) Or InStr(Noz.NozzleFlange.FlangeTypeString, "ASME B16.5") Then
            Dim i As Short
            ' The nozzle's own NPS takes precedence. The flange NPS is read only when the type is
            ' outside that range but the flange text names B16.5.
            If (Noz.NozzleType > 0) And (Noz.NozzleType <= eNozzleType.nSTypeOversize) Then
                i = Noz.NPS
            Else
                i = Noz.NozzleFlange.NPS
            End If
            ' The table is chosen by nozzle type, not by where i came from. Couplings start at 1/8
            ' inch while other nozzles start at 1/2 inch, so code 6 means 1 inch for a coupling
            ' but 2 inches otherwise.
            If (Noz.NozzleType = eNozzleType.nFullCoupling) Then
                Select Case i
                    Case 1
                        GetNPSFromEnumeration = ".125"""
                    Case 2
                        GetNPSFromEnumeration = ".25"""
                    Case 3
                        GetNPSFromEnumeration = ".375"""
                    Case 4
                        GetNPSFromEnumeration = ".5"""
                    Case 5
                        GetNPSFromEnumeration = ".75"""
                    Case 6
                        GetNPSFromEnumeration = "1"""
                    Case 7
                        GetNPSFromEnumeration = "1.25"""
                    Case 8
                        GetNPSFromEnumeration = "1.5"""
                    Case 9
                        GetNPSFromEnumeration = "2"""
                    Case 10
                        GetNPSFromEnumeration = "2.5"""
                    Case 11
                        GetNPSFromEnumeration = "3"""
                    Case 12
                        GetNPSFromEnumeration = "4"""
                    Case Else
                        GetNPSFromEnumeration = ""
                End Select
            Else
                Select Case i
                    Case 1
                        GetNPSFromEnumeration = ".5"""
                    Case 2
                        GetNPSFromEnumeration = ".75"""
                    Case 3
                        GetNPSFromEnumeration = "1"""
                    Case 4
                        GetNPSFromEnumeration = "1.25"""
                    Case 5
                        GetNPSFromEnumeration = "1.5"""
                    Case 6
                        GetNPSFromEnumeration = "2"""
                    Case 7
                        GetNPSFromEnumeration = "2.5"""
                    Case 8
                        GetNPSFromEnumeration = "3"""
                    Case 9
                        GetNPSFromEnumeration = "3.5"""
                    Case 10
                        GetNPSFromEnumeration = "4"""
                    Case 11
                        GetNPSFromEnumeration = "5"""
                    Case 12
                        GetNPSFromEnumeration = "6"""
                    Case 13
                        GetNPSFromEnumeration = "8"""
                    Case 14
                        GetNPSFromEnumeration = "10"""
                    Case 15
                        GetNPSFromEnumeration = "12"""
                    Case 16
                        GetNPSFromEnumeration = "14"""
                    Case 17
                        GetNPSFromEnumeration = "16"""
                    Case 18
                        GetNPSFromEnumeration = "18"""
                    Case 19
                        GetNPSFromEnumeration = "20"""
                    Case 20
                        GetNPSFromEnumeration = "22"""
                    Case 21
                        GetNPSFromEnumeration = "24"""
                    Case Else
                        GetNPSFromEnumeration = ""
                End Select
            End If
        ElseIf InStr(Noz.NozzleFlange.FlangeTypeString, "ASME B16.47") Then
            ' Reached only after the B16.5 test fails; "ASME B16.47" does not contain "ASME
            ' B16.5", so neither standard matches the other. Code 1 is 26 inches, continuing past
            ' the 24 inches that ends the B16.5 table.
            Select Case Noz.NozzleFlange.NPS
                Case 1
                    GetNPSFromEnumeration = "26"""
                Case 2
                    GetNPSFromEnumeration = "28"""
                Case 3
                    GetNPSFromEnumeration = "30"""
                Case 4
                    GetNPSFromEnumeration = "32"""
                Case 5
                    GetNPSFromEnumeration = "34"""
                Case 6
                    GetNPSFromEnumeration = "36"""
                Case 7
                    GetNPSFromEnumeration = "38"""
                Case 8
                    GetNPSFromEnumeration = "40"""
                Case 9
                    GetNPSFromEnumeration = "42"""
                Case 10
                    GetNPSFromEnumeration = "44"""
                Case 11
                    GetNPSFromEnumeration = "46"""
                Case 12
                    GetNPSFromEnumeration = "48"""
                Case 13
                    GetNPSFromEnumeration = "50"""
                Case 14
                    GetNPSFromEnumeration = "52"""
                Case 15
                    GetNPSFromEnumeration = "54"""
                Case 16
                    GetNPSFromEnumeration = "56"""
                Case 17
                    GetNPSFromEnumeration = "58"""
                Case 18
                    GetNPSFromEnumeration = "60"""
                Case Else
                    GetNPSFromEnumeration = ""
            End Select
        End If
    End Function

    ''' <summary>
    ''' Turns the nozzle's WallThickness enumeration into a pipe schedule label. Any value not
    ''' listed yields "other" rather than an empty string.
    ''' </summary>
    Private Function GetFlangeWallFromEnumeration(ByRef Noz As SPNozzle) As String
        Select Case Noz.WallThickness
            Case eNozzleWallThickness.nSC5S
                GetFlangeWallFromEnumeration = "Sch 5S"
            Case eNozzleWallThickness.nSC10S
                GetFlangeWallFromEnumeration = "Sch 10S"
            Case eNozzleWallThickness.nSC10
                GetFlangeWallFromEnumeration = "Sch 10"
            Case eNozzleWallThickness.nSC20
                GetFlangeWallFromEnumeration = "Sch 20"
            Case eNozzleWallThickness.nSC30
                GetFlangeWallFromEnumeration = "Sch 30"
            Case eNozzleWallThickness.nSCSTD
                GetFlangeWallFromEnumeration = "Sch STD"
            Case eNozzleWallThickness.nSC40
                GetFlangeWallFromEnumeration = "Sch 40"
            Case eNozzleWallThickness.nSC60
                GetFlangeWallFromEnumeration = "Sch 60"
            Case eNozzleWallThickness.nSCXS
                GetFlangeWallFromEnumeration = "Sch XS"
            Case eNozzleWallThickness.nSC80
                GetFlangeWallFromEnumeration = "Sch 80"
            Case eNozzleWallThickness.nSC100
                GetFlangeWallFromEnumeration = "Sch 100"
            Case eNozzleWallThickness.nSC120
                GetFlangeWallFromEnumeration = "Sch 120"
            Case eNozzleWallThickness.nSC140
                GetFlangeWallFromEnumeration = "Sch 140"
            Case eNozzleWallThickness.nSC160
                GetFlangeWallFromEnumeration = "Sch 160"
            Case eNozzleWallThickness.nSCXXS
                GetFlangeWallFromEnumeration = "Sch XXS"
            Case Else
                GetFlangeWallFromEnumeration = "other"
        End Select
    End Function

    ''' <summary>
    ''' Stores the envelope's edges as fractions of a section window, where 0 is at X1/Y1 and 1 at
    ''' X2/Y2. Only the Saved fields are written; the live edges stay unchanged. Example: X1 = 100,
    ''' X2 = 300 and Left = 150 give SavedLeft = 0.25. Edges outside the window fall below 0 or
    ''' above 1.
    ''' </summary>
    Private Sub RescaleEnvelope(ByRef Env As SPEnvelope, ByRef XSectX1 As Single, ByRef XSectX2 As Single, ByRef YSectY1 As Single, ByRef YSectY2 As Single)
        ' A missing envelope is skipped without error.
        If Env Is Nothing Then Exit Sub
        ' Each reciprocal is computed once and then multiplied. A window of zero width or height
        ' makes the factor infinite, since Single division by zero does not throw.
        Dim fDeltaX As Single = 1.0 / (XSectX2 - XSectX1)
        Dim fDeltaY As Single = 1.0 / (YSectY2 - YSectY1)
        Env.SavedLeft = fDeltaX * (Env.Left - XSectX1)
        Env.SavedRight = fDeltaX * (Env.Right - XSectX1)
        Env.SavedTop = fDeltaY * (Env.Top - YSectY1)
        Env.SavedBottom = fDeltaY * (Env.Bottom - YSectY1)
    End Sub

    ''' <summary>
    ''' The arguments are untyped, so the comparison is late-bound on whatever types are passed.
    ''' When v2 is not greater, including a tie, v1 is returned.
    ''' </summary>
    Public Function vMax(ByRef v1, ByRef v2)
        vMax = v1
        If v2 > v1 Then vMax = v2
    End Function

    ''' <summary>
    ''' Draws a dimension labelled with the absolute nozzle offset, on the side given by the sign of
    ''' M. The text band starts 2 × FontSize plus half the standout outward, with its far limit 0.6
    ''' × Details.Scale10 further out. The min/max pairs keep the two limits ordered for either sign
    ''' of M. Example: M = -1, FontSize 3 and Standout 100 give -56 and -56 - 0.6 × Scale10, and the
    ''' more negative becomes AAnnoteX. Angles other than 0, 90, 180, 270 and 360 draw nothing.
    ''' </summary>
    Private Sub AnnotateOffset(ByRef Noz As SPNozzle, ByRef M As Short, ByRef A As Single, ByRef FontSize As Short, ByRef fScale As Single)
        Dim XX1, XX2, AAnnoteX As Single
        Dim YY1, YY2, AAnnoteY As Single
        Dim fDirection As Single = -1
        Dim DrawOverExtension As Boolean
        ' Extension lines are drawn over only when the offset points to the same side as M.
        If (M = 1) And (Noz.Offset > 0) Then
            DrawOverExtension = True
        ElseIf (M = -1) And (Noz.Offset < 0) Then
            DrawOverExtension = True
        Else
            DrawOverExtension = False
        End If

        Select Case Noz.Angle
            Case 0, 180
                ' The horizontal arrow spans from 0 to half the signed offset, ordered so XX1 is
                ' never greater than XX2.
                XX1 = vMin(0.0, M * Noz.Offset / 2)
                XX2 = vMax(0.0, M * Noz.Offset / 2)
                AAnnoteX = vMin(M * (2 * FontSize + Noz.Standout / 2), M * (2 * FontSize + 0.6 * Details.Scale10 + Noz.Standout / 2))
                AAnnoteY = vMax(M * (2 * FontSize + Noz.Standout / 2), M * (2 * FontSize + 0.6 * Details.Scale10 + Noz.Standout / 2))
                AnnotateWithTwoArrows(XX1, XX2, AAnnoteX, AAnnoteY, Abs(Noz.Offset), "", "", True, False, DrawOverExtension, False, fScale, 0)
            Case 90, 270
                ' The vertical cases leave 1.5 times the font spacing used by the horizontal case.
                AAnnoteX = vMin(M * (2 * FontSize * 1.5 + Noz.Standout / 2), M * (2 * FontSize * 1.5 + 0.6 * Details.Scale10 + Noz.Standout / 2))
                AAnnoteY = vMax(M * (2 * FontSize * 1.5 + Noz.Standout / 2), M * (2 * FontSize * 1.5 + 0.6 * Details.Scale10 + Noz.Standout / 2))
                ' fDirection flips the sign on the vertical axis, so this span takes the opposite
                ' sign to the horizontal one for the same M and offset.
                YY1 = vMax(0.0, fDirection * M * Noz.Offset / 2)
                YY2 = vMin(0.0, fDirection * M * Noz.Offset / 2)
                VerticalLineWithTwoArrows(AAnnoteX, AAnnoteY, YY2, YY1, Abs(Noz.Offset), "", "", True, False, False, fScale, True, "")
            Case 360
                ' For 360 the spacing is based on A instead of the standout; otherwise it matches
                ' the 90/270 case.
                AAnnoteX = vMin(M * (2 * FontSize * 1.5 + A / 2), M * (2 * FontSize * 1.5 + 0.6 * Details.Scale10 + A / 2))
                AAnnoteY = vMax(M * (2 * FontSize * 1.5 + A / 2), M * (2 * FontSize * 1.5 + 0.6 * Details.Scale10 + A / 2))
                YY1 = vMax(0.0, fDirection * M * Noz.Offset / 2)
                YY2 = vMin(0.0, fDirection * M * Noz.Offset / 2)
                VerticalLineWithTwoArrows(AAnnoteX, AAnnoteY, YY2, YY1, Abs(Noz.Offset), "", "", True, False, False, fScale, True, "")
        End Select
    End Sub

    ''' <summary>
    ''' Draws the shell as an end line at each end, with both outer-surface lines broken at every
    ''' expansion joint and the joints drawn in the gaps. The absolute value of XXbeg is the shell
    ''' start, and a negative XXbeg suppresses the far end line. The shell ends at XXend + Length -
    ''' CutLength. Each outline segment runs from the previous joint to the current one, so joints
    ''' must come in increasing Location order. With no joints only the end lines are drawn.
    ''' </summary>
    Private Sub DrawShellWithBellows(ByRef XXbeg As Single, ByRef m_DataSource As SPDataset, ByRef CutLength As Single)
        Dim EJ As SPExpansionJoint
        Dim ESP As _ISPComponent
        Dim EBellLoc, EJ0 As Single
        Dim i As Short
        Dim XXend As Single

        With m_DataSource
            XXend = Abs(XXbeg)
            DrawLine(XXend, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                     XXend, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
            If XXbeg >= 0 Then
                DrawLine(XXend + .ShellCylinder.Length - CutLength, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                        XXend + .ShellCylinder.Length - CutLength, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
            End If

            i = 0
            For Each EJ In .colExpansionJoints
                i = i + 1
                ESP = EJ
                ' Joint locations are stored relative to the shell start. This shift puts them in
                ' drawing coordinates for the draw call and is undone afterwards, so the stored
                ' data does not drift by XXend on every redraw.
                EJ.Location = EJ.Location + XXend 'shift the bellows location
                EBellLoc = EJ.Location
                'draw lines
                If i = 1 Then
                    ' The first segment starts at the shell start; every gap edge is the joint
                    ' location minus half its Width and its InnerRadius.
                    DrawLine(XXend, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                             EBellLoc - 0.5 * EJ.Width - EJ.InnerRadius, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)
                    DrawLine(XXend, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                             EBellLoc - 0.5 * EJ.Width - EJ.InnerRadius, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
                Else
                    ' Later segments start at the previous joint's right edge, taken from EJ0 but
                    ' sized with the current joint's Width and InnerRadius.
                    DrawLine(EJ0 + 0.5 * EJ.Width + EJ.InnerRadius, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                             EBellLoc - 0.5 * EJ.Width - EJ.InnerRadius, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)
                    DrawLine(EJ0 + 0.5 * EJ.Width + EJ.InnerRadius, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                             EBellLoc - 0.5 * EJ.Width - EJ.InnerRadius, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
                End If

                ' Each joint draws itself at the outer shell radius through its component
                ' interface while its Location is still shifted.
                ESP.Draw(0, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)

                ' EJ0 keeps the shifted position, matching the coordinates of the next segment.
                EJ0 = EBellLoc
                EJ.Location = EJ.Location - XXend 'shift the bellows location back
                ' After the last joint the outline is carried on to the shell end.
                If i = .colExpansionJoints.Count Then
                    DrawLine(EJ0 + 0.5 * EJ.Width + EJ.InnerRadius, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                             XXend + .ShellCylinder.Length - CutLength, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)
                    DrawLine(EJ0 + 0.5 * EJ.Width + EJ.InnerRadius, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                    XXend + .ShellCylinder.Length - CutLength, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds the size text "shell diameter - tube length", prefixed by the stationary head
    ''' diameter as "head/shell" for K shells. Under English units each value is first divided by
    ''' 25.4. CShort rounds to nearest with halves to even and throws beyond the Short range, and
    ''' Str puts a leading space before non-negative numbers. Example: English units, shell 1000 and
    ''' tube length 6096 give " 39 -  240".
    ''' </summary>
    Private Function DiameterString(ByRef Exch As SPExchanger, ByRef StatHead As SPCylinder, ByRef Shell As SPCylinder, ByRef TubeLength As Single) As String
        If Details.Units = eUnits.English Then
            If Exch.ShellType = "K" Then
                DiameterString = Str(CShort(StatHead.Diameter / 25.4)) + "/" + Str(CShort(Shell.Diameter / 25.4)) + " - " + Str(CShort(TubeLength / 25.4))
            Else 'can not have a statHead that is smaller than a shell
                DiameterString = Str(CShort(Shell.Diameter / 25.4)) + " - " + Str(CShort(TubeLength / 25.4))
            End If
        Else 'Exch.Units = US
            If Exch.ShellType = "K" Then
                DiameterString = Str(CShort(StatHead.Diameter)) + "/" + Str(CShort(Shell.Diameter)) + " - " + Str(CShort(TubeLength))
            Else 'can not have a statHead that is smaller than a shell
                DiameterString = Str(CShort(Shell.Diameter)) + " - " + Str(CShort(TubeLength))
            End If
        End If

    End Function


    ''' <summary>
    ''' Only the first nozzle is inspected: the list counts as axial when its WeldsTo text,
    ''' lower-cased, contains "dished head". An empty list gives False.
    ''' </summary>
    Public Function IsAxialNozzle(ByRef colNozzles As List(Of SPNozzle)) As Boolean
        If colNozzles.Count > 0 Then
            If InStr(LCase(colNozzles(0).WeldsTo), "dished head") Then
                IsAxialNozzle = True
            Else
                IsAxialNozzle = False
            End If
            Exit Function
        End If
        IsAxialNozzle = False
        Exit Function
    End Function

    ''' <summary>
    ''' Same first-nozzle test as IsAxialNozzle, applied to NozzleFunction and the text "liquid and
    ''' vapour".
    ''' </summary>
    Private Function IsTubeLiquidAndVapour(ByRef colNozzles As List(Of SPNozzle)) As Boolean
        If colNozzles.Count > 0 Then
            If InStr(LCase(colNozzles(0).NozzleFunction), "liquid and vapour") Then
                IsTubeLiquidAndVapour = True
            Else
                IsTubeLiquidAndVapour = False
            End If
            Exit Function
        End If
        IsTubeLiquidAndVapour = False
        Exit Function
    End Function

    ''' <summary>
    ''' First-nozzle test for "single cone" in the lower-cased WeldsTo text; an empty list gives
    ''' False.
    ''' </summary>
    Public Function IsSingleCone(ByRef colNozzles As List(Of SPNozzle)) As Boolean
        If colNozzles.Count > 0 Then
            If InStr(LCase(colNozzles(0).WeldsTo), "single cone") Then
                IsSingleCone = True
            Else
                IsSingleCone = False
            End If
            Exit Function
        End If
        IsSingleCone = False
        Exit Function
    End Function

    ''' <summary>
    ''' First-nozzle test for "double cone" in the lower-cased WeldsTo text; an empty list gives
    ''' False.
    ''' </summary>
    Public Function IsDoubleCone(ByRef colNozzles As List(Of SPNozzle)) As Boolean
        If colNozzles.Count > 0 Then
            If InStr(LCase(colNozzles(0).WeldsTo), "double cone") Then
                IsDoubleCone = True
            Else
                IsDoubleCone = False
            End If
            Exit Function
        End If
        IsDoubleCone = False
        Exit Function
    End Function

    ''' <summary>
    ''' Decides whether the list counts as radial. In mechanical drawings the result is always
    ''' whether any nozzle is welded to the cylinder, whichever branch runs. In other drawings it is
    ''' False when the first nozzle welds to a dished head or cone, and True otherwise. An empty
    ''' list gives False.
    ''' </summary>
    Private Function IsRadialNozzle(ByRef colNozzles As List(Of SPNozzle)) As Boolean
        Dim Noz As SPNozzle
        ' The three helpers return False for an empty list, so an empty list falls through to the
        ' count test.
        If IsAxialNozzle(colNozzles) Or IsSingleCone(colNozzles) Or IsDoubleCone(colNozzles) Then
            If Details.DrawingFlags.Mechanical = False Then
                IsRadialNozzle = False
            Else
                IsRadialNozzle = False
                ' The loop does not stop early; the result turns True once any nozzle matches and
                ' stays True.
                For Each Noz In colNozzles
                    If Noz.WeldedTo = eNozzleWeldedTo.eNWCylinder Then
                        IsRadialNozzle = True
                    End If
                Next
            End If
            Exit Function
        ElseIf colNozzles.Count = 0 Then 'Nothing selected so default to cylindrical
            IsRadialNozzle = False
        Else
            If Details.DrawingFlags.Mechanical = False Then
                IsRadialNozzle = True
            Else
                IsRadialNozzle = False
                For Each Noz In colNozzles
                    If Noz.WeldedTo = eNozzleWeldedTo.eNWCylinder Then
                        IsRadialNozzle = True
                    End If
                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' In non-mechanical drawings only the first nozzle's NozzleFunction is checked for "weir". In
    ''' mechanical drawings any nozzle in the list qualifies. An empty list gives False.
    ''' </summary>
    Private Function IsWeirNozzle(ByRef colNozzles As List(Of SPNozzle)) As Boolean
        Dim Noz As SPNozzle
        If colNozzles.Count > 0 Then
            If (Details.DrawingFlags.Mechanical = False) Then
                If InStr(LCase(colNozzles(0).NozzleFunction), "weir") Then
                    IsWeirNozzle = True
                Else
                    IsWeirNozzle = False
                End If
            Else
                IsWeirNozzle = False
                For Each Noz In colNozzles
                    If InStr(LCase(Noz.NozzleFunction), "weir") Then
                        IsWeirNozzle = True
                    End If
                Next
            End If
        Else
            IsWeirNozzle = False
        End If
    End Function
    ''' <summary>
    ''' Sets the fill and process side on the flange and tags it with the envelope identifier
    ''' through its component interface. It then has the flange draw itself at X, Y, so the
    ''' properties are in place before drawing.
    ''' </summary>
    Public Function DrawFlange(ByRef Fl As SPFlange, ByRef X As Single, ByRef Y As Single, ByRef Solid As Boolean, ByRef EnvelopeIdent As String, ByRef iSide As eSPProcessSide) As Integer
        With CType(Fl, _ISPComponent)
            Fl.Solid = Solid
            Fl.ProcessSide = iSide
            .Identification = EnvelopeIdent
            .Draw(X, Y)
        End With

    End Function


End Module
