' Builds the exchanger setting-plan drawing from the SPDataset in m_DataSource and lets the
' pointer pick drawn parts. Create_SettingPlan checks the input, repairs and derives mechanical
' geometry when giMechx is set, and calls DrawSubroutines.DrawPicture. DrawPicture receives
' colEnv, the envelope collection that SpPicture_MouseMove later hit-tests to choose the cursor.
' State is shared through class fields and globals such as Flags, Pulling, ghmf and ReDraw.
' GetWeights copies the weight results into a caller's parameter collection.
Option Strict Off
Option Explicit On

Imports BelneLia.EDR.Infrastructure.Interfaces
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Interop
Imports System.Windows.Media

Imports AspenTech.DataAbstract

Imports BelneLia.EDR.Drawing

Imports ATVDrawUtils.Utility
Imports ATVDrawUtils.EDRDrawMode
Imports ATVDrawUtils.EDRDrawColor
Imports ATVDrawUtils.EDRDrawSymbol
Imports ATVDrawUtils.EDRDrawRegion
Imports ATVDrawUtils.EDRDrawLinestyle
Imports ATVDrawUtils.EDRDrawHatchPattern
Imports ATVDrawUtils.Engineering
Imports ATVDrawUtils.SharedData
Imports ATVDrawUtils.Header
Imports ATVDrawUtils.Draw3D
Imports DrawSubroutines

Partial Public Class STDrawings
	Inherits System.Windows.Controls.UserControl
	Implements IShellZoomable
	Implements INotifyPropertyChanged



	''' <summary>
	''' Returns a status code: 0 with no data source or when drawing throws, -15 for thermal errors
	''' without mechanical data, and -2, -4 or -5 for missing shell diameter, tube limit or flanges.
	''' A completed draw starts at 0 and ends with one subtracted, so it returns -1, or -10 - 1 =
	''' -11 when new error messages were handed to the error display.
	''' </summary>
	Friend Function Create_SettingPlan() As Integer

		Dim s As Short
		Dim LogFile As Short

		Dim Exch As SPDataset = m_DataSource
		If Exch Is Nothing Then
			Return 0
		End If
		Dim VInlet As _ISPComponent
		Dim CompFlange As _ISPComponent
		Dim Nozzle As _ISPComponent
		VInlet = Exch.VTypeInlet.SmallCylinder
		CompFlange = Exch.VTypeInlet.NozzleFlange

		Dim i As Short
		Dim j As Integer
		Dim DrawResult As Integer
		Dim SpNoz As SPNozzle

		j = 0

		Create_SettingPlan = 0

		If giFatalErrorsInThermal = True And giMechx = False Then
			'Error messages have already been displayed when parsing the input
			'No banner - Thermal is fine.
			If ExchErrors.NumberOfMessages <> 0 Then
				' ErrorsShown makes sure the same message set is passed to aErrorMessages only
				' once.
				If Not ExchErrors.ErrorsShown Then
					aErrorMessages.SpExchErrors = ExchErrors
					ExchErrors.ErrorsShown = True
				End If
			End If
			Create_SettingPlan = -15
			Return Create_SettingPlan
		End If

		If Exch.ShellCylinder.Diameter < 0.00001 Then
			Create_SettingPlan = -2
			Return Create_SettingPlan
		End If
		If Exch.ExchTubes.OuterTubeLimit < 0.00001 And giMechx = True Then
			Create_SettingPlan = -4
			Return Create_SettingPlan
		End If

		If Exch.colFlanges.Count = 0 And giMechx = True Then
			Create_SettingPlan = -5
			Return Create_SettingPlan
		End If

		If gsTempDir <> "" Then

			' Any open error or dimension-change window is closed before the new drawing is made.
			aErrorMessages.Close()
			aChangeDimen.Close()

			If giMechx = True And giDiagnostics = True Then
				Try
					' A log file is opened only for mechanical runs with diagnostics on. LogFile =
					' -1 means no log, and the close at the end of the Try checks for it.
					LogFile = FreeFile()
					FileOpen(LogFile, gsTempDir & "\TempSP.txt", OpenMode.Output, OpenAccess.Default, OpenShare.Shared)
					PrintLine(LogFile, "Component", TAB(51), "Weight", TAB(71), "Volume")
					PrintLine(LogFile, " ")
				Catch
					LogFile = -1
				End Try
			Else
				LogFile = -1
			End If

			SetupFlags(LogFile)

			'Hack!  CUSTDATA sometimes has Shell Cylinder #1 which is actually the tubes!
			If giMechx = True And Exch.ExchTubes.OuterTubeLimit < 0.0001 Then
				If Exch.Exchanger.ShellType = "K" Then
					' Shell inlet diameter changed from shell cylinder diameter
					' as the latter gives tube layout diameter not shell diameter.
					If Exch.ShellInletCylinder.Diameter > 0.0001 Then
						Exch.ExchTubes.OuterTubeLimit = Exch.ShellInletCylinder.Diameter
					Else
						Exch.ExchTubes.OuterTubeLimit = Exch.StationaryHeadCylinder.Diameter
					End If
				Else
					Exch.ExchTubes.OuterTubeLimit = Exch.ShellCylinder.Diameter
				End If

			End If

			' With a floating head flange present, the floating dish takes the flange's inside
			' diameter.
			If giMechx And GetFlange(Exch.colFlanges, "FLOATING_HEAD_FLANGE") Then
				Exch.FloatingDish.Diameter = Exch.colFlanges("FLOATING_HEAD_FLANGE").InsideDiameter
			End If

			' For S or T rear heads on shells other than K, the shell cover cylinder is used as
			' the rear head cylinder.
			If giMechx = True And (UCase(Exch.Exchanger.ShellType) <> "K") And _
							(UCase(Exch.Exchanger.RearType) = "S" Or UCase(Exch.Exchanger.RearType) = "T") Then
				Exch.RearHeadCylinder = Exch.ShellCoverCylinder
			End If

			If giMechx = True Then
				'May have deleted all the shell cover nozzles, which is perfectly reasonable
				i = 0
				' The index advances only when nothing is removed, because RemoveAt shifts the
				' next nozzle into slot i. For example, with [Unused, A], index 0 is removed and
				' then checked again, now holding A.
				While i < Exch.colStatHeadNozzles.Count
					If Exch.colStatHeadNozzles(i).NozzleFunction = "Unused" Or Exch.colStatHeadNozzles(i).NozzleFunction Is Nothing Then
						Exch.colStatHeadNozzles.RemoveAt(i)
					Else
						i += 1
					End If
				End While

				i = 0
				While i < Exch.colShellNozzles.Count
					If Exch.colShellNozzles(i).NozzleFunction = "Unused" Or Exch.colShellNozzles(i).NozzleFunction Is Nothing Then
						Exch.colShellNozzles.RemoveAt(i)
					Else
						i += 1
					End If
				End While

				i = 0
				While i < Exch.colRearHeadNozzles.Count
					If Exch.colRearHeadNozzles(i).NozzleFunction = "Unused" Or Exch.colRearHeadNozzles(i).NozzleFunction Is Nothing Then
						Exch.colRearHeadNozzles.RemoveAt(i)
					Else
						i += 1
					End If
				End While
			End If

			' For a V front head, the first stationary-head nozzle is set to weld to nothing. If
			' its flange has no density, it takes the V inlet small cylinder's density, and the V
			' inlet flange then takes the nozzle flange's density.
			If UCase(Exch.Exchanger.FrontType) = "V" And giMechx = True Then
				If Exch.colStatHeadNozzles.Count > 0 Then
					Exch.colStatHeadNozzles.Item(0).WeldedTo = mEnums.eNozzleWeldedTo.eNWNone
					Nozzle = Exch.colStatHeadNozzles.Item(0).NozzleFlange
					If Nozzle.Density < 0.0001 Then
						Nozzle.Density = VInlet.Density
					End If
					CompFlange.Density = Nozzle.Density
				End If
			End If
			' VInlet and CompFlange are pointed at the outlet parts here, so the rear-head block
			' below works on the V outlet.
			VInlet = Exch.VTypeOutlet.SmallCylinder
			CompFlange = Exch.VTypeOutlet.NozzleFlange
			If UCase(Exch.Exchanger.RearType) = "V" And giMechx = True Then
				If Exch.colRearHeadNozzles.Count > 0 Then
					Exch.colRearHeadNozzles.Item(0).WeldedTo = mEnums.eNozzleWeldedTo.eNWNone
					Nozzle = Exch.colRearHeadNozzles.Item(0).NozzleFlange
					If Nozzle.Density < 0.0001 Then
						Nozzle.Density = VInlet.Density
					End If
					CompFlange.Density = Nozzle.Density
				End If
			End If

			Exch.Exchanger.Horizontal = Exch.ExchProcess.ExchangerOrientation

			If giMechx = True Then
				Exch.ExchBaffles.UseSpaces = False
				ExchErrors.NumberOfMessages = 0

				If Exch.Exchanger.FrontType = "V" Then
					' Tubesheet cylinder diameters are outside diameters, inside diameter plus
					' twice the wall: 1000 + 2 × 10 = 1020.
					Exch.InletTubeSheet.ChannelCylinderDiameter = Exch.VTypeInlet.LargeCylinder.Diameter + 2 * Exch.VTypeInlet.LargeCylinder.Thickness
				Else
					Exch.InletTubeSheet.ChannelCylinderDiameter = Exch.StationaryHeadCylinder.Diameter + 2 * Exch.StationaryHeadCylinder.Thickness
				End If
				Exch.InletTubeSheet.ShellCylinderDiameter = Exch.ShellCylinder.Diameter + 2 * Exch.ShellCylinder.Thickness

				If Exch.Exchanger.RearType = "V" Then
					Exch.OutletTubesheet.ChannelCylinderDiameter = Exch.VTypeOutlet.LargeCylinder.Diameter + 2 * Exch.VTypeOutlet.LargeCylinder.Thickness
				Else
					Exch.OutletTubesheet.ChannelCylinderDiameter = Exch.RearHeadCylinder.Diameter + 2 * Exch.RearHeadCylinder.Thickness
				End If
				Exch.OutletTubesheet.ShellCylinderDiameter = Exch.ShellCylinder.Diameter + 2 * Exch.ShellCylinder.Thickness
			End If


			Details.Units = Exch.ExchangerUnits
			' Dont default any more in case none input
			Exch.ExchTubes.TubePasses = Exch.NumberOfTubePasses

			Details.DrawingFlags = Flags

			' Geometry is recalculated only on a first draw. A redraw reuses the lengths, nozzle
			' locations and pulling length already stored.
			If ReDraw = False Then

				If giMechx = True Then
					MechanicalGeometry.CalculateCylinderLengths(Exch.Exchanger, Exch.ExchTubes, Exch.StationaryHeadCylinder, Exch.colStatHeadNozzles, Exch.ShellCylinder, Exch.colShellNozzles, Exch.RearHeadCylinder, Exch.colRearHeadNozzles, Exch.VTypeInlet, Exch.VTypeOutlet, Exch.colFlanges, Exch.InletTubeSheet, Exch.OutletTubesheet, Exch.TubeDistanceBetweenWelds * 1000, Exch.ShellInletCylinder, Exch.ShellOutletCylinder, Exch.ShellInletCone, Exch.ShellOutletCone, Exch.InletChannelDishedHead, Exch.OutletChannelDishedHead, Exch.FloatingDish, Exch.ExchangerUnits, Exch.FloatingDishToShellClearance * 1000, Exch.colSupports)
				End If

				If giMechx = True Then
					MechanicalGeometry.CalculateShellNozzleLocations(m_DataSource)
				End If

				If giMechx = True Then
					' The pulling length uses the floating head flange when one exists, otherwise
					' Nothing.
					If GetFlange(Exch.colFlanges, "FLOATING_HEAD_FLANGE") Then
						Pulling = MechanicalGeometry.CalculatePullingLength(Exch.Exchanger, Exch.ExchTubes, Exch.FloatingDish, Exch.colFlanges("FLOATING_HEAD_FLANGE"))
					Else
						Pulling = MechanicalGeometry.CalculatePullingLength(Exch.Exchanger, Exch.ExchTubes, Exch.FloatingDish, Nothing)
					End If
				End If

				If giMechx = True Then
					' Check nozzle extensions
					MechanicalGeometry.CheckNozzleStandouts(Exch.Exchanger, Exch.StationaryHeadCylinder, Exch.colStatHeadNozzles, Exch.ShellCylinder, Exch.colShellNozzles, Exch.ShellInletCylinder, Exch.RearHeadCylinder, Exch.colRearHeadNozzles, Exch.InletChannelDishedHead, Exch.OutletChannelDishedHead, Exch.ShellInletCone, Exch.ShellOutletCone)
				End If
			End If

			' Envelopes and fill details are emptied so that the hit-test data read by
			' SpPicture_MouseMove comes only from this draw.
			colEnv.Clear()
			colFillDetails.Clear()
			TidyFonts(colFonts)
			Details.DXF = giDXF

			Try

				' With no metafile name, metafile mode deletes the previous handle. Any other
				' drawing type throws, which the Catch below turns into a return of 0.
				If gsMetaFileName = vbNullString Then
					If m_DrawingType = eDrawingType.dtMetaFile Then
						If ghmf <> 0 Then
							Drawing.DeleteFile(ghmf)
						End If
					Else
						Throw New Exception(My.Resources.str1068)
					End If
				End If

				' In end-views-only mode the whole picture is drawn first. DrawEndViewsOnly is
				' then set and the collections are cleared before the second DrawPicture call.
				If giMechx = True And giEndViewsOnly = True Then
					j = DrawSubroutines.DrawPicture(Drawing, gsMetaFileName, gsWeightsFilename, giDXF, ExchRun, NozzleHeight, "", ExchErrors, Pulling, TubeNozRate, ShellNozRate, colEnv, gsLeft, gsTop, gsXSize, gsYSize, Flags, Pens, s, colFonts, m_DXFLayer, colFillDetails, m_DrawingType, m_DataSource)
					Flags.DrawEndViewsOnly = giEndViewsOnly
					colEnv.Clear()
					colFillDetails.Clear()
				End If

				'Always draw the whole picture and then maybe draw only the end views
				Drawing.Draw.FillColor = Colors.White
				DrawResult = DrawSubroutines.DrawPicture(Drawing, gsMetaFileName, gsWeightsFilename, giDXF, ExchRun, NozzleHeight, "", ExchErrors, Pulling, TubeNozRate, ShellNozRate, colEnv, gsLeft, gsTop, gsXSize, gsYSize, Flags, Pens, s, colFonts, m_DXFLayer, colFillDetails, m_DrawingType, m_DataSource)

				' Unsupported lengths are calculated only after DrawPicture, and only on a first
				' draw.
				MarkDimensionChanges()

				If giMechx = True And ReDraw = False Then
					MechanicalGeometry.CalculateUnsupportedLengths(Exch.Exchanger, Exch.StationaryHeadCylinder, Exch.InletChannelDishedHead, Exch.colFlanges, Exch.VTypeInlet, Exch.colStatHeadNozzles, Exch.RearHeadCylinder, Exch.OutletChannelDishedHead, Exch.VTypeOutlet, Exch.colRearHeadNozzles, Exch.InletTubeSheet, Exch.OutletTubesheet, Exch.ShellCylinder, Exch.ShellInletCylinder, Exch.ShellOutletCylinder)
				End If

				If ExchErrors.NumberOfMessages <> 0 Then
					If Not ExchErrors.ErrorsShown Then
						aErrorMessages.SpExchErrors = ExchErrors
						ExchErrors.ErrorsShown = True
						Create_SettingPlan = -10
					End If
				End If

				If LogFile >= 0 Then
					FileClose(LogFile)
					LogFile = -1
				End If
				' Turns the 0 or -10 set above into the final -1 or -11.
				Create_SettingPlan = Create_SettingPlan - 1


			Catch
				' On any drawing failure the cursor is reset, TidyAfterDrawError receives the log
				' handle and fonts, the diagram is cleared, and 0 is returned.
				Application.Current.MainWindow.Cursor = Cursors.Arrow
				TidyAfterDrawError(LogFile, colFonts)
				If Not IsNothing(Diagram) Then
					Diagram.Cls()
				End If
				Create_SettingPlan = 0
				Exit Function
			Finally
				' ghmf keeps the picture just drawn (0 when the draw failed).
				If m_DrawingType = eDrawingType.dtMetaFile Then
					ghmf = DrawResult
				End If

				VInlet = Nothing
				CompFlange = Nothing
				Nozzle = Nothing
				SpNoz = Nothing
			End Try
		Else
			' An empty gsTempDir throws outside the Try, so this exception reaches the caller
			' rather than producing a status code.
			Throw New Exception(My.Resources.str2002)
		End If
		Exch = Nothing
		' Runs after a drawing attempt whenever gsTempDir is set, including when the draw failed.
		UpdateColEnvChanged()

	End Function

	''' <summary>
	''' Adds three weight results from the exchanger to the passed collection under fixed parameter
	''' names: the completion flag, the error report and the bundle weight.
	''' </summary>
	Public Function GetWeights(ByRef colP As Object) As Short
		Dim colParams As Object = colP
		AddParam(colParams, m_DataSource.Exchanger.Weights.WeightsOK, "Weight_Calculations_Completed")
		AddParam(colParams, m_DataSource.Exchanger.Weights.WeightsMessage, "Error_Report")
		AddParam(colParams, m_DataSource.Exchanger.Weights.BundleWeight, "Bundle_Weight")
	End Function

	Private Sub SpPicture_MouseMove(sender As Object, e As MouseEventArgs) Handles ZDiagram.MouseMove
		Dim Barnum As Short
		Dim ShellSide As Short
		Dim BarPos As Short
		Dim Key As String
		Dim i As Short
		Dim Mouse As Short
		Dim SpEnv As SPEnvelope

		Dim currentPosition = Diagram.CurrentMousePosition
		Dim MouseX As Single = currentPosition.X
		Dim MouseY As Single = currentPosition.Y

		If m_DataSource Is Nothing Then Exit Sub

		' ShellSide is -1 only for D and M shells outside the tube-layout displays. Because Not -1
		' is 0 and Not 0 is -1, the envelope branches below run only when ShellSide is 0.
		If (m_DisplayType = eSPDisplayType.spdtTubeLayout) Or (m_DisplayType = eSPDisplayType.spdtTubeLayoutOutput) Then
			ShellSide = 0
		Else
			Select Case m_DataSource.Exchanger.ShellType
				Case "D", "M"
					ShellSide = -1
				Case Else
					ShellSide = 0
			End Select
		End If

		' In Excel mode, a left-button move past the diagram scale bounds draws the current box
		' again and starts an OLE drag.
		If bExcel And e.LeftButton = System.Windows.Input.MouseButtonState.Pressed And (MouseX < Diagram.ScaleLeft Or MouseY < Diagram.ScaleTop + Diagram.ClientRectangle.Height Or MouseX > Diagram.ScaleLeft + Diagram.ClientRectangle.Width Or MouseY > Diagram.ScaleTop) Then
			Diagram.Line(XS, YS, XL, YL, LineMode.Hollow)
			Diagram.OLEDrag()
		ElseIf iBox = 1 And e.LeftButton = System.Windows.Input.MouseButtonState.Pressed Then
			' The box from the previous move is drawn again before the new one, and XL, YL keep
			' the new corner for the next move.
			Diagram.DrawMode = 6
			Diagram.Line(XS, YS, XL, YL, LineMode.Hollow)
			Diagram.Line(XS, YS, MouseX, MouseY, LineMode.Hollow)
			XL = MouseX
			YL = MouseY

		ElseIf giMechx = False And Not ShellSide And colEnv.Count > 0 And m_DisplayType <> eSPDisplayType.spdtTubeLayoutOutput Then
			BarPos = giInletLeft
			Mouse = 0
			' Each envelope that contains the pointer overwrites Mouse, so the last matching
			' envelope in colEnv order is chosen. The test needs Bottom < Y < Top.
			For Each SpEnv In colEnv.Values
				With SpEnv
					If MouseX < .Right And MouseX > .Left And MouseY > .Bottom And MouseY < .Top Then
						Mouse = i
						i = i + 1
					Else
						i = i + 1
					End If
				End With
			Next
			' Sketch displays always show the arrow. The other listed displays show the cross only
			' when GetMouseIndex returns nonzero for the envelope's key.
			If Mouse <> 0 And m_Editable = True Then

				Select Case m_DisplayType
					Case eSPDisplayType.spdtSettingPlanSketch, eSPDisplayType.spdtSettingPlanSketchAssemblies
						Diagram.Cursor = Cursors.Arrow
					Case eSPDisplayType.spdtSettingPlanFull, eSPDisplayType.spdtTubeLayout, eSPDisplayType.spdtTubeLayoutOutput, eSPDisplayType.spdtInletAssembly, eSPDisplayType.spdtShellAssembly, eSPDisplayType.spdtOutletAssembly, eSPDisplayType.spdtBaffleLayout, eSPDisplayType.spdtThermosyphon
						With colEnv.ElementAt(Mouse).Value
							Key = .Key
							Barnum = GetMouseIndex(Key)
							.Key = Key
							If Barnum Then
								Diagram.Cursor = Cursors.Cross
							Else
								Diagram.Cursor = Cursors.Arrow

							End If
						End With
				End Select
			Else
				Diagram.Cursor = Cursors.Arrow
			End If
		ElseIf giMechx = True And Not ShellSide And colEnv.Count > 0 Then
			BarPos = giInletLeft
			Mouse = 0
			' Uses the same hit test as the non-mechanical branch, with the last containing
			' envelope chosen.
			For Each SpEnv In colEnv.Values
				With SpEnv
					If MouseX < .Right And MouseX > .Left And MouseY > .Bottom And MouseY < .Top Then
						Mouse = i
						i = i + 1
					Else
						i = i + 1
					End If
				End With
			Next
			' Gives the same cursor result as the branch above when an envelope is hit and the
			' diagram is editable. Otherwise the arrow is shown.
			If Mouse <> 0 And m_Editable = True Then

				Select Case m_DisplayType
					Case eSPDisplayType.spdtSettingPlanSketch, eSPDisplayType.spdtSettingPlanSketchAssemblies
						Diagram.Cursor = Cursors.Arrow
					Case eSPDisplayType.spdtSettingPlanFull, eSPDisplayType.spdtTubeLayout, eSPDisplayType.spdtTubeLayoutOutput, eSPDisplayType.spdtInletAssembly, eSPDisplayType.spdtShellAssembly, eSPDisplayType.spdtOutletAssembly, eSPDisplayType.spdtBaffleLayout, eSPDisplayType.spdtThermosyphon
						With colEnv.ElementAt(Mouse).Value
							Key = .Key
							Barnum = GetMouseIndex(Key)
							.Key = Key

							If Barnum Then
								Diagram.Cursor = Cursors.Cross
							Else
								Diagram.Cursor = Cursors.Arrow

							End If
						End With
				End Select
			Else
				Diagram.Cursor = Cursors.Arrow

			End If
		End If

	End Sub


End Class
