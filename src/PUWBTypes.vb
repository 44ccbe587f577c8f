''' <summary>
''' Holds data objects for drawing code: process design conditions for an exchanger, run header
''' details, saddle support dimensions, and three drawable parts that implement _ISPDrawSpecial.
''' SPProcessData wraps one ProcessProperties instance and converts values on the way in and out.
''' Temperatures go through UNITS.Convert_Temp and pressures through the factor from
''' UNITS.fpaCon(23, ...), between unit setting 0 and the setting in DrawSubroutines.Details.Units.
''' Corrosion allowances are scaled by 1000. Each conversion reads the unit setting at call time, so
''' a value written before that setting changes reads back differently afterwards. The other classes
''' store what they are given, except for the few cases noted on their members.
''' </summary>
Friend Class SPProcessData
    Implements _ISPData
    ''' <summary>
    ''' The single backing store for every process value in this class. It holds values in unit
    ''' setting 0, not in the display units. The constructor creates it, and every converting
    ''' property below assumes it is not Nothing.
    ''' </summary>
    Private m_ProcessProperties As ProcessProperties
    ''' <summary>
    ''' True means horizontal and False means vertical. The public Boolean ExchangerOrientation and
    ''' the interface's string ExchangerOrientation both read and write this one field, so they
    ''' always agree.
    ''' </summary>
    Private m_ExchangerOrientation As Boolean

#Region "ProcessProperties ==================================================="
    ''' <summary>
    ''' Shell temperature shown in the current display units, while the stored copy stays in unit
    ''' setting 0.
    ''' </summary>
    Public Property ShellTemperature() As Single
        Get
            ' Converts from setting 0 to the current setting on every read. Changing
            ' DrawSubroutines.Details.Units therefore changes what callers see without touching
            ' the stored number.
            Return (UNITS.Convert_Temp((m_ProcessProperties.ShellTemperature), 0, DrawSubroutines.Details.Units))
        End Get
        Set(ByVal Value As Single)
            ' Applies the inverse conversion before storing. Reading straight after writing gives
            ' the same number, within Single rounding, only if the unit setting does not change
            ' between the two calls.
            m_ProcessProperties.ShellTemperature = UNITS.Convert_Temp(Value, DrawSubroutines.Details.Units, 0)
        End Set
    End Property
    Public Property ShellPressure() As Single
        Get
            ' Multiplies the stored value by the factor for entry 23 at the current unit setting,
            ' and the setter divides by the same factor. Example: if the factor is 2, setting 10
            ' stores 5, and reading then returns 5 × 2 = 10.
            Return (m_ProcessProperties.ShellPressure * UNITS.fpaCon(23, CInt(DrawSubroutines.Details.Units)))
        End Get
        Set(ByVal Value As Single)
            ' This is Single division, so a factor of zero would store infinity or NaN instead of
            ' raising an error.
            m_ProcessProperties.ShellPressure = Value / UNITS.fpaCon(23, CInt(DrawSubroutines.Details.Units))
        End Set
    End Property
    ''' <summary>
    ''' Kept as text with no conversion, trimming or validation, like the other String properties of
    ''' this class.
    ''' </summary>
    Public Property ShellFullVacuum() As String
        Get
            Return m_ProcessProperties.ShellFullVacuum
        End Get
        Set(ByVal Value As String)
            m_ProcessProperties.ShellFullVacuum = Value
        End Set
    End Property
    Public Property ShellCorrosionAllowance() As Single
        Get
            ' Shows the stored value times 1000. Example: a stored 0.003 reads as 3. This scaling
            ' is fixed and does not depend on the unit setting, unlike temperature and pressure.
            Return (m_ProcessProperties.ShellCorrosionAllowance * 1000)
        End Get
        Set(ByVal Value As Single)
            ' The inverse of the getter: setting 3 stores 3 / 1000 = 0.003. Any change to the
            ' factor must be made in both accessors, or values will drift on each round trip.
            m_ProcessProperties.ShellCorrosionAllowance = Value / 1000
        End Set
    End Property
    Public Property ShellTestPressure() As Single
        Get
            ' Uses the same factor as ShellPressure, so design pressure and test pressure on the
            ' shell side are always stored and shown in matching units.
            Return (m_ProcessProperties.ShellTestPressure * UNITS.fpaCon(23, CInt(DrawSubroutines.Details.Units)))
        End Get
        Set(ByVal Value As Single)
            ' Same division as the ShellPressure setter; the two properties share the zero-factor
            ' behaviour as well.
            m_ProcessProperties.ShellTestPressure = Value / UNITS.fpaCon(23, CInt(DrawSubroutines.Details.Units))
        End Set
    End Property
    Public Property ShellRadiography() As String
        Get
            Return m_ProcessProperties.ShellRadiography
        End Get
        Set(ByVal Value As String)
            m_ProcessProperties.ShellRadiography = Value
        End Set
    End Property
    Public Property ShellPWHT() As String
        Get
            Return m_ProcessProperties.ShellPWHT
        End Get
        Set(ByVal Value As String)
            m_ProcessProperties.ShellPWHT = Value
        End Set
    End Property
    ''' <summary>
    ''' Tube-side twin of ShellTemperature with the same two-way conversion. Keep the two in step
    ''' when either conversion changes.
    ''' </summary>
    Public Property TubeTemperature() As Single
        Get
            ' Reads through the same Convert_Temp call as the shell side, from setting 0 to the
            ' current setting.
            Return (UNITS.Convert_Temp((m_ProcessProperties.TubeTemperature), 0, DrawSubroutines.Details.Units))
        End Get
        Set(ByVal Value As Single)
            m_ProcessProperties.TubeTemperature = UNITS.Convert_Temp(Value, DrawSubroutines.Details.Units, 0)
        End Set
    End Property
    Public Property TubePressure() As Single
        Get
            ' Same factor and direction as shell pressure: multiply on read, divide on write.
            Return (m_ProcessProperties.TubePressure * UNITS.fpaCon(23, CInt(DrawSubroutines.Details.Units)))
        End Get
        Set(ByVal Value As Single)
            m_ProcessProperties.TubePressure = Value / UNITS.fpaCon(23, CInt(DrawSubroutines.Details.Units))
        End Set
    End Property
    Public Property TubeFullVacuum() As String
        Get
            Return m_ProcessProperties.TubeFullVacuum
        End Get
        Set(ByVal Value As String)
            m_ProcessProperties.TubeFullVacuum = Value
        End Set
    End Property
    Public Property TubeCorrosionAllowance() As Single
        Get
            ' Same fixed ×1000 scaling as ShellCorrosionAllowance. Example: a stored 0.0015 reads
            ' as 1.5.
            Return (m_ProcessProperties.TubeCorrosionAllowance * 1000)
        End Get
        Set(ByVal Value As Single)
            m_ProcessProperties.TubeCorrosionAllowance = Value / 1000
        End Set
    End Property
    Public Property TubeTestPressure() As Single
        Get
            ' Shares the pressure factor with TubePressure, so the two tube pressures stay in
            ' matching units.
            Return (m_ProcessProperties.TubeTestPressure * UNITS.fpaCon(23, CInt(DrawSubroutines.Details.Units)))
        End Get
        Set(ByVal Value As Single)
            m_ProcessProperties.TubeTestPressure = Value / UNITS.fpaCon(23, CInt(DrawSubroutines.Details.Units))
        End Set
    End Property
    Public Property TubeRadiography() As String
        Get
            Return (m_ProcessProperties.TubeRadiography)
        End Get
        Set(ByVal Value As String)
            m_ProcessProperties.TubeRadiography = Value
        End Set
    End Property
    Public Property TubePWHT() As String
        Get
            Return (m_ProcessProperties.TubePWHT)
        End Get
        Set(ByVal Value As String)
            m_ProcessProperties.TubePWHT = Value
        End Set
    End Property
    ''' <summary>
    ''' DesignCodes and TEMA apply to the exchanger as a whole rather than to one side, and are
    ''' stored as given.
    ''' </summary>
    Public Property DesignCodes() As String
        Get
            Return (m_ProcessProperties.DesignCodes)
        End Get
        Set(ByVal Value As String)
            m_ProcessProperties.DesignCodes = Value
        End Set
    End Property
    Public Property TEMA() As String
        Get
            Return (m_ProcessProperties.TEMA)
        End Get
        Set(ByVal Value As String)
            m_ProcessProperties.TEMA = Value
        End Set
    End Property
#End Region

#Region "_ISPData============================================================"
    ''' <summary>
    ''' The interface members in this region are declared Private. Callers reach them only through a
    ''' reference typed as _ISPData, never through SPProcessData directly.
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
    Private Property _ISPData_BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private Property _ISPData_BellowsThickness() As Single Implements _ISPData.BellowsThickness
        Get

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    Private ReadOnly Property _ISPData_BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
        Get
        End Get
    End Property
    Private Property _ISPData_ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property
    Private Property _ISPData_ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property
    Private Property _ISPData_ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
        Get
        End Get
        Set(ByVal value As String)
        End Set
    End Property
    Private Property _ISPData_Clearance() As Single Implements _ISPData.Clearance
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property
    Private Property _ISPData_ComponentName() As String Implements _ISPData.ComponentName
        Get
        End Get
        Set(ByVal value As String)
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
    Private Property _ISPData_Density() As Single Implements _ISPData.Density
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property

    Private Property _ISPData_Diameter() As Single Implements _ISPData.Diameter
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property
    Private Property _ISPData_DishedHeadType() As Short Implements _ISPData.DishedHeadType
        Get
        End Get
        Set(ByVal value As Short)
        End Set
    End Property
    ''' <summary>
    ''' Turns the Boolean field into text for interface callers: True gives "Horizontal" and False
    ''' gives "Vertical".
    ''' </summary>
    Private Property _ISPData_ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
        Get
            If m_ExchangerOrientation = True Then
                Return "Horizontal"
            Else
                Return "Vertical"
            End If
        End Get
        Set(ByVal Value As String)
            ' Only "Vertical" selects vertical. Every other value, including "Horizontal" or a
            ' misspelling, sets horizontal, so this setter never rejects input.
            If Value = "Vertical" Then
                m_ExchangerOrientation = False
            Else
                m_ExchangerOrientation = True
            End If
        End Set
    End Property
    Private Property _ISPData_ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
        Get
        End Get
        Set(ByVal value As Boolean)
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
    Private Property _ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
        Get
        End Get
        Set(ByVal value As Single)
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
    ''' <summary>
    ''' Returns the stored instance itself, because ProcessProperties is a class. Its values are in
    ''' unit setting 0, without the conversions the public properties above apply. Writes made
    ''' through it change this object's data directly, with no conversion applied.
    ''' </summary>
    Private ReadOnly Property _ISPData_ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
        Get
            Return m_ProcessProperties
        End Get
    End Property

    Private Property _ISPData_Item(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
        Get
        End Get
        Set(ByVal Value As Object)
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
    Private Property _ISPData_ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property
    Private Property _ISPData_ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
        Get
        End Get
        Set(ByVal value As Short)
        End Set
    End Property
    Private Property _ISPData_ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property
    Private Property _ISPData_ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
        Get
        End Get
        Set(ByVal value As String)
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
    Private Property _ISPData_Weight() As Single Implements _ISPData.Weight
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property

    Private Property _ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
        Get
        End Get
        Set(ByVal value As Short)
        End Set
    End Property
    Private Property _ISPData_Width() As Single Implements _ISPData.Width
        Get
        End Get
        Set(ByVal value As Single)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Boolean view of the same field as the interface's string orientation. Setting True here
    ''' makes the interface getter return "Horizontal".
    ''' </summary>
    Public Property ExchangerOrientation() As Boolean
        Get
            Return m_ExchangerOrientation
        End Get
        Set(ByVal Value As Boolean)
            m_ExchangerOrientation = Value
        End Set
    End Property
    ''' <summary>
    ''' Side selection passes straight through to ProcessProperties with no unit conversion.
    ''' </summary>
    Public Property HotSide() As STDrawings.eSPProcessSide
        Get
            Return m_ProcessProperties.HotSide
        End Get
        Set(ByVal Value As STDrawings.eSPProcessSide)
            m_ProcessProperties.HotSide = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates the backing ProcessProperties. Every converting property dereferences
    ''' m_ProcessProperties, so without this call they would throw NullReferenceException on first
    ''' use.
    ''' </summary>
    Private Sub Class_Initialize()
        m_ProcessProperties = New ProcessProperties
    End Sub
    ''' <summary>
    ''' Only forwards to Class_Initialize. Orientation therefore starts as False (vertical), and the
    ''' new ProcessProperties starts with numeric fields at zero and text fields at Nothing.
    ''' </summary>
    Public Sub New()
        Class_Initialize()
    End Sub
End Class

''' <summary>
''' ProgId sets the COM registration name for this class. ProcessProperties stores process
''' conditions exactly as assigned; unit conversion happens only in SPProcessData's wrappers.
''' </summary>
<Runtime.InteropServices.ProgId("ProcessProperties_NET.ProcessProperties")> _
Public Class ProcessProperties
    ''' <summary>
    ''' Shell and tube values live in separate fields, and no property checks one side against the
    ''' other or enforces any range.
    ''' </summary>
    Private m_ShellTemperature As Single
    Private m_ShellPressure As Single
    Private m_ShellFullVacuum As String
    Private m_ShellCorrosionAllowance As Single
    Private m_ShellTestPressure As Single
    Private m_ShellRadiography As String
    Private m_ShellPWHT As String
    Private m_TubeTemperature As Single
    Private m_TubePressure As Single
    Private m_TubeFullVacuum As String
    Private m_TubeCorrosionAllowance As Single
    Private m_TubeTestPressure As Single
    Private m_TubeRadiography As String
    Private m_TubePWHT As String
    Private m_DesignCodes As String
    Private m_TEMA As String
    ''' <summary>
    ''' Starts at the enum member whose value is zero until a caller assigns a side.
    ''' </summary>
    Private m_HotSide As STDrawings.eSPProcessSide

    ''' <summary>
    ''' Calls only the base constructor, so every field keeps its language default until it is
    ''' assigned.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Property TubeTemperature() As Single
        Get
            Return m_TubeTemperature
        End Get
        Set(ByVal Value As Single)
            m_TubeTemperature = Value
        End Set
    End Property
    Public Property TubePressure() As Single
        Get
            Return m_TubePressure
        End Get
        Set(ByVal Value As Single)
            m_TubePressure = Value
        End Set
    End Property
    Public Property TubeFullVacuum() As String
        Get
            Return m_TubeFullVacuum
        End Get
        Set(ByVal Value As String)
            m_TubeFullVacuum = Value
        End Set
    End Property
    Public Property TubeCorrosionAllowance() As Single
        Get
            Return m_TubeCorrosionAllowance
        End Get
        Set(ByVal Value As Single)
            m_TubeCorrosionAllowance = Value
        End Set
    End Property
    Public Property TubeTestPressure() As Single
        Get
            Return m_TubeTestPressure
        End Get
        Set(ByVal Value As Single)
            m_TubeTestPressure = Value
        End Set
    End Property
    Public Property TubeRadiography() As String
        Get
            Return m_TubeRadiography
        End Get
        Set(ByVal Value As String)
            m_TubeRadiography = Value
        End Set
    End Property
    Public Property TubePWHT() As String
        Get
            Return m_TubePWHT
        End Get
        Set(ByVal Value As String)
            m_TubePWHT = Value
        End Set
    End Property
    Public Property ShellTemperature() As Single
        Get
            Return m_ShellTemperature
        End Get
        Set(ByVal Value As Single)
            m_ShellTemperature = Value
        End Set
    End Property
    Public Property ShellPressure() As Single
        Get
            Return m_ShellPressure
        End Get
        Set(ByVal Value As Single)
            m_ShellPressure = Value
        End Set
    End Property
    Public Property ShellFullVacuum() As String
        Get
            Return m_ShellFullVacuum
        End Get
        Set(ByVal Value As String)
            m_ShellFullVacuum = Value
        End Set
    End Property
    Public Property ShellCorrosionAllowance() As Single
        Get
            Return m_ShellCorrosionAllowance
        End Get
        Set(ByVal Value As Single)
            m_ShellCorrosionAllowance = Value
        End Set
    End Property
    Public Property ShellTestPressure() As Single
        Get
            Return m_ShellTestPressure
        End Get
        Set(ByVal Value As Single)
            m_ShellTestPressure = Value
        End Set
    End Property
    Public Property ShellRadiography() As String
        Get
            Return m_ShellRadiography
        End Get
        Set(ByVal Value As String)
            m_ShellRadiography = Value
        End Set
    End Property
    Public Property ShellPWHT() As String
        Get
            Return m_ShellPWHT
        End Get
        Set(ByVal Value As String)
            m_ShellPWHT = Value
        End Set
    End Property
    Public Property DesignCodes() As String
        Get
            Return m_DesignCodes
        End Get
        Set(ByVal Value As String)
            m_DesignCodes = Value
        End Set
    End Property
    Public Property TEMA() As String
        Get
            Return m_TEMA
        End Get
        Set(ByVal Value As String)
            m_TEMA = Value
        End Set
    End Property
    Public Property HotSide() As STDrawings.eSPProcessSide
        Get
            Return m_HotSide
        End Get
        Set(ByVal value As STDrawings.eSPProcessSide)
            m_HotSide = value
        End Set
    End Property
End Class

''' <summary>
''' Holds run header text and two diameters for a drawing. Each value is stored exactly as assigned,
''' with no trimming, unit conversion or range check.
''' </summary>
Friend Class SPRunDetails
    Private m_Title As String
    Private m_Company As String
    Private m_Item As String
    ''' <summary>
    ''' Unlike SPProcessData, these diameters are not passed through any unit conversion when read
    ''' or written.
    ''' </summary>
    Private m_ShellDiam As Single
    Private m_KettleDiam As Single
    Public Property RunTitle() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property
    Public Property CompanyName() As String
        Get
            Return m_Company
        End Get
        Set(ByVal Value As String)
            m_Company = Value
        End Set
    End Property
    Public Property RunItem() As String
        Get
            Return m_Item
        End Get
        Set(ByVal Value As String)
            m_Item = Value
        End Set
    End Property
    Friend Property ShellDiameter() As Single
        Get
            Return m_ShellDiam
        End Get
        Set(ByVal Value As Single)
            m_ShellDiam = Value
        End Set
    End Property
    Friend Property KettleDiameter() As Single
        Get
            Return m_KettleDiam
        End Get
        Set(ByVal Value As Single)
            m_KettleDiam = Value
        End Set
    End Property
End Class

''' <summary>
''' COM-registered holder for saddle support dimensions: wrapper plate, baseplate, web, ribs, bolts
''' and hole positions. Apart from BoltType and SupportType, each property returns exactly what was
''' last assigned.
''' </summary>
<Runtime.InteropServices.ProgId("SaddleSupportProperties_NET.SaddleSupportProperties")> _
Public Class SaddleSupportProperties
    ''' <summary>
    ''' Stored as mEnums.eSupportType but exposed only as a Short through SupportType. Callers
    ''' exchange plain numbers, not enum members.
    ''' </summary>
    Private m_SupportType As mEnums.eSupportType
    Private m_WrapperAngle As Single
    Private m_WrapperCornerRadius As Single
    Private m_WrapperPlate As Boolean
    Private m_WrapperThickness As Single
    Private m_WrapperWidth As Single
    Private m_BaseplateThickness As Single
    Private m_BaseplateWidth As Single
    Private m_BaseplateLength As Single
    Private m_BoltType As String
    Private m_BoltDiameter As Single
    Private m_ContactAngle As Single
    ''' <summary>
    ''' A Short, so negative counts and values above 32767 are not possible. A negative value can
    ''' still be stored, because the setter does not check it.
    ''' </summary>
    Private m_NumberOfBolts As Short
    Private m_WebThickness As Single
    Private m_WebWidth As Single
    Private m_WebLength As Single
    Private m_SupportPosition As Single
    Private m_NumberOfRibs As Short
    Private m_RibThickness As Single
    Private m_RibHeight As Single
    Private m_Angle As Single
    Private m_HoleDiameter As Single
    Private m_HoleLongitudinalLocation As Single
    Private m_HoleTransverseLocation As Single
    Public Property WrapperWidth() As Single
        Get
            Return m_WrapperWidth
        End Get
        Set(ByVal Value As Single)
            m_WrapperWidth = Value
        End Set
    End Property
    Public Property WrapperThickness() As Single
        Get
            Return m_WrapperThickness
        End Get
        Set(ByVal Value As Single)
            m_WrapperThickness = Value
        End Set
    End Property
    Public Property WrapperPlate() As Boolean
        Get
            Return m_WrapperPlate
        End Get
        Set(ByVal Value As Boolean)
            m_WrapperPlate = Value
        End Set
    End Property
    Public Property WrapperCornerRadius() As Single
        Get
            Return m_WrapperCornerRadius
        End Get
        Set(ByVal Value As Single)
            m_WrapperCornerRadius = Value
        End Set
    End Property
    Public Property WrapperAngle() As Single
        Get
            Return m_WrapperAngle
        End Get
        Set(ByVal Value As Single)
            m_WrapperAngle = Value
        End Set
    End Property

    Public Property BaseplateLength() As Single
        Get
            Return m_BaseplateLength
        End Get
        Set(ByVal Value As Single)
            m_BaseplateLength = Value
        End Set
    End Property
    Public Property BaseplateThickness() As Single
        Get
            Return m_BaseplateThickness
        End Get
        Set(ByVal Value As Single)
            m_BaseplateThickness = Value
        End Set
    End Property
    Public Property BaseplateWidth() As Single
        Get
            Return m_BaseplateWidth
        End Get
        Set(ByVal Value As Single)
            m_BaseplateWidth = Value
        End Set
    End Property
    Public Property ContactAngle() As Single
        Get
            Return m_ContactAngle
        End Get
        Set(ByVal Value As Single)
            m_ContactAngle = Value
        End Set
    End Property
    Public Property BoltType() As String
        Get
            Return m_BoltType
        End Get
        Set(ByVal Value As String)
            ' Removes leading and trailing spaces before storing, so the value read back can
            ' differ from the one written. It is the only property in this class that alters its
            ' input.
            m_BoltType = Trim(Value)
        End Set
    End Property
    Public Property NumberOfBolts() As Short
        Get
            Return m_NumberOfBolts
        End Get
        Set(ByVal Value As Short)
            m_NumberOfBolts = Value
        End Set
    End Property
    Public Property WebThickness() As Single
        Get
            Return m_WebThickness
        End Get
        Set(ByVal Value As Single)
            m_WebThickness = Value
        End Set
    End Property
    Public Property BoltDiameter() As Single
        Get
            Return m_BoltDiameter
        End Get
        Set(ByVal Value As Single)
            m_BoltDiameter = Value
        End Set
    End Property
    Public Property SupportPosition() As Single
        Get
            Return m_SupportPosition
        End Get
        Set(ByVal Value As Single)
            m_SupportPosition = Value
        End Set
    End Property
    Public Property RibThickness() As Single
        Get
            Return m_RibThickness
        End Get
        Set(ByVal Value As Single)
            m_RibThickness = Value
        End Set
    End Property
    Public Property NumberOfRibs() As Short
        Get
            Return m_NumberOfRibs
        End Get
        Set(ByVal Value As Short)
            m_NumberOfRibs = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the enum as a Short. The setter's CType does not check that the number matches a
    ''' defined eSupportType member, so any Short value is stored and later returned unchanged.
    ''' </summary>
    Public Property SupportType() As Short
        Get
            ' Assigning to the property name sets the getter's result, with the same effect as
            ' Return.
            SupportType = m_SupportType
        End Get
        Set(ByVal Value As Short)
            m_SupportType = CType(Value, mEnums.eSupportType)
        End Set
    End Property
    Public Property RibHeight() As Single
        Get
            Return m_RibHeight
        End Get
        Set(ByVal Value As Single)
            m_RibHeight = Value
        End Set
    End Property
    Public Property Angle() As Single
        Get
            Return m_Angle
        End Get
        Set(ByVal Value As Single)
            m_Angle = Value
        End Set
    End Property
    Public Property HoleDiameter() As Single
        Get
            ' Same pattern as SupportType: assigning to the property name supplies the result.
            HoleDiameter = m_HoleDiameter
        End Get
        Set(ByVal Value As Single)
            m_HoleDiameter = Value
        End Set
    End Property
    Public Property HoleLongitudinalLocation() As Single
        Get
            Return m_HoleLongitudinalLocation
        End Get
        Set(ByVal Value As Single)
            m_HoleLongitudinalLocation = Value
        End Set
    End Property
    Public Property HoleTransverseLocation() As Single
        Get
            Return m_HoleTransverseLocation
        End Get
        Set(ByVal Value As Single)
            m_HoleTransverseLocation = Value
        End Set
    End Property
    Public Property WebLength() As Single
        Get
            Return m_WebLength
        End Get
        Set(ByVal Value As Single)
            m_WebLength = Value
        End Set
    End Property
    Public Property WebWidth() As Single
        Get
            Return m_WebWidth
        End Get
        Set(ByVal Value As Single)
            m_WebWidth = Value
        End Set
    End Property
End Class
''' <summary>
''' Drawing data for a baffle or support plate: its cut kind, its diameter, two cut values and a
''' baffle type. Highlight state is reached only through _ISPDrawSpecial. The setters here do not
''' check the cut values against the diameter.
''' </summary>
Friend Class SPBaffleSupportPlate
    Implements _ISPDrawSpecial
    Private m_Cut As ATVDB2Exchanger.ExchangerPackage.BaffleCut
    Private m_Diameter As Single
    ''' <summary>
    ''' Holds the value behind Top_RHand_Cut. The property name pairs a top cut with a right-hand
    ''' cut, and Bottom_LHand_Cut mirrors it, so a single pair of fields serves either naming.
    ''' </summary>
    Private m_TopOrRHandCut As Single
    Private m_BottomOrLHand As Single
    Private m_Highlight As Boolean
    Private m_BaffleType As ATVDB2Exchanger.ExchangerPackage.BaffleType

    Public Property Cut() As ATVDB2Exchanger.ExchangerPackage.BaffleCut
        Get
            Return m_Cut
        End Get
        Set(ByVal Value As ATVDB2Exchanger.ExchangerPackage.BaffleCut)
            m_Cut = Value
        End Set
    End Property
    Public Property Diameter() As Single
        Get
            Return m_Diameter
        End Get
        Set(ByVal Value As Single)
            m_Diameter = Value
        End Set
    End Property
    Public Property Top_RHand_Cut() As Single
        Get
            Return m_TopOrRHandCut
        End Get
        Set(ByVal Value As Single)
            m_TopOrRHandCut = Value
        End Set
    End Property
    Public Property Bottom_LHand_Cut() As Single
        Get
            Return m_BottomOrLHand
        End Get
        Set(ByVal Value As Single)
            m_BottomOrLHand = Value
        End Set
    End Property
    ''' <summary>
    ''' FillColour and Filled are private interface members, so only code holding an _ISPDrawSpecial
    ''' reference can reach them.
    ''' </summary>
    Private Property FillColour() As Integer Implements _ISPDrawSpecial.FillColour
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    Private Property Filled() As Boolean Implements _ISPDrawSpecial.Filled
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Highlight is implemented privately and is reached only through _ISPDrawSpecial. Drawing code
    ''' that holds the concrete type cannot see it.
    ''' </summary>
    Private Property Highlight_ISPDrawSpecial() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
            Return m_Highlight
        End Get
        Set(ByVal Value As Boolean)
            m_Highlight = Value
        End Set
    End Property
    Public Property BaffleType() As ATVDB2Exchanger.ExchangerPackage.BaffleType
        Get
            Return m_BaffleType
        End Get
        Set(ByVal Value As ATVDB2Exchanger.ExchangerPackage.BaffleType)
            m_BaffleType = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets highlight off explicitly. This matches the Boolean default, so a new plate always
    ''' starts unhighlighted.
    ''' </summary>
    Private Sub Class_Initialize()
        m_Highlight = False
    End Sub
    Public Sub New()
        Class_Initialize()
    End Sub
End Class
''' <summary>
''' Placement data for a drawable bar: thickness and width, centre coordinates, and a rotation in
''' degrees measured from vertical. The values are stored as given, with no unit conversion.
''' </summary>
Friend Class SPBundleRunner
    Implements _ISPDrawSpecial
    Private m_Thickness As Single
    Private m_Width As Single
    Private m_XCoordCentre As Single
    Private m_YCoordCentre As Single
    ''' <summary>
    ''' Stored in degrees. The code here does no normalisation, so values outside 0–360 are kept as
    ''' given.
    ''' </summary>
    Private m_DegreesFromVertical As Single
    Private m_Highlight As Boolean
    Public Property Thickness() As Single
        Get
            Return m_Thickness
        End Get
        Set(ByVal Value As Single)
            m_Thickness = Value
        End Set
    End Property
    Public Property Width() As Single
        Get
            Return m_Width
        End Get
        Set(ByVal Value As Single)
            m_Width = Value
        End Set
    End Property
    Private Property FillColour() As Integer Implements _ISPDrawSpecial.FillColour
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    Private Property Filled() As Boolean Implements _ISPDrawSpecial.Filled
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' No constructor sets this, so a new runner starts unhighlighted through the Boolean default.
    ''' It changes only through _ISPDrawSpecial.
    ''' </summary>
    Private Property Highlight_ISPDrawSpecial() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
            Return m_Highlight
        End Get
        Set(ByVal Value As Boolean)
            m_Highlight = Value
        End Set
    End Property
    Public Property XCoordCentre() As Single
        Get
            Return m_XCoordCentre
        End Get
        Set(ByVal Value As Single)
            m_XCoordCentre = Value
        End Set
    End Property
    Public Property YCoordCentre() As Single
        Get
            Return m_YCoordCentre
        End Get
        Set(ByVal Value As Single)
            m_YCoordCentre = Value
        End Set
    End Property
    Public Property DegreesFromVertical() As Single
        Get
            Return m_DegreesFromVertical
        End Get
        Set(ByVal Value As Single)
            m_DegreesFromVertical = Value
        End Set
    End Property
End Class
''' <summary>
''' Wraps a single Integer. Nothing here creates, validates or releases the value it stores.
''' </summary>
Friend Class SPFont
    Private m_hFont As Integer

    Public Property hFont() As Integer
        Get
            Return m_hFont
        End Get
        Set(ByVal Value As Integer)
            m_hFont = Value
        End Set
    End Property
End Class
''' <summary>
''' Has the same fields and interface shape as SPBundleRunner but is a separate type, so code that
''' tests the type can tell the two parts apart.
''' </summary>
Friend Class SPLongitudinalBaffle
    Implements _ISPDrawSpecial

    Private m_Thickness As Single
    Private m_Width As Single
    Private m_XCoordCentre As Single
    Private m_YCoordCentre As Single
    ''' <summary>
    ''' Rotation in degrees from vertical, stored as given, as in SPBundleRunner.
    ''' </summary>
    Private m_DegreesFromVertical As Single
    Private m_Highlight As Boolean

    Public Property Thickness() As Single
        Get
            Return m_Thickness
        End Get
        Set(ByVal Value As Single)
            m_Thickness = Value
        End Set
    End Property
    Public Property Width() As Single
        Get
            Return m_Width
        End Get
        Set(ByVal Value As Single)
            m_Width = Value
        End Set
    End Property
    Private Property FillColour() As Integer Implements _ISPDrawSpecial.FillColour
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    Private Property Filled() As Boolean Implements _ISPDrawSpecial.Filled
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Starts False through the Boolean default and is reachable only through _ISPDrawSpecial, as
    ''' in the other two drawable classes.
    ''' </summary>
    Private Property Highlight_ISPDrawSpecial() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
            Return m_Highlight
        End Get
        Set(ByVal Value As Boolean)
            m_Highlight = Value
        End Set
    End Property
    Public Property XCoordCentre() As Single
        Get
            Return m_XCoordCentre
        End Get
        Set(ByVal Value As Single)
            m_XCoordCentre = Value
        End Set
    End Property
    Public Property YCoordCentre() As Single
        Get
            Return m_YCoordCentre
        End Get
        Set(ByVal Value As Single)
            m_YCoordCentre = Value
        End Set
    End Property
    Public Property DegreesFromVertical() As Single
        Get
            Return m_DegreesFromVertical
        End Get
        Set(ByVal Value As Single)
            m_DegreesFromVertical = Value
        End Set
    End Property
End Class
