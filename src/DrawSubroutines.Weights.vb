' Computes the exchanger bundle's weights and fluid volumes and stores them on the dataset's
' shared weights object. Everything runs only when the mechanical drawing flag is set. The bundle
' weight from WeightsAndVolumes.BundleTotalWeight is added to both the bundle and dry weights, and
' then the tubesheet weights are added to the bundle weight only. The tube internal volume is
' added to the tubeside volume, and the bundle volume from WeightsAndVolumes.BundleTotalVolume is
' taken off the shellside volume. The flooded weight is then built from the dry weight plus both
' volumes. Every result is added onto the values already held by the weights object, so a second
' call would count the bundle again.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ATVTubeLayoutPlate.mFixedPlates
Imports ATVTubeLayoutPlate.mendpoint_id_e
Imports ATVTubeLayoutPlate.mCourse
Imports BelneLia.EDR.Document
Imports BelneLia.EDR.Extensions

Partial Module DrawSubroutines

    ''' <summary>
    ''' Reads tubes, baffles, both tubesheets, the shell or stationary head cylinder and
    ''' Exchanger.Weights from the dataset, and writes the results back into that weights object. If
    ''' the mechanical flag is off, only the local references are cleared and nothing is computed.
    ''' </summary>
    Private Sub MechanicalWeightsAndVolumes(ByRef m_DataSource As SPDataset)

        ' Tubes, Baffles
        ' Weights, Volumes


        Dim mTubeWeight As Single
        ' These weight and volume locals start at zero and are passed into the WeightsAndVolumes
        ' calls. The diagnostics print whatever the locals hold after those calls.
        Dim mBaffWeight As Single
        Dim mTierodWeight As Single
        Dim mRunnerBarWt As Single
        Dim mSealingStripWt As Single
        Dim mIntermedSupportWt As Single
        ' A Short, so the summed support count must stay within 32767.
        Dim mIntermedSupportQty As Short
        Dim mTubeLength As Single
        Dim mTubeVol As Single
        Dim mBaffVol As Single
        Dim mRunnerBarVolume As Single
        Dim mSealingStripVolume As Single
        Dim mTierodVolume As Single
        Dim mIntermedSupportVol As Single
        Dim mOuterLayerDiameter As Single
        Dim mFullDiameterSupportWeight As Single
        Dim mFullDiameterSupportVolume As Single


        Dim mTubes As _ISPComponent = m_DataSource.ExchTubes

        Dim mBaffles As _ISPComponent = m_DataSource.ExchBaffles
        Dim mInletTubesheet As _ISPComponent = m_DataSource.InletTubeSheet
        Dim mOutletTubesheet As _ISPComponent = m_DataSource.OutletTubesheet

        ' Shared results object: BundleWeight, DryWeight and the two volumes are read here and
        ' increased in place, not reset first.
        Dim mWeights As SPWeights = m_DataSource.Exchanger.Weights

        If Details.DrawingFlags.Mechanical Then
            ' Counts supports over the whole bundle. For example, with 1 inlet support, 1 outlet
            ' support, 5 baffles and 2 supports per baffle space, the total is 1 + 1 + (5 - 1) * 2
            ' = 10.
            mIntermedSupportQty = m_DataSource.ExchBaffles.NumberOfInletIntermediateSupports + m_DataSource.ExchBaffles.NumberOfOutletIntermediateSupports
            ' The guard skips the per-space term when there are no baffles, because Number - 1
            ' would otherwise subtract supports.
            If m_DataSource.ExchBaffles.Number > 0 Then mIntermedSupportQty = mIntermedSupportQty + (m_DataSource.ExchBaffles.Number - 1) * m_DataSource.ExchBaffles.NumberOfIntermediateSupports
            ' For an H shell, one baffle space's worth of supports is removed. In the example
            ' above the count drops from 10 to 8.
            If m_DataSource.Exchanger.ShellType = "H" Then mIntermedSupportQty = mIntermedSupportQty - m_DataSource.ExchBaffles.NumberOfIntermediateSupports
            ' A K (kettle) shell takes the outer layer diameter from the stationary head cylinder
            ' instead of the shell, converted from mm to m.
            If m_DataSource.Exchanger.ShellType = "K" Then
                mOuterLayerDiameter = m_DataSource.StationaryHeadCylinder.Diameter / 1000.0
            Else
                mOuterLayerDiameter = m_DataSource.ShellCylinder.Diameter / 1000.0
            End If

            ' The component weights are passed into BundleTotalWeight below, together with the
            ' other part weights, which are still zero here.
            mTubeWeight = mTubes.ComponentWeight()
            mBaffWeight = mBaffles.ComponentWeight()
            ' Tie rods, sealing strips and runner bars run the tube length between the tubesheets,
            ' in metres, as for the bundle volume below.
            mTubeLength = (m_DataSource.ExchTubes.TubeLength - m_DataSource.ExchTubes.TubeProjectionInlet - m_DataSource.ExchTubes.TubeProjectionOutlet - m_DataSource.InletTubeSheet.Width - m_DataSource.OutletTubesheet.Width) / 1000.0

            ' All lengths are converted from mm to m. The tube bore is the outside diameter less
            ' two walls, for example (25.4 - 2 * 2.11) / 1000 = 0.02118 m. Tubes use the full
            ' TubeLength, while tie rods, sealing strips and runner bars use the shorter
            ' mTubeLength. The baffle density is reused for those three parts. The call's result
            ' is added onto any BundleWeight already stored.
            mWeights.BundleWeight = mWeights.BundleWeight + WeightsAndVolumes.BundleTotalWeight(m_DataSource.Exchanger.ShellType, m_DataSource.Exchanger.RearType, _
                                             m_DataSource.ExchTubes.NumberOfTubes, (m_DataSource.ExchTubes.TubeDiameter - 2 * m_DataSource.ExchTubes.TubeWallThickness) / 1000.0, m_DataSource.ExchTubes.TubeWallThickness / 1000.0, _
                                             m_DataSource.ExchTubes.TubeLength / 1000.0, m_DataSource.ExchTubes.UTubeBend / 1000.0, mTubes.Density, _
                                             m_DataSource.ExchBaffles.Number, m_DataSource.ExchBaffles.BaffleType, m_DataSource.ExchBaffles.Density, m_DataSource.ExchBaffles.Diameter / 1000.0, _
                                             m_DataSource.ExchBaffles.Thickness / 1000.0, m_DataSource.ExchBaffles.Cut, m_DataSource.ExchBaffles.TubeHoleDiameter / 1000.0, _
                                             m_DataSource.ExchBaffles.NumberOfTierods, m_DataSource.ExchBaffles.TierodDiameter / 1000.0, _
                                             mTubeLength, m_DataSource.ExchBaffles.Density, _
                                             m_DataSource.ExchBaffles.NumberOfSealingStrips, 0.05, 0.01, _
                                             mTubeLength, m_DataSource.ExchBaffles.Density, _
                                             m_DataSource.ExchBaffles.NumberOfBundleRunners, 0.05, 0.01, _
                                             mTubeLength, m_DataSource.ExchBaffles.Density, _
                                             mIntermedSupportQty, _
                                             mTubeWeight, mBaffWeight, mTierodWeight, _
                                             mRunnerBarWt, mSealingStripWt, mIntermedSupportWt, _
                                             m_DataSource.ExchBaffles.SupportPlate, _
                                             mOuterLayerDiameter, mFullDiameterSupportWeight)

            ' Logs the part weights as they stand after the bundle weight call, alongside the
            ' longitudinal baffle weight already held on the weights object.
            Call DiagnosticPrint(True, "Total Tube Weight ", mTubeWeight)
            Call DiagnosticPrint(True, "Total Baffles Weight ", mBaffWeight)
            Call DiagnosticPrint(True, "Total Tierods Weight ", mTierodWeight)
            Call DiagnosticPrint(True, "Total Runner Bar Weight ", mRunnerBarWt)
            Call DiagnosticPrint(True, "Total Sealing Strip Weight ", mSealingStripWt)
            Call DiagnosticPrint(True, "Total Intermediate Support Weight ", mIntermedSupportWt)
            Call DiagnosticPrint(True, "Full Diameter Support Weight ", mFullDiameterSupportWeight)
            Call DiagnosticPrint(True, "Longitudinal Baffle Weight ", mWeights.LongitudinalBaffleWeight)


            ' Order matters here. DryWeight takes the bundle weight before the tubesheets are
            ' added, so the tubesheet weights reach BundleWeight but not DryWeight through this
            ' method.
            mWeights.DryWeight = mWeights.DryWeight + mWeights.BundleWeight
            mWeights.BundleWeight = mWeights.BundleWeight + mInletTubesheet.ComponentWeight + mOutletTubesheet.ComponentWeight
            ' A tube density below 0.0001 marks the weights as invalid. It also appends tabs, a
            ' line feed and "Tubes" to the accumulated message text.
            If mTubes.Density < 0.0001 Then mWeights.WeightsOK = False : mWeights.WeightsMessage = mWeights.WeightsMessage + vbTab & vbTab & vbTab & vbLf & "Tubes"
            ' Baffles are flagged only when their density is near zero, they are present, and
            ' there is at least one baffle, so a bundle without baffles never raises this message.
            If m_DataSource.ExchBaffles.Density < 0.0001 And m_DataSource.ExchBaffles.Present = True And m_DataSource.ExchBaffles.Number > 0 Then mWeights.WeightsOK = False : mWeights.WeightsMessage = mWeights.WeightsMessage + vbTab & vbTab & vbTab & vbLf & "Baffles"

            ' Calculate Volumes from current analysis
            If m_DataSource.ExchGeneralData.ClientProgram = "Aspen Shell & Tube Mechanical" Then
                ' For this client program, the supplied tubeside and shellside volumes replace the
                ' stored ones before the tube and bundle adjustments below are applied.
                mWeights.TubesideVolume = mWeights.SuppliedTubesideVolume
                mWeights.ShellsideVolume = mWeights.SuppliedShellsideVolume

            End If
            ' The U rear-type branch and the other branch do the same steps. The only difference
            ' is that this branch always subtracts the computed bundle volume.
            If m_DataSource.Exchanger.RearType = "U" Then
                Call DiagnosticPrint(False, "Tubeside Volume ", mWeights.TubesideVolume)
                Dim mTubesVolume As Single
                mTubesVolume = mTubes.InternalVolume
                ' The tubes' internal volume is added to whatever tubeside volume is already
                ' stored, including a supplied one.
                mWeights.TubesideVolume = mWeights.TubesideVolume + mTubesVolume
                Call DiagnosticPrint(False, "Add inside Volume of Tubes to Tubeside Volume, Tubes Volume = ", mTubesVolume)
                Call DiagnosticPrint(False, "Shellside Volume ", mWeights.ShellsideVolume)
                ' Recomputes the same tube length and outer layer diameter as the weight step. The
                ' inputs are unchanged, so the values are the same.
                mTubeLength = (m_DataSource.ExchTubes.TubeLength - m_DataSource.ExchTubes.TubeProjectionInlet - m_DataSource.ExchTubes.TubeProjectionOutlet - m_DataSource.InletTubeSheet.Width - m_DataSource.OutletTubesheet.Width) / 1000.0
                If m_DataSource.Exchanger.ShellType = "K" Then
                    mOuterLayerDiameter = m_DataSource.StationaryHeadCylinder.Diameter / 1000.0
                Else
                    mOuterLayerDiameter = m_DataSource.ShellCylinder.Diameter / 1000.0
                End If
                ' Unlike the weight call, this passes mTubeLength as the tube length and takes no
                ' densities. The part volumes are written to the volume locals that are logged
                ' below.
                Dim mBundleVolume As Single = WeightsAndVolumes.BundleTotalVolume(m_DataSource.Exchanger.ShellType, m_DataSource.Exchanger.RearType, _
                                                 m_DataSource.ExchTubes.NumberOfTubes, (m_DataSource.ExchTubes.TubeDiameter - 2 * m_DataSource.ExchTubes.TubeWallThickness) / 1000.0, m_DataSource.ExchTubes.TubeWallThickness / 1000.0, _
                                                 mTubeLength, m_DataSource.ExchTubes.UTubeBend / 1000.0, _
                                                 m_DataSource.ExchBaffles.Number, m_DataSource.ExchBaffles.BaffleType, m_DataSource.ExchBaffles.Diameter / 1000.0, _
                                                 m_DataSource.ExchBaffles.Thickness / 1000.0, m_DataSource.ExchBaffles.Cut, m_DataSource.ExchBaffles.TubeHoleDiameter / 1000.0, _
                                                 m_DataSource.ExchBaffles.NumberOfTierods, m_DataSource.ExchBaffles.TierodDiameter / 1000.0, _
                                                 mTubeLength, _
                                                 m_DataSource.ExchBaffles.NumberOfSealingStrips, 0.05, 0.01, _
                                                 mTubeLength, _
                                                 m_DataSource.ExchBaffles.NumberOfBundleRunners, 0.05, 0.01, _
                                                 mTubeLength, _
                                                 mIntermedSupportQty, _
                                                 mTubeVol, mBaffVol, mTierodVolume, _
                                                 mRunnerBarVolume, mSealingStripVolume, mIntermedSupportVol, _
                                                 m_DataSource.ExchBaffles.SupportPlate, _
                                                 mOuterLayerDiameter, _
                                                 mFullDiameterSupportVolume)

                Call DiagnosticPrint(False, "Total Tube Volume ", mTubeVol)
                Call DiagnosticPrint(False, "Total Baffles Volume ", mBaffVol)
                Call DiagnosticPrint(False, "Total Runner Bar Volume ", mRunnerBarVolume)
                Call DiagnosticPrint(False, "Total Sealing Strip Volume ", mSealingStripVolume)
                Call DiagnosticPrint(False, "Total Tierods Volume ", mTierodVolume)
                Call DiagnosticPrint(False, "Total Intermediate Support Volume ", mIntermedSupportVol)
                Call DiagnosticPrint(False, "Full Diameter Support Volume ", mFullDiameterSupportVolume)
                Call DiagnosticPrint(False, "Longitudinal Baffle Volume ", mWeights.LongitudinalBaffleVolume)

                Call DiagnosticPrint(False, "Subtract Bundle Volume from Shellside Volume, Bundle Volume = ", mBundleVolume)
                ' The whole bundle volume is taken off the shellside volume. If the bundle volume
                ' exceeds the stored shellside volume, the result goes negative and that negative
                ' value feeds the wet weight.
                mWeights.ShellsideVolume = mWeights.ShellsideVolume - mBundleVolume

            Else
                ' Non-U rear types follow the same steps as the U branch. The one difference is
                ' that the bundle subtraction is cancelled for the client program checked further
                ' down.
                Call DiagnosticPrint(False, "Tubeside Volume ", mWeights.TubesideVolume)
                Dim mTubesVolume As Single
                mTubesVolume = mTubes.InternalVolume
                ' As in the U branch, the tube internal volume adds onto the existing tubeside
                ' volume.
                mWeights.TubesideVolume = mWeights.TubesideVolume + mTubesVolume
                Call DiagnosticPrint(False, "Add inside Volume of Tubes to Tubeside Volume, Tubes Volume = ", mTubesVolume)
                Call DiagnosticPrint(False, "Shellside Volume ", mWeights.ShellsideVolume)
                mTubeLength = (m_DataSource.ExchTubes.TubeLength - m_DataSource.ExchTubes.TubeProjectionInlet - m_DataSource.ExchTubes.TubeProjectionOutlet - m_DataSource.InletTubeSheet.Width - m_DataSource.OutletTubesheet.Width) / 1000.0
                If m_DataSource.Exchanger.ShellType = "K" Then
                    mOuterLayerDiameter = m_DataSource.StationaryHeadCylinder.Diameter / 1000.0
                Else
                    mOuterLayerDiameter = m_DataSource.ShellCylinder.Diameter / 1000.0
                End If

                ' Same bundle volume call and arguments as the U branch.
                Dim mBundleVolume As Single = WeightsAndVolumes.BundleTotalVolume(m_DataSource.Exchanger.ShellType, m_DataSource.Exchanger.RearType, _
                                                         m_DataSource.ExchTubes.NumberOfTubes, (m_DataSource.ExchTubes.TubeDiameter - 2 * m_DataSource.ExchTubes.TubeWallThickness) / 1000.0, m_DataSource.ExchTubes.TubeWallThickness / 1000.0, _
                                                         mTubeLength, m_DataSource.ExchTubes.UTubeBend / 1000.0, _
                                                         m_DataSource.ExchBaffles.Number, m_DataSource.ExchBaffles.BaffleType, m_DataSource.ExchBaffles.Diameter / 1000.0, _
                                                         m_DataSource.ExchBaffles.Thickness / 1000.0, m_DataSource.ExchBaffles.Cut, m_DataSource.ExchBaffles.TubeHoleDiameter / 1000.0, _
                                                         m_DataSource.ExchBaffles.NumberOfTierods, m_DataSource.ExchBaffles.TierodDiameter / 1000.0, _
                                                         mTubeLength, _
                                                         m_DataSource.ExchBaffles.NumberOfSealingStrips, 0.05, 0.01, _
                                                         mTubeLength, _
                                                         m_DataSource.ExchBaffles.NumberOfBundleRunners, 0.05, 0.01, _
                                                         mTubeLength, _
                                                         mIntermedSupportQty, _
                                                         mTubeVol, mBaffVol, mTierodVolume, _
                                                         mRunnerBarVolume, mSealingStripVolume, mIntermedSupportVol, _
                                                         m_DataSource.ExchBaffles.SupportPlate, _
                                                         mOuterLayerDiameter, _
                                                         mFullDiameterSupportVolume)

                Call DiagnosticPrint(False, "Total Tube Volume ", mTubeVol)
                Call DiagnosticPrint(False, "Total Baffles Volume ", mBaffVol)
                Call DiagnosticPrint(False, "Total Runner Bar Volume ", mRunnerBarVolume)
                Call DiagnosticPrint(False, "Total Sealing Strip Volume ", mSealingStripVolume)
                Call DiagnosticPrint(False, "Total Tierods Volume ", mTierodVolume)
                Call DiagnosticPrint(False, "Total Intermediate Support Volume ", mIntermedSupportVol)
                Call DiagnosticPrint(False, "Full Diameter Support Volume ", mFullDiameterSupportVolume)

                Call DiagnosticPrint(False, "Longitudinal Baffle Volume ", mWeights.LongitudinalBaffleVolume)

                ' This logs the computed bundle volume before the client-program check, so the
                ' logged value can differ from the amount actually subtracted.
                Call DiagnosticPrint(False, "Subtract Bundle Volume from Shellside Volume, Bundle Volume = ", mBundleVolume)
                If m_DataSource.ExchGeneralData.ClientProgram = "Aspen Shell & Tube Mechanical" Then
                    ' Zeroing the bundle volume leaves the supplied shellside volume unchanged for
                    ' this client program.
                    mBundleVolume = 0.0
                End If
                mWeights.ShellsideVolume = mWeights.ShellsideVolume - mBundleVolume
            End If
            ' Officially but do not use gravity from the analysis
            mWeights.WetWeight = CSng(mWeights.DryWeight + mWeights.TubesideVolume * 1000.78 + mWeights.ShellsideVolume * 1000.78)
            Call DiagnosticPrint(False, "Tubeside Volume ", mWeights.TubesideVolume)
            Call DiagnosticPrint(False, "Shellside Volume ", mWeights.ShellsideVolume)

            ' The logged empty weight includes the bundle but not the tubesheets, while the logged
            ' bundle weight includes both tubesheets.
            Call DiagnosticPrint(True, "Empty Weight ", mWeights.DryWeight)
            Call DiagnosticPrint(True, "Flooded Weight ", mWeights.WetWeight)
            Call DiagnosticPrint(True, "Bundle Weight ", mWeights.BundleWeight)

        End If

        ' Only the local references are cleared here. The weights object itself stays reachable
        ' through the dataset.
        mWeights = Nothing
        mTubes = Nothing : mBaffles = Nothing
        mInletTubesheet = Nothing : mOutletTubesheet = Nothing
    End Sub


End Module
