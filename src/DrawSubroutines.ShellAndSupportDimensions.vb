' Draws dimension and annotation details of an exchanger drawing: the shell inside-diameter
' dimension, a support plate, nozzle identification bubbles or flow arrows, and chained
' support-location dimensions. Every routine works through the shared Details object, drawing on
' Details.Drawing directly or through Utils helpers. Each routine branches on whether the output
' is DXF or raster. In raster mode the font and brush objects it creates are deleted before it
' returns. Nozzle annotation merges the identifications of coincident nozzles only for the
' duration of one call, and support dimensions are chained left to right, each measured from the
' previous feature.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports ATVTubeLayoutDataEditor.NozzleLayoutModule
Imports ATVTubeLayoutDataEditor.TubeLayoutModule
Imports System.Collections.Generic
Imports LorreVio.STDrawings

Partial Module DrawSubroutines


    ''' <summary>
    ''' Chooses an x position along the shell from the first two shell nozzle locations and draws
    ''' the I/D dimension there, plus an arrowed wall-thickness dimension at the top. The return
    ''' value is never assigned, so it is 0.
    ''' </summary>
    Private Function DimensionShellID(ByRef Shell As SPCylinder, ByRef colShellNozzles As List(Of SPNozzle), ByRef SavedFont As Integer, ByRef FontSize As Short, ByRef ShellStart As Single, ByRef fScale As Single, ByRef DrawBellows As Boolean) As Integer
        'Draws the arrow in the Shell Side ID and writes the dimension next to it
        'This includes the Shell Inlet if it is on the shell
        Dim i As Integer
        Dim TempNozzle As SPNozzle
        Dim InletLocation As Single
        Dim FirstWeldSeam As Single
        Dim MinLocation As Single
        Dim FontAngle As Integer
        Dim TextSize As Single
        Dim PrevFont As Integer
        With Details
            'Save Current Font and Size 
            If .DrawingFlags.DrawInletOnLeft Then i = Utils.CreateAndSelectFontSize(FontSize, 90, Nothing) Else i = Utils.CreateAndSelectFontSize(FontSize, 270, Nothing) 'Style is to the left of the line but Down the line for horizontal exchangers
            'Find the lowest FirstWeldSeamLocation
            MinLocation = 100000
            For Each TempNozzle In colShellNozzles
                If .Exchanger.ShellType = "K" Then
                    If TempNozzle.ActualLocation < MinLocation And TempNozzle.WeldedTo <> mEnums.eNozzleWeldedTo.eNWCone Then
                        MinLocation = TempNozzle.ActualLocation
                    End If
                ElseIf TempNozzle.ActualLocation < MinLocation Then
                    MinLocation = TempNozzle.ActualLocation
                End If
            Next
            'Find the one after that
            FirstWeldSeam = 100000
            For Each TempNozzle In colShellNozzles
                If .Exchanger.ShellType = "K" Then
                    If TempNozzle.ActualLocation < FirstWeldSeam And TempNozzle.ActualLocation > MinLocation And TempNozzle.WeldedTo <> mEnums.eNozzleWeldedTo.eNWCone Then
                        FirstWeldSeam = TempNozzle.ActualLocation
                    End If
                ElseIf TempNozzle.ActualLocation < FirstWeldSeam And TempNozzle.ActualLocation > MinLocation Then
                    FirstWeldSeam = TempNozzle.ActualLocation
                End If
            Next
            ' With no second nozzle, TextSize is a fraction of the shell length, not a font size.
            ' With ShellStart 0 and Length 3000, no nozzle or a first nozzle at 800 (under a
            ' third, 1000) gives 1500 at fraction 0.5 or 900 at 0.3. A first nozzle at 1600 gives
            ' 800, halfway to it.
            If FirstWeldSeam > 99999 Then 'No Nozzles after Tube Sheet
                ' The 0.3 fraction applies only when the shell type is none of I, J, G, X or K,
                ' internals are not drawn and bellows are drawn.
                If .Exchanger.ShellType <> "I" And .Exchanger.ShellType <> "J" And .Exchanger.ShellType <> "G" And .Exchanger.ShellType <> "X" And .Exchanger.ShellType <> "K" And Not .DrawingFlags.DrawInternals And DrawBellows Then
                    TextSize = 0.3 'Not an expansion joint/ fixed ring exchanger
                Else
                    TextSize = 0.5
                End If
                If MinLocation > 99999 Then
                    InletLocation = ShellStart + TextSize * Shell.Length
                Else
                    If MinLocation - ShellStart < Shell.Length / 3 Then
                        InletLocation = ShellStart + TextSize * Shell.Length
                    Else
                        InletLocation = (ShellStart + MinLocation) / 2
                    End If
                End If
            Else
                'Position the dimension next to the inlet or outlet nozzle
                If .Exchanger.ShellType = "E" And Not .DrawingFlags.DrawInternals And DrawBellows Then 'Biase Inlet/Outlet side to not overlap the bellows
                    If .DrawingFlags.DrawInletOnLeft Then
                        ' With MinLocation 600 and FirstWeldSeam 2400, this gives 1200 for inlet
                        ' on the left and 1800 for the other side, against 1500 for the midpoint
                        ' used below.
                        InletLocation = MinLocation + (FirstWeldSeam - MinLocation) / 3 'This is the click point for the dimension
                    Else
                        InletLocation = MinLocation + 2 * (FirstWeldSeam - MinLocation) / 3 'This is the click point for the dimension
                    End If
                Else
                    InletLocation = (MinLocation + FirstWeldSeam) / 2 'This is the click point for the dimension
                End If
            End If

            'Vertical Case
            If Not Details.Exchanger.Horizontal Then
                FontAngle = .Drawing.TextRotation
                PrevFont = i
                i = Utils.CreateAndSelectFontSize(FontSize, 270, Nothing) 'Style is to the left of the line
                If Not .DXF Then .Drawing.ObjectDelete(PrevFont)
                If Not Details.DrawingFlags.DrawVertical Then
                    PrevFont = i
                    i = Utils.CreateAndSelectFontSize(FontSize, 90, Nothing) 'Style is to the right of the line
                    If Not .DXF Then .Drawing.ObjectDelete(PrevFont)
                End If
            End If

            ' The dimension line spans the full inside diameter at InletLocation, from -D/2 to
            ' +D/2, and its text carries the " I/D" suffix.
            Utils.VerticalLine(.Exchanger.ShellType, InletLocation, -0.5 * Shell.Diameter, 0.5 * Shell.Diameter, 0.25 * .Scale10, 0.5 * .Scale10, Shell.Diameter, -1, 0, False, " I/D", False, "")
            ' Short dashed ticks reach one Scale10 either side of the dimension line along each
            ' inside wall line.
            Utils.DashLine(InletLocation - .Scale10, -0.5 * Shell.Diameter, InletLocation + .Scale10, -0.5 * Shell.Diameter)
            Utils.DashLine(InletLocation - .Scale10, 0.5 * Shell.Diameter, InletLocation + .Scale10, 0.5 * Shell.Diameter)
            ' The thickness dimension sits at the outer surface y = D/2 + thickness with width
            ' equal to the thickness; its arrow side follows DrawInletOnLeft.
            Utils.VerticalLineWithTwoArrows(InletLocation - .Scale10, InletLocation + .Scale10, 0.5 * Shell.Diameter + Shell.Thickness, 0.5 * Shell.Diameter + Shell.Thickness, Shell.Thickness, "", "", .DrawingFlags.DrawInletOnLeft, False, True, fScale, True, "")

            ' Reselects a font at the rotation captured before the vertical-case swaps, so later
            ' text keeps its earlier orientation.
            If Not Details.Exchanger.Horizontal Then
                PrevFont = i
                i = Utils.CreateAndSelectFontSize(FontSize, FontAngle, Nothing)
                If Not .DXF Then .Drawing.ObjectDelete(PrevFont)
            End If

            ' DXF output creates no font objects to release, so deletion happens only for raster
            ' output.
            If Not .DXF Then
                .Drawing.ObjectDelete(i)
            End If
        End With
    End Function

    ''' <summary>
    ''' Draws a baffle-shaped plate at X1 on the support plate layer: across the baffle diameter in
    ''' mechanical drawings, otherwise out to the shell's outer surface. The entry layer is not
    ''' restored. Y1 and Y2 are mirrored in the caller's variables, so 10 and 50 become -50 and -10,
    ''' keeping Y1 &lt;= Y2. Returns 0.
    ''' </summary>
    Private Function DrawASupportPlate(ByRef X1 As Single, ByRef Y1 As Single, ByRef Y2 As Single, ByRef ExchBaffles As SPBaffles, ByRef Shell As SPCylinder) As Integer
        Dim i As Short
        Dim SavedDouble As Single

        With Details
            ' Save current layer
            i = .Drawing.DXFLayer
            'turn on the support plate layer
            .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfSupportPlate)
            If .DrawingFlags.Mechanical Then
                DrawABaffle(X1, -ExchBaffles.Diameter / 2, ExchBaffles.Thickness, ExchBaffles.Diameter / 2)
            Else
                DrawABaffle(X1, -(Shell.Diameter / 2 + Shell.Thickness), ExchBaffles.Thickness, Shell.Diameter / 2 + Shell.Thickness)
            End If

            ' If the layer on entry was Baffle1 the next layer is Baffle2; any other entry layer
            ' leads to Baffle1.
            If i = .DXFLayer(eDXFLayer.dxfBaffle1) Then
                .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfBaffle2)
            Else
                .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfBaffle1)
            End If

            ' Reflect about X axis
            SavedDouble = Y1 : Y1 = -Y2 : Y2 = -SavedDouble

        End With
    End Function

    ''' <summary>
    ''' InStr returns a position, and a non-zero position counts as True under Option Strict Off.
    ''' "B16.5" is checked first; text with neither gives "". For example "ASME B16.47 Series A"
    ''' gives "B16.47".
    ''' </summary>
    Private Function GetShortString(ByRef sFlangeType As String) As String
        GetShortString = ""
        If InStr(sFlangeType, "B16.5") Then GetShortString = "B16.5" Else If InStr(sFlangeType, "B16.47") Then GetShortString = "B16.47"
    End Function

''' <summary>
''' Merges the labels of nozzles that share a position, then draws either an identification bubble
''' or a flow arrow for each nozzle still shown. Finally it resets every nozzle's label and flags.
''' Returns 0.
''' </summary>
Public Function AnnotateNozzleCollection(ByRef colNozzles As List(Of SPNozzle), ByRef BubbleRadius As Single, ByRef TextYCoord As Single, ByRef Horizontal As Boolean, Optional ByRef InletColour As Object = Nothing) As Integer
        Dim NozzleToChange As _ISPComponent
        Dim BaseNozzle As _ISPComponent
        Dim TestNozzle As SPNozzle
        Dim BaseIsTestNozzle As SPNozzle
        Dim FontToUse As Integer
        Dim BrushToUse As Integer
        Dim MechanicalArrowScalingFactor As Single
        Dim SaveFill As String
        With Details
            SaveFill = .Drawing.FillColour
            ' The factor scales the offsets of axial flow arrows, and only in mechanical drawings.
            If .DrawingFlags.Mechanical Then MechanicalArrowScalingFactor = 1.2941177F Else MechanicalArrowScalingFactor = 1
            'Replace Nozzle's identification with concatentation of all the identifications which
            'are close to its location
            If Not .DrawingFlags.NozzleDesignations Then
                If Not .DXF Then
                    'Save the Font for the Legend notes and a Brush for the blocks
                    FontToUse = .Drawing.BrushCreate(&HC0C0C0)
                    .Drawing.ObjectSelect(FontToUse)

                    'Do a Test For a different colour for the inlet nozzle of a reboiler
                    If Not IsNothing(InletColour) Then
                        ' InletColour is compared with the literal "red"; any other non-Nothing
                        ' value gives a blue brush.
                        If InletColour = "red" Then
                            BrushToUse = .Drawing.BrushCreate(RGB(255, 0, 0))
                        Else
                            BrushToUse = .Drawing.BrushCreate(RGB(0, 0, 255))
                        End If
                    End If
                End If
            End If
            ' Pairwise pass: two shown nozzles with different identifications merge when their
            ' XCentre and Angle match within 0.0001, or when their angles match and both weld to
            ' the same dished head. The second is hidden, so each group merges once into its first
            ' member in list order: coincident N1, N2 and N3 make N1 read "N1 N2 N3". Equal
            ' identifications never merge.
            For Each TestNozzle In colNozzles
                BaseNozzle = CType(TestNozzle, _ISPComponent)
                For Each BaseIsTestNozzle In colNozzles
                    NozzleToChange = CType(BaseIsTestNozzle, _ISPComponent)
                    If NozzleToChange.Identification <> BaseNozzle.Identification And TestNozzle.DrawIdentification And BaseIsTestNozzle.DrawIdentification Then
                        If Abs(TestNozzle.XCentre - BaseIsTestNozzle.XCentre) < 0.0001 And Abs(TestNozzle.Angle - BaseIsTestNozzle.Angle) < 0.0001 Then 'We have two nozzles at the same location
                            BaseNozzle.Identification = BaseNozzle.Identification & " " & NozzleToChange.Identification
                            ' The two nested negations hold only when exactly one of the pair is
                            ' an Inlet, so the double arrow marks an inlet and a non-inlet sharing
                            ' one spot.
                            If Not (TestNozzle.NozzleFunction = "Inlet" And BaseIsTestNozzle.NozzleFunction = "Inlet") Then
                                If Not (TestNozzle.NozzleFunction <> "Inlet" And BaseIsTestNozzle.NozzleFunction <> "Inlet") Then
                                    'Draw double sided flow arrow around nozzle
                                    TestNozzle.DrawDoubleFlowArrow = True
                                End If
                            End If
                            BaseIsTestNozzle.DrawIdentification = False        'Do not draw second Identification symbol
                        ElseIf Abs(TestNozzle.Angle - BaseIsTestNozzle.Angle) < 0.0001 And TestNozzle.WeldsTo = BaseIsTestNozzle.WeldsTo And InStr(LCase(TestNozzle.WeldsTo), "dished head") <> 0 Then
                            ' We have two stud tensioner nozzles on dished head
                            BaseNozzle.Identification = BaseNozzle.Identification & " " & NozzleToChange.Identification
                            If Not (TestNozzle.NozzleFunction = "Inlet" And BaseIsTestNozzle.NozzleFunction = "Inlet") Then
                                If Not (TestNozzle.NozzleFunction <> "Inlet" And BaseIsTestNozzle.NozzleFunction <> "Inlet") Then
                                    'Draw double sided flow arrow around nozzle
                                    TestNozzle.DrawDoubleFlowArrow = True
                                End If
                            End If
                            BaseIsTestNozzle.DrawIdentification = False        'Do not draw second Identification symbol
                        End If
                    End If
                Next BaseIsTestNozzle

                'Annotate the nozzle with its identification
                If TestNozzle.DrawIdentification Then
                    ' Designation mode writes the identification text and draws a bubble around
                    ' it; otherwise a flow arrow replaces the label.
                    If .DrawingFlags.NozzleDesignations Then
                        If Not Horizontal And .DrawingFlags.DrawVertical Then
                            If .DXF Then

                                ' In DXF vertical output the first anchor point is raised by 50 in
                                ' y above the second.
                                Utils.WriteTextAlign(6, 0, TestNozzle.XCentre, TestNozzle.YCentre - TextYCoord - Details.yAdd + 50, TestNozzle.XCentre, TestNozzle.YCentre - TextYCoord - Details.yAdd, BaseNozzle.Identification)
   
                            Else
                                Utils.WriteTextAlign(6, 0, TestNozzle.XCentre, TestNozzle.YCentre - TextYCoord - Details.yAdd, TestNozzle.XCentre, TestNozzle.YCentre - TextYCoord - Details.yAdd, BaseNozzle.Identification)

                            End If
                        ElseIf (Horizontal Or Not .DrawingFlags.DrawVertical) Then
                            If .DXF Then
                                'Horizontal vessel in DXF formant 
                                'Auto text needs to be orientated different
                                'Normally style for a horizontal vessel is right hand above line as look at the nozzles from the right
                                'Style for DXF needs to be to left below
                                Dim Angle As Double = Details.Drawing.TextRotation
                                ' Text rotation is forced to 0 for this one DXF write and put back
                                ' straight after, so later text is unaffected.
                                Details.Drawing.TextRotation = 0
                                Utils.WriteTextAlign(6, 8, TestNozzle.XCentre, TestNozzle.YCentre - TextYCoord - Details.yAdd, TestNozzle.XCentre, TestNozzle.YCentre - TextYCoord - Details.yAdd, BaseNozzle.Identification)
                                Details.Drawing.TextRotation = CSng(Angle) 'put back to what it was 

                            Else
                                'Horizontal vessel in JPEG format
                                'Auto text needs to be orientated different
                                'Normally style for a horizontal vessel is right hand above line as look at the nozzles from the right
                                'Style for JPEG orientate nozzle to right  
                                Utils.WriteTextAlign(6, 8, TestNozzle.XCentre, TestNozzle.YCentre - TextYCoord - Details.yAdd, TestNozzle.XCentre, TestNozzle.YCentre - TextYCoord - Details.yAdd, BaseNozzle.Identification)
                            End If
                        End If

                        'Draw bubble
                        Utils.DrawLine(CSng(TestNozzle.XCentre - 0.5 * BubbleRadius * (Len(BaseNozzle.Identification) - 1)), TestNozzle.YCentre - BubbleRadius - Details.yAdd, CSng(TestNozzle.XCentre + 0.5 * BubbleRadius * (Len(BaseNozzle.Identification) - 1)), TestNozzle.YCentre - BubbleRadius - Details.yAdd)
                        ' The bubble is a stadium: two horizontal lines at plus and minus
                        ' BubbleRadius joined by semicircles centred 0.5*R*(Len-1) either side of
                        ' XCentre. "N1 N2" (5 characters) with R = 10 puts the centres at plus and
                        ' minus 20, for a total width of 60.
                        Utils.DrawLine(CSng(TestNozzle.XCentre - 0.5 * BubbleRadius * (Len(BaseNozzle.Identification) - 1)), TestNozzle.YCentre + BubbleRadius - Details.yAdd, CSng(TestNozzle.XCentre + 0.5 * BubbleRadius * (Len(BaseNozzle.Identification) - 1)), TestNozzle.YCentre + BubbleRadius - Details.yAdd)
                        ' Vertical DXF drawings without the front head at the top use swapped
                        ' start and end angles so the semicircles still face outward.
                        If .DrawingFlags.DrawVertical And Not Horizontal And .DXF And Not .Exchanger.FrontHeadAtTop Then
                            Utils.DrawArc(0, BubbleRadius, 270, 90, CSng(TestNozzle.XCentre - 0.5 * BubbleRadius * (Len(BaseNozzle.Identification) - 1)), TestNozzle.YCentre)
                            Utils.DrawArc(0, BubbleRadius, 90, -90, CSng(TestNozzle.XCentre + 0.5 * BubbleRadius * (Len(BaseNozzle.Identification) - 1)), TestNozzle.YCentre)
                        Else
                            Utils.DrawArc(0, BubbleRadius, 90, 270, CSng(TestNozzle.XCentre - 0.5 * BubbleRadius * (Len(BaseNozzle.Identification) - 1)), TestNozzle.YCentre)
                            Utils.DrawArc(0, BubbleRadius, -90, 90, CSng(TestNozzle.XCentre + 0.5 * BubbleRadius * (Len(BaseNozzle.Identification) - 1)), TestNozzle.YCentre)
                        End If
                    Else
                        'Replace with a flow arrow symbol
                        If Not IsNothing(InletColour) Then
                            ' The coloured fill and brush stay selected for later nozzles, since
                            ' they are reset only after the loop.
                            .Drawing.FillColour = CStr(InletColour)
                            .Drawing.ObjectSelect(BrushToUse)
                        End If

                        ' Axial and cone layouts get horizontal arrows. With R = 10 and factor 1,
                        ' an inlet arrow runs from X+5 to X-35 and any other from X+30 to X-10.
                        If IsAxialNozzle(colNozzles) Or IsSingleCone(colNozzles) Or IsDoubleCone(colNozzles) Then
                            If TestNozzle.NozzleFunction = "Inlet" Then 'Reversed Direction
                                Utils.DrawAxialFlowArrow(1, 0, CSng(TestNozzle.XCentre + (MechanicalArrowScalingFactor * 0.5 * BubbleRadius)), TestNozzle.YCentre, CSng(TestNozzle.XCentre - (MechanicalArrowScalingFactor * 3.5 * BubbleRadius)), TestNozzle.NozzleFunction)
                            Else
                                Utils.DrawAxialFlowArrow(1, 0, TestNozzle.XCentre + MechanicalArrowScalingFactor * 3 * BubbleRadius, CSng(TestNozzle.YCentre), TestNozzle.XCentre - MechanicalArrowScalingFactor * (BubbleRadius), TestNozzle.NozzleFunction)

                            End If
                        Else
                            ' For radial nozzles the arrow starts R inside the nozzle, toward the
                            ' centreline, and runs 3R outward: downward below the axis, upward
                            ' above it.
                            If TestNozzle.YCentre < 0 Then
                                If TestNozzle.DrawDoubleFlowArrow Then
                                    TLDrawRoutines.DrawFlowDirectionArrow(1, 0, TestNozzle.XCentre, TestNozzle.YCentre + BubbleRadius, TestNozzle.YCentre - 3 * BubbleRadius, TestNozzle.NozzleFunction, True)
                                Else
                                    TLDrawRoutines.DrawFlowDirectionArrow(1, 0, TestNozzle.XCentre, TestNozzle.YCentre + BubbleRadius, TestNozzle.YCentre - 3 * BubbleRadius, TestNozzle.NozzleFunction, False) 'Draw an Arrow to show relative flow 
                                End If
                            Else
                                If TestNozzle.DrawDoubleFlowArrow Then
                                    TLDrawRoutines.DrawFlowDirectionArrow(1, 0, TestNozzle.XCentre, TestNozzle.YCentre - BubbleRadius, TestNozzle.YCentre + 3 * BubbleRadius, TestNozzle.NozzleFunction, True) 'Draw an Arrow to show relative flow 
                                Else
                                    TLDrawRoutines.DrawFlowDirectionArrow(1, 0, TestNozzle.XCentre, TestNozzle.YCentre - BubbleRadius, TestNozzle.YCentre + 3 * BubbleRadius, TestNozzle.NozzleFunction, False) 'Draw an Arrow to show relative flow 
                                End If
                            End If
                        End If
                    End If

                End If
            Next TestNozzle

            'Reset the identifications to the nozzle designations
            For Each TestNozzle In colNozzles
                 ' Resetting every nozzle keeps merges and flags from carrying into the next call.
                 ' Identification reverts to NozzleDesignation, not to its value on entry.
                 TestNozzle.DrawIdentification = True
                TestNozzle.DrawDoubleFlowArrow = False
                BaseNozzle = CType(TestNozzle, _ISPComponent)
                BaseNozzle.Identification = TestNozzle.NozzleDesignation
            Next TestNozzle
            If Not .DrawingFlags.NozzleDesignations Then
                If Not .DXF Then
                    'Reset to Default values
                    .Drawing.ObjectSelect(.Pens.WhiteBrush)
                    .Drawing.ObjectDelete(FontToUse)
                    ' BrushToUse exists only when InletColour was given.
                    If Not IsNothing(InletColour) Then .Drawing.ObjectDelete(BrushToUse)

                End If
            End If
            .Drawing.FillColour = SaveFill
        End With
    End Function

    ''' <summary>
    ''' Chains horizontal dimensions from StartX through the mechanical nozzle dimensions,
    ''' optionally the inlet tube sheet face, then each support in ascending location. Returns 0.
    ''' </summary>
    Private Function AddSupportDimensions(ByRef StartX As Single, ByRef colStatHeadNozzles As List(Of SPNozzle), ByRef colSupports As List(Of SPSupport), ByRef InletTubeSheetFace As Single, ByRef DotDashPen As Integer, ByRef SavedPen As Integer, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef Y0 As Single, ByRef Y2 As Single, ByRef Y3 As Single, ByRef Y4 As Single, ByRef fScale As Single, ByRef Shell As SPCylinder, ByRef FontSize As Short, Optional ByRef AllowSupportMovement As Boolean = False) As Integer
        Dim XLocation As Single
        Dim SavedDouble As Single
        Dim i As Short
        Dim OrderIndex As Short
        Dim TempSupport As SPSupport
        Dim ClosestSupport As SPSupport
        Dim Distance As Single
        Dim LowerY As Single
        Dim SupportIndex As Short
        With Details
            'This part of the drawing routine draws dimensions

            XLocation = StartX : i = 0
            ' Insert Mechanical Nozzle Dimensions
            AddMechanicalNozzleDimensions(colStatHeadNozzles, XLocation, DotDashPen, SavedPen, Y0, Y2, Y3, colEnv, fScale, i, FontSize, False, Nothing, False)

            ' The tube sheet link is measured at Y4 only when both Y4 and Y2 are negative,
            ' otherwise at Y3; XLocation then moves to the face so the support chain starts there.
            If .DrawingFlags.DimensionToTubeSheet Then
                Utils.DrawLine(InletTubeSheetFace, Y4 + 0.5 * .Scale10, InletTubeSheetFace, Y2 - 0.5 * .Scale10)
                If Y4 < 0 And Y2 < 0 Then
                    Annotate(XLocation, InletTubeSheetFace, Y4, Abs(InletTubeSheetFace - XLocation), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, SavedDouble, colEnv, Nothing, Nothing, Nothing, Nothing, "", False)
                Else
                    Annotate(XLocation, InletTubeSheetFace, Y3, Abs(InletTubeSheetFace - XLocation), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, SavedDouble, colEnv, Nothing, Nothing, Nothing, Nothing, "", False)
                End If
                XLocation = InletTubeSheetFace
            End If

            ' Each pass picks the support with the smallest location strictly beyond XLocation.
            ' StartX 0 with supports at 2000, 500 and 1200 gives 0-500, 500-1200 and 1200-2000.
            ' Only one of several supports at the same location is dimensioned. Supports at or
            ' before the start, or more than 100000 beyond the current point, are never picked.
            Do 'This is the order the supports were drawn in
                OrderIndex = -1 : ClosestSupport = Nothing : Distance = 100000
                For Each TempSupport In colSupports
                    OrderIndex = OrderIndex + 1
                    If TempSupport.ActualLocation > XLocation Then
                        If Abs(TempSupport.ActualLocation - XLocation) < Distance Then
                            Distance = Abs(TempSupport.ActualLocation - XLocation)
                            ClosestSupport = TempSupport
                            SupportIndex = OrderIndex
                        End If
                    End If
                Next
                If ClosestSupport Is Nothing Then Exit Do

                ' The extension line is drawn with the dot-dash pen from Y3 up to half a Scale10
                ' past Y2, then the saved pen is reselected.
                .Drawing.ObjectSelect(DotDashPen)
                LowerY = Y3
                Utils.DrawLine(ClosestSupport.ActualLocation, LowerY, ClosestSupport.ActualLocation, Y2 + 0.5 * .Scale10)
                .Drawing.ObjectSelect(SavedPen)

                ' i continues from its value after the nozzle dimensions. Str puts a leading space
                ' before positive numbers, so the label reads "Support Location  1" with two
                ' spaces.
                i = i + 1
                If AllowSupportMovement Then
                    ' colSupports(SupportIndex) is ClosestSupport itself, because SupportIndex
                    ' recorded its position during the search.
                    Annotate(XLocation, ClosestSupport.ActualLocation, LowerY, Abs(ClosestSupport.ActualLocation - XLocation), "", "Support Location " & Str(i), "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, SavedDouble, colEnv, colSupports(SupportIndex), Shell, Nothing, Nothing, "", False)
                Else
                    Annotate(XLocation, ClosestSupport.ActualLocation, LowerY, Abs(ClosestSupport.ActualLocation - XLocation), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, SavedDouble, colEnv, colSupports(SupportIndex), Shell, Nothing, Nothing, "", False)
                End If
                ' Moving XLocation to this support chains the next dimension from it. Since the
                ' threshold strictly increases, the loop ends.
                XLocation = ClosestSupport.ActualLocation
            Loop
        End With
    End Function
End Module
