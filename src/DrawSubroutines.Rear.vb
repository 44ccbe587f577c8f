Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Collections.Generic
Imports ATVInterfaces
Imports ATVTLDE
Imports SectionData
Imports ATVDrawUtils

Partial Module DrawSubroutines

    ''' <summary>
    ''' Draws the rear head selected by RearType, moving Xbeg along the axis and recording dimension
    ''' points in Dim1 and Dim2. In mechanical mode it also updates dry weight and shell- and
    ''' tube-side volumes. Several data source parts are changed on the way.
    ''' </summary>
    Public Sub DrawRear(ByRef Xbeg As Single, ByRef XShell As Single, ByRef m_DataSource As SPDataset, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef NozzleHeight As Single, ByRef Gap As Short, ByRef iShellLiquidOut As Short, ByRef NoOfLiquidOut As Short, ByRef TubeStart As Single, ByRef CutLength As Single, ByRef GapSpace As Short, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iEnvCount As Short, ByRef DrawAssemblyOnly As Boolean)

        Dim CLp As Single
        Dim XLiquidOut As Single
        Dim i As Single, tmpX As Single
        Dim Xoutlet As Single
        Dim tmp As String
        Dim index As Integer
        Dim y As Single 'length of outlet channel cylinder
        Dim Step1 As Single
        Dim YTubeSheetBelt As Single
        Dim XWeirPlate As Single

        Dim XTubeSheetBelt As Single
        Dim FRADIUS As Short

        Dim s As Short
        Dim j As Single
        Dim jj As Short
        Dim TEms As Single 'Temporary gap variable for midpoint elimination, Mechanical problem 125
        Dim rearZeroAngle As Single

        Dim XAxial As Single
        Dim CentreOffset As Single
        Dim AxialLimit As Single
        Dim XFloatingLimit As Single
        Dim DrawAxialInternals As Boolean
        Dim FloatingHeadFlangeEnd As Single
        Dim Dim2FloatingInternalVol As Single
        Dim BasicChannelEnd As Short

        Dim Nozz As SPNozzle
        Dim Flange As SPFlange
        Dim FlangeSizeStash As Boolean

        Dim Faceplate As _ISPComponent
        Dim FloatingDish As _ISPComponent
        Dim RearShellCylinder As _ISPComponent
        Dim VTypeOutletLargeCylinder As _ISPComponent
        Dim VTypeOutletChannelCone As _ISPComponent
        Dim VTypeOutletSmallCylinder As _ISPComponent
        Dim ChannelDishedHead As _ISPComponent
        Dim FaceplateTubesheet As _ISPComponent
        Dim backingRingFlange As _ISPComponent
        Dim FloatingHeadFlange As _ISPComponent


        Dim DrawingFlags As SPDrawingFlags
        Dim penGroup As Integer
        Dim penNumber As Integer

        With m_DataSource

            DrawingFlags = Details.DrawingFlags

            If Details.DXF = False Then
                penGroup = Details.Drawing.PenCreate(ePenStyle.Solid, 1, 0)
                penNumber = Details.Pens.BoldPen
            Else
                penGroup = 3
                penNumber = 0
            End If

            'initialise these
            Dim tempDishedHead As New SPDishedHead
            Dim Head As _ISPComponent
            Head = tempDishedHead

            FaceplateTubesheet = .OutletTubesheet
            FloatingDish = .FloatingDish
            RearShellCylinder = .RearHeadCylinder
            Faceplate = .OutletCoverPlate
            VTypeOutletLargeCylinder = .VTypeOutlet.LargeCylinder
            VTypeOutletChannelCone = .VTypeOutlet.ChannelCone
            VTypeOutletSmallCylinder = .VTypeOutlet.SmallCylinder
            ChannelDishedHead = .OutletChannelDishedHead

            i = Xbeg
            ' Dimension points start at the rear head start, so branches that do not set them
            ' leave them there.
            Dim1(Dimensions.ChannelDishedHeadEnd) = Xbeg
            Dim1(Dimensions.ChannelDishedEnd) = Xbeg
            Dim2(Dimensions.ChannelDishedEnd) = Xbeg
            Dim1(Dimensions.ChannelDishedToFlange) = Xbeg
            Dim1(Dimensions.ChannelConeEnd) = Xbeg
            Dim2(Dimensions.ChannelConeEnd) = Xbeg
            Dim1(Dimensions.InsideEndOfRearHead) = 0
            DrawAxialInternals = False

            ' And binds tighter than Or here: the branch runs for a U rear, or for a K shell with
            ' a floating head.
            If .Exchanger.RearType = "U" Or .Exchanger.ShellType = "K" And .Exchanger.FloatingHead = True Then
                'note the Xbeg of the drawn ChannelDishedHead is 25mm
                'past the end of channel
                Xbeg = Xbeg - GapSpace
                'Move the Xbeg to the end of the drawn ChannelDishedHead
                If .OutletChannelDishedHead.FlatHead = False And DrawingFlags.Mechanical = False Then Utils.DrawLine(Xbeg + .OutletChannelDishedHead.Length - 50, -(.OutletChannelDishedHead.Diameter / 2) - .OutletChannelDishedHead.Thickness, Xbeg + .OutletChannelDishedHead.Length - 50, (.OutletChannelDishedHead.Diameter / 2) + .OutletChannelDishedHead.Thickness)

                If Not .OutletChannelDishedHead.FlatHead Then
                    ChannelDishedHead.Identification = "Shell dished head"
                    ' A flat head records half its diameter as the outer extent; a dished head
                    ' records 0.
                    Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0
                Else
                    ChannelDishedHead.Identification = "Shell flat head"
                    Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0.5 * (.OutletChannelDishedHead.Diameter)
                End If
                Dim2(Dimensions.ShellRearHeadDishEnd) = Dim2(Dimensions.ShellRearHeadFlangeEnd)
                .OutletChannelDishedHead.ProcessSide = STDrawings.eSPProcessSide.pShellside
                ChannelDishedHead.Draw(Xbeg, 0)         'DISHED END OF SHELL

                If DrawingFlags.Mechanical = True Then
                    'remember Xbeg is pointing at the centre of the dished head
                    'the 1st line of information required is the Xbeg
                    'variable below which is the coordinate of the inner surface
                    ' of the channel dished head (which is a flat plate)
                    'Note that this deliberately differs
                    'from CDish_Centre, however, the same end
                    'is arrived at because of rounding and imprecise
                    'gasket thickness (0.8 for Xbeg, 1.6 for CDishCentre)
                    'In NEW mechanical drawings the values are the same.
                    Utils.ChangeOrigin(0, -(.ShellCylinder.Diameter + (2 * .ShellCylinder.Thickness) - .ShellInletCylinder.Diameter - (2 * .ShellInletCylinder.Thickness)) / 2)

                    If .Exchanger.RearType = "T" Then
                        ' FRADIUS keeps the head position so Xbeg can return to it after the
                        ' floating assembly is drawn at its own position.
                        FRADIUS = Xbeg
                        ' Floating tubesheet start is tube start plus tube length, less cut
                        ' length, tubesheet width and outlet tube projection. Example: 100 + 6000
                        ' - 0 - 50 - 3 = 6047.
                        Xbeg = TubeStart + .ExchTubes.TubeLength - CutLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet
                        ' Internals are drawn with NewPen and BoldPen is selected again
                        ' afterwards; pens are switched only when not writing DXF.
                        If Details.DXF = False Then Details.Drawing.ObjectSelect(Details.Pens.NewPen)

                        If DrawingFlags.DrawInternals Then
                            DrawFloatingAssembly(Xbeg, CLp, .Exchanger, .ExchBaffles, .ExchTubes, DrawingFlags.DrawInternals, .OutletTubesheet, .colFlanges("FLOATING_HEAD_FLANGE"), .FloatingDish, .Exchanger.FrontType, .Exchanger.RearType, .ShellCylinder, .colRearHeadNozzles, .ExchDim.FF4A, Dim2, Gap, AxialLimit, XFloatingLimit, GapSpace, colEnv, iEnvCount)
                        End If
                        ' The weir plate sits one floating dish height plus the weir clearance
                        ' past the floating tubesheet.
                        XWeirPlate = Xbeg + .FloatingDish.Height + .WeirPlate.Clearance
                        If .Exchanger.ShellType = "K" And DrawingFlags.DrawInternals Then Utils.DrawBox(XWeirPlate + Details.xAdd, .WeirPlate.Width, .WeirPlate.Diameter)
                        If Details.DXF = False Then Details.Drawing.ObjectSelect(Details.Pens.BoldPen)
                        Xbeg = FRADIUS
                    End If
                    ' Restores the origin shifted before the T-type block; the two calls must stay
                    ' equal and opposite.
                    Utils.ChangeOrigin(0, (.ShellCylinder.Diameter + (2 * .ShellCylinder.Thickness) - .ShellInletCylinder.Diameter - (2 * .ShellInletCylinder.Thickness)) / 2)

                Else 'Non Mechanical drawing
                    ' YTubeSheetBelt starts from the head end, less the head thickness, a quarter
                    ' of the diameter and the head length. Example: 5000 - 10 - 200 - 40 = 4750.
                    ' It is then reduced further below and recorded as FloatingTubesheetEnd.
                    YTubeSheetBelt = Xbeg - .OutletChannelDishedHead.Thickness - 0.25 * .OutletChannelDishedHead.Diameter - .OutletChannelDishedHead.Length

                    ' This shift and the one at the end of this Else block must stay equal and
                    ' opposite, because later drawing assumes the origin is back on the shell
                    ' centreline.
                    Utils.ChangeOrigin(0, -(.ShellCylinder.Diameter - .StationaryHeadCylinder.Diameter) / 2)

                    If .Exchanger.RearType = "T" Then
                        XTubeSheetBelt = TubeStart + .ExchTubes.TubeLength - CutLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet

                        'set the tubesheet diameter back to a small amount less than the TEMA value
                        'so that the internals are not shown (like PERUSAL drawings)
                        .OutletTubesheet.Diameter = .StationaryHeadCylinder.Diameter - (2 * Gap)


                        If DrawingFlags.DrawInternals Then
                            ' No floating head flange is passed in non-mechanical drawings; only
                            ' mechanical calls pass FLOATING_HEAD_FLANGE.
                            DrawFloatingAssembly(XTubeSheetBelt, CLp, .Exchanger, .ExchBaffles, .ExchTubes, DrawingFlags.DrawInternals, .OutletTubesheet, Nothing, .FloatingDish, .Exchanger.FrontType, .Exchanger.RearType, .StationaryHeadCylinder, .colRearHeadNozzles, .ExchDim.FF4A, Dim2, Gap, AxialLimit, XFloatingLimit, GapSpace, colEnv, iEnvCount)
                        End If
                    End If

                    'no rear head cylinder length
                    'not sure if setting this to zero should be
                    'done in the database building procedure
                    .RearHeadCylinder.Length = 0

                    If IsWeirNozzle(.colRearHeadNozzles) Then

                        ' A weir nozzle moves the point back a further 25.
                        YTubeSheetBelt = YTubeSheetBelt - 25
                    End If
                    ' Example: with 4725 and a stationary head diameter of 800, this gives 4725 -
                    ' 51 - 400 + 40 = 4314.
                    YTubeSheetBelt = YTubeSheetBelt - 51 - .StationaryHeadCylinder.Diameter / 2 + (.StationaryHeadCylinder.Diameter / 20)

                    .RearHeadCylinder.Diameter = .StationaryHeadCylinder.Diameter

                    Dim2(Dimensions.FloatingTubesheetEnd) = YTubeSheetBelt

                    'we have to use the internal diameter of
                    'the cylinder as it is the ID we want
                    'for the shell then the Thickness of the tubesheet is added
                    'to this as it is an imaginary point on
                    'which the shell weld is resting on. This will generally be the
                    'weld - unless the tubesheet is chamferred deep

                    'when the division plate tubesheet is
                    'inset the 1st dimension is Tubesheet
                    'protrusion which is thickness/2 and the second thickness/2 . the
                    'third is the Thickness/10 if either dimension is >= 15 mm.
                    'The following value derives the mid point to the highest
                    'gasket imaginary point. it records this point for
                    'inlet and outlet dimensioning in the MainFor code

                    Utils.ChangeOrigin(0, (.ShellCylinder.Diameter - .StationaryHeadCylinder.Diameter) / 2)
                End If
            ElseIf .Exchanger.RearType = "S" Or .Exchanger.RearType = "T" Then

                'NOTE THAT THIS IN THIS CASE THE CYLINDER FITS INTO THE
                'TUBESPLATE SO THE INSIDE OF THE SHELL MINUS 3mm GREETS
                'THE STUB APPV 3.4
                If .Exchanger.RearType = "T" Then
                    XLiquidOut = Xbeg

                    If DrawingFlags.Mechanical = True Then

                        'DIMENSION #21 NO MATTER WHICH WAY THE HEAD IS PLACED
                        'CHANGED THIS AS IT WAS POSITIONED ON THE WELD BEFORE
                        'IT HAS TO BE ON THE NOZZLE PREP LINE
                        DrawFlange(.colFlanges("SHELL_COVER_AT_SHELL"), Xbeg, 0.0#, Not DrawingFlags.DrawInternals, "Shell cover flange at shell", STDrawings.eSPProcessSide.pShellside)
                        'FLANGE END OF SHELL

                        'Flange is moved to left and then re-set
                        Dim1(Dimensions.ShellFlangeEnd) = Xbeg
                        Dim1(Dimensions.ShellDishedHeadEnd) = Xbeg
                        Dim2(Dimensions.ShellDishedHeadEnd) = Xbeg
                        ' Records the radius of the shell cover flange as the inside end of the
                        ' rear head.
                        Dim1(Dimensions.InsideEndOfRearHead) = 0.5 * .colFlanges("SHELL_COVER_AT_SHELL").Diameter
                        FRADIUS = Xbeg

                        Xbeg = TubeStart + .ExchTubes.TubeLength - CutLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet
                        If DrawingFlags.DrawInternals Then
                            DrawFloatingAssembly(Xbeg, CLp, .Exchanger, .ExchBaffles, .ExchTubes, DrawingFlags.DrawInternals, .OutletTubesheet, .colFlanges("FLOATING_HEAD_FLANGE"), .FloatingDish, .Exchanger.FrontType, .Exchanger.RearType, .ShellCylinder, .colRearHeadNozzles, .ExchDim.FF4A, Dim2, Gap, AxialLimit, XFloatingLimit, GapSpace, colEnv, iEnvCount)
                        Else
                            ' Without internals, CLp is still needed for the cylinder length
                            ' below. It is the tubesheet start plus tubesheet width, GapSpace,
                            ' floating head flange width and the dish end.
                            CLp = Xbeg + .OutletTubesheet.Width + GapSpace + .colFlanges("FLOATING_HEAD_FLANGE").Width + MechanicalGeometry.CalculateFloatingDishEnd(.FloatingDish)
                        End If
                    Else 'Non mechanical drawing

                        ' The shared SHELL_AT_OUTLET flange borrows the rear head cylinder and
                        ' drops its hub while drawn. Both are restored after DrawFlange, since the
                        ' flange normally belongs to the shell cylinder.
                        .colFlanges("SHELL_AT_OUTLET").InsideDiameter = .RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness)
                        Flange = .colFlanges("SHELL_AT_OUTLET")
                        FlangeSizeStash = Flange.HubAtStationaryHead
                        Flange.Cylinder = .RearHeadCylinder
                        Flange.HubAtStationaryHead = False

                        'DIMENSION #21 NO MATTER WHICH WAY THE HEAD IS PLACED
                        'CHANGED THIS AS IT WAS POSITIONED ON THE WELD BEFORE
                        'IT HAS TO BE ON THE NOZZLE PREP LINE
                        DrawFlange(.colFlanges("SHELL_AT_OUTLET"), Xbeg, 0.0#, Not DrawingFlags.DrawInternals, "Shell flange at outlet", STDrawings.eSPProcessSide.pShellside)
                        'FLANGE END OF SHELL

                        'Flange is moved to left and then re-set
                        Dim1(Dimensions.ShellFlangeEnd) = Xbeg
                        Dim1(Dimensions.ShellDishedHeadEnd) = Xbeg
                        Dim2(Dimensions.ShellDishedHeadEnd) = Xbeg

                        'Reset for Shell at Outlet
                        Flange.Cylinder = .ShellCylinder
                        Flange.HubAtStationaryHead = FlangeSizeStash

                        FRADIUS = Xbeg
                        ' In non-mechanical drawings the floating tubesheet starts FF6 + 25 past
                        ' the flange start. Example: 5000 + 300 + 25 = 5325.
                        Xbeg = XLiquidOut + .ExchDim.FF6 + 25
                        .OutletTubesheet.Diameter = .ShellCylinder.Diameter - (2 * Gap)
                        'draw tubesheet assembly if required

                        If DrawingFlags.DrawInternals Then
                            DrawFloatingAssembly(Xbeg, CLp, .Exchanger, .ExchBaffles, .ExchTubes, DrawingFlags.DrawInternals, .OutletTubesheet, Nothing, .FloatingDish, .Exchanger.FrontType, .Exchanger.RearType, .ShellCylinder, .colRearHeadNozzles, .ExchDim.FF4A, Dim2, Gap, AxialLimit, XFloatingLimit, GapSpace, colEnv, iEnvCount)
                        End If
                    End If
                    ' Returns Xbeg to the end of the shell cover flange so the cover cylinder is
                    ' drawn from there.
                    Xbeg = FRADIUS

                Else 'rear type is S

                    XLiquidOut = Xbeg

                    'Note this code for The channel is affecting the assembly,
                    'TEMA Appendix E values are implicitly overridden.
                    'Straight code should only be for .RearType = "S"
                    '1)"L" 2)"M"
                    If Not DrawingFlags.Mechanical Then
                        .colFlanges("SHELL_COVER_AT_SHELL").InsideDiameter = .RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness)
                    End If

                    'DIMENSION #21 NO MATTER WHICH WAY THE HEAD IS PLACED
                    'CHANGED THIS AS IT WAS POSITIONED ON THE WELD BEFORE
                    'IT HAS TO BE ON THE NOZZLE PREP LINE
                    DrawFlange(.colFlanges("SHELL_COVER_AT_SHELL"), Xbeg, 0.0#, Not DrawingFlags.DrawInternals, "Shell cover flange at shell", STDrawings.eSPProcessSide.pShellside)
                    'FLANGE END OF SHELL

                    'Flange is moved to left and then re-set
                    Dim1(Dimensions.ShellFlangeEnd) = Xbeg
                    Dim1(Dimensions.ShellDishedHeadEnd) = Xbeg
                    Dim2(Dimensions.ShellDishedHeadEnd) = Xbeg
                    Dim1(Dimensions.InsideEndOfRearHead) = 0.5 * .colFlanges("SHELL_COVER_AT_SHELL").Diameter
                    FRADIUS = Xbeg

                    If DrawingFlags.Mechanical Then

                        ' A density below 0.0001 counts as unset. The part is reported through the
                        ' weight message, and its metal volume is not subtracted below.
                        If FaceplateTubesheet.Density < 0.0001 Then
                            Utils.AddToWeightMessage(.Exchanger, "Outlet Tubesheet")
                        End If
                        If FloatingDish.Density < 0.0001 Then
                            Utils.AddToWeightMessage(.Exchanger, "Floating Dish")
                        End If
                        backingRingFlange = .colFlanges.Item("SPLIT_BACKING_RING")
                        ' The floating tubesheet weight is added here only when internals are not
                        ' drawn.
                        If Not DrawingFlags.DrawInternals Then
                            .Exchanger.Weights.DryWeight += FaceplateTubesheet.ComponentWeight
                        End If
                        .Exchanger.Weights.DryWeight += (backingRingFlange.ComponentWeight + FloatingDish.ComponentWeight)
                        FloatingHeadFlange = .colFlanges.Item("FLOATING_HEAD_FLANGE")
                        .Exchanger.Weights.DryWeight += FloatingHeadFlange.ComponentWeight
                        Utils.DiagnosticPrint(False, "Tubeside Volume ", .Exchanger.Weights.TubesideVolume)
                        ' The inside volumes of the floating dish and floating head flange hold
                        ' tube-side fluid. They are moved from the shell-side volume to the
                        ' tube-side volume. Example: 0.05 + 0.01 adds 0.06 to one and takes 0.06
                        ' from the other.
                        Dim2FloatingInternalVol = FloatingDish.InternalVolume + FloatingHeadFlange.InternalVolume
                        Utils.DiagnosticPrint(False, "Add Floating Assembly Volume to Tubeside Volume, Floating Dish + Floating Head Flange Inside Volume = ", Dim2FloatingInternalVol)
                        .Exchanger.Weights.TubesideVolume += Dim2FloatingInternalVol
                        Utils.DiagnosticPrint(False, "Shellside Volume ", .Exchanger.Weights.ShellsideVolume)
                        Utils.DiagnosticPrint(False, "Subtract Floating Assembly Volume from Shellside Volume, Floating Dish + Floating Head Flange Inside Volume = ", Dim2FloatingInternalVol)
                        .Exchanger.Weights.ShellsideVolume -= Dim2FloatingInternalVol

                        ' The metal volume is weight over density, and it displaces shell-side
                        ' fluid. Example: 780 / 7850 is about 0.0994. The density test keeps a
                        ' zero or unset density from dividing by zero.
                        If FaceplateTubesheet.Density > 0.0001 Then
                            Dim2FloatingInternalVol = FaceplateTubesheet.ComponentWeight / FaceplateTubesheet.Density
                            Utils.DiagnosticPrint(False, "Subtract Floating Tubesheet Volume from Shellside Volume ", Dim2FloatingInternalVol)
                            .Exchanger.Weights.ShellsideVolume -= Dim2FloatingInternalVol
                        End If

                        If FloatingDish.Density > 0.0001 Then
                            Dim2FloatingInternalVol = FloatingDish.ComponentWeight / FloatingDish.Density
                            Utils.DiagnosticPrint(False, "Subtract Floating Dish Volume from Shellside Volume ", Dim2FloatingInternalVol)
                            .Exchanger.Weights.ShellsideVolume -= Dim2FloatingInternalVol
                        End If

                        FloatingHeadFlange = .colFlanges.Item("FLOATING_HEAD_FLANGE")
                        If FloatingHeadFlange.Density > 0.0001 Then
                            Dim2FloatingInternalVol = FloatingHeadFlange.ComponentWeight / FloatingHeadFlange.Density
                            Utils.DiagnosticPrint(False, "Subtract Floating Head Flange Volume from Shellside Volume ", Dim2FloatingInternalVol)
                            .Exchanger.Weights.ShellsideVolume -= Dim2FloatingInternalVol
                        End If

                        backingRingFlange = .colFlanges.Item("SPLIT_BACKING_RING")
                        If backingRingFlange.Density > 0.0001 Then
                            Dim2FloatingInternalVol = backingRingFlange.ComponentWeight / backingRingFlange.Density
                            Utils.DiagnosticPrint(False, "Subtract Backing Ring Flange Volume from Shellside Volume ", Dim2FloatingInternalVol)
                            .Exchanger.Weights.ShellsideVolume -= Dim2FloatingInternalVol
                        End If
                    End If

                    If DrawingFlags.Mechanical And DrawingFlags.DrawInternals Then
                        ' The split backing ring ends GapSpace short of the floating tubesheet, so
                        ' it starts one ring width further back.
                        Xbeg = TubeStart + .ExchTubes.TubeLength - CutLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet - GapSpace - .colFlanges("SPLIT_BACKING_RING").Width

                        LooseFlange(Xbeg, .colFlanges("SPLIT_BACKING_RING"), .ExchDim.FF4A, Gap, .ShellCylinder)

                        backingRingFlange = .colFlanges.Item("SPLIT_BACKING_RING")
                        ' The envelope spans one ring width ending at the current Xbeg.
                        Utils.AddDetailsToEnvelope(colEnv, Xbeg - .colFlanges("SPLIT_BACKING_RING").Width, Xbeg, 0.5 * .colFlanges("SPLIT_BACKING_RING").Diameter, -0.5 * .colFlanges("SPLIT_BACKING_RING").Diameter, "Split backing ring  flange", .colFlanges("SPLIT_BACKING_RING").Diameter, 0, backingRingFlange.InternalVolume, backingRingFlange.ComponentWeight, "", backingRingFlange.ComponentName)

                        Xbeg = TubeStart + .ExchTubes.TubeLength - CutLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet

                        FaceplateTubesheet.Identification = "Floating tubesheet"
                        FaceplateTubesheet.Draw(Xbeg, 0)
                        Dim2(Dimensions.FloatingTubesheetEnd) = Xbeg
                        ' GapSpace separates the floating tubesheet from the floating head flange.
                        Xbeg = Xbeg + GapSpace
                        LooseFlange(Xbeg, .colFlanges("FLOATING_HEAD_FLANGE"), .ExchDim.FF4A, Gap, .ShellCylinder)
                        ' Kept for the S-type cylinder length check further down.
                        FloatingHeadFlangeEnd = Xbeg
                        FloatingHeadFlange = .colFlanges.Item("FLOATING_HEAD_FLANGE")
                        Utils.AddDetailsToEnvelope(colEnv, Xbeg - .colFlanges("FLOATING_HEAD_FLANGE").Width, Xbeg, 0.5 * .colFlanges("FLOATING_HEAD_FLANGE").Diameter, -0.5 * .colFlanges("FLOATING_HEAD_FLANGE").Diameter, "Floating head flange", .colFlanges("FLOATING_HEAD_FLANGE").Diameter, 0, FloatingHeadFlange.InternalVolume, FloatingHeadFlange.ComponentWeight, "", FloatingHeadFlange.ComponentName)

                        DrawFloatingDish(Xbeg, CLp, .Exchanger, .FloatingDish, .Exchanger.FrontType, .Exchanger.RearType, .ShellCylinder, .colRearHeadNozzles, Dim2, Gap, AxialLimit, XFloatingLimit, colEnv, iEnvCount)

                        FloatingDish = .FloatingDish
                        ' AddDetailsToEnvelope End of Floating dish
                        Utils.AddDetailsToEnvelope(colEnv, Xbeg, Xbeg + .FloatingDish.Height, 0.5 * .FloatingDish.Diameter, -0.5 * .FloatingDish.Diameter, "Floating dish", .FloatingDish.Diameter + (2 * .FloatingDish.Thickness), .FloatingDish.Height, FloatingDish.InternalVolume, FloatingDish.ComponentWeight, "", FloatingDish.ComponentName)

                    ElseIf DrawingFlags.Mechanical Then
                        Xbeg = TubeStart + .ExchTubes.TubeLength - CutLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet - GapSpace - .colFlanges("SPLIT_BACKING_RING").Width
                        LooseFlange(Xbeg, .colFlanges("SPLIT_BACKING_RING"), .ExchDim.FF4A, Gap, .ShellCylinder)
                        backingRingFlange = .colFlanges.Item("SPLIT_BACKING_RING")
                        Utils.AddDetailsToEnvelope(colEnv, Xbeg - .colFlanges("SPLIT_BACKING_RING").Width, Xbeg, 0.5 * .colFlanges("SPLIT_BACKING_RING").Diameter, -0.5 * .colFlanges("SPLIT_BACKING_RING").Diameter, "Split backing ring  flange", .colFlanges("SPLIT_BACKING_RING").Diameter, 0, backingRingFlange.InternalVolume, backingRingFlange.ComponentWeight, "", backingRingFlange.ComponentName)

                        Xbeg = TubeStart + .ExchTubes.TubeLength - CutLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet

                        FaceplateTubesheet.Identification = "Floating tubesheet"
                        FaceplateTubesheet.Draw(Xbeg, 0)
                        Dim2(Dimensions.FloatingTubesheetEnd) = Xbeg

                        ' The floating head flange end is the tubesheet end plus GapSpace and the
                        ' flange width. Example: 6050 + 25 + 80 = 6155.
                        FloatingHeadFlangeEnd = TubeStart + .ExchTubes.TubeLength - CutLength - .ExchTubes.TubeProjectionOutlet + GapSpace + .colFlanges("FLOATING_HEAD_FLANGE").Width
                        'Take the end of floating head flange and then calculate the end of the floating dish plus the dished end
                        CLp = FloatingHeadFlangeEnd + MechanicalGeometry.CalculateFloatingDishEnd(.FloatingDish)
                        'This is now the end of the floating dish ie clp should be 25 before the floating dish start for a fixed peruse drawing

                    Else 'non mechanical

                        Xbeg = XLiquidOut + .ExchDim.FF6 + 25

                        If DrawingFlags.DrawInternals Then
                            ' the top of the draw is the window area between the floating tube sheet and the floating head flange
                            'Shape 3 - empty space
                            Utils.ChangeOrigin(Xbeg, -.ShellCylinder.Diameter / 2)
                            ' The empty-space boxes are drawn above and below the shell. The three
                            ' origin shifts net to zero, so the origin is unchanged afterwards.
                            Utils.DrawBox(0, .ExchDim.FF5, .RearHeadCylinder.Diameter - .ShellCylinder.Diameter - (2 * Gap))
                            'Shape 2 - empty space
                            Dim ShellDiameter As Single = .ShellCylinder.Diameter
                            Utils.ChangeOrigin(0, ShellDiameter)
                            Utils.DrawBox(0, .ExchDim.FF5, .RearHeadCylinder.Diameter - .ShellCylinder.Diameter - (2 * Gap))
                            Utils.ChangeOrigin(-Xbeg, -.ShellCylinder.Diameter / 2)
                            'move to set floating tubesheet position
                            Xbeg = Xbeg + .ExchDim.FF5 + GapSpace
                            'Shape 1 - tubesheet
                            Utils.DrawBox(Xbeg, .OutletTubesheet.Width, .ShellCylinder.Diameter - (2 * Gap))

                            Dim2(Dimensions.FloatingTubesheetEnd) = Xbeg

                            Xbeg = Xbeg + GapSpace

                            Utils.ChangeOrigin(Xbeg, -.ShellCylinder.Diameter / 2)
                            'Shape 5 - empty space
                            Utils.DrawBox(0, .ExchDim.FF4A, .RearHeadCylinder.Diameter - .ShellCylinder.Diameter - (2 * Gap))

                            Utils.ChangeOrigin(0, ShellDiameter)
                            'Shape 4 - empty space
                            Utils.DrawBox(0, .ExchDim.FF4A, .RearHeadCylinder.Diameter - .ShellCylinder.Diameter - (2 * Gap))
                            'Change origin back to what it was
                            Utils.ChangeOrigin(-Xbeg, -.ShellCylinder.Diameter / 2)
                            'move across where the floating head dish is drawn
                            Xbeg = Xbeg + .ExchDim.FF4A
                            ' tempDishedHead is a local object, so these settings do not touch the
                            ' exchanger's heads.
                            tempDishedHead.Diameter = .ShellCylinder.Diameter - (4 * Gap)
                            tempDishedHead.Thickness = 0
                            tempDishedHead.Length = -1
                            tempDishedHead.ProcessSide = STDrawings.eSPProcessSide.pNone
                            Head.Draw(Xbeg, 0)                'DISHED END OF SHELL
                        End If
                    End If
                    Xbeg = FRADIUS
                End If

                If DrawingFlags.Mechanical And .RearHeadCylinder.CalculateLengthLater Then
                    Dim tmpLength As Single

                    'write 0 in if givenlength less than 0.0001
                    If .RearHeadCylinder.GivenLength < 0.0001 Then
                        tmpLength = 0
                    Else
                        tmpLength = .RearHeadCylinder.Length
                    End If

                    'must use floatingdish to shell clearance
                    'as cylinder covers that 'clearance'
                    .RearHeadCylinder.Length = CLp + .FloatingDishToShellClearance - Xbeg - .OutletChannelDishedHead.Height
                    If .Exchanger.RearType = "S" And Not .OutletChannelDishedHead.FlatHead Then
                        ' For a dished S-type cover, the cylinder plus head length must reach at
                        ' least the floating head flange end. If it falls short, the cylinder is
                        ' lengthened to meet it.
                        If Xbeg + .RearHeadCylinder.Length + .OutletChannelDishedHead.Length < FloatingHeadFlangeEnd Then
                            'set the channel cylinder length according to the floatingheadflangeend
                            .RearHeadCylinder.Length = FloatingHeadFlangeEnd - Xbeg - .OutletChannelDishedHead.Length
                        End If
                    End If
                    ' A negative length (CLp behind Xbeg) falls back to a fixed 50.
                    If .RearHeadCylinder.Length < 0 Then .RearHeadCylinder.Length = 50

                    ' A given length longer than the calculated one wins. Otherwise nozzles
                    ' without a given location move by half the growth so they stay centred.
                    ' Example: given 300 and calculated 400 move each such nozzle 50. With no
                    ' given length (tmpLength 0), the shift is half the whole length.
                    If tmpLength > .RearHeadCylinder.Length Then
                        .RearHeadCylinder.Length = tmpLength
                    Else
                        ' set the nozzle centrelines correctly in terms of location
                        For Each Nozz In .colRearHeadNozzles
                            If Nozz.GivenLocation < 0.0001 Then
                                Nozz.Location = Nozz.Location + 0.5 * Abs(.RearHeadCylinder.Length - tmpLength)
                                Nozz.TrueLocation = Nozz.TrueLocation + 0.5 * Abs(.RearHeadCylinder.Length - tmpLength)
                            End If
                        Next
                    End If

                    ' Overall length is the cylinder plus the total thickness of the shell cover
                    ' flange, rounded up by RoundUpToNearestFraction.
                    .RearHeadCylinder.OverallLength = Utils.RoundUpToNearestFraction(.RearHeadCylinder.Length + MechanicalGeometry.CalculateTotalFlangeThickness(.colFlanges("SHELL_COVER_AT_SHELL")))
                End If

                ' Xoutlet marks the start of the rear cylinder and is the base for the mechanical
                ' nozzle locations below.
                Xoutlet = Xbeg

                ' End lines of the cylinder are hidden while internals are drawn. The flags are
                ' set back afterwards because the cylinder object belongs to the data source.
                If DrawingFlags.DrawInternals Then
                    .RearHeadCylinder.DrawLeftSide = False
                    .RearHeadCylinder.DrawRightSide = False
                End If
                RearShellCylinder.Identification = "Shell Cover Cylinder"
                .RearHeadCylinder.ProcessSide = STDrawings.eSPProcessSide.pShellside
                RearShellCylinder.Draw(Xbeg, 0)     'SHELL COVER CYLINDER
                Dim2(Dimensions.ShellCoverCylinderEnd) = Xbeg
                Dim1(Dimensions.ChannelDishedToFlange) = Xbeg
                Dim2(Dimensions.ChannelDishedToFlange) = Xbeg

                If DrawingFlags.DrawInternals Then
                    .RearHeadCylinder.DrawLeftSide = True
                    .RearHeadCylinder.DrawRightSide = True
                End If

                If Not .OutletChannelDishedHead.FlatHead Then
                    ChannelDishedHead.Identification = "Shell cover dished head"
                Else
                    ChannelDishedHead.Identification = "Shell cover flat head"
                End If

                .OutletChannelDishedHead.ProcessSide = STDrawings.eSPProcessSide.pShellside
                ChannelDishedHead.Draw(Xbeg, 0)
                Dim2(Dimensions.ChannelDishedHeadEnd) = Xbeg
                Dim2(Dimensions.ChannelDishedToFlange) = Xbeg
                If IsAxialNozzle(.colRearHeadNozzles) And DrawingFlags.DrawInternals Then DrawAxialInternals = True
                'only outer diameter of weir required
                If .OutletChannelDishedHead.FlatHead Then
                    Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0.5 * (.OutletChannelDishedHead.Diameter)
                Else
                    Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0
                End If
                Dim2(Dimensions.ShellRearHeadDishEnd) = Dim2(Dimensions.ShellRearHeadFlangeEnd)

            ElseIf .Exchanger.RearType = "P" Or .Exchanger.RearType = "W" Then
                If Not DrawingFlags.Mechanical Then
                    .colFlanges("OUTLET_AT_TUBESHEET").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                End If
                ' The hub flag of the shared flange is turned off only for this draw and restored
                ' from FlangeSizeStash afterwards.
                Flange = .colFlanges("OUTLET_AT_TUBESHEET")
                FlangeSizeStash = Flange.HubAtStationaryHead
                Flange.HubAtStationaryHead = False

                'DIMENSION #21 NO MATTER WHICH WAY THE HEAD IS PLACED
                'CHANGED THIS AS IT WAS POSITIONED ON THE WELD BEFORE
                'IT HAS TO BE ON THE NOZZLE PREP LINE
                DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), Xbeg, 0.0#, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)
                'FLANGE END OF SHELL

                'Flange is moved to left and then re-set
                Dim1(Dimensions.ShellFlangeEnd) = Xbeg
                Dim1(Dimensions.ShellDishedHeadEnd) = Xbeg
                Dim2(Dimensions.ShellDishedHeadEnd) = Xbeg
                Dim1(Dimensions.InsideEndOfRearHead) = 0.5 * .colFlanges("OUTLET_AT_TUBESHEET").Diameter
                'Reset for Outlet at tubesheet
                Flange.HubAtStationaryHead = FlangeSizeStash

                XLiquidOut = TubeStart + .ExchTubes.TubeLength - CutLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet
                If DrawingFlags.DrawInternals Then
                    If DrawingFlags.Mechanical Then
                        FaceplateTubesheet.Identification = "Outlet tubesheet"
                    Else
                        ' The outlet tubesheet is drawn at a temporary diameter taken from the
                        ' rear head cylinder, and the original value is put back straight after.
                        Dim TempTubesheetDiameter = .OutletTubesheet.Diameter
                        'TEMA APPX E
                        .OutletTubesheet.Diameter = .RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness) - (2 * Gap)
                        FaceplateTubesheet.Draw(XLiquidOut, 0)
                        .OutletTubesheet.Diameter = TempTubesheetDiameter
                    End If
                End If

                If Not .OutletChannelDishedHead.FlatHead Then
                    ChannelDishedHead.Identification = "Outlet channel dished head"
                    Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0
                    .OutletChannelDishedHead.ProcessSide = STDrawings.eSPProcessSide.pTubeSide
                    ChannelDishedHead.Draw(Xbeg, 0)         'DISHED END OF SHELL
                    Dim2(Dimensions.ChannelDishedHeadEnd) = Xbeg
                    Dim2(Dimensions.ChannelDishedToFlange) = Xbeg
                    Dim2(Dimensions.ShellRearHeadDishEnd) = Dim2(Dimensions.ShellRearHeadFlangeEnd)
                Else
                    'Remember y is used to calculate the critical weir dimension
                    y = .RearHeadCylinder.Length
                    'Remember xoutlet is the centre of the channel drawing
                    Xoutlet = Xbeg

                    If DrawingFlags.DrawInternals Then
                        .RearHeadCylinder.DrawLeftSide = False
                        .RearHeadCylinder.DrawRightSide = False
                    End If
                    RearShellCylinder.Identification = "Outlet Channel Cylinder"
                    RearShellCylinder.Draw(Xbeg, 0)     'draw CYLINDER

                    If DrawingFlags.DrawInternals Then
                        .RearHeadCylinder.DrawLeftSide = True
                        .RearHeadCylinder.DrawRightSide = True
                    End If
                    Dim2(Dimensions.ChannelDishedEnd) = Xbeg
                    Dim1(Dimensions.ChannelDishedToFlange) = Xbeg
                    Dim2(Dimensions.ChannelDishedToFlange) = Xbeg

                    If Not DrawingFlags.Mechanical Then
                        .colFlanges("OUTLET_AT_COVER").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                    End If

                    DrawFlange(.colFlanges("OUTLET_AT_COVER"), Xbeg, 0.0#, True, "Outlet flange at cover", STDrawings.eSPProcessSide.pTubeSide)

                    Dim2(Dimensions.ChannelDishedHeadEnd) = Xbeg
                    Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0.5 * .colFlanges("OUTLET_AT_COVER").Diameter
                    ' With assembly only, the cover plate is not drawn but Xbeg still moves by its
                    ' width, so later points match a full drawing.
                    If DrawAssemblyOnly = False Then
                        'add the gap
                        Xbeg = Xbeg + GapSpace
                        Faceplate.Identification = "Outlet channel cover plate"
                        Faceplate.Draw(Xbeg, 0)
                    Else
                        Xbeg = Xbeg + .OutletCoverPlate.Width
                    End If

                    'Axial diameter should be the diameter just before
                    'the cover plate is fitted
                    Dim2(Dimensions.ShellRearHeadDishEnd) = .OutletCoverPlate.Diameter / 2
                End If

            ElseIf .Exchanger.RearType = "V" Then
                If Not DrawingFlags.Mechanical Then
                    .colFlanges("OUTLET_AT_TUBESHEET").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                End If
                Flange = .colFlanges("OUTLET_AT_TUBESHEET")
                FlangeSizeStash = Flange.HubAtStationaryHead
                Flange.HubAtStationaryHead = False

                'DIMENSION #21 NO MATTER WHICH WAY THE HEAD IS PLACED
                'CHANGED THIS AS IT WAS POSITIONED ON THE WELD BEFORE
                'IT HAS TO BE ON THE NOZZLE PREP LINE
                DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), Xbeg, 0.0#, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)
                'FLANGE END OF SHELL

                'Flange is moved to left and then re-set
                Dim1(Dimensions.ShellFlangeEnd) = Xbeg
                Dim1(Dimensions.ShellDishedHeadEnd) = Xbeg
                Dim2(Dimensions.ShellDishedHeadEnd) = Xbeg
                Dim1(Dimensions.InsideEndOfRearHead) = 0.5 * .colFlanges("OUTLET_AT_TUBESHEET").Diameter

                'Reset for Outlet at tubesheet
                Flange.HubAtStationaryHead = FlangeSizeStash

                If DrawingFlags.Mechanical Then
                    RearShellCylinder.Identification = "Outlet channel large cylinder"
                    ' Dim1 is taken before a part is drawn and Dim2 after, so each pair spans that
                    ' part.
                    Dim1(Dimensions.ChannelDishedEnd) = Xbeg
                    RearShellCylinder.Draw(Xbeg, 0)
                    Dim2(Dimensions.ChannelDishedEnd) = Xbeg

                    tmpX = Xbeg
                    Dim1(Dimensions.ShellDishedHeadEnd) = Xbeg
                    VTypeOutletChannelCone.Identification = "Outlet channel cone"
                    VTypeOutletChannelCone.Draw(Xbeg, 0)
                    Dim2(Dimensions.ShellDishedHeadEnd) = Xbeg

                    Step1 = Xbeg

                    ' An eccentric cone drops the origin by half the difference between the large
                    ' and small outer diameters. Example: (620 - 316) / 2 = 152. The matching
                    ' shift after the nozzle restores it.
                    If Not .VTypeOutlet.ChannelCone.Concentric Then
                        Utils.ChangeOrigin(0, -((.RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness)) - .VTypeOutlet.SmallCylinder.Diameter - (2 * .VTypeOutlet.SmallCylinder.Thickness)) / 2)
                    End If

                    Dim1(Dimensions.ChannelConeToVSmallCylinder) = Xbeg
                    VTypeOutletSmallCylinder.Identification = "Outlet channel small cylinder"
                    VTypeOutletSmallCylinder.Draw(Xbeg, 0)
                    Dim2(Dimensions.ChannelConeToVSmallCylinder) = Xbeg

                    ' The first rear nozzle defaults to T2, and a non-empty user designation
                    ' replaces it.
                    If .colRearHeadNozzles.Count > 0 Then
                        Flange = .colRearHeadNozzles(0).NozzleFlange
                        Flange.HubAtStationaryHead = True
                        Nozz = .colRearHeadNozzles(0)
                        Nozz.Identification = "T2"
                        .colRearHeadNozzles(0).DefaultNozzleDesignation = "T2"
                        If .colRearHeadNozzles(0).NozzleDesignation = "" Then
                            .colRearHeadNozzles(0).NozzleDesignation = Nozz.Identification
                        Else
                            Nozz.Identification = .colRearHeadNozzles(0).NozzleDesignation
                        End If

                        Dim1(Dimensions.ChannelDishedToFlange) = Xbeg
                        Dim2(Dimensions.ChannelDishedToFlange) = Xbeg
                        DrawFlange(.colRearHeadNozzles(0).NozzleFlange, Xbeg, 0.0#, True, "V type outlet nozzle flange", STDrawings.eSPProcessSide.pTubeSide)
                        With .colRearHeadNozzles(0)
                            .XCentre = Xbeg + Details.xAdd + (1.5 * Details.Scale10)
                            .YCentre = Details.yAdd
                        End With
                        Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0.5 * .colRearHeadNozzles(0).NozzleFlange.Diameter + Details.yAdd

                    End If

                    Dim2(Dimensions.ShellRearHeadDishEnd) = Dim2(Dimensions.ShellRearHeadFlangeEnd)
                    Dim2(Dimensions.ChannelDishedHeadEnd) = Xbeg
                    Dim2(Dimensions.InnerChannelEnd) = Xbeg

                    If Not .VTypeOutlet.ChannelCone.Concentric Then
                        Utils.ChangeOrigin(0, ((.RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness)) - .VTypeOutlet.SmallCylinder.Diameter - (2 * .VTypeOutlet.SmallCylinder.Thickness)) / 2)
                    End If
                Else
                    ' Non-mechanical V outlets use a fixed large cylinder length of 76 and a cone
                    ' length of 0.87 times the drop in diameter. Example: OD 620 with a 200 nozzle
                    ' gives 0.87 * 420 = 365.4; with no nozzle, 0.87 * 620 = 539.4.
                    .VTypeOutlet.LargeCylinder.Diameter = .RearHeadCylinder.Diameter
                    .VTypeOutlet.LargeCylinder.Thickness = .RearHeadCylinder.Thickness
                    .VTypeOutlet.LargeCylinder.Length = 76
                    VTypeOutletLargeCylinder.Draw(Xbeg, 0)

                    If .colRearHeadNozzles.Count = 0 Then
                        .VTypeOutlet.ChannelCone.Diameter = 0
                        .VTypeOutlet.ChannelCone.LargeDiameter = .RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness)
                        .VTypeOutlet.ChannelCone.Length = 0.87 * (.RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness))
                    Else
                        .VTypeOutlet.ChannelCone.Diameter = .colRearHeadNozzles(0).Diameter
                        .VTypeOutlet.ChannelCone.LargeDiameter = .RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness)
                        .VTypeOutlet.ChannelCone.Length = 0.87 * (.RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness) - .colRearHeadNozzles(0).Diameter)
                    End If

                    VTypeOutletChannelCone.Draw(Xbeg, 0)
                End If

            ElseIf .Exchanger.RearType = "D" Then
                Dim tempBool As Boolean
                ' The D head is drawn twice, shifted up by YTubeSheetBelt and then down by twice
                ' that. The last shift brings the origin back, so the three shifts must stay
                ' balanced.
                YTubeSheetBelt = (.StationaryHeadCylinder.Diameter - .ShellCylinder.Diameter) / 2
                Utils.ChangeOrigin(0, YTubeSheetBelt)

                XLiquidOut = Xbeg
                If Not DrawingFlags.Mechanical Then
                    .colFlanges("OUTLET_AT_TUBESHEET").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                End If
                Flange = .colFlanges("OUTLET_AT_TUBESHEET")
                FlangeSizeStash = Flange.HubAtStationaryHead
                Flange.HubAtStationaryHead = False

                'DIMENSION #21 NO MATTER WHICH WAY THE HEAD IS PLACED
                'CHANGED THIS AS IT WAS POSITIONED ON THE WELD BEFORE
                'IT HAS TO BE ON THE NOZZLE PREP LINE
                DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), XLiquidOut, 0.0#, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)

                'Reset for Outlet at tubesheet
                Flange.HubAtStationaryHead = FlangeSizeStash

                Xoutlet = XLiquidOut
                RearShellCylinder.Draw(XLiquidOut, 0)        ' D TYPE EXCHANGER

                If Not DrawingFlags.Mechanical Then
                    .colFlanges("OUTLET_AT_TUBESHEET").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                End If

                DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), XLiquidOut, 0.0#, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)


                Utils.DrawBox(XLiquidOut, 12, .RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness))

                If Not DrawingFlags.Mechanical Then
                    .colFlanges("OUTLET_AT_TUBESHEET").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                End If
                Flange = .colFlanges("OUTLET_AT_TUBESHEET")
                FlangeSizeStash = Flange.HubAtStationaryHead
                Flange.HubAtStationaryHead = False

                TEms = 0
                DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), XLiquidOut, TEms, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)

                'Reset for Outlet at tubesheet
                Flange.HubAtStationaryHead = FlangeSizeStash

                ' The dashed centreline covers the cylinder, three flange and hub widths, the 12
                ' wide box and five gaps.
                Utils.DashLine(Xbeg, 0, Xbeg + .RearHeadCylinder.Length + (3 * .colFlanges("OUTLET_AT_TUBESHEET").Width) + (3 * .colFlanges("OUTLET_AT_TUBESHEET").HubWidth) + 12 + (5 * Gap), 0)

                'The check for the weir is now made in DrawTemaEDExchanger.PrepareFloatingDish
                Utils.ChangeOrigin(0, -(.StationaryHeadCylinder.Diameter - .ShellCylinder.Diameter))
                'move over OutletFLange width
                XLiquidOut = Xbeg
                If Not DrawingFlags.Mechanical Then
                    .colFlanges("OUTLET_AT_TUBESHEET").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                End If

                DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), XLiquidOut, 0.0#, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)
                'Reset for Outlet at tubesheet
                Flange.HubAtStationaryHead = FlangeSizeStash

                Xoutlet = XLiquidOut
                RearShellCylinder.Draw(XLiquidOut, 0)        ' D TYPE EXCHANGER
                If Not DrawingFlags.Mechanical Then
                    .colFlanges("OUTLET_AT_TUBESHEET").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                End If

                DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), XLiquidOut, 0.0#, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)

                Utils.DrawBox(XLiquidOut, 12, .RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness))

                Flange = .colFlanges("OUTLET_AT_TUBESHEET")
                FlangeSizeStash = Flange.HubAtStationaryHead
                Flange.HubAtStationaryHead = False

                DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), XLiquidOut, 0.0#, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)

                'Reset for Outlet at tubesheet
                Flange.HubAtStationaryHead = FlangeSizeStash

                Utils.DashLine(Xbeg, 0, Xbeg + .RearHeadCylinder.Length + (3 * .colFlanges("OUTLET_AT_TUBESHEET").Width) + (3 * .colFlanges("OUTLET_AT_TUBESHEET").HubWidth) + 12 + (5 * Gap), 0)
                Utils.ChangeOrigin(0, YTubeSheetBelt)
                ' Xbeg advances by the same run as the dashed line, without the gaps.
                Xbeg = Xbeg + .RearHeadCylinder.Length + (3 * .colFlanges("OUTLET_AT_TUBESHEET").Width) + (3 * .colFlanges("OUTLET_AT_TUBESHEET").HubWidth) + 12

                If Not Details.DXF Then Details.Drawing.ObjectSelect(Details.Pens.NewPen)
                tempBool = DrawingFlags.DrawInletOnLeft
                DrawingFlags.DrawInletOnLeft = True
                DrawingFlags.DrawInletOnLeft = tempBool

            Else '.RearType = L
                'Note this code for The channel is affecting the assembly,
                'TEMA Appendix E values are implicitly overridden.
                'Straight code should only be for .RearType = "S"
                '1)"L" 2)"M"
                If .Exchanger.RearType = "L" Or .Exchanger.RearType = "M" Then
                    If Not DrawingFlags.Mechanical Then
                        .colFlanges("OUTLET_AT_TUBESHEET").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                    End If
                    Flange = .colFlanges("OUTLET_AT_TUBESHEET")
                    FlangeSizeStash = Flange.HubAtStationaryHead
                    Flange.HubAtStationaryHead = False
                    'DIMENSION #21 NO MATTER WHICH WAY THE HEAD IS PLACED
                    'CHANGED THIS AS IT WAS POSITIONED ON THE WELD BEFORE
                    'IT HAS TO BE ON THE NOZZLE PREP LINE
                    DrawFlange(.colFlanges("OUTLET_AT_TUBESHEET"), Xbeg, 0.0#, True, "Outlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)
                    'FLANGE END OF SHELL
                    'Flange is moved to left and then re-set
                    Dim1(Dimensions.ShellFlangeEnd) = Xbeg
                    Dim1(Dimensions.ShellDishedHeadEnd) = Xbeg
                    Dim2(Dimensions.ShellDishedHeadEnd) = Xbeg
                    Dim1(Dimensions.InsideEndOfRearHead) = 0.5 * .colFlanges("OUTLET_AT_TUBESHEET").Diameter
                    'Reset for Outlet at tubesheet
                    Flange.HubAtStationaryHead = FlangeSizeStash
                Else

                    ' Types other than L and M have no tubesheet flange, so Xbeg steps back by
                    ' GapSpace and the inside end is the cylinder radius.
                    Xbeg = Xbeg - GapSpace
                    Dim1(Dimensions.InsideEndOfRearHead) = 0.5 * .RearHeadCylinder.Diameter
                End If

                'Remember y is used to calculate the critical weir dimension
                y = .RearHeadCylinder.Length

                Xoutlet = Xbeg

                ' An M rear with a single cone nozzle draws no cylinder; the cone further down
                ' takes its place.
                If Not (IsSingleCone(.colRearHeadNozzles) And .Exchanger.RearType = "M") Then
                    RearShellCylinder.Identification = "Outlet Channel Cylinder"
                    RearShellCylinder.Draw(Xbeg, 0)
                    Dim2(Dimensions.ChannelDishedEnd) = Xbeg
                    Dim1(Dimensions.ChannelDishedToFlange) = Xbeg
                    Dim2(Dimensions.ChannelDishedToFlange) = Xbeg
                End If

                If .Exchanger.RearType = "L" Or .Exchanger.RearType = "N" Then
                    If Not DrawingFlags.Mechanical Then
                        .colFlanges("OUTLET_AT_COVER").InsideDiameter = .RearHeadCylinder.Diameter + 2 * .RearHeadCylinder.Thickness
                    End If

                    'DIMENSION #21 NO MATTER WHICH WAY THE HEAD IS PLACED
                    'CHANGED THIS AS IT WAS POSITIONED ON THE WELD BEFORE
                    'IT HAS TO BE ON THE NOZZLE PREP LINE
                    DrawFlange(.colFlanges("OUTLET_AT_COVER"), Xbeg, 0.0#, True, "Outlet flange at cover", STDrawings.eSPProcessSide.pTubeSide)

                    Dim2(Dimensions.ChannelDishedHeadEnd) = Xbeg
                    Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0.5 * .colFlanges("OUTLET_AT_COVER").Diameter

                    If DrawAssemblyOnly = False Then
                        'add the gap
                        Xbeg = Xbeg + GapSpace
                        Faceplate.Identification = "Outlet channel cover plate"
                        Faceplate.Draw(Xbeg, 0)
                    Else
                        Xbeg = Xbeg + .OutletCoverPlate.Width
                    End If

                    Dim2(Dimensions.ShellRearHeadDishEnd) = 0.5 * .OutletCoverPlate.Diameter
                ElseIf (.Exchanger.RearType = "M" And Not IsSingleCone(.colRearHeadNozzles)) Then
                    If Not .OutletChannelDishedHead.FlatHead Then
                        ChannelDishedHead.Identification = "Outlet channel dished head"
                        Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0
                    Else
                        ChannelDishedHead.Identification = "Outlet channel flat head"
                        Dim2(Dimensions.ShellRearHeadFlangeEnd) = (0.5 * (.OutletChannelDishedHead.Diameter))
                    End If
                    .OutletChannelDishedHead.ProcessSide = STDrawings.eSPProcessSide.pTubeSide
                    ChannelDishedHead.Draw(Xbeg, 0)         'DISHED END OF SHELL
                    Dim2(Dimensions.ChannelDishedHeadEnd) = Xbeg
                    Dim2(Dimensions.ChannelDishedToFlange) = Xbeg
                    Dim2(Dimensions.ShellRearHeadDishEnd) = Dim2(Dimensions.ShellRearHeadFlangeEnd)
                End If
            End If

            '=======Drawing nozzles from colRearHeadNozzles collection=============================================

            Dim tmpNozz As SPNozzle 'required to determine whether the next nozzle has the same designation as the last
            Dim MarkedRearHeadNozzle As Short
            Dim NozzleCount As Short

            MarkedRearHeadNozzle = 0
            ' Rear nozzle numbering carries on from the stationary head nozzles. Example: highest
            ' number used 3 means rear nozzles start at T4.
            NozzleCount = Utils.GetHighestFunctionNumberUsed(.colStatHeadNozzles) + 1

            If .Exchanger.RearType <> "V" Then
                rearZeroAngle = Xbeg
            End If

            If .Exchanger.RearType <> "V" Then
                For Each Nozz In .colRearHeadNozzles 'if this nozzle is meant for the channel cover section then draw it
                    ' Case-insensitive substring test; InStr returns 0 when "dished head" is
                    ' absent from WeldsTo.
                    index = InStr(LCase(Nozz.WeldsTo), "dished head")
                    If index <> 0 Then
                        MarkedRearHeadNozzle = MarkedRearHeadNozzle + 1

                        Nozz.DHead = .OutletChannelDishedHead
                        tmpNozz = Nozz
                        Nozz.Envelope = New SPEnvelope
                        Nozz.EnvelopeIdentification = "Outlet channel "

                        ' For a dished head, the nozzle is placed back from the end of the rear
                        ' head by the head height and length. A flat head leaves Xbeg where the
                        ' head drawing ended.
                        If Not .OutletChannelDishedHead.FlatHead Then Xbeg = rearZeroAngle - _
                        .OutletChannelDishedHead.Height - .OutletChannelDishedHead.Length

                        tmpNozz.Draw(Xbeg, 0)

                        'Generate the Nozzle Designation
                        tmpNozz.Identification = Utils.GetNozzleDesignationOfSimilarNozzle(.colRearHeadNozzles, Nozz.NozzleFunction, tmpNozz.ComponentName, "T" & CStr(NozzleCount))

                        'Mechanical problem 101-temporary fix
                        ' check on calculated Nozzle designation
                        ' increment NozzleCount if colinding nozzle designation
                        If tmpNozz.Identification = "T" & CStr(NozzleCount) Then
                            NozzleCount = NozzleCount + 1
                        End If

                        ' The generated designation is always kept as the default. A non-empty
                        ' user designation overrides what is shown, and an empty one is filled
                        ' with the generated value.
                        Nozz.DefaultNozzleDesignation = tmpNozz.Identification
                        'Now finally apply the user-designated nozzle result
                        If Nozz.NozzleDesignation = "" Then
                            Nozz.NozzleDesignation = tmpNozz.Identification
                        Else
                            tmpNozz.Identification = Nozz.NozzleDesignation
                        End If

                        ' The envelope is added only when it has an identification. Dictionary.Add
                        ' throws on a key already present, hence the clash check. The envelope is
                        ' cleared afterwards so the next nozzle starts with a new one.
                        Nozz.Envelope.Key = Nozz.Envelope.Identification
                        If Nozz.Envelope.Identification <> "" Then
                            colEnv.Add(Utils.CheckForComponentNameClash(Nozz.Envelope.Identification, .colRearHeadNozzles, MarkedRearHeadNozzle - 1), Nozz.Envelope)
                        End If

                        Nozz.Envelope = Nothing

                        Dim2(Dimensions.InnerChannelEnd) = Xbeg
                        Dim2(4) = Dim2(Dimensions.InnerChannelEnd)
                        Dim2(Dimensions.ChannelDishedHeadEnd) = Dim2(Dimensions.InnerChannelEnd)
                        Dim2(Dimensions.ChannelDishedToFlange) = Dim2(Dimensions.InnerChannelEnd)
                        ' Dashed lines run from the axial limit to the nozzle base above and below
                        ' the centreline. They are drawn only when axial internals are shown and a
                        ' limit has been set.
                        If DrawAxialInternals And AxialLimit > 0 Then
                            Utils.DashLine(AxialLimit, Nozz.YBase, Nozz.XBase, Nozz.YBase)
                            Utils.DashLine(AxialLimit, -Nozz.YBase, Nozz.XBase, -Nozz.YBase)
                        End If
                    End If
                Next
            End If

            'always draw the tube back end view from
            ' the centreline of the rear head nozzle when rear type = L
            If IsAxialNozzle(.colRearHeadNozzles) And .Exchanger.RearType = "L" Then
                'draw the nozzle and call the next type of nozzles
                If Not DrawingFlags.Mechanical Then
                    AxialNozzle(.colRearHeadNozzles, .colRearHeadNozzles(0), 0.0#, 0.0#, 1, Xbeg, Dim2(Dimensions.InnerChannelEnd), "T", 2, .Exchanger.FrontType, .Exchanger.RearType, Gap, XAxial, CentreOffset, 0, .OutletChannelDishedHead, NozzleCount)
                End If
            End If

            If IsSingleCone(.colRearHeadNozzles) Then
                If .Exchanger.RearType <> "S" And .Exchanger.RearType <> "T" Then
                    If .Exchanger.RearType <> "V" Then
                        'Note this is a cone type connection
                        'for floating head exchangers that do
                        'not have the floating head against the
                        'tubesheet
                        Utils.DrawLine(Xbeg, .RearHeadCylinder.Diameter / 2 + (.RearHeadCylinder.Thickness), Xbeg + (0.87 * (.RearHeadCylinder.Diameter - .colRearHeadNozzles(0).Diameter)), .colRearHeadNozzles(0).Diameter / 2)
                        Utils.DrawLine(Xbeg, -.RearHeadCylinder.Diameter / 2 - (.RearHeadCylinder.Thickness), Xbeg + (0.87 * (.RearHeadCylinder.Diameter - .colRearHeadNozzles(0).Diameter)), -.colRearHeadNozzles(0).Diameter / 2)
                        Xbeg = Xbeg + (0.87 * (.RearHeadCylinder.Diameter - .colRearHeadNozzles(0).Diameter))
                    End If

                    ' Eccentric V cones shift the origin for the axial nozzle, and the shift after
                    ' it undoes this.
                    If .Exchanger.RearType = "V" And Not .VTypeOutlet.ChannelCone.Concentric Then
                        Utils.ChangeOrigin(0, -(.RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness) - .VTypeOutlet.ChannelCone.Diameter - (2 * .VTypeOutlet.ChannelCone.Thickness)) / 2)
                    End If
                    AxialNozzle(.colRearHeadNozzles, .colRearHeadNozzles(0), 0.0#, 0.0#, 1, Xbeg, Dim2(Dimensions.InnerChannelEnd), "T", 2, .Exchanger.FrontType, .Exchanger.RearType, Gap, XAxial, CentreOffset, 0, .OutletChannelDishedHead, NozzleCount)
                    'Output the nozzle flange if it is a no wall section
                    'in a weir nozzle design
                    If .Exchanger.RearType = "V" Then Dim2(Dimensions.ShellRearHeadFlangeEnd) = 0.5 * .colRearHeadNozzles(0).NozzleFlange.Diameter + (Details.yAdd)
                    If .Exchanger.RearType = "V" And Not .VTypeOutlet.ChannelCone.Concentric Then
                        Utils.ChangeOrigin(0, (.RearHeadCylinder.Diameter + (2 * .RearHeadCylinder.Thickness) - .VTypeOutlet.ChannelCone.Diameter - (2 * .VTypeOutlet.ChannelCone.Thickness)) / 2)
                    End If

                    Dim2(4) = Dim2(Dimensions.InnerChannelEnd)
                    ' Xbeg continues from the inner channel end recorded for the axial nozzle.
                    Xbeg = Dim2(Dimensions.InnerChannelEnd)
                End If
            End If

            '**************************************End of nozzles code ***********************************************
            If .colRearHeadNozzles.Count = 0 Then
                'This case provides a default for no OUTLET Nozzle defined
                BasicChannelEnd = -1
            ElseIf .colRearHeadNozzles(0).NozzleFunction = "weir" Or .colRearHeadNozzles(0).NozzleFunction = "liquid and vapour" Then
                BasicChannelEnd = -1
            ElseIf InStr(LCase(.colRearHeadNozzles(0).WeldsTo), "dished head") = 0 Then
                'This case provides a default for an axial OUTLET Nozzle
                BasicChannelEnd = -1
            Else
                'This case is not met as axial nozzles
                'on the dished heads are not allowed in the
                'pennies system and they are not allowed
                'as a default on the dished head (001201)
                BasicChannelEnd = 0
            End If

            If BasicChannelEnd <> 0 Then
                ' With one nozzle on the dished head, the elbow end takes the inner channel end
                ' already recorded. Otherwise both are set to the current Xbeg.
                If .colRearHeadNozzles.Count = 1 Then
                    'Mark the end of the drawing as at the centre of either
                    'the dished head (assumption)
                    If InStr(LCase(.colRearHeadNozzles(0).WeldsTo), "dished head") <> 0 Then
                        'note if weldsto = head then these ends are the same
                        'anyway and there is no need to change any dimension
                        Dim2(Dimensions.ElbowEnd) = Dim2(Dimensions.InnerChannelEnd)
                    Else
                        Dim2(Dimensions.InnerChannelEnd) = Xbeg
                        Dim2(Dimensions.ElbowEnd) = Xbeg
                    End If
                Else
                    Dim2(Dimensions.InnerChannelEnd) = Xbeg
                    Dim2(Dimensions.ElbowEnd) = Xbeg
                    If .colRearHeadNozzles.Count = 0 Then
                        Dim1(Dimensions.ElbowEnd) = Dim2(Dimensions.ElbowEnd) 'all neatness - not essential
                        'as no nozzle is being defined
                        'on the drawing that relies on this data.
                    End If
                End If

                'shell types D and M
                If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then
                    Dim1(Dimensions.ShellCoverPlateEnd) = Dim2(Dimensions.ShellCoverPlateEnd)
                    Dim2(Dimensions.ShellCoverPlateEnd) = Xbeg
                    Dim1(4) = Xbeg
                End If
            End If

            Dim tmpBool1 As Boolean = IsRadialNozzle(.colRearHeadNozzles)
            Dim tmpBool2 As Boolean = tmpBool1 Or IsWeirNozzle(.colRearHeadNozzles)
            Dim tmpBool3 As Boolean = tmpBool2 Or IsTubeLiquidAndVapour(.colRearHeadNozzles)
            If tmpBool3 Then
                ' A single nozzle on the dished head was already drawn in the rear nozzle loop, so
                ' it is not drawn again here.
                If .colRearHeadNozzles.Count = 1 And InStr(LCase(.colRearHeadNozzles(0).WeldsTo), "dished head") <> 0 Then
                    'we do not need to worry here as the connection has been
                    'made by the code that draws the dished head and returns
                    'control for radial nozzles only
                Else
                    'Based on tube_front.dwg
                    'The locations which were originally to the end of the distance piece,
                    'are offset to now be to the front of the drawing datum.
                    If DrawingFlags.Mechanical Then
                        ' Nozzle locations are made absolute here only for the drawing calls below
                        ' and are converted back at the end of this block. Mechanical drawings
                        ' offset from Xoutlet, the start of the rear cylinder. Other drawings
                        ' mirror from Xbeg. Example: Xbeg 8000 and location 300 give 7700 here,
                        ' and 8000 - 7700 gives back 300 later. Xbeg and Xoutlet must not change
                        ' in between, or the stored locations drift. Only the first two nozzles
                        ' are converted.
                        .colRearHeadNozzles(0).Location = Xoutlet + .colRearHeadNozzles(0).Location
                        'allowing for 2 nozzles
                        If .colRearHeadNozzles.Count > 1 Then .colRearHeadNozzles(1).Location = Xoutlet + .colRearHeadNozzles(1).Location
                    Else
                        .colRearHeadNozzles(0).Location = Xbeg - .colRearHeadNozzles(0).Location
                        'allowing for 2nd nozzle
                        If .colRearHeadNozzles.Count > 1 Then .colRearHeadNozzles(1).Location = Xbeg - .colRearHeadNozzles(1).Location
                    End If

                    ' ShellRearHeadNozzleEnd must take the old ShellCoverCylinderEnd before that
                    ' entry is overwritten on the next line but one; keep this order.
                    Dim1(Dimensions.ElbowEnd) = Dim2(4)
                    Dim2(Dimensions.ElbowEnd) = .colRearHeadNozzles(0).Location

                    Dim2(Dimensions.ShellRearHeadNozzleEnd) = Dim2(Dimensions.ShellCoverCylinderEnd)
                    Dim2(Dimensions.ShellCoverCylinderEnd) = Dim2(Dimensions.ElbowEnd)
                    Dim1(Dimensions.ShellRearHeadNozzleEnd) = Dim2(Dimensions.ElbowEnd)

                    ' Weir nozzles are drawn against the shell cylinder with S numbering. S and T
                    ' rears use the rear head cylinder with S numbering, and other rears use T
                    ' numbering after the stationary head nozzles.
                    If IsWeirNozzle(.colRearHeadNozzles) Then
                        j = .ShellCylinder.Diameter / 2 + .ShellCylinder.Thickness
                        tmp = "S"
                        s = .colShellNozzles.Count + 1
                        jj = Utils.GetHighestFunctionNumberUsed(.colShellNozzles) + 1 'next available number
                        'THIS IS DEPENDENT ON THE FACT THAT THEY ARE THE SAME
                        'OTHERWISE ADDITIONAL LOGIC WOULD BE REQUIRED
                        '0 is used as the nozzle i.d. can be larger than the cylinder.diameter (which should be the limit)
                        Nozzles(0, 1, .colRearHeadNozzles, m_DataSource, .Exchanger, .ShellCylinder, tmp, s, .Exchanger.ShellType, NozzleHeight, Gap, colEnv, iEnvCount, "Outlet channel ", 0, jj)

                    Else
                        If .Exchanger.RearType = "S" Or .Exchanger.RearType = "T" Then
                            j = .RearHeadCylinder.Diameter / 2 + .RearHeadCylinder.Thickness
                            tmp = "S"
                            s = .colShellNozzles.Count + 1
                            jj = Utils.GetHighestFunctionNumberUsed(.colShellNozzles) + 1 'next available number
                            'THIS IS DEPENDENT ON THE FACT THAT THEY ARE THE SAME
                            'OTHERWISE ADDITIONAL LOGIC WOULD BE REQUIRED
                            Nozzles(0, .colRearHeadNozzles.Count, .colRearHeadNozzles, m_DataSource, .Exchanger, .RearHeadCylinder, tmp, s, .Exchanger.ShellType, NozzleHeight, Gap, colEnv, iEnvCount, "Outlet channel ", 0, jj)
                        Else
                            j = .RearHeadCylinder.Diameter / 2 + .RearHeadCylinder.Thickness
                            tmp = "T"
                            s = .colStatHeadNozzles.Count + 1
                            jj = Utils.GetHighestFunctionNumberUsed(.colStatHeadNozzles) + 1 'next available number
                            'THIS IS DEPENDENT ON THE FACT THAT THEY ARE THE SAME
                            'OTHERWISE ADDITIONAL LOGIC WOULD BE REQUIRED
                            Nozzles(0, .colRearHeadNozzles.Count, .colRearHeadNozzles, m_DataSource, .Exchanger, .RearHeadCylinder, tmp, s, .Exchanger.ShellType, NozzleHeight, Gap, colEnv, iEnvCount, "Outlet channel ", 0, jj)
                        End If
                    End If
                    'Associate the nozzle with a specific function number
                    'IF THE NOZZLE IS A WEIR NOZZLE THEN DRAW
                    If IsWeirNozzle(.colRearHeadNozzles) And DrawingFlags.DrawInternals = True Then
                        If DrawingFlags.Mechanical Then
                            ' Repeats the same origin shift used when the dished head was drawn,
                            ' so the weir line lines up with it; the call after the line undoes
                            ' it.
                            Utils.ChangeOrigin(0, -((.ShellCylinder.Diameter + (2 * .ShellCylinder.Thickness) - .ShellInletCylinder.Diameter - (2 * .ShellInletCylinder.Thickness)) / 2))
                        Else
                            Utils.ChangeOrigin(0, -(.ShellCylinder.Diameter - .StationaryHeadCylinder.Diameter) / 2)
                        End If
                        'Do weir plate LINE
                        Utils.DrawLine(.colRearHeadNozzles(0).Location - (0.75 * .colRearHeadNozzles(0).Diameter), -.StationaryHeadCylinder.Diameter / 2, .colRearHeadNozzles(0).Location - (0.75 * .colRearHeadNozzles(0).Diameter), .StationaryHeadCylinder.Diameter / 2)
                        If DrawingFlags.Mechanical Then
                            Utils.ChangeOrigin(0, ((.ShellCylinder.Diameter + (2 * .ShellCylinder.Thickness) - .ShellInletCylinder.Diameter - (2 * .ShellInletCylinder.Thickness)) / 2))
                        Else
                            Utils.ChangeOrigin(0, (.ShellCylinder.Diameter - .StationaryHeadCylinder.Diameter) / 2)
                        End If
                    End If

                    If DrawingFlags.Mechanical Then
                        ' This reverses the conversion made before the nozzles were drawn, using
                        ' the same base, so the data source keeps its relative locations.
                        .colRearHeadNozzles(0).Location = .colRearHeadNozzles(0).Location - Xoutlet
                        'allowing for 2 nozzles
                        If .colRearHeadNozzles.Count > 1 Then .colRearHeadNozzles(1).Location = .colRearHeadNozzles(1).Location - Xoutlet
                    Else
                        .colRearHeadNozzles(0).Location = Xbeg - .colRearHeadNozzles(0).Location
                        'allowing for 2 nozzles
                        If .colRearHeadNozzles.Count > 1 Then .colRearHeadNozzles(1).Location = Xbeg - .colRearHeadNozzles(1).Location
                    End If
                End If
            End If
            Dim2(Dimensions.ShellRearHeadDishEnd) = Dim2(Dimensions.ShellRearHeadFlangeEnd)

            Dim2(37) = Dim2(Dimensions.ShellRearHeadFlangeEnd)

            FaceplateTubesheet = Nothing
            FloatingDish = Nothing
            RearShellCylinder = Nothing
            Faceplate = Nothing
            VTypeOutletLargeCylinder = Nothing
            VTypeOutletChannelCone = Nothing
            VTypeOutletSmallCylinder = Nothing
            backingRingFlange = Nothing
            FloatingHeadFlange = Nothing
            ChannelDishedHead = Nothing
            Nozz = Nothing
            tmpNozz = Nothing
            DrawingFlags = Nothing

        End With

    End Sub

End Module
