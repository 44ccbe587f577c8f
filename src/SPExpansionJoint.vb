' Draws a convolved expansion joint as part of a larger drawing and exposes its dimensions through
' two component interfaces. The public dimension properties read and write an
' ExpansionJointProperties instance created in the constructor, converting lengths by a factor of
' 1000 on each access. Draw reads those same public properties, works out the pitch of each
' convolution and how far overlapping arcs must shift, then traces the upper outline at +Y and
' mirrors it at -Y. Apart from ComponentName and the ExpansionJointProperties accessor, the
' interface properties hold their own values with no link to the stored dimensions.
Imports DORLAZADrawUtils.DORLAZAUtils

Imports BelneLia.EDR.Drawing.DrawPrimitives

Imports System.Runtime.InteropServices
Imports System
Imports System.Math
Imports BelneLia.EDR.Drawing.DrawingSettings

''' <summary>
''' The ProgId fixes the COM name used to create the component; the _ISPComponent and _ISPData
''' members are implemented privately, so they are reached only through those interfaces.
''' </summary>
<ProgId("SPExpansionJoint_NET.SPExpansionJoint")>
Public Class SPExpansionJoint
    Implements _ISPComponent
    Implements _ISPData

    ''' <summary>
    ''' Sole store of the joint's dimensions: every public dimension property and Draw go through
    ''' it, and _ISPData.ExpansionJointProperties returns this same reference.
    ''' </summary>
    Private m_ExpansionJointProperties As ExpansionJointProperties

    ''' <summary>
    ''' The holder must exist before any property is touched, because every public dimension
    ''' property dereferences m_ExpansionJointProperties.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

    Private Sub Class_Initialize() ' Initialize the class
        m_ExpansionJointProperties = New ExpansionJointProperties()
    End Sub

    Private Sub Class_Terminate() ' Terminate the class
        m_ExpansionJointProperties = Nothing
    End Sub

    Private Function _ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight
        ' Function to return the weight of the component
    End Function

    ''' <summary>
    ''' Traces the joint's outline with DrawLine and DrawArc in two mirrored halves: the root lines
    ''' of the top half lie at height Y and its crests at half of OutsideDiameter, while the bottom
    ''' half uses -Y and the negated diameter. All lengths come from the public properties, so Draw
    ''' works with the values multiplied by 1000, not the stored ones.
    ''' </summary>
    Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw

        ' Declare variables
        Dim XCord, YCord As Single
        Dim i As Short ' Counter
        Dim ToOuterRadius As Single ' Distance to the outer radius
        Dim ToInnerRadius As Single ' Distance to the inner radius
        Dim FlatPortion As Single ' Flat portion of the expansion joint
        Dim R As Single ' Radius
        Dim StartAngle As Single ' Start angle of the arc
        Dim SweepAngle As Single ' Sweep angle of the arc
        ' Short holds the count, so assigning a NumberOfConvolutions above 32767 throws
        ' OverflowException.
        Dim No_Convolutions As Short ' Number of convolutions

        ' --------------- Start - Code to draw the convolutions of the expansion joint --------------------
        No_Convolutions = NumberOfConvolutions ' Get the number of convolutions
        ' The width is split into 2N-1 equal pitches that alternate crest and root; the divisor is
        ' odd, so it is never zero. Example: Width 300 with 2 convolutions gives 300 / 3 = 100.
        ' With 0 convolutions the divisor is -1, FlatPortion becomes -Width, and the loops below
        ' do not run.
        FlatPortion = Width / (No_Convolutions * 2 - 1) ' Calculate the flat portion
        ' Drawing starts at the left end of the joint, half the width before Location.
        XCord = Location - 0.5 * Width ' Calculate the X coordinate
        YCord = Y ' Set the Y coordinate

        ' Calculate the distance to the outer radius
        If FlatPortion < 2 * OuterRadius Then
            ' When two crest radii do not fit in one pitch, the crest arcs shift by the overlap.
            ' Example: a pitch of 100 with OuterRadius 60 gives 60 - 50 = 10. With OuterRadius 50
            ' the pitch equals 2R exactly and this branch is skipped.
            ToOuterRadius = OuterRadius - 0.5 * FlatPortion
        Else
            ' Radii that fit, including exactly half the pitch, need no shift.
            ToOuterRadius = 0
        End If

        ' Calculate the distance to the inner radius
        If FlatPortion < 2 * InnerRadius Then
            ' Same overlap rule for root arcs: a pitch of 100 with InnerRadius 40 fits, so the
            ' offset is 0, while InnerRadius 70 gives 70 - 50 = 20.
            ToInnerRadius = InnerRadius - 0.5 * FlatPortion
        Else
            ToInnerRadius = 0
        End If

        '--------------- Start - Code to draw the convolutions of the expansion joint TOP  VIEW --------------------
        ' Draw the first line
        DrawLine(XCord, YCord + InnerRadius, XCord - ToOuterRadius, 0.5 * OutsideDiameter - OuterRadius)

        ' Opening root arc, placed one InnerRadius to the left of and above the joint's left end;
        ' in every arc of this method the StartAngle and SweepAngle values differ by 90.
        StartAngle = 270
        R = InnerRadius
        SweepAngle = 360
        DrawArc(0, R, StartAngle, SweepAngle, XCord - InnerRadius, YCord + InnerRadius)

        ' Writes the radius back through the property: the getter multiplied by 1000 and the
        ' setter divides by 1000, so the stored value stays the same apart from Single rounding.
        ' The same round trip follows each arc below.
        InnerRadius = R

        ' Odd steps draw a crest at half the outside diameter and even steps a root at YCord; 2N-1
        ' is odd, so the last step is always a crest.
        For i = 1 To (No_Convolutions * 2 - 1)

            If i Mod 2 <> 0 Then

                ' Leading arc of a crest, pulled back by ToOuterRadius when the crest radii
                ' overlap the pitch.
                StartAngle = 90
                R = OuterRadius
                SweepAngle = 180
                DrawArc(0, R, StartAngle, SweepAngle, XCord + OuterRadius - ToOuterRadius, 0.5 * OutsideDiameter - OuterRadius)
                OuterRadius = R

                ' The flat top of a crest is drawn only when the pitch exceeds two radii; at
                ' exactly 2R the arcs meet and no line is drawn.
                If FlatPortion > 2 * OuterRadius Then
                    DrawLine(XCord + OuterRadius, 0.5 * OutsideDiameter, XCord + FlatPortion - OuterRadius, 0.5 * OutsideDiameter)
                End If

            Else

                ' Leading arc of a root, shifted by ToInnerRadius in the same way as the crest
                ' arcs.
                StartAngle = 180
                R = InnerRadius
                SweepAngle = 270
                DrawArc(0, R, StartAngle, SweepAngle, XCord + InnerRadius - ToInnerRadius, YCord + InnerRadius)
                InnerRadius = R

                ' The flat bottom is drawn only when the pitch exceeds twice InnerRadius.
                If FlatPortion > 2 * InnerRadius Then
                    DrawLine(XCord + InnerRadius, YCord, XCord + FlatPortion - InnerRadius, YCord)
                End If

            End If

            ' Moves to the end of this pitch. Example: Location 0, Width 300 and 2 convolutions
            ' start at -150 and finish at -150 + 3 × 100 = 150, the right end.
            XCord = XCord + FlatPortion

            If i Mod 2 <> 0 Then
                ' Closing arc of the crest just finished, followed by the flank line down toward
                ' the next root.
                R = OuterRadius
                StartAngle = 0
                SweepAngle = 90
                DrawArc(0, R, StartAngle, SweepAngle, XCord - OuterRadius + ToOuterRadius, 0.5 * OutsideDiameter - OuterRadius)
                OuterRadius = R

                ' After the last crest no root follows, so the flank starts at XCord itself
                ' instead of being pulled back by ToInnerRadius, matching the opening line at the
                ' left end.
                If i = No_Convolutions * 2 - 1 Then
                    DrawLine(XCord, YCord + InnerRadius, XCord + ToOuterRadius, 0.5 * OutsideDiameter - OuterRadius)
                Else
                    DrawLine(XCord - ToInnerRadius, YCord + InnerRadius, XCord + ToOuterRadius, 0.5 * OutsideDiameter - OuterRadius)
                End If

            Else

                ' Closing arc of a root, then a flank line rising to the next crest, with both
                ' ends offset by their overlap distances.
                StartAngle = 270
                R = InnerRadius
                SweepAngle = 360
                DrawArc(0, R, StartAngle, SweepAngle, XCord - InnerRadius + ToInnerRadius, YCord + InnerRadius)
                InnerRadius = R

                DrawLine(XCord + ToInnerRadius, YCord + InnerRadius, XCord - ToOuterRadius, 0.5 * OutsideDiameter - OuterRadius)

            End If

        Next i

        ' Sets the right end directly from Location and Width, so the closing arc does not depend
        ' on the summed Single pitches.
        XCord = Location + 0.5 * Width

        ' Draw the last curve
        StartAngle = 180
        ' Closing root arc beyond the right end, matching the opening arc at the left end.
        R = InnerRadius
        SweepAngle = 270
        DrawArc(0, R, StartAngle, SweepAngle, XCord + InnerRadius, YCord + InnerRadius)

        InnerRadius = R

        '--------------- End - Code to draw the convolutions of the expansion joint TOP VIEW --------------------

        YCord = -Y

        ' With YCord now at -Y, the bottom half repeats the top half's steps from the left end,
        ' with every vertical offset negated.
        XCord = Location - 0.5 * Width

        ' Draw the first line
        DrawLine(XCord, YCord - InnerRadius, XCord - ToOuterRadius, -0.5 * OutsideDiameter + OuterRadius)

        ' Each arc here uses a different angle pair from its match in the top half (0/90 here,
        ' 270/360 at the top opening) because the arcs lie on the other side of the axis.
        StartAngle = 0
        R = InnerRadius
        SweepAngle = 90
        DrawArc(0, R, StartAngle, SweepAngle, XCord - InnerRadius, YCord - InnerRadius)
        InnerRadius = R

        ' Same crest and root alternation as the top loop, with crests at minus half the outside
        ' diameter.
        For i = 1 To (No_Convolutions * 2 - 1)

            If i Mod 2 <> 0 Then

                StartAngle = 180
                R = OuterRadius
                SweepAngle = 270
                DrawArc(0, R, StartAngle, SweepAngle, XCord + OuterRadius - ToOuterRadius, -0.5 * OutsideDiameter + OuterRadius)
                OuterRadius = R

                ' The flat crest line uses the same strictly-greater-than-2R test as the top half.
                If FlatPortion > 2 * OuterRadius Then
                    DrawLine(XCord + OuterRadius, -0.5 * OutsideDiameter, XCord + FlatPortion - OuterRadius, -0.5 * OutsideDiameter)
                End If
            Else

                StartAngle = 90
                R = InnerRadius
                SweepAngle = 180
                DrawArc(0, R, StartAngle, SweepAngle, XCord + InnerRadius - ToInnerRadius, YCord - InnerRadius)

                InnerRadius = R

                If FlatPortion > 2 * InnerRadius Then
                    DrawLine(XCord + InnerRadius, YCord, XCord + FlatPortion - InnerRadius, YCord)
                End If

            End If

            ' After the last step XCord again reaches Location plus half the width.
            XCord = XCord + FlatPortion

            If i Mod 2 <> 0 Then
                R = OuterRadius
                StartAngle = 270
                SweepAngle = 360
                DrawArc(0, R, StartAngle, SweepAngle, XCord - OuterRadius + ToOuterRadius, -0.5 * OutsideDiameter + OuterRadius)
                OuterRadius = R

                ' The last crest has no following root, so its flank starts at XCord, as in the
                ' top half.
                If i = No_Convolutions * 2 - 1 Then
                    DrawLine(XCord, YCord - InnerRadius, XCord + ToOuterRadius, -0.5 * OutsideDiameter + OuterRadius)
                Else
                    DrawLine(XCord - ToInnerRadius, YCord - InnerRadius, XCord + ToOuterRadius, -0.5 * OutsideDiameter + OuterRadius)
                End If

            Else

                StartAngle = 0
                R = InnerRadius
                SweepAngle = 90
                DrawArc(0, R, StartAngle, SweepAngle, XCord - InnerRadius + ToInnerRadius, YCord - InnerRadius)
                InnerRadius = R

                DrawLine(XCord + ToInnerRadius, YCord - InnerRadius, XCord - ToOuterRadius, -0.5 * OutsideDiameter + OuterRadius)

            End If

        Next i

        ' Resets to the right end for the closing arc of the bottom half.
        XCord = Location + 0.5 * Width

        ' Draw the arc
        StartAngle = 90
        R = InnerRadius
        SweepAngle = 180
        DrawArc(0, R, StartAngle, SweepAngle, XCord + InnerRadius, YCord - InnerRadius)

        InnerRadius = R
        ' Draw the internal lines of the expansion joint
        If Not DrawSubroutines.Details.DrawingFlags.DrawInternals Then
            ' When the DrawInternals flag is off, two vertical lines close the ends, one
            ' InnerRadius outside each end and running from Y to -Y. Example: Location 0, Width
            ' 300 and InnerRadius 40 put them at x = -190 and x = 190.
            DrawLine(Location - 0.5 * Width - InnerRadius, Y, Location - 0.5 * Width - InnerRadius, -Y)
            DrawLine(Location + 0.5 * Width + InnerRadius, Y, Location + 0.5 * Width + InnerRadius, -Y)
        End If

    End Function

    Private Function _ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume
    End Function

    Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions
    End Function

    Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions
    End Function

    Private m_ComponentName As String

    ''' <summary>
    ''' JointType passes through unscaled.
    ''' </summary>
    Public Property JointType As Integer
        Get
            Return m_ExpansionJointProperties.JointType
        End Get
        Set(value As Integer)
            m_ExpansionJointProperties.JointType = value
        End Set
    End Property

    Public Property Location As Single
        Get
            ' Lengths are stored divided by 1000 and returned multiplied by 1000: setting 250
            ' stores 0.25 and reading returns 250, up to Single rounding. Every length property
            ' below uses the same scaling.
            Return m_ExpansionJointProperties.Location * 1000
        End Get
        Set(value As Single)
            m_ExpansionJointProperties.Location = value / 1000
        End Set
    End Property

    Public Property OutsideDiameter As Single
        Get
            Return m_ExpansionJointProperties.OutsideDiameter * 1000
        End Get
        Set(value As Single)
            m_ExpansionJointProperties.OutsideDiameter = value / 1000
        End Set
    End Property

    Public Property Width As Single
        Get
            Return m_ExpansionJointProperties.Width * 1000
        End Get
        Set(value As Single)
            m_ExpansionJointProperties.Width = value / 1000
        End Set
    End Property

    Public Property NumberOfConvolutions As Integer
        Get
            ' The count passes through unscaled; Draw narrows it to Short.
            Return m_ExpansionJointProperties.NumberOfConvolutions
        End Get
        Set(value As Integer)
            m_ExpansionJointProperties.NumberOfConvolutions = value
        End Set
    End Property

    ''' <summary>
    ''' Draw both reads and writes this property while tracing the crests.
    ''' </summary>
    Public Property OuterRadius As Single
        Get
            Return m_ExpansionJointProperties.OuterRadius * 1000
        End Get
        Set(value As Single)
            m_ExpansionJointProperties.OuterRadius = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Draw writes this property back after each root arc, so each write repeats the divide-by-1000
    ''' step.
    ''' </summary>
    Public Property InnerRadius As Single
        Get
            Return m_ExpansionJointProperties.InnerRadius * 1000
        End Get
        Set(value As Single)
            m_ExpansionJointProperties.InnerRadius = value / 1000
        End Set
    End Property

    Public Property Thickness As Single
        Get
            Return m_ExpansionJointProperties.Thickness * 1000
        End Get
        Set(value As Single)
            m_ExpansionJointProperties.Thickness = value / 1000
        End Set
    End Property

    Public Property OuterCylinderThickness As Single
        Get
            Return m_ExpansionJointProperties.OuterCylinderThickness * 1000
        End Get
        Set(value As Single)
            m_ExpansionJointProperties.OuterCylinderThickness = value / 1000
        End Set
    End Property

    ''' <summary>
    ''' Returns the shared instance itself rather than a copy, so changes made through it also
    ''' appear in the public properties, multiplied by 1000, and in Draw.
    ''' </summary>
    Private ReadOnly Property _ISPData_ExpansionJointProperties As ExpansionJointProperties Implements _ISPData.ExpansionJointProperties
        Get
            Return m_ExpansionJointProperties
        End Get
    End Property

    ''' <summary>
    ''' This is the only member backed by m_ComponentName; _ISPData.ComponentName below is a
    ''' separate auto-property, so the two names can hold different values.
    ''' </summary>
    Private Property _ISPComponent_ComponentName As String Implements _ISPComponent.ComponentName
        Get
            Return m_ComponentName
        End Get
        Set(value As String)
            m_ComponentName = value
        End Set
    End Property

    Private Property _ISPComponent_Density As Single Implements _ISPComponent.Density

    Private Property _ISPComponent_Identification As String Implements _ISPComponent.Identification
        Get
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' These auto-implemented read-only properties have no initializer, so they keep their type's
    ''' default value.
    ''' </summary>
    Private ReadOnly Property _ISPComponent_XSize As Single Implements _ISPComponent.XSize
    Private ReadOnly Property _ISPComponent_YSize As Single Implements _ISPComponent.YSize
    Private Property _ISPData_Angle As Single Implements _ISPData.Angle
    Private ReadOnly Property _ISPData_BaffleProperties As BaffleProperties Implements _ISPData.BaffleProperties
    Private Property _ISPData_BellowsDiameter As Single Implements _ISPData.BellowsDiameter
    Private Property _ISPData_BellowsThickness As Single Implements _ISPData.BellowsThickness
    Private ReadOnly Property _ISPData_BeltProperties As BeltProperties Implements _ISPData.BeltProperties
    Private Property _ISPData_ChannelsideHubLength As Single Implements _ISPData.ChannelsideHubLength
    Private Property _ISPData_ChannelsideSpigotDepth As Single Implements _ISPData.ChannelsideSpigotDepth
    Private Property _ISPData_ChannelsideWeldedJointType As String Implements _ISPData.ChannelsideWeldedJointType 'R3.0 WeldJoints
    Private Property _ISPData_Clearance As Single Implements _ISPData.Clearance
    Private Property _ISPData_ComponentName As String Implements _ISPData.ComponentName
    Private Property _ISPData_Concentric As Boolean Implements _ISPData.Concentric
    Private Property _ISPData_CrownRadius As Single Implements _ISPData.CrownRadius
    Private Property _ISPData_Density As Single Implements _ISPData.Density
    Private Property _ISPData_Diameter As Single Implements _ISPData.Diameter
    Private Property _ISPData_DishedHeadType As Short Implements _ISPData.DishedHeadType
    Private Property _ISPData_ExchangerOrientation As String Implements _ISPData.ExchangerOrientation

    Private Property _ISPData_ExpansionBellows As Boolean Implements _ISPData.ExpansionBellows
        Get
        End Get
        Set(value As Boolean)
        End Set
    End Property

    Private ReadOnly Property _ISPData_FlangeProperties As FlangeProperties Implements _ISPData.FlangeProperties
    Private Property _ISPData_FlatHead As Boolean Implements _ISPData.FlatHead
    Private Property _ISPData_FlatHeadSetInDistance As Single Implements _ISPData.FlatHeadSetInDistance
    Private Property _ISPData_FlatHeadType As Short Implements _ISPData.FlatHeadType
    Private Property _ISPData_FlatHeadWidth As Single Implements _ISPData.FlatHeadWidth
    Private ReadOnly Property _ISPData_GeneralDataProperties As GeneralDataProperties Implements _ISPData.GeneralDataProperties
    Private Property _ISPData_Height As Single Implements _ISPData.Height

    Private Property _ISPData_InternalVolume As Single Implements _ISPData.InternalVolume
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property _ISPData_KnuckleRadius As Single Implements _ISPData.KnuckleRadius
    Private Property _ISPData_LargeDiameter As Single Implements _ISPData.LargeDiameter
    Private Property _ISPData_Length As Single Implements _ISPData.Length
    ''' <summary>
    ''' _ISPData.Location keeps its own value and is not linked to the public Location property or
    ''' to m_ExpansionJointProperties.
    ''' </summary>
    Private Property _ISPData_Location As Single Implements _ISPData.Location
    Private Property _ISPData_NetThickness As Single Implements _ISPData.NetThickness
    Private ReadOnly Property _ISPData_NozzleDomeProperties As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
    Private ReadOnly Property _ISPData_NozzlePadProperties As NozzlePadProperties Implements _ISPData.NozzlePadProperties
    Private ReadOnly Property _ISPData_NozzleProperties As NozzleProperties Implements _ISPData.NozzleProperties
    Private ReadOnly Property _ISPData_ProcessProperties As ProcessProperties Implements _ISPData.ProcessProperties

    Private Property _ISPData_Property(PropertyIdentification As String) As Object Implements _ISPData.Item
        Get
        End Get
        Set(value As Object)
        End Set
    End Property

    Private Property _ISPData_ReinforcingPad As Boolean Implements _ISPData.ReinforcingPad
    Private ReadOnly Property _ISPData_SaddleSupportProperties As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
    Private Property _ISPData_ShellsideHubLength As Single Implements _ISPData.ShellsideHubLength
    Private Property _ISPData_ShellsideJointType As Short Implements _ISPData.ShellsideJointType
    Private Property _ISPData_ShellsideSpigotDepth As Single Implements _ISPData.ShellsideSpigotDepth
    Private Property _ISPData_ShellsideWeldedJointType As String Implements _ISPData.ShellsideWeldedJointType 'R3.0 WeldJoints
    Private Property _ISPData_Standout As Single Implements _ISPData.Standout
    Private ReadOnly Property _ISPData_ThermosyphonProperties As ThermosyphonProperties Implements _ISPData.ThermosyphonProperties
    ''' <summary>
    ''' _ISPData.Thickness is likewise independent of the public Thickness property.
    ''' </summary>
    Private Property _ISPData_Thickness As Single Implements _ISPData.Thickness
    Private ReadOnly Property _ISPData_TubeProperties As TubeProperties Implements _ISPData.TubeProperties
    Private Property _ISPData_UnsupportedLength As Single Implements _ISPData.UnsupportedLength

    Private Property _ISPData_VisibleLength As Single Implements _ISPData.VisibleLength
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property _ISPData_Weight As Single Implements _ISPData.Weight
        Get
        End Get
        Set(value As Single)
        End Set
    End Property

    Private Property _ISPData_WeldedTo As Short Implements _ISPData.WeldedTo
    ''' <summary>
    ''' _ISPData.Width is a separate auto-property, so Draw ignores any value set through it and
    ''' uses only the public Width.
    ''' </summary>
    Private Property _ISPData_Width As Single Implements _ISPData.Width
End Class
