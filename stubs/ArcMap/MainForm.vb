' Stand-in host for ArcMap written for this project: the main window, with the plug-in's
' commands on a toolbar, the focus map's layers in a list and the progress bar in the status strip.

Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Utility.BaseClasses

''' <summary>
''' The ArcMap window. On closing it writes every layer's and standalone table's rows to standard
''' output, so that a run can be checked.
''' </summary>
Public Class MainForm
    Inherits Form
    Private ReadOnly m_app As MxApplication
    Private ReadOnly m_contents As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}

    Public Sub New(app As MxApplication)
        m_app = app
        Text = "ArcMap"
        ClientSize = New Size(640, 400)
        ' One of each public command class in the Shoreline assembly, hooked to the application.
        Dim tools As New ToolStrip With {.ImageScalingSize = New Size(16, 16)}
        Dim commands = From type In GetType(Shoreline.NormalCast).Assembly.GetExportedTypes()
                       Where type.IsClass AndAlso Not type.IsAbstract AndAlso type.IsSubclassOf(GetType(BaseCommand))
                       Select command = CType(Activator.CreateInstance(type), BaseCommand)
                       Order By command.Caption
        For Each command As BaseCommand In commands
            command.OnCreate(m_app)
            tools.Items.Add(New ToolStripButton(command.Caption, command.Bitmap, Sub(sender, e) command.OnClick()) With {
                .ToolTipText = command.Tooltip, .DisplayStyle = ToolStripItemDisplayStyle.ImageAndText})
        Next
        Dim bar As New ToolStripProgressBar With {.Visible = False}
        Dim status As New StatusStrip With {.AutoSize = False, .Height = 22}
        status.Items.Add(bar)
        m_app.StatusBar.ProgressBar.Bar = bar
        Controls.Add(m_contents)
        Controls.Add(tools)
        Controls.Add(status)
        AddHandler m_app.Document.Map.ContentsChanged, AddressOf ShowContents
        ShowContents(Me, EventArgs.Empty)
    End Sub

    Private Sub ShowContents(sender As Object, e As EventArgs)
        Dim map As Map = m_app.Document.Map
        m_contents.BeginUpdate()
        m_contents.Items.Clear()
        For i As Integer = 0 To map.LayerCount - 1
            m_contents.Items.Add(map.Layer(i).Name)
        Next
        For i As Integer = 0 To map.StandaloneTableCount - 1
            m_contents.Items.Add(map.StandaloneTable(i).Name & " (table)")
        Next
        m_contents.EndUpdate()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Dim map As Map = m_app.Document.Map
        For i As Integer = 0 To map.LayerCount - 1
            Dim layer As IFeatureLayer = TryCast(map.Layer(i), IFeatureLayer)
            If layer IsNot Nothing AndAlso layer.FeatureClass IsNot Nothing Then WriteRows("Layer " & layer.Name, CType(layer.FeatureClass, ITable))
        Next
        For i As Integer = 0 To map.StandaloneTableCount - 1
            WriteRows("Table " & map.StandaloneTable(i).Name, map.StandaloneTable(i).Table)
        Next
        Console.Out.Flush()
    End Sub

    ''' <summary>The title line, a header of field names, then one tab-separated line per row.</summary>
    Private Shared Sub WriteRows(title As String, table As ITable)
        Dim columns As IEnumerable(Of Integer) = Enumerable.Range(0, table.Fields.FieldCount)
        Console.WriteLine(title)
        Console.WriteLine(String.Join(vbTab, columns.Select(Function(i) table.Fields.Field(i).Name)))
        Dim cursor As ICursor = table.Search(Nothing, False)
        Dim row As IRow = cursor.NextRow()
        While row IsNot Nothing
            Console.WriteLine(String.Join(vbTab, columns.Select(Function(i) FormatValue(row.Value(i)))))
            row = cursor.NextRow()
        End While
    End Sub

    ''' <summary>A curve as its end points, "(x y)-(x y)"; other values in the invariant culture.</summary>
    Private Shared Function FormatValue(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        If TypeOf value Is ICurve Then
            Dim curve As ICurve = CType(value, ICurve)
            If curve.IsEmpty Then Return ""
            Return FormatPoint(curve.FromPoint) & "-" & FormatPoint(curve.ToPoint)
        End If
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function FormatPoint(point As IPoint) As String
        Return String.Format(CultureInfo.InvariantCulture, "({0:F2} {1:F2})", point.X, point.Y)
    End Function
End Class
