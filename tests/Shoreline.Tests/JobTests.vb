Imports System.Drawing
Imports System.IO

''' <summary>
''' The jobs as a user runs them in the host: Default Parameters, Cast transects and Recalculate
''' transects, each started by its command as the host starts it, and the configuration that
''' installation ships.
''' </summary>
Public Class JobTests
    ''' <summary>
    ''' A new geodatabase name for each test instance, in the temp folder.
    ''' </summary>
    Private ReadOnly m_geodatabase As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".mdb")

    Public Sub New()
        ' Cast writes through c:\temp, so the folder is created before each test.
        Directory.CreateDirectory("c:\temp")
    End Sub

    ''' <summary>
    ''' OnCreate must come before OnClick, since the command needs the application first. The click
    ''' leaves the first form in Globals.transectFrm, which is where this reads it from.
    ''' </summary>
    Private Shared Function DefaultParameters() As DefaultTransacts
        Dim command As New DefaultParams
        command.OnCreate(Host())
        command.OnClick()
        Return Shoreline.Globals.transectFrm
    End Function

    ''' <summary>The second form's values as DefaultParams' tests fill them in.</summary>
    Private Shared Sub FillSecondForm(ByVal second As DefaultMisc, ByVal spacing As String)
        Find(Of TextBox)(second, "txtTransectSpacing").Text = spacing
        Find(Of TextBox)(second, "txtTransectLength").Text = "300"
        Find(Of TextBox)(second, "txtTwoLegLength").Text = "40"
        Find(Of ComboBox)(second, "cmbCastDirection").SelectedItem = "Left"
        Find(Of NumericUpDown)(second, "numUpDownWidth").Value = 2
        Find(Of RadioButton)(second, "radOffshore").Checked = True
        Find(Of RadioButton)(second, "radFurthest").Checked = True
        ' Pure red, which the settings read back as 255.
        Find(Of Panel)(second, "panColor").BackColor = Color.FromArgb(255, 0, 0)
    End Sub

    <Fact>
    Public Sub DefaultParametersSavesBothFormsAndRestoresTheDefaults()
        ' With no saved default direction, Restore selects index 1 of the second form's direction
        ' list.
        Dim first As DefaultTransacts = DefaultParameters()
        ' Before any Make Default there is no default direction, and the second entry is chosen.
        ForgetSettings("Default Direction")
        Find(Of Button)(first, "btnRestore").PerformClick()
        Assert.Equal(1, Find(Of ComboBox)(Shoreline.Globals.miscFrm, "cmbCastDirection").SelectedIndex)
        Find(Of ComboBox)(first, "cmbBaselineFC").SelectedItem = "Baseline"
        Find(Of ComboBox)(first, "cmbShorelineFC").SelectedItem = "Shorelines"
        Find(Of ComboBox)(first, "cmbDateField").SelectedItem = "Date_"
        Find(Of ComboBox)(first, "cmbAccuracyField").SelectedItem = "Accuracy"
        Find(Of TextBox)(first, "txtDefaultAccuracy").Text = "4.5"
        Find(Of ComboBox)(first, "cboCI").SelectedItem = "99"
        ' Next opens the second form, Globals.miscFrm, which the asserts below expect to be
        ' visible.
        Find(Of Button)(first, "btnNext").PerformClick()
        Dim second As DefaultMisc = Shoreline.Globals.miscFrm
        Assert.True(second.Visible)
        FillSecondForm(second, "50")
        ' Make Default is pressed before OK, so that the later Restore has these values to bring
        ' back.
        Find(Of Button)(second, "btnDefaults").PerformClick()
        Find(Of Button)(second, "btnOk").PerformClick()

        Dim settings As RegistryUtility = Shoreline.Globals.regutil
        ' Read reloads what was stored, so the asserts check the saved settings and not values
        ' left in the forms.
        settings.Read()
        Assert.Equal(New Object() {50.0, 300.0, 40.0, "Left", 255, 2.0, "Baseline", "Shorelines", "Date_", "Accuracy", 4.5, True, True, "99", False}, _
            New Object() {settings.Steps, settings.TransectLength, settings.TransectLegLength, settings.TransectDirection, settings.TransectLayerColor, _
            settings.TransectLayerWidth, settings.BaselineFeatureLayer, settings.ShorelineFeatureLayer, settings.ShoreLayerDateField, _
            settings.ShoreLayerAccuracyField, settings.DefaultAccuracy, settings.BaselineOffShore, settings.FurthestDistance, settings.ConfidenceInterval, settings.OnOff})

        ' Restore Default brings back what Make Default saved, in both forms.
        FillSecondForm(second, "10")
        Find(Of ComboBox)(second, "cmbCastDirection").SelectedItem = "Right"
        Find(Of RadioButton)(second, "radOnshore").Checked = True
        Find(Of TextBox)(first, "txtDefaultAccuracy").Text = "1"
        ' Restore is pressed on the first form, and the asserts check both forms.
        first.Show()
        Find(Of Button)(first, "btnRestore").PerformClick()
        Assert.Equal(50.0, Find(Of AMS.TextBox.NumericTextBox)(second, "txtTransectSpacing").Double)
        Assert.Equal("Left", Find(Of ComboBox)(second, "cmbCastDirection").SelectedItem)
        Assert.True(Find(Of RadioButton)(second, "radOffshore").Checked)
        Assert.Equal(4.5, Find(Of AMS.TextBox.NumericTextBox)(first, "txtDefaultAccuracy").Double)
    End Sub

    <Fact>
    Public Sub DefaultParametersWithoutASpacingSavesNothing()
        ' A spacing of 125 and the direction Right are saved first, so the checks below can tell
        ' that the refused OK left them unchanged.
        SaveSettings(spacing:=125)
        Dim first As DefaultTransacts = DefaultParameters()
        Find(Of Button)(first, "btnNext").PerformClick()
        Dim second As DefaultMisc = Shoreline.Globals.miscFrm
        FillSecondForm(second, "")
        Dim messages As List(Of String) = Answering(Sub() Find(Of Button)(second, "btnOk").PerformClick())
        Assert.Equal({"Cannot proceed without a Default transect spacing value!"}, messages)
        Shoreline.Globals.regutil.Read()
        ' The form's Left direction was not saved either, so a refusal saves none of the form's
        ' values.
        Assert.Equal(125.0, Shoreline.Globals.regutil.Steps)
        Assert.Equal("Right", Shoreline.Globals.regutil.TransectDirection)
    End Sub

    <Fact>
    Public Sub CastWritesTransectsAndRatesIntoTheGeodatabase()
        SaveSettings()
        Dim app As ArcMap.MxApplication = Host()
        ' The cast shows no message when it succeeds.
        Assert.Empty(Cast(app, m_geodatabase))

        ' Transects is added at the top of the map, and the four tables follow the existing
        ' layers.
        Assert.Equal({"Transects", "Shorelines", "Baseline", "Transects_Intersect", "Transects_Distance", "Transects_Bias", "Transects_BiasInters"}, LayerNames(app))
        Dim transects As List(Of IRow) = Rows(Layer(app, "Transects"))
        ' Every 250 m from the baseline's start at (1000, 0), 300 m north.
        Assert.Equal({1000.0, 0, 1000, 300, 0}, Ends(transects(0)))
        Assert.Equal({0.0, 0, 0, 300, 0}, Ends(transects(4)))
        Assert.Equal(5, transects.Count)
        ' Shorelines 100, 80 and 50 m out in 1980, 2000 and 2010.
        Assert.Equal(-1.67, Value(transects(0), "EPR"))
        ' LRR is the least-squares slope of 100, 80 and 50 against 1980, 2000 and 2010: -733.33 /
        ' 466.67 = -1.57.
        Assert.Equal(-1.57, Value(transects(0), "LRR"))
        ' WLR weights each point by 1 / accuracy squared (0.04, 0.111, 0.444), which gives a slope
        ' of -1.9.
        Assert.Equal(-1.9, Value(transects(0), "WLR"))
        Assert.Equal("1/1/2010,1/1/2000,1/1/1980", Value(transects(0), "ShorelineDates"))
        Dim distance As IRow = Rows(Table(app, "Transects_Distance"))(0)
        ' SCE is the spread of the distances, 100 - 50 = 50; NSM is newest minus oldest, 50 - 100
        ' = -50.
        Assert.Equal(New Object() {1, 1, "1/1/2010,1/1/2000,1/1/1980", 50.0, 3.5, -50.0, 3.5}, _
            {"TransectId", "BaselineId", "ShorelineId", "SCE", "SCE_+-", "NSM", "NSM_+-"}.Select(Function(f) Value(distance, f)).ToArray())
        Dim crossings As List(Of IRow) = Rows(Table(app, "Transects_Intersect"))
        ' Five transects each cross three shorelines, giving 15 rows. Row 4 is the middle crossing
        ' of transect 2, which stands at x = 750 and meets the 2000 shoreline 80 m out.
        Assert.Equal(15, crossings.Count)
        Assert.Equal(New Object() {2, 1, "1/1/2000", 80.0, 750.0, 80.0}, _
            {"TransectId", "BaselineId", "ShorelineId", "Distance", "IntersectX", "IntersectY"}.Select(Function(f) Value(crossings(4), f)).ToArray())
    End Sub

    <Fact>
    Public Sub RecalculateFollowsAMovedTransect()
        SaveSettings()
        Dim app As ArcMap.MxApplication = Host()
        Cast(app, m_geodatabase)
        Dim moved As IFeature = Rows(Layer(app, "Transects"))(1)
        ' The moved transect runs diagonally from (750, 0) to (1050, 300), at azimuth 45.
        moved.Shape = Poly(750, 0, 1050, 300)
        moved.Store()

        Dim command As New RecalculateTransects
        command.OnCreate(app)
        Assert.Empty(Answering(Sub()
                                   command.OnClick()
                                   Dim dialog As ChooseTransectLayer = OpenForm(Of ChooseTransectLayer)()
                                   Dim list As ListBox = Find(Of ListBox)(dialog, "lstLayers")
                                   Assert.Equal({"Transects"}, list.Items.Cast(Of String).ToArray())
                                   list.SelectedIndex = 0
                                   Find(Of Button)(dialog, "btnOk").PerformClick()
                               End Sub))

        Dim transects As List(Of IRow) = Rows(Layer(app, "Transects"))
        ' The ends and azimuth are read again from the new shape.
        Assert.Equal({750.0, 0, 1050, 300, 45}, Ends(transects(1)))
        ' Along the diagonal, each crossing is d times the square root of 2 from the start: (50 -
        ' 100) × 1.414 / 30 = -2.36.
        Assert.Equal(-2.36, Value(transects(1), "EPR"))
        ' The untouched first transect keeps its ends and rate.
        Assert.Equal({1000.0, 0, 1000, 300, 0}, Ends(transects(0)))
        Assert.Equal(-1.67, Value(transects(0), "EPR"))
        ' The moved transect keeps its baseline and its place in order.
        Assert.Equal(New Object() {1, 2}, {"BaselineID", "TransOrder"}.Select(Function(f) Value(transects(1), f)).ToArray())
        Dim crossings As List(Of IRow) = Rows(Table(app, "Transects_Intersect")).Where(Function(r) Value(r, "TransectId") = 2).ToList()
        ' On the diagonal, a shoreline at y = d is crossed at x = 750 + d, giving 800, 830 and
        ' 850.
        Assert.Equal({800.0, 830.0, 850.0}, crossings.Select(Function(r) Math.Round(CDbl(Value(r, "IntersectX")), 2)).ToArray())
        ' The moved transect's three crossings replace its old ones, so the table still holds 15
        ' rows.
        Assert.Equal(15, Rows(Table(app, "Transects_Intersect")).Count)
    End Sub

    <Fact>
    Public Sub InstallationFindsTheConfigurationBesideTheAssembly()
        ' The configuration file is looked for in the folder of the assembly that holds
        ' InstallationConfig.
        Dim config As String = Path.Combine(Path.GetDirectoryName(GetType(InstallationConfig).Assembly.Location), "ArcMap.exe.config")
        Dim switches = XDocument.Load(config).Descendants("switches").Elements("add").ToDictionary(Function(e) e.@name, Function(e) e.@value)
        Assert.Equal("1", switches("ErrorTrace"))
        Assert.Equal("3", switches("InfoTrace"))
        ' A step that fails, here the registration for COM that Mono lacks, fails the setup run.
        Dim failure As Exception = Nothing
        ' Installation shows exactly one message and still throws, and Record.Exception catches
        ' what it throws.
        Assert.Single(Answering(Sub() failure = Record.Exception(Sub() Call New InstallationConfig().Install(New Hashtable))))
        Assert.NotNull(failure)
    End Sub
End Class
