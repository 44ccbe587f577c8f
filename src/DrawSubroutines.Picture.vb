' Renders one heat exchanger drawing to a screen device context, a metafile or a DXF file, and
' returns the resulting handle. DrawPicture first copies the caller's flags, pens, envelopes and
' DXF layer indices into a drawing-details record. It then derives a drawing gap from the total
' exchanger length, settles nozzle standouts and opens the output. Next it maps the layout with
' DoMapping and draws the border, then the front, shell and rear views, dimensions, titles and
' cross sections, in that order. Module-level values (hMeta, hdcMeta, the
' sLeft/sRight/stTop/sBottom extents, XSize and the Font objects) carry state between these steps
' and the routines they call.
Option Strict Off
Option Explicit On

Imports ATVDraw.BaseDrawingFunctions
Imports ATVService.EDRDocument
Imports BelneLia.Aspen.ExchangerRating
Imports ATVDrawCommon.Draw
Imports ATVDrawCommon.BaseDrawingFunctions
Imports System.Runtime.InteropServices
Imports LorreVio.STDrawings.Draw
Imports BelneLia.EDR.TubeLayout
Imports BelneLia.EDR.Mechanical.DatasetFunctions
Imports ATVBaseTubing.BaseTubingDrawingFunctions
Imports ATVDrawCommon.BaseDrawingFunctions.DrawSubroutines
Imports ATVDrawUtils

Partial Module DrawSubroutines

#Region "Public Routines"

#Region "DrawPicture"

    ''' <summary>
    ''' Returns hMeta. For a named file it is the handle from CloseFile, and it is 0 when that file
    ''' is then deleted as a temporary metafile. For screen output it is the device context created
    ''' here. Several ByRef arguments are written back: NozzleHeight, gLeft/gTop/gXSize/gYSize,
    ''' colEnv rectangles and colFonts entries. The caller's colFonts must not already hold any of
    ''' the font keys added below, because Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Public Function DrawPicture(ByRef DrawInst As ATVDrawUtils.EDRDraw,
                                ByRef sMetaFileName As Object,
                                ByRef sWeightsFile As String,
                                ByRef iDXF As Boolean,
                                ByRef ExchRun As SPRunDetails,
                                ByRef NozzleHeight As Single,
                                ByRef Units As String,
                                ByRef ExchErrors As SPErrorMessage,
                                ByRef Pulling As Single,
                                ByRef TubeNozRate As Short,
                                ByRef ShellNozRate As Short,
                                ByRef colEnv As Dictionary(Of String, SPEnvelope),
                                ByRef gLeft As Single, ByRef gTop As Single, ByRef gXSize As Single, ByRef gYSize As Single,
                                ByRef Flags As SPDrawingFlags,
                                ByRef Pens As SPPenDetails,
                                ByRef iWeightsFile As Short,
                                ByRef colFonts As Dictionary(Of String, SPFont),
                                ByRef iDXFLayers() As Short,
                                ByRef colFillDetails As List(Of SPFillDetails),
                                ByRef m_DrawingType As STDrawings.eDrawingType,
                                ByRef m_DataSource As SPDataset) As Integer

        ' Several locals are reused for unrelated values. Layer is passed to DrawShell and
        ' DrawRear, then holds the inlet assembly length, and later the drawing width. Dim2 is
        ' later reused as the drawing height.
        Dim IX As Single, IY As Single, Layer As Single, yBottom As Single, yTop As Single, ShellDim1 As Single, HeadDim As Single, ShellDim2 As Single
        Dim SupportStandout As Short, DimLevel As Short, dx As Short, ShellValue As Short, RearValue As Short, DimValue As Short
        Dim DimFlag As Boolean, Dim2 As Single, ShellIndex As Short, Dim3 As Single, dy As Single, SectionValue As Short
        Dim FrontDim As Single, BorderDim As Single, OldDrawInletOnLeft As Boolean, tempFacing As Single
        ' Z and az are 61-element arrays passed to DrawFront, DrawShell, DrawRear and
        ' AddDimensions, so every stage works on the same arrays.
        Dim Gap As Short, LL As Short, Z(60) As Single, az(60) As Single
        Dim AllDone As Boolean, StartLine As Short, xel As Single, curDXFLayer As STDrawings.eDXFLayer
        Dim item As SPSupport, nz As SPNozzle, thisEnv As SPEnvelope
        Dim myEnv As New SPEnvelope
        Dim sKeyMechanical As String

        'iDXFLayers as a array with the index to the dxf layer.
        'iDXFLayers(dxfDimensions) = index to the layer.

        Dim theDrawingDetails As SPDrawingDetails
        ' The record's drawing, exchanger, envelope, DXF and units fields are overwritten from the
        ' arguments, so the caller's Flags and Pens govern this drawing.
        theDrawingDetails = Details
        theDrawingDetails.DrawingFlags = Flags
        theDrawingDetails.Pens = Pens
        ' -1 marks that no bold pen exists yet. One is created only for non-DXF output and set
        ' back to -1 after it is deleted.
        theDrawingDetails.Pens.BoldPen = -1
        theDrawingDetails.Drawing = DrawInst
        theDrawingDetails.Exchanger = m_DataSource.Exchanger 'Exchanger
        theDrawingDetails.colEnv = colEnv
        theDrawingDetails.colFillDetails = colFillDetails
        theDrawingDetails.DXF = iDXF
        theDrawingDetails.Units = m_DataSource.ExchangerUnits
        theDrawingDetails.DiagnosticFile = Flags.DiagnosticFile
        ' Copies the DXF layer index for every layer from dxfDimensions up to 20, so iDXFLayers
        ' must reach index 20.
        For curDXFLayer = STDrawings.eDXFLayer.dxfDimensions To 20
            theDrawingDetails(curDXFLayer) = iDXFLayers(curDXFLayer)
        Next curDXFLayer
        ' Zero offsets so nothing drawn later is shifted by values left over from a previous
        ' drawing.
        theDrawingDetails.xAdd = 0
        theDrawingDetails.yAdd = 0

        'Set the DXF scale to false if only the drawing is selected..ie no parts list
        'until the parts list DXF code is written
        If theDrawingDetails.DrawingFlags.DrawExchangerOnly Then
            ' DXF coordinates are left unscaled when only the exchanger is drawn and scaled when
            ' the full sheet is produced.
            theDrawingDetails.Drawing.ScaleDXFCoordinates = False
        Else
            theDrawingDetails.Drawing.ScaleDXFCoordinates = True
        End If

        ' Starts the return value at 0 before any output is created.
        hMeta = 0
        ' AllDone is true for non-mechanical drawings. It chooses the title mapping size and
        ' whether DrawTitles or DrawMechTitles writes the titles.
        AllDone = Not theDrawingDetails.DrawingFlags.Mechanical


        ' Shows a wait cursor for the whole rendering; both closing branches set it back to the
        ' arrow.
        System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Wait

        'Set the standout to the value of the support standout.
        If m_DataSource.colSupports.Count > 0 Then
            ' Only the first support's standout is used; with no supports SupportStandout stays 0.
            SupportStandout = m_DataSource.colSupports(0).Standout
        End If

        'Open the weights and measures file if required and as a mechanical drawing
        If theDrawingDetails.DrawingFlags.Mechanical And sWeightsFile <> "" Then
            ' FreeFile supplies an unused file number. The tab-separated header labels the weight
            ' column in lb or kg depending on the units.
            theDrawingDetails.WeightsFile = FreeFile()
            FileOpen(theDrawingDetails.WeightsFile, sWeightsFile, OpenMode.Output)

            If theDrawingDetails.Units = eUnits.English Then
                Print(theDrawingDetails.WeightsFile, "Component" & vbTab & "Weight (lb)")
            Else
                Print(theDrawingDetails.WeightsFile, "Component" & vbTab & "Weight (kg)")
            End If
            ' Print writes without ending the line, so this PrintLine ends the header row.
            PrintLine(theDrawingDetails.WeightsFile, " ")
        Else
            'Set the flag to indicate no values recorded.
            theDrawingDetails.WeightsFile = -1
        End If

        StartLine = 19

        'Calculate the total exchanger length include gaskets, etc for a mechanical drawing
        If theDrawingDetails.DrawingFlags.Mechanical Then

            '--- Calculates the full Exchanger Length for a
            '       mechanical drawing ---

            With m_DataSource.ExchDim
                ' D0, the full length including all end components, is the base from which Gap is
                ' derived below.
                .D0 = MechanicalGeometry.CalculateTotalExchangerLength(m_DataSource.Exchanger,
                                    m_DataSource.InletCoverPlate,
                                    m_DataSource.OutletCoverPlate,
                                    m_DataSource.StationaryHeadCylinder,
                                    m_DataSource.InletChannelDishedHead,
                                    m_DataSource.InletTubeSheet,
                                    m_DataSource.ShellCylinder,
                                    m_DataSource.ShellInletCylinder,
                                    m_DataSource.ShellInletCone,
                                    m_DataSource.ShellOutletCone,
                                    m_DataSource.ShellOutletCylinder,
                                    m_DataSource.OutletTubesheet,
                                    m_DataSource.RearHeadCylinder,
                                    m_DataSource.OutletChannelDishedHead,
                                    m_DataSource.VTypeInlet,
                                    m_DataSource.VTypeOutlet,
                                    m_DataSource.colFlanges,
                                    m_DataSource.colStatHeadNozzles,
                                    m_DataSource.colRearHeadNozzles)
            End With

        End If

        '--- Load the Gap variable ---
        If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
            ' For D and M shells the tube length is taken out and three stationary head diameters
            ' are added. For example, D0 6000, tube length 5000 and diameter 800 give (1000 +
            ' 2400) / 320 = 10.625, which the assignment to a Short rounds to 11. Other shells use
            ' D0 / 320, so 6400 gives 20.
            Gap = (m_DataSource.ExchDim.D0 - m_DataSource.ExchTubes.TubeLength + 3 * m_DataSource.StationaryHeadCylinder.Diameter) / 320
        Else
            Gap = m_DataSource.ExchDim.D0 / 320
        End If

        ' Gap is shared through the details record with the drawing routines, and it also widens
        ' every nozzle hub below.
        theDrawingDetails.Gap = Gap

        ' LL starts at 0. IX is advanced by LL after DrawFront and again after DrawShell, so each
        ' view starts where the previous one ended.
        LL = 0 'Decide upon a gap.

        ' For example, a Gap of 20 gives Scale10 = 80.
        theDrawingDetails.Scale10 = 4 * Gap

        'Push over the inlet if inlet on left for DXF..
        If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
            ' drawingType is read here before it is assigned from sMetaFileName below, so it
            ' reflects what the Drawing instance already held on entry. DXF output flips the inlet
            ' side. Screen and metafile output save the current side and force the inlet to the
            ' left. The non-DXF closing branch restores it.
            If theDrawingDetails.Drawing.drawingType = eDrawingType.ToDXF Then
                theDrawingDetails.DrawingFlags.DrawInletOnLeft = Not theDrawingDetails.DrawingFlags.DrawInletOnLeft
            ElseIf theDrawingDetails.Drawing.drawingType = eDrawingType.toHDC Or theDrawingDetails.Drawing.drawingType = eDrawingType.toMetafile Then
                OldDrawInletOnLeft = theDrawingDetails.DrawingFlags.DrawInletOnLeft
                theDrawingDetails.DrawingFlags.DrawInletOnLeft = True
            End If
        End If


        '--- Calculates the heights for a mechanical design ---
        If theDrawingDetails.DrawingFlags.Mechanical Then
            'Determine the notional nozzle height(Saddle Union case).
            NozzleHeight = 0
            ' NozzleHeight becomes the largest amount by which any shell nozzle stands out beyond
            ' the shell surface. For example, a standout of 700 on a 1000 diameter shell gives
            ' 200.
            For Each nz In m_DataSource.colShellNozzles
                If nz.Standout - 0.5 * m_DataSource.ShellCylinder.Diameter > NozzleHeight Then
                    NozzleHeight = nz.Standout - 0.5 * m_DataSource.ShellCylinder.Diameter
                End If
            Next
            ' If no shell nozzle rises past the surface, or there are none, a height is taken from
            ' the flanges. Ordinary nozzles need 200 plus the flange height, so a flange height of
            ' 150 gives 350. Flange-only nozzles and openings need just the flange height. The
            ' largest value wins.
            If NozzleHeight < 0.0001 Then
                'The standout was not specified so set it depending
                'on the flange height (i.e. for large flanges the nozzle standout maybe greater than 200mm)
                For Each nz In m_DataSource.colShellNozzles
                    If Not nz.NozzleType = mEnums.eNozzleType.nFlangeOnly And Not nz.NozzleType = mEnums.eNozzleType.nOpening Then
                        If 200 + nz.FlangeHeightL > NozzleHeight Then
                            NozzleHeight = 200 + nz.FlangeHeightL
                        End If
                    Else
                        If nz.FlangeHeightL > NozzleHeight Then
                            NozzleHeight = nz.FlangeHeightL
                        End If
                    End If
                Next
            End If


        Else
            'Update the stand out for the nozzles at the saddle supports.
            'Make sure that there is sufficient space for the nozzle flange.
            For Each nz In m_DataSource.colStatHeadNozzles
                ' For non-mechanical drawings the caller's NozzleHeight is used as input. A nozzle
                ' keeps that total height when at least 200 remains above its flange: with height
                ' 500 and flange 150 the standout is 350. Otherwise the standout is fixed at 200,
                ' as with a flange height of 350. The hub is widened by one Gap on each side.
                If nz.FlangeHeightL + 200 <= NozzleHeight Then
                    nz.Standout = NozzleHeight - nz.FlangeHeightL
                Else
                    nz.Standout = 200
                End If
                nz.HubDiameter = nz.Diameter + 2 * Gap
            Next
            ' The same standout and hub rules are applied to the shell nozzles.
            For Each nz In m_DataSource.colShellNozzles
                If nz.FlangeHeightL + 200 <= NozzleHeight Then
                    nz.Standout = NozzleHeight - nz.FlangeHeightL
                Else
                    nz.Standout = 200
                End If
                nz.HubDiameter = nz.Diameter + 2 * Gap
            Next
            ' The same standout and hub rules are applied to the rear head nozzles.
            For Each nz In m_DataSource.colRearHeadNozzles
                If nz.FlangeHeightL + 200 <= NozzleHeight Then
                    nz.Standout = NozzleHeight - nz.FlangeHeightL
                Else
                    nz.Standout = 200
                End If
                nz.HubDiameter = nz.Diameter + 2 * Gap
            Next
            ' Each support gets the common nozzle height used for the saddle layout.
            For Each item In m_DataSource.colSupports
                item.NozzleHeight = NozzleHeight
            Next
        End If

        'Create a file to put the drawing in
        If sMetaFileName = Nothing Then
            ' With no file name the drawing goes straight to a device context, and that context is
            ' later returned as the result.
            theDrawingDetails.Drawing.drawingType = eDrawingType.toHDC
            hdcMeta = theDrawingDetails.Drawing.CreateFile
        Else
            ' A file name produces a DXF file when iDXF is set and a metafile otherwise.
            theDrawingDetails.Drawing.drawingType = IIf(iDXF, eDrawingType.ToDXF, eDrawingType.toMetafile)
            ' Create the metafile, or the DXF file.
            hdcMeta = theDrawingDetails.Drawing.CreateFile(CStr(sMetaFileName))
        End If

        '--- Reset the Exchanger Weigth and Dimensions when a
        '       mechanical drawing is selected ---
        If theDrawingDetails.DrawingFlags.Mechanical Then
            With m_DataSource.Exchanger.Weights
                ' Weight totals are zeroed here so that MechanicalWeightsAndVolumes, run before
                ' the titles, starts from zero. The message is seeded with its heading line.
                .WeightsOK = True
                .WeightsMessage = "Unable to perform weight calculations as the following component(s) have an invalid density:-" & vbLf
                .DryWeight = 0
                .WetWeight = 0
                .BundleWeight = 0
                .TubesideVolume = 0
                .ShellsideVolume = 0
            End With

            ' Gap and Scale10 were already derived from D0 above, before this reset.
            Utils.ResetExchangerDimensions(m_DataSource.ExchDim)
        End If

        ' With no shell type nothing is drawn, but the output is still created and closed and the
        ' handle is returned.
        If m_DataSource.Exchanger.ShellType <> "" Then

            ' Map and record in dictionary the positions and dimensions of the nozzles etc.

            DoMapping(Gap, Dim2, m_DataSource, AllDone, NozzleHeight, IY, dy, BorderDim, yTop, yBottom, Dim3,
                      sLeft, sRight, stTop, sBottom, tempFacing)

            ' The full diagram size is recorded only for screen and metafile output.
            If Not theDrawingDetails.DXF Then theDrawingDetails.Drawing.RecordFullDiagramSize()

            ' These copies of the extents restore the mapping at the end, after the title stage
            ' has switched to a fixed coordinate space.
            ssLeft = sLeft
            ssRight = sRight
            ssTTop = stTop
            ssBottom = sBottom

            ' The caller receives the drawing extents. For example, a left of -50 and a right of
            ' 950 give gXSize 1000.
            gLeft = sLeft
            gTop = stTop
            gXSize = Math.Abs(sRight - sLeft)
            gYSize = Math.Abs(stTop - sBottom)

            ' XSize is the module-level value read after DoMapping has run.
            For Each item In m_DataSource.colSupports
                item.ScaleBottom = sBottom
                item.ScaleXSize = XSize
            Next

            'Determine the font size for the scale drawing. The font size should have a cap height of about a decimeter.
            If Not theDrawingDetails.DXF Then
                ' Vertical drawings of a vertical exchanger scale the cap height by ScaleD, and
                ' the text is turned 90 or -90 depending on which head is at the top. Horizontal
                ' drawings use dy * XSize / 50 unrotated; for example, dy 2 and XSize 1000 give a
                ' size of 40.
                If Not m_DataSource.Exchanger.Horizontal And theDrawingDetails.DrawingFlags.DrawVertical Then
                    'Rotate the height. ie just use the 1cap height across the diagram
                    If m_DataSource.FrontHeadAtTop Then
                        Font40.hFont = theDrawingDetails.Drawing.CharSize(CShort(dy * theDrawingDetails.ScaleD * XSize / 50), 90)
                    Else
                        Font40.hFont = theDrawingDetails.Drawing.CharSize(CShort(dy * theDrawingDetails.ScaleD * XSize / 50), -90)
                    End If
                Else
                    Font40.hFont = theDrawingDetails.Drawing.CharSize(CShort(dy * XSize / 50), 0)
                End If
                ' Font40 stays registered through the main view. It is deleted here only for
                ' exchanger-only drawings.
                colFonts.Add("Font40", Font40)
                theDrawingDetails.Drawing.TextHeight = dy * XSize / 50
            Else
                ' DXF text is half the cap height computed for the screen, because DXF has no font
                ' handles to size.
                theDrawingDetails.Drawing.DXFTextHeight = dy * XSize / 50
                theDrawingDetails.Drawing.DXFTextHeight = theDrawingDetails.Drawing.DXFTextHeight * 0.5
                'If dxf rotate if horizontal
                If theDrawingDetails.DrawingFlags.DrawInletOnLeft = True Then
                    If Not m_DataSource.Exchanger.Horizontal And theDrawingDetails.DrawingFlags.DrawVertical Then
                        theDrawingDetails.Drawing.DXFTextRot = -90
                    Else
                        theDrawingDetails.Drawing.DXFTextRot = 0
                    End If
                Else
                    ' Rotate so that the front head is at the bottom
                    If Not m_DataSource.Exchanger.Horizontal And theDrawingDetails.DrawingFlags.DrawVertical Then
                        theDrawingDetails.Drawing.DXFTextRot = -90
                    Else
                        theDrawingDetails.Drawing.DXFTextRot = 180
                    End If
                End If
            End If

            theDrawingDetails.xAdd = 0
            theDrawingDetails.yAdd = 0


            ' The border is drawn before the main view and before the title stage.
            DrawBorder(IY, yTop, dy, BorderDim, AllDone, Dim3, yBottom, m_DataSource, tempFacing)


            ' End-view-only drawings skip the scale view, its pens and fonts, and the dimensions.
            If theDrawingDetails.DrawingFlags.DrawEndViewsOnly = False Then

                ' Text in the main view goes to the dimensions DXF layer.
                Current_DXF_text = theDrawingDetails.DXFLayer(STDrawings.eDXFLayer.dxfDimensions)

                '- Define pens for imaging ---
                If Not theDrawingDetails.DXF Then theDrawingDetails.Pens.BoldPen = theDrawingDetails.Drawing.PenCreate(0, 1, RGB(0, 0, 0))


#Region "CrossHatching"

                ' For DXF output BoldPen is still -1 when it is selected here, because pens are
                ' created only for screen and metafile output.
                If Not theDrawingDetails.DXF Then theDrawingDetails.Pens.ThickWhitePen = theDrawingDetails.Drawing.PenCreate(0, 1, RGB(255, 255, 255))
                theDrawingDetails.Drawing.ObjectSelect(theDrawingDetails.Pens.BoldPen)

                ' - Reset the color for the dimensions --- 
                If Not theDrawingDetails.DXF Then theDrawingDetails.Drawing.ObjectSelect(theDrawingDetails.Pens.BoldPen)

#End Region


                'Determine the drawing must be rotated
                If Not m_DataSource.Exchanger.Horizontal And theDrawingDetails.DrawingFlags.DrawVertical Then
                    ' Rotate is set only for a vertical exchanger drawn vertically, and it is
                    ' cleared after the dimensions.
                    theDrawingDetails.DrawingFlags.Rotate = True
                End If
                'Draw the main line scale drawing.
                DrawFront(IX, m_DataSource, NozzleHeight, Z, az, Gap, HeadDim, LL, colEnv, StartLine, FrontDim, False)
                ' Moves the drawing position past the front head before the shell is drawn.
                IX = IX + LL

                'First 100 font and character set
                If Not theDrawingDetails.DXF Then
                    ' Font100 is turned 90 or 270 to match the inlet side, and Font10 stays
                    ' horizontal. Both are sized at dy * ScaleD * XSize / 70, smaller than
                    ' Font40's /50.
                    If theDrawingDetails.DrawingFlags.DrawInletOnLeft Then
                        Font100.hFont = theDrawingDetails.Drawing.CharSize(CShort(dy * theDrawingDetails.ScaleD * XSize / 70), 90)
                        Font10.hFont = theDrawingDetails.Drawing.CharSize(CShort(dy * theDrawingDetails.ScaleD * XSize / 70), 0)
                    Else
                        Font100.hFont = theDrawingDetails.Drawing.CharSize(CShort(dy * theDrawingDetails.ScaleD * XSize / 70), 270)
                        Font10.hFont = theDrawingDetails.Drawing.CharSize(CShort(dy * theDrawingDetails.ScaleD * XSize / 70), 0)
                    End If

                    colFonts.Add("Font100", Font100)
                    colFonts.Add("Font10", Font10)
                    ' Font40 is selected again so that the shell text uses it.
                    theDrawingDetails.Drawing.ObjectSelect(Font40.hFont)
                End If

                ' Plan views of the supports are suppressed while the shell is drawn for an
                ' exchanger-only drawing. Afterwards they are set back to True, whatever they were
                ' before.
                If theDrawingDetails.DrawingFlags.DrawExchangerOnly Then
                    For Each item In m_DataSource.colSupports
                        item.DrawPlanView = False
                    Next
                End If
                ' The shell text height is passed as a Short, so CShort rounds dy * XSize / 50.
                DrawShell(IX, m_DataSource, Layer, DimLevel, Z, az, m_DataSource.ExchDim.D3, SupportStandout, ShellValue, NozzleHeight, Gap, dx, DimValue, RearValue, HeadDim, DimFlag, Dim2 _
                    , ShellIndex, LL, colEnv, StartLine, ShellDim1, ShellDim2, CShort(dy * XSize / 50), Font40.hFont, theDrawingDetails.DrawingFlags.DrawExchangerOnly, False, dy)

                If theDrawingDetails.DrawingFlags.DrawExchangerOnly Then
                    For Each item In m_DataSource.colSupports
                        item.DrawPlanView = True
                    Next
                End If

                ' Font100 and Font10 are used only for the shell, so they are deleted and
                ' unregistered before the rear head is drawn.
                If Not theDrawingDetails.DXF Then
                    theDrawingDetails.Drawing.ObjectDelete(Font10.hFont)
                    theDrawingDetails.Drawing.ObjectDelete(Font100.hFont)
                    colFonts.Remove("Font100")
                    colFonts.Remove("Font10")
                End If
                ' Moves past the shell so the rear head starts at the shell's end.
                IX = IX + LL
                DrawRear(IX, Layer, m_DataSource, Z, az, NozzleHeight, Gap, dx, RearValue, HeadDim, Dim2, LL, colEnv _
                    , StartLine, False)


                ' Reset the color to black when imaging is finished.
                If Not theDrawingDetails.DXF Then theDrawingDetails.Drawing.ObjectSelect(theDrawingDetails.Pens.NewPen)
                ' NewPen is selected first so that the pen being deleted is no longer the selected
                ' object.
                If Not theDrawingDetails.DXF Then theDrawingDetails.Drawing.ObjectDelete(theDrawingDetails.Pens.BoldPen)
                ' Marks the bold pen as gone, for DXF output too.
                theDrawingDetails.Pens.BoldPen = -1
                If Not theDrawingDetails.DXF Then theDrawingDetails.Drawing.ObjectDelete(theDrawingDetails.Pens.ThickWhitePen)
                ' Later DXF output continues on the dimensions layer.
                theDrawingDetails.Drawing.DXFLayer = theDrawingDetails.DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                ' Font10 is created again at the same size for the dimension text and deleted once
                ' the dimensions are drawn.
                If Not theDrawingDetails.DXF Then
                    Font10.hFont = theDrawingDetails.Drawing.CharSize(CShort(dy * theDrawingDetails.ScaleD * XSize / 70), 0)
                    colFonts.Add("Font10", Font10)
                    theDrawingDetails.Drawing.ObjectSelect(Font40.hFont)
                End If

                ' Add the dimensions

                '--- Loads the Pulling dimension for a mechanical drawing ---
                '--- In this code the Pulling dimension correspond to the B dimension of the
                '       mechanical drawing. The B is the distance between the tubesheet of the fixed
                '       head side and the inlet side shell flange along the shell .---
                ' The B value does not include the tubesheet
                If theDrawingDetails.DrawingFlags.Mechanical Then
                    ' For example, with Pulling 3000, an inlet assembly length of 600, a cover
                    ' plate 50 thick and front type A, Layer becomes 550 and xel becomes 2950. A
                    ' and B fronts then subtract Layer, giving 2400; a C front adds it, giving
                    ' 3500. An N front with rear type L, M, N or V keeps 2950.
                    xel = Pulling
                    Layer = MechanicalGeometry.CalculateInletAssemblyLengthWithFacings(m_DataSource.Exchanger,
                                                                       m_DataSource.StationaryHeadCylinder,
                                                                       m_DataSource.InletChannelDishedHead,
                                                                       m_DataSource.VTypeInlet, m_DataSource.colStatHeadNozzles,
                                                                       m_DataSource.InletCoverPlate, m_DataSource.colFlanges)
                    ' if head is of type A or C the facing of tubesheet is considered and
                    ' Do not draw in drawing
                    If theDrawingDetails.Exchanger.FrontType = "A" Or theDrawingDetails.Exchanger.FrontType = "C" Or theDrawingDetails.Exchanger.FrontType = "N" Then
                        Layer = Layer - m_DataSource.InletCoverPlate.Width
                        xel = xel - m_DataSource.InletCoverPlate.Width
                    End If

                    If theDrawingDetails.Exchanger.FrontType = "N" And (theDrawingDetails.Exchanger.RearType = "L" Or theDrawingDetails.Exchanger.RearType = "M" Or
                            theDrawingDetails.Exchanger.RearType = "N" Or theDrawingDetails.Exchanger.RearType = "V") Then
                    Else
                        If theDrawingDetails.Exchanger.FrontType = "A" Or theDrawingDetails.Exchanger.FrontType = "B" Or theDrawingDetails.Exchanger.FrontType = "V" Then
                            xel = xel - Layer
                        Else
                            xel = xel + Layer
                        End If
                    End If
                Else
                    xel = Pulling
                End If


                ' xel is passed as the pulling dimension shown on the drawing. For non-mechanical
                ' drawings it is Pulling unchanged.
                AddDimensions(m_DataSource, DimLevel, NozzleHeight, SupportStandout, Z, az, Units, colEnv, xel, dx, DimValue, DimFlag, Dim2, CShort(dy * XSize / 50), dy, m_DataSource.colSupports)

                If Not theDrawingDetails.DXF Then
                    theDrawingDetails.Drawing.ObjectDelete(Font10.hFont)
                    colFonts.Remove("Font10")
                End If


            End If

            'Reset the rotate flag
            theDrawingDetails.DrawingFlags.Rotate = False

            ' For exchanger-only output the current selection is moved to AnyFont before Font40 is
            ' deleted, and no titles or cross sections follow.
            If theDrawingDetails.DrawingFlags.DrawExchangerOnly Then
                If Not theDrawingDetails.DXF Then
                    theDrawingDetails.Drawing.ObjectSelect(theDrawingDetails.Pens.AnyFont)
                    theDrawingDetails.Drawing.ObjectDelete(Font40.hFont)
                    colFonts.Remove("Font40")
                End If
            Else
                'Titles on mechanical drawing have already been plotted above
                If Not theDrawingDetails.DrawingFlags.DrawEndViewsOnly Then
                    ' Titles use a fixed coordinate space: 1010 square for non-mechanical sheets
                    ' and 1160 by 860 for mechanical ones. Offsets are cleared and ScaleD is set
                    ' to 1 so the title positions are not scaled with the exchanger.
                    If AllDone Then
                        theDrawingDetails.Drawing.Define_Mapping(-10, -10, 1010, 1010)
                    Else
                        theDrawingDetails.Drawing.Define_Mapping(-10, -10, 1160, 860)
                    End If
                    theDrawingDetails.xAdd = 0
                    theDrawingDetails.yAdd = 0
                    theDrawingDetails.ScaleD = 1
                    ' Define the fonts to write the titles in.
                    If Not theDrawingDetails.DXF Then
                        ' Title fonts are created at character sizes 21, 15, 17, 11 and 9 and
                        ' registered in colFonts. DrawMechTitles also receives their handles
                        ' directly.
                        Font35.hFont = theDrawingDetails.Drawing.CharSize(21, 0)
                        Font30.hFont = theDrawingDetails.Drawing.CharSize(15, 0)
                        Font22.hFont = theDrawingDetails.Drawing.CharSize(17, 0)
                        Font11.hFont = theDrawingDetails.Drawing.CharSize(11, 0)
                        Font9.hFont = theDrawingDetails.Drawing.CharSize(9, 0)
                        colFonts.Add("Font35", Font35)
                        colFonts.Add("Font30", Font30)
                        colFonts.Add("Font22", Font22)
                        colFonts.Add("Font11", Font11)
                        colFonts.Add("Font9", Font9)

                    Else
                        ' DXF titles go on the title text layer, upright at height 10.
                        theDrawingDetails.Drawing.DXFLayer = theDrawingDetails.DXFLayer(STDrawings.eDXFLayer.dxfTitleText)
                        theDrawingDetails.Drawing.DXFTextHeight = 10
                        theDrawingDetails.Drawing.DXFTextRot = 0
                    End If
                    '--- Calculate the Exchanger Weigth ---

                    Call MechanicalWeightsAndVolumes(m_DataSource)
                    ' Non-mechanical sheets get the standard title block. Mechanical sheets get
                    ' the mechanical title block, headed "Setting Plan", which uses the weights
                    ' just recalculated.
                    If AllDone = True Then
                        With m_DataSource
                            DrawTitles(IY, yTop, _
                                       ExchRun, _
                                       .Exchanger.Horizontal, _
                                       .Exchanger.FrontType, _
                                       .Exchanger.ShellType, _
                                       .Exchanger.RearType, _
                                       .ShellCylinder, _
                                       .StationaryHeadCylinder, _
                                       .ExchTubes.TubeLength, _
                                       .colStatHeadNozzles, _
                                       TubeNozRate, _
                                       .colShellNozzles, _
                                       ShellNozRate, _
                                       .colRearHeadNozzles, _
                                       .ExchProcess, _
                                       .ExchTubes.TubePasses, _
                                       .ExchWeights.BundleWeight, _
                                       .ExchWeights.DryWeight, _
                                       .ExchWeights.WetWeight, _
                                       ExchErrors.NumberOfErrors, _
                                       .colSupports, _
                                       .ExchBaffles.Present, _
                                       Gap, dx,
                                       .ExchDim.InletEndLength, .ExchDim.OutletEndLength, _
                                       .ExchDim.Mechanical _
                                       )
                        End With
                    Else
                        With m_DataSource
                            DrawMechTitles(.Exchanger, _
                                           .ExchProcess, _
                                           .ExchGeneralData, _
                                           .ExchTubes.TubePasses, _
                                           .ExchWeights.BundleWeight, _
                                           .ExchWeights.WetWeight, _
                                           .ExchWeights.DryWeight, _
                                           ExchRun, _
                                           .colStatHeadNozzles, _
                                           .colShellNozzles, _
                                           .colRearHeadNozzles, _
                                           .ShellInletCylinder, _
                                           .ShellCylinder, _
                                           .ExchTubes.TubeLength, _
                                           .ExchDim.InletEndLength, _
                                           .ExchDim.OutletEndLength, _
                                           .ExchDim.Mechanical, _
                                           Font35.hFont, _
                                           Font11.hFont, _
                                           Font22.hFont, _
                                           Font30.hFont, _
                                           Font9.hFont, _
                                           "Setting Plan")

                        End With
                    End If
                End If

                'draw vessel cross-sections
                DrawCrossSections(m_DataSource, colFonts, dy, Gap, NozzleHeight, Dim2, SectionValue, Units, AllDone, Dim3, colEnv, LL)
            End If

            Utils.WriteTextAlign(0, 0, 0, 0, 0, 0, "")
        End If


        '--- If we have plotted the Metafile in a different form so close it ---

        'Close the weights and measures file (if open)
        If theDrawingDetails.WeightsFile >= 0 Then
            ' -1 is the sentinel for no open weights file, and it was also set when no file was
            ' requested.
            FileClose(theDrawingDetails.WeightsFile)
            theDrawingDetails.WeightsFile = -1
        End If

        If theDrawingDetails.DXF Then
            ' For DXF output only the file is closed. Restoring the inlet side, restoring the
            ' mapping and rescaling the envelopes are all in the Else branch and are not run.
            hMeta = theDrawingDetails.Drawing.CloseFile
            ' In the DXF branch the extents were never restored and the envelopes were never
            ' rescaled.
            System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
        Else

            ' A named metafile is closed to get its handle. Screen output returns the device
            ' context created earlier.
            If sMetaFileName <> Nothing Then
                hMeta = theDrawingDetails.Drawing.CloseFile()
            Else
                hMeta = hdcMeta
            End If

            'Reset the inlet on left to original state if necessary
            'Push over the inlet if inlet on left for DXF..
            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                ' Undoes the inlet-side change made before drawing, putting back the saved side
                ' for screen and metafile output.
                If theDrawingDetails.Drawing.drawingType = eDrawingType.ToDXF Then
                    theDrawingDetails.DrawingFlags.DrawInletOnLeft = Not theDrawingDetails.DrawingFlags.DrawInletOnLeft
                ElseIf theDrawingDetails.Drawing.drawingType = eDrawingType.toHDC Or theDrawingDetails.Drawing.drawingType = eDrawingType.toMetafile Then
                    theDrawingDetails.DrawingFlags.DrawInletOnLeft = OldDrawInletOnLeft
                End If
            End If

            ' Restores the scale-drawing mapping replaced by the title stage, using the extents
            ' saved after DoMapping.
            theDrawingDetails.Drawing.Define_Mapping(ssLeft, ssBottom, ssRight, ssTTop)

            System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow

            If theDrawingDetails.DrawingFlags.Mechanical Then
                ' The difference between the metafile and printer scale factures is in the 6th to the
                ' 12th significant digits. i.e. small but could be very significant if not corrected.
                Layer = sRight - sLeft
                ' Layer and Dim2 now hold the width and height of the drawing extents.
                Dim2 = stTop - sBottom
                For Each thisEnv In colEnv.Values
                    sKeyMechanical = thisEnv.Key
                    ' Only the listed nozzle and saddle envelopes are moved. Their saved values
                    ' are fractions of the extents. For example, with sLeft 0, sRight 1000 and
                    ' SavedLeft 0.25, Left becomes 250.
                    If sKeyMechanical = "INLET_CHANNEL_TOP_NOZZLE" Or
                       sKeyMechanical = "INLET_CHANNEL_BOTTOM_NOZZLE" Or
                       sKeyMechanical = "SHELL_INLET_NOZZLE" Or
                       sKeyMechanical = "SHELL_OUTLET_NOZZLE" Or
                       sKeyMechanical = "OUTLET_CHANNEL_TOP_NOZZLE" Or
                       sKeyMechanical = "OUTLET_CHANNEL_BOTTOM_NOZZLE" Or
                       sKeyMechanical = "SADDLE_SUPPORT_STANDOUT" Then
                        thisEnv.Left = Layer * thisEnv.SavedLeft + sLeft
                        thisEnv.Right = Layer * thisEnv.SavedRight + sLeft
                        thisEnv.Top = Dim2 * thisEnv.SavedTop + sBottom
                        thisEnv.Bottom = Dim2 * thisEnv.SavedBottom + sBottom
                    End If
                Next thisEnv
            End If
            ' A named metafile drawn for the metafile drawing type is deleted here, and the
            ' function then returns 0 instead of its handle.
            If sMetaFileName <> Nothing And (m_DrawingType = STDrawings.eDrawingType.dtMetaFile) Then
                'Delete the metafile if it is just a temporary file
                theDrawingDetails.Drawing.DeleteFile(hMeta)
                hMeta = 0
            End If
        End If

        myEnv = Nothing
        item = Nothing
        ' The result is the handle chosen above, or 0 if it was deleted or nothing replaced it.
        DrawPicture = hMeta
        theDrawingDetails = Nothing
    End Function


#End Region

#End Region

End Module
