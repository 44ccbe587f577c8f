' Models one dished or flat end closure of a shell: it keeps its geometry in millimetres, exposes
' it through _ISPData in metres, computes internal volume and weight, and draws itself in the view
' held in m_DrawingView. Draw picks DrawDishAtRearHeadEnd or DrawDishAtStationaryHeadEnd by
' m_DishAtRearHeadEnd; these draw the outline, move the caller's X past the part and store crown
' and knuckle centres that the full-section leaders read afterwards, so outlines are drawn first.
' Details.DrawingFlags.Mechanical switches between crown-and-knuckle geometry and a simplified
' quarter-diameter ellipse. UseDefaultDimensions and RestoreDimensions work as a pair.
Option Strict Off
Option Explicit On

Imports ATVDrawUtils
Imports System.Math

''' <summary>
''' Every interface member is Private, so other code reaches those members only through an
''' _ISPComponent, _ISPData, _ISPDraw or _ISPDrawSpecial reference; only the Public and Friend
''' properties are visible on the class itself.
''' </summary>
Friend Class SPDishedHead
	Implements _ISPComponent
	Implements _ISPData
	Implements _ISPDrawSpecial
	Implements _ISPDraw
	
	Private m_ComponentName As String 'Component name
	''' <summary>
	''' Mass per unit volume that ComponentWeight applies to volumes in cubic metres; in a
	''' mechanical draw, a value below 0.0001 adds this part's Identification to the exchanger's
	''' weight message.
	''' </summary>
	Private m_Density As Single
	Private m_Weight As Single
	''' <summary>
	''' Cached result of ISPComponent_InternalVolume in cubic metres; the draw helpers pass it to
	''' the envelope record, so it must be refreshed before they run.
	''' </summary>
	Private m_Volume As Single
	''' <summary>
	''' Geometry fields from here down to m_Height hold millimetres; the _ISPData accessors multiply
	''' by 1000 on set and divide by 1000 on get, while the Public properties pass the values
	''' through unchanged.
	''' </summary>
	Private m_CrownRadius As Single
	Private m_KnuckleRadius As Single
	Private m_Diam As Single
	Private m_Thick As Single
	Private m_Length As Single
	''' <summary>
	''' Axial depth of the dish; zero means not yet known, and the Height getter, XSize and Draw
	''' fill it in on demand, after which it stays cached until set again.
	''' </summary>
	Private m_Height As Single
	''' <summary>
	''' Chooses the profile: 0, 1, 3 and 4 are drawn with crown and knuckle arcs, 2 as a single arc
	''' of radius D/2 plus thickness, and the value also selects the factor in the volume and weight
	''' formulas.
	''' </summary>
	Private m_DishedHeadType As Short
	''' <summary>
	''' When True the dish is replaced by a plate m_FlatHeadWidth thick, and this takes precedence
	''' over m_DishedHeadType in weight, volume and drawing.
	''' </summary>
	Private m_FlatHead As Boolean
	Private m_FlatHeadWidth As Single
	Private m_FlatHeadType As Short
	Private m_FlatHeadSetInDistance As Single
	''' <summary>
	''' True by default; chooses DrawDishAtRearHeadEnd, where the straight part comes first and the
	''' dish bulges towards +X, or DrawDishAtStationaryHeadEnd, where the dish comes first.
	''' </summary>
	Private m_DishAtRearHeadEnd As Boolean
	Private m_EnvelopeIdent As String
	''' <summary>
	''' Tangent of an angle read only by the non-mechanical stationary-end drawing for D and M
	''' shells to trim the arc ends; 0 gives the full 90 to 270 degree arc.
	''' </summary>
	Private m_AngleTangent As Single
	''' <summary>
	''' Decides whether a mechanical draw adds m_Volume to the tube-side or the shell-side total;
	''' any other side adds the volume to neither.
	''' </summary>
	Private m_Side As STDrawings.eSPProcessSide
	Private m_Identification As String
	Private m_NetThickness As Single
	Private m_Filled As Boolean
	Private m_FillColour As Integer
	Private m_DrawingView As STDrawings.eComponentDrawingView
	''' <summary>
	''' Set only by UseDefaultDimensions and cleared by RestoreDimensions; while True, Draw labels
	''' the dimensions with symbols instead of measured values.
	''' </summary>
	Private m_UseDefaultData As Boolean
	''' <summary>
	''' Centres of the top knuckle arc and of the crown arc, without the xAdd and yAdd offsets that
	''' the arc calls add; written by the draw helpers and read by the full-section radius leaders,
	''' they hold whatever the most recent outline draw stored.
	''' </summary>
	Private m_TopKnuckleCentreX, m_TopKnuckleCentreY, m_CrownCentreX, m_CrownCentreY As Single
	''' <summary>
	''' Real dimensions kept by UseDefaultDimensions while sample values are active, copied back by
	''' RestoreDimensions.
	''' </summary>
	Private m_SaveThick, m_SaveDiam, m_SaveLength, m_SaveCrownRadius, m_SaveKnuckleRadius As Single
	Private Const Pi As Double = 3.14159265358979
	
	''' <summary>
	''' Sets starting values: dish at the rear end, tube side, not filled and real dimensions; New
	''' calls it so construction always goes through here.
	''' </summary>
	Private Sub Class_Initialize()
		
		m_DishAtRearHeadEnd = True
		m_Side = STDrawings.eSPProcessSide.pTubeSide
		m_Filled = False
		m_UseDefaultData = False
		
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize()
	End Sub
	''' <summary>
	''' Shares m_ComponentName with ISPData_ComponentName, so setting the name through either
	''' interface changes both.
	''' </summary>
	Private Property ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
		Get
			
			ISPComponent_ComponentName = m_ComponentName
			
		End Get
		Set(ByVal Value As String)
			
			m_ComponentName = Value
			
		End Set
	End Property
	
	Private Property ISPComponent_Density() As Single Implements _ISPComponent.Density
		Get
			
			ISPComponent_Density = m_Density
			
		End Get
		Set(ByVal Value As Single)
			
			m_Density = Value
			
		End Set
	End Property
	
	Private Property ISPComponent_Identification() As String Implements _ISPComponent.Identification
		Get
			
			ISPComponent_Identification = m_Identification
			
		End Get
		Set(ByVal Value As String)
			
			m_Identification = Value
			
		End Set
	End Property
	
	''' <summary>
	''' Millimetre value, unlike ISPData_CrownRadius which converts to metres; the mechanical
	''' profiles and the radius leader in Draw read the same field.
	''' </summary>
	Public Property CrownRadius() As Single
		Get
			
			CrownRadius = m_CrownRadius
			
		End Get
		Set(ByVal Value As Single)
			
			m_CrownRadius = Value
			
		End Set
	End Property
	
	Public Property KnuckleRadius() As Single
		Get
			
			KnuckleRadius = m_KnuckleRadius
			
		End Get
		Set(ByVal Value As Single)
			
			m_KnuckleRadius = Value
			
		End Set
	End Property
	
	Public Property Diameter() As Single
		Get
			
			Diameter = m_Diam
			
		End Get
		Set(ByVal Value As Single)
			
			m_Diam = Value
			
		End Set
	End Property
	
	Public Property Thickness() As Single
		Get
			
			Thickness = m_Thick
			
		End Get
		Set(ByVal Value As Single)
			
			m_Thick = Value
			
		End Set
	End Property
	
	Public Property Length() As Single
		Get
			
			Length = m_Length
			
		End Get
		Set(ByVal Value As Single)
			
			m_Length = Value
			
		End Set
	End Property
	
	''' <summary>
	''' Computes m_Height lazily the first time it is read while below 0.0001 and then caches it, so
	''' changing Diameter, Thickness or Length afterwards does not change the height unless Height
	''' is set back to zero.
	''' </summary>
	Public Property Height() As Single
		Get
			
			If m_Height < 0.0001 Then
				If Details.DrawingFlags.Mechanical Then
					m_Height = CalculateDishedHeadHeight(Me)
				Else
					' For D and M shells the dish depth is half the diameter: Diameter 1000 and
					' Thickness 10 give 0.5 × 1000 + 10 = 510.
					If Details.Exchanger.ShellType = "D" Or Details.Exchanger.ShellType = "M" Then
						m_Height = 0.5 * m_Diam + m_Thick
					Else
						' Otherwise a quarter-diameter dish: 1000 and 10 give 260, or 0.125 × 1000
						' + 10 = 135 when Length is negative; a flat head stores 0, which stays
						' below the threshold, so it is recomputed on every read.
						If Not m_FlatHead Then
							If m_Length < 0 Then
								m_Height = 0.125 * m_Diam + m_Thick
							Else
								m_Height = 0.25 * m_Diam + m_Thick
							End If
						Else
							m_Height = 0
						End If
					End If
				End If
			End If
			
			Height = m_Height
			
		End Get
		Set(ByVal Value As Single)
			
			m_Height = Value
			
		End Set
	End Property
	
	Public Property DishedHeadType() As Short
		Get
			
			DishedHeadType = m_DishedHeadType
			
		End Get
		Set(ByVal Value As Short)
			
			m_DishedHeadType = Value
			
		End Set
	End Property
	
	Public Property FlatHead() As Boolean
		Get
			
			FlatHead = m_FlatHead
			
		End Get
		Set(ByVal Value As Boolean)
			
			m_FlatHead = Value
			
		End Set
	End Property
	
	Public Property FlatHeadWidth() As Single
		Get
			
			FlatHeadWidth = m_FlatHeadWidth
			
		End Get
		Set(ByVal Value As Single)
			
			m_FlatHeadWidth = Value
			
		End Set
	End Property
	
	Public Property FlatHeadType() As Short
		Get
			
			FlatHeadType = m_FlatHeadType
			
		End Get
		Set(ByVal Value As Short)
			
			m_FlatHeadType = Value
			
		End Set
	End Property
	
	Public Property FlatHeadSetInDistance() As Single
		Get
			
			FlatHeadSetInDistance = m_FlatHeadSetInDistance
			
		End Get
		Set(ByVal Value As Single)
			
			m_FlatHeadSetInDistance = Value
			
		End Set
	End Property
	
	Public Property DishAtRearHeadEnd() As Boolean
		Get
			
			DishAtRearHeadEnd = m_DishAtRearHeadEnd
			
		End Get
		Set(ByVal Value As Boolean)
			
			m_DishAtRearHeadEnd = Value
			
		End Set
	End Property
	
	Friend Property EnvelopeIdent() As String
		Get
			
			EnvelopeIdent = m_EnvelopeIdent
			
		End Get
		Set(ByVal Value As String)
			
			m_EnvelopeIdent = Value
			
		End Set
	End Property
	
	Friend Property DoublePipeAngleTangent() As Single
		Get
			
			DoublePipeAngleTangent = m_AngleTangent
			
		End Get
		Set(ByVal Value As Single)
			
			m_AngleTangent = Value
			
		End Set
	End Property
	
	Friend Property ProcessSide() As STDrawings.eSPProcessSide
		Get
			
			ProcessSide = m_Side
			
		End Get
		Set(ByVal Value As STDrawings.eSPProcessSide)
			
			m_Side = Value
			
		End Set
	End Property
	
	''' <summary>
	''' Extent along the exchanger axis in side views and the outer diameter in end views; with
	''' Diameter 1000, Thickness 10 and Length 50 the non-mechanical value is 0.25 × 1000 + 10 + 50
	''' = 310 whatever the flat-head or shell setting.
	''' </summary>
	Private ReadOnly Property ISPComponent_XSize() As Single Implements _ISPComponent.XSize
		Get
			
			If m_DrawingView = STDrawings.eComponentDrawingView.cdEndViewFromFrontHead Or m_DrawingView = STDrawings.eComponentDrawingView.cdEndViewFromRearHead Then
				ISPComponent_XSize = m_Diam + 2 * m_Thick
			Else
				If Details.DrawingFlags.Mechanical Then
					' Uses a 0.001 threshold, so a height between 0.0001 and 0.001 passes the
					' Height getter's check but is recomputed here.
					If m_Height < 0.001 Then m_Height = CalculateDishedHeadHeight(Me)
					ISPComponent_XSize = m_Height + m_Length
				Else
					ISPComponent_XSize = 0.25 * m_Diam + m_Thick + m_Length
				End If
			End If
			
		End Get
	End Property
	
	''' <summary>
	''' Outer diameter in every view, for example 1000 + 2 × 10 = 1020.
	''' </summary>
	Private ReadOnly Property ISPComponent_YSize() As Single Implements _ISPComponent.YSize
		Get
			
			ISPComponent_YSize = m_Diam + 2 * m_Thick
			
		End Get
	End Property
	
	Private Property ISPData_Angle() As Single Implements _ISPData.Angle
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private ReadOnly Property ISPData_BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties 'ISPData
		Get
			
		End Get
	End Property
	
	Private Property ISPData_BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private Property ISPData_BellowsThickness() As Single Implements _ISPData.BellowsThickness
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private ReadOnly Property ISPData_BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
		Get
			
		End Get
	End Property
	
	Private Property ISPData_ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private Property ISPData_ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private Property ISPData_ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
		Get
			
		End Get
		Set(ByVal Value As String)
			
		End Set
	End Property
	
	Private Property ISPData_Clearance() As Single Implements _ISPData.Clearance
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	''' <summary>
	''' Same field as ISPComponent_ComponentName; the draw helpers copy this name into the envelope
	''' record.
	''' </summary>
	Private Property ISPData_ComponentName() As String Implements _ISPData.ComponentName
		Get
			
			ISPData_ComponentName = m_ComponentName
			
		End Get
		Set(ByVal Value As String)
			
			m_ComponentName = Value
			
		End Set
	End Property
	
	Private Property ISPData_Concentric() As Boolean Implements _ISPData.Concentric
		Get
			
		End Get
		Set(ByVal Value As Boolean)
			
		End Set
	End Property
	
	''' <summary>
	''' Converts between the interface's metres and the stored millimetres: setting 0.9 stores 900,
	''' and reading it back returns 0.9.
	''' </summary>
	Private Property ISPData_CrownRadius() As Single Implements _ISPData.CrownRadius
		Get
			
			ISPData_CrownRadius = m_CrownRadius / 1000
			
		End Get
		Set(ByVal Value As Single)
			
			m_CrownRadius = Value * 1000
			
		End Set
	End Property
	
	Private Property ISPData_Density() As Single Implements _ISPData.Density
		Get
			
			ISPData_Density = m_Density
			
		End Get
		Set(ByVal Value As Single)
			
			m_Density = Value
			
		End Set
	End Property
	
	Private Property ISPData_Diameter() As Single Implements _ISPData.Diameter
		Get
			
			ISPData_Diameter = m_Diam / 1000
			
		End Get
		Set(ByVal Value As Single)
			
			m_Diam = Value * 1000
			
		End Set
	End Property
	
	Private Property ISPData_DishedHeadType() As Short Implements _ISPData.DishedHeadType
		Get
			
			ISPData_DishedHeadType = m_DishedHeadType
			
		End Get
		Set(ByVal Value As Short)
			
			m_DishedHeadType = Value
			
		End Set
	End Property
	
	Private Property ISPData_ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
		Get
			
		End Get
		Set(ByVal Value As String)
			
		End Set
	End Property
	
	Private Property ISPData_ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
		Get
			
		End Get
		Set(ByVal Value As Boolean)
			
		End Set
	End Property
	
	Private ReadOnly Property ISPData_ExpansionJointProperties() As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
		Get
			
		End Get
	End Property
	
	Private ReadOnly Property ISPData_FlangeProperties() As FlangeProperties Implements _ISPData.FlangeProperties
		Get
			
		End Get
	End Property
	
	Private Property ISPData_FlatHead() As Boolean Implements _ISPData.FlatHead
		Get
			
			ISPData_FlatHead = m_FlatHead
			
		End Get
		Set(ByVal Value As Boolean)
			
			m_FlatHead = Value
			
		End Set
	End Property
	
	Private Property ISPData_FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
		Get
			
			ISPData_FlatHeadSetInDistance = m_FlatHeadSetInDistance / 1000
			
		End Get
		Set(ByVal Value As Single)
			
			m_FlatHeadSetInDistance = Value * 1000
			
		End Set
	End Property
	
	Private Property ISPData_FlatHeadType() As Short Implements _ISPData.FlatHeadType
		Get
			
			ISPData_FlatHeadType = m_FlatHeadType
			
		End Get
		Set(ByVal Value As Short)
			
			m_FlatHeadType = Value
			
		End Set
	End Property
	
	Private Property ISPData_FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
		Get
			
			ISPData_FlatHeadWidth = m_FlatHeadWidth / 1000
			
		End Get
		Set(ByVal Value As Single)
			
			m_FlatHeadWidth = Value * 1000
			
		End Set
	End Property
	
	Private ReadOnly Property ISPData_GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
		Get
			
		End Get
	End Property
	
	''' <summary>
	''' Returns the stored height without the lazy calculation that the Height property does, so it
	''' reads 0 until something has computed or set the height.
	''' </summary>
	Private Property ISPData_Height() As Single Implements _ISPData.Height
		Get
			
			ISPData_Height = m_Height / 1000
			
		End Get
		Set(ByVal Value As Single)
			
			m_Height = Value * 1000
			
		End Set
	End Property
	
	''' <summary>
	''' Passes the stored volume through unconverted; it is current only after InternalVolume has
	''' run.
	''' </summary>
	Private Property ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
		Get
			
			ISPData_InternalVolume = m_Volume
			
		End Get
		Set(ByVal Value As Single)
			
			m_Volume = Value
			
		End Set
	End Property
	
	Private Property ISPData_KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
		Get
			
			ISPData_KnuckleRadius = m_KnuckleRadius / 1000
			
		End Get
		Set(ByVal Value As Single)
			
			m_KnuckleRadius = Value * 1000
			
		End Set
	End Property
	
	Private Property ISPData_LargeDiameter() As Single Implements _ISPData.LargeDiameter
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private Property ISPData_Length() As Single Implements _ISPData.Length
		Get
			
			ISPData_Length = m_Length / 1000
			
		End Get
		Set(ByVal Value As Single)
			
			m_Length = Value * 1000
			
		End Set
	End Property
	
	Private Property ISPData_Location() As Single Implements _ISPData.Location
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	''' <summary>
	''' Uses the same metre-to-millimetre scaling as the other lengths.
	''' </summary>
	Private Property ISPData_NetThickness() As Single Implements _ISPData.NetThickness
		Get
			
			ISPData_NetThickness = m_NetThickness / 1000#
			
		End Get
		Set(ByVal Value As Single)
			
			m_NetThickness = Value * 1000
			
		End Set
	End Property
	
	Private ReadOnly Property ISPData_NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
		Get
			
		End Get
	End Property
	
	Private ReadOnly Property ISPData_NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
		Get
			
		End Get
	End Property
	
	Private ReadOnly Property ISPData_NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
		Get
			
		End Get
	End Property
	
	Private ReadOnly Property ISPData_ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
		Get
			
		End Get
	End Property
	
	Private Property ISPData_Properties(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
		Get
			
		End Get
		Set(ByVal Value As Object)
			
		End Set
	End Property
	
	Private Property ISPData_ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
		Get
			
		End Get
		Set(ByVal Value As Boolean)
			
		End Set
	End Property
	
	Private ReadOnly Property ISPData_SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
		Get
			
		End Get
	End Property
	
	Private Property ISPData_ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private Property ISPData_ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
		Get
			
		End Get
		Set(ByVal Value As Short)
			
		End Set
	End Property
	
	Private Property ISPData_ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private Property ISPData_ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
		Get
			
		End Get
		Set(ByVal Value As String)
			
		End Set
	End Property
	
	Private Property ISPData_Standout() As Single Implements _ISPData.Standout
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private ReadOnly Property ISPData_ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
		Get
			
		End Get
	End Property
	
	Private Property ISPData_Thickness() As Single Implements _ISPData.Thickness
		Get
			
			ISPData_Thickness = m_Thick / 1000
			
		End Get
		Set(ByVal Value As Single)
			
			m_Thick = Value * 1000
			
		End Set
	End Property
	
	Private ReadOnly Property ISPData_TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
		Get
			
		End Get
	End Property
	
	Private Property ISPData_UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Private Property ISPData_VisibleLength() As Single Implements _ISPData.VisibleLength
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	''' <summary>
	''' Returns the cached weight from the last ComponentWeight call, not a value derived from the
	''' current dimensions.
	''' </summary>
	Private Property ISPData_Weight() As Single Implements _ISPData.Weight
		Get
			
			ISPData_Weight = m_Weight
			
		End Get
		Set(ByVal Value As Single)
			
			m_Weight = Value
			
		End Set
	End Property
	
	Private Property ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
		Get
			
		End Get
		Set(ByVal Value As Short)
			
		End Set
	End Property
	
	Private Property ISPData_Width() As Single Implements _ISPData.Width
		Get
			
		End Get
		Set(ByVal Value As Single)
			
		End Set
	End Property
	
	Public Property NetThickness() As Single
		Get
			
			NetThickness = m_NetThickness
			
		End Get
		Set(ByVal Value As Single)
			
			m_NetThickness = Value
			
		End Set
	End Property
	
	''' <summary>
	''' The view value selects the branch taken in Draw and in XSize.
	''' </summary>
	Private Property ISPDraw_DrawingView() As STDrawings.eComponentDrawingView Implements _ISPDraw.DrawingView
		Get
			
			ISPDraw_DrawingView = m_DrawingView
			
		End Get
		Set(ByVal Value As STDrawings.eComponentDrawingView)
			
			m_DrawingView = Value
			
		End Set
	End Property
	
	Private Property ISPDrawSpecial_FillColour() As Integer Implements _ISPDrawSpecial.FillColour
		Get
			
			ISPDrawSpecial_FillColour = m_FillColour
			
		End Get
		Set(ByVal Value As Integer)
			
			m_FillColour = Value
			
		End Set
	End Property
	
	Private Property ISPDrawSpecial_Filled() As Boolean Implements _ISPDrawSpecial.Filled
		Get
			
			ISPDrawSpecial_Filled = m_Filled
			
		End Get
		Set(ByVal Value As Boolean)
			
			m_Filled = Value
			
		End Set
	End Property
	
	Private Property ISPDrawSpecial_Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
		Get
			
		End Get
		Set(ByVal Value As Boolean)
			
		End Set
	End Property
	
	''' <summary>
	''' Adds the dish shell mass to a straight hollow cylinder with the same bore, thickness and
	''' Length; all lengths are converted to metres first, and the result is cached in m_Weight as
	''' well as returned.
	''' </summary>
	Private Function ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
		
		Dim A As Single
		
		' A flat head is weighed as a solid disc with the outer diameter that is m_FlatHeadWidth
		' thick; the straight Length is not included.
		If m_FlatHead Then
			m_Weight = SolidCylinderWeight((m_Diam + 2 * m_Thick) / 1000, m_FlatHeadWidth / 1000, m_Density)
		Else

			' Each type multiplies its dish factor by the difference between the cubes of the
			' outer and inner diameters; type 2's factor π/12 is a hemisphere's volume per cubed
			' diameter, so 1.02³ − 1.0³ = 0.061208 gives 0.016024, or about 125.8 at density 7850.
			If m_DishedHeadType = 1 Then
				A = CSng(m_Density * 0.0847 * (((m_Diam / 1000# + 2 * m_Thick / 1000#) ^ 3) - ((m_Diam / 1000#) ^ 3)))
			Else
				If m_DishedHeadType = 2 Then
					A = CSng(m_Density * Pi * (((m_Diam / 1000# + 2 * m_Thick / 1000#) ^ 3) - ((m_Diam / 1000#) ^ 3)) / 12)
				Else
					' Types 0, 3, 4 and any value other than 1 and 2 use π/24, half the type 2
					' factor.
					A = CSng(m_Density * Pi * (((m_Diam / 1000# + 2 * m_Thick / 1000#) ^ 3) - ((m_Diam / 1000#) ^ 3)) / 24)
				End If
			End If

			m_Weight = A + HollowCylinderWeight(m_Diam / 1000, m_Thick / 1000, m_Length / 1000, m_Density)
		End If
		
		Return m_Weight
		
	End Function
	
	''' <summary>
	''' Draws in the view set by DrawingView; X and Y are passed by reference so the helpers can
	''' leave X at the far end of the part for the next component.
	''' </summary>
	Private Function ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw
		
		Dim FixedFontSize As Short
		Dim FixedFont, RotatedFont As Integer
		Dim CrownRadius, KnuckleRadius As Single
		Dim RearHeadEnd As Single
		Dim A As Single
		Dim FirstX, SecondX, FirstY, SecondY, Radius, Degrees, XCoord, YCoord As Single
		Dim PointX, PointY As Single
		Dim Direction As Short
		Dim ThicknessText, HeightText, CylinderLengthText, OverallLengthText, DiamText, OuterDiamText, KnuckleRadText, InternalRadiusText, ThickLabelText As String
		
		' With sample dimensions active the labels are symbols; otherwise the length labels are
		' blank and the radius and thickness labels carry measured values.
		If m_UseDefaultData Then
			ThicknessText = "ts"
			HeightText = "h"
			CylinderLengthText = "hs"
			OverallLengthText = "ho"
			DiamText = "di"
			OuterDiamText = "do"
			KnuckleRadText = "r"
			InternalRadiusText = "L"
			ThickLabelText = "t"
		Else
			ThicknessText = ""
			HeightText = ""
			CylinderLengthText = ""
			OverallLengthText = ""
			DiamText = ""
			OuterDiamText = ""
			' English units divide millimetres by 25.4 to get inches without rounding; the metric
			' branch rounds through CShort (ties to even), which throws OverflowException above
			' 32767. Str puts a leading space before non-negative numbers, so a zero becomes " 0",
			' which the knuckle and crown label checks test for.
			If Details.Units = eUnits.English Then
				KnuckleRadText = Str(m_KnuckleRadius / 25.4)
				InternalRadiusText = Str(m_CrownRadius / 25.4)
				ThickLabelText = Str(m_Thick / 25.4)
			Else
				KnuckleRadText = Str(CShort(m_KnuckleRadius))
				InternalRadiusText = Str(CShort(m_CrownRadius))
				ThickLabelText = Str(CShort(m_Thick))
			End If
		End If
		
		Select Case m_DrawingView
			
			Case STDrawings.eComponentDrawingView.cdFullSection
				
				' Text height scales with the drawing scale; the font handle is deleted at the end
				' of this branch unless the output is DXF.
				FixedFontSize = CShort(2 * Details.Scale10)
				FixedFont = CreateAndSelectFontSize(FixedFontSize, 0, Nothing)
				
				m_Height = CalculateDishedHeadHeight(Me)
				
				' The outline is drawn twice, first as given for the outer surface, then with
				' thickness zero and a recomputed height for the inner surface. Both passes skip
				' the envelope, and X is reset between them because each helper advances it.
				If m_DishAtRearHeadEnd Then
					FirstX = X
					RearHeadEnd = X
					DrawDishAtRearHeadEnd(X, Y, False)
					A = m_Thick
					m_Thick = 0
					X = FirstX
					m_Height = CalculateDishedHeadHeight(Me)
					DrawDishAtRearHeadEnd(X, Y, False)
					Direction = -1
				Else
					FirstX = X
					RearHeadEnd = X
					DrawDishAtStationaryHeadEnd(X, Y, False)
					A = m_Thick
					m_Thick = 0
					' For the stationary end the inner pass starts one thickness further along,
					' and FirstX then takes the X that the helper leaves behind, so the end line
					' and the dimension arrows sit at the far end with Direction +1.
					X = FirstX + A
					m_Height = CalculateDishedHeadHeight(Me)
					DrawDishAtStationaryHeadEnd(X, Y, False)
					FirstX = X
					Direction = 1
				End If
				' Thickness must be restored here, and the height recomputed with it, before any
				' dimension or later weight calculation uses them.
				m_Thick = A
				m_Height = CalculateDishedHeadHeight(Me)
				
				FirstY = -0.5 * m_Diam - m_Thick
				SecondY = 0.5 * m_Diam + m_Thick
				' Closing line across the full outer diameter at FirstX; it is drawn about y = 0,
				' not offset by Y.
				DrawLine(FirstX, FirstY, FirstX, SecondY)
				
				' FirstY and SecondY are reused for x positions in several calls below, so read
				' each call by argument position: the first two arguments of HorizontalDimension
				' are the ends along the axis and the third is the row, 3 × Scale10 outside the
				' outer surface for height and length and 6 × Scale10 for the overall size.
				If m_DishAtRearHeadEnd Then
					SecondX = FirstX + m_Length
					FirstY = FirstX + m_Length + m_Height
					SecondY = Y + 0.5 * m_Diam + m_Thick + 3 * Details.Scale10
					HorizontalDimension(SecondX, FirstY, SecondY, m_Height, FixedFontSize, True, HeightText, False, 0)
					' Extension lines start one Scale10 clear of the outer surface and run to 4 or
					' 7 Scale10, depending on which dimension row they serve.
					FirstY = Y + 0.5 * m_Diam + m_Thick + Details.Scale10
					SecondY = Y + 0.5 * m_Diam + m_Thick + 7 * Details.Scale10
					DrawLine(FirstX, FirstY, FirstX, SecondY)
					SecondX = FirstX + m_Length
					FirstY = Y + 0.5 * m_Diam + m_Thick + Details.Scale10
					SecondY = Y + 0.5 * m_Diam + m_Thick + 4 * Details.Scale10
					DrawLine(SecondX, FirstY, FirstX + m_Length, SecondY)
					SecondX = FirstX + m_Length
					FirstY = Y + 0.5 * m_Diam + m_Thick + 3 * Details.Scale10
					HorizontalDimension(FirstX, SecondX, FirstY, m_Length, FixedFontSize, True, CylinderLengthText, False, 0)
				Else
					' For the stationary end the dish comes first, so the height is measured from
					' RearHeadEnd and the length from RearHeadEnd + Height.
					FirstY = RearHeadEnd + m_Height
					SecondY = Y + 0.5 * m_Diam + m_Thick + 3 * Details.Scale10
					HorizontalDimension(FirstY, RearHeadEnd + m_Length + m_Height, SecondY, m_Length, FixedFontSize, True, CylinderLengthText, False, 0)
					SecondY = RearHeadEnd + m_Length + m_Height
					FirstY = Y + 0.5 * m_Diam + m_Thick + Details.Scale10
					DrawLine(SecondY, FirstY, RearHeadEnd + m_Length + m_Height, Y + 0.5 * m_Diam + m_Thick + 7 * Details.Scale10)
					FirstY = RearHeadEnd + m_Height
					SecondY = Y + 0.5 * m_Diam + m_Thick + Details.Scale10
					DrawLine(FirstY, SecondY, RearHeadEnd + m_Height, Y + 0.5 * m_Diam + m_Thick + 4 * Details.Scale10)
					SecondY = RearHeadEnd + m_Height
					FirstY = Y + 0.5 * m_Diam + m_Thick + 3 * Details.Scale10
					HorizontalDimension(RearHeadEnd, SecondY, FirstY, m_Height, FixedFontSize, True, HeightText, False, 0)
				End If
				FirstY = RearHeadEnd + m_Length + m_Height
				SecondY = Y + 0.5 * m_Diam + m_Thick + 6 * Details.Scale10
				' The overall dimension spans RearHeadEnd to RearHeadEnd + Length + Height and
				' carries the value Length + Height, for example 50 + 260 = 310.
				HorizontalDimension(RearHeadEnd, FirstY, SecondY, m_Length + m_Height, FixedFontSize, True, OverallLengthText, False, 0)
				If m_DishAtRearHeadEnd Then
					DrawLine(RearHeadEnd + m_Length + m_Height, Details.Scale10, RearHeadEnd + m_Length + m_Height, Y + 0.5 * m_Diam + m_Thick + 7 * Details.Scale10)
				Else
					DrawLine(RearHeadEnd, Details.Scale10, RearHeadEnd, Y + 0.5 * m_Diam + m_Thick + 7 * Details.Scale10)
				End If
				' Radius and Degrees both hold the same x position, 3 × Scale10 from FirstX in the
				' sense of Direction, and XCoord and YCoord are the outer and inner y of the lower
				' wall; together they place the thickness dimension.
				Radius = FirstX + Direction * 3 * Details.Scale10
				Degrees = FirstX + Direction * 3 * Details.Scale10
				XCoord = Y - 0.5 * m_Diam - m_Thick
				YCoord = Y - 0.5 * m_Diam
				VerticalDimensionWithTwoArrows(Radius, Degrees, XCoord, YCoord, m_Thick, True, True, False, ThicknessText)
				
				' The knuckle leader runs from the top knuckle centre at 45 degrees for one
				' knuckle radius, r/√2 along each axis (120.2 for r = 170). It leans towards +X at
				' the rear end and −X at the stationary end, and it is skipped when the label
				' reads " 0".
				If (m_DishedHeadType = 1 Or m_DishedHeadType = 0 Or m_DishedHeadType = 3 Or m_DishedHeadType = 4) And KnuckleRadText <> " 0" Then
					If m_DishAtRearHeadEnd Then
						DrawLine(m_TopKnuckleCentreX, m_TopKnuckleCentreY, m_TopKnuckleCentreX + m_KnuckleRadius / Sqrt(2), m_TopKnuckleCentreY + m_KnuckleRadius / Sqrt(2))
						DrawRotatedArrowHead(m_TopKnuckleCentreX + m_KnuckleRadius / Sqrt(2), m_TopKnuckleCentreY + m_KnuckleRadius / Sqrt(2), 45)
						
					Else
						DrawLine(m_TopKnuckleCentreX, m_TopKnuckleCentreY, m_TopKnuckleCentreX - m_KnuckleRadius / Sqrt(2), m_TopKnuckleCentreY + m_KnuckleRadius / Sqrt(2))
						DrawRotatedArrowHead(m_TopKnuckleCentreX - m_KnuckleRadius / Sqrt(2), m_TopKnuckleCentreY + m_KnuckleRadius / Sqrt(2), 315)
					End If
					WriteTextAlign(6, 0, m_TopKnuckleCentreX, m_TopKnuckleCentreY, m_TopKnuckleCentreX, m_TopKnuckleCentreY, KnuckleRadText)
				End If
				
				' Crown leader along the 15 degree ray (0.2617993877991492 radians is π/12) from
				' the crown centre out to the crown radius. The label point comes from
				' FindYFromXOnAStraightLine, given the ray's two points and the x of the joint
				' between dish and straight part. The arrowhead angle is 90 − 15 = 75 degrees, or
				' 180 more.
				If InternalRadiusText <> " 0" Then
					If m_DishAtRearHeadEnd Then
						PointX = RearHeadEnd + m_Length
						PointY = FindYFromXOnAStraightLine(m_CrownCentreX, m_CrownCentreY, m_CrownCentreX + m_CrownRadius * Cos(0.2617993877991492), m_CrownCentreY + m_CrownRadius * Sin(0.2617993877991492), PointX)
						DrawLine(PointX, PointY, m_CrownCentreX + m_CrownRadius * Cos(0.2617993877991492), m_CrownCentreY + m_CrownRadius * Sin(0.2617993877991492))
						
						DrawRotatedArrowHead(m_CrownCentreX + m_CrownRadius * Cos(0.2617993877991492), m_CrownCentreY + m_CrownRadius * Sin(0.2617993877991492), 75)
					Else
						PointX = RearHeadEnd + m_Height
						PointY = FindYFromXOnAStraightLine(m_CrownCentreX, m_CrownCentreY, m_CrownCentreX - m_CrownRadius * Cos(0.2617993877991492), m_CrownCentreY - m_CrownRadius * Sin(0.2617993877991492), PointX)
						DrawLine(PointX, PointY, m_CrownCentreX - m_CrownRadius * Cos(0.2617993877991492), m_CrownCentreY - m_CrownRadius * Sin(0.2617993877991492))
						
						DrawRotatedArrowHead(m_CrownCentreX - m_CrownRadius * Cos(0.2617993877991492), m_CrownCentreY - m_CrownRadius * Sin(0.2617993877991492), 255)
					End If
					WriteTextAlign(6, 0, PointX, PointY, PointX, PointY, InternalRadiusText)
				End If
				
				' The thickness label sits on the same 15 degree ray, 6 × Scale10 beyond the
				' outline, with its arrow at the outer crown surface of radius CrownRadius +
				' Thickness. Its arrowhead angles are swapped against the crown leader because
				' this leader comes from outside.
				If m_DishAtRearHeadEnd Then
					PointX = RearHeadEnd + m_Length + m_Height + 6 * Details.Scale10
					PointY = FindYFromXOnAStraightLine(m_CrownCentreX, m_CrownCentreY, m_CrownCentreX + (m_CrownRadius + m_Thick) * Cos(0.2617993877991492), m_CrownCentreY + (m_CrownRadius + m_Thick) * Sin(0.2617993877991492), PointX)
					DrawLine(PointX, PointY, m_CrownCentreX + (m_CrownRadius + m_Thick) * Cos(0.2617993877991492), m_CrownCentreY + (m_CrownRadius + m_Thick) * Sin(0.2617993877991492))
					DrawRotatedArrowHead(m_CrownCentreX + (m_CrownRadius + m_Thick) * Cos(0.2617993877991492), m_CrownCentreY + (m_CrownRadius + m_Thick) * Sin(0.2617993877991492), 255)
				Else
					PointX = RearHeadEnd - 6 * Details.Scale10
					PointY = FindYFromXOnAStraightLine(m_CrownCentreX, m_CrownCentreY, m_CrownCentreX - (m_CrownRadius + m_Thick) * Cos(0.2617993877991492), m_CrownCentreY - (m_CrownRadius + m_Thick) * Sin(0.2617993877991492), PointX)
					DrawLine(PointX, PointY, m_CrownCentreX - (m_CrownRadius + m_Thick) * Cos(0.2617993877991492), m_CrownCentreY - (m_CrownRadius + m_Thick) * Sin(0.2617993877991492))
					DrawRotatedArrowHead(m_CrownCentreX - (m_CrownRadius + m_Thick) * Cos(0.2617993877991492), m_CrownCentreY - (m_CrownRadius + m_Thick) * Sin(0.2617993877991492), 75)
				End If
				WriteTextAlign(6, 0, PointX, PointY, PointX, PointY, ThickLabelText)
				
				' A second font rotated 90 degrees serves the two vertical diameter dimensions,
				' the inner one at 3 and the outer one at 6 Scale10 from FirstX.
				RotatedFont = CreateAndSelectFontSize(FixedFontSize, 90, Nothing)
				
				VerticalDimension(FirstX + (Direction * 3 * Details.Scale10), Y - 0.5 * m_Diam, Y + 0.5 * m_Diam, m_Diam, True, DiamText, True, FirstX + Direction * Details.Scale10)
				
				VerticalDimension(FirstX + (Direction * 6 * Details.Scale10), Y - 0.5 * m_Diam - m_Thick, Y + 0.5 * m_Diam + m_Thick, m_Diam + 2 * m_Thick, True, OuterDiamText, True, FirstX + Direction * Details.Scale10)
				
				If Not Details.DXF Then Details.Drawing.ObjectDelete(FixedFont)
				If Not Details.DXF Then Details.Drawing.ObjectDelete(RotatedFont)
				
			' Half section draws nothing and leaves X unchanged.
			Case STDrawings.eComponentDrawingView.cdHalfSection
				
				
			' End views draw the outer circle of radius D/2 + thickness, centred one radius past
			' X; the inner circle is added only when DrawInletOnLeft and DishAtRearHeadEnd are
			' both True or both False. KnuckleRadius and CrownRadius here are just the two equal
			' radii of the circle, and X is not advanced.
			Case STDrawings.eComponentDrawingView.cdEndViewFromFrontHead, STDrawings.eComponentDrawingView.cdEndViewFromRearHead
				With Details
					KnuckleRadius = 0.5 * m_Diam + m_Thick
					CrownRadius = 0.5 * m_Diam + m_Thick
					DrawEllipse(0, KnuckleRadius, CrownRadius, 0, 360, X + 0.5 * m_Diam + m_Thick + .xAdd, Y + .yAdd)
					
					If (.DrawingFlags.DrawInletOnLeft And m_DishAtRearHeadEnd) Or (Not .DrawingFlags.DrawInletOnLeft And Not m_DishAtRearHeadEnd) Then
						DrawEllipse(0, 0.5 * m_Diam, 0.5 * m_Diam, 0, 360, X + 0.5 * m_Diam + m_Thick + .xAdd, Y + .yAdd)
					End If
				End With
				
			Case Else
				
				' Volume and weight are computed before the outline because the helpers copy
				' m_Volume and m_Weight into the envelope record.
				If Details.DrawingFlags.Mechanical Then
					If m_Height < 0.001 Then m_Height = CalculateDishedHeadHeight(Me)
					m_Volume = ISPComponent_InternalVolume()
					m_Weight = ISPComponent_ComponentWeight()
				End If
				
				If m_DishAtRearHeadEnd Then
					DrawDishAtRearHeadEnd(X, Y, True)
				Else
					DrawDishAtStationaryHeadEnd(X, Y, True)
				End If
				
				' The totals accumulate on every mechanical draw, so drawing the same part twice
				' counts it twice.
				If Details.DrawingFlags.Mechanical Then
					If m_Side = STDrawings.eSPProcessSide.pTubeSide Then
						Details.Exchanger.Weights.TubesideVolume = Details.Exchanger.Weights.TubesideVolume + m_Volume
					Else
						If m_Side = STDrawings.eSPProcessSide.pShellside Then
							Details.Exchanger.Weights.ShellsideVolume = Details.Exchanger.Weights.ShellsideVolume + m_Volume
						End If
					End If
					
					Details.Exchanger.Weights.DryWeight = Details.Exchanger.Weights.DryWeight + m_Weight
					
					' A density below 0.0001 names the part by its Identification through
					' AddToWeightMessage, and the draw still completes.
					If m_Density < 0.0001 Then
						AddToWeightMessage(Details.Exchanger, m_Identification)
					End If
				End If
		End Select
		
	End Function
	
	''' <summary>
	''' Internal volume in cubic metres: the dish volume from the inner diameter plus a cylinder of
	''' the same diameter over Length; a flat head counts as zero. The result is cached in m_Volume.
	''' </summary>
	Private Function ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
		
		Dim DishedHeadVolume As Single
		
		If m_FlatHead Then
			m_Volume = 0
		Else

			' The factors match those in the weight formula; for D = 1 m, type 2 gives π/12 ≈
			' 0.2618, and the fallback π/24 gives 0.1309.
			If m_DishedHeadType = 1 Then
				DishedHeadVolume = 0.0847 * ((m_Diam / 1000#) ^ 3)
			Else
				If m_DishedHeadType = 2 Then
					DishedHeadVolume = Pi * ((m_Diam / 1000#) ^ 3) / 12
				Else
					DishedHeadVolume = Pi * ((m_Diam / 1000#) ^ 3) / 24
				End If
			End If

			m_Volume = DishedHeadVolume + SolidCylinderVolume(m_Diam / 1000, m_Length / 1000)
		End If
		
		Return m_Volume
		
	End Function
	
	''' <summary>
	''' Draws a head whose straight part starts at X and whose dish bulges towards +X, then moves X
	''' to the far end. AddEnvelope controls whether the outline is recorded in Details.colEnv, and
	''' some of the mechanical profile branches update the knuckle and crown centre fields.
	''' </summary>
	Private Function DrawDishAtRearHeadEnd(ByRef X As Single, ByRef Y As Single, Optional ByRef AddEnvelope As Boolean = True) As Integer

		Dim KnuckleRadius, CrownRadius, YStart As Single
		Dim AngleWithVertical As Single
		Dim RearHeadEnd As Single
		Dim CylinderX, CylinderY As Single
		Dim SecondX As Single
		Dim KnuckleDistanceFromCentreX, CrownDistanceFromCentreX As Single
		Dim A, B, C, E, TangentPhiX, TangentPhiDegrees As Single
		Dim StartDegrees, EndDegrees, CentreX As Single
		Dim AngleTypeToUse As Short
		Dim KnuckleRadDegrees As Single

		' The mechanical branch uses the real crown and knuckle radii; the other branch
		' approximates the dish with a quarter-diameter half ellipse.
		If Details.DrawingFlags.Mechanical Then

			RearHeadEnd = X
			YStart = -(0.5 * m_Diam + m_Thick)
			CylinderX = RearHeadEnd + m_Length
			CylinderY = YStart

			If m_FlatHead Then
				DrawBox(RearHeadEnd, m_FlatHeadWidth, m_Diam + 2 * m_Thick)
				SecondX = RearHeadEnd
			Else

				' As the calls in this class use it, DrawEllipse takes a type, two radii, start
				' and end angles in degrees, then the centre x and y; the local names below are
				' reused for unrelated slots, so read each call by position.
				If m_DishedHeadType = 1 Or m_DishedHeadType = 0 Or m_DishedHeadType = 3 Or m_DishedHeadType = 4 Then
					DrawLine(RearHeadEnd, YStart, CylinderX, CylinderY)
					' When the crown radius equals the knuckle radius, the ratio below would
					' divide by zero, and when it equals the half diameter the head is drawn as a
					' plain ellipse; both cases go to the Else branch.
					If Abs(m_Diam / 2 - m_CrownRadius) > 0.000001 And Abs(m_CrownRadius - m_KnuckleRadius) > 0.000001 Then
						' A is the sine of the angle at which knuckle meets crown, (D/2 − r)/(R −
						' r); with D = 1000, R = 900 and r = 170 it is 330/730 = 0.452, and the
						' Atan form below equals its arcsine, about 26.9 degrees. A ratio above 1
						' is clamped to 90 degrees.
						A = (m_Diam / 2 - m_KnuckleRadius) / (m_CrownRadius - m_KnuckleRadius)
						If A > 1 Then
							AngleWithVertical = 90
						Else
							AngleWithVertical = Atan(A / Sqrt(-A * A + 1))
							AngleWithVertical = AngleWithVertical * 180 / Pi
						End If

						' Unrotated layouts, and rotated ones with the front head at the top, draw
						' the bottom knuckle, the crown and the top knuckle over −90 to −α, −α to
						' α and α to 90 degrees; the rotated layout with the front head at the
						' bottom uses the mirrored angle set in the Else branch.
						If Details.Exchanger.FrontHeadAtTop Or (Not Details.Exchanger.FrontHeadAtTop And Not Details.DrawingFlags.Rotate) Then

							AngleTypeToUse = 0
							C = m_KnuckleRadius + m_Thick
							B = m_KnuckleRadius + m_Thick
							KnuckleRadDegrees = -90
							KnuckleDistanceFromCentreX = -AngleWithVertical
							CrownDistanceFromCentreX = X + m_Length + Details.xAdd
							E = -0.5 * m_Diam + m_KnuckleRadius + Details.yAdd

							DrawEllipse(AngleTypeToUse, C, B, KnuckleRadDegrees, KnuckleDistanceFromCentreX, CrownDistanceFromCentreX, E)

							AngleTypeToUse = 0
							E = m_CrownRadius + m_Thick
							CrownDistanceFromCentreX = m_CrownRadius + m_Thick
							KnuckleDistanceFromCentreX = -AngleWithVertical
							' The crown centre sits one outer crown radius behind X + Length +
							' Height, so the outer crown arc ends exactly at the head's far end.
							KnuckleRadDegrees = X + m_Height + m_Length - m_CrownRadius - m_Thick + Details.xAdd
							B = 0 + Details.yAdd

							DrawEllipse(AngleTypeToUse, E, CrownDistanceFromCentreX, KnuckleDistanceFromCentreX, AngleWithVertical, KnuckleRadDegrees, B)

							m_CrownCentreX = X + m_Height + m_Length - m_CrownRadius - m_Thick
							m_CrownCentreY = 0

							AngleTypeToUse = 0
							C = m_KnuckleRadius + m_Thick
							B = m_KnuckleRadius + m_Thick
							KnuckleRadDegrees = 90
							KnuckleDistanceFromCentreX = X + m_Length + Details.xAdd
							E = 0.5 * m_Diam - m_KnuckleRadius + Details.yAdd

							DrawEllipse(AngleTypeToUse, C, B, AngleWithVertical, KnuckleRadDegrees, KnuckleDistanceFromCentreX, E)

							m_TopKnuckleCentreX = X + m_Length
							m_TopKnuckleCentreY = 0.5 * m_Diam - m_KnuckleRadius
						Else
							AngleTypeToUse = 0
							E = m_KnuckleRadius + m_Thick
							B = m_KnuckleRadius + m_Thick
							KnuckleRadDegrees = 270
							KnuckleDistanceFromCentreX = 180 + AngleWithVertical
							CrownDistanceFromCentreX = X + m_Length + Details.xAdd
							C = -0.5 * m_Diam + m_KnuckleRadius + Details.yAdd

							DrawEllipse(AngleTypeToUse, E, B, KnuckleRadDegrees, KnuckleDistanceFromCentreX, CrownDistanceFromCentreX, C)

							' Here the crown arc centre works out to X + Length − (R − r)cos α,
							' since r·sin(90 − α) + R(1 − cos α) − R reduces to −(R − r)cos α; the
							' stored m_CrownCentreX below uses the apex-based formula instead.
							KnuckleDistanceFromCentreX = m_KnuckleRadius * Sin((90 - AngleWithVertical) * Pi / 180)
							CrownDistanceFromCentreX = m_CrownRadius * (1 - Cos((2 * AngleWithVertical) * Pi / 180 / 2))

							AngleTypeToUse = 0
							C = m_CrownRadius + m_Thick
							B = m_CrownRadius + m_Thick
							StartDegrees = 180 + AngleWithVertical
							EndDegrees = 180 - AngleWithVertical
							CentreX = X + m_Length + KnuckleDistanceFromCentreX + CrownDistanceFromCentreX - m_CrownRadius
							E = 0 + Details.yAdd

							DrawEllipse(AngleTypeToUse, C, B, StartDegrees, EndDegrees, CentreX, E)

							m_CrownCentreX = X + m_Height + m_Length - m_CrownRadius - m_Thick
							m_CrownCentreY = 0

							AngleTypeToUse = 0
							E = m_KnuckleRadius + m_Thick
							B = m_KnuckleRadius + m_Thick
							KnuckleRadDegrees = 180 - AngleWithVertical
							KnuckleDistanceFromCentreX = 90
							CrownDistanceFromCentreX = X + m_Length + Details.xAdd
							C = 0.5 * m_Diam - m_KnuckleRadius + Details.yAdd

							DrawEllipse(AngleTypeToUse, E, B, KnuckleRadDegrees, KnuckleDistanceFromCentreX, CrownDistanceFromCentreX, C)

							m_TopKnuckleCentreX = X + m_Length
							m_TopKnuckleCentreY = 0.5 * m_Diam - m_KnuckleRadius
						End If
					Else
						' Degenerate profile: a half ellipse with axial semi-axis D/4 + t and
						' radial semi-axis D/2 + t, centred at the cylinder end. DXF output passes
						' the fixed values shown in the angle slots, varying with rotation and
						' front-head placement, while other output uses −90 to 90.
						If Details.DXF And Details.DrawingFlags.Rotate Then
							If Details.Exchanger.FrontHeadAtTop Then
								AngleTypeToUse = 0
								C = 0.25 * m_Diam + m_Thick
								B = 0.5 * m_Diam + m_Thick
								KnuckleRadDegrees = -999
								KnuckleDistanceFromCentreX = -999
								CrownDistanceFromCentreX = CylinderX + Details.xAdd
								E = Details.yAdd
								DrawEllipse(AngleTypeToUse, C, B, KnuckleRadDegrees, KnuckleDistanceFromCentreX, CrownDistanceFromCentreX, E)
							Else
								AngleTypeToUse = 0
								E = 0.25 * m_Diam + m_Thick
								CrownDistanceFromCentreX = 0.5 * m_Diam + m_Thick
								KnuckleDistanceFromCentreX = 999
								KnuckleRadDegrees = 999
								B = CylinderX + Details.xAdd
								C = Details.yAdd
								DrawEllipse(AngleTypeToUse, E, CrownDistanceFromCentreX, KnuckleDistanceFromCentreX, KnuckleRadDegrees, B, C)
							End If
						ElseIf Details.DXF And Not Details.DrawingFlags.Rotate Then
							If Details.Exchanger.FrontHeadAtTop Then
								AngleTypeToUse = 0
								C = 0.25 * m_Diam + m_Thick
								B = 0.5 * m_Diam + m_Thick
								KnuckleRadDegrees = -999
								KnuckleDistanceFromCentreX = 999
								CrownDistanceFromCentreX = CylinderX + Details.xAdd
								E = Details.yAdd
								DrawEllipse(AngleTypeToUse, C, B, KnuckleRadDegrees, KnuckleDistanceFromCentreX, CrownDistanceFromCentreX, E)
							Else
								AngleTypeToUse = 0
								E = 0.25 * m_Diam + m_Thick
								CrownDistanceFromCentreX = 0.5 * m_Diam + m_Thick
								KnuckleDistanceFromCentreX = 999
								KnuckleRadDegrees = -999
								B = CylinderX + Details.xAdd
								C = Details.yAdd
								DrawEllipse(AngleTypeToUse, E, CrownDistanceFromCentreX, KnuckleDistanceFromCentreX, KnuckleRadDegrees, B, C)
							End If
						Else
							AngleTypeToUse = 0
							C = 0.25 * m_Diam + m_Thick
							B = 0.5 * m_Diam + m_Thick
							KnuckleRadDegrees = -90
							KnuckleDistanceFromCentreX = 90
							CrownDistanceFromCentreX = CylinderX + Details.xAdd
							E = Details.yAdd
							DrawEllipse(AngleTypeToUse, C, B, KnuckleRadDegrees, KnuckleDistanceFromCentreX, CrownDistanceFromCentreX, E)
						End If
					End If
				Else
					' Type 2 is one arc of radius D/2 + t centred at the end of the straight part,
					' so its outer apex lies D/2 + t beyond it.
					If m_DishedHeadType = 2 Then
						DrawLine(RearHeadEnd, YStart, CylinderX, CylinderY)
						AngleTypeToUse = 0
						C = 0.5 * m_Diam + m_Thick
						B = 0.5 * m_Diam + m_Thick
						KnuckleRadDegrees = -90
						KnuckleDistanceFromCentreX = 90
						CrownDistanceFromCentreX = CylinderX + Details.xAdd
						E = Details.yAdd
						DrawEllipse(AngleTypeToUse, C, B, KnuckleRadDegrees, KnuckleDistanceFromCentreX, CrownDistanceFromCentreX, E)
						m_CrownCentreX = CylinderX
						m_CrownCentreY = 0
					End If
				End If
			End If
			' Top straight edge, drawn back from X + Length to X; with drawing type 2 and a fill
			' colour, the whole straight band between the outer surfaces is filled as a box.
			If Not m_FlatHead Then
				RearHeadEnd = X + m_Length
				YStart = 0.5 * m_Diam + m_Thick
				CylinderX = RearHeadEnd - m_Length
				CylinderY = YStart
				DrawLine(RearHeadEnd, YStart, CylinderX, CylinderY)
				If Details.Drawing.drawingType = 2 And Details.Drawing.FillColour <> "" Then
					Details.Drawing.DrawBoxFilled(CylinderX, -YStart, RearHeadEnd, CylinderY)
				End If
				' The envelope spans X to X + Height + Length at the outer diameter and records
				' height, volume and weight, which is why Draw refreshes those first.
				If AddEnvelope Then
					AddDetailsToEnvelope(Details.colEnv, CylinderX, CylinderX + m_Height + m_Length, 0.5 * m_Diam + m_Thick, -0.5 * m_Diam - m_Thick, m_Identification, m_Diam + 2 * m_Thick, m_Height, m_Volume, m_Weight, "", m_ComponentName)
				End If
				X = CylinderX + m_Height + m_Length
			Else
				' RearHeadEnd still equals the incoming X here, so a flat plate is recorded from X
				' − FlatHeadWidth to X and X is left where it was.
				RearHeadEnd = RearHeadEnd - m_FlatHeadWidth
				CylinderX = RearHeadEnd + m_FlatHeadWidth
				If AddEnvelope Then
					AddDetailsToEnvelope(Details.colEnv, RearHeadEnd, CylinderX, 0.5 * m_Diam + m_Thick, -0.5 * m_Diam - m_Thick, m_Identification, m_Diam + 2 * m_Thick, m_FlatHeadWidth, m_Volume, m_Weight, "", m_ComponentName)
				End If
				X = CylinderX
			End If
		Else
			' Simplified profile: axial semi-axis D/4 + t, or D/8 + t for a negative Length, while
			' X moves to X + Length + D/4 + t in either case. A flat plate leaves X unchanged, and
			' this branch records no envelope.
			RearHeadEnd = X
			YStart = -(0.5 * m_Diam + m_Thick)
			CylinderX = RearHeadEnd + m_Length
			CylinderY = YStart
			If m_FlatHead Then
				DrawBox(RearHeadEnd, m_FlatHeadWidth, m_Diam + 2 * m_Thick)
			Else
				DrawLine(RearHeadEnd, YStart, CylinderX, CylinderY)
				KnuckleRadius = 0.25 * m_Diam + m_Thick
				If m_Length < 0 Then
					KnuckleRadius = 0.125 * m_Diam + m_Thick
				End If
				CrownRadius = 0.5 * m_Diam + m_Thick
				AngleTypeToUse = 0
				B = CrownRadius
				C = KnuckleRadius
				KnuckleRadDegrees = -90
				KnuckleDistanceFromCentreX = 90
				CrownDistanceFromCentreX = CylinderX + Details.xAdd
				E = 0 + Details.yAdd
				DrawEllipse(AngleTypeToUse, C, B, KnuckleRadDegrees, KnuckleDistanceFromCentreX, CrownDistanceFromCentreX, E)
			End If

			If Not m_FlatHead Then
				RearHeadEnd = X + m_Length
				YStart = 0.5 * m_Diam + m_Thick
				CylinderX = RearHeadEnd - m_Length
				CylinderY = YStart
				DrawLine(RearHeadEnd, YStart, CylinderX, CylinderY)
				X = RearHeadEnd + 0.25 * m_Diam + m_Thick
				If Details.Drawing.drawingType = 2 And Details.Drawing.FillColour <> "" Then
					Details.Drawing.DrawBoxFilled(CylinderX, -YStart, RearHeadEnd, CylinderY)
				End If
			Else
				X = RearHeadEnd
			End If
		End If

		' Fill seed point: X − FlatHeadWidth/2 for a flat plate, or X − Length for a dish, using X
		' after it has been advanced.
		If m_Filled Then
			If m_FlatHead Then
				AddFillDetails(X - 0.5 * m_FlatHeadWidth, 0, m_FillColour)
			Else
				AddFillDetails(X - m_Length, 0, m_FillColour)
			End If
		End If

	End Function
	
	''' <summary>
	''' Draws a head whose dish comes first, with its apex at X, followed by the straight part, and
	''' moves X past both. It mirrors DrawDishAtRearHeadEnd, with the crown and knuckle arcs set at
	''' angles around 180 degrees instead of around 0.
	''' </summary>
	Private Function DrawDishAtStationaryHeadEnd(ByRef X As Single, ByRef Y As Single, Optional ByRef AddEnvelope As Boolean = True) As Integer

		Dim KnuckleRadius, YStart As Single
		Dim AngleWithVertical As Single
		Dim CylinderX, CylinderY, A, B As Single
		Dim KnuckleDistanceFromCentreX, CrownDistanceFromCentreX As Single
		Dim C, ThirdY, FourthY As Single
		Dim AngleTypeToUse As Short
		Dim KnuckleRadDegrees As Single
		Dim DishEnd, KnuckleRad As Single
		Dim StartDegrees, EndDegrees As Single

		If Details.DrawingFlags.Mechanical Then

			' CylinderX starts as the far end X + Height + Length and YStart as the joint X +
			' Height; despite its name, YStart is an x position.
			CylinderX = X + m_Height + m_Length
			CylinderY = Y + 0.5 * m_Diam + m_Thick
			YStart = CylinderX - m_Length
			A = CylinderY

			If m_FlatHead Then
				CylinderX = CylinderX - m_FlatHeadWidth
				DrawBox(CylinderX, m_FlatHeadWidth, m_Diam + 2 * m_Thick)
			Else
				If m_DishedHeadType = 1 Or m_DishedHeadType = 0 Or m_DishedHeadType = 3 Or m_DishedHeadType = 4 Then
					DrawLine(CylinderX, CylinderY, YStart, A)
					If Abs(m_Diam / 2 - m_CrownRadius) > 0.000001 And Abs(m_CrownRadius - m_KnuckleRadius) > 0.000001 Then
						' CylinderX is reused for the knuckle-crown sine ratio, with the same
						' formula and 90 degree clamp as in DrawDishAtRearHeadEnd.
						CylinderX = (m_Diam / 2 - m_KnuckleRadius) / (m_CrownRadius - m_KnuckleRadius)
						If CylinderX > 1 Then
							AngleWithVertical = 90
						Else
							AngleWithVertical = Atan(CylinderX / Sqrt(-CylinderX * CylinderX + 1))
							AngleWithVertical = AngleWithVertical * 180 / Pi
						End If

						' Unrotated or front-head-at-top layouts draw the top knuckle from 90 to
						' 180 − α, the crown from 180 − α to 180 + α centred at X + R + t so its
						' outer apex touches X, and the bottom knuckle from 180 + α to 270; the
						' Else branch uses the mirrored set.
						If Details.Exchanger.FrontHeadAtTop Or (Not Details.Exchanger.FrontHeadAtTop And Not Details.DrawingFlags.Rotate) Then
							AngleTypeToUse = 0
							KnuckleRad = m_KnuckleRadius + m_Thick
							B = m_KnuckleRadius + m_Thick
							KnuckleRadDegrees = 90
							ThirdY = 180 - AngleWithVertical
							FourthY = m_Height + X
							KnuckleRadius = 0.5 * m_Diam - m_KnuckleRadius

							DrawEllipse(AngleTypeToUse, KnuckleRad, B, KnuckleRadDegrees, ThirdY, FourthY, KnuckleRadius)

							m_TopKnuckleCentreX = m_Height + X
							m_TopKnuckleCentreY = 0.5 * m_Diam - m_KnuckleRadius
							AngleTypeToUse = 0
							KnuckleRadius = m_CrownRadius + m_Thick
							FourthY = m_CrownRadius + m_Thick
							ThirdY = 180 - AngleWithVertical
							KnuckleRadDegrees = 180 + AngleWithVertical
							B = m_CrownRadius + m_Thick + X
							KnuckleRad = 0

							DrawEllipse(AngleTypeToUse, KnuckleRadius, FourthY, ThirdY, KnuckleRadDegrees, B, KnuckleRad)

							m_CrownCentreX = m_CrownRadius + m_Thick + X
							m_CrownCentreY = 0
							AngleTypeToUse = 0
							KnuckleRad = m_KnuckleRadius + m_Thick
							B = m_KnuckleRadius + m_Thick
							KnuckleRadDegrees = 180 + AngleWithVertical
							ThirdY = 270
							FourthY = m_Height + X
							KnuckleRadius = -0.5 * m_Diam + 1 * m_KnuckleRadius

							DrawEllipse(AngleTypeToUse, KnuckleRad, B, KnuckleRadDegrees, ThirdY, FourthY, KnuckleRadius)
						Else
							AngleTypeToUse = 0
							KnuckleRadius = m_KnuckleRadius + m_Thick
							FourthY = m_KnuckleRadius + m_Thick
							ThirdY = 360 - AngleWithVertical
							KnuckleRadDegrees = 270
							B = m_Height + X
							KnuckleRad = -0.5 * m_Diam + m_KnuckleRadius

							DrawEllipse(AngleTypeToUse, KnuckleRadius, FourthY, ThirdY, KnuckleRadDegrees, B, KnuckleRad)

							m_TopKnuckleCentreX = m_Height + X
							m_TopKnuckleCentreY = 0.5 * m_Diam - m_KnuckleRadius
							KnuckleDistanceFromCentreX = m_KnuckleRadius * Sin((90 - AngleWithVertical) * Pi / 180)
							CrownDistanceFromCentreX = m_CrownRadius * (1 - Cos((2 * AngleWithVertical) * Pi / 180 / 2))
							AngleTypeToUse = 0
							KnuckleRad = m_CrownRadius + m_Thick
							B = m_CrownRadius + m_Thick
							' 270 + α + 90 and 270 − α + 90 are 360 + α and 360 − α; the crown
							' centre computed next reduces to X + Height + (R − r)cos α.
							ThirdY = 270 + AngleWithVertical + 90
							FourthY = 270 - AngleWithVertical + 90
							KnuckleRadius = m_Height - KnuckleDistanceFromCentreX - CrownDistanceFromCentreX + m_CrownRadius + X
							C = 0

							DrawEllipse(AngleTypeToUse, KnuckleRad, B, ThirdY, FourthY, KnuckleRadius, C)

							m_CrownCentreX = m_CrownRadius + m_Thick + X
							m_CrownCentreY = 0
							AngleTypeToUse = 0
							C = m_KnuckleRadius + m_Thick
							FourthY = m_KnuckleRadius + m_Thick
							ThirdY = 90
							KnuckleRadDegrees = 360 + AngleWithVertical
							KnuckleRadius = m_Height + X
							KnuckleRad = 0.5 * m_Diam - 1 * m_KnuckleRadius

							DrawEllipse(AngleTypeToUse, C, FourthY, ThirdY, KnuckleRadDegrees, KnuckleRadius, KnuckleRad)
						End If
					Else
						' Degenerate profile: a half ellipse from 90 to 270 centred at the joint X
						' + Height and y = 0, with fixed DXF values in place of the angles as in
						' the rear-end helper.
						If Details.DXF And Details.DrawingFlags.Rotate Then
							If Details.Exchanger.FrontHeadAtTop Then
								AngleTypeToUse = 0
								KnuckleRad = 0.25 * m_Diam + m_Thick
								B = 0.5 * m_Diam + m_Thick
								KnuckleRadDegrees = 999
								ThirdY = 999
								FourthY = 0
								DrawEllipse(AngleTypeToUse, KnuckleRad, B, KnuckleRadDegrees, ThirdY, YStart, FourthY)
							Else
								AngleTypeToUse = 0
								FourthY = 0.25 * m_Diam + m_Thick
								ThirdY = 0.5 * m_Diam + m_Thick
								KnuckleRadDegrees = -999
								B = -999
								KnuckleRad = 0
								DrawEllipse(AngleTypeToUse, FourthY, ThirdY, KnuckleRadDegrees, B, YStart, KnuckleRad)
							End If
						ElseIf Details.DXF And Not Details.DrawingFlags.Rotate Then
							If Details.Exchanger.FrontHeadAtTop Then
								AngleTypeToUse = 0
								KnuckleRad = 0.25 * m_Diam + m_Thick
								B = 0.5 * m_Diam + m_Thick
								KnuckleRadDegrees = 999
								ThirdY = -999
								FourthY = 0
								DrawEllipse(AngleTypeToUse, KnuckleRad, B, KnuckleRadDegrees, ThirdY, YStart, FourthY)
							Else
								AngleTypeToUse = 0
								FourthY = 0.25 * m_Diam + m_Thick
								ThirdY = 0.5 * m_Diam + m_Thick
								KnuckleRadDegrees = -999
								B = 999
								KnuckleRad = 0
								DrawEllipse(AngleTypeToUse, FourthY, ThirdY, KnuckleRadDegrees, B, YStart, KnuckleRad)
							End If
						Else
							AngleTypeToUse = 0
							KnuckleRad = 0.25 * m_Diam + m_Thick
							B = 0.5 * m_Diam + m_Thick
							KnuckleRadDegrees = 90
							ThirdY = 270
							FourthY = 0
							DrawEllipse(AngleTypeToUse, KnuckleRad, B, KnuckleRadDegrees, ThirdY, YStart, FourthY)
						End If
					End If
				Else
					' Hemispherical arc centred at the joint; the local KnuckleRadius is not
					' assigned on this path, so the stored crown centre y is 0.
					If m_DishedHeadType = 2 Then
						DrawLine(CylinderX, CylinderY, YStart, A)
						AngleTypeToUse = 0
						FourthY = 0.5 * m_Diam + m_Thick
						ThirdY = 0.5 * m_Diam + m_Thick
						KnuckleRadDegrees = 90
						B = 270
						KnuckleRad = 0
						DrawEllipse(AngleTypeToUse, FourthY, ThirdY, KnuckleRadDegrees, B, YStart, KnuckleRad)
						m_CrownCentreX = YStart
						m_CrownCentreY = KnuckleRadius
					End If
				End If
			End If
			' Bottom straight edge from the joint to the far end at y = −(D/2 + t), drawn without
			' the Y offset that the top edge uses.
			CylinderX = m_Height + X
			CylinderY = -(0.5 * m_Diam + m_Thick)
			YStart = m_Height + m_Length + X
			A = CylinderY
			If Not m_FlatHead Then
				DrawLine(CylinderX, CylinderY, YStart, A)
				If Details.Drawing.drawingType = 2 And Details.Drawing.FillColour <> "" Then
					Details.Drawing.DrawBoxFilled(CylinderX, CylinderY, YStart, -A)
				End If
				' The envelope spans X to X + Height + Length; a flat plate is recorded from X to
				' X + Height with FlatHeadWidth as its size, and X then advances by Height only.
				If AddEnvelope Then
					AddDetailsToEnvelope(Details.colEnv, X, X + m_Height + m_Length, Y + 0.5 * m_Diam + m_Thick, Y - 0.5 * m_Diam - m_Thick, m_Identification, m_Diam + 2 * m_Thick, m_Height, m_Volume, m_Weight, "", m_ComponentName)
				End If
				X = X + m_Height + m_Length
			Else
				If AddEnvelope Then
					AddDetailsToEnvelope(Details.colEnv, X, X + m_Height, Y + 0.5 * m_Diam + m_Thick, Y - 0.5 * m_Diam - m_Thick, m_Identification, m_Diam + 2 * m_Thick, m_FlatHeadWidth, m_Volume, m_Weight, "", m_ComponentName)
				End If
				X = X + m_Height
			End If
		Else

			' Simplified layout with a dish depth of D/4 + t ahead of the straight part, so
			' CylinderX is the far end and YStart the joint.
			CylinderX = X + m_Thick + 0.25 * m_Diam + m_Length
			CylinderY = 0.5 * m_Diam + m_Thick
			YStart = CylinderX - m_Length
			A = CylinderY

			' D and M shells use a full-radius arc trimmed by the stored angle tangent: with
			' tangent 0.5, atan is 26.57 degrees and the arc runs from 116.57 to 243.43. Its
			' centre x is t + D/2 with no X term, and no straight edge is drawn.
			If Details.Exchanger.ShellType = "D" Or Details.Exchanger.ShellType = "M" Then
				StartDegrees = 90 + Atan(m_AngleTangent) * 180 / Pi
				EndDegrees = 270 - Atan(m_AngleTangent) * 180 / Pi
				KnuckleRadius = 0.5 * m_Diam + m_Thick
				KnuckleRad = 0.5 * m_Diam + m_Thick
				YStart = m_Thick + 0.5 * m_Diam
			Else
				If Not m_FlatHead Then
					DrawLine(CylinderX, CylinderY, YStart, A)
					StartDegrees = 90
					EndDegrees = 270
					KnuckleRadius = 0.25 * m_Diam + m_Thick
					KnuckleRad = 0.5 * m_Diam + m_Thick
				End If
			End If

			If m_FlatHead Then
				CylinderX = CylinderX - m_FlatHeadWidth
				DrawBox(CylinderX, m_FlatHeadWidth, m_Diam + 2 * m_Thick)
				YStart = CylinderX
			Else
				AngleTypeToUse = 0
				KnuckleRadDegrees = 0
				DrawEllipse(AngleTypeToUse, KnuckleRadius, KnuckleRad, StartDegrees, EndDegrees, YStart, KnuckleRadDegrees)
			End If

			' For other shells, the bottom straight edge runs from D/4 + t to that value plus
			' Length, and X is set to that end; these positions do not include the incoming X. For
			' D and M shells X becomes t + D/2, and for a flat head the plate's start.
			If Details.Exchanger.ShellType <> "D" And Details.Exchanger.ShellType <> "M" And Not m_FlatHead Then
				CylinderX = 0.25 * m_Diam + m_Thick
				CylinderY = (0.5 * m_Diam + m_Thick) * 1.2
				YStart = CylinderX
				A = -CylinderY

				CylinderX = 0.25 * m_Diam + m_Thick
				CylinderY = -(0.5 * m_Diam + m_Thick)
				YStart = CylinderX + m_Length
				A = CylinderY

				DrawLine(CylinderX, CylinderY, YStart, A)

				If Details.Drawing.drawingType = 2 And Details.Drawing.FillColour <> "" Then
					Details.Drawing.DrawBoxFilled(CylinderX, CylinderY, YStart, -A)
				End If
			End If

			X = YStart

		End If

		' Only a flat plate gets a fill seed here, at CylinderX − FlatHeadWidth/2.
		If m_Filled Then
			If m_FlatHead Then
				AddFillDetails(CylinderX - 0.5 * m_FlatHeadWidth, 0, m_FillColour)
			End If
		End If

	End Function

	''' <summary>
	''' Copies the saved dimensions back and turns symbol labels off; it relies on
	''' UseDefaultDimensions having run first, otherwise it writes zeros or older saved values.
	''' m_Height is neither saved nor reset, so a height computed while the sample dimensions were
	''' active stays cached.
	''' </summary>
	Private Function ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

		m_UseDefaultData = False

		m_Thick = m_SaveThick
		m_Diam = m_SaveDiam
		m_Length = m_SaveLength
		m_CrownRadius = m_SaveCrownRadius
		m_KnuckleRadius = m_SaveKnuckleRadius
		ISPComponent_RestoreDimensions = 0

	End Function
	
	''' <summary>
	''' Saves the real dimensions and substitutes a fixed sample (thickness 10, diameter 1000,
	''' length 50, crown 900, knuckle 170), with m_UseDefaultData making Draw show symbols instead
	''' of these numbers. Calling it twice without RestoreDimensions in between saves the sample
	''' values over the real ones.
	''' </summary>
	Private Function ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

		m_UseDefaultData = True

		m_SaveThick = m_Thick
		m_SaveDiam = m_Diam
		m_SaveLength = m_Length
		m_SaveCrownRadius = m_CrownRadius
		m_SaveKnuckleRadius = m_KnuckleRadius

		m_Thick = 10
		m_Diam = 1000
		m_Length = 50
		m_CrownRadius = 900
		m_KnuckleRadius = 170

		' For type 2 the crown radius becomes half the diameter, 500, matching the single-arc
		' profile.
		If m_DishedHeadType = 2 Then
			m_CrownRadius = 500
		End If

		ISPComponent_UseDefaultDimensions = 0

	End Function

	''' <summary>
	''' Hands itself to DrawComponent as an _ISPComponent; the function never assigns a return
	''' value, so it returns 0.
	''' </summary>
	Private Function ISPDraw_Draw() As Integer Implements _ISPDraw.Draw

		Dim Component As _ISPComponent
		Component = Me
		DrawComponent(Component)

	End Function
	
	''' <summary>
	''' Picks the outer-surface curve that passes height Y, then solves the ellipse equation for x:
	''' offset = minor × √(1 − ((Y − centreY)/major)²), subtracted from or added to the curve centre
	''' according to LeftOfCentre. Positions are relative to the head's own start, with no drawing
	''' offset.
	''' </summary>
	Friend Function FindXCoordinateFromY(ByRef Y As Single, ByRef LeftOfCentre As Boolean) As Single

		' Returns the x coordinate within the circle and at a particular y coordinate

		Dim RequiredCircleMinorRadius As Single
		Dim RequiredCircleMajorRadius As Single
		Dim RequiredCircleCentreX As Single
		Dim RequiredCircleCentreY As Single = 0.0#
		Dim RelativePosition As Single
		Dim XCoordinateOfPoint As Single

		If Details.DrawingFlags.Mechanical Then
			If m_FlatHead Then
				RequiredCircleMinorRadius = 0.0#
				RequiredCircleMajorRadius = 0.0#
				RequiredCircleCentreX = 0.0#
			Else
				' With the crown radius equal to the knuckle radius, the simplified D/4 ellipse is
				' used. Otherwise, an |Y| above D/2 − r falls on a knuckle circle centred at ±(D/2
				' − r), and anything nearer the axis falls on the crown circle. Types other than 0
				' to 4 leave all radii zero.
				If m_DishedHeadType = 1 Or m_DishedHeadType = 0 Or m_DishedHeadType = 3 Or m_DishedHeadType = 4 Then
					If Math.Abs(m_CrownRadius - m_KnuckleRadius) <= 0.000001 Then
						RequiredCircleMinorRadius = 0.25 * m_Diam + m_Thick
						RequiredCircleMajorRadius = 0.5 * m_Diam + m_Thick

						If m_DishAtRearHeadEnd Then
							RequiredCircleCentreX = m_Length
						Else
							RequiredCircleCentreX = m_Thick + 0.25 * m_Diam
						End If

					Else
						' Example with D = 1000, t = 10, R = 900 and r = 170 at the rear end: Y =
						' 400 exceeds 330, so the knuckle circle of radius 180 centred at (50,
						' 330) gives 180 × √(1 − (70/180)²) ≈ 165.8, and x ≈ 215.8 on the right of
						' centre.
						If Math.Abs(Y) > 0.5 * m_Diam - m_KnuckleRadius Then
							RequiredCircleMinorRadius = m_KnuckleRadius + m_Thick
							RequiredCircleMajorRadius = m_KnuckleRadius + m_Thick

							If m_DishAtRearHeadEnd Then
								RequiredCircleCentreX = m_Length
							Else
								RequiredCircleCentreX = m_Height
							End If

							RequiredCircleCentreY = 0.5 * m_Diam - m_KnuckleRadius
							If Y < 0 Then RequiredCircleCentreY = -RequiredCircleCentreY
						Else
							' A Y of 100 uses the crown circle of radius 910 instead: 910 × √(1 −
							' (100/910)²) ≈ 904.5 from its centre.
							RequiredCircleMinorRadius = m_CrownRadius + m_Thick
							RequiredCircleMajorRadius = m_CrownRadius + m_Thick

							If m_DishAtRearHeadEnd Then
								RequiredCircleCentreX = m_Height + m_Length - m_CrownRadius - m_Thick
							Else
								RequiredCircleCentreX = m_CrownRadius + m_Thick
							End If

						End If
					End If
				Else
					If m_DishedHeadType = 2 Then
						RequiredCircleMinorRadius = 0.5 * m_Diam + m_Thick
						RequiredCircleMajorRadius = 0.5 * m_Diam + m_Thick

						If m_DishAtRearHeadEnd Then
							RequiredCircleCentreX = m_Length
						Else
							RequiredCircleCentreX = m_Height
						End If

					End If
				End If
			End If
		Else
			' The non-mechanical curves follow the simplified drawing: a circle of radius D/2 + t
			' for D and M shells, otherwise the D/4 (or D/8 for a negative Length) half ellipse.
			If Details.Exchanger.ShellType = "D" Or Details.Exchanger.ShellType = "M" Then
				RequiredCircleMinorRadius = 0.5 * m_Diam + m_Thick
				RequiredCircleMajorRadius = 0.5 * m_Diam + m_Thick
				RequiredCircleCentreX = m_Thick + 0.5 * m_Diam
			Else
				If Not m_FlatHead Then
					RequiredCircleMinorRadius = 0.25 * m_Diam + m_Thick
					If m_Length < 0 Then
						RequiredCircleMinorRadius = 0.125 * m_Diam + m_Thick
					End If

					RequiredCircleMajorRadius = 0.5 * m_Diam + m_Thick

					If m_DishAtRearHeadEnd Then
						RequiredCircleCentreX = m_Length
					Else
						RequiredCircleCentreX = m_Thick + 0.25 * m_Diam
					End If

				Else
					RequiredCircleMinorRadius = 0.0#
					RequiredCircleMajorRadius = 0.0#
					RequiredCircleCentreX = 0.0#
				End If
			End If
		End If

		' Zero radii, from a flat head or an unlisted type, return 0. A Y exactly at centreY +
		' major also returns 0 rather than the centre x, and a Y beyond the curve's span makes
		' Math.Sqrt return NaN.
		If Math.Abs(RequiredCircleMinorRadius) > 0.000001 And Math.Abs(RequiredCircleMajorRadius) > 0.000001 Then
			If (Math.Abs(Y - RequiredCircleCentreY - RequiredCircleMajorRadius)) > 0.000001 Then
				RelativePosition = (Y - RequiredCircleCentreY) / RequiredCircleMajorRadius
				XCoordinateOfPoint = RequiredCircleMinorRadius * Math.Sqrt(1 - RelativePosition ^ 2)

				If LeftOfCentre Then
					XCoordinateOfPoint = RequiredCircleCentreX - XCoordinateOfPoint
				Else
					XCoordinateOfPoint = RequiredCircleCentreX + XCoordinateOfPoint
				End If
			Else
				XCoordinateOfPoint = 0
			End If
		Else
			XCoordinateOfPoint = 0
		End If

		Return XCoordinateOfPoint

	End Function
End Class
