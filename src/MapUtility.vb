' Provides map helpers for an ArcMap extension: finding, adding and removing feature layers and
' standalone tables in one map by case-insensitive name, looking up field indexes and types,
' reading the selection of a layer, symbolising line layers and setting up a status-bar
' progressor. Every map operation works on the map held in CurrentMap, so a caller must assign it
' before calling any method that touches the map. The add methods call the find methods first, so
' a layer or table whose name already appears in the map is not added a second time. Lookup
' failures on a missing layer show a message box and, when the error trace switch is on, write a
' timestamped trace line through writeLine.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ArcMapUI
<ComClass(MapUtility.ClassId, MapUtility.InterfaceId, MapUtility.EventsId)> _
Public Class MapUtility
  ''' <summary>
  ''' Shared by every find, add and remove method; none of them check it for Nothing.
  ''' </summary>
  Private m_currentMap As IMap
  ''' <summary>
  ''' TraceError is true only when the "ErrorTrace" switch level is Error or higher, which gates
  ''' every trace line this class writes.
  ''' </summary>
  Private m_errorSwitch As System.Diagnostics.TraceSwitch = New System.Diagnostics.TraceSwitch("ErrorTrace", "Error Trace")
  Private m_infoSwitch As System.Diagnostics.TraceSwitch = New System.Diagnostics.TraceSwitch("InfoTrace", "Info Trace")

#Region "COM GUIDs"
  ' These GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "EDCA1B15-4BF1-4152-A80D-6BB07306FD64"
  Public Const InterfaceId As String = "03043E90-1F36-47E4-B7F1-7678749B9E4B"
  Public Const EventsId As String = "A6E479CB-09A4-4E4F-9E5F-16055D8D0236"
#End Region


  ''' <summary>
  ''' The map that all layer and table lookups and edits in this class work on.
  ''' </summary>
  Public Property CurrentMap() As IMap
    Get
      Return m_currentMap
    End Get
    Set(ByVal Value As IMap)
      m_currentMap = Value
    End Set
  End Property


  Public Function FindFeatureLayerInMap(ByVal featureClassName As String) As IFeatureLayer
    Dim featLayer As IFeatureLayer
    Dim layerEnum As IEnumLayer
    Dim layerTypeUid As UID = New UID
    ' IMap.Layers takes a UID filter, so the enumeration yields only layers of the type this value
    ' identifies, searching inside group layers as well.
    layerTypeUid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
    layerEnum = m_currentMap.Layers(layerTypeUid, True) 'true - recursive
    layerEnum.Reset()
    featLayer = CType(layerEnum.Next(), IFeatureLayer)
    ' The loop stops either on a name match or when Next returns Nothing, so a missing name makes
    ' the function return Nothing.
    While featLayer Is Nothing = False
      'Case-insensitive comparison to avoid errors
      'when attempting to use a layer where the name case was different.
      If UCase(featureClassName) = UCase(featLayer.Name) Then
        Exit While
      End If
      featLayer = CType(layerEnum.Next(), IFeatureLayer)
    End While

    Return featLayer


  End Function

  ''' <summary>
  ''' Searches the map's standalone tables by name, ignoring case, and returns the ITable of the
  ''' first valid match, or Nothing when there is none.
  ''' </summary>
  Public Overridable Function FindTableInMap(ByVal tableName As String) As ITable
    Dim found As Boolean = False
    Dim i As Integer
    Dim sTable As IStandaloneTable
    Dim pSTabCol As IStandaloneTableCollection = CType(m_currentMap, IStandaloneTableCollection)
    ' One StandaloneTable wrapper is reused to read each table's name; after Exit For it still
    ' holds the matching table, which the last line returns.
    sTable = New StandaloneTable
    If pSTabCol.StandaloneTableCount = 0 Then Return Nothing
    For i = 0 To pSTabCol.StandaloneTableCount - 1
      ' Entries whose data source is not valid are skipped, so they can never match.
      If pSTabCol.StandaloneTable(i).Valid Then
        sTable.Table = pSTabCol.StandaloneTable(i).Table
        If sTable.Name.ToUpper() = tableName.ToUpper() Then
          found = True
          Exit For
        End If
      End If
    Next
    If found Then Return sTable.Table Else Return Nothing
  End Function
  ''' <summary>
  ''' Uses the same case-insensitive scan as FindTableInMap but only reports whether a match exists.
  ''' </summary>
  Public Overridable Function TableInMap(ByVal tableName As String) As Boolean
    Dim found As Boolean = False
    Dim i As Integer
    Dim sTable As IStandaloneTable
    Dim pSTabCol As IStandaloneTableCollection = CType(m_currentMap, IStandaloneTableCollection)
    sTable = New StandaloneTable
    If pSTabCol.StandaloneTableCount = 0 Then Return False
    For i = 0 To pSTabCol.StandaloneTableCount - 1
      If pSTabCol.StandaloneTable(i).Valid Then
        sTable.Table = pSTabCol.StandaloneTable(i).Table
        If sTable.Name.ToUpper() = tableName.ToUpper() Then
          found = True
          Exit For
        End If
      End If
    Next
    If found Then Return True Else Return False
  End Function

  ''' <summary>
  ''' Planar distance in the points' own coordinate units; for (0,0) and (3,4) it gives sqrt(9 + 16)
  ''' = 5.
  ''' </summary>
  Public Function GetDistanceBetweenTwoPoints(ByVal startPoint As IPoint, ByVal endPoint As IPoint) As Double

    Dim distanceX As Double
    Dim distanceY As Double
    distanceX = endPoint.X - startPoint.X
    distanceY = endPoint.Y - startPoint.Y

    Return (Math.Sqrt((distanceX * distanceX) + (distanceY * distanceY)))

  End Function

  ''' <summary>
  ''' Passing Nothing as the query filter returns every selected feature, and False asks for a
  ''' non-recycling cursor. The cursor comes back through the ByRef argument.
  ''' </summary>
  Public Function GetSelectedFeatureCursor(ByVal featLayer As IFeatureLayer) As IFeatureCursor

    Dim cursor As ICursor
    Dim featCursor As IFeatureCursor
    Dim selSet As ISelectionSet
    Dim featSel As IFeatureSelection = CType(featLayer, IFeatureSelection)
    selSet = featSel.SelectionSet()
    selSet.Search(Nothing, False, cursor)
    featCursor = CType(cursor, IFeatureCursor)
    Return featCursor

  End Function

  Public Function GetSelectedCount(ByVal featLayer As IFeatureLayer) As Integer
    Dim featSel As IFeatureSelection = CType(featLayer, IFeatureSelection)
    Dim selectionset As ISelectionSet = featSel.SelectionSet
    Return selectionset.Count
  End Function

  ''' <summary>
  ''' Returns the field index, or -1 when the layer is Nothing or no spelling of the name matches.
  ''' </summary>
  Public Function GetFieldIndex(ByVal featLayer As IFeatureLayer, ByVal inFldName As String) As Integer
    Dim layerFields As ILayerFields
    Dim fieldIndex As Integer
    If featLayer Is Nothing Then
      MsgBox("Feature layer not found!", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "Error ...")
      If m_errorSwitch.TraceError Then writeLine("Feature layer not found.")
      Return -1
    Else
      layerFields = CType(featLayer, ILayerFields)
      fieldIndex = layerFields.FindField(inFldName)
      ' Retries in upper case and then in lower case, so "Shape" also finds "SHAPE" or "shape".
      If fieldIndex = -1 Then fieldIndex = layerFields.FindField(UCase(inFldName))
      If fieldIndex = -1 Then fieldIndex = layerFields.FindField(LCase(inFldName))
      ' A failed lookup of one of these six names still returns -1, but shows no message box and
      ' writes no trace line.
      If fieldIndex = -1 And inFldName <> "Bias" _
        And inFldName <> "ID" _
        And inFldName <> "DistBiasP" _
        And inFldName <> "Uncertainty" _
        And inFldName <> "BP_EPR" _
        And inFldName <> "B_EPR" Then

        MsgBox("The field " & inFldName & " could not be found in " & featLayer.Name & "!", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "Error ...")
        If m_errorSwitch.TraceError Then writeLine("The field " & inFldName _
        & " could not be found in " _
        & featLayer.Name & ".")
      End If
      Return fieldIndex
    End If
  End Function

  Public Function GetTableFieldIndex(ByVal inTable As ITable, ByVal inFldName As String) As Integer
    Dim fields As IFields
    Dim fieldIndex As Integer
    If inTable Is Nothing Then Return -1
    fields = inTable.Fields
    fieldIndex = fields.FindField(inFldName)
    If fieldIndex = -1 Then fieldIndex = fields.FindField(UCase(inFldName))
    If fieldIndex = -1 Then fieldIndex = fields.FindField(LCase(inFldName))
    Return fieldIndex
  End Function

  ''' <summary>
  ''' Returns a suffix naming which LCI field the layer has, or "" when it has none.
  ''' </summary>
  Public Function GetLCIName(ByVal featLayer As IFeatureLayer) As String
    Dim inFldName As String
    Dim fieldIndex As Integer
    Dim lciName As String = ""
    If featLayer Is Nothing Then
      MsgBox("Feature layer not found!", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "Error ...")
      If m_errorSwitch.TraceError Then writeLine("Feature layer not found.")
      Return lciName
    End If
    Dim layerFields As ILayerFields = CType(featLayer, ILayerFields)
    inFldName = "LCI"
    fieldIndex = layerFields.FindField(inFldName)
    ' Each check below overwrites the last, so the last field in this list that exists wins. A
    ' layer with both LCI90 and LCI95 yields "95", and a layer with only LCI yields "".
    If fieldIndex > -1 Then lciName = ""
    inFldName = "LCI90"
    fieldIndex = layerFields.FindField(inFldName)
    If fieldIndex > -1 Then lciName = "90"
    inFldName = "LCI95"
    fieldIndex = layerFields.FindField(inFldName)
    If fieldIndex > -1 Then lciName = "95"
    inFldName = "LCI98"
    fieldIndex = layerFields.FindField(inFldName)
    If fieldIndex > -1 Then lciName = "98"
    inFldName = "LCI99"
    fieldIndex = layerFields.FindField(inFldName)
    If fieldIndex > -1 Then lciName = "99"
    inFldName = "LCI99_8"
    fieldIndex = layerFields.FindField(inFldName)
    If fieldIndex > -1 Then lciName = "99.8"
    inFldName = "LCI99_9"
    fieldIndex = layerFields.FindField(inFldName)
    If fieldIndex > -1 Then lciName = "99.9"
    Return lciName
  End Function


  ''' <summary>
  ''' Returns the field's esriFieldType as an integer, or -1 for a missing layer. The index is
  ''' passed straight to Field and is not range-checked.
  ''' </summary>
  Public Function GetFieldType(ByVal featLayer As IFeatureLayer, ByVal inFldIndex As Integer) As Integer
    If featLayer Is Nothing Then
      MsgBox("Feature layer not found!", MsgBoxStyle.Critical + MsgBoxStyle.OKOnly, "Error ...")
      If m_errorSwitch.TraceError Then writeLine("Feature layer not found.")
      Return -1
    Else
      Dim layerFields As ILayerFields = CType(featLayer, ILayerFields)
      Return CType(layerFields.Field(inFldIndex).Type, Int32)
    End If
  End Function


  ''' <summary>
  ''' Returns the new layer, but returns Nothing when featCls is Nothing or when a layer named after
  ''' the class alias is already in the map.
  ''' </summary>
  Public Overridable Function AddFeatureClassToMap(ByRef featCls As IFeatureClass) As IFeatureLayer
    Dim featLayer As IFeatureLayer
    If featCls Is Nothing Then Return featLayer
    If FindFeatureLayerInMap(featCls.AliasName) Is Nothing Then
      featLayer = New FeatureLayer
      featLayer.FeatureClass = featCls
      featLayer.Name = featCls.AliasName
      m_currentMap.AddLayer(featLayer)
    End If
    Return featLayer
  End Function

  Public Overridable Sub AddFeatureLayerToMap(ByRef featLyr As IFeatureLayer)
    If featLyr Is Nothing Then Exit Sub
    ' Duplicates are detected by the feature class alias, not by the layer's own name, so a layer
    ' that was renamed can still be added twice.
    If FindFeatureLayerInMap(featLyr.FeatureClass.AliasName) Is Nothing Then m_currentMap.AddLayer(featLyr)

  End Sub

  ''' <summary>
  ''' Replaces the layer's renderer with a single-symbol renderer that draws every feature as the
  ''' same simple line.
  ''' </summary>
  Public Overridable Sub SetLineLayerSymbol(ByVal featLyr As IFeatureLayer, _
                                  ByVal colorValue As IColor, ByVal lineWidth As Double)
    If featLyr Is Nothing Then Exit Sub
    Dim geoFeaturelayer As IGeoFeatureLayer

    Dim simpleLineSymbol As ISimpleLineSymbol = New SimpleLineSymbol
    Dim simpleRenderer As ISimpleRenderer = New SimpleRenderer

    simpleLineSymbol.Color = colorValue
    simpleLineSymbol.Width = lineWidth

    simpleRenderer.Symbol = simpleLineSymbol

    ' This implicit cast to IGeoFeatureLayer depends on the layer object also implementing that
    ' interface.
    geoFeaturelayer = featLyr
    geoFeaturelayer.Renderer = simpleRenderer
  End Sub

  Public Overridable Sub SetLineLayerSymbol(ByVal featLyr As IFeatureLayer, _
                                  ByVal colorValue As Integer, ByVal lineWidth As Double)
    If featLyr Is Nothing Then Exit Sub
    Dim geoFeaturelayer As IGeoFeatureLayer
    Dim colorVal As IColor

    Dim simpleLineSymbol As ISimpleLineSymbol = New SimpleLineSymbol
    Dim simpleRenderer As ISimpleRenderer = New SimpleRenderer
    ' The integer is assigned to RgbColor.RGB as one packed colour value, not as separate
    ' channels.
    colorVal = New RgbColor
    colorVal.RGB = colorValue

    simpleLineSymbol.Color = colorVal
    simpleLineSymbol.Width = lineWidth

    simpleRenderer.Symbol = simpleLineSymbol

    geoFeaturelayer = featLyr
    geoFeaturelayer.Renderer = simpleRenderer
  End Sub

  ''' <summary>
  ''' Builds a colour from separate red, green and blue components, with Windows dithering turned
  ''' on.
  ''' </summary>
  Private Function GetRGBColor(ByVal pRed As Integer, _
                       ByVal pGreen As Integer, _
                       ByVal pBlue As Integer) As IRgbColor

    Dim pRGBColor As IRgbColor

    pRGBColor = New RgbColor

    pRGBColor.Red = pRed
    pRGBColor.Green = pGreen
    pRGBColor.Blue = pBlue
    pRGBColor.UseWindowsDithering = True

    GetRGBColor = pRGBColor
  End Function

  Public Sub AddTableToToc(ByVal dbTable As ITable)
    Dim pDBSTand As IStandaloneTable
    Dim pSTabCol As IStandaloneTableCollection

    If dbTable Is Nothing Then Exit Sub

    ' Wrapping the table in a StandaloneTable gives the display name that FindTableInMap compares
    ' against, so a table is added only once per name.
    pDBSTand = New StandaloneTable
    pDBSTand.Table = dbTable
    If FindTableInMap(pDBSTand.Name) Is Nothing Then
      pSTabCol = CType(m_currentMap, IStandaloneTableCollection)
      pSTabCol.AddStandaloneTable(pDBSTand)
    End If
  End Sub

  ''' <summary>
  ''' True only for a projected coordinate system whose linear unit is named "METER" in any case.
  ''' Geographic or unknown references give False.
  ''' </summary>
  Public Overridable Function isLinearUnitMeter(ByRef featCls As IFeatureClass) As Boolean
    If featCls Is Nothing Then Return False

    Dim linearUnit As ILinearUnit
    Dim projCoordSys As IProjectedCoordinateSystem
    Dim spaRef As ISpatialReference
    ' Reads the spatial reference from the geometry definition of the shape field.
    spaRef = featCls.Fields.Field(featCls.FindField(featCls.ShapeFieldName)).GeometryDef.SpatialReference

    If TypeOf spaRef Is IProjectedCoordinateSystem Then
      projCoordSys = spaRef
      linearUnit = projCoordSys.CoordinateUnit

      If linearUnit.Name.ToUpper = "METER" Then
        Return True
      Else
        Return False
      End If
    Else
      Return False
    End If

  End Function

  Public Sub RemoveTableInMap(ByVal tableName As String)
    Dim i As Integer
    Dim sTable As IStandaloneTable
    Dim pSTabCol As IStandaloneTableCollection = CType(m_currentMap, IStandaloneTableCollection)
    sTable = New StandaloneTable
    ' Removes only the first valid table whose name matches, ignoring case. Exit For also stops
    ' the loop from using indexes after the collection has shrunk.
    If pSTabCol.StandaloneTableCount > 0 Then
      For i = 0 To pSTabCol.StandaloneTableCount - 1
        If pSTabCol.StandaloneTable(i).Valid Then
          sTable.Table = pSTabCol.StandaloneTable(i).Table
          If sTable.Name.ToUpper() = tableName.ToUpper() Then
            pSTabCol.RemoveStandaloneTable(pSTabCol.StandaloneTable(i))
            Exit For
          End If
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Returns Nothing when min equals max, so callers must check for Nothing before stepping. For
  ''' example, 0, 100 and 1 gives a bar that advances one unit per Step.
  ''' </summary>
  Public Overridable Function SetStepProgressor(ByRef statusBar As IStatusBar, ByVal rangeMin As Integer, ByVal rangeMax As Integer, ByVal stepVal As Integer) As IStepProgressor
    If rangeMax = rangeMin Then Return Nothing
    Dim stepProgressor As IStepProgressor = statusBar.ProgressBar
    stepProgressor.MaxRange = rangeMax
    stepProgressor.MinRange = rangeMin
    stepProgressor.StepValue = stepVal
    Return stepProgressor
  End Function

  Private Sub writeLine(ByVal inStr As String)

    ' The second argument is the trace category, so each line is prefixed with the current date
    ' and time in brackets.
    Trace.WriteLine(inStr, "[" & Date.Now & "] ")

  End Sub
End Class
