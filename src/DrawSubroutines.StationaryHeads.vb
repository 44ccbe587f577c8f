' Draws the front (stationary) head of an exchanger in one of three layouts, C, N or V, and then
' the nozzles on that head. Each head routine starts Xbeg at 0 and hands it by reference to each
' component's Draw or DrawFlange call in turn, reading it back afterwards as the position reached,
' so the order of the calls sets the axial layout. Positions along the way are stored in numbered
' slots of the shared Dim1 and Dim2 arrays, and XBarrel, InletChannelOverallLength and TubeStart
' are returned by reference. DrawStationaryHeadNozzles reads XBarrel and the Dim2 slots 33 and 35
' that the head routines fill, so it belongs after them.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing.Drawing2D
Imports System.Math


Partial Module DrawSubroutines


    ''' <summary>
    ''' Lays out a C-type head: cover plate and gap (skipped for assembly-only drawings), flange at
    ''' cover, channel cylinder, then the inlet tubesheet, which is also skipped for assembly-only
    ''' drawings.
    ''' </summary>
    Public Function DrawCTypeStationaryHead(ByRef Xbeg As Single, ByRef m_DataSource As SPDataset, ByRef XBarrel As Single, ByRef Dim1 As Single(), ByRef Dim2 As Single(), ByRef GapSpace As Short, ByRef InletChannelOverallLength As Single, ByRef TubeStart As Single, ByRef DrawAssemblyOnly As Boolean) As Integer

        With details.DrawingFlags

            With m_DataSource

                ' The parts are held through _ISPComponent so that each can be labelled and drawn
                ' through the same Identification and Draw members.
                Dim SCoverPlate As _ISPComponent = .InletCoverPlate
                Dim SChannelCy As _ISPComponent = .StationaryHeadCylinder
                Dim STubesheet As _ISPComponent = .InletTubeSheet
                Dim SFlange As SPFlange


                ' Dim1(22) stays 0 in assembly-only drawings, because it is only set again just
                ' before the tubesheet is drawn.
                Xbeg = 0
                Dim1(1) = 0
                Dim1(22) = 0

                If DrawAssemblyOnly = False Then
                    'Inlet channel cover plate
                    SCoverPlate.Identification = "Inlet channel cover plate"
                    SCoverPlate.Draw(Xbeg, 0)
                    ' The gap is added only when the cover plate was drawn, so in assembly-only
                    ' drawings the flange starts at 0.
                    Xbeg = Xbeg + GapSpace
                End If

                'Inlet flange
                If Not Details.DrawingFlags.Mechanical Then m_DataSource.colFlanges("INLET_AT_COVER").InsideDiameter = m_DataSource.StationaryHeadCylinder.Diameter + 2 * m_DataSource.StationaryHeadCylinder.Thickness

                ' In non-mechanical drawings the preceding line sets this flange's bore to the
                ' channel cylinder's outside diameter, for example 500 + 2 × 10 = 520.
                DrawFlange(m_DataSource.colFlanges("INLET_AT_COVER"), Xbeg, 0, True, "Inlet flange at cover", STDrawings.eSPProcessSide.pTubeSide)
                SFlange = .colFlanges("INLET_AT_COVER")
                ' Half the flange diameter is the radial extent of the head; it is copied into
                ' Dim1(38) and Dim1(37) at the end.
                Dim1(39) = 0.5 * SFlange.Diameter

                ' For assembly-only drawings these dimension chains start at the end of the
                ' flange, where the cylinder begins.
                If DrawAssemblyOnly Then
                    Dim1(33) = Xbeg
                    Dim1(34) = Xbeg
                    Dim2(34) = Xbeg
                End If
                ' XBarrel marks where the channel cylinder starts; DrawStationaryHeadNozzles
                ' shifts mechanical nozzle locations by this value.
                XBarrel = Xbeg

                'Inlet Channel cylinder
                SChannelCy.Identification = "Inlet Channel cylinder"
                SChannelCy.Draw(Xbeg, 0)

                If DrawAssemblyOnly Then Dim2(33) = Xbeg
                Dim2(31) = Xbeg
                ' This is an absolute position measured from 0, so it includes the cover plate,
                ' gap and flange when they are drawn before the cylinder.
                InletChannelOverallLength = Xbeg

                If Not DrawAssemblyOnly Then
                    Dim1(22) = Xbeg

                    If Details.DrawingFlags.DimensionToTubeSheet Then
                        Dim2(5) = Xbeg  'SPAN DIMENSION
                    End If
                    ' Tubes begin ahead of the tubesheet face by the inlet projection: with Xbeg
                    ' at 490 and a projection of 5, TubeStart is 485.
                    TubeStart = Xbeg - .ExchTubes.TubeProjectionInlet

                    'Inlet tubesheet
                    STubesheet.Identification = "Inlet tubesheet"
                    STubesheet.Draw(Xbeg, 0)

                    ' Dim2(31) is rewritten here, so it ends at the cylinder in assembly-only
                    ' drawings and at the tubesheet otherwise.
                    Dim2(31) = Xbeg
                    Dim2(35) = Xbeg
                    Dim2(39) = 0.5 * m_DataSource.InletTubeSheet.Diameter

                Else
                    Dim2(35) = Xbeg
                End If

                Dim1(38) = Dim1(39)
                Dim1(37) = Dim1(39)


            End With
        End With

    End Function

    ''' <summary>
    ''' Lays out an N-type head in the same sequence as the C type. It also sets the tubesheet
    ''' centreline slots Dim1(7) and Dim1(2), and in non-mechanical drawings it draws the tubesheet
    ''' at the cylinder's outside diameter.
    ''' </summary>
    Private Function DrawNTypeStationaryHead(ByRef Xbeg As Single, ByRef m_DataSource As SPDataset, ByRef XBarrel As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef GapSpace As Short, ByRef InletChannelOverallLength As Single, ByRef TubeStart As Single, ByRef DrawAssemblyOnly As Boolean) As Object

        ' Keeps the tubesheet's own diameter so it can be put back after the temporary resize
        ' below.
        Dim DiaHold As Single

        With details.DrawingFlags

            With m_DataSource

                Dim SCoverPlate As _ISPComponent = .InletCoverPlate
                Dim SChannelCy As _ISPComponent = .StationaryHeadCylinder
                Dim STubesheet As _ISPComponent = .InletTubeSheet
                Dim SFlange As SPFlange

                Xbeg = 0
                Dim1(1) = 0
                Dim1(22) = 0

                If DrawAssemblyOnly = False Then
                    'Inlet channel cover plate
                    SCoverPlate.Identification = "Inlet channel cover plate"
                    SCoverPlate.Draw(Xbeg, 0)
                    Xbeg = Xbeg + GapSpace
                End If

                'Inlet flange
                If Not Details.DrawingFlags.Mechanical Then m_DataSource.colFlanges("INLET_AT_COVER").InsideDiameter = m_DataSource.StationaryHeadCylinder.Diameter + 2 * m_DataSource.StationaryHeadCylinder.Thickness

                DrawFlange(m_DataSource.colFlanges("INLET_AT_COVER"), Xbeg, 0, True, "Inlet flange at cover", STDrawings.eSPProcessSide.pTubeSide)
                SFlange = m_DataSource.colFlanges("INLET_AT_COVER")
                Dim1(39) = 0.5 * SFlange.Diameter

                If DrawAssemblyOnly Then
                    Dim1(33) = Xbeg
                    Dim1(34) = Xbeg
                    Dim2(34) = Xbeg
                End If
                XBarrel = Xbeg

                'Inlet Channel cylinder
                SChannelCy.Identification = "Inlet Channel cylinder"
                SChannelCy.Draw(Xbeg, 0)

                If DrawAssemblyOnly Then Dim2(33) = Xbeg
                Dim2(31) = Xbeg
                InletChannelOverallLength = Xbeg

                If Not DrawAssemblyOnly Then

                    ' All three slots take the end of the channel cylinder, which is the tubesheet
                    ' face here.
                    If Details.DrawingFlags.DimensionToTubeSheet Then Dim1(7) = Xbeg    'CENTRELINE TUBESHEET
                    If Details.DrawingFlags.DimensionToTubeSheet Then Dim1(2) = Xbeg    'CENTRELINE TUBESHEET
                    If Details.DrawingFlags.DimensionToTubeSheet Then Dim2(5) = Xbeg  'SPAN DIMENSION

                    Dim1(22) = Xbeg
                    TubeStart = Xbeg - .ExchTubes.TubeProjectionInlet

                    If Details.DrawingFlags.Mechanical Then

                        'Inlet tubesheet
                        STubesheet.Identification = "Inlet tubesheet"
                        STubesheet.Draw(Xbeg, 0)

                    Else

                        DiaHold = .InletTubeSheet.Diameter
                        ' The diameter is changed on the dataset object itself, so the tubesheet
                        ' is drawn flush with the cylinder's outside diameter.
                        m_DataSource.InletTubeSheet.Diameter = m_DataSource.StationaryHeadCylinder.Diameter + 2 * m_DataSource.StationaryHeadCylinder.Thickness

                        STubesheet.Identification = "Inlet tubesheet"
                        STubesheet.Draw(Xbeg, 0)

                        ' Restoring the diameter matters because later drawing steps read the same
                        ' object and would otherwise use the enlarged value.
                        m_DataSource.InletTubeSheet.Diameter = DiaHold

                    End If

                Else
                    Dim2(35) = Xbeg
                End If

            End With
        End With

    End Function

    ''' <summary>
    ''' Lays out a V-type head. In mechanical drawings it draws the nozzle flange, small cylinder,
    ''' cone and large cylinder. Otherwise it builds a simple cone and a short cylinder from the
    ''' nozzle and shell sizes. In both cases it then draws the flange at the tubesheet, and the
    ''' tubesheet itself only for floating-head exchangers that are not assembly-only.
    ''' </summary>
    Private Function DrawVTypeStationaryHead(ByRef Xbeg As Single, ByRef m_DataSource As SPDataset, ByRef XBarrel As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef GapSpace As Short, ByRef InletChannelOverallLength As Single, ByRef TubeStart As Single, ByRef DrawAssemblyOnly As Boolean) As Object

        Dim SmallCylStart As Single
        Dim LargeCylStart As Single
        Dim xadd As Single
        Dim yadd As Single

        With details.DrawingFlags

            With m_DataSource

                Dim SChannelCy As _ISPComponent = .StationaryHeadCylinder
                Dim SmallCyl As _ISPComponent = .VTypeInlet.SmallCylinder
                Dim LargeCyl As _ISPComponent = .VTypeInlet.LargeCylinder
                Dim SCone As _ISPComponent = .VTypeInlet.ChannelCone
                Dim STubesheet As _ISPComponent = .InletTubeSheet
                Dim SNozzle As _ISPComponent
                Dim SFlange As SPFlange


                Xbeg = 0
                Dim1(1) = 0
                Dim1(22) = 0

                ' No cover plate comes first in this layout, so for assembly-only drawings these
                ' slots start at 0.
                If DrawAssemblyOnly Then
                    Dim1(33) = Xbeg
                    Dim1(34) = Xbeg
                    Dim2(34) = Xbeg
                End If

                If Details.DrawingFlags.Mechanical Then
                    ' Starting Xbeg back by the nozzle flange height puts the flange ahead of the
                    ' origin, and all the listed slots start from that negative position.
                    Xbeg = Xbeg - .colStatHeadNozzles(0).FlangeHeightL
                    Dim1(1) = Xbeg
                    Dim1(22) = Xbeg
                    Dim1(31) = Xbeg
                    Dim1(32) = Xbeg
                    Dim2(32) = Xbeg
                    Dim1(34) = Xbeg
                    Dim1(35) = Xbeg
                    Dim2(35) = Xbeg
                    Dim1(39) = Xbeg
                    If .VTypeInlet.ChannelCone.Concentric = False Then
                        xadd = 0
                        ' For an eccentric cone the origin drops by half the difference in outside
                        ' diameters. With a head OD of 520 and a small cylinder OD of 220, yadd is
                        ' -150.
                        yadd = -(.StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness - .VTypeInlet.SmallCylinder.Diameter - 2 * .VTypeInlet.SmallCylinder.Thickness) / 2
                        Utils.ChangeOrigin(xadd, yadd)
                    End If


                    ' The nozzle centre sits 1.5 × Scale10 ahead of the flange start, offset by
                    ' the current Details.xAdd, and its height is taken from Details.yAdd.
                    .colStatHeadNozzles(0).XCentre = CSng(Xbeg + DrawSubroutines.Details.xAdd - 1.5 * DrawSubroutines.Details.Scale10)
                    .colStatHeadNozzles(0).YCentre = DrawSubroutines.Details.yAdd

                    DrawFlange(.colStatHeadNozzles(0).NozzleFlange, Xbeg, 0, True, "V type inlet nozzle flange", STDrawings.eSPProcessSide.pTubeSide)
                    Dim1(32) = Xbeg
                    With .colStatHeadNozzles(0)
                        ' Adding yAdd keeps the radial extent correct while the origin is shifted
                        ' for an eccentric cone.
                        Dim1(39) = 0.5 * .NozzleFlange.Diameter + DrawSubroutines.Details.yAdd
                    End With
                    SNozzle = .colStatHeadNozzles(0)
                    SNozzle.Identification = "T1"
                    ' The default label is always "T1". A blank designation is filled with that
                    ' label, and a designation already given replaces the label on the drawing.
                    .colStatHeadNozzles(0).DefaultNozzleDesignation = "T1"
                    If .colStatHeadNozzles(0).NozzleDesignation = "" Then
                        .colStatHeadNozzles(0).NozzleDesignation = SNozzle.Identification
                    Else
                        SNozzle.Identification = .colStatHeadNozzles(0).NozzleDesignation
                    End If

                    'Inlet channel small cylinder
                    SmallCyl.Identification = "Inlet channel small cylinder"
                    SmallCyl.Draw(Xbeg, 0)

                    Dim2(32) = Xbeg
                    Dim1(33) = Xbeg

                    If Not .VTypeInlet.ChannelCone.Concentric Then
                        yadd = 0
                        ' The second argument passed below carries +half of the same difference,
                        ' the opposite of the earlier shift, so the cone and large cylinder go
                        ' back to the original centreline.
                        xadd = (.StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness - .VTypeInlet.SmallCylinder.Diameter - 2 * .VTypeInlet.SmallCylinder.Thickness) / 2
                        Utils.ChangeOrigin(yadd, xadd)
                    End If

                    SmallCylStart = Xbeg

                    'Inlet channel cone
                    SCone.Identification = "Inlet channel cone"
                    SCone.Draw(Xbeg, 0)

                    LargeCylStart = Xbeg
                    Dim2(33) = Xbeg
                    Dim1(34) = Xbeg

                    'Inlet channel large cylinder
                    SChannelCy.Identification = "Inlet channel large cylinder"
                    SChannelCy.Draw(Xbeg, 0)

                    ' The large cylinder is the dataset's StationaryHeadCylinder, so its end
                    ' position is the one stored in Dim2(34).
                    Dim2(34) = Xbeg 'This is needed for start of span but tubesheet is not drawn

                Else

                    'Setup the V section
                    .VTypeInlet.ChannelCone.Diameter = .colStatHeadNozzles(0).Diameter
                    ' The cone runs from the nozzle diameter up to the cylinder's outside diameter
                    ' and is drawn with its small end at the front.
                    .VTypeInlet.ChannelCone.LargeDiameter = .StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness
                    ' The cone length is 0.87 times the diameter difference: an OD of 520 and a
                    ' nozzle of 120 give 348.
                    .VTypeInlet.ChannelCone.Length = 0.87 * (.StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness - .colStatHeadNozzles(0).Diameter)
                    .VTypeInlet.ChannelCone.SmallDiameterAtRearHeadEnd = False

                    ' This branch draws no nozzle flange, so the cone starts at the origin.
                    Xbeg = 0
                    SCone.Draw(Xbeg, 0)
                    Dim2(33) = Xbeg
                    Dim1(34) = Xbeg

                    .VTypeInlet.LargeCylinder.Diameter = .StationaryHeadCylinder.Diameter
                    .VTypeInlet.LargeCylinder.Thickness = .StationaryHeadCylinder.Thickness
                    ' The large cylinder gets the shell's size and a fixed length of 76.
                    .VTypeInlet.LargeCylinder.Length = 76

                    LargeCyl.Draw(Xbeg, 0)
                    Dim2(34) = Xbeg

                End If

                'Inlet flange at the tubesheet
                If Not Details.DrawingFlags.Mechanical Then m_DataSource.colFlanges("INLET_AT_TUBESHEET").InsideDiameter = m_DataSource.StationaryHeadCylinder.Diameter + 2 * m_DataSource.StationaryHeadCylinder.Thickness

                ' Drawn after either branch, this flange continues from wherever Xbeg was left.
                DrawFlange(m_DataSource.colFlanges("INLET_AT_TUBESHEET"), Xbeg, 0, True, "Inlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)

                ' For the V type the channel ends at this flange. The tubesheet, when drawn, comes
                ' after it and a gap.
                InletChannelOverallLength = Xbeg
                Dim2(31) = Xbeg
                Dim2(35) = Xbeg
                SFlange = .colFlanges("INLET_AT_TUBESHEET")
                Dim2(39) = 0.5 * SFlange.Diameter


                ' The tubesheet is drawn only for floating-head exchangers that are not
                ' assembly-only, so Dim1(22) and TubeStart are left unchanged in all other cases.
                If .Exchanger.FloatingHead And Not DrawAssemblyOnly Then

                    Xbeg = Xbeg + GapSpace
                    Dim1(22) = Xbeg
                    If Details.DrawingFlags.DimensionToTubeSheet Then Dim2(5) = Xbeg  'SPAN DIMENSION
                    TubeStart = Xbeg - .ExchTubes.TubeProjectionInlet

                    'Inlet tubesheet
                    STubesheet.Identification = "Inlet tubesheet"
                    STubesheet.Draw(Xbeg, 0)

                End If

            End With

        End With

    End Function

    ''' <summary>
    ''' Draws the head's nozzles by kind: axial, single-cone, double-cone and radial. It then makes
    ''' a pass for nozzles that are neither inlet nor outlet and do not weld to a dished head.
    ''' </summary>
    Private Function DrawStationaryHeadNozzles(ByRef m_DataSource As SPDataset, ByRef XBarrel As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef Gap As Short, ByRef NozzleHeight As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iEnvCount As Short, ByRef DrawAssemblyOnly As Boolean) As Object

        Dim NozLoc As Single
        Dim TubeProjOut As Single
        Dim Dtemp As Single
        Dim NozzleIndex As Short
        Dim xadd As Single
        Dim yadd As Single
        Dim TransY As Single
        Dim Ntemp As Short
        Dim XTemp As Single
        Dim nobj As SPNozzle

        With details.DrawingFlags

            With m_DataSource

                ' The axial nozzle is skipped for B fronts, and for mechanical V fronts, where
                ' DrawVTypeStationaryHead has already drawn the flange of colStatHeadNozzles(0).
                If IsAxialNozzle(.colStatHeadNozzles) Then

                    If (.Exchanger.FrontType <> "B") Then

                        If Details.DrawingFlags.Mechanical And (.Exchanger.FrontType = "V") Then

                        Else
                            AxialNozzle(.colStatHeadNozzles, .colStatHeadNozzles(0), 0, 0, -1, 0, Dim1(1), "T", 1, .Exchanger.FrontType, .Exchanger.RearType, Gap, NozLoc, TubeProjOut, 0, .InletChannelDishedHead, Ntemp)
                        End If
                    End If

                End If

                If IsSingleCone(.colStatHeadNozzles) Then
                    ' For an eccentric V cone the origin is lowered by half the diameter
                    ' difference before drawing, and raised by the same amount afterwards.
                    If (.Exchanger.FrontType = "V") And Not (.VTypeInlet.ChannelCone.Concentric) Then
                        xadd = 0
                        yadd = -(.StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness - .VTypeInlet.ChannelCone.Diameter - 2 * .VTypeInlet.ChannelCone.Thickness) / 2
                        Utils.ChangeOrigin(xadd, yadd)
                    End If
                    AxialNozzle(.colStatHeadNozzles, .colStatHeadNozzles(0), 0, 0, -1, 0, Dim1(1), "T", 1, .Exchanger.FrontType, .Exchanger.RearType, Gap, NozLoc, TubeProjOut, 0, .InletChannelDishedHead, Ntemp)
                    ' This is read while the shift is still in effect, so yAdd carries the offset
                    ' into the radial extent.
                    Dim1(39) = 0.5 * .colStatHeadNozzles(0).FlangeDiameter + DrawSubroutines.Details.yAdd
                    If (.Exchanger.FrontType = "V") And Not (.VTypeInlet.ChannelCone.Concentric) Then
                        xadd = 0
                        yadd = (.StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness - .VTypeInlet.ChannelCone.Diameter - 2 * .VTypeInlet.ChannelCone.Thickness) / 2
                        Utils.ChangeOrigin(xadd, yadd)
                    End If
                End If

                If IsDoubleCone(.colStatHeadNozzles) = True Then
                    ' The vertical shifts are +D/4, then -D/2, then +D/4, which net to zero. With
                    ' D = 500 they are +125, -250 and +125. Nozzle 0 is drawn as number 1 and
                    ' nozzle 1 as number 2.
                    yadd = .StationaryHeadCylinder.Diameter / 4
                    Utils.ChangeOrigin(TransY, yadd)
                    AxialNozzle(.colStatHeadNozzles, .colStatHeadNozzles(0), 0, 0, -1, 0, Dim1(1), "T", 1, .Exchanger.FrontType, .Exchanger.RearType, Gap, NozLoc, TubeProjOut, 0, .InletChannelDishedHead, Ntemp)

                    xadd = XTemp - TransY
                    yadd = -.StationaryHeadCylinder.Diameter / 2
                    Utils.ChangeOrigin(xadd, yadd)

                    AxialNozzle(.colStatHeadNozzles, .colStatHeadNozzles(1), 0, 0, -1, 0, Dim1(1), "T", 2, .Exchanger.FrontType, .Exchanger.RearType, Gap, NozLoc, TubeProjOut, 0, .InletChannelDishedHead, Ntemp)

                    xadd = -XTemp
                    yadd = .StationaryHeadCylinder.Diameter / 4
                    Utils.ChangeOrigin(xadd, yadd)
                End If

                If IsRadialNozzle(.colStatHeadNozzles) Then

                    Dtemp = .StationaryHeadCylinder.Diameter / 2 + .StationaryHeadCylinder.Thickness
                    If Details.DrawingFlags.Mechanical Then

                        ' In mechanical drawings nozzle locations are moved from barrel-relative
                        ' to drawing positions by adding XBarrel. The same amount is subtracted
                        ' after drawing, so the stored values are unchanged.
                        For Each nobj In .colStatHeadNozzles

                            nobj.Location = nobj.Location + XBarrel

                        Next
                    Else
                        If DrawAssemblyOnly Then

                            For Each nobj In .colStatHeadNozzles

                                ' The cover plate is not drawn in assembly-only drawings, so its
                                ' width is taken off each location and added back afterwards.
                                nobj.Location = nobj.Location - .InletCoverPlate.Width

                            Next

                        End If
                    End If

                    ' New nozzles are numbered from one above the highest function number already
                    ' in use.
                    Ntemp = Utils.GetHighestFunctionNumberUsed(.colStatHeadNozzles) + 1
                    Nozzles(0, .colStatHeadNozzles.Count, .colStatHeadNozzles, m_DataSource, .Exchanger, .StationaryHeadCylinder, "T", 1, .Exchanger.ShellType, NozzleHeight, Gap, colEnv, iEnvCount, "Inlet channel ", 0, Ntemp)
                    ' This is the first nozzle's shifted location, read before the locations are
                    ' restored below.
                    Dim1(5) = .colStatHeadNozzles(0).Location

                    If DrawAssemblyOnly Then
                        ' The old ends of the 33 and 35 chains move to 34 and 36 before the nozzle
                        ' location overwrites them. Reversing this order would lose the earlier
                        ' values.
                        Dim1(34) = Dim1(5)
                        Dim2(34) = Dim2(33)
                        Dim2(33) = Dim1(5)
                        Dim1(36) = Dim1(5)
                        Dim2(36) = Dim2(35)
                        Dim2(35) = Dim1(5)
                    End If

                    If Details.DrawingFlags.Mechanical Then

                        For Each nobj In .colStatHeadNozzles

                            nobj.Location = nobj.Location - XBarrel

                        Next

                    Else
                        If DrawAssemblyOnly Then

                            For Each nobj In .colStatHeadNozzles

                                nobj.Location = nobj.Location + .InletCoverPlate.Width

                            Next

                        End If
                    End If

                End If


                For Each nobj In m_DataSource.colStatHeadNozzles
                    ' The dished-head test lowercases WeldsTo first, so it ignores case.
                    If Not (nobj.NozzleFunction = "Inlet") And Not (nobj.NozzleFunction = "Outlet") Then
                        If InStr(LCase(nobj.WeldsTo), "dished head") = 0 Then

                            Dtemp = m_DataSource.StationaryHeadCylinder.Diameter / 2 + m_DataSource.StationaryHeadCylinder.Thickness
                            If Details.DrawingFlags.Mechanical Then
                                ' The same temporary XBarrel shift as for radial nozzles is
                                ' applied, here one nozzle at a time.
                                nobj.Location = nobj.Location + XBarrel
                            End If
                            Ntemp = Utils.GetHighestFunctionNumberUsed(.colStatHeadNozzles) + 1
                            Nozzles(NozzleIndex, NozzleIndex, .colStatHeadNozzles, m_DataSource, .Exchanger, .StationaryHeadCylinder, "T", NozzleIndex, .Exchanger.ShellType, NozzleHeight, Gap, colEnv, iEnvCount, "Inlet channel ", 0, Ntemp)
                            If Details.DrawingFlags.Mechanical Then
                                nobj.Location = nobj.Location - XBarrel
                            End If
                        End If
                    End If
                Next

                ' The final radial extent, which the single-cone case may have changed, is copied
                ' into the other two slots.
                Dim1(38) = Dim1(39)
                Dim1(37) = Dim1(39)

            End With

        End With


    End Function


End Module
