' Draws the front end of an exchanger drawing: a rotated cross-section of one nozzle, and the
' stationary head chosen by front type. CrossSectionNozz works out heights along the nozzle axis
' and half-widths across it. It rotates each point by the nozzle angle, shifts it by an offset,
' stores it in the shared X and Y arrays and draws them as one polyline. In mechanical mode it
' then adds a dome, pad arcs, a designation or flow arrow, and an envelope stored in colEnv under
' skey. Drawing surface, pens, layers and the xAdd/yAdd shift all come from Details. DrawFront
' dispatches on Exchanger.FrontType.
Imports System.Collections.Generic
Imports System.Windows.Media
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports System.Reflection

Imports ATVTubeLayoutDataEditor
Imports STDrawingsInterfaces

Partial Module DrawSubroutines

    ''' <summary>
    ''' Draws one nozzle in cross-section at Noz.Angle about the shell centre. Db1 is the shell
    ''' diameter, and ShellType "D" or "M" takes heights from NozzleHeight and Gap. In mechanical
    ''' mode colEnv must be supplied whenever skey is not empty, because the envelope is added to
    ''' it.
    ''' </summary>
    Private Sub CrossSectionNozz(ByRef Exch As SPExchanger, ByRef Noz As SPNozzle, ByRef Db1 As Single, ByRef ShellType As String, ByRef NozzleHeight As Single, ByRef Gap As Short,
    ByRef skey As String, ByRef iIndex As Short, ByRef FontSize As Short, Optional ByRef colEnv As Dictionary(Of String, SPEnvelope) = Nothing, Optional ByRef JointIdentification As String = "")
        'This subroutine draws a cross section nozzle.
        'Parameters:
        '   Noz     - nozzle
        '   NozzleHeight - height of the nozzle
        Dim MinimumWeldSize, MinSpacing, MinPadwidth, MinPadHeight,
            ABBOS3, CSL, KK, MaxBendAngle, MinElevation, XSpacerWidth As Single
        Dim DB2 As Single
        Dim H1 As Single
        Dim XX(0 To 2) As Single
        Dim X0, Y0, RefY, Cos1, Sin1, nw,
        APX, ApY, Apx0, Apy0,
            YJ2, YJ5, YJ6, YJ13,
            YJL, YJH, tCyl, Offset, DOffset,
            GAPDH, GAPDLP, GapEDP, YSpacerWidth As Single
        Dim Elev, EndX, YhL, RadiusPathLenght,
            Factor, K, numberOfNozzles,
            XX0, YY0, XX1, YY1, Top1X, Top1Y, Top2X, Top2Y As Single
        Dim DWPL, YPX, XENTH, YPY, YENTH As Single
        Dim _
            ACT, DiaL5, FlangeHeightd, vWeldGrooveRootOpening, vWeldGrooveAngle, Y3, Y4, X4, Y5, X6, Y6, Y7, X8, Y8, Y9, Y10, X10, Y11 As Single
        Dim LX, LY, X1, X2, X3, X5, X7, X9 As Single

        Dim iSpacer As Integer
        Dim iFont As Integer
        Dim Env As SPEnvelope
        Dim Noz2 As _ISPComponent
        With Details

            Dim FC0, FC1, FC2, FC3 As Single
            Dim X1L, X4L, X6L, X7L, X8L, X9L As Single
            Noz2 = Noz
            ' DB2 is the outer diameter the nozzle stands on, including the pad thickness when
            ' there is a pad, and YJ13 is its radius.
            If Noz.ReinforcingPad Then
                DB2 = Db1 + Noz.ReinforcingPadThickness
            Else
                DB2 = Db1
            End If
            YJ13 = DB2 / 2

            APX = Noz.Diameter / 4
            ' ACT is the sagitta of the shell circle at half-width APX, clamped to the radius when
            ' APX exceeds it; e.g. YJ13 = 500 and APX = 300 give 500 - sqrt(250000 - 90000) = 100.
            If APX > YJ13 Then
                ACT = YJ13
            Else
                ACT = CType(YJ13 - Math.Sqrt(YJ13 * YJ13 - APX * APX), Single)
            End If
            ' Every point below maps a width u and an axis height v to X = u*Cos1 + v*Sin1 +
            ' Offset and Y = v*Cos1 - u*Sin1 + DOffset, so at 0 degrees the nozzle points along +Y
            ' and at 90 degrees along +X.
            Cos1 = CType(Math.Cos((Pi * Noz.Angle) / 180), Single)
            Sin1 = CType(Math.Sin((Pi * Noz.Angle) / 180), Single)
            ' For "D"/"M" shells, Factor 2 makes Diameter/Factor the full-size half-width. The
            ' flange faces YJ5 and YJ6 sit around the gap, and FC0 widens the hub by twice the
            ' gap.
            If ShellType = "D" Or ShellType = "M" Then
                YJL = NozzleHeight - Noz.FlangeHeightL + 2 * ACT
                YJH = YJL
                YJ5 = YJL + Noz.FlangeHeightL - Noz.FlangeHeightT - Gap / 2
                YJ6 = YJ5 + Noz.FlangeHeightT
                YJ2 = YJ6 + Gap / 2
                FC0 = 2 * Gap
                Factor = 2
                Offset = 0.0#
                DOffset = 0.0#
            ' FC2 and FC3 are the heights where the two nozzle walls, shifted by half of
            ' Noz.Offset, meet the circle of radius YJ13. Either stays zero when its wall lies
            ' outside that circle.
            ElseIf .DrawingFlags.Mechanical Then
                FC2 = 0.0#
                FC3 = 0.0#
                If YJ13 * YJ13 > (APX + Noz.Offset / 2) * (APX + Noz.Offset / 2) Then FC2 = CType(Math.Sqrt(YJ13 * YJ13 - (APX + Noz.Offset / 2) * (APX + Noz.Offset / 2)), Single)
                If YJ13 * YJ13 > (APX - Noz.Offset / 2) * (APX - Noz.Offset / 2) Then _
                    FC3 = CType(Math.Sqrt(YJ13 * YJ13 - (APX - Noz.Offset / 2) * (APX - Noz.Offset / 2)), Single)

                ' A dome lowers the neck top by the dome's height at its centre, X = 0.
                If Noz.Dome.DomeType <> DomeTypes.None Then
                    YJL = -FC2 + (Noz.Standout - Noz.FlangeHeightL - Noz.Dome.FindYCoordinateFromX(0.0#)) / 2
                    YJH = -FC3 + (Noz.Standout - Noz.FlangeHeightL - Noz.Dome.FindYCoordinateFromX(0.0#)) / 2
                Else
                    YJL = -FC2 + (Noz.Standout - Noz.FlangeHeightL) / 2
                    YJH = -FC3 + (Noz.Standout - Noz.FlangeHeightL) / 2
                End If

                ' H and S types have a reduced section joined by a 60 degree taper of height
                ' tan(60)*(D - Dr)/4. FC0 = -(D - Dr)/4 makes DWPL + FC0 the reduced half-width;
                ' e.g. D = 200 and Dr = 120 give 50 - 20 = 30.
                If Noz.NozzleType = mEnums.eNozzleType.nHType Or Noz.NozzleType = mEnums.eNozzleType.nSType Then
                    YJL -= Noz.ReducedLength / 2
                    YJL = CType(YJL - 0.25 * (Noz.Diameter - Noz.ReducedDiameter) * Math.Tan(60 * Pi / 180), Single)
                    YJH -= Noz.ReducedLength / 2
                    YJH = CType(YJH - 0.25 * (Noz.Diameter - Noz.ReducedDiameter) * Math.Tan(60 * Pi / 180), Single)
                    YJ5 = CType(YJL + 0.25 * (Noz.Diameter - Noz.ReducedDiameter) * Math.Tan(60 * Pi / 180), Single)
                    YJ6 = YJ5 + Noz.ReducedLength / 2
                    YJ2 = YJ6 + Noz.FlangeHeightL / 2
                    FC0 = CType(-(Noz.Diameter - Noz.ReducedDiameter) / 4, Single)
                Else
                    ' Otherwise FC0 makes DWPL + FC0 equal to HubDiameter/4, the hub half-width.
                    YJ5 = YJL + (Noz.FlangeHeightL - Noz.FlangeHeightT) / 2
                    YJ6 = YJ5 + Noz.FlangeHeightT / 2
                    YJ2 = YJ6
                    FC0 = (Noz.HubDiameter - Noz.Diameter) / 4
                End If

                ' Factor 4 quarters every width. Offset and DOffset add the sheet shift and half
                ' the nozzle offset, rotated to the nozzle angle.
                Factor = 4
                Offset = .xAdd + 0.5 * Noz.Offset * Cos1
                DOffset = .yAdd - 0.5 * Noz.Offset * Sin1
            Else
                YJL = Noz.Standout / 2 + ACT
                YJH = YJL
                YJ5 = YJL + (Noz.FlangeHeightL - Noz.FlangeHeightT - Gap) / 2
                YJ6 = YJ5 + Noz.FlangeHeightT / 2
                YJ2 = YJ6 + Gap / 2
                FC0 = 2 * Gap
                Factor = 4
                Offset = .xAdd
                DOffset = .yAdd
            End If
            YhL = DB2

            ' X7L and X8L locate the two nozzle walls, including Noz.Offset in mechanical mode.
            ' They feed the base heights XENTH, used on the +DWPL side, and YPX, used on the -DWPL
            ' side.
            If .DrawingFlags.Mechanical Then
                X7L = Noz.Offset + 2 * Noz.Diameter / Factor
                X8L = Noz.Offset - 2 * Noz.Diameter / Factor
            Else
                X7L = 2 * Noz.Diameter / Factor
                X8L = 2 * Noz.Diameter / Factor
            End If
            ' A wall outside YhL gets base height zero. Otherwise the base height is sqrt(YhL^2 -
            ' X7L^2)/2; e.g. YhL = 1000 and X7L = 600 give 800/2 = 400. The inner square test
            ' still catches a large negative X7L.
            If X7L > YhL Then
                XENTH = 0.0#
                YPX = 0.0#
            Else
                If X7L ^ 2 > YhL ^ 2 Then
                    XENTH = 0
                Else
                    XENTH = CType(Math.Sqrt((YhL ^ 2 - X7L ^ 2)) / 2, Single)
                End If
                If .DrawingFlags.Mechanical Then
                    If X8L ^ 2 > YhL ^ 2 Then
                        YPX = 0
                    Else
                        YPX = CType(Math.Sqrt((YhL ^ 2 - X8L ^ 2)) / 2, Single)
                    End If
                Else
                    YPX = XENTH
                End If
            End If
            DWPL = Noz.Diameter / Factor

            ' With a dome, both base heights are set from the radius plus half the dome's height
            ' at the nozzle edge, replacing the wall intersection.
            If Noz.Dome.DomeType <> DomeTypes.None Then
                XENTH = CType(YJ13 + Noz.Dome.FindYCoordinateFromX(Noz.Diameter / 2) / 2, Single)
                YPX = XENTH
            End If
            ' XENTH is added to every height below, so adding DB2/2 - XENTH here makes "D"/"M"
            ' heights start at radius DB2/2, whatever XENTH is.
            If ShellType = "D" Or ShellType = "M" Then
                YJL = YJL + DB2 / 2 - XENTH
                YJH = YJL
                YJ5 = YJ5 + DB2 / 2 - XENTH
                YJ6 = YJ6 + DB2 / 2 - XENTH
                YJ2 = YJ2 + DB2 / 2 - XENTH
            End If
            ' Point 0 is the base of the +DWPL wall and point 1 is that wall at the neck top YJL.
            X(0) = DWPL * Cos1 + XENTH * Sin1 + Offset
            Y(0) = XENTH * Cos1 - DWPL * Sin1 + DOffset
            X(1) = DWPL * Cos1 + (XENTH + YJL) * Sin1 + Offset
            Y(1) = (XENTH + YJL) * Cos1 - DWPL * Sin1 + DOffset
            X(2) = (DWPL + FC0) * Cos1 + (XENTH + YJ5) * Sin1 + Offset
            Y(2) = (XENTH + YJ5) * Cos1 - (DWPL + FC0) * Sin1 + DOffset
            ' The H/S outline runs up the right wall and reduced section, then around the flange
            ' rectangle (points 4 to 7 and back to 4). It comes down the left side, crosses the
            ' neck top (12 = 1), returns (13 = 11) and ends at the left base, 15 points in all.
            If Noz.NozzleType = mEnums.eNozzleType.nHType Or Noz.NozzleType = mEnums.eNozzleType.nSType Then
                X(3) = (DWPL + FC0) * Cos1 + (XENTH + YJ6) * Sin1 + Offset
                Y(3) = (XENTH + YJ6) * Cos1 - (DWPL + FC0) * Sin1 + DOffset
                X(4) = CType(Noz.FlangeDiameter * Cos1 / Factor + (XENTH + YJ6) * Sin1 + Offset, Single)
                Y(4) = (XENTH + YJ6) * Cos1 - Noz.FlangeDiameter * Sin1 / Factor + DOffset
                X(5) = CType(Noz.FlangeDiameter * Cos1 / Factor + (XENTH + YJ2) * Sin1 + Offset, Single)
                Y(5) = (XENTH + YJ2) * Cos1 - Noz.FlangeDiameter * Sin1 / Factor + DOffset
                X(6) = CType(-Noz.FlangeDiameter * Cos1 / Factor + (XENTH + YJ2) * Sin1 + Offset, Single)
                Y(6) = (XENTH + YJ2) * Cos1 + Noz.FlangeDiameter * Sin1 / Factor + DOffset
                X(7) = CType(-Noz.FlangeDiameter * Cos1 / Factor + (XENTH + YJ6) * Sin1 + Offset, Single)
                Y(7) = (XENTH + YJ6) * Cos1 + Noz.FlangeDiameter * Sin1 / Factor + DOffset
                X(8) = X(4)
                Y(8) = Y(4)
                X(9) = -(DWPL + FC0) * Cos1 + (XENTH + YJ6) * Sin1 + Offset
                Y(9) = (XENTH + YJ6) * Cos1 + (DWPL + FC0) * Sin1 + DOffset
                X(10) = -(DWPL + FC0) * Cos1 + (XENTH + YJ5) * Sin1 + Offset
                Y(10) = (XENTH + YJ5) * Cos1 + (DWPL + FC0) * Sin1 + DOffset
                X(11) = -DWPL * Cos1 + (XENTH + YJL) * Sin1 + Offset
                Y(11) = (XENTH + YJL) * Cos1 + DWPL * Sin1 + DOffset
                X(12) = X(1)
                Y(12) = Y(1)
                X(13) = X(11)
                Y(13) = Y(11)
                X(14) = -DWPL * Cos1 + YPX * Sin1 + Offset
                Y(14) = YPX * Cos1 + DWPL * Sin1 + DOffset
                ' The layer must be set before DrawPolyLine so the outline lands on the
                ' physical-unit layer in DXF output.
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
                Utils.DrawPolyLine(15, X, Y)
                ' Index 16 is filled after drawing so the envelope code finds the left neck-top
                ' corner at the same index in both outlines.
                X(16) = X(13)
                Y(16) = Y(13)
            Else

                ' The flanged outline goes up the hub, around the flange block between YJ5 and YJ6
                ' and over the hub top at YJ2. It then comes back down the left side. Two cross
                ' lines are drawn by retracing points: 12 then 13 = 11 at YJ5, and 15 then 16 = 14
                ' at the neck top. It ends at the left base, 18 points.
                X(3) = CType(Noz.FlangeDiameter * Cos1 / Factor + (XENTH + YJ5) * Sin1 + Offset, Single)
                Y(3) = (XENTH + YJ5) * Cos1 - Noz.FlangeDiameter * Sin1 / Factor + DOffset
                X(4) = CType(Noz.FlangeDiameter * Cos1 / Factor + (XENTH + YJ6) * Sin1 + Offset, Single)
                Y(4) = (XENTH + YJ6) * Cos1 - Noz.FlangeDiameter * Sin1 / Factor + DOffset
                X(5) = (DWPL + FC0) * Cos1 + (XENTH + YJ6) * Sin1 + Offset
                Y(5) = (XENTH + YJ6) * Cos1 - (DWPL + FC0) * Sin1 + DOffset
                X(6) = (DWPL + FC0) * Cos1 + (XENTH + YJ2) * Sin1 + Offset
                Y(6) = (XENTH + YJ2) * Cos1 - (DWPL + FC0) * Sin1 + DOffset
                X(7) = -(DWPL + FC0) * Cos1 + (XENTH + YJ2) * Sin1 + Offset
                Y(7) = (XENTH + YJ2) * Cos1 + (DWPL + FC0) * Sin1 + DOffset
                X(8) = -(DWPL + FC0) * Cos1 + (XENTH + YJ6) * Sin1 + Offset
                Y(8) = (XENTH + YJ6) * Cos1 + (DWPL + FC0) * Sin1 + DOffset
                X(9) = CType(-Noz.FlangeDiameter * Cos1 / Factor + (XENTH + YJ6) * Sin1 + Offset, Single)
                Y(9) = (XENTH + YJ6) * Cos1 + Noz.FlangeDiameter * Sin1 / Factor + DOffset
                X(10) = CType(-Noz.FlangeDiameter * Cos1 / Factor + (XENTH + YJ5) * Sin1 + Offset, Single)
                Y(10) = (XENTH + YJ5) * Cos1 + Noz.FlangeDiameter * Sin1 / Factor + DOffset
                X(11) = -(DWPL + FC0) * Cos1 + (XENTH + YJ5) * Sin1 + Offset
                Y(11) = (XENTH + YJ5) * Cos1 + (DWPL + FC0) * Sin1 + DOffset
                X(12) = (DWPL + FC0) * Cos1 + (XENTH + YJ5) * Sin1 + Offset
                Y(12) = (XENTH + YJ5) * Cos1 - (DWPL + FC0) * Sin1 + DOffset
                X(13) = X(11)
                Y(13) = Y(11)
                X(14) = -DWPL * Cos1 + (XENTH + YJL) * Sin1 + Offset
                Y(14) = (XENTH + YJL) * Cos1 + DWPL * Sin1 + DOffset
                X(15) = DWPL * Cos1 + (XENTH + YJL) * Sin1 + Offset
                Y(15) = (XENTH + YJL) * Cos1 - DWPL * Sin1 + DOffset
                X(16) = X(14)
                Y(16) = Y(14)
                X(17) = -DWPL * Cos1 + YPX * Sin1 + Offset
                Y(17) = YPX * Cos1 + DWPL * Sin1 + DOffset


                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
                Utils.DrawPolyLine(18, X, Y)
            End If
            ' Dome, pad, identification and envelope are drawn only in mechanical mode.
            If .DrawingFlags.Mechanical Then

                If Noz.Dome.DomeType <> DomeTypes.None Then
                    DrawSubroutines.CrossSectionDome(Noz, Factor, YJ13, Cos1, Sin1, Offset, DOffset)
                End If
                If Noz.ReinforcingPad Then
                    ' CSL is the circumference of DB2. MaxBendAngle is 180 * pad diameter / CSL
                    ' degrees; e.g. a pad of 314.16 on DB2 = 1000 gives 18.
                    CSL = CType((Pi * DB2), Single)
                    ' Excluding Offset = DB2 keeps K from reaching 1, where sqrt(1 - K*K) would be
                    ' zero. Below 1, Atan(K/sqrt(1 - K*K)) is arcsin(K), here in degrees and
                    ' signed like Offset.
                    If Math.Abs(DB2) > 0.000001 And Math.Abs(Noz.Offset - DB2) > 0.000001 Then
                        MaxBendAngle = CType(180 * Noz.ReinforcingPadDiameter / CSL, Single)
                        K = Math.Abs(Noz.Offset) / DB2
                        RadiusPathLenght = CType(180.0# * Math.Atan(K / Math.Sqrt(-K * K + 1)) / Pi, Single)
                        If Noz.Offset < 0 Then RadiusPathLenght = -RadiusPathLenght
                        MinElevation = CType(360 - Noz.Angle - RadiusPathLenght + 90 - 0.5 * MaxBendAngle, Single)
                        XSpacerWidth = CType(MinElevation + MaxBendAngle, Single)
                        ' The pad's outer arc, radius DB2/2 about the origin, spans MaxBendAngle
                        ' centred on the angle derived from the nozzle angle and the offset.
                        .Drawing.DrawArc(0, CType(0.5 * DB2, Single), MinElevation, XSpacerWidth, 0.0#, 0.0#, False)
                        MinElevation = CType(Noz.Angle - 0.5 * MaxBendAngle + RadiusPathLenght, Single)
                        XSpacerWidth = CType(MinElevation + MaxBendAngle, Single)
                        ' Sin gives X and Cos gives Y, matching the rotation above. Each pad edge
                        ' is a radial line from radius Db1/2 to DB2/2.
                        ABBOS3 = CType(0.5 * Db1 * Math.Sin(Pi * MinElevation / 180), Single)
                        Apy0 = CType(0.5 * Db1 * Math.Cos(Pi * MinElevation / 180), Single)
                        Apx0 = CType(0.5 * DB2 * Math.Sin(Pi * MinElevation / 180), Single)
                        ApY = CType(0.5 * DB2 * Math.Cos(Pi * MinElevation / 180), Single)
                        Utils.DrawLine(ABBOS3, Apy0, Apx0, ApY)
                        ABBOS3 = CType(0.5 * Db1 * Math.Sin(Pi * XSpacerWidth / 180), Single)
                        Apy0 = CType(0.5 * Db1 * Math.Cos(Pi * XSpacerWidth / 180), Single)
                        Apx0 = CType(0.5 * DB2 * Math.Sin(Pi * XSpacerWidth / 180), Single)
                        ApY = CType(0.5 * DB2 * Math.Cos(Pi * XSpacerWidth / 180), Single)
                        Utils.DrawLine(ABBOS3, Apy0, Apx0, ApY)
                    End If
                End If
                ' The label anchor sits on the nozzle axis, 1.25 font sizes beyond the top height
                ' YJ2.
                X0 = CType((XENTH + YJ2 + 1.25 * FontSize) * Sin1 + Offset, Single)
                Y0 = CType((XENTH + YJ2 + 1.25 * FontSize) * Cos1 + DOffset, Single)

                If Noz.DrawCrossSectionIdentification Then
                    If Not .DXF Then
                        .Drawing.ObjectSelect(.Pens.NewPen)
                    Else
                        .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                    End If

                    ' The font handle is kept in iFont so it can be deleted once the text is
                    ' drawn.
                    iFont = Utils.CreateAndSelectFontSize(FontSize, 0, Nothing)
                    ' The designation is framed as a rounded box of two lines at +/-0.6 font sizes
                    ' with half-ellipse ends. The ends sit 0.3 font sizes per extra character from
                    ' X0; e.g. 3 characters at size 10 put them at X0 +/- 6.
                    If .DrawingFlags.NozzleDesignations Then
                        Utils.WriteTextAlign(6, 8, X0, Y0 - 0.6 * FontSize, X0, Y0 - 0.6 * FontSize, JointIdentification)
                        Apy0 = CType(X0 - 0.3 * FontSize * (Len(JointIdentification) - 1), Single)
                        Apx0 = Y0 - 0.6 * FontSize
                        XSpacerWidth = CType(X0 + 0.3 * FontSize * (Len(JointIdentification) - 1), Single)
                        YSpacerWidth = CType(Y0 - 0.6 * FontSize, Single)
                        Utils.DrawLine(Apy0, Apx0, XSpacerWidth, YSpacerWidth)
                        YSpacerWidth = CType(X0 - 0.3 * FontSize * (Len(JointIdentification) - 1), Single)
                        XSpacerWidth = CType(Y0 + 0.6 * FontSize, Single)
                        Apx0 = CType(X0 + 0.3 * FontSize * (Len(JointIdentification) - 1), Single)
                        Apy0 = CType(Y0 + 0.6 * FontSize, Single)
                        Utils.DrawLine(YSpacerWidth, XSpacerWidth, Apx0, Apy0)
                        Utils.DrawEllipse(CType(0, Short), CType(0.6 * FontSize, Single), CType(0.6 * FontSize, Single), CType(90.0#, Single), CType(270.0#, Single), CType(X0 - 0.3 * FontSize * (Len(JointIdentification) - 1), Single), Y0)
                        Utils.DrawEllipse(CType(0, Short), CType(0.6 * FontSize, Single), CType(0.6 * FontSize, Single), CType(-90, Single), CType(90.0#, Single), CType(X0 + 0.3 * FontSize * (Len(JointIdentification) - 1), Single), Y0)
                    Else

                        ' On screen the flow arrow is filled with a brush made from a fixed colour
                        ' value, and this brush is deleted afterwards.
                        If Not Details.DXF Then
                            iSpacer = Details.Drawing.BrushCreate(CType(12632256, Integer))
                            .Drawing.ObjectSelect(iSpacer)
                        End If

                        ' The arrow runs from 0.6 to -1.8 font sizes about Y0 when Y0 is negative,
                        ' and the other way when it is not, so it points away from the origin.
                        If Y0 < 0 Then
                            If Noz.DrawDoubleFlowArrow Then
                                TLDrawRoutines.DrawFlowDirectionArrow(CType(1.0#, Single), CType(0.0#, Single), X0, CType(Y0 + 0.6 * FontSize, Single), CType(Y0 - 3 * 0.6 * FontSize, Single), Noz.NozzleFunction, True)
                            Else
                                TLDrawRoutines.DrawFlowDirectionArrow(CType(1.0#, Single), CType(0.0#, Single), X0, CType(Y0 + 0.6 * FontSize, Single), CType(Y0 - 3 * 0.6 * FontSize, Single), Noz.NozzleFunction, False)
                            End If
                        Else
                            If Noz.DrawDoubleFlowArrow Then
                                TLDrawRoutines.DrawFlowDirectionArrow(CType(1.0#, Single), CType(0.0#, Single), X0, CType(Y0 - 0.6 * FontSize, Single), CType(Y0 + 3 * 0.6 * FontSize, Single), Noz.NozzleFunction, True)

                            Else
                                TLDrawRoutines.DrawFlowDirectionArrow(CType(1.0#, Single), CType(0.0#, Single), X0, CType(Y0 - 0.6 * FontSize, Single), CType(Y0 + 3 * 0.6 * FontSize, Single), Noz.NozzleFunction, False)

                            End If

                        End If
                        ' WhiteBrush is selected before iSpacer is deleted, so the deleted brush
                        ' is no longer the selected object.
                        If Not Details.DXF Then
                            Details.Drawing.ObjectSelect(Details.Pens.WhiteBrush)
                            Details.Drawing.ObjectDelete(iSpacer)
                        End If
                    End If
                    ' Screen output frees the font and restores the bold pen; DXF output returns
                    ' to the physical-unit layer for later drawing.
                    If Not .DXF Then
                        .Drawing.ObjectDelete(iFont)
                        .Drawing.ObjectSelect(.Pens.BoldPen)
                    Else
                        .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
                    End If
                    If Not .DXF Then .Drawing.ObjectSelect(.Pens.BoldPen)
                End If
                ' The envelope is the box spanned by point 0 (right base) and point 16 (left neck
                ' top), with top and bottom, left and right ordered whatever the rotation.
                Env = New SPEnvelope
                If Y(16) < Y(0) Then
                    Env.Top = Y(0)
                    Env.Bottom = Y(16)
                Else
                    Env.Top = Y(16)
                    Env.Bottom = Y(0)
                End If

                If X(0) < X(16) Then
                    Env.Left = X(0)
                    Env.Right = X(16)
                Else
                    Env.Left = X(16)
                    Env.Right = X(0)
                End If
                ' Str pads non-negative numbers with a leading space, so iIndex 3 gives "Nozzle:
                ' 2".
                Env.NozzleIdentification = "Nozzle:" & Str(iIndex - 1)
                Env.NozzleNumber = iIndex
                Env.Key = skey

                ' An empty skey skips registration, and a key already in colEnv makes
                ' Dictionary.Add throw.
                If skey <> "" Then colEnv.Add(skey, Env)

                Env = Nothing
            End If
        End With

    End Sub
    ''' <summary>
    ''' Draws the front stationary head for Exchanger.FrontType, starting at Xbeg with Y3 reset to 0
    ''' and passed ByRef to the head routine.
    ''' </summary>
    Public Sub DrawFront(ByRef Xbeg As Single, ByRef m_DataSource As SPDataset, ByRef NozzleHeight As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef Gap As Short,
                ByRef TubeStart As Single, ByRef GapSpace As Short, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iEnvCount As Short, ByRef InletChannelOverallLength As Single, ByRef DrawAssemblyOnly As Boolean)

        'Subroutine call tree:
        '
        'Subroutines called:
        '   DrawSubroutines.Front
        '       DrawSubroutines.StationaryHead ( B, A, C, N, D, V )
        '           DrawSubroutines.StationaryHeadNozzles
        '           DrawSubroutines.StationaryExtFloatSS
        '           DrawSubroutines.StationaryChannelSS
        '           DrawSubroutines.StationaryFrontHeadSS
        '           DrawSubroutines.StationaryFrontHeadCover
        '               DrawSubroutines.StationaryChannelSS
        '                   DrawSubroutines.StationaryFrontHeadCover
        '                       DrawSubroutines.StationaryChannelSS
        '                   DrawSubroutines.BoltCoverFrontC
        '               DrawSubroutines.BoltCoverFrontC
        '           DrawSubroutines.StationaryFrontTubesheet
        '               DrawFirstPass
        '                   DrawTubeSheetLayout
        '                   DrawNotesOfTubes
        '                       DrawShiftRotatePlate
        '                           StationaryFrontHeadSS
        '                           StationaryChannelSS
        '                       DrawTubeSheetLayoutPass
        '                           DrawTubeRows
        '                           DrawImpingementPlate
        '                               DrawBaffle
        '                           DrawWEBPlateCover
        '                           DrawSealStrip
        '                               DrawSGList
        '                                   DrawTubeSymbol
        '                                   DrawSealStrip
        '                               DrawTube
        '           DrawChannelGasketFront
        '               DrawFitting
        '               DrawC
        '           StationaryBackCover
        '               StationaryBackEndChannel
        '                   StationaryBackCoverChannel
        '               BoltCoverBackC
        '           Saddles
        '           Lifting
        'Summary: The subroutine Front takes control of drawing the N-type stationary head, T.S., and channel gasket for the front. Through calling the subroutine StationaryHeadNozzles in this subroutine a section is put in to nozzles.
        '
        'Detailed Description: The description of the subroutine call tree for the Front view is written very similar to that of the back view, the description for the back view is complete.
        Dim Y3 As Single


        With m_DataSource
            Y3 = 0

            ' The "B" routine receives Gap, NozzleHeight, colEnv and iEnvCount itself, and
            ' DrawStationaryHeadNozzles is not called after it.
            If .Exchanger.FrontType = "B" Then
                Call DrawSubroutines.DrawBTypeStationaryHead(Xbeg, m_DataSource, Y3, Dim1, Dim2, GapSpace, Gap, InletChannelOverallLength, TubeStart, NozzleHeight, colEnv, iEnvCount, DrawAssemblyOnly)
            Else
                If .Exchanger.FrontType = "A" Then
                    Call DrawSubroutines.DrawATypeStationaryHead(Xbeg, m_DataSource, Y3, Dim1, Dim2, GapSpace, InletChannelOverallLength, TubeStart, DrawAssemblyOnly)
                ElseIf .Exchanger.FrontType = "C" Then
                    Call DrawSubroutines.DrawCTypeStationaryHead(Xbeg, m_DataSource, Y3, Dim1, Dim2, GapSpace, InletChannelOverallLength, TubeStart, DrawAssemblyOnly)
                ElseIf .Exchanger.FrontType = "N" Then
                    Call DrawSubroutines.DrawNTypeStationaryHead(Xbeg, m_DataSource, Y3, Dim1, Dim2, GapSpace, InletChannelOverallLength, TubeStart, DrawAssemblyOnly)
                ElseIf .Exchanger.FrontType = "D" Then
                    Call DrawSubroutines.DrawDTypeStationaryHead(Xbeg, m_DataSource, Y3, Dim1, Dim2, GapSpace, InletChannelOverallLength, TubeStart, DrawAssemblyOnly)
                ElseIf .Exchanger.FrontType = "V" Then
                    Call DrawSubroutines.DrawVTypeStationaryHead(Xbeg, m_DataSource, Y3, Dim1, Dim2, GapSpace, InletChannelOverallLength, TubeStart, DrawAssemblyOnly)
                End If
                ' Runs for every type other than "B", including any unlisted type, where no head
                ' is drawn but the nozzles still are.
                DrawStationaryHeadNozzles(m_DataSource, Y3, Dim1, Dim2, Gap, NozzleHeight, colEnv, iEnvCount, DrawAssemblyOnly)
            End If

        End With

    End Sub

End Module
