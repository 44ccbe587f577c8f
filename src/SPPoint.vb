''' <summary>
''' A plain X, Y pair, used for example as one vertex of a shroud outline.
''' </summary>
Friend Class SPPoint

  'Local variable(s) to hold property value(s)
  Private m_X As Single 'local copy
  Private m_Y As Single 'local copy
  '**********Public Properties********************

  Public Property X() As Single
    Get
      X = m_X
    End Get
    Set(ByVal Value As Single)
      m_X = Value
    End Set
  End Property


  Public Property Y() As Single
    Get
      Y = m_Y
    End Get
    Set(ByVal Value As Single)
      m_Y = Value
    End Set
  End Property


End Class
