' Draws the end cross-section views of a heat exchanger into the shared Details drawing, switching
' to text fonts sized for those views and restoring scale, fonts and pen afterwards. Shell types D
' and M get a single base box plus one pipe cross-section from the first two shell nozzles. Every
' other type is laid out as a row or column of views: inlet channel, shell, outlet channel and, in
' square mode, a baffle orientation sketch. Each view is drawn around the origin, and the mapping
' window is then shifted by a fixed step so the next view lands beside or below it. Nozzle and
' support envelopes that stand out are rescaled against the window each view was drawn in.
Partial Module DrawSubroutines
#Region "Details"
#Region "Fonts"
#End Region
#End Region

    ''' <summary>
    ''' Draws all end views for the exchanger in m_DataSource. It writes the chosen layout factor
    ''' back through fFact and the view text height back through FontSize, so the caller sees both.
    ''' In non-DXF output, colFonts must not already hold "Font0" or "Font90" on entry, because
    ''' Dictionary.Add throws on a duplicate key. Both keys are removed again before returning.
    ''' </summary>
    Private Sub DrawCrossSections(ByRef m_DataSource As SPDataset, ByRef colFonts As Dictionary(Of String, SPFont), ByRef fScale As Single, ByRef iGap As Short, ByRef NozzleHeight As Single, ByRef CutLength As Single, ByRef FontSize As Short, ByRef Units As String, ByRef Square As Boolean, ByRef fFact As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iGapSpace As Short)

        Dim i As Short
        Dim NozzleA As SPNozzle
        Dim NozzleB As SPNozzle
        Dim A_Angle As Short
        Dim B_Angle As Short
        Dim ChnType As Short
        Dim SupportA As SPSupport
        Dim C_Rad As Single
        Dim i_gapSpace As Short
        Dim i_gap As Short
        Dim OldScale10 As Short
        Dim OldLayer As Short
        Dim OldGap As Short
        Dim XMaxFact As Single
        Dim XMinFact As Single
        Dim Margin As Single
        Dim YMinFact As Single
        Dim XStep As Single
        Dim YStep As Single
        Dim YMaxFact As Single
        Dim X_Trans_Min As Single
        Dim X_Trans_Max As Single
        Dim Y_Trans_Min As Single
        Dim Y_Trans_Max As Single
        Dim colCount As Short
        Dim Gx As Short
        Dim RowWidth(0 To 4) As Single
        Dim RowDepth(0 To 4) As Single
        Dim ColStartY(0 To 4) As Single
        Dim ColStartX(0 To 4) As Single
        Dim ColEndY(0 To 4) As Single
        Dim WebNum(0 To 4) As Short
        Dim ColEndX(0 To 4) As Single
        Dim ColWidth(0 To 4) As Single
        Dim bStatHead As Boolean
        Dim bRearHead As Boolean
        Dim Nozzle As SPNozzle
        Dim SupportB As SPSupport
        Dim NozzleC As SPNozzle
        Dim NozzleD As SPNozzle
        Dim SupAngle As Short
        Dim NozAngle As Short
        Dim CutX As Single
        Dim CutY As Single
        Dim CylRad As Single
        Dim EnvCount As Short
        Dim bTopStandout As Boolean
        Dim bBottomStandout As Boolean
        Dim bSupportStandout As Boolean

        With Details
            i_gap = iGap
            i_gapSpace = iGapSpace
            OldScale10 = CShort(.Scale10)
            ' -1 marks that no bold pen is held. In non-DXF output it is replaced by a created pen
            ' and reset to -1 after that pen is deleted at the end.
            .Pens.BoldPen = -1
            .DrawingFlags.DrawInletOnLeft = True
            .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
            .ScaleD = 1.0#

            ' D and M shells take a simpler path. Their view size comes from ExchDim, not from the
            ' cylinder diameters, and none of the per-view window shifting below is used.
            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                If Not .DXF Then
                    ' The fonts used by the other drawing views are released and dropped from
                    ' colFonts before Font0 and Font90 are created, so the dictionary only names
                    ' handles that still exist. Fonts 35, 30, 11 and 22 are handled only when full
                    ' drawings are made, not end views alone.
                    .Drawing.ObjectDelete(Font40.hFont)
                    colFonts.Remove("Font40")
                    If Not .DrawingFlags.DrawEndViewsOnly Then
                        .Drawing.ObjectDelete(Font35.hFont)
                        .Drawing.ObjectDelete(Font30.hFont)
                        .Drawing.ObjectDelete(Font11.hFont)
                        colFonts.Remove("Font35")
                        colFonts.Remove("Font30")
                        colFonts.Remove("Font11")
                    End If
                    ' Text height is one seventh of D2, scaled by fScale. For example, D2 = 700
                    ' with fScale = 1 gives 100.
                    Font0.hFont = .Drawing.CharSize(CShort(fScale * m_DataSource.ExchDim.D2 \ 7), 0)
                    Font90.hFont = .Drawing.CharSize(CShort(fScale * m_DataSource.ExchDim.D2 \ 7), 90)
                    If Not .DrawingFlags.DrawEndViewsOnly Then
                        .Drawing.ObjectDelete(Font22.hFont)
                        colFonts.Remove("Font22")
                    End If
                    .Drawing.ObjectSelect(Font0.hFont)
                    colFonts.Add("Font0", Font0)
                    colFonts.Add("Font90", Font90)
                    .Pens.BoldPen = .Drawing.PenCreate(0, 1, RGB(0, 0, 0))
                    .Drawing.TextHeight = m_DataSource.ExchDim.D2 \ 7
                    .Drawing.TextRotation = 0
                Else
                    Utils.CreateAndSelectFontSize(m_DataSource.ExchDim.D2 \ 7, 0, Nothing)
                End If
                ' Square mapping window that starts 20 gap units below and left of the origin and
                ' spans XSize plus a fiftieth of it on both axes.
                .Drawing.Define_Mapping(-20.0# * i_gap, -20.0# * i_gap, -20.0# * i_gap + XSize + XSize / 50.0!, -20.0# * i_gap + XSize + XSize / 50.0!)
                '-draw base box for shell OD HEAD NOT SHOWN 
                .Drawing.DrawBox(0, 0, m_DataSource.ExchDim.D2 * 1.0#, m_DataSource.ExchDim.D3 * 1.0#)

                '-set  nozzles for rigorous cross section drawing
                If m_DataSource.colShellNozzles.Count > 0 Then
                    ' The pipe cross-section takes the first two shell nozzles. Either is passed
                    ' as Nothing when the collection holds fewer.
                    NozzleA = m_DataSource.colShellNozzles(0)
                Else
                    NozzleA = Nothing
                End If
                If m_DataSource.colShellNozzles.Count > 1 Then
                    NozzleB = m_DataSource.colShellNozzles(1)
                Else
                    NozzleB = Nothing
                End If
                DPipeXSect(m_DataSource, NozzleA, NozzleB, NozzleHeight, i_gap, Units, CutLength, fScale, FontSize)
            Else
                ' C_Rad is half of (largest of the shell outer diameter, stationary head diameter
                ' and rear head diameter, plus 300). For example, shell 1000 with thickness 10
                ' gives 1020. A stationary head of 1050 wins, so (1050 + 300) / 2 = 675. Only the
                ' shell adds wall thickness here.
                C_Rad = m_DataSource.ShellCylinder.Diameter + 2 * m_DataSource.ShellCylinder.Thickness
                If m_DataSource.StationaryHeadCylinder.Diameter > C_Rad Then C_Rad = m_DataSource.StationaryHeadCylinder.Diameter
                If m_DataSource.RearHeadCylinder.Diameter > C_Rad Then C_Rad = m_DataSource.RearHeadCylinder.Diameter
                C_Rad += 300
                C_Rad /= 2
                OldGap = i_gap
                i_gap = CShort(i_gap / 2)
                ' The view gap follows C_Rad: 675 / 60 = 11.25, stored as 11.
                i_gap = CShort(C_Rad / 60)
                i_gapSpace = CShort(i_gapSpace / 2)
                OldScale10 = CShort(.Scale10)
                ' Scale10 is saved first and restored at the end, so the per-view offset of C_Rad
                ' / 6 (112.5 for C_Rad 675) does not leak to later drawing.
                .Scale10 = C_Rad / 6

                ' Three layouts. Square places views left to right (XStep 2) in a wide window.
                ' End-views-only also goes left to right, with a tighter step of 1.8. Otherwise
                ' views stack top to bottom (YStep -2.25). The Min/Max factors size the window in
                ' multiples of C_Rad, and fFact widens only the X extent.
                If Square Then
                    XStep = 2
                    YStep = 0
                    XMinFact = -1
                    XMaxFact = 13
                    YMinFact = -4
                    YMaxFact = 10
                    Margin = 0.14
                    fFact = 0
                ElseIf .DrawingFlags.DrawEndViewsOnly Then
                    XStep = 1.8
                    YStep = 0
                    XMinFact = -0.6
                    XMaxFact = 3.4
                    YMinFact = -2
                    YMaxFact = 2
                    Margin = 0.1
                    fFact = 0.3529412!
                Else
                    XStep = 0
                    YStep = -2.25
                    XMinFact = -1
                    XMaxFact = 9
                    YMinFact = -8.6
                    YMaxFact = 1.4
                    Margin = 0.1
                    fFact = 0.3529412!
                End If

                ' With the stacked layout and C_Rad 675: X runs from -1 * (675 + 0.3529412 * 675)
                ' - 67.5 ≈ -980.7 to 9 * 913.2 + 67.5 ≈ 8286.6. Y runs from -8.6 * 675 - 67.5 =
                ' -5872.5 to 1.4 * 675 + 67.5 = 1012.5.
                X_Trans_Min = XMinFact * (C_Rad + fFact * C_Rad) - Margin * C_Rad
                X_Trans_Max = XMaxFact * (C_Rad + fFact * C_Rad) + Margin * C_Rad
                Y_Trans_Min = YMinFact * C_Rad - Margin * C_Rad
                Y_Trans_Max = YMaxFact * C_Rad + Margin * C_Rad
                .Drawing.Define_Mapping(X_Trans_Min, Y_Trans_Min, X_Trans_Max, Y_Trans_Max)
                .xAdd = 0
                .yAdd = 0

                If Not .DXF Then
                    .Drawing.ObjectDelete(Font40.hFont)
                    colFonts.Remove("Font40")
                    If Not .DrawingFlags.DrawEndViewsOnly Then
                        .Drawing.ObjectDelete(Font35.hFont)
                        .Drawing.ObjectDelete(Font30.hFont)
                        colFonts.Remove("Font35")
                        colFonts.Remove("Font30")
                    End If
                    ' View text height is a fifth of C_Rad, scaled by fScale. C_Rad 675 with
                    ' fScale 1 gives 135. Text starts rotated 90 degrees for the nozzle labels.
                    Font0.hFont = .Drawing.CharSize(CShort(fScale * Int(C_Rad) \ 5), 0)
                    Font90.hFont = .Drawing.CharSize(CShort(fScale * Int(C_Rad) \ 5), 90)
                    colFonts.Add("Font0", Font0)
                    colFonts.Add("Font90", Font90)
                    If Not .DrawingFlags.DrawEndViewsOnly Then
                        .Drawing.ObjectDelete(Font22.hFont)
                        colFonts.Remove("Font22")
                    End If
                    .Pens.BoldPen = .Drawing.PenCreate(0, 1, RGB(0, 0, 0))
                    .Drawing.TextHeight = Int(C_Rad) \ 5
                    .Drawing.TextRotation = 90
                Else
                    Utils.CreateAndSelectFontSize(Int(C_Rad) \ 5, 90, Nothing)
                End If
                ' Passed back to the caller by reference and used by every NewCrossSections call
                ' below.
                FontSize = CShort(Int(fScale * C_Rad) \ 5)

                Gx = 0
                colCount = 0
                bStatHead = False
                ' An inlet channel view is drawn when the stationary head has two or more nozzles,
                ' or exactly one that IsRadialNozzle accepts. With no nozzles it is skipped.
                If m_DataSource.colStatHeadNozzles.Count <> 0 Then
                    If m_DataSource.colStatHeadNozzles.Count = 1 Then
                        If IsRadialNozzle(m_DataSource.colStatHeadNozzles) Then bStatHead = True
                    Else
                        bStatHead = True
                    End If
                End If

                If bStatHead Then
                    ' Standout checks run only when the drawing is both end-views-only and
                    ' mechanical.
                    If .DrawingFlags.DrawEndViewsOnly And .DrawingFlags.Mechanical Then
                        For Each Nozzle In m_DataSource.colStatHeadNozzles
                            CheckNozzleStandout(Nozzle, m_DataSource.StationaryHeadCylinder)
                        Next
                    End If
                    ' Outer radius of the stationary head: half the diameter plus the wall
                    ' thickness.
                    CylRad = m_DataSource.StationaryHeadCylinder.Thickness + m_DataSource.StationaryHeadCylinder.Diameter / 2
                    EnvCount = CShort(colEnv.Count)
                    SupportA = Nothing
                    A_Angle = 0
                    B_Angle = 0
                    ChnType = 0
                    ' ChnType goes to NewCrossSections only for a two-nozzle, two-pass channel.
                    ' Nozzles at 0 and 180 degrees (in either order) give 1, at 90 and 270 give 2,
                    ' and anything else gives 0. Angles are rounded to whole degrees by CShort
                    ' before the compare.
                    If m_DataSource.colStatHeadNozzles.Count = 2 Then
                        A_Angle = CShort(m_DataSource.colStatHeadNozzles(0).Angle)
                        B_Angle = CShort(m_DataSource.colStatHeadNozzles(1).Angle)
                        If m_DataSource.NumberOfTubePasses = 2 Then
                            If A_Angle = 0 And B_Angle = 180 Or A_Angle = 180 And B_Angle = 0 Then
                                ChnType = 1
                            ElseIf A_Angle = 90 And B_Angle = 270 Or A_Angle = 270 And B_Angle = 90 Then
                                ChnType = 2
                            End If
                        End If
                    End If
                    ' The three standout flags are read after the call to decide which named
                    ' envelopes in colEnv to rescale. The key names passed here must match the
                    ' keys used in those lookups.
                    NewCrossSections(m_DataSource.Exchanger, m_DataSource.Exchanger.ShellType, CylRad, NozzleHeight, FontSize, i_gap, SupportA, fScale, "INLET_CHANNEL_TOP_NOZZLE", "INLET_CHANNEL_BOTTOM_NOZZLE", "", bTopStandout, bBottomStandout, bSupportStandout, colEnv, m_DataSource.colStatHeadNozzles, Nothing, ChnType)
                    ' Rescaling uses the window this view was drawn in. It has to happen before
                    ' the window is shifted for the next view, or the envelope would be placed
                    ' against the wrong window.
                    If bTopStandout Then
                        RescaleEnvelope(colEnv("INLET_CHANNEL_TOP_NOZZLE"), X_Trans_Min, X_Trans_Max, Y_Trans_Min, Y_Trans_Max)
                    End If
                    If bBottomStandout Then
                        RescaleEnvelope(colEnv("INLET_CHANNEL_BOTTOM_NOZZLE"), X_Trans_Min, X_Trans_Max, Y_Trans_Min, Y_Trans_Max)
                    End If
                    .Drawing.TextRotation = 0
                    If Not .DXF Then
                        .Drawing.ObjectSelect(Font0.hFont)
                    Else
                        .Drawing.DXFTextRot = 0
                    End If
                    OldLayer = .Drawing.DXFLayer
                    .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                    ' The view caption is written only on plain drawings, neither mechanical nor
                    ' end-views-only. It sits at y = -C_Rad + Scale10, i.e. -675 + 112.5 = -562.5
                    ' for C_Rad 675.
                    If Not .DrawingFlags.Mechanical And Not .DrawingFlags.DrawEndViewsOnly Then
                        Utils.WriteTextAlign(6, 0, 0, -C_Rad + .Scale10, 0, -C_Rad + .Scale10, "Inlet Channel")
                    End If
                    .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                    .Drawing.DXFLayer = OldLayer
                    ' Moving the window by the step moves the origin for the next view. In the
                    ' stacked layout with C_Rad 675, both Y bounds rise by 2.25 * 675 = 1518.75,
                    ' so the next view appears that far lower on the sheet.
                    X_Trans_Min -= XStep * C_Rad
                    X_Trans_Max -= XStep * C_Rad
                    Y_Trans_Min -= YStep * C_Rad
                    Y_Trans_Max -= YStep * C_Rad
                    .Drawing.Define_Mapping(X_Trans_Min, Y_Trans_Min, X_Trans_Max, Y_Trans_Max)
                    .xAdd = 0
                    .yAdd = 0
                End If

                .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                ' The shell view is always drawn in this branch, with the first support (if any)
                ' and ChnType 0.
                CylRad = m_DataSource.ShellCylinder.Diameter / 2 + m_DataSource.ShellCylinder.Thickness
                EnvCount = CShort(colEnv.Count)
                If m_DataSource.colSupports.Count > 0 Then
                    SupportA = m_DataSource.colSupports(0)
                Else
                    SupportA = Nothing
                End If
                NewCrossSections(m_DataSource.Exchanger, m_DataSource.Exchanger.ShellType, CylRad, NozzleHeight, FontSize, i_gap, SupportA, fScale, "SHELL_INLET_NOZZLE", "SHELL_OUTLET_NOZZLE", "SADDLE_SUPPORT_STANDOUT", bTopStandout, bBottomStandout, bSupportStandout, colEnv, m_DataSource.colShellNozzles, m_DataSource.colSupports, 0)
                If bTopStandout Then
                    RescaleEnvelope(colEnv("SHELL_INLET_NOZZLE"), X_Trans_Min, X_Trans_Max, Y_Trans_Min, Y_Trans_Max)
                End If
                If bBottomStandout Then
                    RescaleEnvelope(colEnv("SHELL_OUTLET_NOZZLE"), X_Trans_Min, X_Trans_Max, Y_Trans_Min, Y_Trans_Max)
                End If
                If bSupportStandout Then
                    RescaleEnvelope(colEnv("SADDLE_SUPPORT_STANDOUT"), X_Trans_Min, X_Trans_Max, Y_Trans_Min, Y_Trans_Max)
                End If
                ' Same window shift as after the inlet channel. The shell view's envelopes are
                ' rescaled before it, for the same reason.
                X_Trans_Min -= XStep * C_Rad
                X_Trans_Max -= XStep * C_Rad
                Y_Trans_Min -= YStep * C_Rad
                Y_Trans_Max -= YStep * C_Rad
                .Drawing.Define_Mapping(X_Trans_Min, Y_Trans_Min, X_Trans_Max, Y_Trans_Max)
                .xAdd = 0
                .yAdd = 0
                .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)

                bRearHead = False
                ' An outlet channel view needs a rear head that is not type U and whose nozzles
                ' are not axial, single cone or double cone. It then follows the same count rule
                ' as the inlet channel: two or more nozzles, or one radial nozzle.
                If m_DataSource.Exchanger.RearType <> "U" And Not IsAxialNozzle(m_DataSource.colRearHeadNozzles) And Not IsSingleCone(m_DataSource.colRearHeadNozzles) And Not IsDoubleCone(m_DataSource.colRearHeadNozzles) And m_DataSource.colRearHeadNozzles.Count > 0 Then
                    If m_DataSource.colRearHeadNozzles.Count = 1 Then
                        If IsRadialNozzle(m_DataSource.colRearHeadNozzles) Then bRearHead = True
                    Else
                        bRearHead = True
                    End If
                End If

                If bRearHead Then
                    ' And binds tighter than Or, so the view is skipped only for a K shell with a
                    ' T rear head.
                    If m_DataSource.Exchanger.ShellType <> "K" Or m_DataSource.Exchanger.ShellType = "K" And m_DataSource.Exchanger.RearType <> "T" Then
                        ' Labels on the rear-head view are drawn at 90 degrees, then set back to 0
                        ' for the caption.
                        .Drawing.TextRotation = 90
                        If Not .DXF Then
                            .Drawing.ObjectSelect(Font90.hFont)
                        Else
                            .Drawing.DXFTextRot = 90
                        End If
                        If .DrawingFlags.DrawEndViewsOnly And .DrawingFlags.Mechanical Then
                            For Each Nozzle In m_DataSource.colRearHeadNozzles
                                CheckNozzleStandout(Nozzle, m_DataSource.RearHeadCylinder)
                            Next
                        End If
                        CylRad = m_DataSource.RearHeadCylinder.Thickness + m_DataSource.RearHeadCylinder.Diameter / 2
                        EnvCount = CShort(colEnv.Count)
                        SupportA = Nothing
                        NewCrossSections(m_DataSource.Exchanger, m_DataSource.Exchanger.ShellType, CylRad, NozzleHeight, FontSize, i_gap, SupportA, fScale, "OUTLET_CHANNEL_TOP_NOZZLE", "OUTLET_CHANNEL_BOTTOM_NOZZLE", "", bTopStandout, bBottomStandout, bSupportStandout, colEnv, m_DataSource.colRearHeadNozzles, Nothing, 0)
                        If bTopStandout Then
                            RescaleEnvelope(colEnv("OUTLET_CHANNEL_TOP_NOZZLE"), X_Trans_Min, X_Trans_Max, Y_Trans_Min, Y_Trans_Max)
                        End If
                        If bBottomStandout Then
                            RescaleEnvelope(colEnv("OUTLET_CHANNEL_BOTTOM_NOZZLE"), X_Trans_Min, X_Trans_Max, Y_Trans_Min, Y_Trans_Max)
                        End If
                        .Drawing.TextRotation = 0
                        If Not .DXF Then
                            .Drawing.ObjectSelect(Font0.hFont)
                        Else
                            .Drawing.DXFTextRot = 0
                        End If
                        OldLayer = .Drawing.DXFLayer
                        .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                        If Not .DrawingFlags.Mechanical And Not .DrawingFlags.DrawEndViewsOnly Then
                            Utils.WriteTextAlign(6, 0, 0, -C_Rad + .Scale10, 0, -C_Rad + .Scale10, "Outlet Channel")
                        End If
                        .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                        .Drawing.DXFLayer = OldLayer
                        X_Trans_Min -= XStep * C_Rad
                        X_Trans_Max -= XStep * C_Rad
                        Y_Trans_Min -= YStep * C_Rad
                        Y_Trans_Max -= YStep * C_Rad
                        .Drawing.Define_Mapping(X_Trans_Min, Y_Trans_Min, X_Trans_Max, Y_Trans_Max)
                        .xAdd = 0
                        .yAdd = 0
                    End If
                End If

                ' The baffle sketch appears only in square mode with baffles present and a
                ' positive count. It is drawn at the origin left by the last shift, so it takes
                ' the next slot in the row.
                If m_DataSource.ExchBaffles.Present And m_DataSource.ExchBaffles.Number > 0 And Square Then
                    OldLayer = .Drawing.DXFLayer
                    .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                    Utils.WriteTextAlign(6, 0, 0, -C_Rad + .Scale10, 0, -C_Rad + .Scale10, "Orientation")
                    Utils.WriteTextAlign(6, 0, 0, -C_Rad + 2.5 * .Scale10, 0, -C_Rad + 2.5 * .Scale10, "Baffle")
                    .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                    .Drawing.DXFLayer = OldLayer
                    ' The circle's radius is half the shell outer radius. All baffle cut lines
                    ' below are likewise halved, so the sketch is at half the size of the other
                    ' views.
                    Utils.DrawEllipse(0, 0.5 * m_DataSource.ShellCylinder.Thickness + 0.25 * m_DataSource.ShellCylinder.Diameter, 0.5 * m_DataSource.ShellCylinder.Thickness + 0.25 * m_DataSource.ShellCylinder.Diameter, 0, 360, 0, 0)

                    If m_DataSource.ExchBaffles.BaffleType = mEnums.eBaffleType.bSingleSeg Then
                        If m_DataSource.ExchBaffles.Orientation = mEnums.eBaffleOrienatation.bParallel Then
                            ' Single segmental, parallel cut: a vertical chord placed Cut percent
                            ' of the diameter in from the left edge. With D 1000 and Cut 25: CutX
                            ' = -500 + 250 = -250 and CutY = sqrt(500² - 250²) ≈ 433. The line
                            ' runs at x = -125 from y ≈ -216.5 to 216.5.
                            CutX = -m_DataSource.ShellCylinder.Diameter * 0.5 + m_DataSource.ExchBaffles.Cut * (m_DataSource.ShellCylinder.Diameter / 100.0)
                            CutY = CSng(Math.Sqrt((m_DataSource.ShellCylinder.Diameter * 0.5) ^ 2 - CutX ^ 2))
                            Utils.DrawLine(CutX / 2, -CutY / 2, CutX / 2, CutY / 2)
                        Else
                            ' Perpendicular cut: the same chord turned horizontal. For Cut below
                            ' 50, CutY is negative, so a line at CutY / 2 lies below the centre
                            ' and one at -CutY / 2 lies above it. Which side is chosen depends on
                            ' shell type and nozzle angles.
                            CutY = -m_DataSource.ShellCylinder.Diameter * 0.5 + m_DataSource.ExchBaffles.Cut * (m_DataSource.ShellCylinder.Diameter / 100.0)
                            CutX = CSng(Math.Sqrt((m_DataSource.ShellCylinder.Diameter * 0.5) ^ 2 - CutY ^ 2))
                            If m_DataSource.Exchanger.ShellType = "E" Then
                                ' For E shells this reads the first two shell nozzles by index, so
                                ' both must exist. Their Location order and the first nozzle's
                                ' angle pick the side of the cut.
                                If m_DataSource.colShellNozzles(0).Location < m_DataSource.colShellNozzles(1).Location Then
                                    If m_DataSource.colShellNozzles(0).Angle < 0.001 Then
                                        Utils.DrawLine(-CutX / 2, CutY / 2, CutX / 2, CutY / 2)
                                    Else
                                        Utils.DrawLine(-CutX / 2, -CutY / 2, CutX / 2, -CutY / 2)
                                    End If
                                Else
                                    If m_DataSource.colShellNozzles(0).Angle < 0.001 Then
                                        If m_DataSource.ExchBaffles.Number \ 2 * 2 = m_DataSource.ExchBaffles.Number Then
                                            Utils.DrawLine(-CutX / 2, -CutY / 2, CutX / 2, -CutY / 2)
                                        Else
                                            Utils.DrawLine(-CutX / 2, CutY / 2, CutX / 2, CutY / 2)
                                        End If
                                    Else
                                        If m_DataSource.ExchBaffles.Number \ 2 * 2 = m_DataSource.ExchBaffles.Number Then
                                            Utils.DrawLine(-CutX / 2, CutY / 2, CutX / 2, CutY / 2)
                                        Else
                                            Utils.DrawLine(-CutX / 2, -CutY / 2, CutX / 2, -CutY / 2)
                                        End If
                                    End If
                                End If
                            ElseIf m_DataSource.Exchanger.ShellType = "I" Then
                                If m_DataSource.colShellNozzles(0).Angle < 0.001 Then
                                    Utils.DrawLine(-CutX / 2, CutY / 2, CutX / 2, CutY / 2)
                                Else
                                    Utils.DrawLine(-CutX / 2, -CutY / 2, CutX / 2, -CutY / 2)
                                End If
                            ElseIf m_DataSource.Exchanger.ShellType = "J" Then
                                If m_DataSource.colShellNozzles(1).Angle < 0.001 Then
                                    Utils.DrawLine(-CutX / 2, -CutY / 2, CutX / 2, -CutY / 2)
                                Else
                                    Utils.DrawLine(-CutX / 2, CutY / 2, CutX / 2, CutY / 2)
                                End If
                            Else
                                Utils.DrawLine(-CutX / 2, -CutY / 2, CutX / 2, -CutY / 2)
                            End If
                        End If
                    End If

                    If m_DataSource.ExchBaffles.BaffleType = mEnums.eBaffleType.bDoubleSeg Then
                        ' Double segmental: CutX is the full Cut percentage of the diameter,
                        ' giving two symmetric chords. With D 1000 and Cut 20: CutX = 200 and CutY
                        ' = sqrt(500² - 200²) ≈ 458.3. Lines sit at x = ±100, from y ≈ -229.1 to
                        ' 229.1.
                        CutX = m_DataSource.ExchBaffles.Cut * (m_DataSource.ShellCylinder.Diameter / 100.0)
                        CutY = CSng(Math.Sqrt((m_DataSource.ShellCylinder.Diameter * 0.5) ^ 2 - CutX ^ 2))
                        If m_DataSource.ExchBaffles.Orientation = mEnums.eBaffleOrienatation.bParallel Then
                            Utils.DrawLine(CutX / 2, -CutY / 2, CutX / 2, CutY / 2)
                            Utils.DrawLine(-CutX / 2, -CutY / 2, -CutX / 2, CutY / 2)
                        Else
                            Utils.DrawLine(-CutY / 2, CutX / 2, CutY / 2, CutX / 2)
                            Utils.DrawLine(-CutY / 2, -CutX / 2, CutY / 2, -CutX / 2)
                        End If
                    End If
                End If

                .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                .Drawing.TextRotation = 0
                If Not .DXF Then
                    .Drawing.ObjectSelect(Font0.hFont)
                Else
                    .Drawing.DXFTextRot = 0
                End If
                ' The view title is set on the dimensions layer at rotation 0. In square mode it
                ' goes below the row at half of X_Trans_Min. In stacked mode it goes near the top
                ' of the current window. With end views only, no title is written.
                If Square And Not .DrawingFlags.DrawEndViewsOnly Then
                    Utils.WriteTextAlign(6, 0, X_Trans_Min / 2, -C_Rad - .Scale10, X_Trans_Min / 2, -C_Rad - .Scale10, "Views on arrow A")
                ElseIf Not .DrawingFlags.DrawEndViewsOnly Then
                    Utils.WriteTextAlign(6, 0, 0, Y_Trans_Max - 0.2 * C_Rad, 0, Y_Trans_Max - 0.2 * C_Rad, "Views on arrow A")
                End If
            End If

            Utils.WriteTextAlign(0, 0, 0, 0, 0, 0, "")
            i_gap = OldGap
            If .DrawingFlags.Mechanical Then
                i_gapSpace = 0
            Else
                i_gapSpace = i_gap
            End If
            ' Restores the Scale10 saved before the views were drawn.
            .Scale10 = OldScale10
            If Not .DXF Then
                .Drawing.ObjectDelete(Font90.hFont)
                colFonts.Remove("Font90")
                ' Another font is selected before Font0 is deleted, so the font being deleted is
                ' not the one currently selected.
                .Drawing.ObjectSelect(.Pens.AnyFont)
                .Drawing.ObjectDelete(Font0.hFont)
                colFonts.Remove("Font0")
                ' The bold pen was created in this method for non-DXF output, so it is released
                ' here and marked as absent with -1.
                .Drawing.ObjectDelete(.Pens.BoldPen)
                .Pens.BoldPen = -1
            End If
        End With

    End Sub

End Module
