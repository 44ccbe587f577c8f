Imports Xunit

''' <summary>
''' Vibration and plugged marks on a tube line are also kept in the dataset's shared collections,
''' and a new vibration mark takes its number from the free slots there. The host calls
''' DeleteVibrationTubeLines and DeletePluggedTubeLines, which tests cannot reach, clear each
''' line's marks and then the shared collection; this takes the same steps on a line.
''' </summary>
Public Class TubeMarkTests

    <Fact>
    Public Sub MarksMadeAfterAClearAreNumberedAndKeptAgain()
        Dim ds As New SPDataset
        Dim line As New SPTubeLine
        line.ExchTubes = ds.ExchTubes

        ' An unpaired line has the six numbers 10 to 15.
        For i As Short = 1 To 6
            line.MarkVibrationTube(New SPTubeVibration With {.TubelineNumber = 1, .TubelineIndex = i}, ds.colVibrationTubes)
        Next
        line.MarkPluggedTube(New SPTubePlugged With {.TubelineNumber = 1, .TubelineIndex = 2}, ds.colPluggedTubes)

        line.UnmarkAllVibrationTube()
        ds.colVibrationTubes.Clear()
        line.UnmarkAllPluggedTube()
        ds.colPluggedTubes.Clear()

        Dim vibration As New SPTubeVibration With {.TubelineNumber = 1, .TubelineIndex = 3}
        line.MarkVibrationTube(vibration, ds.colVibrationTubes)
        Assert.Equal(10S, vibration.VibrationTubeIndex)
        Assert.Same(vibration, ds.colVibrationTubes.Values.Single())
        Assert.Same(vibration, line.VibrationTubes.Values.Single())

        ' The same tube plugged again replaces the old record in the shared collection.
        Dim plug As New SPTubePlugged With {.TubelineNumber = 1, .TubelineIndex = 2}
        line.MarkPluggedTube(plug, ds.colPluggedTubes)
        Assert.Same(plug, ds.colPluggedTubes.Values.Single())
        Assert.Equal(1S, ds.ExchTubes.NumberOfPluggedTubes)

        ' Marking that tube once more keeps the first record and the count.
        line.MarkPluggedTube(New SPTubePlugged With {.TubelineNumber = 1, .TubelineIndex = 2}, ds.colPluggedTubes)
        Assert.Same(plug, line.PluggedTubes.Values.Single())
        Assert.Equal(1S, ds.ExchTubes.NumberOfPluggedTubes)
    End Sub

End Class
