' Shows the messages held by an error object that must be passed in through SpExchErrors before
' the window loads. On Loaded, messages 1 to NumberOfMessages each add a new line to Text1 that
' joins ErrMess columns 1 and 2, and zero messages leave Text1 unchanged. Closed drops the
' reference.
Imports System.Windows

Public Class ErrorMessages
    Private ExchErrors As Object
    Private Sub Errmess_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim Sigh As String = vbCrLf
        Dim Space10 As String = "          "
        Dim Index As Short
        If ExchErrors.NumberOfMessages <> 0 Then
            For Index = 1 To ExchErrors.NumberOfMessages
                Text1.Text = Text1.Text + Sigh + ExchErrors.ErrMess(Index, 1) + ExchErrors.ErrMess(Index, 2)
            Next
        Else
            Exit Sub
        End If
    End Sub
    Private Sub Errmess_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed
        ExchErrors = Nothing
    End Sub

    Public WriteOnly Property SpExchErrors() As Object
        Set(ByVal pValue As Object)
            ExchErrors = pValue
        End Set
    End Property

End Class
