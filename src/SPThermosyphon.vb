''' <summary>
''' Carries only the three thermosyphon heights. Every other _ISPData member is private with empty
''' accessors, so through the interface it reads 0, False or Nothing and drops any write.
''' </summary>
Friend Class SPThermosyphon

    Implements _ISPData

    ''' <summary>
    ''' The only state the class keeps. It is assigned once in Class_Initialize and never replaced.
    ''' So the object handed out through _ISPData.ThermosyphonProperties stays the one behind the
    ''' public heights for the life of this instance.
    ''' </summary>
    Private m_ThermosyphonProperties As ThermosyphonProperties

    ''' <summary>
    ''' Called from New so m_ThermosyphonProperties exists before any height is read or written. The
    ''' heights would throw NullReferenceException without it.
    ''' </summary>
    Private Sub Class_Initialize()

        ' Each SPThermosyphon gets its own ThermosyphonProperties, so two instances never share
        ' heights. The starting heights are whatever that type's constructor leaves, multiplied by
        ' 1000 when read through the public members.
        m_ThermosyphonProperties = New ThermosyphonProperties

    End Sub

    ''' <summary>
    ''' This is the sole constructor, so every instance passes through Class_Initialize.
    ''' </summary>
    Public Sub New()
        ' Any setup added to New that reads or writes the heights has to come after this call.
        Class_Initialize()
    End Sub

    '----------------------
    'Field Protection
    '----------------------
    Private Property ComponentName() As String Implements _ISPData.ComponentName
        Get

        End Get
        Set(ByVal value As String)

        End Set
    End Property
    ''' <summary>
    ''' Private implementing members such as this are reachable only through a reference typed as
    ''' _ISPData. Code holding an SPThermosyphon reference cannot call them by these names.
    ''' </summary>
    Private Property ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
        Get

        End Get
        Set(ByVal value As String)

        End Set
    End Property
    ''' <summary>
    ''' The setter body is empty but does not throw, so a caller writing a joint type through the
    ''' interface gets no signal that nothing was kept.
    ''' </summary>
    Private Property ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
        Get

        End Get
        Set(ByVal value As String)

        End Set
    End Property
    Private Property ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
        Get

        End Get
        Set(ByVal value As String)

        End Set
    End Property

#Region "Really used for drawing (may not be comprehensive)"

    ''' <summary>
    ''' Apart from the three heights, members in this region have empty accessors like the rest.
    ''' </summary>
    Private Property NetThickness() As Single Implements _ISPData.NetThickness
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    ''' <summary>
    ''' Weight is not derived from m_ThermosyphonProperties, and neither is any other numeric member
    ''' apart from the three heights, so setting heights never changes what these return.
    ''' </summary>
    Private Property Weight() As Single Implements _ISPData.Weight
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property Width() As Single Implements _ISPData.Width
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property Angle() As Single Implements _ISPData.Angle
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property BellowsThickness() As Single Implements _ISPData.BellowsThickness
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property Clearance() As Single Implements _ISPData.Clearance
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property CrownRadius() As Single Implements _ISPData.CrownRadius
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property Density() As Single Implements _ISPData.Density
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property Diameter() As Single Implements _ISPData.Diameter
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    ''' <summary>
    ''' For this class, a caller branching on this head-type code through the interface always lands
    ''' on the 0 case.
    ''' </summary>
    Private Property DishedHeadType() As Short Implements _ISPData.DishedHeadType
        Get

        End Get
        Set(ByVal value As Short)

        End Set
    End Property
    Private Property ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Private Property FlatHead() As Boolean Implements _ISPData.FlatHead
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Private Property FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property FlatHeadType() As Short Implements _ISPData.FlatHeadType
        Get

        End Get
        Set(ByVal value As Short)

        End Set
    End Property
    Private Property FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property Concentric() As Boolean Implements _ISPData.Concentric
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' This Height is a separate interface member from the three thermosyphon heights and is not
    ''' mapped to any of them. Code needing a thermosyphon height must cast to SPThermosyphon and
    ''' use the public properties.
    ''' </summary>
    Private Property Height() As Single Implements _ISPData.Height
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property InternalVolume() As Single Implements _ISPData.InternalVolume
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property LargeDiameter() As Single Implements _ISPData.LargeDiameter
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property Length() As Single Implements _ISPData.Length
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    ''' <summary>
    ''' The public heights are 1000 times the stored ones: setting 2500 stores 2.5 and reads back as
    ''' 2500, up to Single rounding. The drawing routines read these public values, while
    ''' ThermosyphonProperties through _ISPData gives the stored ones.
    ''' </summary>
    Public Property HeightOfVapourReturnToColumn() As Single
        Get
            ' The stored value is scaled up on every read and nothing is cached. A write made on
            ' the object returned by _ISPData.ThermosyphonProperties therefore shows here at once;
            ' for example, stored 1.2 reads as 1200.
            HeightOfVapourReturnToColumn = m_ThermosyphonProperties.HeightOfVapourReturnToColumn * 1000
        End Get
        Set(ByVal Value As Single)
            ' Dividing by 1000 keeps sign and zero: -500 stores -0.5 and 0 stores 0. No range
            ' check is made, so any Single value is accepted as given.
            m_ThermosyphonProperties.HeightOfVapourReturnToColumn = Value / 1000
        End Set

    End Property
    Public Property HeightOfLiquidSurfaceInColumn() As Single
        Get
            ' This uses the same factor as the vapour-return height. The three heights are stored
            ' independently, so setting one leaves the other two unchanged.
            HeightOfLiquidSurfaceInColumn = m_ThermosyphonProperties.HeightOfLiquidSurfaceInColumn * 1000
        End Get
        Set(ByVal Value As Single)
            ' For example, setting 3750 stores 3.75, and ThermosyphonProperties read through
            ' _ISPData then gives 3.75 for this height.
            m_ThermosyphonProperties.HeightOfLiquidSurfaceInColumn = Value / 1000
        End Set

    End Property
    Public Property HeightOfExchangerInlet() As Single
        Get
            ' No ordering between the three heights is enforced, such as the inlet lying below the
            ' liquid surface. Any combination of values is stored and returned as given.
            HeightOfExchangerInlet = m_ThermosyphonProperties.HeightOfExchangerInlet * 1000
        End Get
        Set(ByVal Value As Single)
            ' For example, setting 800 stores 0.8, and writing 0.8 directly through the interface
            ' object reads back here as 800.
            m_ThermosyphonProperties.HeightOfExchangerInlet = Value / 1000
        End Set

    End Property
    ''' <summary>
    ''' Location sits among the height members but is unconnected to the stored thermosyphon data,
    ''' like the other interface members.
    ''' </summary>
    Private Property Location() As Single Implements _ISPData.Location
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
        Get

        End Get
        Set(ByVal value As Short)

        End Set
    End Property
    Private Property Standout() As Single Implements _ISPData.Standout
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property Thickness() As Single Implements _ISPData.Thickness
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property VisibleLength() As Single Implements _ISPData.VisibleLength
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    ''' <summary>
    ''' A code written here is dropped, so WeldedTo read through the interface gives 0 whatever was
    ''' set.
    ''' </summary>
    Private Property WeldedTo() As Short Implements _ISPData.WeldedTo
        Get

        End Get
        Set(ByVal value As Short)

        End Set
    End Property

    ''' <summary>
    ''' The shellside and channelside hub and spigot members are independent empty accessors, so
    ''' neither side mirrors values from the other.
    ''' </summary>
    Private Property ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
#End Region

#Region "Not Used at Present"
    ''' <summary>
    ''' These return Nothing; only the ThermosyphonProperties member below returns an object.
    ''' </summary>
    Private ReadOnly Property FlangeProperties() As FlangeProperties Implements _ISPData.FlangeProperties
        Get

        End Get
    End Property

    ''' <summary>
    ''' Code that dereferences any of these results without a Nothing check throws
    ''' NullReferenceException when handed an SPThermosyphon.
    ''' </summary>
    Private ReadOnly Property TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
        Get

        End Get
    End Property

    Private ReadOnly Property ExpansionJointProperties() As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
        Get

        End Get
    End Property
    Private ReadOnly Property SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
        Get

        End Get
    End Property
    Private ReadOnly Property ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
        Get

        End Get
    End Property
    Private ReadOnly Property BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
        Get

        End Get
    End Property
    Private ReadOnly Property BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
        Get

        End Get
    End Property
    Private ReadOnly Property NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
        Get

        End Get
    End Property
    Private ReadOnly Property GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
        Get

        End Get
    End Property

    Private ReadOnly Property NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
        Get

        End Get
    End Property

    Private ReadOnly Property NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
        Get

        End Get
    End Property
    ''' <summary>
    ''' Unlike its neighbours in this region, this member is a read-write Boolean. It reads False
    ''' and discards writes.
    ''' </summary>
    Private Property ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Returns the held instance itself, so values written through it show up in the public heights
    ''' multiplied by 1000.
    ''' </summary>
    Private ReadOnly Property Thermosyphon() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
        Get
            ' The field is set in the constructor and never reassigned. This member therefore
            ' never returns Nothing, unlike the other properties members in this region.
            Thermosyphon = m_ThermosyphonProperties
        End Get
    End Property


#End Region

    ''' <summary>
    ''' The Item member ignores the identification string: reads return Nothing and writes are
    ''' dropped.
    ''' </summary>
    Private Property GetPropertyByIdentification(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
        Get

        End Get
        Set(ByVal value As Object)

        End Set
    End Property

End Class
