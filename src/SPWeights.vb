''' <summary>
''' Stores an exchanger's weight and volume results: computed wet, dry and bundle weights and
''' tubeside and shellside volumes, a matching set of supplied values with a WeightsSupplied flag, a
''' status flag and message, and the longitudinal baffle weight and volume. Every property is a
''' plain get and set over its own field, so the class does no calculation and keeps no link between
''' computed and supplied values. Weight and volume results are Public, while the status and
''' longitudinal baffle members are Friend. BundleTotalVolume adds a longitudinal baffle volume read
''' through Details.Exchanger.Weights.
''' </summary>
Friend Class SPWeights

    Private m_WetWeight As Single
    Private m_DryWeight As Single
    Private m_BundleWeight As Single
    Private m_sMessage As String
    Private m_OK As Boolean
    Private m_TubesideVolume As Single
    Private m_ShellsideVolume As Single
    ''' <summary>
    ''' Kept separate from the other totals; nothing in this class adds them to the wet, dry or
    ''' bundle values.
    ''' </summary>
    Private m_LongitudinalBaffleWeight As Single
    Private m_LongitudinalBaffleVolume As Single
    ''' <summary>
    ''' The supplied set mirrors the computed set field for field, and storing one never overwrites
    ''' the other.
    ''' </summary>
    Private m_WeightsSupplied As Boolean
    Private m_SuppliedWetWeight As Single
    Private m_SuppliedDryWeight As Single
    Private m_SuppliedBundleWeight As Single
    Private m_SuppliedTubesideVolume As Single
    Private m_SuppliedShellsideVolume As Single

    Public Property WetWeight() As Single
        Get
            WetWeight = m_WetWeight
        End Get
        Set(ByVal Value As Single)
            m_WetWeight = Value
        End Set
    End Property

    Public Property DryWeight() As Single
        Get
            DryWeight = m_DryWeight
        End Get
        Set(ByVal Value As Single)
            m_DryWeight = Value
        End Set
    End Property

    Public Property BundleWeight() As Single
        Get
            BundleWeight = m_BundleWeight
        End Get
        Set(ByVal Value As Single)
            m_BundleWeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Status text paired with WeightsOK. Both are Friend, so only code in this assembly can read
    ''' or set them.
    ''' </summary>
    Friend Property WeightsMessage() As String
        Get
            WeightsMessage = m_sMessage
        End Get
        Set(ByVal Value As String)
            m_sMessage = Value
        End Set
    End Property

    Friend Property WeightsOK() As Boolean
        Get
            WeightsOK = m_OK
        End Get
        Set(ByVal Value As Boolean)
            m_OK = Value
        End Set
    End Property

    Public Property TubesideVolume() As Single
        Get
            TubesideVolume = m_TubesideVolume
        End Get
        Set(ByVal Value As Single)
            m_TubesideVolume = Value
        End Set
    End Property

    Public Property ShellsideVolume() As Single
        Get
            ShellsideVolume = m_ShellsideVolume
        End Get
        Set(ByVal Value As Single)
            m_ShellsideVolume = Value
        End Set
    End Property

    Friend Property LongitudinalBaffleWeight() As Single
        Get
            LongitudinalBaffleWeight = m_LongitudinalBaffleWeight
        End Get
        Set(ByVal Value As Single)
            m_LongitudinalBaffleWeight = Value
        End Set
    End Property
    Friend Property LongitudinalBaffleVolume() As Single
        Get
            LongitudinalBaffleVolume = m_LongitudinalBaffleVolume
        End Get
        Set(ByVal Value As Single)
            m_LongitudinalBaffleVolume = Value
        End Set
    End Property

    Public Property WeightsSupplied() As Boolean
        Get
            WeightsSupplied = m_WeightsSupplied
        End Get
        Set(ByVal Value As Boolean)
            m_WeightsSupplied = Value
        End Set
    End Property

    Public Property SuppliedWetWeight() As Single
        Get
            SuppliedWetWeight = m_SuppliedWetWeight
        End Get
        Set(ByVal Value As Single)
            m_SuppliedWetWeight = Value
        End Set
    End Property

    Public Property SuppliedDryWeight() As Single
        Get
            SuppliedDryWeight = m_SuppliedDryWeight
        End Get
        Set(ByVal Value As Single)
            m_SuppliedDryWeight = Value
        End Set
    End Property

    Public Property SuppliedBundleWeight() As Single
        Get
            SuppliedBundleWeight = m_SuppliedBundleWeight
        End Get
        Set(ByVal Value As Single)
            m_SuppliedBundleWeight = Value
        End Set
    End Property

    Public Property SuppliedTubesideVolume() As Single
        Get
            SuppliedTubesideVolume = m_SuppliedTubesideVolume
        End Get
        Set(ByVal Value As Single)
            m_SuppliedTubesideVolume = Value
        End Set
    End Property

    Public Property SuppliedShellsideVolume() As Single
        Get
            SuppliedShellsideVolume = m_SuppliedShellsideVolume
        End Get
        Set(ByVal Value As Single)
            m_SuppliedShellsideVolume = Value
        End Set
    End Property

    ''' <summary>
    ''' Zeroes both longitudinal baffle fields, so a fresh instance contributes nothing to a bundle
    ''' volume until they are assigned.
    ''' </summary>
    Private Sub Class_Initialize()
        m_LongitudinalBaffleVolume = 0
        m_LongitudinalBaffleWeight = 0
    End Sub

    ''' <summary>
    ''' Runs Class_Initialize, which VB.NET does not call on its own, so the zeroing happens on
    ''' every construction.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

End Class
