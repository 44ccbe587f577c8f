' Holds the settings, drawing state and public events of a WPF user control that draws a
' shell-and-tube exchanger and takes part in shell zooming and property-change notification.
' Nearly every property reads or writes one backing field with no validation or redraw, so the
' fields are the shared state these properties feed. Temp_Directory stores its value, trims one
' trailing backslash, and then proves the folder is writable by creating and deleting a scratch
' file. Diagram hands out the Drawing_Box of the ZDiagram field, so ZDiagram must be assigned
' before Diagram is read.
Imports DORLAZATubeLayoutDataEditor.clsTubeLayoutDataEditor
Imports DORLAZATubeLayoutDataEditor.EditorTubeLayoutSystem
Imports DORLAZATubeLayoutDataEditor.UI.UTE_EditorTubeLayout
Imports ATVDB2Exchanger.clsGlobal
Imports BelneLia.EDR.Drawing
Imports BelneLia.EDR.Infrastructure
Imports BelneLia.EDR.ExchangerTemplates
Imports BelneLia.EDR.Resources
Imports BelneLia.EDR.DBConnector

Imports System.Windows.Markup

Partial Public Class STDrawings
    Inherits System.Windows.Controls.UserControl
    Implements BelneLia.EDR.Infrastructure.Interfaces.IShellZoomable
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' Only the event declarations appear here. Listeners attach with AddHandler or Handles, and
    ''' each event fires only where the class raises it.
    ''' </summary>
    Public Event MouseClick As MouseClickEventHandler
    Public Event ShowComponentInputForm As ShowComponentInputFormEventHandler
    Public Event AspectRatioChanged As AspectRatioChangedEventHandler
    Public Event Change As ChangeEventHandler
    Public Event TubeLayoutComponentHighLighted As TubeLayoutComponentHighLightedEventHandler
    Public Event ThermosyphonExchangerClick As ThermosyphonExchangerClickEventHandler
    Public Event ExcelEnabled As ExcelEnabledEventHandler
    Public Event OLEStartDrag As OLEStartDragEventHandler
    Public Event OLECompleteDrag As OLECompleteDragEventHandler

    Public Event DimensionChanged As DimensionChangedEventHandler

    ''' <summary>
    ''' Declared WithEvents so the control's methods can handle these two elements' events through
    ''' Handles clauses. Replacing either field moves those handlers to the new object.
    ''' </summary>
    Friend WithEvents innerGrid As System.Windows.Controls.Grid
    Friend WithEvents ZDiagram As BelneLia.EDR.Drawing.ZoomableDiagram

    ''' <summary>
    ''' Typed As Object, so member calls on these two fields are late bound and checked only at run
    ''' time.
    ''' </summary>
    Dim oMechEventHandler As Object
    Dim oMechLabelledValue As Object
    Private m_bIgnoreShellZoom As Boolean
    Dim m_bPrinting As Boolean
    Dim m_DataSource As SPDataset
    ''' <summary>
    ''' Field initializers like this one and those below create a new instance each time the control
    ''' is constructed. Each control therefore owns its own helper objects.
    ''' </summary>
    Private WithEvents afMenus As New fMenus
    Dim m_TubeLayoutDataSource As SPDataset
    Dim m_TLDataSource As SPDataset
    Dim m_OldDBSys2Exchanger As ATVDB2Exchanger.Exchanger
    Dim m_DBSys2Exchanger As ATVDB2Exchanger.Exchanger
    Dim aChangeDimen As New ChangeDimen 'FPD2924
    Dim aErrorMessages As New ErrorMessages
    Dim afComponentDimensions As New fComponentDimensions
    Dim afEndLengths As New fEndLengths
    Dim aMouseChDimen As New MouseChDimen
    Dim m_InhibitDrawing As Boolean
    Dim m_InhibitMessages As Boolean
    Dim m_DisplayType As eSPDisplayType
    Dim m_OldDisplayType As eSPDisplayType
    Dim m_DrawingType As eDrawingType
    Dim m_FileName As String
    Dim OldAspectRatio As Single
    Dim m_TubeLayoutDataChanged As Boolean
    Dim m_TubeCount As Short

    ''' <summary>
    ''' The dictionaries are keyed by string, and Dictionary.Add throws ArgumentException for a key
    ''' already present. Adding entries needs either unique keys or an indexer assignment.
    ''' </summary>
    Dim colEnv As New Dictionary(Of String, SPEnvelope)
    Dim colEnvChanged As New Dictionary(Of String, Boolean)
    Dim colFonts As New Dictionary(Of String, SPFont)
    Dim colFillDetails As New List(Of SPFillDetails)

    Dim Zoomed As Boolean
    Dim ReDraw As Boolean
    Dim iBox As Short
    Dim RunSource As Short
    Dim tPos As Single
    Dim lPos As Single
    Dim fScale As Single
    Dim XL As Single
    Dim XS As Single
    Dim YS As Single
    Dim YL As Single
    Dim ZoomedRight As Single
    Dim ZoomedLeft As Single
    Dim ZoomedTop As Single
    Dim ZoomedBottom As Single
    Dim SavedlPos As Single
    Dim SavedtPos As Single

    ''' <summary>
    ''' The GI_ values repeat across groups. GI_STAT, GI_NOZZLE_STAT, GI_INLET_COVER,
    ''' GI_INLET_CHANNEL_CONE, GI_SHELLSIDE and GI_INLET all equal 1, so a value only means
    ''' something inside the group it is compared against. GI_REAR and GI_RETURN_CYLINDER are both
    ''' 9.
    ''' </summary>
    Const GI_STAT As Short = 1
    Const GI_SMALL_INLET_CHANNEL_CYLINDER As Short = 2
    Const GI_LARGE_INLET_CHANNEL_CYLINDER As Short = 3
    Const GI_SHELL As Short = 4
    Const GI_SHELL_INLET_CYLINDER As Short = 5
    Const GI_KETTLE As Short = 6
    Const GI_SHELL_OUTLET_CYLINDER As Short = 7
    Const GI_SHELL_COVER_CYLINDER As Short = 8
    Const GI_REAR As Short = 9
    Const GI_RETURN_CYLINDER As Short = 9
    Const GI_LARGE_OUTLET_CHANNEL_CYLINDER As Short = 10
    Const GI_SMALL_OUTLET_CHANNEL_CYLINDER As Short = 11
    Const GI_FLOATING_DISH As Short = 12
    Const GI_NOZZLE_STAT As Short = 1
    Const GI_NOZZLE_SHELL As Short = 2
    Const GI_INLET_COVER As Short = 1
    Const GI_INLET_TUBESHEET As Short = 2
    Const GI_OUTLET_TUBESHEET As Short = 3
    Const GI_INLET_FLAT_HEAD As Short = 4
    Const GI_OUTLET_FLAT_HEAD As Short = 5
    Const GI_OUTLET_COVER As Short = 6
    Const GI_INLET_CHANNEL_CONE As Short = 1
    Const GI_OUTLET_CHANNEL_CONE As Short = 2
    Const GI_SHELL_INLET_CONE As Short = 3
    Const GI_SHELL_OUTLET_CONE As Short = 4
    Const GI_SHELLSIDE As Short = 1
    Const GI_TUBESIDE As Short = 2
    Const GI_INLET As Short = 1
    Const GI_OUTLET As Short = 2
    Const GI_INTER As Short = 3
    Const GI_LIQUID As Short = 4
    Const GI_VAPOUR As Short = 5
    Const GI_VENT As Short = 6
    Const GI_DRAIN As Short = 7

    ''' <summary>
    ''' These three values sit outside the consecutive runs above, and 10 and 11 also match
    ''' GI_LARGE_OUTLET_CHANNEL_CYLINDER and GI_SMALL_OUTLET_CHANNEL_CYLINDER.
    ''' </summary>
    Const GI_TAILPIPE_NOZZLE As Short = 19 'CDS_2783 and CDS_2784
    Const GI_FLOATING_HEAD_FLANGE As Short = 10 'CDS_2855
    Const GI_SPLIT_BACKING_RING As Short = 11 'CDS_2971

    Const MM_ANISOTROPIC As Short = 8 'This is used to set the windows to Two-Dimensional Cartesian Coordinate.
    ''' <summary>
    ''' These values match the Windows GDI stock-object indexes used with GetStockObject:
    ''' WHITE_BRUSH 0, BLACK_BRUSH 4, NULL_BRUSH 5, WHITE_PEN 6, BLACK_PEN 7, SYSTEM_FONT 13.
    ''' </summary>
    Const BLACK_BRUSH As Short = 4
    Const BLACK_PEN As Short = 7
    Const SYSTEM_FONT As Short = 13 'CA000423
    Const WHITE_BRUSH As Short = 0
    Const NULL_BRUSH As Short = 5
    Const WHITE_PEN As Short = 6

    Dim Pens As SPPenDetails
    Dim Flags As SPDrawingFlags
    Dim Drawing As ATVDrawUtils.EDRDraw
    Dim ghmf As Integer
    Dim gsTempDir As String
    Dim m_LoadLibraryPath As String
    Dim sInputFile As String
    Dim gsMetaFileName As String
    Dim gsFileName As String
    Dim gsDXFFilename As String 'CDS_3010
    Dim gsWeightsFilename As String
    Dim NoOfShellNozz As Short
    Dim NoOfStatNozz As Short
    Dim NoOfRearNozz As Short
    Dim NoOfLiquidInlet As Short
    Dim NoOfLiquidOut As Short
    Dim NoOfStatHeadNozzles As Short
    Dim NoOfRearHeadNozzles As Short
    Dim NoOfShellInletNozzles As Short
    Dim NoOfShellOutletNozzles As Short
    Dim TubeNozRate As Short
    Dim ShellNozRate As Short
    Dim NozzleHeight As Single
    Dim NSVO As Short
    Dim NSIN As Short
    Dim NSout As Short
    Dim NSLO As Short
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until a ReDim sizes it. Indexing it before then
    ''' throws NullReferenceException.
    ''' </summary>
    Dim NozzlePos(,) As Short
    Dim giShellLiquidOut As Short
    Dim giShellVapourOut As Short
    Dim ExchRun As SPRunDetails
    Dim Pulling As Single
    Dim NumberOfNozzles() As Short
    Dim ExchErrors As SPErrorMessage
    Dim giSketchMode As Boolean 'This variable is used to generate exchanger views from a horizontal sketch mode click...a vertical sketch is not drawn in this case.
    Dim giShowOptions As Boolean
    Dim giVisible As Boolean
    Dim giDiagnostics As Boolean
    Dim giDrawBaffles As Boolean
    Dim giExchangerOnly As Boolean
    Dim giInletLeft As Boolean
    Dim giEndViewsOnly As Boolean
    Dim giDrawBorder As Boolean
    Dim giTubeDimension As Boolean
    Dim giDrawNozzleShellIntersection As Boolean
    Dim giCompleteExchanger As Boolean
    Dim giDrawFloatingHead As Boolean
    Dim giInternals As Boolean
    Dim giChangeAllNozzleStandouts As Boolean
    Dim m_DrawVertical As Boolean
    Dim giMechx As Boolean
    Dim giDXF As Boolean
    Dim gsXSize As Single
    Dim gsLeft As Single
    Dim gsTop As Single
    Dim gsYSize As Single
    ''' <summary>
    ''' VB array bounds are upper indexes, so this array has four elements (0 to 3), and
    ''' m_DXFLayer(20) below has twenty-one.
    ''' </summary>
    Dim iEndLengthUpdateArray(3) As Boolean
    Dim giFatalErrorsInThermal As Boolean
    Dim giTemaSheet As Boolean
    Dim giNoOfMess As Short
    Dim gsErrMess(,) As String
    Dim gfKettleDiameter As Single
    Dim gsDecimalPoint As String
    Dim gsThousandSep As String
    Dim m_DrawTubesAsCrosses As Boolean
    Dim m_DrawTubesAsCircles As Boolean
    Dim m_DrawTubesAsCirclesAndCrosses As Boolean
    Dim m_DrawTubeLayoutDimensions As Boolean
    Dim m_DisplayTubeLayoutTitles As Boolean
    Dim m_DisplayTubeDetails As Boolean
    Dim m_DisplayGeometryTable As Boolean
    Dim m_DisplayDesignSpecBlock As Boolean
    Dim m_DrawDimensions As Boolean
    Dim m_NozzleDesignations As Boolean
    Dim m_DrawFilled As Boolean
    Dim m_InputJobTitle As String 'PR9698
    Dim m_Editable As Boolean 'CDS_3323 Changed to boolean from short.
    Dim m_DrawFractionsForBritishUnits As Boolean ' FPD-1853 PR 56, display fractions for british units
    Dim m_DXFLayer(20) As Short
    Dim bExcel As Boolean

#Region " Purpose: To draw Shell and Tube Exchanger & Condenser Cylinder Geometry and any nozzles as required. "

#Region " CODE TO HANDLE MOUSECLICK1 EVENT "

    ''' <summary>
    ''' These are fields rather than locals, so their values carry over from one mouse event handler
    ''' call to the next.
    ''' </summary>
    Dim moved As Boolean
    Dim firstPosition As System.Windows.Point
    Dim panFirstPosition As System.Windows.Point
    ''' <summary>
    ''' A Double constant of 30, in whatever units the code that reads it applies.
    ''' </summary>
    Const def_Margin As Double = 30
    Dim zoomRectangle As System.Windows.Shapes.Rectangle 'Zoom rectangle at mouse button down
    Dim zoomRectangleStrokeDashArray() As Double
    Private onPopupMenuClosedEventArgs As TubeLayoutComponentHighLightedEventArgs
    ''' <summary>
    ''' Short codes 1 and 2 for the two mouse buttons, distinct from WPF's MouseButton enumeration.
    ''' </summary>
    Const MouseLeftButton As Short = 1
    Const MouseRightButton As Short = 2

#End Region

    ''' <summary>
    ''' Reads through ZDiagram on every call, so it returns whatever Drawing_Box the current diagram
    ''' holds. It throws NullReferenceException while ZDiagram is Nothing.
    ''' </summary>
    Public ReadOnly Property Diagram() As DrawingBox
        Get
            Return ZDiagram.Drawing_Box
        End Get
    End Property

    ''' <summary>
    ''' Wraps var in a new MechLabelledValue labelled sLabel and stores it under that same label. A
    ''' repeated label throws ArgumentException, and a Nothing label throws ArgumentNullException
    ''' from Dictionary.Add.
    ''' </summary>
    Private Function AddParam(ByRef colP As Dictionary(Of String, MechLabelledValue), ByRef var As Object, ByRef sLabel As String) As Short
        Dim oLabelledValue As New MechLabelledValue
        oLabelledValue.sLabel = sLabel
        oLabelledValue.vValue = var
        colP.Add(sLabel, oLabelledValue)
    End Function

    Public Property DrawInletOnLeft() As Boolean
        Get
            Return (giInletLeft)
        End Get
        Set(ByVal value As Boolean)
            giInletLeft = value
        End Set
    End Property

    ''' <summary>
    ''' The handle is only kept as an Integer here. Setting it neither checks nor releases the
    ''' handle it replaces.
    ''' </summary>
    Friend Property MetafileHandle() As Integer
        Get
            Return ghmf
        End Get
        Set(ByVal value As Integer)
            ghmf = value
        End Set
    End Property

    Public Property MetaFileName() As String
        Get
            Return (gsMetaFileName)
        End Get
        Set(ByVal Value As String)
            gsMetaFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes only the X size, gsXSize. gsYSize is not affected.
    ''' </summary>
    Friend Property SIZE() As Single
        Get
            Return (gsXSize)
        End Get
        Set(ByVal Value As Single)
            gsXSize = Value
        End Set
    End Property

    Friend Property TopPosition() As Single
        Get
            Return (gsTop)
        End Get
        Set(ByVal Value As Single)
            gsTop = Value
        End Set
    End Property

    Friend Property LeftPosition() As Single
        Get
            Return (gsLeft)
        End Get
        Set(ByVal Value As Single)
            gsLeft = Value
        End Set
    End Property


    ''' <summary>
    ''' Like the other flag properties here, the setter only stores the value. Nothing in the
    ''' property triggers a redraw.
    ''' </summary>
    Public Property DrawExchangerOnly() As Boolean
        Get
            Return (giExchangerOnly)
        End Get
        Set(ByVal Value As Boolean)
            giExchangerOnly = Value
        End Set
    End Property

    Public Property DrawBaffles() As Boolean
        Get
            Return (giDrawBaffles)
        End Get
        Set(ByVal Value As Boolean)
            giDrawBaffles = Value
        End Set
    End Property

    Public Property DrawBorder() As Boolean
        Get
            Return (giDrawBorder)
        End Get
        Set(ByVal Value As Boolean)
            giDrawBorder = Value
        End Set
    End Property

    Public Property Mechx() As Boolean
        Get
            Return (giMechx)
        End Get
        Set(ByVal Value As Boolean)
            giMechx = Value
        End Set
    End Property

    Public Property DXF() As Boolean
        Get
            Return (giDXF)
        End Get
        Set(ByVal Value As Boolean)
            giDXF = Value
        End Set
    End Property

    Public Property DXFFilename() As String
        Get
            Return (gsDXFFilename)
        End Get
        Set(ByVal Value As String)
            gsDXFFilename = Value
        End Set
    End Property

    ''' <summary>
    ''' The Short is converted to and from the Boolean field by VB rules. Setting 0 stores False and
    ''' any other value, for example 5, stores True. Reading True back gives -1, not 5.
    ''' </summary>
    Public Property ShowOptions() As Short
        Get
            Return (giShowOptions)
        End Get
        Set(ByVal Value As Short)
            giShowOptions = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores giVisible only. It does not change the WPF Visibility of the control.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return (giVisible)
        End Get
        Set(ByVal Value As Boolean)
            giVisible = Value
        End Set
    End Property


    ''' <summary>
    ''' The new value is assigned before the writability check, so a path that fails the check stays
    ''' stored when the exception is thrown.
    ''' </summary>
    Public Property Temp_Directory() As String
        Get
            Return (gsTempDir)
        End Get
        Set(ByVal Value As String)
            gsTempDir = Value

            ' Only one trailing backslash is removed, so "C:\Temp\" becomes "C:\Temp" but
            ' "C:\Temp\\" becomes "C:\Temp\". An empty or Nothing value has no trailing character
            ' and is left as it is.
            If Right(gsTempDir, 1) = "\" Then gsTempDir = Left(gsTempDir, Len(gsTempDir) - 1)

            ' The check creates a scratch file in the folder, closes it and deletes it again, so a
            ' folder that cannot be written to is reported when the property is set.
            Dim OutFile As Short

            ' this piece of code is to check that the temp_directory value is accessible and
            ' to warn immediately the client that will use the control if so

            Try
                ' FreeFile returns the next file number not in use, so the probe does not clash
                ' with other open files.
                OutFile = FreeFile()
                ' Output mode creates the file or truncates an existing one of that name. A
                ' missing folder or denied access fails here.
                FileOpen(OutFile, gsTempDir & "\dgstemp.tax", OpenMode.Output)
                FileClose(OutFile)
                ' Deleting the probe file leaves the folder as it was found.
                Kill(gsTempDir & "\dgstemp.tax")
            Catch
                ' Any failure from opening, closing or deleting is replaced by one exception
                ' carrying the resource message. The original error is not attached as an inner
                ' exception.
                Throw New Exception(My.Resources.str2003)
            End Try
        End Set
    End Property
    ' CDS_2276
    ' Added two new public properties - DimensiontoTubesheetFace and DrawCompleteExchanger

    Public Property DrawNozzleShellIntersection() As Boolean
        Get
            Return (giDrawNozzleShellIntersection)
        End Get
        Set(ByVal Value As Boolean)
            giDrawNozzleShellIntersection = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by giTubeDimension. The property name and field name differ, so search for both when
    ''' tracing its use.
    ''' </summary>
    Public Property DimensiontoTubesheetFace() As Boolean
        Get
            Return (giTubeDimension)
        End Get
        Set(ByVal Value As Boolean)
            giTubeDimension = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores giCompleteExchanger without touching the related drawing flags, so combinations are
    ''' resolved by whatever reads them.
    ''' </summary>
    Public Property DrawCompleteExchanger() As Boolean
        Get
            Return (giCompleteExchanger)
        End Get
        Set(ByVal Value As Boolean)
            giCompleteExchanger = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores giDrawFloatingHead only. It does not set or clear DrawCompleteExchanger.
    ''' </summary>
    Public Property DrawFloatingHeadAssembly() As Boolean
        Get
            Return (giDrawFloatingHead)
        End Get
        Set(ByVal Value As Boolean)
            giDrawFloatingHead = Value
        End Set
    End Property

#Region " Below Code is to handle the ActiveX Container Menu "

    ''' <summary>
    ''' A plain Integer field that starts at 0 in every new instance.
    ''' </summary>
    Private vbSetInstance As Integer 'Use to store the Global value for SetInstance

#End Region

#Region " TubeLayout Data Variables "

    ''' <summary>
    ''' Starts as False in every new instance.
    ''' </summary>
    Private m_bEnableScrollBar As Boolean

#End Region

#End Region

#Region "PropertyNotifyChanged"

#End Region


End Class
