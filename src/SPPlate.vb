''' <summary>
''' Plate derived from _ISPComponent, _ISPDraw and _ISPData objects.
''' Property, subroutine and function names have to match these objects.
''' </summary>
Friend Class SPPlate : Implements _ISPComponent
                       Implements _ISPData
                       Implements _ISPDrawSpecial
                       Implements _ISPDraw
#Region "Private Variables, properties and methods"
    ''' <summary>
    ''' Draw searches this name text for "Inlet", "Outlet" and "Tubesheet" to choose how hub boxes
    ''' are laid out. The same field backs both the _ISPComponent and _ISPData names.
    ''' </summary>
    Private m_ComponentName As String
    ''' <summary>
    ''' Passed unscaled to the weight routine. A value below 0.0001 makes Draw add this plate's
    ''' identification to the weights message.
    ''' </summary>
    Private m_Density As Single
    ''' <summary>
    ''' Weight and volume are filled in by Draw in mechanical mode and read back through the
    ''' _ISPData Weight and InternalVolume properties.
    ''' </summary>
    Private m_Weight As Single
    Private m_Volume As Single
    ''' <summary>
    ''' Diameter and width are held in the scale used by the public properties and by Draw. The
    ''' _ISPData accessors divide them by 1000 on read and multiply by 1000 on write.
    ''' </summary>
    Private m_Diam As Single, m_Width As Single
    ''' <summary>
    ''' Draw takes both hub box widths from the shellside hub length. The channelside length is only
    ''' stored and returned.
    ''' </summary>
    Private m_ShellSideHubLength As Single, m_ChannelSideHubLength As Single
    ''' <summary>
    ''' Spigot depths are stored and converted like the other lengths, but Draw does not use them.
    ''' </summary>
    Private m_ShellSideSpigotDepth As Single, m_ChannelSideSpigotDepth As Single
    Private m_Outstand As Single
    ''' <summary>
    ''' Enum-typed field that the public and _ISPData joint type properties expose as Short.
    ''' </summary>
    Private m_ShellsideJointType As mEnums.eSsJointType
    Private m_Clearance As Single
    Private m_Bellows As Boolean
    Private m_BellowsDiam As Single, m_BellowsThick As Single
    Private m_Identification As String
    Private m_ShellsideWeldedJointType As String, m_ChannelsideWeldedJointType As String
    ''' <summary>
    ''' These cylinder diameters are compared with m_Diam within 0.0001 to decide whether a hub
    ''' merges into the plate box or gets its own box. They must therefore share m_Diam's scale.
    ''' </summary>
    Private m_ShellCylinderDiameter As Single, m_ChannelCylinderDiameter As Single
    Private m_Filled As Boolean
    ''' <summary>
    ''' Passed to the fill routine only when m_Filled is True.
    ''' </summary>
    Private m_FillColour As Integer
    ''' <summary>
    ''' Stored for the _ISPDraw interface; Draw in this class does not read it.
    ''' </summary>
    Private m_DrawingView As STDrawings.eComponentDrawingView
    ''' <summary>
    ''' Clears the fill flag so a new plate draws as an outline until Filled is set through
    ''' _ISPDrawSpecial.
    ''' </summary>
    Private Sub Class_Initialize()
        m_Filled = False
    End Sub

    ''' <summary>
    ''' Runs the initializer, leaving every dimension at 0 and every string at Nothing until a
    ''' caller assigns them.
    ''' </summary>
    Public Sub New()
        Class_Initialize()
    End Sub

    ''' <summary>
    ''' Component Name to _ISPComponent.
    ''' </summary>
    Private Property ComponentName() As String Implements _ISPComponent.ComponentName
        Get
            ComponentName = m_ComponentName
        End Get
        Set(ByVal Value As String)
            m_ComponentName = Value
        End Set
    End Property

    ''' <summary>
    ''' Reachable only through _ISPComponent because it is Private. It shares m_Density with the
    ''' _ISPData Density property.
    ''' </summary>
    Private Property Density() As Single Implements _ISPComponent.Density
        Get
            Density = m_Density
        End Get
        Set(ByVal Value As Single)
            m_Density = Value
        End Set
    End Property

    ''' <summary>
    ''' This text labels the plate's envelope entry and is what the weights message lists when the
    ''' density is near zero.
    ''' </summary>
    Private Property Identification() As String Implements _ISPComponent.Identification
        Get
            Identification = m_Identification
        End Get
        Set(ByVal Value As String)
            m_Identification = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the raw scale. Example: setting 500 here reads back as 0.5 through the
    ''' _ISPData Diameter property.
    ''' </summary>
    Public Property Diameter() As Single
        Get
            Diameter = m_Diam
        End Get
        Set(ByVal Value As Single)
            m_Diam = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw-scale width. It is also the plate box width in Draw before any hub is merged in.
    ''' </summary>
    Public Property Width() As Single
        Get
            Width = m_Width
        End Get
        Set(ByVal Value As Single)
            m_Width = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw-scale shellside hub length, which Draw uses for both the inlet and the outlet hub
    ''' widths.
    ''' </summary>
    Public Property ShellsideHubLength() As Single
        Get
            ShellsideHubLength = m_ShellSideHubLength
        End Get
        Set(ByVal Value As Single)
            m_ShellSideHubLength = Value
        End Set
    End Property

    Public Property Outstand() As Single
        Get
            Outstand = m_Outstand
        End Get
        Set(ByVal Value As Single)
            m_Outstand = Value
        End Set
    End Property

    ''' <summary>
    ''' No check confines the Short to a named enum member before it is stored.
    ''' </summary>
    Public Property ShellsideJointType() As Short
        Get
            ShellsideJointType = m_ShellsideJointType
        End Get
        Set(ByVal Value As Short)
            m_ShellsideJointType = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw-scale clearance; the _ISPData Clearance property reads and writes it divided and
    ''' multiplied by 1000.
    ''' </summary>
    Public Property Clearance() As Single
        Get
            Clearance = m_Clearance
        End Get
        Set(ByVal Value As Single)
            m_Clearance = Value
        End Set
    End Property

    ''' <summary>
    ''' Shares m_Bellows with _ISPData ExpansionBellows, so setting either one sets both.
    ''' </summary>
    Public Property Bellows() As Boolean
        Get
            Bellows = m_Bellows
        End Get
        Set(ByVal Value As Boolean)
            m_Bellows = Value
        End Set
    End Property

    Public Property BellowsDiameter() As Single
        Get
            BellowsDiameter = m_BellowsDiam
        End Get
        Set(ByVal Value As Single)
            m_BellowsDiam = Value
        End Set
    End Property

    Public Property BellowsThickness() As Single
        Get
            BellowsThickness = m_BellowsThick
        End Get
        Set(ByVal Value As Single)
            m_BellowsThick = Value
        End Set
    End Property

    ''' <summary>
    ''' XSize reports the width and YSize the diameter, both in the raw scale and not divided by
    ''' 1000.
    ''' </summary>
    Private ReadOnly Property XSize() As Single Implements _ISPComponent.XSize
        Get
            XSize = m_Width
        End Get
    End Property

    Private ReadOnly Property YSize() As Single Implements _ISPComponent.YSize
        Get
            YSize = m_Diam
        End Get
    End Property

#End Region


#Region "Explicitly defined from ISPData"
    ''' <summary>
    ''' Stubs in this region have empty getters, so they return the type's default (0, False or
    ''' Nothing), and their setters keep nothing.
    ''' </summary>
    Private Property _ISPData_Angle() As Single Implements _ISPData.Angle
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
        Get

        End Get
    End Property


    ''' <summary>
    ''' Scaled view of the bellows diameter: reading divides by 1000 and writing multiplies. For
    ''' example, 0.6 written here reads back as 600 from the public BellowsDiameter.
    ''' </summary>
    Private Property _ISPData_BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
        Get
            _ISPData_BellowsDiameter = m_BellowsDiam / 1000
        End Get
        Set(ByVal Value As Single)
            m_BellowsDiam = Value * 1000
        End Set
    End Property


    Private Property _ISPData_BellowsThickness() As Single Implements _ISPData.BellowsThickness
        Get
            _ISPData_BellowsThickness = m_BellowsThick / 1000
        End Get
        Set(ByVal Value As Single)
            m_BellowsThick = Value * 1000
        End Set
    End Property


    Private ReadOnly Property _ISPData_BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
        Get

        End Get
    End Property


    ''' <summary>
    ''' Provides the same divide-and-multiply conversion as the other lengths for the channelside
    ''' hub, which Draw does not use for box widths.
    ''' </summary>
    Private Property _ISPData_ChannelSideHubLength() As Single Implements _ISPData.ChannelsideHubLength
        Get
            _ISPData_ChannelSideHubLength = m_ChannelSideHubLength / 1000
        End Get
        Set(ByVal Value As Single)
            m_ChannelSideHubLength = Value * 1000
        End Set
    End Property


    Private Property _ISPData_ChannelSideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
        Get
            _ISPData_ChannelSideSpigotDepth = m_ChannelSideSpigotDepth / 1000
        End Get
        Set(ByVal Value As Single)
            m_ChannelSideSpigotDepth = Value * 1000
        End Set
    End Property


    Private Property _ISPData_ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
        Get
            _ISPData_ChannelsideWeldedJointType = m_ChannelsideWeldedJointType
        End Get
        Set(ByVal Value As String)
            m_ChannelsideWeldedJointType = Value
        End Set
    End Property


    ''' <summary>
    ''' Clearance written here as 0.005 is stored as 5 in the raw field.
    ''' </summary>
    Private Property _ISPData_Clearance() As Single Implements _ISPData.Clearance
        Get
            _ISPData_Clearance = m_Clearance / 1000
        End Get
        Set(ByVal Value As Single)
            m_Clearance = Value * 1000
        End Set
    End Property


    ''' <summary>
    ''' Writes the same field as _ISPComponent ComponentName, so the name Draw tests can arrive
    ''' through either interface.
    ''' </summary>
    Private Property _ISPData_ComponentName() As String Implements _ISPData.ComponentName
        Get
            _ISPData_ComponentName = m_ComponentName
        End Get
        Set(ByVal Value As String)
            m_ComponentName = Value
        End Set
    End Property


    Private Property _ISPData_Concentric() As Boolean Implements _ISPData.Concentric
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property


    Private Property _ISPData_CrownRadius() As Single Implements _ISPData.CrownRadius
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    ''' <summary>
    ''' Density passes through unscaled, unlike the dimensions.
    ''' </summary>
    Private Property _ISPData_Density() As Single Implements _ISPData.Density
        Get
            _ISPData_Density = m_Density
        End Get
        Set(ByVal Value As Single)
            m_Density = Value
        End Set
    End Property


    ''' <summary>
    ''' Writing 0.5 here stores 500, which Draw then uses directly as the box height.
    ''' </summary>
    Private Property _ISPData_Diameter() As Single Implements _ISPData.Diameter
        Get
            _ISPData_Diameter = m_Diam / 1000
        End Get
        Set(ByVal Value As Single)
            m_Diam = Value * 1000
        End Set
    End Property


    Private Property _ISPData_DishedHeadType() As Short Implements _ISPData.DishedHeadType
        Get

        End Get
        Set(ByVal value As Short)

        End Set
    End Property


    Private Property _ISPData_ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
        Get

        End Get
        Set(ByVal value As String)

        End Set
    End Property


    ''' <summary>
    ''' Maps the expansion bellows flag onto the same m_Bellows field as the public Bellows
    ''' property.
    ''' </summary>
    Private Property _ISPData_ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
        Get
            _ISPData_ExpansionBellows = m_Bellows
        End Get
        Set(ByVal Value As Boolean)
            m_Bellows = Value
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
        Set(ByVal value As Boolean)

        End Set
    End Property


    Private Property _ISPData_FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private Property _ISPData_FlatHeadType() As Short Implements _ISPData.FlatHeadType
        Get

        End Get
        Set(ByVal value As Short)

        End Set
    End Property


    Private Property _ISPData_FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private ReadOnly Property _ISPData_GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
        Get

        End Get
    End Property


    Private Property _ISPData_Height() As Single Implements _ISPData.Height
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    ''' <summary>
    ''' Returns m_Volume, which a mechanical Draw sets from InternalVolume, so it is 0 after such a
    ''' draw and a value written here is replaced.
    ''' </summary>
    Private Property _ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
        Get
            _ISPData_InternalVolume = m_Volume
        End Get
        Set(ByVal Value As Single)
            m_Volume = Value
        End Set
    End Property


    Private Property _ISPData_KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private Property _ISPData_LargeDiameter() As Single Implements _ISPData.LargeDiameter
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private Property _ISPData_Length() As Single Implements _ISPData.Length
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private Property _ISPData_Location() As Single Implements _ISPData.Location
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private Property _ISPData_NetThickness() As Single Implements _ISPData.NetThickness
        Get

        End Get
        Set(ByVal value As Single)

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


    ''' <summary>
    ''' Indexed access by property identification; the getter returns Nothing for any key, and the
    ''' setter stores nothing.
    ''' </summary>
    Private Property _ISPData_Property(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
        Get

        End Get
        Set(ByVal value As Object)

        End Set
    End Property


    Private Property _ISPData_ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property


    Private ReadOnly Property _ISPData_SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
        Get

        End Get
    End Property


    ''' <summary>
    ''' Converts the shellside hub length that Draw uses for hub boxes. For example, 0.02 written
    ''' here becomes a hub 20 wide.
    ''' </summary>
    Private Property _ISPData_ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
        Get
            _ISPData_ShellsideHubLength = m_ShellSideHubLength / 1000
        End Get
        Set(ByVal Value As Single)
            m_ShellSideHubLength = Value * 1000
        End Set
    End Property


    ''' <summary>
    ''' The joint type passes through unscaled to the enum field.
    ''' </summary>
    Private Property _ISPData_ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
        Get
            _ISPData_ShellsideJointType = m_ShellsideJointType
        End Get
        Set(ByVal Value As Short)
            m_ShellsideJointType = Value
        End Set
    End Property


    Private Property _ISPData_ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
        Get
            _ISPData_ShellsideSpigotDepth = m_ShellSideSpigotDepth / 1000
        End Get
        Set(ByVal Value As Single)
            m_ShellSideSpigotDepth = Value * 1000
        End Set
    End Property


    ''' <summary>
    ''' Draw looks for the substring "Hub" in this text to decide whether a shellside hub width
    ''' applies.
    ''' </summary>
    Private Property _ISPData_ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
        Get
            _ISPData_ShellsideWeldedJointType = m_ShellsideWeldedJointType
        End Get
        Set(ByVal Value As String)
            m_ShellsideWeldedJointType = Value
        End Set
    End Property


    Private Property _ISPData_Standout() As Single Implements _ISPData.Standout
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private ReadOnly Property _ISPData_ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
        Get

        End Get
    End Property


    Private Property _ISPData_Thickness() As Single Implements _ISPData.Thickness
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private ReadOnly Property _ISPData_TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
        Get

        End Get
    End Property


    Private Property _ISPData_UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    Private Property _ISPData_VisibleLength() As Single Implements _ISPData.VisibleLength
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property


    ''' <summary>
    ''' Returns the weight a mechanical Draw last computed, or whatever was written here since then.
    ''' </summary>
    Private Property _ISPData_Weight() As Single Implements _ISPData.Weight
        Get
            _ISPData_Weight = m_Weight
        End Get
        Set(ByVal Value As Single)
            m_Weight = Value
        End Set
    End Property


    ''' <summary>
    ''' This Short WeldedTo is separate from the nozzle classes' string form. Here the getter
    ''' returns 0, and the setter stores nothing.
    ''' </summary>
    Private Property _ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
        Get

        End Get
        Set(ByVal value As Short)

        End Set
    End Property


    ''' <summary>
    ''' Scaled width, which also feeds ComponentWeight after Draw divides it back by 1000.
    ''' </summary>
    Private Property _ISPData_Width() As Single Implements _ISPData.Width
        Get
            _ISPData_Width = m_Width / 1000
        End Get
        Set(ByVal Value As Single)
            m_Width = Value * 1000
        End Set
    End Property

#End Region
#Region "Explicitly defined from ISPDrawSpecial"
    ''' <summary>
    ''' Changed to public as the draw sub cannot be reached in the central routine.
    ''' </summary>
    Public Property ShellsideWeldedJointType() As String
        Get
            ShellsideWeldedJointType = m_ShellsideWeldedJointType
        End Get
        Set(ByVal Value As String)
            m_ShellsideWeldedJointType = Value
        End Set
    End Property

    ''' <summary>
    ''' These public accessors share fields with the _ISPData versions. The joint type strings are
    ''' never scaled, while the hub lengths and spigot depths here use the raw scale.
    ''' </summary>
    Public Property ChannelsideWeldedJointType() As String
        Get
            ChannelsideWeldedJointType = m_ChannelsideWeldedJointType
        End Get
        Set(ByVal Value As String)
            m_ChannelsideWeldedJointType = Value
        End Set
    End Property

    ''' <summary>
    ''' Raw-scale channelside hub length, which Draw does not use.
    ''' </summary>
    Public Property ChannelsideHubLength() As Single
        Get
            ChannelsideHubLength = m_ChannelSideHubLength
        End Get
        Set(ByVal Value As Single)
            m_ChannelSideHubLength = Value
        End Set
    End Property

    Public Property ShellsideSpigotDepth() As Single
        Get
            ShellsideSpigotDepth = m_ShellSideSpigotDepth
        End Get
        Set(ByVal Value As Single)
            m_ShellSideSpigotDepth = Value
        End Set
    End Property

    Public Property ChannelsideSpigotDepth() As Single
        Get
            ChannelsideSpigotDepth = m_ChannelSideSpigotDepth
        End Get
        Set(ByVal Value As Single)
            m_ChannelSideSpigotDepth = Value
        End Set
    End Property

    ''' <summary>
    ''' Draw compares this with the plate diameter for tubesheets. If it is left at 0 beside a 500
    ''' plate, the difference of 500 exceeds the tolerance, so a shellside hub is drawn as a
    ''' separate box with zero height.
    ''' </summary>
    Friend Property ShellCylinderDiameter() As Single
        Get
            ShellCylinderDiameter = m_ShellCylinderDiameter
        End Get
        Set(ByVal Value As Single)
            m_ShellCylinderDiameter = Value
        End Set
    End Property

    ''' <summary>
    ''' Used the same way as the shell cylinder diameter, for the channelside hub comparisons in
    ''' Draw.
    ''' </summary>
    Friend Property ChannelCylinderDiameter() As Single
        Get
            ChannelCylinderDiameter = m_ChannelCylinderDiameter
        End Get
        Set(ByVal Value As Single)
            m_ChannelCylinderDiameter = Value
        End Set
    End Property

    Private Property _ISPDraw_DrawingView() As STDrawings.eComponentDrawingView Implements _ISPDraw.DrawingView
        Get
            _ISPDraw_DrawingView = m_DrawingView
        End Get
        Set(ByVal Value As STDrawings.eComponentDrawingView)
            m_DrawingView = Value
        End Set
    End Property


    ''' <summary>
    ''' The colour matters only when Filled is True, because Draw calls the fill routine only then.
    ''' </summary>
    Private Property _ISPDrawSpecial_FillColor() As Integer Implements _ISPDrawSpecial.FillColour
        Get
            _ISPDrawSpecial_FillColor = m_FillColour
        End Get
        Set(ByVal Value As Integer)
            m_FillColour = Value
        End Set
    End Property


    ''' <summary>
    ''' Default False from Class_Initialize; setting it True makes Draw add fill details at the
    ''' plate box centre.
    ''' </summary>
    Private Property _ISPDrawSpecial_Filled() As Boolean Implements _ISPDrawSpecial.Filled
        Get
            _ISPDrawSpecial_Filled = m_Filled
        End Get
        Set(ByVal Value As Boolean)
            m_Filled = Value
        End Set
    End Property


    ''' <summary>
    ''' The getter returns False, and a value written here is not kept.
    ''' </summary>
    Private Property _ISPDrawSpecial_Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

#End Region

#Region "Subs and functions"
    ''' <summary>
    ''' Passes the diameter and width divided by 1000, plus the unscaled density, to the shared
    ''' solid-cylinder routine. Hub boxes that Draw adds are not part of this weight. Example:
    ''' diameter 500 and width 50 go in as 0.5 and 0.05.
    ''' </summary>
    Private Function ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
        ISPComponent_ComponentWeight = WeightsAndVolumes.SolidCylinderWeight(m_Diam / 1000.0#, m_Width / 1000.0#, m_Density)
    End Function

    ''' <summary>
    ''' Draws the part as outline boxes starting at X and centred vertically on Y. X is ByRef and
    ''' leaves at the right edge of the last box, so the next component starts there. Y is
    ''' unchanged. The order is any leading hub box, then the plate box, then any trailing hub box.
    ''' In mechanical mode the envelope runs from the starting X up to the
    ''' final X, and spans Y plus or minus half the diameter. Example: starting at X 100 with width
    ''' 50 and hubs 20 and 30, X ends at 200 and the envelope runs from 100 to 200.
    ''' </summary>
    Private Function ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw
        Dim Xpts(4) As Single
        Dim Ypts(4) As Single

        ' Keeps the entry X so the mechanical envelope can span from here to the final X,
        ' including any leading and trailing hub boxes.
        Dim StartX As Single = X
        'need to add for internal width in the flow direction - an issue when drawing inlet nozzles on channel cylinders
        Dim InletWidth As Single = 0.0#
        ' Both hub widths come from the shellside hub length, and the name decides which joint
        ' type feeds which side. For an inlet, the channelside joint gives the inlet width and the
        ' shellside joint the outlet width; otherwise the roles swap. A joint type without "Hub"
        ' leaves its width at 0.
        Dim OutletWidth As Single = 0.0#
        ' InStr returns the match position, and any non-zero result counts as True. A name with no
        ' match gives 0 and falls to the Else branch.
        If InStr(m_ComponentName, "Inlet") Then
            If InStr(m_ChannelsideWeldedJointType, "Hub") Then InletWidth = m_ShellSideHubLength
            If InStr(m_ShellsideWeldedJointType, "Hub") Then OutletWidth = m_ShellSideHubLength
        Else
            If InStr(m_ShellsideWeldedJointType, "Hub") Then InletWidth = m_ShellSideHubLength
            If InStr(m_ChannelsideWeldedJointType, "Hub") Then OutletWidth = m_ShellSideHubLength
        End If

        'RERUM ATV157 - sometimes the tubesheets have a smaller diameter than the rear head so the offset in
        ' the front head flow direction is different even though the depths and hub lengths are the same.
        Dim BoxWidth As Single
        ' Only tubesheets get hub handling; any other plate is drawn as a single box of its own
        ' width.
        If InStr(m_ComponentName, "Tubesheet") Then
            BoxWidth = m_Width
            ' For an inlet with a channelside hub on a channel cylinder that differs from the
            ' plate diameter by more than 0.0001, the hub is drawn first as its own box at the
            ' cylinder's height. X then moves past it, so the plate box starts after the hub.
            If InStr(m_ComponentName, "Inlet") <> 0 And InStr(m_ChannelsideWeldedJointType, "Hub") <> 0 _
            And Math.Abs(m_ChannelCylinderDiameter - m_Diam) > 0.0001 Then
                'draw a box for the portion of the nozzle hub which projects beyond the tubesheet onto the rear cylinder, which is narrower than the tubesheet
                DrawABox(X, Y, InletWidth, m_ChannelCylinderDiameter)
                X = X + InletWidth
            ElseIf InStr(m_ComponentName, "Inlet") <> 0 And Math.Abs(m_ChannelCylinderDiameter - m_Diam) < 0.0001 Then
                ' When the channel cylinder matches the plate diameter, the hub is merged into the
                ' plate box instead. No hub check is needed because InletWidth is already 0
                ' without one.
                BoxWidth = BoxWidth + InletWidth
            ElseIf InStr(m_ComponentName, "Outlet") <> 0 And InStr(m_ShellsideWeldedJointType, "Hub") <> 0 _
            And Math.Abs(m_ShellCylinderDiameter - m_Diam) > 0.0001 Then
                ' Outlet mirror of the inlet case, using the shellside hub and shell cylinder.
                ' Here InletWidth came from the shellside joint through the Else branch above.
                DrawABox(X, Y, InletWidth, m_ShellCylinderDiameter)
                X = X + InletWidth
            ElseIf InStr(m_ComponentName, "Outlet") <> 0 And Math.Abs(m_ShellCylinderDiameter - m_Diam) < 0.0001 Then
                ' A matching shell cylinder widens the plate box by the leading hub rather than
                ' drawing a separate box.
                BoxWidth = BoxWidth + InletWidth
            End If
        Else
            ' Non-tubesheet plates ignore hub widths entirely.
            BoxWidth = m_Width
        End If

        'RERUM ATV157
        If InStr(m_ComponentName, "Tubesheet") Then
            'allow for the outlet nozzle hub where the cylinder is narrower
            If InStr(m_ComponentName, "Outlet") <> 0 And Math.Abs(m_ChannelCylinderDiameter - m_Diam) < 0.0001 Then
                'adding this depends on which cylinder the inlet hub was on
                BoxWidth = BoxWidth + OutletWidth
            ElseIf InStr(m_ComponentName, "Inlet") <> 0 And Math.Abs(m_ShellCylinderDiameter - m_Diam) < 0.0001 Then
                ' This pass merges the trailing hub when the far cylinder matches the plate. An
                ' outlet checks the channel cylinder and an inlet the shell cylinder, the opposite
                ' of the leading hub checks.
                BoxWidth = BoxWidth + OutletWidth
            End If
        End If
        ' The plate box may be widened by merged hubs. Example: tubesheet inlet, width 50,
        ' shellside hub 20, both joints containing "Hub", channel cylinder 480, shell cylinder and
        ' plate 500. A 20-wide box of height 480 is drawn from X 100 and X becomes 120. The plate
        ' box then runs from 120 to 190 at height 500, and no trailing box follows.
        DrawABox(X, Y, BoxWidth, m_Diam)

        If m_Filled Then
            ' The fill point is the horizontal centre of the plate box on the Y axis, shifted by
            ' the shared xAdd and yAdd offsets.
            Utils.AddFillDetails(X + (0.5 * BoxWidth) + DrawSubroutines.Details.xAdd, Y + DrawSubroutines.Details.yAdd, m_FillColour)
        End If

        ' DrawABox leaves X unchanged, so X is advanced here past the plate box before any
        ' trailing hub box is placed.
        X = X + BoxWidth

        'RERUM ATV157 allow for the outlet nozzle hub where the cylinder is narrower
        If InStr(m_ComponentName, "Tubesheet") Then
            'allow for the outlet nozzle hub where the cylinder is narrower
            If InStr(m_ComponentName, "Outlet") <> 0 And InStr(m_ChannelsideWeldedJointType, "Hub") <> 0 _
            And Math.Abs(m_ChannelCylinderDiameter - m_Diam) > 0.0001 Then
                ' An outlet whose channelside hub sits on a channel cylinder of a different
                ' diameter gets a trailing box at that cylinder's height.
                DrawABox(X, Y, OutletWidth, m_ChannelCylinderDiameter)
                X = X + OutletWidth
            ElseIf InStr(m_ComponentName, "Inlet") <> 0 And InStr(m_ShellsideWeldedJointType, "Hub") <> 0 _
            And Math.Abs(m_ShellCylinderDiameter - m_Diam) > 0.0001 Then
                ' An inlet whose shellside hub sits on a shell cylinder of a different diameter
                ' gets a trailing box at that cylinder's height.
                DrawABox(X, Y, OutletWidth, m_ShellCylinderDiameter)
                X = X + OutletWidth
            End If
        End If

        'calculate and store weight and add the details to the envelope
        If DrawSubroutines.Details.DrawingFlags.Mechanical = True Then
            'Add Volume
            m_Volume = ISPComponent_InternalVolume()

            'Add Weight
            m_Weight = ISPComponent_ComponentWeight()

            'Add weight to total
            DrawSubroutines.Details.Exchanger.Weights.DryWeight = DrawSubroutines.Details.Exchanger.Weights.DryWeight + m_Weight

            ' In mechanical mode, the volume comes from InternalVolume (0 for a plate) and the
            ' weight from ComponentWeight. That weight is then added to the exchanger's running
            ' dry weight, so each mechanical Draw adds it again. A density under 0.0001 also lists
            ' the identification in the weights message. The envelope spans StartX to the final X
            ' at Y plus or minus half the plate diameter, even where a hub box is narrower, and
            ' records m_Width rather than the widened box width.
            If m_Density < 0.0001 Then
                'And add to weights message
                Utils.AddToWeightMessage(DrawSubroutines.Details.Exchanger, m_Identification)
            End If

            'Add detail to envelope
            Utils.AddDetailsToEnvelope(DrawSubroutines.Details.colEnv, StartX, X, Y + (0.5 * m_Diam), Y - (0.5 * m_Diam), m_Identification, m_Diam, m_Width, m_Volume, m_Weight, "", m_ComponentName)
        End If

    End Function

    ''' <summary>
    ''' A plate reports no internal volume, so m_Volume and the envelope volume are 0 after a
    ''' mechanical draw.
    ''' </summary>
    Private Function ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
        ISPComponent_InternalVolume = 0
    End Function


    ''' <summary>
    ''' Returns 0 without changing any dimension.
    ''' </summary>
    Private Function ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

    End Function


    ''' <summary>
    ''' Returns 0 and applies no default dimensions, so every size stays as last assigned.
    ''' </summary>
    Private Function ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

    End Function

    ''' <summary>
    ''' Draws a closed rectangle whose left edge is at X and whose height is centred on Y. The ByRef
    ''' arguments are only read, so the caller must advance X itself.
    ''' </summary>
    Private Function DrawABox(ByRef X As Single, ByRef Y As Single, ByRef Width As Single, ByRef Diam As Single) As Single
        Dim Xpts(4) As Single
        Dim Ypts(4) As Single
        ' Corners run top-left, top-right, bottom-right, bottom-left. Example: X 100, Y 0, width
        ' 20, diameter 480 give (100,240), (120,240), (120,-240), (100,-240).
        Xpts(0) = X : Ypts(0) = Y + (0.5 * Diam)
        Xpts(1) = X + Width : Ypts(1) = Y + (0.5 * Diam)
        Xpts(2) = X + Width : Ypts(2) = Y - (0.5 * Diam)
        Xpts(3) = X : Ypts(3) = Y - (0.5 * Diam)
        ' The fifth point repeats the first so the polyline closes the outline.
        Xpts(4) = X : Ypts(4) = Y + (0.5 * Diam)
        Utils.DrawPolyLine(5, Xpts, Ypts)
    End Function
    ''' <summary>
    ''' The _ISPDraw entry hands this plate to the shared drawing routine and does no drawing of its
    ''' own.
    ''' </summary>
    Private Function ISPDraw_Draw() As Integer Implements _ISPDraw.Draw
        'delegate to the central routine
        ComponentDrawingRoutines.DrawComponent(Me)
    End Function
#End Region
End Class
