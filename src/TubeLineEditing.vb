' Edits the tube layout of an exchanger drawing, which is held in two places: the drawing's
' colTubeLines and colPassRegions lists, and the exchanger model reached through DBSys2Exchanger,
' where positions are the drawing values divided by 1000. The public actions add or delete whole
' lines, add or delete single tubes, and turn tubes into tie rods. Each one validates against the
' outer tube limit, the tube region and the other passes, then edits colTubeLines, recomputes pass
' limits and copies lines and limits into the model before setting TubeCountChanged and
' TubeLayoutDataChanged. When UTubeType isn't UType1, lines sharing a nonzero Identifier form
' pairs, and adds and deletes of lines and tubes are repeated on the partner line.
Imports System.Math
Module TubeLineEditing
#Region "Variables"
    Private Const fpi As Double = 3.14159265358979
#End Region

#Region "Add / Delete tube lines"

    ''' <summary>
    ''' Adds a new line one LinePitch above (rows) or right of (columns) the clicked line, and for a
    ''' paired line a matching new line beside the partner. Both space checks run before anything is
    ''' inserted, so a refusal on either side leaves colTubeLines unchanged. Only the later
    ''' outer-limit test on the partner line's start can undo the first insert. The function value
    ''' is never assigned, so callers always get 0.
    ''' </summary>
    Public Function AddLineTopRight(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
        Dim iPass As Short = TubeLine.TubePass
        Dim XS As Single = TubeLine.X1
        Dim YS As Single = TubeLine.Y1
        Dim XS1 As Single
        Dim YS1 As Single
        Dim TubePitch As Single
        Dim TubeSpace As Single
        Dim TubeDiam As Single
        Dim TL As SPTubeLine
        Dim iPass2 As Short
        Dim XS2 As Single
        Dim YS2 As Single
        Dim XS1_2 As Single
        Dim YS1_2 As Single
        Dim CheckInOTL As Boolean
        Dim CheckTubeRows As Boolean

        With SpUserControl.DataSource.ExchTubes
            TubePitch = .TubeLinePitch
            ' TubeDiam is converted to model units here because CheckIfSpaceForTubeLine hands it
            ' to CheckOverlap, which compares against the model's pass limits, not drawing
            ' coordinates.
            TubeDiam = .TubeDiameter / 1000
            ' When TubeLayout is 90, the new line starts one full TubePitch beyond each end of the
            ' clicked line; any other layout uses half a pitch, giving a staggered row. Example:
            ' pitch 25 at a non-90 layout gives TubeSpace 12.5, so a line from X 0 to 100 seeds a
            ' new row from -12.5 to 112.5 before ends outside the outer tube limit are walked
            ' inward.
            If .TubeLayout = 90 Then
                TubeSpace = .TubePitch
            Else
                TubeSpace = 0.5 * .TubePitch
            End If

            ' XS and YS enter as the clicked line's first end and come back, together with XS1 and
            ' YS1, as the two ends of the new line. The last argument True shifts by +LinePitch.
            ' The call may show message boxes and ask the user to confirm.
            CheckInOTL = CheckIfSpaceForTubeLine(X, Y, SpUserControl, TubeLine, iPass, TubeDiam, TubePitch,
                                                 TubeSpace, XS, YS, XS1, YS1, True)
            CheckTubeRows = True

            Dim CheckIdentifier As Short = TubeLine.Identifier
            Dim otherTubeLine As SPTubeLine
            ' The condition holds only for a nonzero Identifier with UTubeType other than UType1:
            ' the comparison yields True (-1) or False (0), so the bitwise And gives the
            ' identifier itself or zero. CheckTubeRows is reset to False so that a paired line
            ' whose partner can't be found adds nothing at all.
            If CheckIdentifier And .UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 Then
                CheckTubeRows = False
                otherTubeLine = Nothing
                ' The partner is a line with the same Identifier but different end coordinates; if
                ' several match, the last one in list order wins.
                For Each TL In SpUserControl.DataSource.colTubeLines
                    If TL.Identifier = CheckIdentifier And Not TubeLine1EqualsTubeLine2(TL, TubeLine) Then
                        otherTubeLine = TL
                    End If
                Next
                If Not otherTubeLine Is Nothing Then
                    iPass2 = otherTubeLine.TubePass
                    XS2 = otherTubeLine.X1
                    YS2 = otherTubeLine.Y1
                    ' And binds tighter than Or, so this reads (row and UType3) or (column and
                    ' UType2). In those two combinations the partner's new line is checked with
                    ' False, the opposite direction to the clicked line; in every other
                    ' combination it goes the same way (True).
                    If .TubeLineOrientation = eTubeLineOrientation.lTLRow And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType3 Or (.TubeLineOrientation = eTubeLineOrientation.lTLColumn And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType2) Then
                        CheckTubeRows = CheckIfSpaceForTubeLine(X, Y, SpUserControl, otherTubeLine, iPass2, TubeDiam,
                                                                        TubePitch,
                                                                        TubeSpace, XS2, YS2, XS1_2, YS1_2, False)
                    Else
                        CheckTubeRows = CheckIfSpaceForTubeLine(X, Y, SpUserControl, otherTubeLine, iPass2, TubeDiam,
                                                                        TubePitch,
                                                                        TubeSpace, XS2, YS2, XS1_2, YS1_2, True)
                    End If
                End If
            End If
        End With
        Dim NewIdentifier As Short
        ' The identifier is taken once, before either insert, so the new line and the partner's
        ' new line share it and pair with each other, not with the clicked pair.
        NewIdentifier = GetNextIdentifier(SpUserControl)
        If CheckInOTL And CheckTubeRows Then '- OK there is space
            TL = New SPTubeLine '- Update TB with new tubeline
            TL.ExchTubes = SpUserControl.DataSource.ExchTubes
            TL.Identifier = NewIdentifier
            With SpUserControl.DataSource
                ' Rows keep Y fixed and span XS to XS1; columns keep X fixed and span YS to YS1.
                Select Case .ExchTubes.TubeLineOrientation
                    Case eTubeLineOrientation.lTLRow
                        TL.Y1 = YS
                        TL.Y2 = YS
                        TL.X1 = XS
                        TL.X2 = XS1
                    Case eTubeLineOrientation.lTLColumn
                        TL.X1 = XS
                        TL.X2 = XS
                        TL.Y1 = YS
                        TL.Y2 = YS1
                End Select
                Dim isInPassLimits As Boolean
                Dim isInOTL As Boolean
                Dim x1val As Single
                Dim y1val As Single
                x1val = TL.X1
                y1val = TL.Y1
                ' Only the new line's first end is re-tested against the outer tube limit here;
                ' CheckIfSpaceForTubeLine has already walked both ends inside it.
                isInOTL = CheckTubeInOTL(x1val, y1val, SpUserControl)
                isInPassLimits = isInOTL
                If isInPassLimits Then
                    TL.TubePass = iPass
                    ' FindLastTubeLineInPass returns the 1-based position of the pass's last line,
                    ' which is also the 0-based index just after it, so Insert keeps the pass's
                    ' lines together. With passes [1,1,2,2,3] and iPass 2 it returns 4, placing
                    ' the new line between the second pass-2 line and the pass-3 line. For a pass
                    ' with no lines it returns 0 and the line goes to the front.
                    Dim k As Short = FindLastTubeLineInPass(SpUserControl.DataSource.colTubeLines, iPass)
                    '- Update TB with new tubeline
                    SpUserControl.DataSource.colTubeLines.Insert(k, TL)
                    ' The order matters. Limits are first recomputed from colTubeLines,
                    ' UpdatePassRegions then copies them to the model, and UpdateTubeLineData
                    ' rewrites the model lines. Only after that does CountTotalTubes run, because
                    ' it reads the model rather than colTubeLines.
                    UpdatePassRegionLimits(iPass, SpUserControl)
                    UpdatePassRegions(SpUserControl)
                    UpdateTubeLineData(SpUserControl)
                    SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
                    SpUserControl.TubeLayoutDataChanged = True

                Else
                    MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                    GoTo Tubelineexit
                End If
            End With
        End If
        ' This block adds the partner's new line. It re-tests UTubeType and the clicked identifier
        ' instead of checking whether the first insert happened. That first insert has always run
        ' when CheckInOTL and CheckTubeRows are both True, because a failed start test jumps past
        ' this block.
        If CheckInOTL And TubeLine.Identifier <> 0 And SpUserControl.DataSource.ExchTubes.UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 Then
            If CheckTubeRows Then '- OK there is space
                Dim TL2 As New SPTubeLine '- Update TB with new tubeline
                TL2.ExchTubes = SpUserControl.DataSource.ExchTubes
                TL2.Identifier = NewIdentifier
                With SpUserControl.DataSource
                    Select Case .ExchTubes.TubeLineOrientation
                        Case eTubeLineOrientation.lTLRow
                            TL2.Y1 = YS2
                            TL2.Y2 = YS2
                            TL2.X1 = XS2
                            TL2.X2 = XS1_2
                        Case eTubeLineOrientation.lTLColumn
                            TL2.X1 = XS2
                            TL2.X2 = XS2
                            TL2.Y1 = YS2
                            TL2.Y2 = YS1_2
                    End Select
                    Dim XS2val As Single
                    Dim YS2val As Single
                    Dim isInPassLimits2 As Boolean
                    Dim isInOTL2 As Boolean
                    ' The variable names are swapped, but X1 is still passed as the X argument and
                    ' Y1 as the Y argument, so the partner line's start is tested in normal order.
                    YS2val = TL2.X1
                    XS2val = TL2.Y1
                    isInOTL2 = CheckTubeInOTL(YS2val, XS2val, SpUserControl)
                    isInPassLimits2 = isInOTL2
                    If isInPassLimits2 Then
                        TL2.TubePass = iPass2
                        '- Update TB with new tubeline
                        Dim l As Short = FindLastTubeLineInPass(SpUserControl.DataSource.colTubeLines, iPass2)
                        SpUserControl.DataSource.colTubeLines.Insert(l, TL2)
                        UpdatePassRegionLimits(iPass2, SpUserControl)
                        UpdatePassRegions(SpUserControl)
                        UpdateTubeLineData(SpUserControl)
                        SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
                        SpUserControl.TubeLayoutDataChanged = True
                    Else
                        MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                        ' Removing the first new line again keeps pairs complete: either both new
                        ' lines exist or neither does.
                        RemoveTubeLine(SpUserControl, TL)
                    End If
                End With
            End If
        End If
Tubelineexit:
    End Function
    ''' <summary>
    ''' Takes the tube at the lower-coordinate end off the line by moving that end one TubePitch
    ''' toward the other end, then places a tie rod where the tube was. Example: a row from X 0 to
    ''' 100 with pitch 25 gets a tie rod at X 0 and becomes 25 to 100. When both ends are equal, the
    ''' second end is the one moved, so a one-tube row ends with X2 one pitch past X1.
    ''' </summary>
    Public Function ConvertTubeBottomLeft(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
        Dim XT As Single
        Dim YT As Single
        With TubeLine
            Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                Case eTubeLineOrientation.lTLRow
                    YT = .Y1
                    ' The lower end is found by comparing the two ends, since a line may be stored
                    ' with either end first.
                    If .X1 < .X2 Then
                        XT = .X1
                        .X1 = .X1 + SpUserControl.DataSource.ExchTubes.TubePitch
                    Else
                        XT = .X2
                        .X2 = .X2 + SpUserControl.DataSource.ExchTubes.TubePitch
                    End If
                Case eTubeLineOrientation.lTLColumn
                    XT = .X1
                    If .Y1 < .Y2 Then
                        YT = .Y1
                        .Y1 = .Y1 + SpUserControl.DataSource.ExchTubes.TubePitch
                    Else
                        YT = .Y2
                        .Y2 = .Y2 + SpUserControl.DataSource.ExchTubes.TubePitch
                    End If
            End Select
        End With
        UpdateTubeLineData(SpUserControl)
        AddTieRodAtXY(SpUserControl, XT, YT)
    End Function
    ''' <summary>
    ''' Deletes the clicked line and, for a paired line, its partner; if the clicked line is the
    ''' only line in its pass, the delete is refused with a message. The partner search runs after
    ''' the clicked line is removed, so the first remaining line with the identifier is the partner.
    ''' t starts at -1 and takes the partner's pass number only when a partner is removed, so the
    ''' second limit update happens only then.
    ''' </summary>
    Public Function DeleteLine(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
        Dim iPass As Short
        Dim XT As Single
        Dim t As Short
        If CheckForLastTubeLine(SpUserControl, TubeLine) Then
            MsgBox("Tube pass must contain at least one tubeline", MsgBoxStyle.OkOnly, "Aspen EDR")
        Else
            iPass = TubeLine.TubePass
            t = -1
            Dim Identifier1 As Short = TubeLine.Identifier
            RemoveTubeLine(SpUserControl, TubeLine) '- Remove from screen & TB
            If Identifier1 And SpUserControl.DataSource.ExchTubes.UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 Then
                Dim otherTubeLine As SPTubeLine
                ' Exit For right after RemoveTubeLine is needed: the removal changes colTubeLines,
                ' and continuing a For Each over a List after it changes throws
                ' InvalidOperationException.
                For Each otherTubeLine In SpUserControl.DataSource.colTubeLines
                    If otherTubeLine.Identifier = Identifier1 Then
                        t = otherTubeLine.TubePass
                        RemoveTubeLine(SpUserControl, otherTubeLine) '- Remove from screen & TB
                        Exit For
                    End If
                Next
            End If
            XT = SpUserControl.DataSource.ExchTubes.TubeLinePitch
            ' Both affected passes have their limits recomputed before UpdatePassRegions copies
            ' every pass into the model and the model lines and tube count are refreshed.
            UpdatePassRegionLimits(iPass, SpUserControl)
            If t > 0 Then UpdatePassRegionLimits(t, SpUserControl)
            UpdatePassRegions(SpUserControl)
            UpdateTubeLineData(SpUserControl)
            SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
            SpUserControl.TubeLayoutDataChanged = True
        End If
    End Function
    ''' <summary>
    ''' Deletes the tube nearest to (X, Y) on the clicked line, returning its centre in XT and YT;
    ''' for a paired line, the matching tube on the partner is deleted too. Returns False, changing
    ''' nothing, only when the clicked line is its pass's last line and holds a single tube.
    ''' TubeLine is passed ByRef down to DeleteTubeAtXY, which may set it to Nothing, so the
    ''' caller's variable can be Nothing afterwards.
    ''' </summary>
    Public Function DeleteTube(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine, ByRef XT As Single, ByRef YT As Single) As Boolean
        Dim XOther As Single
        Dim XTOther As Single
        Dim YTOther As Single
        Dim YOther As Single
        Dim PairIdentifier1 As Short
        Dim PairIdentifier2 As Short
        Dim s As Short
        Dim t As Short
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        With TubeLine
            ' The ends are copied first because DeleteTubeAtXY may move an end or replace the
            ' whole line, while the partner offset below must be measured against the line as it
            ' was clicked.
            X1 = .X1
            X2 = .X2
            Y1 = .Y1
            Y2 = .Y2
        End With
        With SpUserControl.DataSource.ExchTubes
            If Not CheckForLastTubeInPass(SpUserControl, TubeLine) Then
                Dim Identifier1 As Short = TubeLine.Identifier
                ' When the line is split, s and t receive the identifiers given to its two halves;
                ' when an end is trimmed or the line is removed, they are left as they were.
                DeleteTubeAtXY(X, Y, SpUserControl, TubeLine, XT, YT, s, t)
                If Identifier1 And .UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 Then
                    Dim OTLArray As Boolean
                    ' In the row-UType3 and column-UType2 combinations, the partner's halves take
                    ' s and t in the same order. Otherwise they are swapped, so the partner's
                    ' first-end half pairs with the clicked line's second-end half, matching the
                    ' mirrored offsets computed below.
                    If .TubeLineOrientation = eTubeLineOrientation.lTLRow And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType3 Or (.TubeLineOrientation = eTubeLineOrientation.lTLColumn And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType2) Then
                        OTLArray = True
                        PairIdentifier1 = s
                        PairIdentifier2 = t
                    Else
                        OTLArray = False
                        PairIdentifier1 = t
                        PairIdentifier2 = s
                    End If
                    Dim TubeLine2 As SPTubeLine = Nothing
                    For Each TubeLine1 As SPTubeLine In SpUserControl.DataSource.colTubeLines
                        ' If DeleteTubeAtXY removed or split the clicked line, TubeLine is Nothing
                        ' here and any line with the old identifier is taken as the partner.
                        ' Otherwise the clicked line is excluded by its current coordinates. After
                        ' a split the halves carry other identifiers, so only the partner still
                        ' holds Identifier1.
                        If TubeLine IsNot Nothing Then
                            If TubeLine1.Identifier = Identifier1 And Not TubeLine1EqualsTubeLine2(TubeLine1, TubeLine) Then
                                TubeLine2 = TubeLine1
                            End If
                        Else
                            If TubeLine1.Identifier = Identifier1 Then
                                TubeLine2 = TubeLine1
                            End If
                        End If
                    Next
                    If Not TubeLine2 Is Nothing Then

                        ' The partner's tube is located at the same distance from an end as the
                        ' click. Example: a clicked row from X 0 to 100 clicked at X 25 is nearer
                        ' X1, so the same-direction case uses partner.X1 + 25 and the mirrored
                        ' case uses partner.X2 - 25. A click exactly halfway is measured from the
                        ' second end.
                        If OTLArray Then
                            If .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType3 Then
                                ' In the same-direction branch, UType3 can only come with rows, so
                                ' the offset runs along X from the matching end.
                                If Abs(X - X1) < Abs(X - X2) Then
                                    XOther = TubeLine2.X1 + Abs(X - X1)
                                Else
                                    XOther = TubeLine2.X2 - Abs(X - X2)
                                End If
                                DeleteTubeAtXY(XOther, (TubeLine2.Y1), SpUserControl, TubeLine2, XTOther, YTOther, s, t, PairIdentifier1, PairIdentifier2)
                            Else
                                ' Here the combination is column with UType2, so the offset runs
                                ' along Y from the matching end.
                                If Abs(Y - Y1) < Abs(Y - Y2) Then
                                    YOther = TubeLine2.Y1 + Abs(Y - Y1)
                                Else
                                    YOther = TubeLine2.Y2 - Abs(Y - Y2)
                                End If
                                DeleteTubeAtXY((TubeLine2.X1), YOther, SpUserControl, TubeLine2, XTOther, YTOther, s, t, PairIdentifier1, PairIdentifier2)
                            End If
                        Else
                            ' Outside the same-direction combinations, UType2 can only come with
                            ' rows, so this offset runs along X and is mirrored: the distance from
                            ' the clicked line's first end is measured back from the partner's
                            ' second end.
                            If .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType2 Then
                                If Abs(X - X1) < Abs(X - X2) Then
                                    XOther = TubeLine2.X2 - Abs(X - X1)
                                Else
                                    XOther = TubeLine2.X1 + Abs(X - X2)
                                End If
                                DeleteTubeAtXY(XOther, (TubeLine2.Y1), SpUserControl, TubeLine2, XTOther, YTOther, s, t, PairIdentifier1, PairIdentifier2)
                            Else
                                ' Every remaining combination measures along Y, also mirrored
                                ' between the two lines' ends.
                                If Abs(Y - Y1) < Abs(Y - Y2) Then
                                    YOther = TubeLine2.Y2 - Abs(Y - Y1)
                                Else
                                    YOther = TubeLine2.Y1 + Abs(Y - Y2)
                                End If
                                DeleteTubeAtXY((TubeLine2.X1), YOther, SpUserControl, TubeLine2, XTOther, YTOther, s, t, PairIdentifier1, PairIdentifier2)
                            End If
                        End If
                    End If
                End If
                DeleteTube = True
            Else
                DeleteTube = False
            End If

        End With
    End Function
    ''' <summary>
    ''' Mirror of ConvertTubeBottomLeft: the higher-coordinate end moves one TubePitch inward and a
    ''' tie rod takes its old position. Example: a column from Y 0 to 100 with pitch 25 gets a tie
    ''' rod at Y 100 and becomes 0 to 75. With equal ends the second end moves, leaving Y2 one pitch
    ''' below Y1.
    ''' </summary>
    Public Function ConvertTubeTopRight(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
        Dim XTT As Single
        Dim YTT As Single
        With TubeLine
            Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                Case eTubeLineOrientation.lTLRow
                    YTT = .Y1
                    If .X1 > .X2 Then
                        XTT = .X1
                        .X1 = .X1 - SpUserControl.DataSource.ExchTubes.TubePitch
                    Else
                        XTT = .X2
                        .X2 = .X2 - SpUserControl.DataSource.ExchTubes.TubePitch
                    End If
                Case eTubeLineOrientation.lTLColumn
                    XTT = .X1
                    If .Y1 > .Y2 Then
                        YTT = .Y1
                        .Y1 = .Y1 - SpUserControl.DataSource.ExchTubes.TubePitch
                    Else
                        YTT = .Y2
                        .Y2 = .Y2 - SpUserControl.DataSource.ExchTubes.TubePitch
                    End If
            End Select
        End With
        UpdateTubeLineData(SpUserControl)
        AddTieRodAtXY(SpUserControl, XTT, YTT)
    End Function
    ''' <summary>
    ''' Toggles the clicked line's highlight through _ISPDrawSpecial, redraws, opens the tube line
    ''' data editor and marks a spreadsheet column. The column is the 1-based list position of the
    ''' last line whose four coordinates match within 0.0001 and whose pass equals the clicked one.
    ''' It stays 0 when nothing matches. Calling this twice clears the highlight again.
    ''' </summary>
    Public Function ViewTubeLineData(ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine, ByRef SetplanPicture As BelneLia.EDR.Drawing.DrawingBox, ByRef SetplanParent As System.Windows.Controls.UserControl, ByRef X As Single, ByRef Y As Single) As Integer
        With CType(TubeLine, _ISPDrawSpecial)
            .Highlight = Not .Highlight
        End With
        SpUserControl.Display(0)

        Dimensions.Display_TubeLayout_DataEditor(STDrawings.TubeLayoutCategory.tlTubeLines, SpUserControl, SetplanPicture, SetplanParent, X, Y)
        Dim j As Short
        Dim LineIndex As Integer
        Dim otherTubeLine As SPTubeLine
        j = 0
        LineIndex = 0
        For Each otherTubeLine In SpUserControl.DataSource.colTubeLines
            j = j + 1
            If System.Math.Abs(otherTubeLine.X1 - TubeLine.X1) < 0.0001 And System.Math.Abs(otherTubeLine.X2 - TubeLine.X2) < 0.0001 And System.Math.Abs(otherTubeLine.Y1 - TubeLine.Y1) < 0.0001 And System.Math.Abs(otherTubeLine.Y2 - TubeLine.Y2) < 0.0001 And otherTubeLine.TubePass = TubeLine.TubePass Then
                LineIndex = j
            End If
        Next
        UpgradeSupport.HighlightSpreadsheetColumn(SetplanParent, STDrawings.TubeLayoutCategory.tlTubeLines, LineIndex)
    End Function
    ''' <summary>
    ''' Rebuilds each pass region's TubeLine sub-group in the model from colTubeLines, writing both
    ''' ends divided by 1000 and the identifier. Lines are numbered per pass in list order, so model
    ''' line j of pass i is the j-th list entry whose TubePass is i; TubePass values must therefore
    ''' match the model's 1-based pass numbers. Example: a list line from (0, 50) to (100, 50) is
    ''' stored as (0, 0.05) to (0.1, 0.05).
    ''' </summary>
    Private Function UpdateTubeLineData(ByRef SpUserControl As STDrawings) As Integer

        With SpUserControl.DBSys2Exchanger.TubeBundle.PassRegion
            Dim TotalPasses As Short = .Count
            Dim i As Short
            Dim j As Short
            Dim otherPassRegion As ATVDB2Exchanger.PassRegion
            Dim otherTubeLine As SPTubeLine
            Dim TL As ATVDB2Exchanger._TubeLines
            For i = 1 To TotalPasses
                otherPassRegion = .Item(i)
                TL = .Item(i).TubeLine
                j = 0
                For Each otherTubeLine In SpUserControl.DataSource.colTubeLines
                    If otherTubeLine.TubePass = i Then
                        j = j + 1
                        ' The sub-group count is raised to j before Item(j) is written, growing
                        ' one line at a time as matching lines are found.
                        Call otherPassRegion.SetSubGroupCount("TubeLine", j)
                        TL.Item(j).CentrePosition.Item(1).xValue = (otherTubeLine.X1 / 1000)
                        TL.Item(j).CentrePosition.Item(1).yValue = (otherTubeLine.Y1 / 1000)
                        TL.Item(j).CentrePosition.Item(2).xValue = (otherTubeLine.X2 / 1000)
                        TL.Item(j).CentrePosition.Item(2).yValue = (otherTubeLine.Y2 / 1000)
                        TL.Item(j).tubeLineIdentifier.Value = otherTubeLine.Identifier
                    End If
                Next
                ' Lines left over from before a delete or merge are dropped.
                Call otherPassRegion.SetSubGroupCount("TubeLine", j)
                TL = Nothing
            Next i
        End With
    End Function
    ''' <summary>
    ''' Copies impingement rod ends from the drawing's nozzles into the model, dividing by 1000.
    ''' Model nozzles and rods are 1-based, while colShellNozzles and each nozzle's rod arrays are
    ''' 0-based, hence j - 1 and i - 1. The model's rod count for each nozzle decides how many rods
    ''' are written, so the drawing nozzle must hold at least that many. Nozzles with no rods are
    ''' skipped.
    ''' </summary>
    Public Function UpdateImpingementRodData(ByRef SpUserControl As STDrawings) As Integer
        With SpUserControl.DBSys2Exchanger.HXShell.Nozzle
            Dim TotalNozzles As Short = .Count
            Dim ImpRodJ As Short
            Dim i As Short
            Dim j As Short
            Dim ImpRods As ATVDB2Exchanger._ImpingementRodLines
            Dim Nozzle1 As SPNozzle
            For j = 1 To TotalNozzles
                ImpRodJ = .Item(j).ImpingementRodLine.Count
                Nozzle1 = SpUserControl.DataSource.colShellNozzles.Item(j - 1)
                If ImpRodJ > 0 Then
                    ImpRods = .Item(j).ImpingementRodLine
                    For i = 1 To ImpRodJ
                        ImpRods.Item(i).CentrePosition.Item(1).x.Value = Nozzle1(i - 1) / 1000
                        ImpRods.Item(i).CentrePosition.Item(1).y.Value = Nozzle1.ImpingementRodLineY1(i - 1) / 1000
                        ImpRods.Item(i).CentrePosition.Item(2).x.Value = Nozzle1.ImpingementRodLineX2(i - 1) / 1000
                        ImpRods.Item(i).CentrePosition.Item(2).y.Value = Nozzle1.ImpingementRodLineY2(i - 1) / 1000
                    Next i
                    ImpRods = Nothing
                End If
            Next j
        End With
    End Function
    ''' <summary>
    ''' Writes one impingement rod's ends, divided by 1000. NozNum is 0-based. The word after the
    ''' first 19 characters of Identification must parse as the 1-based rod number within that
    ''' nozzle. A shorter string throws ArgumentOutOfRangeException, and non-numeric text throws
    ''' FormatException.
    ''' </summary>
    Public Function ModifyImpRodXY(ByRef SpUserControl As STDrawings, X1 As Integer, X2 As Integer, Y1 As Integer, Y2 As Integer, Identification As String, NozNum As Integer) As Integer
        Dim TubeID As String = Identification.Substring(19).Split(" "c)(0)
        Dim TubeNum As Integer = Integer.Parse(TubeID)
        ' Integer divided by Integer with / is floating-point division in Visual Basic, so an end
        ' at 1250 is stored as 1.25, not truncated. NozNum + 1 converts the 0-based nozzle number
        ' to the model's 1-based Item index, while TubeNum is used as already 1-based.
        SpUserControl.DBSys2Exchanger.HXShell.Nozzle.Item(NozNum + 1).ImpingementRodLine.Item(TubeNum).CentrePosition.Item(1).x.Value = X1 / 1000
        SpUserControl.DBSys2Exchanger.HXShell.Nozzle.Item(NozNum + 1).ImpingementRodLine.Item(TubeNum).CentrePosition.Item(2).x.Value = X2 / 1000
        SpUserControl.DBSys2Exchanger.HXShell.Nozzle.Item(NozNum + 1).ImpingementRodLine.Item(TubeNum).CentrePosition.Item(1).y.Value = Y1 / 1000
        SpUserControl.DBSys2Exchanger.HXShell.Nozzle.Item(NozNum + 1).ImpingementRodLine.Item(TubeNum).CentrePosition.Item(2).y.Value = Y2 / 1000
    End Function

    ''' <summary>
    ''' Writes each line's vibration tube entries into the model under the matching pass and line.
    ''' Lines are matched by their order within the pass, as in UpdateTubeLineData, and a line
    ''' beyond the model's current TubeLine count is skipped, so the model lines should be up to
    ''' date first. The TubeVibration count is set to the entry count, then entries are written in
    ''' the order Values enumerates them, with positions divided by 1000.
    ''' </summary>
    Public Function UpdateVibrationData(ByRef SpUserControl As STDrawings) As Integer
        With SpUserControl
            Dim i As Short
            Dim j As Short
            Dim m As Short
            For i = 1 To .DBSys2Exchanger.TubeBundle.PassRegion.Count
                With .DBSys2Exchanger.TubeBundle.PassRegion.Item(i)
                    j = 0

                    For Each otherTubeLine As SPTubeLine In SpUserControl.DataSource.colTubeLines

                        If otherTubeLine.TubePass = i Then

                            j = j + 1

                            If j <= .TubeLine.Count Then
                                With .TubeLine.Item(j)

                                    .SetSubGroupCount("TubeVibration", otherTubeLine.VibrationTubes.Count)

                                    m = 0

                                    For Each tubevibration As SPTubeVibration In otherTubeLine.VibrationTubes.Values
                                        m = m + 1
                                        With SpUserControl.DBSys2Exchanger.TubeBundle.PassRegion.Item(i).TubeLine.Item(j).TubeVibration.Item(m)
                                            .TubeLineNumber.Value = tubevibration.TubelineNumber
                                            .TubeLineIndex.Value = tubevibration.TubelineIndex
                                            .VibrationTubeIndex.Value = tubevibration.VibrationTubeIndex
                                            .VibrationIndicator.Value = tubevibration.VibrationIndicator
                                            .ResonanceIndicator.Value = tubevibration.ResonanceIndicator
                                            .CentrePosition.x.Value = tubevibration.TubelineX / 1000
                                            .CentrePosition.y.Value = tubevibration.TubelineY / 1000
                                        End With
                                    Next
                                End With
                            End If
                        End If
                    Next
                End With
            Next

        End With
    End Function

    ''' <summary>
    ''' Same walk as UpdateVibrationData, for plugged tubes. Within each pass, the j-th line in list
    ''' order maps to model line j, and lines beyond the model count are skipped. The TubePlugged
    ''' count is set to the number of entries, and each entry's line number, index and position
    ''' (divided by 1000) are copied in enumeration order.
    ''' </summary>
    Public Function UpdatePluggedData(ByRef SpUserControl As STDrawings) As Integer
        With SpUserControl
            Dim i As Short
            Dim j As Short
            Dim m As Short
            For i = 1 To .DBSys2Exchanger.TubeBundle.PassRegion.Count
                With .DBSys2Exchanger.TubeBundle.PassRegion.Item(i)
                    j = 0

                    For Each otherTubeLine As SPTubeLine In SpUserControl.DataSource.colTubeLines

                        If otherTubeLine.TubePass = i Then

                            j = j + 1

                            If j <= .TubeLine.Count Then
                                With .TubeLine.Item(j)

                                    .SetSubGroupCount("TubePlugged", otherTubeLine.PluggedTubes.Count)

                                    m = 0

                                    For Each tubeplugged As SPTubePlugged In otherTubeLine.PluggedTubes.Values
                                        m = m + 1
                                        With SpUserControl.DBSys2Exchanger.TubeBundle.PassRegion.Item(i).TubeLine.Item(j).TubePlugged.Item(m)
                                            .TubeLineNumber.Value = tubeplugged.TubelineNumber
                                            .TubeLineIndex.Value = tubeplugged.TubelineIndex
                                            .CentrePosition.x.Value = tubeplugged.TubelineX / 1000
                                            .CentrePosition.y.Value = tubeplugged.TubelineY / 1000
                                        End With
                                    Next
                                End With
                            End If
                        End If
                    Next
                End With
            Next

        End With
    End Function

    ''' <summary>
    ''' Hands a freed tube position to TieRodEditing.AddTieRod for the conversion actions; always
    ''' returns 0.
    ''' </summary>
    Private Function AddTieRodAtXY(ByRef SpUserControl As STDrawings, ByRef XT As Single, ByRef YT As Single) As Integer
        TieRodEditing.AddTieRod(SpUserControl, XT, YT)
        Return 0
    End Function
    ''' <summary>
    ''' Removes the first line in colTubeLines whose four end coordinates match within 0.0001; pass
    ''' and identifier are not compared. K counts positions from 1, so RemoveAt takes K - 1. Nothing
    ''' is removed when no line matches. With no declared return type, the function returns Nothing.
    ''' </summary>
    Private Function RemoveTubeLine(ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine)
        Dim otherTubeLine As SPTubeLine
        Dim K As Short = 0
        With TubeLine
            For Each otherTubeLine In SpUserControl.DataSource.colTubeLines '- Remove from screen & TB
                K = K + 1
                If System.Math.Abs(otherTubeLine.X1 - .X1) < 0.0001 And System.Math.Abs(otherTubeLine.X2 - .X2) < 0.0001 And System.Math.Abs(otherTubeLine.Y1 - .Y1) < 0.0001 And System.Math.Abs(otherTubeLine.Y2 - .Y2) < 0.0001 Then
                    SpUserControl.DataSource.colTubeLines.RemoveAt(K - 1) '- Remove from screen & TB
                    ' Leaving the loop right after RemoveAt keeps the For Each from continuing
                    ' over a List that has just changed, which would throw
                    ' InvalidOperationException.
                    Exit For
                End If
            Next

        End With
    End Function
    ''' <summary>
    ''' Same flow as AddLineTopRight in the other direction: the new line goes one LinePitch below
    ''' (rows) or left of (columns) the clicked line. The partner is checked with True in the
    ''' row-UType3 and column-UType2 combinations and False otherwise, so, as in AddLineTopRight,
    ''' the partner's new line grows opposite to the clicked one in those combinations and the same
    ''' way in all others. The shared identifier, insertion order and undo are unchanged.
    ''' </summary>
    Public Function AddLineBottomLeft(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer

        Dim iPass As Short = TubeLine.TubePass
        Dim XS As Single = TubeLine.X1
        Dim YS As Single = TubeLine.Y1
        Dim XS1 As Single
        Dim YS1 As Single
        Dim TubePitch As Single
        Dim TubeSpace As Single
        Dim TubeDiam As Single
        Dim TL As SPTubeLine
        Dim iPass2 As Short
        Dim XS2 As Single
        Dim YS2 As Single
        Dim XS1_2 As Single
        Dim YS1_2 As Single
        Dim CheckInOTL As Boolean
        Dim CheckTubeRows As Boolean

        With SpUserControl.DataSource.ExchTubes
            TubePitch = .TubeLinePitch
            TubeDiam = .TubeDiameter / 1000
            If .TubeLayout = 90 Then
                TubeSpace = .TubePitch
            Else
                TubeSpace = 0.5 * .TubePitch
            End If

            ' False makes CheckIfSpaceForTubeLine expect the clicked line on the pass's low edge
            ' (YMin for rows, XMin for columns), asking for confirmation otherwise, and shift by
            ' -LinePitch.
            CheckInOTL = CheckIfSpaceForTubeLine(X, Y, SpUserControl, TubeLine, iPass, TubeDiam, TubePitch, TubeSpace, XS, YS, XS1, YS1, False)
            CheckTubeRows = True

            Dim CheckIdentifier As Short = TubeLine.Identifier
            Dim otherTubeLine As SPTubeLine
            If CheckIdentifier And .UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 Then
                CheckTubeRows = False
                otherTubeLine = Nothing
                For Each TL In SpUserControl.DataSource.colTubeLines
                    If TL.Identifier = CheckIdentifier And Not TubeLine1EqualsTubeLine2(TL, TubeLine) Then
                        otherTubeLine = TL
                    End If
                Next

                If Not otherTubeLine Is Nothing Then
                    iPass2 = otherTubeLine.TubePass
                    XS2 = otherTubeLine.X1
                    YS2 = otherTubeLine.Y1
                    If .TubeLineOrientation = eTubeLineOrientation.lTLRow And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType3 Or (.TubeLineOrientation = eTubeLineOrientation.lTLColumn And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType2) Then
                        CheckTubeRows = CheckIfSpaceForTubeLine(X, Y, SpUserControl, otherTubeLine, iPass2, TubeDiam, TubePitch, TubeSpace, XS2, YS2, XS1_2, YS1_2, True)
                    Else
                        CheckTubeRows = CheckIfSpaceForTubeLine(X, Y, SpUserControl, otherTubeLine, iPass2, TubeDiam, TubePitch, TubeSpace, XS2, YS2, XS1_2, YS1_2, False)
                    End If
                End If
            End If
        End With
        Dim NewIdentifier As Short
        NewIdentifier = GetNextIdentifier(SpUserControl)
        If CheckInOTL And CheckTubeRows Then '- OK there is space
            TL = New SPTubeLine '- Update TB with new tubeline
            TL.ExchTubes = SpUserControl.DataSource.ExchTubes
            TL.Identifier = NewIdentifier
            With SpUserControl.DataSource
                Select Case .ExchTubes.TubeLineOrientation
                    Case eTubeLineOrientation.lTLRow
                        TL.Y1 = YS
                        TL.Y2 = YS
                        TL.X1 = XS
                        TL.X2 = XS1
                    Case eTubeLineOrientation.lTLColumn
                        TL.X1 = XS
                        TL.X2 = XS
                        TL.Y1 = YS
                        TL.Y2 = YS1
                End Select

                Dim isInPassLimits As Boolean
                Dim isInOTL As Boolean
                Dim X1val As Single
                Dim y1val As Single
                X1val = TL.X1
                y1val = TL.Y1
                isInOTL = CheckTubeInOTL(X1val, y1val, SpUserControl)
                isInPassLimits = isInOTL
                If isInPassLimits Then
                    TL.TubePass = iPass
                    Dim k As Short = FindLastTubeLineInPass(SpUserControl.DataSource.colTubeLines, iPass)
                    '- Update TB with new tubeline
                    SpUserControl.DataSource.colTubeLines.Insert(k, TL)
                    UpdatePassRegionLimits(iPass, SpUserControl)
                    UpdatePassRegions(SpUserControl)
                    UpdateTubeLineData(SpUserControl)
                    SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
                    SpUserControl.TubeLayoutDataChanged = True
                Else
                    MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                    GoTo Tubelineexit
                End If
            End With
        End If
        If CheckInOTL And TubeLine.Identifier <> 0 And SpUserControl.DataSource.ExchTubes.UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 Then
            If CheckTubeRows Then '- OK there is space
                Dim TL2 As New SPTubeLine '- Update TB with new tubeline
                TL2.ExchTubes = SpUserControl.DataSource.ExchTubes
                TL2.Identifier = NewIdentifier
                With SpUserControl.DataSource
                    Select Case .ExchTubes.TubeLineOrientation
                        Case eTubeLineOrientation.lTLRow
                            TL2.Y1 = YS2
                            TL2.Y2 = YS2
                            TL2.X1 = XS2
                            TL2.X2 = XS1_2
                        Case eTubeLineOrientation.lTLColumn
                            TL2.X1 = XS2
                            TL2.X2 = XS2
                            TL2.Y1 = YS2
                            TL2.Y2 = YS1_2
                    End Select
                    Dim XS2val As Single
                    Dim YS2val As Single
                    Dim isInPassLimits2 As Boolean
                    Dim isInOTL2 As Boolean
                    YS2val = TL2.X1
                    XS2val = TL2.Y1
                    isInOTL2 = CheckTubeInOTL(YS2val, XS2val, SpUserControl)
                    isInPassLimits2 = isInOTL2
                    If isInPassLimits2 Then
                        TL2.TubePass = iPass2
                        '- Update TB with new tubeline
                        Dim l As Short = FindLastTubeLineInPass(SpUserControl.DataSource.colTubeLines, iPass2)
                        SpUserControl.DataSource.colTubeLines.Insert(l, TL2)
                        UpdatePassRegionLimits(iPass2, SpUserControl)
                        UpdatePassRegions(SpUserControl)
                        UpdateTubeLineData(SpUserControl)
                        SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
                        SpUserControl.TubeLayoutDataChanged = True
                    Else
                        MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                        RemoveTubeLine(SpUserControl, TL)
                    End If
                End With
            End If
        End If
Tubelineexit:
    End Function
    ''' <summary>
    ''' Returns True when a tube centred at (X, Y) fits. Its edges, half TubeDiameter from the
    ''' centre, must lie strictly inside the tube region rectangle, and its far edge must be within
    ''' half OuterTubeLimit plus 0.1 of the origin. All values are in drawing units, not model
    ''' units.
    ''' </summary>
    Private Function CheckTubeInOTL(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings) As Boolean
        Dim tdiam As Single
        Dim testX As Single
        Dim testY As Single
        Dim Offset As Single = 0.1
        Dim otldiam As Single
        Dim ang As Single
        CheckTubeInOTL = True
        tdiam = 0.5 * SpUserControl.DataSource.ExchTubes.TubeDiameter
        otldiam = 0.5 * SpUserControl.DataSource.ExchTubes.OuterTubeLimit
        If X - tdiam <= SpUserControl.DataSource.ExchTubes.TubeRegionXMin Then CheckTubeInOTL = False
        If X + tdiam >= SpUserControl.DataSource.ExchTubes.TubeRegionXMax Then CheckTubeInOTL = False
        If Y - tdiam <= SpUserControl.DataSource.ExchTubes.TubeRegionYMin Then CheckTubeInOTL = False
        If Y + tdiam >= SpUserControl.DataSource.ExchTubes.TubeRegionYMax Then CheckTubeInOTL = False
        If System.Math.Abs(X) > 0.0001 Then
            ' testX squared plus testY squared reduces to (r + tdiam) squared, where r is the
            ' centre's distance from the origin, since cos squared plus sin squared is 1. Example:
            ' TubeDiameter 20 and OuterTubeLimit 500 give tdiam 10 and otldiam 250. A centre at
            ' (120, 160) has r 200, so 210 passes; a centre at (150, 200) has r 250, so 260 fails.
            ang = System.Math.Atan(System.Math.Abs(Y / X))
            testX = (System.Math.Sqrt(X ^ 2 + Y ^ 2) + tdiam) * System.Math.Cos(ang)
            testY = (System.Math.Sqrt(X ^ 2 + Y ^ 2) + tdiam) * System.Math.Sin(ang)
            If testX ^ 2 + testY ^ 2 > (otldiam + Offset) ^ 2 Then CheckTubeInOTL = False
        Else
            ' With X near zero, Y / X is never formed; the test squares Y + tdiam directly.
            If (Y + tdiam) ^ 2 > (otldiam + Offset) ^ 2 Then CheckTubeInOTL = False
        End If
    End Function
    ''' <summary>
    ''' Copies every pass region's limits from colPassRegions, which is 0-based, into the model's
    ''' 1-based PassRegion items, dividing by 1000. colPassRegions must hold at least as many
    ''' entries as the model has passes.
    ''' </summary>
    Private Function UpdatePassRegions(ByRef SpUserControl As STDrawings) As Integer
        Dim i As Short
        With SpUserControl.DBSys2Exchanger.TubeBundle.PassRegion
            Dim totalPasses As Short = .Count
            For i = 1 To totalPasses
                '- UPDATE TB
                .Item(i).xMinValue() = SpUserControl.DataSource.colPassRegions.Item(i - 1).XMin / 1000
                .Item(i).xMaxValue() = SpUserControl.DataSource.colPassRegions.Item(i - 1).XMax / 1000
                .Item(i).yMaxValue() = SpUserControl.DataSource.colPassRegions.Item(i - 1).YMax / 1000
                .Item(i).yMinValue() = SpUserControl.DataSource.colPassRegions.Item(i - 1).YMin / 1000
            Next i
        End With
    End Function
    ''' <summary>
    ''' Extends the clicked line by one tube at the end CheckAddTube picks and, for a paired line,
    ''' extends the partner by one tube too. The change is kept only when both extensions fit. The
    ''' clicked line is changed before the partner is checked, then put back to its saved end if the
    ''' partner check fails or no partner is found. Afterwards, a line of the same pass touching the
    ''' new end is merged into each extended line.
    ''' </summary>
    Public Function AddTubeTopRight(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
        Dim TubePitch As Single = SpUserControl.DataSource.ExchTubes.TubePitch
        Dim passreg As SPPassRegion
        Dim onlyOneLine As Boolean
        Dim iPass As Short
        Dim XMin As Single
        Dim yMin As Single
        Dim XOrig As Single
        Dim YOrig As Single
        Dim M As Short
        Dim CheckAdd As Boolean
        ' M returns the line's running direction (-1 or 1), and XMin, yMin the new tube's centre.
        ' CheckAddTube shows its own message when that centre is outside the outer tube limit.
        CheckAdd = CheckAddTube(SpUserControl, TubeLine, TubePitch, M, XMin, yMin, True)
        Dim iPass2 As Short
        Dim XMin2 As Single
        Dim YMin2 As Single
        Dim M2 As Short
        Dim TubeLinearray As Boolean
        Dim TubeLine2 As SPTubeLine
        Dim otherTubeLine As SPTubeLine
        If CheckAdd Then
            With TubeLine
                iPass = .TubePass
                Select Case M
                    ' The saved end is the one UpdateTubeLineAndPassRegion overwrites for this M
                    ' with OneToOneMatch True: X1/Y1 when M is -1, X2/Y2 when M is 1.
                    Case Is = -1 : XOrig = .X1
                        YOrig = .Y1
                    Case Is = 1 : XOrig = .X2
                        YOrig = .Y2
                End Select
            End With
            UpdateTubeLineAndPassRegion(SpUserControl, TubeLine, M, True, XMin, yMin)
        End If
        With SpUserControl.DataSource.ExchTubes
            Dim CheckIdentifier As Short = TubeLine.Identifier
            onlyOneLine = True
            ' For a paired line, onlyOneLine drops to False and becomes True only when the partner
            ' is found and CheckAddTube accepts a tube on it; otherwise the clicked line is
            ' restored below.
            If CheckIdentifier And .UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 Then
                onlyOneLine = False
                otherTubeLine = Nothing
                For Each TubeLine2 In SpUserControl.DataSource.colTubeLines
                    If TubeLine2.Identifier = CheckIdentifier And Not TubeLine1EqualsTubeLine2(TubeLine2, TubeLine) Then
                        otherTubeLine = TubeLine2
                    End If
                Next

                If Not otherTubeLine Is Nothing Then
                    iPass2 = otherTubeLine.TubePass
                    ' The partner is checked with the same TopRight flag in the row-UType3 and
                    ' column-UType2 combinations and with the opposite flag otherwise.
                    ' TubeLinearray remembers which, so the partner's update and merge below use
                    ' the matching flag.
                    If .TubeLineOrientation = eTubeLineOrientation.lTLRow And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType3 Or (.TubeLineOrientation = eTubeLineOrientation.lTLColumn And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType2) Then
                        TubeLinearray = True
                        onlyOneLine = CheckAddTube(SpUserControl, otherTubeLine, TubePitch, M2, XMin2, YMin2, True)
                    Else
                        TubeLinearray = False
                        onlyOneLine = CheckAddTube(SpUserControl, otherTubeLine, TubePitch, M2, XMin2, YMin2, False)
                    End If
                End If
            End If
        End With
        If CheckAdd And Not onlyOneLine Then
            ' Restores the end saved above when the partner can't take a tube, so the pair isn't
            ' left with one line extended and the other not.
            Call UpdateTubeLineAndPassRegion(SpUserControl, TubeLine, M, True, XOrig, YOrig)
        End If
        If CheckAdd And onlyOneLine Then '- OK there is space
            If SpUserControl.DataSource.ExchTubes.UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 And Not otherTubeLine Is Nothing Then
                ' The partner is extended with OneToOneMatch equal to TubeLinearray, so the end
                ' moved on the partner agrees with the flag used when checking it.
                Call UpdateTubeLineAndPassRegion(SpUserControl, otherTubeLine, M2, TubeLinearray, XMin2, YMin2)
            End If
            ' CheckTubeLinesInPass looks for a line of the same pass whose near end now sits one
            ' pitch past the new tube and absorbs it. It must run after the extension, since it
            ' measures from the new centre in XMin, yMin.
            CheckTubeLinesInPass(SpUserControl, TubeLine, XMin, yMin, iPass, M, TubePitch, True)
            With SpUserControl.DataSource.ExchTubes
                If .UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 And Not otherTubeLine Is Nothing Then
                    If TubeLinearray Then
                        CheckTubeLinesInPass(SpUserControl, otherTubeLine, XMin2, YMin2, iPass2, M2, TubePitch, True)
                    Else
                        CheckTubeLinesInPass(SpUserControl, otherTubeLine, XMin2, YMin2, iPass2, M2, TubePitch, False)
                    End If
                End If
            End With
            UpdateTubeLineData(SpUserControl)
            ' Only the clicked line's pass limits are recomputed from its lines; the partner's
            ' pass keeps the widening applied by UpdateTubeLineAndPassRegion.
            UpdatePassRegionLimits(iPass, SpUserControl)
            UpdatePassRegions(SpUserControl)
            SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
            SpUserControl.TubeLayoutDataChanged = True

        End If
    End Function
    ''' <summary>
    ''' Mirror of AddTubeTopRight at the other end. CheckAddTube runs with TopRight False, the saved
    ''' end is X2/Y2 for M -1 and X1/Y1 for M 1, and UpdateTubeLineAndPassRegion gets OneToOneMatch
    ''' False so that the same end moves. Example: a row from X 0 to 100 with pitch 25 has M 1, the
    ''' new tube sits at X -25, and X1 becomes -25 once the partner also fits.
    ''' </summary>
    Public Function AddTubeBottomLeft(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
        Dim TubePitch As Single = SpUserControl.DataSource.ExchTubes.TubePitch
        Dim passreg As SPPassRegion
        Dim onlyOneLine As Boolean
        Dim iPass As Short
        Dim XMin As Single
        Dim yMin As Single
        Dim XOrig As Single
        Dim YOrig As Single
        Dim M As Short
        Dim CheckAdd As Boolean
        CheckAdd = CheckAddTube(SpUserControl, TubeLine, TubePitch, M, XMin, yMin, False)
        Dim iPass2 As Short
        Dim XMin2 As Single
        Dim YMin2 As Single
        Dim M2 As Short
        Dim TubeLinearray As Boolean
        Dim TubeLine2 As SPTubeLine
        Dim otherTubeLine As SPTubeLine
        If CheckAdd Then
            With TubeLine
                iPass = .TubePass
                Select Case M
                    Case Is = -1 : XOrig = .X2
                        YOrig = .Y2
                    Case Is = 1 : XOrig = .X1
                        YOrig = .Y1
                End Select
            End With
            UpdateTubeLineAndPassRegion(SpUserControl, TubeLine, M, False, XMin, yMin)
        End If
        With SpUserControl.DataSource.ExchTubes
            Dim CheckIdentifier As Short = TubeLine.Identifier
            onlyOneLine = True
            If CheckIdentifier And .UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 Then
                onlyOneLine = False
                otherTubeLine = Nothing
                For Each TubeLine2 In SpUserControl.DataSource.colTubeLines
                    If TubeLine2.Identifier = CheckIdentifier And Not TubeLine1EqualsTubeLine2(TubeLine2, TubeLine) Then
                        otherTubeLine = TubeLine2
                    End If
                Next
                If Not otherTubeLine Is Nothing Then
                    iPass2 = otherTubeLine.TubePass
                    ' The partner is checked with False in the row-UType3 and column-UType2
                    ' combinations and True otherwise. It is later updated with Not TubeLinearray
                    ' and merged with the same flag, so all three calls agree for the partner.
                    If .TubeLineOrientation = eTubeLineOrientation.lTLRow And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType3 Or (.TubeLineOrientation = eTubeLineOrientation.lTLColumn And .UTubeType = ATVDB2Exchanger.ExchangerPackage.UTubeType.UType2) Then
                        TubeLinearray = True
                        onlyOneLine = CheckAddTube(SpUserControl, otherTubeLine, TubePitch, M2, XMin2, YMin2, False)
                    Else
                        TubeLinearray = False
                        onlyOneLine = CheckAddTube(SpUserControl, otherTubeLine, TubePitch, M2, XMin2, YMin2, True)
                    End If
                End If
            End If
        End With
        If CheckAdd And Not onlyOneLine Then
            Call UpdateTubeLineAndPassRegion(SpUserControl, TubeLine, M, False, XOrig, YOrig)
        End If
        If CheckAdd And onlyOneLine Then '- OK there is space
            If SpUserControl.DataSource.ExchTubes.UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 And Not otherTubeLine Is Nothing Then
                Call UpdateTubeLineAndPassRegion(SpUserControl, otherTubeLine, M2, Not TubeLinearray, XMin2, YMin2)
            End If
            CheckTubeLinesInPass(SpUserControl, TubeLine, XMin, yMin, iPass, M, TubePitch, False)
            With SpUserControl.DataSource.ExchTubes
                If .UTubeType <> ATVDB2Exchanger.ExchangerPackage.UTubeType.UType1 And Not otherTubeLine Is Nothing Then
                    If TubeLinearray Then
                        CheckTubeLinesInPass(SpUserControl, otherTubeLine, XMin2, YMin2, iPass2, M2, TubePitch, False)
                    Else
                        CheckTubeLinesInPass(SpUserControl, otherTubeLine, XMin2, YMin2, iPass2, M2, TubePitch, True)
                    End If
                End If
            End With
            UpdateTubeLineData(SpUserControl)
            UpdatePassRegionLimits(iPass, SpUserControl)
            UpdatePassRegions(SpUserControl)
            SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
            SpUserControl.TubeLayoutDataChanged = True

        End If
    End Function
    ''' <summary>
    ''' Replaces the tube nearest the click with a tie rod, only when the model can create another
    ''' TieRod sub-group. DeleteTube removes the tube (and the partner's matching tube) and returns
    ''' its centre in XT, YT, where the tie rod is then added. No tie rod is added when DeleteTube
    ''' refuses the last tube of a pass.
    ''' </summary>
    Public Function ConvertTubeToTieRod(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
        Dim XT As Single
        Dim YT As Single
        Dim BArray As Boolean
        Dim TRods As ATVDB2Exchanger.TubeBundle = SpUserControl.DBSys2Exchanger.TubeBundle
        If TRods.CanCreateSubGroup("TieRod") Then
            BArray = DeleteTube(X, Y, SpUserControl, TubeLine, XT, YT)
            If BArray Then
                AddTieRodAtXY(SpUserControl, XT, YT)
            End If
        Else
            MsgBox("Reached limit (20) on number of possible tierods", MsgBoxStyle.OkOnly, "Aspen EDR")
        End If
    End Function
    ''' <summary>
    ''' Finds the tube on TubeLine nearest the click and deletes it in one of four ways: removing a
    ''' one-tube line, trimming the first end, trimming the second end, or splitting the line in two
    ''' around the tube. XT and YT return the deleted tube's centre. For a split, Identifier1 and
    ''' Identifier2 name the halves when given; otherwise the first half gets the next free
    ''' identifier and the second half one more.
    ''' </summary>
    Private Function DeleteTubeAtXY(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine, ByRef XT As Single, ByRef YT As Single, ByRef NewIdentifier1 As Short, ByRef NewIdentifier2 As Short, Optional ByRef Identifier1 As Object = Nothing, Optional ByRef Identifier2 As Object = Nothing) As Integer
        Dim iPass As Short
        Dim Orientation As mEnums.eTubeLineOrientation
        Dim TubePitch As Single
        Dim TubeDirection As Short
        Dim OldDistance As Single
        Orientation = SpUserControl.DataSource.ExchTubes.TubeLineOrientation
        TubePitch = SpUserControl.DataSource.ExchTubes.TubePitch
        OldDistance = 1.0E+10F
        Dim accuracy As Single = 0.0001
        Dim index As Integer = 1
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        With TubeLine
            X1 = .X1
            Y1 = .Y1
            Select Case Orientation
                Case eTubeLineOrientation.lTLRow
                    If .X1 > .X2 Then
                        TubeDirection = -1
                    Else
                        TubeDirection = 1
                    End If
                    ' The search starts at the first end and keeps the nearest centre so far in XT
                    ' or YT; the coordinate across the line is copied unchanged. TubeDirection is
                    ' -1 when the first end has the larger coordinate, so steps always head toward
                    ' the second end.
                    OldDistance = Abs(X - X1)
                    XT = X1
                    YT = .Y1
                Case eTubeLineOrientation.lTLColumn
                    If .Y1 > .Y2 Then
                        TubeDirection = -1
                    Else
                        TubeDirection = 1
                    End If
                    OldDistance = Abs(Y - Y1)
                    XT = .X1
                    YT = Y1
            End Select
            ' The loop stops once the stepped centre is within one pitch of the second end, which
            ' is then tested separately. For rows Y1 equals .Y2, so only the X term keeps the loop
            ' running, and the other way round for columns.
            Do While Abs(X1 - .X2) > TubePitch OrElse Abs(Y1 - .Y2) > TubePitch

                Select Case Orientation
                    Case eTubeLineOrientation.lTLRow
                        ' Each centre is computed from .X1 with the step count instead of by
                        ' repeated addition, so each one carries a single Single rounding.
                        ' Example: X1 0, X2 100, pitch 25 and a click at 52 visit 25, 50 and 75,
                        ' then 100; XT becomes 50 at distance 2, neither end is nearest, and the
                        ' line splits into 0 to 25 and 75 to 100.
                        X1 = .X1 + (TubeDirection * index * TubePitch)
                        If Abs(X - X1) < OldDistance Then
                            OldDistance = Abs(X - X1)
                            XT = X1
                        End If

                    Case eTubeLineOrientation.lTLColumn
                        Y1 = .Y1 + (TubeDirection * index * TubePitch)
                        If Abs(Y - Y1) < OldDistance Then
                            OldDistance = Abs(Y - Y1)
                            YT = Y1
                        End If
                End Select
                index = index + 1
            Loop
            Select Case Orientation
                Case eTubeLineOrientation.lTLRow
                    If Abs(X - .X2) < OldDistance Then
                        OldDistance = Abs(X - .X2)
                        XT = .X2
                    End If
                Case eTubeLineOrientation.lTLColumn
                    If Abs(Y - .Y2) < OldDistance Then
                        OldDistance = Abs(Y - .Y2)
                        YT = .Y2
                    End If
            End Select

            X1 = .X1
            X2 = .X2
            Y1 = .Y1
            Y2 = .Y2
            iPass = .TubePass
        End With

        ' A one-tube line is removed outright and TubeLine is set to Nothing, which reaches the
        ' caller through ByRef.
        If CountTubesInPass(TubeLine.X1, TubeLine.Y1, TubeLine.X2, TubeLine.Y2, TubePitch, Orientation) = 1 Then
            RemoveTubeLine(SpUserControl, TubeLine)
            TubeLine = Nothing
            UpdatePassRegionLimits(iPass, SpUserControl)
            UpdatePassRegions(SpUserControl)
        Else
            ' The first end is the deleted tube when its distance to the click is no more than the
            ' best distance plus 0.0001. And binds before Or, so each distance test is paired with
            ' its own orientation. Trimming moves that end one pitch toward the second end.
            If (Abs(X - TubeLine.X1) <= (OldDistance + accuracy)) And Orientation = eTubeLineOrientation.lTLRow Or (Abs(Y - TubeLine.Y1) <= (OldDistance + accuracy)) And Orientation = eTubeLineOrientation.lTLColumn Then
                '- Case 2 (beginning)
                Select Case Orientation
                    Case eTubeLineOrientation.lTLRow
                        TubeLine.X1 = TubeLine.X1 + TubeDirection * TubePitch
                    Case eTubeLineOrientation.lTLColumn
                        TubeLine.Y1 = TubeLine.Y1 + TubeDirection * TubePitch
                End Select
                UpdatePassRegionLimits(iPass, SpUserControl)
                UpdatePassRegions(SpUserControl)
            ElseIf (Abs(X - TubeLine.X2) <= (OldDistance + accuracy)) And Orientation = eTubeLineOrientation.lTLRow Or (Abs(Y - TubeLine.Y2) <= (OldDistance + accuracy)) And Orientation = eTubeLineOrientation.lTLColumn Then
                '- Case 3 (end)
                Select Case Orientation
                    Case eTubeLineOrientation.lTLRow
                        ' The second end moves one pitch back toward the first, against
                        ' TubeDirection.
                        TubeLine.X2 = TubeLine.X2 - TubeDirection * TubePitch
                    Case eTubeLineOrientation.lTLColumn
                        TubeLine.Y2 = TubeLine.Y2 - TubeDirection * TubePitch
                End Select
                UpdatePassRegionLimits(iPass, SpUserControl)
                UpdatePassRegions(SpUserControl)
            Else
                ' For a middle tube the line is removed and rebuilt as two lines in the same pass:
                ' TL1 from the original first end to one pitch before the deleted centre, TL2 from
                ' one pitch after it to the original second end. X1, Y1, X2 and Y2 were reset to
                ' the original ends just above, because the search loop had overwritten X1 or Y1.
                RemoveTubeLine(SpUserControl, TubeLine)
                TubeLine = Nothing
                Dim TL1 As New SPTubeLine '- Add 2 tubelines
                Dim TL2 As SPTubeLine
                TL1.ExchTubes = SpUserControl.DataSource.ExchTubes
                If IsNothing(Identifier1) Then
                    NewIdentifier1 = GetNextIdentifier(SpUserControl)
                Else
                    NewIdentifier1 = CType(Identifier1, Short)
                End If
                TL1.Identifier = NewIdentifier1
                TL2 = New SPTubeLine
                TL2.ExchTubes = SpUserControl.DataSource.ExchTubes
                If IsNothing(Identifier2) Then
                    ' When the first identifier also came from GetNextIdentifier, this is two past
                    ' the largest existing identifier, so both halves get identifiers no other
                    ' line holds.
                    NewIdentifier2 = NewIdentifier1 + 1
                Else
                    NewIdentifier2 = CType(Identifier2, Short)
                End If
                TL2.Identifier = NewIdentifier2
                With TL1
                    .TubePass = iPass
                    .X1 = X1
                    .Y1 = Y1
                    Select Case Orientation
                        Case eTubeLineOrientation.lTLRow
                            .X2 = XT - (TubeDirection * TubePitch) '- Need X2 Y2 to account for Tubedirection
                            .Y2 = YT
                        Case eTubeLineOrientation.lTLColumn
                            .X2 = XT
                            .Y2 = YT - (TubeDirection * TubePitch)
                    End Select
                End With
                With TL2
                    .TubePass = iPass
                    Select Case Orientation
                        Case eTubeLineOrientation.lTLRow
                            .X1 = XT + (TubeDirection * TubePitch)
                            .Y1 = YT
                        Case eTubeLineOrientation.lTLColumn
                            .X1 = XT
                            .Y1 = YT + (TubeDirection * TubePitch)
                    End Select
                    .X2 = X2 '- Need X2 Y2 to account for Tubedirection
                    .Y2 = Y2
                End With
                ' If the pass has no lines left after the removal, FindLastTubeLineInPass returns
                ' 0 and TL1 is appended at the end; otherwise TL1 goes right after the pass's last
                ' line. The position is looked up again for TL2, which then lands directly after
                ' TL1 in either case.
                Dim Index2 As Short = FindLastTubeLineInPass(SpUserControl.DataSource.colTubeLines, iPass)

                If Index2 = 0 Then
                    SpUserControl.DataSource.colTubeLines.Add(TL1)
                Else
                    SpUserControl.DataSource.colTubeLines.Insert(Index2, TL1)
                End If

                Index2 = FindLastTubeLineInPass(SpUserControl.DataSource.colTubeLines, iPass)
                SpUserControl.DataSource.colTubeLines.Insert(Index2, TL2)

            End If
        End If
        ' These run for every case, so the model lines and tube count reflect the deletion; pass
        ' limits were already updated inside each case.
        UpdateTubeLineData(SpUserControl)
        SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
        SpUserControl.TubeLayoutDataChanged = True
    End Function
    ''' <summary>
    ''' Returns the 1-based position of the last line in the first run of iPass lines, which is also
    ''' the 0-based insert index just after that run; 0 when the pass has no lines. The loop stops
    ''' at the first line of a different pass after the run, so a later separate run isn't seen.
    ''' </summary>
    Private Function FindLastTubeLineInPass(ByRef colTubeLines As List(Of SPTubeLine), ByRef iPass As Short) As Short
        Dim iSpTubeLine As Short = 0
        Dim ret As Short = 0
        Dim inPass As Boolean = False
        Dim sptubeLine As SPTubeLine
        For Each sptubeLine In colTubeLines
            iSpTubeLine = iSpTubeLine + 1
            If sptubeLine.TubePass = iPass Then
                inPass = True
                ret = iSpTubeLine
            End If
            If Not (sptubeLine.TubePass = iPass) And inPass Then
                Exit For
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' True when TubeLine's pass holds at most one line in colTubeLines, counting TubeLine itself;
    ''' a pass with no matching lines also gives True.
    ''' </summary>
    Private Function CheckForLastTubeLine(ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Boolean
        Dim iPass As Short = TubeLine.TubePass
        Dim TubeLineCount As Short = 0
        Dim TL As SPTubeLine
        For Each TL In SpUserControl.DataSource.colTubeLines
            If TL.TubePass = iPass Then
                TubeLineCount = TubeLineCount + 1
            End If
        Next
        If TubeLineCount > 1 Then
            CheckForLastTubeLine = False
        Else
            CheckForLastTubeLine = True
        End If
    End Function
    Private Function CheckForLastTubeInPass(ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Boolean
        '- If last tubeline on pass then only allow delete if have at least have one tube in the pass
        If CheckForLastTubeLine(SpUserControl, TubeLine) Then
            ' Blocks a delete in this case only: the line is the last one of its pass and both
            ' ends coincide within 0.0001, so it holds a single tube.
            If System.Math.Abs(TubeLine.X1 - TubeLine.X2) < 0.0001 And System.Math.Abs(TubeLine.Y1 - TubeLine.Y2) < 0.0001 Then
                MsgBox("Tube pass must contain at laest one tube", MsgBoxStyle.OkOnly, "Aspen EDR")
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Uses the same nearest-centre search as DeleteTubeAtXY but changes nothing, returning the
    ''' centre in XT and YT. A line whose TubeType is 12 takes orientation and pitch from its own
    ''' ExchTubes instead of the drawing's. The function value is never assigned, so it returns 0.
    ''' </summary>
    Public Function FindTubeAtXY(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine, ByRef XT As Single, ByRef YT As Single) As Integer
        Dim iPass As Short
        Dim Orientation As mEnums.eTubeLineOrientation
        Dim TubePitch As Single
        Dim TubeDirection As Short
        Dim OldDistance As Single
        If TubeLine.TubeType = 12 Then
            Orientation = TubeLine.ExchTubes.TubeLineOrientation
            TubePitch = TubeLine.ExchTubes.TubePitch
        Else
            Orientation = SpUserControl.DataSource.ExchTubes.TubeLineOrientation
            TubePitch = SpUserControl.DataSource.ExchTubes.TubePitch
        End If
        OldDistance = 1.0E+10F
        Dim nextTubeNum As Short
        Dim accuracy As Single = 0.0001
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        With TubeLine
            X1 = .X1
            Y1 = .Y1
            Select Case Orientation
                Case eTubeLineOrientation.lTLRow
                    If .X1 > .X2 Then
                        TubeDirection = -1
                    Else
                        TubeDirection = 1
                    End If
                    OldDistance = Abs(X - X1)
                    XT = X1
                    YT = .Y1
                Case eTubeLineOrientation.lTLColumn
                    If .Y1 > .Y2 Then
                        TubeDirection = -1
                    Else
                        TubeDirection = 1
                    End If
                    OldDistance = Abs(Y - Y1)
                    XT = .X1
                    YT = Y1
            End Select
            Do While Abs(X1 - .X2) > TubePitch Or Abs(Y1 - .Y2) > TubePitch
                Select Case Orientation
                    Case eTubeLineOrientation.lTLRow
                        ' Unlike DeleteTubeAtXY, centres here are reached by adding TubePitch
                        ' repeatedly, so each step adds its own Single rounding.
                        X1 = X1 + TubeDirection * TubePitch
                        If Abs(X - X1) < OldDistance Then
                            OldDistance = Abs(X - X1)
                            XT = X1
                        End If
                    Case eTubeLineOrientation.lTLColumn
                        Y1 = Y1 + TubeDirection * TubePitch
                        If Abs(Y - Y1) < OldDistance Then
                            OldDistance = Abs(Y - Y1)
                            YT = Y1
                        End If
                End Select
            Loop
            Select Case Orientation
                Case eTubeLineOrientation.lTLRow
                    If Abs(X - .X2) < OldDistance Then
                        OldDistance = Abs(X - .X2)
                        XT = .X2
                    End If
                Case eTubeLineOrientation.lTLColumn
                    If Abs(Y - .Y2) < OldDistance Then
                        OldDistance = Abs(Y - .Y2)
                        YT = .Y2
                    End If
            End Select
            X1 = .X1
            X2 = .X2
            Y1 = .Y1
            Y2 = .Y2
            iPass = .TubePass
        End With

    End Function
    ''' <summary>
    ''' Number of tubes on a line: the span along the line divided by the pitch, rounded by CShort
    ''' to the nearest whole number (ties to even), plus one. Example: ends 0 and 100 with pitch 25
    ''' give 5; equal ends give 1. An orientation that is neither row nor column gives 0.
    ''' </summary>
    Private Function CountTubesInPass(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, ByVal Pitch As Single, ByVal TubeLineOrientation As mEnums.eTubeLineOrientation) As Short
        CountTubesInPass = 0
        Select Case TubeLineOrientation
            Case eTubeLineOrientation.lTLRow
                CountTubesInPass = CShort(Abs(X2 - X1) / Pitch) + 1
            Case eTubeLineOrientation.lTLColumn
                CountTubesInPass = CShort(Abs(Y2 - Y1) / Pitch) + 1
        End Select
    End Function
    ''' <summary>
    ''' Sums CountTubesInPass over every line of every pass in the model, using the model's in-line
    ''' pitch and line orientation. It therefore counts what was last written to the model, not
    ''' colTubeLines. A Nothing model gives 0, and a pass without a TubeLine collection adds 0.
    ''' </summary>
    Public Function CountTotalTubes(ByVal m_DataSource As ATVDB2Exchanger.Exchanger) As Integer
        Dim Pitch As Single
        Dim TubeLineOrientation As mEnums.eTubeLineOrientation
        Dim totalPasses As Short
        Dim iPass As Short
        Dim x1Pos As Single
        Dim y1Pos As Single
        Dim x2Pos As Single
        Dim y2Pos As Single
        Dim otherPassRegion As ATVDB2Exchanger.PassRegion
        CountTotalTubes = 0
        Dim tubeInPass As Short
        Dim tubeCount As Short
        If Not m_DataSource Is Nothing Then
            Pitch = CSng(m_DataSource.TubeBundle.tubePitchInLine.Value)
            TubeLineOrientation = CInt(m_DataSource.TubeBundle.tubeLineOrient.Value)
            With m_DataSource.TubeBundle.PassRegion
                totalPasses = .Count
                For iPass = 1 To totalPasses
                    tubeInPass = tubeInPass + 1
                    tubeCount = 0
                    If Not .Item(iPass).TubeLine Is Nothing Then
                        With .Item(iPass).TubeLine
                            Dim totalLines As Short = .Count
                            Dim iLine As Short
                            For iLine = 1 To totalLines
                                With .Item(iLine).CentrePosition
                                    tubeCount = tubeCount + CountTubesInPass(CType(.Item(1).x.Value, Single), CType(.Item(1).y.Value, Single), CType(.Item(2).x.Value, Single), CType(.Item(2).y.Value, Single), Pitch, TubeLineOrientation)
                                End With
                            Next
                        End With
                    End If
                    CountTotalTubes = CountTotalTubes + tubeCount
                Next
            End With
        End If
    End Function
    ''' <summary>
    ''' Bounding test only: True when the tube, half TubeDiameter either side of Y, lies strictly
    ''' between TubeRegionYMin and TubeRegionYMax. The outer tube limit circle is left to
    ''' CheckTubeInOTL.
    ''' </summary>
    Private Function CheckYInOTL(ByRef Y As Single, ByRef SpUserControl As STDrawings) As Boolean
        Dim tdiam As Single
        CheckYInOTL = True
        tdiam = 0.5 * SpUserControl.DataSource.ExchTubes.TubeDiameter
        If Y - tdiam <= SpUserControl.DataSource.ExchTubes.TubeRegionYMin Then CheckYInOTL = False
        If Y + tdiam >= SpUserControl.DataSource.ExchTubes.TubeRegionYMax Then CheckYInOTL = False
    End Function
    ''' <summary>
    ''' Same bounding test along X: the tube, half TubeDiameter either side of X, must lie strictly
    ''' between TubeRegionXMin and TubeRegionXMax.
    ''' </summary>
    Private Function CheckXInOTL(ByRef X As Single, ByRef SpUserControl As STDrawings) As Boolean
        Dim tdiam As Single
        CheckXInOTL = True

        tdiam = 0.5 * SpUserControl.DataSource.ExchTubes.TubeDiameter
        If X - tdiam <= SpUserControl.DataSource.ExchTubes.TubeRegionXMin Then CheckXInOTL = False
        If X + tdiam >= SpUserControl.DataSource.ExchTubes.TubeRegionXMax Then CheckXInOTL = False

    End Function
    ''' <summary>
    ''' True when fValue + TubeDiam falls within the X extent (CompareX) or Y extent of another pass
    ''' whose extent along the other axis overlaps iPass's, with that extent widened by |TubeDiam|
    ''' on both sides. Limits come from the model, so the inputs must be in model units. A negative
    ''' TubeDiam tests the lower or left edge. Example: fValue 0.2, TubeDiam 0.01 and a pass
    ''' spanning 0.15 to 0.21 give 0.21, inside 0.14 to 0.22, so it overlaps.
    ''' </summary>
    Private Function CheckOverlap(ByRef iPass As Short, ByRef SpUserControl As STDrawings, ByRef CompareX As Boolean, ByRef fValue As Single, ByRef TubeDiam As Single) As Boolean
        Dim j As Short
        CheckOverlap = False
        With SpUserControl.DBSys2Exchanger.TubeBundle.PassRegion
            Dim totalPasses As Short = .Count
            For j = 1 To totalPasses
                If Not j = iPass Then
                    If CompareX = True Then
                        If Overlap(.Item(iPass).yMin.Value, .Item(iPass).yMax.Value, .Item(j).yMin.Value, .Item(j).yMax.Value) Then
                            If (fValue + TubeDiam > .Item(j).xMin.Value - System.Math.Abs(TubeDiam)) And (fValue + TubeDiam < .Item(j).xMax.Value + System.Math.Abs(TubeDiam)) Then
                                CheckOverlap = True
                            End If
                        End If
                    Else
                        If Overlap(.Item(iPass).xMin.Value, .Item(iPass).xMax.Value, .Item(j).xMin.Value, .Item(j).xMax.Value) Then
                            If (fValue + TubeDiam > .Item(j).yMin.Value - System.Math.Abs(TubeDiam)) And (fValue + TubeDiam < .Item(j).yMax.Value + System.Math.Abs(TubeDiam)) Then
                                CheckOverlap = True
                            End If
                        End If
                    End If
                End If
            Next j
        End With
    End Function
    ''' <summary>
    ''' True when either end of the first range lies within the second range, widened by 0.0001;
    ''' only those two ends are tested. Example: 0 to 10 against 5 to 20 overlaps because 10 lies
    ''' inside 5 to 20.
    ''' </summary>
    Private Function Overlap(ByRef Ymin1 As Single, ByRef Ymax1 As Single, ByRef Ymin2 As Single, ByRef Ymax2 As Single) As Boolean
        Dim Offset As Single = 0.0001
        If (Ymin1 + Offset > Ymin2 And Ymin1 - Offset < Ymax2) Or (Ymax1 + Offset > Ymin2 And Ymax1 - Offset < Ymax2) Then
            Overlap = True
        Else
            Overlap = False
        End If
    End Function
    ''' <summary>
    ''' Recomputes one pass region's limits from its lines, taking the minimum over X1 and Y1 and
    ''' the maximum over X2 and Y2. Example: a row from 0 to 100 at Y 50 and one from -12.5 to 112.5
    ''' at Y 71.65 give XMin -12.5, XMax 112.5, YMin 50, YMax 71.65. A pass without lines keeps the
    ''' starting values 1000000 for the minima and -1000000 for the maxima. iPass is 1-based;
    ''' colPassRegions is 0-based.
    ''' </summary>
    Private Function UpdatePassRegionLimits(ByRef iPass As Short, ByRef SpUserControl As STDrawings) As Integer
        Dim TL As SPTubeLine
        Dim passRegion As SPPassRegion
        Dim XMin As Single
        Dim xMax As Single
        Dim yMin As Single
        Dim YMax As Single
        XMin = 1000000
        yMin = 1000000
        xMax = -1000000
        YMax = -1000000
        For Each TL In SpUserControl.DataSource.colTubeLines
            If TL.TubePass = iPass Then
                With TL
                    If .X1 < XMin Then XMin = .X1
                    If .Y1 < yMin Then yMin = .Y1
                    If .X2 > xMax Then xMax = .X2
                    If .Y2 > YMax Then YMax = .Y2
                End With
            End If
        Next TL
        passRegion = SpUserControl.DataSource.colPassRegions(iPass - 1)
        With passRegion
            .XMin = XMin
            .XMax = xMax
            .YMin = yMin
            .YMax = YMax
        End With
    End Function
    Private Function CheckXInLimits(ByRef X As Single, ByRef SpUserControl As STDrawings, ByRef iPass As Short) As Boolean
        ' X is within limits only inside both the tube region and its pass region.
        CheckXInLimits = True
        If X < SpUserControl.DataSource.ExchTubes.TubeRegionXMin Then CheckXInLimits = False
        If X > SpUserControl.DataSource.ExchTubes.TubeRegionXMax Then CheckXInLimits = False
        If X < SpUserControl.DataSource.colPassRegions(iPass - 1).XMin Then CheckXInLimits = False
        If X > SpUserControl.DataSource.colPassRegions(iPass - 1).XMax Then CheckXInLimits = False
    End Function
    ''' <summary>
    ''' Same as CheckXInLimits for Y: the point must lie inside both the tube region and the pass's
    ''' own Y limits, with the ends included and no allowance for the tube's radius.
    ''' </summary>
    Private Function CheckYInLimits(ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef iPass As Short) As Boolean
        CheckYInLimits = True


        If Y < SpUserControl.DataSource.ExchTubes.TubeRegionYMin Then CheckYInLimits = False
        If Y > SpUserControl.DataSource.ExchTubes.TubeRegionYMax Then CheckYInLimits = False
        If Y < SpUserControl.DataSource.colPassRegions(iPass - 1).YMin Then CheckYInLimits = False
        If Y > SpUserControl.DataSource.colPassRegions(iPass - 1).YMax Then CheckYInLimits = False
    End Function
    ''' <summary>
    ''' Compares only the four end coordinates within 0.0001; pass and identifier are ignored.
    ''' Partner searches rely on this to skip the clicked line itself.
    ''' </summary>
    Private Function TubeLine1EqualsTubeLine2(ByRef TubeLine1 As SPTubeLine, ByRef TubeLine2 As SPTubeLine) As Boolean

        If System.Math.Abs(TubeLine1.X1 - TubeLine2.X1) < 0.0001 And System.Math.Abs(TubeLine1.Y1 - TubeLine2.Y1) < 0.0001 And System.Math.Abs(TubeLine1.X2 - TubeLine2.X2) < 0.0001 And System.Math.Abs(TubeLine1.Y2 - TubeLine2.Y2) < 0.0001 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns one more than the largest identifier in colTubeLines, starting from -1 so that an
    ''' empty list gives 0. Example: identifiers 0, 3 and 5 give 6.
    ''' </summary>
    Private Function GetNextIdentifier(ByRef SpUserControl As STDrawings) As Short
        Dim identifier As Short = -1
        Dim TL As SPTubeLine
        For Each TL In SpUserControl.DataSource.colTubeLines
            With TL
                If .Identifier > identifier Then

                    identifier = .Identifier

                End If
            End With

        Next

        Return identifier + 1
    End Function
    ''' <summary>
    ''' Decides whether a new line fits beside TubeLine and returns its ends. XT and YT come in as
    ''' the clicked line's first end and go out as the new first end; XT1 and YT1 return the new
    ''' second end. TopRight shifts by +LinePitch, otherwise by -LinePitch. Every refusal shows a
    ''' message and returns False, leaving the outputs partly computed.
    ''' </summary>
    Private Function CheckIfSpaceForTubeLine(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine, ByRef iPass As Short, ByRef TubeDiam As Single, ByRef LinePitch As Single, ByRef TubeSpace As Single, ByRef XT As Single, ByRef YT As Single, ByRef XT1 As Single, ByRef YT1 As Single, ByRef TopRight As Boolean) As Boolean
        CheckIfSpaceForTubeLine = True
        Dim ExceptionCheck As Boolean
        Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
            Case eTubeLineOrientation.lTLRow 'Adding new row of tubes, near
                ' A pass whose YMin equals YMax is a single row, so any clicked line in it is on
                ' the edge and no confirmation is asked.
                If System.Math.Abs(SpUserControl.DataSource.colPassRegions(iPass - 1).YMin - SpUserControl.DataSource.colPassRegions(iPass - 1).YMax) < 0.0001 Then
                    ExceptionCheck = True
                Else
                    ExceptionCheck = False
                End If
                If TopRight And (ExceptionCheck Or System.Math.Abs(YT - SpUserControl.DataSource.colPassRegions(iPass - 1).YMax) < 0.0001) Then
                    'OK
                ElseIf Not TopRight And (ExceptionCheck Or System.Math.Abs(YT - SpUserControl.DataSource.colPassRegions(iPass - 1).YMin) < 0.0001) Then
                    'OK

                Else
                    ' Cancelling returns False before any output changes; OK continues from the
                    ' clicked line even though it isn't on the pass's edge.
                    If MsgBox(BelneLia.EDR.Localization.LorreVio.txt_AddTubeRowInRegionMessage, MsgBoxStyle.OkCancel, "Aspen EDR") = MsgBoxResult.Cancel Then
                        CheckIfSpaceForTubeLine = False
                        Exit Function
                    End If
                End If
                Dim TubeDiam1 As Single
                Dim XT1val As Single
                If TopRight Then
                    YT = YT + LinePitch
                Else
                    YT = YT - LinePitch
                End If
                ' The model's pass limits are in model units, so the new row's Y is divided by
                ' 1000 before the overlap test. Top-right tests the upper edge with +half
                ' diameter, and bottom-left the lower edge with -half diameter.
                XT1val = YT / 1000
                TubeDiam1 = 0.5 * TubeDiam
                If (TopRight And CheckOverlap(iPass, SpUserControl, False, XT1val, TubeDiam1)) Or (Not TopRight And CheckOverlap(iPass, SpUserControl, False, YT / 1000, -0.5 * TubeDiam)) Then
                    MsgBox("Passes may not overlap", MsgBoxStyle.OkOnly, "Aspen EDR")
                    CheckIfSpaceForTubeLine = False
                    Exit Function
                End If
                If Not CheckYInOTL(YT, SpUserControl) Then
                    MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                    CheckIfSpaceForTubeLine = False
                    Exit Function
                End If
                ' The new row is seeded TubeSpace beyond each end of the clicked line, and YT1
                ' equals YT because a row is horizontal. Example: a row from X 0 to 100 at Y 50,
                ' with LinePitch 21.65, TubeSpace 12.5 and TopRight, seeds a new row from (-12.5,
                ' 71.65) to (112.5, 71.65).
                XT = TubeLine.X1 - TubeSpace
                XT1 = TubeLine.X2 + TubeSpace
                YT1 = YT

            Case eTubeLineOrientation.lTLColumn
                If System.Math.Abs(SpUserControl.DataSource.colPassRegions(iPass - 1).XMin - SpUserControl.DataSource.colPassRegions(iPass - 1).XMax) < 0.0001 Then
                    ExceptionCheck = True
                Else
                    ExceptionCheck = False
                End If
                If (TopRight And (ExceptionCheck Or System.Math.Abs(XT - SpUserControl.DataSource.colPassRegions(iPass - 1).XMax) < 0.0001)) Or (Not TopRight And (ExceptionCheck Or System.Math.Abs(XT - SpUserControl.DataSource.colPassRegions(iPass - 1).XMin) < 0.0001)) Then
                    'OK
                Else
                    If MsgBox("You are about to add a row which clashes with other tubes in the bundle", MsgBoxStyle.OkCancel, "Aspen EDR") = MsgBoxResult.Cancel Then
                        CheckIfSpaceForTubeLine = False
                        Exit Function
                    End If
                End If
                If TopRight Then
                    XT = XT + LinePitch
                Else
                    XT = XT - LinePitch
                End If
                ' For columns the shifted X, in model units, is tested against passes whose Y
                ' extents overlap, with the same edge signs as for rows.
                If (TopRight And CheckOverlap(iPass, SpUserControl, True, XT / 1000, 0.5 * TubeDiam)) Or (Not TopRight And CheckOverlap(iPass, SpUserControl, True, XT / 1000, -0.5 * TubeDiam)) Then
                    MsgBox("Passes may not overlap", MsgBoxStyle.OkOnly, "Aspen EDR")
                    CheckIfSpaceForTubeLine = False
                    Exit Function
                End If

                If Not CheckXInOTL(XT, SpUserControl) Then
                    MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                    CheckIfSpaceForTubeLine = False
                    Exit Function
                End If
                ' For columns the seeding runs along Y, and XT1 equals the shifted XT.
                YT = TubeLine.Y1 - TubeSpace
                XT1 = XT
                YT1 = TubeLine.Y2 + TubeSpace
        End Select
        ' The first end steps toward the second by TubePitch until the tube fits inside the outer
        ' tube limit; leaving the tube region or the pass's limits on the way aborts with a
        ' message. A first end that already fits stays where it was seeded.
        While Not CheckTubeInOTL(XT, YT, SpUserControl)
            Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                Case eTubeLineOrientation.lTLRow
                    XT = XT + SpUserControl.DataSource.ExchTubes.TubePitch
                    If Not CheckXInLimits(XT, SpUserControl, iPass) Then
                        MsgBox("Addition outside tube/pass region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                        CheckIfSpaceForTubeLine = False
                        Exit Function
                    End If
                Case eTubeLineOrientation.lTLColumn
                    YT = YT + SpUserControl.DataSource.ExchTubes.TubePitch
                    If Not CheckYInLimits(YT, SpUserControl, iPass) Then
                        MsgBox("Addition outside tube/pass region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                        CheckIfSpaceForTubeLine = False
                        Exit Function
                    End If
            End Select
        End While
        '- Make space on one side to allow for space y/x
        While Not CheckTubeInOTL(XT1, YT1, SpUserControl)
            Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                Case eTubeLineOrientation.lTLRow
                    ' The second end steps back toward the first by the same pitch, with the same
                    ' limit checks and the same abort.
                    XT1 = XT1 - SpUserControl.DataSource.ExchTubes.TubePitch
                    If Not CheckXInLimits(XT1, SpUserControl, iPass) Then
                        MsgBox("Addition outside tube/pass region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                        CheckIfSpaceForTubeLine = False
                        Exit Function
                    End If
                Case eTubeLineOrientation.lTLColumn
                    YT1 = YT1 - SpUserControl.DataSource.ExchTubes.TubePitch
                    If Not CheckYInLimits(YT1, SpUserControl, iPass) Then
                        MsgBox("Addition outside tube/pass region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                        CheckIfSpaceForTubeLine = False
                        Exit Function
                    End If
            End Select
        End While
    End Function
    ''' <summary>
    ''' Works out where one more tube would go on TubeLine and whether it fits the outer tube limit.
    ''' M is -1 when the first end exceeds the second by more than TubeInsideDiameter along the
    ''' line, else 1, so a one-tube line gets 1. With TopRight, XS, YS is one M-step from X1/Y1 when
    ''' M is -1, or from X2/Y2 when M is 1; without it, one step against M from the other end.
    ''' Example: a row from 0 to 100 with pitch 25 gives M 1, with XS 125 (TopRight) or -25.
    ''' </summary>
    Private Function CheckAddTube(ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine, ByRef TubePitch As Single, ByRef M As Short, ByRef XS As Single, ByRef YS As Single, ByRef TopRight As Boolean) As Boolean
        Dim iPass As Short
        Dim TubeSpace As Single
        With TubeLine
            XS = .X1
            YS = .Y1
            iPass = .TubePass
            TubeSpace = SpUserControl.DataSource.ExchTubes.TubeInsideDiameter
            Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                Case eTubeLineOrientation.lTLRow
                    '- Are are we going from left to right or right to left in OTL?
                    If .X1 > .X2 + TubeSpace Then
                        M = -1
                    Else
                        M = 1
                    End If
                Case eTubeLineOrientation.lTLColumn
                    '- Are are we going from bottom to top or top to bottom in OTL?
                    If .Y1 > .Y2 + TubeSpace Then
                        M = -1
                    Else
                        M = 1
                    End If
            End Select
            If TopRight Then
                Select Case M
                    Case Is = -1
                        Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                            Case eTubeLineOrientation.lTLRow
                                XS = .X1 + (M * TubePitch)
                                YS = .Y1
                            Case eTubeLineOrientation.lTLColumn
                                XS = .X1
                                YS = .Y1 + (M * TubePitch)
                        End Select
                        If CheckTubeInOTL(XS, YS, SpUserControl) Then
                            Return True
                        Else
                            MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                            Return False
                        End If
                    Case Is = 1
                        Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                            Case eTubeLineOrientation.lTLRow
                                XS = .X2 + (M * TubePitch)
                                YS = .Y2
                            Case eTubeLineOrientation.lTLColumn
                                XS = .X2
                                YS = .Y2 + (M * TubePitch)
                        End Select
                        If CheckTubeInOTL(XS, YS, SpUserControl) Then
                            Return True
                        Else
                            MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                            Return False
                        End If
                End Select
            Else
                Select Case M
                    Case Is = -1
                        Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                            Case eTubeLineOrientation.lTLRow
                                XS = .X2 - (M * TubePitch)
                                YS = .Y2
                            Case eTubeLineOrientation.lTLColumn
                                XS = .X2
                                YS = .Y2 - (M * TubePitch)
                        End Select
                        If CheckTubeInOTL(XS, YS, SpUserControl) Then
                            Return True
                        Else
                            MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                            Return False
                        End If
                    Case Is = 1
                        Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                            Case eTubeLineOrientation.lTLRow
                                XS = .X1 - (M * TubePitch)
                                YS = .Y1
                            Case eTubeLineOrientation.lTLColumn
                                XS = .X1
                                YS = .Y1 - (M * TubePitch)
                        End Select
                        If CheckTubeInOTL(XS, YS, SpUserControl) Then
                            Return True
                        Else
                            MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly, "Aspen EDR")
                            Return False
                        End If
                End Select
            End If

        End With
    End Function
    ''' <summary>
    ''' After TubeLine has been extended to the centre XS, YS, merges into it the first line of the
    ''' same pass on the same row or column whose near end lies exactly one TubePitch beyond that
    ''' centre. TubeLine takes that line's far end and the line is removed. Example: a row extended
    ''' to X 125 with pitch 25 and M 1 absorbs a line from 150 to 200, so X2 becomes 200. At most
    ''' one line is merged per call.
    ''' </summary>
    Private Function CheckTubeLinesInPass(ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine, ByRef XS As Single, ByRef YS As Single, ByRef iPass As Short, ByRef M As Short, ByRef TubePitch As Single, ByRef TopRight As Boolean) As Integer
        Dim TL As SPTubeLine
        Dim iSpTubeLine As Short = 0
        For Each TL In SpUserControl.DataSource.colTubeLines
            iSpTubeLine = iSpTubeLine + 1
            If TL.TubePass = iPass Then
                If Not SpUserControl.DataSource.colTubeLines.Count < iSpTubeLine Then
                    Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
                        Case eTubeLineOrientation.lTLRow
                            Select Case M
                                Case Is = -1
                                    '- Going left
                                    If TopRight Then
                                        If System.Math.Abs(TubeLine.Y1 - TL.Y1) < 0.0001 Then
                                            If System.Math.Abs(XS + TubePitch - TL.X2) < 0.0001 Then
                                                TubeLine.X1 = TL.X1
                                                ' Exit For straight after RemoveAt keeps the For
                                                ' Each from continuing over the changed List, which
                                                ' would throw InvalidOperationException.
                                                SpUserControl.DataSource.colTubeLines.RemoveAt(iSpTubeLine - 1)
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        If System.Math.Abs(TubeLine.Y1 - TL.Y1) < 0.0001 Then
                                            If System.Math.Abs(XS - TubePitch - TL.X1) < 0.0001 Then
                                                TubeLine.X2 = TL.X2
                                                SpUserControl.DataSource.colTubeLines.RemoveAt(iSpTubeLine - 1)
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Case Is = 1
                                    '- Going right
                                    If TopRight Then
                                        If System.Math.Abs(TubeLine.Y1 - TL.Y1) < 0.0001 Then
                                            If System.Math.Abs(XS + TubePitch - TL.X1) < 0.0001 Then
                                                TubeLine.X2 = TL.X2
                                                SpUserControl.DataSource.colTubeLines.RemoveAt(iSpTubeLine - 1)
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        If System.Math.Abs(TubeLine.Y1 - TL.Y1) < 0.0001 Then
                                            If System.Math.Abs(XS - TubePitch - TL.X2) < 0.0001 Then
                                                TubeLine.X1 = TL.X1
                                                SpUserControl.DataSource.colTubeLines.RemoveAt(iSpTubeLine - 1)
                                                Exit For
                                            End If
                                        End If
                                    End If
                            End Select

                        Case eTubeLineOrientation.lTLColumn
                            Select Case M
                                Case Is = -1
                                    '- Going down
                                    If TopRight Then
                                        '- Going towards the top of the column
                                        If System.Math.Abs(TubeLine.X1 - TL.X1) < 0.0001 Then
                                            If System.Math.Abs(YS + TubePitch - TL.Y2) < 0.0001 Then
                                                TubeLine.Y1 = TL.Y1
                                                SpUserControl.DataSource.colTubeLines.RemoveAt(iSpTubeLine - 1)
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        '- Going towards bottom of the column
                                        If System.Math.Abs(TubeLine.X2 - TL.X2) < 0.0001 Then
                                            If System.Math.Abs(YS - TubePitch - TL.Y1) < 0.0001 Then
                                                TubeLine.Y2 = TL.Y2
                                                SpUserControl.DataSource.colTubeLines.RemoveAt(iSpTubeLine - 1)
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Case Is = 1
                                    '- Going up
                                    If TopRight Then
                                        '- Going towards the top of the column
                                        If System.Math.Abs(TubeLine.X1 - TL.X1) < 0.0001 Then
                                            If System.Math.Abs(YS + TubePitch - TL.Y1) < 0.0001 Then
                                                TubeLine.Y2 = TL.Y2
                                                SpUserControl.DataSource.colTubeLines.RemoveAt(iSpTubeLine - 1)
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        '- Going towards bottom of the column
                                        If System.Math.Abs(TubeLine.X1 - TL.X1) < 0.0001 Then
                                            If System.Math.Abs(YS - TubePitch - TL.Y2) < 0.0001 Then
                                                TubeLine.Y1 = TL.Y1
                                                SpUserControl.DataSource.colTubeLines.RemoveAt(iSpTubeLine - 1)
                                                Exit For
                                            End If
                                        End If
                                    End If
                            End Select
                    End Select
                End If
            End If
        Next TL

    End Function

    ''' <summary>
    ''' Returns the 1-based position of the last line whose ends match GivenTubeLine within 0.0001,
    ''' or 0 when none match; passes aren't compared.
    ''' </summary>
    Public Function FindTubeLineIndex(ByRef colTubeLines As List(Of SPTubeLine), ByRef GivenTubeLine As SPTubeLine) As Short
        Dim sptubeLine As SPTubeLine
        Dim ret As Short = 0
        Dim cTubeLines As Short = 0
        For Each sptubeLine In colTubeLines
            cTubeLines = cTubeLines + 1
            If TubeLine1EqualsTubeLine2(sptubeLine, GivenTubeLine) Then
                ret = cTubeLines
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Moves one end of TubeLine to (XS, YS) and widens that pass's limits in colPassRegions to
    ''' include it; the limits are only grown, never shrunk. The first end moves when M is -1 with
    ''' OneToOneMatch, or M is 1 without it; otherwise the second end moves. Any other M changes
    ''' nothing. The model isn't touched here; callers copy the limits later with UpdatePassRegions.
    ''' </summary>
    Private Function UpdateTubeLineAndPassRegion(ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine, ByRef M As Short, ByRef OneToOneMatch As Boolean, ByRef XS As Single, ByRef YS As Single) As Integer
        Dim iPass As Short
        Dim passReg As SPPassRegion

        With TubeLine
            iPass = .TubePass
            passReg = SpUserControl.DataSource.colPassRegions.Item(iPass - 1)
            Select Case M
                Case Is = -1
                    If OneToOneMatch Then
                        .X1 = XS
                        .Y1 = YS
                        If XS > passReg.XMax Then passReg.XMax = XS
                        If XS < passReg.XMin Then passReg.XMin = XS
                        If YS > passReg.YMax Then passReg.YMax = YS
                        If YS < passReg.YMin Then passReg.YMin = YS
                    Else
                        .X2 = XS
                        .Y2 = YS
                        If XS > passReg.XMax Then passReg.XMax = XS
                        If XS < passReg.XMin Then passReg.XMin = XS
                        If YS > passReg.YMax Then passReg.YMax = YS
                        If YS < passReg.YMin Then passReg.YMin = YS
                    End If
                Case Is = 1
                    If OneToOneMatch Then
                        .X2 = XS
                        .Y2 = YS
                        If XS > passReg.XMax Then passReg.XMax = XS
                        If XS < passReg.XMin Then passReg.XMin = XS
                        If YS > passReg.YMax Then passReg.YMax = YS
                        If YS < passReg.YMin Then passReg.YMin = YS
                    Else
                        .X1 = XS
                        .Y1 = YS
                        If XS > passReg.XMax Then passReg.XMax = XS
                        If XS < passReg.XMin Then passReg.XMin = XS
                        If YS > passReg.YMax Then passReg.YMax = YS
                        If YS < passReg.YMin Then passReg.YMin = YS
                    End If
            End Select
        End With
    End Function


#End Region
End Module
