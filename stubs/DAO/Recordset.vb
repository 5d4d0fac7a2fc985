' Stand-in for DAO's Recordset, Fields and Field: the rows of a table or query are read into memory
' on opening; AddNew, Edit, Update and Delete write through to the table the recordset reads.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace DAO
    Public Class Recordset
        Private Const RowIdColumn As String = "DAO_rowid"
        Private pDB As Database
        Private pTable As String 'table written to; Nothing when rows can't be traced back to one
        Private pNames As New List(Of String)
        Private pRows As New List(Of Object())
        Private pRowIds As New List(Of Long)
        Private pDeleted As New List(Of Boolean)
        Private pPos As Integer
        Private pBuffer As Object() 'values of the row being added or edited
        Private pChanged As Boolean()
        Private pAdding As Boolean
        Private pNoMatch As Boolean
        Private pFields As Fields

        Protected Sub New(ByVal aDB As Database, ByVal aSource As String)
            pDB = aDB
            Dim lSql As String = aSource.Trim
            If Not Regex.IsMatch(lSql, "\s") Then
                pTable = lSql.Trim("["c, "]"c)
                lSql = "SELECT * FROM [" & pTable & "]"
            Else
                Dim lMatch As Match = Regex.Match(lSql, "^\s*SELECT\s+\[?(\w+)\]?\.\*", RegexOptions.IgnoreCase)
                If Not lMatch.Success Then lMatch = Regex.Match(lSql, "\bFROM[\s(]+\[?(\w+)\]?", RegexOptions.IgnoreCase)
                If lMatch.Success Then pTable = lMatch.Groups(1).Value
            End If
            ' Each row carries the rowid of its table, so that changes find their row again.
            Dim lLoaded As Boolean = False
            If pTable IsNot Nothing AndAlso Regex.IsMatch(lSql, "^\s*SELECT\s", RegexOptions.IgnoreCase) _
               AndAlso Not Regex.IsMatch(lSql, "^\s*SELECT\s+DISTINCT\s", RegexOptions.IgnoreCase) Then
                Try
                    Load(Regex.Replace(lSql, "^\s*SELECT\s", "SELECT [" & pTable & "].rowid AS " & RowIdColumn & ", ", RegexOptions.IgnoreCase), True)
                    lLoaded = True
                Catch ex As SqliteException
                End Try
            End If
            If Not lLoaded Then
                pTable = Nothing
                Load(lSql, False)
            End If
            pFields = New Fields(Me)
            pPos = NextRow(0)
        End Sub

        Private Sub Load(ByVal aSql As String, ByVal aWithRowId As Boolean)
            pNames.Clear() : pRows.Clear() : pRowIds.Clear() : pDeleted.Clear()
            Dim lFirst As Integer = If(aWithRowId, 1, 0)
            Using lCommand As New SqliteCommand(aSql, pDB.Connection)
                Using lReader As SqliteDataReader = lCommand.ExecuteReader
                    For i As Integer = lFirst To lReader.FieldCount - 1
                        pNames.Add(lReader.GetName(i))
                    Next
                    While lReader.Read
                        Dim lRow(pNames.Count - 1) As Object
                        For i As Integer = 0 To pNames.Count - 1
                            lRow(i) = lReader.GetValue(i + lFirst)
                        Next
                        pRows.Add(lRow)
                        pRowIds.Add(If(aWithRowId AndAlso Not IsDBNull(lReader.GetValue(0)), CLng(lReader.GetValue(0)), -1))
                        pDeleted.Add(False)
                    End While
                End Using
            End Using
        End Sub

        Private Function NextRow(ByVal aFrom As Integer) As Integer
            While aFrom < pRows.Count AndAlso pDeleted(aFrom)
                aFrom += 1
            End While
            Return aFrom
        End Function

        Private Function NoCurrentRecord() As Exception
            Return New InvalidOperationException("No current record.")
        End Function

        Public ReadOnly Property Fields() As Fields
            Get
                Return pFields
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Field
            Get
                If TypeOf Index Is String Then Return pFields(CStr(Index))
                Return pFields(CInt(Index))
            End Get
        End Property

        Public ReadOnly Property EOF() As Boolean
            Get
                Return pPos >= pRows.Count
            End Get
        End Property

        Public ReadOnly Property NoMatch() As Boolean
            Get
                Return pNoMatch
            End Get
        End Property

        ''' <summary>
        ''' RecordCount here counts every row not deleted from the moment the recordset opens. In
        ''' DAO a dynaset or snapshot reports only the records accessed so far, until MoveLast is
        ''' called.
        ''' </summary>
        Public ReadOnly Property RecordCount() As Integer
            Get
                Return pDeleted.FindAll(Function(d) Not d).Count
            End Get
        End Property

        ''' <summary>Position of the current record among the records not deleted, from 0.</summary>
        Public ReadOnly Property AbsolutePosition() As Integer
            Get
                If EOF Then Return -1
                Return pDeleted.GetRange(0, pPos).FindAll(Function(d) Not d).Count
            End Get
        End Property

        ''' <summary>
        ''' MoveFirst and MoveLast work on every recordset here, because the type given on opening
        ''' is ignored. DAO allows only MoveNext on a forward-only recordset.
        ''' </summary>
        Public Sub MoveFirst()
            If RecordCount = 0 Then Throw NoCurrentRecord()
            pPos = NextRow(0)
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw NoCurrentRecord()
            pPos = NextRow(pPos + 1)
        End Sub

        Public Sub MoveLast()
            If RecordCount = 0 Then Throw NoCurrentRecord()
            pPos = pDeleted.LastIndexOf(False)
        End Sub

        ''' <summary>Makes the first record that meets the criteria current; NoMatch tells when none
        ''' does, and the current record is then kept.</summary>
        Public Sub FindFirst(ByVal Criteria As String)
            Find(Criteria, 0, pRows.Count - 1, 1)
        End Sub

        Public Sub FindLast(ByVal Criteria As String)
            Find(Criteria, pRows.Count - 1, 0, -1)
        End Sub

        Private Sub Find(ByVal aCriteria As String, ByVal aFrom As Integer, ByVal aTo As Integer, ByVal aStep As Integer)
            Dim lCriteria As New Criteria(aCriteria)
            pNoMatch = True
            For i As Integer = aFrom To aTo Step aStep
                If Not pDeleted(i) AndAlso lCriteria.Matches(pRows(i), pNames) Then
                    pPos = i
                    pNoMatch = False
                    Exit Sub
                End If
            Next
        End Sub

        Public Sub AddNew()
            StartChange(New Object(pNames.Count - 1) {}, True)
            For i As Integer = 0 To pNames.Count - 1
                pBuffer(i) = DBNull.Value
            Next
        End Sub

        Public Sub Edit()
            If EOF Then Throw NoCurrentRecord()
            StartChange(CType(pRows(pPos).Clone, Object()), False)
        End Sub

        Private Sub StartChange(ByVal aBuffer As Object(), ByVal aAdding As Boolean)
            ' The only check is whether the rows trace back to one table, so a snapshot or
            ' forward-only recordset over a table still takes AddNew and Edit here. DAO refuses
            ' both on those types as read-only.
            If pTable Is Nothing Then Throw New InvalidOperationException("Operation is not supported for this type of object.")
            pBuffer = aBuffer
            pChanged = New Boolean(pNames.Count - 1) {}
            pAdding = aAdding
        End Sub

        ''' <summary>Writes the record begun by AddNew or Edit to the table. A new record goes to the end
        ''' of the recordset and the current record stays as it was.</summary>
        Public Sub Update(Optional ByVal UpdateType As Integer = UpdateTypeEnum.dbUpdateRegular, Optional ByVal Force As Boolean = False)
            If pBuffer Is Nothing Then Throw New InvalidOperationException("Update or CancelUpdate without AddNew or Edit.")
            Dim lTableColumns As List(Of String) = pDB.Columns(pTable)
            Using lCommand As New SqliteCommand(pDB.Connection)
                Dim lNames As New List(Of String)
                For i As Integer = 0 To pNames.Count - 1
                    If pChanged(i) AndAlso lTableColumns.Contains(pNames(i), StringComparer.OrdinalIgnoreCase) Then
                        lCommand.Parameters.AddWithValue("@p" & lNames.Count, pBuffer(i))
                        lNames.Add(pNames(i))
                    End If
                Next
                If pAdding Then
                    If lNames.Count = 0 Then
                        lCommand.CommandText = "INSERT INTO [" & pTable & "] DEFAULT VALUES"
                    Else
                        lCommand.CommandText = "INSERT INTO [" & pTable & "] ([" & String.Join("], [", lNames) & "]) VALUES (" & _
                            String.Join(", ", lNames.Select(Function(n, i) "@p" & i)) & ")"
                    End If
                    lCommand.ExecuteNonQuery()
                    lCommand.CommandText = "SELECT last_insert_rowid()"
                    pRows.Add(pBuffer)
                    pRowIds.Add(CLng(lCommand.ExecuteScalar))
                    pDeleted.Add(False)
                    If pPos = pRows.Count - 1 Then pPos += 1 'an empty recordset stays at its end
                ElseIf lNames.Count > 0 Then
                    lCommand.CommandText = "UPDATE [" & pTable & "] SET " & _
                        String.Join(", ", lNames.Select(Function(n, i) "[" & n & "] = @p" & i)) & " WHERE rowid = @id"
                    lCommand.Parameters.AddWithValue("@id", pRowIds(pPos))
                    lCommand.ExecuteNonQuery()
                    pRows(pPos) = pBuffer
                End If
            End Using
            pBuffer = Nothing
        End Sub

        ''' <summary>Deletes the current record from the table. It stays current, without values, until
        ''' the next move.</summary>
        Public Sub Delete()
            If EOF OrElse pDeleted(pPos) Then Throw NoCurrentRecord()
            If pTable Is Nothing Then Throw New InvalidOperationException("Operation is not supported for this type of object.")
            Using lCommand As New SqliteCommand("DELETE FROM [" & pTable & "] WHERE rowid = @id", pDB.Connection)
                lCommand.Parameters.AddWithValue("@id", pRowIds(pPos))
                lCommand.ExecuteNonQuery()
            End Using
            pDeleted(pPos) = True
        End Sub

        Public Sub Close()
            ' After Close the recordset stays usable as an empty one: EOF is true, RecordCount is
            ' 0 and the field names are kept. DAO raises an error on any use of a closed
            ' recordset.
            pRows.Clear() : pRowIds.Clear() : pDeleted.Clear()
            pBuffer = Nothing
            pPos = 0
        End Sub

        Friend ReadOnly Property Names() As List(Of String)
            Get
                Return pNames
            End Get
        End Property

        Friend Property Value(ByVal aIndex As Integer) As Object
            Get
                If pBuffer IsNot Nothing Then Return pBuffer(aIndex)
                If EOF OrElse pDeleted(pPos) Then Throw NoCurrentRecord()
                Return pRows(pPos)(aIndex)
            End Get
            Set(ByVal aValue As Object)
                If pBuffer Is Nothing Then Throw New InvalidOperationException("Update or CancelUpdate without AddNew or Edit.")
                pBuffer(aIndex) = If(aValue, DBNull.Value)
                pChanged(aIndex) = True
            End Set
        End Property
    End Class

    Public Class Fields
        Implements IEnumerable
        Private pRecordset As Recordset

        Friend Sub New(ByVal aRecordset As Recordset)
            pRecordset = aRecordset
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return pRecordset.Names.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Field
            Get
                If Index < 0 OrElse Index >= Count Then Throw New IndexOutOfRangeException("Item not found in this collection.")
                Return New Field(pRecordset, Index)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Name As String) As Field
            Get
                Dim lIndex As Integer = pRecordset.Names.FindIndex(Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
                If lIndex < 0 Then Throw New IndexOutOfRangeException("Item '" & Name & "' not found in this collection.")
                Return New Field(pRecordset, lIndex)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).GetEnumerator
        End Function
    End Class

    Public Class Field
        Private pRecordset As Recordset
        Private pIndex As Integer

        Friend Sub New(ByVal aRecordset As Recordset, ByVal aIndex As Integer)
            pRecordset = aRecordset
            pIndex = aIndex
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return pRecordset.Names(pIndex)
            End Get
        End Property

        Public Property Value() As Object
            Get
                Return pRecordset.Value(pIndex)
            End Get
            Set(ByVal aValue As Object)
                pRecordset.Value(pIndex) = aValue
            End Set
        End Property
    End Class

    ''' <summary>The criteria FindFirst and FindLast take: comparisons of a field with a literal
    ''' ('text', a number, True or False) joined by AND. Text compares without regard to case, and
    ''' a number with text that holds a number compares as numbers.</summary>
    Friend Class Criteria
        Private Shared ReadOnly pTerm As New Regex("\G\s*\[?(?:\w+\]?\.\[?)?(\w+)\]?\s*(<=|>=|<>|=|<|>)\s*('(?:[^']|'')*'|[-+]?[\d.]+(?:[eE][-+]?\d+)?|True|False)\s*(AND\b|$)", RegexOptions.IgnoreCase)
        Private pFields As New List(Of String)
        Private pOperators As New List(Of String)
        Private pValues As New List(Of Object)

        Friend Sub New(ByVal aCriteria As String)
            Dim lPos As Integer = 0
            Do
                Dim lMatch As Match = pTerm.Match(aCriteria, lPos)
                If Not lMatch.Success Then Throw New ArgumentException("Syntax error in criteria: " & aCriteria)
                pFields.Add(lMatch.Groups(1).Value)
                pOperators.Add(lMatch.Groups(2).Value)
                Dim lLiteral As String = lMatch.Groups(3).Value
                If lLiteral.StartsWith("'") Then
                    pValues.Add(lLiteral.Substring(1, lLiteral.Length - 2).Replace("''", "'"))
                ElseIf lLiteral.ToUpper = "TRUE" OrElse lLiteral.ToUpper = "FALSE" Then
                    pValues.Add(lLiteral.ToUpper = "TRUE")
                Else
                    pValues.Add(Double.Parse(lLiteral, Globalization.CultureInfo.InvariantCulture))
                End If
                lPos = lMatch.Index + lMatch.Length
            Loop While lPos < aCriteria.Length
        End Sub

        Friend Function Matches(ByVal aRow As Object(), ByVal aNames As List(Of String)) As Boolean
            For t As Integer = 0 To pFields.Count - 1
                Dim lField As String = pFields(t)
                Dim lIndex As Integer = aNames.FindIndex(Function(n) String.Equals(n, lField, StringComparison.OrdinalIgnoreCase))
                If lIndex < 0 Then Throw New ArgumentException("Unknown field in criteria: " & lField)
                Dim lValue As Object = aRow(lIndex)
                If IsDBNull(lValue) OrElse lValue Is Nothing Then Return False
                Dim lCompare As Integer
                Dim lLeft, lRight As Double
                If TypeOf pValues(t) Is Boolean Then
                    lCompare = CBool(lValue).CompareTo(CBool(pValues(t)))
                ElseIf Double.TryParse(CStr(lValue), lLeft) AndAlso Double.TryParse(CStr(pValues(t)), lRight) Then
                    lCompare = lLeft.CompareTo(lRight)
                Else
                    lCompare = String.Compare(CStr(lValue), CStr(pValues(t)), StringComparison.OrdinalIgnoreCase)
                End If
                Dim lMet As Boolean
                Select Case pOperators(t)
                    Case "=" : lMet = lCompare = 0
                    Case "<>" : lMet = lCompare <> 0
                    Case "<" : lMet = lCompare < 0
                    Case ">" : lMet = lCompare > 0
                    Case "<=" : lMet = lCompare <= 0
                    Case ">=" : lMet = lCompare >= 0
                End Select
                If Not lMet Then Return False
            Next
            Return True
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Interop.Access.Dao
    ''' <summary>The recordset under the namespace of the Access interop library. Database.OpenRecordset
    ''' makes every recordset of this class, so code importing either namespace holds the same object.</summary>
    Public Class Recordset
        Inherits Global.DAO.Recordset

        Friend Sub New(ByVal aDB As Global.DAO.Database, ByVal aSource As String)
            MyBase.New(aDB, aSource)
        End Sub
    End Class
End Namespace
