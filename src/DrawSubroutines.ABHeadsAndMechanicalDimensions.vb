' Draws the inlet channel of an exchanger in two layouts and chains axial mechanical dimensions
' along it. The two head routines place parts left to right along the axis: each Draw or
' DrawFlange call receives the shared position Xbeg, and the next part starts at whatever Xbeg
' then holds. They also write dimension endpoints into the Dim1 and Dim2 arrays at fixed indexes
' for later dimensioning. AddMechanicalDimensions passes a running coordinate LastX through the
' stationary head nozzles, an optional tubesheet face, the shell nozzles and the rear head
' nozzles, so each dimension starts where the previous one ended.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Reflection.Assembly
Imports System.Math
Imports ATVTubeLayoutDataEditor.TypeUtils
Imports LorreVio.STDrawings
Imports EDRDocumentServices
Imports AspenTech.EDR.Excel
Imports ATVCivilDRCompile
Imports EDRDocumentServices.Utils

Partial Module DrawSubroutines


    ''' <summary>
    ''' Draws the dished or flat head, nozzles welded to it, the channel cylinder, the tubesheet
    ''' flange and, for floating heads, the inlet tubesheet. Xbeg, XBarrel,
    ''' InletChannelOverallLength, TubeStart and the Dim1/Dim2 entries are returned through ByRef.
    ''' It always returns 0.
    ''' </summary>
    Private Function DrawBTypeStationaryHead(ByRef Xbeg As Single, ByRef m_DataSource As SPDataset, ByRef XBarrel As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef GapSpace As Short, ByRef Gap As Short, ByRef InletChannelOverallLength As Single, ByRef TubeStart As Single, ByRef NozzleHeight As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iEnvCount As Short, ByRef DrawAssemblyOnly As Boolean) As Integer
        Dim i As Short
        Dim NewCylinder As _ISPComponent
        Dim m_Nozzle As SPNozzle
        Dim D1 As Single
        Dim X As Single
        Dim tmpstring1 As String
        Dim m_InletChannelDishedHead As _ISPComponent
        Dim m_StatHeadCyl As _ISPComponent
        Dim m_InletTubeSheet As _ISPComponent
        Dim m_DrawingFlags As SPDrawingFlags

        With m_DataSource
            m_InletChannelDishedHead = .InletChannelDishedHead
            m_StatHeadCyl = .StationaryHeadCylinder
            m_InletTubeSheet = .InletTubeSheet
            m_DrawingFlags = Details.DrawingFlags

            If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then
                ' For shell types D and M, the tangent is the flange width plus hub width divided
                ' by the head radius. For example, width 40 and hub 10 on a 500 diameter head give
                ' 50 / 250 = 0.2.
                .InletChannelDishedHead.DoublePipeAngleTangent = (.colFlanges("INLET_AT_COVER").Width + .colFlanges("INLET_AT_COVER").HubWidth) / (0.5 * .InletChannelDishedHead.Diameter)
            End If

            If .InletChannelDishedHead.FlatHead Then
                m_InletChannelDishedHead.Identification = "Inlet channel flat head"
            Else
                m_InletChannelDishedHead.Identification = "Inlet channel dished head"
            End If

            m_InletChannelDishedHead.Draw(Xbeg, 0)
            ' Dim1(1) starts at 0 and later keeps only smaller values, so it ends as the leftmost
            ' extent of the head and its nozzles.
            Dim1(1) = 0
            Dim1(5) = Dim1(1)
            Dim1(7) = Dim1(1)
            Dim1(9) = Dim1(1)
            Dim1(31) = 0
            Dim1(32) = 0
            Dim2(32) = Xbeg
            Dim1(33) = Xbeg
            Dim2(33) = Xbeg
            Dim1(35) = 0
            Dim2(35) = 0

            i = 0
            Dim [iN] As Short = 1
            Dim nozDisplace As Boolean = False
            For Each m_Nozzle In .colStatHeadNozzles
                i = i + 1
                ' InStr returns a nonzero position when the lowercased WeldsTo contains "dished
                ' head", which counts as True here. Only those nozzles are drawn in this loop; the
                ' rest are left for the radial nozzle pass below.
                If InStr(LCase(m_Nozzle.WeldsTo), "dished head") Then
                    m_Nozzle.DHead = .InletChannelDishedHead
                    NewCylinder = m_Nozzle
                    m_Nozzle.Envelope = New SPEnvelope
                    m_Nozzle.EnvelopeIdentification = "Inlet channel "

                    D1 = 0
                    ' Each head nozzle is drawn from 0. D1 is then compared with Dim1(1), so only
                    ' a result to the left of 0 moves the leftmost extent.
                    NewCylinder.Draw(D1, 0)
                    If D1 < Dim1(1) Then Dim1(1) = D1
                    ' A nozzle similar to an already named one reuses that name. Only when the
                    ' fresh name "T" & iN is returned does the counter advance, so the first new
                    ' nozzle gets T1 and the next new one T2.
                    NewCylinder.Identification = GetNozzleDesignationOfSimilarNozzle(.colStatHeadNozzles, m_Nozzle.NozzleFunction, NewCylinder.ComponentName, "T" & [iN])
                    If NewCylinder.Identification = "T" & [iN] Then [iN] = [iN] + 1

                    m_Nozzle.DefaultNozzleDesignation = NewCylinder.Identification
                    ' A designation already set on the nozzle wins over the generated one, which
                    ' is kept only as DefaultNozzleDesignation.
                    If m_Nozzle.NozzleDesignation = "" Then
                        m_Nozzle.NozzleDesignation = NewCylinder.Identification
                    Else
                        NewCylinder.Identification = m_Nozzle.NozzleDesignation
                    End If
                    m_Nozzle.Envelope.Key = m_Nozzle.Envelope.Identification
                    If Not m_Nozzle.Envelope.Identification = "" Then
                        ' i - 1 is the zero-based position of the current nozzle, used to make the
                        ' envelope key unique. Dictionary.Add still throws if the returned key is
                        ' already in colEnv.
                        tmpstring1 = CheckForComponentNameClash(m_Nozzle.Envelope.Identification, .colStatHeadNozzles, i - 1)
                        colEnv.Add(tmpstring1, m_Nozzle.Envelope)
                    End If
                    ' The envelope lives on in colEnv; only the nozzle's reference to it is
                    ' dropped.
                    m_Nozzle.Envelope = Nothing

                    Dim1(2) = Dim1(1)
                    Dim1(9) = Dim1(1)
                    Dim1(7) = Dim1(1)
                    Dim1(31) = Dim1(1)
                    Dim1(32) = Dim1(1)

                    nozDisplace = True
                End If
            Next m_Nozzle

            '--- draw in flange at tubesheet and tboc if not fixed tubesheet
            If .Exchanger.ShellType = "D" Or .Exchanger.ShellType = "M" Then

                ' For shell types D and M the next part starts back inside the head. The start is
                ' thickness plus radius minus the tubesheet flange width and hub. For example, 12
                ' + 250 - 40 - 10 = 212.
                Xbeg = .InletChannelDishedHead.Thickness + 0.5 * .InletChannelDishedHead.Diameter - .colFlanges("INLET_AT_TUBESHEET").Width - .colFlanges("INLET_AT_TUBESHEET").HubWidth
            End If

            ' For single- or double-cone nozzle arrangements, neither the channel cylinder is
            ' drawn nor XBarrel and Dim2(33) set here.
            If IsSingleCone(.colStatHeadNozzles) Then

            ElseIf IsDoubleCone(.colStatHeadNozzles) Then

            Else
                XBarrel = Xbeg
                m_StatHeadCyl.Identification = "Inlet Channel cylinder"
                m_StatHeadCyl.Draw(Xbeg, 0)
                Dim2(33) = Xbeg
            End If

            ' Outside mechanical mode, the flange bore is set to the cylinder outside diameter.
            ' For example, diameter 600 and thickness 10 give 620.
            If Not m_DrawingFlags.Mechanical Then .colFlanges("INLET_AT_TUBESHEET").InsideDiameter = .StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness
            DrawFlange(.colFlanges("INLET_AT_TUBESHEET"), Xbeg, 0, True, "Inlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)
            InletChannelOverallLength = Xbeg
            ' The length is measured from the leftmost extent in Dim1(31). With Xbeg 800 and a
            ' nozzle reaching to -150, the length is 950.
            InletChannelOverallLength = Xbeg - Dim1(31)
            Dim2(31) = Xbeg

            ' This is half the flange diameter, its outer radius.
            Dim2(39) = 0.5 * .colFlanges("INLET_AT_TUBESHEET").Diameter
            '------------------ do tubesheet

            If .Exchanger.FloatingHead And Not DrawAssemblyOnly Then
                ' GapSpace leaves a visible gap between the flange and the separately drawn
                ' tubesheet. TubeStart sits the tube projection to the left of the tubesheet face.
                Xbeg = Xbeg + GapSpace
                If m_DrawingFlags.DimensionToTubeSheet Then
                    Dim1(7) = Xbeg
                    Dim1(2) = Xbeg
                    Dim1(9) = Xbeg
                    Dim2(5) = Xbeg
                End If
                Dim1(22) = Xbeg
                Dim1(11) = Xbeg
                TubeStart = Xbeg - .ExchTubes.TubeProjectionInlet
                m_InletTubeSheet.Identification = "Inlet tubesheet"

                m_InletTubeSheet.Draw(Xbeg, 0)
            End If

            'Draw Nozzles                     
            If IsRadialNozzle(.colStatHeadNozzles) Then
                X = .StationaryHeadCylinder.Diameter / 2 + .StationaryHeadCylinder.Thickness
                ' In mechanical mode, nozzle locations are treated as offsets from the cylinder
                ' start. They are shifted by XBarrel for drawing and must be shifted back
                ' afterwards, or repeated drawing would keep adding the offset.
                If m_DrawingFlags.Mechanical = True Then
                    For Each m_Nozzle In .colStatHeadNozzles
                        m_Nozzle.Location = m_Nozzle.Location + XBarrel
                    Next
                End If

                ' Designations restart above the highest number already in use, so radial nozzles
                ' do not take a T number given to a head nozzle.
                [iN] = GetHighestFunctionNumberUsed(.colStatHeadNozzles) + 1
                Nozzles(0, .colStatHeadNozzles.Count, .colStatHeadNozzles, m_DataSource, .Exchanger, .StationaryHeadCylinder, "T", 1, .Exchanger.ShellType, NozzleHeight, Gap, colEnv, iEnvCount, "Inlet channel ", 0, [iN])

                ' The first nozzle in the list sets the dimension point for the nozzles. Unless
                ' dimensioning to the tubesheet, the head dimensions end there too.
                Dim1(5) = .colStatHeadNozzles(0).Location
                If DrawAssemblyOnly Then
                    Dim2(34) = Dim2(33)
                    Dim2(33) = Dim1(5)
                    Dim1(34) = Dim1(5)
                End If
                If Not m_DrawingFlags.DimensionToTubeSheet Then
                    Dim1(2) = Dim1(5)
                    Dim2(5) = Dim1(5)
                    Dim1(7) = Dim1(5)
                    Dim1(9) = Dim1(5)
                End If
                If m_DrawingFlags.Mechanical = True Then
                    For Each m_Nozzle In .colStatHeadNozzles
                        m_Nozzle.Location = m_Nozzle.Location - XBarrel
                    Next
                End If
            Else
                Dim1(34) = Dim2(33)
                Dim2(34) = Dim2(33)
            End If
            ' Drops the local references to the dataset parts; the parts stay owned by
            ' m_DataSource.
            m_StatHeadCyl = Nothing
            m_InletTubeSheet = Nothing
            m_InletChannelDishedHead = Nothing
            m_Nozzle = Nothing
            m_DrawingFlags = Nothing
        End With

        Return 0
    End Function

    ''' <summary>
    ''' Draws a type A channel in order: cover plate, cover flange, cylinder, tubesheet flange and,
    ''' for floating heads, the tubesheet. Drawing always starts at Xbeg = 0, and the function
    ''' always returns 0.
    ''' </summary>
    Private Function DrawATypeStationaryHead(ByRef Xbeg As Single, ByRef m_DataSource As SPDataset, ByRef XBarrel As Single, ByRef Dim1() As Single, ByRef Dim2() As Single, ByRef GapSpace As Short, ByRef InletChannelOverallLength As Single, ByRef TubeStart As Single, ByRef DrawAssemblyOnly As Boolean) As Integer
    'Draws type A Inlet channel
        Dim m_InletFlange As SPFlange
        Dim m_InletCoverPlate As _ISPComponent
        Dim m_StatHeadCyl As _ISPComponent
        Dim m_InletTubeSheet As _ISPComponent
        Dim m_DrawingFlags As SPDrawingFlags

        With m_DataSource
            m_DrawingFlags = Details.DrawingFlags
            m_InletCoverPlate = .InletCoverPlate
            m_StatHeadCyl = .StationaryHeadCylinder
            m_InletTubeSheet = .InletTubeSheet
            Xbeg = 0
            Dim1(1) = 0
            Dim1(5) = 0
            Dim1(7) = 0
            Dim1(9) = 0
            Dim1(2) = 0
            Dim1(22) = 0

            ' In assembly-only mode the cover plate and its gap are skipped, so the cover flange
            ' starts at 0.
            If Not DrawAssemblyOnly Then
                m_InletCoverPlate.Identification = "Inlet channel cover plate"
                m_InletCoverPlate.Draw(Xbeg, 0)
                Xbeg = Xbeg + GapSpace
            End If

            ' Outside mechanical mode, both flange bores are set to the cylinder outside diameter,
            ' diameter + 2 * thickness.
            If Not Details.DrawingFlags.Mechanical Then .colFlanges("INLET_AT_COVER").InsideDiameter = .StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness
            DrawFlange(.colFlanges("INLET_AT_COVER"), Xbeg, 0, True, "Inlet flange at cover", STDrawings.eSPProcessSide.pTubeSide)
            m_InletFlange = .colFlanges("INLET_AT_COVER")
            ' Dim1(39) and Dim2(39) hold the outer radii of the cover and tubesheet flanges.
            Dim1(39) = 0.5 * m_InletFlange.Diameter
            If DrawAssemblyOnly Then
                Dim1(33) = Xbeg
                Dim1(34) = Xbeg
                Dim2(34) = Xbeg
            End If
            XBarrel = Xbeg
            m_StatHeadCyl.Identification = "Inlet Channel cylinder"
            m_StatHeadCyl.Draw(Xbeg, 0)
            If DrawAssemblyOnly Then
                Dim2(33) = Xbeg
            End If

            'Draw flange at pass partition/ TubeSheet
            If Not m_DrawingFlags.Mechanical Then .colFlanges("INLET_AT_TUBESHEET").InsideDiameter = .StationaryHeadCylinder.Diameter + 2 * .StationaryHeadCylinder.Thickness
            DrawFlange(.colFlanges("INLET_AT_TUBESHEET"), Xbeg, 0, True, "Inlet flange at tubesheet", STDrawings.eSPProcessSide.pTubeSide)

            ' Without a floating head or in assembly-only mode, this is the last position, and the
            ' channel length runs from 0 to here.
            InletChannelOverallLength = Xbeg
            Dim2(31) = Xbeg
            Dim2(35) = Xbeg

            m_InletFlange = .colFlanges("INLET_AT_TUBESHEET")
            Dim2(39) = 0.5 * m_InletFlange.Diameter

            ' The tubesheet is placed GapSpace after the flange, and TubeStart is set back from it
            ' by the inlet tube projection.
            If .Exchanger.FloatingHead And Not DrawAssemblyOnly Then
                Xbeg = Xbeg + GapSpace
                Dim1(22) = Xbeg
                If m_DrawingFlags.DimensionToTubeSheet Then
                    Dim2(5) = Xbeg
                End If
                TubeStart = Xbeg - .ExchTubes.TubeProjectionInlet

                m_InletTubeSheet.Identification = "Inlet tubesheet"
                m_InletTubeSheet.Draw(Xbeg, 0)
            End If
        End With
        m_InletCoverPlate = Nothing
        m_StatHeadCyl = Nothing
        Return 0
    End Function

    ''' <summary>
    ''' Chains dimensions from StartX in this order: stationary head nozzles, optionally the
    ''' tubesheet face, shell nozzles, then rear head nozzles. LastX and App are shared by all
    ''' calls, so each set continues from the last point and the "Nozzle Mechanical" numbering never
    ''' restarts. Returns 0.
    ''' </summary>
    Private Function AddMechanicalDimensions(ByRef StartX As Single, ByRef m_DataSource As SPDataset, ByRef InletTubeSheetFace As Single, ByRef DotDashPen As Integer, ByRef SavedPen As Integer, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef Y0 As Single, ByRef Y2 As Single, ByRef Y3 As Single, ByRef Y4 As Single, ByRef fScale As Single, ByRef FontSize As Short, ByVal MoveTubesheetDimensionLine As Boolean) As Integer
        With Details  'local reference to global object

            Dim LastX As Single
            Dim App As Short
            Dim AnnotateOffset As Single
            LastX = StartX
            App = 0


            ' then inlet nozzles
            AddMechanicalNozzleDimensions(m_DataSource.colStatHeadNozzles, LastX, DotDashPen, SavedPen, Y0, Y2, Y3, colEnv, fScale, App, FontSize)
            ' When MoveTubesheetDimensionLine is False, the tubesheet dimension sits on the Y4
            ' line and its extension line stops half a Scale10 below Y4. Otherwise it sits on Y2,
            ' with the extension line reaching half a Scale10 above Y2.
            If .DrawingFlags.DimensionToTubeSheet Then 'dimension to tubesheet before joint.
                Dim Y1, Y5 As Single
                Y1 = Y2 + 0.5 * .Scale10
                Y5 = Y2
                If Not MoveTubesheetDimensionLine Then
                    Y1 = Y4 - 0.5 * .Scale10
                    Y5 = Y4
                End If
                DrawLine(InletTubeSheetFace, Y4 + 0.5 * .Scale10, InletTubeSheetFace, Y1)
                Annotate(LastX, InletTubeSheetFace, Y5, System.Math.Abs(InletTubeSheetFace - LastX), "", "", "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, AnnotateOffset, colEnv, Nothing, Nothing, Nothing, Nothing, "", False)
                ' Later nozzle dimensions start at the tubesheet face rather than at the last
                ' nozzle.
                LastX = InletTubeSheetFace
            End If


            ' then inlet nozzles (Shell Section)
            AddMechanicalNozzleDimensions(m_DataSource.colShellNozzles, LastX, DotDashPen, SavedPen, Y0, Y2, Y3, colEnv, fScale, App, FontSize, True, m_DataSource.ShellCylinder, True)

            ' then inlet nozzles (Rear Head Section)
            AddMechanicalNozzleDimensions(m_DataSource.colRearHeadNozzles, LastX, DotDashPen, SavedPen, Y0, Y2, Y3, colEnv, fScale, App, FontSize, False, Nothing, True)

        End With
        Return 0
    End Function

    ''' <summary>
    ''' Repeatedly finds the nearest nozzle strictly beyond LastX, draws an extension line and a
    ''' dimension from LastX to it, then moves LastX there. It stops when none is left. Nozzles
    ''' welded to the dished head are never dimensioned here.
    ''' </summary>
    Private Function AddMechanicalNozzleDimensions(ByRef colNozzles As List(Of SPNozzle), ByRef LastX As Single, ByRef DotDashPen As Integer, ByRef SavedPen As Integer, ByRef Y0 As Single, ByRef Y2 As Single, ByRef Y3 As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef fScale As Single, ByRef iIndex As Short, ByRef FontSize As Short, Optional ByRef AllowNozzleMovement As Boolean = False, Optional ByRef Shell As SPCylinder = Nothing, Optional ByRef DrawDimensions As Boolean = True) As Integer

        With Details 'local reference to global object
            Dim mNext As SPNozzle
            Dim shifty As Boolean, flipY As Boolean
            Dim YY As Single
            Dim AnnotateOffset As Single
            Dim App, j, m As Short
            Do
                App = -1
                j = 0

                mNext = Nothing
                ' The starting best distance of 100000 means a nozzle farther than that beyond
                ' LastX is never picked.
                Dim D1 As Single = 100000.0#
                For Each m_Nozzle In colNozzles
                    App = App + 1
                    ' A nozzle replaces the current choice only if it is both beyond LastX and
                    ' nearer. Finding one resets the angle flags and the tie index j.
                    If m_Nozzle.ActualLocation > LastX And Abs(m_Nozzle.ActualLocation - LastX) < D1 _
                        And m_Nozzle.WeldedTo <> mEnums.eNozzleWeldedTo.eNWDishedHead Then
                        ' Find closest nozzle ( other than dished head ), and add a mechanical dimension
                        shifty = False
                        flipY = False
                        D1 = Abs(m_Nozzle.ActualLocation - LastX)
                        ' Angles from 90 to 270 inclusive set flipY, so a nozzle at 180 has its
                        ' extension line drawn from the lower side at -Y0 minus half a Scale10. A
                        ' nozzle at 0 starts from Y3.
                        If m_Nozzle.Angle >= 90 And m_Nozzle.Angle <= 270 Then
                            flipY = True
                        Else
                            shifty = True
                        End If
                        mNext = m_Nozzle
                        m = App
                        j = 0
                    ElseIf Abs(Abs(m_Nozzle.ActualLocation - LastX) - D1) < 0.0001 Then
                        ' The nozzle is at the same location, just a different angle.
                        If m_Nozzle.Angle >= 90 And m_Nozzle.Angle <= 270 Then
                            flipY = True
                        Else
                            shifty = True
                        End If
                        j = App
                    End If
                Next
                ' Because the test is strictly greater than LastX, once LastX reaches a station
                ' its co-located nozzles are not picked again. The loop therefore ends after the
                ' last station.
                If mNext Is Nothing Then Exit Do
                ' The extension line uses the dot-dash pen, and the saved pen is restored before
                ' annotating.
                .Drawing.ObjectSelect(DotDashPen)
                If flipY Then
                    YY = -Y0 - 0.5 * .Scale10
                Else
                    YY = Y3
                End If
                If DrawDimensions Then DrawLine(mNext.ActualLocation, YY, mNext.ActualLocation, Y2 + 0.5 * .Scale10)
                .Drawing.ObjectSelect(SavedPen)

                ' The counter advances even when DrawDimensions is False, so numbering stays
                ' consistent between calls that draw and calls that do not.
                iIndex = iIndex + 1
                If DrawDimensions Then
                    ' With nozzle movement allowed, the annotation is linked to the shell and the
                    ' nearest nozzle, plus the tied nozzle when j is nonzero.
                    If AllowNozzleMovement Then
                        If j = 0 Then
                            Annotate(LastX, mNext.ActualLocation, Y2, System.Math.Abs(mNext.ActualLocation - LastX), "", "Nozzle Mechanical " & Str(iIndex), "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, AnnotateOffset, colEnv, Nothing, Shell, colNozzles(m), Nothing, "", True)
                        Else
                            Annotate(LastX, mNext.ActualLocation, Y2, System.Math.Abs(mNext.ActualLocation - LastX), "", "Nozzle Mechanical " & Str(iIndex), "", False, .DrawingFlags.DrawInletOnLeft, True, 0, fScale, FontSize, AnnotateOffset, colEnv, Nothing, Shell, colNozzles(m), colNozzles(j), "", True)
                        End If
                    Else
                        Annotate(LastX, mNext.ActualLocation, Y2, System.Math.Abs(mNext.ActualLocation - LastX), "", "", "", False, .DrawingFlags.DrawInletOnLeft, .DrawingFlags.Mechanical, 0, fScale, FontSize, AnnotateOffset, colEnv, Nothing, Nothing, Nothing, Nothing, "", True)
                    End If
                End If

                ' The next search starts from this nozzle, so the dimensions form a continuous
                ' chain.
                LastX = mNext.ActualLocation
            Loop

        End With
        Return 0
    End Function

End Module
