Imports ATVDrawUtils
Imports LorreVio.STDrawings
Imports ATVDB2Exchanger
Imports System.Math

''' <summary>
''' Builds the preview drawing of a single component inside a metafile and hands it to the
''' display control.
''' </summary>
Friend Module ComponentDrawingRoutines
    Private hdcMeta As Integer
    Private hMeta As Integer

    ''' <summary>
    ''' DrawComponent runs the component's own Draw between opening and closing the metafile. If
    ''' the component has no usable size, it is drawn with default dimensions, and the real ones
    ''' are put back afterwards.
    ''' </summary>
    Public Function DrawComponent(ByRef objComponent As _ISPComponent) As Integer
        Dim rc As Single, d As Single, L As Single
        Dim xmin As Single, xmax As Single, ymin As Single, ymax As Single
        Dim Defaults As Boolean
        'Set up component drawing properties (the sizes below read the drawing flags)
        Details.Control.SetupComponentDrawingDetails()
        With objComponent
            d = .XSize
            L = .YSize
            'if x or y sizes are invalid then the components draw routine will return
            'an error but to generate the default geometry we need to check for this
            'condition here
            If ((d < 0.0001) Or (L < 0.0001)) Then
                ' The sizes are read again because UseDefaultDimensions replaces the geometry
                ' that XSize and YSize come from.
                objComponent.UseDefaultDimensions()
                d = .XSize
                L = .YSize
                Defaults = True
            Else
                Defaults = False
            End If
            With Details
                'Setup scale
                If (d > L) Then
                    rc = d
                Else
                    rc = L
                End If
                xmin = -0.7 * rc
                xmax = 0.7 * rc
                ymin = -0.7 * rc
                ymax = 0.7 * rc
                'Create metafile
                ' A DXF drawing goes into the control's DXF file.
                hdcMeta = .Drawing.CreateFile(IIf(.DXF, .Control.DXFFilename, Nothing))
                'Force weights to be calculated
                '(if an invalid density is encountered then a warning message will be displayed).
                With .Exchanger.Weights
                    ' The totals are cleared here because each component adds to them with +=.
                    ' Skipping this would count the same component again on every redraw.
                    .WeightsOK = True
                    .WeightsMessage = "Unable to perform weight calculations as the following component(s) have an invalid density:-" & vbLf
                    .DryWeight = 0
                    .WetWeight = 0
                    .BundleWeight = 0
                    .TubesideVolume = 0
                    .ShellsideVolume = 0
                End With
                ' Gap is the window width divided by 320, and Scale10 is four gaps. For
                ' example, rc = 1000 gives Gap = 4.375 and Scale10 = 17.5.
                .Gap = 1.4 * rc / 320
                .Scale10 = 4 * .Gap
                .Units = .Control.DataSource.ExchangerUnits
                'Set up drawing mapping
                If (.DrawingFlags.DrawInletOnLeft) Then
                    ' Passing xmax before xmin mirrors the x axis, so the inlet ends up on the
                    ' right.
                    .Drawing.Define_Mapping(xmin, ymin, xmax, ymax)
                Else
                    .Drawing.Define_Mapping(xmax, ymin, xmin, ymax)
                End If
                'Draw component
                objComponent.Draw(-0.5 * d, 0)
                'Save metafile
                .Control.MetafileHandle = .Drawing.CloseFile()
                .Control.XSize = Abs(xmax - xmin)
                .Control.YSize = Abs(ymax - ymin)
                .Control.LeftPosition = xmin
                .Control.TopPosition = ymax
                .Control.DisplayComponent(1)
            End With
            ' This only runs after UseDefaultDimensions has saved the real dimensions, so the
            ' user's geometry is restored.
            If Defaults Then objComponent.RestoreDimensions()
        End With
    End Function
End Module
