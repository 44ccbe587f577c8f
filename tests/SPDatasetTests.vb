Imports Xunit

''' <summary>
''' The host's data feed: SPDataset parses the exchanger type and hands out the parts it is asked
''' for by name through its default indexer.
''' </summary>
Public Class SPDatasetTests

    <Fact>
    Public Sub ExchangerTypeIsSplitIntoFrontShellAndRear()
        Dim ds As New SPDataset
        ds.ExchangerType = "bem"
        Assert.Equal("B", ds.Exchanger.FrontType)
        Assert.Equal("E", ds.Exchanger.ShellType)
        Assert.Equal("M", ds.Exchanger.RearType)

        ' A value with "*" longer than three characters keeps only its first three characters and
        ' is not parsed again.
        ds.ExchangerType = "AKT*2"
        Assert.Equal("AKT", ds.ExchangerType)
        Assert.Equal("B", ds.Exchanger.FrontType)
    End Sub

    <Fact>
    Public Sub ComponentFindsFixedPartsAndCreatesNozzlesWithTheirParts()
        Dim ds As New SPDataset
        Assert.Same(ds.ShellCylinder, ds("Shell:Cylinder:Shell"))
        Assert.Same(ds.StationaryHeadCylinder, ds.Component("Inlet Channel:Cylinder:Inlet Channel"))

        Dim nozzle As _ISPData = ds("S1", "Nozzle", mEnums.eNozzlePosition.pShellStationary)
        nozzle.ComponentName = "S1"
        Assert.Single(ds.colShellNozzles)
        Dim created As SPNozzle = ds.colShellNozzles(0)
        Assert.Same(created, nozzle)
        Assert.Same(ds.ShellCylinder, created.Cylinder)

        ' The part names end in the part type; the nozzle is found again by its own name.
        Dim flange = ds("S1 Nozzle Flange", "Nozzle Flange", mEnums.eNozzlePosition.pShellStationary)
        Assert.Same(created.NozzleFlange, flange)
        Assert.True(created.FlangeDataSupplied)
        Assert.Same(created.BoltedCover, ds("S1 Bolted Cover", "Bolted Cover", mEnums.eNozzlePosition.pShellStationary))
        Assert.Same(created, ds("S1 Nozzle Pad", "Nozzle Pad", mEnums.eNozzlePosition.pShellStationary))
        Assert.NotNull(created.NozzlePad)
        Assert.Same(created.Dome, ds("S1 Nozzle Dome", "Nozzle Dome", mEnums.eNozzlePosition.pShellStationary))
        Assert.Single(ds.colShellNozzles)

        ' A head nozzle goes into its own list.
        Assert.NotNull(ds("T1", "Nozzle", mEnums.eNozzlePosition.pTubeStationary))
        Assert.Single(ds.colStatHeadNozzles)

        ' The shell's outlet flange answers to both of its names.
        Dim outletFlange As _ISPData = ds("Girth Flange:Flange:Shell:Outlet Channel")
        outletFlange.ComponentName = "Girth Flange:Flange:Shell:Outlet Channel"
        Assert.Same(outletFlange, ds("Girth Flange:Flange:Outlet Channel"))
    End Sub

    <Fact>
    Public Sub ComponentWithAnUnknownOrEmptyNameGivesNothing()
        Dim ds As New SPDataset
        Assert.Null(ds.Component("No such part"))
        Assert.Null(ds.Component(""))
        ' A nozzle part type without a position is not created.
        Assert.Null(ds.Component("S1", "Nozzle"))
        Assert.Empty(ds.colShellNozzles)
    End Sub

End Class
