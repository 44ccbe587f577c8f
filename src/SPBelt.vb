Imports System.Runtime.InteropServices

''' <summary>
''' Belt component holding type, outside diameter, width and location. Values are stored as given,
''' with none of the factor-of-1000 scaling used in SPBaffles.
''' </summary>
<ProgId("SPBelt_NET.SPBelt")>
Public Class SPBelt
  Implements _ISPComponent

  Private m_BeltType As Short
  Private m_OutsideDiameter As Single
  Private m_Width As Single
  Private m_Location As Single
  Private m_ComponentName As String
  Private m_Density As Single
  Private m_Weight As Single
  Private m_Volume As Single
  Private m_Identification As String

  ''' <summary>
  ''' BeltType is a plain Short rather than an enum, and the setter does no range check, so any
  ''' Short value is kept.
  ''' </summary>
  Public Property BeltType() As Short
    Get
      BeltType = m_BeltType
    End Get
    Set(ByVal value As Short)
      m_BeltType = value
    End Set
  End Property

  Public Property OutsideDiameter() As Single
    Get
      OutsideDiameter = m_OutsideDiameter
    End Get
    Set(ByVal value As Single)
      m_OutsideDiameter = value
    End Set
  End Property

  ''' <summary>
  ''' Width and OutsideDiameter are independent fields. Nothing compares one against the other or
  ''' against Location.
  ''' </summary>
  Public Property Width() As Single
    Get
      Width = m_Width
    End Get
    Set(ByVal value As Single)
      m_Width = value
    End Set
  End Property

  Public Property Location() As Single
    Get
      Location = m_Location
    End Get
    Set(ByVal value As Single)
      m_Location = value
    End Set
  End Property

  ''' <summary>
  ''' SPBelt has no public ComponentName, so this interface member is the only way to set or read
  ''' the name.
  ''' </summary>
  Private Property _ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
    Get
      _ISPComponent_ComponentName = m_ComponentName
    End Get
    Set(ByVal value As String)
      m_ComponentName = value
    End Set
  End Property

  ''' <summary>
  ''' Density is likewise reachable only through _ISPComponent, and nothing in this class reads it
  ''' for a calculation.
  ''' </summary>
  Private Property _ISPComponent_Density() As Single Implements _ISPComponent.Density
    Get
      _ISPComponent_Density = m_Density
    End Get
    Set(ByVal value As Single)
      m_Density = value
    End Set
  End Property

  ''' <summary>
  ''' Unlike SPBaffles, this class keeps the identification and returns it.
  ''' </summary>
  Private Property _ISPComponent_Identification() As String Implements _ISPComponent.Identification
    Get
      _ISPComponent_Identification = m_Identification
    End Get
    Set(ByVal value As String)
      m_Identification = value
    End Set
  End Property

  ''' <summary>
  ''' XSize and YSize always report 0.
  ''' </summary>
  Private ReadOnly Property _ISPComponent_XSize() As Single Implements _ISPComponent.XSize
    Get
      _ISPComponent_XSize = 0
    End Get
  End Property

  Private ReadOnly Property _ISPComponent_YSize() As Single Implements _ISPComponent.YSize
    Get
      _ISPComponent_YSize = 0
    End Get
  End Property

  Private Function _ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight

  End Function

  Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw

  End Function

  Private Function _ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume

  End Function

  Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

  End Function

  Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

  End Function

End Class

''' <summary>
''' Holds the same four values as SPBelt but without the component interface. Nothing here copies
''' values between the two classes, so each must be set on its own.
''' </summary>
<ProgId("BeltProperties_NET.BeltProperties")>
Public Class BeltProperties

  ''' <summary>
  ''' No defaults are assigned, so a new BeltProperties reads 0 for every value until each one is
  ''' set.
  ''' </summary>
  Private m_BeltType As Short
  Private m_OutsideDiameter As Single
  Private m_Width As Single
  Private m_Location As Single

  Public Property BeltType() As Short
    Get
      BeltType = m_BeltType
    End Get
    Set(ByVal value As Short)
      m_BeltType = value
    End Set
  End Property

  Public Property OutsideDiameter() As Single
    Get
      OutsideDiameter = m_OutsideDiameter
    End Get
    Set(ByVal value As Single)
      m_OutsideDiameter = value
    End Set
  End Property

  Public Property Width() As Single
    Get
      Width = m_Width
    End Get
    Set(ByVal value As Single)
      m_Width = value
    End Set
  End Property

  Public Property Location() As Single
    Get
      Location = m_Location
    End Get
    Set(ByVal value As Single)
      m_Location = value
    End Set
  End Property

End Class
