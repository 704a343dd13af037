' Measures where each dated shoreline crosses a transect and derives change statistics from those
' distances. CalculateRates must run first. It intersects the transect with every shoreline and
' keeps one distance per date in a date-sorted list: the nearest or farthest crossing, plus an
' optional offset. It also fills the per-date accuracy list that the weighting, SCE and NSM read
' by index. The rate methods then take that list, and each regression stage leaves sums, slopes
' and sample counts in fields that the next stage reads, so the call order matters. The offshore
' flag reverses signs, either through YearInterval for values measured from dates, or by negating
' a finished offset, slope or distance.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Public Class RateCalculation
    ''' <summary>
    ''' Turns on the detailed LMS trace output; it has effect only together with the info trace
    ''' switch, since each use tests both.
    ''' </summary>
    Private blnExtendedlog As Boolean = False

    ''' <summary>
    ''' Results of the weighted regression. CalculateWeightedSlope and CalculateWeightedSE fill
    ''' them, and the R² and CI steps that follow those calls read them.
    ''' </summary>
    Private m_wSlope As Double = 0
    Private m_wRSquared As Double = 0
    Private m_wSEy As Double = 0
    Private m_wCI As Double = 0

    ''' <summary>
    ''' State of the simple regression over years counted from the first date. CalculateLRR sets the
    ''' slope, means and sample count; CalculateSimpleRSquared sets the intercept and both sums of
    ''' squares; CalculateSimpleSE and CalculateSimpleCI read them. These calls must run in that
    ''' order on the same list.
    ''' </summary>
    Private m_sSlope As Double = 0
    Private m_sRSquared As Double
    Private m_sSEy As Double
    Private m_sCI As Double
    Private m_sMeanX As Double = 0
    Private m_sMeanY As Double = 0
    Private m_sIntercept As Double = 0
    Private m_sSumSquareTotal As Double = 0
    Private m_sSumSquareResiduals As Double = 0
    ''' <summary>
    ''' Number of accuracy weights seen by the last CalculateSums; the weighted and ordinary getters
    ''' return 0 while it is below 3.
    ''' </summary>
    Private m_wSampleCount As Integer = 0
    ''' <summary>
    ''' Sample count for the simple regression, set again by CalculateLRR and
    ''' CalculateSimpleRSquared. After CalculateJKR it holds one less than the list size, because
    ''' the last subset it fitted had one entry removed.
    ''' </summary>
    Private m_sSampleCount As Integer = 0

    ''' <summary>
    ''' Centred weighted sums from CalculateSums, for example Sxx = Σw·x² − W·x̄w², where x is the
    ''' decimal year and W the sum of weights.
    ''' </summary>
    Private m_sumsqXX As Double = 0
    Private m_sumsqXY As Double = 0
    Private m_sumsqYY As Double = 0
    ''' <summary>
    ''' The same centred sums with every weight equal to one, read by CalculateSlope, CalculateLR2,
    ''' CalculateLSE and CalculateLCI.
    ''' </summary>
    Private m_sumsqXXordinary As Double = 0
    Private m_sumsqXYordinary As Double = 0
    Private m_sumsqYYordinary As Double = 0
    Private m_sumsq_reg As Double = 0
    ''' <summary>
    ''' CalculateLMS also overwrites m_Slope, so CalculateLR2 uses whichever of CalculateSlope or
    ''' CalculateLMS ran last.
    ''' </summary>
    Private m_LCI As Double = 0
    Private m_Slope As Double = 0
    Private m_SlopeUncy As Double = 0
    Private m_LR2 As Double = 0
    Private m_LSE As Double = 0

    'Holds the accuracy value of the intersected shorelines
    Private m_accuracy As ArrayList
    ''' <summary>
    ''' Accuracy keyed by shoreline date. CalculateRates uses it to put m_accuracy into date order,
    ''' so that index i matches entry i of the returned list.
    ''' </summary>
    Private m_accuracySort As SortedList
    ''' <summary>
    ''' When set, bias offsets, finished slopes and net movement are negated, and YearInterval runs
    ''' backwards.
    ''' </summary>
    Private m_offshore As Boolean

    ''' <summary>
    ''' TraceSwitch levels are read from the trace configuration under the names given;
    ''' m_infoSwitch.TraceInfo gates the diagnostic output in this class.
    ''' </summary>
    Private m_errorSwitch As New TraceSwitch("ErrorTrace", "Error Trace")
    Private m_infoSwitch As New TraceSwitch("InfoTrace", "Info Trace")

#Region "Properties"
    ''' <summary>
    ''' Per-date selections from the last CalculateRates call, kept in the order dates were first
    ''' met rather than in date order. Each entry holds the shoreline's date-field value, which
    ''' CalculateRates matches against to find the row to replace.
    ''' </summary>
    Public Property ShorelineIds() As ArrayList
        Get
            Return m_shoreids
        End Get
        Set(ByVal Value As ArrayList)
            m_shoreids = Value
        End Set
    End Property
    Public Property Distance() As ArrayList
        Get
            Return m_distance
        End Get
        Set(ByVal Value As ArrayList)
            m_distance = Value
        End Set
    End Property
    Public Property XCoord() As ArrayList
        Get
            Return m_xcoord
        End Get
        Set(ByVal Value As ArrayList)
            m_xcoord = Value
        End Set
    End Property
    Public Property YCoord() As ArrayList
        Get
            Return m_ycoord
        End Get
        Set(ByVal Value As ArrayList)
            m_ycoord = Value
        End Set
    End Property
    ''' <summary>
    ''' Set this before CalculateRates, since it changes the sign of bias offsets during
    ''' intersection as well as the signs of results afterwards.
    ''' </summary>
    Public Property Offshore() As Boolean
        Get
            Return m_offshore
        End Get
        Set(ByVal Value As Boolean)
            m_offshore = Value
        End Set
    End Property

    Public Property ExtendedLog() As Boolean
        Get
            Return blnExtendedlog
        End Get
        Set(ByVal Value As Boolean)
            blnExtendedlog = Value
        End Set
    End Property


#End Region
    'Holds the shoreline ids that are intersected 
    Private m_shoreids As ArrayList
    ''' <summary>
    ''' Distance and X/Y of the chosen crossing, parallel to m_shoreids by index.
    ''' </summary>
    Private m_distance As ArrayList
    Private m_xcoord As ArrayList
    Private m_ycoord As ArrayList

#Region "Private Calculation Methods"

    ''' <summary>
    ''' Returns a SortedList from shoreline date to distance along the transect, or Nothing when the
    ''' transect or the shoreline list is missing or empty. Shorelines that miss the transect are
    ''' skipped. Where several share a date, the farther or nearer crossing wins, depending on
    ''' farthest. The ByRef strings list the dates and OIDs of the first shoreline seen for each
    ''' date, and pointCount counts those shorelines. An index of -1 turns off the bias or
    ''' uncertainty field.
    ''' </summary>
    Public Function CalculateRates(ByVal shoreList As ArrayList, ByVal transPoly As IPolyline, ByVal dateFieldIndex As Integer, ByVal acuracyFieldIndex As Integer, _
                     ByVal defaultAcuracy As Double, ByVal farthest As Boolean, ByVal transDir As String, ByRef intersectShoreIds As String, ByRef intersectDates As String, _
                     ByRef pointCount As Integer, Optional ByVal biasFieldIndex As Integer = -1, Optional ByVal uncFieldIndex As Integer = -1, Optional ByVal blnNeg As Boolean = False) As SortedList
        Dim k As Integer
        Dim returnSortedList As New SortedList()
        Dim transectAccuracy As Double
        Dim inShoreline As Boolean
        Dim dist As Double
        Dim longDist As Double
        Dim intersectionDate As Date
        Dim blnadd As Boolean

        Dim intersectPoint As IPoint
        Dim pointCollection As IGeometryCollection
        Dim i As Integer

        transectAccuracy = 0
        If transPoly Is Nothing Then
            Return Nothing

        End If
        If transPoly.IsEmpty Then
            Return Nothing
        End If
        If shoreList Is Nothing Then
            Return Nothing
        End If
        If shoreList.Count = 0 Then
            Return Nothing
        End If

        ' Outputs start empty, so a transect that crosses nothing returns an empty list, empty
        ' strings and a zero count.
        intersectShoreIds = ""
        intersectDates = ""
        pointCount = 0

        ' Per-call state is replaced rather than appended to, so the properties and m_accuracy
        ' describe only this transect.
        m_accuracy = New ArrayList
        m_accuracySort = New SortedList
        m_shoreids = New ArrayList
        m_distance = New ArrayList
        m_xcoord = New ArrayList
        m_ycoord = New ArrayList
        ' One topological operator on the transect is reused for every shoreline.
        Dim t_intersector As ITopologicalOperator = transPoly

        Dim p_coord As IPoint
        Dim shoreln As IFeature
        Dim p_longcoord As IPoint
        Dim j As Integer
        Dim bias As Double = 0.0R
        Dim uncertainty As Double = 0.0R
        For i = 0 To shoreList.Count - 1
            inShoreline = False
            dist = 0
            longDist = 0
            p_longcoord = Nothing
            p_coord = Nothing
            ' A shoreline with no bias or accuracy value of its own takes none from the one before.
            bias = 0.0R
            transectAccuracy = 0

            shoreln = CType(shoreList(i), IFeature)
            blnadd = False
            ' Asking for dimension 0 returns the crossing points. A shoreline that misses the
            ' transect yields an empty collection, matches neither branch and adds nothing.
            pointCollection = t_intersector.Intersect(shoreln.Shape, esriGeometryDimension.esriGeometry0Dimension)

            'Assign the intersected point to the intersectPoint
            'Get the date of intersected shoreline
            If pointCollection.GeometryCount > 0 And pointCollection.GeometryCount <= 1 Then

                ' Single crossing: offset = bias + uncertainty, with the uncertainty negated when
                ' blnNeg, and the whole offset negated when offshore. Example: bias 5 and
                ' uncertainty 2 with blnNeg give 3, and offshore turns that into −3. The
                ' uncertainty is applied only when the bias value is numeric.
                If biasFieldIndex <> -1 Then
                    If IsNumeric(shoreln.Value(biasFieldIndex)) = True Then
                        bias = CDbl(shoreln.Value(biasFieldIndex))
                        If uncFieldIndex <> -1 Then
                            If IsNumeric(shoreln.Value(uncFieldIndex)) = True Then
                                uncertainty = CDbl(shoreln.Value(uncFieldIndex))
                                If blnNeg = True Then
                                    uncertainty = uncertainty * -1
                                End If
                                bias = bias + uncertainty
                            End If
                        End If
                        If m_offshore = True Then
                            bias = bias * (-1)
                        End If
                    End If
                End If

                p_coord = pointCollection.Geometry(0)
                intersectionDate = CType(shoreln.Value(dateFieldIndex), Date)
                If biasFieldIndex <> -1 Then
                    ' Offset and uncertainty are traced only when a bias field was given.
                    If m_infoSwitch.TraceInfo Then
                        writeLine(String.Concat(CStr(intersectionDate), " Offset : ", CStr(bias)))
                        writeLine(String.Concat(CStr(intersectionDate), " Uncertainty : ", CStr(uncertainty)))
                    End If
                End If

                ' If this date already has an entry, the new distance replaces it only when it is
                ' farther (farthest) or nearer (otherwise). The parallel lists are updated at the
                ' same row, and blnadd stays False, so counts, output strings and accuracy keep
                ' reflecting the first shoreline for that date.
                If returnSortedList.Count > 0 Then

                    For j = 0 To returnSortedList.Count - 1
                        If (intersectionDate = CDate(returnSortedList.GetKey(j))) Then

                            inShoreline = True

                            ' find the shoreline that's already been chosed (there's one from this date already in the list of shorelines) 
                            For k = 0 To m_shoreids.Count - 1
                                If CDate(m_shoreids(k)) = intersectionDate Then
                                    Exit For
                                End If
                            Next

                            ' The k found above indexes the parallel lists; finding it depends on
                            ' m_shoreids holding the date value compared there.
                            dist = GetDistanceBetweenTwoPoints(transPoly.FromPoint, p_coord) + bias
                            If farthest = True Then

                                ' find the furthest distance
                                If dist > CDbl(returnSortedList(intersectionDate)) Then
                                    returnSortedList(intersectionDate) = dist
                                    ' set the shoreid, distance, and x,y coords for this year to the shoreline that has been selected
                                    m_shoreids.Item(k) = shoreln.Value(dateFieldIndex)
                                    m_distance.Item(k) = dist
                                    m_xcoord.Item(k) = p_coord.X
                                    m_ycoord.Item(k) = p_coord.Y
                                End If
                            Else
                                '' find the shortest distance
                                If dist < CDbl(returnSortedList(intersectionDate)) Then
                                    returnSortedList(intersectionDate) = dist
                                    '' set the shoreid, distance, and x,y coords for this year to the shoreline that has been selected
                                    m_shoreids.Item(k) = shoreln.Value(dateFieldIndex)
                                    m_distance.Item(k) = dist
                                    m_xcoord.Item(k) = p_coord.X
                                    m_ycoord.Item(k) = p_coord.Y
                                End If
                            End If
                        End If
                    Next
                End If

                ' New date: its distance goes into the sorted list and onto the parallel lists. In
                ' the single-crossing case only this path sets blnadd.
                If inShoreline = False Then
                    blnadd = True
                    dist = GetDistanceBetweenTwoPoints(transPoly.FromPoint, p_coord) + bias
                    returnSortedList.Add(intersectionDate, dist)
                    m_shoreids.Add(shoreln.Value(dateFieldIndex))
                    m_distance.Add(dist)
                    m_xcoord.Add(p_coord.X)
                    m_ycoord.Add(p_coord.Y)
                End If

            ElseIf pointCollection.GeometryCount > 1 Then

                ' Several crossings: the offset here uses the bias field alone, negated when
                ' offshore, without the uncertainty field.
                If biasFieldIndex <> -1 Then
                    If IsNumeric(shoreln.Value(biasFieldIndex)) = True Then
                        bias = CDbl(shoreln.Value(biasFieldIndex))
                        If m_offshore = True Then
                            bias = bias * (-1)
                        End If
                    End If
                End If
                ' Picks one crossing per shoreline. The first point always seeds p_longcoord, then
                ' any farther point replaces it (or any nearer point when farthest is False).
                ' Example: crossings at 40 and 55 with no bias give 55 when farthest and 40
                ' otherwise.
                For k = 0 To pointCollection.GeometryCount - 1
                    If farthest = True Then
                        blnadd = True
                        intersectPoint = pointCollection.Geometry(k)
                        longDist = GetDistanceBetweenTwoPoints(transPoly.FromPoint, intersectPoint) + bias

                        If (p_longcoord Is Nothing) Or (longDist > dist) Then
                            p_longcoord = intersectPoint
                            dist = longDist
                        End If
                    Else
                        blnadd = True
                        intersectPoint = pointCollection.Geometry(k)
                        longDist = GetDistanceBetweenTwoPoints(transPoly.FromPoint, intersectPoint) + bias

                        If (p_longcoord Is Nothing) Or (longDist < dist) Then
                            p_longcoord = intersectPoint
                            dist = longDist
                        End If
                    End If
                Next

                intersectionDate = CType(shoreln.Value(dateFieldIndex), Date)
                If returnSortedList.Count > 0 Then

                    For j = 0 To returnSortedList.Count - 1
                        ' Date already present: the blnadd set in the loop above is cleared, and
                        ' the chosen crossing competes with the stored one as in the
                        ' single-crossing branch.
                        If (intersectionDate = CDate(returnSortedList.GetKey(j))) Then
                            ' previous year
                            blnadd = False
                            inShoreline = True

                            ' find the shoreline that's already been chosed (there's one from this date already in the list of shorelines) 
                            For k = 0 To m_shoreids.Count - 1
                                If CDate(m_shoreids(k)) = intersectionDate Then
                                    Exit For
                                End If
                            Next

                            If farthest = True Then

                                ' find the furthest distance
                                If dist > CDbl(returnSortedList(intersectionDate)) Then
                                    returnSortedList(intersectionDate) = dist
                                    ' set the shoreid, distance, and x,y coords for this year to the shoreline that has been selected
                                    m_shoreids.Item(k) = shoreln.Value(dateFieldIndex)
                                    m_distance.Item(k) = dist
                                    m_xcoord.Item(k) = p_longcoord.X
                                    m_ycoord.Item(k) = p_longcoord.Y
                                End If
                            Else

                                '' find the shortest distance
                                If dist < CDbl(returnSortedList(intersectionDate)) Then
                                    returnSortedList(intersectionDate) = dist
                                    '' set the shoreid, distance, and x,y coords for this year to the shoreline that has been selected
                                    m_shoreids.Item(k) = shoreln.Value(dateFieldIndex)
                                    m_distance.Item(k) = dist
                                    m_xcoord.Item(k) = p_longcoord.X
                                    m_ycoord.Item(k) = p_longcoord.Y
                                End If
                            End If
                        End If
                    Next
                End If


                ' The chosen crossing, not the first one found, supplies the stored coordinates.
                If inShoreline = False Then
                    returnSortedList.Add(intersectionDate, dist)
                    m_shoreids.Add(shoreln.Value(dateFieldIndex))
                    m_distance.Add(dist)
                    m_xcoord.Add(p_longcoord.X)
                    m_ycoord.Add(p_longcoord.Y)
                End If
            End If

            ' For each shoreline that started a new date, the count rises, and its date and OID
            ' are appended comma-separated to the ByRef outputs.
            If blnadd = True Then
                pointCount += 1
                If intersectDates = "" Then
                    intersectDates = CStr(shoreln.Value(dateFieldIndex))
                Else
                    intersectDates = String.Concat(intersectDates, ",", CStr(shoreln.Value(dateFieldIndex)))
                End If
                If intersectShoreIds = "" Then
                    intersectShoreIds = CStr(shoreln.OID)
                Else
                    intersectShoreIds = String.Concat(intersectShoreIds, ",", CStr(shoreln.OID))
                End If

            End If

            ' Accuracy falls back to defaultAcuracy when the field is null or zero. Only new dates
            ' reach here, which keeps the keys added to m_accuracySort unique.
            If blnadd = True Then
                If (shoreln.Value(acuracyFieldIndex) Is DBNull.Value = False) Then
                    transectAccuracy = CDbl(shoreln.Value(acuracyFieldIndex))
                End If
                If transectAccuracy = 0 Then
                    transectAccuracy = defaultAcuracy
                End If
                ' build the accuracy table
                m_accuracy.Add(transectAccuracy)
                intersectionDate = CType(shoreln.Value(dateFieldIndex), Date)
                m_accuracySort.Add(intersectionDate, transectAccuracy)
            End If

            pointCollection = Nothing
        Next

        ' With two or more entries, m_accuracy is rebuilt from the date-keyed list so its order
        ' matches the returned SortedList; a single entry already lines up.
        Dim icount = m_accuracy.Count - 1
        If (icount > 0) Then
            m_accuracy.Clear()
            For k = 0 To icount
                m_accuracy.Add(m_accuracySort.GetByIndex(k))
            Next
        End If

        Return returnSortedList
    End Function

    ''' <summary>
    ''' Planar Euclidean distance in the units of the point coordinates; for example, (0,0) to (3,4)
    ''' gives 5.
    ''' </summary>
    Private Function GetDistanceBetweenTwoPoints(ByVal startPoint As IPoint, ByVal endPoint As IPoint) As Double
        Dim delX As Double = endPoint.X - startPoint.X
        Dim delY As Double = endPoint.Y - startPoint.Y
        Return Math.Sqrt(delX * delX + delY * delY)
    End Function

    'Given a sorted list , this method will return a calculated end Point Rate 
    Public Function CalculateEPR(ByVal inSortedList As SortedList) As Double
        Dim p_enum As IDictionaryEnumerator
        Dim startIndex As Integer
        Dim lastIndex As Integer
        Dim startDate As Date
        Dim endDate As Date

        startIndex = 0
        lastIndex = inSortedList.Count - 1
        If lastIndex < 1 Then
            Return 0
        End If

        startDate = CType(inSortedList.GetKey(startIndex), Date)
        endDate = CType(inSortedList.GetKey(lastIndex), Date)

        If startDate <> endDate Then
            Return (CDbl(inSortedList.GetByIndex(lastIndex)) - CDbl(inSortedList.GetByIndex(startIndex))) / YearInterval(startDate, endDate)
        End If

        Return 0

    End Function

    'Given a sorted list , this method will return a calculated average of the end pount rates
    Public Function CalculateAOE(ByVal inSortedList As SortedList) As Double
        Dim p_enum As IDictionaryEnumerator
        Dim i As Integer
        Dim aoeTotal As Double = 0
        Dim prevDist As Double
        Dim currentDist As Double
        Dim dist As Double
        Dim prevDate As Date
        Dim currentDate As Date

        Dim lastIndex = inSortedList.Count - 1
        If lastIndex < 1 Then
            Return 0
        End If

        For i = 0 To lastIndex - 1

            prevDate = CType(inSortedList.GetKey(i), Date)
            currentDate = CType(inSortedList.GetKey(i + 1), Date)
            dist = CDbl(inSortedList.GetByIndex(i + 1)) - CDbl(inSortedList.GetByIndex(i))
            aoeTotal += dist / YearInterval(prevDate, currentDate)
        Next
        Return (aoeTotal / lastIndex)


    End Function

    'Given a sorted list , this method will return a calculated jacknifed linear regression rate
    Public Function CalculateJKR(ByVal inSortedList As SortedList) As Double

        Dim newList As SortedList
        Dim count As Integer
        Dim totalSlope As Double
        Dim i As Integer

        count = 0
        totalSlope = 0

        If inSortedList.Count < 2 Then
            Return 0
        End If
        ' Each pass clones the list and drops one entry, so n slopes, each over n−1 points, are
        ' averaged. With two entries every subset has one point, whose slope is 0, so the result
        ' is 0. Each CalculateLRR call overwrites the m_s fields, which then describe the last
        ' subset.
        For i = 0 To inSortedList.Count - 1
            newList = CType(inSortedList.Clone, SortedList)
            newList.RemoveAt(i)

            ' build a sortedlist losing one point each time (each point should be lost once in this "for loop" 
            totalSlope += CalculateLRR(newList)
            count += 1
        Next

        Return totalSlope / count

    End Function

    'Builds the associated squares of distance using the accuracy table 
    'and a array of the one sigma student t values assigned to the associated inverse weighted square of the accuracy

    Public Sub CalculateSums(ByVal inSortedList As SortedList, ByVal tArray() As Double)

        Dim sumW As Double
        Dim p_enum As IDictionaryEnumerator
        Dim dateVal As Double
        Dim distance As Double

        sumW = 0 ' sigma w

        Dim sumWX As Double
        Dim sumWY As Double
        Dim sumWXY As Double
        Dim sumWXX As Double
        Dim sumWYY As Double

        Dim wMeanX As Double
        Dim wMeanY As Double

        Dim sumX As Double
        Dim sumY As Double

        Dim sumYY As Double

        Dim sumXX As Double

        Dim sumXY As Double

        Dim inverseSquare As ArrayList

        Dim meanX As Double
        Dim meanY As Double

        sumWX = 0
        sumWY = 0
        sumWXY = 0
        sumWXX = 0
        sumWYY = 0

        wMeanX = 0 'weighted mean x
        wMeanY = 0 'weighted mean y

        sumX = 0 ' ordinary sigmax
        sumY = 0 ' ordinary sigmay

        sumYY = 0

        sumXX = 0
        sumXY = 0

        meanX = 0
        meanY = 0
        'Calculate the inverse suare from the accuracy table
        inverseSquare = InverseSquareOfAccuracy(m_accuracy)


        TraceInverseValues(inverseSquare, inSortedList)
        ' The sample count comes from the weight list, not the sorted list; the two are expected
        ' to have equal length.
        m_wSampleCount = inverseSquare.Count

        If m_wSampleCount < 3 Then
            Return
        End If

        ' Both enumerators advance in step, pairing entry i of the sorted list with weight i; this
        ' holds because m_accuracy was put into date order.
        p_enum = inSortedList.GetEnumerator()
        Dim i_enum = inverseSquare.GetEnumerator

        'Loop through the list and calculate the ordinary and weighted sums and sums squared
        Do While (p_enum.MoveNext)

            i_enum.MoveNext()
            distance = CType(p_enum.Value, [Double])
            ' x is the absolute decimal year here, unlike CalculateLRR, which counts years from
            ' the first date; the centred sums are unchanged by that shift.
            dateVal = DecimalYear(CType(p_enum.Key, Date))
            ' Calculate the weighted sums, such as sumWX = sigma w(i)*x(i)
            sumW = sumW + CDbl(i_enum.Current)
            sumX = sumX + dateVal


            sumY = sumY + distance


            sumWX = sumWX + CDbl(i_enum.Current) * dateVal


            sumWY = sumWY + CDbl(i_enum.Current) * distance


            sumWXX = sumWXX + CDbl(i_enum.Current) * dateVal * dateVal
            sumWYY = sumWYY + CDbl(i_enum.Current) * distance * distance
            sumWXY = sumWXY + CDbl(i_enum.Current) * dateVal * distance

            sumXX = sumXX + dateVal * dateVal
            sumYY = sumYY + distance * distance
            sumXY = sumXY + dateVal * distance

            If (m_infoSwitch.TraceInfo) Then
                Trace.WriteLine(vbTab & "Inverse Square : " & CStr(dateVal) & "," & CType(i_enum.Current, String))
            End If
        Loop

        ' The centred sums use Σw(x − x̄)² = Σwx² − W·x̄². Example with unit weights and x values
        ' 2000, 2010 and 2020: Σx² − 3·2010² = 12,120,500 − 12,120,300 = 200.
        wMeanX = sumWX / sumW
        wMeanY = sumWY / sumW
        m_sumsqXX = sumWXX - wMeanX * wMeanX * sumW
        m_sumsqYY = sumWYY - wMeanY * wMeanY * sumW
        m_sumsqXY = sumWXY - sumW * wMeanX * wMeanY

        ' The same centring without weights, dividing by the sample count.
        meanX = sumX / m_wSampleCount
        meanY = sumY / m_wSampleCount
        m_sumsqXXordinary = sumXX - meanX * meanX * m_wSampleCount
        m_sumsqYYordinary = sumYY - meanY * meanY * m_wSampleCount
        m_sumsqXYordinary = sumXY - meanX * meanY * m_wSampleCount

        If (m_infoSwitch.TraceInfo) Then

            writeLine("Weighted Sums::")
            Trace.WriteLine(vbTab & "SumW        : " & CStr(sumW))
            Trace.WriteLine(vbTab & "SumX" & vbTab & vbTab & ": " & CStr(sumX))
            Trace.WriteLine(vbTab & "SumY" & vbTab & vbTab & ": " & CStr(sumY))
            Trace.WriteLine(vbTab & "SumWX" & vbTab & vbTab & ": " & CStr(sumWX))
            Trace.WriteLine(vbTab & "SumWY" & vbTab & vbTab & ": " & CStr(sumWY))
            Trace.WriteLine(vbTab & "SumWXX" & vbTab & "    : " & CStr(sumWXX))
            Trace.WriteLine(vbTab & "SumWYY" & vbTab & "    : " & CStr(sumWYY))
            Trace.WriteLine(vbTab & "SumWXY" & vbTab & "    : " & CStr(sumWXY))
            Trace.WriteLine(vbTab & "WMeanX" & vbTab & vbTab & ": " & CStr(wMeanX))
            Trace.WriteLine(vbTab & "WMeanY" & vbTab & vbTab & ": " & CStr(wMeanY))
            Trace.WriteLine(vbTab & "SumsqWXX" & vbTab & ": " & CStr(m_sumsqXX))
            Trace.WriteLine(vbTab & "SumsqWYY" & vbTab & ": " & CStr(m_sumsqYY))
            Trace.WriteLine(vbTab & "SumsqWXY" & vbTab & ": " & CStr(m_sumsqXY))

            writeLine("Ordinary Sums::")
            Trace.WriteLine(vbTab & "MeanX" & vbTab & vbTab & ": " & CStr(meanX))
            Trace.WriteLine(vbTab & "MeanY" & vbTab & vbTab & ": " & CStr(meanY))
            Trace.WriteLine(vbTab & "SigmaXX" & vbTab & ": " & CStr(sumXX))
            Trace.WriteLine(vbTab & "SigmaYY" & vbTab & ": " & CStr(sumYY))
            Trace.WriteLine(vbTab & "SigmaXY" & vbTab & ": " & CStr(sumXY))
            Trace.WriteLine(vbTab & "SumsqXX" & vbTab & ": " & CStr(m_sumsqXXordinary))
            Trace.WriteLine(vbTab & "SumsqYY" & vbTab & ": " & CStr(m_sumsqYYordinary))
            Trace.WriteLine(vbTab & "SumsqXY" & vbTab & ": " & CStr(m_sumsqXYordinary))
        End If

    End Sub

    'Returns an array of square of the inverse of the accuarcy value
    Private Function InverseSquareOfAccuracy(ByRef inAList As ArrayList) As ArrayList

        Dim returnList As New ArrayList
        Dim i_enum As IEnumerator = inAList.GetEnumerator()

        Do While i_enum.MoveNext()
            returnList.Add(1.0 / (CDbl(i_enum.Current) * CDbl(i_enum.Current)))
        Loop
        Return returnList

    End Function

    ''' <summary>
    ''' Weighted slope Sxy/Sxx. It is negated when offshore because CalculateSums takes x from
    ''' DecimalYear rather than from YearInterval. It must follow CalculateSums, and
    ''' CalculateWeightedRSquared later reads m_wSlope.
    ''' </summary>
    Public Function CalculateWeightedSlope() As Double
        If m_wSampleCount < 3 Then
            Return 0
        End If

        m_wSlope = m_sumsqXY / m_sumsqXX
        If m_offshore Then m_wSlope = -m_wSlope
        If (m_infoSwitch.TraceInfo) Then
            writeLine("Weighted slope (WLR) : " + CStr(m_wSlope))
        End If
        Return m_wSlope

    End Function

    ''' <summary>
    ''' R² = b²·Sxx/Syy on the weighted sums. It reads m_wSlope, so CalculateWeightedSlope must run
    ''' first; the offshore sign does not matter because the slope is squared.
    ''' </summary>
    Public Function CalculateWeightedRSquared() As Double
        If m_wSampleCount < 3 Then
            Return 0
        End If

        m_wRSquared = m_wSlope * m_wSlope * m_sumsqXX / m_sumsqYY
        If (m_infoSwitch.TraceInfo) Then
            writeLine("Weighted R squared (WR2) : " + CStr(m_wRSquared))
        End If
        Return m_wRSquared
    End Function

    ''' <summary>
    ''' CI = t·SE/√Sxx, with t taken at index n−3, so three samples use studentT(0) and the array
    ''' needs at least n−2 entries. CalculateWeightedSE must run first to set m_wSEy.
    ''' </summary>
    Public Function CalculateWeightedCI(ByVal studentT() As Double) As Double
        If m_wSampleCount < 3 Then
            Return 0
        End If

        m_wCI = studentT(m_wSampleCount - 3) * m_wSEy / Math.Sqrt(m_sumsqXX)
        If (m_infoSwitch.TraceInfo) Then
            writeLine("Weighted 90% confidence interval (WCI) : " + CStr(m_wCI))
        End If
        Return m_wCI
    End Function

    ''' <summary>
    ''' Residual standard error √((Syy − Sxy²/Sxx)/(n−2)), where n is the number of weights. It is
    ''' reset first, so a short list does not leave an earlier value behind for the CI.
    ''' </summary>
    Public Function CalculateWeightedSE() As Double
        m_wSEy = 0
        If m_wSampleCount < 3 Then
            Return 0
        End If

        m_wSEy = Math.Sqrt((m_sumsqYY - m_sumsqXY * m_sumsqXY / m_sumsqXX) / (m_wSampleCount - 2))

        If (m_infoSwitch.TraceInfo) Then
            writeLine("Weighted standard error (WSE) : " + CStr(m_wSEy))
        End If
        Return m_wSEy

    End Function

    ''' <summary>
    ''' Least-squares slope with x = years since the first date, via b = (nΣxy − ΣxΣy)/(nΣx² −
    ''' (Σx)²). Example: distances 0, 10, 30 on 1 Jan of 2000, 2010 and 2020 give x 0, 10, 20, Σxy
    ''' 700 and Σx² 500, so b = (2100 − 1200)/(1500 − 900) = 1.5. The means are kept for
    ''' CalculateSimpleRSquared.
    ''' </summary>
    Public Function CalculateLRR(ByVal inSortedList As SortedList) As Double
        Dim distFromFirst As Double
        Dim i As Integer
        Dim startDate As Date
        Dim endDate As Date
        Dim yearsumXY As Double
        Dim yearsum As Double
        Dim distsum As Double
        Dim yearsumSQ As Double

        distFromFirst = 0
        yearsum = 0
        distsum = 0
        yearsumSQ = 0
        m_sSampleCount = inSortedList.Count
        If m_sSampleCount < 2 Then
            Return 0
        End If

        For i = 0 To m_sSampleCount - 1

            ' The start is always the first key, so x is 0 for the first entry, and offshore
            ' YearInterval makes every later x negative.
            startDate = CType(inSortedList.GetKey(0), Date)
            endDate = CType(inSortedList.GetKey(i), Date)
            distFromFirst = YearInterval(startDate, endDate)
            yearsum += distFromFirst
            distsum += CDbl(inSortedList.GetByIndex(i))
            yearsumXY += distFromFirst * CDbl(inSortedList.GetByIndex(i))
            yearsumSQ += distFromFirst * distFromFirst

        Next

        m_sMeanX = yearsum / m_sSampleCount
        m_sMeanY = distsum / m_sSampleCount

        m_sSlope = (m_sSampleCount * yearsumXY - yearsum * distsum) / (m_sSampleCount * yearsumSQ - yearsum * yearsum)

        Return m_sSlope

    End Function

    ''' <summary>
    ''' Ordinary slope Sxy/Sxx from CalculateSums, negated when offshore. It returns 0 when every
    ''' distance is equal (Syy = 0), and the result stays in m_Slope for CalculateLR2.
    ''' </summary>
    Public Function CalculateSlope() As Double

        If m_wSampleCount < 3 Then
            m_Slope = 0
        Else
            If m_sumsqYYordinary = 0 Then
                m_Slope = 0
            Else
                m_Slope = m_sumsqXYordinary / m_sumsqXXordinary
                If m_offshore Then m_Slope = -m_Slope
                If (m_infoSwitch.TraceInfo) Then
                    writeLine("LRR : " + CStr(m_Slope))
                End If
            End If
        End If
        Return m_Slope
    End Function

    ''' <summary>
    ''' LR2 = b²·Sxx/Syy using m_Slope; CalculateSlope must run first, or the value comes from
    ''' whatever last set m_Slope.
    ''' </summary>
    Public Function CalculateLR2() As Double

        If m_wSampleCount < 3 Then
            m_LR2 = 0
        Else
            If m_sumsqYYordinary = 0 Then
                m_LR2 = 0
            Else
                m_sumsq_reg = m_Slope * m_Slope * m_sumsqXXordinary
                m_LR2 = m_sumsq_reg / m_sumsqYYordinary

                If (m_infoSwitch.TraceInfo) Then
                    writeLine("SumsqR : " + CStr(m_sumsq_reg))
                    writeLine("LR2 : " + CStr(m_LR2))
                End If
            End If
        End If

        Return m_LR2
    End Function

    ''' <summary>
    ''' LSE = √((Syy − Sxy²/Sxx)/(n−2)) on the ordinary sums, stored in m_LSE for CalculateLCI.
    ''' </summary>
    Public Function CalculateLSE() As Double

        If m_wSampleCount < 3 Then
            m_LSE = 0
        Else
            If m_sumsqXXordinary = 0 Then
                m_LSE = 0
            Else
                Dim sqxy As Double
                Dim sumsqxysqxx As Double
                Dim sumsqyyrem As Double

                sqxy = m_sumsqXYordinary * m_sumsqXYordinary
                sumsqxysqxx = sqxy / m_sumsqXXordinary
                sumsqyyrem = m_sumsqYYordinary - sumsqxysqxx
                m_LSE = Math.Sqrt(sumsqyyrem / (m_wSampleCount - 2))
                If (m_infoSwitch.TraceInfo) Then
                    writeLine("LSE : " + CStr(m_LSE))
                End If
            End If
        End If

        Return m_LSE
    End Function

    ''' <summary>
    ''' The slope uncertainty LSE/√Sxx is scaled by the t value at index n−3; CalculateLSE must run
    ''' first.
    ''' </summary>
    Public Function CalculateLCI(ByVal studentT() As Double) As Double

        If m_wSampleCount < 3 Then
            m_LCI = 0
        Else
            If m_sumsqXXordinary = 0 Then
                m_LCI = 0
            Else
                m_SlopeUncy = m_LSE / Math.Sqrt(m_sumsqXXordinary)
                m_LCI = studentT(m_wSampleCount - 3) * m_SlopeUncy
                If (m_infoSwitch.TraceInfo) Then
                    writeLine("t Value: " + CStr(studentT(m_wSampleCount - 3)))
                    writeLine("Slope Uncy: " + CStr(m_SlopeUncy))
                    writeLine("LCI: " + CStr(m_LCI))
                End If
            End If
        End If

        Return m_LCI
    End Function

    ''' <summary>
    ''' R² of the CalculateLRR line on the same list: intercept = ȳ − b·x̄, then R² = (SST −
    ''' SSR)/SST. Continuing the CalculateLRR example, the intercept is −1.67, the residuals are
    ''' 1.67, −3.33 and 1.67, SSR = 16.67, SST = 466.67, and R² ≈ 0.964. An SST of 0 returns 0.
    ''' </summary>
    Public Function CalculateSimpleRSquared(ByVal inSortedList As SortedList) As Double

        Dim i As Integer = 0
        Dim x As Double
        Dim y As Double

        m_sSumSquareResiduals = 0
        m_sSumSquareTotal = 0
        m_sSampleCount = inSortedList.Count
        Dim returnVal As Double = 0

        If m_sSampleCount < 2 Then
            Return 0
        End If
        m_sIntercept = m_sMeanY - (m_sSlope * m_sMeanX)

        For i = 0 To m_sSampleCount - 1

            x = YearInterval(CType(inSortedList.GetKey(0), Date), CType(inSortedList.GetKey(i), Date))
            y = CType((inSortedList.GetByIndex(i)), [Double])
            m_sSumSquareTotal += ((y - m_sMeanY) * (y - m_sMeanY))
            m_sSumSquareResiduals += ((y - (m_sIntercept + m_sSlope * x)) * (y - (m_sIntercept + m_sSlope * x)))
        Next

        If m_sSumSquareTotal <> 0 Then
            returnVal = (m_sSumSquareTotal - m_sSumSquareResiduals) / m_sSumSquareTotal
        Else
            returnVal = 0
        End If

        Return returnVal

    End Function

    ''' <summary>
    ''' √(SSR/(n−2)), using the SSR and n left by CalculateSimpleRSquared; in the running example
    ''' √16.67 ≈ 4.08. Fewer than three samples give 0.
    ''' </summary>
    Public Function CalculateSimpleSE() As Double

        m_sSEy = 0
        If (m_sSampleCount < 3) Then
            m_sSEy = 0
        Else
            m_sSEy = Math.Sqrt(m_sSumSquareResiduals / (m_sSampleCount - 2))
        End If

        If (m_infoSwitch.TraceInfo) Then
            writeLine("Simple standard error (LSE) : " + CStr(m_sSEy))
        End If
        Return m_sSEy

    End Function

    ''' <summary>
    ''' Recomputes Σ(x − x̄)² on years since the first date, then computes t·SE/√Sxx. Running
    ''' example: 100 + 0 + 100 = 200, so CI = t × 4.08/14.14 ≈ 0.289·t. CalculateSimpleSE must run
    ''' first to set m_sSEy.
    ''' </summary>
    Public Function CalculateSimpleCI(ByVal studentT() As Double, ByVal inSortedList As SortedList) As Double
        Dim i As Integer = 0
        Dim x As Double
        Dim sumsqX As Double = 0

        If m_sSampleCount < 3 Then
            Return 0
        End If

        For i = 0 To inSortedList.Count - 1
            x = YearInterval(CType(inSortedList.GetKey(0), Date), CType(inSortedList.GetKey(i), Date))
            sumsqX += ((x - m_sMeanX) * (x - m_sMeanX))
        Next

        m_sCI = studentT(m_sSampleCount - 3) * m_sSEy / Math.Sqrt(sumsqX)

        If (m_infoSwitch.TraceInfo) Then
            writeLine("Simple 90% Confidence Interval (LCI): " + CStr(m_sCI))
        End If

        Return m_sCI

    End Function

    ''' <summary>
    ''' Spread between the largest and smallest distance; accuracyVal is the absolute difference of
    ''' the accuracies stored at those same indexes in m_accuracy. Ties keep the earliest date
    ''' because the comparisons are strict. Nothing, or fewer than two entries, gives 0 for both.
    ''' </summary>
    Public Function CalculateSCE(ByVal inSortedList As SortedList, ByRef accuracyVal As Double) As Double

        accuracyVal = 0
        Dim distVal As Double
        Dim sceVal As Double
        Dim distanceTemp As Double
        Dim mindist As Double
        Dim maxdist As Double
        Dim accTemp As Double
        Dim minacc As Double
        Dim maxacc As Double
        Dim i As Integer

        distVal = 0
        sceVal = 0

        If (Not (inSortedList) Is Nothing) Then
            If (inSortedList.Count > 1) Then
                ' With exactly two entries the spread is simply |d0 − d1|, whichever is larger.
                If (inSortedList.Count = 2) Then

                    sceVal = Math.Abs(CDbl(inSortedList.GetByIndex(0)) - CDbl(inSortedList.GetByIndex(1)))
                    accuracyVal = (Math.Abs(CDbl(m_accuracy(0)) - CDbl(m_accuracy(1))))
                Else
                    maxdist = CDbl(inSortedList.GetByIndex(0))
                    maxacc = CDbl(m_accuracy(0))

                    For i = 1 To inSortedList.Count - 1
                        If (CDbl(inSortedList.GetByIndex(i)) > maxdist) Then
                            maxdist = CDbl(inSortedList.GetByIndex(i))
                            maxacc = CDbl(m_accuracy(i))
                        End If
                    Next

                    mindist = CDbl(inSortedList.GetByIndex(0))
                    minacc = CDbl(m_accuracy(0))
                    For i = 1 To inSortedList.Count - 1
                        If (CDbl(inSortedList.GetByIndex(i)) < mindist) Then
                            mindist = CDbl(inSortedList.GetByIndex(i))
                            minacc = CDbl(m_accuracy(i))
                        End If
                    Next
                    sceVal = maxdist - mindist
                    accuracyVal = (Math.Abs(maxacc - minacc))
                End If
            End If
        End If
        Return sceVal

    End Function

    ''' <summary>
    ''' Net movement is the last minus the first distance, negated offshore; accVal is |last
    ''' accuracy − first accuracy|. With fewer than two entries it returns 0 and leaves accVal as
    ''' passed in. Example: 100 then 130 gives 30, or −30 offshore.
    ''' </summary>
    Public Function CalculateNSM(ByVal inSortedList As SortedList, ByRef accVal As Double) As Double

        Dim resDist As Double
        Dim startSLCount As Integer
        Dim lastSLCount As Integer

        startSLCount = 0
        lastSLCount = inSortedList.Count - 1
        If lastSLCount < 1 Then
            Return 0
        End If

        accVal = Math.Abs(CDbl(m_accuracy(m_accuracy.Count - 1)) - CDbl(m_accuracy(0)))
        resDist = (CDbl(inSortedList.GetByIndex(lastSLCount)) - CDbl(inSortedList.GetByIndex(startSLCount)))
        If m_offshore Then resDist = -resDist
        Return resDist
    End Function


    ''' <summary>
    ''' Scans line angles for the one whose median squared residual about the modal intercept is
    ''' smallest, then refines around it. Needs at least three entries and overwrites m_Slope.
    ''' </summary>
    Public Function CalculateLMS(ByVal inSortedList As SortedList) As Double
        Dim d_angle As Double
        Dim i As Integer
        Dim d_limit As Double
        Dim minSlope As Integer
        Dim maxSlope As Integer

        Dim angle_0 As Double
        Dim angle_1 As Double

        Dim angle As Double
        Dim slope As Double
        Dim cept As Double
        Dim [error] As Double

        If (inSortedList Is Nothing) Then
            Return 0
        End If

        If (inSortedList.Count < 3) Then
            Return 0
        End If
        Dim i_bins As Integer
        ' d_angle starts at one degree; refinement stops once the error changes by no more than
        ' d_limit = 0.1.
        d_angle = 1.0
        d_limit = 10 ^ -1


        If m_infoSwitch.TraceInfo And blnExtendedlog Then
            writeLine("*****************LMS Calculation Parameters*************")
            writeLine("d_Angle: " + CStr(d_angle) + ", limit: " + CStr(d_limit))
        End If

        ' If every pairwise slope lies within one degree of vertical, no fit is attempted and
        ' m_Slope is set to 2^15 = 32768.
        GetSlopeRange(inSortedList, minSlope, maxSlope)
        If ((minSlope = -90 And maxSlope = -89) Or (minSlope = 89 And maxSlope = 90)) Then
            If (m_infoSwitch.TraceInfo) Then
                writeLine("Min Slope: " + CStr(minSlope) + ", Max Slope: " + CStr(maxSlope))
            End If
            m_Slope = 2 ^ 15
        Else
            ' Otherwise the coarse pass covers −89° to 89° in one-degree steps: i_bins = (180 −
            ' 2)/1 + 1 = 179 angles.
            minSlope = -90
            maxSlope = 90
            If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                writeLine("Min Slope: " + CStr(minSlope) + ", Max Slope: " + CStr(maxSlope))
            End If

            i_bins = (maxSlope - minSlope - 2 * d_angle) / d_angle + 1
            RegressLMSSub(inSortedList, minSlope + 1, maxSlope - 1, i_bins, slope, cept, [error])

            Dim d_check As Double
            Dim prev_error As Double

            ' d_check starts as the coarse error itself, so refinement runs only when that error
            ' exceeds 0.1.
            d_check = [error]
            prev_error = [error]
            If m_infoSwitch.TraceInfo And blnExtendedlog Then
                writeLine("d_Error: " + CStr(Math.Round(d_check, 3)))
            End If

            Do While (d_check > d_limit)
                If m_infoSwitch.TraceInfo And blnExtendedlog Then
                    writeLine("Error Greater than Limit. Recalculating ")
                End If
                ' Each pass cuts the step tenfold and scans 21 angles across two steps, starting
                ' one step below the floor of the current angle. Example: slope 0.5 is 26.565°;
                ' with d_angle 0.1, angle_0 = 26.5 − 0.1 = 26.4 and angle_1 = 26.6, scanned in
                ' 0.01° steps.
                d_angle = 0.1 * d_angle
                If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                    writeLine("Angle Increment (d_Angle): " + CStr(Math.Round(d_angle, 7)))
                End If
                angle = System.Math.Atan(slope) * 180.0 / Math.PI
                angle_0 = Math.Floor(angle / d_angle) * d_angle - d_angle
                angle_1 = angle_0 + 2 * d_angle
                If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                    writeLine("angle_0: " + CStr(angle_0) + ", angle_1: " + CStr(angle_1))
                End If

                RegressLMSSub(inSortedList, angle_0, angle_1, 21, slope, cept, [error])
                ' The loop ends when two successive passes give errors within 0.1 of each other.
                d_check = Math.Abs([error] - prev_error)
                prev_error = [error]
                If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                    writeLine("d_Error: " + CStr(Math.Round(d_check, 3)))
                End If

                If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                    writeLine("old_Error: " + CStr(Math.Round(prev_error, 3)))

                End If

            Loop

            ' The fit uses absolute decimal years, so the sign is flipped here for offshore, as in
            ' the other slope getters.
            If m_offshore Then
                m_Slope = -slope
            Else
                m_Slope = slope
            End If
        End If
        ' Extended logging prints the x (decimal year) and y (distance) arrays for checking the
        ' fit elsewhere.
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("tmp= " + CStr(m_Slope) + "," + CStr(cept) + "," + CStr([error]))

            Trace.Write("x=[")
            For i = 0 To inSortedList.Count - 1
                Trace.Write(CStr(DecimalYear(CType(inSortedList.GetKey(i), Date))))
                If (i < inSortedList.Count - 1) Then
                    Trace.Write(" ")
                End If

            Next
            Trace.Write("]")
            Trace.Write(vbCrLf + "y=[")

            For i = 0 To inSortedList.Count - 1
                Trace.Write(CStr(inSortedList.GetByIndex(i)))
                If (i < inSortedList.Count - 1) Then
                    Trace.Write(" ")
                End If
            Next
            Trace.Write("]" + vbCrLf)
        End If
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("*****************LMS Calculation Ends ****************")
        End If
        If (m_infoSwitch.TraceInfo) Then
            writeLine("LMS: " + CStr(m_Slope))
        End If
        Return m_Slope

    End Function

    ''' <summary>
    ''' Converts the smallest and largest slopes over every pair of entries to whole degrees,
    ''' using floor and ceiling. Needs at least two entries.
    ''' </summary>
    Private Sub GetSlopeRange(ByVal inSortedList As SortedList, ByRef minSlope As Integer, ByRef maxSlope As Integer)
        Dim slopeVal As Double
        Dim currDate As Double
        Dim nextDate As Double
        Dim selDist As Double
        Dim nextDist As Double

        If inSortedList Is Nothing Then
            Return
        End If
        If inSortedList.Count < 2 Then
            Return
        End If

        Dim i As Integer
        Dim j As Integer
        Dim slopeArray As New ArrayList

        ' Every pair i < j gives one slope, so n entries give n(n−1)/2 values.
        For i = 0 To inSortedList.Count - 2
            currDate = DecimalYear(CType(inSortedList.GetKey(i), Date))
            selDist = CDbl(inSortedList.GetByIndex(i))

            For j = i + 1 To inSortedList.Count - 1
                nextDate = DecimalYear(CDate(inSortedList.GetKey(j)))
                nextDist = CDbl(inSortedList.GetByIndex(j))

                slopeVal = ((nextDist - selDist) / (nextDate - currDate))
                slopeArray.Add(slopeVal)
            Next
        Next

        Dim maxSlopeVal As Double
        Dim minSlopeVal As Double

        minSlopeVal = CDbl(slopeArray(0))
        maxSlopeVal = CDbl(slopeArray(0))
        For i = 0 To slopeArray.Count - 1
            If (minSlopeVal > CDbl(slopeArray(i))) Then
                minSlopeVal = CDbl(slopeArray(i))
            End If
            If (maxSlopeVal < CDbl(slopeArray(i))) Then
                maxSlopeVal = CDbl(slopeArray(i))
            End If
        Next
        ' Atan maps each slope into (−90°, 90°), so minSlope is at least −90 and maxSlope at most
        ' 90.
        minSlope = Math.Floor(Math.Atan(minSlopeVal) * 180 / Math.PI)
        maxSlope = Math.Ceiling(Math.Atan(maxSlopeVal) * 180 / Math.PI)
    End Sub

    ''' <summary>
    ''' For n_angles evenly spaced angles from a0 to a1, slope = tan(angle). Each point gives an
    ''' intercept z − slope·x with x the decimal year; the mode of those intercepts is the
    ''' candidate, and the median squared deviation from it is the error. The angle with the
    ''' smallest error, the first one on ties, supplies outSlope, outICept and outError.
    ''' </summary>
    Private Sub RegressLMSSub(ByVal inSList As SortedList, ByVal a0 As Double, ByVal a1 As Double, ByVal n_angles As Integer, ByRef outSlope As Double, ByRef outICept As Double, ByRef outError As Double)
        Dim d_angle As Double
        Dim i_angle As Integer
        Dim angle As Double
        Dim angles As New ArrayList
        Dim slo As Double
        Dim slopes As New ArrayList
        Dim z_hist As New ArrayList
        Dim tmp_z As New ArrayList
        Dim z_mode As Double
        Dim e_hist As New ArrayList
        Dim tmp_e As New ArrayList
        Dim z_error As Double
        Dim i As Integer
        Dim dec As Double
        Dim z As Double
        Dim e As Double
        Dim i_mode As Integer
        ' Step between angles; for example, a0 = −89, a1 = 89 and 179 angles give 1°.
        d_angle = (a1 - a0) / (n_angles - 1)
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("d_Angle: " + CStr(d_angle))
        End If
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("# Angles: " + CStr(n_angles))
        End If
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("a0: " + CStr(a0) + ", a1:" + CStr(a1))
        End If
        For i_angle = 0 To n_angles - 1

            tmp_z.Clear()
            tmp_e.Clear()

            angle = a0 + i_angle * d_angle
            slo = Math.Tan(angle * Math.PI / 180)
            If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                writeLine("angle: " + CStr(angle) + " slope: " + CStr(slo))
            End If
            angles.Add(angle)
            slopes.Add(slo)
            For i = 0 To inSList.Count - 1

                dec = DecimalYear(CType(inSList.GetKey(i), Date))
                z = CDbl(inSList.GetByIndex(i))

                tmp_z.Add(z - slo * dec)
                If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                    writeLine("z: " + CStr(z - slo * dec))
                End If
            Next
            ' Mode sorts tmp_z in place; this is harmless because it is rebuilt for each angle.
            z_mode = Mode(tmp_z)
            If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                writeLine("mode: " + CStr(z_mode))
            End If
            z_hist.Add(CDbl(z_mode))
            For i = 0 To tmp_z.Count - 1

                e = (CDbl(tmp_z(i)) - z_mode) * (CDbl(tmp_z(i)) - z_mode)
                tmp_e.Add(e)
            Next
            z_error = Median(tmp_e)
            If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                writeLine("e: " + CStr(z_error))
            End If
            e_hist.Add(z_error)
        Next
        i_mode = getMinIndex(e_hist)
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("i: " + CStr(i_mode))
        End If
        outSlope = CDbl(slopes(i_mode))
        outICept = CDbl(z_hist(i_mode))
        outError = CDbl(e_hist(i_mode))
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("stat(1):" + CStr(outSlope))
        End If
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("stat(2):" + CStr(outICept))
        End If
        If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
            writeLine("stat(3):" + CStr(outError))
        End If

    End Sub

    ''' <summary>
    ''' Sorts the list in place, finds the narrowest window spanning offset + arr_i positions, and
    ''' returns that window's midpoint. Example with five values: offset 2 and arr_i 1, so windows
    ''' (0,3) and (1,4) each cover four values. One value returns itself, two return their mean, and
    ''' none or Nothing returns 0.
    ''' </summary>
    Private Function Mode(ByVal inAList As ArrayList) As Double

        Dim prev_dist As Double
        Dim min_i As Integer
        Dim i As Integer
        Dim max_i As Integer
        Dim dist As Double
        Dim n_vals As Integer
        Dim offset As Integer
        Dim arr_i As Integer
        If inAList Is Nothing Then
            Return 0

        End If
        max_i = inAList.Count - 1
        If max_i < 0 Then
            Return 0
        End If

        If max_i = 0 Then
            Return CDbl(inAList(0))
        End If

        If max_i = 1 Then
            Return 0.5 * (CDbl(inAList(0)) + CDbl(inAList(1)))

        End If

        offset = Math.Floor(max_i / 2.0)
        BubbleSort(inAList)
        prev_dist = 999999999999
        min_i = -1

        If (max_i Mod 2 = 0) Then
            arr_i = 1
        Else
            arr_i = 2
        End If
        n_vals = max_i - offset - arr_i
        For i = 0 To n_vals

            dist = CDbl(inAList(offset + i + arr_i)) - CDbl(inAList(i))
            If (m_infoSwitch.TraceInfo And blnExtendedlog) Then
                writeLine("dist: " + CStr(dist))
            End If
            ' Using <= means a later window wins a tie.
            If (dist <= prev_dist) Then
                prev_dist = dist
                min_i = i

            End If

        Next

        If (min_i = -1) Then
            Return 0
        End If

        Return 0.5 * (CDbl(inAList(min_i)) + CDbl(inAList(min_i + offset + arr_i)))
    End Function

    ''' <summary>
    ''' Sorts the list in place; an odd count returns the middle value, and an even count the mean
    ''' of the two middle ones. Example: 1, 4, 9, 16 gives (4 + 9)/2 = 6.5.
    ''' </summary>
    Private Function Median(ByVal inSList As ArrayList) As Double
        Dim i As Integer

        If inSList Is Nothing Then
            Return 0

        End If

        If inSList.Count = 0 Then
            Return 0
        End If

        If inSList.Count = 1 Then
            Return CDbl(inSList(0))
        End If
        Dim n_elements As Integer
        n_elements = inSList.Count
        BubbleSort(inSList)
        If (n_elements Mod 2) <> 0 Then
            i = Math.Floor(inSList.Count / 2.0)
            Return CDbl(inSList(i))
        Else
            i = Math.Floor(inSList.Count / 2.0)
            Return (CDbl(inSList(i - 1)) + CDbl(inSList(i))) / 2.0
        End If
    End Function

    ''' <summary>
    ''' Index of the first smallest value; 0 for Nothing, an empty list or a single entry.
    ''' </summary>
    Private Function getMinIndex(ByVal inArr As ArrayList) As Integer
        Dim i As Integer

        If inArr Is Nothing Then
            Return 0
        End If

        If inArr.Count = 0 Then
            Return 0
        End If

        If inArr.Count = 1 Then
            Return 0
        End If

        Dim minVal As Double
        Dim minIndex As Integer

        minVal = CDbl(inArr(0))
        minIndex = 0

        For i = 1 To inArr.Count - 1
            If (CDbl(inArr(i)) < minVal) Then
                minVal = CDbl(inArr(i))
                minIndex = i
            End If
        Next
        Return minIndex
    End Function


#Region "Utility methods"
    ''' <summary>
    ''' Ascending sort in place, with entries rewritten as Double. Each outer pass moves the largest
    ''' remaining value to position k.
    ''' </summary>
    Public Sub BubbleSort(ByRef sList As ArrayList)

        Dim k As Integer
        Dim i As Integer
        Dim temp As Double

        For k = sList.Count - 1 To 0 Step -1
            For i = 1 To k
                If CDbl(sList(i - 1)) > CDbl(sList(i)) Then
                    temp = CDbl(sList(i - 1))
                    sList(i - 1) = CDbl(sList(i))
                    sList(i) = temp
                End If
            Next i
        Next k
    End Sub



#End Region

#End Region

#Region "Utility Methods"
    'Given a date, returns a Decimal value for that date 
    Private Function DecimalYear(ByVal inDate As Date) As Double
        ' Day of year counts from 1, so midnight on 1 Jan 2000 is 2000 + 1/365.242199 ≈ 2000.0027.
        ' Dates with the same day and time differ by whole years.
        Return inDate.Year + _
          (inDate.DayOfYear + _
          (inDate.Hour + _
          (inDate.Minute + inDate.Second / 60.0#) / 60.0#) / 24.0#) / 365.242199
    End Function

    ''' <summary>
    ''' End minus start in decimal years, reversed when offshore. This flips every value derived
    ''' through it: EPR, AOE, CalculateLRR and the x values of the simple R² and CI.
    ''' </summary>
    Private Function YearInterval(ByVal startDate As Date, ByVal endDate As Date) As Double
        If (m_offshore) Then
            Return DecimalYear(startDate) - DecimalYear(endDate)
        Else
            Return DecimalYear(endDate) - DecimalYear(startDate)
        End If
    End Function
    ''' <summary>
    ''' Writes the accuracies, their inverse squares and each date with its decimal year and
    ''' distance when info tracing is on; writes nothing when the weight list is empty.
    ''' </summary>
    Private Sub TraceInverseValues(ByVal inInverseList As ArrayList, ByVal inSortedList As SortedList)
        If inInverseList.Count > 0 Then
            If (m_infoSwitch.TraceInfo) Then
                writeLine("Accuracy list:")
            End If
            Dim p_enum As IDictionaryEnumerator
            Dim i_enum As IEnumerator = m_accuracy.GetEnumerator()
            Do While i_enum.MoveNext()
                If (m_infoSwitch.TraceInfo) Then
                    Trace.WriteLine(vbTab & CType(i_enum.Current, String))
                End If
            Loop

            If (m_infoSwitch.TraceInfo) Then
                writeLine("Inverse square of accuracy list:")
            End If

            i_enum = inInverseList.GetEnumerator()
            Do While i_enum.MoveNext()
                If (m_infoSwitch.TraceInfo) Then
                    Trace.WriteLine(vbTab & CType(i_enum.Current, String))
                End If

            Loop

            If (m_infoSwitch.TraceInfo) Then
                writeLine("Value list:")
            End If
            If m_infoSwitch.TraceInfo Then
                Trace.WriteLine("Decimal Date, Distance")
            End If
            p_enum = inSortedList.GetEnumerator()

            Do While p_enum.MoveNext()
                If (m_infoSwitch.TraceInfo) Then
                    Trace.WriteLine(vbTab & CType(p_enum.Key, String) & " : " & CStr(DecimalYear(CType(p_enum.Key, Date))) & "," & CStr(CDbl(p_enum.Value)))
                End If
            Loop


        End If
    End Sub

    ''' <summary>
    ''' Writes each date and distance on its own line when info tracing is on.
    ''' </summary>
    Private Sub TraceIntersectValues(ByVal sList As SortedList)
        Dim p_enum As IDictionaryEnumerator
        p_enum = sList.GetEnumerator()


        Do While p_enum.MoveNext()
            If (m_infoSwitch.TraceInfo) Then
                Trace.WriteLine(CType(p_enum.Key, String) & vbTab & CType(p_enum.Value, String))
            End If

        Loop
    End Sub
    ''' <summary>
    ''' The current date and time, in brackets, become the Trace category, so each message is
    ''' timestamped.
    ''' </summary>
    Private Sub writeLine(ByVal inStr As String)
        Trace.WriteLine(inStr, "[" & CStr(Date.Now) & "] ")
    End Sub
#End Region

End Class
