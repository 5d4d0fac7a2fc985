' Represents an MCD and loads its stations the first time Stations is read. It filters
' STATION.MCDCode by Code and filters StationState by the state code of DB.State. Each ssStation
' built is linked back to this object and to its State field. Code has no default and DB must be
' set before the first read.
Imports atcUtility

Public Class ssMCD

    Public Name As String = "Not Assigned"
    Public Code As String
    Public DB As nssDatabase
    Public State As nssState
    Public Station As ssStation

    Private pStations As atcCollection

    ''' <summary>
    ''' Only populates the list of Stations when first asked for the list
    ''' </summary>
    Public Property Stations() As atcUtility.atcCollection
        Get
            ' Only Nothing triggers a load; an empty list stays as it is.
            If pStations Is Nothing Then PopulateStations()
            Return pStations
        End Get
        Set(ByVal aStations As atcUtility.atcCollection)
            pStations = aStations
        End Set
    End Property

    ''' <summary>
    ''' Populates the list Of stations
    ''' </summary>
    Public Sub PopulateStations()
        Dim lStationRs As dao.Recordset
        Dim lStation As ssStation

        pStations = New atcCollection

        If DB Is Nothing Then
            ssMessageBox("Cannot read Stations" & vbCr & ("DB not set."), MsgBoxStyle.OkOnly, "NSS")
        Else
            ' Single quotes are doubled so that Code and the state code stay inside their SQL
            ' literals.
            Dim lStationQuery As String = "SELECT STATION.* FROM [StationState] INNER JOIN STATION ON [StationState].[StaID]=[STATION].[StaID] WHERE STATION.MCDCode='" & Replace(Code, "'", "''") & "' AND [StationState].[StateCode]='" & Replace(DB.State.Code, "'", "''") & "' ORDER BY STATION.StaID;"
            lStationRs = DB.DB.OpenRecordset(lStationQuery, dao.RecordsetTypeEnum.dbOpenForwardOnly)
            ' Finally closes the recordset even if building a station throws.
            Try
                While Not lStationRs.EOF
                    lStation = New ssStation(DB, lStationRs)
                    With lStation
                        .MCD = Me
                        .State = State
                    End With
                    pStations.Add(lStation.ID, lStation)
                    lStationRs.MoveNext()
                End While
            Finally
                lStationRs.Close()
            End Try
        End If
    End Sub

End Class
