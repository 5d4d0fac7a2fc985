' Stand-in for DAO's engine and database objects: a database is a SQLite file opened through Mono.Data.Sqlite.
Imports Mono.Data.Sqlite

Namespace DAO
    Public Enum RecordsetTypeEnum
        dbOpenDynaset = 2
        dbOpenSnapshot = 4
        dbOpenForwardOnly = 8
    End Enum

    Public Enum UpdateTypeEnum
        dbUpdateRegular = 1
    End Enum

    Public Class DBEngine
        ''' <summary>Opens an existing database file; a missing file raises, as DAO does.</summary>
        Public Function OpenDatabase(ByVal Name As String) As Database
            Return New Database(Name)
        End Function
    End Class

    Public Class DBEngineClass
        Inherits DBEngine
    End Class

    Public Class Database
        Friend Connection As SqliteConnection
        Private pColumns As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(ByVal aName As String)
            ' SQLite gets the path as given, so a Windows-style path is turned into this system's form.
            Dim lPath As String = aName.Replace("\"c, IO.Path.DirectorySeparatorChar)
            If Not IO.File.Exists(lPath) Then Throw New IO.FileNotFoundException("Could not find file '" & aName & "'.", aName)
            Dim lBuilder As New SqliteConnectionStringBuilder
            lBuilder.DataSource = lPath
            lBuilder.Version = 3
            Connection = New SqliteConnection(lBuilder.ToString)
            Connection.Open()
        End Sub

        ''' <summary>Opens a table by name, or the rows of a SELECT statement. The type and options are
        ''' accepted as DAO takes them; every recordset can be moved through and searched.</summary>
        Public Function OpenRecordset(ByVal Name As String, Optional ByVal Type As Object = Nothing, Optional ByVal Options As Object = Nothing) As Recordset
            Return New Microsoft.Office.Interop.Access.Dao.Recordset(Me, Name)
        End Function

        ''' <summary>The column names of a table, in order.</summary>
        Friend Function Columns(ByVal aTable As String) As List(Of String)
            Dim lColumns As List(Of String) = Nothing
            If Not pColumns.TryGetValue(aTable, lColumns) Then
                lColumns = New List(Of String)
                Using lCommand As New SqliteCommand("PRAGMA table_info([" & aTable & "])", Connection)
                    Using lReader As SqliteDataReader = lCommand.ExecuteReader
                        While lReader.Read
                            lColumns.Add(CStr(lReader("name")))
                        End While
                    End Using
                End Using
                pColumns.Add(aTable, lColumns)
            End If
            Return lColumns
        End Function
    End Class
End Namespace
