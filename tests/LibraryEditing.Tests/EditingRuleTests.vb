Imports libStreamstatsDB
Imports Xunit

''' <summary>The rules the editing calls rest on: where they look for a free ID, what they refuse as a
''' duplicate (with messages suppressed) and the covariance matrix sizes PopulateMatrix accepts.</summary>
Public Class EditingRuleTests
    <Fact>
    Public Sub FreeIdsOfParametersEquationsAndBasins()
        ' Each case works on its own fresh copy of the sample, and Rows reads the file back
        ' directly.
        Dim lFile As String = NewCopy()
        Dim lDB As nssDatabase = Open(lFile)
        Dim lRegion As nssRegion = Region(lDB, "Piedmont")
        ' ParmID: above the last record's, or 1 in an empty table
        Dim lParm As New nssParameter
        Assert.True(lParm.Add(lRegion, "RI2", "", "", ""))
        ' 106 is one above the last ParmID. After the table is emptied, numbering starts at 1,
        ' with the region's ID 1, label 43 and a blank range.
        Assert.Equal(106, lParm.ID)
        DeleteRows(lDB, "Parameters")
        Assert.True(lParm.Add(lRegion, "RI2", "", "", ""))
        Assert.Equal({"1|1|43|2-Year 2-Hour Rainfall|||"}, Rows(lFile, "SELECT * FROM Parameters"))
        ' DepVarID: the first free one from 1 for return periods, from 10001 for other statistics
        Dim lDepVar As New nssDepVar
        ' PK5 takes 26, the first free ID from 1. M7D2Y and M7D10Y take 10001 and 10002, then PK25
        ' takes 27 because 26 is now used.
        Assert.Equal(26, lDepVar.Add(True, lRegion, "PK5"))
        Assert.Equal(10001, lDepVar.Add(False, lRegion, "M7D2Y"))
        Assert.Equal(10002, lDepVar.Add(False, lRegion, "M7D10Y"))
        Assert.Equal(27, lDepVar.Add(True, lRegion, "PK25"))
        ' StateBasinCode: from the state's basin count up to the first code not taken (1, 2, 5 give 3, 4, 6)
        Dim lBasin As New ssStateBasin With {.DB = lDB}
        ' Where codes 1, 2 and 5 exist, three adds fill 3, 4 and 6. Westland's only code, 1, is
        ' untouched.
        For Each lName As String In {"A", "B", "C"}
            lBasin.Add(lName)
        Next
        Assert.Equal({"1", "2", "3", "4", "5", "6"}, Rows(lFile, "SELECT StateBasinCode FROM STATEBASIN WHERE StateCode='01' ORDER BY StateBasinCode"))
        Assert.Equal({"1"}, Rows(lFile, "SELECT StateBasinCode FROM STATEBASIN WHERE StateCode='02'"))
    End Sub

    ''' <summary>DataSourceID: from the row count up to the first ID not taken.</summary>
    <Theory>
    <InlineData(0, 6)>
    <InlineData(4, 4)>
    <InlineData(2, 6)>
    Public Sub SourceIdsStartAtTheRowCount(ByVal aDeleted As Integer, ByVal aExpected As Integer)
        Dim lFile As String = NewCopy()
        Dim lDB As nssDatabase = Open(lFile)
        ' With five rows holding IDs 1 to 5, the search starts at 5, which is taken, so the result
        ' is 6. Deleting 4 leaves four rows and 4 free. Deleting 2 leaves four rows with 4 and 5
        ' taken, so 6. An empty table gives 1.
        DeleteRows(lDB, "SELECT * FROM DATASOURCE WHERE DataSourceID=" & aDeleted)
        Assert.Equal(aExpected, New ssSource With {.DB = lDB}.Add("New", ""))
        Assert.Equal({aExpected & "|New|"}, Rows(lFile, "SELECT * FROM DATASOURCE WHERE Citation='New'"))
        DeleteRows(lDB, "DATASOURCE")
        Assert.Equal(1, New ssSource With {.DB = lDB}.Add("New", ""))
    End Sub

    <Theory>
    <InlineData("Parameters", "PRECIP", "There is already a parameter in Piedmont with the name PRECIP.")>
    <InlineData("Parameters", "NOSUCH", "Parameter NOSUCH not found on the STATLABEL table.")>
    <InlineData("DepVars", "PK10", "'PK10' already exists for Piedmont.")>
    <InlineData("DepVars", "NOSUCH", "'NOSUCH' not found as an available statistic to be a Dependant Variable.")>
    <InlineData("STATION", "01020000", "There is already a station in Eastland with the code 01020000.")>
    <InlineData("STATION", "Birch Run at Bellton", "There is already a station in Eastland with the name Birch Run at Bellton.")>
    Public Sub DuplicatesAreRefused(ByVal aTable As String, ByVal aName As String, ByVal aMessage As String)
        Dim lFile As String = NewCopy()
        Dim lDB As nssDatabase = Open(lFile)
        Dim lRegion As nssRegion = Region(lDB, "Piedmont")
        Dim lRows() As String = Rows(lFile, "SELECT * FROM " & aTable)
        ' LogCount marks where the message log stands, so only messages raised by this add are
        ' searched.
        Dim lFrom As Integer = LogCount
        Select Case aTable
            Case "Parameters" : Assert.False(New nssParameter().Add(lRegion, aName, "1", "2", "2"))
            Case "DepVars" : Assert.Equal(-1, New nssDepVar().Add(True, lRegion, aName, "40"))
            Case "STATION"
                ' The last index holds 17 station fields, with 0 the code and 2 the name. First
                ' index 2 holds the new values.
                Dim lValues(2, 0, 16) As String
                ' The code case pairs a code already used with a new name, and the name case pairs
                ' an unused code with a name already used.
                lValues(2, 0, 0) = If(aName.StartsWith("0"), aName, "01090000")
                lValues(2, 0, 2) = If(aName.StartsWith("0"), "Another name", aName)
                Dim lStation As New ssStation With {.DB = lDB, .State = lDB.State}
                lStation.Add(lValues, 0)
                ' A refused station comes back named "bad" and gets no StationState row.
                Assert.Equal("bad", lStation.Name)
                Assert.Empty(Rows(lFile, "SELECT * FROM StationState WHERE StaID='01090000'"))
        End Select
        Assert.True(Suppressed(aMessage, lFrom), aMessage)
        ' The refused add must leave the whole table as it was.
        Assert.Equal(lRows, Rows(lFile, "SELECT * FROM " & aTable))
    End Sub

    <Theory>
    <InlineData(5, 3, "Number of rows of covariance matrix in the database are 2, expected 3")>
    <InlineData(1, 3, "Number of columns of covariance matrix in the database are 2, expected 3")>
    <InlineData(1, 0, "The dimensions of the covariance matrix XiVector are missing.")>
    <InlineData(0, 3, "Cannot read covariance matrix" & vbCr & "DB not set.")>
    <InlineData(8, 2, "")>
    Public Sub PopulateMatrixChecksTheStoredSize(ByVal aDepVarID As Integer, ByVal aTerms As Integer, ByVal aMessage As String)
        Dim lDB As nssDatabase = Open(NewCopy())
        ' DepVar 1 stores a 3×3 matrix, so dropping its cell (3, 3) leaves a column short. DepVar
        ' 5 stores a 2×2 matrix, a row short for three terms.
        If aMessage.Contains("columns") Then DeleteRows(lDB, "SELECT * FROM Covariance WHERE DepVarID=1 AND Row=3 AND Col=3")
        Dim lDepVar As New nssDepVar With {.ID = aDepVarID}
        ' ID 0 gets no database, which is the DB-not-set case.
        If aDepVarID > 0 Then lDepVar.DB = lDB
        For i As Integer = 1 To aTerms
            lDepVar.XiVector.Add("x" & i)
        Next
        If aMessage.Length > 0 Then
            Assert.Equal(aMessage, Assert.Throws(Of ApplicationException)(Function() lDepVar.PopulateMatrix).Message)
        Else
            ' No stored matrix: every cell stays empty
            Dim lMatrix(,) As String = lDepVar.PopulateMatrix
            ' Two terms give upper bounds of 2 and 2: indexes run from 1, and row and column 0 are
            ' unused.
            Assert.Equal({2, 2}, {lMatrix.GetUpperBound(0), lMatrix.GetUpperBound(1)})
            Assert.All(lMatrix.Cast(Of String), Sub(c) Assert.Null(c))
        End If
    End Sub
End Class
