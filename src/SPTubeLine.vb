' Represents one straight line of tubes running from (X1, Y1) to (X2, Y2) along the row or column
' set by the owning SPTubes, and draws it through the shared DrawSubroutines.Details drawing.
' Plugged and vibration entries are kept in two dictionaries keyed by PREFIX plus the tube's
' 1-based position on the line. Draw maps each entry to that position and draws it with
' DrawPlugged or DrawVibration in place of the plain circle or the DrawACross cross, then writes
' the drawn centre back onto the entry. The Mark and Unmark methods keep these per-line
' dictionaries in step with caller-supplied collections for the whole layout and with the plug and
' vibration counts on SPTubes. ExchTubes must be set before Draw or the plug methods are called.
Option Strict Off
Option Explicit On

Friend Class SPTubeLine
	Implements _ISPDrawSpecial

    ''' <summary>
    ''' Centre of the first tube on the line; Draw starts here and steps one pitch at a time toward
    ''' (X2, Y2).
    ''' </summary>
    Private m_X1 As Single '/in/
    Public Property X1() As Single
        Get
            X1 = m_X1
        End Get
        Set(value As Single)
            m_X1 = value
        End Set
    End Property

    Private m_Y1 As Single '/in/
    Public Property Y1() As Single
        Get
            Y1 = m_Y1
        End Get
        Set(value As Single)
            m_Y1 = value
        End Set
    End Property

    ''' <summary>
    ''' Centre of the last tube; Draw puts the final tube exactly here rather than at a whole number
    ''' of pitches from the start.
    ''' </summary>
    Private m_X2 As Single '/in/
    Public Property X2() As Single
        Get
            X2 = m_X2
        End Get
        Set(value As Single)
            m_X2 = value
        End Set
    End Property

    Private m_Y2 As Single '/in/
    Public Property Y2() As Single
        Get
            Y2 = m_Y2
        End Get
        Set(value As Single)
            m_Y2 = value
        End Set
    End Property

    Private Property FillColour() As Integer Implements _ISPDrawSpecial.FillColour '/in/
        Get

        End Get
        Set(value As Integer)

        End Set
    End Property

    Private Property Filled() As Boolean Implements _ISPDrawSpecial.Filled '/in/
        Get

        End Get
        Set(value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Line-level highlight. When set, the grey fills for tube-sheet and baffle-window tubes are
    ''' skipped, and DrawPlugged and DrawVibration restore the red pen instead of the thick pen
    ''' after drawing.
    ''' </summary>
    Private m_Highlight As Boolean '/in/
    Private Property Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
            Highlight = m_Highlight
        End Get
        Set(value As Boolean)
            m_Highlight = value
        End Set
    End Property

    Private m_TubePass As Short '/in/
    Public Property TubePass() As Short
        Get
            TubePass = m_TubePass
        End Get
        Set(value As Short)
            m_TubePass = value
        End Set
    End Property

    ''' <summary>
    ''' Owning tube set. Draw reads its orientation, pitch and diameter, and the plug and vibration
    ''' methods adjust its counts.
    ''' </summary>
    Private m_ExchTubes As SPTubes '/in/
    Public Property ExchTubes() As SPTubes
        Get
            ExchTubes = m_ExchTubes
        End Get
        Set(value As SPTubes)
            m_ExchTubes = value
        End Set
    End Property

    ''' <summary>
    ''' Any value above zero widens the range MarkVibrationTube numbers from, from 10–15 to 10–30.
    ''' </summary>
    Private m_Identifier As Short '/in/
    Public Property Identifier() As Short
        Get
            Identifier = m_Identifier
        End Get
        Set(value As Short)
            m_Identifier = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the tube-sheet or baffle-window drawing rules in Draw; other types are drawn by the
    ''' drawing flags only.
    ''' </summary>
    Private m_TubeType As ATVDB2Exchanger.ExchangerPackage.TubeLineType '/in/
    Public Property TubeType() As ATVDB2Exchanger.ExchangerPackage.TubeLineType
        Get
            TubeType = m_TubeType
        End Get
        Set(value As ATVDB2Exchanger.ExchangerPackage.TubeLineType)
            m_TubeType = value
        End Set
    End Property

    ''' <summary>
    ''' Keyed by PREFIX and the tube's TubelineIndex, its 1-based position along this line, so each
    ''' position holds at most one plug.
    ''' </summary>
    Private m_PluggedTubes As Generic.Dictionary(Of String, SPTubePlugged) '/in/
    Public ReadOnly Property PluggedTubes() As Generic.Dictionary(Of String, SPTubePlugged)
        Get
            PluggedTubes = m_PluggedTubes
        End Get
    End Property

    ''' <summary>
    ''' Keyed the same way as the plugged tubes, so each position on the line holds at most one
    ''' vibration entry.
    ''' </summary>
    Private m_VibrationTubes As Generic.Dictionary(Of String, SPTubeVibration) '/in/
    Public ReadOnly Property VibrationTubes() As Generic.Dictionary(Of String, SPTubeVibration)
        Get
            VibrationTubes = m_VibrationTubes
        End Get
    End Property

    ''' <summary>
    ''' Shared key prefix; PREFIX elsewhere refers to this same constant because VB names ignore
    ''' case.
    ''' </summary>
    Const preFIX As String = "Key"

    Private Sub Class_Initialize()
        m_Highlight = False

        m_PluggedTubes = New Generic.Dictionary(Of String, SPTubePlugged)
        m_VibrationTubes = New Generic.Dictionary(Of String, SPTubeVibration)
    End Sub

    ''' <summary>
    ''' Class_Initialize creates both dictionaries here, so they exist before any Mark call or Draw.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

    Private Sub Class_Terminate()
        Dim i As Short

        ' Drops the owner and both dictionaries; after this the Unmark-all methods find Nothing
        ' and do nothing.
        m_ExchTubes = Nothing

        If (m_PluggedTubes.Count > 0) Then
            For i = 1 To m_PluggedTubes.Count Step -1
                m_PluggedTubes.Remove(CStr(i))
            Next
        End If
        m_PluggedTubes = Nothing

        If (m_VibrationTubes.Count > 0) Then
            For i = 1 To m_VibrationTubes.Count Step -1
                m_VibrationTubes.Remove(CStr(i))
            Next
        End If
        m_VibrationTubes = Nothing
    End Sub

    ''' <summary>
    ''' Draws the tubes on the line in three stages: the start tube at (X1, Y1), then intermediate
    ''' tubes stepped by TubePitch while more than one pitch remains, then the end tube at (X2, Y2).
    ''' For example, with X1 = 0, X2 = 3 and pitch 1, it draws at 0; the loop draws at 1 and 2 and
    ''' stops with 1 remaining; then 3 is drawn as position 3 of a computed count of 4. No return
    ''' value is set, so callers get 0.
    ''' </summary>
    Public Function Draw() As Integer
        Dim XS As Single
        Dim YS As Single
        Dim TubeDir As Short
        Dim NumTubes As Short

        'Bug#7472-remove extra tubes drawing.
        Dim fTol As Single

        Dim tmpSPDrawingsSpecials As _ISPDrawSpecial
        Dim NumTubesToDraw As Short
        Dim NumPluggedTubes As Short

        Dim pluggedTubeIndex As Short(), vibrationTubeIndex As Short()
        ' Slot n is nonzero when the tube at 0-based position n has an entry. With slots 0 to
        ' 1000, TubelineIndex must lie between 1 and 1001, or the writes below throw.
        ReDim pluggedTubeIndex(1000), vibrationTubeIndex(1000)

        'Bug#7472-remove extra tubes drawing.
        fTol = 0.0001!
        Dim ThisDrawing As SPDrawingDetails = DrawSubroutines.Details
        With ThisDrawing
            ' Stores each plug's TubelineIndex in slot TubelineIndex - 1. A plug with index 3
            ' marks the third tube (slot 2), and its key is rebuilt later as PREFIX & 3.
            If (m_PluggedTubes.Count > 0) Then
                For NumPluggedTubes = 0 To m_PluggedTubes.Count - 1
                    pluggedTubeIndex(m_PluggedTubes(m_PluggedTubes.Keys(NumPluggedTubes)).TubelineIndex - 1) = m_PluggedTubes(m_PluggedTubes.Keys(NumPluggedTubes)).TubelineIndex
                Next
            End If
            ' Vibration entries are mapped only when tube details are displayed; otherwise their
            ' tubes are drawn as ordinary tubes.
            If (.DrawingFlags.DisplayTubeDetails) Then
                For NumPluggedTubes = 0 To m_VibrationTubes.Count - 1
                    vibrationTubeIndex(m_VibrationTubes(m_VibrationTubes.Keys(NumPluggedTubes)).TubelineIndex - 1) = m_VibrationTubes(m_VibrationTubes.Keys(NumPluggedTubes)).TubelineIndex
                Next
            End If

            NumTubesToDraw = 0
            XS = m_X1
            YS = m_Y1

            ' TubeDir is +1 when the end lies at a larger coordinate on the line's axis and -1
            ' otherwise, so the loop test and the step work in either direction.
            Select Case m_ExchTubes.TubeLineOrientation
                Case mEnums.eTubeLineOrientation.lTLRow
                    If m_X1 > m_X2 Then
                        TubeDir = -1
                    Else
                        TubeDir = 1
                    End If
                Case mEnums.eTubeLineOrientation.lTLColumn
                    If m_Y1 > m_Y2 Then
                        TubeDir = -1
                    Else
                        TubeDir = 1
                    End If
            End Select
            'draw first tube
            If Not (m_Highlight) And (m_TubeType = ATVDB2Exchanger.ExchangerPackage.TubeLineType.pTLTubeSheetTube) Then
                .Drawing.FillColour = "grey"
                If .DXF Then
                Else
                    .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.GreyPen)
                    .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.GreyBrush)
                End If
            End If
            ' A plug or vibration entry replaces the plain tube symbol at this position. Both can
            ' apply to one tube, and each records the drawn centre on its entry.
            If (pluggedTubeIndex(NumTubesToDraw) > 0) Then
                tmpSPDrawingsSpecials = m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw)))

                DrawPlugged((m_ExchTubes.TubeDiameter), m_X1, m_Y1, (tmpSPDrawingsSpecials.Highlight))
                m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw))).TubelineX = m_X1
                m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw))).TubelineY = m_Y1
            End If
            If (vibrationTubeIndex(NumTubesToDraw) > 0) Then
                tmpSPDrawingsSpecials = m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw)))

                DrawVibration((m_ExchTubes.TubeDiameter), m_X1, m_Y1, m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).VibrationIndicator, m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).ResonanceIndicator, (tmpSPDrawingsSpecials.Highlight))
                m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).TubelineX = m_X1
                m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).TubelineY = m_Y1
            End If
            If (vibrationTubeIndex(NumTubesToDraw) = 0 And pluggedTubeIndex(NumTubesToDraw) = 0) Then
                ' The start tube is a cross only when crosses are requested and the line is not a
                ' tube-sheet line; otherwise it is a full circle of the tube diameter.
                If .DrawingFlags.DrawTubesAsCrosses And Not (m_TubeType = ATVDB2Exchanger.ExchangerPackage.TubeLineType.pTLTubeSheetTube) Then
                    DrawACross((m_ExchTubes.TubeDiameter), m_X1, m_Y1)
                Else
                    .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, m_X1, m_Y1)
                End If
            End If

            ' Here NumTubes is a 1-to-4 cycle counter for the baffle-window pattern, not a count.
            ' NumTubesToDraw is the 0-based position of the next tube and so the index into the
            ' slot arrays.
            NumTubes = 2
            NumTubesToDraw = 1
            ' A pitch at or below 0.0001 would barely advance XS or YS, so stepping is skipped and
            ' only the start and end tubes are considered.
            If m_ExchTubes.TubePitch > 0.0001 Then
                ' Loops while the distance still to go, measured in the line's direction, exceeds
                ' one pitch plus fTol. The tolerance stops the loop from placing a tube on the end
                ' point when rounding leaves the remainder a hair above one pitch, because the end
                ' tube is drawn separately below.
                Do While (TubeDir * (X2 - XS) > (fTol + m_ExchTubes.TubePitch) And m_ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow) Or (TubeDir * (Y2 - YS) > (fTol + m_ExchTubes.TubePitch) And m_ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLColumn)
                    Select Case m_ExchTubes.TubeLineOrientation
                        Case mEnums.eTubeLineOrientation.lTLRow
                            XS = XS + TubeDir * m_ExchTubes.TubePitch
                        Case mEnums.eTubeLineOrientation.lTLColumn
                            YS = YS + TubeDir * m_ExchTubes.TubePitch
                    End Select

                    ' On unhighlighted baffle-window lines the cycle counter greys two tubes in
                    ' every four. NumTubes starts at 2, so positions 1 and 2 are grey, 3 and 4 are
                    ' not, and 5 and 6 are grey again.
                    If m_TubeType = ATVDB2Exchanger.ExchangerPackage.TubeLineType.pTLBaffleWindowTube And Not (m_Highlight) Then
                        If NumTubes = 2 Or NumTubes = 3 Then
                            .Drawing.FillColour = "grey"
                            If .DXF Then
                            Else
                                .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.GreyPen)
                                .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.GreyBrush)
                            End If
                        End If
                    End If

                    If (pluggedTubeIndex(NumTubesToDraw) > 0) Then
                        tmpSPDrawingsSpecials = m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw)))

                        DrawPlugged((m_ExchTubes.TubeDiameter), XS, YS, (tmpSPDrawingsSpecials.Highlight))
                        m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw))).TubelineX = XS
                        m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw))).TubelineY = YS
                    End If
                    If (vibrationTubeIndex(NumTubesToDraw) > 0) Then
                        tmpSPDrawingsSpecials = m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw)))

                        DrawVibration((m_ExchTubes.TubeDiameter), XS, YS, m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).VibrationIndicator, m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).ResonanceIndicator, (tmpSPDrawingsSpecials.Highlight))
                        m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).TubelineX = XS
                        m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).TubelineY = YS
                    End If
                    If (vibrationTubeIndex(NumTubesToDraw) = 0 And pluggedTubeIndex(NumTubesToDraw) = 0) Then
                        ' Tube-sheet tubes and the greyed baffle-window tubes are drawn as
                        ' circles. Other tubes follow the drawing flags, checked in the order
                        ' circles, crosses, then circles-and-crosses; with none of these set, no
                        ' symbol is drawn.
                        If (m_TubeType = ATVDB2Exchanger.ExchangerPackage.TubeLineType.pTLTubeSheetTube) Or (m_TubeType = ATVDB2Exchanger.ExchangerPackage.TubeLineType.pTLBaffleWindowTube And (NumTubes = 2 Or NumTubes = 3)) Then
                            .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XS, YS)
                        Else
                            If .DrawingFlags.DrawTubesAsCircles Then
                                .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XS, YS)
                            Else
                                If .DrawingFlags.DrawTubesAsCrosses Then
                                    DrawACross((m_ExchTubes.TubeDiameter), XS, YS)
                                ElseIf .DrawingFlags.DrawTubesAsCirclesAndCrosses Then
                                    ' Draws a circle only when this point matches the line start
                                    ' within 0.0001 on both axes, otherwise a cross.
                                    If Math.Abs(XS - m_X1) < 0.0001 And Math.Abs(YS - m_Y1) < 0.0001 Then
                                        .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XS, YS)
                                    Else
                                        DrawACross((m_ExchTubes.TubeDiameter), XS, YS)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    NumTubes = NumTubes + 1
                    NumTubesToDraw = NumTubesToDraw + 1
                    ' Wraps the cycle counter through 2, 3, 4, 1, 2 and so on to drive the greying
                    ' pattern.
                    If NumTubes > 4 Then
                        NumTubes = 1
                    End If

                    ' Restores the thick pen and white brush after each baffle-window tube, so the
                    ' grey applies only to the tubes chosen above.
                    If m_TubeType = ATVDB2Exchanger.ExchangerPackage.TubeLineType.pTLBaffleWindowTube And Not (m_Highlight) Then
                        .Drawing.FillColour = ""
                        If .DXF Then
                        Else
                            .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                            .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
                        End If
                    End If
                Loop

            End If

            ' Recomputes NumTubes as the real number of tubes on the line: distance over pitch
            ' plus one, rounded to the nearest whole number. A 3-unit line at pitch 1 gives 4.
            If ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then
                NumTubes = CType((Math.Abs(m_X2 - m_X1) / ExchTubes.TubePitch) + 1.0!, Short)
            Else
                NumTubes = CType((Math.Abs(m_Y2 - m_Y1) / ExchTubes.TubePitch) + 1.0!, Short)
            End If

            ' The end tube is drawn only while the next position is within the computed count and
            ' the line holds more than one tube. When X1 = X2 the count is 1, and the start tube
            ' is the only one.
            If (NumTubesToDraw <= NumTubes) AndAlso Not (NumTubes = 1) Then
                If (pluggedTubeIndex(NumTubesToDraw) > 0) Then
                    tmpSPDrawingsSpecials = m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw)))

                    DrawPlugged((m_ExchTubes.TubeDiameter), m_X2, m_Y2, (tmpSPDrawingsSpecials.Highlight))
                    m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw))).TubelineX = m_X2
                    m_PluggedTubes(PREFIX & CStr(pluggedTubeIndex(NumTubesToDraw))).TubelineY = m_Y2
                End If

                If (vibrationTubeIndex(NumTubesToDraw) > 0) Then
                    tmpSPDrawingsSpecials = m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw)))

                    DrawVibration((m_ExchTubes.TubeDiameter), m_X2, m_Y2, m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).VibrationIndicator, m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).ResonanceIndicator, (tmpSPDrawingsSpecials.Highlight))
                    m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).TubelineX = m_X2
                    m_VibrationTubes(PREFIX & CStr(vibrationTubeIndex(NumTubesToDraw))).TubelineY = m_Y2
                End If

                If (vibrationTubeIndex(NumTubesToDraw) = 0 And pluggedTubeIndex(NumTubesToDraw) = 0) Then
                    ' Chooses the end tube's symbol by the same rule as the start tube.
                    If .DrawingFlags.DrawTubesAsCrosses And Not (m_TubeType = ATVDB2Exchanger.ExchangerPackage.TubeLineType.pTLTubeSheetTube) Then
                        DrawACross((m_ExchTubes.TubeDiameter), m_X2, m_Y2)
                    Else
                        .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, m_X2, m_Y2)
                    End If
                End If
            End If

            ' Undoes the grey selection made for the start tube on tube-sheet lines.
            If Not (m_Highlight) And (m_TubeType = ATVDB2Exchanger.ExchangerPackage.TubeLineType.pTLTubeSheetTube) Then
                .Drawing.FillColour = ""
                If .DXF Then
                Else
                    .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickPen)
                    .Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
                End If
            End If
        End With
    End Function

    ''' <summary>
    ''' Draws two strokes through (XS, YS) with the current pen. Each stroke ends half a diameter
    ''' from the centre, split by the sine and cosine of the one fixed angle, so each stroke is one
    ''' diameter long whatever the angle. The second stroke flips the Y offsets, so the two strokes
    ''' cross at the centre. The ByRef arguments are only read.
    ''' </summary>
    Private Function DrawACross(ByRef fDiam As Single, ByRef XS As Single, ByRef YS As Single) As Integer

        Dim XStart As Single
        Dim YStart As Single
        Dim XEnd As Single
        Dim YEnd As Single
        Dim ThisDrawing As SPDrawingDetails = DrawSubroutines.Details

        With ThisDrawing
            XStart = XS - (0.5 * fDiam * System.Math.Sin(0.7853981633974475))
            YStart = YS - (0.5 * fDiam * System.Math.Cos(0.7853981633974475))

            XEnd = XS + (0.5 * fDiam * System.Math.Sin(0.7853981633974475))
            YEnd = YS + (0.5 * fDiam * System.Math.Cos(0.7853981633974475))
            .Drawing.DrawLine(XStart, YStart, XEnd, YEnd)

            XStart = XS - (0.5 * fDiam * System.Math.Sin(0.7853981633974475))
            YStart = YS + (0.5 * fDiam * System.Math.Cos(0.7853981633974475))

            XEnd = XS + (0.5 * fDiam * System.Math.Sin(0.7853981633974475))
            YEnd = YS - (0.5 * fDiam * System.Math.Cos(0.7853981633974475))
            .Drawing.DrawLine(XStart, YStart, XEnd, YEnd)
        End With
    End Function

    ''' <summary>
    ''' Draws a filled circle using the tube diameter from m_ExchTubes: red when the plug entry's
    ''' Highlight is set, otherwise grey with a thick outline. Afterwards it clears the brush, then
    ''' reselects the pen for the line's own m_Highlight and the white brush, so later tubes use the
    ''' line's defaults rather than the plug's colours.
    ''' </summary>
    Private Function DrawPlugged(ByRef fDiam As Single, ByRef XS As Single, ByRef YS As Single, ByRef Highlight As Boolean) As Integer
        Dim ThisDrawing As SPDrawingDetails = DrawSubroutines.Details
        With ThisDrawing
            If (Highlight) Then
                .Drawing.ObjectSelect(.Pens.RedPen)
                .Drawing.ObjectSelect(.Pens.RedBrush)
            Else
                .Drawing.ObjectSelect(.Pens.ThickPen)
                .Drawing.ObjectSelect(.Pens.GreyBrush)
            End If

            .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XS, YS)

            .Drawing.ObjectSelect(.Pens.NullBrush)
            If (m_Highlight) Then
                .Drawing.ObjectSelect(.Pens.RedPen)
            Else
                .Drawing.ObjectSelect(.Pens.ThickPen)
            End If
            .Drawing.ObjectSelect(.Pens.WhiteBrush)
        End With
    End Function

    ''' <summary>
    ''' Draws outline-only circles for a vibration tube, then a red mark over them, then restores
    ''' the line's pen and white brush as DrawPlugged does. An indicator above 1 doubles the circle:
    ''' VibrationIndicator gives two circles shifted left and right, and ResonanceIndicator gives
    ''' two shifted up and down. With both above 1 there are four circles; with neither, one circle
    ''' is drawn.
    ''' </summary>
    Private Function DrawVibration(ByRef fDiam As Single, ByRef XS As Single, ByRef YS As Single, ByRef VibrationIndicator As Short, ByRef ResonanceIndicator As Short, ByRef Highlight As Boolean) As Integer
        Dim XStart As Single
        Dim YStart As Single
        Dim XEnd As Single
        Dim YEnd As Single
        Dim fOffSet As Single
        Dim ThisDrawing As SPDrawingDetails = DrawSubroutines.Details

        With ThisDrawing
            .Drawing.ObjectSelect(.Pens.NullBrush)

            If (Highlight) Then
                .Drawing.ObjectSelect(.Pens.RedPen)
            Else
                .Drawing.ObjectSelect(.Pens.ThickPen)
            End If

            ' Each shift is fOffSet times the diameter times the sine of the fixed angle. fOffSet
            ' is 0.1 for an indicator above 1 and 0.2 when it is exactly 3, so level 3 spreads the
            ' circles twice as far as level 2.
            If VibrationIndicator > 1 Or ResonanceIndicator > 1 Then
                If VibrationIndicator > 1 Then
                    fOffSet = 0.1!
                    If (VibrationIndicator = 3) Then
                        fOffSet = 0.2!
                    End If
                    XStart = XS - fOffSet * fDiam * System.Math.Sin(0.7853981633974475)
                    .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XStart, YS)

                    XStart = XS + (fOffSet * fDiam * System.Math.Sin(0.7853981633974475))
                    .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XStart, YS)
                End If
                If ResonanceIndicator > 1 Then
                    fOffSet = 0.1!
                    If (ResonanceIndicator = 3) Then
                        fOffSet = 0.2!
                    End If

                    YStart = YS - (fOffSet * fDiam * System.Math.Sin(0.7853981633974475))
                    .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XS, YStart)

                    YStart = YS + (fOffSet * fDiam * System.Math.Sin(0.7853981633974475))
                    .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XS, YStart)
                End If
            Else
                .Drawing.DrawEllipse(0, 0.5 * m_ExchTubes.TubeDiameter, 0.5 * m_ExchTubes.TubeDiameter, 0, 360, XS, YS)
            End If
            ' Selects a newly created pen built from RGB red for the mark drawn next.
            .Drawing.ObjectSelect(.Drawing.PenCreate(0, 4, RGB(255, 0, 0)))

            'vibration cross
            XStart = XS
            ' Both strokes share the point offset from the centre by minus 0.3 diameter times the
            ' cosine on Y, so they form a chevron with its apex there rather than a crossing X.
            YStart = YS - 0.3 * fDiam * System.Math.Cos(0.7853981633974475)
            XEnd = XS + 0.3 * fDiam * System.Math.Sin(0.7853981633974475)
            YEnd = YS + 0.3 * fDiam * System.Math.Cos(0.7853981633974475)
            .Drawing.DrawLine(XStart, YStart, XEnd, YEnd)

            XStart = XS - 0.3 * fDiam * System.Math.Sin(0.7853981633974475)
            YStart = YS + 0.3 * fDiam * System.Math.Cos(0.7853981633974475)
            XEnd = XS
            YEnd = YS - 0.3 * fDiam * System.Math.Cos(0.7853981633974475)
            .Drawing.DrawLine(XStart, YStart, XEnd, YEnd)

            ' Restores the line-level pen and the white brush, as DrawPlugged does.
            If (m_Highlight) Then
                .Drawing.ObjectSelect(.Pens.RedPen)
            Else
                .Drawing.ObjectSelect(.Pens.ThickPen)
            End If
            .Drawing.ObjectSelect(.Pens.WhiteBrush)
        End With
    End Function

    ''' <summary>
    ''' Registers a plug for the tube at ThisPluggedTube.TubelineIndex. It is stored in
    ''' m_PluggedTubes under PREFIX &amp; index and in the layout-wide PlugCol under PREFIX &amp;
    ''' index &amp; "," &amp; TubelineNumber; TubelineIndex 4 with TubelineNumber 12 gives "Key4"
    ''' and "Key4,12". A Nothing tube is ignored. Any exception, such as a key already in PlugCol,
    ''' is swallowed, and steps finished before it stay done. Returns Nothing in every path.
    ''' </summary>
    Public Function MarkPluggedTube(ByRef ThisPluggedTube As SPTubePlugged, ByRef PlugCol As Dictionary(Of String, SPTubePlugged)) As Object
        Dim NumPlugged As Short

        Try
            If Not (ThisPluggedTube Is Nothing) Then
                ' A tube already plugged on this line is left as it is. The exchanger-wide plug
                ' count is raised before the dictionaries are updated; its setter throws past 500
                ' and so keeps the plug out.
                If m_PluggedTubes.ContainsKey(PREFIX & ThisPluggedTube.TubelineIndex) Then Exit Function
                NumPlugged = m_ExchTubes.NumberOfPluggedTubes + 1
                m_ExchTubes.NumberOfPluggedTubes = NumPlugged
                m_PluggedTubes.Add(PREFIX & ThisPluggedTube.TubelineIndex, ThisPluggedTube)
                PlugCol.Add(PREFIX & ThisPluggedTube.TubelineIndex & "," & ThisPluggedTube.TubelineNumber, ThisPluggedTube)
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Removes the plug at thisTubelineIndex from both dictionaries and lowers the owner's plug
    ''' count by one. The entry is read first because its TubelineNumber is needed to rebuild the
    ''' PlugCol key, for example "Key4,12". A missing key throws in the lookup and is caught, so
    ''' nothing changes.
    ''' </summary>
    Public Function UnmarkPluggedTube(ByRef thisTubelineIndex As Short, ByRef PlugCol As Dictionary(Of String, SPTubePlugged)) As Object
        Try
            If (m_PluggedTubes.Count > 0) Then
                Dim tmpObject As SPTubePlugged = m_PluggedTubes(PREFIX & thisTubelineIndex)
                m_PluggedTubes.Remove(PREFIX & thisTubelineIndex)
                PlugCol.Remove(PREFIX & thisTubelineIndex & "," & tmpObject.TubelineNumber)
                m_ExchTubes.NumberOfPluggedTubes = m_ExchTubes.NumberOfPluggedTubes - 1
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Clears all plugs on this line and subtracts exactly the number cleared from the owner's plug
    ''' count; PlugCol is not touched here.
    ''' </summary>
    Public Sub UnmarkAllPluggedTube()
        Try
            If Not (m_PluggedTubes Is Nothing) Then
                Dim removedCount As Integer = m_PluggedTubes.Count
                m_PluggedTubes.Clear()
                m_ExchTubes.NumberOfPluggedTubes = m_ExchTubes.NumberOfPluggedTubes - removedCount
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Registers a vibration tube unless this line already has one at its TubelineIndex. A tube
    ''' arriving with VibrationTubeIndex 0 first gets the lowest free number from 10 up to 15, or up
    ''' to 30 when Identifier is positive, skipping 16 through 24. A number counts as taken when any
    ''' VibCol key's first comma-separated part equals PREFIX &amp; number. If none is free, the
    ''' index stays 0 and the tube is added nowhere. There is no exception handler here, and the
    ''' owner's count is unchanged.
    ''' </summary>
    Public Sub MarkVibrationTube(ByRef ThisVibrationTube As SPTubeVibration, ByRef VibCol As Dictionary(Of String, SPTubeVibration))
        Dim NumVibration As Short
        Dim Skip As Boolean = False
        Dim uid As String

        If Not (ThisVibrationTube Is Nothing) Then
            If (m_VibrationTubes.ContainsKey(PREFIX & ThisVibrationTube.TubelineIndex)) Then Exit Sub
            If (ThisVibrationTube.VibrationTubeIndex = 0) Then
                Dim limit As Short = 15
                If m_Identifier > 0 Then
                    limit = 30
                End If
                ' With Identifier 0 and VibCol holding keys that start Key10 and Key11, the tube
                ' gets 12. With Identifier 5 and 10 through 15 all taken, the next number tried is
                ' 25.
                For NumVibration = 10 To limit
                    If (NumVibration < 16 Or NumVibration > 24) Then
                        'does the key already exist
                        For Each entry As KeyValuePair(Of String, SPTubeVibration) In VibCol
                            Dim ss As String() = entry.Key.Split(","c)

                            If (ss(0) = PREFIX & NumVibration) Then
                                Skip = True
                                Exit For
                            End If
                        Next
                        If Not (Skip) Then
                            ThisVibrationTube.VibrationTubeIndex = NumVibration
                            Exit For
                        End If
                        ' Reset so that one taken number does not also mark the next candidate as
                        ' taken.
                        Skip = False
                    End If
                Next NumVibration
            End If

            ' A nonzero index set by the caller is used as it is. The layout key joins the
            ' vibration number, TubelineNumber and TubelineIndex, as in "Key12,7,3". It is added
            ' to VibCol only if absent, while the per-line entry is added in either case.
            If ThisVibrationTube.VibrationTubeIndex <> 0 Then
                m_VibrationTubes.Add(PREFIX & ThisVibrationTube.TubelineIndex, ThisVibrationTube)
                uid = PREFIX & ThisVibrationTube.VibrationTubeIndex & "," & ThisVibrationTube.TubelineNumber & "," & ThisVibrationTube.TubelineIndex
                'bug 3089, duplicated tubes removed from exchanger tubes, but the tube sheet layout shows only one occurrence of a vibration tube 
                'bug 3592, added '!VibCol(PREFIX & ThisVibrationTube.VibrationTubeIndex)' because user would move a vibration tube to 2660 (3/16 identifier) already has assigned vibration tube. 
                'here if a tube below 2660, the first avilable number is returned. Vibration tube moved from 1000 to 2660, the seccond '1' assigned to the tube on 2660 is vanished from 'Vibration tubes drawn'
                If (Not VibCol.ContainsKey(uid)) Then VibCol.Add(uid, ThisVibrationTube)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the vibration entry at thisTubelineIndex from this line and from VibCol, rebuilding
    ''' the three-part VibCol key from the stored entry. Only entries numbered above 9 are removed,
    ''' which covers any number MarkVibrationTube assigns itself; lower numbers stay. A missing key
    ''' throws and is caught, leaving both collections unchanged. The owner's vibration count is not
    ''' changed.
    ''' </summary>
    Public Function UnmarkVibrationTube(ByRef thisTubelineIndex As Short, ByRef VibCol As Dictionary(Of String, SPTubeVibration)) As Object
        Try
            If m_VibrationTubes.Count > 0 Then
                ' Declared as Object, which Option Strict Off allows, so the property reads below
                ' are resolved at run time.
                Dim tmpObject As Object = m_VibrationTubes(PREFIX & thisTubelineIndex)
                If (tmpObject Is Nothing) Then Exit Function

                If tmpObject.VibrationTubeIndex > 9 Then
                    m_VibrationTubes.Remove(PREFIX & thisTubelineIndex)
                    VibCol.Remove(PREFIX & tmpObject.VibrationTubeIndex & "," & tmpObject.TubelineNumber & "," & tmpObject.TubelineIndex)
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Clears all vibration entries on this line and lowers the owner's vibration count by the
    ''' number cleared; VibCol is not touched.
    ''' </summary>
    Public Sub UnmarkAllVibrationTube()
        Try
            If Not (m_VibrationTubes Is Nothing) Then
                Dim removedCount As Integer = m_VibrationTubes.Count
                m_VibrationTubes.Clear()
                m_ExchTubes.NumberOfVibrationTubes = m_ExchTubes.NumberOfVibrationTubes - removedCount
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
