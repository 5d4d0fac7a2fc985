' Maps one row of the DATASOURCE table, a citation with its URL, identified by ID. Add finds or
' inserts a row for a citation and returns its DataSourceID. Edit and Delete act on the row whose
' DataSourceID matches this object's ID, so ID must be set first. Each method opens its own
' dynaset on DB.DB and closes it in Finally. Each change is logged and passed to RecordValues
' before it is committed.
Imports MapWinUtility

Public Class ssSource
    Public DB As nssDatabase
    Private pName As String = "Not Assigned"
    Private pURL As String = "Not Assigned"
    Private pID As Integer

    Public Property Name() As String
        Get
            Return pName
        End Get
        Set(ByVal aName As String)
            pName = aName
        End Set
    End Property

    Public Property URL() As String
        Get
            Return pURL
        End Get
        Set(ByVal aURL As String)
            pURL = aURL
        End Set
    End Property

    ''' <summary>
    ''' Stored as Integer but read and written as String, so a value that is not numeric fails on
    ''' set.
    ''' </summary>
    Public Property ID() As String
        Get
            Return pID
        End Get
        Set(ByVal value As String)
            pID = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves this object's Name, URL and ID unchanged; only the returned ID identifies the row.
    ''' </summary>
    Public Function Add(ByVal Citation As String, ByVal CitationURL As String) As Integer
        Dim lDatasourceRS As dao.Recordset
        Dim lMatchString As String = "SELECT * FROM DATASOURCE ORDER BY DataSourceID"
        lDatasourceRS = DB.DB.OpenRecordset(lMatchString, dao.RecordsetTypeEnum.dbOpenDynaset, )

        With lDatasourceRS
            Dim i As Integer
            Dim lNewID As String
            Try
                If .RecordCount > 0 Then
                    ' An exact Citation match returns the existing ID, and Finally still closes
                    ' the recordset.
                    While Not .EOF
                        If Citation = lDatasourceRS.Fields("Citation").Value Then
                            'Match
                            Return .Fields("DataSourceID").Value
                        End If
                        .MoveNext()
                    End While
                    'no match, create new
                    lNewID = .RecordCount
                    ' After the full scan, RecordCount holds every row. Candidate IDs start at
                    ' that count and rise by one until FindLast finds no row with that ID. For
                    ' example, rows 1, 2, 3, 5 and 6 try 5, then 6, then take 7; an empty table
                    ' gets 1.
                    .FindLast("DataSourceID='" & lNewID & "'")
                    Do Until .NoMatch
                        i += 1
                        lNewID = lDatasourceRS.RecordCount + i
                        .FindLast("DataSourceID='" & lNewID & "'")
                    Loop
                Else
                    lNewID = 1
                End If

                ' The new row is logged and passed to RecordValues before Update commits it.
                .AddNew()
                .Fields("DataSourceID").Value = lNewID
                .Fields("Citation").Value = Citation
                .Fields("CitationURL").Value = CitationURL
                Logger.Dbg("Add:")
                RecordValues(lDatasourceRS)
                .Update()
                Return lNewID
            Finally
                .Close()
            End Try
        End With
    End Function

    Public Sub Edit(ByVal Citation As String, ByVal CitationURL As String)
        Dim lDataSourceRS As dao.Recordset
        lDataSourceRS = DB.DB.OpenRecordset("DATASOURCE", dao.RecordsetTypeEnum.dbOpenDynaset)
        With lDataSourceRS
            Try
                ' If no row matches, nothing changes and no message is shown.
                .FindFirst("DataSourceID='" & ID & "'")
                If Not .NoMatch Then
                    .Edit()
                    .Fields("Citation").Value = Citation
                    .Fields("CitationURL").Value = CitationURL
                    Logger.Dbg("Edit:")
                    RecordValues(lDataSourceRS)
                    .Update()
                End If
            Finally
                .Close()
            End Try
        End With
    End Sub

    Public Sub Delete()
        Dim lDataSourceRS As dao.Recordset
        lDataSourceRS = DB.DB.OpenRecordset("DATASOURCE", dao.RecordsetTypeEnum.dbOpenDynaset)
        With lDataSourceRS
            Try
                .FindFirst("DataSourceID='" & ID & "'")
                If Not .NoMatch Then
                    ' Values are recorded before Delete, while the row is still the current
                    ' record.
                    Logger.Dbg("Delete:")
                    RecordValues(lDataSourceRS)

                    .Delete()

                End If
            Finally
                .Close()
            End Try
        End With
    End Sub

End Class
