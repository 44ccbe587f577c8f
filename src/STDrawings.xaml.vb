' Holds the settings and data sources of a WPF user control that takes part in shell zooming, and
' resolves named parts of its data source into drawable objects. Most properties store and return
' a field with no side effect. Three properties do more: TubeLayoutDataChanged raises Change when
' set True, LoadLibraryPath drops one trailing backslash, and Component maps a colon-separated
' component name to an object held by m_DataSource. Component also assigns this control to
' DrawSubroutines.Details.Control on every lookup, whether or not a match was found, so callers
' get that assignment each time they fetch a component.
Option Explicit On
Imports System.Runtime.InteropServices
Imports ATVDB2Exchanger
Imports DORLAZADrawUtils
Imports DORLAZADrawUtils.SPUtils
Imports DORLAZAInterfaces.STDrawings
Imports LorreVio.DrawSubroutines
Imports EDR_Interface_Classes
Imports System.Windows
Imports BelneLia.EDR.Infrastructure.Interfaces
Imports BelneLia.EDR.Resources.Help
Imports STDrawings_CS

Partial Public Class STDrawings
    Inherits System.Windows.Controls.UserControl
    Implements IShellZoomable

    Public Property TubeLayoutDataSource As SPDataset
        Get
            Return m_TubeLayoutDataSource
        End Get
        Set(value As SPDataset)
            m_TubeLayoutDataSource = value
        End Set
    End Property

    ''' <summary>
    ''' The three tube-style flags are independent fields, and no setter clears the others, so two
    ''' or all three can be True at the same time.
    ''' </summary>
    Public Property DrawTubesAsCircles As Boolean
        Get
            Return m_DrawTubesAsCircles
        End Get
        Set(value As Boolean)
            m_DrawTubesAsCircles = value
        End Set
    End Property

    Public Property DrawTubesAsCrosses As Boolean
        Get
            Return m_DrawTubesAsCrosses
        End Get
        Set(value As Boolean)
            m_DrawTubesAsCrosses = value
        End Set
    End Property

    Public Property DrawTubesAsCirclesAndCrosses As Boolean
        Get
            Return m_DrawTubesAsCirclesAndCrosses
        End Get
        Set(value As Boolean)
            m_DrawTubesAsCirclesAndCrosses = value
        End Set
    End Property

    Public Property TubeLayoutDataChanged As Boolean
        Set(value As Boolean)
            m_TubeLayoutDataChanged = value
            ' Change is raised only when the flag is set to True, with Nothing as its event
            ' argument. Setting False clears the flag silently, so listeners are not told when the
            ' change has been handled.
            If m_TubeLayoutDataChanged Then
                RaiseEvent Change(Me, Nothing)
            End If
        End Set
        Get
            Return m_TubeLayoutDataChanged
        End Get
    End Property

    Public ReadOnly Property TubeCount() As Short
        Get
            TubeCount = m_TubeCount
        End Get
    End Property

    ''' <summary>
    ''' This is the write side of the public read-only TubeCount. It is Friend, so code in the same
    ''' assembly can set the count while outside callers can only read it.
    ''' </summary>
    Friend WriteOnly Property TubeCountChanged() As Short
        Set(value As Short)
            m_TubeCount = value
        End Set
    End Property

    Public Property LoadLibraryPath As String
        Set(value As String)
            m_LoadLibraryPath = value
            ' Only one trailing backslash is removed per assignment. For example, "Lib\" becomes
            ' "Lib", while "Lib\\" becomes "Lib\". The Len check comes first and AndAlso
            ' short-circuits, so Mid is never called with a start of 0 on an empty or Nothing
            ' value. Such a value is stored unchanged.
            If Len(m_LoadLibraryPath) > 0 AndAlso Mid(m_LoadLibraryPath, Len(m_LoadLibraryPath), 1) = "\" Then
                m_LoadLibraryPath = Left(m_LoadLibraryPath, Len(m_LoadLibraryPath) - 1)
            End If
        End Set
        Get
            LoadLibraryPath = m_LoadLibraryPath
        End Get
    End Property

    Public Property InputJobTitle() As String
        Set(value As String)
            m_InputJobTitle = value
        End Set
        Get
            InputJobTitle = m_InputJobTitle
        End Get
    End Property

    ''' <summary>
    ''' Like the flags before it, the display and draw flags from here to DrawFilled are plain
    ''' stored values. None of them raises Change, so changing one does not notify listeners the way
    ''' TubeLayoutDataChanged does.
    ''' </summary>
    Public Property DrawTubeLayoutDimensions() As Boolean
        Set(value As Boolean)
            m_DrawTubeLayoutDimensions = value
        End Set
        Get
            DrawTubeLayoutDimensions = m_DrawTubeLayoutDimensions
        End Get
    End Property

    Public Property DisplayTubeLayoutTitles() As Boolean
        Set(ByVal value As Boolean)
            m_DisplayTubeLayoutTitles = value
        End Set
        Get
            Return m_DisplayTubeLayoutTitles
        End Get
    End Property

    Public Property DisplayTubeDetails() As Boolean
        Set(ByVal value As Boolean)
            m_DisplayTubeDetails = value
        End Set
        Get
            Return m_DisplayTubeDetails
        End Get
    End Property

    Public Property DisplayGeometryTable() As Boolean
        Set(ByVal value As Boolean)
            m_DisplayGeometryTable = value
        End Set
        Get
            Return m_DisplayGeometryTable
        End Get
    End Property

    Public Property DisplayDesignSpecBlock As Boolean
        Set(ByVal value As Boolean)
            m_DisplayDesignSpecBlock = value
        End Set
        Get
            Return m_DisplayDesignSpecBlock
        End Get
    End Property

    Public Property DXFLayer(ByVal Index As eDXFLayer) As Short
        Get
            ' Index is passed straight to m_DXFLayer with no range check, so an eDXFLayer value
            ' outside its bounds fails at this lookup rather than being clamped.
            DXFLayer = m_DXFLayer(Index)
        End Get
        Set(ByVal Value As Short)
            m_DXFLayer(Index) = Value
        End Set
    End Property

    Friend Property InhibitMessages() As Boolean
        Set(value As Boolean)
            m_InhibitMessages = value
        End Set
        Get
            InhibitMessages = m_InhibitMessages
        End Get
    End Property

    Public Property DrawDimensions() As Boolean
        Set(value As Boolean)
            m_DrawDimensions = value
        End Set
        Get
            DrawDimensions = m_DrawDimensions
        End Get
    End Property

    Public Property NozzleDesignations() As Boolean
        Set(value As Boolean)
            m_NozzleDesignations = value
        End Set
        Get
            NozzleDesignations = m_NozzleDesignations
        End Get
    End Property

    Public Property DrawingType() As eDrawingType
        Set(value As eDrawingType)
            m_DrawingType = value
        End Set
        Get
            DrawingType = m_DrawingType
        End Get
    End Property

    Public Property FileName() As String
        Set(value As String)
            m_FileName = value
        End Set
        Get
            FileName = m_FileName
        End Get
    End Property

    Public Property DrawFilled() As Boolean
        Set(value As Boolean)
            m_DrawFilled = value
        End Set
        Get
            DrawFilled = m_DrawFilled
        End Get
    End Property

    ''' <summary>
    ''' Looks up a drawable part of m_DataSource by a colon-separated name. The match is made on the
    ''' whole string in sComponentName. Several names resolve to the same object. For example, both
    ''' "Floating Head:Tubesheet:Floating" and "Tube Bundle:Tubesheet:Floating" return
    ''' OutletTubesheet, and the flat and dished heads named for Shell, Shell Cover and Outlet
    ''' Channel all return OutletChannelDishedHead. sComponentType and iNozzlePosition are not read
    ''' in this getter.
    ''' </summary>
    Public ReadOnly Property Component(ByVal sComponentName As String, Optional ByVal sComponentType As Object = Nothing, _
                    Optional ByVal iNozzlePosition As Object = Nothing, Optional ByVal vExt As Object = Nothing) As _ISPDraw
        Get
            Dim comp As _ISPComponent
            Dim i As Short
            Dim DrawObj As _ISPComponent

            Dim sExt As String = If(IsNothing(vExt), String.Empty, vExt)

            Component = Nothing
            ' DrawObj is a local reference that starts as Nothing. A name that matches no Case, or
            ' a collection search that finds nothing, therefore makes the property return Nothing.
            Select Case sComponentName
                Case "General:Tubesheet:Inlet"
                    DrawObj = m_DataSource.InletTubeSheet
                Case "General:Tubesheet:Outlet"
                    DrawObj = m_DataSource.OutletTubesheet
                Case "Floating Head:Tubesheet:Floating"
                    DrawObj = m_DataSource.OutletTubesheet
                Case "Tube Bundle:Tubesheet:Floating"
                    DrawObj = m_DataSource.OutletTubesheet
                Case "Girth Flange:Bolted Cover:Inlet Channel:Bolted Cover"
                    DrawObj = m_DataSource.InletCoverPlate
                Case "Girth Flange:Bolted Cover:Outlet Channel:Bolted Cover"
                    DrawObj = m_DataSource.OutletCoverPlate
                Case "Inlet Channel:Flat Head:Inlet Channel"
                    DrawObj = m_DataSource.InletChannelDishedHead
                Case "Outlet Channel:Flat Head:Outlet Channel"
                    DrawObj = m_DataSource.OutletChannelDishedHead
                Case "Shell Cover:Flat Head:Shell Cover"
                    DrawObj = m_DataSource.OutletChannelDishedHead
                Case "Shell:Flat Head:Shell"
                    DrawObj = m_DataSource.OutletChannelDishedHead
                Case "Inlet Channel:Cylinder:Inlet Channel"
                    DrawObj = m_DataSource.StationaryHeadCylinder
                Case "Inlet Channel:Cylinder:Small Inlet Channel"
                    ' The V-type cases read through m_DataSource.VTypeInlet and VTypeOutlet. These
                    ' objects must exist when such a name is asked for, or the member access fails
                    ' before anything is returned.
                    DrawObj = m_DataSource.VTypeInlet.SmallCylinder
                Case "Inlet Channel:Cylinder:Large Inlet Channel"
                    DrawObj = m_DataSource.VTypeInlet.LargeCylinder
                Case "Shell:Cylinder:Shell Outlet Port"
                    DrawObj = m_DataSource.ShellOutletCylinder
                Case "Shell:Cylinder:Shell Inlet Port"
                    DrawObj = m_DataSource.ShellInletCylinder
                Case "Outlet Channel:Cylinder:Outlet Channel"
                    DrawObj = m_DataSource.RearHeadCylinder
                Case "Outlet Channel:Cylinder:Small Outlet Channel"
                    DrawObj = m_DataSource.VTypeOutlet.SmallCylinder
                Case "Outlet Channel:Cylinder:Large Outlet Channel"
                    DrawObj = m_DataSource.VTypeOutlet.LargeCylinder
                Case "Shell:Cylinder:Shell"
                    DrawObj = m_DataSource.ShellCylinder
                Case "Shell Kettle:Cylinder:Shell Kettle"
                    DrawObj = m_DataSource.ShellCylinder
                Case "Shell Cover:Cylinder:Shell Cover"
                    DrawObj = m_DataSource.ShellCoverCylinder
                Case "Shell:Dished Head:Shell"
                    DrawObj = m_DataSource.OutletChannelDishedHead
                Case "Shell Cover:Dished Head:Shell Cover"
                    DrawObj = m_DataSource.OutletChannelDishedHead
                Case "Outlet Channel:Dished Head:Outlet Channel"
                    DrawObj = m_DataSource.OutletChannelDishedHead
                Case "Inlet Channel:Dished Head:Inlet Channel"
                    DrawObj = m_DataSource.InletChannelDishedHead
                Case "Floating Head:Dished Cover"
                    DrawObj = m_DataSource.FloatingDish
                Case "Floating Head:Floating Head Dish"
                    DrawObj = m_DataSource.FloatingDish
                Case "Inlet Channel:Cone:Inlet Channel"
                    DrawObj = m_DataSource.VTypeInlet.ChannelCone
                Case "Outlet Channel:Cone:Outlet Channel"
                    DrawObj = m_DataSource.VTypeOutlet.ChannelCone
                Case "Shell:Cone:Shell Inlet"
                    DrawObj = m_DataSource.ShellInletCone
                Case "Shell:Cone:Shell Outlet"
                    DrawObj = m_DataSource.ShellOutletCone
                Case "Shell:Saddle Support:Shell Fixed", "Shell:Saddle Support:Shell Sliding"
                    ' Supports are searched through the whole collection with no early exit, so
                    ' if two supports share the name, the last one wins. An empty collection
                    ' leaves DrawObj as Nothing.
                    For i = 0 To m_DataSource.colSupports.Count - 1
                        comp = m_DataSource.colSupports.Item(i)
                        If comp.ComponentName = sComponentName Then
                            DrawObj = m_DataSource.colSupports.Item(i)
                        End If
                    Next
                ' Flanges are found the same way as supports: by comparing each ComponentName to
                ' the full requested name. The loop has no early exit, so if names repeat, the
                ' last match in the Values order is returned. Each value is converted to SPFlange
                ' as the loop reads it.
                Case "Girth Flange:Flange:Inlet Channel:Bolted Cover", "Girth Flange:Flange:Inlet Channel:Inlet Tubesheet", "Girth Flange:Flange:Shell:Inlet Tubesheet", "Girth Flange:Flange:Shell:Outlet Channel", "Girth Flange:Flange:Outlet Channel", "Girth Flange:Flange:Shell:Shell Cover", "Girth Flange:Flange:Shell Cover", "Girth Flange:Flange:Outlet Channel:Bolted Cover", "Girth Flange:Flange:Outlet Channel:Shell", "Girth Flange:Flange:Outlet Channel:Outlet Tubesheet", "Floating Head:Floating Head Flange", "Floating Head:Floating Head Backing Ring"
                    For Each flange As SPFlange In m_DataSource.colFlanges.Values
                        If flange.ComponentName = sComponentName Then DrawObj = flange
                    Next
            End Select
            ' This assignment runs after the Select, so it happens for every lookup, including
            ' unmatched names, before the result is returned.
            DrawSubroutines.Details.Control = Me
            Component = DrawObj
        End Get
    End Property

    ''' <summary>
    ''' The stored value doubles as IShellZoomable.Editable, so the shell reads and writes this same
    ''' field through the interface.
    ''' </summary>
    Public Property Editable As Boolean Implements IShellZoomable.Editable
        Set(ByVal value As Boolean)
            m_Editable = value
        End Set
        Get
            Return m_Editable
        End Get
    End Property

    Public Property DrawFractionsForBritishUnits() As Boolean
        Set(ByVal value As Boolean)
            m_DrawFractionsForBritishUnits = value
        End Set
        Get
            Return m_DrawFractionsForBritishUnits
        End Get
    End Property

    ''' <summary>
    ''' Setting this flag only stores it. Nothing in these accessors redraws the control or raises
    ''' Change, so a new orientation takes effect only when drawing next reads the field.
    ''' </summary>
    Public Property DrawVertical As Boolean
        Get
            Return m_DrawVertical
        End Get
        Set(value As Boolean)
            m_DrawVertical = value
        End Set
    End Property

End Class
