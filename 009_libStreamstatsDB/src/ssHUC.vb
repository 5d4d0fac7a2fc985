' Represents a hydrologic unit code and loads its stations from the database the first time
' Stations is read. The query joins StationState to STATION and filters on STATION.HUC equal to
' Code and on the state code of DB.State. Each ssStation built is linked back to this object and
' to its State field. DB must be set before the first read.
Imports atcUtility

Public Class ssHUC

    Public Name As String = "Not Assigned"
    Public DB As nssDatabase
    Public State As nssState
    Public Station As ssStation

    Private pStations As atcCollection

    Private pCode As String = "Not Assigned"

    Public Property Code() As String
        Get
            Return pCode
        End Get
        Set(ByVal aCode As String)
            pCode = aCode
        End Set
    End Property

    ''' <summary>
    ''' Only populates the list of Stations when first asked for the list
    ''' </summary>
    Public Property Stations() As atcUtility.atcCollection
        Get
            ' Nothing triggers a load, but an empty list, including the one left when DB is
            ' missing, is kept as it is.
            If pStations Is Nothing Then PopulateStations()
            Return pStations
        End Get
        Set(ByVal aStations As atcUtility.atcCollection)
            pStations = aStations
        End Set
    End Property

    ''' <summary>
    ''' Populates the list of stations
    ''' </summary>
    Public Sub PopulateStations()
        Dim lStationRs As dao.Recordset
        Dim lStation As ssStation

        pStations = New atcCollection

        If DB Is Nothing Then
            ssMessageBox("Cannot read Stations" & vbCr & ("DB not set."), MsgBoxStyle.OkOnly, "NSS")
        Else
            ' Doubling single quotes keeps Code and the state code inside their SQL literals.
            Dim lStationQuery As String = "SELECT STATION.* FROM [StationState] INNER JOIN STATION ON [StationState].[StaID]=[STATION].[StaID] WHERE STATION.HUC='" & Replace(Code, "'", "''") & "' AND [StationState].[StateCode]='" & Replace(DB.State.Code, "'", "''") & "' ORDER BY STATION.StaID;"
            lStationRs = DB.DB.OpenRecordset(lStationQuery, dao.RecordsetTypeEnum.dbOpenForwardOnly)
            ' Finally closes the recordset even if a station constructor throws.
            Try
                While Not lStationRs.EOF
                    lStation = New ssStation(DB, lStationRs)
                    With lStation
                        .HUC = Me
                        .State = State
                    End With
                    ' Keyed by station ID, added in StaID order.
                    pStations.Add(lStation.ID, lStation)
                    lStationRs.MoveNext()
                End While
            Finally
                lStationRs.Close()
            End Try
        End If
    End Sub

End Class
