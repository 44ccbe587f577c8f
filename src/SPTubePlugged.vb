' Holds one plugged tube's tubeline number, index and cross-section X and Y position for drawing,
' plus a highlight flag exposed through _ISPDrawSPecial; each value is stored and returned exactly
' as set, with no checks or unit scaling.
Option Strict Off
Option Explicit On

Friend Class SPTubePlugged
    Implements _ISPDrawSPecial
  ''' <summary>
  ''' Tubeline number and index are Short, so only values from -32768 to 32767 can be held.
  ''' </summary>
  Private m_TubelineNumber As Short
  Private m_TubelineIndex As Short
  Private m_TubelineX As Double ' X location of XSection
  Private m_TubelineY As Double ' Y location of XSection
  Private Property _ISPDrawSPecial_FillColour() As Integer Implements _ISPDrawSPecial.FillColour
    Get

    End Get
    Set(Value As Integer)

    End Set
  End Property
  Private Property _ISPDrawSPecial_Filled() As Boolean Implements _ISPDrawSPecial.Filled
    Get

    End Get
    Set(Value As Boolean)

    End Set
  End Property
  Private m_Highlight As Boolean
  ''' <summary>
  ''' Of the drawing interface's properties, only the highlight state is kept, in m_Highlight, which
  ''' starts False until a caller sets it.
  ''' </summary>
  Private Property _ISPDrawSpecial_Highlight() As Boolean Implements _ISPDrawSPecial.Highlight
    Get
      Return m_Highlight
    End Get
    Set(Value As Boolean)
      m_Highlight = Value
    End Set
  End Property
  Property TubelineNumber() As Short
    Get
      TubelineNumber = m_TubelineNumber
    End Get
    Set(Value As Short)
      m_TubelineNumber = Value
    End Set
  End Property
  Property TubelineIndex() As Short
    Get
      TubelineIndex = m_TubelineIndex
    End Get
    Set(Value As Short)
      m_TubelineIndex = Value
    End Set
  End Property
  Property TubelineX() As Double
    Get
      TubelineX = m_TubelineX
    End Get
    Set(Value As Double)
      m_TubelineX = Value
    End Set
  End Property
  Property TubelineY() As Double
    Get
      TubelineY = m_TubelineY
    End Get
    Set(Value As Double)
      m_TubelineY = Value
    End Set
  End Property

End Class
