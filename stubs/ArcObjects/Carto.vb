' Stand-in for ArcObjects' Carto and Display libraries, written for this project from how its code
' calls them: a map of feature layers and standalone tables, and the colour and symbol of a layer.

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Display
    Public Interface IColor
        Property RGB As Integer
        Property NullColor As Boolean
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
        Property UseWindowsDithering As Boolean
    End Interface

    ''' <summary>A colour packed as red in the low byte, then green, then blue.</summary>
    Public Class RgbColor
        Implements IRgbColor

        Public Property RGB As Integer Implements IColor.RGB
        Public Property NullColor As Boolean Implements IColor.NullColor
        Public Property UseWindowsDithering As Boolean Implements IRgbColor.UseWindowsDithering

        Public Property Red As Integer Implements IRgbColor.Red
            Get
                Return RGB And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFFFF00) Or value
            End Set
        End Property

        Public Property Green As Integer Implements IRgbColor.Green
            Get
                Return (RGB >> 8) And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFF00FF) Or (value << 8)
            End Set
        End Property

        Public Property Blue As Integer Implements IRgbColor.Blue
            Get
                Return (RGB >> 16) And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFFFF) Or (value << 16)
            End Set
        End Property
    End Class

    Public Class RgbColorClass
        Inherits RgbColor
    End Class

    Public Interface ISymbol
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Width As Double
    End Interface

    Public Class SimpleLineSymbol
        Implements ISimpleLineSymbol
        Public Property Color As IColor Implements ISimpleLineSymbol.Color
        Public Property Width As Double Implements ISimpleLineSymbol.Width
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Enum esriViewDrawPhase
        esriViewGeography = 2
    End Enum

    Public Interface ILayer
        Property Name As String
        ReadOnly Property Valid As Boolean
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
        Function Search(ByVal queryFilter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor
    End Interface

    Public Interface IFeatureRenderer
    End Interface

    Public Interface ISimpleRenderer
        Property Symbol As ESRI.ArcGIS.Display.ISymbol
    End Interface

    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
        Property Renderer As IFeatureRenderer
    End Interface

    Public Interface IFeatureSelection
        ReadOnly Property SelectionSet As ISelectionSet
    End Interface

    Public Interface ILayerFields
        ReadOnly Property Field(ByVal index As Integer) As IField
        Function FindField(ByVal fieldName As String) As Integer
    End Interface

    Public Interface IEnumLayer
        Sub Reset()
        Function [Next]() As ILayer
    End Interface

    Public Interface IMap
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(ByVal index As Integer) As ILayer
        ReadOnly Property Layers(ByVal uid As UID, ByVal recursive As Boolean) As IEnumLayer
        Property SpatialReference As ISpatialReference
        Sub AddLayer(ByVal layer As ILayer)
        Sub DeleteLayer(ByVal layer As ILayer)
    End Interface

    Public Interface IActiveView
        Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As Object)
    End Interface

    Public Interface IStandaloneTable
        Property Table As ITable
        ReadOnly Property Name As String
        ReadOnly Property Valid As Boolean
    End Interface

    Public Interface IStandaloneTableCollection
        ReadOnly Property StandaloneTableCount As Integer
        ReadOnly Property StandaloneTable(ByVal index As Integer) As IStandaloneTable
        Sub AddStandaloneTable(ByVal table As IStandaloneTable)
        Sub RemoveStandaloneTable(ByVal table As IStandaloneTable)
    End Interface

    Public Class SimpleRenderer
        Implements ISimpleRenderer, IFeatureRenderer
        Public Property Symbol As ESRI.ArcGIS.Display.ISymbol Implements ISimpleRenderer.Symbol
    End Class

    ''' <summary>
    ''' A layer showing a feature class; it is valid while its feature class is still in its
    ''' workspace.
    ''' </summary>
    Public Class FeatureLayer
        Implements IGeoFeatureLayer, IFeatureSelection, ILayerFields, IDataset
        Private m_featureClass As IFeatureClass
        Private m_selection As ISelectionSet

        Public Property Name As String Implements ILayer.Name
        Public Property Renderer As IFeatureRenderer Implements IGeoFeatureLayer.Renderer

        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_featureClass
            End Get
            Set(ByVal value As IFeatureClass)
                ' Setting the class the layer already shows keeps its selection.
                If value Is m_featureClass Then Return
                m_featureClass = value
                m_selection = New SelectionSet(CType(value, Table))
            End Set
        End Property

        Public ReadOnly Property Valid As Boolean Implements ILayer.Valid
            Get
                If m_featureClass Is Nothing Then Return False
                Dim dataset As IDataset = CType(m_featureClass, IDataset)
                Return CType(dataset.Workspace, IWorkspace2).NameExists(esriDatasetType.esriDTFeatureClass, dataset.Name)
            End Get
        End Property

        Public Function Search(ByVal queryFilter As IQueryFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureLayer.Search
            Return m_featureClass.Search(queryFilter, recycling)
        End Function

        Public ReadOnly Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                Return m_selection
            End Get
        End Property

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements ILayerFields.Field
            Get
                Return m_featureClass.Fields.Field(index)
            End Get
        End Property

        Public Function FindField(ByVal fieldName As String) As Integer Implements ILayerFields.FindField
            Return m_featureClass.FindField(fieldName)
        End Function

        Public ReadOnly Property DatasetName As String Implements IDataset.Name
            Get
                Return CType(m_featureClass, IDataset).Name
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return CType(m_featureClass, IDataset).Workspace
            End Get
        End Property

        Public Sub Delete() Implements IDataset.Delete
            CType(m_featureClass, IDataset).Delete()
        End Sub
    End Class

    Public Class FeatureLayerClass
        Inherits FeatureLayer
    End Class

    ''' <summary>A table shown in the map, under the table's name.</summary>
    Public Class StandaloneTable
        Implements IStandaloneTable
        Private m_table As ITable

        Public Property Table As ITable Implements IStandaloneTable.Table
            Get
                Return m_table
            End Get
            Set(ByVal value As ITable)
                m_table = value
            End Set
        End Property

        Public ReadOnly Property Name As String Implements IStandaloneTable.Name
            Get
                Return CType(m_table, IDataset).Name
            End Get
        End Property

        Public ReadOnly Property Valid As Boolean Implements IStandaloneTable.Valid
            Get
                If m_table Is Nothing Then Return False
                Dim dataset As IDataset = CType(m_table, IDataset)
                Return CType(dataset.Workspace, IWorkspace2).NameExists(esriDatasetType.esriDTTable, dataset.Name)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The focus map: its layers and standalone tables. It takes the spatial reference of the first
    ''' feature layer added, and raises ContentsChanged whenever they change or the view is refreshed.
    ''' </summary>
    Public Class Map
        Implements IMap, IActiveView, IStandaloneTableCollection
        Private Const FeatureLayerId As String = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
        Private ReadOnly m_layers As New List(Of ILayer)
        Private ReadOnly m_tables As New List(Of IStandaloneTable)

        Public Event ContentsChanged As EventHandler
        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_layers(index)
            End Get
        End Property

        ''' <summary>The feature layers for the feature layer interface's id, else every layer.</summary>
        Public ReadOnly Property Layers(ByVal uid As UID, ByVal recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                ' Only the feature-layer interface id filters the list, and any other id returns
                ' every layer, unlike ArcObjects, which returns only the layers that implement the
                ' interface the id names. The recursive flag is not read.
                If uid IsNot Nothing AndAlso String.Equals(CStr(uid.Value), FeatureLayerId, StringComparison.OrdinalIgnoreCase) Then
                    Return New LayerEnumerator(m_layers.Where(Function(l) TypeOf l Is IFeatureLayer).ToList())
                End If
                Return New LayerEnumerator(m_layers.ToList())
            End Get
        End Property

        Public Sub AddLayer(ByVal layer As ILayer) Implements IMap.AddLayer
            If SpatialReference Is Nothing AndAlso TypeOf layer Is IFeatureLayer Then
                Dim featureClass As IFeatureClass = CType(layer, IFeatureLayer).FeatureClass
                SpatialReference = featureClass.Fields.Field(featureClass.FindField(featureClass.ShapeFieldName)).GeometryDef.SpatialReference
            End If
            m_layers.Insert(0, layer)
            RaiseEvent ContentsChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub DeleteLayer(ByVal layer As ILayer) Implements IMap.DeleteLayer
            m_layers.Remove(layer)
            RaiseEvent ContentsChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' The phase, data and envelope are ignored and nothing is drawn. The only effect is to
        ''' raise ContentsChanged, whereas ArcMap redraws the given part of the view.
        ''' </summary>
        Public Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As Object) Implements IActiveView.PartialRefresh
            RaiseEvent ContentsChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property StandaloneTableCount As Integer Implements IStandaloneTableCollection.StandaloneTableCount
            Get
                Return m_tables.Count
            End Get
        End Property

        Public ReadOnly Property StandaloneTable(ByVal index As Integer) As IStandaloneTable Implements IStandaloneTableCollection.StandaloneTable
            Get
                Return m_tables(index)
            End Get
        End Property

        Public Sub AddStandaloneTable(ByVal table As IStandaloneTable) Implements IStandaloneTableCollection.AddStandaloneTable
            m_tables.Add(table)
            RaiseEvent ContentsChanged(Me, EventArgs.Empty)
        End Sub

        Public Sub RemoveStandaloneTable(ByVal table As IStandaloneTable) Implements IStandaloneTableCollection.RemoveStandaloneTable
            m_tables.Remove(table)
            RaiseEvent ContentsChanged(Me, EventArgs.Empty)
        End Sub

        Private Class LayerEnumerator
            Implements IEnumLayer
            Private ReadOnly m_items As List(Of ILayer)
            Private m_index As Integer

            Public Sub New(ByVal items As List(Of ILayer))
                m_items = items
            End Sub

            Public Sub Reset() Implements IEnumLayer.Reset
                m_index = 0
            End Sub

            Public Function [Next]() As ILayer Implements IEnumLayer.Next
                If m_index >= m_items.Count Then Return Nothing
                m_index += 1
                Return m_items(m_index - 1)
            End Function
        End Class
    End Class
End Namespace
