' Chooses fonts for drawn text and writes dimension values. CreateAndSelectFont either gets and
' selects a sized font for direct drawing or sets the text height and rotation used for DXF
' output. WriteAValue1 takes a millimetre value, with an optional second value after a prefix
' string, and draws it in one of three forms: rounded whole inches, inches with one decimal or a
' stacked fraction, or metric text rounded to units or tens. The fraction form is built from
' several text calls and a drawn bar, all placed from the shared Details settings and the scale
' XSize. It switches between three font sizes in a fixed order and ends with the XSize/50 font
' selected.
Imports Microsoft.VisualBasic.ControlChars
Imports DORLAZADrawUtils.DrawSubroutines
Imports DORLAZAConstants.DefinedConstants
Imports DORLAZADefinedConstants.DefinedConstants
Imports DORLAZADefinedEnums.DefinedEnumerations
Imports System.Drawing
Imports ATVDB2Conversion.ConversionConstants
Imports SharedDefinedConstants
Imports Microsoft.VisualBasic.DateAndTime


Partial Module BLDrawRoutines
    'Font Variables

	Private Sub CreateAndSelectFont(ByRef gDXF As Short, ByRef fSIZE As Single, ByRef InletLeft As Boolean, ByRef FontName As Integer)
		If Not gDXF Then
			' The non-DXF path asks CharSize for a font at the rounded whole size and returns the
			' handle through ByRef FontName, so the caller receives it.
			FontName = Details.Drawing.CharSize(CShort(fSIZE), 0)
			Details.Drawing.ObjectSelect(FontName)
		Else
			' DXF text height is half the requested size, so an fSIZE of 10 gives a height of 5.
			Details.Drawing.DXFTextHeight = fSIZE
			Details.Drawing.DXFTextHeight = Details.Drawing.DXFTextHeight * 0.5

			' DXF text is turned 180 degrees when the inlet is not on the left, so the text is
			' readable from the mirrored side.
			If InletLeft = True Then
				Details.Drawing.DXFTextRot = 0
			Else
				Details.Drawing.DXFTextRot = 180
			End If
		End If
	End Sub

	''' <summary>
	''' Number and Num2 are divided by 25.4 for English units, so both are taken to be millimetres.
	''' iChanged is ByRef and may be changed by NumberToFraction before the metric branch would read
	''' it.
	''' </summary>
	Private Sub WriteAValue1(ByRef Number As Single, ByRef sUnits As String, ByRef XV As Single, ByRef YV As Single, ByRef iChanged As Boolean, ByRef RoundToInch As Boolean, ByRef xAlign As Short, ByRef yAlign As Short, ByRef iRotation As Short, Optional ByRef Str2 As String = "", Optional ByRef Num2 As Single = 0, Optional ByRef InletChannelAlwaysOnLeft As Boolean = False)
		Dim sNumDen As String ' Stores fraction as a string
		Dim sDen As String        ' Stores denominator of fraction
		Dim gdigits As Short
		Dim lInchPos As Short
		Dim lAdder As Short
		Dim Space As String

		Dim lCount As Single
		Dim Fract As String

		With Details
			' Two spaces separate the number from the units only when there is a units string.
			If sUnits = "" Then
				Space = ""
			Else
				Space = "  "
			End If

			' Fract is both the prefix printed before the first value and the flag that a second
			' value, Num2, is written after the units.
			If (IsNothing(Str2) = True) Or (Str2 = "") Then
				Fract = ""
			Else
				Fract = Str2
			End If

			' lInchPos is the sign of every horizontal offset in the fraction layout. With the
			' inlet on the right, the pieces stack leftwards from XV instead of rightwards.
			If (.DrawingFlags.DrawInletOnLeft = True) Or (InletChannelAlwaysOnLeft) Then
				lInchPos = 1
			Else
				lInchPos = -1
			End If

			'Round the numbers if Units are set to INCH and RoundToInch = true
			If .Units = eUnits.English And RoundToInch = True And .DrawingFlags.Mechanical = False Then
				If IsNothing(Str2) Or Str2 = "" Then
                    ' CInt rounds to whole inches, so 254 mm prints as "10  in" when sUnits is
                    ' "in".
                    WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(CInt(Number / 25.4)) + Space + sUnits)
                Else
                    WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + CStr(CInt(Number / 25.4)) + Space + sUnits + CStr(CInt(Num2 / 25.4)))
                End If
            ElseIf (.Units = eUnits.English) Then
				' NumberToFraction splits the inch value into numerator and denominator strings.
				' The sentinel "Decimal" means the value is printed with one decimal place
				' instead.
				NumberToFraction(CSng(Number / 25.4), sNumDen, sDen, iChanged)
				If sNumDen = "Decimal" Then
					If IsNothing(Str2) Or Str2 = "" Then
                        WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, String.Format("{0:F1}", (Number / 25.4)) + Space + sUnits)
                    Else
                        WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + String.Format("{0:F1}", (Number / 25.4)) + Space + sUnits + String.Format("{0:F1}", (Num2 / 25.4)))
                    End If
                Else
					' gdigits counts the digits of the whole-inch part (0 to 3) and sets how many
					' XSize/120 cells the fraction is pushed past it. For example, 76.2 mm is 3
					' inches, which gives 1.
					If Int(Number / 25.4) >= 100 Then
						gdigits = 3
					ElseIf Int(Number / 25.4) >= 10 Then
						gdigits = 2
					ElseIf Int(Number / 25.4) = 0 Then
						gdigits = 0
					Else
						gdigits = 1
					End If
					'Write Whole Number
					If gdigits Then
						' With no fraction, CInt rounds the whole number. With a fraction, Int
						' truncates so that the stacked fraction carries the remainder.
						If sNumDen = "" Then
							WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Fract + CStr(CInt(Number / 25.4)))
						Else
							If iRotation = 0 Then
								WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Fract + CStr(Int(Number / 25.4)))
							Else
                                ' Rotated text runs along Y, so the whole number is moved down by
                                ' its own digit width.
                                WriteTextAlign(xAlign, yAlign, XV, YV - gdigits * XSize / 120, XV, YV - gdigits * XSize / 120, Fract + CStr(Int(Number / 25.4)))
                            End If
						End If
					End If

					' The fraction digits use a smaller XSize/70 font, turned 90 degrees for
					' rotated values.
					If iRotation = 0 Then
						CreateAndSelectFontSize(CShort(XSize / 70), 0, Font100)
					Else
						CreateAndSelectFontSize(CShort(XSize / 70), 90, Font150)
					End If

					If sNumDen <> "" Then
						If iRotation = 0 Then
							' With yAlign 0, the numerator sits on the baseline and the
							' denominator XSize/80 below it. Otherwise the numerator is raised by
							' XSize/80 and the denominator takes the baseline.
							If yAlign = 0 Then
                                WriteTextAlign(0, yAlign, XV + lInchPos * Len(Fract) * XSize / 320 + (lInchPos * gdigits) * XSize / 120, YV, XV + lInchPos * Len(Fract) * XSize / 320 + (lInchPos * gdigits) * XSize / 120, YV, sNumDen)
                                WriteTextAlign(0, yAlign, XV + lInchPos * Len(Fract) * XSize / 320 + lInchPos * gdigits * XSize / 120, YV - XSize / 80, XV + lInchPos * Len(Fract) * XSize / 320 + lInchPos * gdigits * XSize / 120, YV - XSize / 80, sDen)
                            Else
                                WriteTextAlign(0, yAlign, XV + lInchPos * Len(Fract) * XSize / 320 + lInchPos * gdigits * XSize / 120, YV + XSize / 80, XV + lInchPos * Len(Fract) * XSize / 320 + lInchPos * gdigits * XSize / 120, YV + XSize / 80, sNumDen)
                                WriteTextAlign(0, yAlign, XV + lInchPos * Len(Fract) * XSize / 320 + lInchPos * gdigits * XSize / 120, YV, XV + lInchPos * Len(Fract) * XSize / 320 + lInchPos * gdigits * XSize / 120, YV, sDen)
                            End If
                        Else
                            If yAlign = 0 Then
                                WriteTextAlign(0, yAlign, XV, YV - XSize / 120, XV, YV - XSize / 120, sNumDen)
                                WriteTextAlign(0, yAlign, XV + XSize / 80, YV - XSize / 120, XV + XSize / 80, YV - XSize / 120, sDen)
                            Else
                                WriteTextAlign(0, yAlign, XV - XSize / 80, YV - XSize / 120, XV - XSize / 80, YV - XSize / 120, sNumDen)
                                WriteTextAlign(0, yAlign, XV, YV - XSize / 120, XV, YV - XSize / 120, sDen)
                            End If
                        End If
                    End If

					' lAdder is the fraction bar length in cells. It is 1 for the single-digit
					' denominators 2, 4 and 8 and 2 otherwise, for example 16.
					If sDen = "2" Or sDen = "4" Or sDen = "8" Then
						lAdder = 1
					Else
						lAdder = 2
					End If

					If sNumDen <> "" Then
						If iRotation = 0 Then
							If yAlign = 0 Then
                                ' The bar is drawn XSize/70 below or above YV, between the
                                ' numerator and denominator rows, starting at the same X as the
                                ' fraction.
                                DrawLine(XV + lInchPos * Len(Fract) * XSize / 320 + (lInchPos * gdigits) * XSize / 120, YV - XSize / 70, XV + lInchPos * Len(Fract) * XSize / 320 + (lInchPos * (gdigits + lAdder)) * XSize / 120, YV - XSize / 70)
                            Else
                                DrawLine(XV + lInchPos * Len(Fract) * XSize / 320 + lInchPos * gdigits * XSize / 120, YV + XSize / 70, XV + lInchPos * Len(Fract) * XSize / 320 + (lInchPos * (gdigits + lAdder)) * XSize / 120, YV + XSize / 70)
                            End If
                        Else
                            If yAlign = 0 Then
                                ' For rotated values the bar is vertical, offset XSize/70 to one
                                ' side of XV.
                                DrawLine(XV + XSize / 70, YV - (lAdder * XSize / 120), XV + XSize / 70, YV)
                            Else
                                DrawLine(XV - XSize / 70, YV - (lAdder * XSize / 120), XV - XSize / 70, YV)
                            End If
                        End If
                    End If

					'Write Inch Symbol
					CreateAndSelectFontSize(CShort(XSize / 50), 0, Font20)
                    ' The units text is placed two cells past the whole number, leaving room for
                    ' the fraction.
                    WriteTextAlign(0, yAlign, XV + lInchPos * Len(Fract) * XSize / 320 + lInchPos * (gdigits + 2) * XSize / 120, YV, XV + lInchPos * Len(Fract) * XSize / 320 + (lInchPos * gdigits) * XSize / 120, YV, Space + sUnits)

					'Write Fraction numerator and denominator
					lCount = XV + lInchPos * Len(Str2) * XSize / 320 + lInchPos * (gdigits + 2 + Len(Space) + Len(sUnits)) * XSize / 120

					' The second value repeats the first value's steps at lCount but is never
					' rotated and uses wider XSize/100 cells. It overwrites gdigits, sNumDen and
					' sDen.
					If Fract <> "" Then
						NumberToFraction(CSng(Num2 / 25.4), sNumDen, sDen, iChanged)
						If sNumDen = "Decimal" Then
                            WriteTextAlign(0, yAlign, lCount, YV, lCount, YV, String.Format("{0:F1}", (Num2 / 25.4)))
                        Else
							If Int(Num2 / 25.4) >= 100 Then
								gdigits = 3
							ElseIf Int(Num2 / 25.4) >= 10 Then
								gdigits = 2
							ElseIf Int(Num2 / 25.4) = 0 Then
								gdigits = 0
							Else
								gdigits = 1
							End If

							'Write Whole Number
							If gdigits Then
								If sNumDen = "" Then
                                    WriteTextAlign(0, yAlign, lCount, YV, lCount, YV, CStr(CInt(Num2 / 25.4)))
                                Else
                                    WriteTextAlign(0, yAlign, lCount, YV, lCount, YV, CStr(Int(Num2 / 25.4)))
                                End If
							End If

							CreateAndSelectFontSize(CShort(XSize / 70), 0, Font100)

							If sNumDen <> "" Then
								If yAlign = 0 Then
                                    WriteTextAlign(0, yAlign, lCount + lInchPos * gdigits * XSize / 100, YV, lCount + lInchPos * gdigits * XSize / 100, YV, sNumDen)
                                    WriteTextAlign(0, yAlign, lCount + lInchPos * gdigits * XSize / 100, YV - XSize / 80, lCount + lInchPos * gdigits * XSize / 100, YV - XSize / 80, sDen)
                                Else
                                    WriteTextAlign(0, yAlign, lCount + lInchPos * gdigits * XSize / 100, YV + XSize / 80, lCount + lInchPos * gdigits * XSize / 100, YV + XSize / 80, sNumDen)
                                    WriteTextAlign(0, yAlign, lCount + lInchPos * gdigits * XSize / 100, YV, lCount + lInchPos * gdigits * XSize / 100, YV, sDen)
                                End If
                            End If

							If sDen = "2" Or sDen = "4" Or sDen = "8" Then
								lAdder = 1
							Else
								lAdder = 2
							End If

							If sNumDen <> "" Then
								If yAlign = 0 Then
                                    DrawLine(lCount + lInchPos * gdigits * XSize / 100, YV - XSize / 70, lCount + lInchPos * (gdigits + lAdder) * XSize / 100, YV - XSize / 70)
                                Else
                                    DrawLine(lCount + lInchPos * gdigits * XSize / 100, YV + XSize / 70, lCount + lInchPos * (gdigits + lAdder) * XSize / 100, YV + XSize / 70)
                                End If
                            End If
                            ' The XSize/50 font is selected again after the fraction digits, as
                            ' after the first value.
                            CreateAndSelectFontSize(CShort(XSize / 50), 0, Font20)
                        End If
                    End If
                    'for sNumDen <> "Decimal"
                End If
        Else
            ' The metric output rounds Number to whole units when Mechanical is set.
            If .DrawingFlags.Mechanical Then
                If Fract = "" Then
                    WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(CInt(Number)) + Space + sUnits)
                Else
                    WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + CStr(CInt(Number)) + Space + sUnits + CStr(CInt(Num2)))
                End If
            Else
                ' A true iChanged keeps whole units. Otherwise, values are rounded to the nearest
                ' ten: 1234 becomes 123 after CInt, and then 1230.
                If Not .DrawingFlags.Mechanical And iChanged = True Then
                    If Fract = "" Then
                        WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(CInt(Number)) + Space + sUnits)
                    Else
                        WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + CStr(CInt(Number)) + Space + sUnits + CStr(CInt(Num2)))
                    End If
                Else
                    If Fract = "" Then
                        WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, CStr(CInt(Number / 10) * 10.0) + Space + sUnits)
                    Else
                        WriteTextAlign(xAlign, yAlign, XV, YV, XV, YV, Str2 + CStr(CInt(Number / 10) * 10.0) + Space + sUnits + CStr(CInt(Num2 / 10) * 10.0))
                    End If
                End If
            End If
        End If
    End With
End Sub
End Module
