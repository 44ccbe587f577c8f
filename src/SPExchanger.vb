''' <summary>
''' Holds three type strings (front, shell, rear), four Boolean flags and a weights object, each
''' behind a property that stores and returns its field with no checks. NewCrossSections receives an
''' instance and passes it on to its nozzle and support drawing calls without reading any property
''' itself.
''' </summary>
Class SPExchanger
#Region "Declarations"

#Region "Private"

    Private m_FrontType As String
    Private m_ShellType As String
    Private m_RearType As String
    Private m_FloatingHead As Boolean
    Private m_Horizontal As Boolean
    Private m_CounterCurrentFlow As Boolean
    Private m_Weights As SPWeights
    Private m_FrontHeadAtTop As Boolean

#End Region

#End Region

#Region "Properties"

    Public Property FrontType() As String
        Get
            Return m_FrontType

        End Get
        Set(ByVal Value As String)
            m_FrontType = Value

        End Set
    End Property
    Public Property ShellType() As String
        Get
            Return m_ShellType

        End Get
        Set(ByVal Value As String)
            m_ShellType = Value

        End Set
    End Property
    Public Property RearType() As String
        Get
            Return m_RearType

        End Get
        Set(ByVal Value As String)
            m_RearType = Value

        End Set
    End Property
    Public Property FloatingHead() As Boolean
        Get
            Return m_FloatingHead

        End Get
        Set(ByVal Value As Boolean)
            m_FloatingHead = Value

        End Set
    End Property
    Public Property Horizontal() As Boolean
        Get
            Return m_Horizontal

        End Get
        Set(ByVal Value As Boolean)
            m_Horizontal = Value

        End Set
    End Property
    Public Property CounterCurrentFlow() As Boolean
        Get
            Return m_CounterCurrentFlow

        End Get
        Set(ByVal Value As Boolean)
            m_CounterCurrentFlow = Value

        End Set
    End Property
    ''' <summary>
    ''' Weights is Friend, so only code in the same assembly can read or replace it; it starts as
    ''' Nothing.
    ''' </summary>
    Friend Property Weights() As SPWeights
        Get
            Return m_Weights

        End Get
        Set(ByVal Value As SPWeights)
            m_Weights = Value

        End Set
    End Property
    Public Property FrontHeadAtTop() As Boolean
        Get
            Return m_FrontHeadAtTop

        End Get
        Set(ByVal Value As Boolean)
            m_FrontHeadAtTop = Value

        End Set
    End Property

#End Region


    ''' <summary>
    ''' FrontHeadAtTop is the only field given a non-default start value, True; the other flags
    ''' begin False and the strings Nothing.
    ''' </summary>
    Private Sub Class_Initialize()
        m_FrontHeadAtTop = True

    End Sub

    ''' <summary>
    ''' New runs Class_Initialize, so every instance starts with FrontHeadAtTop True.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

End Class
