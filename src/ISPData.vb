''' <summary>
''' All members have empty bodies. Getters return 0, False or Nothing, and setters discard the
''' value, so reading back a value just set gives the default.
''' </summary>
<System.Runtime.InteropServices.ProgId("ISPData_NET.ISPData")> Public Class ISPData

    Implements _ISPData

    ''' <summary>
    ''' Members with no Implements clause are callable only through an ISPData reference, not
    ''' through _ISPData.
    ''' </summary>
    Public Property Diameter() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property Width() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property Density() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property


    Public Property ShellsideHubLength() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property
    Public Property BellowsDiameter() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property BellowsThickness() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property ShellsideJointType() As Short
        Get
            
        End Get
        Set(ByVal Value As Short)
            
        End Set
    End Property


    Public Property Thickness() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property Length() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property CrownRadius() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property KnuckleRadius() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property Height() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property DishedHeadType() As Short
        Get
            
        End Get
        Set(ByVal Value As Short)
            
        End Set
    End Property
    Public Property FlatHead() As Boolean
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property
    Public Property Angle() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property Concentric() As Boolean
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property
    Public Property LargeDiameter() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property FlatHeadType() As Short
        Get
            
        End Get
        Set(ByVal Value As Short)
            
        End Set
    End Property
    Public Property FlatHeadWidth() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property FlatHeadSetInDistance() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property WeldedTo() As Short
        Get
            
        End Get
        Set(ByVal Value As Short)
            
        End Set
    End Property


    Public Property Location() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property


    Public Property Standout() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property


    ''' <summary>
    ''' Part of _ISPData. Reads 0 whatever was assigned.
    ''' </summary>
    Public Property VisibleLength() As Single Implements _ISPData.VisibleLength
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property


    ''' <summary>
    ''' Has no Implements clause, matching SPGeneralData, where the same member is also not tied to
    ''' the interface.
    ''' </summary>
    Public ReadOnly Property BaffleProperties() As BaffleProperties
        Get
            
        End Get

    End Property
    Public ReadOnly Property SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
        Get
            
        End Get
    End Property
    Public ReadOnly Property TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
        Get
            
        End Get
    End Property
    Public ReadOnly Property ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
        Get
            
        End Get
    End Property
    Public Property ExchangerOrientation() As String
        Get
            
        End Get
        Set(ByVal Value As String)
            
        End Set
    End Property
    Public Property Clearance() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing here, whereas SPGeneralData returns its held instance. Code using _ISPData
    ''' must allow for either.
    ''' </summary>
    Public ReadOnly Property GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
        Get

        End Get
    End Property
    ''' <summary>
    ''' Always Nothing, even though FlangeProperties is a concrete class in this library.
    ''' </summary>
    Public ReadOnly Property FlangeProperties() As FlangeProperties Implements _ISPData.FlangeProperties
        Get
            
        End Get
    End Property
    Public ReadOnly Property NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
        Get
            
        End Get
    End Property
    Public Property ComponentName() As String
        Get
            
        End Get
        Set(ByVal Value As String)
            
        End Set
    End Property
    Public ReadOnly Property NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
        Get
            
        End Get
    End Property
    Public Property ReinforcingPad() As Boolean
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property
    Public Property NetThickness() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property UnsupportedLength() As Single
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property ShellsideWeldedJointType() As String
        Get
            
        End Get
        Set(ByVal Value As String)
            
        End Set
    End Property
    Public Property ChannelsideWeldedJointType() As String
        Get
            
        End Get
        Set(ByVal Value As String)
            
        End Set
    End Property
    Public Property ChannelsideHubLength() As Single
        Get
           
        End Get
        Set(ByVal Value As Single)
           
        End Set
    End Property
    Public Property ChannelsideSpigotDepth() As Single
        Get
           
        End Get
        Set(ByVal Value As Single)
           
        End Set
    End Property
    Public Property ShellsideSpigotDepth() As Single
        Get
         
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' Weight and InternalVolume are properties here but functions on ISPComponent. Both read 0 in
    ''' these classes.
    ''' </summary>
    Public Property Weight() As Single Implements _ISPData.Weight
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property InternalVolume() As Single Implements _ISPData.InternalVolume
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public ReadOnly Property ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
        Get
           
        End Get
    End Property
    ''' <summary>
    ''' PropertyIdentification is ignored. Every key reads Nothing and every write is dropped.
    ''' </summary>
    Public Property DataProperty(ByVal PropertyIdentification As String) As Object
        Get
            
        End Get
        Set(ByVal Value As Object)
           
        End Set
    End Property
    Public ReadOnly Property ExpansionJointProperties() As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
        Get
           
        End Get
    End Property
    Public ReadOnly Property BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
        Get
            
        End Get
    End Property
    Public ReadOnly Property NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
        Get
            
        End Get
    End Property



End Class
