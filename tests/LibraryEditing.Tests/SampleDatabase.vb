Imports System.IO
Imports libStreamstatsDB

''' <summary>Fresh copies of the sample database the build puts beside the tests, opened as a caller
''' opens them, and the rows of a table read back as text.</summary>
Friend Module SampleDatabase
    Private ReadOnly pLog As New Concurrent.ConcurrentQueue(Of String)

    Private Class LogListener
        Inherits TraceListener
        Public Overrides Sub Write(ByVal aMessage As String)
        End Sub
        Public Overrides Sub WriteLine(ByVal aMessage As String)
            pLog.Enqueue(aMessage)
        End Sub
    End Class

    Sub New()
        Trace.Listeners.Add(New LogListener)
    End Sub

    ''' <summary>A copy of the sample database in a new folder; messages are suppressed.</summary>
    Function NewCopy() As String
        ssMessageBox("SUPPRESSMESSAGES")
        Dim lFile As String = Path.Combine(NewTempDir(), "NSSv6.mdb")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NSSv6.mdb"), lFile)
        Return lFile
    End Function

    ''' <summary>The database opened anew, with the state worked on set.</summary>
    Function Open(ByVal aFile As String, Optional ByVal aState As String = "01") As nssDatabase
        Dim lDB As New nssDatabase
        lDB.FileName = aFile
        lDB.State = lDB.States.ItemByKey(aState)
        Return lDB
    End Function

    Function Region(ByVal aDB As nssDatabase, ByVal aName As String) As nssRegion
        Return aDB.State.Regions.ItemByKey(aName)
    End Function

    ''' <summary>Each row of a query through a fresh database, its values joined by "|".</summary>
    Function Rows(ByVal aFile As String, ByVal aSql As String) As String()
        Dim lRows As New List(Of String)
        Dim rs As DAO.Recordset = Open(aFile).DB.OpenRecordset(aSql)
        Do Until rs.EOF
            lRows.Add(String.Join("|", rs.Fields.Cast(Of DAO.Field).Select(Function(f) f.Value.ToString)))
            rs.MoveNext()
        Loop
        Return lRows.ToArray
    End Function

    ''' <summary>Deletes the rows of a query through the library's recordsets.</summary>
    Sub DeleteRows(ByVal aDB As nssDatabase, ByVal aSql As String)
        Dim rs As DAO.Recordset = aDB.DB.OpenRecordset(aSql)
        Do Until rs.EOF
            rs.Delete()
            rs.MoveNext()
        Loop
    End Sub

    ''' <summary>Whether a message was suppressed since the log held aFrom entries.</summary>
    Function Suppressed(ByVal aMessage As String, ByVal aFrom As Integer) As Boolean
        Return pLog.Skip(aFrom).Any(Function(l) l.Contains("Suppressed message: " & aMessage))
    End Function

    ReadOnly Property LogCount() As Integer
        Get
            Return pLog.Count
        End Get
    End Property
End Module
