''' <summary>
''' Holds a job's free-text header data as string properties, and each property reads and writes its
''' own private field directly. Most setters strip trailing spaces with RTrim before storing.
''' Specifications3, ClientProgram, ExchType and Notes keep the value exactly as given. No property
''' depends on another, so they can be set in any order.
''' </summary>
<System.Runtime.InteropServices.ProgId("GeneralDataProperties_NET.GeneralDataProperties")> Public Class GeneralDataProperties

    ''' <summary>
    ''' Fields without an initializer start as Nothing, so a getter returns Nothing until its setter
    ''' has been called.
    ''' </summary>
    Private m_Customer As String
    Private m_PONumber As String
    Private m_ProjectReference As String
    Private m_ProjectLocation As String
    Private m_ItemNumber As String
    Private m_FabricationNumber As String
    Private m_Specifications1 As String
    Private m_Specifications2 As String
    Private m_Specifications3 As String
    Private m_DrawingNumber As String
    Private m_Revision As String
    Private m_Note1 As String
    Private m_Note2 As String
    Private m_ClientVersion As String
    Private m_ClientProgram As String 'Used to store ClientProgram
    Private m_ExchType As String 'Used to store Client Exchanger Type
    ''' <summary>
    ''' Starts as eight entries of one space each, so Notes returns an array of length 8 before any
    ''' assignment. The setter can replace it with an array of any length.
    ''' </summary>
    Private m_Notes() As String = {" ", " ", " ", " ", " ", " ", " ", " "}

    Public Property Customer() As String
        Get
            Customer = m_Customer
        End Get
        Set(ByVal Value As String)

            ' RTrim removes only trailing spaces, so "  ABC  " is stored as "  ABC" and the
            ' leading spaces survive; every setter here that calls RTrim follows the same rule.
            m_Customer = RTrim(Value)

        End Set
    End Property
    Public Property PONumber() As String
        Get
            PONumber = m_PONumber
        End Get
        Set(ByVal Value As String)

            m_PONumber = RTrim(Value)

        End Set
    End Property
    Public Property ProjectReference() As String
        Get
            ProjectReference = m_ProjectReference
        End Get
        Set(ByVal Value As String)

            m_ProjectReference = RTrim(Value)

        End Set
    End Property
    Public Property ProjectLocation() As String
        Get
            ProjectLocation = m_ProjectLocation
        End Get
        Set(ByVal Value As String)

            m_ProjectLocation = RTrim(Value)

        End Set
    End Property
    Public Property ItemNumber() As String
        Get
            ItemNumber = m_ItemNumber
        End Get
        Set(ByVal Value As String)

            m_ItemNumber = RTrim(Value)

        End Set
    End Property
    Public Property FabricationNumber() As String
        Get
            FabricationNumber = m_FabricationNumber
        End Get
        Set(ByVal Value As String)

            m_FabricationNumber = RTrim(Value)

        End Set
    End Property
    Public Property Specifications1() As String
        Get
            Specifications1 = m_Specifications1
        End Get
        Set(ByVal Value As String)
            m_Specifications1 = RTrim(Value)
        End Set
    End Property
    Public Property Specifications2() As String
        Get
            Specifications2 = m_Specifications2
        End Get
        Set(ByVal Value As String)
            m_Specifications2 = RTrim(Value)
        End Set
    End Property
    Public Property DrawingNumber() As String
        Get
            DrawingNumber = m_DrawingNumber
        End Get
        Set(ByVal Value As String)
            m_DrawingNumber = RTrim(Value)
        End Set
    End Property
    Public Property Revision() As String
        Get
            Revision = m_Revision
        End Get
        Set(ByVal Value As String)
            m_Revision = RTrim(Value)
        End Set
    End Property
    Public Property Note1() As String
        Get
            Note1 = m_Note1
        End Get
        Set(ByVal Value As String)
            m_Note1 = RTrim(Value)
        End Set
    End Property
    Public Property Note2() As String
        Get
            Note2 = m_Note2
        End Get
        Set(ByVal Value As String)
            m_Note2 = RTrim(Value)
        End Set
    End Property
    Public Property ClientVersion() As String
        Get
            ClientVersion = m_ClientVersion
        End Get
        Set(ByVal Value As String)
            m_ClientVersion = RTrim(Value)
        End Set
    End Property


    Public Property Specifications3() As String
        Get
            Specifications3 = m_Specifications3
        End Get
        Set(ByVal Value As String)
            ' Stored without RTrim, unlike Specifications1 and Specifications2, so "X  " reads
            ' back as "X  " with its trailing spaces kept.
            m_Specifications3 = Value
        End Set
    End Property


    Public Property ClientProgram() As String
        Get
            ClientProgram = m_ClientProgram
        End Get
        Set(ByVal value As String)
            ' ClientProgram and ExchType are likewise stored untrimmed.
            m_ClientProgram = value
        End Set
    End Property

    Public Property ExchType() As String
        Get
            ExchType = m_ExchType
        End Get
        Set(ByVal value As String)
            m_ExchType = value
        End Set
    End Property

    Public Property Notes() As String()
        Get
            ' Arrays are reference types, so the getter hands out the field's own array and the
            ' setter keeps the caller's array. Writing Notes(0) through the returned array changes
            ' the stored notes, and later changes to an array passed in show up here too.
            Notes = m_Notes
        End Get
        Set(ByVal Value As String())
            m_Notes = Value
        End Set
    End Property


End Class
