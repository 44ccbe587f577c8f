''' <summary>
''' Holds one table entry: a string value, a free-text description and a flag saying whether unit
''' conversion is needed, which each new instance sets to False through Class_Initialize. Reading
''' DatumValue gives back the stored string unchanged whether or not it parses as a number, and each
''' setter simply overwrites its field.
''' </summary>
<System.Runtime.InteropServices.ProgId("TLGeoTableDatum_NET.TLGeoTableDatum")> _
Public Class TLGeoTableDatum

    Private m_value As String
    Private m_Description As String
    Private m_IsUnitConversionNeeded As Boolean

    Public Property DatumValue() As String
        Get
            If IsNumeric(m_value) Then
                DatumValue = m_value
            Else
                DatumValue = m_value
            End If
        End Get
        Set(ByVal Value As String)
            m_value = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = m_Description
        End Get
        Set(ByVal Value As String)
            m_Description = Value
        End Set
    End Property

    Public Property IsUnitConversionNeeded() As Boolean
        Get
            Return m_IsUnitConversionNeeded
        End Get
        Set(ByVal value As Boolean)
            m_IsUnitConversionNeeded = value
        End Set
    End Property

    Private Sub Class_Initialize()
        m_IsUnitConversionNeeded = False
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

End Class
