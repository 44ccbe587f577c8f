''' <summary>
''' Carries the on/off options and a diagnostic number for one drawing run, each as a stored value
''' with no logic in its getter or setter. Setting one option never changes another, so every
''' combination is held exactly as given and left to the code that reads it. A new instance has
''' every option False and DiagnosticFile 0.
''' </summary>
Friend Class SPDrawingFlags
    Private m_Visible As Boolean
    ''' <summary>
    ''' Backs DimensionToTubeSheet; the names differ, so trace uses through the property name.
    ''' </summary>
    Private m_TubeDimension As Boolean
    Private m_Internals As Boolean
    ''' <summary>
    ''' Backs DrawCompleteExchanger; it is not tied to DrawExchangerOnly or DrawEndViewsOnly, so all
    ''' three can be True together.
    ''' </summary>
    Private m_Complete As Boolean
    Private m_Border As Boolean
    Private m_NozzleShellIntersection As Boolean
    Private m_ExchangerOnly As Boolean
    Private m_EndViewsOnly As Boolean
    ''' <summary>
    ''' Backs ChangeAllNozzleStandouts; stored as given and never cleared by this class after use.
    ''' </summary>
    Private m_ChangeAllNozzleStandouts As Boolean
    Private m_InletOnLeft As Boolean
    Private m_Mechx As Boolean
    ''' <summary>
    ''' Any Short value is stored, negative values included; no check is made.
    ''' </summary>
    Private m_DiagnosticFile As Short
    Private m_TascTemaSheet As Boolean
    ''' <summary>
    ''' The three tube-style flags are separate fields: turning one on turns no other off, and all
    ''' three may be False at once.
    ''' </summary>
    Private m_DrawTubesAsCircles As Boolean
    Private m_DrawTubesAsCrosses As Boolean
    Private m_DrawTubesAsCirclesAndCrosses As Boolean
    Private m_DrawTubeLayoutDimensions As Boolean
    Private m_DisplayTubeLayoutTitles As Boolean
    Private m_DisplayTubeDetails As Boolean
    Private m_DrawDimensions As Boolean
    Private m_NozzleDesignations As Boolean
    ''' <summary>
    ''' Backs DrawFilled.
    ''' </summary>
    Private m_Filled As Boolean
    ''' <summary>
    ''' Kept apart from SPDrawingDetails.Units; this class never reads the units, so the flag can be
    ''' True whatever units are set.
    ''' </summary>
    Private m_DrawFractionsForBritishUnits As Boolean
    ''' <summary>
    ''' Rotate and DrawVertical are independent fields, so both can be True together.
    ''' </summary>
    Private m_Rotate As Boolean
    Private m_DrawVertical As Boolean
    Private m_DisplayGeometryTable As Boolean
    ''' <summary>
    ''' Backs DisplayDesignSpecBlock; like the other display options, it is read nowhere in this
    ''' class.
    ''' </summary>
    Private m_DisplayDesignSpecBlock As Boolean
    ''' <summary>
    ''' Plain flag; setting it raises no event and redraws nothing from here.
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set
            m_Visible = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes m_TubeDimension.
    ''' </summary>
    Public Property DimensionToTubeSheet() As Boolean
        Get
            Return m_TubeDimension
        End Get
        Set
            m_TubeDimension = Value
        End Set
    End Property
    Public Property DrawInternals() As Boolean
        Get
            Return m_Internals
        End Get
        Set
            m_Internals = Value
        End Set
    End Property
    Public Property DrawCompleteExchanger() As Boolean
        Get
            Return m_Complete
        End Get
        Set
            m_Complete = Value
        End Set
    End Property
    Public Property DrawBorder() As Boolean
        Get
            Return m_Border
        End Get
        Set
            m_Border = Value
        End Set
    End Property
    Public Property DrawNozzleShellIntersections() As Boolean
        Get
            Return m_NozzleShellIntersection
        End Get
        Set
            m_NozzleShellIntersection = Value
        End Set
    End Property
    Public Property DrawExchangerOnly() As Boolean
        Get
            Return m_ExchangerOnly
        End Get
        Set
            m_ExchangerOnly = Value
        End Set
    End Property
    Public Property DrawEndViewsOnly() As Boolean
        Get
            Return m_EndViewsOnly
        End Get
        Set
            m_EndViewsOnly = Value
        End Set
    End Property
    Public Property ChangeAllNozzleStandouts() As Boolean
        Get
            Return m_ChangeAllNozzleStandouts
        End Get
        Set
            m_ChangeAllNozzleStandouts = Value
        End Set
    End Property
    Public Property DrawInletOnLeft() As Boolean
        Get
            Return m_InletOnLeft
        End Get
        Set
            m_InletOnLeft = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes m_Mechx under the name Mechanical.
    ''' </summary>
    Public Property Mechanical() As Boolean
        Get
            Return m_Mechx
        End Get
        Set
            m_Mechx = Value
        End Set
    End Property
    Public Property DiagnosticFile() As Short
        Get
            Return m_DiagnosticFile
        End Get
        Set
            m_DiagnosticFile = Value
        End Set
    End Property
    Public Property TascTemaSheet() As Boolean
        Get
            Return m_TascTemaSheet
        End Get
        Set
            m_TascTemaSheet = Value
        End Set
    End Property

    Public Property DrawTubesAsCircles() As Boolean
        Get
            Return m_DrawTubesAsCircles
        End Get
        Set
            m_DrawTubesAsCircles = Value
        End Set
    End Property
    Public Property DrawTubesAsCrosses() As Boolean
        Get
            Return m_DrawTubesAsCrosses
        End Get
        Set
            m_DrawTubesAsCrosses = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored on its own, not derived from DrawTubesAsCircles and DrawTubesAsCrosses, so setting
    ''' both of those True leaves this one False.
    ''' </summary>
    Public Property DrawTubesAsCirclesAndCrosses() As Boolean
        Get
            Return m_DrawTubesAsCirclesAndCrosses
        End Get
        Set
            m_DrawTubesAsCirclesAndCrosses = Value
        End Set
    End Property

    ''' <summary>
    ''' Independent of DrawDimensions; either can be True without the other.
    ''' </summary>
    Public Property DrawTubeLayoutDimensions() As Boolean
        Get
            Return m_DrawTubeLayoutDimensions
        End Get
        Set
            m_DrawTubeLayoutDimensions = Value
        End Set
    End Property

    Public Property DisplayTubeLayoutTitles() As Boolean
        Get
            Return m_DisplayTubeLayoutTitles
        End Get
        Set
            m_DisplayTubeLayoutTitles = Value
        End Set
    End Property
    Public Property DisplayTubeDetails() As Boolean
        Get
            Return m_DisplayTubeDetails
        End Get
        Set
            m_DisplayTubeDetails = Value
        End Set
    End Property
    Public Property DrawDimensions() As Boolean
        Get
            Return m_DrawDimensions
        End Get
        Set
            m_DrawDimensions = Value
        End Set
    End Property
    Public Property NozzleDesignations() As Boolean
        Get
            Return m_NozzleDesignations
        End Get
        Set
            m_NozzleDesignations = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes m_Filled.
    ''' </summary>
    Public Property DrawFilled() As Boolean
        Get
            Return m_Filled
        End Get
        Set
            m_Filled = Value
        End Set
    End Property
    Public Property DrawFractionsForBritishUnits() As Boolean
        Get
            Return m_DrawFractionsForBritishUnits
        End Get
        Set
            m_DrawFractionsForBritishUnits = Value
        End Set
    End Property
    Public Property Rotate() As Boolean
        Get
            Return m_Rotate
        End Get
        Set
            m_Rotate = Value
        End Set
    End Property
    Public Property DrawVertical() As Boolean
        Get
            Return m_DrawVertical
        End Get
        Set
            m_DrawVertical = Value
        End Set
    End Property
    Public Property DisplayGeometryTable() As Boolean
        Get
            Return m_DisplayGeometryTable
        End Get
        Set
            m_DisplayGeometryTable = Value
        End Set
    End Property
    Public Property DisplayDesignSpecBlock() As Boolean
        Get
            Return m_DisplayDesignSpecBlock
        End Get
        Set
            m_DisplayDesignSpecBlock = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets only Rotate, to False, the value a Boolean field already starts with; every other field
    ''' keeps its default, False or 0.
    ''' </summary>
    Private Sub Class_Initialize()
        m_Rotate = False
    End Sub

    ''' <summary>
    ''' Class_Initialize is the only step New takes.
    ''' </summary>
    Public Sub New()
        Class_Initialize()
    End Sub
End Class
