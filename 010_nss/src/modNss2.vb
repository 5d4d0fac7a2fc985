Module modNss2
    Public Const HYDRO_SIZE As Short = 45             ' the largest key value for hydro region site characteristics
    ''' <summary>
    ''' Indices run 0 to HYDRO_SIZE - 1, so the 45 values set in InitDischRatio fill it exactly.
    ''' </summary>
    Public disch_ratio(HYDRO_SIZE - 1) As Single
    Public Project As libStreamstatsDB.nssProject
    Public gHelpFileName As String
    Public DefaultSaveFile As String

    Public Sub Main()
        Dim strDebug As String = ""
        Dim dbPath As String
        ' Each pass asks for the database again; the loop ends only when the main window closes,
        ' on Cancel, or through ErrStart.
        Do
            On Error GoTo ErrHand
            dbPath = atcUtility.modFile.FindFile("Please locate NSS or StreamStats database version 5", "NSSv6.mdb", "", "", False, False, 1)
            If MapWinUtility.modFile.FileExists(dbPath, False, True) Then
                ' Errors from here until the database load go to ErrStart, which reports and
                ' returns without another search.
                On Error GoTo ErrStart
                strDebug = "dbPath = " & dbPath
                DefaultSaveFile = My.Application.Info.DirectoryPath & "\" & "current.nss"
                strDebug &= vbCr & "Creating Project"
                Project = New libStreamstatsDB.nssProject
                gHelpFileName = atcUtility.modFile.FindFile("Please locate NSS help file 'nss.chm'", My.Application.Info.DirectoryPath & "\" & "nss.chm", "", "", False, False, 1)
                If MapWinUtility.modFile.FileExists(gHelpFileName, False, True) Then
                    atcUtility.modFile.ShowHelp(gHelpFileName)
                    Project.HelpFile = gHelpFileName
                End If
                strDebug &= vbCr & "Loading NSS database " & dbPath
                ' Errors while loading the database or the saved project fall to ErrHand, which
                ' offers another search.
                On Error GoTo ErrHand
                Project.LoadNSSdatabase(dbPath)
                ' The project is tied to this path whether or not a saved file was found.
                Project.filename = DefaultSaveFile
                If Len(Dir(Project.filename)) > 0 Then
                    strDebug &= vbCr & "Loading " & Project.filename
                    Project.XML = MapWinUtility.Strings.WholeFileString(Project.filename, 1000)
                End If
                If Project.State Is Nothing Then
                    strDebug &= vbCr & "Not Loading " & Project.filename & " (not found or not read)"
                    ' With no saved project, or one that could not be read, start from an empty one
                    ' so the main window still has a project.
                    Project.XML = "<NSSproject name=""Unnamed"" username="""" state=""01"" metric=""False"" currentrural=""0"" currenturban=""0""></NSSproject>"
                End If

                strDebug &= vbCr & "Showing frmStart"
                On Error GoTo ErrStart
                ' ShowDialog blocks until the main window closes; Exit Sub then keeps control out
                ' of the handlers below.
                frmNSS.ShowDialog()
                Exit Sub
            End If
' Also reached without an error when the chosen database file does not exist.
ErrHand:
            If MsgBox("Could not open database or project" & vbCr & vbCr & _
                      strDebug & vbCr & vbCr & Err.Description & vbCr & vbCr & _
                      "Search for current database?", MsgBoxStyle.OkCancel, "NSS Database Problem") = MsgBoxResult.Ok Then
                ' Resets the stored database setting to the bare file name before the loop
                ' searches again; the error just handled is cleared, so that the next pass's
                ' errors come here again.
                SaveSetting("StreamStatsDB", "Defaults", "nssDatabaseV6", "NSSv6.mdb")
                On Error GoTo -1
            Else
                ' Leaving the loop reaches End, which terminates the whole application.
                Exit Do
            End If
        Loop
        End
ErrStart:
        MsgBox(strDebug & vbCr & Err.Description, MsgBoxStyle.Exclamation, "Error starting NSS")
    End Sub

    ''' <summary>
    ''' Fills all 45 slots; values rise to 1.0 at index 14 and then fall to 0.1.
    ''' </summary>
    Sub InitDischRatio()
        disch_ratio(0) = 0.12
        disch_ratio(1) = 0.16
        disch_ratio(2) = 0.21
        disch_ratio(3) = 0.26
        disch_ratio(4) = 0.33
        disch_ratio(5) = 0.4
        disch_ratio(6) = 0.49
        disch_ratio(7) = 0.58
        disch_ratio(8) = 0.67
        disch_ratio(9) = 0.76
        disch_ratio(10) = 0.84
        disch_ratio(11) = 0.9
        disch_ratio(12) = 0.95
        disch_ratio(13) = 0.98
        disch_ratio(14) = 1.0
        disch_ratio(15) = 0.99
        disch_ratio(16) = 0.96
        disch_ratio(17) = 0.92
        disch_ratio(18) = 0.86
        disch_ratio(19) = 0.8
        disch_ratio(20) = 0.74
        disch_ratio(21) = 0.68
        disch_ratio(22) = 0.62
        disch_ratio(23) = 0.56
        disch_ratio(24) = 0.51
        disch_ratio(25) = 0.47
        disch_ratio(26) = 0.43
        disch_ratio(27) = 0.39
        disch_ratio(28) = 0.36
        disch_ratio(29) = 0.33
        disch_ratio(30) = 0.3
        disch_ratio(31) = 0.28
        disch_ratio(32) = 0.26
        disch_ratio(33) = 0.24
        disch_ratio(34) = 0.22
        disch_ratio(35) = 0.2
        disch_ratio(36) = 0.19
        disch_ratio(37) = 0.17
        disch_ratio(38) = 0.16
        disch_ratio(39) = 0.15
        disch_ratio(40) = 0.14
        disch_ratio(41) = 0.13
        disch_ratio(42) = 0.12
        disch_ratio(43) = 0.11
        disch_ratio(44) = 0.1

    End Sub

    ''' <summary>
    ''' Returns the distinct positive intervals of non-low-flow rural and urban scenarios in
    ''' ascending order, taken only from each scenario's first user region.
    ''' </summary>
    Public Sub AllIntervals(ByRef nAllInt As Integer, ByRef allint() As Single)
        Dim pos As Integer
        Dim i As Integer
        Dim curval As Double
        Dim pScen As libStreamstatsDB.nssScenario
        Dim pDepvar As libStreamstatsDB.nssDepVar

        '-- allint is a list of all the regress intervals for this equation.
        '-- populate with intervals from this equation.
        ReDim allint(50)
        ' The buffer holds at most 51 distinct intervals; the scan reads allint(pos) even when pos
        ' equals nAllInt, so a 52nd value would index past the end.
        nAllInt = 0

        For Each pScen In project.RuralScenarios
            If Not pScen.LowFlow Then
                For Each pDepvar In pScen.UserRegions(0).region.DepVars
                    curval = pDepvar.GetNumericInterval
                    If curval > 0 Then
                        '-- find position to insert new interval        
                        pos = 0
                        ' Keeps the list sorted: with 2, 10, 100 and curval 25, pos stops at 2,
                        ' 100 moves to index 3 and 25 goes in at 2.
                        Do While pos < nAllInt And allint(pos) <= curval
                            'if we find existing value there is nothing else to do
                            If allint(pos) = curval Then
                                GoTo NextDepvar
                            End If
                            pos = pos + 1
                        Loop
                        'found our position - move things after pos down
                        For i = nAllInt - 1 To pos Step -1 'move down to after last place we looked
                            allint(i + 1) = allint(i)
                        Next i
                        'now reinsert latest value at allint(pos)
                        allint(pos) = curval
                        nAllInt = nAllInt + 1
NextDepvar:
                    End If
                Next
            End If
        Next
        For Each pScen In project.UrbanScenarios
            If Not pScen.LowFlow Then
                ' Same insertion as the rural loop; the label has its own name because labels must
                ' be unique within the procedure.
                For Each pDepVar In pScen.UserRegions(0).region.DepVars
                    curval = pDepVar.GetNumericInterval
                    If curval > 0 Then
                        '-- find position to insert new interval
                        pos = 0
                        Do While pos < nAllInt And allint(pos) <= curval
                            'if we find existing value there is nothing else to do
                            If allint(pos) = curval Then
                                GoTo NextDepvar_Urban
                            End If
                            pos = pos + 1
                        Loop
                        'found our position - move things after pos down
                        For i = nAllInt - 1 To pos Step -1 'move down to after last place we looked
                            allint(i + 1) = allint(i)
                        Next i
                        'now reinsert latest value at allint(pos)
                        allint(pos) = curval
                        nAllInt = nAllInt + 1
NextDepvar_Urban:
                    End If
                Next
            End If
        Next
        ' When empty, the caller gets a one-element array holding 0 while nAllInt stays 0, so
        ' nAllInt, not the array length, gives the count.
        If (nAllInt > 0) Then
            'reduce the array to proper size
            ReDim Preserve allint(nAllInt - 1)
        Else
            'no intervals, return one value
            ReDim allint(0)
        End If
    End Sub
End Module
