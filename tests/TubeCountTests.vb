Imports Xunit
Imports ATVDB2Exchanger

''' <summary>Tube count of the layout, read from the host's exchanger database model (TubeLineEditing.CountTotalTubes).</summary>
Public Class TubeCountTests

    ' Pitch 25 mm, stored in metres as the loader reads it (tubePitchInLine * 1000 = TubePitch).
    Private Const Pitch As Double = 0.025

    Private Shared Function NewExchanger(ByVal orientation As mEnums.eTubeLineOrientation, ByVal passes As Integer) As Exchanger
        Dim ex As New Exchanger
        ex.TubeBundle.tubePitchInLine.Value = Pitch
        ex.TubeBundle.tubeLineOrient.Value = orientation
        ex.TubeBundle.SetSubGroupCount("PassRegion", passes)
        Return ex
    End Function

    ''' <summary>Writes line j of the pass the way UpdateTubeLineData does: count raised to j, then the ends in mm / 1000.</summary>
    Private Shared Sub WriteLine(ByVal pass As PassRegion, ByVal j As Integer, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        pass.SetSubGroupCount("TubeLine", j)
        With pass.TubeLine.Item(j).CentrePosition
            .Item(1).xValue = x1 / 1000
            .Item(1).yValue = y1 / 1000
            .Item(2).xValue = x2 / 1000
            .Item(2).yValue = y2 / 1000
        End With
    End Sub

    <Fact>
    Public Sub RowLinesOfAllPassesAreCounted()
        Dim ex = NewExchanger(mEnums.eTubeLineOrientation.lTLRow, 2)
        Dim p1 = ex.TubeBundle.PassRegion.Item(1)
        Dim p2 = ex.TubeBundle.PassRegion.Item(2)
        ' Tubes on a row = round(|x2 - x1| / pitch) + 1; y plays no part.
        WriteLine(p1, 1, -100, 12.5, 100, 12.5)     ' 200 / 25 = 8 -> 9
        WriteLine(p1, 2, -75, 37.5, 75, 37.5)       ' 150 / 25 = 6 -> 7
        WriteLine(p2, 1, -100, -12.5, 100, -12.5)   ' 9
        ' A span just short of a pitch multiple is rounded, not cut: 99.99 / 25 = 3.9996 -> 4 -> 5.
        WriteLine(p2, 2, 0, -37.5, 99.99, -37.5)
        Assert.Equal(9 + 7 + 9 + 5, TubeLineEditing.CountTotalTubes(ex))
    End Sub

    <Fact>
    Public Sub ColumnLinesAreCountedAlongY()
        Dim ex = NewExchanger(mEnums.eTubeLineOrientation.lTLColumn, 1)
        Dim p1 = ex.TubeBundle.PassRegion.Item(1)
        ' Columns keep x fixed: round(|y2 - y1| / pitch) + 1. Counting along x would give 1 + 1.
        WriteLine(p1, 1, 12.5, -100, 12.5, 100)     ' 9
        WriteLine(p1, 2, 37.5, -50, 37.5, 50)       ' 5
        Assert.Equal(14, TubeLineEditing.CountTotalTubes(ex))
    End Sub

End Class
