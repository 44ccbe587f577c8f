#Region "Imports"

Imports System.Windows.Controls
Imports System.Windows.Input
Imports LorreVio.DrawSubroutines
Imports LorreVio.mEnums

#End Region

''' <summary>
''' Class MouseChDimen
''' </summary>
Partial Public Class MouseChDimen

#Region "Declarations"

	Dim iDimension As Short
	Dim iEnvelope As Short
	Dim sNozzleIdentification As String
	Dim sIdentification As String
	Dim iNozzleNumber As Short
	Dim oMechEventHandler As Object
	Dim oMechLabelledValue As Object
	Dim MyTopPosition As Single
	Dim MyLeftPosition As Single

	Dim iNumberOfShellNozzles As Short
	Dim iNumberOfStatNozzles As Short
	Dim iNumberOfRearNozzles As Short
	Dim iNumberOfStatHeadNozzles As Short
	Dim iNumberOfRearHeadNozzles As Short

	Dim MechReturnValue As Object
	Dim MechReturnVar As Object
	Private ReadOnly NozzleFunctions(0 To 7) As String
	Dim LastInstance As STDrawings
	Dim sDecimalPoint, sThousandSep As String

	''' <summary>
	''' Collection of rear head nozzle components
	''' </summary>
	Dim cRearHeadNozzles As Object

	''' <summary>
	''' Collection of stat head nozzle components
	''' </summary>
	Dim cStatHeadNozzles As Object

	''' <summary>
	''' Collection of shell nozzle components
	''' </summary>
	Dim cShellNozzles As Object

	''' <summary>
	''' Collection of support components
	''' </summary>
	Dim cSupports As Object


	Dim m_SavedValue As Single
	Dim m_Support As SPSupport
	Dim m_Nozzle As SPNozzle
	Dim m_RelatedIdentification As String
	Dim m_RelatedNozzle As SPNozzle
	Dim m_Cylinder As SPCylinder
	Dim objSpDataset As SPDataset

#End Region


	''' <summary>
	''' Dictionary.Add throws on a duplicate label. The function never sets a return value, so
	''' it always returns 0.
	''' </summary>
	Private Function AddParam(ByRef colP As Dictionary(Of String, MechLabelledValue), ByRef var As Object, ByRef sLabel As String) As Short
		Dim oLabVal As New MechLabelledValue
		oLabVal.sLabel = sLabel
		oLabVal.vValue = var
		colP.Add(sLabel, oLabVal)
	End Function
	''' <summary>
	''' Handles the Click event of the Command1 control.
	''' </summary>
	''' <param name="sender">The source of the event.</param>
	''' <param name="e">The <see cref="System.Windows.RoutedEventArgs"/> instance containing the event data.</param>
	Private Sub Command1_Click1(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
			Handles Command1.Click
		Dim nUnitConv As Single
		Dim dimval As Single
		Dim kOnSh, kOnRh, kOf, kRhc As Short
		Dim kOn As Boolean?
		Dim newval As Single
		Dim newval2 As Single
		Dim nPoint(2) As Single
		Dim nTpass, nShapes, nConn, nGasket, nFlangeBolting, nFlangeMatch, nFirstPass As Short
		Dim sNamingConvention As String
		Dim sS As String
		Dim sShellType As String
		Dim sTubesheetType As String
		Dim nFrontHead As String
		Dim nRearHead As String
		Dim FrontTubesheet As Single
		Dim RearTubesheet As Single
		Dim nSpacer As Single
		Dim nGapTFtoTS As Single
		Dim nGasketThickness As Single
		Dim nLength As Single
		Dim nOverall As Single
		Dim nStatType As String
		Dim nNozzleNo As Short
		Dim nRearHeadType As String
		Dim nHorz As Boolean
		Dim SupportLocX(20) As Short
		Dim StatGasketLoc(6) As Short
		Dim RearGasketLoc(6) As Short
		Dim kChan, kTT, kTTd, kTS, kRTy, nGasket1, nGasket2 As Short
		Dim nGasketWidth, nCover As Single
		Dim sPart1, sPart2, sPart1a, sPart2a As String
		Dim nDiam, nNozzleLen, nWeldPad, nBacking, nSafe, nMinLoc, nMinLoc2 As Single
		Dim lNoz As SPNozzle
		Dim nThickness As Single
		Dim nRingIndex As Short
		Dim sPart, sIndex As String
		Dim bDimension As Boolean
		Dim nNamingConvention As Short
		Dim bChange As Boolean
		Dim nLengthValue As Single
		Dim nSingleSegLength As Single
		Dim nFuncInTubeLayoutWindow As Short
		Dim nOldWidth As Short

		bDimension = LastInstance.DimensiontoTubesheetFace
		With objSpDataset
			sS = .ExchangerType
			sShellType = Mid(sS, 1, 1)
			sTubesheetType = Mid(sS, 2, 1)
			nFrontHead = Mid(sS, 3, 1)

			kTT = .ExchangerDimensions(0) / 320
			kOf = 1000 * (.ExchangerDimensions(1) - .ExchangerDimensions(14))

			' With an empty box nothing changes and the dialog simply closes.
			If Text1.Text <> "" Then

				' This is marked before the length check below, so it stays set even if that
				' check rejects the value.
				LastInstance.DimensionAtIndexChanged(iEnvelope) = -1
				LastInstance.MarkDimensionChanges()

				nUnitConv = 1
				' ExchangerUnits 2 means the user works in inches. Example: 10 in * 25.4 = 254
				' mm.
				If .ExchangerUnits = eUnits.English Then nUnitConv = 25.4

				' DecimalPoint and ThousandSep must be set by the caller before OK is pressed.
				dimval = CIntlSafeSng(Text1.Text, DecimalPoint, ThousandSep)

				' ExchangerDimensions(0) is in metres and the input is converted to mm.
				' Example: overall 3.0 allows up to 3000 mm. This check applies to every
				' dimension kind.
				If dimval * nUnitConv > 1000 * .ExchangerDimensions(0) Then
					MsgBox("Entered value is too large" & vbLf & "Exchanger overall length = " & NumToString((1000 * .ExchangerDimensions(0) / nUnitConv), objSpDataset.ExchangerUnits, True), _
							MsgBoxStyle.OkOnly, "Contoso EDR")
					' Exit Sub skips Me.Close, so the dialog stays open and the value can be
					' corrected.
					Exit Sub
				End If

				If iDimension >= 11 And iDimension <= 16 And cbAllNozzles.IsEnabled Then
					' An indeterminate check box counts as unchecked.
					kOn = If(cbAllNozzles.IsChecked.HasValue, cbAllNozzles.IsChecked, False)
				Else
					kOn = False
				End If

				If iDimension >= 11 And iDimension <= 16 Then
					If kOn = True Then
						ChangeAllNozzles(nUnitConv, iDimension)
					Else  'change a single nozzle standout (incl tr to tr dist)
						If iDimension = 11 Or iDimension = 12 Then
							ChangeASingleNozzle(cStatHeadNozzles, nUnitConv)
						ElseIf iDimension = 13 Or iDimension = 14 Then
							ChangeASingleNozzle(cShellNozzles, nUnitConv)
						ElseIf iDimension = 15 Or iDimension = 16 Then
							ChangeASingleNozzle(cRearHeadNozzles, nUnitConv)
						End If
					End If

				ElseIf iDimension = 17 Then
					'Length of channel cylinder and nozzle to tubesheet face distances
					nLengthValue = CIntlSafeSng(Text1.Text, DecimalPoint, ThousandSep) * nUnitConv / 1000
					' The gap between the full and visible channel length stays fixed.
					' Example: Length 0.6 and VisibleLength 0.55 give a gap of 0.05; entering
					' 800 mm sets Length 0.8 and VisibleLength 0.75.
					nOverall = .Component("Inlet Channel:Cylinder:Inlet Channel").Length
					nLength = .Component("Inlet Channel:Cylinder:Inlet Channel").VisibleLength
					nGapTFtoTS = nOverall - nLength
					nMinLoc = 0
					' Item(0) is read without a count check, so the stationary head collection
					' must hold at least one nozzle here.
					If cStatHeadNozzles.Item(0).WeldedTo = eNozzleWeldedTo.eNWCylinder Then nMinLoc = cStatHeadNozzles.Item(0).MinLocation
					If cStatHeadNozzles.Count > 1 Then
						If cStatHeadNozzles.Item(1).WeldedTo = eNozzleWeldedTo.eNWCylinder And cStatHeadNozzles.Item(1).MinLocation > nMinLoc Then nMinLoc = cStatHeadNozzles.Item(1).MinLocation
					End If

					' Cylinder-welded channel nozzles are placed at the middle of the visible
					' length, in mm. Example: (0.8 - 0.05) * 1000 / 2 = 375.
					newval = 1000 * (nLengthValue - nGapTFtoTS) / 2
					bChange = False
					kOnSh = 1
					If nMinLoc > 0 Then
						If nMinLoc > newval Then
							kOnSh = MsgBox("This nozzle will be located too near the end." & vbLf & "Minimum distance calculated = " & NumToString(nMinLoc / nUnitConv, objSpDataset.ExchangerUnits, True) & vbLf & "Actual distance specified   = " & NumToString((newval) / nUnitConv, objSpDataset.ExchangerUnits, True) & vbLf & vbLf & "If you select OK then you must re-run the mechanical design.", _
										   MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "Contoso EDR")
							If kOnSh = vbOK Then
								'increase the min dist for the nozzle(s)
								bChange = True
								nMinLoc = newval
							End If
						End If
					End If
					' kOnSh starts at 1, the same value as vbOK, so the update runs when no
					' prompt was shown. Cancel, the default button, leaves the dataset
					' untouched.
					If kOnSh = vbOK Then
						'Update the exchanger dataset
						.Component("Inlet Channel:Cylinder:Inlet Channel").Length = nLengthValue
						.Component("Inlet Channel:Cylinder:Inlet Channel").VisibleLength = nLengthValue - nGapTFtoTS
						newval = 1000 * (nLengthValue - nGapTFtoTS) / 2


						' Nozzle positions are only moved when at least one cylinder-welded
						' channel nozzle gave a positive minimum location.
						If nMinLoc > 0 Then
							If cStatHeadNozzles.Item(0).WeldedTo = eNozzleWeldedTo.eNWCylinder Then
								newval2 = cStatHeadNozzles.Item(0).Location
								nOverall = cStatHeadNozzles.Item(0).TrueLocation
								' Each nozzle keeps its own offset between TrueLocation and
								' Location. nGapTFtoTS is overwritten here, and nLength keeps
								' the last TrueLocation computed; the location notifications
								' below send each nozzle's own TrueLocation.
								nGapTFtoTS = nOverall - newval2
								nLength = newval + nGapTFtoTS
								cStatHeadNozzles.Item(0).Location = newval
								cStatHeadNozzles.Item(0).TrueLocation = nLength
								' MinLocation is only ever lowered, and only after the user
								' confirmed the prompt.
								If bChange And cStatHeadNozzles.Item(0).MinLocation > nMinLoc Then
									cStatHeadNozzles.Item(0).MinLocation = nMinLoc
									NotifyMechx("Inlet Channel:Nozzle:0|634,2|1", _
												"Inlet Channel:Nozzle:0:Location:" & _
												cStatHeadNozzles.Item(0).WeldsTo & _
												":" & _
												cStatHeadNozzles.Item(0).NozzleDesignation, _
												cStatHeadNozzles.Item(0).MinLocation / 1000, _
												cStatHeadNozzles.Item(0).Location / 1000)
								End If
							End If
							If cStatHeadNozzles.Count > 1 Then
								If cStatHeadNozzles.Item(1).WeldedTo = eNozzleWeldedTo.eNWCylinder Then
									newval2 = cStatHeadNozzles.Item(1).Location
									nOverall = cStatHeadNozzles.Item(1).TrueLocation
									nGapTFtoTS = nOverall - newval2
									nLength = newval + nGapTFtoTS
									cStatHeadNozzles.Item(1).Location = newval
									cStatHeadNozzles.Item(1).TrueLocation = nLength
									If bChange And cStatHeadNozzles.Item(1).MinLocation > nMinLoc Then
										cStatHeadNozzles.Item(1).MinLocation = nMinLoc
										NotifyMechx("Channel:Nozzle:Outlet|634,2|1", _
													"Channel:Nozzle:Outlet:Location:" & _
													cStatHeadNozzles.Item(1).WeldsTo & _
													":" & _
													cStatHeadNozzles.Item(1).NozzleDesignation, _
													cStatHeadNozzles.Item(1).MinLocation / 1000, _
													cStatHeadNozzles.Item(1).Location / 1000)
									End If
								End If
							End If
						End If

						'Update the mechanical module
						NotifyMechx("Inlet Channel:Cylinder:Inlet Channel|622,7|1", "Inlet Channel:Cylinder:Inlet Channel:Length", nLengthValue, nLengthValue)


						If nMinLoc > 0 Then
							'Update the mechanical module
							If cStatHeadNozzles.Item(0).WeldedTo = eNozzleWeldedTo.eNWCylinder Then
								NotifyMechx("Inlet Channel:Nozzle:0|633,7|1", _
											"Inlet Channel:Nozzle:0:Location:" & _
											cStatHeadNozzles.Item(0).WeldsTo & _
											":" & _
											cStatHeadNozzles.Item(0).NozzleDesignation, _
											cStatHeadNozzles.Item(0).TrueLocation / 1000, _
											cStatHeadNozzles.Item(0).Location / 1000)
							End If

							If cStatHeadNozzles.Count > 1 Then
								If cStatHeadNozzles.Item(1).WeldedTo = eNozzleWeldedTo.eNWCylinder Then
									NotifyMechx("Channel:Nozzle:Outlet|633,7|1", _
												"Channel:Nozzle:Outlet:Location:" & _
												cStatHeadNozzles.Item(1).WeldsTo & _
												":" & _
												cStatHeadNozzles.Item(1).NozzleDesignation, _
												nLength / 1000, _
												cStatHeadNozzles.Item(1).Location / 1000)
								End If
							End If
						End If
					End If

				ElseIf iDimension = 18 Then
					'Saddle support standout
					newval = CIntlSafeSng(Text1.Text, DecimalPoint, ThousandSep) * nUnitConv / 1000
					' Standouts are stored in mm and sent in metres. Both the fixed and the
					' sliding saddle get the same standout, so cSupports must hold two items.
					cSupports.Item(0).Standout = newval * 1000
					cSupports.Item(1).Standout = newval * 1000
					NotifyMechx("Shell:Saddle Support:Shell Fixed|552,8|1", "Shell:Saddle Support:Shell Fixed:Standout", newval, newval)
					NotifyMechx("Shell:Saddle Support:Shell Sliding|552,8|1", "Shell:Saddle Support:Shell Sliding:Standout", newval, newval)
				ElseIf iDimension = 22 Then
					If Not m_Nozzle Is Nothing Then
						'Nozzle location
						newval = CIntlSafeSng(Text1.Text, DecimalPoint, ThousandSep) * nUnitConv / 1000
						' The offsets of TrueLocation and Location from the displayed value
						' are kept. Example: saved 500, Location 520, TrueLocation 560 give
						' offsets 20 and 60; entering 700 gives Location 720 and TrueLocation
						' 760.
						nLength = m_Nozzle.TrueLocation - m_SavedValue
						nGapTFtoTS = m_Nozzle.Location - m_SavedValue
						nMinLoc = m_Nozzle.MinLocation
						' VB compares Nothing equal to "", so an unset related identification
						' counts as empty. When it is not empty, m_RelatedNozzle must be set.
						If Not m_RelatedIdentification = "" Then
							' The larger minimum of the pair governs both nozzles, because
							' they move together.
							If m_RelatedNozzle.MinLocation > nMinLoc Then
								nMinLoc = m_RelatedNozzle.MinLocation
							End If
						End If
						bChange = False
						kOnSh = 1

						If (newval * 1000 + nGapTFtoTS) < nMinLoc Then
							kOnSh = MsgBox("This nozzle will be located too near the end." & vbLf & "Minimum distance calculated = " & NumToString(nMinLoc / nUnitConv, objSpDataset.ExchangerUnits, True) & vbLf & "Actual distance specified   = " & NumToString(((newval * 1000 + nGapTFtoTS) / nUnitConv), objSpDataset.ExchangerUnits, True) & vbLf & vbLf & "If you select OK then you must re-run the mechanical design.", _
										   MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "Contoso EDR")
							If kOnSh = vbOK Then
								'increase the min dist for the nozzle(s)
								bChange = True
								nMinLoc = newval * 1000 + nGapTFtoTS
							End If
						End If

						' The far-end check measures from the end of m_Cylinder, which must be
						' set for this dimension. kOnSh holds the answer to the last prompt
						' shown, so OK here replaces an earlier Cancel.
						If (newval * 1000 + nGapTFtoTS) > (m_Cylinder.Length - nMinLoc) Then
							kOnSh = MsgBox("This nozzle will be located too near the end." & vbLf & "Minimum distance calculated = " & NumToString(nMinLoc / nUnitConv, objSpDataset.ExchangerUnits, True) & vbLf & "Actual distance specified   = " & NumToString(((m_Cylinder.Length - (newval * 1000) - nGapTFtoTS) / nUnitConv), objSpDataset.ExchangerUnits, True) & vbLf & vbLf & "If you select OK then you must re-run the mechanical design.", _
										   MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2, "Contoso EDR")
							If kOnSh = vbOK Then
								'increase the min dist for the nozzle(s)
								bChange = True
								' This is the distance left to the far end, and it becomes the
								' new minimum.
								nMinLoc = m_Cylinder.Length - (newval * 1000) - nGapTFtoTS
							End If
						End If

						If kOnSh = vbOK Then
							'Update the exchanger dataset
							m_Nozzle.TrueLocation = (newval * 1000) + nLength
							m_Nozzle.Location = (newval * 1000) + nGapTFtoTS
							sPart = GetMechxComponentName(sIdentification, sIndex)

							If bChange And m_Nozzle.MinLocation > nMinLoc Then
								m_Nozzle.MinLocation = nMinLoc
							End If

							'Update the mechanical module
							If sIndex = "" Then
								NotifyMechx(sPart & "|633,7,1|1", _
											sPart & ":Location:" & m_Nozzle.WeldsTo & ":" & m_Nozzle.NozzleDesignation, _
											m_Nozzle.TrueLocation / 1000, _
											m_Nozzle.Location / 1000)
								' The minimum location is sent only when it now equals the
								' confirmed minimum within 0.0001, that is, when it was
								' lowered to it.
								If bChange And Math.Abs(m_Nozzle.MinLocation - nMinLoc) < 0.0001 Then
									NotifyMechx(sPart & "|634,2|1", _
												sPart & ":Location:" & m_Nozzle.WeldsTo & ":" & m_Nozzle.NozzleDesignation, _
												m_Nozzle.MinLocation / 1000, _
												m_Nozzle.Location / 1000)
								End If

							Else
								' A "-n" suffix on the component name becomes an index in both
								' the identifier and the notified name.
								NotifyMechx(sPart & "|633,7," & sIndex & "|1", _
											sPart & ":" & sIndex & ":Location:" & m_Nozzle.WeldsTo & ":" & m_Nozzle.NozzleDesignation, _
											m_Nozzle.TrueLocation / 1000, _
											m_Nozzle.Location / 1000)
								If bChange And Math.Abs(m_Nozzle.MinLocation - nMinLoc) < 0.0001 Then
									NotifyMechx(sPart & "|634,2," & sIndex & "|1", _
												sPart & ":" & sIndex & ":Location:" & m_Nozzle.WeldsTo & ":" & m_Nozzle.NozzleDesignation, _
												m_Nozzle.MinLocation / 1000, _
												m_Nozzle.Location / 1000)
								End If
							End If

							If Not m_RelatedIdentification = "" Then
								'To update the associated pass partition nozzle at the same time

								m_RelatedNozzle.TrueLocation = (newval * 1000) + nLength
								m_RelatedNozzle.Location = (newval * 1000) + nGapTFtoTS
								sPart = GetMechxComponentName(m_RelatedIdentification, sIndex)

								If bChange And m_RelatedNozzle.MinLocation > nMinLoc Then
									m_RelatedNozzle.MinLocation = nMinLoc
								End If

								'Update the mechanical module
								If sIndex = "" Then
									' The location values equal the related nozzle's own
									' values, since both nozzles were set from the same
									' expressions above.
									NotifyMechx(sPart & "|633,7,1|1", _
												sPart & ":Location:" & m_RelatedNozzle.WeldsTo & ":" & m_RelatedNozzle.NozzleDesignation, _
												m_RelatedNozzle.TrueLocation / 1000, _
												m_RelatedNozzle.Location / 1000)
									If bChange And Math.Abs(m_RelatedNozzle.MinLocation - nMinLoc) < 0.0001 Then
										NotifyMechx(sPart & "|634,2|1", _
													sPart & ":Location:" & m_RelatedNozzle.WeldsTo & ":" & m_RelatedNozzle.NozzleDesignation, _
													m_RelatedNozzle.MinLocation / 1000, _
													m_RelatedNozzle.Location / 1000)
									End If
								Else
									NotifyMechx(sPart & "|633,7," & sIndex & "|1", _
												sPart & ":" & sIndex & ":Location:" & m_RelatedNozzle.WeldsTo & ":" & m_RelatedNozzle.NozzleDesignation, _
												m_RelatedNozzle.TrueLocation / 1000, _
												m_RelatedNozzle.Location / 1000)
									If bChange And Math.Abs(m_RelatedNozzle.MinLocation - nMinLoc) < 0.0001 Then
										NotifyMechx(sPart & "|634,2," & sIndex & "|1", _
													sPart & ":" & sIndex & ":Location:" & m_RelatedNozzle.WeldsTo & ":" & m_RelatedNozzle.NozzleDesignation, _
													m_RelatedNozzle.MinLocation / 1000, _
													m_RelatedNozzle.Location / 1000)
									End If
								End If
							End If
						End If
					End If
				ElseIf iDimension = 23 Then
					'specific stat head nozzle standout
					iNozzleNumber = 1
					' With no component name match, iNozzleNumber 1 selects Item(0).
					ChangeASingleNozzle(cStatHeadNozzles, nUnitConv)
				ElseIf iDimension = 24 Then
					'specific rear head nozzle standout
					iNozzleNumber = 1
					ChangeASingleNozzle(cRearHeadNozzles, nUnitConv)
				ElseIf iDimension = 25 Then
					'Support location
					If Not m_Support Is Nothing Then
						newval = CIntlSafeSng(Text1.Text, DecimalPoint, ThousandSep) * nUnitConv / 1000
						nLength = m_Support.TrueLocation - m_SavedValue
						nGapTFtoTS = m_Support.Location - m_SavedValue
						m_Support.TrueLocation = (newval * 1000) + nLength
						m_Support.Location = (newval * 1000) + nGapTFtoTS
						sPart = GetMechxComponentName(sIdentification, sIndex)
						' On a vertical exchanger both supports get the same location and are
						' notified as supports 1 and 2. A horizontal exchanger moves only the
						' chosen saddle.
						If Not .Exchanger.Horizontal Then
							NotifyMechx("Shell:Saddle Support:Shell Sliding|552,9|1", _
										"Shell:Vertical Support:1:Location:" & m_Support.WeldedTo, _
										m_Support.TrueLocation / 1000, m_Support.Location / 1000)
							NotifyMechx("Shell:Saddle Support:Shell Sliding|552,9|1", _
										"Shell:Vertical Support:2:Location:" & m_Support.WeldedTo, _
										m_Support.TrueLocation / 1000, m_Support.Location / 1000)
							cSupports.Item(0).TrueLocation = (newval * 1000) + nLength
							cSupports.Item(1).TrueLocation = (newval * 1000) + nLength
							cSupports.Item(0).Location = (newval * 1000) + nGapTFtoTS
							cSupports.Item(1).Location = (newval * 1000) + nGapTFtoTS
						Else
							' InStr returns 0 when the text is not found, so any name without
							' "Fixed" is treated as the sliding saddle.
							If InStr(sPart, "Fixed") Then
								NotifyMechx("Shell:Saddle Support:Shell Fixed|552,9|1", _
											"Shell:Saddle Support:Shell Fixed:Location:" & m_Support.WeldedTo, _
											m_Support.TrueLocation / 1000, m_Support.Location / 1000)
							Else
								NotifyMechx("Shell:Saddle Support:Shell Sliding|552,9|1", _
											"Shell:Saddle Support:Shell Sliding:Location:" & m_Support.WeldedTo, _
											m_Support.TrueLocation / 1000, m_Support.Location / 1000)
							End If
						End If
					End If
				End If

				' The all-nozzles choice is remembered only when the check box was usable.
				If cbAllNozzles.Visibility = System.Windows.Visibility.Visible And cbAllNozzles.IsEnabled Then
					' A Nothing value of IsChecked is taken as False here.
					If cbAllNozzles.IsChecked Then
						LastInstance.ChangeAllNozzleStandouts = True
					Else
						LastInstance.ChangeAllNozzleStandouts = False
					End If
				End If
			End If
		End With
		Me.Close()
	End Sub


	''' <summary>
	''' Handles the Click event of the Command2 control.
	''' </summary>
	''' <param name="sender">The source of the event.</param>
	''' <param name="e">The <see cref="System.Windows.RoutedEventArgs"/> instance containing the event data.</param>
	Private Sub Command2_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
			Handles Command2.Click

		Me.Close()
	End Sub

	''' <summary>
	''' Handles the Loaded event of the MouseChDimen window.
	''' </summary>
	''' <param name="sender">The source of the event.</param>
	''' <param name="e">The <see cref="System.Windows.RoutedEventArgs"/> instance containing the event data.</param>
	Private Sub MouseChDimen_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) _
			Handles Me.Loaded

		Dim sUnits As String
		Dim UnitConversion As Single

		Dim nUnits As Short
		Dim iTubePass As Short
		Dim myval As Single

		Dim bDimension As Boolean

		bDimension = LastInstance.DimensiontoTubesheetFace

		With objSpDataset


			If .ExchangerUnits = eUnits.English Then
				sUnits = " in "
				UnitConversion = 25.4
			Else
				sUnits = " mm "
				UnitConversion = 1
			End If

			nUnits = .ExchangerUnits
			' This reads the same item that OK sets to -1, and the result is the flag passed
			' to NumToString.
			Dim IsMetric As Boolean = LastInstance.DimensionAtIndexChanged(iEnvelope) <> 0

			If iDimension = 11 Then
				'Stat head nozzle standout at the stated pass
				Label2.Text = "Nozzle standout is currently"
				Lab_Dimension.Text = NumToString(cStatHeadNozzles.Item(0).Standout / UnitConversion, nUnits, IsMetric) & sUnits
			ElseIf iDimension = 12 Then
				Label2.Text = "Nozzle standout is currently"
				iTubePass = .NumberOfTubePasses
				If iTubePass > 1 Then
					Lab_Dimension.Text = NumToString(cStatHeadNozzles.Item(1).Standout / UnitConversion, nUnits, IsMetric) & sUnits
				Else
					Lab_Dimension.Text = NumToString(cRearHeadNozzles.Item(0).Standout / UnitConversion, nUnits, IsMetric) & sUnits
				End If
			ElseIf iDimension = 13 Then
				Label2.Text = "Nozzle standout is currently"
				Lab_Dimension.Text = NumToString(cShellNozzles.Item(GetIndexOfNozzleFunction(cShellNozzles, "Inlet")).Standout / UnitConversion, nUnits, IsMetric) & sUnits
			ElseIf iDimension = 14 Then
				Label2.Text = "Nozzle standout is currently"
				' A K shell shows its vapour outlet when there is one. -1 means no nozzle has
				' that function.
				If LastInstance.DataSource.Exchanger.ShellType = "K" And (GetIndexOfNozzleFunction(cShellNozzles, "Vapour Out") <> -1) Then
					Lab_Dimension.Text = NumToString(cShellNozzles.Item(GetIndexOfNozzleFunction(cShellNozzles, "Vapour Out")).Standout / UnitConversion, nUnits, IsMetric) & sUnits
				Else
					Lab_Dimension.Text = NumToString(cShellNozzles.Item(GetIndexOfNozzleFunction(cShellNozzles, "Outlet")).Standout / UnitConversion, nUnits, IsMetric) & sUnits
				End If
			ElseIf iDimension = 15 Then
				Label2.Text = "Nozzle standout is currently"
				Lab_Dimension.Text = NumToString(cRearHeadNozzles.Item(0).Standout / UnitConversion, nUnits, IsMetric) & sUnits
			ElseIf iDimension = 16 Then
				Label2.Text = "Nozzle standout is currently"
				Lab_Dimension.Text = NumToString(cRearHeadNozzles.Item(0).Standout / UnitConversion, nUnits, IsMetric) & sUnits
			ElseIf iDimension = 17 Then
				'Length of channel cylinder and nozzle to tubesheet face distances
				Label2.Text = "Inlet channel cylinder length"
				' The channel length is stored in metres and shown in mm or inches.
				myval = 1000 * .Component("Inlet Channel:Cylinder:Inlet Channel").Length / UnitConversion
				Lab_Dimension.Text = NumToString(myval, nUnits, IsMetric) & sUnits
			ElseIf iDimension = 18 Then
				'Saddle support standout
				Label2.Text = "Saddle support standout"
				myval = cSupports.Item(0).Standout / UnitConversion
				Lab_Dimension.Text = NumToString(myval, nUnits, IsMetric) & sUnits
			ElseIf iDimension = 22 Then
				'Nozzle location
				Label2.Text = "Nozzle location"
				' For locations and specific standouts the caller supplies the current value
				' through SavedValue, in mm.
				myval = m_SavedValue / UnitConversion
				Lab_Dimension.Text = NumToString(myval, nUnits, IsMetric) & sUnits
			ElseIf iDimension = 25 Then
				'Support location
				If InStr(sIdentification, "Fixed") Then
					Label2.Text = "Fixed saddle support location"
				ElseIf InStr(sIdentification, "Sliding") Then
					Label2.Text = "Sliding saddle support location"
				Else
					Label2.Text = "Support location"
				End If
				myval = m_SavedValue / UnitConversion
				Lab_Dimension.Text = NumToString(myval, nUnits, IsMetric) & sUnits
			ElseIf iDimension = 23 Or iDimension = 24 Then
				'specific stat or rear head nozzle standout
				Label2.Text = "Nozzle standout"
				myval = m_SavedValue / UnitConversion
				Lab_Dimension.Text = NumToString(myval, nUnits, IsMetric) & sUnits
			End If
		End With

		' The XAML sets WindowStartupLocation to Manual, so these caller-set positions are
		' used as they are.
		Me.Left = MyLeftPosition
		Me.Top = MyTopPosition

		'fix the nozzle function names for mech space comparison
		NozzleFunctions(1) = "Inlet"
		NozzleFunctions(2) = "Outlet"
		NozzleFunctions(3) = "Inter"
		NozzleFunctions(4) = "Liquid Out"
		NozzleFunctions(5) = "Vapour Out"
		NozzleFunctions(6) = "Vent"
		NozzleFunctions(7) = "Drain"

	End Sub


	''' <summary>
	''' Handles the Closed event of the MouseChDimen control.
	''' </summary>
	''' <param name="sender">The source of the event.</param>
	''' <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
	Private Sub MouseChDimen_Closed(ByVal sender As Object, ByVal e As System.EventArgs) _
			Handles Me.Closed
		' References to shared dataset objects are dropped so the closed dialog holds none of
		' them.
		oMechEventHandler = Nothing
		oMechLabelledValue = Nothing
		MechReturnValue = Nothing
		MechReturnVar = Nothing
		cStatHeadNozzles = Nothing
		cShellNozzles = Nothing
		cRearHeadNozzles = Nothing
		cSupports = Nothing
		m_Support = Nothing
		m_Nozzle = Nothing
		m_RelatedNozzle = Nothing
		m_Cylinder = Nothing
		LastInstance = Nothing
		objSpDataset = Nothing
	End Sub
	Private Sub Text1_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Text1.PreviewKeyDown
		' Return submits only when the box has text. Every other non-decimal key is swallowed
		' with a beep, and so is Return on an empty box.
		If (Not UpgradeSupport.IsKeyDecimal(e.Key) Or e.Key = Key.Return) Then
			If (e.Key = Key.Return) And (Text1.Text <> "") Then
				Command1_Click1(sender, e)
			Else
				e.Handled = True
				Beep()
			End If
		End If
	End Sub

#Region "Properties"

	''' <summary>
	''' Gets or sets the dimension.
	''' </summary>
	''' <value>
	''' The dimension.
	''' </value>
	Property Dimension() As Short
		Get
			Dimension = iDimension
		End Get
		Set(ByVal Value As Short)
			iDimension = Value
		End Set
	End Property

	''' <summary>
	''' Sets the mech event handler.
	''' </summary>
	''' <value>
	''' The mech event handler.
	''' </value>
	WriteOnly Property MechEventHandler() As Object
		Set(ByVal Value As Object)
			oMechEventHandler = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the nozzle identification.
	''' </summary>
	''' <value>
	''' The nozzle identification.
	''' </value>
	Property NozzleIdentification() As String
		Get
			NozzleIdentification = sNozzleIdentification
		End Get
		Set(ByVal Value As String)
			sNozzleIdentification = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the nozzle number.
	''' </summary>
	''' <value>
	''' The nozzle number.
	''' </value>
	Property NozzleNumber() As Short
		Get
			NozzleNumber = iNozzleNumber
		End Get
		Set(ByVal Value As Short)
			iNozzleNumber = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the left position.
	''' </summary>
	''' <value>
	''' The left position.
	''' </value>
	Property LeftPosition() As Single
		Get
		End Get
		Set(ByVal Value As Single)
			MyLeftPosition = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the top position.
	''' </summary>
	''' <value>
	''' The top position.
	''' </value>
	Property TopPosition() As Single
		Get
		End Get
		Set(ByVal Value As Single)
			MyTopPosition = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the number of stat nozzles.
	''' </summary>
	''' <value>
	''' The number of stat nozzles.
	''' </value>
	Property NumberOfStatNozzles() As Short
		Get
			NumberOfStatNozzles = iNumberOfStatNozzles
		End Get
		Set(ByVal Value As Short)
			iNumberOfStatNozzles = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the number of shell nozzles.
	''' </summary>
	''' <value>
	''' The number of shell nozzles.
	''' </value>
	Property NumberOfShellNozzles() As Short
		Get
			NumberOfShellNozzles = iNumberOfShellNozzles
		End Get
		Set(ByVal Value As Short)
			iNumberOfShellNozzles = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the number of rear nozzles.
	''' </summary>
	''' <value>
	''' The number of rear nozzles.
	''' </value>
	Property NumberOfRearNozzles() As Short
		Get
			NumberOfRearNozzles = iNumberOfRearNozzles
		End Get
		Set(ByVal Value As Short)
			iNumberOfRearNozzles = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the identification.
	''' </summary>
	''' <value>
	''' The identification.
	''' </value>
	Property Identification() As String
		Get
			Identification = sIdentification
		End Get
		Set(ByVal Value As String)
			sIdentification = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the number of rear head nozzles.
	''' </summary>
	''' <value>
	''' The number of rear head nozzles.
	''' </value>
	Property NumberOfRearHeadNozzles() As Short
		Get
			NumberOfRearHeadNozzles = iNumberOfRearHeadNozzles
		End Get
		Set(ByVal Value As Short)
			iNumberOfRearHeadNozzles = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the number of stat head nozzles.
	''' </summary>
	''' <value>
	''' The number of stat head nozzles.
	''' </value>
	Property NumberOfStatHeadNozzles() As Short
		Get
			NumberOfStatHeadNozzles = iNumberOfStatHeadNozzles
		End Get
		Set(ByVal Value As Short)
			iNumberOfStatHeadNozzles = Value
		End Set
	End Property

	''' <summary>
	''' Sets the MechLabelledValue.
	''' </summary>
	''' <value>
	''' The mech labelled value.
	''' </value>
	WriteOnly Property MechLabelledValue() As Object
		Set(ByVal Value As Object)
			oMechLabelledValue = Value
		End Set
	End Property

	''' <summary>
	''' Sets the SpUserControl.
	''' </summary>
	WriteOnly Property SpUserControl() As STDrawings
		Set(ByVal Value As STDrawings)
			LastInstance = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the decimal point.
	''' </summary>
	Property DecimalPoint() As String
		Get
			DecimalPoint = sDecimalPoint
		End Get
		Set(ByVal Value As String)
			sDecimalPoint = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the thousand sep.
	''' </summary>
	Property ThousandSep() As String
		Get
			ThousandSep = sThousandSep
		End Get
		Set(ByVal Value As String)
			sThousandSep = Value
		End Set
	End Property

	''' <summary>
	''' Sets the stat head nozzles.
	''' </summary>
	WriteOnly Property StatHeadNozzles() As Object
		Set(ByVal Value As Object)
			cStatHeadNozzles = Value
		End Set
	End Property

	''' <summary>
	''' Sets the shell nozzles.
	''' </summary>
	WriteOnly Property ShellNozzles() As Object
		Set(ByVal Value As Object)
			cShellNozzles = Value
		End Set
	End Property

	''' <summary>
	''' Sets the rear head nozzles.
	''' </summary>
	WriteOnly Property RearHeadNozzles() As Object
		Set(ByVal Value As Object)
			cRearHeadNozzles = Value
		End Set
	End Property

	''' <summary>
	''' Sets the supports.
	''' </summary>
	WriteOnly Property Supports() As Object
		Set(ByVal Value As Object)
			cSupports = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the envelope index.
	''' </summary>
	Public Property EnvelopeIndex() As Short
		Get
			EnvelopeIndex = iEnvelope
		End Get
		Set(ByVal value As Short)
			iEnvelope = value
		End Set
	End Property

	''' <summary>
	''' Sets the data source.
	''' </summary>
	WriteOnly Property DataSource() As SPDataset
		Set(ByVal Value As SPDataset)
			objSpDataset = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the saved value.
	''' </summary>
	Public Property SavedValue() As Single
		Get
			SavedValue = m_SavedValue
		End Get
		Set(ByVal Value As Single)
			m_SavedValue = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the support.
	''' </summary>
	Friend Property Support() As SPSupport
		Get
			Support = m_Support
		End Get
		Set(ByVal Value As SPSupport)
			m_Support = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the nozzle.
	''' </summary>
	Friend Property Nozzle() As SPNozzle
		Get
			Nozzle = m_Nozzle
		End Get
		Set(ByVal Value As SPNozzle)
			m_Nozzle = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the related identification.
	''' </summary>
	Public Property RelatedIdentification() As String
		Get
			RelatedIdentification = m_RelatedIdentification
		End Get
		Set(ByVal Value As String)
			m_RelatedIdentification = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the related nozzle.
	''' </summary>
	Friend Property RelatedNozzle() As SPNozzle
		Get
			RelatedNozzle = m_RelatedNozzle
		End Get
		Set(ByVal Value As SPNozzle)
			m_RelatedNozzle = Value
		End Set
	End Property

	''' <summary>
	''' Gets or sets the cylinder.
	''' </summary>
	Friend Property Cylinder() As SPCylinder
		Get
			Cylinder = m_Cylinder
		End Get
		Set(ByVal Value As SPCylinder)
			m_Cylinder = Value
		End Set
	End Property

#End Region

	''' <summary>
	''' Notifies the mechanical module of a change, or applies the change to the drawing.
	''' </summary>
	Private Sub NotifyMechx(ByRef Ident As String, ByRef NewIdent As String, ByRef Value As Single, ByRef NewValue As Single)
		' There are two exclusive paths. In mechanical mode the shared labelled value is
		' overwritten with Ident and Value and passed to the handler; otherwise NewIdent and
		' NewValue go straight to the drawing.
		If DrawSubroutines.Details.DrawingFlags.Mechanical And Not oMechLabelledValue Is Nothing Then
			oMechLabelledValue.sLabel = Ident
			oMechLabelledValue.vValue = Value
			MechReturnVar = oMechLabelledValue
			Try
				' Handler failures are swallowed, so the dataset change above stands even if
				' the mechanical module never received it.
				oMechEventHandler.Notify(MechReturnVar)
			Catch ex As Exception
			End Try
		Else
			LastInstance.UserChangeDimensions(NewIdent, NewValue, False)
		End If
	End Sub

	''' <summary>
	''' Changes the standout of all nozzles on the cylinders of the selected diameter.
	''' </summary>
	Private Sub ChangeAllNozzles(ByRef Fact As Single, ByRef iDimension As Short)
		Dim newval As Single
		Dim nDiameter As Single

		' An unknown dimension leaves nDiameter at 0, which normally matches no cylinder.
		Select Case iDimension
			Case 11, 12
				nDiameter = objSpDataset.StationaryHeadCylinder.Diameter
			Case 13, 14
				nDiameter = objSpDataset.ShellCylinder.Diameter
			Case 15, 16
				nDiameter = objSpDataset.RearHeadCylinder.Diameter
		End Select

		' Fact is mm per user unit, so newval is in metres. Example: 4 in gives 101.6 mm,
		' which is 0.1016.
		newval = CIntlSafeSng(Text1.Text, DecimalPoint, ThousandSep) * Fact / 1000

		' Every collection whose cylinder has the same diameter, within 0.001, is changed too.
		' Example: stationary head and shell both 0.6 means both sets of nozzles get the new
		' standout.
		If Math.Abs(nDiameter - objSpDataset.StationaryHeadCylinder.Diameter) < 0.001 Then
			ChangeAllNozzlesOnHead(cStatHeadNozzles, newval)
		End If
		If Math.Abs(nDiameter - objSpDataset.ShellCylinder.Diameter) < 0.001 Then
			ChangeAllNozzlesOnHead(cShellNozzles, newval)
		End If
		If Math.Abs(nDiameter - objSpDataset.RearHeadCylinder.Diameter) < 0.001 Then
			ChangeAllNozzlesOnHead(cRearHeadNozzles, newval)
		End If
	End Sub

	''' <summary>
	''' Changes the standout of a single nozzle of the collection.
	''' </summary>
	Private Sub ChangeASingleNozzle(ByRef Col As Object, ByRef Fact As Single)
		Dim oNozzle As SPNozzle = Nothing
		Dim nOldPipeLength, newval, nOldStandout, nDifference As Single
		Dim lNozzle As SPNozzle

		' If several nozzles share the name, the last match wins.
		For Each lNozzle In Col
			If lNozzle.ComponentName = sIdentification Then oNozzle = lNozzle
		Next

		' The fallback treats iNozzleNumber as 1-based. Col must hold at least that many
		' nozzles.
		If oNozzle Is Nothing Then oNozzle = Col.Item(iNozzleNumber - 1)

		newval = CIntlSafeSng(Text1.Text, DecimalPoint, ThousandSep) * Fact / 1000
		nOldStandout = oNozzle.Standout / 1000
		oNozzle.Standout = newval * 1000
		' Notifications are named by sIdentification, even when the nozzle was picked by
		' number.
		NotifyMechx(sIdentification & "|634,11|1", sIdentification & ":Standout:" & oNozzle.NozzleDesignation, newval, newval)

		' The pipe length changes by the same amount as the standout. Example: standout 150 to
		' 200 mm and pipe 300 mm gives a pipe of 350 mm.
		nDifference = newval - nOldStandout
		nOldPipeLength = oNozzle.PipeLength / 1000
		oNozzle.PipeLength = (nOldPipeLength + nDifference) * 1000
		NotifyMechx(sIdentification & "|622,7|1", sIdentification & ":PipeLength:" & oNozzle.NozzleDesignation, nOldPipeLength + nDifference, nOldPipeLength + nDifference)
	End Sub

	''' <summary>
	''' Changes the standout of all cylinder nozzles of the collection, function by function.
	''' </summary>
	Private Sub ChangeAllNozzlesOnHead(ByRef colNozzles As List(Of SPNozzle), ByRef NewStandout As Single)
		Dim iFunction As Short
		Dim bNotified As Boolean
		Dim nOldPipeLength, nOldStandout, nDifference As Single
		Dim lNozzle As SPNozzle
		Dim sName As String
		Dim oComponent As _ISPComponent

		' Index 0 of NozzleFunctions is never used. The names are filled in the Loaded
		' handler, so this must only run after the window has loaded.
		For iFunction = 1 To 7
			bNotified = False
			For Each lNozzle In colNozzles
				' Only nozzles welded to the cylinder count; flange-only nozzles and openings
				' keep their standout.
				If lNozzle.NozzleFunction = NozzleFunctions(iFunction) And lNozzle.WeldedTo = eNozzleWeldedTo.eNWCylinder And lNozzle.NozzleType <> eNozzleType.nFlangeOnly And lNozzle.NozzleType <> eNozzleType.nOpening Then
					oComponent = lNozzle
					sName = oComponent.ComponentName
					nOldStandout = lNozzle.Standout / 1000
					lNozzle.Standout = NewStandout * 1000
					' Every matching nozzle is changed, but only the first one of each
					' function is notified.
					If Not bNotified Then
						NotifyMechx(sName & "|634,11|1", sName & ":Standout:" & lNozzle.NozzleDesignation, NewStandout, NewStandout)
					End If

					nDifference = NewStandout - nOldStandout
					nOldPipeLength = lNozzle.PipeLength / 1000
					lNozzle.PipeLength = (nOldPipeLength + nDifference) * 1000
					If Not bNotified Then
						NotifyMechx(sName & "|622,7|1", sName & ":PipeLength:" & lNozzle.NozzleDesignation, nOldPipeLength + nDifference, nOldPipeLength + nDifference)
					End If
					bNotified = True
				End If
			Next
		Next
	End Sub

	''' <summary>
	''' Splits a component name into the mechanical component name and its index.
	''' </summary>
	Private Function GetMechxComponentName(ByRef sName As String, ByRef sIndex As String) As String
		' Only the first "-" splits the name. Example: "Shell:Nozzle:Inlet-2" gives
		' "Shell:Nozzle:Inlet" and index "2"; without a dash the index is "".
		Dim iPosition As Short = InStr(sName, "-")

		If iPosition = 0 Then
			GetMechxComponentName = sName
			sIndex = ""
		Else
			GetMechxComponentName = Mid(sName, 1, iPosition - 1)
			sIndex = Trim(Mid(sName, iPosition + 1))
		End If
	End Function

End Class
