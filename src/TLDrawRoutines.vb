Imports ATVDrawUtils
Imports ATVDB2Exchanger
Imports BelneLia.EDR.Drawing

Module TLDrawRoutines
    ''' <summary>
    ''' Drawing extents in model units, which are the units of the shell dimensions (the titles
    ''' divide them by 25.4 to print inches). DrawTLPicture sets them, its later steps read them,
    ''' and they keep their values between calls.
    ''' </summary>
    Private stTop, sLeft, sRight, sBottom As Single
    ''' <summary>
    ''' Pi to 14 decimals, used to turn nozzle angles from degrees into radians and arctangents back
    ''' into degrees.
    ''' </summary>
    Const fpi As Double = 3.14159265358979

    ''' <summary>
    ''' Entry point. When sMetaFileName is Nothing it draws on the screen surface and returns the
    ''' CreateFile result. Otherwise it writes the file, closes it, passes the CloseFile result to
    ''' DeleteFile and returns 0. gLeft, gTop, gXSize and gYSize are outputs. The details object's
    ''' Pens.ThickPen is replaced during the call and set to Pens.NewPen at the end.
    ''' </summary>
    Function DrawTLPicture(ByRef m_DataSource As SPDataset, ByRef sMetaFileName As Object, ByRef DrawInst As EDRDraw, ByRef Pens As SPPenDetails, ByRef Flags As SPDrawingFlags, ByRef Shell As SPCylinder, ByRef colNozzles As List(Of SPNozzle), ByRef ExchTubes As SPTubes, ByRef colTubeLines As List(Of SPTubeLine), ByRef colTierods As List(Of SPTieRod), ByRef colBaffleSupportPlates As List(Of SPBaffleSupportPlate), ByRef colPassRegions As List(Of SPPassRegion), ByRef colSealingStrips As List(Of SPSealingStrip), ByRef gLeft As Single, ByRef gTop As Single, ByRef gXSize As Single, ByRef gYSize As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iDXF As Boolean, ByRef iUnits As Short, ByRef colBundleRunners As List(Of SPBundleRunner), ByRef colLongitudinalBaffles As List(Of SPLongitudinalBaffle), ByRef colPPLaneSealingStrips As List(Of SPSealingStrip), ByRef Kettle As SPCylinder, ByRef Shroud As SPShroud, ByRef ShellType As String, ByRef sInputFile As String, ByRef sTitle As String, ByRef SpUserControl As STDrawings, ByRef iDXFLayers() As Short) As Integer
        Dim UnitsMsg As String
        Dim Diameter, YCent As Single
        Dim I, J, iMetaFile, iStrokeColour, iPWidth, iFString As Integer
        Dim iPen, YBottom, YTop As Object
        Dim ii As Object
        Dim jj As Object
        Dim iBrush As Object
        Dim DrawDetails As SPDrawingDetails
        Dim Z As Short
        Dim X1, X2, Y1, Y2 As Single
        Dim sDwgNumber As String
        Dim sRevNumber As String
        Dim sDwgTitle As String
        Dim sNotoScale As String
        Dim sScale As String
        Dim sTSTitle As String
        Dim sUnits As String
        Dim sExtraText As String
        Dim ixSize, iySize As Single
        Dim dxfCount As STDrawings.eDXFLayer

        ' DrawDetails is taken from DrawSubroutines.Details. The part routines below read the
        ' surface, pens, flags and DXF state through DrawSubroutines.Details rather than through
        ' parameters.
        DrawDetails = DrawSubroutines.Details
        ' The wait cursor covers the whole drawing. It is set back to the arrow once the output
        ' has been closed, before the result is returned.
        System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Wait

        With DrawDetails
            .Drawing = DrawInst
            .Pens = Pens
            .DrawingFlags = Flags
            .DXF = iDXF
            .Units = iUnits
            ' UnitsMsg is the suffix of the shell id title. Sizes arrive in mm, and the English
            ' branches below divide by 25.4 to print inches.
            If iUnits = eUnits.English Then
                UnitsMsg = " in"
            Else
                UnitsMsg = " mm"
            End If
            .DiagnosticFile = -1
            .WeightsFile = -1
            ' iFString is handed to DrawHighlightedObject as the pen width for highlighted
            ' baffles. iPWidth is the width of the thick outline pen created further down.
            iFString = 1
            iPWidth = 2
            sUnits = "English units"

            ' Copies the layer number for every layer from dxfDimensions up to 20, as DrawPicture
            ' does. iDXFLayers is indexed by the enum value.
            For dxfCount = STDrawings.eDXFLayer.dxfDimensions To 20
                .DXFLayer(dxfCount) = iDXFLayers(dxfCount)
            Next

            .xAdd = 0
            .yAdd = 0
            .Drawing.ScaleDXFCoordinates = False
            ' A Nothing file name means drawing on the screen surface. Otherwise iDXF chooses
            ' between DXF and metafile output, and the name is passed to CreateFile.
            If sMetaFileName Is Nothing Then
                ' CreateFile opens the document and defines where graphics go
                .Drawing.drawingType = Draw_OTMT
                iMetaFile = .Drawing.CreateFile
            Else
                .Drawing.drawingType = IIf(iDXF, eDrawingType.ToDXF, Draw_MetaFile)
                iMetaFile = .Drawing.CreateFile(sMetaFileName)
            End If

            ' Kettle shell with a usable kettle diameter. The top extent YCent is 0.55 of the
            ' kettle diameter while the kettle is under 1.3 shell diameters, else 0.715 of the
            ' shell diameter. Example: shell 1000, kettle 1200 and thickness 10 give YCent 660,
            ' stTop 670 and sBottom -560. The half width is 0.5 × 1230 = 615, so sLeft is -615.
            If ShellType = "K" And Kettle.Diameter > 0.0001 Then
                If Kettle.Diameter < 1.3 * Shell.Diameter Then
                    YCent = 0.55 * Kettle.Diameter
                Else
                    YCent = 0.715 * Shell.Diameter
                End If
                stTop = YCent + Shell.Thickness
                sBottom = -0.55 * Shell.Diameter - Shell.Thickness
                sRight = 0.5 * ((0.55) * Shell.Diameter + YCent + 2 * Shell.Thickness)
                sLeft = -sRight
                ' The right edge is rebuilt from the left edge so that the width equals the height
                ' (0.55 D + YCent + 2 t, which is stTop - sBottom) divided by
                ' PreferredAspectRatio. With ratio 1 and the numbers above, sRight is -615 + 1230
                ' = 615.
                sRight = sLeft + (0.55 * Shell.Diameter + YCent + 2 * Shell.Thickness) / SpUserControl.PreferredAspectRatio
                ' In tube layout output with a title block the extents shrink toward the centre. A
                ' negative sLeft times 0.9 moves right and a positive sRight times 0.75 moves
                ' left, and the same happens to top and bottom. The title-block mapping below then
                ' scales these reduced extents outward.
                If Not .DrawingFlags.DrawExchangerOnly And SpUserControl.DisplayType = STDrawings.eSPDisplayType.spdtTubeLayoutOutput Then
                    sLeft *= 0.9
                    sRight *= 0.75
                    stTop *= 0.9
                    sBottom *= 0.75
                End If

                ' The title shows the shell and kettle diameters as "shell/kettle" with up to
                ' three decimals. For example, 1000 and 1200 mm print as 39.37/47.244 in.
                If iUnits = eUnits.English Then
                    sTSTitle = "Shell id =" + (Shell.Diameter / 25.4#).ToString("####0.###") + "/" + (Kettle.Diameter / 25.4#).ToString("####0.###") + UnitsMsg
                Else
                    sTSTitle = "Shell id =" + Shell.Diameter.ToString("####0.###") + "/" + Kettle.Diameter.ToString("####0.###") + UnitsMsg
                End If
            Else
                ' Non-kettle shells get a frame 1.1 D + 2 t high, centred on the shell axis. For
                ' example, D 1000 and t 10 give sLeft -560, stTop 560, sBottom -560 and sRight
                ' -560 + 1120 / PreferredAspectRatio.
                sLeft = -0.55 * Shell.Diameter - Shell.Thickness
                sRight = sLeft + (1.1 * Shell.Diameter + 2 * Shell.Thickness) / SpUserControl.PreferredAspectRatio
                stTop = 0.55 * Shell.Diameter + Shell.Thickness
                sBottom = -0.55 * Shell.Diameter - Shell.Thickness
                ' Here the top grows by 10% and the bottom shrinks to 55%, factors that differ
                ' from the kettle case. With the frame above and ratio 1 this gives sLeft -504,
                ' sRight 420, stTop 616 and sBottom -308.
                If Not .DrawingFlags.DrawExchangerOnly And SpUserControl.DisplayType = STDrawings.eSPDisplayType.spdtTubeLayoutOutput Then
                    sLeft *= 0.9
                    sRight *= 0.75
                    stTop *= 1.1
                    sBottom *= 0.55
                End If
                If iUnits = eUnits.English Then
                    sTSTitle = "Shell id =" + (Shell.Diameter / 25.4#).ToString("####0.###") + UnitsMsg
                Else
                    sTSTitle = "Shell id =" + Shell.Diameter.ToString("####0.###") + UnitsMsg
                End If
            End If
            ' Define the coordinate mapping for drawing.

            If Not .DrawingFlags.DrawExchangerOnly And SpUserControl.DisplayType = STDrawings.eSPDisplayType.spdtTubeLayoutOutput Then
                ' Translate the exchanger to make "room" for the title block for two reasons:
                '  1) If I stuck the title block here on the fixed tubelayout grid, then it wouldn't be  
                '     editable.
                '  2) Translating here forces me to use two grids during the process which will give me 
                '     one grid for the title block while other STDrawings are drawing in the design perimeter 
                '     lib and another grid for EDR's built-in TS core to draw its representation of the 
                '     shell and tubes.
                X1 = sLeft * 1.07
                ' Define_Mapping receives left, bottom, right and top. The bottom and right are
                ' pushed out by mixing in the opposite extent. With the extents just traced, X1 is
                ' -539.28, Y2 is -308 × 1.46 - 616 × 0.39 = -689.92, X2 is 420 × 1.46 + 504 × 0.39
                ' = 809.76 and Y1 is 659.12.
                Y2 = sBottom * 1.46 - stTop * 0.39
                X2 = sRight * 1.46 - sLeft * 0.39
                Y1 = stTop * 1.07
                .Drawing.Define_Mapping(X1, Y2, X2, Y1)
                .Drawing.RecordFullDiagramSize()
            Else
                ' Without a title block the window is the extents plus 1%. The gLeft, gTop, gXSize
                ' and gYSize outputs at the end use the same factor.
                X1 = sLeft * 1.01
                Y2 = sBottom * 1.01
                X2 = sRight * 1.01
                Y1 = stTop * 1.01
                .Drawing.Define_Mapping(X1, Y2, X2, Y1)
                .Drawing.RecordFullDiagramSize()
            End If

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            ' The border goes on the title box layer. In title-block mode it uses 1.06 and 0.38
            ' instead of the mapping's 1.07 and 0.39, so it sits just inside the window; otherwise
            ' it traces the unpadded extents.
            If .DrawingFlags.DrawBorder Then
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleBox)
                If Not .DrawingFlags.DrawExchangerOnly And SpUserControl.DisplayType = STDrawings.eSPDisplayType.spdtTubeLayoutOutput Then
                    X1 = sLeft * 1.06
                    Y2 = sBottom * 1.46 - stTop * 0.38
                    X2 = sRight * 1.46 - sLeft * 0.38
                    Y1 = stTop * 1.06
                    .Drawing.DrawBox(X1, Y2, X2, Y1)

                Else
                    .Drawing.DrawBox(sLeft, sBottom, sRight, stTop)
                End If

                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            End If
            ' Centre lines. On screen they use a dotted black pen made here and deleted once both
            ' lines are drawn. In DXF the FCenter value is selected on the dimensions layer.
            If Not .DXF Then
                iPen = .Drawing.PenCreate(DrawingPenStyle.PS_DOT, 1, EDRDraw.eColour.clBlack)
            Else
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                iPen = DrawingColor.FCenter
            End If

            .Drawing.ObjectSelect(iPen)
            ' The horizontal centre line runs from sLeft to -sLeft, symmetric about the shell
            ' axis, not to sRight. The vertical line spans the full frame height.
            .Drawing.DrawLine(sLeft, 0.0#, -sLeft, 0.0#)
            .Drawing.DrawLine(0.0#, sBottom, 0.0#, stTop)
            ' ThickPen is made current before the temporary dotted pen is deleted, so the pen
            ' being deleted is no longer selected.
            .Drawing.ObjectSelect(.Pens.ThickPen)
            If Not .DXF Then
                .Drawing.ObjectDelete(iPen)
            End If
            ' Create the thick pen for outlining the cylinder.
            If Details.DXF Then
                ' In DXF the centre lines left the layer on dimensions, so it is set back to
                ' physical unit.
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            Else
                ' On screen a fresh ThickPen of width iPWidth replaces the old one and is selected
                ' together with the white brush. It is deleted and reset to NewPen at the end of
                ' the call.
                .Pens.ThickPen = .Drawing.PenCreate(eSide.esAll, iPWidth, EDRDraw.eColour.clBlack)
                .Drawing.ObjectSelect(.Pens.ThickPen)
                .Drawing.ObjectSelect(Details.Pens.WhiteBrush)
            End If

            ' Start The draw the exchanger parts.
            ' Draw the tube region.
            If Not .DXF Then
                ' The filled tube region is drawn on screen only. In DXF it appears just when
                ' highlighted, because DrawHighlightedObject calls DrawTubeRegion in either mode.
                DrawTubeRegion(ExchTubes)
            End If
            ' Draw the baffle supports.

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfBaffle1)
            ' In DXF, DrawBaffleSupportPlates switches layers per plate and puts back the layer it
            ' found. The next line then sets physical unit for the shell and nozzles.
            DrawBaffleSupportPlates(colBaffleSupportPlates, iPWidth)
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            ' Draw the shell and nozzles.
            DrawShellAndNozzles(colNozzles, Shell, sLeft, sRight, stTop, sBottom, ShellType, Kettle, colEnv)
            ' Draw the physical tubes.
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTubes)
            ' Each tube line also gets a bounding box in colEnv, keyed "TubeLine n" by its
            ' position in colTubeLines.
            DrawTubeLines(colTubeLines, ExchTubes, colEnv)
            ' Draw the tie rods.
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTierods)
            ' Tie rods are drawn as filled circles and are recorded in colEnv as "Tierod n".
            DrawTieRods(colTierods, colEnv)
            ' Draw the sealing strips.
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfSealingStrips)
            DrawSealingStrips(colSealingStrips)

            ' PP lane sealing strips reuse the sealing strips layer, since the layer is not
            ' changed before this call.
            DrawPPLaneSealingStrips(colPPLaneSealingStrips)

            ' Draw the BundleRunners
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfBundleRunners)
            ' Bundle runners get their own layer. Longitudinal baffles below share dxfBaffle1 with
            ' the segmental baffle plates.
            DrawBundleRunners(colBundleRunners)

            'Draw the LongitudinalBaffles
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfBaffle1)
            DrawLongitudinalBaffle(colLongitudinalBaffles)

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfShroud)
            ' The shroud draws itself last among the parts. DrawHighlightedObject then redraws
            ' highlighted baffles, pass-region tube lines and the tube region in red over
            ' everything drawn so far.
            Shroud.Draw()

            ' Highlight any changed objects.
            DrawHighlightedObject(colBaffleSupportPlates, colPassRegions, colTubeLines, ExchTubes, iFString)

            ' Z, one sixtieth of the frame height, is the text size and spacing unit for titles
            ' and dimensions. Because Z is Short the value is rounded: 1120 / 60 = 18.67 becomes
            ' 19.
            Z = System.Math.Abs((stTop - sBottom) / 60.0#)

            ' Tube field dimensions: vertical dimensions from the centre line to the highest and
            ' to the lowest tube line, placed just outside the shell at x = 0.53 D + t.
            If Not .DrawingFlags.DrawExchangerOnly And .DrawingFlags.DrawTubeLayoutDimensions Then
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)

                ' With an empty colTubeLines these return the sentinels 100000 and -100000.
                Dim TubeLineMinY = FindTubeLineMinY(colTubeLines)
                Dim TubeLineMaxY = FindTubeLineMaxY(colTubeLines)
                ' MaxAngle and MinAngle hold x coordinates. sqrt(R² - y²) is where the horizontal
                ' through the lowest (or highest) tube line meets the outer shell circle R = D / 2
                ' + t. Example: D 1000, t 10 and a lowest line at -400 give sqrt(260100 - 160000)
                ' = 316.4.
                Dim MaxAngle = Math.Sqrt((((Shell.Diameter / 2.0#) + Shell.Thickness) * ((Shell.Diameter / 2.0#) + Shell.Thickness)) - (TubeLineMinY * TubeLineMinY))
                Dim MinAngle = Math.Sqrt((((Shell.Diameter / 2.0#) + Shell.Thickness) * ((Shell.Diameter / 2.0#) + Shell.Thickness)) - (TubeLineMaxY * TubeLineMaxY))
                ' These offsets are 0.5% and 1% of the frame width. DimOffset also sets the gap
                ' between the shell and the start of the extension lines.
                Dim xOffset = (sRight - sLeft) / 200.0#
                Dim DimOffset = (sRight - sLeft) / 100.0#

                ' The font is created with 90 as the orientation argument for the vertical
                ' dimension text.
                iBrush = CreateAndSelectFontSize(Z, 90, Nothing)
                ' The dimension value is the absolute y of the tube line, so both the upper and
                ' the lower dimension show a positive distance from the centre line.
                Call VerticalLine(ShellType, (0.53 * Shell.Diameter + Shell.Thickness), 0.0#, (TubeLineMaxY), xOffset, DimOffset, Math.Abs(TubeLineMaxY), -1, 0, False, UnitsMsg, True, "")
                Call VerticalLine(ShellType, (0.53 * Shell.Diameter + Shell.Thickness), TubeLineMinY, 0.0#, xOffset, DimOffset, Math.Abs(TubeLineMinY), -1, 0, False, UnitsMsg, True, "")
                ' Extension lines run at each tube line's height, from just beyond the shell
                ' circle out past the dimension line's x.
                Call DrawLine(MaxAngle + DimOffset, TubeLineMinY, 0.53 * Shell.Diameter + Shell.Thickness + DimOffset, TubeLineMinY)
                Call DrawLine(MinAngle + DimOffset, TubeLineMaxY, 0.53 * Shell.Diameter + Shell.Thickness + DimOffset, TubeLineMaxY)

                ' On screen, AnyFont is selected back before the temporary font is deleted.
                If Not .DXF Then
                    .Drawing.ObjectSelect(.Pens.AnyFont)
                    .Drawing.ObjectDelete(iBrush)
                End If
            End If

            ' Title the tubelayout
            If Not .DrawingFlags.DrawExchangerOnly And .DrawingFlags.DisplayTubeLayoutTitles Then
                ' Tube layout titles go on the title text layer at size Z with no rotation.
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleText)
                iBrush = CreateAndSelectFontSize(Z, 0, Nothing)
                Dim TubeHoleText As String
                ' The count is labelled "tubeholes" for rear type U and "tubes" otherwise. For
                ' front A, shell E, rear S and 500 tubes the first line reads "AES: 500 tubes".
                If SpUserControl.DataSource.Exchanger.RearType = "U" Then
                    TubeHoleText = " tubeholes"
                Else
                    TubeHoleText = " tubes"
                End If

                sExtraText = SpUserControl.DataSource.Exchanger.FrontType + SpUserControl.DataSource.Exchanger.ShellType + SpUserControl.DataSource.Exchanger.RearType + ": " + SpUserControl.TubeCount.ToString + TubeHoleText
                ' Both title lines start Z in from the left edge, at 2 Z and 3.5 Z below the top
                ' of the frame.
                .Drawing.WriteTextAlign(0, 8, sLeft + Z, stTop - 2 * Z, sLeft + Z, stTop - 2 * Z, sExtraText)
                .Drawing.WriteTextAlign(0, 8, sLeft + Z, stTop - 3.5 * Z, sLeft + Z, stTop - 3.5 * Z, sTSTitle)
                If Not .DXF Then
                    .Drawing.ObjectSelect(.Pens.AnyFont)
                    .Drawing.ObjectDelete(iBrush)
                End If
            Else
                iBrush = CreateAndSelectFontSize(Z, 0, Nothing)
                If Not .DXF Then
                    .Drawing.ObjectSelect(.Pens.AnyFont)
                    .Drawing.ObjectDelete(iBrush)
                End If
            End If

            ' Draw the title block
            If Not .DrawingFlags.DrawExchangerOnly And SpUserControl.DisplayType = STDrawings.eSPDisplayType.spdtTubeLayoutOutput Then
                ' In DXF the specification block, geometry table and inset diagrams are placed in
                ' model coordinates, inside the same box as the border.
                If DrawSubroutines.Details.DXF Then
                    .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleBox)
                    X1 = sLeft * 1.06
                    Y2 = sBottom * 1.46 - stTop * 0.38
                    X2 = sRight * 1.46 - sLeft * 0.38
                    Y1 = stTop * 1.06
                    If .DrawingFlags.DisplayDesignSpecBlock Then DrawDesignSpecBlock(X1, X2, Y1, Y2, m_DataSource)
                    If .DrawingFlags.DisplayGeometryTable Then DrawGeometryTable(X1, X2, Y1, Y2, m_DataSource)
                    DrawInsetDiagrams(X1, X2, Y1, Y2, SpUserControl)
                Else
                    ' On screen the mapping is replaced by a fixed window from (-10, -10) to
                    ' (1160, 860). The fixed offsets inside the title block routines, such as 6
                    ' units of overhang and 5 units of text indent, are measured in that window.
                    X1 = -10.0#
                    Y2 = -10.0#
                    X2 = 1160.0#
                    Y1 = 860.0#
                    ' After this remap, everything else drawn on screen in this call uses the
                    ' fixed window instead of model coordinates.
                    .Drawing.Define_Mapping(X1, Y2, X2, Y1)

                    If .DrawingFlags.DisplayDesignSpecBlock Then DrawDesignSpecBlock(X1, X2, Y1, Y2, m_DataSource)
                    If .DrawingFlags.DisplayGeometryTable Then DrawGeometryTable(X1, X2, Y1, Y2, m_DataSource)
                    DrawInsetDiagrams(X1, X2, Y1, Y2, SpUserControl)
                End If
            End If

            ' Finished with the drawing
            .Drawing.WriteTextAlign(DrawingTextAlign.TA_LEFT, DrawingTextBkMode.TRANSPARENT, 0.0#, 0.0#, 0.0#, 0.0#, "")

            ' For file output the file is closed, the value from CloseFile goes to DeleteFile, and
            ' the function returns 0. For the screen it returns the CreateFile result.
            If Not sMetaFileName Is Nothing Then
                I = .Drawing.CloseFile
            Else
                I = iMetaFile
            End If

            ' The cursor goes back to the arrow on both the file and the screen paths.
            System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
            If Not sMetaFileName Is Nothing Then
                .Drawing.DeleteFile(I)
                I = 0
            End If

            DrawTLPicture = I
            ' Clean up.
            .Drawing.ObjectDelete(.Pens.ThickPen)
            ' The next call creates a new ThickPen before drawing on screen.
            .Pens.ThickPen = .Pens.NewPen
        End With

        DrawDetails = Nothing
        ' The outputs use the reduced extents padded by 1%, not the wider title-block window. For
        ' example, extents of ±560 give gLeft -565.6, gTop 565.6 and both sizes 1131.2.
        gLeft = sLeft * 1.01
        gTop = stTop * 1.01
        gXSize = System.Math.Abs(sRight * 1.01 - sLeft * 1.01)
        gYSize = System.Math.Abs(stTop * 1.01 - sBottom * 1.01)
    End Function
    ' Translate and scale.
    Private Function DrawNozzleLine(ByRef Cth As Single, ByRef Sth As Single, ByRef XS As Single, ByRef YS As Single, ByRef XE As Single, ByRef YE As Single)
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        With DrawSubroutines.Details.Drawing

            ' Rotates the local point clockwise by the nozzle angle: (x, y) becomes (y sin + x
            ' cos, y cos - x sin). A nozzle drawn along +y at angle 90 therefore points along +x;
            ' for example, (0, 100) maps to (100, 0).
            X1 = YS * Sth + XS * Cth
            Y1 = YS * Cth - XS * Sth
            X2 = YE * Sth + XE * Cth
            Y2 = YE * Cth - XE * Sth
            ' Draw the line.
            .DrawLine(X1, Y1, X2, Y2)
        End With
    End Function


    ''' <summary>
    ''' Outlines the tube region: the rectangle TubeRegionXMin..XMax by TubeRegionYMin..YMax clipped
    ''' to the circle of diameter OuterTubeLimit, filled with a pale brush on screen. Each side
    ''' becomes a chord where it lies inside the circle. Arcs of that circle join consecutive sides
    ''' counterclockwise, starting from the right side. PointArray(1) to (8) hold the arc end angles
    ''' in degrees: 1 and 8 for the right side, 2 and 3 for the top, 4 and 5 for the left, 6 and 7
    ''' for the bottom.
    ''' </summary>
    Private Function DrawTubeRegion(ByRef ExchTubes As SPTubes) As Object
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim PointArray(8) As Double
        Dim Radius As Single
        Dim Count As Single
        Dim iBrush As Integer
        Dim ii As Integer

        ' A highlighted region uses the shared RedPen. Otherwise, on screen, a width 3 pen in the
        ' fill colour is created here and deleted at the end.
        If CType(ExchTubes, _ISPDrawSpecial).Highlight Then
            If DrawSubroutines.Details.DXF Then
            Else
                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
            End If
        Else
            If DrawSubroutines.Details.DXF Then
            Else
                ii = DrawSubroutines.Details.Drawing.PenCreate(0, 3, &HFFFFC0)
                DrawSubroutines.Details.Drawing.ObjectSelect(ii)
            End If
        End If


        With DrawSubroutines.Details.Drawing
            ' StrokeColour is blue for the whole outline and is cleared after the last arc.
            .StrokeColour = "blue"


            If DrawSubroutines.Details.DXF Then
            Else
                iBrush = .BrushCreate(&HFFFFC0)
                .ObjectSelect(iBrush)
            End If
            ' Count is the squared radius. A side is a chord only when its squared offset from the
            ' centre is smaller than Count; otherwise it misses the circle and its angles collapse
            ' onto the nearest axis.
            Radius = 0.5 * ExchTubes.OuterTubeLimit
            Count = Radius ^ 2

            ' Draw the right side of the tube region.

            X1 = ExchTubes.TubeRegionXMax
            X2 = ExchTubes.TubeRegionXMax

            If X1 ^ 2 < Count Then
                ' Passing Radius - |X| as the cut makes the helper return the chord half height
                ' sqrt(R² - X²), and the angle of the chord's upper end in PointArray(1). Example:
                ' R 500 and XMax 300 give Y1 400 and angle 53.13, so PointArray(8) is 306.87.
                Y1 = FindXOrYCoordAndAngleT(Radius, Radius - Math.Abs(X1), PointArray(1))
                PointArray(8) = 360.0# - PointArray(1)
                Y2 = -Y1
                .DrawLine(X1, Y1, X2, Y2)
            Else
                ' A right side outside the circle leaves the arcs to start at 0 and end at 360.
                PointArray(1) = 0.0#
                PointArray(8) = 360.0#
            End If

            ' Draw the top side tube region.

            Y1 = ExchTubes.TubeRegionYMax
            Y2 = ExchTubes.TubeRegionYMax
            If Y1 ^ 2 < Count Then
                ' For the top side the helper's angle is measured from the vertical, so the chord
                ' ends sit at 90 minus and 90 plus that angle. With R 500 and YMax 400 the angle
                ' is 36.87, giving 53.13 and 126.87. Combined with XMax 300, the rectangle corner
                ' lies on the circle and the arc from PointArray(1) to (2) has zero length.
                X1 = FindXOrYCoordAndAngleT(Radius, Radius - Math.Abs(Y1), PointArray(2))
                PointArray(3) = 90.0# + PointArray(2)
                PointArray(2) = 90.0# - PointArray(2)
                ' Each arc is drawn as soon as its closing angle is known; this one runs from the
                ' right chord's upper end to the top chord's right end.
                .DrawArc(0, Radius, PointArray(1), PointArray(2), 0.0#, 0.0#, False)
                X2 = -X1
                .DrawLine(X1, Y1, X2, Y2)
            Else
                ' A top side outside the circle puts both top angles at 90, so the arcs on either
                ' side meet at the top of the circle.
                PointArray(2) = 90.0#
                PointArray(3) = 90.0#
                .DrawArc(0, Radius, PointArray(1), PointArray(2), 0.0#, 0.0#, False)
            End If

            ' Draw the left side tube region.

            X1 = ExchTubes.TubeRegionXMin
            X2 = ExchTubes.TubeRegionXMin
            If X1 ^ 2 < Count Then
                Y1 = FindXOrYCoordAndAngleT(Radius, Radius - Math.Abs(X1), PointArray(4))
                PointArray(5) = 180.0# + PointArray(4)
                PointArray(4) = 180.0# - PointArray(4)
                .DrawArc(0, Radius, PointArray(3), PointArray(4), 0.0#, 0.0#, False)
                Y2 = -Y1
                .DrawLine(X1, Y1, X2, Y2)
            Else
                PointArray(4) = 180.0#
                PointArray(5) = 180.0#
                .DrawArc(0, Radius, PointArray(3), PointArray(4), 0.0#, 0.0#, False)
            End If

            ' Draw the bottom side tube region.

            Y1 = ExchTubes.TubeRegionYMin
            Y2 = ExchTubes.TubeRegionYMin
            If Y1 ^ 2 < Count Then
                ' The bottom side uses 270 minus and plus the angle, mirroring the top side.
                X1 = FindXOrYCoordAndAngleT(Radius, Radius - Math.Abs(Y1), PointArray(6))
                PointArray(7) = 270 + PointArray(6)
                PointArray(6) = 270 - PointArray(6)
                .DrawArc(0, Radius, PointArray(5), PointArray(6), 0.0#, 0.0#, False)
                X2 = -X1
                .DrawLine(X1, Y1, X2, Y2)
            Else
                PointArray(6) = 270.0#
                PointArray(7) = 270.0#
                .DrawArc(0, Radius, PointArray(5), PointArray(6), 0.0#, 0.0#, False)
            End If

            ' The last arc closes the outline, from the bottom chord's right end back to the right
            ' chord's lower end.
            .DrawArc(0, Radius, PointArray(7), PointArray(8), 0.0#, 0.0#, False)
            .StrokeColour = ""

            If DrawSubroutines.Details.DXF Then
            Else
                .ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
                .ObjectDelete(iBrush)
            End If
        End With
        ' ThickPen is restored in both cases. The pen created above is deleted only in the
        ' non-highlighted screen case, which is where it was created.
        If CType(ExchTubes, _ISPDrawSpecial).Highlight Then
            If DrawSubroutines.Details.DXF Then
            Else
                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
            End If
        Else
            If DrawSubroutines.Details.DXF Then
            Else
                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                DrawSubroutines.Details.Drawing.ObjectDelete(ii)
            End If
        End If

    End Function

    ''' <summary>
    ''' Draws every tie rod as a filled circle, red on screen when highlighted, and records each one
    ''' as "Tierod n" in colEnv with its bounding square and, through AddTieRodToEnvelope, the rod
    ''' itself. Example: a 12 mm rod at (100, 50) gives left 94, right 106, top 56 and bottom 44.
    ''' </summary>
    Private Function DrawTieRods(ByRef colTierods As List(Of SPTieRod), ByRef colEnv As Dictionary(Of String, SPEnvelope)) As Object
        Dim TR As SPTieRod
        Dim i As Short
        Dim DrawDetails As SPDrawingDetails

        DrawDetails = DrawSubroutines.Details
        With DrawDetails
            ' Black fill is set for the whole loop and cleared after it. A highlighted rod
            ' switches to red and back to black around its own circle.
            .Drawing.FillColour = "black"

            If DrawDetails.DXF Then
                DrawDetails.Drawing.ObjectSelect(20)
            Else
                DrawDetails.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BlackBrush)
            End If

            i = 0
            For Each TR In colTierods
                If CType(TR, _ISPDrawSpecial).Highlight Then
                    If DrawDetails.DXF Then
                    Else
                        DrawDetails.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                        DrawDetails.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedBrush)
                        DrawDetails.Drawing.FillColour = "red"
                    End If
                End If
                i = i + 1
                DrawDetails.Drawing.DrawArc(0, 0.5 * TR.Diameter, 0.0#, 360.0#, TR.XPosition, TR.YPosition, False)
                If CType(TR, _ISPDrawSpecial).Highlight Then
                    If DrawDetails.DXF Then
                    Else
                        DrawDetails.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                        DrawDetails.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BlackBrush)
                        DrawDetails.Drawing.FillColour = "black"
                    End If
                End If
                ' Numbering follows the order of colTierods, starting at 1. The rod diameter goes
                ' into the envelope entry as an extra detail.
                Call AddDetailsToEnvelope(colEnv, (TR.XPosition - 0.5 * TR.Diameter), (TR.XPosition + 0.5 * TR.Diameter), (TR.YPosition + 0.5 * TR.Diameter), (TR.YPosition - 0.5 * TR.Diameter), "Tierod " & i, TR.Diameter, 0, 0, 0, "", "")
                Call AddTieRodToEnvelope(colEnv, "Tierod " & i, TR)
            Next

            DrawDetails.Drawing.FillColour = ""

            If DrawDetails.DXF Then
                DrawDetails.Drawing.ObjectSelect(21)
            Else
                DrawDetails.Drawing.ObjectSelect(.Pens.WhiteBrush)
            End If
        End With
        DrawDetails = Nothing
    End Function

    ''' <summary>
    ''' Each tube line draws itself through Line.Draw, with RedPen selected on screen while a
    ''' highlighted line is drawn and ThickPen selected again after it. The envelope box is the
    ''' line's end points widened by half a tube diameter. For example, a line from (-100, 20) to
    ''' (100, 20) with 19.05 tubes spans x -109.525..109.525 and y 10.475..29.525.
    ''' </summary>
    Private Function DrawTubeLines(ByRef colTubeLines As List(Of SPTubeLine), ByRef ExchTubes As SPTubes, ByRef colEnv As Dictionary(Of String, SPEnvelope)) As Object
        Dim Line As SPTubeLine
        Dim X1, X2, Y1, Y2 As Single
        Dim TL As Short
        Dim DrawDetails As SPDrawingDetails

        DrawDetails = DrawSubroutines.Details
        With DrawDetails
            TL = 0

            For Each Line In colTubeLines
                If CType(Line, _ISPDrawSpecial).Highlight Then
                    If DrawDetails.DXF Then
                    Else
                        .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                    End If
                End If
                Call Line.Draw()
                TL = TL + 1

                If CType(Line, _ISPDrawSpecial).Highlight Then
                    If DrawDetails.DXF Then
                    Else
                        .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                    End If
                End If
                Call AddDetailsToEnvelope(colEnv, (vMin(Line.X1, Line.X2) - 0.5 * ExchTubes.TubeDiameter), (vMax(Line.X1, Line.X2) + 0.5 * ExchTubes.TubeDiameter), (vMax(Line.Y1, Line.Y2) + 0.5 * ExchTubes.TubeDiameter), (vMin(Line.Y1, Line.Y2) - 0.5 * ExchTubes.TubeDiameter), "TubeLine " & TL, 0, 0, 0, 0, "", "")
                Call AddTubeLineToEnvelope(colEnv, "TubeLine " & TL, Line)
            Next
        End With
        DrawDetails = Nothing
    End Function

    ''' <summary>
    ''' Same pattern as DrawTubeLines for one nozzle's impingement rod lines, except that the box
    ''' uses the tube diameter of each line's own ExchTubes.
    ''' </summary>
    Private Function DrawImpingementRodLines(ByRef ImpRods As List(Of SPTubeLine), ByRef colEnv As Dictionary(Of String, SPEnvelope), ByVal iNozzle As Short) As Integer
        Dim Line As SPTubeLine
        Dim X1, X2, Y1, Y2 As Single
        Dim TL As Short

        ' Numbering restarts at 1 for every nozzle, so the key also names the nozzle, which is
        ' item iNozzle of the shell nozzles: "ImpingementRodLine 1 nozzle 2".
        TL = 0

        For Each Line In ImpRods
            ' GreyBrush is selected before each rod line and left selected. DrawShellAndNozzles
            ' selects WhiteBrush again on screen after all nozzles.
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.GreyBrush)
            If CType(Line, _ISPDrawSpecial).Highlight Then
                If DrawSubroutines.Details.DXF Then
                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                End If
            End If
            Call Line.Draw()
            TL = TL + 1

            If CType(Line, _ISPDrawSpecial).Highlight Then
                If DrawSubroutines.Details.DXF Then
                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                End If
            End If

            Dim sKey As String = "ImpingementRodLine " & TL & " nozzle " & (iNozzle + 1)
            Call AddDetailsToEnvelope(colEnv, (vMin(Line.X1, Line.X2) - 0.5 * Line.ExchTubes.TubeDiameter), (vMax(Line.X1, Line.X2) + 0.5 * Line.ExchTubes.TubeDiameter), (vMax(Line.Y1, Line.Y2) + 0.5 * Line.ExchTubes.TubeDiameter), (vMin(Line.Y1, Line.Y2) - 0.5 * Line.ExchTubes.TubeDiameter), sKey, 0, 0, 0, 0, "", "")
            Call AddTubeLineToEnvelope(colEnv, sKey, Line)
            ' NozzleNumber keeps the zero-based nozzle index, while the key shows that index plus
            ' one.
            colEnv(sKey).NozzleNumber = iNozzle
        Next Line
    End Function

    ''' <summary>
    ''' Outlines each pass region as its XMin..XMax by YMin..YMax rectangle. A highlighted region
    ''' gets a red pen, created before its four lines and deleted after them. NewPen, not ThickPen,
    ''' is selected afterwards.
    ''' </summary>
    Private Function DrawPassRegions(ByRef colPassRegions As List(Of SPPassRegion)) As Integer
        Dim PR As SPPassRegion
        Dim iBrush As Integer

        For Each PR In colPassRegions
            If CType(PR, _ISPDrawSpecial).Highlight Then
                ' Make a thick red pen.
                If DrawSubroutines.Details.Drawing.DXF Then

                Else
                    iBrush = DrawSubroutines.Details.Drawing.PenCreate(2, 1, RGB(255, 0, 0))
                    DrawSubroutines.Details.Drawing.ObjectSelect(iBrush)
                End If
            End If

            With DrawSubroutines.Details.Drawing
                .DrawLine(PR.XMin, PR.YMin, PR.XMax, PR.YMin)
                .DrawLine(PR.XMax, PR.YMin, PR.XMax, PR.YMax)
                .DrawLine(PR.XMax, PR.YMax, PR.XMin, PR.YMax)
                .DrawLine(PR.XMin, PR.YMax, PR.XMin, PR.YMin)
            End With

            If CType(PR, _ISPDrawSpecial).Highlight Then
                If DrawSubroutines.Details.Drawing.DXF Then

                Else
                    DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.NewPen)
                    DrawSubroutines.Details.Drawing.ObjectDelete(iBrush)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Draws sealing strips as grey filled boxes from a centre point, width, thickness and angle
    ''' from vertical. On screen, highlighted strips get RedPen and a draw width of 2, and ThickPen
    ''' is selected again after each highlighted strip.
    ''' </summary>
    Private Function DrawSealingStrips(ByRef colSealingStrips As List(Of SPSealingStrip)) As Integer
        Dim SS As SPSealingStrip
        Dim X(3), Y(3) As Single
        Dim XW(3), YW(3) As Single
        Dim iBrush As Integer

        DrawSubroutines.Details.Drawing.FillColour = "grey"

        If DrawSubroutines.Details.DXF Then

        Else
            iBrush = DrawSubroutines.Details.Drawing.BrushCreate(&HC0C0C0)
            DrawSubroutines.Details.Drawing.ObjectSelect(iBrush)
        End If


        With DrawSubroutines.Details
            For Each SS In colSealingStrips
                If CType(SS, _ISPDrawSpecial).Highlight Then
                    If .DXF Then
                    Else
                        .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                        .Drawing.Draw.DrawWidth = 2
                    End If
                End If
                ' DrawRotatedBox takes the strip's centre, width, thickness and angle from
                ' vertical in that order.
                Call DrawRotatedBox(SS.XCoordCentre, SS.YCoordCentre, SS.Width, SS.Thickness, SS.DegreesFromVertical)
                If CType(SS, _ISPDrawSpecial).Highlight Then
                    .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                End If
            Next
        End With

        DrawSubroutines.Details.Drawing.FillColour = ""
        If DrawSubroutines.Details.DXF Then

        Else
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
            DrawSubroutines.Details.Drawing.ObjectDelete(iBrush)
        End If
    End Function
    ''' <summary>
    ''' Draws each baffle support plate's cut outline with DrawSingleBaffleSupport. In DXF the layer
    ''' depends on the baffle type, and the layer in force on entry is restored after the loop. On
    ''' screen each plate gets its own width 2 pen, deleted after that plate.
    ''' </summary>
    Private Function DrawBaffleSupportPlates(ByRef colBaffleSupportPlates As List(Of SPBaffleSupportPlate), ByRef LineThickness As Short) As Integer
        Dim BSP As SPBaffleSupportPlate
        Dim iPen As Integer
        Dim DetailsDrawing As EDRDraw
        Dim iCount As Short
        Dim iSaveDXFLayer As Short

        DetailsDrawing = DrawSubroutines.Details.Drawing
        ' The current layer is saved so the per-plate layer changes do not leak to the shell and
        ' nozzles drawn next.
        iSaveDXFLayer = DetailsDrawing.DXFLayer
        iCount = 0
        For Each BSP In colBaffleSupportPlates
            iCount = iCount + 1

            If DetailsDrawing.DXF Then
                Select Case BSP.BaffleType
                    ' A baffle type not named in this Select keeps whatever layer the previous
                    ' plate left.
                    Case ATVDB2Exchanger.ExchangerPackage.BaffleType.bfAnnular, ATVDB2Exchanger.ExchangerPackage.BaffleType.bfSealStrip
                        DetailsDrawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle2)
                    Case ATVDB2Exchanger.ExchangerPackage.BaffleType.bfDblSegmental, ATVDB2Exchanger.ExchangerPackage.BaffleType.bfSingleSegmental, ATVDB2Exchanger.ExchangerPackage.BaffleType.bfTrifoilSegmental
                        DetailsDrawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle1)
                    Case ATVDB2Exchanger.ExchangerPackage.BaffleType.bfAnyPlate
                        ' bfAnyPlate plates alternate by position: the 1st, 3rd, ... go on
                        ' dxfBaffle1 and the 2nd, 4th, ... on dxfBaffle2, since iCount \ 2 * 2
                        ' equals iCount only for even counts.
                        If (iCount \ 2) * 2 = iCount Then
                            DetailsDrawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle2)
                        Else
                            DetailsDrawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle1)
                        End If
                End Select
            Else
                ' Outlines are red when DisplayTubeDetails is set and black otherwise. NullBrush
                ' leaves the outline unfilled, so the tube region drawn before stays visible.
                If DrawSubroutines.Details.DrawingFlags.DisplayTubeDetails Then
                    iPen = DetailsDrawing.PenCreate(eSide.esAll, 2, EDRDraw.eColour.clRed)
                Else
                    iPen = DetailsDrawing.PenCreate(eSide.esAll, 2, EDRDraw.eColour.clBlack)
                End If
                DetailsDrawing.ObjectSelect(iPen)
                DetailsDrawing.ObjectSelect(DrawSubroutines.Details.Pens.NullBrush)
            End If

            Call DrawSingleBaffleSupport(BSP.Diameter, BSP.Top_RHand_Cut, BSP.Bottom_LHand_Cut, BSP.Cut)

            If DetailsDrawing.DXF Then
            Else
                DetailsDrawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                DetailsDrawing.ObjectDelete(iPen)
                DetailsDrawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
            End If
        Next
        DetailsDrawing.DXFLayer = iSaveDXFLayer
        DetailsDrawing = Nothing
        Exit Function
    End Function

    ''' <summary>
    ''' Redraw pass for highlighted items, run after every part is drawn. Highlighted baffles get
    ''' their outline again with a red pen of width LineThickness. Each highlighted pass region has
    ''' its tube lines redrawn in red, and a highlighted tube region is drawn again.
    ''' </summary>
    Private Function DrawHighlightedObject(ByRef colBaffleSupportPlates As List(Of SPBaffleSupportPlate), ByRef colPassRegions As List(Of SPPassRegion), ByRef colTubeLines As List(Of SPTubeLine), ByRef ExchTubes As SPTubes, ByRef LineThickness As Short) As Integer
        Dim BSP As SPBaffleSupportPlate
        Dim PR As SPPassRegion
        Dim iCount As Short
        Dim iPen As Integer
        Dim DetailsDrawing As EDRDraw

        For Each BSP In colBaffleSupportPlates
            If CType(BSP, _ISPDrawSpecial).Highlight Then
                DetailsDrawing = DrawSubroutines.Details.Drawing
                If DetailsDrawing.DXF Then
                Else
                    iPen = DetailsDrawing.PenCreate(0, LineThickness, RGB(255, 0, 0))
                    DetailsDrawing.ObjectSelect(iPen)
                    DetailsDrawing.ObjectSelect(DrawSubroutines.Details.Pens.NullBrush)
                End If
                Call DrawSingleBaffleSupport(BSP.Diameter, BSP.Top_RHand_Cut, BSP.Bottom_LHand_Cut, BSP.Cut)
                If DetailsDrawing.DXF Then
                Else
                    DetailsDrawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                    DetailsDrawing.ObjectDelete(iPen)
                    DetailsDrawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
                End If
                DetailsDrawing = Nothing
            End If
        Next

        ' Pass regions are matched to tube lines by their 1-based position in colPassRegions,
        ' which DrawHighlightedPassRegion compares with each line's TubePass.
        iCount = 0
        For Each PR In colPassRegions
            iCount = iCount + 1

            If CType(PR, _ISPDrawSpecial).Highlight Then
                Call DrawHighlightedPassRegion(iCount, colTubeLines)
            End If
        Next

        If CType(ExchTubes, _ISPDrawSpecial).Highlight Then
            Call DrawTubeRegion(ExchTubes)
        End If
    End Function

    ''' <summary>
    ''' Returns the half chord sqrt(R² - (R - Cut)²) and sets Theta to asin((R - Cut) / R) in
    ''' degrees, the angle of the chord's end above the horizontal. DrawSingleBaffleSupport passes
    ''' Cut = R - |cut offset|, so R - Cut is the cut line's distance from the centre. Example: R
    ''' 500 and offset 300 return 400 with Theta 36.87. Callers only call it when Cut exceeds
    ''' 0.0001, which keeps Dx below 1 and the square root positive.
    ''' </summary>
    Private Function FindXOrYCoordAndAngle(ByRef Radius As Single, ByRef Cut As Single, ByRef Theta As Double) As Single
        Dim Dx As Single

        Dx = (Radius - Cut) / Radius
        Theta = Math.Atan(Dx / Math.Sqrt(-Dx * Dx + 1)) * 180 / fpi

        FindXOrYCoordAndAngle = System.Math.Sqrt(Radius ^ 2 - (Radius - Cut) ^ 2)
    End Function

    ''' <summary>
    ''' Draws the shell ring and its nozzles in two passes over colNozzles: first at the outer
    ''' radius D / 2 + t using the nozzles' outer walls, then at the inner radius D / 2 using their
    ''' bores. In each pass every drawn nozzle gets two wall lines from the shell out to stTop. The
    ''' angles where the walls meet the ring go into T1 and T2, and DrawShellSegments then draws
    ''' ring arcs between nozzles, leaving the openings blank. The second pass adds flow arrows and
    ''' impingement plates or rods, and kettle shells get two arcs of the kettle circle.
    ''' </summary>
    Private Function DrawShellAndNozzles(ByRef colNozzles As List(Of SPNozzle), ByRef Shell As SPCylinder, ByRef sLeft As Single, ByRef sRight As Single, ByRef stTop As Single, ByRef sBottom As Single, ByRef ShellType As String, ByRef Kettle As SPCylinder, ByRef colEnv As Dictionary(Of String, SPEnvelope)) As Integer
        Dim Br As Integer
        Dim X1, X2, Y1, Y2 As Single
        Dim Sth, Cth, Ang As Single
        Dim NumAngles As Short
        Dim N As SPNozzle
        Dim RingRadius As Single
        Dim iIndex As Short
        ' These arrays are sized from the nozzle count with at least 4 elements. T1 and T2 use
        ' slots 1..iIndex; NfList and sNfList use slots 0..iIndex.
        Dim T1(Math.Max(3, colNozzles.Count)) As Double
        Dim T2(Math.Max(3, colNozzles.Count)) As Double
        Dim Theta As Short
        Dim Radius As Single
        Dim SaveY As Single
        Dim SaveYAdd As Single
        Dim NfList(Math.Max(3, colNozzles.Count)) As Single
        Dim sNfList(Math.Max(3, colNozzles.Count)) As String
        Dim i As Short
        Dim NozzleFlow As Boolean


        ' NozzleFlow becomes True in the first pass when two nozzles share an angle but have
        ' different functions. Every flow arrow in the second pass is then double-headed.
        NozzleFlow = False

        ' Create a brush matching the line width.
        If DrawSubroutines.Details.DXF Then
        Else
            ' On screen a grey brush is selected while nozzles, arrows and impingement items are
            ' drawn. It is deleted at the end, after WhiteBrush is selected again.
            Br = DrawSubroutines.Details.Drawing.BrushCreate(&HC0C0C0)
            DrawSubroutines.Details.Drawing.ObjectSelect(Br)
        End If

        iIndex = 0
        RingRadius = 0.5 * Shell.Diameter + Shell.Thickness

        For Each N In colNozzles
            ' Nozzles without a function are skipped, and on K and M shells only Inlet nozzles are
            ' drawn.
            If N.NozzleFunction = "" Then
            Else
                If ShellType = "K" And N.NozzleFunction <> "Inlet" Then
                Else
                    If ShellType = "M" And N.NozzleFunction <> "Inlet" Then
                    Else
                        ' The angle goes into the next free slot before the duplicate check. A
                        ' nozzle whose angle is within 0.0001 degrees of an earlier drawn one
                        ' jumps to Label1 without advancing iIndex, so the next nozzle reuses the
                        ' slot.
                        NfList(iIndex) = N.Angle
                        sNfList(iIndex) = N.NozzleFunction
                        For i = 0 To iIndex
                            If i <> iIndex And Math.Abs(NfList(i) - N.Angle) < 0.0001 Then
                                If sNfList(i) <> N.NozzleFunction And N.NozzleFunction <> "" Then NozzleFlow = True
                                GoTo Label1
                            End If
                        Next

                        ' The cosine and sine of the angle feed the clockwise rotation in
                        ' DrawNozzleLine and CalculateAngle.
                        Cth = Math.Cos(fpi * N.Angle / 180)
                        Sth = Math.Sin(fpi * N.Angle / 180)


                        ' Local coordinates put the nozzle axis on +y. The left outer wall is at x
                        ' = -(ID / 2 + thickness) and meets the ring at y = sqrt(R² - x²).
                        ' Example: D 1000, t 10, ID 200 and nozzle thickness 10 give x -110 and y
                        ' = sqrt(260100 - 12100) = 498.0.
                        X1 = -0.5 * N.InsideDiameter - N.Thickness

                        ' A nozzle at least as wide as the ring has no intersection, so y falls
                        ' back to 0 instead of taking the square root of a negative number.
                        If 0.5 * Shell.Diameter + Shell.Thickness <= Math.Abs(X1) Then
                            Y1 = 0.0#
                        Else
                            Y1 = System.Math.Sqrt((0.5 * Shell.Diameter + Shell.Thickness) ^ 2 - X1 ^ 2)
                        End If

                        If CType(N, _ISPDrawSpecial).Highlight Then
                            If DrawSubroutines.Details.DXF Then
                            Else
                                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                            End If
                        End If

                        Call DrawNozzleLine(Cth, Sth, X1, Y1, X1, stTop)
                        ' T1 and T2 use indices 1..iIndex and are sized from the nozzle count,
                        ' so every distinct nozzle angle fits.
                        iIndex = iIndex + 1
                        ' T1 holds the ring angle of the left wall. For a nozzle at 0 degrees
                        ' (straight up) the example above gives 102.46; the right wall's T2 below
                        ' gives 77.54.
                        T1(iIndex) = CalculateAngle(Cth, Sth, X1, Y1)

                        X1 = 0.5 * N.InsideDiameter + N.Thickness


                        If 0.5 * Shell.Diameter + Shell.Thickness <= X1 Then
                            Y1 = 0.0#
                        Else
                            Y1 = System.Math.Sqrt((0.5 * Shell.Diameter + Shell.Thickness) ^ 2 - X1 ^ 2)
                        End If

                        Call DrawNozzleLine(Cth, Sth, X1, Y1, X1, stTop)

                        If CType(N, _ISPDrawSpecial).Highlight Then
                            If DrawSubroutines.Details.DXF Then
                            Else
                                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                            End If
                        End If
                        T2(iIndex) = CalculateAngle(Cth, Sth, X1, Y1)

                        ' For a kettle, SaveY and SaveYAdd take the angles where the two walls
                        ' would meet the kettle circle of radius Kd / 2 + Kt. Each drawn nozzle
                        ' overwrites them, so the last nozzle drawn in this pass decides where the
                        ' kettle arcs go.
                        If ShellType = "K" And Kettle.Diameter > 0.0001 Then
                            X1 = -0.5 * N.InsideDiameter - N.Thickness
                            Y1 = System.Math.Sqrt((0.5 * Kettle.Diameter + Kettle.Thickness) ^ 2 - X1 ^ 2)
                            SaveY = CalculateAngle(Cth, Sth, X1, Y1)

                            X1 = 0.5 * N.InsideDiameter + N.Thickness
                            Y1 = System.Math.Sqrt((0.5 * Kettle.Diameter + Kettle.Thickness) ^ 2 - X1 ^ 2)
                            SaveYAdd = CalculateAngle(Cth, Sth, X1, Y1)
                        End If
                    End If
                End If
            End If
Label1:
        Next
        ' Outer ring arcs. At this point iIndex is the number of distinct nozzle angles drawn.
        Call DrawShellSegments(T1, T2, NfList, iIndex, RingRadius)
        iIndex = 0
        ' Second pass at the inner radius, reusing the arrays. Here the duplicate check compares
        ' angles only, and NozzleFlow keeps its first-pass value.
        RingRadius = 0.5 * Shell.Diameter

        For Each N In colNozzles
            If N.NozzleFunction = "" Then
            Else
                If ShellType = "K" And N.NozzleFunction <> "Inlet" Then
                Else
                    If ShellType = "M" And N.NozzleFunction <> "Inlet" Then
                    Else
                        NfList(iIndex) = N.Angle
                        For i = 0 To iIndex
                            If i <> iIndex And Math.Abs(NfList(i) - N.Angle) < 0.0001 Then
                                GoTo Label2
                            End If
                        Next
                        Cth = Math.Cos(fpi * N.Angle / 180)
                        Sth = Math.Sin(fpi * N.Angle / 180)

                        ' The bore walls at ±ID / 2 meet the inner shell circle of radius D / 2.
                        X1 = -0.5 * N.InsideDiameter
                        Y1 = System.Math.Sqrt((0.5 * Shell.Diameter) ^ 2 - X1 ^ 2)

                        If CType(N, _ISPDrawSpecial).Highlight Then
                            If DrawSubroutines.Details.DXF Then
                            Else
                                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                            End If
                        End If
                        Call DrawNozzleLine(Cth, Sth, X1, Y1, X1, stTop)
                        iIndex = iIndex + 1
                        T1(iIndex) = CalculateAngle(Cth, Sth, X1, Y1)

                        X1 = 0.5 * N.InsideDiameter
                        Y1 = System.Math.Sqrt((0.5 * Shell.Diameter) ^ 2 - X1 ^ 2)
                        Call DrawNozzleLine(Cth, Sth, X1, Y1, X1, stTop)

                        If CType(N, _ISPDrawSpecial).Highlight Then
                            If DrawSubroutines.Details.DXF Then
                            Else
                                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                            End If
                        End If
                        T2(iIndex) = CalculateAngle(Cth, Sth, X1, Y1)
                        ' Grey fill for the arrow polygon. The arrow runs along the nozzle axis
                        ' from the inner shell radius out to stTop, or to 0.55 D + t on kettle
                        ' shells.
                        DrawSubroutines.Details.Drawing.FillColour = "grey"

                        If ShellType = "K" Then
                            Call DrawFlowDirectionArrow(Cth, Sth, 0.0#, 0.5 * Shell.Diameter, (0.55 * Shell.Diameter) + Shell.Thickness, N.NozzleFunction, NozzleFlow)
                        Else
                            Call DrawFlowDirectionArrow(Cth, Sth, 0.0#, 0.5 * Shell.Diameter, stTop, N.NozzleFunction, NozzleFlow)
                        End If

                        DrawSubroutines.Details.Drawing.FillColour = ""
                        ' Inlet nozzles with an impingement plate get a rotated box at the plate
                        ' position. Without a plate but with rods, the rod lines are drawn and
                        ' recorded under the nozzle's position in the full colNozzles list, a
                        ' count that includes skipped nozzles.
                        If N.NozzleFunction = "Inlet" Then
                            If N.Impingement Then
                                If CType(N.ImpingementPlate, _ISPDrawSpecial).Highlight Then
                                    If DrawSubroutines.Details.DXF Then
                                    Else
                                        DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                                    End If
                                End If
                                Call DrawRotatedBox(N.ImpingementPlateXPosition, N.ImpingementPlateYPosition, N.ImpingementPlateDiameter, N.ImpingementPlateThickness, N.ImpingementPlateDegreesFromVertical)
                                If CType(N.ImpingementPlate, _ISPDrawSpecial).Highlight Then
                                    If DrawSubroutines.Details.DXF Then
                                    Else
                                        DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                                    End If
                                End If
                            ElseIf N.ImpingementRod Then
                                Call DrawImpingementRodLines(N.ImpingementRodLines, colEnv, colNozzles.IndexOf(N))
                            End If
                        End If
                    End If
                End If
            End If
Label2:
        Next
        ' Inner ring arcs for the bores, using the second pass's angles.
        Call DrawShellSegments(T1, T2, NfList, iIndex, RingRadius)
        If ShellType = "K" And Kettle.Diameter > 0.0001 Then
            Dim SaveYOffset As Single
            ' The kettle arcs are centred SaveYOffset above the shell centre, half the difference
            ' between kettle and shell diameter plus thickness. A kettle of 1200 / 12 and a shell
            ' of 1000 / 10 give 0.5 × (1212 - 1010) = 101. Each arc extends 30 degrees from one of
            ' the saved wall angles.
            SaveYOffset = 0.5 * (Kettle.Diameter + Kettle.Thickness - Shell.Diameter - Shell.Thickness)
            'Draw the segments of the shell for the kettle case.
            DrawSubroutines.Details.Drawing.DrawArc(1, (0.5 * Kettle.Diameter), SaveY, SaveY + 30, 0.0#, SaveYOffset, False)
            DrawSubroutines.Details.Drawing.DrawArc(1, (0.5 * Kettle.Diameter), SaveYAdd - 30, SaveYAdd, 0.0#, SaveYOffset, False)
        End If
        If DrawSubroutines.Details.DXF Then
        Else
            ' Restore the normal background brush.
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
            ' The brush is deleted only on screen, matching where it was created.
            DrawSubroutines.Details.Drawing.ObjectDelete(Br)
        End If
    End Function
    ''' <summary>
    ''' Rotates a local nozzle point like DrawNozzleLine and returns its polar angle in degrees,
    ''' counterclockwise from +x, in the range 0 to 360. The base angle is atan(|y / x|), or 90 when
    ''' x is within 0.00001 of zero, and the signs of x and y pick the quadrant. Example: a nozzle
    ''' at 0 degrees with its left wall at (-110, 498) gives atan(498 / 110) = 77.54, which x &lt; 0
    ''' and y ≥ 0 turn into 102.46.
    ''' </summary>
    Private Function CalculateAngle(ByRef Cth As Single, ByRef Sth As Single, ByRef XS As Single, ByRef YS As Single) As Double
        Dim X1, Y1 As Single

        X1 = YS * Sth + XS * Cth
        Y1 = YS * Cth - XS * Sth

        If Math.Abs(X1) > 0.00001 Then
            CalculateAngle = Math.Atan(Math.Abs(Y1 / X1)) * 180 / fpi
        Else
            CalculateAngle = 90.0#
        End If
        If Y1 < 0 Then
            If X1 < 0 Then
                CalculateAngle = 180.0# + CalculateAngle
            Else
                CalculateAngle = 360.0# - CalculateAngle
            End If
        Else
            If X1 < 0 Then
                CalculateAngle = 180.0# - CalculateAngle
            End If
        End If
    End Function

    ''' <summary>
    ''' Draws the shell ring as arcs between nozzle openings, where nozzle J has wall angles
    ''' Theta1(J) and Theta2(J) in slots 1..Count. With no nozzles the loop runs zero times and no
    ''' ring arc is drawn.
    ''' </summary>
    Private Function DrawShellSegments(ByRef Theta1() As Double, ByRef Theta2() As Double, ByRef Angles() As Single, ByRef Count As Short, ByRef Radius As Single) As Integer
        Dim I, J, K As Short
        Dim Difference As Double
        Dim Dif As Single
        Dim Invert As Boolean


        Invert = False

        ' One nozzle gives a single arc from its Theta1 round to its Theta2. The last DrawArc
        ' argument is True when Theta1 exceeds Theta2, or when the opening straddles 0 degrees
        ' (Theta1 in 0..90 and Theta2 in 270..360). Example: a nozzle at 90 degrees with walls at
        ' ±110 on a 510 ring gives Theta1 12.46 and Theta2 347.54, the straddling case.
        If Count = 1 Then
            If Theta1(1) > Theta2(1) Then Invert = True
            If Theta1(1) > 0 And Theta1(1) < 90 And (Theta2(1) > 270 And Theta2(1) < 360) Then Invert = True
            If Invert Then
                DrawSubroutines.Details.Drawing.DrawArc(0, Radius, Theta1(1), Theta2(1), 0.0#, 0.0#, True)

            Else
                DrawSubroutines.Details.Drawing.DrawArc(0, Radius, Theta1(1), Theta2(1), 0.0#, 0.0#, False)
            End If
            Return Nothing
        End If

        ' Find two angles that straddle the given angle.

        For J = 1 To Count
            ' For each nozzle J, K becomes the other nozzle whose Theta2 is numerically closest to
            ' Theta1(J), compared without wrapping at 360. The arc then runs from Theta1(J) to
            ' Theta2(K).
            Difference = 10000
            K = 0
            For I = 1 To Count
                If Math.Abs((Theta2(I) - Theta1(J))) < Difference Then
                    If I <> J Then
                        K = I
                        Difference = Math.Abs(Theta2(I) - Theta1(J))
                    End If
                End If
            Next

            ' Draw the segment.

            If K <> 0 And Math.Abs(CSng(Theta1(J)) - CSng(Theta2(K))) > 0.0001 Then
                ' Dif is the counterclockwise sweep from Theta1(J) to Theta2(K), folded into
                ' 0..360; a sweep over 180 sets the last DrawArc argument. Example: nozzles at 0
                ' and 180 degrees give angles 102.46/77.54 and 282.46/257.54, so the arcs run
                ' 102.46 to 257.54 and 282.46 to 77.54, both with a sweep of 155.08.
                Dif = Theta2(K) - Theta1(J)
                If Dif < 0.0# Then Dif = 360.0# + Dif
                If Dif > 180.0# Then
                    DrawSubroutines.Details.Drawing.DrawArc(0, Radius, Theta1(J), Theta2(K), 0.0#, 0.0#, True)
                Else
                    DrawSubroutines.Details.Drawing.DrawArc(0, Radius, Theta1(J), Theta2(K), 0.0#, 0.0#, False)
                End If
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Redraws in red (RedPen on screen) every tube line whose TubePass equals iPassRegion.
    ''' Highlight is set on each line around its Draw call and set to False afterwards, so every
    ''' tube line ends with Highlight False.
    ''' </summary>
    Private Function DrawHighlightedPassRegion(ByRef iPassRegion As Short, ByRef colTubeLines As List(Of SPTubeLine)) As Integer
        Dim Line As SPTubeLine
        Dim V As _ISPDrawSpecial
        Dim DrawDetails As SPDrawingDetails
        ' Draw the red-faced passregion objects first.

        DrawDetails = DrawSubroutines.Details
        With DrawDetails
            If DrawDetails.DXF Then
            Else
                DrawDetails.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
            End If

            For Each Line In colTubeLines
                V = Line
                V.Highlight = True

                If Line.TubePass = iPassRegion Then Call Line.Draw()
                V.Highlight = False
            Next

            If DrawDetails.DXF Then
            Else
                DrawDetails.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
            End If
        End With

        V = Nothing
        DrawDetails = Nothing

    End Function

    Private Function CreateEnhancedMetafile() As Integer
    End Function
    ''' <summary>
    ''' Builds a filled arrow polygon in nozzle-local coordinates, with XS across the axis and y
    ''' running along it from YS to fHeight, rotated like DrawNozzleLine. It is drawn on the
    ''' dimensions layer, and the previous layer is restored afterwards. H = fHeight - YS scales the
    ''' shape: barbs sit 0.2 H off the axis and the shaft is 0.2 H wide. Example: YS 500 and fHeight
    ''' 560 give H 60, an inlet tip at y 500 and barbs at y 512, x ±12.
    ''' </summary>
    Function DrawFlowDirectionArrow(ByRef Cth As Single, ByRef Sth As Single, ByRef XS As Single, ByRef YS As Single, ByRef fHeight As Single, ByRef NozzleFunction As String, ByRef DoubleArrow As Boolean) As Integer
        Dim XP(10) As Single
        Dim YP(10) As Single
        Dim H As Single
        Dim NPoints As Short
        Dim iLayer As Short

        iLayer = DrawSubroutines.Details.Drawing.DXFLayer
        DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details.DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
        H = fHeight - YS

        ' Double arrow, 11 points: tips at YS and at fHeight - 0.1 H, with the shaft between the
        ' two heads.
        If DoubleArrow Then
            XP(0) = YS * Sth + XS * Cth
            YP(0) = YS * Cth - XS * Sth
            XP(1) = (YS + 0.2 * H) * Sth + (XS + 0.2 * H) * Cth
            YP(1) = (YS + 0.2 * H) * Cth - (XS + 0.2 * H) * Sth
            XP(2) = (YS + 0.175 * H) * Sth + (XS + 0.1 * H) * Cth
            YP(2) = (YS + 0.175 * H) * Cth - (XS + 0.1 * H) * Sth
            XP(3) = (fHeight - 0.275 * H) * Sth + (XS + 0.1 * H) * Cth
            YP(3) = (fHeight - 0.275 * H) * Cth - (XS + 0.1 * H) * Sth
            XP(4) = (fHeight - 0.3 * H) * Sth + (XS + 0.2 * H) * Cth
            YP(4) = (fHeight - 0.3 * H) * Cth - (XS + 0.2 * H) * Sth
            XP(5) = (fHeight - 0.1 * H) * Sth + (XS) * Cth
            YP(5) = (fHeight - 0.1 * H) * Cth - (XS) * Sth
            XP(6) = (fHeight - 0.3 * H) * Sth + (XS - 0.2 * H) * Cth
            YP(6) = (fHeight - 0.3 * H) * Cth - (XS - 0.2 * H) * Sth
            XP(7) = (fHeight - 0.275 * H) * Sth + (XS - 0.1 * H) * Cth
            YP(7) = (fHeight - 0.275 * H) * Cth - (XS - 0.1 * H) * Sth
            XP(8) = (YS + 0.175 * H) * Sth + (XS - 0.1 * H) * Cth
            YP(8) = (YS + 0.175 * H) * Cth - (XS - 0.1 * H) * Sth
            XP(9) = (YS + 0.2 * H) * Sth + (XS - 0.2 * H) * Cth
            YP(9) = (YS + 0.2 * H) * Cth - (XS - 0.2 * H) * Sth
            XP(10) = YS * Sth + XS * Cth
            YP(10) = YS * Cth - XS * Sth
            NPoints = 11
        ElseIf NozzleFunction = "Inlet" Then
            XP(0) = YS * Sth + XS * Cth
            YP(0) = YS * Cth - XS * Sth
            XP(1) = (YS + 0.2 * H) * Sth + (XS + 0.2 * H) * Cth
            YP(1) = (YS + 0.2 * H) * Cth - (XS + 0.2 * H) * Sth
            XP(2) = (YS + 0.175 * H) * Sth + (XS + 0.1 * H) * Cth
            YP(2) = (YS + 0.175 * H) * Cth - (XS + 0.1 * H) * Sth
            XP(3) = (fHeight - 0.1 * H) * Sth + (XS + 0.1 * H) * Cth
            YP(3) = (fHeight - 0.1 * H) * Cth - (XS + 0.1 * H) * Sth
            XP(4) = (fHeight - 0.175 * H) * Sth + (XS) * Cth
            YP(4) = (fHeight - 0.175 * H) * Cth - (XS) * Sth
            XP(5) = (fHeight - 0.1 * H) * Sth + (XS - 0.1 * H) * Cth
            YP(5) = (fHeight - 0.1 * H) * Cth - (XS - 0.1 * H) * Sth
            XP(6) = (YS + 0.175 * H) * Sth + (XS - 0.1 * H) * Cth
            YP(6) = (YS + 0.175 * H) * Cth - (XS - 0.1 * H) * Sth
            XP(7) = (YS + 0.2 * H) * Sth + (XS - 0.2 * H) * Cth
            YP(7) = (YS + 0.2 * H) * Cth - (XS - 0.2 * H) * Sth
            XP(8) = YS * Sth + XS * Cth
            YP(8) = YS * Cth - XS * Sth
            NPoints = 9
        Else
            ' Any other function, 9 points: the tip is at fHeight - 0.1 H and points outward, and
            ' the tail at YS has a notch 0.075 H up.
            XP(0) = (fHeight - 0.1 * H) * Sth + (XS) * Cth
            YP(0) = (fHeight - 0.1 * H) * Cth - (XS) * Sth
            XP(1) = (fHeight - 0.3 * H) * Sth + (XS - 0.2 * H) * Cth
            YP(1) = (fHeight - 0.3 * H) * Cth - (XS - 0.2 * H) * Sth
            XP(2) = (fHeight - 0.275 * H) * Sth + (XS - 0.1 * H) * Cth
            YP(2) = (fHeight - 0.275 * H) * Cth - (XS - 0.1 * H) * Sth
            XP(3) = (YS) * Sth + (XS - 0.1 * H) * Cth
            YP(3) = (YS) * Cth - (XS - 0.1 * H) * Sth
            XP(4) = (YS + 0.075 * H) * Sth + (XS) * Cth
            YP(4) = (YS + 0.075 * H) * Cth - (XS) * Sth
            XP(5) = (YS) * Sth + (XS + 0.1 * H) * Cth
            YP(5) = (YS) * Cth - (XS + 0.1 * H) * Sth
            XP(6) = (fHeight - 0.275 * H) * Sth + (XS + 0.1 * H) * Cth
            YP(6) = (fHeight - 0.275 * H) * Cth - (XS + 0.1 * H) * Sth
            XP(7) = (fHeight - 0.3 * H) * Sth + (XS + 0.2 * H) * Cth
            YP(7) = (fHeight - 0.3 * H) * Cth - (XS + 0.2 * H) * Sth
            XP(8) = (fHeight - 0.1 * H) * Sth + (XS) * Cth
            YP(8) = (fHeight - 0.1 * H) * Cth - (XS) * Sth
            NPoints = 9
        End If
        Call DrawPolygon(NPoints, XP, YP)
        DrawSubroutines.Details.Drawing.DXFLayer = iLayer

    End Function

    ''' <summary>
    ''' Draws one baffle's outline on a circle of diameter Diameter. Each cut is the distance of its
    ''' cut line from the centre (R - R1 and R - R2 below), and its sign chooses the side. A missing
    ''' plate is the full circle, and single segmental cuts are horizontal chords at top and bottom.
    ''' Double segmental and two-window cuts are vertical chords on the right and left; the
    ''' two-window variants add a line along y = 0 and keep only one half of the arcs.
    ''' </summary>
    Private Function DrawSingleBaffleSupport(ByRef Diameter As Single, ByRef Top_RHand_Cut As Single, ByRef Bottom_LHand_Cut As Single, ByRef Cut As ATVDB2Exchanger.ExchangerPackage.BaffleCut) As Integer
        Dim X, Y, T1, T2 As Double
        Dim DetailsDrawing As EDRDraw
        Dim R, R1, R2 As Single

        DetailsDrawing = DrawSubroutines.Details.Drawing

        ' Determine if the entire outer baffle is missing.
        R = 0.5 * Diameter
        ' R1 and R2 are R minus the cut offsets. A value at or below 0.0001 means that side has no
        ' cut line, because its offset reaches the rim.
        R1 = R - Math.Abs(Top_RHand_Cut)
        R2 = R - Math.Abs(Bottom_LHand_Cut)

        Select Case Cut
            Case ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutMissingPlate
                DetailsDrawing.DrawArc(0, R, 0.0#, 360.0#, 0.0#, 0.0#, False)

            Case ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutSingleSegmental
                ' A positive top cut is a chord above the centre at y = R - R1, with half length X
                ' and angle T1 from FindXOrYCoordAndAngle; a negative sign puts the chord below
                ' and negates T1. Example: R 500 and cut 300 give a chord from (-400, 300) to
                ' (400, 300) with T1 36.87.
                If R1 > 0.0001 Then
                    X = FindXOrYCoordAndAngle(R, R1, T1)

                    If Top_RHand_Cut > 0.0# Then
                        DetailsDrawing.DrawLine(-X, R - R1, X, R - R1)
                    Else
                        T1 = -T1
                        DetailsDrawing.DrawLine(-X, -(R - R1), X, -(R - R1))
                    End If
                Else
                    ' With no top cut, T1 of 90 lets the side arcs run up to the top of the
                    ' circle.
                    T1 = 90.0#
                End If

                If R2 > 0.0001 Then
                    X = FindXOrYCoordAndAngle(R, R2, T2)
                    ' The bottom cut mirrors the top with the sign sense reversed. A negative
                    ' value is a chord below the centre with T2 kept positive, so the right arc
                    ' starts below the horizontal.
                    If Bottom_LHand_Cut < 0.0# Then
                        DetailsDrawing.DrawLine(-X, -(R - R2), X, -(R - R2))
                    Else
                        T2 = -T2
                        DetailsDrawing.DrawLine(-X, R - R2, X, R - R2)
                    End If
                Else
                    T2 = 90.0#
                End If

                ' The right arc runs from -T2 to T1 and the left arc from 180 - T1 to 180 + T2.
                ' With a top cut of 300 and a bottom cut of -300 on R 500, both angles are 36.87,
                ' so the arcs are -36.87..36.87 and 143.13..216.87 between chords at y ±300.
                DetailsDrawing.DrawArc(0, R, -T2, T1, 0.0#, 0.0#, False)
                DetailsDrawing.DrawArc(0, R, 180.0# - T1, 180.0# + T2, 0.0#, 0.0#, False)

            Case ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutDoubleSegmental, ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindow, ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindowDisk
                ' Draw the right hand window.
                Dim TCP As Double
                Dim L As Double
                If R1 > 0.0001 Then
                    ' Y is the half chord of the vertical cut at x = R - R1, and T1 becomes 90
                    ' minus the helper's angle, which is the angle of the chord's upper end from
                    ' +x. Double segmental draws the full chord from -Y to Y. Two-window keeps
                    ' only the lower half (0 to -Y) and two-window disk only the upper half (0 to
                    ' Y), each with a line along y = 0 across the rest of the circle. Example: R
                    ' 500 and cut 300 give Y 400 and T1 53.13.
                    Y = FindXOrYCoordAndAngle(R, R1, T1)
                    If Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindowDisk Then
                        L = 0.0#
                    ElseIf Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindow Then
                        L = 0.0#
                        Y = -Y
                    Else
                        L = -CType(Y, Double)
                    End If
                    T1 = 90.0# - T1

                    If Top_RHand_Cut > 0.0# Then
                        DetailsDrawing.DrawLine(R - R1, L, R - R1, Y)
                        If Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindowDisk Or Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindow Then
                            DetailsDrawing.DrawLine(-R, L, R - R1, L)
                        End If
                    Else
                        ' A negative right cut puts the chord on the left at x = -(R - R1) and
                        ' mirrors T1 to 180 - T1.
                        T1 = 180.0# - T1
                        DetailsDrawing.DrawLine(-(R - R1), L, -(R - R1), Y)
                        If Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindowDisk Or Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindow Then
                            DetailsDrawing.DrawLine(-(R - R1), L, R, L)
                        End If
                    End If
                Else
                    ' With no right cut, T1 of 0 starts the top arc on the +x axis.
                    T1 = 0.0#
                End If

                If R2 > 0.0001 Then
                    ' The left cut uses TCP in the same way with the roles of L and Y swapped:
                    ' double segmental draws from -Y to L = Y, two-window from -Y to 0, and
                    ' two-window disk from +Y to 0 after Y is negated. A negative value puts the
                    ' chord at x = -(R - R2); a positive one puts it on the right, with TCP
                    ' mirrored.
                    Y = FindXOrYCoordAndAngle(R, R2, TCP)
                    If Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindow Then
                        L = 0.0#
                    ElseIf Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindowDisk Then
                        L = 0.0#
                        Y = -Y
                    Else
                        L = Y
                    End If
                    TCP = 90.0# - TCP

                    If Bottom_LHand_Cut < 0.0# Then
                        DetailsDrawing.DrawLine(-(R - R2), -Y, -(R - R2), L)
                        If Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindowDisk Or Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindow Then
                            DetailsDrawing.DrawLine(-(R - R2), L, R, L)
                        End If
                    Else
                        TCP = 180.0# - TCP
                        DetailsDrawing.DrawLine(R - R2, -Y, R - R2, L)
                        If Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindowDisk Or Cut = ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindow Then
                            DetailsDrawing.DrawLine(-R, L, R - R2, L)
                        End If
                    End If
                Else
                    TCP = 0.0#
                End If
                ' The top arc runs from T1 to 180 - TCP and is omitted for two-window; the bottom
                ' arc runs from 180 + TCP to 360 - T1 and is omitted for two-window disk. With a
                ' right cut of 300 and a left cut of -300 on R 500, the arcs are 53.13..126.87 and
                ' 233.13..306.87.
                If Cut <> ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindow Then
                    DetailsDrawing.DrawArc(0, R, T1, 180.0# - TCP, 0.0#, 0.0#, False)
                End If
                If Cut <> ATVDB2Exchanger.ExchangerPackage.BaffleCut.cutTwoWindowDisk Then
                    DetailsDrawing.DrawArc(0, R, 180.0# + TCP, 360.0# - T1, 0.0#, 0.0#, False)
                End If
        End Select

        DetailsDrawing = Nothing
        ' Done.
        Exit Function
    End Function
    ''' <summary>
    ''' Returns the same half chord as FindXOrYCoordAndAngle, but sets Theta to acos((R - Cut) / R)
    ''' in degrees, written as atan(-Dx / sqrt(1 - Dx²)) + pi / 2. That is the angle from the axis
    ''' the offset is measured along. Example: R 500 and offset 300 (Cut 200) return 400 with Theta
    ''' 53.13. DrawTubeRegion only calls it when the squared offset is below R², which keeps Dx
    ''' under 1.
    ''' </summary>
    Private Function FindXOrYCoordAndAngleT(ByRef Radius As Single, ByRef Cut As Single, ByRef Theta As Double) As Single
        Dim Dx As Single

        Dx = (Radius - Cut) / Radius
        Theta = ((Math.Atan((-Dx / (Math.Sqrt(-Dx * Dx + 1)))) + 2 * (Math.Atan(1))) * 180 / fpi)

        FindXOrYCoordAndAngleT = System.Math.Sqrt(Radius ^ 2 - (Radius - Cut) ^ 2)
    End Function
    ''' <summary>
    ''' Bundle runners use the same grey rotated-box pattern as DrawSealingStrips. Highlighted
    ''' runners get RedPen on screen, and the brush is created before the loop and deleted after it.
    ''' </summary>
    Private Function DrawBundleRunners(ByRef colBundleRunners As List(Of SPBundleRunner)) As Integer
        Dim BR As SPBundleRunner
        Dim iBrush As Integer

        DrawSubroutines.Details.Drawing.FillColour = "grey"

        If DrawSubroutines.Details.DXF Then
        Else
            iBrush = DrawSubroutines.Details.Drawing.BrushCreate(&HC0C0C0)
            DrawSubroutines.Details.Drawing.ObjectSelect(iBrush)
        End If

        With DrawSubroutines.Details
            For Each BR In colBundleRunners
                If CType(BR, _ISPDrawSpecial).Highlight Then
                    If .DXF Then
                    Else
                        .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                    End If
                End If
                Call DrawRotatedBox(BR.XCoordCentre, BR.YCoordCentre, BR.Width, BR.Thickness, BR.DegreesFromVertical)
                If CType(BR, _ISPDrawSpecial).Highlight Then
                    .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                End If
            Next
        End With

        DrawSubroutines.Details.Drawing.FillColour = ""
        If DrawSubroutines.Details.DXF Then
        Else
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
            DrawSubroutines.Details.Drawing.ObjectDelete(iBrush)
        End If
    End Function
    ''' <summary>
    ''' Longitudinal baffles use the same grey rotated-box pattern, with RedPen on screen for
    ''' highlighted ones and ThickPen selected again after each.
    ''' </summary>
    Private Function DrawLongitudinalBaffle(ByRef colLongitudinalBaffles As List(Of SPLongitudinalBaffle)) As Integer
        Dim LB As SPLongitudinalBaffle
        Dim iBrush As Integer

        DrawSubroutines.Details.Drawing.FillColour = "grey"

        If DrawSubroutines.Details.DXF Then
        Else
            iBrush = DrawSubroutines.Details.Drawing.BrushCreate(&HC0C0C0)
            DrawSubroutines.Details.Drawing.ObjectSelect(iBrush)
        End If

        With DrawSubroutines.Details
            For Each LB In colLongitudinalBaffles
                If CType(LB, _ISPDrawSpecial).Highlight Then
                    If .DXF Then
                    Else
                        .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                    End If
                End If

                Call DrawRotatedBox(LB.XCoordCentre, LB.YCoordCentre, LB.Width, LB.Thickness, LB.DegreesFromVertical)

                If CType(LB, _ISPDrawSpecial).Highlight Then
                    .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                End If
            Next
        End With

        DrawSubroutines.Details.Drawing.FillColour = ""
        If DrawSubroutines.Details.DXF Then
        Else
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
            DrawSubroutines.Details.Drawing.ObjectDelete(iBrush)
        End If
    End Function
    ''' <summary>
    ''' PP lane sealing strips use the same pattern as the other sealing strips, but without the
    ''' draw width change for highlighted strips.
    ''' </summary>
    Private Function DrawPPLaneSealingStrips(ByRef colPPLaneSealingStrips As List(Of SPSealingStrip)) As Integer
        Dim SS As SPSealingStrip
        Dim iBrush As Integer

        DrawSubroutines.Details.Drawing.FillColour = "grey"

        If DrawSubroutines.Details.DXF Then
        Else
            iBrush = DrawSubroutines.Details.Drawing.BrushCreate(&HC0C0C0)
            DrawSubroutines.Details.Drawing.ObjectSelect(iBrush)
        End If

        With DrawSubroutines.Details
            For Each SS In colPPLaneSealingStrips
                If CType(SS, _ISPDrawSpecial).Highlight Then
                    If .DXF Then
                    Else
                        .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
                    End If
                End If

                Call DrawRotatedBox(SS.XCoordCentre, SS.YCoordCentre, SS.Width, SS.Thickness, SS.DegreesFromVertical)

                If CType(SS, _ISPDrawSpecial).Highlight Then
                    .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                End If
            Next
        End With

        DrawSubroutines.Details.Drawing.FillColour = ""
        If DrawSubroutines.Details.DXF Then
        Else
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
            DrawSubroutines.Details.Drawing.ObjectDelete(iBrush)
        End If
    End Function
    ''' <summary>
    ''' Returns the smallest y over both ends of all tube lines, starting from 100000, so an empty
    ''' list returns 100000.
    ''' </summary>
    Private Function FindTubeLineMinY(ByRef colTubeLines As List(Of SPTubeLine)) As Single
        Dim Line As SPTubeLine
        Dim MaxY As Single

        MaxY = 100000


        For Each Line In colTubeLines
            If Line.Y1 < MaxY Then MaxY = Line.Y1
            If Line.Y2 < MaxY Then MaxY = Line.Y2
        Next

        FindTubeLineMinY = MaxY
    End Function

    ''' <summary>
    ''' Returns the largest y over both ends of all tube lines, starting from -100000, so an empty
    ''' list returns -100000.
    ''' </summary>
    Private Function FindTubeLineMaxY(ByRef colTubeLines As List(Of SPTubeLine)) As Single
        Dim Line As SPTubeLine
        Dim MaxY As Single

        MaxY = -100000


        For Each Line In colTubeLines
            If Line.Y1 > MaxY Then MaxY = Line.Y1
            If Line.Y2 > MaxY Then MaxY = Line.Y2
        Next

        FindTubeLineMaxY = MaxY
    End Function

    ''' <summary>
    ''' Draws the drawing specification block in the bottom-right corner of the given box: 35% of
    ''' its width and 20% of its height, inset 6 units from the right and bottom. The left half
    ''' holds a revision table, a Scale label and up to 8 notes. The right half holds type data, the
    ''' drawing number, a logo, header titles and project fields. In the screen window -10..1160 by
    ''' -10..860, the block spans x 744.5..1154 and y -4..170, with rows 12.43 high.
    ''' </summary>
    Private Sub DrawDesignSpecBlock(ByRef xLeft As Single, ByRef xRight As Single, ByRef yTop As Single, ByRef YBottom As Single, ByRef m_DataSource As SPDataset)
        Dim X1 As Single
        Dim xBlockSize, yBlockSize As Single
        Dim A1, A2, B1, B2 As Single
        Dim NoOfRows As Short
        Dim DOwnExtents As Single
        Dim OverHang As Single
        Dim rowHeight As Single
        Dim iFont As Integer
        Dim i As Short
        Dim iFSize As Short
        Dim dFontSize As Single
        Dim sDwgNumber, sRevNumber, sDwgTitle, sSdwgTitle, sNotoScale, sScale, SDwgException, sCopyright, sApprovals As String
        Dim DwgNumTitle, DwgNumber As String
        Dim DwgRevValue As Double
        Dim xMiddle, colWidth, xText As Single

        X1 = 0.0#
        NoOfRows = 14
        OverHang = 6.0#
        DOwnExtents = 6.0#
        xBlockSize = 0.35 * CType((System.Math.Abs(xRight - xLeft)), Single)
        yBlockSize = 0.2 * CType((System.Math.Abs(YBottom - yTop)), Single)
        A1 = xRight - X1 - xBlockSize - OverHang
        A2 = xRight - X1 - OverHang
        B1 = YBottom + X1 + yBlockSize + DOwnExtents
        B2 = YBottom + X1 + DOwnExtents

        rowHeight = yBlockSize / NoOfRows
        ' dFontSize is the smaller of a width-based and a height-based size, and iFSize maps it
        ' linearly to a font size. In the 1170 by 870 window the width term, 27.49, is the smaller
        ' one, and iFSize comes out as 9.
        dFontSize = 0.02349896480331263 * (xRight - xLeft)
        If 0.05385527876631079 * (yTop - YBottom) < dFontSize Then dFontSize = 0.05385527876631079 * (yTop - YBottom)
        iFSize = CType(0.3088 * dFontSize + 0.2059, Short)
        sDwgNumber = String.Empty
        sRevNumber = String.Empty
        sDwgTitle = String.Empty
        sSdwgTitle = String.Empty
        sNotoScale = String.Empty
        sScale = String.Empty
        SDwgException = String.Empty
        sCopyright = String.Empty
        sApprovals = String.Empty

        ' The header strings come from DrawingBox. sApprovals is parsed as a number that scales
        ' the title fonts below, and it defaults to 1 when it does not parse.
        DrawingBox.GetDrawingHeaderInformation(sDwgNumber, sRevNumber, sDwgTitle, sSdwgTitle, sNotoScale, sScale, SDwgException, sCopyright, sApprovals)
        If Not Double.TryParse(sApprovals, DwgRevValue) Then
            DwgRevValue = 1.0#
        End If

        xMiddle = A1 + xBlockSize / 2
        colWidth = xBlockSize / 2 / 7
        xText = A1
        With DrawSubroutines.Details.Drawing
            iFont = .CharSize(9, 0)
            .ObjectSelect(iFont)

            'Outer Box
            .DrawBox(A1, B1, A2, B2)

            ' Partial inner Boxes
            .DrawLine(A1 + xBlockSize / 2, B1, A1 + xBlockSize / 2, B2)
            ' Horizontal rules for rows 1 to 5, on the left half only.
            For i = 1 To 5
                .DrawLine(A1, rowHeight * i + B2, xMiddle, rowHeight * i + B2)
            Next i


            For i = 1 To 7
                If i <> 3 And i <> 7 Then ' vertical lines in table - does not draw them for scale/notes
                    .DrawLine(A1 + colWidth * i, B2, A1 + colWidth * i, B2 + rowHeight * 4)
                End If
                ' Headers sit at the top of row 4: Rev, Date, Description centred across the third
                ' and fourth columns (the line between them is skipped), then Dwg., Chk. and Appd.
                If i = 1 Then
                    .WriteTextAlign(6, 0, xText + colWidth / 2, rowHeight * 4 + B2, xText + colWidth / 2, rowHeight * 4 + B2 - 3, "Rev: ")
                End If
                If i = 2 Then
                    .WriteTextAlign(6, 0, xText + colWidth / 2, rowHeight * 4 + B2, xText + colWidth / 2, rowHeight * 4 + B2 - 3, "Date: ")
                End If
                If i = 3 Then
                    .WriteTextAlign(6, 0, xText + colWidth, rowHeight * 4 + B2, xText + colWidth, rowHeight * 4 + B2 - 3, "Description")
                End If
                If i = 5 Then
                    .WriteTextAlign(6, 0, xText + colWidth / 2, rowHeight * 4 + B2, xText + colWidth / 2, rowHeight * 4 + B2 - 3, "Dwg.")
                End If
                If i = 6 Then
                    .WriteTextAlign(6, 0, xText + colWidth / 2, rowHeight * 4 + B2, xText + colWidth / 2, rowHeight * 4 + B2 - 3, "Chk.")
                End If
                If i = 7 Then
                    .WriteTextAlign(6, 0, xText + colWidth / 2, rowHeight * 4 + B2, xText + colWidth / 2, rowHeight * 4 + B2 - 3, "Appd.")
                End If
                xText = xText + colWidth
            Next i

            .WriteTextAlign(0, 0, A1 + 5, rowHeight * 5 + B2, A1 + 5, rowHeight * 5 + B2 - 3, "Scale:")
            .WriteTextAlign(0, 0, A1 + 5, rowHeight * 14 + B2, A1 + 5, rowHeight * 14 + B2 - 3, "Notes:")
            ' At most the first 8 notes are written, from row 13 downward.
            For i = 1 To System.Math.Min(8, m_DataSource.ExchGeneralData.Notes.Count)
                Call WriteTextAlign(0, 0, A1 + 5, rowHeight * (14 - i) + B2, A1 + 5, rowHeight * (14 - i) + B2 - 3, m_DataSource.ExchGeneralData.Notes(i - 1))
            Next i

            .ObjectDelete(iFont)
            ' Write in data.
            colWidth = xBlockSize / 2 / 8
            ' The right half is divided into eighths. Rows 1 to 4 are ruled across its first three
            ' eighths for the type data.
            For i = 1 To 4
                .DrawLine(xMiddle, rowHeight * i + B2, xMiddle + colWidth * 3, rowHeight * i + B2)
            Next i

            DwgNumTitle = m_DataSource.ExchGeneralData.DrawingNumber

            DwgNumber = m_DataSource.TLGeometryData(8).DatumValue

            .DrawLine(xMiddle + colWidth * 3, B2, xMiddle + colWidth * 3, rowHeight * 4 + B2)

            ' Type data at 70% and 60% of iFSize: TLGeometryData item 5, the TEMA type, the size
            ' string from DiameterString and, in the smaller font, item 8 as TEMA class.
            iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 0.7), 0)
            .ObjectSelect(iFont)
            .WriteTextAlign(0, 6, xMiddle + 5, rowHeight * 3.5 + B2, xMiddle + 5, rowHeight * 3.5 + B2, m_DataSource.TLGeometryData(5).DatumValue)
            .WriteTextAlign(0, 6, xMiddle + 5, rowHeight * 2.5 + B2, xMiddle + 5, rowHeight * 2.5 + B2, "TEMA Type: " & m_DataSource.ExchangerType)
            .WriteTextAlign(0, 6, xMiddle + 5, rowHeight * 1.5 + B2, xMiddle + 5, rowHeight * 1.5 + B2, "Size: " & DiameterString(m_DataSource.Exchanger, m_DataSource.ShellInletCylinder, m_DataSource.ShellCylinder, m_DataSource.ExchTubes.TubeLength))
            .ObjectDelete(iFont)
            iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 0.6), 0)
            .ObjectSelect(iFont)
            .WriteTextAlign(0, 6, xMiddle + 5, rowHeight * 0.5 + B2, xMiddle + 5, rowHeight * 0.5 + B2, "TEMA Class: " & m_DataSource.TLGeometryData(8).DatumValue)
            .ObjectDelete(iFont)

            .DrawLine(xMiddle + colWidth * 3, rowHeight * 2 + B2, A2, rowHeight * 2 + B2)
            .DrawLine(xMiddle + colWidth * 3, rowHeight * 4 + B2, A2, rowHeight * 4 + B2)
            ' This rule splits the lower two rows of the number field into drawing number and
            ' revision.
            .DrawLine(xMiddle + (colWidth * 7.35), B2, xMiddle + (colWidth * 7.35), rowHeight * 2 + B2)
            iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 1.5), 0)
            .ObjectSelect(iFont)
            .WriteTextAlign(0, 6, xMiddle + colWidth * 3 + 15, rowHeight * 3 + B2, xMiddle + colWidth * 3 + 15, rowHeight * 3 + B2, "Tube Layout")
            .ObjectDelete(iFont)

            iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 0.9), 0)
            .ObjectSelect(iFont)
            .WriteTextAlign(0, 0, xMiddle + colWidth * 3 + 5, rowHeight * 2 + B2, xMiddle + colWidth * 3 + 5, rowHeight * 2 + B2 - 1, "Dwg No.:")
            ' The drawing number field prints the first 20 characters of sDwgNumber followed by "
            ' 2".
            .WriteTextAlign(0, 0, xMiddle + colWidth * 3 + 10, rowHeight + B2, xMiddle + colWidth * 3 + 10, rowHeight + B2 - 1, Left(sDwgNumber, 20) & " 2")
            .WriteTextAlign(0, 0, xMiddle + (colWidth * 7.35) + 1, rowHeight * 2 + B2, xMiddle + (colWidth * 7.35) + 1, rowHeight * 2 + B2 - 1, "Rev:")
            .ObjectDelete(iFont)


            ' Draw the company logo here.


            Dim A3, A4, B3, B4 As Single
            Dim TopGap As Single
            Dim centreGap As Single
            Dim ErrorCode As Integer

            ' The logo box is about 3.75 rows wide at the left of the right half, between rows
            ' 4.625 and 8.375.
            A3 = xMiddle + rowHeight * 0.15
            A4 = A3 + rowHeight * 3.75

            B3 = rowHeight * 9 - rowHeight * 0.625 + B2
            B4 = rowHeight * 4 + rowHeight * 0.625 + B2

            ErrorCode = .DrawLogo(A3, B3, A4, B4)


            ' Titles are centred midway between the logo and the right edge, or on the middle of
            ' the right half when DrawLogo returns 0.
            centreGap = A4 + (A2 - A4) / 2
            If ErrorCode = 0 Then
                centreGap = xMiddle + xBlockSize / 4
            End If

            ' TopGap is the middle of rows 4 to 9. If only sRevNumber is set, it is written alone
            ' at 3 × iFSize × DwgRevValue. With one title, sRevNumber goes above it; with both
            ' titles, three lines are stacked. The title branches write only when
            ' DisplayTubeLayoutTitles is set, and nothing is written when sRevNumber is empty.
            TopGap = rowHeight * 4 + rowHeight * 5 / 2 + B2

            If Not String.IsNullOrEmpty(sRevNumber) Then
                If String.IsNullOrEmpty(sDwgTitle) And String.IsNullOrEmpty(sSdwgTitle) Then
                    iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 3 * DwgRevValue), 0)
                    .ObjectSelect(iFont)
                    .WriteTextAlign(6, 6, centreGap, TopGap, centreGap, TopGap, sRevNumber)
                    .ObjectDelete(iFont)

                ElseIf String.IsNullOrEmpty(sDwgTitle) Or String.IsNullOrEmpty(sSdwgTitle) Then
                    ' Whichever title is present is written as sDwgTitle.
                    If String.IsNullOrEmpty(sDwgTitle) Then sDwgTitle = sSdwgTitle

                    If DrawSubroutines.Details.DrawingFlags.DisplayTubeLayoutTitles Then
                        iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 2.5 * DwgRevValue), 0)
                        .ObjectSelect(iFont)
                        .WriteTextAlign(6, 6, centreGap, (TopGap + (rowHeight * 0.9)), centreGap, (TopGap + (rowHeight * 0.9)), sRevNumber)
                        .ObjectDelete(iFont)

                        iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 1.75 * DwgRevValue), 0)
                        .ObjectSelect(iFont)
                        .WriteTextAlign(6, 6, centreGap, (TopGap - (rowHeight * 0.9)), centreGap, (TopGap - (rowHeight * 0.9)), sDwgTitle)
                        .ObjectDelete(iFont)
                    End If

                Else

                    If DrawSubroutines.Details.DrawingFlags.DisplayTubeLayoutTitles Then
                        iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 2.25 * DwgRevValue), 0)
                        .ObjectSelect(iFont)
                        .WriteTextAlign(6, 8, centreGap, (TopGap + (rowHeight * 0.25)), centreGap, (TopGap + (rowHeight * 0.25)), sRevNumber)
                        .ObjectDelete(iFont)

                        iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 1.65 * DwgRevValue), 0)
                        .ObjectSelect(iFont)
                        .WriteTextAlign(6, 8, centreGap, (TopGap - (rowHeight * 1.25)), centreGap, (TopGap - (rowHeight * 1.25)), sDwgTitle)
                        .ObjectDelete(iFont)

                        iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 1.25 * DwgRevValue), 0)
                        .ObjectSelect(iFont)
                        .WriteTextAlign(6, 8, centreGap, (TopGap - (rowHeight * 2.25)), centreGap, (TopGap - (rowHeight * 2.25)), sSdwgTitle)
                        .ObjectDelete(iFont)
                    End If

                End If
            End If

            ' Project/Notes Section
            iFont = CreateAndSelectFontSize2(DrawSubroutines.Details.Drawing, CShort(iFSize * 0.9), 0)
            .ObjectSelect(iFont)
            ' The project fields fill rows 10 to 14 of the right half, above the rule at row 9.
            ' Each is cut to 70 characters: item number, location, reference, PO number and
            ' customer.
            .DrawLine(xMiddle, rowHeight * 9 + B2, A2, rowHeight * 9 + B2)

            .WriteTextAlign(0, 0, xMiddle + 5, rowHeight * 10 + B2, xMiddle + 5, rowHeight * 10 + B2 - 1, Left(m_DataSource.ExchGeneralData.ItemNumber, 70))
            .WriteTextAlign(0, 0, xMiddle + 5, rowHeight * 11 + B2, xMiddle + 5, rowHeight * 11 + B2 - 1, Left(m_DataSource.ExchGeneralData.ProjectLocation, 70))
            .WriteTextAlign(0, 0, xMiddle + 5, rowHeight * 12 + B2, xMiddle + 5, rowHeight * 12 + B2 - 1, Left(m_DataSource.ExchGeneralData.ProjectReference, 70))
            .WriteTextAlign(0, 0, xMiddle + 5, rowHeight * 13 + B2, xMiddle + 5, rowHeight * 13 + B2 - 1, Left(m_DataSource.ExchGeneralData.PONumber, 70))
            .WriteTextAlign(0, 0, xMiddle + 5, rowHeight * 14 + B2, xMiddle + 5, rowHeight * 14 + B2 - 1, Left(m_DataSource.ExchGeneralData.Customer, 70))
            .ObjectDelete(iFont)
        End With
    End Sub

    ''' <summary>
    ''' Sets the surface's text height and rotation, then handles three cases. On screen with
    ''' FontText given, it selects that object and returns 0. On screen without FontText, it creates
    ''' a CharSize font, selects it and returns its handle for the caller to delete. In DXF it sets
    ''' the DXF text height to half of fontSize and the DXF rotation to Orientation, and returns 0.
    ''' </summary>
    Private Function CreateAndSelectFontSize2(ByRef Drawing As EDRDraw, ByRef fontSize As Short, ByRef Orientation As Short, Optional ByRef FontText As Object = Nothing) As Integer
        Drawing.TextHeight = fontSize
        Drawing.TextRotation = Orientation
        If Not IsNothing(FontText) AndAlso Not DrawSubroutines.Details.DXF Then
            Drawing.ObjectSelect(FontText)
        ElseIf Not DrawSubroutines.Details.DXF Then
            CreateAndSelectFontSize2 = Drawing.CharSize(fontSize, Orientation)
            Drawing.ObjectSelect(CreateAndSelectFontSize2)
        Else
            DrawSubroutines.Details.Drawing.DXFTextHeight = fontSize
            DrawSubroutines.Details.Drawing.DXFTextHeight = DrawSubroutines.Details.Drawing.DXFTextHeight * 0.5
            DrawSubroutines.Details.Drawing.DXFTextRot = Orientation
        End If
    End Function

    ' This routine prints the geometry table.
    Private Sub DrawGeometryTable(ByRef xLeft As Single, ByRef xRight As Single, ByRef yTop As Single, ByRef YBottom As Single, ByRef m_DataSource As SPDataset)
        Dim X1, X2, Y1, Y2 As Single
        Dim A1, A2, B1, B2 As Single
        Dim xBlockSize, yBlockSize, Width, Depth As Single
        Dim iFont As Integer
        Dim i As Short
        Dim x As Object
        Dim iFSize As Short
        Dim dFontSize, Size As Single
        Dim NumberOfRows As Short
        Dim rowHeight As Single
        Dim TitleBoxHeight As Single

        ' There is one row per TLGeometryData item from index 12 to the last. With 12 or fewer
        ' items the loop below writes nothing.
        NumberOfRows = m_DataSource.TLGeometryData.Count - 12

        ' The table stands above the specification block: its bottom B2 sits Depth plus 22% of the
        ' box height above the box bottom. Each row is 2.5% of the box height (0.4 / 16), for
        ' example 21.75 units in the 870-high screen window.
        TitleBoxHeight = 0.22 * (System.Math.Abs(YBottom - yTop))
        X1 = 0.0#
        dFontSize = 0.02349896480331263 * (xRight - xLeft)
        If 0.05385527876631079 * (yTop - YBottom) < dFontSize Then dFontSize = 0.05385527876631079 * (yTop - YBottom)
        Size = dFontSize / 30
        Depth = 6.0#
        Width = 6.0#
        xBlockSize = 0.35 * CType((System.Math.Abs(xRight - xLeft)), Single)
        yBlockSize = System.Math.Abs(YBottom - yTop) * 0.4 / 16.0# * NumberOfRows
        X2 = xRight - xLeft - (2 * X1)
        Y2 = YBottom - yTop - (2 * X1)
        A1 = xRight - X1 - xBlockSize - Width
        A2 = xRight - X1 - Width
        B1 = YBottom + X1 + yBlockSize + Depth + TitleBoxHeight
        B2 = YBottom + X1 + Depth + TitleBoxHeight

        rowHeight = yBlockSize / NumberOfRows

        iFSize = CType(0.3088 * dFontSize + 0.2059, Short)

        With DrawSubroutines.Details.Drawing
            iFont = .CharSize(11, 0)
            .ObjectSelect(iFont)

            'Outer Box
            .DrawBox(A1, B1, A2, B2)

            ' Partial inner Boxes
            .DrawLine((A1 + (xBlockSize * 0.6)), B1, (A1 + (xBlockSize * 0.6)), B2)
            ' The column rules are at 60% and 70% of the table width: the description goes on the
            ' left, the unit in the narrow middle column and the value on the right.
            .DrawLine((A1 + (xBlockSize * 0.7)), B1, (A1 + (xBlockSize * 0.7)), B2)

            Dim iPrintUnits As Short
            Dim pUnit As String
            iPrintUnits = DrawSubroutines.Details.Units
            If iPrintUnits = eUnits.English Then
                pUnit = " in"
            Else
                pUnit = " mm"
            End If
            Dim LastRow As Short
            LastRow = 11
            ' The loop runs from 1 to Count - 12, the same as NumberOfRows.
            For i = 1 To (m_DataSource.TLGeometryData.Count - LastRow - 1)
                .DrawLine(A1, B1 - rowHeight * i, A1 + xBlockSize, B1 - rowHeight * i)

                Dim GeoTable As TLGeoTableDatum

                ' Row i shows item i + 11. In DXF the text is placed by its second coordinate pair
                ' with the first pair zero; on screen it is placed in a rectangle from the
                ' column's left edge to the row line.
                GeoTable = m_DataSource.TLGeometryData(i + LastRow)
                Dim GeoDatum As String
                Dim GeoText As String
                GeoDatum = GeoTable.DatumValue
                GeoText = m_DataSource.TLGeometryData(i + LastRow).Description
                If DrawSubroutines.Details.DXF Then
                    .WriteTextAlign(0, 8, 0.0#, 0.0#, A1 + 10, B1 + 0.4 * rowHeight - rowHeight * i, GeoText)
                Else
                    .WriteTextAlign(0, 8, A1 + 10, B1 - rowHeight * i + iFSize / 5, A1 + xBlockSize / 2, B1 - rowHeight * i, GeoText)
                End If
                ' Numeric values flagged for conversion are multiplied by 1000 and, for English
                ' output, divided by 25.4. They are printed with up to four decimals and the unit,
                ' so 0.01905 becomes 19.05 mm or 0.75 in.
                If IsNumeric(GeoDatum) Then
                    If GeoTable.IsUnitConversionNeeded Then
                        If iPrintUnits = eUnits.English Then
                            GeoDatum = (CType(GeoDatum, Single) * 1000 / 25.4#).ToString("####0.####")
                        Else
                            GeoDatum = (CType(GeoDatum, Single) * 1000).ToString("####0.####")
                        End If
                        If DrawSubroutines.Details.DXF Then
                            .WriteTextAlign(0, 8, 0.0#, 0.0#, A1 + (xBlockSize / 1.55), B1 + 0.4 * rowHeight - rowHeight * i, pUnit)
                            .WriteTextAlign(0, 8, 0.0#, 0.0#, A1 + (xBlockSize / 1.3), B1 + 0.4 * rowHeight - rowHeight * i, GeoDatum)
                        Else
                            .WriteTextAlign(0, 8, A1 + (xBlockSize * 0.6 + 10), B1 - rowHeight * i + iFSize / 5, A1 + xBlockSize, B1 - rowHeight * i, pUnit)
                            .WriteTextAlign(0, 8, A1 + (xBlockSize * 0.7 + 10), B1 - rowHeight * i + iFSize / 5, A1 + xBlockSize, B1 - rowHeight * i, GeoDatum)
                        End If
                    Else
                        ' Other numeric values in rows 4, 5, 9, 10, 11, 13, 14 and 17 are printed
                        ' as given, with no unit. The remaining numeric rows are reformatted to up
                        ' to four decimals and get the unit.
                        If i = 4 Or i = 5 Or i = 9 Or i = 10 Or i = 11 Or i = 13 Or i = 14 Or i = 17 Then
                            If DrawSubroutines.Details.DXF Then
                                .WriteTextAlign(0, 8, 0.0#, 0.0#, A1 + (xBlockSize / 1.3), B1 + 0.4 * rowHeight - rowHeight * i, GeoDatum)
                            Else
                                .WriteTextAlign(0, 8, A1 + (xBlockSize * 0.7 + 10), B1 - rowHeight * i + iFSize / 5, A1 + xBlockSize, B1 - rowHeight * i, GeoDatum)
                            End If
                        Else
                            GeoDatum = CType(GeoDatum, Single).ToString("####0.####")
                            If DrawSubroutines.Details.DXF Then
                                .WriteTextAlign(0, 8, 0.0#, 0.0#, A1 + (xBlockSize / 1.55), B1 + 0.4 * rowHeight - rowHeight * i, pUnit)
                                .WriteTextAlign(0, 8, 0.0#, 0.0#, A1 + (xBlockSize / 1.3), B1 + 0.4 * rowHeight - rowHeight * i, GeoDatum)
                            Else
                                .WriteTextAlign(0, 8, A1 + (xBlockSize * 0.6 + 10), B1 - rowHeight * i + iFSize / 5, A1 + xBlockSize, B1 - rowHeight * i, pUnit)
                                .WriteTextAlign(0, 8, A1 + (xBlockSize * 0.7 + 10), B1 - rowHeight * i + iFSize / 5, A1 + xBlockSize, B1 - rowHeight * i, GeoDatum)
                            End If
                        End If
                    End If
                Else
                    ' Non-numeric values are centred in the value column.
                    If DrawSubroutines.Details.DXF Then
                        .WriteTextAlign(6, 8, 0.0#, 0.0#, A1 + (xBlockSize / 1.2), B1 + 0.4 * rowHeight - rowHeight * i, GeoDatum)
                    Else
                        .WriteTextAlign(6, 8, A1 + xBlockSize * 1.7 / 2.0#, B1 - rowHeight * i + iFSize / 5, A1 + xBlockSize, B1 - rowHeight * i, GeoDatum)
                    End If
                End If
            Next

            .ObjectDelete(iFont)
        End With
    End Sub
    ''' <summary>
    ''' Places two inset diagrams near the top right of the box, sized from xBlockSize, which is 10%
    ''' of the box width. The pass diagram is a circle 1.5 blocks across, 2.75 blocks in from the
    ''' right edge. The tube pitch sketch is scaled by 1.1 blocks and sits one block in; both are
    ''' one block below the top. In the 1170-wide screen window that gives a 175.5 circle at
    ''' (838.25, 743) and the sketch at (1043, 743).
    ''' </summary>
    Private Sub DrawInsetDiagrams(ByRef xLeft As Single, ByRef xRight As Single, ByRef yTop As Single, ByRef YBottom As Single, ByRef m_DataSource As STDrawings)
        Dim X1, X2, Y1, Y2 As Single
        Dim A1, A2, B1, B2 As Single
        Dim xBlockSize, yBlockSize, Width, Depth As Single
        Dim iFont As Integer
        Dim i, j As Short
        Dim x As Object
        Dim iFSize As Short
        Dim dFontSize, Size, TitleBoxHeight, FontRatio As Single
        Dim PassInfoCount, LeftPassInfoIndex, RightPassInfoIndex As Short

        TitleBoxHeight = 0.4 * (System.Math.Abs(YBottom - yTop)) * 2.0# / 3.0#
        ' Tie rod table
        X1 = 0.0#
        dFontSize = 0.02349896480331263 * (xRight - xLeft)
        If 0.05385527876631079 * (yTop - YBottom) < dFontSize Then dFontSize = 0.05385527876631079 * (yTop - YBottom)
        Depth = 5.0#
        Width = 40.0#
        xBlockSize = 0.1 * CType((System.Math.Abs(xRight - xLeft)), Single)
        yBlockSize = xBlockSize
        X2 = xRight - xLeft - (2 * X1)
        Y2 = YBottom - yTop - (2 * X1)
        A1 = xLeft + X1 + Width
        A2 = xLeft + X1 + Width
        B1 = YBottom + X1 + yBlockSize + Depth
        B2 = YBottom + X1 + Depth

        iFSize = CType(0.3088 * dFontSize + 0.2059, Short)

        With DrawSubroutines.Details.Drawing
            iFont = .CharSize(iFSize, 0)
            .ObjectSelect(iFont)

            ' Item 10 gives the pass type code for DrawPass: 1 quadrant, 2 mixed, 3 ribbon. A
            ' blank value becomes 0. passInfoType 2 makes DrawPass read the last TLGeometryData
            ' item.
            If Trim(m_DataSource.DataSource.TLGeometryData.Item(10).DatumValue) = "" Then
                PassInfoCount = 0
            Else
                PassInfoCount = CType(m_DataSource.DataSource.TLGeometryData.Item(10).DatumValue, Short)
            End If

            Call DrawPass(m_DataSource, PassInfoCount, DrawSubroutines.Details.Drawing, 1.5 * yBlockSize, xRight - 2.75 * xBlockSize, yTop - yBlockSize, 2)
            Call DrawTubePatternDiagram(DrawSubroutines.Details.Drawing, m_DataSource.DataSource, 1.1 * yBlockSize, xRight - xBlockSize, yTop - yBlockSize, dFontSize * 3)
            .ObjectDelete(iFont)

        End With


    End Sub
    ''' <summary>
    ''' Draws the pass layout circle and labels each pass with its tube count. The number of regions
    ''' in DataSource.colPassRegions decides the layout. One region gets a single label at the
    ''' centre; two get a dividing line with a label in each half. More are split into bands by
    ''' DrawRibbons, directly or through DrawQuadrant or DrawMixed, according to passType.
    ''' </summary>
    Private Sub DrawPass(ByRef m_DataSource As STDrawings, ByRef passType As Short, ByRef Drawing As EDRDraw, ByRef Diameter As Single, ByRef centerX As Single, ByRef centerY As Single, ByRef passInfoType As Short)
        Dim i As Short
        Dim vPassInfo As Object
        Dim passInfoField As String

        ' passInfoType 1 reads the second-last TLGeometryData item and any other value reads the
        ' last. The comma-separated fields are split into vPassInfo for the label routines.
        If passInfoType = 1 Then
            passInfoField = m_DataSource.DataSource.TLGeometryData.Item(m_DataSource.DataSource.TLGeometryData.Count - 2).DatumValue
        Else
            passInfoField = m_DataSource.DataSource.TLGeometryData.Item(m_DataSource.DataSource.TLGeometryData.Count - 1).DatumValue
        End If

        vPassInfo = Split(passInfoField, ",")

        i = m_DataSource.DataSource.colPassRegions.Count

        With Drawing
            ' The circle is drawn before the pass count is checked, so it appears for every count.
            .DrawArc(0, Diameter / 2, 0, 360, centerX, centerY, False)
        End With

        ' Single pass drawing
        If i = 1 Then

            ' The single label is drawn at the centre with hstep 0, so DrawLineWithInfo writes it
            ' on that point.
            Call DrawLineWithInfo(Drawing, m_DataSource, 1, 1, -1, centerX, centerY, centerX, centerY, vPassInfo, 0)
            Return
        End If

        If i = 2 Then
            Dim tempY, tempX As Single
            ' If item 11 is below 2, the two passes are split by a horizontal line with pass 1
            ' above. Otherwise they are split by a vertical line with pass 1 on the right. The
            ' same item 11 test chooses the orientation in the band routines.
            If m_DataSource.DataSource.TLGeometryData.Item(11).DatumValue < 2 Then
                Drawing.DrawLine(centerX - Diameter / 2, centerY, centerX + Diameter / 2, centerY)
                Call DrawLineWithInfo(Drawing, m_DataSource, 1, 1, -1, centerX, centerY + Diameter / 4, centerX, centerY + Diameter / 4, vPassInfo, 0)
                Call DrawLineWithInfo(Drawing, m_DataSource, 1, 2, -1, centerX, centerY - Diameter / 4, centerX, centerY - Diameter / 4, vPassInfo, 0)
            Else
                Drawing.DrawLine(centerX, centerY - Diameter / 2, centerX, centerY + Diameter / 2)
                Call DrawLineWithInfo(Drawing, m_DataSource, 1, 1, -1, centerX + Diameter / 4, centerY, centerX + Diameter / 4, centerY, vPassInfo, 0)
                Call DrawLineWithInfo(Drawing, m_DataSource, 1, 2, -1, centerX - Diameter / 4, centerY, centerX - Diameter / 4, centerY, vPassInfo, 0)
            End If
            Return
        End If

        ' For three or more pass regions: 3 gives ribbons, 1 quadrants and 2 mixed. Any other code
        ' leaves just the circle.
        Select Case passType
            Case 3
                Call DrawRibbons(m_DataSource, i, Drawing, Diameter, centerX, centerY, mEnums.ePassType.eRibbon, passInfoType)
            Case 1
                Call DrawQuadrant(m_DataSource, i, Drawing, Diameter, centerX, centerY, passInfoType)
            Case 2
                Call DrawMixed(m_DataSource, i, Drawing, Diameter, centerX, centerY, passInfoType)
        End Select

    End Sub
    ''' <summary>
    ''' Quadrant layout: ribbons across half the passes, then a full-diameter line through the
    ''' centre at right angles to them.
    ''' </summary>
    Private Sub DrawQuadrant(ByRef m_DataSource As STDrawings, ByRef NoOfBands As Short, ByRef Drawing As EDRDraw, ByRef Diameter As Single, ByRef centerX As Single, ByRef centerY As Single, ByRef passInfoType As Short)
        Dim x As Single


        Call DrawRibbons(m_DataSource, NoOfBands, Drawing, Diameter, centerX, centerY, mEnums.ePassType.eQuadrant, passInfoType)

        If m_DataSource.DataSource.TLGeometryData.Item(11).DatumValue < 2 Then
            Drawing.DrawLine(centerX, centerY + Diameter / 2, centerX, centerY - Diameter / 2)
        Else
            Drawing.DrawLine(centerX + Diameter / 2, centerY, centerX - Diameter / 2, centerY)
        End If

    End Sub

    ''' <summary>
    ''' Mixed layout. DrawRibbons changes NoOfBands, so the original pass count is kept in temp
    ''' first. The return value x is half the length of the centre line drawn at right angles to the
    ''' ribbons. The last pass is labelled under that line, with hstep matching the ribbon width.
    ''' </summary>
    Private Sub DrawMixed(ByRef m_DataSource As STDrawings, ByRef NoOfBands As Short, ByRef Drawing As EDRDraw, ByRef Diameter As Single, ByRef centerX As Single, ByRef centerY As Single, ByRef passInfoType As Short)
        Dim i As Short
        Dim x As Single
        Dim temp As Short

        temp = NoOfBands
        x = DrawRibbons(m_DataSource, NoOfBands, Drawing, Diameter, centerX, centerY, mEnums.ePassType.eMixed, passInfoType)
        If m_DataSource.DataSource.TLGeometryData.Item(11).DatumValue < 2 Then
            Drawing.DrawLine(centerX, centerY + x, centerX, centerY - x)
        Else
            Drawing.DrawLine(centerX + x, centerY, centerX - x, centerY)
        End If
        Call DrawLineWithInfo(Drawing, m_DataSource, 1, temp, -1, 0, centerY - x, 0, centerY - x, System.DBNull.Value, Diameter / ((2 + ((temp - 2) / 2))))
    End Sub

    ''' <summary>
    ''' Splits the pass circle into parallel bands, drawing and labelling each band line through
    ''' DrawSegment. It returns the offset of the outermost band line, which DrawQuadrant and
    ''' DrawMixed use. NoOfBands is ByRef and is changed here. Ribbon layouts label one pass per
    ''' line; quadrant lines and most mixed lines carry two.
    ''' </summary>
    Private Function DrawRibbons(ByRef m_DataSource As STDrawings, ByRef NoOfBands As Short, ByRef Drawing As EDRDraw, ByRef Diameter As Single, ByRef centerX As Single, ByRef centerY As Single, ByRef passType As mEnums.ePassType, ByRef passInfoType As Short) As Single

        Dim i As Short
        Dim Width As Single
        Dim Offset As Short
        Dim OddFlag As Boolean
        Dim j As Single
        Dim temperorySpace1, temperorySpace2, numberOfBandsPerSegment As Short
        Dim HalfBands As Short
        Dim vPassInfo As Object
        Dim passInforField As String

        ' The pass info field is chosen and split the same way as in DrawPass.
        If passInfoType = 1 Then
            passInforField = m_DataSource.DataSource.TLGeometryData.Item(m_DataSource.DataSource.TLGeometryData.Count - 2).DatumValue
        Else
            passInforField = m_DataSource.DataSource.TLGeometryData.Item(m_DataSource.DataSource.TLGeometryData.Count - 1).DatumValue
        End If

        vPassInfo = Split(passInforField, ",")

        If passType = mEnums.ePassType.eRibbon Then
            numberOfBandsPerSegment = 1
        Else
            numberOfBandsPerSegment = 2
        End If

        ' A count of 0 is treated as 1, so the band width below never divides by zero.
        If NoOfBands = 0 Then NoOfBands = 1

        ' Mixed layouts use 2 + (n - 2) / 2 bands and quadrant layouts n / 2, assigned to a Short
        ' and so rounded. For example, 6 mixed passes give 4 bands and 8 quadrant passes give 4.
        If passType = mEnums.ePassType.eMixed Then
            NoOfBands = 2 + ((NoOfBands - 2) / 2)
        ElseIf passType = mEnums.ePassType.eQuadrant Then
            NoOfBands = NoOfBands / 2
        End If

        ' Calculate the width of the ribbon
        Width = Diameter / NoOfBands


        ' Odd band count: with Offset (n - 1) / 2, lines fall at ((i - Offset) × Width) + Width /
        ' 2, and non-ribbon layouts draw one line fewer.
        If NoOfBands Mod 2 <> 0 Then
            OddFlag = True
            ' Ribbons above x-axis - segments (strips) and ribbons
            Offset = (NoOfBands - 1) / 2
            If passType <> mEnums.ePassType.eRibbon Then
                NoOfBands = NoOfBands - 1
            End If
        Else
            OddFlag = False
            ' Ribbons above x-axis - only segments
            Offset = NoOfBands / 2
            ' Even band count: Offset is n / 2 - 1. A first line goes through the centre at H 0,
            ' labelled with pass n / 2 for ribbon layouts, and the loop then places lines at (i -
            ' Offset) × Width.
            Offset = Offset - 1
            If passType = mEnums.ePassType.eRibbon Then
                temperorySpace1 = NoOfBands / 2
                temperorySpace2 = -1
            End If
            HalfBands = NoOfBands / 2
            Call DrawSegment(m_DataSource, Drawing, Diameter / 2, 0, centerX, centerY, numberOfBandsPerSegment, temperorySpace1, temperorySpace2, vPassInfo, Width)

        End If

        ' Example: a ribbon layout with 4 passes on a 175.5 circle has Width 43.875 and Offset 1.
        ' After the centre line, the loop draws lines at H -43.875, 0, 43.875 and 87.75 for passes
        ' 1 to 4, and the function returns 43.875.
        For i = 0 To NoOfBands - 1
            Select Case passType
                Case mEnums.ePassType.eRibbon
                    temperorySpace1 = i + 1
                    temperorySpace2 = -1
                Case mEnums.ePassType.eQuadrant
                    temperorySpace1 = ((2 * i) + 2) - 1
                    temperorySpace2 = ((2 * i) + 2)
                Case mEnums.ePassType.eMixed
                    If i = 0 Or i = NoOfBands Then  ' Eye and wall or it is a Quadrant/Mixed design
                        temperorySpace1 = i + 1
                        temperorySpace2 = -1
                    Else  ' Mixed design
                        temperorySpace1 = (2 * (i + 1)) - 2
                        temperorySpace2 = (2 * (i + 1)) - 1
                    End If
            End Select
            If OddFlag Then
                Call DrawSegment(m_DataSource, Drawing, Diameter / 2, ((i - Offset) * Width) + (Width / 2), centerX, centerY, numberOfBandsPerSegment, temperorySpace1, temperorySpace2, vPassInfo, Width)
                ' An odd quadrant layout draws one more line after the last loop pass. It advances
                ' i so that the extra line uses the next position and pass pair.
                If passType = mEnums.ePassType.eQuadrant And i = NoOfBands - 1 Then
                    i = i + 1
                    temperorySpace1 = ((2 * (i + 1)) - 1)
                    temperorySpace2 = ((2 * (i + 1)))
                    Call DrawSegment(m_DataSource, Drawing, Diameter / 2, ((i - Offset) * Width) + (Width / 2), centerX, centerY, numberOfBandsPerSegment, temperorySpace1, temperorySpace2, vPassInfo, Width)
                End If
            Else
                Call DrawSegment(m_DataSource, Drawing, Diameter / 2, (((i - Offset) * Width)), centerX, centerY, numberOfBandsPerSegment, temperorySpace1, temperorySpace2, vPassInfo, Width)
            End If
        Next
        ' The return value is Offset × Width, less half a width for odd counts.
        If OddFlag Then
            DrawRibbons = (Offset * Width) - (Width / 2)
        Else
            DrawRibbons = (Offset * Width)
        End If
    End Function

    ''' <summary>
    ''' Draws the chord of the pass circle at distance H from the centre and hands it to
    ''' DrawLineWithInfo with the two pass numbers. If item 11 is below 2 the chord is horizontal at
    ''' y = YCentre - H; otherwise it is vertical at x = XCentre - H. Abs keeps the square root real
    ''' if |H| exceeds Radius, and at H = Radius the chord has zero length. Example: Radius 87.75
    ''' and H 43.875 give a half chord of 75.99.
    ''' </summary>
    Function DrawSegment(ByRef m_DataSource As STDrawings, ByRef Drawing As EDRDraw, ByRef Radius As Single, ByRef H As Single, ByRef XCentre As Single, ByRef YCentre As Single, ByRef noOfPassesPerSegment As Short, ByRef passIndex1 As Short, ByRef passIndex2 As Short, ByRef vInfo As Object, ByRef hstep As Single) As Integer
        Dim lineX2, lineX1, lineY1, lineY2 As Single

        If m_DataSource.DataSource.TLGeometryData.Item(11).DatumValue < 2 Then
            lineX1 = XCentre - Math.Sqrt(System.Math.Abs(Radius * Radius - H * H))
            lineX2 = XCentre + Math.Sqrt(System.Math.Abs(Radius * Radius - H * H))
            lineY1 = YCentre - H
            lineY2 = YCentre - H
        Else
            lineX1 = XCentre - H
            lineX2 = XCentre - H
            lineY1 = YCentre - Math.Sqrt(System.Math.Abs(Radius * Radius - H * H))
            lineY2 = YCentre + Math.Sqrt(System.Math.Abs(Radius * Radius - H * H))
        End If

        Call DrawLineWithInfo(Drawing, m_DataSource, 0, passIndex1, passIndex2, lineX1, lineY1, lineX2, lineY2, vInfo, hstep)

    End Function

    ''' <summary>
    ''' Draws a line, then labels it with the tube count of one or two passes read from the
    ''' exchanger database. Each pass's count sums CountTubesInPass over its tube lines, using their
    ''' end centre positions and the in-line tube pitch. The Static Prev values remember the last
    ''' labelled line's end points across calls, including later drawings, and are used in place of
    ''' a zero or very short line's span. Any exception is caught and ignored, which skips the rest
    ''' of that call.
    ''' </summary>
    Private Sub DrawLineWithInfo(ByRef Drawing As EDRDraw, ByRef m_DataSource As STDrawings, ByRef infoType As Short, ByRef passIndex1 As Short, ByRef passIndex2 As Short, ByRef XStart As Single, ByRef yStart As Single, ByRef XEnd As Single, ByRef YEnd As Single, ByRef vInfo As Object, ByRef hstep As Single)
        Dim str1, str2 As String
        Dim count, num As Short
        Static PrevX, PrevXEnd, PrevY, PrevYEnd As Single
        Static X1, X2, Y1, Y2, Pitch As Single

        Try
            Drawing.DrawLine(XStart, yStart, XEnd, YEnd)

            Dim pass1 As ATVDB2Exchanger._PassRegion
            Dim TubeLines1 As ATVDB2Exchanger._TubeLines
            Dim CentrePosition1 As ATVDB2Exchanger._CentrePositions


            ' PassRegion.Item is indexed by the pass number passed in. Tube lines and centre
            ' positions are 1-based here.
            pass1 = m_DataSource.DBSys2Exchanger.TubeBundle.PassRegion.Item(passIndex1)

            count = 0
            TubeLines1 = pass1.TubeLine
            num = TubeLines1.Count

            For i As Short = 1 To num
                CentrePosition1 = TubeLines1.Item(i).CentrePosition
                X1 = CentrePosition1.Item(1).x.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                X2 = CentrePosition1.Item(2).x.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                Y1 = CentrePosition1.Item(1).y.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                Y2 = CentrePosition1.Item(2).y.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                Pitch = m_DataSource.DBSys2Exchanger.TubeBundle.tubePitchInLine.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                count = count + CountTubesInPass(X1, Y1, X2, Y2, Pitch, m_DataSource.DataSource.ExchTubes.TubeLineOrientation)
                CentrePosition1 = Nothing
            Next
            TubeLines1 = Nothing
            pass1 = Nothing

            ' Str puts a leading space before a non-negative count, for example " 12".
            str1 = Str(count)

            ' For multi-pass 
            If passIndex2 <> -1 Then
                Dim pass2 As ATVDB2Exchanger._PassRegion
                Dim TubeLines2 As ATVDB2Exchanger._TubeLines
                Dim CentrePosition2 As ATVDB2Exchanger._CentrePositions

                pass2 = m_DataSource.DBSys2Exchanger.TubeBundle.PassRegion.Item(passIndex2)

                count = 0
                TubeLines2 = pass2.TubeLine
                num = TubeLines2.Count

                For i As Short = 1 To num
                    CentrePosition2 = TubeLines2.Item(i).CentrePosition
                    X1 = CentrePosition2.Item(1).x.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                    X2 = CentrePosition2.Item(2).x.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                    Y1 = CentrePosition2.Item(1).y.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                    Y2 = CentrePosition2.Item(2).y.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                    Pitch = m_DataSource.DBSys2Exchanger.TubeBundle.tubePitchInLine.Value(ATVDB2Exchanger._IDataItem.eDataSource.ds_IEDR)
                    count = count + CountTubesInPass(X1, Y1, X2, Y2, Pitch, m_DataSource.DataSource.ExchTubes.TubeLineOrientation)
                    CentrePosition2 = Nothing
                Next
                TubeLines2 = Nothing
                pass2 = Nothing

                str2 = Str(count)
            End If

            ' Single label. A call with XStart = XEnd = 0, as DrawMixed makes, takes the previous
            ' line's span and writes the count hstep / 2 below it, or beside it for vertical
            ' chords. Other calls with equal x write it hstep / 2 above or to the right of the
            ' point. A normal line gets the label hstep / 2 above its middle.
            If passIndex2 = -1 Then
                If XEnd = XStart Then
                    'special case of band boundaty curves drawn on X or Y at HPP or relv PCs
                    If XEnd = 0 Then
                        XEnd = PrevXEnd
                        XStart = PrevX
                        If m_DataSource.DataSource.TLGeometryData.Item(11).DatumValue < 2 Then
                            Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, (XStart + XEnd) / 2, yStart - (hstep / 2), (XStart + XEnd) / 2, yStart - (hstep / 2), str1)
                        Else
                            yStart = PrevYEnd
                            YEnd = PrevY
                            Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, XStart - (hstep / 2), (yStart + YEnd) / 2, XStart - (hstep / 2), (yStart + YEnd) / 2, str1)
                        End If

                    Else
                        If m_DataSource.DataSource.TLGeometryData.Item(11).DatumValue < 2 Then
                            Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, XStart, yStart + (hstep / 2), XStart, yStart + (hstep / 2), str1)
                        Else
                            Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, XStart + (hstep / 2), (yStart + YEnd) / 2, XStart + (hstep / 2), (yStart + YEnd) / 2, str1)
                        End If
                    End If
                Else
                    Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, (XStart + XEnd) / 2, yStart + (hstep / 2), (XStart + XEnd) / 2, yStart + (hstep / 2), str1)
                End If
            Else
                ' Two labels, for pass 1 and pass 2, are placed a quarter and three quarters along
                ' the line and hstep / 1.7 beyond it. A line shorter than 2 units along its
                ' direction uses the previous line's span instead. Example: a horizontal chord
                ' from -76 to 76 with hstep 43.875 puts the labels at x -38 and 38, 25.8 above the
                ' chord.
                If m_DataSource.DataSource.TLGeometryData.Item(11).DatumValue < 2 Then
                    If (Math.Abs(XEnd - XStart) < 2.0#) Then
                        XEnd = PrevXEnd
                        XStart = PrevX
                    End If
                    Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, XStart + ((XEnd - XStart) / 4), yStart + (hstep / 1.7), XStart + ((XEnd - XStart) / 3), yStart + (hstep / 1.7), str1)
                    Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, XStart + ((XEnd - XStart) * 3 / 4), yStart + (hstep / 1.7), XEnd - ((XEnd - XStart) / 3), yStart + (hstep / 1.7), str2)
                Else
                    If (Math.Abs(YEnd - yStart) < 2.0#) Then
                        YEnd = PrevY
                        yStart = PrevYEnd
                    End If
                    Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, XStart + (hstep / 1.7), yStart + ((YEnd - yStart) / 4), XStart + (hstep / 1.7), yStart + ((YEnd - yStart) / 3), str1)
                    Drawing.WriteTextAlign(DrawingTextAlign.TA_CENTER, DrawingTextBkMode.TRANSPARENT, XStart + (hstep / 1.7), yStart + ((YEnd - yStart) * 3 / 4), XEnd + (hstep / 1.7), YEnd - ((YEnd - yStart) / 3), str2)

                End If
            End If

            ' The end points just used, after any substitution, become the previous line for the
            ' next call.
            PrevX = XStart
            PrevXEnd = XEnd
            PrevY = yStart
            PrevYEnd = YEnd

        Catch
        End Try


    End Sub

    Private Function ScaleFont(ByRef dimScale As Single) As Short
        Return Int((dimScale + 59.975) / 3.7567)
    End Function

    ''' <summary>
    ''' The tubes on one tube line are its span along the line direction divided by the pitch,
    ''' rounded by CShort, plus one. For example, x from -100 to 100 at pitch 25 gives 9.
    ''' Orientations other than row and column return 0. A zero pitch makes CShort overflow, and
    ''' DrawLineWithInfo's Catch absorbs the exception.
    ''' </summary>
    Private Function CountTubesInPass(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single, ByRef Pitch As Single, ByRef TubeLineOrientation As mEnums.eTubeLineOrientation) As Short
        Select Case TubeLineOrientation
            Case mEnums.eTubeLineOrientation.lTLRow
                CountTubesInPass = CShort(System.Math.Abs(X2 - X1) / Pitch) + 1
            Case mEnums.eTubeLineOrientation.lTLColumn
                CountTubesInPass = CShort(System.Math.Abs(Y2 - Y1) / Pitch) + 1
        End Select
    End Function

    ''' <summary>
    ''' Draws a small dimensioned sketch of the tube pattern at (X, Y). It shows tube circles of
    ''' radius R1 with centre spacing in proportion to pitch over OD, a diameter dimension, a pitch
    ''' dimension, and a lane arrow whose direction follows TLGeometryData item 9. tubeLayout picks
    ''' the sketch: 60 and 30 are triangular, 90 square and 45 rotated square. Any other value draws
    ''' nothing.
    ''' </summary>
    Private Sub DrawTubePatternDiagram(ByRef Drawing As EDRDraw, ByRef m_DataSource As SPDataset, ByRef titleBoxHeight As Single, ByRef X As Single, ByRef Y As Single, ByRef fDlDmUn As Single)
        Dim Scale As Single 'ratio of pitch to OD
        Dim L, W, R1 As Single 'L is vertical tube pitch -> W is horizontal tube pitch
        Dim Pitch As String
        Dim tubeLayout As Short
        Dim OD As String
        Dim diamONE As Single
        Dim laneonOff As Short
        Dim Units As Short
        Dim t_Pitch As TLGeoTableDatum

        Units = DrawSubroutines.Details.Units
        ' Pitch is item 19, and an empty value ends the routine before anything is drawn. When the
        ' item is flagged, it is converted like the geometry table: × 1000, and / 25.4 for
        ' English.
        t_Pitch = m_DataSource.TLGeometryData(19)
        Pitch = t_Pitch.DatumValue

        If String.IsNullOrEmpty(Pitch) Then
            Return
        End If

        If t_Pitch.IsUnitConversionNeeded Then
            If Units = eUnits.English Then
                Pitch = (CType(Pitch, Single) * 1000 / 25.4#).ToString("####0.####")
            Else
                Pitch = (CType(Pitch, Single) * 1000).ToString("####0.####")
            End If
        End If
        ' Item 9 sets laneonOff when it is not blank; a blank value leaves it 0.
        If m_DataSource.TLGeometryData(9).DatumValue <> "" Then
            laneonOff = m_DataSource.TLGeometryData(9).DatumValue
        End If

        tubeLayout = m_DataSource.ExchTubes.TubeLayout
        ' OD is the tube diameter in display units with up to three decimals. Its ratio to Pitch
        ' sets the sketch proportions.
        If Units = eUnits.English Then
            OD = (m_DataSource.ExchTubes.TubeDiameter / 25.4#).ToString("####0.###")
        Else
            OD = (m_DataSource.ExchTubes.TubeDiameter).ToString("####0.###")
        End If

        W = 10
        ' R1 is a sixth of titleBoxHeight, and Scale = R1 × pitch / OD is half the centre spacing,
        ' so circles of diameter 2 R1 sit 2 Scale apart in the true pitch-to-diameter ratio. If
        ' Scale would exceed a quarter of titleBoxHeight, it is capped and R1 is shrunk to keep
        ' the ratio. Example: height 128.7, pitch 25 and OD 19.05 give R1 21.45 and Scale 28.15,
        ' under the 32.18 cap.
        R1 = titleBoxHeight / 6
        Scale = R1 * (CType(Pitch, Double) / CType(OD, Double))

        If Scale > titleBoxHeight / 4 Then
            Scale = titleBoxHeight / 4
            R1 = Scale / (CType(Pitch, Double) / CType(OD, Double))
        End If
        ' L places the apex of an equilateral triangle of side 2 Scale whose base is at Y - Scale.
        ' The triangle's height is 2 × 0.866 × Scale, so the apex lands at Y + L; with Scale
        ' 28.15, L is 20.6.
        L = 2 * (0.866 * Scale) - Scale
        With Drawing
            Select Case tubeLayout
                Case 60
                    'Horizontal Triangular Pattern
                    .DrawArc(0, R1, 0, 360, X + Scale, Y - Scale, False) 'bottom right circle
                    .DrawArc(0, R1, 0, 360, X + Scale, Y + Scale, False) 'Top right circle
                    .DrawArc(0, R1, 0, 360, X - L, Y, False) 'Left middle circle

                    .DrawLine(X + Scale, Y - Scale, X + Scale, Y + Scale) 'right side vertical line
                    .DrawLine(X - L, Y, X + Scale, Y + Scale) 'Left top slant back line
                    .DrawLine(X - L, Y, X + Scale, Y - Scale) 'Left bottom slant back line

                    'T boundary of tubes
                    .DrawLine(X - (2.25 * Scale), Y - R1, X - (1.1 * Scale), Y - R1)
                    .DrawLine(X - (2.25 * Scale), Y + R1, X - (1.1 * Scale), Y + R1)

                    'diameter arrow for right side tubes of each lane
                    DrawArrow45(Drawing, X - 2 * Scale, Y + (2 * R1), X - 2 * Scale, Y + R1, 0.25 * R1)
                    DrawArrow45(Drawing, X - 2 * Scale, Y - (2 * R1), X - 2 * Scale, Y - R1, 0.25 * R1)

                    'ALL LEFT SIDE
                    .WriteTextAlign(6, 8, X - (2.25 * Scale), Y - (0.25 * R1), X - (2.25 * Scale), Y - (0.25 * R1), CType(OD, Single).ToString("#0.00")) 'TUBE DIAMETER

                    'Right SIDE
                    .DrawLine(X + (3 * Scale), Y - Scale, X + (2 * Scale), Y - Scale)
                    .DrawLine(X + (3 * Scale), Y + Scale, X + (2 * Scale), Y + Scale)

                    DrawArrow45(Drawing, X + (2.75 * Scale), Y + (2.5 * Scale), X + (2.75 * Scale), Y + (Scale), 0.25 * R1)
                    DrawArrow45(Drawing, X + (2.75 * Scale), Y - (2.5 * Scale), X + (2.75 * Scale), Y - (Scale), 0.25 * R1)
                    .WriteTextAlign(6, 0, X + (2.5 * Scale), Y + (0.25 * R1), X + (2.5 * Scale), Y + (0.25 * R1), CType(Pitch, Single).ToString("#0.0000")) 'TUBE PITCH

                    ' A laneonOff of 1 points the lane arrow from top to bottom; any other value
                    ' points it from bottom to top.
                    If laneonOff = 1 Then
                        DrawArrow45(Drawing, X + (Scale / 6), Y + (2 * Scale), X + (Scale / 6), Y - (2 * Scale), 0.25 * R1)
                    Else : DrawArrow45(Drawing, X + (Scale / 6), Y - (2 * Scale), X + (Scale / 6), Y + (2 * Scale), 0.25 * R1)
                    End If
                    'LANE PITCH

                Case 30
                    'Vertical Triangular Pattern
                    .DrawArc(0, R1, 0, 360, X - (Scale), Y - Scale, False) 'bottom left circle
                    .DrawArc(0, R1, 0, 360, X + (Scale), Y - Scale, False) 'bottom right circle
                    .DrawArc(0, R1, 0, 360, X, Y + L, False) 'Top middle circle

                    .DrawLine(X - Scale, Y - Scale, X + Scale, Y - Scale) ' Bottom line
                    .DrawLine(X + Scale, Y - Scale, X, Y + L) 'right slant line
                    .DrawLine(X - Scale, Y - Scale, X, Y + L) 'Left slant line

                    'L boundary of tubes
                    .DrawLine(X + (0.75 * Scale), Y + L + R1, X + (2.5 * Scale), Y + L + R1)
                    .DrawLine(X + (0.75 * Scale), Y + L - R1, X + (2.5 * Scale), Y + L - R1)

                    'diameter arrow on top middle tube of each lane
                    DrawArrow45(Drawing, X + (2.25 * Scale), Y + L + (2 * R1), X + (2.25 * Scale), Y + L + R1, 0.25 * R1)
                    DrawArrow45(Drawing, X + (2.25 * Scale), Y + L - (2 * R1), X + (2.25 * Scale), Y + L - R1, 0.25 * R1)

                    'Top SIDE
                    .WriteTextAlign(6, 0, X + (2.25 * Scale), Y + (1.1 * L), X + (2.25 * Scale), Y + (1.1 * L), CType(OD, Single).ToString("#0.00")) 'TUBE DIAMETER

                    'ALL Bottom SIDE
                    .DrawLine(X - (Scale), Y - (3 * Scale), X - (Scale), Y - (2 * Scale))
                    .DrawLine(X + (Scale), Y - (3 * Scale), X + (Scale), Y - (2 * Scale))
                    DrawArrow45(Drawing, X - (2 * Scale), Y - (2.75 * Scale), X - (Scale), Y - (2.75 * Scale), 0.25 * R1)
                    DrawArrow45(Drawing, X + (2 * Scale), Y - (2.75 * Scale), X + (Scale), Y - (2.75 * Scale), 0.25 * R1)

                    .WriteTextAlign(6, 0, X, Y - (2.5 * Scale), X, Y - (2.5 * Scale), CType(Pitch, Single).ToString("#0.0000")) 'TUBE PITCH
                    If laneonOff = 1 Then
                        DrawArrow45(Drawing, X, Y + Scale + (R1), X, Y - Scale - (R1), 0.25 * R1)
                    Else : DrawArrow45(Drawing, X, Y - Scale - (R1), X, Y + Scale + (R1), 0.25 * R1)
                    End If
                    'LANE PITCH

                Case 90
                    'Vertical Square Pattern
                    .DrawArc(0, R1, 0, 360, X - (Scale), Y + (Scale), False) 'nw
                    .DrawArc(0, R1, 0, 360, X - (Scale), Y - (Scale), False) 'sw
                    .DrawArc(0, R1, 0, 360, X + (Scale), Y + (Scale), False) 'ne
                    .DrawArc(0, R1, 0, 360, X + (Scale), Y - (Scale), False) 'se

                    .DrawLine(X - (Scale), Y + (Scale), X + (Scale), Y + (Scale)) 'Top Horizontal
                    .DrawLine(X - (Scale), Y - (Scale), X + (Scale), Y - (Scale)) 'Bottom horizontal
                    .DrawLine(X - (Scale), Y + (Scale), X - (Scale), Y - (Scale)) 'Left vertical
                    .DrawLine(X + (Scale), Y + (Scale), X + (Scale), Y - (Scale))  'Right vertical

                    'T boundary of tubes
                    .DrawLine(X + (Scale) + R1, Y + (Scale) - R1, X + (Scale) + (2.5 * R1), Y + (Scale) - R1)
                    .DrawLine(X + (Scale) + R1, Y + (Scale) + R1, X + (Scale) + (2.5 * R1), Y + (Scale) + R1)

                    'diameter arrow outer most right tubes of each lane
                    DrawArrow45(Drawing, X + (Scale) + 2.25 * R1, Y + (Scale) + 2 * R1, X + (Scale) + 2.25 * R1, Y + (Scale) + R1, 0.25 * R1)
                    DrawArrow45(Drawing, X + (Scale) + 2.25 * R1, Y + (Scale) - 2 * R1, X + (Scale) + 2.25 * R1, Y + (Scale) - R1, 0.25 * R1)

                    'ALL TOP SIDE
                    .WriteTextAlign(6, 0, X + (Scale) + (2.25 * R1), Y + (Scale) + (0.2 * R1), X + (Scale) + (2.25 * R1), Y + (Scale) + (0.2 * R1), CType(OD, Single).ToString("#0.00")) 'TUBE DIAMETER

                    'left SIDE
                    .DrawLine(X - (Scale) - (3 * R1), Y - (Scale), X - (Scale) - (1.25 * R1), Y - (Scale))
                    .DrawLine(X - (Scale) - (3 * R1), Y + (Scale), X - (Scale) - (1.25 * R1), Y + (Scale))
                    DrawArrow45(Drawing, X - (Scale) - (2.75 * R1), Y + (1.5 * Scale), X - (Scale) - (2.75 * R1), Y + (Scale), 0.25 * R1)
                    DrawArrow45(Drawing, X - (Scale) - (2.75 * R1), Y - (1.5 * Scale), X - (Scale) - (2.75 * R1), Y - (Scale), 0.25 * R1)

                    .WriteTextAlign(6, 0, X - (Scale) - (2.75 * R1), Y + (0.2 * R1), X - (Scale) - (2.75 * R1), Y + (0.2 * R1), CType(Pitch, Single).ToString("#0.0000")) 'TUBE PITCH
                    If laneonOff = 1 Then
                        DrawArrow45(Drawing, X, Y + Scale + (1.25 * R1), X, Y - Scale - (1.25 * R1), 0.25 * R1)
                    Else : DrawArrow45(Drawing, X, Y - Scale - (1.25 * R1), X, Y + Scale + (1.25 * R1), 0.25 * R1)
                    End If
                    'LANE PITCH

                Case 45
                    'Diamond Square Pattern
                    Scale = (Scale ^ 2 + Scale ^ 2) ^ 0.5
                    ' Scale was multiplied by √2 just above. Neighbouring diamond tubes, each
                    ' Scale from the centre along one axis, therefore stay twice the original
                    ' Scale apart, as in the square pattern.
                    .DrawArc(0, R1, 0, 360, X, Y - Scale, False) 's
                    .DrawArc(0, R1, 0, 360, X + Scale, Y, False) 'e
                    .DrawArc(0, R1, 0, 360, X, Y + Scale, False) 'n
                    .DrawArc(0, R1, 0, 360, X - Scale, Y, False) 'w

                    .DrawLine(X - Scale, Y, X, Y + Scale) 'lower left vertical
                    .DrawLine(X, Y + Scale, X + Scale, Y) 'higher left vertical
                    .DrawLine(X + Scale, Y, X, Y - Scale)  'Right vertical
                    .DrawLine(X, Y - Scale, X - Scale, Y) 'Lower right vertical

                    'T boundary of tubes
                    .DrawLine(X + Scale + (R1), Y - R1, X + Scale + (2.5 * R1), Y - R1)
                    .DrawLine(X + Scale + (R1), Y + R1, X + Scale + (2.5 * R1), Y + R1)

                    'diameter arrow outer most right tubes of each lane
                    DrawArrow45(Drawing, X + Scale + (2.25 * R1), Y + (2.5 * R1), X + Scale + (2.25 * R1), Y + (R1), 0.25 * R1)
                    DrawArrow45(Drawing, X + Scale + (2.25 * R1), Y - (2.5 * R1), X + Scale + (2.25 * R1), Y - (R1), 0.25 * R1)

                    'ALL TOP SIDE
                    .WriteTextAlign(6, 0, X + Scale + (2.25 * R1), Y + (0.25 * R1), X + Scale + (2.25 * R1), Y + (0.25 * R1), CType(OD, Single).ToString("#0.00")) 'TUBE DIAMETER

                    'left SIDE
                    .DrawLine(X - (0.5 * Scale), Y + (1.5 * Scale), X - (Scale), Y + (2 * Scale))
                    .DrawLine(X - (1.5 * Scale), Y + (0.5 * Scale), X - (2 * Scale), Y + (Scale))
                    DrawArrow45(Drawing, X - (0.375 * Scale), Y + (2.375 * Scale), X - (0.875 * Scale), Y + (1.875 * Scale), 0.25 * R1)
                    DrawArrow45(Drawing, X - (2.375 * Scale), Y + (0.375 * Scale), X - (1.875 * Scale), Y + (0.875 * Scale), 0.25 * R1)

                    .WriteTextAlign(6, 0, X - (1.5 * Scale), Y + (1.5 * Scale), X - (1.5 * Scale), Y + (1.5 * Scale), CType(Pitch, Single).ToString("#0.0000")) 'TUBE PITCH
                    If laneonOff = 1 Then
                        DrawArrow45(Drawing, X, Y - Scale - (1.5 * R1), X, Y + Scale + (1.5 * R1), 0.25 * R1)
                    Else : DrawArrow45(Drawing, X, Y + Scale + (1.5 * R1), X, Y - Scale - (1.5 * R1), 0.25 * R1)
                    End If
                    'LANE PITCH
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Draws the shaft from (X1, Y1) to (X2, Y2) and, when draw_head is True, two barbs at the end
    ''' point, each at 45 degrees to the shaft and √2 × Length long. The direction is normalised by
    ''' the shaft length, so the two points must differ. Optional fletchings repeat the barb pair at
    ''' the start point, spaced fletching_gap apart along the shaft when there is more than one.
    ''' </summary>
    Private Sub DrawArrow45(ByRef Drawing As EDRDraw, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Length As Single, Optional ByVal draw_head As Boolean = True, Optional ByVal num_fletchings As Short = 0, Optional ByVal fletching_gap As Single = 60)
        Dim dx As Single
        Dim dy As Single
        Dim arrow_len As Single
        Dim dxu As Single
        Dim dyu As Single
        Dim CX As Single
        Dim CY As Single
        Dim i As Short
        Dim f_dx As Single
        Dim f_dy As Single

        Drawing.DrawLine(X1, Y1, X2, Y2)

        dx = X2 - X1
        dy = Y2 - Y1
        arrow_len = Math.Sqrt(dx * dx + dy * dy)
        dxu = dx / arrow_len
        dyu = dy / arrow_len

        If num_fletchings > 1 Then
            f_dx = dxu * fletching_gap
            f_dy = dyu * fletching_gap
        End If

        ' The first barb is -u + n, where u is the unit direction and n its left normal, scaled by
        ' Length. For a shaft pointing down, u = (0, -1), the barb is (Length, Length).
        CX = -dyu - dxu
        CY = dxu - dyu
        CX = CX * Length
        CY = CY * Length

        If draw_head Then Drawing.DrawLine(X2, Y2, X2 + CX, Y2 + CY)

        For i = 0 To num_fletchings - 1

            Drawing.DrawLine(X1 + (i * f_dx), Y1 + (i * f_dy), X1 + (i * f_dx) + CX, Y1 + (i * f_dy) + CY)

        Next i

        ' The second barb is -u - n, which gives (-Length, Length) for a downward shaft.
        CX = (dyu - dxu) * Length
        CY = (-dxu - dyu) * Length

        If draw_head Then Drawing.DrawLine(X2, Y2, X2 + CX, Y2 + CY)

        For i = 0 To num_fletchings - 1

            Drawing.DrawLine(X1 + (i * f_dx), Y1 + (i * f_dy), X1 + (i * f_dx) + CX, Y1 + (i * f_dy) + CY)

        Next
    End Sub
    ''' <summary>
    ''' Builds the size text: shell diameter and tube length, preceded by StatHead's diameter and a
    ''' slash for K shells. Each value is converted to inches for English units and rounded to a
    ''' whole number by the Short conversion. Str adds a leading space, so a 1000 mm shell and 6096
    ''' mm tubes in English give " 39 -  240".
    ''' </summary>
    Private Function DiameterString(ByRef Exch As SPExchanger, ByRef StatHead As SPCylinder, ByRef Shell As SPCylinder, ByRef TubeLength As Single) As String
        If (DrawSubroutines.Details.Units = eUnits.English) Then
            If (Exch.ShellType = "K") Then
                DiameterString = Str(CType(StatHead.Diameter / 25.4#, Short)) & "/" & Str(CType(Shell.Diameter / 25.4#, Short)) & " - " & Str(CType(TubeLength / 25.4#, Short))
            Else
                DiameterString = Str(CType(Shell.Diameter / 25.4#, Short)) & " - " & Str(CType(TubeLength / 25.4#, Short))
            End If
        Else
            If (Exch.ShellType = "K") Then
                DiameterString = Str(CType(StatHead.Diameter, Short)) & "/" & Str(CType(Shell.Diameter, Short)) & " - " & Str(CType(TubeLength, Short))
            Else
                DiameterString = Str(CType(Shell.Diameter, Short)) & " - " & Str(CType(TubeLength, Short))
            End If
        End If
    End Function
End Module
