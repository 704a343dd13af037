''' <summary>
''' The public helpers the jobs rest on: DSASUtility's field lists, transects and sorting,
''' MapUtility's lookups, and RegistryUtility's stored settings.
''' </summary>
Public Class UtilityTests
    ''' <summary>
    ''' Rounding to centimetres lets exact arrays be compared despite floating-point noise in the
    ''' geometry.
    ''' </summary>
    Private Shared Function Ends(ByVal line As IPolyline) As Double()
        Return {Math.Round(line.FromPoint.X, 2), Math.Round(line.FromPoint.Y, 2), Math.Round(line.ToPoint.X, 2), Math.Round(line.ToPoint.Y, 2)}
    End Function

    <Fact>
    Public Sub FieldNamesLineUpWithFieldProperties()
        Dim util As New DSASUtility
        ' The level "99.8" appears in names as "99_8"; positions 16 and 20 hold the weighted and
        ' linear confidence-interval fields.
        Dim names As ArrayList = util.SetTransectFieldNames("99.8")
        ' The field list has two more entries than the name list. The table checks below expect a
        ' gap of one.
        Assert.Equal(names.Count + 2, util.AddTransectFields(Nothing).Count)
        Assert.Equal("WCI99_8", names(16))
        Assert.Equal("LCI99_8", names(20))
        For Each tableType As String In {"Intersect", "Distance"}
            Assert.Equal(util.SetFieldNames(tableType).Count + 1, util.AddFields(tableType).Count)
        Next
        Assert.Equal(util.SetFieldNames("Bias_Dist", -1).Count + 1, util.AddFields("Bias_Dist", -1).Count)
        Assert.Equal(util.SetFieldNames("Bias_Dist", 5).Count + 1, util.AddFields("Bias_Dist", 5).Count)
        ' Passing -1 for the bias argument gives the short list of 12 names; passing 5 gives 34.
        Assert.Equal(12, util.setBiasFieldNames(-1, "95").Count)
        Assert.Equal(34, util.setBiasFieldNames(5, "95").Count)
    End Sub

    <Fact>
    Public Sub NormalLinesOnEitherSideAndPastTheEnd()
        Dim util As New DSASUtility
        Dim westward As IPolyline = Poly(1000, 0, 0, 0)
        ' The westward line runs from x = 1000, so 250 m along it is x = 750. Its right side
        ' points north and its left side points south, and the direction matches without regard to
        ' case.
        Assert.Equal(New Double() {750, 0, 750, 300}, Ends(util.CreateNormalLine(westward, 250, False, 300, "RIGHT")))
        Assert.Equal(New Double() {750, 0, 750, -300}, Ends(util.CreateNormalLine(westward, 250, False, 300, "Left")))
        ' A station past the line's length gives no transect at all.
        Assert.Null(util.CreateNormalLine(westward, 1000.5, False, 300, "RIGHT"))
        ' Smoothed: perpendicular to the chord from 10 m before to 10 m after the corner.
        Dim corner As IPolyline = Poly(0, 0, 100, 0, 100, 100)
        ' At the corner (100, 0), a smoothing of 20 takes the chord from (90, 0) to (100, 10). Its
        ' right-hand normal, 50 m long, ends at (135.36, -35.36).
        Assert.Equal(New Double() {100, 0, 135.36, -35.36}, Ends(util.CreateNormalLine(corner, 100, 20, False, 50, "RIGHT")))
        Assert.Null(util.CreateNormalLine(corner, 200.5, 20, False, 50, "RIGHT"))
    End Sub

    <Fact>
    Public Sub BaselinesSortByIdAndDropIdsBelowOne()
        Dim util As New DSASUtility
        Dim withId As IFeatureLayer = MakeLayer("baseline", Utm, {"ID:SmallInteger"}, New Object() {Poly(0, 0, 1, 0), 3}, _
            New Object() {Poly(0, 1, 1, 1), 0}, New Object() {Poly(0, 2, 1, 2), 1}, New Object() {Poly(0, 3, 1, 3), DBNull.Value})
        Dim sorted As ArrayList = util.SortBaselineFeatures(withId.Search(Nothing, False))
        ' The rows carry IDs 3, 0, 1 and null. Sorting by ID puts OID 3 (ID 1) before OID 1 (ID
        ' 3), and IDs 0 and null are dropped.
        Assert.Equal(New Integer() {3, 1}, sorted.Cast(Of IFeature).Select(Function(f) f.OID).ToArray())
        Dim withoutId As IFeatureLayer = MakeLayer("baseline", Utm, {"Name:String"}, New Object() {Poly(0, 0, 1, 0), "b"}, New Object() {Poly(0, 1, 1, 1), "a"})
        ' Without an ID field the features keep their search order; the Name values play no part.
        Assert.Equal(New Integer() {1, 2}, util.SortBaselineFeatures(withoutId.Search(Nothing, False)).Cast(Of IFeature).Select(Function(f) f.OID).ToArray())
    End Sub

    <Fact>
    Public Sub ShorelinesSortNewestFirstWithoutBlankDates()
        Dim layer As IFeatureLayer = MakeLayer("shorelines", Utm, {"Date_:String"}, New Object() {Poly(0, 0, 1, 0), "1/1/1990"}, _
            New Object() {Poly(0, 1, 1, 1), " "}, New Object() {Poly(0, 2, 1, 2), "6/1/2005"}, New Object() {Poly(0, 3, 1, 3), DBNull.Value})
        ' The dates are 1990, a blank, 2005 and null. Newest first gives OID 3 then OID 1, and the
        ' blank and null rows are left out.
        Dim sorted As ArrayList = New DSASUtility().SortShorelinesByDate(layer, 2)
        Assert.Equal(New Integer() {3, 1}, sorted.Cast(Of IFeature).Select(Function(f) f.OID).ToArray())
        ' A missing layer gives Nothing rather than an empty list.
        Assert.Null(New DSASUtility().SortShorelinesByDate(Nothing, 2))
    End Sub

    <Fact>
    Public Sub SpatialReferenceNameAndMeterUnits()
        Dim util As New DSASUtility
        Dim mapUtil As New MapUtility
        Dim meters As IFeatureLayer = MakeLayer("a", Utm, {})
        Dim feet As IFeatureLayer = MakeLayer("b", New ProjectedCoordinateSystem("StatePlane_Feet", New LinearUnit("Foot_US")), {})
        Dim degrees As IFeatureLayer = MakeLayer("c", New GeographicCoordinateSystem("GCS_WGS_1984"), {})
        Assert.Equal("NAD_1983_UTM_Zone_18N", util.getSpaRef(meters.FeatureClass))
        ' A missing feature class reports "Unknown" instead of throwing.
        Assert.Equal("Unknown", util.getSpaRef(Nothing))
        Assert.True(mapUtil.isLinearUnitMeter(meters.FeatureClass))
        ' Only a meter unit passes: both a projected system in feet and a geographic one in
        ' degrees fail.
        Assert.False(mapUtil.isLinearUnitMeter(feet.FeatureClass))
        Assert.False(mapUtil.isLinearUnitMeter(degrees.FeatureClass))
    End Sub

    <Fact>
    Public Sub LayerAndFieldLookups()
        Dim map As New Map
        Dim layer As IFeatureLayer = MakeLayer("Transects", Utm, {"Bias:Double", "LCI90:Double", "LCI99_8:Double"})
        map.AddLayer(layer)
        Dim mapUtil As New MapUtility With {.CurrentMap = map}
        ' Layer and table names match without regard to case.
        Assert.Same(layer, mapUtil.FindFeatureLayerInMap("TRANSECTS"))
        Assert.Null(mapUtil.FindFeatureLayerInMap("Shorelines"))
        ' The suffix after "LCI" comes back with its underscore turned into a dot. A bare "LCI"
        ' field gives an empty string.
        Assert.Equal("99.8", mapUtil.GetLCIName(layer))
        Assert.Equal("", mapUtil.GetLCIName(MakeLayer("plain", Utm, {"LCI:Double"})))
        ' Answering records the messages shown while the delegate runs. A missing "Uncertainty"
        ' field returns -1 silently, and field names match without regard to case.
        Dim messages As List(Of String) = Answering(Sub()
                                                        Assert.Equal(2, mapUtil.GetFieldIndex(layer, "bias"))
                                                        Assert.Equal(-1, mapUtil.GetFieldIndex(layer, "Uncertainty"))
                                                    End Sub)
        Assert.Empty(messages)
        ' A missing "Accuracy" field also returns -1, but raises exactly one message that names
        ' the field.
        messages = Answering(Sub() Assert.Equal(-1, mapUtil.GetFieldIndex(layer, "Accuracy")))
        Assert.Single(messages)
        Assert.Contains("Accuracy", messages(0))
    End Sub

    <Fact>
    Public Sub StandaloneTablesAreFoundAddedOnceAndRemoved()
        Dim map As New Map
        Dim mapUtil As New MapUtility With {.CurrentMap = map}
        Dim table As ITable = MakeTable("T_Intersect", "Distance:Double")
        mapUtil.AddTableToToc(table)
        ' Adding the same table twice leaves one copy in the map.
        mapUtil.AddTableToToc(table)
        Assert.Equal(1, map.StandaloneTableCount)
        Assert.True(mapUtil.TableInMap("t_intersect"))
        Assert.Same(table, mapUtil.FindTableInMap("T_INTERSECT"))
        Assert.Equal(1, mapUtil.GetTableFieldIndex(table, "DISTANCE"))
        ' A missing table gives -1 rather than throwing.
        Assert.Equal(-1, mapUtil.GetTableFieldIndex(Nothing, "Distance"))
        ' After removal the table can no longer be found by either lookup.
        mapUtil.RemoveTableInMap("T_Intersect")
        Assert.False(mapUtil.TableInMap("T_Intersect"))
        Assert.Null(mapUtil.FindTableInMap("T_Intersect"))
    End Sub

    <Fact>
    Public Sub SettingsAreReadBackUnderTheNamesTheyWereWritten()
        ' A fresh key under each run keeps tests from reading one another's stored settings.
        Dim settings As New RegistryUtility("Software\ShorelineTests\" & Guid.NewGuid().ToString())
        settings.Write(50, 300, 40, "Left", "255", 2, "baseline", "shorelines", "Date_", "Accuracy", 4, True, True, "99", True)
        settings.Read()
        ' Numbers come back as Double and the color string as an Integer, so the expected values
        ' carry those types.
        Assert.Equal(New Object() {50.0, 300.0, 40.0, "Left", 255, 2.0, "baseline", "shorelines", "Date_", "Accuracy", 4.0, True, True, "99", True}, _
            New Object() {settings.Steps, settings.TransectLength, settings.TransectLegLength, settings.TransectDirection, settings.TransectLayerColor, _
            settings.TransectLayerWidth, settings.BaselineFeatureLayer, settings.ShorelineFeatureLayer, settings.ShoreLayerDateField, _
            settings.ShoreLayerAccuracyField, settings.DefaultAccuracy, settings.BaselineOffShore, settings.FurthestDistance, settings.ConfidenceInterval, settings.OnOff})

        settings.WriteDefaults(100, 250, 20, "Right", "49152", 1, "b2", "s2", "D2", "A2", 6, False, False, "95", False)
        settings.ReadDefaults()
        ' Width and the on/off flag are written here but left out of the comparison.
        Assert.Equal(New Object() {100.0, 250.0, 20.0, "Right", 49152, "b2", "s2", "D2", "A2", 6.0, False, False, "95"}, _
            New Object() {settings.Steps, settings.TransectLength, settings.TransectLegLength, settings.TransectDirection, settings.TransectLayerColor, _
            settings.BaselineFeatureLayer, settings.ShorelineFeatureLayer, settings.ShoreLayerDateField, settings.ShoreLayerAccuracyField, _
            settings.DefaultAccuracy, settings.BaselineOffShore, settings.FurthestDistance, settings.ConfidenceInterval})

        settings.Steps = 75
        settings.TransectLength = 500
        settings.TransectLegLength = 30
        settings.TransectDirection = "Right"
        settings.TransectLayerColor = 65280
        settings.BaselineFeatureLayer = "b3"
        settings.ShorelineFeatureLayer = "s3"
        Dim setValues As Func(Of Object()) = Function() New Object() {settings.Steps, settings.TransectLength, settings.TransectLegLength, _
            settings.TransectDirection, settings.TransectLayerColor, settings.BaselineFeatureLayer, settings.ShorelineFeatureLayer}
        ' Seen at once, and saved for the next Read.
        Assert.Equal(New Object() {75.0, 500.0, 30.0, "Right", 65280, "b3", "s3"}, setValues())
        settings.Read()
        Assert.Equal(New Object() {75.0, 500.0, 30.0, "Right", 65280, "b3", "s3"}, setValues())
    End Sub
End Class
