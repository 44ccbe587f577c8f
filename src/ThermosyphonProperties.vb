' Holds the three thermosyphon heights, the liquid surface in the column, the vapour return to the
' column and the exchanger inlet, as plain Single properties with no checks, and exposes them to
' COM under the ProgId on the class.
Imports System.Runtime.InteropServices

''' <summary>
''' The parameterless constructor lets COM clients create it by ProgId; values are stored and
''' returned exactly as given, negatives included.
''' </summary>
<ProgId("ThermosyphonProperties_NET.ThermosyphonProperties")> Public Class ThermosyphonProperties
    Private m_HeightOfLiquidSurfaceInColumn As Single
    Private m_HeightOfVapourReturnToColumn As Single
    Private m_HeightOfExchangerInlet As Single

    Public Sub New()
    End Sub


    Public Property HeightOfLiquidSurfaceInColumn() As Single
        Get
            HeightOfLiquidSurfaceInColumn = m_HeightOfLiquidSurfaceInColumn
        End Get
        Set(ByVal Value As Single)
            m_HeightOfLiquidSurfaceInColumn = Value
        End Set
    End Property

    Public Property HeightOfVapourReturnToColumn() As Single
        Get
            HeightOfVapourReturnToColumn = m_HeightOfVapourReturnToColumn
        End Get
        Set(ByVal Value As Single)
            m_HeightOfVapourReturnToColumn = Value
        End Set
    End Property

    Public Property HeightOfExchangerInlet() As Single
        Get
            HeightOfExchangerInlet = m_HeightOfExchangerInlet
        End Get
        Set(ByVal Value As Single)
            m_HeightOfExchangerInlet = Value
        End Set
    End Property


End Class
