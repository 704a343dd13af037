' Groups the helpers that shoreline-change transect processing needs around one shared
' RateCalculation instance. Shoreline and baseline features are read from ArcObjects cursors,
' filtered, and bubble-sorted: shorelines by date, newest first, and baselines by a numeric ID,
' ascending. Parallel lists of field names and six-item field-property descriptors describe the
' transect, intersect, distance and bias tables. SetTransectFieldValues runs up to four passes of
' CalculateRates and CalculateSums on m_rates and appends the rounded results to caller-owned
' lists in a fixed positional order. Both CreateNormalLine overloads build the transect polylines
' perpendicular to a baseline.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.CatalogUI
Imports System.IO

''' <summary>
''' The ComClass attribute exposes the public members to COM under the three GUID constants below,
''' so COM callers reach every helper through one instance.
''' </summary>
<ComClass(DSASUtility.ClassId, DSASUtility.InterfaceId, DSASUtility.EventsId)> _
Public Class DSASUtility
    ''' <summary>
    ''' One RateCalculation is created per DSASUtility and reused by every call. Settings pushed
    ''' into it, such as Offshore and ExtendedLog, persist across calls until changed.
    ''' </summary>
    Private m_rates As RateCalculation
    Private m_errorSwitch As New System.Diagnostics.TraceSwitch("ErrorTrace", "Error Trace")
    ''' <summary>
    ''' Every trace message in this class is gated on this switch reaching Info level. Its level
    ''' comes from the application's trace configuration under the name InfoTrace.
    ''' </summary>
    Private m_infoSwitch As New System.Diagnostics.TraceSwitch("InfoTrace", "Info Trace")

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "AF0127EB-C8B1-4549-8A64-4CC25C2E8B75"
    Public Const InterfaceId As String = "4B2E631F-F02C-4581-A034-4D7E9D584AAC"
    Public Const EventsId As String = "31D69858-F5F8-4648-8FE9-7BE11C88DBAF"

#End Region

    ''' <summary>
    ''' Creates the shared calculator before any other member runs; every method that reads m_rates
    ''' depends on this.
    ''' </summary>
    Public Sub New()
        m_rates = New RateCalculation
    End Sub
    ''' <summary>
    ''' Stores the flag on the shared calculator rather than per call, so it applies to all later
    ''' SetTransectFieldValues runs on this instance.
    ''' </summary>
    Public Sub isOffshore(ByVal offshore As Boolean)
        m_rates.Offshore = offshore
    End Sub
    ''' <summary>
    ''' Returns Nothing when featLayer is Nothing. Otherwise it returns every feature whose date
    ''' field is non-null and not blank, ordered newest first by BubbleSort. An empty class yields
    ''' an empty list. dateIndex must be a valid field index for the layer's class.
    ''' </summary>
    Public Function SortShorelinesByDate(ByVal featLayer As IFeatureLayer, ByVal dateIndex As Integer) As ArrayList
        Dim oFeatCursor As IFeatureCursor
        Dim oFeat As IFeature
        Dim oTopoOp As ITopologicalOperator
        Dim SupShorelines As New ArrayList

        If featLayer Is Nothing Then
            Return Nothing
        End If

        ' A Nothing filter selects all features. Recycling is set to False because the features
        ' are kept in the list; a recycling cursor would hand back the same object on each
        ' NextFeature call.
        oFeatCursor = featLayer.FeatureClass.Search(Nothing, False)
        oFeat = oFeatCursor.NextFeature

        ' The simplify check runs on the first feature fetched only, and only when its shape is a
        ' polyline.
        If Not oFeat Is Nothing AndAlso TypeOf oFeat.Shape Is IPolyline Then
            oTopoOp = oFeat.Shape
            If oTopoOp.IsSimple = False Then
                oTopoOp.Simplify()
                If m_infoSwitch.TraceInfo Then writeLine("Simplified")
            End If
        End If

        While Not oFeat Is Nothing
            ' Rows whose date value is DBNull or only whitespace are skipped, so the later cast to
            ' Date in BubbleSort never sees those two cases. A non-empty value that is not a date
            ' still fails there.
            If Not TypeOf (oFeat.Value(dateIndex)) Is DBNull Then
                If Len(Trim(CStr(oFeat.Value(dateIndex)))) > 0 Then
                    SupShorelines.Add(oFeat)
                End If
            End If
            oFeat = oFeatCursor.NextFeature
        End While

        ' The list is sorted in place; the ByRef parameter is never reassigned, so the same
        ' ArrayList object comes back.
        BubbleSort(SupShorelines, dateIndex)

        SortShorelinesByDate = SupShorelines

    End Function


    ''' <summary>
    ''' Sorts newest first: adjacent items swap when the earlier item's date is older than the next
    ''' one's. For example, dates of 2000, 2010 and 1990 become 2010, 2000, 1990. Equal dates never
    ''' swap, so their relative order is kept. With zero or one items the inner loop never runs.
    ''' Each value is cast with CType to Date, which throws if a value cannot be converted.
    ''' </summary>
    Public Sub BubbleSort(ByRef sortedList As ArrayList, ByVal fldIndex As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim temp As IFeature
        ' Each outer pass leaves the oldest remaining item at index i. The next pass therefore
        ' stops one position earlier, and the pass with i = 0 does nothing.
        For i = sortedList.Count - 1 To 0 Step -1
            For j = 1 To i
                If Date.Compare(CType(CType(sortedList.Item(j - 1), IFeature).Value(fldIndex), Date), CType(CType(sortedList.Item(j), IFeature).Value(fldIndex), Date)) < 0 Then
                    temp = sortedList.Item(j - 1)
                    sortedList.Item(j - 1) = sortedList.Item(j)
                    sortedList.Item(j) = temp
                End If
            Next j
        Next i

    End Sub
    ''' <summary>
    ''' Packs one field description into a six-item list: alias, field type, geometry definition,
    ''' length, precision and scale. The items are told apart only by position, so any reader of
    ''' these lists depends on this exact order.
    ''' </summary>
    Public Function SetFieldProperties(ByVal inFldAliasName As String, ByVal inFldType As esriFieldType, ByVal inFldGeomDef As IGeometryDef, ByVal inFldLength As Integer, ByVal inFldPrecision As Integer, ByVal inFldScale As Integer) As ArrayList
        ' Store field properties in ArrayList
        Dim aField As New ArrayList

        aField.Add(inFldAliasName)
        aField.Add(inFldType)
        aField.Add(inFldGeomDef)
        aField.Add(inFldLength)
        aField.Add(inFldPrecision)
        aField.Add(inFldScale)

        Return aField

    End Function
    ''' <summary>
    ''' Returns the 22 transect attribute names in the same order as entries 3 to 24 of
    ''' AddTransectFields. The two confidence-interval names carry a suffix built from inCIName, or
    ''' from regutil.ConfidenceInterval when inCIName is empty, with dots turned into underscores.
    ''' For example, "99.5" gives "WCI99_5" and "LCI99_5".
    ''' </summary>
    Public Function SetTransectFieldNames(Optional ByVal inCIName As String = "") As ArrayList
        'Field Name Strings
        Dim fldName As String
        Dim fldLCI As String
        Dim fldWCI As String
        Dim fldList As ArrayList

        If inCIName <> "" Then
            ' Dots are replaced so the suffix can be part of a field name; the prefix is attached
            ' on the next lines.
            fldName = inCIName.Replace(".", "_")
        Else
            fldName = regutil.ConfidenceInterval.Replace(".", "_")
        End If

        fldLCI = "LCI" + fldName
        fldWCI = "WCI" + fldName

        'Add custom fields
        fldList = New ArrayList

        fldList.Add("BaselineID")
        fldList.Add("TransOrder")
        fldList.Add("ProcTime")
        fldList.Add("Autogen")
        fldList.Add("StartX")
        fldList.Add("StartY")
        fldList.Add("EndX")
        fldList.Add("EndY")
        fldList.Add("Azimuth")
        fldList.Add("ShorelineDates")
        fldList.Add("PointCNT")
        fldList.Add("EPR")
        fldList.Add("JKR")
        fldList.Add("WLR")
        fldList.Add("WR2")
        fldList.Add("WSE")
        fldList.Add(fldWCI)
        fldList.Add("LRR")
        fldList.Add("LR2")
        fldList.Add("LSE")
        fldList.Add(fldLCI)
        fldList.Add("LMS")

        Return fldList
    End Function
    ''' <summary>
    ''' Returns the column names for one of three table kinds chosen by an exact, case-sensitive
    ''' match of inType. Any other string yields an empty list. Each list is one shorter than the
    ''' AddFields list for the same inType, because AddFields adds a leading object-identifier
    ''' entry.
    ''' </summary>
    Public Function SetFieldNames(ByVal inType As String, Optional ByVal uncFieldIndex As Integer = -1) As ArrayList
        Dim fldList As New ArrayList

        If inType = "Distance" Then
            fldList.Add("TransectId")
            fldList.Add("BaselineId")
            fldList.Add("ShorelineId")
            fldList.Add("SCE")
            fldList.Add("SCE_+-")
            fldList.Add("NSM")
            fldList.Add("NSM_+-")
        ElseIf inType = "Intersect" Then
            fldList.Add("TransectId")
            fldList.Add("BaselineId")
            fldList.Add("ShorelineId")
            fldList.Add("Distance")
            fldList.Add("IntersectX")
            fldList.Add("IntersectY")
        ElseIf inType = "Bias_Dist" Then
            fldList.Add("TransectId")
            fldList.Add("ShorelineId")
            fldList.Add("DistBias")
            ' -1 is the "no uncertainty field" value, tested the same way in AddFields. The two
            ' extra names are added only when an uncertainty field index is given, which keeps
            ' both lists the same length.
            If uncFieldIndex <> -1 Then
                fldList.Add("DistBiasP")
                fldList.Add("DistBiasM")
            End If
        End If
        Return fldList
    End Function
    ''' <summary>
    ''' Checks, in a fixed order, that nine rate fields exist on the layer's class. The first
    ''' missing one is reported in a modal message box and the method returns False without checking
    ''' the rest. Fields whose names carry the confidence-interval suffix are not among those
    ''' tested. The layer and its FeatureClass must not be Nothing.
    ''' </summary>
    Public Function checkFields(ByVal inFeatLayer As IFeatureLayer) As Boolean
        Dim fldIdx As Integer
        Dim inFeat As IFeatureClass
        Dim inFields As IFields

        inFeat = inFeatLayer.FeatureClass
        inFields = inFeat.Fields

        fldIdx = inFields.FindField("EPR")
        If fldIdx = -1 Then
            MsgBox("EPR Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        fldIdx = inFields.FindField("JKR")
        If fldIdx = -1 Then
            MsgBox("JKR Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        fldIdx = inFields.FindField("WLR")
        If fldIdx = -1 Then
            MsgBox("WLR Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        fldIdx = inFields.FindField("WR2")
        If fldIdx = -1 Then
            MsgBox("WR2 Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        fldIdx = inFields.FindField("WSE")
        If fldIdx = -1 Then
            MsgBox("WSE Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        fldIdx = inFields.FindField("LRR")
        If fldIdx = -1 Then
            MsgBox("LRR Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        fldIdx = inFields.FindField("LR2")
        If fldIdx = -1 Then
            MsgBox("LR2 Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        fldIdx = inFields.FindField("LSE")
        If fldIdx = -1 Then
            MsgBox("LSE Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        fldIdx = inFields.FindField("LMS")
        If fldIdx = -1 Then
            MsgBox("LMS Field not found!", MsgBoxStyle.Critical, "Error in Input Data")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns 24 field descriptors: an object-identifier entry, a geometry entry that carries
    ''' geomDef, and then one entry per name from SetTransectFieldNames in the same order. Integer
    ''' and string lengths are set here, and doubles use either length 10, precision 9, scale 2 or
    ''' precision 20, scale 10.
    ''' </summary>
    Public Overridable Function AddTransectFields(ByVal geomDef As IGeometryDef) As ArrayList
        Dim fldList As New ArrayList

        'add OID & Shape field into ArrayList
        'Field 1 & 2
        fldList.Add(SetFieldProperties("object identifier", esriFieldType.esriFieldTypeOID, Nothing, 0, 0, 0))
        fldList.Add(SetFieldProperties("geometry", esriFieldType.esriFieldTypeGeometry, geomDef, 0, 0, 0))

        'add each field property into ArrayList
        'Field 3
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))        'BaselineID
        'Field 4
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))        'TransOrder
        'Field 5
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeString, Nothing, 30, 0, 0))     'ProcTime
        'Field 6
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeString, Nothing, 1, 0, 0))      'Autogen
        'Field 7
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'StartX
        'Field 8
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'StartY
        'Field 9
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'EndX
        'Field 10
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'EndY
        'Field 11
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))       'Azimuth
        'Field 12
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeString, Nothing, 255, 0, 0))    'Shoreline Dates
        'Field 13
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeSmallInteger, Nothing, 4, 4, 0))       'Point Count
        'Field 14
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))       'EPR
        'Field 15
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))       'JKR
        'Field 16
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'WLR
        'Field 17
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'WR2
        'Field 18
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'WSE
        'Field 19
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'WCI
        'Field 20
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'LRR
        'Field 21
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))       'LR2
        'Field 22
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'LSE
        'Field 23
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'LCI
        'Field 24
        fldList.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'LMS

        Return fldList
    End Function

    ''' <summary>
    ''' Returns the bias table's names: TransectId and eleven "B_" rate names, or 34 names when
    ''' inUncFldID is not -1, adding the "BP_" and "BM_" sets. The confidence-interval names get the
    ''' same dot-to-underscore suffix as in SetTransectFieldNames.
    ''' </summary>
    Public Function setBiasFieldNames(ByVal inUncFldID As Integer, Optional ByVal inCIName As String = "") As ArrayList
        Dim fldName As String
        Dim fldLCI As String
        Dim fldWCI As String
        Dim fldList As ArrayList

        If inCIName <> "" Then
            fldName = inCIName.Replace(".", "_")
        Else
            fldName = regutil.ConfidenceInterval.Replace(".", "_")
        End If

        fldLCI = "LCI" + fldName
        fldWCI = "WCI" + fldName

        'Add custom fields
        fldList = New ArrayList

        fldList.Add("TransectId")   'Field 1
        fldList.Add("B_EPR")        'Field 2
        fldList.Add("B_JKR")        'Field 3
        fldList.Add("B_WLR")        'Field 4
        fldList.Add("B_WR2")        'Field 5
        fldList.Add("B_WSE")        'Field 6
        fldList.Add("B_" + fldWCI)  'Field 7
        fldList.Add("B_LRR")        'Field 8
        fldList.Add("B_LR2")        'Field 9
        fldList.Add("B_LSE")        'Field 10
        fldList.Add("B_" + fldLCI)   'Field 11
        fldList.Add("B_LMS")        'Field 12

        ' -1 means no uncertainty field was chosen. In that case the 22 BP_ and BM_ names are left
        ' out entirely.
        If inUncFldID <> -1 Then
            fldList.Add("BP_EPR")        'Field 13
            fldList.Add("BP_JKR")        'Field 14
            fldList.Add("BP_WLR")        'Field 15
            fldList.Add("BP_WR2")        'Field 16
            fldList.Add("BP_WSE")        'Field 17
            fldList.Add("BP_" + fldWCI)  'Field 18
            fldList.Add("BP_LRR")        'Field 19
            fldList.Add("BP_LR2")        'Field 20
            fldList.Add("BP_LSE")        'Field 21
            fldList.Add("BP_" + fldLCI)  'Field 22
            fldList.Add("BP_LMS")        'Field 23
            fldList.Add("BM_EPR")        'Field 24
            fldList.Add("BM_JKR")        'Field 25
            fldList.Add("BM_WLR")        'Field 26
            fldList.Add("BM_WR2")        'Field 27
            fldList.Add("BM_WSE")        'Field 28
            fldList.Add("BM_" + fldWCI)  'Field 29
            fldList.Add("BM_LRR")        'Field 30
            fldList.Add("BM_LR2")        'Field 31
            fldList.Add("BM_LSE")        'Field 32
            fldList.Add("BM_" + fldLCI)   'Field 33
            fldList.Add("BM_LMS")        'Field 34
        End If

        Return fldList
    End Function

    ''' <summary>
    ''' Returns descriptors for the table kind named by inType, always starting with an
    ''' object-identifier entry. Intersect gives 7 entries, Distance 8, and Bias_Dist 4, or 6 when
    ''' uncFldIndex is not -1. Any other inType gives an empty list. The counts pair with
    ''' SetFieldNames, which lists one name for each entry after the identifier.
    ''' </summary>
    Public Overridable Function AddFields(ByVal inType As String, Optional ByVal uncFldIndex As Integer = -1) As ArrayList

        'Create new string array
        Dim fld As New ArrayList

        'add each field property into Array List
        If inType = "Intersect" Then
            fld.Add(SetFieldProperties("object identifier", esriFieldType.esriFieldTypeOID, Nothing, 0, 0, 0))      'Field 1
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))      'Field 2
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))      'Field 3
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeString, Nothing, 255, 0, 0))    'Field 4
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 5
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 6
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 7
        ElseIf inType = "Distance" Then
            fld.Add(SetFieldProperties("object identifier", esriFieldType.esriFieldTypeOID, Nothing, 0, 0, 0))      'Field 1
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))      'Field 2
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))      'Field 3
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeString, Nothing, 255, 0, 0))    'Field 4
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 5
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 6
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 7
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 8
        ElseIf inType = "Bias_Dist" Then
            fld.Add(SetFieldProperties("object identifier", esriFieldType.esriFieldTypeOID, Nothing, 0, 0, 0))      'Field 1
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeInteger, Nothing, 8, 8, 0))      'Field 2
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeString, Nothing, 255, 0, 0))    'Field 3
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 4
            If uncFldIndex <> -1 Then
                fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 5
                fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 6
            End If
        End If

        'Return Uncertainty Field Properties
        Return fld
    End Function

    ''' <summary>
    ''' Returns 23 descriptors: an object-identifier entry followed by 22 doubles. When
    ''' uncFieldIndex is not -1, two further blocks of 22 doubles are added, for 67 in all. Each
    ''' double uses either length 10, precision 9, scale 2 or precision 20, scale 10, following the
    ''' same repeating pattern within every block.
    ''' </summary>
    Public Overridable Function AddBiasFields(ByVal uncFieldIndex As Integer) As ArrayList

        'Create new string array
        Dim fld As New ArrayList

        'add each field property into Array List
        'Original Rates
        fld.Add(SetFieldProperties("object identifier", esriFieldType.esriFieldTypeOID, Nothing, 0, 0, 0))      'Field 1
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 2
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 3
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 4
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 5
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 6
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 7
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 8
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 9
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 10
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 11
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 12
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 13
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 14
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 15
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 16
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 17
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 18
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 19
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 20
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 21
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 22
        fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 23

        'Optional Uncertainty Field
        If uncFieldIndex <> -1 Then

            'Uncertainty minus biased
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 24
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 25
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 26
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 27
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 28
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 29
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 30
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 31
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 32
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 33
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 34
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 35
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 36
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 37
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 38
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 39
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 40
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 41
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 42
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 43
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 44
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 45

            'Uncertainty Plus Biased
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 46
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 47
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 48
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 49
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 50
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 51
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 52
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 53
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 54
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 55
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 56
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 57
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 58
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 59
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 60
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 61
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 62
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 10, 9, 2))      'Field 63
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 64
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 65
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 66
            fld.Add(SetFieldProperties("", esriFieldType.esriFieldTypeDouble, Nothing, 0, 20, 10))      'Field 67
        End If

        'Return Uncertainty Field Properties
        Return fld
    End Function

    ''' <summary>
    ''' Computes every value for one transect and adds them to the caller's collections; nothing is
    ''' cleared first, so the caller owns any reset. The original rates and intersection data go
    ''' into transHash under inPolyline, and distance results are appended to valueDistList. When
    ''' biasFieldIndex is not -1, eleven biased rates are appended to valueBiasList. When
    ''' uncFldIndex is also not -1, two more blocks of eleven follow, from the False and True
    ''' passes. valueBiasDistList gets the shoreline ids plus one distance per bias pass, so 2 or 4
    ''' entries in total.
    ''' </summary>
    Public Sub SetTransectFieldValues(ByVal shoreAList As ArrayList, ByVal inPolyline As IPolyline, ByRef transHash As Hashtable, ByVal autoGenerated As Integer, _
    ByVal studentT() As Double, ByVal OidValue As Integer, ByVal dateFieldIndex As Integer, ByVal acuracyFieldIndex As Integer, _
    ByVal acuracy As Double, ByVal isFurthest As Boolean, ByVal transDir As String, ByVal intOID As Integer, _
    ByVal biasFieldIndex As Integer, ByVal uncFldIndex As Integer, _
    ByRef valueBiasList As ArrayList, ByRef valueDistList As ArrayList, ByRef valueBiasDistList As ArrayList, ByVal extendedLog As Boolean)

        Dim shoreIds As String
        Dim shorelineDt As String
        Dim shorePts As Integer
        Dim sortList As SortedList
        Dim transparams As New ArrayList

        ' Set on the shared calculator before the first pass so every CalculateRates call below
        ' uses it.
        m_rates.ExtendedLog = extendedLog

        ' Entries 1 to 22 of transparams follow the name order of SetTransectFieldNames. Five
        ' intersection values are appended after them.
        transparams.Add(OidValue) ' Field 1 & TransectId
        transparams.Add(intOID) ' Field 2 & BaselineId
        transparams.Add(CreateTimestamp()) ' Field 3
        transparams.Add(autoGenerated) ' Field 4
        ' Endpoint coordinates are rounded to two decimals. The line's shape keeps full precision.
        transparams.Add(System.Math.Round(inPolyline.FromPoint.X, 2))
        transparams.Add(System.Math.Round(inPolyline.FromPoint.Y, 2))
        transparams.Add(System.Math.Round(inPolyline.ToPoint.X, 2))
        transparams.Add(System.Math.Round(inPolyline.ToPoint.Y, 2))
        transparams.Add(CalculateAzimuth(inPolyline))

        'Calculate Original Rates
        sortList = m_rates.CalculateRates(shoreAList, inPolyline, dateFieldIndex, acuracyFieldIndex, acuracy, isFurthest, transDir, shoreIds, shorelineDt, shorePts, -1, -1, False)
        ' The getters without a list argument draw their results from m_rates itself. Every pass
        ' therefore runs CalculateRates and then CalculateSums before any getter is read.
        m_rates.CalculateSums(sortList, studentT)

        ' shorelineDt and shorePts are ByRef outputs of CalculateRates, and the bias and uncertainty
        ' passes below overwrite them. The original pass's values must therefore be captured here,
        ' before those passes run.
        transparams.Add(shorelineDt) ' Field 12
        transparams.Add(shorePts) ' Field 13
        transparams.Add(System.Math.Round(m_rates.CalculateEPR(sortList), 2)) ' Field 14
        transparams.Add(System.Math.Round(m_rates.CalculateJKR(sortList), 2)) ' Field 15
        transparams.Add(System.Math.Round(m_rates.CalculateWeightedSlope, 2)) ' Field 16
        transparams.Add(System.Math.Round(m_rates.CalculateWeightedRSquared, 2)) ' Field 17
        transparams.Add(System.Math.Round(m_rates.CalculateWeightedSE, 2)) ' Field 18
        transparams.Add(System.Math.Round(m_rates.CalculateWeightedCI(studentT), 2)) ' Field 19
        transparams.Add(System.Math.Round(m_rates.CalculateSlope(), 2)) ' Field 20
        transparams.Add(System.Math.Round(m_rates.CalculateLR2(), 2)) ' Field 21
        transparams.Add(System.Math.Round(m_rates.CalculateLSE(), 2)) ' Field 22
        transparams.Add(System.Math.Round(m_rates.CalculateLCI(studentT), 2)) ' Field 23
        transparams.Add(System.Math.Round(m_rates.CalculateLMS(sortList), 2)) ' Field 24

        'Calculate Distances
        Dim sce As Double
        Dim distSCE1 As Double
        Dim nsm As Double
        Dim distNSM1 As Double

        ' Both calls return a value and fill a second ByRef output. Each pair is rounded to two
        ' decimals and appended to valueDistList in the order SCE, SCE spread, NSM, NSM spread.
        sce = m_rates.CalculateSCE(sortList, distSCE1)
        nsm = m_rates.CalculateNSM(sortList, distNSM1)

        'Add Distance Values 
        'TransectID
        valueDistList.Add(OidValue)
        'BaselineID
        valueDistList.Add(m_rates.ShorelineIds)
        'SCE
        valueDistList.Add(System.Math.Round(sce, 2))
        'SCE - 1 Sigma
        valueDistList.Add(System.Math.Round(distSCE1, 2))
        'NSM
        valueDistList.Add(System.Math.Round(nsm, 2))
        'NSM - 1 Sigma
        valueDistList.Add(System.Math.Round(distNSM1, 2))

        'Intersections
        transparams.Add(OidValue)
        ' These calculator properties are read before any bias pass runs, so they hold the
        ' original pass's results.
        transparams.Add(m_rates.ShorelineIds)
        transparams.Add(m_rates.Distance)
        transparams.Add(m_rates.XCoord)
        transparams.Add(m_rates.YCoord)


        'Store values into Hashtable
        transHash.Add(inPolyline, transparams)

        'Only write bias calcs if requested
        If biasFieldIndex <> -1 Then
            ' Read before the biased CalculateRates call, so the ids come from the original pass.
            valueBiasDistList.Add(m_rates.ShorelineIds)
            If m_infoSwitch.TraceInfo Then writeLine("Bias Calculation")

            'Calculate Biased Rates
            sortList = m_rates.CalculateRates(shoreAList, inPolyline, dateFieldIndex, acuracyFieldIndex, acuracy, isFurthest, transDir, shoreIds, shorelineDt, shorePts, biasFieldIndex, -1, False)
            m_rates.CalculateSums(sortList, studentT)

            'Add Biased Rates
            valueBiasList.Add(System.Math.Round(m_rates.CalculateEPR(sortList), 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateJKR(sortList), 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedSlope, 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedRSquared, 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedSE, 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedCI(studentT), 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateSlope(), 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateLR2(), 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateLSE(), 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateLCI(studentT), 2))
            valueBiasList.Add(System.Math.Round(m_rates.CalculateLMS(sortList), 2))

            'Add Bias Distance Value
            valueBiasDistList.Add(m_rates.Distance)

            'Only write uncertainty bias calcs if requested
            If uncFldIndex <> -1 Then
                If m_infoSwitch.TraceInfo Then writeLine("Uncertainty Calculation")
                'Calculate Biased Rate Minus Uncertainty
                sortList = m_rates.CalculateRates(shoreAList, inPolyline, dateFieldIndex, acuracyFieldIndex, acuracy, isFurthest, transDir, shoreIds, shorelineDt, shorePts, biasFieldIndex, uncFldIndex, False)
                m_rates.CalculateSums(sortList, studentT)

                'Add Biased Rate and Uncertainty Minus values
                valueBiasList.Add(System.Math.Round(m_rates.CalculateEPR(sortList), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateJKR(sortList), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedSlope, 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedRSquared, 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedSE, 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedCI(studentT), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateSlope(), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateLR2(), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateLSE(), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateLCI(studentT), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateLMS(sortList), 2))

                'Add Bias Distance Value
                valueBiasDistList.Add(m_rates.Distance)

                'Calculate Biased Rate Plus Uncertainty
                sortList = m_rates.CalculateRates(shoreAList, inPolyline, dateFieldIndex, acuracyFieldIndex, acuracy, isFurthest, transDir, shoreIds, shorelineDt, shorePts, biasFieldIndex, uncFldIndex, True)
                m_rates.CalculateSums(sortList, studentT)

                'Add Biased Rate and Uncertainty Plus values
                valueBiasList.Add(System.Math.Round(m_rates.CalculateEPR(sortList), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateJKR(sortList), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedSlope, 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedRSquared, 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedSE, 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateWeightedCI(studentT), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateSlope(), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateLR2(), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateLSE(), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateLCI(studentT), 2))
                valueBiasList.Add(System.Math.Round(m_rates.CalculateLMS(sortList), 2))

                'write uncertainty value
                valueBiasDistList.Add(m_rates.Distance)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Formats the local time as a 19-character string, which fits the 30-character ProcTime field.
    ''' The "/" in a .NET custom format is replaced by the current culture's date separator, so the
    ''' separator can vary by machine.
    ''' </summary>
    Private Function CreateTimestamp() As String

        Return DateTime.Now().ToString("yyyy/MM/dd HH:mm:ss")

    End Function

    ''' <summary>
    ''' Converts the direction between the polyline's end points into a bearing in degrees. The
    ''' vector's azimuth, in radians, is scaled to degrees and shifted by 180, which reverses the
    ''' bearing of the difference vector. Negative results wrap by adding 360. For example, 1.5π
    ''' gives 270 - 180 = 90, and 0.25π gives 45 - 180 = -135, which becomes 225.
    ''' </summary>
    Private Function CalculateAzimuth(ByVal inPolyline As IPolyline) As Double
        Dim pCurve As ICurve
        Dim startPt As IPoint
        Dim endPt As IPoint
        Dim pVector As IVector3D
        Dim pAzimuth As Double

        pCurve = inPolyline
        ' QueryFromPoint and QueryToPoint fill existing point objects, so both points must be
        ' created first.
        startPt = New ESRI.ArcGIS.Geometry.Point
        endPt = New ESRI.ArcGIS.Geometry.Point

        pCurve.QueryFromPoint(startPt)
        pCurve.QueryToPoint(endPt)

        pVector = New Vector3D
        pVector.ConstructDifference(startPt, endPt)
        pAzimuth = pVector.Azimuth * 360 / (2 * Math.PI) - 180
        If pAzimuth < 0 Then pAzimuth = pAzimuth + 360

        Return pAzimuth

    End Function
    ''' <summary>
    ''' Builds a transect of length pLength perpendicular to pPolyline at dAlong, which is a
    ''' distance or a ratio as asRatio says. Returns Nothing when dAlong exceeds the polyline's
    ''' length. A transectDirection of "RIGHT", in any letter case, uses +pLength; any other value
    ''' uses -pLength and puts the line on the opposite side.
    ''' </summary>
    Public Function CreateNormalLine(ByVal pPolyline As IPolyline, ByVal dAlong As Double, ByVal asRatio As Boolean, ByVal pLength As Double, ByVal transectDirection As String) As IPolyline

        ' ReturnType as IPolyline
        Dim pNormalLine As ILine
        Dim pNewPolyline As IPolyline
        Dim pSegColl As ISegmentCollection
        Dim pTopoOp As ITopologicalOperator

        If pPolyline.Length - dAlong >= 0 Then

            ' Create a line as normal line
            pNormalLine = New ESRI.ArcGIS.Geometry.Line

            If UCase(transectDirection) = "RIGHT" Then
                pPolyline.QueryNormal(esriSegmentExtension.esriNoExtension, dAlong, asRatio, pLength, pNormalLine)
            Else
                pPolyline.QueryNormal(esriSegmentExtension.esriNoExtension, dAlong, asRatio, -pLength, pNormalLine)
            End If

            ' Add a segment to polyline
            pSegColl = New ESRI.ArcGIS.Geometry.Polyline
            ' The normal line is wrapped in a new one-segment polyline and simplified, so callers
            ' get an IPolyline rather than a bare segment.
            pSegColl.AddSegment(CType(pNormalLine, ISegment))

            ' Build new polyline to insert the normal at the specific point.
            pNewPolyline = CType(pSegColl, IPolyline)
            pTopoOp = CType(pNewPolyline, ITopologicalOperator)
            pTopoOp.Simplify()
            Return pNewPolyline

        Else

            ' The Point out of polyline distance
            Return Nothing

        End If

    End Function
    ''' <summary>
    ''' Builds a transect whose direction comes from a chord across the baseline instead of the
    ''' tangent at one point. The chord runs from dTwoLeg/2 before dAlong to dTwoLeg/2 after it. For
    ''' example, with dAlong 100 and dTwoLeg 20 it runs from 90 to 110. The perpendicular starts at
    ''' the point at dAlong and runs pLength to the side selected by transectDirection. Returns
    ''' Nothing when dAlong exceeds the polyline's length.
    ''' </summary>
    Public Function CreateNormalLine(ByVal pPolyline As IPolyline, ByVal dAlong As Double, ByVal dTwoLeg As Double, ByVal asRatio As Boolean, ByVal pLength As Double, ByVal transectDirection As String) As IPolyline

        ' ReturnType as IPolyline
        Dim pNormalLine As ILine
        Dim pNewPolyline As IPolyline
        Dim pFromLine As ILine
        Dim pSegColl As ISegmentCollection
        Dim pTopoOp As ITopologicalOperator
        Dim pCenterPt As IPoint
        Dim pGreaterPt As IPoint
        Dim pLessPt As IPoint
        Dim pTo As IConstructPoint
        Dim pFrom As IPoint
        Dim pTmp As Double

        If pPolyline.Length - dAlong >= 0 Then

            pCenterPt = New ESRI.ArcGIS.Geometry.Point
            pLessPt = New ESRI.ArcGIS.Geometry.Point
            pGreaterPt = New ESRI.ArcGIS.Geometry.Point
            pTo = New ESRI.ArcGIS.Geometry.Point
            pFrom = New ESRI.ArcGIS.Geometry.Point
            pFromLine = New ESRI.ArcGIS.Geometry.Line

            ' Create a line as normal line
            pNormalLine = New ESRI.ArcGIS.Geometry.Line

            pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, dAlong, asRatio, pCenterPt)

            ' The two chord ends are measured with the same asRatio setting as dAlong, so dTwoLeg
            ' must use the same units.
            pTmp = dAlong - (dTwoLeg / 2)
            pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, pTmp, asRatio, pLessPt)

            pTmp = dAlong + (dTwoLeg / 2)
            pPolyline.QueryPoint(esriSegmentExtension.esriNoExtension, pTmp, asRatio, pGreaterPt)

            'Set FromLine
            pFromLine.FromPoint = pLessPt
            pFromLine.ToPoint = pGreaterPt

            'Rotate Line
            If UCase(transectDirection) = "RIGHT" Then
                ' The signed pLength picks the side of the chord, as in the other overload. The
                ' constructed point becomes the transect's far end.
                pTo.ConstructPerpendicular(pFromLine, esriSegmentExtension.esriNoExtension, pCenterPt, pLength, True)
            Else
                pTo.ConstructPerpendicular(pFromLine, esriSegmentExtension.esriNoExtension, pCenterPt, -pLength, True)
            End If

            ' Only the reference changes here: pFrom now names the constructed point, and the
            ' point created for pFrom earlier is no longer used.
            pFrom = pTo

            pNormalLine.FromPoint = pCenterPt
            pNormalLine.ToPoint = pFrom

            ' Add a segment to polyline
            pSegColl = New ESRI.ArcGIS.Geometry.Polyline
            pSegColl.AddSegment(CType(pNormalLine, ISegment))

            ' Build new polyline to insert the normal at the specific point.
            pNewPolyline = CType(pSegColl, IPolyline)
            pTopoOp = CType(pNewPolyline, ITopologicalOperator)
            pTopoOp.Simplify()

            Return pNewPolyline
        Else
            ' The Point out of polyline distance
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Writes to System.Diagnostics.Trace with a bracketed local timestamp as the category. Which
    ''' listeners receive it depends on the trace configuration, not on this method.
    ''' </summary>
    Private Sub writeLine(ByVal inStr As String)
        System.Diagnostics.Trace.WriteLine(inStr, "[" + CStr(Date.Now()) + "] ")
    End Sub

    'Sort Baseline Features
    Public Function SortBaselineFeatures(ByVal inBaseFeature As IFeatureCursor) As ArrayList

        Dim baseShape As IFeature
        Dim idField As Integer
        Dim SupBaseline As New ArrayList

        baseShape = inBaseFeature.NextFeature

        If Not baseShape Is Nothing Then
            'Check the ID value
            idField = baseShape.Fields.FindField("ID")

            Do While Not baseShape Is Nothing
                If idField > -1 Then
                    If Not TypeOf baseShape.Value(idField) Is DBNull Then
                        ' The value is converted with CDbl, so zero and negative IDs are dropped,
                        ' and a non-numeric value throws.
                        If CDbl(baseShape.Value(idField)) > 0 Then
                            SupBaseline.Add(baseShape)
                        End If
                    End If
                Else
                    SupBaseline.Add(baseShape)
                End If

                baseShape = inBaseFeature.NextFeature
            Loop

            'Sort List
            If idField > -1 Then
                BubbleSortDouble(SupBaseline, idField)
            End If

        End If

        Return SupBaseline

    End Function
    ''' <summary>
    ''' Ascending numeric bubble sort, the counterpart of BubbleSort. Items swap only when the
    ''' earlier value is strictly greater, so IDs of 3, 1, 2 become 1, 2, 3 and equal IDs keep their
    ''' order. An empty or one-item list is left as it is.
    ''' </summary>
    Public Sub BubbleSortDouble(ByRef sortedList As ArrayList, ByVal fldIndex As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim temp As IFeature
        For i = sortedList.Count - 1 To 0 Step -1
            For j = 1 To i
                If (CType(CType(sortedList.Item(j - 1), IFeature).Value(fldIndex), Double) > CType(CType(sortedList.Item(j), IFeature).Value(fldIndex), Double)) Then
                    temp = sortedList.Item(j - 1)
                    sortedList.Item(j - 1) = sortedList.Item(j)
                    sortedList.Item(j) = temp
                End If
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Returns "Unknown" for a Nothing class. Otherwise it returns the name of the spatial
    ''' reference on the class's shape field. The parameter is ByRef but is never reassigned.
    ''' </summary>
    Public Overridable Function getSpaRef(ByRef featCls As IFeatureClass) As String
        Dim geomDef As IGeometryDef
        Dim spatRefDef As ISpatialReference

        If featCls Is Nothing Then
            Return "Unknown"
        End If


        ' Find the geometry field and save the geometry definition
        geomDef = featCls.Fields.Field(featCls.FindField(featCls.ShapeFieldName)).GeometryDef

        '  Get the spatial reference from the geometry definition
        spatRefDef = geomDef.SpatialReference

        Return spatRefDef.Name
    End Function

    ''' <summary>
    ''' Only tests that the fixed folder path exists; nothing is written or opened, and a missing
    ''' folder gives False.
    ''' </summary>
    Public Function CheckTempDirectory() As Boolean
        ' See if we can write files to temp
        If System.IO.Directory.Exists("c:\temp") Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
