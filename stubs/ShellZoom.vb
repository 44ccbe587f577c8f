' Stand-in for the host shell's zoom interface and its event, which the host program hands in
' when it embeds the control. Written from the members that STDrawings implements.

Namespace BelneLia.EDR.Infrastructure.Events

    ''' <summary>Carries the new zoom factor of a ShellZoomChanged event.</summary>
    Public Class ShellZoomChangedEventArgs
        Inherits EventArgs

        Public ReadOnly Property NewZoomFactor As Double

        Public Sub New(newZoomFactor As Double)
            Me.NewZoomFactor = newZoomFactor
        End Sub
    End Class

End Namespace

Namespace BelneLia.EDR.Infrastructure.Interfaces

    Public Delegate Sub ShellZoomChangedEventHandler(sender As Object, e As Events.ShellZoomChangedEventArgs)

    ''' <summary>A view that the shell can zoom.</summary>
    Public Interface IShellZoomable
        ReadOnly Property SupportsZoom As Boolean
        Property Editable As Boolean
        Sub Zoom(oldValue As Double, newValue As Double)
        Sub ZoomToFit()
        Function GetCurrentZoomFactor() As Double
        Event ShellZoomChanged As ShellZoomChangedEventHandler
    End Interface

End Namespace
