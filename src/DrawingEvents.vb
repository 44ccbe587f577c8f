'______________________________________________________________________________
<System.Runtime.InteropServices.ProgId("DimensionChangedEventArgs_NET.DimensionChangedEventArgs")> Public NotInheritable Class DimensionChangedEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Public writable fields, so a handler can overwrite Ident, Value or ReRun directly on the
    ''' args object it receives.
    ''' </summary>
    Public Ident As String
    Public Value As Single
    Public ReRun As Boolean
    ''' <summary>
    ''' The ByRef parameters are only copied into the fields, so once the constructor returns, a
    ''' handler's change to a field does not reach the raiser's variables; the raiser has to read
    ''' the fields back from this object.
    ''' </summary>
    Public Sub New(ByRef Ident As String, ByRef Value As Single, ByRef ReRun As Boolean)
        Me.Ident = Ident
        Me.Value = Value
        Me.ReRun = ReRun
    End Sub

End Class
'______________________________________________________________________________
<System.Runtime.InteropServices.ProgId("OLECompleteDragEventArgs_NET.OLECompleteDragEventArgs")> Public NotInheritable Class OLECompleteDragEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Drag effect as a plain Integer, stored without any range or flag check.
    ''' </summary>
    Public Effect As Integer
    Public Sub New(ByRef Effect As Integer)
        MyBase.New()
        Me.Effect = Effect
    End Sub
End Class
'______________________________________________________________________________
<System.Runtime.InteropServices.ProgId("OLEStartDragEventArgs_NET.OLEStartDragEventArgs")> Public NotInheritable Class OLEStartDragEventArgs
    Inherits EventArgs
    Public Data As System.Windows.DataObject
    ''' <summary>
    ''' Copied as a plain Integer, independent of Data; nothing here ties the allowed effects to the
    ''' formats Data holds.
    ''' </summary>
    Public AllowedEffects As Integer
    ''' <summary>
    ''' Data holds a reference, so a handler that adds formats to it changes the same DataObject the
    ''' raiser passed, while assigning a new object to the field affects only this instance.
    ''' </summary>
    Public Sub New(ByRef Data As System.Windows.DataObject, ByRef AllowedEffects As Integer)
        Me.Data = Data
        Me.AllowedEffects = AllowedEffects
    End Sub

End Class

'______________________________________________________________________________
<System.Runtime.InteropServices.ProgId("ExcelEnabledEventArgs_NET.ExcelEnabledEventArgs")> Public NotInheritable Class ExcelEnabledEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Handlers may read or overwrite Enabled; the value passed in is only its starting state.
    ''' </summary>
    Public Enabled As Boolean
    Public Sub New(ByRef Enabled As Boolean)
        MyBase.New()
        Me.Enabled = Enabled
    End Sub
End Class
'______________________________________________________________________________
<System.Runtime.InteropServices.ProgId("TubeLayoutComponentHighLightedEventArgs_NET.TubeLayoutComponentHighLightedEventArgs")> Public NotInheritable Class TubeLayoutComponentHighLightedEventArgs
    Inherits EventArgs
    Public sTubeLayoutCategory As STDrawings.TubeLayoutCategory
    ''' <summary>
    ''' Stored as given; nothing here checks that iIndex lies within the range of the category.
    ''' </summary>
    Public iIndex As Short
    Public bState As Boolean
    Public Sub New(ByRef sTubeLayoutCategory As STDrawings.TubeLayoutCategory, ByRef iIndex As Short, ByRef bState As Boolean)
        MyBase.New()
        Me.sTubeLayoutCategory = sTubeLayoutCategory
        Me.iIndex = iIndex
        Me.bState = bState
    End Sub
End Class
'______________________________________________________________________________
<System.Runtime.InteropServices.ProgId("AspectRatioChangedEventArgs_NET.AspectRatioChangedEventArgs")> Public NotInheritable Class AspectRatioChangedEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Zero or negative ratios are stored unchanged, with no check.
    ''' </summary>
    Public NewAspectRatio As Single
    Public Sub New(ByRef NewAspectRatio As Single)
        MyBase.New()
        Me.NewAspectRatio = NewAspectRatio
    End Sub
End Class
'______________________________________________________________________________
<System.Runtime.InteropServices.ProgId("ShowComponentInputFormEventArgs_NET.ShowComponentInputFormEventArgs")> Public NotInheritable Class ShowComponentInputFormEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Nothing or an empty name is accepted and stored as is.
    ''' </summary>
    Public sComponentName As String
    Public Sub New(ByRef sComponentName As String)
        MyBase.New()
        Me.sComponentName = sComponentName
    End Sub
End Class
'______________________________________________________________________________
<System.Runtime.InteropServices.ProgId("MouseClickEventArgs_NET.MouseClickEventArgs")> Public NotInheritable Class MouseClickEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' Button code copied unchanged as a Short.
    ''' </summary>
    Public Button As Short
    Public Sub New(ByRef Button As Short)
        MyBase.New()
        Me.Button = Button
    End Sub
End Class
'______________________________________________________________________________
