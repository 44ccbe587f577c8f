' Stand-in for the host's drawing API (the renderer EDRDraw and the enums and constants that go
' with it), written from the callers in src/. It keeps what it is asked to draw (lines, arcs,
' ellipses, boxes, polygons, text, each with the current layer, pen, brush and fill colour),
' hands out pen, brush and font handles, shows the picture on the DrawingBox set as its Draw
' target, and writes a DXF file when a DXF drawing is made into a named file.
' Nothing in this file but DrawingBoxBridge names a WPF type, so the renderer runs without WPF.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace ATVDrawUtils

    Public Enum DrawingTextAlign
        TA_LEFT = 0
        TA_CENTER = 6
    End Enum

    Public Enum DrawingTextBkMode
        TRANSPARENT = 1
    End Enum

    Public Enum DrawingPenStyle
        PS_DOT = 2
    End Enum

    Public Enum DrawingColor
        ' Grey, as an RGB integer.
        FCenter = &H808080
    End Enum

    Public Enum ePenStyle
        Solid = 0
    End Enum

    Public Enum eLinestyle
        eSolidline = 0
    End Enum

    Public Enum eColours
        eBlack = 0
    End Enum

    Public Enum eSide
        esAll = 0
    End Enum

    Public Enum eDrawingType
        toHDC = 0
        toMetafile = 1
        ToDXF = 2
    End Enum

    Public Module DrawingConstants
        ' The picture is drawn on the drawing box (no file).
        Public Const Draw_OTMT As eDrawingType = eDrawingType.toHDC
        Public Const Draw_MetaFile As eDrawingType = eDrawingType.toMetafile
    End Module

    ''' <summary>
    ''' The coordinate window set by Define_Mapping: x runs from Left to Right across the output and
    ''' y from Bottom up to Top. Left may exceed Right (a mirrored drawing).
    ''' </summary>
    Public Class DrawingWindow
        Public ReadOnly Property Left As Double
        Public ReadOnly Property Bottom As Double
        Public ReadOnly Property Right As Double
        Public ReadOnly Property Top As Double

        Public Sub New(xLeft As Double, yBottom As Double, xRight As Double, yTop As Double)
            Left = xLeft
            Bottom = yBottom
            Right = xRight
            Top = yTop
        End Sub

        ''' <summary>True when the window turns the drawing over (exactly one axis reversed).</summary>
        Friend ReadOnly Property Mirrored As Boolean
            Get
                Return (Right - Left) * (Top - Bottom) < 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One kept primitive. Kind is LINE (DrawLine and DashLine), ARC, ELLIPSE, BOX, FILLEDBOX,
    ''' POLYGON, POLYLINE or TEXT. X and Y hold the points: the two ends of a line, two corners of
    ''' a box, the vertices of a polygon or polyline, the centre of an arc or ellipse, and the
    ''' anchor of a text (the point its alignment refers to).
    ''' </summary>
    Public Class DrawingEntity
        Public Property Kind As String = ""
        Public Property Layer As Short
        Public ReadOnly Property X As New List(Of Double)
        Public ReadOnly Property Y As New List(Of Double)
        Public Property RadiusX As Double
        Public Property RadiusY As Double
        ''' <summary>Degrees. The curve runs counterclockwise, as seen on the output, from start to end.</summary>
        Public Property StartAngle As Double
        Public Property EndAngle As Double
        Public Property LargeArc As Boolean
        Public Property Dashed As Boolean
        Public Property Text As String = ""
        Public Property TextHeight As Double
        Public Property TextRotation As Double
        ''' <summary>Win32 TA_ values: 0 left, 2 right, 6 centre.</summary>
        Public Property HAlign As Integer
        ''' <summary>0 top, 8 bottom, 24 baseline, 6 middle.</summary>
        Public Property VAlign As Integer
        ''' <summary>RGB integer (red in the low byte); -1 for the null pen.</summary>
        Public Property PenColour As Integer
        Public Property PenWidth As Integer = 1
        Public Property PenStyle As Integer
        ''' <summary>RGB integer of the selected brush; -1 when no brush (hollow).</summary>
        Public Property BrushColour As Integer = -1
        Public Property FillColour As String = ""
        Public Property StrokeColour As String = ""
        Public Property TextColour As Integer
        ''' <summary>The mapping in force when the primitive was drawn (Nothing before any Define_Mapping).</summary>
        Public Property Window As DrawingWindow
    End Class

    Public Class EDRDraw

        Public Enum eColour
            clBlack = 0
            clRed = &HFF
        End Enum

        Private Class DrawObject
            Public Kind As Integer          ' 0 pen, 1 brush, 2 font
            Public Colour As Integer
            Public Width As Integer
            Public Style As Integer
            Public Height As Double
            Public Angle As Double
            Public Stock As Boolean
        End Class

        Private Class Picture
            Public Handle As Integer
            Public FileName As String
            Public Entities As New List(Of DrawingEntity)
            Public FullWindow As DrawingWindow
        End Class

        Private Const PenKind As Integer = 0
        Private Const BrushKind As Integer = 1
        Private Const FontKind As Integer = 2

        ' Handles start high, clear of the small numbers some callers select directly in DXF mode.
        Private m_NextHandle As Integer = 1000
        Private ReadOnly m_Objects As New Dictionary(Of Integer, DrawObject)
        Private ReadOnly m_Stock As New Dictionary(Of Integer, Integer)
        Private ReadOnly m_Pictures As New Dictionary(Of Integer, Picture)
        Private ReadOnly m_Filters As New Dictionary(Of String, Double())
        Private m_Current As Picture
        Private m_Entities As New List(Of DrawingEntity)
        Private m_Mapping As DrawingWindow

        Private m_Pen, m_Brush, m_Font As Integer
        Private m_PenColour As Integer = 0
        Private m_PenWidth As Integer = 1
        Private m_PenStyle As Integer = 0
        Private m_BrushColour As Integer = -1
        Private m_TextColour As Integer = 0
        Private m_HAlign, m_VAlign As Integer

        Public Property DXFLayer As Short
        ''' <summary>Non-zero (-1) while drawing DXF.</summary>
        Public Property DXF As Integer
        Public Property DXFTextHeight As Single
        Public Property DXFTextRot As Single
        Public Property TextHeight As Single
        Public Property TextRotation As Single
        ''' <summary>Colour name ("grey", "red", ...) for filled shapes; "" for none.</summary>
        Public Property FillColour As String = ""
        ''' <summary>Colour name for outlines; "" for the pen colour.</summary>
        Public Property StrokeColour As String = ""
        ''' <summary>When True, DXF coordinates drawn under other mappings are brought into the full diagram's mapping.</summary>
        Public Property ScaleDXFCoordinates As Boolean
        Public Property drawingType As eDrawingType
        ''' <summary>The DrawingBox the picture is shown on; Nothing draws nowhere but keeps the entities.</summary>
        Public Property Draw As Object

        ''' <summary>The entities of the open file, or of the last one when none is open.</summary>
        Public ReadOnly Property Entities As List(Of DrawingEntity)
            Get
                Return m_Entities
            End Get
        End Property

        ''' <summary>The window of the last Define_Mapping (Nothing before the first).</summary>
        Public ReadOnly Property Mapping As DrawingWindow
            Get
                Return m_Mapping
            End Get
        End Property

#Region " Pens, brushes and fonts "

        Private Function NewHandle(obj As DrawObject) As Integer
            m_NextHandle += 1
            m_Objects(m_NextHandle) = obj
            Return m_NextHandle
        End Function

        Public Function PenCreate(style As Integer, width As Integer, colour As Integer) As Integer
            Return NewHandle(New DrawObject With {.Kind = PenKind, .Style = style, .Width = width, .Colour = colour})
        End Function

        Public Function BrushCreate(colour As Object) As Integer
            Return NewHandle(New DrawObject With {.Kind = BrushKind, .Colour = ColourOf(colour)})
        End Function

        ''' <summary>A font of the given height (drawing units) and angle (degrees).</summary>
        Public Function CharSize(height As Double, angle As Double) As Integer
            Return NewHandle(New DrawObject With {.Kind = FontKind, .Height = height, .Angle = angle})
        End Function

        ''' <summary>The handle of a Win32 stock object: 0-4 brushes, 5 null brush, 6-7 pens, 8 null pen, 10-17 fonts.</summary>
        Public Function StockObjectSelect(index As Integer) As Integer
            Dim handle As Integer
            If m_Stock.TryGetValue(index, handle) Then Return handle
            Dim obj As New DrawObject With {.Stock = True}
            Select Case index
                Case 0 : obj.Kind = BrushKind : obj.Colour = &HFFFFFF
                Case 1 : obj.Kind = BrushKind : obj.Colour = &HC0C0C0
                Case 2 : obj.Kind = BrushKind : obj.Colour = &H808080
                Case 3 : obj.Kind = BrushKind : obj.Colour = &H404040
                Case 4 : obj.Kind = BrushKind : obj.Colour = 0
                Case 5 : obj.Kind = BrushKind : obj.Colour = -1
                Case 6 : obj.Kind = PenKind : obj.Colour = &HFFFFFF : obj.Width = 1
                Case 7 : obj.Kind = PenKind : obj.Colour = 0 : obj.Width = 1
                Case 8 : obj.Kind = PenKind : obj.Colour = -1 : obj.Style = 5
                Case 10 To 17 : obj.Kind = FontKind
                Case Else : Return 0
            End Select
            handle = NewHandle(obj)
            m_Stock(index) = handle
            Return handle
        End Function

        ''' <summary>Selects a pen, brush or font; returns the handle selected before of that kind (0 for the default). Unknown handles are ignored.</summary>
        Public Function ObjectSelect(handle As Integer) As Integer
            Dim obj As DrawObject = Nothing
            If Not m_Objects.TryGetValue(handle, obj) Then Return 0
            Dim previous As Integer
            Select Case obj.Kind
                Case PenKind
                    previous = m_Pen : m_Pen = handle
                    m_PenColour = If(obj.Style = 5, -1, obj.Colour)
                    m_PenWidth = obj.Width
                    m_PenStyle = obj.Style
                Case BrushKind
                    previous = m_Brush : m_Brush = handle
                    m_BrushColour = obj.Colour
                Case Else
                    previous = m_Font : m_Font = handle
                    TextHeight = CSng(obj.Height)
                    TextRotation = CSng(obj.Angle)
            End Select
            Return previous
        End Function

        Public Sub ObjectDelete(handle As Integer)
            Dim obj As DrawObject = Nothing
            If m_Objects.TryGetValue(handle, obj) AndAlso Not obj.Stock Then m_Objects.Remove(handle)
        End Sub

        Public Sub SetTextColor(colour As Integer)
            m_TextColour = colour
        End Sub

        ' A colour given as an RGB integer, or as any object with R, G and B (such as a WPF Color).
        Private Shared Function ColourOf(colour As Object) As Integer
            If colour Is Nothing OrElse TypeOf colour Is String Then Return 0
            If TypeOf colour Is IConvertible Then Return CInt(Convert.ToInt64(colour, CultureInfo.InvariantCulture) And &HFFFFFF)
            Dim t As Type = colour.GetType()
            Dim r = t.GetProperty("R"), g = t.GetProperty("G"), b = t.GetProperty("B")
            If r Is Nothing OrElse g Is Nothing OrElse b Is Nothing Then Return 0
            Return CInt(r.GetValue(colour)) Or (CInt(g.GetValue(colour)) << 8) Or (CInt(b.GetValue(colour)) << 16)
        End Function

#End Region

#Region " Primitives "

        Private Function NewEntity(kind As String, dash As Boolean) As DrawingEntity
            Return New DrawingEntity With {
                .Kind = kind, .Layer = DXFLayer, .Window = m_Mapping,
                .PenColour = m_PenColour, .PenWidth = m_PenWidth, .PenStyle = m_PenStyle,
                .Dashed = dash OrElse (m_PenStyle >= 1 AndAlso m_PenStyle <= 4),
                .BrushColour = m_BrushColour, .FillColour = If(FillColour, ""), .StrokeColour = If(StrokeColour, ""),
                .TextColour = m_TextColour}
        End Function

        Private Sub Keep(e As DrawingEntity)
            m_Entities.Add(e)
            If Draw IsNot Nothing AndAlso DrawsOnBox() Then DrawingBoxBridge.Refresh(Draw)
        End Sub

        Private Shared Sub AddPoint(e As DrawingEntity, x As Double, y As Double)
            e.X.Add(x)
            e.Y.Add(y)
        End Sub

        Private Sub KeepTwoPoints(kind As String, dash As Boolean, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            Dim e = NewEntity(kind, dash)
            AddPoint(e, x1, y1)
            AddPoint(e, x2, y2)
            Keep(e)
        End Sub

        Public Sub DrawLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            KeepTwoPoints("LINE", False, x1, y1, x2, y2)
        End Sub

        Public Sub DashLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            KeepTwoPoints("LINE", True, x1, y1, x2, y2)
        End Sub

        ''' <summary>A rectangle between two corners, filled with the selected brush.</summary>
        Public Sub DrawBox(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            KeepTwoPoints("BOX", False, x1, y1, x2, y2)
        End Sub

        ''' <summary>A rectangle filled with FillColour, or else with the selected brush.</summary>
        Public Sub DrawBoxFilled(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            KeepTwoPoints("FILLEDBOX", False, x1, y1, x2, y2)
        End Sub

        ''' <summary>A circular arc; dash non-zero draws it dashed; largeArc tells that it spans over 180 degrees.</summary>
        Public Sub DrawArc(dash As Integer, radius As Double, startAngle As Double, endAngle As Double, xCentre As Double, yCentre As Double, largeArc As Boolean)
            Dim e = NewEntity("ARC", dash <> 0)
            AddPoint(e, xCentre, yCentre)
            e.RadiusX = radius
            e.RadiusY = radius
            e.StartAngle = startAngle
            e.EndAngle = endAngle
            e.LargeArc = largeArc
            Keep(e)
        End Sub

        ''' <summary>An ellipse or elliptic arc with radii along x and y; a full one is filled with the selected brush.</summary>
        Public Sub DrawEllipse(dash As Integer, radiusX As Double, radiusY As Double, startAngle As Double, endAngle As Double, xCentre As Double, yCentre As Double)
            Dim e = NewEntity("ELLIPSE", dash <> 0)
            AddPoint(e, xCentre, yCentre)
            e.RadiusX = radiusX
            e.RadiusY = radiusY
            e.StartAngle = startAngle
            e.EndAngle = endAngle
            Keep(e)
        End Sub

        Private Sub KeepPoints(kind As String, n As Integer, x() As Single, y() As Single)
            Dim e = NewEntity(kind, False)
            Dim count As Integer = Math.Min(n, Math.Min(If(x Is Nothing, 0, x.Length), If(y Is Nothing, 0, y.Length)))
            For i As Integer = 0 To count - 1
                AddPoint(e, x(i), y(i))
            Next
            Keep(e)
        End Sub

        ''' <summary>A closed polygon through the first n points, filled with the selected brush.</summary>
        Public Sub DrawPolygon(n As Integer, x() As Single, y() As Single)
            KeepPoints("POLYGON", n, x, y)
        End Sub

        Public Sub DrawPolyLine(n As Integer, x() As Single, y() As Single)
            KeepPoints("POLYLINE", n, x, y)
        End Sub

        ''' <summary>
        ''' Sets the text alignment for this and later text (hAlign: Win32 TA_ 0 left, 2 right,
        ''' 6 centre; vAlign: 0 top, 8 bottom, 24 baseline, 6 middle, other values top) and writes
        ''' the text in the box between the two points, placed by that alignment. Empty text only
        ''' sets the alignment.
        ''' </summary>
        Public Sub WriteTextAlign(hAlign As Integer, vAlign As Integer, x0 As Double, y0 As Double, x1 As Double, y1 As Double, text As String)
            m_HAlign = hAlign And 6
            m_VAlign = If(vAlign = 6, 6, vAlign And 24)
            If String.IsNullOrEmpty(text) Then Return
            Dim x As Double
            Select Case m_HAlign
                Case 6 : x = (x0 + x1) / 2
                Case 2 : x = Math.Max(x0, x1)
                Case Else : x = Math.Min(x0, x1)
            End Select
            Dim y As Double
            Select Case m_VAlign
                Case 6 : y = (y0 + y1) / 2
                Case 0 : y = Math.Max(y0, y1)
                Case Else : y = Math.Min(y0, y1)
            End Select
            KeepText(x, y, text)
        End Sub

        ''' <summary>Writes text at a point, placed by the alignment last set by WriteTextAlign (top left at first).</summary>
        Public Sub WriteText(x As Double, y As Double, text As String)
            If String.IsNullOrEmpty(text) Then Return
            KeepText(x, y, text)
        End Sub

        Private Sub KeepText(x As Double, y As Double, text As String)
            Dim e = NewEntity("TEXT", False)
            AddPoint(e, x, y)
            e.Text = text
            e.HAlign = m_HAlign
            e.VAlign = m_VAlign
            If IsDXFDrawing() Then
                e.TextHeight = If(DXFTextHeight > 0, DXFTextHeight, TextHeight)
                e.TextRotation = DXFTextRot
            Else
                e.TextHeight = TextHeight
                e.TextRotation = TextRotation
            End If
            Keep(e)
        End Sub

        ''' <summary>Records no logo; returns 0 (no error).</summary>
        Public Function DrawLogo(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Integer
            Return 0
        End Function

#End Region

#Region " Mapping, files and pictures "

        ''' <summary>Sets the drawing's coordinate window: x from xLeft to xRight, y from yBottom up to yTop.</summary>
        Public Sub Define_Mapping(xLeft As Double, yBottom As Double, xRight As Double, yTop As Double)
            m_Mapping = New DrawingWindow(xLeft, yBottom, xRight, yTop)
            If m_Current IsNot Nothing AndAlso m_Current.FullWindow Is Nothing Then m_Current.FullWindow = m_Mapping
        End Sub

        ''' <summary>Takes the current mapping as the full diagram's window (used by ScaleDXFCoordinates).</summary>
        Public Sub RecordFullDiagramSize()
            If m_Current IsNot Nothing Then m_Current.FullWindow = m_Mapping
        End Sub

        ''' <summary>Opens a new picture (a file when a name is given) and returns its handle. Its window is the first Define_Mapping it is given.</summary>
        Public Function CreateFile(Optional fileName As String = Nothing) As Integer
            m_NextHandle += 1
            m_Current = New Picture With {.Handle = m_NextHandle, .FileName = fileName}
            m_Pictures(m_Current.Handle) = m_Current
            m_Entities = m_Current.Entities
            If Draw IsNot Nothing AndAlso DrawsOnBox() Then DrawingBoxBridge.Show(Draw, m_Entities, 0, 0, 0, 0)
            Return m_Current.Handle
        End Function

        ''' <summary>Closes the open picture and returns its handle (0 when none is open). A DXF drawing with a file name is written to that file.</summary>
        Public Function CloseFile() As Integer
            If m_Current Is Nothing Then Return 0
            Dim pic = m_Current
            m_Current = Nothing
            If Not String.IsNullOrEmpty(pic.FileName) AndAlso IsDXFDrawing() Then WriteDXF(pic)
            Return pic.Handle
        End Function

        ''' <summary>Forgets the picture with this handle. Files written to disk stay.</summary>
        Public Sub DeleteFile(handle As Integer)
            If m_Current IsNot Nothing AndAlso m_Current.Handle = handle Then m_Current = Nothing
            m_Pictures.Remove(handle)
        End Sub

        ''' <summary>Shows a picture on the drawing box, in the given rectangle (box units) or, without one, over the box's client rectangle.</summary>
        Public Sub PlayRectangularPicture(box As Object, handle As Integer, Optional width As Double = 0, Optional height As Double = 0, Optional left As Double = 0, Optional top As Double = 0)
            Dim pic As Picture = Nothing
            If box Is Nothing OrElse Not m_Pictures.TryGetValue(handle, pic) Then Return
            DrawingBoxBridge.Show(box, pic.Entities, left, top, width, height)
        End Sub

        ''' <summary>No device contexts here: does nothing and returns 0.</summary>
        Public Function PrintToDeviceContext(hdc As Integer, x As Double, y As Double, width As Double, height As Double, picture As Integer, aspectRatio As Double) As Integer
            Return 0
        End Function

        ''' <summary>Keeps the filter's values; filters change nothing that is drawn.</summary>
        Public Sub DefineFilter(name As String, a As Double, b As Double, c As Double, d As Double, e As Double)
            m_Filters(If(name, "")) = {a, b, c, d, e}
        End Sub

        Public Sub ApplyFilter(name As String)
        End Sub

        Private Function IsDXFDrawing() As Boolean
            Return DXF <> 0 OrElse drawingType = eDrawingType.ToDXF
        End Function

        ' Screen drawing: no file name and not DXF.
        Private Function DrawsOnBox() As Boolean
            Return Not IsDXFDrawing() AndAlso (m_Current Is Nothing OrElse String.IsNullOrEmpty(m_Current.FileName))
        End Function

#End Region

#Region " DXF "

        Private Shared Sub Pair(sb As StringBuilder, code As Integer, value As String)
            sb.Append(code.ToString(CultureInfo.InvariantCulture).PadLeft(3)).Append(vbCrLf).Append(value).Append(vbCrLf)
        End Sub

        Private Shared Sub Pair(sb As StringBuilder, code As Integer, value As Double)
            Pair(sb, code, value.ToString("0.0#########", CultureInfo.InvariantCulture))
        End Sub

        Private Shared Sub Head(sb As StringBuilder, kind As String, e As DrawingEntity)
            Pair(sb, 0, kind)
            Pair(sb, 8, e.Layer.ToString(CultureInfo.InvariantCulture))
        End Sub

        Private Shared Sub DxfLine(sb As StringBuilder, e As DrawingEntity, x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            Head(sb, "LINE", e)
            Pair(sb, 10, x1) : Pair(sb, 20, y1) : Pair(sb, 30, 0.0)
            Pair(sb, 11, x2) : Pair(sb, 21, y2) : Pair(sb, 31, 0.0)
        End Sub

        Private Shared Sub DxfChain(sb As StringBuilder, e As DrawingEntity, xs As List(Of Double), ys As List(Of Double), closed As Boolean)
            For i As Integer = 0 To xs.Count - 2
                DxfLine(sb, e, xs(i), ys(i), xs(i + 1), ys(i + 1))
            Next
            If closed AndAlso xs.Count > 2 Then DxfLine(sb, e, xs(xs.Count - 1), ys(xs.Count - 1), xs(0), ys(0))
        End Sub

        ''' <summary>Writes the picture's entities as a plain ASCII DXF (ENTITIES section only).</summary>
        Private Sub WriteDXF(pic As Picture)
            Dim sb As New StringBuilder()
            Pair(sb, 0, "SECTION")
            Pair(sb, 2, "ENTITIES")
            For Each e In pic.Entities
                WriteDXFEntity(sb, e, pic.FullWindow)
            Next
            Pair(sb, 0, "ENDSEC")
            Pair(sb, 0, "EOF")
            File.WriteAllText(pic.FileName, sb.ToString(), Encoding.ASCII)
        End Sub

        Private Sub WriteDXFEntity(sb As StringBuilder, e As DrawingEntity, full As DrawingWindow)
            ' x' = ox + sx * x, y' = oy + sy * y: identity, or the entity's window onto the full one.
            Dim sx As Double = 1, sy As Double = 1, ox As Double = 0, oy As Double = 0
            Dim w = e.Window
            If ScaleDXFCoordinates AndAlso w IsNot Nothing AndAlso full IsNot Nothing AndAlso w IsNot full _
               AndAlso w.Right <> w.Left AndAlso w.Top <> w.Bottom Then
                sx = (full.Right - full.Left) / (w.Right - w.Left)
                sy = (full.Top - full.Bottom) / (w.Top - w.Bottom)
                ox = full.Left - w.Left * sx
                oy = full.Bottom - w.Bottom * sy
            End If
            Dim xs As New List(Of Double), ys As New List(Of Double)
            For i As Integer = 0 To e.X.Count - 1
                xs.Add(ox + sx * e.X(i))
                ys.Add(oy + sy * e.Y(i))
            Next

            Select Case e.Kind
                Case "LINE"
                    If xs.Count >= 2 Then DxfLine(sb, e, xs(0), ys(0), xs(1), ys(1))
                Case "BOX", "FILLEDBOX"
                    If xs.Count >= 2 Then
                        DxfChain(sb, e, New List(Of Double) From {xs(0), xs(1), xs(1), xs(0)},
                                 New List(Of Double) From {ys(0), ys(0), ys(1), ys(1)}, True)
                    End If
                Case "POLYGON"
                    DxfChain(sb, e, xs, ys, True)
                Case "POLYLINE"
                    DxfChain(sb, e, xs, ys, False)
                Case "ARC", "ELLIPSE"
                    If xs.Count < 1 Then Return
                    Dim rx = Math.Abs(e.RadiusX * sx), ry = Math.Abs(e.RadiusY * sy)
                    Dim full360 = DrawingGeometry.Sweep(e.StartAngle, e.EndAngle) >= 360
                    If Math.Abs(rx - ry) <= 0.000001 * Math.Max(rx, 1) Then
                        If full360 Then
                            Head(sb, "CIRCLE", e)
                            Pair(sb, 10, xs(0)) : Pair(sb, 20, ys(0)) : Pair(sb, 30, 0.0) : Pair(sb, 40, rx)
                        Else
                            Head(sb, "ARC", e)
                            Pair(sb, 10, xs(0)) : Pair(sb, 20, ys(0)) : Pair(sb, 30, 0.0) : Pair(sb, 40, rx)
                            Pair(sb, 50, DrawingGeometry.MirrorAngle(e.StartAngle, sx < 0, sy < 0))
                            Pair(sb, 51, DrawingGeometry.MirrorAngle(e.EndAngle, sx < 0, sy < 0))
                        End If
                    Else
                        ' An ellipse with unequal radii goes out as short lines.
                        Dim px As New List(Of Double), py As New List(Of Double)
                        For Each p In DrawingGeometry.Outline(e, (sx < 0) Xor (sy < 0))
                            px.Add(ox + sx * p(0))
                            py.Add(oy + sy * p(1))
                        Next
                        DxfChain(sb, e, px, py, False)
                    End If
                Case "TEXT"
                    If xs.Count < 1 Then Return
                    Dim h = Math.Abs(e.TextHeight * sy)
                    If h <= 0 Then h = 2.5
                    Dim horizontal = If(e.HAlign = 6, 1, If(e.HAlign = 2, 2, 0))
                    Dim vertical As Integer
                    Select Case e.VAlign
                        Case 8 : vertical = 1
                        Case 6 : vertical = 2
                        Case 24 : vertical = 0
                        Case Else : vertical = 3
                    End Select
                    Head(sb, "TEXT", e)
                    Pair(sb, 10, xs(0)) : Pair(sb, 20, ys(0)) : Pair(sb, 30, 0.0)
                    Pair(sb, 40, h)
                    Pair(sb, 1, e.Text.Replace(vbCr, " ").Replace(vbLf, " "))
                    If e.TextRotation <> 0 Then Pair(sb, 50, CDbl(e.TextRotation))
                    If horizontal <> 0 Then Pair(sb, 72, horizontal.ToString(CultureInfo.InvariantCulture))
                    If vertical <> 0 Then Pair(sb, 73, vertical.ToString(CultureInfo.InvariantCulture))
                    If horizontal <> 0 OrElse vertical <> 0 Then
                        Pair(sb, 11, xs(0)) : Pair(sb, 21, ys(0)) : Pair(sb, 31, 0.0)
                    End If
            End Select
        End Sub

#End Region

    End Class

    ''' <summary>Arc and ellipse arithmetic shared by the renderer and the drawing box.</summary>
    Friend Module DrawingGeometry

        ''' <summary>The counterclockwise sweep from start to end, in (0, 360]; equal angles give a full turn.</summary>
        Friend Function Sweep(startAngle As Double, endAngle As Double) As Double
            Dim s = endAngle - startAngle
            If Math.Abs(s) >= 360 Then Return 360
            s = s Mod 360
            If s <= 0 Then s += 360
            Return s
        End Function

        Friend Function MirrorAngle(angle As Double, mirrorX As Boolean, mirrorY As Boolean) As Double
            If mirrorX Then angle = 180 - angle
            If mirrorY Then angle = -angle
            Return angle
        End Function

        ''' <summary>
        ''' Points along an arc or ellipse in drawing units. It runs counterclockwise from the start
        ''' angle to the end angle, or clockwise when the output turns the drawing over (reversed).
        ''' </summary>
        Friend Function Outline(e As DrawingEntity, reversed As Boolean) As List(Of Double())
            Dim pts As New List(Of Double())
            If e.X.Count < 1 Then Return pts
            Dim span As Double = If(reversed, Sweep(e.EndAngle, e.StartAngle), Sweep(e.StartAngle, e.EndAngle))
            Dim direction As Double = If(reversed, -1, 1)
            Dim n As Integer = Math.Max(8, CInt(Math.Ceiling(span / 5)))
            For i As Integer = 0 To n
                Dim a = (e.StartAngle + direction * span * i / n) * Math.PI / 180
                pts.Add({e.X(0) + e.RadiusX * Math.Cos(a), e.Y(0) + e.RadiusY * Math.Sin(a)})
            Next
            Return pts
        End Function

    End Module

    ''' <summary>The one place where the renderer touches the drawing box (a WPF element).</summary>
    Friend Module DrawingBoxBridge

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub Show(box As Object, entities As List(Of DrawingEntity), left As Double, top As Double, width As Double, height As Double)
            Dim target = TryCast(box, BelneLia.EDR.Drawing.DrawingBox)
            If target IsNot Nothing Then target.ShowPicture(entities, left, top, width, height)
        End Sub

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub Refresh(box As Object)
            Dim target = TryCast(box, BelneLia.EDR.Drawing.DrawingBox)
            If target IsNot Nothing Then target.RefreshPicture()
        End Sub

    End Module

End Namespace
