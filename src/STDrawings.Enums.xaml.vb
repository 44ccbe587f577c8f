' Declares three integer-backed enumerations nested in the STDrawings user control, which other
' parts of the partial class and its callers can use to pick a drawing format, a display view and
' a process side.
Option Strict Off
Option Explicit On

#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.Drawing.Drawing2D
Imports System.Windows.Media.Animation

Imports Prism.Events

Imports DORLAZADrawUtils.Utils
Imports DORLAZADrawUtils
Imports DORLAZATubeLayoutDataEditor
Imports DORLAZATubeLayoutDataEditor.Models
Imports System.Drawing
Imports Microsoft.Win32
Imports System.IO.IsolatedStorage


Imports ATVDB2Exchanger

Imports DORLAZAInterfaces


Imports BelneLia.EDR.Resources

Imports System.ComponentModel.Composition


Imports BelneLia.EDR.Resources.Tools
Imports Microsoft.Practices.Unity
Imports BelneLia.EDR.Infrastructure.Enums
Imports System.Windows.Markup
Imports BelneLia.EDR.Resources.BaseClasses
Imports BelneLia.EDR.Resources.Extensions


#End Region

Partial Public Class STDrawings
    Inherits System.Windows.Controls.UserControl

#Region "Enums"

    ''' <summary>
    ''' Each member has an explicit Integer value, so code that stores or passes these numbers keeps
    ''' the same meaning if members are reordered. Obsolete with False makes any use of the marked
    ''' members a compiler warning, not an error.
    ''' </summary>
    Public Enum eDrawingType As Integer
        <Obsolete("MetaFile not supported yet. ", False)>
        dtMetaFile = 0
        dtDXF = 1
        <Obsolete("SVG not supported yet. ", False)>
        dtSVG = 2
        <Obsolete("VML not supported yet. ", False)>
        dtVML = 3
        dtBMP = 4
        <Obsolete("MetaFile not supported yet. ", False)>
        dtPlaceableMetafile = 5
        dtPNG = 6
        dtJPEG = 7
        dtGIF = 8
        dtTIFF = 9
        dtWMP = 10
        dtShellInWord = 11
    End Enum

    ''' <summary>
    ''' The values run 0 to 11 with no gaps, so a cast from any integer in that range gives a named
    ''' member.
    ''' </summary>
    Public Enum eSPDisplayType As Integer
        spdtSettingPlanSketch = 0
        spdtSettingPlanSketchAssemblies = 1
        spdtSettingPlanFull = 2
        spdtTubeLayout = 3
        spdtTubeLayoutOutput = 4
        spdtInletAssembly = 5
        spdtShellAssembly = 6
        spdtOutletAssembly = 7
        spdtFloatingHeadAssembly = 8
        spdtBaffleLayout = 9
        spdtThermosyphon = 10
        spdtComponentDrawing = 11
    End Enum

    ''' <summary>
    ''' Because pNone is 0, a field or variable of this type that is never assigned holds pNone.
    ''' </summary>
    Public Enum eSPProcessSide As Integer
        pNone = 0
        pTubeSide = 1
        pShellside = 2
    End Enum


#End Region

End Class
