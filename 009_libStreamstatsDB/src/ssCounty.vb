' Represents a county and loads its stations from the database the first time Stations is read.
' PopulateStations joins StationState to STATION on station ID and filters by this county's Code
' and by the code of DB.State. It builds one ssStation per row, linking each back to this county
' and to the county's own State field. DB must be set before Stations is first read; assigning
' Stations directly skips the query.
Imports atcUtility

Public Class ssCounty

    Public DB As nssDatabase
    Public State As nssState
    Public Station As ssStation

    Private pStations As atcCollection

    Private pName As String = "Not Assigned"
    Private pCode As String = "Not Assigned"

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal aName As String)
            pName = aName
        End Set
    End Property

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
            ' A list set to Nothing is reloaded on the next read; an empty list, including the one
            ' left when DB is missing, is not.
            If pStations Is Nothing Then
                PopulateStations()
            End If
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
            ' Single quotes are doubled so that codes containing them stay inside the SQL string
            ' literals.
            Dim lStationQuery As String = "SELECT STATION.* FROM [StationState] INNER JOIN STATION ON [StationState].[StaID]=[STATION].[StaID] WHERE CountyCode='" & Replace(Code, "'", "''") & "' AND [StationState].[StateCode]='" & Replace(DB.State.Code, "'", "''") & "' ORDER BY STATION.StaID;"
            lStationRs = DB.DB.OpenRecordset(lStationQuery, dao.RecordsetTypeEnum.dbOpenForwardOnly)
            ' Finally closes the forward-only recordset even if building a station throws.
            Try
                While Not lStationRs.EOF
                    lStation = New ssStation(DB, lStationRs)
                    With lStation
                        .County = Me
                        .State = State
                    End With
                    ' Stations are keyed by ID and added in StaID order.
                    pStations.Add(lStation.ID, lStation)
                    lStationRs.MoveNext()
                End While
            Finally
                lStationRs.Close()
            End Try
        End If
    End Sub

End Class
