''' <summary>
''' Stores a table of error-message strings read and written by two indices through the default
''' property, plus error and message counters and a flag marking whether errors were shown.
''' </summary>
Class SPErrorMessage
#Region "Declarations"

#Region "Private"

    Private m_NoOfErrors As Short
    Private m_NoOfMessages As Short
    ''' <summary>
    ''' Bounds 50 and 2 give indices 0..50 and 0..2; ReadOnly fixes the array, not its elements, and
    ''' the counters are not tied to how many rows are filled.
    ''' </summary>
    Private ReadOnly m_sErrMess(50, 2) As String
    Private m_ErrorShown As Boolean

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Default property, so obj(i, j) works; an index outside those ranges throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Public Property ErrMess(iIndex As Short, jIndex As Short) As String
        Get
            Return m_sErrMess(iIndex, jIndex)

        End Get
        Set(ByVal Value As String)
            m_sErrMess(iIndex, jIndex) = Value

        End Set
    End Property
    Public Property NumberOfErrors() As Short
        Get
            Return m_NoOfErrors

        End Get
        Set(ByVal Value As Short)
            m_NoOfErrors = Value

        End Set
    End Property
    Public Property NumberOfMessages() As Short
        Get
            Return m_NoOfMessages

        End Get
        Set(ByVal Value As Short)
            m_NoOfMessages = Value

        End Set
    End Property
    Public Property ErrorsShown() As Boolean
        Get
            Return m_ErrorShown

        End Get
        Set(ByVal Value As Boolean)
            m_ErrorShown = Value

        End Set
    End Property

#End Region

End Class
