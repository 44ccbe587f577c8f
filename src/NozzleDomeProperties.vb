''' <summary>
''' Holds the dimensions of a nozzle dome as a property bag with a COM ProgId. It stores an integer
''' dome type code and single-precision sizes for the outer shell, cone, dish, knuckle, skirt and
''' pad. Every property stores and returns its value unchanged. No setter checks ranges or updates
''' another field, so keeping related values consistent, such as cone diameter, angle and length, is
''' left to the caller. Every field reads as zero until it is set.
''' </summary>
<System.Runtime.InteropServices.ProgId("NozzleDomeProperties_NET.NozzleDomeProperties")>
Public Class NozzleDomeProperties


    ''' <summary>
    ''' Integer code for the kind of dome. Any Integer is accepted, and nothing in this class reads
    ''' it to choose which of the other dimensions apply.
    ''' </summary>
    Private m_DomeType As Integer
    Private m_OutsideDiameter As Single
    Private m_CylinderLength As Single
    Private m_Thickness As Single
    Private m_ConeSmallDiameter As Single
    ''' <summary>
    ''' Stored independently of the cone length and small diameter, so changing one never
    ''' recalculates the others.
    ''' </summary>
    Private m_ConeAngle As Single
    Private m_ConeLength As Single
    Private m_DishRadius As Single
    Private m_KnuckleRadius As Single
    Private m_SkirtLength As Single
    ''' <summary>
    ''' These pad dimensions are kept here in their own fields, separate from the reinforcing pad
    ''' values held by the pad property class.
    ''' </summary>
    Private m_PadThickness As Single
    Private m_PadDiameter As Single

    ''' <summary>
    ''' The getter assigns to the property name, an older VB form that returns the stored field
    ''' exactly as the setter left it.
    ''' </summary>
    Public Property DomeType() As Integer
        Get
            DomeType = m_DomeType
        End Get
        Set(ByVal Value As Integer)
            m_DomeType = Value
        End Set
    End Property

    Public Property OutsideDiameter() As Single
        Get
            OutsideDiameter = m_OutsideDiameter
        End Get
        Set(ByVal Value As Single)
            m_OutsideDiameter = Value
        End Set
    End Property

    Public Property CylinderLength() As Single
        Get
            CylinderLength = m_CylinderLength
        End Get
        Set(ByVal Value As Single)
            m_CylinderLength = Value
        End Set
    End Property

    Public Property Thickness() As Single
        Get
            Thickness = m_Thickness
        End Get
        Set(ByVal Value As Single)
            m_Thickness = Value
        End Set
    End Property

    Public Property ConeSmallDiameter() As Single
        Get
            ConeSmallDiameter = m_ConeSmallDiameter
        End Get
        Set(ByVal Value As Single)
            m_ConeSmallDiameter = Value
        End Set
    End Property

    Public Property ConeAngle() As Single
        Get
            ConeAngle = m_ConeAngle
        End Get
        Set(ByVal Value As Single)
            m_ConeAngle = Value
        End Set
    End Property

    Public Property ConeLength() As Single
        Get
            ConeLength = m_ConeLength
        End Get
        Set(ByVal Value As Single)
            m_ConeLength = Value
        End Set
    End Property

    Public Property DishRadius() As Single
        Get
            DishRadius = m_DishRadius
        End Get
        Set(ByVal Value As Single)
            m_DishRadius = Value
        End Set
    End Property

    Public Property KnuckleRadius() As Single
        Get
            KnuckleRadius = m_KnuckleRadius
        End Get
        Set(ByVal Value As Single)
            m_KnuckleRadius = Value
        End Set
    End Property

    Public Property SkirtLength() As Single
        Get
            SkirtLength = m_SkirtLength
        End Get
        Set(ByVal Value As Single)
            m_SkirtLength = Value
        End Set
    End Property

    Public Property PadThickness() As Single
        Get
            PadThickness = m_PadThickness
        End Get
        Set(ByVal Value As Single)
            m_PadThickness = Value
        End Set
    End Property

    Public Property PadDiameter() As Single
        Get
            PadDiameter = m_PadDiameter
        End Get
        Set(ByVal Value As Single)
            m_PadDiameter = Value
        End Set
    End Property

End Class
