''' <summary>
''' All members have empty bodies. Getters return 0, False or Nothing, and setters discard the
''' value, so reading back a value just set gives the default.
''' </summary>
<System.Runtime.InteropServices.ProgId("ISPData_NET.ISPData")> Public Class ISPData

    Implements _ISPData

    ''' <summary>
    ''' Implements binds this public property to the Diameter slot of _ISPData, so the same empty
    ''' getter answers whether the caller holds an ISPData or an _ISPData reference. A Single that
    ''' reads 0 gives Infinity or NaN, not an exception, if it is later used as a divisor.
    ''' </summary>
    Public Property Diameter() As Single Implements _ISPData.Diameter
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' Width, like every member here, is Public as well as an interface implementation.
    ''' SPGeneralData implements the same slots through private ISPData_ members that only an
    ''' _ISPData reference can reach.
    ''' </summary>
    Public Property Width() As Single Implements _ISPData.Width
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' Density reads 0 after any assignment, so a mass computed as volume times this value comes
    ''' out as 0 rather than failing.
    ''' </summary>
    Public Property Density() As Single Implements _ISPData.Density
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property


    ''' <summary>
    ''' ShellsideHubLength and ChannelsideHubLength are separate slots with no link between them.
    ''' Writing one leaves the other at 0, and both stay at 0 in any case.
    ''' </summary>
    Public Property ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' ExpansionBellows reads False, which agrees with BellowsDiameter and BellowsThickness both
    ''' reading 0. A caller that checks the flag first therefore gets a consistent no-bellows
    ''' answer.
    ''' </summary>
    Public Property ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property
    Public Property BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property BellowsThickness() As Single Implements _ISPData.BellowsThickness
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' A Short holds -32768 to 32767, so the setter receives a value already in that range. It then
    ''' drops the value, and the getter returns 0 in every case.
    ''' </summary>
    Public Property ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
        Get
            
        End Get
        Set(ByVal Value As Short)
            
        End Set
    End Property


    Public Property Thickness() As Single Implements _ISPData.Thickness
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property Length() As Single Implements _ISPData.Length
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property CrownRadius() As Single Implements _ISPData.CrownRadius
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property Height() As Single Implements _ISPData.Height
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' DishedHeadType, FlatHeadType, ShellsideJointType and WeldedTo are all Short codes whose
    ''' meanings are not defined here. Each reads 0, so a 0 must be treated as a possible default
    ''' and not only as a chosen code.
    ''' </summary>
    Public Property DishedHeadType() As Short Implements _ISPData.DishedHeadType
        Get
            
        End Get
        Set(ByVal Value As Short)
            
        End Set
    End Property
    ''' <summary>
    ''' FlatHead reads False even after True is written. FlatHeadType, FlatHeadWidth and
    ''' FlatHeadSetInDistance read 0, so they are never paired with a True flag.
    ''' </summary>
    Public Property FlatHead() As Boolean Implements _ISPData.FlatHead
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property
    Public Property Angle() As Single Implements _ISPData.Angle
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' Concentric reads False after any write, and LargeDiameter below reads 0, so the pair never
    ''' describes a nonzero large end.
    ''' </summary>
    Public Property Concentric() As Boolean Implements _ISPData.Concentric
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property
    Public Property LargeDiameter() As Single Implements _ISPData.LargeDiameter
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property FlatHeadType() As Short Implements _ISPData.FlatHeadType
        Get
            
        End Get
        Set(ByVal Value As Short)
            
        End Set
    End Property
    Public Property FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property WeldedTo() As Short Implements _ISPData.WeldedTo
        Get
            
        End Get
        Set(ByVal Value As Short)
            
        End Set
    End Property


    ''' <summary>
    ''' Location and Standout are plain Single slots. A negative or NaN value is accepted by the
    ''' setter signature and, like any other value, leaves the getter at 0.
    ''' </summary>
    Public Property Location() As Single Implements _ISPData.Location
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property


    Public Property Standout() As Single Implements _ISPData.Standout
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
    ''' Being ReadOnly, this property gives neither ISPData nor _ISPData a way to attach baffle
    ''' data. A chained read such as BaffleProperties followed by a member access throws
    ''' NullReferenceException.
    ''' </summary>
    Public ReadOnly Property BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
        Get
            
        End Get

    End Property
    ''' <summary>
    ''' SaddleSupportProperties, TubeProperties and ProcessProperties below follow the same pattern:
    ''' no setter and a Nothing result. Test each with Is Nothing before use.
    ''' </summary>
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
    ''' <summary>
    ''' ExchangerOrientation reads Nothing, not an empty string. The VB = operator treats Nothing
    ''' and "" as equal, but calling an instance member such as Length on the result throws.
    ''' </summary>
    Public Property ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
        Get
            
        End Get
        Set(ByVal Value As String)
            
        End Set
    End Property
    Public Property Clearance() As Single Implements _ISPData.Clearance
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
    ''' <summary>
    ''' NozzleProperties, NozzlePadProperties and NozzleDomeProperties each read Nothing, so no
    ''' nozzle data can be reached through this class.
    ''' </summary>
    Public ReadOnly Property NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
        Get
            
        End Get
    End Property
    ''' <summary>
    ''' ComponentName reads Nothing whatever name was assigned, so a lookup that keys components by
    ''' this name gets no usable key here.
    ''' </summary>
    Public Property ComponentName() As String Implements _ISPData.ComponentName
        Get
            
        End Get
        Set(ByVal Value As String)
            
        End Set
    End Property
    Public ReadOnly Property NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
        Get
            
        End Get
    End Property
    ''' <summary>
    ''' ReinforcingPad reads False, which is consistent with NozzlePadProperties reading Nothing.
    ''' </summary>
    Public Property ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
        Get
            
        End Get
        Set(ByVal Value As Boolean)
            
        End Set
    End Property
    Public Property NetThickness() As Single Implements _ISPData.NetThickness
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    Public Property UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
        Get
            
        End Get
        Set(ByVal Value As Single)
            
        End Set
    End Property
    ''' <summary>
    ''' The shell-side joint appears twice, as the String ShellsideWeldedJointType and the Short
    ''' ShellsideJointType. Both read their defaults, so neither can be used to cross-check the
    ''' other.
    ''' </summary>
    Public Property ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
        Get
            
        End Get
        Set(ByVal Value As String)
            
        End Set
    End Property
    Public Property ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
        Get
            
        End Get
        Set(ByVal Value As String)
            
        End Set
    End Property
    Public Property ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
        Get
           
        End Get
        Set(ByVal Value As Single)
           
        End Set
    End Property
    Public Property ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
        Get
           
        End Get
        Set(ByVal Value As Single)
           
        End Set
    End Property
    ''' <summary>
    ''' The spigot depths, like the hub lengths, come as shell-side and channel-side pairs that are
    ''' independent of each other and both read 0.
    ''' </summary>
    Public Property ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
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
    ''' <summary>
    ''' ThermosyphonProperties, ExpansionJointProperties and BeltProperties are read-only and return
    ''' Nothing. This matches the private members that SPGeneralData uses for the same slots.
    ''' </summary>
    Public ReadOnly Property ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
        Get
           
        End Get
    End Property
    ''' <summary>
    ''' PropertyIdentification is ignored. Every key reads Nothing and every write is dropped.
    ''' </summary>
    Public Property DataProperty(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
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
