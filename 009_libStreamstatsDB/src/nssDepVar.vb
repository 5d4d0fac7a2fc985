' Reads and writes one dependent-variable row of the DepVars table, and its covariance matrix in
' the Covariance table, through DAO recordsets. Add resolves a statistic name to a label ID, picks
' the first free DepVarID and stores only the arguments that are numeric. Edit updates the row
' that matches ID. Delete calls ClearOldMatrix first, so the matrix rows are removed before the
' DepVars row. PopulateMatrix and AddMatrix exchange the matrix as a 1-based string array whose
' size is XiVector.Count, and GetNumericInterval reduces a name to the number it contains.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports MapWinUtility
Imports atcUtility
Public Class nssDepVar

    Public Name As String = "Not Assigned"
    Public AliasName As String
    Public ID As Integer
    ''' <summary>
    ''' Edit, PopulateMatrix and ClearOldMatrix use this database. Add, Delete and AddMatrix go
    ''' through a region's database instead, so Delete needs both this field and Region to be set.
    ''' </summary>
    Public DB As nssDatabase
    Public Region As nssRegion
    Public Abbrev As String
    Public BCF As Double
    Public tDist As Double
    Public Variance As Double
    Public Stations As Double
    Public CoeffDet As Double 'R-Squared
    Public StdErr As Double
    Public EstErr As Double
    Public PreErr As Double
    Public StdErrPlus As Double
    Public EquivYears As Double
    Public Constant As Double
    Public MAD As Double
    Public ExpDA As Double
    Public IsNew As Boolean
    Public Units As nssUnits
    Public Equation As String
    ''' <summary>
    ''' PopulateMatrix expects the stored covariance matrix for ID to have this count as its
    ''' dimension.
    ''' </summary>
    Public XiVector As New atcCollection()
    Public XiVectorText As String

    Public PercentCorrect As Double
    Public OrderIndex As Int16

    ''' <summary>
    ''' Inserts a DepVars row for Region and the statistic Name and returns the new DepVarID. It
    ''' returns -1 after a message when the name has no label ID or the region already has a row for
    ''' it. The arguments and the local ID hide the fields of the same names, so this object is left
    ''' unchanged, including its ID. Numeric arguments arrive as strings and are stored only when
    ''' IsNumeric accepts them, so an empty string leaves that column unset.
    ''' </summary>
    Function Add(ByRef IsReturn As Boolean, _
                 ByVal Region As nssRegion, _
                 ByVal Name As String, _
                 Optional ByVal StdErr As String = "", _
                 Optional ByVal EstErr As String = "", _
                 Optional ByVal PreErr As String = "", _
                 Optional ByVal eqyrs As String = "", _
                 Optional ByVal Constant As String = "", _
                 Optional ByVal BCF As String = "", _
                 Optional ByVal tDist As String = "", _
                 Optional ByVal Variance As String = "", _
                 Optional ByVal ExpDA As String = "", _
                 Optional ByVal Equation As String = "", _
                 Optional ByVal XiVectorText As String = "", _
                 Optional ByVal OrderIndex As String = "", _
                 Optional ByVal PercentCorrect As String = "") As Integer
        Dim newID As Integer, ID As Integer
        Dim DepVars As dao.Recordset
        Dim statID As Integer

        ' The lfStatList lookup uses Name itself. When no Stat matches, Name becomes "unknown",
        ' which then goes to GetLabelID like any other name.
        If Name = "find" Then
            'a Name of 'find' indicates the need to find the right statistic given just this partial name from the shapefile
            Dim StatList As dao.Recordset
            StatList = Region.DB.DB.OpenRecordset("lfStatList", dao.RecordsetTypeEnum.dbOpenDynaset)
            Try
                StatList.FindFirst("Stat='" & Name & "'")
                If StatList.NoMatch Then
                    'No match, a poorly formed statistic, maybe zero based
                    Name = "unknown"
                Else
                    'Found matching statistic
                    Name = StatList.Fields("Stat").Value
                End If
            Finally
                StatList.Close()
            End Try
        End If
        ' A negative label ID counts as not found here; zero is accepted.
        statID = GetLabelID(Name, Region.DB)

        If statID >= 0 Then
            'find statLabelID from nss database from the specified dependent variable string
            DepVars = Region.DB.DB.OpenRecordset("DepVars", dao.RecordsetTypeEnum.dbOpenDynaset)
            Try
                ' Only one row is allowed per region and statistic, so a match here is a duplicate
                ' and nothing is written.
                DepVars.FindFirst("RegionID=" & Region.ID & " AND StatisticLabelID=" & statID)
                If DepVars.NoMatch = True Then
                    'Dependent Variable not found; safe to add new record.
                    If IsReturn = True Then
                        ID = 1
                    Else
                        ID = 10001
                    End If
                    DepVars.FindFirst("DepVarID=" & ID)
                    Do Until DepVars.NoMatch = True
                        ID = DepVars.Fields("DepVarID").Value + 1
                        DepVars.FindFirst("DepVarID=" & ID)
                    Loop
                    DepVars.AddNew()
                    DepVars.Fields("DepVarID").Value = ID
                    DepVars.Fields("Regionid").Value = Region.ID
                    DepVars.Fields("StatisticLabelID").Value = statID

                    If IsNumeric(StdErr) Then : DepVars.Fields("StdErr").Value = StdErr : End If
                    If IsNumeric(EstErr) Then : DepVars.Fields("EstErr").Value = EstErr : End If
                    If IsNumeric(PreErr) Then : DepVars.Fields("PreErr").Value = PreErr : End If
                    If IsNumeric(eqyrs) Then : DepVars.Fields("EquivYears").Value = eqyrs : End If
                    If IsNumeric(Constant) Then : DepVars.Fields("Constant").Value = Constant : End If
                    If IsNumeric(BCF) Then : DepVars.Fields("BCF").Value = BCF : End If
                    If IsNumeric(tDist) Then : DepVars.Fields("t").Value = tDist : End If
                    If IsNumeric(Variance) Then : DepVars.Fields("Variance").Value = Variance : End If
                    If IsNumeric(ExpDA) Then : DepVars.Fields("ExpDA").Value = ExpDA : End If

                    ' Equation and XiVector are written whatever their value, empty strings
                    ' included, unlike the numeric columns above.
                    DepVars.Fields("Equation").Value = Equation
                    DepVars.Fields("XiVector").Value = XiVectorText

                    If IsNumeric(OrderIndex) Then : DepVars.Fields("OrderIndex").Value = OrderIndex : End If
                    Dim dblPercentCorrect As Double
                    ' PercentCorrect must parse and fall between 0 and 100. A value of "105" or
                    ' "abc" leaves the column unset and shows no message.
                    If Double.TryParse(PercentCorrect, dblPercentCorrect) Then
                        If dblPercentCorrect >= 0 AndAlso dblPercentCorrect <= 100 Then DepVars.Fields("PercentCorrect").Value = dblPercentCorrect
                    End If

                    Logger.Dbg("Add:")
                    RecordValues(DepVars)
                    DepVars.Update()
                    newID = ID
                Else
                    ssMessageBox("'" & Name & "' already exists for " & Region.Name & "." & vbCrLf & "No entry was made.", vbOKOnly, "NSS")
                    newID = -1
                End If
            Finally
                DepVars.Close()
            End Try

        Else
            ssMessageBox("'" & Name & "' not found as an available statistic to be a Dependant Variable." & vbCrLf & _
                "Add the new statistic using the Statistic Management tab in the StreamStatsDB program." & vbCrLf &
                "." & vbCrLf & _
                "No entry was made.", vbOKOnly, "NSS")
            newID = -1
        End If

        Return newID
    End Function

    ''' <summary>
    ''' Removes this object's covariance rows through DB, then its DepVars row through Region.DB.
    ''' The matrix rows are removed even when no DepVars row has this ID.
    ''' </summary>
    Sub Delete()
        ClearOldMatrix()

        Dim DepVars As dao.Recordset
        DepVars = Region.DB.DB.OpenRecordset("DepVars", dao.RecordsetTypeEnum.dbOpenDynaset)
        Try
            DepVars.FindFirst("DepVarID=" & ID)
            If DepVars.NoMatch = False Then
                Logger.Dbg("Delete:")
                RecordValues(DepVars)
                DepVars.Delete()
            End If
        Finally
            DepVars.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Updates the row with this object's ID, and nothing happens if no row has that ID. Name is
    ''' resolved again to a label ID; a Name missing from STATLABEL shows a message and changes
    ''' nothing.
    ''' </summary>
    Sub Edit(ByVal Name As String, _
             Optional ByVal StdErr As String = "", _
             Optional ByVal EstErr As String = "", _
             Optional ByVal PreErr As String = "", _
             Optional ByVal eqyrs As String = "", _
             Optional ByVal Constant As String = "", _
             Optional ByVal BCF As String = "", _
             Optional ByVal tDist As String = "", _
             Optional ByVal Variance As String = "", _
             Optional ByVal ExpDA As String = "", _
             Optional ByVal Equation As String = "", _
             Optional ByVal XiVectorText As String = "", _
             Optional ByVal OrderIndex As String = "", _
             Optional ByVal PercentCorrect As String = "")
        Dim DepVars As dao.Recordset
        DepVars = DB.DB.OpenRecordset("DepVars", dao.RecordsetTypeEnum.dbOpenDynaset)
        Try
            DepVars.MoveLast()
            DepVars.FindFirst("DepVarID=" & ID)
            Dim statID As Integer = GetLabelID(Name, DB)
            If statID < 0 Then
                ssMessageBox("'" & Name & "' not found as an available statistic to be a Dependant Variable." & vbCrLf & _
                    "No change was made.", vbOKOnly, "NSS")
            ElseIf DepVars.NoMatch = False Then
                DepVars.Edit()
                DepVars.Fields("DepVarID").Value = ID
                ' DepVars is opened on DB, but the row gets Region.ID, so Edit also moves the row
                ' to the object's current region.
                DepVars.Fields("Regionid").Value = Region.ID
                DepVars.Fields("StatisticLabelID").Value = statID

                If IsNumeric(StdErr) Then : DepVars.Fields("StdErr").Value = StdErr : End If
                If IsNumeric(EstErr) Then : DepVars.Fields("EstErr").Value = EstErr : End If
                If IsNumeric(PreErr) Then : DepVars.Fields("PreErr").Value = PreErr : End If
                If IsNumeric(eqyrs) Then : DepVars.Fields("EquivYears").Value = eqyrs : End If
                If IsNumeric(Constant) Then : DepVars.Fields("Constant").Value = Constant : End If
                If IsNumeric(BCF) Then : DepVars.Fields("BCF").Value = BCF : End If
                If IsNumeric(tDist) Then : DepVars.Fields("t").Value = tDist : End If
                If IsNumeric(Variance) Then : DepVars.Fields("Variance").Value = Variance : End If
                If IsNumeric(ExpDA) Then : DepVars.Fields("ExpDA").Value = ExpDA : End If

                DepVars.Fields("Equation").Value = Equation
                DepVars.Fields("XiVector").Value = XiVectorText

                If IsNumeric(OrderIndex) Then : DepVars.Fields("OrderIndex").Value = OrderIndex : End If
                Dim dblPercentCorrect As Double
                If Double.TryParse(PercentCorrect, dblPercentCorrect) Then
                    If dblPercentCorrect >= 0 AndAlso dblPercentCorrect <= 100 Then DepVars.Fields("PercentCorrect").Value = dblPercentCorrect
                End If

                Logger.Dbg("Edit:")
                RecordValues(DepVars)
                DepVars.Update()
            End If
        Finally
            DepVars.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the covariance matrix of ID as a String array indexed (row, col) from 1 to
    ''' XiVector.Count. Index 0 of each dimension stays unused, and cells whose Value is null stay
    ''' Nothing. The function declares no return type, so callers receive the array as Object. It
    ''' throws when DB is unset or XiVector is empty.
    ''' </summary>
    Function PopulateMatrix()
        If DB Is Nothing Then
            Throw New ApplicationException("Cannot read covariance matrix" & vbCr & "DB not set.")
        End If

        Dim i As Integer
        Dim j As Integer
        Dim num As Integer = XiVector.Count

        If num > 0 Then
            Dim CovMat(num, num) As String 'CovMat(row,col)
            Dim strQuery As String = "SELECT * FROM [Covariance] WHERE DepVarID=" & ID & " ORDER BY Row, Col;"
            Dim Covariance As dao.Recordset = DB.DB.OpenRecordset(strQuery)
            Try
                ' Rows come sorted by Row and then Col, so the last one must be the corner cell.
                ' With three Xi entries the last row must read row 3, col 3, or an exception
                ' reports the mismatch. An empty result skips this check, and the method returns
                ' an array of Nothing.
                If Covariance.RecordCount > 0 Then
                    Covariance.MoveLast()
                    If Covariance.Fields("row").Value <> num Then
                        Throw New ApplicationException("Number of rows of covariance matrix in the database are " & Covariance.Fields("row").Value & ", expected " & num)
                    End If
                    If Covariance.Fields("col").Value <> num Then
                        Throw New ApplicationException("Number of columns of covariance matrix in the database are " & Covariance.Fields("col").Value & ", expected " & num)
                    End If
                    Covariance.MoveFirst()
                End If
                Do While Not Covariance.EOF
                    i = Covariance.Fields("row").Value
                    j = Covariance.Fields("col").Value
                    If Not IsDBNull(Covariance.Fields("Value").Value) Then
                        CovMat(i, j) = Covariance.Fields("Value").Value
                    End If
                    Covariance.MoveNext()
                Loop
            Finally
                Covariance.Close()
            End Try
            Return CovMat
        Else
            Throw New ApplicationException("The dimensions of the covariance matrix XiVector are missing.")
        End If
    End Function

    ''' <summary>
    ''' Appends one Covariance row for each cell from (1,1) to (n,n), where n is the upper bound of
    ''' the array's second dimension. This matches the 1-based layout PopulateMatrix reads, and row
    ''' and column 0 are skipped. Existing rows for DepVarID are kept; removing them is
    ''' ClearOldMatrix's job. When Region has no database it only shows a message.
    ''' </summary>
    Sub AddMatrix(ByVal Region As nssRegion, ByVal DepVarID As Integer, ByRef covArray As String(,))
        Dim DBMatrix As dao.Recordset
        If Region.DB Is Nothing Then
            ssMessageBox("Cannot access covariance matrix" & vbCr & "DB not set.", vbOKOnly, "NSS")
        Else
            Dim n As Integer = UBound(covArray, 2)
            DBMatrix = Region.DB.DB.OpenRecordset("Covariance", dao.RecordsetTypeEnum.dbOpenDynaset)
            Try
                For row As Integer = 1 To n
                    For col As Integer = 1 To n
                        DBMatrix.AddNew()
                        DBMatrix.Fields("DepVarID").Value = DepVarID
                        DBMatrix.Fields("row").Value = row
                        DBMatrix.Fields("col").Value = col
                        ' A cell that is not numeric still gets a row, with Value left unset, and
                        ' PopulateMatrix then returns Nothing for it.
                        If IsNumeric(covArray(row, col)) Then
                            DBMatrix.Fields("Value").Value = covArray(row, col)
                        End If
                        Logger.Dbg("AddMatrix:")
                        RecordValues(DBMatrix)
                        DBMatrix.Update()
                    Next
                Next
            Finally
                DBMatrix.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Deletes every Covariance row whose DepVarID equals ID, using a fresh FindFirst from the
    ''' start each time, and returns True if at least one row went. It returns False when the table
    ''' is empty and the loop is skipped, or when no row matches. Exit Function still runs the
    ''' Finally block that closes the recordset.
    ''' </summary>
    Function ClearOldMatrix() As Boolean
        Dim DBMatrix As dao.Recordset
        DBMatrix = DB.DB.OpenRecordset("Covariance", dao.RecordsetTypeEnum.dbOpenDynaset)
        Try
            Do While DBMatrix.EOF = False
                DBMatrix.FindFirst("DepVarID=" & ID)
                If DBMatrix.NoMatch = False Then
                    Logger.Dbg("Delete:")
                    RecordValues(DBMatrix)
                    DBMatrix.Delete()
                    ClearOldMatrix = True
                Else
                    Exit Function
                End If

            Loop
        Finally
            DBMatrix.Close()
        End Try
    End Function

    Public Function GetNumericInterval() As Double
        Return GetNumericInterval(Me.Name)
    End Function

    ''' <summary>
    ''' Turns each "_" into a decimal point and drops each "PK", then trims the string until
    ''' Double.TryParse accepts it. A leading non-digit is cut from the front; otherwise the last
    ''' character is cut. "Q10_5" becomes "Q10.5", then "10.5", giving 10.5. A null or empty string,
    ''' or one trimmed to nothing, gives 0, because a failed TryParse sets its result to 0. Parsing
    ''' follows the current culture's number format.
    ''' </summary>
    Public Shared Function GetNumericInterval(ByVal aIntervalString As String) As Double
        GetNumericInterval = 0.0
        If Not String.IsNullOrEmpty(aIntervalString) Then
            Dim strValue As String = aIntervalString.Replace("_", ".").Replace("PK", "")
            While strValue.Length > 0 AndAlso Not Double.TryParse(strValue, GetNumericInterval)
                If Not IsNumeric(strValue.Substring(0, 1)) Then
                    strValue = strValue.Substring(1)
                Else
                    strValue = strValue.Substring(0, strValue.Length - 1)
                End If
            End While
        End If
    End Function

End Class
