''' <summary>
''' Public interface for nozzles
''' </summary>
<System.Runtime.InteropServices.ProgId("NozzleProperties_NET.NozzleProperties")>
Public Class NozzleProperties

    'Private variables for multi-use properties
    Private m_InsideDiameter As Single, m_Thickness As Single, m_OutsideDiameter As Single
    ''' <summary>
    ''' The type, set type and gasket fields hold enum values, but their public properties expose
    ''' them as Short, so callers pass and read the enum's underlying number.
    ''' </summary>
    Private m_NozzleType As mEnums.eNozzleType, m_Location As Single, m_NozzlePosition As Single
    Private m_PipeLength As Single, m_Standout As Single, m_SetType As mEnums.eNozzleSetType
    Private m_SetThroughDistance As Single, m_AxisAngle As Single, m_Offset As Single
    Private m_HorDisp As Single, m_VerDisp As Single, m_FlangeDiameter As Single
    Private m_FlangeEdgeThickness As Single, m_FlangeHubLength As Single, m_FlangeLargeEndThickness As Single, m_NozzleFunction As String
    Private m_FlangeDensity As Single, m_ReinforcingPad As Boolean
    Private m_ReinforcementLength As Single, m_ReducedLength As Single, m_ReducedDiameter As Single
    Private m_NPS As Short, m_Rating As Short, m_GasketType As mEnums.eGasketFacingType
    Private m_BlindFlange As Boolean, m_WeldsTo As String, m_WallThickness As Short
    ''' <summary>
    ''' This is the nozzle object that the flange setters write through to. It starts as Nothing and
    ''' is filled only through the Friend MyNozzle property.
    ''' </summary>
    Private m_NozzleDesignation As String, m_MyNozzle As SPNozzle
    Private m_WeldedTo As String, m_Impingement As Boolean, m_ImpingementPlateThickness As Single, m_ImpingementPlateDiameter As Single, m_Description As String
    Private m_NumberOfCouplings As Short, m_Coupling As Boolean

    ''' <summary>
    ''' For storing temp drawing details
    ''' </summary>
    Public Property InsideDiameter() As Single
        Get
            InsideDiameter = m_InsideDiameter
        End Get
        Set(ByVal Value As Single)
            m_InsideDiameter = Value
        End Set
    End Property
    ''' <summary>
    ''' For storing temp drawing details
    ''' </summary>
    Public Property Thickness() As Single
        Get
            Thickness = m_Thickness
        End Get
        Set(ByVal Value As Single)
            m_Thickness = Value
        End Set
    End Property
    ''' <summary>
    ''' For storing temp drawing details
    ''' </summary>
    Public Property OutsideDiameter() As Single
        Get
            ' Inside diameter, thickness and outside diameter are stored separately, and no
            ' relation among the three is computed or checked here.
            OutsideDiameter = m_OutsideDiameter
        End Get
        Set(ByVal Value As Single)
            m_OutsideDiameter = Value
        End Set
    End Property

    ''' <summary>
    ''' The Short passes through a conversion to and from the enum field, so no check limits a value
    ''' to a named member.
    ''' </summary>
    Public Property NozzleType() As Short
        Get
            NozzleType = m_NozzleType
        End Get
        Set(ByVal Value As Short)
            m_NozzleType = Value
        End Set
    End Property


    Public Property Location() As Single
        Get
            Location = m_Location
        End Get
        Set(ByVal Value As Single)
            m_Location = Value
        End Set
    End Property


    Public Property NozzlePosition() As Single
        Get
            NozzlePosition = m_NozzlePosition
        End Get
        Set(ByVal Value As Single)
            m_NozzlePosition = Value
        End Set
    End Property

    Public Property PipeLength() As Single
        Get
            PipeLength = m_PipeLength
        End Get
        Set(ByVal Value As Single)
            m_PipeLength = Value
        End Set
    End Property

    Public Property Standout() As Single
        Get
            Standout = m_Standout
        End Get
        Set(ByVal Value As Single)
            m_Standout = Value
        End Set
    End Property

    ''' <summary>
    ''' As with NozzleType, the set type is exposed as a Short over an enum field, with no check
    ''' against the named members.
    ''' </summary>
    Public Property SetType() As Short
        Get
            SetType = m_SetType
        End Get
        Set(ByVal Value As Short)
            m_SetType = Value
        End Set
    End Property

    Public Property SetThroughDistance() As Single
        Get
            SetThroughDistance = m_SetThroughDistance
        End Get
        Set(ByVal Value As Single)
            m_SetThroughDistance = Value
        End Set
    End Property

    Public Property AxisAngle() As Single
        Get
            AxisAngle = m_AxisAngle
        End Get
        Set(ByVal Value As Single)
            m_AxisAngle = Value
        End Set
    End Property

    Public Property Offset() As Single
        Get
            Offset = m_Offset
        End Get
        Set(ByVal Value As Single)
            m_Offset = Value
        End Set
    End Property

    Public Property HorDisp() As Single
        Get
            HorDisp = m_HorDisp
        End Get
        Set(ByVal Value As Single)
            m_HorDisp = Value
        End Set
    End Property

    Public Property VerDisp() As Single
        Get
            VerDisp = m_VerDisp
        End Get
        Set(ByVal Value As Single)
            m_VerDisp = Value
        End Set
    End Property

    ''' <summary>
    ''' Besides keeping its own copy, this setter pushes the value multiplied by 1000 onto the
    ''' linked nozzle. MyNozzle must be assigned before this is set, or the write-through hits a
    ''' null reference. Example: 0.3 is kept here as 0.3 and sent to the nozzle as 300.
    ''' </summary>
    Public Property FlangeDiameter() As Single
        Get
            FlangeDiameter = m_FlangeDiameter
        End Get
        Set(ByVal Value As Single)
            m_FlangeDiameter = Value
            m_MyNozzle.FlangeDiameter = Value * 1000
        End Set
    End Property

    ''' <summary>
    ''' Keeps the edge thickness and refreshes two heights on the linked nozzle. FlangeHeightT is
    ''' the edge thickness times 1000, and FlangeHeightL is the edge thickness plus the currently
    ''' stored hub length, both times 1000. Example: edge 0.02 with hub 0.05 already stored gives
    ''' FlangeHeightT 20 and FlangeHeightL 70. MyNozzle must already be linked.
    ''' </summary>
    Public Property FlangeEdgeThickness() As Single
        Get
            FlangeEdgeThickness = m_FlangeEdgeThickness
        End Get
        Set(ByVal Value As Single)
            m_FlangeEdgeThickness = Value
            m_MyNozzle.FlangeHeightT = Value * 1000
            m_MyNozzle.FlangeHeightL = (Value * 1000) + (m_FlangeHubLength * 1000)
        End Set
    End Property

    ''' <summary>
    ''' Recomputes only FlangeHeightL, using the stored edge thickness. Setting hub and edge in
    ''' either order therefore ends with the same FlangeHeightL, while FlangeHeightT is set only by
    ''' the edge thickness setter.
    ''' </summary>
    Public Property FlangeHubLength() As Single
        Get
            FlangeHubLength = m_FlangeHubLength
        End Get
        Set(ByVal Value As Single)
            m_FlangeHubLength = Value
            m_MyNozzle.FlangeHeightL = (m_FlangeEdgeThickness * 1000) + (Value * 1000)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the flange diameter, edge thickness and hub length, this value stays local and is not
    ''' written to the linked nozzle.
    ''' </summary>
    Public Property FlangeLargeEndThickness() As Single
        Get
            FlangeLargeEndThickness = m_FlangeLargeEndThickness
        End Get
        Set(ByVal Value As Single)
            m_FlangeLargeEndThickness = Value
        End Set
    End Property

    Public Property NozzleFunction() As String
        Get
            NozzleFunction = m_NozzleFunction
        End Get
        Set(ByVal Value As String)
            m_NozzleFunction = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored locally only; nothing here passes the flange density to the linked nozzle.
    ''' </summary>
    Public Property FlangeDensity() As Single
        Get
            FlangeDensity = m_FlangeDensity
        End Get
        Set(ByVal Value As Single)
            m_FlangeDensity = Value
        End Set
    End Property

    Public Property ReinforcementLength() As Single
        Get
            ReinforcementLength = m_ReinforcementLength
        End Get
        Set(ByVal Value As Single)
            m_ReinforcementLength = Value
        End Set
    End Property

    Public Property ReducedLength() As Single
        Get
            ReducedLength = m_ReducedLength
        End Get
        Set(ByVal Value As Single)
            m_ReducedLength = Value
        End Set
    End Property

    Public Property ReducedDiameter() As Single
        Get
            ReducedDiameter = m_ReducedDiameter
        End Get
        Set(ByVal Value As Single)
            m_ReducedDiameter = Value
        End Set
    End Property

    Public Property WallThickness() As Short
        Get
            WallThickness = m_WallThickness
        End Get
        Set(ByVal Value As Short)
            m_WallThickness = Value
        End Set
    End Property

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
    ''' Gasket facing type is exposed as a Short over an enum field, the same way as NozzleType and
    ''' SetType.
    ''' </summary>
    Public Property GasketType() As Short
        Get
            GasketType = m_GasketType
        End Get
        Set(ByVal Value As Short)
            m_GasketType = Value
        End Set
    End Property

    Public Property BlindFlange() As Boolean
        Get
            BlindFlange = m_BlindFlange
        End Get
        Set(ByVal Value As Boolean)
            m_BlindFlange = Value
        End Set
    End Property

    ''' <summary>
    ''' WeldsTo keeps the text exactly as given, whereas WeldedTo below lower-cases its input.
    ''' </summary>
    Public Property WeldsTo() As String
        Get
            WeldsTo = m_WeldsTo
        End Get
        Set(ByVal Value As String)
            m_WeldsTo = Value
        End Set
    End Property

    ''' <summary>
    ''' This flag alone carries no pad dimensions, and setting it does not change any other field.
    ''' </summary>
    Public Property ReinforcingPad() As Boolean
        Get
            ReinforcingPad = m_ReinforcingPad
        End Get
        Set(ByVal Value As Boolean)
            m_ReinforcingPad = Value
        End Set
    End Property

    Public Property NozzleDesignation() As String
        Get
            NozzleDesignation = m_NozzleDesignation
        End Get
        Set(ByVal Value As String)
            m_NozzleDesignation = Value
        End Set
    End Property

    ''' <summary>
    ''' And access to the nozzle itself - so we can fix up the data
    ''' </summary>
    Friend Property MyNozzle() As SPNozzle
        Get
            MyNozzle = m_MyNozzle
        End Get
        Set(ByVal Value As SPNozzle)
            m_MyNozzle = Value
        End Set
    End Property
    ''' <summary>
    ''' Special property for drawing - so fume hood nozzles can have custom connections to other components
    ''' </summary>
    Public Property WeldedTo() As String
        Get
            WeldedTo = m_WeldedTo
        End Get
        Set(ByVal Value As String)
            ' The text is lower-cased on the way in, so the getter returns the lower-cased form
            ' rather than what was passed. Inputs differing only in letter case are stored
            ' identically.
            m_WeldedTo = LCase(Value)
        End Set
    End Property

    Public Property Impingement() As Boolean
        Get
            Impingement = m_Impingement
        End Get
        Set(ByVal Value As Boolean)
            m_Impingement = Value
        End Set
    End Property

    ''' <summary>
    ''' Plate sizes are stored whatever the Impingement flag holds, and neither setter consults the
    ''' flag.
    ''' </summary>
    Public Property ImpingementPlateThickness() As Single
        Get
            ImpingementPlateThickness = m_ImpingementPlateThickness
        End Get
        Set(ByVal Value As Single)
            m_ImpingementPlateThickness = Value
        End Set
    End Property
    Public Property ImpingementPlateDiameter() As Single
        Get
            ImpingementPlateDiameter = m_ImpingementPlateDiameter
        End Get
        Set(ByVal Value As Single)
            m_ImpingementPlateDiameter = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = m_Description
        End Get
        Set(ByVal Value As String)
            m_Description = Value
        End Set
    End Property

    ''' <summary>
    ''' Number of couplings - added to Shell and Tube couplings when printing the ST03 notes
    ''' </summary>
    Public Property Coupling() As Boolean
        Get
            ' This is a yes/no flag, separate from the count held in NumberOfCouplings, and
            ' neither setter changes the other.
            Coupling = m_Coupling
        End Get
        Set(ByVal Value As Boolean)
            m_Coupling = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at zero from Class_Initialize. Any Short, including a negative one, is stored as
    ''' given.
    ''' </summary>
    Public Property NumberOfCouplings() As Short
        Get
            NumberOfCouplings = m_NumberOfCouplings
        End Get
        Set(ByVal Value As Short)
            m_NumberOfCouplings = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives the designation an empty string so a fresh object returns text rather than Nothing.
    ''' Other strings such as Description, NozzleFunction and WeldedTo still start as Nothing.
    ''' </summary>
    Private Sub Class_Initialize()
        m_NozzleDesignation = ""
        m_Coupling = False
        m_NumberOfCouplings = 0
    End Sub

    ''' <summary>
    ''' Runs the initializer to apply the starting values above. MyNozzle is not set here, so a new
    ''' object cannot accept flange diameter, edge thickness or hub length until it is linked to a
    ''' nozzle.
    ''' </summary>
    Public Sub New()
        Class_Initialize()
    End Sub

    ''' <summary>
    ''' Drops the reference to the linked nozzle. After this runs, the flange setters have no nozzle
    ''' to write to.
    ''' </summary>
    Private Sub Class_Terminate()
        m_MyNozzle = Nothing
    End Sub
End Class
