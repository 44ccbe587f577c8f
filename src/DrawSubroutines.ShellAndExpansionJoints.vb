' Draws the side view of a heat-exchanger shell and its parts from an SPDataset: shell outlines
' with belt rings at shell nozzles, expansion joints on the shell, a D-type stationary head, and
' the cross-section of a nozzle dome. X runs along the shell axis and Y is symmetric about the
' centreline, so each shell line is drawn twice at ±(0.5·Diameter + Thickness). The shell routines
' walk a running x cursor (Location) from the shell start to its end, visiting belts in ascending
' nozzle Location. Expansion joints are drawn inside the gaps between belts, and the joint drawing
' moves the cursor forward. Belt corner size comes from Details.Scale10 and the internals style
' from Details.DrawingFlags, and all output goes through the Utils line, ellipse and box
' primitives.
Imports System.Math
Imports BelneLia.EDR.Drawing
Imports BelneLia.EDR.Drawing.DrawUtils
Imports BelneLia.EDR.ID
Imports BelneLia.EDR.Localization

Partial Friend Module DrawSubroutines


    ''' <summary>
    ''' Draws the shell as two outer lines broken by a raised belt outline at each nozzle with
    ''' BeltOutsideDiameter &gt; 0, or as one box when there is no such nozzle. A negative XXbeg
    ''' moves the shell to |XXbeg| and leaves out the closing end line.
    ''' </summary>
    Private Sub DrawShellWithoutBellows(ByRef XXbeg As Single, ByRef m_DataSource As SPDataset)
        Dim nozzleLoop As Short
        Dim nozzle As SPNozzle
        Dim bDrawBelt As Boolean
        Dim MaxBeltLoc, BeltLoc, Location, BeltWidth, BeltDia As Single
        Dim bOK As Boolean
        Dim DrawStrip As Single
        Dim Xbeg As Single
        With m_DataSource
            ' DrawStrip is both the corner-arc radius and the inset of the belt's straight edges,
            ' so the lines and the quarter arcs meet.
            DrawStrip = 0.1 * Details.Scale10   ' Get the width of the baffle cuts
            Xbeg = Math.Abs(XXbeg)

            Utils.DrawLine(Xbeg, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
            Xbeg, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)

            ' Shell Body
            If (XXbeg >= 0) Then
                ' Only the end line depends on the sign of XXbeg; the start line above is always
                ' drawn.
                Utils.DrawLine(Xbeg + .ShellCylinder.Length, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                Xbeg + .ShellCylinder.Length, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
            End If

            ' Find out if any of the nozzles have BeltOutsideDiameter defined (BeltOD > 0)
            bDrawBelt = False
            ' MaxBeltLoc starts at 0, so a belt nozzle at Location ≤ 0 still sets bDrawBelt but is
            ' never drawn by the loop below. In that case only the two full-length shell lines
            ' appear, and there is no box. The BeltWidth set in this scan is overwritten before
            ' use.
            MaxBeltLoc = 0
            For nozzleLoop = 0 To .colShellNozzles.Count - 1
                nozzle = CType(.colShellNozzles.Item(nozzleLoop), SPNozzle)
                With nozzle
                    If .BeltOutsideDiameter > 0 Then
                        bDrawBelt = True
                        If nozzle.Location > MaxBeltLoc Then
                            MaxBeltLoc = nozzle.Location
                            BeltWidth = nozzle.BeltWidth
                        End If
                    End If
                End With
            Next nozzleLoop
            ' Each pass finds the nearest belt beyond the cursor, draws shell up to it, draws the
            ' belt, and moves the cursor past it. Example: Xbeg=10, belts at 30 (width 4) and 60
            ' (width 6). Pass 1 draws shell 10→38 and moves the cursor to 42. Pass 2 draws 42→67
            ' and moves it to 73. Pass 3 finds nothing, and the final lines run from 73 to
            ' 10+Length.
            If bDrawBelt Then
                Location = Xbeg
                Do
                    BeltLoc = MaxBeltLoc
                    bOK = False
                    For nozzleLoop = 0 To .colShellNozzles.Count - 1
                        nozzle = CType(.colShellNozzles.Item(nozzleLoop), SPNozzle)
                        With nozzle
                            If .BeltOutsideDiameter > 0 Then
                                ' Shrinking BeltLoc down from MaxBeltLoc keeps the smallest
                                ' Location strictly beyond the relative cursor. Strict ">" makes
                                ' each pass advance. With equal Locations, the later nozzle in the
                                ' collection wins.
                                If .Location <= BeltLoc And _
                                   .Location > Location - Xbeg Then
                                    BeltLoc = nozzle.Location
                                    BeltWidth = nozzle.BeltWidth
                                    BeltDia = .BeltOutsideDiameter
                                    bOK = True
                                End If
                            End If
                        End With
                    Next nozzleLoop

                    If Not bOK Then Exit Do
                    ' The shell segment stops at the belt's left edge, which is its centre minus
                    ' half its width.
                    Utils.DrawLine(Location, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                                   Xbeg + BeltLoc - 0.5 * BeltWidth, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

                    Utils.DrawLine(Location, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                                   Xbeg + BeltLoc - 0.5 * BeltWidth, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)

                    ' With internals drawn, the belt's side edge is drawn only from the belt
                    ' diameter to the shell surface. Otherwise it crosses the whole section
                    ' between the belt edges.
                    If Details.DrawingFlags.DrawInternals Then
                        Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth, -0.5 * BeltDia + DrawStrip, _
                        Xbeg + BeltLoc - 0.5 * BeltWidth, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

                        Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth, 0.5 * BeltDia - DrawStrip, _
                        Xbeg + BeltLoc - 0.5 * BeltWidth, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
                    Else
                        Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth, -0.5 * BeltDia + DrawStrip, _
                            Xbeg + BeltLoc - 0.5 * BeltWidth, 0.5 * BeltDia - DrawStrip)
                    End If

                    ' The horizontal belt edges are shortened by DrawStrip at each end to leave
                    ' room for the corner arcs drawn next.
                    Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth + DrawStrip, -0.5 * BeltDia, _
                                   Xbeg + BeltLoc + 0.5 * BeltWidth - DrawStrip, -0.5 * BeltDia)

                    Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth + DrawStrip, 0.5 * BeltDia, _
                                   Xbeg + BeltLoc + 0.5 * BeltWidth - DrawStrip, 0.5 * BeltDia)

                    ' The two left quarter arcs (90–180° top, 180–270° bottom) are centred
                    ' DrawStrip inside the belt corners.
                    Utils.DrawEllipse(CType(0, Short), DrawStrip, DrawStrip, 90.0!, 180.0!, _
                        Xbeg + BeltLoc - 0.5 * BeltWidth + DrawStrip, 0.5 * BeltDia - DrawStrip)

                    Utils.DrawEllipse(CType(0, Short), DrawStrip, DrawStrip, 180.0!, 270.0!, _
                        Xbeg + BeltLoc - 0.5 * BeltWidth + DrawStrip, -0.5 * BeltDia + DrawStrip)

                    ' The cursor now sits on the belt's right edge. The right side edge and the
                    ' 0–90° and 270–360° arcs are drawn from it.
                    Location = Xbeg + BeltLoc + 0.5 * BeltWidth

                    If Details.DrawingFlags.DrawInternals Then
                        Utils.DrawLine(Location, -0.5 * BeltDia + DrawStrip, _
                        Location, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

                        Utils.DrawLine(Location, 0.5 * BeltDia - DrawStrip, _
                        Location, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
                    Else
                        Utils.DrawLine(Location, -0.5 * BeltDia + DrawStrip, _
                                      Location, 0.5 * BeltDia - DrawStrip)
                    End If

                    Utils.DrawEllipse(CType(0, Short), DrawStrip, DrawStrip, 0.0!, 90.0!, _
                        Location - DrawStrip, 0.5 * BeltDia - DrawStrip)

                    Utils.DrawEllipse(CType(0, Short), DrawStrip, DrawStrip, 270.0!, 360.0!, _
                        Location - DrawStrip, -0.5 * BeltDia + DrawStrip)
                Loop
                ' The remaining shell runs from the cursor after the last belt, or from Xbeg if
                ' none was drawn, to the shell end.
                Utils.DrawLine(Location, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                               Xbeg + .ShellCylinder.Length, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

                Utils.DrawLine(Location, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                               Xbeg + .ShellCylinder.Length, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
            Else
                ' Shell Body
                Utils.DrawBox(Xbeg, .ShellCylinder.Length, .ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Lays out a D-type stationary head from x = 0: the channel cylinder, then (outside assembly
    ''' view) the inlet tubesheet. It records positions into Dim1, Dim2, XBarrel,
    ''' InletChannelOverallLength and TubeStart for the caller. It returns no value.
    ''' </summary>
    Private Function DrawDTypeStationaryHead(ByRef Xbeg As Single, ByRef m_DataSource As SPDataset, _
                                             ByRef XBarrel As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, _
                                             ByRef GapSpace As Short, _
                                             ByRef InletChannelOverallLength As Single, ByRef TubeStart As Single, _
                                             ByRef DrawAssemblyOnly As Boolean)

        Dim df As SPDrawingFlags = Details.DrawingFlags

        With m_DataSource
            Dim InletCoverPlate As _ISPComponent = .InletCoverPlate
            Dim StationaryHeadCylinder As _ISPComponent = .StationaryHeadCylinder
            Dim InletTubeSheet As _ISPComponent = .InletTubeSheet

            ' All recorded positions are measured from this origin. The Dim1 slots cleared here
            ' keep 0 unless set again below.
            Xbeg = 0
            Dim1(1) = 0
            Dim1(22) = 0
            Dim1(39) = 0
            ' In assembly view only, these slots record the head start.
            If DrawAssemblyOnly Then
                Dim1(33) = Xbeg
                Dim1(34) = Xbeg
                Dim2(34) = Xbeg

            End If
            XBarrel = Xbeg

            ' Stationary Head Cylinder
            StationaryHeadCylinder.Identification = "Inlet Channel cylinder"
            ' Xbeg is passed to the cylinder's Draw. Every value recorded after this call is Xbeg
            ' as it stands once Draw returns.
            StationaryHeadCylinder.Draw(Xbeg, 0!)

            If DrawAssemblyOnly Then
                Dim2(33) = Xbeg
            End If
            ' Dim2(31) and InletChannelOverallLength are set in both views.
            Dim2(31) = Xbeg
            InletChannelOverallLength = Xbeg

            If Not DrawAssemblyOnly Then
                ' These three dimension slots are filled only when
                ' DrawingFlags.DimensionToTubeSheet is set.
                If df.DimensionToTubeSheet Then Dim1(7) = Xbeg
                If df.DimensionToTubeSheet Then Dim1(2) = Xbeg
                If df.DimensionToTubeSheet Then Dim2(5) = Xbeg

                Dim1(22) = Xbeg   ' Save this position for later use in booting

                ' TubeStart is the position after the cylinder minus the inlet tube projection.
                TubeStart = Xbeg - .ExchTubes.TubeProjectionInlet
                '-skip drawing of junctionring

                ' Inlet tubesheet
                InletTubeSheet.Identification = "Inlet tubesheet"
                ' Nothing is recorded after the tubesheet is drawn, so Xbeg's value after this
                ' call is seen only through the ByRef argument.
                InletTubeSheet.Draw(Xbeg, 0.0!)
            Else
                ' For Assembly View - We need the stationary head shell thickness
                ' This only occurs for D type heads
                Dim2(35) = Xbeg
            End If
        End With
    End Function

    ''' <summary>
    ''' Draws a nozzle dome outline rotated and translated by Cth, Sth, XTrans and YTrans. It draws
    ''' two side lines, a cap line, then a cone, dished arcs or a half ellipse depending on
    ''' DomeType. Lines go through DrawRotatedLine. Arcs are placed with the same transform but are
    ''' turned by -Noz.Angle, so Noz.Angle must describe the same rotation as Cth/Sth. Returns no
    ''' value.
    ''' </summary>
    Private Function CrossSectionDome(ByRef Noz As SPNozzle, ByRef Factor As Single, ByRef Db2 As Single, ByRef Cth As Single, ByRef Sth As Single, _
            ByRef XTrans As Single, ByRef YTrans As Single)

        Dim XS, YS, XE, YE As Single

        ' Lines on ellipsoidal head
        XS = Noz.Dome.OutsideDiameter / Factor
        ' The side line starts where x = OD/Factor meets a circle of radius Db2 about the origin.
        ' |XS| must not exceed Db2, or Math.Sqrt yields NaN.
        XE = XS
        YS = CSng(Math.Sqrt(Db2 ^ 2 - XS ^ 2))
        ' Both side lines end half the cylinder length plus half the skirt length above Db2.
        YE = Db2 + Noz.Dome.CylinderLength / 2 + Noz.Dome.SkirtLength / 2
        DrawRotatedLine(XS, YS, XE, YE, Cth, Sth, XTrans, YTrans)

        ' The left side line mirrors the right one and reuses YS and YE.
        XS = -Noz.Dome.OutsideDiameter / Factor
        XE = XS
        DrawRotatedLine(XS, YS, XE, YE, Cth, Sth, XTrans, YTrans)

        ' The cap line joins the tops of the two side lines. Its YS is used again by the
        ' hemispherical branch.
        XS = -Noz.Dome.OutsideDiameter / Factor
        XE = Noz.Dome.OutsideDiameter / Factor
        YS = Db2 + Noz.Dome.CylinderLength / 2 + Noz.Dome.SkirtLength / 2
        YE = YS
        DrawRotatedLine(XS, YS, XE, YE, Cth, Sth, XTrans, YTrans)

        Dim CrownHeight, Kstar As Single

        ' Draw center of dome if end dish and kstar is non-zero
        Select Case Noz.Dome.DomeType
            Case DomeTypes.dtEdisonWeld
                'Do nothing for Edison-Weld heads
            Case DomeTypes.dtConical
                ' The cone starts at half the cylinder length above Db2, below the cap line, which
                ' also includes half the skirt.
                XS = Noz.Dome.OutsideDiameter / Factor
                XE = Noz.Dome.ConeSmallDiameter / Factor
                YS = Db2 + Noz.Dome.CylinderLength / 2
                ' The rise is the radial drop divided by tan(ConeAngle). Example: OD/Factor = 5,
                ' ConeSmallDiameter/Factor = 2 and ConeAngle = 45° give YE = YS + 3.
                YE = CSng(YS + Math.Abs(XE - XS) / Math.Tan(Noz.Dome.ConeAngle * Pi / 180))
                DrawRotatedLine(XS, YS, XE, YE, Cth, Sth, XTrans, YTrans)

                XS = -Noz.Dome.OutsideDiameter / Factor
                XE = -Noz.Dome.ConeSmallDiameter / Factor
                DrawRotatedLine(XS, YS, XE, YE, Cth, Sth, XTrans, YTrans)
            Case DomeTypes.dtEllipsoidal, DomeTypes.dtTorispherical, DomeTypes.dtHemispherical, _
                 DomeTypes.dtBarrel, DomeTypes.dtCircular
                ' The dished arcs are drawn only when OD/2 differs from DishRadius and DishRadius
                ' differs from KnuckleRadius (tolerance 1e-6). Otherwise the Else branch draws one
                ' half ellipse at the cap-line height.
                If Math.Abs(Noz.Dome.OutsideDiameter / 2 - Noz.Dome.DishRadius) > 0.000001 And _
                Math.Abs(Noz.Dome.DishRadius - Noz.Dome.KnuckleRadius) > 0.000001 Then
                    ' Calculation of Kstar just required if the Dome is not a Hemispherical
                    Kstar = (Noz.Dome.OutsideDiameter / 2 - Noz.Dome.KnuckleRadius) / (Noz.Dome.DishRadius - Noz.Dome.KnuckleRadius)
                    ' Atan(K/√(1−K²)) equals asin(K), converted to degrees. Example: Kstar = 0.5
                    ' gives 30°. Kstar = 1 gives K/0 = +∞ and Atan = 90°, which agrees with the
                    ' Kstar > 1 branch.
                    If Kstar > 1 Then
                        CrownHeight = 90
                    Else
                        CrownHeight = CSng(Math.Atan(Kstar / Math.Sqrt(-Kstar * Kstar + 1)))
                        CrownHeight = CSng(CrownHeight * 180 / Pi)
                    End If

                    XS = -Noz.Dome.OutsideDiameter / Factor
                    XE = Noz.Dome.OutsideDiameter / Factor
                    YS = Db2 + Noz.Dome.CylinderLength / 2 + Noz.Dome.SkirtLength / 2
                    ' The left knuckle arc sweeps from 90+CrownHeight to 180°. Its centre is (XS +
                    ' KnuckleRadius/2, YS), mapped by the same formula as DrawRotatedLine.
                    Utils.DrawEllipse(CType(0, Short), Noz.Dome.KnuckleRadius / 2, Noz.Dome.KnuckleRadius / 2, 90 + CrownHeight - Noz.Angle, 180 - Noz.Angle, _
                            (XS + Noz.Dome.KnuckleRadius / 2) * Cth + YS * Sth + XTrans, YS * Cth - (XS + Noz.Dome.KnuckleRadius / 2) * Sth + YTrans)
                    ' The crown centre lies on the dome axis (x = 0), below the cap line by
                    ' √((DishRadius/2 − KnuckleRadius/2)² − (OD/Factor − KnuckleRadius/2)²). With
                    ' x = 0, the transform reduces to YE·Sth + XTrans, YE·Cth + YTrans.
                    YE = CSng(Db2 + Noz.Dome.CylinderLength / 2 + Noz.Dome.SkirtLength / 2 - Math.Sqrt((Noz.Dome.DishRadius / 2 - Noz.Dome.KnuckleRadius / 2) ^ 2 - (Noz.Dome.OutsideDiameter / Factor - Noz.Dome.KnuckleRadius / 2) ^ 2))
                    Utils.DrawEllipse(CType(0, Short), Noz.Dome.DishRadius / 2, Noz.Dome.DishRadius / 2, 90 - CrownHeight - Noz.Angle, 90 + CrownHeight - Noz.Angle, _
                            YE * Sth + XTrans, YE * Cth + YTrans)
                    ' The right knuckle arc sweeps from 0 to 90−CrownHeight, mirroring the left
                    ' one about the axis.
                    Utils.DrawEllipse(CType(0, Short), Noz.Dome.KnuckleRadius / 2, Noz.Dome.KnuckleRadius / 2, -Noz.Angle, 90 - CrownHeight - Noz.Angle, _
                            (XE - Noz.Dome.KnuckleRadius / 2) * Cth + YS * Sth + XTrans, YS * Cth - (XE - Noz.Dome.KnuckleRadius / 2) * Sth + YTrans)
                Else
                    ' This is the case of the hemisperical end
                    Utils.DrawEllipse(CType(0, Short), Noz.Dome.OutsideDiameter / Factor, Noz.Dome.OutsideDiameter / 8, -Noz.Angle, 180 - Noz.Angle, _
                            YS * Sth + XTrans, YS * Cth + YTrans)
                End If
        End Select

    End Function

    ''' <summary>
    ''' Maps both endpoints with X = x·Cth + y·Sth + XTrans and Y = y·Cth − x·Sth + YTrans, then
    ''' draws one line. Returns no value.
    ''' </summary>
    Private Function DrawRotatedLine(ByRef XS As Single, ByRef YS As Single, ByRef XE As Single, ByRef YE As Single, _
    ByRef Cth As Single, ByRef Sth As Single, ByRef XTrans As Single, ByRef YTrans As Single)

        ' This routine lets one draw a rotated line with a rotation by Cth and
        ' a translation by Xtrans, Ytrans
        ' The original X's and Y's are stored in Start & Enddirection
        ' The translated/rotated values are stored in Lastdirection & Endlocation
        ' So, these are reset after each line draw is completed
        X(0) = XS * Cth + YS * Sth + XTrans
        ' Example: Cth = 0, Sth = 1 and no translation map (1, 0) to (0, −1), a 90° clockwise
        ' turn.
        Y(0) = YS * Cth - XS * Sth + YTrans
        X(1) = XE * Cth + YE * Sth + XTrans
        Y(1) = YE * Cth - XE * Sth + YTrans
        Utils.DrawLine(X(0), Y(0), X(1), Y(1))

    End Function

    ''' <summary>
    ''' Works like DrawShellWithoutBellows, but it fits expansion joints into the shell gaps between
    ''' belts. When no belt nozzle exists, it hands off to DrawShellWithBellows if
    ''' InletTubeSheet.Bellows is set, and otherwise draws a plain box. Expansion joints are looked
    ''' for only on the belt path.
    ''' </summary>
    Private Sub DrawShellNew(ByRef XXbeg As Single, ByRef m_DataSource As SPDataset, _
                                  ByRef CutLength As Single)

        Dim nozzleLoop As Short
        Dim nozzle As SPNozzle
        Dim bDrawBelt As Boolean
        Dim MaxBeltLoc, BeltLoc, Location, BeltWidth, BeltDia As Single
        Dim bOK As Boolean
        Dim DrawStrip As Single
        Dim Xbeg As Single
        Dim ExpJoint As SPExpansionJoint
        With m_DataSource
            ' DrawStrip sets both the corner-arc radius and the edge inset of each belt.
            DrawStrip = 0.1 * Details.Scale10   ' Get the width of the baffle cuts
            Xbeg = Math.Abs(XXbeg)

            ' Find out if any of the nozzles have BeltOutsideDiameter defined (BeltOD > 0)
            bDrawBelt = False
            MaxBeltLoc = 0
            For nozzleLoop = 0 To .colShellNozzles.Count - 1
                nozzle = CType(.colShellNozzles.Item(nozzleLoop), SPNozzle)
                With nozzle
                    If .BeltOutsideDiameter > 0 Then
                        bDrawBelt = True
                        If nozzle.Location > MaxBeltLoc Then
                            MaxBeltLoc = nozzle.Location
                            BeltWidth = nozzle.BeltWidth
                        End If
                    End If
                End With
            Next nozzleLoop
            ' Here the start and end lines are drawn only on the belt path. In the other branch,
            ' the box or the bellows routine takes care of the ends.
            If bDrawBelt Then
                Utils.DrawLine(Xbeg, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                Xbeg, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)

                ' Shell Body
                If (XXbeg >= 0) Then
                    Utils.DrawLine(Xbeg + .ShellCylinder.Length, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                    Xbeg + .ShellCylinder.Length, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
                End If

                Location = Xbeg
                ' Belt selection and cursor movement follow the same rules and worked example as
                ' in DrawShellWithoutBellows.
                Do
                    BeltLoc = MaxBeltLoc
                    bOK = False
                    For nozzleLoop = 0 To .colShellNozzles.Count - 1
                        nozzle = CType(.colShellNozzles.Item(nozzleLoop), SPNozzle)
                        With nozzle
                            If .BeltOutsideDiameter > 0 Then
                                If .Location <= BeltLoc And _
                                   .Location > Location - Xbeg Then
                                    BeltLoc = nozzle.Location
                                    BeltWidth = nozzle.BeltWidth
                                    BeltDia = .BeltOutsideDiameter
                                    bOK = True
                                End If
                            End If
                        End With
                    Next nozzleLoop

                    If Not bOK Then Exit Do
                    ' The search range runs from the relative cursor to the belt centre, both ends
                    ' included. At most one joint, the first in collection order, is drawn per
                    ' gap.
                    ExpJoint = CheckForExpansionJoint(Location - Xbeg, BeltLoc, m_DataSource)
                    ' Location is passed ByRef and comes back past the joint, so the shell lines
                    ' below start after it.
                    If ExpJoint IsNot Nothing Then DrawExpansionJoint(m_DataSource, ExpJoint, Xbeg, Location)
                    Utils.DrawLine(Location, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                                   Xbeg + BeltLoc - 0.5 * BeltWidth, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

                    Utils.DrawLine(Location, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                                   Xbeg + BeltLoc - 0.5 * BeltWidth, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)

                    If Details.DrawingFlags.DrawInternals Then
                        Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth, -0.5 * BeltDia + DrawStrip, _
                        Xbeg + BeltLoc - 0.5 * BeltWidth, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

                        Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth, 0.5 * BeltDia - DrawStrip, _
                        Xbeg + BeltLoc - 0.5 * BeltWidth, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
                    Else
                        Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth, -0.5 * BeltDia + DrawStrip, _
                            Xbeg + BeltLoc - 0.5 * BeltWidth, 0.5 * BeltDia - DrawStrip)
                    End If

                    Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth + DrawStrip, -0.5 * BeltDia, _
                                   Xbeg + BeltLoc + 0.5 * BeltWidth - DrawStrip, -0.5 * BeltDia)

                    Utils.DrawLine(Xbeg + BeltLoc - 0.5 * BeltWidth + DrawStrip, 0.5 * BeltDia, _
                                   Xbeg + BeltLoc + 0.5 * BeltWidth - DrawStrip, 0.5 * BeltDia)

                    Utils.DrawEllipse(CType(0, Short), DrawStrip, DrawStrip, 90.0!, 180.0!, _
                        Xbeg + BeltLoc - 0.5 * BeltWidth + DrawStrip, 0.5 * BeltDia - DrawStrip)

                    Utils.DrawEllipse(CType(0, Short), DrawStrip, DrawStrip, 180.0!, 270.0!, _
                        Xbeg + BeltLoc - 0.5 * BeltWidth + DrawStrip, -0.5 * BeltDia + DrawStrip)

                    ' Moving the cursor past the belt also sets the lower bound for the next
                    ' expansion-joint search.
                    Location = Xbeg + BeltLoc + 0.5 * BeltWidth

                    If Details.DrawingFlags.DrawInternals Then
                        Utils.DrawLine(Location, -0.5 * BeltDia + DrawStrip, _
                        Location, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

                        Utils.DrawLine(Location, 0.5 * BeltDia - DrawStrip, _
                        Location, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
                    Else
                        Utils.DrawLine(Location, -0.5 * BeltDia + DrawStrip, _
                                      Location, 0.5 * BeltDia - DrawStrip)
                    End If

                    Utils.DrawEllipse(CType(0, Short), DrawStrip, DrawStrip, 0.0!, 90.0!, _
                        Location - DrawStrip, 0.5 * BeltDia - DrawStrip)

                    Utils.DrawEllipse(CType(0, Short), DrawStrip, DrawStrip, 270.0!, 360.0!, _
                        Location - DrawStrip, -0.5 * BeltDia + DrawStrip)

                Loop
                ' The last gap runs to the shell length, and again at most one joint is drawn in
                ' it.
                ExpJoint = CheckForExpansionJoint(Location - Xbeg, .ShellCylinder.Length, m_DataSource)
                If ExpJoint IsNot Nothing Then DrawExpansionJoint(m_DataSource, ExpJoint, Xbeg, Location)
                Utils.DrawLine(Location, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                               Xbeg + .ShellCylinder.Length, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

                Utils.DrawLine(Location, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                               Xbeg + .ShellCylinder.Length, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
            Else
                ' Only this path uses CutLength, and it passes XXbeg with its sign unchanged.
                If .InletTubeSheet.Bellows Then
                    DrawShellWithBellows(XXbeg, m_DataSource, CutLength)
                Else
                    ' Shell Body
                    Utils.DrawBox(Xbeg, .ShellCylinder.Length, .ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness)
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Returns the first joint in .colExpansionJoints whose Location lies in [X1, X2], ends
    ''' included, or Nothing when none does or the collection is empty. X1 and X2 are measured from
    ''' the shell start, not in drawing coordinates.
    ''' </summary>
    Private Function CheckForExpansionJoint(ByRef X1 As Single, ByRef X2 As Single, ByRef m_DataSource As SPDataset) As SPExpansionJoint
        Dim returnValue As SPExpansionJoint = Nothing
        With m_DataSource
            For Each exp As SPExpansionJoint In .colExpansionJoints
                ' Because both ends are inclusive, a joint exactly at a belt centre or at the
                ' shell length still counts.
                If exp.Location >= X1 And exp.Location <= X2 Then
                    'If the expansion joint is within the passed X1 and X2 then return it and exit the loop
                    returnValue = exp
                    Exit For
                End If
            Next exp
        End With
        Return returnValue
    End Function

    ''' <summary>
    ''' Draws the shell lines from X1 up to the joint, draws the joint itself, then moves X1 to the
    ''' joint's far side. The joint's Location is turned into a drawing coordinate only for the span
    ''' of this call. Returns no value.
    ''' </summary>
    Private Function DrawExpansionJoint(ByRef m_DataSource As SPDataset, ByRef expJoint As SPExpansionJoint, ByRef Xbeg As Single, ByRef X1 As Single)
        With m_DataSource
            Dim exp As _ISPComponent = expJoint
            ' The shift by Xbeg brackets the Draw call below and is undone at the end, so the
            ' stored Location stays relative to the shell start.
            expJoint.Location = expJoint.Location + Xbeg
            Dim Loc As Single = expJoint.Location
            'Draw the gap
            Utils.DrawLine(X1, -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, _
                           Loc - 0.5 * expJoint.Width - expJoint.InnerRadius, _
                           -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness)

            ' Each gap line ends half the joint width plus InnerRadius before its centre. Example:
            ' Xbeg = 10, Location 40, Width 6 and InnerRadius 1 give a line end at 46 and a new X1
            ' of 54.
            Utils.DrawLine(X1, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                           Loc - 0.5 * expJoint.Width - expJoint.InnerRadius, _
                           0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)
            'Draw the expansion joint
            exp.Draw(0, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness)

            ' The caller's cursor moves to the mirror point on the far side, so its next shell
            ' line resumes beyond the joint.
            X1 = Loc + 0.5 * expJoint.Width + expJoint.InnerRadius

            ' Location is restored to its shell-relative value, so later CheckForExpansionJoint
            ' calls compare like with like.
            expJoint.Location = expJoint.Location - Xbeg
        End With
    End Function


End Module
