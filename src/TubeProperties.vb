' Holds a tube bundle's geometry in the scaled-down units used by SPTubes, and keeps the inside
' diameter equal to outside diameter minus twice the wall whenever either is set. Inlet and outlet
' length and space setters also send 1000 times the value to an SPExchDimensions object as the
' given dimension, unless AutoDataChange is True. The write-only Calc setters send 1000 times the
' value to the dimension object's computed fields without touching local state. The Dimensions
' setter must supply that object first, and finalization releases it.
Option Strict Off
Option Explicit On
Imports ATVDB2Exchanger

''' <summary>
''' The ProgId attribute fixes the COM name under which this class can be created.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("TubeProperties_NET.TubeProperties")> Public Class TubeProperties
  ''' <summary>
  ''' Assigned only through Dimensions and Nothing until then. In that state every setter that
  ''' writes to it raises NullReferenceException, except the inlet and outlet length and space
  ''' setters while AutoDataChange is True.
  ''' </summary>
  Private m_ExchDim As SPExchDimensions
  Private m_NumberOfTubes As Short
  Private m_TubeDiameter As Single
  Private m_TubeWallThickness As Single
  ''' <summary>
  ''' Derived value: recomputed by both the TubeDiameter and TubeWallThickness setters, and set
  ''' directly only by its own setter.
  ''' </summary>
  Private m_TubeInsideDiameter As Single
  Private m_TubeLength As Single
  Private m_TubeProjectionInlet As Single
  Private m_TubeProjectionOutlet As Single
  Private m_OuterTubeLimit As Single
  Private m_InletLength As Single
  Private m_InletSpace As Single
  Private m_OutletLength As Single
  Private m_OutletSpace As Single
  Private m_TubeRegionXMin As Single
  Private m_TubeRegionXMax As Single
  Private m_TubeRegionYMin As Single
  Private m_TubeRegionYMax As Single
  ''' <summary>
  ''' When True, inlet and outlet length and space setters update only their local fields and leave
  ''' the dimension object's given values alone.
  ''' </summary>
  Private m_AutoDataChange As Boolean
  Private m_TubeLayout As Short
  Private m_TubePitch As Single
  Private m_UBendOrientation As String
  Private m_CentralEntryExitLength As Single
  Private m_CentralLength As Single
  Private m_LargestCBRadius As Single

  '**************************PROPERTY FOR TubeDiameter
  Property TubeDiameter() As Single
    Get
      TubeDiameter = m_TubeDiameter
    End Get
    Set(Value As Single)
      m_TubeDiameter = Value
      ' With a wall of 0.002 already set, setting 0.025 gives an inside diameter of 0.021; setting
      ' the wall afterwards recomputes it again.
      m_TubeInsideDiameter = m_TubeDiameter - 2 * m_TubeWallThickness
    End Set
  End Property
  '*********************************PROPERTY FOR NumberOfTubes
  Property NumberOfTubes() As Short
    Get
      NumberOfTubes = m_NumberOfTubes
    End Get
    Set(Value As Short)
      m_NumberOfTubes = Value
    End Set
  End Property
  '**************************PROPERTY FOR TubeWallThickness
  Property TubeWallThickness() As Single
    Get
      TubeWallThickness = m_TubeWallThickness
    End Get
    Set(Value As Single)
      m_TubeWallThickness = Value
      m_TubeInsideDiameter = m_TubeDiameter - 2 * m_TubeWallThickness
    End Set
  End Property
  '**************************PROPERTY FOR TubeInsideDiameter
  Property TubeInsideDiameter() As Single
    Get
      TubeInsideDiameter = m_TubeInsideDiameter
    End Get
    Set(Value As Single)
      m_TubeInsideDiameter = Value
    End Set
  End Property
  '**************************PROPERTY FOR TubeLength
  Property TubeLength() As Single
    Get
      TubeLength = m_TubeLength
    End Get
    Set(Value As Single)
      m_TubeLength = Value
    End Set
  End Property
  '**************************PROPERTY FOR TubeProjectionInlet
  Property TubeProjectionInlet() As Single
    Get
      TubeProjectionInlet = m_TubeProjectionInlet
    End Get
    Set(Value As Single)
      m_TubeProjectionInlet = Value
    End Set
  End Property
  '**************************PROPERTY FOR TubeProjectionOutlet
  Property TubeProjectionOutlet() As Single
    Get
      TubeProjectionOutlet = m_TubeProjectionOutlet
    End Get
    Set(Value As Single)
      m_TubeProjectionOutlet = Value
    End Set
  End Property
  '**************************PROPERTY FOR OuterTubeLimit
  Property OuterTubeLimit() As Single
    Get
      OuterTubeLimit = m_OuterTubeLimit
    End Get
    Set(Value As Single)
      m_OuterTubeLimit = Value
    End Set
  End Property
  '**************************PROPERTY FOR InletLength
  Property InletLength() As Single
    Get
      InletLength = m_InletLength
    End Get
    Set(Value As Single)
      m_InletLength = Value
      ' With AutoDataChange False, setting 0.3 stores 0.3 here and 300 as GivenInletEndLength;
      ' with it True, only the local 0.3 changes.
      If Not m_AutoDataChange Then m_ExchDim.GivenInletEndLength = Value * 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR OutletLength
  Property OutletLength() As Single
    Get
      OutletLength = m_OutletLength
    End Get
    Set(Value As Single)
      m_OutletLength = Value
      If Not m_AutoDataChange Then m_ExchDim.GivenOutletEndLength = Value * 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR InletSpace
  Property InletSpace() As Single
    Get
      InletSpace = m_InletSpace
    End Get
    Set(Value As Single)
      m_InletSpace = Value
      If Not m_AutoDataChange Then m_ExchDim.GivenInletEndSpace = Value * 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR OutletSpace
  Property OutletSpace() As Single
    Get
      OutletSpace = m_OutletSpace
    End Get
    Set(Value As Single)
      m_OutletSpace = Value
      If Not m_AutoDataChange Then m_ExchDim.GivenOutletEndSpace = Value * 1000.0!
    End Set
  End Property
  '**************************WRITE ONLY PROPERTY FOR Dimension
  Friend WriteOnly Property Dimensions() As SPExchDimensions
    Set(Value As SPExchDimensions)
      m_ExchDim = Value
    End Set
  End Property
  Friend WriteOnly Property InletLengthCalc() As Single
    Set(Value As Single)
      ' Writes only to the dimension object's computed InletEndLength, so InletLength here keeps
      ' its previous value; 0.25 arrives as 250.
      m_ExchDim.InletEndLength = Value * 1000.0!
    End Set
  End Property
  WriteOnly Property OutletLengthCalc() As Single
    Set(Value As Single)
      m_ExchDim.OutletEndLength = Value * 1000.0!
    End Set
  End Property
  Friend WriteOnly Property InletEndSpaceCalc() As Single
    Set(Value As Single)
      m_ExchDim.InletEndSpace = Value * 1000.0!
    End Set
  End Property
  Friend WriteOnly Property OutletEndSpaceCalc() As Single
    Set(Value As Single)
      m_ExchDim.OutletEndSpace = Value * 1000.0!
    End Set
  End Property
    '**************************PROPERTY FOR TubeRegionXMin
    Property TubeRegionXMin() As Single
        Get
            TubeRegionXMin = m_TubeRegionXMin
        End Get
        Set(Value As Single)
            m_TubeRegionXMin = Value
        End Set
    End Property

    '**************************PROPERTY FOR TubeRegionXMax
    Property TubeRegionXMax() As Single
        Get
            TubeRegionXMax = m_TubeRegionXMax
        End Get
        Set(Value As Single)
            m_TubeRegionXMax = Value
        End Set
    End Property

    '**************************PROPERTY FOR TubeRegionYMin
    Property TubeRegionYMin() As Single
        Get
            TubeRegionYMin = m_TubeRegionYMin
        End Get
        Set(Value As Single)
            m_TubeRegionYMin = Value
        End Set
    End Property

    '**************************PROPERTY FOR TubeRegionYMax
    Property TubeRegionYMax() As Single
        Get
            TubeRegionYMax = m_TubeRegionYMax
        End Get
        Set(Value As Single)
            m_TubeRegionYMax = Value
        End Set
    End Property
    Friend Property AutoDataChange() As Boolean
        Get
            AutoDataChange = m_AutoDataChange
        End Get
        Set(Value As Boolean)
            m_AutoDataChange = Value
        End Set
    End Property
    '**************************PROPERTY FOR TubeLayout
    Property TubeLayout() As Short
        Get
            TubeLayout = m_TubeLayout
        End Get
        Set(Value As Short)
            m_TubeLayout = Value
        End Set
    End Property
    '**************************PROPERTY FOR TubePitch
    Property TubePitch() As Single
        Get
            TubePitch = m_TubePitch
        End Get
        Set(Value As Single)
            m_TubePitch = Value
        End Set
    End Property
    '**************************PROPERTY FOR UBendOrientation
    Property UBendOrientation() As String
        Get
            UBendOrientation = m_UBendOrientation
        End Get
        Set(Value As String)
            m_UBendOrientation = Value
        End Set
    End Property
    '**************************PROPERTY FOR CentralEntryExitLength
    Property CentralEntryExitLength() As Single
        Get
            CentralEntryExitLength = m_CentralEntryExitLength
        End Get
        Set(Value As Single)
            m_CentralEntryExitLength = Value
        End Set
    End Property

    '**************************PROPERTY FOR CentralLength
    Property CentralLength() As Single
        Get
            CentralLength = m_CentralLength
        End Get
        Set(Value As Single)
            m_CentralLength = Value
        End Set
    End Property

    '**************************PROPERTY FOR U Bend LargestCBRadius
    Property LargestCBRadius() As Single
        Get
            LargestCBRadius = m_LargestCBRadius
        End Get
        Set(Value As Single)
            m_LargestCBRadius = Value
        End Set
    End Property

    ''' <summary>
    ''' AutoDataChange starts False, so inlet and outlet values set before it is changed are
    ''' forwarded as given dimensions.
    ''' </summary>
    Private Sub Class_Initialize()
        ' **************************INITIALISATION ROUTINES
        m_AutoDataChange = False
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub
    Private Sub Class_Terminate()
        m_ExchDim = Nothing
    End Sub

    ''' <summary>
    ''' The finalizer runs Class_Terminate to drop the dimension reference and then the base
    ''' finalizer, in that order.
    ''' </summary>
    Protected Overrides Sub Finalize()
        'CALL THE CLASS TERMINATE MODULE
        Class_Terminate()
        MyBase.Finalize()
    End Sub
End Class
