' Draws the shell side of a kettle exchanger along the X axis: front tubesheet or flange, inlet
' cylinder, inlet cone, kettle body, outlet cone, outlet cylinder and outlet tubesheet. A running
' X position is handed from one component's Draw call to the next and returned to the caller
' through the ByRef Xbeg. Along the way the Dim1 and Dim2 arrays collect X positions and
' half-diameters for later dimensioning. SPDrawingFlags chooses between a mechanical drawing and
' an outline drawing; the mechanical drawing shows the body as a box or bellows and records
' weights and envelope entries. Vertical shifts through Utils.ChangeOrigin let the larger kettle
' body sit off-centre from the smaller end parts.
Imports STDrawings = LorreVio.SharedClass
Imports System.Drawing
Imports ATVDrawUtils
Imports System.Windows.Forms

Partial Module DrawSubroutines

#Region "Private Subs And Functions"

    ''' <summary>
    ''' Every argument is ByRef, so the caller receives the updated Xbeg, the start positions
    ''' XShell, XCone1, XCone2, XCyl1 and XCyl2, and the filled Dim1/Dim2 slots. Both arrays must
    ''' reach index 40.
    ''' </summary>
    Private Sub DrawKettle(ByRef Xbeg As Single, ByRef m_DataSource As SPDataset, ByRef XShell As Single, ByRef XCone1 As Single, ByRef XCone2 As Single, _
                           ByRef XCyl1 As Single, ByRef XCyl2 As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef NozzleHeight As Single, _
                           ByRef Gap As Short, ByRef Cut As Boolean, ByRef CutLength As Single, ByRef NumCut As Short, ByRef GapSpace As Short, ByRef colEnv As Generic.Dictionary(Of String, SPEnvelope), ByRef iEnvCount As Short)
        ' Draw a Kettle starting at the front tubesheet and returning to the point on 
        ' the centreline at the end of the kettle. The reference point is taken as the
        ' centreline of the tubesheet however for a floating head the  heat exchanger reference
        ' is where the shell joins the tubesheet.
        ' Y origin is on center line but X origin varies. It is at whatever "0" of XREF is.
        Dim FlangeX As Single
        Dim CylinderLength As Single
        Dim NextOrigin As Single
        Dim Xcyl As SPCylinder
        Dim tempFlange As SPFlange
        ' Holds the inlet cylinder length so the outline path can later step FlangeX back by it.
        Dim Length As Single

        With m_DataSource
            ' Each part is held as _ISPComponent so each can be given an Identification and drawn
            ' the same way with Draw(x, y).
            Dim tubesheet1 As _ISPComponent 'SPTubesheet
            Dim tubesheet2 As _ISPComponent 'SPTubesheet
            Dim xinletCylinder As _ISPComponent 'SPCylinder
            Dim xoutletCylinder As _ISPComponent 'SPCylinder
            Dim xinletCone As _ISPComponent 'SPCone
            Dim xoutletCone As _ISPComponent 'SPCone
            Dim ShellCylinder As _ISPComponent 'SPCylinder
            Dim DrawSpecial As _ISPDrawSpecial 'SPTubesheet
            tubesheet1 = .InletTubeSheet
            tubesheet2 = .OutletTubesheet
            xinletCylinder = .ShellInletCylinder
            xoutletCylinder = .ShellOutletCylinder
            xinletCone = .ShellInletCone
            xoutletCone = .ShellOutletCone
            ShellCylinder = .ShellCylinder
            ' The shell cylinder is also viewed as _ISPDrawSpecial to read its fill settings.
            DrawSpecial = .ShellCylinder  'use to draw fillets
            Dim Flags As SPDrawingFlags = Details.DrawingFlags
            If DrawSpecial.Filled Then
                ' The fill point sits on the centreline at mid-length of the visible shell; a
                ' shell of 4000 with CutLength 1000 puts it at Xbeg + 1500.
                Utils.AddFillDetails(Xbeg + 0.5 * (.ShellCylinder.Length - CutLength), 0, DrawSpecial.FillColour)
            End If
            'Draw Baffles first - to make sure they are not overlapped by Cylinder and Tubesheet
            If Flags.DrawInternals = True Then
                ' Baffles go on their own DXF layer. The layer is reset to the physical-unit layer
                ' right after, so later parts do not land on the baffle layer.
                Details.Drawing.DXFLayer = Details.DXFLayer(STDrawings.eDXFLayer.dxfBaffle1)
                If .ExchBaffles.BaffleProperties.Count > 0 Then
                    DrawBaffles(.KettleCylinder, .ExchBaffles, NumCut, Xbeg)
                End If
                Details.Drawing.DXFLayer = Details.DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            End If
            'Draw the tubesheet at the front
            If .Exchanger.FrontType = "N" Then
                'Draw the tubesheet at the front - Unflanged
                Xbeg -= ((GapSpace))
                ' For front type "N" the start is pulled back by GapSpace and nothing is drawn at
                ' the front. The front half-height comes from the stationary head cylinder.
                Dim1(39) = 0.5 * .StationaryHeadCylinder.Diameter ' Next sub will use shell...
            Else
                ' assume two tubesheets even though only one will be illustrated
                If .Exchanger.FloatingHead = True Then
                    ' Dim1(32) and Dim2(32) bracket the front flange, read before and after
                    ' DrawFlange.
                    Dim1(32) = Xbeg
                    If Flags.Mechanical = False Then
                        ' In outline mode the flange bore is set to the stationary head's outer
                        ' diameter, which is its diameter plus two thicknesses.
                        .colFlanges("SHELL_AT_INLET_TUBESHEET").InsideDiameter = .StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness
                    End If
                    ' The flange's own cylinder is swapped for the stationary head cylinder only
                    ' for the DrawFlange call and then put back. This leaves the stored flange
                    ' holding its original cylinder.
                    tempFlange = .colFlanges("SHELL_AT_INLET_TUBESHEET")
                    Xcyl = tempFlange.Cylinder
                    tempFlange.Cylinder = .StationaryHeadCylinder
                    DrawFlange(.colFlanges("SHELL_AT_INLET_TUBESHEET"), Xbeg, 0, True, ("Shell flange at inlet tubesheet"), STDrawings.eSPProcessSide.pShellside)
                    tempFlange.Cylinder = Xcyl
                    Xcyl = Nothing
                    Dim2(32) = Xbeg
                    Dim1(39) = 0.5 * .colFlanges("SHELL_AT_INLET_TUBESHEET").Diameter
                Else
                    ' Fixed front tubesheet: its X position is recorded around its Draw call.
                    Dim1(32) = Xbeg
                    If Flags.DimensionToTubeSheet = True Then
                        Dim2(5) = Xbeg
                    End If
                    With tubesheet1

                        .Identification = "Inlet tubesheet"
                        .Draw(Xbeg, 0)
                    End With
                    If Flags.DimensionToTubeSheet = True Then
                        ' These slots are set one tubesheet width back from the current Xbeg.
                        Dim1(7) = Xbeg - .InletTubeSheet.Width
                        Dim1(2) = Xbeg - .InletTubeSheet.Width
                        Dim1(9) = Xbeg - .InletTubeSheet.Width
                    End If
                    Dim1(11) = Xbeg - .InletTubeSheet.Width
                    Dim2(32) = Xbeg
                    ' In every front branch Dim1(39) ends up holding the half diameter of the
                    ' front part.
                    Dim1(39) = 0.5 * .InletTubeSheet.Diameter
                End If
            End If
            ' Draw the Kettle1 Shell
            If Flags.Mechanical = False Then
                ' In outline mode FlangeX marks the end of the visible shell, Xbeg plus shell
                ' length less CutLength. One outline edge is drawn from Xbeg to FlangeX at the
                ' stationary head's outer radius on the negative Y side.
                FlangeX = Xbeg + .ShellCylinder.Length - CutLength
                Utils.DrawLine(Xbeg, -.StationaryHeadCylinder.Thickness - .StationaryHeadCylinder.Diameter / 2, FlangeX, -(.StationaryHeadCylinder.Diameter / 2 + .StationaryHeadCylinder.Thickness))
            End If
            ' XShell and Dim1(40) record where the shell run starts; in mechanical mode XShell is
            ' set again after the inlet cone.
            XShell = Xbeg
            Dim1(40) = Xbeg
            Length = .ShellInletCylinder.Length
            'Draw inlet cylinder
            CylinderLength = .ShellInletCylinder.Length
            XCyl1 = Xbeg
            xinletCylinder.Identification = "Shell inlet cylinder"
            .ShellInletCylinder.ProcessSide = STDrawings.eSPProcessSide.pShellside
            xinletCylinder.Draw(Xbeg, 0)
            Dim1(35) = Xbeg
            If .ShellInletCylinder.Diameter > 0.0001 Then
                ' Y is shifted by the difference of outer radii, so one outer edge of the body
                ' lines up with the inlet cylinder, or with the stationary head if no inlet
                ' diameter is set. For example, a body of 1000 + 2×10 and an inlet of 600 + 2×8
                ' give (1020 − 616)/2 = 202.
                Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .ShellInletCylinder.Diameter - 2 * .ShellInletCylinder.Thickness) / 2)
            ElseIf .StationaryHeadCylinder.Diameter > 0.0001 Then
                Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .StationaryHeadCylinder.Diameter - 2 * .StationaryHeadCylinder.Thickness) / 2)
            End If
            If .ShellInletCone.Length < 0.0001 Then
                If .ShellInletCone.Angle > 0.001 Then
                    ' A cone with no length but a positive angle gets its length from the
                    ' diameters and the angle in degrees. Diameters 1000 and 600 at 30° give 400 /
                    ' tan 30° ≈ 692.8; with no angle the length is left as it was.
                    .ShellInletCone.Length = ((.ShellInletCone.LargeDiameter - .ShellInletCone.Diameter) / Math.Tan(Pi * .ShellInletCone.Angle / 180))
                End If
            End If

            xinletCone.Identification = "Shell inlet cone"
            .ShellInletCone.ProcessSide = STDrawings.eSPProcessSide.pShellside
            ' XCone1 is the cone's start X, taken before Draw.
            XCone1 = Xbeg
            xinletCone.Draw(Xbeg, 0)
            NextOrigin = .ShellInletCone.Length
            If Flags.Mechanical = True Then XShell = Xbeg
            If .Exchanger.FloatingHead = True Then
                'Floating Head Exchanger Draw flanges at front 
                If Flags.Mechanical = True Then
                    Dim1(34) = Xbeg
                    ' Mechanical mode draws the whole body here. With bellows on the inlet
                    ' tubesheet, DrawShellWithBellows draws it and Xbeg is then advanced
                    ' explicitly by the visible shell length.
                    If .InletTubeSheet.Bellows Then
                        DrawShellWithBellows(Xbeg, m_DataSource, CutLength)
                        Xbeg = Xbeg + .ShellCylinder.Length - CutLength
                    Else
                        Utils.DrawBox(Xbeg, .ShellCylinder.Length - CutLength, .ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness)
                    End If
                    Dim2(34) = Xbeg
                    ' Volume and dry weight are added into the exchanger totals, so drawing the
                    ' same exchanger twice counts the shell twice. A density near zero adds the
                    ' shell to the weight message.
                    .Exchanger.Weights.ShellsideVolume = .Exchanger.Weights.ShellsideVolume + ShellCylinder.InternalVolume
                    .Exchanger.Weights.DryWeight = .Exchanger.Weights.DryWeight + ShellCylinder.ComponentWeight
                    If ShellCylinder.Density < 0.0001 Then
                        Utils.AddToWeightMessage(.Exchanger, "Shell Cylinder")
                    End If
                    ' The envelope entry spans from Xbeg back by the visible shell length, with
                    ' its Y limits at plus and minus the outer radius.
                    Utils.AddDetailsToEnvelope(colEnv, Xbeg - .ShellCylinder.Length + CutLength, Xbeg, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                                               -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, "Shell cylinder", _
                                               .ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness, .ShellCylinder.OverallLength, ShellCylinder.InternalVolume, _
                                               ShellCylinder.ComponentWeight, "", ShellCylinder.ComponentName)
                    FlangeX = Xbeg
                Else
                    ' In outline mode only the opposite edge is drawn, at the body's outer radius
                    ' on the positive Y side, up to the FlangeX set earlier.
                    Utils.DrawLine(Xbeg, .ShellCylinder.Thickness + .ShellCylinder.Diameter / 2, FlangeX, .ShellCylinder.Thickness + .ShellCylinder.Diameter / 2)
                End If
            Else
                ' not a floating head
                'This call is to allow for flanged tubesheets
                If Flags.Mechanical = True Then
                    Dim1(34) = Xbeg
                    If .InletTubeSheet.Bellows Then
                        DrawShellWithBellows(Xbeg, m_DataSource, CutLength)
                        Xbeg = Xbeg + .ShellCylinder.Length - CutLength
                    Else
                        Utils.DrawBox(Xbeg, .ShellCylinder.Length - CutLength, .ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness)
                    End If
                    Dim2(34) = Xbeg
                    .Exchanger.Weights.ShellsideVolume = .Exchanger.Weights.ShellsideVolume + ShellCylinder.InternalVolume
                    .Exchanger.Weights.DryWeight = .Exchanger.Weights.DryWeight + ShellCylinder.ComponentWeight
                    If ShellCylinder.Density < 0.0001 Then
                        Utils.AddToWeightMessage(.Exchanger, "Shell Cylinder")
                    End If
                    Utils.AddDetailsToEnvelope(colEnv, Xbeg - .ShellCylinder.Length + CutLength, Xbeg, 0.5 * .ShellCylinder.Diameter + .ShellCylinder.Thickness, _
                                               -0.5 * .ShellCylinder.Diameter - .ShellCylinder.Thickness, "Shell cylinder", _
                                               .ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness, .ShellCylinder.OverallLength, ShellCylinder.InternalVolume, _
                                               ShellCylinder.ComponentWeight, "", ShellCylinder.ComponentName)
                End If
                ' Same cone-length rule as for the inlet cone.
                If .ShellOutletCone.Length < 0.0001 Then
                    If .ShellOutletCone.Angle > 0.001 Then
                        .ShellOutletCone.Length = ((.ShellOutletCone.LargeDiameter - .ShellOutletCone.Diameter) / Math.Tan(Pi * .ShellOutletCone.Angle / 180))
                    End If
                End If
                ' In outline mode the box covers only the straight body between the cones. A shell
                ' of 5000, less inlet and outlet cylinders of 300 each and cones of 600 each, with
                ' no cut, leaves 3200. FlangeX is then stepped back by the inlet cylinder length.
                If Flags.Mechanical = False Then
                    ' NOTE: if Mechanical the cylinder was drawn as well
                    Utils.DrawBox(Xbeg, .ShellCylinder.Length - .ShellInletCylinder.Length - .ShellInletCone.Length - .ShellOutletCylinder.Length - .ShellOutletCone.Length - CutLength, .ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness)
                    ' Xbeg is where the inlet tubesheet dimension origin point (ie."0" of XREF) is . Based in the origin 
                    ' becomes the centre of the tubesheet if cut is zero.
                    FlangeX = FlangeX - Length
                End If
                'Draw outlet cone
                xoutletCone.Identification = "Shell outlet cone"
                .ShellOutletCone.ProcessSide = STDrawings.eSPProcessSide.pShellside
                XCone2 = Xbeg
                xoutletCone.Draw(Xbeg, 0)
                ' This undoes the Y shift applied before the inlet cone, so the outlet cylinder
                ' and tubesheet are drawn on the original centreline.
                If .ShellInletCylinder.Diameter > 0.0001 Then
                    Utils.ChangeOrigin(0, -(.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .ShellInletCylinder.Diameter - 2 * .ShellInletCylinder.Thickness) / 2)
                ElseIf .StationaryHeadCylinder.Diameter > 0.0001 Then
                    Utils.ChangeOrigin(0, -(.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .StationaryHeadCylinder.Diameter - 2 * .StationaryHeadCylinder.Thickness) / 2)
                End If
                ' From here FlangeX, not Xbeg, carries the running X position; it is handed back
                ' through Xbeg at the end.
                FlangeX = Xbeg
                CylinderLength = .ShellOutletCylinder.Length
                XCyl2 = FlangeX
                'Draw outlet cylinder
                With xoutletCylinder

                    .Identification = "Shell outlet cylinder"
                    .Draw(FlangeX, 0)
                End With
                'Draw outlet tubesheet
                With tubesheet2

                    .Identification = "Outlet tubesheet"
                    .Draw(FlangeX, 0)
                End With
                ' Dim2(11) and Dim2(39) record the outlet tubesheet position and half diameter,
                ' matching Dim1(11) and Dim1(39) at the front.
                Dim2(11) = FlangeX
                Dim2(39) = 0.5 * .OutletTubesheet.Diameter
                ' The body offset is applied again after the outlet tubesheet. In outline mode it
                ' always uses the stationary head diameter.
                If Flags.Mechanical = True Then
                    If .ShellInletCylinder.Diameter > 0.0001 Then
                        Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .ShellInletCylinder.Diameter - 2 * .ShellInletCylinder.Thickness) / 2)
                    ElseIf .StationaryHeadCylinder.Diameter > 0.0001 Then
                        Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .StationaryHeadCylinder.Diameter - 2 * .StationaryHeadCylinder.Thickness) / 2)
                    End If
                Else
                    Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + 2 * .ShellCylinder.Thickness - .StationaryHeadCylinder.Diameter - 2 * .StationaryHeadCylinder.Thickness) / 2)
                End If
            End If
            ' Returns the end position through Xbeg. In the floating-head branch this is the shell
            ' end in mechanical mode and the outline end from the earlier FlangeX otherwise.
            Xbeg = FlangeX
            tubesheet1 = Nothing
            tubesheet2 = Nothing
            xinletCylinder = Nothing
            xoutletCylinder = Nothing
            xinletCone = Nothing
            xoutletCone = Nothing
            ShellCylinder = Nothing
            Flags = Nothing
        End With
    End Sub

#End Region


End Module
