Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports LorreVio.STDrawings
Imports BelneLia.EDR.Resources.LanguageHandler

Imports VB = Microsoft.VisualBasic
Partial Module BLDrawRoutines

#Region "Private Member Variables"

#End Region


#Region "Methods - Private"


    ''' <summary>
    ''' The ByRef parameters sLeft, sRight, stTop and sBottom hide the module fields of the same
    ''' names, so this routine writes only to the caller's variables.
    ''' </summary>
    Private Sub ElevationMapping(ByRef xDir As Single, ByRef Exch As SPExchanger, ByRef Num As Short,
                                 ByRef TubeSheetDiam As Single,
                                 ByRef BafflePitch As Single, ByRef NumberOfBaffles As Short,
                                 ByRef BaffleThickness As Single, ByRef BaffleDiameter As Single,
                                 ByRef InletPitch As Single, ByRef OutletPitch As Single,
                                 ByRef InletTubeSheetThickness As Single, ByRef OutletTubeSheetThickness As Single,
                                 ByRef TubeSheetDiameterIn As Single,
                                 ByRef TubeSheetDiameterOut As Single, ByRef InletEndSpace As Single,
                                 ByRef iCompleteExchanger As Boolean, ByRef InletLeft As Boolean, ByRef fFact As Single,
                                 ByRef Square As Short,
                                 ByRef sLeft As Single, ByRef sRight As Single,
                                 ByRef stTop As Single, ByRef sBottom As Single, ByRef sSize() As Single,
                                 ByRef ShellDiameter As Single)

        Dim i As Single, Ang As Single, test As Single, test2 As Single

        ' Ang is the largest scaled ratio allowed before baffles are thinned: 8 when Square is
        ' non-zero, 11.5 otherwise.
        If Square Then
            Ang = 8
        Else
            Ang = 11.5
        End If

        'length of exchanger
        'baffle spacing times number of spaces + baffle thicknesses +
        'crossing tubesheets + 0.5*shell diameter(rear head)
        Num = NumberOfBaffles
        TubeSheetDiam = TubeSheetDiameterIn

        ' The larger tubesheet diameter, raised to at least the shell diameter, sets the height
        ' used for all scaling below.
        If TubeSheetDiameterOut > TubeSheetDiameterIn Then TubeSheetDiam = TubeSheetDiameterOut

        If TubeSheetDiam > 0.0001 Then
            test = TubeSheetDiam

            If test < ShellDiameter Then test = ShellDiameter
        Else
            test = ShellDiameter
        End If

        Dim baffPitch As Single = BafflePitch
        ' When both diameters are 0.0001 or less the length is never computed and xDir keeps the
        ' value passed in.
        If test > 0.0001 Then
            Dim check As Boolean
TestLength:
            xDir = InletTubeSheetThickness + OutletTubeSheetThickness + InletPitch + OutletPitch
            xDir = xDir + ((Num - 1) * baffPitch + BaffleThickness)

            If Exch.RearType = "U" Then xDir = xDir + 0.5 * test
            If Exch.ShellType = "H" Then xDir = xDir - baffPitch + (2 * InletEndSpace)

            i = 0.9 * xDir / test   'looks like a nice ratio
            ' DXF output, complete-exchanger drawings and H, X and K shells always keep every
            ' baffle.
            check = details.DXF Or iCompleteExchanger Or Exch.ShellType = "H" Or Exch.ShellType = "X" Or Exch.ShellType = "K"
            If Not (check) Then

                ' The shown baffle count is halved until the scaled length-to-diameter ratio is no
                ' more than Ang or three or fewer baffles remain. Each pass recomputes xDir with
                ' the new Num.
                If i > Ang And Num > 3 Then
                    ' Num is a Short, so the assignment rounds (Num + 1) / 2 half to even, and the
                    ' next line restores the parity of NumberOfBaffles. Example: 7 gives 4, which
                    ' is raised to 5; 8 gives 4.5, which rounds to 4 and keeps its parity.
                    Num = (Num + 1) / 2
                    If NumberOfBaffles Mod 2 <> Num Mod 2 Then Num += 1
                    GoTo TestLength

                End If
            End If
        End If



        'bottom of the
        'screen mapping values
        If details.DrawingFlags.DrawExchangerOnly Then
            'position exchanger on screen according to inlet and length same as xDir
            If details.DrawingFlags.DrawInletOnLeft Then
                ' Margins of xDir/15 at each end; the vertical span is xDir*(1+2/15-fFact),
                ' centred on half the diameter.
                sLeft = -xDir / 15
                sBottom = 0.5 * test - xDir / 15 - 0.5 * xDir + 0.5 * fFact * xDir
                sRight = xDir + xDir / 15
                stTop = 0.5 * test + xDir / 15 + 0.5 * xDir - 0.5 * fFact * xDir
            Else
                ' With the inlet on the right sLeft exceeds sRight, which mirrors the mapping
                ' horizontally.
                sLeft = xDir + xDir / 15
                sBottom = 0.5 * test - xDir / 15 - 0.5 * xDir + 0.5 * fFact * xDir
                sRight = -xDir / 15
                stTop = 0.5 * test + xDir / 15 + 0.5 * xDir - 0.5 * fFact * xDir
            End If
        Else
            If InletLeft Then
                stTop = 1.7 * test
                sBottom = stTop - 17 * test / 3.5
                ' A negative test2 means the width that follows from the height,
                ' 17*test*(1+fFact)/3.5, already fits the length. Example: test 350, fFact 0 and
                ' xDir 1200 give a height of 1700, test2 of -500 and margins of 250 on each side.
                test2 = xDir - 17 * test * (1 + fFact) / 3.5

                'adjust for large length:diameter if necessary
                If test2 > 0 Then
                    ' The height is rebuilt from the length, so the window is 1.1*xDir wide and
                    ' 1.1*xDir/(1+fFact) tall, keeping the width-to-height ratio 1+fFact of the
                    ' other branch.
                    i = 1.1 * 3.5 * xDir / (17 * (1 + fFact))
                    stTop = 1.7 * test
                    sBottom = stTop - 17 * i / 3.5
                    sLeft = -0.09 * xDir
                    sRight = 1.01 * xDir
                Else
                    sLeft = -0.5 * System.Math.Abs(test2)
                    sRight = 0.5 * System.Math.Abs(test2) + xDir
                End If
            Else
                stTop = 1.7 * test
                sBottom = stTop - 17 * test / 3.5
                test2 = xDir - 17 * test * (1 + fFact) / 3.5

                'adjust for large length:diameter if necessary
                If test2 > 0 Then
                    i = 1.1 * 3.5 * xDir / (17 * (1 + fFact))
                    stTop = 1.7 * test
                    sBottom = stTop - 17 * i / 3.5
                    sRight = -0.09 * xDir
                    sLeft = 1.01 * xDir
                Else
                    sRight = -0.5 * System.Math.Abs(test2)
                    sLeft = 0.5 * System.Math.Abs(test2) + xDir
                End If
            End If
        End If

        details.Drawing.Define_Mapping(sLeft, sBottom, sRight, stTop)

        sSize(1) = sLeft
        sSize(2) = stTop
        ' Abs keeps width and height positive when the mapping is mirrored; element 0 is not set
        ' here.
        sSize(4) = System.Math.Abs(stTop - sBottom)
        sSize(3) = System.Math.Abs(sRight - sLeft)

    End Sub  'ElevationMapping


    '************************************************************************************************
    'PURPOSE:  Draw the intermediate support plate
    'CALLED BY : Module DrawDetails - Subroutine DrawShellSideView
    'Refered from Module DrawDetails - function  BaffleView
    Private Sub IntermediateSupportPlate(ByRef xAdd As Single, ByRef Title As String,
                                         ByRef BaffleType As Short, ByRef BaffleCut As Single,
                                         ByRef BaffleToShellClearance As Single,
                                         ByRef Orientation As eBaffleOrienatation, ByRef BaffleThickness As Single,
                                         ByRef BaffleDiameter As Single, ByRef InletLeft As Boolean, ByRef TubePitch As Single,
                                         ByRef TubeLayout As Short, ByRef TubeHoleDiameter As Single,
                                         ByRef NumberOfTubes As Short, ByRef TubeXPosition As Single,
                                         ByRef TubeYPosition As Single, ByRef NumberOfTierods As Short,
                                         ByRef colTierods As List(Of SPTieRod),
                                         ByRef colBundleRunners As List(Of SPBundleRunner),
                                         ByRef colSealingStrips As List(Of SPSealingStrip),
                                         ByRef TieRodD As Single, ByRef LastSection As Short,
                                         ByRef Square As Short, ByRef ShellD As Single)

        Dim Xtie(2) As Single
        Dim Ytie(2) As Single
        Dim CenterChord As Single
        Dim ShellBaffleGap As Single
        Dim K As Single
        Dim TierodSpacing As Single


        ShellBaffleGap = BaffleToShellClearance
        ' All plate geometry goes on the support-plate layer until the switch to the dimension
        ' layer, and anything drawn after that switch lands there.
        details.Drawing.DXFLayer = details(eDXFLayer.dxfSupportPlate)

        ' Here the cut lines are vertical at x = ±CenterChord. BaffRadius is the module field, not
        ' BaffleDiameter, so it must be set before this call; a CenterChord larger than it makes
        ' the square root NaN.
        If Orientation = eBaffleOrienatation.bParallel Then
            If BaffleType = 1 Then
                'single the segmental cut edge can be thought to hava a center chord to center chord distance from vertical center of
                '((100-D)*Unit shell diameter/100-Baff bypass+clearance/2) from center
                CenterChord = (100 - BaffleCut) * ShellD / 100 - BaffRadius - ShellBaffleGap / 2
            Else
                'double the segmental cut edge can be thought to have a center to center chord distance of
                CenterChord = (100 - BaffleCut) * ShellD / 100 - BaffRadius - ShellBaffleGap / 2
            End If

            'clearance between baffle and shell
            'calculate the sides from the cut distance. Sides can be found by the Pythagoras theorem
            TierodSpacing = Math.Sqrt(BaffRadius * BaffRadius - CenterChord * CenterChord)
            'degrees tiered back from the crossing of the divider plates
            K = Math.Atan(TierodSpacing / CenterChord) * 45 / Math.Atan(1)
            'bearing to the hub of the TieRod degrees form the center of the circle
            details.Drawing.DrawArc(0, BaffRadius, K, 180 - K, xAdd, 0, False)
            details.Drawing.DrawArc(0, BaffRadius, 180 + K, 360 - K, xAdd, 0, False)

            'Dim the distance from the hub to edge of the arc is the length of the hub
            details.Drawing.DrawArc(1, BaffRadius, 180 - K, 180 + K, xAdd, 0, False)
            ' The kind 1 arcs cover the cut-away segments around 180 and 0 degrees; their end
            ' angles must match the kind 0 arcs so the outline closes.
            details.Drawing.DrawArc(1, BaffRadius, 360 - K, K, xAdd, 0, False)

            ' Example: ShellD 1000, BaffRadius 500, cut 25 and gap 10 give CenterChord 750-500-5 =
            ' 245, a half chord of about 435.9 and K of about 60.7 degrees.
            details.Drawing.DrawLine(((-1) * CenterChord + xAdd), (-1 * TierodSpacing), ((-1) * CenterChord + xAdd), (1 * TierodSpacing))
            details.Drawing.DrawLine(CenterChord + xAdd, -1 * TierodSpacing, CenterChord + xAdd, 1 * TierodSpacing)
            'added to draw Tierod plate
            DrawTieRodHoles(colTierods, BaffRadius, xAdd, TieRodD, LastSection, -BaffRadius, Orientation, 0, 0, (-1) * CenterChord, CenterChord)
            AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, TieRodD, LastSection, -BaffRadius, Orientation, 0, 0,
                                (-1) * CenterChord, CenterChord)
            ''Draw bundle Runners
            DrawBundleRunners(colBundleRunners, xAdd)

            'Draw Sealing Strips
            DrawSealingStrips(colSealingStrips, xAdd)
            'Draw Tube Holes
            DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, 0.1 * BaffRadius, 0.25 * BaffRadius, LastSection, NumberOfTubes)

            ' The marker size of 10*sin(45°), about 7.07 drawing units, is fixed and does not
            ' scale with BaffRadius. The triangle's base lies on the top of the circle and its
            ' apex points inward.
            Xtie(0) = xAdd + 10 * Math.Sin(45 * 3.14159265358979 / 180)
            Ytie(0) = BaffRadius
            Xtie(1) = xAdd
            Ytie(1) = BaffRadius - 10 * Math.Sin(45 * 3.14159265358979 / 180)
            Xtie(2) = xAdd - 10 * Math.Sin(45 * 3.14159265358979 / 180)
            Ytie(2) = Ytie(0)

            If details.DXF Then details.Drawing.ObjectSelect(21)
            details.Drawing.DrawPolygon(3, Xtie, Ytie)

            ' In DXF the two sloped sides are also written as separate lines.
            If details.DXF Then
                details.Drawing.ObjectSelect(10)
                details.Drawing.DrawLine(Xtie(0), Ytie(0), Xtie(1), Ytie(1))
                details.Drawing.DrawLine(Xtie(1), Ytie(1), Xtie(2), Ytie(2))
            End If
            ' The same marker, mirrored to the bottom of the plate.
            Xtie(0) = xAdd + 10 * Math.Sin(45 * 3.14159265358979 / 180)
            Ytie(0) = -BaffRadius
            Xtie(1) = xAdd
            Ytie(1) = -BaffRadius + 10 * Math.Sin(45 * 3.14159265358979 / 180)
            Xtie(2) = xAdd - 10 * Math.Sin(45 * 3.14159265358979 / 180)
            Ytie(2) = Ytie(0)

            If details.DXF Then details.Drawing.ObjectSelect(21)
            details.Drawing.DrawPolygon(3, Xtie, Ytie)
            If details.DXF Then
                details.Drawing.ObjectSelect(10)
            Else
                ' Outside DXF the bases of both markers are overdrawn with the white pen, using
                ' ±Ytie(0) to reach top and bottom, and then the normal pen is restored.
                details.Drawing.ObjectSelect(details.Pens.WhitePen)
                details.Drawing.DrawLine(1 * Xtie(0), -1 * Ytie(0), 1 * Xtie(2), -1 * Ytie(0))
                details.Drawing.DrawLine(1 * Xtie(0), 1 * Ytie(0), 1 * Xtie(2), 1 * Ytie(0))
                details.Drawing.ObjectSelect(details.Pens.NewPen)
            End If

            'add dimension
            details.Drawing.DXFLayer = details(eDXFLayer.dxfDimensions)

            If details.DrawingFlags.DrawDimensions Then
                details.Drawing.DrawLine((-1.25 * BaffRadius), -1 * BaffRadius, (1 * xAdd), -1 * BaffRadius)
                details.Drawing.DrawLine((-1.25 * BaffRadius), 1 * BaffRadius, (1 * xAdd), 1 * BaffRadius)
                details.Drawing.WriteTextAlign(6, 8, xAdd, (-1.5 * BaffRadius), xAdd, (-1.5 * BaffRadius), Title)
                WriteAValue1(BaffleThickness, " Thick", xAdd, (-1.75 * BaffRadius), False, False,
                             6, 8, 0, "", 0, True)
                ' The centre lines are dashed: a long stroke, a gap, a short dash at the centre, a
                ' gap and a long stroke, reaching 1.1 times the radius.
                details.Drawing.DrawLine((xAdd - 1.1 * BaffRadius), 0, (xAdd - 0.1 * BaffRadius), 0)
                details.Drawing.DrawLine((xAdd - 0.05 * BaffRadius), 0, (xAdd + 0.05 * BaffRadius), 0)
                details.Drawing.DrawLine((xAdd + 0.1 * BaffRadius), 0, (xAdd + 1.1 * BaffRadius), 0)

                details.Drawing.DrawLine((1 * xAdd), (-1.1 * BaffRadius), (1 * xAdd), (-0.1 * BaffRadius))
                details.Drawing.DrawLine((1 * xAdd), (-0.05 * BaffRadius), (1 * xAdd), (0.05 * BaffRadius))
                details.Drawing.DrawLine((1 * xAdd), (0.1 * BaffRadius), (1 * xAdd), (1.1 * BaffRadius))
            End If
        Else
            'this is a single vertical segmental baffle

            'For vertical segmental cut baffles
            '------------------------X
            'Xt    Xt               X
            '------------------------X

            '	 NOTE take the bottom of the tube sheet as a level of zero and calculate the height
            '	of the center chord on the baffle plate from the bottom of the shell from that point.
            '	The shell side clearance is one half of this distance vertially from the bottom of the shell,
            '    so the baffle is one half of this from the vert. centerline.  To do this:
            'Take the bottom of the shell to be zero and add the radius to the BaffleCut
            '	to find the final vertial distance required to the center chord from the bottom of the shell.

            'the the center chord ((BC'*Xss/100)+Rs ) and divided by to find height
            'of the center chord from the level of the tube sheet.-Cd/2 gives the height
            'of the center chord from the vertial center of the shell.
            CenterChord = BaffleCut * ShellD / 100
            ' Here the cut lines are horizontal at y = ±CenterChord. With BaffRadius 500, ShellD
            ' 1000, cut 25 and gap 10 this is 500-250-5 = 245.
            CenterChord = BaffRadius - CenterChord - ShellBaffleGap / 2

            'adjust for the clearance between the baffle and the shell
            'calculate the sides of the cut from the center cut distance. Sides are found by the pythoagorus theorem
            TierodSpacing = Math.Sqrt(BaffRadius * BaffRadius - (CenterChord * CenterChord))

            'degrees tiered back from the crossing of the divider plates
            K = Math.Atan(CenterChord / TierodSpacing) * 45 / Math.Atan(1)

            'drawing of the plates
            details.Drawing.DrawArc(0, BaffRadius, -K, K, xAdd, 0, False)
            ' K is measured from the horizontal here, so the kind 0 arcs are the sides around 0
            ' and 180 degrees and the kind 1 arcs are the cut segments at top and bottom. With the
            ' numbers above, K is about 29.3 degrees.
            details.Drawing.DrawArc(0, BaffRadius, 180 - K, 180 + K, xAdd, 0, False)

            'Dim the distance from the hub to edge of the arc is the length of the hub
            details.Drawing.DrawArc(1, BaffRadius, K, 180 - K, xAdd, 0, False)
            details.Drawing.DrawArc(1, BaffRadius, 180 + K, 360 - K, xAdd, 0, False)
            details.Drawing.DrawLine((-TierodSpacing + xAdd), -CenterChord, (TierodSpacing + xAdd), -CenterChord)
            details.Drawing.DrawLine((-TierodSpacing + xAdd), CenterChord, (TierodSpacing + xAdd), CenterChord)

            'Draw the tie rod holes in the baffle
            DrawTieRodHoles(colTierods, BaffRadius, xAdd, TieRodD, LastSection, -CenterChord, Orientation, 0, 0, -CenterChord, CenterChord)
            AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, TieRodD, LastSection, -CenterChord, Orientation, 0, 0,
                                (-1) * CenterChord, CenterChord)
            ''Draw bundle Runners
            DrawBundleRunners(colBundleRunners, xAdd)

            'Draw Sealing Strips
            DrawSealingStrips(colSealingStrips, xAdd)

            'Draw Tube Holes
            DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, 0.25 * BaffRadius, 0.1 * BaffRadius, LastSection, NumberOfTubes)

            'add dimension
            details.Drawing.DXFLayer = details(eDXFLayer.dxfDimensions)

            If details.DrawingFlags.DrawDimensions Then

                ' The dimension spans the 2*CenterChord gap between the two cut lines; the next
                ' two lines extend the cuts out to it.
                DrawVertDimension((xAdd + 1.25 * BaffRadius), -CenterChord, CenterChord, 2 * CenterChord, 8, -1)

                details.Drawing.DrawLine((xAdd + 1.35 * BaffRadius), (1 * CenterChord), (1 * xAdd), (1 * CenterChord))
                details.Drawing.DrawLine((xAdd + 1.35 * BaffRadius), (-1 * CenterChord), (1 * xAdd), (-1 * CenterChord))

                details.Drawing.WriteTextAlign(6, 8, xAdd, (-1.5 * BaffRadius), xAdd, (-1.5 * BaffRadius), Title)

                WriteAValue1(BaffleThickness, " Thick", xAdd, (-1.75 * BaffRadius), False, False, 6, 8, 0, "",
                             0, True)
                details.Drawing.DrawLine((xAdd - 1.1 * BaffRadius), 0, (xAdd - 0.1 * BaffRadius), 0)
                details.Drawing.DrawLine((xAdd - 0.05 * BaffRadius), 0, (xAdd + 0.05 * BaffRadius), 0)
                details.Drawing.DrawLine((xAdd + 0.1 * BaffRadius), 0, (xAdd + 1.1 * BaffRadius), 0)

                details.Drawing.DrawLine((1 * xAdd), (-1.1 * BaffRadius), (1 * xAdd), (-0.1 * BaffRadius))
                details.Drawing.DrawLine((1 * xAdd), (-0.05 * BaffRadius), (1 * xAdd), (0.05 * BaffRadius))
                details.Drawing.DrawLine((1 * xAdd), (0.1 * BaffRadius), (1 * xAdd), (1.1 * BaffRadius))
            End If
        End If
    End Sub 'IntermediateSupportPlate

#End Region

End Module
