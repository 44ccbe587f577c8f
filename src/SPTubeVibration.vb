''' <summary>
''' Holds one tube line's position and its vibration and resonance flags for drawing, and exposes
''' them through _ISPDrawSpecial. Both indicators always hold a value from 1 to 3: the constructor
''' sets each to 1 through Class_Initialize, and their setters replace any value outside that range
''' with 1. Of the interface members, only Highlight keeps what is set; FillColour and Filled ignore
''' the values set and return Nothing, which reads as 0 and False. The number, index and coordinate
''' properties store whatever they are given, with no range check.
''' </summary>
Friend Class SPTubeVibration
	Implements _ISPDrawSpecial


	Private m_TubelineNumber As Short
	Private m_TubelineIndex As Short
	Private m_VibrationTubeIndex As Short
	Private m_VibrationIndicator As Short
	Private m_ResonanceIndicator As Short
	Private m_TubelineX As Double
	Private m_TubelineY As Double
	Private m_Highlight As Boolean

	Public Property TubelineNumber() As Short
		Set(ByVal value As Short)
			m_TubelineNumber = value
		End Set
		Get
			TubelineNumber = m_TubelineNumber
		End Get
	End Property

	Public Property TubelineIndex() As Short
		Set(ByVal value As Short)
			m_TubelineIndex = value
		End Set
		Get
			TubelineIndex = m_TubelineIndex
		End Get
	End Property

	Public Property VibrationTubeIndex() As Short
		Set(ByVal value As Short)
			m_VibrationTubeIndex = value
		End Set
		Get
			VibrationTubeIndex = m_VibrationTubeIndex
		End Get
	End Property


	Public Property VibrationIndicator() As Short
		Set(ByVal value As Short)
			' Both comparisons are evaluated because And does not short-circuit, but the result is
			' the same: 2 is stored as 2, while 0, 4 or -1 all become 1.
			If value >= 1 And value <= 3 Then m_VibrationIndicator = value Else m_VibrationIndicator = 1
		End Set
		Get
			VibrationIndicator = m_VibrationIndicator
		End Get
	End Property

	Public Property ResonanceIndicator() As Short
		Set(ByVal value As Short)
			If value >= 1 And value <= 3 Then m_ResonanceIndicator = value Else m_ResonanceIndicator = 1
		End Set
		Get
			ResonanceIndicator = m_ResonanceIndicator
		End Get
	End Property

	Public Property TubelineX() As Double
		Set(ByVal value As Double)
			m_TubelineX = value
		End Set
		Get
			TubelineX = m_TubelineX
		End Get
	End Property

	Public Property TubelineY() As Double
		Set(ByVal value As Double)
			m_TubelineY = value
		End Set
		Get
			TubelineY = m_TubelineY
		End Get
	End Property

	'===============================================================================
	'Drawing properties
	'===============================================================================
	Private Property _ISPDrawSpecial_FillColour() As Integer Implements _ISPDrawSpecial.FillColour
		Set(ByVal Value As Integer)
		End Set
		Get
			Return Nothing
		End Get
	End Property

	Private Property _ISPDrawSpecial_Filled() As Boolean Implements _ISPDrawSpecial.Filled
		Set(ByVal Value As Boolean)
		End Set
		Get
			Return Nothing
		End Get
	End Property

	Private Property _ISPDrawSpecial_Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
		Set(ByVal Value As Boolean)
			m_Highlight = Value
		End Set

		Get
			Return m_Highlight
		End Get
	End Property

	Private Sub Class_Initialize()
		m_ResonanceIndicator = 1
		m_VibrationIndicator = 1
	End Sub

	Public Sub New()
		MyBase.New()


		' Without this call both indicators would start at 0, a value their setters can never
		' produce.
		Class_Initialize()

	End Sub
End Class
