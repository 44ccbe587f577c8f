' Models a conical reducer as a drawable heat-exchanger component and draws it as a dimensioned
' full section, as an end view, or as plain outline geometry. Dimensions are stored internally in
' one unit, and the _ISPData accessors for diameter, large diameter, length and thickness divide
' or multiply by 1000 at the boundary. The shared DrawComponent routine reads XSize and YSize and
' may swap in default dimensions with UseDefaultDimensions. It then calls Draw and finally
' RestoreDimensions, so those two must stay paired. In the plain geometry view, Draw also computes
' volume and weight and adds them into the exchanger totals held in Details.
Imports ATVDrawUtils
Imports LorreVio.STDrawings
Imports ATVDB2Exchanger
Imports System.Math

Friend Class SPCone
    Implements _ISPComponent, _ISPData, _ISPDrawSpecial, _ISPDraw

#Region " Local variable declarations "
    Private m_ComponentName As String
    Private m_Density As Single 'physical geometry
    Private m_Weight As Single
    Private m_Volume As Single
    Private m_Angle As Single
    Private m_Length As Single
    Private m_Thick As Single
    Private m_Diam As Single
    Private m_LargeDiam As Single 'physical geometry
    Private m_PipeSize As String
    Private m_Schedule As String
    Private m_Concentric As Boolean
    Private m_SmallDiameterAtRearHeadEnd As Boolean
    ''' <summary>
    ''' Process side decides whether this cone's volume goes to the tube-side or the shell-side
    ''' total; any other value adds weight only.
    ''' </summary>
    Private m_Side As eSPProcessSide
    Private m_Identification As String
    Private m_Filled As Boolean
    Private m_FillColour As Integer
    ''' <summary>
    ''' Selects the branch taken in Draw and whether XSize is a diameter or a length.
    ''' </summary>
    Private m_DrawingView As eComponentDrawingView
    ''' <summary>
    ''' The m_Save* fields hold the real dimensions only between UseDefaultDimensions and
    ''' RestoreDimensions.
    ''' </summary>
    Private m_SaveAngle As Single
    Private m_SaveLength As Single
    Private m_SaveThick As Single
    Private m_SaveDiam As Single
    Private m_SaveLargeDiam As Single
    ''' <summary>
    ''' When True, Draw labels dimensions with letters instead of values.
    ''' </summary>
    Private m_UseDefaultData As Boolean
#End Region
	
#Region " _ISPComponent interface implementation "
	Private Property ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
		Get
			ISPComponent_ComponentName = m_ComponentName
		End Get
		Set(ByVal Value As String)
			m_ComponentName = Value
		End Set
	End Property

	Private Property ISPComponent_Density As Single Implements _ISPComponent.Density
		Get
			ISPComponent_Density = m_Density
		End Get
		Set
			m_Density = Value
		End Set
	End Property

	Private Property ISPComponent_Identification As String Implements _ISPComponent.Identification
		Get
			ISPComponent_Identification = m_Identification
		End Get
		Set
			m_Identification = Value
		End Set
	End Property

#End Region

#Region " Cone Component declarations "
#Region " Physical geometry properties "
	Public Property Angle As Single
		Get
			Angle = m_Angle
		End Get
		Set
			m_Angle = Value
		End Set
	End Property

	Public Property Length As Single
		Get
			Length = m_Length
		End Get
		Set
			m_Length = Value
		End Set
	End Property


	Public Property Thickness As Single
		Get
			Thickness = m_Thick
		End Get
		Set
			m_Thick = Value
		End Set
	End Property

	Public Property Diameter As Single
		Get
			Diameter = m_Diam
		End Get
		Set
			m_Diam = Value
		End Set
	End Property

	Public Property LargeDiameter As Single
		Get
			LargeDiameter = m_LargeDiam
		End Get
		Set
			m_LargeDiam = Value
		End Set
	End Property

	Public Property PipeSize As String
		Get
			PipeSize = m_PipeSize
		End Get
		Set
			m_PipeSize = Value
		End Set
	End Property

	Public Property Schedule As String
		Get
			Schedule = m_Schedule
		End Get
		Set
			m_Schedule = Value
		End Set
	End Property
	Public Property Concentric As Boolean
		Get
			Concentric = m_Concentric
		End Get
		Set
			m_Concentric = Value
		End Set
	End Property

	Friend Property SmallDiameterAtRearHeadEnd As Boolean
		Get
			SmallDiameterAtRearHeadEnd = m_SmallDiameterAtRearHeadEnd
		End Get
		Set
			m_SmallDiameterAtRearHeadEnd = Value
		End Set
	End Property

	Private ReadOnly Property ISPComponent_XSize As Single Implements _ISPComponent.XSize
		Get
			' An end view is as wide as the outer large diameter, for example 1250 + 2 * 10 = 1270
			' with the default dimensions.
			If (m_DrawingView = eComponentDrawingView.cdEndViewFromFrontHead) Or (m_DrawingView = eComponentDrawingView.cdEndViewFromRearHead) Then
				ISPComponent_XSize = m_LargeDiam + 2 * m_Thick
			Else
                ' The length is recomputed by CalculateConeLength before it is read, so XSize
                ' returns whatever m_Length that call leaves behind.
                Dim Cone As SPCone = Me
                CalculateConeLength(Cone)
                ISPComponent_XSize = m_Length
			End If
		End Get
	End Property

    ''' <summary>
    ''' Height in every view is the outer large diameter, since the large end bounds the drawing
    ''' vertically.
    ''' </summary>
    Private ReadOnly Property ISPComponent_YSize As Single Implements _ISPComponent.YSize
		Get
			ISPComponent_YSize = m_LargeDiam + 2 * m_Thick
		End Get
	End Property

	Public Property ProcessSide As eSPProcessSide
		Get
			ProcessSide = m_Side
		End Get
		Set
			m_Side = Value
		End Set
	End Property

#End Region
#End Region

#Region " _ISPData interface implementation "


	Private Property ISPData_Angle As Single Implements _ISPData.Angle
		Get
			 ISPData_Angle = m_Angle
		End Get
		Set
			m_Angle = Value
		End Set
	End Property

	Private ReadOnly Property ISPData_BaffleProperties As BaffleProperties Implements _ISPData.BaffleProperties
		Get

		End Get
	End Property

	Private Property ISPData_BellowsDiameter As Single Implements _ISPData.BellowsDiameter
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_BellowsThickness As Single Implements _ISPData.BellowsThickness
		Get

		End Get
		Set
		End Set
	End Property

	Private ReadOnly Property ISPData_BeltProperties As BeltProperties Implements _ISPData.BeltProperties
		Get

		End Get
	End Property

	Private Property ISPData_ChannelsideHubLength As Single Implements _ISPData.ChannelsideHubLength
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_ChannelsideSpigotDepth As Single Implements _ISPData.ChannelsideSpigotDepth
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_ChannelsideWeldedJointType As String Implements _ISPData.ChannelsideWeldedJointType
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_Clearance As Single Implements _ISPData.Clearance
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_ComponentName As String Implements _ISPData.ComponentName
		Get
			 ISPData_ComponentName = m_ComponentName
		End Get
		Set
			m_ComponentName = Value
		End Set
	End Property

	Private Property ISPData_Concentric As Boolean Implements _ISPData.Concentric
		Get
			 ISPData_Concentric = m_Concentric
		End Get
		Set
			m_Concentric = Value
		End Set
	End Property

	Private Property ISPData_CrownRadius As Single Implements _ISPData.CrownRadius
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_Density As Single Implements _ISPData.Density
		Get
			 ISPData_Density = m_Density
		End Get
		Set
			m_Density = Value
		End Set
	End Property

	''' <summary>
	''' Interface values are the stored values divided by 1000, so a stored 1000 reads as 1 and
	''' setting 1.25 stores 1250.
	''' </summary>
	Private Property ISPData_Diameter As Single Implements _ISPData.Diameter
		Get
			 ISPData_Diameter = m_Diam / 1000
		End Get
		Set
			m_Diam = Value * 1000
		End Set
	End Property

	Private Property ISPData_DishedHeadType As Short Implements _ISPData.DishedHeadType
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_ExchangerOrientation As String Implements _ISPData.ExchangerOrientation
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_ExpansionBellows As Boolean Implements _ISPData.ExpansionBellows
		Get

		End Get
		Set
		End Set
	End Property

	Private ReadOnly Property ISPData_ExpansionJointProperties As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
		Get

		End Get
	End Property

	Private ReadOnly Property ISPData_FlangeProperties As FlangeProperties Implements _ISPData.FlangeProperties
		Get

		End Get
	End Property

	Private Property ISPData_FlatHead As Boolean Implements _ISPData.FlatHead
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_FlatHeadSetInDistance As Single Implements _ISPData.FlatHeadSetInDistance
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_FlatHeadType As Short Implements _ISPData.FlatHeadType
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_FlatHeadWidth As Single Implements _ISPData.FlatHeadWidth
		Get

		End Get
		Set
		End Set
	End Property

	Private ReadOnly Property ISPData_GeneralDataProperties As GeneralDataProperties Implements _ISPData.GeneralDataProperties
		Get

		End Get
	End Property

	Private Property ISPData_Height As Single Implements _ISPData.Height
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_InternalVolume As Single Implements _ISPData.InternalVolume
		Get
			 ISPData_InternalVolume = m_Volume
		End Get
		Set
			m_Volume = Value
		End Set
	End Property

	Private Property ISPData_KnuckleRadius As Single Implements _ISPData.KnuckleRadius
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_LargeDiameter As Single Implements _ISPData.LargeDiameter
		Get
			 ISPData_LargeDiameter = m_LargeDiam / 1000
		End Get
		Set
			m_LargeDiam = Value * 1000
		End Set
	End Property

	Private Property ISPData_Length As Single Implements _ISPData.Length
		Get
			 ISPData_Length = m_Length / 1000
		End Get
		Set
			m_Length = Value * 1000
		End Set
	End Property

	Private Property ISPData_Location As Single Implements _ISPData.Location
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_NetThickness As Single Implements _ISPData.NetThickness
		Get

		End Get
		Set
		End Set
	End Property

	Private ReadOnly Property ISPData_NozzleDomeProperties As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
		Get

		End Get
	End Property

	Private ReadOnly Property ISPData_NozzlePadProperties As NozzlePadProperties Implements _ISPData.NozzlePadProperties
		Get

		End Get
	End Property

	Private ReadOnly Property ISPData_NozzleProperties As NozzleProperties Implements _ISPData.NozzleProperties
		Get

		End Get
	End Property

	Private ReadOnly Property ISPData_ProcessProperties As ProcessProperties Implements _ISPData.ProcessProperties
		Get

		End Get
	End Property

	Private Property ISPData_PropertyValue(PropertyIdentification As String) As Object Implements _ISPData.Item
		Get

		End Get
		Set

		End Set
	End Property

	Private Property ISPData_ReinforcingPad As Boolean Implements _ISPData.ReinforcingPad
		Get

		End Get
		Set
		End Set
	End Property

	Private ReadOnly Property ISPData_SaddleSupportProperties As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
		Get

		End Get
	End Property

	Private Property ISPData_ShellsideHubLength As Single Implements _ISPData.ShellsideHubLength
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_ShellsideJointType As Short Implements _ISPData.ShellsideJointType
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_ShellsideSpigotDepth As Single Implements _ISPData.ShellsideSpigotDepth
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_ShellsideWeldedJointType As String Implements _ISPData.ShellsideWeldedJointType
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_Standout As Single Implements _ISPData.Standout
		Get

		End Get
		Set
		End Set
	End Property

	Private ReadOnly Property ISPData_ThermosyphonProperties As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
		Get

		End Get
	End Property

	Private Property ISPData_Thickness As Single Implements _ISPData.Thickness
		Get
			 ISPData_Thickness = m_Thick / 1000
		End Get
		Set
			m_Thick = Value * 1000
		End Set
	End Property

	Private ReadOnly Property ISPData_TubeProperties As TubeProperties Implements _ISPData.TubeProperties
		Get

		End Get
	End Property

	Private Property ISPData_UnsupportedLength As Single Implements _ISPData.UnsupportedLength
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_VisibleLength As Single Implements _ISPData.VisibleLength
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_Weight As Single Implements _ISPData.Weight
		Get
			 ISPData_Weight = m_Weight
		End Get
		Set
			m_Weight = Value
		End Set
	End Property

	Private Property ISPData_WeldedTo As Short Implements _ISPData.WeldedTo
		Get

		End Get
		Set
		End Set
	End Property

	Private Property ISPData_Width As Single Implements _ISPData.Width
		Get

		End Get
		Set
		End Set
	End Property

#End Region

#Region " _ISPDrawSpecial interface implementation "
	Private Property ISPDrawSpecial_DrawingView As eComponentDrawingView Implements _ISPDraw.DrawingView
		Get
			 ISPDrawSpecial_DrawingView = m_DrawingView
		End Get
		Set
			m_DrawingView = Value
		End Set
	End Property

	Private Property ISPDrawSpecial_FillColour As Integer Implements _ISPDrawSpecial.FillColour
		Get
			 ISPDrawSpecial_FillColour = m_FillColour
		End Get
		Set
			m_FillColour = Value
		End Set
	End Property

	Private Property ISPDrawSpecial_Filled As Boolean Implements _ISPDrawSpecial.Filled
		Get
			 ISPDrawSpecial_Filled = m_Filled
		End Get
		Set
			m_Filled = Value
		End Set
	End Property

	Private Property ISPDrawSpecial_Highlight As Boolean Implements _ISPDrawSpecial.Highlight
		Get

		End Get
		Set
		End Set
	End Property

#End Region

#Region " _ISPComponent interface functions "

	Private Function ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight

		' Each dimension is widened to Double before dividing by 1000, so the scaling is not done
		' in Single precision; density is passed through unscaled.
		Return HollowConeWeight(CDbl(m_LargeDiam) / 1000, CDbl(m_Diam) / 1000, CDbl(m_Thick) / 1000, CDbl(m_Length) / 1000, m_Density)

	End Function

	''' <summary>
	''' X and Y are ByRef because the plain geometry branch advances X past the cone, which lets the
	''' caller place the next component at the returned X.
	''' </summary>
	Private Function ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw
		Dim PenHandle As Integer, RotatedPenHandle As Integer, Pen As Short, Temp As Single, ArcY As Single
		Dim TotalHeight As String, ConeLength As String, innerDiam As String, outerDiam As String, DiamX As String, DiamY As String, angleText As String
		Dim xmin As Single, xmax As Single, ymin As Single, ymax As Single

		' Default dimensions are placeholder geometry, so letter labels are shown instead of
		' misleading numbers.
		If (m_UseDefaultData) Then
			angleText = "a"
			TotalHeight = "t"
            ConeLength = "L"
            innerDiam = "di"
			outerDiam = "do"
			DiamX = "Di"
			DiamY = "Do"
        Else
            ' CShort rounds the angle before Str formats it, and Str puts a leading space before
            ' positive numbers, so 30.4 becomes " 30".
            angleText = Str(CShort(m_Angle))
            TotalHeight = ""
            ConeLength = ""
            innerDiam = ""
            outerDiam = ""
            DiamX = ""
            DiamY = ""
        End If

		'Draw component symbol in required view
		Select Case (m_DrawingView)

			Case eComponentDrawingView.cdFullSection
				With Details
					'-- draw icon --
					Pen = 2 * .Scale10
					' Scale10 is 4 * Gap, and Gap is 1.4 * rc / 320, which gives 0.0175 * rc; with
					' rc = 1270 the pen size is 2 * 22.225, stored in a Short as 44.
					PenHandle = CreateAndSelectFontSize(Pen, 0, Nothing)

					DrawCone(X, Y)

					'draw central line
					If Not (m_Concentric) Then
						' In the eccentric case the bottom edges are flush, so the small end's
						' centre sits Temp below Y; with the defaults that is (1250 - 1000) / 2 =
						' 125.
						xmin = X
						' This inner top line starts at Y + 500 - 125 = Y + 375 with the default
						' dimensions and rises to Y + 625 at the large end.
						ymin = Y + 0.5 * m_Diam - (m_LargeDiam - m_Diam) / 2
						xmax = X + m_Length
						ymax = Y + 0.5 * m_LargeDiam
						DrawLine(xmin, ymin, xmax, ymax)
						ymin = Y - 0.5 * m_LargeDiam
						ymax = ymin
						DrawLine(xmin, ymin, xmax, ymax)

						'draw cone angle arc
						Temp = (m_LargeDiam - m_Diam) / 2
						' The angle arc is anchored at the small inner radius at mid-length, with
						' a 6 * Scale10 horizontal reference line as its base.
						ArcY = Y + 0.5 * m_Diam

						DrawLine(xmin + 0.5 * m_Length, ArcY, xmin + 0.5 * m_Length + 6 * .Scale10, ArcY)

						WriteTextAlign(0, 8, xmin + 0.5 * m_Length + 3 * .Scale10, ArcY, xmin + 0.5 * m_Length + 3 * .Scale10, ArcY, angleText)

						' The arc has radius 2 * Scale10 and sweeps from 0 to m_Angle; it is
						' offset by Details.xAdd and yAdd like the other ellipse calls here.
						DrawEllipse(0, 2 * .Scale10, 2 * .Scale10, 0, m_Angle, xmin + 0.5 * m_Length + .xAdd, ArcY + .yAdd)
					Else
						' In the concentric case both ends share the centre line, so Temp is 0 and
						' no vertical offset applies.
						xmin = X
						ymin = Y + 0.5 * m_Diam
						xmax = X + m_Length
						ymax = Y + 0.5 * m_LargeDiam
						DrawLine(xmin, ymin, xmax, ymax)
						' Negation mirrors the top inner line about y = 0; that is the centre line
						' when Y is 0, which is the value DrawComponent passes.
						ymin = -ymin
						ymax = -ymax
						DrawLine(xmin, ymin, xmax, ymax)
						Temp = 0

						'draw cone angle arc
						DrawLine(xmin + 0.5 * m_Length, Y + 0.5 * m_Diam + 0.25 * (m_LargeDiam - m_Diam), xmin + 0.5 * m_Length + 6 * .Scale10, Y + 0.5 * m_Diam + 0.25 * (m_LargeDiam - m_Diam))

						' The concentric arc sits a quarter of the way across the diameter
						' difference, at Y + 500 + 62.5 = Y + 562.5 with the defaults, halfway
						' between the two inner radii.
						WriteTextAlign(0, 8, xmin + 0.5 * m_Length + 3 * .Scale10, Y + 0.5 * m_Diam + 0.25 * (m_LargeDiam - m_Diam), xmin + 0.5 * m_Length + 3 * .Scale10, Y + 0.5 * m_Diam + 0.25 * (m_LargeDiam - m_Diam), angleText)

						.Drawing.DrawEllipse(0, 2 * .Scale10, 2 * .Scale10, 0, m_Angle, xmin + 0.5 * m_Length + .xAdd, Y + 0.5 * m_Diam + 0.25 * (m_LargeDiam - m_Diam) + .yAdd)

					End If

					'draw centre line
					DashLine(xmin - .Scale10, Y - Temp, xmax + .Scale10, Y)

					'draw closing lines
					DrawLine(xmin, Y - 0.5 * m_Diam - m_Thick - Temp, xmin, Y + 0.5 * m_Diam + m_Thick - Temp)
					' Closing lines span the outer diameter at each end; only the small end is
					' shifted down by Temp.
					DrawLine(xmax, Y - 0.5 * m_LargeDiam - m_Thick, xmax, Y + 0.5 * m_LargeDiam + m_Thick)

					'draw horizontal lengths
					HorizontalDimension(xmin, xmax, Y + 0.5 * m_LargeDiam + m_Thick + 4 * .Scale10, xmax - xmin, Pen, True, ConeLength, False, 0)
					' The extension lines run from Scale10 clear of the outer surface up to 5 *
					' Scale10, so they pass the length dimension drawn at 4 * Scale10.
					DrawLine(xmin, Y + 0.5 * m_Diam + m_Thick + .Scale10 - Temp, xmin, Y + 0.5 * m_LargeDiam + m_Thick + 5 * .Scale10)
					DrawLine(xmax, Y + 0.5 * m_LargeDiam + m_Thick + .Scale10, xmax, Y + 0.5 * m_LargeDiam + m_Thick + 5 * .Scale10)

					'Draw dimensions
					VerticalDimensionWithTwoArrows(xmax + 4 * .Scale10, xmax + 4 * .Scale10, Y - 0.5 * m_LargeDiam - m_Thick, Y - 0.5 * m_LargeDiam, m_Thick, True, True, False, TotalHeight)

					' A second font rotated by 90 is selected so the vertical diameter labels read
					' along their dimension lines.
					RotatedPenHandle = CreateAndSelectFontSize(Pen, 90, Nothing)

					' Diameter dimensions are staggered at 3 and 6 Scale10 left of the small end,
					' and at 4 and 7 right of the large end, so inner and outer values do not
					' overlap.
					VerticalDimension(xmin - 3 * .Scale10, Y - 0.5 * m_Diam - Temp, Y + 0.5 * m_Diam - Temp, m_Diam, True, innerDiam, True, X - .Scale10)

					VerticalDimension(xmin - 6 * .Scale10, Y - 0.5 * m_Diam - m_Thick - Temp, Y + 0.5 * m_Diam + m_Thick - Temp, m_Diam + 2 * m_Thick, True, outerDiam, True, X - .Scale10)

					VerticalDimension(xmax + 4 * .Scale10, Y - 0.5 * m_LargeDiam, Y + 0.5 * m_LargeDiam, m_LargeDiam, True, DiamX, True, xmax + .Scale10)

					VerticalDimension(xmax + 7 * .Scale10, Y - 0.5 * m_LargeDiam - m_Thick, Y + 0.5 * m_LargeDiam + m_Thick, m_LargeDiam + 2 * m_Thick, True, DiamY, True, xmax + .Scale10)

					' Both font handles are deleted only for non-DXF output, after every label
					' that uses them has been written.
					If Not .DXF Then .Drawing.ObjectDelete(PenHandle)
					If Not .DXF Then .Drawing.ObjectDelete(RotatedPenHandle)

				End With

			' The half-section view draws nothing.
			Case eComponentDrawingView.cdHalfSection

			Case eComponentDrawingView.cdEndViewFromFrontHead, eComponentDrawingView.cdEndViewFromRearHead
				With Details
					' Temp lowers the small-end circles by the same eccentric offset as the
					' section view, so in an eccentric cone they touch the large circle at the
					' bottom.
					If Not (m_Concentric) Then Temp = (m_LargeDiam - m_Diam) / 2 Else Temp = 0

					'Draw small diameter
					.Drawing.DrawEllipse(0, 0.5 * m_Diam, 0.5 * m_Diam, 0, 360, X + 0.5 * m_LargeDiam + m_Thick + .xAdd, Y + .yAdd - Temp)
					' All three circles are centred at X + 0.5 * LargeDiam + Thick, so the outer
					' large circle's left edge sits at X.
					.Drawing.DrawEllipse(0, 0.5 * m_Diam + m_Thick, 0.5 * m_Diam + m_Thick, 0, 360, X + 0.5 * m_LargeDiam + m_Thick + .xAdd, Y + .yAdd - Temp)

					.Drawing.DrawEllipse(0, 0.5 * m_LargeDiam + m_Thick, 0.5 * m_LargeDiam + m_Thick, 0, 360, X + 0.5 * m_LargeDiam + m_Thick + .xAdd, Y + .yAdd)

					' The horizontal centre line passes through the small-end centre and extends
					' Scale10 beyond the outer circle on both sides.
					xmin = X - .Scale10
					ymin = Y - Temp
					xmax = X + m_LargeDiam + 2 * m_Thick + .Scale10
					ymax = Y - Temp
					DashLine(xmin, ymin, xmax, ymax)

					' The vertical centre line runs through the common x centre and extends
					' Scale10 past the outer large circle at top and bottom.
					xmax = X + 0.5 * m_LargeDiam + m_Thick
					ymin = Y - 0.5 * m_LargeDiam - m_Thick - .Scale10
					xmin = X + 0.5 * m_LargeDiam + m_Thick
					ymax = Y + 0.5 * m_LargeDiam + m_Thick + .Scale10
					DashLine(xmax, ymin, xmin, ymax)

				End With

			Case Else

				'---------------------------------
				' this only draws the geometry
				'---------------------------------
				DrawCone(X, Y)
				' The fill point is the cone's mid-length at y = 0.
				If (m_Filled) Then AddFillDetails(X + 0.5 * m_Length, 0, m_FillColour)
				'Move to other side of component for next draw
				X += m_Length
				'Calculate internal volume & weight
				'(this must be done even if a fluid density check is not being performed)
				m_Volume = ISPComponent_InternalVolume()
				' Volume and weight are recomputed on every geometry draw, so dimension changes
				' made since the last draw are picked up.
				m_Weight = ISPComponent_ComponentWeight()
				'Save internal volume & weight to global exchanger variables

				With Details
					' The totals are only added to here; DrawComponent zeroes them before drawing,
					' so each draw pass starts from 0.
					If .DrawingFlags.Mechanical Then
						If (m_Side = eSPProcessSide.pTubeSide) Then
							' Only tube-side and shell-side cones add volume, but every cone adds
							' dry weight.
							.Exchanger.Weights.TubesideVolume += m_Volume
						ElseIf (m_Side = eSPProcessSide.pShellside) Then
							.Exchanger.Weights.ShellsideVolume += m_Volume
						End If
						.Exchanger.Weights.DryWeight += m_Weight
						' A density below 0.0001 cannot give a real weight, so the identification
						' is added to the warning that DrawComponent starts.
						If (m_Density < 0.0001) Then AddToWeightMessage(.Exchanger, m_Identification)

						'Add details to envelope
						AddDetailsToEnvelope(.colEnv, X - m_Length, X, Y + 0.5 * m_Diam + m_Thick, Y - 0.5 * m_Diam - m_Thick, m_Identification, m_Diam + 2 * m_Thick, m_Length, m_Volume, m_Weight, "", m_ComponentName)
					End If
				End With
		End Select

	End Function

	Private Function ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume

		' Uses the same Double and divide-by-1000 scaling as ComponentWeight, so volume and weight
		' share units.
		Return HollowConeVolume(CDbl(m_LargeDiam) / 1000, CDbl(m_Diam) / 1000, CDbl(m_Thick) / 1000, CDbl(m_Length) / 1000)
	End Function

#End Region

#Region " Class procedures "
	Private Sub Class_Initialize()
        ' New cones default to the small end at the rear head end and to the tube side.
        m_SmallDiameterAtRearHeadEnd = True
        m_Side = eSPProcessSide.pTubeSide
		m_UseDefaultData = False
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize()
	End Sub

    ''' <summary>
    ''' Copies back the values saved by UseDefaultDimensions; called without that earlier call, it
    ''' would copy the zero-initialised save fields over the real dimensions.
    ''' </summary>
    Private Function ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions
        m_UseDefaultData = False
		m_Angle = m_SaveAngle
		m_Length = m_SaveLength
		m_Thick = m_SaveThick
		m_Diam = m_SaveDiam
		m_LargeDiam = m_SaveLargeDiam
	End Function

	''' <summary>
	''' Calling this twice before RestoreDimensions would overwrite the saved real dimensions with
	''' the defaults.
	''' </summary>
	Private Function ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions
        m_UseDefaultData = True
		m_SaveAngle = m_Angle
		m_SaveLength = m_Length
		m_SaveThick = m_Thick
		m_SaveDiam = m_Diam
		m_SaveLargeDiam = m_LargeDiam
		' Length is cleared so that CalculateConeLength, given the default angle and diameters,
		' decides it.
		m_Angle = 30
        m_Length = 0
        m_Thick = 10
		m_Diam = 1000
		m_LargeDiam = 1250

        Dim Cone As SPCone = Me
        CalculateConeLength(Cone)
	End Function
#End Region

#Region " _ISPDraw interface implementation "
	''' <summary>
	''' DrawComponent comes back into this object through _ISPComponent.Draw, after scaling and
	''' mapping are set up.
	''' </summary>
	Private Function ISPDraw_Draw() As Integer Implements _ISPDraw.Draw

		DrawComponent(Me)

	End Function

#End Region

#Region " Cone private functions "
	''' <summary>
	''' Draws only the two outer surface lines; the end lines and inner lines are drawn by the
	''' full-section code in Draw.
	''' </summary>
	Private Function DrawCone(ByRef X As Single, ByRef Y As Single) As Integer
		Dim X2 As Single, Y2 As Single, Y1 As Single, X1 As Single

		'** Function assumes that the icon box has been set up
		If (m_SmallDiameterAtRearHeadEnd) Then
			If Not (m_Concentric) Then
				X1 = X
				Y1 = Y + 0.5 * m_LargeDiam + m_Thick
				X2 = X + m_Length
				' With the defaults the eccentric small-end outer top is Y + 500 + 10 - 125 = Y +
				' 385, and the flat bottom stays at Y - 635.
				Y2 = Y + 0.5 * m_Diam + m_Thick - (m_LargeDiam - m_Diam) / 2
				DrawLine(X1, Y1, X2, Y2)
				Y1 = Y - 0.5 * m_LargeDiam - m_Thick
				Y2 = Y1
				DrawLine(X1, Y1, X2, Y2)
			Else
				X1 = X
				Y1 = Y + 0.5 * m_LargeDiam + m_Thick
				X2 = X + m_Length
				Y2 = Y + 0.5 * m_Diam + m_Thick
				DrawLine(X1, Y1, X2, Y2)
				' As in Draw, negation mirrors about y = 0 rather than about Y.
				Y1 = -Y1
				Y2 = -Y2
				DrawLine(X1, Y1, X2, Y2)
			End If

		Else
			If Not (m_Concentric) Then
				X1 = X
				Y1 = Y + 0.5 * m_Diam + m_Thick - (m_LargeDiam - m_Diam) / 2
				X2 = X + m_Length
				Y2 = Y + 0.5 * m_LargeDiam + m_Thick
				DrawLine(X1, Y1, X2, Y2)
				Y1 = Y - 0.5 * m_LargeDiam - m_Thick
				Y2 = Y1
				DrawLine(X1, Y1, X2, Y2)
			Else
				X1 = X
				Y1 = Y + 0.5 * m_Diam + m_Thick
				X2 = X + m_Length
				Y2 = Y + 0.5 * m_LargeDiam + m_Thick
				DrawLine(X1, Y1, X2, Y2)
				Y1 = -Y1
				Y2 = -Y2
				DrawLine(X1, Y1, X2, Y2)
			End If

		End If
	End Function
#End Region

End Class
