' Draws the floating-head end of an exchanger, writes rows of the design-data and nozzle tables,
' annotates nozzles, draws baffles and sizes nozzle neck pipes. DrawFloatingAssembly draws the
' tubesheet, floating flange and floating dish one after another along the axis. It advances Xbeg
' as it goes, records envelopes and adjusts the weight and volume totals on the exchanger's
' SPWeights. Table text goes through Utils.WriteTextAlign at fixed column positions. Geometry is
' loaded into the shared X and Y arrays before each DrawPolygon, DrawPolyLine or DrawLine call, so
' every drawing helper overwrites those arrays. Rotated fonts created for vertical text are
' deleted after use, outside DXF output, once the text rotation has been reset.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports ATVDrawUtils.DrawingUtilities
Imports System.Runtime.InteropServices
Imports ATVDrawUtils
Imports System.Collections.Generic
Imports AspenTech.EDR.Interfaces
Imports AspenTech.EDR.Resources
Imports AspenTech.EDR.Resources.ResourceManagerAccess
Imports AspenTech.EDR.Infrastructure.EDRDocumentManagement
Imports AspenTech.EDR.ApplicationEnvironment
Imports BelneLia.EDR.Drawing

Partial Module DrawSubroutines

#Region "Floating"
    ''' <summary>
    ''' Xbeg is ByRef and is advanced here, then passed ByRef on to LooseFlange and
    ''' DrawFloatingDish, so the caller sees the updated axial position. Weight and volume totals
    ''' are changed in place on Exch.Weights, so calling this twice for one exchanger would count
    ''' the floating parts twice.
    ''' </summary>
    Private Sub DrawFloatingAssembly(ByRef Xbeg As Single, ByRef xDishEnd As Single, ByRef Exch As SPExchanger, ByRef ExchBaffles As SPBaffles, ByRef ExchTubes As SPTubes, ByRef iBaffles As Boolean, ByRef TubeSheet As SPPlate, ByRef FloatingFlange As SPFlange, ByRef FloatingDish As SPDishedHead, ByRef FrontType As String, ByRef RearType As String, ByRef Shell As SPCylinder, ByRef colRearHeadNozzles As List(Of SPNozzle), ByRef FF4A As Single, ByRef Dim2() As Single, ByRef Gap As Short, ByRef XS As Single, ByRef YS As Single, ByRef GapSpace As Short, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef iEnvCount As Short)

        Dim CompTubeSheet As _ISPComponent
        Dim CompFFlange As _ISPComponent
        Dim CompFDish As _ISPComponent
        Dim SW As SPWeights
        Dim Vol As Single

        ' Assigning to _ISPComponent variables gives access to the shared members used below:
        ' Identification, Draw, Density, ComponentWeight and InternalVolume.
        CompTubeSheet = TubeSheet
        CompFFlange = FloatingFlange
        CompFDish = FloatingDish
        SW = Exch.Weights

        CompTubeSheet.Identification = "Floating tubesheet"

        ' The tubesheet is drawn at the incoming Xbeg before any advance, and Dim2(11) records
        ' that position first; it is overwritten after the flange step.
        CompTubeSheet.Draw(Xbeg, 0)
        Dim2(11) = Xbeg 'dimension line position

        ' GapSpace opens the gap between the tubesheet and the flange before the flange is drawn.
        Xbeg = Xbeg + GapSpace 'End vertical displacement

        LooseFlange(Xbeg, FloatingFlange, FF4A, Gap, Shell)

        'Add details to drawingdetails object
        If Details.DrawingFlags.Mechanical Then
            ' The flange envelope is taken to span FloatingFlange.Width back from the current Xbeg
            ' and is centred on the axis.
            Utils.AddDetailsToEnvelope(colEnv, Xbeg - FloatingFlange.Width, Xbeg, 0.5 * FloatingFlange.Diameter, -0.5 * FloatingFlange.Diameter, "Floating head flange", FloatingFlange.Diameter, 0, CompFFlange.InternalVolume, CompFFlange.ComponentWeight, "", CompFFlange.ComponentName)
        End If

        Dim2(11) = Xbeg 'Dimension line diplacement

        DrawFloatingDish(Xbeg, xDishEnd, Exch, FloatingDish, FrontType, RearType, Shell, colRearHeadNozzles, Dim2, Gap, XS, YS, colEnv, iEnvCount)

        ' A density below 0.0001 marks the dish as having no usable material density. The weights
        ' are flagged as not OK and "Floating Dish" is appended to the message after tab and
        ' line-feed separators, while drawing continues.
        If CompFDish.Density < 0.0001 Then
            SW.WeightsOK = False
            SW.WeightsMessage = SW.WeightsMessage & vbTab & vbTab & vbTab & vbLf & "Floating Dish"
        End If

        'Add details to drawingdetails object
        If Details.DrawingFlags.Mechanical Then
            ' The reported diameter adds both wall thicknesses, e.g. Diameter 1000 and Thickness
            ' 12 give 1024, while the envelope box itself uses the bare diameter.
            Utils.AddDetailsToEnvelope(colEnv, Xbeg, Xbeg + FloatingDish.Height, 0.5 * FloatingDish.Diameter, -0.5 * FloatingDish.Diameter, "Floating dish", FloatingDish.Diameter + 2 * FloatingDish.Thickness, FloatingDish.Height, CompFDish.InternalVolume, CompFDish.ComponentWeight, "", CompFDish.ComponentName)
        End If

        ' Only when a flange is present do the dish and flange weights join the bundle weight. In
        ' that case their internal volumes also move from the shellside total to the tubeside
        ' total; without a flange neither weight nor internal volume is transferred.
        If FloatingFlange IsNot Nothing Then
            SW.BundleWeight = SW.BundleWeight + CompFFlange.ComponentWeight + CompFDish.ComponentWeight 'Weight of Floating dish and floating flange to total bundle weight
            Vol = CompFDish.InternalVolume + CompFFlange.InternalVolume 'Tubeside volume is volume inside tubes, i.e. tubes + floating end components
            DiagnosticPrint(False, "Tubeside Volume ", SW.TubesideVolume)
            DiagnosticPrint(False, "Add Floating Dish and Floating Flange Volume to Tubeside Volume, Floating Dish + Floating Flange Inside Volume = ", Vol)
            SW.TubesideVolume = SW.TubesideVolume + Vol
            DiagnosticPrint(False, "Shellside Volume ", SW.ShellsideVolume)
            DiagnosticPrint(False, "Subtract Floating Dish and Floating Flange Volume from Shellside Volume, Floating Dish + Floating Flange Inside Volume = ", Vol)
            SW.ShellsideVolume = SW.ShellsideVolume - Vol 'Shellside volume is volume between outside of tubes & inside of shell
        End If
        ' Metal volume is weight divided by density, e.g. 78.5 / 7850 = 0.01, and is removed from
        ' the shellside free volume. A part without a usable density is simply not subtracted.
        If CompTubeSheet.Density > 0.0001 Then 'Don't want to divide by zero
            Vol = CompTubeSheet.ComponentWeight / CompTubeSheet.Density
            DiagnosticPrint(False, "Subtract Floating Tubesheet Volume from Shellside Volume, Floating Tubesheet Volume = ", Vol)
            SW.ShellsideVolume = SW.ShellsideVolume - Vol 'Shellside volume is free volume between outside of tubes & inside of shell
        End If
        If CompFDish.Density > 0.0001 Then 'Don't want to divide by zero
            Vol = CompFDish.ComponentWeight / CompFDish.Density
            DiagnosticPrint(False, "Subtract Floating Dish Volume from Shellside Volume, Floating Dish Volume = ", Vol)
            SW.ShellsideVolume = SW.ShellsideVolume - Vol 'Shellside volume is free volume between outside of tubes & inside of shell
        End If
        ' This flange check is nested under the Nothing test because CompFFlange is Nothing when
        ' no flange is supplied.
        If FloatingFlange IsNot Nothing Then
            If CompFFlange.Density > 0.0001 Then 'Don't want to divide by zero
                Vol = CompFFlange.ComponentWeight / CompFFlange.Density
                DiagnosticPrint(False, "Subtract Floating Flange Volume from Shellside Volume, Floating Flange Volume = ", Vol)
                SW.ShellsideVolume = SW.ShellsideVolume - Vol 'Shellside volume is free volume between outside of tubes & inside of shell
            End If

        End If

        CompTubeSheet = Nothing
        CompFFlange = Nothing
        CompFDish = Nothing
        SW = Nothing

    End Sub
#End Region

#Region "Utilities"

    ''' <summary>
    ''' Writes one cell of the design-data table in the column chosen by the col key. Text is placed
    ''' at Yc - 45 with alignment point Yc - 42, so callers pass the row's base Y. An unrecognised
    ''' key writes nothing, and the "Channel" column appears only when isHeatExchanger is set.
    ''' </summary>
    Private Sub WriteDesignData(ByRef Yc As Single, ByRef TextValue As String, ByRef col As String)
        Const Textsize As Short = 8
        Const Col2Ch As Single = 521
        Const Col5Ch As Single = 575

        Select Case col

            Case "Units"
                Utils.WriteTextAlign(6, Textsize, Col2Ch, Yc - 45, Col2Ch, Yc - 42, TextValue)
            Case "Shell"
                Utils.WriteTextAlign(6, Textsize, Col5Ch, Yc - 45, Col5Ch, Yc - 42, TextValue)
            Case "Channel"
                If isHeatExchanger Then Utils.WriteTextAlign(6, Textsize, 637, Yc - 45, 637, Yc - 42, TextValue)


        End Select
    End Sub

    ''' <summary>
    ''' Writes one row of the nozzle table at height Yc, with each column at a fixed X position (15,
    ''' 53, 100, 160, 220, 250, 280, 335). A column is skipped when no text applies, so a row may be
    ''' partly empty.
    ''' </summary>
    Private Sub NozzleMechDetails(ByRef Yc As Single, ByRef Noz As SPNozzle)
        Const Textsize As Short = 8
        Const Col2Ch As Single = 100

        Dim NozType, sFlange, sRating, sGasket As String

        Utils.WriteTextAlign(6, Textsize, 15, Yc, 15, Yc + 3, Noz.NozzleDesignation)

        ' Size shows the nominal pipe size when either the nozzle or its flange has one. Otherwise
        ' it shows the outside diameter, in inches with up to three decimals or in mm rounded by
        ' CShort (168.3 becomes "168 mm").
        If Noz.NPS <> Nothing Or Noz.NozzleFlange.NPS <> Nothing Then
            Utils.WriteTextAlign(6, Textsize, 53, Yc, 53, Yc + 3, GetNPSFromEnumeration(Noz))
        Else
            If Details.Units = eUnits.English Then
                Utils.WriteTextAlign(6, Textsize, 53, Yc, 53, Yc + 3, (Noz.Diameter / mSTDrawingConstants.mm_Per_Inch).ToString("##0.0##") & """")
            Else
                Utils.WriteTextAlign(6, Textsize, 53, Yc, 53, Yc + 3, CShort(Noz.Diameter) & " mm")
            End If
        End If


        '=============================================================
        'Wall/Thickness notes
        '=============================================================

        If Noz.Coupling = False Then ' no coupling
            ' Without a coupling, an unset line wall falls back to the nozzle thickness; e.g. 7.11
            ' prints as "7.1 mm" through the "###0.#" format. A set wall is printed as the text
            ' from GetFlangeWallFromEnumeration.
            If Noz.WallThickness = Nothing Then 'didn't specify line wall
                If Details.Units = eUnits.English Then
                    Utils.WriteTextAlign(6, Textsize, Col2Ch, Yc, Col2Ch, Yc + 3, (Noz.Thickness / mSTDrawingConstants.mm_Per_Inch).ToString("##0.0###") & """")
                Else
                    Utils.WriteTextAlign(6, Textsize, Col2Ch, Yc, Col2Ch, Yc + 3, Noz.Thickness.ToString("###0.#") & " mm")
                End If
            Else
                Utils.WriteTextAlign(6, Textsize, Col2Ch, Yc, Col2Ch, Yc + 3, GetFlangeWallFromEnumeration(Noz))
            End If
        Else '.Coupling = True
            ' For a coupling the wall is half the difference between outside and inside diameters,
            ' e.g. 60 and 50 give "5 mm". Nothing is written when the inside diameter is at most
            ' 0.001 or not smaller than the outside diameter.
            If Noz.Diameter - Noz.InsideDiameter > 0.0001 Then
                If Noz.InsideDiameter > 0.001 Then
                    If Details.Units = eUnits.English Then
                        Utils.WriteTextAlign(6, Textsize, Col2Ch, Yc, Col2Ch, Yc + 3, (0.5 * (Noz.Diameter - Noz.InsideDiameter) / mSTDrawingConstants.mm_Per_Inch).ToString("##0.0###") & """")
                    Else
                        Utils.WriteTextAlign(6, Textsize, Col2Ch, Yc, Col2Ch, Yc + 3, (0.5 * (Noz.Diameter - Noz.InsideDiameter)).ToString("###0.#") & " mm")
                    End If
                End If
            End If
        End If
        '=============================================================
        'Nozzle Class
        '=============================================================
        If Noz.Description <> "" Then
            ' A non-empty Description replaces the whole class section: it goes in the rating
            ' column, and no flange type, neck code or facing is written, though the blind-flange
            ' note below still is.
            Utils.WriteTextAlign(6, Textsize, 220, Yc, 220, Yc + 3, Noz.Description)
        ElseIf Noz.NozzleType = mEnums.eNozzleType.nNeckAndFlange Or Noz.NozzleType = mEnums.eNozzleType.nFlangeOnly Then

            ' Flanged nozzles show the shortened flange type, then the rating with a " #" suffix.
            sFlange = GetShortString(Noz.NozzleFlange.FlangeTypeString)
            Utils.WriteTextAlign(6, Textsize, 160, Yc, 160, Yc + 3, sFlange)

            sRating = GetRatingFromEnumeration(Noz)
            Utils.WriteTextAlign(6, Textsize, 220, Yc, 220, Yc + 3, sRating & " #")

            ' The neck code comes from the first matching substring in this order, so a type
            ' string containing both "Slip-On" and "ASME B16.5" yields "SO". InStr returns the
            ' match position, which Option Strict Off lets act as a Boolean, where non-zero means
            ' found.
            If InStr(Noz.NozzleFlange.FlangeTypeString, "Slip-On") Then
                NozType = "SO"
            ElseIf InStr(Noz.NozzleFlange.FlangeTypeString, "Lapped") Then
                NozType = "LP"
            ElseIf InStr(Noz.NozzleFlange.FlangeTypeString, "Threaded") Then
                NozType = "TH"
            ElseIf InStr(Noz.NozzleFlange.FlangeTypeString, "Socket Welding") Then
                NozType = "SW"
            ElseIf InStr(Noz.NozzleFlange.FlangeTypeString, "ASME B16.5") Or InStr(Noz.NozzleFlange.FlangeTypeString, "ASME B16.47") Then
                NozType = "WN"
            Else
                NozType = ""
            End If

            ' No neck code is written when no substring matched.
            If NozType <> "" Then
                Utils.WriteTextAlign(6, Textsize, 250, Yc, 250, Yc + 3, NozType)
            End If
            ' The facing code is read from the nozzle's flange here, while the LFWN, H and S
            ' branch below reads GasketFacingType from the nozzle itself; unlisted facing types
            ' leave the column blank.
            Select Case Noz.NozzleFlange.GasketFacingType
                Case mEnums.eGasketFacingType.gFlatFace
                    sGasket = "RF"

                Case mEnums.eGasketFacingType.gTongue
                    sGasket = "FF"

                Case mEnums.eGasketFacingType.gGrooved
                    sGasket = "Tg"

                Case mEnums.eGasketFacingType.gRingType
                    sGasket = "Gd"

                Case mEnums.eGasketFacingType.gRTJ
                    sGasket = "RTJ"

                Case Else
                    sGasket = ""
            End Select
            If sGasket <> "" Then
                Utils.WriteTextAlign(6, Textsize, 280, Yc, 280, Yc + 3, sGasket)
            End If

        ElseIf Noz.NozzleType = mEnums.eNozzleType.nLFWN Or Noz.NozzleType = mEnums.eNozzleType.nHType Or Noz.NozzleType = mEnums.eNozzleType.nSType Then

            ' These three types print their own label in the flange-type column and get no neck
            ' code.
            If Noz.NozzleType = mEnums.eNozzleType.nLFWN Then Utils.WriteTextAlign(6, Textsize, 160, Yc, 160, Yc + 3, "LFWN")
            If Noz.NozzleType = mEnums.eNozzleType.nHType Then Utils.WriteTextAlign(6, Textsize, 160, Yc, 160, Yc + 3, "H Type")
            If Noz.NozzleType = mEnums.eNozzleType.nSType Then Utils.WriteTextAlign(6, Textsize, 160, Yc, 160, Yc + 3, "S Type")

            sRating = GetRatingFromEnumeration(Noz)
            Utils.WriteTextAlign(6, Textsize, 220, Yc, 220, Yc + 3, sRating & " #")

            Select Case Noz.GasketFacingType
                Case mEnums.eGasketFacingType.gFlatFace
                    sGasket = "RF"

                Case mEnums.eGasketFacingType.gTongue
                    sGasket = "FF"

                Case mEnums.eGasketFacingType.gGrooved
                    sGasket = "Tg"

                Case mEnums.eGasketFacingType.gRingType
                    sGasket = "Gd"

                Case mEnums.eGasketFacingType.gRTJ
                    sGasket = "RTJ"

                Case Else
                    sGasket = ""
            End Select

            If sGasket <> "" Then
                Utils.WriteTextAlign(6, Textsize, 280, Yc, 280, Yc + 3, sGasket)
            End If

        ElseIf Noz.NozzleType = mEnums.eNozzleType.nFullCoupling Then

            ' Full couplings get a label and a rating but no neck or facing codes; a nozzle type
            ' not named in any of these branches gets no class columns at all.
            Utils.WriteTextAlign(6, Textsize, 160, Yc, 160, Yc + 3, "Full Coupling")

            sRating = GetRatingFromEnumeration(Noz)
            Utils.WriteTextAlign(6, Textsize, 220, Yc, 220, Yc + 3, sRating & " #")

        End If

        ' The blind-flange note is written for every nozzle type, including those with a
        ' Description.
        If Noz.BlindFlange = True Then
            Utils.WriteTextAlign(6, Textsize, 335, Yc, 335, Yc + 3, "With Blind")

        End If
    End Sub


    ''' <summary>
    ''' Annotates the stationary-head, shell and rear-head nozzle lists in that order, with a text
    ''' scale of 0.6 times FontSize on both axes; FontSize 10 gives 6. Only InletColour1 is tested:
    ''' when it is set, InletColour2 and InletColour3 are passed as they are, even if Nothing.
    ''' </summary>
    Public Sub AnnotateNozzles(ByRef colShellNozzles As List(Of SPNozzle), ByRef colStatHeadNozzles As List(Of SPNozzle), ByRef colRearHeadNozzles As List(Of SPNozzle), ByRef FontSize As Short, ByRef Horizontal As Boolean, Optional ByRef InletColour1 As Object = Nothing,
                                    Optional ByRef InletColour2 As Object = Nothing, Optional ByRef InletColour3 As Object = Nothing)

        Dim XScale As Single = (0.6 * FontSize)
        Dim YScale As Single = (0.6 * FontSize)
        Dim TextHeight As Integer

        ' For a vertical drawing that is not annotated horizontally, a font rotated by 90 is
        ' created and selected. Its handle is kept in TextHeight so the same condition below can
        ' delete it.
        If (Horizontal = False And Details.DrawingFlags.DrawVertical = True) Then TextHeight = Utils.CreateAndSelectFontSize(FontSize, 90)

        If Not IsNothing(InletColour1) Then

            AnnotateNozzleCollection(colStatHeadNozzles, XScale, YScale, Horizontal, InletColour1)
            AnnotateNozzleCollection(colShellNozzles, XScale, YScale, Horizontal, InletColour2)
            AnnotateNozzleCollection(colRearHeadNozzles, XScale, YScale, Horizontal, InletColour3)
        Else

            AnnotateNozzleCollection(colStatHeadNozzles, XScale, YScale, Horizontal)
            AnnotateNozzleCollection(colShellNozzles, XScale, YScale, Horizontal)
            AnnotateNozzleCollection(colRearHeadNozzles, XScale, YScale, Horizontal)
        End If

        ' The rotation is reset and the default font reselected before the rotated font is
        ' deleted, so the object deleted is not the one in use; DXF output skips this font
        ' clean-up.
        If (Horizontal = False And Details.DrawingFlags.DrawVertical = True) Then
            Details.Drawing.TextRotation = 0
            If Not Details.DXF Then
                Details.Drawing.ObjectSelect(Font0.hFont)
                Details.Drawing.ObjectDelete(TextHeight)
            End If
        End If

    End Sub

#End Region

#Region "Nozzle Subroutines"

    ''' <summary>
    ''' Draws one nozzle's dimension in the shell cross-section as arrowheads, a leader line and
    ''' dimension text, then records an envelope in colEnv under skey. Points are built in a local
    ''' frame and rotated by the nozzle angle: local (a, b) maps to X = a·cos + b·sin and Y = b·cos
    ''' - a·sin. So at 0° X = a, Y = b, and at 90° X = b, Y = -a.
    ''' </summary>
    Private Sub AnnotateCrossSectionNozzle(ByRef Noz As SPNozzle, ByRef Db As Single, ByRef XV As Single, ByRef ShellType As String, ByRef FontSize As Short, ByRef XInc As Single, ByRef YInc As Single, ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef skey As String, ByRef iIndex As Short)
        Dim XCtrlineDetails As Short
        Dim iHorJustify, iVertJustify As Short
        Dim XC As Single
        Dim YC As Single
        Dim TextHeight As Integer
        Dim XC0, YC0, XC1, YC1, NozAngle As Single
        Dim DimensionAndItemName As String

        Dim envNozzle As SPEnvelope
        Dim iVerDir As Short

        Dim component As _ISPComponent
        Dim SPDrawingDetails As SPDrawingDetails

        component = Noz

        SPDrawingDetails = Details

        With SPDrawingDetails
            If .DrawingFlags.DrawDimensions = True Then

                NozAngle = Noz.Angle

                XC0 = System.Math.Cos(Pi * NozAngle / 180)
                YC0 = System.Math.Sin(Pi * NozAngle / 180)
                XC1 = 0.0#
                ' The dimension runs from the centre line up to YC1. In mechanical drawings YC1 is
                ' half the standout; otherwise it is Db plus half the flange height plus half the
                ' standout.
                If .DrawingFlags.Mechanical = False Then
                    YC1 = Db + Noz.FlangeHeightL / 2 + Noz.Standout / 2
                Else
                    YC1 = Noz.Standout / 2
                End If

                ' Points 0 to 3 form an arrowhead at height XC1 = 0, and points 4 to 7 form one at
                ' YC1 pointing back; each is XInc wide and YInc deep. All eight points go to a
                ' single DrawPolygon call.
                X(0) = XV * XC0 + XC1 * YC0
                Y(0) = XC1 * XC0 - XV * YC0
                X(1) = (XV - 0.5 * XInc) * XC0 + (XC1 + YInc) * YC0
                Y(1) = (XC1 + YInc) * XC0 - (XV - 0.5 * XInc) * YC0
                X(2) = (XV + 0.5 * XInc) * XC0 + (XC1 + YInc) * YC0
                Y(2) = (XC1 + YInc) * XC0 - (XV + 0.5 * XInc) * YC0
                X(3) = XV * XC0 + XC1 * YC0
                Y(3) = XC1 * XC0 - XV * YC0

                '=========================================================
                'Continuation Line for the Dimensions
                '=========================================================
                X(4) = XV * XC0 + YC1 * YC0
                Y(4) = YC1 * XC0 - XV * YC0
                X(5) = (XV - 0.5 * XInc) * XC0 + (YC1 - YInc) * YC0
                Y(5) = (YC1 - YInc) * XC0 - (XV - 0.5 * XInc) * YC0
                X(6) = (XV + 0.5 * XInc) * XC0 + (YC1 - YInc) * YC0
                Y(6) = (YC1 - YInc) * XC0 - (XV + 0.5 * XInc) * YC0
                X(7) = XV * XC0 + YC1 * YC0
                Y(7) = YC1 * XC0 - XV * YC0

                ' In DXF output the arrowheads go on the dimensions layer. On screen they are
                ' filled with the black brush, and the white brush is reselected afterwards so
                ' later polygons are not filled black.
                If .DXF Then
                    .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfDimensions)
                    DrawPolygon(8, X, Y)
                Else
                    .Drawing.ObjectSelect(.Pens.BlackBrush)
                    DrawPolygon(8, X, Y)
                    .Drawing.ObjectSelect(.Pens.WhiteBrush) 'back to white brush
                End If
                '=========================================================
                'Draw the linearrow lines
                '=========================================================
                If Noz.Angle > 90 And Noz.Angle <= 270 Then iVerDir = -1 Else iVerDir = 1

                ' For angles above 90 and up to 270, iVerDir is -1, putting the leader on the
                ' other side of the rotated axis. The leader runs at height YC1 from a quarter of
                ' the flange diameter plus 0.2·Scale10 out to Db plus 2.1·Scale10.
                X(0) = iVerDir * (Noz.FlangeDiameter / 4 + 0.2 * .Scale10) * XC0 + YC1 * YC0
                Y(0) = YC1 * XC0 - iVerDir * (Noz.FlangeDiameter / 4 + 0.2 * .Scale10) * YC0
                X(1) = iVerDir * (Db + 2.1 * .Scale10) * XC0 + YC1 * YC0
                Y(1) = YC1 * XC0 - iVerDir * (Db + 2.1 * .Scale10) * YC0
                DrawLine(X(0), Y(0), X(1), Y(1))

                iVertJustify = 0

                '=========================================================
                'Insert Dimension into centre of line thk
                '=========================================================
                YC = (YC1 - XC1) / 2 + XC1
                ' The text anchor sits midway between the arrowheads, shifted XInc along the axis
                ' in the iVerDir direction. For angles from 180 up to 360, the X anchor is taken
                ' from the leader start instead.
                YC = YC * XC0 - (XV + iVerDir * XInc) * YC0
                If Noz.Angle >= 180 And Noz.Angle < 360 Then
                    XC = X(0)
                Else
                    XC = (XV + iVerDir * XInc) * XC0 + ((YC1 - XC1) / 2 + XC1) * YC0
                End If

                '=========================================================
                'For floating dish head items insert horizontal!!
                '=========================================================
                If ShellType = "D" Or ShellType = "M" Then
                    ' Shell types D and M justify by inlet side (0 or 2), and other types use 6.
                    ' Any angle other than 0 or 180 resets this to 0 just below.
                    If Details.DrawingFlags.DrawInletOnLeft = True Then
                        iHorJustify = 0
                    Else
                        iHorJustify = 2
                    End If
                Else
                    iHorJustify = 6
                End If

                ' CShort rounds the angle, so 179.6 counts as 180. At 0 and 180 the text is
                ' rotated by 90 with vertical justification 8, and the X anchor lies on the arrow
                ' axis because the XInc shift is multiplied by zero.
                If CShort(Noz.Angle) = 0 Then
                    XCtrlineDetails = 90
                ElseIf CShort(Noz.Angle) = 180 Then
                    XCtrlineDetails = 90
                Else
                    XCtrlineDetails = 0
                    iHorJustify = 0
                End If

                If XCtrlineDetails = 90 Then
                    If CShort(Noz.Angle) = 180 Then
                        XC = (XV + 0.0# * XInc) * XC0 + ((YC1 - XC1) / 2 + XC1) * YC0
                    Else
                        XC = (XV - 0.0# * XInc) * XC0 + ((YC1 - XC1) / 2 + XC1) * YC0
                    End If
                    iVertJustify = 8
                End If

                ' The returned font handle is deleted after the text is written, outside DXF
                ' output.
                TextHeight = CreateAndSelectFontSize(FontSize, XCtrlineDetails)

                ' The text is the full dimension 2·|YC1|. In inches it is rounded to a whole
                ' number; in mm it is written as is for mechanical drawings (standout 150 gives
                ' 150), otherwise rounded to tens, e.g. 1187 gives CShort(118.7) = 119, written as
                ' 1190.
                If Details.Units = eUnits.English Then
                    DimensionAndItemName = CShort(2 * Math.Abs(YC1) / mSTDrawingConstants.mm_Per_Inch)
                    WriteTextAlign(iHorJustify, iVertJustify, XC, YC, XC, YC, DimensionAndItemName)
                Else
                    If Details.DrawingFlags.Mechanical = True Then
                        DimensionAndItemName = CShort(2 * Math.Abs(YC1))
                        WriteTextAlign(iHorJustify, iVertJustify, XC, YC, XC, YC, DimensionAndItemName)
                    Else
                        DimensionAndItemName = CShort(2 * Math.Abs(YC1) / 10) * 10
                        WriteTextAlign(iHorJustify, iVertJustify, XC, YC, XC, YC, DimensionAndItemName)
                    End If
                End If
                .Drawing.TextRotation = 0
                If Not .DXF Then
                    .Drawing.ObjectSelect(Font0.hFont)
                    .Drawing.ObjectDelete(TextHeight)
                End If
            End If
        End With

        '=========================================================
        'Assign envelope details
        '=========================================================
        envNozzle = New SPEnvelope
        ' The envelope is a square XSize/30 wide centred on the text anchor. When dimensions are
        ' off, XC and YC keep their default 0 and the box sits at the origin.
        envNozzle.Top = YC + XSize / 60
        envNozzle.Bottom = YC - XSize / 60
        envNozzle.Left = XC - XSize / 60
        envNozzle.Right = XC + XSize / 60
        ' Str pads a non-negative number with a leading space, so iIndex 4 gives "Nozzle: 3"; the
        ' label uses iIndex - 1 while NozzleNumber keeps iIndex.
        envNozzle.NozzleIdentification = "Nozzle:" & Str(iIndex - 1)
        envNozzle.Identification = component.ComponentName
        envNozzle.NozzleNumber = iIndex
        envNozzle.Key = skey
        envNozzle.Nozzle = Noz
        ' An empty key skips registration. Dictionary.Add throws if skey is already present, so
        ' nozzle keys have to be unique within colEnv.
        If skey <> "" Then
            colEnv.Add(skey, envNozzle)
        End If
        envNozzle = Nothing
        component = Nothing
        SPDrawingDetails = Nothing
    End Sub
#End Region


    ''' <summary>
    ''' Outlines a transverse baffle as a closed five-point rectangle around XS, from YS to YE; it
    ''' is drawn as a polyline, so it is not filled.
    ''' </summary>
    Private Sub DrawABaffle(ByRef XS As Single, ByRef YS As Single, ByRef BaffThick As Single, ByRef YE As Single)

        X(0) = XS - 0.5 * BaffThick
        Y(0) = YS
        X(1) = XS + BaffThick
        Y(1) = YS
        X(2) = XS + BaffThick
        Y(2) = YE
        X(3) = XS - 0.5 * BaffThick
        Y(3) = YE
        X(4) = XS - 0.5 * BaffThick
        Y(4) = YS
        DrawPolyLine(5, X, Y)
    End Sub

    ''' <summary>
    ''' Draws a longitudinal baffle as a closed rectangle from XS to XE around the line YS, filled
    ''' as a polygon and reusing the shared X and Y arrays.
    ''' </summary>
    Private Sub DrawALongitudinalBaffle(ByRef XS As Single, ByRef YS As Single, ByRef XE As Single, ByRef BaffThick As Single)

        X(0) = XS
        Y(0) = YS - 0.5 * (BaffThick)
        X(1) = XE
        Y(1) = YS - 0.5 * (BaffThick)
        X(2) = XE
        Y(2) = YS + BaffThick
        X(3) = XS
        Y(3) = YS + BaffThick
        X(4) = XS
        Y(4) = YS - 0.5 * (BaffThick)
        With Details
            'Draw a filled polygon in the
            'selected pen and brush to create
            'the band.
            If .DXF Then
                ' DXF output selects object 20 before the polygon, while screen output selects the
                ' white brush, so on screen the band is filled white.
                .Drawing.ObjectSelect(20)
                DrawPolygon(5, X, Y)
            Else
                .Drawing.ObjectSelect(.Pens.WhiteBrush)
                DrawPolygon(5, X, Y)
            End If
        End With

    End Sub
    ''' <summary>
    ''' Sizes the nozzle neck pipe and stores it in Noz.PipeLength. The neck runs from the curved
    ''' shell surface to the flange, so the two sides of an offset nozzle differ in length. The
    ''' longer side is kept, the set-through distance is added for set-through nozzles, and the
    ''' result is rounded up by RoundUpToNearestFraction.
    ''' </summary>
    Private Function CalculateNozzlePipeLength(ByRef Noz As SPNozzle, ByRef Cyl As SPCylinder) As Single

        Dim XC0, YC0 As Single

        Dim X1, Y1, X2, Y2, X3, Y3, X4, Y4 As Single
        Dim H1, H2, L1, L2 As Single
        Dim RadOuter, Radius As Single
        Dim Z1, Z2 As Single
        Dim ShellOutsideDiameterTemp, RadOuterTemp As Single
        Dim RadiusTemp As Single
        Dim XOtemp, YOtemp As Single
        Dim Ctemp, Stemp As Single
        Dim Xtemp As Single

        ' Rotation by the nozzle angle moves the corner points but preserves distances, so it does
        ' not change the two side lengths computed at the end.
        XC0 = System.Math.Cos(Pi * Noz.Angle / 180)
        YC0 = System.Math.Sin(Pi * Noz.Angle / 180)

        '==========================================================
        'If setonoutside - base off shell outside diameter, otherwise inside
        '=========================================================
        If Noz.SetType = mEnums.eNozzleSetType.sSetOn Then
            ' Despite its name, this variable holds a radius: the outer radius (half the diameter
            ' plus the wall) for set-on nozzles, and the inner radius otherwise.
            ShellOutsideDiameterTemp = Cyl.Thickness + Cyl.Diameter / 2
        Else
            ShellOutsideDiameterTemp = Cyl.Diameter / 2
        End If

        ShellOutsideDiameterTemp = CSng(ShellOutsideDiameterTemp)

        '==========================================================
        'Assume that the nozzles along the axis are exactly
        'along the same plane as the shell's center.
        '==========================================================
        Radius = Noz.Diameter / 2
        Z1 = Noz.Offset + Radius
        Z2 = Noz.Offset - Radius

        RadiusTemp = Noz.Diameter / 2
        XOtemp = 0
        ' YOtemp is the height of the shell surface under the nozzle's far edge (offset plus
        ' radius), found by Pythagoras; it is 0 when that edge lies outside the shell circle.
        If ShellOutsideDiameterTemp * ShellOutsideDiameterTemp > (RadiusTemp + Noz.Offset) * (RadiusTemp + Noz.Offset) Then
            YOtemp = CSng(System.Math.Sqrt(ShellOutsideDiameterTemp * ShellOutsideDiameterTemp - (RadiusTemp + Noz.Offset) * (RadiusTemp + Noz.Offset)))
        Else
            YOtemp = 0
        End If

        ' Neck length at the far edge is the standout less the flange height less the surface
        ' height. E.g. radius 500, nozzle diameter 200, offset 200: YOtemp = sqrt(250000 - 90000)
        ' = 400, and standout 700 with flange height 100 gives 700 - 100 - 400 = 200.
        H2 = (Noz.Standout - Noz.FlangeHeightL) + (-YOtemp)

        Ctemp = 0.5 * (Noz.Offset) * XC0
        Stemp = 0.5 * (Noz.Offset) * YC0

        '===========================
        'FIND RADII OF LINES
        '===========================
        RadOuter = ShellOutsideDiameterTemp
        RadOuterTemp = ShellOutsideDiameterTemp

        '==================================================
        'FIND CENTER OF NOZZLE AND LINES
        '==================================================
        If Z1 > RadOuter Then
            ' If the far edge is beyond the shell radius, both surface heights are taken as 0.
            ' Otherwise L1 and L2 are the surface heights at the far and near edges: 400 and
            ' sqrt(250000 - 10000) ≈ 489.9 in the example.
            L1 = 0
            L2 = 0
        Else
            L1 = CSng(System.Math.Sqrt((RadOuter ^ 2 - Z1 ^ 2)))
            L2 = CSng(System.Math.Sqrt((RadOuter ^ 2 - Z2 ^ 2)))
        End If
        Xtemp = (Noz.Diameter) / 2

        ' Corners 1 and 2 lie on the far edge, from the surface up to L1 + H2, and corners 4 and 3
        ' on the near edge, from L2 up to the same height; Ctemp and Stemp shift all four corners
        ' equally.
        X1 = Xtemp * XC0 + L1 * YC0 + Ctemp
        Y1 = L1 * XC0 - Xtemp * YC0 + Stemp

        X2 = Xtemp * XC0 + (L1 + H2) * YC0 + Ctemp
        Y2 = (L1 + H2) * XC0 - Xtemp * YC0 + Stemp

        X3 = -Xtemp * XC0 + (L1 + H2) * YC0 + Ctemp
        Y3 = (L1 + H2) * XC0 + Xtemp * YC0 + Stemp

        X4 = -Xtemp * XC0 + L2 * YC0 + Ctemp
        Y4 = L2 * XC0 + Xtemp * YC0 + Stemp
        '==================================================
        'LENGTH OF PIECES
        '==================================================
        H1 = CSng(System.Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2))
        ' H1 equals the far-side length H2, and the reassigned H2 is the near-side length |L1 + H2
        ' - L2|. In the example these are 200 and 600 - 489.9 ≈ 110.1, so the far side wins; for a
        ' centred nozzle the two are equal and the Else branch is taken.
        H2 = CSng(System.Math.Sqrt((X3 - X4) ^ 2 + (Y3 - Y4) ^ 2))

        ' Set-through nozzles reach into the shell by SetThroughDistance, which is added to the
        ' chosen length before rounding.
        If H1 > H2 Then
            If Noz.SetType = mEnums.eNozzleSetType.sSetThrough Then H1 = H1 + CSng(Noz.SetThroughDistance)
            Noz.PipeLength = RoundUpToNearestFraction(H1)
        Else
            If Noz.SetType = mEnums.eNozzleSetType.sSetThrough Then H2 = H2 + CSng(Noz.SetThroughDistance)
            Noz.PipeLength = RoundUpToNearestFraction(H2)
        End If

    End Function

End Module
