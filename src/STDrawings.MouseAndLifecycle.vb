' Handles mouse clicks, painting, start-up and shutdown for the STDrawings control, plus public
' commands that open editors, print, copy, or reset tube and component data. A click is matched
' against the envelopes in colEnv. Depending on m_DisplayType and giMechx, it then opens a
' dimension editor, shows a tube layout popup menu through afMenus, or raises an event to the
' host. UserControl_Initialize sets the defaults, pens, Drawing and Flags that SetupFlags and the
' paint handler later read. The paint handler replays the stored picture ghmf and then sets the
' diagram's coordinate scale. UserControl_Terminate deletes that picture and drops the data
' references.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports BelneLia.EDR.Drawing
Imports BelneLia.EDR.Drawing.ATVDraw
Imports ATVDrawUtils
Imports ATVTubeLayoutDataEditor.TubeLayout
Imports ATVTubeLayoutDataEditor.TubeLayout.ModelObject
Imports TubeLayoutEngine
Imports BelneLia.EDR.Drawing.DrawingBox
Imports System.Windows.Input
Imports System.Windows.Controls.Image
Imports System.Windows
Imports System.Windows.Media
Imports System.IO.Packaging
Imports System.Windows.Markup
Imports System.Resources
Imports DrawingHelper


Partial Public Class STDrawings
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Reads the click point from Diagram.OrigScaleMousePosition, finds the envelope under it and
    ''' acts on it according to the display type. The non-mechanical and mechanical branches repeat
    ''' the same hit test but offer different actions.
    ''' </summary>
    Private Sub MouseClickHandler(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        Dim iButtons As String
        ' OriginalMousePosition is typed Object, so .X and .Y are late-bound and converted to
        ' Single when assigned.
        Dim OriginalMousePosition As Object = Diagram.OrigScaleMousePosition
        Dim mouseX, mouseY As Single
        mouseX = OriginalMousePosition.X : mouseY = OriginalMousePosition.Y
        Dim iSkip As Short

        If Not giMechx And Not iSkip Then

            Dim iInletLeft As Short = giInletLeft

            Dim seleml, fndtmp As Short
            Dim Xx As Single = mouseX
            Dim YY As Single = mouseY
            seleml = 0
            fndtmp = 0
            Dim foundEnv As SPEnvelope

            ' The loop tests every envelope and does not stop at a hit, so with overlapping
            ' envelopes the last match in colEnv.Values order wins. seleml then holds its
            ' zero-based position, while fndtmp counts each envelope. Example: if the click lies
            ' in the first and third of three envelopes, foundEnv is the third and seleml is 2.
            For Each env As SPEnvelope In colEnv.Values
                ' The comparisons are strict. With Left 10, Right 20, Bottom 5 and Top 15, a click
                ' at (12, 8) hits, but one at (20, 8) on the right edge misses. Top is expected to
                ' be greater than Bottom.
                If (Xx < env.Right And Xx > env.Left And YY > env.Bottom And YY < env.Top) Then
                    foundEnv = env
                    seleml = fndtmp
                    fndtmp += 1
                Else
                    fndtmp += 1
                End If
            Next

            ' With no envelope hit, or with editing turned off, the click goes to the host only as
            ' the MouseClick event that every right click raises.
            If (IsNothing(foundEnv) = False) And m_Editable Then
                ' Several display types have empty cases, so a hit in those views does nothing
                ' here.
                Select Case m_DisplayType
                    Case eSPDisplayType.spdtSettingPlanSketch
                    Case eSPDisplayType.spdtSettingPlanSketchAssemblies
                    Case eSPDisplayType.spdtSettingPlanFull
                        Dim index As Short
                        index = Utils.GetMouseIndex(foundEnv.Key)
                        ' A zero index means the envelope key has no editable dimension, so
                        ' the component's own dimensions are shown instead.
                        If index Then
                            ' seleml and index together tell the editor which dimension was
                            ' clicked. It receives the live nozzle and support collections, the
                            ' mechanical handlers and the aMouseChDimen dialog.
                            Mouse_Change_Dimensions(seleml, index, Me, Diagram, FindParent(), Xx, YY, gsDecimalPoint, gsThousandSep, m_DataSource.colStatHeadNozzles, m_DataSource.colShellNozzles, m_DataSource.colRearHeadNozzles, m_DataSource.colSupports, oMechEventHandler, oMechLabelledValue, foundEnv, m_DataSource, aMouseChDimen)
                        Else
                            ' A new fComponentDimensions is created on each click and handed to
                            ' Component_Dimensions, with index being zero on this path.
                            afComponentDimensions = New fComponentDimensions
                            Component_Dimensions(index, Xx, YY, Diagram, FindParent(), foundEnv, afComponentDimensions)
                        End If
                    Case eSPDisplayType.spdtTubeLayout
                        ' Marking the event handled stops it from being passed on through WPF
                        ' routed-event handling.
                        e.Handled = True
                        ' InStr returns a 1-based position or 0, so any identification that
                        ' contains the text selects this branch.
                        If InStr(foundEnv.Identification, "TubeLine") Then
                            ' Arguments saved after the previous menu carry the False flag.
                            ' Raising them first tells the host to clear the old highlight before
                            ' a new one is set.
                            If Not onPopupMenuClosedEventArgs Is Nothing Then
                                RaiseEvent TubeLayoutComponentHighLighted(Me, onPopupMenuClosedEventArgs)
                                onPopupMenuClosedEventArgs = Nothing
                            End If
                            Dim ipx, ipy As Single
                            ' ipx and ipy, after this call, are used below as the centre of the
                            ' red tube marker.
                            TubeLineEditing.FindTubeAtXY(Xx, YY, Me, foundEnv.TubeLine, ipx, ipy)
                            ' Highlight is on only for the Display(0) redraw, so the line is drawn
                            ' highlighted once and later redraws show it normally.
                            Dim imp As _ISPDrawSpecial = foundEnv.TubeLine
                            imp.Highlight = True
                            Display(0)
                            ' The marker is drawn after Display(0) so the redraw does not cover
                            ' it. Its radius is half the tube diameter, so a 25.4 tube gives a
                            ' 12.7 circle.
                            Dim obj = Diagram.Circle(ipx, ipy, m_DataSource.ExchTubes.TubeDiameter * 0.5, DrawingBox.RGB(255, 0, 0))
                            obj.Fill = Brushes.Red
                            imp.Highlight = False
                            Dim index As Short = TubeLineEditing.FindTubeLineIndex(m_DataSource.colTubeLines, foundEnv.TubeLine)
                            ' A zero index raises no highlight event.
                            If index Then RaiseEvent TubeLayoutComponentHighLighted(Me, New TubeLayoutComponentHighLightedEventArgs(TubeLayoutCategory.tlTubeLines, index, True))
                            ' afMenus receives the clicked line, the diagram, its identification
                            ' and the click point before the menu opens.
                            afMenus.UserControl = Me
                            afMenus.CurrentTubeLine = foundEnv.TubeLine
                            afMenus.SetplanPicture = Diagram
                            afMenus.Identification = foundEnv.Identification
                            afMenus.X = Xx
                            afMenus.Y = YY
                            ' The view-data item is offered only when the parent type name is
                            ' exactly SpDisplay.
                            If Me.ParentTypeName() = "SpDisplay" Then
                                afMenus.mnu_ViewTubeLineData.Visibility = System.Windows.Visibility.Visible
                            Else
                                afMenus.mnu_ViewTubeLineData.Visibility = System.Windows.Visibility.Collapsed
                            End If


                            PopupMenu(afMenus.mnu_TubeLines)
                            ' The un-highlight arguments wait here and are raised at the start of
                            ' the next tube line or tie rod click. A zero index leaves nothing
                            ' pending.
                            If index Then onPopupMenuClosedEventArgs = New TubeLayoutComponentHighLightedEventArgs(TubeLayoutCategory.tlTubeLines, index, False) Else onPopupMenuClosedEventArgs = Nothing

                        ElseIf InStr(foundEnv.Identification, "Tierod") Then
                            If Not onPopupMenuClosedEventArgs Is Nothing Then
                                RaiseEvent TubeLayoutComponentHighLighted(Me, onPopupMenuClosedEventArgs)
                                onPopupMenuClosedEventArgs = Nothing
                            End If
                            ' The tie rod is marked at its own position with half its diameter as
                            ' radius. There is no Display(0) redraw first, so the marker is drawn
                            ' on the current picture.
                            Dim obj = Diagram.Circle(foundEnv.TieRod.XPosition, foundEnv.TieRod.YPosition, foundEnv.TieRod.Diameter * 0.5, DrawingBox.RGB(255, 0, 0))
                            obj.Fill = Brushes.Red
                            Dim index As Short = TieRodEditing.FindTierodIndex(m_DataSource.colTierods, foundEnv.TieRod)
                            If index Then RaiseEvent TubeLayoutComponentHighLighted(Me, New TubeLayoutComponentHighLightedEventArgs(TubeLayoutCategory.tlTierods, index, True))
                            afMenus.UserControl = Me
                            afMenus.CurrentTieRod = foundEnv.TieRod
                            afMenus.SetplanPicture = Diagram

                            ' SetplanParent is assigned only for an SpDisplay parent; otherwise
                            ' afMenus keeps whatever value it already held.
                            If Me.ParentTypeName() = "SpDisplay" Then
                                afMenus.SetplanParent = FindParent()
                            End If

                            afMenus.Identification = foundEnv.Identification
                            afMenus.X = Xx
                            afMenus.Y = YY

                            If Me.ParentTypeName() = "SpDisplay" Then
                                afMenus.mnu_ViewTieRodData.Visibility = System.Windows.Visibility.Visible
                            Else
                                afMenus.mnu_ViewTieRodData.Visibility = System.Windows.Visibility.Collapsed
                            End If

                            PopupMenu(afMenus.mnu_TieRods)
                            ' As for tube lines, un-highlight arguments in the tie rod category
                            ' wait for the next click.
                            If index Then onPopupMenuClosedEventArgs = New TubeLayoutComponentHighLightedEventArgs(TubeLayoutCategory.tlTierods, index, False) Else onPopupMenuClosedEventArgs = Nothing

                        ElseIf InStr(foundEnv.Identification, "ImpingementRodLine") Then
                            Dim ipx, ipy As Single
                            TubeLineEditing.FindTubeAtXY(Xx, YY, Me, foundEnv.TubeLine, ipx, ipy)
                            afMenus.NozNum = foundEnv.NozzleNumber
                            Dim imp As _ISPDrawSpecial = foundEnv.TubeLine
                            imp.Highlight = True
                            Display(0)
                            imp.Highlight = False
                            afMenus.UserControl = Me
                            afMenus.CurrentTubeLine = foundEnv.TubeLine
                            afMenus.SetplanPicture = Diagram
                            afMenus.Identification = foundEnv.Identification
                            afMenus.X = Xx
                            afMenus.Y = YY
                            PopupMenu(afMenus.mnu_ImpRodLine)
                        Else


                        End If
                    Case eSPDisplayType.spdtTubeLayoutOutput

                    Case eSPDisplayType.spdtInletAssembly


                    Case eSPDisplayType.spdtShellAssembly


                    Case eSPDisplayType.spdtOutletAssembly


                    Case eSPDisplayType.spdtBaffleLayout


                    Case eSPDisplayType.spdtThermosyphon
                        ' An identification containing "Thermosyphon Exchanger" raises a click
                        ' event with no arguments. Any other envelope asks the host to show the
                        ' input form named by its identification.
                        If InStr(foundEnv.Identification, "Thermosyphon Exchanger") Then
                            RaiseEvent ThermosyphonExchangerClick(Me, Nothing)
                        Else
                            RaiseEvent ShowComponentInputForm(Me, New ShowComponentInputFormEventArgs(foundEnv.Identification))
                        End If

                End Select
            End If

        End If

        ' In mechanical drawings, the assembly views also open the dimension editor, and tube
        ' layout clicks go to the host only as the MouseClick event of every right click.
        If giMechx And Not iSkip Then
            ' mechanical drawing
            Dim iInletLeft As Short = giInletLeft

            ' Re-reads the same position, so this branch hit-tests in the same coordinates as the
            ' non-mechanical one.
            mouseX = OriginalMousePosition.X : mouseY = OriginalMousePosition.Y
            Dim seleml, fndtmp As Short
            seleml = 0
            fndtmp = 0
            Dim foundEnv As SPEnvelope

            ' This is the same last-match hit test as above, with seleml again being the
            ' zero-based position of the winning envelope.
            For Each env As SPEnvelope In colEnv.Values

                If (mouseX < env.Right And mouseX > env.Left And mouseY > env.Bottom And mouseY < env.Top) Then
                    foundEnv = env
                    seleml = fndtmp
                    fndtmp += 1
                Else
                    fndtmp += 1
                End If
            Next
            If (IsNothing(foundEnv) = False) And m_Editable Then
                Select Case m_DisplayType
                    Case eSPDisplayType.spdtSettingPlanSketch


                    Case eSPDisplayType.spdtSettingPlanSketchAssemblies

                    ' Here the inlet, shell and outlet assembly views also allow dimension
                    ' editing, using the same index rule as the full setting plan.
                    Case eSPDisplayType.spdtSettingPlanFull, eSPDisplayType.spdtInletAssembly, _
                        eSPDisplayType.spdtShellAssembly, eSPDisplayType.spdtOutletAssembly
                        Dim index As Short
                        index = Utils.GetMouseIndex(foundEnv.Key)
                        If index Then
                            Mouse_Change_Dimensions(seleml, index, Me, Diagram, FindParent(), mouseX, mouseY, gsDecimalPoint, gsThousandSep, m_DataSource.colStatHeadNozzles, m_DataSource.colShellNozzles, m_DataSource.colRearHeadNozzles, m_DataSource.colSupports, oMechEventHandler, oMechLabelledValue, foundEnv, m_DataSource, aMouseChDimen)
                        Else
                            afComponentDimensions = New fComponentDimensions
                            Component_Dimensions(index, mouseX, mouseY, Diagram, FindParent(), foundEnv, afComponentDimensions)
                        End If

                    Case eSPDisplayType.spdtTubeLayout

                    Case eSPDisplayType.spdtTubeLayoutOutput


                    Case eSPDisplayType.spdtBaffleLayout
                    Case eSPDisplayType.spdtThermosyphon

                End Select
            End If
        End If
    End Sub



    ''' <summary>
    ''' Sets the control's defaults in order. Drawing is created before SetupFlags runs because
    ''' SetupFlags writes Drawing.DXF, and Flags is created before SetupFlags fills it.
    ''' </summary>
    Private Sub UserControl_Initialize()
        ' These don't need to be visible, but need to be loaded, they're modal otherwise
        aChangeDimen.Close()
        aErrorMessages.Close()
        afComponentDimensions.Close()
        afEndLengths.Close()
        aMouseChDimen.Close()

        Zoomed = False
        ReDraw = False
        iBox = 0
        m_InhibitDrawing = False
        m_InhibitMessages = False
        m_Editable = True
        m_DrawFractionsForBritishUnits = True

        m_DisplayType = eSPDisplayType.spdtSettingPlanFull
        m_OldDisplayType = eSPDisplayType.spdtSettingPlanFull
        m_TubeLayoutDataChanged = False
        OldAspectRatio = 0
        giDrawBaffles = True
        giInletLeft = True
        giCompleteExchanger = True
        giExchangerOnly = False
        giEndViewsOnly = False
        giDrawBorder = True
        giDrawNozzleShellIntersection = True
        m_DrawVertical = True
        giTubeDimension = True
        giDrawFloatingHead = True
        giInternals = True
        giChangeAllNozzleStandouts = True
        ' Only one of the three tube marker styles is on at start: circles.
        m_DrawTubesAsCircles = True
        m_DrawTubesAsCrosses = False
        m_DrawTubesAsCirclesAndCrosses = False
        m_DrawTubeLayoutDimensions = True
        m_DisplayTubeLayoutTitles = True
        m_DisplayTubeDetails = False
        m_DrawDimensions = True
        m_NozzleDesignations = True
        m_DrawFilled = False
        m_DisplayGeometryTable = True
        m_DisplayDesignSpecBlock = True

        giMechx = False
        giDXF = False
        giShowOptions = False
        giVisible = False
        giSketchMode = False
        gsTempDir = ""
        giDiagnostics = True

        giFatalErrorsInThermal = False

        ' The same as Setup_DXF_Layers
        Dim iCount As Short
        ' Each of the 20 DXF layers maps to its own number, from layer 1 as 1 up to layer 20 as
        ' 20.
        For iCount = 1 To 20
            Me.m_DXFLayer(iCount) = iCount
        Next iCount

        Drawing = New EDRDraw
        Drawing.Draw = Diagram
        With Drawing
            .DXF = 0
            ' Set up the pens to be used by the program
            Pens = New SPPenDetails
            ' Stock object numbers are passed to StockObjectSelect as they stand. ThickPen is
            ' given the same value as NewPen rather than a pen of its own.
            Pens.BlackBrush = .StockObjectSelect(4)
            Pens.WhiteBrush = .StockObjectSelect(0)
            Pens.NewPen = .StockObjectSelect(7)
            Pens.WhitePen = .StockObjectSelect(6)
            Pens.ThickPen = Pens.NewPen
            Pens.AnyFont = .StockObjectSelect(13) 'System Font
            Pens.RedBrush = .BrushCreate(DrawingBox.RGB(255, 0, 0))
            Pens.RedPen = .PenCreate(0, 1, RGB(255, 0, 0))
            Pens.NullBrush = .StockObjectSelect(5)
            Pens.GreyBrush = .BrushCreate(System.Windows.Media.Colors.Gray)
            Pens.GreyPen = .PenCreate(0, 1, RGB(192, 192, 192)) 'GRAY
        End With

        ' Set up the drawing flags
        Flags = New SPDrawingFlags
        ' -1 is also the optional default for the diagnostic file argument.
        Call SetupFlags(-1)

        ' the exchanger's run details
        ExchRun = New SPRunDetails

        ' the exchanger's error messages
        ExchErrors = New SPErrorMessage
        ExchErrors.NumberOfErrors = 0
        ExchErrors.NumberOfMessages = 0
        ExchErrors.ErrorsShown = False

        vbSetInstance = 0
        m_LoadLibraryPath = ""


        'Set the Current Thousands separator and decimal separator
        gsDecimalPoint = CultureInfo.CurrentUICulture.NumberFormat.NumberDecimalSeparator
        gsThousandSep = CultureInfo.CurrentUICulture.NumberFormat.NumberGroupSeparator
        ' Set the conversion factors for the SI system units
        Call Setup_Units()

        Diagram.Background = System.Windows.Media.Brushes.White

    End Sub


    ''' <summary>
    ''' Replays ghmf only when a picture is held and drawing is not inhibited, then sets the diagram
    ''' scale that matches the played picture.
    ''' </summary>
    Private Sub STDrawings_Paint(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)


        If ghmf Then

            If Not m_InhibitDrawing Then
                If Zoomed Then
                    ' A zoomed paint restores lPos and tPos from the saved values and plays the
                    ' picture enlarged by fScale relative to the client size. It then applies the
                    ' zoom rectangle. For example, fScale 2 on a 400 by 300 client plays the
                    ' picture at 800 by 600.
                    Diagram.ScaleMode = 5
                    lPos = SavedlPos
                    tPos = SavedtPos
                    Drawing.PlayRectangularPicture(Diagram, ghmf, fScale * Diagram.ClientRectangle.Width, fScale * Diagram.ClientRectangle.Height, lPos, tPos)

                    Diagram.Scale(ZoomedLeft, ZoomedTop, ZoomedRight, ZoomedBottom)

                Else '  Not Zoomed
                    Drawing.PlayRectangularPicture(Diagram, ghmf)

                    ' The scale is set only when either extent exceeds 0.0001, so a zero-size
                    ' extent never becomes the diagram scale.
                    If Math.Abs(gsXSize) > 0.0001 Or Math.Abs(gsYSize) > 0.0001 Then
                        If giInletLeft Then
                            Diagram.Scale(gsLeft, gsTop, gsLeft + gsXSize, gsTop - gsYSize)
                        Else  '  Show inlet on right
                            ' A right edge of gsLeft - gsXSize mirrors x: with gsLeft 0 and
                            ' gsXSize 100, x runs from 0 to -100 instead of 0 to 100. The bottom
                            ' is gsTop - gsYSize in both cases, so y values grow upward, matching
                            ' the Top above Bottom rule of the hit test.
                            Diagram.Scale(gsLeft, gsTop, gsLeft - gsXSize, gsTop - gsYSize)
                        End If
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Deletes the held picture only when gsMetaFileName is empty and ghmf is set. It then clears
    ''' the control's references to the mechanical handlers and data sources and tidies colFonts.
    ''' </summary>
    Private Sub UserControl_Terminate()

        If gsMetaFileName = "" And ghmf Then
            Drawing.DeleteFile(ghmf)
        End If

        oMechEventHandler = Nothing
        oMechLabelledValue = Nothing
        aMouseChDimen.MechLabelledValue = Nothing
        m_DataSource = Nothing
        m_TLDataSource = Nothing
        m_TubeLayoutDataSource = Nothing
        m_DBSys2Exchanger = Nothing

        Call aErrorMessages.Close()

        Utils.TidyFonts(colFonts)

    End Sub
    ''' <summary>
    ''' Runs on the WPF Unloaded event and closes the same five dialogs that UserControl_Initialize
    ''' closes.
    ''' </summary>
    Public Sub Unload() Handles Me.Unloaded

        ' These don't need to be visible, but need to be loaded, they're modal otherwise
        aChangeDimen.Close()
        aErrorMessages.Close()
        afComponentDimensions.Close()
        afEndLengths.Close()
        aMouseChDimen.Close()


    End Sub

    ''' <summary>
    ''' Copies the control's option fields into Flags for the drawing functions, so later changes to
    ''' those fields reach Flags only when this runs again. The return value is never assigned and
    ''' stays 0.
    ''' </summary>
    Private Function SetupFlags(Optional ByRef iDiagnosticFile As Short = -1) As Integer

        ' Set-up the flags for the drawing functions
        Flags.Visible = giVisible
        Flags.DimensionToTubeSheet = giTubeDimension
        Flags.DrawInternals = giInternals
        Flags.DrawCompleteExchanger = giCompleteExchanger
        Flags.DrawBorder = giDrawBorder
        Flags.DrawNozzleShellIntersections = giDrawNozzleShellIntersection
        Flags.DrawExchangerOnly = giExchangerOnly
        Flags.DrawEndViewsOnly = giEndViewsOnly
        Flags.ChangeAllNozzleStandouts = giChangeAllNozzleStandouts
        ' DXF output always draws the inlet on the left, whatever giInletLeft holds.
        If giDXF Then
            Flags.DrawInletOnLeft = True
        Else
            Flags.DrawInletOnLeft = giInletLeft
        End If
        ' The drawing API takes the control's DXF flag (-1 or 0) for every drawing, component drawings included.
        Drawing.DXF = giDXF
        Flags.Mechanical = giMechx
        ' The value -1 reaches here when no diagnostic file is given.
        Flags.DiagnosticFile = iDiagnosticFile
        Flags.TascTemaSheet = giTemaSheet
        Flags.DrawTubesAsCircles = m_DrawTubesAsCircles
        Flags.DrawTubesAsCrosses = m_DrawTubesAsCrosses
        Flags.DrawTubesAsCirclesAndCrosses = m_DrawTubesAsCirclesAndCrosses
        Flags.DisplayTubeLayoutTitles = m_DisplayTubeLayoutTitles
        Flags.DisplayTubeDetails = m_DisplayTubeDetails
        Flags.DrawTubeLayoutDimensions = m_DrawTubeLayoutDimensions
        Flags.DrawDimensions = m_DrawDimensions
        Flags.NozzleDesignations = m_NozzleDesignations
        Flags.DrawFilled = m_DrawFilled
        Flags.DrawFractionsForBritishUnits = m_DrawFractionsForBritishUnits
        Flags.DisplayGeometryTable = m_DisplayGeometryTable
        Flags.DisplayDesignSpecBlock = m_DisplayDesignSpecBlock
        Flags.DrawVertical = m_DrawVertical

    End Function

    Public Function Copy() As Integer


        ' Places the diagram on the clipboard; the return value stays 0.
        Diagram.PutIntoClipboard()

    End Function

    Public Function ChangeDimensions() As Integer

        ' The editor gets the live nozzle and support collections, so its changes apply to
        ' m_DataSource directly. Display(0) afterwards redraws with them. A closed window cannot
        ' be shown again, so each call opens a new one.
        aChangeDimen = New ChangeDimen
        ' m_DataSource must be set, because its collections are read here without a check.
        aChangeDimen.SpUserControl = Me
        aChangeDimen.DataSource = m_DataSource
        aChangeDimen.StatHeadNozzles = m_DataSource.colStatHeadNozzles
        aChangeDimen.ShellNozzles = m_DataSource.colShellNozzles
        aChangeDimen.RearHeadNozzles = m_DataSource.colRearHeadNozzles
        aChangeDimen.Supports = m_DataSource.colSupports
        aChangeDimen.DecimalPoint = gsDecimalPoint
        aChangeDimen.ThousandSep = gsThousandSep
        ' ShowDialog blocks until the editor closes, so Display(0) redraws with the finished
        ' edits.
        aChangeDimen.ShowDialog()

        Display(0)

    End Function

    Public Function PrintPicture(Optional ByRef LMarg As Object = Nothing, Optional ByRef RMarg As Object = Nothing, Optional ByRef TMarg As Object = Nothing, Optional ByRef BMarg As Object = Nothing) As Integer

        ' Always prints in portrait orientation; the return value stays 0.
        Diagram.Print(DrawingBox.DrawingOrientation.edPortrait)

    End Function
    Public Function ShowThermalErrors() As Integer
        ' Opens the error dialog only when NumberOfMessages is nonzero, handing it the current
        ' ExchErrors.
        If ExchErrors.NumberOfMessages Then

            aErrorMessages = New ErrorMessages
            aErrorMessages.SpExchErrors = ExchErrors
            aErrorMessages.ShowDialog()

        End If
    End Function
    ''' <summary>
    ''' This needs to be called anytime a new STHeatX is assigned to the DataSource
    ''' </summary>
    Public Function Initialize() As Integer
        ' Does nothing when no data source is set. Otherwise it empties the listed component
        ' collections and baffle properties and zeroes the listed diameters and the longitudinal
        ' baffle weight and volume, so nothing from the previous exchanger remains.
        If m_DataSource IsNot Nothing Then
            With m_DataSource
                .colBaffleSupportPlates.Clear()
                .colBundleRunners.Clear()
                .colExpansionJoints.Clear()
                .colFlanges.Clear()
                .colLongitudinalBaffles.Clear()
                .colPassRegions.Clear()
                .colPluggedTubes.Clear()
                .colPPLaneSealingStrips.Clear()
                .colRearHeadNozzles.Clear()
                .colSealingStrips.Clear()
                .colShellNozzles.Clear()
                .colStatHeadNozzles.Clear()
                .colSupports.Clear()
                .colTierods.Clear()
                .colTubeLines.Clear()
                .colVibrationTubes.Clear()
                .FloatingDish.Diameter = 0.0
                .InletChannelDishedHead.Diameter = 0.0
                .InletCoverPlate.Diameter = 0.0
                .InletTubeSheet.Diameter = 0.0
                .KettleCylinder.Diameter = 0.0
                .OutletChannelDishedHead.Diameter = 0.0
                .OutletCoverPlate.Diameter = 0.0
                .OutletTubesheet.Diameter = 0.0
                .RearHeadCylinder.Diameter = 0.0
                .ShellCoverCylinder.Diameter = 0.0
                .ShellCylinder.Diameter = 0.0
                .ShellInletCone.Diameter = 0.0
                .ShellInletCylinder.Diameter = 0.0
                .ShellOutletCone.Diameter = 0.0
                .ShellOutletCylinder.Diameter = 0.0
                .StationaryHeadCylinder.Diameter = 0.0
                .WeirPlate.Diameter = 0.0
                .Exchanger.Weights.LongitudinalBaffleWeight = 0.0
                .Exchanger.Weights.LongitudinalBaffleVolume = 0.0
                .ExchBaffles.BaffleProperties.Clear()
            End With

        End If
    End Function
    Public Sub DeletePluggedTubeLines()

        Dim tligc As Short
        If DataSource IsNot Nothing Then

            If DataSource.colTubeLines IsNot Nothing Then

                ' The loop runs from 0 to Count - 1, so an empty collection skips it. The marks on
                ' each tube line and colPluggedTubes are cleared together, and
                ' TubeLayoutDataChanged records the change.
                For tligc = 0 To DataSource.colTubeLines.Count - 1

                    DataSource.colTubeLines(tligc).UnmarkAllPluggedTube()

                Next tligc
                DataSource.colPluggedTubes.Clear()

                TubeLayoutDataChanged = True

            End If
        End If
    End Sub
    ''' <summary>
    ''' Follows the same steps as DeletePluggedTubeLines, but for vibration tube marks and
    ''' colVibrationTubes.
    ''' </summary>
    Public Sub DeleteVibrationTubeLines()

        Dim tligc As Short
        If DataSource IsNot Nothing Then
            If DataSource.colTubeLines IsNot Nothing Then
                For tligc = 0 To DataSource.colTubeLines.Count - 1

                    DataSource.colTubeLines(tligc).UnmarkAllVibrationTube()

                Next tligc
                DataSource.colVibrationTubes.Clear()

                TubeLayoutDataChanged = True

            End If
        End If
    End Sub

    Public Function CompareEndlengths() As Integer

        ' A new fEndLengths is created on each call and passed to Compare_Endlengths along with
        ' the mechanical handlers and data source. The return value stays 0.
        afEndLengths = New fEndLengths
        Compare_Endlengths(Me, oMechEventHandler, oMechLabelledValue, m_DataSource, afEndLengths)
    End Function

End Class
