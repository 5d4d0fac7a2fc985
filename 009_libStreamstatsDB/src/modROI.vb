Option Strict Off
Option Explicit On

Public Module modROI
    ''' <summary>
    ''' Region-of-influence discharges of one region of a scenario, one per statistic. Not yet part
    ''' of this library: it raises, and nssScenario.Discharges reports that.
    ''' </summary>
    Public Function ComputeROIdischarge(ByVal aScenario As nssScenario, ByVal aRegionIndex As Integer, _
                                        ByRef aEquivYears() As Double, ByRef aStdError() As Double, ByRef aStdErrorPlus() As Double, _
                                        ByRef aPredInts(,) As Double, ByRef aZeroAdjusted() As Boolean) As Double()
        Throw New NotImplementedException("Region-of-influence estimates are not available in this version.")
    End Function
End Module
