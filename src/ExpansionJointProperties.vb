' Holds nine expansion-joint values as plain get/set properties backed by private fields, with no
' checks or conversion. SPExpansionJoint keeps one instance. It stores its length values here
' divided by 1000 and reads them back multiplied by 1000, so the lengths held here are a
' thousandth of what that class exposes. It passes JointType and NumberOfConvolutions through
' unchanged, and it hands out this same instance through its _ISPData accessor.
Imports System.Runtime.InteropServices
Imports System
Imports System.Math

''' <summary>
''' The ProgId attribute gives the class a fixed COM name, so any COM client that creates it by that
''' string depends on the name staying the same.
''' </summary>
<ProgId("ExpansionJointProperties_NET.ExpansionJointProperties")>
Public Class ExpansionJointProperties
    ''' <summary>
    ''' JointType and NumberOfConvolutions are whole numbers; the Single fields hold the scaled
    ''' lengths.
    ''' </summary>
    Private m_JointType As Integer
    Private m_Location As Single
    Private m_OutsideDiameter As Single
    Private m_Width As Single
    Private m_NumberOfConvolutions As Integer
    Private m_OuterRadius As Single
    Private m_InnerRadius As Single
    Private m_Thickness As Single
    Private m_OuterCylinderThickness As Single

    Public Property JointType As Integer
        Get
            ' Assigning to the property name sets the getter's return value, as in a VB function.
            JointType = m_JointType
        End Get
        Set(value As Integer)
            m_JointType = value
        End Set
    End Property

    Public Property Location As Single
        Get
            Location = m_Location
        End Get
        Set(value As Single)
            m_Location = value
        End Set
    End Property

    Public Property OutsideDiameter As Single
        Get
            OutsideDiameter = m_OutsideDiameter
        End Get
        Set(value As Single)
            m_OutsideDiameter = value
        End Set
    End Property

    Public Property Width As Single
        Get
            Width = m_Width
        End Get
        Set(value As Single)
            m_Width = value
        End Set
    End Property

    Public Property NumberOfConvolutions As Integer
        Get
            NumberOfConvolutions = m_NumberOfConvolutions
        End Get
        Set(value As Integer)
            m_NumberOfConvolutions = value
        End Set
    End Property

    Public Property OuterRadius As Single
        Get
            OuterRadius = m_OuterRadius
        End Get
        Set(value As Single)
            m_OuterRadius = value
        End Set
    End Property

    Public Property InnerRadius As Single
        Get
            InnerRadius = m_InnerRadius
        End Get
        Set(value As Single)
            m_InnerRadius = value
        End Set
    End Property

    Public Property Thickness As Single
        Get
            Thickness = m_Thickness
        End Get
        Set(value As Single)
            m_Thickness = value
        End Set
    End Property

    Public Property OuterCylinderThickness As Single
        Get
            OuterCylinderThickness = m_OuterCylinderThickness
        End Get
        Set(value As Single)
            m_OuterCylinderThickness = value
        End Set
    End Property
End Class
