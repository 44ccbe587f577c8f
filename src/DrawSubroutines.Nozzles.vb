' Draws the nozzle parts of an exchanger drawing and writes rows of the nozzle table.
' NozzleDetails writes one row, using NominalBore to turn a raw diameter into a tabulated nominal
' size. Nozzles walks a range of a nozzle list, placing each nozzle from the shell radius and its
' angle, giving it a designation from a counter, and adding its envelope to a shared dictionary.
' The counters are passed ByRef, so later calls carry on the numbering. DrawDPipeShell draws the
' outline of a two-pipe shell with its tube-sheet boxes. All of them use the shared Details
' drawing settings and the Utils drawing helpers.
Imports BelneLia.EDR.Drawing
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Runtime.Versioning
Imports System.Security
Imports System.Collections.Generic
Imports AspenTech.EDR.Dispatch
Imports LorreVio.Utilities

Partial Module DrawSubroutines

    ''' <summary>
    ''' Picks the largest tabulated entry that does not exceed Diam and returns its size from the
    ''' column chosen by Units, which must be 0 or 1. Index 0 of both tables is never used, and a
    ''' Diam below the first entry still maps to entry 1.
    ''' </summary>
    Private Sub NominalBore(ByRef Diam As Short, ByRef Bore As Single, ByRef Units As Short, ByRef ShellType As String)
        ' returns the nominal bore of a given nominal diameter
        ' as defined in BS 1306:2002
        Static BoreArray(0 To 32) As Short
        ' returns the User's actual nominal bore of the heat exchanger
        ' Bore is the Metric or Imperial real value 
        ' Units are the units of the user's heat exchanger. 0=Metric or 1 = English
        Dim i, j As Short
        ' Column 1 holds the values 0.5 to 48 and column 2 holds 15 to 1200, row by row with
        ' BoreArray. Both tables are Static but are refilled on every call.
        Static D(32, 2) As Single
        Dim bFound As Boolean = False

        BoreArray(1) = 21
        BoreArray(2) = 27
        BoreArray(3) = 33
        BoreArray(4) = 42
        BoreArray(5) = 48
        BoreArray(6) = 60
        BoreArray(7) = 73
        BoreArray(8) = 89
        BoreArray(9) = 102
        BoreArray(10) = 114
        BoreArray(11) = 141
        BoreArray(12) = 168
        BoreArray(13) = 219
        BoreArray(14) = 273
        BoreArray(15) = 324
        BoreArray(16) = 356
        BoreArray(17) = 406
        BoreArray(18) = 457
        BoreArray(19) = 508
        BoreArray(20) = 610
        BoreArray(21) = 660
        BoreArray(22) = 711
        BoreArray(23) = 762
        BoreArray(24) = 813
        BoreArray(25) = 864
        BoreArray(26) = 914
        BoreArray(27) = 965
        BoreArray(28) = 1016
        BoreArray(29) = 1067
        BoreArray(30) = 1118
        BoreArray(31) = 1168
        BoreArray(32) = 1219

        D(1, 1) = 0.5
        D(2, 1) = 0.75
        D(3, 1) = 1
        D(4, 1) = 1.25
        D(5, 1) = 1.5
        D(6, 1) = 2
        D(7, 1) = 2.5
        D(8, 1) = 3
        D(9, 1) = 3.5
        D(10, 1) = 4
        D(11, 1) = 5
        D(12, 1) = 6
        D(13, 1) = 8
        D(14, 1) = 10
        D(15, 1) = 12
        D(16, 1) = 14
        D(17, 1) = 16
        D(18, 1) = 18
        D(19, 1) = 20
        D(20, 1) = 24
        D(21, 1) = 26
        D(22, 1) = 28
        D(23, 1) = 30
        D(24, 1) = 32
        D(25, 1) = 34
        D(26, 1) = 36
        D(27, 1) = 38
        D(28, 1) = 40
        D(29, 1) = 42
        D(30, 1) = 44
        D(31, 1) = 46
        D(32, 1) = 48

        D(1, 2) = 15
        D(2, 2) = 20
        D(3, 2) = 25
        D(4, 2) = 32
        D(5, 2) = 40
        D(6, 2) = 50
        D(7, 2) = 65
        D(8, 2) = 80
        D(9, 2) = 90
        D(10, 2) = 100
        D(11, 2) = 125
        D(12, 2) = 150
        D(13, 2) = 200
        D(14, 2) = 250
        D(15, 2) = 300
        D(16, 2) = 350
        D(17, 2) = 400
        D(18, 2) = 450
        D(19, 2) = 500
        D(20, 2) = 600
        D(21, 2) = 650
        D(22, 2) = 700
        D(23, 2) = 750
        D(24, 2) = 800
        D(25, 2) = 850
        D(26, 2) = 900
        D(27, 2) = 950
        D(28, 2) = 1000
        D(29, 2) = 1050
        D(30, 2) = 1100
        D(31, 2) = 1150
        D(32, 2) = 1200

        ' Finds the first row whose threshold is greater than Diam, then steps back one row. For D
        ' and M shells the threshold is column 2 of D; for other shells it is BoreArray. For
        ' example, Diam 100 on another shell type stops at row 9 (102) and gives row 8. On a D
        ' shell it stops at row 11 (125), because 100 is not below 100, and gives row 10.
        j = 1
        i = 1
        Do
            If ShellType = "D" Or ShellType = "M" Then
                If Diam < D(i, 2) Then
                    If i = 1 Then
                        j = i
                    Else
                        j = i - 1
                    End If
                    bFound = True
                    Exit Do
                End If
            Else
                If Diam < BoreArray(i) Then
                    If i = 1 Then
                        j = i
                    Else
                        j = i - 1
                    End If
                    bFound = True
                    Exit Do
                End If
            End If
            i = i + 1
        Loop Until i > 32
        ' Any Diam at or above the last threshold (1219, or 1200 for D and M shells) takes the
        ' last row.
        If bFound = False Then
            j = 32
        End If

        ' Units 0 reads column 1 and Units 1 reads column 2, so row 8 gives 3 or 80.
        Bore = D(j, Units + 1)

    End Sub

    ''' <summary>
    ''' Writes one table row at height Y: the designation, the title, a size text and, if set, the
    ''' rating. For Diam 219 on another shell type, row 13 is chosen and NozzleTemp becomes 200 when
    ''' Units is 1, or 8 when Units is 0.
    ''' </summary>
    Private Sub NozzleDetails(ByRef Y As Single, ByRef Title As String, ByRef Noz As SPNozzle, ByRef NozRate As Short, ByRef Unitf As Short, ByRef ShellType As String)

        Dim RawNozzleValue As Short
        Dim NozzleTemp As Single

        Dim Units As Short
        Dim i As Integer

        RawNozzleValue = Noz.Diameter

        ' Column 2 of the bore table is the default. Unitf 2 or fabrication "P" switch to column
        ' 1.
        Units = 1
        If Unitf = 2 Then Units = 0
        If Noz.Fabrication = "P" Then Units = 0

        Utils.WriteText(710, Y, Noz.NozzleDesignation)
        Utils.WriteText(745, Y, Title)
        NominalBore(RawNozzleValue, NozzleTemp, Units, ShellType)
        ' Fabrication "P" prints the looked-up size with a double-quote suffix. Mechanical
        ' drawings print the raw diameter, divided by 25.4 to one decimal when Unitf is 2, so 219
        ' prints as "8.6". Otherwise the stored nominal pipe size text is used, unless it is "0".
        If Noz.Fabrication = "P" Then
            Utils.WriteText(850, Y, Str(NozzleTemp) + """")
        ElseIf Details.DrawingFlags.Mechanical Then
            If Unitf = 2 Then
                Utils.WriteText(850, Y, String.Format("{0:F1}", (RawNozzleValue / 25.4)))
            Else
                Utils.WriteText(850, Y, Str(RawNozzleValue))
            End If
        Else
            If Noz.NominalPipeSize <> "0" Then
                Utils.WriteText(850, Y, Noz.NominalPipeSize)
            Else
                Utils.WriteText(850, Y, Str(NozzleTemp))
            End If
        End If
        ' A rating of zero leaves that column blank.
        If NozRate <> 0 Then
            Utils.WriteText(930, Y, Str(NozRate))
        End If

    End Sub


    ''' <summary>
    ''' Handles nozzles iBegin to n-1. A nozzle that is not at 0 or 180 degrees on a non-mechanical
    ''' drawing is drawn here as a circle. Every other nozzle draws itself through its component
    ''' Draw method. iFunction and iEnvCount are ByRef counters that the caller sees after the loop.
    ''' </summary>
    Private Sub Nozzles(ByRef iBegin As Short, ByRef n As Short, ByRef colNoz As List(Of SPNozzle),
                        ByRef m_DataSource As SPDataset, ByRef Exch As SPExchanger, ByRef Cyl As SPCylinder,
                        ByRef Ch As String, ByRef Num As Short, ByRef ShellType As String,
                        ByRef NozzleHeight As Single, ByRef Gap As Short,
                        ByRef colEnv As Dictionary(Of String, SPEnvelope),
                        ByRef iEnvCount As Short, ByRef sEnvIdent As String,
                        ByRef iSide As Short, ByRef iFunction As Short)

        Dim i As Short
        Dim ShellRad, ShellDia, CylLength, a, NozzleLocationX As Single
        Dim j As Short
        Dim Angle, Al, X As Single
        Dim sCheckName As String
        Dim o As SPEnvelope
        Dim oComp As _ISPComponent

        Dim oDraw As SPDrawingDetails

        oDraw = Details

        If n > 0 Then
            For i = iBegin To n - 1
                'skip non drawing items
                oComp = colNoz(i)

                ' On mechanical drawings, any nozzle whose WeldsTo text contains "dished head" (in
                ' any case) is skipped and gets no location, designation or envelope.
                If oDraw.DrawingFlags.Mechanical And InStr(LCase(colNoz(i).WeldsTo), "dished head") <> 0 Then Continue For

                X = colNoz(i).Location 'Noz.Location
                colNoz(i).ActualLocation = X

                ' The radial offset is the outer radius of the cylinder, Diameter/2 + Thickness,
                ' unless the nozzle has a belt with a positive outside diameter. In that case half
                ' the belt diameter is used.
                If colNoz(i).Belt Is Nothing Then
                    NozzleLocationX = Cyl.Diameter / 2 + Cyl.Thickness
                Else
                    If colNoz(i).BeltOutsideDiameter > 0 Then
                        NozzleLocationX = colNoz(i).BeltOutsideDiameter / 2
                    Else
                        NozzleLocationX = Cyl.Diameter / 2 + Cyl.Thickness
                    End If
                End If
                ShellRad = NozzleLocationX
                ' CShort rounds the angle, so 179.6 counts as 180 and goes to the other branch.
                If CShort(colNoz(i).Angle) <> 0 And CShort(colNoz(i).Angle) <> 180 And oDraw.DrawingFlags.Mechanical = False Then
                    j = colNoz(i).Angle
                    If colNoz(i).Angle > 180 Then j = 360 - colNoz(i).Angle
                    ' The angle is folded into 0 to 180 and the offset is scaled linearly. With
                    ' offset 500, an angle of 45 gives 250, 135 gives -250, and 270 folds to 90
                    ' and gives 0.
                    If j <= 90 Then
                        CylLength = NozzleLocationX - NozzleLocationX * j / 90#
                    Else
                        CylLength = -NozzleLocationX * (j - 90) / 90#
                    End If
                    a = X
                    ' Equal radii draw a circle of the nozzle's diameter at the nozzle's location.
                    ' The stored centre adds the drawing offsets and sits half a diameter plus 1.5
                    ' times Scale10 below the circle.
                    Utils.DrawEllipse(0, 0.5 * colNoz(i).Diameter, 0.5 * colNoz(i).Diameter, 0, 360, a, CylLength)
                    colNoz(i).XCentre = a + oDraw.xAdd
                    colNoz(i).YCentre = oDraw.yAdd + CylLength - 0.5 * colNoz(i).Diameter - 1.5 * oDraw.Scale10

                    ' The candidate designation is Ch followed by the counter, for example "N3".
                    oComp.Identification = Utils.GetNozzleDesignationOfSimilarNozzle(colNoz, colNoz(i).NozzleFunction, oComp.ComponentName, Ch & CType(iFunction, String))

                    ' The counter advances only when the returned designation equals the
                    ' candidate. With "N3" returned, iFunction becomes 4; any other value leaves
                    ' it at 3.
                    If oComp.Identification = Ch & CType(iFunction, String) Then iFunction = iFunction + 1
                    colNoz(i).DefaultNozzleDesignation = oComp.Identification
                    ' A designation the user has already set wins over the default, and it is
                    ' copied back to the component. The default is still stored either way.
                    If colNoz(i).NozzleDesignation = "" Then
                        colNoz(i).NozzleDesignation = oComp.Identification
                    Else
                        oComp.Identification = colNoz(i).NozzleDesignation
                    End If

                    ' For D and M shells the pipe length is the nozzle height less the lower
                    ' flange height.
                    If ShellType = "D" Or ShellType = "M" Then
                        colNoz(i).PipeLength = NozzleHeight - colNoz(i).FlangeHeightL
                    ElseIf oDraw.DrawingFlags.Mechanical Then
                        If colNoz(i).Standout - Math.Abs(NozzleLocationX) - colNoz(i).FlangeHeightL < 0.0001 Then
                            colNoz(i).PipeLength = 200
                            colNoz(i).Standout = 200 + Math.Abs(NozzleLocationX) + colNoz(i).FlangeHeightL
                        Else
                            colNoz(i).PipeLength = colNoz(i).Standout - Math.Abs(NozzleLocationX) - colNoz(i).FlangeHeightL
                        End If

                        CalculateNozzlePipeLength(colNoz(i), Cyl)

                        'Add nozzle
                        o = New SPEnvelope
                        o.Left = a - 0.5 * colNoz(i).Diameter
                        o.Right = a + 0.5 * colNoz(i).Diameter
                        o.Top = CylLength + 0.5 * colNoz(i).Diameter
                        o.Bottom = CylLength - 0.5 * colNoz(i).Diameter
                        o.Diameter = colNoz(i).Diameter
                        o.Length = colNoz(i).Standout
                        o.Location = colNoz(i).TrueLocation
                        o.Identification = oComp.ComponentName
                        o.Volume = oComp.InternalVolume
                        o.Weight = oComp.ComponentWeight
                        o.Key = o.Identification
                        sCheckName = Utils.CheckForComponentNameClash((o.Identification), colNoz, i)
                        colEnv.Add(o.Identification, o)
                        o = Nothing
                        iEnvCount = iEnvCount + 1
                    Else
                        ' Here the pipe length is the whole standout.
                        colNoz(i).PipeLength = colNoz(i).Standout
                    End If
                Else
                    ' The sign of the radius puts the nozzle on one side of the shell or the
                    ' other. On mechanical drawings, angles from 90 to 270 inclusive go to the
                    ' negative side. Otherwise any angle that rounds to a nonzero value goes
                    ' there; in this branch that can only be 180.
                    If oDraw.DrawingFlags.Mechanical Then
                        If colNoz(i).Angle <= 270 And colNoz(i).Angle >= 90 Then ShellRad = -ShellRad
                    Else
                        If CShort(colNoz(i).Angle) <> 0 Then ShellRad = -ShellRad
                    End If
                    ' A fresh envelope is attached before Draw and read back after it. It is then
                    ' detached so the next nozzle starts empty.
                    colNoz(i).Envelope = New SPEnvelope
                    colNoz(i).EnvelopeIdentification = sEnvIdent
                    oComp.Identification = Utils.GetNozzleDesignationOfSimilarNozzle(colNoz, colNoz(i).NozzleFunction, oComp.ComponentName, Ch & CType(iFunction, String))
                    If oComp.Identification = Ch & CType(iFunction, String) Then iFunction = iFunction + 1
                    colNoz(i).DefaultNozzleDesignation = oComp.Identification
                    If colNoz(i).NozzleDesignation = "" Then
                        colNoz(i).NozzleDesignation = oComp.Identification
                    Else
                        oComp.Identification = colNoz(i).NozzleDesignation
                    End If

                    oComp.Draw(X, ShellRad)

                    ' Only an envelope with a non-empty identification is added, under the name
                    ' returned by the clash check. Dictionary.Add throws if that key is already
                    ' present. iEnvCount still rises when nothing is added.
                    colNoz(i).Envelope.Key = colNoz(i).Envelope.Identification
                    If colNoz(i).Envelope.Identification <> "" Then
                        sCheckName = Utils.CheckForComponentNameClash(colNoz(i).Envelope.Identification, colNoz, i)
                        colEnv.Add(sCheckName, colNoz(i).Envelope)
                    End If
                    colNoz(i).Envelope = Nothing
                    iEnvCount = iEnvCount + 1
                End If
            Next
        End If

        oComp = Nothing
        oDraw = Nothing

    End Sub

    ''' <summary>
    ''' Draws two parallel pipe outlines, one shifted up and one down by Y2, with gaps where the
    ''' tube sheets sit. It also draws a slanted break at the midpoint and boxes for the tube sheets
    ''' at the quarter and three-quarter points. colShellNozzles must have at least one element.
    ''' </summary>
    Private Sub DrawDPipeShell(ByRef XStart As Single, ByRef StatHead As SPCylinder, ByRef Shell As SPCylinder, ByRef TubeLength As Single, ByRef TubeSheet As SPPlate, ByRef colShellNozzles As List(Of SPNozzle), ByRef D3 As Single, ByRef Gap As Short)
        Dim FlangeDia As Single
        Dim Y2, ZeroY As Single
        Dim TubeSheetPosn1, TubeSheetPosn2, TubeSheetPosn3 As Single
        Dim x0, x1, x2, x3, x4 As Single
        Dim Length As Single
        Dim oDraw As SPDrawingDetails

        oDraw = Details
        x0 = XStart
        ' Y2 is half the difference between the two diameters.
        Y2 = (StatHead.Diameter - Shell.Diameter) / 2.0#
        Length = Shell.Length - TubeLength + 3 * StatHead.Diameter
        ' The usable length stops 0.75 flange diameters short of the end. With Length 1000 and
        ' flange 200, ZeroY is 850, and the tube sheets fall at 212.5, 425 and 637.5.
        ZeroY = (Length - 0.75 * colShellNozzles(0).FlangeDiameter)
        TubeSheetPosn1 = ZeroY / 4
        TubeSheetPosn2 = ZeroY / 2
        TubeSheetPosn3 = 3 * ZeroY / 4

        ' The origin shifts +Y2, -Y2, -Y2 and +Y2, which sums to zero. The boxes are drawn between
        ' the first pair of shifts and the second outline after the third shift.
        Utils.ChangeOrigin(0, Y2)
        ' The top line breaks for the tube-sheet width at positions 1 and 3, and resumes 0.1 times
        ' StatHead.Diameter after position 2. The bottom line breaks the other way at position 2,
        ' so the two diagonals below form the slanted break.
        Utils.DrawLine(x0, 0.5 * Shell.Diameter, x0 + TubeSheetPosn1, 0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn1 + TubeSheet.Width, 0.5 * Shell.Diameter, x0 + TubeSheetPosn2, 0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn2 + 0.1 * StatHead.Diameter, 0.5 * Shell.Diameter, x0 + TubeSheetPosn3, 0.5 * Shell.Diameter)

        Utils.DrawLine(x0, -0.5 * Shell.Diameter, x0 + TubeSheetPosn1, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn1 + TubeSheet.Width, -0.5 * Shell.Diameter, x0 + TubeSheetPosn2 - 0.1 * StatHead.Diameter, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn2, -0.5 * Shell.Diameter, x0 + TubeSheetPosn3, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn3 + TubeSheet.Width, -0.5 * Shell.Diameter, x0 + Length, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn2, 0.5 * Shell.Diameter, x0 + TubeSheetPosn2 - 0.1 * StatHead.Diameter, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn3 + TubeSheet.Width, 0.5 * Shell.Diameter, x0 + Length, 0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn2 + 0.1 * StatHead.Diameter, 0.5 * Shell.Diameter, x0 + TubeSheetPosn2, -0.5 * Shell.Diameter)
        ' A dashed centre line runs along the full length of each pipe.
        Utils.DashLine(x0, 0, x0 + Length, 0)
        Utils.ChangeOrigin(0, -Y2)
        ' Each tube sheet is a box D3 tall, with two small boxes spanning 35% to 65% of its width.
        ' These small boxes are centred on the top and bottom edges of StatHead.Diameter and are
        ' 10 times Gap tall.
        oDraw.Drawing.DrawBox(x0 + TubeSheetPosn1, -D3 / 2.0#, x0 + TubeSheetPosn1 + TubeSheet.Width, D3 / 2.0#)
        oDraw.Drawing.DrawBox(x0 + TubeSheetPosn1 + TubeSheet.Width * 0.35, -StatHead.Diameter / 2.0# - 5 * Gap, x0 + TubeSheetPosn1 + TubeSheet.Width * 0.65, -StatHead.Diameter / 2.0# + 5 * Gap)
        oDraw.Drawing.DrawBox(x0 + TubeSheetPosn1 + TubeSheet.Width * 0.35, StatHead.Diameter / 2.0# - 5 * Gap, x0 + TubeSheetPosn1 + TubeSheet.Width * 0.65, StatHead.Diameter / 2.0# + 5 * Gap)
        oDraw.Drawing.DrawBox(x0 + TubeSheetPosn3, -D3 / 2.0#, x0 + TubeSheetPosn3 + TubeSheet.Width, D3 / 2.0#)
        oDraw.Drawing.DrawBox(x0 + TubeSheetPosn3 + TubeSheet.Width * 0.35, -StatHead.Diameter / 2.0# - 5 * Gap, x0 + TubeSheetPosn3 + TubeSheet.Width * 0.65, -StatHead.Diameter / 2.0# + 5 * Gap)
        oDraw.Drawing.DrawBox(x0 + TubeSheetPosn3 + TubeSheet.Width * 0.35, StatHead.Diameter / 2.0# - 5 * Gap, x0 + TubeSheetPosn3 + TubeSheet.Width * 0.65, StatHead.Diameter / 2.0# + 5 * Gap)
        ' The same outline as above is repeated for the second pipe, below the axis.
        Utils.ChangeOrigin(0, -Y2)
        x0 = XStart
        Utils.DrawLine(x0, 0.5 * Shell.Diameter, x0 + TubeSheetPosn1, 0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn1 + TubeSheet.Width, 0.5 * Shell.Diameter, x0 + TubeSheetPosn2, 0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn2 + 0.1 * StatHead.Diameter, 0.5 * Shell.Diameter, x0 + TubeSheetPosn3, 0.5 * Shell.Diameter)

        Utils.DrawLine(x0, -0.5 * Shell.Diameter, x0 + TubeSheetPosn1, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn1 + TubeSheet.Width, -0.5 * Shell.Diameter, x0 + TubeSheetPosn2 - 0.1 * StatHead.Diameter, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn2, -0.5 * Shell.Diameter, x0 + TubeSheetPosn3, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn3 + TubeSheet.Width, -0.5 * Shell.Diameter, x0 + Length, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn2, 0.5 * Shell.Diameter, x0 + TubeSheetPosn2 - 0.1 * StatHead.Diameter, -0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn3 + TubeSheet.Width, 0.5 * Shell.Diameter, x0 + Length, 0.5 * Shell.Diameter)
        Utils.DrawLine(x0 + TubeSheetPosn2 + 0.1 * StatHead.Diameter, 0.5 * Shell.Diameter, x0 + TubeSheetPosn2, -0.5 * Shell.Diameter)
        Utils.DashLine(x0, 0, x0 + Length, 0)
        Utils.ChangeOrigin(0, Y2)
        oDraw = Nothing
    End Sub

End Module
