''' <summary>
''' Contract for drawable exchanger parts: Draw takes the position by reference, and each part
''' reports weight, internal volume, density, name and identification.
''' </summary>
Public Interface _ISPComponent

    Function Draw(ByRef X As Single, ByRef Y As Single) As Integer
    Function InternalVolume() As Single
    Function ComponentWeight() As Single
    Property ComponentName As String

    Property Density As Single

    ReadOnly Property XSize As Single


    ReadOnly Property YSize As Single

    Property Identification As String


    Function UseDefaultDimensions() As Integer

    Function RestoreDimensions() As Integer
End Interface
