''' <summary>
''' Pen details and font for ST drawings
''' </summary>
Friend Class SPPenDetails

    ''' <summary>
    ''' Each field holds an Integer value for a pen, brush or font, stored exactly as given. Nothing
    ''' in this class creates, selects or releases the drawing objects, and each value is 0 until
    ''' set.
    ''' </summary>
    Private m_BlackBrush As Integer
    Private m_WhiteBrush As Integer
    Private m_NewPen As Integer
    Private m_BoldPen As Integer
    Private m_ThickWhitePen As Integer
    Private m_ThickPen As Integer
    Private m_AnyFont As Integer
    Private m_WhitePen As Integer
    Private m_RedPen As Integer
    Private m_RedBrush As Integer
    Private m_NullBrush As Integer
    Private m_GreyPen As Integer
    Private m_GreyBrush As Integer

    ''' <summary>
    ''' A property with no access modifier is Public within this Friend class, and the getter
    ''' returns exactly what the setter stored.
    ''' </summary>
    Property BlackBrush() As Integer
        Get
            BlackBrush = m_BlackBrush
        End Get
        Set(ByVal Value As Integer)
            m_BlackBrush = Value
        End Set
    End Property

    Property WhiteBrush() As Integer
        Get
            WhiteBrush = m_WhiteBrush
        End Get
        Set(ByVal Value As Integer)
            m_WhiteBrush = Value
        End Set
    End Property

    ''' <summary>
    ''' No pen value is derived from another here; each one, such as NewPen, BoldPen or ThickPen,
    ''' must be assigned separately by the caller.
    ''' </summary>
    Property NewPen() As Integer
        Get
            NewPen = m_NewPen
        End Get
        Set(ByVal Value As Integer)
            m_NewPen = Value
        End Set
    End Property

    Property BoldPen() As Integer
        Get
            BoldPen = m_BoldPen
        End Get
        Set(ByVal Value As Integer)
            m_BoldPen = Value
        End Set
    End Property

    Property ThickWhitePen() As Integer
        Get
            ThickWhitePen = m_ThickWhitePen
        End Get
        Set(ByVal Value As Integer)
            m_ThickWhitePen = Value
        End Set
    End Property

    Property ThickPen() As Integer
        Get
            ThickPen = m_ThickPen
        End Get
        Set(ByVal Value As Integer)
            m_ThickPen = Value
        End Set
    End Property

    ''' <summary>
    ''' A single font slot is held, so code that needs a different font must overwrite this value
    ''' and restore it afterwards.
    ''' </summary>
    Property AnyFont() As Integer
        Get
            AnyFont = m_AnyFont
        End Get
        Set(ByVal Value As Integer)
            m_AnyFont = Value
        End Set
    End Property

    Property WhitePen() As Integer
        Get
            WhitePen = m_WhitePen
        End Get
        Set(ByVal Value As Integer)
            m_WhitePen = Value
        End Set
    End Property

    Property RedBrush() As Integer
        Get
            RedBrush = m_RedBrush
        End Get
        Set(ByVal Value As Integer)
            m_RedBrush = Value
        End Set
    End Property

    Property RedPen() As Integer
        Get
            RedPen = m_RedPen
        End Get
        Set(ByVal Value As Integer)
            m_RedPen = Value
        End Set
    End Property
    ''' <summary>
    ''' NullBrush is stored like every other brush, and no special handling of its value happens in
    ''' this class.
    ''' </summary>
    Property NullBrush() As Integer
        Get
            NullBrush = m_NullBrush
        End Get
        Set(ByVal Value As Integer)
            m_NullBrush = Value
        End Set
    End Property
    Property GreyPen() As Integer
        Get
            GreyPen = m_GreyPen
        End Get
        Set(ByVal Value As Integer)
            m_GreyPen = Value
        End Set
    End Property
    ''' <summary>
    ''' Grey pen and brush follow the same pattern: plain storage with no validation.
    ''' </summary>
    Property GreyBrush() As Integer
        Get
            GreyBrush = m_GreyBrush
        End Get
        Set(ByVal Value As Integer)
            m_GreyBrush = Value
        End Set
    End Property

End Class
