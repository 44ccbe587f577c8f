' Exposes the drawing control's settings and helpers, most of them thin wrappers over shared
' fields (sizes, draw flags, filenames) that the drawing routines read. Per-dimension changed
' flags live in colEnv; MarkDimensionChanges snapshots them into colEnvChanged and
' UpdateColEnvChanged writes the snapshot back by position. Setting DataSource links the
' exchanger's weights and tube dimensions and clears the four end-length flags, so it must come
' before ClientVersion or EndLengthUpdateArray are set. SaveAsDXF sets the shared DXF state, runs
' the drawing routine for the current DisplayType, then resets that state.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports BelneLia.EDR.Drawing
Imports AspenTech.EDR.Infrastructure.Adapter
Imports BelneLia.EDR.Infrastructure.Interfaces
Imports TubeLayoutDataEditor

Partial Public Class STDrawings
    Inherits System.Windows.Controls.UserControl

#Region "Control Variables"

#End Region

    ''' <summary>
    ''' Changed flag of the dimension at the given index (-1 if changed, 0 if not)
    ''' </summary>
    Friend Default Property DimensionAtIndexChanged(ByVal DimensionIndex As Short) As Short
        Get
            ' Picks the entry by enumeration position, not by key. CShort turns True into -1 and
            ' False into 0, and the setter's CBool turns any nonzero value into True. An index
            ' past the last entry throws.
            Return CShort(colEnv.ElementAt(DimensionIndex).Value.Changed)
        End Get
        Set(ByVal Value As Short)
            colEnv.ElementAt(DimensionIndex).Value.Changed = CBool(Value)
        End Set
    End Property

    ''' <summary>
    ''' VB array bounds run 0 to 10, giving 11 slots, and an index outside that range throws.
    ''' </summary>
    Private m_DimensionformateFlag(10) As Short
    ''' <summary>
    ''' Format flag of a box in the change-dimensions table, by its dimension index 0 to 10
    ''' (-1 once the user has edited the box, 0 if not)
    ''' </summary>
    Friend Property DimensionformateFlag(ByVal DimensionIndex As Short) As Short
        Get
            Return m_DimensionformateFlag(DimensionIndex)
        End Get
        Set(ByVal Value As Short)
            m_DimensionformateFlag(DimensionIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Mark all changes, store in a dictionary
    ''' </summary>
    Public Sub MarkDimensionChanges()
        ' Clearing first is required because Add throws on a key already present from an earlier
        ' snapshot.
        colEnvChanged.Clear()

        'local variables
        Dim oUDTElement As SPEnvelope

        Dim sKey As String
        Dim bChanged As Boolean

        For Each oUDTElement In colEnv.Values
            sKey = oUDTElement.Key
            bChanged = oUDTElement.Changed
            ' If two envelopes report the same Key, Add throws, so the snapshot needs unique keys.
            colEnvChanged.Add(sKey, bChanged)
        Next
    End Sub

    Public Sub UpdateColEnvChanged()
        Dim oValue As Boolean
        Dim i As Integer = 0

        ' Position i of the snapshot is written back to colEnv.ElementAt(i), so this only lines up
        ' if colEnv still holds its entries in the order they had at MarkDimensionChanges. If
        ' colEnv now holds fewer entries, the write throws.
        For Each oValue In colEnvChanged.Values
            Me.DimensionAtIndexChanged(i) = If(oValue, CShort(-1), CShort(0))
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Property wired to the pictureboxes drawing xsize
    ''' </summary>
    Friend Property XSize() As Single
        Get
            XSize = gsXSize
        End Get
        Set(ByVal Value As Single)
            gsXSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Property wired to the pictureboxes drawing ysize
    ''' </summary>
    Friend Property YSize() As Single
        Get
            YSize = gsYSize
        End Get
        Set(ByVal Value As Single)
            gsYSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Property returning the aspect ratio (Drawing Ysize/Xsize)
    ''' </summary>
    Public ReadOnly Property AspectRatio() As Double
        Get
            ' The Single values are divided and widened to Double, e.g. X 200 and Y 100 give 0.5.
            ' An X size of zero gives Infinity or NaN rather than an exception.
            AspectRatio = gsYSize / gsXSize
        End Get
    End Property

    Public WriteOnly Property IsPrinting As Boolean
        Set(ByVal value As Boolean)
            ' Kept locally so that the EnableScrollBar setter can force the diagram's scrollbar
            ' off while printing, even when Diagram does not exist yet.
            m_bPrinting = value
            If Diagram IsNot Nothing Then
                Diagram.IsPrinting = value
            End If
        End Set
    End Property
    Public Property EnableScrollBar() As Boolean
        Get
            Return m_bEnableScrollBar
        End Get
        Set(ByVal value As Boolean)
            m_bEnableScrollBar = value
            OnPropertyChanged("EnableScrollBar")
            If m_bPrinting Then
                ' Requires Diagram to be set whenever printing is on, because it is used here
                ' without a Nothing check.
                Diagram.EnableScrollBar(False)
            End If
        End Set

    End Property


    ''' <summary>
    ''' Acts on the diagram directly, leaving m_bEnableScrollBar and the printing override
    ''' untouched.
    ''' </summary>
    Public Sub SetEnableScrollBar(ByVal Enable As Boolean)
        Diagram.EnableScrollBar(Enable)
    End Sub

    Public Property DrawInternals() As Boolean
        Get
            DrawInternals = giInternals
        End Get
        Set(Value As Boolean)
            giInternals = Value
        End Set
    End Property

    Public WriteOnly Property MechEventHandler() As Object
        Set(Value As Object)
            oMechEventHandler = Value
        End Set
    End Property

    Public Property DrawEndViewsOnly() As Boolean
        Get
            DrawEndViewsOnly = giEndViewsOnly
        End Get
        Set(Value As Boolean)
            giEndViewsOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to true if we want to change all nozzle standouts following a change in one nozzle
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <returns>Boolean</returns>
    Friend Property ChangeAllNozzleStandouts() As Boolean
        Get
            ChangeAllNozzleStandouts = giChangeAllNozzleStandouts
        End Get
        Set(Value As Boolean)
            giChangeAllNozzleStandouts = Value
        End Set
    End Property

    ''' <summary>
    ''' Filename of the inputdata file (used in the titleblock)
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public Property InputFileTitle() As String
        Get
            InputFileTitle = sInputFile
        End Get
        Set(Value As String)
            sInputFile = Value
        End Set
    End Property

    Public Property Diagnostics() As Boolean
        Get
            Diagnostics = giDiagnostics
        End Get
        Set(Value As Boolean)
            giDiagnostics = Value
        End Set
    End Property

    ''' <summary>
    ''' Only indexes 0 to 3 are reset by the DataSource setter. Whatever iPos is, the setter
    ''' rewrites all four inlet and outlet values.
    ''' </summary>
    Friend Property EndLengthUpdateArray(ByVal iPos As Short) As Boolean
        Get
            EndLengthUpdateArray = iEndLengthUpdateArray(iPos)
        End Get
        Set(ByVal Value As Boolean)
            With m_DataSource
                With .ExchTubes
                    iEndLengthUpdateArray(iPos) = Value
                    'set the FALSE flag to say that the tubebundle has not been updated since the last redraw
                    .TubeProperties.AutoDataChange = True

                    If Value Then
                        ' True copies the ExchDim end lengths and spaces scaled down by 1000, e.g.
                        ' 150 becomes 0.15.
                        .TubeProperties.InletLength = m_DataSource.ExchDim.InletEndLength / 1000.0!
                        .TubeProperties.InletSpace = m_DataSource.ExchDim.InletEndSpace / 1000.0!
                        .TubeProperties.OutletLength = m_DataSource.ExchDim.OutletEndLength / 1000.0!
                        .TubeProperties.OutletSpace = m_DataSource.ExchDim.OutletEndSpace / 1000.0!
                    Else
                        ' False copies the Given values instead, using the same divide by 1000.
                        .TubeProperties.InletLength = m_DataSource.ExchDim.GivenInletEndLength / 1000.0!
                        .TubeProperties.InletSpace = m_DataSource.ExchDim.GivenInletEndSpace / 1000.0!
                        .TubeProperties.OutletLength = m_DataSource.ExchDim.GivenOutletEndLength / 1000.0!
                        .TubeProperties.OutletSpace = m_DataSource.ExchDim.GivenOutletEndSpace / 1000.0!

                        .TubeProperties.AutoDataChange = False

                    End If

                End With
            End With
        End Set
    End Property

    ''' <summary>
    ''' routine to save the diagram as a DXF
    ''' </summary>
    ''' <param name="sDXFFilename">Filename for the DXF</param>
    ''' <returns>Zero</returns>
    Public Function SaveAsDXF(ByVal sDXFFilename As String) As Long

        ' An empty or missing name returns 0 without touching the shared DXF state.
        If String.IsNullOrEmpty(sDXFFilename) Then
            Return 0
        End If

        'set the metafilename to the DXF name.
        gsDXFFilename = sDXFFilename
        ' The shared names and giDXF hold the DXF target only while the Create routine runs. A
        ' display type not listed below draws nothing but still sets and clears this state.
        gsMetaFileName = gsDXFFilename
        giDXF = True

        Select Case m_DisplayType

            Case eSPDisplayType.spdtSettingPlanFull
                Create_SettingPlan()

            Case eSPDisplayType.spdtTubeLayout, _
                eSPDisplayType.spdtTubeLayoutOutput
                Create_TubeLayout()

        End Select

        'clear the metafilename
        gsMetaFileName = Nothing
        gsDXFFilename = ""
        giDXF = False

        ' False converts to 0 as Long, so every path returns 0.
        Return False

    End Function

    Public ReadOnly Property hMf() As Integer
        Get
            hMf = ghmf
        End Get
    End Property

    Public Property TascTemaSheet() As Boolean
        Get
            TascTemaSheet = giTemaSheet
        End Get
        Set(Value As Boolean)
            giTemaSheet = Value
        End Set
    End Property


    Public Property ClientVersion() As String
        Get
            ' `Is Nothing = False` is a not-Nothing test, giving an empty string when no dataset
            ' is loaded.
            If m_DataSource Is Nothing = False Then
                Return m_DataSource.ExchGeneralData.ClientVersion
            Else
                Return ""
            End If

        End Get
        Set(Value As String)
            ' InStr returns 0 when there is no dot, so "5" is stored as "5.00" while "5.1" is kept
            ' as is. Unlike the getter, this needs DataSource to be set.
            If InStr(Value, ".") = 0 Then
                m_DataSource.ExchGeneralData.ClientVersion = Value & ".00"
            Else
                m_DataSource.ExchGeneralData.ClientVersion = Value
            End If
        End Set
    End Property

    Public Property WeightsFilename() As String
        Get
            WeightsFilename = gsWeightsFilename
        End Get
        Set(Value As String)
            gsWeightsFilename = Value
        End Set
    End Property


    Public WriteOnly Property MechLabelledValueObject() As Object
        Set(Value As Object)
            oMechLabelledValue = Value
        End Set
    End Property

    Public Property DataSource() As SPDataset
        Get
            Return m_DataSource
        End Get
        Set(ByVal Value As SPDataset)
            ' Value is used straight away, so assigning Nothing throws.
            m_DataSource = Value

            With m_DataSource
                ' Points the exchanger at the dataset's weights and the tube properties at its
                ' dimensions, then marks all four end-length flags as not updated.
                .Exchanger.Weights = .ExchWeights
                .ExchTubes.TubeProperties.Dimensions = .ExchDim
                iEndLengthUpdateArray(0) = False
                iEndLengthUpdateArray(1) = False
                iEndLengthUpdateArray(2) = False
                iEndLengthUpdateArray(3) = False
            End With
        End Set
    End Property
    Public Property InhibitDrawing() As Boolean
        Get
            Return m_InhibitDrawing
        End Get
        Set(ByVal value As Boolean)
            ' Repaints only on a True to False change, e.g. True then False repaints, while False
            ' then False or any change to True just stores the value.
            If m_InhibitDrawing And Not value = True Then
                m_InhibitDrawing = value
                STDrawings_Paint(Me, New EventArgs)
            Else
                m_InhibitDrawing = value
            End If

        End Set
    End Property

    Public Property DisplayType() As eSPDisplayType
        Get
            DisplayType = m_DisplayType
        End Get
        Set(ByVal value As eSPDisplayType)
            m_DisplayType = value
        End Set
    End Property
    ReadOnly Property PreferredAspectRatio() As Single

        Get
            ' Ratios are fixed per display type. For setting plan full and baffle layout, giMechx
            ' selects 17/23 (about 0.739) instead of 1. A display type missing from this list
            ' falls through and returns 0.
            Select Case m_DisplayType
                Case eSPDisplayType.spdtSettingPlanSketch
                    Return 1.0! / 3.0!
                Case eSPDisplayType.spdtSettingPlanSketchAssemblies
                    Return 1.0! / 5.0!
                Case eSPDisplayType.spdtSettingPlanFull
                    If giMechx Then
                        Return 17.0! / 23.0!
                    Else
                        Return 1.0!
                    End If
                Case eSPDisplayType.spdtTubeLayout
                    Return 1.0!
                Case eSPDisplayType.spdtTubeLayoutOutput
                    Return 17.0! / 23.0!
                Case eSPDisplayType.spdtInletAssembly
                    Return 1.0!
                Case eSPDisplayType.spdtShellAssembly
                    Return 17.0! / 23.0!
                Case eSPDisplayType.spdtOutletAssembly

                    Return 1.0!
                Case eSPDisplayType.spdtBaffleLayout
                    If giMechx Then
                        Return 17.0! / 23.0!
                    Else
                        Return 1.0!
                    End If

                Case eSPDisplayType.spdtThermosyphon
                    Return 1.0!
                Case eSPDisplayType.spdtComponentDrawing
                    Return 1.0!
            End Select
        End Get
    End Property

End Class
