' Draws the end view of a double-segmental baffle onto the shared Details drawing. It draws the
' piece cut by DoubleSegmentalBaffleCut when First is nonzero, and otherwise the piece cut by
' BaffleCut less half the shell clearance. The cut lines are vertical for the parallel orientation
' and horizontal otherwise. Each of the four cases derives a cut offset from the centre and its
' half-chord, turns them into an arc angle, and draws the piece's outline arcs on a baffle layer.
' It then calls the tie-rod, runner and strip helpers, blanks the removed region in white and
' annotates tie-rod and tube holes. Pen and layer choices on Details persist from call to call, so
' each branch sets the layer before each group and reselects NewPen after white fills.
Option Strict Off
Option Explicit On

Imports ATVTubeLayoutDataEditor.Utils
Imports ATVTubeLayoutDataEditor.mGlobal
Imports ATVDrawUtils.DrawUtils
Imports ATVDB2Exchanger.mExchangerDatabase
Imports ATVDrawUtils


Partial Module BLDrawRoutines

#Region "DoubleSeg"

    ''' <summary>
    ''' Every argument is ByRef but none is assigned. The radius used throughout is BaffRadius,
    ''' which is not a parameter, while BaffleDiameter only supplies the overall-height dimension
    ''' value. xAdd shifts most, but not all, of the geometry horizontally.
    ''' </summary>
    Private Sub DoubleSegBaffles(ByRef First As Short, ByRef xAdd As Single, ByRef Title As String, ByRef TubePitch As Single, ByRef TubeLayout As Short, ByRef BaffleCut As Single, ByRef DoubleSegmentalBaffleCut As Single, ByRef BaffleToShellClearance As Single, ByRef Orientation As mEnums.eBaffleOrienatation, ByRef BaffleThickness As Single, ByRef BaffleDiameter As Single, ByRef TubeHoleDiameter As Single, ByRef NumberOfTubes As Short, ByRef TubeXPosition As Single, ByRef TubeYPosition As Single, ByRef NumberOfTierods As Short, ByRef colTierods As List(Of SPTieRod), ByRef colBundleRunners As List(Of SPBundleRunner), ByRef colSealingStrips As List(Of SPSealingStrip), ByRef TieRodD As Single, ByRef InletLeft As Boolean, ByRef LastSection As Short, ByRef Square As Short, ByRef ShellD As Single)
        ' Scratch corner arrays reused by every white fill; the notch triangles use only the first
        ' three entries, with a count of 3 in I3.
        Dim x(3) As Single
        Dim y(3) As Single
        Dim a As Single
        Dim Yc As Single
        Dim xc As Single
        Dim I, I2, I3 As Short
        Dim BaffleClear As Single

        BaffleClear = BaffleToShellClearance

        ' Parallel places the cuts on vertical lines x = ±xc; the Else branch builds the same
        ' shapes rotated, with cuts on horizontal lines y = ±Yc.
        If Orientation = mEnums.eBaffleOrienatation.bParallel Then
            If First Then
                ' The double-segmental cut is a percentage of shell diameter, taken as the offset
                ' from the centre. For example, cut 30 on ShellD 1000 gives xc = 300.
                xc = DoubleSegmentalBaffleCut * ShellD / 100
                ' Yc is the half-chord where the line x = xc meets the baffle circle: with
                ' BaffRadius 500 and xc 300, Yc = 400. If xc exceeds BaffRadius, Sqrt returns NaN.
                Yc = System.Math.Sqrt(BaffRadius * BaffRadius - xc * xc)
                If xc > 0.0001 Then
                    ' 45 / Atan(1) equals 180/π, so a is the angle in degrees of the point (xc,
                    ' Yc) from the +x axis: atan(400/300) ≈ 53.13°. Arcs bounded by ±a and 180±a
                    ' therefore end exactly on the cut lines.
                    a = System.Math.Atan(Yc / xc) * 45 / System.Math.Atan(1)
                Else
                    ' A zero or near-zero cut puts the cut line through the centre, so the angle
                    ' is set straight to 90°.
                    a = 90
                End If
                ' The first piece goes on layer dxfBaffle1 and the other piece on dxfBaffle2,
                ' keeping the two pieces apart in DXF output.
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfBaffle1)
                ' These spans, 180−a to 180+a and 360−a to a, cover only the circle outside x =
                ' ±xc, so this piece is the pair of outer segments.
                Details.Drawing.DrawArc(0, BaffRadius, 180 - a, CSng(180 + a), xAdd, 0, False)
                Details.Drawing.DrawArc(0, BaffRadius, CSng(360 - a), a, xAdd, 0, False)

                DrawTieRodHoles(colTierods, BaffRadius, xAdd, 1 * TieRodD, LastSection, -BaffRadius, Orientation, -1, 0, -Yc, Yc)
                DrawBundleRunners(colBundleRunners, xAdd)
                DrawSealingStrips(colSealingStrips, xAdd)

                'white in the slot
                x(0) = xc
                ' Full-height rectangle from x = −xc to xc, the slot between the outer segments.
                ' It is filled white only on the screen path; the DXF path selects colour 21 and
                ' draws no fill.
                y(0) = BaffRadius
                x(1) = -xc
                y(1) = BaffRadius
                x(2) = -xc
                y(2) = -BaffRadius
                x(3) = xc
                y(3) = -BaffRadius
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21) ' white in this case
                Else
                    Details.Drawing.ObjectSelect(Details.Pens.WhitePen)
                    I = 4
                    Utils.DrawPolygon(I, x, y)
                    ' Restoring NewPen here keeps the tie-rod annotation and tube holes from being
                    ' drawn in white.
                    Details.Drawing.ObjectSelect(Details.Pens.NewPen)
                End If

                'Annotation Tierod holes
                AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, 1 * TieRodD, LastSection, -BaffRadius, Orientation, -1, 0, -Yc, Yc)
                ' Tube holes use fixed fractions of the radius (0.75R, 0.25R) offset by xAdd.
                ' After them come the top and bottom arcs of the removed middle, drawn with a
                ' first argument of 1, and the two cut lines at x = ±xc.
                DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, 0.75 * BaffRadius, 0.25 * BaffRadius, LastSection, NumberOfTubes)

                '2st segment right
                Details.Drawing.DrawArc(1, BaffRadius, CSng(180 + a), CSng(360 - a), xAdd, 0, False)
                '1st segment bottom
                Utils.DrawLine(CSng(-1 * xc), CSng(1 * Yc), CSng(-1 * xc), -1 * Yc)
                '2st segment left
                Details.Drawing.DrawArc(1, BaffRadius, a, CSng(180 - a), 0, 0, False)
                '1st segment top
                Utils.DrawLine(CSng(1 * xc), CSng(1 * Yc), CSng(1 * xc), -1 * Yc)

                'dimension lines
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                ' Everything under this flag is annotation only; the layer switch above happens
                ' even when the flag is off. The first dimension gives the width of one outer
                ' segment, BaffRadius − xc, which is 500 − 300 = 200 in the example, placed at
                ' 1.25R.
                If Details.DrawingFlags.DrawDimensions Then
                    'overall height
                    DrawDimension(-BaffRadius, -xc, 1.25 * BaffRadius, BaffRadius - xc, "", 0, 8, "", 0.0!, XSize)
                    'extension line from unsupported plates isolation plate
                    Utils.DrawLine(xAdd - 1 * BaffRadius, 1.3 * BaffRadius, -1 * BaffRadius, Yc + 0.125 * BaffRadius)
                    'extension line for height above
                    Utils.DrawLine(xAdd - 1 * xc, 1.3 * BaffRadius, -1 * xc, Yc + 0.05 * BaffRadius)

                    I = 6
                    I2 = 8

                    ' The alignment x is −R + (xc + R)/2, the midpoint of −R and xc: −500 + 400 =
                    ' −100 in the example. Both title and thickness text are placed at this x,
                    ' 0.5R and 0.75R below the baffle.
                    Utils.WriteTextAlign(I, I2, -BaffRadius + (xc + BaffRadius) / 2, -1.5 * BaffRadius, -BaffRadius + (xc + BaffRadius) / 2, -1.5 * BaffRadius, Title)

                    'unsupported plate thickness
                    Call WriteAValue1(BaffleThickness, " Thick", xAdd - BaffRadius + (xc + BaffRadius) / 2, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0.0!, True)

                    '1st segment top leader line
                    Utils.DrawLine(-1.1 * BaffRadius, 0, -0.1 * BaffRadius, 0)
                    ' With the dashes before and after, three horizontal and three vertical pieces
                    ' form a dashed centre cross, with gaps between ±0.05R and ±0.1R.
                    Utils.DrawLine(-0.05 * BaffRadius, 0, 0.05 * BaffRadius, 0)
                    Utils.DrawLine(0.1 * BaffRadius, 0, 1.1 * BaffRadius, 0)
                    Utils.DrawLine(0, -1.1 * BaffRadius, 0, -0.1 * BaffRadius)
                    Utils.DrawLine(0, -0.05 * BaffRadius, 0, 0.05 * BaffRadius)
                    Utils.DrawLine(0, 0.1 * BaffRadius, 0, 1.1 * BaffRadius)

                End If

            Else

                ' The second piece measures BaffleCut percent of shell diameter in from the shell
                ' edge, less half the baffle-to-shell clearance. For example, ShellD 1000,
                ' BaffleCut 20 and clearance 4 give 200 − 2 = 198.
                xc = BaffleCut * ShellD / 100 - BaffleClear / 2.0#
                ' Converted to an offset from the centre: with BaffRadius 500, xc = 500 − 198 =
                ' 302, so this piece is the middle band |x| ≤ 302.
                xc = BaffRadius - xc
                Yc = System.Math.Sqrt(BaffRadius * BaffRadius - xc * xc)
                ' Same degree conversion as the first piece, without the near-zero test: Yc ≈
                ' 399.5 and a ≈ 52.9° for the example numbers.
                a = System.Math.Atan(Yc / xc) * 45 / System.Math.Atan(1)
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfBaffle2)
                ' The spans a to 180−a and 180+a to 360−a keep only the top and bottom of the
                ' circle between the cut lines, outlining the middle band.
                Details.Drawing.DrawArc(0, BaffRadius, a, CSng(180 - a), xAdd, 0, False)
                Details.Drawing.DrawArc(0, BaffRadius, CSng(180 + a), CSng(360 - a), xAdd, 0, False)

                DrawTieRodHoles(colTierods, BaffRadius, xAdd, 1 * TieRodD, LastSection, -BaffRadius, Orientation, 0, 0, -Yc, Yc)
                DrawBundleRunners(colBundleRunners, xAdd)
                DrawSealingStrips(colSealingStrips, xAdd)
                ' Two full-height rectangles, from xc to R on the right and from −R to −xc on the
                ' left, blank the outer segments that this piece lacks.
                x(0) = xAdd + xc
                y(0) = BaffRadius
                x(1) = xAdd + BaffRadius
                y(1) = BaffRadius
                x(2) = xAdd + BaffRadius
                y(2) = -BaffRadius
                x(3) = xAdd + xc
                y(3) = -BaffRadius

                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21) ' white in this case
                Else
                    Details.Drawing.ObjectSelect(Details.Pens.WhitePen)
                    Utils.DrawPolygon(4, x, y)
                End If

                x(0) = xAdd - xc
                y(0) = BaffRadius
                x(1) = xAdd - BaffRadius
                y(1) = BaffRadius
                x(2) = xAdd - BaffRadius
                y(2) = -BaffRadius
                x(3) = xAdd - xc
                y(3) = -BaffRadius

                ' The left rectangle reuses the white pen still selected for the right one. In DXF
                ' mode neither rectangle is drawn.
                If Not Details.DXF Then Utils.DrawPolygon(4, x, y)

                ' NewPen is reselected in both modes before the annotation, replacing either the
                ' white pen or colour 21.
                Details.Drawing.ObjectSelect(Details.Pens.NewPen)

                AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, CSng(1 * TieRodD), LastSection, CSng(-BaffRadius), Orientation, CShort(0), CShort(0), CSng(-Yc), Yc)

                ' Tube holes here use an x offset of 0, not xAdd, at 0.15R and 0.75R. The
                ' outer-segment arcs and the cut lines at x = xAdd ± xc follow.
                DrawTubeHoles(CSng(0), TubePitch, TubeLayout, TubeHoleDiameter, 0.15 * BaffRadius, 0.75 * BaffRadius, LastSection, NumberOfTubes)

                '2st segment right
                Details.Drawing.DrawArc(1, BaffRadius, CSng(180 - a), CSng(180 + a), xAdd, 0, False)
                '1st segment bottom
                Details.Drawing.DrawArc(1, BaffRadius, CSng(360 - a), a, xAdd, 0, False)

                '1st segment top
                Utils.DrawLine(CSng(xAdd - 1 * xc), CSng(-1 * Yc), CSng(xAdd - 1 * xc), CSng(1 * Yc))
                '2st segment left
                Utils.DrawLine(CSng(xAdd + 1 * xc), CSng(-1 * Yc), CSng(xAdd + 1 * xc), CSng(1 * Yc))

                'white between baffle
                I3 = 3
                ' Notch triangle on the top edge of the centre line. 10 × Sin(0.7853981633974475)
                ' ≈ 7.07, so its base spans xAdd ± 7.07 on y = R and its apex sits 7.07 lower.
                x(0) = xAdd + 10 * System.Math.Sin(0.7853981633974475)
                y(0) = BaffRadius
                x(1) = xAdd
                y(1) = BaffRadius - 10 * System.Math.Sin(0.7853981633974475)
                x(2) = xAdd - 10 * System.Math.Sin(0.7853981633974475)
                y(2) = y(0)
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21) ' white in this case
                End If
                ' On screen this triangle is drawn with NewPen, selected earlier. In DXF mode
                ' colour 21 is selected first, then colour 10 redraws the two slanted sides.
                Utils.DrawPolygon(I3, x, y)
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(10) 'BLACK PEN
                    Utils.DrawLine(x(0), y(0), x(1), y(1))
                    Utils.DrawLine(x(1), y(1), x(2), y(2))
                End If

                ' Same triangle mirrored onto the bottom edge, with its apex 7.07 above y = −R.
                x(0) = xAdd + 10 * System.Math.Sin(0.7853981633974475)
                y(0) = -BaffRadius
                x(1) = xAdd
                y(1) = -BaffRadius + 10 * System.Math.Sin(0.7853981633974475)
                x(2) = xAdd - 10 * System.Math.Sin(0.7853981633974475)
                y(2) = y(0)
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21) ' white in this case
                End If
                Utils.DrawPolygon(I3, x, y)

                If Details.DXF Then
                    Details.Drawing.ObjectSelect(10) 'BLACK PEN
                Else
                    ' Since y(0) is −R here, the two white lines lie on y = R and y = −R, covering
                    ' each triangle's base along the circle. NewPen is restored afterwards.
                    Details.Drawing.ObjectSelect(Details.Pens.WhitePen)
                    Utils.DrawLine(1 * x(0), -1 * y(0), 1 * x(2), -1 * y(0))
                    Utils.DrawLine(1 * x(0), 1 * y(0), 1 * x(2), 1 * y(0))
                    Details.Drawing.ObjectSelect(Details.Pens.NewPen)
                End If

                'dimension lines
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                ' Overall height is dimensioned from −R to R at x = −1.25R with BaffleDiameter as
                ' its value, and extension lines run at y = ±R.
                If Details.DrawingFlags.DrawDimensions Then
                    'overall height
                    DrawVertDimension(-1.25 * BaffRadius, -BaffRadius, BaffRadius, BaffleDiameter, 8, -1)

                    Utils.DrawLine(CSng(-1.35 * BaffRadius), CSng(-1 * BaffRadius), xAdd, CSng(-1 * BaffRadius))
                    Utils.DrawLine(CSng(-1.35 * BaffRadius), 1 * BaffRadius, xAdd, 1 * BaffRadius)

                    ' Width of the middle band, 2·xc (604 in the example), placed 0.25R above the
                    ' baffle. Extension lines run from 1.3R down to just above the cut points at
                    ' Yc.
                    DrawDimension(xAdd - xc, xAdd + xc, 1.25 * BaffRadius, 2 * xc, "", 0, 8, "", 0.0!, XSize)
                    'extension line for height above shell i.e. 0.001
                    Utils.DrawLine(xAdd - xc, 1.3 * BaffRadius, xAdd - xc, Yc + 0.05 * BaffRadius)

                    Utils.DrawLine(xAdd + xc, 1.3 * BaffRadius, xAdd + xc, Yc + 0.05 * BaffRadius)

                    I = 6 ' Left justify
                    I2 = 8 ' Dimension, Normal color

                    ' Text alignment x is xAdd − xc + (xc + R)/2 = xAdd + (R − xc)/2, which is
                    ' xAdd + 99 with R 500 and xc 302. The thickness text uses the same x.
                    Utils.WriteTextAlign(I, I2, xAdd, -1.5 * BaffRadius, xAdd - xc + (xc + BaffRadius) / 2, -1.5 * BaffRadius, Title)

                    'unsupported plate thickness
                    Call WriteAValue1(BaffleThickness, " Thick", xAdd - xc + (xc + BaffRadius) / 2, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0.0!, True)

                    '1st and 2nd Drawing dimension line
                    Utils.DrawLine(xAdd - 1.1 * BaffRadius, 0, xAdd - 0.1 * BaffRadius, 0)
                    ' Same dashed centre cross as the first piece, here shifted by xAdd.
                    Utils.DrawLine(xAdd - 0.05 * BaffRadius, 0, xAdd + 0.05 * BaffRadius, 0)
                    Utils.DrawLine(xAdd + 0.1 * BaffRadius, 0, xAdd + 1.1 * BaffRadius, 0)

                    Utils.DrawLine(xAdd, -1.1 * BaffRadius, xAdd, -0.1 * BaffRadius)
                    Utils.DrawLine(xAdd, -0.05 * BaffRadius, xAdd, 0.05 * BaffRadius)
                    Utils.DrawLine(xAdd, 0.1 * BaffRadius, xAdd, 1.1 * BaffRadius)
                End If
            End If
        Else 'bPerp

            If First Then
                ' The perpendicular first piece swaps axes: Yc is the cut offset and xc the
                ' half-chord. With 1000/30/500, Yc = 300, xc = 400 and a = atan(300/400) ≈ 36.87°.
                Yc = DoubleSegmentalBaffleCut * ShellD / 100
                xc = System.Math.Sqrt(BaffRadius * BaffRadius - Yc * Yc)
                ' xc near zero means the cut lines graze the top and bottom of the circle, so a is
                ' set to 90°.
                If xc > 0.0001 Then
                    a = System.Math.Atan(Yc / xc) * 45 / System.Math.Atan(1)
                Else
                    a = 90
                End If
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfBaffle1)
                ' These spans keep only the circle above y = Yc and below y = −Yc, the top and
                ' bottom segments.
                Details.Drawing.DrawArc(0, BaffRadius, a, CSng(180 - a), xAdd, 0, False)
                Details.Drawing.DrawArc(0, BaffRadius, CSng(180 + a), CSng(360 - a), xAdd, 0, False)

                DrawTieRodHoles(colTierods, BaffRadius, xAdd, 1 * TieRodD, LastSection, -BaffRadius, Orientation, -1, 0, -Yc, Yc)
                DrawBundleRunners(colBundleRunners, xAdd)
                DrawSealingStrips(colSealingStrips, xAdd)

                'white in the slot
                x(0) = BaffRadius
                ' Full-width rectangle between y = −Yc and Yc, the horizontal slot between the
                ' segments, filled white on screen only.
                y(0) = Yc
                x(1) = -BaffRadius
                y(1) = Yc
                x(2) = -BaffRadius
                y(2) = -Yc
                x(3) = BaffRadius
                y(3) = -Yc
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21) ' white in this case
                Else
                    Details.Drawing.ObjectSelect(Details.Pens.WhitePen)
                    I = 4
                    Utils.DrawPolygon(I, x, y)
                    Details.Drawing.ObjectSelect(Details.Pens.NewPen)
                End If

                'Annotation Tierod holes
                AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, 1 * TieRodD, LastSection, -BaffRadius, Orientation, -1, 0, -Yc, Yc)

                ' Only this branch positions tube holes from the caller's TubeXPosition and
                ' TubeYPosition.
                DrawTubeHoles(CSng(0), TubePitch, TubeLayout, TubeHoleDiameter, TubeXPosition, TubeYPosition, LastSection, NumberOfTubes)

                ' The slot's side arcs (−a to a and 180−a to 180+a) appear on screen only, while
                ' the cut lines at y = ±Yc from −xc to xc are drawn in both modes.
                If Not Details.DXF Then Details.Drawing.DrawArc(1, BaffRadius, -a, a, xAdd, 0, False)
                Utils.DrawLine(CSng(1 * xc), CSng(1 * Yc), CSng(-1 * xc), CSng(1 * Yc))
                If Not Details.DXF Then Details.Drawing.DrawArc(1, BaffRadius, CSng(180 - a), CSng(180 + a), xAdd, 0, False)
                Utils.DrawLine(CSng(1 * xc), CSng(-1 * Yc), CSng(-1 * xc), CSng(-1 * Yc))

                'white between baffle
                I3 = 3
                ' Same top and bottom notch triangles as the parallel second piece, here centred
                ' on x = 0 with no xAdd.
                x(0) = 10 * System.Math.Sin(0.7853981633974475)
                y(0) = BaffRadius
                x(1) = 0
                y(1) = BaffRadius - 10 * System.Math.Sin(0.7853981633974475)
                x(2) = -10 * System.Math.Sin(0.7853981633974475)
                y(2) = y(0)
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21) ' white in this case
                End If
                Utils.DrawPolygon(I3, x, y)

                If Details.DXF Then
                    Details.Drawing.ObjectSelect(10) 'BLACK PEN
                    Utils.DrawLine(x(0), y(0), x(1), y(1))
                    Utils.DrawLine(x(1), y(1), x(2), y(2))
                End If

                x(0) = 10 * System.Math.Sin(0.7853981633974475)
                y(0) = -BaffRadius
                x(1) = 0
                y(1) = -BaffRadius + 10 * System.Math.Sin(0.7853981633974475)
                x(2) = -10 * System.Math.Sin(0.7853981633974475)
                y(2) = y(0)
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21) ' white in this case
                End If
                Utils.DrawPolygon(I3, x, y)

                If Details.DXF Then
                    Details.Drawing.ObjectSelect(10) 'BLACK PEN
                Else
                    Details.Drawing.ObjectSelect(Details.Pens.WhitePen)
                    Utils.DrawLine(1 * x(0), -1 * y(0), 1 * x(2), -1 * y(0))
                    Utils.DrawLine(1 * x(0), 1 * y(0), 1 * x(2), 1 * y(0))
                    Details.Drawing.ObjectSelect(Details.Pens.NewPen)
                End If

                'dimension lines
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                ' The first vertical dimension gives the slot height 2·Yc (600 in the example) at
                ' x = 1.4R, with extension lines from y = −R and y = ±Yc.
                If Details.DrawingFlags.DrawDimensions Then
                    'overall height
                    DrawVertDimension(1.4 * BaffRadius, -Yc, Yc, 2 * Yc, 8, -1)

                    Utils.DrawLine(CSng(1.5 * BaffRadius), CSng(-1 * BaffRadius), 0, CSng(-1 * BaffRadius))
                    Utils.DrawLine(CSng(1.5 * BaffRadius), CSng(-1 * Yc), 0, CSng(-1 * Yc))
                    Utils.DrawLine(CSng(1.5 * BaffRadius), 1 * Yc, 0, 1 * Yc)

                    ' Overall height here is computed as 2·BaffRadius, placed at xAdd − 1.25R.
                    DrawVertDimension(xAdd - 1.25 * BaffRadius, -BaffRadius, BaffRadius, BaffRadius + BaffRadius, 8, -1)

                    Utils.DrawLine(0, -1 * BaffRadius, -1.35 * BaffRadius, -1 * BaffRadius)
                    Utils.DrawLine(0, 1 * BaffRadius, -1.35 * BaffRadius, 1 * BaffRadius)

                    I = 6 ' Left justify
                    I2 = 8 ' Dimension, Normal color

                    ' Title and thickness text sit at fixed x positions (0 and xAdd) rather than
                    ' over a segment.
                    Utils.WriteTextAlign(I, I2, 0, -1.5 * BaffRadius, 0, -1.5 * BaffRadius, Title)

                    'unsupported plate thickness
                    Call WriteAValue1(BaffleThickness, " Thick", xAdd, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0.0!, True)

                    '1st and 2nd Drawing dimension line
                    Utils.DrawLine(-1.1 * BaffRadius, 0, -0.1 * BaffRadius, 0)
                    Utils.DrawLine(-0.05 * BaffRadius, 0, 0.05 * BaffRadius, 0)
                    Utils.DrawLine(0.1 * BaffRadius, 0, 1.1 * BaffRadius, 0)

                    Utils.DrawLine(0, -1.1 * BaffRadius, 0, -0.1 * BaffRadius)
                    Utils.DrawLine(0, -0.05 * BaffRadius, 0, 0.05 * BaffRadius)
                    Utils.DrawLine(0, 0.1 * BaffRadius, 0, 1.1 * BaffRadius)
                End If
            Else
                ' Same shell-edge cut less half the clearance as the parallel second piece, now as
                ' a vertical offset. With 1000/20/4/500, Yc = 302, xc ≈ 398.5 and a ≈ 37.2°.
                Yc = BaffleCut * ShellD / 100 - BaffleClear / 2.0#
                Yc = BaffRadius - Yc
                xc = System.Math.Sqrt(BaffRadius * BaffRadius - Yc * Yc)
                a = System.Math.Atan(Yc / xc) * 45 / System.Math.Atan(1)
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfBaffle2)
                ' The spans −a to a and 180−a to 180+a outline the middle horizontal band |y| ≤ Yc
                ' that this piece keeps.
                Details.Drawing.DrawArc(0, BaffRadius, CSng(-a), a, xAdd, 0, False)
                Details.Drawing.DrawArc(0, BaffRadius, CSng(180 - a), CSng(180 + a), xAdd, 0, False)

                DrawTieRodHoles(colTierods, BaffRadius, xAdd, 1 * TieRodD, LastSection, -Yc, Orientation, 0, 0, -Yc, Yc)
                DrawBundleRunners(colBundleRunners, xAdd)
                DrawSealingStrips(colSealingStrips, xAdd)

                ' Rectangles from Yc to R and from −R to −Yc, each spanning x from −xc to xc,
                ' blank the top and bottom segments. The DXF path only selects colour 21 and fills
                ' neither.
                x(0) = xAdd + xc
                y(0) = Yc
                x(1) = xAdd + xc
                y(1) = BaffRadius
                x(2) = xAdd - xc
                y(2) = BaffRadius
                x(3) = xAdd - xc
                y(3) = Yc
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21) ' white in this case
                Else
                    Details.Drawing.ObjectSelect(Details.Pens.WhitePen)
                    Utils.DrawPolygon(4, x, y)
                End If

                x(0) = xAdd + xc
                y(0) = -Yc
                x(1) = xAdd + xc
                y(1) = -BaffRadius
                x(2) = xAdd - xc
                y(2) = -BaffRadius
                x(3) = xAdd - xc
                y(3) = -Yc
                If Details.DXF Then
                Else
                    Utils.DrawPolygon(4, x, y)
                End If

                ' After NewPen is restored, the code annotates tie-rods and places tube holes at
                ' 0.25R offsets from xAdd. It then draws the top and bottom arcs on screen only
                ' and the cut lines at y = ±Yc in both modes.
                Details.Drawing.ObjectSelect(Details.Pens.NewPen)

                'Annotation tuberod
                AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, CSng(1 * TieRodD), LastSection, CSng(-Yc), Orientation, CShort(0), CShort(0), CSng(-Yc), Yc)

                'Annotation Tube holes
                DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, 0.25 * BaffRadius, 0.25 * BaffRadius, LastSection, NumberOfTubes)

                'arcs
                'top arc
                If Not Details.DXF Then Details.Drawing.DrawArc(1, BaffRadius, a, CSng(180 - a), xAdd, 0, False)
                'bottom arc
                If Not Details.DXF Then Details.Drawing.DrawArc(1, BaffRadius, CSng(180 + a), CSng(360 - a), xAdd, 0, False)

                'lines to connect 2 segments
                'left line
                Utils.DrawLine(CSng(xAdd - 1 * xc), CSng(-1 * Yc), CSng(xAdd + 1 * xc), CSng(-1 * Yc))
                'right line
                Utils.DrawLine(CSng(xAdd - 1 * xc), CSng(1 * Yc), CSng(xAdd + 1 * xc), CSng(1 * Yc))

                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                ' Overall height again uses BaffleDiameter. The second vertical dimension, at xAdd
                ' + 1.4R, gives the band height 2·Yc (604 in the example).
                If Details.DrawingFlags.DrawDimensions Then
                    'overall height
                    DrawVertDimension(CSng(xAdd - 1.25 * BaffRadius), CSng(-BaffRadius), BaffRadius, BaffleDiameter, 8, -1)

                    Utils.DrawLine(CSng(-1.35 * BaffRadius), CSng(-1 * BaffRadius), xAdd, CSng(-1 * BaffRadius))

                    Utils.DrawLine(CSng(-1.35 * BaffRadius), 1 * BaffRadius, xAdd, 1 * BaffRadius)

                    'overall width
                    DrawVertDimension(xAdd + 1.4 * BaffRadius, -Yc, Yc, CSng(2 * Yc), 8, -1)

                    Utils.DrawLine(CSng(xAdd + 1.5 * BaffRadius), CSng(1 * Yc), xAdd, CSng(1 * Yc))

                    Utils.DrawLine(CSng(xAdd + 1.5 * BaffRadius), CSng(-1 * Yc), xAdd, CSng(-1 * Yc))

                    I = 6 ' Left justify
                    I2 = 8 ' Dimension, Normal color

                    ' Title and thickness text are both aligned at xAdd, below the baffle at 1.5R
                    ' and 1.75R.
                    Utils.WriteTextAlign(I, I2, xAdd, -1.5 * BaffRadius, xAdd, -1.5 * BaffRadius, Title)

                    'unsupported plate thickness
                    Call WriteAValue1(BaffleThickness, " Thick", xAdd, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0.0!, True)

                    '1st and 2nd Drawing dimension line
                    Utils.DrawLine(xAdd - 1.1 * BaffRadius, 0, xAdd - 0.1 * BaffRadius, 0)
                    ' Dashed centre cross offset by xAdd, with the same gaps as in the other
                    ' branches.
                    Utils.DrawLine(xAdd - 0.05 * BaffRadius, 0, xAdd + 0.05 * BaffRadius, 0)
                    Utils.DrawLine(xAdd + 0.1 * BaffRadius, 0, xAdd + 1.1 * BaffRadius, 0)

                    Utils.DrawLine(xAdd, CSng(-1.1 * BaffRadius), xAdd, CSng(-0.1 * BaffRadius))
                    Utils.DrawLine(xAdd, CSng(-0.05 * BaffRadius), xAdd, CSng(0.05 * BaffRadius))
                    Utils.DrawLine(xAdd, CSng(0.1 * BaffRadius), xAdd, CSng(1.1 * BaffRadius))
                End If
            End If
        End If
    End Sub

#End Region

End Module
