''' <summary>
''' Holds four independent bounds, XMin, XMax, YMin and YMax, plus a highlight flag, and does no
''' work with them itself. Each property stores and returns its value unchanged, with no check that
''' a minimum lies below its maximum and no unit conversion. The constructor sets the highlight flag
''' to False, and Highlight is the only _ISPDrawSpecial member here that keeps a value, so callers
''' that draw a region must read the bounds from the public properties.
''' </summary>
Friend Class SPPassRegion
    Implements _ISPDrawSpecial
    Private m_xmin As Single
    Private m_xmax As Single
    Private m_ymin As Single
    Private m_ymax As Single
    Private m_Highlight As Boolean
    Public Property XMin() As Single
        Get
            XMin = m_xmin
        End Get
        Set(ByVal Value As Single)
            m_xmin = Value
        End Set
    End Property

    Public Property XMax() As Single
        Get
            XMax = m_xmax
        End Get
        Set(ByVal Value As Single)
            m_xmax = Value
        End Set
    End Property

    Public Property YMin() As Single
        Get
            YMin = m_ymin
        End Get
        Set(ByVal Value As Single)
            m_ymin = Value
        End Set
    End Property

    Public Property YMax() As Single
        Get
            YMax = m_ymax
        End Get
        Set(ByVal Value As Single)
            m_ymax = Value
        End Set
    End Property

    Private Property ISPDrawSpecial_FillColour() As Integer Implements _ISPDrawSpecial.FillColour
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Private Property ISPDrawSpecial_Filled() As Boolean Implements _ISPDrawSpecial.Filled
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private Property ISPDrawSpecial_Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
            ISPDrawSpecial_Highlight = m_Highlight
        End Get
        Set(ByVal Value As Boolean)
            m_Highlight = Value
        End Set
    End Property

    Private Sub Class_Initialize()
        m_Highlight = False
    End Sub
    Public Sub New()
        Class_Initialize()
    End Sub
End Class
