' Builds a tube-bundle drawing as a metafile or DXF: the elevation view first, then a title block,
' then a row of baffle or support-plate cross-sections. DrawBLPicture loads the shared Details
' record and maps the elevation window. It draws the border and the elevation, then adds either
' mechanical titles or a plain title strip. It then re-maps to a window sized from the baffle
' radius for the plate views. The module-level extents, font handles, Key and Item carry state
' between these stages; sSize reports the elevation extents back to the caller.
Imports ATVDrawUtils
Imports ATVTubeLayoutDataEditor
Partial Module BLDrawRoutines

  ''' <summary>
  ''' Bounds of the elevation drawing area. They are passed to ElevationMapping, used to place the
  ''' border and title strip, and copied into sSize at the end.
  ''' </summary>
  Private stTop As Single, sLeft As Single, sRight As Single, sBottom As Single
  ''' <summary>
  ''' Font handles. Outside DXF output they are GDI objects, so each one created must be released
  ''' with ObjectDelete before returning.
  ''' </summary>
  Private Font90 As Integer, Font20 As Integer, Font150 As Integer, Font100 As Integer, Font50 As Integer, Font10 As Integer
  ''' <summary>
  ''' Key is the number of plate views drawn side by side. XSize is the width scale that every text
  ''' size and title-strip offset is derived from.
  ''' </summary>
  Private Key As Short, BaffRadius As Single, XSize As Single
  Private Const Pi As Double = 3.14159265358979
  ''' <summary>
  ''' ReadOnly fixes only the array references, so elements can still be assigned. OutputFormat is
  ''' indexed by the units code, 1 to 3, and element 0 is never set.
  ''' </summary>
  Private ReadOnly OutputFormat(3) As String, Item(6) As Short

  ''' <summary>
  ''' Returns the drawing handle from CreateFile or CloseFile. It returns 0 when a named metafile
  ''' was written and then released.
  ''' </summary>
  Public Function DrawBLPicture(ByRef sMetaFileName As Object, ByRef Shell As SPCylinder, ByRef ExchTubes As SPTubes, ByRef InletTubeSheet As SPPlate, ByRef OutletTubesheet As SPPlate, ByRef TubeXPosition As Single, ByRef TubeYPosition As Single, ByRef colTierods As List(Of SPTieRod), ByRef TopTie As Single, ByRef BottomTie As Single, ByRef colBundleRunners As List(Of SPBundleRunner), ByRef colSealingStrips As List(Of SPSealingStrip), ByRef Exch As SPExchanger, ByRef iUnits As Short, ByRef sSize() As Single, ByRef TubePos() As Single, ByRef InletLeft As Boolean, ByRef sIntoutFileName As String, ByRef ExchRun As SPRunDetails, ByRef iVisible As Boolean, ByRef iCounterCurrent As Short, ByRef iCompleteExchanger As Boolean, ByRef ExchBaffles As SPBaffles, ByRef ExchProcess As SPProcessData, ByRef ExchGeneral As SPGeneralData, ByRef iMechx As Boolean, ByRef sInputFile As String, ByRef sTubeCageName As String, ByRef iDrawUbend As Boolean, ByRef TLcolShellNozzles As List(Of SPNozzle), ByRef colShellNozzles As List(Of SPNozzle), ByRef Flags As SPDrawingFlags, ByRef Pens As SPPenDetails, ByRef DrawInst As EDRDraw, ByRef iDXF As Boolean, ByRef iBorder As Boolean, ByRef OuterTubeLimit As Single, ByRef iDXFLayers() As Short) As Integer

    Dim i As Short, j As Short, l, t As Integer, OutLine(4) As Single, OutLine2(4) As Single, x As Single
    Dim a As Single, BaffleOri As eBaffleOrienatation
    Dim BaffSpacing As Single, b As Single, m As Single, m2 As Single, iFirstIdx As Short, iLastIdx As Short
    Dim TubePosOffSet As Single, iAddon As Short
    Dim sTubeCage As String, rWidth As Single
    Dim sSplit As String
    Dim Font20Local As Integer
    Dim Font100Local As Integer, Font150Local As Integer, Font90Local As Integer, Font50Local As Integer

    Dim iLayer As STDrawings.eDXFLayer
    Dim bAnyInletAsymmetricNozzles As Boolean
    Dim Nozzle As SPNozzle
    Dim BundleProjection As SPCylinder = Nothing
    Dim DemoNozzles As New List(Of SPNozzle)
    ' Every drawing call below goes through Details.Drawing, so Details must be loaded before
    ' anything is drawn.
    With Details
      .DrawingFlags = Flags
      .Pens = Pens
      .Drawing = DrawInst
      .Exchanger = Exch
      .DXF = iDXF
      .Units = iUnits
    End With

    ' Copies the layer number for each DXF layer from dxfDimensions to dxfCenterLine, so
    ' iDXFLayers must cover that whole index range.
    For iLayer = STDrawings.eDXFLayer.dxfDimensions To STDrawings.eDXFLayer.dxfCenterLine
      Details(iLayer) = iDXFLayers(iLayer)
    Next
    Details.xAdd = 0 : Details.yAdd = 0
    If Details.DrawingFlags.DrawExchangerOnly Then
      Details.Drawing.ScaleDXFCoordinates = False
    Else
      Details.Drawing.ScaleDXFCoordinates = True
    End If
    OutputFormat(1) = "####0" : OutputFormat(2) = "####0.0" : OutputFormat(3) = "####0"
    ' Not on a Boolean and then CShort gives -1 for False and 0 for True. So iAddon is -1 for a
    ' non-mechanical drawing and 0 for a mechanical one.
    iAddon = CShort(Not iMechx)
    rWidth = Shell.Diameter
    ' The wait cursor is set back to the arrow on both close paths near the end.
    System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Wait
    BaffleOri = ExchBaffles.Orientation
    bAnyInletAsymmetricNozzles = False
    ' Flags whether any inlet nozzle sits outside the 90–270 degree range. For example, an angle
    ' of 45 sets it, while exactly 90 or 270 does not. The flag is passed to DrawElevation and
    ' SingleSegBaffles.
    For Each Nozzle In colShellNozzles
      If Nozzle.NozzleFunction = "Inlet" Then
        If Nozzle.Angle < 90 Or Nozzle.Angle > 270 Then bAnyInletAsymmetricNozzles = True
      End If
    Next Nozzle
    If sMetaFileName = Nothing Then
      l = Details.Drawing.CreateFile
    Else
      l = Details.Drawing.CreateFile(CType(sMetaFileName, String))
    End If
    If iAddon <> 0 Then
      TubePosOffSet = 0 : BaffSpacing = 1
    Else
      TubePosOffSet = 0.3529412 : BaffSpacing = 0.7727273
    End If
    ' If either tube end length is effectively zero, the mapping uses the inlet and outlet space
    ' reserved for the bundle layout instead of the tube lengths.
    If ExchTubes.InletLength < 0.0001 Or ExchTubes.OutletLength < 0.0001 Then
      ElevationMapping(XSize, Exch, i, a, ExchBaffles.Pitch, ExchBaffles.Number, ExchBaffles.Thickness, ExchBaffles.Diameter,
                       ExchTubes.InletSpaceForBL, ExchTubes.OutletSpaceForBL,
                       InletTubeSheet.Width, OutletTubesheet.Width, InletTubeSheet.Diameter,
                       OutletTubesheet.Diameter, ExchTubes.InletSpaceForBL, iCompleteExchanger, InletLeft, TubePosOffSet, iAddon,
                        sLeft, sRight, stTop, sBottom, sSize, Shell.Diameter)
    Else
      ElevationMapping(XSize, Exch, i, a, ExchBaffles.Pitch, ExchBaffles.Number, ExchBaffles.Thickness, ExchBaffles.Diameter,
                  ExchTubes.InletLength, ExchTubes.OutletLength,
                  InletTubeSheet.Width, OutletTubesheet.Width, InletTubeSheet.Diameter,
                  OutletTubesheet.Diameter, ExchTubes.InletSpaceForBL, iCompleteExchanger, InletLeft, TubePosOffSet, iAddon,
                   sLeft, sRight, stTop, sBottom, sSize, Shell.Diameter)
    End If
    ' Text sizes scale with the mapped width. With BaffSpacing 1 and XSize 700, Font150 and
    ' Font100 get height 10 and Font20 gets about 15.6.
    Font150 = Details.Drawing.CharSize(BaffSpacing * XSize / 70, 90)
    CreateAndSelectFont(Details.DXF, BaffSpacing * XSize / 70, InletLeft, Font100)
    CreateAndSelectFont(Details.DXF, BaffSpacing * XSize / 45, InletLeft, Font20)
    ' Insets the border by 1% of XSize. OutLine holds the x values and OutLine2 the y values, and
    ' the fifth point repeats the first to close the rectangle.
    x = XSize / 100
    OutLine(0) = sLeft + x : OutLine2(0) = sBottom + x
    OutLine(1) = sRight - x : OutLine2(1) = sBottom + x
    OutLine(2) = sRight - x : OutLine2(2) = stTop - x
    OutLine(3) = sLeft + x : OutLine2(3) = stTop - x
    OutLine(4) = sLeft + x : OutLine2(4) = sBottom + x
    If iBorder Then
      Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfTitleBox)
      Details.Drawing.DrawPolyLine(5, OutLine, OutLine2)
    End If
    Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
    DrawElevation(i, Exch, Shell.Diameter, ExchTubes.TubeLength,
                  CType(ExchBaffles.BaffleType, eBaffleType),
                  ExchBaffles.Cut, ExchBaffles.InnerCut,
                   ExchBaffles.BaffleToShellClearance, ExchBaffles.Pitch,
                   BaffleOri, ExchBaffles.Number, ExchBaffles.Thickness,
                    ExchBaffles.Diameter, ExchTubes.InletLength, ExchTubes.OutletLength, InletTubeSheet.Width, OutletTubesheet.Width, InletTubeSheet.Diameter, OutletTubesheet.Diameter, ExchBaffles.Thickness,
                   ExchBaffles.NumberOfInletIntermediateSupports, ExchBaffles.NumberOfOutletIntermediateSupports, ExchBaffles.NumberOfIntermediateSupports,
                   TopTie, BottomTie, TubePos, ExchTubes.TubeDiameter, ExchBaffles.TierodDiameter, InletLeft, iCounterCurrent, ExchTubes.TubeProjectionInlet, ExchTubes.TubeProjectionOutlet, ExchTubes.InletSpaceForBL, ExchTubes.OutletSpaceForBL, CShort(ExchBaffles.SupportPlate), ExchBaffles.SupportPlateDistance, iDrawUbend, OuterTubeLimit, TLcolShellNozzles, colShellNozzles, XSize * BaffSpacing / 45, ExchTubes, bAnyInletAsymmetricNozzles)

    ' Titles and plate views are added only for full drawings.
    If Not Details.DrawingFlags.DrawExchangerOnly Then
      'add title boxes...
      If iAddon <> -1 Then
        ' Mechanical titles use a fixed page window of 1170 by 870 units, so the title fonts have
        ' fixed heights rather than sizes derived from XSize.
        Details.Drawing.Define_Mapping(-10, -10, 1160, 860)
        CreateAndSelectFont(Details.DXF, 21, InletLeft, Font90Local)
        CreateAndSelectFont(Details.DXF, 11, InletLeft, Font50Local)
        CreateAndSelectFont(Details.DXF, 17, InletLeft, Font150Local)
        CreateAndSelectFont(Details.DXF, 15, InletLeft, Font20Local)
        CreateAndSelectFont(Details.DXF, 9, InletLeft, Font100Local)
        DrawSubroutines.DrawMechTitles(Exch, ExchProcess, ExchGeneral, ExchTubes.TubePasses, Exch.Weights.BundleWeight, Exch.Weights.WetWeight, Exch.Weights.DryWeight, ExchRun, DemoNozzles, DemoNozzles, DemoNozzles, BundleProjection, Shell, ExchTubes.TubeLength, ExchTubes.InletLength, ExchTubes.OutletLength, iMechx, Font90Local, Font50Local, Font150Local, Font20Local, Font100Local, "Tube Bundle Assembly")
        CreateAndSelectFont(Details.DXF, BaffSpacing * XSize / 40, InletLeft, Font50)
        If Details.DXF = False Then
          Details.Drawing.ObjectDelete(Font20) : Details.Drawing.ObjectDelete(Font100)
          Details.Drawing.ObjectDelete(Font150) : Details.Drawing.ObjectDelete(Font90Local)
          Details.Drawing.ObjectDelete(Font50Local) : Details.Drawing.ObjectDelete(Font150Local)
          Details.Drawing.ObjectDelete(Font20Local) : Details.Drawing.ObjectDelete(Font100Local)
        End If
      Else
        'no mechancial data is output to meta-file for the BL-layout drawing
        If InletLeft Then
          ' m and m2 are fractions of XSize that set where the title strip starts from the left
          ' and ends from the right. b places the divider. InletLeft moves the strip to whichever
          ' side the elevation leaves free.
          m = 0.4 : m2 = 0.001 : b = 1.1
        Else
          m = 0.9 : m2 = 1.299 : b = 0.2
        End If
        ' The strip is two horizontal rules at XSize/8 and XSize/16 above the inset bottom, with
        ' vertical dividers at m and b.
        Details.Drawing.DrawLine(sLeft + x + m * XSize, sBottom + x + XSize / 8, sRight - x - m2 * XSize, sBottom + x + XSize / 8)
        Details.Drawing.DrawLine(sLeft + x + m * XSize, sBottom + x + XSize / 16, sRight - x - m2 * XSize, sBottom + x + XSize / 16)
        Details.Drawing.DrawLine(sLeft + x + m * XSize, sBottom + x, sLeft + x + m * XSize, sBottom + x + XSize / 8)
        Details.Drawing.DrawLine(sLeft + x + b * XSize, sBottom + x, sLeft + x + b * XSize, sBottom + x + XSize / 16)
        Details.Drawing.WriteTextAlign(0, 8, sLeft + x + m * XSize, sBottom + x + XSize / 16, sLeft + x + m * XSize, sBottom + x + XSize / 16, ExchRun.RunTitle)
        Details.Drawing.WriteTextAlign(0, 8, sLeft + x + m * XSize, sBottom + x, sLeft + x + m * XSize, sBottom + x, " HTFS BAFFLE LAYOUT")
        CreateAndSelectFont(Details.DXF, BaffSpacing * XSize / 40, InletLeft, Font50)
        If Details.DXF = False Then Details.Drawing.ObjectDelete(Font20) : Details.Drawing.ObjectDelete(Font100) : _
           Details.Drawing.ObjectDelete(Font150)
        Details.Drawing.WriteTextAlign(0, 8, sLeft + x + b * XSize, sBottom + x + XSize / 32, sLeft + x + b * XSize, sBottom + x + XSize / 32, " " & Exch.FrontType & Exch.ShellType & Exch.RearType)
        ' English units print truncated integers through Str. Other units format through
        ' OutputFormat(iUnits), so iUnits must be 1 to 3 there.
        If iUnits = eUnits.English Then
          Details.Drawing.WriteTextAlign(0, 8, sLeft + x + b * XSize, sBottom + x, sLeft + x + b * XSize, sBottom + x, " " & Str(Int(Shell.Diameter)) & " - " & Str(Int(ExchTubes.TubeLength)))
          Details.Drawing.WriteTextAlign(0, 8, sLeft + x + m2 * XSize, sBottom + x, sLeft + x + m2 * XSize, sBottom + x + XSize / 8, "  All measurements are in inches")
        Else
          Details.Drawing.WriteTextAlign(0, 8, sLeft + x + b * XSize, sBottom + x, sLeft + x + b * XSize, sBottom + x, " " & Shell.Diameter.ToString(OutputFormat(iUnits)) & " - " & ExchTubes.TubeLength.ToString(OutputFormat(iUnits)))
          Details.Drawing.WriteTextAlign(0, 8, sLeft + x + m2 * XSize, sBottom + x, sLeft + x + m2 * XSize, sBottom + x + XSize / 8, "  All measurements are in mm")
        End If

      End If
      ' From here the scale is set by the baffle rather than the elevation. XSize becomes 11
      ' baffle radii, so a 1000 diameter gives radius 500, XSize 5500 and a Font100 height of
      ' 68.75 when BaffSpacing is 1.
      BaffRadius = CSng(ExchBaffles.Diameter / 2)
      XSize = 11 * BaffRadius

      Font150 = Details.Drawing.CharSize(BaffSpacing * XSize / 80, 90)
      CreateAndSelectFont(Details.DXF, BaffSpacing * XSize / 80, InletLeft, Font100)
      Font90 = Details.Drawing.CharSize(BaffSpacing * XSize / 60, 90)
      CreateAndSelectFont(Details.DXF, BaffSpacing * XSize / 70, InletLeft, Font20)
      CreateAndSelectFont(Details.DXF, BaffSpacing * XSize / 60, InletLeft, Font10)
      ' Up to three views fit a fixed window. In the non-mechanical case it runs from -2.5R to
      ' 8.5R, which is 11R wide and holds view centres at 0, 3R and 6R. Beyond three, the window
      ' widens with Key; for example, Key 5 gives a right edge of 14R.
      If Key <= 3 Then
        If iAddon <> 0 Then
          Details.Drawing.Define_Mapping(-2.5 * BaffRadius, -4 * BaffRadius, 8.5 * BaffRadius, 7 * BaffRadius)
        Else
          Details.Drawing.Define_Mapping(-(8.5 - 2 * Key) * BaffRadius - TubePosOffSet * 5 * BaffRadius, -5 * BaffRadius, (2.5 + 2 * Key) * BaffRadius + TubePosOffSet * 5.5 * BaffRadius, 6 * BaffRadius)
        End If
        Details.Drawing.WriteTextAlign(6, 8, Key * BaffRadius, -2 * BaffRadius, Key * BaffRadius, -2 * BaffRadius, "View on Arrow A")
      Else
        If iAddon <> 0 Then
          Details.Drawing.Define_Mapping(-2.5 * BaffRadius, -4.5 * BaffRadius, (3 * Key - 1) * BaffRadius, (3 * Key - 2.5) * BaffRadius)
        Else
          Details.Drawing.Define_Mapping(-(8.5 - 2 * Key) * BaffRadius - TubePosOffSet * (3 * Key - 2) * BaffRadius / 2, -5 * BaffRadius, (2.5 + 2 * Key) * BaffRadius + TubePosOffSet * (3 * Key - 2) * BaffRadius / 2, (3 * Key - 6) * BaffRadius)
        End If
        Details.Drawing.WriteTextAlign(6, 8, -2 * BaffRadius + (3 * Key - 1) * BaffRadius / 2, -2 * BaffRadius, -2 * BaffRadius + 3 * (Key - 1) * BaffRadius / 2, -2 * BaffRadius, "View on Arrow A")
      End If

      ' Reset so the first view is centred at x = 0 whatever offset the mapping used.
      TubePosOffSet = 0
      ' Caption prefix. For example, cage name "A" and j = 2 give "ITEM  A - 02", and with no cage
      ' name the result is "ITEM  02".
      If sTubeCageName = "" Then sSplit = "ITEM  " Else sSplit = "ITEM  " & sTubeCageName & " - "
      ' Item is indexed 0 to 6, so Key must not exceed 6.
      For j = 1 To Key
        ' Not (j <> Key) is True only for the last view, so iLastIdx is -1 for j = Key and 0 for
        ' every other view.
        iLastIdx = CShort(Not j <> Key)
        ' Item(j) chooses the view: 0 gives an intermediate support plate, 1 and 2 give a baffle
        ' layout with iFirstIdx -1 or 0, and any other value gives a full support plate.
        If Item(j) = 0 Then
          'Draw only supportplate
          sTubeCage = sSplit & j.ToString("00")
          IntermediateSupportPlate(TubePosOffSet, sTubeCage, ExchBaffles.BaffleType, ExchBaffles.Cut, ExchBaffles.BaffleToShellClearance, BaffleOri, ExchBaffles.Thickness, ExchBaffles.Diameter, InletLeft, ExchTubes.TubePitch, ExchTubes.TubeLayout, ExchBaffles.TubeHoleDiameter, ExchTubes.NumberOfTubes, TubeXPosition, TubeYPosition, ExchBaffles.NumberOfTierods, colTierods, colBundleRunners, colSealingStrips, ExchBaffles.TierodDiameter, iLastIdx, iAddon, rWidth)

        ElseIf Item(j) = 1 Then
          If ExchBaffles.BaffleType = eBaffleType.bSingleSeg Then
            'Single Seg layout
            iFirstIdx = -1 : sTubeCage = sSplit & j.ToString("00")
            SingleSegBaffles(iFirstIdx, TubePosOffSet, sTubeCage, ExchTubes.TubePitch, ExchTubes.TubeLayout,
                             ExchBaffles.Cut,
                             ExchBaffles.BaffleToShellClearance, BaffleOri, ExchBaffles.Thickness, ExchBaffles.Diameter,
                             ExchBaffles.TubeHoleDiameter, ExchTubes.NumberOfTubes, TubeXPosition, TubeYPosition, ExchBaffles.NumberOfTierods,
                             colTierods,
                             colBundleRunners, colSealingStrips, bAnyInletAsymmetricNozzles, ExchBaffles.TierodDiameter, InletLeft, iLastIdx, iAddon, rWidth)
          Else
            'Double Seg layout
            iFirstIdx = -1 : sTubeCage = sSplit & j.ToString("00")
            DoubleSegBaffles(iFirstIdx, TubePosOffSet, sTubeCage, ExchTubes.TubePitch, ExchTubes.TubeLayout, ExchBaffles.Cut,
                             ExchBaffles.InnerCut, ExchBaffles.BaffleToShellClearance, BaffleOri, ExchBaffles.Thickness,
                             ExchBaffles.Diameter, ExchBaffles.TubeHoleDiameter, ExchTubes.NumberOfTubes, TubeXPosition, TubeYPosition, ExchBaffles.NumberOfTierods, colTierods,
                              colBundleRunners, colSealingStrips, ExchBaffles.TierodDiameter, InletLeft, iLastIdx, iAddon, rWidth)
          End If
        ElseIf Item(j) = 2 Then
          If ExchBaffles.BaffleType = eBaffleType.bSingleSeg Then
            'Single Seg layout
            iFirstIdx = 0 : sTubeCage = sSplit & j.ToString("00")
            SingleSegBaffles(iFirstIdx, TubePosOffSet, sTubeCage, ExchTubes.TubePitch, ExchTubes.TubeLayout,
                              ExchBaffles.Cut,
                              ExchBaffles.BaffleToShellClearance, BaffleOri, ExchBaffles.Thickness, ExchBaffles.Diameter,
                              ExchBaffles.TubeHoleDiameter, ExchTubes.NumberOfTubes, TubeXPosition, TubeYPosition, ExchBaffles.NumberOfTierods,
                              colTierods,
                              colBundleRunners, colSealingStrips, bAnyInletAsymmetricNozzles, ExchBaffles.TierodDiameter, InletLeft, iLastIdx, iAddon, rWidth)
          Else
            'Double Seg layout
            iFirstIdx = 0 : sTubeCage = sSplit & j.ToString("00")
            DoubleSegBaffles(iFirstIdx, TubePosOffSet, sTubeCage, ExchTubes.TubePitch, ExchTubes.TubeLayout, ExchBaffles.Cut,
                             ExchBaffles.InnerCut, ExchBaffles.BaffleToShellClearance, BaffleOri, ExchBaffles.Thickness,
                             ExchBaffles.Diameter, ExchBaffles.TubeHoleDiameter, ExchTubes.NumberOfTubes, TubeXPosition, TubeYPosition, ExchBaffles.NumberOfTierods, colTierods,
                             colBundleRunners, colSealingStrips, ExchBaffles.TierodDiameter, InletLeft, iLastIdx, iAddon, rWidth)
          End If
        Else
          ' this section draws a full support plate.
          sTubeCage = sSplit & j.ToString("00")
          FullSupportPlate(TubePosOffSet, sTubeCage, ExchBaffles.Thickness, ExchBaffles.Diameter, InletLeft, ExchTubes.TubePitch, ExchTubes.TubeLayout, ExchBaffles.TubeHoleDiameter, ExchTubes.NumberOfTubes, TubeXPosition, TubeYPosition,
                            ExchBaffles.NumberOfTierods, colTierods, colBundleRunners, colSealingStrips, ExchBaffles.TierodDiameter, iLastIdx, iAddon)
        End If
        TubePosOffSet = TubePosOffSet + 3 * BaffRadius
      Next j

      ' Fonts created for the plate views are released outside DXF output, after the stock font is
      ' reselected so none of them is still selected.
      If Details.DXF = False Then
        Details.Drawing.ObjectSelect(Details.Pens.AnyFont)
        Details.Drawing.ObjectDelete(Font50)
        Details.Drawing.ObjectDelete(Font10)
        Details.Drawing.ObjectDelete(Font90)
      End If
    End If
    If Details.DXF = False Then
      Details.Drawing.ObjectSelect(Details.Pens.AnyFont)
      Details.Drawing.ObjectDelete(Font20)
      Details.Drawing.ObjectDelete(Font100)
      Details.Drawing.ObjectDelete(Font150)
    End If
    ' DXF output is always closed. A named metafile is closed and its handle deleted, so 0 is
    ' returned. An unnamed one stays open and its CreateFile handle is returned.
    If Details.DXF Then
      t = Details.Drawing.CloseFile()
      System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
    Else
      If sMetaFileName <> Nothing Then
        t = Details.Drawing.CloseFile()
      Else
        t = l
      End If
      System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
      If sMetaFileName <> Nothing Then
        Details.Drawing.DeleteFile(t)
        t = 0
      End If
      ' Reports left and top in elements 1 and 2, and width and height in 3 and 4. Abs keeps the
      ' sizes positive whichever way the axes run. For example, top 800 and bottom 0 give a height
      ' of 800.
      sSize(2) = stTop : sSize(1) = sLeft
      sSize(4) = Math.Abs(stTop - sBottom) : sSize(3) = Math.Abs(sRight - sLeft)
    End If

    Return t

  End Function
End Module
