' Holds gaged data for each interval string: a gaged value, gaged years and gaged variance.
' WeightedEstimate blends a regression flow with that data in a way chosen by WeightType. The
' three setters share one interval list. Each setter finds the interval's slot or appends a new
' one, so an interval can be filled one field at a time, and all parallel arrays grow together.
' XML writes the same data and rebuilds the arrays when read, and Copy replays every slot through
' the setters. For type 2, WeightedEstimate also fills a variance and a standard error for each
' slot, which Variance and StandardError return as arrays.
Imports atcUtility

Public Class nssWeight

    ''' <summary>
    ''' Upper bound given to every parallel array, so capacity is one more than this value.
    ''' EnlargeArrays doubles it, and reading XML resets it to the interval count.
    ''' </summary>
    Private pMaxIntervals As Integer = 10
    Private pWeightType As Integer
    ''' <summary>
    ''' pGagedValue, pGagedYears, pGagedVariance, pIntervals, pVariance and pStandardError are
    ''' parallel arrays: index i in each belongs to the interval held in pIntervals(i).
    ''' </summary>
    Private pGagedValue() As Double
    Private pGagedYears() As Double
    Private pGagedVariance() As Double

    ''' <summary>
    ''' Filled only by WeightedEstimate for type 2 with a positive regression variance; every other
    ''' slot stays 0.
    ''' </summary>
    Private pVariance() As Double
    Private pStandardError() As Double

    Private pIntervals() As String
    ''' <summary>
    ''' Index of the last used interval slot; -1 means nothing has been set yet, and the first
    ''' setter then allocates the arrays.
    ''' </summary>
    Private pIntervalsSet As Integer = -1

    ''' <summary>
    ''' Read only by type 3, both in XML and in WeightedEstimate.
    ''' </summary>
    Private pAreaGaged As Double

    ''' <summary>
    ''' Each interval goes through all three setters. The first call appends it to the copy and the
    ''' next two find that slot, so the copy keeps the same order. Variance and standard error
    ''' results are not carried over, and if nothing was ever set the copy's arrays stay
    ''' unallocated.
    ''' </summary>
    Public Function Copy() As nssWeight
        Dim lWeight As New nssWeight
        Dim i As Integer
        With lWeight
            .AreaGaged = AreaGaged
            .WeightType = WeightType
            For i = 0 To pIntervalsSet
                .SetGagedYears(pIntervals(i), pGagedYears(i))
                .SetGagedValue(pIntervals(i), pGagedValue(i))
                .SetGagedVariance(pIntervals(i), pGagedVariance(i))
            Next
        End With
        Return lWeight
    End Function

    Public Property WeightType() As Integer
        Get
            Return pWeightType
        End Get
        Set(ByVal aWeightType As Integer)
            pWeightType = aWeightType
        End Set
    End Property

    Public Property AreaGaged() As Double
        Get
            Return pAreaGaged
        End Get
        Set(ByVal aAreaGaged As Double)
            pAreaGaged = aAreaGaged
        End Set
    End Property

    Public Property XML() As String
        Get
            Dim i As Integer
            Dim lStr As String = "<weight type=""" & pWeightType & """"
            ' Types 1 and 3 write gaged years and type 2 writes gaged variance. Type 3 also puts
            ' the gaged area on the weight element, and the None case writes an element with no
            ' intervals.
            Select Case pWeightType
                Case WeightTypes.None
                    lStr &= ">"
                Case 1 : lStr &= ">" & vbCrLf
                    For i = 0 To pIntervalsSet
                        lStr &= "  <weightinterval year=""" & pIntervals(i) & """ gagedvalue=""" & pGagedValue(i) & """ gagedyears=""" & pGagedYears(i) & """/>" & vbCrLf
                    Next
                Case 2 : lStr &= ">" & vbCrLf
                    For i = 0 To pIntervalsSet
                        lStr &= "  <weightinterval year=""" & pIntervals(i) & """ gagedvalue=""" & pGagedValue(i) & """ gagedvariance=""" & pGagedVariance(i) & """/>" & vbCrLf
                    Next
                Case 3 : lStr &= " areagaged=""" & pAreaGaged & """>" & vbCrLf
                    For i = 0 To pIntervalsSet
                        lStr &= "  <weightinterval year=""" & pIntervals(i) & """ gagedvalue=""" & pGagedValue(i) & """ gagedyears=""" & pGagedYears(i) & """/>" & vbCrLf
                    Next
            End Select
            lStr &= "</weight>" & vbCrLf
            Return lStr
        End Get
        Set(ByVal aXML As String)
            Dim X As clsXMLelement
            Dim XSub As Object
            Dim lInterval As String
            ' Text that does not contain "weight" in any letter case is ignored and leaves the
            ' current state as it is. Missing attributes fall back to type 0, area 0, interval "1"
            ' and values 0.
            If InStr(LCase(aXML), "weight") > 0 Then
                X = New clsXMLelement
                X.SetString(aXML)
                pWeightType = X("type", "0")
                If pWeightType > WeightTypes.None Then
                    If pWeightType = 3 Then
                        pAreaGaged = X("areagaged", "0")
                    End If
                    ' Arrays are sized from the number of intervals in the text, so a long list
                    ' needs no enlarging. Intervals held before are dropped.
                    pMaxIntervals = X.SubElements.Count
                    InitArrays()
                    ' Type 2 reads the variance and leaves gaged years at 0; types 1 and 3 read
                    ' years and leave variance at 0. A repeated year overwrites the earlier slot
                    ' instead of adding a new one.
                    For Each XSub In X.SubElements
                        lInterval = XSub.AttributeValue("year", "1")
                        SetGagedValue(lInterval, XSub.AttributeValue("gagedvalue", "0"))
                        If pWeightType = 2 Then
                            SetGagedVariance(lInterval, XSub.AttributeValue("gagedvariance", "0"))
                        Else
                            SetGagedYears(lInterval, XSub.AttributeValue("gagedyears", "0"))
                        End If
                    Next
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' ReDim takes an upper bound, so each array gets pMaxIntervals + 1 slots. Earlier contents are
    ''' discarded, and no slot counts as used.
    ''' </summary>
    Private Sub InitArrays()
        pIntervalsSet = -1
        ReDim pGagedValue(pMaxIntervals)
        ReDim pGagedYears(pMaxIntervals)
        ReDim pGagedVariance(pMaxIntervals)

        ReDim pIntervals(pMaxIntervals)

        ReDim pVariance(pMaxIntervals)
        ReDim pStandardError(pMaxIntervals)
    End Sub

    ''' <summary>
    ''' Doubles capacity and keeps existing entries, e.g. bound 10 (11 slots) becomes 21 (22
    ''' slots), and bound 0 becomes 1.
    ''' </summary>
    Private Sub EnlargeArrays()
        pMaxIntervals = pMaxIntervals * 2 + 1
        ReDim Preserve pGagedValue(pMaxIntervals)
        ReDim Preserve pGagedYears(pMaxIntervals)
        ReDim Preserve pGagedVariance(pMaxIntervals)
        ReDim Preserve pIntervals(pMaxIntervals)
        ReDim Preserve pVariance(pMaxIntervals)
        ReDim Preserve pStandardError(pMaxIntervals)
    End Sub

    ''' <summary>
    ''' Returns the weighted estimate.
    ''' </summary>
    Public Function WeightedEstimate(ByVal Interval As String, ByVal RegressionFlow As Double, ByVal RegressionYears As Double, _
                                     ByVal Area As Double, ByVal AreaExponent As Double, ByVal RegressionVariance As Double) As Double
        Dim lIntervalIndex As Integer
        Dim lRegressionVariance As Double
        Dim lRegressionWeight As Double
        Dim lGagedWeight As Double
        Dim lGagedVariance As Double
        Dim lCombinedVariance As Double

        Try
            ' An unknown interval, an unknown type or an exception shows a message and returns 0,
            ' the default of the function result. The None type returns RegressionFlow unchanged.
            Select Case pWeightType
                Case WeightTypes.None
                    WeightedEstimate = RegressionFlow
                Case 1, 2, 3
                    lIntervalIndex = -1
                    ' The last match wins, but the setters never store the same interval twice.
                    For i As Integer = 0 To pIntervalsSet
                        If pIntervals(i) = Interval Then
                            lIntervalIndex = i
                        End If
                    Next
                    If lIntervalIndex = -1 Then
                        ssMessageBox("Unknown Interval '" & Interval & "' in WeightedEstimate", MsgBoxStyle.OkOnly, "NSS Weight")
                    Else
                        ' A gaged value near zero falls back to the regression flow, which also
                        ' keeps Log10 away from zero.
                        If Math.Abs(pGagedValue(lIntervalIndex)) < 0.001 Then
                            WeightedEstimate = RegressionFlow
                        ElseIf pWeightType = 1 Then ' Water Resources Investigations 78-47: pg 21
                            If Math.Abs(pGagedYears(lIntervalIndex)) < 0.001 Then
                                ' No gaged years, skip weighting
                                WeightedEstimate = RegressionFlow
                            Else
                                ' This is a weighted mean of logarithms; the denominator reduces
                                ' to RegressionYears. Example: gaged value 100 over 10 years and
                                ' regression flow 1000 over 30 years give (10*2 + 20*3)/30 =
                                ' 2.667, and 10^2.667 is about 464. With no regression years, only
                                ' the gaged value is used.
                                If RegressionYears > 0.0 Then
                                    WeightedEstimate = (pGagedYears(lIntervalIndex) * Math.Log10(pGagedValue(lIntervalIndex)) + _
                                                (RegressionYears - pGagedYears(lIntervalIndex)) * Math.Log10(RegressionFlow)) / _
                                                (pGagedYears(lIntervalIndex) + (RegressionYears - pGagedYears(lIntervalIndex)))
                                    WeightedEstimate = 10 ^ WeightedEstimate
                                Else
                                    WeightedEstimate = pGagedValue(lIntervalIndex)
                                End If
                            End If
                        ElseIf pWeightType = 2 Then ' WRI 78-47
                            If Math.Abs(pGagedVariance(lIntervalIndex)) < 0.000001 Then
                                ' No gaged variance, skip weighting
                                WeightedEstimate = RegressionFlow
                            Else
                                ' Each log is weighted by the other source's variance, so the
                                ' source with the smaller variance counts more. Example:
                                ' regression variance 0.02, gaged variance 0.01, gaged value 100
                                ' and regression flow 1000 give (0.02*2 + 0.01*3)/0.03 = 2.333,
                                ' about 215.
                                If RegressionVariance > 0.0 Then
                                    lRegressionVariance = RegressionVariance
                                    lGagedVariance = pGagedVariance(lIntervalIndex)
                                    WeightedEstimate = (RegressionVariance * Math.Log10(pGagedValue(lIntervalIndex)) + _
                                                pGagedVariance(lIntervalIndex) * Math.Log10(RegressionFlow)) / _
                                                (RegressionVariance + pGagedVariance(lIntervalIndex))
                                    WeightedEstimate = 10 ^ WeightedEstimate

                                    ' With the numbers above, the combined variance is
                                    ' 0.0002/0.03, about 0.00667. That is smaller than either
                                    ' input, and it is stored in this interval's slot.
                                    lCombinedVariance = (lRegressionVariance * lGagedVariance) / (lRegressionVariance + lGagedVariance)
                                    pVariance(lIntervalIndex) = lCombinedVariance
                                    ' Example: 2.30256*0.00667 = 0.01536, 10^0.01536 is about
                                    ' 1.036, and 100*sqrt(0.036) is about 19.0.
                                    pStandardError(lIntervalIndex) = 100.0 * Math.Sqrt((10.0 ^ (2.30256 * lCombinedVariance)) - 1.0)
                                Else
                                    WeightedEstimate = pGagedValue(lIntervalIndex)
                                End If
                            End If
                        Else
                            If Math.Abs(pAreaGaged) < 0.001 Then
                                ' No gaged area, skips weighting
                                WeightedEstimate = RegressionFlow
                            Else
                                ' WSP 2074: pg 8
                                lRegressionWeight = 2.0 * Math.Abs(pAreaGaged - Area) / pAreaGaged
                                ' The regression weight grows with the relative difference in
                                ' area: equal areas give weight 0, so only the scaled gaged value
                                ' counts, and a 50% difference gives weight 1.
                                lGagedWeight = 1.0 - lRegressionWeight

                                ' The gaged value is scaled by the area ratio raised to
                                ' AreaExponent. Example: gaged area 100, area 80, exponent 0.7,
                                ' regression flow 500 and gaged value 400 give 0.4*500 +
                                ' 0.6*0.855*400, about 405.
                                WeightedEstimate = lRegressionWeight * RegressionFlow + lGagedWeight * (Area / pAreaGaged) ^ AreaExponent * pGagedValue(lIntervalIndex)
                            End If
                        End If
                    End If
                Case Else
                    ssMessageBox("Unknown Weight Type '" & pWeightType & "' in WeightedEstimate", MsgBoxStyle.OkOnly, "NSS Weight")
            End Select
        Catch ex As Exception
            ssMessageBox("Error '" & Err.Description & "' in WeightedEstimate", MsgBoxStyle.OkOnly, "NSS Weight")
        End Try
    End Function

    Public Sub SetGagedValue(ByVal Interval As String, ByVal GagedValue As Double)
        Dim i As Integer
        ' The first setter call on a fresh object allocates arrays at the default bound of 10.
        If pIntervalsSet = -1 Then InitArrays()
        For i = 0 To pIntervalsSet
            If pIntervals(i) = Interval Then
                pGagedValue(i) = GagedValue
                Exit Sub
            End If
        Next
        ' After the loop, i is one past the last used slot. Growth starts once i reaches the upper
        ' bound, e.g. at 10 the bound becomes 21.
        If i >= pMaxIntervals Then EnlargeArrays()
        ' A new interval gets only this value; its years and variance in the same slot stay 0
        ' until their setters run.
        pIntervals(i) = Interval
        pGagedValue(i) = GagedValue
        pIntervalsSet = i
    End Sub
    ''' <summary>
    ''' Returns 0, the function's default, when the interval is not stored or no setter has run.
    ''' </summary>
    Public Function GetGagedValue(ByVal Interval As String) As Double
        For i As Integer = 0 To pIntervalsSet

            If pIntervals(i) = Interval Then
                Return pGagedValue(i)
            End If
        Next
    End Function

    ''' <summary>
    ''' Same find-or-append rule as SetGagedValue, so a new interval here starts with gaged value 0.
    ''' </summary>
    Public Sub SetGagedYears(ByVal Interval As String, ByVal GagedYears As Double)
        Dim i As Integer
        If pIntervalsSet = -1 Then InitArrays()
        For i = 0 To pIntervalsSet
            If pIntervals(i) = Interval Then
                pGagedYears(i) = GagedYears
                Exit Sub
            End If
        Next
        If i >= pMaxIntervals Then EnlargeArrays()
        pIntervals(i) = Interval
        pGagedYears(i) = GagedYears
        pIntervalsSet = i
    End Sub

    Public Function GetGagedYears(ByVal Interval As String) As Double
        For i As Integer = 0 To pIntervalsSet

            If pIntervals(i) = Interval Then
                Return pGagedYears(i)
            End If
        Next
    End Function

    ''' <summary>
    ''' Same find-or-append rule as SetGagedValue; only type 2 reads this value.
    ''' </summary>
    Public Sub SetGagedVariance(ByVal Interval As String, ByVal GagedVariance As Double)
        Dim i As Integer
        If pIntervalsSet = -1 Then InitArrays()
        For i = 0 To pIntervalsSet
            If pIntervals(i) = Interval Then
                pGagedVariance(i) = GagedVariance
                Exit Sub
            End If
        Next
        If i >= pMaxIntervals Then EnlargeArrays()
        pIntervals(i) = Interval
        pGagedVariance(i) = GagedVariance
        pIntervalsSet = i
    End Sub

    Public Function GetGagedVariance(ByVal Interval As String) As Double
        For i As Integer = 0 To pIntervalsSet

            If pIntervals(i) = Interval Then
                Return pGagedVariance(i)
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the internal array itself, indexed by slot and sized to capacity rather than to the
    ''' interval count; it is Nothing before any setter runs.
    ''' </summary>
    Public Function Variance() As Double()
        Return pVariance
    End Function

    Public Function StandardError() As Double()
        Return pStandardError
    End Function

End Class
