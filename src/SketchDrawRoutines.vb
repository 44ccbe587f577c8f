Imports ATVTubeLayoutDataEditor
Imports ATVDrawUtils

Module SketchDrawRoutines
    Function DrawSketch(ByRef m_DataSource As SPDataset, ByRef sMetaFileName As String, ByRef iDXF As Boolean, ByRef gLeft As Single, ByRef gTop As Single, ByRef gXSize As Single, ByRef gYSize As Single, ByRef iAssembly As Boolean, ByRef iComponent As Short, ByRef iType As Short, ByRef iFacing As Short, ByRef Flags As SPDrawingFlags, ByRef Pens As SPPenDetails, ByRef DrawInst As EDRDraw, ByRef DumRr As Dictionary(Of String, SPEnvelope), ByRef iDXFLayers() As Short, ByRef colFillDetails As List(Of SPFillDetails)) As Integer
        Dim LoopCount As Integer
        Dim iTempMetaFile As Integer
        Dim i As Short
        Dim j As Single
        Dim FrontLoc(60), FrontDimn(60) As Single
        Dim Dimn As Single, Dimns As Single, DimnsTo As Single, ShellDimns As Single
        Dim LoopPosition As Single
        Dim MaxRadius As Single, sNozzleL As Single
        Dim iFirst As Short, Cylinder As Short
        Dim iStdHead As Short, iStdShell As Short, iShellNo As Short
        Dim newFlange As SPFlange
        Dim nNozzle As SPNozzle
        Dim sSaveSShell As String, sSaveFSShell As String, sSaveRearType As String
        Dim bSaveFloatingHeadType As Boolean
        With DrawSubroutines.Details
            Dim FrontHead As String, RearHead As String
            Dim eldRColour As Integer
            Dim eldSColour As Integer
            Dim sSColour As String, sRColour As String

            'Start of code to program changes required to produce sketch drawing with D and M shell type
            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                ' For D and M shells the front and rear head types are replaced by B and D for the
                ' whole drawing, and the originals are kept in FrontHead and RearHead. They are
                ' put back near the end, but only while ShellType is still D or M. Any step that
                ' changes ShellType must therefore restore it before that point.
                FrontHead = m_DataSource.Exchanger.FrontType
                m_DataSource.Exchanger.FrontType = "B"
                RearHead = m_DataSource.Exchanger.RearType
                m_DataSource.Exchanger.RearType = "D"
            End If
            'End of code to program changes required to produce sketch drawing with D and M shell type

            iStdHead = 1
            iStdShell = 1
            'Passing along the drawing flags info
            .DrawingFlags = Flags

            'Passing along the pen sizes information
            .Pens = Pens
            .Drawing = DrawInst

            .Exchanger = m_DataSource.Exchanger

            'Passing along the envelope dictionary and the dxf layer info
            .colEnv = DumRr
            .colFillDetails = colFillDetails

            'DXF or not
            .DXF = iDXF
            .WeightsFile = -1
            .DrawingFlags.DrawInletOnLeft = True
            .DrawingFlags.NozzleDesignations = False

            Dim iOrig As Boolean
            ' The caller's DrawFilled flag decides whether parts are filled at all. It is copied
            ' here, before the hot-side test, because that test can clear the copy.
            iOrig = .DrawingFlags.DrawFilled

            .Pens.BoldPen = .Pens.NewPen

            'Need to define the brush colour also
            'Set it to gray both sides to start with
            .Drawing.FillColour = "grey"

            Dimn = 822
            iFirst = 0
            Cylinder = 0

            .Scale10 = 45
            .DrawingFlags.Mechanical = False
            .DiagnosticFile = -1

            'Setting the DXF layers
            Dim idx As STDrawings.eDXFLayer
            ' iDXFLayers must hold an entry for every layer from dxfDimensions to dxfVTypeRear,
            ' indexed by the enum value.
            For idx = STDrawings.eDXFLayer.dxfDimensions To STDrawings.eDXFLayer.dxfVTypeRear
                .DXFLayer(idx) = iDXFLayers(idx)
            Next

            'Flanges used for drawing the sketch
            Dim sNozzleLocAlign(11) As String
            Dim bHubAtStatHead(11) As Boolean
            ' Positions 1 to 11 pair with the same positions in bHubAtStatHead below.
            sNozzleLocAlign(1) = "INLET_AT_COVER"
            sNozzleLocAlign(2) = "INLET_AT_TUBESHEET"

            sNozzleLocAlign(3) = "SHELL_AT_INLET_TUBESHEET"
            sNozzleLocAlign(4) = "SHELL_AT_SHELL_COVER"
            sNozzleLocAlign(5) = "SHELL_COVER_AT_SHELL"
            sNozzleLocAlign(6) = "SHELL_AT_OUTLET"

            sNozzleLocAlign(7) = "OUTLET_AT_COVER"
            sNozzleLocAlign(8) = "OUTLET_AT_SHELL"
            sNozzleLocAlign(9) = "OUTLET_AT_TUBESHEET"

            sNozzleLocAlign(10) = "FLOATING_HEAD_FLANGE"
            sNozzleLocAlign(11) = "SPLIT_BACKING_RING"


            bHubAtStatHead(1) = False
            bHubAtStatHead(2) = True
            bHubAtStatHead(3) = False
            bHubAtStatHead(4) = True
            bHubAtStatHead(5) = False
            bHubAtStatHead(6) = True
            bHubAtStatHead(7) = True
            bHubAtStatHead(8) = True
            bHubAtStatHead(9) = True

            bHubAtStatHead(10) = False
            bHubAtStatHead(11) = False
            With m_DataSource
                .ExchBaffles.Number = -1
                ' Each flange is added under its name from sNozzleLocAlign, with
                ' HubAtStationaryHead taken from the same position in bHubAtStatHead. The two
                ' arrays must stay aligned index for index. Index 0 of both is never used.
                For i = 1 To 11
                    Dim oFlange As New SPFlange
                    oFlange.HubAtStationaryHead = bHubAtStatHead(i)
                    .colFlanges.Add(sNozzleLocAlign(i), oFlange)
                Next i
            End With


            'Create new metafile or use the one on the data stream
            If sMetaFileName = vbNullString Then
                ' In Visual Basic an empty string compares equal to vbNullString. So both Nothing
                ' and "" take this default CreateFile path, and both later make the function
                ' return the CreateFile result.
                LoopCount = .Drawing.CreateFile()
            Else
                LoopCount = .Drawing.CreateFile(sMetaFileName)
            End If

            'Create the pens
            If .DXF = False Then .Pens.BoldPen = .Drawing.PenCreate(0, 10, RGB(0, 0, 0))

            ' Outside DXF mode the bold pen is created here. In DXF mode BoldPen stays equal to
            ' NewPen from the assignment above.
            If .DXF = False Then .Pens.ThickWhitePen = .Drawing.PenCreate(0, 10, RGB(255, 255, 255))

            If .DXF = False Then .Drawing.ObjectSelect(.Pens.BoldPen)

            ' In assembly mode every part first gets fixed sketch sizes and colours, and then
            ' iComponent picks what is drawn. Otherwise a single flange or inlet head is drawn in
            ' the smaller component view.
            If iAssembly Then 'Assembly drawing
                With m_DataSource
                    'Start of code for front head, shell and rear head details
                    Select Case .ExchProcess.HotSide
                        Case STDrawings.eSPProcessSide.pNone
                            sSColour = ""
                            sRColour = ""
                            eldSColour = 0
                            eldRColour = 0
                            ' With no hot side nothing is filled, and both colour values stay 0.
                            iOrig = False
                        ' The shell-side and tube-side cases swap the same two colour values
                        ' between the shell-side and rear groups, so the two fluids always appear
                        ' in opposite colours. Any other HotSide value leaves both colours at 0
                        ' and the strings as Nothing, while filling still follows DrawFilled.
                        Case STDrawings.eSPProcessSide.pShellside
                            sSColour = "blue"
                            sRColour = "red"
                            eldSColour = 16777152
                            eldRColour = 12632319
                        Case STDrawings.eSPProcessSide.pTubeSide
                            sSColour = "red"
                            sRColour = "blue"
                            eldSColour = 12632319
                            eldRColour = 16777152
                    End Select
                    'End of code for front head, shell and rear head details

                    If (.Exchanger.RearType = "L" Or .Exchanger.RearType = "M" Or .Exchanger.RearType = "N" Or .Exchanger.RearType = "V") Then

                        ' Rear types L, M, N and V are drawn as fixed heads. Every other rear
                        ' type, including an empty one, is treated as floating. Later settings
                        ' depend on this; for example, the rear head cylinder's fill flag is only
                        ' set for fixed heads.
                        .Exchanger.FloatingHead = False
                    Else
                        .Exchanger.FloatingHead = True

                    End If

                    'Inlet head
                    .InletChannelDishedHead.Thickness = 0
                    .InletChannelDishedHead.Diameter = 1000

                    .InletChannelDishedHead.Length = 50

                    .InletChannelDishedHead.CrownRadius = 900

                    .InletChannelDishedHead.KnuckleRadius = 170

                    .InletChannelDishedHead.DishedHeadType = 0
                    'Changing the fill colour of the dished head
                    With CType(.InletChannelDishedHead, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldSColour
                    End With

                    'Outlet head
                    .OutletChannelDishedHead.Thickness = 0
                    .OutletChannelDishedHead.Diameter = 1000
                    .OutletChannelDishedHead.Length = 50
                    .OutletChannelDishedHead.CrownRadius = 900
                    .OutletChannelDishedHead.KnuckleRadius = 170
                    .OutletChannelDishedHead.DishedHeadType = 0
                    'Changing the fill colour of the dished head
                    With CType(.OutletChannelDishedHead, _ISPDrawSpecial)
                        .Filled = iOrig
                        ' The outlet head takes the rear colour for a U rear head, and for a K
                        ' shell with a T rear head. In every other case it shares the shell side
                        ' colour with the inlet head.
                        If m_DataSource.Exchanger.RearType = "U" Then
                            .FillColour = eldRColour
                        ElseIf m_DataSource.Exchanger.ShellType = "K" And m_DataSource.Exchanger.RearType = "T" Then
                            .FillColour = eldRColour
                        Else
                            .FillColour = eldSColour
                        End If
                    End With


                    'Floating head curvature
                    .FloatingDish.Thickness = 30
                    .FloatingDish.Diameter = 950
                    .FloatingDish.Length = 0
                    .FloatingDish.CrownRadius = 570
                    .FloatingDish.KnuckleRadius = 75
                    .FloatingDish.DishedHeadType = 1
                    .FloatingDish.Height = 235

                    .colFlanges("FLOATING_HEAD_FLANGE").InsideDiameter = 950
                    .colFlanges("FLOATING_HEAD_FLANGE").Diameter = 1150
                    .colFlanges("FLOATING_HEAD_FLANGE").Width = 100
                    .colFlanges("FLOATING_HEAD_FLANGE").HubWidth = 40
                    .colFlanges("FLOATING_HEAD_FLANGE").Thickness1 = 0
                    .colFlanges("FLOATING_HEAD_FLANGE").Thickness2 = 80

                    'Changing the fill colour of the floating head flange to the rear head colour
                    With CType(.colFlanges("FLOATING_HEAD_FLANGE"), _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With


                    .colFlanges("SPLIT_BACKING_RING").InsideDiameter = 950
                    .colFlanges("SPLIT_BACKING_RING").Diameter = 1150
                    .colFlanges("SPLIT_BACKING_RING").Width = 100
                    .colFlanges("SPLIT_BACKING_RING").HubWidth = 40
                    .colFlanges("SPLIT_BACKING_RING").Thickness1 = 0
                    .colFlanges("SPLIT_BACKING_RING").Thickness2 = 80

                    'Changing the fill colour of the split backing ring to the rear head colour
                    With CType(.colFlanges("SPLIT_BACKING_RING"), _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With


                    'Flanges at shell covers and so on
                    For i = 1 To 9
                        .colFlanges(sNozzleLocAlign(i)).InsideDiameter = 1000
                        .colFlanges(sNozzleLocAlign(i)).Diameter = 1250
                        .colFlanges(sNozzleLocAlign(i)).Width = 100
                        ' For D and M shells the hub width is not assigned, so those flanges keep
                        ' the hub width they already have.
                        If .Exchanger.ShellType <> "D" And .Exchanger.ShellType <> "M" Then .colFlanges(sNozzleLocAlign(i)).HubWidth = 40
                        .colFlanges(sNozzleLocAlign(i)).Thickness1 = 0
                        .colFlanges(sNozzleLocAlign(i)).Thickness2 = 13
                        'Changing the colour
                        With CType(.colFlanges(sNozzleLocAlign(i)), _ISPDrawSpecial)
                            .Filled = iOrig
                            'Flanges at tubesheet and cover are painted with other fluid side color
                            If i = 3 Or i = 4 Or i = 6 Then
                                .FillColour = eldRColour
                            Else
                                .FillColour = eldSColour
                            End If
                        End With
                    Next

                    'Code to take care of the drawing of D shell type exchanger.
                    If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then

                        ' D and M shells get outlet flanges narrowed to 550.
                        .colFlanges("OUTLET_AT_TUBESHEET").Diameter = 550
                        .colFlanges("SHELL_AT_OUTLET").Diameter = 550
                        DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft = True
                        ' ExchangerDimensions(3) is passed to DrawShell only in the full assembly
                        ' component.
                        .ExchangerDimensions(3) = 1500
                    End If
                    'End of code to take care of D shell type exchanger

                    .StationaryHeadCylinder.Diameter = 1000
                    ' For D and M shells the stationary head length is not set here, so it keeps
                    ' its earlier value.
                    If .Exchanger.ShellType <> "D" And .Exchanger.ShellType <> "M" Then .StationaryHeadCylinder.Length = 500
                    .StationaryHeadCylinder.Thickness = 0

                    'Changing the fill colour of the stationary head cylinder to the shell side colour
                    With CType(.StationaryHeadCylinder, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldSColour
                    End With

                    .ShellCylinder.Diameter = 1000
                    .ShellCylinder.Length = 4000
                    .ShellCylinder.Thickness = 0
                    ' The D and M diameters are applied after the common defaults so that they
                    ' override them. The rear head cylinder below follows the same order.
                    If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then .ShellCylinder.Diameter = 400

                    'Changing the fill colour of the shell cylinder to the rear head colour
                    With CType(.ShellCylinder, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With


                    .ShellInletCylinder.Diameter = 1000
                    .ShellInletCylinder.Length = 75
                    .ShellInletCylinder.Thickness = 0

                    'Changing the fill colour of the shell inlet cylinder to the rear head colour
                    With CType(.ShellInletCylinder, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With

                    .ShellOutletCylinder.Diameter = 1000
                    .ShellOutletCylinder.Length = 75
                    .ShellOutletCylinder.Thickness = 0

                    'Changing the fill colour of the shell outlet cylinder to the rear head colour
                    With CType(.ShellOutletCylinder, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With


                    .ShellInletCone.Length = 430
                    .ShellInletCone.Thickness = 0
                    .ShellInletCone.Concentric = False
                    .ShellInletCone.Diameter = 1000
                    .ShellInletCone.LargeDiameter = 1250
                    .ShellInletCone.SmallDiameterAtRearHeadEnd = False

                    'Changing the fill colour of the shell cone to the rear head colour
                    With CType(.ShellInletCone, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With

                    .ShellOutletCone.Length = 430
                    .ShellOutletCone.Thickness = 0
                    .ShellOutletCone.Concentric = False
                    .ShellOutletCone.Diameter = 1000
                    .ShellOutletCone.LargeDiameter = 1250

                    'Changing the fill colour of the shell cone to the rear head colour
                    With CType(.ShellOutletCone, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With

                    .RearHeadCylinder.Diameter = 1000
                    .RearHeadCylinder.Length = 500
                    .RearHeadCylinder.Thickness = 0
                    If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then .RearHeadCylinder.Diameter = 350

                    'Changing the fill colour of the rear head cylinder to the shell side colour
                    With CType(.RearHeadCylinder, _ISPDrawSpecial)
                        ' For a floating head Filled is not assigned here. The rear head cylinder
                        ' keeps whatever Filled value it already had, while still getting the
                        ' shell side colour.
                        If Not m_DataSource.Exchanger.FloatingHead Then .Filled = iOrig
                        .FillColour = eldSColour
                    End With


                    .InletCoverPlate.Diameter = 1250
                    .InletCoverPlate.Width = 100

                    'Changing the fill colour of the inlet cover plate to the shell side colour
                    With CType(.InletCoverPlate, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldSColour
                    End With

                    .OutletCoverPlate.Diameter = 1250
                    .OutletCoverPlate.Width = 100

                    'Changing the fill colour of the outlet cover plate to the shell side colour
                    With CType(.OutletCoverPlate, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldSColour
                    End With

                    .InletTubeSheet.Diameter = 1250
                    .InletTubeSheet.Width = 100

                    'Changing the fill colour of the inlet tubesheet to the rear head colour
                    With CType(.InletTubeSheet, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With

                    .OutletTubesheet.Diameter = 1250
                    .OutletTubesheet.Width = 100

                    'Changing the fill colour of the outlet tubesheet to the rear head colour
                    With CType(.OutletTubesheet, _ISPDrawSpecial)
                        .Filled = iOrig
                        .FillColour = eldRColour
                    End With

                    'Set the nozzle details
                    For Each nNozzle In .colStatHeadNozzles
                        ' All nozzle groups share the same sketch sizes and differ only in fill
                        ' colour. Stationary and rear head nozzles use the shell side colour;
                        ' shell nozzles use the rear colour.
                        nNozzle.Diameter = 250
                        nNozzle.Standout = 325
                        nNozzle.FlangeDiameter = 400
                        nNozzle.FlangeHeightT = 30
                        nNozzle.FlangeHeightL = 75
                        nNozzle.HubDiameter = 300

                        'Changing the fill colour of the stationary head nozzles
                        With CType(nNozzle, _ISPDrawSpecial)
                            .Filled = iOrig
                            .FillColour = eldSColour
                        End With

                        'Changing the fill colour of the nozzle flange of the stationary head nozzles
                        With CType(nNozzle.NozzleFlange, _ISPDrawSpecial)
                            .Filled = iOrig
                            .FillColour = eldSColour
                        End With

                    Next

                    'Setting the cone based on the type of cone from which the shell nozzle is welded
                    For Each nNozzle In .colShellNozzles
                        nNozzle.Diameter = 250
                        nNozzle.Standout = 325
                        nNozzle.FlangeDiameter = 400
                        nNozzle.FlangeHeightT = 30
                        nNozzle.FlangeHeightL = 75
                        nNozzle.HubDiameter = 300

                        'Changing the fill colour of the shell nozzles
                        With CType(nNozzle, _ISPDrawSpecial)
                            .Filled = iOrig
                            .FillColour = eldRColour
                        End With

                        'Changing the fill colour of the nozzle flange of the shell nozzles
                        With CType(nNozzle.NozzleFlange, _ISPDrawSpecial)
                            .Filled = iOrig
                            .FillColour = eldRColour
                        End With

                        ' A cone-welded shell nozzle is tied to the outlet cone when its WeldsTo
                        ' text contains "Shell Outlet" anywhere. Otherwise, including when WeldsTo
                        ' is empty, it is tied to the inlet cone.
                        If nNozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                            If InStr(nNozzle.WeldsTo, "Shell Outlet") <> 0 Then
                                nNozzle.Cone = .ShellOutletCone
                            Else
                                nNozzle.Cone = .ShellInletCone
                            End If
                        End If

                    Next

                    For Each nNozzle In .colRearHeadNozzles
                        nNozzle.Diameter = 250
                        nNozzle.Standout = 325
                        nNozzle.FlangeDiameter = 400
                        nNozzle.FlangeHeightT = 30
                        nNozzle.FlangeHeightL = 75
                        nNozzle.HubDiameter = 300

                        'Changing the fill colour of the rear head nozzles
                        With CType(nNozzle, _ISPDrawSpecial)
                            .Filled = iOrig
                            .FillColour = eldSColour
                        End With

                        'Changing the fill colour of the nozzle flange of the rear head nozzles
                        With CType(nNozzle.NozzleFlange, _ISPDrawSpecial)
                            .Filled = iOrig
                            .FillColour = eldSColour
                        End With

                    Next

                    'Filling color of the parts in the V type
                    .VTypeInlet.SmallCylinder.Diameter = 750
                    .VTypeInlet.SmallCylinder.Length = 75
                    .VTypeInlet.SmallCylinder.Thickness = 0
                    With CType(.VTypeInlet.SmallCylinder, _ISPDrawSpecial)
                        .Filled = iOrig

                        'Both V type cylinders are filled with the shell fluid color
                        .FillColour = eldSColour
                    End With
                    .VTypeInlet.LargeCylinder.Diameter = 1000
                    .VTypeInlet.LargeCylinder.Length = 75
                    .VTypeInlet.LargeCylinder.Thickness = 0

                    'Filling color of the parts in the V type

                    With CType(.VTypeOutlet.LargeCylinder, _ISPDrawSpecial)
                        .Filled = iOrig

                        'Both V type cylinders are filled with the shell fluid color
                        .FillColour = eldSColour
                    End With

                    .VTypeInlet.ChannelCone.Length = 215
                    .VTypeInlet.ChannelCone.Thickness = 0
                    .VTypeInlet.ChannelCone.Diameter = 750
                    .VTypeInlet.ChannelCone.LargeDiameter = 1000
                    .VTypeInlet.ChannelCone.SmallDiameterAtRearHeadEnd = False

                    With CType(.VTypeInlet.ChannelCone, _ISPDrawSpecial)
                        .Filled = iOrig

                        'Both V type cones are filled with the shell fluid color
                        .FillColour = eldSColour
                    End With

                    .VTypeInlet.NozzleFlange.Diameter = 900
                    .VTypeInlet.NozzleFlange.Thickness1 = 0
                    .VTypeInlet.NozzleFlange.Thickness2 = 13
                    .VTypeInlet.NozzleFlange.HubWidth = 40
                    .VTypeInlet.NozzleFlange.Width = 100
                    .VTypeInlet.NozzleFlange.InsideDiameter = 750
                    'Start of code to program V Type outlet dimensions
                    .VTypeOutlet.SmallCylinder.Diameter = 750
                    .VTypeOutlet.SmallCylinder.Length = 75
                    .VTypeOutlet.SmallCylinder.Thickness = 0
                    'Filling color of the parts in the V type
                    With CType(.VTypeOutlet.SmallCylinder, _ISPDrawSpecial)
                        .Filled = iOrig

                        'Both V type cylinders are filled with the shell fluid color
                        .FillColour = eldSColour
                    End With
                    .VTypeOutlet.LargeCylinder.Diameter = 1000
                    .VTypeOutlet.LargeCylinder.Length = 75
                    .VTypeOutlet.LargeCylinder.Thickness = 0

                    'Filling color of the parts in the V type
                    With CType(.VTypeOutlet.LargeCylinder, _ISPDrawSpecial)
                        .Filled = iOrig

                        'Both V type cylinders are filled with the shell fluid color
                        .FillColour = eldSColour
                    End With


                    .VTypeOutlet.ChannelCone.Length = 215
                    .VTypeOutlet.ChannelCone.Thickness = 0
                    .VTypeOutlet.ChannelCone.Diameter = 750
                    .VTypeOutlet.ChannelCone.LargeDiameter = 1000

                    With CType(.VTypeOutlet.ChannelCone, _ISPDrawSpecial)
                        .Filled = iOrig

                        'Both V type cones are filled with the shell fluid color
                        .FillColour = eldSColour
                    End With

                    .VTypeOutlet.NozzleFlange.Diameter = 900
                    .VTypeOutlet.NozzleFlange.Thickness1 = 0
                    .VTypeOutlet.NozzleFlange.Thickness2 = 13
                    .VTypeOutlet.NozzleFlange.HubWidth = 40
                    .VTypeOutlet.NozzleFlange.Width = 100
                    .VTypeOutlet.NozzleFlange.InsideDiameter = 750
                    .ExchBaffles.SupportPlate = False
                End With
                .xAdd = 0
                .yAdd = 0
                j = 0
                ' iComponent 0 draws the whole assembly in one pass. 1 draws the front head, shell
                ' and rear head as separate steps at fixed x positions. Any other value draws
                ' nothing here, but the file is still created and finished.
                Select Case iComponent
                    Case 0 'Front head
                        With m_DataSource
                            .Exchanger.Horizontal = False
                            If .Exchanger.ShellType <> "D" And .Exchanger.ShellType <> "M" Then

                                If .Exchanger.FrontType = "B" Then
                                    ' The first stationary head nozzle is written without a count
                                    ' check, so the collection must hold it. The second is set
                                    ' only when Count is above 1.
                                    .colStatHeadNozzles(0).Location = 550
                                    If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 550

                                    'Code to check for the previous head option and to change the flat head thickness
                                    If .InletChannelDishedHead.FlatHead Then .InletChannelDishedHead.FlatHeadWidth = .InletCoverPlate.Width
                                Else
                                    'Front head will be mechanical
                                    If DrawSubroutines.Details.DrawingFlags.Mechanical Then
                                        .colStatHeadNozzles(0).Location = 245
                                        If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 245
                                    Else
                                        .colStatHeadNozzles(0).Location = 490
                                        If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 490
                                    End If

                                End If

                                ' A V front head is sketched mechanically, with a larger flange on
                                ' the first stationary head nozzle. This runs after the location
                                ' block, so the Mechanical flag set here does not affect the
                                ' locations just assigned.
                                If .Exchanger.FrontType = "V" Then
                                    DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                    .colStatHeadNozzles(0).WeldsTo = "dished head"
                                    .colStatHeadNozzles(0).FlangeDiameter = 900
                                    .colStatHeadNozzles(0).FlangeHeightT = 40
                                    .colStatHeadNozzles(0).FlangeHeightL = 100
                                    .colStatHeadNozzles(0).HubDiameter = 750
                                End If
                            End If
                        End With

                        If .Exchanger.ShellType = "K" Then
                            .Drawing.Define_Mapping(-420, -1200, 7440, 1420)
                            gLeft = -420
                            gTop = 1420
                            ' The size is the span of the mapping box: 7440 - (-420) = 7860 across
                            ' and 1420 - (-1200) = 2620 high. gLeft and gTop are the left and top
                            ' edges, so gTop holds the largest y.
                            gXSize = (7440 - (-420))
                            gYSize = (1420 - (-1200))
                        Else
                            'Defining the mapping box
                            .Drawing.Define_Mapping(-420, -1160, 6540, 1160)
                            ' The same rule as the K case gives 6540 - (-420) = 6960 across and
                            ' 1160 - (-1160) = 2320 high.
                            gLeft = -420
                            gTop = 1160
                            gXSize = (6540 - (-420))
                            gYSize = (1160 - (-1160))
                        End If

                        'Defining the filter for the TubeSheet
                        .Drawing.DefineFilter("MyFilter", 20, 20, 0, -50000, 20000)
                        .Drawing.ApplyFilter("MyFilter")
                        With m_DataSource

                            'Adding code for front TS
                            If .Exchanger.FrontType = "N" Then
                                ' An N front head, and a U rear head unless the front is C, get an
                                ' inlet tubesheet the size of the shell instead of the wider
                                ' default.
                                .InletTubeSheet.Diameter = 1000
                            End If
                            'Checking for Rear side tube sheet
                            If .Exchanger.RearType = "U" And .Exchanger.FrontType <> "C" Then
                                .InletTubeSheet.Diameter = 1000
                            End If

                            'Solving the problem where the front head flanges are drawn beyond the shell and they are not supposed to be
                            If DrawSubroutines.Details.DrawingFlags.Mechanical Then
                                ' The stationary head nozzle standouts are lengthened by half the
                                ' stationary head cylinder diameter only for the DrawFront call,
                                ' and shortened by the same amount straight after. With the
                                ' assembly diameter of 1000, a standout of 325 is drawn as 825 and
                                ' then returns to 325. Both adjustments read Mechanical and the
                                ' diameter afresh, so a change to either in between would leave
                                ' the standouts altered.
                                For i = 0 To .colStatHeadNozzles.Count - 1
                                    .colStatHeadNozzles(i).Standout += .StationaryHeadCylinder.Diameter / 2
                                Next i
                            End If
                            ' The same j, FrontLoc, FrontDimn, iFirst and Cylinder variables are
                            ' passed on to DrawShell and DrawRear below.
                            DrawSubroutines.DrawFront(j, m_DataSource, 0, FrontLoc, FrontDimn, iFirst, MaxRadius, Cylinder, DumRr, iStdHead, DimnsTo, False)
                            If DrawSubroutines.Details.DrawingFlags.Mechanical Then
                                For i = 0 To .colStatHeadNozzles.Count - 1
                                    .colStatHeadNozzles(i).Standout -= .StationaryHeadCylinder.Diameter / 2
                                Next i
                            End If
                            ' Mechanical stays set after the front head only when the rear is V.
                            ' Otherwise the shell is drawn with it cleared.
                            If .Exchanger.RearType <> "V" Then
                                DrawSubroutines.Details.DrawingFlags.Mechanical = False
                            End If

                            'Setting the locations of the shell nozzles
                            SketchShellNozzles(.Exchanger, .Exchanger.ShellType, If(.Exchanger.FloatingHead, "Y", "N"), .colShellNozzles)
                            If .Exchanger.ShellType = "F" Then Dimns = 4200
                            If .Exchanger.ShellType = "K" Then
                                .ShellCylinder.Diameter = 1250
                                If .Exchanger.FloatingHead Then
                                    .RearHeadCylinder.Diameter = 1250
                                    .OutletChannelDishedHead.Diameter = 1250
                                    .OutletChannelDishedHead.CrownRadius = 1000
                                    .OutletChannelDishedHead.KnuckleRadius = 105
                                End If
                            End If
                            'If the rear head type is N, remove the hub
                            If .Exchanger.RearType = "N" Then
                                ' An N rear reduces the outlet tubesheet to the shell diameter.
                                .OutletTubesheet.Diameter = 1000
                            End If

                            'For U type rear head, the shell length has to be changed to keep the head surfaces in contact with
                            ' the tubesheet. The shell length will have to be changed to 3520
                            If .Exchanger.RearType = "U" Then Dimns = 3520

                            'Start of code to draw S or T type shell to shell cover flanges as wider flanges
                            If .Exchanger.RearType = "S" Or .Exchanger.RearType = "T" Then
                                ' S and T rears get a wider shell cover flange to match their
                                ' larger rear head.
                                .colFlanges("SHELL_AT_SHELL_COVER").InsideDiameter = 1250
                                .colFlanges("SHELL_AT_SHELL_COVER").Diameter = 1400
                                'End of code to draw S or T type shell to shell cover flanges as wider flanges
                            End If

                            'Code to change the shell length for D or M type exchanger
                            If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then Dimns = 3500

                            If DrawSubroutines.Details.DrawingFlags.Mechanical Then
                                For i = 0 To .colShellNozzles.Count - 1
                                    .colShellNozzles(i).Standout += .ShellCylinder.Diameter / 2
                                Next i
                            End If
                            ' Dimns is the tube length handed to DrawShell. The last assignment
                            ' above that ran decides it: an F shell gives 4200, a U rear gives
                            ' 3520, and D or M shells give 3500, each overriding the earlier ones.
                            ' Other combinations leave it at 0.
                            .ExchTubes.TubeLength = Dimns
                            DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, .ExchangerDimensions(3), iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, MaxRadius, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)
                            'Code to take care of the rear head type = V and nozzles not being drawn for it
                            If .Exchanger.RearType = "V" Then
                                DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                .colRearHeadNozzles(0).WeldsTo = "dished head"
                            Else
                                DrawSubroutines.Details.DrawingFlags.Mechanical = False


                            End If

                            'If condition added to avoid the nozzle being redrawn when the component is moved in the same location
                            If .colRearHeadNozzles.Count > 0 Then
                                ' This is set before the rear-type branches so that any branch
                                ' below can override it.
                                .colRearHeadNozzles(0).Location = 490
                            End If
                            If .Exchanger.RearType = "S" Then
                                ' The S rear gets a larger outlet head and rear head cylinder.
                                ' These settings come after DrawShell, so only DrawRear sees them.
                                .OutletChannelDishedHead.Diameter = 1250
                                .OutletChannelDishedHead.Length = 50
                                .OutletChannelDishedHead.CrownRadius = 1125
                                .OutletChannelDishedHead.KnuckleRadius = 212
                                .RearHeadCylinder.Diameter = 1250
                                .RearHeadCylinder.Length = 620
                                .OutletTubesheet.Diameter = 950
                                .OutletTubesheet.Width = 75
                                If .Exchanger.FrontType = "C" Then
                                    Dimns = 5500
                                ElseIf .Exchanger.FrontType = "N" Then
                                    Dimns = 5350
                                Else
                                    Dimns = 5600
                                End If
                                .colFlanges("SHELL_COVER_AT_SHELL").InsideDiameter = 1250
                                .colFlanges("SHELL_COVER_AT_SHELL").Diameter = 1400
                                DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                If .colRearHeadNozzles.Count > 0 Then
                                    .colRearHeadNozzles(0).Standout = 100
                                    .RearHeadCylinder.Length = 550
                                    If Not .OutletChannelDishedHead.FlatHead Then .colRearHeadNozzles(0).WeldsTo = "dished head"
                                End If
                                'Flat head thickness was not displaying
                                If .OutletChannelDishedHead.FlatHead Then .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                            ElseIf .Exchanger.RearType = "T" Then

                                .OutletChannelDishedHead.Length = 50
                                .OutletChannelDishedHead.CrownRadius = 1125
                                .OutletChannelDishedHead.KnuckleRadius = 212
                                .RearHeadCylinder.Length = 500
                                .colFlanges("FLOATING_HEAD_FLANGE").InsideDiameter = 750
                                'Avoiding blank prints
                                .colFlanges("FLOATING_HEAD_FLANGE").Diameter = 950
                                .FloatingDish.Diameter = 750
                                .FloatingDish.CrownRadius = 470

                                .OutletTubesheet.Diameter = 950
                                .OutletTubesheet.Width = 75
                                'Need to have a fix for the K type shell and the rear to shell condition in that
                                'case the dimension has to be maintained at 4000, else the drawing will become very large
                                If .Exchanger.ShellType = "K" Then
                                    ' A K shell keeps a length of 4000 and widens the rear head
                                    ' and its flanges to 1250 inside and 1400 outside, matching
                                    ' the K shell diameter.
                                    Dimns = 4000
                                    .OutletChannelDishedHead.Diameter = 1250
                                    .RearHeadCylinder.Diameter = 1250
                                    .colFlanges("SHELL_AT_OUTLET").InsideDiameter = 1250
                                    .colFlanges("SHELL_AT_OUTLET").Diameter = 1400
                                    .colFlanges("OUTLET_AT_SHELL").InsideDiameter = 1250
                                    .colFlanges("OUTLET_AT_SHELL").Diameter = 1400
                                Else
                                    If .Exchanger.FrontType = "C" Then
                                        Dimns = 5400
                                    ElseIf .Exchanger.FrontType = "N" Then
                                        Dimns = 5250
                                    Else
                                        Dimns = 5500
                                    End If
                                End If
                                DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                If .colRearHeadNozzles.Count > 0 Then
                                    .colRearHeadNozzles(0).Standout = 100
                                    If Not .OutletChannelDishedHead.FlatHead Then .colRearHeadNozzles(0).WeldsTo = "dished head"
                                End If
                                'Flat head thickness was not displaying
                                If .OutletChannelDishedHead.FlatHead Then .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                            ElseIf .Exchanger.RearType = "U" And .OutletChannelDishedHead.FlatHead Then
                                .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                            ElseIf .Exchanger.RearType = "V" Then
                                'If the rear is V type with cone then make the rear head nozzle's weld to as dished head
                                ' It is understood that any other nozzle on the rear head will not be allowed when the rear is
                                'V type with a cone as support
                                .colRearHeadNozzles(0).WeldsTo = "dished head"
                                .colRearHeadNozzles(0).FlangeDiameter = 900
                                .colRearHeadNozzles(0).FlangeHeightT = 40
                                .colRearHeadNozzles(0).FlangeHeightL = 100
                                .colRearHeadNozzles(0).HubDiameter = 750
                            ElseIf .Exchanger.RearType = "W" And Not .OutletChannelDishedHead.FlatHead Then
                                If .colRearHeadNozzles.Count > 0 Then
                                    'Value was set to 325, so there was overlap with support plate
                                    .colRearHeadNozzles(0).Location = 550
                                End If

                            ElseIf .Exchanger.RearType = "W" And .OutletChannelDishedHead.FlatHead Then
                                .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                            ElseIf .Exchanger.RearType = "L" Then
                                If .colRearHeadNozzles.Count = 0 Then
                                    .RearHeadCylinder.Length = 200
                                End If
                            ElseIf .Exchanger.RearType = "M" Then

                                If .colRearHeadNozzles.Count > 0 Then
                                    .colRearHeadNozzles(0).Location = 550
                                Else
                                    .RearHeadCylinder.Length = 200
                                End If

                                If .OutletChannelDishedHead.FlatHead Then .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                            ElseIf .Exchanger.RearType = "P" Then
                                If .colRearHeadNozzles.Count > 0 Then
                                    .colStatHeadNozzles(0).Standout = 325
                                End If

                            ElseIf .Exchanger.RearType <> "D" And .Exchanger.RearType <> "P" Then
                                If .colRearHeadNozzles.Count = 0 Then
                                    .RearHeadCylinder.Length = 200
                                End If
                                .colStatHeadNozzles(0).WeldsTo = "dished head"
                            End If
                            ' This block runs after the rear-type branches above. For a
                            ' floating-head K shell it overrides the location and standout those
                            ' branches gave the first rear head nozzle.
                            If .Exchanger.ShellType = "K" And .Exchanger.FloatingHead And .colRearHeadNozzles.Count > 0 Then
                                If .Exchanger.RearType = "U" Then
                                    ' A U rear places the nozzle at 745; every other floating rear
                                    ' type places it at 4600.
                                    .colRearHeadNozzles(0).Location = 745
                                Else
                                    .colRearHeadNozzles(0).Location = 4600
                                End If
                                .colRearHeadNozzles(0).Standout = 325
                                'Change the nozzle function to weir in case of fixed dished head type
                                If Not DrawSubroutines.Details.DrawingFlags.Mechanical Then .colRearHeadNozzles(0).NozzleFunction = "weir"
                                ' With Mechanical set, the rear head nozzle standout becomes 325
                                ' plus half the shell diameter plus the first stationary head
                                ' nozzle's FlangeHeightL. For a K shell the diameter is 1250 by
                                ' now, so a FlangeHeightL of 75 gives 325 + 625 + 75 = 1025. After
                                ' a V front head the flange height is 100 and the result is 1050.
                                If DrawSubroutines.Details.DrawingFlags.Mechanical Then .colRearHeadNozzles(0).Standout = .colRearHeadNozzles(0).Standout + 0.5 * .ShellCylinder.Diameter + .colStatHeadNozzles(0).FlangeHeightL
                            End If

                            DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                            DrawSubroutines.AnnotateNozzles(.colShellNozzles, .colStatHeadNozzles, .colRearHeadNozzles, 100, .Exchanger.Horizontal, Nothing, Nothing, Nothing)
                        End With
                        ' This is called only after the front, shell and rear have all been drawn.
                        ' The step drawing does not make this call.
                        Utils.ColourDrawing(.colFillDetails)

                    Case 1 'Inlet channel, shell and rear head
                        If .Exchanger.ShellType = "K" Then
                            .Drawing.Define_Mapping(-1170, -1160, 11980, 1470)
                            ' This mapping box spans 11980 - (-1170) = 13150 across and 1470 -
                            ' (-1160) = 2630 high.
                            gLeft = -120
                            gTop = 1470
                            gXSize = (11980 - (-1170))
                            gYSize = (1470 - (-1160))
                        Else
                            'Defining the mapping box
                            .Drawing.Define_Mapping(-1910, -1160, 9690, 1160)
                            ' For other shells the box is 9690 - (-1910) = 11600 wide and 2320
                            ' high.
                            gLeft = -1410
                            gTop = 1160
                            gXSize = (9690 - (-1910))
                            gYSize = (1160 - (-1160))
                        End If

                        'Defining the filter for the TubeSheet
                        .Drawing.DefineFilter("MyFilter", 20, 20, 0, -50000, 20000)
                        .Drawing.ApplyFilter("MyFilter")

                        With m_DataSource
                            'Front head nozzles on channel
                            .colStatHeadNozzles(0).Location = 490
                            If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 490
                            .Exchanger.FloatingHead = False


                            If .Exchanger.RearType = "L" Or .Exchanger.RearType = "M" Or .Exchanger.RearType = "N" Or .Exchanger.RearType = "V" Then
                                .Exchanger.FloatingHead = False
                            Else
                                .Exchanger.FloatingHead = True

                            End If

                            If .Exchanger.FrontType = "B" Then
                                .colStatHeadNozzles(0).Location = 550
                                If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 550
                                'Code to check for the previous head option and to change the flat head thickness
                                If .InletChannelDishedHead.FlatHead Then .InletChannelDishedHead.FlatHeadWidth = .InletCoverPlate.Width
                            Else
                                'Then the front head will be drawn mechanically
                                If DrawSubroutines.Details.DrawingFlags.Mechanical Then
                                    .colStatHeadNozzles(0).Location = 245
                                    If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 245
                                Else
                                    'The front head will be drawn by using reference to tubesheet face
                                    .colStatHeadNozzles(0).Location = 490
                                    If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 490
                                End If
                            End If

                            If .Exchanger.FrontType = "V" Then
                                DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                .colStatHeadNozzles(0).WeldsTo = "dished head"
                                .colStatHeadNozzles(0).FlangeDiameter = 900
                                .colStatHeadNozzles(0).FlangeHeightT = 40
                                .colStatHeadNozzles(0).FlangeHeightL = 100
                                .colStatHeadNozzles(0).HubDiameter = 750
                            End If

                            ' Shell and rear types are saved before the front head is drawn and
                            ' put back afterwards. The shell step therefore starts from the
                            ' original values, whatever the front head step does to them.
                            sSaveSShell = .Exchanger.ShellType
                            sSaveRearType = .Exchanger.RearType 'working type

                            'Start of code for drawing the front head of an exchanger for the step drawing
                            Select Case .Exchanger.FrontType
                                Case "A"
                                    DrawSubroutines.DrawFront(j, m_DataSource, 0, FrontLoc, FrontDimn, iFirst, 0, Cylinder, DumRr, iStdHead, DimnsTo, False)
                                Case "B"
                                    'Then the channel is not a flat head
                                    If Not .InletChannelDishedHead.FlatHead Then

                                        .colStatHeadNozzles(0).Location = 550
                                        If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 550
                                        DrawSubroutines.DrawFront(j, m_DataSource, 0, FrontLoc, FrontDimn, iFirst, 0, Cylinder, DumRr, iStdHead, DimnsTo, False)

                                    Else
                                        'The channel is a flat head
                                        .colStatHeadNozzles(0).Location = 550
                                        If .colStatHeadNozzles.Count > 1 Then .colStatHeadNozzles(1).Location = 550
                                        'Rather than manually setting the flat head thickness we will simply set the width to the component width
                                        .InletChannelDishedHead.FlatHeadWidth = .InletCoverPlate.Width
                                        DrawSubroutines.DrawFront(j, m_DataSource, 0, FrontLoc, FrontDimn, iFirst, 0, Cylinder, DumRr, iStdHead, DimnsTo, False)

                                    End If

                                Case "C"

                                    DrawSubroutines.DrawFront(j, m_DataSource, 0, FrontLoc, FrontDimn, iFirst, 0, Cylinder, DumRr, iStdHead, DimnsTo, False)
                                Case "N"
                                    .InletTubeSheet.Diameter = 1000
                                    DrawSubroutines.DrawFront(j, m_DataSource, 0, FrontLoc, FrontDimn, iFirst, 0, Cylinder, DumRr, iStdHead, DimnsTo, False)

                                Case "V"
                                    If Not .VTypeInlet.ChannelCone.Concentric Then
                                        DrawSubroutines.Details.DrawingFlags.Mechanical = True

                                        .VTypeInlet.ChannelCone.Length = 430

                                        DrawSubroutines.DrawFront(j, m_DataSource, 0, FrontLoc, FrontDimn, iFirst, 0, Cylinder, DumRr, iStdHead, DimnsTo, False)
                                    Else
                                        DrawSubroutines.Details.DrawingFlags.Mechanical = True


                                        DrawSubroutines.DrawFront(j, m_DataSource, 0, FrontLoc, FrontDimn, iFirst, 0, Cylinder, DumRr, iStdHead, DimnsTo, False)
                                    End If
                            End Select

                            .Exchanger.ShellType = sSaveSShell
                            .Exchanger.RearType = sSaveRearType
                        End With

                        'Setting the start positions for drawing the shell
                        j = 2020

                        'Start of code to draw the shell - uses a front head to shell type of flange
                        With m_DataSource
                            ' The shell step starts at x 2020. It is drawn as if the front were B,
                            ' the rear M and the head floating. The three real values are saved
                            ' here and restored after the shell; sSaveFSShell holds the front type
                            ' on this path.
                            sSaveFSShell = .Exchanger.FrontType
                            sSaveRearType = .Exchanger.RearType
                            .Exchanger.FrontType = "B"
                            .Exchanger.RearType = "M"
                            bSaveFloatingHeadType = .Exchanger.FloatingHead
                            .Exchanger.FloatingHead = True
                            'Setting the condition so that the nozzles do not invert
                            .Exchanger.Horizontal = False
                            'Start of code to draw the shell nozzles
                            SketchShellNozzles(.Exchanger, .Exchanger.ShellType, If(.Exchanger.FloatingHead, "Y", "N"), .colShellNozzles)

                            ' On the step-drawing path nothing assigns Dimns before this line, and
                            ' a Single local starts at 0, so the tube length given to DrawShell
                            ' here is 0 for every shell type. The F case assigns 4200 only after
                            ' this line, and that value is what the rear-head step writes into
                            ' TubeLength.
                            .ExchTubes.TubeLength = Dimns

                            Select Case .Exchanger.ShellType
                                Case "E"
                                    DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, 0, iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, 0, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)

                                Case "F"
                                    'Setting the condition for the tube sheet cylinder in the fixed dished head tubesheet type
                                    Dimns = 4200
                                    DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, 0, iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, 0, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)

                                Case "G"
                                    DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, 0, iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, 0, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)

                                Case "H"
                                    DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, 0, iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, 0, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)

                                Case "I"
                                    DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, 0, iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, 0, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)

                                Case "J"
                                    DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, 0, iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, 0, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)

                                Case "K"
                                    'Code for K type shell with fixed dished head
                                    .ShellCylinder.Diameter = 1250
                                    ' The K shell size is set before DrawShell so the shell
                                    ' matches the enlarged rear head drawn straight after it.
                                    .ShellCylinder.Length = 4000
                                    DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, 0, iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, 0, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)
                                    'Code to change the opposite dished head
                                    .OutletChannelDishedHead.Diameter = 1250
                                    .OutletChannelDishedHead.CrownRadius = 1125
                                    .OutletChannelDishedHead.KnuckleRadius = 212
                                    ' In the step drawing the K shell's rear is drawn here as a U
                                    ' head, straight after the shell and from the same j. The real
                                    ' rear type is put back right after.
                                    .Exchanger.RearType = "U"
                                    .ExchTubes.TubeLength = Dimns
                                    If sSaveRearType = "V" Then
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    Else
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    End If
                                    .Exchanger.RearType = sSaveRearType
                                    .RearHeadCylinder.Length = 500
                                    ' This restores the default outlet head sizes for an M rear,
                                    ' since the K step above enlarged them. Other rear types keep
                                    ' the 1250 head.
                                    If .Exchanger.RearType = "M" Then
                                        .OutletChannelDishedHead.Diameter = 1000
                                        .OutletChannelDishedHead.CrownRadius = 900
                                        .OutletChannelDishedHead.KnuckleRadius = 170
                                    End If
                                Case "X"
                                    DrawSubroutines.DrawShell(j, m_DataSource, LoopPosition, 0, FrontLoc, FrontDimn, 0, iShellNo, 1, ShellDimns, iFirst, 0, 0, 0, 0, False, 0, 0, Cylinder, DumRr, iStdHead, sNozzleL, sNozzleL, 0, 0, False, False, 0)

                            End Select
                            'Resetting the front and rear head types
                            .Exchanger.FrontType = sSaveFSShell
                            .Exchanger.RearType = sSaveRearType
                            .Exchanger.FloatingHead = bSaveFloatingHeadType

                        End With

                        'Start of code to draw the rear head for a step drawing
                        j = 7070
                        ' The rear head step starts at x 7070, or at 8820 for a K shell.
                        If m_DataSource.Exchanger.ShellType = "K" Then
                            j = 8820
                        End If

                        With m_DataSource
                            ' The rear head is drawn as if the shell were E, with a B front and a
                            ' fixed head. Front type, shell type and floating head are restored
                            ' after the rear-type cases. This block never changes the rear type.
                            sSaveFSShell = .Exchanger.FrontType
                            sSaveSShell = .Exchanger.ShellType
                            bSaveFloatingHeadType = .Exchanger.FloatingHead
                            .Exchanger.FrontType = "B"
                            .Exchanger.ShellType = "E"
                            .Exchanger.FloatingHead = False
                            .Exchanger.Horizontal = False
                            If .colRearHeadNozzles.Count > 0 Then
                                .colRearHeadNozzles(0).Location = 490
                            End If
                            ' On this path Dimns is 4200 after an F shell and 0 for every other
                            ' shell type.
                            .ExchTubes.TubeLength = Dimns
                            'Drawing of rear head depends on rear type and front head type
                            Select Case .Exchanger.RearType
                                Case "L"
                                    DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)

                                Case "M"
                                    If Not .OutletChannelDishedHead.FlatHead Then
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    Else
                                        .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    End If

                                Case "N"

                                    'Start of code to draw the rear cover with a single outlet channel flange
                                    .OutletTubesheet.Diameter = 1000

                                    ' An N rear draws a tubesheet box at j, at shell diameter,
                                    ' before the rear head.
                                    Utils.DrawBox(j, .OutletTubesheet.Width, .OutletTubesheet.Diameter)
                                    DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    'End of code to draw the rear cover with a single outlet channel flange

                                Case "P"
                                    .Exchanger.FloatingHead = True
                                    .RearHeadCylinder.Length = 500
                                    ' The P rear is drawn from x 20 rather than the rear step
                                    ' position, and the W rear below from x 100.
                                    j = 20
                                    .colFlanges("SHELL_AT_OUTLET").Width = 100

                                    .colFlanges("OUTLET_AT_SHELL").Width = 100
                                    DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)

                                Case "S"
                                    'Changing the width and diameter of the dished head so that it merges with the B & S type flange
                                    If Not .OutletChannelDishedHead.FlatHead Then
                                        .Exchanger.FloatingHead = True
                                        .OutletChannelDishedHead.Diameter = 1250

                                        .OutletChannelDishedHead.Length = 50
                                        .OutletChannelDishedHead.CrownRadius = 1125
                                        .OutletChannelDishedHead.KnuckleRadius = 212
                                        .RearHeadCylinder.Diameter = 1250
                                        .RearHeadCylinder.Length = 620
                                        .OutletTubesheet.Diameter = 950
                                        .OutletTubesheet.Width = 100

                                        ' The tube length is taken from the rear start: 7070 + 360
                                        ' = 7430, or 8820 + 360 = 9180 for a K shell.
                                        Dimns = j + 360


                                        .ExchTubes.TubeLength = Dimns

                                        .colFlanges("SHELL_COVER_AT_SHELL").InsideDiameter = 1250
                                        .colFlanges("SHELL_COVER_AT_SHELL").Diameter = 1400
                                        DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                        'Start of code for dished end nozzle issue
                                        If .colRearHeadNozzles.Count > 0 Then
                                            .colRearHeadNozzles(0).WeldsTo = "dished head"
                                        End If
                                        'End of code for dished end nozzle issue
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    Else
                                        .Exchanger.FloatingHead = True
                                        .OutletChannelDishedHead.Diameter = 1250
                                        .OutletChannelDishedHead.Length = 50
                                        ' A flat S head gets a crown radius of a quarter of its
                                        ' 1250 diameter, which is 312.5.
                                        .OutletChannelDishedHead.CrownRadius = 1250 / 4
                                        .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                                        .RearHeadCylinder.Diameter = 1250
                                        .RearHeadCylinder.Length = 620
                                        .OutletTubesheet.Diameter = 950
                                        .OutletTubesheet.Width = 100

                                        Dimns = j + 360


                                        .ExchTubes.TubeLength = Dimns

                                        .colFlanges("SHELL_COVER_AT_SHELL").InsideDiameter = 1250
                                        .colFlanges("SHELL_COVER_AT_SHELL").Diameter = 1400
                                        DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                        'Start of code to fix the dished end nozzle issue
                                        If .colRearHeadNozzles.Count > 0 Then
                                            .colRearHeadNozzles(0).Location = 310
                                            .colRearHeadNozzles(0).Angle = 180
                                        End If
                                        'End of code to fix the dished end nozzle issue
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)

                                    End If
                                Case "T"
                                    'Drawing the floating head flange when adding a new rear head (floating type) of this type as a step
                                    If Not .OutletChannelDishedHead.FlatHead Then
                                        .Exchanger.FloatingHead = True
                                        .OutletChannelDishedHead.Diameter = 1250
                                        .OutletChannelDishedHead.Length = 50
                                        .OutletChannelDishedHead.CrownRadius = 1125
                                        .OutletChannelDishedHead.KnuckleRadius = 212
                                        .RearHeadCylinder.Diameter = 1250
                                        .RearHeadCylinder.Length = 500
                                        .colFlanges("FLOATING_HEAD_FLANGE").InsideDiameter = 780

                                        .colFlanges("FLOATING_HEAD_FLANGE").Diameter = 980
                                        .FloatingDish.Diameter = 750
                                        .FloatingDish.Diameter = 780
                                        .FloatingDish.CrownRadius = 470
                                        .OutletTubesheet.Diameter = 980
                                        .OutletTubesheet.Width = 75
                                        ' As for S, the tube length follows the rear start: 7070 +
                                        ' 250 = 7320, or 8820 + 250 = 9070 for a K shell.
                                        Dimns = j + 250
                                        .ExchTubes.TubeLength = Dimns
                                        .colFlanges("SHELL_COVER_AT_SHELL").InsideDiameter = 1250
                                        .colFlanges("SHELL_COVER_AT_SHELL").Diameter = 1400
                                        DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                        If .colRearHeadNozzles.Count > 0 Then
                                            .colRearHeadNozzles(0).WeldsTo = "dished head"
                                        End If

                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)

                                    Else
                                        .Exchanger.FloatingHead = True
                                        .OutletChannelDishedHead.Diameter = 1250
                                        .OutletChannelDishedHead.Length = 50
                                        .OutletChannelDishedHead.CrownRadius = 1250 / 4
                                        .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                                        .RearHeadCylinder.Diameter = 1250
                                        .RearHeadCylinder.Length = 500
                                        .colFlanges("FLOATING_HEAD_FLANGE").InsideDiameter = 780

                                        .colFlanges("FLOATING_HEAD_FLANGE").Diameter = 980
                                        .FloatingDish.Diameter = 750
                                        .FloatingDish.Diameter = 780
                                        .FloatingDish.CrownRadius = 470
                                        .OutletTubesheet.Diameter = 980
                                        .OutletTubesheet.Width = 75
                                        Dimns = j + 250
                                        .ExchTubes.TubeLength = Dimns
                                        .colFlanges("SHELL_COVER_AT_SHELL").InsideDiameter = 1250
                                        .colFlanges("SHELL_COVER_AT_SHELL").Diameter = 1400
                                        DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                        If .colRearHeadNozzles.Count > 0 Then
                                            .colRearHeadNozzles(0).Location = 250
                                            .colRearHeadNozzles(0).Angle = 180
                                        End If

                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)

                                    End If
                                Case "U"
                                    'Drawing the floating head type of the U type rear head
                                    If Not .OutletChannelDishedHead.FlatHead Then
                                        ' A U rear draws a tubesheet box at j first and uses an
                                        ' outlet head 800 long.
                                        .Exchanger.FloatingHead = True
                                        .OutletChannelDishedHead.Length = 800
                                        Utils.DrawBox(j, .OutletTubesheet.Width, .OutletTubesheet.Diameter)
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    Else
                                        .Exchanger.FloatingHead = True
                                        .OutletChannelDishedHead.Length = 800
                                        .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width

                                        Utils.DrawBox(j, .OutletTubesheet.Width, .OutletTubesheet.Diameter)
                                        'First drawing a line at the location where the flange will be drawn on to the shell
                                        'This line will have the length and width as that of the shell of the exchanger
                                        Utils.DrawLine(j, 0.5 * .OutletChannelDishedHead.Diameter + .OutletChannelDishedHead.Thickness, j + 800, 0.5 * .OutletChannelDishedHead.Diameter + .OutletChannelDishedHead.Thickness)
                                        ' The two lines sit at plus and minus half the outlet head
                                        ' diameter plus its thickness. With a diameter of 1000 and
                                        ' thickness 0 they run at y ±500, from j to j + 800.
                                        Utils.DrawLine(j, -0.5 * .OutletChannelDishedHead.Diameter - .OutletChannelDishedHead.Thickness, j + 800, -0.5 * .OutletChannelDishedHead.Diameter - .OutletChannelDishedHead.Thickness)
                                        'Then setting the new starting point so that the next drawing can start from there
                                        j = j + 820
                                        ' The rear head starts 820 past the previous start, which
                                        ' is 20 beyond the end of the lines. From 7070 that is
                                        ' 7890.
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    End If

                                Case "V"
                                    'When a V type rear head with cone support is drawn the nozzle flags itself as
                                    'a dished head nozzle instead of a plane head nozzle.
                                    .colRearHeadNozzles(0).WeldsTo = "dished head"
                                    ' The first rear head nozzle is written without a count check,
                                    ' so a V rear needs at least one rear head nozzle.
                                    .colRearHeadNozzles(0).FlangeDiameter = 900
                                    .colRearHeadNozzles(0).FlangeHeightT = 40
                                    .colRearHeadNozzles(0).FlangeHeightL = 100
                                    .colRearHeadNozzles(0).HubDiameter = 750

                                    'Start of code to draw a V type head with a cone nozzle support
                                    If Not .VTypeOutlet.ChannelCone.Concentric Then 'V type head with cone support
                                        ' Both V variants are drawn with Mechanical set. The cone
                                        ' variant also doubles the outlet cone length from its 215
                                        ' default to 430.
                                        DrawSubroutines.Details.DrawingFlags.Mechanical = True

                                        .VTypeOutlet.ChannelCone.Length = 430
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    Else 'V type head with cylinder support
                                        DrawSubroutines.Details.DrawingFlags.Mechanical = True
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    End If
                                    'End of code to draw a V type head with a cone nozzle support

                                Case "W"
                                    'Code to check whether the rear head is a flat head or not
                                    If Not .OutletChannelDishedHead.FlatHead Then
                                        .Exchanger.FloatingHead = True
                                        .RearHeadCylinder.Length = 300
                                        ' A W rear draws from x 100, with a 300 cylinder for a
                                        ' dished head and 500 for a flat one.
                                        j = 100
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)

                                    Else
                                        .Exchanger.FloatingHead = True
                                        .RearHeadCylinder.Length = 500
                                        .OutletChannelDishedHead.FlatHeadWidth = .OutletCoverPlate.Width
                                        j = 100
                                        DrawSubroutines.DrawRear(j, LoopPosition, m_DataSource, FrontLoc, FrontDimn, 0, iFirst, 0, 0, 0, 0, Cylinder, DumRr, iStdHead, False)
                                    End If

                            End Select

                            ' Annotation runs before the front, shell and floating head values are
                            ' restored. It therefore sees the E shell and B front set for the rear
                            ' step.
                            DrawSubroutines.AnnotateNozzles(.colShellNozzles, .colStatHeadNozzles, .colRearHeadNozzles, 100, .Exchanger.Horizontal, Nothing, Nothing, Nothing)

                            'Setting back the values for the front head, shell and floating head
                            .Exchanger.FrontType = sSaveFSShell
                            .Exchanger.ShellType = sSaveSShell
                            .Exchanger.FloatingHead = bSaveFloatingHeadType
                        End With
                End Select

            Else

                'Setting the MapMode
                .Drawing.Define_Mapping(-10, -910, 1810, 910)
                ' The component view maps a box from -10 to 1810 across and from -910 to 910 high,
                ' which is 1820 by 1820.
                gLeft = -10
                gTop = 910
                gXSize = (1810 - (-10))
                gYSize = (910 - (-910))
                .xAdd = 0
                .yAdd = 0
                Select Case iComponent
                    Case 0
                        'Front Head Flange
                        j = 400
                        ' Only iType and iFacing come from the caller; every size of this flange
                        ' is a fixed sketch value.
                        newFlange = New SPFlange
                        With newFlange
                            .FlangeType = iType
                            .GasketFacingType = iFacing
                            .InsideDiameter = 1000
                            .Diameter = 1175
                            .Width = 80
                            .BoltCircleDiameter = 1130
                            .NumberOfBolts = 40
                            .BoltHoleDiameter = 22
                            .HubWidth = 50
                            .Thickness1 = 20
                            .Thickness2 = 35
                            .HubRadius = 10
                            .HubLandLength = 0
                            .WeldInsideLegLength = 0
                            .WeldOutsideLegLength = 0
                            .WeldSetInDistance = 0
                            .LapFlangeDiameter = 0
                            .LapFlangeInsideDiameter = 0
                            .LapFlangeThickness = 0
                            .GasketFacingType = iFacing
                            .GasketFacingDepth = 10
                            ' Facing type 6 gets a narrower gasket, 1050 to 1070, than the other
                            ' facings, 1040 to 1080.
                            If iFacing = 6 Then
                                .GasketInsideDiameter = 1050
                                .GasketDiameter = 1070
                            Else
                                .GasketInsideDiameter = 1040
                                .GasketDiameter = 1080
                            End If

                            Select Case iType
                                ' Types 1 and 2 get a lap ring and no hub. The types in the next
                                ' case get no hub and no lap ring. Any type not listed keeps the
                                ' hub sizes set above.
                                Case 1, 2 'Plate, Plate Reversed
                                    .LapFlangeDiameter = 1080
                                    .LapFlangeInsideDiameter = 990
                                    .LapFlangeThickness = 25
                                    .HubWidth = 0
                                    .Thickness1 = 0
                                    .Thickness2 = 0
                                    .HubRadius = 0
                                Case 4, 6, 8, 12, 13, 15, 17, 19
                                    .HubWidth = 0
                                    .Thickness1 = 0
                                    .Thickness2 = 0
                                    .HubRadius = 0
                            End Select

                            ' Only type 11 has a hub land length.
                            If iType = 11 Then .HubLandLength = 25

                            'Taking care of the welds of the flange
                            If (((iType > 2) And (iType < 8)) Or (iType = 11) Or (iType = 12)) Then
                                ' Welds apply to types 3 to 7, 11 and 12. All other types keep
                                ' zero weld sizes.
                                .WeldInsideLegLength = 15
                                .WeldOutsideLegLength = 15
                                .WeldSetInDistance = 25
                            End If

                            'Taking care of the cylinder drawing depending on the type of flange
                            Utils.DrawLine(j, -500, j, 500)
                            ' Types 9, 10 and 11 get no cylinder lines, only the vertical line at
                            ' j. Types 7 and 8 draw the cylinder at ±525 and the rest at ±495,
                            ' each 300 long starting at j = 400.
                            If iType <> 9 And iType <> 10 And iType <> 11 Then
                                If (iType = 7) Or (iType = 8) Then
                                    Utils.DrawLine(j, -525, j + 300, -525)
                                    Utils.DrawLine(j, 525, j + 300, 525)
                                Else
                                    Utils.DrawLine(j, -495, j + 300, -495)
                                    Utils.DrawLine(j, 495, j + 300, 495)
                                End If
                            End If
                        End With


                    Case 1
                        'Inlet Channel
                        j = 150
                        With m_DataSource
                            'Adding the code to draw the sketching for the corresponding inlet head selected
                            .InletChannelDishedHead.Thickness = 0
                            .InletChannelDishedHead.Diameter = 1000
                            .InletChannelDishedHead.Length = 50
                            .InletChannelDishedHead.CrownRadius = 0
                            .InletChannelDishedHead.KnuckleRadius = 0
                            ' The caller's iType chooses the head type. Crown and knuckle radius
                            ' are 0 in this view.
                            .InletChannelDishedHead.DishedHeadType = iType
                            .InletChannelDishedHead.Height = 300

                            'Changed to B and M to ensure in shell inlet nozzles give virtual orientation rather than real
                            .Exchanger.FrontType = "B"
                            ' These types remain set on the data set after the function returns.
                            ' Only for D and M shells does the restore below overwrite them with
                            ' the caller's values.
                            .Exchanger.RearType = "M"
                        End With

                        Utils.DrawLine(150, -500, 150, 500)
                End Select

            End If

            'Resetting the type of heads to their original value when code had changed this value
            If m_DataSource.Exchanger.ShellType = "D" Or m_DataSource.Exchanger.ShellType = "M" Then
                ' This undoes the swap made at the start. FrontHead and RearHead are only assigned
                ' when the shell type was D or M on entry, so this restore has to stay under the
                ' same test.
                m_DataSource.Exchanger.FrontType = FrontHead
                m_DataSource.Exchanger.RearType = RearHead
            End If
            'Deselect the old pen
            If Not .DXF Then .Drawing.ObjectSelect(.Pens.NewPen)

            'Delete all pens
            If Not .DXF Then .Drawing.ObjectDelete(.Pens.BoldPen)
            ' Pens are created only outside DXF mode, so selecting and deleting them is guarded by
            ' the same test. NewPen is selected first, so neither pen being deleted is still
            ' selected.
            If Not .DXF Then .Drawing.ObjectDelete(.Pens.ThickWhitePen)


            'Reset the fill colours to end
            .Drawing.FillColour = ""
            'If the file name is set, then the file created for it is closed and deleted
            If sMetaFileName <> vbNullString Then
                ' This is the same test as at creation. An empty or Nothing name returns
                ' LoopCount; any other name closes and deletes the file and returns 0.
                iTempMetaFile = .Drawing.CloseFile() 'Close the file
                .Drawing.DeleteFile(iTempMetaFile) 'Delete the file
                iTempMetaFile = 0
            Else
                iTempMetaFile = LoopCount

            End If

            ' The eleven named flanges are added to colFlanges on every call. Clearing them here
            ' leaves the collection empty for the next call to add the same keys again.
            m_DataSource.colFlanges.Clear()
            newFlange = Nothing

            ' When a file name was given, the file is closed and deleted above and the function
            ' returns 0. Without a name it returns the value CreateFile gave.
            DrawSketch = iTempMetaFile
        End With
    End Function

    ''' <summary>
    ''' This sets sketch locations of shell nozzles by shell type. Only as many nozzles as the list
    ''' holds are moved, nozzles beyond those handled keep their locations, and shell types not
    ''' listed change nothing.
    ''' </summary>
    Private Sub SketchShellNozzles(ByRef Exch As SPExchanger, ByRef ShellType As String, ByRef FloatingHead As String, ByRef colNozzles As List(Of SPNozzle))
        Select Case ShellType
            Case "E"
                'Start of code to draw the shell nozzles for the step by step drawing
                If Exch.CounterCurrentFlow Then
                    'Shell no 1 is the outlet nozzle and flanges of nozzles are drawn towards inlet hence count starting from outlet
                    If colNozzles.Count > 0 Then colNozzles(0).Location = 3700
                    ' Counter-current flow swaps the first two locations, 3700 and 300, compared
                    ' with co-current flow.
                    If colNozzles.Count > 1 Then colNozzles(1).Location = 300
                Else
                    If colNozzles.Count > 0 Then colNozzles(0).Location = 300
                    If colNozzles.Count > 1 Then colNozzles(1).Location = 3700
                End If

            Case "F"
                If colNozzles.Count > 0 Then colNozzles(0).Location = 300
                'Changing the shell nozzle location to be at the upper edge of the fixed dished head
                If colNozzles.Count > 1 Then colNozzles(1).Location = 300
            Case "G"
                If colNozzles.Count > 0 Then colNozzles(0).Location = 2000
                If colNozzles.Count > 1 Then colNozzles(1).Location = 2000
            Case "H"
                If colNozzles.Count > 0 Then colNozzles(0).Location = 1000
                If colNozzles.Count > 1 Then colNozzles(1).Location = 3000
                If colNozzles.Count > 2 Then colNozzles(2).Location = 1000
                If colNozzles.Count > 3 Then colNozzles(3).Location = 3000
            Case "I"
                If colNozzles.Count > 0 Then colNozzles(0).Location = 300
                If colNozzles.Count > 1 Then colNozzles(1).Location = 3700
                If colNozzles.Count > 2 Then colNozzles(2).Location = 2000
            Case "J"
                If colNozzles.Count > 0 Then colNozzles(0).Location = 2000
                If colNozzles.Count > 1 Then colNozzles(1).Location = 300
                If colNozzles.Count > 2 Then colNozzles(2).Location = 3700
            Case "K"
                If FloatingHead = "Y" Then
                    If colNozzles.Count > 0 Then colNozzles(0).Location = 745
                    If colNozzles.Count > 1 Then colNozzles(1).Location = 2545
                Else
                    If colNozzles.Count > 0 Then colNozzles(0).Location = 2000
                    If colNozzles.Count > 1 Then colNozzles(1).Location = 2000
                End If
                ' For K shells any cone-welded nozzle is moved to 215 after the positions above,
                ' overriding them.
                For Each nozzle As SPNozzle In colNozzles
                    If nozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                        nozzle.Location = 215
                    End If
                Next
            Case "X"
                If colNozzles.Count > 0 Then colNozzles(0).Location = 2000
                If colNozzles.Count > 1 Then colNozzles(1).Location = 2000
            Case "D", "M"
                ' D and M put the first two nozzles at 3500, the same value used as their shell
                ' length in the assembly drawing.
                If colNozzles.Count > 0 Then colNozzles(0).Location = 3500
                If colNozzles.Count > 1 Then colNozzles(1).Location = 3500
        End Select
    End Sub

End Module
