' Holds an ordered list of points and draws them as a closed outline on the shared drawing held in
' DrawSubroutines.Details. Callers append vertices with AddVertex, then call Draw, which joins
' each point to the next and the last back to the first. The highlight flag set through
' _ISPDrawSpecial picks the pen: the shared red pen when set, otherwise a light grey pen made for
' that call. WallThickness, Diameter and ShroudType are only stored, and Draw reads none of them.
Option Strict On
Imports System.Collections.Generic
Imports ATVDB2Exchanger.ExchangerPackage

Friend Class SPShroud
    Implements _ISPDrawSpecial, System.Collections.IEnumerable
    ''' <summary>
    ''' Created once in the constructor; the order of its points is the order in which Draw joins
    ''' them.
    ''' </summary>
    Private ReadOnly mCol As List(Of SPPoint)
    Private m_WallThickness As Single, m_Diameter As Single, m_Type As ShroudType,
        m_Highlight As Boolean

    Sub New()
        mCol = New List(Of SPPoint)
    End Sub
    Public Property WallThickness() As Single
        Get
            WallThickness = m_WallThickness
        End Get
        Set(ByVal Value As Single)
            m_WallThickness = Value
        End Set
    End Property


    Public Property Diameter() As Single
        Get
            Diameter = m_Diameter
        End Get
        Set(ByVal Value As Single)
            m_Diameter = Value
        End Set
    End Property

    Public Property ShroudType() As ShroudType
        Get
            ShroudType = m_Type
        End Get
        Set(ByVal Value As ShroudType)
            m_Type = Value
        End Set
    End Property

    ''' <summary>
    ''' CShort throws an OverflowException if the list ever holds more than 32767 points.
    ''' </summary>
    Public ReadOnly Property VertexCount() As Short
        Get
            VertexCount = CShort(mCol.Count)
        End Get
    End Property
    Private Property ISPDrawSpecial_FillColour() As Integer Implements _ISPDrawSpecial.FillColour
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    Private Property ISPDrawSpecial_Filled() As Boolean Implements _ISPDrawSpecial.Filled
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private Property ISPDrawSpecial_Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
            ISPDrawSpecial_Highlight = m_Highlight
        End Get
        Set(ByVal Value As Boolean)
            m_Highlight = value
        End Set
    End Property
    Public Function Clear() As Integer

        mCol.Clear()

    End Function
    ''' <summary>
    ''' Index is converted with CInt and used as a zero-based list position, so any index outside 0
    ''' to VertexCount - 1 throws.
    ''' </summary>
    Default Public ReadOnly Property VertexItem(ByVal Index As Object) As SPPoint
        Get
            VertexItem = mCol.Item(CInt(Index))
        End Get
    End Property
    ''' <summary>
    ''' Stores copies of X and Y in a new SPPoint appended at the end; the caller's variables are
    ''' left unchanged.
    ''' </summary>
    Public Function AddVertex(ByRef X As Single, ByRef Y As Single) As Object
        Dim TempPoint As SPPoint
        TempPoint = New SPPoint
        TempPoint.X = X
        TempPoint.Y = Y
        mCol.Add(TempPoint)
        TempPoint = Nothing
    End Function
    Public Function GetEnumerator() As System.Collections.IEnumerator _
       Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator()
    End Function

    Private Sub Class_Terminate()
        'destroy collection when Class is destroyed
        Call Me.Clear()
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate()
        MyBase.Finalize()
    End Sub
    Public Function Draw() As Integer
        Dim TempHandle As Integer
        Dim mehTotalDrawing As ATVDrawUtils.EDRDraw = DrawSubroutines.Details.Drawing
        'Draw lines joining each point in the collection
        Dim For1 As Short, TempPoint As SPPoint, TempPoint2 As SPPoint
        ' In DXF output no pen or brush is selected, and the matching check after drawing skips
        ' the restore, so the grey pen is never created or deleted in that mode.
        If mehTotalDrawing.DXF <> 0 Then GoTo Label100
        If m_Highlight Then

            mehTotalDrawing.ObjectSelect(DrawSubroutines.Details.Pens.RedPen)
            mehTotalDrawing.ObjectSelect(DrawSubroutines.Details.Pens.NullBrush) 'NullBrush
        Else
            ' Set the pen colour - light grey for background
            TempHandle = mehTotalDrawing.PenCreate(CShort(0), CShort(1), CInt(12632256))

            mehTotalDrawing.ObjectSelect(TempHandle)
            mehTotalDrawing.ObjectSelect(DrawSubroutines.Details.Pens.NullBrush)
        End If
Label100:
        'Perform line draw

        If mCol.Count > 0 Then TempPoint = CType(mCol.Item(0), SPPoint)
        ' Joins each point to the one before it, so for points A, B, C this draws A-B then B-C;
        ' with zero or one point the range is empty and nothing is drawn.
        For For1 = 1 To CShort(mCol.Count - 1)
            TempPoint2 = CType(mCol.Item(CInt(For1)), SPPoint)
            mehTotalDrawing.DrawLine(CSng(TempPoint.X), CSng(TempPoint.Y), CSng(TempPoint2.X), CSng(TempPoint2.Y))
            TempPoint = TempPoint2
        Next For1
        ' Closes the outline from the last point back to the first, giving C-A for three points;
        ' with exactly two points the same segment is drawn twice.
        If mCol.Count > 1 Then
            TempPoint2 = CType(mCol.Item(0), SPPoint)

            mehTotalDrawing.DrawLine(CSng(TempPoint.X), CSng(TempPoint.Y), CSng(TempPoint2.X), CSng(TempPoint2.Y))

        End If
        If mehTotalDrawing.DXF <> 0 Then GoTo Label999
        If m_Highlight Then

            mehTotalDrawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
            mehTotalDrawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
        Else

            mehTotalDrawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
            ' The grey pen is deleted only after ThickPen has been selected in its place.
            mehTotalDrawing.ObjectDelete(TempHandle)
            mehTotalDrawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
        End If

Label999:

        mehTotalDrawing = Nothing
        TempPoint = Nothing
        TempPoint2 = Nothing
        Exit Function
    End Function

End Class
