Imports Xunit
Imports ATVDB2Exchanger

''' <summary>The loader's mapping of the database's enum values to TEMA letters and layout angles (Utils.Get*Type, GetLayoutAngle).</summary>
Public Class HeadTypeTests

    <Fact>
    Public Sub DatabaseEnumValuesMapToLettersAndAnglesAndUnknownsToDefaults()
        ' Each function is a Select on the enum's number; the letters for 1, 2, 3, ... in order.
        Dim front = "", rear = "", shell = ""
        For i = 1 To 5 : front &= Utils.GetFrontHeadType(CType(i, ExchangerPackage.FrontHeadType)) : Next
        For i = 1 To 8 : rear &= Utils.GetRearHeadType(CType(i, ExchangerPackage.RearHeadType)) : Next
        For i = 1 To 10 : shell &= Utils.GetShellType(CType(i, ExchangerPackage.shellType)) : Next
        Assert.Equal("ABCND", front)
        Assert.Equal("LMNPSTUW", rear)
        Assert.Equal("EFGHJKXIDM", shell)
        Assert.Equal(New Short() {30, 45, 60, 90},
                     New Short() {Utils.GetLayoutAngle(ExchangerPackage.tubeLayoutAngle.Angle30),
                                  Utils.GetLayoutAngle(ExchangerPackage.tubeLayoutAngle.Angle45),
                                  Utils.GetLayoutAngle(ExchangerPackage.tubeLayoutAngle.Angle60),
                                  Utils.GetLayoutAngle(ExchangerPackage.tubeLayoutAngle.Angle90)})

        ' Unknown values: an empty database item reaches the loader as 0; 99 is out of range.
        ' Heads fall through to "N"; shell and angle have no Case Else and give Nothing and 0.
        For Each unknown As Integer In {0, 99}
            Assert.Equal("N", Utils.GetFrontHeadType(CType(unknown, ExchangerPackage.FrontHeadType)))
            Assert.Equal("N", Utils.GetRearHeadType(CType(unknown, ExchangerPackage.RearHeadType)))
            Assert.Null(Utils.GetShellType(CType(unknown, ExchangerPackage.shellType)))
            Assert.Equal(0S, Utils.GetLayoutAngle(CType(unknown, ExchangerPackage.tubeLayoutAngle)))
        Next
    End Sub

End Class
