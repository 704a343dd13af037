' Stand-in host for ArcMap written for this project: opens a polyline shapefile as a feature
' layer, through the ArcObjects stand-in's own workspace, fields and features.

Imports System.IO
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports DbfField = NetTopologySuite.IO.Esri.Dbf.Fields.DbfField
Imports DbfType = NetTopologySuite.IO.Esri.Dbf.DbfType
Imports Shapefile = NetTopologySuite.IO.Esri.Shapefile
Imports ShapeType = NetTopologySuite.IO.Esri.ShapeType

''' <summary>Reads shapefiles into feature classes of the workspace named by their folder.</summary>
Public Module Shapefiles
    ''' <summary>
    ''' A layer named after the file, showing its polylines and attributes in a feature class of the
    ''' same name; a file loaded before gives the feature class it was loaded into.
    ''' </summary>
    Public Function Load(path As String) As IFeatureLayer
        path = System.IO.Path.GetFullPath(path)
        Dim name As String = System.IO.Path.GetFileNameWithoutExtension(path)
        Dim workspace As IFeatureWorkspace = CType(New AccessWorkspaceFactory().OpenFromFile(System.IO.Path.GetDirectoryName(path), 0), IFeatureWorkspace)
        If CType(workspace, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, name) Then
            Return New FeatureLayer With {.FeatureClass = workspace.OpenFeatureClass(name), .Name = name}
        End If
        Using reader = Shapefile.OpenRead(path)
            If reader.ShapeType <> ShapeType.PolyLine AndAlso reader.ShapeType <> ShapeType.PolyLineM AndAlso reader.ShapeType <> ShapeType.PolyLineZM Then
                Throw New NotSupportedException(path & " holds " & reader.ShapeType.ToString() & " shapes; only polylines can be loaded.")
            End If
            Dim featureClass As IFeatureClass = workspace.CreateFeatureClass(name, MakeFields(reader.Fields, ReadProjection(path)), Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
            While reader.Read()
                Dim feature As IFeature = featureClass.CreateFeature()
                feature.Shape = MakePolyline(reader.Geometry)
                For i As Integer = 0 To reader.Fields.Count - 1
                    Dim value As Object = reader.Fields(i).Value
                    If value Is Nothing OrElse TypeOf value Is String AndAlso CStr(value).Trim() = "" Then value = DBNull.Value
                    feature.Value(i + 2) = value
                Next
                feature.Store()
            End While
            Return New FeatureLayer With {.FeatureClass = featureClass, .Name = name}
        End Using
    End Function

    ''' <summary>OBJECTID, then Shape, then one field for each dbf field.</summary>
    Private Function MakeFields(dbfFields As IReadOnlyList(Of DbfField), spatialReference As ISpatialReference) As IFields
        Dim fields As IFieldsEdit = CType(New Fields(), IFieldsEdit)
        fields.AddField(MakeField("OBJECTID", esriFieldType.esriFieldTypeOID))
        Dim geometryDef As IGeometryDefEdit = CType(New GeometryDef(), IGeometryDefEdit)
        geometryDef.GeometryType_2 = esriGeometryType.esriGeometryPolyline
        geometryDef.SpatialReference_2 = spatialReference
        Dim shape As IFieldEdit = MakeField("Shape", esriFieldType.esriFieldTypeGeometry)
        shape.GeometryDef_2 = CType(geometryDef, IGeometryDef)
        fields.AddField(shape)
        For Each source As DbfField In dbfFields
            Dim field As IFieldEdit = MakeField(source.Name, FieldTypeOf(source))
            If source.FieldType = DbfType.Character Then field.Length_2 = source.Length
            fields.AddField(field)
        Next
        Return fields
    End Function

    Private Function MakeField(name As String, type As esriFieldType) As IFieldEdit
        Dim field As IFieldEdit = CType(New Field(), IFieldEdit)
        field.Name_2 = name
        field.Type_2 = type
        Return field
    End Function

    ''' <summary>Whole numbers of up to 4 digits are small integers, of up to 9 integers; other
    ''' numbers are doubles, dates dates, and characters and logicals strings.</summary>
    Private Function FieldTypeOf(source As DbfField) As esriFieldType
        If source.FieldType = DbfType.Date Then Return esriFieldType.esriFieldTypeDate
        If source.FieldType <> DbfType.Numeric AndAlso source.FieldType <> DbfType.Float Then Return esriFieldType.esriFieldTypeString
        If source.NumericScale > 0 OrElse source.Length > 9 Then Return esriFieldType.esriFieldTypeDouble
        Return If(source.Length <= 4, esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger)
    End Function

    ''' <summary>
    ''' The spatial reference in the .prj beside the file: a projected one with the linear unit of
    ''' its last UNIT, a geographic one, or an unknown one when there is no .prj.
    ''' </summary>
    Private Function ReadProjection(shpPath As String) As ISpatialReference
        Dim prjPath As String = System.IO.Path.ChangeExtension(shpPath, ".prj")
        Dim text As String = If(File.Exists(prjPath), File.ReadAllText(prjPath).Trim(), "")
        Dim match As Match = Regex.Match(text, "^PROJCS\[""([^""]*)""")
        If match.Success Then
            Dim units As MatchCollection = Regex.Matches(text, "UNIT\[""([^""]*)""")
            Dim unitName As String = If(units.Count > 0, units(units.Count - 1).Groups(1).Value, "Meter")
            Return New ProjectedCoordinateSystem(match.Groups(1).Value, New LinearUnit(unitName))
        End If
        match = Regex.Match(text, "^GEOGCS\[""([^""]*)""")
        If match.Success Then Return New GeographicCoordinateSystem(match.Groups(1).Value)
        Return New UnknownCoordinateSystem()
    End Function

    ''' <summary>A polyline with one path for each line string, joined where they meet.</summary>
    Private Function MakePolyline(geometry As NetTopologySuite.Geometries.Geometry) As IPolyline
        Dim polyline As New Polyline
        Dim segments As ISegmentCollection = polyline
        For g As Integer = 0 To If(geometry Is Nothing, 0, geometry.NumGeometries) - 1
            Dim coordinates = geometry.GetGeometryN(g).Coordinates
            For i As Integer = 1 To coordinates.Length - 1
                Dim line As New Line
                line.PutCoords(MakePoint(coordinates(i - 1)), MakePoint(coordinates(i)))
                segments.AddSegment(line)
            Next
        Next
        Return polyline
    End Function

    Private Function MakePoint(coordinate As NetTopologySuite.Geometries.Coordinate) As IPoint
        Dim point As New ESRI.ArcGIS.Geometry.Point
        point.PutCoords(coordinate.X, coordinate.Y)
        Return point
    End Function
End Module
