' Runs the transect-casting dialog. It checks the form, then checks the baseline and shoreline
' layers named in the settings that regutil loads. It then creates a transect feature class and
' intersect, distance and optional bias tables in the chosen personal geodatabase, and walks each
' sorted baseline, casting perpendicular transects at fixed steps. For each transect, the helper's
' SetTransectFieldValues fills a shared hashtable and three lists; pGeodbases.InsertFeature writes
' them out, and they are cleared for the next transect. validateForm must run first because it
' sets m_transectName, and the Load handler must already have given m_mapUtil its map; all inserts
' share one geodatabase transaction that each Catch aborts.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI

Partial Public Class ThemeNames

    ''' <summary>
    ''' Output name for the transect feature class and the prefix of its four tables. It is set only
    ''' by validateForm, so buttonOk_Click reads it only after that call returns True.
    ''' </summary>
    Private m_transectName As String
    ''' <summary>
    ''' Map helper shared by every handler. Its CurrentMap is assigned from Globals.fMap in the Load
    ''' handler, and all layer lookups, field checks and table-of-contents changes go through it.
    ''' </summary>
    Private m_mapUtil As New MapUtility

    ''' <summary>
    ''' Both switches take their levels from the application configuration under these names.
    ''' TraceError gates the stack traces written by the exception handlers, and TraceInfo gates the
    ''' progress logging.
    ''' </summary>
    Private m_errorSwitch As New TraceSwitch("ErrorTrace", "Error Trace")
    Private m_infoSwitch As New TraceSwitch("InfoTrace", "Info Trace")

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Does the whole run on the UI thread in three stages: validation, output creation, then the
    ''' casting loop. Each failed check leaves through Exit Sub at that point, and by then the form
    ''' is already hidden.
    ''' </summary>
    Private Sub buttonOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonOk.Click

        Dim actView As ESRI.ArcGIS.Carto.IActiveView
        Dim inputBaselineLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim idField As Integer

        Dim stepSize As Double

        Dim pFeat As ESRI.ArcGIS.Geodatabase.IFeature

        Dim featCurs As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim listOfFields As System.Collections.ArrayList
        Dim intersectTable As ESRI.ArcGIS.Geodatabase.ITable
        ' Starts at -1, the same "not found" value GetFieldIndex returns, so the bias tables and
        ' the per-transect bias output stay off unless the field is really found.
        Dim biasField As Integer = -1
        Dim biasList As System.Collections.ArrayList
        Dim biasTable As ESRI.ArcGIS.Geodatabase.ITable
        Dim distTable As ESRI.ArcGIS.Geodatabase.ITable
        Dim distList As System.Collections.ArrayList
        Dim eDsasUtil As DSASUtility
        Dim shorelinesByDate As System.Collections.ArrayList 'sorted list of shorelines by year

        Dim pShorelineFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim pGeodbases As Geodbases
        Dim intersectFldList As System.Collections.ArrayList
        Dim biasDistTable As ESRI.ArcGIS.Geodatabase.ITable
        Dim pPolylineSegment As ESRI.ArcGIS.Geometry.IPolyline
        Dim pPolylineFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim numberOfBaselineFeatures As Integer
        Dim listOfFieldProperties As System.Collections.ArrayList

        ' Stays -1 when there is no uncertainty field. The value is passed as-is to the bias
        ' field-name and field-definition builders and to every transect write.
        Dim biasUncertaintyField As Integer = -1
        Dim shoreLayerAccuracyField As Integer
        Dim shoreLayerDateField As Integer
        Dim pShoreStepProgressor As ESRI.ArcGIS.esriSystem.IStepProgressor
        Dim currentDistance As Double
        Dim pCurve As ESRI.ArcGIS.Geometry.ICurve

        ' Read from the settings and turned into tArray by Globals.StudentT inside the loop.
        Dim confidenceIntervalValue As String 'DSAS v3.1
        Dim isLogTabular As Boolean
        Dim offshoreIndex As Integer
        Dim castDirIndex As Integer
        Dim listOfBiasValues As ArrayList
        Dim listOfDistances As ArrayList
        Dim listOfBiasDistances As ArrayList
        Dim listOfTransectFieldNames As ArrayList

        Dim iTransectID As Integer
        Dim transectDirection As String
        Dim idx As Integer
        Dim listOfBaselineFeatures As ArrayList
        Dim tArray() As Double 'DSAS v3.1

        ' Filled by SetTransectFieldValues for one transect and emptied right after that transect
        ' is inserted. The three lists below follow the same fill, insert, clear cycle.
        Dim hashTransectAnchor As Hashtable ' DSAS v3.1
        ' End point of the previously processed baseline. It is used only when chkFlip is checked,
        ' to orient each baseline so that it starts near where the last one ended.
        Dim pAnchorPt As ESRI.ArcGIS.Geometry.IPoint 'DSAS v3.3.1


        listOfFields = New System.Collections.ArrayList
        hashTransectAnchor = New Hashtable 'DSAS v3.1
        listOfBiasValues = New System.Collections.ArrayList
        listOfDistances = New System.Collections.ArrayList
        listOfBiasDistances = New System.Collections.ArrayList

        eDsasUtil = New DSASUtility
        pGeodbases = New Geodbases

        Try
            ' Besides checking the inputs, validateForm sets m_transectName, which the
            ' name-conflict test and every output name below depend on.
            If Not validateForm() Then
                Exit Sub
            End If

            If Not eDsasUtil.CheckTempDirectory Then
                MsgBox("'C:\temp\' directory not found.  Please create and try again")
                Exit Sub
            End If

            If m_infoSwitch.TraceInfo Then
                writeLine("DSAS version 3.1 *********************** ")
                writeLine("Calculation starts...")
            End If
            ' The form is hidden before the layer checks, so a failing check leaves only its
            ' message box on screen.
            Me.Hide()

            ' Extended logging: the step-by-step messages below are written only when this option
            ' is checked and the info switch is at Info level or higher.
            isLogTabular = radLogExtended.Checked
            buttonOk.Cursor = Cursors.WaitCursor
            actView = CType(m_mapUtil.CurrentMap, ESRI.ArcGIS.Carto.IActiveView)

            'Read the registry values
            If m_infoSwitch.TraceInfo Then
                writeLine("Reading the registry values...")
            End If
            ' Loads the saved settings into regutil. Every layer name, field name, length, step
            ' and colour used below comes from there, so this call must come before the layer
            ' lookups.
            regutil.Read()
            regutil.TraceRegistryValues()

            'Check if base layer is in map
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Confirming base layer is in map...")
            End If
            inputBaselineLayer = m_mapUtil.FindFeatureLayerInMap(regutil.BaselineFeatureLayer)
            If inputBaselineLayer Is Nothing Then
                MsgBox("Baseline layer " & regutil.BaselineFeatureLayer & " not found in map! " & _
                        "Set/edit the default parameters.", MsgBoxStyle.Critical, Me.Name)
                Exit Sub
            End If

            'DSAS v3.1 Make sure that the baseline is in the proper projection...

            If m_mapUtil.isLinearUnitMeter(inputBaselineLayer.FeatureClass) = False Then
                ' The run stops here before any output exists, because isLinearUnitMeter reported
                ' that the baseline's feature class does not use metres.
                MsgBox("Baseline layer is either not projected or the projection does not use Meter as linear unit! Edit projection for " & inputBaselineLayer.Name, MsgBoxStyle.Critical, Me.Name)
                Exit Sub
            End If

            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Checking if base layer is a polyline layer...")
            End If

            'Check if baseline is of type polyline
            If inputBaselineLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryPolyline Then
                MsgBox("Baseline layer " & regutil.BaselineFeatureLayer & " is not of type 'Polyline' ", MsgBoxStyle.Critical, Me.Name)
                Exit Sub
            End If


            'Check if Baseline Layer has OID
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Checking for OBJECTID in base layer...")
            End If
            ' An OID is required because iTransectID falls back to pFeat.OID when the baseline has
            ' no ID field.
            If Not (inputBaselineLayer.FeatureClass.HasOID) Then
                MsgBox("Baseline layer " & regutil.BaselineFeatureLayer & " does not have unique identifier", MsgBoxStyle.Critical, Me.Name)
                Exit Sub
            End If


            'Check if shore layer is in map
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Checking if shore layer is in map...")
            End If
            pShorelineFeatureLayer = m_mapUtil.FindFeatureLayerInMap(regutil.ShorelineFeatureLayer)
            If pShorelineFeatureLayer Is Nothing Then
                MsgBox("Shoreline layer " & regutil.ShorelineFeatureLayer & " not found in map! " & _
                    "Set/edit the default parameters.", MsgBoxStyle.Critical, Me.Name)
                If m_infoSwitch.TraceInfo Then writeLine("Exiting due to missing shoreline layer...")
                Exit Sub
            End If

            '***
            ' DSAS v3.1 Check to make sure that the baseline and the shoreline layers are in the same 
            ' coordinate system.
            ' ***
            If eDsasUtil.getSpaRef(inputBaselineLayer.FeatureClass) <> eDsasUtil.getSpaRef(pShorelineFeatureLayer.FeatureClass) Then
                Call MsgBox("Baseline and shoreline layers must be in the same coordinate system.", MsgBoxStyle.Critical, Me.Name)
                Exit Sub
            End If


            ' Case-insensitive test that stops the run when the output name equals the baseline or
            ' shoreline layer name. Example: the name "shore1" against a layer named "SHORE1"
            ' gives equal UCase values, so the inner And is False and Not makes the branch run.
            If Not ((UCase(m_transectName) <> UCase(inputBaselineLayer.Name)) And (UCase(m_transectName) <> UCase(pShorelineFeatureLayer.Name))) Then
                MsgBox("Output transect name conflicts with input baseline/shoreline selection!", MsgBoxStyle.Critical, Me.Name)
                If m_infoSwitch.TraceInfo Then writeLine("Exiting due to file naming conflict...")
                Exit Sub
            End If

            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Checking if shore layer is a polyline layer...")
            End If

            'Check if shore layer is of type polyline
            If pShorelineFeatureLayer.FeatureClass.ShapeType <> esriGeometryType.esriGeometryPolyline Then
                MsgBox("Shoreline layer " & regutil.ShorelineFeatureLayer & " is not of type 'Polyline' ", MsgBoxStyle.Critical, Me.Name)
                If m_infoSwitch.TraceInfo Then writeLine("Exiting due to shoreline type...")
                Exit Sub
            End If

            'Check to see if SHORE LAYER has the DATE field and it is of Type 'Text'.
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Checking for DATE field in the shore layer...")
            End If
            shoreLayerDateField = m_mapUtil.GetFieldIndex(pShorelineFeatureLayer, regutil.ShoreLayerDateField)
            If shoreLayerDateField = -1 Then 'field not available
                Exit Sub
            Else
                ' The date field must be text; its index is passed to SortShorelinesByDate and to
                ' every SetTransectFieldValues call.
                If m_mapUtil.GetFieldType(pShorelineFeatureLayer, shoreLayerDateField) <> esriFieldType.esriFieldTypeString Then
                    MsgBox(regutil.ShoreLayerDateField & " in " & pShorelineFeatureLayer.Name & " layer should be of type 'text'!", MsgBoxStyle.Critical, "Error ...")
                    If m_infoSwitch.TraceInfo Then writeLine("Exiting due to date field type...")
                    Exit Sub
                End If
            End If
            'Check to see if SHORE LAYER has the ACCURACY field and it is of Type 'Double'
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Checking for ACCURACY field in the shore layer...")
            End If
            shoreLayerAccuracyField = m_mapUtil.GetFieldIndex(pShorelineFeatureLayer, regutil.ShoreLayerAccuracyField)
            If shoreLayerAccuracyField = -1 Then 'field not available
                Exit Sub
            Else
                ' Relies on the esriFieldType order, in which small integer, integer, single and
                ' double come before every other type. A test of "greater than double" therefore
                ' rejects string, date and every other non-numeric type.
                If m_mapUtil.GetFieldType(pShorelineFeatureLayer, shoreLayerAccuracyField) > esriFieldType.esriFieldTypeDouble Then
                    MsgBox(regutil.ShoreLayerAccuracyField & " in " & pShorelineFeatureLayer.Name & " layer should be of type 'double' or 'integer'!", MsgBoxStyle.Critical, "Error ...")
                    If m_infoSwitch.TraceInfo Then writeLine("Exiting due to accuracy field type...")
                    Exit Sub
                End If
            End If

            'Get the confidence interval
            confidenceIntervalValue = regutil.ConfidenceInterval

            ' DSAS v3.1 - Check to see if bias field exists 
            biasField = m_mapUtil.GetFieldIndex(pShorelineFeatureLayer, "Bias")
            ' biasField holds the index of the fixed "Bias" field, or -1 when it is absent. That index later decides whether the bias tables are built, and it is
            ' passed into every transect write.
            If biasField > -1 Then
                ' Same numeric-type test as the accuracy field, applied only when a "Bias" field
                ' exists.
                If m_mapUtil.GetFieldType(pShorelineFeatureLayer, biasField) > esriFieldType.esriFieldTypeDouble Then
                    MsgBox("Bias Field Must be of Type Integer or Double")
                    Exit Sub
                End If
            End If

            ' DSAS v3.3.1 - Check for Bias Uncertainty Field
            biasUncertaintyField = m_mapUtil.GetFieldIndex(pShorelineFeatureLayer, "Uncertainty")
            If biasUncertaintyField <> -1 Then
                If m_mapUtil.GetFieldType(pShorelineFeatureLayer, biasUncertaintyField) > esriFieldType.esriFieldTypeDouble Then
                    MsgBox("Bias Uncertainty Field Must be of Type Integer or Double")
                    Exit Sub
                End If
            End If

            'Get the BASELINE id field... 
            ' DSAS v3.1 Check for ID field in Baseline. Should be Integer
            idField = m_mapUtil.GetFieldIndex(inputBaselineLayer, "ID")
            ' The "ID" field is optional; when present, its value becomes the transect ID in place
            ' of the OID.
            If idField > -1 Then
                If m_mapUtil.GetFieldType(inputBaselineLayer, idField) > esriFieldType.esriFieldTypeDouble Then
                    MsgBox("Baseline ID Field Must be of Type Integer or Double")
                    Exit Sub
                End If
            End If

            ' With OnOff set, each baseline supplies its own Offshore and CastDir values, which
            ' are read inside the loop. Both fields must exist and be small integers, or the run
            ' stops.
            If regutil.OnOff Then
                'Check the Offshore set of fields
                offshoreIndex = m_mapUtil.GetFieldIndex(inputBaselineLayer, "Offshore")
                castDirIndex = m_mapUtil.GetFieldIndex(inputBaselineLayer, "CastDir")

                If offshoreIndex = -1 Or castDirIndex = -1 Then 'field not available
                    Exit Sub
                End If

                If m_mapUtil.GetFieldType(inputBaselineLayer, offshoreIndex) <> esriFieldType.esriFieldTypeSmallInteger Then
                    MsgBox("Offshore Field Must be of Type Integer")
                    Exit Sub
                End If

                If m_mapUtil.GetFieldType(inputBaselineLayer, castDirIndex) <> esriFieldType.esriFieldTypeSmallInteger Then
                    MsgBox("CastDir Field Must be of Type Integer")
                    Exit Sub
                End If
            End If

            'Get Default settings from the registry
            eDsasUtil.isOffshore(regutil.BaselineOffShore)

            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Calculating step size...")
            End If
            ' Distance added along a baseline between one transect and the next.
            stepSize = regutil.Steps
            currentDistance = 0

            'Retrieve the Selected Features From the Base
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Retrieving selected features from baseline...")
            End If
            ' Selected baselines take priority. With nothing selected, every feature is read and
            ' the count comes from the whole feature class; the count is used only to size the
            ' progress bar.
            numberOfBaselineFeatures = m_mapUtil.GetSelectedCount(inputBaselineLayer)
            If (numberOfBaselineFeatures > 0) Then
                featCurs = m_mapUtil.GetSelectedFeatureCursor(inputBaselineLayer)
            Else
                featCurs = inputBaselineLayer.Search(Nothing, False)
                numberOfBaselineFeatures = inputBaselineLayer.FeatureClass.FeatureCount(Nothing)
            End If

            'v3.3.1
            listOfBaselineFeatures = eDsasUtil.SortBaselineFeatures(featCurs)

            ' The list returned by SortBaselineFeatures sets the order in which transects are cast
            ' and numbered; an empty list stops the run.
            If listOfBaselineFeatures.Count < 1 Then
                MsgBox("No Baselines with ID > 0 Detected")
                Exit Sub
            End If

            'Sort shorelines by year 
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Sorting shorelines by dates...")
            End If
            If pShorelineFeatureLayer Is Nothing Then Exit Sub
            ' Shorelines come back ordered by the text date field; Nothing from the sort stops the
            ' run.
            shorelinesByDate = eDsasUtil.SortShorelinesByDate(pShorelineFeatureLayer, shoreLayerDateField)
            If shorelinesByDate Is Nothing Then Exit Sub

            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Opening personal geodatabase...")
            End If

            'Initialize Personal Geodatabase
            pGeodbases.OpenAccessWorkspace(txtPersonalDb.Text)

            'Create transect feature class
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Creating transect feature class...")
            End If

            Dim pGeometryDefinition As IGeometryDef
            ' Geometry definition for transect polylines, using the current map's spatial
            ' reference.
            pGeometryDefinition = pGeodbases.CreateGeometryDef(esriGeometryType.esriGeometryPolyline, 1, 10, 2, False, False, m_mapUtil.CurrentMap.SpatialReference)


            ' DSAS v3.1 change
            listOfTransectFieldNames = eDsasUtil.SetTransectFieldNames("")
            ' listOfFieldProperties is reused as the field list for each table and is overwritten
            ' before every create call.
            listOfFieldProperties = eDsasUtil.AddTransectFields(pGeometryDefinition)
            ' We use two lists here; one is for column names, the other having both names and alias
            intersectFldList = eDsasUtil.SetFieldNames("Intersect", -1)

            ' Returns False on failure. On success, pGeodbases holds the new class in
            ' GeodbFeatureClass, which the layer built below reads.
            Dim bRet As Boolean = pGeodbases.CreateWorkspaceFeatureClass(m_transectName, listOfTransectFieldNames, _
                                                                         listOfFieldProperties, esriFeatureType.esriFTSimple, esriGeometryType.esriGeometryPolyline, _
                                                                         m_mapUtil.CurrentMap, Nothing, "")

            'Exit if feature class create failed.
            If Not bRet Then
                MsgBox("Exiting.", MsgBoxStyle.Exclamation, "DSAS Cast Transects")
                Exit Sub
            End If

            ' Removes any map table entries under the four output table names before new tables
            ' with those names are created and added.
            m_mapUtil.RemoveTableInMap(m_transectName & "_Intersect")

            m_mapUtil.RemoveTableInMap(m_transectName & "_Bias")

            m_mapUtil.RemoveTableInMap(m_transectName & "_Distance")

            m_mapUtil.RemoveTableInMap(m_transectName & "_BiasInters")

            'Add layer to map
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Adding transect feature class to map...")
            End If

            'DSAS v3.1 comment changes here, as we cannot use CreateFeatureLayer anymore since 
            ' shapefile transects are not supported.

            pPolylineFeatureLayer = New FeatureLayerClass()
            ' Reads the class that CreateWorkspaceFeatureClass left on pGeodbases, so this line
            ' must follow that call.
            pPolylineFeatureLayer.FeatureClass = pGeodbases.GeodbFeatureClass
            pPolylineFeatureLayer.Name = pGeodbases.GeodbFeatureClass.AliasName()

            If Not pPolylineFeatureLayer Is Nothing Then
                ' Transect line colour and width come from the settings.
                m_mapUtil.SetLineLayerSymbol(pPolylineFeatureLayer, regutil.TransectLayerColor, regutil.TransectLayerWidth)
            End If

            m_mapUtil.AddFeatureLayerToMap(pPolylineFeatureLayer)

            'Add intersect table to ToC...
            'Set and create the intersect table here...
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Creating the intersect table...")
            End If

            ' listOfFieldProperties is replaced here with the intersect definitions; the column
            ' names come from intersectFldList, built earlier.
            listOfFieldProperties = eDsasUtil.AddFields("Intersect", -1)
            bRet = pGeodbases.CreateWorkspaceTable(m_transectName & "_Intersect", intersectFldList, listOfFieldProperties, Nothing, "")

            'Exit if feature class create failed.
            If Not bRet Then
                MsgBox("Exiting.", MsgBoxStyle.Exclamation, "DSAS Cast Transects")
                Exit Sub
            End If

            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Adding the intersect table to the map...")
            End If

            ' Each create call fills a different pGeodbases property: GeodbTable here, and
            ' DistanceTable, BiasTable and BiasDistTable below. Each property is read right after
            ' its own create call.
            intersectTable = pGeodbases.GeodbTable

            If intersectTable Is Nothing Then
                MsgBox("Intersect Table could not be created!")
                If m_infoSwitch.TraceInfo Then writeLine("Intersect table could not be created, existing program...")
                Exit Sub
            End If
            m_mapUtil.AddTableToToc(intersectTable)

            'create distance table
            '***********************************************************************************************************************
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Creating distance table...")
            End If
            distList = eDsasUtil.SetFieldNames("Distance", -1)
            listOfFieldProperties = eDsasUtil.AddFields("Distance", -1)
            bRet = pGeodbases.CreateWorkspaceTable(m_transectName & "_Distance", distList, listOfFieldProperties, Nothing, "")

            'Exit if feature class create failed.
            If Not bRet Then
                MsgBox("Distance Table could not be created!")
                Exit Sub
            End If

            distTable = pGeodbases.DistanceTable

            If distTable Is Nothing Then
                MsgBox("Distance Table could not be created!")
                If m_infoSwitch.TraceInfo Then writeLine("Distance table could not be created, existing program...")
                Exit Sub
            End If
            m_mapUtil.AddTableToToc(distTable)
            '***********************************************************************************************************************

            'build Bias Table only if the BIAS field is in the shoreline shapefile
            If biasField > -1 Then
                '***********************************************************************************************************************
                'create Bias table
                biasList = eDsasUtil.setBiasFieldNames(biasUncertaintyField, "")

                ' The uncertainty index, -1 when that field is absent, is passed so the helper can
                ' shape the bias column list to match the shoreline layer.
                listOfFieldProperties = eDsasUtil.AddBiasFields(biasUncertaintyField)
                bRet = pGeodbases.CreateWorkspaceTable(m_transectName & "_Bias", biasList, listOfFieldProperties, Nothing, "")
                '
                biasTable = pGeodbases.BiasTable

                If biasTable Is Nothing Then
                    MsgBox("Bias Table could not be created!")
                    If m_infoSwitch.TraceInfo Then writeLine("Bias table could not be created, existing program...")
                    Exit Sub
                End If

                m_mapUtil.AddTableToToc(biasTable)

                '***********************************************************************************************************************
                'create BiasDistance table
                listOfFields = eDsasUtil.SetFieldNames("Bias_Dist", biasUncertaintyField)
                listOfFieldProperties = eDsasUtil.AddFields("Bias_Dist", biasUncertaintyField)
                bRet = pGeodbases.CreateWorkspaceTable(m_transectName & "_BiasInters", listOfFields, listOfFieldProperties, Nothing, "")
                biasDistTable = pGeodbases.BiasDistTable

                If biasDistTable Is Nothing Then
                    MsgBox("Bias Distance Table could not be created!")
                    If m_infoSwitch.TraceInfo Then writeLine("Bias Distance table could not be created, existing program...")
                    Exit Sub
                End If
                m_mapUtil.AddTableToToc(biasDistTable)
                '***********************************************************************************************************************
            End If
            'Check to see if Baseline Layer has the appropriate offshore field, if it does then find out if its false and then reverse
            'dependent on the CAST field in the Baseline Layer.
            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Resolve offshore baseline...")
            End If

            'Set the default transect direction here
            transectDirection = regutil.TransectDirection

            If m_infoSwitch.TraceInfo And isLogTabular Then
                writeLine("Add features to transect feature class...")
            End If

            ' Initializing the progress bar.
            pShoreStepProgressor = m_mapUtil.SetStepProgressor(statusbar, 1, numberOfBaselineFeatures, 1)

            If Not (pShoreStepProgressor Is Nothing) Then pShoreStepProgressor.Show()

            ' One transaction covers every insert. StopTransaction after the loop ends it, and
            ' each Catch calls AbortTransaction instead.
            pGeodbases.StartTransaction()
            ' Running transect number across all baselines, passed to SetTransectFieldValues and
            ' advanced only when a transect line was made. Example: two baselines yielding 3 and 4
            ' transects get numbers 1 to 3 and 4 to 7.
            Dim i As Integer = 1

            For idx = 0 To listOfBaselineFeatures.Count - 1
                pFeat = CType(listOfBaselineFeatures.Item(idx), ESRI.ArcGIS.Geodatabase.IFeature)
                If Not pShoreStepProgressor Is Nothing Then pShoreStepProgressor.Step()
                ' Shapes that are not polylines produce no transects, but currentDistance is still
                ' reset after the If.
                If TypeOf (pFeat.Shape) Is Polyline Then
                    pCurve = CType(pFeat.Shape, ESRI.ArcGIS.Geometry.ICurve)

                    ' The first item in the sorted list only sets the anchor to its end point. If
                    ' that first item is not a polyline, the anchor stays Nothing and no later
                    ' baseline is reoriented.
                    If chkFlip.Checked Then
                        If (idx = 0) And Not (pCurve Is Nothing) Then
                            pAnchorPt = pCurve.ToPoint
                        Else
                            If (Not (pCurve Is Nothing)) And (Not (pAnchorPt Is Nothing)) Then
                                If Not (pCurve.IsEmpty) Then
                                    ' Reverses a curve whose end lies nearer the anchor than its
                                    ' start. Example: with the anchor at (0,0) and a curve from
                                    ' (10,0) to (1,0), the distances are 1 and 10, so the curve is
                                    ' reversed and the anchor moves to (10,0).
                                    If (m_mapUtil.GetDistanceBetweenTwoPoints(pCurve.ToPoint, pAnchorPt) < m_mapUtil.GetDistanceBetweenTwoPoints(pCurve.FromPoint, pAnchorPt)) Then
                                        pCurve.ReverseOrientation()
                                    End If
                                    pAnchorPt = pCurve.ToPoint
                                End If
                            End If
                        End If
                    End If
                    'Get primary key. 

                    If idField >= 0 Then
                        ' CType rounds a fractional ID to the nearest integer, with halves going
                        ' to even. For example, 2.5 becomes 2 and 3.5 becomes 4.
                        iTransectID = CType(pFeat.Value(idField), Integer)
                    Else
                        iTransectID = pFeat.OID
                    End If

                    ' DSAS v3  - Set the new field values here.

                    If regutil.OnOff Then
                        ' A null CastDir or a value below 1 gives LEFT, and 1 or more gives RIGHT;
                        ' for example, 2 gives RIGHT and 0 gives LEFT. This replaces the settings
                        ' default for the baselines that follow.
                        If IsDBNull(pFeat.Value(castDirIndex)) Then
                            transectDirection = "LEFT"
                        Else
                            If CType(pFeat.Value(castDirIndex), Integer) >= 1 Then
                                transectDirection = "RIGHT"
                            Else
                                transectDirection = "LEFT"
                            End If
                        End If

                        ' Sets the helper's offshore flag per baseline by the same rule: null or
                        ' below 1 is False, and 1 or more is True.
                        If IsDBNull(pFeat.Value(offshoreIndex)) Then
                            eDsasUtil.isOffshore(False)
                        Else
                            If CType(pFeat.Value(offshoreIndex), Integer) >= 1 Then
                                eDsasUtil.isOffshore(True)
                            Else
                                eDsasUtil.isOffshore(False)
                            End If
                        End If
                    End If

                    If radioButtonSimpleCast.Checked Then
                        ' First transect at distance 0 from the start of the baseline. The
                        ' two-legged cast additionally passes the leg length from the settings.
                        pPolylineSegment = eDsasUtil.CreateNormalLine(pFeat.Shape, currentDistance, False, regutil.TransectLength, transectDirection)
                    ElseIf radioButtonTwoleggedCast.Checked Then
                        pPolylineSegment = eDsasUtil.CreateNormalLine(pFeat.Shape, currentDistance, regutil.TransectLegLength, False, regutil.TransectLength, transectDirection)
                    Else
                        MsgBox("Cast type could not be determined!", MsgBoxStyle.Critical, Me.Name)
                        Exit Sub
                    End If

                    ' Student t values for the configured confidence interval, handed to each
                    ' SetTransectFieldValues call.
                    tArray = Globals.StudentT(confidenceIntervalValue)


                    ' Only a line that was actually created is written and numbered.
                    If Not pPolylineSegment Is Nothing Then
                        '***********************************************************
                        'DSAS3.1 changes. 
                        eDsasUtil.SetTransectFieldValues(shorelinesByDate, pPolylineSegment, hashTransectAnchor, 1, tArray, _
                                                         iTransectID, shoreLayerDateField, shoreLayerAccuracyField, regutil.DefaultAccuracy, _
                                                         regutil.FurthestDistance, transectDirection, i, biasField, biasUncertaintyField, _
                                                         listOfBiasValues, listOfDistances, listOfBiasDistances, isLogTabular)

                        ' Writes the transect and its related rows from the hashtable and lists
                        ' just filled. Clearing them right after keeps one transect's values out
                        ' of the next.
                        pGeodbases.InsertFeature(Nothing, listOfTransectFieldNames, intersectFldList, _
                                                 hashTransectAnchor, listOfBiasValues, biasField, _
                                                 biasUncertaintyField, listOfDistances, listOfBiasDistances)

                        hashTransectAnchor.Clear()
                        listOfBiasValues.Clear()
                        listOfDistances.Clear()
                        listOfBiasDistances.Clear()
                        '*************************************************************
                        i += 1
                    End If
                    ' The test runs before the step is added, so the last distance can pass the
                    ' curve length by less than one step. Example: with length 250 and step 100,
                    ' transects are cast at 0, 100, 200 and 300.
                    Do While (currentDistance < pCurve.Length)

                        currentDistance = currentDistance + stepSize

                        If radioButtonSimpleCast.Checked Then
                            pPolylineSegment = eDsasUtil.CreateNormalLine(pFeat.Shape, currentDistance, False, regutil.TransectLength, transectDirection)
                        ElseIf radioButtonTwoleggedCast.Checked Then
                            pPolylineSegment = eDsasUtil.CreateNormalLine(pFeat.Shape, currentDistance, regutil.TransectLegLength, False, regutil.TransectLength, transectDirection)
                        Else
                            MsgBox("Cast type could not be determined!", MsgBoxStyle.Critical, Me.Name)
                            Exit Sub
                        End If

                        If Not pPolylineSegment Is Nothing Then
                            '****************************************************************
                            ' DSAS v3.1 - Set the DSAS v3.1 fields here too.
                            eDsasUtil.SetTransectFieldValues(shorelinesByDate, pPolylineSegment, hashTransectAnchor, 1, tArray, _
                                                             iTransectID, shoreLayerDateField, shoreLayerAccuracyField, regutil.DefaultAccuracy, _
                                                             regutil.FurthestDistance, transectDirection, i, biasField, biasUncertaintyField, _
                                                             listOfBiasValues, listOfDistances, listOfBiasDistances, isLogTabular)

                            pGeodbases.InsertFeature(Nothing, listOfTransectFieldNames, intersectFldList, _
                                                   hashTransectAnchor, listOfBiasValues, biasField, _
                                                   biasUncertaintyField, listOfDistances, listOfBiasDistances)

                            hashTransectAnchor.Clear()
                            listOfBiasValues.Clear()
                            listOfDistances.Clear()
                            listOfBiasDistances.Clear()
                            '******************************************************************
                            i += 1
                            ' Adds a blank line to the trace between transects when info tracing
                            ' is on.
                            If m_infoSwitch.TraceInfo Then System.Diagnostics.Trace.Write(ControlChars.NewLine)
                        End If
                    Loop
                End If
                ' Each baseline starts again at distance 0.
                currentDistance = 0 'force reset of distance.. v3.1
            Next

            If Not (pShoreStepProgressor Is Nothing) Then pShoreStepProgressor.Hide()
            pGeodbases.StopTransaction()
            ' Redraws the geography phase so that the new transect layer appears.
            actView.PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            buttonOk.Cursor = Cursors.Default

            If m_infoSwitch.TraceInfo Then writeLine("Calculations Ends...")
            If m_infoSwitch.TraceInfo Then writeLine("**************************************** ")

            ' Releases references at the end of a successful run; early exits and exceptions skip
            ' these lines.
            If Not (pShoreStepProgressor Is Nothing) Then pShoreStepProgressor = Nothing
            If Not (featCurs Is Nothing) Then featCurs = Nothing
            If Not (pFeat Is Nothing) Then pFeat = Nothing
            If Not (pPolylineFeatureLayer Is Nothing) Then pPolylineFeatureLayer = Nothing
            If Not (intersectTable Is Nothing) Then intersectTable = Nothing
            If Not (pPolylineSegment Is Nothing) Then pPolylineSegment = Nothing
            If Not (pCurve Is Nothing) Then pCurve = Nothing
            If Not (transectDirection Is Nothing) Then transectDirection = Nothing
            If Not (pGeometryDefinition Is Nothing) Then pGeometryDefinition = Nothing

            If Not (actView Is Nothing) Then actView = Nothing
            If Not (pShorelineFeatureLayer Is Nothing) Then pShorelineFeatureLayer = Nothing
            If Not (inputBaselineLayer Is Nothing) Then inputBaselineLayer = Nothing
            If Not (pGeodbases Is Nothing) Then pGeodbases = Nothing
            If Not (eDsasUtil Is Nothing) Then eDsasUtil = Nothing
            If Not (m_mapUtil Is Nothing) Then m_mapUtil = Nothing
            If Not (distTable Is Nothing) Then distTable = Nothing
            If Not (biasTable Is Nothing) Then biasTable = Nothing
            If Not (biasDistTable Is Nothing) Then biasDistTable = Nothing

            If Not (listOfBiasValues Is Nothing) Then listOfBiasValues = Nothing
            If Not (listOfDistances Is Nothing) Then listOfDistances = Nothing
            If Not (listOfBiasDistances Is Nothing) Then listOfBiasDistances = Nothing


            If Not (listOfFields Is Nothing) Then listOfFields = Nothing

        Catch argex As ArgumentException
            ' Rolls back any inserts made since StartTransaction, then reports the error.
            pGeodbases.AbortTransaction()
            handleArgException(argex)
        Catch comex As COMException
            pGeodbases.AbortTransaction()
            handleComException(comex)
        Catch ex As Exception
            pGeodbases.AbortTransaction()
            handleException(ex)
        End Try
    End Sub

    Private Sub buttonCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles buttonCancel.Click
        ' Closing through Dispose also raises the Disposed handler, which clears m_mapUtil.
        Me.Dispose()
    End Sub

    Private Sub btnOpenGeodatabase_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpenGeodatabase.Click
        ' The chosen path goes into txtPersonalDb, which OpenAccessWorkspace opens during the run.
        If ofdGeodatabase.ShowDialog = DialogResult.OK Then
            txtPersonalDb.Text = ofdGeodatabase.FileName
        End If
    End Sub

    ''' <summary>
    ''' Returns False after a message when the geodatabase path is empty, or when there is neither a
    ''' typed name nor a selected existing layer. A typed transect name takes precedence over the
    ''' combo selection.
    ''' </summary>
    Private Function validateForm() As Boolean

        If txtPersonalDb.Text = "" Then
            MsgBox("Output Geodatabase: Please browse to a personal geodatabase!", MsgBoxStyle.Critical)
            Return False
        End If
        If txtTransectName.Text = "" Then
            If cmbExistingLayer.SelectedIndex = -1 Then
                MsgBox("Cannot proceed without a Transect layer name!", MsgBoxStyle.Critical)
                Return False
            End If
            ' Option Strict Off lets the combo item convert to String implicitly.
            Dim sLayerName As String = cmbExistingLayer.Items(cmbExistingLayer.SelectedIndex)
            If sLayerName Is Nothing Then
                MsgBox("Cannot proceed without a Transect layer name!", MsgBoxStyle.Critical)
                Return False
            End If
            m_transectName = sLayerName
        Else
            m_transectName = txtTransectName.Text
        End If

        Return True
    End Function

    Private Sub cmbExistingLayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbExistingLayer.SelectedIndexChanged
        If cmbExistingLayer.SelectedIndex <> -1 Then
            Dim sLayerName As String
            Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
            Dim layer As ESRI.ArcGIS.Carto.IFeatureLayer

            ' Selecting an existing layer copies the path of that layer's workspace into the
            ' geodatabase box, so the output goes to the same geodatabase.
            sLayerName = cmbExistingLayer.Items(cmbExistingLayer.SelectedIndex)
            layer = m_mapUtil.FindFeatureLayerInMap(sLayerName)
            pDataset = CType(layer, ESRI.ArcGIS.Geodatabase.IDataset)
            txtPersonalDb.Text = pDataset.Workspace.PathName
        End If
    End Sub

    Private Sub ThemeNames_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Gives m_mapUtil its map; buttonOk_Click and the combo handler both depend on it.
        m_mapUtil.CurrentMap = Globals.fMap
    End Sub

    Private Sub ThemeNames_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        If Not (m_mapUtil Is Nothing) Then m_mapUtil = Nothing
    End Sub

    Private Sub txtTransectName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTransectName.TextChanged


        ' Typing a name disables the combo, matching validateForm, which prefers the typed name.
        If txtTransectName.Text <> "" Then
            cmbExistingLayer.Enabled = False
        Else
            cmbExistingLayer.Enabled = True
        End If

    End Sub

    Private Sub handleArgException(ByVal argex As ArgumentException)
        Dim errorString As String
        errorString = "Error found in input data.  Please check data sources and try again!"
        ' Shows a fixed input-data message prefixed with the exception source, with the failing
        ' method's name as the title.
        MsgBox(argex.Source & " : " & errorString, MsgBoxStyle.Information, argex.TargetSite.Name)
        ' Writes the stack trace under a timestamped category, only when the error switch is at
        ' Error level or higher.
        If m_errorSwitch.TraceError Then System.Diagnostics.Trace.WriteLine(argex.StackTrace.ToString, "Error " & DateTime.Now.ToString & ":")
    End Sub

    Private Sub handleComException(ByVal comex As COMException)
        ' Shows the COM source and message, with the failing method's name as the title.
        MsgBox(comex.Source & " : " & comex.Message, MsgBoxStyle.Information, comex.TargetSite.Name)
        If m_errorSwitch.TraceError Then System.Diagnostics.Trace.WriteLine(comex.StackTrace.ToString, "Error " & DateTime.Now.ToString & ":")
    End Sub

    Private Sub handleException(ByVal ex As Exception)
        ' Catch-all handler; it shows the source and message the same way as the COM handler.
        MsgBox(ex.Source & " : " & ex.Message, MsgBoxStyle.Information, ex.TargetSite.Name)
        If m_errorSwitch.TraceError Then System.Diagnostics.Trace.WriteLine(ex.StackTrace.ToString, "Error " & DateTime.Now.ToString & ":")
    End Sub

    Private Sub writeLine(ByVal inStr As String)
        ' Trace.WriteLine(message, category) puts the bracketed current time as the category
        ' before each progress message.
        System.Diagnostics.Trace.WriteLine(inStr, "[" & Date.Now & "] ")
    End Sub


End Class
