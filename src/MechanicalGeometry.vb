' Computes the lengths of a shell-and-tube exchanger's heads, shell, kettle ports and cones,
' places head, shell-nozzle and support positions, and sums section and overall lengths, writing
' every result back into the SP objects passed in. Throughout, a length, location or standout
' below about 0.001 means "not given": the code then builds a default, and otherwise keeps the
' given value and derives the rest from it. OverallLength and TrueLocation include the thickness
' of a matching flange from the flange dictionary, while Length and Location leave it out, so each
' default or given value is paired with an add or subtract of that thickness. The nozzle, support,
' standout and total-length routines read lengths that CalculateCylinderLengths writes, so their
' results depend on it having run first.
Option Explicit On

Imports ATVInterfaces
Imports AspenTech.CAE.Tubes
Imports AspenTech.CAE.BaseUnits
Imports ATVTubeLayoutDataEditor
Imports AspenTech.MM92.Exchanger


Module MechanicalGeometry
    ''' <summary>
    ''' Pi converts cone angles between degrees and the radians that Math.Tan and Math.Atan work in.
    ''' </summary>
    Private Const Pi As Double = 3.14159265358979

    ''' <summary>
    ''' Sets lengths in three passes, front (stationary) head, then rear head, then shell, each
    ''' either building a default OverallLength from diameter, nozzles and flanges or taking the
    ''' given OverallLength and stripping flange allowances off it to get Length. Head nozzles get
    ''' TrueLocation and Location on the way, and RearHead and Shell get their CalculateLengthLater
    ''' flags. The front types A, B, C, N, D and the rear types L, M, N share one scheme, V heads
    ''' have a fixed default body, and K shells are split into port cylinders, cones and a main
    ''' shell.
    ''' </summary>
    Public Function CalculateCylinderLengths(ByRef Exch As SPExchanger, ByRef ExchTubes As SPTubes, ByRef StatHead As SPCylinder, ByRef cStatHeadNozzles As List(Of SPNozzle), ByRef Shell As SPCylinder, ByRef cShellNozzles As List(Of SPNozzle), ByRef RearHead As SPCylinder, ByRef cRearHeadNozzles As List(Of SPNozzle), ByRef VTypeInlet As SPVTypeHead, ByRef VTypeOutlet As SPVTypeHead, ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef InletTubeSheet As SPPlate, ByRef OutletTubesheet As SPPlate, ByRef TubeDistanceBetweenWelds As Single, ByRef ShellInletCylinder As SPCylinder, ByRef ShellOutletCylinder As SPCylinder, ByRef ShellInletCone As SPCone, ByRef ShellOutletCone As SPCone, ByRef BTypeHead As SPDishedHead, ByRef MTypeHead As SPDishedHead, ByRef FloatingDish As SPDishedHead, ByRef iUnits As Short, ByRef FloatingDishToShellClearance As Single, ByRef cSupports As List(Of SPSupport)) As Short

        Dim oNozzle As SPNozzle
        ' fMinLength holds the latest MinNozzleLocationLength result and is reused by the nozzle
        ' loops that follow each head's length step; it stays 0 when no call has been made.
        Dim fMinLength As Single
        Dim iReturnCode As Short
        Dim fLength As Single

        'now calculate the dimensions
        'First, lengths for "fixed length" items

        'Calculate the stationary head length...
        If Exch.FrontType = "A" Or Exch.FrontType = "B" Or Exch.FrontType = "C" Or Exch.FrontType = "N" Or Exch.FrontType = "D" Then
            '...but only if the type A, B, or C shell head is not already
            'part of the Exchanger object
            If StatHead.OverallLength < 0.001 Then 'Then we need to calculate the stathead length for all shell head types
                ' With no head nozzles the default body is a quarter of the diameter, for example
                ' 250 for a 1000 diameter head, before the cover-side and tubesheet-side
                ' allowances are added below.
                If cStatHeadNozzles.Count = 0 Then '...set the standard length
                    StatHead.OverallLength = StatHead.Diameter / 4
                ElseIf cStatHeadNozzles.Count = 1 Then
                    ' A single nozzle welded to the dished head does not sit on the cylinder, so
                    ' the quarter-diameter default is kept; WeldsTo is lower-cased first, so the
                    ' match ignores case.
                    If InStr(LCase(cStatHeadNozzles.Item(0).WeldsTo), "dished head") <> 0 Then '...just use standard length
                        StatHead.OverallLength = StatHead.Diameter / 4
                    Else '... nozzle weld is not to the exchanger's dished end
                        'First calculate the minimum length needed to avoid interference
                        'between any nozzle flanged ends and stope of the mating dished heads
                        fMinLength = MinNozzleLocationLength(StatHead, cStatHeadNozzles, TubeDistanceBetweenWelds)
                        'Now double it as each side will be the same length
                        StatHead.OverallLength = 2 * fMinLength
                    End If
                Else ' 2 or more nozzles
                    'First calculate the minimum length needed to avoid interference
                    'between any nozzle flanged ends and stope of the mating dished heads
                    fMinLength = MinNozzleLocationLength(StatHead, cStatHeadNozzles, TubeDistanceBetweenWelds)
                    'Now double it as each side will be the same length
                    StatHead.OverallLength = 2 * fMinLength
                End If
                'This next section applies to all types of exchangers
                If Exch.FrontType <> "B" Then
                    ' Fronts other than B add the thickness of the INLET_AT_COVER flange; a B
                    ' front adds the flat-head width only when BTypeHead is flat, and a dished B
                    ' head adds nothing at this step.
                    StatHead.OverallLength = StatHead.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "INLET_AT_COVER")
                Else
                    If BTypeHead.FlatHead Then StatHead.OverallLength = StatHead.OverallLength + CalculateTotalFlatHeadWidth(BTypeHead)
                End If
                'This is the simple case for an exchanger with Type B or C shell head - or item with nozzle defined as on tubesheet or shell
                StatHead.OverallLength = RoundUpToNearestFraction(StatHead.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "INLET_AT_TUBESHEET")) 'This is the actual length required if this item was added to the exchanger
            Else 'The Length is defined in the existing object
                ' The given-length branch runs the default branch in reverse: Length is the given
                ' overall value minus the same cover-side allowance and the INLET_AT_TUBESHEET
                ' flange thickness. For example, a given 600 with both flange thicknesses at 40
                ' leaves a Length of 520.
                StatHead.Length = StatHead.OverallLength
                'Target dimension given so need to reduce actual vessel length by flange face to face width
                If Exch.FrontType <> "B" Then
                    StatHead.Length = StatHead.Length - CalculateTotalFlangeThicknessFromItem(colFlanges, "INLET_AT_COVER")
                Else
                    If BTypeHead.FlatHead Then StatHead.Length = StatHead.Length - CalculateTotalFlatHeadWidth(BTypeHead)
                End If
                ' Both flange thicknesses come from CalculateTotalFlangeThickness, so only flanges
                ' whose type string contains SO reduce the length, and a missing dictionary key
                ' counts as 0.
                StatHead.Length = StatHead.Length - CalculateTotalFlangeThicknessFromItem(colFlanges, "INLET_AT_TUBESHEET")

                'set the minimum nozzle location for reference
                If cStatHeadNozzles.Count <> 0 Then
                    ' Even with a given length, MinNozzleLocationLength still runs so that each
                    ' head nozzle receives a MinLocation and unplaced nozzles below get a default
                    ' position; with no nozzles fMinLength keeps its earlier value, but the loop
                    ' then has nothing to place.
                    fMinLength = MinNozzleLocationLength(StatHead, cStatHeadNozzles, TubeDistanceBetweenWelds)
                End If
            End If

            'Then we have to check nozzle locations
            For Each oNozzle In cStatHeadNozzles
                ' A nozzle without a TrueLocation goes to fMinLength plus the same cover-side
                ' allowance that was added to the head length, rounded. The default head body is
                ' twice fMinLength, so such a nozzle sits at the middle of that default body.
                If oNozzle.TrueLocation < 0.001 Then
                    If Exch.FrontType <> "B" Then
                        oNozzle.TrueLocation = RoundUpToNearestFraction(fMinLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "INLET_AT_COVER"))
                    Else
                        If BTypeHead.FlatHead Then
                            oNozzle.TrueLocation = RoundUpToNearestFraction(fMinLength + CalculateTotalFlatHeadWidth(BTypeHead))
                        Else
                            oNozzle.TrueLocation = RoundUpToNearestFraction(fMinLength)
                        End If
                    End If
                End If
                ' Location is TrueLocation minus the cover-side allowance on every path here (0
                ' for a dished B head), so a user-given and a defaulted TrueLocation are converted
                ' the same way.
                If Exch.FrontType <> "B" Then
                    oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThicknessFromItem(colFlanges, "INLET_AT_COVER")
                Else
                    If BTypeHead.FlatHead Then
                        oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlatHeadWidth(BTypeHead)
                    Else
                        oNozzle.Location = oNozzle.TrueLocation
                    End If
                End If
            Next oNozzle

        ElseIf Exch.FrontType = "V" Then
            'We have to add the small end of the V type  to the "L" dimension
            If StatHead.OverallLength < 0.001 Then
                'We use a default length dimension
                If iUnits = eUnits.English Then
                    ' V fronts default the head body to 4 × 25.4 = 101.6 (four inches in
                    ' millimetres) for English units and to 100 otherwise, then add the
                    ' INLET_AT_TUBESHEET flange thickness to form OverallLength.
                    StatHead.OverallLength = 4 * 25.4
                Else
                    StatHead.OverallLength = 100
                End If
                StatHead.OverallLength = StatHead.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "INLET_AT_TUBESHEET")
            End If
            ' Unlike the A/B/C/N/D branch, Length is set here on both the default and the given
            ' path, always as OverallLength minus the tubesheet-side flange thickness.
            StatHead.Length = StatHead.OverallLength - CalculateTotalFlangeThicknessFromItem(colFlanges, "INLET_AT_TUBESHEET")
            ' The small cylinder of the V inlet gets the same 101.6 or 100 default but no flange
            ' allowance, so its Length simply mirrors OverallLength.
            If VTypeInlet.SmallCylinder.OverallLength < 0.001 Then
                'We use a default length dimension
                If iUnits = eUnits.English Then
                    VTypeInlet.SmallCylinder.OverallLength = 4 * 25.4
                Else
                    VTypeInlet.SmallCylinder.OverallLength = 100
                End If
            End If
            VTypeInlet.SmallCylinder.Length = VTypeInlet.SmallCylinder.OverallLength
        End If

        'Calcuate the rear head length as well
        RearHead.CalculateLengthLater = False
        ' Rear L, M and N heads repeat the front scheme with OUTLET_* flange keys, and M plays the
        ' part that B plays at the front: it adds a flat-head width instead of a cover flange
        ' thickness.
        If Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "N" Then
            If RearHead.OverallLength < 0.001 Then
                ' The default for a rear head without nozzles is again a quarter of its diameter.
                If cRearHeadNozzles.Count = 0 Then '...set the standard length
                    RearHead.OverallLength = RearHead.Diameter / 4
                ElseIf cRearHeadNozzles.Count = 1 Then
                    If InStr(LCase(cRearHeadNozzles.Item(0).WeldsTo), "dished head") <> 0 Then '...just use standard length
                        RearHead.OverallLength = RearHead.Diameter / 4
                    Else '... nozzle weld is not to the exchanger's dished end
                        'First calculate the minimum length needed to avoid interference
                        'between any nozzle flanged ends and stope of the mating dished heads
                        fMinLength = MinNozzleLocationLength(RearHead, cRearHeadNozzles, TubeDistanceBetweenWelds)
                        'Now double it as each side will be the same length
                        RearHead.OverallLength = 2 * fMinLength
                    End If
                Else ' 2 or more nozzles
                    ' With two or more rear nozzles the body is twice the largest nozzle minimum,
                    ' exactly as at the front.
                    fMinLength = MinNozzleLocationLength(RearHead, cRearHeadNozzles, TubeDistanceBetweenWelds)
                    'Now double it as each side will be the same length
                    RearHead.OverallLength = 2 * fMinLength
                End If
                'This next section applies to all types of exchangers
                If Exch.RearType <> "M" Then
                    RearHead.OverallLength = RearHead.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "OUTLET_AT_COVER")
                Else
                    If MTypeHead.FlatHead Then RearHead.OverallLength = RearHead.OverallLength + CalculateTotalFlatHeadWidth(MTypeHead)
                End If
                'This is the simple case for an exchanger with Type B or C shell head - or item with nozzle defined as on tubesheet or shell
                RearHead.OverallLength = RoundUpToNearestFraction(RearHead.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "OUTLET_AT_TUBESHEET")) 'This is the actual length required if this item was added to the exchanger
            Else 'The Length is defined in the existing object
                ' A given rear OverallLength is reduced by the cover or flat-head allowance and
                ' the OUTLET_AT_TUBESHEET thickness to get Length.
                RearHead.Length = RearHead.OverallLength
                'Target dimension given so need to reduce actual vessel length by flange face to face width
                If Exch.RearType <> "M" Then
                    RearHead.Length = RearHead.Length - CalculateTotalFlangeThicknessFromItem(colFlanges, "OUTLET_AT_COVER")
                Else
                    If MTypeHead.FlatHead Then RearHead.Length = RearHead.Length - CalculateTotalFlatHeadWidth(MTypeHead)
                End If
                RearHead.Length = RearHead.Length - CalculateTotalFlangeThicknessFromItem(colFlanges, "OUTLET_AT_TUBESHEET")

                'set the minimum nozzle location for reference
                If cRearHeadNozzles.Count <> 0 Then
                    fMinLength = MinNozzleLocationLength(RearHead, cRearHeadNozzles, TubeDistanceBetweenWelds)
                End If
            End If

            'Then we have to check nozzle locations
            For Each oNozzle In cRearHeadNozzles
                ' Rear nozzle defaults add only the OUTLET_AT_TUBESHEET flange thickness, not the
                ' cover-side allowance used for front nozzles, and Location removes that same
                ' thickness again.
                If oNozzle.TrueLocation < 0.001 Then
                    oNozzle.TrueLocation = RoundUpToNearestFraction(fMinLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "OUTLET_AT_TUBESHEET"))
                End If
                oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThicknessFromItem(colFlanges, "OUTLET_AT_TUBESHEET")
            Next oNozzle
        ElseIf Exch.RearType = "V" Then
            'We have to add the small end of the V type  to the "L" dimension
            If RearHead.OverallLength < 0.001 Then
                'We use a default length dimension
                If iUnits = eUnits.English Then
                    ' V rears use the same 101.6 or 100 default body as V fronts, plus the
                    ' OUTLET_AT_TUBESHEET thickness.
                    RearHead.OverallLength = 4 * 25.4
                Else
                    RearHead.OverallLength = 100
                End If
                RearHead.OverallLength = RearHead.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "OUTLET_AT_TUBESHEET")
            End If
            RearHead.Length = RearHead.OverallLength - CalculateTotalFlangeThicknessFromItem(colFlanges, "OUTLET_AT_TUBESHEET")
            If VTypeOutlet.SmallCylinder.OverallLength < 0.001 Then
                'We use a default length dimension
                If iUnits = eUnits.English Then
                    VTypeOutlet.SmallCylinder.OverallLength = 4 * 25.4
                Else
                    VTypeOutlet.SmallCylinder.OverallLength = 100
                End If
            End If
            VTypeOutlet.SmallCylinder.Length = VTypeOutlet.SmallCylinder.OverallLength
        ElseIf (Exch.RearType = "S" Or Exch.RearType = "T" Or Exch.RearType = "P" Or Exch.RearType = "W") And Exch.ShellType <> "K" Then
            If cRearHeadNozzles.Count = 0 Then
                If RearHead.OverallLength < 0.001 Then
                    ' In the no-nozzle default, GivenLength records the unset incoming
                    ' OverallLength and the body is half the diameter. For example, an 800
                    ' diameter gives a Length of 400 and an OverallLength of 400 plus the
                    ' shell-cover flange thickness, rounded.
                    RearHead.CalculateLengthLater = True
                    RearHead.GivenLength = RearHead.OverallLength
                    RearHead.Length = 0.5 * RearHead.Diameter
                    RearHead.OverallLength = RoundUpToNearestFraction(RearHead.Length + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_COVER_AT_SHELL"))
                Else
                    ' A given length only loses the shell-cover flange thickness; no cover or
                    ' flat-head allowance applies to these rear types.
                    RearHead.Length = RearHead.OverallLength - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_COVER_AT_SHELL")
                End If
            Else
                ' MinNozzleLocationLength must run before the loop below because it writes each
                ' nozzle's MinLocation, which the default placement reads.
                fMinLength = MinNozzleLocationLength(RearHead, cRearHeadNozzles, TubeDistanceBetweenWelds)
                If RearHead.OverallLength < 0.001 Then
                    RearHead.CalculateLengthLater = True
                    ' With nozzles, the default body is twice the largest nozzle minimum, and
                    ' GivenLength is set only after OverallLength has been computed.
                    RearHead.Length = 2 * fMinLength
                    RearHead.OverallLength = RoundUpToNearestFraction(RearHead.Length + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_COVER_AT_SHELL"))
                    RearHead.GivenLength = RearHead.OverallLength
                Else
                    RearHead.Length = RearHead.OverallLength - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_COVER_AT_SHELL")
                End If
                For Each oNozzle In cRearHeadNozzles
                    ' GivenLocation keeps the TrueLocation as it came in, before any default, so a
                    ' value near 0 there shows the nozzle was placed by this method.
                    oNozzle.GivenLocation = oNozzle.TrueLocation
                    If oNozzle.TrueLocation < 0.001 Then
                        ' Each nozzle here uses its own MinLocation rather than the largest
                        ' minimum over all nozzles, so a smaller nozzle is placed closer to the
                        ' flange than the largest one.
                        oNozzle.TrueLocation = RoundUpToNearestFraction(oNozzle.MinLocation + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_COVER_AT_SHELL"))
                    End If
                    oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_COVER_AT_SHELL")
                Next
            End If
        End If

        'Calculate the shell cylinder length
        Shell.CalculateLengthLater = False
        ' Non-K shells take their length from the tube bundle; K shells are handled in the Else
        ' branch further down.
        If Exch.ShellType <> "K" Then
            If Shell.OverallLength < 0.001 Then
                ' For a U rear the shell runs from the inlet tubesheet to the U bend plus
                ' clearance, minus the M head dished length. For example, a tube length of 6000,
                ' an inlet projection of 5, a tubesheet of 50, a flange width of 60, a bend of
                ' 800, a clearance of 50 and a dished length of 200 give 6000−5−50−60+400+50−200 =
                ' 6135.
                If Exch.RearType = "U" Then
                    Shell.OverallLength = ExchTubes.TubeLength - ExchTubes.TubeProjectionInlet - InletTubeSheet.Width - CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") _
                        + 0.5 * ExchTubes.UTubeBend + FloatingDishToShellClearance - CalculateDishedHeadLength(MTypeHead)
                    ' Length keeps the unrounded body before the flange thickness is added, so
                    ' Length and OverallLength differ by the flange thickness plus the rounding.
                    Shell.Length = Shell.OverallLength
                    Shell.OverallLength = RoundUpToNearestFraction(Shell.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET"))
                ElseIf Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "N" Or Exch.RearType = "V" Then
                    ' L, M, N and V rears have tubesheets at both ends, so the shell is the tube
                    ' length minus both projections and both tubesheet thicknesses, including
                    ' shell-side hubs. No flange is involved, so Length equals the rounded
                    ' OverallLength.
                    Shell.OverallLength = RoundUpToNearestFraction(ExchTubes.TubeLength - ExchTubes.TubeProjectionInlet - ExchTubes.TubeProjectionOutlet _
                        - CalculateTotalTubesheetThickness(InletTubeSheet) - CalculateTotalTubesheetThickness(OutletTubesheet))
                    Shell.Length = Shell.OverallLength
                Else
                    ' All other rear types take off the shell-cover and inlet-tubesheet flange
                    ' widths, 2.5 floating-head bolt-hole diameters and the split backing ring
                    ' width. Widths from CalculateTotalFlangeWidthFromItem count any flange type,
                    ' not just SO ones.
                    Shell.OverallLength = ExchTubes.TubeLength - ExchTubes.TubeProjectionInlet - ExchTubes.TubeProjectionOutlet _
                        - CalculateTotalTubesheetThickness(InletTubeSheet) - CalculateTotalTubesheetThickness(OutletTubesheet) _
                        - CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_SHELL_COVER")
                    Shell.OverallLength = Shell.OverallLength - CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") 'This is the actual length required if this item was added to the exchanger
                    ' FLOATING_HEAD_FLANGE is read by direct dictionary index, so the key must be
                    ' present whenever this branch runs; the FromItem helpers elsewhere fall back
                    ' to 0 for a missing key.
                    Shell.OverallLength = Shell.OverallLength - 2.5 * colFlanges("FLOATING_HEAD_FLANGE").BoltHoleDiameter 'This is the actual length required if this item was added to the exchanger
                    Shell.OverallLength = Shell.OverallLength - CalculateTotalFlangeWidthFromItem(colFlanges, "SPLIT_BACKING_RING") 'This is the actual length required if this item was added to the exchanger
                    Shell.Length = Shell.OverallLength
                    ' Both flange thicknesses are added back after Length is fixed, giving the
                    ' rounded overall length measured over the flanges.
                    Shell.OverallLength = RoundUpToNearestFraction(Shell.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") _
                        + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_SHELL_COVER"))
                End If
            Else
                ' A given shell OverallLength loses the flange thicknesses that the matching
                ' default branch would have added, so both paths leave the same relation between
                ' Length and OverallLength.
                If Exch.RearType = "U" Then
                    Shell.Length = Shell.OverallLength - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET")
                ElseIf Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "N" Or Exch.RearType = "V" Then
                    Shell.Length = Shell.OverallLength
                Else
                    Shell.Length = Shell.OverallLength - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_SHELL_COVER")
                End If
            End If
        Else 'we have a Kettle shell so caculate lengths accordingly
            ' A kettle shell is split into an inlet port cylinder, an inlet cone and the main
            ' shell, and, for L/M/N/V rears, an outlet cone and an outlet port cylinder.
            If ShellInletCylinder.OverallLength < 0.001 Then
                If cSupports.Count > 0 Then
                    ' The inlet cylinder defaults to the width of the first support when that
                    ' support is welded to the inlet port. A wrapper width below 0.0001 counts as
                    ' absent, so the baseplate width is used; otherwise the 101.6 or 100 default
                    ' applies.
                    If cSupports(0).WeldedTo = mEnums.eSupportWeldedTo.sShellInletPort Then
                        If cSupports(0).WrapperWidth < 0.0001 Then
                            ShellInletCylinder.OverallLength = cSupports(0).BaseplateWidth
                        Else
                            ShellInletCylinder.OverallLength = cSupports(0).WrapperWidth
                        End If
                    Else
                        If iUnits = eUnits.English Then
                            ShellInletCylinder.OverallLength = 4 * 25.4
                        Else
                            ShellInletCylinder.OverallLength = 100
                        End If
                    End If
                Else
                    If iUnits = eUnits.English Then
                        ShellInletCylinder.OverallLength = 4 * 25.4
                    Else
                        ShellInletCylinder.OverallLength = 100
                    End If
                End If
                ShellInletCylinder.Length = ShellInletCylinder.OverallLength
                ' The inlet port cylinder carries the SHELL_AT_INLET_TUBESHEET flange thickness in
                ' its OverallLength, while Length keeps the bare default.
                ShellInletCylinder.OverallLength = RoundUpToNearestFraction(ShellInletCylinder.OverallLength + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET"))
            Else
                ShellInletCylinder.Length = ShellInletCylinder.OverallLength - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET")
            End If
            If ShellOutletCylinder.OverallLength < 0.001 Then
                ' The outlet cylinder is sized from the second support only, so a kettle with
                ' fewer than two supports always gets the fixed default here.
                If cSupports.Count > 1 Then
                    If cSupports(1).WeldedTo = mEnums.eSupportWeldedTo.sShellOutletPort Then
                        If cSupports(1).WrapperWidth < 0.0001 Then
                            ShellOutletCylinder.OverallLength = cSupports(1).BaseplateWidth
                        Else
                            ShellOutletCylinder.OverallLength = cSupports(1).WrapperWidth
                        End If
                    Else
                        If iUnits = eUnits.English Then
                            ShellOutletCylinder.OverallLength = 4 * 25.4
                        Else
                            ShellOutletCylinder.OverallLength = 100
                        End If
                    End If
                Else
                    If iUnits = eUnits.English Then
                        ShellOutletCylinder.OverallLength = 4 * 25.4
                    Else
                        ShellOutletCylinder.OverallLength = 100
                    End If
                End If
                ShellOutletCylinder.Length = ShellOutletCylinder.OverallLength
                ' The outlet port cylinder gets no flange allowance; its OverallLength is only
                ' rounded, and a given value is copied straight into Length.
                ShellOutletCylinder.OverallLength = RoundUpToNearestFraction(ShellOutletCylinder.OverallLength)
            Else
                ShellOutletCylinder.Length = ShellOutletCylinder.OverallLength
            End If
            ' The shell length is built only when not given; the cone lengths worked out here also
            ' feed the total.
            If Shell.OverallLength < 0.001 Then
                'First, if we need a shell inlet cone we need to calculate its length
                If ShellInletCone.Length < 0.0001 Then
                    'Since we need to calc it here, we better have the angle
                    If ShellInletCone.Angle > 0.001 Then
                        ' The cone length is the diameter difference over the tangent of the angle
                        ' in degrees. For example, diameters 1400 and 1000 at 30° give 400 /
                        ' 0.57735 ≈ 692.8. With no angle the cone Length stays at its current
                        ' small value.
                        ShellInletCone.Length = (ShellInletCone.LargeDiameter - ShellInletCone.Diameter) / Math.Tan(Pi * ShellInletCone.Angle / 180.0#)
                    End If
                End If
                ' For L/M/N/V rears the main shell fills the tube length left after both
                ' projections, both tubesheets and both port cylinder and cone lengths.
                If Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "N" Or Exch.RearType = "V" Then
                    If ShellOutletCone.Length < 0.0001 Then
                        'Since we need to calc it here, we better have the angle
                        If ShellOutletCone.Angle > 0.001 Then
                            ' The outlet cone uses the same full-difference formula as the inlet
                            ' cone, matching the non-concentric case in CalculateConeLength.
                            ShellOutletCone.Length = (ShellOutletCone.LargeDiameter - ShellOutletCone.Diameter) / Math.Tan(Pi * ShellOutletCone.Angle / 180.0#)
                        End If
                    End If
                    Shell.OverallLength = RoundUpToNearestFraction(ExchTubes.TubeLength - ExchTubes.TubeProjectionInlet - ExchTubes.TubeProjectionOutlet _
                        - CalculateTotalTubesheetThickness(InletTubeSheet) - CalculateTotalTubesheetThickness(OutletTubesheet) _
                        - ShellInletCylinder.Length - ShellOutletCylinder.Length - ShellInletCone.Length - ShellOutletCone.Length)
                ElseIf Exch.RearType = "U" Then
                    'Find an outlet shell nozzle to get its diameter
                    fLength = 0
                    ' The last Liquid Out nozzle's diameter is kept, because each match overwrites
                    ' fLength; Outlet nozzles are searched only when no Liquid Out nozzle is
                    ' found.
                    For Each oNozzle In cShellNozzles
                        If oNozzle.NozzleFunction = "Liquid Out" Then
                            fLength = oNozzle.Diameter
                        End If
                    Next oNozzle
                    If fLength < 0.0001 Then
                        For Each oNozzle In cShellNozzles
                            If oNozzle.NozzleFunction = "Outlet" Then
                                fLength = oNozzle.Diameter
                            End If
                        Next oNozzle
                    End If
                    ' With an outlet nozzle diameter D, the shell reaches 50 + 2D past half the U
                    ' bend, so D = 150 adds 350. Without one it uses the clearance minus the M
                    ' head dished length, as the non-kettle U case does.
                    If fLength > 0.0001 Then
                        Shell.OverallLength = RoundUpToNearestFraction(ExchTubes.TubeLength - ExchTubes.TubeProjectionInlet - InletTubeSheet.Width _
                            - CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") - ShellInletCylinder.Length - ShellInletCone.Length + 0.5 * ExchTubes.UTubeBend + 50 + 2 * fLength)
                    Else
                        Shell.OverallLength = RoundUpToNearestFraction(ExchTubes.TubeLength - ExchTubes.TubeProjectionInlet - InletTubeSheet.Width _
                            - CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") - ShellInletCylinder.Length - ShellInletCone.Length + 0.5 * ExchTubes.UTubeBend + FloatingDishToShellClearance - CalculateDishedHeadLength(MTypeHead))
                    End If
                Else
                    'Find an outlet shell nozzle to get its diameter
                    fLength = 0
                    ' Floating-head kettles use the same outlet-diameter search as the U case.
                    For Each oNozzle In cShellNozzles
                        If oNozzle.NozzleFunction = "Liquid Out" Then
                            fLength = oNozzle.Diameter
                        End If
                    Next oNozzle
                    If fLength < 0.0001 Then
                        For Each oNozzle In cShellNozzles
                            If oNozzle.NozzleFunction = "Outlet" Then
                                fLength = oNozzle.Diameter
                            End If
                        Next oNozzle
                    End If
                    If fLength > 0.0001 Then
                        ' Here the shell also spans the floating head flange width and the
                        ' floating dish length; the flange is read by direct index, so
                        ' FLOATING_HEAD_FLANGE must exist in the dictionary.
                        Shell.OverallLength = RoundUpToNearestFraction(ExchTubes.TubeLength - ExchTubes.TubeProjectionInlet - InletTubeSheet.Width _
                            - CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") - ShellInletCylinder.Length - ShellInletCone.Length + colFlanges("FLOATING_HEAD_FLANGE").Width + CalculateDishedHeadLength(FloatingDish) + 50 + 2 * fLength)
                    Else
                        Shell.OverallLength = RoundUpToNearestFraction(ExchTubes.TubeLength - ExchTubes.TubeProjectionInlet - InletTubeSheet.Width _
                         - CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET") - ShellInletCylinder.Length - ShellInletCone.Length + colFlanges("FLOATING_HEAD_FLANGE").Width + CalculateDishedHeadLength(FloatingDish) + FloatingDishToShellClearance)
                    End If
                End If
            End If
            ' For K shells Length equals OverallLength whether the length was given or built here.
            Shell.Length = Shell.OverallLength
        End If 'Simple "K" check on shell type

    End Function

    ''' <summary>
    ''' Sets TrueLocation and Location on shell nozzles by a rule chosen from Exchanger.ShellType,
    ''' keeping any TrueLocation already at or above 0.001. It resolves the inlet and outlet shell
    ''' flanges, stores MinLocation on every shell nozzle, applies the shell-type rule, then places
    ''' any still-unplaced vents, drains, Inter nozzles and couplings.
    ''' </summary>
    Public Function CalculateShellNozzleLocations(ByRef DataSource As SPDataset) As Short

        Dim iReturnCode As Short
        Dim oNozzle As SPNozzle
        Dim oInletTubeSheetFlange As SPFlange
        Dim oOutletTubesheetFlange As SPFlange
        Dim fLength As Single
        Dim fMinLength As Single
        Dim fDistBetweenNozzles As Single
        Dim fArcLength As Single
        ' Slots 1 to 6 collect the kettle's Outlet nozzles so that they can be placed after every
        ' other nozzle has been classified.
        Dim cVentNozzles(6) As SPNozzle
        Dim iIndex As Short
        Dim iVentIndex As Short
        ' iGasOutletCount is the number of Vapour Out nozzles, used to space them evenly along the
        ' kettle shell.
        Dim iGasOutletCount As Short
        Dim iGasOutletIndex As Short
        Dim bGasOutlet As Boolean
        Dim bLiquidOutlet As Boolean
        ' iPhase counts the Inlet, Outlet, Liquid Out and Vapour Out nozzles, to detect the
        ' two-nozzle kettle case.
        Dim iPhase As Short

        With DataSource

            ' The flanges are looked up once; when GetFlange reports no flange, the variable is
            ' Nothing, which CalculateTotalFlangeThickness turns into 0.
            If GetFlange(.colFlanges, "SHELL_AT_INLET_TUBESHEET") Then
                oInletTubeSheetFlange = .colFlanges.Item("SHELL_AT_INLET_TUBESHEET")
            Else
                oInletTubeSheetFlange = Nothing
            End If
            If GetFlange(.colFlanges, "SHELL_AT_OUTLET") Then
                oOutletTubesheetFlange = .colFlanges.Item("SHELL_AT_OUTLET")
            Else
                oOutletTubesheetFlange = Nothing
            End If

            'Nozzles will be given locations automatically if they have not been given an actual location by the user.

            'Find the minimum nozzle location - i.e. the minimum distance from the attached end that no shell nozzle is allowed
            fMinLength = MinNozzleLocationLength(.ShellCylinder, .colShellNozzles, 1000 * .ShellDistanceBetweenWelds)

            ' The MinNozzleLocationLength call just above has already stored MinLocation on each
            ' shell nozzle, which the rules below read. Its distance is ShellDistanceBetweenWelds
            ' multiplied by 1000.
            If .colShellNozzles.Count > 0 Then
                Select Case .Exchanger.ShellType
                    ' For type E, the first two nozzles go near opposite ends. The outlet-end
                    ' position is OverallLength − MinLocation − the inlet flange thickness, so
                    ' with 4000, 300 and 40 it is 3660, while the near position would be 300 + 40
                    ' = 340.
                    Case "E"
                        'First one or two nozzles are located first just off the water boxes but enough room is left 
                        'for the inlet and outlet water box nozzle flange ends.
                        If .Exchanger.CounterCurrentFlow Then
                            If .colShellNozzles.Item(0).TrueLocation < 0.001 Then
                                .colShellNozzles.Item(0).TrueLocation = RoundUpToNearestFraction(.ShellCylinder.OverallLength - .colShellNozzles.Item(0).MinLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange))
                            End If
                            If .colShellNozzles.Count > 1 Then
                                If .colShellNozzles.Item(1).TrueLocation < 0.001 Then
                                    .colShellNozzles.Item(1).TrueLocation = RoundUpToNearestFraction(.colShellNozzles.Item(1).MinLocation + CalculateTotalFlangeThickness(oInletTubeSheetFlange))
                                End If
                            End If
                        Else
                            If .colShellNozzles.Item(0).TrueLocation < 0.001 Then
                                .colShellNozzles.Item(0).TrueLocation = RoundUpToNearestFraction(.colShellNozzles.Item(0).MinLocation + CalculateTotalFlangeThickness(oInletTubeSheetFlange))
                            End If
                            If .colShellNozzles.Count > 1 Then
                                If .colShellNozzles.Item(1).TrueLocation < 0.001 Then
                                    .colShellNozzles.Item(1).TrueLocation = RoundUpToNearestFraction(.ShellCylinder.OverallLength - .colShellNozzles.Item(1).MinLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange))
                                End If
                            End If
                        End If
                        ' Location is TrueLocation minus the inlet flange thickness for every
                        ' shell nozzle, whether its TrueLocation was given or set just above.
                        For Each oNozzle In .colShellNozzles
                            oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        Next oNozzle

                    ' Type F places both of the first two nozzles at the same offset, fMinLength
                    ' (the largest minimum over all shell nozzles) plus the inlet flange
                    ' thickness.
                    Case "F"
                        'Then the nozzles are located just off the tubesheets again but enough room is left 
                        'for the inlet and outlet water box nozzle flange ends
                        If .colShellNozzles.Item(0).TrueLocation < 0.001 Then
                            .colShellNozzles.Item(0).TrueLocation = RoundUpToNearestFraction(fMinLength + CalculateTotalFlangeThickness(oInletTubeSheetFlange))
                        End If
                        If .colShellNozzles.Count > 1 Then
                            If .colShellNozzles.Item(1).TrueLocation < 0.001 Then
                                .colShellNozzles.Item(1).TrueLocation = RoundUpToNearestFraction(fMinLength + CalculateTotalFlangeThickness(oInletTubeSheetFlange))
                            End If
                        End If
                        For Each oNozzle In .colShellNozzles
                            oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        Next oNozzle
                    Case "G"
                        ' Indices 1 and 2 are the second and third entries of the zero-based list;
                        ' both go to mid-length, and the first nozzle keeps whatever TrueLocation
                        ' it already has.
                        SetNozzleLocationFromItem(.colShellNozzles, 1, 0.5 * .ShellCylinder.Length, oInletTubeSheetFlange)
                        SetNozzleLocationFromItem(.colShellNozzles, 2, 0.5 * .ShellCylinder.Length, oInletTubeSheetFlange)
                        For Each oNozzle In .colShellNozzles
                            oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        Next oNozzle
                    Case "H"
                        ' Type H puts indices 1 and 3 at a quarter of the shell Length and indices
                        ' 2 and 4 at three quarters, so a 4000 shell gives 1000 and 3000. An index
                        ' beyond the list is skipped by the helper's Try.
                        SetNozzleLocationFromItem(.colShellNozzles, 1, 0.25 * .ShellCylinder.Length, oInletTubeSheetFlange)
                        SetNozzleLocationFromItem(.colShellNozzles, 2, 0.75 * .ShellCylinder.Length, oInletTubeSheetFlange)
                        SetNozzleLocationFromItem(.colShellNozzles, 3, 0.25 * .ShellCylinder.Length, oInletTubeSheetFlange)
                        SetNozzleLocationFromItem(.colShellNozzles, 4, 0.75 * .ShellCylinder.Length, oInletTubeSheetFlange)
                        For Each oNozzle In .colShellNozzles
                            oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        Next oNozzle
                    Case "I"
                        SetNozzleLocationFromItem(.colShellNozzles, 3, 0.5 * .ShellCylinder.Length, oInletTubeSheetFlange)
                        If .colShellNozzles.Item(0).TrueLocation < 0.001 Then
                            .colShellNozzles.Item(0).TrueLocation = RoundUpToNearestFraction(.colShellNozzles.Item(0).MinLocation + CalculateTotalFlangeThickness(oInletTubeSheetFlange))
                        End If
                        If .colShellNozzles.Count > 1 Then
                            If .colShellNozzles.Item(1).TrueLocation < 0.001 Then
                                .colShellNozzles.Item(1).TrueLocation = RoundUpToNearestFraction(.ShellCylinder.OverallLength - .colShellNozzles.Item(1).MinLocation - CalculateTotalFlangeThickness(oOutletTubesheetFlange))
                            End If
                        End If
                        ' The Location of the second nozzle subtracts the inlet flange thickness
                        ' even though its TrueLocation was built with the outlet flange, and the
                        ' loop below recomputes Location the same way for all nozzles.
                        .colShellNozzles.Item(0).Location = .colShellNozzles.Item(0).TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        If .colShellNozzles.Count > 1 Then
                            .colShellNozzles.Item(1).Location = .colShellNozzles.Item(1).TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        End If
                        For Each oNozzle In .colShellNozzles
                            oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        Next oNozzle
                    Case "J"
                        'Then the nozzles are located just off the tubesheets again but enough room is left 
                        'for the inlet and outlet water box nozzle flange ends
                        If .colShellNozzles.Count > 1 Then
                            ' Type J places the second nozzle near the inlet end and the third
                            ' near the far end, each only if it has no TrueLocation yet.
                            If .colShellNozzles.Item(1).TrueLocation < 0.001 Then
                                .colShellNozzles.Item(1).TrueLocation = RoundUpToNearestFraction(.colShellNozzles.Item(1).MinLocation + CalculateTotalFlangeThickness(oInletTubeSheetFlange))
                            End If
                            .colShellNozzles.Item(1).Location = .colShellNozzles.Item(1).TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        End If
                        If .colShellNozzles.Count > 2 Then
                            If .colShellNozzles.Item(2).TrueLocation < 0.001 Then
                                .colShellNozzles.Item(2).TrueLocation = RoundUpToNearestFraction(.ShellCylinder.OverallLength - .colShellNozzles.Item(2).MinLocation - CalculateTotalFlangeThickness(oOutletTubesheetFlange))
                            End If
                            .colShellNozzles.Item(2).Location = .colShellNozzles.Item(2).TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        End If
                        ' When the block above has already assigned index 1, this call finds
                        ' TrueLocation set and only converts it to Location, also marking
                        ' LocationSetByUser.
                        SetNozzleLocationFromItem(.colShellNozzles, 1, 0.5 * .ShellCylinder.Length, oInletTubeSheetFlange)
                        For Each oNozzle In .colShellNozzles
                            oNozzle.Location = oNozzle.TrueLocation - CalculateTotalFlangeThickness(oInletTubeSheetFlange)
                        Next oNozzle
                    ' Kettle rules place nozzles through SetKettleNozzleLocations, which copies
                    ' TrueLocation to Location without any flange offset.
                    Case "K" 'A Kettle style exchanger
                        ' Vapour Out nozzles are counted first so each can be spaced by its order
                        ' among them; iGasOutletIndex starts at 0 for whichever branch runs.
                        iGasOutletCount = 0
                        iGasOutletIndex = 0
                        For Each oNozzle In .colShellNozzles
                            If oNozzle.NozzleFunction = "Vapour Out" Then
                                iGasOutletCount = iGasOutletCount + 1
                            End If
                        Next oNozzle
                        ' Rears L, M, N and V mean a kettle with a fixed outlet tubesheet and an
                        ' outlet cone and cylinder.
                        If .Exchanger.RearType = "L" Or .Exchanger.RearType = "M" Or .Exchanger.RearType = "N" Or .Exchanger.RearType = "V" Then
                            iPhase = 0
                            For Each oNozzle In .colShellNozzles
                                If oNozzle.NozzleFunction = "Inlet" Or oNozzle.NozzleFunction = "Outlet" Or oNozzle.NozzleFunction = "Liquid Out" Or oNozzle.NozzleFunction = "Vapour Out" Then
                                    iPhase = iPhase + 1
                                End If
                            Next oNozzle
                            ' With exactly two process nozzles, only the first two list entries
                            ' are placed, whatever their function: at mid-cone on the cone named
                            ' by WeldsTo if welded to a cone, otherwise at mid shell.
                            If iPhase = 2 Then
                                ' Cone-welded nozzles get the outlet cone when WeldsTo contains
                                ' "Shell Outlet" and the inlet cone otherwise, and that Cone
                                ' reference is stored on the nozzle for later use in
                                ' CheckNozzleStandouts.
                                If .colShellNozzles.Item(0).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                    If InStr(.colShellNozzles.Item(0).WeldsTo, "Shell Outlet") <> 0 Then
                                        .colShellNozzles.Item(0).Cone = .ShellOutletCone
                                        SetKettleNozzleLocations(.colShellNozzles.Item(0), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                    Else
                                        .colShellNozzles.Item(0).Cone = .ShellInletCone
                                        SetKettleNozzleLocations(.colShellNozzles.Item(0), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                    End If
                                Else
                                    SetKettleNozzleLocations(.colShellNozzles.Item(0), 0.5 * .ShellCylinder.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                End If
                                If .colShellNozzles.Count > 1 Then
                                    If .colShellNozzles.Item(1).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                        If InStr(.colShellNozzles.Item(1).WeldsTo, "Shell Outlet") <> 0 Then
                                            .colShellNozzles.Item(1).Cone = .ShellOutletCone
                                            SetKettleNozzleLocations(.colShellNozzles.Item(1), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        Else
                                            .colShellNozzles.Item(1).Cone = .ShellInletCone
                                            SetKettleNozzleLocations(.colShellNozzles.Item(1), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    Else
                                        SetKettleNozzleLocations(.colShellNozzles.Item(1), 0.5 * .ShellCylinder.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                    End If
                                End If
                            Else
                                ' Otherwise each nozzle is placed by its function, and Outlet
                                ' nozzles are set aside, because their rule depends on whether any
                                ' Liquid Out or Vapour Out nozzle exists, which is known only
                                ' after the whole list is seen.
                                bGasOutlet = False
                                bLiquidOutlet = False
                                For iIndex = 1 To 6
                                    ' The vent slots are cleared on each call so that entries from
                                    ' an earlier call do not leak into the placement loop.
                                    cVentNozzles(iIndex) = Nothing
                                Next iIndex
                                iVentIndex = 0
                                For Each oNozzle In .colShellNozzles
                                    Select Case oNozzle.NozzleFunction
                                        Case "Inlet"
                                            If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                                If InStr(oNozzle.WeldsTo, "Shell Outlet") <> 0 Then
                                                    oNozzle.Cone = .ShellOutletCone
                                                    SetKettleNozzleLocations(oNozzle, 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                Else
                                                    oNozzle.Cone = .ShellInletCone
                                                    SetKettleNozzleLocations(oNozzle, 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                End If
                                            Else
                                                ' An Inlet on the shell goes to its own MinLocation
                                                ' from the inlet end.
                                                SetKettleNozzleLocations(oNozzle, oNozzle.MinLocation, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Case "Liquid Out"
                                            bLiquidOutlet = True
                                            If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                                If InStr(oNozzle.WeldsTo, "Shell Outlet") <> 0 Then
                                                    oNozzle.Cone = .ShellOutletCone
                                                    SetKettleNozzleLocations(oNozzle, 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                Else
                                                    oNozzle.Cone = .ShellInletCone
                                                    SetKettleNozzleLocations(oNozzle, 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                End If
                                            Else
                                                ' A Liquid Out nozzle goes to the far end, at Length
                                                ' minus its own MinLocation.
                                                SetKettleNozzleLocations(oNozzle, .ShellCylinder.Length - oNozzle.MinLocation, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Case "Vapour Out"
                                            bGasOutlet = True
                                            iGasOutletIndex = iGasOutletIndex + 1
                                            If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                                If InStr(oNozzle.WeldsTo, "Shell Outlet") <> 0 Then
                                                    oNozzle.Cone = .ShellOutletCone
                                                    SetKettleNozzleLocations(oNozzle, 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                Else
                                                    oNozzle.Cone = .ShellInletCone
                                                    SetKettleNozzleLocations(oNozzle, 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                End If
                                            Else
                                                ' The k-th Vapour Out of n goes to k·Length/(n+1);
                                                ' for a 3000 shell with two outlets that is 1000 and
                                                ' 2000.
                                                SetKettleNozzleLocations(oNozzle, iGasOutletIndex * .ShellCylinder.Length / (iGasOutletCount + 1), .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Case "Outlet"
                                            iVentIndex = iVentIndex + 1
                                            cVentNozzles(iVentIndex) = oNozzle
                                    End Select
                                Next oNozzle
                                ' An Outlet goes to mid shell if any Liquid Out exists, otherwise
                                ' to the far end minus its MinLocation if any Vapour Out exists.
                                ' With neither, an Angle below 90 or above 270 means mid shell,
                                ' and anything from 90 to 270 means the far end.
                                For iIndex = 1 To iVentIndex
                                    If bLiquidOutlet And Not cVentNozzles(iIndex) Is Nothing Then
                                        If cVentNozzles(iIndex).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                            If InStr(cVentNozzles(iIndex).WeldsTo, "Shell Outlet") <> 0 Then
                                                cVentNozzles(iIndex).Cone = .ShellOutletCone
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            Else
                                                cVentNozzles(iIndex).Cone = .ShellInletCone
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Else
                                            SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellCylinder.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    ElseIf bGasOutlet And Not cVentNozzles(iIndex) Is Nothing Then
                                        If cVentNozzles(iIndex).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                            If InStr(cVentNozzles(iIndex).WeldsTo, "Shell Outlet") <> 0 Then
                                                cVentNozzles(iIndex).Cone = .ShellOutletCone
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            Else
                                                cVentNozzles(iIndex).Cone = .ShellInletCone
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Else
                                            SetKettleNozzleLocations(cVentNozzles(iIndex), .ShellCylinder.Length - cVentNozzles(iIndex).MinLocation, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    ElseIf Not cVentNozzles(iIndex) Is Nothing Then
                                        If cVentNozzles(iIndex).Angle < 90 Or cVentNozzles(iIndex).Angle > 270 Then
                                            If cVentNozzles(iIndex).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                                If InStr(cVentNozzles(iIndex).WeldsTo, "Shell Outlet") <> 0 Then
                                                    cVentNozzles(iIndex).Cone = .ShellOutletCone
                                                    SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                Else
                                                    cVentNozzles(iIndex).Cone = .ShellInletCone
                                                    SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                End If
                                            Else
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellCylinder.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Else
                                            If cVentNozzles(iIndex).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                                If InStr(cVentNozzles(iIndex).WeldsTo, "Shell Outlet") <> 0 Then
                                                    cVentNozzles(iIndex).Cone = .ShellOutletCone
                                                    SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                Else
                                                    cVentNozzles(iIndex).Cone = .ShellInletCone
                                                    SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                                End If
                                            Else
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), .ShellCylinder.Length - cVentNozzles(iIndex).MinLocation, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        End If
                                    End If
                                Next iIndex
                            End If
                        Else 'We have a kettle with a straight or U rear head and therefore has a floating tubesheet/head assembly
                            ' Kettles with other rears apply the same per-function rules without
                            ' the two-nozzle shortcut; bGasOutlet, bLiquidOutlet and the vent
                            ' slots are reset here too.
                            bGasOutlet = False
                            bLiquidOutlet = False
                            For iIndex = 1 To 6
                                cVentNozzles(iIndex) = Nothing
                            Next iIndex
                            iVentIndex = 0
                            For Each oNozzle In .colShellNozzles
                                Select Case oNozzle.NozzleFunction
                                    Case "Inlet"
                                        If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                            If InStr(oNozzle.WeldsTo, "Shell Outlet") <> 0 Then
                                                oNozzle.Cone = .ShellOutletCone
                                                SetKettleNozzleLocations(oNozzle, 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            Else
                                                oNozzle.Cone = .ShellInletCone
                                                SetKettleNozzleLocations(oNozzle, 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Else
                                            SetKettleNozzleLocations(oNozzle, oNozzle.MinLocation, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    Case "Liquid Out"
                                        bLiquidOutlet = True
                                        If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                            If InStr(oNozzle.WeldsTo, "Shell Outlet") <> 0 Then
                                                oNozzle.Cone = .ShellOutletCone
                                                SetKettleNozzleLocations(oNozzle, 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            Else
                                                oNozzle.Cone = .ShellInletCone
                                                SetKettleNozzleLocations(oNozzle, 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Else
                                            SetKettleNozzleLocations(oNozzle, .ShellCylinder.Length - oNozzle.MinLocation, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    Case "Vapour Out"
                                        bGasOutlet = True
                                        iGasOutletIndex = iGasOutletIndex + 1
                                        If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                            If InStr(oNozzle.WeldsTo, "Shell Outlet") <> 0 Then
                                                oNozzle.Cone = .ShellOutletCone
                                                SetKettleNozzleLocations(oNozzle, 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            Else
                                                oNozzle.Cone = .ShellInletCone
                                                SetKettleNozzleLocations(oNozzle, 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Else
                                            SetKettleNozzleLocations(oNozzle, iGasOutletIndex * .ShellCylinder.Length / (iGasOutletCount + 1), .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    Case "Outlet"
                                        iVentIndex = iVentIndex + 1
                                        cVentNozzles(iVentIndex) = oNozzle
                                End Select
                            Next oNozzle

                            ' The deferred Outlet nozzles follow the same
                            ' liquid-then-vapour-then-angle order as in the branch above.
                            For iIndex = 1 To iVentIndex
                                If bLiquidOutlet And Not cVentNozzles(iIndex) Is Nothing Then
                                    If cVentNozzles(iIndex).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                        If InStr(cVentNozzles(iIndex).WeldsTo, "Shell Outlet") <> 0 Then
                                            cVentNozzles(iIndex).Cone = .ShellOutletCone
                                            SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        Else
                                            cVentNozzles(iIndex).Cone = .ShellInletCone
                                            SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    Else
                                        SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellCylinder.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                    End If
                                ElseIf bGasOutlet And Not cVentNozzles(iIndex) Is Nothing Then
                                    If cVentNozzles(iIndex).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                        If InStr(cVentNozzles(iIndex).WeldsTo, "Shell Outlet") <> 0 Then
                                            cVentNozzles(iIndex).Cone = .ShellOutletCone
                                            SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        Else
                                            cVentNozzles(iIndex).Cone = .ShellInletCone
                                            SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    Else
                                        SetKettleNozzleLocations(cVentNozzles(iIndex), .ShellCylinder.Length - cVentNozzles(iIndex).MinLocation, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                    End If
                                ElseIf Not cVentNozzles(iIndex) Is Nothing Then
                                    If cVentNozzles(iIndex).Angle < 90 Or cVentNozzles(iIndex).Angle > 270 Then
                                        If cVentNozzles(iIndex).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                            If InStr(cVentNozzles(iIndex).WeldsTo, "Shell Outlet") <> 0 Then
                                                cVentNozzles(iIndex).Cone = .ShellOutletCone
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            Else
                                                cVentNozzles(iIndex).Cone = .ShellInletCone
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Else
                                            SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellCylinder.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    Else
                                        If cVentNozzles(iIndex).WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                                            If InStr(cVentNozzles(iIndex).WeldsTo, "Shell Outlet") <> 0 Then
                                                cVentNozzles(iIndex).Cone = .ShellOutletCone
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellOutletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            Else
                                                cVentNozzles(iIndex).Cone = .ShellInletCone
                                                SetKettleNozzleLocations(cVentNozzles(iIndex), 0.5 * .ShellInletCone.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                            End If
                                        Else
                                            SetKettleNozzleLocations(cVentNozzles(iIndex), .ShellCylinder.Length - cVentNozzles(iIndex).MinLocation, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                                        End If
                                    End If
                                End If
                            Next iIndex

                        End If
                    ' Type X spacing is the shell Length, rounded to a whole number,
                    ' integer-divided by one plus half the nozzle count. For a 3000 shell with 4
                    ' nozzles that is 3000 \ 3 = 1000, so inlets go to 1000 and 2000 and outlets
                    ' to 1000 and 2000, counted separately.
                    Case "X"
                        fDistBetweenNozzles = CLng(.ShellCylinder.Length) \ (1 + .colShellNozzles.Count \ 2)
                        'Set all inlets at the location x D and all outlets at y D.
                        fLength = 0
                        ' fLength and fArcLength serve as running positions for inlets and outlets
                        ' respectively, not as lengths or arcs.
                        fArcLength = 0
                        For Each oNozzle In .colShellNozzles
                            Select Case oNozzle.NozzleFunction
                                Case "Inlet"
                                    fLength = fLength + fDistBetweenNozzles
                                    SetNozzleLocations(oNozzle, fLength, oInletTubeSheetFlange)
                                Case "Outlet"
                                    fArcLength = fArcLength + fDistBetweenNozzles
                                    SetNozzleLocations(oNozzle, fArcLength, oInletTubeSheetFlange)
                            End Select
                        Next oNozzle
                    Case Else
                        'Shell types without a rule here keep their current nozzle elevations.
                End Select
            End If


            'Now we have to set the location of the nozzles with flanges welded to the shell
            For Each oNozzle In .colShellNozzles
                ' On a kettle, vents, drains, Inter nozzles and couplings go to mid shell only if
                ' still unplaced, because SetKettleNozzleLocations keeps an existing TrueLocation.
                If .Exchanger.ShellType = "K" Then

                    Select Case oNozzle.NozzleFunction
                        Case "Vent", "Drain", "Inter"
                            SetKettleNozzleLocations(oNozzle, 0.5 * .ShellCylinder.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                    End Select
                    If oNozzle.Coupling Then
                        SetKettleNozzleLocations(oNozzle, 0.5 * .ShellCylinder.Length, .ShellCylinder, .ShellInletCylinder, .ShellInletCone, oInletTubeSheetFlange)
                    End If
                Else
                    ' On other shells Liquid Out and Vapour Out join this list. A TrueLocation set
                    ' earlier in this method is treated by SetNozzleLocations as given, so it is
                    ' kept and LocationSetByUser becomes True.
                    Select Case oNozzle.NozzleFunction
                        Case "Vent", "Drain", "Inter", "Liquid Out", "Vapour Out"
                            SetNozzleLocations(oNozzle, 0.5 * .ShellCylinder.Length, oInletTubeSheetFlange)
                    End Select
                    If oNozzle.Coupling Then SetNozzleLocations(oNozzle, 0.5 * .ShellCylinder.Length, oInletTubeSheetFlange)

                End If

            Next oNozzle

        End With 'DataSource
        ' The local flange references are cleared once all nozzles are placed.
        oInletTubeSheetFlange = Nothing
        oOutletTubesheetFlange = Nothing
    End Function


    ''' <summary>
    ''' Returns the largest clearance any nozzle needs from the end of the cylinder, and stores each
    ''' nozzle's own requirement in its MinLocation. The clearance is the larger of the weld
    ''' distance plus twice the wall plus half the nozzle or pad diameter, and the
    ''' ReinforcementLength. For example, distance 50, wall 10, nozzle 200, pad 300 and
    ''' reinforcement 150 give 50+20+150 = 220. An empty list returns 0.
    ''' </summary>
    Private Function MinNozzleLocationLength(ByRef Cyl As SPCylinder, ByRef cNozzles As List(Of SPNozzle), ByRef DistanceBetweenWelds As Single) As Single

        Dim iReturnCode As Short
        Dim fMinLength As Single = 0
        Dim fLength As Single
        Dim oNozzle As SPNozzle

        For Each oNozzle In cNozzles
            ' fLength is reset for each nozzle so that MinLocation is that nozzle's own need,
            ' while fMinLength keeps the maximum over the whole list.
            fLength = 0
            If DistanceBetweenWelds + 2 * Cyl.Thickness + 0.5 * oNozzle.Diameter > fMinLength Then fMinLength = DistanceBetweenWelds + 2 * Cyl.Thickness + 0.5 * oNozzle.Diameter
            If DistanceBetweenWelds + 2 * Cyl.Thickness + 0.5 * oNozzle.Diameter > fLength Then fLength = DistanceBetweenWelds + 2 * Cyl.Thickness + 0.5 * oNozzle.Diameter
            If DistanceBetweenWelds + 2 * Cyl.Thickness + 0.5 * oNozzle.ReinforcingPadDiameter > fMinLength Then fMinLength = DistanceBetweenWelds + 2 * Cyl.Thickness + 0.5 * oNozzle.ReinforcingPadDiameter
            If DistanceBetweenWelds + 2 * Cyl.Thickness + 0.5 * oNozzle.ReinforcingPadDiameter > fLength Then fLength = DistanceBetweenWelds + 2 * Cyl.Thickness + 0.5 * oNozzle.ReinforcingPadDiameter
            If oNozzle.ReinforcementLength > fMinLength Then fMinLength = oNozzle.ReinforcementLength
            If oNozzle.ReinforcementLength > fLength Then fLength = oNozzle.ReinforcementLength
            oNozzle.MinLocation = fLength
        Next oNozzle

        MinNozzleLocationLength = fMinLength

    End Function

    ''' <summary>
    ''' Only flanges whose type string contains SO take up length: width plus hub width plus hub
    ''' land length minus weld set-in. For example, 40 + 20 + 10 − 5 = 65. Any other flange type, or
    ''' Nothing, gives 0.
    ''' </summary>
    Public Function CalculateTotalFlangeThickness(ByRef Fl As SPFlange) As Single

        Dim sFlangeType As String

        'Sets the flange height of the element for use in calculating the distance to the end of the element
        If Not Fl Is Nothing Then
            sFlangeType = Fl.FlangeTypeString
            If InStr(sFlangeType, "SO") <> 0 Then
                CalculateTotalFlangeThickness = Fl.Width + Fl.HubWidth + Fl.HubLandLength - Fl.WeldSetInDistance
            Else
                CalculateTotalFlangeThickness = 0
            End If
        Else
            CalculateTotalFlangeThickness = 0
        End If
    End Function

    ''' <summary>
    ''' The tubesheet takes up its plate width, plus the shell-side hub length when the shell-side
    ''' joint type contains "Hub"; Nothing gives 0.
    ''' </summary>
    Private Function CalculateTotalTubesheetThickness(ByRef TubeSheet As SPPlate) As Single

        'Sets the tubesheet thickness for use in calculating the distance to the end of the element
        If Not TubeSheet Is Nothing Then
            If InStr(TubeSheet.ShellsideWeldedJointType, "Hub") <> 0 Then
                CalculateTotalTubesheetThickness = TubeSheet.Width + TubeSheet.ShellsideHubLength
            Else
                CalculateTotalTubesheetThickness = TubeSheet.Width
            End If
        Else
            CalculateTotalTubesheetThickness = 0
        End If
    End Function


    ''' <summary>
    ''' When TrueLocation is unset, Location takes Dist and TrueLocation adds the flange thickness
    ''' and is rounded. Otherwise the existing TrueLocation wins, Location is derived from it, and
    ''' the nozzle is flagged LocationSetByUser.
    ''' </summary>
    Public Function SetNozzleLocations(ByRef Noz As SPNozzle, ByRef Dist As Single, ByRef Fl As SPFlange) As Short

        If Noz.TrueLocation < 0.001 Then
            Noz.Location = Dist
            Noz.TrueLocation = RoundUpToNearestFraction(Noz.Location + CalculateTotalFlangeThickness(Fl))
        Else
            Noz.Location = Noz.TrueLocation - CalculateTotalFlangeThickness(Fl)
            Noz.LocationSetByUser = True
        End If

    End Function

    ''' <summary>
    ''' Kettle nozzles are measured without any flange offset: TrueLocation is only rounded from
    ''' Dist when unset, and Location then always equals TrueLocation.
    ''' </summary>
    Private Function SetKettleNozzleLocations(ByRef Noz As SPNozzle, ByRef Dist As Single, ByRef Shell As SPCylinder, ByRef ShellInletCylinder As SPCylinder, ByRef ShellInletCone As SPCone, ByRef Fl As SPFlange) As Short

        If Noz.TrueLocation < 0.001 Then
            Noz.TrueLocation = RoundUpToNearestFraction(Dist)
        End If
        Noz.Location = Noz.TrueLocation

    End Function

    ''' <summary>
    ''' Sums the front head or V inlet, the shell, nozzle standouts past dished heads, cover plates
    ''' or dished ends, the rear head, the kettle port sections, the tubesheets and the flange
    ''' widths. Flange widths come from CalculateTotalFlangeWidth, which counts any flange type and,
    ''' when DrawFacing is set, its gasket facing. The function also updates cone Length or Angle
    ''' through CalculateConeLength.
    ''' </summary>
    Public Function CalculateTotalExchangerLength(ByRef Exch As SPExchanger, ByRef InletCoverPlate As SPPlate, ByRef OutletCoverPlate As SPPlate, ByRef StatHead As SPCylinder, ByRef BTypeHead As SPDishedHead, ByRef InletTubeSheet As SPPlate, ByRef Shell As SPCylinder, ByRef ShellInletCylinder As SPCylinder, ByRef ShellInletCone As SPCone, ByRef ShellOutletCone As SPCone, ByRef ShellOutletCylinder As SPCylinder, ByRef OutletTubesheet As SPPlate,
                                                       ByRef RearHead As SPCylinder, ByRef MTypeHead As SPDishedHead, ByRef VTypeInlet As SPVTypeHead, ByRef VTypeOutlet As SPVTypeHead,
                                                       ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef colStatHeadNozzles As List(Of SPNozzle), ByRef colRearHeadNozzles As List(Of SPNozzle)) As Single


        Dim iReturnCode As Short
        Dim oNozzle As SPNozzle

        'Stationary head and shell lengths
        If Not Exch.FrontType = "V" Then
            ' OverallLength values already include the SO flange thicknesses added in
            ' CalculateCylinderLengths.
            CalculateTotalExchangerLength = StatHead.OverallLength + Shell.OverallLength
        Else
            ' A V front adds its small cylinder, its channel cone and the bare head and shell
            ' Lengths, then the first head nozzle's FlangeHeightL, so at least one stationary-head
            ' nozzle must exist for a V front.
            CalculateTotalExchangerLength = VTypeInlet.SmallCylinder.OverallLength + CalculateConeLength(VTypeInlet.ChannelCone) + StatHead.Length + Shell.Length
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + colStatHeadNozzles.Item(0).FlangeHeightL
        End If

        'Now we have stationary flange nozzle extension astandoutsto be added for a tubesheet which extends into the first dished end.
        For Each oNozzle In colStatHeadNozzles
            ' For a nozzle on the dished head, no standout adds 200 plus its flange height. A
            ' standout shorter than the dished length is added whole, and a longer one adds only
            ' its excess: with a dished length of 250, a standout of 400 adds 150 and a standout
            ' of 200 adds 200.
            If InStr(LCase(oNozzle.WeldsTo), "dished head") <> 0 Then
                If oNozzle.Standout < 0.0001 Then
                    CalculateTotalExchangerLength = CalculateTotalExchangerLength + 200 + oNozzle.FlangeHeightL
                Else
                    If oNozzle.Standout < CalculateDishedHeadLength(BTypeHead) Then
                        CalculateTotalExchangerLength = CalculateTotalExchangerLength + oNozzle.Standout
                    Else
                        CalculateTotalExchangerLength = CalculateTotalExchangerLength + oNozzle.Standout - CalculateDishedHeadLength(BTypeHead)
                    End If
                End If
            End If
        Next oNozzle
        'Now we have rear flange nozzle extension astandoutsto be added for a tubesheet which extends into the first dished end.
        For Each oNozzle In colRearHeadNozzles
            ' Rear dished-head nozzles follow the same rule, measured against the MTypeHead dished
            ' length.
            If InStr(LCase(oNozzle.WeldsTo), "dished head") <> 0 Then
                If oNozzle.Standout < 0.0001 Then
                    CalculateTotalExchangerLength = CalculateTotalExchangerLength + 200 + oNozzle.FlangeHeightL
                Else
                    If oNozzle.Standout < CalculateDishedHeadLength(MTypeHead) Then
                        CalculateTotalExchangerLength = CalculateTotalExchangerLength + oNozzle.Standout
                    Else
                        CalculateTotalExchangerLength = CalculateTotalExchangerLength + oNozzle.Standout - CalculateDishedHeadLength(MTypeHead)
                    End If
                End If
            End If
        Next oNozzle


        'Next we have the front head lengths
        If Exch.FrontType = "B" Then
            ' A B front adds its dished length; any other non-V front adds the cover plate width
            ' and the INLET_AT_COVER flange width.
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + CalculateDishedHeadLength(BTypeHead)
        ElseIf Not Exch.FrontType = "V" Then
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + InletCoverPlate.Width + CalculateTotalFlangeWidthFromItem(colFlanges, "INLET_AT_COVER")
        End If
        'The tubesheet flange extension
        CalculateTotalExchangerLength = CalculateTotalExchangerLength + CalculateTotalFlangeWidthFromItem(colFlanges, "INLET_AT_TUBESHEET")
        'Rear headLengths
        'Rear Head V detail
        If Exch.RearType = "V" Then
            ' A V rear adds its small cylinder, cone and head Length, plus the first rear nozzle's
            ' flange height only when such a nozzle exists.
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + VTypeOutlet.SmallCylinder.OverallLength + CalculateConeLength(VTypeOutlet.ChannelCone) + RearHead.Length
            If colRearHeadNozzles.Count > 0 Then
                CalculateTotalExchangerLength = CalculateTotalExchangerLength + colRearHeadNozzles(0).FlangeHeightL
            End If
        ElseIf Not Exch.RearType = "U" Then
            ' U rears add no rear head cylinder; every other non-V rear adds
            ' RearHead.OverallLength.
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + RearHead.OverallLength
        End If
        'Rear head tube bundle dished end
        If Exch.RearType = "M" Or Exch.RearType = "S" Or Exch.RearType = "T" Or Exch.RearType = "U" Then
            ' Rears M, S, T and U add the dished length of MTypeHead, which for U is the
            ' shell-cover end.
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + CalculateDishedHeadLength(MTypeHead)
        ElseIf Exch.RearType = "L" Or Exch.RearType = "N" Then
            ' L and N rears end in a cover plate and its OUTLET_AT_COVER flange instead of a
            ' dished end.
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + OutletCoverPlate.Width + CalculateTotalFlangeWidthFromItem(colFlanges, "OUTLET_AT_COVER")
        ElseIf Exch.RearType = "P" Or Exch.RearType = "W" Then
            'First, remove the tubesheet thickness from OverAllLength to get the head+flange lemgth
            If MTypeHead.FlatHead Then
                ' A flat P or W head adds a cover plate like L or N; a dished one removes the
                ' RearHead.OverallLength added above and puts the dished length in its place.
                CalculateTotalExchangerLength = CalculateTotalExchangerLength + OutletCoverPlate.Width + CalculateTotalFlangeWidthFromItem(colFlanges, "OUTLET_AT_COVER")
            Else
                CalculateTotalExchangerLength = CalculateTotalExchangerLength - RearHead.OverallLength
                CalculateTotalExchangerLength = CalculateTotalExchangerLength + CalculateDishedHeadLength(MTypeHead)
            End If
        End If

        'Kettle last shell dimensions
        If Exch.ShellType = "K" Then
            'Shell inlet
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + ShellInletCylinder.Length + CalculateConeLength(ShellInletCone)
            'Shell outlet for angled kettle
            If Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "N" Or Exch.RearType = "V" Then
                ' The outlet cone and cylinder exist only for L/M/N/V kettles, matching the split
                ' made in CalculateCylinderLengths.
                CalculateTotalExchangerLength = CalculateTotalExchangerLength + CalculateConeLength(ShellOutletCone) + ShellOutletCylinder.OverallLength
            End If
        End If

        'Now the inlet tubesheet
        CalculateTotalExchangerLength = CalculateTotalExchangerLength + InletTubeSheet.Width
        'Now the outlet tubesheet
        If Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "V" Then
            ' L, M and V add the outlet tubesheet and its flange width, and N adds only the
            ' tubesheet width. Other rears add the inlet tubesheet shell flange width instead,
            ' unless the front is N.
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + OutletTubesheet.Width + CalculateTotalFlangeWidthFromItem(colFlanges, "OUTLET_AT_TUBESHEET")
        ElseIf Exch.RearType = "N" Then
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + OutletTubesheet.Width
        ElseIf Not Exch.FrontType = "N" Then
            CalculateTotalExchangerLength = CalculateTotalExchangerLength + CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET")
        End If
        'The shell to shell cover flange connection thicknesses
        CalculateTotalExchangerLength = CalculateTotalExchangerLength + CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_SHELL_COVER") + CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_COVER_AT_SHELL")

    End Function

    ''' <summary>
    ''' Works out the depth of a dished head, stores it in DHead.Height and returns it; once Height
    ''' is set, CalculateDishedHeadLength uses it instead of recomputing. Nothing gives 0, and a
    ''' DishedHeadType outside 0 to 4 gives 0.
    ''' </summary>
    Public Function CalculateDishedHeadHeight(ByRef DHead As SPDishedHead) As Single

        Dim fDHHeight As Single
        Dim fSmallRadius As Single
        Dim fBigRadius As Single
        Dim fHalfWidth As Single

        'first calculate the Dished Head  height
        If Not DHead Is Nothing Then 'We have a B  head
            If DHead.FlatHead Then
                fDHHeight = DHead.FlatHeadWidth 'FT = BT-(t+th)-er-ed
            Else
                Select Case DHead.DishedHeadType
                    Case 0, 1, 3, 4 'unless otherwise specified
                        ' For a torispherical shape, the knuckle centre lies D/2 − knuckle from
                        ' the axis and crown − knuckle from the crown centre; their offset along
                        ' the axis, subtracted from crown + thickness, is the depth. For example,
                        ' D 1000, knuckle 100, crown 1000 and thickness 10 give √(900² − 400²) ≈
                        ' 806.2 and a height of about 203.8.
                        fHalfWidth = 0.5 * DHead.Diameter - DHead.KnuckleRadius
                        fSmallRadius = DHead.CrownRadius - DHead.KnuckleRadius
                        ' When the knuckle centre would lie beyond the crown sphere, the square
                        ' root has no real value, so the depth falls back to a quarter of the
                        ' diameter plus the thickness.
                        If fSmallRadius * fSmallRadius - fHalfWidth * fHalfWidth < 0 Then
                            fDHHeight = 0.25 * DHead.Diameter + DHead.Thickness
                        Else
                            fBigRadius = Math.Sqrt(fSmallRadius * fSmallRadius - fHalfWidth * fHalfWidth)
                            fDHHeight = DHead.CrownRadius + DHead.Thickness - fBigRadius
                        End If
                    Case 2
                        ' Type 2 uses half the diameter plus the thickness as its depth.
                        fDHHeight = 0.5 * DHead.Diameter + DHead.Thickness
                End Select
            End If
            CalculateDishedHeadHeight = fDHHeight
            DHead.Height = CalculateDishedHeadHeight
        Else
            CalculateDishedHeadHeight = 0
        End If

    End Function

    ''' <summary>
    ''' Counts every flange, not only SO ones: width plus hub width plus hub land length minus weld
    ''' set-in. Nothing gives 0.
    ''' </summary>
    Private Function CalculateTotalFlangeWidth(ByRef Fl As SPFlange) As Single

        'Sets the flange height of the element for use in calculating the distance to the end of the element
        If Not Fl Is Nothing Then
            CalculateTotalFlangeWidth = Fl.Width + Fl.HubWidth + Fl.HubLandLength - Fl.WeldSetInDistance
            ' The gasket facing depth is added only while DrawFacing is True, which
            ' CalculateInletAssemblyLengthWithFacings switches on for its call.
            If Fl.DrawFacing Then CalculateTotalFlangeWidth = CalculateTotalFlangeWidth + Fl.GasketFacingDepth
        Else
            CalculateTotalFlangeWidth = 0
        End If

    End Function

    Public Function CalculateConeLength(ByRef Co As SPCone) As Single
        'This function calculates the legnth of the passed cone item.  If an angle is given, the length is
        'calculated from the diameters and the angle; otherwise, if a length is given, the angle is calculated
        'from the diameters and the length. The cone length is returned.
        If Not Co Is Nothing Then
            ' A non-concentric cone uses the full diameter difference, and a concentric one uses
            ' half of it, since it tapers on both sides. With diameters 1400 and 1000 at 30°, that
            ' gives about 692.8 and 346.4 before rounding.
            If Not Co.Concentric Then 'we calculate the cone legnth to determine the distance between the centerlines at the large end
                If Co.Angle > 0.001 Then
                    Co.Length = (Co.LargeDiameter - Co.Diameter) / Math.Tan(Pi * Co.Angle / 180.0#)
                    Co.Length = RoundUpToNearestFraction(Co.Length)
                ElseIf Co.Length > 0.001 Then
                    ' With only a length given, the angle is solved back from the diameters, so
                    ' after this call Co holds a consistent pair of length and angle.
                    Co.Angle = Math.Atan((Co.LargeDiameter - Co.Diameter) / Co.Length) * 180.0# / Pi
                End If
            Else 'concentric cone
                If Co.Angle > 0.001 Then
                    Co.Length = (Co.LargeDiameter - Co.Diameter) / (2 * Math.Tan(Pi * Co.Angle / 180.0#))
                    Co.Length = RoundUpToNearestFraction(Co.Length)
                Else
                    If Co.Length > 0.001 Then Co.Angle = Math.Atan((Co.LargeDiameter - Co.Diameter) / (2 * Co.Length)) * 180.0# / Pi
                End If
            End If

            CalculateConeLength = Co.Length
        Else
            CalculateConeLength = 0
        End If

    End Function

    ''' <summary>
    ''' Type 1 subtracts the flat-head set-in distance from the width, types 2 and 3 add it, and any
    ''' other type or Nothing gives 0.
    ''' </summary>
    Private Function CalculateTotalFlatHeadWidth(ByRef Dh As SPDishedHead) As Single

        'Sets the width of the flat head
        If Not Dh Is Nothing Then
            If Dh.DishedHeadType = 1 Then
                CalculateTotalFlatHeadWidth = Dh.FlatHeadWidth - Dh.FlatHeadSetInDistance 'This is the base width of a Type C head
            ElseIf Dh.DishedHeadType = 2 Or Dh.DishedHeadType = 3 Then
                CalculateTotalFlatHeadWidth = Dh.FlatHeadWidth + Dh.FlatHeadSetInDistance
            Else
                CalculateTotalFlatHeadWidth = 0
            End If
        Else
            CalculateTotalFlatHeadWidth = 0
        End If

    End Function

    ''' <summary>
    ''' Returns the depth of a spherical dish as the outside radius minus the distance from the
    ''' sphere centre to the dish base. For example, crown 500 and thickness 10 give an outside
    ''' radius of 510; with diameter 800, √(510² − 400²) ≈ 316.4 and the depth is about 193.6. When
    ''' the outside radius does not exceed half the diameter, the result stays 0.
    ''' </summary>
    Public Function CalculateFloatingDishEnd(ByRef FloatingDish As SPDishedHead) As Single

        Dim fOutsideRadius As Single
        Dim fLength As Single
        Dim fCathetus As Single

        With FloatingDish
            'We calculate the floating dish depth from the diameters and the radii
            'First check that the dish is not a false sphere i.e. the dish is less than a hemisphere
            fOutsideRadius = .CrownRadius + .Thickness
            If fOutsideRadius - 0.5 * .Diameter > 0.000001 Then
                fCathetus = -Math.Sqrt(fOutsideRadius ^ 2 - (0.5 * .Diameter) ^ 2) 'This is the distance to the centre of the sphere from the base of the dish
                fLength = fCathetus + fOutsideRadius
                CalculateFloatingDishEnd = fLength
            End If
        End With

    End Function


    ''' <summary>
    ''' Places the first two supports. Kettle supports welded to a cone or port go to the middle of
    ''' that part; other horizontal supports default to 250 from each end of the shell. A defaulted
    ''' support is then pushed away from any nozzle at 180° that lies too close, and a support
    ''' without a standout is raised to clear the tallest nozzle standout.
    ''' </summary>
    Public Function CalculateSupportLocations(ByRef colSupports As List(Of SPSupport), ByRef Exch As SPExchanger, ByRef Shell As SPCylinder, ByRef colShellNozzles As List(Of SPNozzle), ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef ShellInletCone As SPCone, ByRef ShellOutletCone As SPCone, ByRef ShellInletCylinder As SPCylinder, ByRef ShellOutletCylinder As SPCylinder) As Short

        'Start 250 mm from each end and look for any nozzles that are within 350mm of these lowest locations.
        'If the nozzle is inside the smallest distance, then move the support position in until it is 100 + 250 away
        'Repeat method for the 2nd highest point, but of course, the above test is done excluding section of the shell
        'that has already been the beginning or end of a match, and of course in reverse order.

        'Locations are assigned for a floating support first, either end for a vertical, or otherwise for the 1st nozzle.

        Dim iReturnCode As Short
        ' These Short flags hold 0 or −1, the value True converts to, and are combined with
        ' Boolean tests through And.
        Dim iStandoutFlag1 As Short = 0 'Set when the first support has no standout given
        Dim iStandoutFlag2 As Short = 0 'Set when the second support has no standout given
        Dim oNozzle As SPNozzle
        Dim fSupportToNozzles As Single
        ' iStandoutAdjusted flags mark a support whose position this method set; iSupport…AtStart
        ' and iSupport…AtPort mark kettle supports on a cone or port, which are kept out of the
        ' later default and nozzle-clearance steps.
        Dim iStandoutAdjusted1 As Short = 0 'Used for support at start of shell
        Dim iSupport1AtStart As Short = 0 'Used for support at start of shell
        Dim iSupport1AtPort As Short = 0 'Used for support at start of shell
        Dim iStandoutAdjusted2 As Short = 0 'Used for support at end of shell
        Dim iSupport2AtStart As Short = 0 'Used for support at end of shell
        Dim iSupport2AtPort As Short = 0 'Used for support at end of shell


        If colSupports.Count > 0 Then
            If Exch.ShellType = "K" And colSupports(0).WeldedTo = mEnums.eSupportWeldedTo.sShellInlet Then
                ' A kettle support on the inlet cone defaults to the middle of the cone length,
                ' measured without a flange offset.
                If colSupports(0).TrueLocation < 0.0001 Then colSupports(0).TrueLocation = 0.5 * ShellInletCone.Length
                colSupports(0).Location = colSupports(0).TrueLocation
                iStandoutAdjusted1 = True
                iSupport1AtStart = True
            End If

            If Exch.ShellType = "K" And colSupports(0).WeldedTo = mEnums.eSupportWeldedTo.sShellInletPort Then
                If colSupports(0).TrueLocation < 0.0001 Then colSupports(0).TrueLocation = 0.5 * ShellInletCylinder.Length
                colSupports(0).Location = colSupports(0).TrueLocation
                ' A support on the inlet port goes to mid-cylinder, and its TrueLocation then adds
                ' the inlet tubesheet flange thickness; for example, a 100 port and a 40 flange
                ' give 50 + 40 = 90, rounded. A given TrueLocation is also treated as Location and
                ' shifted the same way.
                colSupports(0).TrueLocation = RoundUpToNearestFraction(colSupports(0).Location + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET"))
                iStandoutAdjusted1 = True
                iSupport1AtPort = True
            End If
        End If

        If colSupports.Count > 1 Then
            If Exch.ShellType = "K" And colSupports(1).WeldedTo = mEnums.eSupportWeldedTo.sShellOutlet Then
                If colSupports(1).TrueLocation < 0.0001 Then colSupports(1).TrueLocation = 0.5 * ShellOutletCone.Length
                colSupports(1).Location = colSupports(1).TrueLocation
                iStandoutAdjusted2 = True
                iSupport2AtStart = True
            End If

            If Exch.ShellType = "K" And colSupports(1).WeldedTo = mEnums.eSupportWeldedTo.sShellOutletPort Then
                If colSupports(1).TrueLocation < 0.0001 Then colSupports(1).TrueLocation = 0.5 * ShellOutletCylinder.Length
                colSupports(1).Location = colSupports(1).TrueLocation
                ' The outlet port support gets no flange offset, matching the outlet port
                ' cylinder, which also carries none.
                colSupports(1).TrueLocation = RoundUpToNearestFraction(colSupports(1).Location)
                iStandoutAdjusted2 = True
                iSupport2AtPort = True
            End If
        End If


        'Set the support locations at both ends of the straight shell length
        '........................first  support
        If colSupports.Count > 0 Then
            ' The first support's minimum is 250 from the inlet end; for floating-head exchangers
            ' whose front is not N, the default TrueLocation also adds the inlet tubesheet flange
            ' thickness.
            colSupports(0).MinLocation = 250
            'If it is the first support from the start, then check that it is at least 250 mm from the end
            If colSupports(0).TrueLocation < 0.001 And Exch.Horizontal And iSupport1AtStart = 0 And iSupport1AtPort = 0 Then
                If Exch.FloatingHead = True And Exch.FrontType <> "N" Then
                    colSupports(0).TrueLocation = RoundUpToNearestFraction(colSupports(0).MinLocation + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET"))
                Else
                    colSupports(0).TrueLocation = RoundUpToNearestFraction(colSupports(0).MinLocation)
                End If
                iStandoutAdjusted1 = True
            End If
        End If
        '.......................second support
        If colSupports.Count > 1 Then
            ' The second support's minimum is measured back from the far end: a 5000 shell gives
            ' 4750.
            colSupports(1).MinLocation = Shell.OverallLength - 250
            If colSupports(1).TrueLocation < 0.001 And Exch.Horizontal And iSupport2AtStart = 0 And iSupport2AtPort = 0 Then
                If Exch.FloatingHead = True And Exch.FrontType <> "N" Then
                    colSupports(1).TrueLocation = RoundUpToNearestFraction(colSupports(1).MinLocation + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET"))
                Else
                    colSupports(1).TrueLocation = RoundUpToNearestFraction(colSupports(1).MinLocation)
                End If
                iStandoutAdjusted2 = True
            End If
        End If


        'Set the internal location
        If Exch.FloatingHead = True And Exch.FrontType <> "N" Then
            ' Location strips the inlet flange thickness only for floating-head exchangers whose
            ' front is not N, matching how the default TrueLocation was built; kettle cone and
            ' port supports keep the Location already set.
            If iSupport1AtStart = 0 And iSupport1AtPort = 0 And colSupports.Count > 0 Then
                colSupports(0).Location = colSupports(0).TrueLocation - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET")
            End If
            If iSupport2AtStart = 0 And iSupport2AtPort = 0 And colSupports.Count > 1 Then
                colSupports(1).Location = colSupports(1).TrueLocation - CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET")
            End If
        Else
            If iSupport1AtStart = 0 And iSupport1AtPort = 0 And colSupports.Count > 0 Then
                colSupports(0).Location = colSupports(0).TrueLocation
            End If
            If iSupport2AtStart = 0 And iSupport2AtPort = 0 And colSupports.Count > 1 Then
                colSupports(1).Location = colSupports(1).TrueLocation
            End If
        End If


        'Check if nozzle and support is within 350 mm of each other.  If yes then set the support 100 mm away and 250 mm from the end.
        If colSupports.Count > 0 Then
            ' A support with no standout is flagged so that the loop below can raise its standout
            ' to clear the nozzles.
            If colSupports(0).Standout < 0.001 Then
                iStandoutFlag1 = -1
            End If
        End If
        If colSupports.Count > 1 Then
            If colSupports(1).Standout < 0.001 Then
                iStandoutFlag2 = -1
            End If
        End If
        For Each oNozzle In colShellNozzles
            ' Only nozzles whose Angle is 180° are checked against support positions.
            If Math.Abs(oNozzle.Angle - 180) < 0.001 Then
                If Not oNozzle.ReinforcingPad Then
                    ' The clearance radius is half the nozzle diameter, or half the pad diameter
                    ' when a reinforcing pad is present.
                    fSupportToNozzles = 0.5 * oNozzle.Diameter
                Else
                    fSupportToNozzles = 0.5 * oNozzle.ReinforcingPadDiameter
                End If

                'Check the first nozzle and support
                If colSupports.Count > 0 Then
                    ' A defaulted first support within 350 plus that radius of such a nozzle moves
                    ' to the nozzle location plus the radius plus 350. For example, a nozzle at
                    ' 400 with a 100 radius against a support at 250 is 150 < 450 away, so the
                    ' support moves to 850. Supports with user-given locations are not moved.
                    If iStandoutAdjusted1 And iSupport1AtStart = 0 And iSupport1AtPort = 0 And Math.Abs(colSupports(0).Location - oNozzle.Location) < 350 + fSupportToNozzles Then
                        colSupports(0).Location = oNozzle.Location + fSupportToNozzles + 100 + 250
                        If Exch.FloatingHead = True And Exch.FrontType <> "N" Then
                            colSupports(0).TrueLocation = colSupports(0).Location + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET")
                        Else
                            colSupports(0).TrueLocation = colSupports(0).Location
                        End If
                    End If
                End If

                'Check the 2nd nozzle and support
                If colSupports.Count > 1 Then
                    If iStandoutAdjusted2 And iSupport2AtStart = 0 And iSupport2AtPort = 0 And Math.Abs(colSupports(1).Location - oNozzle.Location) < 350 + fSupportToNozzles Then
                        ' The second support moves towards the inlet end instead: a nozzle at 4600
                        ' with a radius of 100 pulls a support at 4750 to 4150.
                        colSupports(1).Location = oNozzle.Location - fSupportToNozzles - 100 - 250
                        If Exch.FloatingHead = True And Exch.FrontType <> "N" Then
                            colSupports(1).TrueLocation = colSupports(1).Location + CalculateTotalFlangeThicknessFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET")
                        Else
                            colSupports(1).TrueLocation = colSupports(1).Location
                        End If
                    End If
                End If

            End If

            'If the standout does not clear the nozzle, then move the support out as well
            If colSupports.Count > 0 Then
                ' A support that came in without a standout ends with a standout 50 beyond the
                ' tallest standout among all shell nozzles, not only those at 180°.
                If iStandoutFlag1 And (oNozzle.Standout + 50 > colSupports(0).Standout) Then
                    colSupports(0).Standout = oNozzle.Standout + 50
                End If
            End If
            If colSupports.Count > 1 Then
                If iStandoutFlag2 And (oNozzle.Standout + 50 > colSupports(1).Standout) Then
                    colSupports(1).Standout = oNozzle.Standout + 50
                End If
            End If

        Next oNozzle

    End Function

    ''' <summary>
    ''' Sends the inlet and outlet end lengths as two labelled values through NotifyMechx, reusing
    ''' the one labelled-value object, so each Notify sees the label and value written just before
    ''' it.
    ''' </summary>
    Public Sub SendMechanicalEndlengthsToMechx(ByRef InletEndLength As Single, ByRef OutletEndLength As Single, ByRef InletEndSpace As Single, ByRef OutletEndSpace As Single, ByRef oMechEventHandler As Object, ByRef oMechLabelledValue As Object)

        Dim oLabeledValue As Object = Nothing
        Dim oReturnVal As Object = Nothing

        'InletLength
        Call NotifyMechx("Tube Bundle:Tubes|586,2|1", InletEndLength, oMechLabelledValue, oReturnVal, oMechEventHandler)

        'OutletLength
        Call NotifyMechx("Tube Bundle:Tubes|586,3|1", OutletEndLength, oMechLabelledValue, oReturnVal, oMechEventHandler)

        oLabeledValue = Nothing
        oReturnVal = Nothing

    End Sub

    ''' <summary>
    ''' Fills the late-bound labelled value with the identifier and value, points MechReturnVar at
    ''' the same object, and passes it to the handler's Notify. Any exception from Notify is
    ''' swallowed, so a failing handler does not stop the caller.
    ''' </summary>
    Private Sub NotifyMechx(ByRef Ident As String, ByRef Value As Single, ByRef MechReturnValue As Object, ByRef MechReturnVar As Object, ByRef oMechEventHandler As Object)

        MechReturnValue.sLabel = Ident
        MechReturnValue.vValue = Value
        MechReturnVar = MechReturnValue

        'Notify with these events
        Try
            oMechEventHandler.Notify(MechReturnVar)
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Starts from the tube length, adds half the U bend for U rears, or the floating dish length
    ''' plus the flange width for T rears, then adds 25. For example, tubes of 6000 with an 800 bend
    ''' give 6000 + 400 + 25 = 6425.
    ''' </summary>
    Public Function CalculatePullingLength(ByRef Exch As SPExchanger, ByRef ExchTubes As SPTubes, ByRef FloatingDish As SPDishedHead, ByRef FloatingFlange As SPFlange) As Single

        CalculatePullingLength = ExchTubes.TubeLength

        'Calculate component lengths for certain condtions
        'If we have a tube bundle with M (Floating Head) tubesheet head or with a P tubesheet
        If Exch.RearType = "U" Then
            CalculatePullingLength = CalculatePullingLength + 0.5 * ExchTubes.UTubeBend
        ElseIf Exch.RearType = "T" Then
            CalculatePullingLength = CalculatePullingLength + CalculateDishedHeadLength(FloatingDish) + FloatingFlange.Width
        End If

        'We extend the pull length by a fixed amount to allow for safe protection of the tube ends during the pulling operation.
        CalculatePullingLength = CalculatePullingLength + 25 'In mm

    End Function

    ''' <summary>
    ''' Gives a standout to nozzles that lack one. For each of the front head, shell and rear head
    ''' it finds a target standout: the largest given standout, or else the largest flange height
    ''' plus radius plus wall, plus 200. Sections of equal diameter share one target. Flange-only
    ''' nozzles and openings are never changed.
    ''' </summary>
    Public Function CheckNozzleStandouts(ByRef Exch As SPExchanger, ByRef StatHead As SPCylinder, ByRef cStatHeadNozzles As List(Of SPNozzle), ByRef Shell As SPCylinder, ByRef cShellNozzles As List(Of SPNozzle), ByRef ShellInletCylinder As SPCylinder,
                                  ByRef RearHead As SPCylinder, ByRef cRearHeadNozzles As List(Of SPNozzle), ByRef InletChannelDishedHead As SPDishedHead, ByRef OutletChannelDishedHead As SPDishedHead, ByRef ShellInletCone As SPCone, ByRef ShellOutletCone As SPCone) As Short

        Dim oNozzle As SPNozzle
        Dim iIndex As Short
        Dim iSideIndex As Short
        Dim iSideIndex2 As Short
        Dim iShellSideIndex2 As Short
        Dim fShellStandardLength As Single

        Dim fStatOptimumLength As Single
        Dim fRearOptimumLength As Single
        Dim fShellOptimumLength As Single
        Dim fStatStandardMinLength As Single
        Dim fRearStandardMinLength As Single
        Dim fShellStandardMinLength As Single

        Dim iStandardStandoutAdjust As Short
        Dim iStandoutsAdjusted As Short
        Dim iShellStandoutsAdjusted As Short
        Dim iStandoutsGiven As Short


        'Standout length adjustments.
        'This subroutine is used to get a foir idea f what length to set the stand out of a nozzle to in case it hasnt been provided
        'It is used after the 3D locations for the nozzles have been calculated in ComponentLocations().

        fShellStandardLength = Shell.Diameter + 2 * Shell.Thickness
        fStatOptimumLength = 0
        fStatStandardMinLength = 0
        fShellOptimumLength = 0
        fShellStandardMinLength = 0
        fRearOptimumLength = 0
        fRearStandardMinLength = 0
        iSideIndex = 0
        iSideIndex2 = 0
        iShellSideIndex2 = 0
        ' iStandoutsGiven starts at True (−1) and drops to 0 as soon as any counted nozzle lacks a
        ' standout, which enables the fill-in pass at the end.
        iStandoutsGiven = True

        For Each oNozzle In cStatHeadNozzles
            ' Front nozzles on the dished head are left out of the target, because their standout
            ' is built from the dished head instead.
            If Not oNozzle.NozzleType = mEnums.eNozzleType.nFlangeOnly And Not oNozzle.NozzleType = mEnums.eNozzleType.nOpening And Not oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWDishedHead Then
                If oNozzle.Standout > fStatOptimumLength Then
                    fStatOptimumLength = oNozzle.Standout
                    iSideIndex = 1
                    iSideIndex2 = iIndex
                ElseIf oNozzle.FlangeHeightL + 0.5 * StatHead.Diameter + StatHead.Thickness > fStatStandardMinLength Then
                    ' The standard minimum is flange height plus radius plus wall; for example, a
                    ' 150 flange height on a 1000 head with a 10 wall gives 150 + 500 + 10 = 660.
                    fStatStandardMinLength = oNozzle.FlangeHeightL + 0.5 * StatHead.Diameter + StatHead.Thickness
                    iStandardStandoutAdjust = 1
                    iStandoutsAdjusted = iIndex
                End If
                If oNozzle.Standout < 0.0001 Then
                    iStandoutsGiven = 0
                End If
            End If
        Next oNozzle

        'Now compare with the maximum shell standout
        For Each oNozzle In cShellNozzles
            ' Shell nozzles are not filtered by WeldedTo, so cone nozzles also count towards the
            ' shell target.
            If Not oNozzle.NozzleType = mEnums.eNozzleType.nFlangeOnly And Not oNozzle.NozzleType = mEnums.eNozzleType.nOpening Then
                If oNozzle.Standout > fShellOptimumLength Then
                    fShellOptimumLength = oNozzle.Standout
                    iSideIndex = 2
                    iShellSideIndex2 = iIndex
                ElseIf oNozzle.FlangeHeightL + 0.5 * fShellStandardLength > fShellStandardMinLength Then
                    ' With a 1000 shell and a 10 wall the reference is 1020, so a 150 flange
                    ' height gives 150 + 510 = 660 as the shell standard minimum.
                    fShellStandardMinLength = oNozzle.FlangeHeightL + 0.5 * fShellStandardLength
                    iStandardStandoutAdjust = 1
                    iShellStandoutsAdjusted = iIndex
                End If
                If oNozzle.Standout < 0.0001 Then
                    iStandoutsGiven = 0
                End If
            End If
        Next oNozzle
        'Finally we compare the rear head max with those standard
        For Each oNozzle In cRearHeadNozzles
            If Not oNozzle.NozzleType = mEnums.eNozzleType.nFlangeOnly And Not oNozzle.NozzleType = mEnums.eNozzleType.nOpening And Not oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWDishedHead Then
                If oNozzle.Standout > fRearOptimumLength Then
                    fRearOptimumLength = oNozzle.Standout
                    iSideIndex = 3
                    iSideIndex2 = iIndex
                ElseIf oNozzle.FlangeHeightL + 0.5 * RearHead.Diameter + RearHead.Thickness > fRearStandardMinLength Then
                    fRearStandardMinLength = oNozzle.FlangeHeightL + 0.5 * RearHead.Diameter + RearHead.Thickness
                    iStandardStandoutAdjust = 1
                    iStandoutsAdjusted = iIndex
                End If
                If oNozzle.Standout < 0.0001 Then
                    iStandoutsGiven = 0
                End If
            End If
        Next oNozzle

        ' A section with no given standout falls back to its standard minimum plus 200, so the 660
        ' above becomes 860.
        If fStatOptimumLength < 0.0001 Then
            fStatOptimumLength = fStatStandardMinLength + 200
        End If
        If fShellOptimumLength < 0.0001 Then
            fShellOptimumLength = fShellStandardMinLength + 200
        End If
        If fRearOptimumLength < 0.0001 Then
            fRearOptimumLength = fRearStandardMinLength + 200
        End If
        'If Heads and Shell are equal diameter then we try to line up the nozzle tall ends if possible
        If Math.Abs(StatHead.Diameter - Shell.Diameter) < 0.0001 Then 'we have a stat head we match for neatness
            ' When the front head and shell diameters match, both take the larger target so that
            ' the flange ends line up.
            If fStatOptimumLength > fShellOptimumLength Then
                fShellOptimumLength = fStatOptimumLength
            Else
                fStatOptimumLength = fShellOptimumLength
            End If
        End If
        If Math.Abs(StatHead.Diameter - RearHead.Diameter) < 0.0001 Then 'we have a stat head we match for neatness
            If fRearOptimumLength > fStatOptimumLength Then
                ' When the rear head matches the front head and its target is larger, the shell
                ' target follows too, but only if the shell was already aligned with the front
                ' head.
                If Math.Abs(fStatOptimumLength - fShellOptimumLength) < 0.0001 Then
                    fShellOptimumLength = fRearOptimumLength
                End If
                fStatOptimumLength = fRearOptimumLength
            Else
                fRearOptimumLength = fStatOptimumLength
            End If
        End If
        ' Not on the Short flag turns −1 into 0 and 0 into −1, so the fill-in runs only when some
        ' standout was missing.
        If Not iStandoutsGiven Then
            For Each oNozzle In cStatHeadNozzles
                If oNozzle.Standout < 0.0001 And Not oNozzle.NozzleType = mEnums.eNozzleType.nFlangeOnly And Not oNozzle.NozzleType = mEnums.eNozzleType.nOpening Then
                    If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWDishedHead Then
                        ' A dished-head nozzle gets its flange height plus 200 plus the inlet
                        ' dished head's Height and Length instead of the section target.
                        oNozzle.Standout = oNozzle.FlangeHeightL + 200 + InletChannelDishedHead.Height + InletChannelDishedHead.Length
                    Else
                        oNozzle.Standout = fStatOptimumLength
                    End If
                End If
            Next oNozzle

            For Each oNozzle In cShellNozzles
                If oNozzle.Standout < 0.0001 And Not oNozzle.NozzleType = mEnums.eNozzleType.nFlangeOnly And Not oNozzle.NozzleType = mEnums.eNozzleType.nOpening Then
                    If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                        ' A cone nozzle on a concentric cone, or at an angle below 90 or above
                        ' 270, also clears the half diameter difference between the cone ends;
                        ' otherwise only the small-end radius, the wall, the flange height and 200
                        ' count.
                        If oNozzle.Cone.Concentric Or ((oNozzle.Angle < 90 Or (oNozzle.Angle <= 360 And oNozzle.Angle > 270))) Then
                            oNozzle.Standout = oNozzle.FlangeHeightL + 200 + oNozzle.Cone.Thickness + oNozzle.Cone.Diameter / 2 + (oNozzle.Cone.LargeDiameter - oNozzle.Cone.Diameter) / 2
                        Else
                            oNozzle.Standout = oNozzle.FlangeHeightL + 200 + oNozzle.Cone.Thickness + oNozzle.Cone.Diameter / 2
                        End If
                        'in the case where the cone screens the nozzle underneath, then we need to count this issue
                    Else
                        oNozzle.Standout = fShellOptimumLength
                    End If
                End If
            Next oNozzle

            For Each oNozzle In cRearHeadNozzles
                If oNozzle.Standout < 0.0001 And Not oNozzle.NozzleType = mEnums.eNozzleType.nFlangeOnly And Not oNozzle.NozzleType = mEnums.eNozzleType.nOpening Then
                    If oNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWDishedHead Then
                        ' Rear dished-head nozzles use the outlet dished head's Height and Length
                        ' in the same way as at the front.
                        oNozzle.Standout = oNozzle.FlangeHeightL + 200 + OutletChannelDishedHead.Height + OutletChannelDishedHead.Length
                    Else
                        oNozzle.Standout = fRearOptimumLength
                    End If
                End If
            Next oNozzle
        End If

    End Function


    ''' <summary>
    ''' Sums the front assembly: the stationary head or V inlet parts, dished-head nozzle excess
    ''' standouts, the B dished end or the INLET_AT_COVER flange width, and the INLET_AT_TUBESHEET
    ''' flange width. Unlike CalculateTotalExchangerLength, no cover plate width is added here.
    ''' </summary>
    Public Function CalculateInletAssemblyLength(ByRef Exch As SPExchanger, ByRef StatHead As SPCylinder, ByRef BTypeHead As SPDishedHead, ByRef VTypeInlet As SPVTypeHead, ByRef colStatHeadNozzles As List(Of SPNozzle), ByRef InletCoverPlate As SPPlate, ByRef colFlanges As Dictionary(Of String, SPFlange)) As Single

        Dim iReturnCode As Short
        Dim oNozzle As SPNozzle

        If Not Exch.FrontType = "V" Then
            CalculateInletAssemblyLength = StatHead.OverallLength
        Else
            ' The V inlet counts its large cylinder's OverallLength and the first nozzle's flange
            ' height, so at least one stationary-head nozzle must exist for a V front.
            CalculateInletAssemblyLength = VTypeInlet.SmallCylinder.OverallLength + CalculateConeLength(VTypeInlet.ChannelCone) + VTypeInlet.LargeCylinder.OverallLength
            CalculateInletAssemblyLength = CalculateInletAssemblyLength + colStatHeadNozzles.Item(0).FlangeHeightL
        End If

        'Now we have stationary flange nozzle extension to be added for a tubesheet which extends into the first dished end.
        For Each oNozzle In colStatHeadNozzles
            If InStr(LCase(oNozzle.WeldsTo), "dished head") <> 0 Then
                If oNozzle.Standout < 0.0001 Then
                    CalculateInletAssemblyLength = CalculateInletAssemblyLength + 200 + oNozzle.FlangeHeightL
                Else
                    ' A given standout here always adds its excess over the B dished length, even
                    ' when that excess is negative.
                    CalculateInletAssemblyLength = CalculateInletAssemblyLength + oNozzle.Standout - CalculateDishedHeadLength(BTypeHead)
                End If
            End If
        Next oNozzle

        'Now we have the front head lengths
        If Exch.FrontType = "B" Then
            CalculateInletAssemblyLength = CalculateInletAssemblyLength + CalculateDishedHeadLength(BTypeHead)
        Else
            CalculateInletAssemblyLength = CalculateInletAssemblyLength + CalculateTotalFlangeWidthFromItem(colFlanges, "INLET_AT_COVER")
        End If
        'The tubesheet flange extension
        CalculateInletAssemblyLength = CalculateInletAssemblyLength + CalculateTotalFlangeWidthFromItem(colFlanges, "INLET_AT_TUBESHEET")

    End Function

    ''' <summary>
    ''' Sums the rear assembly starting from 0: dished-head nozzle standouts, the V outlet or
    ''' RearHead overall length, the dished end or cover plate, and the outlet tubesheet and
    ''' shell-cover flange widths.
    ''' </summary>
    Public Function CalculateOutletAssemblyLength(ByRef Exch As SPExchanger, ByRef colRearHeadNozzles As List(Of SPNozzle), ByRef MTypeHead As SPDishedHead, ByRef VTypeOutlet As SPVTypeHead,
                                                  ByRef RearHead As SPCylinder, ByRef OutletCoverPlate As SPPlate, ByRef colFlanges As Dictionary(Of String, SPFlange)) As Single

        Dim iReturnCode As Short
        Dim oNozzle As SPNozzle

        For Each oNozzle In colRearHeadNozzles
            If InStr(LCase(oNozzle.WeldsTo), "dished head") <> 0 Then
                If oNozzle.Standout < 0.0001 Then
                    CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + 200 + oNozzle.FlangeHeightL
                Else
                    CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + oNozzle.Standout - CalculateDishedHeadLength(MTypeHead)
                End If
            End If
        Next oNozzle

        'Rear head lengths
        If Exch.RearType = "V" Then
            CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + VTypeOutlet.SmallCylinder.OverallLength + CalculateConeLength(VTypeOutlet.ChannelCone) + VTypeOutlet.LargeCylinder.OverallLength
            If colRearHeadNozzles.Count > 0 Then
                CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + colRearHeadNozzles.Item(0).FlangeHeightL
            End If
        ElseIf Not Exch.RearType = "U" Then
            CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + RearHead.OverallLength
        End If
        'Rear head tube bundle dished end
        If Exch.RearType = "M" Or Exch.RearType = "S" Or Exch.RearType = "T" Or Exch.RearType = "U" Then
            CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + CalculateDishedHeadLength(MTypeHead)
        ElseIf Exch.RearType = "L" Or Exch.RearType = "N" Then
            CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + OutletCoverPlate.Width + CalculateTotalFlangeWidthFromItem(colFlanges, "OUTLET_AT_COVER")
        End If
        'The outlet tubesheet flange extension
        CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + CalculateTotalFlangeWidthFromItem(colFlanges, "OUTLET_AT_TUBESHEET")

        'The shell cover to shell flange connection thickness
        CalculateOutletAssemblyLength = CalculateOutletAssemblyLength + CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_COVER_AT_SHELL")

    End Function


    ''' <summary>
    ''' Sums the shell assembly: shell length, kettle port sections, tubesheet widths, and the
    ''' flange widths that sit between shell and tubesheet or shell cover, plus the shell-cover
    ''' dished end for U rears.
    ''' </summary>
    Public Function CalculateShellAssemblyLength(ByRef Exch As SPExchanger, ByRef Shell As SPCylinder, ByRef ShellInletCylinder As SPCylinder, ByRef ShellInletCone As SPCone, ByRef ShellOutletCylinder As SPCylinder, ByRef ShellOutletCone As SPCone,
                                                 ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef InletTubeSheet As SPPlate, ByRef OutletTubesheet As SPPlate, ByRef MTypeHead As SPDishedHead) As Single

        'get the shell first

        'Shell lengths
        If Not Exch.FrontType = "V" Then 'NB . No nozzles connected to the inlet shell type V allowed for the present
            ' A V front uses the bare shell Length rather than OverallLength.
            CalculateShellAssemblyLength = Shell.OverallLength
        Else
            CalculateShellAssemblyLength = Shell.Length
        End If
        'The Kettle type Shell and outlet connection length
        If Exch.ShellType = "K" Then
            CalculateShellAssemblyLength = CalculateShellAssemblyLength + ShellInletCylinder.Length + CalculateConeLength(ShellInletCone)
            If Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "N" Or Exch.RearType = "V" Then
                CalculateShellAssemblyLength = CalculateShellAssemblyLength + CalculateConeLength(ShellOutletCone) + ShellOutletCylinder.OverallLength
            End If
        End If
        'First the inlet tubesheet
        CalculateShellAssemblyLength = CalculateShellAssemblyLength + InletTubeSheet.Width
        'Now add the extra tube length for a straigth tubes or U tubes with no floating head adaptor
        If Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "V" Then
            CalculateShellAssemblyLength = CalculateShellAssemblyLength + OutletTubesheet.Width
        ElseIf Exch.RearType = "N" Then
            CalculateShellAssemblyLength = CalculateShellAssemblyLength + OutletTubesheet.Width
        ElseIf Not Exch.FrontType = "N" Then 'Just make sure we are not adding the shell flange for a type N front
            CalculateShellAssemblyLength = CalculateShellAssemblyLength + CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_INLET_TUBESHEET")
        End If
        'Shell to shell cover flange connection thicknesses for a fixed rear tubesheet
        If (Exch.RearType = "S" Or Exch.RearType = "T") And Exch.ShellType <> "K" Then
            CalculateShellAssemblyLength = CalculateShellAssemblyLength + CalculateTotalFlangeWidthFromItem(colFlanges, "SHELL_AT_SHELL_COVER")
        End If
        'Check for a shell cover dished end in the case of a U rear head
        If Exch.RearType = "U" Then CalculateShellAssemblyLength = CalculateShellAssemblyLength + CalculateDishedHeadLength(MTypeHead)

    End Function


    ''' <summary>
    ''' Any exception in the lookup, including a missing key, leaves the result at 0, so an absent
    ''' flange simply adds no width.
    ''' </summary>
    Private Function CalculateTotalFlangeWidthFromItem(ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef sItem As String) As Single

        CalculateTotalFlangeWidthFromItem = 0

        Try
            Dim oFlange As SPFlange = colFlanges.Item(sItem)
            CalculateTotalFlangeWidthFromItem = CalculateTotalFlangeWidth(oFlange)
        Catch
        End Try

    End Function

    ''' <summary>
    ''' It has the same missing-key rule as the width helper, returning 0 when the flange is absent.
    ''' </summary>
    Private Function CalculateTotalFlangeThicknessFromItem(ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef sItem As String) As Single

        CalculateTotalFlangeThicknessFromItem = 0

        Try
            Dim oFlange As SPFlange = colFlanges.Item(sItem)
            CalculateTotalFlangeThicknessFromItem = CalculateTotalFlangeThickness(oFlange)
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Writes UnsupportedLength onto the heads, the shell and the kettle port cylinders; the values
    ''' run from a support point to the middle of the nearest flange or hub. The front, then the
    ''' rear, then the shell are handled, and each adds its own Length.
    ''' </summary>
    Public Function CalculateUnsupportedLengths(ByRef Exch As SPExchanger, ByRef StatHead As SPCylinder, ByRef BTypeHead As SPDishedHead, ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef VTypeInlet As SPVTypeHead, ByRef colStatHeadNozzles As List(Of SPNozzle),
                                                ByRef RearHead As SPCylinder, ByRef MTypeHead As SPDishedHead, ByRef VTypeOutlet As SPVTypeHead, ByRef colRearHeadNozzles As List(Of SPNozzle), ByRef InletTubeSheet As SPPlate, ByRef OutletTubesheet As SPPlate,
                                                ByRef Shell As SPCylinder, ByRef ShellInletCylinder As SPCylinder, ByRef ShellOutletCylinder As SPCylinder) As Integer

        'get the stationary head unsupported length
        If Exch.FrontType = "B" Then 'We have a B  head
            If BTypeHead.FlatHead Then
                StatHead.UnsupportedLength = 0 'FT = BT-(t+th)-er-ed
            Else
                ' For example, a B head Length of 50, a dished length of 300 and a net thickness
                ' of 10 give 50 + (300 − 10 − 50) / 3 = 130.
                StatHead.UnsupportedLength = BTypeHead.Length + (CalculateDishedHeadLength(BTypeHead) - BTypeHead.NetThickness - BTypeHead.Length) / 3 'Arbitrary but reasonable assumption of position of largest hoop stress for Rt
            End If
        ElseIf Exch.FrontType = "V" Then
            StatHead.UnsupportedLength = 0
            ' A V inlet measures its small cylinder to the middle of the first nozzle's flange, so
            ' a Length of 100 with hub 20, land 10 and width 60 gives 160 before rounding. The
            ' stationary head itself starts from 0.
            VTypeInlet.SmallCylinder.UnsupportedLength = RoundUpToNearestFraction(VTypeInlet.SmallCylinder.Length + colStatHeadNozzles.Item(0).NozzleFlange.HubWidth + colStatHeadNozzles.Item(0).NozzleFlange.HubLandLength + 0.5 * colStatHeadNozzles.Item(0).NozzleFlange.Width)
        Else
            StatHead.UnsupportedLength = FlangeUnsupportedLength(colFlanges, "INLET_AT_COVER")
        End If
        StatHead.UnsupportedLength = StatHead.UnsupportedLength + StatHead.Length + FlangeUnsupportedLength(colFlanges, "INLET_AT_TUBESHEET")

        'if we have a divider and a type C or N tubesheet, then unsupported length is at its centre
        If Exch.FrontType = "C" Or Exch.FrontType = "N" Then
            ' C and N fronts add the channel-side hub length of the inlet tubesheet when its joint
            ' type contains "Hub".
            StatHead.UnsupportedLength = StatHead.UnsupportedLength + TubeSheetUnsupportedLength(InletTubeSheet, False)
        End If


        'get the rear head Unsupported Length
        If Exch.RearType = "M" Then
            If MTypeHead.FlatHead Then
                RearHead.UnsupportedLength = 0 'FT = BT-(t+th)-er-ed
            Else
                ' The M rear uses the same one-third rule as the B front, then adds the rear head
                ' Length and half of the outlet tubesheet flange.
                RearHead.UnsupportedLength = MTypeHead.Length + (CalculateDishedHeadLength(MTypeHead) - MTypeHead.NetThickness - MTypeHead.Length) / 3 'Arbitrary but reasonable assumption of position of largest hoop stress for Rt
            End If
            RearHead.UnsupportedLength = RearHead.UnsupportedLength + RearHead.Length + FlangeUnsupportedLength(colFlanges, "OUTLET_AT_TUBESHEET")
        ElseIf Exch.RearType = "V" Then
            'calculate the supported length to the middle of the rear head flange
            RearHead.UnsupportedLength = 0
            ' Without rear nozzles a V outlet counts only its small cylinder Length, rounded.
            If colRearHeadNozzles.Count = 0 Then 'nozzle length defaulted so ony small cylinder adds to unsupported length to the flange
                VTypeOutlet.SmallCylinder.UnsupportedLength = RoundUpToNearestFraction(VTypeOutlet.SmallCylinder.Length)
            Else
                VTypeOutlet.SmallCylinder.UnsupportedLength = RoundUpToNearestFraction(VTypeOutlet.SmallCylinder.Length + colRearHeadNozzles.Item(0).NozzleFlange.HubWidth + colRearHeadNozzles.Item(0).NozzleFlange.HubLandLength + 0.5 * colRearHeadNozzles.Item(0).NozzleFlange.Width)
            End If
            RearHead.UnsupportedLength = RearHead.UnsupportedLength + RearHead.Length + FlangeUnsupportedLength(colFlanges, "OUTLET_AT_TUBESHEET")
        ElseIf (Exch.RearType = "S" Or Exch.RearType = "T") And Not Exch.ShellType = "K" Then 'shell cover type front head
            If MTypeHead.FlatHead Then
                RearHead.UnsupportedLength = 0 'FT = BT-(t+th)-er-ed
            Else
                RearHead.UnsupportedLength = MTypeHead.Length + (CalculateDishedHeadLength(MTypeHead) - MTypeHead.NetThickness - MTypeHead.Length) / 3 'Arbitrary but reasonable assumption of position of largest hoop stress for Rt
            End If
            RearHead.UnsupportedLength = RearHead.UnsupportedLength + RearHead.Length + FlangeUnsupportedLength(colFlanges, "SHELL_COVER_AT_SHELL")
        ElseIf Exch.RearType = "L" Or Exch.RearType = "N" Then 'show a cover plate and ignore any nozzles
            ' L and N rears run from the middle of the cover flange through the head Length to the
            ' middle of the tubesheet flange.
            RearHead.UnsupportedLength = FlangeUnsupportedLength(colFlanges, "OUTLET_AT_COVER")
            RearHead.UnsupportedLength = RearHead.UnsupportedLength + RearHead.Length + FlangeUnsupportedLength(colFlanges, "OUTLET_AT_TUBESHEET")
            If Exch.RearType = "N" Then
                RearHead.UnsupportedLength = RearHead.UnsupportedLength + TubeSheetUnsupportedLength(OutletTubesheet, False) 'if we have a divider and a type N tubesheet, then unsupported length is at its centre
            End If
        End If

        'Get the shell length
        If Not Exch.ShellType = "K" Then
            If Exch.RearType = "U" Then
                Shell.UnsupportedLength = FlangeUnsupportedLength(colFlanges, "SHELL_AT_INLET_TUBESHEET")
            ElseIf Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "N" Or Exch.RearType = "V" Then 'Then our Shell/head tube bundle is attached by nozzles on both ends
                ' L/M/N/V shells are bounded by tubesheets, so only their shell-side hub lengths
                ' are added.
                Shell.UnsupportedLength = TubeSheetUnsupportedLength(InletTubeSheet, True) + TubeSheetUnsupportedLength(OutletTubesheet, True)
            Else
                Shell.UnsupportedLength = FlangeUnsupportedLength(colFlanges, "SHELL_AT_INLET_TUBESHEET") + FlangeUnsupportedLength(colFlanges, "SHELL_AT_SHELL_COVER")
            End If
        Else 'The shell supports the Inlet and Outlet shell structures
            ' For kettles the main shell adds nothing beyond its own Length, while the port
            ' cylinders carry the flange or hub parts.
            Shell.UnsupportedLength = 0
            If Exch.RearType = "L" Or Exch.RearType = "M" Or Exch.RearType = "N" Or Exch.RearType = "V" Then
                ShellInletCylinder.UnsupportedLength = ShellInletCylinder.Length + TubeSheetUnsupportedLength(InletTubeSheet, True)
                ShellOutletCylinder.UnsupportedLength = ShellOutletCylinder.Length + TubeSheetUnsupportedLength(OutletTubesheet, True)
            Else
                ShellInletCylinder.UnsupportedLength = ShellInletCylinder.Length + FlangeUnsupportedLength(colFlanges, "SHELL_AT_INLET_TUBESHEET")
            End If
        End If

        'Always add the Shell length itself to the unsupported lengths
        Shell.UnsupportedLength = Shell.UnsupportedLength + Shell.Length

    End Function

    ''' <summary>
    ''' Returns hub width plus hub land length plus half the flange width, so 20 + 10 + 30 = 60 for
    ''' a 60 wide flange; a missing key gives 0.
    ''' </summary>
    Private Function FlangeUnsupportedLength(ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef sItem As String) As Single

        FlangeUnsupportedLength = 0

        'Sets the flange height of the element for use in calculating the distance to the end of the element
        Dim oFlange As SPFlange

        Try
            oFlange = colFlanges.Item(sItem)
            FlangeUnsupportedLength = oFlange.HubWidth + oFlange.HubLandLength + 0.5 * oFlange.Width
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Returns the hub length on the chosen side when that side's joint type contains "Hub",
    ''' otherwise 0; Nothing also returns 0.
    ''' </summary>
    Private Function TubeSheetUnsupportedLength(ByRef TubeSheet As SPPlate, ByRef ShellsideConnection As Boolean) As Single

        If Not TubeSheet Is Nothing Then
            If ShellsideConnection Then
                If InStr(TubeSheet.ShellsideWeldedJointType, "Hub") <> 0 Then 'shell-side hub
                    TubeSheetUnsupportedLength = TubeSheet.ShellsideHubLength
                Else
                    TubeSheetUnsupportedLength = 0
                End If
            Else
                If InStr(TubeSheet.ChannelsideWeldedJointType, "Hub") <> 0 Then 'channel-side hub
                    TubeSheetUnsupportedLength = TubeSheet.ChannelsideHubLength
                Else
                    TubeSheetUnsupportedLength = 0
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns dished depth plus straight Length. A Height already set, for example by
    ''' CalculateDishedHeadHeight, is used directly, and otherwise the depth is worked out as in
    ''' that function without storing it. Flat heads give Length plus FlatHeadWidth, and Nothing
    ''' gives 0.
    ''' </summary>
    Public Function CalculateDishedHeadLength(ByRef DHead As SPDishedHead) As Single

        Dim fSmallRadius As Single
        Dim fBigRadius As Single
        Dim fHalfWidth As Single

        'first calculate the Dished Head  height
        If Not DHead Is Nothing Then 'We have a B or C or N head
            If DHead.Height < 0.0001 Then
                If DHead.FlatHead Then
                    CalculateDishedHeadLength = DHead.Length + DHead.FlatHeadWidth 'FT = BT-(t+th)-er-ed
                Else
                    Select Case DHead.DishedHeadType
                        Case 0, 1, 3, 4 'unless otherwise specified
                            fHalfWidth = 0.5 * DHead.Diameter - DHead.KnuckleRadius
                            fSmallRadius = DHead.CrownRadius - DHead.KnuckleRadius
                            If fSmallRadius * fSmallRadius - fHalfWidth * fHalfWidth < 0 Then
                                CalculateDishedHeadLength = DHead.Length + 0.25 * DHead.Diameter + DHead.Thickness
                            Else
                                fBigRadius = Math.Sqrt(fSmallRadius * fSmallRadius - fHalfWidth * fHalfWidth)
                                CalculateDishedHeadLength = DHead.CrownRadius + DHead.Thickness - fBigRadius + DHead.Length
                            End If
                        Case 2
                            CalculateDishedHeadLength = DHead.Length + 0.5 * DHead.Diameter + DHead.Thickness
                    End Select
                End If
            Else
                ' Because a stored Height takes precedence, changing the head's radii after Height
                ' is set does not change this result until Height is cleared.
                CalculateDishedHeadLength = DHead.Height + DHead.Length
            End If
        Else
            CalculateDishedHeadLength = 0
        End If

    End Function

    ''' <summary>
    ''' Does what SetNozzleLocations does, but by list index; the Try swallows any exception, such
    ''' as an index past the end of the list, so missing nozzles are skipped.
    ''' </summary>
    Private Function SetNozzleLocationFromItem(ByRef colNozzle As List(Of SPNozzle), ByRef iIndex As Short, ByRef Dist As Single, ByRef Fl As SPFlange) As Short

        Try

            If colNozzle.Item(iIndex).TrueLocation < 0.001 Then
                colNozzle.Item(iIndex).Location = Dist
                colNozzle.Item(iIndex).TrueLocation = RoundUpToNearestFraction(colNozzle.Item(iIndex).Location + CalculateTotalFlangeThickness(Fl))
            Else
                colNozzle.Item(iIndex).Location = colNozzle.Item(iIndex).TrueLocation - CalculateTotalFlangeThickness(Fl)
                colNozzle.Item(iIndex).LocationSetByUser = True
            End If
        Catch
        End Try

    End Function

    ''' <summary>
    ''' Switches DrawFacing on for every flange so that CalculateTotalFlangeWidth adds gasket facing
    ''' depths, takes the inlet assembly length, then switches them all off. Every flange ends with
    ''' DrawFacing False, whatever it held before the call.
    ''' </summary>
    Public Function CalculateInletAssemblyLengthWithFacings(ByRef Exch As SPExchanger, ByRef StatHead As SPCylinder, ByRef BTypeHead As SPDishedHead, ByRef VTypeInlet As SPVTypeHead, ByRef colStatHeadNozzles As List(Of SPNozzle),
                                                            ByRef InletCoverPlate As SPPlate, ByRef colFlanges As Dictionary(Of String, SPFlange)) As Single

        'This function calcaltes the length of the inlet assembly including the seating face of the inlet cover flange facing if it exists

        For Each oFlange As SPFlange In colFlanges.Values
            oFlange.DrawFacing = True
        Next

        CalculateInletAssemblyLengthWithFacings = CalculateInletAssemblyLength(Exch, StatHead, BTypeHead, VTypeInlet, colStatHeadNozzles, InletCoverPlate, colFlanges)

        For Each oFlange As SPFlange In colFlanges.Values
            oFlange.DrawFacing = False
        Next

    End Function
End Module
