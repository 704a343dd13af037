Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Lets the user pick a transect layer and computes its values and tables again from the
''' shorelines, through the same code as the cast, for transects moved, drawn or deleted since.
''' </summary>
Public Class ChooseTransectLayer
    ''' <summary>
    ''' Both switches take their levels from the application configuration by name. handleException
    ''' writes stack traces only when ErrorTrace allows errors. The count of recalculated transects
    ''' is logged only when InfoTrace allows info.
    ''' </summary>
    Private m_errorSwitch As New TraceSwitch("ErrorTrace", "Error Trace")
    Private m_infoSwitch As New TraceSwitch("InfoTrace", "Info Trace")

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Finds the layers and settings and rebuilds the output tables. It then rewrites every
    ''' transect feature in place within one edit session. Any exception aborts that session and is
    ''' shown, and the form stays open.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim mapUtil As New MapUtility
        Dim dsasUtil As New DSASUtility
        Dim pGeodbases As New Geodbases
        Dim transectLayer As IFeatureLayer
        Dim shorelineLayer As IFeatureLayer
        Dim transectTable As ITable
        Dim transectName As String
        Dim level As String
        Dim tArray() As Double
        Dim shorelines As ArrayList
        Dim transectFieldNames As ArrayList
        Dim intersectFieldNames As ArrayList
        Dim listOfFeatures As New ArrayList
        Dim hashTransectAnchor As New Hashtable
        Dim listOfBiasValues As New ArrayList
        Dim listOfDistances As New ArrayList
        Dim listOfBiasDistances As New ArrayList
        Dim featCurs As IFeatureCursor
        Dim pFeat As IFeature
        Dim dateField, accuracyField, biasField, uncertaintyField As Integer
        Dim baselineIdField, transOrderField, autogenField As Integer

        ' With no selection, SelectedIndex is -1. The user is told, and nothing is read or
        ' changed.
        If lstLayers.SelectedIndex = -1 Then
            MsgBox("Please choose a transect layer!", MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        End If

        Try
            mapUtil.CurrentMap = Globals.fMap
            transectLayer = mapUtil.FindFeatureLayerInMap(lstLayers.SelectedItem)
            If Not dsasUtil.checkFields(transectLayer) Then Exit Sub

            ' The settings are read again here, before any regutil value below is used.
            regutil.Read()
            shorelineLayer = mapUtil.FindFeatureLayerInMap(regutil.ShorelineFeatureLayer)
            If shorelineLayer Is Nothing Then
                MsgBox("Shoreline layer " & regutil.ShorelineFeatureLayer & " not found in map! " & _
                    "Set/edit the default parameters.", MsgBoxStyle.Critical, Me.Text)
                Exit Sub
            End If
            dateField = mapUtil.GetFieldIndex(shorelineLayer, regutil.ShoreLayerDateField)
            accuracyField = mapUtil.GetFieldIndex(shorelineLayer, regutil.ShoreLayerAccuracyField)
            ' The date and accuracy fields are required, and a missing one ends the click before
            ' any table is replaced. A missing Bias or Uncertainty field (index -1) only leaves
            ' out the bias tables or their uncertainty columns.
            If dateField = -1 Or accuracyField = -1 Then Exit Sub
            biasField = mapUtil.GetFieldIndex(shorelineLayer, "Bias")
            uncertaintyField = mapUtil.GetFieldIndex(shorelineLayer, "Uncertainty")
            ' The shorelines are sorted once and shared by every transect in the loop below.
            shorelines = dsasUtil.SortShorelinesByDate(shorelineLayer, dateField)

            ' The layer's own confidence level names its fields; without one the setting applies.
            level = mapUtil.GetLCIName(transectLayer)
            If level = "" Then level = regutil.ConfidenceInterval
            ' The same level picks both the Student t values and the transect field names, so the
            ' statistics and the columns they fill always match.
            tArray = Globals.StudentT(level)
            transectFieldNames = dsasUtil.SetTransectFieldNames(level)
            intersectFieldNames = dsasUtil.SetFieldNames("Intersect", -1)

            ' The tables are made again in the layer's own geodatabase, as the cast makes them.
            transectName = CType(transectLayer.FeatureClass, IDataset).Name
            pGeodbases.OpenAccessWorkspace(CType(transectLayer, IDataset).Workspace.PathName)
            ' Geodbases keeps each table by the ending of its name, which InsertFeature needs. The
            ' workspace must therefore be open first. The bias tables are made only when biasField
            ' > -1, the same test InsertFeature uses before writing to them.
            If Not CreateTable(mapUtil, pGeodbases, transectName & "_Intersect", intersectFieldNames, dsasUtil.AddFields("Intersect", -1)) Then Exit Sub
            If Not CreateTable(mapUtil, pGeodbases, transectName & "_Distance", dsasUtil.SetFieldNames("Distance", -1), dsasUtil.AddFields("Distance", -1)) Then Exit Sub
            If biasField > -1 Then
                If Not CreateTable(mapUtil, pGeodbases, transectName & "_Bias", dsasUtil.setBiasFieldNames(uncertaintyField, level), dsasUtil.AddBiasFields(uncertaintyField)) Then Exit Sub
                If Not CreateTable(mapUtil, pGeodbases, transectName & "_BiasInters", dsasUtil.SetFieldNames("Bias_Dist", uncertaintyField), dsasUtil.AddFields("Bias_Dist", uncertaintyField)) Then Exit Sub
            End If

            transectTable = CType(transectLayer.FeatureClass, ITable)
            baselineIdField = mapUtil.GetTableFieldIndex(transectTable, "BaselineID")
            transOrderField = mapUtil.GetTableFieldIndex(transectTable, "TransOrder")
            autogenField = mapUtil.GetTableFieldIndex(transectTable, "Autogen")
            dsasUtil.isOffshore(regutil.BaselineOffShore)

            ' The features are gathered before editing starts, so the cursor is not read while the
            ' loop stores changes. A non-recycling cursor returns a separate object per feature,
            ' so each one can be kept in the list.
            featCurs = transectLayer.Search(Nothing, False)
            pFeat = featCurs.NextFeature
            While Not pFeat Is Nothing
                listOfFeatures.Add(pFeat)
                pFeat = featCurs.NextFeature
            End While

            ' A single edit session covers all transects. StopTransaction saves them together, and
            ' any failure aborts them together.
            pGeodbases.StartTransaction()
            For Each pFeat In listOfFeatures
                ' SetTransectFieldValues fills the hash and the three lists that InsertFeature
                ' then reads.
                dsasUtil.SetTransectFieldValues(shorelines, pFeat.Shape, hashTransectAnchor, NullToZero(pFeat.Value(autogenField)), tArray, _
                                                NullToZero(pFeat.Value(baselineIdField)), dateField, accuracyField, regutil.DefaultAccuracy, _
                                                regutil.FurthestDistance, regutil.TransectDirection, NullToZero(pFeat.Value(transOrderField)), _
                                                biasField, uncertaintyField, listOfBiasValues, listOfDistances, listOfBiasDistances, False)
                ' Passing pFeat makes InsertFeature store the values into the existing feature.
                ' Its OID then becomes the TransectId of the new table rows, instead of a new
                ' feature being inserted.
                pGeodbases.InsertFeature(pFeat, transectFieldNames, intersectFieldNames, hashTransectAnchor, listOfBiasValues, _
                                         biasField, uncertaintyField, listOfDistances, listOfBiasDistances)
                ' The same collections serve every transect. InsertFeature writes one transect per
                ' hash entry, so leftover entries would be written again with the next transect.
                hashTransectAnchor.Clear()
                listOfBiasValues.Clear()
                listOfDistances.Clear()
                listOfBiasDistances.Clear()
            Next
            pGeodbases.StopTransaction()
            CType(Globals.fMap, IActiveView).PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            If m_infoSwitch.TraceInfo Then writeLine("Recalculated " & listOfFeatures.Count & " transects of " & transectName)
            Me.Close()
        Catch comex As COMException
            ' AbortTransaction does nothing when no session is open, so a failure before
            ' StartTransaction is handled the same way.
            pGeodbases.AbortTransaction()
            handleException(comex)
        Catch ex As Exception
            pGeodbases.AbortTransaction()
            handleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces a table of the transect layer and shows the new one in the map.
    ''' </summary>
    Private Function CreateTable(ByVal mapUtil As MapUtility, ByVal pGeodbases As Geodbases, ByVal tableName As String, _
    ByVal fieldNames As ArrayList, ByVal fieldProperties As ArrayList) As Boolean
        ' The table is first taken out of the map, then deleted and made again. GeodbTable is the
        ' table just created, so that one is added.
        mapUtil.RemoveTableInMap(tableName)
        If Not pGeodbases.CreateWorkspaceTable(tableName, fieldNames, fieldProperties, Nothing, "") Then Return False
        mapUtil.AddTableToToc(pGeodbases.GeodbTable)
        Return True
    End Function

    ''' <summary>
    ''' A transect drawn by hand has no baseline, order or autogen value.
    ''' </summary>
    Private Function NullToZero(ByVal value As Object) As Object
        ' DBNull becomes 0, for example a hand-drawn transect's TransOrder. Any other value comes
        ' back unchanged.
        If IsDBNull(value) Then Return 0
        Return value
    End Function

    Private Sub handleException(ByVal ex As Exception)
        ' The message shows the source and text, with the failing method's name as the caption.
        MsgBox(ex.Source & " : " & ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        If m_errorSwitch.TraceError Then System.Diagnostics.Trace.WriteLine(ex.StackTrace.ToString, "Error " & DateTime.Now.ToString & ":")
    End Sub

    Private Sub writeLine(ByVal inStr As String)
        ' The category puts the current time in brackets before each logged line.
        System.Diagnostics.Trace.WriteLine(inStr, "[" & Date.Now & "] ")
    End Sub
End Class
