''' <summary>
''' Holds the diameter and thickness of a nozzle reinforcing pad as two unchecked single-precision
''' values that start at zero, exposed under a COM ProgId.
''' </summary>
<System.Runtime.InteropServices.ProgId("NozzlePadProperties_NET.NozzlePadProperties")>
Public Class NozzlePadProperties
    Private m_ReinforcingPadDiameter As Single
    Private m_ReinforcingPadThickness As Single

    Public Property ReinforcingPadDiameter() As Single
        Get
            ReinforcingPadDiameter = m_ReinforcingPadDiameter
        End Get
        Set(ByVal Value As Single)
            m_ReinforcingPadDiameter = Value
        End Set
    End Property

    Public Property ReinforcingPadThickness() As Single
        Get
            ReinforcingPadThickness = m_ReinforcingPadThickness
        End Get
        Set(ByVal Value As Single)
            m_ReinforcingPadThickness = Value
        End Set
    End Property
End Class
