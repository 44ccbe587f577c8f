' Draws the circular cross-section views of the drawing: the shell circle and centerlines, the
' nozzle labels and the nozzle stubs, or the support outline with its standout dimension when
' there are no nozzles, plus a pipe cross-section with two stacked sets of concentric circles.
' Both routines work in the current drawing origin and read scale, pens, layers and flags from the
' module-level Details. In screen mode a pen or font must be selected before drawing and deleted
' after the default pen is reselected, while DXF mode skips pen handling and only switches layers.
' Labels are placed first, then nozzle stubs are drawn through CrossSectionNozz with the
' identification keys built during labelling.
Option Strict Off
Option Explicit On

Imports ATVDrawUtils

Partial Module DrawSubroutines
    Private StaticValues() As Short

#Region "CROSS SECTION VIEW"
    ''' <summary>
    ''' Draws around (0,0), the circle center, with radius Diam/2. Nozzles with Angle strictly
    ''' between 90 and 270 go to the negative side with sRr1 and sCKey. Every other angle, including
    ''' exactly 90 and 270, goes to the positive side with sRr2 and sKey. colNozzles, when given,
    ''' takes precedence over Noz1/Noz2/NoOfNozzles. A support is drawn only when no collection is
    ''' passed and NoOfNozzles is below 1.
    ''' </summary>
    Private Sub CrossSections(ByRef Exch As SPExchanger, ByRef Diam As Single, ByRef NoOfNozzles As Short, ByRef Noz1 As SPNozzle, ByRef Noz2 As SPNozzle, ByRef ShellType As String, ByRef NozzleHeight As Single, ByRef Gap As Short, ByRef Sup1 As SPSupport, _
                    ByRef iCount As Short, ByRef XSave() As Single, ByRef Y1Save() As Single, ByRef Y2Save() As Single, ByRef MSave() As Short, ByRef NumSave As Short, _
                    ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef sRr1 As String, ByRef sRr2 As String, ByRef sRr3 As String, ByRef FontSize As Short, ByRef iIndex As Short, ByRef fScale As Single, _
                    Optional ByRef colSupports As List(Of SPSupport) = Nothing, Optional ByRef colNozzles As List(Of SPNozzle) = Nothing)

        'Cross section of part of shell with a nozzle

        Dim SPDrawingDetails As SPDrawingDetails
        ' A local alias for the module-level Details, so the With block and the layer lookups both
        ' read the same object.
        SPDrawingDetails = Details
        Dim X As Single
        Dim Y As Single
        Dim R As Single
        Dim S As Single
        Dim N As Single
        Dim A1 As Single
        Dim A2 As Single
        Dim TString As String
        Dim TString2 As String
        Dim i As Short
        Dim NN As Short
        Dim thickness As Single
        Dim a_inrange As Single
        Dim a_outrange As Single
        Dim R_top As Single
        Dim Legs_thickness As Single
        Dim Sup_thickness As Single
        Dim Sup_wrapper_thickness As Single
        Dim R_top_wrapper As Single
        Dim Y1 As Single
        Dim Y2 As Single

        Dim SName As String
        Dim bDone As Boolean
        Dim temp As Single
        Dim temp2 As Boolean
        Dim id2 As _ISPComponent
        Dim id1 As _ISPComponent
        Dim sup As SPSupport
        Dim dim1 As SPEnvelope
        Dim cNoz As SPNozzle
        Dim cNoz1 As SPNozzle = Nothing
        Dim cNoz2 As SPNozzle = Nothing
        Dim bNozzleCurrent As Boolean
        Dim back As String
        Dim front As String
        Dim lblFheight As String
        Dim lblRheight As String
        Dim reinforcement As Single
        Dim iFont As Integer

        With SPDrawingDetails

            ' S and N start at 0 and 360 so the circle call below gets a full sweep. They are then
            ' reused at 93-94 to hold the nozzle angles.
            X = 0 'txt shortcut ;-)
            Y = 0
            R = 0.5 * Diam 'txt Radius
            S = 0
            N = 360

            If Not .DXF Then .Drawing.ObjectSelect(.Pens.BoldPen)
            ' The shell circle is skipped only when NoOfNozzles is exactly 0. A negative count
            ' still draws the circle, but no centerlines, because those need a count above 0.
            If NoOfNozzles <> 0 Then DrawEllipse(0, R, R, S, N, X, Y) 'txt CROSS SECTION CIRCLE

            If Not .DXF Then .Drawing.ObjectSelect(.Pens.NewPen)

            ' In screen mode a new pen is created here and deleted at 91, after NewPen is selected
            ' again so the created pen is no longer active. In DXF mode Pdef is just 3 and no pen
            ' object exists.
            Dim Pdef As Integer
            If Not .DXF Then
                Pdef = .Drawing.PenCreate(3, 1, 0)
            Else
                Pdef = 3
            End If
            If Not .DXF Then .Drawing.ObjectSelect(Pdef)
            .Drawing.DXFLayer = SPDrawingDetails(STDrawings.eDXFLayer.dxfDimensions)

            If NoOfNozzles > 0 Then
                ' Each centerline overshoots the circle by 2.1·Scale10 on both ends. With R=500
                ' and Scale10=10, the horizontal line runs from x=-521 to x=521.
                DrawLine(-R - 2.1 * .Scale10, 0, _
                        2.1 * .Scale10 + R, 0)

                DrawLine(0, -R - 2.1 * .Scale10, _
                   0, 2.1 * .Scale10 + R)
            End If
            If Not .DXF Then .Drawing.ObjectSelect(.Pens.NewPen)
            If Not .DXF Then .Drawing.ObjectDelete(Pdef)

            ' These angles pick the label side in the explicit-nozzle path and feed the
            ' coincidence test at 168. If Noz2 is Nothing, N keeps 360.
            If Not Noz1 Is Nothing Then S = Noz1.Angle
            If Not Noz2 Is Nothing Then N = Noz2.Angle

            'Annotations
            Dim sKey As String
            Dim sCKey As String
            ' There are two passes over the collection, one per side. On each side only the first
            ' nozzle not welded to a dished head gets a label, guarded by bDone. Every nozzle on
            ' that side, dished-head ones included, is still appended to the side's key.
            If Not colNozzles Is Nothing Then

                bDone = False
                For Each NoZ10 As SPNozzle In colNozzles
                    If NoZ10.Angle > 90 And NoZ10.Angle < 270 Then
                        If InStr(LCase(NoZ10.WeldsTo), "dished head") = 0 Then
                            If bDone = False Then
                                AnnotateCrossSectionNozzle(NoZ10, R, -(R + 1.75 * .Scale10), ShellType, FontSize, 0.25 * .Scale10, 0.5 * .Scale10, colEnv, sRr1, 1)

                                ' An offset with magnitude 0.0001 or less counts as zero and gets
                                ' no offset annotation.
                                If Math.Abs(NoZ10.Offset) > 0.0001 Then
                                    AnnotateOffset(NoZ10, -1, R, FontSize, fScale)
                                End If

                                bDone = True
                            End If
                        End If
                        ' sCKey starts as Nothing, which VB compares equal to "". So the first
                        ' nozzle on this side keeps its identification flag and each later one has
                        ' it cleared. The key gains a leading space: nozzles A and B give " A B".
                        id2 = NoZ10
                        If sCKey <> "" Then NoZ10.DrawCrossSectionIdentification = False
                        sCKey = sCKey & " " & id2.Identification
                    End If
                Next

                ' This second pass takes the complementary angles, e.g. 0, 90, 270 or 315, and
                ' labels them on the positive side with sRr2.
                bDone = False
                For Each NoZ10 As SPNozzle In colNozzles
                    If NoZ10.Angle <= 90 Or NoZ10.Angle >= 270 Then
                        If InStr(LCase(NoZ10.WeldsTo), "dished head") = 0 Then
                            If bDone = False Then

                                AnnotateCrossSectionNozzle(NoZ10, R, R + 1.75 * .Scale10, ShellType, FontSize, 0.25 * .Scale10, 0.5 * .Scale10, colEnv, sRr2, 1)
                                If Math.Abs(NoZ10.Offset) > 0.0001 Then
                                    AnnotateOffset(NoZ10, 1, R, FontSize, fScale)
                                End If

                                bDone = True
                            End If
                        End If
                        id2 = NoZ10
                        If sKey <> "" Then NoZ10.DrawCrossSectionIdentification = False
                        sKey = sKey & " " & id2.Identification
                    End If
                Next
            Else
                ' NN sets the label side by sign. For example, S=180 gives NN=-1 and a label at
                ' -(R+1.75·Scale10), while S=90 gives NN=1. Noz1 and Noz2 are dereferenced here,
                ' so both must be set when the count is 2 or more.
                If NoOfNozzles >= 2 Then
                    If S > 90 And S < 270 Then
                        NN = -1
                    Else
                        NN = 1
                    End If
                    If InStr(LCase(Noz1.WeldsTo), "dished head") = 0 Then
                        AnnotateCrossSectionNozzle(Noz1, R, NN * (R + 1.75 * .Scale10), ShellType, FontSize, 0.25 * .Scale10, 0.5 * .Scale10, colEnv, sRr1, 1)

                        If Math.Abs(Noz1.Offset) > 0.0001 Then
                            AnnotateOffset(Noz1, NN, R, FontSize, fScale)
                        End If
                    End If
                    If N > 90 And N < 270 Then
                        NN = -1
                    Else
                        NN = 1
                    End If
                    If InStr(LCase(Noz2.WeldsTo), "dished head") = 0 Then
                        ' Noz2 gets iIndex as its last argument, where Noz1 always gets 1.
                        AnnotateCrossSectionNozzle(Noz2, R, NN * (R + 1.75 * .Scale10), ShellType, FontSize, 0.25 * .Scale10, 0.5 * .Scale10, colEnv, sRr2, iIndex)

                        If Math.Abs(Noz2.Offset) > 0.0001 Then
                            AnnotateOffset(Noz2, NN, R, FontSize, fScale)
                        End If
                    End If
                    id1 = Noz1
                    id2 = Noz2
                    ' Angles within 0.0001 of each other put both nozzles in the same place. Both
                    ' IDs then share sKey, sCKey is emptied, and Noz2's own cross-section
                    ' identification is suppressed. Otherwise each nozzle keeps its own key for
                    ' the CrossSectionNozz calls at 321 and 329.
                    If Math.Abs(S - N) < 0.0001 Then
                        Noz2.DrawCrossSectionIdentification = False
                        sKey = id1.Identification & " " & id2.Identification
                        sCKey = ""
                    Else
                        sKey = id1.Identification
                        sCKey = id2.Identification
                    End If
                ElseIf NoOfNozzles = 1 Then
                    If S > 90 And S < 270 Then
                        NN = -1
                    Else
                        NN = 1
                    End If
                    If InStr(LCase(Noz1.WeldsTo), "dished head") = 0 Then
                        AnnotateCrossSectionNozzle(Noz1, R, NN * (R + 1.75 * .Scale10), ShellType, FontSize, 0.25 * .Scale10, 0.5 * .Scale10, colEnv, sRr1, 1)

                        If Math.Abs(Noz1.Offset) > 0.0001 Then
                            AnnotateOffset(Noz1, NN, R, FontSize, fScale)
                        End If
                    End If
                    id1 = Noz1
                    sKey = id1.Identification
                ElseIf Not Sup1 Is Nothing Then
                    If .DrawingFlags.Mechanical Then
                        If Sup1.SupportType = mEnums.eSupportType.eVertical Then
                            If Not .DXF Then .Drawing.ObjectSelect(.Pens.BoldPen)
                            .Drawing.DXFLayer = SPDrawingDetails(STDrawings.eDXFLayer.dxfPhysicalUnit)
                            If Not colSupports Is Nothing Then
                                For Each sup In colSupports
                                    CrossSectionVerticalSupport(Exch, sup, 2 * R)
                                Next
                                sup = Nothing
                            Else
                                CrossSectionVerticalSupport(Exch, Sup1, 2 * R)
                            End If
                            If Not .DXF Then .Drawing.ObjectSelect(.Pens.NewPen)
                        Else
                            ' Pi·angle/360 is half the contact angle in radians. For example,
                            ' ContactAngle=120 gives sin 0.866 and cos 0.5. With R=500 and
                            ' WrapperThickness=10, R_top=441.7 and R_top_wrapper=255.
                            a_inrange = Math.Sin(Pi * Sup1.ContactAngle / 360)
                            a_outrange = Math.Cos(Pi * Sup1.ContactAngle / 360)
                            R_top = (R + Sup1.WrapperThickness) * a_inrange
                            R_top_wrapper = (R + Sup1.WrapperThickness) * a_outrange
                            If Not .DXF Then .Drawing.ObjectSelect(.Pens.BoldPen)
                            .Drawing.DXFLayer = SPDrawingDetails(STDrawings.eDXFLayer.dxfPhysicalUnit)
                            ' The baseplate thickness sets both the plate height above the
                            ' -Standout/2 base line and how far the plate overhangs past ±R_top.
                            Legs_thickness = Sup1.BaseplateThickness
                            'Legs----------------------------------------------------------------------
                            DrawLine(-R_top, -R_top_wrapper, -R_top, Legs_thickness - Sup1.Standout / 2)
                            DrawLine(R_top, -R_top_wrapper, R_top, Legs_thickness - Sup1.Standout / 2)
                            DrawLine(-Legs_thickness - R_top, -Sup1.Standout / 2, Legs_thickness + R_top, -Sup1.Standout / 2)
                            'Support-----------------------------------------------------------------------------------------------------------
                            DrawLine(-Legs_thickness - R_top, Legs_thickness - Sup1.Standout / 2, Legs_thickness + R_top, Legs_thickness - Sup1.Standout / 2)
                            DrawLine(-Legs_thickness - R_top, Legs_thickness - Sup1.Standout / 2, -Legs_thickness - R_top, -Sup1.Standout / 2)
                            DrawLine(Legs_thickness + R_top, Legs_thickness - Sup1.Standout / 2, Legs_thickness + R_top, -Sup1.Standout / 2)
                            'wrapper---------------------------------------------------------------------------------------------------------
                            If Sup1.WrapperAngle > 0.0001 Then
                                a_inrange = Math.Sin(Pi * Sup1.WrapperAngle / 360)
                                a_outrange = Math.Cos(Pi * Sup1.WrapperAngle / 360)
                                R_top = (R + Sup1.WrapperThickness) * a_inrange
                                R_top_wrapper = (R + Sup1.WrapperThickness) * a_outrange
                                Sup_wrapper_thickness = R * a_inrange
                                Sup_thickness = R * a_outrange
                                DrawLine(-R_top, -R_top_wrapper, -Sup_wrapper_thickness, -Sup_thickness)
                                DrawLine(R_top, -R_top_wrapper, Sup_wrapper_thickness, -Sup_thickness)
                                .Drawing.DrawArc(0, R + Sup1.WrapperThickness, 270 - (Sup1.WrapperAngle / 2), 270 + (Sup1.WrapperAngle / 2), 0, 0, False)
                            End If
                            If Not .DXF Then .Drawing.ObjectSelect(.Pens.NewPen)
                        End If
                    Else
                        'legs
                        .Drawing.DXFLayer = SPDrawingDetails(STDrawings.eDXFLayer.dxfPhysicalUnit)
                        DrawLine(-R, 0, -R, -Sup1.Standout / 2)
                        DrawLine(-R, -Sup1.Standout / 2, R, -Sup1.Standout / 2)
                        DrawLine(R, -Sup1.Standout / 2, R, 0)
                        DrawLine(-R, -Sup1.Standout / 2 + .Scale10 / 4, R, -Sup1.Standout / 2 + .Scale10 / 4)
                    End If
                    Y1 = -Sup1.Standout
                    Y2 = 0
                    NN = Int(Math.Abs(Y1))

                    ' The font is created with 90 for vertical dimension text. In screen mode it
                    ' is deleted at 270 whether or not dimensions were drawn.
                    iFont = CreateAndSelectFontSize(FontSize, 90, Nothing)
                    .Drawing.DXFLayer = SPDrawingDetails(STDrawings.eDXFLayer.dxfDimensions)
                    If .DrawingFlags.DrawDimensions Then

                        DrawLine(-R - 0.5 * .Scale10, -Sup1.Standout / 2, -R - 2 * .Scale10, -Sup1.Standout / 2)

                        ' DrawInletOnLeft is forced to True only for the VerticalLine call and
                        ' then restored, so the caller's flag is unchanged afterward. The line is
                        ' drawn from -Standout/2 to 0 but carries the full value: Standout=800
                        ' gives a line from -400 to 0 labelled 800.
                        temp2 = .DrawingFlags.DrawInletOnLeft
                        .DrawingFlags.DrawInletOnLeft = True
                        VerticalLine(ShellType, -R - 1.75 * .Scale10, Y1 / 2, Y2 / 2, 0.25 * .Scale10, 0.5 * .Scale10, Math.Abs(Y1), -1, 1, True, "", False, "")
                        .DrawingFlags.DrawInletOnLeft = temp2
                    End If

                    ' The envelope is a square with half-width XSize/60 around the dimension text,
                    ' at x=-R-1.75·Scale10 and y=(Y1+Y2)/4, which is -Standout/4. It is stored
                    ' only when sRr3 is non-empty. Dictionary.Add throws if that key is already
                    ' present.
                    dim1 = New SPEnvelope
                    dim1.Left = -R - 1.75 * .Scale10 - XSize / 60
                    dim1.Right = -R - 1.75 * .Scale10 + XSize / 60
                    dim1.Top = (Y1 + Y2) / 4 + XSize / 60
                    dim1.Bottom = (Y1 + Y2) / 4 - XSize / 60

                    dim1.Key = sRr3
                    If sRr3 <> "" Then
                        colEnv.Add(sRr3, dim1)
                    End If
                    dim1 = Nothing
                    If Not .DXF Then .Drawing.ObjectDelete(iFont)
                End If
            End If

            If Not .DXF Then .Drawing.ObjectSelect(.Pens.BoldPen)
            Dim maxNoz As SPNozzle
            Dim maxNoz1 As SPNozzle
            ' For each side, the nozzle with the largest Diameter is kept, skipping dished-head
            ' and cone-welded nozzles. On a tie, the earlier nozzle stays. So at most one stub per
            ' side is drawn, labelled with that side's full key.
            If Not colNozzles Is Nothing Then
                For Each cNoz In colNozzles
                    If InStr(LCase(cNoz.WeldsTo), "dished head") = 0 Then
                        If cNoz.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                            'Do not draw nozzles welded on cone
                            GoTo NextNoz
                        End If
                        If cNoz.Angle > 90 And cNoz.Angle < 270 Then
                            If (cNoz1 Is Nothing) Then
                                cNoz1 = cNoz
                            Else
                                If cNoz.Diameter > cNoz1.Diameter Then
                                    cNoz1 = cNoz
                                End If
                            End If
                        Else
                            If cNoz2 Is Nothing Then
                                cNoz2 = cNoz
                            Else
                                If cNoz.Diameter > cNoz2.Diameter Then
                                    cNoz2 = cNoz
                                End If
                            End If
                        End If
' The label sits inside the dished-head If, so the GoTo only bypasses the side selection for
' cone-welded nozzles.
NextNoz:
                    End If
                Next

                ' The positive-side nozzle is drawn first, with sKey. The negative-side nozzle
                ' follows, with sCKey.
                If Not (cNoz2 Is Nothing) Then
                    CrossSectionNozz(Exch, cNoz2, Diam, ShellType, NozzleHeight, Gap, "", 1, FontSize, colEnv, sKey)
                    cNoz2 = Nothing
                End If
                If Not (cNoz1 Is Nothing) Then
                    CrossSectionNozz(Exch, cNoz1, Diam, ShellType, NozzleHeight, Gap, "", 1, FontSize, colEnv, sCKey)
                    cNoz2 = Nothing
                End If
            Else
                ' Without a collection, no largest-per-side choice is made. Noz1 and, when the
                ' count is 2 or more, Noz2 are drawn in order, each skipped if welded to a dished
                ' head or a cone.
                If NoOfNozzles > 0 Then
                    If NoOfNozzles >= 2 Then
                        If InStr(LCase(Noz1.WeldsTo), "dished head") = 0 Then
                            If Noz1.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                'Do not draw nozzles welded on cone
                                GoTo NextNoz3
                            End If
                            CrossSectionNozz(Exch, Noz1, Diam, ShellType, NozzleHeight, Gap, "", 1, FontSize, colEnv, sKey)
                        End If
NextNoz3:
                        If InStr(LCase(Noz2.WeldsTo), "dished head") = 0 Then
                            If Noz2.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                'Do not draw nozzles welded on cone
                                GoTo NextNoz2
                            End If
                            CrossSectionNozz(Exch, Noz2, Diam, ShellType, NozzleHeight, Gap, "", iIndex, FontSize, colEnv, sCKey)
                        End If
NextNoz2:
                    Else
                        If InStr(LCase(Noz1.WeldsTo), "dished head") = 0 Then
                            If Noz1.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                'Do not draw nozzles welded on cone
                                GoTo NextNoz4
                            End If
                            CrossSectionNozz(Exch, Noz1, Diam, ShellType, NozzleHeight, Gap, "", 1, FontSize, colEnv, sKey)
                        End If
NextNoz4:
                    End If
                End If
            End If
            ' The default pen is restored so later drawing does not inherit the bold pen.
            If Not .DXF Then .Drawing.ObjectSelect(.Pens.NewPen)
        End With
    End Sub

#End Region

#Region "CROSS SECTION OF PIPE"

    ''' <summary>
    ''' Draws two copies of the same ring set, each centered at x=D2/2. The lower copy sits at
    ''' NozzleHeight plus half the shell diameter. The upper copy is raised by the outlet flange
    ''' diameter plus 12. Each copy then gets a nozzle stub drawn through an origin shift.
    ''' </summary>
    Private Sub DPipeXSect(ByRef m_DataSource As SPDataset, ByRef Noz1 As SPNozzle, ByRef Noz2 As SPNozzle, ByRef NozzleHeight As Single, ByRef Gap As Short, ByRef Units As String, ByRef CutLength As Single, ByRef fScale As Single, ByRef FontSize As Short)

        Dim X As Single
        Dim Y As Single
        Dim R As Single
        Dim S As Single
        Dim N As Single
        Dim TString As String

        With m_DataSource
            R = 0.5 * .ExchDim.D2
            Y = NozzleHeight + .ShellCylinder.Diameter / 2
            X = 0
            N = 360
            'Nozzle appears on left----------------------------------------------------------------
            'Outlet Nozzle------------------------------------------------------------------------------------------
            S = 0.5 * (.colFlanges("OUTLET_AT_TUBESHEET").Diameter + 12)
            ' This uses the same argument order as the shell circle in CrossSections: radii, then
            ' the 0 to 360 sweep held in X and N, then the center (R, Y). A flange diameter of 300
            ' gives a ring radius of 156.
            DrawEllipse(0, S, S, X, N, R, Y)
            'Shell------------------------------------------------------------------------------------------------------------
            S = 0.5 * .ShellCylinder.Diameter
            DrawEllipse(0, S, S, X, N, R, Y)
            S = 0.5 * .RearHeadCylinder.Diameter
            DrawEllipse(0, S, S, X, N, R, Y)
            'Pipe and Flange-----------------------------------------------------------------------------------------------------
            DashLine(4 * Gap, Y, .ExchDim.D2 - 4 * Gap, Y)
            'Nozzle appears on right------------------------------------------------------------------
            'Outlet Nozzle------------------------------------------------------------------------------------------------
            Y = Y + .colFlanges("OUTLET_AT_TUBESHEET").Diameter + 12
            S = 0.5 * (.colFlanges("OUTLET_AT_TUBESHEET").Diameter + 12)
            DrawEllipse(0, S, S, X, N, R, Y)
            'Shell----------------------------------------------------------------------------------------------
            S = 0.5 * .ShellCylinder.Diameter
            DrawEllipse(0, S, S, X, N, R, Y)
            S = 0.5 * .RearHeadCylinder.Diameter
            DrawEllipse(0, S, S, X, N, R, Y)
            'Pipe and Flange-----------------------------------------------------------------------------------------------------
            DashLine(4 * Gap, Y, .ExchDim.D2 - 4 * Gap, Y)
            'RearHead----------------------------------------------------------
            DashLine(R, -2 * Gap, R, .ExchDim.D3 + 2 * Gap)


            'Dimension appears in the center----------------------------------------------------------------
            R = 0.5 * .ExchDim.D2
            Y = NozzleHeight + .ShellCylinder.Diameter / 2
            ' CrossSectionNozz draws around (0,0), so the origin is moved to each ring center and
            ' then moved back by the same amounts. Noz2 goes on the lower ring and Noz1 on the
            ' upper. Both calls pass index 0, font size 0, no envelope dictionary and an empty
            ' key.
            ChangeOrigin(R, Y)
            CrossSectionNozz(.Exchanger, Noz2, _
                .ShellCylinder.Diameter, _
                .Exchanger.ShellType, NozzleHeight, Gap, "", 0, 0, Nothing, "")
            ChangeOrigin(-R, -Y)

            Y = Y + .colFlanges("OUTLET_AT_TUBESHEET").Diameter + 12
            ChangeOrigin(R, Y)
            CrossSectionNozz(.Exchanger, Noz1, _
                .ShellCylinder.Diameter, _
                .Exchanger.ShellType, NozzleHeight, Gap, "", 0, 0, Nothing, "")
            ChangeOrigin(-R, -Y)

            ' The vertical dimension sits 2·Scale10 to the right of D2 and spans 0 to D3, labelled
            ' with D3.
            VerticalLine(.Exchanger.ShellType, _
                         .ExchDim.D2 + 2 * Details.Scale10, _
                         0, _
                         .ExchDim.D3 * 1, _
                         0.5 * Details.Scale10, _
                         1 * Details.Scale10, _
                         .ExchDim.D3 * 1, _
                         1, 0, True, "", False, "")

            ' This labels the span from 0 to D2 at the level D3+2·Scale10, above the vertical
            ' dimension's top, passing Units, CutLength, fScale and FontSize through.
            Annotate(0.0#, _
                     .ExchDim.D2 * 1, _
                     .ExchDim.D3 + 2 * Details.Scale10, _
                     .ExchDim.D2 * 1, _
                     Units, _
                     "", "", False, False, False, _
                     CutLength, _
                     fScale, _
                     FontSize, _
                     0, Nothing, Nothing, Nothing, Nothing, Nothing, "", False)
        End With

    End Sub

#End Region

End Module
