' Draws the title block, the nozzle and design table and the notes of an exchanger drawing, and
' also the two rings of a loose or floating-head flange and the floating dished head. DrawTitles
' and DrawMechTitles build the same right-hand table. It has a header row, one row per nozzle,
' then design rows and a weights row, each 25 lower, ending on the title box. Nozzles are listed
' stationary head, then rear head, then shell, each through NozzleDetails. Both methods work
' inside the shared Details settings and set its DXF layer before each group of lines or text, and
' DrawMechTitles also resets Details' scale and offsets and restores them. LooseFlange and
' DrawFloatingDish take Xbeg by reference and pick a mechanical shape or a simplified one built
' from the Gap spacing.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Collections.Generic
Imports System.Windows

Imports ATVTubeLayoutDataEditor.modApplication
Imports ATVTubeLayoutDataEditor.modDeclares
Imports ATVDB2Exchanger.ModDBDeclares
Imports ATVTubeLayoutDataEditor


Partial Module DrawSubroutines
#Region "Fields"
    'Must be same name and case as the corresponding ones in mDeclares 1 & 2
    Public Current_DXF_text As Short

#End Region

#Region "Methods"

#Region "Title"
#Region "DrawTitles"

    ''' <summary>
    ''' Writes the whole title area in one pass: the inlet arrow and its "A" label, the title box
    ''' frame, notes on the left, run text, type and size in the box, then the nozzle and design
    ''' table, whose grid is drawn as a single polyline. Double-pipe ("D") and multitube ("M")
    ''' shells lift the box, table and size text by 35 units to leave a one-line notes strip under a
    ''' full-width rule.
    ''' </summary>
    Private Sub DrawTitles(ByRef yRatio As Single, ByRef XMin As Single, ByRef ExchRun As SPRunDetails _
            , ByRef ExchOri As Boolean, ByRef FrontType As String, ByRef ShellType As String, ByRef RearType As String _
            , ByRef Shell As SPCylinder, ByRef StatHead As SPCylinder, ByRef TubeLength As Single _
            , ByRef colStatHeadNozzles As List(Of SPNozzle), ByRef TubeNozRate As Short _
            , ByRef colShellNozzles As List(Of SPNozzle), ByRef ShellNozRate As Short _
            , ByRef colRearHeadNozzles As List(Of SPNozzle) _
            , ByRef ExchProcess As SPProcessData _
            , ByRef NoOfTubePasses As Short _
            , ByRef BundleWeight As Single _
            , ByRef DryWeight As Single _
            , ByRef WetWeight As Single _
            , ByRef NoOfErrors As Short _
            , ByRef colSupports As List(Of SPSupport) _
            , ByRef BaffPresent As Boolean _
            , ByRef Gap As Short _
            , ByRef iShellLiquidOut As Short _
            , ByRef InletEndLength As Single, ByRef OutletEndLength As Single _
            , ByRef Mechanical As Boolean _
             )

        Dim dDeltaY As Double 'used in title
        Dim BFCount As Single
        Dim TSEndPlateExtension As Single
        Dim NoOfNozzles As Short
        Dim i As Integer
        Dim BottomLineNo As Short
        Dim PassCount As Short
        Dim CurY As Single
        Dim Delta As Single
        Dim YCurTitle As Single, YCurRect As Single
        Dim Support As SPSupport
        Dim Support2 As SPSupport
        Dim Noz As SPNozzle
        Dim oldDXF As Short

        With Details
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)

            ' The arrow sits near the top edge at y 980 on the inlet side and always points
            ' inward. On the left its tip is at x 70 with the tail back to 30; on the right the
            ' tip is at 930 with the tail out to 970. The fourth point repeats the tip to close
            ' the triangle.
            If .DrawingFlags.DrawInletOnLeft Then
                'selects inlet side in plan view
                X(0) = 70
                Y(0) = 980
                X(1) = 65
                Y(1) = 981.25
                X(2) = 65
                Y(2) = 978.75
                X(3) = 70
                Y(3) = 980
                X(4) = 30
                Y(4) = 980
            Else
                X(0) = 930
                Y(0) = 980
                X(1) = 935
                Y(1) = 981.25
                X(2) = 935
                Y(2) = 978.75
                X(3) = 930
                Y(3) = 980
                X(4) = 970
                Y(4) = 980
            End If

            ' In DXF the first three points go out as a triangle, and the tail is a separate line
            ' from point 4 back to the tip. On screen all five points form one polygon filled with
            ' the black brush, the tail being a zero-width spike, and the white brush is selected
            ' again afterwards.
            If .DXF = True Then
                .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                .Drawing.ObjectSelect(20)
                Call Utils.DrawPolygon(3, X, Y)
                Call Utils.DrawLine(X(4), Y(4), X(3), Y(3))
            Else
                .Drawing.ObjectSelect(.Pens.BlackBrush)
                Call Utils.DrawPolygon(5, X, Y)
                .Drawing.ObjectSelect(.Pens.WhiteBrush)
            End If

            oldDXF = Current_DXF_text
            Current_DXF_text = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)

            Utils.CreateAndSelectFontSize(21, 0, Font35.hFont) 'font sizes
            ' In a rotated view the label side follows FrontHeadAtTop instead of the inlet flag.
            ' With the front head not at the top, "A" goes at the right (x 975), otherwise at the
            ' left (x 10).
            If .DrawingFlags.Rotate Then
                If .Exchanger.FrontHeadAtTop = False Then
                    Utils.WriteText(975, 985, "A")
                Else
                    Utils.WriteText(10, 985, "A")
                End If
            Else
                If .DrawingFlags.DrawInletOnLeft Then 'selects inlet side in plan view
                    Utils.WriteText(10, 985, "A")
                Else
                    Utils.WriteText(975, 985, "A")
                End If
            End If

            Utils.CreateAndSelectFontSize(17, 0, Font22.hFont) 'font sizes
            dDeltaY = 25 'change in title block when errors

            Dim TopOfTitle As Single
            ' D and M shells get TopOfTitle 35, which raises the box, table and size text by 35.
            ' This leaves a strip for the units note and the rule drawn at y 35.
            If ShellType = "D" Or ShellType = "M" Then
                TopOfTitle = 35
            Else
                TopOfTitle = 0
            End If

            ' The 13 points are one continuous stroke that doubles back on itself. It goes up the
            ' 840 divider, along the 62 rule to 1000 and back to 620, down and up the 620 divider,
            ' on to 400, and down and up the left edge to 125. It then runs along the 125 rule to
            ' 1000 and back, up to 150 and along the top rule. Each divider is a retraced segment
            ' instead of a separate line call.
            X(0) = 840 : Y(0) = 0 + TopOfTitle
            X(1) = 840 : Y(1) = 62 + TopOfTitle
            X(2) = 1000 : Y(2) = 62 + TopOfTitle
            X(3) = 620 : Y(3) = 62 + TopOfTitle
            X(4) = 620 : Y(4) = 0 + TopOfTitle
            X(5) = 620 : Y(5) = 62 + TopOfTitle
            X(6) = 400 : Y(6) = 62 + TopOfTitle
            X(7) = 400 : Y(7) = 0 + TopOfTitle
            X(8) = 400 : Y(8) = 125 + TopOfTitle
            X(9) = 1000 : Y(9) = 125 + TopOfTitle
            X(10) = 400 : Y(10) = 125 + TopOfTitle
            X(11) = 400 : Y(11) = 150 + TopOfTitle
            X(12) = 1000 : Y(12) = 150 + TopOfTitle

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleBox)
            Call Utils.DrawPolyLine(13, X, Y)

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleText)
            ' Only D and M shells get the single-line notes; every other shell type gets the
            ' stacked warnings list in the Else branch.
            If ShellType = "D" Or ShellType = "M" Then
                Call Utils.DrawLine(0, TopOfTitle, 1000, TopOfTitle)
                If .Units = eUnits.English Then
                    Utils.WriteText(50, 20, " All dimensions are in Inches")
                Else
                    Utils.WriteText(50, 20, " All dimensions are in mm")
                End If
                If Not .DrawingFlags.Mechanical Then
                    Utils.WriteText(350, 20, "Note: This Setting Plan is approximate only")
                End If
            Else
                ' Notes are written from y 25 upward in reverse reading order, so the units line,
                ' written last, sits on top and an error line sits at the bottom. Each printed
                ' line adds dDeltaY (25) and a skipped line adds nothing, so the stack has no
                ' gaps.
                yCurTitle = 25.0#
                ' Only the values 1 and 2 print a line, each with its own message; zero or any
                ' other count prints none.
                If NoOfErrors = 1 Then
                    Utils.WriteText(0, yCurTitle, "  - Assumptions Made Due To Unacceptable Data")

                    yCurTitle = yCurTitle + dDeltaY
                End If
                If NoOfErrors = 2 Then
                    Utils.WriteText(0, yCurTitle, "  - Extrapolated Values Used For Large Pressure/Shell")
                    yCurTitle = yCurTitle + dDeltaY
                End If

                ' Support clashes are checked only when ExchOri is True (the case that does not
                ' get the Vertical Exchanger line), and only on the first two supports. At most
                ' one Support Positions Adjusted line is written, because the second support is
                ' examined only when the first has no clash.
                If ExchOri And colSupports.Count > 0 Then
                    Support = colSupports(0)
                    If Support.Clash Then
                        Utils.WriteText(0, yCurTitle, "  - Support Positions Adjusted")
                        yCurTitle = yCurTitle + dDeltaY
                    Else
                        If colSupports.Count > 1 Then
                            Support2 = colSupports(1)
                            If Support2.Clash = True Then
                                Utils.WriteText(0, yCurTitle, "  - Support Positions Adjusted")
                                yCurTitle = yCurTitle + dDeltaY
                            End If
                        End If
                    End If
                End If

                ' These four lines read correctly top to bottom only because they are written
                ' bottom line first, so the Warnings heading, written last, sits highest.
                If Not .DrawingFlags.Mechanical Then
                    Utils.WriteText(0, yCurTitle, "     mechanical design package TASC Mechanical")
                    yCurTitle = yCurTitle + dDeltaY

                    Utils.WriteText(0, yCurTitle, "     For accurate Setting Plan use full")
                    yCurTitle = yCurTitle + dDeltaY

                    Utils.WriteText(0, yCurTitle, "  - This Setting Plan is approximate only")
                    yCurTitle = yCurTitle + dDeltaY

                    Utils.WriteText(0, yCurTitle, " Warnings")
                    yCurTitle = yCurTitle + dDeltaY
                End If
                If ExchOri = False Then
                    Utils.WriteText(0, yCurTitle, " Vertical Exchanger")
                    yCurTitle = yCurTitle + dDeltaY
                End If
                If .Units = eUnits.English Then
                    'all drawings print in current select unit format
                    Utils.WriteText(0, yCurTitle, " All Measurements Are In Inches")
                Else
                    Utils.WriteText(0, yCurTitle, " All Measurements Are In mm")
                End If
                ' End lengths appear only when a diagnostic file index is set (zero or above) and
                ' the Mechanical argument is True. This is the parameter, not
                ' DrawingFlags.Mechanical tested above. Lengths arrive in mm, so English output
                ' divides by 25.4: 254 mm prints as 10.0.
                If .DiagnosticFile >= 0 And Mechanical = True Then

                    yCurTitle = yCurTitle + dDeltaY
                    If .Units = eUnits.English Then
                        Utils.WriteText(0, yCurTitle, " Outlet Endlength  = " & String.Format("{0:F1}", OutletEndLength / 25.4#))
                    Else
                        Utils.WriteText(0, yCurTitle, " Outlet Endlength  = " & String.Format("{0:F1}", OutletEndLength))
                    End If

                    yCurTitle = yCurTitle + dDeltaY
                    If .Units = eUnits.English Then
                        Utils.WriteText(0, yCurTitle, " Inlet Endlength   = " & String.Format("{0:F1}", InletEndLength / 25.4#))
                    Else
                        Utils.WriteText(0, yCurTitle, " Inlet Endlength   = " & String.Format("{0:F1}", InletEndLength))
                    End If

                End If

            End If

            Utils.CreateAndSelectFontSize(21, 0, Font35.hFont) 'font sizes
            'company name and project info
            Utils.WriteText(410, 105 + TopOfTitle, ExchRun.RunTitle)

            Utils.CreateAndSelectFontSize(17, 0, Font22.hFont) 'font sizes
            ' Item, company and type share the 45 baseline in the three cells of the lower band
            ' (from x 400, 620 and 840), above the size line at 25.
            Utils.WriteText(410, 45 + TopOfTitle, ExchRun.RunItem)
            Utils.WriteText(630, 45 + TopOfTitle, ExchRun.CompanyName)
            If ShellType = "D" Then
                Utils.WriteText(855, 45 + TopOfTitle, "Double Pipe")
            ElseIf ShellType = "M" Then
                Utils.WriteText(855, 45 + TopOfTitle, "MultiTube")
            Else
                ' In this branch TopOfTitle is 0, since only D and M set it, so y 45 matches the
                ' 45 + TopOfTitle used beside it.
                Utils.WriteText(855, 45, FrontType & ShellType & RearType)
            End If


            'Shell & Tube Data
            Dim Shell_Tube_Size As String
            ' Sizes are whole numbers: CShort rounds halves to even, and Str puts a leading space
            ' before positive values. English values are held in mm and divided by 25.4.
            If .Units = eUnits.English Then
                ' A kettle shows two diameters as "first/second - length" and starts at x 840
                ' instead of 855 to fit the longer string. In mechanical mode the pair is
                ' stationary-head then shell diameter; otherwise it is the run's shell then kettle
                ' diameter.
                If ShellType = "K" Then
                    If .DrawingFlags.Mechanical Then
                        Shell_Tube_Size = Str(CShort(StatHead.Diameter / 25.4)) & "/" & Str(CShort(Shell.Diameter / 25.4)) & " - " & Str(CShort(TubeLength / 25.4))
                    Else
                        ' Non-mechanical sizes add 0.0001 mm before dividing so an exact half
                        ' rounds up. For example, 317.5 mm is 12.5 in, which CShort alone would
                        ' round to 12, but 317.5001 mm gives 13.
                        Shell_Tube_Size = Str(CShort(((ExchRun.ShellDiameter) + 0.0001) / 25.4)) & "/" & Str(CShort((((ExchRun.KettleDiameter) + 0.0001) / 25.4))) & " - " & Str(CShort(TubeLength / 25.4))
                    End If
                    Utils.WriteText(840, 25 + TopOfTitle, Shell_Tube_Size)
                Else
                    If .DrawingFlags.Mechanical Then
                        Shell_Tube_Size = Str(CShort(Shell.Diameter / 25.4)) & " - " & Str(CShort(TubeLength / 25.4))
                        Utils.WriteText(855, 25 + TopOfTitle, Shell_Tube_Size)
                    Else
                        Shell_Tube_Size = Str(CShort(((ExchRun.ShellDiameter) + 0.0001) / 25.4)) & " - " & Str(CShort(TubeLength / 25.4))
                        Utils.WriteText(855, 25 + TopOfTitle, Shell_Tube_Size)
                    End If
                End If
            Else
                ' Metric sizes are the component diameters and tube length rounded with CShort,
                ' with no nudge, whatever the Mechanical flag.
                If ShellType = "K" Then
                    Utils.WriteText(840, 25 + TopOfTitle, Str(CShort(StatHead.Diameter)) & "/" & Str(CShort(Shell.Diameter)) & " - " & Str(CShort(TubeLength)))
                Else
                    Utils.WriteText(855, 25 + TopOfTitle, Str(CShort(Shell.Diameter)) & " - " & Str(CShort(TubeLength)))
                End If
            End If
            'Nozzle List with Shell relative to Exchanger Orientation
            NoOfNozzles = CShort(colStatHeadNozzles.Count + colShellNozzles.Count + colRearHeadNozzles.Count)
            ' Delta is the y of the table's top rule. (N + 11) * 25 equals 125 + (N + 6) * 25, so
            ' the header, N nozzle rows and the design, pressure, temperature, passes and weights
            ' rows end exactly on the 125 rule. For example, 4 nozzles give Delta 375 and a header
            ' baseline of 371.
            Delta = (NoOfNozzles + 11) * 25
            CurY = Delta + TopOfTitle
            BFCount = CurY
            CurY = CurY - 4
            ' DXF text baselines sit 3 lower, and since CurY carries on down, every row of the
            ' table takes the same shift.
            If .DXF = True Then CurY = CurY - 3
            Utils.WriteText(862, CurY, "NPS")
            Utils.WriteText(922, CurY, "Rating lb")
            'minus 25 new row
            CurY = CurY - 25


            'Nozzles
            For Each Noz In colStatHeadNozzles
                Call NozzleDetails(CurY, Noz.NozzleFunction, Noz, TubeNozRate, .Units, ShellType)
                CurY = CurY - 25
            Next 'Noz

            ' Rear-head nozzles follow the stationary-head ones. A "weir" nozzle is labelled
            ' Liquid Out and any other keeps its own function name. All head nozzles use
            ' TubeNozRate as their rating.
            For Each Noz In colRearHeadNozzles
                If Noz.NozzleFunction = "weir" Then
                    Call NozzleDetails(CurY, "Liquid Out", Noz, TubeNozRate, .Units, ShellType)
                Else
                    Call NozzleDetails(CurY, Noz.NozzleFunction, Noz, TubeNozRate, .Units, ShellType)
                End If
                CurY = CurY - 25
            Next 'Noz

            ' Non-kettle shell nozzles are only In or Out: anything whose function is not exactly
            ' "Inlet" is labelled Shell Out.
            If Not ShellType = "K" Then
                For Each Noz In colShellNozzles
                    If Noz.NozzleFunction = "Inlet" Then
                        Call NozzleDetails(CurY, "Shell In", Noz, ShellNozRate, .Units, ShellType)
                    Else
                        Call NozzleDetails(CurY, "Shell Out", Noz, ShellNozRate, .Units, ShellType)
                    End If

                    CurY = CurY - 25
                Next 'Noz
            Else
                ' For a kettle the inlet is the Feed Inlet. A non-inlet nozzle is Liquid Out only
                ' in mechanical mode at angle 180, otherwise Vapour Out.
                For Each Noz In colShellNozzles
                    If Noz.NozzleFunction <> "Inlet" Then
                        If ShellType = "K" And .DrawingFlags.Mechanical And Noz.Angle = 180 Then
                            Call NozzleDetails(CurY, "Liquid Out", Noz, ShellNozRate, .Units, ShellType)
                        Else
                            Call NozzleDetails(CurY, "Vapour Out", Noz, ShellNozRate, .Units, ShellType)
                        End If
                        CurY = CurY - 25
                    Else
                        Call NozzleDetails(CurY, "Feed Inlet", Noz, ShellNozRate, .Units, ShellType)
                        CurY = CurY - 25
                    End If

                Next
            End If
            'Design
            Utils.WriteText(710, CurY, "Design")
            Utils.WriteText(860, CurY, "Shell")
            Utils.WriteText(940, CurY, "Tube")
            CurY = CurY - 25
            ' English pressures are whole numbers through CShort; the other two unit systems keep
            ' one decimal.
            If .Units = eUnits.English Then
                Utils.WriteText(710, CurY, "Pressure psi")
                Utils.WriteText(850, CurY, Str(CShort(ExchProcess.ShellPressure)))
                Utils.WriteText(930, CurY, Str(CShort(ExchProcess.TubePressure)))
            ElseIf .Units = eUnits.eM Then
                Utils.WriteText(710, CurY, "Pressure kgf/cm" & Convert.ToChar(178))
                Utils.WriteText(850, CurY, String.Format("{0:F1}", ExchProcess.ShellPressure))
                Utils.WriteText(930, CurY, String.Format("{0:F1}", ExchProcess.TubePressure))
            Else
                Utils.WriteText(710, CurY, "Pressure bar")
                Utils.WriteText(850, CurY, String.Format("{0:F1}", ExchProcess.ShellPressure))
                Utils.WriteText(930, CurY, String.Format("{0:F1}", ExchProcess.TubePressure))
            End If
            CurY = CurY - 25
            If .Units = eUnits.English Then
                Utils.WriteText(710, CurY, "Temperature F")
            Else
                Utils.WriteText(710, CurY, "Temperature C")
            End If
            ' A negative temperature prints Not Set; 0 and above are rounded with CShort.
            If ExchProcess.ShellTemperature < 0 Then
                Utils.WriteText(850, CurY, "Not Set")
            Else
                Utils.WriteText(850, CurY, Str(CShort(ExchProcess.ShellTemperature)))
            End If
            If ExchProcess.TubeTemperature < 0 Then
                Utils.WriteText(930, CurY, "Not Set")
            Else
                Utils.WriteText(930, CurY, Str(CShort(ExchProcess.TubeTemperature)))
            End If

            CurY = CurY - 25
            Utils.WriteText(710, CurY, "Passes")
            ' Shell passes are 2 only for an F shell and 1 for every other type; tube passes are
            ' printed from the argument as given.
            PassCount = 1
            If ShellType = "F" Then PassCount = 2
            Utils.WriteText(850, CurY, Str(PassCount))
            Utils.WriteText(930, CurY, Str(NoOfTubePasses))

            CurY = CurY - 25
            Utils.WriteText(460, CurY, "Weight   Bundle/Dry/Wet")
            If .Units = eUnits.English Then
                Utils.WriteText(710, CurY, "lb")
            Else
                Utils.WriteText(710, CurY, "kg")
            End If
            ' A weight prints only when above 0.0001, so a zero weight leaves its cell blank.
            ' Values are rounded with CInt, and no unit factor is applied here.
            If BundleWeight > 0.0001 Then
                Utils.WriteText(740, CurY, Str(CInt(BundleWeight)))
            End If
            If DryWeight > 0.0001 Then
                Utils.WriteText(850, CurY, Str(CInt(DryWeight)))
            End If
            If WetWeight > 0.0001 Then
                Utils.WriteText(930, CurY, Str(CInt(WetWeight)))
            End If

            CurY = CurY - 25
            'table title sheet
            BFCount = CurY + 25
            ' The grid is rebuilt from the same top. For each of the N + 6 rules, three points go
            ' out to x 1000 and back to 700, so the pen stays on the 700 edge and the steps
            ' between rules draw that edge. For example, 4 nozzles with TopOfTitle 0 give rules
            ' from 375 down to 150 and 30 points.
            Delta = (NoOfNozzles + 11) * 25 + TopOfTitle
            CurY = Delta
            For i = 1 To NoOfNozzles + 6
                X(3 * (i - 1) + 0) = 700 : Y(3 * (i - 1) + 0) = CurY
                X(3 * (i - 1) + 1) = 1000 : Y(3 * (i - 1) + 1) = CurY
                X(3 * (i - 1) + 2) = 700 : Y(3 * (i - 1) + 2) = CurY
                CurY = CurY - 25
            Next i


            ' Point 3 * (N + 6) carries the 700 edge down to the 125 rule; PassCount is reused
            ' from here on as a point index.
            PassCount = (NoOfNozzles + 6) * 3
            X(PassCount) = 700 : Y(PassCount) = CurY

            'title block sheet
            'top line
            PassCount = PassCount + 1
            X(PassCount) = 740 : Y(PassCount) = 125 + TopOfTitle

            '2nd line
            X(PassCount + 1) = 740 : Y(PassCount + 1) = 150 + TopOfTitle
            X(PassCount + 2) = 740 : Y(PassCount + 2) = 125 + TopOfTitle
            'shell/tube
            X(PassCount + 3) = 840 : Y(PassCount + 3) = 125 + TopOfTitle
            X(PassCount + 4) = 840 : Y(PassCount + 4) = Delta
            X(PassCount + 5) = 840 : Y(PassCount + 5) = 125 + TopOfTitle
            'weight
            X(PassCount + 6) = 920 : Y(PassCount + 6) = 125 + TopOfTitle
            X(PassCount + 7) = 920 : Y(PassCount + 7) = Delta
            X(PassCount + 8) = 920 : Y(PassCount + 8) = 125 + TopOfTitle
            X(PassCount + 9) = 1000 : Y(PassCount + 9) = 125 + TopOfTitle
            X(PassCount + 10) = 1000 : Y(PassCount + 10) = Delta

            X(PassCount + 11) = 740 : Y(PassCount + 11) = Delta
            X(PassCount + 12) = 740 : Y(PassCount + 12) = Delta - ((NoOfNozzles + 1) * 25)

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleBox)
            Call Utils.DrawPolyLine(PassCount + 13, X, Y)
        End With
    End Sub

    ''' <summary>
    ''' Draws the title block of a mechanical drawing, the setting plan or the tube bundle, in the
    ''' fixed 1160 x 860 page the callers map: notes on the left, and at the bottom right the box
    ''' with Title, run title, customer and item, drawing number and revision, type and size, under
    ''' the nozzle and design table and the weights row. The box and table keep the columns of
    ''' DrawTitles, moved 150 to the right edge of the wider page. ShellInlet gives the first
    ''' diameter of a kettle's size and may be Nothing; the shell is used then. Weights are taken
    ''' in kg and lengths in mm. The five fonts are the callers' sizes 21, 11, 17, 15 and 9.
    ''' </summary>
    Friend Sub DrawMechTitles(ByRef Exch As SPExchanger, ByRef ExchProcess As SPProcessData _
            , ByRef ExchGeneral As SPGeneralData, ByRef NoOfTubePasses As Short _
            , ByRef BundleWeight As Single, ByRef WetWeight As Single, ByRef DryWeight As Single _
            , ByRef ExchRun As SPRunDetails _
            , ByRef colStatHeadNozzles As List(Of SPNozzle), ByRef colShellNozzles As List(Of SPNozzle) _
            , ByRef colRearHeadNozzles As List(Of SPNozzle) _
            , ByRef ShellInlet As SPCylinder, ByRef Shell As SPCylinder, ByRef TubeLength As Single _
            , ByRef InletEndLength As Single, ByRef OutletEndLength As Single, ByRef Mechanical As Boolean _
            , ByRef FontTitle As Integer, ByRef FontNote As Integer, ByRef FontText As Integer _
            , ByRef FontTable As Integer, ByRef FontSmall As Integer _
            , ByRef Title As String _
             )

        Dim Noz As SPNozzle
        Dim NozzleTitle As String
        Dim NoOfNozzles As Short
        Dim i As Integer
        Dim CurY As Single
        Dim Delta As Single
        Dim LConv As Single, WConv As Single
        Dim PUnit As String, TUnit As String, LUnit As String, PFormat As String
        Dim OldScaleD As Single, OldXAdd As Single, OldYAdd As Single
        Dim ShellType As String = Exch.ShellType

        With Details
            ' Page units throughout, whatever scale and origin the views left behind. They are put
            ' back at the end.
            OldScaleD = .ScaleD : OldXAdd = .xAdd : OldYAdd = .yAdd
            .ScaleD = 1 : .xAdd = 0 : .yAdd = 0

            ' Pressures and temperatures already come in the drawing's units. Lengths are held in
            ' mm and weights in kg, so they are converted here as the weights file does.
            If .Units = eUnits.English Then
                PUnit = "psi" : TUnit = "F" : LUnit = "in" : LConv = 1 / 25.4 : PFormat = "{0:F0}"
            ElseIf .Units = eUnits.eM Then
                PUnit = "kgf/cm" & Convert.ToChar(178) : TUnit = "C" : LUnit = "mm" : LConv = 1 : PFormat = "{0:F1}"
            Else
                PUnit = "bar" : TUnit = "C" : LUnit = "mm" : LConv = 1 : PFormat = "{0:F1}"
            End If
            ' Only weights are scaled by WConv, the factor fpaCon returns for the mass unit, and
            ' the weights label comes from chaUnits for the same unit, so number and label agree.
            WConv = UNITS.fpaCon(UNITS.G_UNITS_MASS, .Units)

            ' Notes, written bottom line first since y grows upward.
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleText)
            Utils.CreateAndSelectFontSize(11, 0, FontNote)
            ' Notes start at y 25 and step by 15 for the smaller note font. For example,
            ' mechanical and vertical give Outlet at 25, Inlet at 40, Vertical at 55 and the units
            ' line at 70.
            CurY = 25
            ' Here end lengths depend only on the Mechanical argument and are scaled by LConv: 254
            ' mm prints 10.0 in English units.
            If Mechanical Then
                Utils.WriteText(0, CurY, " Outlet Endlength  = " & String.Format("{0:F1}", OutletEndLength * LConv))
                CurY = CurY + 15
                Utils.WriteText(0, CurY, " Inlet Endlength   = " & String.Format("{0:F1}", InletEndLength * LConv))
                CurY = CurY + 15
            End If
            If Not Exch.Horizontal Then
                Utils.WriteText(0, CurY, " Vertical Exchanger")
                CurY = CurY + 15
            End If
            If .Units = eUnits.English Then
                Utils.WriteText(0, CurY, " All Measurements Are In Inches")
            Else
                Utils.WriteText(0, CurY, " All Measurements Are In mm")
            End If

            ' From here on the columns are those of DrawTitles and NozzleDetails.
            .xAdd = 150

            ' The table has a header row, one row per nozzle and six design rows above the
            ' weights row (125 to 150), which sits on the 125-high title box.
            NoOfNozzles = CShort(colStatHeadNozzles.Count + colShellNozzles.Count + colRearHeadNozzles.Count)
            ' For example, 4 nozzles give Delta 425, rules at 175 through 425 from the loop below,
            ' and a header baseline at 421.
            Delta = 150 + (NoOfNozzles + 7) * 25

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleBox)
            ' The outer box is a closed five-point loop that includes the bottom and right edges.
            ' The rules at 62 and 125 and the 620 and 840 dividers of the lower band are drawn as
            ' separate lines.
            X(0) = 400 : Y(0) = 0
            X(1) = 1000 : Y(1) = 0
            X(2) = 1000 : Y(2) = 150
            X(3) = 400 : Y(3) = 150
            X(4) = 400 : Y(4) = 0
            Call Utils.DrawPolyLine(5, X, Y)
            Call Utils.DrawLine(400, 62, 1000, 62)
            Call Utils.DrawLine(400, 125, 1000, 125)
            Call Utils.DrawLine(620, 0, 620, 62)
            Call Utils.DrawLine(840, 0, 840, 62)
            For i = 1 To NoOfNozzles + 7
                Call Utils.DrawLine(700, 150 + 25 * i, 1000, 150 + 25 * i)
            Next i
            ' The 700 edge stops at 150 and leaves the weights row open on that side, with its
            ' label at x 460. The 840 and 920 dividers reach down to 125 through the weights row,
            ' and the 1000 edge starts at 150 because the box already covers 0 to 150.
            Call Utils.DrawLine(700, 150, 700, Delta)
            Call Utils.DrawLine(840, 125, 840, Delta)
            Call Utils.DrawLine(920, 125, 920, Delta)
            Call Utils.DrawLine(1000, 150, 1000, Delta)
            ' The 740 divider parts the weights unit from its values, and the designation from
            ' the function in the header and nozzle rows.
            Call Utils.DrawLine(740, 125, 740, 150)
            ' Delta - (N + 1) * 25 is always 300, the rule under the last nozzle row; with 4
            ' nozzles this divider runs from 425 to 300.
            Call Utils.DrawLine(740, Delta, 740, Delta - (NoOfNozzles + 1) * 25)

            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfTitleText)
            Utils.CreateAndSelectFontSize(21, 0, FontTitle)
            ' The band from 62 to 125 holds the Title at 118 and the run title at 90. Each lower
            ' cell has a small caption at 60 over two value lines at 45 and 25.
            Utils.WriteText(410, 118, Title)
            Utils.CreateAndSelectFontSize(9, 0, FontSmall)
            Utils.WriteText(405, 60, "Customer / Item")
            Utils.WriteText(625, 60, "Drawing No. / Revision")
            Utils.WriteText(845, 60, "Type / Size")
            Utils.CreateAndSelectFontSize(17, 0, FontText)
            Utils.WriteText(410, 90, ExchRun.RunTitle)
            Utils.WriteText(410, 45, ExchGeneral.Customer)
            Utils.WriteText(410, 25, ExchGeneral.ItemNumber)
            Utils.WriteText(630, 45, ExchGeneral.DrawingNumber)
            Utils.WriteText(630, 25, "Rev. " & ExchGeneral.Revision)
            Utils.WriteText(855, 45, Exch.FrontType & ShellType & Exch.RearType)
            Utils.WriteText(855, 25, DiameterString(Exch, If(ShellInlet, Shell), Shell, TubeLength))

            ' The text baseline sits 4 below each rule, and a further 3 in DXF output.
            Utils.CreateAndSelectFontSize(15, 0, FontTable)
            CurY = Delta - 4
            If .DXF = True Then CurY = CurY - 3
            Utils.WriteText(862, CurY, "Size")
            Utils.WriteText(922, CurY, "Rating lb")
            CurY = CurY - 25

            ' Nozzles are listed and named as in DrawTitles, each with its own flange rating.
            For Each Noz In colStatHeadNozzles
                Call NozzleDetails(CurY, Noz.NozzleFunction, Noz, Noz.Rating, .Units, ShellType)
                CurY = CurY - 25
            Next Noz
            For Each Noz In colRearHeadNozzles
                Call NozzleDetails(CurY, If(Noz.NozzleFunction = "weir", "Liquid Out", Noz.NozzleFunction), Noz, Noz.Rating, .Units, ShellType)
                CurY = CurY - 25
            Next Noz
            For Each Noz In colShellNozzles
                If ShellType <> "K" Then
                    ' Labels follow the rules of DrawTitles, except that a kettle's non-inlet
                    ' nozzle at angle 180 is Liquid Out here without any Mechanical flag check.
                    NozzleTitle = If(Noz.NozzleFunction = "Inlet", "Shell In", "Shell Out")
                ElseIf Noz.NozzleFunction = "Inlet" Then
                    NozzleTitle = "Feed Inlet"
                Else
                    NozzleTitle = If(Noz.Angle = 180, "Liquid Out", "Vapour Out")
                End If
                Call NozzleDetails(CurY, NozzleTitle, Noz, Noz.Rating, .Units, ShellType)
                CurY = CurY - 25
            Next Noz

            'Design
            Utils.WriteText(710, CurY, "Design")
            Utils.WriteText(860, CurY, "Shell")
            Utils.WriteText(940, CurY, "Tube")
            CurY = CurY - 25
            ' PFormat gives whole numbers in English units and one decimal otherwise.
            ' String.Format rounds instead of truncating, so 10.46 bar prints 10.5.
            Utils.WriteText(710, CurY, "Pressure " & PUnit)
            Utils.WriteText(850, CurY, String.Format(PFormat, ExchProcess.ShellPressure))
            Utils.WriteText(930, CurY, String.Format(PFormat, ExchProcess.TubePressure))
            CurY = CurY - 25
            ' The Test and Corr. All. rows are the two rows this table has beyond the one in
            ' DrawTitles.
            Utils.WriteText(710, CurY, "Test " & PUnit)
            Utils.WriteText(850, CurY, String.Format(PFormat, ExchProcess.ShellTestPressure))
            Utils.WriteText(930, CurY, String.Format(PFormat, ExchProcess.TubeTestPressure))
            CurY = CurY - 25
            ' A negative temperature is treated as unset, as in DrawTitles.
            Utils.WriteText(710, CurY, "Temperature " & TUnit)
            Utils.WriteText(850, CurY, If(ExchProcess.ShellTemperature < 0, "Not Set", Str(CShort(ExchProcess.ShellTemperature))))
            Utils.WriteText(930, CurY, If(ExchProcess.TubeTemperature < 0, "Not Set", Str(CShort(ExchProcess.TubeTemperature))))
            CurY = CurY - 25
            Utils.WriteText(710, CurY, "Corr. All. " & LUnit)
            ' Corrosion allowances are lengths, so they take LConv like the end lengths: 3 mm
            ' prints 0.1 in English units.
            Utils.WriteText(850, CurY, String.Format("{0:F1}", ExchProcess.ShellCorrosionAllowance * LConv))
            Utils.WriteText(930, CurY, String.Format("{0:F1}", ExchProcess.TubeCorrosionAllowance * LConv))
            CurY = CurY - 25
            Utils.WriteText(710, CurY, "Passes")
            Utils.WriteText(850, CurY, Str(If(ShellType = "F", 2, 1)))
            Utils.WriteText(930, CurY, Str(NoOfTubePasses))
            ' After the passes row CurY is 146 (143 in DXF) whatever the nozzle count, so the
            ' weights fall in the 125 to 150 row.
            CurY = CurY - 25

            Utils.WriteText(460, CurY, "Weight   Bundle/Dry/Wet")
            Utils.WriteText(710, CurY, UNITS.chaUnits(UNITS.G_UNITS_MASS, .Units))
            ' Weights print only above 0.0001 and are multiplied by WConv before CInt rounding.
            If BundleWeight > 0.0001 Then Utils.WriteText(740, CurY, Str(CInt(BundleWeight * WConv)))
            If DryWeight > 0.0001 Then Utils.WriteText(850, CurY, Str(CInt(DryWeight * WConv)))
            If WetWeight > 0.0001 Then Utils.WriteText(930, CurY, Str(CInt(WetWeight * WConv)))

            ' Restoring here hands the views back their own scale and origin; it runs only when
            ' the method reaches its end normally.
            .ScaleD = OldScaleD : .xAdd = OldXAdd : .yAdd = OldYAdd
        End With
    End Sub

    ''' <summary>
    ''' Draws a flange as two rectangles, one for the wall below the axis and one above, starting at
    ''' Xbeg. It then advances Xbeg so the next component is drawn after it. The three ChangeOrigin
    ''' calls in each branch sum to zero in both x and y.
    ''' </summary>
    Private Sub LooseFlange(ByRef Xbeg As Single, ByRef LooseFlange As SPFlange, ByRef FF4A As Single, ByRef Gap As Short, ByRef Shell As SPCylinder)
        Dim BY1 As Single
        Dim TX1 As Single
        With Details
            If .DrawingFlags.Mechanical Then
                Dim comp As _ISPComponent
                Dim F2F As Single
                Dim IntVol As Single
                '.Width is the Flange thickness in 3D mode, The for tema mode it is
                '.Width = F2F - LooseFlangeOverHang
                'm_LooseFlangeOverHang is a TASC Global in this mode and set when the shell is centered in V4
                comp = LooseFlange
                F2F = comp.ComponentWeight
                IntVol = comp.InternalVolume
                With LooseFlange
                    ' The origin moves to Xbeg and to the middle of the lower ring wall, at -(ID +
                    ' D) / 4. For example, D 600 and ID 500 give a wall 50 thick centred at -275.
                    Utils.ChangeOrigin(Xbeg, -.InsideDiameter / 2 - (.Diameter - .InsideDiameter) / 4)
                    TX1 = 0
                    Utils.DrawBox(TX1, .Width, (.Diameter - .InsideDiameter) / 2)

                    ' BY1 = (ID + D) / 2 is the step from the lower wall's centre to the upper
                    ' one's: 550 in the example, reaching +275.
                    BY1 = .InsideDiameter + (.Diameter - .InsideDiameter) / 2
                    Utils.ChangeOrigin(0, BY1)
                    TX1 = 0.0! : Utils.DrawBox(TX1, .Width, (.Diameter - .InsideDiameter) / 2)
                    ' This shift cancels the two before it, leaving the origin where it was on
                    ' entry.
                    Utils.ChangeOrigin(-Xbeg, -.InsideDiameter / 2 - (.Diameter - .InsideDiameter) / 4)
                    ' Mechanical flanges advance Xbeg by their Width; the simplified branch below
                    ' advances it by FF4A.
                    Xbeg = Xbeg + .Width
                End With
            Else
                'floating head
                Utils.ChangeOrigin(Xbeg, -Shell.Diameter / 2 + 3 * Gap)
                TX1 = 0 : Utils.DrawBox(TX1, FF4A, 4 * Gap)

                '2nd Floating head
                BY1 = Shell.Diameter - 6 * Gap
                Utils.ChangeOrigin(0, BY1)
                TX1 = 0 : Utils.DrawBox(TX1, FF4A, 4 * Gap)
                'move to exchanger origin instead of LHS shell
                Utils.ChangeOrigin(-Xbeg, -Shell.Diameter / 2 + 3 * Gap)
                Xbeg = Xbeg + FF4A
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws the floating head's dish from Xbeg. In mechanical mode it draws a spherical cap from
    ''' the dish's own sizes, extends rear-head nozzles welded to it, and sets the dish Height and
    ''' XEnd at the apex. Otherwise it builds a temporary dished head sized from the shell and draws
    ''' that.
    ''' </summary>
    Private Sub DrawFloatingDish(ByRef Xbeg As Single, ByRef XEnd As Single _
            , ByRef Exch As SPExchanger, ByRef FloatingDish As SPDishedHead _
            , ByRef FrontType As String, ByRef RearType As String _
            , ByRef Shell As SPCylinder _
            , ByRef colRearHeadNozzles As List(Of SPNozzle) _
            , ByRef Dim2() As Single _
            , ByRef Gap As Short, ByRef XS As Single, ByRef YS As Single _
            , ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iEnvCount As Short _
             )


        Dim BY1 As Single
        Dim XC As Single, YC As Single
        Dim Angle1 As Single, Angle2 As Single
        Dim Noz As SPNozzle
        Dim dishComp As _ISPComponent = FloatingDish
        Dim F2F As Single = dishComp.ComponentWeight
        Dim IntVol As Single = dishComp.InternalVolume

        With Details
            If .DrawingFlags.Mechanical Then
                With FloatingDish
                    ' BY1 is the outer sphere radius, crown radius plus thickness. The cap's
                    ' centre lies sqrt(BY1^2 - (D/2)^2) before Xbeg on the axis, so the sphere
                    ' crosses Xbeg at radius D/2. For example, BY1 500 and D 600 put the centre
                    ' 400 before Xbeg, with a half-angle of atan(300/400), about 36.9 degrees.
                    BY1 = .CrownRadius + .Thickness
                    ' The strict test keeps the square-root argument positive and the angle's
                    ' divisor nonzero. When the sphere is no wider than half the diameter, nothing
                    ' is drawn and XEnd stays at Xbeg.
                    If BY1 - 0.5 * .Diameter > 0.000001 Then
                        XC = Xbeg - System.Math.Sqrt(BY1 ^ 2 - (0.5 * .Diameter) ^ 2) + Details.xAdd
                        YC = 0 + Details.yAdd
                        ' The two arc angles are swapped when the inlet is drawn on the right on
                        ' screen, so DrawEllipse receives them in the opposite order; DXF output
                        ' always uses the left-hand order. BY1 is passed for both radii, giving a
                        ' circular arc.
                        If Details.DrawingFlags.DrawInletOnLeft Or Details.DXF Then
                            Angle1 = System.Math.Atan(0.5 * .Diameter / System.Math.Sqrt(BY1 ^ 2 - (0.5 * .Diameter) ^ 2)) * 180 / Pi
                            Angle2 = -Angle1
                        Else
                            Angle2 = System.Math.Atan(0.5 * .Diameter / System.Math.Sqrt(BY1 ^ 2 - (0.5 * .Diameter) ^ 2)) * 180 / Pi
                            Angle1 = -Angle2
                        End If
                        Utils.DrawEllipse(0, BY1, BY1, Angle2, Angle1, XC, YC)

                        For Each Noz In colRearHeadNozzles
                            ' Only rear-head nozzles whose WeldsTo contains "dished head", in any
                            ' letter case, are extended; InStr returns 0 when the text is absent.
                            If InStr(LCase(Noz.WeldsTo), "dished head") Then
                                AxialNozzleExtension(Noz, BY1, BY1, 1, XC, XS, YS)
                            End If
                        Next
                        ' XC + BY1 is the dish apex. For example, with Details.xAdd 0, XC 400
                        ' before Xbeg and BY1 500 give a Height of 100 and an XEnd 100 past Xbeg.
                        .Height = XC + BY1 - Xbeg
                        XEnd = (XC + BY1)
                    Else
                        'dish head not drawn
                        XEnd = Xbeg
                    End If
                End With
            Else
                Dim shd As New SPDishedHead
                Dim comp As _ISPComponent = shd
                With shd
                    ' The simplified dish is 10 * Gap narrower than the shell, with zero thickness
                    ' and length. XStart is a local copy, so Xbeg itself is not handed to Draw.
                    .Diameter = Shell.Diameter - 10 * Gap
                    .Thickness = 0
                    .Length = 0
                    comp.Identification = "Floating dished head"
                    .ProcessSide = STDrawings.eSPProcessSide.pNone
                    Dim XStart As Single = Xbeg
                    comp.Draw(XStart, 0)
                    ' Only the first rear-head nozzle is extended, passing a quarter and a half of
                    ' the dish diameter and starting from Xbeg.
                    If IsAxialNozzle(colRearHeadNozzles) Then
                        Dim Nozzle As SPNozzle
                        With colRearHeadNozzles
                            Nozzle = .Item(0)
                            AxialNozzleExtension(Nozzle, shd.Diameter / 4, shd.Diameter / 2, 1, Xbeg, XS, YS)
                            ' Writing the nozzle back keeps the list entry in step if SPNozzle is
                            ' a structure, because Item returns a copy of a structure.
                            .Item(0) = Nozzle
                        End With
                    End If

                End With
            End If
        End With
    End Sub


#End Region 'DrawTitles
#End Region 'Title

#End Region 'Methods
End Module
