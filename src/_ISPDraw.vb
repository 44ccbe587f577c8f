''' <summary>
''' Declares two contracts: Draw with a selectable DrawingView, and highlight and fill-colour
''' settings.
''' </summary>
Public Interface _ISPDraw
    Function Draw() As Integer


    Property DrawingView As STDrawings.eComponentDrawingView

End Interface

Public Interface _ISPDrawSpecial

    Property Highlight As Boolean
    Property Filled As Boolean

    Property FillColour As Integer

End Interface
