Imports ATVDB2Exchanger

''' <summary>
''' Standard Drawing Utility Functions
''' </summary>
Module Utils

Private Const fpi As Double = 3.14159265358979

''' <summary>
''' Reset a exchanger dimension object to a given drawing dimensions
''' </summary>
''' <param name="ExchDim">Exchanger dimensions to reset</param>
''' <remarks></remarks>
Public Sub ResetExchangerDimensions(ByRef ExchDim As SPExchDimensions)
    ' ExchDim is ByRef, so the caller's own value is reset.
    ExchDim.D1 = 0
    ExchDim.D1Tube = 0
    ExchDim.D2 = 0
    ExchDim.D3 = 0
    ExchDim.D3Tube = 0
    ExchDim.D4 = 0
    ExchDim.D4Tube = 0
    ExchDim.D5 = 0
    ExchDim.D5Tube = 0
    ExchDim.D6 = 0
    ExchDim.D6Tube = 0
    ExchDim.D7 = 0
    ExchDim.S1 = 0
    ExchDim.S1Tube = 0
    ExchDim.S2 = 0
End Sub

''' <summary>
''' Routine to create a string with any value greater than 32767 (Short)
''' to be recorded as a whole number.
''' This allows the program to output decimal feet and inches
''' </summary>
''' <param name="Num">Value to be converted to a string</param>
''' <param name="iUnit">Units of num - 1 = mm, 2 = in </param>
''' <param name="iChanged">true if Num is changed (feet/inches can be convereted to Decimal inches)</param>
''' <returns>String (or value) of num</returns>
''' <remarks></remarks>
Public Function NumToString(ByRef Num As Single, ByRef iUnit As Short, ByRef iChanged As Boolean) As String
    'convert a number to a string if it's more than 32,767
    Dim ua As Single

    ' Values beyond ±32,767 are written as whole numbers, for example 40000.6 gives "40001".
    ' Smaller values use the default Single text.
    If Math.Abs(Num) > 32767 Then
        Return CType(CInt(Num), String)
    Else
        Return CType(Num, String)
    End If

End Function

''' <summary>
''' Create an envelope from the given bounds and details and add it to the envelope dictionary
''' The bounds are rotated if the drawing is rotated
''' </summary>
''' <param name="colEnv">Envelope Dictionary</param>
''' <param name="fLeft">Left bound</param>
''' <param name="fRight">Right bound</param>
''' <param name="fTop">Top bound</param>
''' <param name="fBottom">Bottom bound</param>
''' <param name="sIdentification">Envelope identification</param>
''' <param name="fDiameter">Diameter of the component</param>
''' <param name="fLength">Length of the component</param>
''' <param name="fVolume">Volume of the component</param>
''' <param name="fWeight">Weight of the component</param>
''' <param name="sType">Type of envelope</param>
''' <param name="sComponentName">Name of the component</param>
''' <remarks></remarks>
Public Sub AddDetailsToEnvelope(ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef fLeft As Single, ByRef fRight As Single, _
                                ByRef fTop As Single, ByRef fBottom As Single, ByRef sIdentification As String, _
                                ByRef fDiameter As Single, ByRef fLength As Single, ByRef fVolume As Single, ByRef fWeight As Single, _
                                ByRef sType As String, ByRef sComponentName As String)
    Dim yTop As Single, xLeft As Single, xRight As Single, yBottom As Single
    Dim SEnv As New SPEnvelope

    ' sIdentification is ByRef, so the caller's variable is also set to "" here.
    If IsNothing(sIdentification) Then sIdentification = ""
    If Details.DrawingFlags.Rotate Then
        ' On a rotated sheet, (x, y) maps to (y, −x). The horizontal bounds therefore come from
        ' bottom and top, and the vertical bounds from −right and −left. Example: left 0, right
        ' 100, top 50 and bottom −50 give x from −50 to 50, yTop −100 and yBottom 0.
        xLeft = fBottom : xRight = fTop : yTop = -fRight : yBottom = -fLeft
    Else
        xLeft = fLeft : xRight = fRight : yTop = fTop : yBottom = fBottom
    End If

    ' Normalise so that Left ≤ Right and Top ≥ Bottom, whatever order the caller or the rotation
    ' produced. In the example above, Top becomes 0 and Bottom becomes −100.
    If xLeft < xRight Then
        SEnv.Left = xLeft : SEnv.Right = xRight
    Else
        SEnv.Left = xRight : SEnv.Right = xLeft
    End If
    If yBottom < yTop Then
        SEnv.Top = yTop : SEnv.Bottom = yBottom
    Else
        SEnv.Top = yBottom : SEnv.Bottom = yTop
    End If

    SEnv.Identification = sIdentification
    SEnv.Diameter = fDiameter
    SEnv.Length = fLength
    SEnv.Volume = fVolume
    SEnv.Weight = fWeight
    SEnv.Units = Details.Units
    SEnv.EnvelopeType = sType
    SEnv.Key = sIdentification
    SEnv.ComponentName = sComponentName
    ' Dictionary.Add throws ArgumentException when the identification is already present. A
    ' Nothing dictionary skips the add, but the weight is still printed below.
    If colEnv IsNot Nothing Then colEnv.Add(sIdentification, SEnv)
    SEnv = Nothing

    ' A Single volume is passed as a non-Nothing Object, so this call always uses the two-column
    ' weight and volume format.
    DiagnosticPrint(True, sIdentification, fWeight, fVolume)
End Sub

''' <summary>
''' Print the weight (and volume) of a component to the diagnostic file
''' and the weight to the weights file
''' </summary>
''' <param name="bWeights">Should the weight be written to the weights file</param>
''' <param name="sIdentification">Component identification</param>
''' <param name="fWeight">Weight of the component</param>
''' <param name="fVolume">Optional volume of the component</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function DiagnosticPrint(ByRef bWeights As Boolean, ByRef sIdentification As String, ByRef fWeight As Single, Optional ByRef fVolume As Object = Nothing) As Object
    With Details
        ' A file number below 0 means the diagnostic file is not open.
        If .DiagnosticFile >= 0 Then
            PrintLine(.DiagnosticFile, "")
            ' Without a volume, the weight is printed at column 71 with up to five decimals. With
            ' a volume, the weight goes at column 51 with one decimal and the volume at column 71.
            If IsNothing(fVolume) Then
                PrintLine(.DiagnosticFile, sIdentification, TAB(71), fWeight.ToString("#####0.0####"))
            Else
                PrintLine(.DiagnosticFile, sIdentification, TAB(51), fWeight.ToString("#####0.0"), TAB(71), CSng(fVolume).ToString("####0.0####"))
            End If
        End If
        ' And does not short-circuit here, so all three operands are always evaluated. Only the
        ' weights file line is converted with the UNITS.fpaCon factor for the current units; the
        ' diagnostic file gets the raw weight.
        If bWeights And .DrawingFlags.Mechanical And Not (.WeightsFile = -1) Then
            PrintLine(.WeightsFile, "")
            PrintLine(.WeightsFile, sIdentification & vbTab & (fWeight * UNITS.fpaCon(13, .Units)).ToString("#####0.0####"))
        End If
    End With
End Function

''' <summary>
''' Create a weights message and assign it to the exchanger
''' </summary>
''' <param name="Exch">Exchanger</param>
''' <param name="sIdent">Weight message that may be required</param>
''' <remarks></remarks>
Public Sub AddToWeightMessage(ByRef Exch As SPExchanger, ByRef sIdent As String)
    Exch.Weights.WeightsOK = False
    Exch.Weights.WeightsMessage = Exch.Weights.WeightsMessage & CStr(vbTab) & CStr(vbTab) & CStr(vbTab) & CStr(vbLf) & sIdent
End Sub

''' <summary>
'''  If an error occurs then close down the files, close the drawing
'''  and delete the error file. Also reset cursor, delete font objects
'''  and delete pen object
''' <param name="iDiagnosticFile">The output error file (-1 if not set)</param>
''' <param name="colFonts">The fonts used for the drawing</param>
''' </summary>
''' <remarks></remarks>
Public Sub TidyAfterDrawError(ByRef iDiagnosticFile As Short, ByRef colFonts As Dictionary(Of String, SPFont))
    Dim i As Integer, iRet As Integer

    With Details

        ' All steps share one Try with an empty Catch. The first step that throws silently skips
        ' every later step, including the font and pen clean-up.
        Try
            If iDiagnosticFile >= 0 Then
                FileClose(iDiagnosticFile)

            End If
            If .WeightsFile >= 0 Then
                FileClose(.WeightsFile)

            End If
            ' DeleteFile takes the value CloseFile returns, so the drawing must be closed before
            ' it is deleted.
            iRet = .Drawing.CloseFile

            .Drawing.DeleteFile(iRet)

            ' This goes through the WPF main window. If it is called off the UI thread, the
            ' exception lands in the empty Catch and the steps after it are skipped.
            System.Windows.Application.Current.MainWindow.Cursor = System.Windows.Input.Cursors.Arrow


            TidyFonts(colFonts)

            ' A pen handle below 0 means no bold pen was created.
            If .Pens.BoldPen >= 0 Then .Drawing.ObjectDelete((.Pens.BoldPen))
        Catch
        End Try

    End With

End Sub

''' <summary>
''' All Dimensions are given in integers or as decimal inches
''' This funtion rounds up a dimension to the nearest fraction
''' If not in inches then just round up to the nearest whole number
''' </summary>
''' <param name="vValue">Value to round</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function RoundUpToNearestFraction(ByRef vValue As Single) As Single
    Dim i As Short, vTemp As Single

    'All Dimensions are given in integers or as decimal inches
    With Details
        'If inches then round up according to the selected fraction length
        If .Units = eUnits.Inch Then
            'Convert to sixteenths of an inch
            vTemp = vValue * 16 / 25.4
            ' CShort rounds to the nearest value (ties to even) rather than truncating. The check
            ' on the next line only adds one when rounding went down. Values above about 52,018 mm
            ' exceed the Short range and throw OverflowException.
            i = CShort(vTemp)
            If vTemp > i Then i = i + 1
            RoundUpToNearestFraction = 25.4 * i / 16
        Else
            'Round up to the nearest whole number if in mm
            RoundUpToNearestFraction = CInt(vValue)
            If vValue > RoundUpToNearestFraction Then RoundUpToNearestFraction = RoundUpToNearestFraction + 1
        End If

    End With
End Function

''' <summary>
''' Special type of addition to the drawing to add a polyline which is centred on the origin
''' or coordinates X0 and Y0
''' eg illustrations, mixer drive
'''  Add in the origin of the drawing and scale the points for drawing
''' </summary>
''' <param name="nPoints">Number of points in the polygon</param>
''' <param name="X">Array of X coordinates for each point</param>
''' <param name="Y">Array of Y coordinates for each point</param>
''' <returns>0</returns>
''' <remarks></remarks>
Public Function DrawPolyLine(ByRef nPoints As Short, ByRef X() As Single, ByRef Y() As Single) As Integer
    Dim i As Short, temp As Single
    Dim xDelta As Single, yDelta As Single

    With Details
        'Add on origin zero point
        xDelta = .xAdd / .ScaleD : yDelta = .yAdd / .ScaleD

        ' The caller's arrays are changed in place, and only the first nPoints entries are used.
        ' nPoints must not exceed the array length.
        For i = 0 To nPoints - 1
            If .DrawingFlags.Rotate Then
                ' Rotation maps (x, y) to (y + yDelta, −x − xDelta), matching the rotated branch
                ' of DrawLine and WriteTextAlign.
                temp = X(i) : X(i) = Y(i) + yDelta : Y(i) = -temp - xDelta
            Else
                X(i) = X(i) + xDelta : Y(i) = Y(i) + yDelta
            End If
        Next i

        For i = 0 To nPoints - 1
            X(i) = X(i) * .ScaleD
            Y(i) = Y(i) * .ScaleD
        Next i

        .Drawing.DrawPolyLine(nPoints, X, Y)

        ' Undo the scaling and then the transform, in reverse order, so the caller gets its own
        ' coordinates back apart from Single rounding.
        For i = 0 To nPoints - 1
            X(i) = X(i) / .ScaleD
            Y(i) = Y(i) / .ScaleD
        Next i

        'Return polygon to it's original position
        For i = 0 To nPoints - 1
            If .DrawingFlags.Rotate Then
                ' This is the inverse of the rotation above: x = −y′ − xDelta and y = x′ − yDelta.
                temp = X(i) : X(i) = -Y(i) - xDelta : Y(i) = temp - yDelta
            Else
                X(i) = X(i) - xDelta : Y(i) = Y(i) - yDelta
            End If
        Next i

    End With

End Function

''' <summary>
''' The rotation stays in force for all later text until it is set again.
''' </summary>
Public Function ChangeTextRotation(rotation As Integer)
    Details.Drawing.TextRotation = rotation

End Function
''' <summary>
''' Special type of addition to the drawing to add a polygon to coordinates X0 and Y0
''' eg. bolting rectangles
''' Add in the origin of the drawing and scale the points for drawing
''' </summary>
''' <param name="nPoints">Number of points in the polygon</param>
''' <param name="X">Array of X coordinates for each point</param>
''' <param name="Y">Array of Y coordinates for each point</param>
''' <returns>0</returns>
''' <remarks></remarks>
Public Function DrawPolygon(ByRef nPoints As Short, ByRef X() As Single, ByRef Y() As Single) As Integer
    Dim i As Short, temp As Single
    Dim xDelta As Single, yDelta As Single

    With Details
        xDelta = .xAdd / .ScaleD : yDelta = .yAdd / .ScaleD
        ' This applies the same transform and restore as DrawPolyLine, so the caller's arrays are
        ' left as they were passed, apart from rounding.
        For i = 0 To nPoints - 1
            If .DrawingFlags.Rotate Then
                temp = X(i) : X(i) = Y(i) + yDelta : Y(i) = -temp - xDelta
            Else
                X(i) = X(i) + xDelta : Y(i) = Y(i) + yDelta
            End If
        Next i

        For i = 0 To nPoints - 1
            X(i) = X(i) * .ScaleD : Y(i) = Y(i) * .ScaleD
        Next i

        .Drawing.DrawPolygon(nPoints, X, Y)

        For i = 0 To nPoints - 1
            X(i) = X(i) / .ScaleD : Y(i) = Y(i) / .ScaleD
        Next i

        For i = 0 To nPoints - 1
            If .DrawingFlags.Rotate Then
                temp = X(i) : X(i) = -Y(i) - xDelta : Y(i) = temp - yDelta
            Else
                X(i) = X(i) - xDelta : Y(i) = Y(i) - yDelta
            End If
        Next i
    End With

End Function

''' <summary>
''' Special routine to write text with user-defined text alignment centred on the origin
''' or coordinates X0 and Y0
''' Add on the origin of the drawing and scale the points for drawing
''' Rotate the text if required
''' </summary>
''' <param name="HAlign">Horizontal Alignment</param>
''' <param name="VAlign">Vertical Alignment</param>
''' <param name="mX0">1st X Coord</param>
''' <param name="mY0">1st Y Coord</param>
''' <param name="mX1">2nd X Coord</param>
''' <param name="mY1">2nd Y Coord</param>
''' <param name="St">Text</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function WriteTextAlign(ByRef HAlign As Short, ByRef VAlign As Short, ByRef mX0 As Single, ByRef mY0 As Single, ByRef mX1 As Single, ByRef mY1 As Single, ByRef St As String) As Integer
    Dim xStart As Single, yStart As Single, xEnd As Single, yEnd As Single
    With Details
        ' Coordinates are scaled first and then offset. Example: with ScaleD 2, point (10, 5) and
        ' offset (100, 50), the unrotated result is (120, 60) and the rotated result is (60,
        ' −120).
        xStart = mX0 * .ScaleD : yStart = mY0 * .ScaleD
        xEnd = mX1 * .ScaleD : yEnd = mY1 * .ScaleD
        If .DrawingFlags.Rotate Then
            .Drawing.WriteTextAlign(HAlign, VAlign, yStart + .yAdd, -xStart - .xAdd, yEnd + .yAdd, -xEnd - .xAdd, St)
        Else
            .Drawing.WriteTextAlign(HAlign, VAlign, xStart + .xAdd, yStart + .yAdd, xEnd + .xAdd, yEnd + .yAdd, St)
        End If
    End With
End Function

''' <summary>
''' Special type of addition to the drawing to add the Logo
''' </summary>
''' <param name="mX0">Starting X coordinate</param>
''' <param name="mY0">Starting Y coordinate</param>
''' <param name="mX1">Finishing X coordinate</param>
''' <param name="mY1">Finishing Y coordinate</param>
''' <returns>0 or -1 depending on success of the call</returns>
''' <remarks></remarks>
Public Function DrawLogo(ByRef mX0 As Single, ByRef mY0 As Single, ByRef mX1 As Single, ByRef mY1 As Single) As Integer
    Dim xStart As Single, yStart As Single, xEnd As Single, yEnd As Single

    With Details
        xStart = mX0 * .ScaleD : yStart = mY0 * .ScaleD : xEnd = mX1 * .ScaleD : yEnd = mY1 * .ScaleD
        ' DrawLogo has no rotated branch, so the logo is always placed with unrotated coordinates.
        DrawLogo = .Drawing.DrawLogo(xStart + .xAdd, yStart + .yAdd, xEnd + .xAdd, yEnd + .yAdd)
    End With
End Function

''' <summary>
''' Special type of addition to the drawing to add a LINE onto coordinates X0 and Y0
''' eg bundle support lines on shell and tube exchangers
''' </summary>
''' <param name="mXS">Starting X coordinate</param>
''' <param name="mYS">Starting Y coordinate</param>
''' <param name="mXE">Finishing X coordinate</param>
''' <param name="mYE">Finishing Y coordinate</param>
''' <returns>0</returns>
''' <remarks></remarks>
Public Function DrawLine(ByRef mXS As Single, ByRef mYS As Single, ByRef mXE As Single, ByRef mYE As Single) As Integer
    Dim xStart As Single, xFinish As Single, yStart As Single, yFinish As Single
    Dim xAdd As Single, yAdd As Single

    With Details
        xStart = mXS * .ScaleD : yStart = mYS * .ScaleD : xFinish = mXE * .ScaleD : yFinish = mYE * .ScaleD
        xAdd = .xAdd : yAdd = .yAdd
        If .DrawingFlags.Rotate Then
            .Drawing.DrawLine(yStart + yAdd, -xStart - xAdd, yFinish + yAdd, -xFinish - xAdd)
        Else
            .Drawing.DrawLine(xStart + xAdd, yStart + yAdd, xFinish + xAdd, yFinish + yAdd)
        End If

    End With
End Function

''' <summary>
''' Special routine to write text centred on the origin or coordinates X0 and Y0
''' Add on the origin of the drawing and scale the points for drawing
''' </summary>
''' <param name="mX0">X Coordinate of where to start the text</param>
''' <param name="mY0">Y Coordinate of where to start the text</param>
''' <param name="St">The text to display</param>
''' <returns>0</returns>
''' <remarks></remarks>
Public Function WriteText(ByRef mX0 As Single, ByRef mY0 As Single, ByRef St As String) As Integer
    Dim xStart As Single, yStart As Single
    With Details
        xStart = mX0 * .ScaleD : yStart = mY0 * .ScaleD
        ' WriteText also has no rotated branch; only the scaling and the offset are applied.
        .Drawing.WriteText(xStart + .xAdd, yStart + .yAdd, St)
    End With

End Function

''' <summary>
''' Does a vertical dimension line onto coordinates X0 and Y0
''' </summary>
''' <param name="X1">1st X Coordinate of dimension</param>
''' <param name="X2">2nd X Coordinate of dimension</param>
''' <param name="YV">Vertical positon of start and end of arrowheads</param>
''' <param name="YV1">Vertical postioon of bottom of extension lines</param>
''' <param name="Number">Number Value</param>
''' <param name="Units">The units of the dimension</param>
''' <param name="Title">Title of the Value</param>
''' <param name="InletLeft">Is the inlet on the left (or top)</param>
''' <param name="RoundToInch">Should this be written as an inch value</param>
''' <param name="NumberOnLeft">Should the text be printed at the left (or top) arrow</param>
''' <param name="OneArrow">Is the dimension showing just one measurement</param>
''' <param name="fScale">Scale applied to the drawing</param>
''' <param name="OutputValue">The value returned from writing the dimension</param>
''' <remarks></remarks>
Public Sub AnnotateWithTwoArrows(ByRef X1 As Single, ByRef X2 As Single, ByRef YV As Single, ByRef YV1 As Single, _
                                 ByRef Number As Single, ByRef Units As String, ByRef Title As String, _
                                ByRef InletLeft As Boolean, ByRef RoundToInch As Boolean, ByRef NumberOnLeft As Boolean, _
                                ByRef OneArrow As Boolean, ByRef fScale As Single, Optional ByRef OutputValue As Single = 0.0F)
    Dim i As Short

    Dim umessage As Boolean, Large As Boolean       '  Logical Values
    Dim Blank As String, sUnits As String '  String Values
    Dim XA As Single, XV As Single, XV1 As Single, XL As Single          ' SINGLE PRECISION VALUES

    Dim X(4) As Single, YA(4) As Single

    Dim ArrowSize As Single, Placing As Short
    With Details

        If .DrawingFlags.DrawDimensions Then
            'Draw arrows
            If Not OneArrow Or (OneArrow And NumberOnLeft) Then
                ' Each arrow is one Scale10 long, with the head covering half its length and a
                ' half-width of 0.125 × Scale10. Example: with Scale10 10, the tail is at X1 − 10
                ' and the barbs at X1 − 5, YV ± 1.25. Both arrows sit outside X1 and X2 and point
                ' inward.
                X(0) = X1 - .Scale10 : YA(0) = YV
                X(1) = X1 : YA(1) = YV
                X(2) = X1 - 0.5 * .Scale10 : YA(2) = YV + 0.125 * .Scale10
                X(3) = X1 - 0.5 * .Scale10 : YA(3) = YV - 0.125 * .Scale10
                X(4) = X1 : YA(4) = YV
                i = 5
                ' In DXF output no brush is selected; the arrow is put on the dimensions layer
                ' instead.
                If .DXF Then
                    .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                    DrawPolygon(i, X, YA)
                Else
                    ' Select the black brush before the polygon so that it is filled. The white
                    ' brush is reselected afterwards so that later polygons are not filled black.
                    .Drawing.ObjectSelect(Details.Pens.BlackBrush)
                    DrawPolygon(i, X, YA)
                    .Drawing.ObjectSelect(Details.Pens.WhiteBrush)
                End If
            End If
            If Not OneArrow Or (OneArrow And Not NumberOnLeft) Then
                X(0) = X2 : YA(0) = YV
                X(1) = X2 + 0.5 * .Scale10 : YA(1) = YV + 0.125 * .Scale10
                X(2) = X2 + 0.5 * .Scale10 : YA(2) = YV - 0.125 * .Scale10
                X(3) = X2 : YA(3) = YV
                X(4) = X2 + .Scale10 : YA(4) = YV
                i = 5
                If .DXF Then
                    .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                    DrawPolygon(i, X, YA)
                Else
                    .Drawing.ObjectSelect(Details.Pens.BlackBrush)
                    DrawPolygon(i, X, YA)
                    .Drawing.ObjectSelect(Details.Pens.WhiteBrush)
                End If
            End If

            'Draw extension lines
            If Not OneArrow Then
                ' The extension lines run from YV1 to 0.35 × Scale10 past the dimension line.
                ' Example: Scale10 10, YV 100 and YV1 50 give lines from 50 to 103.5.
                If YV1 < YV Then
                    DrawLine(X1, YV1, X1, YV + 0.35 * .Scale10)
                    DrawLine(X2, YV1, X2, YV + 0.35 * .Scale10)
                Else
                    DrawLine(X1, YV - 0.35 * .Scale10, X1, YV1)
                    DrawLine(X2, YV - 0.35 * .Scale10, X2, YV1)
                End If
            End If

            ' Write text
            umessage = False
            ' Placing only differs between 0 and 2 for a single arrow with the inlet on the right;
            ' otherwise it follows NumberOnLeft.
            If NumberOnLeft Then
                If InletLeft Or Not OneArrow Then
                    Placing = 2
                Else
                    Placing = 0
                End If
            Else
                If InletLeft Or Not OneArrow Then
                    Placing = 0
                Else
                    Placing = 2
                End If
            End If
            If YV1 < YV Then
                If (InletLeft And NumberOnLeft) Or (Not InletLeft And Not NumberOnLeft) Then
                    WriteAValue(Number, Title, X1 - .Scale10, YV, umessage, RoundToInch, Placing, 8, 0, fScale, XL, "", 0)
                Else
                    WriteAValue(Number, Title, X2 + .Scale10, YV, umessage, RoundToInch, Placing, 8, 0, fScale, XL, "", 0)
                End If
            Else
                If OneArrow Then
                    ArrowSize = .Scale10
                Else
                    ArrowSize = 0
                End If
                If (OneArrow And NumberOnLeft) Or (InletLeft And NumberOnLeft) Or ((Not InletLeft) And (Not NumberOnLeft) And (Not OneArrow)) Then
                    WriteAValue(Number, Title, X1 - .Scale10, YV, umessage, RoundToInch, Placing, 8, 0, fScale, XL, "", 0)
                ElseIf (OneArrow And Not NumberOnLeft) Or Not OneArrow Then
                    WriteAValue(Number, Title, X2 + .Scale10, YV, umessage, RoundToInch, Placing, 8, 0, fScale, XL, "", 0)
                End If
            End If
        End If
    End With
    ' If dimensions are switched off, XL is never set, so OutputValue is 0.
    OutputValue = XL
End Sub
Sub ChangeOrigin(ByRef X As Single, ByRef Y As Single)

    With Details
        ' The origin offset accumulates and is stored in sheet units. Example: with ScaleD 0.5,
        ' ChangeOrigin(200, 0) adds 100 to xAdd. Restoring the origin needs the negated values.
        .xAdd += X * .ScaleD
        .yAdd += Y * .ScaleD
    End With

End Sub
''' <summary>
''' Special type of addition to the drawing to add a DASH LINE onto coordinates X0 and Y0
''' eg bundle attachment details on shell and tube exchangers
''' </summary>
''' <param name="mXS">Starting X coordinate</param>
''' <param name="mYS">Starting Y coordinate</param>
''' <param name="mXE">Finishing X coordinate</param>
''' <param name="mYE">Finishing Y coordinate</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function DashLine(ByRef mXS As Single, ByRef mYS As Single, ByRef mXE As Single, ByRef mYE As Single) As Integer
    Dim xStart As Single, xFinish As Single
    Dim yStart As Single, yFinish As Single
    Dim xAdd As Single, yAdd As Single

    With Details
        xStart = mXS * .ScaleD : yStart = mYS * .ScaleD : xFinish = mXE * .ScaleD : yFinish = mYE * .ScaleD
        xAdd = .xAdd : yAdd = .yAdd
        If .DrawingFlags.Rotate Then
            .Drawing.DashLine(yStart + yAdd, -xStart - xAdd, yFinish + yAdd, -xFinish - xAdd)
        Else
            .Drawing.DashLine(xStart + xAdd, yStart + yAdd, xFinish + xAdd, yFinish + yAdd)
        End If
    End With
End Function

''' <summary>
''' Used for Vertical Drawing P&I Flowsheet (sometimes used for Horizontal as well)
''' Draw an inlet or outlet arrow pointing away from exchanger on the left or right of the vessel
''' Make the arrows with and without the prefix ("From" or "To")
''' </summary>
''' <param name="XA">X coordinate of the component base</param>
''' <param name="IY">Height of the top of the component</param>
''' <param name="Ch">Text to put in the arrow</param>
''' <param name="NozzleHeight">Height of the nozzle</param>
''' <param name="Gap"> Gap between the base and the arrow (just for horizontal drawings)</param>
''' <remarks></remarks>
Public Sub DrawArrow(ByRef XA As Single, ByRef IY As Short, ByRef Ch As String, ByRef NozzleHeight As Short, ByRef Gap As Short)
    Dim YA As Single, i As Short
    Dim MM As Short
    Dim X(5) As Single, Y(5) As Single
    Dim TEMP As Short
    With Details
        ' MM multiplies Gap for the label offset. Example: Gap 5 puts the text 20 to the left of
        ' XA with the inlet on the left, and 5 otherwise.
        If .DrawingFlags.DrawInletOnLeft Then
            MM = 4
        Else
            MM = 1
        End If

        If .DXF = False Then Call .Drawing.ObjectSelect(.Pens.NewPen)
        ' The arrow starts one Scale10 above the top of the nozzle. IY + NozzleHeight is added as
        ' Short before conversion, so the sum must stay within the Short range.
        YA = CSng(CSng(IY + NozzleHeight) + .Scale10)

        ' The stem rises one Scale10 from YA and turns right, ending in a closed head that points
        ' right with its tip at XA + Scale10.
        X(0) = XA : Y(0) = YA
        X(1) = XA : Y(1) = YA + .Scale10
        X(2) = XA + .Scale10 : Y(2) = YA + .Scale10
        X(3) = XA + .Scale10 / 2 : Y(3) = YA + 1.25 * .Scale10
        X(4) = XA + .Scale10 / 2 : Y(4) = YA + 0.75 * .Scale10
        X(5) = XA + .Scale10 : Y(5) = YA + .Scale10

        ' Layer 9 is set even when the output is not DXF.
        .Drawing.DXFLayer = 9
        i = 6
        DrawPolyLine(i, X, Y)

        ' The DXF text layer is saved here and restored at the end, so later text keeps its own
        ' layer.
        TEMP = Current_DXF_text
        Current_DXF_text = 9

        WriteText(CSng(XA - MM * Gap), CSng(YA + .Scale10 / 2), Ch)
        ' The same arrow and label are mirrored below the axis, using −YA.
        X(0) = XA : Y(0) = -YA
        X(1) = XA : Y(1) = -YA - .Scale10
        X(2) = XA + .Scale10 : Y(2) = -YA - .Scale10
        X(3) = XA + .Scale10 / 2 : Y(3) = -YA - 1.25 * .Scale10
        X(4) = XA + .Scale10 / 2 : Y(4) = -YA - 0.75 * .Scale10
        X(5) = XA + .Scale10 : Y(5) = -YA - .Scale10
        i = 6
        DrawPolyLine(i, X, Y)

        WriteText(CSng(XA - MM * Gap), CSng(-YA - .Scale10 / 2), Ch)
        ' The bold pen is selected afterwards, not the pen that was selected before the call.
        If .DXF = False Then Call .Drawing.ObjectSelect(.Pens.BoldPen) 'and return to drawing external geometry in bold again
        Current_DXF_text = TEMP
    End With

End Sub

''' <summary>
''' Used by KettleDraw subroutine to draw box shape
'''  This draws a box from left hand corner (Xbeg, 0) with the top left hand corner at Y = 1/2 yLen
'''  and right hand corner (Xbeg + xLen, 0) with the top left hand corner at X = Xbeg + xLen
'''  and the left and right hand corner at Y = -1/2 yLen.
'''  The values of Xbeg and xLen may be reversed (set to negative)
'''  if the box is to be drawn with the left, right, top or bottom line hidden.
'''  The left hand corner value, Xbeg, is also returned as the right hand corner value, Xbeg + xLen,
'''  so the routine is ready for drawing a "next" box.
''' </summary>
''' <param name="Xbeg">Start X coordinate (returns the value of the next corner)</param>
''' <param name="xLen">Length along the x axis</param>
''' <param name="yLen">Height (the box is drawn on the 0 point of the x axis</param>
''' <remarks></remarks>
Public Sub DrawBox(ByRef Xbeg As Single, ByRef xLen As Single, ByRef yLen As Single)
    Dim i As Short

    Dim Left_Line As Short, ReturnBox As Short        ' integer variables

    Dim X(4) As Single, y(4) As Single                  ' SINGLE PRECISION VALUES

    ReturnBox = 0 : Left_Line = 0
    ' The signs carry flags. A negative Xbeg omits the vertical line at Xbeg + xLen, and a
    ' negative xLen omits the line at Xbeg. Both are made positive in the caller's variables. A
    ' zero Xbeg cannot carry the flag.
    If Xbeg < 0 Then Left_Line = 1 : Xbeg = -Xbeg
    If xLen < 0 Then ReturnBox = 1 : xLen = -xLen
    If Left_Line = 0 And ReturnBox = 0 Then
        X(0) = Xbeg : y(0) = 0.5 * yLen
        X(1) = Xbeg + xLen : y(1) = 0.5 * yLen
        X(2) = Xbeg + xLen : y(2) = -0.5 * yLen
        X(3) = Xbeg : y(3) = -0.5 * yLen
        X(4) = Xbeg : y(4) = 0.5 * yLen

        i = 5
        DrawPolyLine(i, X, y)

    Else
        ' The lines are drawn bottom left to right, up the right end, top right to left, then down
        ' the left end.
        DrawLine(Xbeg, -0.5 * yLen, Xbeg + xLen, -0.5 * yLen)
        If Left_Line = 0 Then
            DrawLine(Xbeg + xLen, -0.5 * yLen, Xbeg + xLen, 0.5 * yLen)
        End If
        DrawLine(Xbeg + xLen, 0.5 * yLen, Xbeg, 0.5 * yLen)
        If ReturnBox = 0 Then
            DrawLine(Xbeg, 0.5 * yLen, Xbeg, -0.5 * yLen)
        End If
    End If
    ' Xbeg is returned as the far end of the box. Example: DrawBox(−10, 20, 8) draws from 10 to 30
    ' with no line at 30, and leaves Xbeg at 30.
    Xbeg = Xbeg + xLen
End Sub

''' <summary>
''' Routine takes a number and converts it to the closest fraction - used in Nozzle Schedule
''' </summary>
''' <param name="Num">Value to convert</param>
''' <param name="TopStr">Top value of Fraction</param>
''' <param name="BottomStr">Bottom value of fraction</param>
''' <param name="iChanged">Is airValue different to mmValue</param>
''' <remarks></remarks>
Public Sub NumberToFraction(ByRef Num As Single, ByRef TopStr As String, ByRef BottomStr As String, ByRef iChanged As Boolean)
    Dim i As Short, Remainder As Single, HalfInch As Short, QuarterInch As Short, EighthInch As Short, SixteenthInch As Short, LargeNumber As String

    ' Int floors, so negative values take the fraction above the next lower whole number. Example:
    ' −1.25 gives a remainder of 0.75.
    Remainder = Num - Int(Num) ' Take the fractional part
    '  Since all fractions become values contained by zero to one, we can split the range
    '  into regions as defined below.  We will choose the value to be contained by one of the regions.
    ' Check the 1st region, divide by second and use the remainder calcuated for the next call
    If Remainder >= 0.5 Then HalfInch = -1 : Remainder = Remainder - 0.5 Else HalfInch = 0
    ' Check the 2nd region, divide by second and use the remainder calcuated for the next call
    If Remainder >= 0.25 Then QuarterInch = -1 : Remainder = Remainder - 0.25 Else QuarterInch = 0
    ' Check the 3rd region, divide by second and use the remainder calcuated for the next call
    If Remainder >= 0.125 Then EighthInch = -1 : Remainder = Remainder - 0.125 Else EighthInch = 0
    ' Check the 4th region, divide by second and use the remainder calcuated for the next call
    If Remainder >= 0.0625 Then SixteenthInch = -1 : Remainder = Remainder - 0.0625 Else SixteenthInch = 0

    LargeNumber = ""

    ' A residue beyond sixteenths means the value is not an exact sixteenth. Mechanical drawings
    ' then always get "Decimal"; other drawings get it only when iChanged is True. In the
    ' "Decimal" case BottomStr is not assigned.
    If Details.DrawingFlags.Mechanical And (Remainder > 0.00001) Then
        TopStr = "Decimal"
    ElseIf Not Details.DrawingFlags.Mechanical And (Remainder > 0.00001) And iChanged = True Then
        TopStr = "Decimal"
    Else
        ' When no "Decimal" is set, any residue is dropped, so 0.7 is shown as 11/16 (0.6875). A
        ' whole number leaves both strings empty.
        If SixteenthInch Then
            BottomStr = "16"
            If HalfInch Then
                If QuarterInch Then
                    If EighthInch Then
                        TopStr = "15"      ' 15/16
                    Else
                        TopStr = "13"      ' 13/16
                    End If
                Else
                    If EighthInch Then
                        TopStr = "11"      ' 11/16
                    Else
                        TopStr = "9"       ' 9/16
                    End If
                End If
            Else
                If QuarterInch Then
                    If EighthInch Then
                        TopStr = "7"      ' 7/16
                    Else
                        TopStr = "5"      ' 5/16
                    End If
                Else
                    If EighthInch Then
                        TopStr = "3"      ' 3/16
                    Else
                        TopStr = "1"       ' 1/16
                    End If
                End If
            End If
        ElseIf EighthInch Then
            BottomStr = "8"                        ' This entry is if one eighth
            If HalfInch Then
                If QuarterInch Then
                    TopStr = "7"            ' 7/8
                Else
                    TopStr = "5"            ' 5/8
                End If
            Else
                If QuarterInch Then
                    TopStr = "3"            ' 3/8
                Else
                    TopStr = "1"            ' 1/8
                End If
            End If
        ElseIf QuarterInch Then
            BottomStr = "4"
            If HalfInch Then
                TopStr = "3"            ' 3/4
            Else
                TopStr = "1"            ' 1/4
            End If
        ElseIf HalfInch Then
            BottomStr = "2"
            TopStr = "1"                    ' 1/2
        Else
            BottomStr = ""
            TopStr = ""
        End If
    End If
End Sub

''' <summary>
''' Dimension the Diameter of the Tubebundle
''' </summary>
''' <param name="XV">X value of vertical line</param>
''' <param name="XV1">X Value of left extension line</param>
''' <param name="Y1">Y Value of lower arrowhead</param>
''' <param name="Y2">Y Value of upper arrowhead</param>
''' <param name="Number">The value of the measurement</param>
''' <param name="Units">Units of the measurement</param>
''' <param name="Title">Title of the measurement</param>
''' <param name="InletLeft">Is the inlet drawn on the left</param>
''' <param name="RoundToInch">Should the units be rounded to an inch</param>
''' <param name="OneArrow">Should only one arrow be displayed</param>
''' <param name="fScale">Scale the drawing will be plotted and exported</param>
''' <param name="TopArrow">Optional parameter determines whether the top arrow head is displayed (or not)</param>
''' <param name="OutputText">Optional parameter displays a text string as the dimension text</param>
''' <remarks></remarks>
Public Sub VerticalLineWithTwoArrows(ByRef XV As Single, ByRef XV1 As Single, ByRef Y1 As Single, ByRef Y2 As Single, _
                                     ByRef Number As Single, ByRef Units As String, ByRef Title As String, _
                                     ByRef InletLeft As Boolean, ByRef RoundToInch As Boolean, ByRef OneArrow As Boolean, _
                                     ByRef fScale As Single, Optional ByRef TopArrow As Boolean = True, _
                                     Optional ByRef OutputText As String = "")
    Dim i As Short

    Dim umessage As Boolean, Large As Boolean       '  Logical Values
    Dim Blank As String, SI_Units_Text As String '  String Values
    Dim XA As Single, XV_Pos As Single, XV1_eff As Single, XL As Single          ' SINGLE PRECISION VALUES

    Dim X(4) As Single, YA(4) As Single
    Dim XArrow As Single
    With Details
        If .DrawingFlags.DrawDimensions Then
            If OneArrow Then
                ' A single arrow is placed midway between XV and XV1.
                XArrow = 0.5 * (XV + XV1)
            Else
                XArrow = XV
            End If

            'Upper Arrow
            If Not OneArrow Or Not TopArrow Then
                ' The arrow's tip is at Y1 and its tail one Scale10 below. The second arrow's tip
                ' is at Y2 with its tail above. With two arrows, both therefore point inward.
                X(0) = XArrow : YA(0) = Y1 - .Scale10
                X(1) = XArrow : YA(1) = Y1
                X(2) = XArrow - 0.125 * .Scale10 : YA(2) = Y1 - 0.5 * .Scale10
                X(3) = XArrow + 0.125 * .Scale10 : YA(3) = Y1 - 0.5 * .Scale10
                X(4) = XArrow : YA(4) = Y1
                i = 5
                If .DXF Then
                    .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                    DrawPolygon(i, X, YA)
                Else
                    .Drawing.ObjectSelect(Details.Pens.BlackBrush)
                    DrawPolygon(i, X, YA)
                    .Drawing.ObjectSelect(Details.Pens.WhiteBrush)
                End If
            End If
            'Pointing up arrow
            If Not OneArrow Or (TopArrow = True) Then
                X(0) = XArrow : YA(0) = Y2 + .Scale10
                X(1) = XArrow : YA(1) = Y2
                X(2) = XArrow - 0.125 * .Scale10 : YA(2) = Y2 + 0.5 * .Scale10
                X(3) = XArrow + 0.125 * .Scale10 : YA(3) = Y2 + 0.5 * .Scale10
                X(4) = XArrow : YA(4) = Y2
                i = 5
                If .DXF Then
                    .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                    DrawPolygon(i, X, YA)
                Else
                    .Drawing.ObjectSelect(Details.Pens.BlackBrush)
                    DrawPolygon(i, X, YA)
                    .Drawing.ObjectSelect(Details.Pens.WhiteBrush)
                End If
            End If


            'Extension lines
            If Not OneArrow Then
                If XV1 < XV Then
                    DrawLine(XV1, Y1, XV + 0.35 * .Scale10, Y1)
                    DrawLine(XV1, Y2, XV + 0.35 * .Scale10, Y2)
                Else
                    DrawLine(XV - 0.35 * .Scale10, Y1, XV1, Y1)
                    DrawLine(XV - 0.35 * .Scale10, Y2, XV1, Y2)
                End If

                ' A mechanical dimension with no value takes the drawn height, and overwrites the
                ' caller's Number. Example: Y1 0 and Y2 250 give 250.
                If .DrawingFlags.Mechanical And (Number < 0.001) Then Number = Math.Abs(Y2 - Y1)

                umessage = False
                WriteAValue(Number, Title, XArrow, Y1 - .Scale10, umessage, RoundToInch, 2, 8, 90, fScale, XL, "", 0)
            Else
                If TopArrow Then
                    WriteAValue(Number, Title, XArrow, Y1 + .Scale10, umessage, RoundToInch, 0, 8, 90, fScale, XL, "", 0)
                Else
                    ' OutputText replaces the number only for a single arrow at Y1.
                    If OutputText <> "" Then
                        WriteTextAlign(0, 0, XArrow, Y1 - .Scale10, XArrow, Y1 - .Scale10, OutputText)
                    Else
                        WriteAValue(Number, Title, XArrow, Y1 - .Scale10, umessage, RoundToInch, 0, 0, 90, fScale, XL, "", 0)
                    End If
                End If
            End If

        End If
    End With
End Sub


''' <summary>
''' Draws text to represent dimension and left / right vertical extension lines at  either end of dimension
''' Adds on the origin to the coordinates and scales the drawing
''' Writes out the Inlet text if Mechanical is not selected
''' </summary>
''' <param name="ShellType">Denotes the type of shell</param>
''' <param name="XV">Starting X Coordinate</param>
''' <param name="Y1">Starting Y Coorindate</param>
''' <param name="Y2">Finish Y Coordinate</param>
''' <param name="XInc">Width of the bottom arrow from centre of line</param>
''' <param name="YInc">Top of the bottom arrow from the Y2 value</param>
''' <param name="Number">The number to write on the line</param>
''' <param name="MM">Side of the line the text is placed</param>
''' <param name="n">Position of the text</param>
''' <param name="RoundToInch">Is the value to be rounded to inches</param>
''' <param name="ExtraText">Any text to be added to the 'number'</param>
''' <param name="FullAccuracy">Is it indicated that value has full accuracy</param>
''' <param name="OutputText">This text is used to display a non-numeric value</param>
''' <remarks></remarks>
Public Sub VerticalLine(ByRef ShellType As String, ByRef XV As Single, ByRef Y1 As Single, ByRef Y2 As Single, _
                        ByRef XInc As Single, ByRef YInc As Single, ByRef Number As Single, ByRef MM As Short, _
                        ByRef n As Short, ByRef RoundToInch As Boolean, Optional ByRef ExtraText As String = "", _
                        Optional ByRef FullAccuracy As Boolean = False, Optional ByRef OutputText As String = "")

    Dim YL As Single, XL As Single
    Dim i As Short, LastFont As Short, M As Short
    Dim X(7) As Single, y(7) As Single
    With Details

        If .DrawingFlags.DrawDimensions Then
            If .DrawingFlags.DrawInletOnLeft Then
                M = MM
            Else
                M = MM
            End If
            ' Both arrowheads form one polygon. The edge from (XV, Y1) to (XV, Y2) is the
            ' dimension line itself.
            X(0) = XV : Y(0) = Y1
            X(1) = XV - 0.5 * XInc : Y(1) = Y1 + YInc
            X(2) = XV + 0.5 * XInc : Y(2) = Y1 + YInc
            X(3) = XV : Y(3) = Y1

            X(4) = XV : Y(4) = Y2
            X(5) = XV - 0.5 * XInc : Y(5) = Y2 - YInc
            X(6) = XV + 0.5 * XInc : Y(6) = Y2 - YInc
            X(7) = XV : Y(7) = Y2
            If .DXF Then
                .Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
                DrawPolygon(8, X, Y)
            Else
                .Drawing.ObjectSelect(Details.Pens.BlackBrush)
                DrawPolygon(8, X, Y)
                .Drawing.ObjectSelect(Details.Pens.WhiteBrush)
            End If

            ' YL is the midpoint, for example 200 for Y1 100 and Y2 300. XL ends up as XV, so the
            ' text sits on the line.
            LastFont = 0 : YL = (Y2 - Y1) / 2 + Y1 : XL = XV + M * XInc : XL = XV
            If ShellType = "D" Or ShellType = "M" Then
                If .DrawingFlags.DrawInletOnLeft Then
                    i = 0
                Else
                    i = 2
                End If
            Else
                i = 6
            End If
            ' A negative side (number on the left) selects vertical alignment 8.
            If M < 0 Then LastFont = 8
            ' Any exception from reading Exchanger is swallowed. The 90° rotation set here stays
            ' in force after this call returns.
            Try
                If Details.DrawingFlags.DrawVertical And Not IsNothing(.Exchanger) Then
                    If .Exchanger.Horizontal Then
                        ChangeTextRotation(90)
                    End If
                End If
            Catch ex As Exception
            End Try

            If OutputText <> "" Then
                WriteTextAlign(i, LastFont, XL, YL, XL, YL, OutputText)
            Else
                ' Number is in mm; inch output divides it by 25.4. Example: 1000 gives 39.37 with
                ' FullAccuracy, 39 when rounded to inches, and 39.4 otherwise.
                If FullAccuracy Then
                    If .Units = eUnits.Inch Then
                        WriteTextAlign(i, LastFont, XL, YL, XL, YL, (Number / 25.4).ToString("######0.0#") & ExtraText)
                    Else
                        WriteTextAlign(i, LastFont, XL, YL, XL, YL, (Number).ToString("######0.0#") & ExtraText)
                    End If
                Else
                    If .Units = eUnits.Inch And RoundToInch Then
                        WriteTextAlign(i, LastFont, XL, YL, XL, YL, CType(CShort(Number / 25.4), String) & ExtraText)
                    ElseIf .Units = eUnits.Inch And Not RoundToInch Then
                        WriteTextAlign(i, LastFont, XL, YL, XL, YL, (Number / 25.4).ToString("##0.#") & ExtraText)
                    ElseIf .DrawingFlags.Mechanical Then
                        ' CShort throws for mechanical mm values above 32,767.
                        WriteTextAlign(i, LastFont, XL, YL, XL, YL, CType(CShort(Number), String) & ExtraText)
                    Else
                        ' The value is rounded to the nearest 10, with ties to even. Example: 1234
                        ' gives 1230, and 1225 gives 1220.
                        WriteTextAlign(i, LastFont, XL, YL, XL, YL, CType(CShort(Number / 10.0#) * 10.0#, String) & ExtraText)
                    End If
                End If
            End If
        End If
    End With
End Sub

''' <summary>
''' Return whether specified flange is in data structure
''' </summary>
''' <param name="colFlanges">The dictionary containing the flanges details</param>
''' <param name="skey">Key to the dictionary</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetFlange(ByRef colFlanges As Dictionary(Of String, SPFlange), ByRef skey As String) As Short
    'Find out whether flange is in Library
    Try
        ' The read only serves to throw when the key is missing. Any exception returns 0;
        ' otherwise the result is −1 (True).
        GetFlange = colFlanges(skey).FlangeType
        GetFlange = -1
    Catch
        GetFlange = 0
    End Try
End Function

''' <summary>
''' Return whether specified envelope is in data structure
''' </summary>
''' <param name="colEnv">The list storing the data</param>
''' <param name="iItem">The key to the colection</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetEnv(ByRef colEnv As List(Of SPEnvelope), ByRef iItem As Short) As Short
    'Find out whether envelope is in Library
    Try
        ' An index outside the list throws, which returns 0. An index found returns −1.
        GetEnv = CShort(colEnv(iItem).Changed)
        GetEnv = -1
    Catch
        GetEnv = 0
    End Try
End Function

''' <summary>
''' Return an integer string according to the key of the detail required
''' </summary>
''' <param name="skey">Key of item to return value for</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetMouseIndex(ByRef skey As String) As Short
    Dim myKey As String
    ' InStr returns a position, and any non-zero position counts as True. Every key containing the
    ' text collapses to one index.
    If InStr(skey, "Nozzle Mechanical") Then
        myKey = "Nozzle Mechanical"
    ElseIf InStr(skey, "Support Location") Then
        myKey = "Support Location"
    Else 'don't remove due to possibility of duplicate keys with nozzle dimensions being created for nozzle NS1, SJ1 (Not added to selection routine)
        myKey = skey
    End If

    Select Case myKey
        Case "INLET_CHANNEL_TOP_NOZZLE" : Return 11
        Case "INLET_CHANNEL_BOTTOM_NOZZLE" : Return 12
        Case "SHELL_INLET_NOZZLE" : Return 13
        Case "SHELL_OUTLET_NOZZLE" : Return 14
        Case "OUTLET_CHANNEL_TOP_NOZZLE" : Return 15
        Case "OUTLET_CHANNEL_BOTTOM_NOZZLE" : Return 16
        Case "Inlet Channel cylinder" : Return 17

        Case "SADDLE_SUPPORT_STANDOUT" : Return 18
        Case "Nozzle Mechanical" : Return 22
        Case "Axial_nozzle_standout" : Return 23
        Case "Axial_nozzle_standout_outlet" : Return 24
        Case "Support Location" : Return 25

        ' These four keys share index 1. Unknown keys return 0.
        Case "Liquid Surface", "Vapour Return", "Exchanger Inlet", "Exchanger Height" : Return 1
        Case Else : Return 0
    End Select

End Function
''' <summary>
''' Calculate the number of inlet, liquid outlet and liquid inlet shell nozzles
''' </summary>
''' <param name="colShellNozzles">Nozzle Collection</param>
''' <param name="Total">Total number of shellside nozzles</param>
''' <param name="Inlet">Total number of inlets</param>
''' <param name="LiquidOut">Total number of liquid outlets</param>
''' <param name="LiquidIn">Total number of liquid inlets</param>
''' <remarks></remarks>
Public Sub GetNumberOfShellNozzles(ByRef colShellNozzles As List(Of SPNozzle), ByRef Total As Short, ByRef Inlet As Short, ByRef LiquidOut As Short, ByRef LiquidIn As Short)
    Dim Noz As SPNozzle
    ' Total counts every nozzle, including functions not counted below. Function names must match
    ' exactly.
    Total = colShellNozzles.Count : Inlet = 0 : LiquidOut = 0 : LiquidIn = 0
    For Each Noz In colShellNozzles

        If Noz.NozzleFunction = "Inlet" Then Inlet += 1
        If Noz.NozzleFunction = "Liquid Outlet" Then LiquidOut += 1
        If Noz.NozzleFunction = "Liquid Inlet" Then LiquidIn += 1
    Next
End Sub

''' <summary>
''' Used in multi-page drawings (Q/C GA, FILM ANTI-DIL) to instruct the user
''' which nozzles to look for in the checklist for the G/A drawing.
'''   If there is an existing nozzle with the same name on it's environment
''' </summary>
''' <param name="sName">The name of the 'new' component (originally a nozzle)</param>
''' <param name="colNoz">The component collection</param>
''' <param name="iCount">How many components to loook through</param>
''' <returns>The 'new' name (with the number of clashes added to the end)</returns>
''' <remarks></remarks>
Public Function CheckForComponentNameClash(ByRef sName As String, ByRef colNoz As List(Of SPNozzle), ByRef iCount As Short) As String
    Dim k As Short, iClash As Short, oComponent As _ISPComponent
    iClash = 0
    ' Only the first iCount entries are checked, so iCount must not exceed colNoz.Count. Example: two
    ' matches return sName & "-2".
    For k = 0 To iCount - 1
        oComponent = colNoz(k)
        If oComponent.ComponentName = sName Then iClash += 1
    Next

    If iClash > 0 Then
        CheckForComponentNameClash = sName & "-" & CType(iClash, String)
    Else
        CheckForComponentNameClash = sName
    End If
    oComponent = Nothing
End Function

''' <summary>
''' Finds the index given the Nozzle Function such as "Inlet", "Liquid Outlet", etc.
''' </summary>
''' <param name="colNozzles">The nozzle collection</param>
''' <param name="sFunction">The function to search for</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetIndexOfNozzleFunction(ByRef colNozzles As List(Of SPNozzle), ByRef sFunction As String) As Short
    Dim i As Short, SPNoz As SPNozzle
    ' Returns the position of the first match, or −1 when none is found or the list is empty.
    GetIndexOfNozzleFunction = -1
    For Each SPNoz In colNozzles
        If SPNoz.NozzleFunction = sFunction Then
            GetIndexOfNozzleFunction = i : Exit For
        End If
        i += 1
    Next

End Function
''' <summary>
''' Erase the dictionary of fonts and delete the font objects
''' </summary>
''' <param name="colFonts">Font Collection</param>
''' <remarks></remarks>
Public Sub TidyFonts(ByRef colFonts As Dictionary(Of String, SPFont))
    Dim SFont As SPFont

    ' colFonts must not be Nothing, because Count is read outside any Try.
    If colFonts.Count > 0 Then
        For Each SFont In colFonts.Values
            ' Each font is deleted in its own Try, so one failure does not stop the rest. A handle
            ' of 0 is skipped.
            Try
                If SFont.hFont Then Details.Drawing.ObjectDelete((SFont.hFont))
            Catch
            End Try
        Next
    End If
    colFonts.Clear()
End Sub

''' <summary>
''' Search through the envelope collection for the specified envelope and add 
''' a tube line to it. The tube line information is used for displaying actual tube bundle layouts.
''' </summary>
''' <param name="colEnv">Envelope Dictionary</param>
''' <param name="sIdent">Envelope identification</param>
''' <param name="TubeLine">Details of tubes to display</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function AddTubeLineToEnvelope(ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef sIdent As String, ByRef TubeLine As SPTubeLine) As Integer
    Dim SEnv As SPEnvelope
    For Each SEnv In colEnv.Values
        ' The match is on the envelope's Key property, not the dictionary key. Every matching
        ' envelope is updated; with no match, nothing changes.
        If SEnv.Key = sIdent Then SEnv.TubeLine = TubeLine
    Next
End Function

''' <summary>
''' Search through the envelope collection for the specified envelope and adds a
''' tie rod to it for drawing.
''' </summary>
''' <param name="colEnv">Envelope Collection</param>
''' <param name="sIdent">Envelope identification</param>
''' <param name="TieRod">Tie Rod Details</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function AddTieRodToEnvelope(ByRef colEnv As Dictionary(Of String, SPEnvelope), ByRef sIdent As String, ByRef TieRod As SPTieRod) As Integer
    Dim SEnv As SPEnvelope
    For Each SEnv In colEnv.Values
        ' As above, every envelope whose Key matches gets the tie rod.
        If SEnv.Key = sIdent Then SEnv.TieRod = TieRod
    Next
End Function

''' <summary>
''' Return the front head type
''' </summary>
''' <param name="Index"></param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetFrontHeadType(ByVal Index As ExchangerPackage.FrontHeadType) As String

    Select Case Index
        Case 1 : Return "A"
        Case 2 : Return "B"
        Case 3 : Return "C"
        Case 5 : Return "D"
    End Select
    ' Index 4 and all unlisted values return "N".
    Return "N"
End Function

''' <summary>
''' Return the tube layout angle in degrees
''' </summary>
''' <param name="Index"></param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetLayoutAngle(ByVal Index As ExchangerPackage.tubeLayoutAngle) As Short

    ' Unlisted values return 0.
    Select Case Index
        Case 1 : Return 30
        Case 2 : Return 45
        Case 3 : Return 60
        Case 4 : Return 90
    End Select
End Function

''' <summary>
''' Draw a box of the given width and thickness centred on a point and rotated by an angle
''' </summary>
''' <param name="XCentre">Centre of the box (horizontal coordinate)</param>
''' <param name="YCentre">Centre of the box (vertical coordinate)</param>
''' <param name="Width">Width of the box</param>
''' <param name="Thickness">Thickness of the box</param>
''' <param name="Angle">Angle of rotation in degrees</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function DrawRotatedBox(ByRef XCentre As Single, ByRef YCentre As Single, ByRef Width As Single, ByRef Thickness As Single, ByRef Angle As Single) As Object
    Dim XLocal(4) As Single, YLocal(4) As Single
    Dim XRot(4) As Single, YRot(4) As Single
    Dim i As Short
    ' Degrees are converted with the Single-precision pi. The formulas below rotate clockwise by
    ' Angle.
    Dim SinA As Single = CSng(Math.Sin(Angle * fpi / 180))
    Dim CosA As Single = CSng(Math.Cos(Angle * fpi / 180))

    ' In the box's own frame, Thickness runs along x and Width along y. At 90° the Width lies
    ' along x. The fifth point repeats the first to close the outline.
    XLocal(0) = -0.5 * Thickness : YLocal(0) = -0.5 * Width
    XLocal(1) = 0.5 * Thickness : YLocal(1) = -0.5 * Width
    XLocal(2) = 0.5 * Thickness : YLocal(2) = 0.5 * Width
    XLocal(3) = -0.5 * Thickness : YLocal(3) = 0.5 * Width
    XLocal(4) = -0.5 * Thickness : YLocal(4) = -0.5 * Width

    For i = 0 To 4
        XRot(i) = XCentre + YLocal(i) * SinA + XLocal(i) * CosA
        YRot(i) = YCentre + YLocal(i) * CosA - XLocal(i) * SinA
    Next i

    DrawPolygon(5, XRot, YRot)
End Function

''' <summary>
''' Draw a filled arrow head pointing left or right at the given point
''' </summary>
''' <param name="XS">X coordinate of the arrow point</param>
''' <param name="YS">Y coordinate of the arrow point</param>
''' <param name="fScale10">Size of the arrow</param>
''' <param name="LeftPointingArrow">Does the arrow point to the left</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function DrawArrowHead(ByRef XS As Single, ByRef YS As Single, ByRef fScale10 As Single, ByRef LeftPointingArrow As Boolean) As Integer
    Dim X(3) As Single, Y(3) As Single

    With Details
        If LeftPointingArrow Then
            ' Both barbs lie on the side away from the tip. With LeftPointingArrow the barbs are
            ' to the right, so the arrow points left.
            X(0) = XS : Y(0) = YS
            X(1) = XS + 0.5 * fScale10 : Y(1) = YS + 0.125 * fScale10
            X(2) = XS + 0.5 * fScale10 : Y(2) = YS - 0.125 * fScale10
            X(3) = XS : Y(3) = YS
        Else
            X(0) = XS : Y(0) = YS
            X(1) = XS - 0.5 * fScale10 : Y(1) = YS + 0.125 * fScale10
            X(2) = XS - 0.5 * fScale10 : Y(2) = YS - 0.125 * fScale10
            X(3) = XS : Y(3) = YS
        End If
        ' The black brush is selected in DXF output too, unlike the dimension helpers.
        .Drawing.ObjectSelect(.Pens.BlackBrush)
        DrawPolygon(4, X, Y)
        .Drawing.ObjectSelect(.Pens.WhiteBrush)
    End With
End Function

''' <summary>
''' Set the text size and rotation and select the font for the drawing
''' </summary>
''' <param name="mFontSize">Font size before scaling</param>
''' <param name="Orientation">Rotation of the text</param>
''' <param name="FontText">Optional font object to select</param>
''' <returns>The font object created (0 if none created)</returns>
''' <remarks></remarks>
Public Function CreateAndSelectFontSize(ByRef mFontSize As Short, ByRef Orientation As Short, Optional ByRef FontText As Object = Nothing) As Integer
    Dim iFontSize As Short

    With Details
        ' The scaled size is rounded to a Short, for example 12 × 2.5 = 30. DXF text is then set
        ' to half that height, 15.
        iFontSize = CShort(mFontSize * .ScaleD)
        .Drawing.TextHeight = iFontSize
        .Drawing.TextRotation = Orientation
        If Not IsNothing(FontText) And Not .DXF Then
            ' When a font is passed, it is selected and the function returns 0. Only the CharSize
            ' branch returns a newly created font.
            .Drawing.ObjectSelect(CInt(FontText))
        ElseIf Not .DXF Then
            CreateAndSelectFontSize = .Drawing.CharSize(iFontSize, Orientation)
            .Drawing.ObjectSelect(CreateAndSelectFontSize)
        Else
            .Drawing.DXFTextHeight = iFontSize
            .Drawing.DXFTextHeight = .Drawing.DXFTextHeight * 0.5
            .Drawing.DXFTextRot = Orientation
        End If
    End With
End Function

''' <summary>
''' Find the designation of another nozzle with the same function
''' </summary>
''' <param name="colNozzles">The nozzle collection</param>
''' <param name="sFunction">The function of the nozzle</param>
''' <param name="sComponent">The component name of the nozzle itself</param>
''' <param name="defNozzleDesignation">Designation to use if no similar nozzle is found</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetNozzleDesignationOfSimilarNozzle(ByRef colNozzles As List(Of SPNozzle), ByRef sFunction As String, ByRef sComponent As String, ByRef defNozzleDesignation As String) As String
    Dim SPNoz As SPNozzle
    Dim sDesignation As String = ""
    Dim oComponent As _ISPComponent

    For Each SPNoz In colNozzles
        oComponent = SPNoz
        ' The last matching nozzle wins. Nozzles with an empty designation, and the nozzle itself
        ' (by component name), are skipped.
        If SPNoz.NozzleFunction = sFunction And oComponent.ComponentName <> sComponent And SPNoz.NozzleDesignation <> "" Then sDesignation = SPNoz.NozzleDesignation
    Next
    If sDesignation = "" Then sDesignation = defNozzleDesignation
    Return sDesignation
End Function

''' <summary>
''' Find the highest function number used in the nozzle designations
''' </summary>
''' <param name="colNozzles">The nozzle collection</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetHighestFunctionNumberUsed(ByRef colNozzles As List(Of SPNozzle)) As Object
    Dim SPNoz As SPNozzle
    Dim iHighest As Short = 0

    For Each SPNoz In colNozzles
        If SPNoz.DefaultNozzleDesignation <> "" Then
            ' Only the second character is read, so the result is a single digit from 0 to 9.
            If Val(Mid(SPNoz.DefaultNozzleDesignation, 2, 1)) > iHighest Then iHighest = CShort(Val(Mid(SPNoz.DefaultNozzleDesignation, 2, 1)))
        End If
    Next
    Return iHighest
End Function

''' <summary>
''' Draw an arrow along the axis of a nozzle to show the direction of flow
''' </summary>
''' <param name="Cth">Cosine of the nozzle angle</param>
''' <param name="Sth">Sine of the nozzle angle</param>
''' <param name="XS">Start of the arrow along the axis</param>
''' <param name="YS">Offset of the arrow from the axis</param>
''' <param name="fWidth">End of the arrow along the axis</param>
''' <param name="NozzleFunction">Function of the nozzle</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function DrawAxialFlowArrow(ByRef Cth As Single, ByRef Sth As Single, ByRef XS As Single, ByRef YS As Single, ByRef fWidth As Single, ByRef NozzleFunction As String) As Integer
    Dim X(10) As Single, Y(10) As Single
    Dim fLength As Single
    Dim nPoints As Short
    ' The current DXF layer is saved here and restored at the end.
    Dim iLayer As Short = Details.Drawing.DXFLayer

    Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfDimensions)
    fLength = fWidth - XS
    ' Axial position a and offset b map to (b·Sth + a·Cth, b·Cth − a·Sth). The tip is at XS.
    ' Example: XS 0 and fWidth 100 give barbs at 20, ±20, a shaft of ±10 from 17.5 to 90, and a
    ' tail notch at 82.5. An fWidth equal to XS collapses the arrow to a point.
    X(0) = YS * Sth + XS * Cth
    Y(0) = YS * Cth - XS * Sth
    X(1) = (YS + 0.2 * fLength) * Sth + (XS + 0.2 * fLength) * Cth
    Y(1) = (YS + 0.2 * fLength) * Cth - (XS + 0.2 * fLength) * Sth
    X(2) = (YS + 0.1 * fLength) * Sth + (XS + 0.175 * fLength) * Cth
    Y(2) = (YS + 0.1 * fLength) * Cth - (XS + 0.175 * fLength) * Sth
    X(3) = (YS + 0.1 * fLength) * Sth + (fWidth - 0.1 * fLength) * Cth
    Y(3) = (YS + 0.1 * fLength) * Cth - (fWidth - 0.1 * fLength) * Sth
    X(4) = YS * Sth + (fWidth - 0.175 * fLength) * Cth
    Y(4) = YS * Cth - (fWidth - 0.175 * fLength) * Sth
    X(5) = (YS - 0.1 * fLength) * Sth + (fWidth - 0.1 * fLength) * Cth
    Y(5) = (YS - 0.1 * fLength) * Cth - (fWidth - 0.1 * fLength) * Sth
    X(6) = (YS - 0.1 * fLength) * Sth + (XS + 0.175 * fLength) * Cth
    Y(6) = (YS - 0.1 * fLength) * Cth - (XS + 0.175 * fLength) * Sth
    X(7) = (YS - 0.2 * fLength) * Sth + (XS + 0.2 * fLength) * Cth
    Y(7) = (YS - 0.2 * fLength) * Cth - (XS + 0.2 * fLength) * Sth
    X(8) = YS * Sth + XS * Cth
    Y(8) = YS * Cth - XS * Sth
    nPoints = 9
    DrawPolygon(nPoints, X, Y)
    Details.Drawing.DXFLayer = iLayer
End Function

''' <summary>
''' Create a brush of the fill colour, select it and then delete it
''' </summary>
''' <param name="AFillDetail">Fill details</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function ColourIn(ByRef AFillDetail As SPFillDetails) As Integer
    Dim hBrush As Integer = Details.Drawing.BrushCreate(AFillDetail.Colour)
    Details.Drawing.ObjectSelect(hBrush)
    ' The white brush is selected back before the delete, so the brush being deleted is no longer
    ' the selected one.
    Details.Drawing.ObjectSelect(Details.Pens.WhiteBrush)
    Details.Drawing.ObjectDelete(hBrush)
End Function

''' <summary>
''' Colour in every fill detail of the drawing
''' </summary>
''' <param name="colFillDetails">Fill details collection</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function ColourDrawing(ByRef colFillDetails As List(Of SPFillDetails)) As Integer
    Dim AFillDetail As SPFillDetails
    For Each AFillDetail In colFillDetails
        ColourIn(AFillDetail)
    Next
End Function

''' <summary>
''' Add a fill point (including the origin of the drawing) to the fill details
''' </summary>
''' <param name="X">X coordinate of the fill point</param>
''' <param name="Y">Y coordinate of the fill point</param>
''' <param name="Colour">Fill colour</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function AddFillDetails(ByRef X As Single, ByRef Y As Single, ByRef Colour As Integer) As Integer
    Dim AFillDetail As New SPFillDetails
    ' X and Y get the origin offset but no ScaleD and no rotation.
    AFillDetail.X = X + Details.xAdd
    AFillDetail.Y = Y + Details.yAdd
    AFillDetail.Colour = Colour
    Details.colFillDetails.Add(AFillDetail)
    AFillDetail = Nothing
End Function

''' <summary>
''' Draw a filled arrow head at the given point rotated by an angle
''' </summary>
''' <param name="XS">X coordinate of the arrow point</param>
''' <param name="YS">Y coordinate of the arrow point</param>
''' <param name="Angle">Angle of rotation in degrees</param>
''' <returns></returns>
''' <remarks></remarks>
Public Function DrawRotatedArrowHead(ByRef XS As Single, ByRef YS As Single, ByRef Angle As Single) As Integer
    Dim XLocal(3) As Single, YLocal(3) As Single
    Dim XRot(3) As Single, YRot(3) As Single
    Dim i As Short
    Dim SinA As Single = CSng(Math.Sin(Angle * fpi / 180))
    Dim CosA As Single = CSng(Math.Cos(Angle * fpi / 180))

    With Details
        ' At 0° the arrow points up, with its barbs 0.5 × Scale10 below the tip. At 90° it points
        ' right.
        XLocal(0) = 0 : YLocal(0) = 0
        XLocal(1) = -0.125 * .Scale10 : YLocal(1) = -0.5 * .Scale10
        XLocal(2) = 0.125 * .Scale10 : YLocal(2) = -0.5 * .Scale10
        XLocal(3) = 0 : YLocal(3) = 0

        For i = 0 To 3
            XRot(i) = XS + YLocal(i) * SinA + XLocal(i) * CosA
            YRot(i) = YS + YLocal(i) * CosA - XLocal(i) * SinA
        Next i

        .Drawing.ObjectSelect(.Pens.BlackBrush)
        DrawPolygon(4, XRot, YRot)
        .Drawing.ObjectSelect(.Pens.WhiteBrush)
    End With
End Function

''' <summary>
''' Find the Y value at X on the straight line through (X1, Y1) and (X2, Y2)
''' </summary>
''' <returns></returns>
''' <remarks></remarks>
Public Function FindYFromXOnAStraightLine(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single, ByRef X As Single) As Single
    ' Equal X1 and X2 divide by zero, which gives Infinity or NaN in Single rather than an
    ' exception. Example: (0, 0) and (10, 20) at X 5 give 10.
    Return Y1 + (X - X1) * (Y2 - Y1) / (X2 - X1)
End Function

''' <summary>
''' Draw a vertical dimension with optional horizontal extension lines
''' </summary>
''' <param name="XCoordinate">X coordinate of the dimension line</param>
''' <param name="YCoordinate1">Start Y coordinate</param>
''' <param name="YCoordinate2">Finish Y coordinate</param>
''' <param name="Number">The value of the dimension</param>
''' <param name="NumberOnLeft">Is the number written on the left</param>
''' <param name="OutputText">Text to display instead of the number</param>
''' <param name="WithLines">Should extension lines be drawn</param>
''' <param name="XLineEnd">X coordinate of the end of the extension lines</param>
''' <remarks></remarks>
Public Sub VerticalDimension(ByRef XCoordinate As Single, ByRef YCoordinate1 As Single, ByRef YCoordinate2 As Single, ByRef Number As Single, _
                             Optional ByRef NumberOnLeft As Boolean = True, Optional ByRef OutputText As String = "", _
                             Optional ByRef WithLines As Boolean = False, Optional ByRef XLineEnd As Single = 0.0F)
    Dim iSide As Short
    ' −1 puts the text on the left, which VerticalLine turns into vertical alignment 8.
    If NumberOnLeft Then
        iSide = -1
    Else
        iSide = 1
    End If

    ' Details.Exchanger must be set, because its ShellType is read here. The arrows use the same
    ' proportions as the other dimension helpers.
    VerticalLine(Details.Exchanger.ShellType, XCoordinate, YCoordinate1, YCoordinate2, 0.25 * Details.Scale10, 0.5 * Details.Scale10, Number, iSide, 1, False, "", False, OutputText)

    If WithLines Then
        ' Each extension line reaches one Scale10 past the dimension line, on the side away from
        ' XLineEnd.
        If XLineEnd > XCoordinate Then
            DrawLine(XCoordinate - Details.Scale10, YCoordinate1, XLineEnd, YCoordinate1)
            DrawLine(XCoordinate - Details.Scale10, YCoordinate2, XLineEnd, YCoordinate2)
        Else
            DrawLine(XLineEnd, YCoordinate1, XCoordinate + Details.Scale10, YCoordinate1)
            DrawLine(XLineEnd, YCoordinate2, XCoordinate + Details.Scale10, YCoordinate2)
        End If
    End If
End Sub

''' <summary>
''' Draw a horizontal dimension with optional vertical extension lines
''' </summary>
''' <param name="X1">1st X coordinate of the dimension</param>
''' <param name="X2">2nd X coordinate of the dimension</param>
''' <param name="YV">Vertical position of the dimension</param>
''' <param name="Number">The value of the dimension</param>
''' <param name="FontSize">Size of the text</param>
''' <param name="InletOnLeft">Is the inlet on the left</param>
''' <param name="OutputText">Text to display instead of the number</param>
''' <param name="WithLines">Should extension lines be drawn</param>
''' <param name="YLineBottom">Y coordinate of the bottom of the extension lines</param>
''' <remarks></remarks>
Public Sub HorizontalDimension(ByRef X1 As Single, ByRef X2 As Single, ByRef YV As Single, ByRef Number As Single, ByRef FontSize As Short, _
                               Optional ByRef InletOnLeft As Boolean = True, Optional ByRef OutputText As String = "", _
                               Optional ByRef WithLines As Object = False, Optional ByRef YLineBottom As Single = 0.0F)

    Annotate(X1, X2, YV, Number, "", "", "", False, InletOnLeft, False, 0, 1, FontSize, 0, Nothing, Nothing, Nothing, Nothing, Nothing, OutputText, False)

    ' WithLines is an Object and is converted to Boolean here. Each line runs from YLineBottom to
    ' one Scale10 above YV.
    If WithLines Then
        DrawLine(X1, YLineBottom, X1, YV + Details.Scale10)
        DrawLine(X2, YLineBottom, X2, YV + Details.Scale10)
    End If
End Sub

''' <summary>
''' Draw a vertical dimension with two arrows using the default title, units and scale
''' </summary>
''' <remarks></remarks>
Public Sub VerticalDimensionWithTwoArrows(ByRef XV As Single, ByRef XV1 As Single, ByRef Y1 As Single, ByRef Y2 As Single, ByRef Number As Single, _
                                          Optional ByRef InletOnLeft As Boolean = True, Optional ByRef OneArrow As Boolean = False, _
                                          Optional ByRef TopArrow As Boolean = True, Optional ByRef OutputText As String = "")
    ' Uses no title or units, no rounding to inches, and scale 1.
    VerticalLineWithTwoArrows(XV, XV1, Y1, Y2, Number, "", "", InletOnLeft, False, OneArrow, 1, TopArrow, OutputText)
End Sub

''' <summary>
''' Return the rear head type
''' </summary>
''' <param name="Index"></param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetRearHeadType(ByVal Index As ExchangerPackage.RearHeadType) As String

    Select Case Index
        Case 1 : Return "L"
        Case 2 : Return "M"
        Case 4 : Return "P"
        Case 5 : Return "S"
        Case 6 : Return "T"
        Case 7 : Return "U"
        Case 8 : Return "W"
        ' Index 3 and all unlisted values return "N".
        Case Else : Return "N"
    End Select

End Function


''' <summary>
''' Return the shell type
''' </summary>
''' <param name="Index"></param>
''' <returns></returns>
''' <remarks></remarks>
Public Function GetShellType(ByVal Index As ExchangerPackage.shellType) As String


    ' Unlisted values fall through and return Nothing, not "N".
    Select Case Index
        Case 1 : Return "E"
        Case 2 : Return "F"
        Case 3 : Return "G"
        Case 4 : Return "H"
        Case 5 : Return "J"
        Case 6 : Return "K"
        Case 7 : Return "X"
        Case 8 : Return "I"
        Case 9 : Return "D"
        Case 10 : Return "M"
    End Select

End Function

''' <summary>
''' Used in Kettle Draw to draw the arcs for tubesheet.
''' Go through Machine Dependent Code to do this so that 3D Sweep is not a necessity
''' DXF code will draw a hexagonal tubesheet diameter, which is more useful in drawings
''' Draw all the arcs on the tubesheet
''' </summary>
''' <param name="Dash">Integer between 1 to 4 dependant on driver</param>
''' <param name="mA">Short radius of the arc</param>
''' <param name="Theta1">First angle of the arc</param>
''' <param name="Theta2">Second angle of the arc</param>
''' <param name="mXCentre">Centre of arc (horizontal coordinate)</param>
''' <param name="mYCentre">Centre of arc (vertical coordinate)</param>
''' <remarks></remarks>
Public Sub DrawArc(ByRef Dash As Short, ByRef mA As Single, ByRef Theta1 As Single, _
                   ByRef Theta2 As Single, ByRef mXCentre As Single, ByRef mYCentre As Single)
    Dim xCentre As Single
    Dim yCentre As Single
    Dim a As Single

    With Details
        ' Only the radius and centre are scaled here. xAdd and yAdd are not added to the arc
        ' centre.
        a = mA * .ScaleD : xCentre = mXCentre * .ScaleD : yCentre = mYCentre * .ScaleD
        If .DrawingFlags.DrawInletOnLeft Then
            If .DXF Then
                If .DrawingFlags.Rotate Then
                    .Drawing.DrawArc(Dash, a, Theta1 - 90, Theta2 - 90, yCentre, -xCentre, False)
                Else
                    .Drawing.DrawArc(Dash, a, Theta1, Theta2, xCentre, yCentre, False)
                End If
            Else
                If .DrawingFlags.Rotate Then
                    If .Exchanger.FrontHeadAtTop Then
                        .Drawing.DrawEllipse(Dash, a, a, Theta1 - 90, Theta2 - 90, yCentre, -xCentre)
                    Else
                        ' On a rotated non-DXF drawing without the front head at the top, the
                        ' start and end angles are swapped.
                        .Drawing.DrawEllipse(Dash, a, a, Theta2 - 90, Theta1 - 90, yCentre, -xCentre)
                    End If
                Else
                    .Drawing.DrawEllipse(Dash, a, a, Theta1, Theta2, xCentre, yCentre)
                End If
            End If
        Else
            If .DXF Then
                If .DrawingFlags.Rotate Then
                    .Drawing.DrawArc(Dash, a, Theta1 - 90, Theta2 - 90, yCentre, -xCentre, False)
                Else
                    ' With the inlet on the right and no rotation, the start and end angles are
                    ' swapped in both the DXF and the ellipse path. In the rotated DXF path they
                    ' are never swapped.
                    .Drawing.DrawArc(Dash, a, Theta2, Theta1, xCentre, yCentre, False)
                End If
            Else
                If .DrawingFlags.Rotate Then
                    If .Exchanger.FrontHeadAtTop Then
                        .Drawing.DrawEllipse(Dash, a, a, Theta1 - 90, Theta2 - 90, yCentre, -xCentre)
                    Else
                        .Drawing.DrawEllipse(Dash, a, a, Theta2 - 90, Theta1 - 90, yCentre, -xCentre)
                    End If
                Else
                    .Drawing.DrawEllipse(Dash, a, a, Theta2, Theta1, xCentre, yCentre)
                End If
            End If
        End If
    End With
End Sub

''' <summary>
''' Used in Kettle Draw to draw the arcs for tubesheet.
''' Go through Machine Dependent Code to do this so that 3D Sweep is not a necessity
''' DXF code will draw a hexagonal tubesheet diameter, which is more useful in drawings
''' </summary>
''' <param name="Dash">Integer between 1 to 4 dependant on driver</param>
''' <param name="mA">First radius of the arc</param>
''' <param name="mB">Second radius of the arc</param>
''' <param name="Theta1">First angle of the arc</param>
''' <param name="Theta2">Second angle of the arc</param>
''' <param name="mXCentre">Centre of arc (horizontal coordinate)</param>
''' <param name="mYCentre">Centre of arc (vertical coordinate)</param>
''' <remarks></remarks>
Public Sub DrawEllipse(ByRef Dash As Short, ByRef mA As Single, ByRef mB As Single, _
                       ByRef Theta1 As Single, ByRef Theta2 As Single, _
                       ByRef mXCentre As Single, ByRef mYCentre As Single)

    Dim xCentre As Single
    Dim yCentre As Single
    Dim a As Single
    Dim b As Single
    Dim xStart As Single
    Dim xEnd As Single
    Dim ThetaNoReg1 As Single
    Dim ThetaNoReg2 As Single

    With Details
        a = mA * .ScaleD : b = mB * .ScaleD : xCentre = mXCentre * .ScaleD : yCentre = mYCentre * .ScaleD
        If .DrawingFlags.DrawInletOnLeft Then
            If .DrawingFlags.Rotate Then
                If .Exchanger.FrontHeadAtTop Then
                    If .DXF Then
                        ' Rotating the sheet turns angles by −90 and maps the centre (x, y) to (y,
                        ' −x), as the point helpers do. Example: Theta1 0 and Theta2 90 are drawn
                        ' as −90 and 0.
                        .Drawing.DrawEllipse(Dash, a, b, Theta1 - 90, Theta2 - 90, yCentre, -xCentre)
                    Else
                        ' The non-DXF rotated path passes b before a, while the DXF path keeps a
                        ' then b.
                        .Drawing.DrawEllipse(Dash, b, a, Theta1 - 90, Theta2 - 90, yCentre, -xCentre)
                    End If
                Else
                    If .DXF Then
                        .Drawing.DrawEllipse(Dash, a, b, Theta2 - 90, Theta1 - 90, yCentre, -xCentre)
                    Else
                        .Drawing.DrawEllipse(Dash, b, a, Theta2 - 90, Theta1 - 90, yCentre, -xCentre)
                    End If
                End If
            Else
                .Drawing.DrawEllipse(Dash, a, b, Theta1, Theta2, xCentre, yCentre)
            End If
        Else
            If .DrawingFlags.Rotate Then
                If .Exchanger.FrontHeadAtTop Then
                    If .DXF Then
                        .Drawing.DrawEllipse(Dash, a, b, Theta1 - 90, Theta2 - 90, yCentre, -xCentre)
                    Else
                        .Drawing.DrawEllipse(Dash, b, a, Theta1 - 90, Theta2 - 90, yCentre, -xCentre)
                    End If
                Else
                    If .DXF Then
                        .Drawing.DrawEllipse(Dash, a, b, Theta2 - 90, Theta1 - 90, yCentre, -xCentre)
                    Else
                        .Drawing.DrawEllipse(Dash, b, a, Theta2 - 90, Theta1 - 90, yCentre, -xCentre)
                    End If
                End If
            Else
                ' Angles beyond ±800 skip the normalisation below and go to the driver as they
                ' are, with start and end swapped.
                If Theta1 > 800 Or Theta2 > 800 Or Theta1 < -800 Or Theta2 < -800 Then
                    .Drawing.DrawEllipse(Dash, a, b, Theta2, Theta1, xCentre, yCentre)
                Else
                    ' With the inlet on the right, each angle is brought into 0 to 360 and
                    ' mirrored about the vertical axis. Angles of 0 to 180 become 180 − θ, and
                    ' angles of 180 to 360 become 540 − θ. Mirroring reverses the sweep, so start
                    ' and end are swapped in the call. Example: Theta1 30 and Theta2 120 give
                    ' xStart 150 and xEnd 60, so the arc runs from 60 to 150. Mod keeps the sign
                    ' of a Single, so −30 becomes 330 and then 210.
                    ThetaNoReg1 = Theta1 Mod 360 : ThetaNoReg2 = Theta2 Mod 360
                    If ThetaNoReg1 < 0 Then ThetaNoReg1 = ThetaNoReg1 + 360
                    If ThetaNoReg2 < 0 Then ThetaNoReg2 = ThetaNoReg2 + 360
                    ' An angle of exactly 180 meets both tests. The first test wins, giving 0; the
                    ' second test would give 360, which is the same direction.
                    If ThetaNoReg1 >= 0 And ThetaNoReg1 <= 180 Then xStart = 180.0# - ThetaNoReg1 Else If ThetaNoReg1 >= 180 And ThetaNoReg1 <= 360 Then xStart = 180.0# * 3 - ThetaNoReg1
                    If ThetaNoReg2 >= 0 And ThetaNoReg2 <= 180 Then xEnd = 180.0# - ThetaNoReg2 Else If ThetaNoReg2 >= 180 And ThetaNoReg2 <= 360 Then xEnd = 180.0# * 3 - ThetaNoReg2
                    .Drawing.DrawEllipse(Dash, a, b, xEnd, xStart, xCentre, yCentre)
                End If
            End If
        End If
    End With
End Sub
End Module
