' Draws one full support plate view: the plate outline, tie rod holes and their label, bundle
' runners, sealing strips, a sample tube hole pattern, two arrows and optional dimension and
' centre lines. FullSupportPlate drives the other routines in a fixed order, passing xAdd so the
' view sits at a horizontal offset. The routines draw through the shared Drawsubroutines.Details
' object and scale symbols by the module-level XSize. Several of them switch the DXF layer or the
' selected brush while drawing and set them back afterwards.
Option Strict Off
Option Explicit On

Imports System.Math

Imports ATVTubeLayoutDataEditor
Imports AspenTech.EDR.Resources
Imports BelneLia.EDR.Drawing

Partial Module BLDrawRoutines

#Region "Private Methods"

    ''' <summary>
    ''' Draws one cell of the tube pattern with its reference hole at (xAdd + TubeXPosition,
    ''' TubeYPosition): three or four hole circles joined by pitch lines, shaped by TubeLayout (30,
    ''' 45, 60 or 90); any other value draws no pattern. When LastSection is nonzero it also adds a
    ''' leader, an arrowhead and a count label.
    ''' </summary>
    Private Sub DrawTubeHoles(ByRef xAdd As Single, ByRef TubeP As Single, ByRef TubeLayout As Short, ByRef TubeHoleDiameter As Single, ByRef TubeXPosition As Single, ByRef TubeYPosition As Single, ByRef LastSection As Short, ByRef NumberOfTubes As Short)
        Dim x(3) As Single
        Dim y(3) As Single
        Dim vs1, OrigLayer As Short
        Dim RadTubeP, TubeX As Single, TubeY As Single, TubeNH As Single, TubeHR, TubeTR As Single
        Dim Details As SPDrawingDetails

        Details = Drawsubroutines.Details

        ' The radius has a floor so the sample stays visible: below 0.004*XSize the radius is
        ' raised and the pitch replaced by 0.01*XSize. For example, XSize 1000 and hole diameter 6
        ' give radius 3 < 4, so the radius becomes 4 and the pitch 10.
        TubeHR = 0.5 * TubeHoleDiameter
        If TubeHR < 0.004 * XSize Then
            TubeHR = 0.004 * XSize
            RadTubeP = 0.01 * XSize

        Else
            RadTubeP = TubeP
        End If

        TubeX = xAdd + TubeXPosition
        TubeY = TubeYPosition
        Select Case TubeLayout
            Case 30
                ' At 30 degrees the two neighbours sit p/2 above and below at horizontal distance
                ' sqrt(p² - (p/2)²); p = 10 gives NH = 5 and TR ≈ 8.66, so all three holes are 10
                ' apart.
                TubeNH = 0.5 * RadTubeP
                TubeTR = Sqrt(RadTubeP ^ 2 - TubeNH ^ 2)
                TubeNH = TubeNH
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX, TubeY)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX + TubeTR, TubeY + TubeNH)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX + TubeTR, TubeY - TubeNH)
                'Draw Lines to form equilateral triangle,always a rotated equilateral triangle
                Call DrawLine(1 * TubeX, 1 * TubeY, TubeX + TubeTR, TubeY + TubeNH)
                Call DrawLine(TubeX + TubeTR, TubeY + TubeNH, TubeX + TubeTR, TubeY - TubeNH)
                Call DrawLine(TubeX + TubeTR, TubeY - TubeNH, 1 * TubeX, 1 * TubeY)
            Case 45
                ' At 45 degrees each neighbour is p/√2 off in both x and y (p = 10 gives 7.07), so
                ' the four holes form a diamond with sides of length p.
                TubeTR = Sqrt(RadTubeP ^ 2 / 2)
                TubeNH = TubeTR
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX, TubeY)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX + TubeTR, TubeY + TubeNH)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX + 2 * TubeTR, TubeY)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX + TubeTR, TubeY - TubeNH)
                'Draw Lines to form a rotated square
                Call DrawLine(1 * TubeX, 1 * TubeY, TubeX + TubeTR, TubeY + TubeNH)
                Call DrawLine(TubeX + TubeTR, TubeY + TubeNH, TubeX + 2 * TubeTR, 1 * TubeY)
                Call DrawLine(TubeX + 2 * TubeTR, 1 * TubeY, TubeX + TubeTR, TubeY - TubeNH)
                Call DrawLine(TubeX + TubeTR, TubeY - TubeNH, 1 * TubeX, 1 * TubeY)
            Case 60
                ' At 60 degrees the triangle has a horizontal top side of length p and its third
                ' hole lies sqrt(p² - (p/2)²) below that side's midpoint.
                TubeTR = 0.5 * RadTubeP
                TubeNH = Sqrt(RadTubeP ^ 2 - TubeTR ^ 2)
                TubeTR = TubeTR
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX, TubeY)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX + 2 * TubeTR, TubeY)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX + TubeTR, TubeY - TubeNH)
                'Draw Lines to form equilateral triangle
                Call DrawLine(1 * TubeX, 1 * TubeY, TubeX + 2 * TubeTR, 1 * TubeY)
                Call DrawLine(TubeX + 2 * TubeTR, 1 * TubeY, TubeX + TubeTR, TubeY - TubeNH)
                Call DrawLine(TubeX + TubeTR, TubeY - TubeNH, 1 * TubeX, 1 * TubeY)
            Case 90
                ' At 90 degrees the square of side p extends left of and below the reference hole.
                TubeTR = RadTubeP
                TubeNH = TubeTR
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX, TubeY)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX - TubeTR, TubeY)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX - TubeTR, TubeY - TubeNH)
                Call Details.Drawing.DrawEllipse(0, TubeHR, TubeHR, 0, 360, TubeX, TubeY - TubeNH)
                'Draw Square
                Call DrawLine(1 * TubeX, 1 * TubeY, TubeX - TubeTR, 1 * TubeY)
                Call DrawLine(TubeX - TubeTR, 1 * TubeY, TubeX - TubeTR, TubeY - TubeNH)
                Call DrawLine(TubeX - TubeTR, TubeY - TubeNH, 1 * TubeX, TubeY - TubeNH)
                Call DrawLine(1 * TubeX, TubeY - TubeNH, 1 * TubeX, 1 * TubeY)
        End Select
        ' The label is only drawn for the last section; the current layer is saved, switched to
        ' the dimensions layer, and restored once the arrowhead is done.
        If LastSection <> 0 Then
            OrigLayer = Details.Drawing.DXFLayer
            Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)

            Call DrawLine(TubeX + 3 * TubeHR, TubeY + 3 * TubeHR, TubeX + 3 * TubeHR + XSize / 15, TubeY + 3 * TubeHR + XSize / 15)
            ' The count is doubled when RearType is "U", so 50 tubes are labelled "100 Tubeholes".
            If Details.Exchanger.RearType = "U" Then vs1 = 2 Else vs1 = 1
            Call WriteTextAlign(0, 8, TubeX + 3 * TubeHR + XSize / 15, TubeY + 3 * TubeHR + XSize / 15, TubeX + 3 * TubeHR + XSize / 15, TubeY + 3 * TubeHR + XSize / 15, CStr(CShort(vs1 * NumberOfTubes)) & " Tubeholes")
            ' The arrowhead is a triangle at the start of the leader, closed by repeating the
            ' first point as the fourth vertex.
            x(0) = TubeX + 3 * TubeHR
            y(0) = TubeY + 3 * TubeHR
            x(1) = TubeX + 3 * TubeHR + 0.0025 * XSize
            y(1) = TubeY + 3 * TubeHR + 0.005 * XSize
            x(2) = TubeX + 3 * TubeHR + 0.005 * XSize
            y(2) = TubeY + 3 * TubeHR + 0.0025 * XSize
            x(3) = x(0)
            y(3) = y(0)
            ' It is filled with code 20 in DXF or the black brush on screen, then the selection
            ' goes back to 21 or the white brush so later shapes are not filled.
            If Details.DXF Then
                Call Details.Drawing.ObjectSelect(20)
            Else
                Call Details.Drawing.ObjectSelect(Details.Pens.BlackBrush)
            End If
            Call DrawPolygon(4, x, y)
            If Details.DXF Then
                Call Details.Drawing.ObjectSelect(21)
            Else
                Call Details.Drawing.ObjectSelect(Details.Pens.WhiteBrush)
            End If
            Details.Drawing.DXFLayer = OrigLayer
        End If
        ' Only the local reference is cleared; Drawsubroutines.Details is untouched.
        Details = Nothing
    End Sub

    ''' <summary>
    ''' Strip centres are measured from the plate centre, so the origin is shifted by xAdd for the
    ''' loop and then shifted back by the same amount.
    ''' </summary>
    Private Sub DrawSealingStrips(ByRef colSealingStrips As List(Of SPSealingStrip), ByRef xAdd As Single)
        ChangeOrigin(xAdd, 0)
        For Each objSealingStrip As SPSealingStrip In colSealingStrips
            DrawRotatedBox(objSealingStrip.XCoordCentre, objSealingStrip.YCoordCentre, objSealingStrip.Width, objSealingStrip.Thickness, objSealingStrip.DegreesFromVertical)
        Next
        ChangeOrigin(-xAdd, 0)
    End Sub

    ''' <summary>
    ''' Same origin shift and restore as for sealing strips, applied to the runners.
    ''' </summary>
    Private Sub DrawBundleRunners(ByRef colBundleRunners As List(Of SPBundleRunner), ByRef xAdd As Single)
        ChangeOrigin(xAdd, 0)
        For Each objBundleRunner As SPBundleRunner In colBundleRunners
            DrawRotatedBox(objBundleRunner.XCoordCentre, objBundleRunner.YCoordCentre, objBundleRunner.Width, objBundleRunner.Thickness, objBundleRunner.DegreesFromVertical)
        Next
        ChangeOrigin(-xAdd, 0)
    End Sub

    ''' <summary>
    ''' Picks one tie rod to label and writes the total rod count beside it. The rod is chosen with
    ''' the same filter as DrawTieRodHoles. Among rods inside the square of half-side Rad with x
    ''' &gt;= 0 and y &gt; MinY, the one with the lowest y is taken. The search starts at sngYRef =
    ''' Rad, so if no rod qualifies the label is placed at (xAdd, Rad).
    ''' </summary>
    Private Sub AnnotateTieRodHoles(ByRef colTierods As List(Of SPTieRod), ByRef Rad As Single, ByRef xAdd As Single, ByRef TieRodD As Single, ByRef LastSection As Short, ByRef MinY As Single, ByRef Orientation As mEnums.eBaffleOrienatation, ByRef Inside As Short, ByRef Sing As Short, ByRef LowerLimit As Single, ByRef UpperLimit As Single)
        Dim objTieRod As SPTieRod
        Dim TieRodRad As Single
        Dim OrigLayer As Short
        Dim x() As Single
        Dim y() As Single
        x = New Single(3) {}
        y = New Single(3) {}
        Dim sngXRef, sngYRef, RxY, sngINS, sngXINS, sngYINS As Single

        TieRodRad = Rad
        ' The marker offset is half the rod diameter, with a floor of 0.003*XSize.
        If TieRodD < 0.006 * XSize Then
            sngINS = 0.003 * XSize
        Else
            sngINS = 0.5 * TieRodD
        End If
        sngYRef = TieRodRad
        'Find the Inmost to annotate it,YPosition = True Yposition

        For Each objTieRod In colTierods

            If Abs(objTieRod.XPosition) <= TieRodRad And Abs(objTieRod.YPosition) <= TieRodRad Then
                ' On screen every rod inside the square qualifies; in DXF output a rod must also
                ' pass Check against the orientation and limits, because the condition parses as
                ' (Not DXF) Or (DXF And Check(...)).
                If Not Details.DXF Or Details.DXF And Check(objTieRod.XPosition, objTieRod.YPosition, Orientation, Inside, Sing, LowerLimit, UpperLimit) Then

                    If objTieRod.YPosition < sngYRef And objTieRod.XPosition >= 0 And objTieRod.YPosition > MinY Then
                        sngXRef = objTieRod.XPosition
                        sngYRef = objTieRod.YPosition
                    End If
                End If
            End If
        Next

        sngXRef = xAdd + sngXRef
        sngXINS = sngXRef
        sngYINS = sngYRef

        ' With Option Strict Off, the comparison gives -1 or 0, and And-ing it with LastSection
        ' leaves nonzero only when LastSection is nonzero and the list is not empty.
        If LastSection And colTierods.Count <> 0 Then

            OrigLayer = Drawsubroutines.Details.Drawing.DXFLayer
            Drawsubroutines.Details.Drawing.DXFLayer = Drawsubroutines.Details(STDrawings.eDXFLayer.dxfDimensions)

            ' The leader starts sngINS right of and below the chosen rod centre and runs down and
            ' right by XSize/20; the text is anchored at its end.
            If sngXRef - xAdd < 0.001 And sngYRef < 0.001 Then
                Call DrawLine(sngXRef + sngINS, sngYRef - sngINS, sngXRef + sngINS + XSize / 20, sngYRef - sngINS - XSize / 20)
                Call WriteTextAlign(0, 0, sngXRef + sngINS + XSize / 20, sngYRef - sngINS - XSize / 20, sngXRef + sngINS + XSize / 20, sngYRef - sngINS - XSize / 20, CStr(colTierods.Count) & " Tierod Holes")
            Else
                Call DrawLine(sngXRef + sngINS, sngYRef - sngINS, sngXRef + sngINS + XSize / 20, sngYRef - sngINS - XSize / 20)
                Call WriteTextAlign(0, 0, sngXRef + sngINS + XSize / 20, sngYRef - sngINS - XSize / 20, sngXRef + sngINS + XSize / 20, sngYRef - sngINS - XSize / 20, CStr(colTierods.Count) & " Tierod Holes")
            End If
            ' The arrowhead is built like the tube hole one but points down and right, and uses
            ' the same fill and reset.
            x(0) = sngXRef + sngINS
            y(0) = sngYRef - sngINS
            x(1) = sngXRef + sngINS + 0.0025 * XSize
            y(1) = sngYRef - sngINS - 0.005 * XSize
            x(2) = sngXRef + sngINS + 0.005 * XSize
            y(2) = sngYRef - sngINS - 0.0025 * XSize
            x(3) = x(0)
            y(3) = y(0)
            If Details.DXF Then
                Call Details.Drawing.ObjectSelect(20)
            Else
                Call Details.Drawing.ObjectSelect(Details.Pens.BlackBrush)
            End If
            Call DrawPolygon(4, x, y)
            If Details.DXF Then
                Call Details.Drawing.ObjectSelect(21)
            Else
                Call Details.Drawing.ObjectSelect(Details.Pens.WhiteBrush)
            End If

            Drawsubroutines.Details.Drawing.DXFLayer = OrigLayer
        End If

    End Sub

    ''' <summary>
    ''' Draws a filled circle of radius sngINS at each tie rod that passes the square and Check
    ''' filter, shifted right by xAdd.
    ''' </summary>
    Private Sub DrawTieRodHoles(ByRef colTierods As List(Of SPTieRod), ByRef Rad As Single, ByRef xAdd As Single, ByRef TieRodD As Single, ByRef LastSection As Short, ByRef MinY As Single, ByRef Orientation As mEnums.eBaffleOrienatation, ByRef Inside As Short, ByRef Sing As Short, ByRef LowerLimit As Single, ByRef UpperLimit As Single)
        Dim objTieRod As SPTieRod
        Dim sngINS, InsFound As Single
        Dim TieRodRad As Single
        Dim sngXRef, sngYRef As Single
        Dim x(3) As Single
        Dim y(3) As Single

        TieRodRad = Rad
        If TieRodD < 0.006 * XSize Then

            sngINS = 0.003 * XSize

        Else
            sngINS = 0.5 * TieRodD

        End If

        InsFound = sngINS
        sngYRef = TieRodRad

        ' The brush is selected once before the loop so every circle is filled, and reset after
        ' it.
        If Details.DXF Then
            Call Details.Drawing.ObjectSelect(20)
        Else
            Call Details.Drawing.ObjectSelect(Details.Pens.BlackBrush)
        End If
        For Each objTieRod In colTierods

            If Abs(objTieRod.XPosition) <= TieRodRad And Abs(objTieRod.YPosition) <= TieRodRad Then
                If Not Details.DXF Or Details.DXF And Check(objTieRod.XPosition, objTieRod.YPosition, Orientation, Inside, Sing, LowerLimit, UpperLimit) Then
                    Details.Drawing.DrawEllipse(0, sngINS, sngINS, 0, 360, xAdd + objTieRod.XPosition, objTieRod.YPosition)
                    If objTieRod.YPosition < sngYRef And objTieRod.XPosition >= 0 And objTieRod.YPosition > MinY Then
                        sngXRef = objTieRod.XPosition
                        sngYRef = objTieRod.YPosition
                    End If
                End If
            End If
        Next

        If Details.DXF Then
            Call Details.Drawing.ObjectSelect(21)
        Else
            Call Details.Drawing.ObjectSelect(Details.Pens.WhiteBrush)
        End If

    End Sub

    ''' <summary>
    ''' Draws the plate circle on the support plate layer and then calls the tie rod, runner, strip
    ''' and tube hole routines in turn. The tie rod routines get limits of plus or minus BaffRadius,
    ''' MinY = -BaffRadius, parallel orientation, Inside = -1 and Sing = 0. The tube sample's
    ''' reference hole is placed at (0.25*BaffRadius, 0.25*BaffRadius) from the plate centre. Arrows
    ''' and dimensions are added after these calls.
    ''' </summary>
    Private Sub FullSupportPlate(ByRef xAdd As Single, ByRef Title As String, ByRef BaffleThickness As Single, ByRef BaffleDiameter As Single, ByRef InletLeft As Boolean, ByRef TubePitch As Single, ByRef TubeLayout As Short, ByRef TubeHoleDiameter As Single, ByRef NumberOfTubes As Short, ByRef TubeXPosition As Single, ByRef TubeYPosition As Single, ByRef NumberOfTierods As Short, ByRef colTierods As List(Of SPTieRod), ByRef colBundleRunners As List(Of SPBundleRunner), ByRef colSealingStrips As List(Of SPSealingStrip), ByRef TieRodD As Single, ByRef LastSection As Short, ByRef Square As Short)

        Dim x(3) As Single
        Dim y(3) As Single

        Drawsubroutines.Details.Drawing.DXFLayer = Drawsubroutines.Details(STDrawings.eDXFLayer.dxfSupportPlate)
        Drawsubroutines.Details.Drawing.DrawEllipse(0, BaffRadius, BaffRadius, 0, 360, xAdd, 0)

        'Draw TieRod Hole
        Call DrawTieRodHoles(colTierods, BaffRadius, xAdd, 1 * TieRodD, LastSection, -BaffRadius, mEnums.eBaffleOrienatation.bParallel, -1, 0, -BaffRadius, BaffRadius)


        'Annotate TieRod Hole
        Call AnnotateTieRodHoles(colTierods, BaffRadius, xAdd, 1 * TieRodD, LastSection, -BaffRadius, mEnums.eBaffleOrienatation.bParallel, -1, 0, -BaffRadius, BaffRadius)

        'Draw BundleRunners
        Call DrawBundleRunners(colBundleRunners, xAdd)

        'Draw SealingStrips
        Call DrawSealingStrips(colSealingStrips, xAdd)

        'Draw TubeHoles
        Call DrawTubeHoles(xAdd, TubePitch, TubeLayout, TubeHoleDiameter, 0.25 * BaffRadius, 0.25 * BaffRadius, LastSection, NumberOfTubes)

        'Draw Horizontal Arrow
        x(0) = xAdd + 10 * Sin(0.7853981633974475)
        ' The top arrow has its tip pointing down 10*sin(π/4) ≈ 7.07 below the plate edge, and its
        ' base spans the same 7.07 either side of the centre line.
        y(0) = BaffRadius
        x(1) = xAdd
        y(1) = BaffRadius - 10 * Sin(0.7853981633974475)
        x(2) = xAdd - 10 * Sin(0.7853981633974475)
        y(2) = y(0)

        ' In DXF the triangle is drawn with fill code 21 and its two slanted sides are then
        ' redrawn with code 10; on screen it uses whatever brush is selected.
        If Details.DXF Then
            Call Details.Drawing.ObjectSelect(21)
        End If
        Call DrawPolygon(3, x, y)

        If Details.DXF Then
            Call Details.Drawing.ObjectSelect(10)
            Call DrawLine(x(0), y(0), x(1), y(1))
            Call DrawLine(x(1), y(1), x(2), y(2))
        End If

        'Draw Vertical Arrow
        x(0) = xAdd + 10 * Sin(0.7853981633974475)
        ' The bottom arrow mirrors the top one, its tip pointing up from y = -BaffRadius.
        y(0) = -BaffRadius
        x(1) = xAdd
        y(1) = -BaffRadius + 10 * Sin(0.7853981633974475)
        x(2) = xAdd - 10 * Sin(0.7853981633974475)
        y(2) = y(0)

        If Details.DXF Then
            Call Details.Drawing.ObjectSelect(21)
        End If

        Call DrawPolygon(3, x, y)

        If Details.DXF Then
            Call Details.Drawing.ObjectSelect(10)
        Else
            ' On screen the flat bases of both arrows, at y = BaffRadius and y = -BaffRadius, are
            ' overdrawn in white before the pen is switched to NewPen.
            Call Details.Drawing.ObjectSelect(Details.Pens.WhitePen)
            Call DrawLine(1 * x(0), -1 * y(0), 1 * x(2), -1 * y(0))
            Call DrawLine(1 * x(0), 1 * y(0), 1 * x(2), 1 * y(0))
            Call Details.Drawing.ObjectSelect(Details.Pens.NewPen)
        End If


        ' The layer is left on dimensions after this routine.
        Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)

        If Details.DrawingFlags.DrawDimensions Then


            ' Extension lines at the top and bottom of the plate run from the fixed x of
            ' -1.25*BaffRadius to the plate centre x.
            Call DrawLine(-1.25 * BaffRadius, -1 * BaffRadius, xAdd, -1 * BaffRadius)
            Call DrawLine(-1.25 * BaffRadius, 1 * BaffRadius, xAdd, 1 * BaffRadius)

            ' The title and thickness text are placed below the plate at 1.5 and 1.75 times the
            ' radius.
            Call WriteTextAlign(6, 8, xAdd, -1.5 * BaffRadius, xAdd, -1.5 * BaffRadius, Title)
            Call WriteAValue1(BaffleThickness, " Thick", xAdd, -1.75 * BaffRadius, False, False, 6, 8, 0, "", 0, True)

            ' The centre lines are dashed by hand: each axis has segments spanning ±1.1*BaffRadius
            ' with gaps between 0.05 and 0.1 radii from the centre.
            DrawLine(xAdd - 1.1 * BaffRadius, 0, xAdd - 0.1 * BaffRadius, 0)
            DrawLine(xAdd - 0.05 * BaffRadius, 0, xAdd + 0.05 * BaffRadius, 0)
            DrawLine(xAdd + 0.1 * BaffRadius, 0, xAdd + 1.1 * BaffRadius, 0)

            DrawLine(xAdd, -1.1 * BaffRadius, xAdd, -0.1 * BaffRadius)
            DrawLine(xAdd, -0.05 * BaffRadius, xAdd, 0.05 * BaffRadius)
            DrawLine(xAdd, 0.1 * BaffRadius, xAdd, 1.1 * BaffRadius)

        End If

    End Sub

#End Region

End Module
