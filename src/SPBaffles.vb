''' <summary>
''' Baffle component. Most settings live in the BaffleProperties object it owns. Lengths are stored
''' there divided by 1000 and exposed here at their full value.
''' </summary>
Friend Class SPBaffles
  Implements _ISPData
  Implements _ISPComponent

  ''' <summary>
  ''' The only BaffleProperties this object works with. Class_Initialize creates it and no public
  ''' setter replaces it, so every delegating property, the public BaffleProperties getter and the
  ''' _ISPData BaffleProperties member all reach the same instance.
  ''' </summary>
  Private m_BaffleProperties As BaffleProperties
  ''' <summary>
  ''' Starts as Nothing, since Class_Initialize assigns no default name. The public ComponentName
  ''' and both interface ComponentName members read and write this one field.
  ''' </summary>
  Private m_ComponentName As String
  Private m_Present As Boolean
  ''' <summary>
  ''' The PassLayoutType property reads and writes only this field. Nothing here copies it into
  ''' BaffleProperties, so code working from the BaffleProperties instance alone does not see it.
  ''' </summary>
  Private m_PassLayoutType As mEnums.ePassLayoutType
  ''' <summary>
  ''' Like PassLayoutType and BaffleToShellClearance, this setting lives on SPBaffles itself rather
  ''' than in BaffleProperties. Class_Initialize puts it at False.
  ''' </summary>
  Private m_UseSpaces As Boolean
  Private m_InletLength As Single
  Private m_OutletLength As Single
  Private m_InletSpace As Single
  Private m_OutletSpace As Single
  ''' <summary>
  ''' Stored exactly as given, with no factor of 1000, unlike the lengths delegated to
  ''' BaffleProperties. The _ISPData Clearance member does not read it.
  ''' </summary>
  Private m_BaffleToShellClearance As Single
  ''' <summary>
  ''' ComponentWeight passes this value unchanged as its last argument, reading it at the moment of
  ''' the call, so set Density before weighing. Until then it holds the Single default of 0.
  ''' </summary>
  Private m_Density As Single
  Private m_SingleBaffleWeight As Single
  ''' <summary>
  ''' Stays 0 until ComponentWeight runs or a caller writes TotalBaffleWeight or the _ISPData Weight
  ''' member.
  ''' </summary>
  Private m_TotalBaffleWeight As Single
  ''' <summary>
  ''' ComponentWeight takes only the tube count from this object. The hole size it passes comes from
  ''' BaffleProperties instead, so both sources feed one weight result.
  ''' </summary>
  Private m_Tubes As SPTubes
  Private m_Volume As Single

  Public Property ComponentName() As String
    Get
      ComponentName = m_ComponentName
    End Get
    Set(ByVal value As String)
      m_ComponentName = value
    End Set
  End Property

  ''' <summary>
  ''' Reads and writes the flag kept in BaffleProperties, which the Number and BaffleType setters
  ''' also overwrite. If an explicit value must stick, set this after them.
  ''' </summary>
  Public Property Present() As Boolean
    Get
      Present = m_BaffleProperties.BafflesPresent
    End Get
    Set(ByVal value As Boolean)
      m_BaffleProperties.BafflesPresent = value
    End Set
  End Property

  ''' <summary>
  ''' The enum passes through the Short property of BaffleProperties. Values 0 and 3 switch Present
  ''' off, and any other value switches it on.
  ''' </summary>
  Public Property BaffleType() As mEnums.eBaffleType
    Get
      BaffleType = m_BaffleProperties.BaffleType
    End Get
    Set(ByVal Value As mEnums.eBaffleType)
      m_BaffleProperties.BaffleType = Value
    End Set
  End Property

  ''' <summary>
  ''' Cut and InnerCut are passed through unscaled, unlike the lengths below.
  ''' </summary>
  Public Property Cut() As Single
    Get
      Cut = m_BaffleProperties.BaffleCut
    End Get
    Set(ByVal Value As Single)
      ' ComponentWeight reads this back through Cut and passes it to the weight routine as stored,
      ' with no division.
      m_BaffleProperties.BaffleCut = Value
    End Set
  End Property

  ''' <summary>
  ''' Kept in BaffleProperties next to BaffleCut but not passed to the weight routine, so changing
  ''' it does not change what ComponentWeight returns.
  ''' </summary>
  Public Property InnerCut() As Single
    Get
      InnerCut = m_BaffleProperties.InnerBaffleCut
    End Get
    Set(ByVal Value As Single)
      m_BaffleProperties.InnerBaffleCut = Value
    End Set
  End Property

  ''' <summary>
  ''' Stored divided by 1000 and returned multiplied back. For example, setting 500 stores 0.5 and
  ''' reads back as 500, within Single rounding. Thickness, Diameter, TubeHoleDiameter,
  ''' SupportPlateDistance and TierodDiameter follow the same rule.
  ''' </summary>
  Public Property Pitch() As Single
    Get
      Pitch = (m_BaffleProperties.BafflePitch * 1000)
    End Get
    Set(ByVal Value As Single)
      ' Pitch is not an argument to the weight routine. ComponentWeight takes the baffle count
      ' from Number and derives nothing from spacing.
      m_BaffleProperties.BafflePitch = (Value / 1000)
    End Set
  End Property

  ''' <summary>
  ''' Also switches Present: 0 clears it, and any other value sets it.
  ''' </summary>
  Public Property Number() As Short
    Get
      Number = m_BaffleProperties.NumberOfBaffles
    End Get
    Set(ByVal Value As Short)
      ' The count reaches the weight routine as this Short, without scaling, alongside BaffleType.
      m_BaffleProperties.NumberOfBaffles = Value
    End Set
  End Property

  Public Property Thickness() As Single
    Get
      ' Same scaling as Pitch. Setting 10 stores 0.01 and this getter returns 10. ComponentWeight
      ' then divides that by 1000 again, handing 0.01 to the weight routine.
      Thickness = (m_BaffleProperties.BaffleThickness * 1000)
    End Get
    Set(ByVal Value As Single)
      m_BaffleProperties.BaffleThickness = (Value / 1000)
    End Set
  End Property

  Public Property Diameter() As Single
    Get
      ' Multiplying here and dividing again in ComponentWeight brings the stored figure back. Each
      ' step is Single arithmetic, so the value passed on can differ from the stored one in its
      ' last digit.
      Diameter = m_BaffleProperties.BaffleDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      m_BaffleProperties.BaffleDiameter = Value / 1000
    End Set
  End Property

  Public Property TubeHoleDiameter() As Single
    Get
      ' Setting 25.4 stores 0.0254. ComponentWeight reads 25.4 here, divides it back to 0.0254 and
      ' passes it next to the tube count taken from Tubes.
      TubeHoleDiameter = m_BaffleProperties.TubeHoleDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      m_BaffleProperties.TubeHoleDiameter = Value / 1000
    End Set
  End Property

  Public Property Orientation() As mEnums.eBaffleOrienatation
    Get
      ' The enum goes through with no conversion, and ComponentWeight does not use it.
      Orientation = m_BaffleProperties.BaffleOrientation
    End Get
    Set(ByVal Value As mEnums.eBaffleOrienatation)
      m_BaffleProperties.BaffleOrientation = Value
    End Set
  End Property

  Public Property UseSpaces() As Boolean
    Get
      UseSpaces = m_UseSpaces
    End Get
    Set(ByVal value As Boolean)
      m_UseSpaces = value
    End Set
  End Property

  Public Property SupportPlate() As Boolean
    Get
      ' Nothing in this class ties this flag to SupportPlateDistance. Each is set on its own, and
      ' neither enters ComponentWeight.
      SupportPlate = m_BaffleProperties.SupportPlate
    End Get
    Set(ByVal Value As Boolean)
      m_BaffleProperties.SupportPlate = Value
    End Set
  End Property

  Public Property SupportPlateDistance() As Single
    Get
      SupportPlateDistance = m_BaffleProperties.SupportPlateDistance * 1000
    End Get
    Set(ByVal Value As Single)
      ' The divisor is the Double literal 1000.0 rather than 1000, so in Visual Basic the quotient
      ' is computed as a Double before it is stored. The scaling is otherwise the same as Pitch.
      m_BaffleProperties.SupportPlateDistance = Value / 1000.0
    End Set
  End Property

  ''' <summary>
  ''' This count and the bundle-runner and tie-rod counts below pass straight through to
  ''' BaffleProperties as Short values with no scaling. None of them is used by ComponentWeight.
  ''' </summary>
  Public Property NumberOfSealingStrips() As Short
    Get
      NumberOfSealingStrips = m_BaffleProperties.NumberOfSealingStrips
    End Get
    Set(ByVal Value As Short)
      m_BaffleProperties.NumberOfSealingStrips = Value
    End Set
  End Property

  Public Property NumberOfBundleRunners() As Short
    Get
      NumberOfBundleRunners = m_BaffleProperties.NumberOfBundleRunners
    End Get
    Set(ByVal Value As Short)
      m_BaffleProperties.NumberOfBundleRunners = Value
    End Set
  End Property

  Public Property NumberOfTierods() As Short
    Get
      NumberOfTierods = m_BaffleProperties.NumberOfTierods
    End Get
    Set(ByVal Value As Short)
      m_BaffleProperties.NumberOfTierods = Value
    End Set
  End Property

  Public Property TierodDiameter() As Single
    Get
      ' Scaled like Pitch, so setting 12 stores 0.012 and reads back as 12. ComponentWeight does
      ' not use it.
      TierodDiameter = (m_BaffleProperties.TierodDiameter * 1000)
    End Get
    Set(ByVal Value As Single)
      m_BaffleProperties.TierodDiameter = (Value / 1000)
    End Set
  End Property

  ''' <summary>
  ''' Maps to NumberOfSupports in BaffleProperties. The inlet and outlet counts are held separately
  ''' and are not added in here.
  ''' </summary>
  Public Property NumberOfIntermediateSupports() As Short
    Get
      NumberOfIntermediateSupports = m_BaffleProperties.NumberOfSupports
    End Get
    Set(ByVal Value As Short)
      m_BaffleProperties.NumberOfSupports = Value
    End Set
  End Property

  Public Property NumberOfInletIntermediateSupports() As Short
    Get
      NumberOfInletIntermediateSupports = m_BaffleProperties.NumberOfInletSupports
    End Get
    Set(ByVal Value As Short)
      m_BaffleProperties.NumberOfInletSupports = Value
    End Set
  End Property

  Public Property NumberOfOutletIntermediateSupports() As Short
    Get
      NumberOfOutletIntermediateSupports = m_BaffleProperties.NumberOfOutletSupports
    End Get
    Set(ByVal Value As Short)
      m_BaffleProperties.NumberOfOutletSupports = Value
    End Set
  End Property

  Public Property Density() As Single
    Get
      Density = m_Density
    End Get
    Set(ByVal value As Single)
      m_Density = value
    End Set
  End Property

  ''' <summary>
  ''' This class never computes it. It holds whatever a caller stores.
  ''' </summary>
  Public Property SingleBaffleWeight() As Single
    Get
      SingleBaffleWeight = m_SingleBaffleWeight
    End Get
    Set(ByVal value As Single)
      m_SingleBaffleWeight = value
    End Set
  End Property

  ''' <summary>
  ''' Overwritten each time ComponentWeight runs. The _ISPData Weight member shares the same field.
  ''' </summary>
  Public Property TotalBaffleWeight() As Single
    Get
      TotalBaffleWeight = m_TotalBaffleWeight
    End Get
    Set(ByVal value As Single)
      m_TotalBaffleWeight = value
    End Set
  End Property

  Public Property PassLayoutType() As mEnums.ePassLayoutType
    Get
      PassLayoutType = m_PassLayoutType
    End Get
    Set(ByVal Value As mEnums.ePassLayoutType)
      m_PassLayoutType = Value
    End Set
  End Property

  Public Property BaffleToShellClearance() As Single
    Get
      BaffleToShellClearance = m_BaffleToShellClearance
    End Get
    Set(ByVal Value As Single)
      m_BaffleToShellClearance = Value
    End Set
  End Property

  ''' <summary>
  ''' These private members read and write the same fields as the public ComponentName and Density.
  ''' </summary>
  Private Property _ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
    Get
      _ISPComponent_ComponentName = m_ComponentName
    End Get
    Set(ByVal value As String)
      m_ComponentName = value
    End Set
  End Property

  Private Property _ISPComponent_Density() As Single Implements _ISPComponent.Density
    Get
      _ISPComponent_Density = m_Density
    End Get
    Set(ByVal value As Single)
      m_Density = value
    End Set
  End Property

  ''' <summary>
  ''' The placeholder members from here on have getters that return 0, False, vbNullString or
  ''' Nothing, and setters that discard the value. Callers that read the property-group members must
  ''' handle Nothing.
  ''' </summary>
  Private Property _ISPComponent_Identification() As String Implements _ISPComponent.Identification
    Get
      _ISPComponent_Identification = vbNullString
    End Get
    Set(ByVal value As String)

    End Set
  End Property

  Private ReadOnly Property _ISPComponent_XSize() As Single Implements _ISPComponent.XSize
    Get
      _ISPComponent_XSize = 0
    End Get
  End Property

  Private ReadOnly Property _ISPComponent_YSize() As Single Implements _ISPComponent.YSize
    Get
      _ISPComponent_YSize = 0
    End Get
  End Property

  Private Property _ISPData_Angle() As Single Implements _ISPData.Angle
    Get
      _ISPData_Angle = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  ''' <summary>
  ''' The one property-group member here that returns data: the same BaffleProperties instance the
  ''' public properties use.
  ''' </summary>
  Private ReadOnly Property _ISPData_BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
    Get
      _ISPData_BaffleProperties = Me.m_BaffleProperties
    End Get
  End Property

  Private Property _ISPData_BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
    Get
      _ISPData_BellowsDiameter = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_BellowsThickness() As Single Implements _ISPData.BellowsThickness
    Get
      _ISPData_BellowsThickness = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private ReadOnly Property _ISPData_BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
    Get
      _ISPData_BeltProperties = Nothing
    End Get
  End Property

  Private Property _ISPData_ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
    Get
      _ISPData_ChannelsideHubLength = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
    Get
      _ISPData_ChannelsideSpigotDepth = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
    Get
      _ISPData_ChannelsideWeldedJointType = vbNullString
    End Get
    Set(ByVal value As String)

    End Set
  End Property

  ''' <summary>
  ''' Returns 0 even when BaffleToShellClearance holds a value, because the two are not linked. Read
  ''' the public property for the stored figure.
  ''' </summary>
  Private Property _ISPData_Clearance() As Single Implements _ISPData.Clearance
    Get
      _ISPData_Clearance = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  ''' <summary>
  ''' Unlike the placeholders around it, this member keeps the value in m_ComponentName. A name set
  ''' through _ISPData is therefore also seen through ComponentName and _ISPComponent.
  ''' </summary>
  Private Property _ISPData_ComponentName() As String Implements _ISPData.ComponentName
    Get
      _ISPData_ComponentName = m_ComponentName
    End Get
    Set(ByVal value As String)
      m_ComponentName = value
    End Set
  End Property

  Private Property _ISPData_Concentric() As Boolean Implements _ISPData.Concentric
    Get
      _ISPData_Concentric = False
    End Get
    Set(ByVal value As Boolean)

    End Set
  End Property

  Private Property _ISPData_CrownRadius() As Single Implements _ISPData.CrownRadius
    Get
      _ISPData_CrownRadius = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  ''' <summary>
  ''' Also an exception to the placeholder pattern. Writes land in m_Density, the field
  ''' ComponentWeight reads, so setting Density through _ISPData changes the next computed weight.
  ''' </summary>
  Private Property _ISPData_Density() As Single Implements _ISPData.Density
    Get
      _ISPData_Density = m_Density
    End Get
    Set(ByVal value As Single)
      m_Density = value
    End Set
  End Property

  Private Property _ISPData_Diameter() As Single Implements _ISPData.Diameter
    Get
      ' Returns 0 and drops writes, so a caller holding this object as _ISPData sees no diameter.
      ' Only the public Diameter, backed by BaffleProperties, carries the value.
      _ISPData_Diameter = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_DishedHeadType() As Short Implements _ISPData.DishedHeadType
    Get
      _ISPData_DishedHeadType = 0
    End Get
    Set(ByVal value As Short)

    End Set
  End Property

  Private Property _ISPData_ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
    Get
      _ISPData_ExchangerOrientation = vbNullString
    End Get
    Set(ByVal value As String)

    End Set
  End Property

  Private Property _ISPData_ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
    Get
      _ISPData_ExpansionBellows = False
    End Get
    Set(ByVal value As Boolean)

    End Set
  End Property

  Private ReadOnly Property _ISPData_ExpansionJointProperties() As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
    Get
      _ISPData_ExpansionJointProperties = Nothing
    End Get
  End Property

  Private ReadOnly Property _ISPData_FlangeProperties() As FlangeProperties Implements _ISPData.FlangeProperties
    Get
      _ISPData_FlangeProperties = Nothing
    End Get
  End Property

  Private Property _ISPData_FlatHead() As Boolean Implements _ISPData.FlatHead
    Get
      _ISPData_FlatHead = False
    End Get
    Set(ByVal value As Boolean)

    End Set
  End Property

  Private Property _ISPData_FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
    Get
      _ISPData_FlatHeadSetInDistance = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_FlatHeadType() As Short Implements _ISPData.FlatHeadType
    Get
      _ISPData_FlatHeadType = 0
    End Get
    Set(ByVal value As Short)

    End Set
  End Property

  Private Property _ISPData_FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
    Get
      _ISPData_FlatHeadWidth = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private ReadOnly Property _ISPData_GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
    Get
      _ISPData_GeneralDataProperties = Nothing
    End Get
  End Property

  Private Property _ISPData_Height() As Single Implements _ISPData.Height
    Get
      _ISPData_Height = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  ''' <summary>
  ''' Not the same as the _ISPComponent InternalVolume function, which returns m_Volume. This
  ''' property returns 0 and ignores writes.
  ''' </summary>
  Private Property _ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
    Get
      _ISPData_InternalVolume = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
    Get
      _ISPData_KnuckleRadius = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_LargeDiameter() As Single Implements _ISPData.LargeDiameter
    Get
      _ISPData_LargeDiameter = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_Length() As Single Implements _ISPData.Length
    Get
      _ISPData_Length = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_Location() As Single Implements _ISPData.Location
    Get
      _ISPData_Location = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_NetThickness() As Single Implements _ISPData.NetThickness
    Get
      _ISPData_NetThickness = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private ReadOnly Property _ISPData_NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
    Get
      _ISPData_NozzleDomeProperties = Nothing
    End Get
  End Property

  Private ReadOnly Property _ISPData_NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
    Get
      _ISPData_NozzlePadProperties = Nothing
    End Get
  End Property

  Private ReadOnly Property _ISPData_NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
    Get
      _ISPData_NozzleProperties = Nothing
    End Get
  End Property

  Private ReadOnly Property _ISPData_ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
    Get
      _ISPData_ProcessProperties = Nothing
    End Get
  End Property

  ''' <summary>
  ''' The PropertyIdentification key is ignored, so every key reads Nothing and every write is
  ''' dropped.
  ''' </summary>
  Private Property _ISPData_Property(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
    Get
      _ISPData_Property = Nothing
    End Get
    Set(ByVal value As Object)

    End Set
  End Property

  Private Property _ISPData_ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
    Get
      _ISPData_ReinforcingPad = False
    End Get
    Set(ByVal value As Boolean)

    End Set
  End Property

  Private ReadOnly Property _ISPData_SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
    Get
      _ISPData_SaddleSupportProperties = Nothing
    End Get
  End Property

  Private Property _ISPData_ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
    Get
      _ISPData_ShellsideHubLength = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
    Get
      _ISPData_ShellsideJointType = 0
    End Get
    Set(ByVal value As Short)

    End Set
  End Property

  Private Property _ISPData_ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
    Get
      _ISPData_ShellsideSpigotDepth = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
    Get
      _ISPData_ShellsideWeldedJointType = vbNullString
    End Get
    Set(ByVal value As String)

    End Set
  End Property

  Private Property _ISPData_Standout() As Single Implements _ISPData.Standout
    Get
      _ISPData_Standout = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private ReadOnly Property _ISPData_ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
    Get
      _ISPData_ThermosyphonProperties = Nothing
    End Get
  End Property

  ''' <summary>
  ''' Like Diameter in this group, it reports 0. The scaled thickness is available only through the
  ''' public Thickness property.
  ''' </summary>
  Private Property _ISPData_Thickness() As Single Implements _ISPData.Thickness
    Get
      _ISPData_Thickness = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private ReadOnly Property _ISPData_TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
    Get
      _ISPData_TubeProperties = Nothing
    End Get
  End Property

  Private Property _ISPData_UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
    Get
      _ISPData_UnsupportedLength = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Private Property _ISPData_VisibleLength() As Single Implements _ISPData.VisibleLength
    Get
      _ISPData_VisibleLength = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  ''' <summary>
  ''' Shares its field with TotalBaffleWeight. It reports the last ComponentWeight result unless
  ''' something sets it in between.
  ''' </summary>
  Private Property _ISPData_Weight() As Single Implements _ISPData.Weight
    Get
      _ISPData_Weight = Me.m_TotalBaffleWeight
    End Get
    Set(ByVal value As Single)
      Me.m_TotalBaffleWeight = value
    End Set
  End Property

  Private Property _ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
    Get
      _ISPData_WeldedTo = 0
    End Get
    Set(ByVal value As Short)

    End Set
  End Property

  Private Property _ISPData_Width() As Single Implements _ISPData.Width
    Get
      _ISPData_Width = 0
    End Get
    Set(ByVal value As Single)

    End Set
  End Property

  Public Property Tubes() As SPTubes
    Get
      Tubes = m_Tubes
    End Get
    Set(ByVal Value As SPTubes)
      m_Tubes = Value
    End Set
  End Property

  ''' <summary>
  ''' Defaults to True through the BaffleProperties constructor.
  ''' </summary>
  Public Property MultiSegmentalStartingBaffle() As Boolean
    Get
      Return m_BaffleProperties.MultiSegmentalStartingBaffle
    End Get
    Set(ByVal value As Boolean)
      m_BaffleProperties.MultiSegmentalStartingBaffle = value
    End Set
  End Property

  ''' <summary>
  ''' Returns the live instance, not a copy. Changes made through it show up in every property here
  ''' that delegates to it.
  ''' </summary>
  Public ReadOnly Property BaffleProperties() As BaffleProperties
    Get
      BaffleProperties = m_BaffleProperties
    End Get
  End Property

  ''' <summary>
  ''' BaffleProperties must exist before any delegating property is used, or those properties throw
  ''' NullReferenceException. Tubes stays Nothing until it is assigned.
  ''' </summary>
  Private Sub Class_Initialize()

    ' Each SPBaffles gets a fresh instance here, so settings made on one component never show up
    ' in another through BaffleProperties.
    m_BaffleProperties = New BaffleProperties
    m_UseSpaces = False

  End Sub

  Public Sub New()
    Class_Initialize()
  End Sub

  Private Sub Class_Terminate()

    m_BaffleProperties = Nothing
    m_Tubes = Nothing

  End Sub

  ''' <summary>
  ''' Tubes must be set first, or reading m_Tubes.NumberOfTubes throws NullReferenceException.
  ''' Diameter, Thickness and TubeHoleDiameter are divided by 1000 again, so the call gets the
  ''' stored values; a Diameter of 800 goes in as 0.8. Cut and Number go in unscaled. The rear type
  ''' is read from DrawSubroutines.Details.Exchanger, so the result also depends on that shared
  ''' state.
  ''' </summary>
  Private Function _ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
    ' The With block supplies only .RearType. Every other argument is taken from this object at
    ' the moment of the call.
    With DrawSubroutines.Details.Exchanger
      ' The arguments are positional, so they line up with the weight routine's parameters in this
      ' order: rear type, count, type, diameter, thickness, cut, tube count, hole diameter,
      ' density. With Thickness set to 10 and TubeHoleDiameter to 19.05, the stored 0.01 and
      ' 0.01905 come back as 10 and 19.05. They are divided here, so the routine receives 0.01 and
      ' 0.01905.
      m_TotalBaffleWeight = WeightsAndVolumes.BaffleTotalWeight(.RearType, Me.Number, Me.BaffleType, Me.Diameter / 1000.0, Me.Thickness / 1000.0, Me.Cut, Me.m_Tubes.NumberOfTubes, Me.TubeHoleDiameter / 1000.0, m_Density)
    End With
    ' The result is also kept for TotalBaffleWeight and Weight.
    _ISPComponent_ComponentWeight = m_TotalBaffleWeight
  End Function

  Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw

  End Function

  Private Function _ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
    _ISPComponent_InternalVolume = m_Volume
  End Function

  Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

  End Function

  Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

  End Function

End Class
