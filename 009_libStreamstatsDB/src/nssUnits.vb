Option Strict Off
Option Explicit On

''' <summary>
''' A pair of English and metric units, as one row of the UNITS table.
''' </summary>
Public Class nssUnits
    Public EnglishLabel As String
    Public MetricLabel As String
    Public EnglishAbbrev As String
    Public MetricAbbrev As String
    Public Factor As Double 'Metric value of one English unit

    ''' <summary>
    ''' A value in metric units if aFromMetric, else English, converted to the units aToMetric asks
    ''' for. For example, with factor 2.589988, 10 square miles are 25.89988 square kilometers.
    ''' </summary>
    Public Function Convert(ByVal aValue As Double, ByVal aFromMetric As Boolean, ByVal aToMetric As Boolean) As Double
        If aFromMetric = aToMetric Then Return aValue
        If aToMetric Then Return aValue * Factor
        Return aValue / Factor
    End Function

    Public Function Label(ByVal aMetric As Boolean) As String
        Return If(aMetric, MetricLabel, EnglishLabel)
    End Function

    Public Function Abbrev(ByVal aMetric As Boolean) As String
        Return If(aMetric, MetricAbbrev, EnglishAbbrev)
    End Function
End Class
