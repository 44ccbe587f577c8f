''' <summary>
''' Holds the thickness, width, centreline position and angular extent of one sealing strip. Of the
''' _ISPDrawSpecial members only Highlight is stored. Fill colour and filled read back as defaults,
''' and setting them does nothing.
''' </summary>
Friend Class SPSealingStrip
    Implements _ISPDrawSpecial
    'Thickness of the sealing strip
    Private m_Thickness As Single


    'Width of the sealing strip, if not set exact width of the strip in the
    'definition - otherwise width derived from the centre of a pipe/rod (??)
    Private m_Width As Single
    'Centreline coordinates of the strip
    Private m_XCoordCentre As Single
    Private m_YCoordCentre As Single

    'Angular position of the extremities of the sealing strip from vertical
    Private m_DegreesFromVertical As Single
    Private m_Highlight As Boolean
    'Public properties *************************************************

    Public Property Thickness() As Single
        Get
            Thickness = m_Thickness
        End Get
        Set(ByVal Value As Single)
            m_Thickness = Value
        End Set
    End Property
    Public Property Width() As Single
        Get
            Width = m_Width
        End Get
        Set(ByVal Value As Single)
            m_Width = Value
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
    Public Property XCoordCentre() As Single
        Get
            XCoordCentre = m_XCoordCentre
        End Get
        Set(ByVal Value As Single)
            m_XCoordCentre = Value
        End Set
    End Property
    Public Property YCoordCentre() As Single
        Get
            YCoordCentre = m_YCoordCentre
        End Get
        Set(ByVal Value As Single)
            m_YCoordCentre = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored exactly as given, with no unit conversion. The other sizes in this class are not
    ''' scaled either.
    ''' </summary>
    Public Property DegreesFromVertical() As Single
        Get
            DegreesFromVertical = m_DegreesFromVertical
        End Get
        Set(ByVal Value As Single)
            m_DegreesFromVertical = Value
        End Set
    End Property
End Class
