Option Strict Off
Option Explicit On
Imports atcUtility

''' <summary>
''' A statistic type of the STATTYPE table with its labels.
''' </summary>
Public Class ssStatType
    Public Code As String
    Public StatLabels As New atcCollection 'ssStatLabel keyed by StatLabel
End Class

''' <summary>
''' A row of the STATLABEL table: Code is the StatLabel, Name the StatisticLabel.
''' </summary>
Public Class ssStatLabel
    Public ID As Integer
    Public Code As String
    Public Name As String
    Public AliasName As String
    Public StatTypeCode As String
    Public Units As nssUnits
End Class

''' <summary>
''' A statistic of a station, from the STATISTIC table with its label, type and source.
''' </summary>
Public Class ssStatistic
    Public DB As nssDatabase
    Public Station As ssStation
    Public Code As Integer 'StatisticLabelID
    Public Abbrev As String
    Public Name As String
    Public Value As Double
    Public IsPreferred As Boolean
    Public Units As nssUnits
    Public YearsRec As Double
    Public StatTypeID As Integer
    Public StatTypeCode As String
    Public StatType As String
    Public SourceID As Integer
    Public Source As String
    Public SourceURL As String
    Public StdError As Double
    Public Variance As Double
    Public LowerCI As Double
    Public UpperCI As Double
    Public StatStartDate As String
    Public StatEndDate As String
    Public StatisticRemarks As String
    Public Statistic_md As String
End Class

''' <summary>
''' A row of the STATIONTYPE table.
''' </summary>
Public Class ssStationType
    Public DB As nssDatabase
    Public Code As String
    Public Name As String
End Class
