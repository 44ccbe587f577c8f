' Holds the drawing and zoom part of a WPF user control that draws heat exchanger components and
' tube layouts onto a ZoomableDiagram. The drawing routines read the exchanger data in
' m_DataSource and reset shared state (Flags, colEnv, colFillDetails, colFonts) before each
' drawing pass. The metafile handle ghmf and the aspect ratio kept by DisplayComponent carry over
' between calls, and printing reuses that ratio. Mouse, popup menu, resize and zoom events are
' turned into redisplays or into events raised to the host. A flag stops a zoom the control raises
' from being applied to it a second time when the shell passes it back.
Imports BelneLia.EDR.Drawing
Imports BelneLia.EDR.Infrastructure
Imports BelneLia.EDR.Infrastructure.Controls
Imports BelneLia.EDR.Infrastructure.Events
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports ATVDB2Exchanger
Imports DORLAZATubeLayoutDataEditor

Partial Public Class STDrawings
    Inherits UserControl
    Implements Interfaces.IShellZoomable
    Implements INotifyPropertyChanged


#Region "Event Definitions"
    ''' <summary>
    ''' Selects which view of a component is drawn, numbered from 0 (side elevation) to 5
    ''' (detailed).
    ''' </summary>
    Public Enum eComponentDrawingView
        cdSideElevation = 0
        cdFullSection
        cdHalfSection
        cdEndViewFromFrontHead
        cdEndViewFromRearHead
        cdDetailed
    End Enum
    ''' <summary>
    ''' DXF layer identifiers, numbered from 1 to 16 because they index layer arrays such as
    ''' m_DXFLayer from 1.
    ''' </summary>
    Public Enum eDXFLayer
        dxfDimensions = 1
        dxfPhysicalUnit
        dxfTubes
        dxfTierods
        dxfSealingStrips
        dxfBundleRunners
        dxfBaffle1
        dxfBaffle2
        dxfBlankingBaffle
        dxfSupportPlate
        dxfTitleBox
        dxfTitleText
        dxfShroud
        dxfCenterLine
        dxfVTypeRear
        dxfHoldProcessDimensions
    End Enum

    ''' <summary>
    ''' Categories of tube layout items, numbered from 0, which DeselectAllHighlightedComponents
    ''' uses to choose the collections whose highlight flags it clears.
    ''' </summary>
    Public Enum TubeLayoutCategory
        tlBundleLimits
        tlPassRegions
        tlNozzles
        tlBaffles
        tlTierods
        tlTubeLines
        tlImpingementPlate
        tlSealingStrips
        tlBundleRunners
        tlLongitudinalBaffle
        tlPPLaneSealingStrips
        tlShroud
        tlImpingementRodLines
        tlPluggedTubes
        tlVibrationTubes
    End Enum

    ''' <summary>
    ''' Handler signatures for the events this control raises to its host, each taking the sender
    ''' and a matching event-args type.
    ''' </summary>
    Public Delegate Sub ChangeEventHandler(ByVal Sender As Object, ByVal e As EventArgs)
    Public Delegate Sub OLECompleteDragEventHandler(ByVal Sender As Object, ByVal e As OLECompleteDragEventArgs)
    Public Delegate Sub OLEStartDragEventHandler(ByVal Sender As Object, ByVal e As OLEStartDragEventArgs)
    Public Delegate Sub ShowComponentInputFormEventHandler(Sender As Object, e As ShowComponentInputFormEventArgs)
    Public Delegate Sub ExcelEnabledEventHandler(ByVal Sender As Object, ByVal e As ExcelEnabledEventArgs)
    Public Delegate Sub ThermosyphonExchangerClickEventHandler(Sender As Object, e As EventArgs)
    Public Delegate Sub TubeLayoutComponentHighLightedEventHandler(Sender As Object, e As TubeLayoutComponentHighLightedEventArgs)
    Public Delegate Sub DimensionChangedEventHandler(ByVal Sender As Object, ByVal e As DimensionChangedEventArgs)
    Public Delegate Sub MouseClickEventHandler(ByVal Sender As Object, ByVal e As MouseClickEventArgs)
    Public Delegate Sub ShellZoomChangedEventHandler(ByVal Sender As Object, ByVal e As ShellZoomChangedEventArgs)

    ''' <summary>
    ''' Raised from DrawingBox_OnZoomChangedEvent when the user zooms the diagram, so the shell can
    ''' follow the new zoom factor.
    ''' </summary>
    Public Event ShellZoomChanged As Interfaces.ShellZoomChangedEventHandler Implements Interfaces.IShellZoomable.ShellZoomChanged
    ''' <summary>
    ''' Raised through OnPropertyChanged so bindings on this control, which is its own DataContext,
    ''' pick up changes.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#End Region

#Region " Public Properties and Enums"

#End Region '' Public Properties and Enums

#Region " Public Methods (Including Public Properties and Enums) "
    ''' <summary>
    ''' Copies the first shell nozzle's impingement plate values from the given control's DataSource
    ''' into its DBSys2Exchanger model, where nozzles are indexed from 1 and colShellNozzles from 0.
    ''' It acts on the control passed in, not on Me. It copies only when the model's nozzle 1 has
    ''' exactly one impingement plate, and otherwise changes nothing.
    ''' </summary>
    Public Function UpdateImpingementPlates(ByRef SpUserControl As STDrawings) As Object

        If SpUserControl.DBSys2Exchanger.HXShell.Nozzle(1).ImpingementPlate.Count = 1 Then
            Dim j As Integer = 1
            ' The four lengths are divided by 1000 and stored as user-sourced values; for
            ' example, 6 becomes 0.006. The angle is stored unscaled, as the loader reads it.
            SpUserControl.DBSys2Exchanger.HXShell.Nozzle(1).ImpingementPlate(1).thicknessValue(ATVDB2Exchanger._IDataItem.eDataSource.dsUser) = SpUserControl.DataSource.colShellNozzles(j - 1).ImpingementPlateThickness / 1000
            SpUserControl.DBSys2Exchanger.HXShell.Nozzle(1).ImpingementPlate(1).width.Value(ATVDB2Exchanger._IDataItem.eDataSource.dsUser) = SpUserControl.DataSource.colShellNozzles(j - 1).ImpingementPlateDiameter / 1000
            SpUserControl.DBSys2Exchanger.HXShell.Nozzle(1).ImpingementPlate(1).CentrePosition.xValue(ATVDB2Exchanger._IDataItem.eDataSource.dsUser) = SpUserControl.DataSource.colShellNozzles(j - 1).ImpingementPlateXPosition / 1000
            SpUserControl.DBSys2Exchanger.HXShell.Nozzle(1).ImpingementPlate(1).CentrePosition.yValue(ATVDB2Exchanger._IDataItem.eDataSource.dsUser) = SpUserControl.DataSource.colShellNozzles(j - 1).ImpingementPlateYPosition / 1000
            ' The angle goes into the user-sourced slot with no scaling, unlike the four lengths
            ' above.
            SpUserControl.DBSys2Exchanger.HXShell.Nozzle(1).ImpingementPlate(1).degreesFromVerticalValue(ATVDB2Exchanger._IDataItem.eDataSource.dsUser) = SpUserControl.DataSource.colShellNozzles(j - 1).ImpingementPlateDegreesFromVertical
        End If

    End Function

    ''' <summary>
    ''' Draws the thermosyphon arrangement from m_DataSource and stores the resulting metafile
    ''' handle when metafile output is chosen. It returns -2 when no heights are set and 0 in every
    ''' other case, including after a drawing error.
    ''' </summary>
    Friend Function Create_Thermosyphon() As Integer


        Dim hmfTemp As Integer

        Try
            With m_DataSource

                ' The three heights are compared against 0.0001 rather than zero, so values such
                ' as 0.00005 count as unset; if all three are unset the method returns -2 and
                ' nothing is drawn.
                If System.Math.Abs(.Thermosyphon.HeightOfLiquidSurfaceInColumn) < 0.0001 And
                    System.Math.Abs(.Thermosyphon.HeightOfExchangerInlet) < 0.0001 And
                    System.Math.Abs(.Thermosyphon.HeightOfVapourReturnToColumn) < 0.0001 Then

                    Return -2
                End If
                ' Mimic Exchanger Type
                .Exchanger.Horizontal = .ExchProcess.ExchangerOrientation

                ' Setup flags + Clear arrays
                SetupFlags(-1)
                colEnv.Clear()
                colFillDetails.Clear()
                Utils.TidyFonts(colFonts)
                ' With no metafile name, a metafile drawing first deletes the previous handle. Any
                ' other drawing type throws here, and the Catch below handles it, so the call
                ' still returns 0.
                If gsMetaFileName = "" Then
                    If m_DrawingType = eDrawingType.dtMetaFile Then
                        If ghmf Then Drawing.DeleteFile(ghmf)
                    Else
                        Throw New Exception(My.Resources.str1068)
                    End If
                End If

                ' The drawing routine gets the drawing area (gsLeft, gsTop, gsXSize, gsYSize), the
                ' DXF switch and layers, and the exchanger component data. It returns the handle
                ' that the Finally block stores.
                hmfTemp = ThermosyphonDrawRoutines.DrawThermosyphon(Drawing,
                                                             gsMetaFileName,
                                                             Flags,
                                                             Pens,
                                                             .Exchanger,
                                                             colEnv,
                                                             .ExchangerUnits,
                                                             giDXF,
                                                             m_DXFLayer,
                                                             .Thermosyphon,
                                                             gsLeft,
                                                             gsTop,
                                                             gsXSize,
                                                             gsYSize,
                                                             .colShellNozzles,
                                                             .ExchTubes,
                                                             .ShellCylinder,
                                                             .ExchProcess)


            End With
        Catch
            ' On any error the cursor is reset and fonts are tidied, and the exception is not
            ' rethrown.
            Application.Current.MainWindow.Cursor = Cursors.Arrow
            Utils.TidyAfterDrawError(0, colFonts)
        Finally
            ' This runs after success and after failure. If DrawThermosyphon threw, hmfTemp still
            ' holds its default 0, so a metafile drawing ends with ghmf set to 0.
            If m_DrawingType = eDrawingType.dtMetaFile Then ghmf = hmfTemp
        End Try
        Return 0

    End Function

    ''' <summary>
    ''' Clears the Highlight flag on every item of the chosen category through the _ISPDrawSpecial
    ''' interface. It returns True if at least one item was highlighted. Categories with no Case
    ''' here, such as tlShroud, clear nothing and return False.
    ''' </summary>
    Public Function DeselectAllHighlightedComponents(ByRef MyCategory As TubeLayoutCategory) As Boolean


        Dim MyPassRegion As SPPassRegion
        Dim TubeLine As SPTubeLine
        Dim MyNozzle As SPNozzle
        Dim MySealingStrip As SPSealingStrip
        Dim MyTierod As SPTieRod
        Dim MyBaffle As SPBaffleSupportPlate
        Dim MyBundleRunner As SPBundleRunner
        Dim myLongitudinalBaffle As SPLongitudinalBaffle
        Dim m_ISPDrawSpecial As _ISPDrawSpecial
        Dim bFoundSelectedItem As Boolean = False


        Select Case MyCategory
            Case TubeLayoutCategory.tlPassRegions
                ' Choosing pass regions also clears tube line highlights in the loop below.
                For Each MyPassRegion In m_DataSource.colPassRegions

                    m_ISPDrawSpecial = MyPassRegion

                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next

                For Each TubeLine In m_DataSource.colTubeLines

                    m_ISPDrawSpecial = TubeLine

                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            Case TubeLayoutCategory.tlSealingStrips
                For Each MySealingStrip In m_DataSource.colSealingStrips

                    m_ISPDrawSpecial = MySealingStrip

                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            Case TubeLayoutCategory.tlPPLaneSealingStrips
                For Each MySealingStrip In m_DataSource.colPPLaneSealingStrips
                    m_ISPDrawSpecial = MySealingStrip

                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            Case TubeLayoutCategory.tlTierods
                For Each MyTierod In m_DataSource.colTierods

                    m_ISPDrawSpecial = MyTierod

                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            Case TubeLayoutCategory.tlTubeLines
                For Each TubeLine In m_DataSource.colTubeLines

                    m_ISPDrawSpecial = TubeLine

                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            Case TubeLayoutCategory.tlBaffles
                For Each MyBaffle In m_DataSource.colBaffleSupportPlates

                    m_ISPDrawSpecial = MyBaffle

                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            Case TubeLayoutCategory.tlBundleLimits
                ' The bundle limits are one object, the ExchTubes data, so there is no loop here.
                m_ISPDrawSpecial = m_DataSource.ExchTubes
                If (m_ISPDrawSpecial.Highlight) Then
                    bFoundSelectedItem = True
                    m_ISPDrawSpecial.Highlight = False
                End If

            Case TubeLayoutCategory.tlNozzles
                For Each MyNozzle In m_DataSource.colShellNozzles

                    m_ISPDrawSpecial = MyNozzle

                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            ' Only the plates of nozzles that have impingement and have function "Inlet", the
            ' plates that are drawn, are cleared. The nozzles' own highlights stay.
            Case TubeLayoutCategory.tlImpingementPlate
                For Each MyNozzle In m_DataSource.colShellNozzles

                    m_ISPDrawSpecial = MyNozzle.ImpingementPlate

                    If (m_ISPDrawSpecial.Highlight And MyNozzle.Impingement And MyNozzle.NozzleFunction = "Inlet") Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            ' The rod lines of every shell nozzle are cleared.
            Case TubeLayoutCategory.tlImpingementRodLines
                For Each MyNozzle In m_DataSource.colShellNozzles
                    For Each TubeLine In MyNozzle.ImpingementRodLines

                        m_ISPDrawSpecial = TubeLine

                        If (m_ISPDrawSpecial.Highlight) Then
                            bFoundSelectedItem = True
                            m_ISPDrawSpecial.Highlight = False
                        End If
                    Next
                Next
            Case TubeLayoutCategory.tlBundleRunners
                For Each MyBundleRunner In m_DataSource.colBundleRunners
                    m_ISPDrawSpecial = MyBundleRunner
                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            Case TubeLayoutCategory.tlLongitudinalBaffle
                For Each myLongitudinalBaffle In m_DataSource.colLongitudinalBaffles
                    m_ISPDrawSpecial = myLongitudinalBaffle
                    If (m_ISPDrawSpecial.Highlight) Then
                        bFoundSelectedItem = True
                        m_ISPDrawSpecial.Highlight = False
                    End If
                Next
            Case TubeLayoutCategory.tlPluggedTubes
                For Each TubeLine In m_DataSource.colTubeLines
                    ' Plugged tubes are reached through each tube line's PluggedTubes dictionary;
                    ' only the values are visited.
                    For Each tubePlug As SPTubePlugged In TubeLine.PluggedTubes.Values
                        m_ISPDrawSpecial = tubePlug

                        If (m_ISPDrawSpecial.Highlight) Then
                            bFoundSelectedItem = True
                            m_ISPDrawSpecial.Highlight = False
                        End If
                    Next
                Next
            Case TubeLayoutCategory.tlVibrationTubes
                For Each TubeLine In m_DataSource.colTubeLines
                    ' Vibration tubes are stored per tube line in the same way as plugged tubes.
                    For Each tubeVibration As SPTubeVibration In TubeLine.VibrationTubes.Values
                        m_ISPDrawSpecial = tubeVibration

                        If (m_ISPDrawSpecial.Highlight) Then
                            bFoundSelectedItem = True
                            m_ISPDrawSpecial.Highlight = False
                        End If
                    Next
                Next
        End Select
        ' The redisplay happens whenever a tube layout view is shown, even if nothing was cleared,
        ' so the drawing always matches the flags.
        If (m_DisplayType = eSPDisplayType.spdtTubeLayout) Or (m_DisplayType = eSPDisplayType.spdtTubeLayoutOutput) Then
            Display(0)
        End If
        Return bFoundSelectedItem

    End Function
#Region "Drawing Methods"

    ''' <summary>
    ''' Signature of the AspectRatioChanged event that DisplayComponent raises when the ratio moves.
    ''' </summary>
    Public Delegate Sub AspectRatioChangedEventHandler(ByVal Sender As Object, ByVal e As AspectRatioChangedEventArgs)


    ''' <summary>
    ''' Repaints the diagram and keeps the aspect ratio and display type for the next call. Aspect
    ''' ratio is height over width, as ZDiagram_SizeChanged uses it.
    ''' </summary>
    Friend Function DisplayComponent(ByRef fAspectRatio As Single) As Integer


        ' The event is raised only when the ratio moves by more than 0.0001. For example, 0.75
        ' after 0.75 raises nothing, while 0.8 after 0.75 does.
        If Math.Abs(OldAspectRatio - fAspectRatio) > 0.0001 Then
            RaiseEvent AspectRatioChanged(Me, New AspectRatioChangedEventArgs(fAspectRatio))
        End If

        STDrawings_Paint(Me, New EventArgs())

        Diagram.AutoRedraw = True


        ' OldAspectRatio is also what PrintToDeviceContext inverts, so DisplayComponent should run
        ' before printing.
        OldAspectRatio = fAspectRatio
        m_OldDisplayType = m_DisplayType
    End Function


    ''' <summary>
    ''' Saves the diagram to sFilename in the chosen format; any type without a Case here, such as a
    ''' metafile, writes nothing.
    ''' </summary>
    Public Function SavePictureAs(ByRef iPictureType As eDrawingType, ByRef sFilename As String) As Integer


        Select Case iPictureType
            Case eDrawingType.dtBMP
                Diagram.Save(sFilename, FileType.BMP)
            Case eDrawingType.dtPNG
                Diagram.Save(sFilename, FileType.PNG)
            Case eDrawingType.dtJPEG
                Diagram.Save(sFilename, FileType.JPG)
            Case eDrawingType.dtGIF
                Diagram.Save(sFilename, FileType.GIF)
            Case eDrawingType.dtTIFF
                Diagram.Save(sFilename, FileType.TIF)
            Case eDrawingType.dtWMP
                Diagram.Save(sFilename, FileType.WMP)
            Case eDrawingType.dtDXF
                ' DXF output goes through SaveAsDXF instead of the diagram's own Save.
                SaveAsDXF(sFilename)
        End Select

    End Function

    ''' <summary>
    ''' Fills the shared Details structure with the pens, flags, drawing surface, unit system and
    ''' cleared collections that the component drawing routines read. It also checks that the output
    ''' target is set.
    ''' </summary>
    Friend Function SetupComponentDrawingDetails() As Integer


        With Details
            .DrawingFlags = Flags
            .Pens = Pens
            .Drawing = Drawing
            .Exchanger = m_DataSource.Exchanger
            .colEnv = colEnv
            .colFillDetails = colFillDetails
            .DXF = giDXF
            .Units = CShort(m_DataSource.ExchangerUnits)
            ' -1 is passed for the diagnostic and weights files.
            .DiagnosticFile = -1
            .WeightsFile = -1
            ' Copies every layer from dxfDimensions up to 20, as DrawPicture does.
            For idx As eDXFLayer = eDXFLayer.dxfDimensions To 20
                .DXFLayer(idx) = m_DXFLayer(idx)
            Next
            ' Drawing starts with no x or y offset.
            .xAdd = 0
            .yAdd = 0

            Dim myFlange As SPFlange
            ' DXF coordinates are left unscaled, and every flange is marked to draw its facing
            ' before the component is drawn.
            Drawing.ScaleDXFCoordinates = False
            For Each myFlange In m_DataSource.colFlanges.Values
                myFlange.DrawFacing = True
            Next

            SetupFlags(-1)
            colEnv.Clear()
            colFillDetails.Clear()
            Utils.TidyFonts(colFonts)


            ' DXF output needs a file name. Without one this throws, and since there is no Catch
            ' in this method the exception reaches the caller.
            If giDXF Then
                If gsDXFFilename = "" Then
                    Throw New Exception(My.Resources.str1068)
                End If

                giDXF = True
            Else
                If gsMetaFileName = "" Then
                    ' Without a metafile name, the previous metafile handle is deleted so a new
                    ' one can replace it.
                    If ghmf Then Drawing.DeleteFile(ghmf)
                End If
            End If



        End With

    End Function

    ''' <summary>
    ''' Prints the current metafile into the given device context, scaled by the inverse of the
    ''' aspect ratio kept by DisplayComponent; for example, a ratio of 0.5 is passed as 2.
    ''' </summary>
    Public Function PrintToDeviceContext(ByRef hdcPrint As Integer, ByRef XStart As Single, ByRef yStart As Single, ByRef XSize As Single, ByRef YSize As Single) As Integer
        Drawing.PrintToDeviceContext(hdcPrint, XStart, yStart, XSize, YSize, hMf, 1 / OldAspectRatio)

    End Function


    ''' <summary>
    ''' Only raises DimensionChanged with the identifier, value and rerun flag; whatever the
    ''' dimension change does happens in the host's handlers.
    ''' </summary>
    Public Function UserChangeDimensions(ByRef Ident As String, ByRef Value As Single, Optional ByRef ReRun As Boolean = False) As Integer
        RaiseEvent DimensionChanged(Me, New DimensionChangedEventArgs(Ident, Value, ReRun))

    End Function

#End Region

#End Region '' Public Methods

#Region " Public Methods not for SmartPlant Integration "

#End Region '' Public Methods not for SmartPlant Integration

#Region " Private Methods "
    ''' <summary>
    ''' Opens the given context menu anchored to this control.
    ''' </summary>
    Private Function PopupMenu(ByRef contextMenu As ContextMenu) As Object
        contextMenu.PlacementTarget = Me
        contextMenu.IsOpen = True
    End Function

    Private Function FindParent() As UserControl
        Return Me
    End Function

    Private Function ParentTypeName() As String
        Return TypeName(Me)
    End Function
#End Region '' Private Methods

    ''' <summary>
    ''' InitializeComponent must come first so that ZDiagram and its grid exist before
    ''' UserControl_Initialize runs. The control then becomes its own DataContext, and shell zoom
    ''' requests are accepted.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        UserControl_Initialize()
        Me.DataContext = Me
        m_bIgnoreShellZoom = False
    End Sub

    ''' <summary>
    ''' Reports button 1 if the left button is also pressed and 2 otherwise, so a plain right click
    ''' reports 2.
    ''' </summary>
    Private Sub drawingBox_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs)
        RaiseEvent MouseClick(Me, New MouseClickEventArgs(CShort(IIf(e.LeftButton = MouseButtonState.Pressed, 1S, 2S))))
    End Sub

    Private Sub OnMouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles ZDiagram.MouseRightButtonDown
        ' Right clicks are ignored while printing is in progress.
        If m_bPrinting Then Return
        ' The MouseClick event goes to the host before the control's own click handling runs.
        drawingBox_MouseRightButtonDown(sender, e)
        MouseClickHandler(sender, e)
    End Sub

    ''' <summary>
    ''' Redisplays after the menu closes, then raises the highlight event stored while the menu was
    ''' open. The stored args are cleared so the event is raised only once.
    ''' </summary>
    Private Sub fMenus_Closed(sender As Object, e As EventArgs) Handles afMenus.Closed
        Display(0)
        If onPopupMenuClosedEventArgs IsNot Nothing Then
            RaiseEvent TubeLayoutComponentHighLighted(Me, onPopupMenuClosedEventArgs)
            onPopupMenuClosedEventArgs = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fits the drawing inside the resized control while keeping PreferredAspectRatio (height over
    ''' width). With ratio 0.5 and an 800 by 300 area, 300 &lt; 400, so the drawing becomes 600 by
    ''' 300. With an 800 by 500 area it becomes 800 by 400.
    ''' </summary>
    Private Sub ZDiagram_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles ZDiagram.SizeChanged
        Dim fInverseAspectRatio As Single
        Dim fAspectRatio As Single = PreferredAspectRatio
        fInverseAspectRatio = 1.0 / fAspectRatio
        If Diagram.ActualHeight < fAspectRatio * Diagram.ActualWidth Then
            Diagram.DiagramWidth = fInverseAspectRatio * Diagram.ActualHeight
            Diagram.DiagramHeight = Diagram.ActualHeight
        Else
            Diagram.DiagramHeight = fAspectRatio * Diagram.ActualWidth
            Diagram.DiagramWidth = Diagram.ActualWidth
        End If
        ' The old picture is cleared before the redisplay so nothing drawn at the previous size
        ' remains.
        Diagram.Cls()
        ' ReDraw is requested only when RunSource is 0, and only for this redisplay.
        If RunSource = 0 Then ReDraw = True
        Display(0)
        ReDraw = False
        Diagram.PreferredAspectRatio = PreferredAspectRatio
    End Sub

    Private Sub RestoreDiagram()
        If Diagram IsNot Nothing Then Diagram.RefreshDiagramOnSizeChanged()
    End Sub

    ''' <summary>
    ''' Turns off the redraw request when RunSource is 0 and otherwise changes nothing.
    ''' </summary>
    Public Function UOMChanged() As Object
        If RunSource = 0 Then ReDraw = False
    End Function

    ''' <summary>
    ''' While the zoom event is being raised, the flag makes Zoom ignore any call the shell makes
    ''' back into it, so the diagram that already zoomed is not zoomed again.
    ''' </summary>
    Private Sub DrawingBox_OnZoomChangedEvent(oldZoomFactor As Double, newZoomFactor As Double) Handles ZDiagram.ZoomChangedEvent
        m_bIgnoreShellZoom = True
        RaiseEvent ShellZoomChanged(Me, New ShellZoomChangedEventArgs(newZoomFactor))
        m_bIgnoreShellZoom = False
    End Sub

    Public ReadOnly Property SupportsZoom As Boolean Implements Interfaces.IShellZoomable.SupportsZoom
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Applies a zoom requested by the shell around the centre of the visible area, keeping the
    ''' previous factor and refreshing both scrollbars.
    ''' </summary>
    Public Sub Zoom(oldValue As Double, newValue As Double) Implements Interfaces.IShellZoomable.Zoom
        If m_bIgnoreShellZoom Then Return
        Diagram.PreviousZoomFactor = Diagram.CurrentZoomFactor
        Diagram.CurrentZoomFactor = newValue
        Diagram.Zoom(newValue, Diagram.ScreenCenter)
        Diagram.UpdateHorizontalScrollbarInfo()
        Diagram.UpdateVerticalScrollbarInfo()
    End Sub

    Public Sub ZoomToFit() Implements Interfaces.IShellZoomable.ZoomToFit
        ' Zoom to fit is the diagram's reset to its default zoom.
        Diagram.ResetZoom()
    End Sub

    Public Function GetCurrentZoomFactor() As Double Implements Interfaces.IShellZoomable.GetCurrentZoomFactor
        Return Diagram.CurrentZoomFactor
    End Function

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#Region " Layout "

    Public Sub InitializeComponent()
        innerGrid = New Grid()
        ZDiagram = New ZoomableDiagram()
        innerGrid.Children.Add(ZDiagram)
        Me.Content = innerGrid
    End Sub
#End Region

#Region " Thermo Component Data and Drawing Dimension and Preference Data "
    ''' <summary>
    ''' Default instances used by the thermosyphon data and composite tube handling.
    ''' </summary>
    Dim ThermalDataSource As New SPDataset
    Dim NamesArray0 As [String]()

#End Region

#Region " Used to handle showing and hiding of secondary Tubes in Composite tubes "
    '********************************************************************************************************
    Private TLGeoTableData_definst As New TLGeoTableData
    Private TLGeoTableDatum_definst As New TLGeoTableDatum

#End Region

#Region " TLGeoTubeBundleKey Constructor Declaration "
#End Region

    Private ATVDBSys2CoreclsGlobal_definst As New ATVDB2Exchanger.clsGlobal
End Class
