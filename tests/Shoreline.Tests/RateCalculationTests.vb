''' <summary>
''' The rate statistics on shorelines crossed by a transect running north from (0, 0); the
''' expected values are worked out by hand from the distances, dates and accuracies.
''' </summary>
Public Class RateCalculationTests
    ''' <summary>
    ''' The transect runs along the y axis, so a shoreline's distance is the y value where it
    ''' crosses, measured from the origin.
    ''' </summary>
    Private Shared ReadOnly Transect As IPolyline = Poly(0, 0, 0, 300)

    ''' <summary>
    ''' Each spec row holds a date string, then a crossing distance or a polyline, an accuracy, and
    ''' two bias values; DBNull in a slot leaves that value empty. The rows become features in a UTM
    ''' feature class, and their rows are returned in order.
    ''' </summary>
    Private Shared Function Shorelines(ByVal ParamArray specs()() As Object) As ArrayList
        Return New ArrayList(Rows(Jobs.Shorelines(Utm, specs).FeatureClass))
    End Function

    ''' <summary>
    ''' Every call passes the same transect, the same 2 and 3, the same default accuracy of 10, and
    ''' the "RIGHT" side. Only the farthest, bias, uncertainty and negative flags vary, and bias and
    ''' uncertainty default to -1.
    ''' </summary>
    Private Shared Function Rates(ByVal calc As RateCalculation, ByVal shoreList As ArrayList, Optional ByVal farthest As Boolean = False, _
    Optional ByVal bias As Integer = -1, Optional ByVal unc As Integer = -1, Optional ByVal neg As Boolean = False) As SortedList
        ' CalculateRates fills ids, dates and count by reference. This helper discards them; later
        ' tests that check them call CalculateRates directly.
        Dim ids As String = "", dates As String = "", count As Integer
        Return calc.CalculateRates(shoreList, Transect, 2, 3, 10.0, farthest, "RIGHT", ids, dates, count, bias, unc, neg)
    End Function

    <Fact>
    Public Sub EndPointAverageAndJackknifeRates()
        Dim calc As New RateCalculation
        Dim list As SortedList = Rates(calc, Shorelines(Survey))
        ' The net movement of -50 m over the 30 years from the oldest shoreline to the newest
        ' gives -5/3 m a year.
        Assert.Equal(-5 / 3, calc.CalculateEPR(list), 6)
        Assert.Equal(-2.0, calc.CalculateAOE(list), 6)
        Assert.Equal(-17 / 9, calc.CalculateJKR(list), 6)
    End Sub

    <Fact>
    Public Sub SimpleFitOverYearsFromTheFirstDate()
        Dim calc As New RateCalculation
        Dim list As SortedList = Rates(calc, Shorelines(Survey))
        ' Take the distances 100, 80 and 50, which the offshore and bias checks confirm, at 0, 20
        ' and 30 years from the first date. Their least-squares slope is -733.3 / 466.7 = -11/7.
        Assert.Equal(-11 / 7, calc.CalculateLRR(list), 6)
        ' That fit explains 733.3² / (466.7 × 1266.7) of the variance in the distances.
        Assert.Equal(0.9097744, calc.CalculateSimpleRSquared(list), 6)
        ' The residuals are -2.857, 8.571 and -5.714, which sum to 114.29 when squared. With one
        ' degree of freedom left, the standard error is √114.29 = 10.69. This value comes from
        ' state kept by the CalculateLRR call above.
        Assert.Equal(10.690450, calc.CalculateSimpleSE(), 5)
        ' The slope's standard error is 10.69 / √466.7 = 0.4949. Times the 95% t value for one
        ' degree of freedom, 12.706, that gives 6.288.
        Assert.Equal(6.287839, calc.CalculateSimpleCI(Shoreline.Globals.tArray95, list), 5)
    End Sub

    <Fact>
    Public Sub WeightedAndOrdinaryRegressionFromTheSums()
        Dim calc As New RateCalculation
        Dim list As SortedList = Rates(calc, Shorelines(Survey))
        ' CalculateSums must run first; every weighted and ordinary result below reads the sums it
        ' stores.
        calc.CalculateSums(list, Shoreline.Globals.tArray95)
        Assert.Equal(-1.904348, calc.CalculateWeightedSlope(), 5)
        Assert.Equal(0.908610, calc.CalculateWeightedRSquared(), 5)
        Assert.Equal(3.730019, calc.CalculateWeightedSE(), 5)
        Assert.Equal(7.673874, calc.CalculateWeightedCI(Shoreline.Globals.tArray95), 5)
        ' The ordinary regression built from the sums must agree with the simple fit of the
        ' previous test.
        Assert.Equal(-11 / 7, calc.CalculateSlope(), 6)
        Assert.Equal(0.9097744, calc.CalculateLR2(), 6)
        Assert.Equal(10.690450, calc.CalculateLSE(), 5)
        Assert.Equal(6.287839, calc.CalculateLCI(Shoreline.Globals.tArray95), 5)
    End Sub

    <Fact>
    Public Sub EnvelopeAndNetMovementWithTheirAccuracies()
        Dim calc As New RateCalculation
        Dim list As SortedList = Rates(calc, Shorelines(Survey))
        Dim sceAccuracy, nsmAccuracy As Double
        ' The envelope is the widest spread between any two crossings, here 100 - 50. Its accuracy
        ' comes back through the ByRef argument.
        Assert.Equal(50.0, calc.CalculateSCE(list, sceAccuracy), 6)
        Assert.Equal(3.5, sceAccuracy, 6)
        ' Net movement is the newest distance minus the oldest, so the shoreline retreating from
        ' 100 to 50 gives -50.
        Assert.Equal(-50.0, calc.CalculateNSM(list, nsmAccuracy), 6)
        Assert.Equal(3.5, nsmAccuracy, 6)
        ' A shoreline without an accuracy takes the default of 10, not the one before it.
        list = Rates(calc, Shorelines(Survey(0), Survey(1), New Object() {"1/1/2010", 50.0, DBNull.Value, 0.0, 0.0}))
        calc.CalculateNSM(list, nsmAccuracy)
        Assert.Equal(5.0, nsmAccuracy, 6)
    End Sub

    <Fact>
    Public Sub OffshoreBaselineTurnsTheSigns()
        ' With the baseline offshore, every rate and movement keeps its size and flips its sign.
        Dim calc As New RateCalculation With {.Offshore = True}
        Dim list As SortedList = Rates(calc, Shorelines(Survey))
        Assert.Equal(5 / 3, calc.CalculateEPR(list), 6)
        Assert.Equal(50.0, calc.CalculateNSM(list, 0), 6)
        calc.CalculateSums(list, Shoreline.Globals.tArray95)
        Assert.Equal(1.904348, calc.CalculateWeightedSlope(), 5)
        Assert.Equal(11 / 7, calc.CalculateSlope(), 6)
        Assert.Equal(11 / 7, calc.CalculateLRR(list), 6)
    End Sub

    <Fact>
    Public Sub LeastMedianOfSquares()
        Dim calc As New RateCalculation
        ' On a line falling 2 m a year the search settles on that slope.
        Dim onLine As SortedList = Rates(calc, Shorelines(New Object() {"1/1/1980", 100.0, 1.0, 0.0, 0.0}, _
            New Object() {"1/1/2000", 60.0, 1.0, 0.0, 0.0}, New Object() {"1/1/2010", 40.0, 1.0, 0.0, 0.0}))
        ' The three points fall exactly 2 m a year, from 100 at 1980 through 60 at 2000 to 40 at
        ' 2010. Any good search therefore lands within the tolerance of -2.
        Assert.InRange(calc.CalculateLMS(onLine), -2.05, -1.95)
        ' The last two a day apart: only their own pair is near vertical. Any slope between those
        ' of the pairs with the oldest, -2 and -1.9, leaves the oldest between them and the same
        ' median error.
        Dim dayApart As SortedList = Rates(calc, Shorelines(New Object() {"1/1/1980", 100.0, 1.0, 0.0, 0.0}, _
            New Object() {"1/1/2010", 40.0, 1.0, 0.0, 0.0}, New Object() {"1/2/2010", 43.0, 1.0, 0.0, 0.0}))
        Assert.InRange(calc.CalculateLMS(dayApart), -2.0, -1.89)
    End Sub

    <Fact>
    Public Sub TooFewShorelinesGiveZero()
        Dim calc As New RateCalculation
        ' A single crossing gives zero for every rate and movement rather than failing.
        Dim one As SortedList = Rates(calc, Shorelines(Survey(0)))
        Assert.Equal(0.0, calc.CalculateEPR(one))
        Assert.Equal(0.0, calc.CalculateAOE(one))
        Assert.Equal(0.0, calc.CalculateJKR(one))
        Assert.Equal(0.0, calc.CalculateLRR(one))
        Assert.Equal(0.0, calc.CalculateNSM(one, 0))
        Assert.Equal(0.0, calc.CalculateSCE(one, 0))

        ' With two crossings the end-point rate still works. Every regression needs a third point,
        ' so each gives zero.
        Dim two As SortedList = Rates(calc, Shorelines(Survey(0), Survey(2)))
        Assert.Equal(-5 / 3, calc.CalculateEPR(two), 6)
        calc.CalculateSums(two, Shoreline.Globals.tArray95)
        Assert.Equal(0.0, calc.CalculateWeightedSlope())
        Assert.Equal(0.0, calc.CalculateSlope())
        Assert.Equal(0.0, calc.CalculateLR2())
        Assert.Equal(0.0, calc.CalculateLSE())
        Assert.Equal(0.0, calc.CalculateLCI(Shoreline.Globals.tArray95))
        Assert.Equal(0.0, calc.CalculateLMS(two))
        Assert.Equal(0.0, calc.CalculateSimpleSE())
    End Sub

    <Fact>
    Public Sub SameDateAndRepeatedCrossingsKeepFarthestOrClosest()
        ' The second and third shorelines share a date and cross at 80 and 90. The fourth crosses
        ' the transect twice, at 60 and at 70.
        Dim shoreList As ArrayList = Shorelines(Survey(0), New Object() {"1/1/2000", 80.0, 3.0, 0.0, 0.0}, New Object() {"1/1/2000", 90.0, 3.0, 0.0, 0.0}, _
            New Object() {"1/1/2010", Poly(-100, 60, 50, 60, 50, 70, -100, 70), 1.5, 0.0, 0.0})
        Dim calc As New RateCalculation
        Dim ids As String = "", dates As String = "", count As Integer
        Dim closest As SortedList = calc.CalculateRates(shoreList, Transect, 2, 3, 10.0, False, "RIGHT", ids, dates, count)
        ' Without the farthest flag, the closest crossing wins both the same-date tie and the
        ' repeated crossing. That leaves one distance per date: 100, 80 and 60.
        Assert.Equal(New Double() {100, 80, 60}, closest.Values.Cast(Of Double).ToArray())
        Assert.Equal(3, count)
        ' Only the ids of the kept shorelines are listed, so shoreline 3, which lost the tie to
        ' shoreline 2, is dropped.
        Assert.Equal("1,2,4", ids)
        Dim farthest As SortedList = calc.CalculateRates(shoreList, Transect, 2, 3, 10.0, True, "RIGHT", ids, dates, count)
        ' The farthest flag keeps the larger value in both cases instead.
        Assert.Equal(New Double() {100, 90, 70}, farthest.Values.Cast(Of Double).ToArray())
        ' The calculator's Distance collection holds the rows kept by its latest call, one per
        ' date.
        Assert.Equal(3, calc.Distance.Count)
    End Sub

    <Fact>
    Public Sub BiasAndUncertaintyShiftTheDistances()
        Dim shoreList As ArrayList = Shorelines(Survey)
        Dim calc As New RateCalculation
        ' Shifted by bias, the second distance grows by 1 and the third by 2, while the first is
        ' unchanged.
        Assert.Equal(New Double() {100, 81, 52}, Rates(calc, shoreList, bias:=4).Values.Cast(Of Double).ToArray())
        ' The uncertainty adds a further 0.5 and 1; with neg set, those amounts are subtracted
        ' instead.
        Assert.Equal(New Double() {100, 81.5, 53}, Rates(calc, shoreList, bias:=4, unc:=5).Values.Cast(Of Double).ToArray())
        Assert.Equal(New Double() {100, 80.5, 51}, Rates(calc, shoreList, bias:=4, unc:=5, neg:=True).Values.Cast(Of Double).ToArray())
        ' A shoreline without a bias takes none from the one before it.
        Dim noBias As ArrayList = Shorelines(Survey(0), Survey(1), New Object() {"1/1/2010", 50.0, 1.5, DBNull.Value, DBNull.Value})
        Assert.Equal(New Double() {100, 81, 50}, Rates(calc, noBias, bias:=4).Values.Cast(Of Double).ToArray())
        ' An offshore baseline subtracts the bias rather than adding it.
        calc.Offshore = True
        Assert.Equal(New Double() {100, 79, 48}, Rates(calc, shoreList, bias:=4).Values.Cast(Of Double).ToArray())
    End Sub
End Class
