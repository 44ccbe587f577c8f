''' <summary>
''' Each public property forwards to one GeneralDataProperties instance, so the trimming rules of
''' that class apply to values set here. Of the _ISPData members, only GeneralDataProperties returns
''' data.
''' </summary>
Friend Class SPGeneralData

    Implements _ISPData

    ''' <summary>
    ''' Created in the constructor and never replaced. The interface property hands out this same
    ''' instance, so changes made through either path are seen by both.
    ''' </summary>
    Private m_GeneralDataProperties As GeneralDataProperties

    ''' <summary>
    ''' The class is Friend, so these public properties are visible only inside this assembly. None
    ''' of them is on _ISPData, so code that holds only an _ISPData reference reaches the same
    ''' values through its GeneralDataProperties member instead.
    ''' </summary>
    Public Property Customer() As String
        Get
            ' Returns whatever the inner object holds after its own trimming, so a value written
            ' as "  P-7  " reads back as "  P-7".
            Customer = m_GeneralDataProperties.Customer
        End Get
        Set(ByVal Value As String)
            ' No trimming happens here. The inner Customer setter applies RTrim, so this line and
            ' a direct write through GeneralDataProperties store identical text.
            m_GeneralDataProperties.Customer = Value
        End Set
    End Property
    Public Property PONumber() As String
        Get
            ' Writing "4500-12   " stores and returns "4500-12", so comparing the value read back
            ' with the value written can report a mismatch.
            PONumber = m_GeneralDataProperties.PONumber
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.PONumber = Value
        End Set
    End Property
    Public Property ProjectReference() As String
        Get
            ProjectReference = m_GeneralDataProperties.ProjectReference
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.ProjectReference = Value
        End Set
    End Property
    ''' <summary>
    ''' ProjectLocation and the other text properties through ClientVersion use the same two-line
    ''' forwarding pattern. A new property added here needs a matching member on
    ''' GeneralDataProperties, or it has nowhere to be stored.
    ''' </summary>
    Public Property ProjectLocation() As String
        Get
            ProjectLocation = m_GeneralDataProperties.ProjectLocation
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.ProjectLocation = Value
        End Set
    End Property
    Public Property ItemNumber() As String
        Get
            ' A value made only of spaces, such as "   ", is stored as an empty string after
            ' trimming, not as Nothing, so IsNothing on the value read back is False.
            ItemNumber = m_GeneralDataProperties.ItemNumber
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.ItemNumber = Value
        End Set
    End Property
    Public Property FabricationNumber() As String
        Get
            FabricationNumber = m_GeneralDataProperties.FabricationNumber
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.FabricationNumber = Value
        End Set
    End Property
    Public Property Specifications1() As String
        Get
            Specifications1 = m_GeneralDataProperties.Specifications1
        End Get
        Set(ByVal Value As String)
            ' Writing "Spec B  " here stores "Spec B", while the same text written to
            ' Specifications3 keeps both trailing spaces.
            m_GeneralDataProperties.Specifications1 = Value
        End Set
    End Property
    Public Property Specifications2() As String
        Get
            Specifications2 = m_GeneralDataProperties.Specifications2
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.Specifications2 = Value
        End Set
    End Property
    Public Property DrawingNumber() As String
        Get
            DrawingNumber = m_GeneralDataProperties.DrawingNumber
        End Get
        Set(ByVal Value As String)
            ' DrawingNumber and Revision are stored separately, and nothing here combines them or
            ' checks that one is set when the other is.
            m_GeneralDataProperties.DrawingNumber = Value
        End Set
    End Property
    Public Property Revision() As String
        Get
            Revision = m_GeneralDataProperties.Revision
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.Revision = Value
        End Set
    End Property
    Public Property Note1() As String
        Get
            Note1 = m_GeneralDataProperties.Note1
        End Get
        Set(ByVal Value As String)
            ' Note1 and Note2 are single strings held apart from the Notes array, so writing Note1
            ' does not change Notes(0) or any other entry.
            m_GeneralDataProperties.Note1 = Value
        End Set
    End Property
    Public Property Note2() As String
        Get
            Note2 = m_GeneralDataProperties.Note2
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.Note2 = Value
        End Set
    End Property
    Public Property ClientVersion() As String
        Get
            ClientVersion = m_GeneralDataProperties.ClientVersion
        End Get
        Set(ByVal Value As String)
            m_GeneralDataProperties.ClientVersion = Value
        End Set
    End Property
    ''' <summary>
    ''' Passes the stored array itself, so changing an element of the returned array changes the
    ''' stored notes.
    ''' </summary>
    Public Property Notes() As String()
        Get
            ' With the default array, Notes(7) reads a single space and Notes(8) throws
            ' IndexOutOfRangeException. After a caller assigns a three-element array, Notes(3)
            ' already throws.
            Notes = m_GeneralDataProperties.Notes
        End Get
        Set(ByVal Value As String())
            ' Assigning Nothing stores Nothing, after which any index into the returned value
            ' throws NullReferenceException.
            m_GeneralDataProperties.Notes = Value
        End Set
    End Property

    ''' <summary>
    ''' The ISPData_ members below have empty bodies. Getters return the type default (0, False or
    ''' Nothing) and setters discard the value.
    ''' </summary>
    Private Property ISPData_Angle() As Single Implements _ISPData.Angle
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    ''' <summary>
    ''' This and the other ISPData_ members are declared Private with Implements, so they cannot be
    ''' called on an SPGeneralData variable. They answer only when the object is used through an
    ''' _ISPData reference.
    ''' </summary>
    Private ReadOnly Property ISPData_BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
        Get
        End Get
    End Property
    ''' <summary>
    ''' BellowsDiameter and BellowsThickness read 0, and ISPData_ExpansionBellows below reads False,
    ''' so through _ISPData this object reports no bellows.
    ''' </summary>
    Private Property ISPData_BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_BellowsThickness() As Single Implements _ISPData.BellowsThickness
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    ''' <summary>
    ''' Through _ISPData this always returns Nothing, so callers must not dereference it.
    ''' </summary>
    Private ReadOnly Property ISPData_BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
        Get
        End Get
    End Property
    ''' <summary>
    ''' The channel-side hub length and spigot depth read 0 whatever the shell-side members were
    ''' given, and no member here copies one side to the other.
    ''' </summary>
    Private Property ISPData_ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    ''' <summary>
    ''' The welded joint type strings read Nothing, while ISPData_ShellsideJointType reads 0. Both
    ''' the String and the Short form of the shell-side joint therefore show their defaults.
    ''' </summary>
    Private Property ISPData_ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
        Get
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
    Private Property ISPData_Clearance() As Single Implements _ISPData.Clearance
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    ''' <summary>
    ''' Through _ISPData the component name reads Nothing, so a caller that wants a label for this
    ''' object must allow for Nothing.
    ''' </summary>
    Private Property ISPData_ComponentName() As String Implements _ISPData.ComponentName
        Get
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
    Private Property ISPData_Concentric() As Boolean Implements _ISPData.Concentric
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' CrownRadius, KnuckleRadius and Height read 0 together with the other dimension slots, so any
    ''' geometry built from them through _ISPData has zero size.
    ''' </summary>
    Private Property ISPData_CrownRadius() As Single Implements _ISPData.CrownRadius
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_Density() As Single Implements _ISPData.Density
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_Diameter() As Single Implements _ISPData.Diameter
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    ''' <summary>
    ''' The Short slots here read 0, which may coincide with a real code value, so a 0 from this
    ''' object cannot tell a chosen type from no data.
    ''' </summary>
    Private Property ISPData_DishedHeadType() As Short Implements _ISPData.DishedHeadType
        Get
        End Get
        Set(ByVal Value As Short)
        End Set
    End Property
    ''' <summary>
    ''' ExchangerOrientation reads Nothing through _ISPData, although GeneralDataProperties carries
    ''' an exchanger type in ExchType. The two are not linked.
    ''' </summary>
    Private Property ISPData_ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
        Get
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
    Private Property ISPData_ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Always Nothing through _ISPData.
    ''' </summary>
    Private ReadOnly Property ISPData_ExpansionJointProperties() As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
        Get
        End Get
    End Property
    ''' <summary>
    ''' Always Nothing through _ISPData. Flange data is not held by this class.
    ''' </summary>
    Private ReadOnly Property ISPData_FlangeProperties() As FlangeProperties Implements _ISPData.FlangeProperties
        Get
        End Get
    End Property
    Private Property ISPData_FlatHead() As Boolean Implements _ISPData.FlatHead
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Private Property ISPData_FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_FlatHeadType() As Short Implements _ISPData.FlatHeadType
        Get
        End Get
        Set(ByVal Value As Short)
        End Set
    End Property
    Private Property ISPData_FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    ''' <summary>
    ''' Returns the instance created in Class_Initialize, never Nothing once construction has
    ''' finished.
    ''' </summary>
    Private ReadOnly Property ISPData_GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
        Get
            ' Hands back the field itself. A caller can write iface.GeneralDataProperties.Revision
            ' = "B  " and then read "B" from this object's Revision property.
            ISPData_GeneralDataProperties = m_GeneralDataProperties
        End Get
    End Property
    Private Property ISPData_Height() As Single Implements _ISPData.Height
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    ''' <summary>
    ''' Reads as 0 through _ISPData, and values written are dropped. The same holds for
    ''' VisibleLength and Weight.
    ''' </summary>
    Private Property ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_LargeDiameter() As Single Implements _ISPData.LargeDiameter
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_Length() As Single Implements _ISPData.Length
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_Location() As Single Implements _ISPData.Location
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_NetThickness() As Single Implements _ISPData.NetThickness
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    ''' <summary>
    ''' The nozzle, nozzle pad and nozzle dome members all read Nothing through _ISPData, so a
    ''' caller must test each with Is Nothing before reading from it.
    ''' </summary>
    Private ReadOnly Property ISPData_NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
        Get
        End Get
    End Property
    Private ReadOnly Property ISPData_NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
        Get
        End Get
    End Property
    Private ReadOnly Property ISPData_NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
        Get
        End Get
    End Property
    ''' <summary>
    ''' ProcessProperties, SaddleSupportProperties, TubeProperties and ThermosyphonProperties are
    ''' also read-only here and read Nothing, so there is no setter through which any of them could
    ''' be attached.
    ''' </summary>
    Private ReadOnly Property ISPData_ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
        Get
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing for every PropertyIdentification, and assignments are dropped.
    ''' </summary>
    Private Property ISPData_DataProperty(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
        Get
        End Get
        Set(ByVal Value As Object)
        End Set
    End Property
    ''' <summary>
    ''' ReinforcingPad reads False, which matches the Nothing returned by the nozzle pad member.
    ''' </summary>
    Private Property ISPData_ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    Private ReadOnly Property ISPData_SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
        Get
        End Get
    End Property
    Private Property ISPData_ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
        Get
        End Get
        Set(ByVal Value As Short)
        End Set
    End Property
    Private Property ISPData_ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
        Get
        End Get
        Set(ByVal Value As String)
        End Set
    End Property
    Private Property ISPData_Standout() As Single Implements _ISPData.Standout
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private ReadOnly Property ISPData_ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
        Get
        End Get
    End Property
    Private Property ISPData_Thickness() As Single Implements _ISPData.Thickness
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private ReadOnly Property ISPData_TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
        Get
        End Get
    End Property
    ''' <summary>
    ''' UnsupportedLength, NetThickness and Thickness read 0. A ratio such as length over thickness
    ''' computed through _ISPData would divide by 0 and, with Single values, give Infinity or NaN.
    ''' </summary>
    Private Property ISPData_UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_VisibleLength() As Single Implements _ISPData.VisibleLength
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_Weight() As Single Implements _ISPData.Weight
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property
    Private Property ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
        Get
        End Get
        Set(ByVal Value As Short)
        End Set
    End Property
    ''' <summary>
    ''' Each _ISPData member needs exactly one Implements clause in this class. Adding a member to
    ''' the interface therefore requires a new ISPData_ member here as well.
    ''' </summary>
    Private Property ISPData_Width() As Single Implements _ISPData.Width
        Get
        End Get
        Set(ByVal Value As Single)
        End Set
    End Property

    ''' <summary>
    ''' Forwards to a setter that stores the value untrimmed, unlike the properties above.
    ''' ClientProgram and ExchType behave the same way.
    ''' </summary>
    Public Property Specifications3() As String
        Get
            ' Reads the untrimmed value, so "Rev 2  " written here reads back with its two
            ' trailing spaces.
            Specifications3 = m_GeneralDataProperties.Specifications3
        End Get
        Set(ByVal Value As String)
            ' The inner setter stores Value as it is, so Nothing stays Nothing and "   " stays
            ' three spaces. By contrast, ItemNumber turns "   " into an empty string.
            m_GeneralDataProperties.Specifications3 = Value
        End Set
    End Property
    Public Property ClientProgram() As String
        Get
            ClientProgram = m_GeneralDataProperties.ClientProgram
        End Get
        Set(ByVal Value As String)
            ' ClientProgram passes through unchanged in both directions, with no trimming or
            ' validation at either level.
            m_GeneralDataProperties.ClientProgram = Value
        End Set
    End Property
    Public Property ExchType() As String
        Get
            ExchType = m_GeneralDataProperties.ExchType
        End Get
        Set(ByVal Value As String)
            ' ExchType is kept as given, so comparisons against it are sensitive to any trailing
            ' spaces the writer included.
            m_GeneralDataProperties.ExchType = Value
        End Set
    End Property

    ''' <summary>
    ''' Must run before any property is touched. Until m_GeneralDataProperties is assigned, every
    ''' forwarding property throws NullReferenceException.
    ''' </summary>
    Private Sub Class_Initialize()
        ' The new object's field initializer builds its own eight-entry notes array. Two
        ' SPGeneralData objects therefore never share Notes unless a caller assigns the same array
        ' to both.
        m_GeneralDataProperties = New GeneralDataProperties()
    End Sub
    ''' <summary>
    ''' This is the only constructor shown, so every instance gets its data object here. A caller
    ''' never needs to call Class_Initialize itself, and cannot, because it is Private.
    ''' </summary>
    Public Sub New()
        ' Object's constructor runs first. At this point m_GeneralDataProperties is still Nothing,
        ' and it is filled on the next line.
        MyBase.New()
        ' Any further constructor must call this too, or the instance is left without its data
        ' object.
        Class_Initialize()
    End Sub
End Class
