' Models a tubesheet as a solid cylinder and implements the component, data, special-drawing and
' drawing interfaces. Its width and diameter fields report as the component's X and Y size.
' ComponentWeight divides both by 1000 and hands them, with the density, to
' WeightsAndVolumes.SolidCylinderWeight. Name, density, identification, fill settings and drawing
' view are stored and returned as set, and the internal volume is always 0.
Option Strict Off
Option Explicit On

Friend Class SPTubesheet
  Implements _ISPComponent
  Implements _ISPData
  Implements _ISPDrawSPecial
  Implements _ISPDraw
  Private m_ComponentName As String                 '  Stores the name of the component
  ''' <summary>
  ''' Density comes in through _ISPComponent.Density and is used unscaled in ComponentWeight; the
  ''' _ISPData.Density property does not share this field.
  ''' </summary>
  Private m_Density As Single                       '  Stores the density of the material of the component
  Private m_Weight As Single                        '  Stores the calculated weight of the component
  Private m_Volume As Single                        '  Stores the calculated internal volume of the component
  ''' <summary>
  ''' Diameter and width are kept in public units, 1000 times the values SolidCylinderWeight
  ''' receives.
  ''' </summary>
  Private m_Diameter As Single                      '  Stores a diametral dimension
  Private m_Width As Single                         '  Stores a width dimension
  Private m_Identification As String
  Private m_Filled As Boolean
  Private m_FillColour As Integer
  ''' <summary>
  ''' Holds the view chosen through _ISPDraw.DrawingView and returns it unchanged.
  ''' </summary>
  Private m_DrawingView As STDrawings.eComponentDrawingView

  '********'  MISC PROPERTIES SECTION
  '********'
  '**************************PROPERTY FOR ComponentName
  Private Property _ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
    Get
      _ISPComponent_ComponentName = m_ComponentName
    End Get
    Set(Value As String)
      m_ComponentName = Value
    End Set
  End Property
  '********'  MEASUREMENT PROPERTIES SECTION
  '********'
  '**************************PROPERTY FOR Density
  Private Property _ISPComponent_Density() As Single Implements _ISPComponent.Density
    Get
      _ISPComponent_Density = m_Density
    End Get
    Set(Value As Single)
      m_Density = Value
    End Set
  End Property
  '**************************PROPERTY FOR Identification
  Private Property _ISPComponent_Identification() As String Implements _ISPComponent.Identification
    Get
      ' Identification is kept as given and has no effect on the weight or the reported sizes.
      _ISPComponent_Identification = m_Identification
    End Get
    Set(Value As String)
      m_Identification = Value
    End Set
  End Property
  '********'  REDIRECTED PROPERTIES SECTION
  '********'
  '**************************PROPERTY FOR XSize
  Private ReadOnly Property _ISPComponent_XSize() As Single Implements _ISPComponent.XSize
    Get
      ' Width is reported as the X size and diameter as the Y size, both unscaled, so they match
      ' the units of the public dimensions.
      _ISPComponent_XSize = m_Width
    End Get
  End Property
  '**************************PROPERTY FOR YSize
  Private ReadOnly Property _ISPComponent_YSize() As Single Implements _ISPComponent.YSize
    Get
      _ISPComponent_YSize = m_Diameter
    End Get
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


    End Get
    Set(Value As String)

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


    End Get
    Set(Value As Single)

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


    End Get
    Set(Value As Single)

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
  Private ReadOnly Property _ISPData_TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
    Get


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


    End Get
    Set(Value As Single)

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

  '********'  LOCAL DRAW SUPPORT PROPERTIES SECTION
  '********'
  '**************************PROPERTY FOR DrawingView supports SPDraw just like SPSaddle
  Private Property _ISPDraw_DrawingView() As STDrawings.eComponentDrawingView Implements _ISPDraw.DrawingView
    Get
      ' Returns the last view assigned, or the enum's zero value if none has been set.
      _ISPDraw_DrawingView = m_DrawingView
    End Get
    Set(Value As STDrawings.eComponentDrawingView)
      m_DrawingView = Value
    End Set
  End Property

  '********'  DRAWING REQUIRED PROPERTIES SECTION
  '********'
  '**************************PROPERTY FOR FillColour
  Private Property _ISPDrawSPecial_FillColour() As Integer Implements _ISPDrawSPecial.FillColour
    Get
      ' Fill colour and filled flag are stored locally so drawing code can read back what it set;
      ' they start at 0 and False.
      _ISPDrawSPecial_FillColour = m_FillColour
    End Get
    Set(Value As Integer)
      m_FillColour = Value
    End Set
  End Property
  '**************************PROPERTY FOR Filled
  Private Property _ISPDrawSPecial_Filled() As Boolean Implements _ISPDrawSPecial.Filled
    Get
      _ISPDrawSPecial_Filled = m_Filled
    End Get
    Set(Value As Boolean)
      m_Filled = Value
    End Set
  End Property
  Private Property _ISPDrawSPecial_Highlight() As Boolean Implements _ISPDrawSPecial.Highlight
    Get


    End Get
    Set(Value As Boolean)

    End Set
  End Property

  '********************************************************************************************
  'Description:   Calculate the tubesheet weight
  '
  'Parameters:    void
  '
  'Returns:       Tubesheet weight
  '
  'Modification history:
  '
  'Date        Change
  '20/01/2010  Added new file
  '********************************************************************************************
  Private Function _ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
    ' BEGIN:*****Variable Declarations*****
    ' -------------------- OUTPUTS -------------------
    Dim weight As Single = 0
    ' END:  *****Variable Declarations*****

    ' Calculate the tubesheet weight
    weight = WeightsAndVolumes.SolidCylinderWeight((Me.m_Diameter / 1000.0#), (Me.m_Width / 1000.0#), Me.m_Density)

        ' The weight comes from diameter and width divided by 1000 and the stored density, so a
        ' diameter of 1000 and width of 50 reach SolidCylinderWeight as 1.0 and 0.05. Nothing is
        ' cached: each call recomputes from the current fields.
        Return weight
    End Function

    '***drawing functions of tubesheet to be implemented when views of interface change

    Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw

    End Function

    '********************************************************************************************
    'Description:   Calculate the tubesheet volume
    '
    'Parameters:    void
    '
    'Returns:       Tubesheet volume
    '
    'Modification history:
    '
    'Date        Change
    '20/01/2010  Added new file
    '********************************************************************************************
    Private Function _ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
        ' The tubesheet is treated as solid, so its internal volume is always 0 whatever its
        ' dimensions.
        Return 0
    End Function

  Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

  End Function

  Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

  End Function

  Private Function _ISPDraw_Draw() As Integer Implements _ISPDraw.Draw

  End Function
End Class
