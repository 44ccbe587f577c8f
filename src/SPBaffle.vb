' Two COM-visible classes keep baffle data. SPBaffle is one record of per-baffle values.
' BaffleProperties holds overall baffle settings and a list of SPBaffle records, which callers
' fill with Add or AddBaffle and read back by index, by Count or with For Each. Both add methods
' multiply the distance, length and thickness inputs by 1000 before storing them, and copy the
' other inputs unchanged. The NumberOfBaffles and BaffleType setters each overwrite the shared
' BafflesPresent flag, so whichever of the two is set last decides its value.
Imports System.Runtime.InteropServices

<ProgId("SPBaffle_NET.SPBaffle")>
Public Class SPBaffle

  Private m_Cut As Single
  Private m_Dist As Single
  Private m_Length As Single
  Private m_Type As Integer
  Private m_Orient As Integer
  Private m_Tks As Single
  ''' <summary>
  ''' Only AddBaffle sets this; records created through Add keep the Integer default of 0.
  ''' </summary>
  Private m_FullOrHalf As Integer

  Public Property Cut() As Single
    Get
      Return m_Cut
    End Get
    Set(ByVal value As Single)
      m_Cut = value
    End Set
  End Property

  Public Property Dist() As Single
    Get
      Return m_Dist
    End Get
    Set(ByVal value As Single)
      m_Dist = value
    End Set
  End Property

  Public Property Length() As Single
    Get
      Return m_Length
    End Get
    Set(ByVal value As Single)
      m_Length = value
    End Set
  End Property

  Public Property mType() As Integer
    Get
      Return m_Type
    End Get
    Set(ByVal value As Integer)
      m_Type = value
    End Set
  End Property

  Public Property Orient() As Integer
    Get
      Return m_Orient
    End Get
    Set(ByVal value As Integer)
      m_Orient = value
    End Set
  End Property

  Public Property Tks() As Single
    Get
      Return m_Tks
    End Get
    Set(ByVal value As Single)
      m_Tks = value
    End Set
  End Property

  Public Property FullOrHalf() As Integer
    Get
      Return m_FullOrHalf
    End Get
    Set(ByVal value As Integer)
      m_FullOrHalf = value
    End Set
  End Property

End Class

<ProgId("BaffleProperties_NET.BaffleProperties")>
Public Class BaffleProperties
  Implements IEnumerable

  Private m_BaffleCut As Single
  Private m_InnerCut As Single
  Private m_NumberOfBaffles As Short
  Private m_BafflePitch As Single
  Private m_BaffleThickness As Single
  Private m_BaffleType As mEnums.eBaffleType
  Private m_BaffleOrientation As mEnums.eBaffleOrienatation
  Private m_SupportPlate As Boolean
  Private m_SupportPlateDistance As Single
  Private m_TierodDiameter As Single
  Private m_NumberOfSealingStrips As Short
  Private m_NumberOfBundleRunners As Short
  Private m_NumberOfTierods As Short
  Private m_NumberOfSupports As Short
  Private m_NumberOfInletSupports As Short
  Private m_NumberOfOutletSupports As Short
  Private m_BaffleDiameter As Single
  Private m_TubeHoleDiameter As Single
  Private m_BafflesPresent As Boolean
  Private m_MultiSegmentalStartingBaffle As Boolean
  ''' <summary>
  ''' Created in Class_Initialize, which the constructor runs, so it exists before any Add call;
  ''' records stay in the order they were added.
  ''' </summary>
  Private m_colBaffles As List(Of SPBaffle)

  ''' <summary>
  ''' Builds a new record from the arguments and appends it to the list. The ByRef arguments are
  ''' only read, never written back to the caller. Cut, mType and Orient are copied as given, while
  ''' Dist, Length and Tks are scaled.
  ''' </summary>
  Public Function Add(ByRef Cut As Single, ByRef Dist As Single, ByRef Length As Single, ByRef mType As Integer, ByRef Orient As Integer, ByRef Tks As Single) As Integer

    Dim pBaff As SPBaffle

    pBaff = New SPBaffle
    With pBaff
      .Cut = Cut
      ' Scaling happens here, so e.g. Dist 1.5, Length 0.3 and Tks 0.01 are stored as 1500, 300
      ' and 10.
      .Dist = Dist * 1000
      .Length = Length * 1000
      .mType = mType
      .Orient = Orient
      .Tks = Tks * 1000
    End With
    m_colBaffles.Add(pBaff)
    pBaff = Nothing
  End Function

  ''' <summary>
  ''' Empties only the baffle list; all scalar settings, including BafflesPresent, keep their
  ''' values.
  ''' </summary>
  Public Function Clear() As Integer
    m_colBaffles.Clear()
  End Function

  ''' <summary>
  ''' The index is zero-based, as in List(Of T), so Item(0) is the first added record; an index
  ''' outside 0 to Count - 1 makes the list throw ArgumentOutOfRangeException.
  ''' </summary>
  Default Public ReadOnly Property Item(ByVal Index As Short) As SPBaffle
    Get
      Item = (m_colBaffles.Item(Index))
    End Get
  End Property

  Public ReadOnly Property Count As Integer
    Get
      Count = m_colBaffles.Count
    End Get
  End Property

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    ' Hands out the list's own enumerator, so adding or clearing records during a For Each makes
    ' the next step throw InvalidOperationException.
    Return m_colBaffles.GetEnumerator
  End Function

  Public Property BaffleCut() As Single
    Get
      Return m_BaffleCut
    End Get
    Set(ByVal value As Single)
      m_BaffleCut = value
    End Set
  End Property

  Public Property InnerBaffleCut() As Single
    Get
      Return m_InnerCut
    End Get
    Set(ByVal value As Single)
      m_InnerCut = value
    End Set
  End Property

  Public Property NumberOfBaffles() As Short
    Get
      Return m_NumberOfBaffles
    End Get
    Set(ByVal Value As Short)
      m_NumberOfBaffles = Value
      ' A count of 0 clears BafflesPresent; any other value, negative ones included, sets it.
      If Value = 0 Then
        m_BafflesPresent = False
      Else
        m_BafflesPresent = True
      End If
    End Set
  End Property

  Public Property BafflePitch() As Single
    Get
      Return m_BafflePitch
    End Get
    Set(ByVal value As Single)
      m_BafflePitch = value
    End Set
  End Property

  Public Property BaffleThickness() As Single
    Get
      Return m_BaffleThickness
    End Get
    Set(ByVal value As Single)
      m_BaffleThickness = value
    End Set
  End Property

  Public Property BaffleType() As Short
    Get
      Return m_BaffleType
    End Get
    Set(ByVal Value As Short)
      m_BaffleType = Value
      ' Type 0 or 3 clears BafflesPresent and any other value sets it, replacing whatever
      ' NumberOfBaffles wrote. For example, NumberOfBaffles = 5 followed by BaffleType = 3 leaves
      ' the flag False, while the reverse order leaves it True.
      If Value = 0 Or Value = 3 Then
        m_BafflesPresent = False
      Else
        m_BafflesPresent = True
      End If
    End Set
  End Property

  Public Property BaffleOrientation() As Short
    Get
      Return m_BaffleOrientation
    End Get
    Set(ByVal Value As Short)
      m_BaffleOrientation = Value
    End Set
  End Property

  Public Property SupportPlate() As Boolean
    Get
      Return m_SupportPlate
    End Get
    Set(ByVal value As Boolean)
      m_SupportPlate = value
    End Set
  End Property

  Public Property SupportPlateDistance() As Single
    Get
      Return m_SupportPlateDistance
    End Get
    Set(ByVal value As Single)
      m_SupportPlateDistance = value
    End Set
  End Property

  Public Property NumberOfSealingStrips() As Short
    Get
      Return m_NumberOfSealingStrips
    End Get
    Set(ByVal value As Short)
      m_NumberOfSealingStrips = value
    End Set
  End Property

  Public Property NumberOfTierods() As Short
    Get
      Return m_NumberOfTierods
    End Get
    Set(ByVal value As Short)
      m_NumberOfTierods = value
    End Set
  End Property

  Public Property NumberOfBundleRunners() As Short
    Get
      Return m_NumberOfBundleRunners
    End Get
    Set(ByVal value As Short)
      m_NumberOfBundleRunners = value
    End Set
  End Property

  Public Property NumberOfSupports() As Short
    Get
      Return m_NumberOfSupports
    End Get
    Set(ByVal value As Short)
      m_NumberOfSupports = value
    End Set
  End Property

  Public Property NumberOfInletSupports() As Short
    Get
      Return m_NumberOfInletSupports
    End Get
    Set(ByVal value As Short)
      m_NumberOfInletSupports = value
    End Set
  End Property

  Public Property NumberOfOutletSupports() As Short
    Get
      Return m_NumberOfOutletSupports
    End Get
    Set(ByVal value As Short)
      m_NumberOfOutletSupports = value
    End Set
  End Property

  Public Property TierodDiameter() As Single
    Get
      Return m_TierodDiameter
    End Get
    Set(ByVal value As Single)
      m_TierodDiameter = value
    End Set
  End Property

  Public Property BaffleDiameter() As Single
    Get
      Return m_BaffleDiameter
    End Get
    Set(ByVal value As Single)
      m_BaffleDiameter = value
    End Set
  End Property

  Public Property TubeHoleDiameter() As Single
    Get
      Return m_TubeHoleDiameter
    End Get
    Set(ByVal value As Single)
      m_TubeHoleDiameter = value
    End Set
  End Property

  ''' <summary>
  ''' Friend, so only code in the same assembly can read the flag or overwrite it directly,
  ''' bypassing the two setters that normally derive it.
  ''' </summary>
  Friend Property BafflesPresent() As Boolean
    Get
      Return m_BafflesPresent
    End Get
    Set(ByVal value As Boolean)
      m_BafflesPresent = value
    End Set
  End Property

  Public Property MultiSegmentalStartingBaffle() As Boolean
    Get
      Return m_MultiSegmentalStartingBaffle
    End Get
    Set(ByVal value As Boolean)
      m_MultiSegmentalStartingBaffle = value
    End Set
  End Property

  ''' <summary>
  ''' Sets the one non-default starting value, MultiSegmentalStartingBaffle = True, and creates the
  ''' list used by Add, AddBaffle, Item, Count and the enumerator.
  ''' </summary>
  Private Sub Class_Initialize()
    m_MultiSegmentalStartingBaffle = True
    m_colBaffles = New List(Of SPBaffle)
  End Sub

  Public Sub New()
    Class_Initialize()
  End Sub

  Private Sub Class_Terminate()
    ' Empties the list first and then drops the reference to it.
    Call Clear()
    m_colBaffles = Nothing
  End Sub

  ''' <summary>
  ''' Works the same way as Add, but also stores FullOrHalf unscaled, so records made here are the
  ''' only ones with a FullOrHalf other than 0.
  ''' </summary>
  Public Function AddBaffle(ByRef Cut As Single, ByRef Dist As Single, ByRef Length As Single, ByRef mType As Integer, ByRef Orient As Integer, ByRef Tks As Single, ByRef FullOrHalf As Integer) As Integer

    Dim pBaff As SPBaffle

    pBaff = New SPBaffle
    With pBaff
      .Cut = Cut
      .Dist = Dist * 1000
      .Length = Length * 1000
      .mType = mType
      .Orient = Orient
      .Tks = Tks * 1000
      .FullOrHalf = FullOrHalf
    End With
    m_colBaffles.Add(pBaff)
    pBaff = Nothing
  End Function

End Class
