' Shows a heat exchanger's stored lengths in the user's units, lets the user edit them, and writes
' them back into the dataset along with recomputed shell nozzle, head nozzle and support
' locations. The caller must set DataSource, SpUserControl and the three nozzle collections before
' the window loads, and Supports before OK is pressed. Loading fills the text boxes and decides
' which rows are visible. The OK handler then uses those same label visibilities to choose which
' boxes to read. The drawing control's tubesheet-face flag, read on both load and save, selects
' which entry of each dimension pair is edited and which is derived.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class ChangeDimen
    Inherits Window

    ''' <summary>
    ''' Drawing control that supplies the tubesheet-face mode flag and the per-dimension format
    ''' flags; it is cleared when the window closes.
    ''' </summary>
    Private ChangeInstance As STDrawings
    Private objSpDataset As SPDataset
    Private cRearHeadNozzles As Object
    Private cStatHeadNozzles As Object
    Private cShellNozzles As Object
    Private cSupports As Object
    Private sDecimalPoint As String
    Private sThousandSep As String
    ''' <summary>
    ''' Working nozzle locations in millimetres, indexed from 1. Load fills the first two and OK
    ''' refills them up to the shell nozzle count, so that count must not exceed the upper bound of
    ''' 10.
    ''' </summary>
    Private ReadOnly Snl(10) As Short
    ''' <summary>
    ''' Set in Load from the first three characters of ExchangerType (front, shell, rear). OK relies
    ''' on these values, so it depends on Load having run first.
    ''' </summary>
    Private RearType As String
    Private ExchTyp As String
    Private FrontType As String
    Private ShellType As String
    ''' <summary>
    ''' "N" for rear letters L, M or N and "Y" for any other rear letter.
    ''' </summary>
    Private FloatingHead As String
    ''' <summary>
    ''' Zero while Load fills the boxes, so TextChanged ignores those writes; it is set to -1
    ''' afterwards, which VB treats as True.
    ''' </summary>
    Private iUserChange As Short

#Region "Properties"
    ''' <summary>
    ''' Dataset whose ExchangerDimensions array is read on load and overwritten in place by OK.
    ''' </summary>
    Public WriteOnly Property DataSource() As SPDataset
        Set(ByVal Value As SPDataset)
            objSpDataset = Value
        End Set
    End Property

    ''' <summary>
    ''' Separator passed to Dimensions.CIntlSafeSng when parsing the boxes.
    ''' </summary>
    Public Property DecimalPoint() As String
        Get
            DecimalPoint = sDecimalPoint
        End Get
        Set(ByVal Value As String)
            sDecimalPoint = Value
        End Set
    End Property
    Public Property ThousandSep() As String
        Get
            ThousandSep = sThousandSep
        End Get
        Set(ByVal Value As String)
            sThousandSep = Value
        End Set
    End Property
    ''' <summary>
    ''' Late-bound collections; the code uses their Item, Count, Location, Position and WeldsTo
    ''' members.
    ''' </summary>
    Public WriteOnly Property ShellNozzles() As Object
        Set(ByVal Value As Object)
            cShellNozzles = Value
        End Set
    End Property
    Public WriteOnly Property StatHeadNozzles() As Object
        Set(ByVal Value As Object)
            cStatHeadNozzles = Value
        End Set
    End Property
    Public WriteOnly Property RearHeadNozzles() As Object
        Set(ByVal Value As Object)
            cRearHeadNozzles = Value
        End Set
    End Property
    Public WriteOnly Property SpUserControl As STDrawings
        Set(ByVal Value As STDrawings)
            ChangeInstance = Value
        End Set
    End Property
    ''' <summary>
    ''' OK reads and rewrites the Location of items 0 and 1.
    ''' </summary>
    Public WriteOnly Property Supports() As Object
        Set(ByVal Value As Object)
            cSupports = Value
        End Set
    End Property
#End Region

#Region "Buttons"
    ''' <summary>
    ''' Converts each entry to stored scale as entry × k / 1000, so 12 inches becomes 0.3048 and 300
    ''' mm becomes 0.3. It then updates the paired dimensions, rebalances the overall length, moves
    ''' the shell nozzles, head nozzles and supports to match, and closes the window.
    ''' </summary>
    Private Sub Command1_Click(sender As Object, e As RoutedEventArgs) Handles Command1.Click
        Dim j, n, SAdd As Short, k As Single
        Dim ShellLength, StartLocation, Shullstart, NozzleStart, FrontOverhang, RearOverhang As Short
        Dim SuportL(2) As Single
        Dim Rcnt, Scnt, euScnt, kuScnt As Short
        Dim Rnl(2), Snll(2) As Short
        Dim SmnS As Short

        Dim bTmp As Boolean
        Dim sTmp As String

        bTmp = ChangeInstance.DimensiontoTubesheetFace

        With objSpDataset
            ' SmnS is the overall length in millimetres divided by 320 and is used later as the
            ' head nozzle overhang; a stored 6.4 gives 20.
            SmnS = CShort(1000 * .ExchangerDimensions(0) / 320)
            If .ExchangerUnits = eUnits.English Then k = 25.4 Else k = 1

            ' Nozzle-to-start minus its tubesheet-face counterpart, in mm; this value is
            ' overwritten below before it is used.
            StartLocation = 1000 * .ExchangerDimensions(1) - 1000 * .ExchangerDimensions(14)
            ' Sum of entries 4 and 17 before editing. Whichever entry of the pair is typed, the
            ' other is set so the sum is unchanged: a sum of 500 mm with entry 17 typed as 120
            ' gives entry 4 = 0.38.
            Shullstart = 1000 * .ExchangerDimensions(4) + 1000 * .ExchangerDimensions(17)

            If bTmp Then
                sTmp = Text3.Text
                .ExchangerDimensions(17) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
                .ExchangerDimensions(4) = Shullstart / 1000 - .ExchangerDimensions(17)
            Else
                sTmp = Text3.Text
                .ExchangerDimensions(4) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
                .ExchangerDimensions(17) = Shullstart / 1000 - .ExchangerDimensions(4)
            End If

            ' After the edit, StartLocation holds the tubesheet-face offset in mm. Adding it turns
            ' a face-based value into its nozzle-based partner, and subtracting it reverses the
            ' conversion.
            StartLocation = .ExchangerDimensions(17) * 1000 'These are off by half a millimeter
            If bTmp Then
                sTmp = Text4.Text
                .ExchangerDimensions(14) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
            Else
                sTmp = Text4.Text
                .ExchangerDimensions(1) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
            End If
            ' Label visibility set in Load decides which boxes are read; rows that are hidden keep
            ' their current dataset values.
            If Label5.Visibility = Visibility.Visible Then
                sTmp = Text5.Text
                .ExchangerDimensions(2) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
            End If
            If Label6.Visibility = Visibility.Visible Then
                sTmp = Text6.Text
                .ExchangerDimensions(3) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
            End If
            If Label7.Visibility = Visibility.Visible Then
                If bTmp Then
                    sTmp = Text7.Text
                    .ExchangerDimensions(19) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
                Else
                    sTmp = Text7.Text
                    .ExchangerDimensions(6) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
                End If
            End If
            If Label8.Visibility = Visibility.Visible Then
                sTmp = Text8.Text
                .ExchangerDimensions(7) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
            End If
            ' Derives the other member of the 1/14 pair from the one just read.
            If bTmp Then
                .ExchangerDimensions(1) = .ExchangerDimensions(14) + StartLocation / 1000
            Else 'This is where the hundredth of an inch error comes from
                .ExchangerDimensions(14) = .ExchangerDimensions(1) - StartLocation / 1000
            End If
            ' Entry 6 is only rebuilt in face mode; in the other mode it was read directly from
            ' Text7 when that row is visible.
            If bTmp Then
                .ExchangerDimensions(6) = .ExchangerDimensions(19) + StartLocation / 1000
            End If

            'calculated distance
            .ExchangerDimensions(18) = .ExchangerDimensions(3) - .ExchangerDimensions(16)

            'Calculate overall length
            If (Label8.Visibility = Visibility.Visible Or Label7.Visibility = Visibility.Visible Or Label6.Visibility = Visibility.Visible) Then
                ' Whichever segment is not typed absorbs the remainder against the overall length
                ' in entry 0. For example, total 6.0, entry 1 = 0.5, entry 2 = 4.0 and entry 4 =
                ' 0.3 with entry 5 zero give entry 3 = 1.2.
                If .ExchangerDimensions(5) <> 0 Then ' there is an nozzle between shell and rear head nozzle
                    .ExchangerDimensions(5) = .ExchangerDimensions(0) - _
                        .ExchangerDimensions(1) - .ExchangerDimensions(2) - _
                        .ExchangerDimensions(3) - .ExchangerDimensions(4)
                Else
                    .ExchangerDimensions(3) = .ExchangerDimensions(0) - _
                        .ExchangerDimensions(1) - .ExchangerDimensions(2) - .ExchangerDimensions(4)
                End If
            Else
                .ExchangerDimensions(3) = .ExchangerDimensions(0) - _
                    .ExchangerDimensions(1) - .ExchangerDimensions(2) - .ExchangerDimensions(4)
            End If

            'Get Supports
            SuportL(1) = cSupports.Item(0).Location / 1000
            ' Support locations before any change; the nozzle rebasing below uses the first one.
            SuportL(2) = cSupports.Item(1).Location / 1000
            'Get Nozzles
            Utils.GetNumberOfShellNozzles(cShellNozzles, euScnt, Scnt, Rcnt, kuScnt)

            'Get and fix Shell Nozzle Locations
            NozzleStart = 1000 * .ExchangerDimensions(8) + 1000 * .ExchangerDimensions(4) - 1000 * SuportL(1)

            ' Shell length in mm that separates the end nozzles; kettle shells use entry 7 instead
            ' of entry 2.
            ShellLength = 1000 * .ExchangerDimensions(2)
            If ShellType = "K" Then
                ShellLength = 1000 * .ExchangerDimensions(7)
            End If

            ' Integer spacing for evenly spread central nozzles: 3000 mm and 4 nozzles give 1000.
            ' A single central nozzle does not use SAdd and goes to half the length instead.
            If Scnt > 1 Then SAdd = ShellLength \ (Scnt - 1)
            For n = 1 To Scnt
                ' This works out to support 1 + 1000 × (entry 1 − entry 8); a support at 1500 mm
                ' with entry 1 = 0.4 and entry 8 = 1.0 gives 900.
                Snl(n) = 1000 * .ExchangerDimensions(1) + 1000 * _
                    .ExchangerDimensions(4) - NozzleStart
                If ShellType = "K" Then
                    Snl(n) = 1000 * .ExchangerDimensions(6) + 1000 * _
                    .ExchangerDimensions(4) - NozzleStart
                End If
                ' Rules in order: rear nozzles move a full length, both-ends nozzles after the
                ' first move a full length, central nozzles after the first follow the previous
                ' one by SAdd, and a lone central nozzle sits at mid-length.
                If cShellNozzles.Item(n - 1).Position = mEnums.eNozzlePosition.pShellRear Then Snl(n) = Snl(n) + ShellLength 'these are the full length nozzles on a U-tube
                If cShellNozzles.Item(n - 1).Position = mEnums.eNozzlePosition.pShellBothEnds And n > 1 Then Snl(n) = Snl(n) + ShellLength
                If cShellNozzles.Item(n - 1).Position = mEnums.eNozzlePosition.pShellCentral And n > 1 Then Snl(n) = Snl(n - 1) + SAdd
                If cShellNozzles.Item(n - 1).Position = mEnums.eNozzlePosition.pShellCentral And Scnt = 1 Then Snl(n) = Snl(n) + ShellLength \ 2

                ' Snl is 1-based while the collection is 0-based, hence n - 1.
                cShellNozzles.Item(n - 1).Location = Snl(n)
            Next

            ' The next group of nozzles, collection indexes Scnt to euScnt − 1, is placed by the
            ' same rules using entry 1 as the base and entry 2 as the length, for either shell
            ' type.
            If ShellType <> "K" Then
                If (euScnt - Scnt) > 1 Then SAdd = 1000 * .ExchangerDimensions(2) \ (euScnt - Scnt - 1)
                For n = 1 To (euScnt - Scnt)
                    Snl(n + Scnt) = 1000 * .ExchangerDimensions(1) + _
                        1000 * .ExchangerDimensions(4) - NozzleStart
                    If cShellNozzles.Item(n + Scnt - 1).Position = mEnums.eNozzlePosition.pShellRear Then
                        Snl(n + Scnt) = Snl(n + Scnt) + 1000 * .ExchangerDimensions(2)
                    End If

                    If cShellNozzles.Item(n + Scnt - 1).Position = mEnums.eNozzlePosition.pShellBothEnds And n > 1 Then
                        Snl(n + Scnt) = Snl(n + Scnt) + 1000 * .ExchangerDimensions(2)
                    End If

                    If cShellNozzles.Item(n + Scnt - 1).Position = mEnums.eNozzlePosition.pShellCentral And n > 1 Then
                        Snl(n + Scnt) = Snl(n + Scnt - 1) + SAdd
                    End If
                    If cShellNozzles.Item(n + Scnt - 1).Position = mEnums.eNozzlePosition.pShellCentral And (euScnt - Scnt) = 1 Then
                        Snl(n + Scnt) = Snl(n + Scnt) + 1000 * .ExchangerDimensions(2) \ 2
                    End If
                    cShellNozzles.Item(n + Scnt - 1).Location = Snl(n + Scnt)
                Next
            Else
                'ShellType is Kettle with U-Tubesheets the tubesheets are not the last objects
                If (euScnt - Scnt) > 1 Then SAdd = 1000 * .ExchangerDimensions(2) \ (euScnt - Scnt - 1)
                For n = 1 To (euScnt - Scnt)
                    Snl(n + Scnt) = 1000 * .ExchangerDimensions(1) + _
                        1000 * .ExchangerDimensions(4) - NozzleStart
                    If cShellNozzles.Item(n + Scnt - 1).Position = mEnums.eNozzlePosition.pShellRear Then
                        Snl(n + Scnt) = Snl(n + Scnt) + 1000 * .ExchangerDimensions(2)
                    End If

                    If cShellNozzles.Item(n + Scnt - 1).Position = mEnums.eNozzlePosition.pShellBothEnds And n > 1 Then
                        Snl(n + Scnt) = Snl(n + Scnt) + 1000 * .ExchangerDimensions(2)
                    End If

                    If cShellNozzles.Item(n + Scnt - 1).Position = mEnums.eNozzlePosition.pShellCentral And n > 1 Then
                        Snl(n + Scnt) = Snl(n + Scnt - 1) + SAdd
                    End If
                    If cShellNozzles.Item(n + Scnt - 1).Position = mEnums.eNozzlePosition.pShellCentral And (euScnt - Scnt) = 1 Then
                        Snl(n + Scnt) = Snl(n + Scnt) + 1000 * .ExchangerDimensions(2) \ 2
                    End If
                    cShellNozzles.Item(n + Scnt - 1).Location = Snl(n + Scnt)
                Next
            End If

            ' For non-kettle shells, the final Rcnt positions of the euScnt range are placed again
            ' by the same rules; j runs from euScnt − Rcnt + 1 up to euScnt.
            If (Rcnt <> 0) And (ShellType <> "K") Then
                ' get and fix or write Kettle Nozzle locations if supports have moved.
                If Rcnt > 1 Then SAdd = 1000 * .ExchangerDimensions(2) \ (Rcnt - 1)
                For n = 1 To Rcnt
                    j = n + euScnt - Rcnt
                    Snl(j) = 1000 * .ExchangerDimensions(1) + 1000 * _
                        .ExchangerDimensions(4) - NozzleStart
                    If cShellNozzles.Item(j - 1).Position = mEnums.eNozzlePosition.pShellRear Then
                        Snl(j) = Snl(j) + 1000 * .ExchangerDimensions(2)
                    End If

                    If cShellNozzles.Item(j - 1).Position = mEnums.eNozzlePosition.pShellBothEnds And n > 1 Then
                        Snl(j) = Snl(j) + 1000 * .ExchangerDimensions(2)
                    End If

                    If cShellNozzles.Item(j - 1).Position = mEnums.eNozzlePosition.pShellCentral And n > 1 Then
                        Snl(j) = Snl(j - 1) + SAdd
                    End If
                    If cShellNozzles.Item(j - 1).Position = mEnums.eNozzlePosition.pShellCentral And Rcnt = 1 Then
                        Snl(j) = Snl(j) + 1000 * .ExchangerDimensions(2) \ 2
                    End If
                    cShellNozzles.Item(j - 1).Location = Snl(j)
                Next

            End If


            ' Get Support Nozzle Locations

            FrontOverhang = -SmnS
            ' The stationary head nozzle sits SmnS beyond entry 4 unless the front type is B, and
            ' the rear nozzle gets SmnS added only for rear type W. Entry 4 = 0.3 with SmnS 20
            ' gives 320.
            If FrontType = "B" Then FrontOverhang = 0
            RearOverhang = 0
            If RearType = "W" Then RearOverhang = SmnS
            Rnl(1) = 1000 * .ExchangerDimensions(4) - FrontOverhang
            Snll(1) = 1000 * .ExchangerDimensions(5) + RearOverhang
            ' With any other count, Rnl(2) stays 0 and that is what gets written to the second nozzle.
            If cStatHeadNozzles.Count = 2 Then Rnl(2) = Rnl(1)
            ' A nozzle welded to a dished head, matched without regard to case, gets location 0
            ' instead.
            If InStr(LCase(cStatHeadNozzles.Item(0).WeldsTo), "dished head") Then Rnl(1) = 0
            If cRearHeadNozzles.Count > 0 Then
                If InStr(LCase(cRearHeadNozzles.Item(0).WeldsTo), "dished head") Then Snll(1) = 0
            End If
            ' Kettle shells with Rcnt set drop the rear overhang here.
            If Rcnt <> 0 And ShellType = "K" Then ' Fix Kettle nozzle for vapor outlet on K shells.
                Snll(1) = 1000 * .ExchangerDimensions(5)
            End If

            ' These writes assume the stationary collection holds two items and the rear
            ' collection holds at least one.
            cStatHeadNozzles.Item(0).Location = Rnl(1) ' Write Support Nozzle Locations
            cStatHeadNozzles.Item(1).Location = Rnl(2)
            cRearHeadNozzles.Item(0).Location = Snll(1) ' this is the rear head support distance

            'Fix Supports
            NozzleStart = 1000 * .ExchangerDimensions(8) + 1000 * .ExchangerDimensions(4) - 1000 * SuportL(1)
            ' The support distance pair 8/15 follows the same face/nozzle pairing as 1/14, using
            ' the StartLocation found earlier.
            If bTmp Then
                sTmp = Text1.Text
                .ExchangerDimensions(15) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
                .ExchangerDimensions(8) = .ExchangerDimensions(15) + StartLocation / 1000
            Else
                sTmp = Text1.Text
                .ExchangerDimensions(8) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
                .ExchangerDimensions(15) = .ExchangerDimensions(8) - StartLocation / 1000
            End If
            sTmp = Text2.Text
            .ExchangerDimensions(9) = Dimensions.CIntlSafeSng(sTmp, sDecimalPoint, sThousandSep) * k / 1000
            ' Rebuilding entry 8 from entry 15 keeps the two consistent in both modes.
            .ExchangerDimensions(8) = .ExchangerDimensions(15) + StartLocation / 1000
            ' NozzleStart was recomputed with the old entry 8 and the new entry 4, so support 1
            ' moves by exactly the change in entry 8: old 1.0, new 1.2 and a support at 1500 mm
            ' give 1700.
            SuportL(1) = 1000 * .ExchangerDimensions(8) + 1000 * .ExchangerDimensions(4) - NozzleStart
            ' The second support is placed the typed spacing, entry 9, after the first.
            SuportL(2) = SuportL(1) + 1000 * .ExchangerDimensions(9)

            'Fix Supports locations
            cSupports.Item(0).Location = SuportL(1)
            cSupports.Item(1).Location = SuportL(2)
        End With

        ' Closing raises Closed, whose handler drops the references.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes without writing, since only the OK handler changes the dataset.
    ''' </summary>
    Private Sub Command2_Click(sender As Object, e As RoutedEventArgs) Handles Command2.Click
        Me.Close()
    End Sub
#End Region

    Private Sub ChangeDimen_Load(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Dim j As Short
        Dim k As Single
        Dim Kount As Short, TopLeft As Short
        Dim SumOfLoc, KettleLoc As Short
        Dim y As Short
        Dim bTmp As Boolean

        bTmp = ChangeInstance.DimensiontoTubesheetFace

        ' Keeps the TextChanged handler from flagging the programmatic fills below as user edits.
        iUserChange = 0
        With objSpDataset
            ExchTyp = .ExchangerType
            ' For example, "BEM" gives front B, shell E, rear M and FloatingHead "N".
            FrontType = Mid(ExchTyp, 1, 1)
            ShellType = Mid(ExchTyp, 2, 1)
            RearType = Mid(ExchTyp, 3, 1)

            If RearType = "L" Or RearType = "M" Or RearType = "N" Then
                FloatingHead = "N"
            Else
                FloatingHead = "Y"
            End If

            ' UnitsLab0 is the template; the loop further down copies its text and stacks the
            ' other unit labels beneath it.
            Canvas.SetTop(UnitsLab0, Canvas.GetTop(UnitsLab0) + 60)
            If .ExchangerUnits = eUnits.English Then
                UnitsLab0.Text = "in"
                ' Displayed values are stored × 1000 / k, the inverse of the conversion OK
                ' applies.
                k = 25.4
            Else
                UnitsLab0.Text = "mm"
                k = 1
            End If
            ' Numeric unit code passed to NumToString together with each field's format flag.
            y = CShort(.ExchangerUnits)

            If bTmp Then
                Label1.Text = "Support to Tubesheet Face"
                Label3.Text = "Stationary Head Nozzle to Tubesheet Face"
                Label4.Text = "Shell Nozzle nearest Stationary Head to Tubesheet Face"
                Label6.Text = "Shell Nozzle nearest Rear Head to Tubesheet Face"
                Label7.Text = "Liquid Inlet nearest Stationary Head to Tubesheet Face"
            Else
                Label1.Text = "Support to Stationary Head Nozzle"
                Label3.Text = "Stationary Head Nozzle to Start"
                Label4.Text = "Shell Nozzle nearest Stationary Head to Stationary Head Nozzle"
                Label6.Text = "Shell Nozzle nearest Rear Head to Rear Head Nozzle"
                Label7.Text = "Liquid Inlet nearest Stationary Head to Stationary Head Nozzle"
            End If

            ' Face mode shows the tubesheet-face member of each pair (15, 17, 14, 19), and the
            ' other mode shows the nozzle-based one (8, 4, 1, 6). Flag indexes match
            ' GetTextBoxDimensionIndex.
            If bTmp Then
                Text1.Text = Utils.NumToString(1000 * .ExchangerDimensions(15) / k, y, ChangeInstance.DimensionformateFlag(8))
                Text3.Text = Utils.NumToString(1000 * .ExchangerDimensions(17) / k, y, ChangeInstance.DimensionformateFlag(10))
                Text4.Text = Utils.NumToString(1000 * .ExchangerDimensions(14) / k, y, ChangeInstance.DimensionformateFlag(1))
                Text7.Text = Utils.NumToString(1000 * .ExchangerDimensions(19) / k, y, ChangeInstance.DimensionformateFlag(6))
            Else
                Text1.Text = Utils.NumToString(1000 * .ExchangerDimensions(8) / k, y, ChangeInstance.DimensionformateFlag(8))
                Text3.Text = Utils.NumToString(1000 * .ExchangerDimensions(4) / k, y, ChangeInstance.DimensionformateFlag(10))
                Text4.Text = Utils.NumToString(1000 * .ExchangerDimensions(1) / k, y, ChangeInstance.DimensionformateFlag(1))
                Text7.Text = Utils.NumToString(1000 * .ExchangerDimensions(6) / k, y, ChangeInstance.DimensionformateFlag(6))
            End If
            Text2.Text = Utils.NumToString(1000 * .ExchangerDimensions(9) / k, y, ChangeInstance.DimensionformateFlag(9))
            Text5.Text = Utils.NumToString(1000 * .ExchangerDimensions(2) / k, y, ChangeInstance.DimensionformateFlag(2))
            Text6.Text = Utils.NumToString(1000 * .ExchangerDimensions(3) / k, y, ChangeInstance.DimensionformateFlag(5))
            Text8.Text = Utils.NumToString(1000 * .ExchangerDimensions(7) / k, y, ChangeInstance.DimensionformateFlag(7))

            'Find Snl(1) and Snl(2)
            Kount = 5
            ' Kount counts the rows needing a unit label, and TopLeft tracks the bottom edge of
            ' the lowest visible box for the window height.
            TopLeft = Canvas.GetTop(Text5) + Text5.Height
            SumOfLoc = 0
            Snl(1) = cShellNozzles.Item(0).Location
            Snl(2) = cShellNozzles.Item(1).Location
            ' When the first two shell nozzles share a location there is no spacing to edit, so
            ' row 5 is hidden and OK skips entry 2.
            If Snl(1) = Snl(2) Then
                Kount = 4
                TopLeft = Canvas.GetTop(Text4) + Text4.Height
                SumOfLoc = 1
                Text5.Visibility = Visibility.Hidden
                Label5.Visibility = Visibility.Hidden
            End If

            ' Stationary nozzles on dished or cone heads hide row 3. OK still reads Text3, which
            ' then holds the value loaded here.
            If (InStr(LCase(cStatHeadNozzles.Item(0).WeldsTo), "dished head") <> 0 Or InStr(LCase(cStatHeadNozzles.Item(0).WeldsTo), "single cone") <> 0 Or InStr(LCase(cStatHeadNozzles.Item(0).WeldsTo), "double cone") <> 0) Then
                Text3.Visibility = Visibility.Hidden
                Label3.Visibility = Visibility.Hidden
            End If

            ' Rows 6 to 8 start hidden and are shown only in the cases below; their label
            ' visibility is what OK tests.
            Text6.Visibility = Visibility.Hidden
            Text7.Visibility = Visibility.Hidden
            Text8.Visibility = Visibility.Hidden
            Label6.Visibility = Visibility.Hidden
            Label7.Visibility = Visibility.Hidden
            Label8.Visibility = Visibility.Hidden
            ' Row 6 appears for a single tube pass with a nonzero entry 5, or for a kettle with a
            ' floating head.
            If (.NumberOfTubePasses = 1 And .ExchangerDimensions(5) <> 0) _
            Or (ShellType = "K" And FloatingHead = "Y") Then
                Kount = Kount + 1
                TopLeft = Canvas.GetTop(Text6) + (Text6.Height)
                Text6.Visibility = Visibility.Visible
                Label6.Visibility = Visibility.Visible
            End If

            KettleLoc = 0
            ' Kettle shells add the liquid inlet row, add row 8 when there is no floating head,
            ' and relabel rows 4 to 6 for vapour outlets.
            If ShellType = "K" Then
                Kount = Kount + 1
                TopLeft = Canvas.GetTop(Text7) + Text7.Height
                Text7.Visibility = Visibility.Visible
                Label7.Visibility = Visibility.Visible

                KettleLoc = 1

                If (FloatingHead = "N") Then
                    Kount = Kount + 1
                    TopLeft = Canvas.GetTop(Text8) + Text8.Height
                    Text8.Visibility = Visibility.Visible
                    Label8.Visibility = Visibility.Visible
                End If
                If bTmp Then
                    Label4.Text = "Vapour Outlet nearest Stationary Head to Tubesheet face"
                Else
                    Label4.Text = "Vapour Outlet nearest Stationary Head to Stationary Head Nozzle"
                End If
                Label5.Text = "Distance between Vapour Outlet Nozzles"
                Label6.Text = "Vapour Outlet Nozzle nearest Rear Head to Tubesheet face"
                If FloatingHead = "Y" Then
                    Label6.Text = "Vapour Outlet Nozzle nearest Rear Head to Weir"
                End If
            End If

            ' A hidden row 5 still takes a label slot so the stacked unit labels stay in line with
            ' their rows; the label in that slot is hidden after the loop.
            If SumOfLoc = 1 And Kount > 4 Then Kount = Kount + 1
            If KettleLoc = 1 And Me.Visibility <> Visibility.Visible Then Kount = Kount + 1

            ' Me(j) goes through the default UnitsLab indexer. Each unit label takes the units
            ' text and sits one row pitch (Text2 top minus Text1 top) below the previous one.
            For j = 1 To Kount - 1
                Me(j).Text = Me(0).Text
                Canvas.SetTop(Me(j), Canvas.GetTop(Me(j - 1)) + (Canvas.GetTop(Text2) - Canvas.GetTop(Text1)))
                Me(j).Visibility = Visibility.Visible
            Next

            ' These hides pair unit label 4 with Text5, label 5 with Text6 and label 2 with Text3.
            If SumOfLoc = 1 And Kount > 4 Then Me(4).Visibility = Visibility.Hidden
            If KettleLoc = 1 And Label6.Visibility <> Visibility.Visible Then Me(5).Visibility = Visibility.Hidden

            If Label3.Visibility <> Visibility.Visible Then Me(2).Visibility = Visibility.Hidden

            ' The window height is the bottom of the lowest visible box plus a fixed margin of
            ' 500.
            Me.Height = TopLeft + 500
        End With
        ' From here on, text changes count as user edits.
        iUserChange = -1

    End Sub

    ''' <summary>
    ''' Releases the references supplied by the caller.
    ''' </summary>
    Private Sub ChangeDimen_FormClosed(sender As Object, e As EventArgs) Handles MyBase.Closed
        ChangeInstance = Nothing
        Me.cStatHeadNozzles = Nothing
        Me.cShellNozzles = Nothing
        Me.cRearHeadNozzles = Nothing
        objSpDataset = Nothing
    End Sub

    ''' <summary>
    ''' Indexes unit labels 0 to 7; any other index returns Nothing.
    ''' </summary>
    Default Friend ReadOnly Property UnitsLab(index As Integer) As TextBlock
        Get
            Select Case index
                Case 0
                    Return UnitsLab0
                Case 1
                    Return UnitsLab1
                Case 2
                    Return UnitsLab2
                Case 3
                    Return UnitsLab3
                Case 4
                    Return UnitsLab4
                Case 5
                    Return UnitsLab5
                Case 6
                    Return UnitsLab6
                Case 7
                    Return UnitsLab7
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    Public Sub New()
        InitializeComponent()

        ' Handlers on the window receive these routed events from every text box inside it.
        Me.AddHandler(UIElement.GotFocusEvent, New RoutedEventHandler(AddressOf Text_GotFocus))
        Me.AddHandler(TextBoxBase.TextChangedEvent, New RoutedEventHandler(AddressOf Text_TextChanged))
        Me.AddHandler(UIElement.PreviewKeyDownEvent, New RoutedEventHandler(AddressOf Text_PreviewKeyDown))

    End Sub

    ''' <summary>
    ''' Selects the whole entry on focus, so typing replaces it.
    ''' </summary>
    Private Sub Text_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim textBox As TextBox = TryCast(e.Source, TextBox)
        If textBox Is Nothing Then Return

        textBox.SelectAll()
    End Sub

    Private Sub Text_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim textBox As TextBox = TryCast(e.Source, TextBox)
        If textBox Is Nothing Then Return

        ' After loading, a user edit sets that field's format flag on the drawing control to -1;
        ' Load passes these flags to NumToString.
        If iUserChange Then
            ChangeInstance.DimensionformateFlag(GetTextBoxDimensionIndex(textBox)) = -1
        End If
    End Sub

    ''' <summary>
    ''' Cancels and beeps for keys that IsKeyDecimal rejects. As a window-level preview handler, it
    ''' applies to every key pressed in the dialog.
    ''' </summary>
    Private Sub Text_PreviewKeyDown(sender As Object, e As Input.KeyEventArgs)
        If Not UpgradeSupport.IsKeyDecimal(e.Key) Then
            e.Handled = True
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Maps each box to the DimensionformateFlag index that Load uses to format it; any other box
    ''' maps to 0.
    ''' </summary>
    Private Function GetTextBoxDimensionIndex(ByRef textBox As TextBox) As Integer
        If textBox Is Text1 Then Return 8
        If textBox Is Text2 Then Return 9
        If textBox Is Text3 Then Return 10

        If textBox Is Text4 Then Return 1
        If textBox Is Text5 Then Return 2
        If textBox Is Text6 Then Return 5
        If textBox Is Text7 Then Return 6
        If textBox Is Text8 Then Return 7
        Return 0
    End Function
End Class
