' Computes volumes and weights of shell-and-tube parts from their dimensions using simple solids:
' solid and hollow cylinders, cones and frustums, rectangular bars, baffle plates with segments
' and tube holes, flanges and dished heads. Every weight is the matching volume times a density.
' The tube, baffle, tie-rod, bar and support figures feed BundleTotalVolume and BundleTotalWeight,
' which also hand each part's figure back through ByRef outputs. A rear type of "U" turns each
' tube into two straight legs and a half-circle bend and counts tube holes twice in baffles.
' Flange and dished-head functions divide their dimensions by 1000 first.
Imports System.Math

Friend Module WeightsAndVolumes
    Private Const Pi = 3.14159265358979

    ''' <summary>
    ''' Returns the fluid volume inside all tubes, based on the inside diameter. For a rear type of
    ''' "U", each tube counts as two legs of TubeLength plus one half-circle bend. For example, an
    ''' outer tube limit of 1000 with inside diameter 16 and wall 2 (outside 20) gives a bend radius
    ''' of 0.5·(0.5·980 + 1.5·20) = 260 and a bend length of π·260 ≈ 816.8.
    ''' </summary>
    Public Function TubeTotalInsideVolume(ByRef RearType As String, ByRef NumberOfTubes As Short, ByRef TubeInsideDiam As Single,
                                          ByRef TubeThick As Single, ByRef TubeLength As Single, ByRef OuterTubeLimit As Single) As Single

        Dim xTubeLength, xBendRadius As Single
        ' The test is an exact, case-sensitive match on "U"; any other value takes the
        ' straight-tube branch with one length per tube.
        If RearType = "U" Then
            ' 2 is an Integer literal, so the Short tube count is widened before doubling and a
            ' count near the Short limit does not overflow here.
            TubeTotalInsideVolume = (2 * NumberOfTubes) * SolidCylinderVolume(TubeInsideDiam, TubeLength)
            'Tube bend has a diameter equal to half the sum of the of the tube bundle diameter and 
            'one and half the tube outside diameter
            'Tube bend diameter is equal to the average of the U bend radius upper limit and
            'the U bend radius lower limit
            xBendRadius = 0.5 * (0.5 * (OuterTubeLimit - (TubeInsideDiam + 2 * TubeThick)) +
                1.5 * (TubeInsideDiam + 2 * TubeThick))
            xTubeLength = Pi * xBendRadius
            TubeTotalInsideVolume = TubeTotalInsideVolume + NumberOfTubes * SolidCylinderVolume(TubeInsideDiam, xTubeLength)
        Else
            TubeTotalInsideVolume = NumberOfTubes * SolidCylinderVolume(TubeInsideDiam, TubeLength)
        End If


    End Function

    ''' <summary>
    ''' Uses the same geometry as TubeTotalInsideVolume but with the outside diameter (inside plus
    ''' twice the wall), giving the space the tubes occupy. BundleTotalVolume uses it as the tube
    ''' term.
    ''' </summary>
    Public Function TubeTotalOutsideVolume(ByRef RearType As String, ByRef NumberOfTubes As Short, ByRef TubeInsideDiam As Single,
                                                  ByRef TubeThick As Single, ByRef TubeLength As Single, ByRef OuterTubeLimit As Single) As Single

        Dim xTubeLength, xBendRadius As Single
        If RearType = "U" Then
            TubeTotalOutsideVolume = (2 * NumberOfTubes) * SolidCylinderVolume((TubeInsideDiam + 2 * TubeThick), TubeLength)
            'Tube bend has a diameter equal to half the sum of the of the tube bundle diameter and 
            'one and half the tube outside diameter
            'Tube bend diameter is equal to the average of the U bend radius upper limit and
            'the U bend radius lower limit
            xBendRadius = 0.5 * (0.5 * (OuterTubeLimit - (TubeInsideDiam + 2 * TubeThick)) +
                               1.5 * (TubeInsideDiam + 2 * TubeThick))
            xTubeLength = Pi * xBendRadius
            TubeTotalOutsideVolume = TubeTotalOutsideVolume + NumberOfTubes * SolidCylinderVolume((TubeInsideDiam + 2 * TubeThick), xTubeLength)
        Else
            TubeTotalOutsideVolume = NumberOfTubes * SolidCylinderVolume((TubeInsideDiam + 2 * TubeThick), TubeLength)
        End If
    End Function

    ''' <summary>
    ''' Computes tube wall weight using the same leg and bend lengths as the volume functions, each
    ''' taken as a hollow cylinder of the given wall and multiplied by Density.
    ''' </summary>
    Public Function TubeTotalWeight(ByRef RearType As String, ByRef NumberOfTubes As Short, ByRef TubeInsideDiam As Single,
                                           ByRef TubeThick As Single, ByRef TubeLength As Single, ByRef OuterTubeLimit As Single,
                                           ByRef Density As Single) As Single

        Dim xTubeLength, xBendRadius As Single
        If RearType = "U" Then
            TubeTotalWeight = (2 * NumberOfTubes) * HollowCylinderWeight(TubeInsideDiam, TubeThick, TubeLength, Density)
            'Tube bend has a diameter equal to half the sum of the of the tube bundle diameter and 
            'one and half the tube outside diameter
            'Tube bend diameter is equal to the average of the U bend radius upper limit and
            'the U bend radius lower limit
            xBendRadius = 0.5 * (0.5 * (OuterTubeLimit - (TubeInsideDiam + 2 * TubeThick)) + 1.5 * (TubeInsideDiam + 2 * TubeThick))
            xTubeLength = Pi * xBendRadius
            TubeTotalWeight = TubeTotalWeight + NumberOfTubes * HollowCylinderWeight(TubeInsideDiam, TubeThick, xTubeLength, Density)
        Else
            TubeTotalWeight = NumberOfTubes * HollowCylinderWeight(TubeInsideDiam, TubeThick, TubeLength, Density)
        End If

    End Function

    Private Function TieRodVolume(ByRef TierodDiameter As Single, ByRef TieRodlength As Single) As Single
        TieRodVolume = SolidCylinderVolume(TierodDiameter, TieRodlength)
    End Function

    Private Function TierodWeight(ByRef TierodDiameter As Single, ByRef TieRodlength As Single, ByRef Density As Single) As Single
        TierodWeight = TieRodVolume(TierodDiameter, TieRodlength) * Density
    End Function


    'Returns the total volume of a U-tube bundle
    Public Function BundleTotalVolume(ByRef ShellType As String, ByRef RearType As String, ByRef NumberOfTubes As Short, ByRef TubeInsideDiam As Single, ByRef TubeThick As Single,
                                      ByRef TubeLength As Single, ByRef OuterTubeLimit As Single, ByRef NumberOfBaffles As Short, ByRef BaffleType As Short, ByRef BaffleDiameter As Single,
                                      ByRef BaffleThickness As Single, ByRef BaffleCut As Single, ByRef TubeHoleDiameter As Single, ByRef NumberOfTierods As Short,
                                      ByRef TierodDiameter As Single, ByRef TieRodlength As Single, ByRef NumberOfSealingStrips As Short, ByRef SealingStripHeight As Single,
                                      ByRef SealingStripThickness As Single, ByRef SealingStripLength As Single, ByRef NumberOfRunnerBars As Short, ByRef RunnerBarHeight As Single,
                                      ByRef RunnerBarThickness As Single, ByRef RunnerBarLength As Single, ByRef NumberOfSupports As Short, ByRef TubeVolume As Single,
                                      ByRef BafflesVolume As Single, ByRef TierodsVolume As Single, ByRef RunnerbarVolume As Single, ByRef SealingStripVolume As Single,
                                      ByRef SupportVolume As Single, ByRef SupportPlate As Boolean, ByRef FullSupportDiameter As Single, ByRef FullDiameterSupportVolume As Single) As Single

        ' Stores each part's volume in its ByRef output and returns their sum plus the
        ' longitudinal baffle volume read from Details.Exchanger.Weights, which must therefore be
        ' set before the call. RearType changes only the tube and tube-hole terms, so
        ' straight-tube bundles are handled too.
        TubeVolume = TubeTotalOutsideVolume(RearType, NumberOfTubes, TubeInsideDiam, TubeThick, TubeLength, OuterTubeLimit)
        BafflesVolume = BaffleTotalVolume(RearType, NumberOfBaffles, BaffleType, BaffleDiameter, BaffleThickness, BaffleCut, NumberOfTubes, TubeHoleDiameter)
        TierodsVolume = NumberOfTierods * TieRodVolume(TierodDiameter, TieRodlength)
        SealingStripVolume = NumberOfSealingStrips * BarVolume(SealingStripHeight, SealingStripThickness, SealingStripLength)
        RunnerbarVolume = NumberOfRunnerBars * BarVolume(RunnerBarHeight, RunnerBarThickness, RunnerBarLength)

        ' Intermediate supports are sized as baffles with two cut segments (type 2), using the
        ' baffle diameter and cut whatever BaffleType the main baffles use.
        SupportVolume = NumberOfSupports * BaffleVolume(RearType, 2, BaffleDiameter, BaffleThickness, BaffleCut, NumberOfTubes, TubeHoleDiameter)
        ' A support plate is type 1 with a zero cut, so no segment is removed and only the tube
        ' holes come off the full disc of FullSupportDiameter.
        If SupportPlate Then
            FullDiameterSupportVolume = BaffleVolume(RearType, 1, FullSupportDiameter, BaffleThickness, 0, NumberOfTubes, TubeHoleDiameter)
        Else
            FullDiameterSupportVolume = 0
        End If

        ' Shell type H adds one more full-diameter plate, on top of the SupportPlate one when both
        ' apply.
        If ShellType = "H" Then
            FullDiameterSupportVolume = FullDiameterSupportVolume + BaffleVolume(RearType, 1, FullSupportDiameter, BaffleThickness, 0, NumberOfTubes, TubeHoleDiameter)
        End If

        BundleTotalVolume = TubeVolume + BafflesVolume + TierodsVolume + RunnerbarVolume +
                            SealingStripVolume + SupportVolume + FullDiameterSupportVolume +
                            Details.Exchanger.Weights.LongitudinalBaffleVolume

    End Function

    ''' <summary>
    ''' Multiplies one baffle's volume by the count, so all baffles are taken as identical; types
    ''' other than 1 and 2 give 0.
    ''' </summary>
    Public Function BaffleTotalVolume(ByRef RearType As String, ByRef NumberOfBaffles As Short, ByRef BaffleType As Short, ByRef BaffleDiameter As Single, ByRef BaffleThickness As Single, ByRef BaffleCut As Single,
                                ByRef NumberOfTubes As Short, ByRef TubeHoleDiameter As Single) As Single
        BaffleTotalVolume = NumberOfBaffles * BaffleVolume(RearType, BaffleType, BaffleDiameter, BaffleThickness, BaffleCut, NumberOfTubes, TubeHoleDiameter)
    End Function

    'Returns the total weight of k Ubaffles
    Public Function BaffleTotalWeight(ByRef RearType As String, ByRef NumberOfBaffles As Short, ByRef BaffleType As Short, ByRef BaffleDiameter As Single, ByRef BaffleThickness As Single, ByRef BaffleCut As Single,
                                    ByRef NumberOfTubes As Short, ByRef TubeHoleDiameter As Single, ByRef Density As Single) As Single
        BaffleTotalWeight = NumberOfBaffles * BaffleWeight(RearType, BaffleType, BaffleDiameter, BaffleThickness, BaffleCut, NumberOfTubes, TubeHoleDiameter, Density)
    End Function

    ' Returns the weight of one Ubaffle
    Public Function BaffleWeight(ByRef RearType As String, ByRef BaffleType As Short, ByRef BaffleDiameter As Single, ByRef BaffleThickness As Single, ByRef BaffleCut As Single,
                                 ByRef NumberOfTubes As Short, ByRef TubeHoleDiameter As Single, ByRef Density As Single) As Single
        BaffleWeight = BaffleVolume(RearType, BaffleType, BaffleDiameter, BaffleThickness, BaffleCut, NumberOfTubes, TubeHoleDiameter) * Density

    End Function

    'Returns the volume of one U-baffle
    Public Function BaffleVolume(ByRef RearType As String, ByRef BaffleType As Short, ByRef BaffleDiameter As Single, ByRef BaffleThickness As Single, ByRef BaffleCut As Single,
                                 ByRef NumberOfTubes As Short, ByRef TubeHoleDiameter As Single) As Single


        ' Returns the plate area times the thickness. The plate is the full circle minus its cut
        ' segment or segments, minus the tube holes lying on what remains. Only types 1 and 2 with
        ' a diameter above 0.0001 get an area, and that guard also keeps the divisions by
        ' BaffleDiameter and baffleArea away from zero.
        Dim baffleArea, i, H, theta, SegmentArea, ShellArea As Single

        If (BaffleType = 1 Or BaffleType = 2) And BaffleDiameter > 0.0001 Then 'U-Segmental
            baffleArea = 0.25 * PI * BaffleDiameter ^ 2
            SegmentArea = 0
            ' The Atan expression is the arccosine of i/BaffleDiameter, which equals 1 −
            ' 2·BaffleCut/100, giving the segment half-angle. With a 25% cut, i/D = 0.5, Theta ≈
            ' 1.0472 and the segment is 0.25·D²·(1.0472 − 0.433) ≈ 0.1535·D², about 19.5% of the
            ' disc. With a zero cut, i/D = 1, dividing by Sqrt(0) gives minus infinity, Atan
            ' returns −π/2 and Theta is 0, so nothing is cut.
            Try
                'Calculate the bypass area

                'Calculate the segment height  'H=BC  Fig 6-6.2 TEMA
                H = BaffleCut * BaffleDiameter / 100
                'Calculate the distance of the tangent to the center  'i'=OB  Fig 6-6.2 TEMA
                i = BaffleDiameter * (1 - BaffleCut / 50)
                'Temporary calculation
                Theta = i / BaffleDiameter
                'Calculate the angle SOD
                Theta = Atan(-Theta / Sqrt(-Theta * Theta + 1)) + 2 * Atan(1)
                'Calculate the bypass Segment Area sub2
                SegmentArea = 0.25 * BaffleDiameter ^ 2 * (Theta - Sin(Theta) * Cos(Theta))
                ' Type 2 removes two equal segments, so a 25% cut takes about 39% of the disc.
                If BaffleType = 2 Then SegmentArea = SegmentArea * 2 'Two bypasses
                ' Hole area is scaled by the share of the disc left after the cut, as if the holes
                ' were spread evenly; with 20% cut away, only 80% of the hole area is subtracted.
                ' A U-tube bundle counts each tube's hole twice, matching the two legs used in the
                ' tube functions.
                If RearType = "U" Then
                    ShellArea = baffleArea - SegmentArea - 0.25 * PI * TubeHoleDiameter ^ 2 * NumberOfTubes * 2 * (baffleArea - SegmentArea) / baffleArea
                Else
                    ShellArea = baffleArea - SegmentArea - 0.25 * PI * TubeHoleDiameter ^ 2 * NumberOfTubes * (baffleArea - SegmentArea) / baffleArea
                End If
            Catch ex As Exception
            End Try

            ' If anything in the Try throws, ShellArea keeps its initial 0 and the baffle adds no
            ' volume.
            BaffleVolume = shellArea * BaffleThickness
        ElseIf BaffleType = 3 Then   'Rod baffles
            BaffleVolume = 0
        ElseIf BaffleType = 4 Then   'Impingement or distribution plate
            BaffleVolume = 0


        Else
            BaffleVolume = 0
        End If

    End Function


    Public Function BarVolume(ByRef Height As Single, ByRef Thickness As Single, ByRef Length As Single) As Single
        BarVolume = Thickness * Height * Length
    End Function

    Public Function BarWeight(ByRef Height As Single, ByRef Thickness As Single, ByRef Length As Single, ByRef Density As Single) As Single
        BarWeight = BarVolume(Height, Thickness, Length) * Density
    End Function

    ''' <summary>
    ''' Weight counterpart of BundleTotalVolume, with the same parts and the same support and type H
    ''' plate rules, each part using its own density. Supports and full-diameter plates take
    ''' BaffleDensity, and the plates use SupportPlateDiameter.
    ''' </summary>
    Public Function BundleTotalWeight(ByRef ShellType As String, ByRef RearType As String, ByRef NumberOfTubes As Short, ByRef TubeInsideDiam As Single, ByRef TubeThick As Single,
                                      ByRef TubeLength As Single, ByRef OuterTubeLimit As Single, ByRef TubeDensity As Single, ByRef NumberOfBaffles As Short,
                                      ByRef BaffleType As Short, ByRef BaffleDensity As Single, ByRef BaffleDiameter As Single, ByRef BaffleThickness As Single, ByRef BaffleCut As Single,
                                      ByRef TubeHoleDiameter As Single, ByRef NumberOfTierods As Short, ByRef TierodDiameter As Single, ByRef TieRodlength As Single,
                                      ByRef TieRodDensity As Single, ByRef NumberOfSealingStrips As Short, ByRef SealingStripHeight As Single, ByRef SealingStripThickness As Single,
                                      ByRef SealingStripLength As Single, ByRef SealingStripDensity As Single, ByRef NumberOfRunnerBars As Short, ByRef RunnerBarHeight As Single,
                                      ByRef RunnerBarThickness As Single, ByRef RunnerBarLength As Single, ByRef RunnerBarDensity As Single, ByRef NumberOfSupports As Short,
                                      ByRef TubeWeight As Single, ByRef BafflesWeight As Single, ByRef TierodsWeight As Single, ByRef RunnerbarWeight As Single,
                                      ByRef SealingStripWeight As Single, ByRef SupportWeight As Single, ByRef SupportPlate As Boolean,
                                      ByRef SupportPlateDiameter As Single, ByRef FullDiameterSupportWeight As Single) As Single


        TubeWeight = TubeTotalWeight(RearType, NumberOfTubes, TubeInsideDiam, TubeThick, TubeLength, OuterTubeLimit, TubeDensity)
        BafflesWeight = BaffleTotalWeight(RearType, NumberOfBaffles, BaffleType, BaffleDiameter, BaffleThickness, BaffleCut, NumberOfTubes, TubeHoleDiameter, BaffleDensity)
        TierodsWeight = NumberOfTierods * TierodWeight(TierodDiameter, TieRodlength, TieRodDensity)
        SealingStripWeight = NumberOfSealingStrips * BarWeight(SealingStripHeight, SealingStripThickness, SealingStripLength, SealingStripDensity)
        RunnerbarWeight = NumberOfRunnerBars * BarWeight(RunnerBarHeight, RunnerBarThickness, RunnerBarLength, RunnerBarDensity)
        SupportWeight = NumberOfSupports * BaffleWeight(RearType, 2, BaffleDiameter, BaffleThickness, BaffleCut, NumberOfTubes, TubeHoleDiameter, BaffleDensity)

        If SupportPlate Then
            FullDiameterSupportWeight = BaffleWeight(RearType, 1, SupportPlateDiameter, BaffleThickness, 0, NumberOfTubes, TubeHoleDiameter, BaffleDensity)
        Else
            FullDiameterSupportWeight = 0
        End If
        If ShellType = "H" Then
            FullDiameterSupportWeight = FullDiameterSupportWeight + BaffleWeight(RearType, 1, SupportPlateDiameter, BaffleThickness, 0, NumberOfTubes, TubeHoleDiameter, BaffleDensity)
        End If

        BundleTotalWeight = TubeWeight + BafflesWeight + TierodsWeight + RunnerbarWeight + SealingStripWeight + SupportWeight +
                            FullDiameterSupportWeight

    End Function

    Public Function SolidCylinderVolume(ByRef Diam As Single, ByRef Length As Single) As Single
        SolidCylinderVolume = 0.25 * PI * Diam ^ 2 * Length
    End Function
    ''' <summary>
    ''' Returns the bore volume of a flange, with each dimension divided by 1000 first, or 0 for
    ''' Nothing. Type strings containing "SO" give one cylinder of inside diameter over the weld
    ''' set-in distance. All others give the inside diameter over the flange width plus the inside
    ''' diameter over the hub width.
    ''' </summary>
    Public Function GirthFlangeVolume(ByRef Fl As SPFlange) As Single
        If Not Fl Is Nothing Then
            Dim xDiameter, xLength As Single
            ' InStr does a substring match, so "SO" anywhere in the type string selects this
            ' branch; InStr returns 0 when it is absent.
            If InStr(Fl.FlangeTypeString, "SO") <> 0 Then
                xDiameter = Fl.InsideDiameter / 1000
                xLength = Fl.WeldSetInDistance / 1000

                GirthFlangeVolume = SolidCylinderVolume(xDiameter, xLength)

            Else   'WN, SW, CIPL, PAIPL
                xLength = Fl.InsideDiameter / 1000
                xDiameter = Fl.Width / 1000

                ' By position, the inside diameter is passed as the diameter and the flange width
                ' as the length, whatever the local names say.
                GirthFlangeVolume = SolidCylinderVolume(xLength, xDiameter)
                xDiameter = Fl.InsideDiameter / 1000
                xLength = Fl.HubWidth / 1000

                GirthFlangeVolume = GirthFlangeVolume + SolidCylinderVolume(xDiameter, xLength)
            End If
        Else
            GirthFlangeVolume = 0
        End If

    End Function

    ''' <summary>
    ''' Adds four rings (lap ring, flange disc, hub and hub land), subtracts the bolt holes through
    ''' the flange width and multiplies by the Density read through _ISPComponent. Radial
    ''' thicknesses are divided by 2000, that is halved and divided by 1000. For example, 8 bolt
    ''' holes of 22 through a width of 50 remove 8·π·0.011²·0.05 ≈ 0.000152.
    ''' </summary>
    Public Function GirthFlangeWeight(ByRef Fl As SPFlange) As Single
        Dim xFlangeWeight, FlangeVolume(5) As Single
        ' CType of Nothing is allowed, and .Density is read only after the Nothing check, so a
        ' missing flange returns 0.
        With CType(Fl, _ISPComponent)
            If Not Fl Is Nothing Then

                FlangeVolume(1) = HollowCylinderVolume(Fl.LapFlangeInsideDiameter / 1000,
                                                       (Fl.LapFlangeDiameter - Fl.LapFlangeInsideDiameter) / 2000, Fl.LapFlangeThickness / 1000)
                FlangeVolume(2) = HollowCylinderVolume(Fl.InsideDiameter / 1000, (Fl.Diameter - Fl.InsideDiameter) / 2000, Fl.Width / 1000)
                ' The hub wall is taken as the mean of Thickness1 and Thickness2; (T1 + T2)/2000
                ' is that mean divided by 1000.
                FlangeVolume(3) = HollowCylinderVolume(Fl.InsideDiameter / 1000, (Fl.Thickness2 + Fl.Thickness1) / 2000, Fl.HubWidth / 1000)
                FlangeVolume(4) = HollowCylinderVolume(Fl.InsideDiameter / 1000, Fl.Thickness1 / 1000, Fl.HubLandLength / 1000)
                FlangeVolume(5) = 0
                xFlangeWeight = FlangeVolume(1) + FlangeVolume(2) + FlangeVolume(3) + FlangeVolume(4) + FlangeVolume(5) -
                    Fl.NumberOfBolts * PI * (Fl.BoltHoleDiameter / 2000) ^ 2 * Fl.Width / 1000
                GirthFlangeWeight = xFlangeWeight * .Density

            Else
                GirthFlangeWeight = 0
            End If
        End With
    End Function

    Public Function SolidCylinderWeight(ByRef Diam As Single, ByRef Length As Single, ByRef Density As Single) As Single
        SolidCylinderWeight = SolidCylinderVolume(Diam, Length) * Density
    End Function

    Public Function SolidConeVolume(ByRef Diameter As Single, ByRef Height As Single) As Single
        SolidConeVolume = 0.25 * PI * Diameter ^ 2 * Height / 3
    End Function

    Public Function HollowCylinderVolume(ByRef InsideDiam As Single, ByRef Thick As Single, ByRef Length As Single) As Single
        HollowCylinderVolume = 0.25 * PI * ((InsideDiam + 2 * Thick) ^ 2 - InsideDiam ^ 2) * Length
    End Function

    Public Function HollowCylinderWeight(ByRef InsideDiam As Single, ByRef Thick As Single, ByRef Length As Single, ByRef Density As Single) As Single
        HollowCylinderWeight = HollowCylinderVolume(InsideDiam, Thick, Length) * Density
    End Function

    ''' <summary>
    ''' Computes the frustum volume as a whole cone minus its missing tip. Gamma is the radius
    ''' change per unit length, and Height is the apex distance from the large end. For diameters
    ''' 600 and 400 over a length of 100, gamma = 1 and Height = 300, so the tip is a cone of
    ''' diameter 400 and height 200. A length near zero sets Height to 0 and the result to about 0.
    ''' </summary>
    Public Function HollowConeVolume(ByRef LargeDiam As Single, ByRef SmallDiam As Single, ByRef Thick As Single, ByRef Length As Single) As Single
        Dim gamma, Height As Single
        If Abs(Length) < 0.000001 Then
            Height = 0
        Else
            gamma = (LargeDiam - SmallDiam) / (2 * Length)
            Height = 0.5 * LargeDiam / gamma
        End If
        HollowConeVolume = SolidConeVolume(LargeDiam, Height) - SolidConeVolume(SmallDiam, Height - Length)
    End Function

    ''' <summary>
    ''' Computes the metal volume of a conical shell times Density: the outer frustum minus the
    ''' inner one, each built as a cone minus its tip. The outer surface shares gamma with the inner
    ''' one, so its apex lies at ThickHeight = (0.5·LargeDiam + Thick)/gamma. For the 600/400/100
    ''' case with Thick 10, ThickHeight = 310 and the outer small end has diameter 420.
    ''' </summary>
    Public Function HollowConeWeight(ByRef LargeDiam As Single, ByRef SmallDiam As Single, ByRef Thick As Single, ByRef Length As Single, ByRef Density As Single) As Single
        Dim gamma, Height, ThickHeight As Single
        If Abs(Length) < 0.000001 Then
            Height = 0
            ThickHeight = 0
        Else
            gamma = (LargeDiam - SmallDiam) / (2 * Length)
            Height = 0.5 * LargeDiam / gamma
            ThickHeight = (0.5 * LargeDiam + Thick) / gamma
        End If
        HollowConeWeight = SolidConeVolume(LargeDiam + 2 * Thick, ThickHeight) - SolidConeVolume(LargeDiam, Height)
        HollowConeWeight = HollowConeWeight - SolidConeVolume(SmallDiam + 2 * Thick, ThickHeight - Length)
        HollowConeWeight = (HollowConeWeight + SolidConeVolume(SmallDiam, Height - Length)) * Density
    End Function

    ''' <summary>
    ''' Computes the head volume from the diameter divided by 1000 and cubed. π·D³/12 is half a
    ''' sphere, and π·D³/24, used for the remaining types, is half of that.
    ''' </summary>
    Public Function DishedHeadVolume(ByRef DHeadType As mEnums.eDishedHeadType, ByRef DHeadDiam As Single) As Single
        Select Case DHeadType

            Case mEnums.eDishedHeadType.DHType_Torispherical
                DishedHeadVolume = 0.0847 * (DHeadDiam / 1000) ^ 3

            Case mEnums.eDishedHeadType.DHType_Hemispherical
                DishedHeadVolume = PI * (DHeadDiam / 1000) ^ 3 / 12

            Case Else   'Ellipsoidal, Pressure Rating and Flat end
                DishedHeadVolume = PI * (DHeadDiam / 1000) ^ 3 / 24
        End Select
    End Function

    ''' <summary>
    ''' Computes metal weight as the volume coefficient times the difference between the cubes of
    ''' the outer diameter, D + 2·t, and D, times density. For a hemispherical head with D 1000 and
    ''' t 10, that is π·(1.02³ − 1)/12 ≈ 0.016024 times DHeadDensity.
    ''' </summary>
    Public Function DishedHeadWeight(ByRef DHeadType As mEnums.eDishedHeadType, ByRef DHeadDiam As Single,
                                     ByRef DHeadThick As Single, ByRef DHeadDensity As Single) As Single
        Select Case DHeadType

            Case mEnums.eDishedHeadType.DHType_Torispherical
                DishedHeadWeight = DHeadDensity * 0.0847 * (((DHeadDiam / 1000) + 2 * DHeadThick / 1000) ^ 3 - (DHeadDiam / 1000) ^ 3)

            Case mEnums.eDishedHeadType.DHType_Hemispherical
                DishedHeadWeight = DHeadDensity * PI * (((DHeadDiam / 1000) + 2 * DHeadThick / 1000) ^ 3 - (DHeadDiam / 1000) ^ 3) / 12

            Case Else   'Ellipsoidal, Pressure Rating and Flat end
                DishedHeadWeight = DHeadDensity * PI * (((DHeadDiam / 1000) + 2 * DHeadThick / 1000) ^ 3 - (DHeadDiam / 1000) ^ 3) / 24
        End Select
    End Function
 
End Module
