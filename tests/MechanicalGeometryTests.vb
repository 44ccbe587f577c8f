Imports Xunit

''' <summary>
''' The setting plan's geometry (job "draw the full setting plan" in mechanical mode): head and
''' shell lengths and nozzle locations worked out from the exchanger's given dimensions.
''' </summary>
''' <remarks>
''' Only given lengths and locations are used: a defaulted one goes through
''' Utils.RoundUpToNearestFraction, which reads DrawSubroutines.Details and so needs WPF.
''' </remarks>
Public Class MechanicalGeometryTests

    <Fact>
    Public Sub GivenBemExchangerGetsItsHeadAndShellLengthsAndNozzleLocations()
        Dim ds As New SPDataset
        ds.ExchangerType = "BEM"
        ds.TubeDistanceBetweenWelds = 0.05
        ds.ShellDistanceBetweenWelds = 0.05
        SetCylinder(ds("Shell:Cylinder:Shell"), 0.5, 0.008, 2.8)
        SetCylinder(ds("Inlet Channel:Cylinder:Inlet Channel"), 0.5, 0.01, 0.4)
        SetCylinder(ds("Outlet Channel:Cylinder:Outlet Channel"), 0.5, 0.01, 0.45)
        ' Slip-on flanges count edge + hub + land - set-in: 60 + 20 + 5 - 10 = 75, and 50.
        SetFlange(ds("Girth Flange:Flange:Inlet Channel:Inlet Tubesheet"), "SO", 0.06, 0.02, 0.005, 0.01)
        SetFlange(ds("Girth Flange:Flange:Outlet Channel:Outlet Tubesheet"), "SO", 0.05)
        AddNozzle(ds, "T1", mEnums.eNozzlePosition.pTubeStationary, "Inlet", 0.2, 0.2)
        AddNozzle(ds, "T2", mEnums.eNozzlePosition.pTubeRear, "Outlet", 0.15, 0.25)
        AddNozzle(ds, "S1", mEnums.eNozzlePosition.pShellStationary, "Inlet", 0.15, 0.3).NozzlePadProperties.ReinforcingPadDiameter = 0.3
        AddNozzle(ds, "S2", mEnums.eNozzlePosition.pShellStationary, "Outlet", 0.1, 2.5).NozzleProperties.ReinforcementLength = 0.2

        RunGeometry(ds)

        ' B front (dished): only the tubesheet flange comes off the given 400; M rear: 450 - 50.
        Assert.Equal(400.0, ds.StationaryHeadCylinder.OverallLength, 3)
        Assert.Equal(325.0, ds.StationaryHeadCylinder.Length, 3)
        Assert.Equal(400.0, ds.RearHeadCylinder.Length, 3)
        ' Fixed tubesheets at both ends: the shell has no flanges to remove.
        Assert.Equal(2800.0, ds.ShellCylinder.Length, 3)
        ' Front nozzle behind a dished head keeps its location; rear ones lose the tubesheet flange.
        Assert.Equal(200.0, ds.colStatHeadNozzles(0).Location, 3)
        Assert.Equal(200.0, ds.colRearHeadNozzles(0).Location, 3)
        ' No shell girth flange, so the shell nozzles sit where they were given.
        Assert.Equal(300.0, ds.colShellNozzles(0).Location, 3)
        Assert.Equal(2500.0, ds.colShellNozzles(1).Location, 3)
        ' MinLocation = largest of gap + 2t + D/2, gap + 2t + pad/2, reinforcement (gap 50 mm):
        ' T1 50 + 20 + 100 = 170; S1 pad 50 + 16 + 150 = 216; S2 reinforcement 200 > 116.
        Assert.Equal(170.0, ds.colStatHeadNozzles(0).MinLocation, 3)
        Assert.Equal(216.0, ds.colShellNozzles(0).MinLocation, 3)
        Assert.Equal(200.0, ds.colShellNozzles(1).MinLocation, 3)
    End Sub

    <Fact>
    Public Sub GivenHeadLengthLosesOnlyTheFlangesThatCountAtItsEnds()
        Dim ds As New SPDataset
        ds.ExchangerType = "AEL"
        SetCylinder(ds("Shell:Cylinder:Shell"), 0.6, 0.008, 3.0)
        SetCylinder(ds("Inlet Channel:Cylinder:Inlet Channel"), 0.6, 0.01, 0.5)
        SetCylinder(ds("Outlet Channel:Cylinder:Outlet Channel"), 0.6, 0.01, 0.45)
        SetFlange(ds("Girth Flange:Flange:Inlet Channel:Bolted Cover"), "SO", 0.05, 0.015, 0.005, 0.01)
        SetFlange(ds("Girth Flange:Flange:Inlet Channel:Inlet Tubesheet"), "SO", 0.06)
        ' Only slip-on flanges add thickness: this weld-neck cover flange counts 0.
        SetFlange(ds("Girth Flange:Flange:Outlet Channel:Bolted Cover"), "WN", 0.07)
        SetFlange(ds("Girth Flange:Flange:Outlet Channel:Outlet Tubesheet"), "SO", 0.04)
        AddNozzle(ds, "T1", mEnums.eNozzlePosition.pTubeStationary, "Inlet", 0.2, 0.25)
        AddNozzle(ds, "T2", mEnums.eNozzlePosition.pTubeRear, "Outlet", 0.2, 0.2)

        RunGeometry(ds)

        ' A front: 500 - cover (50 + 15 + 5 - 10 = 60) - tubesheet 60 = 380, OverallLength kept.
        Assert.Equal(500.0, ds.StationaryHeadCylinder.OverallLength, 3)
        Assert.Equal(380.0, ds.StationaryHeadCylinder.Length, 3)
        ' Front nozzles are measured past the cover flange: 250 - 60.
        Assert.Equal(190.0, ds.colStatHeadNozzles(0).Location, 3)
        ' L rear: 450 - cover 0 (weld neck) - tubesheet 40.
        Assert.Equal(410.0, ds.RearHeadCylinder.Length, 3)
        ' Rear nozzles are measured past the tubesheet flange, not the cover: 200 - 40.
        Assert.Equal(160.0, ds.colRearHeadNozzles(0).Location, 3)
        Assert.Equal(3000.0, ds.ShellCylinder.Length, 3)
    End Sub

    ''' <summary>The mechanical-mode calls of the setting plan, as STDrawings.SettingPlan.vb:241-245 makes them.</summary>
    Private Shared Sub RunGeometry(ds As SPDataset)
        MechanicalGeometry.CalculateCylinderLengths(ds.Exchanger, ds.ExchTubes, ds.StationaryHeadCylinder, ds.colStatHeadNozzles, ds.ShellCylinder, ds.colShellNozzles, ds.RearHeadCylinder, ds.colRearHeadNozzles, ds.VTypeInlet, ds.VTypeOutlet, ds.colFlanges, ds.InletTubeSheet, ds.OutletTubesheet, ds.TubeDistanceBetweenWelds * 1000, ds.ShellInletCylinder, ds.ShellOutletCylinder, ds.ShellInletCone, ds.ShellOutletCone, ds.InletChannelDishedHead, ds.OutletChannelDishedHead, ds.FloatingDish, ds.ExchangerUnits, ds.FloatingDishToShellClearance * 1000, ds.colSupports)
        MechanicalGeometry.CalculateShellNozzleLocations(ds)
    End Sub

    ''' <summary>Sizes in metres, as the host writes them through _ISPData.</summary>
    Private Shared Sub SetCylinder(cylinder As _ISPData, diameter As Single, thickness As Single, length As Single)
        cylinder.Diameter = diameter
        cylinder.Thickness = thickness
        cylinder.Length = length
    End Sub

    Private Shared Sub SetFlange(flange As _ISPData, type As String, edge As Single, Optional hub As Single = 0, Optional land As Single = 0, Optional setIn As Single = 0)
        With flange.FlangeProperties
            .FlangeTypeString = type
            .EdgeThickness = edge
            .HubLength = hub
            .HubLandLength = land
            .WeldSetInDistance = setIn
        End With
    End Sub

    Private Shared Function AddNozzle(ds As SPDataset, name As String, position As mEnums.eNozzlePosition, nozzleFunction As String, diameter As Single, location As Single) As _ISPData
        Dim nozzle As _ISPData = ds(name, "Nozzle", position)
        nozzle.ComponentName = name
        With nozzle.NozzleProperties
            .NozzleFunction = nozzleFunction
            .OutsideDiameter = diameter
            .Location = location
        End With
        Return nozzle
    End Function

End Class
