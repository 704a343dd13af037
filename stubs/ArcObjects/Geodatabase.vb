' Stand-in for ArcObjects' Geodatabase and DataSourcesGDB libraries, written for this project from
' how its code calls them. A workspace keeps its tables and feature classes in memory for the run,
' one workspace per path. Rows are copied out by cursors and back in by Store and inserts, values
' are converted to their field's type, and an edit session's changes are undone unless it is
' saved.

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeRaster = 9
        esriFieldTypeGUID = 10
        esriFieldTypeGlobalID = 11
        esriFieldTypeXML = 12
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
    End Enum

    Public Enum esriDatasetType
        esriDTFeatureClass = 5
        esriDTTable = 10
    End Enum

#Region "Interfaces"
    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property AliasName As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Length As Integer
        ReadOnly Property GeometryDef As IGeometryDef
    End Interface

    Public Interface IFieldEdit
        Inherits IField
        WriteOnly Property Name_2 As String
        WriteOnly Property AliasName_2 As String
        WriteOnly Property Type_2 As esriFieldType
        WriteOnly Property Length_2 As Integer
        WriteOnly Property Precision_2 As Integer
        WriteOnly Property Scale_2 As Integer
        WriteOnly Property GeometryDef_2 As IGeometryDef
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal index As Integer) As IField
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Inherits IFields
        Sub AddField(ByVal field As IField)
    End Interface

    Public Interface IGeometryDef
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        Inherits IGeometryDef
        WriteOnly Property GeometryType_2 As esriGeometryType
        WriteOnly Property GridCount_2 As Integer
        WriteOnly Property GridSize_2(ByVal index As Integer) As Double
        WriteOnly Property AvgNumPoints_2 As Integer
        WriteOnly Property HasM_2 As Boolean
        WriteOnly Property HasZ_2 As Boolean
        WriteOnly Property SpatialReference_2 As ISpatialReference
    End Interface

    Public Interface IQueryFilter
    End Interface

    Public Interface IRowBuffer
        Property Value(ByVal index As Integer) As Object
        ReadOnly Property Fields As IFields
    End Interface

    Public Interface IRow
        Inherits IRowBuffer
        ReadOnly Property OID As Integer
        ReadOnly Property Table As ITable
        Sub Store()
    End Interface

    Public Interface IFeatureBuffer
        Inherits IRowBuffer
        Property Shape As IGeometry
    End Interface

    Public Interface IFeature
        Inherits IRow
        Property Shape As IGeometry
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
        Function InsertRow(ByVal buffer As IRowBuffer) As Object
        Sub Flush()
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object
        Sub Flush()
    End Interface

    Public Interface IClass
        ReadOnly Property Fields As IFields
        ReadOnly Property HasOID As Boolean
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface ITable
        Inherits IClass
        Function CreateRowBuffer() As IRowBuffer
        Function Insert(ByVal useBuffering As Boolean) As ICursor
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As ICursor
    End Interface

    Public Interface IFeatureClass
        Inherits IClass
        ReadOnly Property AliasName As String
        ReadOnly Property ShapeType As esriGeometryType
        ReadOnly Property ShapeFieldName As String
        Function FeatureCount(ByVal filter As IQueryFilter) As Integer
        Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
        Function CreateFeature() As IFeature
        Function CreateFeatureBuffer() As IFeatureBuffer
        Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        Sub Add(ByVal OID As Integer)
        Sub Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean, ByRef cursor As ICursor)
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName As String
    End Interface

    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property Workspace As IWorkspace
        Sub Delete()
    End Interface

    Public Interface IFeatureWorkspace
        Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass
        Function CreateTable(ByVal name As String, ByVal fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal configKeyword As String) As ITable
        Function OpenFeatureClass(ByVal name As String) As IFeatureClass
        Function OpenTable(ByVal name As String) As ITable
    End Interface

    Public Interface IWorkspace2
        ReadOnly Property NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(ByVal withUndoRedo As Boolean)
        Sub StopEditing(ByVal saveEdits As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Sub AbortEditOperation()
        Function IsBeingEdited() As Boolean
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
    End Interface
#End Region

#Region "Fields"
    Public Class Field
        Implements IFieldEdit
        Private m_name As String
        Private m_alias As String
        Private m_type As esriFieldType
        Private m_length As Integer
        Private m_precision As Integer
        Private m_scale As Integer
        Private m_geometryDef As IGeometryDef

        Public ReadOnly Property Name As String Implements IField.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property AliasName As String Implements IField.AliasName
            Get
                Return If(m_alias, m_name)
            End Get
        End Property

        Public ReadOnly Property Type As esriFieldType Implements IField.Type
            Get
                Return m_type
            End Get
        End Property

        Public ReadOnly Property Length As Integer Implements IField.Length
            Get
                Return m_length
            End Get
        End Property

        Public ReadOnly Property GeometryDef As IGeometryDef Implements IField.GeometryDef
            Get
                Return m_geometryDef
            End Get
        End Property

        Public WriteOnly Property Name_2 As String Implements IFieldEdit.Name_2
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

        Public WriteOnly Property AliasName_2 As String Implements IFieldEdit.AliasName_2
            Set(ByVal value As String)
                m_alias = value
            End Set
        End Property

        Public WriteOnly Property Type_2 As esriFieldType Implements IFieldEdit.Type_2
            Set(ByVal value As esriFieldType)
                m_type = value
            End Set
        End Property

        Public WriteOnly Property Length_2 As Integer Implements IFieldEdit.Length_2
            Set(ByVal value As Integer)
                m_length = value
            End Set
        End Property

        Public WriteOnly Property Precision_2 As Integer Implements IFieldEdit.Precision_2
            Set(ByVal value As Integer)
                m_precision = value
            End Set
        End Property

        Public WriteOnly Property Scale_2 As Integer Implements IFieldEdit.Scale_2
            Set(ByVal value As Integer)
                m_scale = value
            End Set
        End Property

        Public WriteOnly Property GeometryDef_2 As IGeometryDef Implements IFieldEdit.GeometryDef_2
            Set(ByVal value As IGeometryDef)
                m_geometryDef = value
            End Set
        End Property

        ''' <summary>The value converted to this field's type, as the database stores it.</summary>
        Friend Function Convert(ByVal value As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            Select Case m_type
                Case esriFieldType.esriFieldTypeSmallInteger
                    Return CShort(value)
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID
                    Return CInt(value)
                Case esriFieldType.esriFieldTypeSingle
                    Return CSng(value)
                Case esriFieldType.esriFieldTypeDouble
                    Return CDbl(value)
                Case esriFieldType.esriFieldTypeString
                    Dim text As String = CStr(value)
                    If m_length > 0 And text.Length > m_length Then
                        Throw New COMException("The value is too long for field " & m_name & ".")
                    End If
                    Return text
                Case esriFieldType.esriFieldTypeDate
                    Return CDate(value)
                Case Else
                    Return value
            End Select
        End Function
    End Class

    Public Class Fields
        Implements IFieldsEdit
        Private ReadOnly m_fields As New List(Of IField)

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return m_fields.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return m_fields(index)
            End Get
        End Property

        ''' <summary>The index of the field with that name in any case, or -1.</summary>
        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return m_fields.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddField(ByVal field As IField) Implements IFieldsEdit.AddField
            m_fields.Add(field)
        End Sub
    End Class

    Public Class GeometryDef
        Implements IGeometryDefEdit
        Private m_geometryType As esriGeometryType
        Private m_spatialReference As ISpatialReference
        ''' <summary>
        ''' The grid, point-count, M and Z settings are stored but never read, so features keep only
        ''' X and Y. In ArcObjects, HasZ and HasM make the class store Z and M values.
        ''' </summary>
        Private m_gridCount As Integer
        Private m_gridSizes As New Dictionary(Of Integer, Double)
        Private m_avgNumPoints As Integer
        Private m_hasM As Boolean
        Private m_hasZ As Boolean

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometryDef.GeometryType
            Get
                Return m_geometryType
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeometryDef.SpatialReference
            Get
                Return m_spatialReference
            End Get
        End Property

        Public WriteOnly Property GeometryType_2 As esriGeometryType Implements IGeometryDefEdit.GeometryType_2
            Set(ByVal value As esriGeometryType)
                m_geometryType = value
            End Set
        End Property

        Public WriteOnly Property GridCount_2 As Integer Implements IGeometryDefEdit.GridCount_2
            Set(ByVal value As Integer)
                m_gridCount = value
            End Set
        End Property

        Public WriteOnly Property GridSize_2(ByVal index As Integer) As Double Implements IGeometryDefEdit.GridSize_2
            Set(ByVal value As Double)
                m_gridSizes(index) = value
            End Set
        End Property

        Public WriteOnly Property AvgNumPoints_2 As Integer Implements IGeometryDefEdit.AvgNumPoints_2
            Set(ByVal value As Integer)
                m_avgNumPoints = value
            End Set
        End Property

        Public WriteOnly Property HasM_2 As Boolean Implements IGeometryDefEdit.HasM_2
            Set(ByVal value As Boolean)
                m_hasM = value
            End Set
        End Property

        Public WriteOnly Property HasZ_2 As Boolean Implements IGeometryDefEdit.HasZ_2
            Set(ByVal value As Boolean)
                m_hasZ = value
            End Set
        End Property

        Public WriteOnly Property SpatialReference_2 As ISpatialReference Implements IGeometryDefEdit.SpatialReference_2
            Set(ByVal value As ISpatialReference)
                m_spatialReference = value
            End Set
        End Property
    End Class
#End Region

#Region "Rows and cursors"
    ''' <summary>
    ''' A row or feature as handed out by a cursor or made as a buffer: its own copy of the values,
    ''' written back to the table by Store.
    ''' </summary>
    Public Class Row
        Implements IFeature, IFeatureBuffer
        Private ReadOnly m_table As Table
        Friend m_oid As Integer
        Friend ReadOnly m_values As Object()

        Friend Sub New(ByVal table As Table, ByVal oid As Integer, ByVal values As Object())
            m_table = table
            m_oid = oid
            m_values = values
        End Sub

        Public Property Value(ByVal index As Integer) As Object Implements IRowBuffer.Value
            Get
                Return m_values(index)
            End Get
            Set(ByVal value As Object)
                If m_table.m_fields.Field(index).Type = esriFieldType.esriFieldTypeOID Then
                    Throw New COMException("The object identifier cannot be changed.")
                End If
                m_values(index) = CType(m_table.m_fields.Field(index), Field).Convert(value)
            End Set
        End Property

        Public ReadOnly Property Fields As IFields Implements IRowBuffer.Fields
            Get
                Return m_table.m_fields
            End Get
        End Property

        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return m_oid
            End Get
        End Property

        Public ReadOnly Property Table As ITable Implements IRow.Table
            Get
                Return m_table
            End Get
        End Property

        Public Property Shape As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
            Get
                Return m_values(m_table.ShapeIndex)
            End Get
            Set(ByVal value As IGeometry)
                m_values(m_table.ShapeIndex) = value
            End Set
        End Property

        Public Sub Store() Implements IRow.Store
            m_table.Write(m_oid, m_values)
        End Sub
    End Class

    ''' <summary>
    ''' A search cursor over the rows present when it was opened, in OID order, or an insert
    ''' cursor that adds buffers as new rows.
    ''' </summary>
    Public Class Cursor
        Implements ICursor, IFeatureCursor
        Private ReadOnly m_table As Table
        Private ReadOnly m_oids As Queue(Of Integer)

        Friend Sub New(ByVal table As Table, ByVal oids As IEnumerable(Of Integer))
            m_table = table
            If oids IsNot Nothing Then m_oids = New Queue(Of Integer)(oids.OrderBy(Function(oid) oid))
        End Sub

        ''' <summary>
        ''' The recycling flag is ignored, and each call builds a new row holding its own copy of
        ''' the values. In ArcObjects, a recycling cursor hands back the same row object every time.
        ''' </summary>
        Public Function NextRow() As IRow Implements ICursor.NextRow
            Do While m_oids.Count > 0
                Dim oid As Integer = m_oids.Dequeue()
                If m_table.m_rows.ContainsKey(oid) Then Return New Row(m_table, oid, m_table.CopyValues(m_table.m_rows(oid)))
            Loop
            Return Nothing
        End Function

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return NextRow()
        End Function

        Public Function InsertRow(ByVal buffer As IRowBuffer) As Object Implements ICursor.InsertRow
            Return m_table.Write(-1, CType(buffer, Row).m_values)
        End Function

        Public Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            Return InsertRow(buffer)
        End Function

        ''' <summary>
        ''' Does nothing, because InsertRow has already written each row and the buffering flag
        ''' given to Insert is ignored. An ArcObjects buffered insert cursor writes its pending rows
        ''' here.
        ''' </summary>
        Public Sub Flush() Implements ICursor.Flush, IFeatureCursor.Flush
        End Sub
    End Class

    Public Class SelectionSet
        Implements ISelectionSet
        Private ReadOnly m_table As Table
        Private ReadOnly m_oids As New HashSet(Of Integer)

        Friend Sub New(ByVal table As Table)
            m_table = table
        End Sub

        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return m_oids.Where(Function(oid) m_table.m_rows.ContainsKey(oid)).Count()
            End Get
        End Property

        Public Sub Add(ByVal OID As Integer) Implements ISelectionSet.Add
            m_oids.Add(OID)
        End Sub

        Public Sub Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet.Search
            ' The filter is ignored, so the cursor walks every selected OID that still has a row,
            ' in OID order.
            cursor = New Cursor(m_table, m_oids.ToList())
        End Sub
    End Class
#End Region

#Region "Tables and workspaces"
    Public Class Table
        Implements ITable, IDataset
        Private ReadOnly m_name As String
        Private ReadOnly m_workspace As Workspace
        Friend ReadOnly m_fields As IFields
        Friend m_rows As New SortedDictionary(Of Integer, Object())
        Private m_nextOid As Integer = 1

        ' The indexes of the OID and shape fields, or -1.
        Private ReadOnly OidIndex As Integer
        Friend ReadOnly ShapeIndex As Integer

        Friend Sub New(ByVal workspace As Workspace, ByVal name As String, ByVal fields As IFields)
            m_workspace = workspace
            m_name = name
            m_fields = fields
            OidIndex = IndexOfType(esriFieldType.esriFieldTypeOID)
            ShapeIndex = IndexOfType(esriFieldType.esriFieldTypeGeometry)
        End Sub

        Private Function IndexOfType(ByVal type As esriFieldType) As Integer
            For i As Integer = 0 To m_fields.FieldCount - 1
                If m_fields.Field(i).Type = type Then Return i
            Next
            Return -1
        End Function

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_workspace
            End Get
        End Property

        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Return m_fields
            End Get
        End Property

        Public ReadOnly Property HasOID As Boolean Implements IClass.HasOID
            Get
                Return OidIndex >= 0
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements IClass.FindField
            Return m_fields.FindField(name)
        End Function

        Public Sub Delete() Implements IDataset.Delete
            m_workspace.m_datasets.Remove(m_name)
            m_rows.Clear()
        End Sub

        Public Function CreateRowBuffer() As IRowBuffer Implements ITable.CreateRowBuffer
            Return NewRow()
        End Function

        Public Function Insert(ByVal useBuffering As Boolean) As ICursor Implements ITable.Insert
            Return New Cursor(Me, Nothing)
        End Function

        Public Function SearchRows(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As ICursor Implements ITable.Search
            ' The filter is ignored, so every row present when the cursor opens is returned.
            ' ArcObjects returns only the rows that match the query filter's where clause.
            Return New Cursor(Me, m_rows.Keys.ToList())
        End Function

        Friend Function NewRow() As Row
            Dim values(m_fields.FieldCount - 1) As Object
            For i As Integer = 0 To values.Length - 1
                values(i) = DBNull.Value
            Next
            Return New Row(Me, -1, values)
        End Function

        ''' <summary>Stores a copy of the values under the OID, or under a new OID for -1.</summary>
        Friend Function Write(ByVal oid As Integer, ByVal values As Object()) As Integer
            If Not m_workspace.m_datasets.ContainsValue(Me) Then Throw New COMException("The table " & m_name & " was deleted.")
            If oid = -1 Then
                oid = m_nextOid
                m_nextOid += 1
            End If
            Dim stored As Object() = CopyValues(values)
            If OidIndex >= 0 Then stored(OidIndex) = oid
            m_rows(oid) = stored
            Return oid
        End Function

        Friend Function CopyValues(ByVal values As Object()) As Object()
            Dim result As Object() = CType(values.Clone(), Object())
            Dim shape As Integer = ShapeIndex
            If shape >= 0 AndAlso TypeOf result(shape) Is Polyline Then result(shape) = CType(result(shape), Polyline).Clone()
            Return result
        End Function
    End Class

    Public Class FeatureClass
        Inherits Table
        Implements IFeatureClass

        Friend Sub New(ByVal workspace As Workspace, ByVal name As String, ByVal fields As IFields)
            MyBase.New(workspace, name, fields)
        End Sub

        Public ReadOnly Property AliasName As String Implements IFeatureClass.AliasName
            Get
                Return Name
            End Get
        End Property

        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return m_fields.Field(ShapeIndex).GeometryDef.GeometryType
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return m_fields.Field(ShapeIndex).Name
            End Get
        End Property

        Public Function FeatureCount(ByVal filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            ' The filter is ignored, so the count is always every row in the class. ArcObjects
            ' counts only the features that match the filter.
            Return m_rows.Count
        End Function

        Public Function Search(ByVal filter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return SearchRows(filter, recycling)
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Dim feature As Row = NewRow()
            feature.m_oid = Write(-1, feature.m_values)
            Return feature
        End Function

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return NewRow()
        End Function

        Public Function InsertFeatures(ByVal useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Return Insert(useBuffering)
        End Function
    End Class

    ''' <summary>
    ''' A geodatabase held in memory. An edit session keeps a copy of every table's rows, and so
    ''' does each edit operation, to put back when it is not saved.
    ''' </summary>
    Public Class Workspace
        Implements IWorkspace, IFeatureWorkspace, IWorkspace2, IWorkspaceEdit
        Private ReadOnly m_path As String
        Friend ReadOnly m_datasets As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
        Private m_sessionCopy As Dictionary(Of Table, SortedDictionary(Of Integer, Object()))
        Private m_operationCopy As Dictionary(Of Table, SortedDictionary(Of Integer, Object()))

        Friend Sub New(ByVal path As String)
            m_path = path
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return m_path
            End Get
        End Property

        Public Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            ' The CLSIDs, feature type, config keyword and shape field name are all ignored. The
            ' shape field is taken to be the first geometry field, whereas ArcObjects uses the
            ' shape field name it is given.
            Return Add(New FeatureClass(Me, name, fields))
        End Function

        Public Function CreateTable(ByVal name As String, ByVal fields As IFields, ByVal CLSID As ESRI.ArcGIS.esriSystem.UID, ByVal EXTCLSID As ESRI.ArcGIS.esriSystem.UID, ByVal configKeyword As String) As ITable Implements IFeatureWorkspace.CreateTable
            Return Add(New Table(Me, name, fields))
        End Function

        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return CType(Open(name), IFeatureClass)
        End Function

        Public Function OpenTable(ByVal name As String) As ITable Implements IFeatureWorkspace.OpenTable
            Return Open(name)
        End Function

        Public ReadOnly Property NameExists(ByVal type As esriDatasetType, ByVal name As String) As Boolean Implements IWorkspace2.NameExists
            Get
                Return m_datasets.ContainsKey(name) AndAlso (TypeOf m_datasets(name) Is FeatureClass) = (type = esriDatasetType.esriDTFeatureClass)
            End Get
        End Property

        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            If m_sessionCopy IsNot Nothing Then Throw New COMException("The workspace is already being edited.")
            m_sessionCopy = CopyRows()
        End Sub

        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            If m_sessionCopy Is Nothing Then Throw New COMException("The workspace is not being edited.")
            If Not saveEdits Then PutBack(m_sessionCopy)
            m_sessionCopy = Nothing
            m_operationCopy = Nothing
        End Sub

        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
            If m_sessionCopy Is Nothing Then Throw New COMException("The workspace is not being edited.")
            m_operationCopy = CopyRows()
        End Sub

        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
            m_operationCopy = Nothing
        End Sub

        Public Sub AbortEditOperation() Implements IWorkspaceEdit.AbortEditOperation
            If m_operationCopy IsNot Nothing Then PutBack(m_operationCopy)
            m_operationCopy = Nothing
        End Sub

        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return m_sessionCopy IsNot Nothing
        End Function

        Private Function Add(ByVal dataset As Table) As Table
            If m_datasets.ContainsKey(dataset.Name) Then Throw New COMException("A dataset named " & dataset.Name & " already exists.")
            m_datasets.Add(dataset.Name, dataset)
            Return dataset
        End Function

        Private Function Open(ByVal name As String) As Table
            If Not m_datasets.ContainsKey(name) Then Throw New COMException("The dataset " & name & " was not found.")
            Return m_datasets(name)
        End Function

        Private Function CopyRows() As Dictionary(Of Table, SortedDictionary(Of Integer, Object()))
            Dim copy As New Dictionary(Of Table, SortedDictionary(Of Integer, Object()))
            For Each dataset As Table In m_datasets.Values
                copy(dataset) = New SortedDictionary(Of Integer, Object())(dataset.m_rows)
            Next
            Return copy
        End Function

        Private Sub PutBack(ByVal copy As Dictionary(Of Table, SortedDictionary(Of Integer, Object())))
            For Each entry As KeyValuePair(Of Table, SortedDictionary(Of Integer, Object())) In copy
                entry.Key.m_rows = entry.Value
            Next
        End Sub
    End Class
#End Region
End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB
    ''' <summary>Opens the personal geodatabase at a path; the same path gives the same workspace.</summary>
    Public Class AccessWorkspaceFactory
        Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Private Shared ReadOnly s_workspaces As New Dictionary(Of String, ESRI.ArcGIS.Geodatabase.Workspace)(StringComparer.OrdinalIgnoreCase)

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As ESRI.ArcGIS.Geodatabase.IWorkspace Implements ESRI.ArcGIS.Geodatabase.IWorkspaceFactory.OpenFromFile
            SyncLock s_workspaces
                ' Workspaces exist only in memory for the life of the process, so nothing is read
                ' from or written to a geodatabase file at this path. ArcObjects opens the file
                ' itself and fails if it does not exist.
                If Not s_workspaces.ContainsKey(fileName) Then s_workspaces(fileName) = New ESRI.ArcGIS.Geodatabase.Workspace(fileName)
                Return s_workspaces(fileName)
            End SyncLock
        End Function
    End Class
End Namespace
