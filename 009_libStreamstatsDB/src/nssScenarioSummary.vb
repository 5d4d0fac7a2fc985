Option Strict Off
Option Explicit On
Imports atcUtility

Partial Public Class nssScenario
    ''' <summary>
    ''' The scenario's regions and the values entered, in the project's units: the name and area,
    ''' then each region with its share of the area and its parameter values, one to a line.
    ''' </summary>
    Public Function Summary() As String
        Dim lMetric As Boolean = Project.Metric
        Dim lArea As Double = GetArea(lMetric)
        Dim lText As String = Name & vbCrLf & "Drainage area: " & SignificantDigits(lArea, 4) & " " & Project.DB.AreaUnits.Label(lMetric)
        For Each lUserRegion As userRegion In UserRegions
            lText &= vbCrLf & lUserRegion.Region.Name
            If lArea > 0 AndAlso lUserRegion.UserParms.Count > 0 Then
                lText &= " (" & SignificantDigits(100 * lUserRegion.UserParms(0).GetValue(lMetric) / lArea, 3) & " percent of area)"
            End If
            For Each lUserParm As userParameter In lUserRegion.UserParms
                lText &= vbCrLf & "  " & lUserParm.Parameter.Name & ": " & SignificantDigits(lUserParm.GetValue(lMetric), 4) & " " & lUserParm.Parameter.Units.Label(lMetric)
            Next
        Next
        Return lText
    End Function

    ''' <summary>
    ''' The summary, followed by the rural scenario an urban one takes its flows from and the kind of
    ''' weighting with gaged data.
    ''' </summary>
    Public Function Explanation() As String
        Dim lText As String = Summary()
        If Urban AndAlso RuralScenario IsNot Nothing Then lText &= vbCrLf & "Rural flows from: " & RuralScenario.Name
        Select Case Weight.WeightType
            Case 1 : lText &= vbCrLf & "Weighted with gaged data by years of record"
            Case 2 : lText &= vbCrLf & "Weighted with gaged data by variance"
            Case 3 : lText &= vbCrLf & "Weighted with gaged data by drainage-area ratio"
        End Select
        Return lText
    End Function
End Class
