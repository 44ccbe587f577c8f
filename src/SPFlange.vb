' Holds one girth flange's dimensions in a FlangeProperties object and draws the flange in the
' view that DrawingView selects. The public dimension properties multiply stored values by 1000 on
' the way out and divide by 1000 on the way in, while the string-keyed Item indexer of _ISPData
' reads and writes the stored values unscaled. Draw sends each call to the end-view,
' detailed-view, hub-at-stationary-head or hub-at-rear-head routine; these build outlines in the
' shared XPT/YPT buffers, and all but the end view move X past what they drew. In side elevation,
' Draw also refreshes the cached weight and volume, adds them to the exchanger totals and records
' an envelope entry. XSize and YSize report the box each view fills, so callers can lay components
' out before drawing them.
Imports ATVDrawUtils.Strings
Imports System.Math
Friend Class SPFlange
    Implements _ISPComponent, _ISPData, _ISPDrawSpecial, _ISPDraw

#Region "   Class Members"
    ''' <summary>
    ''' The one store for every dimension and type setting. It is created in Class_Initialize and
    ''' read by every dimension property, by Item and by FlangeProperties1, so it must not be
    ''' Nothing while the flange is in use. Values here are the unscaled ones; the public properties
    ''' show them multiplied by 1000.
    ''' </summary>
    Private m_FlangeProperties As FlangeProperties
    Private m_ComponentName As String
    Private m_Density As Single
    ''' <summary>
    ''' m_Weight and m_Volume cache the last results of ComponentWeight and InternalVolume. They
    ''' read as 0 through the _ISPData Weight and InternalVolume members until one of those
    ''' functions, or a side-elevation Draw, has run.
    ''' </summary>
    Private m_Weight As Single
    Private m_Volume As Single
    Private m_Rating As Short
    Private m_NPS As Short
    ''' <summary>
    ''' Chooses which exchanger volume total a side-elevation Draw adds this flange's volume to. It
    ''' is tube side by default. A value other than tube side or shellside adds the volume to
    ''' neither total.
    ''' </summary>
    Private m_Side As STDrawings.eSPProcessSide
    ''' <summary>
    ''' True selects the polyline outlines in both side routines, and False selects the sketch made
    ''' of lines and boxes. Draw3 forces it to True for the length of its call.
    ''' </summary>
    Private m_Solid As Boolean
    ''' <summary>
    ''' Chooses the side routine: True draws the hub to the left of the ring, False draws it to the
    ''' right. It also decides which end view shows the facing rings and which shows the hub circle.
    ''' </summary>
    Private m_HubAtStationaryHead As Boolean
    ''' <summary>
    ''' In the non-detailed side views this adds the gasket facing depth to the ring width. The
    ''' rear-head solid outline also uses it to decide whether the facing profile is drawn at all.
    ''' </summary>
    Private m_DrawFacing As Boolean
    Private m_Identification As String
    ''' <summary>
    ''' True makes the side routines include the hub land and the facing depth in the outline. False
    ''' drops both, and then m_DrawFacing folds the facing depth into the ring width instead. Draw3
    ''' forces it to True.
    ''' </summary>
    Private m_DrawDetailed As Boolean
    Private m_Filled As Boolean
    Private m_FillColour As Integer
    Private m_UseDefaultData As Boolean
    ''' <summary>
    ''' Set through the _ISPDraw DrawingView member. It decides which routine Draw calls and which
    ''' box XSize and YSize report.
    ''' </summary>
    Private m_DrawingView As STDrawings.eComponentDrawingView
    ''' <summary>
    ''' Optional neighbouring cylinder; only its Thickness is read. It is used only for flange types
    ''' whose type string contains "(4)" or "(4a)", where it thickens the hub outline radially.
    ''' Nothing counts as zero thickness.
    ''' </summary>
    Private m_Cylinder As SPCylinder

#End Region 'Class Members

    ''' <summary>
    ''' Scratch point buffers reused by every outline routine; each routine overwrites them before
    ''' calling DrawPolyLine. They hold 27 points. The largest outline is the rear-head case 5
    ''' facing: i = 19 plus 7 gives 26 points, indices 0 to 25.
    ''' </summary>
    Private XPT(0 To 27 - 1) As Single
    Private YPT(0 To 27 - 1) As Single

#Region " Constants "

    ''' <summary>
    ''' Used for every degree-to-radian conversion and tangent in this class. For example, 22.5
    ''' degrees becomes Pi * 22.5 / 180, about 0.3927 radians.
    ''' </summary>
    Private Const Pi As Double = 3.14159265358979

#End Region 'Constants

#Region " Constructor and Destructor (AKA Property Get/Set Methods) "

    Sub New()
        Class_Initialize()
    End Sub

    ''' <summary>
    ''' Sets the defaults a new flange draws with: tube side, no facing, not detailed, not filled.
    ''' It also creates the FlangeProperties store that every dimension property needs before first
    ''' use.
    ''' </summary>
    Private Sub Class_Initialize()
        m_HubAtStationaryHead = False
        m_DrawFacing = False
        m_DrawDetailed = False
        m_Filled = False

        m_Side = STDrawings.eSPProcessSide.pTubeSide
        m_FlangeProperties = New FlangeProperties
    End Sub

    ''' <summary>
    ''' Drops both object references. Any dimension property read after this would dereference
    ''' Nothing.
    ''' </summary>
    Private Sub Class_Terminate()
        m_FlangeProperties = Nothing
        m_Cylinder = Nothing
    End Sub

#Region " Implemented Interface _ISPComponent "

    ''' <summary>
    ''' Shares m_ComponentName with the _ISPData ComponentName member, so a name set through either
    ''' interface is seen through both.
    ''' </summary>
    Friend Property ComponentName As String Implements _ISPComponent.ComponentName
        Get
            Return m_ComponentName
        End Get
        Set(value As String)
            m_ComponentName = value
        End Set
    End Property

    Private Property Density As Single Implements _ISPComponent.Density
        Get
            Return m_Density
        End Get
        Set(value As Single)
            m_Density = value
        End Set
    End Property

    Private Property Identification As String Implements _ISPComponent.Identification
        Get
            Return m_Identification
        End Get
        Set(value As String)
            m_Identification = value
        End Set
    End Property
#End Region

#Region " Implemented Flange Properties "

    ''' <summary>
    ''' Every dimension property in this region follows this pattern. For example, setting 508
    ''' stores 0.508, and reading gives 508 back, subject to Single rounding. The Item indexer skips
    ''' this scaling and sees 0.508.
    ''' </summary>
    Public Property InsideDiameter As Single
        Get
            Return m_FlangeProperties.InsideDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.InsideDiameter = value / 1000
        End Set
    End Property

    Public Property Diameter As Single
        Get
            Return m_FlangeProperties.OutsideDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.OutsideDiameter = value / 1000
        End Set
    End Property

    Public Property Width As Single
        Get
            Return m_FlangeProperties.EdgeThickness * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.EdgeThickness = value / 1000
        End Set
    End Property

    Public Property BoltCircleDiameter As Single
        Get
            Return m_FlangeProperties.BoltCircleDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.BoltCircleDiameter = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' A count, so it is passed through with no factor of 1000, as Rating and NPS are.
    ''' </summary>
    Public Property NumberOfBolts As Short
        Get
            Return m_FlangeProperties.NumberOfBolts
        End Get
        Set(value As Short)
            m_FlangeProperties.NumberOfBolts = value
        End Set
    End Property

    Public Property BoltHoleDiameter As Single
        Get
            Return m_FlangeProperties.BoltHoleDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.BoltHoleDiameter = value / 1000
        End Set
    End Property

    Public Property GasketFacingDepth As Single
        Get
            Return m_FlangeProperties.GasketFacingDepth * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.GasketFacingDepth = value / 1000
        End Set
    End Property

    Public Property GasketInsideDiameter As Single
        Get
            Return m_FlangeProperties.GasketInsideDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.GasketInsideDiameter = value / 1000
        End Set
    End Property

    Public Property GasketDiameter As Single
        Get
            Return m_FlangeProperties.GasketDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.GasketDiameter = value / 1000
        End Set
    End Property

    Public Property Thickness1 As Single
        Get
            Return m_FlangeProperties.SmallEndThickness * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.SmallEndThickness = value / 1000
        End Set
    End Property

    Public Property Thickness2 As Single
        Get
            Return m_FlangeProperties.LargeEndThickness * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.LargeEndThickness = value / 1000
        End Set
    End Property

    Public Property HubWidth As Single
        Get
            Return m_FlangeProperties.HubLength * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.HubLength = value / 1000
        End Set
    End Property

    Public Property HubRadius As Single
        Get
            Return m_FlangeProperties.HubToFlangeRingRadius * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.HubToFlangeRingRadius = value / 1000
        End Set
    End Property

    Public Property HubLandLength As Single
        Get
            Return m_FlangeProperties.HubLandLength * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.HubLandLength = value / 1000
        End Set
    End Property

    Public Property HubDiameter2 As Single
        Get
            Return m_FlangeProperties.LargeEndHubDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.LargeEndHubDiameter = value / 1000
        End Set
    End Property

    Public Property WeldInsideLegLength As Single
        Get
            Return m_FlangeProperties.WeldInsideLegLength * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.WeldInsideLegLength = value / 1000
        End Set
    End Property

    Public Property WeldOutsideLegLength As Single
        Get
            Return m_FlangeProperties.WeldOutsideLegLength * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.WeldOutsideLegLength = value / 1000
        End Set
    End Property

    Public Property WeldSetInDistance As Single
        Get
            Return m_FlangeProperties.WeldSetInDistance * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.WeldSetInDistance = value / 1000
        End Set
    End Property

    Public Property LapFlangeDiameter As Single
        Get
            Return m_FlangeProperties.LapFlangeDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.LapFlangeDiameter = value / 1000
        End Set
    End Property

    Public Property LapFlangeInsideDiameter As Single
        Get
            Return m_FlangeProperties.LapFlangeInsideDiameter * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.LapFlangeInsideDiameter = value / 1000
        End Set
    End Property

    Public Property LapFlangeThickness As Single
        Get
            Return m_FlangeProperties.LapFlangeThickness * 1000
        End Get
        Set(value As Single)
            m_FlangeProperties.LapFlangeThickness = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the rating held in FlangeProperties, unscaled.
    ''' </summary>
    Public Property Rating As Short
        Get
            Return m_FlangeProperties.Rating
        End Get
        Set(value As Short)
            m_FlangeProperties.Rating = value
        End Set
    End Property

    Public Property NPS As Short
        Get
            Return m_FlangeProperties.NPS
        End Get
        Set(value As Short)
            m_FlangeProperties.NPS = value
        End Set
    End Property

    ''' <summary>
    ''' Drawing does not use this. It only picks the volume total that a side-elevation Draw
    ''' updates.
    ''' </summary>
    Friend Property ProcessSide As STDrawings.eSPProcessSide
        Get
            Return m_Side
        End Get
        Set(value As STDrawings.eSPProcessSide)
            m_Side = value
        End Set
    End Property
    Friend Property Solid As Boolean
        Get
            Return m_Solid
        End Get
        Set(value As Boolean)
            m_Solid = value
        End Set
    End Property

    Friend Property HubAtStationaryHead As Boolean
        Get
            Return m_HubAtStationaryHead
        End Get
        Set(value As Boolean)
            m_HubAtStationaryHead = value
        End Set
    End Property

    Public Property DrawFacing As Boolean
        Get
            Return m_DrawFacing
        End Get
        Set(value As Boolean)
            m_DrawFacing = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as the enumeration itself. Item exposes it under "ASMEVIIIDiv1FlangeType" shifted
    ''' down by one.
    ''' </summary>
    Public Property FlangeType As mEnums.eFlangeType
        Get
            Return m_FlangeProperties.FlangeType
        End Get
        Set(value As mEnums.eFlangeType)
            m_FlangeProperties.FlangeType = value
        End Set
    End Property

    Public Property FlangeTypeIdentifier As mEnums.eFlangeType
        Get
            Return m_FlangeProperties.FlangeTypeIdentifier
        End Get
        Set(value As mEnums.eFlangeType)
            m_FlangeProperties.FlangeType = value
        End Set
    End Property

    ''' <summary>
    ''' Drives the facing depth in XSize and the detailed view, and the end-view gasket rings. The
    ''' side routines also compare its numeric value with 2 and, in the rear-head outline, pick the
    ''' facing profile by its numeric code.
    ''' </summary>
    Public Property GasketFacingType As mEnums.eGasketFacingType
        Get
            Return m_FlangeProperties.GasketFacingType
        End Get
        Set(value As mEnums.eGasketFacingType)
            m_FlangeProperties.GasketFacingType = value
        End Set
    End Property
#End Region

#End Region 'Constructor and Destructor (AKA Property Get/Set Methods)

#Region " Implemented Interface Properties "

    ''' <summary>
    ''' Axial length of the flange in the current view. An end view shows the flange face-on, so its
    ''' width is just the outside diameter.
    ''' </summary>
    Private ReadOnly Property XSize As Single Implements _ISPComponent.XSize
        Get
            Dim GasketDepth As Single
            If (m_DrawingView = STDrawings.eComponentDrawingView.cdEndViewFromFrontHead) Or
                    (m_DrawingView = STDrawings.eComponentDrawingView.cdEndViewFromRearHead) Then
                Return Diameter
            Else
                GasketDepth = 0
                ' Flange types whose string contains "(1)" or "(1a)", and flat-faced flanges, add
                ' no facing depth. Every other case adds GasketFacingDepth to the stacked lengths.
                Dim UseFlangeStr As String = FlangeTypeString
                If (InStr(UseFlangeStr, "(1)") = 0) And (InStr(UseFlangeStr, "(1a)") = 0) Then
                    If GasketFacingType <> mEnums.eGasketFacingType.gFlatFace Then
                        GasketDepth = GasketFacingDepth
                    End If
                End If
                Dim Fact As Single
                ' The detailed view is drawn at 1.5 times scale. For example, Width 50, HubWidth
                ' 40, land 10, no lap and a facing depth of 5 sum to 105, so the result is 157.5
                ' in the detailed view and 105 otherwise.
                If m_DrawingView = STDrawings.eComponentDrawingView.cdDetailed Then
                    Fact = 1.5
                Else
                    Fact = 1
                End If
                Return Fact * (GasketDepth + Width + HubWidth + LapFlangeThickness + HubLandLength)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The detailed view shows only the ring section between bore and rim, at 1.5 times scale. For
    ''' example, outside 600 and inside 400 give 1.5 * 200 / 2 = 150. Every other view reports the
    ''' full outside diameter.
    ''' </summary>
    Private ReadOnly Property YSize As Single Implements _ISPComponent.YSize
        Get
            If (m_DrawingView = STDrawings.eComponentDrawingView.cdDetailed) Then
                Return 1.5 * (Diameter - InsideDiameter) / 2
            Else
                Return Diameter
            End If
        End Get
    End Property

    ''' <summary>
    ''' _ISPData members that have no meaning for a flange have empty bodies: the getter returns the
    ''' type's default (0, False or Nothing), and the setter discards the value.
    ''' </summary>
    Private Property Angle As Single Implements _ISPData.Angle
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private ReadOnly Property BaffleProperties As BaffleProperties Implements _ISPData.BaffleProperties
        Get

        End Get
    End Property

    Private Property BellowsDiameter As Single Implements _ISPData.BellowsDiameter
        Get
        End Get
        Set(value As Single)

        End Set
    End Property

    Private Property BellowsThickness As Single Implements _ISPData.BellowsThickness
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private ReadOnly Property BeltProperties As BeltProperties Implements _ISPData.BeltProperties
        Get

        End Get
    End Property

    Private Property ChannelsideHubLength As Single Implements _ISPData.ChannelsideHubLength
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property ChannelsideSpigotDepth As Single Implements _ISPData.ChannelsideSpigotDepth
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property ChannelsideWeldedJointType As String Implements _ISPData.ChannelsideWeldedJointType
        Get
        End Get
        Set(value As String)
        End Set
    End Property

    Private Property Clearance As Single Implements _ISPData.Clearance
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    ''' <summary>
    ''' Same storage as the _ISPComponent ComponentName property.
    ''' </summary>
    Private Property ComponentName1 As String Implements _ISPData.ComponentName
        Get
            Return m_ComponentName
        End Get
        Set(value As String)
            m_ComponentName = value
        End Set
    End Property

    Private Property Concentric As Boolean Implements _ISPData.Concentric
        Get
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Private Property CrownRadius As Single Implements _ISPData.CrownRadius
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    ''' <summary>
    ''' Same field as the _ISPComponent Density property. A value below 0.0001 makes a
    ''' side-elevation Draw add this flange to the weight message.
    ''' </summary>
    Private Property Density1 As Single Implements _ISPData.Density
        Get
            Return m_Density
        End Get
        Set(value As Single)
            m_Density = value
        End Set
    End Property

    Private Property Diameter1 As Single Implements _ISPData.Diameter
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property DishedHeadType As Short Implements _ISPData.DishedHeadType
        Get
        End Get
        Set(value As Short)
        End Set
    End Property

    Private Property ExchangerOrientation As String Implements _ISPData.ExchangerOrientation
        Get
        End Get
        Set(value As String)
        End Set
    End Property

    Private Property ExpansionBellows As Boolean Implements _ISPData.ExpansionBellows
        Get
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Private ReadOnly Property ExpansionJointProperties As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
        Get

        End Get
    End Property

    ''' <summary>
    ''' Hands out the same FlangeProperties object, not a copy. Values read or set through it are
    ''' unscaled, and changes show at once through the public properties.
    ''' </summary>
    Private ReadOnly Property FlangeProperties1 As FlangeProperties Implements _ISPData.FlangeProperties
        Get
            Return m_FlangeProperties
        End Get
    End Property

    Private Property FlatHead As Boolean Implements _ISPData.FlatHead
        Get
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Private Property FlatHeadSetInDistance As Single Implements _ISPData.FlatHeadSetInDistance
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property FlatHeadType As Short Implements _ISPData.FlatHeadType
        Get
        End Get
        Set(value As Short)
        End Set
    End Property

    Private Property FlatHeadWidth As Single Implements _ISPData.FlatHeadWidth
        Get

        End Get
        Set(value As Single)

        End Set
    End Property

    Private ReadOnly Property GeneralDataProperties As GeneralDataProperties Implements _ISPData.GeneralDataProperties
        Get

        End Get
    End Property

    Private Property Height As Single Implements _ISPData.Height
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    ''' <summary>
    ''' Returns the cached volume. The next side-elevation Draw or InternalVolume call overwrites a
    ''' value set here.
    ''' </summary>
    Private Property InternalVolume1 As Single Implements _ISPData.InternalVolume
        Get
            Return m_Volume
        End Get
        Set(value As Single)
            m_Volume = value
        End Set
    End Property

    Private Property KnuckleRadius As Single Implements _ISPData.KnuckleRadius
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property LargeDiameter As Single Implements _ISPData.LargeDiameter
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property Length As Single Implements _ISPData.Length
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property Location As Single Implements _ISPData.Location
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property NetThickness As Single Implements _ISPData.NetThickness
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private ReadOnly Property NozzleDomeProperties As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
        Get

        End Get
    End Property

    Private ReadOnly Property NozzlePadProperties As NozzlePadProperties Implements _ISPData.NozzlePadProperties
        Get

        End Get
    End Property

    Private ReadOnly Property NozzleProperties As NozzleProperties Implements _ISPData.NozzleProperties
        Get

        End Get
    End Property

    Private ReadOnly Property ProcessProperties As ProcessProperties Implements _ISPData.ProcessProperties
        Get

        End Get
    End Property

    ''' <summary>
    ''' Lets shared code reach flange data by string key, without the scaling the public properties
    ''' apply. Keys that lack the word "Flange" get the prefix "Flange." added first, so "Density"
    ''' and "Flange.Density" reach the same entry.
    ''' </summary>
    Private Property I_data_Item(PropertyIdentification As String) As Object Implements _ISPData.Item
        Get
            Dim NewPropertyIdentification As String
            ' The test is case-sensitive and looks anywhere in the key. So "flange.Density" gets a
            ' second prefix and matches nothing, while "LapFlange.Thickness" is used as it stands
            ' and matches nothing either.
            If InStr(PropertyIdentification, "Flange", CompareMethod.Binary) = 0 Then
                NewPropertyIdentification = "Flange." & PropertyIdentification
            Else
                NewPropertyIdentification = PropertyIdentification
            End If

            ' Unknown keys, and keys whose Case has no statement, return this 0.
            Dim ReturnVal As Object = 0
            Select Case NewPropertyIdentification
                ' The index is offset by one: a stored FlangeType of 1 is reported as 0, and the
                ' setter adds the one back.
                Case "Flange.ASMEVIIIDiv1FlangeType"
                    ReturnVal = m_FlangeProperties.FlangeType - 1
                Case "Flange.ASMEVIIIDiv1FlangeType - String"
                    ReturnVal = m_FlangeProperties.FlangeTypeString
                Case "Flange.Density"
                    ReturnVal = m_Density
                Case "Flange.OutsideDiameter"
                    ReturnVal = m_FlangeProperties.OutsideDiameter
                Case "Flange.InsideDiameter"
                    ReturnVal = m_FlangeProperties.InsideDiameter
                ' In Visual Basic, a Case with no statement does not fall through. Here
                ' "Flange.OverallThickness" returns 0, not the edge thickness. The same holds for
                ' every empty Case below.
                Case "Flange.OverallThickness"
                Case "Flange.NominalEdgeThickness"
                Case "Flange.EdgeThickness"
                    ReturnVal = m_FlangeProperties.EdgeThickness
                Case "Flange.BoltCircleDiameter"
                    ReturnVal = m_FlangeProperties.BoltCircleDiameter
                Case "Flange.BoltHoleDiameter"
                    ReturnVal = m_FlangeProperties.BoltHoleDiameter
                Case "Flange.Gasket.NonStandardGasketFacingType"
                Case "Flange.Gasket.StandardGasketFacingType"
                    ReturnVal = m_FlangeProperties.GasketFacingType
                Case "Flange.Gasket.FacingDepthThickness"
                    ReturnVal = m_FlangeProperties.GasketFacingDepth
                Case "Flange.Gasket.FacingInsideDiameter"
                    ReturnVal = m_FlangeProperties.GasketInsideDiameter
                Case "Flange.Gasket.FacingOutsideDiameter"
                    ReturnVal = m_FlangeProperties.GasketDiameter
                Case "Flange.Gasket.NubbinWidth"
                Case "Flange.Gasket.NubbinThickness"
                Case "Flange.Gasket.HubThicknessAtSmallEnd"
                    ReturnVal = m_FlangeProperties.SmallEndThickness
                Case "Flange.Gasket.HubThicknessAtLargeEnd"
                    ReturnVal = m_FlangeProperties.LargeEndThickness
                Case "Flange.Gasket.HubLength"
                    ReturnVal = m_FlangeProperties.HubLength
                Case "Flange.Gasket.HubToFlangeRingRadius"
                    ReturnVal = m_FlangeProperties.HubToFlangeRingRadius
                Case "Flange.Gasket.LandLength"
                    ReturnVal = m_FlangeProperties.HubLandLength
                Case "Flange.LapFlange.Density"
                Case "Flange.LapFlange.OutsideDiameter"
                    ReturnVal = m_FlangeProperties.LapFlangeDiameter
                Case "Flange.LapFlange.InsideDiameter"
                    ReturnVal = m_FlangeProperties.LapFlangeInsideDiameter
                Case "Flange.LapFlange.Thickness"
                    ReturnVal = m_FlangeProperties.LapFlangeThickness
                Case "Flange.Bolt.Density"
                Case "Flange.Bolt.TEMANominalDiameter"
                Case "Flange.Bolt.DINNominalDiameter"
                Case "Flange.Bolt.Number"
                    ReturnVal = m_FlangeProperties.NumberOfBolts
                Case "Flange.Bolt.OverallLength"
                Case "Flange.Gasket.OutsideDiameter"
                    ReturnVal = m_FlangeProperties.GasketDiameter
                Case "Flange.Gasket.InsideDiameter"
                    ReturnVal = m_FlangeProperties.GasketInsideDiameter
                Case "Flange.Gasket.Thickness"
                    ReturnVal = m_FlangeProperties.GasketFacingDepth
                Case "Flange.Gasket.PhysicalWidth"
                Case "Flange.Gasket.SpiralWoundInnerRingWidth"
                Case "Flange.Gasket.SpiralWoundOuterRingWidth"
                Case "Flange.Gasket.SpiralWoundInnerRingThickness"
                Case "Flange.Gasket.SpiralWoundOuterRingThickness"
                Case "Flange.Weld.OutsideThroatThickness"
                    ReturnVal = m_FlangeProperties.WeldOutsideLegLength
                Case "Flange.Weld.InsideThroatThickness"
                    ReturnVal = m_FlangeProperties.WeldInsideLegLength
                Case "Flange.Weld.SetInDistance"
                    ReturnVal = m_FlangeProperties.WeldSetInDistance
                Case Else
            End Select
            Return ReturnVal
        End Get

        Set(aValue As Object)
            ' Uses the same key normalisation as the getter, so a key written with Set reads back
            ' with Get under the same key.
            Dim NewPropertyIdentification As String
            If InStr(PropertyIdentification, "Flange", CompareMethod.Binary) = 0 Then
                NewPropertyIdentification = "Flange." & PropertyIdentification
            Else
                NewPropertyIdentification = PropertyIdentification
            End If

            Select Case NewPropertyIdentification
                Case "Flange.ASMEVIIIDiv1FlangeType"
                    ' aValue is converted implicitly to the target type, so a value that cannot
                    ' convert throws here. Writing 0 stores FlangeType 1, which mirrors the
                    ' getter's offset.
                    m_FlangeProperties.FlangeType = aValue + 1
                Case "Flange.ASMEVIIIDiv1FlangeType - String"
                    m_FlangeProperties.FlangeTypeString = aValue
                Case "Flange.Density"
                    m_Density = aValue
                Case "Flange.OutsideDiameter"
                    m_FlangeProperties.OutsideDiameter = aValue
                Case "Flange.InsideDiameter"
                    m_FlangeProperties.InsideDiameter = aValue
                ' Empty cases ignore the value written. Keys not listed are ignored without an
                ' error.
                Case "Flange.OverallThickness"
                Case "Flange.NominalEdgeThickness"
                Case "Flange.EdgeThickness"
                    m_FlangeProperties.EdgeThickness = aValue
                Case "Flange.BoltCircleDiameter"
                    m_FlangeProperties.BoltCircleDiameter = aValue
                Case "Flange.BoltHoleDiameter"
                    m_FlangeProperties.BoltHoleDiameter = aValue
                Case "NonStandardGasketFacingType"
                Case "Flange.Gasket.StandardGasketFacingType"
                    m_FlangeProperties.GasketFacingType = aValue
                Case "Flange.Gasket.FacingDepthThickness"
                    m_FlangeProperties.GasketFacingDepth = aValue
                Case "Flange.Gasket.FacingInsideDiameter"
                    m_FlangeProperties.GasketInsideDiameter = aValue
                Case "Flange.Gasket.FacingOutsideDiameter"
                    m_FlangeProperties.GasketDiameter = aValue
                Case "Flange.Gasket.NubbinWidth"
                Case "Flange.Gasket.NubbinThickness"
                Case "Flange.Gasket.HubThicknessAtSmallEnd"
                    m_FlangeProperties.SmallEndThickness = aValue
                Case "Flange.Gasket.HubThicknessAtLargeEnd"
                    m_FlangeProperties.LargeEndThickness = aValue
                Case "Flange.Gasket.HubLength"
                    m_FlangeProperties.HubLength = aValue
                Case "Flange.Gasket.HubToFlangeRingRadius"
                    m_FlangeProperties.HubToFlangeRingRadius = aValue
                Case "Flange.Gasket.LandLength"
                    m_FlangeProperties.HubLandLength = aValue
                Case "Flange.LapFlange.Density"
                Case "Flange.LapFlange.OutsideDiameter"
                    m_FlangeProperties.LapFlangeDiameter = aValue
                Case "Flange.LapFlange.InsideDiameter"
                    m_FlangeProperties.LapFlangeInsideDiameter = aValue
                Case "Flange.LapFlange.Thickness"
                    m_FlangeProperties.LapFlangeThickness = aValue
                Case "Flange.Bolt.Density"
                Case "Flange.Bolt.TEMANominalDiameter"
                Case "Flange.Bolt.DINNominalDiameter"
                Case "Flange.Bolt.Number"
                    m_FlangeProperties.NumberOfBolts = aValue
                Case "Flange.Bolt.OverallLength"
                Case "Flange.Gasket.OutsideDiameter"
                    m_FlangeProperties.GasketDiameter = aValue
                Case "Flange.Gasket.InsideDiameter"
                    m_FlangeProperties.GasketInsideDiameter = aValue
                Case "Flange.Gasket.Thickness"
                    m_FlangeProperties.GasketFacingDepth = aValue
                Case "Flange.Gasket.PhysicalWidth"
                Case "Flange.Gasket.SpiralWoundInnerRingWidth"
                Case "Flange.Gasket.SpiralWoundOuterRingWidth"
                Case "Flange.Gasket.SpiralWoundInnerRingThickness"
                Case "Flange.Gasket.SpiralWoundOuterRingThickness"
                Case "Flange.Weld.OutsideThroatThickness"
                    m_FlangeProperties.WeldOutsideLegLength = aValue
                Case "Flange.Weld.InsideThroatThickness"
                    m_FlangeProperties.WeldInsideLegLength = aValue
                Case "Flange.Weld.SetInDistance"
                    m_FlangeProperties.WeldSetInDistance = aValue
                Case Else
            End Select
        End Set
    End Property

    Private Property ReinforcingPad As Boolean Implements _ISPData.ReinforcingPad
        Get

        End Get
        Set(value As Boolean)

        End Set
    End Property

    Private ReadOnly Property SaddleSupportProperties As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
        Get

        End Get
    End Property

    Private Property ShellsideHubLength As Single Implements _ISPData.ShellsideHubLength
        Get

        End Get
        Set(value As Single)

        End Set
    End Property

    Private Property ShellsideJointType As Short Implements _ISPData.ShellsideJointType
        Get

        End Get
        Set(value As Short)

        End Set
    End Property

    Private Property ShellsideSpigotDepth As Single Implements _ISPData.ShellsideSpigotDepth
        Get

        End Get
        Set(value As Single)

        End Set
    End Property

    Private Property ShellsideWeldedJointType As String Implements _ISPData.ShellsideWeldedJointType
        Get

        End Get
        Set(value As String)

        End Set
    End Property

    Private Property Standout As Single Implements _ISPData.Standout
        Get

        End Get
        Set(value As Single)

        End Set
    End Property

    Private ReadOnly Property ThermosyphonProperties As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
        Get

        End Get
    End Property

    Private Property Thickness As Single Implements _ISPData.Thickness
        Get

        End Get
        Set(value As Single)

        End Set
    End Property

    Private ReadOnly Property TubeProperties As TubeProperties Implements _ISPData.TubeProperties
        Get

        End Get
    End Property

    Private Property UnsupportedLength As Single Implements _ISPData.UnsupportedLength
        Get

        End Get
        Set(value As Single)

        End Set
    End Property

    Private Property VisibleLength As Single Implements _ISPData.VisibleLength
        Get

        End Get
        Set(value As Single)

        End Set
    End Property

    ''' <summary>
    ''' Returns the cached weight. The next side-elevation Draw or ComponentWeight call overwrites a
    ''' value set here.
    ''' </summary>
    Private Property Weight1 As Single Implements _ISPData.Weight
        Get
            Return m_Weight
        End Get
        Set(value As Single)
            m_Weight = value
        End Set
    End Property

    Private Property WeldedTo As Short Implements _ISPData.WeldedTo
        Get

        End Get
        Set(value As Short)

        End Set
    End Property

    Private Property Width1 As Single Implements _ISPData.Width
        Get

        End Get
        Set(value As Single)

        End Set
    End Property

#End Region

#Region " Interface _ISFlanged Properties "

    ''' <summary>
    ''' The drawing code searches this string for "(1)", "(1a)", "(4)" and "(4a)". Those substrings,
    ''' not FlangeType, decide whether a facing depth is drawn and whether the cylinder thickness is
    ''' added.
    ''' </summary>
    Public Property FlangeTypeString As String
        Get
            Return m_FlangeProperties.FlangeTypeString
        End Get
        Set(value As String)
            m_FlangeProperties.FlangeTypeString = value
        End Set
    End Property

    Public Property DrawDetailed As Boolean
        Get
            Return m_DrawDetailed
        End Get
        Set(value As Boolean)
            m_DrawDetailed = value
        End Set
    End Property

#End Region

#Region " Implemented Interface _ISProperties "

    ''' <summary>
    ''' Must be set before Draw, XSize or YSize are used, because all three branch on it.
    ''' </summary>
    Private Property DrawingView As STDrawings.eComponentDrawingView Implements _ISPDraw.DrawingView
        Get
            Return m_DrawingView
        End Get
        Set(value As STDrawings.eComponentDrawingView)
            m_DrawingView = value
        End Set
    End Property

    Private Property FillColour As Integer Implements _ISPDrawSpecial.FillColour
        Get
            Return m_FillColour
        End Get
        Set(value As Integer)
            m_FillColour = value
        End Set
    End Property

    Private Property Filled As Boolean Implements _ISPDrawSpecial.Filled
        Get
            Return m_Filled
        End Get
        Set(value As Boolean)
            m_Filled = value
        End Set
    End Property

    Private Property Highlight As Boolean Implements _ISPDrawSpecial.Highlight
        Get
        End Get
        Set(value As Boolean)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Set by the code that assembles the exchanger. It is read only for the "(4)" and "(4a)"
    ''' flange types.
    ''' </summary>
    Friend Property Cylinder As SPCylinder
        Get
            Return m_Cylinder
        End Get
        Set(value As SPCylinder)
            m_Cylinder = value
        End Set
    End Property
#Region " Class Methods "

#Region " Interface _SPComponent Methods "

    ''' <summary>
    ''' Asks WeightsAndVolumes for this flange's weight, passing the whole object, and caches the
    ''' result for the _ISPData Weight member.
    ''' </summary>
    Private Function ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
        m_Weight = WeightsAndVolumes.GirthFlangeWeight(Me)
        Return m_Weight
    End Function

    ''' <summary>
    ''' X arrives as the left edge of the flange and, except in the end view, leaves as the position
    ''' after it, ready for the next component. The chosen routine does the drawing; the rest of the
    ''' method is bookkeeping for side elevation.
    ''' </summary>
    Private Function Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw
        Dim XW As Single
        ' The routines below move X by reference, so the starting edge is kept here for the
        ' envelope.
        XW = X
        If (m_DrawingView = STDrawings.eComponentDrawingView.cdDetailed) Then
            DrawDetailedView(X, Y)
        ElseIf (m_DrawingView = STDrawings.eComponentDrawingView.cdEndViewFromFrontHead) Or
                (m_DrawingView = STDrawings.eComponentDrawingView.cdEndViewFromRearHead) Then
            DrawEndView(X, Y)
        Else
            If m_HubAtStationaryHead Then
                DrawFlangeHubAtStationaryHead(X, Y)
            Else
                DrawFlangeHubAtRearHead(X, Y)
            End If
        End If

        ' Weight, volume and the envelope entry are handled only in side elevation. The other
        ' views only draw.
        If (m_DrawingView = STDrawings.eComponentDrawingView.cdSideElevation) Then
            Dim UseFlangeStr As String
            Dim FlangeHubWidth As Single
            Dim FlangeDiameter As Single
            Dim FlangeWidth As Single

            UseFlangeStr = FlangeTypeString
            FlangeHubWidth = HubWidth
            FlangeDiameter = Diameter
            FlangeWidth = Width
            ' Matches the width that the side routines drew when the facing is folded into the
            ' ring.
            If Not m_DrawDetailed And m_DrawFacing Then
                FlangeWidth = FlangeWidth + GasketFacingDepth
            End If
            m_Weight = ComponentWeight()
            m_Volume = InternalVolume()
            ' Each side-elevation Draw adds this flange's weight, and its volume below, to the
            ' running totals. The totals therefore assume one such Draw per flange per drawing
            ' pass.
            Details.Exchanger.Weights.DryWeight = Details.Exchanger.Weights.DryWeight + m_Weight
            ' A density this close to zero gives a meaningless weight, so the component's
            ' identification is recorded in the exchanger's weight message.
            If m_Density < 0.0001 Then
                Utils.AddToWeightMessage(Details.Exchanger, m_Identification)
            End If
            If m_Side = STDrawings.eSPProcessSide.pTubeSide Then
                Details.Exchanger.Weights.TubesideVolume = Details.Exchanger.Weights.TubesideVolume + m_Volume
            ElseIf m_Side = STDrawings.eSPProcessSide.pShellside Then
                Details.Exchanger.Weights.ShellsideVolume = Details.Exchanger.Weights.ShellsideVolume + m_Volume
            End If

            Dim FName As String
            FName = UseFlangeStr
            ' The envelope spans the hub and ring width from the starting edge. It covers the full
            ' outside diameter about Y, offset by the drawing's xAdd/yAdd.
            If Details.DrawingFlags.Mechanical Then
                Dim X1 As Single
                Dim X2 As Single
                Dim Y1 As Single
                Dim Y2 As Single
                X1 = XW + Details.xAdd
                X2 = XW + Details.xAdd + FlangeHubWidth + FlangeWidth
                Y2 = Y + 0.5 * FlangeDiameter + Details.yAdd
                Y1 = Y - 0.5 * FlangeDiameter + Details.yAdd
                Utils.AddDetailsToEnvelope(Details.colEnv, X1, X2, Y2, Y1,
                    m_Identification,
                    FlangeDiameter, FlangeWidth, m_Volume, m_Weight, FName, m_ComponentName)
            End If
        End If

    End Function

    ''' <summary>
    ''' Asks WeightsAndVolumes for this flange's internal volume and caches it. Draw adds the cached
    ''' value to the tube-side or shellside total.
    ''' </summary>
    Private Function InternalVolume() As Single Implements _ISPComponent.InternalVolume
        m_Volume = WeightsAndVolumes.GirthFlangeVolume(Me)
        Return m_Volume
    End Function

    ''' <summary>
    ''' Maps FlangeTypeIdentifier to a display name. ShortString is cleared first and is set only
    ''' for the ASME B16.5 and B16.47 types, to "B16.5" or "B16.47". An unlisted type leaves the
    ''' return value Nothing.
    ''' </summary>
    Private Function GetFlangeTypeFromEnumeration(ByRef ShortString As String) As String
        ShortString = ""
        Select Case FlangeTypeIdentifier

            Case mEnums.eFlangeType.f1Loose
                GetFlangeTypeFromEnumeration = "1 Loose"
            Case mEnums.eFlangeType.f1aLoose
                GetFlangeTypeFromEnumeration = "1a Loose"
            Case mEnums.eFlangeType.f2Loose
                GetFlangeTypeFromEnumeration = "2 Loose"
            Case mEnums.eFlangeType.f2aLoose
                GetFlangeTypeFromEnumeration = "2a Loose"
            Case mEnums.eFlangeType.f3Loose
                GetFlangeTypeFromEnumeration = "3 Loose"
            Case mEnums.eFlangeType.f3aLoose
                GetFlangeTypeFromEnumeration = "3a Loose"
            Case mEnums.eFlangeType.f4Loose
                GetFlangeTypeFromEnumeration = "4 Loose"
            Case mEnums.eFlangeType.f4aLoose
                GetFlangeTypeFromEnumeration = "4a Loose"
            Case mEnums.eFlangeType.f5Integral
                GetFlangeTypeFromEnumeration = "5 Integral"
            Case mEnums.eFlangeType.f6Integral
                GetFlangeTypeFromEnumeration = "6 Integral"
            Case mEnums.eFlangeType.f6aIntegral
                GetFlangeTypeFromEnumeration = "6a Integral"
            Case mEnums.eFlangeType.f7Integral
                GetFlangeTypeFromEnumeration = "7 Integral"
            Case mEnums.eFlangeType.f8loose
                GetFlangeTypeFromEnumeration = "8 Optional"
            Case mEnums.eFlangeType.f8aLoose
                GetFlangeTypeFromEnumeration = "8a Optional"
            Case mEnums.eFlangeType.f9Loose
                GetFlangeTypeFromEnumeration = "9 Optional"
            Case mEnums.eFlangeType.f9aLoose
                GetFlangeTypeFromEnumeration = "9a Optional"
            Case mEnums.eFlangeType.f10Optional
                GetFlangeTypeFromEnumeration = "10 Optional"
            Case mEnums.eFlangeType.f10aOptional
                GetFlangeTypeFromEnumeration = "10a Optional"
            Case mEnums.eFlangeType.f11Optional
                GetFlangeTypeFromEnumeration = "11 Optional"
            Case mEnums.eFlangeType.fB165WeldingNeck
                GetFlangeTypeFromEnumeration = "ASME B16.5 Welding Neck" : ShortString = "B16.5"
            Case mEnums.eFlangeType.fB165SlipOn
                GetFlangeTypeFromEnumeration = "ASME B16.5 Slip on Welding" : ShortString = "B16.5"
            Case mEnums.eFlangeType.fB165Lapped
                GetFlangeTypeFromEnumeration = "ASME B16.5 Lapped" : ShortString = "B16.5"
            Case mEnums.eFlangeType.fB165Threaded
                GetFlangeTypeFromEnumeration = "ASME B16.5 Threaded" : ShortString = "B16.5"
            Case mEnums.eFlangeType.fB165Socket
                GetFlangeTypeFromEnumeration = "ASME B16.5 Socket Welded" : ShortString = "B16.5"
            Case mEnums.eFlangeType.fB1647SeriesA
                GetFlangeTypeFromEnumeration = "ASME B16.47 Series A" : ShortString = "B16.47"
            Case mEnums.eFlangeType.fB1647SeriesB
                GetFlangeTypeFromEnumeration = "ASME B16.47 Series B" : ShortString = "B16.47"
        End Select

    End Function

    ''' <summary>
    ''' Changes nothing and returns 0, as UseDefaultDimensions does.
    ''' </summary>
    Private Function RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

    End Function

    Private Function UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

    End Function

    ''' <summary>
    ''' Draws through the shared ComponentDrawingRoutines with the detailed and solid settings
    ''' forced on. It then puts the caller's settings back, so they are unchanged once the call
    ''' returns.
    ''' </summary>
    Private Function Draw3() As Integer Implements _ISPDraw.Draw
        Dim SavedDrawFlag As Boolean
        Dim SavedSolidFlag As Boolean
        SavedDrawFlag = DrawDetailed
        SavedSolidFlag = Solid
        DrawDetailed = True
        Solid = True
        ComponentDrawingRoutines.DrawComponent(Me)
        DrawDetailed = SavedDrawFlag
        Solid = SavedSolidFlag
    End Function

#End Region 'Interface _ISPComponent Methods

    ''' <summary>
    ''' Draws the side view with the hub at X on the left and the ring to its right, centred on Y.
    ''' The solid mechanical form adds the land to the left of X and the lap and facing depth to the
    ''' right. X leaves at the right-hand edge of what was drawn.
    ''' </summary>
    Private Function DrawFlangeHubAtStationaryHead(ByRef X As Single, ByRef Y As Single) As Integer
        Dim UseFlangeStr As String
        UseFlangeStr = FlangeTypeString
        Dim GasketDepth As Single
        Dim CylThickness As Single
        Dim OffCrosshatch As Single
        Dim GasketFType As Short
        GasketFType = GasketFacingType
        Dim i As Short
        Dim DXFNo As Short
        Dim OffDraw As Single
        Dim GasketID As Single
        Dim FlangeID As Single
        Dim FlangeHT1 As Single
        Dim FlangeHT2 As Single
        Dim FlangeHubWidth As Single
        Dim FlangeDiameter As Single
        Dim FlangeWidth As Single
        Dim LapDiameter As Single
        Dim LapThickness As Single
        Dim LandLength As Single

        ' Here the bore diameter is used as the inner radius of the hub, not the gasket's inside
        ' diameter.
        GasketID = InsideDiameter
        FlangeHT1 = Thickness1
        FlangeHT2 = Thickness2
        FlangeHubWidth = HubWidth
        FlangeDiameter = Diameter
        FlangeWidth = Width
        LapDiameter = LapFlangeDiameter
        LapThickness = LapFlangeThickness
        ' Without the detailed setting, the land and facing depth are left out of the geometry.
        ' With m_DrawFacing, the facing depth widens the ring instead, so the overall width is
        ' kept.
        If (m_DrawDetailed) Then
            GasketDepth = GasketFacingDepth
            LandLength = HubLandLength
        Else
            GasketDepth = 0
            LandLength = 0
            If m_DrawFacing Then
                FlangeWidth = FlangeWidth + GasketFacingDepth
            End If
        End If

        OffCrosshatch = 0
        ' Only the solid mechanical form uses CylThickness and the land. The solid non-mechanical
        ' form is a simpler 9-point outline.
        If m_Solid Then
            If Details.DrawingFlags.Mechanical Then
                ' For "(4)" and "(4a)" types the hub is drawn outside the cylinder wall, so its
                ' radii grow by the cylinder thickness. For example, bore 400, Thickness1 12 and a
                ' 10 mm wall put the small-end edge at 200 + 12 + 10 = 222 from Y.
                If InStr(UseFlangeStr, "(4)") <> 0 Or InStr(UseFlangeStr, "(4a)") <> 0 Then
                    If Not m_Cylinder Is Nothing Then
                        CylThickness = m_Cylinder.Thickness
                    Else
                        CylThickness = 0
                    End If
                Else
                    CylThickness = 0
                End If
                ' The facing depth pushes the right face out by OffCrosshatch, except for
                ' "(1)"/"(1a)" types and facing code 2. It is 0 whenever the view is not detailed,
                ' because GasketDepth was zeroed above.
                If (InStr(UseFlangeStr, "(1)") = 0) And (InStr(UseFlangeStr, "(1a)") = 0) Then
                    If Not GasketFType = 2 Then
                        OffCrosshatch = GasketDepth
                    End If
                End If

                ' The 20 points trace the upper land and hub, then the top of the ring, down its
                ' right face, the lap, back up the ring's left face, then the lower hub and land.
                ' The repeated points retrace edges so that one polyline draws every edge.
                XPT(0) = X
                YPT(0) = Y + (0.5 * GasketID + FlangeHT1 + CylThickness)
                XPT(1) = X - LandLength
                YPT(1) = Y + (0.5 * GasketID + FlangeHT1 + CylThickness)
                XPT(2) = X
                YPT(2) = Y + (0.5 * GasketID + FlangeHT1 + CylThickness)
                XPT(3) = X + FlangeHubWidth
                YPT(3) = Y + (0.5 * GasketID + FlangeHT2 + CylThickness)
                XPT(4) = X + FlangeHubWidth
                YPT(4) = Y + FlangeDiameter * 0.5
                XPT(5) = X + FlangeHubWidth + FlangeWidth + OffCrosshatch
                YPT(5) = Y + FlangeDiameter * 0.5
                XPT(6) = X + FlangeHubWidth + FlangeWidth + OffCrosshatch
                YPT(6) = Y - FlangeDiameter * 0.5
                XPT(7) = X + FlangeHubWidth + FlangeWidth + OffCrosshatch
                YPT(7) = Y + LapDiameter * 0.5
                XPT(8) = X + FlangeHubWidth + FlangeWidth + LapThickness + OffCrosshatch
                YPT(8) = Y + LapDiameter * 0.5
                XPT(9) = X + FlangeHubWidth + FlangeWidth + LapThickness + OffCrosshatch
                YPT(9) = Y - LapDiameter * 0.5
                XPT(10) = X + FlangeHubWidth + FlangeWidth + OffCrosshatch
                YPT(10) = Y - LapDiameter * 0.5
                XPT(11) = X + FlangeHubWidth + FlangeWidth + OffCrosshatch
                YPT(11) = Y - FlangeDiameter * 0.5
                XPT(12) = X + FlangeHubWidth
                YPT(12) = Y - FlangeDiameter * 0.5
                XPT(13) = X + FlangeHubWidth
                YPT(13) = Y + FlangeDiameter * 0.5
                XPT(14) = X + FlangeHubWidth
                YPT(14) = Y - (0.5 * GasketID + FlangeHT2 + CylThickness)
                XPT(15) = X
                YPT(15) = Y - (0.5 * GasketID + FlangeHT1 + CylThickness)
                XPT(16) = X
                YPT(16) = Y + (0.5 * GasketID + FlangeHT1 + CylThickness)
                XPT(17) = X
                YPT(17) = Y - (0.5 * GasketID + FlangeHT1 + CylThickness)
                XPT(18) = X - LandLength
                YPT(18) = Y - (0.5 * GasketID + FlangeHT1 + CylThickness)
                XPT(19) = X
                YPT(19) = Y - (0.5 * GasketID + FlangeHT1 + CylThickness)
                ' The outline goes on the physical-unit DXF layer so that it exports with the
                ' unit's geometry.
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                ' The point count matches the indices 0 to 19 filled above.
                DXFNo = 20
                Utils.DrawPolyLine(DXFNo, XPT, YPT)
                ' One fill seed is placed in the middle of the hub and one in the middle of the
                ' ring, both on the centre line Y.
                If m_Filled Then
                    OffDraw = X + 0.5 * FlangeHubWidth
                    Utils.AddFillDetails(OffDraw, Y, m_FillColour)
                    OffDraw = X + FlangeHubWidth + 0.5 * FlangeWidth
                    Utils.AddFillDetails(OffDraw, Y, m_FillColour)
                End If
                ' X moves past the ring, hub, lap and facing depth. The land lies to the left of
                ' the starting X and is not counted.
                X = X + FlangeWidth + FlangeHubWidth + LapThickness + OffCrosshatch
            Else
                ' The 9 points trace the upper hub, the top and right face of the ring, back up
                ' its left face, then the lower hub. There is no land, lap or cylinder thickness
                ' in this form.
                XPT(0) = X
                YPT(0) = Y + (0.5 * GasketID + FlangeHT1)
                XPT(1) = X + FlangeHubWidth
                YPT(1) = Y + (0.5 * GasketID + FlangeHT2)
                XPT(2) = X + FlangeHubWidth
                YPT(2) = Y + FlangeDiameter * 0.5
                XPT(3) = X + FlangeHubWidth + FlangeWidth
                YPT(3) = Y + FlangeDiameter * 0.5
                XPT(4) = X + FlangeHubWidth + FlangeWidth
                YPT(4) = Y - FlangeDiameter * 0.5
                XPT(5) = X + FlangeHubWidth
                YPT(5) = Y - FlangeDiameter * 0.5
                XPT(6) = X + FlangeHubWidth
                YPT(6) = Y + FlangeDiameter * 0.5
                XPT(7) = X + FlangeHubWidth
                YPT(7) = Y - (0.5 * GasketID + FlangeHT2)
                XPT(8) = X
                YPT(8) = Y - (0.5 * GasketID + FlangeHT1)
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                DXFNo = 9
                Utils.DrawPolyLine(DXFNo, XPT, YPT)
                If m_Filled Then
                    OffDraw = X + 0.5 * FlangeHubWidth
                    Utils.AddFillDetails(OffDraw, Y, m_FillColour)
                    OffDraw = X + FlangeHubWidth + 0.5 * FlangeWidth
                    Utils.AddFillDetails(OffDraw, Y, m_FillColour)
                End If
                ' In this form X moves past the hub and ring only. The lap is not drawn, so it is
                ' not counted.
                X = X + FlangeHubWidth + FlangeWidth
            End If
        Else
            ' The sketch form still widens the ring by the facing depth in mechanical drawings,
            ' under the same "(1)"/"(1a)" and code 2 rule.
            If Details.DrawingFlags.Mechanical Then
                If (InStr(UseFlangeStr, "(1)") = 0) And (InStr(UseFlangeStr, "(1a)") = 0) Then
                    If Not GasketFType = 2 Then
                        OffCrosshatch = GasketDepth
                    End If
                End If
            End If
            Utils.DrawLine(X, Y - (0.5 * GasketID + FlangeHT1),
                X + FlangeHubWidth, Y - (0.5 * GasketID + FlangeHT2))
            Utils.DrawLine(X, Y + (0.5 * GasketID + FlangeHT1),
                X + FlangeHubWidth, Y + (0.5 * GasketID + FlangeHT2))
            X = X + FlangeHubWidth
            ' The three origin moves must stay together. Down by (D + bore) / 4 to the lower band,
            ' up by (D + bore) / 2 to the upper band, then back by -X and -Y - (D + bore) / 4,
            ' which brings the net shift to zero. X must not change between the first and last
            ' move, or the origin would not return.
            Utils.ChangeOrigin(X, Y - (FlangeDiameter + GasketID) * 0.25)
            Utils.DrawBox(0,
                FlangeWidth + OffCrosshatch,
                (FlangeDiameter - GasketID) * 0.5)
            Utils.ChangeOrigin(0, (FlangeDiameter + GasketID) * 0.5)
            Utils.DrawBox(0,
                FlangeWidth + OffCrosshatch,
                (FlangeDiameter - GasketID) * 0.5)
            Utils.ChangeOrigin(-X, -Y - (FlangeDiameter + GasketID) * 0.25)
            ' X moves on by the ring, lap and facing depth; the hub was already added above.
            X = X + FlangeWidth + LapThickness + OffCrosshatch
        End If

    End Function

    ''' <summary>
    ''' Mirror of the stationary-head routine: the ring sits at X on the left and the hub runs to
    ''' its right, with the land beyond it. The gasket facing is on the left face, at X. X leaves
    ''' past the ring, hub, lap and facing depth.
    ''' </summary>
    Private Function DrawFlangeHubAtRearHead(ByRef X As Single, ByRef Y As Single) As Integer
        Dim UseFlangeStr As String
        UseFlangeStr = FlangeTypeString
        Dim GasketDepth As Single
        Dim OffCrosshatch As Single
        Dim GasketF As Short
        GasketF = GasketFacingType

        Dim i As Short

        Dim DXFNo As Short
        Dim OffDraw As Single
        Dim GasketD As Single
        Dim GasketID As Single

        Dim FlangeID As Single
        Dim FlangeHT1 As Single
        Dim FlangeHT2 As Single
        Dim FlangeHubWidth As Single
        Dim FlangeDiameter As Single
        Dim FlangeWidth As Single
        Dim LapDiameter As Single
        Dim LapThickness As Single
        Dim LandLength As Single
        Dim SmallRingWidth As Single
        Dim RingHeight As Single

        ' In this routine the bore and the gasket diameters are kept apart: the hub uses the bore,
        ' and the facing profile uses the gasket diameters.
        GasketD = GasketDiameter
        GasketID = GasketInsideDiameter
        FlangeID = InsideDiameter
        FlangeHT1 = Thickness1
        FlangeHT2 = Thickness2
        FlangeHubWidth = HubWidth
        FlangeDiameter = Diameter
        FlangeWidth = Width
        LapDiameter = LapFlangeDiameter
        LapThickness = LapFlangeThickness
        If (m_DrawDetailed) Then
            GasketDepth = GasketFacingDepth
            LandLength = HubLandLength
        Else
            GasketDepth = 0
            LandLength = 0
            If m_DrawFacing Then
                FlangeWidth = FlangeWidth + GasketFacingDepth
            End If
        End If

        OffCrosshatch = 0
        Dim CylThickness As Single
        If m_Solid Then
            If Details.DrawingFlags.Mechanical Then
                If InStr(UseFlangeStr, "(4)") <> 0 Or InStr(UseFlangeStr, "(4a)") <> 0 Then
                    If Not m_Cylinder Is Nothing Then
                        CylThickness = m_Cylinder.Thickness
                    Else
                        CylThickness = 0
                    End If
                Else
                    CylThickness = 0
                End If

                If (InStr(UseFlangeStr, "(1)") = 0) And (InStr(UseFlangeStr, "(1a)") = 0) Then
                    If Not GasketF = 2 Then
                        OffCrosshatch = GasketDepth
                    End If
                End If

                ' The outline starts at the lower land end on the right and runs left along the
                ' hub and the bottom of the ring to the left face. It then follows the facing from
                ' bottom to top, and returns along the top and back down the ring's hub side. The
                ' land end is drawn twice so that one polyline covers both hub edges.
                XPT(0) = X + OffCrosshatch + FlangeWidth + FlangeHubWidth + LapThickness + LandLength
                YPT(0) = Y - (FlangeID * 0.5 + FlangeHT1 + CylThickness)
                XPT(1) = X + OffCrosshatch + FlangeWidth + FlangeHubWidth + LapThickness
                YPT(1) = Y - (FlangeID * 0.5 + FlangeHT1 + CylThickness)
                XPT(2) = X + OffCrosshatch + FlangeWidth + LapThickness
                YPT(2) = Y - (FlangeID * 0.5 + FlangeHT2 + CylThickness)
                XPT(3) = X + OffCrosshatch + FlangeWidth + LapThickness
                YPT(3) = Y - FlangeDiameter * 0.5
                ' With a facing, the ring's left face sits OffCrosshatch further right, so the
                ' facing profile can stand out to X.
                If m_DrawFacing Then
                    XPT(4) = X + OffCrosshatch + LapThickness
                    YPT(4) = Y - FlangeDiameter * 0.5
                Else
                    XPT(4) = X + LapThickness
                    YPT(4) = Y - FlangeDiameter * 0.5
                End If
                ' The facing profile is drawn only when facing is on and the type is not
                ' "(1)"/"(1a)". Each case fills from index 5 and sets i to the next free index, so
                ' the closing points continue right after it.
                If m_DrawFacing And (InStr(UseFlangeStr, "(1)") = 0) And (InStr(UseFlangeStr, "(1a)") = 0) Then

                    Select Case GasketF

                        ' Code 0: the outer band stands out to X, the part inside the gasket
                        ' diameter is set back to X + OffCrosshatch, and the face is then closed
                        ' at the top.
                        Case 0
                            XPT(5) = X
                            YPT(5) = Y - FlangeDiameter * 0.5
                            XPT(6) = X
                            YPT(6) = Y - GasketD * 0.5
                            XPT(7) = X + OffCrosshatch
                            YPT(7) = Y - GasketD * 0.5
                            XPT(8) = X + OffCrosshatch
                            YPT(8) = Y + GasketD * 0.5
                            XPT(9) = X
                            YPT(9) = Y + GasketD * 0.5
                            XPT(10) = X
                            YPT(10) = Y + FlangeDiameter * 0.5
                            XPT(11) = X + OffCrosshatch
                            YPT(11) = Y + FlangeDiameter * 0.5
                            i = 12
                        ' Code 1: the part inside the gasket diameter stands out to X, and the
                        ' band outside it stays at X + OffCrosshatch.
                        Case 1
                            XPT(5) = X + OffCrosshatch
                            YPT(5) = Y - GasketD * 0.5
                            XPT(6) = X
                            YPT(6) = Y - GasketD * 0.5
                            XPT(7) = X
                            YPT(7) = Y + GasketD * 0.5
                            XPT(8) = X + OffCrosshatch
                            YPT(8) = Y + GasketD * 0.5
                            XPT(9) = X + OffCrosshatch
                            YPT(9) = Y + FlangeDiameter * 0.5
                            i = 10
                        ' Code 3: only the annulus between the gasket inside and outside diameters
                        ' stands out to X. Both the band outside it and the centre inside it stay
                        ' set back.
                        Case 3
                            XPT(5) = X + OffCrosshatch
                            YPT(5) = Y - GasketD * 0.5
                            XPT(6) = X
                            YPT(6) = Y - GasketD * 0.5
                            XPT(7) = X
                            YPT(7) = Y - GasketID * 0.5
                            XPT(8) = X + OffCrosshatch
                            YPT(8) = Y - GasketID * 0.5
                            XPT(9) = X + OffCrosshatch
                            YPT(9) = Y + GasketID * 0.5
                            XPT(10) = X
                            YPT(10) = Y + GasketID * 0.5
                            XPT(11) = X
                            YPT(11) = Y + GasketD * 0.5
                            XPT(12) = X + OffCrosshatch
                            YPT(12) = Y + GasketD * 0.5
                            XPT(13) = X + OffCrosshatch
                            YPT(13) = Y + FlangeDiameter * 0.5
                            i = 14
                        ' Code 4: the annulus between the gasket diameters is set back to X +
                        ' OffCrosshatch, and both the outer band and the centre stand out to X.
                        Case 4
                            XPT(5) = X
                            YPT(5) = Y - FlangeDiameter * 0.5
                            XPT(6) = X
                            YPT(6) = Y - GasketD * 0.5
                            XPT(7) = X + OffCrosshatch
                            YPT(7) = Y - GasketD * 0.5
                            XPT(8) = X + OffCrosshatch
                            YPT(8) = Y - GasketID * 0.5
                            XPT(9) = X
                            YPT(9) = Y - GasketID * 0.5
                            XPT(10) = X
                            YPT(10) = Y + GasketID * 0.5
                            XPT(11) = X + OffCrosshatch
                            YPT(11) = Y + GasketID * 0.5
                            XPT(12) = X + OffCrosshatch
                            YPT(12) = Y + GasketD * 0.5
                            XPT(13) = X
                            YPT(13) = Y + GasketD * 0.5
                            XPT(14) = X
                            YPT(14) = Y + FlangeDiameter * 0.5
                            i = 15
                        ' Code 5 draws a sloped profile on each gasket annulus. For example,
                        ' gasket diameters 200 and 160 give SmallRingWidth 10 and RingHeight 2 *
                        ' 10 * tan 22.5 degrees, about 8.28. The outer point then sits 10 + 4.14
                        ' in from X and 8.28 * sin 45 degrees, about 5.86, along from the gasket
                        ' edge.
                        Case 5
                            SmallRingWidth = Abs(GasketD - GasketID) / 4
                            RingHeight = 2 * SmallRingWidth * Tan(Pi * 22.5 / 180.0#)
                            XPT(5) = X
                            YPT(5) = Y - FlangeDiameter * 0.5
                            XPT(6) = X
                            YPT(6) = Y - GasketD * 0.5
                            XPT(7) = XPT(6) + RingHeight
                            YPT(7) = YPT(6)
                            XPT(8) = XPT(6) + SmallRingWidth + 0.5 * RingHeight
                            YPT(8) = YPT(7) + RingHeight * Sin(Pi / 4.0#)
                            XPT(9) = XPT(8)
                            YPT(9) = YPT(8) + RingHeight
                            XPT(10) = XPT(7)
                            YPT(10) = Y - GasketID * 0.5
                            XPT(11) = X
                            YPT(11) = Y - GasketID * 0.5
                            XPT(12) = X
                            YPT(12) = Y + GasketID * 0.5
                            XPT(13) = XPT(12) + RingHeight
                            YPT(13) = YPT(12)
                            XPT(14) = XPT(12) + SmallRingWidth + 0.5 * RingHeight
                            YPT(14) = YPT(13) + RingHeight * Sin(Pi / 4)
                            XPT(15) = XPT(14)
                            YPT(15) = YPT(14) + RingHeight
                            XPT(16) = XPT(13)
                            YPT(16) = Y + GasketD * 0.5
                            XPT(17) = X
                            YPT(17) = Y + GasketD * 0.5
                            XPT(18) = X
                            YPT(18) = Y + FlangeDiameter * 0.5
                            i = 19
                        ' Any other code draws no profile. The face runs straight up from the
                        ' lower corner at XPT(4).
                        Case Else
                            XPT(5) = XPT(4)
                            YPT(5) = Y + FlangeDiameter * 0.5
                            i = 6
                    End Select
                Else
                    ' Without a facing profile, the lap ring is traced instead: down the left side
                    ' of the lap between the lap diameters, then back up to the top of the ring.
                    ' With facing on, it sits OffCrosshatch further right.
                    If m_DrawFacing Then
                        XPT(5) = X + OffCrosshatch + LapThickness
                        YPT(5) = Y - LapDiameter * 0.5
                        XPT(6) = X + OffCrosshatch
                        YPT(6) = Y - LapDiameter * 0.5
                        XPT(7) = X + OffCrosshatch
                        YPT(7) = Y + LapDiameter * 0.5
                        XPT(8) = X + OffCrosshatch + LapThickness
                        YPT(8) = Y + LapDiameter * 0.5
                        XPT(9) = X + OffCrosshatch + LapThickness
                        YPT(9) = Y - LapDiameter * 0.5
                        XPT(10) = X + OffCrosshatch + LapThickness
                        YPT(10) = Y + FlangeDiameter * 0.5
                    Else
                        XPT(5) = X + LapThickness
                        YPT(5) = Y - LapDiameter * 0.5
                        XPT(6) = X
                        YPT(6) = Y - LapDiameter * 0.5
                        XPT(7) = X
                        YPT(7) = Y + LapDiameter * 0.5
                        XPT(8) = X + LapThickness
                        YPT(8) = Y + LapDiameter * 0.5
                        XPT(9) = X + LapThickness
                        YPT(9) = Y - LapDiameter * 0.5
                        XPT(10) = X + LapThickness
                        YPT(10) = Y + FlangeDiameter * 0.5
                    End If
                    i = 11
                End If

                ' These seven points close the outline: along the top of the ring to its hub side,
                ' down that side, and up the upper hub to the land and back. They finish at the
                ' lower hub corner, next to the starting point.
                XPT(i) = X + OffCrosshatch + FlangeWidth + LapThickness
                YPT(i) = Y + FlangeDiameter * 0.5
                XPT(i + 1) = X + OffCrosshatch + FlangeWidth + LapThickness
                YPT(i + 1) = Y - FlangeDiameter * 0.5
                XPT(i + 2) = X + OffCrosshatch + FlangeWidth + LapThickness
                YPT(i + 2) = Y + (FlangeID * 0.5 + FlangeHT2 + CylThickness)
                XPT(i + 3) = X + OffCrosshatch + FlangeWidth + FlangeHubWidth + LapThickness
                YPT(i + 3) = Y + (FlangeID * 0.5 + FlangeHT1 + CylThickness)
                XPT(i + 4) = X + OffCrosshatch + FlangeWidth + FlangeHubWidth + LapThickness + LandLength
                YPT(i + 4) = Y + (FlangeID * 0.5 + FlangeHT1 + CylThickness)
                XPT(i + 5) = X + OffCrosshatch + FlangeWidth + FlangeHubWidth + LapThickness
                YPT(i + 5) = Y + (FlangeID * 0.5 + FlangeHT1 + CylThickness)
                XPT(i + 6) = X + OffCrosshatch + FlangeWidth + FlangeHubWidth + LapThickness
                YPT(i + 6) = Y - (FlangeID * 0.5 + FlangeHT1 + CylThickness)
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                ' i counts the points used before the closing seven. For example, code 0 leaves i
                ' = 12, so 19 points are drawn.
                DXFNo = i + 7
                Utils.DrawPolyLine(DXFNo, XPT, YPT)
            Else
                ' The simple 9-point outline: lower hub, the bottom, left face and top of the
                ' ring, back down its right face, then the upper hub. There is no land, lap,
                ' facing or cylinder thickness.
                XPT(0) = X + FlangeWidth + FlangeHubWidth
                YPT(0) = Y - (FlangeID * 0.5 + FlangeHT1)
                XPT(1) = X + FlangeWidth
                YPT(1) = Y - (FlangeID * 0.5 + FlangeHT2)
                XPT(2) = X + FlangeWidth
                YPT(2) = Y - FlangeDiameter * 0.5
                XPT(3) = X
                YPT(3) = Y - FlangeDiameter * 0.5
                XPT(4) = X
                YPT(4) = Y + FlangeDiameter * 0.5
                XPT(5) = X + FlangeWidth
                YPT(5) = Y + FlangeDiameter * 0.5
                XPT(6) = X + FlangeWidth
                YPT(6) = Y - FlangeDiameter * 0.5
                XPT(7) = X + FlangeWidth
                YPT(7) = Y + (FlangeID * 0.5 + FlangeHT2)
                XPT(8) = X + FlangeWidth + FlangeHubWidth
                YPT(8) = Y + (FlangeID * 0.5 + FlangeHT1)
                Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                DXFNo = 9
                Utils.DrawPolyLine(DXFNo, XPT, YPT)
            End If
            ' One fill seed is placed in the middle of the ring and one in the middle of the hub,
            ' on Y, for both solid forms.
            If m_Filled Then
                OffDraw = X + 0.5 * FlangeWidth
                Utils.AddFillDetails(OffDraw, Y, m_FillColour)
                OffDraw = X + FlangeWidth + 0.5 * FlangeHubWidth
                Utils.AddFillDetails(OffDraw, Y, m_FillColour)
            End If
        Else
            ' Uses the same facing-depth rule as the solid form, applied to the sketch.
            If Details.DrawingFlags.Mechanical Then
                If (InStr(UseFlangeStr, "(1)") = 0) And (InStr(UseFlangeStr, "(1a)") = 0) Then
                    If Not GasketF = 2 Then
                        OffCrosshatch = GasketDepth
                    End If
                End If
            End If
            ' The origin moves must stay together as a set; their offsets cancel, so later drawing
            ' is unaffected. Unlike the stationary-head routine, X is not changed between these
            ' moves.
            Utils.ChangeOrigin(X, Y - 0.25 * (FlangeID + FlangeDiameter))
            Utils.DrawBox(0,
                FlangeWidth + OffCrosshatch,
                (FlangeDiameter - FlangeID) * 0.5)
            Utils.ChangeOrigin(0, (FlangeID + FlangeDiameter) * 0.5)
            Utils.DrawBox(0,
                FlangeWidth + OffCrosshatch,
                (FlangeDiameter - FlangeID) * 0.5)
            Utils.ChangeOrigin(-X, -Y - 0.25 * (FlangeID + FlangeDiameter))
            ' The hub lines start where the ring, widened by the facing depth, ends, and they run
            ' out to the right.
            Utils.DrawLine(X + FlangeWidth + FlangeHubWidth + OffCrosshatch,
                    Y - (FlangeID * 0.5 + FlangeHT1),
                    X + FlangeWidth + OffCrosshatch, Y - (FlangeID * 0.5 + FlangeHT2))
            Utils.DrawLine(X + FlangeWidth + FlangeHubWidth + OffCrosshatch,
                    Y + (FlangeID * 0.5 + FlangeHT1),
                    X + FlangeWidth + OffCrosshatch, Y + (FlangeID * 0.5 + FlangeHT2))
        End If

        ' Both solid forms and the sketch leave X at the same place: past the ring, hub, lap and
        ' facing depth.
        X = X + FlangeWidth + FlangeHubWidth + LapThickness + OffCrosshatch
    End Function

    ''' <summary>
    ''' Draws the flange face-on: X is the left edge of the outside circle and Y its centre height,
    ''' so every circle is centred at X + D / 2. X is not moved, because an end view stacks nothing
    ''' after it.
    ''' </summary>
    Private Function DrawEndView(ByRef X As Single, ByRef Y As Single) As Integer

        ' Local variables
        Dim FlangeDiameter As Single
        Dim FlangeID As Single
        Dim FacingType As mEnums.eGasketFacingType
        Dim FlangeHT As Single
        Dim GasketD As Single
        Dim GasketID As Single
        Dim BoltI As Short
        Dim BoltX As Single
        Dim BoltY As Single
        Dim BoltAngle As Single
        Dim BoltOffset As Single

        ' Get the flange diameters
        FlangeDiameter = Diameter
        FlangeID = InsideDiameter

        ' Get the gasket  details
        FacingType = GasketFacingType
        GasketD = GasketDiameter
        GasketID = GasketInsideDiameter

        ' Get the flange thickness
        FlangeHT = Thickness1

        ' Draw the flange diameters and centre lines
        With Details
            ' The outside and bore circles are drawn in every end view.
            .Drawing.DrawEllipse(0,
                0.5 * FlangeDiameter, 0.5 * FlangeDiameter,
                0, 360,
                X + 0.5 * FlangeDiameter, Y)
            .Drawing.DrawEllipse(0,
                0.5 * FlangeID, 0.5 * FlangeID,
                0, 360,
                X + 0.5 * FlangeDiameter, Y)
            ' False when the view looks from the head the hub is on: the front-head view with the
            ' hub at the stationary head, or the rear-head view with the hub at the rear head. Any
            ' view other than these two keeps it True.
            Dim DrawEndFace As Boolean
            DrawEndFace = True
            Select Case m_DrawingView
                Case STDrawings.eComponentDrawingView.cdEndViewFromFrontHead
                    If m_HubAtStationaryHead Then
                        DrawEndFace = False
                    End If
                Case STDrawings.eComponentDrawingView.cdEndViewFromRearHead
                    If Not m_HubAtStationaryHead Then
                        DrawEndFace = False
                    End If
            End Select
            If DrawEndFace Then
                ' A flat face gets no extra ring. The other facings draw the gasket outside
                ' circle, and grooved, ring-type and tongue facings also draw the gasket inside
                ' circle.
                If FacingType <> mEnums.eGasketFacingType.gFlatFace Then
                    .Drawing.DrawEllipse(0,
                    0.5 * GasketD, 0.5 * GasketD,
                    0, 360,
                    X + 0.5 * FlangeDiameter, Y)
                    If FacingType = mEnums.eGasketFacingType.gGrooved Or
                            FacingType = mEnums.eGasketFacingType.gRingType Or
                            FacingType = mEnums.eGasketFacingType.gTongue Then
                        .Drawing.DrawEllipse(0,
                            0.5 * GasketID, 0.5 * GasketID,
                            0, 360,
                            X + 0.5 * FlangeDiameter, Y)
                    End If
                End If
            Else
                ' Viewed from the hub side, the circle at the hub's small-end radius is drawn
                ' instead: bore radius plus Thickness1, for example 200 + 12 = 212.
                .Drawing.DrawEllipse(0,
                0.5 * FlangeID + FlangeHT, 0.5 * FlangeID + FlangeHT,
                0, 360,
                X + 0.5 * FlangeDiameter, Y)
            End If

            ' Draw the bolts
            If NumberOfBolts > 0 Then
                ' The holes are evenly spaced and offset by half a pitch, so none sits on a centre
                ' line. For example, 8 bolts give a pitch of 45 degrees and holes at 22.5, 67.5
                ' and so on up to 337.5 degrees. Zero bolts skips this, which avoids dividing by
                ' zero.
                BoltOffset = 360 / NumberOfBolts
                BoltAngle = BoltOffset / 2
                For BoltI = 1 To NumberOfBolts
                    BoltX = X + 0.5 * FlangeDiameter + 0.5 * BoltCircleDiameter * Math.Cos(BoltAngle * Pi / 180.0)
                    BoltY = Y + 0.5 * BoltCircleDiameter * Math.Sin(BoltAngle * Pi / 180.0)
                    BoltAngle = BoltAngle + BoltOffset
                    .Drawing.DrawEllipse(0,
                        0.5 * BoltHoleDiameter, 0.5 * BoltHoleDiameter,
                        0, 360,
                        BoltX, BoltY)
                Next BoltI
            End If

            ' The two centre lines run Scale10 past the outside circle at each end.
            Utils.DashLine(X - .Scale10, Y, X + FlangeDiameter + .Scale10, Y)
            Utils.DashLine(X + 0.5 * FlangeDiameter, Y - 0.5 * FlangeDiameter - .Scale10,
                X + 0.5 * FlangeDiameter, Y + 0.5 * FlangeDiameter + .Scale10)

        End With

    End Function

    ''' <summary>
    ''' Draws the detailed view: the section of the ring above the bore, from InsideDiameter out to
    ''' Diameter, at 1.5 times size, with the land, hub, lap ring and gasket facing, one bolt hole
    ''' and its centre line, the hub and ring widths dimensioned above and a bolting note below. X is
    ''' the left edge and Y the middle of the view, so the section fills the XSize by YSize box that
    ''' the detailed view reports. The hub is always on the left and the facing on the right. X
    ''' moves on by XSize.
    ''' </summary>
    Private Sub DrawDetailedView(ByRef X As Single, ByRef Y As Single)
        ' The detailed section is drawn at this scale. XSize and YSize apply the same factor, so
        ' the drawn section fills the size that was reported.
        Const F As Single = 1.5
        Dim R0, RMid, ROut, RFace, RBolt, RSeed As Single
        Dim Land, Hub, W, Lap, UFace, G, Ra, Rb, Slant As Single
        ' 1 where the facing stands proud by G, 0 where it is set back: outside the gasket
        ' diameter, on the gasket annulus and inside the gasket inside diameter.
        Dim POut, PAnn, PIn As Single
        Dim YTop, YV, Conv As Single
        Dim Size As Short
        Dim TextStyle As Integer
        Dim i As Short

        ' Radii are measured from the flange axis and taken from the scaled public properties.
        R0 = 0.5 * InsideDiameter
        ROut = 0.5 * Diameter
        ' The section is centred on Y at mid-depth of the ring.
        RMid = 0.5 * (R0 + ROut)
        Land = HubLandLength
        Hub = HubWidth
        W = Width
        Lap = LapFlangeThickness
        ' The facing radius is the lap ring's radius only when both the lap thickness and the lap
        ' diameter are above 0.0001. Otherwise the facing runs to the rim.
        If Lap > 0.0001 And LapFlangeDiameter > 0.0001 Then RFace = 0.5 * LapFlangeDiameter Else RFace = ROut
        ' The axial position of the face before any facing depth: land, hub, ring and lap stacked
        ' from 0.
        UFace = Land + Hub + W + Lap
        ' The facing depth follows the XSize rule: none for "(1)"/"(1a)" types or a flat face.
        G = 0
        If (InStr(FlangeTypeString, "(1)") = 0) And (InStr(FlangeTypeString, "(1a)") = 0) And
                GasketFacingType <> mEnums.eGasketFacingType.gFlatFace Then
            G = GasketFacingDepth
        End If
        ' A gasket diameter outside the face falls back to the whole face, and an inside diameter
        ' outside the gasket falls back to the bore.
        Ra = 0.5 * GasketDiameter
        ' For example, with no gasket data both diameters are 0, so Ra becomes RFace and Rb
        ' becomes R0. The annulus then covers the whole face.
        If Ra <= R0 Or Ra > RFace Then Ra = RFace
        Rb = 0.5 * GasketInsideDiameter
        ' Together with the check above, this keeps R0 <= Rb <= Ra <= RFace, so the facing points
        ' never cross.
        If Rb < R0 Or Rb > Ra Then Rb = R0
        Slant = 0
        ' Each of POut, PAnn and PIn multiplies G for its band. For example, a raised face with G
        ' = 5 sets the annulus and the centre 5 beyond UFace and leaves the outer band at UFace.
        Select Case GasketFacingType
            Case mEnums.eGasketFacingType.gRaisedFace
                POut = 0 : PAnn = 1 : PIn = 1
            Case mEnums.eGasketFacingType.gRecessed
                POut = 1 : PAnn = 0 : PIn = 0
            Case mEnums.eGasketFacingType.gTongue
                POut = 0 : PAnn = 1 : PIn = 0
            Case mEnums.eGasketFacingType.gGrooved
                POut = 1 : PAnn = 0 : PIn = 1
            Case Else
                ' Ring joints: a groove on the gasket annulus whose walls lean in by 23 degrees.
                ' A flat face has G = 0, so its outline comes out flat whatever is set here.
                POut = 1 : PAnn = 0 : PIn = 1
                ' For example, G = 5 gives 5 * tan 23 degrees, about 2.12. The cap of a quarter of
                ' the annulus keeps the two leaning walls from crossing on a narrow gasket.
                Slant = Min(G * Tan(Pi * 23 / 180.0#), 0.25 * (Ra - Rb))
        End Select

        ' The outline is built as (axial, radius) pairs from the land end along the outside,
        ' round the facing and back along the bore, then mapped to the drawing.
        XPT(0) = 0 : YPT(0) = R0
        XPT(1) = 0 : YPT(1) = R0 + Thickness1
        XPT(2) = Land : YPT(2) = R0 + Thickness1
        XPT(3) = Land + Hub : YPT(3) = R0 + Thickness2
        XPT(4) = Land + Hub : YPT(4) = ROut
        XPT(5) = Land + Hub + W : YPT(5) = ROut
        XPT(6) = Land + Hub + W : YPT(6) = RFace
        ' Points 7 to 12 run down the face from RFace to the bore, stepping between UFace and
        ' UFace + G at Ra and Rb as the band factors set.
        XPT(7) = UFace + G * POut : YPT(7) = RFace
        XPT(8) = UFace + G * POut : YPT(8) = Ra
        ' The slant pulls the annulus corners in from Ra and Rb, which makes the groove walls
        ' lean.
        XPT(9) = UFace + G * PAnn : YPT(9) = Ra - Slant
        XPT(10) = UFace + G * PAnn : YPT(10) = Rb + Slant
        XPT(11) = UFace + G * PIn : YPT(11) = Rb
        XPT(12) = UFace + G * PIn : YPT(12) = R0
        XPT(13) = 0 : YPT(13) = R0
        ' Each axial value a maps to X + 1.5a and each radius r to Y + 1.5(r - RMid). For example,
        ' with R0 = 200 and ROut = 300, RMid is 250: the rim lands at Y + 75 and the bore at Y -
        ' 75, a height of 150, which is YSize.
        For i = 0 To 13
            XPT(i) = X + F * XPT(i)
            YPT(i) = Y + F * (YPT(i) - RMid)
        Next i

        With Details
            .Drawing.DXFLayer = .DXFLayer(STDrawings.eDXFLayer.dxfPhysicalUnit)
            ' Fourteen points, indices 0 to 13, close the outline back at the bore end of the
            ' land.
            Utils.DrawPolyLine(14, XPT, YPT)
            ' The lap ring is parted from the ring behind it.
            If Lap > 0.0001 Then
                ' The line runs across the section at the joint between the ring and the lap, from
                ' the bore height up to the lap's outer radius.
                Utils.DrawLine(XPT(5), YPT(0), XPT(6), YPT(6))
            End If

            ' One bolt hole cut through the ring at the bolt circle, with its centre line running
            ' Scale10 past both faces.
            RSeed = RMid
            ' Both lines of the hole run the full ring width, from XPT(4) to XPT(5), at the bolt
            ' radius plus and minus half the hole diameter.
            If NumberOfBolts > 0 And BoltCircleDiameter > 0.0001 Then
                RBolt = 0.5 * BoltCircleDiameter
                Utils.DrawLine(XPT(4), Y + F * (RBolt - 0.5 * BoltHoleDiameter - RMid), XPT(5), Y + F * (RBolt - 0.5 * BoltHoleDiameter - RMid))
                Utils.DrawLine(XPT(4), Y + F * (RBolt + 0.5 * BoltHoleDiameter - RMid), XPT(5), Y + F * (RBolt + 0.5 * BoltHoleDiameter - RMid))
                Utils.DashLine(XPT(4) - .Scale10, Y + F * (RBolt - RMid), XPT(5) + .Scale10, Y + F * (RBolt - RMid))
                ' For example, bore radius 200, bolt radius 270 and a 22 hole put the seed at a
                ' radius of 0.5 * (200 + 259) = 229.5, clear of the hole. With no bolts it stays
                ' at mid-depth.
                RSeed = 0.5 * (R0 + RBolt - 0.5 * BoltHoleDiameter)
            End If
            ' The fill seed sits in the ring, between the bore and the bolt hole.
            If m_Filled Then
                ' The seed sits at mid-width of the ring, so it lies inside the closed outline.
                Utils.AddFillDetails(X + F * (Land + Hub + 0.5 * W), Y + F * (RSeed - RMid), m_FillColour)
            End If

            ' Ring and hub widths are dimensioned side by side, 4 * Scale10 above the ring, as the
            ' cylinder's section view does.
            Size = 2 * .Scale10
            ' The font is sized from the drawing scale, so the text keeps its size relative to the
            ' rest of the drawing.
            TextStyle = Utils.CreateAndSelectFontSize(Size, 0, Nothing)
            YTop = YPT(4)
            YV = YTop + 4 * .Scale10
            ' YTop is the mapped rim height. The ring dimension's extension lines start Scale10
            ' above it, and the dimension line sits at 4 * Scale10.
            Utils.HorizontalDimension(XPT(4), XPT(5), YV, W, Size, True, "", True, YTop + .Scale10)
            ' The hub's extension lines start above its large end, clear of the hub section.
            If Hub > 0.0001 Then
                ' A hub shorter than 0.0001 gets no dimension at all.
                Utils.HorizontalDimension(XPT(2), XPT(3), YV, Hub, Size, True, "", True, Max(YPT(2), YPT(3)) + .Scale10)
            End If
            ' Bolting note under the bore line, in inches for unit system 2 and mm otherwise.
            If NumberOfBolts > 0 Then
                ' For example, with English units, 22 holes on a 540 bolt circle are written as
                ' 0.9 on 21.3, since 22 / 25.4 is about 0.87 and 540 / 25.4 is about 21.26.
                If .Units = eUnits.English Then Conv = 1 / 25.4 Else Conv = 1
                Utils.WriteTextAlign(0, 0, XPT(0), YPT(0) - 2 * .Scale10, XPT(0), YPT(0) - 2 * .Scale10,
                    String.Format("{0} holes {1:F1} on {2:F1} bolt circle", NumberOfBolts, BoltHoleDiameter * Conv, BoltCircleDiameter * Conv))
            End If
            ' The text style made above is deleted again after use, except when the output is DXF.
            If Not .DXF Then .Drawing.ObjectDelete(TextStyle)
        End With

        ' X moves past the whole section, the XSize of this view.
        X = X + F * (UFace + G)
    End Sub

#End Region 'Class Methods

End Class
