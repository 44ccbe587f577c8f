''' <summary>
''' Implements _ISPDrawSpecial with empty property bodies: Highlight and Filled always read False,
''' FillColour always reads 0, and any value assigned to them is discarded.
''' </summary>
<System.Runtime.InteropServices.ProgId("ISPDrawSpecial_NET.ISPDrawSpecial")> Public Class ISPDrawSpecial
    'This interface is incorporated to help clients call the draw routine of the component

    Implements _ISPDrawSpecial


    Public Property Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property

    Public Property Filled() As Boolean Implements _ISPDrawSpecial.Filled
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property

    ''' <summary>
    ''' The 0 it returns comes from the Integer default, not from a stored colour.
    ''' </summary>
    Public Property FillColour() As Integer Implements _ISPDrawSpecial.FillColour
        Get
            
        End Get
        Set(ByVal Value As Integer)
            
        End Set
    End Property
End Class
