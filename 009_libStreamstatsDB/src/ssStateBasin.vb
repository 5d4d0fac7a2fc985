' Represents one state basin held in a DAO database: its name, code, database, state, and the
' stations that belong to it. Stations load lazily the first time the Stations property is read;
' PopulateStations joins STATION with StationState, keeps the rows for this basin's code and the
' database's current state, and looks up each station's type in STATIONTYPE. Add inserts a
' STATEBASIN row under the next free code for the database's state, and Edit renames the row that
' matches this basin's code. DB must be set before Add, Edit or a station lookup is used.
Imports Microsoft.Office.Interop.Access.Dao
Imports atcUtility

<System.Runtime.InteropServices.ProgId("ssStateBasin_NET.ssStateBasin")> Public Class ssStateBasin

    ' local property variables
    Private pName As String
    ''' <summary>
    ''' Concatenated without quotes into SQL as a StateBasinCode value, so it should hold numeric
    ''' text such as "3".
    ''' </summary>
    Private pCode As String
    Private pDB As nssDatabase
    Private pState As nssState
    Private pStation As ssStation

    ' collections
    Private pStations As atcCollection

    ' Properties
    Public Property Name() As String
        Get
            Name = pName
        End Get
        Set(ByVal vNewValue As String)
            pName = vNewValue
        End Set
    End Property

    ' "Code" property is internally "StateBasinCode"
    Public Property code() As String
        Get
            code = pCode
        End Get
        Set(ByVal vNewValue As String)
            pCode = vNewValue
        End Set
    End Property
    Public Property DB() As nssDatabase
        Get
            DB = pDB
        End Get
        Set(ByVal vNewValue As nssDatabase)
            pDB = vNewValue
        End Set
    End Property
    Public Property State() As nssState
        Get
            State = pState
        End Get
        Set(ByVal vNewValue As nssState)
            pState = vNewValue
        End Set
    End Property
    Public Property Station() As ssStation
        Get
            Station = pStation
        End Get
        Set(ByVal vNewValue As ssStation)
            pStation = vNewValue
        End Set
    End Property

    ' Collections
    Public Property Stations() As atcCollection
        Get
            ' A collection is built only on the first read. Setting Stations to Nothing makes the
            ' next read query the database again.
            If pStations Is Nothing Then
                PopulateStations()
            End If
            Stations = pStations
        End Get
        Set(ByVal vNewValue As atcCollection)
            pStations = vNewValue
        End Set
    End Property

    ' Methods
    Public Sub PopulateStations()
        Dim stn As ssStation
        Dim SQL As String
        Dim ssStnRS As Recordset

        ' The collection is replaced before DB is checked. With no DB, Stations returns an empty
        ' collection and later reads do not retry, because pStations is no longer Nothing.
        pStations = New atcCollection
        If pDB Is Nothing Then
            ssMessageBox("Cannot read Stations" & vbCr & "DB not set.", vbOKOnly, "NSS")
        Else
            ' The state filter uses pDB.State rather than this basin's State property. Ordering by
            ' StaID makes the collection follow station ID order.
            SQL = "SELECT STATION.* FROM [StationState] INNER JOIN STATION ON " & _
                  "[StationState].[StaID]=[STATION].[StaID] WHERE STATION.StateBasinCode=" & pCode & " AND [StationState].[StateCode]='" & Replace(pDB.State.code, "'", "''") & "' ORDER BY STATION.StaID;"
            ' A forward-only recordset allows a single pass, which is all the loop needs.
            ssStnRS = pDB.DB.OpenRecordset(SQL, RecordsetTypeEnum.dbOpenForwardOnly)
            Do While Not ssStnRS.EOF
                stn = New ssStation
                With stn
                    .DB = pDB
                    .Statebasin = Me
                    .Id = ssStnRS.Fields("StaID").Value
                    ' StationName fills both Name and Label. Null columns leave the station's
                    ' defaults in place.
                    If Not IsDBNull(ssStnRS.Fields("StationName").Value) Then .Name = ssStnRS.Fields("StationName").Value
                    If Not IsDBNull(ssStnRS.Fields("StationName").Value) Then .Label = ssStnRS.Fields("StationName").Value
                    ' Each typed station opens and closes its own STATIONTYPE snapshot.
                    If Not IsDBNull(ssStnRS.Fields("StationTypeCode").Value) Then .StationType = GetStationType(ssStnRS.Fields("StationTypeCode").Value)
                    If Not IsDBNull(ssStnRS.Fields("IsRegulated").Value) Then .IsRegulated = ssStnRS.Fields("IsRegulated").Value
                    If Not IsDBNull(ssStnRS.Fields("PeriodOfRecord").Value) Then .Period = ssStnRS.Fields("PeriodOfRecord").Value
                    If Not IsDBNull(ssStnRS.Fields("StationRemarks").Value) Then .Remarks = ssStnRS.Fields("StationRemarks").Value
                    If Not IsDBNull(ssStnRS.Fields("Latitude").Value) Then .Latitude = ssStnRS.Fields("Latitude").Value
                    If Not IsDBNull(ssStnRS.Fields("Longitude").Value) Then .Longitude = ssStnRS.Fields("Longitude").Value
                    If Not IsDBNull(ssStnRS.Fields("HUC").Value) Then .HUCCode = ssStnRS.Fields("HUC").Value
                    If Not IsDBNull(ssStnRS.Fields("StatebasinCode").Value) Then .StatebasinCode = ssStnRS.Fields("StatebasinCode").Value
                    If Not IsDBNull(ssStnRS.Fields("CountyCode").Value) Then .CountyCode = ssStnRS.Fields("CountyCode").Value
                    If Not IsDBNull(ssStnRS.Fields("MCDCode").Value) Then .MCDCode = ssStnRS.Fields("MCDCode").Value
                    If Not IsDBNull(ssStnRS.Fields("Directions").Value) Then .Directions = ssStnRS.Fields("Directions").Value
                    If Not IsDBNull(ssStnRS.Fields("StateCode").Value) Then .StateCode = ssStnRS.Fields("StateCode").Value
                    If Not IsDBNull(ssStnRS.Fields("DistrictCode").Value) Then .DistrictCode = ssStnRS.Fields("DistrictCode").Value
                    ' The unqualified State refers to this basin's State property, not the
                    ' station's.
                    .State = State
                    .IsNew = False
                End With
                ' Stations are keyed by their StaID value.
                pStations.Add(stn.Id, stn)
                stn = Nothing
                ssStnRS.MoveNext()
            Loop
            ssStnRS.Close()
        End If
    End Sub

    Private Function GetStationType(ByVal TypeCode As String) As ssStationType
        Dim ssStnTypeRS As Recordset
        ' When no row matches, this blank type, with no DB or code set, is returned.
        Dim StnType As New ssStationType

        ssStnTypeRS = pDB.DB.OpenRecordset("STATIONTYPE", RecordsetTypeEnum.dbOpenSnapshot)

        With ssStnTypeRS
            ' Single quotes in the code are doubled so they stay inside the string literal.
            .FindFirst("StationTypeCode='" & Replace(TypeCode, "'", "''") & "'")
            If Not .NoMatch Then
                StnType.DB = pDB
                StnType.Code = .Fields("StationTypeCode").Value
                StnType.Name = .Fields("StationType").Value
            End If
            .Close()
        End With
        Return StnType
    End Function

    Public Sub Add(ByVal BasinName As String)
        Dim ssStateBasinRS As Recordset
        Dim SQL As String
        Dim NewBasinCode As Integer
        Dim i As Integer

        SQL = "SELECT * FROM [STATEBASIN] WHERE StateCode='" & Replace(DB.State.code, "'", "''") & "' ORDER BY StateBasinCode"
        ssStateBasinRS = pDB.DB.OpenRecordset(SQL, RecordsetTypeEnum.dbOpenDynaset)
        With ssStateBasinRS
            If .RecordCount > 0 Then
                ' DAO reports an accurate RecordCount for a dynaset only after moving to the last
                ' record.
                .MoveLast()
                ' The search starts at the row count and counts upward until it finds an unused
                ' code. With codes 1, 2 and 4, the count is 3 and 3 is free, so the new code is 3.
                ' With codes 2, 3 and 4, both 3 and 4 are taken, so the new code is 5.
                NewBasinCode = .RecordCount
                .FindLast("StateBasinCode=" & NewBasinCode)
                While Not .NoMatch
                    i = i + 1
                    NewBasinCode = (.RecordCount + i)
                    .FindLast("StateBasinCode=" & NewBasinCode)
                End While
            Else
                ' A state with no basins yet starts at code 1.
                NewBasinCode = 1
            End If
            .AddNew()
            .Fields("StatebasinCode").Value = NewBasinCode
            .Fields("Statebasin").Value = BasinName
            ' The new row belongs to the database's state, not to this object's State.
            .Fields("StateCode").Value = DB.State.code
            ' Only the table changes. This object's Name, code and stations stay as they were.
            .Update()
            .Close()
        End With
    End Sub

    Public Sub Edit(ByVal BasinName As String)
        Dim ssStateBasinRS As Recordset
        Dim SQL As String

        SQL = "SELECT * FROM [STATEBASIN] WHERE StateCode='" & Replace(DB.State.code, "'", "''") & "' ORDER BY StateBasinCode"
        ssStateBasinRS = pDB.DB.OpenRecordset(SQL, RecordsetTypeEnum.dbOpenDynaset)
        With ssStateBasinRS
            ' This basin's code is matched as a number. If no row has that code, nothing is
            ' written.
            .FindFirst("StateBasinCode=" & code)
            If Not .NoMatch Then
                .Edit()
                ' Only the database row is renamed. pName keeps its old value until it is set
                ' separately.
                .Fields("Statebasin").Value = BasinName
                .Update()
            End If
            .Close()
        End With
    End Sub

    ' Events
    Private Sub Class_Initialize_Renamed()
        ' Set default values
        pName = "Not Assigned"
    End Sub

    Sub New()
        MyBase.New()
        ' Gives Name the default "Not Assigned" until a caller assigns one.
        Class_Initialize_Renamed()
    End Sub
End Class
