' Draws the side elevation of a shell-and-tube exchanger along the tube axis, working left to
' right with the inlet tubesheet face at axial position 0 and the tube stub reaching back to
' -InletOutstand. DrawElevation first lays down the longitudinal sealing strip and the inlet
' tubesheet. It then places inlet supports, baffles with any intermediate supports, and outlet
' supports, each step moving the axial cursor YieldY and drawing the tube run since the previous
' plate through DrawTubeAndTierod. It finishes with the rear end (outlet tubesheet, U-bend or
' straight stub), overall dimensions, an optional break symbol and the impingement plate. The
' shared Key counter and Item table are rebuilt here, one label per tagged plate.
Imports ATV = ATVTubeLayoutDataEditor
Imports emCE = ATVDrawUtils.mEnums.eComboRear
Imports emBU = ATVDrawUtils.mEnums.eUTubeTypeRear
Imports ATVDrawUtils
Imports ActiveDraw = ATVDrawUtils.mActiveDraw
Imports ATVTubeLayoutDataEditor.mCommon
Imports ATVInterfaces
Imports BelneLia.EDR.Drawing

Partial Module BLDrawRoutines
    Private Sub DrawElevation(ByRef Num As Short, _
                               ByRef Exch As SPExchanger, _
                               ByRef ShellDiameter As Single, _
                               ByRef TubeLength As Single, _
                               ByRef BaffleType As Short, _
                               ByRef BaffleCut As Single, _
                               ByRef DoubleSegmentalBaffleCut As Single, _
                               ByRef BaffleToShellClearance As Single, _
                               ByRef BafflePitch As Single, _
                               ByRef Orientation As mEnums.eBaffleOrienatation, _
                               ByRef NumberOfBaffles As Short, _
                               ByRef BaffleThickness As Single, _
                               ByRef BaffleDiameter As Single, _
                               ByRef InletPitch As Single, _
                               ByRef OutletPitch As Single, _
                               ByRef InletTubeSheetThickness As Single, _
                               ByRef OutletTubeSheetThickness As Single, _
                               ByRef TubeSheetDiameterIn As Single, _
                               ByRef TubeSheetDiameterOut As Single, _
                               ByRef LongBaffleThickness As Single, _
                               ByRef NumOfInterSupportsInlet As Short, _
                               ByRef NumOfInterSupportsOutlet As Short, _
                               ByRef NumOfInterSupports As Short, _
                               ByRef TopTie As Single, _
                               ByRef BottomTie As Single, _
                               ByRef TubePos() As Single, _
                               ByRef TubeD As Single, _
                               ByRef TieRodD As Single, _
                               ByRef InletLeft As Boolean, _
                               ByRef iCounterCurrent As Short, _
                               ByRef InletOutstand As Single, _
                               ByRef OutletOutstand As Single, _
                               ByRef InletEndSpace As Single, _
                               ByRef OutletEndSpace As Single, _
                               ByRef iSupportPlate As Short, _
                               ByRef SupportPlateDistance As Single, _
                               ByRef iDrawUbend As Boolean, _
                               ByRef OuterTubeLimit As Single, _
                               ByRef TLcolShellNozzles As System.Collections.Generic.List(Of SPNozzle), _
                               ByRef colShellNozzles As System.Collections.Generic.List(Of SPNozzle), _
                      ByRef FontSize As Single, ByRef ExchTubes As SPTubes, ByRef InletAtTop As Boolean)


        Dim CenterLineX As Single
        Dim n As Short
        Dim YieldY As Single
        Dim counter As Short
        Dim InnerTubeLimit As Single
        Dim OutletTubeLimit As Single
        Dim StartX As Single
        Dim StartY As Single
        Dim YPitch As Single
        Dim ICAList(2) As Single
        Dim IDAList(2) As Single
        Dim PipeLength As Single
        Dim BaffleOpening As Single
        Dim BaffleOpeningStart As Single
        Dim BaffleOpeningEnd As Single
        Dim BoundaryY As Single
        Dim PipeX1(3) As Single
        Dim PipeY1(3) As Single
        Dim PositionX As Single
        Dim PositionY As Single
        Dim HeadSpace As Single
        Dim RevFlow As Boolean
        Dim n2 As Short
        Dim counter2 As Short
        Dim NumSupportsInlet As Short
        Dim NumSupportsOutlet As Short
        Dim BaffleWidth As Single
        Dim dBaffleOpeningLast As Single
        Dim TubeSheetDia As Single
        Dim MaxTubeSheetDia As Single
        Dim ylayer As Short
        Dim dCLC As Single
        Dim ShellNoz As SPNozzle
        Dim TLShellNoz As SPNozzle
        Dim Drg As SPDrawingDetails
        Dim dInsideBaffle As Single
        Dim dLeftBaffle As Single

        Drg = DrawSubroutines.Details

        RevFlow = True
        Key = 0

        ' A full drawing (Num equal to NumberOfBaffles) sets n to 0; otherwise n is -1 and the
        ' tube is shortened by the omitted pitches. For example, TubeLength 6000, 11 baffles, Num
        ' 7 and pitch 500 give PipeLength 4000 and dLeftBaffle 2000, which is later subtracted
        ' from impingement nozzle positions.
        If Num = NumberOfBaffles Then
            n = 0
            PipeLength = TubeLength
            dLeftBaffle = 0.0
        Else
            n = -1
            PipeLength = TubeLength - (NumberOfBaffles - Num) * BafflePitch
            dLeftBaffle = TubeLength - PipeLength
        End If
        ' The longitudinal strip boxes are centred on the baffle's mid-height and are
        ' LongBaffleThickness tall: (BaffleDiameter ± LongBaffleThickness)/2.
        Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfBaffle1)
        ' Draw Sealing Strips ******************
        ICAList(1) = 0.0
        ' Index 0 of both arrays is never set; entries 1 and 2 hold strip start and end positions
        ' and are passed to every DrawBaffle call. Shell types other than F, G and H keep them at
        ' zero.
        IDAList(1) = 0.0
        ICAList(2) = 0.0
        IDAList(2) = 0.0

        If Exch.ShellType = "F" Then ICAList(1) = InletTubeSheetThickness
        ' For F and G, the strip stops half a baffle thickness plus 3 past the point where the
        ' outlet end space begins (PipeLength less OutletEndSpace, OutletTubeSheetThickness and
        ' OutletOutstand). For F it starts at the tubesheet back face; for G it starts just before
        ' the first baffle position.
        If Exch.ShellType = "F" Then IDAList(1) = PipeLength - OutletEndSpace - OutletTubeSheetThickness - OutletOutstand + 0.5 * BaffleThickness + 3
        If Exch.ShellType = "G" Then ICAList(1) = InletEndSpace + InletTubeSheetThickness + InletOutstand - 0.5 * BaffleThickness - 3
        If Exch.ShellType = "G" Then IDAList(1) = PipeLength - OutletEndSpace - OutletTubeSheetThickness - OutletOutstand + 0.5 * BaffleThickness + 3

        If Exch.ShellType = "F" Or Exch.ShellType = "G" Then
            Drg.Drawing.DrawBox(ICAList(1), (BaffleDiameter - LongBaffleThickness) / 2, IDAList(1), (BaffleDiameter + LongBaffleThickness) / 2)
        End If
        If Exch.ShellType = "H" Then
            ICAList(1) = InletEndSpace + InletTubeSheetThickness + InletOutstand - 0.5 * BaffleThickness - 3
            ' Type H gets two strip segments separated by a gap. Each segment spans
            ' (NumberOfBaffles\2 - 3) pitches plus the central entry/exit length, with small
            ' thickness allowances of 9 and 12. The second segment begins CentralLength minus
            ' BaffleThickness minus 9 after the first one ends.
            IDAList(1) = ICAList(1) + ((NumberOfBaffles \ 2 - 3) * BafflePitch + ExchTubes.CentralEntryExitLength + BaffleThickness + 9)
            ICAList(2) = IDAList(1) + (ExchTubes.CentralLength - BaffleThickness - 9)
            IDAList(2) = ICAList(2) + ((NumberOfBaffles \ 2 - 3) * BafflePitch + ExchTubes.CentralEntryExitLength + BaffleThickness + 12)
            Drg.Drawing.DrawBox(ICAList(1), (BaffleDiameter - LongBaffleThickness) / 2, IDAList(1), (BaffleDiameter + LongBaffleThickness) / 2)
            Drg.Drawing.DrawBox(ICAList(2), (BaffleDiameter - LongBaffleThickness) / 2, IDAList(2), (BaffleDiameter + LongBaffleThickness) / 2)
        End If

        ' From here on, YieldY and StartY are axial positions, and BoundaryY is the plate
        ' thickness used to offset tube runs by half a plate on each side.
        YPitch = BafflePitch
        InnerTubeLimit = InletEndSpace
        OutletTubeLimit = OutletEndSpace
        TubeSheetDia = ShellDiameter
        BaffleOpeningEnd = InletTubeSheetThickness
        BoundaryY = BaffleThickness

        BaffleWidth = BaffleDiameter

        If Orientation = mEnums.eBaffleOrienatation.bParallel Then
            BaffleOpening = BaffleWidth
        Else
            ' For a segmental cut, the solid part of the baffle is its width less the cut height
            ' plus half the clearance. For example, width 990, cut 25%, shell 1000 and clearance
            ' 10 give 990 - 250 + 5 = 745.
            BaffleOpening = BaffleWidth - (BaffleCut * TubeSheetDia) / 100 + BaffleToShellClearance / 2
        End If

        NumSupportsInlet = NumOfInterSupportsInlet
        NumSupportsOutlet = NumOfInterSupportsOutlet

        dBaffleOpeningLast = BaffleDiameter

        MaxTubeSheetDia = TubeSheetDiameterIn
        If TubeSheetDiameterOut > TubeSheetDiameterIn Then
            MaxTubeSheetDia = TubeSheetDiameterOut
        End If

        ' BaffleOpeningStart is the vertical offset of the tubesheet's lower edge relative to the
        ' baffle, which is negative when the sheet is wider. For example, baffle 990 with a 1100
        ' sheet gives -55. A sheet narrower than the shell, or a zero sheet diameter, falls back
        ' to the shell diameter.
        If MaxTubeSheetDia > 0.0001 Then
            BaffleOpeningStart = (BaffleWidth - MaxTubeSheetDia) / 2
            If MaxTubeSheetDia < ShellDiameter Then
                BaffleOpeningStart = (BaffleWidth - ShellDiameter) / 2
            End If
        Else
            BaffleOpeningStart = (BaffleWidth - ShellDiameter) / 2
        End If

        ' These two values are vertical levels above the drawing for extension lines and dimension
        ' text, pushed up by any tubesheet overhang. For example, 990 width and overhang 55 give
        ' 1292.5 and 1243.
        CenterLineX = 1.25 * BaffleWidth + System.Math.Abs(BaffleOpeningStart)
        dCLC = 1.2 * BaffleWidth + System.Math.Abs(BaffleOpeningStart)

        Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfPhysicalUnit)
        ''*** Tubesheet
        Drg.Drawing.DrawBox(0.0, 1 * BaffleOpeningStart, 1 * BaffleOpeningEnd, BaffleOpeningStart + TubeSheetDiameterIn)

        ' Draw Dimensions
        Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)

        ' Extension lines mark the tube stub end and the tubesheet back face, and the horizontal
        ' dimension spans both the tubesheet thickness and the stub.
        If Drg.DrawingFlags.DrawDimensions Then
            Utils.DrawLine(-InletOutstand, 1.02 * TubeSheetDiameterIn + BaffleOpeningStart, -InletOutstand, CenterLineX)
            Utils.DrawLine(1 * BaffleOpeningEnd, 1.02 * TubeSheetDiameterIn + BaffleOpeningStart, 1 * BaffleOpeningEnd, CenterLineX)
            Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)

            DrawHorizontal(-InletOutstand, -InletOutstand - XSize / 50, CenterLineX, InletTubeSheetThickness + InletOutstand, 8)
        End If

        DrawHorizontalArrow(-XSize / 50, -XSize / 25, CenterLineX + 0.3 * BaffleWidth, "A", "", 8)
        Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfTubes)

        ' The two stub edges and the end cap of the topmost tube (TubePos(1)) project
        ' InletOutstand to the left of the tubesheet face.
        Utils.DrawLine(0, TubePos(1) + 0.5 * TubeD, -InletOutstand, TubePos(1) + 0.5 * TubeD)
        Utils.DrawLine(0, TubePos(1) - 0.5 * TubeD, -InletOutstand, TubePos(1) - 0.5 * TubeD)


        Utils.DrawLine(-InletOutstand, TubePos(1) + 0.5 * TubeD, -InletOutstand, TubePos(1) - 0.5 * TubeD)


        HeadSpace = 0
        ' A non-zero Short counts as True. The inlet end space is split into NumSupportsInlet + 1
        ' equal gaps, so 600 with 2 supports puts supports at +200 and +400, and the final +=
        ' after the loop lands the first baffle at +600.
        If NumSupportsInlet Then
            dInsideBaffle = InnerTubeLimit / (NumSupportsInlet + 1)
            YieldY = BaffleOpeningEnd
            StartY = YieldY

            For counter = 1 To NumSupportsInlet
                YieldY += dInsideBaffle
                DrawBaffle(Exch, YieldY, BoundaryY, 0, BaffleWidth, ICAList, IDAList, LongBaffleThickness, Drg(STDrawings.eDXFLayer.dxfSupportPlate))

                ' Each tube run spans from the previous plate to half a plate before this support.
                ' StartY then jumps past the plate thickness so the next run starts beyond it.
                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, -1, TopTie, BottomTie, TubePos, _
                                TubeD, TieRodD, HeadSpace, BoundaryY, dBaffleOpeningLast, RevFlow, iDrawUbend)

                StartY = YieldY + BoundaryY

                ' Only the first inlet support receives a balloon label; Item code 0 marks a
                ' support plate.
                If counter = 1 Then
                    Key += 1

                    Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)

                    DrawVerticalArrow(YieldY, -XSize / 50, -XSize / 20, Key.ToString("00"), FontSize)

                    Item(Key) = 0
                End If
            Next counter

            YieldY += dInsideBaffle

        Else
            ' Without inlet supports, the first baffle's centre is placed InletEndSpace past the
            ' tubesheet plus half a plate thickness.
            StartY = BaffleOpeningEnd
            YieldY = BaffleOpeningEnd + InnerTubeLimit + BoundaryY / 2
        End If

        ' This draws the last inlet run, from the tubesheet or last inlet support up to the first
        ' baffle.
        DrawTubeAndTierod(StartY, YieldY - BoundaryY / 2, -1, TopTie, BottomTie, TubePos, TubeD, _
                        TieRodD, HeadSpace, BoundaryY, dBaffleOpeningLast, RevFlow, iDrawUbend)
        'Inlet at the top
        Dim counterImpingementInletNozzle As Integer
        If (InletAtTop And (BaffleType = 1)) Then
            counterImpingementInletNozzle = 1
        Else
            counterImpingementInletNozzle = 0
        End If
        counterImpingementInletNozzle = 0

        ' Any inlet shell nozzle in the top half (angle below 90 or above 270) combined with
        ' BaffleType 1 switches to 1 the counter parity that gets the cut baffle drawn with
        ' headspace. This flips which alternate baffles are cut on top.
        For Each ShellNoz In colShellNozzles
            If ShellNoz.NozzleFunction = "Inlet" Then
                If (ShellNoz.Angle < 90 Or ShellNoz.Angle > 270) And ((BaffleType = 1)) Then
                    counterImpingementInletNozzle = 1
                End If
            End If
        Next

        ' Draw Baffles
        For counter = 1 To Num
            ' Not n is True only when n is 0, so this branch applies to full drawings only. For an
            ' odd count in I, J or G shells, the middle baffle becomes a full-width support plate;
            ' for example, Num 7 gives counter 4.
            If (Not n And (counter = (1 + (Num \ 2))) And (Num Mod 2 = 1) And (Exch.ShellType = "I" Or Exch.ShellType = "J" Or Exch.ShellType = "G")) Then
                HeadSpace = 0.0
                dBaffleOpeningLast = BaffleWidth
                ylayer = Drg(STDrawings.eDXFLayer.dxfSupportPlate)
            ElseIf (n = 0 And Exch.ShellType = "H" And (counter - 1 = (Num \ 4) Or counter - 2 = (3 * (Num \ 4)))) Then
                HeadSpace = 0.0
                dBaffleOpeningLast = BaffleWidth
                ylayer = Drg(STDrawings.eDXFLayer.dxfSupportPlate)
            ElseIf Orientation = mEnums.eBaffleOrienatation.bPerpendicular And (counter Mod 2 = counterImpingementInletNozzle) Then
                HeadSpace = BaffleCut * TubeSheetDia / 100 - BaffleToShellClearance / 2
                dBaffleOpeningLast = BaffleOpening
                If BaffleType = 2 Then
                    dBaffleOpeningLast = BaffleOpening - HeadSpace
                End If
                ylayer = Drg(STDrawings.eDXFLayer.dxfBaffle2)
            ElseIf (BaffleType = 1 Or Orientation = mEnums.eBaffleOrienatation.bParallel) Then
                HeadSpace = 0.0
                dBaffleOpeningLast = BaffleOpening
                If Orientation = mEnums.eBaffleOrienatation.bParallel And (counter Mod 2 = counterImpingementInletNozzle) Then
                    ylayer = Drg(STDrawings.eDXFLayer.dxfBaffle2)
                Else
                    ylayer = Drg(STDrawings.eDXFLayer.dxfBaffle1)
                End If
            Else
                ' This is the double-segmental case. For example, width 1000, shell 1000 and cut
                ' 20 give a 300 opening and headspace 700, and that piece is drawn here. The
                ' shared call below then draws the same position again with headspace 0, and
                ' RevFlow False marks the following tube run.
                dBaffleOpeningLast = (BaffleWidth - 2 * (DoubleSegmentalBaffleCut * TubeSheetDia / 100)) / 2
                HeadSpace = BaffleWidth - dBaffleOpeningLast
                ylayer = Drg(STDrawings.eDXFLayer.dxfBaffle1)

                DrawBaffle(Exch, YieldY, BoundaryY, HeadSpace, dBaffleOpeningLast, _
                                    ICAList, IDAList, LongBaffleThickness, ylayer)

                HeadSpace = 0.0
                RevFlow = False
            End If
            DrawBaffle(Exch, YieldY, BoundaryY, HeadSpace, dBaffleOpeningLast, _
                                ICAList, IDAList, LongBaffleThickness, ylayer)

            ' The first baffle receives the next balloon label with Item code 1. Its distance from
            ' the tubesheet is dimensioned with the InletEndSpace value, and StartX keeps its
            ' position for the later pitch dimensions.
            If counter = 1 Then
                ' First Baffle
                Key += 1
                Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)

                DrawVerticalArrow(YieldY, -XSize / 50, -XSize / 20, Key.ToString("00"), FontSize)

                Item(Key) = 1
                If Drg.DrawingFlags.DrawDimensions Then
                    '*** Shell to Baffle Pitch
                    Utils.DrawLine(YieldY - BoundaryY / 2, 1.02 * BaffleWidth, YieldY - BoundaryY / 2, CenterLineX)
                End If

                DrawDimension(BaffleOpeningEnd, YieldY - BoundaryY / 2, dCLC, InletEndSpace, "", 0, 8, "", 0.0, XSize)

                StartX = YieldY
            End If
            If counter = 2 Then
                Key += 1
                Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)

                DrawVerticalArrow(YieldY, -XSize / 50, -XSize / 20, Key.ToString("00"), FontSize)

                Item(Key) = 2
            End If
            ' Intermediate supports split the clear space between two baffles. For example, pitch
            ' 500, plate 10 and one support give 245 gaps, with the support at +255 and the next
            ' baffle at +500, which keeps the pitch exact.
            If NumOfInterSupports And (counter <> Num) Then
                StartY = YieldY + BoundaryY
                YieldY = StartY
                dInsideBaffle = (YPitch - BoundaryY) / (NumOfInterSupports + 1)

                For counter2 = 1 To NumOfInterSupports
                    YieldY = StartY + dInsideBaffle

                    DrawBaffle(Exch, YieldY, BoundaryY, 0.0, BaffleWidth, ICAList, IDAList, LongBaffleThickness, Drg(STDrawings.eDXFLayer.dxfSupportPlate))

                    ' The first intermediate support is labelled only when no inlet support has
                    ' already taken a support label.
                    If (NumSupportsInlet = 0) And (counter = 1) And (counter2 = 1) Then
                        Key += 1

                        Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)
                        DrawVerticalArrow(YieldY, -XSize / 50, -XSize / 20, Key.ToString("00"), FontSize)
                        Item(Key) = 0

                    End If

                    DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, -1, TopTie, BottomTie, TubePos, _
                                        TubeD, TieRodD, HeadSpace, BoundaryY, dBaffleOpeningLast, RevFlow, iDrawUbend)
                    ' Resetting RevFlow here limits the double-segmental False flag to the first
                    ' run after that baffle.
                    RevFlow = True
                    StartY = YieldY + BoundaryY
                Next counter2
                YieldY += dInsideBaffle
            Else
                If counter <> Num Then
                    StartY = YieldY + BoundaryY

                    ' At the centre of an H shell, the cursor advances by CentralLength in two
                    ' halves, with a full support plate placed between them. BaffleType 1 then
                    ' swaps the parity so the cut sequence mirrors on the far side.
                    If Exch.ShellType = "H" And counter = (Num \ 2) Then
                        YieldY += 0.5 * ExchTubes.CentralLength
                        DrawBaffle(Exch, YieldY, BoundaryY, 0.0, BaffleWidth, ICAList, IDAList, LongBaffleThickness, Drg(STDrawings.eDXFLayer.dxfSupportPlate))

                        YieldY += 0.5 * ExchTubes.CentralLength

                        If BaffleType = 1 Then
                            If counterImpingementInletNozzle = 0 Then
                                counterImpingementInletNozzle = 1
                            Else
                                counterImpingementInletNozzle = 0
                            End If
                        End If
                    ElseIf Exch.ShellType = "H" And (((counter = (Num \ 4)) Or (counter - 1 = (Num \ 4))) Or (((counter - 1) = 3 * (Num \ 4)) Or ((counter - 2) = 3 * (Num \ 4)))) Then
                        YieldY += 0.5 * ExchTubes.CentralEntryExitLength
                    ElseIf (Exch.ShellType = "I" Or Exch.ShellType = "J" Or Exch.ShellType = "G") And ((counter = (Num \ 2)) Or (counter - 1 = (Num \ 2))) Then
                        YieldY += 0.5 * ExchTubes.CentralEntryExitLength
                    Else
                        YieldY += YPitch
                    End If
                End If
            End If

            ' Tie-rod nuts go on the last baffle only when no outlet supports follow and the rear
            ' type is not one of U, P, S, T, W or V. A nut is drawn only where its rod passes
            ' through the baffle's solid span, from HeadSpace to HeadSpace + BaffleOpening.
            If counter = Num Then
                ' Last Baffle
                If ((NumSupportsOutlet = 0) And (Exch.RearType <> "U") And (Exch.RearType <> "P") And (Exch.RearType <> "S") And (Exch.RearType <> "T") And (Exch.RearType <> "W") And (Exch.RearType <> "V")) Then
                    '*** Draw Tie-Rod Nuts

                    If BaffleType = 2 And Orientation = mEnums.eBaffleOrienatation.bPerpendicular Then BaffleOpening = BaffleWidth
                    If TopTie > HeadSpace And TopTie < (HeadSpace + BaffleOpening) Then
                        DrawNut(1 * (YieldY + BoundaryY / 2), 1 * (YieldY + BoundaryY / 2 + 3), 1 * TopTie)
                    End If
                    If BottomTie > HeadSpace And BottomTie < (HeadSpace + BaffleOpening) Then
                        DrawNut(1 * (YieldY + BoundaryY / 2), 1 * (YieldY + BoundaryY / 2 + 3), 1 * BottomTie)
                    End If
                End If
                Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)
                If Drg.DrawingFlags.DrawDimensions Then
                    '*** Shell to Baffle Pitch

                    Utils.DrawLine(YieldY - BoundaryY / 2, 1.02 * BaffleWidth, YieldY - BoundaryY / 2, CenterLineX)
                    ' For I, J and G, baffles are dimensioned in three pieces: the pitches from
                    ' the first baffle to the centre, the central entry/exit gap, and from there
                    ' to the last baffle. For example, 9 baffles give (8\2 - 1) = 3 pitches on
                    ' each side.
                    If Exch.ShellType = "I" Or Exch.ShellType = "J" Or Exch.ShellType = "G" Then
                        PositionY = StartX + ((NumberOfBaffles - 1) \ 2 - 1) * YPitch - BoundaryY / 2
                        DrawDimension(StartX - BoundaryY / 2, PositionY - BoundaryY / 2, dCLC, ((NumberOfBaffles - 1) \ 2 - 1) * BafflePitch, "", n, 8, "", 0.0, XSize)

                        DrawDimension(PositionY - BoundaryY / 2, PositionY + ExchTubes.CentralEntryExitLength, dCLC, ExchTubes.CentralEntryExitLength, "", n, 8, "", 0.0, XSize)
                        Utils.DrawLine(PositionY - BoundaryY / 2, 1.02 * BaffleWidth, PositionY - BoundaryY / 2, CenterLineX)
                        Utils.DrawLine(ExchTubes.CentralEntryExitLength + PositionY - BoundaryY / 2, 1.02 * BaffleWidth, ExchTubes.CentralEntryExitLength + PositionY - BoundaryY / 2, CenterLineX)

                        PositionY += ExchTubes.CentralEntryExitLength

                        '*** Dimension Nozzle To NSL
                        DrawDimension(YieldY - BoundaryY / 2, PositionY - BoundaryY / 2, dCLC, ((NumberOfBaffles - 1) \ 2 - 1) * BafflePitch, "", n, 8, "", 0.0, XSize)
                    ElseIf Exch.ShellType = "H" Then
                        ' For H, the split point lies (NumberOfBaffles\2 - 3) pitches plus the
                        ' entry/exit length past the first baffle. The three dimensions then cover
                        ' the inlet side, the central length and the outlet side.
                        PositionY = StartX + (NumberOfBaffles \ 2 - 3) * YPitch + ExchTubes.CentralEntryExitLength - BoundaryY / 2

                        Utils.DrawLine(PositionY + BoundaryY, 1.02 * BaffleWidth, PositionY + BoundaryY, CenterLineX)
                        Utils.DrawLine(ExchTubes.CentralLength + PositionY, 1.02 * BaffleWidth, ExchTubes.CentralLength + PositionY, CenterLineX)
                        DrawDimension(StartX - BoundaryY / 2, PositionY + BoundaryY, dCLC, (NumberOfBaffles \ 2 - 3) * BafflePitch + ExchTubes.CentralEntryExitLength + BaffleThickness, "", n, 8, "", 0.0, XSize)
                        DrawDimension(PositionY + BoundaryY, PositionY + ExchTubes.CentralLength, dCLC, ExchTubes.CentralLength - BaffleThickness, "", n, 8, "", 0.0, XSize)
                        DrawDimension(PositionY + ExchTubes.CentralLength, YieldY + BoundaryY / 2, dCLC, (NumberOfBaffles \ 2 - 3) * BafflePitch + ExchTubes.CentralEntryExitLength + BaffleThickness, "", n, 8, "", 0.0, XSize)
                    Else
                        ' Other shells get one pitch dimension whose text also carries the baffle
                        ' count and the total span. For example, 9 baffles at 500 read as 9 off
                        ' with a span of 4000.
                        DrawDimension(YieldY - BoundaryY / 2, StartX - BoundaryY / 2, dCLC, BafflePitch, " Pitch = ", n, 8, NumberOfBaffles & " off Baffles on a ", (NumberOfBaffles - 1) * BafflePitch, XSize)
                    End If
                End If
                ' PositionY keeps the midpoint between the first and last baffles for the break
                ' symbol drawn after the vessel length.
                PositionY = YieldY + (StartX - YieldY) / 2
                ' A short block XSize/50 wide and one tie-rod diameter tall is placed on the
                ' bottom tie rod, half a pitch before the last baffle. Outside DXF output, the
                ' block is first painted with the white pen, then shrunk by 2 top and bottom and
                ' filled with the black brush.
                dInsideBaffle = YieldY - 0.5 * YPitch
                PipeX1(0) = dInsideBaffle - XSize / 100
                PipeY1(0) = BottomTie - 0.5 * TieRodD
                PipeX1(1) = PipeX1(0) + XSize / 50
                PipeY1(1) = PipeY1(0)
                PipeX1(2) = PipeX1(1)
                PipeY1(2) = BottomTie + 0.5 * TieRodD
                PipeX1(3) = PipeX1(0)
                PipeY1(3) = PipeY1(2)
                If Drg.DXF Then
                    Drg.Drawing.ObjectSelect(21)
                Else
                    Drg.Drawing.ObjectSelect(Drg.Pens.WhitePen)
                    Utils.DrawPolygon(4, PipeX1, PipeY1)
                    Drg.Drawing.ObjectSelect(Drg.Pens.NewPen)
                End If
                PipeY1(0) += 2
                PipeY1(1) = PipeY1(0)
                PipeY1(2) -= 2
                PipeY1(3) = PipeY1(2)
                If Drg.DXF Then
                    Drg.Drawing.ObjectSelect(20)
                    Utils.DrawPolygon(4, PipeX1, PipeY1)

                    Drg.Drawing.ObjectSelect(21)

                Else
                    Drg.Drawing.ObjectSelect(Drg.Pens.BlackBrush)
                    Utils.DrawPolygon(4, PipeX1, PipeY1)
                    Drg.Drawing.ObjectSelect(Drg.Pens.WhiteBrush)
                End If
            End If

            ' Draw Tubes
            DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, -1, _
                              1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, _
                              1 * BoundaryY, 1 * dBaffleOpeningLast, RevFlow, iDrawUbend)

            RevFlow = True
            StartY = YieldY
        Next counter


        ' Outlet supports split OutletEndSpace the same way as the inlet supports. The last
        ' support of the group carries both tie-rod nuts.
        If NumSupportsOutlet Then
            dInsideBaffle = OutletTubeLimit / (NumSupportsOutlet + 1)
            YieldY += BoundaryY

            StartY = YieldY

            For counter = 1 To NumSupportsOutlet
                YieldY += dInsideBaffle

                DrawBaffle(Exch, YieldY, BoundaryY, 0.0, BaffleWidth, ICAList, IDAList, LongBaffleThickness, Drg(STDrawings.eDXFLayer.dxfSupportPlate))

                ' An outlet support is labelled only if neither inlet nor intermediate supports
                ' have already produced a support label.
                If NumSupportsInlet = 0 And NumOfInterSupports = 0 And counter = 1 Then
                    Key += 1

                    Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)
                    DrawVerticalArrow(YieldY, -XSize / 50, -XSize / 20, Key.ToString("00"), FontSize)
                    Item(Key) = 0
                End If

                If counter = NumSupportsOutlet Then
                    DrawNut(1 * (YieldY + BoundaryY / 2), 1 * (YieldY + BoundaryY / 2 + 3), 1 * TopTie)

                    DrawNut(1 * (YieldY + BoundaryY / 2), 1 * (YieldY + BoundaryY / 2 + 3), 1 * BottomTie)
                End If

                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, -1, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, RevFlow, iDrawUbend)

                StartY = YieldY + BoundaryY
            Next counter
            YieldY += dInsideBaffle
        Else
            StartY = YieldY + BoundaryY

            ' Without outlet supports, this sets the end of the last tube run. With a support
            ' plate, the end sits SupportPlateDistance short of the tube end, adjusted by half a
            ' plate. Otherwise a U tube stops at the end of the straight length, and other rears
            ' stop at the inside face of the outlet tubesheet.
            If iSupportPlate Then
                If Exch.RearType = "U" Then
                    YieldY = PipeLength - InletOutstand - SupportPlateDistance - BoundaryY / 2
                Else
                    YieldY = PipeLength - InletOutstand - SupportPlateDistance + BoundaryY / 2
                End If
            Else
                If Exch.RearType = "U" Then
                    YieldY = PipeLength - InletOutstand
                Else
                    YieldY = PipeLength - InletOutstand - OutletOutstand - OutletTubeSheetThickness
                End If
            End If
        End If

        ' The final run is drawn according to rear type. Runs ending at a support plate pass -1 as
        ' the third argument, like every run before them, while runs ending at a tubesheet or
        ' U-bend pass 0.
        If Exch.RearType = "U" Then
            If iSupportPlate Then
                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, -1, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, False, iDrawUbend)
            Else

                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, 0, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, False, iDrawUbend)
            End If
        ElseIf Exch.RearType = "P" Or Exch.RearType = "S" Or Exch.RearType = "T" Or Exch.RearType = "W" Or Exch.RearType = "V" Then
            If iSupportPlate Then
                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, -1, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, RevFlow, iDrawUbend)
            Else
                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY, 0, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, RevFlow, iDrawUbend)
            End If
        Else
            ' For perpendicular double-segmental baffles, the final run uses the full baffle width
            ' instead of the last cut opening.
            If BaffleType = 2 And Orientation = mEnums.eBaffleOrienatation.bPerpendicular Then
                dBaffleOpeningLast = BaffleWidth

            End If
            If iSupportPlate Then
                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, -1, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, RevFlow, iDrawUbend)
            Else

                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY - BoundaryY / 2, 0, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, RevFlow, iDrawUbend)

            End If

        End If

        If Exch.RearType <> "U" Then
            ' Rear types other than L, M, N and V, and any rear with a support plate, get nuts
            ' plus a run extended to the outlet tubesheet. When a support plate is present, it is
            ' drawn and labelled with Item code 3, and the nuts sit on it; otherwise the nuts sit
            ' at the start of the final run.
            If ((Exch.RearType <> "L" And Exch.RearType <> "M" And Exch.RearType <> "N" And Exch.RearType <> "V") Or iSupportPlate) Then
                If iSupportPlate Then
                    HeadSpace = 0.0
                    DrawBaffle(Exch, YieldY, BoundaryY, HeadSpace, BaffleWidth, ICAList, _
                                            IDAList, LongBaffleThickness, Drg(STDrawings.eDXFLayer.dxfSupportPlate))

                    Key += 1
                    Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)
                    DrawVerticalArrow(YieldY, -XSize / 50, -XSize / 20, Key.ToString("00"), FontSize)
                    Item(Key) = 3

                    DrawDimension(StartY - BoundaryY, YieldY - BoundaryY / 2, dCLC, YieldY - StartY + BoundaryY / 2, "", 0, 8, "", 0.0, XSize)
                    If Drg.DrawingFlags.DrawDimensions Then
                        Utils.DrawLine(YieldY - BoundaryY / 2, 1.02 * BaffleWidth, YieldY - BoundaryY / 2, CenterLineX)
                    End If

                    DrawNut(1 * (YieldY + BoundaryY / 2), 1 * (YieldY + BoundaryY / 2 + 3), 1 * TopTie)
                    DrawNut(1 * (YieldY + BoundaryY / 2), 1 * (YieldY + BoundaryY / 2 + 3), 1 * BottomTie)
                Else
                    DrawNut(1 * (StartY - BoundaryY / 2), 1 * (StartY - BoundaryY / 2 + 3), 1 * TopTie)
                    DrawNut(1 * (StartY - BoundaryY / 2), 1 * (StartY - BoundaryY / 2 + 3), 1 * BottomTie)
                End If
                StartY = YieldY + BoundaryY
                ' This moves the cursor from the support plate to the outlet tubesheet face, using
                ' SupportPlateDistance less the tubesheet thickness and outstand.
                YieldY = YieldY - BoundaryY / 2 + (SupportPlateDistance - OutletTubeSheetThickness - OutletOutstand)
                DrawTubeAndTierod(StartY - BoundaryY / 2, YieldY, 0, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, RevFlow, iDrawUbend)
            Else
                ' L, M, N and V without a support plate only draw a half-plate stub, since the
                ' cursor already sits at the tubesheet face.
                DrawTubeAndTierod(YieldY - BoundaryY / 2, YieldY, 0, 1 * TopTie, 1 * BottomTie, TubePos, 1 * TubeD, 1 * TieRodD, 1 * HeadSpace, 1 * BoundaryY, 1 * dBaffleOpeningLast, False, iDrawUbend)
            End If

            BaffleOpeningEnd = OutletTubeSheetThickness
            ' The outlet tubesheet is centred on the baffle using half the width difference, then
            ' the top tube's stub projects OutletOutstand beyond its outer face.
            HeadSpace = (BaffleWidth - TubeSheetDiameterOut) / 2
            Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfPhysicalUnit)
            Drg.Drawing.DrawBox(1 * YieldY, 1 * HeadSpace, YieldY + BaffleOpeningEnd, 1 * HeadSpace + 1 * TubeSheetDiameterOut)

            Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)
            Utils.DrawLine(YieldY + BaffleOpeningEnd, 1 * TubePos(1) + 0.5 * TubeD, YieldY + BaffleOpeningEnd + OutletOutstand, 1 * TubePos(1) + 0.5 * TubeD)
            Utils.DrawLine(YieldY + BaffleOpeningEnd, 1 * TubePos(1) - 0.5 * TubeD, YieldY + BaffleOpeningEnd + OutletOutstand, 1 * TubePos(1) - 0.5 * TubeD)
            Utils.DrawLine(YieldY + BaffleOpeningEnd + OutletOutstand, 1 * TubePos(1) + 0.5 * TubeD, YieldY + BaffleOpeningEnd + OutletOutstand, 1 * TubePos(1) - 0.5 * TubeD)

        Else
            ' For U tubes, perpendicular baffles are treated as full width when the nuts on the
            ' final plate are checked.
            If Orientation = mEnums.eBaffleOrienatation.bPerpendicular Then
                BaffleOpening = BaffleWidth
            End If
            '*** Diameter Tie-Rod Nuts
            If TopTie > HeadSpace And TopTie < (HeadSpace + BaffleOpening) Then

                If iSupportPlate Then

                    DrawNut(1 * (YieldY + BoundaryY / 2), 1 * (YieldY + BoundaryY / 2 + 3), 1 * TopTie)

                Else
                    DrawNut(1 * (StartY - BoundaryY / 2), 1 * (StartY - BoundaryY / 2 + 3), 1 * TopTie)

                End If
            End If

            If BottomTie > HeadSpace And BottomTie < (HeadSpace + BaffleOpening) Then

                If iSupportPlate Then
                    DrawNut(1 * (YieldY + BoundaryY / 2), 1 * (YieldY + BoundaryY / 2 + 3), 1 * BottomTie)

                Else
                    DrawNut(1 * (StartY - BoundaryY / 2), 1 * (StartY - BoundaryY / 2 + 3), 1 * BottomTie)

                End If
            End If

            If iSupportPlate Then
                DrawBaffle(Exch, YieldY, BoundaryY, HeadSpace, BaffleWidth, ICAList, _
                                        IDAList, LongBaffleThickness, Drg(STDrawings.eDXFLayer.dxfSupportPlate))

                Key += 1
                Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)

                DrawVerticalArrow(YieldY, -XSize / 50, -XSize / 20, Key.ToString("00"), FontSize)

                Item(Key) = 3
                ' The cursor moves to the outer face of the support plate so the U-bend or stub
                ' starts there.
                YieldY = YieldY + BoundaryY * 0.5

            End If
            StartY = YieldY
            Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfTubes)
            ' The U-bend is drawn as two half-ellipses centred at mid-height, with radii half of
            ' OuterTubeLimit and that less one tube diameter. The arc from -90 to 90 opens to the
            ' right when InletLeft is set, and the arc from 90 to 270 opens to the left otherwise.
            If iDrawUbend Then
                If InletLeft Then
                    Drg.Drawing.DrawEllipse(0, 0.5 * OuterTubeLimit - TubeD, 0.5 * OuterTubeLimit - TubeD, -90, 90, StartY, 0.5 * BaffleWidth)
                    Drg.Drawing.DrawEllipse(0, 0.5 * OuterTubeLimit, 0.5 * OuterTubeLimit, -90, 90, StartY, 0.5 * BaffleWidth)

                Else
                    Drg.Drawing.DrawEllipse(0, 0.5 * OuterTubeLimit - TubeD, 0.5 * OuterTubeLimit - TubeD, 90, 270, StartY, 0.5 * BaffleWidth)
                    Drg.Drawing.DrawEllipse(0, 0.5 * OuterTubeLimit, 0.5 * OuterTubeLimit, 90, 270, StartY, 0.5 * BaffleWidth)

                End If
            Else
                ' Without a bend, the top tube is drawn as a straight stub half of OuterTubeLimit
                ' long with a closed end.
                YieldY = YieldY + 0.5 * OuterTubeLimit
                Utils.DrawLine(1 * StartY, 1 * TubePos(1) + 0.5 * TubeD, 1 * YieldY, 1 * TubePos(1) + 0.5 * TubeD)
                Utils.DrawLine(1 * StartY, 1 * TubePos(1) - 0.5 * TubeD, 1 * YieldY, 1 * TubePos(1) - 0.5 * TubeD)
                Utils.DrawLine(1 * YieldY, 1 * TubePos(1) + 0.5 * TubeD, 1 * YieldY, 1 * TubePos(1) - 0.5 * TubeD)
            End If
        End If


        '*** Draw vessel length
        Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfDimensions)
        ' The centre line runs across the whole drawing width at the baffle mid-height.
        LongDashLine(-0.1 * XSize, 1.1 * XSize, BaffleWidth / 2)

        ' The overall dimension covers PipeLength from the inlet stub end; U tubes label it as
        ' straight length.
        If Exch.RearType = "U" Then
            DrawDimension(-InletOutstand, PipeLength - InletOutstand, dCLC + 0.3 * BaffleWidth, TubeLength, " Straight Tube Length", n, 8, "", 0.0, XSize)
        Else
            DrawDimension(-InletOutstand, PipeLength - InletOutstand, dCLC + 0.3 * BaffleWidth, TubeLength, " Tube Length", n, 8, "", 0.0, XSize)
        End If

        If Drg.DrawingFlags.DrawDimensions Then
            Utils.DrawLine(-InletOutstand, 1 * TubePos(1), -InletOutstand, CenterLineX + 0.3 * BaffleWidth)
            Utils.DrawLine(PipeLength - InletOutstand, 1 * TubePos(1) - 0.5 * TubeD, PipeLength - InletOutstand, CenterLineX + 0.3 * BaffleWidth)

        End If

        ' Draw cut-out
        If n Then
            If InletLeft Then
                n2 = -1
            Else
                n2 = 1
            End If

            PipeX1(0) = PositionY + n2 * XSize / 30
            PipeY1(0) = -XSize / 50
            PipeX1(1) = PositionY + n2 * XSize / 50
            PipeY1(1) = -XSize / 50
            PipeX1(2) = PositionY - n2 * XSize / 30
            PipeY1(2) = BaffleWidth + XSize / 50
            PipeX1(3) = PositionY - n2 * XSize / 50
            PipeY1(3) = PipeY1(2)
            If Drg.DXF Then
                Drg.Drawing.ObjectSelect(21)
            Else
                Drg.Drawing.ObjectSelect(Drg.Pens.WhitePen)
                Utils.DrawPolygon(4, PipeX1, PipeY1)

                Drg.Drawing.ObjectSelect(Drg.Pens.NewPen)
            End If

            Utils.DrawLine(1 * PipeX1(2), 1 * PipeY1(2), 1 * PipeX1(1), 1 * PipeY1(1))
            Utils.DrawLine(1 * PipeX1(0), 1 * PipeY1(0), 1 * PipeX1(3), 1 * PipeY1(3))
        End If

        ' Draw Impingement Plate
        Drg.Drawing.DXFLayer = Drg(STDrawings.eDXFLayer.dxfPhysicalUnit)
        ' Only the first inlet nozzle with impingement in the layout list sets the plate's height.
        ' Top nozzles place the plate above mid-height, and others place it below by one plate
        ' thickness.
        For Each TLShellNoz In TLcolShellNozzles
            If TLShellNoz.NozzleFunction = "Inlet" And TLShellNoz.Impingement Then

                If TLShellNoz.Angle < 90 Or TLShellNoz.Angle > 270 Then
                    HeadSpace = TLShellNoz.ImpingementPlateYPosition + BaffleWidth / 2

                Else
                    HeadSpace = BaffleWidth / 2 + TLShellNoz.ImpingementPlateYPosition - TLShellNoz.ImpingementPlateThickness

                End If
                For Each ShellNoz In colShellNozzles
                    If ShellNoz.NozzleFunction = "Inlet" And ShellNoz.Impingement Then
                        ' In a shortened drawing, nozzles in the far half of the tube are shifted
                        ' left by the omitted length dLeftBaffle so they land on the drawn
                        ' geometry.
                        If (n And (ShellNoz.Location > 0.5 * TubeLength)) Then
                            PositionX = ShellNoz.Location - dLeftBaffle - TLShellNoz.ImpingementPlateDiameter / 2
                        Else
                            PositionX = ShellNoz.Location - TLShellNoz.ImpingementPlateDiameter / 2
                        End If
                        Drg.Drawing.DrawBox(PositionX, HeadSpace, PositionX + TLShellNoz.ImpingementPlateDiameter, HeadSpace + TLShellNoz.ImpingementPlateThickness)
                    End If
                Next
                Exit For
            End If
        Next

        ' This only releases the local reference to the shared drawing details.
        Drg = Nothing

    End Sub

End Module
