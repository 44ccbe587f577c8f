''' <summary>
''' Stores the centre X and Y position of a tie-rod, its diameter and a radial distance, each as a
''' plain value with no checks, limits or unit conversion. No relation between the radial distance
''' and the X and Y position is enforced, since each property is set on its own and none is derived
''' from another. The constructor sets the highlight flag to False, and that flag is the only state
''' reached through _ISPDrawSpecial, where Highlight reads and writes it directly.
''' </summary>
Friend Class SPTieRod
    Implements _ISPDrawSpecial
    Private m_XPosition As Single '   The X coordinate of the centre of the tie-rod
    Private m_YPosition As Single '   The Y coordinate of the centre of the tie-rod
    Private m_RadialDistance As Single

    Private m_Diameter As Single
    Private m_Highlight As Boolean
    Property XPosition() As Single
        Get
            XPosition = m_XPosition
        End Get
        Set(ByVal Value As Single)
            m_XPosition = Value
        End Set
    End Property
    Property YPosition() As Single
        Get
            YPosition = m_YPosition
        End Get
        Set(ByVal Value As Single)
            m_YPosition = Value
        End Set
    End Property
    Property Diameter() As Single
        Get
            Diameter = m_Diameter
        End Get
        Set(ByVal Value As Single)
            m_Diameter = Value
        End Set
    End Property
    Property RadialDistance() As Single
        Get
            RadialDistance = m_RadialDistance
        End Get
        Set(ByVal Value As Single)
            m_RadialDistance = Value
        End Set
    End Property

    Private Sub Class_Initialize()
        m_Highlight = False
    End Sub
    Public Sub New()
        Class_Initialize()
    End Sub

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
End Class
