''' <summary>
''' Holds a single constant, the application title, visible throughout the assembly.
''' </summary>
Friend Module Intout
    Public Const sTitle = "Exchanger Design Studio"
End Module
