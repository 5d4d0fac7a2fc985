Option Strict Off
Option Explicit On
Imports System.Math
Imports atcUtility

''' <summary>
''' Region-of-influence estimates. For each statistic of the state's list (nssROI.FlowStats), the
''' SimStations stations most similar to the site are chosen, and the log of the statistic is fitted
''' on the logs of the region's regression variables (and of the climate factor) over them by
''' weighted least squares, or on a constant alone when Regress is off, the weights coming from the
''' state's record-length and correlation matrices. Station statistics and basin characteristics are
''' taken in the units of the state, and logs are base 10, as in the regression equations.
''' </summary>
Public Module modROI
    ''' <summary>Labels of the region parameters that give the site's location in decimal degrees, which
    ''' selection by distance and the climate factor need.</summary>
    Public Const LatitudeLabel As String = "LATITUDE"
    Public Const LongitudeLabel As String = "LONGITUDE"
    ''' <summary>Added to every flow of a fit in which a selected station has a zero flow, so that its
    ''' log exists, and taken off the estimate again.</summary>
    Private Const ZeroFlowOffset As Double = 0.01

    ''' <summary>
    ''' Region-of-influence discharges of one region of a scenario, one per statistic of the state's
    ''' list, in the state's units. The arrays handed in are sized to the list and filled with, per
    ''' statistic, the equivalent years, the standard error of prediction in minus and plus percent,
    ''' the 90-percent prediction interval (row 0 low, row 1 high) and whether zero flows were offset.
    ''' A statistic with no more stations than terms to fit is NaN.
    ''' </summary>
    ''' <remarks>
    ''' With N stations and p terms, Lambda(i, j) = rho(i, j) * m(i, j) / (n(i) * n(j)), m being the
    ''' concurrent years and n the record lengths, is divided by the mean of its diagonal; W is its
    ''' inverse. b = (X'WX)^-1 X'Wy and s2 = e'We / (N - p). A regression variable whose coefficient
    ''' has the other sign than its CorrelationType (when not 0) is dropped, and the fit repeated. At
    ''' the site x0, with h0 = x0'(X'WX)^-1 x0, the standard error of prediction is
    ''' sqrt(s2 * (1 + h0)), and the equivalent years 1 / (mean diagonal of Lambda * (1 + h0)): the
    ''' record whose sampling variance at the fit's variance of one year equals that of the estimate.
    ''' </remarks>
    Public Function ComputeROIdischarge(ByVal aScenario As nssScenario, ByVal aRegionIndex As Integer, _
                                        ByRef aEquivYears() As Double, ByRef aStdError() As Double, ByRef aStdErrorPlus() As Double, _
                                        ByRef aPredInts(,) As Double, ByRef aZeroAdjusted() As Boolean) As Double()
        Dim lUserRegion As userRegion = aScenario.UserRegions(aRegionIndex)
        Dim lRegion As nssRegion = lUserRegion.Region
        Dim lMetric As Boolean = lRegion.State.Metric
        Dim lROI As nssROI = ScenarioROI(aScenario, lRegion)
        Dim lCount As Integer = lROI.FlowStats.Count
        If lCount = 0 Then Throw New ApplicationException("No region-of-influence statistics are listed for " & lRegion.State.Name & ".")
        Dim lDischarges(lCount - 1) As Double
        ReDim aEquivYears(lCount - 1)
        ReDim aStdError(lCount - 1)
        ReDim aStdErrorPlus(lCount - 1)
        ReDim aPredInts(1, lCount - 1)
        ReDim aZeroAdjusted(lCount - 1)

        Dim lRegVars As New List(Of nssParameter)
        If lROI.Regress Then
            For Each lParameter As nssParameter In lRegion.Parameters
                If lParameter.RegressionVar Then lRegVars.Add(lParameter)
            Next
        End If
        Dim lSiteLat, lSiteLon As Double
        If lROI.Regress AndAlso lROI.ClimateFactor Then SiteLocation(lUserRegion, lSiteLat, lSiteLon)
        Dim lMatrix As Object = aScenario.Matrix
        Dim lRHO As Object = aScenario.RHO

        For lStat As Integer = 0 To lCount - 1
            Dim lLabel As ssStatLabel = lROI.FlowStats(lStat)
            Dim lStations As List(Of ssStation) = SelectROIStations(aScenario, aRegionIndex, lLabel)
            Dim N As Integer = lStations.Count
            Dim i, j, k As Integer

            'flows, offset when one is zero
            Dim y(N - 1) As Double
            Dim lOffset As Double = 0
            For i = 0 To N - 1
                y(i) = lStations(i).GetPreferredStatistic(CStr(lLabel.ID)).Value
                If y(i) <= 0 Then lOffset = ZeroFlowOffset
            Next
            For i = 0 To N - 1
                y(i) = Log10(y(i) + lOffset)
            Next
            aZeroAdjusted(lStat) = lOffset > 0

            'terms: each column holds the N station values, then the site's; with its expected sign
            Dim lColumns As New List(Of Double())
            Dim lSigns As New List(Of Double)
            Dim lColumn(N) As Double
            For i = 0 To N : lColumn(i) = 1 : Next
            lColumns.Add(lColumn) : lSigns.Add(0)
            For Each lParameter As nssParameter In lRegVars
                ReDim lColumn(N)
                For i = 0 To N - 1
                    lColumn(i) = Log10(StationValue(lStations(i), lParameter))
                Next
                lColumn(N) = Log10(lUserRegion.UserParms.ItemByKey(lParameter.NSSName).GetValue(lMetric))
                If Double.IsNaN(lColumn(N)) Then Throw New ApplicationException(lParameter.Name & " of the site must be above zero.")
                lColumns.Add(lColumn) : lSigns.Add(lParameter.CorrelationType)
            Next
            If lROI.Regress AndAlso lROI.ClimateFactor Then
                Dim lInterval As Double = nssDepVar.GetNumericInterval(lLabel.Code)
                ReDim lColumn(N)
                For i = 0 To N - 1
                    lColumn(i) = Log10(ClimateFactorAt(aScenario.Cf, lStations(i).Longitude, lStations(i).Latitude, lInterval))
                Next
                lColumn(N) = Log10(ClimateFactorAt(aScenario.Cf, lSiteLon, lSiteLat, lInterval))
                lColumns.Add(lColumn) : lSigns.Add(0)
            End If

            'weights from the record lengths and correlations of the stations
            Dim lLambda(N - 1, N - 1) As Double
            Dim lMeanDiagonal As Double = 0
            For i = 0 To N - 1
                For j = 0 To N - 1
                    Dim a As Integer = lStations(i).ROIIndex
                    Dim b As Integer = lStations(j).ROIIndex
                    lLambda(i, j) = CDbl(lRHO(Max(a, b), Min(a, b))) * CDbl(lMatrix(Max(a, b), Min(a, b))) _
                                    / (CDbl(lMatrix(a, a)) * CDbl(lMatrix(b, b)))
                Next
                lMeanDiagonal += lLambda(i, i) / N
            Next
            Dim W(,) As Double = Nothing
            If N > 0 Then
                For i = 0 To N - 1
                    For j = 0 To N - 1
                        lLambda(i, j) /= lMeanDiagonal
                    Next
                Next
                W = Inverse(lLambda)
            End If

            'fit, dropping a regression variable of the wrong sign until none is left
            Dim lUse As New List(Of Integer)
            For k = 0 To lColumns.Count - 1 : lUse.Add(k) : Next
            Dim p As Integer
            Dim X(,) As Double = Nothing
            Dim lCoef() As Double = Nothing
            Dim C(,) As Double = Nothing
            Do
                p = lUse.Count
                If N - p < 1 Then Exit Do
                ReDim X(N - 1, p - 1)
                For i = 0 To N - 1
                    For k = 0 To p - 1
                        X(i, k) = lColumns(lUse(k))(i)
                    Next
                Next
                Dim XtW(p - 1, N - 1) As Double
                For k = 0 To p - 1
                    For j = 0 To N - 1
                        For i = 0 To N - 1
                            XtW(k, j) += X(i, k) * W(i, j)
                        Next
                    Next
                Next
                Dim XtWX(p - 1, p - 1) As Double
                Dim XtWy(p - 1) As Double
                For k = 0 To p - 1
                    For j = 0 To N - 1
                        For i = 0 To p - 1
                            XtWX(k, i) += XtW(k, j) * X(j, i)
                        Next
                        XtWy(k) += XtW(k, j) * y(j)
                    Next
                Next
                C = Inverse(XtWX)
                ReDim lCoef(p - 1)
                For k = 0 To p - 1
                    For i = 0 To p - 1
                        lCoef(k) += C(k, i) * XtWy(i)
                    Next
                Next
                Dim lDrop As Integer = -1
                For k = 0 To p - 1
                    If lSigns(lUse(k)) <> 0 AndAlso lCoef(k) <> 0 AndAlso Sign(lCoef(k)) <> Sign(lSigns(lUse(k))) Then
                        lDrop = k
                        Exit For
                    End If
                Next
                If lDrop < 0 Then Exit Do
                lUse.RemoveAt(lDrop)
            Loop

            If N - p < 1 Then
                lDischarges(lStat) = GetNaN()
                aEquivYears(lStat) = GetNaN()
                aStdError(lStat) = GetNaN()
                aStdErrorPlus(lStat) = GetNaN()
                aPredInts(0, lStat) = GetNaN()
                aPredInts(1, lStat) = GetNaN()
            Else
                Dim e(N - 1) As Double
                For i = 0 To N - 1
                    e(i) = y(i)
                    For k = 0 To p - 1
                        e(i) -= X(i, k) * lCoef(k)
                    Next
                Next
                Dim s2 As Double = 0
                For i = 0 To N - 1
                    For j = 0 To N - 1
                        s2 += e(i) * W(i, j) * e(j)
                    Next
                Next
                s2 /= N - p
                Dim lSite As Double = 0
                Dim h0 As Double = 0
                For k = 0 To p - 1
                    lSite += lColumns(lUse(k))(N) * lCoef(k)
                    For i = 0 To p - 1
                        h0 += lColumns(lUse(k))(N) * C(k, i) * lColumns(lUse(i))(N)
                    Next
                Next
                Dim SEP As Double = Sqrt(s2 * (1 + h0))
                Dim t As Double = StudentT(0.9, N - p)
                lDischarges(lStat) = Max(0, 10 ^ lSite - lOffset)
                aPredInts(0, lStat) = Max(0, 10 ^ (lSite - t * SEP) - lOffset)
                aPredInts(1, lStat) = Max(0, 10 ^ (lSite + t * SEP) - lOffset)
                aStdError(lStat) = 100 * (1 - 10 ^ -SEP)
                aStdErrorPlus(lStat) = 100 * (10 ^ SEP - 1)
                aEquivYears(lStat) = 1 / (lMeanDiagonal * (1 + h0))
            End If
        Next
        Return lDischarges
    End Function

    ''' <summary>
    ''' The stations a region-of-influence estimate of aStatistic takes for the site of one region of
    ''' the scenario, most similar first: of the state's ROI stations (those of the region's ROI region
    ''' when UseRegions is set), the ones with a value for each simulation variable, a value above zero
    ''' for each regression variable and a value of the statistic, ranked by their great-circle
    ''' distance from the site (Distance) or else by the distance between their simulation variables
    ''' and the site's, each difference divided by the standard deviation of that variable over the
    ''' stations; the first SimStations of them. Equal distances keep the stations' order.
    ''' </summary>
    Public Function SelectROIStations(ByVal aScenario As nssScenario, ByVal aRegionIndex As Integer, ByVal aStatistic As ssStatLabel) As List(Of ssStation)
        Dim lUserRegion As userRegion = aScenario.UserRegions(aRegionIndex)
        Dim lRegion As nssRegion = lUserRegion.Region
        Dim lMetric As Boolean = lRegion.State.Metric
        Dim lROI As nssROI = ScenarioROI(aScenario, lRegion)
        Dim lCandidates As New List(Of ssStation)
        Dim i As Integer

        For Each lStation As ssStation In lROI.Stations
            If lROI.UseRegions AndAlso Abs(lStation.ROIRegionID) <> Abs(lRegion.ROIRegnID) Then Continue For
            Dim lComplete As Boolean = True
            For Each lParameter As nssParameter In lRegion.Parameters
                If lParameter.SimulationVar AndAlso Double.IsNaN(StationValue(lStation, lParameter)) Then lComplete = False
                If lParameter.RegressionVar AndAlso lROI.Regress AndAlso Not StationValue(lStation, lParameter) > 0 Then lComplete = False
            Next
            If lComplete Then lCandidates.Add(lStation)
        Next

        Dim lDistances(lCandidates.Count - 1) As Double
        If lROI.Distance Then
            Dim lLat, lLon As Double
            SiteLocation(lUserRegion, lLat, lLon)
            For i = 0 To lCandidates.Count - 1
                lDistances(i) = GreatCircleKm(lLat, lLon, lCandidates(i).Latitude, lCandidates(i).Longitude)
            Next
        Else
            For Each lParameter As nssParameter In lRegion.Parameters
                If lParameter.SimulationVar AndAlso lCandidates.Count > 1 Then
                    Dim lValues(lCandidates.Count - 1) As Double
                    Dim lMean As Double = 0
                    Dim lVariance As Double = 0
                    For i = 0 To lCandidates.Count - 1
                        lValues(i) = StationValue(lCandidates(i), lParameter)
                        lMean += lValues(i) / lCandidates.Count
                    Next
                    For i = 0 To lCandidates.Count - 1
                        lVariance += (lValues(i) - lMean) ^ 2 / (lCandidates.Count - 1)
                    Next
                    If lVariance > 0 Then
                        Dim lSite As Double = lUserRegion.UserParms.ItemByKey(lParameter.NSSName).GetValue(lMetric)
                        For i = 0 To lCandidates.Count - 1
                            lDistances(i) += (lSite - lValues(i)) ^ 2 / lVariance
                        Next
                    End If
                End If
            Next
        End If

        'most similar first, keeping the order of equals
        Dim lOrder As New List(Of Integer)
        For i = 0 To lCandidates.Count - 1
            Dim lAt As Integer = lOrder.Count
            Do While lAt > 0 AndAlso lDistances(lOrder(lAt - 1)) > lDistances(i)
                lAt -= 1
            Loop
            lOrder.Insert(lAt, i)
        Next
        Dim lSelected As New List(Of ssStation)
        For Each i In lOrder
            If lSelected.Count >= lROI.SimStations Then Exit For
            If lCandidates(i).GetPreferredStatistic(CStr(aStatistic.ID)) IsNot Nothing Then lSelected.Add(lCandidates(i))
        Next
        Return lSelected
    End Function

    ''' <summary>The low-flow settings for a low-flow scenario, else those for peak flows.</summary>
    Private Function ScenarioROI(ByVal aScenario As nssScenario, ByVal aRegion As nssRegion) As nssROI
        If aScenario.LowFlow Then Return aRegion.State.ROILowData
        Return aRegion.State.ROIPeakData
    End Function

    ''' <summary>The station's preferred value of a parameter's label, NaN when it has none.</summary>
    Private Function StationValue(ByVal aStation As ssStation, ByVal aParameter As nssParameter) As Double
        Dim lStatistic As ssStatistic = aStation.GetPreferredStatistic(CStr(aParameter.LabelCode))
        If lStatistic Is Nothing Then Return GetNaN()
        Return lStatistic.Value
    End Function

    Private Sub SiteLocation(ByVal aUserRegion As userRegion, ByRef aLatitude As Double, ByRef aLongitude As Double)
        Dim lLatitude As userParameter = Nothing
        Dim lLongitude As userParameter = Nothing
        For Each lValue As userParameter In aUserRegion.UserParms
            If lValue.Parameter.Abbrev = LatitudeLabel Then lLatitude = lValue
            If lValue.Parameter.Abbrev = LongitudeLabel Then lLongitude = lValue
        Next
        If lLatitude Is Nothing OrElse lLongitude Is Nothing Then
            Throw New ApplicationException(aUserRegion.Region.Name & " needs " & LatitudeLabel & " and " & LongitudeLabel & " parameters for the site's location.")
        End If
        aLatitude = lLatitude.GetValue(False)
        aLongitude = lLongitude.GetValue(False)
    End Sub

    Private Function GreatCircleKm(ByVal aLat1 As Double, ByVal aLon1 As Double, ByVal aLat2 As Double, ByVal aLon2 As Double) As Double
        Dim lRad As Double = PI / 180
        Dim a As Double = Sin((aLat2 - aLat1) * lRad / 2) ^ 2 + Cos(aLat1 * lRad) * Cos(aLat2 * lRad) * Sin((aLon2 - aLon1) * lRad / 2) ^ 2
        Return 2 * 6371 * Asin(Sqrt(a))
    End Function

    ''' <summary>
    ''' The climate factor of a recurrence interval at a place: of the ClimateFactor row (x, y, C2,
    ''' C25, C100) nearest to (longitude, latitude), interpolated linearly in the log of the interval
    ''' between 2, 25 and 100 years, and held at the end values outside them.
    ''' </summary>
    Private Function ClimateFactorAt(ByVal aCf As Object, ByVal aLongitude As Double, ByVal aLatitude As Double, ByVal aInterval As Double) As Double
        Dim lRow As Integer = 0
        For i As Integer = 1 To UBound(aCf, 1)
            If (aCf(i, 0) - aLongitude) ^ 2 + (aCf(i, 1) - aLatitude) ^ 2 < (aCf(lRow, 0) - aLongitude) ^ 2 + (aCf(lRow, 1) - aLatitude) ^ 2 Then lRow = i
        Next
        Dim lLog As Double = Log10(aInterval)
        If lLog <= Log10(2) Then Return aCf(lRow, 2)
        If lLog >= Log10(100) Then Return aCf(lRow, 4)
        If lLog <= Log10(25) Then Return aCf(lRow, 2) + (lLog - Log10(2)) / (Log10(25) - Log10(2)) * (aCf(lRow, 3) - aCf(lRow, 2))
        Return aCf(lRow, 3) + (lLog - Log10(25)) / (Log10(100) - Log10(25)) * (aCf(lRow, 4) - aCf(lRow, 3))
    End Function

    ''' <summary>Inverse of a square matrix by Gauss-Jordan elimination with partial pivoting.</summary>
    Private Function Inverse(ByVal aMatrix(,) As Double) As Double(,)
        Dim n As Integer = aMatrix.GetLength(0)
        Dim a(n - 1, 2 * n - 1) As Double
        Dim i, j, k As Integer
        For i = 0 To n - 1
            For j = 0 To n - 1
                a(i, j) = aMatrix(i, j)
            Next
            a(i, n + i) = 1
        Next
        For k = 0 To n - 1
            Dim lPivot As Integer = k
            For i = k + 1 To n - 1
                If Abs(a(i, k)) > Abs(a(lPivot, k)) Then lPivot = i
            Next
            If Abs(a(lPivot, k)) < 1.0E-300 Then Throw New ApplicationException("The region-of-influence fit is singular.")
            For j = 0 To 2 * n - 1
                Dim lSwap As Double = a(k, j) : a(k, j) = a(lPivot, j) : a(lPivot, j) = lSwap
            Next
            Dim lDivisor As Double = a(k, k)
            For j = 0 To 2 * n - 1
                a(k, j) /= lDivisor
            Next
            For i = 0 To n - 1
                If i <> k AndAlso a(i, k) <> 0 Then
                    Dim lFactor As Double = a(i, k)
                    For j = 0 To 2 * n - 1
                        a(i, j) -= lFactor * a(k, j)
                    Next
                End If
            Next
        Next
        Dim lInverse(n - 1, n - 1) As Double
        For i = 0 To n - 1
            For j = 0 To n - 1
                lInverse(i, j) = a(i, n + j)
            Next
        Next
        Return lInverse
    End Function

    ''' <summary>The t that a Student t variable of aDegrees degrees of freedom stays within (-t, t)
    ''' with probability aProbability, by bisection.</summary>
    Private Function StudentT(ByVal aProbability As Double, ByVal aDegrees As Integer) As Double
        Dim lLow As Double = 0
        Dim lHigh As Double = 1000
        For lStep As Integer = 1 To 100
            Dim lT As Double = (lLow + lHigh) / 2
            If TwoSidedT(lT, aDegrees) < aProbability Then lLow = lT Else lHigh = lT
        Next
        Return (lLow + lHigh) / 2
    End Function

    ''' <summary>Probability that a Student t variable of aDegrees degrees of freedom lies within
    ''' (-t, t): the finite series in cos(theta), theta = atan(t / sqrt(aDegrees)).</summary>
    Private Function TwoSidedT(ByVal aT As Double, ByVal aDegrees As Integer) As Double
        Dim lTheta As Double = Atan(aT / Sqrt(aDegrees))
        Dim lCos2 As Double = Cos(lTheta) ^ 2
        Dim lTerm As Double = 1
        Dim lSum As Double = 1
        If aDegrees Mod 2 = 0 Then
            For k As Integer = 1 To aDegrees \ 2 - 1
                lTerm *= lCos2 * (2 * k - 1) / (2 * k)
                lSum += lTerm
            Next
            Return Sin(lTheta) * lSum
        End If
        If aDegrees = 1 Then Return 2 / PI * lTheta
        For k As Integer = 1 To (aDegrees - 3) \ 2
            lTerm *= lCos2 * (2 * k) / (2 * k + 1)
            lSum += lTerm
        Next
        Return 2 / PI * (lTheta + Sin(lTheta) * Cos(lTheta) * lSum)
    End Function
End Module
