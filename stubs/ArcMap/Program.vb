' Stand-in host for ArcMap written for this project: starts the application with the shapefiles
' named on the command line in its focus map.

Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework

Module Program
    ''' <summary>Loads each .shp argument as a layer, then shows the main window.</summary>
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        Dim app As New MxApplication
        For Each arg As String In args
            If arg.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then app.Document.Map.AddLayer(Shapefiles.Load(arg))
        Next
        ColorPaletteClass.Chooser = AddressOf ChooseColor
        Application.Run(New MainForm(app))
    End Sub

    ''' <summary>The colour palette: a colour dialog starting at the current colour; Nothing on cancel.</summary>
    Private Function ChooseColor(current As IColor) As IColor
        Using dialog As New ColorDialog
            If current IsNot Nothing Then dialog.Color = ColorTranslator.FromWin32(current.RGB)
            If dialog.ShowDialog() <> DialogResult.OK Then Return Nothing
            Return New RgbColor With {.RGB = ColorTranslator.ToWin32(dialog.Color)}
        End Using
    End Function
End Module
