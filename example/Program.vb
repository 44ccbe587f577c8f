Imports System.Windows
Imports LorreVio

''' <summary>
''' A host window: it creates the drawing control, hands it a small exchanger and shows the full
''' setting plan.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        Dim app As New Application
        Dim window As New Window With {.Title = "Setting plan", .Width = 1100, .Height = 600}
        Dim drawing As New STDrawings
        window.Content = drawing
        drawing.Temp_Directory = IO.Path.GetTempPath().TrimEnd("\"c)
        drawing.DataSource = SmallExchanger()
        drawing.DisplayType = STDrawings.eSPDisplayType.spdtSettingPlanFull
        AddHandler window.Loaded, Sub() drawing.Display()
        app.Run(window)
    End Sub

    ''' <summary>A horizontal BEM exchanger, 500 mm shell, 3 m tubes; lengths through _ISPData in metres.</summary>
    Private Function SmallExchanger() As SPDataset
        Dim ds As New SPDataset
        ds.ExchangerType = "BEM"
        ds("Data Review").ExchangerOrientation = "Horizontal"
        ' The overall length that a drawing in the default, non-mechanical mode keeps.
        ds.ExchangerDimensions(0) = 4.0
        ds.NumberOfTubePasses = 1
        With ds("Shell:Cylinder:Shell")
            .Diameter = 0.5 : .Thickness = 0.008 : .Length = 2.8 : .VisibleLength = 2.8
        End With
        For Each head In {"Inlet Channel", "Outlet Channel"}
            With ds(head & ":Cylinder:" & head)
                .Diameter = 0.5 : .Thickness = 0.008 : .Length = 0.4 : .VisibleLength = 0.4
            End With
            With ds(head & ":Dished Head:" & head)
                .Diameter = 0.5 : .Thickness = 0.008 : .Height = 0.15
            End With
        Next
        ' The B front and the M rear are bolted to the tubesheets through girth flanges.
        For Each flangeName In {"Girth Flange:Flange:Inlet Channel:Inlet Tubesheet", "Girth Flange:Flange:Outlet Channel:Outlet Tubesheet"}
            Dim flange As _ISPData = ds(flangeName)
            flange.ComponentName = flangeName
            flange.Diameter = 0.65 : flange.Width = 0.05
        Next
        Dim nozzleFunction = {"Inlet", "Outlet"}
        Const ShellNozzle As Integer = 3 ' the nozzle position "shell, stationary end"
        For i = 0 To 1
            Dim nozzle As _ISPData = ds("S" & (i + 1), "Nozzle", ShellNozzle)
            nozzle.ComponentName = "S" & (i + 1)
            With nozzle.NozzleProperties
                .NozzleFunction = nozzleFunction(i) : .OutsideDiameter = 0.15 : .Thickness = 0.007
                .Standout = 0.3 : .NozzlePosition = 0.3 + 2.2 * i : .AxisAngle = 180 * i
            End With
        Next
        With ds("Tube Bundle:Tubes").TubeProperties
            .NumberOfTubes = 120 : .TubeDiameter = 0.019 : .TubeWallThickness = 0.002 : .TubeLength = 3
        End With
        With ds("Tube Bundle:Tube Cage").BaffleProperties
            .NumberOfBaffles = 5 : .BaffleCut = 25 : .BaffleThickness = 0.006 : .BafflePitch = 0.45
        End With
        For Each support In {"Shell:Saddle Support:Shell Fixed", "Shell:Saddle Support:Shell Sliding"}
            With ds(support)
                .ComponentName = support
                .SaddleSupportProperties.SupportPosition = If(support.EndsWith("Fixed"), 0.5, 2.3)
            End With
        Next
        Return ds
    End Function

End Module
