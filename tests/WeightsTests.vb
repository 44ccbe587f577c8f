Imports Xunit
Imports System.Math

''' <summary>Bundle weight (WeightsAndVolumes.BundleTotalWeight): the part weights it hands back and their sum.</summary>
Public Class WeightsTests

    ' A 0.6 m fixed-tubesheet bundle in steel (7850 kg/m3), all lengths in metres.
    Private Const Rho As Double = 7850, N As Integer = 200, TubeId As Double = 0.016, TubeWall As Double = 0.002, TubeLen As Double = 6
    Private Const BaffleD As Double = 0.59, BaffleT As Double = 0.006, Cut As Double = 25, HoleD As Double = 0.0204

    ''' <summary>Calls BundleTotalWeight; returns {tubes, baffles, tie rods, runner bars, strips, supports, full plate, total}.</summary>
    Private Shared Function Weigh(ByVal shellType As String, ByVal supportPlate As Boolean) As Double()
        Dim tubes, baffles, tieRods, runners, strips, supports, fullPlate As Single
        Dim total = WeightsAndVolumes.BundleTotalWeight(shellType, "S", N, TubeId, TubeWall, TubeLen, 0.57, Rho,
            8, 1, Rho, BaffleD, BaffleT, Cut, HoleD,
            6, 0.012, 5.5, Rho,
            4, 0.05, 0.01, 5.5, Rho,
            2, 0.05, 0.012, 6, Rho,
            2, tubes, baffles, tieRods, runners, strips, supports, supportPlate, BaffleD, fullPlate)
        Return New Double() {tubes, baffles, tieRods, runners, strips, supports, fullPlate, total}
    End Function

    Private Shared Sub Near(ByVal expected As Double, ByVal actual As Double)
        Assert.Equal(expected, actual, Abs(expected) * 0.00001)
    End Sub

    ''' <summary>One full-diameter plate: cut 0 leaves the whole disc, less the tube holes.</summary>
    Private Shared Function FullPlate() As Double
        Return (PI / 4 * BaffleD ^ 2 - N * PI / 4 * HoleD ^ 2) * BaffleT * Rho
    End Function

    <Fact>
    Public Sub BundleWeightIsTheSumOfItsParts()
        Dim w = Weigh("E", True)
        ' Plate with c segments cut away (cut 25 %: theta = acos(1 - 25/50) = pi/3, segment
        ' 0.25 D^2 (theta - sin cos)); the holes are scaled by the plate fraction left.
        Dim area = PI / 4 * BaffleD ^ 2, seg = 0.25 * BaffleD ^ 2 * (PI / 3 - Sin(PI / 3) * Cos(PI / 3))
        Dim holes = N * PI / 4 * HoleD ^ 2
        Dim plate = Function(c As Integer) (area - c * seg) * (1 - holes / area) * BaffleT * Rho
        Dim expected = New Double() {
            N * PI / 4 * ((TubeId + 2 * TubeWall) ^ 2 - TubeId ^ 2) * TubeLen * Rho,  ' straight tubes (rear "S")
            8 * plate(1),                                   ' single-segmental baffles
            6 * PI / 4 * 0.012 ^ 2 * 5.5 * Rho,            ' tie rods
            2 * 0.05 * 0.012 * 6 * Rho,                    ' runner bars
            4 * 0.05 * 0.01 * 5.5 * Rho,                   ' sealing strips
            2 * plate(2),                                   ' supports: type 2, two segments
            FullPlate()}
        For k = 0 To 6
            Near(expected(k), w(k))
        Next
        Near(expected.Sum(), w(7))
    End Sub

    <Fact>
    Public Sub HShellAddsOneMoreFullDiameterPlate()
        ' The H branch adds a plate whether or not SupportPlate is set, and the total carries it.
        Dim withPlate = Weigh("H", True), withoutPlate = Weigh("H", False), eShell = Weigh("E", True)
        Near(2 * FullPlate(), withPlate(6))
        Near(FullPlate(), withoutPlate(6))
        Near(eShell(7) + FullPlate(), withPlate(7))
    End Sub

End Class
