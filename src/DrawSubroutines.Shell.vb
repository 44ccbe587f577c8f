' Draws the shell side of an exchanger into the current drawing: the inlet tubesheet or shell
' flange, the baffles, the shell cylinder (or the kettle or double-pipe variant), the rear flange
' or tubesheet, the U-bend support plate and weir plate, the nozzles, the supports and the cut
' markers, then derives the baffle end lengths. Xbeg is passed ByRef and acts as a running x
' cursor that each component advances, while Dim1 and Dim2 collect start and end x positions for
' later dimensioning. Nozzle and support locations are stored relative to the shell; they are
' shifted to absolute drawing x (and pulled left on cut drawings) for the drawing calls, then
' shifted back. Output goes through Details as either GDI pens or DXF layers, and several steps
' write into the data source: flange inside diameters, exchanger weights and volumes, support
' XLocation and ExchDim.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Linq
Imports BelneLia.EDR.Engineering.Geometry
Imports BelneLia.EDR.Engineering.Mechanical
Imports System.Collections.Generic
Imports BelneLia.EDR.Reporting.Presentation.PresentationDrawing
Imports ATVTubeLayoutDataEditor
Imports ATVTubeLayoutDataEditor.Utilities

Partial Module DrawSubroutines


    Public Sub DrawShell(ByRef Xbeg As Single, _
                         ByRef m_DataSource As SPDataset, _
                         ByRef XShell As Single, _
                         ByRef NoOfLiquidInlet As Short, _
                         ByRef Dim1() As Single, _
                         ByRef Dim2() As Single, _
                         ByRef D3 As Single, _
                         ByRef SuppHeight As Short, _
                         ByRef ShellInNozz As Short, _
                         ByRef NozzleHeight As Single, _
                         ByRef Gap As Short, _
                         ByRef iShellLiquidOut As Short, _
                         ByRef iShellVapourOut As Short, _
                         ByRef NoOfLiquidOut As Short, _
                         ByRef TubeStart As Single, _
                         ByRef Cut As Boolean, _
                         ByRef CutLength As Single, _
                         ByRef NumCut As Short, _
                         ByRef GapSpace As Short, _
                         ByRef colEnv As Dictionary(Of String, SPEnvelope), _
                         ByRef iEnvCount As Short, _
                         ByRef ShellNozMinLocation As Single, _
                         ByRef ShellNozMaxLocation As Single, _
                         ByRef FontSize As Short, _
                         ByRef fFont As Integer, _
                         ByRef iExchangerOnly As Boolean, _
                         ByRef DrawAssemblyOnly As Boolean, _
                         Optional ByRef fScale As Single = 0)

        Dim i, j As Short
        Dim x3, y3, sx As Single
        Dim Position(2) As Single
        Dim PlateThickness, VerticalOffSet As Single
        Dim PlateThickness1, PlateThickness2 As Single
        Dim LineTypeSet As Boolean
        Dim ShellNozzleNo As Short
        Dim SkipNozzleNo(30) As Boolean
        Dim TubePlateStart As Single
        Dim isKettle As Boolean
        Dim Xshell1, xOldOrigin, XShell2, StiffenerPosition, InternalBaffleGap, PlateInsulationThickness As Single
        Dim PlateSpacing As Single
        Dim hInletChevron, hOutletChevron As Single
        Dim Ap, AP1, AP2, AP3, AP4 As _ISPComponent
        Dim PhysicalUnit As _ISPComponent
        Dim ipt As Short
        Dim Lines As Short
        Dim SupportNo As Short
        Dim SkipBaffleNoLineArray(30, 5) As Short
        Dim SkipBaffleNo As Short
        Dim cosA, sinA As Single
        Dim DShellNozzleOffSet As Single
        Dim ShellNozzle As SPNozzle
        Dim LowestLocation As Single
        Dim HighestLocation As Single
        Dim iLowestLocation As Short
        Dim iHighestLocation As Short
        Dim Support As SPSupport
        Dim WeirPlateVerticalOffset As Single
        Dim Source As _ISPDrawSpecial
        Dim ShellInsideDiameter As Single
        Dim dFlowMomentumOffset As Single
        ' The flags come from the shared Details object, so every branch below follows the mode
        ' the caller set there (Mechanical, DrawInternals, DrawDimensions, DrawInletOnLeft), not
        ' anything passed in the parameter list.
        Dim m_DrawingFlags As SPDrawingFlags = Details.DrawingFlags
        Dim Insulation As Boolean
        Dim tube As Boolean
        Dim dBaffleDensity As Single

        ' Short aliases to the components used as drawable interfaces; AP2 and Source point to the
        ' same shell cylinder, one for drawing and weight calls and one for fill details.
        With m_DataSource
            Ap = .InletTubeSheet
            AP1 = .OutletTubesheet
            AP2 = .ShellCylinder
            Source = .ShellCylinder
            AP3 = .WeirPlate
        End With


        ' Records the x where the shell assembly starts; Dim2(31) receives the matching end x once
        ' every shell-side component has advanced Xbeg.
        Dim1(31) = Xbeg
        If m_DataSource.Exchanger.ShellType = "K" Then
            ' For ShellType "K" the whole front, shell and rear sequence is handed to DrawKettle.
            ' hOutletChevron, hInletChevron, WeirPlateVerticalOffset and dFlowMomentumOffset are
            ' used later exactly as that call leaves them; for every other shell type nothing here
            ' assigns them, so they stay zero.
            DrawKettle(Xbeg, _
                       m_DataSource, _
                       XShell, _
                       hOutletChevron, _
                       hInletChevron, _
                       WeirPlateVerticalOffset, _
                       dFlowMomentumOffset, _
                       Dim1, _
                       Dim2, _
                       NozzleHeight, _
                       Gap, Cut, _
                       CutLength, _
                       NumCut, _
                       GapSpace, _
                       colEnv, _
                       iEnvCount)
        Else
            'Draw Inlet Tubesheet (Only if Type is not Stationary Normal) or Outlet Flange
            i = 0
            ' i acts as a flag only up to the shell drawing: when it is 1, xOldOrigin is negated
            ' before DrawShellNew, and the envelope entry takes Abs of it. The cut-marker loop
            ' later reuses i as a counter.
            If m_DataSource.Exchanger.RearType = "U" And Not m_DrawingFlags.Mechanical Then
                i = 1
            End If
            If m_DrawingFlags.DrawInternals And (m_DataSource.Exchanger.RearType = "S" Or m_DataSource.Exchanger.RearType = "T" Or m_DataSource.Exchanger.RearType = "P" Or m_DataSource.Exchanger.RearType = "W") Then
                i = 1
            End If
            '**************************************  Inlet Tubesheet or Shell Flange at Inlet Tubesheet  ************************************************************

            If m_DataSource.Exchanger.FrontType = "N" And Not DrawAssemblyOnly Then
                ' With FrontType "N" no tubesheet or flange is drawn here; the cursor steps back
                ' by GapSpace, and Dim1(39) takes half the shell cylinder diameter as the inlet
                ' end size.
                Xbeg = Xbeg - GapSpace
                Dim1(39) = CSng(0.5 * m_DataSource.ShellCylinder.Diameter)

            Else
                Dim1(32) = Xbeg
                ' A flange is drawn at the inlet tubesheet for a floating head with a front type
                ' other than "N", and for FrontType "D". Front types "C" and "D" never reach the
                ' tubesheet drawing in the inner branch, so for "C" without a floating head
                ' nothing is drawn at this end.
                If (m_DataSource.Exchanger.FloatingHead And m_DataSource.Exchanger.FrontType <> "N") Or m_DataSource.Exchanger.FrontType = "D" Then
                    If Not m_DrawingFlags.Mechanical Then
                        ' Outside mechanical mode the stored flange is overwritten so that its
                        ' bore equals the shell outside diameter (diameter plus two wall
                        ' thicknesses); this changes the shared flange object, not a copy made
                        ' here.
                        m_DataSource.colFlanges("SHELL_AT_INLET_TUBESHEET").InsideDiameter = m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness
                    End If

                    DrawFlange(m_DataSource.colFlanges("SHELL_AT_INLET_TUBESHEET"), Xbeg, 0, True, "Shell flange at inlet tubesheet", STDrawings.eSPProcessSide.pShellside)
                    Dim1(39) = 0.5 * m_DataSource.colFlanges("SHELL_AT_INLET_TUBESHEET").Diameter

                Else
                    If m_DataSource.Exchanger.FrontType <> "C" And m_DataSource.Exchanger.FrontType <> "D" Then

                        If m_DrawingFlags.DimensionToTubeSheet Then
                            Dim2(5) = Xbeg
                        End If
                        Dim1(22) = Xbeg
                        Dim1(11) = Xbeg
                        ' TubeStart is the x where the tubes begin, set back from the tubesheet
                        ' face by the inlet projection. It is only assigned in this branch; the
                        ' U-bend plate, weir plate and end-length calculations below all measure
                        ' from it.
                        TubeStart = Xbeg - m_DataSource.ExchTubes.TubeProjectionInlet
                        Ap.Identification = "Inlet tubesheet"
                        Ap.Draw(Xbeg, 0)
                        ' Dim1(39) and Dim2(39) hold half the diameter of whatever closes each end
                        ' of the shell, which gives the vertical extent for dimensioning.
                        Dim1(39) = CSng(0.5 * m_DataSource.InletTubeSheet.Diameter)
                    End If
                End If

                Dim2(32) = Xbeg
            End If


            ' *********************************************   Draw  Support Baffle   ********************************************************************************

            TubePlateStart = TubeStart
            If m_DataSource.Exchanger.FloatingHead Then TubePlateStart = TubePlateStart - GapSpace

            ' The same pattern recurs throughout: in GDI mode a pen is selected, in DXF mode the
            ' layer is switched instead, so entities land on the layer named for their role.
            If Not Details.DXF Then
                Details.Drawing.ObjectSelect(Details.Pens.NewPen)
            Else
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfSupportPlate)
            End If

            If m_DataSource.ExchBaffles.SupportPlate And m_DataSource.Exchanger.RearType <> "U" And m_DrawingFlags.DrawInternals Then
            End If
            If m_DataSource.ExchBaffles.Density < 0.0001 Then
                dBaffleDensity = AP2.Density
            Else
                dBaffleDensity = m_DataSource.ExchBaffles.Density
            End If
            Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)

            If m_DrawingFlags.DrawInternals Then
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfBaffle1)
                'Draw the baffles
                If m_DataSource.ExchBaffles.Present And m_DataSource.ExchBaffles.Number > 0 Then
                    TubePlateStart = TubeStart + m_DataSource.InletTubeSheet.Width + m_DataSource.ExchTubes.TubeProjectionInlet
                    If m_DataSource.Exchanger.FloatingHead Then TubePlateStart = TubePlateStart + GapSpace
                    ' When no inlet length is given but an outlet length is, the inlet length is
                    ' whatever remains of the tube after the outlet end and the baffle pitches.
                    ' Example: tube 6000, outlet 500, 11 baffles at pitch 500 gives 6000 - 500 -
                    ' 10*500 = 500.
                    Dim dInlet As Single = m_DataSource.ExchTubes.InletLength
                    If dInlet < 0.0001 And m_DataSource.ExchTubes.OutletLength > 0 Then
                        dInlet = m_DataSource.ExchTubes.TubeLength - m_DataSource.ExchTubes.OutletLength - (m_DataSource.ExchBaffles.Number - 1) * m_DataSource.ExchBaffles.Pitch

                    End If
                    Dim dInletSpace As Single = m_DataSource.ExchTubes.InletSpace
                    If dInletSpace < 0.0001 Then
                        dInletSpace = CSng(dInlet - m_DataSource.InletTubeSheet.Width - m_DataSource.ExchTubes.TubeProjectionInlet - 0.5 * m_DataSource.ExchBaffles.Thickness)
                    End If
                    ' Baffles are laid out from the current cursor when the baffle data uses
                    ' spaces, or in mechanical mode with no inlet length. Otherwise they start at
                    ' TubeStart plus the inlet projection, which is the tubesheet x where
                    ' TubeStart was set.
                    If (m_DataSource.ExchBaffles.UseSpaces Or _
                        (m_DrawingFlags.Mechanical And dInlet < 0.0001)) Then
                        DrawBaffles(m_DataSource.ShellCylinder, m_DataSource.ExchBaffles, NumCut, Xbeg)
                    Else
                        DrawBaffles(m_DataSource.ShellCylinder, m_DataSource.ExchBaffles, NumCut, TubeStart + m_DataSource.ExchTubes.TubeProjectionInlet)
                    End If

                End If

                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
            End If

            ' *********************************************   Draw Front Head Type   ********************************************************************************

            If Not Details.DXF Then
                Details.Drawing.ObjectSelect(Details.Pens.BoldPen)
            End If
            'Set Shell Location
            XShell = Xbeg
            xOldOrigin = Xbeg
            If i = 1 Then xOldOrigin = -xOldOrigin
            'Draw Shell
            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                ' Shell types "D" and "M" use the double-pipe drawing with the stationary head
                ' cylinder instead of the normal shell cylinder drawing.
                DrawDPipeShell(Xbeg, _
                               m_DataSource.StationaryHeadCylinder, _
                               m_DataSource.ShellCylinder, _
                               m_DataSource.ExchTubes.TubeLength, _
                               m_DataSource.InletTubeSheet, _
                               m_DataSource.colShellNozzles, _
                               D3, _
                               Gap)
                ' Despite its name, this value is half the difference between the stationary head
                ' and shell diameters. The rear "D" header uses it as a vertical origin shift.
                ShellInsideDiameter = (m_DataSource.StationaryHeadCylinder.Diameter - m_DataSource.ShellCylinder.Diameter) / 2
                ' The cursor moves by shell length minus tube length plus three stationary head
                ' diameters; the nozzle loop applies exactly the same offset to D/M nozzle
                ' locations so that they line up with this layout.
                Xbeg = Xbeg + m_DataSource.ShellCylinder.Length - m_DataSource.ExchTubes.TubeLength + 3 * m_DataSource.StationaryHeadCylinder.Diameter
            Else

                ' DrawShellNew receives xOldOrigin, which is negative when the flag i was set
                ' above, rather than Xbeg; it draws the shell length already reduced by CutLength.
                DrawShellNew(xOldOrigin, _
                             m_DataSource, _
                             CutLength)

                If Source.Filled Then
                    Utils.AddFillDetails(Xbeg + 0.5 * (m_DataSource.ShellCylinder.Length - CutLength), 0, Source.FillColour)
                End If

                ' Volume and dry weight are added to running totals on the exchanger, so each call
                ' of this routine adds the shell cylinder again.
                m_DataSource.Exchanger.Weights.ShellsideVolume = m_DataSource.Exchanger.Weights.ShellsideVolume + AP2.InternalVolume()
                m_DataSource.Exchanger.Weights.DryWeight = m_DataSource.Exchanger.Weights.DryWeight + AP2.ComponentWeight()


                ' These are the midpoint and the quarter and three-quarter points of the drawn
                ' (cut-shortened) shell. The cut markers use them. Example: Xbeg 0, length 4000,
                ' CutLength 1000 gives 1500, 750 and 2250.
                Position(0) = Xbeg + (m_DataSource.ShellCylinder.Length - CutLength) / 2
                Position(1) = Xbeg + (m_DataSource.ShellCylinder.Length - CutLength) / 4
                Position(2) = Xbeg + 3 * (m_DataSource.ShellCylinder.Length - CutLength) / 4


                ' A density below 0.0001 is treated as missing, and the shell cylinder is named in
                ' the exchanger's weight message list.
                If AP2.Density < 0.0001 Then
                    Utils.AddToWeightMessage(m_DataSource.Exchanger, "Shell Cylinder")
                End If

                If m_DrawingFlags.Mechanical Then
                    ' In mechanical mode the shell cylinder is recorded in the envelope collection
                    ' with its outside diameter as height, its overall length, volume and weight;
                    ' iEnvCount is not passed here.
                    Utils.AddDetailsToEnvelope(colEnv, _
                        Xbeg, _
                        Abs(xOldOrigin), _
                        0.5 * m_DataSource.ShellCylinder.Diameter + m_DataSource.ShellCylinder.Thickness, _
                        -0.5 * m_DataSource.ShellCylinder.Diameter - m_DataSource.ShellCylinder.Thickness, _
                        "Shell cylinder", _
                        m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness, _
                        m_DataSource.ShellCylinder.OverallLength, _
                        AP2.InternalVolume(), _
                        AP2.ComponentWeight(), _
                        "", _
                        AP2.ComponentName)
                End If
                Dim1(34) = Xbeg
                ' The cursor advances by the drawn length only, so whatever follows sits at the
                ' cut-shortened end of the shell.
                Xbeg = Xbeg + m_DataSource.ShellCylinder.Length - CutLength
                Dim2(34) = Xbeg
            End If
            ' *********************************************   Draw Rear Head Type   ********************************************************************************

            If m_DataSource.Exchanger.RearType <> "U" Then
                ' Rear type "D" draws the outlet flange twice, once above and once below. With
                ' ShellInsideDiameter equal to half the diameter difference, the three origin
                ' shifts (+h, -2h, +h) add up to zero, so the origin is back where it started
                ' afterwards.
                If m_DataSource.Exchanger.RearType = "D" Then
                    ' ***************************************************************   Draw DPIPE header  ************************************************************
                    xOldOrigin = Xbeg
                    Utils.ChangeOrigin(0, ShellInsideDiameter)
                    If Not m_DrawingFlags.Mechanical Then
                        m_DataSource.colFlanges("SHELL_AT_OUTLET").InsideDiameter = m_DataSource.ShellCylinder.Diameter
                    End If

                    DrawFlange(m_DataSource.colFlanges("SHELL_AT_OUTLET"), xOldOrigin, 0, True, "Shell flange at outlet", STDrawings.eSPProcessSide.pShellside)
                    Utils.DrawBox(xOldOrigin, m_DataSource.colFlanges("SHELL_AT_OUTLET").Width, m_DataSource.colFlanges("SHELL_AT_OUTLET").Diameter)
                    'Draw Line from Shell Cylinder to outlet flange
                    Utils.DashLine(Xbeg, 0, Xbeg + 2 * m_DataSource.colFlanges("SHELL_AT_OUTLET").Width, 0)
                    Utils.ChangeOrigin(0, -(m_DataSource.StationaryHeadCylinder.Diameter - m_DataSource.ShellCylinder.Diameter))
                    xOldOrigin = Xbeg

                    If Not m_DrawingFlags.Mechanical Then
                        m_DataSource.colFlanges("SHELL_AT_OUTLET").InsideDiameter = m_DataSource.ShellCylinder.Diameter
                    End If

                    DrawFlange(m_DataSource.colFlanges("SHELL_AT_OUTLET"), xOldOrigin, 0, True, "Shell flange at outlet", STDrawings.eSPProcessSide.pShellside)
                    Utils.DrawBox(xOldOrigin, m_DataSource.colFlanges("SHELL_AT_OUTLET").Width, m_DataSource.colFlanges("SHELL_AT_OUTLET").Diameter)
                    'Draw Line from Shell Cylinder to outlet flange
                    Utils.DashLine(Xbeg, 0, Xbeg + 2 * m_DataSource.colFlanges("SHELL_AT_OUTLET").Width, 0)

                    Utils.ChangeOrigin(0, ShellInsideDiameter)

                    ' The cursor moves past both drawn flanges plus one hub width.
                    Xbeg = Xbeg + (m_DataSource.colFlanges("SHELL_AT_OUTLET").Width * 2) + m_DataSource.colFlanges("SHELL_AT_OUTLET").HubWidth

                Else
                    If m_DataSource.Exchanger.RearType <> "S" Then
                        If m_DataSource.Exchanger.FloatingHead Then
                            ' The fourth DrawFlange argument is False only for rear type "T" with
                            ' internals drawn; the shell-cover case below passes the opposite of
                            ' DrawInternals in the same position.
                            If m_DataSource.Exchanger.RearType = "T" And _
                                m_DrawingFlags.DrawInternals Then

                                tube = False
                            Else
                                tube = True
                            End If
                            Dim1(33) = Xbeg

                            If (m_DrawingFlags.Mechanical) Then
                                DrawFlange(m_DataSource.colFlanges("SHELL_AT_SHELL_COVER"), Xbeg, 0, tube, "Shell flange at shell cover", STDrawings.eSPProcessSide.pShellside)
                                Dim2(39) = 0.5 * m_DataSource.colFlanges("SHELL_AT_SHELL_COVER").Diameter
                            Else
                                ' In the non-mechanical branch the shell cover flange bore is
                                ' forced to the shell outside diameter before drawing, as at the
                                ' inlet flange, and it is labelled as the outlet flange.
                                m_DataSource.colFlanges("SHELL_AT_SHELL_COVER").InsideDiameter = m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness

                                DrawFlange(m_DataSource.colFlanges("SHELL_AT_SHELL_COVER"), Xbeg, 0, tube, "Shell flange at outlet", STDrawings.eSPProcessSide.pShellside)

                            End If

                            Dim2(33) = Xbeg
                        Else

                            ' For rear type "N" outside mechanical mode, the outlet tubesheet is
                            ' drawn at shell outside diameter by overwriting Diameter and
                            ' restoring the saved value right after Draw. Any code that reads
                            ' Diameter in between sees the override.
                            If m_DataSource.Exchanger.RearType = "N" And Not m_DrawingFlags.Mechanical Then
                                'Draw the tubesheet with diameter equal to shell diameter
                                Dim dOutletTubeSheetDiameter As Single = m_DataSource.OutletTubesheet.Diameter
                                m_DataSource.OutletTubesheet.Diameter = m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness
                                AP1.Identification = "Outlet tubesheet"
                                AP1.Draw(Xbeg, 0)
                                m_DataSource.OutletTubesheet.Diameter = dOutletTubeSheetDiameter
                            Else
                                Dim1(33) = Xbeg

                                AP1.Identification = "Outlet tubesheet"
                                AP1.Draw(Xbeg, 0)
                                Dim2(33) = Xbeg
                            End If

                            ' Dim2(39), Dim2(11) and Dim2(4) are set after either outlet tubesheet
                            ' branch; only the second branch also records Dim1(33) and Dim2(33).
                            Dim2(39) = 0.5 * m_DataSource.OutletTubesheet.Diameter
                            Dim2(11) = Xbeg
                            Dim2(4) = Xbeg
                        End If
                    Else
                        If Not m_DrawingFlags.Mechanical Then
                            m_DataSource.colFlanges("SHELL_AT_SHELL_COVER").InsideDiameter = m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness
                        End If

                        Dim1(33) = Xbeg
                        DrawFlange(m_DataSource.colFlanges("SHELL_AT_SHELL_COVER"), Xbeg, 0, Not m_DrawingFlags.DrawInternals, "Shell flange at shell cover", STDrawings.eSPProcessSide.pShellside)
                        Dim2(33) = Xbeg
                        Dim2(39) = 0.5 * m_DataSource.colFlanges("SHELL_AT_SHELL_COVER").Diameter
                    End If
                End If
            End If
        End If
        Dim2(31) = Xbeg

        'Draw the support plate at the U-bend
        If m_DataSource.Exchanger.RearType = "U" And m_DataSource.ExchBaffles.SupportPlate And m_DrawingFlags.DrawInternals Then
            Utils.ChangeOrigin(0, -(m_DataSource.ShellCylinder.Diameter - m_DataSource.StationaryHeadCylinder.Diameter) / 2)
            If Not Details.DXF Then
                Details.Drawing.ObjectSelect(Details.Pens.NewPen)
            End If
            If m_DrawingFlags.Mechanical Then
                ' The mechanical radius is half the bend diameter less one tube outside diameter.
                ' Example: UTubeBend 100, tube ID 20, wall 2 gives OD 24 and radius (100 - 24)/2 =
                ' 38. Otherwise the radius is 0.45 of the stationary head diameter, such as 225
                ' for 500.
                PlateInsulationThickness = CSng(0.5 * (m_DataSource.ExchTubes.UTubeBend - (m_DataSource.ExchTubes.TubeInsideDiameter + 2 * m_DataSource.ExchTubes.TubeWallThickness)))
                Utils.DrawEllipse(0, PlateInsulationThickness, PlateInsulationThickness, -90, 90, TubeStart + m_DataSource.ExchTubes.TubeLength, 0)
            Else
                Utils.DrawEllipse(0, CSng(m_DataSource.StationaryHeadCylinder.Diameter / 2 - m_DataSource.StationaryHeadCylinder.Diameter / 20), CSng(m_DataSource.StationaryHeadCylinder.Diameter / 2 - m_DataSource.StationaryHeadCylinder.Diameter / 20), -90, 90, TubeStart + m_DataSource.ExchTubes.TubeLength, 0)
            End If
            Utils.ChangeOrigin(0, (m_DataSource.ShellCylinder.Diameter - m_DataSource.StationaryHeadCylinder.Diameter) / 2)
            If Not Details.DXF Then
                Details.Drawing.ObjectSelect(Details.Pens.BoldPen)
            End If
        End If

        'Draw Weir Plate
        If m_DrawingFlags.Mechanical And m_DrawingFlags.DrawInternals And _
            m_DataSource.Exchanger.ShellType = "K" And _
            m_DataSource.Exchanger.RearType = "U" Then
            ' The weir plate sits beyond the tube end by the U-bend radius from the support plate
            ' formula plus the weir clearance. This block runs only for a "K" shell with a "U"
            ' rear, in mechanical mode with internals.
            PlateSpacing = CSng(TubeStart + m_DataSource.ExchTubes.TubeLength + 0.5 * (m_DataSource.ExchTubes.UTubeBend - (m_DataSource.ExchTubes.TubeInsideDiameter + 2 * m_DataSource.ExchTubes.TubeWallThickness)) + m_DataSource.WeirPlate.Clearance)
            Utils.ChangeOrigin(0, -(m_DataSource.ShellCylinder.Diameter - m_DataSource.StationaryHeadCylinder.Diameter) / 2)
            If Not Details.DXF Then
                Details.Drawing.ObjectSelect(Details.Pens.NewPen)
            End If
            AP3.Draw(PlateSpacing, 0)

            If Not Details.DXF Then
                Details.Drawing.ObjectSelect(Details.Pens.BoldPen)
            End If
            Utils.ChangeOrigin(0, (m_DataSource.ShellCylinder.Diameter - m_DataSource.StationaryHeadCylinder.Diameter) / 2)
        End If

        'Draw Nozzles
        If m_DataSource.colShellNozzles.Count <> 0 Then

            'Refine some Dimensions...
            LowestLocation = XShell + m_DataSource.ShellCylinder.Length - CutLength
            HighestLocation = 0
            iLowestLocation = 0
            iHighestLocation = 0

            ' Each stored nozzle location is relative; here it becomes an absolute drawing x,
            ' offset by XShell, or by WeirPlateVerticalOffset for "K" shells. The loop after the
            ' Nozzles call subtracts the same amounts again.
            For ipt = 0 To m_DataSource.colShellNozzles.Count - 1
                ShellNozzle = m_DataSource.colShellNozzles(ipt)
                If m_DataSource.Exchanger.ShellType = "K" Then
                    ShellNozzle.Location = WeirPlateVerticalOffset + ShellNozzle.Location

                Else
                    ShellNozzle.Location = XShell + ShellNozzle.Location

                End If

                If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                    ShellNozzle.Location = ShellNozzle.Location - m_DataSource.ExchTubes.TubeLength + 3 * m_DataSource.StationaryHeadCylinder.Diameter
                End If

                ' Nozzles welded to a cone take no part in the extreme search, so cone nozzles
                ' never set ShellNozMinLocation or ShellNozMaxLocation.
                If ShellNozzle.Location < LowestLocation And ShellNozzle.WeldedTo <> mEnums.eNozzleWeldedTo.eNWCone Then
                    LowestLocation = ShellNozzle.Location
                    iLowestLocation = ipt
                End If

                If ShellNozzle.Location > HighestLocation And ShellNozzle.WeldedTo <> mEnums.eNozzleWeldedTo.eNWCone Then
                    HighestLocation = ShellNozzle.Location
                    iHighestLocation = ipt
                End If

            Next
            ' The minimum is the far edge of the lowest nozzle plus half a baffle thickness, and
            ' the maximum is the near edge of the highest nozzle minus half a baffle. Example:
            ' location 800, diameter 200, baffle 10 gives 800 + 100 + 5 = 905. With no nozzles
            ' these ByRef values keep what the caller passed.
            ShellNozMinLocation = (m_DataSource.colShellNozzles(iLowestLocation).Location _
               + (m_DataSource.colShellNozzles(iLowestLocation).Diameter / 2)) _
               + (m_DataSource.ExchBaffles.Thickness / 2)

            ShellNozMaxLocation = (m_DataSource.colShellNozzles(iHighestLocation).Location _
               - (m_DataSource.colShellNozzles(iHighestLocation).Diameter / 2)) _
               - (m_DataSource.ExchBaffles.Thickness / 2)


            'EXCEPTION FOR CUTS......... need to ensure that extreme leftmost and extreme rightmost nozzles
            'Don't go under the 'BREAK' ( eg. they are  to the right of the cut )
            If (m_DataSource.Exchanger.ShellType = "E" Or m_DataSource.Exchanger.ShellType = "I" Or m_DataSource.Exchanger.ShellType = "J") _
                And Cut And (m_DataSource.colShellNozzles(iHighestLocation).Location > CutLength) Then
                ' For "E", "I" and "J" shells the whole removed length lies before the highest
                ' nozzle, so it moves left by CutLength. For "G" and "H" the threshold is 0.75 of
                ' CutLength and the shift is CutLength \ 2, an integer division: 1001 rounds to
                ' 1000, giving 500.
                m_DataSource.colShellNozzles(iHighestLocation).Location = m_DataSource.colShellNozzles(iHighestLocation).Location - CutLength
                SkipNozzleNo(iHighestLocation) = True

            ElseIf (m_DataSource.Exchanger.ShellType = "G" Or m_DataSource.Exchanger.ShellType = "H") _
                And Cut And (m_DataSource.colShellNozzles(iHighestLocation).Location > (CutLength * 0.75)) Then
                m_DataSource.colShellNozzles(iHighestLocation).Location = m_DataSource.colShellNozzles(iHighestLocation).Location - CutLength \ 2
                SkipNozzleNo(iHighestLocation) = True
            Else
                SkipNozzleNo(iHighestLocation) = False
            End If

            If Cut Then
                ' For every shell type on a cut drawing, any other nozzle past 0.75 of CutLength
                ' that is neither the lowest nor on a cone moves left by half the cut.
                ' SkipNozzleNo records which nozzles moved so that exactly those shifts can be
                ' reversed.
                For ipt = 0 To m_DataSource.colShellNozzles.Count - 1
                    ShellNozzle = m_DataSource.colShellNozzles(ipt)
                    If ipt <> iHighestLocation Then
                        If ipt <> iLowestLocation And _
                           ShellNozzle.Location > (CutLength * 0.75) And _
                           ShellNozzle.WeldedTo <> mEnums.eNozzleWeldedTo.eNWCone Then
                            ShellNozzle.Location = ShellNozzle.Location - CutLength \ 2
                            SkipNozzleNo(ipt) = True
                        Else
                            SkipNozzleNo(ipt) = False
                        End If
                    End If
                Next
            End If


            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                DShellNozzleOffSet = m_DataSource.StationaryHeadCylinder.Diameter / 2 + m_DataSource.StationaryHeadCylinder.Thickness
                ' The next free function number, one above the highest already used in the
                ' collection, is passed to Nozzles. D/M shells place their nozzles on the
                ' stationary head cylinder, all others on the shell cylinder.
                ShellNozzleNo = CShort(Utils.GetHighestFunctionNumberUsed(m_DataSource.colShellNozzles) + 1)

                Nozzles(0, m_DataSource.colShellNozzles.Count, m_DataSource.colShellNozzles, m_DataSource, m_DataSource.Exchanger, _
                    m_DataSource.StationaryHeadCylinder, "S", 1, m_DataSource.Exchanger.ShellType, NozzleHeight, Gap, colEnv, iEnvCount, "Shell ", 1, ShellNozzleNo)
            Else
                DShellNozzleOffSet = CSng(m_DataSource.ShellCylinder.Diameter / 2 + m_DataSource.ShellCylinder.Thickness)
                ShellNozzleNo = CShort(Utils.GetHighestFunctionNumberUsed(m_DataSource.colShellNozzles) + 1)
                Nozzles(0, m_DataSource.colShellNozzles.Count, m_DataSource.colShellNozzles, m_DataSource, m_DataSource.Exchanger, _
                    m_DataSource.ShellCylinder, "S", 1, m_DataSource.Exchanger.ShellType, NozzleHeight, Gap, colEnv, iEnvCount, "Shell ", 1, ShellNozzleNo)
            End If

            ' This reverses the absolute offset applied before drawing, in the same order of
            ' terms, so only the cut shifts remain to be undone.
            For Each ShellNozzle In m_DataSource.colShellNozzles
                If m_DataSource.Exchanger.ShellType = "K" Then
                    ShellNozzle.Location = ShellNozzle.Location - WeirPlateVerticalOffset
                Else
                    ShellNozzle.Location = ShellNozzle.Location - XShell
                End If
                If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                    ShellNozzle.Location = ShellNozzle.Location + m_DataSource.ExchTubes.TubeLength - 3 * m_DataSource.StationaryHeadCylinder.Diameter
                End If

            Next

            ' The highest nozzle gets back exactly the amount it lost: the full CutLength for
            ' E/I/J, or CutLength \ 2 for G/H. The cut shift is therefore cancelled with the same
            ' rounded value.
            If SkipNozzleNo(iHighestLocation) And (m_DataSource.Exchanger.ShellType = "E" Or m_DataSource.Exchanger.ShellType = "I" Or m_DataSource.Exchanger.ShellType = "J") Then
                'If it is removed then add the length so that distance between nozzle and cut remains same
                m_DataSource.colShellNozzles(iHighestLocation).Location = m_DataSource.colShellNozzles(iHighestLocation).Location + CutLength
            End If

            If SkipNozzleNo(iHighestLocation) And (m_DataSource.Exchanger.ShellType = "G" Or m_DataSource.Exchanger.ShellType = "H") Then
                'If it is removed then add the length so that distance between nozzle and cut remains same
                m_DataSource.colShellNozzles(iHighestLocation).Location = m_DataSource.colShellNozzles(iHighestLocation).Location + CutLength \ 2
            End If

            ' The highest index is excluded here because the two checks above already restored it;
            ' every other flagged nozzle regains CutLength \ 2, so the collection ends with its
            ' original relative locations.
            If Cut Then
                For ipt = 0 To m_DataSource.colShellNozzles.Count - 1
                    ShellNozzle = m_DataSource.colShellNozzles(ipt)
                    If SkipNozzleNo(ipt) And ipt <> iHighestLocation Then
                        ShellNozzle.Location = ShellNozzle.Location + CutLength \ 2
                    End If
                Next
            End If

        End If


        'Refine Supports Locations Based on Shell Nozzle locations
        If m_DrawingFlags.Mechanical Then
            ' In mechanical mode the support locations are recalculated from nozzles, flanges and
            ' inlet/outlet cones and cylinders before they are placed; this runs whether or not
            ' the shell has nozzles.
            MechanicalGeometry.CalculateSupportLocations(m_DataSource.colSupports, _
                                      m_DataSource.Exchanger, _
                                      m_DataSource.ShellCylinder, _
                                      m_DataSource.colShellNozzles, _
                                      m_DataSource.colFlanges, _
                                      m_DataSource.ShellInletCone, _
                                      m_DataSource.ShellOutletCone, _
                                      m_DataSource.ShellInletCylinder, _
                                      m_DataSource.ShellOutletCylinder)
        End If
        ' Only the first two supports are converted to absolute x: "K" shells offset them by
        ' chevron heights, the weir offset or the flow momentum offset depending on where they are
        ' welded, and all others by XShell. The second support also comes back by CutLength to
        ' reach the shortened far end.
        If m_DataSource.colSupports.Count > 0 Then
            If m_DataSource.Exchanger.ShellType = "K" And m_DataSource.colSupports(0).WeldedTo = mEnums.eSupportWeldedTo.sShellInlet Then
                m_DataSource.colSupports(0).Location = m_DataSource.colSupports(0).Location + hOutletChevron
            ElseIf m_DataSource.Exchanger.ShellType = "K" And m_DataSource.colSupports(0).WeldedTo = mEnums.eSupportWeldedTo.sShellInletPort Then
                m_DataSource.colSupports(0).Location = m_DataSource.colSupports(0).Location + WeirPlateVerticalOffset
            Else
                m_DataSource.colSupports(0).Location = m_DataSource.colSupports(0).Location + XShell
            End If
        End If
        If m_DataSource.colSupports.Count > 1 Then
            If m_DataSource.Exchanger.ShellType = "K" And m_DataSource.colSupports(1).WeldedTo = mEnums.eSupportWeldedTo.sShellOutlet Then
                m_DataSource.colSupports(1).Location = m_DataSource.colSupports(1).Location + hInletChevron
            ElseIf m_DataSource.Exchanger.ShellType = "K" And m_DataSource.colSupports(1).WeldedTo = mEnums.eSupportWeldedTo.sShellOutletPort Then
                m_DataSource.colSupports(1).Location = m_DataSource.colSupports(1).Location + dFlowMomentumOffset
            Else
                m_DataSource.colSupports(1).Location = m_DataSource.colSupports(1).Location + XShell - CutLength
            End If
        End If

        If m_DataSource.colSupports.Count > 0 Then
            ' The absolute support positions go into the dimension arrays and XLocation before the
            ' stored Location is converted back to relative further down.
            Dim2(7) = m_DataSource.colSupports(0).Location
            Dim1(8) = m_DataSource.colSupports(0).Location

            m_DataSource.colSupports(0).XLocation = m_DataSource.colSupports(0).Location

        End If
        If m_DataSource.colSupports.Count > 1 Then
            Dim2(8) = m_DataSource.colSupports(1).Location
            m_DataSource.colSupports(1).XLocation = m_DataSource.colSupports(1).Location
        End If

        ' Supports are drawn only for horizontal units or in mechanical mode; otherwise SuppHeight
        ' is reported as zero.
        If m_DataSource.Exchanger.Horizontal Or m_DrawingFlags.Mechanical Then
            'Draw supports
            Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
            SupportNo = 0
            For Each Support In m_DataSource.colSupports
                SupportNo = SupportNo + 1
                Support.FontSize = FontSize
                Support.CurrentFont = fFont
                Support.ActualLocation = Support.Location
                Support.SupportNumber = SupportNo
                Support.Cylinder = m_DataSource.ShellCylinder
                AP4 = Support
                With AP4
                    If m_DataSource.Exchanger.Horizontal Then
                        ' Horizontal units name only supports 1 and 2 (fixed then sliding saddle);
                        ' a third or later support keeps whatever Identification it already had.
                        Select Case SupportNo
                            Case 1
                                .Identification = "Saddle support fixed"
                            Case 2
                                .Identification = "Saddle support sliding"
                        End Select
                    Else
                        .Identification = "Vertical support " & SupportNo
                    End If

                    .Draw((Support.Location), 0)
                    If SupportNo = 1 Then
                        ' SuppHeight comes from the first support only, as its negated standout
                        ' converted to Short, so a fractional standout is rounded.
                        SuppHeight = CShort(-Support.Standout)
                    End If
                End With
            Next
        Else
            SuppHeight = 0
        End If


        'Setting the original value.
        If m_DataSource.colSupports.Count > 0 Then
            If m_DataSource.Exchanger.ShellType = "K" And m_DataSource.colSupports(0).WeldedTo = mEnums.eSupportWeldedTo.sShellInlet Then
                m_DataSource.colSupports(0).Location = m_DataSource.colSupports(0).Location - hOutletChevron
            ElseIf m_DataSource.Exchanger.ShellType = "K" And m_DataSource.colSupports(0).WeldedTo = mEnums.eSupportWeldedTo.sShellInletPort Then
                m_DataSource.colSupports(0).Location = m_DataSource.colSupports(0).Location - WeirPlateVerticalOffset
            Else
                m_DataSource.colSupports(0).Location = m_DataSource.colSupports(0).Location - XShell
            End If
        End If

        If m_DataSource.colSupports.Count > 1 Then
            If m_DataSource.Exchanger.ShellType = "K" And m_DataSource.colSupports(1).WeldedTo = mEnums.eSupportWeldedTo.sShellOutlet Then
                m_DataSource.colSupports(1).Location = m_DataSource.colSupports(1).Location - hInletChevron
            ElseIf m_DataSource.Exchanger.ShellType = "K" And m_DataSource.colSupports(1).WeldedTo = mEnums.eSupportWeldedTo.sShellOutletPort Then
                m_DataSource.colSupports(1).Location = m_DataSource.colSupports(1).Location - dFlowMomentumOffset
            Else
                m_DataSource.colSupports(1).Location = m_DataSource.colSupports(1).Location - XShell + CutLength
            End If
        End If

        ' Shell dimensions are drawn here only when the mechanical drawing shows no baffles,
        ' either because internals are off or because there are none.
        If m_DrawingFlags.Mechanical And m_DrawingFlags.DrawDimensions And (Not m_DrawingFlags.DrawInternals Or m_DataSource.ExchBaffles.Number = 0) Then

            DimensionShellID(m_DataSource.ShellCylinder, m_DataSource.colShellNozzles, fFont, FontSize, XShell, fScale, m_DataSource.InletTubeSheet.Bellows)
        End If


        'Move back to regular origin.
        If m_DataSource.Exchanger.ShellType = "K" And Not m_DataSource.Exchanger.FloatingHead Then
            If m_DrawingFlags.Mechanical Then
                If m_DataSource.ShellInletCylinder.Diameter > 0.0001 Then
                    Utils.ChangeOrigin(0, -(m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness - m_DataSource.ShellInletCylinder.Diameter - 2 * m_DataSource.ShellInletCylinder.Thickness) / 2)
                ElseIf m_DataSource.StationaryHeadCylinder.Diameter > 0.0001 Then
                    'If the Stationary Head Cylinder has been given and we are creating the Kettle
                    'Therefore need to center against this component ( All nozzles etc. will have been
                    'positioned on this component Not above - which is now NOTHING.
                    Utils.ChangeOrigin(0, (m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness - m_DataSource.StationaryHeadCylinder.Diameter - 2 * m_DataSource.StationaryHeadCylinder.Thickness) / 2)
                End If
            Else
                Utils.ChangeOrigin(0, -(m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness - m_DataSource.StationaryHeadCylinder.Diameter - 2 * m_DataSource.StationaryHeadCylinder.Thickness) / 2)
            End If
        End If

        If Cut Then
            ' ipt becomes the direction sign of the break marker slant, flipped when the inlet is
            ' drawn on the left.
            If m_DrawingFlags.DrawInletOnLeft Then
                ipt = -1
            Else
                ipt = 1
            End If
            Dim k As Short
            ' "G", "H", "I" and "J" shells get two break markers, at the quarter and three-quarter
            ' points (Position 1 and 2); all others get one, at the midpoint (Position 0).
            If m_DataSource.Exchanger.ShellType = "G" Or m_DataSource.Exchanger.ShellType = "H" Or _
               m_DataSource.Exchanger.ShellType = "I" Or m_DataSource.Exchanger.ShellType = "J" Then
                Lines = 1
                k = 2
            Else
                Lines = 0
                k = 0
            End If
            For i = Lines To k
                ' The four points form a slanted strip across the shell, reaching XSize/50 beyond
                ' each wall. Example: Position 1000, XSize 3000, ipt 1, diameter 500 gives x 1100
                ' and 1060 at y -310, and x 900 and 940 at y 310.
                X(0) = CSng(Position(i) + ipt * XSize / 30)
                Y(0) = CSng(-m_DataSource.ShellCylinder.Diameter / 2 - XSize / 50)
                X(1) = CSng(Position(i) + ipt * XSize / 50)
                Y(1) = Y(0)
                X(2) = CSng(Position(i) - ipt * XSize / 30)
                Y(2) = CSng(m_DataSource.ShellCylinder.Diameter / 2 + XSize / 50)
                X(3) = CSng(Position(i) - ipt * XSize / 50)
                Y(3) = Y(2)

                ' The strip is filled white first so that it masks the shell lines beneath it;
                ' then the two long edges are drawn as lines with the normal pen.
                If Details.DXF Then
                    Details.Drawing.ObjectSelect(21)
                    Utils.DrawPolygon(4, X, Y)
                Else
                    Details.Drawing.ObjectSelect(Details.Pens.WhitePen)
                    Details.Drawing.ObjectSelect(Details.Pens.WhiteBrush)
                    Utils.DrawPolygon(4, X, Y)
                    Details.Drawing.ObjectSelect(Details.Pens.NewPen)

                End If

                Utils.DrawLine(CSng(1 * X(2)), CSng(1 * Y(2)), CSng(1 * X(1)), CSng(1 * Y(1)))
                Utils.DrawLine(CSng(1 * X(0)), CSng(1 * Y(0)), CSng(1 * X(3)), CSng(1 * Y(3)))
            Next

            Details.Drawing.ObjectSelect(Details.Pens.BoldPen)
        End If

        'Draw dimensions
        If m_DataSource.Exchanger.ShellType <> "G" And
            m_DataSource.Exchanger.ShellType <> "H" And
            m_DataSource.Exchanger.ShellType <> "K" And
            m_DataSource.Exchanger.ShellType <> "X" And
            m_DataSource.ExchBaffles.Present And
            m_DataSource.ExchBaffles.Number > 0 Then

            ' The inlet end length is measured from the tube start to the baffle-side limit of the
            ' lowest nozzle, and the outlet end is the rest of the tube after the baffle pitches.
            ' Example: 905 - 95 = 810, then 6000 - 810 - 10*500 = 190.
            Dim dInlet As Single = ShellNozMinLocation - TubeStart
            Dim dOutlet As Single = m_DataSource.ExchTubes.TubeLength - dInlet - (m_DataSource.ExchBaffles.Number - 1) * m_DataSource.ExchBaffles.Pitch

            m_DataSource.ExchDim.InletEndLength = Utils.RoundUpToNearestFraction(dInlet)
            m_DataSource.ExchDim.OutletEndLength = Utils.RoundUpToNearestFraction(dOutlet)

            ' The end spaces take off the tubesheet width, the tube projection and half a baffle
            ' thickness at each end before rounding.
            m_DataSource.ExchDim.InletEndSpace = Utils.RoundUpToNearestFraction(CSng(dInlet - m_DataSource.InletTubeSheet.Width - m_DataSource.ExchTubes.TubeProjectionInlet - 0.5 * m_DataSource.ExchBaffles.Thickness))
            m_DataSource.ExchDim.OutletEndSpace = Utils.RoundUpToNearestFraction(CSng(dOutlet - m_DataSource.OutletTubesheet.Width - m_DataSource.ExchTubes.TubeProjectionOutlet - 0.5 * m_DataSource.ExchBaffles.Thickness))

            ' With a floating head every end value is reduced by GapSpace; a support plate then
            ' replaces the outlet end space with dOutlet less the plate distance and one baffle
            ' thickness.
            If m_DataSource.Exchanger.FloatingHead Then
                m_DataSource.ExchDim.InletEndLength = Utils.RoundUpToNearestFraction(CSng(m_DataSource.ExchDim.InletEndLength - GapSpace))
                m_DataSource.ExchDim.OutletEndLength = Utils.RoundUpToNearestFraction(CSng(m_DataSource.ExchDim.OutletEndLength - GapSpace))
                m_DataSource.ExchDim.InletEndSpace = Utils.RoundUpToNearestFraction(CSng(m_DataSource.ExchDim.InletEndSpace - GapSpace))
                m_DataSource.ExchDim.OutletEndSpace = Utils.RoundUpToNearestFraction(CSng(m_DataSource.ExchDim.OutletEndSpace - GapSpace))
                If m_DataSource.ExchBaffles.SupportPlate Then
                    m_DataSource.ExchDim.OutletEndSpace = Utils.RoundUpToNearestFraction(CSng(dOutlet - m_DataSource.ExchBaffles.SupportPlateDistance - m_DataSource.ExchBaffles.Thickness))
                End If
            End If

            ' Mechanical becomes -1 (True) when either derived end length differs from the given
            ' one by more than 0.0001; otherwise it stays 0.
            m_DataSource.ExchDim.Mechanical = 0
            If Abs(m_DataSource.ExchDim.InletEndLength - m_DataSource.ExchDim.GivenInletEndLength) > 0.0001 Then
                m_DataSource.ExchDim.Mechanical = -1

            End If
            If Abs(m_DataSource.ExchDim.OutletEndLength - m_DataSource.ExchDim.GivenOutletEndLength) > 0.0001 Then
                m_DataSource.ExchDim.Mechanical = -1

            End If
        Else
            m_DataSource.ExchDim.Mechanical = 0

        End If
        ' The chevron heights left by the kettle drawing are passed back to the caller through
        ' Dim1; for other shell types they are zero.
        Dim1(41) = hOutletChevron
        Dim1(42) = hInletChevron

        ' Clears the local references to the components and the drawing flags once drawing is
        ' complete.
        Ap = Nothing
        AP1 = Nothing
        AP2 = Nothing
        AP3 = Nothing
        AP4 = Nothing
        m_DrawingFlags = Nothing
    End Sub


End Module
