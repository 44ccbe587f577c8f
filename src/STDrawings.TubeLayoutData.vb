' Fills a drawing data model from an exchanger read from the database, through one property
' setter. Assigning DBSys2Exchanger reads the head and shell types, shell and kettle cylinders,
' shell nozzles with their impingement plates and rods, and then the tube bundle. The bundle part
' covers tube settings, sealing strips, tie rods, pass regions with their tube lines, plugged and
' vibration tubes, baffles, bundle runners, longitudinal baffles and the shroud. Lengths and
' coordinates are multiplied by 1000 on the way into m_DataSource. Angles are copied without
' scaling. The setter then clears the tube-layout changed flag and recounts the tubes.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports ATVDB2Exchanger
Imports AspenTech.EDR.Resources.Tools
Imports ATVDrawUtils
Imports AspenTech.EDR.Resources
Imports BelneLia.EDR.Infrastructure.Interfaces
Imports AspenTech.EDR.Infrastructure.Constants

Partial Public Class STDrawings
    Inherits System.Windows.Controls.UserControl
    Implements IShellZoomable
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Returns the stored exchanger. The setter does the work: it rebuilds the drawing model from
    ''' the exchanger's database values. Most blocks read a 1-based collection and append a new SP
    ''' object to a matching m_DataSource collection.
    ''' </summary>
    Public Property DBSys2Exchanger() As Exchanger
        Get
            Return m_DBSys2Exchanger
        End Get
        Set(value As Exchanger)
            ' The exchanger is stored before anything is read, so the getter already returns it if
            ' a later read fails partway through the setter.
            m_DBSys2Exchanger = value
            ' Every read in this setter passes eFromDatabase, so the drawing reflects stored
            ' database values. The Utils helpers turn the package enums into the types the drawing
            ' model uses.
            m_DataSource.Exchanger.FrontType = Utils.GetFrontHeadType(CType(m_DBSys2Exchanger.FrontHead.FrontHeadType.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.FrontHeadType))
            m_DataSource.Exchanger.RearType = Utils.GetRearHeadType(CType(m_DBSys2Exchanger.RearHead.RearHeadType.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.RearHeadType))
            'when a change is made here also change the code in UpdateDrawingFromDatabase
            With m_DBSys2Exchanger.HXShell
                ' The type code is set inside the HXShell block, which is why ExchangerType on the
                ' next line has to come after it.
                m_DataSource.Exchanger.ShellType = Utils.GetShellType(CType(.shellType.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.shellType))
                ' Joins the front, shell and rear codes in that order with string concatenation.
                ' It depends on all three assignments above having run first.
                m_DataSource.ExchangerType = m_DataSource.Exchanger.FrontType & m_DataSource.Exchanger.ShellType & m_DataSource.Exchanger.RearType

                ' Scaled by 1000 for the drawing model. A stored diameter of 0.6 becomes 600, and
                ' the same factor applies to every length and coordinate below.
                m_DataSource.ShellCylinder.Diameter = (.internalDiameter.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                m_DataSource.ShellCylinder.Thickness = (.wallThicknessValue(_IDataItem.eDataSource.eFromDatabase) * 1000)
                ' Two assignments to Thickness follow one another, so the value read here is the
                ' one the drawing model keeps.
                m_DataSource.ShellCylinder.Thickness = (.wallThickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                ' The kettle cylinder is filled whatever the shell type is, so non-kettle shells
                ' still get whatever values the database holds here.
                m_DataSource.KettleCylinder.Diameter = (.kettleLargeShellDiameter.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                m_DataSource.KettleCylinder.Thickness = (.kettleLargeShellThickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)

                ' Nozzles are skipped when the collection is absent. When it exists but is empty,
                ' the loop below simply runs zero times.
                If Not m_DBSys2Exchanger.HXShell.Nozzle Is Nothing Then
                    With m_DBSys2Exchanger.HXShell.Nozzle
                        ' The Short counter runs from 1 to Count and matches the 1-based Item
                        ' indexing. Item takes the index boxed as Object, which is why every index
                        ' is wrapped in CType.
                        For i As Short = 1 To .Count
                            Dim oNozzle As SPNozzle
                            Dim nozzleFunction As Object
                            oNozzle = New SPNozzle

                            ' Diameter and wall thickness are scaled by 1000. The location on the
                            ' next line is stored in Angle without scaling.
                            oNozzle.InsideDiameter = .Item(CType(i, Object)).internalDiameter.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                            oNozzle.Thickness = .Item(CType(i, Object)).wallThickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                            oNozzle.Angle = .Item(CType(i, Object)).NozzleUse.location.Value(_IDataItem.eDataSource.eFromDatabase)
                            nozzleFunction = .Item(CType(i, Object)).NozzleUse.useType.Value(_IDataItem.eDataSource.eFromDatabase)
                            ' With Option Strict Off this is a late-bound comparison of the boxed
                            ' use type against the boxed enum value.
                            If nozzleFunction = CType(ExchangerPackage.NozzleUseType.Inlet, Object) Then
                                oNozzle.NozzleFunction = CStr("Inlet")
                            ElseIf nozzleFunction = CType(ExchangerPackage.NozzleUseType.Outlet, Object) Then
                                oNozzle.NozzleFunction = CStr("Outlet")
                            Else
                                ' Any use type other than Inlet or Outlet leaves the nozzle with
                                ' an empty function string.
                                oNozzle.NozzleFunction = CStr("")
                            End If
                            ' Only the first impingement plate is read, even when Count is larger.
                            ' The nozzle is flagged as having a plate when at least one exists.
                            If .Item(CType(i, Object)).ImpingementPlate.Count > 0 Then
                                oNozzle.Impingement = True
                                With .Item(CType(i, Object)).ImpingementPlate
                                    ' GB impingement plate is only 1 vs multiple impingement rods
                                    oNozzle.ImpingementPlateDiameter = .Item(CType(1, Object)).width.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                    ' The plate's centre, thickness and width are scaled. Its
                                    ' angle from vertical is copied without scaling.
                                    oNozzle.ImpingementPlateThickness = .Item(CType(1, Object)).thickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                    oNozzle.ImpingementPlateXPosition = .Item(CType(1, Object)).CentrePosition.x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                    oNozzle.ImpingementPlateYPosition = .Item(CType(1, Object)).CentrePosition.y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                    oNozzle.ImpingementPlateDegreesFromVertical = .Item(CType(1, Object)).degreesFromVertical.Value(_IDataItem.eDataSource.eFromDatabase)
                                End With
                            Else
                                oNozzle.Impingement = False
                            End If

                            ' Rod lines are handled separately from the plate flag, so a nozzle
                            ' can carry both a plate and rods, or neither.
                            If .Item(CType(i, Object)).ImpingementRodLine.Count > 0 Then
                                oNozzle.ImpingementRod = True
                                ' The rod count becomes the size of the 0-based rod arrays filled
                                ' below. The conversion to Short depends on the count fitting that
                                ' range.
                                oNozzle.ImpingementRodCount = CShort(.Item(CType(i, Object)).ImpingementRodLine.Count)
                                ' there are impingement rods in this nozzle.
                                For j As Short = 0 To oNozzle.ImpingementRodCount - 1
                                    ' Array slot j holds database rod line j+1. For example, with
                                    ' two rod lines, slots 0 and 1 take items 1 and 2.
                                    With .Item(CType(i, Object)).ImpingementRodLine
                                        ' Each rod line is drawn between its first and second
                                        ' centre positions. They become the (X1, Y1) and (X2, Y2)
                                        ' ends.
                                        oNozzle.ImpingementRodLineX1(j) = .Item(CType(j + 1, Object)).CentrePosition.Item(CType(1, Object)).x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                        oNozzle.ImpingementRodLineY1(j) = .Item(CType(j + 1, Object)).CentrePosition.Item(CType(1, Object)).y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                        oNozzle.ImpingementRodLineX2(j) = .Item(CType(j + 1, Object)).CentrePosition.Item(CType(2, Object)).x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                        oNozzle.ImpingementRodLineY2(j) = .Item(CType(j + 1, Object)).CentrePosition.Item(CType(2, Object)).y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                    End With
                                Next
                                ' Rod diameter and pitch come from the tube bundle, not the
                                ' nozzle, so every nozzle with rods gets the same values.
                                oNozzle.ImpingementRodDiameter = m_DBSys2Exchanger.TubeBundle.impingementRodDiameter.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                oNozzle.ImpingementRodPitch = m_DBSys2Exchanger.TubeBundle.impingementRodPitch.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                                ' Runs after the rod coordinates, diameter and pitch are set. It
                                ' receives the shell diameter assigned earlier in this setter, so
                                ' moving it above those lines would give it incomplete inputs.
                                oNozzle.ImpingementRodLineOTL(m_DataSource.ShellCylinder.Diameter)
                            Else
                                ' Nozzles without rods get an explicit zero count and leave the
                                ' rod flag untouched.
                                oNozzle.ImpingementRodCount = CShort(0)
                            End If
                            ' Each nozzle is added in database order, including ones with neither
                            ' impingement plate nor rods.
                            m_DataSource.colShellNozzles.Add(oNozzle)
                        Next
                    End With
                End If
            End With
            ' The tube settings below are set before any tube line is built. Tube lines built
            ' later are handed this ExchTubes object, so these values have to be in place first.
            With m_DBSys2Exchanger.TubeBundle
                m_DataSource.ExchTubes.TubeDiameter = (.tubeOD.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                m_DataSource.ExchTubes.TubePitch = (.tubePitchInLine.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                'when a change is made here also change the code in UpdateDrawingFromDatabase
                m_DataSource.ExchTubes.TubeLineOrientation = CType(.tubeLineOrient.Value(_IDataItem.eDataSource.eFromDatabase), mEnums.eTubeLineOrientation)
                ' The layout angle goes through a Utils mapping, while the line orientation above
                ' is cast straight to the local enum.
                m_DataSource.ExchTubes.TubeLayout = Utils.GetLayoutAngle(CType(.tubeLayoutAngle.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.tubeLayoutAngle))

                ' The U-tube type is kept as the package enum with no mapping.
                m_DataSource.ExchTubes.UTubeType = CType(.UTubeType.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.UTubeType)

                Select Case m_DataSource.ExchTubes.TubeLineOrientation
                    Case mEnums.eTubeLineOrientation.lTLRow
                    Case mEnums.eTubeLineOrientation.lTLColumn
                End Select

                ' The outer tube limit and the bounding box of the tube region are scaled by 1000,
                ' like the other lengths.
                m_DataSource.ExchTubes.OuterTubeLimit = .TubeRegion.OTL.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                m_DataSource.ExchTubes.TubeRegionXMax = .TubeRegion.xMax.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                m_DataSource.ExchTubes.TubeRegionXMin = .TubeRegion.xMin.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                m_DataSource.ExchTubes.TubeRegionYMax = .TubeRegion.yMax.Value(_IDataItem.eDataSource.eFromDatabase) * 1000
                m_DataSource.ExchTubes.TubeRegionYMin = .TubeRegion.yMin.Value(_IDataItem.eDataSource.eFromDatabase) * 1000

                ' Every tie rod is assumed to share the first one's diameter. With no tie rods,
                ' ExchTubes.TierodDiameter keeps whatever value it already had.
                Dim tieRodDiameter As Single
                'do all parameters by reading the first tierod
                If .TieRod.Count > 0 Then
                    ' Reads item 1 only after checking Count, so an empty tie-rod collection does
                    ' not cause an out-of-range read.
                    tieRodDiameter = (.TieRod.Item(CType(1, Object)).diameter.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                    m_DataSource.ExchTubes.TierodDiameter = tieRodDiameter
                Else
                    tieRodDiameter = 0
                End If

                ' Converted with CSng explicitly, unlike the lengths above, which rely on implicit
                ' conversion.
                m_DataSource.ExchTubes.TubeLinePitch = CSng(.linePitch.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                Dim j, i As Short
                ' Peripheral strips go to colSealingStrips and central strips to
                ' colPPLaneSealingStrips. Both kinds read the same five fields.
                With .SStripPeripheral
                    For j = 1 To .Count
                        Dim oSStrip As SPSealingStrip
                        oSStrip = New SPSealingStrip
                        oSStrip.Thickness = (.Item(CType(j, Object)).thickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oSStrip.Width = (.Item(CType(j, Object)).width.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oSStrip.XCoordCentre = (.Item(CType(j, Object)).CentrePosition.x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oSStrip.YCoordCentre = (.Item(CType(j, Object)).CentrePosition.y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        ' The angle is copied without scaling. Only the thickness, width and
                        ' centre position are multiplied by 1000.
                        oSStrip.DegreesFromVertical = CSng(.Item(CType(j, Object)).degreesFromVertical.Value(_IDataItem.eDataSource.eFromDatabase))
                        m_DataSource.colSealingStrips.Add(oSStrip)
                    Next j
                End With
                ' Reuses the same j counter as the peripheral loop. That is possible because the
                ' loops run one after the other, not nested.
                With .SStripCentral
                    For j = 1 To .Count
                        Dim oSStrip As SPSealingStrip
                        oSStrip = New SPSealingStrip
                        oSStrip.Thickness = (.Item(CType(j, Object)).thickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oSStrip.Width = (.Item(CType(j, Object)).width.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oSStrip.XCoordCentre = (.Item(CType(j, Object)).CentrePosition.x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oSStrip.YCoordCentre = (.Item(CType(j, Object)).CentrePosition.y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oSStrip.DegreesFromVertical = CSng(.Item(CType(j, Object)).degreesFromVertical.Value(_IDataItem.eDataSource.eFromDatabase))
                        m_DataSource.colPPLaneSealingStrips.Add(oSStrip)
                    Next j
                End With

                ' Each tie rod is added with its own diameter and centre, apart from the shared
                ' TierodDiameter set earlier.
                With .TieRod
                    For i = 1 To .Count
                        Dim oTieRod As SPTieRod
                        oTieRod = New SPTieRod
                        oTieRod.Diameter = (.Item(CType(i, Object)).diameter.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oTieRod.XPosition = (.Item(CType(i, Object)).CentrePosition.x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oTieRod.YPosition = (.Item(CType(i, Object)).CentrePosition.y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        m_DataSource.colTierods.Add(oTieRod)
                    Next i
                End With

                ' The plugged-tube count is reset to zero before the pass regions mark plugged
                ' tubes. Marking could therefore start from a stale number if this line moved
                ' below the loop.
                With .PassRegion
                    m_DataSource.ExchTubes.NumberOfPluggedTubes = 0
                    Dim k As Integer

                    ' The pass index i is 1-based and becomes each tube line's TubePass. For
                    ' example, lines in the second region get TubePass 2.
                    For i = 1 To .Count
                        Dim oPassRegion As SPPassRegion
                        oPassRegion = New SPPassRegion
                        oPassRegion.XMin = (.Item(CType(i, Object)).xMin.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oPassRegion.XMax = (.Item(CType(i, Object)).xMax.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oPassRegion.YMin = (.Item(CType(i, Object)).yMin.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oPassRegion.YMax = (.Item(CType(i, Object)).yMax.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        ' The region's box is added even when it has no tube lines.
                        m_DataSource.colPassRegions.Add(oPassRegion)

                        ' Tube lines, with their plugged and vibration entries, are read only when
                        ' the region's TubeLine collection exists.
                        If Not .Item(CType(i, Object)).TubeLine Is Nothing Then
                            'copy all from database
                            Dim vibrationTubeLines As _TubeLines = m_DBSys2Exchanger.TubeBundle.PassRegion.Item(CType(i, Object)).TubeLine

                            'This for loop will create the new tube lines and mark the plugged and vibration tubes
                            With .Item(CType(i, Object)).TubeLine
                                ' vibrationTubeLines is the same region's TubeLine collection,
                                ' reached through the full path. It is indexed by the same j, so
                                ' plugged and vibration data come from the same line.
                                For j = 1 To .Count
                                    Dim oTubeLine As SPTubeLine
                                    oTubeLine = New SPTubeLine
                                    ' Gives the line the tube settings filled in above, such as
                                    ' diameter, pitch and orientation. The Mark calls below run
                                    ' after this assignment.
                                    oTubeLine.ExchTubes = m_DataSource.ExchTubes
                                    oTubeLine.X1 = (.Item(CType(j, Object)).CentrePosition.Item(CType(1, Object)).x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                                    oTubeLine.X2 = (.Item(CType(j, Object)).CentrePosition.Item(CType(2, Object)).x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                                    oTubeLine.Y1 = (.Item(CType(j, Object)).CentrePosition.Item(CType(1, Object)).y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                                    oTubeLine.Y2 = (.Item(CType(j, Object)).CentrePosition.Item(CType(2, Object)).y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                                    oTubeLine.TubePass = i
                                    ' The identifier and tube type are copied without scaling.
                                    ' Only the two end points are multiplied by 1000.
                                    oTubeLine.Identifier = .Item(CType(j, Object)).tubeLineIdentifier.Value(_IDataItem.eDataSource.eFromDatabase)
                                    'when a change is made here also change the code in UpdateDrawingFromDatabase
                                    oTubeLine.TubeType = CType(.Item(CType(j, Object)).tubeType.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.TubeLineType)

                                    'copy all the tube lines
                                    m_DataSource.colTubeLines.Add(oTubeLine)

                                    ' sizeStorage is reused for the vibration count after the
                                    ' plugged-tube loop, so the plugged loop has to finish before
                                    ' it is reassigned.
                                    Dim sizeStorage As Integer
                                    sizeStorage = .Item(CType(j, Object)).TubePlugged.Count
                                    For k = 1 To sizeStorage
                                        Dim oTubePlugged As SPTubePlugged
                                        oTubePlugged = New SPTubePlugged
                                        ' The plugged entry records the line number and the index
                                        ' within that line, with no scaling. The tube line then
                                        ' marks it and adds it to colPluggedTubes.
                                        oTubePlugged.TubelineNumber = .Item(CType(j, Object)).TubePlugged.Item(CType(k, Object)).TubeLineNumberValue(_IDataItem.eDataSource.eFromDatabase)
                                        oTubePlugged.TubelineIndex = .Item(CType(j, Object)).TubePlugged.Item(CType(k, Object)).TubeLineIndexValue(_IDataItem.eDataSource.eFromDatabase)
                                        ' Runs after the line has been added to colTubeLines and
                                        ' given its ExchTubes, so marking sees a fully set-up
                                        ' line.
                                        oTubeLine.MarkPluggedTube(oTubePlugged, m_DataSource.colPluggedTubes)
                                    Next
                                    ' Each vibration entry has the same line number and index as a
                                    ' plugged entry. It also has a vibration tube index, vibration
                                    ' and resonance indicators, and a centre scaled by 1000.
                                    sizeStorage = vibrationTubeLines.Item(CType(j, Object)).TubeVibration.Count
                                    For k = 1 To sizeStorage
                                        Dim oTubeVibration As SPTubeVibration
                                        oTubeVibration = New SPTubeVibration
                                        oTubeVibration.TubelineNumber = vibrationTubeLines.Item(CType(j, Object)).TubeVibration.Item(CType(k, Object)).TubeLineNumberValue(_IDataItem.eDataSource.eFromDatabase)
                                        oTubeVibration.TubelineIndex = vibrationTubeLines.Item(CType(j, Object)).TubeVibration.Item(CType(k, Object)).TubeLineIndexValue(_IDataItem.eDataSource.eFromDatabase)
                                        oTubeVibration.VibrationTubeIndex = vibrationTubeLines.Item(CType(j, Object)).TubeVibration.Item(CType(k, Object)).VibrationTubeIndexValue(_IDataItem.eDataSource.eFromDatabase)
                                        oTubeVibration.VibrationIndicator = vibrationTubeLines.Item(CType(j, Object)).TubeVibration.Item(CType(k, Object)).VibrationIndicatorValue(_IDataItem.eDataSource.eFromDatabase)
                                        oTubeVibration.ResonanceIndicator = vibrationTubeLines.Item(CType(j, Object)).TubeVibration.Item(CType(k, Object)).ResonanceIndicatorValue(_IDataItem.eDataSource.eFromDatabase)
                                        oTubeVibration.TubelineX = (vibrationTubeLines.Item(CType(j, Object)).TubeVibration.Item(CType(k, Object)).CentrePosition.xValue(_IDataItem.eDataSource.eFromDatabase) * 1000)
                                        oTubeVibration.TubelineY = (vibrationTubeLines.Item(CType(j, Object)).TubeVibration.Item(CType(k, Object)).CentrePosition.yValue(_IDataItem.eDataSource.eFromDatabase) * 1000)
                                        ' Marking goes through the tube line, which receives
                                        ' colVibrationTubes as the target collection.
                                        oTubeLine.MarkVibrationTube(oTubeVibration, m_DataSource.colVibrationTubes)
                                    Next
                                Next j
                            End With

                        End If

                    Next

                End With
                ' Baffle type and cut are cast to package enums. The outer diameter and the two
                ' cut distances are scaled by 1000.
                With .BaffleSupportPlate
                    For i = 1 To .Count
                        Dim oBaffle As SPBaffleSupportPlate
                        oBaffle = New SPBaffleSupportPlate
                        oBaffle.BaffleType = CType(.Item(CType(i, Object)).BaffleType.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.BaffleType)
                        ' Copy Baffle Cut type from database
                        oBaffle.Cut = CType(.Item(CType(i, Object)).Cut.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.BaffleCut)

                        oBaffle.Diameter = (.Item(CType(i, Object)).OuterDiameter.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)

                        ' The bottom-left and top-right cut distances are stored as lengths, not
                        ' as fractions of the diameter.
                        oBaffle.Bottom_LHand_Cut = (.Item(CType(i, Object)).BottomLHDistance.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oBaffle.Top_RHand_Cut = (.Item(CType(i, Object)).TopRHDistance.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        m_DataSource.colBaffleSupportPlates.Add(oBaffle)
                    Next
                End With
                ' Bundle runners and longitudinal baffles read the same five fields as sealing
                ' strips. Each kind goes into its own collection.
                With .BundleRunner
                    For j = 1 To .Count
                        Dim oBundleRunner As SPBundleRunner
                        oBundleRunner = New SPBundleRunner
                        oBundleRunner.Thickness = (.Item(CType(j, Object)).thickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oBundleRunner.Width = (.Item(CType(j, Object)).width.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oBundleRunner.XCoordCentre = (.Item(CType(j, Object)).CentrePosition.x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oBundleRunner.YCoordCentre = (.Item(CType(j, Object)).CentrePosition.y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oBundleRunner.DegreesFromVertical = CSng(.Item(CType(j, Object)).degreesFromVertical.Value(_IDataItem.eDataSource.eFromDatabase))
                        m_DataSource.colBundleRunners.Add(oBundleRunner)
                    Next j
                End With

                ' Longitudinal baffles are added in database order, with the angle copied without
                ' scaling.
                With .LongitudinalBaffle
                    For j = 1 To .Count
                        Dim oLongitudinalBaffle As SPLongitudinalBaffle
                        oLongitudinalBaffle = New SPLongitudinalBaffle
                        oLongitudinalBaffle.Thickness = (.Item(CType(j, Object)).thickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oLongitudinalBaffle.Width = (.Item(CType(j, Object)).width.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oLongitudinalBaffle.XCoordCentre = (.Item(CType(j, Object)).CentrePosition.x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oLongitudinalBaffle.YCoordCentre = (.Item(CType(j, Object)).CentrePosition.y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        oLongitudinalBaffle.DegreesFromVertical = CSng(.Item(CType(j, Object)).degreesFromVertical.Value(_IDataItem.eDataSource.eFromDatabase))
                        m_DataSource.colLongitudinalBaffles.Add(oLongitudinalBaffle)
                    Next j
                End With
                '-------------------------------------------------------------------------------------------------------------
                With .Shroud
                    ' Every shroud entry writes to the single m_DataSource.Shroud, so after the
                    ' loop it holds the values of the last entry read.
                    For j = 1 To .Count
                        m_DataSource.Shroud.Diameter = (.Item(CType(j, Object)).internalDiameter.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        m_DataSource.Shroud.WallThickness = (.Item(CType(j, Object)).wallThickness.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                        m_DataSource.Shroud.ShroudType = CType(.Item(CType(j, Object)).ShroudType.Value(_IDataItem.eDataSource.eFromDatabase), ExchangerPackage.ShroudType)

                        ' Clear runs after the size and type are set and before any vertex is
                        ' added. The outline is then built from this entry's centre positions in
                        ' collection order.
                        m_DataSource.Shroud.Clear()
                        ' A shroud without centre positions still gets its diameter, thickness and
                        ' type, but no vertices are added.
                        If Not .Item(CType(j, Object)).CentrePosition Is Nothing Then
                            For i = 1 To .Item(CType(j, Object)).CentrePosition.Count
                                With .Item(CType(j, Object)).CentrePosition.Item(CType(i, Object))
                                    Dim ux As Single = (.x.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                                    Dim uy As Single = (.y.Value(_IDataItem.eDataSource.eFromDatabase) * 1000)
                                    m_DataSource.Shroud.AddVertex(ux, uy)
                                End With
                            Next

                        End If
                    Next
                End With
            End With
            ' Marks the freshly loaded layout as unchanged. TubeLineEditing.CountTotalTubes is
            ' then given the newly assigned exchanger, and its result, converted to Short, becomes
            ' the tube count.
            m_TubeLayoutDataChanged = False
            'Check to see if we go from single pass to multipass
            m_TubeCount = CShort(TubeLineEditing.CountTotalTubes(value))

        End Set

    End Property

End Class
