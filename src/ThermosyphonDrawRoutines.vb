' Draws a schematic of a thermosyphon loop, with a column, a square exchanger box, the feed U-bend
' and the vapour return pipe, into a metafile or DXF file through the shared
' DrawSubroutines.Details state. DrawThermosyphon copies its arguments into that shared state and
' asks WorkOutMapping for a to-scale layout built from the three heights. When no layout fits, it
' falls back to a fixed layout that is not to scale. It then draws through DrawColumn and
' DrawExchanger, adds height dimensions through AddAnnotation, and records named regions in
' colEnv. The window it chose goes back to the caller through the ByRef gLeft, gTop, gXSize and
' gYSize arguments.
Imports LorreVio.STDrawings
Module ThermosyphonDrawRoutines
    ''' <summary>
    ''' Must run before the helpers below, because they read Drawing, Scale10 and the other shared
    ''' values from DrawSubroutines.Details, and only this function fills them. It returns the
    ''' CloseFile result in DXF mode, 0 once a named metafile has been passed to DeleteFile, or the
    ''' CreateFile code when no name was given.
    ''' </summary>
    Function DrawThermosyphon(ByRef DrawInst As ATVDrawUtils.EDRDraw, ByRef sMetaFileName As Object, ByRef Flags As SPDrawingFlags, ByRef Pens As SPPenDetails, ByRef Exch As SPExchanger, ByRef colEnv As Dictionary(Of String, SPEnvelope),
                              ByRef iUnits As Short, ByRef iDXF As Boolean, ByRef iDXFLayers() As Short, ByRef Thermosyphon As SPThermosyphon,
                              ByRef gLeft As Single, ByRef gTop As Single, ByRef gXSize As Single, ByRef gYSize As Single, ByRef colShellNozzles As List(Of SPNozzle), ByRef ExchTubes As SPTubes, ByRef Shell As SPCylinder, ByRef ExchProcess As SPProcessData) As Integer

        Dim iError As Integer
        Dim iResult As Integer
        Dim i As eDXFLayer ' LayerType
        Dim fmw As Single ' Font Max Width
        Dim X1 As Single
        Dim XMax As Single
        Dim YMin, YMax As Single
        Dim fWidthOfExchanger As Single
        Dim fHeightOfExchanger As Single
        Dim fWidthOfColumn As Single
        Dim fStartOfColumn As Single
        Dim fStartOfExchanger As Single
        Dim fGap As Single
        Dim X As Single
        Dim Y As Single
        Dim z As Single
        Dim fEnv As Single
        Dim nFont As Short
        Dim oldFont As Integer
        Dim fLiquidH As Single
        Dim fExchH As Single
        Dim fReturnH As Single
        Dim fDrawLiquidH As Single
        Dim fDrawExchH As Single
        Dim fDrawReturnH As Single
        Dim fTubeYPos As Single
        Dim fTubeSheetWD As Single
        Dim fPipeWidth As Single
        Dim AnnotateTubeSheet As Boolean
        Dim fScale As Single
        Dim lBottomOfBend As Single
        Dim fOtherHeight As Single
        Dim fPipeHeight As Single
        Dim AnnotateExchangerHeight As Boolean
        Dim fShellBtm As Single
        Dim fBottomOfExchanger As Single


        'Set the details in the global variable
        With DrawSubroutines.Details
            .DrawingFlags = Flags
            .Pens = Pens
            .Drawing = DrawInst
            .Exchanger = Exch
            .colEnv = colEnv
            .DXF = iDXF
            .Units = iUnits
            .DiagnosticFile = Flags.DiagnosticFile
            ' Copies layer numbers for every enum value from dxfDimensions up to 20, so the
            ' caller's iDXFLayers array must reach index 20.
            For i = eDXFLayer.dxfDimensions To 20
                .DXFLayer(i) = iDXFLayers(CInt(i))
            Next i
            .xAdd = 0.0#
            .yAdd = 0.0#
            fShellBtm = 0.0#


            .Drawing.ScaleDXFCoordinates = False 'set to false as we scale here

            'Create the metafile
            If sMetaFileName = Nothing Then
                iError = .Drawing.CreateFile()
            Else
                iError = .Drawing.CreateFile(CStr(sMetaFileName))
            End If

            ' Works out the mapping coordinates
            AnnotateExchangerHeight = WorkOutMapping(Thermosyphon, X1, XMax, YMin, YMax, fWidthOfExchanger, fHeightOfExchanger, fWidthOfColumn, fStartOfColumn, fStartOfExchanger, fPipeWidth, ExchTubes, Exch, Shell, ExchProcess, AnnotateTubeSheet, fTubeSheetWD, fScale)

            ' On False the layout below is used instead: a window with x from 0 to 1000 and y from
            ' -200 to 800, the column from 100 to 300 and the exchanger from 500 to 700.
            ' AnnotateTubeSheet comes back through WorkOutMapping's AnnotateExchangerHeight
            ' parameter, and fTubeSheetWD through its fWidth parameter.
            If AnnotateExchangerHeight = False Then
                'set drawing to nothing data, then draw
                X1 = 0
                XMax = 0
                YMin = 0
                YMax = 0
                fTubeSheetWD = 200
                fWidthOfColumn = 200
                fStartOfColumn = 100
                fStartOfExchanger = 500
                fPipeWidth = 20
                X1 = 0
                XMax = 1000
                YMax = 800
                YMin = -200

            Else
                ' fShellBtm leaves zero only when the window top is negative; it is the y of the
                ' dashed base line and the lower end of each height dimension.
                If YMax < 0 Then
                    fShellBtm = YMax
                End If
            End If
            ' WorkOutMapping sets fScale to 1 before any return, so these products equal the raw
            ' heights unless the layout was halved.
            fExchH = fScale * Thermosyphon.HeightOfExchangerInlet
            fLiquidH = fScale * Thermosyphon.HeightOfLiquidSurfaceInColumn
            fReturnH = fScale * Thermosyphon.HeightOfVapourReturnToColumn

            ' Scale10 is read by AddAnnotation to offset envelope boxes. With the fallback layout
            ' fGap is 10, giving X -10, z 1010, Y 810 and fEnv -210, so gXSize and gYSize are both
            ' 1020.
            .Scale10 = XMax / 80
            fGap = (XMax - X1) * 0.01
            X = X1 - fGap
            z = XMax + fGap
            Y = YMax + fGap
            fEnv = YMin - fGap

            'Set properties needed for drawing to VB6
            gLeft = X
            gTop = Y
            gXSize = Math.Abs(z - X)
            gYSize = Math.Abs(Y - fEnv)

            fmw = gXSize / 50 'Used to work out font width. Use same as used for labelling valves so sizes are consistent

            'Define the coordinates to map
            If .DrawingFlags.DrawInletOnLeft Then
                ' Passing z before X swaps the x bounds, and this is the only place
                ' DrawInletOnLeft changes the picture.
                .Drawing.Define_Mapping(X, fEnv, z, Y)
            Else
                .Drawing.Define_Mapping(z, fEnv, X, Y)
            End If

            'Create and select the fonts
            nFont = CShort(Math.Abs(Y - fEnv) / 30)
            ' The font height is a thirtieth of the window height, 34 for the fallback window; the
            ' returned handle is deleted later, after the stock font is reselected.
            oldFont = CreateAndSelectFontSize(nFont, 0, Nothing)

            'Draw the border and out to .Drawing
            If .DrawingFlags.DrawBorder Then
                .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfTitleBox)
                .Drawing.DrawBox(X1, YMin, XMax, YMax)
            End If

            'Draw on physical unit to .Drawing
            .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfPhysicalUnit)

            ' Base line from which all heights are measured, inset a twenty-fourth of the width
            ' from each side of the window.
            Utils.DashLine(X + gXSize / 24, fShellBtm, z - gXSize / 24, fShellBtm)

            ' 16/02/07
            'The columnheight is ABOVE the base of the column which is 0
            If AnnotateExchangerHeight Then
                fDrawLiquidH = fLiquidH
                fDrawExchH = fExchH
                fDrawReturnH = fReturnH
            Else 'Draw without dimensions
                ' The fixed heights keep the order inlet below liquid below return, the same order
                ' WorkOutMapping demands, so the pipework keeps its shape.
                .Drawing.WriteText(X1, YMax, "Thermosyphon heights not drawn to scale")
                fDrawLiquidH = 450
                fDrawExchH = 250
                fDrawReturnH = 550
            End If

            'Set the position of the column
            fPipeHeight = fDrawReturnH + gXSize / 5
            ' fPipeHeight is the top of the column walls: a fifth of the width above the return,
            ' capped at the window top, and raised above the liquid if needed. Fallback trace: 550
            ' + 204 = 754, which is under Y 810, so it stays.
            If fPipeHeight > Y Then
                fPipeHeight = Y
            End If
            If fDrawLiquidH > fPipeHeight Then
                fPipeHeight = fDrawLiquidH + gXSize / 20
                If fPipeHeight > Y Then
                    fPipeHeight = Y
                End If
            End If
            ' fOtherHeight is the straight wall length above the bottom dish, chosen so the dish
            ' bottom lands at fDrawExchH. Fallback: |754 - 250| - 100 = 404, so the dish runs from
            ' 350 down to 250. If the dish would end below zero, it is reset so the dish ends at
            ' zero when fPipeHeight is at least half the column width.
            fOtherHeight = Math.Abs(fPipeHeight - fDrawExchH) - 0.5 * fWidthOfColumn
            If fPipeHeight - fOtherHeight - 0.5 * fWidthOfColumn < 0 Then
                fOtherHeight = Math.Abs(fPipeHeight - 0.5 * fWidthOfColumn)
            End If
            ' Keeps the wall top above the liquid symbol, whose slanted ends rise fWidthOfColumn /
            ' 12 above the liquid line in DrawColumn.
            If fPipeHeight < fDrawLiquidH + fWidthOfColumn / 12 Then
                fPipeHeight = fDrawLiquidH + fWidthOfColumn / 12
            End If

            'Draw the column to .Drawing
            DrawColumn(X + fStartOfColumn, fWidthOfColumn, fPipeHeight, fOtherHeight, fDrawLiquidH)

            ' Lowest point of the column dish, where the feed pipe leaves the column.
            fBottomOfExchanger = fPipeHeight - fOtherHeight - 0.5 * fWidthOfColumn

            'Draw the Exchanger to Drawing
            DrawExchanger(X + fStartOfExchanger, fDrawExchH, fTubeSheetWD, fTubeSheetWD, .colEnv)
            ' Bottom of the exchanger box, where the feed pipe enters.
            lBottomOfBend = fDrawExchH

            ' The upright font is released only when not writing DXF, before the second font used
            ' for the dimension labels is made.
            If .DXF = False Then
                .Drawing.ObjectSelect(.Pens.AnyFont)
                .Drawing.ObjectDelete(oldFont)
            End If

            'Create and select the fonts
            oldFont = CreateAndSelectFontSize(nFont, 90, Nothing)

            ' 2/02/07
            'Draw on the tubes and tubesheet to .Drawing
            fTubeYPos = fBottomOfExchanger
            ' The horizontal run of the U-bend sits a twelfth of the width below the lower of the
            ' dish bottom and the exchanger bottom, but never below the window bottom. Fallback:
            ' min(250, 250) - 85 = 165.
            If lBottomOfBend < fTubeYPos Then
                fTubeYPos = lBottomOfBend
            End If
            fTubeYPos -= gXSize / 12
            If fTubeYPos < fEnv Then
                fTubeYPos = fEnv
            End If
            ' Each pipe is two parallel lines fPipeWidth apart, and the outer and inner walls stop
            ' half a width beyond or short of fTubeYPos so the corners meet. Fallback: walls at x
            ' 180 and 200 under the column centre 190, and at 580 and 600 under the exchanger
            ' centre 590.
            Utils.DrawLine(X + fStartOfColumn + 0.5 * fWidthOfColumn - 0.5 * fPipeWidth, fBottomOfExchanger, X + fStartOfColumn + 0.5 * fWidthOfColumn - 0.5 * fPipeWidth, fTubeYPos - 0.5 * fPipeWidth)
            Utils.DrawLine(X + fStartOfColumn + 0.5 * fWidthOfColumn + 0.5 * fPipeWidth, fBottomOfExchanger, X + fStartOfColumn + 0.5 * fWidthOfColumn + 0.5 * fPipeWidth, fTubeYPos + 0.5 * fPipeWidth)

            Utils.DrawLine(X + fStartOfColumn + 0.5 * fWidthOfColumn - 0.5 * fPipeWidth, fTubeYPos - 0.5 * fPipeWidth, X + fStartOfExchanger + 0.5 * fTubeSheetWD + 0.5 * fPipeWidth, fTubeYPos - 0.5 * fPipeWidth)
            Utils.DrawLine(X + fStartOfColumn + 0.5 * fWidthOfColumn + 0.5 * fPipeWidth, fTubeYPos + 0.5 * fPipeWidth, X + fStartOfExchanger + 0.5 * fTubeSheetWD - 0.5 * fPipeWidth, fTubeYPos + 0.5 * fPipeWidth)

            Utils.DrawLine(X + fStartOfExchanger + 0.5 * fTubeSheetWD - 0.5 * fPipeWidth, lBottomOfBend, X + fStartOfExchanger + 0.5 * fTubeSheetWD - 0.5 * fPipeWidth, fTubeYPos + 0.5 * fPipeWidth)
            Utils.DrawLine(X + fStartOfExchanger + 0.5 * fTubeSheetWD + 0.5 * fPipeWidth, lBottomOfBend, X + fStartOfExchanger + 0.5 * fTubeSheetWD + 0.5 * fPipeWidth, fTubeYPos - 0.5 * fPipeWidth)

            ' The vapour return leaves the column's right wall at the return height, runs to the
            ' exchanger centre line and drops to the top of the square box at lBottomOfBend +
            ' fTubeSheetWD.
            fTubeYPos = fDrawReturnH
            Utils.DrawLine(X + fStartOfColumn + fWidthOfColumn, fTubeYPos - 0.5 * fPipeWidth, X + fStartOfExchanger + 0.5 * fTubeSheetWD - 0.5 * fPipeWidth, fTubeYPos - 0.5 * fPipeWidth)
            Utils.DrawLine(X + fStartOfColumn + fWidthOfColumn, fTubeYPos + 0.5 * fPipeWidth, X + fStartOfExchanger + 0.5 * fTubeSheetWD + 0.5 * fPipeWidth, fTubeYPos + 0.5 * fPipeWidth)

            Utils.DrawLine(X + fStartOfExchanger + 0.5 * fTubeSheetWD - 0.5 * fPipeWidth, fTubeYPos - 0.5 * fPipeWidth, X + fStartOfExchanger + 0.5 * fTubeSheetWD - 0.5 * fPipeWidth, lBottomOfBend + fTubeSheetWD)
            Utils.DrawLine(X + fStartOfExchanger + 0.5 * fTubeSheetWD + 0.5 * fPipeWidth, fTubeYPos + 0.5 * fPipeWidth, X + fStartOfExchanger + 0.5 * fTubeSheetWD + 0.5 * fPipeWidth, lBottomOfBend + fTubeSheetWD)

            'Add dimensions to .Drawing
            If .DrawingFlags.DrawDimensions Then
                ' Each label shows the real height from Thermosyphon, not the drawn length, so in
                ' the fallback layout the numbers stay true even though the spacing does not.
                .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfDimensions)

                'Annotate Column
                If Math.Abs(fLiquidH) > 0.0001 Then
                    AddAnnotation((Thermosyphon.HeightOfLiquidSurfaceInColumn), fShellBtm, fDrawLiquidH, X + gXSize / 24, X + fStartOfColumn, X + gXSize / 18, fmw, X, fEnv, colEnv, "Liquid Surface")
                End If
                'Annoatte Exchanger inlet and outlet
                If Math.Abs(fExchH) > 0.0001 Then
                    AddAnnotation((Thermosyphon.HeightOfExchangerInlet), fShellBtm, fDrawExchH, X + fStartOfExchanger + fTubeSheetWD, X + fStartOfExchanger + fTubeSheetWD + gXSize / 18, X + fStartOfExchanger + fTubeSheetWD + gXSize / 24, fmw, X, fEnv, colEnv, "Exchanger Inlet")
                End If
                'Annotate Return
                If Math.Abs(fReturnH) > 0.0001 Then
                    AddAnnotation((Thermosyphon.HeightOfVapourReturnToColumn), fShellBtm, fDrawReturnH, X + fStartOfColumn + fWidthOfColumn, z - gXSize / 24, z - gXSize / 18, fmw, X, fEnv, colEnv, "Vapour Return")
                End If
                ' and if drawn to scale, annotate the exchanger 3/15/07
                If AnnotateTubeSheet Then
                    ' These two dimensions split the inlet-to-return rise into the exchanger's own
                    ' height and the gap above it. The second has no name, so AddAnnotation
                    ' records no envelope for it.
                    AddAnnotation(fHeightOfExchanger, fDrawExchH, fDrawExchH + fTubeSheetWD, X + fStartOfExchanger + fTubeSheetWD, X + fStartOfExchanger + fTubeSheetWD + gXSize / 18, X + fStartOfExchanger + fTubeSheetWD + gXSize / 24, fmw, X, fEnv, colEnv, "Exchanger Height")
                    AddAnnotation(Thermosyphon.HeightOfVapourReturnToColumn - (Thermosyphon.HeightOfExchangerInlet + fHeightOfExchanger), fDrawExchH + fTubeSheetWD, fDrawReturnH, X + fStartOfExchanger + fTubeSheetWD, X + fStartOfExchanger + fTubeSheetWD + gXSize / 18, X + fStartOfExchanger + fTubeSheetWD + gXSize / 24, fmw, X, fEnv, colEnv, "")
                End If
            End If

            'Tidy up

            If .DXF = False Then
                ' Releases the dimension font under the same DXF condition as the first font.
                .Drawing.ObjectSelect(.Pens.AnyFont)
                .Drawing.ObjectDelete(oldFont)
            End If

            ' In DXF mode the file is always closed; the weights file is only closed on the
            ' metafile path.
            If .DXF Then
                iResult = .Drawing.CloseFile()
                'and, back to normal cursor
                System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
            Else
                'Close or delete the metafile
                If sMetaFileName <> Nothing Then
                    ' With a name, the CloseFile result is then handed to DeleteFile and the
                    ' function returns 0; without one, the CreateFile code is returned.
                    iResult = .Drawing.CloseFile()
                Else
                    iResult = iError
                End If

                'Close the input weight if used
                If .WeightsFile > -1 Then
                    ' -1 marks that no file is open, so it is reset after FileClose and a later
                    ' call will not close it again.
                    FileClose(.WeightsFile)
                    .WeightsFile = -1
                End If

                'and, back to normal cursor
                System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow

                'if the file is metafile,
                If sMetaFileName <> Nothing Then
                    .Drawing.DeleteFile(iResult)
                    iResult = 0
                End If

            End If

            DrawThermosyphon = iResult

        End With 'DrawSubroutines.Details

    End Function

    'Draws the Column on the left hand side to the Main drawing
    Private Function DrawColumn(ByRef XStart As Single, ByRef fWidth As Single, ByRef yTop As Single, ByRef fHeight As Single, ByRef fLiquidH As Single) As Integer

        Dim i As Single

        ' yTop is the wall top and fHeight the straight wall length. A half ellipse with radius
        ' fWidth / 2, running from 180 to 360, closes the bottom at yTop - fHeight. The liquid
        ' symbol is a line over the middle three quarters with slanted ends rising fWidth / 12 to
        ' each wall. It is lifted to the wall bottom when the liquid is lower, so it never sits
        ' inside the dish.
        With DrawSubroutines.Details

            'Draw the Column
            Utils.DrawLine(XStart, yTop - fHeight, XStart, yTop)
            Utils.DrawLine(XStart + fWidth, yTop - fHeight, XStart + fWidth, yTop)
            Utils.DrawEllipse(0, 0.5 * fWidth, 0.5 * fWidth, 180, 360, XStart + 0.5 * fWidth, yTop - fHeight)

            If fLiquidH < yTop - fHeight Then
                i = yTop - fHeight
            Else
                i = fLiquidH
            End If
            Utils.DrawLine(XStart + fWidth / 8, i, XStart + 7 * fWidth / 8, i)
            Utils.DrawLine(XStart, i + fWidth / 12, XStart + fWidth / 8, i)
            Utils.DrawLine(XStart + 7 * fWidth / 8, i, XStart + fWidth, i + fWidth / 12)

        End With 'DrawSubroutines.Details

    End Function

    'Draws an Exchanger on the .Drawing that is spread from 2 points
    Private Function DrawExchanger(ByRef XStart As Single, ByRef yStart As Single, ByRef fWidth As Single, ByRef fHeight As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope)) As Integer

        ' Width and height are equal at the only call, so the box is a square of side
        ' fTubeSheetWD. The three text lines sit at 80, 50 and 20 percent of its height, and its
        ' extents are then stored in colEnv under "Thermosyphon Exchanger".
        With DrawSubroutines.Details.Drawing

            'Draw the box
            .DrawLine(XStart, yStart, XStart + fWidth, yStart)
            .DrawLine(XStart + fWidth, yStart, XStart + fWidth, yStart + fHeight)
            .DrawLine(XStart + fWidth, yStart + fHeight, XStart, yStart + fHeight)
            .DrawLine(XStart, yStart + fHeight, XStart, yStart)
            .WriteText(XStart + 0.05 * fWidth, yStart + 0.8 * fHeight, "Right mouse")
            .WriteText(XStart + 0.05 * fWidth, yStart + 0.5 * fHeight, "click to see")
            .WriteText(XStart + 0.05 * fWidth, yStart + 0.2 * fHeight, "exchanger")

        End With 'DrawSubroutines.Details.Drawing

        'Add the coordinates to colEnv
        AddDetailsToEnvelope(colEnv, XStart, XStart + fWidth, yStart + fHeight, yStart, "Thermosyphon Exchanger", 0, 0, 0, 0, "", "Thermosyphon Exchanger")

    End Function

    ''' <summary>
    ''' Draws a dashed leader at Y2 from xStart1 to xStart2, and a vertical dimension at XMid
    ''' between Y1 and Y2 in either order, labelled with DataValue. The parameter named fEnv
    ''' receives the caller's fmw, and gLeft receives its X.
    ''' </summary>
    Private Function AddAnnotation(ByRef DataValue As Single, ByRef Y1 As Single, ByRef Y2 As Single, ByRef xStart1 As Single, ByRef xStart2 As Single, ByRef XMid As Single, ByRef fEnv As Single,
                                    ByRef gLeft As Single, ByRef gBottom As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), Optional ByRef sIdent As String = "") As Integer

        With DrawSubroutines.Details

            'Draw the transfer line from the column
            Utils.DashLine(xStart1, Y2, xStart2, Y2)

            'Draw the reboiler return to the Drawing
            If DataValue < 0 Then 'must draw in red
                ' Negative values are shown in red, and black is set again right after the
                ' dimension so later text is not affected.
                DrawSubroutines.Details.Drawing.SetTextColor(RGB(255, 0, 0))
            End If
            ' VerticalDimension is always given the lower y first.
            If Y1 < Y2 Then
                Utils.VerticalDimension(XMid, Y1, Y2, DataValue, True, "", False, 0)
            Else
                Utils.VerticalDimension(XMid, Y2, Y1, DataValue, True, "", False, 0)
            End If
            If DataValue < 0 Then
                DrawSubroutines.Details.Drawing.SetTextColor(RGB(0, 0, 0)) 'return to black
            End If

        End With 'DrawSubroutines.Details

        'Add the coordinates to colEnv
        If sIdent <> "" Then
            ' The envelope is 2 * fEnv wide and 4 * fEnv tall around the dimension midpoint,
            ' shifted by gLeft and by a quarter of Scale10. Fallback liquid label: XMid 46.7, fEnv
            ' 20.4, Scale10 12.5 and gLeft -10 give x from 13.1 to 53.9 and y from 184.2 to 265.8.
            AddDetailsToEnvelope(colEnv, XMid - fEnv - 0.25 * DrawSubroutines.Details.Scale10 + gLeft, XMid + fEnv - 0.25 * DrawSubroutines.Details.Scale10 + gLeft, 2 * fEnv + (Y1 + Y2) / 2, -2 * fEnv + (Y1 + Y2) / 2, sIdent, 0, 0, 0, 0, "", sIdent)
        End If

    End Function

    ''' <summary>
    ''' Returns True with a to-scale layout, or False when the heights cannot be drawn. Outputs are
    ''' written as it goes, so on False some are left partly set, and the caller then replaces the
    ''' layout values. AnnotateExchangerHeight is set True only when a real exchanger height is
    ''' found.
    ''' </summary>
    Private Function WorkOutMapping(ByRef Thermosyphon As SPThermosyphon, ByRef XMin As Single, ByRef XMax As Single, ByRef YMin As Single, ByRef YMax As Single, ByRef fWidthOfExchanger As Single, ByRef fHeightOfExchanger As Single,
                                    ByRef fWidthOfColumn As Single, ByRef fStartOfColumn As Single, ByRef fStartOfExchanger As Single, ByRef fPipeWidth As Single, ByRef ExchTubes As SPTubes, ByRef Exch As SPExchanger, ByRef Shell As SPCylinder, ByRef ExchProcess As SPProcessData, ByRef AnnotateExchangerHeight As Boolean, ByRef fWidth As Single, ByRef fScale As Single) As Boolean
        'This function will work out the mapping coordinates

        Dim nTopOfColumn As Single
        Dim lBottomOfBend As Single
        Dim VerticalDistance As Single

        ' Set before any return, so a rejected layout still gives the caller a scale of 1.
        fScale = 1

        With Thermosyphon
            ' The column top is the higher of the liquid surface and the vapour return. The inlet
            ' may not be above it, and neither height may be below the inlet.
            nTopOfColumn = .HeightOfLiquidSurfaceInColumn
            If .HeightOfVapourReturnToColumn > nTopOfColumn Then
                nTopOfColumn = .HeightOfVapourReturnToColumn
            End If

            If .HeightOfExchangerInlet > nTopOfColumn Then
                Return False
            End If

            lBottomOfBend = .HeightOfExchangerInlet
            If .HeightOfLiquidSurfaceInColumn < lBottomOfBend Or .HeightOfVapourReturnToColumn < lBottomOfBend Then
                Return False
            End If

            ' The layout unit fWidth is two thirds of the inlet-to-return rise. Inlet 1000 and
            ' return 4000 give fWidth 2000 and XMax 10000, with a window from -2000 to 8000. The
            ' column is 2000 wide at 1000, the exchanger starts at 5000, and pipes are 200 wide.
            ' Equal inlet and return would make fWidth 0 and every x extent 0, so they are rejected.
            VerticalDistance = Math.Abs(.HeightOfVapourReturnToColumn - .HeightOfExchangerInlet)
            If VerticalDistance = 0 Then
                Return False
            End If

            'Now draw
            fWidth = (2 * VerticalDistance) / 3
            fWidthOfExchanger = fWidth
            AnnotateExchangerHeight = True
            'Dont need to worry about the hotside and dummy sides for the thermosiphon, as no legs.
            If ExchTubes.TubeLength > 0 And Not (Exch.Horizontal) And ExchProcess.HotSide = eSPProcessSide.pShellside Then
                fHeightOfExchanger = ExchTubes.TubeLength
                If Shell.Diameter > 0 Then
                    fWidthOfExchanger = Shell.Diameter + (2 * Shell.Thickness)
                End If
            ElseIf Shell.Diameter > 0 And (Exch.Horizontal) And (ExchProcess.HotSide = eSPProcessSide.pTubeSide) Then
                fHeightOfExchanger = Shell.Diameter + (2 * Shell.Thickness)
                If ExchTubes.TubeLength > 0 Then
                    fWidthOfExchanger = ExchTubes.TubeLength
                End If
            Else
                fHeightOfExchanger = (2 * VerticalDistance) / 3
                AnnotateExchangerHeight = False
            End If

            fWidthOfColumn = fWidth
            fStartOfColumn = 0.5 * fWidth
            fStartOfExchanger = 2.5 * fWidth
            fPipeWidth = 0.1 * fWidth

            ' The window spans five fWidth units each way: x from 0, and y from 1.5 units below
            ' the inlet to 3.5 units above it.
            XMin = 0
            XMax = 5 * fWidth
            YMax = .HeightOfExchangerInlet + 3.5 * fWidth
            YMin = .HeightOfExchangerInlet - 1.5 * fWidth

            ' Default result; the checks below can still return False.
            WorkOutMapping = True

            'Check inside the tollerenace zone
            If YMax < nTopOfColumn Then
                ' The window is moved up to 10% over the column top and rejected if it no longer
                ' reaches down to the inlet. Example: inlet 1000, return 1300 and liquid 5000 give
                ' fWidth 200 and YMax 1700. Raising gives a window from 4500 to 5500, which is
                ' above the inlet, so the result is False.
                YMax = 1.1 * nTopOfColumn
                YMin = YMax - 5 * fWidth
                If YMin > lBottomOfBend Or .HeightOfExchangerInlet + 1.5 * fWidth > YMax Then
                    Return False
                End If
            ElseIf YMin > lBottomOfBend Then
                YMin = lBottomOfBend
                YMax = YMin + 5 * fWidth
                If YMax < nTopOfColumn Or .HeightOfExchangerInlet + 1.5 * fWidth > YMax Then
                    Return False
                End If

            ' With the window already reaching the column top, all three heights must lie inside
            ' it.
            ElseIf .HeightOfExchangerInlet < YMin Or .HeightOfExchangerInlet > YMax Or
                    .HeightOfLiquidSurfaceInColumn < YMin Or .HeightOfLiquidSurfaceInColumn > YMax Or
                    .HeightOfVapourReturnToColumn < YMin Or .HeightOfVapourReturnToColumn > YMax Then
                Return False
            ElseIf YMax > 32000 Or XMax > 32000 Then
                'Try and make it smaller
                fScale = 0.5
                ' Only reached when the window did not need moving and passed the range check. The
                ' window and all x layout values are halved once, and the caller multiplies the
                ' heights by the same fScale. fHeightOfExchanger stays unscaled because it is only
                ' used as a label value.
                XMin = fScale * XMin
                XMax = fScale * XMax
                YMin = fScale * YMin
                YMax = fScale * YMax
                fWidthOfColumn = fScale * fWidthOfColumn
                fStartOfColumn = fScale * fStartOfColumn
                fStartOfExchanger = fScale * fStartOfExchanger
                fPipeWidth = fScale * fPipeWidth
                fWidth = fScale * fWidth
            End If
        End With


    End Function


End Module
