Option Strict Off
Option Explicit On

''' <summary>
''' The value entered for one parameter of a region, kept in the units of the region's state.
''' </summary>
Public Class userParameter
    Public Parameter As nssParameter
    Private pValue As Double

    Public Function GetValue(ByVal WantMetric As Boolean) As Double
        Return Parameter.Units.Convert(pValue, Parameter.Region.State.Metric, WantMetric)
    End Function

    Public Sub SetValue(ByVal newValue As Double, ByVal IsMetric As Boolean)
        pValue = Parameter.Units.Convert(newValue, IsMetric, Parameter.Region.State.Metric)
    End Sub
End Class

