' Private drawing helpers that turn coordinates into dashed lines, nut outlines, tube and tie rod
' lines, baffle boxes, labelled arrows and dimension lines. All output goes through
' Utils.DrawLine, Utils.DrawPolygon, Utils.WriteTextAlign, WriteAValue1 or
' DrawSubroutines.Details.Drawing, so each routine draws onto whatever target and DXF layer is
' current. The shared state is DrawSubroutines.Details (the DXF switch, DrawingFlags, Pens and the
' current layer) plus XSize, which scales arrowheads, gaps and dash lengths. Every filled
' arrowhead follows the same order: select a fill (object 20 in DXF, BlackBrush otherwise), draw a
' closed four-point polygon, then restore it (object 21 or WhiteBrush), so later shapes are not
' drawn filled. Check is the only routine that draws nothing; it only classifies a point against
' limits.
#Region "Imports"

Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing.Text
Imports LorreVio.STDrawings

Imports Microsoft.VisualBasic
Imports System.Drawing

#End Region

Partial Module BLDrawRoutines

#Region "drawing routines"
    '***************************************************************
    ' Subroutine Name: LongDashLine
    '
    Private Sub LongDashLine(ByRef X1 As Single, ByRef X2 As Single, ByRef Y As Single)
        Dim I As Short
        Dim Spacing As Single

        Dim Length As Single
        Dim aX2 As Single
        Dim Temp As Single


        I = 1
        ' Example with XSize 200: long dash 50, short dash and gaps 4. From 0 to 100 this draws
        ' 0-50, 54-58, then 62 clipped to 100.
        Length = XSize / 4.0#
        Spacing = XSize / 50.0#

        aX2 = X1
        ' Endpoints within 0.0001 draw nothing. If X2 lies left of X1, the first Temp already
        ' exceeds X2, so a single solid line from X1 to X2 is drawn.
        If Math.Abs(X1 - X2) <= 0.0001 Then Exit Sub
        Do While True
            If I = 1 Then
                Temp = aX2 + Length
            Else
                Temp = aX2 + Spacing
            End If

            ' The dash that would pass X2 is clipped to end exactly at X2, which also ends the
            ' loop. The loop has no other exit.
            If Temp > X2 Then
                ' call drawline
                Utils.DrawLine(aX2, Y, X2, Y)
                Exit Sub
            End If
            Utils.DrawLine(aX2, Y, Temp, Y)
            I = 3 - I
            aX2 = Temp + Spacing
        Loop
    End Sub

    '***************************************************************
    ' Subroutine Name: DrawNut
    '
    Private Sub DrawNut(ByRef X1 As Single, ByRef X2 As Single, ByRef Y As Single)

        ' The layer is switched before drawing because Utils.DrawLine draws onto whatever layer is
        ' current.
        DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details(STDrawings.eDXFLayer.dxfTierods)


        Utils.DrawLine(X1, Y - 10.0#, X2, Y - 10.0#)
        Utils.DrawLine(X1, Y, X2, Y)
        Utils.DrawLine(X1, Y + 10.0#, X2, Y + 10.0#)
        Utils.DrawLine(X2, Y - 10.0#, X2, Y + 10.0#)
    End Sub

    '***************************************************************
    ' Subroutine Name: DrawVerticalArrow
    '
    Private Sub DrawVerticalArrow(ByRef X1 As Single, ByRef Y1 As Single, ByRef Y2 As Single, ByRef sStr As String, ByRef FontSize As Single)
        Dim XArray(3) As Single
        Dim YArray(3) As Single
        Dim i As Single
        Dim Tmp As Single
        Dim NumLines As Single
        Dim TextStart As Single

        ' i ends up as the smaller and Tmp as the larger of Y1 and Y2, whichever order the caller
        ' passes them in.
        i = Y1
        Tmp = Y2
        If Y2 < i Then
            i = Y2
            Tmp = Y1
        End If
        NumLines = Tmp - i
        TextStart = i - 0.6 * FontSize
        Utils.DrawLine(X1, Y1, X1, Y2)
        Utils.WriteTextAlign(System.Convert.ToInt16(6), System.Convert.ToInt16(8), X1, TextStart - 0.6 * FontSize,
            X1, TextStart - 0.6 * FontSize, sStr)

        ' The frame lines sit 0.6 * FontSize above and below TextStart. Their half width grows
        ' with the string length. Example: FontSize 10 and a three-character label give half width
        ' 0.3 * 10 * 2 = 6, with lines at TextStart ± 6.
        Utils.DrawLine(X1 - 0.3 * FontSize * (Len(sStr) - 1), TextStart - 0.6 * FontSize,
            X1 + 0.3 * FontSize * (Len(sStr) - 1), TextStart - 0.6 * FontSize)
        Utils.DrawLine(X1 - 0.3 * FontSize * (Len(sStr) - 1), TextStart + 0.6 * FontSize, X1 + 0.3 * FontSize * (Len(sStr) - 1),
            TextStart + 0.6 * FontSize)
        ' Each end cap is a half circle of radius 0.6 * FontSize, centred on a frame line end at
        ' height TextStart, so it joins the upper and lower lines. The 90-270 and -90-90 sweeps
        ' are assigned to the left and right caps according to DrawInletOnLeft. The DXF path uses
        ' DrawArc and the screen path uses DrawEllipse with equal radii.
        If DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft Then
            If DrawSubroutines.Details.DXF Then
                DrawSubroutines.Details.Drawing.DrawArc(0, 0.6 * FontSize, 90.0#, 270.0#, X1 - 0.3 * FontSize * (Len(sStr) - 1), TextStart, False)
                DrawSubroutines.Details.Drawing.DrawArc(0, 0.6 * FontSize, -90.0#, 90.0#, X1 + 0.3 * FontSize * (Len(sStr) - 1), TextStart, False)
            Else
                DrawSubroutines.Details.Drawing.DrawEllipse(0, 0.6 * FontSize, 0.6 * FontSize, 90.0#, 270.0#,
                    X1 - 0.3 * FontSize * (Len(sStr) - 1), TextStart)
                DrawSubroutines.Details.Drawing.DrawEllipse(0, 0.6 * FontSize, 0.6 * FontSize, -90.0#, 90.0#,
                    X1 + 0.3 * FontSize * (Len(sStr) - 1), TextStart)
            End If
        Else
            If DrawSubroutines.Details.DXF Then
                DrawSubroutines.Details.Drawing.DrawArc(0, 0.6 * FontSize, -90.0#, 90.0#, X1 - 0.3 * FontSize * (Len(sStr) - 1), TextStart, False)
                DrawSubroutines.Details.Drawing.DrawArc(0, 0.6 * FontSize, 90.0#, 270.0#, X1 + 0.3 * FontSize * (Len(sStr) - 1), TextStart, False)
            Else
                DrawSubroutines.Details.Drawing.DrawEllipse(0, 0.6 * FontSize, 0.6 * FontSize, -90.0#, 90.0#,
                    X1 - 0.3 * FontSize * (Len(sStr) - 1), TextStart)
                DrawSubroutines.Details.Drawing.DrawEllipse(0, 0.6 * FontSize, 0.6 * FontSize, 90.0#, 270.0#,
                    X1 + 0.3 * FontSize * (Len(sStr) - 1), TextStart)
            End If
        End If
        ' The arrowhead tip is at (X1, Tmp) and its base is 0.01 * XSize lower, 0.005 * XSize
        ' wide. The fourth point repeats the first to close the polygon. Example: XSize 1000 gives
        ' a head 10 long and 5 wide.
        XArray(0) = X1 : YArray(0) = Tmp
        XArray(1) = X1 - 0.0025 * XSize : YArray(1) = Tmp - 0.01 * XSize
        XArray(2) = X1 + 0.0025 * XSize : YArray(2) = YArray(1)
        XArray(3) = XArray(0) : YArray(3) = YArray(0)
        If DrawSubroutines.Details.DXF Then
            DrawSubroutines.Details.Drawing.ObjectSelect(20)
            Utils.DrawPolygon(4, XArray, YArray)
            DrawSubroutines.Details.Drawing.ObjectSelect(21)
        Else
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BlackBrush)
            Utils.DrawPolygon(4, XArray, YArray)
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
        End If
    End Sub
    '***************************************************************
    ' Subroutine Name: DrawTubeAndTierod
    '
    Private Sub DrawTubeAndTierod(ByRef X1 As Single, ByRef X2 As Single, ByRef Tie As Short, ByRef TopTie As Single,
                                  ByRef BottomTie As Single, ByRef TubePos() As Single, ByRef TubeD As Single, ByRef TieRodD As Single,
                                  ByRef yDir As Single, ByRef BaffleT As Single, ByRef DrawDiam As Single, ByRef FillIn As Boolean, ByRef iDrawUbend As Boolean)
        With DrawSubroutines.Details


            .Drawing.DXFLayer = DrawSubroutines.Details(STDrawings.eDXFLayer.dxfTubes)
            Utils.DrawLine(X1, TubePos(1) + 0.5 * TubeD, X2, TubePos(1) + 0.5 * TubeD)
            Utils.DrawLine(X1, TubePos(1) - 0.5 * TubeD, X2, TubePos(1) - 0.5 * TubeD)

            ' TubePos(2) is read only when iDrawUbend is set, so TubePos then needs index 2. Only
            ' TubePos(1) gets the FillIn extension.
            If iDrawUbend Then
                Utils.DrawLine(X1, TubePos(2) + 0.5 * TubeD, X2, TubePos(2) + 0.5 * TubeD)
                Utils.DrawLine(X1, TubePos(2) - 0.5 * TubeD, X2, TubePos(2) - 0.5 * TubeD)
            End If

            ' Tie is a Short, so any nonzero value draws both tie rods.
            If Tie Then
                .Drawing.DXFLayer = DrawSubroutines.Details(STDrawings.eDXFLayer.dxfTierods)
                Utils.DrawLine(X1, TopTie + 0.5 * TieRodD, X2, TopTie + 0.5 * TieRodD)
                Utils.DrawLine(X1, TopTie - 0.5 * TieRodD, X2, TopTie - 0.5 * TieRodD)
                Utils.DrawLine(X1, BottomTie + 0.5 * TieRodD, X2, BottomTie + 0.5 * TieRodD)
                Utils.DrawLine(X1, BottomTie - 0.5 * TieRodD, X2, BottomTie - 0.5 * TieRodD)
            End If

            ' The tube passes the baffle when it lies above the baffle's top edge (yDir +
            ' DrawDiam).
            If (yDir + DrawDiam < TubePos(1)) And FillIn Then
                .Drawing.DXFLayer = DrawSubroutines.Details(STDrawings.eDXFLayer.dxfTubes)
                Utils.DrawLine(X1, TubePos(1) - 0.5 * TubeD, X1 - BaffleT, TubePos(1) - 0.5 * TubeD)
                Utils.DrawLine(X1, TubePos(1) + 0.5 * TubeD, X1 - BaffleT, TubePos(1) + 0.5 * TubeD)
            End If

            ' The bottom tie rod passes the baffle when it lies below the baffle's lower edge
            ' yDir. The top tie rod uses the same upper-edge test as the tube. Each block sets its
            ' own layer because the previous block may have left a different one current.
            If yDir > BottomTie And FillIn Then
                .Drawing.DXFLayer = DrawSubroutines.Details(STDrawings.eDXFLayer.dxfTierods)
                Utils.DrawLine(X1, BottomTie - 0.5 * TieRodD, X1 - BaffleT, BottomTie - 0.5 * TieRodD)
                Utils.DrawLine(X1, BottomTie + 0.5 * TieRodD, X1 - BaffleT, BottomTie + 0.5 * TieRodD)
            End If

            If (yDir + DrawDiam < TopTie) And FillIn Then
                .Drawing.DXFLayer = DrawSubroutines.Details(STDrawings.eDXFLayer.dxfTierods)
                Utils.DrawLine(X1, TopTie - 0.5 * TieRodD, X1 - BaffleT, TopTie - 0.5 * TieRodD)
                Utils.DrawLine(X1, TopTie + 0.5 * TieRodD, X1 - BaffleT, TopTie + 0.5 * TieRodD)
            End If
        End With

    End Sub
    '***************************************************************
    ' Subroutine Name: DrawBaffle
    '
    Private Sub DrawBaffle(ByRef Exch As SPExchanger, ByRef xDir As Single, ByRef BaffleT As Single, ByRef yDir As Single,
                           ByRef BaffleD As Single, ByRef StartB() As Single, ByRef EndB() As Single,
                           ByRef LongBaffleThickness As Single, ByRef DXFLayer As Short)
        With DrawSubroutines.Details
            Dim dTemp As Single

            ' The caller chooses the layer, so the same routine serves different baffle layers.
            .Drawing.DXFLayer = DXFLayer
            dTemp = LongBaffleThickness
            ' StartB(1) to EndB(1) bounds the longitudinal baffle span for F and G. H has a second
            ' span, StartB(2) to EndB(2), and only H reads index 2. All comparisons are strict, so
            ' an xDir exactly on a span boundary falls into the split case. Example for H with
            ' spans 100-300 and 500-700: xDir 400 draws a full box and xDir 600 draws a split one.
            If (Exch.ShellType = "F") Or (Exch.ShellType = "G") Or (Exch.ShellType = "H") Then
                If (xDir < StartB(1)) Then
                    .Drawing.DrawBox(xDir - BaffleT / 2.0!, yDir, xDir + BaffleT / 2.0!, yDir + BaffleD)
                ElseIf xDir > EndB(1) And Exch.ShellType <> "H" Then
                    .Drawing.DrawBox(xDir - BaffleT / 2.0!, yDir, xDir + BaffleT / 2.0!, yDir + BaffleD)
                ElseIf Exch.ShellType = "H" And xDir > EndB(1) And xDir < StartB(2) Then
                    .Drawing.DrawBox(xDir - BaffleT / 2.0!, yDir, xDir + BaffleT / 2.0!, yDir + BaffleD)
                ElseIf Exch.ShellType = "H" And xDir > EndB(2) Then
                    .Drawing.DrawBox(xDir - BaffleT / 2.0!, yDir, xDir + BaffleT / 2.0!, yDir + BaffleD)
                Else
                    ' Inside a split span the baffle becomes two boxes with a gap of
                    ' LongBaffleThickness centred at yDir + BaffleD / 2. These gap edges are offset
                    ' by yDir. Example: BaffleD 500 and thickness 10 leave a gap from yDir + 245 to yDir + 255.
                    .Drawing.DrawBox(xDir - BaffleT / 2.0!, yDir, xDir + BaffleT / 2.0!, yDir + (BaffleD - dTemp) / 2.0!)
                    .Drawing.DrawBox(xDir - BaffleT / 2.0!, yDir + (BaffleD + dTemp) / 2.0!, xDir + BaffleT / 2.0!, yDir + BaffleD)
                End If
            Else
                .Drawing.DrawBox(xDir - BaffleT / 2.0!, yDir, xDir + BaffleT / 2.0!, yDir + BaffleD)
            End If
        End With

    End Sub
    ''' <summary>
    ''' Draws a horizontal line from X1 to X2 with a single filled arrowhead at the larger X end and
    ''' a label at the smaller X end.
    ''' </summary>
    Private Sub DrawHorizontalArrow(ByRef X1 As Single, ByRef X2 As Single, ByRef Y1 As Single, ByRef Str1 As String, ByRef Str2 As String, ByRef yAlign As Short)
        Dim Tmp As Single
        Dim i As Single
        Dim Mid As Single
        Dim Cut As Short
        Dim XArray(3) As Single
        Dim YArray(3) As Single

        i = X1
        Tmp = X2
        If X2 < i Then
            i = X2
            Tmp = X1
        End If
        Mid = i + Math.Abs(X1 - X2) / 2.0!
        ' Cut is the horizontal alignment code for the single label. It becomes 2 or 0 depending
        ' on DrawInletOnLeft, so the text sits on the side set by that flag.
        If DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft Then
            Cut = 2
        Else
            Cut = 0
        End If
        Utils.DrawLine(X1, Y1, X2, Y1)

        ' With a second string, the routine draws a circle of radius XSize / 35 whose right edge
        ' touches i. It is crossed by a line to its far edge at i - 2 * XSize / 35. Both strings
        ' are anchored at the circle centre and differ only in the vertical alignment code (8 and
        ' 0). Example: XSize 700 gives radius 20, centre i - 20 and a line to i - 40. yAlign is
        ' used only when Str2 is empty.
        If Str2 <> "" Then
            DrawSubroutines.Details.Drawing.DrawEllipse(0, XSize / 35.0#, XSize / 35.0#, 0.0!, 360.0!, i - XSize / 35.0!, Y1)
            Utils.DrawLine(i, Y1, i - 2.0# * XSize / 35.0#, Y1)
            Utils.WriteTextAlign(System.Convert.ToInt16(6), System.Convert.ToInt16(8), i - XSize / 35.0!, Y1, i - XSize / 35.0!, Y1, Str1)
            Utils.WriteTextAlign(System.Convert.ToInt16(6), System.Convert.ToInt16(0), i - XSize / 35.0!, Y1, i - XSize / 35.0!, Y1, Str2)
        Else
            Utils.WriteTextAlign(Cut, yAlign, i, Y1, i, Y1, Str1)
        End If

        ' The arrowhead tip is at Tmp, with its base 0.01 * XSize to the left, so it points toward
        ' the larger X.
        XArray(0) = Tmp
        YArray(0) = Y1
        XArray(1) = Tmp - 0.01 * XSize
        YArray(1) = Y1 - 0.0025 * XSize
        XArray(2) = XArray(1)
        YArray(2) = Y1 + 0.0025 * XSize
        XArray(3) = XArray(0)
        YArray(3) = YArray(0)
        If DrawSubroutines.Details.DXF Then
            DrawSubroutines.Details.Drawing.ObjectSelect(20)
            Utils.DrawPolygon(4, XArray, YArray)
            DrawSubroutines.Details.Drawing.ObjectSelect(21)
        Else
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BlackBrush)
            Utils.DrawPolygon(4, XArray, YArray)
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
        End If

    End Sub


    ''' <summary>
    ''' Draws a horizontal line with the value Num written at its smaller X end through
    ''' WriteAValue1, plus one arrowhead at the larger X end. It draws nothing unless the
    ''' DrawDimensions flag is set.
    ''' </summary>
    Private Sub DrawHorizontal(ByRef X1 As Single, ByRef X2 As Single, ByRef Y1 As Single, ByRef Num As Single, ByRef yAlign As Short)
        Dim Tmp As Single
        Dim i As Single
        Dim Mid As Single
        Dim Cut As Short
        Dim XArray(3) As Single
        Dim YArray(3) As Single

        If DrawSubroutines.Details.DrawingFlags.DrawDimensions Then
            i = X1
            Tmp = X2
            If X2 < i Then
                i = X2
                Tmp = X1
            End If
            Mid = i + Math.Abs(X1 - X2) / 2.0!
            If DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft Then
                Cut = 2
            Else
                Cut = 0
            End If
            Utils.DrawLine(X1, Y1, X2, Y1)

            WriteAValue1(Num, "", i, Y1, False, False, Cut, yAlign, 0, "", 0.0!, False)
            XArray(0) = Tmp
            YArray(0) = Y1
            XArray(1) = Tmp - 0.01 * XSize
            YArray(1) = Y1 - 0.0025 * XSize
            XArray(2) = XArray(1)
            YArray(2) = Y1 + 0.0025 * XSize
            XArray(3) = XArray(0)
            YArray(3) = YArray(0)
            If DrawSubroutines.Details.DXF Then
                DrawSubroutines.Details.Drawing.ObjectSelect(20)
                Utils.DrawPolygon(4, XArray, YArray)
                DrawSubroutines.Details.Drawing.ObjectSelect(21)
            Else
                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BlackBrush)
                Utils.DrawPolygon(4, XArray, YArray)
                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a Short that is 0 (False) or -1 (True), telling whether a point fails a limit test.
    ''' Parallel orientation tests Xc, any other orientation tests Yc. Sing selects a single lower
    ''' limit instead of a band from LowerLimit to UpperLimit. And and Not act bitwise on Short, so
    ''' Inside and Sing are expected to be 0 or -1.
    ''' </summary>
    Private Function Check(ByRef Xc As Single, ByRef Yc As Single, ByRef Orientation As mEnums.eBaffleOrienatation,
                            ByRef Inside As Short, ByRef Sing As Short, ByRef LowerLimit As Single, ByRef UpperLimit As Single) As Short

        Check = False
        If Orientation = mEnums.eBaffleOrienatation.bParallel Then
            ' In Inside mode, the result is True when the coordinate is not above LowerLimit, or,
            ' with a band, is outside it (equal counts as outside). Example with band 10-20: 15
            ' gives False and 25 gives True.
            If Inside Then
                If (Sing And (Xc > LowerLimit)) Or (Not Sing And (Xc > LowerLimit) And (Xc < UpperLimit)) Then Check = False Else Check = True
            Else
                If (Xc < LowerLimit) Or (Not Sing And (Xc > UpperLimit)) Then Check = False Else Check = True
            End If
        Else
            If Inside Then
                If (Sing And (Yc > LowerLimit)) Or (Not Sing And (Yc > LowerLimit) And (Yc < UpperLimit)) Then Check = False Else Check = True
            Else
                If (Yc < LowerLimit) Or (Not Sing And (Yc > UpperLimit)) Then Check = False Else Check = True
            End If
        End If

    End Function
    '***************************************************************
    ' Subroutine Name: DrawDimension
    '
    Private Sub DrawDimension(ByRef X1 As Single, ByRef X2 As Single, ByRef Y1 As Single, ByRef Num1 As Single, ByRef Str1 As String, ByRef Cut As Short,
                              ByRef yAlign As Short, ByRef Str2 As String, ByRef Num2 As Single, ByRef XSize As Single)
        Dim i As Single
        Dim Mid As Single
        Dim Tmp As Single
        Dim CutCount As Short
        Dim XArray(3) As Single
        Dim YArray(3) As Single
        Dim TempCut As Short

        If DrawSubroutines.Details.DrawingFlags.DrawDimensions Then
            i = X1
            Tmp = X2
            If X2 < i Then
                i = X2
                Tmp = X1
            End If
            ' A span narrower than XSize / 40 is treated as narrow. Example: XSize 400 gives a
            ' threshold of 10, so a span of 8 is narrow.
            If Tmp - i < XSize / 40.0! Then
                CutCount = -1
            Else
                CutCount = 0
            End If
            Mid = i + Math.Abs(X1 - X2) / 2.0!

            ' Cut draws a break: lines from each end stop XSize / 50 short of Mid, joined by a
            ' three-segment zigzag 2 * XSize / 100 tall. TempCut mirrors the zigzag according to
            ' DrawInletOnLeft. The label is raised by XSize / 100 above the break.
            If Cut Then
                If DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft Then
                    TempCut = -1
                Else
                    TempCut = 1
                End If

                Utils.DrawLine(i, Y1, Mid - XSize / 50.0!, Y1)
                Utils.DrawLine(Tmp, Y1, Mid + XSize / 50.0!, Y1)
                Utils.DrawLine(Mid - TempCut * XSize / 50.0!, Y1, Mid + TempCut * XSize / 100.0!, Y1 - XSize / 100.0!)
                Utils.DrawLine(Mid + TempCut * XSize / 50.0!, Y1, Mid - TempCut * XSize / 100.0!, Y1 + XSize / 100.0!)
                Utils.DrawLine(Mid + TempCut * XSize / 100.0!, Y1 - XSize / 100.0!, Mid - TempCut * XSize / 100.0!, Y1 + XSize / 100.0!)

                WriteAValue1(Num1, Str1, Mid, Y1 + XSize / 100.0!, False, False, 6, 8, 0, Str2, Num2, False)
            Else
                ' For a narrow span, short extension lines of XSize / 50 run outward from both
                ' ends, and the label starts at the end of the right extension so it does not
                ' crowd the span.
                If CutCount < 0 Then
                    Utils.DrawLine(i, Y1, i - XSize / 50.0#, Y1)
                    Utils.DrawLine(Tmp, Y1, Tmp + XSize / 50.0#, Y1)
                    WriteAValue1(Num1, Str1, Tmp + XSize / 50.0#, Y1, False, False, 0, 8, 0, Str2, Num2, False)
                Else
                    Utils.DrawLine(X1, Y1, X2, Y1)
                    WriteAValue1(Num1, Str1, Mid, Y1, False, False, 6, 8, 0, Str2, Num2, False)
                End If
            End If

            ' TempCut now sets arrowhead direction. For a narrow span without Cut, the heads sit
            ' outside the span and point inward; otherwise they sit inside and point outward
            ' toward the ends. Because the test is bitwise, Cut is expected to be 0 or -1.
            If CutCount And (Not Cut) Then
                TempCut = -1
            Else
                TempCut = 1
            End If
            XArray(0) = i
            YArray(0) = Y1
            XArray(1) = i + TempCut * 0.01 * XSize
            YArray(1) = Y1 - 0.0025 * XSize
            XArray(2) = XArray(1)
            YArray(2) = Y1 + 0.0025 * XSize
            XArray(3) = XArray(0)
            YArray(3) = YArray(0)
            ' The fill is selected once here and restored only after the second arrowhead, so both
            ' heads share one select/restore pair. Keep the two polygons between them.
            If DrawSubroutines.Details.DXF Then
                DrawSubroutines.Details.Drawing.ObjectSelect(20)
                Utils.DrawPolygon(4, XArray, YArray)
            Else
                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BlackBrush)
                Utils.DrawPolygon(4, XArray, YArray)
            End If

            XArray(0) = Tmp
            YArray(0) = Y1
            XArray(1) = Tmp - TempCut * 0.01 * XSize
            YArray(1) = Y1 - 0.0025 * XSize
            XArray(2) = XArray(1)
            YArray(2) = Y1 + 0.0025 * XSize
            XArray(3) = XArray(0)
            YArray(3) = YArray(0)
            If DrawSubroutines.Details.DXF Then
                Utils.DrawPolygon(4, XArray, YArray)
                DrawSubroutines.Details.Drawing.ObjectSelect(21)
            Else
                Utils.DrawPolygon(4, XArray, YArray)
                DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws a vertical dimension from Y1 to Y2 with the value written rotated 90 degrees at the
    ''' midpoint and outward-pointing arrowheads at both ends. Unlike the horizontal routines, it
    ''' does not check the DrawDimensions flag.
    ''' </summary>
    Private Sub DrawVertDimension(ByRef X1 As Single, ByRef Y1 As Single, ByRef Y2 As Single, ByRef Num As Single, ByRef yAlign As Short, ByRef InletLeft As Short)
        Dim Tmp As Single
        Dim i As Single
        Dim Mid As Single
        Dim XArray(3) As Single
        Dim YArray(3) As Single

        i = Y1
        Tmp = Y2
        If Y2 < i Then
            i = Y2
            Tmp = Y1
        End If
        Mid = i + Math.Abs(Y1 - Y2) / 2.0!
        Utils.DrawLine(X1, Y1, X1, Y2)

        ' On screen the rotated Font90 is selected for the value and Font10 is restored
        ' afterwards. In DXF the rotation is set to 0 here, and the 90 passed to WriteAValue1
        ' carries the angle.
        If Not DrawSubroutines.Details.DXF Then
            DrawSubroutines.Details.Drawing.ObjectSelect(Font90)
        Else
            DrawSubroutines.Details.Drawing.DXFTextRot = 0.0!
        End If
        WriteAValue1(Num, "", X1, Mid, False, False, 6, 8, 90, "", 0.0!, False)
        If Not DrawSubroutines.Details.DXF Then
            DrawSubroutines.Details.Drawing.ObjectSelect(Font10)
        Else
            DrawSubroutines.Details.Drawing.DXFTextRot = 0.0!
        End If
        ' The lower head has its tip at the smaller Y with its base 0.01 * XSize above it. The
        ' upper head repeats this mirrored at Tmp.
        XArray(0) = X1
        YArray(0) = i
        YArray(1) = i + 0.01 * XSize
        XArray(1) = X1 - 0.0025 * XSize
        YArray(2) = YArray(1)
        XArray(2) = X1 + 0.0025 * XSize
        XArray(3) = XArray(0)
        YArray(3) = YArray(0)
        If DrawSubroutines.Details.DXF Then
            DrawSubroutines.Details.Drawing.ObjectSelect(20)
            Utils.DrawPolygon(4, XArray, YArray)
            DrawSubroutines.Details.Drawing.ObjectSelect(21)
        Else
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BlackBrush)
            Utils.DrawPolygon(4, XArray, YArray)
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
        End If

        YArray(0) = Tmp
        XArray(0) = X1
        YArray(1) = Tmp - 0.01 * XSize
        XArray(1) = X1 - 0.0025 * XSize
        YArray(2) = YArray(1)
        XArray(2) = X1 + 0.0025 * XSize
        XArray(3) = XArray(0)
        YArray(3) = YArray(0)
        If DrawSubroutines.Details.DXF Then
            DrawSubroutines.Details.Drawing.ObjectSelect(20)
            Utils.DrawPolygon(4, XArray, YArray)
            DrawSubroutines.Details.Drawing.ObjectSelect(21)
        Else
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BlackBrush)
            Utils.DrawPolygon(4, XArray, YArray)
            DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.WhiteBrush)
        End If
    End Sub

#End Region

End Module
