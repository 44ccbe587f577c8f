' Builds the drawings shown by this control. Display chooses a Create_ routine from m_DisplayType,
' runs it, raises AspectRatioChanged when the drawing's aspect ratio changes, and repaints. Each
' Create_ routine clears colEnv and colFillDetails and calls SetupFlags. It then checks
' gsMetaFileName, deleting the old metafile handle ghmf when drawing to a metafile and throwing
' otherwise. Finally it hands the exchanger data, Flags, Pens and Drawing to a drawing routine
' and, for metafile drawings, keeps that routine's return value in ghmf. Create_BaffleLayout first
' decides whether the separate tube layout source can be trusted for tie rods, runners, strips and
' nozzles. It falls back to m_DataSource if not, and derives positions and end spacings before
' drawing.
Imports System.ComponentModel
Imports ATVDrawUtils
Imports ATVTubeLayoutDataEditor
Imports ATVTubeLayoutDataEditor.HelperClass
Imports System.Windows.Markup
Imports BelneLia.EDR.Infrastructure.Interfaces


Partial Public Class STDrawings
    Inherits System.Windows.Controls.UserControl
    Implements IShellZoomable
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Returns -2 for unbaffled or rod-baffled units and -3 for zero baffles. It returns -4, -5 or
    ''' -6 when tube length, shell diameter or outer tube limit is below 0.00001. It returns -1
    ''' after a successful draw and throws when gsTempDir is empty.
    ''' </summary>
    Friend Function Create_BaffleLayout() As Integer

        Dim Readerrcode As Integer

        Dim DrawErrMsgID As String

        ' Filled by DrawBLPicture; elements 1 to 4 are read back as left, top, x size and y size,
        ' and element 0 is not read here.
        Dim pdim(4) As Single
        Dim RearRegion As Int16
        Dim dangle1 As Single
        Dim dangle2 As Int16
        ' Element 1 is always set and element 2 only for vertical U-tubes; element 0 is not used
        ' here.
        Dim drpos(2) As Single
        Dim UTube As Boolean
        Dim PosX As Single
        Dim MinX As Single
        Dim MaxX As Single
        Dim MinY As Single
        Dim MaxY As Single
        Dim Vertical As Boolean

        Dim Rootdim, BundleR, BlockedR, TieR As Single()

        ReDim Rootdim(16)
        ReDim BundleR(16)
        ReDim BlockedR(16)
        ReDim TieR(16)

        Dim FPPosn As Single

        Dim InletNozzles As Int16
        Dim tmplocation As Int16
        Dim ImpingementPlateYOffset As Single
        Dim UnitsMultiplier As Single
        Dim MsgText As String
        Dim sXamount As Single
        Dim Ypos As Single

        ' m_TLDataSource is the separate tube layout data when one is attached, otherwise the
        ' mechanical data itself.
        If m_TubeLayoutDataSource Is Nothing Then
            m_TLDataSource = m_DataSource
        Else
            m_TLDataSource = m_TubeLayoutDataSource

        End If
        With m_DataSource

            If gsTempDir <> "" Then

                If .ExchBaffles.BaffleType = mEnums.eBaffleType.bUnbaffled Or .ExchBaffles.BaffleType = mEnums.eBaffleType.bRodBaffles Then
                    Return -2
                End If

                If .ExchBaffles.Number = 0 Then
                    Return -3
                End If

                If .ExchTubes.TubeLength < 0.00001 Then
                    Return -4
                End If

                If .ShellCylinder.Diameter < 0.00001 Then
                    Return -5
                End If

                If .ExchTubes.OuterTubeLimit < 0.00001 Then
                    Return -6
                End If

                ' For U rear heads each tube has two holes, so the mechanical count is doubled
                ' before comparing with m_TubeCount; 100 U-tubes compare as 200 holes.
                If m_DataSource.Exchanger.RearType = "U" Then
                    tmplocation = 2
                    MsgText = "hole "
                Else
                    tmplocation = 1
                    MsgText = ""
                End If
                ' A tube layout source with near-zero diameter is replaced silently. A diameter
                ' differing by more than 0.1, a different exchanger type or a different tube count
                ' also replaces it, with a message unless m_InhibitMessages is set. After any
                ' fallback, tie rods, runners, sealing strips and nozzles below come from
                ' m_DataSource.
                If m_TLDataSource.ShellCylinder.Diameter < 0.0001 Then
                    m_TLDataSource = m_DataSource
                Else
                    If Math.Abs(m_DataSource.ShellCylinder.Diameter - m_TLDataSource.ShellCylinder.Diameter) > 0.1 Then
                        ' Diameters are divided by this only for the message text, so with English
                        ' units a stored 609.6 is shown as 24.
                        If .ExchangerUnits = eUnits.English Then
                            UnitsMultiplier = 25.4
                        Else
                            UnitsMultiplier = 1
                        End If
                        If m_InhibitMessages = False Then
                            MsgBox("Tube layout data not used - shell diameter different" & vbLf & " Mechanical shell diameter = " & Str(m_DataSource.ShellCylinder.Diameter / UnitsMultiplier) & vbLf & "Tube layout shell diameter = " & Str(m_TLDataSource.ShellCylinder.Diameter / UnitsMultiplier), MsgBoxStyle.OkOnly, "Exchanger Drawings")
                        End If
                        m_TLDataSource = m_DataSource

                    Else

                        If m_DataSource.ExchangerType <> m_TLDataSource.ExchangerType Then
                            If m_InhibitMessages = False Then
                                MsgBox("Tube layout data not used - different exchanger type" & vbLf & " Mechanical exchanger type = " & m_DataSource.ExchangerType & vbLf & "Tube layout exchanger type = " & m_TLDataSource.ExchangerType, MsgBoxStyle.OkOnly, "Exchanger Drawings")
                            End If
                            m_TLDataSource = m_DataSource
                        Else
                            If tmplocation * m_DataSource.ExchTubes.NumberOfTubes <> m_TubeCount Then
                                If m_InhibitMessages = False Then
                                    MsgBox("Tube layout data not used - different tube " & MsgText & "count" & vbLf & "Mechanical tube " & MsgText & "count = " & Str(tmplocation * m_DataSource.ExchTubes.NumberOfTubes) & vbLf & "Tube layout tube " & MsgText & "count = " & Str(m_TubeCount), MsgBoxStyle.OkOnly, "Exchanger Drawings")
                                End If
                                m_TLDataSource = m_DataSource
                            End If
                        End If
                    End If
                End If

                ' X limits are a quarter of the baffle diameter either side of centre; a diameter
                ' of 800 gives -200 to 200.
                MinX = -0.25 * .ExchBaffles.Diameter
                MaxX = 0.25 * .ExchBaffles.Diameter
                dangle2 = 180
                Vertical = False

                If .Exchanger.ShellType = "E" Then
                    ' The first two shell nozzles (items 0 and 1) are read directly, so E shells
                    ' need both nozzles in the collection.
                    If .colShellNozzles.Item(0).Location < .colShellNozzles.Item(1).Location Then
                        If .colShellNozzles.Item(0).Angle < 0.001 Then
                            dangle2 = 0
                            Vertical = True
                        End If
                    Else
                        If .colShellNozzles.Item(0).Angle < 0.001 And (.ExchBaffles.Number \ 2) * 2 <> .ExchBaffles.Number Then
                            dangle2 = 0
                            Vertical = True
                        End If
                        If .colShellNozzles.Item(0).Angle > 0.001 And (.ExchBaffles.Number \ 2) * 2 = .ExchBaffles.Number Then
                            dangle2 = 0
                            Vertical = True
                        End If
                    End If
                End If

                If .Exchanger.ShellType = "I" Or .Exchanger.ShellType = "J" Then
                    If .Exchanger.ShellType = "I" And .colShellNozzles.Item(0).Angle < 0.001 Then
                        dangle2 = 0
                        Vertical = True
                    End If
                    If .Exchanger.ShellType = "J" And .colShellNozzles.Item(1).Angle < 0.001 Then
                        dangle2 = 0
                        Vertical = True
                    End If

                End If

                ' UTube is True only for U rear heads whose UBendOrientation does not contain
                ' "Horizontal"; it selects the drpos formula and is passed to the drawing routine.
                If .Exchanger.RearType = "U" Then
                    If InStr(.ExchTubes.UBendOrientation, "Horizontal") <> 0 Then ' should be string defined by enum type but remainder of legacy code uses actual strings
                        UTube = False
                    Else
                        UTube = True
                    End If
                Else
                    UTube = False
                End If

                ' With baffle diameter 800, UTubeBend 100 and tube diameter 20, drpos(1) = 400 +
                ' 50 - 10 = 440 and drpos(2) = 400 - 50 + 10 = 360; otherwise drpos(1) = 200 + 400
                ' = 600.
                If UTube = True Then
                    drpos(1) = .ExchBaffles.Diameter / 2 + .ExchTubes.UTubeBend / 2 - .ExchTubes.TubeDiameter / 2
                    drpos(2) = .ExchBaffles.Diameter / 2 - .ExchTubes.UTubeBend / 2 + .ExchTubes.TubeDiameter / 2
                Else
                    drpos(1) = 0.25 * .ExchBaffles.Diameter + .ExchBaffles.Diameter / 2 'see drawing
                End If

                InletNozzles = 0

                ' Each inlet nozzle's impingement plate is placed at 0.45 of the baffle diameter
                ' from centre. It goes on the positive side for angles below 90 or above 270 and
                ' on the negative side otherwise, so exactly 90 or 270 goes negative. A diameter
                ' of 800 gives 360 or -360. These values are written back into the nozzle objects.
                For Each nzl As SPNozzle In .colShellNozzles

                    If nzl.NozzleFunction = "Inlet" Then
                        InletNozzles += 1
                        If nzl.Angle < 90 Or nzl.Angle > 270 Then
                            nzl.ImpingementPlateYPosition = 0.45 * .ExchBaffles.Diameter
                        Else
                            nzl.ImpingementPlateYPosition = -0.45 * .ExchBaffles.Diameter
                        End If
                    End If
                Next

                ' The loop leaves MinY as the largest tie rod Y and MaxY as the smallest. With
                ' diameter 800 and rods at -300 and 250 this gives MinY 250 and MaxY -300, which
                ' the shift by half a diameter turns into 650 and 100.
                MinY = -.ExchBaffles.Diameter / 2
                MaxY = .ExchBaffles.Diameter / 2

                For Each TRod In m_TLDataSource.colTierods
                    If TRod.YPosition > MinY Then
                        MinY = TRod.YPosition
                    End If
                    If TRod.YPosition < MaxY Then
                        MaxY = TRod.YPosition
                    End If
                Next

                MinY += .ExchBaffles.Diameter / 2
                MaxY += .ExchBaffles.Diameter / 2

                ' Without tie rods the same ordering is kept with defaults of 0.9 and 0.1 of the
                ' diameter. Otherwise the first tie rod's diameter is copied into the mechanical
                ' baffle data.
                If m_TLDataSource.colTierods.Count = 0 Then
                    MinY = 0.9 * .ExchBaffles.Diameter
                    MaxY = 0.1 * .ExchBaffles.Diameter
                Else
                    m_DataSource.ExchBaffles.TierodDiameter = m_TLDataSource.colTierods.Item(0).Diameter
                End If

                ' The ...ForBL spacings start as copies of the stored spacings and are only
                ' recalculated below, so InletSpace and OutletSpace themselves are left unchanged.
                .ExchTubes.InletSpaceForBL = .ExchTubes.InletSpace
                .ExchTubes.OutletSpaceForBL = .ExchTubes.OutletSpace
                ' Outside giMechx a zero inlet length is rebuilt from the inlet spacing plus
                ' tubesheet width, tube projection and half a baffle thickness. Under giMechx the
                ' calculation runs the other way, from the inlet length. If that length is zero,
                ' the spacing comes from what the tube length leaves after the outlet side and all
                ' baffle pitches.
                If Math.Abs(.ExchTubes.InletLength) < 0.00001 And giMechx = False Then
                    .ExchTubes.InletLength = .ExchTubes.InletSpaceForBL + .InletTubeSheet.Width + .ExchTubes.TubeProjectionInlet + 0.5 * .ExchBaffles.Thickness
                End If
                If giMechx = True Then
                    If .ExchTubes.InletLength < 0.0001 Then
                        .ExchTubes.InletSpaceForBL = .ExchTubes.TubeLength - .ExchTubes.OutletLength - (.ExchBaffles.Number - 1) * .ExchBaffles.Pitch - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet - 0.5 * .ExchBaffles.Thickness
                    Else
                        .ExchTubes.InletSpaceForBL = .ExchTubes.InletLength - .InletTubeSheet.Width - .ExchTubes.TubeProjectionInlet - 0.5 * .ExchBaffles.Thickness
                    End If
                End If
                ' Example for a zero outlet spacing and zero outlet length: tube length 6000,
                ' inlet spacing 500, tubesheets 50 each, projections 5 each, baffle thickness 10
                ' and 10 baffles at pitch 500 give 6000 - 5120 = 880. An H shell then gives 880 +
                ' 500 - 1000 = 380.
                If Math.Abs(.ExchTubes.OutletSpaceForBL) < 0.00001 Then
                    If Math.Abs(.ExchTubes.OutletLength) < 0.00001 Then
                        .ExchTubes.OutletSpaceForBL = .ExchTubes.TubeLength - .ExchTubes.InletSpaceForBL - .InletTubeSheet.Width - .ExchTubes.TubeProjectionInlet - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet - .ExchBaffles.Thickness - (.ExchBaffles.Number - 1) * .ExchBaffles.Pitch
                        If .Exchanger.ShellType = "H" Then
                            .ExchTubes.OutletSpaceForBL = .ExchTubes.OutletSpaceForBL + .ExchBaffles.Pitch - 2 * .ExchTubes.InletSpaceForBL
                        End If
                        ' The support plate deduction removes SupportPlateDistance less the outlet
                        ' tubesheet width and projection.
                        If .ExchBaffles.SupportPlate Then 'space needs to be limited to .exchbaffles.supportplatedistance
                            .ExchTubes.OutletSpaceForBL = .ExchTubes.OutletSpaceForBL - (.ExchBaffles.SupportPlateDistance - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet)
                        End If
                    Else
                        ' Mirrors the inlet formula: outlet length minus tubesheet width,
                        ' projection and half a baffle thickness.
                        .ExchTubes.OutletSpaceForBL = .ExchTubes.OutletLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet - 0.5 * .ExchBaffles.Thickness
                        If .ExchBaffles.SupportPlate Then
                            .ExchTubes.OutletSpaceForBL = .ExchTubes.OutletSpaceForBL - (.ExchBaffles.SupportPlateDistance - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet)
                        End If
                    End If
                Else
                    ' A nonzero outlet spacing is kept as entered except under giMechx, where it
                    ' is always rebuilt from the outlet length.
                    If giMechx = True Then
                        .ExchTubes.OutletSpaceForBL = .ExchTubes.OutletLength - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet - 0.5 * .ExchBaffles.Thickness
                        If .ExchBaffles.SupportPlate Then
                            .ExchTubes.OutletSpaceForBL = .ExchTubes.OutletSpaceForBL - (.ExchBaffles.SupportPlateDistance - .OutletTubesheet.Width - .ExchTubes.TubeProjectionOutlet)
                        End If
                    End If
                End If

                .ExchTubes.TubePasses = .NumberOfTubePasses

                SetupFlags()

                colEnv.Clear()
                colFillDetails.Clear()

                ' An empty metafile name is accepted only for metafile drawings, whose previous
                ' handle is deleted before the new drawing replaces it; other drawing types throw
                ' str1068.
                If gsMetaFileName = "" Then
                    If m_DrawingType = eDrawingType.dtMetaFile Then
                        If ghmf <> 0 Then
                            Drawing.DeleteFile(ghmf)
                        End If
                    Else
                        Throw New Exception(My.Resources.str1068)
                    End If
                End If

                Try

                    ' Baffles, tubes and tubesheets come from the mechanical data, but tie rods,
                    ' bundle runners, sealing strips and the first nozzle collection come from
                    ' m_TLDataSource, so the fallback above decides which layout is drawn.
                    Readerrcode = BLDrawRoutines.DrawBLPicture(gsMetaFileName, .ShellCylinder, .ExchTubes, .InletTubeSheet, .OutletTubesheet, MinX, MaxX, m_TLDataSource.colTierods, MinY, MaxY, m_TLDataSource.colBundleRunners, m_TLDataSource.colSealingStrips, .Exchanger, CShort(.ExchangerUnits), pdim, drpos, giInletLeft, gsFileName, ExchRun, giVisible, .Exchanger.CounterCurrentFlow, giCompleteExchanger, .ExchBaffles, .ExchProcess, .ExchGeneralData, giMechx, sInputFile, DrawErrMsgID, UTube, m_TLDataSource.colShellNozzles, .colShellNozzles, Flags, Pens, Drawing, giDXF, giDrawBorder, .ExchTubes.UTubeBend, m_DXFLayer)

                    gsLeft = pdim(1)
                    gsTop = pdim(2)
                    gsXSize = pdim(3)
                    gsYSize = pdim(4)

                    ' Success is reported as -1 whatever DrawBLPicture returned; its result is
                    ' only kept as the metafile handle.
                    Create_BaffleLayout = -1

                Catch Ex As Exception
                    ' The cursor is reset and drawing state tidied before the exception is
                    ' rethrown. Finally still runs, storing Readerrcode, which stays 0 if the draw
                    ' call itself threw, into ghmf for metafile drawings.
                    System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
                    Dim PPLCount As Int16 = 0
                    TidyAfterDrawError(PPLCount, colFonts)
                    Throw

                Finally

                    If m_DrawingType = eDrawingType.dtMetaFile Then
                        ghmf = Readerrcode
                    End If

                End Try

            Else
                ' Without a temporary directory nothing is drawn and str2002 is thrown.
                Throw New Exception(My.Resources.str2002)
            End If

        End With

    End Function

    ''' <summary>
    ''' Returns the selected Create_ routine's result, or 0 when drawing is inhibited. Diagram is
    ''' cleared at the start and RestoreDiagram runs at the end in both cases.
    ''' </summary>
    Public Function Display(Optional StartupMode As Integer = 0) As Integer
        RunSource = StartupMode

        Diagram.Cls()

        If m_InhibitDrawing = False Then

            ' Switching to another display type drops any zoom kept from the previous drawing.
            If m_OldDisplayType <> m_DisplayType Then
                Zoomed = False
            End If

            Dim Readerrcode As Integer
            Dim AspectRatio As Single

            ' Each case sets the aspect ratio reported to listeners: sketches use 1/3 or 0.2, and
            ' 0.73913044 is used for the shell assembly, tube layout output, and full plan or
            ' baffle layout under giMechx.
            Select Case m_DisplayType

                Case eSPDisplayType.spdtSettingPlanSketch
                    Readerrcode = Create_SettingPlanSketch()
                    AspectRatio = 1 / 3

                Case eSPDisplayType.spdtSettingPlanSketchAssemblies
                    Readerrcode = Create_SettingPlanSketchAssemblies()
                    AspectRatio = 0.2

                Case eSPDisplayType.spdtSettingPlanFull
                    Readerrcode = Create_SettingPlan()
                    If giMechx = True Then
                        AspectRatio = 0.73913044
                    Else
                        AspectRatio = 1
                    End If

                ' After drawing, plugged and vibration data are refreshed on this control for both
                ' tube layout views.
                Case eSPDisplayType.spdtTubeLayout
                    Readerrcode = Create_TubeLayout()
                    AspectRatio = 1
                    TubeLineEditing.UpdatePluggedData(Me)
                    TubeLineEditing.UpdateVibrationData(Me)

                Case eSPDisplayType.spdtTubeLayoutOutput
                    Readerrcode = Create_TubeLayout()
                    AspectRatio = 0.73913044
                    TubeLineEditing.UpdatePluggedData(Me)
                    TubeLineEditing.UpdateVibrationData(Me)


                Case eSPDisplayType.spdtInletAssembly
                    Readerrcode = Create_InletAssembly()
                    AspectRatio = 1

                Case eSPDisplayType.spdtShellAssembly
                    Readerrcode = Create_ShellAssembly()
                    AspectRatio = 0.73913044

                ' giInternals is cleared only for the outlet assembly draw and then put back to
                ' its earlier value.
                Case eSPDisplayType.spdtOutletAssembly
                    Dim InternalStatus As Boolean
                    InternalStatus = giInternals
                    giInternals = False
                    Readerrcode = Create_OutletAssembly()
                    giInternals = InternalStatus
                    AspectRatio = 1

                Case eSPDisplayType.spdtFloatingHeadAssembly

                Case eSPDisplayType.spdtBaffleLayout
                    Readerrcode = Create_BaffleLayout()
                    If giMechx = True Then
                        AspectRatio = 0.73913044
                    Else
                        AspectRatio = 1
                    End If

                Case eSPDisplayType.spdtThermosyphon
                    Readerrcode = Create_Thermosyphon()
                    AspectRatio = 1

            End Select


            ' The event fires only when the ratio moves more than 0.0001 from the last drawing's
            ' ratio, which is stored just after painting.
            If Math.Abs(OldAspectRatio - AspectRatio) > 0.0001 Then
                RaiseEvent AspectRatioChanged(Me, New AspectRatioChangedEventArgs(AspectRatio))
            End If

            STDrawings_Paint(Me, New EventArgs())
            Diagram.AutoRedraw = True
            OldAspectRatio = AspectRatio

            m_OldDisplayType = m_DisplayType

            Display = Readerrcode
        End If

        RestoreDiagram()

    End Function
    ''' <summary>
    ''' Returns 0 on every path: after drawing, when skipped through exitFunction, and from the
    ''' Catch that swallows drawing errors.
    ''' </summary>
    Friend Function Create_TubeLayout() As Integer
        Dim Readerrcode As Integer

        Try

            With m_DataSource
                SetupFlags()

                colEnv.Clear()
                colFillDetails.Clear()

                If gsMetaFileName = "" Then
                    If m_DrawingType = eDrawingType.dtMetaFile Then
                        If ghmf <> 0 Then
                            Drawing.DeleteFile(ghmf)
                        End If
                    Else
                        Throw New Exception(My.Resources.str1068)
                    End If
                End If

                ' A single pass region and tube line with no shell type is left undrawn. The jump
                ' leaves the Try, so Finally still sets ghmf to 0 for metafile drawings and clears
                ' m_TubeLayoutDataChanged.
                If .colPassRegions.Count = 1 And .colTubeLines.Count = 1 And .Exchanger.ShellType = "" Then GoTo exitFunction


                ' Unlike the baffle layout, every collection here comes from m_DataSource, and
                ' gsLeft, gsTop, gsXSize and gsYSize are passed to the routine rather than read
                ' from an array.
                Readerrcode = TLDrawRoutines.DrawTLPicture(m_DataSource, gsMetaFileName, Drawing, Pens, Flags, .ShellCylinder, .colShellNozzles, .ExchTubes, .colTubeLines, .colTierods, .colBaffleSupportPlates, .colPassRegions, .colSealingStrips, gsLeft, gsTop, gsXSize, gsYSize, colEnv, giDXF, CShort(.ExchangerUnits), .colBundleRunners, .colLongitudinalBaffles, .colPPLaneSealingStrips, .KettleCylinder, .Shroud, .Exchanger.ShellType, sInputFile, m_InputJobTitle, Me, m_DXFLayer)

            End With
        Catch
            ' Errors are not rethrown here: the cursor is reset, drawing state tidied and the
            ' diagram cleared when it exists.
            System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
            Dim PPLCount As Int16 = 0

            TidyAfterDrawError(PPLCount, colFonts)

            If Not IsNothing(Diagram) Then
                Diagram.Cls()
            End If

            Return 0

        Finally

            If m_DrawingType = eDrawingType.dtMetaFile Then
                ghmf = Readerrcode
            End If
            ' The changed-data flag is cleared on every exit, including failures.
            m_TubeLayoutDataChanged = False
        End Try

exitFunction:

    End Function

    ''' <summary>
    ''' Copies ExchWeights into the exchanger before drawing so the sketch uses current weights;
    ''' returns -1 once DrawSketch returns, and has no Try, so errors reach the caller.
    ''' </summary>
    Private Function Create_SettingPlanSketch() As Integer

        Dim Readerrcode As Integer
        colEnv.Clear()
        colFillDetails.Clear()

        SetupFlags()

        m_DataSource.Exchanger.Weights = m_DataSource.ExchWeights
        If gsMetaFileName = "" Then
            If m_DrawingType = eDrawingType.dtMetaFile Then
                If ghmf <> 0 Then
                    Drawing.DeleteFile(ghmf)
                End If
            Else
                Throw New Exception(My.Resources.str1068)
            End If
        End If

        ' The argument after True is 0 here and 1 in the assemblies sketch, the only difference in
        ' the two DrawSketch calls.
        Readerrcode = SketchDrawRoutines.DrawSketch(m_DataSource, gsMetaFileName, giDXF, gsLeft, gsTop, gsXSize, gsYSize, True, 0, 0, 0, Flags, Pens, Drawing, colEnv, m_DXFLayer, colFillDetails)

        Create_SettingPlanSketch = -1
        If m_DrawingType = eDrawingType.dtMetaFile Then
            ghmf = Readerrcode
        End If
    End Function

    Private Function Create_SettingPlanSketchAssemblies() As Integer
        Dim Readerrcode As Integer

        colEnv.Clear()
        colFillDetails.Clear()

        SetupFlags()
        m_DataSource.Exchanger.Weights = m_DataSource.ExchWeights
        If gsMetaFileName = "" Then
            If m_DrawingType = eDrawingType.dtMetaFile Then
                If ghmf <> 0 Then
                    Drawing.DeleteFile(ghmf)
                End If
            Else
                Throw New Exception(My.Resources.str1068)
            End If
        End If

        Readerrcode = SketchDrawRoutines.DrawSketch(m_DataSource, gsMetaFileName, giDXF, gsLeft, gsTop, gsXSize, gsYSize, True, 1, 0, 0, Flags, Pens, Drawing, colEnv, m_DXFLayer, colFillDetails)

        ' As in the plain sketch, the DrawSketch result is kept only as the metafile handle and
        ' the function reports -1.
        If m_DrawingType = eDrawingType.dtMetaFile Then
            ghmf = Readerrcode
        End If
        Return -1
    End Function

End Class
