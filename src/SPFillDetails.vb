''' <summary>
''' Holds an X and Y coordinate pair with an Integer colour value.
''' </summary>
Friend Class SPFillDetails
    Public Property X As Single
    Public Property Y As Single
    Public Property Colour As Integer
End Class
