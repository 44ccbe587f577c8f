' Holds the code values that pick a dimension or component, two number and string helpers, and
' routines that open the edit dialogs for a dimension, end lengths, component data and tube
' layout. Each mouse-driven routine works the same way. It converts the click from the drawing
' box's current ScaleMode into twips and switches the box to twips. It then adds the host
' control's offset and the box's own Left/Top to get the dialog position, and sets the box to
' vbUser (0). Most routines then copy envelope data into the dialog and show it modally, and two
' call SpUserControl.Display(0) once it closes.
Imports System.Windows.Controls
Imports BelneLia.EDR.Drawing
Imports LorreVio.Symbol
Module Dimensions
    ' Constant for Dimensions function
    Public Const GI_OVERALL_LENGTH As Short = 0
    Public Const GI_STATIONARY_NOZZLE_TO_SHELL_NOZZLE As Short = 1
    Public Const GI_SHELL_NOZZLE_TO_SHELL_NOZZLE As Short = 2
    Public Const GI_SHELL_NOZZLE_TO_REAR_NOZZLE As Short = 3
    Public Const GI_STATIONARY_NOZZLE_TO_START As Short = 4
    Public Const GI_REAR_NOZZLE_TO_END As Short = 5
    Public Const GI_STATIONARY_NOZZLE_TO_LIQUID_INLET As Short = 6
    Public Const GI_LIQUID_INLET_TO_LIQUID_INLET As Short = 7
    Public Const GI_STATIONARY_NOZZLE_TO_SUPPORT As Short = 8
    Public Const GI_SUPPORT_TO_SUPPORT As Short = 9
    Public Const GI_COVER_FLANGE_S_TYPE As Short = 10
    Public Const GI_COVER_FLANGE_T_TYPE As Short = 11
    Public Const GI_BACKING_RING_S_TYPE As Short = 12
    Public Const GI_FLOATING_HEAD As Short = 13
    Public Const GI_INLET_TUBESHEET_TO_SHELL_NOZZLE As Short = 14
    Public Const GI_INLET_TUBESHEET_TO_SUPPORT As Short = 15
    Public Const GI_SHELL_NOZZLE_TO_OUTLET_TUBESHEET As Short = 16
    Public Const GI_STATIONARY_NOZZLE_TO_INLET_TUBESHEET As Short = 17
    Public Const GI_REAR_NOZZLE_TO_OUTLET_TUBESHEET As Short = 18
    Public Const GI_LIQUID_INLET_TO_INLET_TUBESHEET As Short = 19
    Public Const GI_MIN_INLET_ENDLENGTH As Short = 20
    Public Const GI_MIN_OUTLET_ENDLENGTH As Short = 21
    Public Const GI_MIN_INLET_ENDSPACE As Short = 22
    Public Const GI_MIN_OUTLET_ENDSPACE As Short = 23
    Public Const GI_GIVEN_INLET_ENDLENGTH As Short = 24
    Public Const GI_GIVEN_OUTLET_ENDLENGTH As Short = 25
    Public Const GI_GIVEN_INLET_ENDSPACE As Short = 26 ' not used yet
    Public Const GI_GIVEN_OUTLET_ENDSPACE As Short = 27 ' not used yet

    ' Indices into the rear-end Dim1()/Dim2() arrays (0 to 60) that DrawRear fills; the
    ' numbered indices 1 to 42 are used by the other routines.
    Public Const ChannelDishedHeadEnd As Short = 43
    Public Const ChannelDishedEnd As Short = 44
    Public Const ChannelDishedToFlange As Short = 45
    Public Const ChannelConeEnd As Short = 46
    Public Const ChannelConeToVSmallCylinder As Short = 47
    Public Const InnerChannelEnd As Short = 48
    Public Const ElbowEnd As Short = 49
    Public Const InsideEndOfRearHead As Short = 50
    Public Const ShellFlangeEnd As Short = 51
    Public Const ShellDishedHeadEnd As Short = 52
    Public Const ShellCoverCylinderEnd As Short = 53
    Public Const ShellCoverPlateEnd As Short = 54
    Public Const FloatingTubesheetEnd As Short = 55
    Public Const ShellRearHeadFlangeEnd As Short = 56
    Public Const ShellRearHeadDishEnd As Short = 57
    Public Const ShellRearHeadNozzleEnd As Short = 58

    ' Constant for Component_dimensions function
    Public Const INLET_CHANNEL_TOP_NOZZLE As Short = 11
    Public Const INLET_CHANNEL_BOTTOM_NOZZLE As Short = 12
    Public Const SHELL_INLET_NOZZLE As Short = 13
    Public Const SHELL_OUTLET_NOZZLE As Short = 14
    Public Const OUTLET_CHANNEL_TOP_NOZZLE As Short = 15
    Public Const OUTLET_CHANNEL_BOTTOM_NOZZLE As Short = 16
    Public Const INLET_CHANNEL_CYLINDER As Short = 17
    Public Const SADDLE_SUPPORT_STANDOUT As Short = 18
    Public Const NEXT_AVAILABLE_ENVELOPE As Short = 19
    ''' <summary>
    ''' Values 20 and 21 are not assigned in this list, so the numbering jumps from
    ''' NEXT_AVAILABLE_ENVELOPE to MECHANICAL_NOZZLE.
    ''' </summary>
    Public Const MECHANICAL_NOZZLE As Short = 22
    Public Const AXIAL_NOZZLE_STANDOUT As Short = 23
    Public Const AXIAL_NOZZLE_STANDOUT_OUTLET As Short = 24
    Public Const SUPPORT_LOCATION As Short = 25

    ''' <summary>
    ''' ScaleMode values for the DrawingBox: vbUser (0) is the user-defined scale the drawing works
    ''' in, and vbTwips (1) is the unit the dialog positions are computed in.
    ''' </summary>
    Private Const vbUser As Integer = 0
    Private Const vbTwips As Integer = 1

    ''' <summary>
    ''' Parses through CIntlSafeDbl and narrows the Double result to Single, so digits beyond Single
    ''' precision are lost.
    ''' </summary>
    Public Function CIntlSafeSng(ByRef Expression As String, ByRef sDecimalPoint As String, ByRef sThousandSep As String) As Single
        CIntlSafeSng = CDbl(CIntlSafeDbl(Expression, sDecimalPoint, sThousandSep))
    End Function

    ''' <summary>
    ''' Expression is passed by value here, so removing separators changes only a local copy.
    ''' Example with sThousandSep "." and sDecimalPoint ",": "1.234,5" becomes "1234,5", then
    ''' "1234.5", and Val returns 1234.5.
    ''' </summary>
    Public Function CIntlSafeDbl(Expression As String, ByRef sDecimalPoint As String, ByRef sThousandSep As String) As Double
        Dim iPos As Short
        iPos = InStr(1, Expression, sThousandSep)
        ' Every occurrence of the thousand separator is removed, one at a time, searching again
        ' from the start after each removal.
        Do While iPos > 0
            ' Remove thousand seperator:
            Expression = Left(Expression, iPos - 1) & Mid(Expression, iPos + 1)
            iPos = InStr(1, Expression, sThousandSep)
        Loop
        ' Only the first decimal-point occurrence is replaced, so "1,2,3" with sDecimalPoint ","
        ' becomes "1.2,3" and Val stops at the second comma, giving 1.2.
        iPos = InStr(1, Expression, sDecimalPoint)
        If iPos > 0 Then
            ' Replace decimal point by US Decimal Point:
            Mid(Expression, iPos, 1) = "."
        End If
        ' Val always parses with "." as the decimal point, whatever the current culture, and reads
        ' only the leading numeric part, returning 0 if there is none.
        CIntlSafeDbl = Val(Expression)
    End Function
    ''' <summary>
    ''' i becomes the dialog's EnvelopeIndex and j its Dimension code. The result is whatever
    ''' SpUserControl.Display(0) returns after the dialog closes.
    ''' </summary>
    Public Function Mouse_Change_Dimensions(ByRef i As Short, ByRef j As Short, ByRef SpUserControl As STDrawings, ByRef SetPict As DrawingBox, ByRef Setplan As UserControl, ByRef X As Single, ByRef Y As Single, ByRef DecimalPoint As String, ByRef ThousandSep As String, ByRef cStatHeadNozzles As List(Of SPNozzle), ByRef cShellNozzles As List(Of SPNozzle), ByRef cRearHeadNozzles As List(Of SPNozzle), ByRef cSupports As List(Of SPSupport), ByRef oMechEventHandler As Object, ByRef oMechLabelledValue As Object, ByRef Env As SPEnvelope, ByRef objDataSource As SPDataset, ByRef aMouseChDimen As MouseChDimen) As Integer
        If IsNothing(aMouseChDimen) Then aMouseChDimen = New MouseChDimen
        ' A dialog that is not loaded is closed and replaced. Because aMouseChDimen is ByRef, the
        ' caller's variable receives the new instance, so later calls can reuse it.
        If Not aMouseChDimen.IsLoaded Then
            aMouseChDimen.Close()
            aMouseChDimen = New MouseChDimen
        End If

        Dim fMouseChDimen As MouseChDimen = aMouseChDimen
        With fMouseChDimen
            .MechEventHandler = oMechEventHandler
            .MechLabelledValue = oMechLabelledValue
            .SpUserControl = SpUserControl
            .StatHeadNozzles = cStatHeadNozzles
            .ShellNozzles = cShellNozzles
            .RearHeadNozzles = cRearHeadNozzles
            .Supports = cSupports
            .DataSource = objDataSource
            .DecimalPoint = DecimalPoint
            .ThousandSep = ThousandSep

            Dim XPos, Ypos As Single
            .Dimension = j
            .EnvelopeIndex = i
            ' The offsets from ScaleLeft/ScaleTop are converted from the box's current ScaleMode
            ' into twips before the box itself is switched to twips below.
            XPos = SetPict.ScaleX(X - SetPict.ScaleLeft, SetPict.ScaleMode, vbTwips)
            Ypos = SetPict.ScaleY(Y - SetPict.ScaleTop, SetPict.ScaleMode, vbTwips)
            SetPict.ScaleMode = vbTwips
            ' A DrawingPackage host supplies its offset through ControlLeft/ControlTop, while any
            ' other host uses its Canvas Left/Top attached properties.
            If TypeName(Setplan) = "DrawingPackage" Then
                ' The properties are read by name through reflection, so a missing or renamed
                ' property shows up only as a run-time exception. CDbl accepts whatever numeric
                ' type the getter returns.
                .LeftPosition = CSng(XPos + CDbl(Setplan.GetType().InvokeMember("ControlLeft", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.GetProperty, Nothing, Setplan, New Object() {})) + SetPict.Left)
                .TopPosition = CSng(Ypos + CDbl(Setplan.GetType().InvokeMember("ControlTop", System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.GetProperty, Nothing, Setplan, New Object() {})) + SetPict.Top)
                SetPict.ScaleMode = vbUser

            ElseIf TypeOf Setplan Is UserControl Then
                .LeftPosition = CSng(XPos + Canvas.GetLeft(Setplan) + SetPict.Left)
                .TopPosition = CSng(Ypos + Canvas.GetTop(Setplan) + SetPict.Top)
                SetPict.ScaleMode = vbUser
            End If

            ' When Env is Nothing none of these are assigned, so a reused dialog keeps the
            ' envelope values it already held.
            If Not Env Is Nothing Then
                .NozzleIdentification = Env.NozzleIdentification
                .Identification = Env.Identification
                .NozzleNumber = Env.NozzleNumber
                .SavedValue = Env.SavedValue
                .Support = Env.Support
                .Nozzle = Env.Nozzle
                .RelatedIdentification = Env.RelatedIdentification
                .RelatedNozzle = Env.RelatedNozzle
                .Cylinder = Env.Cylinder

            End If
            ' The "all nozzles" checkbox is hidden by default. It is shown only for codes 11 to
            ' 16, the same values as the six channel and shell nozzle constants. Its tick mirrors
            ' SpUserControl.ChangeAllNozzleStandouts.
            .cbAllNozzles.Visibility = System.Windows.Visibility.Hidden
            If j >= 11 And j <= 16 Then
                .cbAllNozzles.Visibility = System.Windows.Visibility.Visible
                If SpUserControl.ChangeAllNozzleStandouts Then
                    .cbAllNozzles.IsChecked = True
                Else
                    .cbAllNozzles.IsChecked = False
                End If
                If Not Env Is Nothing Then
                    If Not Env.Nozzle Is Nothing Then
                        ' For a nozzle welded to a cone the checkbox is shown but disabled.
                        If Env.Nozzle.WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
                            .cbAllNozzles.IsEnabled = False
                        End If
                    End If
                End If
            End If
            ' The main window cursor is set to an arrow before the modal dialog blocks this call,
            ' so the pointer is usable while the dialog is open.
            System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
            .ShowDialog()

            Mouse_Change_Dimensions = SpUserControl.Display(0)

        End With
    End Function
    ''' <summary>
    ''' Returns the text before the first null character, or the whole string if there is none. For
    ''' example, "AB" &amp; vbNullChar &amp; "CD" gives "AB".
    ''' </summary>
    Public Function ProcessNullTermSting(ByRef sNTermStr As String) As String
        Dim sTemp As String
        Dim iPos As Short
        sTemp = sNTermStr
        iPos = InStr(sTemp, vbNullChar)
        If iPos > 0 Then
            sTemp = Left(sTemp, iPos - 1)
        End If
        ProcessNullTermSting = sTemp
    End Function
    ''' <summary>
    ''' Hands the handlers, control and dataset to the given end-lengths dialog, shows it modally,
    ''' and calls Display(0) after it closes. The dialog instance is supplied and owned by the
    ''' caller.
    ''' </summary>
    Public Function Compare_Endlengths(ByRef SpUserControl As STDrawings, ByRef oMechEventHandler As Object, ByRef oMechLabelledValue As Object, ByRef SPDataset As SPDataset, ByRef afEndLengths As fEndLengths) As Integer
        With afEndLengths
            .MechEventHandler = oMechEventHandler
            .MechLabelledValue = oMechLabelledValue

            .SpUserControl = SpUserControl

            .DataSource = SPDataset

            .ShowDialog()
            SpUserControl.Display(0)
        End With
    End Function
    ''' <summary>
    ''' Positions the dialog from Canvas offsets alone, with no DrawingPackage case. Env must not be
    ''' Nothing, since its members are read without a check.
    ''' </summary>
    Public Function Component_Dimensions(ByRef iDimension As Short, ByRef X As Single, ByRef Y As Single, ByRef SpPicture As DrawingBox, ByRef Setplan As UserControl, ByRef Env As SPEnvelope, ByRef afComponentDimensions As fComponentDimensions) As Integer
        With afComponentDimensions
            .Dimension = iDimension
            Dim XPos, Ypos As Single
            XPos = SpPicture.ScaleX(X - SpPicture.ScaleLeft, SpPicture.ScaleMode, vbTwips)
            Ypos = SpPicture.ScaleY(Y - SpPicture.ScaleTop, SpPicture.ScaleMode, vbTwips)
            SpPicture.ScaleMode = vbTwips

            .LeftPosition = XPos + Canvas.GetLeft(Setplan) + SpPicture.Left
            .TopPosition = Ypos + Canvas.GetTop(Setplan) + SpPicture.Top

            SpPicture.ScaleMode = vbUser


            .Identification = Env.Identification
            .Diameter = Env.Diameter
            .Length = Env.Length
            .Location = Env.Location
            .Volume = Env.Volume
            .Weight = Env.Weight
            .Units = Env.Units
            ' The dialog's FlangeType is filled from the envelope's EnvelopeType.
            .FlangeType = Env.EnvelopeType
            .MinNozzleLocation = Env.MinNozzleLocation
            .RelatedType = Env.RelatedType
            .RelatedVolume = Env.RelatedVolume
            .RelatedWeight = Env.RelatedWeight

            System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow

            .ShowDialog()
        End With

    End Function
    ''' <summary>
    ''' Computes the on-canvas position in the same way as the dialog routines, but opens no dialog
    ''' here. It passes the category and the twips coordinates on to LoadACategory.
    ''' </summary>
    Public Function Display_TubeLayout_DataEditor(ByRef sIdent As STDrawings.TubeLayoutCategory, ByRef SpUserControl As STDrawings, ByRef SetPict As DrawingBox, ByRef Setplan As UserControl, ByRef X As Single, ByRef Y As Single) As Integer
        Dim XPos, Ypos As Single
        XPos = SetPict.ScaleX(X - SetPict.ScaleLeft, SetPict.ScaleMode, vbTwips)
        Ypos = SetPict.ScaleY(Y - SetPict.ScaleTop, SetPict.ScaleMode, vbTwips)
        SetPict.ScaleMode = vbTwips

        Dim sCanX As Double = XPos + Canvas.GetLeft(Setplan) + SetPict.Left
        Dim sCanY As Double = Ypos + Canvas.GetTop(Setplan) + SetPict.Top
        ' The box is returned to user units before LoadACategory runs, so anything that routine
        ' draws uses the drawing scale rather than twips.
        SetPict.ScaleMode = vbUser
        Call LoadACategory(Setplan, sIdent, sCanX, sCanY)

    End Function
End Module
