''' <summary>
''' Holds a nozzle pad's diameter and thickness, plus the name, density and identification set
''' through _ISPComponent. The size, weight, volume, draw and dimension members do nothing and
''' return zero.
''' </summary>
Friend Class SPNozzlePad
  Implements _ISPComponent

  ''' <summary>
  ''' Diameter and Thickness are stored exactly as assigned, with no range check, so zero or
  ''' negative values are kept; they are the only members callers can reach without an _ISPComponent
  ''' reference.
  ''' </summary>
  Private m_Diameter As Single
  Private m_Thickness As Single
  ''' <summary>
  ''' Name, density and identification start as Nothing, 0 and Nothing until a caller sets them
  ''' through the interface.
  ''' </summary>
  Private m_ComponentName As String
  Private m_Density As Single
  Private m_Weight As Single
  Private m_Volume As Single
  Private m_Identification As String

  Public Property Diameter() As Single
    Get
      Diameter = m_Diameter
    End Get
    Set(ByVal Value As Single)
      m_Diameter = Value
    End Set
  End Property

  Public Property Thickness() As Single
    Get
      Thickness = m_Thickness
    End Get
    Set(ByVal Value As Single)
      m_Thickness = Value
    End Set
  End Property

  ''' <summary>
  ''' Because it is declared Private, this property is reachable only through an _ISPComponent
  ''' reference; the getter returns its value by assigning to the property name.
  ''' </summary>
  Private Property _ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
    Get
      _ISPComponent_ComponentName = m_ComponentName
    End Get
    Set(ByVal Value As String)
      m_ComponentName = Value
    End Set
  End Property

  Private Property _ISPComponent_Density() As Single Implements _ISPComponent.Density
    Get
      _ISPComponent_Density = m_Density
    End Get
    Set(ByVal Value As Single)
      m_Density = Value
    End Set
  End Property

  Private Property _ISPComponent_Identification() As String Implements _ISPComponent.Identification
    Get
      _ISPComponent_Identification = m_Identification
    End Get
    Set(ByVal Value As String)
      m_Identification = Value
    End Set
  End Property

  ''' <summary>
  ''' An empty getter yields Single's default, so the size stays 0 whatever Diameter or Thickness
  ''' hold.
  ''' </summary>
  Private ReadOnly Property _ISPComponent_XSize() As Single Implements _ISPComponent.XSize
    Get

    End Get
  End Property

  Private ReadOnly Property _ISPComponent_YSize() As Single Implements _ISPComponent.YSize
    Get

    End Get
  End Property

  Private Function _ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight

  End Function

  ''' <summary>
  ''' Draws nothing and always returns zero. X and Y are left unchanged.
  ''' </summary>
  Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw

  End Function

  Private Function _ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume

  End Function

  ''' <summary>
  ''' These dimension routines neither reset nor fill in Diameter or Thickness; those keep whatever
  ''' was last assigned.
  ''' </summary>
  Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

  End Function

  Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

  End Function

End Class
