' A WPF window that shows the size, volume and weight of one vessel component, choosing its labels
' by keywords in the component's identification. The caller sets the public properties, which only
' store values in fields, and then shows the window. The Loaded handler reads those fields once,
' so values set after loading don't reach the display. It converts each value with factors and
' unit suffixes from the shared chaUnits and fpaCon tables, fills rows of label and value text
' blocks through lProperty and lValue, hides unused rows, sizes the window to the last visible row
' and places it on screen.
Imports System.Windows
Imports System.Windows.Controls
Public Class fComponentDimensions
    Private iDimension As Short
    ''' <summary>
    ''' Column index into chaUnits and fpaCon, and compared with eUnits.English to pick the length
    ''' factor, so it must be set before the window loads.
    ''' </summary>
    Private iUnits As Short
    Private fLocation As Single
    Private fDiameter As Single
    Private fLength As Single
    Private fWeight As Single
    Private fVolume As Single
    Private fMinNozzleLocation As Single
    Private fRelatedWeight As Single
    Private fRelatedVolume As Single
    Private sRelatedType As String
    Private sFlangeType As String
    Private sIdentification As String

    ''' <summary>
    ''' Screen coordinates applied in Loaded; the left one is pulled back to fit the primary screen,
    ''' the top one is used as given.
    ''' </summary>
    Private MyTopPosition As Single
    Private MyLeftPosition As Single

    Public Property Dimension() As Short
        Get
            Return iDimension
        End Get
        Set(ByVal Value As Short)
            iDimension = Value
        End Set
    End Property

    Public Property Identification() As String
        Get
            Return sIdentification
        End Get
        Set(ByVal Value As String)
            sIdentification = Value
        End Set
    End Property

    Public Property Diameter() As Single
        Get
            Return fDiameter
        End Get
        Set(ByVal Value As Single)
            fDiameter = Value
        End Set
    End Property

    Public Property Length() As Single
        Get
            Return fLength
        End Get
        Set(ByVal Value As Single)
            fLength = Value
        End Set
    End Property

    Public Property Location() As Single
        Get
            Return fLocation
        End Get
        Set(ByVal Value As Single)
            fLocation = Value
        End Set
    End Property

    Public Property LeftPosition() As Single
        Get
            Return MyLeftPosition
        End Get
        Set(ByVal Value As Single)
            MyLeftPosition = Value
        End Set
    End Property

    Public Property TopPosition() As Single
        Get
            Return MyTopPosition
        End Get
        Set(ByVal Value As Single)
            MyTopPosition = Value
        End Set
    End Property

    Public Property Weight() As Single
        Get
            Return fWeight
        End Get
        Set(ByVal Value As Single)
            fWeight = Value
        End Set
    End Property


    Public Property Volume() As Single
        Get
            Return fVolume
        End Get
        Set(ByVal Value As Single)
            fVolume = Value
        End Set
    End Property


    Public Property Units() As Short
        Get
            Return iUnits
        End Get
        Set(ByVal Value As Short)
            iUnits = Value
        End Set
    End Property

    Public Property FlangeType() As String
        Get
            Return sFlangeType
        End Get
        Set(ByVal Value As String)
            sFlangeType = Value
        End Set
    End Property

    Public Property MinNozzleLocation() As Single
        Get
            Return fMinNozzleLocation
        End Get
        Set(ByVal Value As Single)
            fMinNozzleLocation = Value
        End Set
    End Property

    Public Property RelatedWeight() As Single
        Get
            Return fRelatedWeight
        End Get
        Set(ByVal Value As Single)
            fRelatedWeight = Value
        End Set
    End Property

    Public Property RelatedVolume() As Single
        Get
            Return fRelatedVolume
        End Get
        Set(ByVal Value As Single)
            fRelatedVolume = Value
        End Set
    End Property

    Public Property RelatedType() As String
        Get
            Return sRelatedType
        End Get
        Set(ByVal Value As String)
            sRelatedType = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps a row index 0 to 8 onto the named label text blocks so rows can be handled in loops;
    ''' any other index gives Nothing, and the Loaded handler only asks for 0 to 8.
    ''' </summary>
    Private Function lProperty(ByVal index As Integer) As TextBlock
        Select Case index
            Case 0 : Return lProperty0
            Case 1 : Return lProperty1
            Case 2 : Return lProperty2
            Case 3 : Return lProperty3
            Case 4 : Return lProperty4
            Case 5 : Return lProperty5
            Case 6 : Return lProperty6
            Case 7 : Return lProperty7
            Case 8 : Return lProperty8
            Case Else : Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Value-column counterpart of lProperty, with the same index range and the same Nothing for
    ''' other indexes.
    ''' </summary>
    Private Function lValue(ByVal index As Integer) As TextBlock
        Select Case index
            Case 0 : Return lValue0
            Case 1 : Return lValue1
            Case 2 : Return lValue2
            Case 3 : Return lValue3
            Case 4 : Return lValue4
            Case 5 : Return lValue5
            Case 6 : Return lValue6
            Case 7 : Return lValue7
            Case 8 : Return lValue8
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' The first branch whose keyword appears anywhere in the lowercased identification decides the
    ''' layout, so an identification holding both cylinder and flange is laid out as a cylinder.
    ''' With no keyword, only row 0 is filled, and the window height and other rows stay as the
    ''' markup defines them.
    ''' </summary>
    Private Sub fCompDim_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim s1 As String
        Dim s2 As String
        Dim s3 As String
        Dim conver As Single
        Dim conVelume As String
        Dim conWeigh As Single
        Dim I As Short

        ' Unit suffixes for length, volume and weight, taken from rows 6, 22 and 13 of chaUnits in
        ' the current unit column.
        s1 = CStr(chaUnits(6, iUnits))
        s2 = CStr(chaUnits(22, iUnits))
        s3 = CStr(chaUnits(13, iUnits))

        ' Lengths are scaled here, not through fpaCon: English multiplies by 0.03937008, so a
        ' stored 1000 shows as 39.37008 plus the length suffix, while any other unit shows the
        ' stored number.
        If iUnits = eUnits.English Then
            conver = 0.03937008
        Else
            conver = 1
        End If

        ' The volume factor is kept as text and turned back into a Double at each use, while the
        ' weight factor stays numeric.
        conVelume = CStr(fpaCon(22, iUnits))
        conWeigh = fpaCon(13, iUnits)

        Me.Title = sIdentification

        ' Row 0 starts as a diameter row for every branch; later branches may relabel it, and the
        ' cone branch replaces its value with the length.
        lProperty(0).Text = "Diameter"
        lValue(0).Text = CStr(fDiameter * conver) & s1

        If InStr(LCase(sIdentification), "cylinder") <> 0 Then

            lProperty(0).Text = "Outside Diameter"

            lProperty(1).Text = "Length"
            lValue(1).Text = CStr(fLength * conver) & s1

            lProperty(2).Text = "Inside Volume"
            ' The format ###0.0## keeps one to three decimals: 2.5 shows as 2.5, 12.34567 as
            ' 12.346 and 0 as 0.0.
            lValue(2).Text = (fVolume * CType(conVelume, Double)).ToString("###0.0##") & s2

            lProperty(3).Text = "Weight"
            ' CInt rounds half to even (12.5 gives 12, 13.5 gives 14). It raises
            ' OverflowException only beyond the Integer range.
            lValue(3).Text = CStr(CInt(fWeight * conWeigh)) & s3

            ' The window is made to end 300 units below the bottom of the last visible row, found
            ' from that row's canvas top plus its height.
            Me.Height = CType(Canvas.GetTop(lProperty(3)), Double) + lProperty(3).Height + 300

            ' Rows 4 to 8 are collapsed so only the four filled rows remain.
            For I = 4 To 8
                lProperty(I).Visibility = Visibility.Collapsed
                lValue(I).Visibility = Visibility.Collapsed
            Next

        ElseIf InStr(LCase(sIdentification), "flange") <> 0 Then

            ' A flange keeps the Diameter label from row 0 and shows its flange type text without
            ' conversion.
            lProperty(1).Text = "Type"
            lValue(1).Text = sFlangeType

            lProperty(2).Text = "Inside Volume"
            lValue(2).Text = (fVolume * CType(conVelume, Double)).ToString("###0.0##") & s2

            lProperty(3).Text = "Weight"
            lValue(3).Text = CStr(CInt(fWeight * conWeigh)) & s3

            Me.Height = CType(Canvas.GetTop(lProperty(3)), Double) + lProperty(3).Height + 300

            For I = 4 To 8
                lProperty(I).Visibility = Visibility.Collapsed
                lValue(I).Visibility = Visibility.Collapsed
            Next

        ElseIf InStr(LCase(sIdentification), "dish") <> 0 Then

            lProperty(0).Text = "Outside Diameter"

            ' For a dish the stored length is shown as its height.
            lProperty(1).Text = "Height"
            lValue(1).Text = CStr(fLength * conver) & s1

            lProperty(2).Text = "Inside Volume"
            lValue(2).Text = (fVolume * CType(conVelume, Double)).ToString("###0.0##") & s2

            lProperty(3).Text = "Weight"
            lValue(3).Text = CStr(CInt(fWeight * conWeigh)) & s3

            Me.Height = CType(Canvas.GetTop(lProperty(3)), Double) + lProperty(3).Height + 300

            For I = 4 To 8
                lProperty(I).Visibility = Visibility.Collapsed
                lValue(I).Visibility = Visibility.Collapsed
            Next

        ElseIf InStr(LCase(sIdentification), "tubesheet") <> 0 Or InStr(LCase(sIdentification), "cover plate") <> 0 _
    Or InStr(LCase(sIdentification), "flat head") <> 0 Then

            ' Tubesheets, cover plates and flat heads show only diameter, width (the stored
            ' length) and weight, so rows 3 to 8 are hidden and the window is sized to row 2.
            lProperty(1).Text = "Width"
            lValue(1).Text = CStr(fLength * conver) & s1


            lProperty(2).Text = "Weight"
            lValue(2).Text = CStr(CInt(fWeight * conWeigh)) & s3

            Me.Height = CType(Canvas.GetTop(lProperty(2)), Double) + lProperty(2).Height + 300

            For I = 3 To 8
                lProperty(I).Visibility = Visibility.Collapsed
                lValue(I).Visibility = Visibility.Collapsed
            Next

        ElseIf InStr(LCase(sIdentification), "nozzle") <> 0 Then

            ' A nozzle fills all nine rows, so nothing is hidden; rows 6 to 8 describe its flange
            ' from the Related properties.
            lProperty(0).Text = "Outside Diameter"
            lProperty(1).Text = "Standout"
            lValue(1).Text = CStr(fLength * conver) & s1

            lProperty(2).Text = "Location"
            lValue(2).Text = CStr(fLocation * conver) & s1

            lProperty(3).Text = "Inside Volume"
            lValue(3).Text = (fVolume * CType(conVelume, Double)).ToString("###0.0##") & s2

            lProperty(4).Text = "Weight"
            lValue(4).Text = CStr(CInt(fWeight * conWeigh)) & s3

            lProperty(5).Text = "Min Location"
            lValue(5).Text = CStr(fMinNozzleLocation * conver) & s1

            lProperty(6).Text = "Flange Type"
            ' This flange type comes from RelatedType, not from FlangeType.
            lValue(6).Text = sRelatedType


            lProperty(7).Text = "Flange Inside Volume"
            lValue(7).Text = (fRelatedVolume * CType(conVelume, Double)).ToString("###0.0##") & s2

            lProperty(8).Text = "Flange Weight"
            ' Unlike the other weights, this value skips CInt, so it keeps its decimals.
            lValue(8).Text = CStr(fRelatedWeight * conWeigh) & s3

            Me.Height = CType(Canvas.GetTop(lProperty(8)), Double) + lProperty(8).Height + 300

        ElseIf InStr(LCase(sIdentification), "cone") <> 0 Then

            ' The cone overwrites row 0, so its diameter is never shown.
            lProperty(0).Text = "Length"
            lValue(0).Text = CStr(fLength * conver) & s1

            lProperty(1).Text = "Inside Volume"
            lValue(1).Text = (fVolume * CType(conVelume, Double)).ToString("###0.0##") & s2

            lProperty(2).Text = "Weight"
            lValue(2).Text = CStr(CInt(fWeight * conWeigh)) & s3

            Me.Height = CType(Canvas.GetTop(lProperty(2)), Double) + lProperty(2).Height + 300

            For I = 3 To 8
                lProperty(I).Visibility = Visibility.Collapsed
                lValue(I).Visibility = Visibility.Collapsed
            Next

        End If
        ' Keeps the window's right edge on the primary screen: with screen width 1920, window
        ' width 400 and left 1700, Left becomes 1520. The top position is not checked.
        If (MyLeftPosition + Me.Width) > SystemParameters.PrimaryScreenWidth Then
            Me.Left = (SystemParameters.PrimaryScreenWidth - Me.Width)
        Else
            Me.Left = (MyLeftPosition)
        End If
        Me.Top = (MyTopPosition)
    End Sub

    ''' <summary>
    ''' Fills rows 1 to 3 of both unit tables for unit columns 1 to 3; columns 1 and 3 hold the same
    ''' metric entries and column 2 the English ones.
    ''' </summary>
    Private Sub Setup_Units()
        chaUnits(1, 1) = "mm"
        chaUnits(1, 2) = "in"
        chaUnits(1, 3) = "mm"

        chaUnits(2, 1) = "kg"
        chaUnits(2, 2) = "lb"
        chaUnits(2, 3) = "kg"

        ' Convert.ToChar(179) gives the superscript three character, so these labels read as cubic
        ' units.
        chaUnits(3, 1) = "m" & Convert.ToChar(179)
        chaUnits(3, 2) = "ft" & Convert.ToChar(179)
        chaUnits(3, 3) = "m" & Convert.ToChar(179)

        ' Each factor in fpaCon sits at the same row and column as its suffix in chaUnits.
        fpaCon(1, 1) = 1000
        fpaCon(1, 2) = 39.37008
        fpaCon(1, 3) = 1000

        fpaCon(2, 1) = 1
        fpaCon(2, 2) = 2.20462
        fpaCon(2, 3) = 1

        fpaCon(3, 1) = 1
        fpaCon(3, 2) = 35.3147
        fpaCon(3, 3) = 1
    End Sub

End Class
