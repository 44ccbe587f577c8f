' Describes a V-type channel head made of separate part objects: a small cylinder, a cone, a large
' cylinder, a nozzle flange and a nozzle, all assigned from outside through its properties.
' StationaryHeadEnd draws the parts in sequence through one X variable passed by reference, so
' each part starts where the previous call left X. Mechanical drawings add the flange and small
' cylinder and, for an eccentric cone, adjust the origin around them. Other drawings show only the
' cone and a large cylinder of fixed length.
Imports LorreVio.DrawSubroutines

''' <summary>
''' Its _ISPComponent members are Private, so other code reaches Draw, weight, volume and
''' identification only through an _ISPComponent reference.
''' </summary>
Friend Class SPVTypeHead
    Implements _ISPComponent

    Private m_ComponentName As String
    Private m_Density As Single
    Private m_Weight As Single
    Private m_Volume As Single
    ''' <summary>
    ''' Parts are not created here. StationaryHeadEnd reads all five in mechanical mode and the
    ''' cone, large cylinder and nozzle otherwise, so those must be assigned before it runs.
    ''' </summary>
    Private m_SmallCylinder As SPCylinder
    Private m_ChannelCone As SPCone
    Private m_LargeCylinder As SPCylinder
    Private m_NozzleFlange As SPFlange
    Private m_Identification As String
    Private m_Side As STDrawings.eSPProcessSide
    Private m_Nozzle As SPNozzle



    Private Sub Class_Terminate()
        m_SmallCylinder = Nothing
        m_ChannelCone = Nothing
        m_LargeCylinder = Nothing
        m_NozzleFlange = Nothing
        m_Nozzle = Nothing
    End Sub

    Private Property ComponentName As String Implements _ISPComponent.ComponentName
        Get
            ComponentName = m_ComponentName
        End Get
        Set(ByVal Value As String)
            m_ComponentName = Value
        End Set
    End Property

    Private Property Density As Single Implements _ISPComponent.Density
        Get
            Density = m_Density
        End Get
        Set(ByVal Value As Single)
            m_Density = Value
        End Set
    End Property

    Private Property Identification As String Implements _ISPComponent.Identification
        Get
            Identification = m_Identification
        End Get
        Set(ByVal Value As String)
            m_Identification = Value
        End Set
    End Property

    Public Property SmallCylinder() As SPCylinder
        Get
            SmallCylinder = m_SmallCylinder
        End Get
        Set(ByVal Value As SPCylinder)
            m_SmallCylinder = Value
        End Set
    End Property

    Public Property ChannelCone() As SPCone
        Get
            ChannelCone = m_ChannelCone
        End Get
        Set(ByVal Value As SPCone)
            m_ChannelCone = Value
        End Set
    End Property

    Public Property LargeCylinder() As SPCylinder
        Get
            LargeCylinder = m_LargeCylinder
        End Get
        Set(ByVal Value As SPCylinder)
            m_LargeCylinder = Value
        End Set
    End Property

    Public Property NozzleFlange() As SPFlange
        Get
            NozzleFlange = m_NozzleFlange
        End Get
        Set(ByVal Value As SPFlange)
            m_NozzleFlange = Value
        End Set
    End Property

    Private ReadOnly Property XSize As Single Implements _ISPComponent.XSize
        Get
            'No need for this
        End Get
    End Property

    Private ReadOnly Property YSize As Single Implements _ISPComponent.YSize
        Get
            'No need for this
        End Get
    End Property

    Friend Property ProcessSide() As STDrawings.eSPProcessSide
        Get
            ProcessSide = m_Side
        End Get
        Set(ByVal Value As STDrawings.eSPProcessSide)
            m_Side = Value
        End Set
    End Property

    Friend Property Nozzle() As SPNozzle
        Get
            Nozzle = m_Nozzle
        End Get
        Set(ByVal Value As SPNozzle)
            m_Nozzle = Value
        End Set
    End Property

    Private Function ComponentWeight() As Single Implements _ISPComponent.ComponentWeight

    End Function


    Private Function Draw(ByRef X As Single, ByRef Y As Single) As Integer Implements _ISPComponent.Draw

    End Function

    Private Function InternalVolume() As Single Implements _ISPComponent.InternalVolume

    End Function

    Private Function RestoreDimensions() As Integer Implements _ISPComponent.RestoreDimensions

    End Function

    Private Function UseDefaultDimensions() As Integer Implements _ISPComponent.UseDefaultDimensions

    End Function

    Private Function StationaryHeadEnd(ByRef X As Single, ByRef Y As Single) As Integer

        ' These interface views give access to each part's Identification and Draw members.
        Dim Cmp As _ISPComponent = Me.Nozzle
        Dim cyl As _ISPComponent = Me.m_SmallCylinder
        Dim con As _ISPComponent = Me.m_ChannelCone
        Dim cyl2 As _ISPComponent = Me.m_LargeCylinder
        If Details.DrawingFlags.Mechanical Then
            Dim yref As Single
            ' For an eccentric cone the offset is half the difference of the outside diameters,
            ' passed negated. For example, a large cylinder of 1000 with wall 10 and a small one
            ' of 600 with wall 8 give (1020 − 616)/2 = 202, so −202 is passed.
            If Not Me.ChannelCone.Concentric = True Then
                yref = 0
                Dim xref As Single = -((Me.LargeCylinder.Diameter + 2 * Me.LargeCylinder.Thickness - Me.SmallCylinder.Diameter - 2 * Me.SmallCylinder.Thickness) / 2)
                Utils.ChangeOrigin(yref, xref)
            End If

            DrawSubroutines.DrawFlange(Me.NozzleFlange, X, 0, True, "V type inlet nozzle flange", STDrawings.eSPProcessSide.pTubeSide)
            ' The nozzle is placed from X as left by the flange drawing, shifted by Details.xAdd
            ' and Details.yAdd, with its Y based on the negated small cylinder diameter.
            Me.Nozzle.XCentre = X + Details.xAdd
            Me.Nozzle.YCentre = -Me.SmallCylinder.Diameter + (Details.yAdd)
            Cmp.Identification = "T1"
            cyl.Identification = "Inlet channel small cylinder"
            cyl.Draw(X, 0)
            ' The same offset is passed again with a positive sign before the cone and large
            ' cylinder are drawn.
            If Not Me.ChannelCone.Concentric = True Then
                yref = 0
                Dim xref As Single = ((Me.LargeCylinder.Diameter + 2 * Me.LargeCylinder.Thickness - Me.SmallCylinder.Diameter - 2 * Me.SmallCylinder.Thickness) / 2)
                Utils.ChangeOrigin(yref, xref)
            End If
            con.Identification = "Inlet channel cone"

            con.Draw(X, 0)
            cyl2.Identification = "Inlet channel large cylinder"

            cyl2.Draw(X, 0)
        Else

            'Front and rear head types and diameters always the same
            ChannelCone.Concentric = True
            ChannelCone.Diameter = Nozzle.Diameter
            ChannelCone.SmallDiameterAtRearHeadEnd = False

            ' X is reset to 0, and because it is ByRef the caller's variable is overwritten too.
            X = 0

            con.Draw(X, 0)

            ' The fixed length is stored in the shared LargeCylinder object, so it remains after
            ' this method returns.
            Me.LargeCylinder.Length = 76

            cyl2.Draw(X, 0)
        End If
    End Function

    Private Function RearHeadEnd() As Integer

    End Function


End Class
