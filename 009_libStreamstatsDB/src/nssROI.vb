' Loads, on first read, the region-of-influence stations and flow statistics for one state code
' from the DAO database held by the DB parent. The Stations and FlowStats properties fill their
' backing collections through the populate routines only while those collections are Nothing, so
' DB and StateCode must be set before the first read. Stations are kept in the order of the ROI
' column, and each one records its position in that order. Flow statistics come from a
' comma-separated name list on the state's record, each name matched against the stat labels of
' the database's statistic types.
Option Explicit On

Public Class nssROI
    Public FlowType As String   'PFS = PeakFlow, LFS = LowFlow, NAS=...
    Public StateCode As String  'PR/'VI/'MD

    'non-database variables
    Public DB As nssDatabase    'Database parent
    Public ClimateFactor As Boolean
    Public Distance As Boolean
    Public Regress As Boolean
    Public UseRegions As Boolean
    Public SimStations As Short
    Private pStations As atcUtility.atcCollection
    Public Property Stations() As atcUtility.atcCollection
        Get
            ' PopulateStations assigns a new empty collection before checking DB, so a read with
            ' DB unset leaves an empty collection that later reads return without retrying.
            If pStations Is Nothing Then PopulateStations()
            Return pStations
        End Get
        Set(ByVal value As atcUtility.atcCollection)
            pStations = value
        End Set
    End Property
    Private pFlowStats As atcUtility.atcCollection 'In ROIPeakFlows field
    Public Property FlowStats() As atcUtility.atcCollection
        Get
            If pFlowStats Is Nothing Then PopulateFlowStats()
            Return pFlowStats
        End Get
        Set(ByVal value As atcUtility.atcCollection)
            pFlowStats = value
        End Set
    End Property
    Public Sub PopulateStations()
        Dim qry As String
        pStations = New atcUtility.atcCollection

        If DB Is Nothing Then ssMessageBox("Cannot read Stations" & vbCr & "DB not set.", MsgBoxStyle.OkOnly, "NSS") : Exit Sub

        Dim RS As DAO.Recordset
        Dim sta As ssStation

        ' StateCode must convert to a Short. Codes above 10000 filter on their last two characters
        ' and keep rows with negative ROIRegionID, so 10023 queries state code "23". Other codes
        ' use the full code and non-negative ROIRegionID.
        If CShort(StateCode) > 10000 Then
            qry = "SELECT STATION.*, StationState.ROIRegionID FROM [StationState] INNER JOIN STATION ON [StationState].[StaID]=[STATION].[StaID]" & _
                  " WHERE [StationState].[StateCode]='" & Replace(Right(StateCode, 2), "'", "''") & "'" & _
                  " AND [StationState].[ROI]>0 AND [StationState].ROIRegionID<0" & _
                  " ORDER BY [StationState].[ROI];"
        Else
            qry = "SELECT STATION.*, StationState.ROIRegionID FROM [StationState] INNER JOIN STATION ON [StationState].[StaID]=[STATION].[StaID]" & _
                  " WHERE [StationState].[StateCode]='" & Replace(StateCode, "'", "''") & "'" & _
                  " AND [StationState].[ROI]>0 AND [StationState].ROIRegionID>=0" & _
                  " ORDER BY [StationState].[ROI];"
        End If

        RS = DB.DB.OpenRecordset(qry, DAO.RecordsetTypeEnum.dbOpenDynaset)

        Try
            'Add stations
            Do While Not RS.EOF
                sta = New ssStation(DB, RS)
                ' The count is taken before the add, so indexes are zero-based in ROI order: the
                ' first station read gets 0, the next 1.
                sta.ROIIndex = pStations.Count 'row of the station in the state's record-length and correlation matrices
                pStations.Add(sta.ID, sta)
                RS.MoveNext()
            Loop
        Finally
            ' Runs even if building a station throws, so the recordset is closed on every path.
            RS.Close()
        End Try
    End Sub

    Private Sub PopulateFlowStats() 'In ROIPeakFlows field
        Dim qry As String
        pFlowStats = New atcUtility.atcCollection
        Dim statNames As String
        Dim RS As DAO.Recordset
        Dim RSLabels As DAO.Recordset
        Dim statName As String
        Dim statLabel As ssStatLabel

        ' As with stations, pFlowStats is already an empty collection here, so a missing DB leaves
        ' FlowStats empty.
        If DB Is Nothing Then ssMessageBox("Cannot read ROIPeakFlows" & vbCr & "DB not set.", MsgBoxStyle.OkOnly, "NSS") : Exit Sub

        qry = "SELECT ROIPeakFlows FROM [STATES] WHERE StateCode='" & Replace(StateCode, "'", "''") & "';"

        RS = DB.DB.OpenRecordset(qry)

        Try
            If Not IsDBNull(RS.Fields("ROIPeakFlows").Value) Then 'One string with statnames in it
                statNames = RS.Fields("ROIPeakFlows").Value

                RSLabels = DB.DB.OpenRecordset("STATLABEL")
                Try
                    Dim statTypes As String
                    Do While Not String.IsNullOrEmpty(statNames.Trim)
                        ' Each pass takes the next comma-separated name from statNames. The loop stops
                        ' once statNames is blank.
                        statName = MapWinUtility.Strings.StrSplit(statNames, ",", "")

                        ' Codes below 10000 search only the PFS type. Any other code tries the six
                        ' listed types in order.
                        If CShort(Me.StateCode) < 10000 Then
                            statTypes = "PFS"
                        Else
                            statTypes = "LFS,FDS,AFS,SFS,MFS,FPS"
                        End If
                        Dim found As Boolean = False
                        ' A name found in none of the types is skipped, and the loop ends when
                        ' statTypes runs out.
                        Do While Not found And statTypes.Length > 0
                            ' StrSplit removes the leading type from statTypes, so each type is
                            ' tried at most once and the first type holding the name wins.
                            Dim statType As String = MapWinUtility.Strings.StrSplit(statTypes, ",", "")
                            ' This changes the shared DB.StatType, which is left at the last type
                            ' tried once the search ends.
                            DB.StatType = DB.StatisticTypes.ItemByKey(statType)  'Reload individual stats for each stat type
                            If DB.StatType.StatLabels.Keys.Contains(statName) Then  'If StatLabel exists in this stat type
                                statLabel = DB.StatType.StatLabels.ItemByKey(statName)
                                ' The collection is keyed by the label's Code, not by the name
                                ' read from ROIPeakFlows.
                                pFlowStats.Add(statLabel.Code, statLabel)
                                statLabel = Nothing
                                found = True 'Don't keep looking in other stat types
                            End If
                        Loop
                    Loop
                Finally
                    RSLabels.Close()
                End Try
            End If
        Finally
            RS.Close()
        End Try
    End Sub
End Class
