' Lets the user choose whether the front and rear end lengths sent onward come from the calculated
' or the input dimensions of an exchanger dataset. The four write-only properties must be set
' before the window loads, because Loaded reads the dataset and the STDrawings instance to fill
' the labels and the checkbox. Apply stores the checkbox state in that instance's
' EndLengthUpdateArray(0). It then passes four dimensions and the two handler objects to
' MechanicalGeometry.SendMechanicalEndlengthsToMechx. OK runs Apply and then closes, and closing
' drops all four references.
Imports EDRDrawingUtils
Imports System.Windows
Public Class fEndLengths
    Private oMechEventHandler As Object
    Private oMechLabelledValue As Object
    ''' <summary>
    ''' Supplied by the caller, this keeps the checkbox choice in EndLengthUpdateArray(0), so the
    ''' next dialog given the same instance opens with it.
    ''' </summary>
    Private LastInstance As STDrawings
    Private objSpDataset As SPDataset

    Public WriteOnly Property DataSource() As SPDataset
        Set(ByVal value As SPDataset)
            objSpDataset = value
        End Set

    End Property

    Public WriteOnly Property MechEventHandler() As Object
        Set(ByVal value As Object)
            oMechEventHandler = value
        End Set
    End Property

    Public WriteOnly Property MechLabelledValue() As Object
        Set(ByVal value As Object)
            oMechLabelledValue = value
        End Set
    End Property

    Public WriteOnly Property SpUserControl() As Object
        Set(ByVal value As Object)
            LastInstance = value
        End Set
    End Property

    Private Sub cbApply_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cbApply.Click
        Dim EndLengthFront As Single
        Dim EndLengthRear As Single
        Dim Bolt2TubesheetFront As Single
        Dim Bolt2TubesheetRear As Single
        With objSpDataset
            'Front End Length
            If cbUpdate0.IsChecked = True Then
                LastInstance.EndLengthUpdateArray(0) = True
            Else
                LastInstance.EndLengthUpdateArray(0) = False
            End If
            ' One flag picks the whole set. Checked takes indices 20 to 23, the ones shown as
            ' calculated values. Unchecked takes 24 to 27, the ones shown as input values. Front
            ' and rear always switch together.
            If LastInstance.EndLengthUpdateArray(0) = True Then
                EndLengthFront = .ExchangerDimensions(20)
                Bolt2TubesheetFront = .ExchangerDimensions(22)
                EndLengthRear = .ExchangerDimensions(21)
                Bolt2TubesheetRear = .ExchangerDimensions(23)
            Else
                EndLengthFront = .ExchangerDimensions(24)
                Bolt2TubesheetFront = .ExchangerDimensions(26)
                EndLengthRear = .ExchangerDimensions(25)
                Bolt2TubesheetRear = .ExchangerDimensions(27)

            End If
        End With
        Call MechanicalGeometry.SendMechanicalEndlengthsToMechx(EndLengthFront, _
                                                                EndLengthRear, _
                                                                Bolt2TubesheetFront, _
                                                                Bolt2TubesheetRear, _
                                                                oMechEventHandler, _
                                                                oMechLabelledValue)
    End Sub

    Private Sub cbCancel_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cbCancel.Click
        Me.Close()
    End Sub

    Private Sub cbOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cbOK.Click
        ' Calls the Apply handler directly, so OK sends exactly what Apply would before closing.
        cbApply_Click(cbApply, New RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub fEndLengths_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Dim vUnits As Short
        Dim dMeterConversion As Single

        lTitle0.Text = "End Length at Front Head"
        lTitle1.Text = "End Length at Rear Head"

        With objSpDataset
            vUnits = .ExchangerUnits
            ' The factor treats stored dimensions as meters: 39.37008 gives inches, so 0.5
            ' displays as 19.685, and otherwise 1000 gives millimetres.
            If vUnits = eUnits.English Then
                dMeterConversion = 39.37008
            Else
                '1000 for mm
                dMeterConversion = 1000
            End If
            ' The Single product is put into Text by implicit conversion to a string.
            lInputValue0.Text = .ExchangerDimensions(24) * dMeterConversion
            lInputValue1.Text = .ExchangerDimensions(25) * dMeterConversion
            lCalculatedValue0.Text = .ExchangerDimensions(20) * dMeterConversion
            lCalculatedValue1.Text = .ExchangerDimensions(21) * dMeterConversion
            With LastInstance
                If .EndLengthUpdateArray(0) = True Then
                    cbUpdate0.IsChecked = True
                Else
                    cbUpdate0.IsChecked = False
                End If
            End With
        End With
    End Sub

    Private Sub fEndLengths_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Releasing the references keeps the closed window from holding the dataset, the handlers
        ' or the drawing instance.
        oMechEventHandler = Nothing
        oMechLabelledValue = Nothing
        objSpDataset = Nothing
        LastInstance = Nothing
    End Sub
End Class
