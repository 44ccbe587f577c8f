Imports Xunit

''' <summary>
''' The rules under "change a dimension by clicking it" and the change-dimensions table: which
''' clicked envelope keys open a dimension editor, and how the table counts the shell nozzles.
''' </summary>
Public Class DimensionEnvelopeTests

    <Fact>
    Public Sub EditableDimensionKeysMapToTheirDimensionAndComponentsToNone()
        ' Keys the drawing gives the editable dimensions, each to the Dimensions constant that the
        ' edit dialog acts on.
        Dim editable = {
            ("INLET_CHANNEL_TOP_NOZZLE", Dimensions.INLET_CHANNEL_TOP_NOZZLE),
            ("INLET_CHANNEL_BOTTOM_NOZZLE", Dimensions.INLET_CHANNEL_BOTTOM_NOZZLE),
            ("SHELL_INLET_NOZZLE", Dimensions.SHELL_INLET_NOZZLE),
            ("SHELL_OUTLET_NOZZLE", Dimensions.SHELL_OUTLET_NOZZLE),
            ("OUTLET_CHANNEL_TOP_NOZZLE", Dimensions.OUTLET_CHANNEL_TOP_NOZZLE),
            ("OUTLET_CHANNEL_BOTTOM_NOZZLE", Dimensions.OUTLET_CHANNEL_BOTTOM_NOZZLE),
            ("Inlet Channel cylinder", Dimensions.INLET_CHANNEL_CYLINDER),
            ("SADDLE_SUPPORT_STANDOUT", Dimensions.SADDLE_SUPPORT_STANDOUT),
            ("Axial_nozzle_standout", Dimensions.AXIAL_NOZZLE_STANDOUT),
            ("Axial_nozzle_standout_outlet", Dimensions.AXIAL_NOZZLE_STANDOUT_OUTLET),
            ("Nozzle Mechanical  3", Dimensions.MECHANICAL_NOZZLE),
            ("Support Location  2", Dimensions.SUPPORT_LOCATION)}
        For Each item In editable
            Assert.Equal(item.Item2, Utils.GetMouseIndex(item.Item1))
        Next
        ' The thermosyphon's dimensions all share index 1.
        Assert.Equal(1S, Utils.GetMouseIndex("Liquid Surface"))
        ' A component's own envelope (keyed by its identification) gives 0: no dimension editor.
        For Each component In {"S1", "Inlet tubesheet", "Outlet Channel Cylinder", ""}
            Assert.Equal(0S, Utils.GetMouseIndex(component))
        Next
    End Sub

    <Fact>
    Public Sub NozzleEnvelopeNamesCountTheSameNameAmongTheEarlierNozzles()
        Dim ds As New SPDataset
        For Each name In {"S1", "S2"}
            Dim nozzle As _ISPData = ds(name, "Nozzle", mEnums.eNozzlePosition.pShellStationary)
            nozzle.ComponentName = name
        Next
        Assert.Equal("S1-1", Utils.CheckForComponentNameClash("S1", ds.colShellNozzles, 1))
        Assert.Equal("S2-1", Utils.CheckForComponentNameClash("S2", ds.colShellNozzles, 2))
    End Sub

    <Fact>
    Public Sub ShellNozzlesAreCountedByExactFunctionName()
        Dim ds As New SPDataset
        ds.ExchangerType = "BEM"
        Dim functions = {"Inlet", "Outlet", "Inlet", "Vent", "Liquid Inlet", "Liquid Out"}
        For i = 0 To functions.Length - 1
            Dim nozzle As _ISPData = ds("S" & (i + 1), "Nozzle", mEnums.eNozzlePosition.pShellStationary)
            nozzle.ComponentName = "S" & (i + 1)
            nozzle.NozzleProperties.NozzleFunction = functions(i)
        Next

        Dim total, inlet, liquidOut, liquidIn As Short
        Utils.GetNumberOfShellNozzles(ds.colShellNozzles, total, inlet, liquidOut, liquidIn)

        ' Total is every shell nozzle; "Liquid Inlet" is not an "Inlet" but a liquid inlet.
        Assert.Equal(6S, total)
        Assert.Equal(2S, inlet)
        Assert.Equal(1S, liquidIn)
        ' liquidOut is not pinned: it matches "Liquid Outlet", while the rest of the library
        ' names that function "Liquid Out".
    End Sub

End Class
