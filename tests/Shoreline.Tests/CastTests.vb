Imports System.IO

''' <summary>
''' The rules the cast rests on, each through NormalCast and its form as the user runs them,
''' and the mistakes the form refuses before anything is written.
''' </summary>
Public Class CastTests
    ''' <summary>
    ''' A geodatabase name that is new for each test instance, in the temp folder, so casts from
    ''' different tests never share an output file.
    ''' </summary>
    Private ReadOnly m_geodatabase As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".mdb")

    ''' <summary>
    ''' The cast needs the folder c:\temp, and the constructor runs before each test, so every test
    ''' starts with it in place.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory("c:\temp")
    End Sub

    ''' <summary>
    ''' Returns the named field's value of each row, in the rows' order, as Objects, so a test can
    ''' compare them as they are or after Cast(Of Double).
    ''' </summary>
    Private Shared Function Of_(ByVal rows As IEnumerable(Of IRow), ByVal fieldName As String) As Object()
        Return rows.Select(Function(r) Value(r, fieldName)).ToArray()
    End Function

    <Fact>
    Public Sub SmoothedCastIsPerpendicularToTheChordAroundEachPoint()
        ' The baseline runs 500 m west, then 707.11 m south-west to (0, -500), 1207.11 m in all.
        ' At 500 m spacing its transects sit at 0, 500 and 1000 m, so the second one lands on the
        ' corner at (500, 0).
        SaveSettings(spacing:=500)
        Dim app As ArcMap.MxApplication = Host(Baselines(Utm, New Object() {Poly(1000, 0, 500, 0, 0, -500), 1, 0, 1}))
        Cast(app, m_geodatabase, smoothed:=True)
        Dim transects As List(Of IRow) = Rows(Layer(app, "Transects"))
        ' The perpendicular to that chord points 22.5 degrees west of north, azimuth 337.5, so the
        ' 300 m transect ends at 500 - 300 sin 22.5 = 385.19 and 300 cos 22.5 = 277.16.
        Assert.Equal(3, transects.Count)
        ' At the corner the chord runs from 20 m before it to 20 m after it, 22.5 degrees south of west.
        Assert.Equal({500.0, 0, 385.19, 277.16, 337.5}, Ends(transects(1)))
    End Sub

    <Fact>
    Public Sub FlipTurnsEachBaselineToFollowThePreviousOne()
        ' Both baselines cast to the left with the default 250 m spacing and 300 m length.
        SaveSettings(direction:="Left")
        Dim app As ArcMap.MxApplication = Host(Baselines(Utm, New Object() {Poly(0, 0, 500, 0), 1, 0, 1}, New Object() {Poly(1000, 0, 500, 0), 2, 0, 1}))
        Cast(app, m_geodatabase, flip:=True)
        ' The second baseline is drawn westward from (1000, 0). Flipped to follow the first, it
        ' starts at (500, 0), where the first ends, so its transects start at 500, 750 and 1000,
        ' and casting left of an eastward line puts their ends 300 m north.
        Dim second = Rows(Layer(app, "Transects")).Where(Function(r) Value(r, "BaselineID") = 2).ToList()
        Assert.Equal({500.0, 750, 1000}, Of_(second, "StartX").Cast(Of Double))
        Assert.Equal({300.0, 300, 300}, Of_(second, "EndY").Cast(Of Double))
    End Sub

    <Fact>
    Public Sub EachBaselineCanSetItsOwnSideAndDirection()
        ' With onOff set, the Offshore and CastDir fields of each baseline row override the saved
        ' side and direction.
        SaveSettings(onOff:=True)
        ' The first runs east, casts left (north) and is offshore; the second casts right (south).
        Dim app As ArcMap.MxApplication = Host(Baselines(Utm, New Object() {Poly(0, 0, 1000, 0), 1, 1, 0}, New Object() {Poly(0, -10, 1000, -10), 2, 0, 1}))
        Cast(app, m_geodatabase)
        Dim transects As List(Of IRow) = Rows(Layer(app, "Transects"))
        Assert.Equal({0.0, 0, 0, 300, 0}, Ends(transects(0)))
        ' Against an offshore baseline, the shorelines moving 50 m toward it over 30 years give
        ' +1.67 and an NSM of +50, where the onshore default host gives -1.67 and -50.
        Assert.Equal(1.67, Value(transects(0), "EPR"))
        Assert.Equal(50.0, Value(Rows(Table(app, "Transects_Distance"))(0), "NSM"))
        ' The first baseline's 1000 m gives transects 0 to 4, so index 5 is the first on the
        ' second baseline. Cast south from y = -10, it crosses none of the shorelines at 100, 80
        ' and 50, and its EPR is stored as 0.
        Assert.Equal({0.0, -10, 0, -310, 180}, Ends(transects(5)))
        Assert.Equal(0.0, Value(transects(5), "EPR"))
    End Sub

    <Fact>
    Public Sub FarthestOrClosestOfTheSameDate()
        ' A second 2010 shoreline is added, 60 m out. Closest keeps 50, so NSM = 50 - 100 = -50;
        ' farthest keeps 60, so NSM = -40. Either way only three dates are counted.
        Dim shorelines()() As Object = Survey.Concat({New Object() {"1/1/2010", 60.0, 1.5, 0.0, 0.0}}).ToArray()
        For Each farthest As Boolean In {False, True}
            SaveSettings(farthest:=farthest)
            Dim app As ArcMap.MxApplication = Host(shoreline:=Jobs.Shorelines(Utm, shorelines))
            ' Each pass casts into a new geodatabase, so the second pass writes into an empty one.
            Cast(app, Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".mdb"))
            Assert.Equal(If(farthest, -40.0, -50.0), Value(Rows(Table(app, "Transects_Distance"))(0), "NSM"))
            Assert.Equal(3S, Value(Rows(Layer(app, "Transects"))(0), "PointCNT"))
        Next
    End Sub

    <Fact>
    Public Sub BiasAndUncertaintyTablesHoldEachPass()
        SaveSettings()
        Dim app As ArcMap.MxApplication = Host()
        Cast(app, m_geodatabase)
        ' EPR takes the end points over the 30 years: (52 - 100) / 30 = -1.6, (53 - 100) / 30 =
        ' -1.57 and (51 - 100) / 30 = -1.63.
        Dim bias As IRow = Rows(Table(app, "Transects_Bias"))(0)
        ' Biased distances 100, 81 and 52; with the uncertainty added 100, 81.5 and 53, taken off
        ' 100, 80.5 and 51.
        Assert.Equal(New Object() {1.0, -1.6, -1.57, -1.63, -1.8, -1.87}, _
            {"TransectId", "B_EPR", "BP_EPR", "BM_EPR", "BP_WLR", "BM_WLR"}.Select(Function(f) Value(bias, f)).ToArray())
        ' The crossings of transect 1 come newest first, as the asserts on date and distance below
        ' expect.
        Dim crossings = Rows(Table(app, "Transects_BiasInters")).Where(Function(r) Value(r, "TransectId") = 1).ToList()
        Assert.Equal(New Object() {"1/1/2010", "1/1/2000", "1/1/1980"}, Of_(crossings, "ShorelineId"))
        Assert.Equal({52.0, 81, 100}, Of_(crossings, "DistBias").Cast(Of Double))
        Assert.Equal({53.0, 81.5, 100}, Of_(crossings, "DistBiasP").Cast(Of Double))
        Assert.Equal({51.0, 80.5, 100}, Of_(crossings, "DistBiasM").Cast(Of Double))
    End Sub

    <Fact>
    Public Sub ASelectionLimitsTheBaselines()
        SaveSettings()
        Dim baseline As IFeatureLayer = Baselines(Utm, New Object() {Poly(1000, 0, 0, 0), 1, 0, 1}, New Object() {Poly(1000, -10, 0, -10), 2, 0, 1})
        ' With feature 2 selected, only that baseline is cast: five transects for 1000 m at 250 m
        ' spacing, all carrying ID 2.
        CType(baseline, IFeatureSelection).SelectionSet.Add(2)
        Dim app As ArcMap.MxApplication = Host(baseline)
        Cast(app, m_geodatabase)
        Assert.Equal({2, 2, 2, 2, 2}, Of_(Rows(Layer(app, "Transects")), "BaselineID").Cast(Of Integer))
    End Sub

    <Fact>
    Public Sub TheFormRefusesMistakesBeforeWritingAnything()
        Dim geographic As ISpatialReference = New GeographicCoordinateSystem("GCS_WGS_1984")
        Dim otherZone As ISpatialReference = New ProjectedCoordinateSystem("NAD_1983_UTM_Zone_19N", New LinearUnit("Meter"))
        Dim cases As New Dictionary(Of String, Func(Of List(Of String)))
        cases.Add("Please browse to a personal geodatabase", Function() Cast(Host(), ""))
        cases.Add("name conflicts with input", Function() Cast(Host(), m_geodatabase, "BASELINE"))
        cases.Add("Baseline layer is either not projected", Function() Cast(Host(Baselines(geographic, New Object() {Poly(1000, 0, 0, 0), 1, 0, 1})), m_geodatabase))
        cases.Add("must be in the same coordinate system", Function() Cast(Host(shoreline:=Jobs.Shorelines(otherZone, Survey)), m_geodatabase))
        ' With the saved layer names removed, the form has no baseline name to look for, which
        ' leaves the gap in the message.
        cases.Add("Baseline layer  not found in map", Function()
                                                                  ForgetSettings("Baseline", "Shoreline")
                                                                  Return Cast(Host(), m_geodatabase)
                                                              End Function)
        cases.Add("No Baselines with ID > 0", Function() Cast(Host(Baselines(Utm, New Object() {Poly(1000, 0, 0, 0), 0, 0, 1})), m_geodatabase))
        cases.Add("should be of type 'text'", Function()
                                                                 ' Accuracy is a Double field, so naming it as the
                                                                 ' date field is refused.
                                                                 SaveSettings(dateField:="Accuracy")
                                                                 Return Cast(Host(), m_geodatabase)
                                                             End Function)
        cases.Add("directory not found", Function()
                                                          ' The Finally puts the folder back even when the
                                                          ' cast throws, so later cases and tests still find
                                                          ' it.
                                                          Directory.Delete("c:\temp")
                                                          Try
                                                              Return Cast(Host(), m_geodatabase)
                                                          Finally
                                                              Directory.CreateDirectory("c:\temp")
                                                          End Try
                                                      End Function)
        For Each check In cases
            ' Saving the settings again before each case undoes anything an earlier case changed,
            ' such as the date field or the forgotten layer names.
            SaveSettings()
            Dim messages As List(Of String) = check.Value.Invoke()
            Assert.Single(messages)
            Assert.Contains(check.Key, messages(0))
        Next
        ' After every refusal, the geodatabase still holds no Transects feature class.
        Dim workspace As IWorkspace2 = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory().OpenFromFile(m_geodatabase, 0)
        Assert.False(workspace.NameExists(esriDatasetType.esriDTFeatureClass, "Transects"))
    End Sub
End Class

''' <summary>The layers the recalculation refuses to touch.</summary>
Public Class RecalculateTests
    <Fact>
    Public Sub OnlyAChosenTransectLayerIsRecalculated()
        Directory.CreateDirectory("c:\temp")
        SaveSettings()
        Dim app As ArcMap.MxApplication = Host()
        ' A layer that is not a transect layer, with an EPR value that must survive the attempt.
        Dim roads As IFeatureLayer = MakeLayer("Roads", Utm, {"EPR:Double"}, New Object() {Poly(0, 0, 1, 1), 7.0})
        app.Document.Map.AddLayer(roads)
        Dim command As New RecalculateTransects
        command.OnCreate(app)
        ' Choosing nothing and choosing Roads each produce exactly one message and change nothing.
        For Each choice As String In {Nothing, "Roads"}
            Dim messages As List(Of String) = Answering(Sub()
                                                             command.OnClick()
                                                             Dim dialog As ChooseTransectLayer = OpenForm(Of ChooseTransectLayer)()
                                                             Find(Of ListBox)(dialog, "lstLayers").SelectedItem = choice
                                                             Find(Of Button)(dialog, "btnOk").PerformClick()
                                                         End Sub)
            Assert.Equal(If(choice Is Nothing, "Please choose a transect layer!", "JKR Field not found!"), Assert.Single(messages))
        Next
        Assert.Equal({"Roads", "Shorelines", "Baseline"}, LayerNames(app))
        Assert.Equal(7.0, Value(Rows(roads.FeatureClass)(0), "EPR"))

        ' With no baseline or shoreline saved yet, every layer is offered.
        ForgetSettings("Baseline", "Shoreline")
        ' No message is shown, and the list holds all three layers in map order. With the settings
        ' saved, the list leaves the saved baseline and shoreline layers out, as
        ' RecalculateFollowsAMovedTransect shows with only Transects offered.
        Assert.Empty(Answering(Sub()
                                   command.OnClick()
                                   Assert.Equal({"Roads", "Shorelines", "Baseline"}, Find(Of ListBox)(OpenForm(Of ChooseTransectLayer)(), "lstLayers").Items.Cast(Of String).ToArray())
                               End Sub))
    End Sub
End Class
