Option Strict Off
Option Explicit On

Imports ATVDrawUtils
Imports ATVDB2Exchanger
Imports BelneLia.EDR.Drawing

''' <summary>
''' A single nozzle on a shell-and-tube exchanger. It keeps the nozzle, pad and belt records, draws
''' itself on a dished head, cylinder or cone, and adds its weight and volume to the exchanger
''' totals.
''' </summary>
Friend Class SPNozzle
  Implements _ISPComponent
  Implements _ISPData
  Implements _ISPDrawSpecial

  ' Corresponds to tbl_Nozzle data
  Private m_NozzleProperties As NozzleProperties

  ' Corresponds to tbl_NozzlePad data
  Private m_NozzlePadProperties As NozzlePadProperties

  ' Corresponds to tbl_Belt data
  Private m_BeltProperties As BeltProperties

  ' Related objects
  Private m_ImpingementPlate As SPLongitudinalBaffle
  ' Identifies optional bolted covers
  Private m_BoltedCover As SPPlate
  Private m_NozzlePad As SPNozzlePad
  Private m_NozzleDome As SPNozzleDome

  ' Component fields
  Private m_ComponentName As String
  Private m_Density As Single
  Private m_Weight As Single
  Private m_Volume As Single
  Private m_Identification As String
  Private m_XCentre As Single
  Private m_YCentre As Single
  Private m_MinLocation As Single
  Private m_Fabrication As String
  Private m_NominalPipeSize As String
  Private m_Schedule As String
  Private m_ReinforcingPad As Boolean
  Private m_NozzleFlange As SPFlange
  Private m_FlangeWeight As Single
  Private m_PipeWeight As Single
  Private m_FlangeVolume As Single
  Private m_PipeVolume As Single
  Private m_Position As mEnums.eNozzlePosition
  Private m_Cylinder As SPCylinder
  Private m_DHead As SPDishedHead
  Private m_Rr As SPEnvelope

  Private m_EnvelopeIdent As String
  Private m_Side As STDrawings.eSPProcessSide
  Private m_XBase As Single
  Private m_YBase As Single

  ' Identifies the position of the impingement plate
  Private m_ImpingementPlateXPosition As Single
  Private m_ImpingementPlateYPosition As Single
  Private m_ImpingementPlateDegreesFromVertical As Single

  ' Used to describe Nozzles on programmer specified positions
  Private m_GivenLocation As Single

  ' Informs program of calculated location when nozzle is positioned automatically.
  ' Also informs program of user specified location when nozzle is positioned manually.
  Private m_ActualLocation As Single

  ' Identifies whether the location specified for a nozzle was set by the user.
  Private m_LocationSetByUser As Boolean

  ' Nozzle designation read from the data file
  Private m_DefaultNozzleDesignation As String

  ' Determines whether the flange should be built by the SPFlange class or supplied
  ' complete by the client. When the flange data is supplied the FlangeDataSupplied property
  ' is set to TRUE
  Private m_FlangeDataSupplied As Boolean

  ' Determines whether the general identification block is to be drawn.
  Private m_DrawIdentification As Boolean

  ' Determines whether the nozzle identification is to be drawn on the cross
  ' section view of the drawing.
  Private m_DrawCrossSectionIdentification As Boolean

  ' Determines whether a dual flow arrow is to be drawn on nozzles or just
  ' a single flow arrow. The default value is FALSE and that a single flow arrow
  ' will be drawn.
  Private m_DrawDoubleFlowArrow As Boolean

  ' Allows cones attached to the nozzle to be drawn with the correct orientation.
  Private m_Cone As SPCone

  ' Corresponds to tbl_Belt data
  Private m_Belt As SPBelt

  Private m_Highlight As Boolean
  Private m_Filled As Boolean
  Private m_FillColour As Integer

  Const Pi As Double = 3.14159265358979

  ' Represents a collection of impingement rod lines.
  Private m_ImpingementRodLines As List(Of SPTubeLine)

#Region "Class Methods"

  ' Calculates the nozzle pipe length from the intersection of the nozzle
  ' with the shell or cone it is welded to.
  Public Function CalculateNozzlePipeLength() As Single
    Dim OuterEndX, OuterBaseX, OuterBaseY, OuterEndY, InnerBaseX, InnerEndX, InnerEndY, InnerBaseY As Single
    Dim CosA, SinA, PipeLen, OuterLength, InnerLength, OuterOffset, HalfDia, Intersection As Single
    Dim IntersectRadius, CircleRadius, InnerOffset, XShift, YShift, OuterDepth, NozzleRadius, InnerDepth, ShellRadius, DiaNozzle As Single
    Dim AxisAngle As Single = Angle
    Dim NozzleOffset As Single
    Dim NozzleSetType As mEnums.eNozzleSetType = SetType
    DiaNozzle = Diameter
    NozzleOffset = Offset
    Dim NozzleStandout As Single = Standout
    Dim SetThrough As Single
    Dim FlangeLength As Object = FlangeHeightL
    SetThrough = SetThroughDistance
    Dim DomeHeight As Single

    ' A dome takes up part of the standout, so its height at the nozzle radius is removed from the
    ' pipe length.
    If Dome.DomeType <> 0 Then
      DomeHeight = Dome.FindYCoordinateFromX(DiaNozzle / 2)
    Else
      DomeHeight = 0
    End If

    ' The axis angle is held in degrees, and Math.Cos and Math.Sin need radians.
    CosA = Math.Cos(Pi * AxisAngle / 180)
    SinA = Math.Sin(Pi * AxisAngle / 180)

    ' A set-on nozzle meets the outside of the wall, so the wall thickness is added to the radius.
    ' A set-through nozzle is measured to Diameter/2 only.
    If NozzleSetType = mEnums.eNozzleSetType.sSetOn Then
      If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
        ' A concentric cone, or an axis pointing away from the 90 to 270 degree range, uses the
        ' large-end radius. Diameter/2 + (LargeDiameter − Diameter)/2 reduces to LargeDiameter/2.
        ' For example, 500 and 700 give 250 + 100 = 350.
        If m_Cone.Concentric Or (AxisAngle < 90 Or AxisAngle > 270) Then
          ShellRadius = m_Cone.Thickness + m_Cone.Diameter / 2 + (m_Cone.LargeDiameter - m_Cone.Diameter) / 2
        Else
          ShellRadius = m_Cone.Thickness + m_Cone.Diameter / 2
        End If
      Else
        ShellRadius = m_Cylinder.Thickness + m_Cylinder.Diameter / 2
      End If
    Else
      If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
        If m_Cone.Concentric Or (AxisAngle < 90 Or AxisAngle > 270) Then
          ShellRadius = m_Cone.Diameter / 2 + (m_Cone.LargeDiameter - m_Cone.Diameter) / 2
        Else
          ShellRadius = m_Cone.Diameter / 2
        End If
      Else
        ShellRadius = m_Cylinder.Diameter / 2
      End If
    End If

    IntersectRadius = ShellRadius
    HalfDia = DiaNozzle / 2
    Intersection = 0
    ' This is the depth of the shell wall below the nozzle's outer edge, sqrt(R² − (r + offset)²).
    ' For example, R 500, r 100 and offset 200 give sqrt(250000 − 90000) = 400. It stays 0 when
    ' the edge lies outside the shell circle.
    If IntersectRadius * IntersectRadius > (HalfDia + NozzleOffset) * (HalfDia + NozzleOffset) Then
      Intersection = Math.Sqrt(IntersectRadius * IntersectRadius - (HalfDia + NozzleOffset) * (HalfDia + NozzleOffset))
    End If

    ' The pipe runs from the shell to the flange. Standout is reduced by the shell depth, the full
    ' flange length and any dome height.
    PipeLen = -Intersection + (NozzleStandout - FlangeLength - DomeHeight)

    ' H and S types also lose the reduced length and the taper height, which is half the diameter
    ' step × tan 60°. For example, diameters 200 and 150 give 25 × 1.732 = 43.3.
    If NozzleType = mEnums.eNozzleType.nHType Or NozzleType = mEnums.eNozzleType.nSType Then
      PipeLen = PipeLen - ReducedLength
      PipeLen = PipeLen - 0.5 * (DiaNozzle - ReducedDiameter) * Math.Tan(60 * Pi / 180)
    End If

    XShift = 0.5 * NozzleOffset * CosA
    YShift = 0.5 * NozzleOffset * SinA
    CircleRadius = ShellRadius
    OuterOffset = NozzleOffset + DiaNozzle / 2
    InnerOffset = NozzleOffset - DiaNozzle / 2

    ' When the outer edge clears the shell circle, both sides start at depth 0.
    If OuterOffset > CircleRadius Then
      OuterDepth = 0
      InnerDepth = 0
    Else
      If OuterOffset ^ 2 > CircleRadius ^ 2 Then
        OuterDepth = 0
      Else
        OuterDepth = Math.Sqrt(CircleRadius ^ 2 - OuterOffset ^ 2)
      End If
      If InnerOffset ^ 2 > CircleRadius ^ 2 Then
        InnerDepth = 0
      Else
        InnerDepth = Math.Sqrt(CircleRadius ^ 2 - InnerOffset ^ 2)
      End If
    End If

    NozzleRadius = DiaNozzle / 2
    ' These are the four corners of the pipe, rotated by the axis angle. The outer side is at
    ' +radius and the inner side at −radius. Both ends use OuterDepth + PipeLen, so the far end is
    ' square, and only the bases differ.
    OuterBaseX = NozzleRadius * CosA + OuterDepth * SinA + XShift
    OuterBaseY = OuterDepth * CosA - NozzleRadius * SinA + YShift
    OuterEndX = NozzleRadius * CosA + (OuterDepth + PipeLen) * SinA + XShift
    OuterEndY = (OuterDepth + PipeLen) * CosA - NozzleRadius * SinA + YShift
    InnerEndX = -NozzleRadius * CosA + (OuterDepth + PipeLen) * SinA + XShift
    InnerEndY = (OuterDepth + PipeLen) * CosA + NozzleRadius * SinA + YShift
    InnerBaseX = -NozzleRadius * CosA + InnerDepth * SinA + XShift
    InnerBaseY = InnerDepth * CosA + NozzleRadius * SinA + YShift

    OuterLength = Math.Sqrt((OuterEndX - OuterBaseX) ^ 2 + (OuterEndY - OuterBaseY) ^ 2)
    InnerLength = Math.Sqrt((InnerEndX - InnerBaseX) ^ 2 + (InnerEndY - InnerBaseY) ^ 2)

    ' The longer side is taken so that the pipe cut reaches the shell at its lowest point. A
    ' set-through nozzle adds the set-through distance to that side.
    If OuterLength > InnerLength Then
      If NozzleSetType = mEnums.eNozzleSetType.sSetThrough Then
        OuterLength = OuterLength + SetThrough
      End If
      ' The result is stored through the PipeLength property, which keeps it in metres.
      PipeLength = Utils.RoundUpToNearestFraction(OuterLength)
    Else
      If NozzleSetType = mEnums.eNozzleSetType.sSetThrough Then
        InnerLength = InnerLength + SetThrough
      End If
      PipeLength = Utils.RoundUpToNearestFraction(InnerLength)
    End If
  End Function

  ''' <summary>
  ''' Only the records, dome, impingement plate and rod list are created here. The flange, pad,
  ''' belt, cylinder, head, cone and envelope must be assigned before any property or draw method
  ''' that uses them.
  ''' </summary>
  Private Sub Class_Initialize()
    m_NozzleProperties = New NozzleProperties()
    m_NozzlePadProperties = New NozzlePadProperties()
    m_BeltProperties = New BeltProperties()
    m_NozzleDome = New SPNozzleDome()
    m_ImpingementPlate = New SPLongitudinalBaffle()
    m_ImpingementRodLines = New List(Of SPTubeLine)

    ' This back reference lets the NozzleProperties record reach the nozzle that owns it.
    m_NozzleProperties.MyNozzle = Me

    m_Highlight = False
    m_Filled = False
    m_LocationSetByUser = False
    m_FlangeDataSupplied = False
    m_DrawIdentification = True

    m_DrawCrossSectionIdentification = True

    m_DrawDoubleFlowArrow = False

    m_NozzleProperties.Impingement = False
  End Sub

  Sub New()
    Class_Initialize()
  End Sub

  Private Sub Class_Terminate()

    m_NozzleProperties = Nothing
    m_NozzlePadProperties = Nothing
    m_NozzleDome = Nothing
    m_ImpingementPlate = Nothing
    m_ImpingementRodLines = Nothing
    m_BeltProperties = Nothing

    m_NozzleFlange = Nothing
    m_BoltedCover = Nothing
    m_NozzlePad = Nothing
    m_Cylinder = Nothing
    m_DHead = Nothing
    m_Rr = Nothing
    m_Cone = Nothing
    m_Belt = Nothing
  End Sub

#End Region

#Region "Component interface"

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

  Friend Property Identification() As String Implements _ISPComponent.Identification
    Get
      Identification = m_Identification
    End Get
    Set(ByVal Value As String)
      m_Identification = Value
    End Set
  End Property

#End Region

#Region "Component public properties"

  Public ReadOnly Property ComponentName() As String
    Get
      ComponentName = m_ComponentName
    End Get
  End Property

  ' Variable: m_NozzleProperties.OutsideDiameter
  ' Synonym:  Diameter
  ' Units:    Model Units
  ' Comment:  Outside diameter of the nozzle.
  Public Property Diameter() As Single
    Get
      ' NozzleProperties holds lengths in metres, and every such property here shows them ×1000 in
      ' model units. For example, a stored 0.2191 reads as 219.1. Keep the /1000 and ×1000 pairs
      ' matched in any new property.
      Diameter = m_NozzleProperties.OutsideDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleProperties.OutsideDiameter = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.Thickness
  ' Synonym:  Thickness
  ' Units:    Model Units
  ' Comment:  Nozzle thickness.
  Public Property Thickness() As Single
    Get
      Thickness = m_NozzleProperties.Thickness * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleProperties.Thickness = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.InsideDiameter
  ' Synonym:  InsideDiameter
  ' Units:    Model Units
  ' Comment:  Inside diameter of the branch.
  Public Property InsideDiameter() As Single
    Get
      InsideDiameter = m_NozzleProperties.InsideDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleProperties.InsideDiameter = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.PipeLength
  ' Synonym:  PipeLength
  ' Units:    Model Units
  ' Comment:  Length of the nozzle.
  Public Property PipeLength() As Single
    Get
      PipeLength = m_NozzleProperties.PipeLength * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleProperties.PipeLength = Value / 1000
    End Set
  End Property

  ' Corresponds to tbl_DishedHead data
  Friend Property DHead() As SPDishedHead
    Get
      DHead = m_DHead
    End Get
    Set(ByVal Value As SPDishedHead)
      m_DHead = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.WeldsTo
  ' Synonym:  WeldsTo
  ' Units:    String
  ' Comment:  Type of component the nozzle attaches to.
  Public Property WeldsTo As String
    Get
      WeldsTo = m_NozzleProperties.WeldsTo
    End Get
    Set(Value As String)
      m_NozzleProperties.WeldsTo = Value
    End Set
  End Property

  ' Corresponds to tbl_Cylinder data
  Friend Property Cylinder() As SPCylinder
    Get
      Cylinder = m_Cylinder
    End Get
    Set(ByVal Value As SPCylinder)
      m_Cylinder = Value
    End Set
  End Property

  Private ReadOnly Property XSize() As Single Implements _ISPComponent.XSize
    Get
    End Get
  End Property

  Private ReadOnly Property YSize() As Single Implements _ISPComponent.YSize
    Get
    End Get
  End Property

  Friend ReadOnly Property XBase() As Single
    Get
      XBase = m_XBase
    End Get
  End Property

  Friend ReadOnly Property YBase() As Single
    Get
      YBase = m_YBase
    End Get
  End Property

  ' Corresponds to tbl_Nozzle and tbl_NozzlePad
  Friend Property ProcessSide() As STDrawings.eSPProcessSide
    Get
      ProcessSide = m_Side
    End Get
    Set(ByVal Value As STDrawings.eSPProcessSide)
      m_Side = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.Location
  ' Synonym:  TrueLocation
  ' Units:    Model Units
  ' Comment:  Location of the nozzle component axis.
  '           See also Location which is the location of the nozzle axis.
  Public Property TrueLocation() As Single
    Get
      ' TrueLocation is the nozzle record's Location field, and Location reads NozzlePosition.
      ' They are separate values.
      TrueLocation = m_NozzleProperties.Location * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.Location = Value / 1000
    End Set
  End Property

  Public Property Location() As Single
    Get
      Location = m_NozzleProperties.NozzlePosition * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.NozzlePosition = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.Standout
  ' Synonym:  Standout
  ' Units:    Model Units
  ' Comment:  Distance between nozzle axis and nozzle-to-cylinder intersection.
  Public Property Standout() As Single
    Get
      Standout = m_NozzleProperties.Standout * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.Standout = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.SetThroughDistance
  ' Synonym:  SetThroughDistance
  ' Units:    Model Units
  ' Comment:  Distance between the inner surface of the component the nozzle is set
  '           through and the end of the nozzle.
  Public Property SetThroughDistance() As Single
    Get
      SetThroughDistance = m_NozzleProperties.SetThroughDistance * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.SetThroughDistance = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.Offset
  ' Synonym:  Offset
  ' Units:    Model Units
  ' Comment:  The distance the nozzle is offset from the vertical centre line.
  Public Property Offset() As Single
    Get
      Offset = m_NozzleProperties.Offset * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.Offset = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.HorDisp
  ' Synonym:  HorDisp
  ' Units:    Model Units
  ' Comment:  Distance between nozzle axis and cylinder axis if nozzle axis is at any other
  '           angle than 0, 90, 180 or 270 degrees.
  Public Property HorDisp() As Single
    Get
      HorDisp = m_NozzleProperties.HorDisp * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.HorDisp = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.VerDisp
  ' Synonym:  VerDisp
  ' Units:    Model Units
  ' Comment:  Distance between nozzle axis and cylinder axis.
  Public Property VerDisp() As Single
    Get
      VerDisp = m_NozzleProperties.VerDisp * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.VerDisp = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleFlange.Width
  ' Synonym:  FlangeHeightT
  ' Units:    Model Units
  ' Comment:  Thickness of the flange.
  '           Do not allow the NozzleProperties module to change this if the
  '           flange data was supplied by the calling client program.
  Public Property FlangeHeightT() As Single
    Get
      ' Flange values are held by SPFlange in model units, so there is no ×1000 scaling here,
      ' unlike the NozzleProperties fields.
      FlangeHeightT = m_NozzleFlange.Width
    End Get
    Set(Value As Single)
      ' Writes are ignored when the client supplied the flange, so its values are never
      ' overwritten by computed ones.
      If m_FlangeDataSupplied = False Then
        m_NozzleFlange.Width = Value
      End If
    End Set
  End Property

  ' Variable: m_NozzleFlange.HubWidth
  ' Synonym:  FlangeHeightL
  ' Units:    Model Units
  ' Comment:  Distance from the end of the pipe to the outside face of the pipe flange.
  '           Do not allow the NozzleProperties module to change this if the
  '           flange data was supplied by the calling client program.
  Public Property FlangeHeightL() As Single
    Get
      ' FlangeHeightL is Width plus HubWidth, and the setter stores the difference so the getter
      ' gives back the value set. For example, with Width 30, setting 80 stores HubWidth 50. Set
      ' FlangeHeightT first, or HubWidth is worked out against the old Width.
      FlangeHeightL = m_NozzleFlange.Width + m_NozzleFlange.HubWidth
    End Get
    Set(ByVal Value As Single)
      If m_FlangeDataSupplied = False Then
        m_NozzleFlange.HubWidth = Value - m_NozzleFlange.Width
      End If
    End Set
  End Property

  ' Variable: m_NozzleProperties.AxisAngle
  ' Synonym:  Angle
  ' Units:    Degrees
  ' Comment:  Orientation angle of the nozzle with respect to the positive x-axis.
  Public Property Angle() As Single
    Get
      Angle = m_NozzleProperties.AxisAngle
    End Get
    Set(Value As Single)
      m_NozzleProperties.AxisAngle = Value
    End Set
  End Property

  Public Property XCentre() As Single
    Get
      XCentre = m_XCentre
    End Get
    Set(ByVal Value As Single)
      m_XCentre = Value
    End Set
  End Property

  Public Property YCentre() As Single
    Get
      YCentre = m_YCentre
    End Get
    Set(ByVal Value As Single)
      m_YCentre = Value
    End Set
  End Property

  Public Property MinLocation() As Single
    Get
      MinLocation = m_MinLocation
    End Get
    Set(ByVal Value As Single)
      m_MinLocation = Value
    End Set
  End Property

  ' Variable: m_NozzleFlange.InsideDiameter
  ' Synonym:  HubDiameter
  ' Units:    Model Units
  ' Comment:  Diameter of the flange hub.
  '           Do not allow the NozzleProperties module to change this if the
  '           flange data was supplied by the calling client program.
  Public Property HubDiameter() As Single
    Get
      ' The hub diameter is the flange InsideDiameter plus twice Thickness2, and the setter
      ' inverts this. For example, InsideDiameter 200 with Thickness2 10 gives 220. Thickness2
      ' must be set before this, or the stored InsideDiameter is wrong.
      HubDiameter = m_NozzleFlange.InsideDiameter + 2 * m_NozzleFlange.Thickness2
    End Get
    Set(ByVal Value As Single)
      If m_FlangeDataSupplied = False Then
        m_NozzleFlange.InsideDiameter = Value - 2 * m_NozzleFlange.Thickness2
      End If
    End Set
  End Property

  Public Property PipeVolume() As Single
    Get
      PipeVolume = m_PipeVolume
    End Get
    Set(ByVal Value As Single)
      m_PipeVolume = Value
    End Set
  End Property

  Public Property FlangeVolume() As Single
    Get
      FlangeVolume = m_FlangeVolume
    End Get
    Set(ByVal Value As Single)
      m_FlangeVolume = Value
    End Set
  End Property

  Public Property PipeWeight() As Single
    Get
      PipeWeight = m_PipeWeight
    End Get
    Set(ByVal Value As Single)
      m_PipeWeight = Value
    End Set
  End Property

  Public Property FlangeWeight() As Single
    Get
      FlangeWeight = m_FlangeWeight
    End Get
    Set(ByVal Value As Single)
      m_FlangeWeight = Value
    End Set
  End Property

  ''' <summary>
  ''' The getter reads the flange's density. The setter also writes it to the nozzle record so that
  ''' the two agree.
  ''' </summary>
  Public Property FlangeDensity() As Single
    Get
      Dim obj As _ISPComponent
      obj = m_NozzleFlange
      FlangeDensity = obj.Density
      obj = Nothing
    End Get
    Set(ByVal Value As Single)
      Dim obj As _ISPComponent
      m_NozzleProperties.FlangeDensity = Value
      obj = m_NozzleFlange
      obj.Density = Value
      obj = Nothing
    End Set
  End Property

  Public Property NozzleFlange() As SPFlange
    Get
      NozzleFlange = m_NozzleFlange
    End Get
    Set(ByVal Value As SPFlange)
      m_NozzleFlange = Value
    End Set
  End Property

  ' Variable: m_NozzlePadProperties.ReinforcingPadDiameter
  ' Synonym:  ReinforcingPadDiameter
  ' Units:    Model Units
  ' Comment:  The diameter of the reinforcing pad
  Public Property ReinforcingPadDiameter() As Single
    Get
      ReinforcingPadDiameter = m_NozzlePadProperties.ReinforcingPadDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      ' The record keeps metres and the pad object keeps model units, so both are written.
      ' m_NozzlePad must be assigned before this setter runs.
      m_NozzlePadProperties.ReinforcingPadDiameter = Value / 1000
      m_NozzlePad.Diameter = Value
    End Set
  End Property

  ' Variable: m_NozzlePadProperties.ReinforcingPadThickness
  ' Synonym:  ReinforcingPadThickness
  ' Units:    Model Units
  ' Comment:  The thickness of the reinforcing pad.
  Public Property ReinforcingPadThickness() As Single
    Get
      ReinforcingPadThickness = m_NozzlePadProperties.ReinforcingPadThickness * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzlePadProperties.ReinforcingPadThickness = Value / 1000
      m_NozzlePad.Thickness = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.ReinforcementLength
  ' Synonym:  ReinforcementLength
  ' Units:    Model Units
  ' Comment:  Length from vessel surface to nozzle neck.
  Public Property ReinforcementLength() As Single
    Get
      ReinforcementLength = m_NozzleProperties.ReinforcementLength * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.ReinforcementLength = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.ReducedLength
  ' Synonym:  ReducedLength
  ' Units:    Model Units
  ' Comment:  Length from vessel surface to reduced end of nozzle neck.
  Public Property ReducedLength() As Single
    Get
      ReducedLength = m_NozzleProperties.ReducedLength * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.ReducedLength = Value / 1000
    End Set
  End Property

  ' Variable: m_NozzleProperties.ReducedDiameter
  ' Synonym:  ReducedDiameter
  ' Units:    Model Units
  ' Comment:  Diameter of reduced end of nozzle neck.
  Public Property ReducedDiameter() As Single
    Get
      ReducedDiameter = m_NozzleProperties.ReducedDiameter * 1000
    End Get
    Set(Value As Single)
      m_NozzleProperties.ReducedDiameter = Value / 1000
    End Set
  End Property

  Public Property ReinforcingPad() As Boolean
    Get
      ReinforcingPad = m_ReinforcingPad
    End Get
    Set(ByVal Value As Boolean)
      m_ReinforcingPad = Value
    End Set
  End Property

  ' Used to obtain Schedule Thickness that is then used to
  ' calculate the inside diameter of the pipe
  ' Variable: tbl_Nozzle.Schedule
  Public Property Schedule() As String
    Get
      Schedule = m_Schedule
    End Get
    Set(ByVal Value As String)
      m_Schedule = Value
    End Set
  End Property

  Public Property NominalPipeSize() As String
    Get
      NominalPipeSize = m_NominalPipeSize
    End Get
    Set(ByVal Value As String)
      m_NominalPipeSize = Value
    End Set
  End Property

  Public Property Fabrication() As String
    Get
      Fabrication = m_Fabrication
    End Get
    Set(ByVal Value As String)
      m_Fabrication = Value
    End Set
  End Property

  ' Variable: m_NozzleFlange.Diameter
  ' Synonym:  FlangeDiameter
  ' Units:    Model Units
  ' Comment:  Outer diameter of the flange.
  '           Do not allow the NozzleProperties module to change this if the
  '           flange data was supplied by the calling client program.
  Public Property FlangeDiameter As Single
    Get
      FlangeDiameter = m_NozzleFlange.Diameter
    End Get
    Set(ByVal Value As Single)
      If Not m_FlangeDataSupplied Then
        m_NozzleFlange.Diameter = Value
      End If
    End Set
  End Property

  Public Property EnvelopeIdentification() As String
    Get
      EnvelopeIdentification = m_EnvelopeIdent
    End Get
    Set(ByVal Value As String)
      m_EnvelopeIdent = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.SetType
  ' Synonym:  SetType
  ' Units:    Integer
  ' Comment:  Describes whether nozzle is set on or through the main cylinder.
  Public Property SetType() As mEnums.eNozzleSetType
    Get
      SetType = m_NozzleProperties.SetType
    End Get
    Set(Value As mEnums.eNozzleSetType)
      m_NozzleProperties.SetType = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.NozzleFunction
  ' Synonym:  NozzleFunction
  ' Units:    String
  ' Comment:  Describes the function of the nozzle. What services it provides. For example: Vent, Drain
  '           Sample.
  Public Property NozzleFunction() As String
    Get
      NozzleFunction = m_NozzleProperties.NozzleFunction
    End Get
    Set(Value As String)
      m_NozzleProperties.NozzleFunction = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.BlindFlange
  ' Synonym:  BlindFlange
  ' Units:    Boolean
  ' Comment:  Blind flange on the end of the nozzle.
  Public Property BlindFlange() As Boolean
    Get
      BlindFlange = m_NozzleProperties.BlindFlange
    End Get
    Set(ByVal Value As Boolean)
      m_NozzleProperties.BlindFlange = Value
    End Set
  End Property

  ' Corresponds to tbl_Envelope data
  Public Property Envelope() As SPEnvelope
    Get
      Envelope = m_Rr
    End Get
    Set(ByVal Value As SPEnvelope)
      m_Rr = Value
    End Set
  End Property

  ' Synonym:  Position
  ' Units:    Enumeration
  ' Comment:  Position of the nozzle.
  Public Property Position() As mEnums.eNozzlePosition
    Get
      Position = m_Position
    End Get
    Set(ByVal Value As mEnums.eNozzlePosition)
      m_Position = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.NozzleType
  ' Synonym:  NozzleType
  ' Units:    Enumeration
  ' Comment:  ASME fabrication flange, ASME integral flange, UG-45 processed nozzle flange or opening only.
  Public Property NozzleType() As mEnums.eNozzleType
    Get
      NozzleType = m_NozzleProperties.NozzleType
    End Get
    Set(ByVal Value As mEnums.eNozzleType)
      m_NozzleProperties.NozzleType = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.NPS
  ' Synonym:  NPS
  ' Units:    Integer
  ' Comment:  Nominal Pipe Size in inches.
  Public Property NPS() As Short
    Get
      NPS = m_NozzleProperties.NPS
    End Get
    Set(ByVal Value As Short)
      m_NozzleProperties.NPS = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.Rating
  ' Synonym:  Rating
  ' Units:    Integer
  ' Comment:  Pressure rating with respect to ASME Standards.
  Public Property Rating() As Short
    Get
      Rating = m_NozzleProperties.Rating
    End Get
    Set(Value As Short)
      m_NozzleProperties.Rating = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.WallThickness
  ' Synonym:  WallThickness
  ' Units:    Integer
  ' Comment:  Nominal wall thickness of pipe walls.
  Public Property WallThickness() As Short
    Get
      WallThickness = m_NozzleProperties.WallThickness
    End Get
    Set(ByVal Value As Short)
      m_NozzleProperties.WallThickness = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.GasketType
  ' Synonym:  GasketFacingType
  ' Units:    Enumeration
  ' Comment:  Type of facing ASME flange has or is to have - no facing, raised face or ring joint.
  Public Property GasketFacingType() As mEnums.eGasketFacingType
    Get
      GasketFacingType = m_NozzleProperties.GasketType
    End Get
    Set(ByVal Value As mEnums.eGasketFacingType)
      m_NozzleProperties.GasketType = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.Impingement
  ' Synonym:  Impingement
  ' Units:    Boolean
  ' Comment:  Flag to show if an impingement rod exists for this nozzle.
  Public Property Impingement() As Boolean
    Get
      Impingement = m_NozzleProperties.Impingement
    End Get
    Set(Value As Boolean)
      m_NozzleProperties.Impingement = Value
    End Set
  End Property

  ' Thickness of the impingement plate.
  Public Property ImpingementPlateThickness() As Single
    Get
      ImpingementPlateThickness = m_ImpingementPlate.Thickness
    End Get
    Set(ByVal Value As Single)
      m_ImpingementPlate.Thickness = Value
    End Set
  End Property

  ' Width of the impingement plate.
  Public Property ImpingementPlateDiameter() As Single
    Get
      ImpingementPlateDiameter = m_ImpingementPlate.Width
    End Get
    Set(ByVal Value As Single)
      m_ImpingementPlate.Width = Value
    End Set
  End Property

  ' The distance that the impingement plate centre line is from
  ' the cylinder centre line. This is the vertical position
  Public Property ImpingementPlateYPosition() As Single
    Get
      ImpingementPlateYPosition = m_ImpingementPlate.YCoordCentre
    End Get
    Set(ByVal Value As Single)
      m_ImpingementPlate.YCoordCentre = Value
    End Set
  End Property

#End Region

#Region "Interface implementations"

  ''' <summary>
  ''' Members with empty bodies return the default for their type and ignore writes.
  ''' </summary>
  Private Property ISPData_Angle() As Single Implements _ISPData.Angle
    Get
    End Get
    Set(ByVal Value As Single)
    End Set
  End Property

  Private ReadOnly Property BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
    Get
      BaffleProperties = Nothing
    End Get
  End Property

  Private Property BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property BellowsThickness() As Single Implements _ISPData.BellowsThickness
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private ReadOnly Property BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
    Get
      BeltProperties = m_BeltProperties
    End Get
  End Property

  Private Property ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
    Get
    End Get
    Set(ByVal Value As Single)
    End Set
  End Property

  Private Property ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
    Get
    End Get
    Set(ByVal Value As Single)
    End Set
  End Property

  Private Property ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
    Get
    End Get
    Set(ByVal Value As String)
    End Set
  End Property

  Private Property Clearance() As Single Implements _ISPData.Clearance
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  ''' <summary>
  ''' This shares m_ComponentName with the component interface and the public ComponentName.
  ''' </summary>
  Private Property ISPData_ComponentName() As String Implements _ISPData.ComponentName
    Get
      ISPData_ComponentName = m_ComponentName
    End Get
    Set(ByVal Value As String)
      m_ComponentName = Value
    End Set
  End Property

  Private Property Concentric() As Boolean Implements _ISPData.Concentric
    Get
    End Get
    Set(ByVal Value As Boolean)
    End Set
  End Property

  Private Property CrownRadius() As Single Implements _ISPData.CrownRadius
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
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
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property DishedHeadType() As Short Implements _ISPData.DishedHeadType
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Short)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As String)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Boolean)
      ' Too specialized to implement here.
    End Set
  End Property

  Private ReadOnly Property ExpansionJointProperties As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
    Get
      ExpansionJointProperties = Nothing
    End Get
  End Property

  Private ReadOnly Property FlangeProperties() As FlangeProperties Implements _ISPData.FlangeProperties
    Get
      FlangeProperties = Nothing
    End Get
  End Property

  Private Property FlatHead() As Boolean Implements _ISPData.FlatHead
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Boolean)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property FlatHeadType() As Short Implements _ISPData.FlatHeadType
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Short)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private ReadOnly Property GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
    Get
      ' Too specialized to implement here.
    End Get
  End Property

  Private Property Height() As Single Implements _ISPData.Height
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property InternalVolume() As Single Implements _ISPData.InternalVolume
    Get
      InternalVolume = m_Volume
    End Get
    Set(ByVal Value As Single)
      m_Volume = Value
    End Set
  End Property

  Private Property KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property LargeDiameter() As Single Implements _ISPData.LargeDiameter
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property Length() As Single Implements _ISPData.Length
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property ISPData_Location() As Single Implements _ISPData.Location
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property NetThickness() As Single Implements _ISPData.NetThickness
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private ReadOnly Property NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
    Get
      NozzleDomeProperties = Nothing
    End Get
  End Property

  Private ReadOnly Property NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
    Get
      NozzlePadProperties = m_NozzlePadProperties
    End Get
  End Property

  Private ReadOnly Property NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
    Get
      NozzleProperties = m_NozzleProperties
    End Get
  End Property

  Private ReadOnly Property ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
    Get
      ProcessProperties = Nothing
    End Get
  End Property

  Private Property Data(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
    Get
    End Get
    Set(ByVal Value As Object)
    End Set
  End Property

  ''' <summary>
  ''' This shares the same flag as the public ReinforcingPad property.
  ''' </summary>
  Private Property ISPData_ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
    Get
      ISPData_ReinforcingPad = m_ReinforcingPad
    End Get
    Set(ByVal Value As Boolean)
      m_ReinforcingPad = Value
    End Set
  End Property

  Private ReadOnly Property SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
    Get
      ' Too specialized to implement here.
    End Get
  End Property

  Private Property ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Short)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
    Get
    End Get
    Set(ByVal Value As String)
    End Set
  End Property

  Private Property ISPData_Standout() As Single Implements _ISPData.Standout
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private ReadOnly Property ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
    Get
      ThermosyphonProperties = Nothing
    End Get
  End Property

  Private Property ISPData_Thickness() As Single Implements _ISPData.Thickness
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private ReadOnly Property TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
    Get
      TubeProperties = Nothing
    End Get
  End Property

  Private Property UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
    Get
    End Get
    Set(ByVal Value As Single)
    End Set
  End Property

  Private Property VisibleLength() As Single Implements _ISPData.VisibleLength
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property Weight() As Single Implements _ISPData.Weight
    Get
      Weight = m_Weight
    End Get
    Set(ByVal Value As Single)
      m_Weight = Value
    End Set
  End Property

  Private Property ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Short)
      ' Too specialized to implement here.
    End Set
  End Property

  Private Property Width() As Single Implements _ISPData.Width
    Get
      ' Too specialized to implement here.
    End Get
    Set(ByVal Value As Single)
      ' Too specialized to implement here.
    End Set
  End Property

  Public Property NozzlePad() As SPNozzlePad
    Get
      NozzlePad = m_NozzlePad
    End Get
    Set(ByVal Value As SPNozzlePad)
      m_NozzlePad = Value
    End Set
  End Property

  ''' <summary>
  ''' The position is held by the impingement plate object.
  ''' </summary>
  Public Property ImpingementPlateXPosition() As Single
    Get
      ImpingementPlateXPosition = m_ImpingementPlate.XCoordCentre
    End Get
    Set(ByVal Value As Single)
      m_ImpingementPlate.XCoordCentre = Value
    End Set
  End Property

  Private Property FillColour() As Integer Implements _ISPDrawSpecial.FillColour
    Get
      FillColour = m_FillColour
    End Get
    Set(ByVal Value As Integer)
      m_FillColour = Value
    End Set
  End Property

  Private Property Filled() As Boolean Implements _ISPDrawSpecial.Filled
    Get
      Filled = m_Filled
    End Get
    Set(ByVal Value As Boolean)
      m_Filled = Value
    End Set
  End Property

  Private Property Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
    Get
      Highlight = m_Highlight
    End Get
    Set(ByVal Value As Boolean)
      m_Highlight = Value
    End Set
  End Property

  Public Property ImpingementPlateDegreesFromVertical() As Single
    Get
      ImpingementPlateDegreesFromVertical = m_ImpingementPlate.DegreesFromVertical
    End Get
    Set(ByVal Value As Single)
      m_ImpingementPlate.DegreesFromVertical = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.NozzleDesignation
  ' Synonym:  NozzleDesignation
  ' Units:    String
  ' Comment:  Unique nozzle identifier.
  Public Property NozzleDesignation() As String
    Get
      NozzleDesignation = m_NozzleProperties.NozzleDesignation
    End Get
    Set(Value As String)
      m_NozzleProperties.NozzleDesignation = Value
    End Set
  End Property

  Friend Property GivenLocation() As Single
    Get
      GivenLocation = m_GivenLocation
    End Get
    Set(ByVal Value As Single)
      m_GivenLocation = Value
    End Set
  End Property

  Public Property ActualLocation() As Single
    Get
      ActualLocation = m_ActualLocation
    End Get
    Set(ByVal Value As Single)
      m_ActualLocation = Value
    End Set
  End Property

  ' Corresponds to tbl_Plate data
  Public Property BoltedCover() As SPPlate
    Get
      BoltedCover = m_BoltedCover
    End Get
    Set(ByVal Value As SPPlate)
      m_BoltedCover = Value
    End Set
  End Property

  ' Set to true if the location was set by the user
  Friend Property LocationSetByUser() As Boolean
    Get
      LocationSetByUser = m_LocationSetByUser
    End Get
    Set(ByVal Value As Boolean)
      m_LocationSetByUser = Value
    End Set
  End Property

  ' User supplied nozzle designation from data file
  Public Property DefaultNozzleDesignation() As String
    Get
      DefaultNozzleDesignation = m_DefaultNozzleDesignation
    End Get
    Set(ByVal Value As String)
      m_DefaultNozzleDesignation = Value
    End Set
  End Property

  Friend Property FlangeDataSupplied() As Boolean
    Get
      FlangeDataSupplied = m_FlangeDataSupplied
    End Get
    Set(ByVal Value As Boolean)
      m_FlangeDataSupplied = Value
    End Set
  End Property

  Friend Property DrawIdentification() As Boolean
    Get
      DrawIdentification = m_DrawIdentification
    End Get
    Set(ByVal Value As Boolean)
      m_DrawIdentification = Value
    End Set
  End Property

  Friend Property DrawCrossSectionIdentification() As Boolean
    Get
      DrawCrossSectionIdentification = m_DrawCrossSectionIdentification
    End Get
    Set(ByVal Value As Boolean)
      m_DrawCrossSectionIdentification = Value
    End Set
  End Property

  Friend Property DrawDoubleFlowArrow() As Boolean
    Get
      DrawDoubleFlowArrow = m_DrawDoubleFlowArrow
    End Get
    Set(ByVal Value As Boolean)
      m_DrawDoubleFlowArrow = Value
    End Set
  End Property

  ' Corresponds to tbl_Nozzle.WeldedTo
  Public Property WeldedTo() As mEnums.eNozzleWeldedTo
    Get
      ' The weld target is parsed from free text. "dished head" is tested before "cone", and
      ' anything else, including an empty string, counts as a cylinder. InStr here compares
      ' case-sensitively, while Draw lowercases the text before its own test.
      If InStr(m_NozzleProperties.WeldedTo, "dished head") <> 0 Then
        WeldedTo = mEnums.eNozzleWeldedTo.eNWDishedHead
      ElseIf InStr(m_NozzleProperties.WeldedTo, "cone") <> 0 Then
        WeldedTo = mEnums.eNozzleWeldedTo.eNWCone
      Else
        WeldedTo = mEnums.eNozzleWeldedTo.eNWCylinder
      End If
    End Get
    Set(ByVal Value As mEnums.eNozzleWeldedTo)
      ' Text that already holds the keyword is kept. This preserves qualifiers such as "single
      ' cone" or "double cone", which AxialNozzle looks for.
      Select Case Value
        Case mEnums.eNozzleWeldedTo.eNWCylinder
          If InStr(m_NozzleProperties.WeldedTo, "cylinder") = 0 Then
            m_NozzleProperties.WeldedTo = "cylinder"
          End If
        Case mEnums.eNozzleWeldedTo.eNWCone
          If InStr(m_NozzleProperties.WeldedTo, "cone") = 0 Then
            m_NozzleProperties.WeldedTo = "cone"
          End If
        Case Else
          If InStr(m_NozzleProperties.WeldedTo, "dished head") = 0 Then
            m_NozzleProperties.WeldedTo = "dished head"
          End If
      End Select
    End Set
  End Property

  ' Corresponds to tbl_Cone data
  Public Property Cone() As SPCone
    Get
      Cone = m_Cone
    End Get
    Set(ByVal Value As SPCone)
      m_Cone = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.Description
  ' Synonym:  Description
  ' Units:    String
  ' Comment:  Description of the nozzle.
  Public Property Description() As String
    Get
      Description = m_NozzleProperties.Description
    End Get
    Set(ByVal Value As String)
      m_NozzleProperties.Description = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.Coupling
  ' Synonym:  Coupling
  ' Units:    Boolean
  ' Comment:  Indicates whether or not a coupling is present.
  Public Property Coupling() As Boolean
    Get
      Coupling = m_NozzleProperties.Coupling
    End Get
    Set(ByVal Value As Boolean)
      m_NozzleProperties.Coupling = Value
    End Set
  End Property

  ' Variable: m_NozzleProperties.NumberOfCouplings
  ' Synonym:  NumberOfCouplings
  ' Units:    Integer
  ' Comment:  Number of couplings.
  Public Property NumberOfCouplings() As Short
    Get
      NumberOfCouplings = m_NozzleProperties.NumberOfCouplings
    End Get
    Set(ByVal Value As Short)
      m_NozzleProperties.NumberOfCouplings = Value
    End Set
  End Property

  ' Can be used to obtain access to the individual fields within the Belt dataset.
  Public Property Belt() As SPBelt
    Get
      Belt = m_Belt
    End Get
    Set(ByVal Value As SPBelt)
      m_Belt = Value
    End Set
  End Property

  ' Variable: m_BeltProperties.BeltType
  ' Synonym:  BeltType
  ' Units:    Integer
  ' Comment:  Open end or closed end belt.
  Public Property BeltType() As Short
    Get
      BeltType = m_BeltProperties.BeltType
    End Get
    Set(ByVal Value As Short)
      ' Each belt value is written to both the record and the belt object, so m_Belt must be
      ' assigned first.
      m_BeltProperties.BeltType = Value
      m_Belt.BeltType = Value
    End Set
  End Property

  ' Variable: m_BeltProperties.Width
  ' Synonym:  BeltWidth
  ' Units:    Model Units
  ' Comment:  Applies to open end belts.
  Public Property BeltWidth() As Single
    Get
      BeltWidth = m_BeltProperties.Width * 1000
    End Get
    Set(ByVal Value As Single)
      m_BeltProperties.Width = Value / 1000
      m_Belt.Width = Value
    End Set
  End Property

  ' Variable: m_BeltProperties.Location
  ' Synonym:  BeltLocation
  ' Units:    Model Units
  ' Comment:  Belt location on the component.
  Public Property BeltLocation() As Single
    Get
      BeltLocation = m_BeltProperties.Location * 1000
    End Get
    Set(ByVal Value As Single)
      m_BeltProperties.Location = Value / 1000
      m_Belt.Location = Value
    End Set
  End Property

  ' Variable: m_BeltProperties.OutsideDiameter
  ' Synonym:  BeltOutsideDiameter
  ' Units:    Model Units
  ' Comment:  Outside diameter of the belt.
  Public Property BeltOutsideDiameter() As Single
    Get
      BeltOutsideDiameter = m_BeltProperties.OutsideDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      m_BeltProperties.OutsideDiameter = Value / 1000
      m_Belt.OutsideDiameter = Value
    End Set
  End Property

  ' Provides access to the nozzle dome
  Public Property Dome() As SPNozzleDome
    Get
      Dome = m_NozzleDome
    End Get
    Set(ByVal Value As SPNozzleDome)
      m_NozzleDome = Value
    End Set
  End Property

  ' Individual elements of the array impingement rod line coordinates
  Default Public Property ImpingementRodLineX1(ByVal Index As Short) As Single
    Get
      Dim ImpingeRodLine As SPTubeLine

      ' An index outside the list reads as 0, and a write to it is ignored. The same rule holds
      ' for X2, Y1 and Y2.
      ImpingementRodLineX1 = 0
      If Index >= 0 And Index < m_ImpingementRodLines.Count Then
        ImpingeRodLine = m_ImpingementRodLines(Index)
        ImpingementRodLineX1 = ImpingeRodLine.X1
      End If
    End Get
    Set(ByVal Value As Single)
      Dim ImpingeRodLine As SPTubeLine

      If Index >= 0 And Index < m_ImpingementRodLines.Count Then
        ImpingeRodLine = m_ImpingementRodLines(Index)
        ImpingeRodLine.X1 = Value
      End If
    End Set
  End Property

  Public Property ImpingementRodLineX2(ByVal Index As Short) As Single
    Get
      Dim ImpingeRodLine As SPTubeLine

      ImpingementRodLineX2 = 0
      If Index >= 0 And Index < m_ImpingementRodLines.Count Then
        ImpingeRodLine = m_ImpingementRodLines(Index)
        ImpingementRodLineX2 = ImpingeRodLine.X2
      End If
    End Get
    Set(ByVal Value As Single)
      Dim ImpingeRodLine As SPTubeLine

      If Index >= 0 And Index < m_ImpingementRodLines.Count Then
        ImpingeRodLine = m_ImpingementRodLines(Index)
        ImpingeRodLine.X2 = Value
      End If
    End Set
  End Property

  Public Property ImpingementRodLineY1(ByVal Index As Short) As Single
    Get
      Dim ImpingeRodLine As SPTubeLine

      ImpingementRodLineY1 = 0
      If Index >= 0 And Index < m_ImpingementRodLines.Count Then
        ImpingeRodLine = m_ImpingementRodLines(Index)
        ImpingementRodLineY1 = ImpingeRodLine.Y1
      End If
    End Get
    Set(ByVal Value As Single)
      Dim ImpingeRodLine As SPTubeLine

      If Index >= 0 And Index < m_ImpingementRodLines.Count Then
        ImpingeRodLine = m_ImpingementRodLines(Index)
        ImpingeRodLine.Y1 = Value
      End If
    End Set
  End Property

  Public Property ImpingementRodLineY2(ByVal Index As Short) As Single
    Get
      Dim ImpingeRodLine As SPTubeLine

      ImpingementRodLineY2 = 0
      If Index >= 0 And Index < m_ImpingementRodLines.Count Then
        ImpingeRodLine = m_ImpingementRodLines(Index)
        ImpingementRodLineY2 = ImpingeRodLine.Y2
      End If
    End Get
    Set(ByVal Value As Single)
      Dim ImpingeRodLine As SPTubeLine

      If Index >= 0 And Index < m_ImpingementRodLines.Count Then
        ImpingeRodLine = m_ImpingementRodLines(Index)
        ImpingeRodLine.Y2 = Value
      End If
    End Set
  End Property

  ' Model unit property
  ' Synonym:  ImpingementRodDiameter
  ' Units:    Model Units
  ' Comment:  The outside diameter of the impingement rods.
  Public Property ImpingementRodDiameter() As Single
    Get
      ' The value is read from the first rod line. An empty list reads as 0.
      Dim ImpingeRodLine As SPTubeLine

      For Each ImpingeRodLine In m_ImpingementRodLines
        ImpingementRodDiameter = ImpingeRodLine.ExchTubes.TubeDiameter
        Exit For
      Next
    End Get
    Set(ByVal Value As Single)
      Dim ImpingeRodLine As SPTubeLine

      For Each ImpingeRodLine In m_ImpingementRodLines
        ImpingeRodLine.ExchTubes.TubeDiameter = Value
      Next
    End Set
  End Property

  ' Model unit property.
  Public Property ImpingementRodPitch() As Single
    Get
      Dim ImpingeRodLine As SPTubeLine

      For Each ImpingeRodLine In m_ImpingementRodLines
        ImpingementRodPitch = ImpingeRodLine.ExchTubes.TubeLinePitch
        Exit For
      Next
    End Get
    Set(ByVal Value As Single)
      Dim ImpingeRodLine As SPTubeLine

      ' The pitch is written as both the tube-line pitch and the tube pitch, on every line.
      For Each ImpingeRodLine In m_ImpingementRodLines
        ImpingeRodLine.ExchTubes.TubeLinePitch = Value
        ImpingeRodLine.ExchTubes.TubePitch = Value
      Next
    End Set
  End Property

  ' Synonym:  ImpingementRod -  see also ImpingementPlate.
  ' Units:    Boolean
  ' Comment:  True when impingement rod lines exist.
  Public Property ImpingementRod() As Boolean
    Get
      ' The flag is derived from the rod count, so writes have no effect.
      If m_ImpingementRodLines.Count > 0 Then
        ImpingementRod = True
      Else
        ImpingementRod = False
      End If
    End Get
    Set(ByVal Value As Boolean)
    End Set
  End Property

  Public Property ImpingementRodCount() As Short
    Get
      ImpingementRodCount = m_ImpingementRodLines.Count
    End Get
    Set(ByVal Value As Short)
      Dim ImpingeRodLine As SPTubeLine
      Dim Index As Short

      ' Growing the count appends new impingement-rod lines, each with its own tube set, on pass
      ' 1. Shrinking removes lines from the end. For example, going from 5 to 2 removes indexes 4,
      ' 3 and 2. A negative value clears the whole list.
      If m_ImpingementRodLines.Count < Value Then
        For Index = m_ImpingementRodLines.Count + 1 To Value
          ImpingeRodLine = New SPTubeLine()
          ImpingeRodLine.ExchTubes = New SPTubes()
          ImpingeRodLine.TubeType = ExchangerPackage.TubeLineType.eNozzleImpingementRodTube
          ImpingeRodLine.TubePass = 1
          m_ImpingementRodLines.Add(ImpingeRodLine)
        Next Index
      ElseIf m_ImpingementRodLines.Count > Value Then
        For Index = m_ImpingementRodLines.Count - 1 To Math.Max(Value, CShort(0)) Step -1
          ImpingeRodLine = m_ImpingementRodLines.Item(Index)
          m_ImpingementRodLines.RemoveAt(Index)
          ImpingeRodLine.ExchTubes = Nothing
          ImpingeRodLine = Nothing
        Next Index
      End If
    End Set
  End Property

  ' Provides access to the impingement plate.
  Public ReadOnly Property ImpingementPlate() As SPLongitudinalBaffle
    Get
      ImpingementPlate = m_ImpingementPlate
    End Get
  End Property

  ' Provides list access to the impingement (rod) tube lines
  Public ReadOnly Property ImpingementRodLines() As List(Of SPTubeLine)
    Get
      ImpingementRodLines = m_ImpingementRodLines
    End Get
  End Property

#End Region

#Region "Component methods"

  ''' <summary>
  ''' The weight is a hollow pipe of bore (Diameter − 2 × Thickness) plus the flange, worked in
  ''' metres. For example, 219.1 and 8.18 give a bore of 0.20274 m. The flange weight is also cached
  ''' in m_FlangeWeight.
  ''' </summary>
  Private Function ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight

    ' Obtain flange weight
    m_FlangeWeight = WeightsAndVolumes.GirthFlangeWeight(m_NozzleFlange)

    Dim ID As Single = (Diameter - 2 * Thickness) / 1000
    Dim Thk As Single = Thickness / 1000
    Dim L As Single = PipeLength / 1000

    ISPComponent_ComponentWeight = WeightsAndVolumes.HollowCylinderWeight(ID, Thk, L, m_Density) + m_FlangeWeight

  End Function

  Friend Function Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw

    ' Any weld target containing "dished head" is drawn axially. Everything else is drawn radially
    ' on a cylinder or cone.
    If InStr(LCase(WeldsTo), "dished head") <> 0 Then
      AxialNozzle(X, Y)
    Else
      ' Radial nozzle to cylinder
      If Angle = 90 Or Angle = 270 Then
        'When angle is 90 or 270, y = cylinder offset
        Y = Offset
      End If
      ' At 90 or 270 degrees, Y is replaced by Offset before drawing. Y is ByRef, so the caller
      ' also sees the new value.
      RadialNozzle(X, Y)
    End If

  End Function

  ' Returns internal volume of nozzle
  Private Function ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
    ' The internal volume is the bore as a solid cylinder of PipeLength plus the flange volume.
    ' m_FlangeVolume is refreshed on each call.
    Dim ID As Single
    Dim L As Single

    ' Obtain flange volume
    m_FlangeVolume = WeightsAndVolumes.GirthFlangeVolume(m_NozzleFlange)

    ID = (Diameter - 2 * Thickness) / 1000
    L = PipeLength / 1000

    ISPComponent_InternalVolume = WeightsAndVolumes.SolidCylinderVolume(ID, L) + m_FlangeVolume

  End Function

  ' Draws a nozzle set into a dished head.
  Private Function AxialNozzle(ByRef X As Single, ByRef Y As Single) As Integer

    ' Draws a nozzle set into a dished head along the exchanger axis. The outline is 18 points,
    ' and on return X is advanced to the flange face.
    Const MaxPoints As Short = 20
    Dim Radius, DipH As Single
    Dim Side, Th_Flange2, Th_Rf, Th_Pipe, Th_Flange1, Th As Short
    Dim xpoints(MaxPoints), ypoints(MaxPoints) As Single
    Dim FlangeHeightL, Standout, L As Single
    Dim NozzleType As mEnums.eNozzleType
    Dim ReducedLength, DiaNozzle, ReducedDiameter, FlangeHeightT, DiaFlangeHub, DiaFlangeRf As Single
    Dim NozzleFunction, FlangeType As String
    Dim FpNozzlePos As Single
    Dim obj As _ISPComponent
    Dim Conn As Integer

    obj = m_NozzleFlange

    ' Get local copies of data
    Standout = Me.Standout
    FlangeHeightL = Me.FlangeHeightL
    FlangeHeightT = Me.FlangeHeightT
    L = Me.PipeLength
    NozzleType = Me.NozzleType
    DiaNozzle = Me.Diameter
    ReducedDiameter = Me.ReducedDiameter
    ReducedLength = Me.ReducedLength
    DiaFlangeHub = Me.HubDiameter
    DiaFlangeRf = Me.FlangeDiameter
    FpNozzlePos = Me.Location
    NozzleFunction = Me.NozzleFunction

    ' Add end condition
    If m_DHead.DishAtRearHeadEnd = True Then
      ' Side is +1 at the rear head and −1 at the front, and it sets the direction along x of
      ' every offset below.
      Side = 1
    Else
      Side = -1
    End If

    If DrawSubroutines.Details.DrawingFlags.Mechanical = True Then
      ' In mechanical mode the pipe is at least 200. When the standout is too short, it is raised
      ' to fit. For example, head Height + Length 300, FlangeHeightL 80 and standout 350 give −30,
      ' so the pipe becomes 200 and the standout 580.
      If Standout - Math.Abs(m_DHead.Height + m_DHead.Length) - FlangeHeightL < 0.0001 Then
        ' need to increase minimum length of pipe
        Me.PipeLength = 200
        Me.Standout = 200 + Math.Abs(m_DHead.Height + m_DHead.Length) + FlangeHeightL
        Standout = Me.Standout
      Else
        ' Measured from tangent line to outside face of flange
        Me.PipeLength = Standout - Math.Abs(m_DHead.Height + m_DHead.Length) - FlangeHeightL
      End If

      L = Me.PipeLength
      Th_Pipe = CShort((Standout - m_DHead.Length) * Side)
      Th_Pipe = CShort(L * Side)
    Else
      Th_Pipe = CShort(Standout * Side)
    End If

    ' Nozzle set into a single shell cone at the front head: no small cylinder is drawn.
    If (DrawSubroutines.Details.Exchanger.FrontType = "B" Or
              DrawSubroutines.Details.Exchanger.FrontType = "V") And
              InStr(LCase(WeldsTo), "single cone") <> 0 And
              Side = -1 Then
      ' A single cone at the front of a B or V head has no small cylinder, so the pipe part
      ' collapses to zero.
      Th_Pipe = 0                           ' Simplification
    End If

    ' Nozzle set into a double shell cone at the front head: no small cylinder is drawn.
    If DrawSubroutines.Details.Exchanger.FrontType = "B" And
              InStr(LCase(WeldsTo), "double cone") <> 0 And
              Side = -1 Then
      ' A double cone at the front of a B head has no small cylinder either.
      Th_Pipe = 0                           ' Simplification
    End If

    ' Nozzle set into a single shell cone at the rear head: no small cylinder is drawn.
    If (DrawSubroutines.Details.Exchanger.RearType = "M" Or
              DrawSubroutines.Details.Exchanger.RearType = "V") And
              InStr(LCase(WeldsTo), "single cone") <> 0 And
              Side = 1 Then
      ' A single cone at the rear of an M or V head has no small cylinder either.
      Th_Pipe = 0                           ' Simplification
    End If

    If DrawSubroutines.Details.DrawingFlags.Mechanical = True Then
      ' These are axial positions from the head. Th_Rf is where the hub or reduced part begins,
      ' and Th_Flange1 and Th_Flange2 are the flange faces. For H and S types, Th is negative and
      ' draws the reduced outside diameter.
      If NozzleType = mEnums.eNozzleType.nHType Or NozzleType = mEnums.eNozzleType.nSType Then
        ' Nozzle Height includes reduced part of nozzle
        Th_Rf = CShort(Th_Pipe + 0.5 * (DiaNozzle - ReducedDiameter) * Math.Tan(30 * Pi / 180) * Side)
        Th_Flange1 = CShort(Th_Rf + ReducedLength * Side)
        Th_Flange2 = CShort(Th_Flange1 + FlangeHeightL * Side)
        ' Get reduced nozzle OD
        Th = CShort(-(DiaNozzle - ReducedDiameter) / 2)
      Else
        ' Without a reduced part, the flange has a single face, so Th_Flange2 equals Th_Flange1.
        Th_Rf = CShort(Th_Pipe + (FlangeHeightL - FlangeHeightT) * Side)
        Th_Flange1 = CShort(Th_Rf + FlangeHeightT * Side)
        Th_Flange2 = Th_Flange1

        ' Get nozzle OD
        Th = CShort((DiaFlangeHub - DiaNozzle) / 2)
      End If
    Else
      ' Outside mechanical mode, half the drawing gap is taken from the hub and placed beyond the
      ' flange.
      Th_Rf = CShort(Th_Pipe + (FlangeHeightL - FlangeHeightT - DrawSubroutines.Details.Gap / 2) * Side)
      Th_Flange1 = CShort(Th_Rf + FlangeHeightT * Side)
      Th_Flange2 = CShort(Th_Flange1 + Side * DrawSubroutines.Details.Gap / 2)

      ' Get nozzle OD
      Th = CShort((DiaFlangeHub - DiaNozzle) / 2)
    End If

    Radius = CDbl(DiaNozzle) / 2

    ' DipH is the coordinate point where the nozzle cuts the dished head.
    If Side = 1 Then
      ' DipH is the x where the nozzle's edge meets the head curve. The boolean picks the front or
      ' rear curve to match Side.
      DipH = m_DHead.FindXCoordinateFromY(Radius, False) + X
    Else
      DipH = m_DHead.FindXCoordinateFromY(Radius, True) + X
    End If

    ' The identification marker sits 1.5 × Scale10 beyond the flange face, on the side away from
    ' the head.
    m_XCentre = DipH + Th_Flange2 + Side * 1.5 * DrawSubroutines.Details.Scale10

    ' The centre point of the 'X' is on the dished head centre line.
    m_YCentre = 0

    ' The outline runs up one side, round the flange, back down the other side, and is closed at
    ' the head by point 17.
    xpoints(0) = DipH
    ypoints(0) = -Radius

    xpoints(1) = DipH + Th_Pipe
    ypoints(1) = -Radius

    xpoints(2) = DipH + Th_Rf
    ypoints(2) = -Radius - Th

    xpoints(3) = DipH + Th_Rf
    ypoints(3) = -DiaFlangeRf / 2

    xpoints(4) = DipH + Th_Flange1
    ypoints(4) = -DiaFlangeRf / 2

    xpoints(5) = DipH + Th_Flange1
    ypoints(5) = -Radius - Th

    xpoints(6) = DipH + Th_Flange2
    ypoints(6) = -Radius - Th

    xpoints(7) = DipH + Th_Flange2
    ypoints(7) = Radius + Th

    xpoints(8) = DipH + Th_Flange1
    ypoints(8) = Radius + Th

    xpoints(9) = DipH + Th_Flange1
    ypoints(9) = DiaFlangeRf / 2

    xpoints(10) = DipH + Th_Rf
    ypoints(10) = DiaFlangeRf / 2

    xpoints(11) = DipH + Th_Rf
    ypoints(11) = Radius + Th

    xpoints(12) = DipH + Th_Rf
    ypoints(12) = -Radius - Th

    xpoints(13) = DipH + Th_Rf
    ypoints(13) = Radius + Th

    xpoints(14) = DipH + Th_Pipe
    ypoints(14) = Radius

    xpoints(15) = DipH + Th_Pipe
    ypoints(15) = -Radius

    xpoints(16) = DipH + Th_Pipe
    ypoints(16) = Radius

    ' Close the drawing of the nozzle so that openings are seen to be joined
    xpoints(17) = DipH
    ypoints(17) = Radius

    ' Adding vertical displacement
    If Me.VerDisp <> 0 Then
      ' A vertical displacement shifts every point. The two base points are then recalculated on
      ' the head curve at the new height, so the pipe still meets the head.
      For Conn = 0 To ypoints.Length - 1
        ypoints(Conn) = ypoints(Conn) + Me.VerDisp
      Next

      If Side = 1 Then
        xpoints(0) = m_DHead.FindXCoordinateFromY(ypoints(0), False) + X
        xpoints(17) = m_DHead.FindXCoordinateFromY(ypoints(17), False) + X
      Else
        xpoints(0) = m_DHead.FindXCoordinateFromY(ypoints(0), True) + X
        xpoints(17) = m_DHead.FindXCoordinateFromY(ypoints(17), True) + X
      End If
    End If

    DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details(STDrawings.eDXFLayer.dxfPhysicalUnit)

    ' Only points 0 to 17 are drawn, and the spare array slots are ignored.
    Utils.DrawPolyLine(18, xpoints, ypoints)

    ' Reset X to end of nozzle
    X = DipH + Th_Flange2

    ' X now points at the flange face for the next component, and the base holds the head
    ' intersection.
    m_XBase = DipH
    m_YBase = Radius

    ' Updating data in other objects
    m_Volume = ISPComponent_InternalVolume()
    ' The results are added to the exchanger totals on every call, so drawing the same nozzle
    ' twice counts it twice.
    m_Weight = ISPComponent_ComponentWeight()

    ' A density of near zero means no weight is known, so the nozzle is listed in the weight
    ' message instead.
    If m_Density < 0.0001 Then
      If m_Side = STDrawings.eSPProcessSide.pTubeSide Then
        Utils.AddToWeightMessage(DrawSubroutines.Details.Exchanger, NozzleFunction & " Channelside Nozzle")
      ElseIf m_Side = STDrawings.eSPProcessSide.pShellside Then
        Utils.AddToWeightMessage(DrawSubroutines.Details.Exchanger, NozzleFunction & " Shellside Nozzle")
      End If
    End If

    If m_Side = STDrawings.eSPProcessSide.pTubeSide Then
      DrawSubroutines.Details.Exchanger.Weights.TubesideVolume =
        DrawSubroutines.Details.Exchanger.Weights.TubesideVolume + m_Volume
    ElseIf m_Side = STDrawings.eSPProcessSide.pShellside Then
      DrawSubroutines.Details.Exchanger.Weights.ShellsideVolume =
        DrawSubroutines.Details.Exchanger.Weights.ShellsideVolume + m_Volume
    End If

    DrawSubroutines.Details.Exchanger.Weights.DryWeight =
      DrawSubroutines.Details.Exchanger.Weights.DryWeight + m_Weight

    ' Side may put the flange to the left of the head, so the envelope takes the smaller x as
    ' Left.
    If xpoints(0) < xpoints(7) Then
      m_Rr.Left = xpoints(0) + DrawSubroutines.Details.xAdd
      m_Rr.Right = xpoints(7) + DrawSubroutines.Details.xAdd
    Else
      m_Rr.Left = xpoints(7) + DrawSubroutines.Details.xAdd
      m_Rr.Right = xpoints(0) + DrawSubroutines.Details.xAdd
    End If

    m_Rr.Top = ypoints(7) + DrawSubroutines.Details.yAdd
    m_Rr.Bottom = ypoints(0) + DrawSubroutines.Details.yAdd
    m_Rr.Diameter = DiaNozzle
    m_Rr.Length = Standout
    m_Rr.Location = FpNozzlePos
    m_Rr.Identification = m_ComponentName
    ' The component name is cut at the first hyphen. For example, "N1-A" becomes "N1".
    If InStr(m_ComponentName, "-") <> 0 Then
      m_Rr.ComponentName = Mid(m_ComponentName, 1, InStr(m_ComponentName, "-") - 1)
    Else
      m_Rr.ComponentName = m_ComponentName
    End If

    m_Rr.Volume = m_Volume
    m_Rr.Weight = m_Weight
    m_Rr.Units = DrawSubroutines.Details.Units

    m_Rr.MinNozzleLocation = m_MinLocation

    If Not m_NozzleFlange Is Nothing Then
      ' Weld neck flange will not be present for UG-44 calculations.
      m_Rr.RelatedType = m_NozzleFlange.FlangeTypeIdentifier
      ' Flange volume and weight are read through the component interface into m_Rr. Both are
      ' already part of m_Volume and m_Weight.
      m_Rr.RelatedVolume = obj.InternalVolume
      m_Rr.RelatedWeight = obj.ComponentWeight

      Select Case m_NozzleFlange.FlangeType
        Case mEnums.eFlangeType.f1Loose
          FlangeType = "1 Loose"
        Case mEnums.eFlangeType.f1aLoose
          FlangeType = "1a Loose"
        Case mEnums.eFlangeType.f2Loose
          FlangeType = "2 Loose"
        Case mEnums.eFlangeType.f2aLoose
          FlangeType = "2a Loose"
        Case mEnums.eFlangeType.f3Loose
          FlangeType = "3 Loose"
        Case mEnums.eFlangeType.f3aLoose
          FlangeType = "3a Loose"
        Case mEnums.eFlangeType.f4Loose
          FlangeType = "4 Loose"
        Case mEnums.eFlangeType.f4aLoose
          FlangeType = "4a Loose"
        Case mEnums.eFlangeType.f5Integral
          FlangeType = "5 Integral"
        Case mEnums.eFlangeType.f6Integral
          FlangeType = "6 Integral"
        Case mEnums.eFlangeType.f6aIntegral
          FlangeType = "6a Integral"
        Case mEnums.eFlangeType.f7Integral
          FlangeType = "7 Integral"
        Case mEnums.eFlangeType.f8loose
          FlangeType = "8 Optional"
        Case mEnums.eFlangeType.f8aLoose
          FlangeType = "8a Optional"
        Case mEnums.eFlangeType.f9Loose
          FlangeType = "9 Optional"
        Case mEnums.eFlangeType.f9aLoose
          FlangeType = "9a Optional"
        Case mEnums.eFlangeType.f10Optional
          FlangeType = "10 Optional"
        Case mEnums.eFlangeType.f10aOptional
          FlangeType = "10a Optional"
        Case mEnums.eFlangeType.f11Optional
          FlangeType = "11 Optional"

        Case mEnums.eFlangeType.fB165WeldingNeck
          FlangeType = "ASME B16.5 Welding Neck"

        Case mEnums.eFlangeType.fB165SlipOn
          FlangeType = "ASME B16.5 Slip on Welding"

        Case mEnums.eFlangeType.fB165Lapped
          FlangeType = "ASME B16.5 Lapped"

        Case mEnums.eFlangeType.fB165Threaded
          FlangeType = "ASME B16.5 Threaded"

        Case mEnums.eFlangeType.fB165Socket
          FlangeType = "ASME B16.5 Socket Welded"

        Case mEnums.eFlangeType.fB1647SeriesA
          FlangeType = "ASME B16.47 Series A"

        Case mEnums.eFlangeType.fB1647SeriesB
          FlangeType = "ASME B16.47 Series B"
      End Select

      ' RelatedType ends up as the flange's own type string.
      m_Rr.RelatedType = m_NozzleFlange.FlangeTypeString
    Else
      m_Rr.RelatedType = 0
      m_Rr.RelatedVolume = 0
      m_Rr.RelatedWeight = 0
      ' With no flange, the related figures are zeroed and the type is left empty.
      m_Rr.RelatedType = ""
    End If

    ' A negative handle means no diagnostic file is open. Columns start at 51 for weight and 71
    ' for volume.
    If DrawSubroutines.Details.DiagnosticFile >= 0 Then
      PrintLine(DrawSubroutines.Details.DiagnosticFile, "")
      PrintLine(DrawSubroutines.Details.DiagnosticFile, m_Rr.Identification, TAB(51), m_Rr.Weight.ToString("#####0.0"), TAB(71), m_Rr.Volume.ToString("####0.0####"))
      PrintLine(DrawSubroutines.Details.DiagnosticFile, m_EnvelopeIdent & NozzleFunction & " Nozzle Flange", TAB(51), obj.ComponentWeight.ToString("#####0.0"), TAB(71), obj.InternalVolume.ToString("####0.0####"))
    End If

    If DrawSubroutines.Details.WeightsFile >= 0 Then
      PrintLine(DrawSubroutines.Details.WeightsFile, "")
      ' Weights are converted to output units by UNITS.fpaCon before they are written.
      PrintLine(DrawSubroutines.Details.WeightsFile, m_Rr.Identification & vbTab & (m_Rr.Weight * UNITS.fpaCon(13, DrawSubroutines.Details.Units)).ToString("#####0.0####"))
      PrintLine(DrawSubroutines.Details.WeightsFile, m_EnvelopeIdent & NozzleFunction & " Nozzle Flange" & vbTab & (obj.ComponentWeight * UNITS.fpaCon(13, DrawSubroutines.Details.Units)).ToString("#####0.0"))
    End If

  End Function

  ' Draws a nozzle set into a cylinder or cone. X and Y coordinates are
  ' measured from the top of the nozzle axis.
  Private Function RadialNozzle(ByRef X As Single, ByRef Y As Single) As Integer

    ' Draws a nozzle set into a cylinder or cone. Y is the shell surface position, and its sign
    ' picks the side the nozzle is drawn on.
    Const MaxPoints As Short = 20
    Dim iSide, NozzleRadius As Short
    Dim OriginX, DipV As Single
    Dim Th_Flange2, Th_Rf, Length, Th_Flange1, Th As Short
    Dim Angle1, DipH, jDia, kDia, SinAngle, StartAngle, EndAngle, TangentAngle, HalfDiameter As Single
    Dim PadStartAngle, PadEndAngle, Angle3, Angle4 As Single
    Dim FlangeType As String
    Dim Radius, Radius2 As Single
    Dim Index As Short
    Dim xpoints(MaxPoints), ypoints(MaxPoints) As Single
    Dim obj As _ISPComponent
    Dim DomeObj As _ISPComponent
    Dim DomeHeight As Single
    Dim NozzleAtConeCylIntersection As Boolean
    Dim ReinforcingPadThickness, ReinforcingPadDiameter, Standout, DiaNozzle, AxisAngle, FlangeHeightL As Single
    Dim NozzleType As mEnums.eNozzleType
    Dim FlangeHeightT, ReducedLength, ReducedDiameter, DiaFlangeHub, DiaFlangeRf, FpNozzlePos As Single
    Dim NozzleFunction As String
    Dim pm_Cd1, pm_Cd2, ConeAngle As Single

    obj = m_NozzleFlange
    ' The pad is drawn at the shell intersection only for a cylinder with a pad, outside DXF
    ' output, and with no dome.
    NozzleAtConeCylIntersection = ReinforcingPad

    ' Nozzle set at cone to shell intersection and is drawn from the actual
    ' position and not from where it intersects the vertical centre line.
    If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
      NozzleAtConeCylIntersection = False
    End If

    If DrawSubroutines.Details.DXF = True Then
      NozzleAtConeCylIntersection = False
    End If

    If Dome.DomeType <> 0 Then
      ' If a dome is used then there can be no reinforcing pad
      NozzleAtConeCylIntersection = False
      DomeHeight = Dome.FindYCoordinateFromX(Me.Diameter / 2)
    Else
      DomeHeight = 0
    End If

    If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
      ' half cone angle of shell
      If m_Cone.Concentric = True Then
        ' This is the half cone angle. A concentric cone tapers both sides, so it uses half the
        ' diameter step. An eccentric cone puts the whole step on one side. For example, 800, 600
        ' and length 400 give atan 0.25 = 14.0° or atan 0.5 = 26.6°.
        ConeAngle = Math.Atan(0.5 * (m_Cone.LargeDiameter - m_Cone.Diameter) / m_Cone.Length)
      Else
        ConeAngle = Math.Atan((m_Cone.LargeDiameter - m_Cone.Diameter) / m_Cone.Length)
      End If
    End If

    ' Get local copies of data
    ReinforcingPadThickness = Me.ReinforcingPadThickness
    ReinforcingPadDiameter = Me.ReinforcingPadDiameter
    DiaNozzle = Me.Diameter
    AxisAngle = Me.Angle
    Standout = Me.Standout
    FlangeHeightL = Me.FlangeHeightL
    FlangeHeightT = Me.FlangeHeightT
    NozzleType = Me.NozzleType
    ReducedLength = Me.ReducedLength
    ReducedDiameter = Me.ReducedDiameter
    DiaFlangeRf = Me.FlangeDiameter
    DiaFlangeHub = Me.HubDiameter
    NozzleFunction = Me.NozzleFunction
    FpNozzlePos = Me.Location

    HalfDiameter = DiaNozzle / 2

    ' The intersection radius is the dome's outside radius, the pad radius, or the nozzle radius.
    ' Radius2 keeps the nozzle radius for the inner pad arc.
    If Dome.DomeType <> 0 Then
      Radius = Dome.OutsideDiameter / 2
      Radius2 = HalfDiameter
    ElseIf NozzleAtConeCylIntersection = True Then
      Radius = Me.ReinforcingPadDiameter / 2
      Radius2 = HalfDiameter
    Else
      Radius = HalfDiameter
    End If

    ' On a cone, jDia is the shell radius at the nozzle location. For example, a concentric cone
    ' with large end at the head, Diameter 600, tanθ 0.25 and TrueLocation 200 gives 300 + 50 =
    ' 350.
    If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
      If m_Cone.Concentric = True Then
        ' Measured to the centre line of the exchanger
        If m_Cone.SmallDiameterAtRearHeadEnd = True Then
          ' Small diameter at dished head tangent line
          jDia = 0.5 * m_Cone.LargeDiameter - TrueLocation * Math.Tan(ConeAngle)
        Else
          ' Large diameter at dished head tangent line
          jDia = 0.5 * m_Cone.Diameter + TrueLocation * Math.Tan(ConeAngle)
        End If

        ' jDia takes the sign of Y so that it lies on the same side as the nozzle.
        If Y < 0 Then
          jDia = -jDia
        End If
      Else
        ' Eccentric cone
        If Y < 0 Then
          ' On an eccentric cone below the axis, the flat side is used, so the surface is at |Y|.
          jDia = Math.Abs(Y)
        Else
          If m_Cone.SmallDiameterAtRearHeadEnd = True Then
            ' Small diameter at dished head tangent line
            jDia = 0.5 * m_Cone.LargeDiameter - TrueLocation * Math.Tan(ConeAngle)
          Else
            ' Large diameter at dished head tangent line
            jDia = 0.5 * m_Cone.Diameter + TrueLocation * Math.Tan(ConeAngle)
          End If

          ' Correct for cone diameter set on the vertical centre line
          If Math.Abs(DrawSubroutines.Details.yAdd) > 0.0001 Then
            ' This removes the drawing's vertical offset, which has already moved the cone off the
            ' centre line.
            jDia = jDia - Math.Abs(DrawSubroutines.Details.yAdd)
          End If
        End If
      End If
    Else
      ' On a cylinder, the surface distance is |Y|.
      jDia = Math.Abs(Y)
    End If

    If Y < 0 Then
      iSide = -1
    Else
      iSide = 1
    End If
    DipH = X

    ' kDia is the centre of the arc drawn where the nozzle meets the shell, sqrt(jDia² − r²) from
    ' Y. For example, 500 and 100 give 489.9. When the nozzle is as wide as the shell, the centre
    ' is Y itself.
    If jDia > Radius Then
      ' Distance between bore of nozzle and cylinder centre
      kDia = Y + iSide * Math.Sqrt(CDbl(jDia * jDia - Radius * Radius))
    Else
      ' Bore of nozzle intersects centre of cylinder
      kDia = Y
      ' A pad wider than the shell is clamped to the shell diameter.
      If NozzleAtConeCylIntersection = True Then
        Radius = jDia
        ReinforcingPadDiameter = 2 * Radius
      End If
    End If

    ' Angle in degrees between the centreline and the points of tangency
    If Math.Abs(jDia) > 0.000001 And jDia > Radius Then
      ' This is an arcsine written as atan(s / sqrt(1 − s²)), converted with 3.1416. For example,
      ' s 0.2 gives 11.54°. When the radius reaches jDia, 90° covers the whole half circle.
      SinAngle = Radius / jDia
      TangentAngle = Math.Atan(SinAngle / Math.Sqrt(-SinAngle * SinAngle + 1))
      TangentAngle = TangentAngle * 180 / 3.1416
    Else
      TangentAngle = 90
    End If

    ' The arc is centred on 90° for a nozzle below the axis and on 270° above it.
    If Y < 0 Then
      If DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft = True Or DrawSubroutines.Details.DrawingFlags.Rotate = True Then
        StartAngle = 90 - TangentAngle
        EndAngle = 90 + TangentAngle
      Else
        StartAngle = 90 - TangentAngle
        EndAngle = 90 + TangentAngle
      End If
    Else
      If DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft = True Or DrawSubroutines.Details.DrawingFlags.Rotate = True Then
        StartAngle = 270 - TangentAngle
        EndAngle = 270 + TangentAngle
      Else
        StartAngle = 270 - TangentAngle
        EndAngle = 270 + TangentAngle
      End If
    End If

    ' This reuses TangentAngle for the pad's inner arc. When jDia equals Radius2 it becomes 0, and
    ' the intersection drawing below is then skipped by the > 0.001 test.
    If NozzleAtConeCylIntersection = True And Not (jDia = 0) Then
      ' The nozzle is set at the cylinder to cone intersection and the radius
      ' used is the reinforcing pad radius.
      Angle1 = Y + iSide * Math.Sqrt(CDbl(jDia * jDia - Radius2 * Radius2))

      If Math.Abs(jDia) > 0.000001 And Math.Abs(jDia - Radius2) > 0.000001 Then
        SinAngle = Radius2 / jDia
        TangentAngle = Math.Atan(SinAngle / Math.Sqrt(-SinAngle * SinAngle + 1))
        TangentAngle = TangentAngle * 180 / 3.1416
      Else
        TangentAngle = 0
      End If

      If Y < 0 Then                               ' Drawing on LHS
        If DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft = True Or DrawSubroutines.Details.DrawingFlags.Rotate = True Then
          PadStartAngle = 90 - TangentAngle
          PadEndAngle = 90 + TangentAngle
        Else
          PadStartAngle = 90 - TangentAngle
          PadEndAngle = 90 + TangentAngle
        End If
      Else                                            ' Drawing on RHS
        If DrawSubroutines.Details.DrawingFlags.DrawInletOnLeft = True Or DrawSubroutines.Details.DrawingFlags.Rotate = True Then
          PadStartAngle = 270 - TangentAngle
          PadEndAngle = 270 + TangentAngle
        Else
          PadStartAngle = 270 - TangentAngle
          PadEndAngle = 270 + TangentAngle
        End If
      End If
    End If

    If Not (WeldedTo = mEnums.eNozzleWeldedTo.eNWCone) Then
      ' Intersection arcs are drawn only for a cylinder, outside DXF, and when the drawing flag
      ' asks for them.
      If Not DrawSubroutines.Details.DXF And TangentAngle > 0.001 And DrawSubroutines.Details.DrawingFlags.DrawNozzleShellIntersections Then
        ' At 90 or 270 degrees the nozzle is seen end-on, so circles for the flange and the bore
        ' replace the outline. The polyline is skipped later for the same angles.
        If Angle = 90 Then
          Utils.DrawEllipse(0, FlangeDiameter / 2, FlangeDiameter / 2, 0, 360, X, -Offset)

          ' Draw inside of nozzle
          Utils.DrawEllipse(0, Diameter / 2, Diameter / 2, 0, 360, X, -Offset)
        ElseIf Angle = 270 Then
          Utils.DrawEllipse(1, FlangeDiameter / 2, FlangeDiameter / 2, 0, 360, X, Offset)

          ' Draw inside of nozzle
          Utils.DrawEllipse(1, Diameter / 2, Diameter / 2, 0, 360, X, Offset)
        Else
          DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.ThickWhitePen)

          Utils.DrawLine(X - Radius, Y, X + Radius, Y)

          DrawSubroutines.Details.Drawing.ObjectSelect(DrawSubroutines.Details.Pens.BoldPen)

          ' The start and end angles may be swapped for a vertical exchanger drawn with the front
          ' head at the bottom.
          CheckOrientationExchanger(StartAngle, EndAngle, Angle3, Angle4)
          ' Draw the intersection arc with a bold pen.
          Utils.DrawEllipse(0, jDia, jDia, Angle3, Angle4, DipH + DrawSubroutines.Details.xAdd, kDia + DrawSubroutines.Details.yAdd)

          ' The pad is drawn as an outer arc raised by the pad thickness, two sides parallel to
          ' the nozzle, two ends back to the nozzle, and an inner arc.
          If NozzleAtConeCylIntersection Then
            ' Draw outer arc on reinforcing pad diameter.
            Utils.DrawEllipse(0, jDia, jDia, Angle3, Angle4, DipH + DrawSubroutines.Details.xAdd, kDia + iSide * ReinforcingPadThickness + DrawSubroutines.Details.yAdd)

            ' Draw sides of reinforcing pad parallel to the centre of the nozzle
            Utils.DrawLine(DipH - 0.5 * ReinforcingPadDiameter, Y, DipH - 0.5 * ReinforcingPadDiameter, Y + iSide * ReinforcingPadThickness)

            Utils.DrawLine(DipH + 0.5 * ReinforcingPadDiameter, Y, DipH + 0.5 * ReinforcingPadDiameter, Y + iSide * ReinforcingPadThickness)

            ' Draw ends of reinforcing pad
            Utils.DrawLine(DipH - 0.5 * ReinforcingPadDiameter, Y + iSide * ReinforcingPadThickness, DipH - 0.5 * DiaNozzle, Y + iSide * ReinforcingPadThickness)

            Utils.DrawLine(DipH + 0.5 * ReinforcingPadDiameter, Y + iSide * ReinforcingPadThickness, DipH + 0.5 * DiaNozzle, Y + iSide * ReinforcingPadThickness)

            ' Draw inside of arc
            Utils.DrawEllipse(0, jDia, jDia, PadStartAngle, PadEndAngle, DipH + DrawSubroutines.Details.xAdd, Angle1 + iSide * ReinforcingPadThickness + DrawSubroutines.Details.yAdd)
          End If
        End If
      End If

      If Dome.DomeType <> 0 Then
        DomeObj = Dome
        DomeObj.Draw(X, Y)
      End If
    End If

    NozzleRadius = CShort(DiaNozzle / 2)

    ' From here iSide follows the axis angle rather than the sign of Y. In mechanical mode, 90 to
    ' 270 points negative. Otherwise any angle that rounds to a nonzero value points negative.
    If DrawSubroutines.Details.DrawingFlags.Mechanical = True Then
      If AxisAngle <= 270 And AxisAngle >= 90 Then
        iSide = -1
      Else
        iSide = 1
      End If
    ElseIf CShort(AxisAngle) <> 0 Then
      iSide = -1
    Else
      iSide = 1
    End If

    ' D and M shells use the standout less the flange length only, with no shell depth.
    If DrawSubroutines.Details.Exchanger.ShellType = "D" Or
               DrawSubroutines.Details.Exchanger.ShellType = "M" Then
      Length = CShort((Standout - FlangeHeightL) * iSide)
    ElseIf DrawSubroutines.Details.DrawingFlags.Mechanical = True Then
      If Standout - jDia - FlangeHeightL - DomeHeight < 0.0001 Then
        ' Too short. Increase length of pipe.
        If Not (NozzleType = mEnums.eNozzleType.nFlangeOnly) And Not (NozzleType = mEnums.eNozzleType.nOpening) Then
          ' A pipe that is too short becomes 200, except for flange-only and opening types, which
          ' get none. The standout is raised so that the parts still add up.
          Length = CShort(200 * iSide)
        Else
          Length = 0
        End If

        If NozzleType = mEnums.eNozzleType.nHType Or NozzleType = mEnums.eNozzleType.nSType Then
          Standout = Math.Abs(Length) + jDia + FlangeHeightL + DomeHeight

          ' H and S types give up the reduced length and the taper, drawn here with tan 30°. For
          ' example, diameters 200 and 150 give 25 × 0.577 = 14.4.
          Length = CShort(Math.Abs(Length) - ReducedLength - 0.5 * (DiaNozzle - ReducedDiameter) * Math.Tan(30 * Pi / 180))
          Length = CShort(Length * iSide)
        Else
          Standout = Math.Abs(Length) + jDia + FlangeHeightL + DomeHeight
        End If
      Else
        If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
          If m_Cone.Concentric Or (AxisAngle < 90 Or AxisAngle > 270) Then
            ' This uses the same large-end or small-end radius choice as
            ' CalculateNozzlePipeLength, without the cone thickness.
            Length = CShort((Standout - FlangeHeightL - m_Cone.Diameter / 2 - (m_Cone.LargeDiameter - m_Cone.Diameter) / 2) * iSide)
          Else
            Length = CShort((Standout - FlangeHeightL - m_Cone.Diameter / 2) * iSide)
          End If
        Else
          Length = CShort((Standout - jDia - FlangeHeightL - DomeHeight) * iSide)
        End If

        If NozzleType = mEnums.eNozzleType.nHType Or NozzleType = mEnums.eNozzleType.nSType Then
          Length = CShort(Math.Abs(Length) - ReducedLength - 0.5 * (DiaNozzle - ReducedDiameter) * Math.Tan(30 * Pi / 180))
          Length = CShort(Length * iSide)
        End If
      End If
    Else
      Length = CShort(200 * iSide)
      Length = CShort(Standout * iSide)
    End If

    ' Set pipe length
    Me.PipeLength = Math.Abs(Length)

    ' PipeLength was just set from the drawn Length, and CalculateNozzlePipeLength overwrites it
    ' in mechanical mode. The outline keeps using Length, while the weight and volume below use
    ' the recalculated PipeLength.
    If DrawSubroutines.Details.DrawingFlags.Mechanical = True Then
      CalculateNozzlePipeLength()
    End If

    ' Find intersection with cone
    If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
      ' The nozzle's two edges meet the sloped cone at ±r·tanθ, shifted by the wall thickness. For
      ' example, a 200 nozzle with tanθ 0.25 gives ±25 before the thickness. An eccentric cone
      ' below the axis has a flat wall, so both offsets are 0.
      If (m_Cone.Concentric = True) Or Y >= 0 Then
        If m_Cone.SmallDiameterAtRearHeadEnd = True Then
          ' Small diameter at dished head tangent line
          pm_Cd2 = 0.5 * DiaNozzle * Math.Tan(ConeAngle)
          pm_Cd1 = -0.5 * DiaNozzle * Math.Tan(ConeAngle)
        Else
          ' Large diameter at dished head tangent line
          pm_Cd2 = -0.5 * DiaNozzle * Math.Tan(ConeAngle)
          pm_Cd1 = 0.5 * DiaNozzle * Math.Tan(ConeAngle)
        End If

        pm_Cd2 = pm_Cd2 - m_Cone.Thickness
        pm_Cd1 = pm_Cd1 - m_Cone.Thickness
      Else
        pm_Cd1 = 0
        pm_Cd2 = 0
      End If
    End If

    If DrawSubroutines.Details.DrawingFlags.Mechanical = True Then
      ' The taper height in this outline uses tan 60°, and Th is negative to draw the reduced
      ' outside diameter.
      If NozzleType = mEnums.eNozzleType.nHType Or NozzleType = mEnums.eNozzleType.nSType Then
        ' Nozzle Height includes reduced part of nozzle
        Th_Rf = CShort(Length + 0.5 * (DiaNozzle - ReducedDiameter) * Math.Tan(60 * Pi / 180) * iSide)
        Th_Flange1 = CShort(Th_Rf + ReducedLength * iSide)
        Th_Flange2 = CShort(Th_Flange1 + FlangeHeightL * iSide)

        ' Get reduced nozzle OD
        Th = CShort(-(DiaNozzle - ReducedDiameter) / 2)
      Else
        Th_Rf = CShort(Length + (FlangeHeightL - FlangeHeightT) * iSide)
        Th_Flange1 = CShort(Th_Rf + FlangeHeightT * iSide)
        Th_Flange2 = Th_Flange1

        ' Get nozzle OD
        Th = CShort((DiaFlangeHub - DiaNozzle) / 2)
      End If
    Else
      ' Outside mechanical mode, half the gap is moved from the hub to beyond the flange, as in
      ' AxialNozzle.
      Th_Rf = CShort(Length + (FlangeHeightL - FlangeHeightT - DrawSubroutines.Details.Gap / 2) * iSide)
      Th_Flange1 = CShort(Th_Rf + FlangeHeightT * iSide)
      Th_Flange2 = CShort(Th_Flange1 + iSide * DrawSubroutines.Details.Gap / 2)

      ' Get nozzle OD
      Th = CShort((DiaFlangeHub - DiaNozzle) / 2)
    End If

    OriginX = X

    If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
      If (m_Cone.Concentric = True) Or Y > 0 Then
        DipV = jDia
      Else
        DipV = Y
      End If
    Else
      If Dome.DomeType <> 0 Then
        DipV = Y + iSide * Dome.FindYCoordinateFromX(DiaNozzle / 2)
      Else
        DipV = Y
      End If
    End If

    ' The origin moves to the nozzle base here, so every point below is relative to it. The block
    ' at the end of this method undoes the shift by taking the same branches: a cone, a concentric
    ' cone or Y>0, a dome, or plain. Any new branch for DipV must get a matching restore, or
    ' everything drawn later is displaced.
    Utils.ChangeOrigin(OriginX, DipV)

    ' Points are x across the nozzle and y along its axis from the shifted origin. Point 0 is the
    ' base on the wall, the pad or the cone edge.
    xpoints(0) = NozzleRadius
    If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
      ypoints(0) = -pm_Cd2
    ElseIf NozzleAtConeCylIntersection And DrawSubroutines.Details.DrawingFlags.DrawNozzleShellIntersections Then
      ypoints(0) = iSide * ReinforcingPadThickness
    Else
      ' Base of the nozzle when no reinforcing pad exists.
      ypoints(0) = 0
    End If

    xpoints(1) = NozzleRadius
    ypoints(1) = Length

    xpoints(2) = NozzleRadius + Th
    ypoints(2) = Th_Rf
    If NozzleType = mEnums.eNozzleType.nHType Or NozzleType = mEnums.eNozzleType.nSType Then
      xpoints(3) = xpoints(2)
      ypoints(3) = Th_Flange1
      ' The flange radius is cut to a whole number by integer division. For example, 343 gives
      ' 171.
      xpoints(4) = CLng(DiaFlangeRf) \ 2
      ypoints(4) = Th_Flange1
      xpoints(5) = xpoints(4)
      ypoints(5) = Th_Flange2

      xpoints(6) = -(CLng(DiaFlangeRf) \ 2)
      ypoints(6) = Th_Flange2

      xpoints(7) = xpoints(6)
      ypoints(7) = Th_Flange1

      xpoints(8) = xpoints(4)
      ypoints(8) = ypoints(4)

      xpoints(9) = -NozzleRadius - Th
      ypoints(9) = Th_Flange1

      xpoints(10) = xpoints(9)
      ypoints(10) = Th_Rf

      xpoints(11) = -NozzleRadius
      ypoints(11) = Length

      xpoints(12) = xpoints(1)
      ypoints(12) = ypoints(1)

      xpoints(13) = xpoints(11)
      ypoints(13) = ypoints(11)

      ' The H and S outline uses points 0 to 13, and the plain outline uses 0 to 16. Index is the
      ' slot for the closing point.
      Index = 14
    Else
      xpoints(3) = CLng(DiaFlangeRf) \ 2
      ypoints(3) = Th_Rf
      xpoints(4) = CLng(DiaFlangeRf) \ 2
      ypoints(4) = Th_Flange1
      xpoints(5) = NozzleRadius + Th
      ypoints(5) = Th_Flange1
      xpoints(6) = NozzleRadius + Th
      ypoints(6) = Th_Flange2

      xpoints(7) = -NozzleRadius - Th
      ypoints(7) = Th_Flange2

      xpoints(8) = -NozzleRadius - Th
      ypoints(8) = Th_Flange1

      xpoints(9) = -(CLng(DiaFlangeRf) \ 2)
      ypoints(9) = Th_Flange1

      xpoints(10) = -(CLng(DiaFlangeRf) \ 2)
      ypoints(10) = Th_Rf

      xpoints(11) = -NozzleRadius - Th
      ypoints(11) = Th_Rf
      xpoints(12) = NozzleRadius + Th
      ypoints(12) = Th_Rf

      ' Completes outline
      xpoints(13) = NozzleRadius
      ypoints(13) = Length
      xpoints(14) = -NozzleRadius
      ypoints(14) = Length
      xpoints(15) = -NozzleRadius - Th
      ypoints(15) = Th_Rf

      xpoints(16) = -NozzleRadius
      ypoints(16) = Length

      Index = 17
    End If

    ' At last we can close the nozzle
    xpoints(Index) = -NozzleRadius
    If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
      ypoints(Index) = -pm_Cd1
    ElseIf NozzleAtConeCylIntersection And DrawSubroutines.Details.DrawingFlags.DrawNozzleShellIntersections Then
      ypoints(Index) = iSide * ReinforcingPadThickness
    Else
      ' Base of the nozzle when no reinforcing pad exists.
      ypoints(Index) = 0
    End If

    DrawSubroutines.Details.Drawing.DXFLayer = DrawSubroutines.Details(STDrawings.eDXFLayer.dxfPhysicalUnit)

    If Not (Angle = 90) And Not (Angle = 270) Then
      Utils.DrawPolyLine(CShort(Index + 1), xpoints, ypoints)
    End If

    ' Need centre of nozzle not vessel
    m_XCentre = DrawSubroutines.Details.xAdd / DrawSubroutines.Details.ScaleD
    m_YCentre = DrawSubroutines.Details.yAdd / DrawSubroutines.Details.ScaleD + 1 * Th_Flange2 + iSide * 1.5 * DrawSubroutines.Details.Scale10

    If m_Filled = True Then
      ' Fill seed points are placed inside the pipe, the hub and the flange.
      Utils.AddFillDetails(0, 0.5 * Length, m_FillColour)
      Utils.AddFillDetails(0, Length + 0.5 * iSide * (FlangeHeightL - FlangeHeightT), m_FillColour)
      Utils.AddFillDetails(0, Length + iSide * (FlangeHeightL - FlangeHeightT) + 0.5 * iSide * FlangeHeightT, m_FillColour)
    End If

    m_Volume = ISPComponent_InternalVolume()
    m_Weight = ISPComponent_ComponentWeight()

    If m_Density < 0.0001 Then
      If m_Side = STDrawings.eSPProcessSide.pTubeSide Then
        Utils.AddToWeightMessage(DrawSubroutines.Details.Exchanger, NozzleFunction & " Channelside Nozzle")
      ElseIf m_Side = STDrawings.eSPProcessSide.pShellside Then
        Utils.AddToWeightMessage(DrawSubroutines.Details.Exchanger, NozzleFunction & " Shellside Nozzle")
      End If
    End If

    ' Totals are added on every call, as in AxialNozzle.
    If m_Side = STDrawings.eSPProcessSide.pTubeSide Then
      DrawSubroutines.Details.Exchanger.Weights.TubesideVolume =
        DrawSubroutines.Details.Exchanger.Weights.TubesideVolume + m_Volume
    ElseIf m_Side = STDrawings.eSPProcessSide.pShellside Then
      DrawSubroutines.Details.Exchanger.Weights.ShellsideVolume =
        DrawSubroutines.Details.Exchanger.Weights.ShellsideVolume + m_Volume
    End If

    DrawSubroutines.Details.Exchanger.Weights.DryWeight =
      DrawSubroutines.Details.Exchanger.Weights.DryWeight + m_Weight

    m_Rr.Left = xpoints(Index) + DrawSubroutines.Details.xAdd
    m_Rr.Right = xpoints(0) + DrawSubroutines.Details.xAdd

    If ypoints(0) < ypoints(7) Then
      m_Rr.Top = ypoints(7) + DrawSubroutines.Details.yAdd
      m_Rr.Bottom = ypoints(0) + DrawSubroutines.Details.yAdd
    Else
      m_Rr.Top = ypoints(0) + DrawSubroutines.Details.yAdd
      m_Rr.Bottom = ypoints(7) + DrawSubroutines.Details.yAdd
    End If

    m_Rr.Diameter = DiaNozzle
    m_Rr.Length = Standout
    m_Rr.Location = FpNozzlePos
    m_Rr.Identification = m_ComponentName
    If InStr(m_ComponentName, "-") <> 0 Then
      m_Rr.ComponentName = Mid(m_ComponentName, 1, InStr(m_ComponentName, "-") - 1)
    Else
      m_Rr.ComponentName = m_ComponentName
    End If

    m_Rr.Volume = m_Volume
    m_Rr.Weight = m_Weight
    m_Rr.Units = DrawSubroutines.Details.Units
    m_Rr.MinNozzleLocation = m_MinLocation
    ' With a flange, its volume and weight are read into m_Rr. Both are already part of m_Volume
    ' and m_Weight.
    If Not m_NozzleFlange Is Nothing Then
      ' Weld neck flange not present when UG-44 calculations performed.
      m_Rr.RelatedType = m_NozzleFlange.FlangeTypeIdentifier
      m_Rr.RelatedVolume = obj.InternalVolume()
      m_Rr.RelatedWeight = obj.ComponentWeight()

      Select Case m_NozzleFlange.FlangeType
        Case mEnums.eFlangeType.f1Loose
          FlangeType = "1 Loose"
        Case mEnums.eFlangeType.f1aLoose
          FlangeType = "1a Loose"
        Case mEnums.eFlangeType.f2Loose
          FlangeType = "2 Loose"
        Case mEnums.eFlangeType.f2aLoose
          FlangeType = "2a Loose"
        Case mEnums.eFlangeType.f3Loose
          FlangeType = "3 Loose"
        Case mEnums.eFlangeType.f3aLoose
          FlangeType = "3a Loose"
        Case mEnums.eFlangeType.f4Loose
          FlangeType = "4 Loose"
        Case mEnums.eFlangeType.f4aLoose
          FlangeType = "4a Loose"
        Case mEnums.eFlangeType.f5Integral
          FlangeType = "5 Integral"
        Case mEnums.eFlangeType.f6Integral
          FlangeType = "6 Integral"
        Case mEnums.eFlangeType.f6aIntegral
          FlangeType = "6a Integral"
        Case mEnums.eFlangeType.f7Integral
          FlangeType = "7 Integral"
        Case mEnums.eFlangeType.f8loose
          FlangeType = "8 Optional"
        Case mEnums.eFlangeType.f8aLoose
          FlangeType = "8a Optional"
        Case mEnums.eFlangeType.f9Loose
          FlangeType = "9 Optional"
        Case mEnums.eFlangeType.f9aLoose
          FlangeType = "9a Optional"
        Case mEnums.eFlangeType.f10Optional
          FlangeType = "10 Optional"
        Case mEnums.eFlangeType.f10aOptional
          FlangeType = "10a Optional"
        Case mEnums.eFlangeType.f11Optional
          FlangeType = "11 Optional"

        Case mEnums.eFlangeType.fB165WeldingNeck
          FlangeType = "ASME B16.5 Welding Neck"

        Case mEnums.eFlangeType.fB165SlipOn
          FlangeType = "ASME B16.5 Slip on Welding"

        Case mEnums.eFlangeType.fB165Lapped
          FlangeType = "ASME B16.5 Lapped"

        Case mEnums.eFlangeType.fB165Threaded
          FlangeType = "ASME B16.5 Threaded"

        Case mEnums.eFlangeType.fB165Socket
          FlangeType = "ASME B16.5 Socket Welded"

        Case mEnums.eFlangeType.fB1647SeriesA
          FlangeType = "ASME B16.47 Series A"

        Case mEnums.eFlangeType.fB1647SeriesB
          FlangeType = "ASME B16.47 Series B"
      End Select

      m_Rr.RelatedType = m_NozzleFlange.FlangeTypeString
    Else
      m_Rr.RelatedType = 0
      m_Rr.RelatedVolume = 0
      m_Rr.RelatedWeight = 0
      m_Rr.RelatedType = ""
    End If

    If DrawSubroutines.Details.DiagnosticFile >= 0 Then
      PrintLine(DrawSubroutines.Details.DiagnosticFile, "")
      PrintLine(DrawSubroutines.Details.DiagnosticFile, m_Rr.Identification, TAB(51), m_Rr.Weight.ToString("#####0.0"), TAB(71), m_Rr.Volume.ToString("####0.0####"))
      PrintLine(DrawSubroutines.Details.DiagnosticFile, m_EnvelopeIdent & NozzleFunction & " Nozzle Flange", TAB(51), obj.ComponentWeight.ToString("#####0.0"), TAB(71), obj.InternalVolume.ToString("####0.0####"))
    End If

    If DrawSubroutines.Details.WeightsFile >= 0 Then
      PrintLine(DrawSubroutines.Details.WeightsFile, "")
      PrintLine(DrawSubroutines.Details.WeightsFile, m_Rr.Identification & vbTab & (m_Rr.Weight * UNITS.fpaCon(13, DrawSubroutines.Details.Units)).ToString("#####0.0####"))
      PrintLine(DrawSubroutines.Details.WeightsFile, m_EnvelopeIdent & NozzleFunction & " Nozzle Flange" & vbTab & (obj.ComponentWeight * UNITS.fpaCon(13, DrawSubroutines.Details.Units)).ToString("#####0.0"))
    End If

    ' Draws thermowell cross section
    If DrawSubroutines.Details.Drawing.drawingType = 2 Then
      ' Drawing type 2 adds a closed section across the pipe end and hub.
      xpoints(0) = NozzleRadius
      ypoints(0) = Length
      xpoints(1) = NozzleRadius + Th
      ypoints(1) = Th_Rf

      xpoints(2) = -NozzleRadius - Th
      ypoints(2) = Th_Rf

      xpoints(3) = -NozzleRadius
      ypoints(3) = Length
      xpoints(4) = NozzleRadius
      ypoints(4) = Length

      Utils.DrawPolyLine(5, xpoints, ypoints)
    End If

    ' Restore the origin
    If WeldedTo = mEnums.eNozzleWeldedTo.eNWCone Then
      ' This undoes the ChangeOrigin made before the outline. The cone, dome and plain cases must
      ' stay in step with the DipV choice made there.
      If (m_Cone.Concentric = True) Or Y > 0 Then
        Utils.ChangeOrigin(-X, -jDia)
      Else
        Utils.ChangeOrigin(-X, -Y)
      End If
    Else
      If Dome.DomeType <> 0 Then
        Utils.ChangeOrigin(-X, -Y - iSide * Dome.FindYCoordinateFromX(DiaNozzle / 2))
      Else
        Utils.ChangeOrigin(-X, -Y)
      End If
    End If

  End Function

  ' Determines the arc angles Th_1 and Th_2 from the start and end
  ' angles Th1 and Th2 depending on the orientation of the exchanger.
  Private Sub CheckOrientationExchanger(ByRef Th1 As Single,
    ByRef Th2 As Single,
    ByRef Th_1 As Single,
    ByRef Th_2 As Single)

    ' Angles are swapped only for a vertical exchanger drawn vertically with the front head not at
    ' the top.
    Th_1 = Th1
    Th_2 = Th2

    If Not DrawSubroutines.Details.Exchanger.Horizontal = True Then
      If DrawSubroutines.Details.DrawingFlags.DrawVertical = True Then
        If Not DrawSubroutines.Details.Exchanger.FrontHeadAtTop = True Then
          Th_1 = Th2
          Th_2 = Th1
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Both interface methods have no body and return 0.
  ''' </summary>
  Private Function RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

  End Function

  Private Function UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

  End Function

  ' Sets the outer tube limit of each impingement rod line so that the rod
  ' reaches the shell.
  Public Sub ImpingementRodLineOTL(ByRef ShellID As Single)
    ' Each rod line's orientation comes from its end points. A line with equal Y is treated as a
    ' row, and that test runs last. A line with neither X nor Y equal keeps its previous
    ' orientation.
    Dim IR As SPTubeLine
    Dim R As Single

    For Each IR In m_ImpingementRodLines
      If IR.X1 = IR.X2 Then                   ' Impingement rod added vertically on Column
        IR.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLColumn
      End If

      If IR.Y1 = IR.Y2 Then                   ' Impingement rod added horizontally on Row
        IR.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow
      End If

      ' The rod centre must stay half a rod diameter inside the shell. The limit is sqrt(R² −
      ' offset²). For example, shell 1000 and rod 20 give R 490, and Y1 100 gives 479.7. Math.Sqrt
      ' returns NaN when the offset exceeds R.
      R = 0.5 * (ShellID - IR.ExchTubes.TubeDiameter)

      If IR.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then
        IR.ExchTubes.OuterTubeLimit = CSng(Math.Sqrt(R * R - IR.Y1 * IR.Y1))
      Else
        IR.ExchTubes.OuterTubeLimit = CSng(Math.Sqrt(R * R - IR.X1 * IR.X1))
      End If
    Next

  End Sub

#End Region

End Class
