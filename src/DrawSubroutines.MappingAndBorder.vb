' Sets up and draws parts of an exchanger sheet. DrawBaffles turns each baffle's type, cut and
' half setting into vertical spans. CrossSectionVerticalSupport draws a support wrapper, its end
' lines and a rotated baseplate outline around the origin. DoMapping measures the exchanger's
' span, sets the shared XSize and Details.Scale10, picks window extents for the layout flags and
' calls Define_Mapping, returning yRatio, fScale, fFact, yExtra, yDir, XMinLength and fBorder
' through ByRef arguments. DrawBorder reads XSize and takes those same kinds of values, so its
' frame only lines up with the mapped window when given what DoMapping produced.
Option Strict Off
Option Explicit On

Imports BelneLia.EDR.Drawing
Imports BelneLia.EDR.Resources
Imports LorreVio.STDrawings
Imports BelneLia.EDR.Extensions.CollectionExtension
Imports BelneLia.EDR.Extensions.RectangleExtension

Partial Module DrawSubroutines
    ''' <summary>
    ''' Module-level extents; inside DoMapping the ByRef parameters of the same names shadow these
    ''' fields, so its assignments go to the caller's arguments instead.
    ''' </summary>
    Private sRight As Single
    Private stTop As Single
    Private sLeft As Single
    Private sBottom As Single

#Region " **************  Private Subroutines  ********************************** "

    ''' <summary>
    ''' Draws each entry of BaffleProperties at X = XStart + Dist, with a vertical span StartY..EndY
    ''' chosen by type. Cut is a percentage of Shell.Diameter, and parallel orientation ignores it.
    ''' FullOrHalf 2 moves StartY to 0 and 3 moves EndY to 0; types drawn in two mirrored pieces
    ''' instead skip one piece. A type not listed draws nothing.
    ''' </summary>
    Private Sub DrawBaffles(ByRef Shell As SPCylinder,
                            ByRef ExchBaffles As SPBaffles,
                            ByRef NumCut As Short,
                            ByRef XStart As Single)
        Dim TempBaffle As SPBaffle
        Dim BWidth As Single = ExchBaffles.Diameter, StartY As Single, EndY As Single

        For Each TempBaffle In ExchBaffles.BaffleProperties
            With TempBaffle
                Select Case .mType
                    Case mEnums.eBaffleType.bDblSeg, mEnums.eBaffleType.bGrooved
                        ' Segmental types keep the full EndY and cut from the StartY side.
                        ' Example: Shell.Diameter 1000, Thickness 10, Cut 25 gives StartY = -(500
                        ' + 10 - 250) = -260.
                        If .FullOrHalf = 3 Then EndY = 0 Else EndY = CSng(ExchBaffles.Diameter / 2)
                        If .FullOrHalf = 2 Then
                            StartY = 0
                        ElseIf ExchBaffles.Orientation <> mEnums.eBaffleOrienatation.bParallel Then
                            StartY = CSng(-(Shell.Diameter / 2 + Shell.Thickness - .Cut *
                                                Shell.Diameter / 100))
                        Else
                            StartY = -ExchBaffles.Diameter / 2
                        End If
                        DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                    ' Mirror of the segmental case: StartY is the full half-diameter and the cut
                    ' trims EndY instead.
                    Case mEnums.eBaffleType.bDis, mEnums.eBaffleType.bGroovedDis
                        If .FullOrHalf = 2 Then StartY = 0 Else StartY = -ExchBaffles.Diameter / 2
                        If .FullOrHalf = 3 Then
                            EndY = 0
                        ElseIf ExchBaffles.Orientation <> mEnums.eBaffleOrienatation.bParallel Then
                            EndY = CSng(Shell.Diameter / 2 + Shell.Thickness - .Cut * Shell.Diameter / 100)
                        Else
                            EndY = ExchBaffles.Diameter / 2
                        End If
                        DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                    Case mEnums.eBaffleType.bGrooves
                        If ExchBaffles.Orientation <> mEnums.eBaffleOrienatation.bParallel Then
                            ' The span is symmetric: StartY rises from -Diameter/2 by the cut, and
                            ' EndY then takes the same magnitude before the half setting is
                            ' applied.
                            StartY = CSng(-ExchBaffles.Diameter / 2 + .Cut *
                                                Shell.Diameter / 100)
                        Else
                            StartY = -ExchBaffles.Diameter / 2
                        End If
                        EndY = -StartY
                        If .FullOrHalf = 2 Then StartY = 0 Else If .FullOrHalf = 3 Then EndY = 0
                        DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                    Case mEnums.eBaffleType.bDiss
                        ' Two pieces mirrored about 0 leave a gap of twice the cut. Example:
                        ' Shell.Diameter 1000, Cut 10 draws -Diameter/2..-100 and 100..Diameter/2.
                        ' Under parallel orientation the pieces meet at 0.
                        If ExchBaffles.Orientation <> mEnums.eBaffleOrienatation.bParallel Then
                            StartY = -ExchBaffles.Diameter / 2
                            EndY = CSng(-.Cut * Shell.Diameter / 100)
                        Else
                            StartY = -ExchBaffles.Diameter / 2
                            EndY = 0
                        End If
                        If .FullOrHalf <> 2 Then DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                        ' Negating both ends reflects the first piece to the other side of the
                        ' axis; FullOrHalf 2 skips the first piece and 3 skips the second.
                        StartY = -StartY : EndY = -EndY
                        If .FullOrHalf <> 3 Then DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                    Case mEnums.eBaffleType.bGrooveDiss
                        ' Two outer pieces plus, unless parallel, a centre piece. Example:
                        ' Shell.Diameter 1000, Cut 20 gives outer pieces ending at ±350 and a
                        ' centre piece from -150 to 150.
                        If ExchBaffles.Orientation <> mEnums.eBaffleOrienatation.bParallel Then
                            StartY = -ExchBaffles.Diameter / 2
                            EndY = CSng(-Shell.Diameter / 4 - .Cut * Shell.Diameter / 200)
                        Else
                            StartY = -ExchBaffles.Diameter / 2
                            EndY = 0
                        End If
                        If .FullOrHalf <> 2 Then DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                        StartY = -StartY : EndY = -EndY
                        If .FullOrHalf <> 3 Then DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                        If ExchBaffles.Orientation <> mEnums.eBaffleOrienatation.bParallel Then
                            StartY = CSng(-Shell.Diameter / 4 + .Cut * Shell.Diameter / 200)
                            EndY = -StartY
                            If .FullOrHalf = 2 Then StartY = 0 Else If .FullOrHalf = 3 Then EndY = 0
                            DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                        End If
                    ' Outer pieces are pulled in by half the cut at both ends. Example:
                    ' Shell.Diameter 1000, baffle Diameter 990, Cut 20 gives -395..-100 and
                    ' 100..395.
                    Case mEnums.eBaffleType.bGroovesDiss
                        If ExchBaffles.Orientation <> mEnums.eBaffleOrienatation.bParallel Then
                            StartY = CSng(-ExchBaffles.Diameter / 2 + .Cut * Shell.Diameter / 200)
                            EndY = CSng(-.Cut * Shell.Diameter / 200)
                        Else
                            StartY = -ExchBaffles.Diameter / 2
                            EndY = 0
                        End If
                        If .FullOrHalf <> 2 Then DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                        StartY = -StartY : EndY = -EndY
                        If .FullOrHalf <> 3 Then DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                    ' A full-diameter plate, trimmed to one side only by FullOrHalf.
                    Case mEnums.eBaffleType.bLong, mEnums.eBaffleType.bImpingement
                        StartY = -ExchBaffles.Diameter / 2
                        EndY = ExchBaffles.Diameter / 2
                        If .FullOrHalf = 3 Then EndY = 0 Else If .FullOrHalf = 2 Then StartY = 0
                        DrawABaffle(XStart + TempBaffle.Dist, StartY, .Tks, EndY)
                    Case mEnums.eBaffleType.bLongitudinal
                        ' Drawn along y = 0 from the baffle's position to that position plus
                        ' Length, not as a vertical span.
                        DrawALongitudinalBaffle(XStart + TempBaffle.Dist, 0, XStart + TempBaffle.Dist +
                                                    TempBaffle.Length, TempBaffle.Tks)
                End Select
            End With
        Next
    End Sub

    ''' <summary>
    ''' Draws a support in cross-section centred on the origin. SupThk is Db1 plus the wrapper
    ''' thickness and is used as a diameter; Sup.Angle, in degrees, rotates the whole support.
    ''' </summary>
    Private Sub CrossSectionVerticalSupport(ByRef Exch As SPExchanger,
                                            ByRef Sup As SPSupport,
                                            ByRef Db1 As Single)
        Dim OSU As Single, [OR] As Single, CosTheta As Single, SinTheta As Single
        Dim SupThk As Single, Circ As Single
        Dim X2 As Single, Y2 As Single, X1 As Single, Y1 As Single
        Dim X0 As Single, Y0 As Single, Xf1 As Single, Yf1 As Single
        Dim Xc As Single, Yc As Single, DegreesArc As Single, StartArc As Single
        Dim EndArc As Single, SupLeg As Short
        Dim BaseWidth As Single, BaseLength As Single

        With Details

            SupThk = Db1 + Sup.WrapperThickness

            [OR] = SupThk / 2
            CosTheta = CSng(Math.Cos(Pi * Sup.Angle / 180))
            SinTheta = CSng(Math.Sin(Pi * Sup.Angle / 180))
            Circ = CSng(Pi * SupThk)
            BaseWidth = Sup.BaseplateWidth
            BaseLength = Sup.BaseplateLength
            ' The swap makes BaseWidth the larger baseplate dimension for the arc size; the
            ' rectangle further down reads Sup.BaseplateWidth and BaseplateLength directly.
            If BaseLength > BaseWidth Then
                BaseWidth = Sup.BaseplateLength
                BaseLength = Sup.BaseplateWidth
            End If
            ' The guard avoids dividing by a near-zero circumference. Example: SupThk 1000,
            ' BaseWidth 200, BaseplateThickness 10 gives DegreesArc = 180 * 220 / 3141.6 ≈ 12.6.
            If Math.Abs(SupThk) > 0.000001 Then
                'Get DegreeArc of baseplate
                DegreesArc = CSng(180 * (BaseWidth + 2 * Sup.BaseplateThickness) / Circ)
                ' Get startpostion of baseplate in degrees: rotate sup.angle & add 90(-270)
                StartArc = 360 - Sup.Angle + 90 - 0.5 * DegreesArc
                ' Get ending arc
                EndArc = StartArc + DegreesArc
                ' Draw Wrapper
                .Drawing.DrawArc(0, 0.5 * SupThk, StartArc, EndArc, 0, 0, False)
                'Draw baseplate arcs
                StartArc = Sup.Angle - 0.5 * DegreesArc
                ' Get ending arc
                EndArc = StartArc + DegreesArc
                ' The end lines measure angles from +Y toward +X (X uses sine, Y cosine) and run
                ' from radius Db1/2 out to SupThk/2. The wrapper's start 360 - Angle + 90 is the
                ' same direction written as 90 - Angle from +X, plus 360. With Angle 0 the wrapper
                ' spans about 443.7..456.3 and the lines sit at -6.3 and 6.3.
                X1 = CSng(0.5 * Db1 * Math.Sin(Pi * StartArc / 180))
                Y1 = CSng(0.5 * Db1 * Math.Cos(Pi * StartArc / 180))
                X2 = CSng(0.5 * SupThk * Math.Sin(Pi * StartArc / 180))
                Y2 = CSng(0.5 * SupThk * Math.Cos(Pi * StartArc / 180))
                Call DrawLine(X1, Y1, X2, Y2)
                X1 = CSng(0.5 * Db1 * Math.Sin(Pi * EndArc / 180))
                Y1 = CSng(0.5 * Db1 * Math.Cos(Pi * EndArc / 180))
                X2 = CSng(0.5 * SupThk * Math.Sin(Pi * EndArc / 180))
                Y2 = CSng(0.5 * SupThk * Math.Cos(Pi * EndArc / 180))
                Call DrawLine(X1, Y1, X2, Y2)
            End If
            'Draw Baseplate Rectangle
            Y2 = [OR] + Sup.BaseplateLength / 2
            ' X1 is a quarter of BaseplateWidth, Y1 is where that x meets the circle of radius OR,
            ' and Y2 = OR + BaseplateLength/2. Each point is turned clockwise by Angle via X' = X
            ' cos + Y sin, Y' = Y cos - X sin. The three lines run from the circle out to the far
            ' edge, across it, and back to the circle.
            X1 = CSng(0.5 * Sup.BaseplateWidth / 2)
            ' If X1 exceeds OR the root would be of a negative number, so the outline is skipped.
            ' Example: OR 500, BaseplateWidth 400 gives X1 = 100 and Y1 = sqrt(250000 - 10000) ≈
            ' 489.9.
            If [OR] * [OR] >= X1 * X1 Then
                Y1 = CSng(Math.Sqrt([OR] * [OR] - X1 * X1))
                X2 = X1
                X0 = X1 * CosTheta + Y1 * SinTheta
                Y0 = Y1 * CosTheta - X1 * SinTheta
                Xf1 = X2 * CosTheta + Y2 * SinTheta
                Yf1 = Y2 * CosTheta - X2 * SinTheta
                Call DrawLine(X0, Y0, Xf1, Yf1)
                X1 = CSng(-0.5 * Sup.BaseplateWidth / 2)
                Y1 = [OR] + Sup.BaseplateLength / 2
                X0 = X1 * CosTheta + Y1 * SinTheta
                Y0 = Y1 * CosTheta - X1 * SinTheta
                Call DrawLine(Xf1, Yf1, X0, Y0)
                X2 = CSng(-0.5 * Sup.BaseplateWidth / 2)
                ' X1 now holds the negative offset, but squaring gives the same circle height as
                ' on the first side.
                Y2 = CSng(Math.Sqrt([OR] * [OR] - X1 * X1))
                Xf1 = X2 * CosTheta + Y2 * SinTheta
                Yf1 = Y2 * CosTheta - X2 * SinTheta
                Call DrawLine(X0, Y0, Xf1, Yf1)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Works out the left and right limits of the exchanger and derives border, scale and aspect
    ''' values from the span. It then chooses window extents for the layout flags and passes them to
    ''' Define_Mapping.
    ''' </summary>
    Private Sub DoMapping(ByRef Gap As Short, ByRef CutLength As Single, ByRef m_DataSource As SPDataset, ByRef Square As Boolean, ByRef NozzleHeight As Single, ByRef yRatio As Single, ByRef fScale As Single, ByRef yExtra As Single, ByRef XMinLength As Single, ByRef yDir As Single, ByRef fFact As Single, ByRef sLeft As Single, ByRef sRight As Single, ByRef stTop As Single, ByRef sBottom As Single, ByRef fBorder As Single)
        Dim Nozzle As SPNozzle
        Dim xMax As Single, Left As Single, Right As Single, Top As Single, Bottom As Single

        With Details


            ' Add length for nozzles welded to liq dist trays
            XMinLength = -3 * Gap

            If .DrawingFlags.Mechanical Then
                ' Mechanical drawings extend once for each nozzle whose WeldsTo text contains
                ' "dished head", in any letter case. Otherwise only the first nozzle's flange
                ' height counts, and only when IsAxialNozzle holds.
                For Each Nozzle In m_DataSource.colStatHeadNozzles
                    If InStr(LCase(Nozzle.WeldsTo), "dished head") <> 0 Then
                        XMinLength = XMinLength - Nozzle.FlangeHeightL - 200
                    End If
                Next

            Else
                If IsAxialNozzle(m_DataSource.colStatHeadNozzles) Then
                    XMinLength = XMinLength - m_DataSource.colStatHeadNozzles(0).FlangeHeightL - 200
                End If
            End If

            If IsSingleCone(m_DataSource.colStatHeadNozzles) Or
                IsDoubleCone(m_DataSource.colStatHeadNozzles) Then
                XMinLength = XMinLength - m_DataSource.colStatHeadNozzles(0).FlangeHeightL - 200
            End If

            Dim CylinderLength As Single

            ' xMax is the right limit: D0 less CutLength plus 6 Gap, then adjusted for nozzles,
            ' shell type and a rear cone.
            xMax = m_DataSource.ExchDim.D0 - CutLength + 6 * Gap
            If IsAxialNozzle(m_DataSource.colStatHeadNozzles) Then
                xMax = xMax - m_DataSource.colStatHeadNozzles(0).FlangeHeightL - 200
            End If

            ' Shell types D and M replace the tube length with three stationary head diameters.
            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                xMax = xMax - m_DataSource.ExchTubes.TubeLength + 3 * m_DataSource.StationaryHeadCylinder.Diameter
            End If

            If IsSingleCone(m_DataSource.colRearHeadNozzles) Then
                xMax = xMax + m_DataSource.colRearHeadNozzles(0).FlangeHeightL
            End If

            ' These steps use Details.Scale10 as it stands on entry, because it is recomputed from
            ' XSize only afterwards. For FrontType or RearType "V" the pad is added once for every
            ' nozzle in the collection.
            If .DrawingFlags.Mechanical Then
                For Each Nozzle In m_DataSource.colStatHeadNozzles
                    If InStr(LCase(Nozzle.WeldsTo), "dished head") <> 0 Then
                        XMinLength = XMinLength - 3 * .Scale10
                    End If
                    If m_DataSource.Exchanger.FrontType = "V" Then
                        XMinLength = XMinLength - 3 * .Scale10
                    End If
                Next

                For Each Nozzle In m_DataSource.colRearHeadNozzles
                    If InStr(LCase(Nozzle.WeldsTo), "dished head") <> 0 Then
                        xMax = xMax + 3 * .Scale10
                    End If
                    If m_DataSource.Exchanger.RearType = "V" Then
                        xMax = xMax + 3 * .Scale10
                    End If
                Next
            Else
                If IsAxialNozzle(m_DataSource.colStatHeadNozzles) Then
                    XMinLength = XMinLength - 3 * .Scale10
                End If
                If IsAxialNozzle(m_DataSource.colRearHeadNozzles) Then
                    xMax = xMax + 3 * .Scale10
                End If
            End If
            ' XSize, fBorder (1% of the span) and Scale10 (1/80) come from this span. The 15 Gap
            ' added afterwards for D and M shells is in neither fBorder nor Scale10.
            XSize = xMax - XMinLength

            fBorder = XSize / 100

            .Scale10 = XSize / 80 ' preliminary scale - revise based on no. of nozzles at each end

            ' Add length for side nozzles welded to shell
            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                XSize = XSize + 15 * Gap
                ' yDir is the vertical extent: the cylinder diameter, nozzle height on both sides
                ' and 24 Scale10.
                yDir = m_DataSource.StationaryHeadCylinder.Diameter + 2 * NozzleHeight + 24 * .Scale10
            Else
                yDir = m_DataSource.ShellCylinder.Diameter + 2 * NozzleHeight + 24 * .Scale10 ' begin one inch above nozzles on right
            End If

            ' Example: a shell of 1500 and a stationary head of 1000 give yExtra = 250, which is
            ' added to yDir.
            If m_DataSource.Exchanger.ShellType = "K" And m_DataSource.Exchanger.FloatingHead Then
                yExtra = (m_DataSource.ShellCylinder.Diameter - m_DataSource.StationaryHeadCylinder.Diameter) / 2
                yDir = yDir + yExtra
            Else
                yExtra = 0 ' No changes to y if vertical
            End If
            ' yRatio is height over width; the layouts below branch on whether it is under 0.67.
            If Math.Abs(XSize) > 0.000001 Then yRatio = yDir / XSize Else yRatio = 1 ' Test for zero length exchanger
            ' fFact adds width to the window and fScale shrinks the vertical extent; Square sets 0
            ' and 1, so both drop out.
            If Square Then
                fFact = 0 : fScale = 1
            Else
                fFact = 12 / 34 : fScale = 17 / 22
            End If
            ' If the height needs more than 3/4 of the scaled width, XSize grows and XMinLength
            ' moves left by half the growth to keep the exchanger centred. Example: yDir 900,
            ' XSize 1000, fScale 1 gives 0.9, so XSize becomes 1200, yRatio 0.75 and XMinLength
            ' moves 100 left. The Else clears yExtra, so it survives only in this branch.
            If .DrawingFlags.Mechanical And yDir / (fScale * XSize) > 0.75 Then
                CylinderLength = XSize
                XSize = yDir / (fScale * 0.75)      ' View across no less than 3/4 of sheet
                yRatio = yDir / XSize               ' whether exchanger or endviews only
                If XSize > CylinderLength Then XMinLength = XMinLength - 0.5 * (XSize - CylinderLength)
            Else
                yExtra = 0 ' No changes to y if horizontal
            End If
            ' End views only halve fScale after yRatio has been fixed, so the ratio is not
            ' affected.
            If .DrawingFlags.DrawEndViewsOnly Then fScale = 0.5 * fScale

            ' left,right,top bottom are for ScaleD = 1.
            If .DrawingFlags.DrawExchangerOnly Or .DrawingFlags.DrawEndViewsOnly Then
                ' determine ymin based on width of endviews -
                ' View is only of exchanger, no mapping of endviews necessary
                If yRatio < 0.67 Then
                    ' The layouts form four groups: exchanger or end views only, or neither, each
                    ' with yRatio under 0.67 or not. The taller groups add 10 fBorder of margin on
                    ' every side. A non-horizontal exchanger drawn vertically lays its length
                    ' along y.
                    If Not m_DataSource.Exchanger.Horizontal And .DrawingFlags.DrawVertical Then
                        stTop = 10 * fBorder : sLeft = XMinLength - fBorder - 2.2 * fFact * XSize
                        sRight = sLeft + 1.1 * XSize + 2 * fBorder + fFact * 1.1 * XSize
                        sBottom = stTop - 1.1 * XSize - 9 * fBorder
                        ' With the front head not at the top, sBottom is set above stTop, which
                        ' flips the window vertically.
                        If Not m_DataSource.FrontHeadAtTop Then
                            sBottom = 10 * fBorder + 0.1 * XSize : stTop = sBottom - 1.1 * XSize - 9 * fBorder
                        End If
                    Else
                        stTop = 0.5 * (XSize * fScale - yExtra) + yExtra + fBorder
                        ' With the inlet on the right, sRight gets the lower value and sLeft the
                        ' higher one, flipping the x axis. Example: XMinLength -100, XSize 1000,
                        ' fBorder 10 gives -110..910 with the inlet on the left, and sLeft 910,
                        ' sRight -110 otherwise.
                        If .DrawingFlags.DrawInletOnLeft Then sLeft = XMinLength - fBorder : sRight = sLeft + XSize + 2 * fBorder Else sRight = XMinLength - fBorder : sLeft = sRight + XSize + 2 * fBorder
                        sBottom = -0.5 * (XSize * fScale - yExtra) - fBorder
                    End If
                Else
                    If Not m_DataSource.Exchanger.Horizontal And .DrawingFlags.DrawVertical Then
                        stTop = 10 * fBorder : sLeft = XMinLength - 10 * fBorder - fBorder - 2.2 * fFact * XSize
                        sRight = sLeft + 1.1 * XSize + 20 * fBorder + 2 * fBorder + fFact * XSize
                        sBottom = stTop - 1.1 * XSize - 20 * fBorder - 9 * fBorder
                        If Not m_DataSource.FrontHeadAtTop Then
                            sBottom = 10 * fBorder + 0.1 * XSize : stTop = sBottom - 1.1 * XSize - 20 * fBorder - 9 * fBorder
                        End If
                    Else
                        stTop = 0.5 * (XSize * fScale - yExtra) + yExtra + fBorder + 10 * fBorder
                        If .DrawingFlags.DrawInletOnLeft Then sLeft = XMinLength - 10 * fBorder - fBorder : sRight = sLeft + XSize + 20 * fBorder + 2 * fBorder Else sRight = XMinLength - 10 * fBorder - fBorder : sLeft = sRight + XSize + 20 * fBorder + 2 * fBorder
                        sBottom = -0.5 * (XSize * fScale - yExtra) - fBorder - 10 * fBorder
                    End If
                End If
            ElseIf yRatio < 0.67 Then ' Draw head terminology
                If Not m_DataSource.Exchanger.Horizontal And .DrawingFlags.DrawVertical Then
                    stTop = 10 * fBorder : sLeft = XMinLength - fBorder - 2.75 * fFact * XSize
                    sRight = sLeft + 1.4 * XSize + 2 * fBorder + fFact * 1.4 * XSize
                    sBottom = stTop - 1.4 * XSize - 9 * fBorder
                    If Not m_DataSource.FrontHeadAtTop Then sBottom = 10 * fBorder + 0.4 * XSize : stTop = sBottom - 1.4 * XSize - 9 * fBorder
                Else
                    ' The window is XSize + 2 fBorder tall from half yDir above the axis. The
                    ' extra fFact XSize width is split 0.97 and 0.03 between the two ends, the
                    ' side depending on DrawInletOnLeft.
                    stTop = 0.5 * yDir + fBorder
                    If .DrawingFlags.DrawInletOnLeft Then
                        sLeft = XMinLength - fBorder - 0.97 * fFact * XSize
                        sRight = sLeft + XSize + 2 * fBorder + fFact * XSize
                    Else
                        sRight = XMinLength - fBorder - 0.03 * fFact * XSize
                        sLeft = sRight + XSize + 2 * fBorder + fFact * XSize
                    End If
                    sBottom = stTop - XSize - 2 * fBorder
                End If
            Else
                If Not m_DataSource.Exchanger.Horizontal And .DrawingFlags.DrawVertical Then
                    stTop = 10 * fBorder
                    sLeft = XMinLength - 10 * fBorder - fBorder - 2.75 * fFact * XSize
                    sRight = sLeft + 1.4 * XSize + 20 * fBorder + 2 * fBorder + fFact * XSize
                    sBottom = stTop - 1.4 * XSize - 20 * fBorder - 9 * fBorder
                    If Not m_DataSource.FrontHeadAtTop Then
                        sBottom = 10 * fBorder + 0.4 * XSize : stTop = sBottom - 1.4 * XSize -
                                                                    20 * fBorder - 9 * fBorder
                    End If
                Else
                    stTop = 0.5 * yDir + fBorder
                    If .DrawingFlags.DrawInletOnLeft Then
                        sLeft = XMinLength - 10 * fBorder - fBorder - 0.97 * fFact * XSize
                        sRight = sLeft + XSize + 20 * fBorder + 2 * fBorder + fFact * XSize
                    Else
                        sRight = XMinLength - 10 * fBorder - fBorder - 0.03 * fFact * XSize
                        sLeft = sRight + XSize + 20 * fBorder + 2 * fBorder + fFact * XSize
                    End If
                    sBottom = stTop - XSize - 20 * fBorder - 2 * fBorder
                End If
            End If
            ' ScaleD then scales all four extents, so halving it keeps a wide non-DXF window
            ' within the 32767 limit.
            If Not .DXF And Math.Abs(sRight - sLeft) > 32767 Then .ScaleD = 0.5 Else .ScaleD = 1 ' too large for integer 

            Left = sLeft * .ScaleD : Bottom = sBottom * .ScaleD : Right = sRight * .ScaleD : Top = stTop * .ScaleD

            Call .Drawing.Define_Mapping(Left, Bottom, Right, Top)
            .xAdd = 0 : .yAdd = 0
        End With
    End Sub
    ''' <summary>
    ''' Draws a closed rectangular frame on the title box layer when the DrawBorder flag is set. The
    ''' corners mirror the window choices in DoMapping, usually one fBorder inside them. It reads
    ''' the shared XSize and fills the shared X and Y arrays.
    ''' </summary>
    Private Sub DrawBorder(ByRef yRatio As Single, ByRef XMin As Single, ByRef fScale As Single, ByRef yExtra As Single, ByRef Square As Boolean, ByRef fFact As Single, ByRef yDir As Single, ByRef m_DataSource As SPDataset, ByRef fBorder As Single)

        With Details

            If .DrawingFlags.DrawBorder Then
                If .DrawingFlags.DrawExchangerOnly Or .DrawingFlags.DrawEndViewsOnly Then
                    ' Just drawing exchanger, no endviews
                    If yRatio < 0.67 Or .DXF Then
                        If Not m_DataSource.Exchanger.Horizontal And .DrawingFlags.DrawVertical Then
                            X(0) = XMin - 2.2 * fFact * XSize : X(1) = X(0) + 1.1 * XSize + 1.1 * fFact * XSize
                            If Not m_DataSource.Exchanger.FrontHeadAtTop Then
                                Y(0) = 9 * fBorder + 0.1 * XSize
                            Else
                                Y(0) = 9 * fBorder
                            End If
                        Else
                            ' Example: horizontal, fScale 1, yExtra 0, XSize 1000 frames
                            ' XMin..XMin + 1000 from 500 down to -500, one fBorder inside
                            ' DoMapping's window.
                            X(0) = XMin : Y(0) = 0.5 * (XSize * fScale - yExtra) + yExtra : X(1) = XMin + XSize
                        End If
                    Else
                        If Not m_DataSource.Exchanger.Horizontal And .DrawingFlags.DrawVertical Then
                            X(0) = XMin - 2.2 * fFact * XSize : X(1) = X(0) + 1.1 * XSize + 1.1 * fFact * XSize
                            If Not m_DataSource.Exchanger.FrontHeadAtTop Then
                                Y(0) = 9 * fBorder + 0.1 * XSize
                            Else
                                Y(0) = 9 * fBorder
                            End If
                        Else
                            ' The wider layout adds XSize/10 on each side in x and fScale XSize/10
                            ' above and below.
                            X(0) = XMin - XSize / 10 : Y(0) = 0.5 * (XSize * fScale - yExtra) + yExtra + fScale * XSize / 10
                            X(1) = XMin + XSize + XSize / 10
                        End If
                    End If
                Else
                    If yRatio < 0.67 Or .DXF Then
                        If Not m_DataSource.Exchanger.Horizontal And .DrawingFlags.DrawVertical Then
                            X(0) = XMin - 2.75 * fFact * XSize : X(1) = X(0) + 1.4 * XSize + 1.4 * fFact * XSize
                            If Not m_DataSource.Exchanger.FrontHeadAtTop Then
                                Y(0) = 9 * fBorder + 0.4 * XSize
                            Else
                                Y(0) = 9 * fBorder
                            End If
                        Else
                            ' Square, or the inlet on the right, puts the small 0.03 share of
                            ' fFact XSize on the left; with Square, fFact is 0 so the term
                            ' vanishes.
                            If Square Or Not .DrawingFlags.DrawInletOnLeft Then
                                X(0) = XMin - 0.03 * fFact * XSize
                            Else
                                X(0) = XMin - 0.97 * fFact * XSize
                            End If
                            Y(0) = 0.5 * yDir : If Square Or .DrawingFlags.DrawInletOnLeft Then X(1) = XMin + XSize + 0.03 * fFact * XSize Else X(1) = XMin + XSize + 0.97 * fFact * XSize
                        End If
                    Else
                        If Not m_DataSource.Exchanger.Horizontal And .DrawingFlags.DrawVertical Then
                            X(0) = XMin - 2.75 * fFact * XSize : X(1) = X(0) + 1.4 * XSize + 1.4 * fFact * XSize
                            If Not m_DataSource.Exchanger.FrontHeadAtTop Then
                                Y(0) = 9 * fBorder + 0.4 * XSize
                            Else
                                Y(0) = 9 * fBorder
                            End If
                        Else
                            If Square Or Not .DrawingFlags.DrawInletOnLeft Then
                                X(0) = XMin - XSize / 10 - 0.03 * fFact * XSize
                            Else
                                X(0) = XMin - XSize / 10 - 0.97 * fFact * XSize
                            End If
                            Y(0) = 0.5 * yDir : If Square Or .DrawingFlags.DrawInletOnLeft Then X(1) = XMin + XSize + XSize / 10 + 0.03 * fFact * XSize Else X(1) = XMin + XSize + XSize / 10 + 0.97 * fFact * XSize
                        End If
                    End If
                End If
                ' The top edge is horizontal and the right edge vertical, so only Y(2) remains to
                ' choose.
                Y(1) = Y(0) : X(2) = X(1)
                If .DrawingFlags.DrawExchangerOnly Or .DrawingFlags.DrawEndViewsOnly Then
                    ' Just drawing exchanger, no endviews
                    If yRatio < 0.67 Or .DXF Then
                        If Not m_DataSource.Exchanger.Horizontal Then
                            ' A non-horizontal exchanger not drawn vertically gets a frame XSize *
                            ' fScale tall.
                            If .DrawingFlags.DrawVertical Then Y(2) = Y(1) - 1.1 * XSize - 7 * fBorder Else Y(2) = Y(1) - XSize * fScale
                        Else
                            Y(2) = -0.5 * (XSize * fScale - yExtra)
                        End If
                    Else
                        If Not m_DataSource.Exchanger.Horizontal Then
                            If .DrawingFlags.DrawVertical Then Y(2) = Y(1) - 1.1 * XSize - XSize / 5 - 7 * fBorder Else Y(2) = Y(1) - XSize
                        Else
                            Y(2) = -0.5 * (XSize * fScale - yExtra) - fScale * XSize / 10
                        End If
                    End If
                Else
                    If yRatio < 0.67 Or .DXF Then
                        If Not m_DataSource.Exchanger.Horizontal Then
                            If .DrawingFlags.DrawVertical Then Y(2) = Y(1) - 1.4 * XSize - 7 * fBorder Else Y(2) = Y(1) - XSize
                        Else
                            Y(2) = Y(1) - XSize
                        End If
                    Else
                        If Not m_DataSource.Exchanger.Horizontal Then
                            If .DrawingFlags.DrawVertical Then Y(2) = Y(1) - 1.4 * XSize - XSize / 5 - 7 * fBorder Else Y(2) = Y(1) - XSize
                        Else
                            Y(2) = Y(1) - XSize - XSize / 5
                        End If
                    End If
                End If
                ' Five points, the last equal to the first, close the rectangle. The layer is
                ' switched to the title box only for this polyline and then set to the physical
                ' unit layer.
                X(3) = X(0) : Y(3) = Y(2) : X(4) = X(3) : Y(4) = Y(0) : .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfTitleBox) : Call DrawPolyLine(5, X, Y) : .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfPhysicalUnit)
            End If
        End With
    End Sub


#End Region
End Module
