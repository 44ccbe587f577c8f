''' <summary>
''' Draw always returns 0.
''' </summary>
<System.Runtime.InteropServices.ProgId("ISPDraw_NET.ISPDraw")> Public Class ISPDraw

    Implements _ISPDraw
    'This interface is incorporated to help clients call the draw routine of the component

    Public Function Draw() As Integer Implements _ISPDraw.Draw
    End Function

    ''' <summary>
    ''' The setter discards the value, so the getter always returns the enum's zero value.
    ''' </summary>
    Public Property DrawingView() As STDrawings.eComponentDrawingView Implements _ISPDraw.DrawingView
        Get
           
        End Get
        Set(ByVal Value As STDrawings.eComponentDrawingView)
            
        End Set
    End Property
End Class
