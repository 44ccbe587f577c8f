''' <summary>
''' Public fields only, all zero until assigned. The Given fields are kept apart from
''' InletEndLength, OutletEndLength and the end spaces, and nothing here copies between them.
''' </summary>
Friend Class SPExchDimensions
    Public D0 As Single ' Sideframe
    Public D1 As Single, D2 As Single, D3 As Single, D4 As Single, D5 As Single, D6 As Single, D7 As Single, S1 As Single, S2 As Single ' Front
    Public FF4 As Single, FF4A As Single, FF5 As Single, FF6 As Single
    Public D1Tube As Single ' Draws the inner circles of tubes
    Public S1Tube As Single ' Hot box tubes supports
    Public D3Tube As Single ' Tubes
    Public D4Tube As Single ' ID of tube
    Public D5Tube As Single ' OD of tube
    Public D6Tube As Single ' Draws the center lines
    Public Mechanical As Short ' Mech type channel/header box
    Public InletEndLength As Single ' || Bolt on/off channel or header boxes dimensions
    Public OutletEndLength As Single

    Public InletEndSpace As Single
    Public OutletEndSpace As Single
    Public GivenInletEndLength As Single
    Public GivenOutletEndLength As Single
    Public GivenInletEndSpace As Single
    Public GivenOutletEndSpace As Single
End Class
