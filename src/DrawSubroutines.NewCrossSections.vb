' Draws the end-on cross-section view of a shell: the shell circle with an optional pass-partition
' pair and centre lines, side annotations for nozzles, one or more nozzle cross sections, and
' finally the support seen end-on (vertical supports, a saddle with base plate and optional
' wrapper, or a simpler open outline when the mechanical flag is off). NewCrossSections does the
' work against the shared Details object, switching its pens, DXF layers and drawing flags as it
' goes. Three helper functions group the nozzle list by distinct angle for the case of many
' angles. Results reach the caller through the ByRef bDone flags, the
' DrawCrossSectionIdentification flags set on nozzles, and an envelope box added to colEnv.
#Region "Imports"
Imports DORLAZADrawUtils
Imports System.Math
Imports LorreVio.Utils
Imports STDrawUtils
Imports LorreVio.mEnums
Imports LorreVio.mdlConstants
Imports LorreVio.STDrawings
#End Region

Partial Module DrawSubroutines


#Region "Module Declarations"

#End Region

#Region "Draw Cross Sections"
    ''' <summary>
    ''' Nozzles are split by Angle in degrees: (90, 270] is one side, annotated at negative x and
    ''' collected in sKey; up to 90 or above 270 is the other side, annotated at positive x and
    ''' collected in sIdentification; exactly 360 is handled on its own. Nothing nozzle-related is
    ''' drawn when colNozzles is Nothing, and the support is drawn only when both colNozzles and
    ''' Sup1 are present.
    ''' </summary>
    Private Function NewCrossSections(ByRef Exch As SPExchanger, ByRef ShellType As String, ByRef Diam As Single,
                                      ByRef NozzleHeight As Single, ByRef FontSize As Short, ByRef Gap As Short,
                                      ByRef Sup1 As SPSupport, ByRef fScale As Single, ByRef sRr1 As String,
                                      ByRef sRr2 As String, ByRef sRr3 As String, ByRef bDone1 As Boolean,
                                      ByRef bDone2 As Boolean, ByRef bDone3 As Boolean,
                                      ByRef colEnv As Dictionary(Of String, SPEnvelope), Optional ByRef colNozzles As List(Of SPNozzle) = Nothing, Optional ByRef colSupports As List(Of SPSupport) = Nothing,
                                      Optional ByRef PassPartition As Short = 0)

        ' Every member written with a leading dot resolves against Details (drawing, pens,
        ' Scale10, DXF mode, flags) except inside the With Nozzle1 blocks, where it resolves
        ' against the nozzle; that is why those blocks spell out Details.Scale10.
        With Details

            Dim i As Single
            Dim j As Single
            Dim sKey As String
            Dim sIdentification As String
            Dim sIDLift As String
            Dim Nozzle1 As SPNozzle
            Dim LeftNozzle As SPNozzle
            Dim RightNozzle As SPNozzle
            Dim SupportComponent As _ISPComponent

            ' The flags are cleared first, so a caller reusing its variables sees True only for
            ' annotations drawn in this call.
            bDone1 = False
            bDone2 = False
            bDone3 = False
            Dim Width As Single
            Dim Height As Single
            Dim Radius As Single
            Dim StartAngle As Single
            Dim SweepAngle As Single
            Dim support As SPSupport
            Dim ShortMessage As Single
            Dim LiftIDNumber As Single
            Dim OPPriority As Short
            Dim OutsideRadius As Single
            Dim Standout As Single
            Dim ToLeft As Single
            Dim ToRight As Single
            Dim SaddleWidth As Single
            Dim SaddleDepth As Single
            Dim SDist As Single
            Dim SupportHeight As Single
            Dim EnvelopeData As SPEnvelope
            Dim NoVerticalSupportDrawn As Boolean
            Dim SaddleWrapSin As Single
            Dim SaddleWrapCos As Single
            Dim SaddleWrapAtFoot As Single
            Dim SaddleWrapAtTopOfFoot As Single
            Dim PenNumber As Integer
            Dim FontNumber As Integer
            Dim SaddleThickness As Single

            Width = 0.0#
            Height = 0.0#
            Radius = 0.5 * Diam
            StartAngle = 0.0#
            SweepAngle = 360.0#
            LiftIDNumber = 0.0#

            ' In DXF mode no pen objects are selected, created or deleted; only the layer
            ' assignments take effect there.
            If Not .DXF Then
                .Drawing.ObjectSelect(.Pens.BoldPen)
            End If
            If colNozzles IsNot Nothing Then
                If colNozzles.Count > 0 Then
                    DrawEllipse(0, Radius, Radius, StartAngle, SweepAngle, Width, Height)
                End If
                If PassPartition = 1 Then
                    DrawLine(-Radius, (0 + 0.1 * .Scale10), Radius, (0 + 0.1 * .Scale10))
                    DrawLine(-Radius, (0 - 0.1 * .Scale10), Radius, (0 - 0.1 * .Scale10))
                ElseIf PassPartition = 2 Then
                    DrawLine((0 + 0.1 * .Scale10), -Radius, (0 + 0.1 * .Scale10), Radius)
                    DrawLine((0 - 0.1 * .Scale10), -Radius, (0 - 0.1 * .Scale10), Radius)
                End If
            End If

            If Not .DXF Then
                .Drawing.ObjectSelect(.Pens.NewPen)
            End If

            ' A temporary pen is made for the centre lines; in DXF mode pen number 3 is used
            ' directly and nothing is created.
            If Not .DXF Then
                PenNumber = .Drawing.PenCreate(3, 1, 0)
            Else
                PenNumber = 3
            End If

            If Not .DXF Then
                .Drawing.ObjectSelect(PenNumber)
            End If

            .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfDimensions)
            If colNozzles IsNot Nothing Then
                If colNozzles.Count > 0 Then
                    ' Centre lines run 2.1*Scale10 past the shell on each side, e.g. Radius 500
                    ' and Scale10 10 give lines from -521 to 521.
                    DrawLine(-Radius - 2.1 * .Scale10, 0, 2.1 * .Scale10 + Radius, 0)
                    DrawLine(0, -Radius - 2.1 * .Scale10, 0, 2.1 * .Scale10 + Radius)
                End If
            End If
            ' NewPen is reselected before the temporary pen is deleted, so the pen removed is no
            ' longer the selected object.
            If Not .DXF Then
                .Drawing.ObjectSelect(.Pens.NewPen)
            End If

            If Not .DXF Then
                .Drawing.ObjectDelete(PenNumber)
            End If

            If Not colNozzles Is Nothing Then
                Dim First As Boolean
                First = False
                ' First pass: only the first nozzle in (90, 270] not welded to a dished head is
                ' annotated at x = -(Radius + 1.75*Scale10) with key sRr1; later ones in that
                ' range only add their labels to sKey.
                For Each Nozzle1 In colNozzles
                    With Nozzle1
                        If .Angle > 90.0# And .Angle <= 270.0# And Not (.Angle = 360.0#) Then
                            ' LCase plus InStr makes this a case-insensitive substring test on
                            ' WeldsTo; dished-head nozzles skip the annotation but are still added
                            ' to sKey below.
                            If InStr(LCase(Nozzle1.WeldsTo), "dished head") = 0 Then
                                If Not First Then
                                    AnnotateCrossSectionNozzle(Nozzle1, Radius, -(Radius + 1.75 * Details.Scale10), ShellType, FontSize, 0.25 * Details.Scale10, 0.5 * Details.Scale10, colEnv, sRr1, 1)
                                    ' The offset is annotated only when its magnitude exceeds
                                    ' 0.0001; direction -1 puts it on the negative-x side.
                                    If Abs(.Offset) > 0.0001 Then
                                        FontNumber = CreateAndSelectFontSize(FontSize, 90, Nothing)
                                        AnnotateOffset(Nozzle1, -1, Radius, FontSize, fScale)
                                    End If
                                    First = True
                                    bDone1 = True
                                End If
                            End If
                            SupportComponent = Nozzle1
                            ' sKey starts as Nothing, which VB compares equal to an empty string,
                            ' so the first nozzle keeps its DrawCrossSectionIdentification flag
                            ' and each later one has it cleared; e.g. N1 then N2 give " N1 N2"
                            ' with N2 cleared.
                            If sKey <> "" Then
                                .DrawCrossSectionIdentification = False
                            End If
                            sKey = sKey & " " & SupportComponent.Identification
                        End If
                    End With
                Next Nozzle1

                First = False
                For Each Nozzle1 In colNozzles
                    With Nozzle1
                        ' Second pass mirrors the first for angles up to 90 or above 270,
                        ' annotating at positive x with sRr2 and direction 1 and collecting labels
                        ' into sIdentification.
                        If (.Angle <= 90.0# Or .Angle > 270.0#) And Not (.Angle = 360.0#) Then
                            If InStr(LCase(Nozzle1.WeldsTo), "dished head") = 0 Then
                                If Not First Then
                                    AnnotateCrossSectionNozzle(Nozzle1, Radius, (Radius + 1.75 * Details.Scale10), ShellType, FontSize, 0.25 * Details.Scale10, 0.5 * Details.Scale10, colEnv, sRr2, 1)
                                    If Abs(.Offset) > 0.0001 Then
                                        FontNumber = CreateAndSelectFontSize(FontSize, 90, Nothing)
                                        AnnotateOffset(Nozzle1, 1, Radius, FontSize, fScale)
                                    End If
                                    First = True
                                    bDone2 = True
                                End If
                            End If
                            SupportComponent = Nozzle1
                            If sIdentification <> "" Then
                                .DrawCrossSectionIdentification = False
                            End If
                            sIdentification = sIdentification & " " & SupportComponent.Identification
                        End If
                    End With
                Next Nozzle1

                Dim NozNum As Single

                ' Third pass handles nozzles at exactly 360; NozNum starts at 0, so the first such
                ' nozzle joins sIdentification, the second joins sKey, and a third or later one is
                ' drawn but added to neither string.
                For Each Nozzle1 In colNozzles
                    With Nozzle1
                        If .Angle = 360.0# Then
                            NozNum = NozNum + 1.0#
                            ' Two circles are drawn with radii of a quarter of FlangeDiameter and
                            ' of Diameter, e.g. 200 and 100 give 50 and 25, both passing VerDisp/2
                            ' as the last argument.
                            DrawEllipse(0, .FlangeDiameter / 4, .FlangeDiameter / 4, 0, 360.0#, Width, .VerDisp / 2)
                            DrawEllipse(0, .Diameter / 4, .Diameter / 4, 0, 360.0#, Width, .VerDisp / 2)
                            ' The offset is annotated only for a purely vertical displacement:
                            ' negative VerDisp uses direction 1, positive uses -1, and any nonzero
                            ' HorDisp suppresses it.
                            If Abs(.Offset) > 0.0001 Then
                                FontNumber = CreateAndSelectFontSize(FontSize, 90, Nothing)
                                '++ 30.11.2011 Multipiple Lifting lug wrong offset
                                If .VerDisp <> 0.0# And .HorDisp = 0.0# Then
                                    If .VerDisp < 0.0# Then
                                        AnnotateOffset(Nozzle1, 1, Radius, FontSize, fScale)
                                    Else
                                        AnnotateOffset(Nozzle1, -1, Radius, FontSize, fScale)
                                    End If
                                End If
                                '++ 4.20.02
                            End If
                            SupportComponent = Nozzle1
                            If NozNum = 1.0# Then
                                If sIdentification <> "" Then
                                    .DrawCrossSectionIdentification = False
                                End If
                                sIdentification = sIdentification & " " & SupportComponent.Identification
                            End If
                            If NozNum = 2.0# Then
                                If sKey <> "" Then
                                    .DrawCrossSectionIdentification = False
                                End If
                                sKey = sKey & " " & SupportComponent.Identification
                            End If


                        End If
                    End With
                Next Nozzle1
            End If
            '++ Feb 2 2014 
            If Not .DXF Then
                .Drawing.ObjectSelect(.Pens.BoldPen)
            End If
            '-- Feb 2 2014 

            If Not colNozzles Is Nothing Then
                For Each Nozzle1 In colNozzles
                    With Nozzle1
                        ' Choosing the largest nozzle per side skips dished-head and cone nozzles
                        ' but, unlike the annotation passes, does not exclude angle 360, which
                        ' falls into the LeftNozzle branch.
                        If InStr(LCase(Nozzle1.WeldsTo), "dished head") = 0 Then
                            '04.29.02 Bypass cross sections for nozzles welded to the cone
                            If .WeldedTo = eNozzleWeldedTo.eNWCone Then
                            Else
                                ' Within a side only a strictly larger Diameter replaces the
                                ' choice, so on a tie the earlier nozzle stays; a nozzle that
                                ' displaces an earlier choice has its flag set True again even if
                                ' a pass above cleared it.
                                If .Angle > 90.0# And .Angle <= 270.0# Then
                                    If RightNozzle Is Nothing Then
                                        RightNozzle = Nozzle1
                                    Else
                                        If Nozzle1.Diameter > RightNozzle.Diameter Then
                                            RightNozzle = Nozzle1
                                            RightNozzle.DrawCrossSectionIdentification = True
                                        End If
                                    End If
                                Else
                                    If LeftNozzle Is Nothing Then
                                        LeftNozzle = Nozzle1
                                    Else
                                        If Nozzle1.Diameter > LeftNozzle.Diameter Then
                                            LeftNozzle = Nozzle1
                                            LeftNozzle.DrawCrossSectionIdentification = True
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End With
                Next
                Dim colAngles As List(Of Single)
                ' colAngles comes from every nozzle, including dished-head and cone ones, using
                ' exact Single equality, so 90 and 90.0001 count as two angles.
                colAngles = GetAllNozzleAngles(colNozzles)

                Dim Angle As Single
                Dim IdentSections As String


                ' With three or more distinct angles one cross section is drawn per angle for its
                ' largest nozzle, labelled with all identifications at that angle; otherwise at
                ' most two are drawn from the side choices, labelled with sIdentification and
                ' sKey.
                If colAngles.Count > 2 Then
                    For Each Angle In colAngles
                        Dim LeftNoz As SPNozzle
                        IdentSections = GetIdentificationLabelForAllNozzlesAtAngle(colNozzles, Angle)
                        LeftNoz = GetLargestDiameterNozzleAtAngle(colNozzles, Angle)
                        ' The nozzle chosen at each angle has its flag forced True before its
                        ' cross section is drawn.
                        LeftNoz.DrawCrossSectionIdentification = True
                        CrossSectionNozz(Exch, LeftNoz, Diam, ShellType, NozzleHeight, Gap, "", 1, FontSize, colEnv, IdentSections)
                    Next
                Else

                    If Not LeftNozzle Is Nothing Then
                        CrossSectionNozz(Exch, LeftNozzle, Diam, ShellType, NozzleHeight, Gap, "", 1, FontSize, colEnv, sIdentification)
                        LeftNozzle = Nothing
                    End If
                    If Not RightNozzle Is Nothing Then
                        CrossSectionNozz(Exch, RightNozzle, Diam, ShellType, NozzleHeight, Gap, "", 1, FontSize, colEnv, sKey)
                        RightNozzle = Nothing
                    End If
                End If

                If Not Sup1 Is Nothing Then
                    If .DrawingFlags.Mechanical Then
                        ' Vertical supports and saddles are drawn only with the mechanical flag
                        ' set; the final Else draws the simpler outline.
                        If Sup1.SupportType = eSupportType.eVertical Then


                            If Not .DXF Then
                                .Drawing.ObjectSelect(.Pens.BoldPen)
                            End If

                            .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfPhysicalUnit)
                            If Not colSupports Is Nothing Then
                                ' With a support list each entry is drawn across the full diameter
                                ' 2*Radius; Sup1's Standout alone then sizes the dimension below.
                                For Each support In colSupports
                                    CrossSectionVerticalSupport(Exch, support, 2 * Radius)
                                Next support
                                support = Nothing
                            Else
                                CrossSectionVerticalSupport(Exch, Sup1, 2 * Radius)
                            End If
                            If Not .DXF Then
                                .Drawing.ObjectSelect(.Pens.NewPen)
                            End If

                            ' SupportHeight is the negated standout, e.g. Standout 300 gives -300,
                            ' a dimension of 300 centred at y = -150; ShortMessage is always 0
                            ' here.
                            SupportHeight = -1 * Sup1.Standout
                            ShortMessage = 0.0#
                            OPPriority = Int(Abs(SupportHeight))

                            FontNumber = CreateAndSelectFontSize(FontSize, 90)

                            .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfDimensions)
                            If .DrawingFlags.DrawDimensions Then
                                ' A short extension line at y = -Standout/2 runs from 0.5 to 2
                                ' Scale10 left of the shell; DrawInletOnLeft is forced True only
                                ' for VerticalLine and then restored, so the caller's setting
                                ' survives.
                                DrawLine(-Radius - 0.5 * .Scale10, -Sup1.Standout / 2, -Radius - 2 * .Scale10, -Sup1.Standout / 2)
                                Dim tempBool As Boolean
                                tempBool = Details.DrawingFlags.DrawInletOnLeft
                                Details.DrawingFlags.DrawInletOnLeft = True
                                VerticalLine(ShellType, (-(Radius + 1.75 * .Scale10)), SupportHeight / 2, ShortMessage / 2, (0.25 * .Scale10), (0.5 * .Scale10), Abs(SupportHeight), -1, 1, True, "", False, "")
                                '++ 03.21.2014 Dimension extension lines are hided from the cross sections drawings view, 
                                '++ because of ShortMessage is True
                                Details.DrawingFlags.DrawInletOnLeft = tempBool
                                '--
                            End If
                            If Not .DXF Then
                                ' The font created for the dimension text is deleted once the
                                ' dimension is drawn.
                                .Drawing.ObjectDelete(FontNumber)
                            End If
                        Else
                            ' Pi * ContactAngle / 360 is half the contact angle in radians; e.g.
                            ' ContactAngle 120, Radius 500 and WrapperThickness 10 give sin 0.866
                            ' and cos 0.5, so SaddleWrapAtTopOfFoot is about 441.7 and
                            ' SaddleWrapAtFoot 255.
                            SaddleWrapSin = Sin(Pi * Sup1.ContactAngle / 360.0#)
                            SaddleWrapCos = Cos(Pi * Sup1.ContactAngle / 360.0#)
                            SaddleWrapAtTopOfFoot = (Radius + Sup1.WrapperThickness) * SaddleWrapSin
                            SaddleWrapAtFoot = (Radius + Sup1.WrapperThickness) * SaddleWrapCos

                            If Not .DXF Then
                                .Drawing.ObjectSelect(.Pens.BoldPen)
                            End If

                            .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfPhysicalUnit)

                            SaddleThickness = Sup1.BaseplateThickness
                            ' The two web lines run from (±441.7, -255) in that example down to
                            ' SaddleThickness - Standout/2; the next four lines draw the base
                            ' plate rectangle, wider than the webs by SaddleThickness on each
                            ' side.
                            DrawLine(-SaddleWrapAtTopOfFoot, -SaddleWrapAtFoot, -SaddleWrapAtTopOfFoot, SaddleThickness - Sup1.Standout / 2)
                            DrawLine(SaddleWrapAtTopOfFoot, -SaddleWrapAtFoot, SaddleWrapAtTopOfFoot, SaddleThickness - Sup1.Standout / 2)
                            DrawLine(-SaddleThickness - SaddleWrapAtTopOfFoot, -Sup1.Standout / 2, SaddleThickness + SaddleWrapAtTopOfFoot, -Sup1.Standout / 2)
                            DrawLine(-SaddleThickness - SaddleWrapAtTopOfFoot, SaddleThickness - Sup1.Standout / 2, SaddleThickness + SaddleWrapAtTopOfFoot, SaddleThickness - Sup1.Standout / 2)
                            DrawLine(-SaddleThickness - SaddleWrapAtTopOfFoot, SaddleThickness - Sup1.Standout / 2, -SaddleThickness - SaddleWrapAtTopOfFoot, -Sup1.Standout / 2)
                            DrawLine(SaddleThickness + SaddleWrapAtTopOfFoot, SaddleThickness - Sup1.Standout / 2, SaddleThickness + SaddleWrapAtTopOfFoot, -Sup1.Standout / 2)

                            ' A wrapper angle above 0.0001 overwrites the sin and cos with half
                            ' the wrapper angle, after the web lines have used the contact-angle
                            ' values, then draws radial ends from Radius to Radius +
                            ' WrapperThickness and an arc centred on 270 degrees spanning the
                            ' wrapper angle.
                            If Sup1.WrapperAngle > 0.0001 Then
                                SaddleWrapSin = Sin(Pi * Sup1.WrapperAngle / 360.0#)
                                SaddleWrapCos = Cos(Pi * Sup1.WrapperAngle / 360.0#)
                                SaddleWrapAtTopOfFoot = (Radius + Sup1.WrapperThickness) * SaddleWrapSin
                                SaddleWrapAtFoot = (Radius + Sup1.WrapperThickness) * SaddleWrapCos
                                Dim SaddleAtTopOfFoot As Single
                                Dim SaddleAtFoot As Single
                                SaddleAtTopOfFoot = Radius * SaddleWrapSin
                                SaddleAtFoot = Radius * SaddleWrapCos

                                DrawLine(-SaddleWrapAtTopOfFoot, -SaddleWrapAtFoot, -SaddleAtTopOfFoot, -SaddleAtFoot)
                                DrawLine(SaddleWrapAtTopOfFoot, -SaddleWrapAtFoot, SaddleAtTopOfFoot, -SaddleAtFoot)
                                .Drawing.DrawArc(0, Radius + Sup1.WrapperThickness, 270 - Sup1.WrapperAngle / 2, 270 + Sup1.WrapperAngle / 2, 0, 0, False)

                            End If
                            If Not .DXF Then
                                ' NewPen is selected for the dimensions that follow.
                                .Drawing.ObjectSelect(.Pens.NewPen)
                            End If

                            SupportHeight = -1 * Sup1.Standout
                            ShortMessage = 0.0#
                            OPPriority = Int(Abs(SupportHeight))

                            FontNumber = CreateAndSelectFontSize(FontSize, 90)

                            .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfDimensions)
                            ' Same height dimension as in the vertical-support branch.
                            If .DrawingFlags.DrawDimensions Then
                                DrawLine(-Radius - 0.5 * .Scale10, -Sup1.Standout / 2, -Radius - 2 * .Scale10, -Sup1.Standout / 2)
                                Dim tempBool As Boolean
                                tempBool = Details.DrawingFlags.DrawInletOnLeft
                                Details.DrawingFlags.DrawInletOnLeft = True
                                VerticalLine(ShellType, (-(Radius + 1.75 * .Scale10)), SupportHeight / 2, ShortMessage / 2, (0.25 * .Scale10), (0.5 * .Scale10), Abs(SupportHeight), -1, 1, True, "", False, "")
                                '++ 03.21.2014 Dimension extension lines are hided from the cross sections drawings view, 
                                '++ because of ShortMessage is True
                                Details.DrawingFlags.DrawInletOnLeft = tempBool
                                '--

                            End If
                            ' A square of side XSize/30 centred at x = -(Radius + 1.75*Scale10), y
                            ' = SupportHeight/4 is stored under sRr3 only when sRr3 is non-empty;
                            ' Dictionary.Add throws if that key is already in colEnv.
                            EnvelopeData = New SPEnvelope
                            EnvelopeData.Left = -Radius - 1.75 * .Scale10 - XSize / 60
                            EnvelopeData.Right = -Radius - 1.75 * .Scale10 + XSize / 60
                            EnvelopeData.Top = (SupportHeight + ShortMessage) / 4 + XSize / 60
                            EnvelopeData.Bottom = (SupportHeight + ShortMessage) / 4 - XSize / 60
                            EnvelopeData.Key = sRr3
                            If sRr3 <> "" Then
                                colEnv.Add(sRr3, EnvelopeData)
                            End If
                            EnvelopeData = Nothing
                            If Not .DXF Then
                                .Drawing.ObjectDelete(FontNumber)
                            End If
                            ' Only the saddle branch sets bDone3 and registers an envelope; the
                            ' vertical-support branch leaves both undone.
                            bDone3 = True
                        End If
                    Else
                        'DO Expansion joint graphics
                        .Drawing.DXFLayer = .DXFLayer(eDXFLayer.dxfPhysicalUnit)

                        ' An open outline drops from both sides of the shell to y = -Standout/2,
                        ' with a second horizontal line Scale10/4 above its bottom.
                        DrawLine(-Radius, 0, -Radius, -Sup1.Standout / 2)
                        DrawLine(-Radius, -Sup1.Standout / 2, Radius, -Sup1.Standout / 2)
                        DrawLine(Radius, -Sup1.Standout / 2, Radius, 0)
                        DrawLine(-Radius, -Sup1.Standout / 2 + .Scale10 / 4, Radius, -Sup1.Standout / 2 + .Scale10 / 4)

                    End If
                End If
            End If

            ' Outside DXF mode the method ends with NewPen selected whichever branch ran,
            ' including when colNozzles is Nothing.
            If Not .DXF Then
                .Drawing.ObjectSelect(.Pens.NewPen)
            End If

        End With
    End Function


    ''' <summary>
    ''' Returns distinct nozzle angles in first-seen order, compared exactly; For Each throws if
    ''' colNozzles is Nothing, so callers check first.
    ''' </summary>
    Private Function GetAllNozzleAngles(colNozzles As List(Of SPNozzle)) As List(Of Single)
        Dim Angles As List(Of Single)
        Angles = New List(Of Single)

        For Each Nozzle As SPNozzle In colNozzles
            If Not Angles.Contains(Nozzle.Angle) Then
                Angles.Add(Nozzle.Angle)
            End If
        Next
        Return Angles
    End Function

    ''' <summary>
    ''' The running maximum starts at -100 and updates only for a nozzle at exactly the given angle,
    ''' so the first of equal diameters wins and Nothing is returned when no nozzle matches.
    ''' </summary>
    Private Function GetLargestDiameterNozzleAtAngle(colNozzles As List(Of SPNozzle), Angle As Single) As SPNozzle
        Dim SmallestDiameter As Single
        SmallestDiameter = -100
        Dim LargestNozzle As SPNozzle

        For Each Nozzle As SPNozzle In colNozzles
            If Nozzle.Diameter > SmallestDiameter Then
                If Angle = Nozzle.Angle Then
                    LargestNozzle = Nozzle
                    SmallestDiameter = Nozzle.Diameter
                End If
            End If
        Next

        Return LargestNozzle


    End Function
    ''' <summary>
    ''' Concatenates Identification of every nozzle at exactly the given angle in list order with no
    ''' separator, e.g. N1 and N2 give "N1N2"; the result is empty when none match.
    ''' </summary>
    Private Function GetIdentificationLabelForAllNozzlesAtAngle(colNozzles As List(Of SPNozzle), Angle As Single) As String
        Dim IdentString As String
        IdentString = String.Empty
        Dim SupportComponent As _ISPComponent
        For Each Nozzle As SPNozzle In colNozzles

            If Angle = Nozzle.Angle Then
                SupportComponent = Nozzle
                IdentString = IdentString + SupportComponent.Identification
            End If

        Next
        Return IdentString
    End Function

#End Region


End Module
