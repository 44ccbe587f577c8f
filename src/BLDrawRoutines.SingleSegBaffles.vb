' Draws the end view of a single-segmental baffle for a tube-layout drawing, one face per call,
' with the face chosen by First and, for non-parallel orientation, also by InletAtTop. For that
' face it works out where the cut chord lies from the shell diameter, baffle cut percentage and
' clearance. It then draws the solid body and the cut-away segment as two arcs joined by the
' chord, and hands tie rods, bundle runners, sealing strips and tube holes to the module's other
' draw routines at the same xAdd offset. Each face ends on the dimensions layer, where dimensions,
' title, thickness and a centre-line cross are added only when DrawDimensions is set. The
' module-level BaffRadius is the radius that every arc and offset is scaled from.
Imports ATVDrawUtils
Imports ATVTubeLayoutDataEditor
Imports ATVInterfaces
Partial Module BLDrawRoutines
    ''' <summary>
    ''' Every parameter is ByRef, but this body only reads them. First is a Short tested as a
    ''' Boolean, so any nonzero value selects the first face. Drawing goes through the shared
    ''' DrawSubroutines.Details state: the current DXF layer and the selected pen carry over between
    ''' calls. That is why each face sets its layer before drawing, and why screen output switches
    ''' back to NewPen after using WhitePen.
    ''' </summary>
    Private Sub SingleSegBaffles(ByRef First As Short, ByRef xAdd As Single, ByRef Title As String, ByRef TubePitch As Single, ByRef TubeLayout As Short, ByRef BaffleCut As Single, ByRef BaffleToShellClearance As Single, ByRef Orientation As mEnums.eBaffleOrienatation, ByRef BaffleThickness As Single, ByRef BaffleDiameter As Single, ByRef TubeHoleDiameter As Single, ByRef NumberOfTubes As Short, ByRef TubeXPosition As Single, ByRef TubeYPosition As Single, ByRef NumberOfTierods As Short, ByRef colTierods As List(Of SPTieRod), ByRef colBundleRunners As List(Of SPBundleRunner), ByRef colSealingStrips As List(Of SPSealingStrip), ByRef InletAtTop As Boolean, ByRef TieRodD As Single, ByRef InletLeft As Boolean, ByRef LastSection As Short, ByRef Square As Short, ByRef ShellD As Single)
        Dim ymid As Single
        Dim GapY As Single
        Dim BaffStart As Short
        Dim A As Single
        ' Scratch vertex arrays hold X in BubbleP and the matching Y in Yval. They are refilled
        ' with four points for the rectangles and three points for the triangles, which leaves
        ' slot 3 stale.
        Dim BubbleP(3) As Single
        Dim Yval(3) As Single
        Dim X1 As Single
        Dim y1 As Single
        Dim X2 As Single
        Dim Y2 As Single

        ' Parallel: the cut is a vertical chord, so GapY is the horizontal distance from the
        ' baffle centre to the chord and ymid is half the chord's height.
        If Orientation = mEnums.eBaffleOrienatation.bParallel Then
            ' (100 - BaffleCut) percent of ShellD is measured from the shell edge; subtracting
            ' BaffRadius measures it from the centre, then half the clearance is removed. Example:
            ' ShellD 1000, BaffleCut 25, clearance 10 and BaffRadius 495 give 750 - 495 - 5 = 250.
            GapY = ((100 - BaffleCut) * ShellD / 100 - BaffRadius) - BaffleToShellClearance / 2
            ' Pythagoras on the baffle circle gives the half-chord: sqrt(495² - 250²) ≈ 427.2 in
            ' the example. GapY must stay within ±BaffRadius, or Math.Sqrt returns NaN.
            ymid = Math.Sqrt(BaffRadius * BaffRadius - GapY * GapY)
            ' Angle of the chord's end point from the horizontal axis, in degrees: Atan(1) is π/4,
            ' so multiplying by 45/Atan(1) equals multiplying by 180/π. Example: atan(427.2/250) ≈
            ' 59.7°, so the arcs split at ±59.7°.
            A = (Math.Atan(ymid / GapY) * 45) / Math.Atan(1)

            ' First face: the cut segment lies to the right of the centre, at x = xAdd + GapY.
            If First Then
                'side one
                DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle1)
                ' The solid body runs from A round to 360 - A, leaving the right-hand segment
                ' between -A and A for the second arc below.
                DrawSubroutines.Details.Drawing.DrawArc(0, BaffRadius, A, 360 - A, xAdd, 0, False)


                ' The tie-rod draw and annotate calls take identical arguments. This face passes
                ' -1 in the eighth position, where the second face passes 0.
                DrawTieRodHoles(colTierods, BaffRadius, xAdd, (1 * TieRodD), LastSection, -BaffRadius, Orientation, -1, -1, -GapY, 0)
                AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, (1 * TieRodD), LastSection, -BaffRadius, Orientation, -1, -1, -GapY, 0)

                'drawing sealing strips
                DrawBundleRunners(colBundleRunners, xAdd)


                DrawSealingStrips(colSealingStrips, xAdd)


                ' Tube holes get a first offset of -0.25 × BaffRadius here and +0.25 × BaffRadius
                ' on the second face; the second offset is the same on both faces.
                DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, -0.25 * BaffRadius, 0.25 * BaffRadius, LastSection, NumberOfTubes)
                'then draw the projection lines
                BubbleP(0) = xAdd + GapY
                ' Corners of a rectangle covering the cut-away region, from the chord at xAdd +
                ' GapY out to xAdd + BaffRadius, over the full height ±BaffRadius.
                Yval(0) = BaffRadius
                BubbleP(1) = xAdd + BaffRadius
                Yval(1) = BaffRadius
                BubbleP(2) = xAdd + BaffRadius
                Yval(2) = -BaffRadius
                BubbleP(3) = xAdd + GapY
                Yval(3) = -BaffRadius

                ' On screen the rectangle is outlined with WhitePen and the pen is then reset. For
                ' DXF nothing is drawn, and selection 21 simply stays active for the arc that
                ' follows.
                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhitePen) 'white line
                    DrawSubroutines.Details.Drawing.DrawPolygon(4, BubbleP, Yval)
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.NewPen)
                End If

                ' The cut-away segment from -A to A is drawn with a first argument of 1, rather
                ' than the 0 used for the body arc.
                DrawSubroutines.Details.Drawing.DrawArc(1, BaffRadius, -A, A, xAdd, 0, False)

                ' The chord at x = GapY joins the two arc ends (GapY, ±ymid), closing both the
                ' body and the cut segment.
                X1 = GapY + xAdd
                y1 = ymid
                X2 = GapY + xAdd
                Y2 = -ymid
                Utils.DrawLine(X1, y1, X2, Y2)

                'Triangle #1
                BubbleP(0) = xAdd + 10 * Math.Sin(3.14159265358979 / 4)
                ' Triangle marker at the top of the baffle. 10 × sin(45°) ≈ 7.07, so the flat edge
                ' runs from xAdd - 7.07 to xAdd + 7.07 at y = BaffRadius, and the apex sits 7.07
                ' below at (xAdd, BaffRadius - 7.07), pointing toward the centre.
                Yval(0) = BaffRadius
                BubbleP(1) = xAdd
                Yval(1) = BaffRadius - 10 * Math.Sin(3.14159265358979 / 4)
                BubbleP(2) = xAdd - 10 * Math.Sin(3.14159265358979 / 4)
                Yval(2) = Yval(0)


                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                End If
                Utils.DrawPolygon(3, BubbleP, Yval)
                ' Under DXF the two sloping sides are drawn again with selection 10, so only the
                ' flat edge on BaffRadius remains in selection 21.
                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(10) 'white line
                    Utils.DrawLine(BubbleP(0), Yval(0), BubbleP(1), Yval(1))
                    Utils.DrawLine(BubbleP(1), Yval(1), BubbleP(2), Yval(2))
                End If
                'Triangle #2
                BubbleP(0) = xAdd + 10 * Math.Sin(3.14159265358979 / 4)
                ' Mirror of the first marker at the bottom: the flat edge lies on -BaffRadius and
                ' the apex sits 7.07 above it, pointing up.
                Yval(0) = -BaffRadius
                BubbleP(1) = xAdd
                Yval(1) = -BaffRadius + 10 * Math.Sin(3.14159265358979 / 4)
                BubbleP(2) = xAdd - 10 * Math.Sin(3.14159265358979 / 4)
                Yval(2) = Yval(0)


                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                End If

                Utils.DrawPolygon(3, BubbleP, Yval)
                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(10) 'white line
                Else
                    ' On screen both flat edges are overdrawn in WhitePen: y = BaffRadius through
                    ' -Yval(0), and y = -BaffRadius. This also covers the first triangle, whose
                    ' screen branch draws nothing extra.
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhitePen) 'white line
                    Utils.DrawLine(BubbleP(0), -Yval(0), BubbleP(2), -Yval(0))
                    Utils.DrawLine(BubbleP(0), Yval(0), BubbleP(2), Yval(0))
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.NewPen)
                End If

                'Draw Dimensions
                DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                ' Horizontal dimension at y = 1.25 × BaffRadius from the centre to the chord,
                ' labelled with GapY. The two lines after it rise from the measured points to 1.3
                ' × BaffRadius; the chord-side line stops 0.05 radii above the chord end at ymid.
                If DrawSubroutines.Details.DrawingFlags.DrawDimensions Then
                    DrawDimension(xAdd, xAdd + GapY, 1.25 * BaffRadius, GapY, "", 0, 8, "", 0, XSize)
                    'draw short lines above points of measurement
                    Utils.DrawLine(xAdd, 1.3 * BaffRadius, xAdd, BaffRadius)
                    Utils.DrawLine(xAdd + 1 * GapY, 1.3 * BaffRadius, xAdd + 1 * GapY, ymid + 0.05 * BaffRadius)
                    ' Title and thickness text are centred under the baffle at -1.5 and -1.75
                    ' baffle radii.
                    Utils.WriteTextAlign(6, 8, xAdd, -1.5 * BaffRadius, xAdd, -1.5 * BaffRadius, Title)
                    WriteAValue1(BaffleThickness, " Thick", xAdd, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0, True)

                    ' Centre-line cross: each axis is three dashes spanning -1.1 to +1.1 radii,
                    ' with gaps between 0.05 and 0.1 radii either side of a short central dash.
                    ' Example with BaffRadius 495: dashes from -544.5 to -49.5, -24.75 to 24.75,
                    ' and 49.5 to 544.5.
                    Utils.DrawLine(xAdd - 1.1 * BaffRadius, 0, xAdd - 0.1 * BaffRadius, 0)
                    Utils.DrawLine(xAdd - 0.05 * BaffRadius, 0, xAdd + 0.05 * BaffRadius, 0)
                    Utils.DrawLine(xAdd + 0.1 * BaffRadius, 0, xAdd + 1.1 * BaffRadius, 0)

                    Utils.DrawLine(xAdd, -1.1 * BaffRadius, xAdd, -0.1 * BaffRadius)
                    Utils.DrawLine(xAdd, -0.05 * BaffRadius, xAdd, 0.05 * BaffRadius)
                    Utils.DrawLine(xAdd, 0.1 * BaffRadius, xAdd, 1.1 * BaffRadius)
                End If
                'Draw the 2nd side
            Else
                ' Second face: the mirror image of the first, with the cut segment on the left at
                ' x = xAdd - GapY.
                DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle2)
                ' Body arc from 180 + A round to 180 - A. With A ≈ 59.7° that is 239.7° through 0°
                ' to 120.3°, leaving the left segment for the arc drawn later.
                DrawSubroutines.Details.Drawing.DrawArc(0, BaffRadius, 180 + A, 180 - A, xAdd, 0, False)

                DrawTieRodHoles(colTierods, BaffRadius, xAdd, (1 * TieRodD), LastSection, -BaffRadius, Orientation, 0, -1, -GapY, 0)


                AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, (1 * TieRodD), LastSection, -BaffRadius, Orientation, 0, -1, -GapY, 0)

                'draw sealing and bundle runners
                DrawBundleRunners(colBundleRunners, xAdd)


                DrawSealingStrips(colSealingStrips, xAdd)


                DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, 0.25 * BaffRadius, 0.25 * BaffRadius, LastSection, NumberOfTubes)
                ' Rectangle over the left cut-away region, from xAdd - GapY out to xAdd -
                ' BaffRadius.
                BubbleP(0) = xAdd - GapY
                Yval(0) = BaffRadius
                BubbleP(1) = xAdd - BaffRadius
                Yval(1) = BaffRadius
                BubbleP(2) = xAdd - BaffRadius
                Yval(2) = -BaffRadius
                BubbleP(3) = xAdd - GapY
                Yval(3) = -BaffRadius

                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhitePen) 'white line
                    Utils.DrawPolygon(4, BubbleP, Yval)
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.NewPen)
                End If

                ' Left cut segment spanning 180 - A to 180 + A, closed by the chord at x = xAdd -
                ' GapY.
                DrawSubroutines.Details.Drawing.DrawArc(1, BaffRadius, 180 - A, 180 + A, xAdd, 0, False)

                X1 = xAdd - GapY
                y1 = ymid
                X2 = xAdd - GapY
                Y2 = -ymid
                Utils.DrawLine(X1, y1, X2, Y2)

                'Triangle #1
                BubbleP(0) = xAdd + 10 * Math.Sin(3.14159265358979 / 4)
                ' These are the same markers as on the first face; they are symmetric about x =
                ' xAdd, so no mirroring is needed.
                Yval(0) = BaffRadius
                BubbleP(1) = xAdd
                Yval(1) = BaffRadius - 10 * Math.Sin(3.14159265358979 / 4)
                BubbleP(2) = xAdd - 10 * Math.Sin(3.14159265358979 / 4)
                Yval(2) = Yval(0)


                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                End If

                Utils.DrawPolygon(3, BubbleP, Yval)
                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(10) 'white line
                    Utils.DrawLine(BubbleP(0), Yval(0), BubbleP(1), Yval(1))
                    Utils.DrawLine(BubbleP(1), Yval(1), BubbleP(2), Yval(2))
                End If

                'Triangle #2
                BubbleP(0) = xAdd + 10 * Math.Sin(3.14159265358979 / 4)
                Yval(0) = -BaffRadius
                BubbleP(1) = xAdd
                Yval(1) = -BaffRadius + 10 * Math.Sin(3.14159265358979 / 4)
                BubbleP(2) = xAdd - 10 * Math.Sin(3.14159265358979 / 4)
                Yval(2) = Yval(0)


                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                End If

                Utils.DrawPolygon(3, BubbleP, Yval)

                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(10) 'white line
                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhitePen) 'white line
                    Utils.DrawLine(BubbleP(0), -Yval(0), BubbleP(2), -Yval(0))
                    Utils.DrawLine(BubbleP(0), Yval(0), BubbleP(2), Yval(0))
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.NewPen)
                End If
                'Draw Dimensions
                DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                If DrawSubroutines.Details.DrawingFlags.DrawDimensions Then
                    ' Of the two parallel faces, only this one carries the overall BaffleDiameter
                    ' dimension, from -BaffRadius to BaffRadius. Its x positions are not offset by
                    ' xAdd, so the extension lines run from x = -1.3 × BaffRadius across to the
                    ' baffle centre.
                    DrawVertDimension(-1.25 * BaffRadius, -BaffRadius, BaffRadius, BaffleDiameter, 8, -1)
                    Utils.DrawLine(-1.3 * BaffRadius, -BaffRadius, xAdd, -BaffRadius)
                    Utils.DrawLine(-1.3 * BaffRadius, 1 * BaffRadius, xAdd, 1 * BaffRadius)
                    ' Horizontal GapY dimension from the chord on the left to the centre,
                    ' mirroring the one on the first face.
                    DrawDimension(xAdd - GapY, xAdd, 1.25 * BaffRadius, GapY, "", 0, 8, "", 0, XSize)
                    'draw short lines above points of measurement
                    Utils.DrawLine(xAdd, 1.3 * BaffRadius, xAdd, 1 * BaffRadius)
                    Utils.DrawLine(xAdd - GapY, 1.3 * BaffRadius, xAdd - GapY, ymid + 0.05 * BaffRadius)
                    Utils.WriteTextAlign(6, 8, xAdd, -1.5 * BaffRadius, xAdd, -1.5 * BaffRadius, Title)
                    WriteAValue1(BaffleThickness, " Thick", xAdd, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0, True)
                    Utils.DrawLine(xAdd - 1.1 * BaffRadius, 0, xAdd - 0.1 * BaffRadius, 0)
                    Utils.DrawLine(xAdd - 0.05 * BaffRadius, 0, xAdd + 0.05 * BaffRadius, 0)
                    Utils.DrawLine(xAdd + 0.1 * BaffRadius, 0, xAdd + 1.1 * BaffRadius, 0)
                    Utils.DrawLine(xAdd, -1.1 * BaffRadius, xAdd, -0.1 * BaffRadius)
                    Utils.DrawLine(xAdd, -0.05 * BaffRadius, xAdd, 0.05 * BaffRadius)
                    Utils.DrawLine(xAdd, 0.1 * BaffRadius, xAdd, 1.1 * BaffRadius)


                End If
            End If
        Else

            ' Other orientations: the cut is a horizontal chord, so the roles swap. ymid is now
            ' the vertical distance from the centre to the chord and GapY is half its width; with
            ' the earlier numbers, ymid is 250 and GapY ≈ 427.2.
            ymid = ((100 - BaffleCut) * ShellD / 100 - BaffRadius - BaffleToShellClearance / 2)
            GapY = Math.Sqrt(BaffRadius * BaffRadius - ymid * ymid)
            ' A is now the chord end's angle above the horizontal, about 30.3° in the example, so
            ' the cut segment spans A to 180 - A.
            A = (Math.Atan(ymid / GapY) * 45) / Math.Atan(1)

            ' Which face gets the top cut depends on both First and InletAtTop. BaffStart is -1
            ' when exactly one of them holds, and 0 when both hold or neither does.
            If First Then
                If InletAtTop Then
                    BaffStart = 0
                Else
                    BaffStart = -1
                End If

            Else

                If InletAtTop Then
                    BaffStart = -1
                Else
                    BaffStart = 0
                End If

            End If
            ' Nonzero BaffStart draws the face whose cut segment is above the chord at y = ymid,
            ' on the first baffle layer. This face has no triangle markers.
            If BaffStart Then
                DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle1)

                ' Body arc from 180 - A through 270° to 360 + A, which is everything below the
                ' chord; with A ≈ 30.3° it runs from 149.7° to 390.3°.
                DrawSubroutines.Details.Drawing.DrawArc(0, BaffRadius, 180 - A, 360 + A, xAdd, 0, False)

                DrawTieRodHoles(colTierods, BaffRadius, xAdd, (1 * TieRodD), LastSection, -BaffRadius, Orientation, -1, -1, -GapY, 0)


                DrawBundleRunners(colBundleRunners, xAdd)


                DrawSealingStrips(colSealingStrips, xAdd)


                ' Rectangle over the top cut region, full width ±BaffRadius, from the chord at
                ' ymid up to BaffRadius.
                BubbleP(0) = xAdd + BaffRadius
                Yval(0) = ymid
                BubbleP(1) = xAdd + BaffRadius
                Yval(1) = BaffRadius
                BubbleP(2) = xAdd - BaffRadius
                Yval(2) = BaffRadius
                BubbleP(3) = xAdd - BaffRadius
                Yval(3) = ymid


                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhitePen) 'white line
                    Utils.DrawPolygon(4, BubbleP, Yval)
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.NewPen)
                End If

                ' Top cut segment from A to 180 - A, followed by the horizontal chord between its
                ' ends at (±GapY, ymid).
                DrawSubroutines.Details.Drawing.DrawArc(1, BaffRadius, A, 180 - A, xAdd, 0, False)
                X1 = xAdd + GapY
                y1 = ymid
                X2 = xAdd - GapY
                Y2 = ymid
                Utils.DrawLine(X1, y1, X2, Y2)

                ' On this face the tie-rod annotation comes after the cut outline, while the
                ' tie-rod drawing call with the same arguments comes before it.
                AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, (1 * TieRodD), LastSection, -BaffRadius, Orientation, -1, -1, -GapY, 0)


                ' Tube holes get a second offset of -0.5 × ymid here and +0.5 × ymid on the
                ' opposite face.
                DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, 0.25 * BaffRadius, -0.5 * ymid, LastSection, NumberOfTubes)
                DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                ' Vertical dimension at xAdd + 1.4 × BaffRadius from the centre line up to the
                ' chord, labelled ymid. Its extension lines at y = 0 and y = ymid reach 1.5 radii
                ' to the right, and the ymid line stops 0.05 radii past the chord end at GapY.
                If DrawSubroutines.Details.DrawingFlags.DrawDimensions Then
                    'Draw Dimensions

                    Utils.DrawLine(-1.3 * BaffRadius, -1 * BaffRadius, xAdd, -1 * BaffRadius)
                    ' The extension lines at y = ±BaffRadius start at absolute x = -1.3 ×
                    ' BaffRadius; this face draws no diameter dimension between them.
                    Utils.DrawLine(-1.3 * BaffRadius, 1 * BaffRadius, xAdd, 1 * BaffRadius)
                    DrawVertDimension(xAdd + 1.4 * BaffRadius, 0, ymid, ymid, 8, -1)

                    Utils.DrawLine(xAdd + 1.5 * BaffRadius, 0, xAdd + BaffRadius, 0)
                    Utils.DrawLine(xAdd + 1.5 * BaffRadius, ymid, xAdd + GapY + 0.05 * BaffRadius, ymid)
                    Utils.WriteTextAlign(6, 8, xAdd, -1.5 * BaffRadius, xAdd, -1.5 * BaffRadius, Title)


                    WriteAValue1(BaffleThickness, " Thick", xAdd, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0, True)


                    Utils.DrawLine(xAdd - 1.1 * BaffRadius, 0, xAdd - 0.1 * BaffRadius, 0)
                    Utils.DrawLine(xAdd - 0.05 * BaffRadius, 0, xAdd + 0.05 * BaffRadius, 0)
                    Utils.DrawLine(xAdd + 0.1 * BaffRadius, 0, xAdd + 1.1 * BaffRadius, 0)

                    Utils.DrawLine(xAdd, -1.1 * BaffRadius, xAdd, -0.1 * BaffRadius)
                    Utils.DrawLine(xAdd, -0.05 * BaffRadius, xAdd, 0.05 * BaffRadius)
                    Utils.DrawLine(xAdd, 0.1 * BaffRadius, xAdd, 1.1 * BaffRadius)
                End If
            Else


                'side 2 of baffle
                DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle2)

                ' Opposite face: the body arc runs from -A through 90° to 180 + A, which is
                ' everything above the chord at y = -ymid, on the second baffle layer.
                DrawSubroutines.Details.Drawing.DrawArc(0, BaffRadius, -A, 180 + A, xAdd, 0, False)

                ' Here the sixth and tenth tie-rod arguments are -ymid, where the other faces pass
                ' -BaffRadius and -GapY; the later annotation call uses the same values.
                DrawTieRodHoles(colTierods, BaffRadius, xAdd, (1 * TieRodD), LastSection, -ymid, Orientation, 0, -1, -ymid, 0)


                DrawBundleRunners(colBundleRunners, xAdd)


                DrawSealingStrips(colSealingStrips, xAdd)


                ' Rectangle over the bottom cut region, from -ymid down to -BaffRadius, across the
                ' full width.
                BubbleP(0) = xAdd + BaffRadius
                Yval(0) = -ymid
                BubbleP(1) = xAdd + BaffRadius
                Yval(1) = -BaffRadius
                BubbleP(2) = xAdd - BaffRadius
                Yval(2) = -BaffRadius
                BubbleP(3) = xAdd - BaffRadius
                Yval(3) = -ymid

                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhitePen) 'white line
                    Utils.DrawPolygon(4, BubbleP, Yval)
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.NewPen)
                End If
                ' Bottom cut segment from -180 + A to -A, closed by the chord at y = -ymid.
                DrawSubroutines.Details.Drawing.DrawArc(1, BaffRadius, -180 + A, -A, xAdd, 0, False)
                X1 = xAdd + GapY
                y1 = -ymid
                X2 = xAdd - GapY
                Y2 = -ymid
                Utils.DrawLine(X1, y1, X2, Y2)
                'Triangle #1
                BubbleP(0) = xAdd + 10 * Math.Sin(3.14159265358979 / 4)
                ' Only the top marker is drawn on this face. Under DXF its sides are not redrawn,
                ' and on screen only its flat edge at BaffRadius is overdrawn in white.
                Yval(0) = BaffRadius
                BubbleP(1) = xAdd
                Yval(1) = BaffRadius - 10 * Math.Sin(3.14159265358979 / 4)
                BubbleP(2) = xAdd - 10 * Math.Sin(3.14159265358979 / 4)
                Yval(2) = Yval(0)


                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(21) 'white line
                End If

                Utils.DrawPolygon(3, BubbleP, Yval)

                If DrawSubroutines.Details.DXF Then
                    DrawSubroutines.Details.Drawing.ObjectSelect(10) 'white line
                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhitePen) 'white line
                    Utils.DrawLine(BubbleP(0), Yval(0), BubbleP(2), Yval(0))
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.NewPen)
                End If

                AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, (1 * TieRodD), LastSection, -ymid, Orientation, 0, -1, -ymid, 0)


                DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, 0.25 * BaffRadius, 0.5 * ymid, LastSection, NumberOfTubes)
                DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                If DrawSubroutines.Details.DrawingFlags.DrawDimensions Then


                    ' The diameter dimension is placed as on the parallel second face, at absolute
                    ' x = -1.25 × BaffRadius.
                    DrawVertDimension(-1.25 * BaffRadius, -BaffRadius, BaffRadius, BaffleDiameter, 8, -1)

                    'draw horizontal lines above
                    Utils.DrawLine(-1.3 * BaffRadius, -BaffRadius, xAdd, -1 * BaffRadius)
                    Utils.DrawLine(-1.3 * BaffRadius, 1 * BaffRadius, xAdd, 1 * BaffRadius)

                    'Draw Dimensions
                    DrawVertDimension(xAdd + 1.4 * BaffRadius, 0, -ymid, ymid, 8, -1)
                    'connect top of dimensions
                    Utils.DrawLine(xAdd + 1 * BaffRadius, 0, xAdd + 1.5 * BaffRadius, 0)
                    ' The vertical dimension above runs from the centre down to -ymid but is
                    ' labelled with the positive ymid. This line joins its lower end to a point
                    ' just past the chord end.
                    Utils.DrawLine(xAdd + GapY + 0.05 * BaffRadius, -ymid, xAdd + 1.5 * BaffRadius, -ymid)
                    ' Title, thickness and centre-line cross follow the same layout as on the
                    ' other faces.
                    Utils.WriteTextAlign(6, 8, 1 * xAdd, -1.5 * BaffRadius, 1 * xAdd, -1.5 * BaffRadius, Title)
                    WriteAValue1(BaffleThickness, " Thick", xAdd, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0, True)
                    Utils.DrawLine(xAdd - 1.1 * BaffRadius, 0, xAdd - 0.1 * BaffRadius, 0)
                    Utils.DrawLine(xAdd - 0.05 * BaffRadius, 0, xAdd + 0.05 * BaffRadius, 0)
                    Utils.DrawLine(xAdd + 0.1 * BaffRadius, 0, xAdd + 1.1 * BaffRadius, 0)

                    Utils.DrawLine(xAdd, -1.1 * BaffRadius, xAdd, -0.1 * BaffRadius)
                    Utils.DrawLine(xAdd, -0.05 * BaffRadius, xAdd, 0.05 * BaffRadius)
                    Utils.DrawLine(xAdd, 0.1 * BaffRadius, xAdd, 1.1 * BaffRadius)

                End If
            End If
        End If
    End Sub

End Module
