' Stand-in for atcGraph.modGraph: axis limits rounded outward to a plain scale.
Namespace atcGraph
    Public Module modGraph
        ''' <summary>Sets aScaleMin and aScaleMax around aDataMin..aDataMax. Linear: multiples of a step of
        ''' 1, 2 or 5 times a power of ten that gives at most 10 steps (0..1234 gives 0..1400). Log: whole
        ''' powers of ten (3..450 gives 1..1000); a minimum at or below 0 is taken as three decades below
        ''' the maximum.</summary>
        Public Sub Scalit(ByVal aDataMin As Double, ByVal aDataMax As Double, ByVal aLogScale As Boolean, _
                          ByRef aScaleMin As Double, ByRef aScaleMax As Double)
            If aDataMax < aDataMin Then
                Dim lSwap As Double = aDataMin
                aDataMin = aDataMax
                aDataMax = lSwap
            End If
            If aLogScale Then
                If aDataMax <= 0 Then aDataMax = 1
                If aDataMin <= 0 Then aDataMin = aDataMax / 1000
                aScaleMin = 10 ^ Math.Floor(Math.Log10(aDataMin) + 0.000001)
                aScaleMax = 10 ^ Math.Ceiling(Math.Log10(aDataMax) - 0.000001)
                If aScaleMax <= aScaleMin Then aScaleMax = aScaleMin * 10
            Else
                Dim lRange As Double = aDataMax - aDataMin
                If lRange = 0 Then lRange = If(aDataMax = 0, 1, Math.Abs(aDataMax))
                Dim lPower As Double = 10 ^ Math.Floor(Math.Log10(lRange / 10))
                Dim lStep As Double = lPower
                For Each lFactor As Double In New Double() {1, 2, 5, 10}
                    lStep = lFactor * lPower
                    If lRange / lStep <= 10 Then Exit For
                Next
                aScaleMin = Math.Floor(aDataMin / lStep + 0.000001) * lStep
                aScaleMax = Math.Ceiling(aDataMax / lStep - 0.000001) * lStep
                If aScaleMax <= aScaleMin Then aScaleMax = aScaleMin + lStep
            End If
        End Sub
    End Module
End Namespace
