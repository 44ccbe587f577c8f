' Adds, deletes and locates the tie rods of a tube layout. Every add or delete first changes the
' in-memory list colTierods, then UpdateTieRodData rewrites the exchanger's TieRod subgroup from
' that list, so the list order is the stored order. The two end-of-line adders work out a point
' one tube pitch beyond an end of a tube line. They check that point against the outer tube limit
' before calling AddTieRod. The viewer and FindTierodIndex map a tie rod back to its 1-based list
' position by comparing coordinates.
Option Strict Off
Option Explicit On

Imports AspenTech.EDR.Resources
Imports ATVDB2Exchanger

Module TieRodEditing
	
	Private Const fpi As Double = 3.14159265358979
	
	''' <summary>
	''' Appends a tie rod at (XT, YT). It takes the diameter of the last tie rod in the list, or the
	''' tube diameter when the list is empty or that diameter is below 0.0001.
	''' </summary>
	Function AddTieRod(ByRef SpUserControl As STDrawings, ByRef XT As Single, ByRef YT As Single) As Integer
		
		Dim TieRodItem As SPTieRod
		Dim Diameter As Single
		
		' After the loop Diameter holds the last item's value; an empty list leaves it at 0, which
		' triggers the fallback below.
		For	Each TieRodItem In SpUserControl.DataSource.colTierods
			Diameter = TieRodItem.Diameter 'the last one's
		Next TieRodItem
		
		TieRodItem = New SPTieRod
		If Diameter < 0.0001 Then Diameter = SpUserControl.DataSource.ExchTubes.TubeDiameter
		TieRodItem.Diameter = Diameter
		TieRodItem.XPosition = XT
		TieRodItem.YPosition = YT
		SpUserControl.DataSource.colTierods.Add(TieRodItem)
		
		UpdateTieRodData(SpUserControl)
		' The tube count is recomputed from the database, so UpdateTieRodData must have written
		' the new tie rod first.
		SpUserControl.TubeCountChanged = CountTotalTubes(SpUserControl.DBSys2Exchanger)
		SpUserControl.TubeLayoutDataChanged = True
		
	End Function
	
	''' <summary>
	''' Places a tie rod one pitch before the smaller end of the line. For a row with X1=10, X2=50
	''' and pitch 25, Xshift=1 and XT=10-25=-15. With X1=50, X2=10, Xshift=-1 and XT=10+(-1)*25=-15,
	''' the same point.
	''' </summary>
	Function AddTieRodBottomLeft(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
		
		Dim Xshift As Short
		Dim XT As Single
		Dim YT As Single
		Dim TubePitch As Single
		Dim InOTL As Boolean
		
		TubePitch = SpUserControl.DataSource.ExchTubes.TubePitch
		InOTL = True
		With TubeLine
			XT = .X1
			YT = .Y1
			' For an orientation other than row or column, Xshift stays 0, neither branch below
			' runs and nothing is added.
			Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
				Case mEnums.eTubeLineOrientation.lTLRow
					If .X1 > .X2 Then
						Xshift = -1
					Else
						Xshift = 1
					End If
				Case mEnums.eTubeLineOrientation.lTLColumn
					If .Y1 > .Y2 Then
						Xshift = -1
					Else
						Xshift = 1
					End If
			End Select
			If Xshift = -1 Then 'the first point is the upper one of the tube line
				Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
					Case mEnums.eTubeLineOrientation.lTLRow
						XT = .X2 + Xshift * TubePitch
						YT = .Y2
					Case mEnums.eTubeLineOrientation.lTLColumn
						XT = .X2
						YT = .Y2 + Xshift * TubePitch
				End Select
				If CheckTieRodInOTL(XT, YT, SpUserControl) Then
					Call AddTieRod(SpUserControl, XT, YT)
				Else
					MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "Aspen EDR")
					InOTL = False
				End If
			ElseIf Xshift = 1 Then 'the first point is the lower one of the tube line
				Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
					Case mEnums.eTubeLineOrientation.lTLRow
						XT = .X1 - Xshift * TubePitch
						YT = .Y1
					Case mEnums.eTubeLineOrientation.lTLColumn
						XT = .X1
						YT = .Y1 - Xshift * TubePitch
				End Select
				If CheckTieRodInOTL(XT, YT, SpUserControl) Then
					Call AddTieRod(SpUserControl, XT, YT)
				Else
					MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "Aspen EDR")
					InOTL = False
				End If
			End If
		End With
		
		If InOTL Then SpUserControl.TubeLayoutDataChanged = True
		
	End Function
	
	''' <summary>
	''' Resizes the TieRod subgroup to the list count, then copies every entry across, overwriting
	''' whatever was stored.
	''' </summary>
	Function UpdateTieRodData(ByRef SpUserControl As STDrawings) As Integer
		
		Dim TieRod As SPTieRod
		Dim xi As Short
		
		With CType(SpUserControl.DBSys2Exchanger.TubeBundle, TubeBundle)
			
			.SetSubGroupCount("TieRod", SpUserControl.DataSource.colTierods.Count)
			
			With SpUserControl.DBSys2Exchanger.TubeBundle.TieRod
				
				' Database items are 1-based while the list is 0-based, hence xi - 1; values are
				' divided by 1000, so 25.4 is stored as 0.0254.
				For xi = 1 To .Count
					.Item(xi).diameter.Value = SpUserControl.DataSource.colTierods.Item(xi - 1).Diameter / 1000.0#
					.Item(xi).CentrePosition.x.Value = SpUserControl.DataSource.colTierods.Item(xi - 1).XPosition / 1000.0#
					.Item(xi).CentrePosition.y.Value = SpUserControl.DataSource.colTierods.Item(xi - 1).YPosition / 1000.0#
				Next xi
				
			End With
			
		End With
		
	End Function
	
	''' <summary>
	''' Reads the 1-based tie rod number from the identifier's characters at position 8 onward.
	''' </summary>
	Function DeleteTieRod(ByRef SpUserControl As STDrawings, ByRef Identification As String) As Integer
		
		Dim TieRodIndexS As String
		
		' For an identifier whose eighth character onward is "3", Val gives 3 and RemoveAt(2)
		' removes the third tie rod. A suffix without leading digits gives index -1, which
		' RemoveAt rejects with an exception.
		TieRodIndexS = Mid(Identification, 8)
		
		SpUserControl.DataSource.colTierods.RemoveAt(CInt(Val(TieRodIndexS)) - 1)
		UpdateTieRodData(SpUserControl)
		SpUserControl.TubeLayoutDataChanged = True
		
	End Function
	
	''' <summary>
	''' Mirror of AddTieRodBottomLeft: places the tie rod one pitch past the larger end. For X1=10,
	''' X2=50 and pitch 25, XT=50+25=75. With X1=50, X2=10, Xshift=-1 and XT=50-(-1)*25=75.
	''' </summary>
	Function AddTieRodTopRight(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings, ByRef TubeLine As SPTubeLine) As Integer
		
		Dim Xshift As Short
		Dim XT As Single
		Dim YT As Single
		Dim TubePitch As Single
		Dim TubePass As Short
		Dim InOTL As Boolean
		
		TubePitch = SpUserControl.DataSource.ExchTubes.TubePitch
		InOTL = True
		With TubeLine
			XT = .X1
			YT = .Y1
			TubePass = .TubePass
			Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
				Case mEnums.eTubeLineOrientation.lTLRow
					If .X1 > .X2 Then
						Xshift = -1
					Else
						Xshift = 1
					End If
				Case mEnums.eTubeLineOrientation.lTLColumn
					If .Y1 > .Y2 Then
						Xshift = -1
					Else
						Xshift = 1
					End If
			End Select
			If Xshift = -1 Then 'the first point is the upper one of the tube line
				Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
					Case mEnums.eTubeLineOrientation.lTLRow
						XT = .X1 - Xshift * TubePitch
						YT = .Y1
					Case mEnums.eTubeLineOrientation.lTLColumn
						XT = .X1
						YT = .Y1 - Xshift * TubePitch
				End Select
				If CheckTieRodInOTL(XT, YT, SpUserControl) Then
					Call AddTieRod(SpUserControl, XT, YT)
				Else
					MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "Aspen EDR")
					InOTL = False
				End If
			ElseIf Xshift = 1 Then 'the first point is the lower one of the tube line
				Select Case SpUserControl.DataSource.ExchTubes.TubeLineOrientation
					Case mEnums.eTubeLineOrientation.lTLRow
						XT = .X2 + Xshift * TubePitch
						YT = .Y2
					Case mEnums.eTubeLineOrientation.lTLColumn
						XT = .X2
						YT = .Y2 + Xshift * TubePitch
				End Select
				If CheckTieRodInOTL(XT, YT, SpUserControl) Then
					Call AddTieRod(SpUserControl, XT, YT)
				Else
					MsgBox("Addition outside tube region limits is not possible", MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "Aspen EDR")
					InOTL = False
				End If
			End If
		End With
		
		If InOTL Then SpUserControl.TubeLayoutDataChanged = True
		
	End Function
	'highlights a tierod and displays its data in spreadsheet
	'
	'
	Function ViewTieRodData(ByRef SpUserControl As STDrawings, ByRef TieRod As SPTieRod, ByRef SetplanPicture As BelneLia.EDR.Drawing.DrawingBox, ByRef SetplanParent As System.Windows.Controls.UserControl, ByRef X As Single, ByRef Y As Single) As Integer
		
		Dim i As Short
		Dim SPTieRodTemp As SPTieRod
		Dim TieRodIndex As Integer
		
		' Toggles the highlight through the _ISPDrawSpecial interface and redraws before opening
		' the tie rod data editor, so the change shows at once.
		With CType(TieRod, _ISPDrawSpecial)
			.Highlight = Not .Highlight
		End With
		
		Call SpUserControl.Display(0)

		Call Display_TubeLayout_DataEditor(STDrawings.TubeLayoutCategory.tlTierods, SpUserControl, SetplanPicture, SetplanParent, X, Y)
		
		i = 0
		TieRodIndex = 0
		' Matches on X, Y and diameter within 0.0001. If several match, the last one wins; if none
		' match, the index stays 0.
		For	Each SPTieRodTemp In SpUserControl.DataSource.colTierods
			i = i + 1
			If Math.Abs(SPTieRodTemp.XPosition - TieRod.XPosition) < 0.0001 And Math.Abs(SPTieRodTemp.YPosition - TieRod.YPosition) < 0.0001 And Math.Abs(SPTieRodTemp.Diameter - TieRod.Diameter) < 0.0001 Then
				TieRodIndex = i
			End If
		Next SPTieRodTemp
		Call HighlightSpreadsheetColumn(SetplanParent, STDrawings.TubeLayoutCategory.tlTierods, TieRodIndex)
		
	End Function
	'Checks, if a given tierod point is in the OTL.
	'
	'
	'
	Private Function CheckTieRodInOTL(ByRef X As Single, ByRef Y As Single, ByRef SpUserControl As STDrawings) As Boolean
		
		Dim TierodRadius As Single
		Dim OTLRadius As Single
		Dim XTierod, YTierod As Single
		
		' Uses the layout-wide tie rod diameter, not the diameter of the individual rod, and falls
		' back to the tube diameter when that is unset.
		If SpUserControl.DataSource.ExchTubes.TierodDiameter < 0.0001 Then
			TierodRadius = 0.5 * SpUserControl.DataSource.ExchTubes.TubeDiameter
		Else
			TierodRadius = 0.5 * SpUserControl.DataSource.ExchTubes.TierodDiameter
		End If
		
		OTLRadius = 0.5 * SpUserControl.DataSource.ExchTubes.OuterTubeLimit
		' Pushes the centre outward by the radius along the 45° diagonal from the absolute
		' coordinates. For X=30, Y=40 and radius 5 this gives about (33.54, 43.54), squared sum
		' about 3020. Against OTL 110 (radius squared 3025) that point is inside.
		XTierod = Math.Abs(X) + TierodRadius * Math.Cos(System.Math.PI / 4)
		YTierod = Math.Abs(Y) + TierodRadius * Math.Sin(System.Math.PI / 4)
		
		' The comparison is strict, so a point exactly on the limit counts as inside.
		If XTierod ^ 2 + YTierod ^ 2 > OTLRadius ^ 2 Then
			CheckTieRodInOTL = False
		Else
			CheckTieRodInOTL = True
		End If
		
	End Function
	'Returns a given tierod's index in to this tierod in a tierod list.
	'
	'
	Public Function FindTierodIndex(ByRef colTierods As List(Of SPTieRod), ByRef GivenTierod As SPTieRod) As Short
		
		Dim Tierod As SPTieRod 'SPTieRod object
		Dim i As Short
		
		' Returns the 1-based position of the last tie rod at the same position within 0.0001, or
		' 0 when none matches. Unlike ViewTieRodData, it ignores diameter.
		FindTierodIndex = 0
		i = 0
		For	Each Tierod In colTierods
			i = i + 1
			If Tierod1EqualsTierod2(Tierod, GivenTierod) Then
				FindTierodIndex = i
			End If
		Next Tierod
		
	End Function
	'returns true, if two tierods are on the same position.
	'
	'
	Private Function Tierod1EqualsTierod2(ByRef Tierod1 As SPTieRod, ByRef Tierod2 As SPTieRod) As Boolean
		
		' Position alone decides equality; two rods of different diameter at the same centre
		' compare equal.
		If Math.Abs(Tierod1.XPosition - Tierod2.XPosition) < 0.0001 And Math.Abs(Tierod1.YPosition - Tierod2.YPosition) < 0.0001 Then
			Tierod1EqualsTierod2 = True
		Else
			Tierod1EqualsTierod2 = False
		End If
		
	End Function
	
End Module
