' Presents a heat exchanger's tube bundle as a component, a data source and a drawable item, and
' keeps most of its geometry in a TubeProperties instance created by the constructor. Dimension
' properties return 1000 times the value held in TubeProperties and divide by 1000 on set. Counts,
' layout, orientations, tierod diameter and tubeline pitch are kept unscaled. ComponentWeight and
' InternalVolume scale the dimensions back down, add the rear type from
' DrawSubroutines.Details.Exchanger and call WeightsAndVolumes. They cache results that the
' _ISPData Weight and InternalVolume getters return. Inlet and outlet length and space setters
' write through TubeProperties into its dimensions object.
Option Strict Off
Option Explicit On
Imports ATVDB2Exchanger

Friend Class SPTubes
  Implements _ISPComponent
  Implements _ISPData
  Implements _ISPDrawSPecial
  ''' <summary>
  ''' Created in Class_Initialize and never replaced, so every scaled property here and the
  ''' TubeProperties getter share this one instance; callers that change it through TubeProperties
  ''' work in its unscaled units.
  ''' </summary>
  Private m_TubeProperties As TubeProperties        '  Tube component data supplier for any drawings of specific tubes in the component
  ''' <summary>
  ''' Written only through NumberOfPluggedTubes, whose setter caps it at 500.
  ''' </summary>
  Private m_TubePluggedCount As Short           '  Stores the number of plugged tubes for the drawings
  Private m_TubeVibrationCount As Short   '  Stores the number of vibration tubes for the drawings
  Private m_ComponentName As String                 '  Stores the name of the component as supplied by the CAD program
  Private m_Density As Single                       '  Stores the density of the material the component is made of
  ''' <summary>
  ''' Filled by ComponentWeight; until that runs, the _ISPData.Weight getter returns whatever was
  ''' last stored through its setter, or 0 at first.
  ''' </summary>
  Private m_Weight As Single                        '  Stores the calculated weight of the component
  ''' <summary>
  ''' Filled by _ISPComponent.InternalVolume; _ISPData.InternalVolume reads and can overwrite the
  ''' same cached value.
  ''' </summary>
  Private m_Volume As Single                        '  Stores the calculated internal volume of the component
  Private m_TubePasses As Short             '  Stores the number of tube passes
  Private m_TubePitch As Single                 '  Stores the tube-to-tube pitch
  ''' <summary>
  ''' InletSpaceForBL and OutletSpaceForBL are kept on this object as given, unscaled and
  ''' independent of the TubeProperties inlet and outlet spaces.
  ''' </summary>
  Private m_InletSpaceForBL As Single
  Private m_OutletSpaceForBL As Single
  Private m_TubeLineOrientation As mEnums.eTubeLineOrientation
  Private m_Highlight As Boolean
  ''' <summary>
  ''' Unlike the tube dimensions, tierod diameter and tubeline pitch are held in whatever units the
  ''' caller passes, with no factor of 1000 applied on get or set.
  ''' </summary>
  Private m_TierodDiameter As Single ' User defined tierod
  Private m_TubeLinePitch As Single ' User defined tubeline pitch
  Private m_UTubeType As ExchangerPackage.UTubeType  ' keeps non standard data

  ''' <summary>
  ''' Called from New, so m_TubeProperties exists before any property is read; without it every
  ''' scaled getter and setter would raise a NullReferenceException.
  ''' </summary>
  Private Sub Class_Initialize()

    m_TubeProperties = New TubeProperties             '  Initializes the tube properties class
    m_Highlight = False
  End Sub

  Public Sub New()
    MyBase.New()
    Class_Initialize()
  End Sub
  Private Sub Class_Terminate()

    m_TubeProperties = Nothing
  End Sub

  '********'  MISC PROPERTIES SECTION
  '********'
  Private Property _ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
    Get
      _ISPComponent_ComponentName = m_ComponentName
    End Get
    Set(Value As String)
      ' The same m_ComponentName backs _ISPData.ComponentName, so a name set through either
      ' interface is read back through both.
      m_ComponentName = Value
    End Set
  End Property

  '********'  MEASUREMENT PROPERTIES SECTION
  '********'
  Private Property _ISPComponent_Density() As Single Implements _ISPComponent.Density
    Get
      _ISPComponent_Density = m_Density
    End Get
    Set(Value As Single)
      ' m_Density is shared with _ISPData.Density and is the density ComponentWeight passes to
      ' TubeTotalWeight, unscaled.
      m_Density = Value
    End Set
  End Property

  Private Property _ISPComponent_Identification() As String Implements _ISPComponent.Identification

    Get

    End Get    'NO IMPLEMENTATION OF THIS PROPERTY
    Set(Value As String)

    End Set   'NO IMPLEMENTATION OF THIS PROPERTY
  End Property
  '**************************PROPERTY FOR TubePAsses
  Property TubePasses() As Short
    Get
      ' Tube passes are stored on this object itself rather than in TubeProperties, and are not
      ' scaled.
      TubePasses = m_TubePasses
    End Get
    Set(Value As Short)
      m_TubePasses = Value
    End Set
  End Property
  '**************************PROPERTY FOR TubeLength
  Property TubeLength() As Single
    Get
      ' TubeProperties keeps the length at 1/1000 of the public value: setting 6000 stores 6.0,
      ' and reading returns 6.0 × 1000 = 6000, subject to Single rounding.
      TubeLength = m_TubeProperties.TubeLength * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.TubeLength = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR TubeProjectionInlet
  Property TubeProjectionInlet() As Single
    Get
      TubeProjectionInlet = m_TubeProperties.TubeProjectionInlet * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.TubeProjectionInlet = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR TubeProjectionOutlet
  Property TubeProjectionOutlet() As Single
    Get
      TubeProjectionOutlet = m_TubeProperties.TubeProjectionOutlet * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.TubeProjectionOutlet = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR NumberOfTubes
  Property NumberOfTubes() As Short
    Get
      ' The tube count lives in TubeProperties and is used unscaled by both ComponentWeight and
      ' InternalVolume.
      NumberOfTubes = m_TubeProperties.NumberOfTubes
    End Get
    Set(Value As Short)
      m_TubeProperties.NumberOfTubes = Value
    End Set
  End Property
  '**************************PROPERTY FOR NumberOfPluggedTubes
  Property NumberOfPluggedTubes() As Short
    Get
      NumberOfPluggedTubes = m_TubePluggedCount
    End Get
    Set(Value As Short)
      ' Anything up to 500 is stored, including zero and negative counts; 501 or more raises
      ' ArgumentOutOfRangeException and leaves the previous count in place.
      If Value <= 500 Then
        m_TubePluggedCount = Value
      Else
        Throw New System.ArgumentOutOfRangeException
      End If
    End Set
  End Property
  '**************************PROPERTY FOR NumberOfVibrationTubes
  Property NumberOfVibrationTubes() As Short
    Get


    End Get
    Set(Value As Short)

    End Set
  End Property
  '**************************PROPERTY FOR TubeDiameter
  Property TubeDiameter() As Single
    Get
      ' Setting the outside diameter makes TubeProperties recompute the inside diameter as outside
      ' minus twice the wall. With a wall of 2 already set, setting 25 reads back an inside
      ' diameter of 21.
      TubeDiameter = m_TubeProperties.TubeDiameter * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.TubeDiameter = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR TubeInsideDiameter
  Property TubeInsideDiameter() As Single
    Get
      ' A value set here is overwritten the next time TubeDiameter or TubeWallThickness is set,
      ' because both setters recompute it; set it last if it must differ from outside diameter
      ' minus twice the wall.
      TubeInsideDiameter = m_TubeProperties.TubeInsideDiameter * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.TubeInsideDiameter = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR TubeWallThickness
  Property TubeWallThickness() As Single
    Get
      ' Setting the wall also recomputes the inside diameter from the current outside diameter, so
      ' set both before reading TubeInsideDiameter.
      TubeWallThickness = m_TubeProperties.TubeWallThickness * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.TubeWallThickness = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR OuterTubeLimit
  Property OuterTubeLimit() As Single
    Get
      ' OuterTubeLimit is passed to the weight calculation and is the fallback U-bend size in
      ' UTubeBend when no positive largest bend radius is set.
      OuterTubeLimit = m_TubeProperties.OuterTubeLimit * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.OuterTubeLimit = Value / 1000.0!
    End Set
  End Property
  '********'  REDIRECTED PROPERTIES SECTION
  '********'
  '**************************PROPERTY FOR XSize
  Private ReadOnly Property _ISPComponent_XSize() As Single Implements _ISPComponent.XSize
    Get
      ' Always 0 here, so the bundle reports no X or Y extent through _ISPComponent.
      _ISPComponent_XSize = 0

    End Get     'NO IMPLEMENTATION OF THIS PROPERTY
  End Property
  '**************************PROPERTY FOR YSize
  Private ReadOnly Property _ISPComponent_YSize() As Single Implements _ISPComponent.YSize
    Get
      _ISPComponent_YSize = 0

    End Get     'NO IMPLEMENTATION OF THIS PROPERTY
  End Property
  '**************************PROPERTY FOR TubePitch
  Property TubePitch() As Single
    Get
      ' The pitch is held in TubeProperties at 1/1000 of the public value, like the other tube
      ' dimensions.
      TubePitch = m_TubeProperties.TubePitch * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.TubePitch = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR TubeLayout
  Property TubeLayout() As Short
    Get
      ' Layout is a Short code passed straight through to TubeProperties with no scaling.
      TubeLayout = m_TubeProperties.TubeLayout
    End Get
    Set(Value As Short)
      m_TubeProperties.TubeLayout = Value
    End Set
  End Property

  '********'  PURE PROPERTIES SECTION
  '********'
  Private Property _ISPData_Angle() As Single Implements _ISPData.Angle
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private ReadOnly Property _ISPData_BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
    Get

    End Get
  End Property
  Private Property _ISPData_BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_BellowsThickness() As Single Implements _ISPData.BellowsThickness
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private ReadOnly Property _ISPData_BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
    Get

    End Get
  End Property
  Private Property _ISPData_ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
    Get

    End Get
    Set(Value As String)

    End Set
  End Property
  Private Property _ISPData_Clearance() As Single Implements _ISPData.Clearance
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_ComponentName() As String Implements _ISPData.ComponentName
    Get
      _ISPData_ComponentName = m_ComponentName
    End Get
    Set(Value As String)
      m_ComponentName = Value
    End Set
  End Property
  Private Property _ISPData_Concentric() As Boolean Implements _ISPData.Concentric
    Get

    End Get
    Set(Value As Boolean)

    End Set
  End Property
  Private Property _ISPData_CrownRadius() As Single Implements _ISPData.CrownRadius
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_Density() As Single Implements _ISPData.Density
    Get
      _ISPData_Density = m_Density
    End Get
    Set(Value As Single)
      m_Density = Value
    End Set
  End Property
  Private Property _ISPData_Diameter() As Single Implements _ISPData.Diameter
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_DishedHeadType() As Short Implements _ISPData.DishedHeadType
    Get

    End Get
    Set(Value As Short)

    End Set
  End Property
  Private Property _ISPData_ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
    Get

    End Get
    Set(Value As String)

    End Set
  End Property
  Private Property _ISPData_ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
    Get

    End Get
    Set(Value As Boolean)

    End Set
  End Property
  Private ReadOnly Property _ISPData_ExpansionJointProperties() As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
    Get

    End Get
  End Property
  Private ReadOnly Property _ISPData_FlangeProperties() As FlangeProperties Implements _ISPData.FlangeProperties
    Get

    End Get
  End Property
  Private Property _ISPData_FlatHead() As Boolean Implements _ISPData.FlatHead
    Get

    End Get
    Set(Value As Boolean)

    End Set
  End Property
  Private Property _ISPData_FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_FlatHeadType() As Short Implements _ISPData.FlatHeadType
    Get

    End Get
    Set(Value As Short)

    End Set
  End Property
  Private Property _ISPData_FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private ReadOnly Property _ISPData_GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
    Get

    End Get
  End Property
  Private Property _ISPData_Height() As Single Implements _ISPData.Height
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
    Get
      ' Returns the volume cached by the last _ISPComponent.InternalVolume call, or a value stored
      ' directly through this setter, whichever came later.
      _ISPData_InternalVolume = m_Volume
    End Get
    Set(Value As Single)
      m_Volume = Value
    End Set
  End Property
  Private Property _ISPData_KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_LargeDiameter() As Single Implements _ISPData.LargeDiameter
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_Length() As Single Implements _ISPData.Length
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_Location() As Single Implements _ISPData.Location
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_NetThickness() As Single Implements _ISPData.NetThickness
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private ReadOnly Property _ISPData_NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
    Get

    End Get
  End Property
  Private ReadOnly Property _ISPData_NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
    Get

    End Get
  End Property
  Private ReadOnly Property _ISPData_NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
    Get

    End Get
  End Property
  Private ReadOnly Property _ISPData_ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
    Get

    End Get
  End Property
  Private Property _ISPData_Item(PropertyIdentification As String) As Object Implements _ISPData.Item
    Get

    End Get
    Set(Value As Object)

    End Set
  End Property
  Private Property _ISPData_ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
    Get

    End Get
    Set(Value As Boolean)

    End Set
  End Property
  Private ReadOnly Property _ISPData_SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
    Get

    End Get
  End Property
  Private Property _ISPData_ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
    Get

    End Get
    Set(Value As Short)

    End Set
  End Property
  Private Property _ISPData_ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
    Get

    End Get
    Set(Value As String)

    End Set
  End Property
  Private Property _ISPData_Standout() As Single Implements _ISPData.Standout
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private ReadOnly Property _ISPData_ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
    Get

    End Get
  End Property
  Private Property _ISPData_Thickness() As Single Implements _ISPData.Thickness
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  ''' <summary>
  ''' Hands out the shared TubeProperties instance itself, so writes through it bypass this class's
  ''' factor of 1000 and show up at once in its scaled getters.
  ''' </summary>
  Friend ReadOnly Property TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
    Get
      TubeProperties = m_TubeProperties
    End Get
  End Property
  Private Property _ISPData_UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_VisibleLength() As Single Implements _ISPData.VisibleLength
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property
  Private Property _ISPData_Weight() As Single Implements _ISPData.Weight
    Get
      ' Returns the weight cached by the last ComponentWeight call, or a value stored directly
      ' through this setter, whichever came later.
      _ISPData_Weight = m_Weight
    End Get
    Set(Value As Single)
      m_Weight = Value
    End Set
  End Property
  Private Property _ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
    Get

    End Get
    Set(Value As Short)

    End Set
  End Property
  Private Property _ISPData_Width() As Single Implements _ISPData.Width
    Get

    End Get
    Set(Value As Single)

    End Set
  End Property

  '********'  PUBLIC PROPERTIES SECTION
  '********'
  Property InletLength() As Single
    Get
      ' The getter reads TubeProperties.InletLength, but the setter goes to InletLengthCalc, which
      ' only updates the dimensions object's InletEndLength. Setting 250 therefore does not change
      ' what this getter returns.
      InletLength = m_TubeProperties.InletLength * 1000.0!
    End Get
    Set(Value As Single)
      ' Value is divided by 1000 here and multiplied by 1000 again inside InletLengthCalc, so 250
      ' reaches InletEndLength as 250; TubeProperties.Dimensions must already be assigned, or the
      ' write raises NullReferenceException.
      m_TubeProperties.InletLengthCalc = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR InletSpace
  Property InletSpace() As Single
    Get
      ' As with InletLength, the getter reads TubeProperties.InletSpace while the setter goes
      ' through InletEndSpaceCalc to the dimensions object's InletEndSpace.
      InletSpace = m_TubeProperties.InletSpace * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.InletEndSpaceCalc = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR OutletLength
  Property OutletLength() As Single
    Get
      ' The getter reads TubeProperties.OutletLength; the setter reaches OutletEndLength on the
      ' dimensions object via OutletLengthCalc, with the same divide-then-multiply round trip.
      OutletLength = m_TubeProperties.OutletLength * 1000.0!
    End Get
    Set(Value As Single)
      m_TubeProperties.OutletLengthCalc = Value / 1000.0!
    End Set
  End Property
  '**************************PROPERTY FOR OutletSpace
  Property OutletSpace() As Single
    Get
      OutletSpace = m_TubeProperties.OutletSpace * 1000.0!
    End Get
    Set(Value As Single)
      ' Reaches OutletEndSpace on the dimensions object, so a set value does not come back through
      ' this getter.
      m_TubeProperties.OutletEndSpaceCalc = Value / 1000.0!
    End Set
  End Property

    '********'  FRIEND PROPERTIES SECTION
    '********'
    '**************************PROPERTY FOR InletSpaceForBL
    Friend Property InletSpaceForBL() As Single
        Get
            InletSpaceForBL = m_InletSpaceForBL
        End Get
        Set(Value As Single)
            m_InletSpaceForBL = Value
        End Set
    End Property

    '**************************PROPERTY FOR OutletSpaceForBL
    Friend Property OutletSpaceForBL() As Single
        Get
            OutletSpaceForBL = m_OutletSpaceForBL
        End Get
        Set(Value As Single)
            m_OutletSpaceForBL = Value
        End Set
    End Property

    '**************************PROPERTY FOR TubeRegionXMin
    Property TubeRegionXMin() As Single
        Get
            ' The tube region bounds use the same factor of 1000, and nothing checks that a
            ' minimum stays below its maximum.
            TubeRegionXMin = m_TubeProperties.TubeRegionXMin * 1000.0!
        End Get
        Set(Value As Single)
            m_TubeProperties.TubeRegionXMin = Value / 1000.0!
        End Set
    End Property

    '**************************PROPERTY FOR TubeRegionXMax
    Property TubeRegionXMax() As Single
        Get
            TubeRegionXMax = m_TubeProperties.TubeRegionXMax * 1000.0!
        End Get
        Set(Value As Single)
            m_TubeProperties.TubeRegionXMax = Value / 1000.0!
        End Set
    End Property

    '**************************PROPERTY FOR TubeRegionYMin
    Property TubeRegionYMin() As Single
        Get
            TubeRegionYMin = m_TubeProperties.TubeRegionYMin * 1000.0!
        End Get
        Set(Value As Single)
            m_TubeProperties.TubeRegionYMin = Value / 1000.0!
        End Set
    End Property

    '**************************PROPERTY FOR TubeRegionYMax
    Property TubeRegionYMax() As Single
        Get
            TubeRegionYMax = m_TubeProperties.TubeRegionYMax * 1000.0!
        End Get
        Set(Value As Single)
            m_TubeProperties.TubeRegionYMax = Value / 1000.0!
        End Set
    End Property
    '**************************PROPERTY FOR TubeLineOrientation
    Property TubeLineOrientation() As mEnums.eTubeLineOrientation
        Get
            TubeLineOrientation = m_TubeLineOrientation
        End Get
        Set(Value As mEnums.eTubeLineOrientation)
            m_TubeLineOrientation = Value
        End Set
    End Property

    '********'  DRAWING REQUIRED PROPERTIES SECTION
    '********'
    Private Property _ISPDrawSPecial_FillColour() As Integer Implements _ISPDrawSPecial.FillColour
        Get

        End Get
        Set(Value As Integer)

        End Set
    End Property
    Private Property _ISPDrawSPecial_Filled() As Boolean Implements _ISPDrawSPecial.Filled
        Get

        End Get
        Set(Value As Boolean)

        End Set
    End Property
    Private Property _ISPDrawSpecial_Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
            ' Highlight is kept locally in m_Highlight, which Class_Initialize sets to False.
            Return m_Highlight
        End Get
        Set(Value As Boolean)
            m_Highlight = Value
        End Set
    End Property

    '********'  DRAWING REQUIRED PROPERTIES SECTION
    '********'
    '**************************PROPERTY FOR TierodDiameter
    Property TierodDiameter() As Single
        Get
            TierodDiameter = m_TierodDiameter
        End Get
        Set(Value As Single)
            m_TierodDiameter = Value
        End Set
    End Property
    '**************************PROPERTY FOR TubeLinePitch
    Property TubeLinePitch() As Single
        Get
            TubeLinePitch = m_TubeLinePitch
        End Get
        Set(Value As Single)
            m_TubeLinePitch = Value
        End Set
    End Property

    '**************************PROPERTY FOR U-Tube Type (Standard or Non-Standard)
    Property UTubeType() As ExchangerPackage.UTubeType
        ' Enables ATVSTuser.dll to assign a value to this property
        Get
            UTubeType = m_UTubeType
        End Get
        Set(Value As ExchangerPackage.UTubeType)
            ' assign value from ATVSTUser.dll to this variable
            m_UTubeType = Value
        End Set
    End Property

    '**************************PROPERTY FOR UBendOrientation
    Property UBendOrientation() As String
        Get
            ' The U-bend orientation string is passed to TubeProperties unchanged, with no scaling
            ' or validation.
            UBendOrientation = m_TubeProperties.UBendOrientation
        End Get
        Set(Value As String)
            m_TubeProperties.UBendOrientation = Value
        End Set
    End Property
    '**************************PROPERTY FOR CentralEntryExitLength
    Property CentralEntryExitLength() As Single
        Get
            CentralEntryExitLength = m_TubeProperties.CentralEntryExitLength * 1000.0!
        End Get
        Set(Value As Single)
            ' Dividing by a Double literal gives a Double quotient, which Option Strict Off
            ' narrows to Single on assignment; 1500 stores 1.5.
            m_TubeProperties.CentralEntryExitLength = Value / 1000.0#
        End Set
    End Property

    '**************************PROPERTY FOR CentralLength
    Property CentralLength() As Single
        Get
            CentralLength = m_TubeProperties.CentralLength * 1000.0!
        End Get
        Set(Value As Single)
            ' Same Double division and narrowing as CentralEntryExitLength: 2000 stores 2.0 and
            ' reads back as 2000.
            m_TubeProperties.CentralLength = Value / 1000.0#
        End Set
    End Property

    '**************************PROPERTY FOR LargestCBRadius
    Property LargestCBRadius() As Single
        Get
            LargestCBRadius = m_TubeProperties.LargestCBRadius * 1000.0!
        End Get
        Set(Value As Single)
            ' VB's / operator always gives a floating result even with an integer literal, so 600
            ' stores 0.6 and reads back as 600.
            m_TubeProperties.LargestCBRadius = Value / 1000
        End Set
    End Property

    '**************************PROPERTY FOR UTubeBend as Single. Calculated from LargestCBRadius
    Friend ReadOnly Property UTubeBend() As Single
        Get
            ' A positive largest bend radius gives twice the radius plus one tube diameter: radius
            ' 0.5 and diameter 0.02 give 1000 + 20 = 1020. A zero or negative radius falls back to
            ' the outer tube limit, so 0.8 gives 800.
            If m_TubeProperties.LargestCBRadius > 0.0! Then
                Return 2 * m_TubeProperties.LargestCBRadius * 1000.0! + m_TubeProperties.TubeDiameter * 1000.0!
            Else
                Return m_TubeProperties.OuterTubeLimit * 1000.0!
            End If
        End Get
    End Property

    '********************************************************************************************
    'Description:   Calculate the tubes weight
    '
    'Parameters:    void
    '
    'Returns:       Tubes weight
    '
    'Modification history:
    '
    'Date        Change
    '20/01/2010  Added new file
    '********************************************************************************************
    Private Function _ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
    ' Calculate the tubes weight
    With DrawSubroutines.Details.Exchanger
      ' Each public dimension is divided by 1000 back to TubeProperties units before the call. The
      ' rear type comes from the shared exchanger details in DrawSubroutines, so the result
      ' depends on that state as well as this object's. The result is cached in m_Weight.
      m_Weight = WeightsAndVolumes.TubeTotalWeight(.RearType, Me.NumberOfTubes, (Me.TubeInsideDiameter / 1000.0#), (Me.TubeWallThickness / 1000.0#), (Me.TubeLength / 1000.0#), (Me.OuterTubeLimit / 1000.0#), m_Density)
    End With

        ' Returns the value just cached, so _ISPData.Weight afterwards reports the same number.
        Return m_Weight
    End Function

    '***drawing functions of tubes to be implemented when views of interface change

    Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw

    End Function

    '********************************************************************************************
    'Description:   Calculate the tubes volume
    '
    'Parameters:    void
    '
    'Returns:       Tubes volume
    '
    'Modification history:
    '
    'Date        Change
    '20/01/2010  Added new file
    '********************************************************************************************
    Private Function _ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
    ' Calculate the tubes volume
    With DrawSubroutines.Details.Exchanger
      ' Unlike the weight call, this passes UTubeBend as the last length instead of OuterTubeLimit
      ' and takes no density. UTubeBend is in public units, so it too is divided by 1000 here.
      m_Volume = WeightsAndVolumes.TubeTotalInsideVolume(.RearType, Me.NumberOfTubes, (Me.TubeInsideDiameter / 1000.0#), (Me.TubeWallThickness / 1000.0#), (Me.TubeLength / 1000.0#), (Me.UTubeBend / 1000.0#))
    End With

        ' The cached m_Volume is what _ISPData.InternalVolume returns until the next call or a
        ' direct set.
        Return m_Volume
    End Function

  Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

  End Function

  Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

  End Function
End Class
