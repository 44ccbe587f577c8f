' Keeps the tube bundle parts edited in the control's DataSource lists (tie rods, bundle runners,
' longitudinal baffles, sealing strips and impingement plate nozzles) in step with the exchanger
' database object, and drives the inlet, outlet and shell assembly drawings. Add and delete first
' change a DataSource list, then call the matching Update routine. That routine resizes the
' database subgroup to the list length and copies each entry across, dividing each size and
' position by 1000. Each drawing method resets the shared environment, fill and font collections,
' checks the output type and calls its Draw routine; in metafile mode it leaves the resulting
' handle in ghmf for later display. SaveChangedTubeLayoutData writes edited tie rods and tube
' lines back into the database's session values by position.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports ATVDrawUtils
Imports ATVTLEditor
Imports ATVTLEditor.TubeLayoutDataEditor

Partial Public Class STDrawings
    Inherits System.Windows.Controls.UserControl

#Region " Variables Declarations "

    '   11APR2013 - Rem'd out data binding variable gSPDataSet, replaced with m_DataSource because gSPDataSet causes problems
    '                     in design mode

    ' Variables used in the solid modelling and rendering
#End Region

#Region " Methods "

#Region "Save Data"

    ''' <summary>
    ''' Matches entries purely by position: the Nth list entry updates the Nth database item, so
    ''' both sides must already hold the same items in the same order. A Nothing list is skipped, so
    ''' either collection can be saved on its own. No return value is assigned, so callers receive
    ''' 0.
    ''' </summary>
    Friend Function SaveChangedTubeLayoutData(ByRef col_Tierods As List(Of SPTieRod), ByRef col_TubeLines As List(Of SPTubeLine)) As Integer
        ' this function synchs all changes in Tierods and tubelines
        Dim Tierod As SPTieRod
        Dim TubeLine As SPTubeLine
        Dim index1 As Short
        Dim index2 As Short
        Dim tubelineIndex As Short
        Dim passIndex As Short
        Dim tubeindex As Short
        ' All counters are Short, so neither list may hold more than 32,767 entries.
        Dim current_index As Short


        ' update tierods
        If col_Tierods IsNot Nothing Then
            ' The database collections are 1-based, so the counter is bumped before each use; the
            ' first list entry writes to Item(1).
            index1 = 0
            Dim DBQ = m_DBSys2Exchanger.TubeBundle.TieRod

            For Each Tierod In col_Tierods
                index1 += 1
                ' Values are written through the Session data source and scaled by 1/1000; a
                ' diameter of 25 is stored as 0.025. Nothing here resizes the TieRod subgroup, so
                ' it must already have an item for every list entry.
                DBQ.Item(index1).diameter.Value(ATVDB2Exchanger._IDataItem.eDataSource.Session) = Tierod.Diameter / 1000
                DBQ.Item(index1).CentrePosition.x.Value(ATVDB2Exchanger._IDataItem.eDataSource.Session) = Tierod.XPosition / 1000
                DBQ.Item(index1).CentrePosition.y.Value(ATVDB2Exchanger._IDataItem.eDataSource.Session) = Tierod.YPosition / 1000
            Next
        End If

        ' update tubelines
        If col_TubeLines IsNot Nothing Then
            ' Tube lines are grouped under pass regions in the database but held as one flat list
            ' here. The loops below walk the pass regions in order, numbering their tube lines
            ' consecutively to find the one at the list position.
            index1 = 0
            Dim DBQ = m_DBSys2Exchanger.TubeBundle.PassRegion
            For Each TubeLine In col_TubeLines
                index1 += 1
                current_index = 0
                For passIndex = 1 To DBQ.Count

                    With DBQ.Item(passIndex).TubeLine
                        For tubelineIndex = 1 To .Count

                            current_index += 1
                            ' Only the matching tube line is written. The loops still run through
                            ' every pass region, so each list entry costs a full walk of all tube
                            ' lines.
                            If index1 = current_index Then
                                ' Both end points are scaled by 1/1000 like the tie rods. The
                                ' identifier is copied unchanged.
                                .Item(tubelineIndex).CentrePosition.Item(1).x.Value(ATVDB2Exchanger._IDataItem.eDataSource.Session) = TubeLine.X1 / 1000
                                .Item(tubelineIndex).CentrePosition.Item(2).x.Value(ATVDB2Exchanger._IDataItem.eDataSource.Session) = TubeLine.X2 / 1000
                                .Item(tubelineIndex).CentrePosition.Item(1).y.Value(ATVDB2Exchanger._IDataItem.eDataSource.Session) = TubeLine.Y1 / 1000
                                .Item(tubelineIndex).CentrePosition.Item(2).y.Value(ATVDB2Exchanger._IDataItem.eDataSource.Session) = TubeLine.Y2 / 1000
                                .Item(tubelineIndex).tubeLineIdentifier.Value(ATVDB2Exchanger._IDataItem.eDataSource.Session) = TubeLine.Identifier
                            End If
                        Next
                    End With
                Next

            Next
        End If

    End Function

#End Region

#Region " Drawing Main "

    ''' <summary>
    '''  Create Exchanger inlet end assembly drawing.
    ''' </summary>
    ''' <returns></returns>
    Friend Function Create_InletAssembly() As Integer

        ' Inlet drawing. The order is: set flags, clear the shared state left by the previous
        ' drawing, validate the output type, then draw.
        Try

            'copy your DataSource into temp
            Dim t_DataSource = Me.m_DataSource

            ' Flags is passed to the Draw routine below, so it must be set up before the call.
            Call SetupFlags()

            'This is a new shell so clean up anything that may be left
            colEnv.Clear()
            colFillDetails.Clear()
            TidyFonts(colFonts)

            ' The output type is checked only when no metafile name is set. When a name is set,
            ' the drawing goes straight to DrawInletAssembly.
            If gsMetaFileName = "" Then

                'If this shell is being drawn in detail an enhmetafile
                If m_DrawingType = STDrawings.eDrawingType.dtMetaFile Then
                    'If being outputted as metafile then delete existing metafile if an old one exists
                    If ghmf Then
                        ' A nonzero ghmf is treated as True. The previous picture is released
                        ' before a new one replaces the handle in Finally.
                        Drawing.DeleteFile(ghmf)
                    End If

                ElseIf m_DrawingType = eDrawingType.dtShellInWord Then

                Else
                    ' Any drawing type other than metafile or shell-in-Word is rejected here. The
                    ' error then reaches the Catch below, which tidies up and rethrows.
                    Throw New Exception(My.Resources.Resources.str1068)
                End If

            End If

            ' The Draw routine's result becomes the return value and, in metafile mode, the new
            ' ghmf.
            Create_InletAssembly = DrawInletAssembly(Drawing, gsMetaFileName, Flags, Pens, m_DataSource, colEnv, DXF, colFonts, NozzleHeight, m_DXFLayer, gsLeft, gsTop, gsXSize, gsYSize, colFillDetails)
        Catch ex As Exception
            ' Restores the normal cursor so the window does not stay busy after a failed draw.
            Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
            'TidyUp and then tell the world what happened 
            Call TidyAfterDrawError(ghmf, colFonts)

            ' Rethrows to the caller after the tidy-up. Finally still runs on this path, so ghmf
            ' is reset to this function's value, which stays 0 when the draw threw.
            Throw
        Finally
            ' Runs after a normal return, an early Return and a rethrow alike.
            If m_DrawingType = eDrawingType.dtMetaFile Then
                ' Keep the handle of the picture just drawn (0 when the draw failed). We need it for display after this point
                ghmf = Create_InletAssembly
            End If

        End Try

    End Function

    ''' <summary>
    '''  Create Exchanger exit end assembly drawing.
    ''' </summary>
    ''' <returns></returns>
    Friend Function Create_OutletAssembly() As Integer
        ' Same flow as Create_InletAssembly. The one difference is an early exit for exchangers
        ' that have no separate outlet end to draw.
        Try

            'copy your DataSource into temp
            Dim t_DataSource = Me.m_DataSource

            ' Covers a "U" rear type, or a "K" shell with a floating head. Because Or is used
            ' rather than OrElse, both conditions are always evaluated.
            If t_DataSource.Exchanger.RearType = "U" Or (t_DataSource.Exchanger.ShellType = "K" And t_DataSource.Exchanger.FloatingHead) Then
                ' Returns 0 before any cleanup or drawing. In metafile mode Finally then sets ghmf
                ' to 0 as well.
                Return 0
            End If

            ' Flags setup and the clearing of shared collections happen only once the early exit
            ' has been passed.
            Call SetupFlags()

            'This is a new shell so clean up anything that may be left
            colEnv.Clear()
            colFillDetails.Clear()
            TidyFonts(colFonts)

            If gsMetaFileName = "" Then

                'If this shell is being drawn in detail an enhmetafile
                If m_DrawingType = STDrawings.eDrawingType.dtMetaFile Then
                    'If being outputted as metafile then delete existing metafile if an old one exists
                    If ghmf Then
                        Drawing.DeleteFile(ghmf)
                    End If

                ElseIf m_DrawingType = eDrawingType.dtShellInWord Then

                Else
                    Throw New Exception(My.Resources.Resources.str1068)
                End If

            End If

            ' Unlike the inlet call, this passes the individual parts of the data source alongside
            ' m_DataSource itself. Examples are the cylinders, nozzle collections, tube sheets,
            ' dished heads and weir plate.
            Create_OutletAssembly = DrawOutletAssembly(Drawing, gsMetaFileName, Flags, Pens, m_DataSource, t_DataSource.Exchanger, colEnv, t_DataSource.ExchangerUnits,
                                        DXF, t_DataSource.StationaryHeadCylinder, t_DataSource.RearHeadCylinder, t_DataSource.OutletChannelDishedHead, t_DataSource.VTypeOutlet,
                                                 t_DataSource.colStatHeadNozzles, t_DataSource.colShellNozzles, t_DataSource.colRearHeadNozzles, t_DataSource.OutletCoverPlate,
                                                 t_DataSource.colFlanges, t_DataSource.ExchDim, colFonts, t_DataSource.ExchTubes, t_DataSource.ExchBaffles, t_DataSource.OutletTubesheet,
                                                 t_DataSource.ShellCylinder, NozzleHeight, t_DataSource.FloatingDish, t_DataSource.ShellInletCylinder, t_DataSource.FloatingDishToShellClearance,
                                                        t_DataSource.WeirPlate, m_DXFLayer, gsLeft, gsTop, gsXSize, gsYSize, colFillDetails)
        Catch ex As Exception
            Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
            'TidyUp and then tell the world what happened 
            Call TidyAfterDrawError(ghmf, colFonts)

            Throw

        Finally
            If m_DrawingType = eDrawingType.dtMetaFile Then
                ' Keep the handle of the picture just drawn (0 when the draw failed). We need it for display after this point
                ghmf = Create_OutletAssembly
            End If

        End Try
    End Function

    ''' <summary>
    '''  Create Exchanger Tube + Shell component drawing.
    ''' </summary>
    ''' <returns></returns>
    Friend Function Create_ShellAssembly() As Integer

        '---------------------------------------------------------------------------
        'DESCRIPTION:  This routine draws the enhanced metafile for the shell assembly.
        '                The enhanced metafile is stored in gsMetaFileName.
        '
        'ARGUMENTS:     None
        '
        'RETURNS:       Long result 
        '
        '
        'ASSUMPTIONS:   The data for the drawing has been taken from the Exchanger Object and
        '                placed in a Dataset.
        '               All dimensions used in calculations and placement of the text within
        '                the drawing are affected by the Scalefactor (defined in UDrawRoutines.bas).
        '
        'HISTORY:       04 APR 2001 The original code was taken from C7DLG.FRM and fully commented.
        '               E.3.10.4 PASL ported
        '               E.2.7 Removed On error resume next
        '----------------------------------------------------------------------------

        Try
            'copy your DataSource into temp
            Dim t_DataSource = Me.m_DataSource

            ' Same preparation sequence as the inlet and outlet drawings.
            Call SetupFlags()

            'This is a new shell so clean up anything that may be left
            colEnv.Clear()
            colFillDetails.Clear()
            TidyFonts(colFonts)

            If gsMetaFileName = "" Then

                'If this shell is being drawn in detail an enhmetafile
                If m_DrawingType = STDrawings.eDrawingType.dtMetaFile Then
                    'If being outputted as metafile then delete existing metafile if an old one exists
                    If ghmf Then
                        Drawing.DeleteFile(ghmf)
                    End If

                ElseIf m_DrawingType = eDrawingType.dtShellInWord Then

                Else
                    Throw New Exception(My.Resources.Resources.str1068)
                End If

            End If

            ' Also passes the liquid and vapour nozzle counts and indexes held by the control, and
            ' FontSize. The result becomes both the return value and, in metafile mode, ghmf.
            Create_ShellAssembly = DrawShellAssembly(Drawing, gsMetaFileName, Flags, Pens, m_DataSource, t_DataSource.Exchanger, colEnv, t_DataSource.ExchangerUnits,
                        DXF, NoOfLiquidInlet, t_DataSource.colShellNozzles, t_DataSource.colFlanges, t_DataSource.ExchDim, colFonts, t_DataSource.StationaryHeadCylinder,
                          t_DataSource.ExchTubes, t_DataSource.ExchBaffles, t_DataSource.ShellCylinder, t_DataSource.RearHeadCylinder, NozzleHeight, t_DataSource.InletTubeSheet,
                           t_DataSource.OutletTubesheet, t_DataSource.colSupports, NoOfShellInletNozzles, t_DataSource.ShellInletCone, t_DataSource.ShellOutletCone, t_DataSource.ShellInletCylinder,
                           t_DataSource.ShellOutletCylinder, giShellLiquidOut, giShellVapourOut, NoOfLiquidOut, t_DataSource.WeirPlate, t_DataSource.OutletChannelDishedHead, m_DXFLayer,
                            gsLeft, gsTop, gsXSize, gsYSize, colFillDetails, FontSize)

        Catch
            ' Unlike the inlet and outlet drawings, errors here are tidied up but not rethrown.
            ' The caller sees only a 0 result, including for an unsupported drawing type.
            Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow

            'TidyUp and then tell the world what happened 
            Call TidyAfterDrawError(ghmf, colFonts)
        Finally
            ' After a swallowed error this stores 0 in ghmf, since the function value was never
            ' assigned.
            If m_DrawingType = eDrawingType.dtMetaFile Then
                ' Keep the handle of the picture just drawn (0 when the draw failed). We need it for display after this point
                ghmf = Create_ShellAssembly
            End If

        End Try

    End Function


#End Region

#Region " Add Parts "

    ''' <summary>
    ''' Public entry point that forwards to AddTubePart. No return value is assigned.
    ''' </summary>
    Public Function AddPart(myPart As TubeLayoutDataEditor.eCategories)
        AddTubePart(myPart)

    End Function

    ''' <summary>
    ''' Each supported category appends a part with all sizes and positions at 0 to its DataSource
    ''' list. It then calls the matching Update routine so the database subgroup grows to the same
    ''' count. An unmatched category adds nothing, but the tube count and change flag below are
    ''' still refreshed.
    ''' </summary>
    Public Function AddTubePart(ByVal myPart As TubeLayoutDataEditor.eCategories)
        'Add tierods
        If myPart = eCategories.Tierods Then

            ' A zero-sized part is only a placeholder; its values are expected to be edited
            ' afterwards and copied across again by the Update routine.
            Dim newTierod As New SPTieRod()
            newTierod.Diameter = 0
            newTierod.XPosition = 0
            newTierod.YPosition = 0
            DataSource.colTierods.Add(newTierod)
            UpdateTieRods(Me)

            'Add Bundle Runners
        ElseIf myPart = eCategories.Bundlerunners Then
            Dim newBundleRunners As New SPBundleRunner()
            newBundleRunners.XCoordCentre = 0
            newBundleRunners.YCoordCentre = 0
            newBundleRunners.Width = 0
            newBundleRunners.Thickness = 0
            DataSource.colBundleRunners.Add(newBundleRunners)
            UpdateBundleRunners(Me)

            'Add Longitudinal Baffles
        ElseIf myPart = eCategories.LongitudinalBaffles Then
            Dim newLongitudinalBaffles As New SPLongitudinalBaffle()
            newLongitudinalBaffles.XCoordCentre = 0
            newLongitudinalBaffles.YCoordCentre = 0
            newLongitudinalBaffles.Width = 0
            newLongitudinalBaffles.Thickness = 0
            DataSource.colLongitudinalBaffles.Add(newLongitudinalBaffles)
            UpdateLongitudinalBaffles(Me)

            'Add Sealing Strips Peripheral
        ElseIf myPart = eCategories.SealingStripsPeripheral Then
            Dim newSealingStripsPeripheral As New SPSealingStrip()
            newSealingStripsPeripheral.XCoordCentre = 0
            newSealingStripsPeripheral.YCoordCentre = 0
            newSealingStripsPeripheral.Width = 0
            newSealingStripsPeripheral.Thickness = 0
            DataSource.colSealingStrips.Add(newSealingStripsPeripheral)
            UpdateSealingStrips(Me)

            'Add Pass Partition Lane Sealing Strips 
        ElseIf myPart = eCategories.PPLaneSealingStrips Then
            Dim newSealingStrips As New SPSealingStrip()
            newSealingStrips.XCoordCentre = 0
            newSealingStrips.YCoordCentre = 0
            newSealingStrips.Width = 0
            newSealingStrips.Thickness = 0
            DataSource.colPPLaneSealingStrips.Add(newSealingStrips)
            UpdatePPLaneSealingStrips(Me)

            'Add Impingement Plates
        ElseIf myPart = eCategories.ImpingementPlates Then
            ' Impingement plates live on shell nozzle objects, so a new SPNozzle with zeroed plate
            ' fields is appended to colShellNozzles.
            Dim newImpingementPlates As New SPNozzle
            newImpingementPlates.ImpingementPlateXPosition = 0
            newImpingementPlates.ImpingementPlateYPosition = 0
            newImpingementPlates.ImpingementPlateThickness = 0
            newImpingementPlates.ImpingementPlateDiameter = 0
            newImpingementPlates.ImpingementPlateDegreesFromVertical = 0
            DataSource.colShellNozzles.Add(newImpingementPlates)
            ' Makes sure each qualifying database nozzle has an ImpingementPlate subgroup before
            ' UpdateImpingementPlates fills it.
            CreateImpingementPlate(Me)
            UpdateImpingementPlates(Me)

        End If

        ' Recounts tubes from the database after the part has been mirrored into it. The part may
        ' change which tubes fit in the layout.
        TubeCountChanged = CountTotalTubes(DBSys2Exchanger)
        TubeLayoutDataChanged = True

    End Function

    ''' <summary>
    ''' Walks every shell nozzle in the database, 1-based. Only nozzles of the
    ''' Straight_Cut_Tubesheet use type that do not yet have a plate get an ImpingementPlate
    ''' subgroup. Repeated calls therefore leave existing plates untouched.
    ''' </summary>
    Public Function CreateImpingementPlate(ByRef SpUserControl As STDrawings)
        'Used to create new impingement plate subgroups in new plate
        For NozNo = 1 To SpUserControl.DBSys2Exchanger.HXShell.Nozzle.Count
            ' The use type is read from the Session data source.
            If SpUserControl.DBSys2Exchanger.HXShell.Nozzle(NozNo).NozzleUse.useTypeValue(ATVDB2Exchanger._IDataItem.eDataSource.Session) = ATVDB2Exchanger.ExchangerPackage.NozzleUseType.Straight_Cut_Tubesheet Then
                If SpUserControl.DBSys2Exchanger.HXShell.Nozzle(NozNo).ImpingementPlate.Count < 1 Then
                    Dim myNozzles = SpUserControl.DBSys2Exchanger.HXShell.Nozzle
                    myNozzles(NozNo).CreateSubGroup("ImpingementPlate")
                End If
            End If
        Next
    End Function

#End Region

#Region " Delete Parts "

    'Delete Parts
    Public Function DeletePart(ByVal myPart As TubeLayoutDataEditor.eCategories, ByVal myindex As Integer)
        ' Public entry point that forwards to DeleteTubePart. myindex is a 0-based position in the
        ' chosen DataSource list.
        DeleteTubePart(myPart, myindex)
    End Function

    'Delete a specific Item
    Private Function DeleteTubePart(ByVal tubePart As TubeLayoutDataEditor.eCategories, ByVal Identificatoin As Integer)

        ' Each branch removes the entry from its DataSource list and then calls the Update
        ' routine. That resizes the database subgroup down to the new count and rewrites the
        ' remaining entries, which have shifted up one place.
        If tubePart = eCategories.Tierods Then
            ' List.RemoveAt throws ArgumentOutOfRangeException for a position below 0 or at or
            ' beyond the list count. Val turns the Integer into a Double, which is then narrowed
            ' back for RemoveAt.
            DataSource.colTierods.RemoveAt(Val(Identificatoin))
            UpdateTieRods(Me)

        ElseIf tubePart = eCategories.Bundlerunners Then
            DataSource.colBundleRunners.RemoveAt(Val(Identificatoin))
            UpdateBundleRunners(Me)

        ElseIf tubePart = eCategories.LongitudinalBaffles Then
            DataSource.colLongitudinalBaffles.RemoveAt(Val(Identificatoin))
            UpdateLongitudinalBaffles(Me)

        ElseIf tubePart = eCategories.SealingStripsPeripheral Then
            DataSource.colSealingStrips.RemoveAt(Val(Identificatoin))
            UpdateSealingStrips(Me)

        ElseIf tubePart = eCategories.PPLaneSealingStrips Then
            DataSource.colPPLaneSealingStrips.RemoveAt(Val(Identificatoin))
            UpdatePPLaneSealingStrips(Me)
        ElseIf tubePart = eCategories.ImpingementPlates Then
            ' Removes the nozzle at the given list position. The database side is cleared through
            ' DeleteImpingementPlate, which acts on every qualifying nozzle rather than on this
            ' position.
            DataSource.colShellNozzles.RemoveAt(Val(Identificatoin))
            DeleteImpingementPlate(Me)

        End If

        TubeLayoutDataChanged = True

    End Function
    ''' <summary>
    ''' For each Straight_Cut_Tubesheet shell nozzle that has at least one impingement plate, this
    ''' deletes the first plate subgroup. Nozzles of other use types and nozzles without a plate are
    ''' skipped.
    ''' </summary>
    Public Function DeleteImpingementPlate(ByRef SpUserControl As STDrawings)
        'Delete Impingement Plate
        For NozNo = 1 To SpUserControl.DBSys2Exchanger.HXShell.Nozzle.Count
            If SpUserControl.DBSys2Exchanger.HXShell.Nozzle(NozNo).NozzleUse.useTypeValue(ATVDB2Exchanger._IDataItem.eDataSource.Session) = ATVDB2Exchanger.ExchangerPackage.NozzleUseType.Straight_Cut_Tubesheet Then

                ' The Count check keeps the Items1(1) lookup below from running on an empty
                ' subgroup list.
                If SpUserControl.DBSys2Exchanger.HXShell.Nozzle(NozNo).ImpingementPlate.Count > 0 Then
                    Dim myNozzles = SpUserControl.DBSys2Exchanger.HXShell.Nozzle
                    Dim IDImpinPlate As String
                    ' The subgroup items are 1-based, so Items1(1) is the first plate on this
                    ' nozzle.
                    Dim Items1 = myNozzles(NozNo).SubGroupList("ImpingementPlate").Items
                    IDImpinPlate = Items1(1).ID

                    ' SubGroups is held as Object, so the Items and Contains calls are resolved at
                    ' run time.
                    Dim SubGroups1 As Object = myNozzles(NozNo).SubGroups
                    ' Deletes only when the ID is present in the nozzle's subgroups, so an ID
                    ' missing from that list leaves the nozzle unchanged.
                    If SubGroups1.Items.Contains(IDImpinPlate) Then
                        myNozzles(NozNo).DeleteSubGroup(IDImpinPlate)
                    End If

                End If
            End If
        Next
    End Function

#End Region


#Region "Update Collections"

    ''' <summary>
    ''' Mirrors colBundleRunners into the database. The BundleRunner subgroup count is first set to
    ''' the list length, so an empty list leaves no items and the loop does not run.
    ''' </summary>
    Private Function UpdateBundleRunners(ByRef SpUserControl As STDrawings)
        With CType(SpUserControl.DBSys2Exchanger.TubeBundle, ATVDB2Exchanger.TubeBundle)
            ' The cast exposes SetSubGroupCount; it must run before the loop so that .Count and
            ' Item(index) match the list.
            .SetSubGroupCount("BundleRunner", SpUserControl.DataSource.colBundleRunners.Count)
        End With

        With SpUserControl.DBSys2Exchanger.TubeBundle.BundleRunner
            ' Database items are 1-based and list entries 0-based. With 3 runners, items 1 to 3
            ' take list entries 0 to 2.
            For index = 1 To .Count
                ' Each value is divided by 1000 and written through the Value(1) accessors; a
                ' thickness of 10 becomes 0.01.
                .Item(index).thicknessValue(1) = _
                    SpUserControl.DataSource.colBundleRunners(index - 1).Thickness / 1000
                .Item(index).widthValue(1) = _
                    SpUserControl.DataSource.colBundleRunners(index - 1).Width / 1000
                .Item(index).CentrePosition.xValue(1) = _
                    SpUserControl.DataSource.colBundleRunners(index - 1).XCoordCentre / 1000
                .Item(index).CentrePosition.yValue(1) = SpUserControl.DataSource.colBundleRunners(index - 1).YCoordCentre / 1000
            Next
        End With
    End Function
    ''' <summary>
    ''' Same resize-then-copy pattern as UpdateBundleRunners, for colLongitudinalBaffles into the
    ''' LongitudinalBaffle subgroup.
    ''' </summary>
    Private Function UpdateLongitudinalBaffles(ByRef SpUserControl As STDrawings)
        With CType(SpUserControl.DBSys2Exchanger.TubeBundle, ATVDB2Exchanger.TubeBundle)
            .SetSubGroupCount("LongitudinalBaffle", SpUserControl.DataSource.colLongitudinalBaffles.Count)
        End With

        With SpUserControl.DBSys2Exchanger.TubeBundle.LongitudinalBaffle
            For index = 1 To .Count
                .Item(index).thicknessValue(1) = SpUserControl.DataSource.colLongitudinalBaffles(index - 1).Thickness / 1000

                .Item(index).widthValue(1) = SpUserControl.DataSource.colLongitudinalBaffles(index - 1).Width / 1000

                .Item(index).CentrePosition.xValue(1) = SpUserControl.DataSource.colLongitudinalBaffles(index - 1).XCoordCentre / 1000

                .Item(index).CentrePosition.yValue(1) = SpUserControl.DataSource.colLongitudinalBaffles(index - 1).YCoordCentre / 1000
            Next
        End With
    End Function
    ''' <summary>
    ''' Same resize-then-copy pattern, copying colSealingStrips into the SStripPeripheral subgroup.
    ''' </summary>
    Private Function UpdateSealingStrips(ByRef SpUserControl As STDrawings)
        With CType(SpUserControl.DBSys2Exchanger.TubeBundle, ATVDB2Exchanger.TubeBundle)
            .SetSubGroupCount("SStripPeripheral", SpUserControl.DataSource.colSealingStrips.Count)
        End With

        With SpUserControl.DBSys2Exchanger.TubeBundle.SStripPeripheral
            For index = 1 To .Count
                .Item(index).thicknessValue(1) = SpUserControl.DataSource.colSealingStrips(index - 1).Thickness / 1000

                .Item(index).widthValue(1) = SpUserControl.DataSource.colSealingStrips(index - 1).Width / 1000

                .Item(index).CentrePosition.xValue(1) = SpUserControl.DataSource.colSealingStrips(index - 1).XCoordCentre / 1000

                .Item(index).CentrePosition.yValue(1) = SpUserControl.DataSource.colSealingStrips(index - 1).YCoordCentre / 1000
            Next
        End With
    End Function
    ''' <summary>
    ''' Same resize-then-copy pattern, copying colPPLaneSealingStrips into the SStripCentral
    ''' subgroup.
    ''' </summary>
    Private Function UpdatePPLaneSealingStrips(ByRef SpUserControl As STDrawings)
        With CType(SpUserControl.DBSys2Exchanger.TubeBundle, ATVDB2Exchanger.TubeBundle)
            .SetSubGroupCount("SStripCentral", SpUserControl.DataSource.colPPLaneSealingStrips.Count)
        End With

        With SpUserControl.DBSys2Exchanger.TubeBundle.SStripCentral
            For index = 1 To .Count
                .Item(index).thicknessValue(1) = SpUserControl.DataSource.colPPLaneSealingStrips(index - 1).Thickness / 1000

                .Item(index).widthValue(1) = SpUserControl.DataSource.colPPLaneSealingStrips(index - 1).Width / 1000

                .Item(index).CentrePosition.xValue(1) = SpUserControl.DataSource.colPPLaneSealingStrips(index - 1).XCoordCentre / 1000

                .Item(index).CentrePosition.yValue(1) = SpUserControl.DataSource.colPPLaneSealingStrips(index - 1).YCoordCentre / 1000
            Next
        End With
    End Function
    ''' <summary>
    ''' Public so tie rods can be resynchronised from outside. It is also the routine that gives the
    ''' TieRod subgroup the item count SaveChangedTubeLayoutData relies on.
    ''' </summary>
    Public Function UpdateTieRods(ByRef SpUserControl As STDrawings)
        With CType(SpUserControl.DBSys2Exchanger.TubeBundle, ATVDB2Exchanger.TubeBundle)
            ' Resizing first keeps the database count equal to colTierods, including after a
            ' deletion shrinks the list.
            .SetSubGroupCount("TieRod", SpUserControl.DataSource.colTierods.Count)
        End With

        With SpUserControl.DBSys2Exchanger.TubeBundle.TieRod
            ' The index is Short, matching SaveChangedTubeLayoutData, so the tie rod count must
            ' stay within 32,767.
            For index As Short = 1 To .Count
                ' These writes go through the Other data source, whereas SaveChangedTubeLayoutData
                ' writes the same fields through Session. A diameter of 20 is stored as 0.02.
                .Item(index).diameter.Value(ATVDB2Exchanger._IDataItem.eDataSource.Other) = SpUserControl.DataSource.colTierods(index - 1).Diameter / 1000
                .Item(index).CentrePosition.x.Value(ATVDB2Exchanger._IDataItem.eDataSource.Other) = SpUserControl.DataSource.colTierods(index - 1).XPosition / 1000
                .Item(index).CentrePosition.y.Value(ATVDB2Exchanger._IDataItem.eDataSource.Other) = SpUserControl.DataSource.colTierods(index - 1).YPosition / 1000
            Next
        End With
    End Function

#End Region


#End Region

End Class
