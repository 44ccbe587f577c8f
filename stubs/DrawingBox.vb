' Stand-in for the host's drawing controls, written from the callers in src/: DrawingBox, a WPF
' element that shows the picture handed to it by the renderer stand-in (EDRDraw.vb) and offers
' the picture-box members the files use, and ZoomableDiagram, which holds one DrawingBox and
' raises its zoom event.
Imports System.Globalization
Imports System.IO
Imports System.Printing
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports ATVDrawUtils

Namespace BelneLia.EDR.Drawing

    Public Enum LineMode
        Hollow
        Filled
    End Enum

    Public Enum FileType
        BMP
        GIF
        JPG
        PNG
        TIF
        WMP
    End Enum

    ''' <summary>
    ''' Shows one picture (the entities kept by EDRDraw, each mapped from its drawing window onto the
    ''' picture rectangle) and what Line and Circle add. The scale follows the picture box: ScaleMode
    ''' 0 is the user scale set by Scale over the client rectangle, 1 twips, 2 points, 3 pixels
    ''' (device-independent), 4 characters, 5 inches, 6 mm, 7 cm.
    ''' </summary>
    Public Class DrawingBox
        Inherits Canvas

        Public Enum DrawingOrientation
            edPortrait
            edLandscape
        End Enum

        Private Class Mark
            Public Box As Rect
            Public Filled As Boolean
        End Class

        Private m_Picture As IList(Of DrawingEntity)
        Private m_PictureRect As Rect = Rect.Empty
        Private ReadOnly m_Marks As New List(Of Mark)
        Private m_ScaleMode As Short = 3
        Private m_ScaleLeft, m_ScaleTop, m_ScaleWidth, m_ScaleHeight As Double
        Private m_Zoom As Double = 1

        Friend Event ZoomChanged(oldZoomFactor As Double, newZoomFactor As Double)

        Public Sub New()
            Background = Brushes.White
            ClipToBounds = True
        End Sub

        Public Property AutoRedraw As Boolean
        Public Property CurrentZoomFactor As Double = 1
        Public Property PreviousZoomFactor As Double = 1
        ''' <summary>The size the picture takes in the box; 0 uses the whole box.</summary>
        Public Property DiagramWidth As Double
        Public Property DiagramHeight As Double
        ''' <summary>6 (invert): Line toggles its box, so drawing the same box twice removes it.</summary>
        Public Property DrawMode As Integer = 13
        Public Property DrawWidth As Integer = 1
        Public Property FillColor As Color = Colors.White
        Public Property IsPrinting As Boolean
        Public Property PreferredAspectRatio As Double

        ''' <summary>The area the picture and the user scale cover: DiagramWidth by DiagramHeight, or the whole box.</summary>
        Public ReadOnly Property ClientRectangle As Rect
            Get
                If DiagramWidth > 0 AndAlso DiagramHeight > 0 Then Return New Rect(0, 0, DiagramWidth, DiagramHeight)
                Return New Rect(0, 0, ActualWidth, ActualHeight)
            End Get
        End Property

#Region " Scale "

        Public Property ScaleMode As Short
            Get
                Return m_ScaleMode
            End Get
            Set(value As Short)
                m_ScaleMode = value
            End Set
        End Property

        Public ReadOnly Property ScaleLeft As Double
            Get
                Return If(m_ScaleMode = 0, m_ScaleLeft, 0)
            End Get
        End Property

        Public ReadOnly Property ScaleTop As Double
            Get
                Return If(m_ScaleMode = 0, m_ScaleTop, 0)
            End Get
        End Property

        ''' <summary>Sets the user scale: (left, top) is the client rectangle's top-left corner, (right, bottom) its bottom-right.</summary>
        Public Sub Scale(left As Double, top As Double, right As Double, bottom As Double)
            m_ScaleLeft = left
            m_ScaleTop = top
            m_ScaleWidth = right - left
            m_ScaleHeight = bottom - top
            m_ScaleMode = 0
        End Sub

        ' Units of a scale mode per device-independent pixel.
        Private Function UnitsPerPixel(mode As Integer, horizontal As Boolean) As Double
            Select Case mode
                Case 0
                    Dim size = If(horizontal, ClientRectangle.Width, ClientRectangle.Height)
                    Dim span = If(horizontal, m_ScaleWidth, m_ScaleHeight)
                    If span = 0 OrElse size <= 0 Then Return 1
                    Return span / size
                Case 1 : Return 15
                Case 2 : Return 0.75
                Case 4 : Return If(horizontal, 15.0 / 120, 15.0 / 240)
                Case 5 : Return 1.0 / 96
                Case 6 : Return 25.4 / 96
                Case 7 : Return 2.54 / 96
                Case Else : Return 1
            End Select
        End Function

        Public Function ScaleX(value As Double, fromMode As Integer, toMode As Integer) As Double
            Return value / UnitsPerPixel(fromMode, True) * UnitsPerPixel(toMode, True)
        End Function

        Public Function ScaleY(value As Double, fromMode As Integer, toMode As Integer) As Double
            Return value / UnitsPerPixel(fromMode, False) * UnitsPerPixel(toMode, False)
        End Function

        Private Function ToBox(x As Double, y As Double) As Point
            Return New Point((x - ScaleLeft) / UnitsPerPixel(m_ScaleMode, True), (y - ScaleTop) / UnitsPerPixel(m_ScaleMode, False))
        End Function

        Private Function FromBox(p As Point) As Point
            Return New Point(ScaleLeft + p.X * UnitsPerPixel(m_ScaleMode, True), ScaleTop + p.Y * UnitsPerPixel(m_ScaleMode, False))
        End Function

        ''' <summary>The box's offset in its parent, in the current scale mode's units.</summary>
        Public ReadOnly Property Left As Double
            Get
                Return VisualTreeHelper.GetOffset(Me).X * UnitsPerPixel(m_ScaleMode, True)
            End Get
        End Property

        Public ReadOnly Property Top As Double
            Get
                Return VisualTreeHelper.GetOffset(Me).Y * UnitsPerPixel(m_ScaleMode, False)
            End Get
        End Property

        ''' <summary>The mouse position in the current scale.</summary>
        Public ReadOnly Property CurrentMousePosition As Point
            Get
                Return FromBox(Mouse.GetPosition(Me))
            End Get
        End Property

        ''' <summary>The mouse position in the scale of the unzoomed picture (zoom does not change the scale, so the same as CurrentMousePosition).</summary>
        Public ReadOnly Property OrigScaleMousePosition As Point
            Get
                Return FromBox(Mouse.GetPosition(Me))
            End Get
        End Property

#End Region

#Region " Drawing on the box "

        Public Shared Function RGB(red As Integer, green As Integer, blue As Integer) As Integer
            Return (red And &HFF) Or ((green And &HFF) << 8) Or ((blue And &HFF) << 16)
        End Function

        ''' <summary>Draws a box with corners (x1, y1) and (x2, y2) in the current scale.</summary>
        Public Sub Line(x1 As Double, y1 As Double, x2 As Double, y2 As Double, mode As LineMode)
            Dim m As New Mark With {.Box = New Rect(ToBox(x1, y1), ToBox(x2, y2)), .Filled = (mode = LineMode.Filled)}
            If DrawMode = 6 Then
                Dim same = m_Marks.FindIndex(Function(k) k.Box = m.Box AndAlso k.Filled = m.Filled)
                If same >= 0 Then
                    m_Marks.RemoveAt(same)
                    InvalidateVisual()
                    Return
                End If
            End If
            m_Marks.Add(m)
            InvalidateVisual()
        End Sub

        ''' <summary>Adds a circle outline in the current scale and returns the shape.</summary>
        Public Function Circle(x As Double, y As Double, radius As Double, colour As Integer) As System.Windows.Shapes.Ellipse
            Dim centre = ToBox(x, y)
            Dim rx = Math.Abs(radius / UnitsPerPixel(m_ScaleMode, True))
            Dim ry = Math.Abs(radius / UnitsPerPixel(m_ScaleMode, False))
            Dim shape As New System.Windows.Shapes.Ellipse With {
                .Width = 2 * rx, .Height = 2 * ry,
                .Stroke = New SolidColorBrush(ColourFrom(colour)), .StrokeThickness = Math.Max(1, DrawWidth)}
            Canvas.SetLeft(shape, centre.X - rx)
            Canvas.SetTop(shape, centre.Y - ry)
            Children.Add(shape)
            Return shape
        End Function

        ''' <summary>Clears the picture, the boxes and the circles.</summary>
        Public Sub Cls()
            m_Picture = Nothing
            m_Marks.Clear()
            Children.Clear()
            InvalidateVisual()
        End Sub

        Public Sub RefreshDiagramOnSizeChanged()
            InvalidateVisual()
        End Sub

        ''' <summary>Shows a picture in the given rectangle, or over the client rectangle when width or height is 0.</summary>
        Friend Sub ShowPicture(entities As IList(Of DrawingEntity), left As Double, top As Double, width As Double, height As Double)
            m_Picture = entities
            m_PictureRect = If(width > 0 AndAlso height > 0, New Rect(left, top, width, height), Rect.Empty)
            InvalidateVisual()
        End Sub

        ''' <summary>The picture shown has grown.</summary>
        Friend Sub RefreshPicture()
            InvalidateVisual()
        End Sub

#End Region

#Region " Zoom and scroll bars "

        Public ReadOnly Property ScreenCenter As Point
            Get
                Return New Point(ActualWidth / 2, ActualHeight / 2)
            End Get
        End Property

        ''' <summary>Magnifies the box by factor about centre (box units).</summary>
        Public Sub Zoom(factor As Double, centre As Point)
            If factor <= 0 Then Return
            Dim old = m_Zoom
            m_Zoom = factor
            CurrentZoomFactor = factor
            RenderTransform = New ScaleTransform(factor, factor, centre.X, centre.Y)
            If old <> factor Then RaiseEvent ZoomChanged(old, factor)
        End Sub

        Public Sub ResetZoom()
            PreviousZoomFactor = CurrentZoomFactor
            Zoom(1, ScreenCenter)
        End Sub

        ' The zoomed box is clipped by its ZoomableDiagram, not scrolled: no scroll bars to set.
        Public Sub EnableScrollBar(enable As Boolean)
        End Sub

        Public Sub UpdateHorizontalScrollbarInfo()
        End Sub

        Public Sub UpdateVerticalScrollbarInfo()
        End Sub

#End Region

#Region " Save, print, clipboard "

        ''' <summary>The host has no drawing header: every text comes back empty.</summary>
        Public Shared Sub GetDrawingHeaderInformation(ByRef drawingNumber As String, ByRef revisionNumber As String, ByRef drawingTitle As String,
                                                      ByRef subTitle As String, ByRef notToScale As String, ByRef scaleText As String,
                                                      ByRef exceptionText As String, ByRef copyright As String, ByRef approvals As String)
            drawingNumber = "" : revisionNumber = "" : drawingTitle = ""
            subTitle = "" : notToScale = "" : scaleText = ""
            exceptionText = "" : copyright = "" : approvals = ""
        End Sub

        Public Sub Save(fileName As String, type As FileType)
            Dim encoder As BitmapEncoder
            Select Case type
                Case FileType.GIF : encoder = New GifBitmapEncoder()
                Case FileType.JPG : encoder = New JpegBitmapEncoder()
                Case FileType.PNG : encoder = New PngBitmapEncoder()
                Case FileType.TIF : encoder = New TiffBitmapEncoder()
                Case FileType.WMP : encoder = New WmpBitmapEncoder()
                Case Else : encoder = New BmpBitmapEncoder()
            End Select
            encoder.Frames.Add(BitmapFrame.Create(PictureBitmap()))
            Using stream = File.Create(fileName)
                encoder.Save(stream)
            End Using
        End Sub

        Public Sub Print(orientation As DrawingOrientation)
            Dim dialog As New PrintDialog()
            dialog.PrintTicket.PageOrientation = If(orientation = DrawingOrientation.edLandscape, PageOrientation.Landscape, PageOrientation.Portrait)
            If Not dialog.ShowDialog().GetValueOrDefault() Then Return
            ' The picture keeps the client rectangle's proportions on the page.
            Dim area = ClientRectangle
            Dim ratio = If(area.Width > 0 AndAlso area.Height > 0, area.Height / area.Width, 0.75)
            Dim w = dialog.PrintableAreaWidth, h = dialog.PrintableAreaWidth * ratio
            If h > dialog.PrintableAreaHeight Then
                h = dialog.PrintableAreaHeight
                w = h / ratio
            End If
            dialog.PrintVisual(PictureVisual(New Size(w, h)), "Drawing")
        End Sub

        Public Sub PutIntoClipboard()
            Clipboard.SetImage(PictureBitmap())
        End Sub

        ''' <summary>Starts dragging the picture as a bitmap.</summary>
        Public Sub OLEDrag()
            DragDrop.DoDragDrop(Me, New DataObject(DataFormats.Bitmap, PictureBitmap()), DragDropEffects.Copy)
        End Sub

        Private Function PictureVisual(size As Size) As DrawingVisual
            Dim visual As New DrawingVisual()
            Using dc = visual.RenderOpen()
                Dim area As New Rect(0, 0, size.Width, size.Height)
                dc.DrawRectangle(If(Background, Brushes.White), Nothing, area)
                DrawPicture(dc, area)
            End Using
            Return visual
        End Function

        ' The picture at the size of the client rectangle (800 by 600 before the box is laid out).
        Private Function PictureBitmap() As BitmapSource
            Dim area = ClientRectangle
            Dim w = If(area.Width >= 1, area.Width, 800), h = If(area.Height >= 1, area.Height, 600)
            Dim bitmap As New RenderTargetBitmap(CInt(Math.Ceiling(w)), CInt(Math.Ceiling(h)), 96, 96, PixelFormats.Pbgra32)
            bitmap.Render(PictureVisual(New Size(w, h)))
            bitmap.Freeze()
            Return bitmap
        End Function

#End Region

#Region " Rendering "

        Protected Overrides Sub OnRender(dc As DrawingContext)
            MyBase.OnRender(dc)
            DrawPicture(dc, If(m_PictureRect.IsEmpty, ClientRectangle, m_PictureRect))
            Dim outline As New Pen(Brushes.Black, Math.Max(1, DrawWidth)) With {.DashStyle = DashStyles.Dash}
            For Each m In m_Marks
                dc.DrawRectangle(If(m.Filled, New SolidColorBrush(FillColor), Nothing), outline, m.Box)
            Next
        End Sub

        Private Sub DrawPicture(dc As DrawingContext, area As Rect)
            If m_Picture Is Nothing OrElse area.Width <= 0 OrElse area.Height <= 0 Then Return
            For Each e In m_Picture
                DrawEntity(dc, e, area)
            Next
        End Sub

        ' Maps a point from the entity's drawing window onto the area (y runs up in the window, down on screen).
        Private Shared Function MapPoint(w As DrawingWindow, x As Double, y As Double, area As Rect) As Point
            If w Is Nothing OrElse w.Right = w.Left OrElse w.Top = w.Bottom Then Return New Point(area.X + x, area.Y + y)
            Return New Point(area.X + (x - w.Left) / (w.Right - w.Left) * area.Width,
                             area.Y + (w.Top - y) / (w.Top - w.Bottom) * area.Height)
        End Function

        Private Sub DrawEntity(dc As DrawingContext, e As DrawingEntity, area As Rect)
            Dim fill As Brush = Nothing
            Dim closed As Boolean
            Dim pts As New List(Of Point)
            Select Case e.Kind
                Case "LINE", "POLYLINE", "POLYGON"
                    For i As Integer = 0 To e.X.Count - 1
                        pts.Add(MapPoint(e.Window, e.X(i), e.Y(i), area))
                    Next
                    If e.Kind = "POLYGON" Then
                        closed = True
                        fill = BrushFrom(e.BrushColour)
                    End If
                Case "BOX", "FILLEDBOX"
                    If e.X.Count < 2 Then Return
                    pts.Add(MapPoint(e.Window, e.X(0), e.Y(0), area))
                    pts.Add(MapPoint(e.Window, e.X(1), e.Y(0), area))
                    pts.Add(MapPoint(e.Window, e.X(1), e.Y(1), area))
                    pts.Add(MapPoint(e.Window, e.X(0), e.Y(1), area))
                    closed = True
                    If e.Kind = "FILLEDBOX" AndAlso e.FillColour <> "" Then fill = NamedBrush(e.FillColour)
                    If fill Is Nothing Then fill = BrushFrom(e.BrushColour)
                Case "ARC", "ELLIPSE"
                    ' Counterclockwise as seen on screen: clockwise in a mirrored window.
                    Dim reversed = e.Window IsNot Nothing AndAlso e.Window.Mirrored
                    For Each p In DrawingGeometry.Outline(e, reversed)
                        pts.Add(MapPoint(e.Window, p(0), p(1), area))
                    Next
                    If e.Kind = "ELLIPSE" AndAlso DrawingGeometry.Sweep(e.StartAngle, e.EndAngle) >= 360 Then
                        closed = True
                        fill = BrushFrom(e.BrushColour)
                    End If
                Case "TEXT"
                    DrawTextEntity(dc, e, area)
                    Return
            End Select
            If pts.Count < 2 Then Return
            Dim g As New StreamGeometry()
            Using ctx = g.Open()
                ctx.BeginFigure(pts(0), closed, closed)
                ctx.PolyLineTo(pts.GetRange(1, pts.Count - 1), True, False)
            End Using
            g.Freeze()
            dc.DrawGeometry(fill, PenFrom(e), g)
        End Sub

        Private Sub DrawTextEntity(dc As DrawingContext, e As DrawingEntity, area As Rect)
            If e.X.Count < 1 OrElse String.IsNullOrEmpty(e.Text) Then Return
            Dim anchor = MapPoint(e.Window, e.X(0), e.Y(0), area)
            Dim size As Double = 12
            If e.TextHeight > 0 Then
                size = e.TextHeight
                Dim w = e.Window
                If w IsNot Nothing AndAlso w.Top <> w.Bottom Then size = e.TextHeight * area.Height / Math.Abs(w.Top - w.Bottom)
            End If
            Dim text As New FormattedText(e.Text, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface("Arial"),
                                          Math.Max(size, 1), New SolidColorBrush(ColourFrom(e.TextColour)), VisualTreeHelper.GetDpi(Me).PixelsPerDip)
            Dim dx As Double = 0, dy As Double = 0
            Select Case e.HAlign
                Case 6 : dx = -text.Width / 2
                Case 2 : dx = -text.Width
            End Select
            Select Case e.VAlign
                Case 6 : dy = -text.Height / 2
                Case 8 : dy = -text.Height
                Case 24 : dy = -text.Baseline
            End Select
            dc.PushTransform(New RotateTransform(-e.TextRotation, anchor.X, anchor.Y))
            dc.DrawText(text, New Point(anchor.X + dx, anchor.Y + dy))
            dc.Pop()
        End Sub

        Private Shared Function ColourFrom(colour As Integer) As Color
            Return Color.FromRgb(CByte(colour And &HFF), CByte((colour >> 8) And &HFF), CByte((colour >> 16) And &HFF))
        End Function

        Private Shared Function BrushFrom(colour As Integer) As Brush
            If colour < 0 Then Return Nothing
            Return New SolidColorBrush(ColourFrom(colour))
        End Function

        ' A colour name ("grey", "red") or an RGB number; Nothing when neither.
        Private Shared Function NamedBrush(name As String) As Brush
            Dim number As Integer
            If Integer.TryParse(name, number) Then Return BrushFrom(number)
            Try
                Return New SolidColorBrush(CType(ColorConverter.ConvertFromString(name.Replace("grey", "gray").Replace("Grey", "Gray")), Color))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Private Shared Function PenFrom(e As DrawingEntity) As Pen
            If e.PenColour < 0 OrElse e.PenStyle = 5 Then Return Nothing
            Dim result As New Pen(New SolidColorBrush(ColourFrom(e.PenColour)), Math.Max(1, e.PenWidth))
            If e.Dashed Then
                Select Case e.PenStyle
                    Case 2 : result.DashStyle = DashStyles.Dot
                    Case 3 : result.DashStyle = DashStyles.DashDot
                    Case 4 : result.DashStyle = DashStyles.DashDotDot
                    Case Else : result.DashStyle = DashStyles.Dash
                End Select
            End If
            result.Freeze()
            Return result
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Holds one DrawingBox, clipped to its own bounds, and raises ZoomChangedEvent when the box's
    ''' zoom changes (Zoom, ResetZoom, or Ctrl with the mouse wheel).
    ''' </summary>
    Public Class ZoomableDiagram
        Inherits Border

        Private ReadOnly m_Box As New DrawingBox()

        Public Event ZoomChangedEvent(oldZoomFactor As Double, newZoomFactor As Double)

        Public Sub New()
            ClipToBounds = True
            Background = Brushes.White
            Child = m_Box
            AddHandler m_Box.ZoomChanged, AddressOf OnBoxZoomChanged
        End Sub

        Public ReadOnly Property Drawing_Box As DrawingBox
            Get
                Return m_Box
            End Get
        End Property

        Private Sub OnBoxZoomChanged(oldZoomFactor As Double, newZoomFactor As Double)
            RaiseEvent ZoomChangedEvent(oldZoomFactor, newZoomFactor)
        End Sub

    End Class

End Namespace
