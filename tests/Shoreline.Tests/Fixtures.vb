''' <summary>
''' Builds the maps the tests run on, through the ArcObjects stand-in's own API, and answers the
''' message boxes the forms show.
''' </summary>
Friend Module Fixtures
    Friend ReadOnly Utm As ISpatialReference = New ProjectedCoordinateSystem("NAD_1983_UTM_Zone_18N", New LinearUnit("Meter"))

    Friend Function Pt(ByVal x As Double, ByVal y As Double) As IPoint
        Dim p As IPoint = New ESRI.ArcGIS.Geometry.Point
        p.PutCoords(x, y)
        Return p
    End Function

    ''' <summary>A polyline through the x, y pairs given.</summary>
    Friend Function Poly(ByVal ParamArray xy() As Double) As IPolyline
        Dim polyline As New Polyline
        For i As Integer = 2 To xy.Length - 2 Step 2
            Dim segment As ILine = New ESRI.ArcGIS.Geometry.Line
            segment.PutCoords(Pt(xy(i - 2), xy(i - 1)), Pt(xy(i), xy(i + 1)))
            polyline.AddSegment(segment)
        Next
        Return polyline
    End Function

    ''' <summary>
    ''' A polyline feature layer in a workspace of its own. Fields are "Name:Type" with the
    ''' esriFieldType name after the prefix (Double, SmallInteger, String...); each row is the
    ''' shape followed by the field values.
    ''' </summary>
    Friend Function MakeLayer(ByVal name As String, ByVal spatialReference As ISpatialReference, ByVal fieldSpecs() As String, ByVal ParamArray rows()() As Object) As IFeatureLayer
        Dim shape As IFieldEdit = NewField("Shape", esriFieldType.esriFieldTypeGeometry)
        Dim geometryDef As IGeometryDefEdit = New GeometryDef
        geometryDef.GeometryType_2 = esriGeometryType.esriGeometryPolyline
        geometryDef.SpatialReference_2 = spatialReference
        shape.GeometryDef_2 = geometryDef
        Dim featureClass As IFeatureClass = NewWorkspace().CreateFeatureClass(name, NewFields(shape, fieldSpecs), Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        For Each row() As Object In rows
            Dim feature As IFeature = featureClass.CreateFeature()
            feature.Shape = row(0)
            For i As Integer = 1 To row.Length - 1
                feature.Value(i + 1) = row(i)
            Next
            feature.Store()
        Next
        Dim layer As IFeatureLayer = New FeatureLayer
        layer.FeatureClass = featureClass
        layer.Name = name
        Return layer
    End Function

    ''' <summary>An empty table in a workspace of its own, with fields as for MakeLayer.</summary>
    Friend Function MakeTable(ByVal name As String, ByVal ParamArray fieldSpecs() As String) As ITable
        Return NewWorkspace().CreateTable(name, NewFields(Nothing, fieldSpecs), Nothing, Nothing, "")
    End Function

    Private Function NewWorkspace() As IFeatureWorkspace
        Return New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory().OpenFromFile("memory-" & Guid.NewGuid().ToString(), 0)
    End Function

    Private Function NewFields(ByVal shape As IField, ByVal fieldSpecs() As String) As IFields
        Dim fields As IFieldsEdit = New Fields
        fields.AddField(NewField("OBJECTID", esriFieldType.esriFieldTypeOID))
        If shape IsNot Nothing Then fields.AddField(shape)
        For Each spec As String In fieldSpecs
            Dim parts() As String = spec.Split(":"c)
            fields.AddField(NewField(parts(0), [Enum].Parse(GetType(esriFieldType), "esriFieldType" & parts(1))))
        Next
        Return fields
    End Function

    Private Function NewField(ByVal name As String, ByVal type As esriFieldType) As IFieldEdit
        Dim field As IFieldEdit = New Field
        field.Name_2 = name
        field.Type_2 = type
        Return field
    End Function

    ''' <summary>Every feature of a layer or row of a table, in OID order.</summary>
    Friend Function Rows(ByVal table As ITable) As List(Of IRow)
        Dim result As New List(Of IRow)
        Dim cursor As ICursor = table.Search(Nothing, False)
        Dim row As IRow = cursor.NextRow
        While row IsNot Nothing
            result.Add(row)
            row = cursor.NextRow
        End While
        Return result
    End Function

    ''' <summary>The value of a named field of a row.</summary>
    Friend Function Value(ByVal row As IRow, ByVal fieldName As String) As Object
        Return row.Value(row.Fields.FindField(fieldName))
    End Function

    ''' <summary>
    ''' Runs the action and closes every message box it shows, returning their texts. A timer,
    ''' started first, reads and closes them while they wait for the user.
    ''' </summary>
    Friend Function Answering(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If form.GetType().Name.Contains("MessageBox") Then
                                           texts.Add(form.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(form))
                                           form.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return texts
    End Function
End Module

''' <summary>
''' The map the jobs run on, as the host builds it, and the steps a user takes through the
''' commands and their forms.
''' </summary>
Friend Module Jobs
    ' Date, distance north of the baseline, accuracy, bias, uncertainty.
    Friend ReadOnly Survey()() As Object = {New Object() {"1/1/1980", 100.0, 5.0, 0.0, 0.0}, _
        New Object() {"1/1/2000", 80.0, 3.0, 1.0, 0.5}, New Object() {"1/1/2010", 50.0, 1.5, 2.0, 1.0}}

    ''' <summary>Baseline features: the shape, then ID, Offshore and CastDir.</summary>
    Friend Function Baselines(ByVal spatialReference As ISpatialReference, ByVal ParamArray rows()() As Object) As IFeatureLayer
        Return MakeLayer("Baseline", spatialReference, {"ID:SmallInteger", "Offshore:SmallInteger", "CastDir:SmallInteger"}, rows)
    End Function

    ''' <summary>
    ''' Shorelines of survey rows: straight from x = -100 to 1100 at the row's distance, or the
    ''' row's own polyline.
    ''' </summary>
    Friend Function Shorelines(ByVal spatialReference As ISpatialReference, ByVal ParamArray rows()() As Object) As IFeatureLayer
        Return MakeLayer("Shorelines", spatialReference, {"Date_:String", "Accuracy:Double", "Bias:Double", "Uncertainty:Double"}, _
            rows.Select(Function(s) New Object() {If(TypeOf s(1) Is IPolyline, s(1), Poly(-100, s(1), 1100, s(1))), s(0), s(2), s(3), s(4)}).ToArray())
    End Function

    ''' <summary>
    ''' The host with the layers in its map: by default a baseline running west from (1000, 0) to
    ''' (0, 0), so that its right side is north, and the survey's shorelines.
    ''' </summary>
    Friend Function Host(Optional ByVal baseline As IFeatureLayer = Nothing, Optional ByVal shoreline As IFeatureLayer = Nothing) As ArcMap.MxApplication
        Dim app As New ArcMap.MxApplication
        app.Document.Map.AddLayer(If(baseline, Baselines(Utm, New Object() {Poly(1000, 0, 0, 0), 1, 0, 1})))
        app.Document.Map.AddLayer(If(shoreline, Shorelines(Utm, Survey)))
        Return app
    End Function

    ''' <summary>The settings Default Parameters saves, with the values the cast tests start from.</summary>
    Friend Sub SaveSettings(Optional ByVal spacing As Double = 250, Optional ByVal direction As String = "Right", Optional ByVal farthest As Boolean = False, _
    Optional ByVal onOff As Boolean = False, Optional ByVal dateField As String = "Date_")
        Shoreline.Globals.regutil.Write(spacing, 300, 40, direction, "255", 1, "Baseline", "Shorelines", dateField, "Accuracy", 4, False, farthest, "95", onOff)
    End Sub

    ''' <summary>Takes the named values out of the saved settings, as on a first run.</summary>
    Friend Sub ForgetSettings(ByVal ParamArray names() As String)
        ' Not closed: under Mono, closing a second handle to the key closes the settings' own.
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Shoreline", True)
        For Each name As String In names
            key.DeleteValue(name, False)
        Next
    End Sub

    ''' <summary>The named control of a form, wherever it sits.</summary>
    Friend Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>The open form of that type shown last.</summary>
    Friend Function OpenForm(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).Last()
    End Function

    ''' <summary>
    ''' Cast transects as a user does: the command's button, then the form filled in and OK.
    ''' Returns the messages shown. The cast needs the folder c:\temp.
    ''' </summary>
    Friend Function Cast(ByVal app As ArcMap.MxApplication, ByVal geodatabase As String, Optional ByVal name As String = "Transects", _
    Optional ByVal smoothed As Boolean = False, Optional ByVal flip As Boolean = False) As List(Of String)
        Dim command As New NormalCast
        command.OnCreate(app)
        Return Answering(Sub()
                             command.OnClick()
                             Dim form As ThemeNames = OpenForm(Of ThemeNames)()
                             Find(Of TextBox)(form, "txtPersonalDb").Text = geodatabase
                             Find(Of TextBox)(form, "txtTransectName").Text = name
                             Find(Of RadioButton)(form, "radioButtonTwoleggedCast").Checked = smoothed
                             Find(Of RadioButton)(form, "radioButtonSimpleCast").Checked = Not smoothed
                             Find(Of CheckBox)(form, "chkFlip").Checked = flip
                             Find(Of Button)(form, "buttonOk").PerformClick()
                         End Sub)
    End Function

    Friend Function LayerNames(ByVal app As ArcMap.MxApplication) As String()
        Dim map As Map = app.Document.Map
        Return Enumerable.Range(0, map.LayerCount).Select(Function(i) map.Layer(i).Name).Concat( _
            Enumerable.Range(0, map.StandaloneTableCount).Select(Function(i) map.StandaloneTable(i).Name)).ToArray()
    End Function

    Friend Function Layer(ByVal app As ArcMap.MxApplication, ByVal name As String) As ITable
        Return New MapUtility With {.CurrentMap = app.Document.Map}.FindFeatureLayerInMap(name).FeatureClass
    End Function

    Friend Function Table(ByVal app As ArcMap.MxApplication, ByVal name As String) As ITable
        Return New MapUtility With {.CurrentMap = app.Document.Map}.FindTableInMap(name)
    End Function

    ''' <summary>A transect's ends and azimuth as stored in its fields, to the centimetre.</summary>
    Friend Function Ends(ByVal transect As IRow) As Double()
        Return {"StartX", "StartY", "EndX", "EndY", "Azimuth"}.Select(Function(f) Math.Round(CDbl(Value(transect, f)), 2)).ToArray()
    End Function
End Module
