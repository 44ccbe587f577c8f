' Formats a length held in millimetres and draws it at a point on the drawing. It picks whole
' inches, decimal inches, stacked inch fractions or rounded millimetres from the unit and flag
' settings in the module's Details, and returns the shown value through a ByRef argument. Text
' goes out through Utils.WriteTextAlign and fraction bars through Utils.DrawLine, with
' Utils.CreateAndSelectFontSize switching sizes between steps, so the order of font calls decides
' the size of each piece. Positions scale off the module-level XSize. Two small helpers follow: a
' late-bound minimum and an offset point for a nozzle, and Option Strict Off is what lets the
' minimum compare two Object values.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports ATVDrawUtils.OpenGL
Imports ATVDrawUtils.Overlay
Imports ATVDrawUtils.Tools
Imports ATVDrawUtils.Tools.DrawingTools
Imports ATVDrawUtils.Tools.FormattingTools
Imports ATVDrawUtils.Tools.IOTools
Imports ATVDrawUtils.Tools.DataTools
Imports ATVDrawUtils.Tools.VectorTools
Imports ATVInterfacesDB2
Imports System.Math
Imports ATVInterfacesDB2.Models
Imports BelneLia.EDR.Drawing
Imports BelneLia.EDR.Drawing.CoreObjects.Parameters
Imports ATVTubeLayoutDataEditor
Imports ATVStaticFunctions = ATVInterfacesDB2.Tools.ATVStaticFunctions

Partial Module DrawSubroutines

#Region "Imports ATV"
#Region "Variables"
#End Region
#Region "Menu Subroutine"
#Region "Writing Subroutines"
    ''' <summary>
    ''' Number and Num2 are in millimetres; every English branch divides them by 25.4. When Str2 is
    ''' non-empty the text becomes Str2, the value, the units, then Num2. Every path assigns
    ''' OutputValue, and it holds the number as displayed (inches or millimetres), not the input.
    ''' iChanged is handed to NumberToFraction in the fraction branch but read as a flag in the
    ''' metric branch.
    ''' </summary>
    Public Sub WriteAValue(ByRef Number As Single, ByRef sUnits As String, ByRef XV As Single, ByRef YV As Single, ByRef iChanged As Boolean, ByRef RoundToInch As Boolean, ByRef xAlign As Short, ByRef yAlign As Short, ByRef iRotation As Short, ByRef fScale As Single, ByRef OutputValue As Single, Optional ByRef Str2 As String = "", Optional ByRef Num2 As Single = 0)
        Dim sTempFrac As String
        Dim sSpace, sDen, sNum As String
        Dim XLetter As Single
        Dim J, K As Short
        Dim tmpTxt As String
        ' Branch order matters: English values try whole inches first, then mechanical decimals,
        ' then fractions, and any Units other than eUnits.English is treated as millimetres.
        With Details
            If sUnits = "" Then sSpace = "" Else sSpace = "  " ' put a space between the value and the units if units are present.
            ' tmpTxt holds Str2 or an empty string; its length later pushes the fraction parts to
            ' the right, and a non-empty tmpTxt is what enables the Num2 part of the fraction
            ' branch.
            If IsNothing(Str2) Or Str2 = "" Then tmpTxt = "" Else tmpTxt = Str2
            ' Whole inches are used only for English units when rounding is requested and the
            ' drawing is not mechanical; CInt rounds to the nearest integer, so 50 mm (1.9685 in)
            ' shows 2.
            If .Units = eUnits.English And RoundToInch And Not .DrawingFlags.Mechanical Then
                If IsNothing(Str2) Or Str2 = "" Then
                    Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(CInt(Number / 25.4)) + sSpace + sUnits)
                Else
                    Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(Str2) + CStr(CInt(Number / 25.4)) + sSpace + sUnits + CStr(CInt(Num2 / 25.4)))
                End If
                OutputValue = CInt(Number / 25.4)
            ' Mechanical English without fractions shows decimal inches with one to four decimals,
            ' e.g. 50 mm gives 1.9685 and 25.4 mm gives 1.0.
            ElseIf .Units = eUnits.English And .DrawingFlags.Mechanical And Not .DrawingFlags.DrawFractionsForBritishUnits Then
                If IsNothing(Str2) Or Str2 = "" Then
                    Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, (Number / 25.4).ToString("######0.0###") + sSpace + sUnits)
                Else
                    ' In this path Num2 is appended as whole inches via CInt, not in the decimal
                    ' format used for Number.
                    Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + (Number / 25.4).ToString("######0.0###") + sSpace + sUnits + CStr(CInt(Num2 / 25.4)))
                End If
                ' OutputValue keeps full precision here, unlike the Decimal case of the fraction
                ' branch, which re-reads the formatted text.
                OutputValue = Number / 25.4
            ElseIf .Units = eUnits.English Then ' Fractions come back with numerators and denominators that are reduced.  sDen=3 and sNum = 2
                ' The first call keeps only the numerator string of the plain value in sTempFrac,
                ' and the second call on the value plus 1e-6 fills sNum and sDen. When both
                ' numerators match, the third call restores sNum and sDen from the plain value, so
                ' the nudged result survives only when the tiny increase changes the numerator.
                Utils.NumberToFraction(Number / 25.4, sTempFrac, sDen, iChanged)
                Utils.NumberToFraction(1.0E-06 + Number / 25.4, sNum, sDen, iChanged) ' Test for the number rounding to the unsigned number
                If sTempFrac = sNum Then ' Number adds to the unsigned number, so it's not a true fraction
                    Utils.NumberToFraction(Number / 25.4, sNum, sDen, iChanged) ' translate it back to the unrounded number
                End If

                ' A numerator of "Decimal" means the value is not drawn as a fraction; it is
                ' written as decimal inches instead.
                If sNum = "Decimal" Then
                    If IsNothing(Str2) Or Str2 = "" Then
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, (Number / 25.4).ToString("###0.0###") + sSpace + sUnits)
                    Else
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + (Number / 25.4).ToString("###0.0###") + sSpace + sUnits + (Num2 / 25.4).ToString("###0.0###"))
                    End If
                    ' OutputValue is parsed back from the same four-decimal text that was drawn,
                    ' so it equals what is shown, e.g. 1.9685 rather than 1.968503937.
                    OutputValue = Val((Number / 25.4).ToString("###0.0###"))
                Else
                    ' K counts the digits of the whole-inch part (1 to 3) and becomes the offset,
                    ' in units of XSize/120, from the start of the number to the fraction.
                    ' Anything below 10, including negatives since Int floors, gives K = 1.
                    Select Case Int(Number / 25.4)
                        Case Is >= 100
                            K = 3
                        Case Is >= 10
                            K = 2
                        Case Else
                            K = 1
                    End Select

                    ' When DrawInletOnLeft is False, K is negated so every offset built from it
                    ' moves toward smaller X instead of larger.
                    If .DrawingFlags.DrawInletOnLeft = False Then K = -K

                    ' An empty numerator means a whole number of inches, written with CInt
                    ' rounding; no fraction is drawn, though the font changes and the units text
                    ' below still run.
                    If sNum = "" Then
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, tmpTxt + CStr(CInt(Number / 25.4)))
                        OutputValue = CInt(Number / 25.4)
                    Else
                        ' The whole part uses Int (floor) here because the fraction carries the
                        ' remainder; CInt would round 1.75 up to 2 and count the three quarters
                        ' twice.
                        If iRotation = 0 Then
                            Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, tmpTxt + CStr(Int(Number / 25.4)))
                        Else
                            ' Rotated text is moved down by the length of the whole-number digits,
                            ' with Abs keeping the shift downward whichever side the inlet is on.
                            Utils.WriteTextAlign(xAlign, yAlign, XV, YV - Math.Abs(K * XSize / 120.0F), XV, YV - Math.Abs(K * XSize / 120.0F), tmpTxt + CStr(Int(Number / 25.4)))
                        End If
                        ' Val turns the strings into numbers, e.g. whole part 1 with sNum "3" and
                        ' sDen "4" gives 1 + 3/4 = 1.75.
                        OutputValue = Int(Number / 25.4) + Val(sNum) / Val(sDen)
                    End If
                    ' The numerator and denominator use a smaller font (XSize/70 against the
                    ' XSize/50 selected later); rotated text passes 90 instead of 0 and the
                    ' Font100 handle.
                    If iRotation = 0 Then
                        Utils.CreateAndSelectFontSize(fScale * XSize / 70.0F, 0, DrawSubroutines.Font10.hFont)
                    Else
                        Utils.CreateAndSelectFontSize(fScale * XSize / 70.0F, 90, DrawSubroutines.Font100.hFont)
                    End If
                    If sNum <> "" Then
                        If iRotation = 0 Then
                            ' Both parts start past the prefix (Len(tmpTxt)·XSize/320) and the
                            ' whole digits (K·XSize/120). With yAlign 0 the numerator sits at YV
                            ' and the denominator XSize/80 below it; otherwise both move up by
                            ' XSize/80 so the denominator lands on YV.
                            If yAlign = 0 Then
                                Utils.WriteTextAlign(0, yAlign, XV + (Len(tmpTxt) * XSize / 320.0F) + (K * XSize / 120.0F), YV, XV + Len(tmpTxt) + (K * XSize / 120.0F), YV, sNum)
                                Utils.WriteTextAlign(0, yAlign, XV + (Len(tmpTxt) * XSize / 320.0F) + (K * XSize / 120.0F), YV - (XSize / 80.0F), XV + Len(tmpTxt) + (K * XSize / 120.0F), YV - (XSize / 80.0F), sDen)
                            Else
                                Utils.WriteTextAlign(0, yAlign, XV + (Len(tmpTxt) * XSize / 320.0F) + (K * XSize / 120.0F), YV + (XSize / 80.0F), XV + Len(tmpTxt) + (K * XSize / 120.0F), YV + (XSize / 80.0F), sNum)
                                Utils.WriteTextAlign(0, yAlign, XV + (Len(tmpTxt) * XSize / 320.0F) + (K * XSize / 120.0F), YV, XV + Len(tmpTxt) + (K * XSize / 120.0F), YV, sDen)
                            End If
                        Else
                            ' Rotated fractions put numerator and denominator side by side in X,
                            ' XSize/80 apart and XSize/120 below YV. DrawInletOnLeft swaps their
                            ' order, and the yAlign choice shifts the pair by XSize/80.
                            If yAlign = 0 Then
                                If .DrawingFlags.DrawInletOnLeft Then
                                    'This logic reversed on rotated metric.  Previously near sign was assigned over far sign.  We need the lead zero over the near sign
                                    Utils.WriteTextAlign(0, yAlign, XV, YV - (XSize / 120.0F), XV, YV - (XSize / 120.0F), sNum)
                                    Utils.WriteTextAlign(0, yAlign, XV + (XSize / 80.0F), YV - (XSize / 120.0F), XV + (XSize / 80.0F), YV - (XSize / 120.0F), sDen)
                                Else
                                    Utils.WriteTextAlign(0, yAlign, XV - (XSize / 80.0F), YV - (XSize / 120.0F), XV - (XSize / 80.0F), YV - (XSize / 120.0F), sDen)
                                    Utils.WriteTextAlign(0, yAlign, XV, YV - (XSize / 120.0F), XV, YV - (XSize / 120.0F), sNum)
                                End If
                            Else
                                If .DrawingFlags.DrawInletOnLeft Then
                                    'This logic reversed on rotated metric.  Previously near sign was assigned over far sign.  We need the lead zero over the near sign
                                    Utils.WriteTextAlign(0, yAlign, XV - (XSize / 80.0F), YV - (XSize / 120.0F), XV - (XSize / 80.0F), YV - (XSize / 120.0F), sNum)
                                    Utils.WriteTextAlign(0, yAlign, XV, YV - (XSize / 120.0F), XV, YV - (XSize / 120.0F), sDen)
                                Else
                                    Utils.WriteTextAlign(0, yAlign, XV, YV - (XSize / 120.0F), XV, YV - (XSize / 120.0F), sDen)
                                    Utils.WriteTextAlign(0, yAlign, XV + (XSize / 80.0F), YV - (XSize / 120.0F), XV + (XSize / 80.0F), YV - (XSize / 120.0F), sNum)
                                End If
                            End If
                        End If
                    End If

                    ' J is the bar length in units of XSize/120 (XSize/100 for Num2): one unit for
                    ' denominators 2, 4 and 8, two for any other.
                    If sDen = "2" Or sDen = "4" Or sDen = "8" Then
                        J = 1
                    Else
                        J = 2 'Thinner bar adjacent to numerator
                    End If

                    ' Negated together with K so the bar extends the same way the fraction was
                    ' offset.
                    If .DrawingFlags.DrawInletOnLeft = False Then J = -J
                    If sNum <> "" Then
                        If iRotation = 0 Then
                            ' The bar spans the fraction from K to K+J at XSize/70 below YV, or
                            ' XSize/70 above it for nonzero yAlign, following the same vertical
                            ' shift as the digits.
                            If yAlign = 0 Then
                                Utils.DrawLine(XV + (Len(tmpTxt) * XSize / 320.0F) + (K * XSize / 120.0F), YV - (XSize / 70.0F), XV + (Len(tmpTxt) * XSize / 320.0F) + ((K + J) * XSize / 120.0F), YV - (XSize / 70.0F))
                            Else
                                Utils.DrawLine(XV + (Len(tmpTxt) * XSize / 320.0F) + (K * XSize / 120.0F), YV + (XSize / 70.0F), XV + (Len(tmpTxt) * XSize / 320.0F) + ((K + J) * XSize / 120.0F), YV + (XSize / 70.0F))
                            End If
                        Else
                            ' Rotated fractions get a vertical bar XSize/70 right of XV for yAlign
                            ' 0 (left otherwise), running from YV down by |J|·XSize/120.
                            If yAlign = 0 Then
                                Utils.DrawLine(XV + (XSize / 70.0F), YV - Math.Abs(J * XSize / 120.0F), XV + (XSize / 70.0F), YV)
                            Else
                                Utils.DrawLine(XV - (XSize / 70.0F), YV - Math.Abs(J * XSize / 120.0F), XV - (XSize / 70.0F), YV)
                            End If
                        End If
                    End If
                    ' This XSize/50 Font40 size is the one left selected when the fraction branch
                    ' finishes; the Num2 part switches away from it and back.
                    Utils.CreateAndSelectFontSize(fScale * XSize / 50.0F, 0, DrawSubroutines.Font40.hFont) ' sets global size for the inch calculation writing
                    'Writes the inch equivalent of the Fraction
                    If .DrawingFlags.DrawInletOnLeft Then J = 2 Else J = -2

                    ' The units start K+2 units from the value (negated with the inlet on the
                    ' right), so they clear a bar of either length.
                    Utils.WriteTextAlign(0, yAlign, XV + (Len(tmpTxt) * XSize / 320.0F) + ((K + J) * XSize / 120.0F), YV, XV + (Len(tmpTxt) * XSize / 320.0F) + (K * XSize / 120.0F), YV, sSpace + sUnits)
                    ' XLetter is where Num2 starts, e.g. Str2 "A", K 1, J 2, two blanks in sSpace
                    ' and sUnits "in" give XV + XSize/320 + 7·XSize/120. Len(Str2) equals
                    ' Len(tmpTxt) here, because this value is used only when tmpTxt is not empty.
                    XLetter = XV + (Len(Str2) * XSize / 320.0F) + ((K + J) + Len(sSpace) + Len(sUnits)) * XSize / 120.0F
                    'allows number to be written to the right of number larger than 1"
                    If Not tmpTxt = "" Then
                        ' Num2 gets a single conversion without the 1e-6 nudge used for Number,
                        ' and this call overwrites sNum and sDen.
                        Utils.NumberToFraction(Num2 / 25.4, sNum, sDen, iChanged)
                        ' The Decimal fallback writes Num2 followed by the units, whereas the
                        ' fraction path below writes no units after Num2.
                        If sNum = "Decimal" Then
                            Utils.WriteTextAlign(0, yAlign, XLetter, YV, XLetter, YV, (Num2 / 25.4).ToString("###0.0###") + sSpace + sUnits)
                        Else
                            ' When Int(Num2 / 25.4) is 0, K stays 0. The whole part is then not written,
                            ' and the fraction starts at XLetter.
                            Select Case Int(Num2 / 25.4)
                                Case Is >= 100
                                    K = 3
                                Case Is >= 10
                                    K = 2
                                Case Is = 0
                                    K = 0
                                Case Else
                                    K = 1
                            End Select
                            If .DrawingFlags.DrawInletOnLeft = False Then K = -K
                            ' The whole part is written at XLetter itself, with CInt when there is
                            ' no fraction and Int otherwise, as for Number.
                            If K <> 0 Then
                                If sNum = "" Then
                                    Utils.WriteTextAlign(0, yAlign, XLetter, YV, XLetter, YV, CStr(CInt(Num2 / 25.4)))
                                Else
                                    Utils.WriteTextAlign(0, yAlign, XLetter, YV, XLetter, YV, CStr(Int(Num2 / 25.4)))
                                End If
                            End If
                            ' The Num2 fraction uses angle 0 with the Font100 handle, and its
                            ' spacing is in units of XSize/100 rather than XSize/120.
                            Utils.CreateAndSelectFontSize(fScale * XSize / 70.0F, 0, DrawSubroutines.Font100.hFont)
                            If sNum <> "" Then
                                If yAlign = 0 Then
                                    Utils.WriteTextAlign(0, yAlign, XLetter + (K * XSize / 100.0F), YV, XLetter + (K * XSize / 100.0F), YV, sNum)
                                    Utils.WriteTextAlign(0, yAlign, XLetter + (K * XSize / 100.0F), YV - (XSize / 80.0F), XLetter + (K * XSize / 100.0F), YV - (XSize / 80.0F), sDen)
                                Else
                                    Utils.WriteTextAlign(0, yAlign, XLetter + (K * XSize / 100.0F), YV + (XSize / 80.0F), XLetter + (K * XSize / 100.0F), YV + (XSize / 80.0F), sNum)
                                    Utils.WriteTextAlign(0, yAlign, XLetter + (K * XSize / 100.0F), YV, XLetter + (K * XSize / 100.0F), YV, sDen)
                                End If
                            End If
                            ' Same bar-length rule as for Number, scaled by XSize/100.
                            If sDen = "2" Or sDen = "4" Or sDen = "8" Then
                                J = 1
                            Else
                                J = 2
                            End If

                            If .DrawingFlags.DrawInletOnLeft = False Then
                                J = -J
                            End If

                            If sNum <> "" Then
                                If yAlign = 0 Then
                                    Utils.DrawLine(XLetter + (K * XSize / 100.0F), YV - (XSize / 70.0F), XLetter + ((K + J) * XSize / 100.0F), YV - (XSize / 70.0F))
                                Else
                                    Utils.DrawLine(XLetter + (K * XSize / 100.0F), YV + (XSize / 70.0F), XLetter + ((K + J) * XSize / 100.0F), YV + (XSize / 70.0F))
                                End If
                            End If
                            ' Restores the XSize/50 Font40 size selected at the units step.
                            Utils.CreateAndSelectFontSize(fScale * XSize / 50.0F, 0, DrawSubroutines.Font40.hFont) ' set size back for Inches only
                        End If
                    End If
                End If
            Else
                ' Metric mechanical drawings show whole millimetres, e.g. 1234.6 gives 1235.
                If .DrawingFlags.Mechanical Then
                    If tmpTxt = "" Then
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(CInt(Number)) + (sSpace) + sUnits)
                    Else
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + (CStr(CInt(Number))) + (sSpace) + sUnits + CStr(CInt(Num2)))
                    End If
                    OutputValue = CInt(Number)
                ElseIf Not .DrawingFlags.Mechanical And iChanged Then    'MultiTabs used an undefined variable Cont=!ThunkFlag
                    If tmpTxt = "" Then
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(CInt(Number)) + (sSpace) + sUnits)
                    Else
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + (CStr(CInt(Number))) + (sSpace) + sUnits + CStr(CInt(Num2)))
                    End If
                    OutputValue = CInt(Number)
                Else
                    ' CInt(Number / 10) * 10 rounds to the nearest ten: 1234 becomes 123.4, then
                    ' 123, then 1230, and 1236 becomes 1240.
                    If tmpTxt = "" Then
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(CInt(Number / 10.0) * 10.0) + (sSpace) + sUnits)
                    Else
                        Utils.WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + (CStr(CInt(Number / 10.0) * 10.0)) + (sSpace) + sUnits + CStr(CInt(Num2 / 10.0) * 10.0))
                    End If
                    ' OutputValue matches the rounded number written.
                    OutputValue = CInt(Number / 10.0) * 10.0
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns v1 unless v2 is strictly smaller, so a tie gives v1. With Option Strict Off the &lt;
    ''' is resolved at run time from the actual types of the two Objects.
    ''' </summary>
    Public Function vMin(ByRef v1 As Object, ByRef v2 As Object) As Object
        vMin = v1
        If v2 < v1 Then vMin = v2
    End Function
    ''' <summary>
    ''' Sets XS and YS for Noz relative to Xbeg. M = 1 steps the X offset forward from Xbeg and M =
    ''' -1 steps it back; any other M leaves XS as the caller passed it, unless the guard below
    ''' fails.
    ''' </summary>
    Private Sub AxialNozzleExtension(ByRef Noz As SPNozzle, ByRef A As Single, ByRef B As Single, ByRef M As Short, ByRef Xbeg As Single, ByRef XS As Single, ByRef YS As Single)
        Dim R As Single
        Dim RP As Single


        ' R is half of Noz.Diameter.
        R = Noz.Diameter / 2.0
        ' The guards skip B = 0, which R / B needs, and R = B, which would make 1 - RP ^ 2 zero in
        ' the divisor; when either fails, XS is just Xbeg.
        If Abs(B) > 0.000001 And Abs(R - B) > 0.000001 Then
            RP = R / B
            ' For example, R = 50 and B = 100 give R/B = 0.5 and RP = 0.5 / sqrt(0.75) = 0.577. Then
            ' atan is 0.524 and cos is 0.866, so with A = 10 the offset is 8.66.
            RP = RP / Sqrt(1.0 - RP ^ 2)
            ' RP / Sqrt(1 - RP ^ 2) is tan(asin(R / B)), so Cos(Atan(RP)) equals Sqrt(1 - (R / B)
            ' ^ 2), the share of A that lands on X.
            If M = 1 Then XS = A * Cos(Atan(RP)) + Xbeg
            ' Adding Pi flips the cosine's sign, so XS = Xbeg - A·Sqrt(1 - (R / B) ^ 2); with the
            ' example above that is Xbeg - 8.66.
            If M = -1 Then XS = A * Cos(Atan(RP) + Pi) + Xbeg
        Else
            XS = Xbeg
        End If
        ' YS is R on every path, whatever M is and whether or not the guards pass.
        YS = R

    End Sub
#End Region
#End Region
#End Region
End Module
