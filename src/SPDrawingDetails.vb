''' <summary>
''' Holds the settings and shared objects that one drawing run uses: flags, pens, the drawing
''' target, the exchanger, envelopes keyed by string, fill details, offsets, scales and a table of
''' DXF layer numbers. Every property only stores and returns its field, with no checks or side
''' effects, so the dictionary, the list and the flags object are held by reference, not copied. The
''' constructor sets just ScaleD and Control. Every other reference starts as Nothing and must be
''' assigned before it is used.
''' </summary>
Friend Class SPDrawingDetails
    Private m_DXF As Boolean ' whether or not to draw in dxf file
    Private m_xAdd As Single ' x offset to get loaction around zero
    Private m_yAdd As Single ' y offset to get loaction around zero
    Private m_Scale10 As Single
    Private m_Gap As Single
    Private m_Units As Short
    Private m_WeightsFile As Short
    Private m_DiagnosticFile As Short
    Private m_DrawingFlags As SPDrawingFlags
    Private m_Pens As SPPenDetails
    Private m_Drawing As ATVDrawUtils.EDRDraw
    Private m_Exch As SPExchanger
    ''' <summary>
    ''' Starts as Nothing; the getter returns this same dictionary, so callers add or remove
    ''' envelopes in place.
    ''' </summary>
    Private m_colEnv As Dictionary(Of String, SPEnvelope)
    Private m_colFillDetails As List(Of SPFillDetails)
    ''' <summary>
    ''' 21 slots, indices 0 to 20; ReadOnly fixes only the array reference, so DXFLayer can still
    ''' change each element.
    ''' </summary>
    Private ReadOnly m_DXFLayer(20) As Short
    Private m_Control As STDrawings
    Private m_ScaleD As Single

    Public Property DrawingFlags() As SPDrawingFlags
        Get
            Return m_DrawingFlags
        End Get
        Set
            m_DrawingFlags = Value
        End Set
    End Property


    Public Property Exchanger() As SPExchanger
        Get
            Return m_Exch
        End Get
        Set
            m_Exch = Value
        End Set
    End Property
    Public Property Pens() As SPPenDetails
        Get
            Return m_Pens
        End Get
        Set
            m_Pens = Value
        End Set
    End Property

    Public Property Drawing() As ATVDrawUtils.EDRDraw
        Get
            Return m_Drawing
        End Get
        Set
            m_Drawing = Value
        End Set
    End Property
    Public Property DXF() As Boolean
        Get
            Return m_DXF
        End Get
        Set
            m_DXF = Value
        End Set
    End Property
    ''' <summary>
    ''' Friend gives the same reach as the Public members here, because the class itself is Friend.
    ''' </summary>
    Friend Property xAdd() As Single
        Get
            Return m_xAdd
        End Get
        Set
            m_xAdd = Value
        End Set
    End Property
    Friend Property yAdd() As Single
        Get
            Return m_yAdd
        End Get
        Set
            m_yAdd = Value
        End Set
    End Property
    Friend Property Scale10() As Single
        Get
            Return m_Scale10
        End Get
        Set
            m_Scale10 = Value
        End Set
    End Property
    Friend Property Gap() As Single
        Get
            Return m_Gap
        End Get
        Set
            m_Gap = Value
        End Set
    End Property
    Public Property Units() As Short
        Get
            Return m_Units
        End Get
        Set
            m_Units = Value
        End Set
    End Property
    Public Property WeightsFile() As Short
        Get
            Return m_WeightsFile
        End Get
        Set
            m_WeightsFile = Value
        End Set
    End Property
    ''' <summary>
    ''' Separate from SPDrawingFlags.DiagnosticFile; setting one leaves the other unchanged.
    ''' </summary>
    Public Property DiagnosticFile() As Short
        Get
            Return m_DiagnosticFile
        End Get
        Set
            m_DiagnosticFile = Value
        End Set
    End Property
    Public Property colEnv() As Dictionary(Of String, SPEnvelope)
        Get
            Return m_colEnv
        End Get
        Set
            m_colEnv = Value
        End Set
    End Property
    ''' <summary>
    ''' Default property: the eDXFLayer value is used straight as the array index, so a member whose
    ''' value is 3 reads slot 3, and one outside 0 to 20 throws IndexOutOfRangeException.
    ''' </summary>
    Default Public Property DXFLayer(ByVal Index As STDrawings.eDXFLayer) As Short
        Get
            Return m_DXFLayer(Index)
        End Get
        Set
            m_DXFLayer(Index) = Value
        End Set
    End Property

    Public Property colFillDetails() As List(Of SPFillDetails)
        Get
            Return m_colFillDetails
        End Get
        Set
            m_colFillDetails = Value
        End Set
    End Property
    Friend Property Control() As STDrawings
        Get
            Return m_Control
        End Get
        Set
            m_Control = Value
        End Set
    End Property
    Public Property ScaleD() As Single
        Get
            Return m_ScaleD
        End Get
        Set
            m_ScaleD = Value
        End Set
    End Property


    Private Sub Class_Initialize()
        m_Control = Nothing
        ' ScaleD is the only field given a non-zero start, 1; other numbers start at 0 and
        ' Booleans at False.
        m_ScaleD = 1
    End Sub

    Public Sub New()
        Class_Initialize()
    End Sub
End Class
