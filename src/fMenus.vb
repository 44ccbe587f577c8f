Imports System.ComponentModel
Imports System.Math
Imports System.Windows
Imports AspenTech.EDR.Resources

''' <summary>
''' Holds the context menus for the tube layout drawing. The caller sets the click position, the
''' selected tube line or tie rod, and its identification before a menu opens. The handlers read
''' these fields and change the layout through TubeLineEditing, TieRodEditing or the line itself.
''' </summary>
Public Class fMenus

#Region "Declarations"

    ''' <summary>
    ''' The drawing control every handler works through. Cancel calls Display on it, the rod and
    ''' mark handlers set TubeLayoutDataChanged and read its DataSource collections, and the editing
    ''' helpers receive it. Only the UserControl property setter fills it.
    ''' </summary>
    Private m_UserControl As STDrawings
    ''' <summary>
    ''' The line the menu was opened on, set through CurrentTubeLine. The rod, plugged and vibration
    ''' handlers dereference it directly, so it must be set before those menus open.
    ''' </summary>
    Private m_TubeLine As SPTubeLine
    ''' <summary>
    ''' Set through CurrentTieRod and read only by the view tie rod handler. Deleting a tie rod goes
    ''' by m_Identification instead.
    ''' </summary>
    Private m_TieRod As SPTieRod
    ''' <summary>
    ''' Click position in drawing coordinates. Handlers use it to find the clicked tube or to place
    ''' new items.
    ''' </summary>
    Private m_X, m_Y As Single
    ''' <summary>
    ''' Handed only to the two view-data helpers, together with m_Parent and the click position.
    ''' </summary>
    Private m_Picture As BelneLia.EDR.Drawing.DrawingBox
    ''' <summary>
    ''' Set through the write-only SetplanParent and, like m_Picture, read only by the view-data
    ''' handlers.
    ''' </summary>
    Private m_Parent As System.Windows.Controls.UserControl
    ''' <summary>
    ''' Passed whole to DeleteTieRod and ModifyImpRodXY. The plugged and vibration handlers also
    ''' convert characters 10 to 12 with CInt, so for those menus the text there must be numeric.
    ''' </summary>
    Private m_Identification As String
    ''' <summary>
    ''' Read only by the four rod handlers, which forward it unchanged to ModifyImpRodXY.
    ''' </summary>
    Private m_NozNum As Integer

    ''' <summary>
    ''' Carries an empty EventArgs, so a listener cannot tell from the event which of the three
    ''' menus closed.
    ''' </summary>
    Public Event Closed(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' The menu fields are WithEvents so the Handles clauses below attach the click and closed
    ''' handlers. Assigning a new item to one of these fields moves its handler to that item.
    ''' </summary>
    Public WithEvents mnu_ViewTubeLineData As System.Windows.Controls.MenuItem
    Public WithEvents mnu_LineTopRight As System.Windows.Controls.MenuItem
    Public WithEvents mnu_LineBottomLeft As System.Windows.Controls.MenuItem
    Public WithEvents mnu_AddLine As System.Windows.Controls.MenuItem
    Public WithEvents mnu_DeleteLine As System.Windows.Controls.MenuItem
    Public WithEvents mnu_AddTubeTopRight As System.Windows.Controls.MenuItem
    Public WithEvents mnu_AddTubeBottomLeft As System.Windows.Controls.MenuItem
    Public WithEvents mnu_AddTube As System.Windows.Controls.MenuItem
    Public WithEvents mnu_DeleteTube As System.Windows.Controls.MenuItem
    Public WithEvents mnu_ConvertTube As System.Windows.Controls.MenuItem
    Public WithEvents mnu_AddTieRodTopRight As System.Windows.Controls.MenuItem
    Public WithEvents mnu_AddTieRodBottomLeft As System.Windows.Controls.MenuItem
    Public WithEvents mnu_AddTieRod As System.Windows.Controls.MenuItem
    Public WithEvents mnu_CancelTubeLine As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' Root menu for a tube line. Its top-level items are view data, add line, delete line, add
    ''' tube, delete tube, convert tube and add tie rod, then Plugged, Vibration and Cancel, in that
    ''' order.
    ''' </summary>
    Public WithEvents mnu_TubeLines As System.Windows.Controls.ContextMenu
    Public WithEvents mnu_ViewTieRodData As System.Windows.Controls.MenuItem
    Public WithEvents mnu_DeleteTieRod As System.Windows.Controls.MenuItem
    Public WithEvents mnu_TierodCancel As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' Root menu for a tie rod, holding view data, delete and Cancel.
    ''' </summary>
    Public WithEvents mnu_TieRods As System.Windows.Controls.ContextMenu
    ''' <summary>
    ''' Root menu for a rod line, holding the add and delete submenus, each with a Top/Right and a
    ''' Bottom/Left item, then Cancel.
    ''' </summary>
    Public WithEvents mnu_ImpRodLine As System.Windows.Controls.ContextMenu
    Public WithEvents mnu_AddImpRods As System.Windows.Controls.MenuItem
    Public WithEvents mnu_DelImpRods As System.Windows.Controls.MenuItem
    Public WithEvents mnu_CancelImpRod As System.Windows.Controls.MenuItem
    Public WithEvents mnu_DelImpRodBot As System.Windows.Controls.MenuItem
    Public WithEvents mnu_DelImpRodTop As System.Windows.Controls.MenuItem
    Public WithEvents mnu_ImpRodAddBot As System.Windows.Controls.MenuItem
    Public WithEvents mnu_ImpRodAddTop As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' Submenu parent only. Its Mark and Unmark children carry the handlers, and mnu_Vibration
    ''' follows the same pattern.
    ''' </summary>
    Public WithEvents mnu_Plugged As System.Windows.Controls.MenuItem
    Public WithEvents mnu_PluggedMark As System.Windows.Controls.MenuItem
    Public WithEvents mnu_PluggedUnmark As System.Windows.Controls.MenuItem
    Public WithEvents mnu_Vibration As System.Windows.Controls.MenuItem
    Public WithEvents mnu_VibrationMark As System.Windows.Controls.MenuItem
    Public WithEvents mnu_VibrationUnmark As System.Windows.Controls.MenuItem
#End Region

    ''' <summary>
    ''' Only the menus are built here. Every other field keeps its default until the caller sets the
    ''' properties, so a handler that runs before then sees Nothing or 0.
    ''' </summary>
    Public Sub New()

        'This call is required by the Windows Form Designer.
        Me.InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Dim oResourceManager As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(fMenus))
        Me.mnu_TubeLines = New System.Windows.Controls.ContextMenu()
        Me.mnu_ViewTubeLineData = New System.Windows.Controls.MenuItem()
        Me.mnu_AddLine = New System.Windows.Controls.MenuItem()
        Me.mnu_LineTopRight = New System.Windows.Controls.MenuItem()
        Me.mnu_LineBottomLeft = New System.Windows.Controls.MenuItem()
        Me.mnu_DeleteLine = New System.Windows.Controls.MenuItem()
        Me.mnu_AddTube = New System.Windows.Controls.MenuItem()
        Me.mnu_AddTubeTopRight = New System.Windows.Controls.MenuItem()
        Me.mnu_AddTubeBottomLeft = New System.Windows.Controls.MenuItem()
        Me.mnu_DeleteTube = New System.Windows.Controls.MenuItem()
        Me.mnu_ConvertTube = New System.Windows.Controls.MenuItem()
        Me.mnu_AddTieRod = New System.Windows.Controls.MenuItem()
        Me.mnu_AddTieRodTopRight = New System.Windows.Controls.MenuItem()
        Me.mnu_AddTieRodBottomLeft = New System.Windows.Controls.MenuItem()
        Me.mnu_CancelTubeLine = New System.Windows.Controls.MenuItem()
        Me.mnu_TieRods = New System.Windows.Controls.ContextMenu()
        Me.mnu_ViewTieRodData = New System.Windows.Controls.MenuItem()
        Me.mnu_DeleteTieRod = New System.Windows.Controls.MenuItem()
        Me.mnu_TierodCancel = New System.Windows.Controls.MenuItem()
        Me.mnu_ImpRodLine = New System.Windows.Controls.ContextMenu()
        Me.mnu_AddImpRods = New System.Windows.Controls.MenuItem()
        Me.mnu_DelImpRods = New System.Windows.Controls.MenuItem()
        Me.mnu_CancelImpRod = New System.Windows.Controls.MenuItem()
        Me.mnu_DelImpRodBot = New System.Windows.Controls.MenuItem()
        Me.mnu_DelImpRodTop = New System.Windows.Controls.MenuItem()
        Me.mnu_ImpRodAddBot = New System.Windows.Controls.MenuItem()
        Me.mnu_ImpRodAddTop = New System.Windows.Controls.MenuItem()
        Me.mnu_Plugged = New System.Windows.Controls.MenuItem()
        Me.mnu_PluggedMark = New System.Windows.Controls.MenuItem()
        Me.mnu_PluggedUnmark = New System.Windows.Controls.MenuItem()
        Me.mnu_Vibration = New System.Windows.Controls.MenuItem()
        Me.mnu_VibrationMark = New System.Windows.Controls.MenuItem()
        Me.mnu_VibrationUnmark = New System.Windows.Controls.MenuItem()
        '
        'mnu_TubeLines
        '
        Me.mnu_TubeLines.Name = "mnu_TubeLines"
        Me.mnu_TubeLines.IsEnabled = True
        Me.mnu_TubeLines.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_ViewTubeLineData
        '
        Me.mnu_ViewTubeLineData.Name = "mnu_ViewTubeLineData"
        Me.mnu_ViewTubeLineData.Header = "_View tube line data"
        Me.mnu_ViewTubeLineData.IsChecked = False
        Me.mnu_ViewTubeLineData.IsEnabled = True
        Me.mnu_ViewTubeLineData.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_AddLine
        '
        Me.mnu_AddLine.Name = "mnu_AddLine"
        Me.mnu_AddLine.Header = "_Add tube line"
        Me.mnu_AddLine.IsChecked = False
        Me.mnu_AddLine.IsEnabled = True
        Me.mnu_AddLine.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_LineTopRight
        '
        Me.mnu_LineTopRight.Name = "mnu_LineTopRight"
        Me.mnu_LineTopRight.Header = "_Top"
        Me.mnu_LineTopRight.IsChecked = False
        Me.mnu_LineTopRight.IsEnabled = True
        Me.mnu_LineTopRight.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_LineBottomLeft
        '
        Me.mnu_LineBottomLeft.Name = "mnu_LineBottomLeft"
        Me.mnu_LineBottomLeft.Header = "_Bottom"
        Me.mnu_LineBottomLeft.IsChecked = False
        Me.mnu_LineBottomLeft.IsEnabled = True
        Me.mnu_LineBottomLeft.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_DeleteLine
        '
        Me.mnu_DeleteLine.Name = "mnu_DeleteLine"
        Me.mnu_DeleteLine.Header = "_Delete tube line"
        Me.mnu_DeleteLine.IsChecked = False
        Me.mnu_DeleteLine.IsEnabled = True
        Me.mnu_DeleteLine.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_AddTube
        '
        Me.mnu_AddTube.Name = "mnu_AddTube"
        Me.mnu_AddTube.Header = "Add _Tube to line"
        Me.mnu_AddTube.IsChecked = False
        Me.mnu_AddTube.IsEnabled = True
        Me.mnu_AddTube.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_AddTubeTopRight
        '
        Me.mnu_AddTubeTopRight.Name = "mnu_AddTubeTopRight"
        Me.mnu_AddTubeTopRight.Header = "Right"
        Me.mnu_AddTubeTopRight.IsChecked = False
        Me.mnu_AddTubeTopRight.IsEnabled = True
        Me.mnu_AddTubeTopRight.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_AddTubeBottomLeft
        '
        Me.mnu_AddTubeBottomLeft.Name = "mnu_AddTubeBottomLeft"
        Me.mnu_AddTubeBottomLeft.Header = "Left"
        Me.mnu_AddTubeBottomLeft.IsChecked = False
        Me.mnu_AddTubeBottomLeft.IsEnabled = True
        Me.mnu_AddTubeBottomLeft.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_DeleteTube
        '
        Me.mnu_DeleteTube.Name = "mnu_DeleteTube"
        Me.mnu_DeleteTube.Header = "_Delete selected tube"
        Me.mnu_DeleteTube.IsChecked = False
        Me.mnu_DeleteTube.IsEnabled = True
        Me.mnu_DeleteTube.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_ConvertTube
        '
        Me.mnu_ConvertTube.Name = "mnu_ConvertTube"
        Me.mnu_ConvertTube.Header = "_Convert tube to tierod"
        Me.mnu_ConvertTube.IsChecked = False
        Me.mnu_ConvertTube.IsEnabled = True
        Me.mnu_ConvertTube.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_AddTieRod
        '
        Me.mnu_AddTieRod.Name = "mnu_AddTieRod"
        Me.mnu_AddTieRod.Header = "Add Tie _Rod"
        Me.mnu_AddTieRod.IsChecked = False
        Me.mnu_AddTieRod.IsEnabled = True
        Me.mnu_AddTieRod.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_AddTieRodTopRight
        '
        Me.mnu_AddTieRodTopRight.Name = "mnu_AddTieRodTopRight"
        Me.mnu_AddTieRodTopRight.Header = "_Top/Right"
        Me.mnu_AddTieRodTopRight.IsChecked = False
        Me.mnu_AddTieRodTopRight.IsEnabled = True
        Me.mnu_AddTieRodTopRight.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_AddTieRodBottomLeft
        '
        Me.mnu_AddTieRodBottomLeft.Name = "mnu_AddTieRodBottomLeft"
        Me.mnu_AddTieRodBottomLeft.Header = "_Bottom/Left"
        Me.mnu_AddTieRodBottomLeft.IsChecked = False
        Me.mnu_AddTieRodBottomLeft.IsEnabled = True
        Me.mnu_AddTieRodBottomLeft.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_CancelTubeLine
        '
        Me.mnu_CancelTubeLine.Name = "mnu_CancelTubeLine"
        Me.mnu_CancelTubeLine.Header = "_Cancel"
        Me.mnu_CancelTubeLine.IsChecked = False
        Me.mnu_CancelTubeLine.IsEnabled = True
        Me.mnu_CancelTubeLine.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_TieRods
        '
        Me.mnu_TieRods.Name = "mnu_TieRods"
        Me.mnu_TieRods.IsEnabled = True
        Me.mnu_TieRods.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_ViewTieRodData
        '
        Me.mnu_ViewTieRodData.Name = "mnu_ViewTieRodData"
        Me.mnu_ViewTieRodData.Header = "_View tierod data"
        Me.mnu_ViewTieRodData.IsChecked = False
        Me.mnu_ViewTieRodData.IsEnabled = True
        Me.mnu_ViewTieRodData.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_DeleteTieRod
        '
        Me.mnu_DeleteTieRod.Name = "mnu_DeleteTieRod"
        Me.mnu_DeleteTieRod.Header = "Delete Tie Rod"
        Me.mnu_DeleteTieRod.IsChecked = False
        Me.mnu_DeleteTieRod.IsEnabled = True
        Me.mnu_DeleteTieRod.Visibility = System.Windows.Visibility.Visible
        '
        'mnu_TierodCancel
        '
        Me.mnu_TierodCancel.Name = "mnu_TierodCancel"
        Me.mnu_TierodCancel.Header = "_Cancel"
        Me.mnu_TierodCancel.IsChecked = False
        Me.mnu_TierodCancel.IsEnabled = True
        Me.mnu_TierodCancel.Visibility = System.Windows.Visibility.Visible
        '
        'ContextMenus binding
        '
        AddMenuItems(Me.mnu_AddLine, Me.mnu_LineTopRight, Me.mnu_LineBottomLeft)
        AddMenuItems(Me.mnu_AddTube, Me.mnu_AddTubeTopRight, Me.mnu_AddTubeBottomLeft)
        AddMenuItems(Me.mnu_AddTieRod, Me.mnu_AddTieRodTopRight, Me.mnu_AddTieRodBottomLeft)

        AddMenuItems(Me.mnu_TubeLines, Me.mnu_ViewTubeLineData,
                     Me.mnu_AddLine, Me.mnu_DeleteLine, Me.mnu_AddTube,
                     Me.mnu_DeleteTube, Me.mnu_ConvertTube, Me.mnu_AddTieRod)

        AddMenuItems(Me.mnu_TieRods, Me.mnu_ViewTieRodData, Me.mnu_DeleteTieRod)
        Me.mnu_ImpRodLine.Name = "mnuImpRodLine"
        Me.mnu_ImpRodLine.IsEnabled = True
        Me.mnu_ImpRodLine.Visibility = System.Windows.Visibility.Visible

        Me.mnu_AddImpRods.Name = "mnuAddImpRods"
        Me.mnu_AddImpRods.Header = "_Add Rod to line"
        Me.mnu_AddImpRods.IsChecked = False
        Me.mnu_AddImpRods.IsEnabled = True
        Me.mnu_AddImpRods.Visibility = System.Windows.Visibility.Visible

        Me.mnu_DelImpRods.Name = "mnuAddImpRods"
        Me.mnu_DelImpRods.Header = "_Delete Rod from line"
        Me.mnu_DelImpRods.IsChecked = False
        Me.mnu_DelImpRods.IsEnabled = True
        Me.mnu_DelImpRods.Visibility = System.Windows.Visibility.Visible
        Me.mnu_CancelImpRod.Name = "mnu_CancelImpRod"
        Me.mnu_CancelImpRod.Header = "_Cancel"
        Me.mnu_CancelImpRod.IsChecked = False
        Me.mnu_CancelImpRod.IsEnabled = True
        Me.mnu_CancelImpRod.Visibility = System.Windows.Visibility.Visible

        AddMenuItems(Me.mnu_ImpRodLine, Me.mnu_AddImpRods, Me.mnu_DelImpRods, Me.mnu_CancelImpRod)
        Me.mnu_DelImpRodBot.Name = "mnu_DelImpRodBot"
        Me.mnu_DelImpRodBot.Header = "_Bottom/Left"
        Me.mnu_DelImpRodBot.IsChecked = False
        Me.mnu_DelImpRodBot.IsEnabled = True
        Me.mnu_DelImpRodBot.Visibility = System.Windows.Visibility.Visible

        Me.mnu_DelImpRodTop.Name = "mnu_DelImpRodTop"
        Me.mnu_DelImpRodTop.Header = "_Top/Right"
        Me.mnu_DelImpRodTop.IsChecked = False
        Me.mnu_DelImpRodTop.IsEnabled = True
        Me.mnu_DelImpRodTop.Visibility = System.Windows.Visibility.Visible

        AddMenuItems(Me.mnu_DelImpRods, Me.mnu_DelImpRodTop, Me.mnu_DelImpRodBot)

        Me.mnu_ImpRodAddBot.Name = "mnu_ImpRodAddBot"
        Me.mnu_ImpRodAddBot.Header = "_Bottom/Left"
        Me.mnu_ImpRodAddBot.IsChecked = False
        Me.mnu_ImpRodAddBot.IsEnabled = True
        Me.mnu_ImpRodAddBot.Visibility = System.Windows.Visibility.Visible

        Me.mnu_ImpRodAddTop.Name = "mnu_ImpRodAddTop"
        Me.mnu_ImpRodAddTop.Header = "_Top/Right"
        Me.mnu_ImpRodAddTop.IsChecked = False
        Me.mnu_ImpRodAddTop.IsEnabled = True
        Me.mnu_ImpRodAddTop.Visibility = System.Windows.Visibility.Visible

        AddMenuItems(Me.mnu_AddImpRods, Me.mnu_ImpRodAddTop, Me.mnu_ImpRodAddBot)
        '---------------------------------
        Me.mnu_Plugged.Name = "mnu_Plugged"
        Me.mnu_Plugged.Header = "_Plugged Tubes"
        Me.mnu_Plugged.IsChecked = False
        Me.mnu_Plugged.IsEnabled = True
        Me.mnu_Plugged.Visibility = System.Windows.Visibility.Visible

        Me.mnu_PluggedMark.Name = "mnu_PluggedMark"
        Me.mnu_PluggedMark.Header = "_Mark"
        Me.mnu_PluggedMark.IsChecked = False
        Me.mnu_PluggedMark.IsEnabled = True
        Me.mnu_PluggedMark.Visibility = System.Windows.Visibility.Visible

        Me.mnu_PluggedUnmark.Name = "mnu_PluggedUnmark"
        Me.mnu_PluggedUnmark.Header = "_Unmark"
        Me.mnu_PluggedUnmark.IsChecked = False
        Me.mnu_PluggedUnmark.IsEnabled = True
        Me.mnu_PluggedUnmark.Visibility = System.Windows.Visibility.Visible

        AddMenuItems(Me.mnu_Plugged, Me.mnu_PluggedMark, Me.mnu_PluggedUnmark)

        AddMenuItems(Me.mnu_TubeLines, Me.mnu_Plugged)
        '---------------------------------------
        Me.mnu_Vibration.Name = "mnu_Vibration"
        Me.mnu_Vibration.Header = "_Vibration Tubes"
        Me.mnu_Vibration.IsChecked = False
        Me.mnu_Vibration.IsEnabled = True
        Me.mnu_Vibration.Visibility = System.Windows.Visibility.Visible

        Me.mnu_VibrationMark.Name = "mnu_VibrationMark"
        Me.mnu_VibrationMark.Header = "_Mark"
        Me.mnu_VibrationMark.IsChecked = False
        Me.mnu_VibrationMark.IsEnabled = True
        Me.mnu_VibrationMark.Visibility = System.Windows.Visibility.Visible

        Me.mnu_VibrationUnmark.Name = "mnu_VibrationUnmark"
        Me.mnu_VibrationUnmark.Header = "_Unmark"
        Me.mnu_VibrationUnmark.IsChecked = False
        Me.mnu_VibrationUnmark.IsEnabled = True
        Me.mnu_VibrationUnmark.Visibility = System.Windows.Visibility.Visible

        AddMenuItems(Me.mnu_Vibration, Me.mnu_VibrationMark, Me.mnu_VibrationUnmark)

        AddMenuItems(Me.mnu_TubeLines, Me.mnu_Vibration)
        '------------------------------------------------
        AddMenuItems(Me.mnu_TubeLines, Me.mnu_CancelTubeLine)
        AddMenuItems(Me.mnu_TieRods, Me.mnu_TierodCancel)

    End Sub

    ' Helper functions for menu initialization:
    Private Shared Sub AddMenuItems(ByRef parent As System.Windows.Controls.MenuItem,
                                    ParamArray items() As System.Windows.Controls.MenuItem)
        ' WPF allows an element only one logical parent, so each item may be passed here once.
        ' Items are appended in call order, which is the order the menu shows. Plugged, Vibration
        ' and Cancel are added last.
        For Each item In items
            parent.Items.Add(item)
        Next
    End Sub

    ''' <summary>
    ''' Overload for the three ContextMenu roots. The tube line root gets four calls and the tie rod
    ''' root two, and each call appends after what earlier calls added.
    ''' </summary>
    Private Shared Sub AddMenuItems(ByRef parent As System.Windows.Controls.ContextMenu,
                                    ParamArray items() As System.Windows.Controls.MenuItem)
        For Each item In items
            parent.Items.Add(item)
        Next
    End Sub

#Region "Properties"
#Region "UserControl Property"
    Public Property UserControl() As System.Windows.Controls.UserControl
        Get
            ' Returns Nothing until the setter has run, and otherwise the STDrawings the setter
            ' stored.
            Return m_UserControl
        End Get
        Set(ByVal value As System.Windows.Controls.UserControl)
            ' DirectCast throws InvalidCastException unless the value is an STDrawings or Nothing.
            ' The getter hands it back typed as a plain UserControl.
            m_UserControl = DirectCast(value, STDrawings)
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Setting a line relabels the rod add and delete submenus: rows use Left/Right and columns use
    ''' Top/Bottom. For Nothing or any other orientation, the labels stay as last set.
    ''' </summary>
    Friend Property CurrentTubeLine() As SPTubeLine
        Set(ByVal Value As SPTubeLine)
            ' The line is stored before the orientation tests, so the getter returns it even when
            ' no label changes.
            m_TubeLine = Value
            If m_TubeLine IsNot Nothing Then
                ' For rows the Top items act at X1, the lower end, in both the add and delete
                ' handlers, hence Left. The Bottom items act at X2, hence Right.
                If m_TubeLine.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then
                    mnu_ImpRodAddTop.Header = "Left"
                    mnu_ImpRodAddBot.Header = "Right"
                    mnu_DelImpRodTop.Header = "Left"
                    mnu_DelImpRodBot.Header = "Right"
                End If
                ' For columns the Top items act at Y2 and the Bottom items at Y1 in the rod
                ' handlers.
                If m_TubeLine.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLColumn Then
                    mnu_ImpRodAddTop.Header = "Top"
                    mnu_ImpRodAddBot.Header = "Bottom"
                    mnu_DelImpRodTop.Header = "Top"
                    mnu_DelImpRodBot.Header = "Bottom"
                End If
            End If
        End Set
        Get
            Return m_TubeLine
        End Get

    End Property
    ''' <summary>
    ''' Set by the caller before the menu opens, with no validation. It is read by the editing
    ''' helpers, the view-data helpers and, for row lines, SelectedTubeIndex.
    ''' </summary>
    Public Property X() As Single
        Set(ByVal Value As Single)
            m_X = Value
        End Set
        Get
            Return m_X
        End Get
    End Property

    ''' <summary>
    ''' Same as X, and SelectedTubeIndex uses it for column lines.
    ''' </summary>
    Public Property Y() As Single
        Set(ByVal Value As Single)
            m_Y = Value
        End Set
        Get
            Return m_Y
        End Get
    End Property

    ''' <summary>
    ''' Write-only, and its only reader is the view tube line and tie rod handlers.
    ''' </summary>
    Public WriteOnly Property SetplanPicture() As BelneLia.EDR.Drawing.DrawingBox
        Set(ByVal Value As BelneLia.EDR.Drawing.DrawingBox)
            m_Picture = Value
        End Set
    End Property

    Public WriteOnly Property SetplanParent As System.Windows.Controls.UserControl
        Set(value As System.Windows.Controls.UserControl)
            m_Parent = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike CurrentTubeLine, setting it relabels no menu items.
    ''' </summary>
    Friend Property CurrentTieRod As SPTieRod
        Get
            Return m_TieRod
        End Get
        Set(value As SPTieRod)
            m_TieRod = value
        End Set
    End Property

    ''' <summary>
    ''' Its characters 10 to 12 also serve as the line position in the mark and unmark handlers, so
    ''' its layout matters to those handlers as well as to the helpers it is passed to.
    ''' </summary>
    Public Property Identification As String
        Get
            Return m_Identification
        End Get
        Set(value As String)
            m_Identification = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded only to ModifyImpRodXY by the four rod handlers.
    ''' </summary>
    Public Property NozNum As Integer
        Get
            Return m_NozNum
        End Get
        Set(value As Integer)
            m_NozNum = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' The add, convert and delete handlers only forward the click position, control and selected
    ''' line, and the edits happen inside TieRodEditing or TubeLineEditing. Unlike the rod handlers,
    ''' they do not set TubeLayoutDataChanged here.
    ''' </summary>
    Public Sub mnu_AddTieRodBottomLeft_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_AddTieRodBottomLeft.Click
        TieRodEditing.AddTieRodBottomLeft(m_X, m_Y, m_UserControl, m_TubeLine)
    End Sub

    Public Sub mnu_AddTieRodTopRight_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_AddTieRodTopRight.Click
        TieRodEditing.AddTieRodTopRight(m_X, m_Y, m_UserControl, m_TubeLine)
    End Sub

    Public Sub mnu_AddTubeBottomLeft_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_AddTubeBottomLeft.Click
        TubeLineEditing.AddTubeBottomLeft(m_X, m_Y, m_UserControl, m_TubeLine)
    End Sub

    Public Sub mnu_AddTubeTopRight_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_AddTubeTopRight.Click
        TubeLineEditing.AddTubeTopRight(m_X, m_Y, m_UserControl, m_TubeLine)
    End Sub

    ''' <summary>
    ''' Cancel only redraws the graphical layout view and changes no layout data.
    ''' </summary>
    Public Sub mnu_CancelTubeLine_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_CancelTubeLine.Click
        m_UserControl.Display(mEnums.Views.GraphicalLayout)
    End Sub

    Public Sub mnu_ConvertTube_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_ConvertTube.Click
        TubeLineEditing.ConvertTubeToTieRod(m_X, m_Y, m_UserControl, m_TubeLine)
    End Sub

    Public Sub mnu_DeleteLine_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_DeleteLine.Click
        TubeLineEditing.DeleteLine(m_X, m_Y, m_UserControl, m_TubeLine)
    End Sub

    Public Sub mnu_DeleteTieRod_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_DeleteTieRod.Click
        ' The rod is identified by m_Identification rather than m_TieRod, so Identification must
        ' also be set for the tie rod menu.
        TieRodEditing.DeleteTieRod(m_UserControl, m_Identification)
    End Sub


    Public Sub mnu_DeleteTube_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_DeleteTube.Click
        ' These locals supply DeleteTube's two trailing Single arguments, starting at 0.
        Dim workX, workY As Single
        Call TubeLineEditing.DeleteTube(m_X, m_Y, m_UserControl, m_TubeLine, workX, workY)
    End Sub

    Public Sub mnu_LineBottomLeft_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_LineBottomLeft.Click
        TubeLineEditing.AddLineBottomLeft(m_X, m_Y, m_UserControl, m_TubeLine)
    End Sub

    Public Sub mnu_LineTopRight_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_LineTopRight.Click
        TubeLineEditing.AddLineTopRight(m_X, m_Y, m_UserControl, m_TubeLine)
    End Sub

    ''' <summary>
    ''' Same redraw as the tube line Cancel, and no data is changed.
    ''' </summary>
    Public Sub mnu_TierodCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_TierodCancel.Click
        m_UserControl.Display(mEnums.Views.GraphicalLayout)
    End Sub

    ''' <summary>
    ''' m_Picture and m_Parent reach only the two view-data helpers, so SetplanPicture and
    ''' SetplanParent must be called before either view item is used.
    ''' </summary>
    Public Sub mnu_ViewTieRodData_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_ViewTieRodData.Click
        TieRodEditing.ViewTieRodData(m_UserControl, m_TieRod, m_Picture, m_Parent, m_X, m_Y)
    End Sub

    Public Sub mnu_ViewTubeLineData_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_ViewTubeLineData.Click
        TubeLineEditing.ViewTubeLineData(m_UserControl, m_TubeLine, m_Picture, m_Parent, m_X, m_Y)
    End Sub

    ''' <summary>
    ''' The tube line, tie rod and impingement rod menus report closing through the single Closed
    ''' event, with this object as sender.
    ''' </summary>
    Private Sub mnu_TubeLines_Closed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_TubeLines.Closed
        ' A new EventArgs is created on each close.
        RaiseEvent Closed(Me, New System.EventArgs)
    End Sub

    Private Sub mnu_TieRods_Closed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_TieRods.Closed
        RaiseEvent Closed(Me, New System.EventArgs)
    End Sub

    Private Sub mnu_ImpRodLine_Closed(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles mnu_ImpRodLine.Closed
        RaiseEvent Closed(Me, New System.EventArgs)
    End Sub

    ''' <summary>
    ''' Declared with System.EventArgs although Click supplies RoutedEventArgs. VB relaxed delegate
    ''' conversion lets the wider parameter type bind, and the rod, plugged and vibration handlers
    ''' below rely on the same rule.
    ''' </summary>
    Public Sub mnuCancelImpRod_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_CancelImpRod.Click
        m_UserControl.Display(mEnums.Views.GraphicalLayout)
    End Sub

    ''' <summary>
    ''' Shrinks the rod line by one pitch at the end labelled Bottom/Right in CurrentTubeLine: X2
    ''' for rows, Y1 for columns. The 0.0001 tolerance stops deletion once both ends coincide, so a
    ''' single-point line is kept.
    ''' </summary>
    Public Sub mnuDelImpRodBot_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_DelImpRodBot.Click
        ' Any orientation other than lTLRow takes the column branch here, whereas CurrentTubeLine
        ' relabels only for lTLRow and lTLColumn.
        If m_TubeLine.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then

            ' Example with X1 0, X2 25 and pitch 25: the ends differ by 25, so X2 becomes 0. On
            ' the next click they differ by 0 and nothing changes.
            If Abs(m_TubeLine.X2 - m_TubeLine.X1) > 0.0001 Then
                m_TubeLine.X2 = m_TubeLine.X2 - m_TubeLine.ExchTubes.TubePitch
                ' CInt rounds the Single ends to whole numbers, half to even, for ModifyImpRodXY.
                ' The line itself keeps the unrounded values.
                TubeLineEditing.ModifyImpRodXY(m_UserControl, CInt(m_TubeLine.X1), CInt(m_TubeLine.X2),
                               CInt(m_TubeLine.Y1), CInt(m_TubeLine.Y2), m_Identification, m_NozNum)
                ' The changed flag is set only when an end actually moved.
                m_UserControl.TubeLayoutDataChanged = True
            End If
        Else
            ' Column example with Y1 -50, Y2 0 and pitch 25: Y1 moves to -25, then to 0, after
            ' which the test fails.
            If Abs(m_TubeLine.Y2 - m_TubeLine.Y1) > 0.0001 Then
                m_TubeLine.Y1 = m_TubeLine.Y1 + m_TubeLine.ExchTubes.TubePitch
                TubeLineEditing.ModifyImpRodXY(m_UserControl, CInt(m_TubeLine.X1), CInt(m_TubeLine.X2),
                               CInt(m_TubeLine.Y1), CInt(m_TubeLine.Y2), m_Identification, m_NozNum)
                m_UserControl.TubeLayoutDataChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the bottom delete: X1 moves up by a pitch for rows, and Y2 moves down for columns.
    ''' </summary>
    Public Sub mnuDelImpRodTop_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_DelImpRodTop.Click
        If m_TubeLine.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then
            ' Same tolerance rule as the bottom delete, and only the end that moves differs.
            If Abs(m_TubeLine.X2 - m_TubeLine.X1) > 0.0001 Then
                m_TubeLine.X1 = m_TubeLine.X1 + m_TubeLine.ExchTubes.TubePitch
                TubeLineEditing.ModifyImpRodXY(m_UserControl, CInt(m_TubeLine.X1), CInt(m_TubeLine.X2),
                               CInt(m_TubeLine.Y1), CInt(m_TubeLine.Y2), m_Identification, m_NozNum)
                m_UserControl.TubeLayoutDataChanged = True
            End If
        Else
            If Abs(m_TubeLine.Y2 - m_TubeLine.Y1) > 0.0001 Then
                ' Y2 drops by one pitch and Y1 stays where it is.
                m_TubeLine.Y2 = m_TubeLine.Y2 - m_TubeLine.ExchTubes.TubePitch
                TubeLineEditing.ModifyImpRodXY(m_UserControl, CInt(m_TubeLine.X1), CInt(m_TubeLine.X2),
                               CInt(m_TubeLine.Y1), CInt(m_TubeLine.Y2), m_Identification, m_NozNum)
                m_UserControl.TubeLayoutDataChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Extends the rod line by one pitch at X2 (rows) or Y1 (columns), but only while the new end
    ''' stays strictly inside plus or minus OuterTubeLimit. Example: pitch 25, limit 500 and X2 450
    ''' give 475, which is accepted. From 475 the next end would be 500, which is refused.
    ''' </summary>
    Public Sub mnuImpRodAddBot_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_ImpRodAddBot.Click
        ' worky holds the candidate end, an X for rows and a Y for columns. The line changes only
        ' if the limit test passes, so a refused click leaves all four ends and the changed flag
        ' untouched.
        Dim worky As Single

        If m_TubeLine.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then
            worky = m_TubeLine.X2 + m_TubeLine.ExchTubes.TubePitch
            If worky < m_TubeLine.ExchTubes.OuterTubeLimit Then
                m_TubeLine.X2 = worky
                TubeLineEditing.ModifyImpRodXY(m_UserControl, CInt(m_TubeLine.X1), CInt(m_TubeLine.X2),
                               CInt(m_TubeLine.Y1), CInt(m_TubeLine.Y2), m_Identification, m_NozNum)
                m_UserControl.TubeLayoutDataChanged = True
            End If
        Else
            ' Column case, where Y1 moves down by a pitch. With pitch 25 and limit 500, Y1 -450
            ' gives -475, which is greater than -500 and accepted. From -475 the result -500 is
            ' refused.
            worky = m_TubeLine.Y1 - m_TubeLine.ExchTubes.TubePitch
            If worky > (-1 * m_TubeLine.ExchTubes.OuterTubeLimit) Then
                m_TubeLine.Y1 = worky
                TubeLineEditing.ModifyImpRodXY(m_UserControl, CInt(m_TubeLine.X1), CInt(m_TubeLine.X2),
                               CInt(m_TubeLine.Y1), CInt(m_TubeLine.Y2), m_Identification, m_NozNum)
                m_UserControl.TubeLayoutDataChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Extends at X1 (rows) or Y2 (columns), with the same strict limit on the opposite side.
    ''' </summary>
    Public Sub mnuImpRodAddTop_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_ImpRodAddTop.Click
        Dim worky As Single

        If m_TubeLine.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then
            ' For rows X1 moves left by a pitch and must stay above -OuterTubeLimit. With pitch 25
            ' and limit 500, X1 -450 becomes -475, but -475 cannot go to -500.
            worky = m_TubeLine.X1 - m_TubeLine.ExchTubes.TubePitch
            If worky > (-1 * m_TubeLine.ExchTubes.OuterTubeLimit) Then
                m_TubeLine.X1 = worky
                TubeLineEditing.ModifyImpRodXY(m_UserControl, CInt(m_TubeLine.X1), CInt(m_TubeLine.X2),
                               CInt(m_TubeLine.Y1), CInt(m_TubeLine.Y2), m_Identification, m_NozNum)
                m_UserControl.TubeLayoutDataChanged = True
            End If
        Else
            ' For columns Y2 moves up by a pitch and must stay strictly below OuterTubeLimit.
            worky = m_TubeLine.Y2 + m_TubeLine.ExchTubes.TubePitch
            If worky < m_TubeLine.ExchTubes.OuterTubeLimit Then
                m_TubeLine.Y2 = worky
                TubeLineEditing.ModifyImpRodXY(m_UserControl, CInt(m_TubeLine.X1), CInt(m_TubeLine.X2),
                               CInt(m_TubeLine.Y1), CInt(m_TubeLine.Y2), m_Identification, m_NozNum)
                m_UserControl.TubeLayoutDataChanged = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The handler refuses when the list is full, builds a record for the clicked tube and marks it
    ''' on the selected line. It then adds matching records on every other line in colTubeLines that
    ''' shares the selected line's positive Identifier. Each record carries its line's 1-based
    ''' position and the tube's index on that line.
    ''' </summary>
    Public Sub mnuPluggedMark_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_PluggedMark.Click
        Dim pluggedTube As SPTubePlugged
        Dim pairedTube As SPTubeLine
        Dim pairedID As Integer
        Dim pairedCounter As Short
        Dim tubeIndex As Short

        ' Only an exact count of 500 stops the mark. The check runs before any record is created
        ' or added.
        If m_TubeLine.ExchTubes.NumberOfPluggedTubes = 500 Then
            ' MsgBox is modal, so the handler waits for the user and then leaves with nothing
            ' changed.
            MsgBox(BelneLia.EDR.Localization.LorreVio.txt_PluggedTubesMaximumMessage,
                   MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' This record is for the selected line, and each paired line gets its own record below.
        pluggedTube = New SPTubePlugged
        ' Characters 10 to 12 of the identification are read as the selected line's 1-based
        ' position in colTubeLines. CInt throws if they are not numeric. The loop below compares
        ' this position with its counter to skip the selected line.
        Dim tubeLine As Integer = CInt(Mid(m_Identification, 10, 3))
        ' Three characters hold at most 999, so CShort cannot overflow here.
        pluggedTube.TubelineNumber = CShort(tubeLine)
        ' SelectedTubeIndex returns 0 when the click lies before the line's first tube, and that 0
        ' is stored as it is.
        tubeIndex = SelectedTubeIndex()
        pluggedTube.TubelineIndex = tubeIndex

        ' The line receives both the record and the shared colPluggedTubes collection and does the
        ' marking itself.
        m_TubeLine.MarkPluggedTube(pluggedTube, m_UserControl.DataSource.colPluggedTubes)

        pairedID = m_TubeLine.Identifier

        ' A positive Identifier links U-tube legs, so every other line in colTubeLines with the
        ' same Identifier gets the matching tube marked too. Zero or less means the line has no
        ' partner.
        If pairedID > 0 Then
            pairedCounter = 0
            ' pairedCounter follows the enumeration order of colTubeLines, starting at 1. It
            ' matches the position parsed from m_Identification only where that position counts
            ' the same way.
            For Each pairedTube In m_UserControl.DataSource.colTubeLines
                ' CShort throws OverflowException once the counter passes 32767.
                pairedCounter = CShort(pairedCounter + 1)
                ' Example: lines at positions 4 and 9 share Identifier 3 and position 4 was
                ' clicked. Position 4 is skipped and position 9 gets a record with TubelineNumber
                ' 9. And evaluates both sides, which has no side effect here.
                If pairedTube.Identifier = pairedID And pairedCounter <> tubeLine Then
                    ' A fresh record is made for each paired line, so no two entries added to
                    ' colPluggedTubes share an object.
                    pluggedTube = New SPTubePlugged()
                    pluggedTube.TubelineNumber = pairedCounter
                    ' tubeIndex is overwritten here. With more than one paired line, each later
                    ' line is mapped from the index used for the previous one.
                    tubeIndex = SelectedUTubeIndex(tubeIndex, pairedTube)
                    pluggedTube.TubelineIndex = tubeIndex

                    pairedTube.MarkPluggedTube(pluggedTube,
                                               m_UserControl.DataSource.colPluggedTubes)
                End If
            Next
        End If
        ' Set even when no paired line matched, because the selected line itself was marked.
        m_UserControl.TubeLayoutDataChanged = True
    End Sub

    ''' <summary>
    ''' Unmarking passes only the tube index, builds no record and has no count check. Otherwise it
    ''' walks the paired lines the same way as marking.
    ''' </summary>
    Public Sub mnuPluggedUnmark_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_PluggedUnmark.Click
        Dim pairedTube As SPTubeLine
        Dim pairedID, pairedCounter As Integer
        Dim newSelectedTubeIndex As Short

        ' Uses the same click-to-index rule as marking, so a click at the same spot targets the
        ' same tube.
        Dim tubeIndex As Short = SelectedTubeIndex()
        m_TubeLine.UnmarkPluggedTube(tubeIndex,
                                     m_UserControl.DataSource.colPluggedTubes)

        ' In the unmark handlers, pairedCounter holds the selected line's position and
        ' newSelectedTubeIndex is the loop counter, the reverse of the names used in the mark
        ' handlers.
        pairedCounter = CInt(Mid(m_Identification, 10, 3))

        pairedID = m_TubeLine.Identifier
        If pairedID > 0 Then
            newSelectedTubeIndex = 0
            For Each pairedTube In m_UserControl.DataSource.colTubeLines
                newSelectedTubeIndex = CShort(newSelectedTubeIndex + 1)
                ' Same skip rule as marking, so the line at the selected position is left out of
                ' the loop.
                If pairedTube.Identifier = pairedID And newSelectedTubeIndex <> pairedCounter Then
                    ' Mapped from the previous index as in marking, so it follows the same chain
                    ' of indices provided the lines have not moved since.
                    tubeIndex = SelectedUTubeIndex(tubeIndex, pairedTube)
                    pairedTube.UnmarkPluggedTube(tubeIndex,
                                                 m_UserControl.DataSource.colPluggedTubes)
                End If
            Next
        End If
        ' Set whatever UnmarkPluggedTube did, because this handler checks no result.
        m_UserControl.TubeLayoutDataChanged = True
    End Sub

    ''' <summary>
    ''' Follows the same steps as plugged marking but works on colVibrationTubes and has no maximum
    ''' count check.
    ''' </summary>
    Public Sub mnuVibrationMark_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_VibrationMark.Click

        Dim vibratingTube As New SPTubeVibration()
        Dim tubeLine As Integer = CInt(Mid(m_Identification, 10, 3))
        vibratingTube.TubelineNumber = CShort(tubeLine)
        Dim tubeIndex As Short = SelectedTubeIndex()
        vibratingTube.TubelineIndex = tubeIndex
        m_TubeLine.MarkVibrationTube(vibratingTube,
                                     m_UserControl.DataSource.colVibrationTubes)

        Dim pairedID As Integer = m_TubeLine.Identifier

        If pairedID > 0 Then

            Dim pairedCounter As Short = 0
            For Each pairedTube In m_UserControl.DataSource.colTubeLines
                pairedCounter = CShort(pairedCounter + 1)
                ' The Short counter is widened to Integer for the comparison, so position 9 equals
                ' 9 either way.
                If pairedTube.Identifier = pairedID And pairedCounter <> tubeLine Then

                    vibratingTube = New SPTubeVibration()
                    vibratingTube.TubelineNumber = pairedCounter

                    tubeIndex = SelectedUTubeIndex(tubeIndex, pairedTube)
                    vibratingTube.TubelineIndex = tubeIndex

                    pairedTube.MarkVibrationTube(vibratingTube,
                                                 m_UserControl.DataSource.colVibrationTubes)
                End If
            Next
        End If
        m_UserControl.TubeLayoutDataChanged = True
    End Sub

    ''' <summary>
    ''' Mirror of plugged unmarking, acting on colVibrationTubes.
    ''' </summary>
    Public Sub mnuVibrationUnmark_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnu_VibrationUnmark.Click
        Dim pairedTube As SPTubeLine
        Dim pairedID, pairedCounter As Integer
        Dim newSelectedTubeIndex As Short

        Dim tubeIndex As Short = SelectedTubeIndex()
        m_TubeLine.UnmarkVibrationTube(tubeIndex,
                                       m_UserControl.DataSource.colVibrationTubes)

        ' As in the plugged unmark, pairedCounter is the selected line's position and
        ' newSelectedTubeIndex is the loop counter.
        pairedCounter = CInt(Mid(m_Identification, 10, 3))

        pairedID = m_TubeLine.Identifier
        If pairedID > 0 Then
            newSelectedTubeIndex = 0
            For Each pairedTube In m_UserControl.DataSource.colTubeLines
                newSelectedTubeIndex = CShort(newSelectedTubeIndex + 1)
                If pairedTube.Identifier = pairedID And newSelectedTubeIndex <> pairedCounter Then
                    tubeIndex = SelectedUTubeIndex(tubeIndex, pairedTube)
                    pairedTube.UnmarkVibrationTube(tubeIndex,
                                                   m_UserControl.DataSource.colVibrationTubes)
                End If
            Next
        End If
        m_UserControl.TubeLayoutDataChanged = True
    End Sub

    ''' <summary>
    ''' Returns the 1-based position of the tube under the click, counting pitch steps from the line
    ''' start (X1 for rows, Y1 for columns). The \ operator divides as integers, so the
    ''' half-diameter margin is a whole number. Example: start 0, pitch 25, diameter 19 gives a
    ''' margin of 9. A click at 30 passes the limits -9 and 25 but not 50, so the result is 2. A
    ''' click at -20 fails the first test and returns 0.
    ''' </summary>
    Private Function SelectedTubeIndex() As Short
        ' All arithmetic here is in Double, and the Single inputs widen to it without loss.
        Dim xLimit As Double
        Dim coordinate, lastCoordinate As Double

        ' Rows count along X from X1 and columns along Y from Y1. Any other orientation is treated
        ' as a column.
        If m_TubeLine.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then
            coordinate = m_X
            lastCoordinate = m_TubeLine.X1
        Else
            coordinate = m_Y
            lastCoordinate = m_TubeLine.Y1
        End If

        SelectedTubeIndex = 0
        ' In VB the \ operator binds tighter than -, so only the diameter is halved, giving start
        ' - (diameter \ 2). The \ operator also rounds a Single to a whole number first, so a
        ' diameter of 19.6 gives 20 \ 2 = 10.
        xLimit = lastCoordinate - m_TubeLine.ExchTubes.TubeDiameter \ 2
        ' The right side is re-evaluated on each pass but stays constant, because only xLimit
        ' changes.
        While xLimit <= coordinate + m_TubeLine.ExchTubes.TubeDiameter \ 2
            ' CShort throws OverflowException once the count passes 32767.
            SelectedTubeIndex = CShort(SelectedTubeIndex + 1)
            ' From the second pass on, the limit is the exact position start + index * pitch with
            ' no margin. So tube k+1 is counted once the click reaches that position minus the
            ' margin.
            xLimit = CDbl(lastCoordinate) + CDbl((SelectedTubeIndex * m_TubeLine.ExchTubes.TubePitch))
        End While
    End Function

    ''' <summary>
    ''' When both lines are flat along the same coordinate (for rows, the same Y), the paired leg is
    ''' counted from the opposite end, so the index becomes maxIndex - index + 1. Example: X1 0, X2
    ''' 100 and pitch 25 give maxIndex 5, so tube 2 maps to tube 4. Otherwise the index is returned
    ''' unchanged. maxIndex is taken from the selected line only.
    ''' </summary>
    Private Function SelectedUTubeIndex(ByRef defaultTubeIndex As Short,
                                        ByRef pairedTubeLine As SPTubeLine) As Short

        Dim tubeY1, tubeY2, pairedY1, pairedY2 As Double
        Dim pitch As Double
        Dim maxIndex As Short
        Dim uTubeTurn As Boolean
        ' Starts as the input, so any pair that fails the flat test gets the index unchanged.
        ' Neither ByRef argument is written.
        Dim selectedTubeIndex As Short = defaultTubeIndex
        ' For rows the tubeY and pairedY names hold Y values, and for columns they hold X values
        ' while maxIndex counts along Y. Both branches take the pitch from the selected line.
        If m_TubeLine.ExchTubes.TubeLineOrientation = mEnums.eTubeLineOrientation.lTLRow Then
            tubeY1 = m_TubeLine.Y1
            tubeY2 = m_TubeLine.Y2
            pairedY1 = pairedTubeLine.Y1
            pairedY2 = pairedTubeLine.Y2
            pitch = m_TubeLine.ExchTubes.TubePitch
            ' (X2 - X1) / pitch is floating division, and CShort rounds the result half to even.
            ' For example, length 110 and pitch 25 give 4.4 + 1 = 5.4, which becomes 5.
            maxIndex = CShort((m_TubeLine.X2 - m_TubeLine.X1) / pitch + 1)
        Else
            tubeY1 = m_TubeLine.X1
            tubeY2 = m_TubeLine.X2
            pairedY1 = pairedTubeLine.X1
            pairedY2 = pairedTubeLine.X2
            pitch = m_TubeLine.ExchTubes.TubePitch
            maxIndex = CShort((m_TubeLine.Y2 - m_TubeLine.Y1) / pitch + 1)
        End If
        ' All three tests are exact equalities on Doubles, and the third compares the selected
        ' line's start with the paired line's end. And evaluates every term.
        If tubeY1 = tubeY2 And pairedY1 = pairedY2 And tubeY1 = pairedY2 Then
            uTubeTurn = True
            ' An input of 0 from SelectedTubeIndex becomes maxIndex + 1, for example 6 when
            ' maxIndex is 5.
            selectedTubeIndex = CShort(maxIndex - defaultTubeIndex + 1)
        End If

        Return selectedTubeIndex
    End Function
#End Region

End Class
