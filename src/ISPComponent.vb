''' <summary>
''' Implements the _ISPComponent interface with members that have empty bodies, so each call returns
''' without doing any work. Functions and getters fall back to Visual Basic defaults: numeric
''' results are 0 and string properties return Nothing. Each setter discards its value.
''' </summary>
<System.Runtime.InteropServices.ProgId("ISPComponent_NET.ISPComponent")> Public Class ISPComponent
    'This interface is incorporated to help clients call the draw routine of the component

    Implements _ISPComponent

    ''' <summary>
    ''' X and Y are passed ByRef but never assigned, so the caller's values stay unchanged and the
    ''' result is 0.
    ''' </summary>
    Public Function Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw
    End Function
    ReadOnly Property XSize() As Single Implements _ISPComponent.XSize
        Get
        End Get
    End Property
    ReadOnly Property YSize() As Single Implements _ISPComponent.YSize
        Get
        End Get
    End Property
    Public Property Density() As Single Implements _ISPComponent.Density
        Get        
        End Get
        Set(ByVal Value As Single)        
        End Set
    End Property
    ''' <summary>
    ''' A value set here is not kept, and the getter still returns Nothing.
    ''' </summary>
    Public Property ComponentName() As String Implements _ISPComponent.ComponentName
        Get        
        End Get
        Set(ByVal Value As String)        
        End Set
    End Property
    Public Property Identification() As String Implements _ISPComponent.Identification
        Get        
        End Get
        Set(ByVal Value As String)        
        End Set
    End Property
    Public Function InternalVolume() As Single Implements _ISPComponent.InternalVolume
    End Function
    Public Function ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
    End Function
    Public Function UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions
    End Function
    Public Function RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions
    End Function
End Class
