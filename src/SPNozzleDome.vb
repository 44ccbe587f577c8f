Imports System.Runtime.InteropServices

''' <summary>
''' The ProgId exposes the class to COM under this name. The class draws a nozzle as a cylinder with
''' a dished or conical closure and works out heights on its profile.
''' </summary>
<ProgId("SPNozzleDome_NET.SPNozzleDome")>
Public Class SPNozzleDome
  Implements _ISPComponent, _ISPData


  ''' <summary>
  ''' All lengths are stored here in metres, while the public properties read and write millimetres.
  ''' DomeType and ConeAngle pass through unscaled.
  ''' </summary>
  Private m_NozzleDomeProperties As NozzleDomeProperties    'Local copy

  Const Pi = 3.14159265358979
  Private m_ComponentName As String

  ''' <summary>
  ''' Returns the height of the dome profile above the nozzle base at horizontal offset X from the
  ''' nozzle axis, in millimetres. For example, with OD 200, cylinder 100, skirt 0 and X = 0, the
  ''' half-ellipse branch gives RadiusX 100, RadiusY 50, SemiHeight 50 and a result of 150. A
  ''' DomeType matching no Case returns 0. X is not changed.
  ''' </summary>
  Public Function FindYCoordinateFromX(ByRef X As Single) As Single
    Dim Ratio As Single
    Dim Offset As Single = 0
    Dim RadiusX, RadiusY, SemiHeight As Single
    Dim ArcType As Short

    Select Case DomeType
      Case DomeTypes.dtTorispherical, DomeTypes.dtEllipsoidal, DomeTypes.dtHemispherical, DomeTypes.dtBarrel, DomeTypes.dtCircular
        ' The torispherical geometry applies only when DishRadius differs from both OD/2 and
        ' KnuckleRadius. Otherwise every dished type, including a dish radius equal to OD/2, is
        ' treated as a half-ellipse OD/4 high.
        If (System.Math.Abs(OutsideDiameter / 2.0F - DishRadius) > 0.000001) And (System.Math.Abs(DishRadius - KnuckleRadius) > 0.000001) Then
          ' Torispherical dome - either on the knuckle or on the dish
          If System.Math.Abs(X) > 0.5 * OutsideDiameter - KnuckleRadius Then
            RadiusX = KnuckleRadius
            RadiusY = KnuckleRadius
            ' Offset is the knuckle centre's distance from the axis, so |X| - Offset is measured
            ' from that centre. For example, OD 1000, knuckle 100 and X 450 give Offset 400, Ratio
            ' 0.5 and SemiHeight 86.6.
            Offset = 0.5 * OutsideDiameter - KnuckleRadius
            ArcType = 0
          Else
            RadiusX = DishRadius
            RadiusY = DishRadius
            ArcType = 1
          End If
        Else
          ' Circular dome, seen as an ellipse
          RadiusX = 0.5 * OutsideDiameter
          RadiusY = 0.25 * OutsideDiameter
          ArcType = 2
        End If

        ' A zero radius gives zero height instead of a division by zero.
        If (System.Math.Abs(RadiusX) > 0.000001) And (System.Math.Abs(RadiusY) > 0.000001) Then
          ' At exactly Offset + RadiusX the point is the end of the arc, so the height is zero.
          If System.Math.Abs(X - Offset - RadiusX) > 0.000001 Then
            Ratio = (System.Math.Abs(X) - Offset) / RadiusX
            ' Points beyond the arc's reach get zero height rather than the square root of a
            ' negative number.
            If Ratio ^ 2 > 1 Then
              SemiHeight = 0
            Else
              SemiHeight = RadiusY * System.Math.Sqrt(1 - Ratio ^ 2)
            End If
          Else
            SemiHeight = 0
          End If
        Else
          SemiHeight = 0
        End If

        Select Case ArcType
          Case 0, 2
            FindYCoordinateFromX = SemiHeight + CylinderLength + SkirtLength
          Case 1
            ' The dish centre lies sqrt((Rd - Rk)^2 - (OD/2 - Rk)^2) below the cylinder-and-skirt
            ' top, so that drop is subtracted. For example, OD 1000, Rd 1000 and Rk 100 give
            ' sqrt(900^2 - 400^2) = 806.2, so at X = 0 the result is 193.8 above that top. If OD/2
            ' - Rk exceeds Rd - Rk, the root is of a negative number and gives NaN.
            FindYCoordinateFromX = SemiHeight + CylinderLength + SkirtLength - System.Math.Sqrt(System.Math.Pow(DishRadius - KnuckleRadius, 2) - System.Math.Pow(OutsideDiameter / 2.0F - KnuckleRadius, 2))
        End Select

      Case DomeTypes.dtConical
        ' Every X gets the same value, the DomeHeight, which for a cone leaves out SkirtLength.
        FindYCoordinateFromX = DomeHeight
    End Select
  End Function

  ''' <summary>
  ''' Held as an Integer and compared against the DomeTypes values.
  ''' </summary>
  Public Property DomeType() As Integer
    Get
      DomeType = m_NozzleDomeProperties.DomeType
    End Get
    Set(ByVal Value As Integer)
      m_NozzleDomeProperties.DomeType = Value
    End Set
  End Property

  ''' <summary>
  ''' Each length property works the same way: set divides by 1000 and get multiplies back. For
  ''' example, 250 mm is held as 0.25.
  ''' </summary>
  Public Property OutsideDiameter() As Single
    Get
      OutsideDiameter = m_NozzleDomeProperties.OutsideDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.OutsideDiameter = Value / 1000
    End Set
  End Property

  Public Property CylinderLength() As Single
    Get
      CylinderLength = m_NozzleDomeProperties.CylinderLength * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.CylinderLength = Value / 1000
    End Set
  End Property

  Public Property Thickness() As Single
    Get
      Thickness = m_NozzleDomeProperties.Thickness * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.Thickness = Value / 1000
    End Set
  End Property

  Public Property ConeSmallDiameter() As Single
    Get
      ConeSmallDiameter = m_NozzleDomeProperties.ConeSmallDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.ConeSmallDiameter = Value / 1000
    End Set
  End Property

  ''' <summary>
  ''' The only dimension that is not scaled.
  ''' </summary>
  Public Property ConeAngle() As Single
    Get
      ConeAngle = m_NozzleDomeProperties.ConeAngle
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.ConeAngle = Value
    End Set
  End Property

  Public Property ConeLength() As Single
    Get
      ConeLength = m_NozzleDomeProperties.ConeLength * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.ConeLength = Value / 1000
    End Set
  End Property

  Public Property DishRadius() As Single
    Get
      DishRadius = m_NozzleDomeProperties.DishRadius * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.DishRadius = Value / 1000
    End Set
  End Property

  Public Property KnuckleRadius() As Single
    Get
      KnuckleRadius = m_NozzleDomeProperties.KnuckleRadius * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.KnuckleRadius = Value / 1000
    End Set
  End Property

  Public Property SkirtLength() As Single
    Get
      SkirtLength = m_NozzleDomeProperties.SkirtLength * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.SkirtLength = Value / 1000
    End Set
  End Property

  Public Property PadThickness() As Single
    Get
      PadThickness = m_NozzleDomeProperties.PadThickness * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.PadThickness = Value / 1000
    End Set
  End Property

  Public Property PadDiameter() As Single
    Get
      PadDiameter = m_NozzleDomeProperties.PadDiameter * 1000
    End Get
    Set(ByVal Value As Single)
      m_NozzleDomeProperties.PadDiameter = Value / 1000
    End Set
  End Property

  ''' <summary>
  ''' The total height from the nozzle base to the top of the dome. The torispherical branch adds
  ''' the crown height of the dish profile and the half-ellipse branch adds OD/4. For example, cylinder 100, skirt 0
  ''' and OD 200 give 150. Any DomeType matching no Case returns 0.
  ''' </summary>
  Public ReadOnly Property DomeHeight() As Single
    Get
      Select Case DomeType
        Case DomeTypes.dtTorispherical, DomeTypes.dtEllipsoidal, DomeTypes.dtHemispherical, DomeTypes.dtBarrel, DomeTypes.dtCircular
          If (System.Math.Abs(OutsideDiameter / 2.0F - DishRadius) > 0.000001) And (System.Math.Abs(DishRadius - KnuckleRadius) > 0.000001) Then
            DomeHeight = CylinderLength + SkirtLength + DishRadius - System.Math.Sqrt(System.Math.Pow(DishRadius - KnuckleRadius, 2) - System.Math.Pow(OutsideDiameter / 2.0F - KnuckleRadius, 2))
          Else
            DomeHeight = CylinderLength + SkirtLength + 0.25 * OutsideDiameter
          End If
        Case DomeTypes.dtConical
          ' The cone rise is the absolute half-diameter difference divided by Tan(ConeAngle * Pi
          ' / 180). This is the same expression Draw uses, so the height matches the drawn apex.
          ' SkirtLength is not added here.
          DomeHeight = CylinderLength + System.Math.Abs(0.5 * OutsideDiameter - 0.5 * ConeSmallDiameter) / System.Math.Tan(ConeAngle * Pi / 180)
      End Select
    End Get
  End Property


  ''' <summary>
  ''' Every dimension property reads and writes through m_NozzleDomeProperties, so it must exist
  ''' before any of them is used.
  ''' </summary>
  Private Sub Class_Initialize()
    m_NozzleDomeProperties = New NozzleDomeProperties
  End Sub
  Public Sub New()
    MyBase.New()
    Class_Initialize()
  End Sub

  Private Sub Class_Terminate()
    'destroy objects created by this Class
    m_NozzleDomeProperties = Nothing
  End Sub
  Protected Overrides Sub Finalize()
    Class_Terminate()
    MyBase.Finalize()
  End Sub
  ''' <summary>
  ''' Weight, volume, size and dimension members return zero and hold no state.
  ''' </summary>
  Private Function _ISPComponent_ComponentWeight() As Single Implements _ISPComponent.ComponentWeight

  End Function

  ''' <summary>
  ''' Draws the nozzle outline with its base centre at (X, Y). Positive Y builds upward, while zero
  ''' or negative Y builds downward. Always returns zero, and X and Y are not changed.
  ''' </summary>
  Private Function _ISPComponent_Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw
    Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single
    Dim AngleFromVertical As Single, HorzCoord As Single, VertCoord As Single
    Dim OrientFlag As Short
    ' NB this subroutine is not aware of bottom shell connection orientation -
    ' "TOP" will have to be used for all coordinates so really it is from the
    ' point of view of a watcher looking down the length of the unit. i.e. 'left'
    ' and 'right' are 'up' and 'down' as seen on a layout drawing.


    '   First draw the two vertical lines joining the cylinder to the larger
    '   circle (or cone-start)
    ' *********************************
    Y1 = Y
    X1 = X + 0.5 * OutsideDiameter
    If Y > 0 Then
      Y2 = Y1 + CylinderLength + SkirtLength
    Else
      Y2 = Y1 - CylinderLength - SkirtLength
    End If
    X2 = X1
    Utils.DrawLine(X1, Y1, X2, Y2)
    '************************************


    '   Second vertical
    Y1 = Y
    X1 = X - 0.5 * OutsideDiameter
    If Y > 0 Then
      Y2 = Y1 + CylinderLength + SkirtLength
    Else
      Y2 = Y1 - CylinderLength - SkirtLength
    End If
    X2 = X1
    Utils.DrawLine(X1, Y1, X2, Y2)
    '************************


    '   lastly, the horizontal at the join of the cylinder to the dome
    X1 = X - 0.5 * OutsideDiameter
    X2 = X + 0.5 * OutsideDiameter
    ' The join line is at CylinderLength alone, below the top of the walls, which also include
    ' SkirtLength. X2 keeps the right-wall X set here, and the right knuckle arc further down
    ' relies on it.
    If Y > 0 Then
      Y1 = Y + CylinderLength
    Else
      Y1 = Y - CylinderLength
    End If
    Y2 = Y1
    Utils.DrawLine(X1, Y1, X2, Y2)
    '********************************

    '********************************
    '********************************
    '********************************
    '********************************
    '   The heart of this routine - draw the dome
    If Y > 0 Then                                             '  |
      ' The base level of the dished dome: past both the cylinder and the skirt.
      Y2 = Y + CylinderLength + SkirtLength                   '  |
    Else                                                      '  |
      Y2 = Y - CylinderLength - SkirtLength                   '  V
    End If

    'These next two values will get set by the 'Select Case Statement'
    Dim AngleFromHorizontal, VerticalCentroid As Single

    Select Case DomeType
      Case DomeTypes.dtTorispherical, DomeTypes.dtEllipsoidal, DomeTypes.dtHemispherical, DomeTypes.dtBarrel, DomeTypes.dtCircular
        ' the next bit draws a circular (or nearly so) dome seen as inverted elliptical
        If (System.Math.Abs(OutsideDiameter / 2.0F - DishRadius) > 0.000001) And (System.Math.Abs(DishRadius - KnuckleRadius) > 0.000001) Then
          ' This is a torispherical dome - calculations are a lot more complex
          ' Determine the angle from the vertical in the same manner that
          'is usually done for the C axis of the saddle - i.e. sin(angle) =
          'y/x, or sin(angle) = (x - r1)/(R1-r1). Angle is then obtained from
          'atn([y/x]/square root(1-[y/x]^2))).


          ' Find the angle from the vertical at which the bend starts
          AngleFromVertical = (OutsideDiameter / 2.0F - KnuckleRadius) / (DishRadius - KnuckleRadius)
          If AngleFromVertical > 1.0F Then
            ' We already know we're dealing with a torispherical dome
            ' use the whole of the Dish radius to draw the dome arc, starting at the
            ' bottom
            AngleFromHorizontal = 90.0F
          Else
            ' Atan(s / sqrt(1 - s^2)) is the arcsine of s in radians; 0.444 gives 26.4 degrees. At
            ' s = 1 the division gives infinity and Atan returns 90 degrees, the same as the
            ' branch above.
            AngleFromHorizontal = CSng(System.Math.Atan(AngleFromVertical / System.Math.Sqrt(-AngleFromVertical * AngleFromVertical + 1)))
            AngleFromHorizontal = AngleFromHorizontal * 180 / Pi
          End If
          ' begin with the left-hand arc of the dome
          HorzCoord = X - 0.5 * OutsideDiameter

          ' Determine the proper orientation for this arc within the context of
          ' overall drawing layout
          If Y > 0 Then
            OrientFlag = 0
            ' start the shell arc from the horizontal
            ' end the arc at 180 degrees rotation from the datum
            Call Utils.DrawEllipse(OrientFlag, KnuckleRadius, KnuckleRadius, 90 + AngleFromHorizontal, 180.0F, HorzCoord + KnuckleRadius, Y2)
          Else
            OrientFlag = 0
            ' The downward mirror runs from 180 to 270 - a.
            Call Utils.DrawEllipse(OrientFlag, KnuckleRadius, KnuckleRadius, 180.0F, 270 - AngleFromHorizontal, HorzCoord + KnuckleRadius, Y2)
          End If
          ' Next, the 'ellipsoid bit between the knuckle and the 90 degree points
          'corresponding to A and KnuckleRadius*(cos(pi*(vertical angle)/180)
          VerticalCentroid = CSng(System.Math.Abs(Y) + CylinderLength + SkirtLength - System.Math.Sqrt(System.Math.Pow(DishRadius - KnuckleRadius, 2) - System.Math.Pow(OutsideDiameter / 2.0F - KnuckleRadius, 2)))
          If Y < 0 Then VerticalCentroid = -VerticalCentroid
          If Y > 0 Then
            OrientFlag = 0
            ' The dish arc spans a degrees either side of vertical, meeting both knuckle arcs.
            Call Utils.DrawEllipse(OrientFlag, DishRadius, DishRadius, 90 - AngleFromHorizontal, 90 + AngleFromHorizontal, X, VerticalCentroid)
          Else
            OrientFlag = 0
            Call Utils.DrawEllipse(OrientFlag, DishRadius, DishRadius, 270 - AngleFromHorizontal, 270 + AngleFromHorizontal, X, VerticalCentroid)
          End If
          If Y > 0 Then
            OrientFlag = 0
            ' The angle origin is the vertical
            Call Utils.DrawEllipse(OrientFlag, KnuckleRadius, KnuckleRadius, 0, 90 - AngleFromHorizontal, X2 - KnuckleRadius, Y2)
          Else
            OrientFlag = 0
            Call Utils.DrawEllipse(OrientFlag, KnuckleRadius, KnuckleRadius, 270 + AngleFromHorizontal, 360, X2 - KnuckleRadius, Y2)
          End If

        Else
          ' it is a circular dome, the easy one to draw
          If Y > 0 Then
            OrientFlag = 0
            ' A half-ellipse OD wide and OD/4 high: 0 to 180 degrees upward, 180 to 360 downward.
            Call Utils.DrawEllipse(OrientFlag, 0.5 * OutsideDiameter, 0.25 * OutsideDiameter, 0, 180.0F, X, Y2)
          Else
            OrientFlag = 0
            Call Utils.DrawEllipse(OrientFlag, 0.5 * OutsideDiameter, 0.25 * OutsideDiameter, 180.0F, 360, X, Y2)
          End If
        End If

      ' Here HorzCoord and VertCoord both hold X positions, for the large and the small end of the
      ' right-hand cone side.
      Case DomeTypes.dtConical              '  This is the part that draws the cones (top-hat type)
        ' For consistency of coding, use x=0,y=0 as the apex of the 'conical
        ' section' - though in fact it is the top line of the cone here.
        HorzCoord = X + 0.5 * OutsideDiameter
        VertCoord = X + 0.5 * ConeSmallDiameter
        If Y > 0 Then
          Y1 = Y + CylinderLength
          ' The cone starts at the cylinder top without the skirt, and the rise is the same one
          ' DomeHeight uses.
          Y2 = Y1 + System.Math.Abs(VertCoord - HorzCoord) / System.Math.Tan(ConeAngle * Pi / 180)
        Else
          Y1 = Y - CylinderLength
          Y2 = Y1 - System.Math.Abs(VertCoord - HorzCoord) / System.Math.Tan(ConeAngle * Pi / 180)
        End If
        Utils.DrawLine(HorzCoord, Y1, VertCoord, Y2)
        ' The left side is mirrored about X and reuses Y1 and Y2.
        HorzCoord = X - 0.5 * OutsideDiameter
        VertCoord = X - 0.5 * ConeSmallDiameter
        Utils.DrawLine(HorzCoord, Y1, VertCoord, Y2)


        ' A cone is drawn as its two sides only, with no line across the small end.
        Exit Function

    End Select
    '********************************

    '   All done - so exit.
  End Function
  Private Function _ISPComponent_InternalVolume() As Single Implements _ISPComponent.InternalVolume

  End Function


  Private Function _ISPComponent_RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

  End Function
  Private Function _ISPComponent_UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

  End Function

  ''' <summary>
  ''' The name is stored here only. _ISPData.ComponentName is a separate member and does not share
  ''' this value.
  ''' </summary>
  Private Property _ISPComponent_ComponentName() As String Implements _ISPComponent.ComponentName
    Get
      _ISPComponent_ComponentName = m_ComponentName
    End Get
    Set(ByVal Value As String)
      m_ComponentName = Value
    End Set
  End Property

  ''' <summary>
  ''' Density and identification are not kept for the dome: getters return defaults and setters
  ''' discard the value.
  ''' </summary>
  Private Property _ISPComponent_Density() As Single Implements _ISPComponent.Density
    Get

    End Get
    Set(ByVal Value As Single)

    End Set
  End Property

  Private Property _ISPComponent_Identification() As String Implements _ISPComponent.Identification
    Get

    End Get
    Set(ByVal Value As String)

    End Set
  End Property

  Private ReadOnly Property _ISPComponent_XSize() As Single Implements _ISPComponent.XSize
    Get

    End Get
  End Property

  Private ReadOnly Property _ISPComponent_YSize() As Single Implements _ISPComponent.YSize
    Get

    End Get
  End Property

  ''' <summary>
  ''' Apart from NozzleDomeProperties, none of the _ISPData members hold anything: getters return
  ''' defaults and setters discard the value.
  ''' </summary>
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

    End Get
    Set(ByVal Value As String)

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

    End Get
    Set(ByVal Value As Single)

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

  Private Property _ISPData_InternalVolume() As Single Implements _ISPData.InternalVolume
    Get

    End Get
    Set(ByVal Value As Single)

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

  Private Property _ISPData_Location() As Single Implements _ISPData.Location
    Get

    End Get
    Set(ByVal Value As Single)

    End Set
  End Property

  Private Property _ISPData_NetThickness() As Single Implements _ISPData.NetThickness
    Get

    End Get
    Set(ByVal Value As Single)

    End Set
  End Property

  ''' <summary>
  ''' The only _ISPData member backed by state. It exposes the same holder the dimension properties
  ''' use, with lengths in metres.
  ''' </summary>
  Private ReadOnly Property _ISPData_NozzleDomeProperties() As NozzleDomeProperties Implements _ISPData.NozzleDomeProperties
    Get
      _ISPData_NozzleDomeProperties = m_NozzleDomeProperties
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

  Private ReadOnly Property _ISPData_SaddleSupportProperties() As SaddleSupportProperties Implements _ISPData.SaddleSupportProperties
    Get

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

  Private Property _ISPData_Standout() As Single Implements _ISPData.Standout
    Get

    End Get
    Set(ByVal Value As Single)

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

  Private Property _ISPData_Weight() As Single Implements _ISPData.Weight
    Get

    End Get
    Set(ByVal Value As Single)

    End Set
  End Property

  Private Property _ISPData_WeldedTo() As Short Implements _ISPData.WeldedTo
    Get

    End Get
    Set(ByVal Value As Short)

    End Set
  End Property

  Private Property _ISPData_Width() As Single Implements _ISPData.Width
    Get

    End Get
    Set(ByVal Value As Single)

    End Set
  End Property

End Class
