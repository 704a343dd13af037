Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Writes transects and their tables into a personal geodatabase. The tables are kept by the
''' ending of their names (_Intersect, _Distance, _Bias, _BiasInters), so InsertFeature can put
''' each row where it belongs. All inserts of one run go through one edit session.
''' </summary>
Public Class Geodbases
    Private m_workspace As IWorkspace
    Private m_featureClass As IFeatureClass
    Private m_table As ITable
    Private m_intersectTable As ITable
    Private m_distanceTable As ITable
    Private m_biasTable As ITable
    Private m_biasDistTable As ITable

    Public ReadOnly Property GeodbFeatureClass() As IFeatureClass
        Get
            Return m_featureClass
        End Get
    End Property

    ''' <summary>
    ''' The table made by the last CreateWorkspaceTable call.
    ''' </summary>
    Public ReadOnly Property GeodbTable() As ITable
        Get
            Return m_table
        End Get
    End Property

    Public ReadOnly Property DistanceTable() As ITable
        Get
            Return m_distanceTable
        End Get
    End Property

    Public ReadOnly Property BiasTable() As ITable
        Get
            Return m_biasTable
        End Get
    End Property

    Public ReadOnly Property BiasDistTable() As ITable
        Get
            Return m_biasDistTable
        End Get
    End Property

    Public Sub OpenAccessWorkspace(ByVal path As String)
        Dim factory As IWorkspaceFactory = New AccessWorkspaceFactory
        m_workspace = factory.OpenFromFile(path, 0)
    End Sub

    Public Function CreateGeometryDef(ByVal geometryType As esriGeometryType, ByVal gridCount As Integer, ByVal gridSize As Double, _
    ByVal avgNumPoints As Integer, ByVal hasM As Boolean, ByVal hasZ As Boolean, ByVal spatialReference As ISpatialReference) As IGeometryDef
        Dim geometryDef As IGeometryDefEdit = New GeometryDef
        geometryDef.GeometryType_2 = geometryType
        geometryDef.GridCount_2 = gridCount
        geometryDef.GridSize_2(0) = gridSize
        geometryDef.AvgNumPoints_2 = avgNumPoints
        geometryDef.HasM_2 = hasM
        geometryDef.HasZ_2 = hasZ
        geometryDef.SpatialReference_2 = spatialReference
        Return geometryDef
    End Function

    ''' <summary>
    ''' Creates the transect feature class, replacing one of the same name; a layer of the map that
    ''' shows the old one is taken out of the map. Returns False, after a message, on failure.
    ''' </summary>
    Public Function CreateWorkspaceFeatureClass(ByVal name As String, ByVal fieldNames As ArrayList, ByVal fieldProperties As ArrayList, _
    ByVal featureType As esriFeatureType, ByVal geometryType As esriGeometryType, ByVal map As IMap, ByVal clsid As UID, ByVal configKeyword As String) As Boolean
        Dim i As Integer
        Dim dataset As IDataset
        Try
            For i = map.LayerCount - 1 To 0 Step -1
                If TypeOf map.Layer(i) Is IFeatureLayer Then
                    dataset = CType(map.Layer(i), IFeatureLayer).FeatureClass
                    If Not dataset Is Nothing AndAlso dataset.Workspace Is m_workspace AndAlso UCase(dataset.Name) = UCase(name) Then
                        map.DeleteLayer(map.Layer(i))
                    End If
                End If
            Next
            DeleteDataset(name, esriDatasetType.esriDTFeatureClass)
            m_featureClass = CType(m_workspace, IFeatureWorkspace).CreateFeatureClass(name, CreateFields(fieldNames, fieldProperties), clsid, Nothing, featureType, "Shape", configKeyword)
            Return True
        Catch ex As Exception
            MsgBox("Feature class " & name & " could not be created: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a table, replacing one of the same name, and keeps it by the ending of its name.
    ''' Returns False, after a message, on failure.
    ''' </summary>
    Public Function CreateWorkspaceTable(ByVal name As String, ByVal fieldNames As ArrayList, ByVal fieldProperties As ArrayList, _
    ByVal clsid As UID, ByVal configKeyword As String) As Boolean
        Try
            DeleteDataset(name, esriDatasetType.esriDTTable)
            m_table = CType(m_workspace, IFeatureWorkspace).CreateTable(name, CreateFields(fieldNames, fieldProperties), clsid, Nothing, configKeyword)
            If name.EndsWith("_Intersect") Then m_intersectTable = m_table
            If name.EndsWith("_Distance") Then m_distanceTable = m_table
            If name.EndsWith("_Bias") Then m_biasTable = m_table
            If name.EndsWith("_BiasInters") Then m_biasDistTable = m_table
            Return True
        Catch ex As Exception
            MsgBox("Table " & name & " could not be created: " & ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one transect from the hash that DSASUtility.SetTransectFieldValues filled: its key is
    ''' the transect and its value the transect fields' values, then the baseline id and the lists
    ''' of shoreline ids, distances, X and Y of the crossings. A new feature is inserted when
    ''' inFeature is Nothing, otherwise inFeature takes the values. Its OID is the TransectId of the
    ''' _Intersect rows (one a crossing), the _Distance row and, with a bias field, the _Bias row
    ''' and the _BiasInters rows.
    ''' </summary>
    Public Sub InsertFeature(ByVal inFeature As IFeature, ByVal transectFieldNames As ArrayList, ByVal intersectFieldNames As ArrayList, _
    ByVal transectHash As Hashtable, ByVal biasValues As ArrayList, ByVal biasFieldIndex As Integer, ByVal uncFieldIndex As Integer, _
    ByVal distanceValues As ArrayList, ByVal biasDistanceValues As ArrayList)
        Dim entry As DictionaryEntry
        Dim values As ArrayList
        Dim transectId As Integer
        Dim n As Integer = transectFieldNames.Count
        Dim k As Integer
        Dim row As ArrayList

        For Each entry In transectHash
            values = entry.Value
            If inFeature Is Nothing Then
                Dim buffer As IFeatureBuffer = m_featureClass.CreateFeatureBuffer
                buffer.Shape = entry.Key
                SetValues(buffer, transectFieldNames, values)
                Dim featureCursor As IFeatureCursor = m_featureClass.Insert(True)
                transectId = featureCursor.InsertFeature(buffer)
                featureCursor.Flush()
            Else
                SetValues(inFeature, transectFieldNames, values)
                inFeature.Store()
                transectId = inFeature.OID
            End If

            For k = 0 To values(n + 1).Count - 1
                InsertRow(m_intersectTable, New Object() {transectId, values(n), values(n + 1)(k), values(n + 2)(k), values(n + 3)(k), values(n + 4)(k)}, intersectFieldNames)
            Next

            InsertRow(m_distanceTable, New Object() {transectId, distanceValues(0), String.Join(",", CType(distanceValues(1), ArrayList).ToArray()), _
                      distanceValues(2), distanceValues(3), distanceValues(4), distanceValues(5)})

            If biasFieldIndex <> -1 Then
                row = New ArrayList(biasValues)
                row.Insert(0, transectId)
                InsertRow(m_biasTable, row)
                For k = 0 To biasDistanceValues(0).Count - 1
                    row = New ArrayList From {transectId, biasDistanceValues(0)(k), biasDistanceValues(1)(k)}
                    If uncFieldIndex <> -1 Then
                        row.Add(biasDistanceValues(2)(k))
                        row.Add(biasDistanceValues(3)(k))
                    End If
                    InsertRow(m_biasDistTable, row)
                Next
            End If
        Next
    End Sub

    Public Sub StartTransaction()
        Dim workspaceEdit As IWorkspaceEdit = CType(m_workspace, IWorkspaceEdit)
        workspaceEdit.StartEditing(False)
        workspaceEdit.StartEditOperation()
    End Sub

    Public Sub StopTransaction()
        Dim workspaceEdit As IWorkspaceEdit = CType(m_workspace, IWorkspaceEdit)
        workspaceEdit.StopEditOperation()
        workspaceEdit.StopEditing(True)
    End Sub

    ''' <summary>
    ''' Undoes the edit session's changes; does nothing when no session is open.
    ''' </summary>
    Public Sub AbortTransaction()
        If m_workspace Is Nothing Then Exit Sub
        Dim workspaceEdit As IWorkspaceEdit = CType(m_workspace, IWorkspaceEdit)
        If workspaceEdit.IsBeingEdited Then
            workspaceEdit.AbortEditOperation()
            workspaceEdit.StopEditing(False)
        End If
    End Sub

    Private Sub DeleteDataset(ByVal name As String, ByVal datasetType As esriDatasetType)
        Dim dataset As IDataset
        If CType(m_workspace, IWorkspace2).NameExists(datasetType, name) Then
            If datasetType = esriDatasetType.esriDTFeatureClass Then
                dataset = CType(m_workspace, IFeatureWorkspace).OpenFeatureClass(name)
            Else
                dataset = CType(m_workspace, IFeatureWorkspace).OpenTable(name)
            End If
            dataset.Delete()
        End If
    End Sub

    ''' <summary>
    ''' The OID and shape fields come first in the property lists and have no entry in the name
    ''' list; properties past the last name are left out.
    ''' </summary>
    Private Function CreateFields(ByVal fieldNames As ArrayList, ByVal fieldProperties As ArrayList) As IFields
        Dim fields As IFieldsEdit = New Fields
        Dim field As IFieldEdit
        Dim properties As ArrayList
        Dim nameIndex As Integer = 0

        For Each properties In fieldProperties
            field = New Field
            If properties(1) = esriFieldType.esriFieldTypeOID Then
                field.Name_2 = "OBJECTID"
            ElseIf properties(1) = esriFieldType.esriFieldTypeGeometry Then
                field.Name_2 = "Shape"
            ElseIf nameIndex < fieldNames.Count Then
                field.Name_2 = fieldNames(nameIndex)
                nameIndex += 1
            Else
                Exit For
            End If
            If properties(0) <> "" Then field.AliasName_2 = properties(0)
            field.Type_2 = properties(1)
            field.GeometryDef_2 = properties(2)
            field.Length_2 = properties(3)
            field.Precision_2 = properties(4)
            field.Scale_2 = properties(5)
            fields.AddField(field)
        Next
        Return fields
    End Function

    Private Sub SetValues(ByVal row As IRowBuffer, ByVal fieldNames As ArrayList, ByVal values As ArrayList)
        Dim i As Integer
        For i = 0 To fieldNames.Count - 1
            row.Value(row.Fields.FindField(fieldNames(i))) = values(i)
        Next
    End Sub

    ''' <summary>
    ''' Inserts a row whose values follow the table's fields after the OID, or the named fields.
    ''' </summary>
    Private Sub InsertRow(ByVal table As ITable, ByVal values As IList, Optional ByVal fieldNames As ArrayList = Nothing)
        Dim buffer As IRowBuffer = table.CreateRowBuffer
        Dim i As Integer
        For i = 0 To values.Count - 1
            If fieldNames Is Nothing Then
                buffer.Value(i + 1) = values(i)
            Else
                buffer.Value(table.FindField(fieldNames(i))) = values(i)
            End If
        Next
        Dim cursor As ICursor = table.Insert(True)
        cursor.InsertRow(buffer)
        cursor.Flush()
    End Sub
End Class
