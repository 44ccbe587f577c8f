' Holds the dimensions of a saddle support under an exchanger shell and draws it, either as a
' detailed mechanical elevation with a plan view or as a simple nine-point outline. Public
' properties take and return millimetres, while SaddleSupportProperties keeps most lengths in
' metres, so each accessor multiplies or divides by 1000. The _ISPData members give location and
' standout in metres over mm fields. _ISPComponent_Draw draws horizontal saddles inline, using
' DrawMechSupportBoltHole for the plan holes, and hands vertical saddles to DrawVerticalSupport.
' Both read the shared Details object and need Cylinder set first; the mechanical path also needs
' CurrentFont, FontSize, ScaleBottom and ScaleXSize.
Imports ATVDrawUtils
''' <summary>
''' The three interfaces are implemented through Private members, so those members can be reached
''' only through a reference typed as the interface, while the Public and Friend properties serve
''' direct callers. Several _ISPData members share a backing field with a public property or with an
''' _ISPComponent member, so a write through one view is seen through the others.
''' </summary>
Friend Class SPSupport
    Implements _ISPComponent, _ISPData, _ISPDraw

    ''' <summary>
    ''' Created in Class_Initialize and exposed through _ISPData_SaddleSupportProperties. All the mm
    ''' properties below read and write it, and Draw copies its values into locals. Lengths in it
    ''' are in metres. Angles, counts, bolt type, support type and the wrapper flag are kept as
    ''' given.
    ''' </summary>
    Private m_SaddleSupportProperties As SaddleSupportProperties
    Private m_ComponentName As String
    Private m_Density As Single
    Private m_Weight As Single
    Private m_Volume As Single
    ''' <summary>
    ''' Kept as the enum. _ISPData_WeldedTo reads and writes the same field as a Short and converts
    ''' by the enum's underlying value.
    ''' </summary>
    Private m_WeldedTo As mEnums.eSupportWeldedTo
    ''' <summary>
    ''' Standout in millimetres, taken downward from the shell centre line, since Draw puts the
    ''' baseplate underside at y = -m_Standout while the shell bottom sits at -0.5 × outside
    ''' diameter. _ISPData_Standout gives the same field in metres, and the non-mechanical branch of
    ''' Draw overwrites it with the outline depth it computes.
    ''' </summary>
    Private m_Standout As Single
    ''' <summary>
    ''' Kept in millimetres, and _ISPData_Location reads and writes it in metres. It is separate
    ''' from Location, which lives in SupportPosition and is the position that Draw and
    ''' DrawMechSupportBoltHole actually use.
    ''' </summary>
    Private m_TrueLocation As Single
    Private m_MinLocation As Single
    Private m_XLocation As Single
    Private m_Width As Single
    Private m_Clash As Boolean
    Private m_DrawPlanView As Boolean
    ''' <summary>
    ''' Supplies Diameter and Thickness, from which the shell outside diameter Diameter + 2 ×
    ''' Thickness is formed. Every drawing path that reaches the shell geometry reads it without a
    ''' Nothing check, so it has to be assigned through Cylinder before Draw runs.
    ''' </summary>
    Private m_Cyl As SPCylinder
    ''' <summary>
    ''' Picks the fixed or sliding detailing: a round hole or a slot in the plan, the end of a
    ''' two-bolt saddle that carries the web, the Fixed or Sliding label, and the end of the simple
    ''' outline where the inner vertical line sits.
    ''' </summary>
    Private m_Fixed As Boolean
    ''' <summary>
    ''' Read only by the non-mechanical outline in Draw. When this height plus the shell radius
    ''' reaches past the default outline bottom, the outline is deepened to clear it.
    ''' </summary>
    Private m_NozzleHeight As Single
    ''' <summary>
    ''' The lower limit that the mechanical plan views are kept above. Each plan view's lowest point
    ''' plus a margin is compared with it, raised by a quarter of m_ScaleXSize when more than the
    ''' exchanger is drawn, to decide whether to shrink the plan to half or quarter size.
    ''' </summary>
    Private m_ScaleBottom As Single
    ''' <summary>
    ''' Reference width for the size tests. A plan dimension narrower than 3% of it is annotated
    ''' with AnnotateWithTwoArrows instead of Annotate. A plan length of at least 10% of it gets a
    ''' centre line rather than a short arrowed dimension.
    ''' </summary>
    Private m_ScaleXSize As Single
    ''' <summary>
    ''' Text height for bolt labels and for the rotated fonts made during a mechanical draw. At the
    ''' end of a horizontal saddle, Draw also copies it into Details.Drawing.TextHeight, and for DXF
    ''' output half of it becomes DXFTextHeight.
    ''' </summary>
    Private m_FontSize As Short
    ''' <summary>
    ''' Font handle supplied by the caller through the write-only CurrentFont. The mechanical
    ''' routines reselect it before deleting the rotated font they created, so it must hold a valid
    ''' font before a mechanical draw on screen.
    ''' </summary>
    Private m_OldFont As Integer
    Private m_Identification As String
    Private m_ActualLocation As Single
    ''' <summary>
    ''' Controls DrawVerticalSupport. Supports 1 and 2 are drawn on opposite sides of the shell,
    ''' only 1 also gets the plan view, and 3 or 4 draw nothing.
    ''' </summary>
    Private m_SupportNumber As Short

    ''' <summary>
    ''' Converts degrees to radians in the chord, sagitta and rib-angle formulas below.
    ''' </summary>
    Private Const Pi As Double = 3.14159265358979 'Mathematical constant for Pi

    ''' <summary>
    ''' Rounds a length in mm up to the drawing step, for a baseplate length that was not entered.
    ''' In US units the step is 12.7 mm, found by counting half inches and taking the ceiling of
    ''' that count. Otherwise the result is the next multiple of 10 at or above the input. Exact
    ''' steps are kept, so 930 stays 930, and 0 gives 0.
    ''' </summary>
    Private Function RoundUpSupport(ByRef vValue As Single) As Single
        'Rounds up values
        'Used when calculating baseplate length for mech. drawings.

        Dim vtemp As Short
        Dim vtemp3 As Single
        ' The rounding step depends on Details.Units. US units round up to half-inch steps of
        ' 12.7 mm; SI and metric units round up to multiples of 10.
        If Details.Units = eUnits.English Then
            'Imperial conversion
            vtemp3 = vValue * 2.0 / 25.4
            ' CShort rounds to the nearest whole number, with halves going to even, instead of
            ' truncating, so the count can land on either side of the exact value. 1005 mm is
            ' about 79.13 half inches, and CShort gives 79. A count that does not fit in a Short
            ' raises an overflow.
            vtemp = CShort(vtemp3)
            ' One is added only when rounding went down, which turns the nearest-integer result
            ' into a ceiling. 79 becomes 80 for the 1005 mm case. For 1000 mm, about 78.74, CShort
            ' already gives 79 and nothing is added.
            If vtemp3 > vtemp Then
                vtemp = vtemp + 1
            End If
            ' Converts the half-inch count back to mm, so US results are always multiples of 12.7.
            ' The two cases above give 80 × 12.7 = 1016 and 79 × 12.7 = 1003.3.
            RoundUpSupport = 25.4 * vtemp / 2.0
        Else
            'Metric Conversion
            RoundUpSupport = CShort(vValue)
            If vValue > RoundUpSupport Then
                RoundUpSupport = RoundUpSupport + 1
            End If
            'Round to nearest 10mm (or 0.5").
            RoundUpSupport = CShort(vValue / 10) * 10
            ' A result equal to the input is kept, so exact multiples of 10 are not pushed to the
            ' next step.
            If RoundUpSupport < vValue Then
                RoundUpSupport = RoundUpSupport + 10
            End If
        End If
    End Function

    ''' <summary>
    ''' Draws one bolt hole in the plan view of a mechanical horizontal saddle, with radius 20 ×
    ''' fScale and a centre cross 40 × fScale each way. A fixed support gets a full circle. A
    ''' sliding one gets a half circle plus two parallel lines out to the baseplate edge on the side
    ''' that LeftHole names, forming a slot.
    ''' </summary>
    Private Sub DrawMechSupportBoltHole(ByRef LeftHole As Boolean, ByRef XCentre As Single, ByRef YCentre As Single, ByRef fScale As Single)
        'Draws Bolt Hole on baseplate of saddle support for mechanical drawings.

        Dim PlatePosition As Single = m_SaddleSupportProperties.SupportPosition * 1000
        Dim PlateWidth As Single = m_SaddleSupportProperties.BaseplateWidth * 1000
        ' Fixed holes are plain circles with no slot, so LeftHole has no effect in this case.
        If m_Fixed Then
            Dim objectID As Short = 0
            Dim X1 As Single = fScale * 20
            Dim Y1 As Single = fScale * 20
            ' DrawEllipse is given the centre plus Details.xAdd and Details.yAdd, as the DrawArc
            ' calls in Draw are, whereas the Utils.DrawLine calls in this routine take the
            ' coordinates without them.
            Utils.DrawEllipse(objectID, X1, Y1, 0.0!, 360.0!, XCentre + Details.xAdd, YCentre + Details.yAdd)
        Else
            ' The left slot opens toward the plate's left edge. The arc from -90 to 90 degrees
            ' closes the hole end, and the two lines at YCentre ± 20 × fScale run from that edge
            ' to the hole centre, meeting the arc's end points.
            If LeftHole Then
                Dim objectID As Short = 0
                Dim Y1 As Single = fScale * 20
                Dim X1 As Single = fScale * 20
                Dim Start As Single = -90.0!
                Dim EndAngle As Single = 90.0!
                Utils.DrawEllipse(objectID, Y1, X1, Start, EndAngle, XCentre + Details.xAdd, YCentre + Details.yAdd)
                ' The short stretch of plate edge across the slot mouth is drawn with the thick
                ' white pen. BoldPen is then reselected, so the slot sides and the centre cross
                ' use it.
                Details.Drawing.ObjectSelect(Details.Pens.ThickWhitePen)
                Utils.DrawLine(PlatePosition - fScale * 0.5 * PlateWidth, YCentre - fScale * 20.0!, PlatePosition - fScale * 0.5 * PlateWidth, YCentre + fScale * 20.0!)
                Details.Drawing.ObjectSelect(Details.Pens.BoldPen)
                Utils.DrawLine(PlatePosition - fScale * 0.5 * PlateWidth, YCentre + fScale * 20.0!, XCentre, YCentre + fScale * 20.0!)
                Utils.DrawLine(PlatePosition - fScale * 0.5 * PlateWidth, YCentre - fScale * 20.0!, XCentre, YCentre - fScale * 20.0!)
            Else
                ' The right slot mirrors the left one. The arc runs from 90 to 270 degrees, and
                ' the lines go from the hole centre out to PlatePosition + fScale × 0.5 ×
                ' PlateWidth.
                Dim objectID As Short = 0
                Dim Y1 As Single = fScale * 20
                Dim X1 As Single = fScale * 20
                Dim Start As Single = 90.0!
                Dim EndAngle As Single = 270.0!
                Utils.DrawEllipse(objectID, Y1, X1, Start, EndAngle, XCentre + Details.xAdd, YCentre + Details.yAdd)
                Details.Drawing.ObjectSelect(Details.Pens.ThickWhitePen)
                Utils.DrawLine(PlatePosition + fScale * 0.5 * PlateWidth, YCentre - fScale * 20.0!, PlatePosition + fScale * 0.5 * PlateWidth, YCentre + fScale * 20.0!)
                Details.Drawing.ObjectSelect(Details.Pens.BoldPen)
                Utils.DrawLine(XCentre, YCentre + fScale * 20.0!, PlatePosition + fScale * 0.5 * PlateWidth, YCentre + fScale * 20.0!)
                Utils.DrawLine(XCentre, YCentre - fScale * 20.0!, PlatePosition + fScale * 0.5 * PlateWidth, YCentre - fScale * 20.0!)
            End If
        End If
        ' The cross is drawn for every hole with whatever pen is current: BoldPen after a slot, or
        ' the pen the caller left selected for a fixed hole.
        Utils.DrawLine(XCentre, YCentre - fScale * 40.0!, XCentre, YCentre + fScale * 40.0!)
        Utils.DrawLine(XCentre - fScale * 40.0!, YCentre, XCentre + fScale * 40.0!, YCentre)
    End Sub

    ''' <summary>
    ''' Class constructor.
    ''' </summary>
    Private Sub Class_Initialize()
        ' Class constructor.
        m_SaddleSupportProperties = New SaddleSupportProperties()
        ' No clash is assumed at first, and the plan view is on by default. Both the horizontal
        ' branch of Draw and DrawVerticalSupport skip their plan view when DrawPlanView is False.
        m_Clash = False
        m_DrawPlanView = True
    End Sub
    ''' <summary>
    ''' All setup happens in Class_Initialize. Without it, m_SaddleSupportProperties would be
    ''' Nothing and any access to the dimension properties would raise a NullReferenceException.
    ''' </summary>
    Public Sub New()
        Class_Initialize()
    End Sub

    ''' <summary>
    ''' Class destructor.
    ''' </summary>
    Private Sub Class_Terminate()
        ' Class destructor.
        m_SaddleSupportProperties = Nothing
    End Sub

    ''' <summary>
    ''' Shares m_ComponentName with _ISPData_ComponentName, and Draw passes that field to the
    ''' envelope, so the name recorded there is the one last set through either interface.
    ''' </summary>
    Private Property _ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
        Get
            Return m_ComponentName
        End Get
        Set(ByVal value As String)
            m_ComponentName = value
        End Set
    End Property

    ''' <summary>
    ''' Shares m_Density with _ISPData_Density, so both interfaces see the same value.
    ''' </summary>
    Private Property _ISPComponent_Density() As Single Implements _ISPComponent.Density
        Get
            Return m_Density
        End Get
        Set(ByVal value As Single)
            m_Density = value
        End Set
    End Property

    ''' <summary>
    ''' m_Identification is passed to Utils.AddDetailsToEnvelope at the end of a mechanical draw.
    ''' </summary>
    Private Property _ISPComponent_Identification() As String Implements _ISPComponent.Identification
        Get
            Return m_Identification
        End Get
        Set(ByVal value As String)
            m_Identification = value
        End Set
    End Property


    ''' <summary>
    ''' Get, set support weld.
    ''' </summary>
    Public Property WeldedTo() As mEnums.eSupportWeldedTo
        Get
            Return m_WeldedTo
        End Get
        Set(ByVal value As mEnums.eSupportWeldedTo)
            m_WeldedTo = value
        End Set
    End Property

    ''' <summary>
    ''' Get, set support stand out in mm.
    ''' </summary>
    Public Property Standout() As Single
        Get
            Return m_Standout
        End Get
        Set(ByVal value As Single)
            m_Standout = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the location of the saddle support.
    ''' </summary>
    Public Property Location() As Single
        Get
            ' SupportPosition is stored in metres and returned here in millimetres. Setting
            ' Location to 2500 stores 2.5, and Draw then places the saddle centre at x = 2500.
            Return m_SaddleSupportProperties.SupportPosition * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.SupportPosition = value / 1000
        End Set
    End Property
    Public Property TrueLocation() As Single
        Get
            Return m_TrueLocation
        End Get
        Set(ByVal value As Single)
            m_TrueLocation = value
        End Set
    End Property

    Public Property MinLocation() As Single
        'This is the nearest location that the support could be
        'moved to without clashing.
        Get
            Return m_MinLocation
        End Get
        Set(ByVal value As Single)
            m_MinLocation = value
        End Set
    End Property

    Public Property XLocation() As Single
        Get
            Return m_XLocation
        End Get
        Set(ByVal value As Single)
            m_XLocation = value
        End Set
    End Property

    Public Property Width() As Single
        Get
            Return m_Width
        End Get
        Set(ByVal value As Single)
            m_Width = value
        End Set
    End Property

    ''' <summary>
    ''' Get, set support contact angle in degrees.
    ''' </summary>
    Public Property ContactAngle() As Single
        Get
            ' Passed through unchanged in degrees, unlike the length properties. Draw uses it only
            ' to size a horizontal baseplate whose length is zero, as the chord OD ×
            ' sin(ContactAngle / 2) plus 50 mm.
            Return m_SaddleSupportProperties.ContactAngle
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.ContactAngle = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the thickness of saddle web.
    ''' </summary>
    Public Property WebThickness() As Single
        Get
            ' Like the other length properties below, the getter multiplies the stored metre value
            ' by 1000 and the setter divides by 1000. Setting 12 stores 0.012, and reading gives
            ' 12 again, within Single rounding.
            Return m_SaddleSupportProperties.WebThickness * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.WebThickness = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Get, set support baseplate thickness in mm.
    ''' </summary>
    Public Property BaseplateThickness() As Single
        Get
            ' In the four-bolt mechanical elevation this value also sets the width of the central
            ' web, which is drawn 2 × BaseplateThickness wide, and the inset of the two outer
            ' lines from the baseplate ends.
            Return m_SaddleSupportProperties.BaseplateThickness * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.BaseplateThickness = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Get, set baseplate length
    ''' </summary>
    Public Property BaseplateLength() As Single
        Get
            ' A value of zero, or anything up to 0.0001 mm, makes the drawing code derive the
            ' plate length instead. A horizontal saddle uses its contact angle for this, and a
            ' vertical saddle's plan uses Angle.
            Return m_SaddleSupportProperties.BaseplateLength * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.BaseplateLength = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Get, set baseplate width
    ''' </summary>
    Public Property BaseplateWidth() As Single
        Get
            ' For a vertical saddle, Draw exchanges width and length when the stored length is the
            ' larger, so DrawVerticalSupport always receives the smaller of the two as the
            ' baseplate length.
            Return m_SaddleSupportProperties.BaseplateWidth * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.BaseplateWidth = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets a value specifying the presence of wrapper plates.
    ''' </summary>
    Public Property WrapperPlate() As Boolean
        Get
            Return m_SaddleSupportProperties.WrapperPlate
        End Get
        Set(ByVal value As Boolean)
            m_SaddleSupportProperties.WrapperPlate = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the width of the wrapper plate.
    ''' </summary>
    Public Property WrapperWidth() As Single
        Get
            ' When this is zero (up to 0.0001 mm), a four-bolt elevation draws its wrapper sides
            ' 25 mm inside each baseplate edge and leaves out the wrapper's flat top line.
            Return m_SaddleSupportProperties.WrapperWidth * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.WrapperWidth = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the thickness of the wrapper plate.
    ''' </summary>
    Public Property WrapperThickness() As Single
        Get
            Return m_SaddleSupportProperties.WrapperThickness * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.WrapperThickness = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Gets ord sets wrapper corner radius in mm.
    ''' </summary>
    Public Property WrapperCornerRadius() As Single
        Get
            Return m_SaddleSupportProperties.WrapperCornerRadius * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.WrapperCornerRadius = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the included angle of the wrapper plate in degrees.
    ''' </summary>
    Public Property WrapperAngle() As Single
        Get
            ' Degrees. Draw turns it into the height at which the wrapper ends above the shell
            ' bottom, 0.5 × OD × (1 − cos(WrapperAngle / 2)). For 120 degrees on a 1020 mm shell,
            ' that height is 255 mm.
            Return m_SaddleSupportProperties.WrapperAngle
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.WrapperAngle = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the number of baseplate holes.
    ''' </summary>
    Public Property NumberOfBolts() As Short
        Get
            ' Only 2 and 4 produce a mechanical drawing. Draw skips every other count, including
            ' the envelope entry.
            Return m_SaddleSupportProperties.NumberOfBolts
        End Get
        Set(ByVal value As Short)
            m_SaddleSupportProperties.NumberOfBolts = value
        End Set
    End Property

    ''' <summary>
    ''' Get, set the diameter of baseplate holes.
    ''' </summary>
    Public Property BoltDiameter() As Single
        Get
            Return m_SaddleSupportProperties.BoltDiameter * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.BoltDiameter = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the bolt type.
    '''</summary>
    Public Property BoltType() As String
        Get
            ' Trimmed on both read and write, so leading or trailing spaces never reach the bolt
            ' label that Draw writes.
            Return Trim(m_SaddleSupportProperties.BoltType)
        End Get
        Set(ByVal value As String)
            m_SaddleSupportProperties.BoltType = Trim(value)
        End Set
    End Property

    Friend Property Clash() As Boolean
        'This is set if there is a clash elsewhere when deciding
        'whether or not to move the support
        Get
            Return m_Clash
        End Get
        Set(ByVal value As Boolean)
            m_Clash = value
        End Set
    End Property

    Public Property Cylinder() As SPCylinder
        'Saddle position must be inside cylinder to be valid.
        Get
            Return m_Cyl
        End Get
        Set(ByVal value As SPCylinder)
            m_Cyl = value
        End Set
    End Property

    Public Property Fixed() As Boolean
        Get
            Return m_Fixed
        End Get
        Set(ByVal value As Boolean)
            m_Fixed = value
        End Set
    End Property

    Friend Property NozzleHeight() As Single
        Get
            Return m_NozzleHeight
        End Get
        Set(ByVal value As Single)
            m_NozzleHeight = value
        End Set
    End Property

    Friend Property ScaleBottom() As Single
        Get
            Return m_ScaleBottom
        End Get
        Set(ByVal value As Single)
            m_ScaleBottom = value
        End Set
    End Property

    Friend Property ScaleXSize() As Single
        Get
            Return m_ScaleXSize
        End Get
        Set(ByVal value As Single)
            m_ScaleXSize = value
        End Set
    End Property

    ''' <summary>
    ''' Draw passes this value to DrawSubroutines.Annotate through a local variable and stores the
    ''' local's value back here afterwards. DrawVerticalSupport passes the property to Annotate
    ''' directly.
    ''' </summary>
    Public Property FontSize() As Short
        'Returns current window font size.
        Get
            Return m_FontSize
        End Get
        Set(ByVal value As Short)
            m_FontSize = value
        End Set
    End Property

    ''' <summary>
    ''' Both size members report 0 for this component.
    ''' </summary>
    Private ReadOnly Property _ISPComponent_XSize() As Single Implements _ISPComponent.XSize
        Get
            Return 0
        End Get
    End Property

    Private ReadOnly Property _ISPComponent_YSize() As Single Implements _ISPComponent.YSize
        Get
            Return 0
        End Get
    End Property

    Private Property _ISPData_Angle() As Single Implements _ISPData.Angle
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_BaffleProperties() As BaffleProperties Implements _ISPData.BaffleProperties
        Get

        End Get
    End Property

    Private Property _ISPData_BellowsDiameter() As Single Implements _ISPData.BellowsDiameter
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_BellowsThickness() As Single Implements _ISPData.BellowsThickness
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_BeltProperties() As BeltProperties Implements _ISPData.BeltProperties
        Get

        End Get
    End Property

    Private Property _ISPData_ChannelsideHubLength() As Single Implements _ISPData.ChannelsideHubLength
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_ChannelsideSpigotDepth() As Single Implements _ISPData.ChannelsideSpigotDepth
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_ChannelsideWeldedJointType() As String Implements _ISPData.ChannelsideWeldedJointType
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Private Property _ISPData_Clearance() As Single Implements _ISPData.Clearance
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_ComponentName() As String Implements _ISPData.ComponentName
        Get
            Return m_ComponentName
        End Get
        Set(ByVal Value As String)
            m_ComponentName = Value
        End Set
    End Property

    Private Property _ISPData_Concentric() As Boolean Implements _ISPData.Concentric
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private Property _ISPData_CrownRadius() As Single Implements _ISPData.CrownRadius
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_Density() As Single Implements _ISPData.Density
        Get
            Return m_Density
        End Get
        Set(ByVal Value As Single)
            m_Density = Value
        End Set
    End Property

    Private Property _ISPData_Diameter() As Single Implements _ISPData.Diameter
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_DishedHeadType() As Short Implements _ISPData.DishedHeadType
        Get

        End Get
        Set(ByVal Value As Short)

        End Set
    End Property

    Private Property _ISPData_ExchangerOrientation() As String Implements _ISPData.ExchangerOrientation
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    Private Property _ISPData_ExpansionBellows() As Boolean Implements _ISPData.ExpansionBellows
        Get

        End Get
        Set(ByVal Value As Boolean)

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
        Set(ByVal Value As Boolean)

        End Set
    End Property

    Private Property _ISPData_FlatHeadSetInDistance() As Single Implements _ISPData.FlatHeadSetInDistance
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_FlatHeadType() As Short Implements _ISPData.FlatHeadType
        Get

        End Get
        Set(ByVal Value As Short)

        End Set
    End Property

    Private Property _ISPData_FlatHeadWidth() As Single Implements _ISPData.FlatHeadWidth
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_GeneralDataProperties() As GeneralDataProperties Implements _ISPData.GeneralDataProperties
        Get

        End Get
    End Property

    Private Property _ISPData_Height() As Single Implements _ISPData.Height
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    ''' <summary>
    ''' The getter always reports 0. The setter keeps the value in m_Volume, which Draw passes to
    ''' the envelope.
    ''' </summary>
    Private Property _ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
        Get
            Return 0
        End Get
        Set(ByVal Value As Single)
            m_Volume = Value
        End Set
    End Property

    Private Property _ISPData_KnuckleRadius() As Single Implements _ISPData.KnuckleRadius
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_LargeDiameter() As Single Implements _ISPData.LargeDiameter
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_Length() As Single Implements _ISPData.Length
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    ''' <summary>
    ''' Converts between the metres of this interface and the millimetres in m_TrueLocation, so
    ''' setting 2.5 stores 2500. It does not touch SupportPosition, so it does not move the drawn
    ''' saddle.
    ''' </summary>
    Private Property _ISPData_Location() As Single Implements _ISPData.Location
        Get
            Return m_TrueLocation / 1000
        End Get
        Set(ByVal Value As Single)
            m_TrueLocation = Value * 1000
        End Set
    End Property

    Private Property _ISPData_NetThickness() As Single Implements _ISPData.NetThickness
        Get

        End Get
        Set(ByVal Value As Single)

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

    Private Property _ISPData_Item(ByVal PropertyIdentification As String) As Object Implements _ISPData.Item
        Get

        End Get
        Set(ByVal Value As Object)

        End Set
    End Property

    Private Property _ISPData_ReinforcingPad() As Boolean Implements _ISPData.ReinforcingPad
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Exposes m_SaddleSupportProperties, the object that all the mm properties of this class read
    ''' and write.
    ''' </summary>
    Private ReadOnly Property _ISPData_SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
        Get
            Return m_SaddleSupportProperties
        End Get
    End Property

    Private Property _ISPData_ShellsideHubLength() As Single Implements _ISPData.ShellsideHubLength
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_ShellsideJointType() As Short Implements _ISPData.ShellsideJointType
        Get

        End Get
        Set(ByVal Value As Short)

        End Set
    End Property

    Private Property _ISPData_ShellsideSpigotDepth() As Single Implements _ISPData.ShellsideSpigotDepth
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_ShellsideWeldedJointType() As String Implements _ISPData.ShellsideWeldedJointType
        Get

        End Get
        Set(ByVal Value As String)

        End Set
    End Property

    ''' <summary>
    ''' Metres on this interface and mm in the field, so setting 0.8 stores 800. The non-mechanical
    ''' branch of Draw overwrites the field, so a value read after such a draw is the outline depth
    ''' it computed.
    ''' </summary>
    Private Property _ISPData_Standout() As Single Implements _ISPData.Standout
        Get
            Return m_Standout / 1000
        End Get
        Set(ByVal Value As Single)
            m_Standout = Value * 1000
        End Set
    End Property

    Private ReadOnly Property _ISPData_ThermosyphonProperties() As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
        Get

        End Get
    End Property

    Private Property _ISPData_Thickness() As Single Implements _ISPData.Thickness
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private ReadOnly Property _ISPData_TubeProperties() As TubeProperties Implements _ISPData.TubeProperties
        Get

        End Get
    End Property

    Private Property _ISPData_UnsupportedLength() As Single Implements _ISPData.UnsupportedLength
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private Property _ISPData_VisibleLength() As Single Implements _ISPData.VisibleLength
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    Private ReadOnly Property ISPData_WebThickness() As Single
        Get

        End Get

    End Property

    ''' <summary>
    ''' m_Weight is set only through this interface and is passed to the envelope by Draw.
    ''' </summary>
    Private Property _ISPData_Weight() As Single Implements _ISPData.Weight
        Get
            Return m_Weight
        End Get
        Set(ByVal Value As Single)
            m_Weight = Value
        End Set
    End Property

    ''' <summary>
    ''' Converts the enum to a Short on read and back on write. A Short that matches no member of
    ''' the enum is still stored as it is.
    ''' </summary>
    Private Property _ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
        Get
            Return m_WeldedTo
        End Get
        Set(ByVal Value As Short)
            m_WeldedTo = Value
        End Set
    End Property

    Private Property _ISPData_Width() As Single Implements _ISPData.Width
        Get

        End Get
        Set(ByVal Value As Single)

        End Set
    End Property

    ''' <summary>
    ''' When False, the horizontal mechanical drawing skips the whole plan view, including its
    ''' holes, dimensions, bolt labels and the rotated font. The vertical support's plan view is
    ''' skipped too.
    ''' </summary>
    Friend Property DrawPlanView() As Boolean
        Get
            Return m_DrawPlanView
        End Get
        Set(ByVal value As Boolean)
            m_DrawPlanView = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. The value is kept only so that it can be reselected at the end of a mechanical
    ''' draw, before the temporary rotated font is deleted.
    ''' </summary>
    Public WriteOnly Property CurrentFont() As Integer
        Set(ByVal value As Integer)
            m_OldFont = value
        End Set
    End Property


    Public Property ActualLocation() As Single
        Get
            Return m_ActualLocation
        End Get
        Set(ByVal value As Single)
            m_ActualLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the thickness of the saddle ribs.
    ''' </summary>
    Public Property RibThickness() As Single
        Get
            ' When zero (up to 0.0001 mm), the plan view of a vertical saddle draws its ribs with
            ' BaseplateThickness instead. Horizontal saddles use the value as given.
            Return m_SaddleSupportProperties.RibThickness * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.RibThickness = value / 1000
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the number of ribs.
    ''' </summary>
    Public Property NumberOfRibs() As Short
        Get
            ' Draw recognises 1, 2 and 3: one rib at mid-length, one at each end, or all three.
            ' Any other value draws the plan view without ribs.
            Return m_SaddleSupportProperties.NumberOfRibs
        End Get
        Set(ByVal value As Short)
            m_SaddleSupportProperties.NumberOfRibs = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the saddle type.
    ''' </summary>
    Public Property SupportType() As mEnums.eSupportType
        Get
            ' eVertical sends a mechanical draw to DrawVerticalSupport. Every other value is drawn
            ' as a horizontal saddle.
            Return m_SaddleSupportProperties.SupportType
        End Get
        Set(ByVal value As mEnums.eSupportType)
            m_SaddleSupportProperties.SupportType = value
        End Set
    End Property

    ''' <summary>
    ''' Gets ord sets saddle rib height in mm.
    ''' </summary>
    Public Property RibHeight() As Single
        Get
            Return m_SaddleSupportProperties.RibHeight * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.RibHeight = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the orientation angle of the saddle.
    ''' </summary>
    Public Property Angle() As Single
        Get
            ' Draw passes this to DrawVerticalSupport as m_Angle. There it stands in for the
            ' contact angle in the chord formula when the vertical baseplate length is zero.
            Return m_SaddleSupportProperties.Angle
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.Angle = value
        End Set
    End Property
    Public Property HoleDiameter() As Single
        Get
            Return m_SaddleSupportProperties.HoleDiameter * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.HoleDiameter = value / 1000
        End Set
    End Property
    Public Property HoleLongitudinalLocation() As Single
        Get
            Return m_SaddleSupportProperties.HoleLongitudinalLocation * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.HoleLongitudinalLocation = value / 1000
        End Set
    End Property
    Public Property HoleTransverseLocation() As Single
        Get
            Return m_SaddleSupportProperties.HoleTransverseLocation * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.HoleTransverseLocation = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the width of a vertical saddle's web.
    ''' </summary>
    Public Property WebWidth() As Single
        Get
            Return m_SaddleSupportProperties.WebWidth * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.WebWidth = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the length of a vertical saddle's web.
    ''' </summary>
    Public Property WebLength() As Single
        Get
            Return m_SaddleSupportProperties.WebLength * 1000
        End Get
        Set(ByVal value As Single)
            m_SaddleSupportProperties.WebLength = value / 1000
        End Set
    End Property


    Public Property SupportNumber() As Short
        Get
            Return m_SupportNumber
        End Get
        Set(ByVal value As Short)
            m_SupportNumber = value
        End Set
    End Property

    Private Function _ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
        'This function is a requirement of the interface but it
        'just returns zero because the support's weight is considered
        'to be implicitly modelled by the component weights of the
        'cylinder and the nozzles.
    End Function

    ''' <summary>
    ''' In mechanical mode it copies the properties into mm locals, draws a vertical saddle through
    ''' DrawVerticalSupport or a horizontal saddle as an elevation plus a plan view below it, and
    ''' records the extent with Utils.AddDetailsToEnvelope. Otherwise it draws a nine-point outline
    ''' sized from the shell diameter, with X as the saddle centre line; Y is not read. Mechanical
    ''' mode changes shared Details state such as pens, fonts, text height and rotation, while
    ''' outline mode sets only the DXF layer.
    ''' </summary>
    Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw
        'Draw saddle support.

        Dim SSLongBorder As Single
        Dim SSTopBorder As Single 'Front orientation top
        Dim SSLeftBorder As Single
        Dim SSRightBorder As Single
        Dim TempLength As Single
        Dim Location As Single
        Dim WrapperWidth As Single
        Dim WrapperAngle As Single
        Dim WrapperThickness As Single
        Dim WrapperCornerRadius As Single
        Dim BoltType As String
        Dim BaseplateThickness As Single
        Dim BaseplateWidth As Single
        Dim BaseplateLength As Single
        Dim PlateLength As Single
        Dim ContactAngle As Single
        Dim FrontOri As Single
        Dim YAScale As Single
        Dim XAScale As Single
        Dim a(8) As Single
        Dim b(8) As Single
        Dim PenColour As Integer
        Dim AuxPenColour As Integer
        Dim FivePcnt As Single
        Dim NumberOfBolts As Short
        Dim NumberOfRibs As Short
        Dim RibThickness As Single
        Dim RibHeight As Single
        Dim WebThickness As Single
        Dim HoldText As Short
        Dim HoldAlign As Short
        Dim NewFont As Integer
        Dim vType As Short
        Dim csBoltInfo As String
        Dim Bolthole As Boolean
        Dim Scale As Single
        Dim vpSaddlePosition As Single
        Dim AlignFont As Short
        Dim ShellDia As Single
        Dim LeftOffset As Single
        Dim RightOffset As Single

        ' Draw saddle support.

        If Details.DrawingFlags.Mechanical Then
            'Draw mechanical drawings differently.

            If Details.DrawingFlags.DrawVertical And Details.Exchanger.Horizontal Then
                ' For a horizontal exchanger drawn vertically, text rotation is changed by
                ' Utils.ChangeTextRotation(-180) before anything is written. The horizontal branch
                ' later sets Details.Drawing.TextRotation outright to 0 or 180.
                Utils.ChangeTextRotation(-180)
            End If

            ' Every dimension is copied once into a local mm value, so the drawing code below
            ' works in the same units as Location and m_Standout.
            With m_SaddleSupportProperties
                'assign local variables
                Location = .SupportPosition * 1000
                WrapperAngle = .WrapperAngle
                WrapperWidth = .WrapperWidth * 1000
                WrapperThickness = .WrapperThickness * 1000
                WrapperCornerRadius = .WrapperCornerRadius * 1000
                NumberOfBolts = .NumberOfBolts
                BoltType = .BoltType
                BaseplateLength = .BaseplateLength * 1000
                BaseplateWidth = .BaseplateWidth * 1000
                ' Applies only to vertical saddles. When the stored length is larger, the two
                ' values are exchanged: length 600 and width 400 become length 400 and width 600.
                ' Otherwise they stay as they are, so BaseplateLength ends up as the smaller
                ' value.
                If SupportType = mEnums.eSupportType.eVertical And (BaseplateLength > BaseplateWidth) Then
                    'so that shorter side is always the baseplate width & longer side is the baseplate length
                    BaseplateWidth = .BaseplateLength * 1000
                    BaseplateLength = .BaseplateWidth * 1000
                End If
                BaseplateThickness = .BaseplateThickness * 1000
                ContactAngle = .ContactAngle
                NumberOfRibs = .NumberOfRibs
                RibThickness = .RibThickness * 1000
                RibHeight = .RibHeight * 1000
                WebThickness = .WebThickness * 1000
                TempLength = BaseplateThickness
                FrontOri = .Angle
                ' Scale is one Details.Scale10 unit and serves as the spacing between the plan and
                ' its dimension lines. FivePcnt, 0.35 of that unit, is how far extension lines run
                ' past a dimension line.
                Scale = Details.Scale10
                FivePcnt = 0.35 * Details.Scale10
            End With

            ' Any other bolt count leaves both the drawing and the envelope untouched.
            If NumberOfBolts = 4 Or NumberOfBolts = 2 Then

                If SupportType = mEnums.eSupportType.eVertical Then
                    ' The locals are passed ByRef, but DrawVerticalSupport only reads them.
                    DrawVerticalSupport(Location, WrapperWidth, WrapperThickness, RibHeight, BaseplateThickness, BaseplateLength, FrontOri, RibThickness)
                Else
                    'This is a horizontal saddle support

                    If Details.DXF = False Then
                        'Select new pen for drawing
                        PenColour = Details.Drawing.PenCreate(eColours.eBlack, eLinestyle.eSolidline, 0)
                        ' On screen, a new solid black pen is created for the centre marks and
                        ' released at the end. The bold pen becomes the pen for the plan view. DXF
                        ' output uses fixed pen numbers instead, so nothing is created or deleted
                        ' there.
                        AuxPenColour = Details.Pens.BoldPen
                    Else
                        PenColour = 3 'eBlack
                        AuxPenColour = 0
                    End If

                    ' Shell outside diameter. Diameter 1000 with Thickness 10 gives 1020, and the
                    ' shell bottom is then drawn at y = -510.
                    ShellDia = m_Cyl.Diameter + 2 * m_Cyl.Thickness

                    ' An entered length is used as it is. A length of zero (up to 0.0001 mm) is
                    ' derived from the chord that the contact angle spans on the shell, OD ×
                    ' sin(ContactAngle / 2), plus 50 mm, rounded up by RoundUpSupport.
                    If (BaseplateLength > 0.0001) Then
                        PlateLength = BaseplateLength
                    Else
                        ' Example: OD 1020 with ContactAngle 120 gives 0.866 * 1020 + 50 ≈ 933.4.
                        ' That rounds up to 939.8 in US units and to 940 otherwise.
                        PlateLength = RoundUpSupport(Math.Sin(0.5 * ContactAngle * Pi / 180) _
                                                   * (m_Cyl.Diameter + 2 * m_Cyl.Thickness) + 50)
                    End If

                    ' Height above the shell bottom at which the wrapper ends, which is the
                    ' sagitta of the wrapper arc. For OD 1020 and WrapperAngle 120, 510 × (1 − cos
                    ' 60°) = 255, so the wrapper top is drawn at -510 + 255 = -255.
                    SSTopBorder = 0.5 * (m_Cyl.Diameter + 2 * m_Cyl.Thickness) * (1 - Math.Cos(0.5 * WrapperAngle * Pi / 180))
                    ' With no wrapper angle, the web of the saddle reaches half the baseplate
                    ' width above the shell bottom. With a wrapper angle it reaches half the
                    ' sagitta, which is 127.5 in the example above.
                    If SSTopBorder < 0.0001 Then
                        SSLongBorder = 0.5 * BaseplateWidth
                    Else
                        SSLongBorder = 0.5 * SSTopBorder
                    End If

                    ' Half the width of the wrapper outline in the four-bolt elevation. With no
                    ' wrapper width it falls back to 25 mm inside each baseplate edge, so a 300 mm
                    ' baseplate gives ±125 mm.
                    If WrapperWidth < 0.0001 Then
                        SSRightBorder = 0.5 * BaseplateWidth - 25.0
                    Else
                        SSRightBorder = 0.5 * WrapperWidth
                    End If

                    If Details.DrawingFlags.DrawExchangerOnly Then
                        ' The plan view's top edge is drawn at y = -m_Standout - vpSaddlePosition
                        ' and extends XAScale × PlateLength further down. This first value puts
                        ' the plate's centre midway between the baseplate underside and
                        ' m_ScaleBottom. When more than the exchanger is drawn, the lower point is
                        ' m_ScaleBottom + 0.25 × m_ScaleXSize instead.
                        vpSaddlePosition = -0.5 * PlateLength + ((-m_Standout - m_ScaleBottom) / 2)
                    Else
                        vpSaddlePosition = -0.5 * PlateLength + ((-m_Standout - m_ScaleBottom - 0.25 * m_ScaleXSize) / 2)
                    End If

                    ' XAScale scales only the plan view. YAScale stays 1, so the elevation is
                    ' drawn full size.
                    XAScale = 1
                    YAScale = 1

                    ' If the plan plus a margin of 250, or 600 when only the exchanger is drawn,
                    ' would reach below the limit, the plan is drawn at half size and recentred.
                    ' Take PlateLength 940, Standout 700, ScaleBottom -3000 and ScaleXSize 4000.
                    ' The offset starts at 180, and -700 − 180 − 940 − 250 = -2070 is below -2000,
                    ' so the offset becomes 415 and XAScale 0.5.
                    If (-m_Standout - vpSaddlePosition - PlateLength - XAScale * 250 < m_ScaleBottom + 0.25 * m_ScaleXSize) And (Details.DrawingFlags.DrawExchangerOnly = False) Then
                        vpSaddlePosition = -0.25 * PlateLength + ((-m_Standout - m_ScaleBottom - 0.25 * m_ScaleXSize) / 2)
                        XAScale = 0.5
                    ElseIf (-m_Standout - vpSaddlePosition - PlateLength - XAScale * 600 < m_ScaleBottom) And (Details.DrawingFlags.DrawExchangerOnly) Then
                        vpSaddlePosition = -0.25 * PlateLength + ((-m_Standout - m_ScaleBottom) / 2)
                        XAScale = 0.5
                    End If

                    'keeps the plan view clear of the elevation
                    If (-m_Standout - vpSaddlePosition - XAScale * PlateLength - XAScale * 250 < m_ScaleBottom + 0.25 * m_ScaleXSize) And (Details.DrawingFlags.DrawExchangerOnly = False) Then
                        ' A second test, using the already scaled plate length, can shrink the
                        ' plan to a quarter and place its centre two thirds of the way from the
                        ' baseplate to the limit. This can also go straight from full size. In the
                        ' example, -700 − 415 − 470 − 125 = -1710 is not below -2000, so half size
                        ' stands.
                        vpSaddlePosition = -0.125 * PlateLength + (2 * (-m_Standout - m_ScaleBottom - 0.25 * m_ScaleXSize) / 3)
                        XAScale = 0.25
                    ElseIf (-m_Standout - vpSaddlePosition - XAScale * PlateLength - XAScale * 600 < m_ScaleBottom) And (Details.DrawingFlags.DrawExchangerOnly) Then
                        vpSaddlePosition = -0.125 * PlateLength + (2 * (-m_Standout - m_ScaleBottom) / 3)
                        XAScale = 0.25
                    End If

                    ' DXF output goes on the layer that Details returns for dxfPhysicalUnit. The
                    ' same layer is selected again after the saddle is drawn.
                    If Details.DXF Then
                        Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                    End If

                    ' Four-bolt saddle. Its elevation shows a central web 2 × BaseplateThickness
                    ' wide and two lines inset by BaseplateThickness from the baseplate ends. Its
                    ' plan view has four holes at the quarter points of the width and length.
                    If NumberOfBolts = 4 Then

                        Details.Drawing.ObjectSelect(Details.Pens.ThickWhitePen)
                        If (Not Details.DXF) Then
                            ' This line is drawn in the thick white pen across the wrapper width
                            ' at the shell bottom, and only on screen. DXF output skips it.
                            Utils.DrawLine(Location - SSRightBorder, -0.5 * ShellDia, Location + SSRightBorder, -0.5 * ShellDia)
                        End If
                        Details.Drawing.ObjectSelect(Details.Pens.BoldPen)
                        ' Baseplate in elevation: a rectangle BaseplateWidth wide that rises from
                        ' y = -m_Standout by BaseplateThickness.
                        Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout)
                        Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout, Location - 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                        Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                        Utils.DrawLine(Location + 0.5 * YAScale * BaseplateWidth, -m_Standout, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                        ' These two lines, inset by BaseplateThickness from the baseplate ends,
                        ' rise from the baseplate top to the wrapper underside at -0.5 × ShellDia
                        ' - WrapperThickness.
                        Utils.DrawLine(Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -m_Standout + YAScale * BaseplateThickness, Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia - WrapperThickness)
                        Utils.DrawLine(Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -m_Standout + YAScale * BaseplateThickness, Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia - WrapperThickness)
                        Utils.DrawLine(Location - YAScale * BaseplateThickness, -m_Standout + YAScale * BaseplateThickness, Location - YAScale * BaseplateThickness, -0.5 * ShellDia + SSLongBorder)
                        Utils.DrawLine(Location + YAScale * BaseplateThickness, -m_Standout + YAScale * BaseplateThickness, Location + YAScale * BaseplateThickness, -0.5 * ShellDia + SSLongBorder)
                        Utils.DrawLine(Location - YAScale * BaseplateThickness, -0.5 * ShellDia + SSLongBorder, Location + YAScale * BaseplateThickness, -0.5 * ShellDia + SSLongBorder)
                        ' The wrapper underside is split at the central web, so the web lines stay
                        ' unbroken.
                        Utils.DrawLine(Location - SSRightBorder, -0.5 * ShellDia - WrapperThickness, Location - YAScale * BaseplateThickness, -0.5 * ShellDia - WrapperThickness)
                        Utils.DrawLine(Location + YAScale * BaseplateThickness, -0.5 * ShellDia - WrapperThickness, Location + SSRightBorder, -0.5 * ShellDia - WrapperThickness)
                        ' The wrapper sides rise to the point where the corner arcs begin, one
                        ' corner radius below the wrapper top.
                        Utils.DrawLine(Location + SSRightBorder, -0.5 * ShellDia - WrapperThickness, Location + SSRightBorder, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius)
                        Utils.DrawLine(Location - SSRightBorder, -0.5 * ShellDia - WrapperThickness, Location - SSRightBorder, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius)
                        ' The flat wrapper top is drawn only when there is a wrapper width. The
                        ' sides and the corner arcs are drawn either way.
                        If WrapperWidth > 0.0001 Then
                            Utils.DrawLine(Location - (0.5 * WrapperWidth - WrapperCornerRadius), -0.5 * ShellDia + SSTopBorder, Location + (0.5 * WrapperWidth - WrapperCornerRadius), -0.5 * ShellDia + SSTopBorder)
                        End If

                        ' When the inlet is not on the left, the start and end angles of each
                        ' corner arc are given in the reverse order. DrawArc receives the corner
                        ' centres plus Details.xAdd and Details.yAdd.
                        If Details.DrawingFlags.DrawInletOnLeft Then
                            Details.Drawing.DrawArc(0, WrapperCornerRadius, 0, 90, Location + 0.5 * WrapperWidth - WrapperCornerRadius + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, False)
                            Details.Drawing.DrawArc(0, WrapperCornerRadius, 90, 180, Location - 0.5 * WrapperWidth + WrapperCornerRadius + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, False)
                        Else
                            Details.Drawing.DrawArc(0, WrapperCornerRadius, 90, 0, Location + 0.5 * WrapperWidth - WrapperCornerRadius + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, False)
                            Details.Drawing.DrawArc(0, WrapperCornerRadius, 180, 90, Location - 0.5 * WrapperWidth + WrapperCornerRadius + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, False)
                        End If

                        ' With the pen created above, and only when dimensions are drawn, two bolt
                        ' centre lines are marked a quarter of the baseplate width either side of
                        ' Location. Each runs from 100 mm below to 100 mm above the baseplate
                        ' underside.
                        Details.Drawing.ObjectSelect(PenColour)

                        If Details.DrawingFlags.DrawDimensions Then
                            Utils.DrawLine(Location - 0.25 * YAScale * BaseplateWidth, -m_Standout - 100, Location - 0.25 * YAScale * BaseplateWidth, -m_Standout + 100)
                            Utils.DrawLine(Location + 0.25 * YAScale * BaseplateWidth, -m_Standout - 100, Location + 0.25 * YAScale * BaseplateWidth, -m_Standout + 100)
                        End If

                        ' On screen, AuxPenColour is BoldPen. The plan view is drawn with it until
                        ' the annotation pen is selected.
                        Details.Drawing.ObjectSelect(AuxPenColour)

                        ' Plan view of the baseplate: a rectangle XAScale × BaseplateWidth wide
                        ' and XAScale × PlateLength long, hanging down from y = -m_Standout -
                        ' vpSaddlePosition.
                        If m_DrawPlanView Then
                            Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition)
                            Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                            Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition, Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                            Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                            Utils.DrawLine(Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition)
                            Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition)

                            ' Ribs run from each baseplate edge to the web and leave the web lines
                            ' clear. A single rib is centred on mid-length, with its edges at ±0.5
                            ' × RibThickness. End ribs show as one line a RibThickness inside each
                            ' end, with the plate end forming their other edge. Case 3 draws all
                            ' three.
                            Select Case NumberOfRibs
                                Case 1
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness)
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness)
                                    Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness)
                                    Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness)
                                Case 2
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * RibThickness, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * RibThickness)
                                    Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * RibThickness)
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness)
                                    Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness)
                                Case 3
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness)
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness)
                                    Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness)
                                    Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness)
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * RibThickness, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * RibThickness)
                                    Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * RibThickness)
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness, Location - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness)
                                    Utils.DrawLine(Location + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness)
                            End Select

                            ' The holes sit a quarter of the width either side of the centre, at a
                            ' quarter and three quarters of the plate length. The left-column
                            ' holes slot toward the left edge and the right-column holes toward
                            ' the right.
                            Bolthole = True 'the True Means LeftHand Holes
                            DrawMechSupportBoltHole(Bolthole, (Location - XAScale * 0.25 * BaseplateWidth), (-m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength), XAScale)

                            Bolthole = False 'the False Means RightHand Holes
                            DrawMechSupportBoltHole(Bolthole, (Location + XAScale * 0.25 * BaseplateWidth), (-m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength), XAScale)

                            Bolthole = True  'the True Means LeftHand Holes
                            DrawMechSupportBoltHole(Bolthole, (Location - XAScale * 0.25 * BaseplateWidth), (-m_Standout - vpSaddlePosition - XAScale * 0.75 * PlateLength), XAScale)

                            Bolthole = False 'the False Means RightHand Holes
                            DrawMechSupportBoltHole(Bolthole, (Location + XAScale * 0.25 * BaseplateWidth), (-m_Standout - vpSaddlePosition - XAScale * 0.75 * PlateLength), XAScale)

                            'select new font size.
                            Details.Drawing.ObjectSelect(Details.Pens.NewPen)
                            ' select font according width of text and physical unit.
                            If ((XAScale * BaseplateWidth / m_ScaleXSize) < 0.03) Then
                                'draw plan dimension
                                Utils.AnnotateWithTwoArrows(Location - XAScale * 0.5 * BaseplateWidth, _
                                                            Location + XAScale * 0.5 * BaseplateWidth, _
                                                            -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale, _
                                                            -m_Standout - vpSaddlePosition - XAScale * PlateLength, _
                                                            BaseplateWidth, _
                                                            "", _
                                                            "", _
                                                            Details.DrawingFlags.DrawInletOnLeft, _
                                                            False, _
                                                            False, _
                                                            False, _
                                                            XAScale, _
                                                            0.0!)
                            Else
                                'calling the annotation funtion with currect font setting
                                AlignFont = FontSize

                                ' Used when the plan width is at least 3% of m_ScaleXSize;
                                ' narrower plans take the AnnotateWithTwoArrows call above.
                                ' AlignFont carries FontSize into the call, and the value it holds
                                ' afterwards is stored back into FontSize.
                                DrawSubroutines.Annotate(Location - XAScale * 0.5 * BaseplateWidth, _
                                               Location + XAScale * 0.5 * BaseplateWidth, _
                                               -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale, _
                                               BaseplateWidth, "", "", "", False, False, False, 0.0!, XAScale, AlignFont, 0.0!, _
                                               Nothing, Nothing, Nothing, Nothing, Nothing, "", False)

                                'assign the font setting back
                                FontSize = AlignFont

                                ' The extension lines start 10 × XAScale below the plate and run
                                ' FivePcnt past the dimension line, which lies 2 × Scale below the
                                ' plate.
                                If Details.DrawingFlags.DrawDimensions Then
                                    Utils.DrawLine((Location - XAScale * 0.5 * BaseplateWidth), -m_Standout - vpSaddlePosition - XAScale * PlateLength - XAScale * 10, (Location - XAScale * 0.5 * BaseplateWidth), (-m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale - FivePcnt))
                                    Utils.DrawLine((Location + XAScale * 0.5 * BaseplateWidth), -m_Standout - vpSaddlePosition - XAScale * PlateLength - XAScale * 10, (Location + XAScale * 0.5 * BaseplateWidth), (-m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale - FivePcnt))
                                End If
                            End If

                            If Details.DrawingFlags.DrawDimensions Then

                                HoldText = 6
                                HoldAlign = 0

                                'draw bolt information
                                csBoltInfo = Str(NumberOfBolts) & " " & BoltType & " Bolts"
                                ' Str puts a leading space before a positive number, so four bolts
                                ' with BoltType "A" give the label " 4 A Bolts". It is written one
                                ' font height plus Scale plus FivePcnt below the plan.
                                Utils.WriteTextAlign(HoldText, HoldAlign, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - m_FontSize - Scale - FivePcnt, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - m_FontSize - Scale - FivePcnt, csBoltInfo)

                                ' The Fixed or Sliding line sits one more font height lower. Both
                                ' branches pass 6 and then 0 as the first two arguments; only the
                                ' variable that carries each value differs.
                                If m_Fixed Then
                                    HoldAlign = 6
                                    HoldText = 0
                                    csBoltInfo = "Fixed"
                                    Utils.WriteTextAlign(HoldAlign, HoldText, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * m_FontSize - Scale - FivePcnt, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * m_FontSize - Scale - FivePcnt, csBoltInfo)
                                Else
                                    HoldText = 6
                                    HoldAlign = 0
                                    csBoltInfo = "Sliding"
                                    Utils.WriteTextAlign(HoldText, HoldAlign, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * m_FontSize - Scale - FivePcnt, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * m_FontSize - Scale - FivePcnt, csBoltInfo)
                                End If
                            End If

                            ' Dimensions the distance from the left bolt column to the centre
                            ' line, a quarter of BaseplateWidth, placed one Scale above the plan's
                            ' top edge.
                            Utils.AnnotateWithTwoArrows(Location - XAScale * 0.25 * BaseplateWidth, _
                                                        Location, _
                                                        -m_Standout - vpSaddlePosition + Scale, _
                                                        -m_Standout - vpSaddlePosition, _
                                                        0.25 * BaseplateWidth, _
                                                        "", _
                                                        "", _
                                                        Details.DrawingFlags.DrawInletOnLeft, _
                                                        False, _
                                                        True, _
                                                        False, _
                                                        XAScale, _
                                                        0.0!)

                            ' Makes the rotated font for the vertical dimensions that follow: 90
                            ' degrees for inlet-on-left or DXF output, 270 otherwise. On screen it
                            ' is deleted at the end of the plan view.
                            If Details.DrawingFlags.DrawInletOnLeft Or Details.DXF Then
                                vType = 90
                                NewFont = Utils.CreateAndSelectFontSize(m_FontSize, vType, Nothing)
                            Else
                                vType = 270
                                NewFont = Utils.CreateAndSelectFontSize(m_FontSize, vType, Nothing)
                            End If

                            If Details.DrawingFlags.DrawDimensions Then

                                ' With the inlet on the left, the plate-length dimension on the
                                ' right sits 2 × Scale out and the centre-line dimension on the
                                ' left 1 × Scale out. The other orientation swaps the two
                                ' distances.
                                If Details.DrawingFlags.DrawInletOnLeft Then
                                    LeftOffset = 1
                                    RightOffset = 2
                                Else
                                    LeftOffset = 2
                                    RightOffset = 1
                                End If

                                ' Plate-length dimension along the right edge. It is given the
                                ' unscaled PlateLength, so the figure shown is the true size even
                                ' when the plan is shrunk.
                                Utils.VerticalDimension(Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale, -m_Standout - vpSaddlePosition - XAScale * PlateLength, -m_Standout - vpSaddlePosition, PlateLength, True, "", False, 0.0!)

                                Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth + XAScale * 10, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale + FivePcnt, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                                Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth + XAScale * 10, -m_Standout - vpSaddlePosition, Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale + FivePcnt, -m_Standout - vpSaddlePosition)

                                ' At 10% of m_ScaleXSize or more there is room for a centre line
                                ' from mid-length to the first bolt row, 0.25 × PlateLength away.
                                ' Smaller plans get a compact arrowed dimension instead, placed 1
                                ' or 2 Scale out depending on the inlet side.
                                If (XAScale * PlateLength / m_ScaleXSize) >= 0.1 Then

                                    ' Draw the Exchanger Centre Line
                                    Utils.VerticalLine(Details.Exchanger.ShellType, Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * Details.Scale10, 0.5 * Details.Scale10, 0.25 * PlateLength, -1, 0, True, "", False, "")

                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale - FivePcnt, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, Location - XAScale * 0.5 * BaseplateWidth - XAScale * 10, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength)
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale - FivePcnt, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, Location - (XAScale * 0.25 * BaseplateWidth + XAScale * 10), -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength)
                                Else

                                    If Details.DrawingFlags.DrawInletOnLeft Then
                                        Utils.VerticalLineWithTwoArrows(Location - XAScale * 0.5 * BaseplateWidth - Scale, Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * PlateLength, "", "", True, False, False, XAScale, True, "")
                                    Else
                                        Utils.VerticalLineWithTwoArrows(Location - XAScale * 0.5 * BaseplateWidth - 2 * Scale, Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * PlateLength, "", "", True, False, False, XAScale, True, "")
                                    End If
                                End If

                            End If

                            ' On screen, the caller's font is reselected before the rotated font
                            ' is deleted, so this step relies on CurrentFont having been set.
                            If Details.DXF = False Then
                                ' **** restore old font
                                Details.Drawing.ObjectSelect(m_OldFont)
                                Details.Drawing.ObjectDelete(NewFont)
                            End If
                        End If
                    ElseIf NumberOfBolts = 2 Then

                        ' The two-bolt elevation is drawn with the same white-pen shell line and
                        ' BoldPen as the four-bolt one.
                        Details.Drawing.ObjectSelect(Details.Pens.ThickWhitePen)

                        If (Not Details.DXF) Then
                            Utils.DrawLine(Location - SSRightBorder, -0.5 * ShellDia, Location + SSRightBorder, -0.5 * ShellDia)
                        End If
                        Details.Drawing.ObjectSelect(Details.Pens.BoldPen)

                        ' A two-bolt saddle has a single web set in from one baseplate end: the
                        ' left end when fixed, the right end when sliding. In elevation the web is
                        ' the strip between BaseplateThickness and BaseplateThickness +
                        ' WebThickness in from that end. It rises SSLongBorder above the shell
                        ' bottom.
                        If m_Fixed = True Then

                            Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout)
                            Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout, Location - 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                            Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                            Utils.DrawLine(Location + 0.5 * YAScale * BaseplateWidth, -m_Standout, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                            ' At the end opposite the web, a line inset by BaseplateThickness
                            ' rises only as far as the wrapper underside.
                            Utils.DrawLine(Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -m_Standout + YAScale * BaseplateThickness, Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia - WrapperThickness)
                            Utils.DrawLine(Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -m_Standout + YAScale * BaseplateThickness, Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia + SSLongBorder)
                            Utils.DrawLine(Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness - YAScale * WebThickness), -m_Standout + YAScale * BaseplateThickness, Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness - YAScale * WebThickness), -0.5 * ShellDia + SSLongBorder)
                            Utils.DrawLine(Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia + SSLongBorder, Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness - YAScale * WebThickness), -0.5 * ShellDia + SSLongBorder)
                            ' The wrapper underside is split around the web, so the web lines stay
                            ' unbroken.
                            Utils.DrawLine(Location - YAScale * SSRightBorder, -0.5 * ShellDia - WrapperThickness, Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia - WrapperThickness)
                            Utils.DrawLine(Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness - YAScale * WebThickness), -0.5 * ShellDia - WrapperThickness, Location + YAScale * SSRightBorder, -0.5 * ShellDia - WrapperThickness)

                        Else

                            ' Sliding support: the mirror image of the fixed one, with the web at
                            ' the right end and the short line at the left.
                            Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout)
                            Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout, Location - 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                            Utils.DrawLine(Location - 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                            Utils.DrawLine(Location + 0.5 * YAScale * BaseplateWidth, -m_Standout, Location + 0.5 * YAScale * BaseplateWidth, -m_Standout + YAScale * BaseplateThickness)
                            Utils.DrawLine(Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -m_Standout + YAScale * BaseplateThickness, Location - (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia - WrapperThickness)
                            Utils.DrawLine(Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -m_Standout + YAScale * BaseplateThickness, Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia + SSLongBorder)
                            Utils.DrawLine(Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness - YAScale * WebThickness), -m_Standout + YAScale * BaseplateThickness, Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness - YAScale * WebThickness), -0.5 * ShellDia + SSLongBorder)
                            Utils.DrawLine(Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia + SSLongBorder, Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness - YAScale * WebThickness), -0.5 * ShellDia + SSLongBorder)
                            Utils.DrawLine(Location - YAScale * SSRightBorder, -0.5 * ShellDia - WrapperThickness, Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness - YAScale * WebThickness), -0.5 * ShellDia - WrapperThickness)
                            Utils.DrawLine(Location + (0.5 * YAScale * BaseplateWidth - YAScale * BaseplateThickness), -0.5 * ShellDia - WrapperThickness, Location + YAScale * SSRightBorder, -0.5 * ShellDia - WrapperThickness)

                        End If

                        ' Here the wrapper outline is drawn straight from WrapperWidth, whatever
                        ' SSRightBorder holds, and it always includes the flat top line.
                        Utils.DrawLine(Location + 0.5 * WrapperWidth, -0.5 * ShellDia - WrapperThickness, Location + 0.5 * WrapperWidth, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius)
                        Utils.DrawLine(Location - 0.5 * WrapperWidth, -0.5 * ShellDia - WrapperThickness, Location - 0.5 * WrapperWidth, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius)
                        Utils.DrawLine(Location - (0.5 * WrapperWidth - WrapperCornerRadius), -0.5 * ShellDia + SSTopBorder, Location + (0.5 * WrapperWidth - WrapperCornerRadius), -0.5 * ShellDia + SSTopBorder)

                        If Details.DrawingFlags.DrawInletOnLeft Then
                            Details.Drawing.DrawArc(0, WrapperCornerRadius, 0, 90, Location + 0.5 * WrapperWidth - WrapperCornerRadius + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, False)
                            Details.Drawing.DrawArc(0, WrapperCornerRadius, 90, 180, Location - 0.5 * WrapperWidth + WrapperCornerRadius + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, False)
                        Else
                            Details.Drawing.DrawArc(0, WrapperCornerRadius, 90, 0, Location + 0.5 * WrapperWidth - WrapperCornerRadius + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, False)
                            Details.Drawing.DrawArc(0, WrapperCornerRadius, 180, 90, Location - 0.5 * WrapperWidth + WrapperCornerRadius + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, False)
                        End If

                        Details.Drawing.ObjectSelect(PenColour)

                        If Details.DrawingFlags.DrawDimensions Then
                            ' Only one bolt centre line is marked, at Location, because both bolts
                            ' lie on the saddle centre.
                            Utils.DrawLine(Location, -m_Standout - 100, Location, -m_Standout + 100)
                        End If

                        Details.Drawing.ObjectSelect(AuxPenColour)

                        If m_DrawPlanView Then
                            Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition)
                            Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                            Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition, Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                            Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                            ' The plan mirrors the elevation. The web strip lies next to the left
                            ' edge for a fixed support and next to the right edge for a sliding
                            ' one. The ribs span from the web to the opposite edge, at the same
                            ' positions along the length as in the four-bolt plan.
                            If m_Fixed Then
                                Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location - XAScale * 0.5 * BaseplateWidth + XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition)
                                Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition)

                                Select Case NumberOfRibs

                                    Case 1
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness)
                                    Case 2
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness)
                                    Case 3
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth + XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness)
                                End Select
                            Else

                                Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location + XAScale * 0.5 * BaseplateWidth - XAScale * BaseplateThickness, -m_Standout - vpSaddlePosition)
                                Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition)

                                Select Case NumberOfRibs
                                    Case 1
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness)
                                    Case 2
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness)
                                    Case 3
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength + 0.5 * XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength - 0.5 * XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * RibThickness)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness, Location + XAScale * 0.5 * BaseplateWidth - XAScale * (BaseplateThickness + WebThickness), -m_Standout - vpSaddlePosition - XAScale * PlateLength + XAScale * RibThickness)
                                End Select

                            End If

                            ' Both holes lie on the centre line, at a quarter and three quarters
                            ' of the plate length. Both are drawn as left-hand holes, so on a
                            ' sliding support both slots run toward the left edge.
                            Bolthole = True  'the True Means LeftHand Holes
                            DrawMechSupportBoltHole(Bolthole, Location, (-m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength), XAScale)

                            Bolthole = True  'the True Means LeftHand Holes
                            DrawMechSupportBoltHole(Bolthole, Location, (-m_Standout - vpSaddlePosition - XAScale * 0.75 * PlateLength), XAScale)

                            'select new font size.
                            Details.Drawing.ObjectSelect(Details.Pens.NewPen)

                            ' select font according width of text and physical unit.
                            If ((XAScale * BaseplateWidth / m_ScaleXSize) < 0.03) Then
                                ' Narrow plans use the arrowed width dimension. The fixed and
                                ' sliding calls differ only in the tenth argument, False versus
                                ' True.
                                If m_Fixed Then
                                    'Draw the Baseplate Width Dimension
                                    Utils.AnnotateWithTwoArrows((Location - XAScale * 0.5 * BaseplateWidth), _
                                    (Location + XAScale * 0.5 * BaseplateWidth), _
                                    (-m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale), _
                                    (-m_Standout - vpSaddlePosition - XAScale * PlateLength), BaseplateWidth, "", "", Details.DrawingFlags.DrawInletOnLeft, False, False, False, XAScale, 0.0!)
                                Else
                                    'Draw the Baseplate Width Dimension
                                    Utils.AnnotateWithTwoArrows((Location - XAScale * 0.5 * BaseplateWidth), _
                                   (Location + XAScale * 0.5 * BaseplateWidth), _
                                   (-m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale), _
                                   (-m_Standout - vpSaddlePosition - XAScale * PlateLength), BaseplateWidth, "", "", Details.DrawingFlags.DrawInletOnLeft, False, True, False, XAScale, 0.0!)

                                End If
                            Else
                                'calling the annotation funtion with currect font setting
                                AlignFont = FontSize

                                ' The font value goes through AlignFont in the same round trip as
                                ' in the four-bolt plan.
                                DrawSubroutines.Annotate((Location - XAScale * 0.5 * BaseplateWidth), _
                                           (Location + XAScale * 0.5 * BaseplateWidth), _
                                           (-m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale), _
                                            BaseplateWidth, "", "", "", False, False, False, 0.0!, XAScale, AlignFont, 0.0!, Nothing, Nothing, Nothing, Nothing, Nothing, "", False)

                                'assign the font setting back
                                FontSize = AlignFont

                                If Details.DrawingFlags.DrawDimensions Then
                                    Utils.DrawLine((Location - XAScale * 0.5 * BaseplateWidth), -m_Standout - vpSaddlePosition - XAScale * PlateLength - XAScale * 10, (Location - XAScale * 0.5 * BaseplateWidth), (-m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale - FivePcnt))
                                    Utils.DrawLine((Location + XAScale * 0.5 * BaseplateWidth), -m_Standout - vpSaddlePosition - XAScale * PlateLength - XAScale * 10, (Location + XAScale * 0.5 * BaseplateWidth), (-m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * Scale - FivePcnt))
                                End If
                            End If

                            If Details.DrawingFlags.DrawDimensions Then

                                HoldText = 6
                                HoldAlign = 0

                                'draw bolt information
                                csBoltInfo = Str(NumberOfBolts) & " " & BoltType & " Bolts"
                                Utils.WriteTextAlign(HoldText, HoldAlign, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - m_FontSize - Scale - FivePcnt, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - m_FontSize - Scale - FivePcnt, csBoltInfo)

                                If m_Fixed Then
                                    HoldAlign = 6
                                    HoldText = 0
                                    csBoltInfo = "Fixed"
                                    Utils.WriteTextAlign(HoldAlign, HoldText, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * m_FontSize - Scale - FivePcnt, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * m_FontSize - Scale - FivePcnt, csBoltInfo)
                                Else
                                    HoldText = 6
                                    HoldAlign = 0
                                    csBoltInfo = "Sliding"
                                    Utils.WriteTextAlign(HoldText, HoldAlign, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * m_FontSize - Scale - FivePcnt, Location, -m_Standout - vpSaddlePosition - XAScale * PlateLength - 2 * m_FontSize - Scale - FivePcnt, csBoltInfo)
                                End If
                            End If

                            ' Dimensions from the left edge to the centre line, half of
                            ' BaseplateWidth, because the bolts lie on the centre.
                            Utils.AnnotateWithTwoArrows(Location - XAScale * 0.5 * BaseplateWidth, _
                                                        Location, _
                                                        -m_Standout - vpSaddlePosition + Scale, _
                                                        -m_Standout - vpSaddlePosition, _
                                                        0.5 * BaseplateWidth, _
                                                        "", _
                                                        "", _
                                                        Details.DrawingFlags.DrawInletOnLeft, _
                                                        False, _
                                                        True, _
                                                        False, _
                                                        XAScale, _
                                                        0.0!)

                            If Details.DrawingFlags.DrawInletOnLeft Or Details.DXF Then
                                vType = 90
                                NewFont = Utils.CreateAndSelectFontSize(m_FontSize, vType, Nothing)
                            Else
                                vType = 270
                                NewFont = Utils.CreateAndSelectFontSize(m_FontSize, vType, Nothing)
                            End If

                            If Details.DrawingFlags.DrawDimensions Then

                                If Details.DrawingFlags.DrawInletOnLeft Then
                                    LeftOffset = 1
                                    RightOffset = 2
                                Else
                                    LeftOffset = 2
                                    RightOffset = 1
                                End If

                                ' A fixed support puts the plate-length dimension on the right and
                                ' the centre-line dimension on the left. A sliding support swaps
                                ' them, so the length dimension is always on the side away from
                                ' the web.
                                If m_Fixed Then
                                    Utils.VerticalDimension(Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale, -m_Standout - vpSaddlePosition - XAScale * PlateLength, -m_Standout - vpSaddlePosition, PlateLength, True, "", False, 0.0!)

                                    Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth + 10, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale + FivePcnt, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                                    Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth + 10, -m_Standout - vpSaddlePosition, Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale + FivePcnt, -m_Standout - vpSaddlePosition)

                                    If (XAScale * PlateLength / m_ScaleXSize) >= 0.1 Then
                                        ' Draw the Exchanger Centre Line
                                        Utils.VerticalLine(Details.Exchanger.ShellType, Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * Details.Scale10, 0.5 * Details.Scale10, 0.25 * PlateLength, -1, 0, True, "", False, "")

                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale - FivePcnt, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, Location - XAScale * 0.5 * BaseplateWidth - XAScale * 10, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength)
                                        Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale - FivePcnt, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, Location + XAScale * 30, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength)
                                    Else
                                        If Details.DrawingFlags.DrawInletOnLeft Then
                                            Utils.VerticalLineWithTwoArrows(Location - XAScale * 0.5 * BaseplateWidth - Scale, Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * PlateLength, "", "", True, False, False, XAScale, True, "")
                                        Else
                                            Utils.VerticalLineWithTwoArrows(Location - XAScale * 0.5 * BaseplateWidth - 2 * Scale, Location - XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * PlateLength, "", "", True, False, False, XAScale, True, "")
                                        End If
                                    End If
                                Else
                                    ' This left-hand placement uses LeftOffset × Scale, so its
                                    ' distance from the plate follows the inlet side.
                                    Utils.VerticalDimension(Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale, -m_Standout - vpSaddlePosition - XAScale * PlateLength, -m_Standout - vpSaddlePosition, PlateLength, True, "", False, 0.0!)

                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale - FivePcnt, -m_Standout - vpSaddlePosition - XAScale * PlateLength, Location - XAScale * 0.5 * BaseplateWidth - XAScale * 10, -m_Standout - vpSaddlePosition - XAScale * PlateLength)
                                    Utils.DrawLine(Location - XAScale * 0.5 * BaseplateWidth - LeftOffset * Scale - FivePcnt, -m_Standout - vpSaddlePosition, Location - XAScale * 0.5 * BaseplateWidth - XAScale * 10, -m_Standout - vpSaddlePosition)

                                    If (XAScale * PlateLength / m_ScaleXSize) >= 0.1 Then
                                        ' Draw the Exchanger Centre Line
                                        Utils.VerticalLine(Details.Exchanger.ShellType, Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * Details.Scale10, 0.5 * Details.Scale10, 0.25 * PlateLength, -1, 0, True, "", False, "")

                                        Utils.DrawLine(Location + XAScale * 0.5 * BaseplateWidth + XAScale * 10, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale + FivePcnt, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength)
                                        Utils.DrawLine(Location, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, Location + XAScale * 0.5 * BaseplateWidth + RightOffset * Scale + FivePcnt, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength)
                                    Else
                                        If Details.DrawingFlags.DrawInletOnLeft Then
                                            Utils.VerticalLineWithTwoArrows(Location + XAScale * 0.5 * BaseplateWidth + 2 * Scale, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * PlateLength, "", "", True, False, False, XAScale, True, "")
                                        Else
                                            Utils.VerticalLineWithTwoArrows(Location + XAScale * 0.5 * BaseplateWidth + Scale, Location + XAScale * 0.5 * BaseplateWidth, -m_Standout - vpSaddlePosition - XAScale * 0.5 * PlateLength, -m_Standout - vpSaddlePosition - XAScale * 0.25 * PlateLength, 0.25 * PlateLength, "", "", True, False, False, XAScale, True, "")
                                        End If
                                    End If
                                End If
                            End If

                            ' On screen, the caller's font is restored and the rotated font
                            ' deleted, as in the four-bolt branch.
                            If Details.DXF = False Then
                                ' **** restore old font
                                Details.Drawing.ObjectSelect(m_OldFont)
                                Details.Drawing.ObjectDelete(NewFont)
                            End If
                        End If

                    End If    'Bolts

                    'restore global DrawSubroutines Variables
                    Details.Drawing.TextHeight = m_FontSize

                    ' Text height returns to m_FontSize. Rotation is set to 0 for inlet-on-left
                    ' and to 180 otherwise, whatever it was on entry.
                    If Details.DrawingFlags.DrawInletOnLeft Then
                        Details.Drawing.TextRotation = 0
                    Else
                        Details.Drawing.TextRotation = 180
                    End If

                    ' On screen, AuxPenColour is selected before the created pen is deleted, so
                    ' that pen is no longer current when it goes. DXF output instead resets the
                    ' layer, sets DXFTextHeight to half of m_FontSize (10 gives 5) and sets the
                    ' text rotation.
                    If Details.DXF = False Then
                        Details.Drawing.ObjectSelect(AuxPenColour)
                        Details.Drawing.ObjectDelete(PenColour)
                    Else
                        'dxf output.
                        Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
                        Details.Drawing.DXFTextHeight = m_FontSize
                        Details.Drawing.DXFTextHeight = Details.Drawing.DXFTextHeight * 0.5 'makes text smaller
                        If Details.DrawingFlags.DrawInletOnLeft Then 'options.orientation
                            Details.Drawing.DXFTextRot = 0
                        Else
                            Details.Drawing.DXFTextRot = 180
                        End If
                    End If

                End If

                ' Records the drawn extent. In x it spans one baseplate edge to the other; in y it
                ' runs from where the wrapper corner arcs begin down to the baseplate underside,
                ' each shifted by Details.xAdd or Details.yAdd. The identification, volume, weight
                ' and name are recorded with it. This runs for vertical saddles as well.
                Utils.AddDetailsToEnvelope(Details.colEnv, Location - 0.5 * BaseplateWidth + Details.xAdd, Location + 0.5 * BaseplateWidth + Details.xAdd, -0.5 * ShellDia + SSTopBorder - WrapperCornerRadius + Details.yAdd, -m_Standout + Details.yAdd, m_Identification, 0.0!, 0.0!, m_Volume, m_Weight, "", m_ComponentName)

            End If   '4 or 2 bolts

        Else 'NOT mech drawing

            ' Outline mode. TempLength is the shell outside diameter. ContactAngle and
            ' WrapperAngle are reused as the outline's depth and width in mm, both looked up from
            ' that diameter.
            TempLength = m_Cyl.Diameter + 2 * m_Cyl.Thickness
            FrontOri = X
            ' The If lines run in ascending order and each later match overwrites the earlier one,
            ' so the last threshold passed wins. OD 1020 gives a depth of 900, OD 2000 gives 1750,
            ' and anything up to 750 keeps 600.
            ContactAngle = 600
            If TempLength > 750 Then ContactAngle = 750
            If TempLength > 950 Then ContactAngle = 900
            If TempLength > 1150 Then ContactAngle = 1150
            If TempLength > 1500 Then ContactAngle = 1450
            If TempLength > 1900 Then ContactAngle = 1750
            If TempLength > 2300 Then ContactAngle = 2050
            If TempLength > 2700 Then ContactAngle = 2300
            ' Width is 180 up to OD 950, then 250, 300 and 400 beyond 950, 1500 and 2300. OD 1020
            ' gives 250.
            WrapperAngle = 180
            If TempLength > 950 Then WrapperAngle = 250
            If TempLength > 1500 Then WrapperAngle = 300
            If TempLength > 2300 Then WrapperAngle = 400

            ' With BaseplateThickness at zero, the outline's bottom lies half the depth below the
            ' shell bottom. For OD 1020 and depth 900 that is y = -510 − 450 = -960, and the right
            ' edge is at X + 125.
            BaseplateThickness = 0
            'SSRightBorder holds x
            SSRightBorder = FrontOri + WrapperAngle / 2.0
            'SSLeftBorder holds y
            SSLeftBorder = -TempLength / 2.0 - ContactAngle / 2.0 - BaseplateThickness
            'Check for overhanging nozzles.
            If Not Details.DrawingFlags.Mechanical And _
               (m_NozzleHeight + TempLength / 2.0) > Math.Abs(SSLeftBorder) Then
                'Reposition saddle to avoid clash.
                SSLeftBorder = -TempLength / 2.0 - m_NozzleHeight - 25.0
                ' Mechanical is always False in this branch, so only the nozzle test decides. When
                ' it passes, the bottom drops to 25 mm below the nozzle and the depth becomes 2 ×
                ' nozzle height + 50, which keeps the top on the shell bottom. A 500 mm nozzle on
                ' OD 1020 gives y = -1035 and depth 1050.
                ContactAngle = 2 * m_NozzleHeight + 50
            End If
            ' The outline's depth below the axis becomes the standout, replacing any earlier
            ' value: 960 in the example without a nozzle.
            m_Standout = -SSLeftBorder

            SSLongBorder = SSRightBorder
            SSTopBorder = SSLeftBorder + ContactAngle / 2.0
            ' Points 0 to 4 trace a closed rectangle from the bottom right corner: up to the shell
            ' bottom, left by the width, down, then right back to the start. In the example these
            ' are (X+125, -960), (X+125, -510), (X-125, -510), (X-125, -960) and (X+125, -960).
            a(0) = SSRightBorder
            b(0) = SSLeftBorder

            a(1) = SSLongBorder
            b(1) = SSTopBorder

            'swap coordinates
            SSRightBorder = SSLongBorder
            ' Each step copies the last point into SSRightBorder and SSLeftBorder and builds the
            ' next point from them, so the sides are produced by walking around the rectangle
            ' rather than from absolute corners.
            SSLeftBorder = SSTopBorder

            'Reposition triangle sides.
            SSLongBorder = SSRightBorder - WrapperAngle
            SSTopBorder = SSLeftBorder

            a(2) = SSLongBorder
            b(2) = SSTopBorder

            'swap coordinates
            SSRightBorder = SSLongBorder
            SSLeftBorder = SSTopBorder

            'reposition triangle sides.
            SSLongBorder = SSRightBorder
            SSTopBorder = SSLeftBorder - ContactAngle / 2.0

            a(3) = SSLongBorder
            b(3) = SSTopBorder

            'swap coordinates
            SSRightBorder = SSLongBorder
            SSLeftBorder = SSTopBorder

            'reposition triangle sides.
            SSLongBorder = SSRightBorder + WrapperAngle
            SSTopBorder = SSLeftBorder
            a(4) = SSLongBorder
            b(4) = SSTopBorder

            'reposition triangle sides.
            a(5) = a(4)
            ' Points 5 and 6 add a line across the full width, a quarter of Details.Scale10 above
            ' the bottom. The polyline then runs back along that line to point 7.
            b(5) = b(4) + Details.Scale10 / 4

            a(6) = a(3)
            b(6) = b(5)

            ' Point 7 sits a quarter of Scale10 in from the right edge for a sliding support and
            ' from the left edge for a fixed one. Point 8 rises from there to the shell bottom, so
            ' the position of this vertical line shows the support type.
            If m_Fixed = False Then
                a(7) = a(5) - Details.Scale10 / 4
            Else
                a(7) = a(5) - WrapperAngle + Details.Scale10 / 4
            End If
            b(7) = b(5)

            'reposition triangle sides.
            a(8) = a(7)
            b(8) = b(1)

            Details.Drawing.DXFLayer = Details(STDrawings.eDXFLayer.dxfPhysicalUnit)
            ' All nine points go into one polyline on the physical-unit DXF layer; the array
            ' indices 0 to 8 match the count of 9.
            Utils.DrawPolyLine(9, a, b)

        End If

    End Function

    Private Function _ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
        'This function is not needed for this class.
    End Function

    Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions
        'This function is not needed for this class.
    End Function

    Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions
        'This function is not needed for this class.
    End Function

    ''' <summary>
    ''' The elevation shows the wrapper on the shell, a baseplate strip at one face of the rib and a
    ''' tapering rib outline, on the side of the shell set by the support number. Support 1 also
    ''' gets a plan view with a width dimension and two rib pairs. Offsets along the axis take their
    ''' sign from vpDirection.
    ''' </summary>
    Private Sub DrawVerticalSupport(ByRef m_Location As Single, ByRef m_WrapperWidth As Single, ByRef m_WrapperThickness As Single, ByRef m_RibHeight As Single, ByRef m_BaseplateThickness As Single, ByRef m_BaseplateLength As Single, ByRef m_Angle As Single, ByRef m_RibThickness As Single)
        '*************************************************************************************
        '* Purpose: Draws a vertical saddle support.
        '*
        '* Outputs:  none
        '*
        '* Calls to this Routine: Draw
        '*************************************************************************************

        Dim vpDirection As Single
        Dim vpWrapperAngle As Single
        Dim vpTempHeight As Single
        Dim vpBaseplateLength As Single
        Dim vpSaddlePosition As Single
        Dim vpfFivePcnt As Single
        Dim vpRibThickness As Single
        Dim vpNozzleLength As Single
        Dim vpTempIEnvelope As Single
        Dim vpWrapperHeight As Single
        Dim vpScale As Single
        Dim vpTempSaddleLength As Single
        Dim vpXaScale As Single
        Dim vpYaScale As Single
        Dim vpTempFontSize As Integer

        ' Purpose: Draw a vertical saddle support.

        If Details.Exchanger.FrontHeadAtTop Then
            ' vpDirection sets the sign of every x offset from the rib centre. The baseplate lands
            ' on the +x side when the front head is at the top and on the -x side otherwise.
            vpDirection = 1 'holds the front directional value
        Else
            vpDirection = -1 'holds the back directional value
        End If

        vpScale = Details.Scale10
        vpfFivePcnt = 0.35 * Details.Scale10
        ' Centre of the rib along the axis, half a rib height from Location. Location 2000 and
        ' RibHeight 300 give 1850 with the front head at the top and 2150 otherwise, so the
        ' baseplate's outer face lands at Location either way.
        vpWrapperHeight = m_Location - (vpDirection * 0.5 * m_RibHeight)

        ' Check to see which support we are drawing, 1 for drawing left and 2 for right
        If m_SupportNumber = 3 Then 'do not draw support (WorkedFlag)
            ' Support numbers 3 and 4 return before anything is drawn.
            Return

        ElseIf m_SupportNumber = 4 Then
            Return

        Else
            ' vpWrapperAngle works as a sign, not an angle: support 1 is drawn on the positive y
            ' side of the axis and support 2 on the negative side. For any other number it keeps
            ' its default of 0, and every y coordinate below becomes 0.
            If (m_SupportNumber = 1) Then
                vpWrapperAngle = 1
            ElseIf (m_SupportNumber = 2) Then
                vpWrapperAngle = -1
            End If


            ' Outer shell radius. The wrapper spans WrapperWidth centred on the rib and goes out
            ' from here by WrapperThickness. The baseplate strip, BaseplateThickness thick,
            ' reaches BaseplateLength beyond the wrapper. The rib outline runs diagonally from the
            ' baseplate's far end back to 0.125 × BaseplateLength beyond the wrapper on the other
            ' rib face.
            vpTempHeight = 0.5 * m_Cyl.Diameter + m_Cyl.Thickness

            'Draw a line from top to bottom of wrapper plate on left.
            Utils.DrawLine(vpWrapperHeight + vpDirection * 0.5 * m_WrapperWidth, vpWrapperAngle * vpTempHeight, _
                           vpWrapperHeight - vpDirection * 0.5 * m_WrapperWidth, vpWrapperAngle * vpTempHeight)

            'Draw line from bottom of vertical plate to bottom of rib plate.
            Utils.DrawLine(vpWrapperHeight + vpDirection * 0.5 * m_WrapperWidth, vpWrapperAngle * vpTempHeight, _
                           vpWrapperHeight + vpDirection * 0.5 * m_WrapperWidth, vpWrapperAngle * (vpTempHeight + m_WrapperThickness))

            'upper line from bottom of vertical plate
            Utils.DrawLine(vpWrapperHeight + vpDirection * 0.5 * m_WrapperWidth, vpWrapperAngle * (vpTempHeight + m_WrapperThickness), _
                           vpWrapperHeight - vpDirection * 0.5 * m_WrapperWidth, vpWrapperAngle * (vpTempHeight + m_WrapperThickness))

            'Upper Line from bottom of vertical plate
            Utils.DrawLine(vpWrapperHeight - vpDirection * 0.5 * m_WrapperWidth, vpWrapperAngle * vpTempHeight, _
                           vpWrapperHeight - vpDirection * 0.5 * m_WrapperWidth, vpWrapperAngle * (vpTempHeight + m_WrapperThickness))

            'Get supports width
            vpTempSaddleLength = (m_RibHeight - m_BaseplateThickness) * Math.Tan(37 * Pi / 180)

            ' Line from bottom of vertical plate to bottom of baseplate.
            Utils.DrawLine(vpWrapperHeight + vpDirection * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness), vpWrapperAngle * (vpTempHeight + m_WrapperThickness), _
                           vpWrapperHeight + vpDirection * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness), vpWrapperAngle * (vpTempHeight + m_WrapperThickness + m_BaseplateLength))

            ' Upper Line from bottom of vertical plate
            Utils.DrawLine(vpWrapperHeight + vpDirection * 0.5 * m_RibHeight, vpWrapperAngle * (vpTempHeight + m_WrapperThickness), _
                           vpWrapperHeight + vpDirection * 0.5 * m_RibHeight, vpWrapperAngle * (vpTempHeight + m_WrapperThickness + m_BaseplateLength))

            ' Line from bottom of vertical plate to bottom of baseplate.
            Utils.DrawLine(vpWrapperHeight + vpDirection * 0.5 * m_RibHeight, vpWrapperAngle * (vpTempHeight + m_WrapperThickness + m_BaseplateLength), _
                           vpWrapperHeight + vpDirection * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness), vpWrapperAngle * (vpTempHeight + m_WrapperThickness + m_BaseplateLength))

            ' Line from left side of baseplate to left side of wrapper plate.
            Utils.DrawLine(vpWrapperHeight - vpDirection * 0.5 * m_RibHeight, vpWrapperAngle * (vpTempHeight + m_WrapperThickness), _
                           vpWrapperHeight - vpDirection * 0.5 * m_RibHeight, vpWrapperAngle * (vpTempHeight + m_WrapperThickness + 0.125 * m_BaseplateLength))

            ' Line from bottom of vertical plate to bottom of baseplate.
            Utils.DrawLine(vpWrapperHeight + vpDirection * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness), vpWrapperAngle * (vpTempHeight + m_WrapperThickness + m_BaseplateLength), _
                           vpWrapperHeight - vpDirection * 0.5 * m_RibHeight, vpWrapperAngle * (vpTempHeight + m_WrapperThickness + 0.125 * m_BaseplateLength))

            ' Left rib plate - draw if left hand support (drawing)
            If (m_SupportNumber = 1) And m_DrawPlanView Then

                ' In plan the baseplate is drawn BaseplateLength + 2 × BaseplateThickness long,
                ' and the inner baseplate lines stop BaseplateThickness short of each end.
                vpTempIEnvelope = 2 * m_BaseplateThickness

                vpNozzleLength = m_BaseplateLength + vpTempIEnvelope

                ' An entered length gives the lengthened plan length. A zero one takes the chord
                ' OD × sin(m_Angle / 2) + 50, rounded up by RoundUpSupport, where m_Angle comes
                ' from the Angle property.
                If (m_BaseplateLength > 0.0001) Then
                    vpBaseplateLength = vpNozzleLength
                Else
                    vpBaseplateLength = RoundUpSupport(Math.Sin(0.5 * m_Angle * Pi / 180) _
                                               * (m_Cyl.Diameter + 2 * m_Cyl.Thickness) + 50)
                End If

                ' Starting offset for the plan. It is built from half the plan length, the
                ' baseplate reach BaseplateLength + WrapperThickness and m_ScaleBottom, plus a
                ' quarter of m_ScaleXSize unless only the exchanger is drawn.
                If Details.DrawingFlags.DrawExchangerOnly Then
                    vpSaddlePosition = 0.5 * vpBaseplateLength - ((-m_BaseplateLength - m_WrapperThickness - m_ScaleBottom) / 2)
                Else
                    vpSaddlePosition = 0.5 * vpBaseplateLength - ((-m_BaseplateLength - m_WrapperThickness - m_ScaleBottom - 0.25 * m_ScaleXSize) / 2)
                End If

                ' The offset is negated when Rotate is off, and also when Rotate is on but the
                ' front head is not at the top. Only a rotated drawing with the front head at the
                ' top keeps the positive value.
                If Not Details.DrawingFlags.Rotate Then 'rotate option (solve text issue in DXF format)
                    vpSaddlePosition = -vpSaddlePosition
                ElseIf Not Details.Exchanger.FrontHeadAtTop Then
                    vpSaddlePosition = -vpSaddlePosition 'solve text issue
                End If

                vpXaScale = 1
                vpYaScale = 1

                ' From here on vpTempSaddleLength is the reach from the shell surface to the
                ' baseplate end, WrapperThickness + BaseplateLength. The plan's lower edge is
                ' drawn at -vpTempSaddleLength - vpSaddlePosition.
                vpTempSaddleLength = (m_WrapperThickness + m_BaseplateLength)

                ' Shrinking is skipped for a vertical exchanger drawn vertically. Otherwise the
                ' same half-size and quarter-size tests as for the horizontal plan apply, with the
                ' reach above in place of the standout.
                If (Not Details.Exchanger.Horizontal And Details.DrawingFlags.DrawVertical) Then
                    'dont make the Text smaller
                ElseIf (-vpTempSaddleLength - vpSaddlePosition - vpBaseplateLength - vpXaScale * 250 < m_ScaleBottom + 0.25 * m_ScaleXSize) And (Not Details.DrawingFlags.DrawExchangerOnly) Then
                    vpSaddlePosition = -0.25 * vpBaseplateLength + ((-vpTempSaddleLength - m_ScaleBottom - 0.25 * m_ScaleXSize) / 2)
                    vpXaScale = 0.5
                ElseIf (-vpTempSaddleLength - vpSaddlePosition - vpBaseplateLength - vpXaScale * 600 < m_ScaleBottom) And (Details.DrawingFlags.DrawExchangerOnly) Then
                    vpSaddlePosition = -0.25 * vpBaseplateLength + ((-vpTempSaddleLength - m_ScaleBottom) / 2)
                    vpXaScale = 0.5
                End If

                If (Not Details.Exchanger.Horizontal And Details.DrawingFlags.DrawVertical) Then
                    ' do dont do this
                ElseIf (-vpTempSaddleLength - vpSaddlePosition - vpXaScale * vpBaseplateLength - vpXaScale * 250 < m_ScaleBottom + 0.25 * m_ScaleXSize) And (Not Details.DrawingFlags.DrawExchangerOnly) Then
                    vpSaddlePosition = -0.125 * vpBaseplateLength + (2 * (-vpTempSaddleLength - m_ScaleBottom - 0.25 * m_ScaleXSize) / 3)
                    vpXaScale = 0.25
                ElseIf (-vpTempSaddleLength - vpSaddlePosition - vpXaScale * vpBaseplateLength - vpXaScale * 600 < m_ScaleBottom) And (Details.DrawingFlags.DrawExchangerOnly) Then
                    vpSaddlePosition = -0.125 * vpBaseplateLength + (2 * (-vpTempSaddleLength - m_ScaleBottom) / 3)
                    vpXaScale = 0.25
                ElseIf (Not Details.Exchanger.Horizontal) And (Not Details.DrawingFlags.DrawVertical) Then
                    ' A vertical exchanger that is not drawn vertically, and that passed neither
                    ' quarter-size test, gets the half-size placement while vpXaScale keeps its
                    ' value.
                    vpSaddlePosition = -0.25 * vpBaseplateLength + ((-vpTempSaddleLength - m_ScaleBottom) / 2)
                End If

                ' Plan outline: a rectangle vpXaScale × WrapperWidth wide, centred on the rib,
                ' rising vpNozzleLength from the lower edge. Only the width is scaled.
                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_WrapperWidth, -vpTempSaddleLength - vpSaddlePosition, vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_WrapperWidth, -vpTempSaddleLength - vpSaddlePosition)
                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_WrapperWidth, -vpTempSaddleLength - vpSaddlePosition, vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_WrapperWidth, -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength)
                Utils.DrawLine(vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_WrapperWidth, -vpTempSaddleLength - vpSaddlePosition, vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_WrapperWidth, -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength)
                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_WrapperWidth, -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength, vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_WrapperWidth, -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength)

                ' select font according width of text and physical unit.
                If ((vpXaScale * m_WrapperWidth / m_ScaleXSize) < 0.03) Then
                    ' A font rotated 90 degrees is created in both branches and deleted again on
                    ' screen output. The choice between the branches compares the scaled width
                    ' against 3% of m_ScaleXSize.
                    vpTempFontSize = Utils.CreateAndSelectFontSize(FontSize, 90, Nothing)

                    Utils.AnnotateWithTwoArrows(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_WrapperWidth, _
                                                vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_WrapperWidth, _
                                                -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength + 2 * vpScale, _
                                                -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength, _
                                                m_WrapperWidth, _
                                                "", _
                                                "", _
                                                Details.DrawingFlags.DrawInletOnLeft, _
                                                False, _
                                                False, _
                                                False, _
                                                vpXaScale, _
                                                0.0!)

                Else

                    vpTempFontSize = Utils.CreateAndSelectFontSize(FontSize, 90, Nothing)
                    ' The annotation sits 4 × vpScale above the plan's upper edge. FontSize is
                    ' passed in directly here rather than through a local.
                    DrawSubroutines.Annotate(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_WrapperWidth, _
                                   vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_WrapperWidth, _
                                   -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength + 4 * vpScale, _
                                   m_WrapperWidth, "", "", "", False, False, False, 0.0!, vpXaScale, FontSize, 0.0!, _
                                   Nothing, Nothing, Nothing, Nothing, Nothing, "", False)

                    ' The extension lines run from vpScale to 4.25 × vpScale above the plan's
                    ' upper edge, just past the annotation line.
                    If Details.DrawingFlags.DrawDimensions Then
                        Utils.DrawLine((vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_WrapperWidth), -vpTempSaddleLength - _
                                       vpSaddlePosition + vpNozzleLength + vpScale, (vpWrapperHeight - vpDirection * vpXaScale * 0.5 * _
                                       m_WrapperWidth), (-vpTempSaddleLength - vpSaddlePosition + vpNozzleLength + 4.25 * vpScale))

                        Utils.DrawLine((vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_WrapperWidth), -vpTempSaddleLength - _
                                       vpSaddlePosition + vpNozzleLength + vpScale, (vpWrapperHeight + vpDirection * vpXaScale * 0.5 * _
                                       m_WrapperWidth), (-vpTempSaddleLength - vpSaddlePosition + vpNozzleLength + 4.25 * vpScale))
                    End If
                End If

                ' The caller's font from CurrentFont is selected again before the temporary font
                ' is deleted.
                If Details.DXF = False Then
                    ' **** restore old font
                    Details.Drawing.ObjectSelect(m_OldFont)
                    Details.Drawing.ObjectDelete(vpTempFontSize)
                End If

                'Top baseplate of left support.

                Utils.DrawLine((vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight), -vpTempSaddleLength - vpSaddlePosition + 0.5 * _
                               vpTempIEnvelope, (vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight), -vpTempSaddleLength - vpSaddlePosition + _
                               vpNozzleLength - 0.5 * vpTempIEnvelope)

                ' The baseplate shows in plan as a strip BaseplateThickness wide at the rib's far
                ' face. It runs from BaseplateThickness above the lower edge to BaseplateThickness
                ' below the upper edge. The face position is scaled by vpXaScale, but the strip
                ' width is not.
                Utils.DrawLine((vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness)), _
                               -vpTempSaddleLength - vpSaddlePosition + 0.5 * vpTempIEnvelope, (vpWrapperHeight + vpDirection * vpXaScale * 0.5 * _
                               m_RibHeight - (vpDirection * m_BaseplateThickness)), (-vpTempSaddleLength - vpSaddlePosition + _
                               vpNozzleLength - 0.5 * vpTempIEnvelope))

                Utils.DrawLine((vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness)), _
                               -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength - _
                               0.5 * vpTempIEnvelope, (vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight), -vpTempSaddleLength - _
                               vpSaddlePosition + vpNozzleLength - 0.5 * vpTempIEnvelope)

                Utils.DrawLine((vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness)), _
                               -vpTempSaddleLength - vpSaddlePosition + 0.5 * _
                               vpTempIEnvelope, (vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight), -vpTempSaddleLength - _
                               vpSaddlePosition + 0.5 * vpTempIEnvelope)

                ' draw the ribs thickness if it is an input value
                ' otherwise draw based on the baseplate thickness

                If m_RibThickness > 0.0001 Then
                    vpRibThickness = m_RibThickness
                Else
                    vpRibThickness = m_BaseplateThickness
                End If

                'Lower rib plate
                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_RibHeight, -vpTempSaddleLength - vpSaddlePosition + 0.5 * vpTempIEnvelope + vpRibThickness, _
                               vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness), -vpTempSaddleLength - vpSaddlePosition + 0.5 * vpTempIEnvelope + vpRibThickness)

                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_RibHeight, -vpTempSaddleLength - vpSaddlePosition + 0.5 * vpTempIEnvelope + 2 * vpRibThickness, _
                               vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness), -vpTempSaddleLength - vpSaddlePosition + 0.5 * vpTempIEnvelope + 2 * vpRibThickness)

                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_RibHeight, -vpTempSaddleLength - vpSaddlePosition + 0.5 * vpTempIEnvelope + vpRibThickness, _
                               vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_RibHeight, -vpTempSaddleLength - vpSaddlePosition + 0.5 * vpTempIEnvelope + 2 * vpRibThickness)

                'Upper rib plate
                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_RibHeight, -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength - 0.5 * vpTempIEnvelope - vpRibThickness, _
                               vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness), -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength - 0.5 * vpTempIEnvelope - vpRibThickness)

                ' The upper rib mirrors the lower one and is measured down from the strip's upper
                ' end.
                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_RibHeight, -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength - 0.5 * vpTempIEnvelope - 2 * vpRibThickness, _
                               vpWrapperHeight + vpDirection * vpXaScale * 0.5 * m_RibHeight - (vpDirection * m_BaseplateThickness), -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength - 0.5 * vpTempIEnvelope - 2 * vpRibThickness)

                Utils.DrawLine(vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_RibHeight, -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength - 0.5 * vpTempIEnvelope - vpRibThickness, _
                               vpWrapperHeight - vpDirection * vpXaScale * 0.5 * m_RibHeight, -vpTempSaddleLength - vpSaddlePosition + vpNozzleLength - 0.5 * vpTempIEnvelope - 2 * vpRibThickness)
            End If
        End If   'Check if we are drawing a support

    End Sub

    ''' <summary>
    ''' Backing field for _ISPDraw_DrawingView. It starts at the enum's default value.
    ''' </summary>
    Private m_DrawingView As STDrawings.eComponentDrawingView

    Private Property _ISPDraw_DrawingView() As STDrawings.eComponentDrawingView Implements _ISPDraw.DrawingView
        Get
            Return m_DrawingView
        End Get
        Set(ByVal Value As STDrawings.eComponentDrawingView)
            m_DrawingView = Value
        End Set
    End Property

    ''' <summary>
    ''' Hands this object to ComponentDrawingRoutines.DrawComponent. The Integer result is never
    ''' assigned, so it is 0.
    ''' </summary>
    Private Function _ISPDraw_Draw() As Integer Implements _ISPDraw.Draw
        'delegate to the central routine
        ComponentDrawingRoutines.DrawComponent(Me)
    End Function

End Class
