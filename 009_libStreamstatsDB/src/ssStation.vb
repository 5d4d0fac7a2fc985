' Represents one station row from the STATION table, with its StationState link and its
' statistics, and writes station changes back through DAO recordsets opened on DB. The recordset
' constructor copies the columns of the current record into the public fields. Add, Edit and
' Delete read the three-dimensional NewValues array (slice 2 holds new values, slice 0 old values,
' and the third index follows ColIndex) and filter their queries by State.Code, so DB and State
' must be set before they are called. Statistics load on the first read of Statistics, keyed so
' GetPreferredStatistic can pick one by label code. The station-type list is read once per
' instance and shared by both type lookups.
Imports MapWinUtility
Imports atcUtility
Imports dao

''' <summary>
''' This implements stations
''' </summary>
Public Class ssStation
    Implements IEqualityComparer

    ''' <summary>
    ''' Every query in this class goes through DB.DB. PopulateStatistics checks for Nothing and
    ''' reports it; the other database methods do not check.
    ''' </summary>
    Public DB As nssDatabase
    Public AgencyCode As String 'This should be text only field

    Public StationType As ssStationType
    ''' <summary>
    ''' Holds the column text as read; it is never converted to Boolean here.
    ''' </summary>
    Public IsRegulated As String  ' a Yes or No field (1 or 0)
    Public Period As String
    Public Remarks As String
    Public Latitude As Single
    Public Longitude As Single
    Public HUCCode As String
    Public CountyCode As String 'The FIPS 5 digit Code
    Public MCDCode As String
    Public Statebasin As ssStateBasin
    Public StatebasinCode As String
    Public County As ssCounty
    Public MCD As ssMCD
    Public HUC As ssHUC
    Public Region As nssRegion
    Public Directions As String
    ''' <summary>
    ''' When True, Add treats its StaIndex argument as the ROI number stored in StationState and
    ''' reads the station values from row 1 of NewValues.
    ''' </summary>
    Public IsROI As Boolean = False
    Public ROIIndex As Integer
    Public ROIRegionID As Integer
    ''' <summary>
    ''' Only the recordset constructor sets this, and it sets it to False.
    ''' </summary>
    Public IsNew As Boolean 'indicates that this is a new station being added on import or manually
    Public DistrictCode As String
    Public StateCode As String
    Public State As nssState
    Public StateLoc As nssState
    ''' <summary>
    ''' The numeric values match positions in UpdateActions, so an enum value can index its display
    ''' text.
    ''' </summary>
    Public Enum UpdateActionEnum
        UpdateActionCancel = 0
        UpdateActionReplace
        UpdateActionReplaceAll
        UpdateActionKeep
        UpdateActionKeepAll
        UpdateActionUndefined
    End Enum
    ''' <summary>
    ''' Indexed by UpdateActionEnum, so UpdateActions(UpdateActionEnum.UpdateActionKeepAll) gives
    ''' "Keep All". The order must stay in step with the enum.
    ''' </summary>
    Public Shared UpdateActions() As String = _
        {"Cancel", _
         "Replace", _
         "Replace All", _
         "Keep", _
         "Keep All", _
         "Undefined"}
    ''' <summary>
    ''' Starts as Undefined; nothing in this class reads or changes it.
    ''' </summary>
    Public UpdateAction As UpdateActionEnum = UpdateActionEnum.UpdateActionUndefined
    Public HCDN As String
    Public StationMd As String


    ''' <summary>
    ''' Keyed by code_value_sourceID_preferred in lower case. It stays Nothing until
    ''' PopulateStatistics runs or a caller assigns it.
    ''' </summary>
    Private pStatistics As atcCollection
    Private pSelStats As atcCollection

    ''' <summary>
    ''' Until name and ID are set, ToString on a station built with the empty constructor gives "Not
    ''' Assigned-Not Assigned".
    ''' </summary>
    Private pName As String = "Not Assigned"
    Public Property ID() As String
        Get
            Return pID
        End Get
        Set(ByVal Value As String)
            pID = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal Value As String)
            pName = Value
        End Set
    End Property

    Private pID As String = "Not Assigned"
    Private pLabel As String = "Not Assigned"
    Public Property Label() As String
        Get
            Return pLabel
        End Get
        Set(ByVal Value As String)
            pLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' Joins ID and name with a hyphen, so ID "01234567" and name "Mill Creek" give "01234567-Mill
    ''' Creek".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ID & "-" & Name
    End Function

    ''' <summary>
    ''' Created empty on first read, so callers can add to it without checking for Nothing.
    ''' </summary>
    Public Property SelStats() As atcCollection
        Get
            If pSelStats Is Nothing Then
                pSelStats = New atcCollection
            End If
            Return pSelStats
        End Get
        Set(ByVal value As atcCollection)
            pSelStats = value
        End Set
    End Property

    ''' <summary>
    ''' The first read runs PopulateStatistics against DB. Assigning Nothing makes the next read
    ''' query the database again.
    ''' </summary>
    Public Property Statistics() As atcCollection
        Get
            If pStatistics Is Nothing Then
                PopulateStatistics()
            End If
            Return pStatistics
        End Get
        Set(ByVal value As atcCollection)
            pStatistics = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves DB and State unset; both must be assigned before Add, Edit or Delete is used.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reads the current record of aStationRecordset into the fields. The recordset is not closed
    ''' here, so the caller still owns it.
    ''' </summary>
    Public Sub New(ByVal aNssDatabase As nssDatabase, ByVal aStationRecordset As Recordset)
        DB = aNssDatabase
        With aStationRecordset
            ValueFromField(aStationRecordset, ID, FieldIndex(aStationRecordset, "StaID"))
            ValueFromField(aStationRecordset, AgencyCode, FieldIndex(aStationRecordset, "Agency_cd"))
            ValueFromField(aStationRecordset, Name, FieldIndex(aStationRecordset, "StationName", "StaID"))
            ' Label is copied from Name after Name is read, so both start equal.
            Label = Name

            Dim lTypeCode As String = Nothing
            ' StationType is looked up only when ValueFromField reports success; otherwise it
            ' stays Nothing. The lookup accepts either the type code or the type name.
            If ValueFromField(aStationRecordset, lTypeCode, FieldIndex(aStationRecordset, "StationTypeCode")) Then StationType = GetStationType(lTypeCode)

            ValueFromField(aStationRecordset, IsRegulated, FieldIndex(aStationRecordset, "IsRegulated"))
            ValueFromField(aStationRecordset, Period, FieldIndex(aStationRecordset, "PeriodOfRecord"))
            ValueFromField(aStationRecordset, Directions, FieldIndex(aStationRecordset, "Directions"))
            ValueFromField(aStationRecordset, Remarks, FieldIndex(aStationRecordset, "StationRemarks"))
            ValueFromField(aStationRecordset, Latitude, FieldIndex(aStationRecordset, "Latitude"))
            ValueFromField(aStationRecordset, Longitude, FieldIndex(aStationRecordset, "Longitude"))
            ValueFromField(aStationRecordset, DistrictCode, FieldIndex(aStationRecordset, "DistrictCode"))
            ValueFromField(aStationRecordset, StateCode, FieldIndex(aStationRecordset, "StateCode"))
            ValueFromField(aStationRecordset, CountyCode, FieldIndex(aStationRecordset, "CountyCode"))
            ValueFromField(aStationRecordset, HUCCode, FieldIndex(aStationRecordset, "HUC"))
            ValueFromField(aStationRecordset, StatebasinCode, FieldIndex(aStationRecordset, "StateBasin", "StatebasinCode"))
            ValueFromField(aStationRecordset, HCDN, FieldIndex(aStationRecordset, "HCDN2009", "HCDN"))
            ValueFromField(aStationRecordset, StationMd, FieldIndex(aStationRecordset, "Station_md"))

            ' ROIRegionID comes from the station recordset here, while Add takes it as a parameter
            ' instead.
            ValueFromField(aStationRecordset, ROIRegionID, FieldIndex(aStationRecordset, "ROIRegionID"))
            IsNew = False
        End With
    End Sub

    ''' <summary>
    ''' Inserts the station in row StaIndex of NewValues(2, ...) into STATION when no STATION row
    ''' has this object's ID. It then makes sure a StationState row links the station to State.
    ''' Duplicate checks cover only stations already linked to State. ImportFlg = 1 sends duplicate
    ''' notices to the log instead of a message box. A rejected station gets Name "bad" so the
    ''' caller can see the rejection.
    ''' </summary>
    Public Sub Add(ByRef NewValues(,,) As String, ByVal StaIndex As Integer, Optional ByVal ImportFlg As Integer = 0, Optional ByVal ROIRegionID As Integer = 0)
        Dim rsStaID As Recordset
        Dim MyIndex As Integer
        Dim NewValue As String
        Dim tmpROI As Integer
        Dim strSt As String

        ' For an ROI registration the caller's index becomes the ROI number. For example, StaIndex
        ' 4 stores ROI = 4 while the values are read from row 1.
        If IsROI Then
            tmpROI = StaIndex
            StaIndex = 1 'for the registered ROIs, this is the ROI value
        Else
            tmpROI = 0
        End If

        ' Seven-character IDs get a leading zero, so "1234567" becomes "01234567". The padded ID
        ' is written back into NewValues, so every later lookup and insert uses it.
        If Len(NewValues(2, StaIndex, 0)) = 7 Then NewValues(2, StaIndex, 0) = "0" & NewValues(2, StaIndex, 0)
        Dim MyMcd As String = NewValues(2, StaIndex, 11)
        ' Queries by this object's ID, not by the ID in NewValues. An empty result is what allows
        ' a new STATION row at the insert step.
        Dim strSQL As String = "SELECT * FROM [Station] WHERE [Station].[StaID]='" & EscapeQuotes(ID) & "';"

        Dim rs As Recordset = DB.DB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
        ' Only stations already linked to State take part in the duplicate ID and name checks. A
        ' station with the same ID that is linked only to another state is not found here.
        strSQL = "SELECT STATION.* FROM [StationState] INNER JOIN STATION ON [StationState].[StaID]=[STATION].[StaID] WHERE [StationState].[StateCode]='" & EscapeQuotes(State.Code) & "';"
        rsStaID = DB.DB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
        With rsStaID
            Try
                If .RecordCount > 0 Then
                    ' A duplicate ID skips the insert but jumps to PrepSS, so the existing station
                    ' can still receive a StationState link for this state.
                    .FindFirst("StaID='" & EscapeQuotes(NewValues(2, StaIndex, 0)) & "'")
                    If Not .NoMatch Then 'duplicate station ID
                        If ImportFlg <> 1 Then 'this isn't an automated import from a data source
                            ssMessageBox("There is already a station in " & State.Name & " with the code " & NewValues(2, StaIndex, 0) & "." & vbCrLf & "No new station was created.", vbExclamation, "Code already exists")
                        Else
                            Logger.Dbg("There is already a station in " & State.Name & " with the code " & NewValues(2, StaIndex, 0) & "." & vbCrLf & "No new station was created.")
                        End If
                        'reset this station for later rejection
                        Name = "bad"
                        .Close()
                        GoTo PrepSS
                    End If

                    'check for duplicate name
                    strSt = NewValues(2, StaIndex, 2)
                    ' An empty name cell skips the name check. A duplicate name exits before
                    ' PrepSS, so no link is created.
                    If String.IsNullOrEmpty(strSt) = False Then
                        strSt = EscapeQuotes(strSt)
                        .FindFirst("StationName='" & strSt & "'") 'name
                        If Not .NoMatch Then 'duplicate station name
                            If ImportFlg <> 1 Then 'this isn't an automated import from a data source
                                ssMessageBox("There is already a station in " & State.Name & " with the name " & NewValues(2, StaIndex, 2) & "." & vbCrLf & _
                                             "No new station was created.", vbExclamation, "Name already exists")
                            Else
                                Logger.Dbg("There is already a station in " & State.Name & " with the name " & NewValues(2, StaIndex, 2) & "." & vbCrLf & _
                                             "No new station was created.")
                            End If
                            'reset this station for later rejection
                            Name = "bad"
                            .Close()
                            Exit Sub 'the new code gets no StationState link
                        End If
                    End If
                End If

                ' The new row is added through the joined recordset rsStaID, and only STATION
                ' columns are set on it.
                If rs.RecordCount = 0 Then
                    .AddNew()
                    ' Blank or whitespace-only cells are skipped, which leaves those columns unset
                    ' in the new row.
                    For MyIndex = 0 To UBound(NewValues, 3)
                        NewValue = Trim(NewValues(2, StaIndex, MyIndex))
                        If Len(NewValue) > 0 Then
                            Select Case MyIndex
                                Case ColIndex.Col0_StaID
                                    rsStaID("StaID").Value = NewValue
                                Case ColIndex.Col1_Agency_cd
                                    rsStaID("Agency_cd").Value = NewValue
                                Case ColIndex.Col2_StationName
                                    rsStaID("StationName").Value = NewValue
                                Case ColIndex.Col3_StationTypeCode
                                    ' Accepts either a type name or a type code. Unknown text is
                                    ' stored as "" because GetStationTypeCode finds no match.
                                    NewValue = GetStationTypeCode(NewValue)
                                    rsStaID("StationTypeCode").Value = NewValue
                                Case ColIndex.Col4_IsRegulated
                                    rsStaID("IsRegulated").Value = NewValue
                                Case ColIndex.Col5_PeriodOfRecord
                                    rsStaID("PeriodOfRecord").Value = NewValue
                                Case ColIndex.Col6_Directions
                                    rsStaID("Directions").Value = NewValue

                                Case ColIndex.Col7_StationRemarks
                                    rsStaID("StationRemarks").Value = NewValue
                                Case ColIndex.Col8_Latitude
                                    ' Double.Parse throws on non-numeric text. The exception
                                    ' leaves Add once the Finally block has closed both
                                    ' recordsets.
                                    rsStaID("Latitude").Value = Double.Parse(NewValue)
                                Case ColIndex.Col9_Longitude
                                    rsStaID("Longitude").Value = Double.Parse(NewValue)

                                ' Numeric text is stored unchanged. Other text is looked up in
                                ' STATES as an abbreviation or a code, and "" is stored when it is
                                ' not found.
                                Case ColIndex.Col10_DistrictCode
                                    'Special processing may be required here for stations as they may be in multiple states
                                    If IsNumeric(NewValue) Then
                                        rsStaID("DistrictCode").Value = NewValue
                                    Else
                                        rsStaID("DistrictCode").Value = GetStateCode(NewValue)
                                    End If

                                Case ColIndex.Col11_StateCode
                                    'Special processing may be required here for stations as they may be in multiple states
                                    If IsNumeric(NewValue) Then
                                        rsStaID("StateCode").Value = NewValue
                                    Else
                                        rsStaID("StateCode").Value = GetStateCode(NewValue)
                                    End If
                                Case ColIndex.Col12_CountyCode
                                    rsStaID("CountyCode").Value = NewValue
                                Case ColIndex.Col13_HUC
                                    rsStaID("HUC").Value = NewValue
                                Case ColIndex.Col14_StateBasin
                                    rsStaID("StatebasinCode").Value = NewValue
                                Case ColIndex.Col15_HCDN2009
                                    rsStaID("HCDN2009").Value = NewValue
                                Case ColIndex.Col16_Station_md
                                    ' Any non-blank cell in this column stores the current time
                                    ' instead of the cell text.
                                    rsStaID("Station_md").Value = Date.Now
                            End Select
                        End If
                    Next 'MyIndex
                    Logger.Dbg("Adding:")
                    .Update(UpdateTypeEnum.dbUpdateRegular, False)
                    ' Logs the values of the new row after Update has saved it.
                    RecordValues(rsStaID) 'This is just to get the most recent values
                End If 'rs.RecordCount = 0 end of adding station to STATION
            Finally
                .Close()
                ' rs is closed here as well, so both STATION recordsets are closed even when the
                ' insert throws.
                If rs IsNot Nothing Then rs.Close()
            End Try
        End With 'rsStaID
' Reached after a normal insert, after the insert was skipped because the ID already exists in
' STATION, or through the duplicate-ID jump.
PrepSS:
        'now do the stationstate record
        strSQL = "SELECT * FROM [StationState] WHERE StateCode='" & EscapeQuotes(State.Code) & "'"
        Logger.Dbg(strSQL)
        rs = DB.DB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
        With rs
            Try
                If .RecordCount > 0 Then
                    ' A nonzero ROIRegionID matches only an existing link whose ROIRegionID is 0.
                    ' A station linked only under another region therefore gets a new row.
                    If ROIRegionID <> 0 Then 'this is for regional regression registrants
                        .FindFirst("StaID='" & EscapeQuotes(NewValues(2, StaIndex, 0)) & "' AND ROIRegionID=0")
                    Else
                        .FindFirst("StaID='" & EscapeQuotes(NewValues(2, StaIndex, 0)) & "'")
                    End If
                End If
                ' A new link is written when nothing matched or the state has no links at all. ROI
                ' stores tmpROI for ROI registrations and otherwise the False value of IsROI.
                If .NoMatch Or .RecordCount <= 0 Then 'add this station to stationstate
                    .AddNew()
                    rs("StaID").Value = Trim(NewValues(2, StaIndex, 0))
                    rs("StateCode").Value = State.Code
                    If IsROI Then
                        rs("ROI").Value = tmpROI
                    Else
                        rs("ROI").Value = IsROI
                    End If
                    rs("ROIRegionID").Value = ROIRegionID
                    Logger.Dbg("Add this station for this state:")
                    RecordValues(rs)
                    .Update(UpdateTypeEnum.dbUpdateRegular, False)
                ElseIf Not .NoMatch And tmpROI > 0 Then 'look for duplicate across roi's in different regions
                    .FindFirst("StaID='" & EscapeQuotes(NewValues(2, StaIndex, 0)) & "'")
                    If Not .NoMatch Then 'station exists, but in another region within this table
                        .Edit()
                        rs("ROI").Value = tmpROI
                        rs("ROIRegionID").Value = ROIRegionID
                        Logger.Dbg("Edit this station for this state:")
                        RecordValues(rs)
                        .Update(UpdateTypeEnum.dbUpdateRegular, False)
                    End If
                End If 'noMatch
            Finally
                .Close()
            End Try
        End With 'rs
    End Sub 'Add

    ''' <summary>
    ''' Removes this station's StationState links for State. Its Statistic and STATION rows are
    ''' deleted only when no link to another state remains, which includes the case where it had no
    ''' links at all.
    ''' </summary>
    Public Sub Delete()
        Dim rs As Recordset
        Dim strSQL As String
        Dim doDel As Boolean = True

        strSQL = "SELECT * FROM [StationState] WHERE StaID='" & EscapeQuotes(ID) & "'"
        Logger.Dbg(strSQL)
        rs = DB.DB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
        If rs IsNot Nothing Then
            If rs.RecordCount > 0 Then
                With rs
                    Try
                        .MoveFirst()
                        Do Until .EOF
                            ' Every link is visited. A single link to a different state sets doDel
                            ' False for the rest of the method.
                            If .Fields("StateCode").Value = State.Code Then
                                Logger.Dbg("Delete:")
                                RecordValues(rs)
                                .Delete()
                            Else
                                doDel = False 'don't delete the station record, as there are other states referencing it
                            End If
                            .MoveNext()
                        Loop
                    Finally
                        .Close()
                    End Try
                End With 'rs
            Else
                rs.Close()
            End If
        End If

        ' Statistics are deleted before the STATION row they refer to.
        If doDel Then 'this station is not in any other state so
            strSQL = "SELECT * FROM [Statistic] WHERE StaID='" & EscapeQuotes(ID) & "'"
            Logger.Dbg(strSQL)
            rs = DB.DB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
            If rs IsNot Nothing Then
                If rs.RecordCount > 0 Then
                    With rs
                        Try
                            .MoveFirst()
                            Do Until .EOF
                                Logger.Dbg("Delete:")
                                RecordValues(rs)
                                .Delete()
                                .MoveNext()
                            Loop
                        Finally
                            .Close()
                        End Try
                    End With 'rs
                Else
                    rs.Close()
                End If
            End If

            strSQL = "SELECT * FROM STATION WHERE StaID='" & EscapeQuotes(ID) & "'"
            Logger.Dbg(strSQL)
            rs = DB.DB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
            Try
                If rs.RecordCount > 0 Then
                    Logger.Dbg("Delete:")
                    RecordValues(rs)
                    rs.Delete()
                End If
            Finally
                rs.Close()
            End Try
        End If
    End Sub

    'inputs are the array to take the values from, and the ID of the station we are modifying
    Public Sub Edit(ByVal NewValues(,,) As String, ByVal StaIndex As Integer)
        ' Updates the STATION row for ID among the stations linked to State. A field is written
        ' only when both its trimmed old value in NewValues(0, ...) and its trimmed new value in
        ' NewValues(2, ...) are non-empty. Column 0, the ID, is never changed.
        Dim rsStaID As Recordset
        Dim strSQL As String
        Dim MyFieldIndex As Integer
        Dim NewValue As String
        Dim OldValue As String
        Dim doEd As Boolean = False

        ' This first pass only decides whether any field qualifies, so no recordset is opened when
        ' nothing would be written.
        For MyFieldIndex = 1 To UBound(NewValues, 3) 'field 0 is the stationcode
            NewValue = Trim(NewValues(2, StaIndex, MyFieldIndex))
            OldValue = Trim(NewValues(0, StaIndex, MyFieldIndex))
            If Not String.IsNullOrEmpty(OldValue) AndAlso Not String.IsNullOrEmpty(NewValue) Then 'this field has been modified
                doEd = True
                Exit For
            End If
        Next
        If Not doEd Then 'there are no new values to write to the database
            Exit Sub
        End If
        strSQL = "SELECT STATION.* FROM [StationState] INNER JOIN STATION ON [StationState].[StaID]=[STATION].[StaID] WHERE [StationState].[StateCode]='" & EscapeQuotes(State.Code) & "';"
        rsStaID = DB.DB.OpenRecordset(strSQL, RecordsetTypeEnum.dbOpenDynaset)
        With rsStaID
            Try
                .FindFirst("StaID='" & EscapeQuotes(ID) & "'")

                If Not .NoMatch Then 'station record id with the same ID already exists
                    .Edit()
                    ' doEd is reset so that Update runs only if the second pass actually writes a
                    ' field.
                    doEd = False
                    For MyFieldIndex = 1 To UBound(NewValues, 3) 'field 0 is the stationcode
                        NewValue = Trim(NewValues(2, StaIndex, MyFieldIndex))
                        OldValue = Trim(NewValues(0, StaIndex, MyFieldIndex))
                        If Not String.IsNullOrEmpty(OldValue) AndAlso Not String.IsNullOrEmpty(NewValue) Then 'this field has been modified
                            Select Case MyFieldIndex
                                Case ColIndex.Col3_StationTypeCode
                                    NewValue = GetStationTypeCode(NewValue)
                                Case ColIndex.Col10_DistrictCode, ColIndex.Col11_StateCode
                                    'Special processing may be required here for stations as they may be in multiple states
                                    If Not IsNumeric(NewValue) Then
                                        NewValue = GetStateCode(NewValue)
                                    End If
                                Case ColIndex.Col12_CountyCode
                                Case ColIndex.Col16_Station_md
                                    ' Station_md gets the current time, converted to text in
                                    ' NewValue before it is written.
                                    NewValue = Date.Now
                                Case ColIndex.Col13_HUC
                                Case ColIndex.Col14_StateBasin
                                Case ColIndex.Col15_HCDN2009

                                Case Else
                                    'NewValue is fine
                            End Select
                            ' Fields are written by position, so the STATION columns must appear
                            ' in ColIndex order; for example, field 2 must be StationName.
                            .Fields(MyFieldIndex).Value() = NewValue
                            doEd = True
                        End If
                    Next
                    If doEd Then
                        .Update(UpdateTypeEnum.dbUpdateRegular, False)
                        Logger.Dbg("Edit:")
                        RecordValues(rsStaID)
                    End If
                Else 'This should not happen
                    ' Reached when ID has no STATION row linked to State; nothing is written.
                    ssMessageBox("There is no station in " & State.Name & " with the name " & Name & "." & vbCrLf & "Station not found.", vbOKOnly, "NSS")
                End If
            Finally
                .Close()
            End Try
        End With
    End Sub 'Edit

    ''' <summary>
    ''' Rebuilds pStatistics from STATISTIC joined with its label and type, and with its data source
    ''' when there is one. The RIGHT JOIN keeps statistics that have no source. Rows are ordered by
    ''' type and then label, and each becomes an ssStatistic pointing back to this station.
    ''' </summary>
    Public Sub PopulateStatistics()
        Dim rs As Recordset
        Dim strSQL As String
        Dim aStatistic As ssStatistic
        Dim key As String

        pStatistics = New atcCollection

        ' With no DB the new collection stays empty, so Statistics returns an empty collection
        ' rather than Nothing.
        If DB Is Nothing Then
            ssMessageBox("Cannot read Statistics" & vbCr & "DB not set.", vbOKOnly, "NSS")
            Exit Sub
        End If

        strSQL = "SELECT Statistic.IsPreferred, STATISTIC.StatisticValue, STATISTIC.YearsRec, Statistic.StdError, STATISTIC.Variance, STATISTIC.LowerCI, Statistic.UpperCI, STATISTIC.StatStartDate, " & _
            "STATISTIC.StatEndDate, Statistic.StatisticRemarks, STATISTIC.Statistic_md, STATLABEL.StatLabel, STATLABEL.StatisticLabelID, STATLABEL.StatisticLabel, " & _
            "STATLABEL.Unitid, STATTYPE.StatisticTypeCode, STATTYPE.StatisticTypeID, STATTYPE.StatisticType, DATASOURCE.DataSourceID, DATASOURCE.Citation, " & _
            "DATASOURCE.CitationURL FROM DATASOURCE RIGHT JOIN (STATTYPE INNER JOIN (STATLABEL INNER JOIN STATISTIC ON STATLABEL.StatisticLabelID = " & _
            "STATISTIC.StatisticLabelID) ON STATTYPE.StatisticTypeCode = STATLABEL.StatisticTypeCode) ON DATASOURCE.DataSourceID = " & _
            "STATISTIC.DataSourceID WHERE STATISTIC.StaID='" & EscapeQuotes(pID) & "' ORDER BY STATTYPE.StatisticTypeID, STATLABEL.StatisticLabelID;"
        rs = DB.DB.OpenRecordset(strSQL)
        With rs
            Try
                Do Until .EOF
                    aStatistic = New ssStatistic

                    With aStatistic
                        .DB = DB
                        .Station = Me

                        .Code = rs.Fields("StatisticLabelID").Value
                        .Abbrev = rs.Fields("StatLabel").Value
                        .Name = rs.Fields("StatisticLabel").Value
                        ' A null StatisticValue leaves Value at the ssStatistic default, and that
                        ' default then appears in the key.
                        If Not IsDBNull(rs.Fields("StatisticValue").Value) Then .Value = rs.Fields("StatisticValue").Value
                        If Not IsDBNull(rs.Fields("IsPreferred")) Then
                            If rs.Fields("IsPreferred").Value.ToString.ToUpper.StartsWith("Y") Then
                                .IsPreferred = True
                            Else
                                .IsPreferred = False
                            End If
                        End If
                        ' UnitID is used as an index into the list returned by DB.Units(), so unit
                        ' IDs must match list positions.
                        If Not IsDBNull(rs.Fields("UnitID").Value) Then .Units = CType(CType(DB.Units(), ArrayList)(CInt(CStr(rs.Fields("UnitID").Value))), nssUnits)
                        If Not IsDBNull(rs.Fields("YearsRec").Value) Then .YearsRec = rs.Fields("YearsRec").Value
                        .StatTypeID = rs.Fields("StatisticTypeID").Value
                        .StatTypeCode = rs.Fields("StatisticTypeCode").Value
                        .StatType = rs.Fields("StatisticType").Value
                        If Not IsDBNull(rs.Fields("DataSourceID").Value) Then .SourceID = rs.Fields("DataSourceID").Value
                        If Not IsDBNull(rs.Fields("Citation").Value) Then .Source = rs.Fields("Citation").Value
                        If Not IsDBNull(rs.Fields("CitationURL").Value) Then .SourceURL = rs.Fields("CitationURL").Value
                        If Not IsDBNull(rs.Fields("StdError").Value) Then .StdError = rs.Fields("StdError").Value
                        If Not IsDBNull(rs.Fields("Variance").Value) Then .Variance = rs.Fields("Variance").Value
                        If Not IsDBNull(rs.Fields("LowerCI").Value) Then .LowerCI = rs.Fields("LowerCI").Value
                        If Not IsDBNull(rs.Fields("UpperCI").Value) Then .UpperCI = rs.Fields("UpperCI").Value
                        If Not IsDBNull(rs.Fields("StatStartDate").Value) Then .StatStartDate = rs.Fields("StatStartDate").Value
                        If Not IsDBNull(rs.Fields("StatEndDate").Value) Then .StatEndDate = rs.Fields("StatEndDate").Value
                        If Not IsDBNull(rs.Fields("StatisticRemarks").Value) Then .StatisticRemarks = rs.Fields("StatisticRemarks").Value
                        If Not IsDBNull(rs.Fields("Statistic_md").Value) Then .Statistic_md = rs.Fields("Statistic_md").Value
                    End With 'aStatistic

                    ' For example, label code 12, value 350, source 4 and preferred give
                    ' "12_350_4_true". Rows whose four parts coincide are kept once, as the first
                    ' one read.
                    key = (CStr(aStatistic.Code) & "_" & aStatistic.Value & "_" & CStr(aStatistic.SourceID) & "_" & CStr(aStatistic.IsPreferred)).ToLower
                    If Not pStatistics.Keys.Contains(key) Then pStatistics.Add(key, aStatistic)
                    aStatistic = Nothing

                    .MoveNext()
                Loop
            Finally
                .Close()
            End Try
        End With 'rs
    End Sub 'PopulateStatistics

    ''' <summary>
    ''' The station-type list is read once and reused. A Static local in an instance method belongs
    ''' to the instance, so each ssStation reads STATIONTYPE on its own first lookup.
    ''' </summary>
    Private Function AllStationTypes() As List(Of ssStationType)
        Static sAllStationTypes As List(Of ssStationType) = Nothing
        If sAllStationTypes Is Nothing Then
            Dim rs As Recordset
            rs = DB.DB.OpenRecordset("STATIONTYPE", RecordsetTypeEnum.dbOpenSnapshot) 'Snapshot since we won't be modifying it.
            With rs
                Try
                    sAllStationTypes = New List(Of ssStationType)
                    Do Until .EOF
                        Dim ssStaTyp As New ssStationType
                        ssStaTyp.Code = .Fields("StationTypeCode").Value
                        ssStaTyp.Name = .Fields("StationType").Value
                        sAllStationTypes.Add(ssStaTyp)
                        .MoveNext()
                    Loop
                Finally
                    .Close()
                End Try
            End With
        End If
        Return sAllStationTypes
    End Function

    Private Function GetStationType(ByVal aTypeCode As String) As ssStationType
        ' Compares case-insensitively with both the code and the name, returning the first match
        ' or Nothing.
        For Each lStationType As ssStationType In AllStationTypes()
            If lStationType.Code.ToUpper = aTypeCode.ToUpper OrElse _
               lStationType.Name.ToUpper = aTypeCode.ToUpper Then
                Return lStationType
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same matching as GetStationType, but it returns the code, or "" when no type matches.
    ''' </summary>
    Private Function GetStationTypeCode(ByVal aStationType As String) As String
        For Each lStationType As ssStationType In AllStationTypes()
            If lStationType.Name.ToUpper = aStationType.ToUpper OrElse _
               lStationType.Code.ToUpper = aStationType.ToUpper Then Return lStationType.Code
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Resolves a state by its St abbreviation and falls back to a StateCode match. It returns ""
    ''' when neither is found.
    ''' </summary>
    Private Function GetStateCode(ByVal StateAbbrev As String) As String
        Dim rs As Recordset
        GetStateCode = ""

        rs = DB.DB.OpenRecordset("STATES", RecordsetTypeEnum.dbOpenSnapshot) 'Snapshot since we won't be modifying it.
        With rs
            Try
                Dim DoState As Boolean = False
                .FindFirst("St='" & EscapeQuotes(StateAbbrev) & "'")
                If Not .NoMatch Then
                    DoState = True
                Else
                    .FindFirst("StateCode='" & EscapeQuotes(StateAbbrev) & "'")
                    If Not .NoMatch Then DoState = True
                End If
                If DoState Then
                    GetStateCode = .Fields("StateCode").Value
                    ' A code that starts with "100" loses those three characters, so "10012" is
                    ' returned as "12".
                    If GetStateCode.StartsWith("100") Then GetStateCode = GetStateCode.Substring(3)
                End If
            Finally
                .Close()
            End Try
        End With
    End Function

    'doubles single quotes so a value can be placed inside a quoted SQL literal
    Private Shared Function EscapeQuotes(ByVal aValue As String) As String
        ' For example, Bear's Creek becomes Bear''s Creek. Nothing is returned unchanged.
        If aValue Is Nothing Then Return aValue
        Return aValue.Replace("'", "''")
    End Function

    'this returns the preferred statistic in the preferred station
    Public Function GetPreferredStatistic(ByVal aCode As String) As ssStatistic
        ' Returns the statistic for aCode that is marked preferred. If none is preferred, it
        ' returns the only statistic with that code, or Nothing when there are several or none.
        Dim aKey As String
        Dim MyKey As String = ""
        Dim MyCnt As Integer = 0
        Dim MyVals() As String

        For Each aKey In Statistics.Keys
            MyVals = aKey.Split("_"c)
            ' aCode is compared with the label-code part of each key, so "12" matches
            ' "12_350_4_true". The last part of the key is the lower-case IsPreferred, so "true"
            ' marks the preferred entry.
            If MyVals(0) = aCode Then 'check for preferred
                If aKey.EndsWith("true") Then
                    Return CType(Statistics.ItemByKey(aKey), ssStatistic) 'there is only one of these so we're done
                End If
                MyKey = aKey
                MyCnt += 1
            End If
        Next
        ' For example, keys "12_350_4_false" and "12_410_7_false" give MyCnt 2, so the result is
        ' Nothing.
        If MyCnt = 1 Then
            Return CType(Statistics.ItemByKey(MyKey), ssStatistic)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Positions in the third dimension of NewValues. Edit also relies on these positions matching
    ''' the STATION column order.
    ''' </summary>
    Public Enum ColIndex
        Col0_StaID
        Col1_Agency_cd
        Col2_StationName
        Col3_StationTypeCode
        Col4_IsRegulated
        Col5_PeriodOfRecord
        Col6_Directions
        Col7_StationRemarks
        Col8_Latitude
        Col9_Longitude
        Col10_DistrictCode
        Col11_StateCode
        Col12_CountyCode
        Col13_HUC
        Col14_StateBasin
        Col15_HCDN2009
        Col16_Station_md
    End Enum

    'Use this for searchable lists
    Public Shared Operator =(ByVal aStation1 As ssStation, ByVal aStation2 As ssStation) As Boolean
        ' Two stations are equal when they are the same object or share an ID. aStation1 must not
        ' be Nothing, because its method is called.
        Return aStation1.Equals1(aStation1, aStation2)
    End Operator

    'Use this for searchable lists
    Public Shared Operator <>(ByVal aStation1 As ssStation, ByVal aStation2 As ssStation) As Boolean
        Return Not aStation1.Equals1(aStation1, aStation2)
    End Operator

    'List.Contains
    Public Function Equals1(ByVal x As Object, ByVal y As Object) As Boolean Implements System.Collections.IEqualityComparer.Equals
        'What we want here is the default behavior.
        Return (x.Equals(y) OrElse x.ID = y.ID)
    End Function

    'List.Contains
    Public Function GetHashCode1(ByVal obj As Object) As Integer Implements System.Collections.IEqualityComparer.GetHashCode
        ' Late binding reads ID and converts it to Integer, so the ID must be numeric text; for
        ' example, "01234567" hashes to 1234567. Equal IDs give equal hashes, which is consistent
        ' with Equals1.
        Return obj.ID
    End Function

End Class
