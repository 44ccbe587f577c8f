''' <summary>
''' Plain holder for one flange's dimensions. Setters store values as given, with no range or unit
''' check, and every field reads 0 (or Nothing for the string) until it is set.
''' </summary>
<System.Runtime.InteropServices.ProgId("FlangeProperties_NET.FlangeProperties")> Public Class FlangeProperties

    Private m_FlangeType As mEnums.eFlangeType ' Use to store flange type
    Private m_FlangeTypeIdentifier As mEnums.eFlangeType ' Use to identify flange type
    Private m_FlangeTypeString As String ' Use to store flange type
    Private m_InsideDiameter As Single ' Use to store Inside Diameter
    Private m_Diameter As Single ' Use to store Diameter
    Private m_Width As Single ' Use to store Width
    Private m_BoltCircleDiameter As Single 'Use to store bolt circle diameter
    Private m_BoltHoleDiameter As Single 'Use to store bolt dole diameter    
    Private m_GasketFacingType As mEnums.eGasketFacingType 'Use to store gasket facing type
    Private m_GasketFacingDepth As Single 'Use to store gasket facing depth
    Private m_LargeEndThickness As Single 'Use to store large end thickness
    Private m_SmallEndThickness As Single 'Use to store small end thickness
    Private m_HubLength As Single 'Use to store hub length
    Private m_HubLandLength As Single 'Use to store land length
    Private m_LapFlangeThickness As Single 'Use to store lap flange thickness
    Private m_WeldSetInDistance As Single 'Use to store the set in distance from the unwelded end to the first
    Private m_NumberOfBolts As Short 'Use to store number of bolts
    Private m_GasketInsideDiameter As Single 'Use to store gasket insidediameter
    Private m_GasketDiameter As Single 'Use to store gasket diameter
    Private m_LapFlangeInsideDiameter As Single 'Use to store lap flange insidediameter
    Private m_LapFlangeDiameter As Single 'Use to store lap flange diameter
    Private m_WeldInsideLegLength As Single 'Use to store weld inside leg length
    Private m_WeldOutsideLegLength As Single 'Use to store weld outside leg length
    Private m_HubToFlangeRingRadius As Single 'Use to store hub to flange ring radius
    Private m_LargeEndHubDiameter As Single 'Use to store large end hub diameter
    Private m_NPS As Short ' Use to store Nominal Pipe Size (inches)
    Private m_Rating As Short ' Use to store Pressure Class
    ''' <summary>
    ''' Exposed as Short but stored in an eFlangeType field. A Short outside the enum's members is
    ''' still stored without complaint.
    ''' </summary>
    Public Property FlangeType() As Short
        Get
            FlangeType = m_FlangeType
        End Get
        Set(ByVal Value As Short)
            m_FlangeType = Value
            ' FlangeTypeIdentifier is read-only, so this line is the only place it changes.
            ' Removing it would leave FlangeTypeIdentifier at 0 whatever FlangeType is set to.
            m_FlangeTypeIdentifier = Value
        End Set
    End Property
    Public Property InsideDiameter() As Single
        Get
            InsideDiameter = m_InsideDiameter
        End Get
        Set(ByVal Value As Single)
            m_InsideDiameter = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by m_Diameter, so OutsideDiameter and the field name refer to the same value.
    ''' </summary>
    Public Property OutsideDiameter() As Single
        Get
            OutsideDiameter = m_Diameter
        End Get
        Set(ByVal Value As Single)
            m_Diameter = Value
        End Set
    End Property
    ''' <summary>
    ''' Backed by m_Width. EdgeThickness is the only public name for that field.
    ''' </summary>
    Public Property EdgeThickness() As Single
        Get
            EdgeThickness = m_Width
        End Get
        Set(ByVal Value As Single)
            m_Width = Value
        End Set
    End Property
    Public Property BoltCircleDiameter() As Single
        Get
            BoltCircleDiameter = m_BoltCircleDiameter
        End Get
        Set(ByVal Value As Single)
            m_BoltCircleDiameter = Value
        End Set
    End Property
    Public Property BoltHoleDiameter() As Single
        Get
            BoltHoleDiameter = m_BoltHoleDiameter
        End Get
        Set(ByVal Value As Single)
            m_BoltHoleDiameter = Value
        End Set
    End Property
    Public Property GasketFacingDepth() As Single
        Get
            GasketFacingDepth = m_GasketFacingDepth
        End Get
        Set(ByVal Value As Single)
            m_GasketFacingDepth = Value
        End Set
    End Property
    ''' <summary>
    ''' The Short is stored in an eGasketFacingType field with no check that it names a member of
    ''' the enum.
    ''' </summary>
    Public Property GasketFacingType() As Short
        Get
            GasketFacingType = m_GasketFacingType
        End Get
        Set(ByVal Value As Short)
            m_GasketFacingType = Value
        End Set
    End Property
    Public Property SmallEndThickness() As Single
        Get
            SmallEndThickness = m_SmallEndThickness
        End Get
        Set(ByVal Value As Single)
            m_SmallEndThickness = Value
        End Set
    End Property
    Public Property LargeEndThickness() As Single
        Get
            LargeEndThickness = m_LargeEndThickness
        End Get
        Set(ByVal Value As Single)
            m_LargeEndThickness = Value
        End Set
    End Property
    Public Property HubLength() As Single
        Get
            HubLength = m_HubLength
        End Get
        Set(ByVal Value As Single)
            m_HubLength = Value
        End Set
    End Property
    Public Property HubLandLength() As Single
        Get
            HubLandLength = m_HubLandLength
        End Get
        Set(ByVal Value As Single)
            m_HubLandLength = Value
        End Set
    End Property
    Public Property WeldSetInDistance() As Single
        Get
            WeldSetInDistance = m_WeldSetInDistance
        End Get
        Set(ByVal Value As Single)
            m_WeldSetInDistance = Value
        End Set
    End Property
    Public Property LapFlangeThickness() As Single
        Get
            LapFlangeThickness = m_LapFlangeThickness
        End Get
        Set(ByVal Value As Single)
            m_LapFlangeThickness = Value
        End Set
    End Property
    ''' <summary>
    ''' Short, so the count ranges up to 32767 and negative values are accepted.
    ''' </summary>
    Public Property NumberOfBolts() As Short
        Get
            NumberOfBolts = m_NumberOfBolts
        End Get
        Set(ByVal Value As Short)
            m_NumberOfBolts = Value
        End Set
    End Property
    Public Property GasketInsideDiameter() As Single
        Get
            GasketInsideDiameter = m_GasketInsideDiameter
        End Get
        Set(ByVal Value As Single)
            m_GasketInsideDiameter = Value
        End Set
    End Property
    Public Property GasketDiameter() As Single
        Get
            GasketDiameter = m_GasketDiameter
        End Get
        Set(ByVal Value As Single)
            m_GasketDiameter = Value
        End Set
    End Property
    Public Property LapFlangeInsideDiameter() As Single
        Get
            LapFlangeInsideDiameter = m_LapFlangeInsideDiameter
        End Get
        Set(ByVal Value As Single)
            m_LapFlangeInsideDiameter = Value
        End Set
    End Property
    Public Property LapFlangeDiameter() As Single
        Get
            LapFlangeDiameter = m_LapFlangeDiameter
        End Get
        Set(ByVal Value As Single)
            m_LapFlangeDiameter = Value
        End Set
    End Property
    Public Property WeldOutsideLegLength() As Single
        Get
            WeldOutsideLegLength = m_WeldOutsideLegLength
        End Get
        Set(ByVal Value As Single)
            m_WeldOutsideLegLength = Value
        End Set
    End Property
    Public Property WeldInsideLegLength() As Single
        Get
            WeldInsideLegLength = m_WeldInsideLegLength
        End Get
        Set(ByVal Value As Single)
            m_WeldInsideLegLength = Value
        End Set
    End Property
    Public Property HubToFlangeRingRadius() As Single
        Get
            HubToFlangeRingRadius = m_HubToFlangeRingRadius
        End Get
        Set(ByVal Value As Single)
            m_HubToFlangeRingRadius = Value
        End Set
    End Property
    Public Property LargeEndHubDiameter() As Single
        Get
            LargeEndHubDiameter = m_LargeEndHubDiameter
        End Get
        Set(ByVal Value As Single)
            m_LargeEndHubDiameter = Value
        End Set
    End Property

    ''' <summary>
    ''' Short, so only whole numbers can be held. A fractional nominal size cannot be represented
    ''' here.
    ''' </summary>
    Public Property NPS() As Short
        Get
            NPS = m_NPS
        End Get
        Set(ByVal Value As Short)
            m_NPS = Value
        End Set
    End Property
    Public Property Rating() As Short
        Get
            Rating = m_Rating
        End Get
        Set(ByVal Value As Short)
            m_Rating = Value
        End Set
    End Property


    ''' <summary>
    ''' Always returns the last value given to FlangeType, or 0 if FlangeType was never set.
    ''' </summary>
    Public ReadOnly Property FlangeTypeIdentifier() As Short
        Get
            Return m_FlangeTypeIdentifier
        End Get
    End Property
    ''' <summary>
    ''' Set on its own. Changing FlangeType does not update this string, so the two can disagree.
    ''' </summary>
    Public Property FlangeTypeString() As String
        Get
            Return m_FlangeTypeString
        End Get
        Set(ByVal Value As String)
            m_FlangeTypeString = Value
        End Set
    End Property
End Class
