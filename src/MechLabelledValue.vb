' Stores a label with a value, raising ValueChanged when the value's type or contents change, or
' on request.
Option Explicit On

<System.Runtime.InteropServices.ProgId("MechLabelledValue_NET.MechLabelledValue")>
Public Class MechLabelledValue

    Public sLabel As String
    Private m_vValue As Object
    Public Event ValueChanged(ByRef vNewVal As Object)
    Property vValue() As Object
        Get
            vValue = m_vValue
        End Get
        Set(ByVal Value As Object)
            ' A type change fires even if contents compare equal, such as Integer 1 to String "1";
            ' OrElse then skips the value comparison.
            If VarType(Value) <> VarType(m_vValue) OrElse Value <> m_vValue Then
                m_vValue = Value
                RaiseEvent ValueChanged(m_vValue)
            End If
        End Set
    End Property
    Public Sub RaiseModifiedEvent()
        RaiseEvent ValueChanged(m_vValue)
    End Sub
End Class
