' Draws dimension annotations and axial nozzle outlines, taking its settings from the shared
' Details object. Each routine writes its outline points into the shared X and Y arrays just
' before calling DrawPolygon or DrawPolyLine. Annotate turns a span X1..X2 at height YV into an
' arrowed dimension line, which a cut mark can break, then writes a value or text at the midpoint.
' When given a key, it also records an envelope around that label in the caller's dictionary.
' AxialNozzle works out a nozzle's pipe, hub or taper and flange lengths in direction M, places
' the nozzle on the head, assigns its designation and draws its profile. Both routines change
' ByRef arguments that callers read back.
Imports System.Math
Imports ATVDrawUtils
Imports VB = Microsoft.VisualBasic
Imports ATVTubeLayoutDataEditor

Partial Module DrawSubroutines
    Private Const Pi As Double = 3.14159265358979 'define constant Pi

    ''' <summary>
    ''' Scale for Annotate's marks: the cut break uses XSize / 200 and the label envelope extends
    ''' XSize / 30 each side of its centre.
    ''' </summary>
    Private XSize As Single
    Private DXF As Short
    Private f() As Short


    ''' <summary>
    ''' Draws a dimension between X1 and X2 at height YV, or only writes Units and Number at X1 when
    ''' X2 is near zero. Number is ByRef and may be recomputed. OutputValue receives whatever
    ''' WriteAValue returned, or 0 when WriteAValue was not called.
    ''' </summary>
    Public Sub Annotate(ByRef X1 As Object,
                        ByRef X2 As Object,
                        ByRef YV As Object,
                        ByRef Number As Single,
                        ByRef Units As String,
                        ByRef skey As String,
                        ByRef Title As String,
                        ByRef Cut As Boolean,
                        ByRef InletLeft As Boolean,
                        ByRef RoundToInch As Boolean,
                        ByRef CutLength As Single,
                        ByRef fScale As Single,
                        ByRef FontSize As Short,
                        Optional ByRef OutputValue As Single = 0.0,
                        Optional ByRef colEnv As Dictionary(Of String, SPEnvelope) = Nothing,
                        Optional ByRef Support As SPSupport = Nothing,
                        Optional ByRef Shell As SPCylinder = Nothing,
                        Optional ByRef Nozzle As SPNozzle = Nothing,
                        Optional ByRef RelatedNozzle As Object = Nothing,
                        Optional ByRef OutputText As String = "",
                        Optional ByRef AlwaysDrawDimension As Boolean = False)

        Dim i As Short
        Dim Ticks As Single
        Dim BaseLib As Short
        Dim Branch As Short
        Dim OutputValueText As String
        Dim SaveTextM As String
        Dim Sign As Short
        Dim HalfMarkLength As Single
        Dim j As Short
        Dim TickHeight As Single
        Dim ReturnedValue As Single

        Dim e As SPEnvelope
        Dim cpt As _ISPComponent
        Dim NoteXStart As Single
        Dim NoteXEnd As Single
        Dim NoteYEnd As Single
        Dim NoteYStart As Single
        With Details
            If .DrawingFlags.DrawDimensions Then

                ' Arrowheads are 0.5 * Scale10 long and 0.25 * Scale10 wide. For example, a
                ' Scale10 of 20 gives a head 10 long and 5 wide.
                TickHeight = .Scale10

                If Abs(X2) > 0.0000001 Or AlwaysDrawDimension Then

                    ' Points 0 to 3 form the arrowhead at X1, a closed triangle whose tip is at
                    ' (X1, YV).
                    X(0) = X1
                    Y(0) = YV
                    X(1) = X1 + 0.5 * TickHeight
                    Y(1) = YV + 0.5 * 0.25 * TickHeight
                    X(2) = X1 + 0.5 * TickHeight
                    Y(2) = YV - 0.5 * 0.25 * TickHeight
                    X(3) = X1
                    Y(3) = YV

                    ' A cut dimension fills the X1 arrowhead on its own. It then draws the shaft
                    ' as two horizontal pieces with a zigzag break at the midpoint, because the
                    ' real length does not fit the drawing.
                    If Cut Then
                        .Drawing.ObjectSelect(.Pens.BlackBrush)
                        DrawPolygon(4, X, Y)
                        .Drawing.ObjectSelect(.Pens.WhiteBrush)
                        Ticks = (X2 - X1) / 2 + X1
                        ' Sign flips the slant of the zigzag so the break mark follows the side
                        ' the inlet is on.
                        If InletLeft Then
                            Sign = -1
                        Else
                            Sign = 1
                        End If
                        HalfMarkLength = XSize / 200
                        ' The shaft pieces stop 2 * HalfMarkLength short of the midpoint, which
                        ' leaves room for the diagonal break strokes drawn next.
                        DrawLine(CSng((+1.0 * X1)), CSng((+1.0 * YV)), CSng((+1.0 * Ticks - 2 * HalfMarkLength)), CSng((+1.0 * YV))) 'hor tick1
                        DrawLine(CSng((+1.0 * X2)), CSng((+1.0 * YV)), CSng((+1.0 * Ticks + 2 * HalfMarkLength)), CSng((+1.0 * YV))) 'hor tick2
                        DrawLine(CSng((+1.0 * Ticks - Sign * 2 * HalfMarkLength)), CSng((+1.0 * YV)), CSng((+1.0 * Ticks + Sign * HalfMarkLength)), CSng((+1.0 * YV - HalfMarkLength))) 'diag1 up tick1
                        DrawLine(CSng((+1.0 * Ticks + Sign * 2 * HalfMarkLength)), CSng((+1.0 * YV)), CSng((+1.0 * Ticks - Sign * HalfMarkLength)), CSng((+1.0 * YV + HalfMarkLength))) 'diag2 up tick1
                        DrawLine(CSng((+1.0 * Ticks + Sign * HalfMarkLength)), CSng((+1.0 * YV - HalfMarkLength)), CSng((+1.0 * Ticks - Sign * HalfMarkLength)), CSng((+1.0 * YV + HalfMarkLength)))
                        ' The X2 arrowhead reuses slots 0 to 3. With j = 4, the cut case draws
                        ' only this second head, since its shaft is already drawn.
                        X(0) = X2
                        Y(0) = YV
                        X(1) = X2 - 0.5 * TickHeight
                        Y(1) = YV + 0.5 * 0.25 * TickHeight
                        X(2) = X2 - 0.5 * TickHeight
                        Y(2) = YV - 0.5 * 0.25 * TickHeight
                        X(3) = X2
                        Y(4) = YV
                        j = 4
                    Else
                        ' Without a cut, the X2 arrowhead goes in slots 4 to 7. The closing edge
                        ' from point 3 at (X1, YV) to point 4 at (X2, YV) then forms the shaft, so
                        ' one 8-point polygon draws both heads and the line.
                        X(4) = X2
                        Y(4) = YV
                        X(5) = X2 - 0.5 * TickHeight
                        Y(5) = YV + 0.5 * 0.25 * TickHeight
                        X(6) = X2 - 0.5 * TickHeight
                        Y(6) = YV - 0.5 * 0.25 * TickHeight
                        X(7) = X2
                        Y(7) = YV
                        j = 8
                    End If

                    ' DXF output puts the polygon on the dimensions layer. Screen output fills it
                    ' with the black brush and then restores the white brush for later shapes.
                    If .DXF Then
                        .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                        DrawPolygon(j, X, Y)
                    Else
                        .Drawing.ObjectSelect(.Pens.BlackBrush)
                        DrawPolygon(j, X, Y)
                        .Drawing.ObjectSelect(.Pens.WhiteBrush)
                    End If

                    Ticks = (X2 - X1) / 2 + X1
                    ' In mechanical drawings a near-zero Number is replaced by the drawn span,
                    ' plus CutLength for a broken dimension. For example, X1 100, X2 400 and
                    ' CutLength 500 give 800. The caller sees this through ByRef.
                    If .DrawingFlags.Mechanical And Number < 0.001 Then
                        Number = X2 - X1
                        If Cut Then
                            Number += CutLength
                        End If
                    End If

                    ' A non-empty key stores a rectangle around the label position, offset by xAdd
                    ' and yAdd. When the drawing is rotated, X and Y swap and the axial position
                    ' is negated.
                    If skey <> "" Then 'it's the numbering of Support
                        e = New SPEnvelope
                        If Details.DrawingFlags.Rotate Then
                            NoteXStart = YV + .yAdd - XSize / 30
                            NoteXEnd = YV + .yAdd + XSize / 30
                            NoteYStart = -Ticks - .xAdd - XSize / 30
                            NoteYEnd = -Ticks - .xAdd + XSize / 30
                        Else
                            NoteXStart = +Ticks + .xAdd - XSize / 30
                            NoteXEnd = +Ticks + .xAdd + XSize / 30
                            NoteYStart = YV + .yAdd + XSize / 30
                            NoteYEnd = YV + .yAdd - XSize / 30
                        End If
                        ' The bounds are sorted so Left is never greater than Right and Top is
                        ' never less than Bottom, whatever the orientation.
                        If NoteXStart < NoteXEnd Then
                            e.Left = NoteXStart
                            e.Right = NoteXEnd
                        Else
                            e.Left = NoteXEnd
                            e.Right = NoteXStart
                        End If
                        If NoteYEnd < NoteYStart Then
                            e.Top = NoteYStart
                            e.Bottom = NoteYEnd
                        Else
                            e.Top = NoteYEnd
                            e.Bottom = NoteYStart
                        End If

                        e.Key = skey
                        e.SavedValue = Number
                        ' When both a support and a nozzle are given, the nozzle's name overwrites
                        ' Identification, because its branch runs second.
                        If Support IsNot Nothing Then
                            e.Support = Support
                            cpt = Support
                            e.Identification = cpt.ComponentName
                        End If
                        If Nozzle IsNot Nothing Then
                            e.Nozzle = Nozzle
                            cpt = Nozzle
                            e.Identification = cpt.ComponentName
                            e.Cylinder = Shell
                            If RelatedNozzle IsNot Nothing Then
                                e.RelatedNozzle = CType(RelatedNozzle, SPNozzle)
                                cpt = RelatedNozzle
                                e.RelatedIdentification = cpt.ComponentName
                            End If
                        End If
                        ' colEnv must be supplied here, and each skey must be new, because
                        ' Dictionary.Add throws on a key it already holds.
                        colEnv.Add(skey, e)
                        WriteAValue(Number, Title, Ticks, CSng(YV), e.Changed, RoundToInch, 6, 8, 0, fScale, ReturnedValue)
                        e = Nothing
                    Else
                        If OutputText <> "" Then
                            ' Text is turned -90 degrees except in a vertical drawing of an
                            ' exchanger that is not horizontal, where this branch leaves the
                            ' rotation unchanged.
                            If Not .DrawingFlags.DrawVertical Then
                                ChangeTextRotation(-90)
                            ElseIf .DrawingFlags.DrawVertical And .Exchanger.Horizontal Then
                                ChangeTextRotation(-90)
                            End If
                            WriteTextAlign(0, 8, Ticks, CSng((+1.0 * YV)), Ticks, CSng((+1.0 * YV)), OutputText)
                        Else
                            ' Unlike the OutputText branch, a vertical drawing of a non-horizontal
                            ' exchanger gets +90 degrees here, so the value reads along the
                            ' dimension.
                            If Not .DrawingFlags.DrawVertical Then
                                ChangeTextRotation(-90)
                            ElseIf (.DrawingFlags.DrawVertical And .Exchanger.Horizontal) Then
                                ChangeTextRotation(-90)
                            ElseIf (.DrawingFlags.DrawVertical And Not (.Exchanger.Horizontal)) Then
                                ChangeTextRotation(90)
                            End If

                            WriteAValue(Number, Title, Ticks, CSng(YV), False, RoundToInch, 6, 8, 0, fScale, ReturnedValue)

                        End If
                    End If
                Else
                    If Not .DrawingFlags.DrawVertical Then
                        ChangeTextRotation(-90)
                    ElseIf (.DrawingFlags.DrawVertical And .Exchanger.Horizontal) Then
                        ChangeTextRotation(-90)
                    End If
                    Branch = 0
                    BaseLib = 0
                    ' Str puts a leading space before a non-negative number. For example, Units
                    ' "L=" and Number 5 give "L= 5".
                    OutputValueText = Units & Str(Number)
                    WriteTextAlign(Branch, BaseLib, CSng((+1.0 * X1)), CSng((+1.0 * YV)), CSng((+1.0 * X1)), CSng((+1.0 * YV)), OutputValueText)

                End If

            End If
        End With
        ' This runs even when dimensions are off, so the caller then gets 0.
        OutputValue = ReturnedValue
    End Sub


    ''' <summary>
    ''' Builds the side profile of a nozzle set on the axis of a head and draws it as an 18-point
    ''' polyline. M is +1 or -1 and gives the direction along the axis. It writes the nozzle's
    ''' centre and designation, advances iFunction when a T designation is used, and returns the
    ''' flange face in D and the start point and radius in XAx and YAx.
    ''' </summary>
    Private Sub AxialNozzle(ByRef colNoz As List(Of SPNozzle),
                            ByRef Noz As SPNozzle,
                            ByRef A As Single,
                            ByRef B As Single,
                            ByRef M As Short,
                            ByRef Xbeg As Single,
                            ByRef D As Single,
                            ByRef Ch As String,
                            ByRef Num As Short,
                            ByRef FrontType As String,
                            ByRef RearType As String,
                            ByRef Gap As Short,
                            ByRef XAx As Single,
                            ByRef YAx As Single,
                            ByRef SkirtLength As Single,
                            ByRef DHead As SPDishedHead,
                            ByRef iFunction As Short)
        ' These lengths are Short, so each fractional result is rounded. For example, a pipe
        ' length of 150.6 becomes 151.
        Dim X2 As Short
        Dim X3 As Short
        Dim X1 As Short
        Dim XLip As Short
        Dim YAxis As Short
        Dim YAx2 As Single
        Dim XOrigin As Single
        Dim DD As Single
        Dim AngleP As Single
        Dim Yr As Single
        Dim cpt As _ISPComponent = Noz
        With Details
            If .DrawingFlags.Mechanical Then
                ' In mechanical mode, pipe length is Standout less head height and long flange
                ' height. When that is not positive, the pipe defaults to 200 and Standout is
                ' recomputed so the three values stay consistent.
                If (Noz.Standout - Abs(DHead.Height) - Noz.FlangeHeightL) < 0.0001 Then
                    Noz.PipeLength = 200
                    Noz.Standout = 200 + Abs(DHead.Height) + Noz.FlangeHeightL
                Else
                    Noz.PipeLength = Noz.Standout - Abs(DHead.Height) - Noz.FlangeHeightL
                End If
                X1 = (Noz.Standout - SkirtLength) * M
                X1 = Noz.PipeLength * M
            Else
                X1 = Noz.Standout * M
            End If
            ' When the nozzle welds to a cone on the matching end (front for M = -1, rear for M =
            ' 1), the pipe length is dropped and the hub starts at the origin.
            If ((FrontType = "B") Or (FrontType = "V")) And (InStr(LCase(Noz.WeldsTo), "single cone") <> 0) And M = -1 Then
                X1 = 0
            End If

            If (FrontType = "B") And (InStr(LCase(Noz.WeldsTo), "double cone") <> 0) And M = -1 Then
                X1 = 0
            End If

            If ((RearType = "M") Or (RearType = "V")) And (InStr(LCase(Noz.WeldsTo), "single cone") <> 0) And M = 1 Then
                X1 = 0
            End If
            If .DrawingFlags.Mechanical Then
                If (Noz.NozzleType = eNozzleType.nHType) Or (Noz.NozzleType = eNozzleType.nSType) Then
                    ' H and S type nozzles taper from Diameter to ReducedDiameter at 30 degrees.
                    ' For example, 200 to 100 gives 50 * tan(30°) = 28.9, stored as 29. A negative
                    ' YAxis then pulls the wall in to the reduced bore.
                    X2 = X1 + (0.5 * (Noz.Diameter - Noz.ReducedDiameter) * Tan(0.5235987755982984)) * M
                    X3 = X2 + Noz.ReducedLength * M
                    XLip = X3 + Noz.FlangeHeightL * M
                    YAxis = -(Noz.Diameter - Noz.ReducedDiameter) / 2
                Else
                    ' For other types the hub runs for the long flange height less the thickness,
                    ' and YAxis is the step from the pipe wall out to the hub radius.
                    X2 = X1 + (Noz.FlangeHeightL - Noz.FlangeHeightT) * M
                    X3 = X2 + Noz.FlangeHeightT * M
                    XLip = X3
                    YAxis = (Noz.HubDiameter - Noz.Diameter) / 2
                End If
            Else
                ' The non-mechanical layout shortens the hub by half the Gap and adds it back
                ' after the flange as a lip, so XLip lies Gap / 2 beyond the flange face.
                X2 = X1 + (Noz.FlangeHeightL - Noz.FlangeHeightT - (Gap / 2)) * M
                X3 = X2 + Noz.FlangeHeightT * M
                XLip = X3 + (M * Gap / 2)
                YAxis = (Noz.HubDiameter - Noz.Diameter) / 2
            End If

            ' With both A and B set, the head is treated as an ellipse with axial half-axis A and
            ' radial half-axis B. XOrigin is where the pipe wall at radius DD meets it, since
            ' cos(atan(t)) equals sqrt(1 - (DD / B)^2).
            If (Abs(A) > 0.000001) And (Abs(B) > 0.000001) Then
                DD = Noz.Diameter / 2
                If Abs(DD - B) > 0.000001 Then
                    AngleP = DD / B
                    ' The branch above skips this step when DD equals B, where 1 - AngleP^2 would
                    ' be zero. For example, DD 100 and B 200 give 0.5 / sqrt(0.75) = 0.577, and with A
                    ' 400 XOrigin = 400 * cos(atan(0.577)) + Xbeg = 346.4 + Xbeg.
                    AngleP = (AngleP / Sqrt(1 - AngleP ^ 2))
                    If M = 1 Then
                        XOrigin = A * Cos(Atan(AngleP)) + Xbeg
                    End If
                    ' Adding Pi to the angle negates the cosine, so for M = -1 the start point
                    ' lies the same distance on the other side of Xbeg.
                    If M = -1 Then
                        XOrigin = A * Cos(Atan(AngleP) + Pi) + Xbeg
                    End If
                Else
                    XOrigin = Xbeg
                End If
            Else
                ' A zero A or B means a flat end, so the nozzle starts at Xbeg.
                XOrigin = Xbeg
                DD = Noz.Diameter / 2
            End If

            ' The label centre sits 1.5 * Scale10 beyond the flange face in direction M, on the
            ' axis.
            Noz.XCentre = XOrigin + XLip + M * 1.5 * .Scale10
            Noz.YCentre = 0
            cpt.Identification = GetNozzleDesignationOfSimilarNozzle(colNoz, Noz.NozzleFunction, cpt.ComponentName, Ch & CStr(Num))
            ' When the designation just assigned is the current T number, the caller's counter
            ' moves on so the next nozzle gets a new one.
            If cpt.Identification = "T" & iFunction Then
                iFunction += 1
            End If
            Noz.DefaultNozzleDesignation = cpt.Identification
            ' A designation already set on the nozzle wins over the computed one, which is still
            ' kept as the default.
            If Noz.NozzleDesignation = "" Then
                Noz.NozzleDesignation = cpt.Identification
            Else
                cpt.Identification = Noz.NozzleDesignation
            End If
            ' Points 0 to 11 trace the lower pipe wall, hub, flange, lip face and back along the
            ' upper side to X2.
            X(0) = XOrigin
            Y(0) = -DD
            X(1) = XOrigin + X1
            Y(1) = -DD
            X(2) = XOrigin + X2
            Y(2) = (-DD - YAxis)
            X(3) = XOrigin + X2
            Y(3) = -Noz.FlangeDiameter / 2
            X(4) = XOrigin + X3
            Y(4) = -Noz.FlangeDiameter / 2
            X(5) = XOrigin + X3
            Y(5) = (-DD - YAxis)
            X(6) = XOrigin + XLip
            Y(6) = (-DD - YAxis)
            X(7) = XOrigin + XLip
            Y(7) = (DD + YAxis)
            X(8) = XOrigin + X3
            Y(8) = (DD + YAxis)
            X(9) = XOrigin + X3
            Y(9) = Noz.FlangeDiameter / 2
            X(10) = XOrigin + X2
            Y(10) = Noz.FlangeDiameter / 2
            X(11) = XOrigin + X2
            Y(11) = (DD + YAxis)
            ' Points 12 and 13 run the line across the bore at X2 again, and points 14 to 16 draw
            ' the pipe end at X1 before the upper wall returns to XOrigin.
            X(12) = XOrigin + X2
            Y(12) = (-DD - YAxis)
            X(13) = XOrigin + X2
            Y(13) = (DD + YAxis)
            X(14) = XOrigin + X1
            Y(14) = DD
            X(15) = XOrigin + X1
            Y(15) = -DD
            X(16) = XOrigin + X1
            Y(16) = DD
            X(17) = XOrigin
            Y(17) = DD
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            DrawPolyLine(18, X, Y)
            ' The caller reads back the flange face position and the start point with its radius.
            D = XOrigin + XLip
            XAx = XOrigin
            YAx = DD
        End With
    End Sub

End Module
