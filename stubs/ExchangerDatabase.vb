' Stand-in for the host program's exchanger database model (namespace ATVDB2Exchanger), which the
' host hands to STDrawings.DBSys2Exchanger. Written from the callers in src/ and holding only the
' members they use. It stores what it is given and hands it back:
' - every leaf item (DataItem) keeps one value. It is read with .Value(source) or .Value, or with
'   the twin property on its parent (xValue(source)), and written the same ways. The data-source
'   argument is optional and ignored, so what is written is what is read back;
' - sub-groups are 1-based lists (Item(i) or (i), Count) that grow and shrink through
'   SetSubGroupCount, CreateSubGroup and DeleteSubGroup on their parent, under the sub-group name
'   that is also the name of the parent's property ("TubeLine", "TieRod", "CentrePosition", ...).
' Lengths are in metres, angles in degrees; enum values are stored as numbers or enum values.

Imports System.Collections.Generic

Namespace ATVDB2Exchanger

    ''' <summary>A leaf item of the model; it holds the enum of the data sources.</summary>
    Public Interface _IDataItem

        ''' <summary>Where a value comes from. The stand-in keeps one value whatever the source.</summary>
        Enum eDataSource
            eFromDatabase = 0
            ds_IEDR = 1
            dsUser = 2
            Session = 3
            Other = 4
        End Enum

        Property Value(Optional ByVal source As eDataSource = eDataSource.eFromDatabase) As Object

    End Interface

    ''' <summary>One stored value (Nothing until written).</summary>
    Public Class DataItem
        Implements _IDataItem

        Private m_Value As Object

        Public Property Value(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object Implements _IDataItem.Value
            Get
                Return m_Value
            End Get
            Set(ByVal value As Object)
                m_Value = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Base of every group of the model. It owns its named sub-group lists and gives each group a
    ''' unique ID, which DeleteSubGroup takes.
    ''' </summary>
    Public Class DataGroup

        Private Shared s_LastID As Integer
        Private ReadOnly m_SubGroups As New Dictionary(Of String, DataGroupList)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property ID As String = "DataGroup" & Threading.Interlocked.Increment(s_LastID)

        ''' <summary>Registers a sub-group list under its name and returns it.</summary>
        Protected Function AddSubGroup(Of L As DataGroupList)(ByVal name As String, ByVal list As L) As L
            m_SubGroups.Add(name, list)
            Return list
        End Function

        ''' <summary>The sub-group list of that name; ArgumentException for a name this group lacks.</summary>
        Public Function SubGroupList(ByVal name As String) As DataGroupList
            If Not m_SubGroups.ContainsKey(name) Then
                Throw New ArgumentException("No sub-group '" & name & "' in " & Me.GetType().Name & ".", NameOf(name))
            End If
            Return m_SubGroups(name)
        End Function

        ''' <summary>The IDs of all children in all sub-groups, in Items.</summary>
        Public ReadOnly Property SubGroups As DataSubGroups
            Get
                Dim result As New DataSubGroups
                For Each list As DataGroupList In m_SubGroups.Values
                    For i As Integer = 1 To list.Count
                        result.Items.Add(list.Item(i).ID)
                    Next
                Next
                Return result
            End Get
        End Property

        ''' <summary>Adds new children at the end, or removes them from the end, until count are left.</summary>
        Public Sub SetSubGroupCount(ByVal name As String, ByVal count As Integer)
            Dim list As DataGroupList = SubGroupList(name)
            While list.Count < count
                list.AddNew()
            End While
            While list.Count > count AndAlso list.Count > 0
                list.RemoveAt(list.Count)
            End While
        End Sub

        ''' <summary>True when this group has a sub-group of that name.</summary>
        Public Function CanCreateSubGroup(ByVal name As String) As Boolean
            Return m_SubGroups.ContainsKey(name)
        End Function

        ''' <summary>Appends one new child to the named sub-group and returns it.</summary>
        Public Function CreateSubGroup(ByVal name As String) As DataGroup
            Return SubGroupList(name).AddNew()
        End Function

        ''' <summary>Removes the child with that ID from whichever sub-group holds it.</summary>
        Public Sub DeleteSubGroup(ByVal id As String)
            For Each list As DataGroupList In m_SubGroups.Values
                For i As Integer = 1 To list.Count
                    If list.Item(i).ID = id Then
                        list.RemoveAt(i)
                        Return
                    End If
                Next
            Next
            Throw New ArgumentException("No sub-group item with ID '" & id & "'.", NameOf(id))
        End Sub

    End Class

    ''' <summary>The children of one group, across all its sub-groups (DataGroup.SubGroups).</summary>
    Public Class DataSubGroups
        ''' <summary>The IDs of the children.</summary>
        Public ReadOnly Property Items As New List(Of String)
    End Class

    ''' <summary>A 1-based list of the children of one sub-group.</summary>
    Public MustInherit Class DataGroupList

        Protected ReadOnly m_Items As New List(Of DataGroup)

        Default Public ReadOnly Property Item(ByVal index As Object) As DataGroup
            Get
                Return m_Items(CInt(index) - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        ''' <summary>The list itself, indexed from 1.</summary>
        Public ReadOnly Property Items As DataGroupList
            Get
                Return Me
            End Get
        End Property

        Friend MustOverride Function AddNew() As DataGroup

        Friend Sub RemoveAt(ByVal index As Integer)
            m_Items.RemoveAt(index - 1)
        End Sub

    End Class

    ''' <summary>A 1-based list of children of type T.</summary>
    Public Class DataGroupList(Of T As {DataGroup, New})
        Inherits DataGroupList

        Default Public Shadows ReadOnly Property Item(ByVal index As Object) As T
            Get
                Return DirectCast(m_Items(CInt(index) - 1), T)
            End Get
        End Property

        Friend Overrides Function AddNew() As DataGroup
            Dim child As New T
            m_Items.Add(child)
            Return child
        End Function

    End Class

    Public Class _TubeLines
        Inherits DataGroupList(Of TubeLine)
    End Class

    Public Class _CentrePositions
        Inherits DataGroupList(Of CentrePosition)
    End Class

    Public Class _ImpingementRodLines
        Inherits DataGroupList(Of ImpingementRodLine)
    End Class

    ''' <summary>Created by the control and never read.</summary>
    Public Class clsGlobal
    End Class

    ''' <summary>The enums of the model.</summary>
    Public NotInheritable Class ExchangerPackage

        ''' <summary>Front head letter, as Utils.GetFrontHeadType reads it (4 gives "N").</summary>
        Public Enum FrontHeadType
            A = 1
            B = 2
            C = 3
            N = 4
            D = 5
        End Enum

        ''' <summary>Rear head letter, as Utils.GetRearHeadType reads it (3 gives "N").</summary>
        Public Enum RearHeadType
            L = 1
            M = 2
            N = 3
            P = 4
            S = 5
            T = 6
            U = 7
            W = 8
        End Enum

        ''' <summary>Shell letter, as Utils.GetShellType reads it.</summary>
        Public Enum shellType
            E = 1
            F = 2
            G = 3
            H = 4
            J = 5
            K = 6
            X = 7
            I = 8
            D = 9
            M = 10
        End Enum

        ''' <summary>Tube layout angle, as Utils.GetLayoutAngle reads it.</summary>
        Public Enum tubeLayoutAngle
            Angle30 = 1
            Angle45 = 2
            Angle60 = 3
            Angle90 = 4
        End Enum

        Public Enum UTubeType
            UType1 = 1
            UType2 = 2
            UType3 = 3
        End Enum

        Public Enum BaffleCut
            cutSingleSegmental = 1
            cutDoubleSegmental = 2
            cutTwoWindow = 3
            cutTwoWindowDisk = 4
            cutMissingPlate = 5
        End Enum

        Public Enum BaffleType
            bfSingleSegmental = 1
            bfDblSegmental = 2
            bfTrifoilSegmental = 3
            bfAnnular = 4
            bfSealStrip = 5
            bfAnyPlate = 6
        End Enum

        Public Enum TubeLineType
            pTLTubeSheetTube = 1
            pTLBaffleWindowTube = 2
            eNozzleImpingementRodTube = 12
        End Enum

        Public Enum NozzleUseType
            Inlet = 1
            Outlet = 2
            Straight_Cut_Tubesheet = 3
        End Enum

        ''' <summary>No member is named by the callers; only the type is used.</summary>
        Public Enum ShroudType
            Unspecified = 0
        End Enum

    End Class

    ''' <summary>The whole exchanger: heads, shell and tube bundle.</summary>
    Public Class Exchanger
        Inherits DataGroup
        Public ReadOnly Property FrontHead As New FrontHead
        Public ReadOnly Property RearHead As New RearHead
        Public ReadOnly Property HXShell As New HXShell
        Public ReadOnly Property TubeBundle As New TubeBundle
    End Class

    Public Class FrontHead
        Inherits DataGroup
        ''' <summary>An ExchangerPackage.FrontHeadType value.</summary>
        Public ReadOnly Property FrontHeadType As New DataItem
    End Class

    Public Class RearHead
        Inherits DataGroup
        ''' <summary>An ExchangerPackage.RearHeadType value.</summary>
        Public ReadOnly Property RearHeadType As New DataItem
    End Class

    Public Class HXShell
        Inherits DataGroup

        ''' <summary>An ExchangerPackage.shellType value.</summary>
        Public ReadOnly Property shellType As New DataItem
        Public ReadOnly Property internalDiameter As New DataItem
        Public ReadOnly Property wallThickness As New DataItem
        Public ReadOnly Property kettleLargeShellDiameter As New DataItem
        Public ReadOnly Property kettleLargeShellThickness As New DataItem
        Public ReadOnly Property Nozzle As DataGroupList(Of Nozzle) = AddSubGroup("Nozzle", New DataGroupList(Of Nozzle))

        Public Property wallThicknessValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return wallThickness.Value
            End Get
            Set(ByVal value As Object)
                wallThickness.Value = value
            End Set
        End Property

    End Class

    Public Class Nozzle
        Inherits DataGroup
        Public ReadOnly Property internalDiameter As New DataItem
        Public ReadOnly Property wallThickness As New DataItem
        Public ReadOnly Property NozzleUse As New NozzleUse
        Public ReadOnly Property ImpingementPlate As DataGroupList(Of PlatePart) = AddSubGroup("ImpingementPlate", New DataGroupList(Of PlatePart))
        Public ReadOnly Property ImpingementRodLine As _ImpingementRodLines = AddSubGroup("ImpingementRodLine", New _ImpingementRodLines)
    End Class

    Public Class NozzleUse
        Inherits DataGroup

        ''' <summary>The nozzle's angle in degrees.</summary>
        Public ReadOnly Property location As New DataItem
        ''' <summary>An ExchangerPackage.NozzleUseType value.</summary>
        Public ReadOnly Property useType As New DataItem

        Public Property useTypeValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return useType.Value
            End Get
            Set(ByVal value As Object)
                useType.Value = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A flat part placed in the cross-section: impingement plate, sealing strip, bundle runner or
    ''' longitudinal baffle.
    ''' </summary>
    Public Class PlatePart
        Inherits DataGroup

        Public ReadOnly Property thickness As New DataItem
        Public ReadOnly Property width As New DataItem
        Public ReadOnly Property CentrePosition As New CentrePosition
        Public ReadOnly Property degreesFromVertical As New DataItem

        Public Property thicknessValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return thickness.Value
            End Get
            Set(ByVal value As Object)
                thickness.Value = value
            End Set
        End Property

        Public Property widthValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return width.Value
            End Get
            Set(ByVal value As Object)
                width.Value = value
            End Set
        End Property

        Public Property degreesFromVerticalValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return degreesFromVertical.Value
            End Get
            Set(ByVal value As Object)
                degreesFromVertical.Value = value
            End Set
        End Property

    End Class

    ''' <summary>A point (x, y) in the cross-section.</summary>
    Public Class CentrePosition
        Inherits DataGroup

        Public ReadOnly Property x As New DataItem
        Public ReadOnly Property y As New DataItem

        Public Property xValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return x.Value
            End Get
            Set(ByVal value As Object)
                x.Value = value
            End Set
        End Property

        Public Property yValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return y.Value
            End Get
            Set(ByVal value As Object)
                y.Value = value
            End Set
        End Property

    End Class

    ''' <summary>A line of impingement rods; it starts with its two end points.</summary>
    Public Class ImpingementRodLine
        Inherits DataGroup

        Public ReadOnly Property CentrePosition As _CentrePositions = AddSubGroup("CentrePosition", New _CentrePositions)

        Public Sub New()
            SetSubGroupCount("CentrePosition", 2)
        End Sub

    End Class

    Public Class TubeBundle
        Inherits DataGroup

        Public ReadOnly Property tubeOD As New DataItem
        Public ReadOnly Property tubePitchInLine As New DataItem
        ''' <summary>The line orientation as the control's eTubeLineOrientation value.</summary>
        Public ReadOnly Property tubeLineOrient As New DataItem
        ''' <summary>An ExchangerPackage.tubeLayoutAngle value.</summary>
        Public ReadOnly Property tubeLayoutAngle As New DataItem
        ''' <summary>An ExchangerPackage.UTubeType value.</summary>
        Public ReadOnly Property UTubeType As New DataItem
        Public ReadOnly Property linePitch As New DataItem
        Public ReadOnly Property impingementRodDiameter As New DataItem
        Public ReadOnly Property impingementRodPitch As New DataItem
        Public ReadOnly Property TubeRegion As New TubeRegion
        Public ReadOnly Property TieRod As DataGroupList(Of TieRod) = AddSubGroup("TieRod", New DataGroupList(Of TieRod))
        Public ReadOnly Property SStripPeripheral As DataGroupList(Of PlatePart) = AddSubGroup("SStripPeripheral", New DataGroupList(Of PlatePart))
        Public ReadOnly Property SStripCentral As DataGroupList(Of PlatePart) = AddSubGroup("SStripCentral", New DataGroupList(Of PlatePart))
        Public ReadOnly Property PassRegion As DataGroupList(Of PassRegion) = AddSubGroup("PassRegion", New DataGroupList(Of PassRegion))
        Public ReadOnly Property BaffleSupportPlate As DataGroupList(Of BaffleSupportPlate) = AddSubGroup("BaffleSupportPlate", New DataGroupList(Of BaffleSupportPlate))
        Public ReadOnly Property BundleRunner As DataGroupList(Of PlatePart) = AddSubGroup("BundleRunner", New DataGroupList(Of PlatePart))
        Public ReadOnly Property LongitudinalBaffle As DataGroupList(Of PlatePart) = AddSubGroup("LongitudinalBaffle", New DataGroupList(Of PlatePart))
        Public ReadOnly Property Shroud As DataGroupList(Of Shroud) = AddSubGroup("Shroud", New DataGroupList(Of Shroud))

    End Class

    ''' <summary>The box and outer tube limit that the tubes must stay inside.</summary>
    Public Class TubeRegion
        Inherits DataGroup
        Public ReadOnly Property OTL As New DataItem
        Public ReadOnly Property xMin As New DataItem
        Public ReadOnly Property xMax As New DataItem
        Public ReadOnly Property yMin As New DataItem
        Public ReadOnly Property yMax As New DataItem
    End Class

    Public Class TieRod
        Inherits DataGroup
        Public ReadOnly Property diameter As New DataItem
        Public ReadOnly Property CentrePosition As New CentrePosition
    End Class

    ''' <summary>A tube pass region, as reached through the interface-style name.</summary>
    Public Interface _PassRegion
        ReadOnly Property TubeLine As _TubeLines
    End Interface

    ''' <summary>A tube pass region: its box and its tube lines.</summary>
    Public Class PassRegion
        Inherits DataGroup
        Implements _PassRegion

        Public ReadOnly Property xMin As New DataItem
        Public ReadOnly Property xMax As New DataItem
        Public ReadOnly Property yMin As New DataItem
        Public ReadOnly Property yMax As New DataItem
        Public ReadOnly Property TubeLine As _TubeLines = AddSubGroup("TubeLine", New _TubeLines) Implements _PassRegion.TubeLine

        Public Property xMinValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return xMin.Value
            End Get
            Set(ByVal value As Object)
                xMin.Value = value
            End Set
        End Property

        Public Property xMaxValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return xMax.Value
            End Get
            Set(ByVal value As Object)
                xMax.Value = value
            End Set
        End Property

        Public Property yMinValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return yMin.Value
            End Get
            Set(ByVal value As Object)
                yMin.Value = value
            End Set
        End Property

        Public Property yMaxValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return yMax.Value
            End Get
            Set(ByVal value As Object)
                yMax.Value = value
            End Set
        End Property

    End Class

    ''' <summary>A straight line of tubes; it starts with its two end points.</summary>
    Public Class TubeLine
        Inherits DataGroup

        Public ReadOnly Property CentrePosition As _CentrePositions = AddSubGroup("CentrePosition", New _CentrePositions)
        Public ReadOnly Property tubeLineIdentifier As New DataItem
        ''' <summary>An ExchangerPackage.TubeLineType value.</summary>
        Public ReadOnly Property tubeType As New DataItem
        Public ReadOnly Property TubePlugged As DataGroupList(Of TubeMark) = AddSubGroup("TubePlugged", New DataGroupList(Of TubeMark))
        Public ReadOnly Property TubeVibration As DataGroupList(Of TubeVibration) = AddSubGroup("TubeVibration", New DataGroupList(Of TubeVibration))

        Public Sub New()
            SetSubGroupCount("CentrePosition", 2)
        End Sub

    End Class

    ''' <summary>One marked tube of a tube line; the plugged tubes are these.</summary>
    Public Class TubeMark
        Inherits DataGroup

        Public ReadOnly Property TubeLineNumber As New DataItem
        Public ReadOnly Property TubeLineIndex As New DataItem
        Public ReadOnly Property CentrePosition As New CentrePosition

        Public Property TubeLineNumberValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return TubeLineNumber.Value
            End Get
            Set(ByVal value As Object)
                TubeLineNumber.Value = value
            End Set
        End Property

        Public Property TubeLineIndexValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return TubeLineIndex.Value
            End Get
            Set(ByVal value As Object)
                TubeLineIndex.Value = value
            End Set
        End Property

    End Class

    ''' <summary>A marked tube with its vibration results.</summary>
    Public Class TubeVibration
        Inherits TubeMark

        Public ReadOnly Property VibrationTubeIndex As New DataItem
        Public ReadOnly Property VibrationIndicator As New DataItem
        Public ReadOnly Property ResonanceIndicator As New DataItem

        Public Property VibrationTubeIndexValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return VibrationTubeIndex.Value
            End Get
            Set(ByVal value As Object)
                VibrationTubeIndex.Value = value
            End Set
        End Property

        Public Property VibrationIndicatorValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return VibrationIndicator.Value
            End Get
            Set(ByVal value As Object)
                VibrationIndicator.Value = value
            End Set
        End Property

        Public Property ResonanceIndicatorValue(Optional ByVal source As _IDataItem.eDataSource = _IDataItem.eDataSource.eFromDatabase) As Object
            Get
                Return ResonanceIndicator.Value
            End Get
            Set(ByVal value As Object)
                ResonanceIndicator.Value = value
            End Set
        End Property

    End Class

    Public Class BaffleSupportPlate
        Inherits DataGroup
        ''' <summary>An ExchangerPackage.BaffleType value.</summary>
        Public ReadOnly Property BaffleType As New DataItem
        ''' <summary>An ExchangerPackage.BaffleCut value.</summary>
        Public ReadOnly Property Cut As New DataItem
        Public ReadOnly Property OuterDiameter As New DataItem
        Public ReadOnly Property BottomLHDistance As New DataItem
        Public ReadOnly Property TopRHDistance As New DataItem
    End Class

    ''' <summary>A shroud: its size and type, and its outline as a list of vertices (empty at first).</summary>
    Public Class Shroud
        Inherits DataGroup
        Public ReadOnly Property internalDiameter As New DataItem
        Public ReadOnly Property wallThickness As New DataItem
        ''' <summary>An ExchangerPackage.ShroudType value.</summary>
        Public ReadOnly Property ShroudType As New DataItem
        Public ReadOnly Property CentrePosition As _CentrePositions = AddSubGroup("CentrePosition", New _CentrePositions)
    End Class

End Namespace
