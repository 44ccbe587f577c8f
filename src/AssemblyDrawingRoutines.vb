' Produces the inlet-end, outlet-end and shell assembly drawings of an exchanger on an EDRDraw
' surface, as a handle, a named file or DXF output. Each public Draw function loads the shared
' DrawSubroutines.Details object, sizes a drawing window from the assembly length and nozzle
' heights, opens the output, and draws the border and then the view through DrawFront, DrawRear or
' DrawShell. The matching private Add...Dimensions function then reads the Dim1 and Dim2 arrays
' from that call and the same shared Details. Module fields carry window edges, border points and
' fonts between these steps, and each call overwrites them.
Option Strict Off
Option Explicit On

Imports System.Windows.Controls.Primitives
Imports ATVDrawUtils
Imports BelneLia.EDR.Drawing
Imports Microsoft.VisualBasic.VBMath
Imports System.Windows

Module AssemblyDrawingRoutines
    ''' <summary>
    ''' Output handle from Drawing.CreateFile; it becomes the return value only when no metafile
    ''' name is given and the output is not DXF.
    ''' </summary>
    Private hdcMeta As Integer
    ''' <summary>
    ''' Value handed back by each Draw function: the CloseFile result, hdcMeta, or 0 once a named
    ''' file has been deleted.
    ''' </summary>
    Private hMeta As Integer
    ''' <summary>
    ''' Width of the drawing window in model units. Inlet and outlet drawings also use it as the
    ''' window height; the shell drawing multiplies it by RatioXY for the height.
    ''' </summary>
    Private XSize As Single
    ''' <summary>
    ''' These four edges record the mapped window, including its margin. When the inlet is drawn on
    ''' the right, sRight is numerically less than sLeft, so the width sRight - sLeft is negative
    ''' and the envelope remapping mirrors too.
    ''' </summary>
    Private sRight As Single
    Private stTop As Single
    Private sLeft As Single
    Private sBottom As Single
    ''' <summary>
    ''' Point buffers for the border polyline; only indexes 0 to 4 are filled here, giving a closed
    ''' five-point rectangle.
    ''' </summary>
    Private X(60) As Single
    Private Y(60) As Single
    ''' <summary>
    ''' Reused on every call: each drawing replaces hFont, adds the object to colFonts under
    ''' "Font10" or "Font40", and removes it again at the end, so those keys must be absent from
    ''' colFonts when a drawing starts.
    ''' </summary>
    Private ReadOnly Font10 As New SPFont
    Private ReadOnly Font40 As New SPFont

    ''' <summary>
    ''' Draws the inlet-end assembly and returns the handle described at hMeta. NozzleHeight is
    ''' ByRef both ways: mechanical mode computes it, while otherwise the caller's value sets each
    ''' nozzle's standout. gLeft, gTop, gXSize and gYSize return the window so the caller can place
    ''' later overlays.
    ''' </summary>
    Public Function DrawInletAssembly(ByRef DrawInst As EDRDraw, ByRef sMetaFileName As Object, ByRef Flags As SPDrawingFlags, ByRef Pens As SPPenDetails, ByRef m_DataSource As SPDataset, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iDXF As Boolean, ByRef colFonts As Dictionary(Of String, SPFont), ByRef NozzleHeight As Single, ByRef iDXFLayers() As Short, ByRef gLeft As Single, ByRef gTop As Single, ByRef gXSize As Single, ByRef gYSize As Single, ByRef colFillDetails As List(Of SPFillDetails)) As Integer
        'draw assembly drawing for inlet end
        Dim Length As Single
        Dim Gap As Short
        Dim Offset As Short
        Dim Nozzle As SPNozzle
        Dim Envelope As SPEnvelope
        Dim Flange As SPFlange
        Dim ArrowScale As Single
        Dim A As Single
        Dim B As Single
        Dim i As Single
        Dim dXAdd As Single
        Dim scale As Single
        Dim key As String
        Dim i1 As Boolean
        Dim Head As Single
        Dim HeadX As Single
        Dim iMinSize As Short
        Dim Dim1(60) As Single
        Dim Dim2(60) As Single
        Dim TextHeight As Single
        Dim OldXSize As Single
        Dim ArrowLength As Single
        Dim ArrowWidth As Single
        Dim Layer As STDrawings.eDXFLayer
        Dim AxialNozzle As Boolean
        ' Details is the single shared object also read by DrawFront and
        ' AddInletAssemblyDimensions, so every field set below must be in place before those
        ' calls.
        Dim Details As SPDrawingDetails = DrawSubroutines.Details

        With Details
            .DrawingFlags = Flags
            .Pens = Pens
            .Drawing = DrawInst
            .Exchanger = m_DataSource.Exchanger
            .colEnv = colEnv
            .colFillDetails = colFillDetails
            .DXF = iDXF
            .WeightsFile = -1
            .Units = m_DataSource.ExchangerUnits
            .DiagnosticFile = Flags.DiagnosticFile
            ' Copies one layer id per enum value from dxfDimensions through
            ' dxfHoldProcessDimensions, so iDXFLayers must have indexes covering that whole range.
            For Layer = STDrawings.eDXFLayer.dxfDimensions To STDrawings.eDXFLayer.dxfHoldProcessDimensions
                .DXFLayer(Layer) = iDXFLayers(Layer)
            Next Layer
            .xAdd = 0
            .yAdd = 0

            AxialNozzle = False
            .Drawing.ScaleDXFCoordinates = False
            ' Flange facings are switched on for this drawing only and switched off again after
            ' the nozzle annotation.
            For Each Flange In m_DataSource.colFlanges.Values
                Flange.DrawFacing = True
            Next Flange

            ' In mechanical mode the length comes from the component geometry; otherwise it is the
            ' sum of the stored D4 and D4Tube dimensions.
            If .DrawingFlags.Mechanical Then
                Length = MechanicalGeometry.CalculateInletAssemblyLength(Exch:=m_DataSource.Exchanger, _
                                                                    StatHead:=m_DataSource.StationaryHeadCylinder, _
                                                                    BTypeHead:=m_DataSource.InletChannelDishedHead, _
                                                                    VTypeInlet:=m_DataSource.VTypeInlet, _
                                                                    colStatHeadNozzles:=m_DataSource.colStatHeadNozzles, _
                                                                    InletCoverPlate:=m_DataSource.InletCoverPlate, _
                                                                    colFlanges:=m_DataSource.colFlanges)
            Else
                Length = m_DataSource.ExchDim.D4 + m_DataSource.ExchDim.D4Tube
            End If
            i1 = True

            ' Gap is a Short, so the quotient is rounded: a length of 5000 gives 15.625, stored as
            ' 16, and any length below 160 gives 0, which collapses every Gap-based margin.
            Gap = Length / 320
            .Gap = Gap
            ' Mechanical drawings pass a zero offset to DrawFront; otherwise the offset equals
            ' Gap.
            If .DrawingFlags.Mechanical Then
                Offset = 0
            Else
                Offset = Gap
            End If

            ' This provisional Scale10 only feeds the axial-nozzle margin further down; it is
            ' replaced by XSize / 160 once the width is known.
            .Scale10 = 4 * Gap


            ' NozzleHeight becomes the largest amount by which any nozzle's standout exceeds the
            ' head radius. Example: diameter 1000 and standouts 650 and 700 give 150 and 200, so
            ' the result is 200.
            If .DrawingFlags.Mechanical Then
                NozzleHeight = 0
                With m_DataSource
                    For Each Nozzle In .colStatHeadNozzles
                        If Nozzle.Standout - 0.5 * .StationaryHeadCylinder.Diameter > NozzleHeight Then
                            NozzleHeight = Nozzle.Standout - 0.5 * .StationaryHeadCylinder.Diameter
                        End If
                    Next Nozzle
                End With
                ' When no standout exceeds the radius, the height falls back to the flange height,
                ' plus 200 for nozzles that are neither flange-only nor openings, taking the
                ' largest value over all nozzles.
                If NozzleHeight < 0.0001 Then
                    With m_DataSource
                        For Each Nozzle In .colStatHeadNozzles
                            If Nozzle.NozzleType <> mEnums.eNozzleType.nFlangeOnly And Nozzle.NozzleType <> mEnums.eNozzleType.nOpening Then
                                If 200 + Nozzle.FlangeHeightL > NozzleHeight Then
                                    NozzleHeight = 200 + Nozzle.FlangeHeightL
                                End If
                            Else
                                If Nozzle.FlangeHeightL > NozzleHeight Then
                                    NozzleHeight = Nozzle.FlangeHeightL
                                End If
                            End If
                        Next Nozzle
                    End With
                End If
            Else
                ' Non-mechanical: standout is NozzleHeight minus flange height when that leaves at
                ' least 200, else exactly 200. With NozzleHeight 500, flange 150 gives 350 and
                ' flange 350 gives 200. The hub diameter is widened by one Gap on each side.
                With m_DataSource
                    For Each Nozzle In .colStatHeadNozzles
                        If Nozzle.FlangeHeightL + 200 <= NozzleHeight Then
                            Nozzle.Standout = NozzleHeight - Nozzle.FlangeHeightL
                        Else
                            Nozzle.Standout = 200
                        End If
                        Nozzle.HubDiameter = Nozzle.Diameter + 2 * Gap
                    Next Nozzle
                End With
            End If


            ' With no file name the drawing goes to an unnamed output whose handle is returned;
            ' with a name the file is closed and deleted before returning.
            If sMetaFileName = Nothing Then
                hdcMeta = .Drawing.CreateFile
            Else
                hdcMeta = .Drawing.CreateFile(sMetaFileName)
            End If

            ' Weight totals are zeroed and the message header is reset so this drawing starts from
            ' a clean set of totals.
            With m_DataSource.Exchanger.Weights
                .WeightsOK = True
                .WeightsMessage = "Unable to perform weight calculations as the following component(s) have an invalid density:-" & vbLf
                .DryWeight = 0
                .WetWeight = 0
                .BundleWeight = 0
                .TubesideVolume = 0
                .ShellsideVolume = 0
            End With
            ' Stored exchanger dimensions are reset only in mechanical mode, since non-mechanical
            ' mode has already read D4 and D4Tube above.
            If .DrawingFlags.Mechanical Then
                Utils.ResetExchangerDimensions(m_DataSource.ExchDim)
            End If
            ' A is the left extent of the content. It starts three Gaps before zero and moves
            ' further left by the flange height plus 200 for each nozzle whose WeldsTo text
            ' contains "dished head", case-insensitively.
            A = -3 * Gap
            If .DrawingFlags.Mechanical Then
                With m_DataSource
                    For Each Nozzle In .colStatHeadNozzles
                        If InStr(LCase(Nozzle.WeldsTo), CStr("dished head")) Then
                            A = A - Nozzle.FlangeHeightL - 200
                            AxialNozzle = True
                        End If
                    Next Nozzle
                End With
            Else
                ' Non-mechanical mode makes a single adjustment from the first stationary-head
                ' nozzle, so the collection must hold at least one nozzle whenever IsAxialNozzle
                ' returns true.
                If DrawSubroutines.IsAxialNozzle(m_DataSource.colStatHeadNozzles) Then
                    A = A - m_DataSource.colStatHeadNozzles(0).FlangeHeightL - 200
                    AxialNozzle = True
                End If
            End If

            ' Single- or double-cone heads extend the left margin by the first nozzle's flange
            ' height.
            If DrawSubroutines.IsSingleCone(m_DataSource.colStatHeadNozzles) Or DrawSubroutines.IsDoubleCone(m_DataSource.colStatHeadNozzles) Then
                A -= m_DataSource.colStatHeadNozzles(0).FlangeHeightL
            End If

            'The extra 5 dims are the width of the pass partition bar and the 2 shells
            'plus a small amount the diff for the heads
            B = Length + 6 * Gap
            ' B is the right extent. The axial-nozzle test here applies in both modes; mechanical
            ' V-type fronts then add the same amount back.
            If DrawSubroutines.IsAxialNozzle(m_DataSource.colStatHeadNozzles) Then
                B = B - m_DataSource.colStatHeadNozzles(0).FlangeHeightL - 200
            End If
            'Extend to fit entrance nozzle - probably a V type
            If .DrawingFlags.Mechanical And m_DataSource.Exchanger.FrontType = "V" Then
                B = B + m_DataSource.colStatHeadNozzles(0).FlangeHeightL + 200
            End If

            ' Each dished-head nozzle (mechanical) or an axial nozzle set (otherwise) adds three
            ' of the provisional Scale10 units to the left margin.
            If .DrawingFlags.Mechanical Then
                For Each Nozzle In m_DataSource.colStatHeadNozzles
                    If InStr(LCase(Nozzle.WeldsTo), CStr("dished head")) Then
                        A = A - 3 * .Scale10
                    End If
                Next Nozzle
            Else
                If DrawSubroutines.IsAxialNozzle(m_DataSource.colStatHeadNozzles) Then
                    A = A - 3 * .Scale10
                End If
            End If

            'Extend for axial nozzles
            XSize = B - A
            ' Example: Length 3200 gives Gap 10, A = -30 and B = 3260, so XSize is 3290 and
            ' Scale10 is about 20.56.
            .Scale10 = XSize / 160
            ' i is the height the view needs: head diameter, nozzle height on both sides, and 300
            ' Scale10 units. D and M shell types also widen XSize by 15 Gaps.
            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                XSize = XSize + 15 * Gap
                i = m_DataSource.StationaryHeadCylinder.Diameter + 2 * NozzleHeight + 300 * .Scale10
            Else
                i = m_DataSource.StationaryHeadCylinder.Diameter + 2 * NozzleHeight + 300 * .Scale10
            End If

            If Math.Abs(XSize) > 0.000001 Then
                ArrowScale = i / XSize
            Else
                ArrowScale = 1
            End If

            ' If the view is taller than it is wide, the square window grows to the height.
            ' Continuing the example with diameter 800 and NozzleHeight 250, i is about 7468.75,
            ' so XSize becomes 7468.75 and A becomes -0.5 * (7468.75 - 3290), about -2089.4.
            If i > XSize Then
                OldXSize = XSize
                XSize = i
                A = -0.5 * (i - OldXSize)
                .Scale10 = XSize / 160
            End If


            'scale_up
            dXAdd = 0
            scale = 1
            ' The window is square, XSize plus a 1% margin on each side in both directions, with
            ' its top at 0.6 * i. Drawing the inlet on the right passes the x limits in reverse
            ' order, which mirrors the view horizontally.
            If .DrawingFlags.DrawInletOnLeft Then
                .Drawing.Define_Mapping(A - XSize / 100, 0.6 * i - XSize - XSize / 100, XSize + A + XSize / 100, 0.6 * i + XSize / 100)
            Else
                .Drawing.Define_Mapping(XSize + A + XSize / 100, 0.6 * i - XSize - XSize / 100, A - XSize / 100, 0.6 * i + XSize / 100)
            End If
            ' stTop, sLeft, sRight and sBottom repeat the mapped limits so that the caller and the
            ' envelope remapping at the end use exactly the same window.
            stTop = 0.6 * i + XSize / 100

            If .DrawingFlags.DrawInletOnLeft Then
                sLeft = A - (XSize / 100)
                sRight = sLeft + XSize + (XSize / 50)
            Else
                sRight = A - (XSize / 100)
                sLeft = sRight + XSize + (XSize / 50)
            End If

            sBottom = stTop - XSize - (XSize / 50)

            ' gXSize and gYSize are absolute values, so they stay positive when the view is
            ' mirrored.
            gLeft = sLeft
            gTop = stTop
            gXSize = Math.Abs(sRight - sLeft)
            gYSize = Math.Abs(stTop - sBottom)

            ' Screen fonts are sized from the window width: XSize 7000 gives Font10 a size of 100
            ' and Font40 a size of 140.
            If .DXF = False Then
                Font10.hFont = .Drawing.CharSize(CShort((scale * XSize) / 70), 0)
                colFonts.Add("Font10", Font10)
                Font40.hFont = .Drawing.CharSize(CShort((scale * XSize) / 50), 0)
                colFonts.Add("Font40", Font40)
            Else
                ' DXF text height ends up as XSize / 100, for example 70 for XSize 7000. The text
                ' is turned 180 degrees in the mirrored layout to match the reversed x axis.
                .Drawing.DXFTextHeight = XSize / 50
                .Drawing.DXFTextHeight = .Drawing.DXFTextHeight * 0.5

                If .DrawingFlags.DrawInletOnLeft Then
                    .Drawing.DXFTextRot = 0
                Else
                    .Drawing.DXFTextRot = 180
                End If
            End If

            .xAdd = 0
            .yAdd = 0
            'Draw borders
            If .DrawingFlags.DrawBorder Then
                ' The border is the square from (A, 0.6 * i) to (A + XSize, 0.6 * i - XSize),
                ' drawn inside the 1% margin of the mapped window.
                X(0) = A
                Y(0) = 0.6 * i
                X(1) = A + XSize
                Y(1) = Y(0)
                X(2) = X(1)
                Y(2) = Y(1) - XSize
                X(3) = X(0)
                Y(3) = Y(2)
                X(4) = X(3)
                Y(4) = Y(0)
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleBox)
                DrawPolyLine(5, X, Y)
            End If

            ' Geometry goes on the physical-unit layer, while text is assigned to the dimensions
            ' layer through Current_DXF_text.
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            Current_DXF_text = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)

            ' Bold and white pens are created only for non-DXF output.
            If .DXF = False Then
                .Pens.BoldPen = .Drawing.PenCreate(0, 1, RGB(0, 0, 0))
            End If

            If .DXF = False Then
                .Pens.ThickWhitePen = .Drawing.PenCreate(0, 1, RGB(255, 255, 255))
            End If

            .Drawing.ObjectSelect(.Pens.BoldPen)
            'Draw the front view
            If Not .DXF Then
                .Drawing.ObjectSelect(.Pens.BoldPen)
            End If

            ' DrawFront works with Scale10 multiplied by four; it is divided back straight
            ' afterwards, because AddInletAssemblyDimensions expects the unmultiplied value and
            ' applies its own factor.
            .Scale10 = .Scale10 * 4

            Head = 0
            ' DrawFront receives Dim1 and Dim2, and the dimensioning call below reads from them
            ' positions such as indexes 31 to 36 and 39.
            DrawFront(Head, m_DataSource, NozzleHeight, Dim1, Dim2, Gap, HeadX, Offset, colEnv, iMinSize, TextHeight, True)

            .Scale10 = .Scale10 / 4

            If .DrawingFlags.DrawDimensions Then
                ' XSize + A is the right-hand border edge, which the dimension routine uses to
                ' keep the vertical diameter dimension inside the frame.
                AddInletAssemblyDimensions(m_DataSource.Exchanger, m_DataSource.InletCoverPlate, Dim1, Dim2, m_DataSource.StationaryHeadCylinder, NozzleHeight, colEnv, m_DataSource.colStatHeadNozzles, XSize + A, Font40.hFont, (scale * XSize) / 50, m_DataSource.VTypeInlet, AxialNozzle)
            End If

            ' Arrow sizes follow the window width: XSize 5000 gives arrows 75 long and 60 wide.
            ArrowLength = 0.75 * scale * XSize / 50
            ArrowWidth = 0.6 * scale * XSize / 50
            AnnotateNozzleCollection(m_DataSource.colStatHeadNozzles, ArrowLength, ArrowWidth, m_DataSource.Exchanger.Horizontal, Nothing)
            For Each Flange In m_DataSource.colFlanges.Values
                Flange.DrawFacing = False
            Next Flange
            ' Fonts are deleted only after all annotation is done, and their colFonts keys are
            ' removed so the next drawing can add them again.
            If .DXF = False Then
                .Drawing.ObjectSelect(.Pens.AnyFont)
                .Drawing.ObjectDelete(Font10.hFont)
                colFonts.Remove("Font10")
                .Drawing.ObjectDelete(Font40.hFont)
                colFonts.Remove("Font40")
            End If
            ' DXF output is always closed. Non-DXF output is closed only when a file name was
            ' given; otherwise the open handle itself is returned.
            If .DXF Then
                hMeta = .Drawing.CloseFile

                Application.Current.MainWindow.Cursor = Input.Cursors.Arrow
            Else
                If sMetaFileName <> Nothing Then
                    hMeta = .Drawing.CloseFile
                Else
                    hMeta = hdcMeta
                End If

                ' WeightsFile was set to -1 at the start, so the file is closed here only if
                ' something during drawing left a file number open.
                If .WeightsFile >= 0 Then
                    FileClose(.WeightsFile)
                    .WeightsFile = -1
                End If

                Application.Current.MainWindow.Cursor = Input.Cursors.Arrow
                ' Mechanical mode maps the listed nozzle and saddle envelopes from saved fractions
                ' to drawing coordinates. With sLeft -100 and sRight 4900, SavedLeft 0.2 gives
                ' 5000 * 0.2 - 100 = 900. In a mirrored window the width is negative, so fractions
                ' count from the inlet side.
                If .DrawingFlags.Mechanical Then
                    Dim Width As Single
                    Dim Height As Single
                    Width = sRight - sLeft
                    Height = stTop - sBottom
                    For Each Envelope In colEnv.Values
                        key = Envelope.Key
                        Select Case key
                            Case "INLET_CHANNEL_TOP_NOZZLE", "INLET_CHANNEL_BOTTOM_NOZZLE", "SHELL_INLET_NOZZLE", "SHELL_OUTLET_NOZZLE", "OUTLET_CHANNEL_TOP_NOZZLE", "OUTLET_CHANNEL_BOTTOM_NOZZLE", "SADDLE_SUPPORT_STANDOUT"
                                Envelope.Left = Width * Envelope.SavedLeft + sLeft
                                Envelope.Right = Width * Envelope.SavedRight + sLeft
                                Envelope.Top = Height * Envelope.SavedTop + sBottom
                                Envelope.Bottom = Height * Envelope.SavedBottom + sBottom
                        End Select
                    Next
                End If
                ' With a named file the handle is released and 0 is returned, so the caller gets
                ' the output only through the file.
                If sMetaFileName <> Nothing Then
                    .Drawing.DeleteFile(hMeta)
                    hMeta = 0
                End If
            End If

            DrawInletAssembly = hMeta
        End With
    End Function

    ''' <summary>
    ''' Outlet-end counterpart of DrawInletAssembly, taking its components as separate arguments
    ''' instead of from m_DataSource; m_DataSource is still passed on to DrawRear. Content grows to
    ''' the right, not the left, and the dimensioning routine is given the left border edge.
    ''' </summary>
    Public Function DrawOutletAssembly(ByRef DrawInst As EDRDraw, ByRef sMetaFileName As Object, ByRef Flags As SPDrawingFlags, ByRef Pens As SPPenDetails, ByRef m_DataSource As SPDataset, ByRef Exch As SPExchanger, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iUnits As Short, ByRef iDXF As Boolean, ByRef StatHead As SPCylinder, ByRef RearHead As SPCylinder, ByRef MTypeHead As SPDishedHead, ByRef VTypeOutlet As SPVTypeHead, ByRef colStatHeadNozzles As List(Of SPNozzle), ByRef colShellNozzles As List(Of SPNozzle), ByRef colRearHeadNozzles As List(Of SPNozzle), ByRef OutletCoverPlate As SPPlate, ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef ExchDim As SPExchDimensions, ByRef colFonts As Dictionary(Of String, SPFont), ByRef ExchTubes As SPTubes, ByRef ExchBaffles As SPBaffles, ByRef OutletTubesheet As SPPlate, ByRef Shell As SPCylinder, ByRef NozzleHeight As Single, ByRef FloatingDish As SPDishedHead, ByRef ShellInletCylinder As SPCylinder, ByRef FloatingDishToShellClearance As Single, ByRef WeirPlate As SPPlate, ByRef iDXFLayers() As Short, ByRef gLeft As Single, ByRef gTop As Single, ByRef gXSize As Single, ByRef gYSize As Single, ByRef colFillDetails As List(Of SPFillDetails)) As Integer
        'draw assembly drawing for outlet end
        Dim Length As Single
        Dim Gap As Short
        Dim Offset As Short
        Dim Nozzle As SPNozzle
        Dim Envelope As SPEnvelope
        Dim Flange As SPFlange
        Dim ArrowScale As Single
        Dim A As Single
        Dim B As Single
        Dim i As Single
        Dim dXAdd As Single
        Dim scale As Single
        Dim key As String
        Dim i1 As Boolean
        Dim Head As Single
        Dim HeadX As Single
        Dim iMinSize As Short
        Dim Dim1(60) As Single
        Dim Dim2(60) As Single
        Dim OldXSize As Single
        Dim HeadLength As Single
        Dim FontSize As Short
        Dim SavedFont As Short
        Dim TextHeight As Single
        Dim ArrowLength As Single
        Dim ArrowWidth As Single
        Dim Layer As STDrawings.eDXFLayer
        Dim AxialNozzle As Boolean
        Dim Details As SPDrawingDetails = DrawSubroutines.Details

        With Details
            .DrawingFlags = Flags
            .Pens = Pens
            .Drawing = DrawInst
            .Exchanger = Exch
            .colEnv = colEnv
            .colFillDetails = colFillDetails
            .DXF = iDXF
            .WeightsFile = -1
            .Units = iUnits
            .DiagnosticFile = Flags.DiagnosticFile
            For Layer = STDrawings.eDXFLayer.dxfDimensions To STDrawings.eDXFLayer.dxfHoldProcessDimensions
                .DXFLayer(Layer) = iDXFLayers(Layer)
            Next Layer
            .xAdd = 0
            .yAdd = 0

            AxialNozzle = False
            .Drawing.ScaleDXFCoordinates = False
            For Each Flange In colFlanges.Values
                Flange.DrawFacing = True
            Next Flange

            If .DrawingFlags.Mechanical Then
                Length = MechanicalGeometry.CalculateOutletAssemblyLength(Exch:=Exch, _
                                                                     colRearHeadNozzles:=colRearHeadNozzles, _
                                                                     MTypeHead:=MTypeHead, _
                                                                     VTypeOutlet:=VTypeOutlet, _
                                                                     RearHead:=RearHead, _
                                                                     OutletCoverPlate:=OutletCoverPlate, _
                                                                     colFlanges:=colFlanges)
                ' The mechanical length calculation is followed by clearing CalculateLengthLater
                ' on the rear head.
                RearHead.CalculateLengthLater = False
            Else
                Length = ExchDim.D4 + ExchDim.D4Tube
            End If

            i1 = True

            Gap = Length / 320
            .Gap = Gap

            If .DrawingFlags.Mechanical Then
                Offset = 0
            Else
                Offset = Gap
            End If

            .Scale10 = 4 * Gap

            ' Same search as the inlet, applied to the rear-head nozzles against the rear-head
            ' radius, with a flange-height fallback.
            If .DrawingFlags.Mechanical Then
                NozzleHeight = 0
                For Each Nozzle In colRearHeadNozzles
                    If Nozzle.Standout - 0.5 * RearHead.Diameter > NozzleHeight Then
                        NozzleHeight = Nozzle.Standout - 0.5 * RearHead.Diameter
                    End If
                Next Nozzle
                If NozzleHeight < 0.0001 Then
                    For Each Nozzle In colRearHeadNozzles
                        If Nozzle.NozzleType <> mEnums.eNozzleType.nFlangeOnly And Nozzle.NozzleType <> mEnums.eNozzleType.nOpening Then
                            If 200 + Nozzle.FlangeHeightL > NozzleHeight Then
                                NozzleHeight = 200 + Nozzle.FlangeHeightL
                            End If
                        Else
                            If Nozzle.FlangeHeightL > NozzleHeight Then
                                NozzleHeight = Nozzle.FlangeHeightL
                            End If
                        End If
                    Next Nozzle
                End If

                ' If the rear head yields no height at all, the stationary-head nozzles measured
                ' against the stationary-head radius are tried as a further fallback.
                If NozzleHeight < 0.0001 Then
                    For Each Nozzle In colStatHeadNozzles
                        If Nozzle.Standout - 0.5 * StatHead.Diameter > NozzleHeight Then
                            NozzleHeight = Nozzle.Standout - 0.5 * StatHead.Diameter
                        End If
                    Next Nozzle
                End If
            Else
                For Each Nozzle In colRearHeadNozzles
                    If Nozzle.FlangeHeightL + 200 <= NozzleHeight Then
                        Nozzle.Standout = NozzleHeight - Nozzle.FlangeHeightL
                    Else
                        Nozzle.Standout = 200
                    End If
                    Nozzle.HubDiameter = Nozzle.Diameter + 2 * Gap
                Next Nozzle
            End If

            If sMetaFileName = Nothing Then
                hdcMeta = .Drawing.CreateFile
            Else
                hdcMeta = .Drawing.CreateFile(sMetaFileName)
            End If

            With Exch.Weights
                .WeightsOK = True
                .WeightsMessage = "Unable to perform weight calculations as the following component(s) have an invalid density:-" & vbLf
                .DryWeight = 0
                .WetWeight = 0
                .BundleWeight = 0
                .TubesideVolume = 0
                .ShellsideVolume = 0
            End With

            If .DrawingFlags.Mechanical Then
                Utils.ResetExchangerDimensions(ExchDim)
            End If

            ' The content starts three Gaps left of zero; a single-cone rear head and axial
            ' nozzles extend B, the right side.
            A = -3 * Gap
            B = Length + 6 * Gap

            If DrawSubroutines.IsSingleCone(colRearHeadNozzles) Then
                B += colRearHeadNozzles(0).FlangeHeightL
            End If
            'Extend for axial nozzles
            If .DrawingFlags.Mechanical Then
                ' Mechanical mode adds three provisional Scale10 units for each dished-head
                ' nozzle; non-mechanical mode adds them once when IsAxialNozzle is true.
                For Each Nozzle In colRearHeadNozzles
                    If InStr(LCase(Nozzle.WeldsTo), CStr("dished head")) Then
                        B = B + 3 * .Scale10
                        AxialNozzle = True
                    End If
                Next Nozzle
            Else
                If DrawSubroutines.IsAxialNozzle(colRearHeadNozzles) Then
                    B = B + 3 * .Scale10
                    AxialNozzle = True
                End If
            End If

            XSize = B - A
            .Scale10 = XSize / 160
            ' The view height uses the shell diameter for K shells and the stationary-head
            ' diameter for every other type, with D and M types also widening XSize by 15 Gaps.
            If Exch.ShellType = "D" Or Exch.ShellType = "M" Then
                XSize = XSize + 15 * Gap
                i = StatHead.Diameter + 2 * NozzleHeight + 300 * .Scale10
            ElseIf Exch.ShellType = "K" Then
                i = Shell.Diameter + 2 * NozzleHeight + 300 * .Scale10
            Else
                i = StatHead.Diameter + 2 * NozzleHeight + 300 * .Scale10

            End If

            If Math.Abs(XSize) > 0.000001 Then
                ArrowScale = i / XSize
            Else
                ArrowScale = 1
            End If

            ' As for the inlet, a tall view turns the window into a square of side i, and A is
            ' reset to -0.5 * (i - OldXSize).
            If i > XSize Then
                OldXSize = XSize
                XSize = i
                A = -0.5 * (i - OldXSize)
                .Scale10 = XSize / 160
            End If

            'scale_up
            dXAdd = 0
            scale = 1

            If .DrawingFlags.DrawInletOnLeft Then
                .Drawing.Define_Mapping(A - XSize / 100, 0.6 * i - XSize - XSize / 100, XSize + A + XSize / 100, 0.6 * i + XSize / 100)
            Else
                .Drawing.Define_Mapping(XSize + A + XSize / 100, 0.6 * i - XSize - XSize / 100, A - XSize / 100, 0.6 * i + XSize / 100)
            End If
            stTop = 0.6 * i + XSize / 100

            If .DrawingFlags.DrawInletOnLeft Then
                sLeft = A - (XSize / 100)
                sRight = sLeft + XSize + (XSize / 50)
            Else
                sRight = A - (XSize / 100)
                sLeft = sRight + XSize + (XSize / 50)
            End If

            sBottom = stTop - XSize - (XSize / 50)

            gLeft = sLeft
            gTop = stTop
            gXSize = Math.Abs(sRight - sLeft)
            gYSize = Math.Abs(stTop - sBottom)

            If .DXF = False Then
                Font10.hFont = .Drawing.CharSize(CShort((scale * XSize) / 70), 0)
                colFonts.Add("Font10", Font10)

                Font40.hFont = .Drawing.CharSize(CShort((scale * XSize) / 50), 0)
                colFonts.Add("Font40", Font40)
            Else
                .Drawing.DXFTextHeight = XSize / 50
                .Drawing.DXFTextHeight = .Drawing.DXFTextHeight * 0.5

                If .DrawingFlags.DrawInletOnLeft Then
                    .Drawing.DXFTextRot = 0
                Else
                    .Drawing.DXFTextRot = 180
                End If
            End If

            .xAdd = 0
            .yAdd = 0
            If .DrawingFlags.DrawBorder Then
                X(0) = A
                Y(0) = 0.6 * i
                X(1) = A + XSize
                Y(1) = Y(0)
                X(2) = X(1)
                Y(2) = Y(1) - XSize
                X(3) = X(0)
                Y(3) = Y(2)
                X(4) = X(3)
                Y(4) = Y(0)
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleBox)
                DrawPolyLine(5, X, Y)
            End If

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            Current_DXF_text = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)

            If .DXF = False Then
                .Pens.BoldPen = .Drawing.PenCreate(0, 1, RGB(0, 0, 0))
            End If

            If .DXF = False Then
                .Pens.ThickWhitePen = .Drawing.PenCreate(0, 1, RGB(255, 255, 255))
            End If

            .Drawing.ObjectSelect(.Pens.BoldPen)
            'Draw the front view
            If Not .DXF Then
                .Drawing.ObjectSelect(.Pens.BoldPen)
            End If

            Head = 0
            ' Scale10 is multiplied by four only around DrawRear and divided back straight
            ' afterwards.
            .Scale10 = .Scale10 * 4

            ' DrawRear receives Dim1 and Dim2, whose entries the outlet dimensioning reads next.
            DrawRear(Head, HeadLength, m_DataSource, Dim1, Dim2, NozzleHeight, Gap, SavedFont, FontSize, HeadX, TextHeight, Offset, colEnv, iMinSize, True)

            .Scale10 = .Scale10 / 4

            If .DrawingFlags.DrawDimensions Then
                ' A is passed as XMin, the left border edge, because the vertical diameter
                ' dimension for the outlet sits left of the head.
                AddOutletAssemblyDimensions(Exch, OutletCoverPlate, Dim1, Dim2, RearHead, NozzleHeight, colEnv, colRearHeadNozzles, A, Font40.hFont, (scale * XSize) / 50, VTypeOutlet, AxialNozzle)
            End If

            ArrowLength = 0.75 * scale * XSize / 50
            ArrowWidth = 0.6 * scale * XSize / 50
            AnnotateNozzleCollection(colRearHeadNozzles, ArrowLength, ArrowWidth, Exch.Horizontal, Nothing)
            For Each Flange In colFlanges.Values
                Flange.DrawFacing = False
            Next Flange
            If .DXF = False Then
                .Drawing.ObjectSelect(.Pens.AnyFont)
                .Drawing.ObjectDelete(Font10.hFont)
                colFonts.Remove("Font10")
                .Drawing.ObjectDelete(Font40.hFont)
                colFonts.Remove("Font40")
            End If
            If .DXF Then
                hMeta = .Drawing.CloseFile

                Application.Current.MainWindow.Cursor = Input.Cursors.Arrow
            Else
                If sMetaFileName <> Nothing Then
                    hMeta = .Drawing.CloseFile
                Else
                    hMeta = hdcMeta
                End If

                If .WeightsFile >= 0 Then
                    FileClose(.WeightsFile)
                    .WeightsFile = -1
                End If

                Application.Current.MainWindow.Cursor = Input.Cursors.Arrow
                If .DrawingFlags.Mechanical Then
                    Dim Width As Single
                    Dim Height As Single
                    Width = sRight - sLeft
                    Height = stTop - sBottom
                    For Each Envelope In colEnv.Values
                        key = Envelope.Key
                        Select Case key
                            Case "INLET_CHANNEL_TOP_NOZZLE", "INLET_CHANNEL_BOTTOM_NOZZLE", "SHELL_INLET_NOZZLE", "SHELL_OUTLET_NOZZLE", "OUTLET_CHANNEL_TOP_NOZZLE", "OUTLET_CHANNEL_BOTTOM_NOZZLE", "SADDLE_SUPPORT_STANDOUT"
                                Envelope.Left = Width * Envelope.SavedLeft + sLeft
                                Envelope.Right = Width * Envelope.SavedRight + sLeft
                                Envelope.Top = Height * Envelope.SavedTop + sBottom
                                Envelope.Bottom = Height * Envelope.SavedBottom + sBottom
                        End Select
                    Next
                End If
                If sMetaFileName <> Nothing Then
                    .Drawing.DeleteFile(hMeta)
                    hMeta = 0
                End If
            End If

            DrawOutletAssembly = hMeta
        End With
    End Function

    ''' <summary>
    ''' Dimensions the outlet drawing from Dim1/Dim2 pairs, where Dim1(n) and Dim2(n) are the two x
    ''' positions of segment n. Each segment's value, returned through PlaceHolder, is added into
    ''' TempLeft, which becomes the overall dimension at the end. Scale10 is scaled up on entry and
    ''' restored on exit.
    ''' </summary>
    Private Function AddOutletAssemblyDimensions(ByRef Exch As SPExchanger, ByRef OutletCoverPlate As SPPlate, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef RearHead As SPCylinder, ByRef NozzleHeight As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef colRearHeadNozzles As List(Of SPNozzle), ByRef XMin As Single, ByRef SavedFont As Integer, ByRef FontSize As Short, ByRef VTypeOutlet As SPVTypeHead, ByRef AxialNozzle As Boolean) As Integer
        'Add dimensions to the drawing
        Dim StHead As Single
        Dim A As Single
        Dim StSpace As Single
        Dim ref As Single
        Dim Text As Single
        Dim HalfNozHt As Single
        Dim VertDim As Single
        Dim MemHead As Single
        Dim PenR As Integer
        Dim ANewPen As Integer
        Dim C As Single
        Dim TextRot As Integer
        Dim DimOffset As Single
        Dim scale As Single
        Dim PlaceHolder As Single
        Dim TempLeft As Single
        Dim ShellinLeft As Boolean
        Dim RearHeadLeft As Boolean
        With DrawSubroutines.Details
            ' Screen output creates a dedicated pen for nozzle extension lines and keeps NewPen to
            ' switch back. DXF output instead moves to the dimensions layer and uses the fixed
            ' values 3 and 0.
            If .DXF = False Then
                PenR = .Drawing.PenCreate(3, 1, 0)
                ANewPen = .Pens.NewPen
            Else
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                PenR = 3
                ANewPen = 0
            End If
            ShellinLeft = True
            RearHeadLeft = False
            TempLeft = 0
            ' HalfNozHt is the top of the nozzles above the axis and StHead is the outer head
            ' radius. MemHead is where extension lines start: the small-cylinder outer radius for
            ' V-type rears, the head radius otherwise.
            HalfNozHt = RearHead.Thickness + 0.5 * RearHead.Diameter + NozzleHeight
            StHead = RearHead.Thickness + 0.5 * RearHead.Diameter
            If Exch.RearType = "V" Then
                MemHead = 0.5 * VTypeOutlet.SmallCylinder.Diameter + VTypeOutlet.SmallCylinder.Thickness
            Else
                MemHead = StHead
            End If
            StSpace = HalfNozHt + (39 * .Scale10)
            A = HalfNozHt + (32 * .Scale10)
            VertDim = HalfNozHt + (25 * .Scale10)
            ' The assignments that take effect set three rows above the nozzles: the overall
            ' dimension at 30, the nozzle row at 23 and the segment row at 16 Scale10 units. With
            ' Scale10 50, those are 1500, 1150 and 800 above HalfNozHt.
            StSpace = HalfNozHt + (30 * .Scale10)
            A = HalfNozHt + (23 * .Scale10)
            VertDim = HalfNozHt + (16 * .Scale10)
            ' DimOffset becomes twice the incoming Scale10, and Scale10 ends up four times its
            ' incoming value until the division at the end of the function.
            .Scale10 = 2 * .Scale10
            DimOffset = .Scale10
            .Scale10 = 2 * .Scale10
            scale = 1
            ' Dim1(39) and Dim2(39) give where the outer extension lines start; a value near zero
            ' is replaced by 4 DimOffsets so the lines still start clear of the axis.
            ref = Dim1(39)
            Text = Dim2(39)
            If ref < 0.0001 Then ref = 4 * DimOffset
            If Text < 0.0001 Then Text = 4 * DimOffset
            Utils.DrawLine(Dim1(31), ref + DimOffset, Dim1(31), StSpace + DimOffset)
            Utils.DrawLine(Dim2(31), Text + DimOffset, Dim2(31), StSpace + DimOffset)

            ' Segments shorter than 0.0001 are skipped, both here and in the checks below, so
            ' zero-length parts produce no dimension and add nothing to TempLeft.
            If Math.Abs(Dim2(32) - Dim1(32)) > 0.0001 Then
                Utils.DrawLine(Dim1(32), StHead + DimOffset, Dim1(32), VertDim + DimOffset)
                Annotate(Dim1(32), Dim2(32), VertDim, Math.Abs(Dim2(32) - Dim1(32)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)
                TempLeft = TempLeft + PlaceHolder
            End If

            ' For non-V rears, the nozzle extension line is drawn with PenR from 0.25 of the
            ' diameter up to the nozzle row. When the first nozzle points at 180 degrees, the line
            ' instead starts below the axis at -VertDim - DimOffset.
            If Math.Abs(Dim2(33) - Dim1(33)) > 0.0001 Then
                If Exch.RearType <> "V" Then
                    .Drawing.ObjectSelect(PenR)
                    If Math.Abs(colRearHeadNozzles(0).Angle - 180) < 0.0001 Then
                        Utils.DrawLine(Dim1(33), -VertDim - DimOffset, Dim1(33), A + DimOffset)
                    Else
                        Utils.DrawLine(Dim1(33), 0.25 * RearHead.Diameter, Dim1(33), A + DimOffset)
                    End If
                    .Drawing.ObjectSelect(ANewPen)
                Else
                    Utils.DrawLine(Dim2(32), StHead + DimOffset, Dim2(32), VertDim + DimOffset)
                End If

                Annotate(Dim1(33), Dim2(33), VertDim, Math.Abs(Dim2(33) - Dim1(33)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)
                TempLeft = TempLeft + PlaceHolder

                Utils.DrawLine(Dim2(33), MemHead + DimOffset, Dim2(33), VertDim + DimOffset)

            Else
                Utils.DrawLine(Dim2(32), StHead + DimOffset, Dim2(32), VertDim + DimOffset)
            End If

            ' Axial nozzles pass a key together with the head and first nozzle to Annotate, so
            ' that dimension is tagged separately from the plain segments.
            If Math.Abs(Dim2(34) - Dim1(34)) > 0.0001 Then
                If AxialNozzle Then
                    Annotate(Dim1(34), Dim2(34), VertDim, Math.Abs(Dim2(34) - Dim1(34)), "", "Axial_nozzle_standout_outlet", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv, Nothing, RearHead, colRearHeadNozzles(0))
                Else
                    Annotate(Dim1(34), Dim2(34), VertDim, Math.Abs(Dim2(34) - Dim1(34)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)
                End If
                TempLeft = TempLeft + PlaceHolder
            Else
                ' With no segment 34, a two-arrow dimension from zero to Dim2(31) is drawn,
                ' measuring Dim2(31) - Dim1(34).
                AnnotateWithTwoArrows(0, Dim2(31), VertDim, VertDim, Math.Abs(Dim2(31) - Dim1(34)), "", "", .DrawingFlags.DrawInletOnLeft, True, RearHeadLeft, True, scale, PlaceHolder)
                TempLeft = TempLeft + PlaceHolder
            End If

            'Mark dimesnion to reducer
            If Math.Abs(Dim2(36) - Dim1(36)) > 0.0001 Then
                ' Dimensions the reducer segment 36, with an extension line from MemHead.
                Annotate(Dim1(36), Dim2(36), VertDim, Math.Abs(Dim2(36) - Dim1(36)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)
                TempLeft = TempLeft + PlaceHolder
                Utils.DrawLine(Dim2(36), MemHead + DimOffset, Dim2(36), VertDim + DimOffset)
            End If

            ' The distance from Dim1(32) back to the start Dim1(31) is added as a two-arrow
            ' dimension, and also counted in the total.
            If Math.Abs(Dim1(31) - Dim1(32)) > 0.0001 Then
                AnnotateWithTwoArrows(Dim1(31), 0, VertDim, VertDim, Math.Abs(Dim1(31) - Dim1(32)), "", "", .DrawingFlags.DrawInletOnLeft, True, ShellinLeft, True, scale, PlaceHolder)
                TempLeft = TempLeft + PlaceHolder
            End If
            'Delete pen
            If Not .DXF Then
                .Drawing.ObjectDelete(PenR)
            End If


            'mark top of nozzles
            If .DrawingFlags.DrawInletOnLeft Then
                ' The vertical diameter text is rotated 90 or 270 degrees according to the drawing
                ' direction; the font returned here is deleted once the upright font is restored.
                TextRot = CreateAndSelectFontSize(FontSize, 90, Nothing)
            Else
                TextRot = CreateAndSelectFontSize(FontSize, 270, Nothing)
            End If


            ' The vertical dimension sits 10 DimOffsets left of the start, unless 20 would cross
            ' XMin, in which case it goes halfway to XMin. With Dim1(31) 0, DimOffset 100 and XMin
            ' -1500, -2000 crosses, so C is -750.
            If Dim1(31) - 20 * DimOffset < XMin Then
                C = (XMin + Dim1(31)) / 2
            Else
                C = Dim1(31) - 10 * DimOffset
            End If

            ' Marks the inside diameter between the two inner surfaces at C, then the wall
            ' thickness just above it with a two-arrow dimension.
            VerticalLine(.Exchanger.ShellType, C, -0.5 * RearHead.Diameter, 0.5 * RearHead.Diameter, 0.5 * DimOffset, DimOffset, RearHead.Diameter, -1, 0, False, " I/D", False, "")

            VerticalLineWithTwoArrows(C - DimOffset, C + DimOffset, 0.5 * RearHead.Diameter + RearHead.Thickness, 0.5 * RearHead.Diameter + RearHead.Thickness, RearHead.Thickness, "", "", .DrawingFlags.DrawInletOnLeft, False, True, scale, True, "")
            'Draw horizontal line to head
            Utils.DrawLine(Dim1(31) - DimOffset, 0.5 * RearHead.Diameter, C - DimOffset, 0.5 * RearHead.Diameter)
            Utils.DrawLine(Dim1(31) - DimOffset, -0.5 * RearHead.Diameter, C - DimOffset, -0.5 * RearHead.Diameter)
            Utils.DrawLine(Dim1(31) - DimOffset, 0.5 * RearHead.Diameter + RearHead.Thickness, C - DimOffset, 0.5 * RearHead.Diameter + RearHead.Thickness)
            ' Passing angle 0 with SavedFont restores upright text before the rotated font is
            ' deleted.
            CreateAndSelectFontSize(FontSize, 0, SavedFont)

            If .DXF = False Then
                .Drawing.ObjectDelete(TextRot)
            End If

            ' For English units the accumulated total is multiplied by 25.4 before being given to
            ' Annotate as the overall value.
            If .Units = eUnits.English Then
                TempLeft = TempLeft * 25.4
            End If

            ' The overall dimension spans Dim1(31) to Dim2(31) on the top row, but its value is
            ' the sum of the parts rather than the measured distance.
            Annotate(Dim1(31), Dim2(31), StSpace, TempLeft, "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)

            ' Undoes the factor of four applied above so the caller's Scale10 is unchanged.
            .Scale10 = .Scale10 / 4
        End With
    End Function
    ''' <summary>
    ''' Draws the shell assembly. Unlike the square end views, its window has the aspect ratio
    ''' RatioXY, and the extra shell head for U rears or K shells is drawn here after DrawShell.
    ''' Supports have their plan view switched off while drawing and switched back on afterwards.
    ''' </summary>
    Public Function DrawShellAssembly(ByRef DrawInst As EDRDraw, ByRef sMetaFileName As Object, ByRef Flags As SPDrawingFlags, ByRef Pens As SPPenDetails, ByRef m_DataSource As SPDataset, ByRef Exch As SPExchanger, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iUnits As Short, ByRef iDXF As Boolean, ByRef NoOfLiquidInlet As Short, ByRef colShellNozzles As List(Of SPNozzle), ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef ExchDim As SPExchDimensions, ByRef colFonts As Dictionary(Of String, SPFont), ByRef StatHead As SPCylinder, ByRef ExchTubes As SPTubes, ByRef ExchBaffles As SPBaffles, ByRef Shell As SPCylinder, ByRef RearHead As SPCylinder, ByRef NozzleHeight As Single, ByRef InletTubeSheet As SPPlate, ByRef OutletTubesheet As SPPlate, ByRef colSupports As List(Of SPSupport), ByRef ShellInNozz As Short, ByRef ShellInletCone As SPCone, ByRef ShellOutletCone As SPCone, ByRef ShellInletCylinder As SPCylinder, ByRef ShellOutletCylinder As SPCylinder, ByRef iShellLiquidOut As Short, ByRef iShellVapourOut As Short, ByRef NoOfLiquidOut As Short, ByRef WeirPlate As SPPlate, ByRef MTypeHead As SPDishedHead, ByRef iDXFLayers() As Short, ByRef gLeft As Single, ByRef gTop As Single, ByRef gXSize As Single, ByRef gYSize As Single, ByRef colFillDetails As List(Of SPFillDetails), ByRef FontSize As Short) As Integer
        'draw assembly drawing for shell
        Dim Length As Single
        Dim Gap As Short
        Dim Offset As Short
        Dim Nozzle As SPNozzle
        Dim Envelope As SPEnvelope
        Dim Flange As SPFlange
        Dim ShellHeight As Single
        Dim C As Single
        Dim C1 As Single
        Dim Difference As Single
        Dim RatioXY_I As Single
        Dim RatioXY As Single
        Dim key As String
        Dim Head As Single
        Dim B1 As Single
        Dim RearSize As Short
        Dim Dim1(60) As Single
        Dim Dim2(60) As Single
        Dim diff As Single
        Dim B As Single
        Dim bMTypeHead As Single
        Dim XOffset As Single
        Dim ShellOutNozz As Short
        Dim ArrowLength As Single
        Dim ArrowWidth As Single
        Dim Layer As STDrawings.eDXFLayer
        Dim Supports As SPSupport
        Dim Component As _ISPComponent
        Dim Details As SPDrawingDetails

        ' Plan views of supports are disabled before any drawing and re-enabled at the end.
        For Each Supports In colSupports
            Supports.DrawPlanView = False
        Next

        Details = DrawSubroutines.Details
        With Details
            .DrawingFlags = Flags
            .Pens = Pens
            .Drawing = DrawInst
            .Exchanger = Exch
            .colEnv = colEnv
            .colFillDetails = colFillDetails
            .DXF = iDXF
            .WeightsFile = -1
            .Units = iUnits
            .DiagnosticFile = Flags.DiagnosticFile
            For Layer = STDrawings.eDXFLayer.dxfDimensions To STDrawings.eDXFLayer.dxfHoldProcessDimensions
                .DXFLayer(Layer) = iDXFLayers(Layer)
            Next Layer
            .xAdd = 0
            .yAdd = 0

            .Drawing.ScaleDXFCoordinates = False
            For Each Flange In colFlanges.Values
                Flange.DrawFacing = True
            Next Flange
            If .DrawingFlags.Mechanical Then
                Length = MechanicalGeometry.CalculateShellAssemblyLength(Exch:=Exch, _
                                                                    Shell:=Shell, _
                                                                    ShellInletCylinder:=ShellInletCylinder, _
                                                                    ShellInletCone:=ShellInletCone, _
                                                                    ShellOutletCylinder:=ShellOutletCylinder, _
                                                                    ShellOutletCone:=ShellOutletCone, _
                                                                    colFlanges:=colFlanges, _
                                                                    InletTubeSheet:=InletTubeSheet, _
                                                                    OutletTubesheet:=OutletTubesheet, _
                                                                    MTypeHead:=MTypeHead)
            Else
                ' Non-mechanical length is the sum of the stored D1Tube, D2 and D3Tube dimensions.
                Length = ExchDim.D1Tube + ExchDim.D2 + ExchDim.D3Tube
            End If

            Gap = Length / 320
            .Gap = Gap
            If .DrawingFlags.Mechanical Then
                Offset = 0
            Else
                Offset = Gap
            End If

            ' The shell uses two Gaps per Scale10 unit, not four as at the ends.
            .Scale10 = 2 * Gap

            If .DrawingFlags.Mechanical Then
                NozzleHeight = 0
                For Each Nozzle In colShellNozzles
                    If Nozzle.Standout - 0.5 * Shell.Diameter > NozzleHeight Then
                        NozzleHeight = Nozzle.Standout - 0.5 * Shell.Diameter
                    End If
                Next Nozzle
                If NozzleHeight < 0.0001 Then
                    For Each Nozzle In colShellNozzles
                        If Nozzle.NozzleType <> mEnums.eNozzleType.nFlangeOnly And Nozzle.NozzleType <> mEnums.eNozzleType.nOpening Then
                            If 200 + Nozzle.FlangeHeightL > NozzleHeight Then
                                NozzleHeight = 200 + Nozzle.FlangeHeightL
                            End If
                        Else
                            If Nozzle.FlangeHeightL > NozzleHeight Then
                                NozzleHeight = Nozzle.FlangeHeightL
                            End If
                        End If
                    Next Nozzle
                End If
            Else
                For Each Nozzle In colShellNozzles
                    If Nozzle.FlangeHeightL + 200 <= NozzleHeight Then
                        Nozzle.Standout = NozzleHeight - Nozzle.FlangeHeightL
                    Else
                        Nozzle.Standout = 200
                    End If
                    Nozzle.HubDiameter = Nozzle.Diameter + 2 * Gap
                Next Nozzle
            End If

            If sMetaFileName = Nothing Then
                hdcMeta = .Drawing.CreateFile
            Else
                hdcMeta = .Drawing.CreateFile(sMetaFileName)
            End If

            With Exch.Weights
                .WeightsOK = True
                .WeightsMessage = "Unable to perform weight calculations as the following component(s) have an invalid density:-" & vbLf
                .DryWeight = 0
                .WetWeight = 0
                .BundleWeight = 0
                .TubesideVolume = 0
                .ShellsideVolume = 0
            End With

            If .DrawingFlags.Mechanical Then
                Utils.ResetExchangerDimensions(ExchDim)
            End If

            ' The width is 1.2 times the length, starting 10% of the length plus three Gaps left
            ' of zero. Length 5000 with Gap 16 gives C1 = -548 and XSize = 6000.
            C1 = -3 * Gap - 0.1 * Length
            C = C1 + 1.2 * Length
            XSize = C - C1

            ' Height needed is the shell diameter, nozzle height on both sides and 100 Scale10
            ' units, with D and M shell types also adding 15 Gaps of width.
            If Exch.ShellType = "D" Or Exch.ShellType = "M" Then
                XSize = XSize + 15 * Gap
                ShellHeight = Shell.Diameter + 2 * NozzleHeight + 100 * .Scale10
            Else
                ShellHeight = Shell.Diameter + 2 * NozzleHeight + 100 * .Scale10
            End If
            ' A K shell with a floating head adds half the shell-to-head diameter difference to
            ' the height and to the vertical offset of the window.
            If Exch.ShellType = "K" And Exch.FloatingHead Then
                Difference = (Shell.Diameter - StatHead.Diameter) / 2
                ShellHeight = ShellHeight + Difference
            Else
                Difference = 0
            End If

            RatioXY_I = 0.3529412
            ' RatioXY is the window's height-to-width ratio: the mapped and bordered height is
            ' XSize * RatioXY.
            RatioXY = 0.77272725

            ' If the view is too tall for the ratio, the width grows to ShellHeight / RatioXY and
            ' C1 moves left by half the growth. Example: XSize 6000 gives room for about 4636;
            ' ShellHeight 4800 makes XSize about 6212 and shifts C1 by about 106.
            If ShellHeight > XSize * RatioXY Then
                diff = XSize
                XSize = ShellHeight / RatioXY
                If XSize > diff Then
                    C1 = C1 - 0.5 * (XSize - diff)
                End If
            Else
                ' When the height fits, Difference is cleared, so the window offset applies only
                ' when the shell height sets the size.
                Difference = 0
            End If

            ' The y limits centre the window on the axis and then raise it by Difference / 2;
            ' reversing the x limits mirrors the view when the inlet is on the right.
            If .DrawingFlags.DrawInletOnLeft Then
                .Drawing.Define_Mapping(C1 - XSize / 100, -0.5 * ((XSize * RatioXY) - Difference) - XSize / 100, XSize + C1 + XSize / 100, 0.5 * ((XSize * RatioXY) - Difference) + Difference + XSize / 100)
            Else
                .Drawing.Define_Mapping(XSize + C1 + XSize / 100, -0.5 * ((XSize * RatioXY) - Difference) - XSize / 100, C1 - XSize / 100, 0.5 * ((XSize * RatioXY) - Difference) + Difference + XSize / 100)
            End If
            stTop = 0.5 * ((XSize * RatioXY) - Difference) + Difference + XSize / 100


            If .DrawingFlags.DrawInletOnLeft Then
                sLeft = C1 - (XSize / 100)

                sRight = sLeft + XSize + (XSize / 50)
            Else
                sRight = C1 - (XSize / 100)
                sLeft = sRight + XSize + (XSize / 50)
            End If

            ' sBottom lies XSize * RatioXY plus a 2% margin below stTop, matching the mapped
            ' height.
            sBottom = stTop - XSize * RatioXY - (XSize / 50)


            gLeft = sLeft
            gTop = stTop
            gXSize = Math.Abs(sRight - sLeft)
            gYSize = Math.Abs(stTop - sBottom)


            If .DXF = False Then
                ' Shell font sizes scale with the window height (RatioXY * XSize) rather than with
                ' the width.
                Font10.hFont = .Drawing.CharSize(CShort((RatioXY * XSize) / 70), 0)
                colFonts.Add("Font10", Font10)
                Font40.hFont = .Drawing.CharSize(CShort((RatioXY * XSize) / 50), 0)
                colFonts.Add("Font40", Font40)
            Else
                .Drawing.DXFTextHeight = XSize / 50
                .Drawing.DXFTextHeight = .Drawing.DXFTextHeight * 0.5

                If .DrawingFlags.DrawInletOnLeft Then
                    .Drawing.DXFTextRot = 0
                Else
                    .Drawing.DXFTextRot = 180
                End If
            End If

            .xAdd = 0
            .yAdd = 0

            If .DrawingFlags.DrawBorder Then
                ' The border rectangle is XSize wide and XSize * RatioXY tall, with its top raised
                ' by half of Difference.
                X(0) = C1
                Y(0) = 0.5 * ((XSize * RatioXY) - Difference) + Difference
                X(1) = C1 + XSize
                Y(1) = Y(0)
                X(2) = X(1)
                Y(2) = Y(1) - XSize * RatioXY
                X(3) = X(0)
                Y(3) = Y(2)
                X(4) = X(3)
                Y(4) = Y(0)
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleBox)
                Utils.DrawPolyLine(5, X, Y)
            End If

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            Current_DXF_text = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)

            If .DXF = False Then
                .Pens.BoldPen = .Drawing.PenCreate(0, 1, RGB(0, 0, 0))
            End If

            If .DXF = False Then
                .Pens.ThickWhitePen = .Drawing.PenCreate(0, 1, RGB(255, 255, 255))
            End If

            .Drawing.ObjectSelect(.Pens.BoldPen)

            'Draw the front view
            If Not .DXF Then
                .Drawing.ObjectSelect(.Pens.BoldPen)
            End If

            Head = 0

            ' B1 starts at minus the inlet tube projection; for N fronts and floating heads the
            ' inlet tubesheet width is subtracted as well, before being passed to DrawShell.
            B1 = -ExchTubes.TubeProjectionInlet

            If Exch.FrontType = "N" Or Exch.FloatingHead Then
                B1 = B1 - InletTubeSheet.Width
            End If
            ' DrawShell sees four times the shell Scale10 and receives a font size of RatioXY *
            ' XSize / 50 truncated to a whole number.
            .Scale10 = .Scale10 * 4

            DrawShell(Head, m_DataSource, bMTypeHead, NoOfLiquidInlet, Dim1, Dim2, m_DataSource.ExchDim.D3, ShellOutNozz, ShellInNozz, NozzleHeight, Gap, iShellLiquidOut, iShellVapourOut, NoOfLiquidOut, B1, False, 0, 0, Offset, colEnv, RearSize, B, XOffset, CShort(Int((RatioXY * XSize) / 50)), Font40.hFont, .DrawingFlags.DrawExchangerOnly, True, RatioXY)

            .Scale10 = .Scale10 / 4

            ' And binds tighter than Or, so this runs for any U rear and for K shells with T or S
            ' rears.
            If Exch.RearType = "U" Or Exch.ShellType = "K" And (Exch.RearType = "T" Or Exch.RearType = "S") Then
                Component = MTypeHead
                ' Dish or flat head: Dim2(39) is 0 for a dished head and half the head diameter
                ' for a flat one, which sets where the right outer extension line starts.
                If Not MTypeHead.FlatHead Then
                    Component.Identification = "Shell dished head"
                    Dim2(39) = 0
                Else
                    Component.Identification = "Shell flat head"
                    Dim2(39) = 0.5 * MTypeHead.Diameter
                End If
                MTypeHead.ProcessSide = STDrawings.eSPProcessSide.pShellside
                Component.Draw(Head, 0)
                ' After the head is drawn, Head's current value becomes the right end of the
                ' overall length dimension.
                Dim2(31) = Head
            End If

            If .DrawingFlags.DrawDimensions Then
                AddShellAssemblyDimensions(Shell, StatHead, NozzleHeight, Dim1, Dim2, colEnv, colShellNozzles, colSupports, Exch, RatioXY, FontSize)
            End If

            ' Arrow sizes also follow the window height: RatioXY * XSize 4800 gives 72 by 57.6.
            ArrowLength = 0.75 * RatioXY * XSize / 50
            ArrowWidth = 0.6 * RatioXY * XSize / 50
            AnnotateNozzleCollection(colShellNozzles, ArrowLength, ArrowWidth, Exch.Horizontal, Nothing)
            For Each Flange In colFlanges.Values
                Flange.DrawFacing = False
            Next Flange
            For Each Supports In colSupports
                Supports.DrawPlanView = True
            Next

            If .DXF = False Then
                .Drawing.ObjectSelect(.Pens.AnyFont)
                .Drawing.ObjectDelete(Font10.hFont)
                colFonts.Remove("Font10")
                .Drawing.ObjectDelete(Font40.hFont)
                colFonts.Remove("Font40")
            End If
            If .DXF Then
                hMeta = .Drawing.CloseFile

                Application.Current.MainWindow.Cursor = Input.Cursors.Arrow
            Else
                If sMetaFileName <> Nothing Then
                    hMeta = .Drawing.CloseFile
                Else
                    hMeta = hdcMeta
                End If

                If .WeightsFile >= 0 Then
                    FileClose(.WeightsFile)
                    .WeightsFile = -1
                End If

                Application.Current.MainWindow.Cursor = Input.Cursors.Arrow
                If .DrawingFlags.Mechanical Then
                    Dim Width As Single
                    Dim Height As Single
                    Width = sRight - sLeft
                    Height = stTop - sBottom
                    For Each Envelope In colEnv.Values
                        key = Envelope.Key
                        Select Case key
                            Case "INLET_CHANNEL_TOP_NOZZLE", "INLET_CHANNEL_BOTTOM_NOZZLE", "SHELL_INLET_NOZZLE", "SHELL_OUTLET_NOZZLE", "OUTLET_CHANNEL_TOP_NOZZLE", "OUTLET_CHANNEL_BOTTOM_NOZZLE", "SADDLE_SUPPORT_STANDOUT"
                                Envelope.Left = Width * Envelope.SavedLeft + sLeft
                                Envelope.Right = Width * Envelope.SavedRight + sLeft
                                Envelope.Top = Height * Envelope.SavedTop + sBottom
                                Envelope.Bottom = Height * Envelope.SavedBottom + sBottom
                        End Select
                    Next
                End If
                If sMetaFileName <> Nothing Then
                    .Drawing.DeleteFile(hMeta)
                    hMeta = 0
                End If
            End If

            DrawShellAssembly = hMeta
        End With
    End Function


    ''' <summary>
    ''' Dimensions the shell drawing: the overall length, the segments at both ends, a chain of
    ''' nozzle positions measured in increasing x order, the strake length, and, for horizontal
    ''' units, a chain of support positions below the shell. fScale is the caller's RatioXY.
    ''' </summary>
    Private Function AddShellAssemblyDimensions(ByRef Shell As SPCylinder, ByRef StatHead As SPCylinder, ByRef NozzleHeight As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef colShellNozzles As List(Of SPNozzle), ByRef colSupports As List(Of SPSupport), ByRef Exch As SPExchanger, ByRef fScale As Single, ByRef FontSize As Short) As Integer
        'Add dimensions to the drawing
        Dim ref As Single
        Dim Text As Single
        Dim PenR As Integer
        Dim ANewPen As Integer
        Dim HalfNozHt As Single
        Dim StSpace As Single
        Dim VertDim As Single
        Dim sTempAngle As Single
        Dim CLeft As Single
        Dim z2 As Single
        Dim OldTemp As Single
        Dim x2 As Single
        Dim TempLeft As Single
        Dim SupportLeft As Single
        Dim PlaceHolder As Single

        Dim Nozzle As SPNozzle
        Dim Diff As Single
        Dim z3 As Single
        Dim Nozzle1 As SPNozzle
        Dim RearDim As Single
        Dim RearHeadLeft As Boolean
        Dim ShellinLeft As Boolean
        Dim A As Single
        Dim CPlace As Single
        Dim Support As SPSupport
        Dim Supports As SPSupport

        With DrawSubroutines.Details
            If .DXF = False Then
                PenR = .Drawing.PenCreate(3, 1, 0)
                ANewPen = .Pens.NewPen
            Else
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                PenR = 3
                ANewPen = 0
            End If

            ' The two flags tell AnnotateWithTwoArrows which side the inlet and rear segments lie
            ' on, and so flip with the drawing direction.
            If .DrawingFlags.DrawInletOnLeft Then
                ShellinLeft = True
                RearHeadLeft = False
            Else
                ShellinLeft = False
                RearHeadLeft = True
            End If
            ' VertDim is the nozzle top above the axis. Diff is where the strake extension lines
            ' start, raised by half the shell/head diameter difference for K shells without a
            ' floating head.
            VertDim = Shell.Thickness + 0.5 * Shell.Diameter + NozzleHeight
            If Exch.ShellType = "K" And Not Exch.FloatingHead Then
                Diff = Shell.Thickness + 0.5 * Shell.Diameter + 2 * .Scale10 + (Shell.Diameter - StatHead.Diameter) * 0.5
            Else
                Diff = Shell.Thickness + 0.5 * Shell.Diameter + 2 * .Scale10
            End If
            ' Three rows are set above the nozzle tops: the overall dimension at 30, the nozzle
            ' chain at 23 and the strake row at 16 Scale10 units.
            StSpace = VertDim + (30 * .Scale10)
            A = VertDim + (23 * .Scale10)
            HalfNozHt = VertDim + (16 * .Scale10)
            ' For K shells with floating heads, the left extension line starts lower by half the
            ' shell/head diameter difference.
            If Exch.ShellType = "K" And Exch.FloatingHead Then
                ref = Dim1(39) - (Shell.Diameter - StatHead.Diameter) * 0.5
                Text = Dim2(39)
            Else
                ref = Dim1(39)
                Text = Dim2(39)
            End If
            ' Scale10 is doubled for the whole function and halved again after the supports.
            .Scale10 = 2 * .Scale10
            Utils.DrawLine(Dim1(31), ref + .Scale10, Dim1(31), StSpace + .Scale10)
            Utils.DrawLine(Dim2(31), Text + .Scale10, Dim2(31), StSpace + .Scale10)
            ' The overall dimension is drawn and labelled with the measured distance Dim2(31) -
            ' Dim1(31).
            Annotate(Dim1(31), Dim2(31), StSpace, Math.Abs(Dim2(31) - Dim1(31)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, PlaceHolder, colEnv)
            'Mark dimesnion to this UNIT
            If (Math.Abs(Dim1(32) - Dim2(32))) > 0 Then
                'Draw horiz line to tubesheet so as to create an outline box
                AnnotateWithTwoArrows(Dim1(32), Dim2(32), HalfNozHt, HalfNozHt, Math.Abs(Dim1(32) - Dim2(32)), "", "", .DrawingFlags.DrawInletOnLeft, True, ShellinLeft, False, fScale, PlaceHolder)
                'Draw horizontal line
                Utils.DrawLine(Dim2(32), ref + .Scale10, Dim2(32), HalfNozHt + .Scale10)
            End If

            'Mark dimension to front head
            If (Math.Abs(Dim1(33) - Dim2(33)) > 0) Then
                ' Marks the segment from Dim1(33) to Dim2(33) on the strake row, with an extension
                ' line from the outer start down to it.
                AnnotateWithTwoArrows(Dim1(33), Dim2(33), HalfNozHt, HalfNozHt, Math.Abs(Dim1(33) - Dim2(33)), "", "", .DrawingFlags.DrawInletOnLeft, True, RearHeadLeft, False, fScale, 0)
                'Draw horizontal line
                Utils.DrawLine(Dim2(33), ref + .Scale10, Dim2(33), HalfNozHt + .Scale10)
            End If
            ' The strake ends get extension lines from just outside the shell up to the strake
            ' row.
            Utils.DrawLine(Dim1(34), Diff, Dim1(34), HalfNozHt + .Scale10)
            Utils.DrawLine(Dim2(34), Diff, Dim2(34), HalfNozHt + .Scale10)
            ' OldTemp tracks the x where the next gap line on the strake row may start; it begins
            ' at the strake start.
            OldTemp = Dim1(34)
            sTempAngle = 0
            z2 = 0
            CPlace = 0
            x2 = 0
            z3 = 0
            'Place dimensions to nozzles on SHELL
            If Exch.ShellType = "K" Then
                ' Nozzles not welded to a cone are measured from the strake start for K shells and
                ' from the end of segment 32 otherwise.
                TempLeft = Dim1(34)
            Else
                TempLeft = Dim2(32)
            End If
            ' Each pass picks the nozzle with the smallest absolute position strictly greater than
            ' the last one, so nozzles are dimensioned left to right. Nozzles sharing a position
            ' produce one dimension, and the loop ends once no nozzle lies further on.
            Do
                Nozzle1 = Nothing

                'get closest nozzle
                RearDim = 100000
                ' Cone-welded nozzles are measured from Dim1(42) when WeldsTo contains "Shell
                ' Outlet" and from Dim1(41) otherwise. RearDim starts at 100000, so a nozzle more
                ' than that beyond the last position is never chosen.
                For Each Nozzle In colShellNozzles
                    If Nozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                        If (InStr(Nozzle.WeldsTo, CStr("Shell Outlet")) <> 0) Then
                            If Nozzle.Location + Dim1(42) > sTempAngle And (Math.Abs(Nozzle.Location + Dim1(42) - sTempAngle) < RearDim) Then

                                RearDim = (Math.Abs(Nozzle.Location + Dim1(42) - sTempAngle))

                                Nozzle1 = Nozzle
                            End If
                        Else
                            If Nozzle.Location + Dim1(41) > sTempAngle And (Math.Abs(Nozzle.Location + Dim1(41) - sTempAngle) < RearDim) Then

                                RearDim = (Math.Abs(Nozzle.Location + Dim1(41) - sTempAngle))
                                Nozzle1 = Nozzle

                            End If

                        End If
                    Else
                        If Nozzle.Location + TempLeft > sTempAngle And (Math.Abs(Nozzle.Location + TempLeft - sTempAngle) < RearDim) Then
                            RearDim = (Math.Abs(Nozzle.Location + TempLeft - sTempAngle))
                            Nozzle1 = Nozzle
                        End If
                    End If
                Next Nozzle
                ' The base position is worked out again for the chosen nozzle, because the loop
                ' variable no longer refers to it.
                If Not Nozzle1 Is Nothing Then
                    If Nozzle1.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                        If (InStr(Nozzle1.WeldsTo, CStr("Shell Outlet")) <> 0) Then
                            CLeft = Dim1(42)

                        Else
                            CLeft = Dim1(41)
                        End If
                    Else
                        CLeft = TempLeft
                    End If
                    .Drawing.ObjectSelect(PenR)
                    ' Nozzles with angles strictly between 90 and 270 degrees get an extension
                    ' line from below the shell; the rest start at a quarter of the diameter above
                    ' the axis.
                    If (Nozzle1.Angle > 90) And (Nozzle1.Angle < 270) Then
                        Utils.DrawLine(CLeft + Nozzle1.Location, -VertDim - .Scale10, CLeft + Nozzle1.Location, A + .Scale10)
                    Else
                        Utils.DrawLine(CLeft + Nozzle1.Location, 0.25 * Shell.Diameter, CLeft + Nozzle1.Location, A + .Scale10)
                    End If
                    .Drawing.ObjectSelect(ANewPen)
                    ' Each dimension runs from the previous position, 0 for the first nozzle, to
                    ' this nozzle, so the chain reads as successive spacings.
                    Annotate(sTempAngle, CLeft + Nozzle1.Location, A, Math.Abs(CLeft + Nozzle1.Location - sTempAngle), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, PlaceHolder, colEnv)

                    sTempAngle = CLeft + Nozzle1.Location
                    'mark space between nozzles
                    If OldTemp >= Dim1(34) And sTempAngle - .Scale10 >= Dim1(34) Then
                        ' When the gap from OldTemp to just short of this nozzle lies within the
                        ' strake, a line is drawn on the strake row, leaving a break of Scale10
                        ' around each nozzle.
                        If OldTemp <= Dim2(34) And sTempAngle - .Scale10 <= Dim2(34) Then
                            Utils.DrawLine(OldTemp, HalfNozHt, sTempAngle - .Scale10, HalfNozHt)

                        Else
                            ' Gaps crossing the right strake end record up to one range in x2 and
                            ' z3; values below 0.001 count as not yet set.
                            If x2 < 0.001 Then 'may need to start new range.

                                If Dim2(34) >= OldTemp Then
                                    x2 = OldTemp
                                Else
                                    x2 = sTempAngle - .Scale10
                                End If
                            ElseIf z3 < 0.001 Then
                                If Dim2(34) >= OldTemp Then
                                    z3 = OldTemp
                                Else
                                    z3 = sTempAngle - .Scale10
                                End If
                            End If
                        End If
                    Else
                        ' Gaps crossing the left strake end record up to one range in z2 and
                        ' CPlace, the pair later drawn as a single line.
                        If z2 < 0.001 Then
                            If OldTemp >= Dim1(34) Then
                                z2 = OldTemp
                            Else
                                z2 = sTempAngle - .Scale10
                            End If
                        ElseIf CPlace < 0.001 Then
                            If OldTemp >= Dim1(34) Then
                                CPlace = OldTemp
                            Else
                                CPlace = sTempAngle - .Scale10
                            End If
                        End If

                    End If

                    ' The next gap begins Scale10 past this nozzle.
                    OldTemp = sTempAngle + .Scale10
                End If
            Loop Until Nozzle1 Is Nothing

            'do lines allong top
            If z2 > 0.01 And CPlace > 0.01 Then
                ' A recorded left range is drawn only when both ends were set.
                Utils.DrawLine(z2, HalfNozHt, CPlace, HalfNozHt)

            End If
            ' A right range with no recorded end runs to the strake end Dim2(34).
            If x2 > 0.01 And z3 > 0.01 Then
                Utils.DrawLine(x2, HalfNozHt, z3, HalfNozHt)
            ElseIf x2 > 0.01 And z3 < 0.001 Then
                Utils.DrawLine(x2, HalfNozHt, Dim2(34), HalfNozHt)
            End If
            'draw from last position to end of head
            If OldTemp < Dim2(34) Then
                ' Closes the strake row from the last nozzle to the strake end when the last break
                ' stops short of it.
                Utils.DrawLine(OldTemp, HalfNozHt, Dim2(34), HalfNozHt)

            End If

            ' The strake length is written at the row's midpoint, with arrowheads at both ends
            ' drawn separately.
            DrawSubroutines.WriteAValue(Math.Abs(Dim2(34) - Dim1(34)), " Strake", (Dim1(34) + Dim2(34)) / 2, HalfNozHt, False, False, 6, 8, 0, fScale, PlaceHolder, "", 0)
            DrawArrowHead(Dim1(34), HalfNozHt, .Scale10, True)
            DrawArrowHead(Dim2(34), HalfNozHt, .Scale10, False)

            'Annotate position of lugs
            If .Exchanger.Horizontal Then
                ' The lug chain below the axis starts from the negative of ref, which for K shells
                ' with floating heads is raised by half the shell/head diameter difference.
                If Exch.ShellType = "K" And Exch.FloatingHead Then
                    ref = Dim1(39) + (Shell.Diameter - StatHead.Diameter) * 0.5
                End If
                'Place vertical dimension line
                Utils.DrawLine(Dim1(31), -ref - .Scale10, Dim1(31), -HalfNozHt - .Scale10)
                ' Supports are chained left to right from the overall start Dim1(31), picked the
                ' same way as the nozzles.
                sTempAngle = Dim1(31)
                Do
                    Support = Nothing
                    RearDim = 100000
                    For Each Supports In colSupports
                        ' Supports on the shell inlet measure from Dim1(35), those on the inlet
                        ' port from Dim1(40), and all others from the same base as plain nozzles.
                        If Supports.WeldedTo = mEnums.eSupportWeldedTo.sShellInlet Then
                            SupportLeft = Dim1(35)
                        ElseIf Supports.WeldedTo = mEnums.eSupportWeldedTo.sShellInletPort Then
                            SupportLeft = Dim1(40)
                        Else
                            SupportLeft = TempLeft
                        End If
                        If (SupportLeft + Supports.Location > sTempAngle) And (Math.Abs(SupportLeft + Supports.Location - sTempAngle) < RearDim) Then
                            RearDim = Math.Abs(SupportLeft + Supports.Location - sTempAngle)
                            Support = Supports
                        End If
                    Next Supports
                    If Not Support Is Nothing Then
                        .Drawing.ObjectSelect(PenR)
                        ' The base is recomputed for the chosen support before its extension line
                        ' is drawn from three-quarters of a diameter below the axis.
                        If Support.WeldedTo = mEnums.eSupportWeldedTo.sShellInlet Then
                            SupportLeft = Dim1(35)
                        ElseIf Support.WeldedTo = mEnums.eSupportWeldedTo.sShellInletPort Then
                            SupportLeft = Dim1(40)
                        Else
                            SupportLeft = TempLeft
                        End If
                        Utils.DrawLine(SupportLeft + Support.Location, -0.75 * Shell.Diameter, SupportLeft + Support.Location, -HalfNozHt - .Scale10)
                        .Drawing.ObjectSelect(ANewPen)
                        Annotate(sTempAngle, SupportLeft + Support.Location, -HalfNozHt, Math.Abs(SupportLeft + Support.Location - sTempAngle), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, PlaceHolder, colEnv)

                        sTempAngle = SupportLeft + Support.Location
                    End If
                Loop Until Support Is Nothing
            End If
            ' Restores the caller's Scale10 before the pen is released.
            .Scale10 = .Scale10 / 2

            'Delete pen
            If Not .DXF Then
                .Drawing.ObjectDelete(PenR)
            End If
        End With
    End Function

    ''' <summary>
    ''' Inlet counterpart of AddOutletAssemblyDimensions, reading the same Dim1/Dim2 layout. It sums
    ''' segment values into TempLeft for the overall dimension, and places the vertical diameter
    ''' dimension right of the head, limited by XMax, the right border edge.
    ''' </summary>
    Private Function AddInletAssemblyDimensions(ByRef Exch As SPExchanger, ByRef InletCoverPlate As SPPlate, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef StatHead As SPCylinder, ByRef NozzleHeight As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef colStatHeadNozzles As List(Of SPNozzle), ByRef XMax As Single, ByRef SavedFont As Integer, ByRef FontSize As Short, ByRef VTypeInlet As SPVTypeHead, ByRef AxialNozzle As Boolean) As Integer
        'Add dimensions to the drawing
        Dim StHead As Single
        Dim A As Single
        Dim StSpace As Single
        Dim ref As Single
        Dim Text As Single
        Dim HalfNozHt As Single
        Dim VertDim As Single
        Dim MemHead As Single
        Dim PenR As Integer
        Dim ANewPen As Integer
        Dim C As Single
        Dim TextRot As Integer
        Dim DimOffset As Single
        Dim scale As Single
        Dim TempLeft As Single
        Dim PlaceHolder As Single
        Dim ShellinLeft As Boolean
        Dim RearHeadLeft As Boolean

        With DrawSubroutines.Details
            If .DXF = False Then
                PenR = .Drawing.PenCreate(3, 1, 0)
                ANewPen = .Pens.NewPen
            Else
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                PenR = 3
                ANewPen = 0
            End If
            ShellinLeft = True
            RearHeadLeft = False
            TempLeft = 0
            ' HalfNozHt is the nozzle top above the axis and StHead the outer head radius; MemHead
            ' drops to the small-cylinder outer radius for V-type fronts.
            HalfNozHt = StatHead.Thickness + 0.5 * StatHead.Diameter + NozzleHeight
            StHead = StatHead.Thickness + 0.5 * StatHead.Diameter

            If Exch.FrontType = "V" Then
                MemHead = 0.5 * VTypeInlet.SmallCylinder.Diameter + VTypeInlet.SmallCylinder.Thickness
            Else
                MemHead = StHead

            End If
            StSpace = HalfNozHt + (39 * .Scale10)
            A = HalfNozHt + (32 * .Scale10)
            VertDim = HalfNozHt + (25 * .Scale10)
            ' The effective rows above the nozzles are 30, 23 and 16 Scale10 units; Scale10 is
            ' then raised to four times its incoming value until the end.
            StSpace = HalfNozHt + (30 * .Scale10)
            A = HalfNozHt + (23 * .Scale10)
            VertDim = HalfNozHt + (16 * .Scale10)
            .Scale10 = 2 * .Scale10
            DimOffset = .Scale10
            .Scale10 = 2 * .Scale10
            scale = 1
            ref = Dim1(39)
            Text = Dim2(39)
            ' Near-zero start heights are replaced by 4 DimOffsets so the outer extension lines
            ' start clear of the axis.
            If ref < 0.0001 Then ref = 4 * DimOffset
            If Text < 0.0001 Then Text = 4 * DimOffset
            Utils.DrawLine(Dim1(31), ref + DimOffset, Dim1(31), StSpace + DimOffset)
            Utils.DrawLine(Dim2(31), Text + DimOffset, Dim2(31), StSpace + DimOffset)

            ' Segment 32 is the nozzle or axial standout part. V fronts first add the distance
            ' from Dim1(31) to Dim1(32) as a two-arrow dimension.
            If Math.Abs(Dim2(32) - Dim1(32)) > 0.0001 Then
                If (Exch.FrontType = "V") Then
                    Utils.DrawLine(Dim1(32), MemHead + DimOffset, Dim1(32), VertDim + DimOffset)
                    AnnotateWithTwoArrows(Dim1(31), 0, VertDim, VertDim, Math.Abs(Dim1(31) - Dim1(32)), "", "", .DrawingFlags.DrawInletOnLeft, True, ShellinLeft, True, scale, PlaceHolder)
                    TempLeft = TempLeft + PlaceHolder
                End If
                ' Both branches hand the head and first nozzle to Annotate; only the axial case
                ' adds its key, so colStatHeadNozzles must hold at least one nozzle here.
                If AxialNozzle Then
                    Annotate(Dim1(32), Dim2(32), VertDim, Math.Abs(Dim2(32) - Dim1(32)), "", "Axial_nozzle_standout", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv, Nothing, StatHead, colStatHeadNozzles(0))
                Else
                    Annotate(Dim1(32), Dim2(32), VertDim, Math.Abs(Dim2(32) - Dim1(32)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv, Nothing, StatHead, colStatHeadNozzles(0))
                End If
                TempLeft = TempLeft + PlaceHolder

            Else
                ' With no segment 32, the distance from Dim1(31) to Dim1(33) is marked from zero
                ' instead.
                AnnotateWithTwoArrows(Dim1(31), 0, VertDim, VertDim, Math.Abs(Dim1(31) - Dim1(33)), "", "", .DrawingFlags.DrawInletOnLeft, True, ShellinLeft, True, scale, PlaceHolder)
                TempLeft = TempLeft + PlaceHolder

            End If

            'Mark dimension to this UNIT
            If Math.Abs(Dim2(33) - Dim1(33)) > 0.0001 Then
                ' Segment 33 gets an extension line starting at MemHead.
                Utils.DrawLine(Dim1(33), MemHead + DimOffset, Dim1(33), VertDim + DimOffset)
                Annotate(Dim1(33), Dim2(33), VertDim, Math.Abs(Dim2(33) - Dim1(33)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)
                TempLeft = TempLeft + PlaceHolder
            End If

            'Mark dimesnion to reducer
            If Math.Abs(Dim2(34) - Dim1(34)) > 0.0001 Then
                ' For non-V fronts the nozzle extension line uses PenR, starting below the axis
                ' when the first nozzle points at 180 degrees and at a quarter of the diameter
                ' otherwise.
                If (Exch.FrontType <> "V") Then
                    .Drawing.ObjectSelect(PenR)
                    If Math.Abs(colStatHeadNozzles(0).Angle - 180) < 0.0001 Then
                        Utils.DrawLine(Dim1(34), -VertDim - DimOffset, Dim1(34), A + DimOffset)
                    Else
                        Utils.DrawLine(Dim1(34), 0.25 * StatHead.Diameter, Dim1(34), A + 0.5 * DimOffset)
                    End If
                    .Drawing.ObjectSelect(ANewPen)
                Else
                    Utils.DrawLine(Dim1(34), StHead + DimOffset, Dim1(34), VertDim + DimOffset)
                End If
                Annotate(Dim1(34), Dim2(34), VertDim, Math.Abs(Dim2(34) - Dim1(34)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)
                TempLeft = TempLeft + PlaceHolder
            End If
            ' The extension line at the end of segment 34 always starts at the outer start height
            ' Text.
            Utils.DrawLine(Dim2(34), Text + DimOffset, Dim2(34), VertDim + DimOffset)

            ' Segment 35 goes on the nozzle row and is not added to the total.
            If Exch.FrontType <> "V" And Math.Abs(Dim2(35) - Dim1(35)) > 0.0001 Then
                Annotate(Dim1(35), Dim2(35), A, Math.Abs(Dim2(35) - Dim1(35)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)
            End If

            'Mark dimesnion to reducer
            If (Exch.FrontType <> "N") And (Exch.FrontType <> "C") Then

                ' Fronts other than N and C may add segment 36 on the nozzle row, and always add a
                ' two-arrow dimension of Dim2(31) - Dim2(34), which counts toward the total.
                If Math.Abs(Dim2(36) - Dim1(36)) > 0.0001 Then
                    Annotate(Dim1(36), Dim2(36), A, Math.Abs(Dim2(36) - Dim1(36)), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)
                End If

                AnnotateWithTwoArrows(0, Dim2(31), VertDim, VertDim, Math.Abs(Dim2(31) - Dim2(34)), "", "", .DrawingFlags.DrawInletOnLeft, True, RearHeadLeft, True, scale, PlaceHolder)
                TempLeft = TempLeft + PlaceHolder

            End If

            'Delete pen
            If Not .DXF Then
                .Drawing.ObjectDelete(PenR)
            End If

            'mark top of nozzles
            If .DrawingFlags.DrawInletOnLeft Then
                ' Text for the vertical dimension is rotated to match the drawing direction.
                TextRot = CreateAndSelectFontSize(FontSize, 90, Nothing)
            Else
                TextRot = CreateAndSelectFontSize(FontSize, 270, Nothing)
            End If
            'Do not  overwrite hor dims
            If Dim2(31) + 20 * DimOffset > XMax Then
                ' The dimension sits 10 DimOffsets right of the end, unless 20 would pass XMax, in
                ' which case it goes halfway. With Dim2(31) 3000, DimOffset 40 and XMax 3500, 3800
                ' passes, so C is 3250.
                C = (XMax + Dim2(31)) / 2
            Else
                C = Dim2(31) + 10 * DimOffset
            End If
            ' Marks the inside diameter at C and the wall thickness just above it, with reference
            ' lines back to the head at both surfaces.
            VerticalLine(.Exchanger.ShellType, C, -0.5 * StatHead.Diameter, 0.5 * StatHead.Diameter, 0.5 * DimOffset, DimOffset, StatHead.Diameter, -1, 0, False, " I/D", False, "")

            VerticalLineWithTwoArrows(C - DimOffset, C + DimOffset, 0.5 * StatHead.Diameter + StatHead.Thickness, 0.5 * StatHead.Diameter + StatHead.Thickness, StatHead.Thickness, "", "", .DrawingFlags.DrawInletOnLeft, False, True, scale, True, "")

            'Draw horizontal line to head
            Utils.DrawLine(Dim2(31) + DimOffset, 0.5 * StatHead.Diameter, C + DimOffset, 0.5 * StatHead.Diameter)
            Utils.DrawLine(Dim2(31) + DimOffset, -0.5 * StatHead.Diameter, C + DimOffset, -0.5 * StatHead.Diameter)
            Utils.DrawLine(Dim2(31) + DimOffset, 0.5 * StatHead.Diameter + StatHead.Thickness, C + DimOffset, 0.5 * StatHead.Diameter + StatHead.Thickness)
            ' Restores upright text through SavedFont before deleting the rotated font.
            CreateAndSelectFontSize(FontSize, 0, SavedFont)
            If Not .DXF Then
                .Drawing.ObjectDelete(TextRot)
            End If
            ' For English units the summed parts are multiplied by 25.4 before being written as
            ' the overall value.
            If .Units = eUnits.English Then
                TempLeft = TempLeft * 25.4
            End If

            Annotate(Dim1(31), Dim2(31), StSpace, TempLeft, "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, scale, FontSize, PlaceHolder, colEnv)

            ' Undoes the factor of four so the caller's Scale10 is unchanged.
            .Scale10 = .Scale10 / 4
        End With
    End Function


End Module
