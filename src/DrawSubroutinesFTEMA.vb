' Draws the dimension layer of an exchanger drawing: the overall length, support positions, tube
' length between tubesheets, mechanical dimensions and the pulling length with its arrow, followed
' by the nozzle annotations. AddDimensions reads geometry from the dataset and drawing state from
' the shared Details object (flags, Scale10, yAdd, DXF mode, pens). It computes the vertical rows
' where dimensions sit and passes x positions from the Dim1/Dim2 arrays to Annotate,
' AddSupportDimensions, AddMechanicalDimensions and WriteAValue. For screen output a pen is
' created first and deleted at the end, while DXF output uses pen number 3 and deletes nothing.
' Nozzle annotation runs whether or not dimensions are drawn.
Option Strict Off
Option Explicit On

Imports DORLAZADrawUtils.Utils.DrawingUtils
Imports DORLAZADrawUtils.Utils.GeometryUtils
Imports DORLAZADrawUtils.Utils.MiscUtils
Imports DORLAZADrawUtils.Utils.ProjectEnvUtils
Imports DORLAZAPropertyStorage
Imports DORLAZATubeLayoutDataEditor.modWindowTool

Imports System.Collections.Generic

Partial Module DrawSubroutines

    ''' <summary>
    ''' Baffle style codes; BAFFLE_FULL, BAFFLE_ROD, BAFFLE_STRIP and BAFFLE_NONE all hold 41, so
    ''' comparing a value against any one of them also matches the other three.
    ''' </summary>
    Const BAFFLE_LONG As Short = 39
    Const BAFFLE_SS_Ver As Short = 10
    Const BAFFLE_SS_TOP As Short = 11
    Const BAFFLE_SS_BOT As Short = 12
    Const BAFFLE_DS_1P As Short = 22
    Const BAFFLE_DS_2P As Short = 21
    Const BAFFLE_TS_2P As Short = 32
    Const BAFFLE_TS_3P As Short = 31
    Const BAFFLE_NTIW_TOP As Short = 51
    Const BAFFLE_NTIW_BOT As Short = 52
    Const BAFFLE_FULL As Short = 41
    Const BAFFLE_ROD As Short = 41
    Const BAFFLE_STRIP As Short = 41
    Const BAFFLE_NONE As Short = 41

    ''' <summary>
    ''' Head type codes; the values overlap between letters (2, 5, 6 and 7 each appear under two
    ''' names), so a code alone does not tell which head letter it came from.
    ''' </summary>
    Const B_TYPE_DISHED As Short = 2
    Const B_TYPE_FLAT As Short = 7
    Const V_TYPE_ECC_F As Short = 6
    Const V_TYPE_CONC_F As Short = 5
    Const L_TYPE As Short = 1
    Const M_TYPE_DISHED As Short = 2
    Const M_TYPE_FLAT As Short = 11
    Const N_TYPE As Short = 3
    Const P_TYPE As Short = 4
    Const S_TYPE_DISHED As Short = 5
    Const S_TYPE_FLAT As Short = 12
    Const T_TYPE_DISHED As Short = 6
    Const T_TYPE_FLAT As Short = 13
    Const U_TYPE_DISHED As Short = 7
    Const U_TYPE_FLAT As Short = 14
    Const V_TYPE_ECC As Short = 10
    Const V_TYPE_CONC As Short = 9
    Const W_TYPE_DISHED As Short = 8
    Const W_TYPE_FLAT As Short = 15

    Dim DumR As New SPEnvelope

    Dim hdcMeta, hMeta As Integer
    Dim ssRight, ssTTop, ssLeft, ssBottom As Single

    Dim CurrentFont As String

    ''' <summary>
    ''' Scratch point buffers indexed 0 to 100, so they hold 101 points each.
    ''' </summary>
    Dim X(100) As Single
    Dim Y(100) As Single

    ''' <summary>
    ''' Shared drawing state; AddDimensions reads its flags, scale, yAdd offset, DXF switch, pens
    ''' and drawing surface.
    ''' </summary>
    Public Details As New SPDrawingDetails

    ''' <summary>
    ''' Text alignment flags with the same values as the Windows GDI ones; TA_LEFT, TA_TOP and
    ''' TA_NOUPDATECP are all 0, so they are the defaults when flags are combined.
    ''' </summary>
    Public Const TA_RIGHT As Short = 2
    Public Const TA_LEFT As Short = 0
    Public Const TA_BOTTOM As Short = 8
    Public Const TA_CENTER As Short = 6
    Public Const TA_NOUPDATECP As Short = 0
    Public Const TA_UPDATECP As Short = 1
    Public Const TA_TOP As Short = 0
    Public Const DXF_section_layer As Short = 9

    Public Current_DXF_layer As Short
    Dim DXF_text_height As Single
    Dim DXF_text_rot As Single
    ''' <summary>
    ''' Held as the text form of True ("True"), not as a Boolean.
    ''' </summary>
    Dim isHeatExchanger As String = CStr(True)
    Dim Font40 As New SPFont
    Dim Font22 As New SPFont
    Dim Font35 As New SPFont
    Dim Font90 As New SPFont
    Dim Font0 As New SPFont
    Dim Font30 As New SPFont
    Dim Font10 As New SPFont
    Dim Font11 As New SPFont
    Dim Font100 As New SPFont
    Dim Font9 As New SPFont

    ''' <summary>
    ''' Dim1(1) and Dim2(1) give the x of the two overall ends, index 37 the y where their extension
    ''' lines start, and Dim2(5) and Dim2(11) the x limits used for supports and the rear tubesheet.
    ''' SuppHeight 0 means no support row.
    ''' </summary>
    Private Sub AddDimensions(ByRef m_DataSource As SPDataset, ByRef NoOfLiquidInlet As Short, ByRef NozzleHeight As Single, ByRef SuppHeight As Short, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef Units As String, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef Pulling As Single, ByRef iShellLiquidOut As Short, ByRef iShellVapourOut As Short, ByRef Cut As Boolean, ByRef CutLength As Single, ByRef FontSize As Short, ByRef fScale As Single, ByRef colSupports As List(Of SPSupport))
        Dim yExt, yText, yTop, yMech, yPullStart As Single
        Dim yDim As Short
        Dim ySupport, yLowDim, yTubesheet As Single
        Dim bMechanical As Boolean
        Dim sngDummy, TubeLengthBetween As Single
        Dim Flags As SPDrawingFlags
        Dim hPen, hOldPen As Integer
        Dim x1, x2, xPull, yPull As Single
        Dim yMechLimit As Single
        Dim bAbove As Boolean

        ' On screen a real pen (style 3, width 1, colour 0) is created and the current pen is kept
        ' for restoring. In DXF mode there is no GDI object, so plain numbers stand in.
        With Details
            Flags = .DrawingFlags
            If Not .DXF Then
                hPen = .Drawing.PenCreate(3, 1, 0)
                hOldPen = .Pens.NewPen
            Else
                hPen = 3
                hOldPen = 0
            End If
        End With

        ' Five arrow points: a tip, two barb points, the tip again to close the head, and a tail
        ' end 6 Scale10 along.
        Dim ArrowX(4) As Single
        Dim ArrowY(4) As Single

        With m_DataSource
            If Flags.DrawDimensions Then
                ' For a K shell without a floating head, the origin is moved down by half the
                ' difference in outer diameter, so the rows follow the smaller section. Example:
                ' shell 1000+2×10=1020, outlet 600+2×8=616, shift (1020−616)/2=202.
                If .Exchanger.ShellType = "K" And Not .Exchanger.FloatingHead Then
                    If Flags.Mechanical Then
                        If .ShellOutletCylinder.Diameter > 0.0001 Then
                            Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .ShellOutletCylinder.Diameter - 2 * .ShellOutletCylinder.Thickness) / 2)
                        ElseIf .RearHeadCylinder.Diameter > 0.0001 Then
                            Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .RearHeadCylinder.Diameter - 2 * .RearHeadCylinder.Thickness) / 2)
                        End If
                    Else
                        Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .RearHeadCylinder.Diameter - 2 * .RearHeadCylinder.Thickness) / 2)
                    End If
                End If

                ' yTop is the outer radius plus nozzle height; D and M shells measure from the
                ' stationary head cylinder instead of the shell.
                If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then
                    yTop = .StationaryHeadCylinder.Thickness + .StationaryHeadCylinder.Diameter / 2 + NozzleHeight
                Else
                    yTop = .ShellCylinder.Thickness + .ShellCylinder.Diameter / 2 + NozzleHeight
                End If

                ' In a vertical drawing the rows go to the negative side. CShort rounds yDim to a
                ' whole number. Example with Scale10=10 and yTop=520 horizontal: yDim=600,
                ' yText=560.
                If Not .Exchanger.Horizontal And Flags.DrawVertical Then
                    yDim = CShort(-yTop - 11 * Details.Scale10)
                    yText = -yTop - 6 * Details.Scale10
                Else
                    yDim = CShort(yTop + 8 * Details.Scale10)
                    yText = yTop + 4 * Details.Scale10
                End If

                ' With no supports the low row reuses the overall row; otherwise it sits 2 Scale10
                ' beyond a support row placed 4 Scale10 inside the support height.
                If SuppHeight = 0 Then
                    yLowDim = yDim
                Else
                    If Not .Exchanger.Horizontal And Flags.DrawVertical Then
                        ySupport = SuppHeight - 4 * Details.Scale10
                        yLowDim = ySupport - 2 * Details.Scale10
                    Else
                        ySupport = -SuppHeight + 4 * Details.Scale10
                        yLowDim = ySupport + 2 * Details.Scale10
                    End If
                End If

                ' Mechanical dimensions are offset by one third of the relevant diameter.
                If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then
                    yMech = 2 * .StationaryHeadCylinder.Diameter / 6.0
                Else
                    yMech = 2 * .ShellCylinder.Diameter / 6.0
                End If

                ' The checks run in order and later ones override earlier ones: B-front gap or
                ' cover plate radius, then the K-shell yAdd reduction, then 0 for cone nozzles,
                ' and finally the flange radius for an axial nozzle.
                yExt = 0
                If .Exchanger.FrontType = "B" Then
                    yExt = 1.5 * Details.Scale10
                End If
                If .Exchanger.FrontType = "B" And .Exchanger.ShellType = "K" Then
                    yExt = 1.5 * Details.Scale10 - Details.yAdd
                End If
                If .Exchanger.FrontType <> "B" Then
                    yExt = .InletCoverPlate.Diameter / 2
                End If
                If .Exchanger.FrontType <> "B" And .Exchanger.ShellType = "K" Then
                    yExt = .InletCoverPlate.Diameter / 2 - Details.yAdd
                End If
                If IsSingleCone(.colStatHeadNozzles) Or IsDoubleCone(.colStatHeadNozzles) Then
                    yExt = 0
                End If
                If IsAxialNozzle(.colStatHeadNozzles) Then
                    yExt = .colStatHeadNozzles(0).FlangeDiameter / 2
                End If
                ' Left extension line, running from the end's start height to half a Scale10 past
                ' the overall row.
                Utils.DrawLine(Dim1(1), Dim1(37) + 0.5 * Details.Scale10, Dim1(1), yDim + 0.5 * Details.Scale10)

                ' The pulling line start is taken from the front extent here, before yExt is
                ' reused for other purposes.
                yPullStart = -yExt - 0.5 * Details.Scale10
                If .Exchanger.ShellType = "K" And .Exchanger.FrontType <> "B" Then
                    yPullStart = yPullStart - Details.yAdd
                End If

                yExt = 0
                If .Exchanger.RearType = "L" Or .Exchanger.RearType = "N" Or .Exchanger.RearType = "P" Then
                    yExt = .OutletCoverPlate.Diameter / 2
                End If
                If .Exchanger.RearType = "M" Or .Exchanger.RearType = "U" Or .Exchanger.RearType = "T" Or .Exchanger.RearType = "S" Then
                    yExt = 1.5 * Details.Scale10
                End If
                If .Exchanger.ShellType = "K" And Not .Exchanger.FloatingHead Then
                    yExt = yExt - Details.yAdd
                End If
                If IsSingleCone(.colRearHeadNozzles) Then
                    yExt = .colRearHeadNozzles(0).FlangeDiameter / 2
                End If
                If IsAxialNozzle(.colRearHeadNozzles) Then
                    yExt = .colRearHeadNozzles(0).FlangeDiameter / 2
                End If
                Utils.DrawLine(Dim2(1), Dim2(37) + 0.5 * Details.Scale10, Dim2(1), yDim + 0.5 * Details.Scale10)

                ' The tubesheet radius, reduced by yAdd for K shells, becomes the default limit
                ' for the mechanical dimensions.
                yExt = 0
                yExt = .InletTubeSheet.Diameter / 2
                If .Exchanger.ShellType = "K" Then
                    yExt = yExt - Details.yAdd
                End If

                ' The overall length is the absolute x span of the two ends, so it stays positive
                ' when the inlet is drawn on the right.
                Annotate(Dim1(1), Dim2(1), yDim, Math.Abs(Dim2(1) - Dim1(1)), Units, "", "Overall", Cut, Flags.DrawInletOnLeft, True, CutLength, fScale, FontSize, sngDummy, colEnv, Nothing, Nothing, Nothing, Nothing, "", False)

                x1 = Dim1(1)
                ' ySupport stays 0 when SuppHeight is 0, so the support rows then collapse to the
                ' axis.
                AddSupportDimensions(x1, .colStatHeadNozzles, colSupports, Dim2(5), hPen, hOldPen, colEnv, yTop, -(0.5 * .InletTubeSheet.Diameter), -ySupport, -ySupport, fScale, .ShellCylinder, FontSize, True)

                ' Only rear types L, M, N, S and T get a tube-length dimension between the inner
                ' tubesheet faces. Example: 6000 tube, 50 sheets, 3 projections gives
                ' 6000−50−50−3−3=5894.
                If .Exchanger.RearType = "L" Or .Exchanger.RearType = "M" Or .Exchanger.RearType = "N" Or .Exchanger.RearType = "S" Or .Exchanger.RearType = "T" Then
                    x1 = Dim2(5) + .InletTubeSheet.Width
                    x2 = Dim2(11) - .OutletTubesheet.Width
                    yTubesheet = 0.5 * .OutletTubesheet.Diameter
                    TubeLengthBetween = .ExchTubes.TubeLength - .InletTubeSheet.Width - .OutletTubesheet.Width - .ExchTubes.TubeProjectionInlet - .ExchTubes.TubeProjectionOutlet
                    ' The vertical layout moves this row 3 Scale10 off the overall row so the two
                    ' labels do not collide.
                    If Not .Exchanger.Horizontal And Flags.DrawVertical Then
                        yLowDim = yDim + 3 * Details.Scale10
                    End If
                    Utils.DrawLine(x1, yTubesheet + 0.5 * Details.Scale10, x1, yLowDim + 0.5 * Details.Scale10)
                    Utils.DrawLine(x2, yTubesheet + 0.5 * Details.Scale10, x2, yLowDim + 0.5 * Details.Scale10)
                    Annotate(x1, x2, yLowDim, TubeLengthBetween, Units, "", "", Cut, Flags.DrawInletOnLeft, True, CutLength, fScale, FontSize, sngDummy, colEnv, Nothing, Nothing, Nothing, Nothing, "", False)
                End If

                yMechLimit = yExt
                bAbove = True
                ' If an estimated label width of 6×FontSize does not fit the span, the mechanical
                ' dimensions go below yLowDim. Example: FontSize 10 gives 60, so a span of 50
                ' moves them below.
                If 6.0 * FontSize > Math.Abs(Dim2(5) - Dim1(1)) Then
                    yMechLimit = yLowDim
                    bAbove = False
                End If
                x1 = Dim1(1)
                AddMechanicalDimensions(x1, m_DataSource, Dim2(5), hPen, hOldPen, colEnv, yTop, yText, yMech, yMechLimit, fScale, FontSize, bAbove)

                ' The pulling dimension mirrors the low row to the other side of the axis,
                ' starting at the left end.
                xPull = Dim1(1)
                yPull = -yLowDim
                If Pulling <> 0 Then
                    If Not .Exchanger.Horizontal And Flags.DrawVertical Then
                        Utils.DrawLine(xPull, -2 * Details.yAdd - yPullStart, xPull, yPull + 0.5 * Details.Scale10)
                    Else
                        Utils.DrawLine(xPull, -2 * Details.yAdd + yPullStart, xPull, yPull - 0.5 * Details.Scale10)
                    End If
                    ArrowX(0) = xPull
                    ArrowY(0) = yPull
                    ArrowX(1) = xPull + 0.5 * Details.Scale10
                    ArrowY(1) = yPull + 0.125 * Details.Scale10
                    ArrowX(2) = xPull + 0.5 * Details.Scale10
                    ArrowY(2) = yPull - 0.125 * Details.Scale10
                    ArrowX(3) = xPull
                    ArrowY(3) = yPull
                    ArrowX(4) = xPull + 6 * Details.Scale10
                    ArrowY(4) = yPull
                    With Details
                        ' DXF draws a three-point head on the dimension layer and the tail as a
                        ' separate line. On screen a five-point filled polygon covers both, and
                        ' the white brush is restored afterwards.
                        If .DXF Then
                            .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                            .Drawing.ObjectSelect(20)
                            Utils.DrawPolygon(3, ArrowX, ArrowY)
                            Utils.DrawLine(ArrowX(3), ArrowY(3), ArrowX(4), ArrowY(4))
                        Else
                            .Drawing.ObjectSelect(.Pens.BlackBrush)
                            Utils.DrawPolygon(5, ArrowX, ArrowY)
                            .Drawing.ObjectSelect(.Pens.WhiteBrush)
                        End If
                        ' Label side and rotation follow the drawing orientation; the horizontal
                        ' left-inlet case rotates the text by −90.
                        If Flags.DrawVertical Then
                            If Not Details.Exchanger.FrontHeadAtTop Then
                                Utils.WriteTextAlign(0, 0, xPull, yPull + Details.Scale10, xPull, yPull + Details.Scale10, "Pulling Length")
                            Else
                                If .DXF Then
                                    Utils.WriteTextAlign(2, 0, xPull + 200, yPull + Details.Scale10 + 100, xPull + 200, yPull + Details.Scale10 + 100, "Pulling Length")
                                Else
                                    Utils.WriteTextAlign(2, 0, xPull, yPull + Details.Scale10, xPull, yPull + Details.Scale10, "Pulling Length")
                                End If
                            End If
                        Else
                            If Flags.DrawInletOnLeft Then
                                Utils.ChangeTextRotation(-90)
                                Utils.WriteTextAlign(0, 0, xPull, yPull - Details.Scale10, xPull, yPull - Details.Scale10, "Pulling Length")
                            Else
                                Utils.WriteTextAlign(2, 0, xPull, yPull - Details.Scale10, xPull, yPull - Details.Scale10, "Pulling Length")
                            End If
                        End If
                    End With
                    ' Mechanical is cleared only for the pulling value and restored straight
                    ' after, so later drawing sees the original flag.
                    bMechanical = Flags.Mechanical
                    Flags.Mechanical = False
                    WriteAValue(Pulling, "", 3 * Details.Scale10 + xPull, yPull, False, True, 6, 8, 0, fScale, sngDummy, "", 0)
                    Flags.Mechanical = bMechanical
                End If
            End If

            ' The pen is deleted even when no dimensions were drawn, because it was created
            ' unconditionally above; DXF pens are plain numbers and need no deletion.
            If Not Details.DXF Then
                Details.Drawing.ObjectDelete(hPen)
            End If

            ' Nozzle labels are written regardless of DrawDimensions.
            AnnotateNozzles(.colShellNozzles, .colStatHeadNozzles, .colRearHeadNozzles, FontSize, .Exchanger.Horizontal, Nothing, Nothing, Nothing)
            Flags = Nothing
        End With
    End Sub

End Module
