''' <summary>
''' Holds a rectangle (Left, Top, Right, Bottom), a second saved set of the four bounds, numeric and
''' string attributes, and optional references to a tube line, tie rod, support, nozzle, related
''' nozzle and cylinder. Every property reads or writes its own field directly, with no validation,
''' and no property changes another. NewCrossSections fills the four bounds and Key for the saddle
''' height dimension and stores the instance in its colEnv dictionary under that same key.
''' </summary>
Class SPEnvelope
#Region "Declarations"

#Region "Private"

    ''' <summary>
    ''' NewCrossSections sets these so that Left &lt; Right and Bottom &lt; Top, but nothing in this
    ''' class enforces that order.
    ''' </summary>
    Private m_left As Single
    Private m_top As Single
    Private m_right As Single
    Private m_bottom As Single
    ''' <summary>
    ''' Changed is never set by the class itself; it stays False until a caller assigns it.
    ''' </summary>
    Private m_Changed As Boolean
    ''' <summary>
    ''' The saved bounds are separate fields: assigning Left does not touch SavedLeft, so any copy
    ''' between live and saved bounds is up to callers.
    ''' </summary>
    Private m_savedleft As Single
    Private m_savedtop As Single
    Private m_savedright As Single
    Private m_savedbottom As Single
    Private m_Identification As String
    Private m_NozzleIdentification As String
    Private m_NozzleNumber As Short
    Private m_Diameter As Single
    Private m_Length As Single
    Private m_Location As Single
    Private m_Volume As Single
    Private m_Weight As Single
    Private m_MinNozzleLocation As Single
    Private m_RelatedType As String
    Private m_RelatedVolume As Single
    Private m_RelatedWeight As Single
    Private m_Units As Short
    Private m_EnvelopeType As String
    Private m_LeftPosition As Single
    Private m_TopPosition As Single
    ''' <summary>
    ''' NewCrossSections sets Key to the same string it uses as the colEnv key, even when that
    ''' string is empty and the envelope is then dropped.
    ''' </summary>
    Private m_Key As String
    Private m_ComponentName As String
    ''' <summary>
    ''' Object references start as Nothing and change only through the property setters below.
    ''' </summary>
    Private m_TubeLine As SPTubeLine
    Private m_TieRod As SPTieRod
    Private m_SavedValue As Single
    Private m_Support As SPSupport
    Private m_Nozzle As SPNozzle
    Private m_RelatedIdentification As String
    Private m_RelatedNozzle As SPNozzle
    Private m_Cylinder As SPCylinder

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Bound setters store the value as given; nothing swaps or checks Left against Right or Top
    ''' against Bottom.
    ''' </summary>
    Public Property Left() As Single
        Get
            Return m_left

        End Get
        Set(ByVal Value As Single)
            m_left = Value

        End Set
    End Property
    Public Property Top() As Single
        Get
            Return m_top

        End Get
        Set(ByVal Value As Single)
            m_top = Value

        End Set
    End Property
    Public Property Right() As Single
        Get
            Return m_right

        End Get
        Set(ByVal Value As Single)
            m_right = Value

        End Set
    End Property
    Public Property Bottom() As Single
        Get
            Return m_bottom

        End Get
        Set(ByVal Value As Single)
            m_bottom = Value

        End Set
    End Property
    Public Property Changed() As Boolean
        Get
            Return m_Changed

        End Get
        Set(ByVal Value As Boolean)
            m_Changed = Value

        End Set
    End Property
    Public Property SavedLeft() As Single
        Get
            Return m_savedleft

        End Get
        Set(ByVal Value As Single)
            m_savedleft = Value

        End Set
    End Property
    Public Property SavedTop() As Single
        Get
            Return m_savedtop

        End Get
        Set(ByVal Value As Single)
            m_savedtop = Value

        End Set
    End Property
    Public Property SavedRight() As Single
        Get
            Return m_savedright

        End Get
        Set(ByVal Value As Single)
            m_savedright = Value

        End Set
    End Property
    Public Property SavedBottom() As Single
        Get
            Return m_savedbottom

        End Get
        Set(ByVal Value As Single)
            m_savedbottom = Value

        End Set
    End Property
    Public Property Identification() As String
        Get
            Return m_Identification

        End Get
        Set(ByVal Value As String)
            m_Identification = Value

        End Set
    End Property
    Public Property NozzleIdentification() As String
        Get
            Return m_NozzleIdentification

        End Get
        Set(ByVal Value As String)
            m_NozzleIdentification = Value

        End Set
    End Property
    ''' <summary>
    ''' NozzleNumber is a Short, so values outside -32768..32767 cannot be stored.
    ''' </summary>
    Public Property NozzleNumber() As Short
        Get
            Return m_NozzleNumber

        End Get
        Set(ByVal Value As Short)
            m_NozzleNumber = Value

        End Set
    End Property
    Public Property Diameter() As Single
        Get
            Return m_Diameter

        End Get
        Set(ByVal Value As Single)
            m_Diameter = Value

        End Set
    End Property
    Public Property Length() As Single
        Get
            Return m_Length

        End Get
        Set(ByVal Value As Single)
            m_Length = Value

        End Set
    End Property
    Public Property Location() As Single
        Get
            Return m_Location

        End Get
        Set(ByVal Value As Single)
            m_Location = Value

        End Set
    End Property
    Public Property Volume() As Single
        Get
            Return m_Volume

        End Get
        Set(ByVal Value As Single)
            m_Volume = Value

        End Set
    End Property
    Public Property Weight() As Single
        Get
            Return m_Weight

        End Get
        Set(ByVal Value As Single)
            m_Weight = Value

        End Set
    End Property
    Public Property MinNozzleLocation() As Single
        Get
            Return m_MinNozzleLocation

        End Get
        Set(ByVal Value As Single)
            m_MinNozzleLocation = Value

        End Set
    End Property
    Public Property RelatedType() As String
        Get
            Return m_RelatedType

        End Get
        Set(ByVal Value As String)
            m_RelatedType = Value

        End Set
    End Property
    Public Property RelatedVolume() As Single
        Get
            Return m_RelatedVolume

        End Get
        Set(ByVal Value As Single)
            m_RelatedVolume = Value

        End Set
    End Property
    Public Property RelatedWeight() As Single
        Get
            Return m_RelatedWeight

        End Get
        Set(ByVal Value As Single)
            m_RelatedWeight = Value

        End Set
    End Property
    Public Property Units() As Short
        Get
            Return m_Units

        End Get
        Set(ByVal Value As Short)
            m_Units = Value

        End Set
    End Property
    Public Property EnvelopeType() As String
        Get
            Return m_EnvelopeType

        End Get
        Set(ByVal Value As String)
            m_EnvelopeType = Value

        End Set
    End Property
    Public Property LeftPosition() As Single
        Get
            Return m_LeftPosition

        End Get
        Set(ByVal Value As Single)
            m_LeftPosition = Value

        End Set
    End Property
    Public Property TopPosition() As Single
        Get
            Return m_TopPosition

        End Get
        Set(ByVal Value As Single)
            m_TopPosition = Value

        End Set
    End Property
    Public Property Key() As String
        Get
            Return m_Key

        End Get
        Set(ByVal Value As String)
            m_Key = Value

        End Set
    End Property
    Public Property ComponentName() As String
        Get
            Return m_ComponentName

        End Get
        Set(ByVal Value As String)
            m_ComponentName = Value

        End Set
    End Property
    Public Property TubeLine() As SPTubeLine
        Get
            Return m_TubeLine

        End Get
        Set(ByVal Value As SPTubeLine)
            m_TubeLine = Value

        End Set
    End Property
    ''' <summary>
    ''' TieRod is exposed as Object but kept as SPTieRod: the setter's CType throws
    ''' InvalidCastException for any non-null value that is not an SPTieRod, while Nothing is stored
    ''' as Nothing.
    ''' </summary>
    Public Property TieRod() As Object
        Get
            Return m_TieRod

        End Get
        Set(ByVal Value As Object)
            m_TieRod = CType(Value, SPTieRod)

        End Set
    End Property
    Public Property SavedValue() As Single
        Get
            Return m_SavedValue

        End Get
        Set(ByVal Value As Single)
            m_SavedValue = Value

        End Set
    End Property
    Public Property Support() As SPSupport
        Get
            Return m_Support

        End Get
        Set(ByVal Value As SPSupport)
            m_Support = Value

        End Set
    End Property
    ''' <summary>
    ''' Nozzle and RelatedNozzle are independent; setting either does not update
    ''' NozzleIdentification or RelatedIdentification.
    ''' </summary>
    Public Property Nozzle() As SPNozzle
        Get
            Return m_Nozzle

        End Get
        Set(ByVal Value As SPNozzle)
            m_Nozzle = Value

        End Set
    End Property
    Public Property RelatedIdentification() As String
        Get
            Return m_RelatedIdentification

        End Get
        Set(ByVal Value As String)
            m_RelatedIdentification = Value

        End Set
    End Property
    Public Property RelatedNozzle() As SPNozzle
        Get
            Return m_RelatedNozzle

        End Get
        Set(ByVal Value As SPNozzle)
            m_RelatedNozzle = Value

        End Set
    End Property
    Public Property Cylinder() As SPCylinder
        Get
            Return m_Cylinder

        End Get
        Set(ByVal Value As SPCylinder)
            m_Cylinder = Value

        End Set
    End Property

#End Region

#Region "Create an Envelope"

    ''' <summary>
    ''' Sets the six object references to Nothing; value and string fields keep their defaults of 0,
    ''' False and Nothing, so every string property reads Nothing on a new envelope.
    ''' </summary>
    Private Sub Class_Initialize()
        m_TubeLine = Nothing
        m_TieRod = Nothing
        m_Support = Nothing
        m_Nozzle = Nothing
        m_RelatedNozzle = Nothing
        m_Cylinder = Nothing
    End Sub

    ''' <summary>
    ''' New is the only constructor and always runs Class_Initialize.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

#End Region

#Region "Terminate an Envelope"

    ''' <summary>
    ''' Clears the same six references Class_Initialize sets, in a different order, leaving bounds,
    ''' numbers and strings as they were.
    ''' </summary>
    Private Sub Class_Terminate()
        m_TubeLine = Nothing
        m_Support = Nothing
        m_Nozzle = Nothing
        m_RelatedNozzle = Nothing
        m_TieRod = Nothing
        m_Cylinder = Nothing

    End Sub

#End Region

End Class
