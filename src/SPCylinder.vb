''' <summary>
''' Models a hollow cylindrical shell that draws itself in several views, works out its bore volume
''' and dry weight, and adds those figures to shared exchanger totals. The geometry is held in
''' length, bore diameter and wall thickness fields. The _ISPData members expose these values
''' divided by 1000, while the drawing code and the public properties use the stored values
''' unchanged. _ISPDraw.Draw swaps the overall length into the drawn length while DrawComponent
''' runs, then restores it. UseDefaultDimensions and RestoreDimensions must be called as a pair: the
''' first saves the real dimensions and puts in fixed sample values with letter labels, and the
''' second copies the saved values back.
''' </summary>
Friend Class SPCylinder
    Implements _ISPComponent
    Implements _ISPDraw
    Implements _ISPData
    Implements _ISPDrawSpecial

    ''' <summary>
    ''' Both _ISPComponent.ComponentName and _ISPData.ComponentName read and write this field, so
    ''' setting the name through either interface changes it for both.
    ''' </summary>
    Private m_ComponentName As String
    ''' <summary>
    ''' Passed unscaled to HollowCylinderWeight. In the side view, a value below 0.0001 also adds
    ''' this component's identification to the exchanger's weight message.
    ''' </summary>
    Private m_Density As Single
    ''' <summary>
    ''' Cached result, overwritten each time ComponentWeight runs. The _ISPData.Weight setter can
    ''' also replace it until the next calculation.
    ''' </summary>
    Private m_Weight As Single
    ''' <summary>
    ''' Cached bore volume, overwritten by each InternalVolume call. The _ISPData.InternalVolume
    ''' setter writes it directly without scaling.
    ''' </summary>
    Private m_Volume As Single

    ''' <summary>
    ''' Length used for drawing and for the weight and volume calculations. _ISPData.VisibleLength
    ''' maps here after scaling by 1000, and _ISPDraw.Draw replaces it with m_OverallLength for the
    ''' length of its drawing call.
    ''' </summary>
    Private m_Length As Single
    ''' <summary>
    ''' Bore diameter. Every view uses 0.5 * m_Diam as the inner radius and adds m_Thick to reach
    ''' the outer surface.
    ''' </summary>
    Private m_Diam As Single

    '
    '   Thickness of cylinder wall
    '
    Private m_Thick As Single
    Private m_NominalPipeSize As String
    Private m_Schedule As String
    ''' <summary>
    ''' _ISPData.Length reads and writes this field, not m_Length. It only becomes the drawn length
    ''' while _ISPDraw.Draw is running.
    ''' </summary>
    Private m_OverallLength As Single

    '
    ' calculation levels used to calculate length
    '
    Private m_CalculateLengthLater As Boolean
    Private m_GivenLength As Single
    '
    ' which sides of the cylinder are drawn
    '
    Private m_DrawLeftSide As Boolean
    Private m_DrawRightSide As Boolean
    ''' <summary>
    ''' Chooses which exchanger volume total receives this cylinder's volume. The default is tube
    ''' side, and any value other than tube side or shell side adds the volume to neither total.
    ''' </summary>
    Private m_Side As STDrawings.eSPProcessSide
    ''' <summary>
    ''' Passed to the envelope record and to the weight message, so it labels this component in both
    ''' outputs.
    ''' </summary>
    Private m_Identification As String
    '
    '   Unsupported length of cylinder.
    '
    Private m_UnsupportedLength As Single
    '
    ' fill
    '
    Private m_Filled As Boolean
    ''' <summary>
    ''' Only used when m_Filled is True, and then only by the side-view branch of Draw.
    ''' </summary>
    Private m_FillColour As Integer
    '
    ' full section views (cross-section)
    '
    Private m_DrawingView As STDrawings.eComponentDrawingView
    '
    '   variables to save given data
    '
    Private m_SaveLength As Single
    ''' <summary>
    ''' Filled only by UseDefaultDimensions. Calling RestoreDimensions before any save copies the
    ''' initial zero values into length, thickness and diameter.
    ''' </summary>
    Private m_SaveThick As Single
    Private m_SaveDiam As Single
    ''' <summary>
    ''' When True, Draw labels the dimensions "t", "L", "di" and "do". When False, the dimension
    ''' labels are empty strings.
    ''' </summary>
    Private m_UseDefaultData As Boolean


    ''' <summary>
    ''' Both ends start out drawn, so the side view draws a closed outline until a caller turns an
    ''' end off.
    ''' </summary>
    Private Sub Class_Initialize()

        DrawLeftSide = True
        DrawRightSide = True
        m_Side = STDrawings.eSPProcessSide.pTubeSide
        m_Filled = False

        '
        '  in order to start up on restart
        '
        m_UseDefaultData = False

    End Sub


    ''' <summary>
    ''' All defaults come from Class_Initialize, so any new default belongs there rather than here.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        Class_Initialize()

    End Sub

    '_ISPComponent Members

    Private Property _ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
        Get
            Return m_ComponentName
        End Get
        Set(ByVal value As String)
            m_ComponentName = value
        End Set
    End Property

    Private Property _ISPComponent_Density() As Single Implements _ISPComponent.Density
        Get
            Return m_Density
        End Get

        Set(ByVal value As Single)
            m_Density = value
        End Set

    End Property

    Private Property _ISPComponent_Identification() As String Implements _ISPComponent.Identification
        Get
            Return m_Identification
        End Get
        Set(ByVal value As String)
            m_Identification = value
        End Set
    End Property

    ''' <summary>
    ''' Same field as _ISPData.VisibleLength, but without the scaling by 1000.
    ''' </summary>
    Public Property Length() As Single
        Get
            Return m_Length
        End Get
        Set(ByVal Value As Single)
            m_Length = Value
        End Set
    End Property

    Public Property Diameter() As Single
        Get
            Return m_Diam
        End Get
        Set(ByVal Value As Single)
            m_Diam = Value
        End Set
    End Property

    Public Property Thickness() As Single
        Get
            Return m_Thick
        End Get
        Set(ByVal Value As Single)
            m_Thick = Value
        End Set
    End Property

    Public Property NominalPipeSize() As String
        Get
            Return m_NominalPipeSize
        End Get
        Set(ByVal Value As String)
            m_NominalPipeSize = Value
        End Set
    End Property
    Public Property Schedule() As String
        Get
            Return m_Schedule
        End Get
        Set(ByVal Value As String)
            m_Schedule = Value
        End Set
    End Property

    Public Property OverallLength() As Single
        Get
            Return m_OverallLength
        End Get
        Set(ByVal Value As Single)
            m_OverallLength = Value
        End Set
    End Property

    Friend Property CalculateLengthLater() As Boolean
        Get
            Return m_CalculateLengthLater
        End Get
        Set(ByVal Value As Boolean)
            m_CalculateLengthLater = Value
        End Set
    End Property

    Public Property DrawLeftSide() As Boolean
        Get
            Return m_DrawLeftSide
        End Get
        Set(ByVal Value As Boolean)
            m_DrawLeftSide = Value
        End Set
    End Property

    Public Property DrawRightSide() As Boolean
        Get
            Return m_DrawRightSide
        End Get
        Set(ByVal Value As Boolean)
            m_DrawRightSide = Value
        End Set
    End Property

    ''' <summary>
    ''' Width depends on the view. With m_Diam 1000 and m_Thick 10, an end view gives 1020, the half
    ''' section gives 510 (one outer radius), and every other view gives m_Length.
    ''' </summary>
    Private ReadOnly Property _ISPComponent_XSize() As Single Implements _ISPComponent.XSize
        Get
            If (m_DrawingView = STDrawings.eComponentDrawingView.cdEndViewFromFrontHead Or m_DrawingView = STDrawings.eComponentDrawingView.cdEndViewFromRearHead) Then
                Return (m_Diam + 2 * m_Thick)
            ElseIf (m_DrawingView = STDrawings.eComponentDrawingView.cdHalfSection) Then
                Return (0.5 * m_Diam + m_Thick)
            Else
                Return (m_Length)
            End If

        End Get


    End Property

    ''' <summary>
    ''' Always the outer diameter, whatever the view: with m_Diam 1000 and m_Thick 10 this returns
    ''' 1020.
    ''' </summary>
    Private ReadOnly Property _ISPComponent_YSize() As Single Implements _ISPComponent.YSize
        Get
            Return (m_Diam + 2 * m_Thick)
        End Get

    End Property

    Public Property ProcessSide() As STDrawings.eSPProcessSide
        Get

            Return Me.m_Side
        End Get
        Set(ByVal Value As STDrawings.eSPProcessSide)
            Me.m_Side = Value

        End Set
    End Property

    '_ISPData Members

    Private Property _ISPData_Angle() As Single Implements _ISPData.Angle
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
        Get
        End Get
    End Property

    Private Property _ISPData_BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_BellowsThickness() As Single Implements _ISPData.BellowsThickness
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
        Get
        End Get
    End Property

    Private Property _ISPData_ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
        Get
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Private Property _ISPData_Clearance() As Single Implements _ISPData.Clearance
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_ComponentName() As String Implements _ISPData.ComponentName
        Get
            _ISPData_ComponentName = m_ComponentName
        End Get
        Set(ByVal value As String)
            m_ComponentName = value
        End Set
    End Property

    Private Property _ISPData_Concentric() As Boolean Implements _ISPData.Concentric
        Get
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private Property _ISPData_CrownRadius() As Single Implements _ISPData.CrownRadius
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_Density() As Single Implements _ISPData.Density
        Get
            _ISPData_Density = m_Density
        End Get
        Set(ByVal value As Single)
            m_Density = value
        End Set
    End Property

    ''' <summary>
    ''' Divided by 1000 on read and multiplied by 1000 on write. A stored 1000 reads as 1, and
    ''' setting 0.5 stores 500.
    ''' </summary>
    Private Property _ISPData_Diameter() As Single Implements _ISPData.Diameter
        Get
            _ISPData_Diameter = m_Diam / 1000
        End Get
        Set(ByVal value As Single)
            m_Diam = value * 1000
        End Set
    End Property

    Private Property _ISPData_DishedHeadType() As Short Implements _ISPData.DishedHeadType
        Get
        End Get
        Set(ByVal value As Short)

        End Set
    End Property

    Private Property _ISPData_ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
        Get
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Private Property _ISPData_ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
        Get
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private ReadOnly Property _ISPData_ExpansionJointProperties() As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
        Get
        End Get
    End Property

    Private ReadOnly Property _ISPData_FlangeProperties() As FlangeProperties Implements _ISPData.FlangeProperties
        Get
        End Get
    End Property

    Private Property _ISPData_FlatHead() As Boolean Implements _ISPData.FlatHead
        Get
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private Property _ISPData_FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_FlatHeadType() As Short Implements _ISPData.FlatHeadType
        Get
        End Get
        Set(ByVal value As Short)

        End Set
    End Property

    Private Property _ISPData_FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
        Get
        End Get
    End Property

    Private Property _ISPData_Height() As Single Implements _ISPData.Height
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    ''' <summary>
    ''' Not scaled, unlike the geometry members. The value set here is replaced the next time
    ''' InternalVolume is calculated.
    ''' </summary>
    Private Property _ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
        Get
            _ISPData_InternalVolume = m_Volume
        End Get
        Set(ByVal value As Single)
            m_Volume = value
        End Set
    End Property
    Private Property _ISPData_KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_LargeDiameter() As Single Implements _ISPData.LargeDiameter
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    ''' <summary>
    ''' Maps to the overall length, not the drawn length. Setting 2.5 stores 2500 in
    ''' m_OverallLength.
    ''' </summary>
    Private Property _ISPData_Length() As Single Implements _ISPData.Length
        Get
            _ISPData_Length = m_OverallLength / 1000
        End Get
        Set(ByVal value As Single)
            m_OverallLength = value * 1000
        End Set
    End Property

    Private Property _ISPData_Location() As Single Implements _ISPData.Location
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_NetThickness() As Single Implements _ISPData.NetThickness
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
        Get
        End Get
    End Property

    Private ReadOnly Property _ISPData_NozzlePadProperties() As NozzlePadProperties Implements _ISPData.NozzlePadProperties
        Get
        End Get
    End Property

    Private ReadOnly Property _ISPData_NozzleProperties() As NozzleProperties Implements _ISPData.NozzleProperties
        Get
        End Get
    End Property

    Private ReadOnly Property _ISPData_ProcessProperties() As ProcessProperties Implements _ISPData.ProcessProperties
        Get
        End Get
    End Property

    Private Property _ISPData_PropertyIdentification(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
        Get
        End Get
        Set(ByVal value As Object)

        End Set
    End Property
    Private Property _ISPData_ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
        Get
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private ReadOnly Property _ISPData_SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
        Get
        End Get
    End Property

    Private Property _ISPData_ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
        Get
        End Get
        Set(ByVal value As Short)

        End Set
    End Property

    Private Property _ISPData_ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private Property _ISPData_ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
        Get
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Private Property _ISPData_Standout() As Single Implements _ISPData.Standout
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
        Get
        End Get
    End Property

    ''' <summary>
    ''' Scaled like Diameter: a stored wall of 10 reads as 0.01.
    ''' </summary>
    Private Property _ISPData_Thickness() As Single Implements _ISPData.Thickness
        Get
            _ISPData_Thickness = m_Thick / 1000
        End Get
        Set(ByVal value As Single)
            m_Thick = value * 1000
        End Set
    End Property

    Private ReadOnly Property _ISPData_TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
        Get
        End Get
    End Property

    ''' <summary>
    ''' Scaled view of the same field that the public UnsupportedLength property exposes unscaled.
    ''' </summary>
    Private Property _ISPData_UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
        Get
            _ISPData_UnsupportedLength = m_UnsupportedLength / 1000
        End Get
        Set(ByVal value As Single)
            m_UnsupportedLength = value * 1000
        End Set
    End Property

    ''' <summary>
    ''' The only _ISPData member that reaches m_Length, so this value is what Draw and the weight
    ''' calculations use.
    ''' </summary>
    Private Property _ISPData_VisibleLength() As Single Implements _ISPData.VisibleLength
        Get
            _ISPData_VisibleLength = m_Length / 1000
        End Get
        Set(ByVal value As Single)
            m_Length = value * 1000
        End Set
    End Property

    ''' <summary>
    ''' Passed through unscaled. ComponentWeight overwrites this field each time it runs.
    ''' </summary>
    Private Property _ISPData_Weight() As Single Implements _ISPData.Weight
        Get
            _ISPData_Weight = m_Weight
        End Get
        Set(ByVal value As Single)
            m_Weight = value
        End Set
    End Property

    Private Property _ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
        Get
        End Get
        Set(ByVal value As Short)

        End Set
    End Property

    Private Property _ISPData_Width() As Single Implements _ISPData.Width
        Get
        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    Public Property GivenLength() As Single
        Get
            Return m_GivenLength
        End Get
        Set(ByVal Value As Single)
            m_GivenLength = Value
        End Set
    End Property

    ''' <summary>
    ''' Unscaled view of the field. Writing 2000 here makes _ISPData.UnsupportedLength read 2.
    ''' </summary>
    Public Property UnsupportedLength() As Single
        Get
            Return m_UnsupportedLength
        End Get
        Set(ByVal value As Single)
            m_UnsupportedLength = value
        End Set
    End Property

    ''' <summary>
    ''' This value decides which branch Draw takes and what XSize returns.
    ''' </summary>
    Private Property _ISPDraw_DrawingView() As STDrawings.eComponentDrawingView Implements _ISPDraw.DrawingView
        Get
            Return m_DrawingView

        End Get
        Set(ByVal Value As STDrawings.eComponentDrawingView)
            m_DrawingView = Value

        End Set
    End Property

    Private Property _ISPDrawSpecial_FillColour() As Integer Implements _ISPDrawSpecial.FillColour
        Get
            Return m_FillColour
        End Get
        Set(ByVal value As Integer)
            m_FillColour = value
        End Set
    End Property

    ''' <summary>
    ''' Only the side-view branch of Draw checks this flag. The sectioned and end views ignore it.
    ''' </summary>
    Private Property _ISPDrawSpecial_Filled() As Boolean Implements _ISPDrawSpecial.Filled
        Get
            Return m_Filled
        End Get
        Set(ByVal value As Boolean)
            m_Filled = value
        End Set
    End Property

    Private Property _ISPDrawSpecial_Highlight() As Boolean Implements _ISPDrawSpecial.Highlight
        Get
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    '_ISPComponent functions
    Private Function ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight

        ' Each dimension is divided by 1000 before the call, but density is passed as stored. The
        ' result is cached in m_Weight so that Draw can add it to the totals.
        m_Weight = WeightsAndVolumes.HollowCylinderWeight(m_Diam / 1000.0, m_Thick / 1000.0, m_Length / 1000.0, m_Density)
        Return m_Weight

    End Function

    ''' <summary>
    ''' X and Y are the drawing origin, with Y on the cylinder's centreline. Only the side-view
    ''' branch advances X past the cylinder, so the sectioned and end views leave the caller's X
    ''' unchanged.
    ''' </summary>
    Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw
        Dim TextStyle As Integer
        Dim DimStyle As Integer
        Dim Size As Short
        Dim Str2 As String
        Dim Str3 As String
        Dim Str4 As String
        Dim Str5 As String

        ' Sample dimensions get letter labels; real dimensions get empty labels.
        If m_UseDefaultData Then
            Str2 = "t"
            Str3 = "L"
            Str4 = "di"
            Str5 = "do"
        Else
            Str2 = ""
            Str3 = ""
            Str4 = ""
            Str5 = ""
        End If


        Select Case m_DrawingView

            Case STDrawings.eComponentDrawingView.cdFullSection
                ' Details holds the shared drawing state. Scale10 is the spacing unit for offsets
                ' and text size.
                Dim Details As SPDrawingDetails = DrawSubroutines.Details
                With Details
                    ' Text height is twice Scale10. The font styles created here are deleted at
                    ' the end of this case unless the output is DXF.
                    Size = 2 * .Scale10
                    TextStyle = Utils.CreateAndSelectFontSize(Size, 0, Nothing)
                    ' Draws the outer outline first, then the two bore lines at plus and minus
                    ' half the diameter, which show the wall on each side.
                    Call DrawCylinder(X, Y)
                    Utils.DrawLine(X, Y + 0.5 * m_Diam, X + m_Length, Y + 0.5 * m_Diam)
                    Utils.DrawLine(X, Y - 0.5 * m_Diam, X + m_Length, Y - 0.5 * m_Diam)
                    'dash line
                    Call Utils.DashLine(X - .Scale10, 0, X + m_Length + .Scale10, 0)

                    'length dimension
                    Call Utils.HorizontalDimension(X, X + m_Length, Y + 0.5 * m_Diam + m_Thick + 4 * .Scale10, m_Length, Size, True, Str3, True, Y + 0.5 * m_Diam + m_Thick + .Scale10)

                    ' Wall thickness dimension, placed 4 * Scale10 to the right of the cylinder's
                    ' end, spanning from the outer bottom edge to the inner bottom edge.
                    Call Utils.VerticalDimensionWithTwoArrows(X + m_Length + 4 * .Scale10, X + m_Length + 4 * .Scale10, Y - 0.5 * m_Diam - m_Thick, Y - 0.5 * m_Diam, m_Thick, True, True, False, Str2)

                    'diam dimension
                    DimStyle = Utils.CreateAndSelectFontSize(Size, 90, Nothing)
                    ' Bore diameter dimension drawn with text rotated 90 degrees. The outer
                    ' diameter dimension below sits 3 * Scale10 further out so the two do not
                    ' overlap.
                    Utils.VerticalDimension(X + m_Length + 4 * .Scale10, Y - 0.5 * m_Diam, Y + 0.5 * m_Diam, m_Diam, True, Str4, True, X + m_Length + .Scale10)

                    'diameter dimension
                    Call Utils.VerticalDimension(X + m_Length + 7 * .Scale10, Y - 0.5 * m_Diam - m_Thick, Y + 0.5 * m_Diam + m_Thick, m_Diam + 2 * m_Thick, True, Str5, True, X + m_Length + .Scale10)

                    ' Deleted only for non-DXF output, once every dimension that uses these styles
                    ' has been drawn.
                    If Not .DXF Then .Drawing.ObjectDelete(TextStyle)
                    If Not .DXF Then .Drawing.ObjectDelete(DimStyle)

                End With

            ' Draws only the upper half. The axis line and both end lines start at the absolute y
            ' of 0, not at Y, and rise to the outer surface.
            Case STDrawings.eComponentDrawingView.cdHalfSection

                Call Utils.DrawLine(X, 0, X + m_Length, 0)
                Call Utils.DrawLine(X, Y + 0.5 * m_Diam, X + m_Length, Y + 0.5 * m_Diam)
                Call Utils.DrawLine(X, Y + 0.5 * m_Diam + m_Thick, X + m_Length, Y + 0.5 * m_Diam + m_Thick)

                Call Utils.DrawLine(X, 0, X, Y + 0.5 * m_Diam + m_Thick)
                Call Utils.DrawLine(X + m_Length, 0, X + m_Length, Y + 0.5 * m_Diam + m_Thick)

            ' Two concentric circles, with equal radii passed for each ellipse, centred one outer
            ' radius to the right of X and shifted by xAdd and yAdd. With m_Diam 1000 and m_Thick
            ' 10 the radii are 500 and 510 and the centre is at X + 510.
            Case STDrawings.eComponentDrawingView.cdEndViewFromFrontHead, STDrawings.eComponentDrawingView.cdEndViewFromRearHead

                With DrawSubroutines.Details
                    Call Utils.DrawEllipse(0, 0.5 * m_Diam, 0.5 * m_Diam, 0, 360, X + 0.5 * m_Diam + m_Thick + .xAdd, Y + .yAdd)
                    Call Utils.DrawEllipse(0, 0.5 * m_Diam + m_Thick, 0.5 * m_Diam + m_Thick, 0, 360, X + 0.5 * m_Diam + m_Thick + .xAdd, Y + .yAdd)

                    ' Centre-mark dash lines that extend Scale10 beyond the outer edge. The
                    ' vertical line is drawn at x = 0.
                    Call Utils.DashLine(X - .Scale10, 0, X + m_Diam + 2 * m_Thick + .Scale10, 0)
                    Call Utils.DashLine(0, Y - 0.5 * m_Diam - m_Thick - .Scale10, 0, Y + 0.5 * m_Diam + m_Thick + .Scale10)
                End With

            Case Else
                ' With both ends on, one closed polyline is drawn. Otherwise the edges are drawn
                ' one by one and each end that is turned off is left out.
                If (m_DrawLeftSide And m_DrawRightSide) Then
                    Call DrawCylinder(X, Y)

                Else
                    ' The bottom and top edges are always drawn; only the two vertical end edges
                    ' depend on the side flags.
                    Call Utils.DrawLine(X, Y - 0.5 * m_Diam - m_Thick, X + m_Length, Y - 0.5 * m_Diam - m_Thick)
                    If m_DrawRightSide Then

                        Call Utils.DrawLine(X + m_Length, Y - 0.5 * m_Diam - m_Thick, X + m_Length, Y + 0.5 * m_Diam + m_Thick)
                    End If

                    Call Utils.DrawLine(X + m_Length, Y + 0.5 * m_Diam + m_Thick, X, Y + 0.5 * m_Diam + m_Thick)
                    If m_DrawLeftSide Then

                        Call Utils.DrawLine(X, Y + 0.5 * m_Diam + m_Thick, X, Y - 0.5 * m_Diam - m_Thick)
                    End If
                End If

                ' The fill point is the middle of the side view: half the length along from X, on
                ' the centreline.
                If m_Filled Then Call Utils.AddFillDetails(X + 0.5 * m_Length, Y, m_FillColour)
                ' Advancing X by the length places the next component at this cylinder's right
                ' end. With X 0 and length 2500, X becomes 2500.
                X = X + m_Length

                ' The volume and weight are recalculated and added to the exchanger totals on
                ' every call to this branch, so drawing the same cylinder twice without resetting
                ' the totals counts it twice.
                If DrawSubroutines.Details.DrawingFlags.Mechanical Then
                    m_Volume = ISPComponent_InternalVolume()
                    m_Weight = ISPComponent_ComponentWeight()

                    ' Only the volume goes to a side-specific total. The dry weight below is added
                    ' whatever the side.
                    If (m_Side = STDrawings.eSPProcessSide.pTubeSide) Then
                        DrawSubroutines.Details.Exchanger.Weights.TubesideVolume = DrawSubroutines.Details.Exchanger.Weights.TubesideVolume + m_Volume

                    ElseIf (m_Side = STDrawings.eSPProcessSide.pShellside) Then
                        DrawSubroutines.Details.Exchanger.Weights.ShellsideVolume = DrawSubroutines.Details.Exchanger.Weights.ShellsideVolume + m_Volume

                    End If

                    DrawSubroutines.Details.Exchanger.Weights.DryWeight = DrawSubroutines.Details.Exchanger.Weights.DryWeight + m_Weight

                    ' A density of near zero gives a weight of about zero, so the component is
                    ' listed in the weight message.
                    If m_Density < 0.0001 Then
                        Call Utils.AddToWeightMessage(DrawSubroutines.Details.Exchanger, m_Identification)
                    End If

                    With DrawSubroutines.Details

                        ' X has already been advanced, so X - m_Length recovers the left edge. The
                        ' top and bottom bounds are the outer surface, for example 510 and -510
                        ' with Y at 0.
                        Call Utils.AddDetailsToEnvelope(.colEnv, X - m_Length, X, Y + 0.5 * m_Diam + m_Thick, Y - 0.5 * m_Diam - m_Thick, m_Identification, m_Diam + 2 * m_Thick, m_Length, m_Volume, m_Weight, "", m_ComponentName)

                    End With
                End If


        End Select


    End Function
    ''' <summary>
    ''' Bore volume only: the wall is left out because only the inner diameter and the length are
    ''' passed. Stored values of 1000 and 2500 become D 1 and L 2.5.
    ''' </summary>
    Private Function ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
        Dim D As Single
        Dim L As Single

        D = m_Diam / 1000.0
        L = m_Length / 1000.0

        m_Volume = WeightsAndVolumes.SolidCylinderVolume(D, L)
        Return m_Volume

    End Function

    ''' <summary>
    ''' Copies back the values saved by UseDefaultDimensions and turns the letter labels off.
    ''' </summary>
    Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions


        '
        '   turn off setting of default dimensions
        '
        m_UseDefaultData = False

        m_Length = m_SaveLength
        m_Thick = m_SaveThick
        m_Diam = m_SaveDiam

    End Function


    ''' <summary>
    ''' Calls must come in pairs with RestoreDimensions. A second call before restoring saves the
    ''' sample values over the real ones, and the real values are then lost.
    ''' </summary>
    Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions
        '
        ' turn on setting of default dimensions which is turned off
        ' by properties like height, diameter, ....
        '
        m_UseDefaultData = True

        '
        ' save current values
        '
        m_SaveLength = m_Length
        m_SaveThick = m_Thick
        m_SaveDiam = m_Diam

        '
        ' default values
        '
        m_Length = 2500
        ' The sample cylinder has a length of 2500 and a wall of 10. With the diameter below, its
        ' outer diameter is 1020.
        m_Thick = 10
        m_Diam = 1000


    End Function


    'ISPDraw

    Private Function _ISPDraw_Draw() As Integer Implements _ISPDraw.Draw

        ' The drawn length is saved so that the overall length can be used only during this
        ' drawing call.
        Dim L As Single
        L = m_Length

        m_Length = m_OverallLength

        ' While DrawComponent runs, Length, VisibleLength, XSize and every drawing calculation see
        ' the overall length.
        Call ComponentDrawingRoutines.DrawComponent(Me)
        m_Length = L

    End Function


    ''' <summary>
    ''' Draws the outer rectangle as a closed polyline. The fifth point repeats the first to close
    ''' the outline, and X and Y are not changed. With m_Diam 1000, m_Thick 10 and Y 0, the top edge
    ''' is at 510 and the bottom edge at -510.
    ''' </summary>
    Private Function DrawCylinder(ByRef X As Single, ByRef Y As Single) As Integer
        Dim Coords_X(0 To 4) As Single
        Dim Coords_Y(0 To 4) As Single

        Coords_X(0) = X
        Coords_Y(0) = Y + 0.5 * m_Diam + m_Thick

        Coords_X(1) = X + m_Length
        Coords_Y(1) = Y + 0.5 * m_Diam + m_Thick


        Coords_X(2) = X + m_Length
        Coords_Y(2) = Y - 0.5 * m_Diam - m_Thick


        Coords_X(3) = X
        Coords_Y(3) = Y - 0.5 * m_Diam - m_Thick

        Coords_X(4) = X
        Coords_Y(4) = Y + 0.5 * m_Diam + m_Thick


        Call Utils.DrawPolyLine(5, Coords_X, Coords_Y)

    End Function
End Class
