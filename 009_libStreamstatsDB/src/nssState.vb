Option Strict Off
Option Explicit On
Imports atcUtility

''' <summary>
''' A state of the database, or the national state (code "00"), with its regions read from the
''' Regions table when first asked for.
''' </summary>
Public Class nssState
    Public Name As String
    Public Abbrev As String
    Public Code As String
    Public Metric As Boolean 'Equations developed in metric units
    Public DB As nssDatabase

    Private pRegions As atcCollection
    Private pROIPeakData As nssROI
    Private pROILowData As nssROI

    ''' <summary>
    ''' nssRegion of each Regions row of this state, keyed by region name, in RegionID order.
    ''' </summary>
    Public ReadOnly Property Regions() As atcCollection
        Get
            If pRegions Is Nothing Then
                pRegions = New atcCollection
                Dim rs As DAO.Recordset = DB.DB.OpenRecordset("Regions")
                Do Until rs.EOF
                    If rs.Fields("StateCode").Value = Code Then
                        Dim lRegion As New nssRegion
                        With lRegion
                            .DB = DB
                            .State = Me
                            .ID = rs.Fields("RegionID").Value
                            .Name = rs.Fields("RegionName").Value
                            .Urban = CBool(rs.Fields("Urban").Value)
                            .UrbanNeedsRural = CBool(rs.Fields("UrbanNeedsRural").Value)
                            .LowFlowRegnID = rs.Fields("LowFlowRegnID").Value
                            .ROIRegnID = rs.Fields("ROIRegnID").Value
                            .PredInt = CBool(rs.Fields("PredInt").Value)
                            If Not IsDBNull(rs.Fields("DataSourceID").Value) Then .DataSourceID = rs.Fields("DataSourceID").Value
                        End With
                        pRegions.Add(lRegion.Name, lRegion)
                    End If
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
            Return pRegions
        End Get
    End Property

    ''' <summary>
    ''' Region-of-influence settings for peak flows of this state.
    ''' </summary>
    Public ReadOnly Property ROIPeakData() As nssROI
        Get
            If pROIPeakData Is Nothing Then pROIPeakData = NewROI("PFS", Code)
            Return pROIPeakData
        End Get
    End Property

    ''' <summary>
    ''' Region-of-influence settings for low flows; nssROI knows them by the state code after "100".
    ''' </summary>
    Public ReadOnly Property ROILowData() As nssROI
        Get
            If pROILowData Is Nothing Then pROILowData = NewROI("LFS", "100" & Code)
            Return pROILowData
        End Get
    End Property

    ''' <summary>
    ''' The settings come from the ROISettings row whose StateCode is the code nssROI knows them by;
    ''' without one, no station is selected.
    ''' </summary>
    Private Function NewROI(ByVal aFlowType As String, ByVal aStateCode As String) As nssROI
        Dim lROI As New nssROI
        lROI.DB = DB
        lROI.FlowType = aFlowType
        lROI.StateCode = aStateCode
        Dim rs As DAO.Recordset = DB.DB.OpenRecordset("ROISettings")
        Do Until rs.EOF
            If rs.Fields("StateCode").Value = aStateCode Then
                lROI.SimStations = rs.Fields("SimStations").Value
                lROI.Distance = CBool(rs.Fields("Distance").Value)
                lROI.ClimateFactor = CBool(rs.Fields("ClimateFactor").Value)
                lROI.Regress = CBool(rs.Fields("Regress").Value)
                lROI.UseRegions = CBool(rs.Fields("UseRegions").Value)
            End If
            rs.MoveNext()
        Loop
        rs.Close()
        Return lROI
    End Function
End Class
