Imports Microsoft.VisualBasic.Compatibility

Module wmsnss

    Public Project As libStreamstatsDB.nssProject
    Public Scenario As libStreamstatsDB.nssScenario

#Region " NSS_INPUT_FILE description "
    '---------------------------------------------------
    '  User: newstate     <Sting>  (State name)
    '  TF:   <boolean> regression is metric (True) or english (False)
    '  TF:   <boolean> urban
    '  res
    '  User: newregion
    '  STR:  region name
    '  Numeric: urban percent
    '  TF: urban needs rural
    '  User: newparam
    '  STR: parametercode
    '  numeric: value
    '  User: endregion
    '  User: endstate
    'Example
    '  newstate
    '  Alabama
    '  AL
    '  True
    '  False
    '  49.095310
    '  False
    '  newregion
    '  Alabama
    '  0
    '  0
    '  endstate
    'newparam
    'PK4CP-90
    '49.095310
    '-------------------------------------------------
    'Main entry point for command line utility.
    ' FileName is whole file path
    'use command line to run WMSNSS program.
    'Code the commands to run a model from WMS as follows:
    'must pass through the ID flag on the file name
    'make sure batch file has CD to the directory in which it is running.
    'make sure these calls pass a relative path to the input file name.
    'and that the output file, in the case of 2 files is the input file
    'name with .out added at the end.
    'exe -load %ID% 
    'exe -xml %ID% 
    'IN EACH CASE THE FILE ARGS MUST BE SPECIFIED, THE EXE ASSUMES
    'A DEFAULT NSS PARAMETER SET AND MUST COPY THE NSS.MDF FILE INTO
    'THE CURRENT DIRECTORY.
#End Region

    Public Sub Main()

        Dim TakeMetric As Boolean
        Dim ProduceUrban As Boolean
        Dim TakeUrban As Boolean
        Dim ProduceRural As Boolean
        Dim ReportWeights As Boolean 'report weights to be determined later,
        'when it is cetrtain that the model has taken care of regression case outputs.
        'This is needed because we now allow users to label some years as "Not Used" for regression
        'as a state-specific condition
        Dim AreaSQMI As Double
        Dim GagedYears As Double
        Dim GagedDischarges() As Double
        Dim ParamValue As Double
        Dim FileNum As Short
        Dim RegCrippen As Integer
        Dim Index As Integer
        Dim NumberOfWeights As Integer
        Dim ProjectPath As String
        Dim LoadTyp As String
        Dim AppDB As String
        Dim InputFile As String 'inputfile name
        Dim MetricStr As String
        Dim OutputFile As String 'output file name
        Dim Param As String
        Dim RegName As String
        Dim WeightGage() As String
        Dim RuralStr As String
        Dim StateCode As String
        Dim TypeStr As String
        Dim UrbanStr As String
        Dim RegionUrbanStr As String
        Dim ProjectXML As String 'Changes needed to read in new project type format.

        Dim Parameter As libStreamstatsDB.nssParameter
        Dim Region As libStreamstatsDB.nssRegion

        '-------------------------------------------------
        'THis routine can do one of two basic things to read in a project
        'and then run a scanario. Either:
        'or
        'Get the name of the state to run from the NSS Library, create
        'a scenario and run it
        '------------------------------------------------

        ' DB Check to see if something special is done with regards to the database
        Dim UsingDefaultDB As Boolean = False
        Dim DefaultDB As String = ""

        ReportWeights = False

        '-----------------------------------------------
        'main program starts here
        '----------------------------------------------
        ProjectPath = Command()
        ProjectPath = Trim(ProjectPath)
        ' An empty command line does nothing and shows no message.
        If Len(ProjectPath) <> 0 Then

            ' Both flags are exactly five characters. The rest is the project path without an
            ' extension; for example, -runp "C:\proj\basin" reads C:\proj\basin.inp and writes
            ' C:\proj\basin.tmp.
            LoadTyp = Mid(ProjectPath, 1, 5)
            ' get rid of the command line flag
            ProjectPath = Mid(ProjectPath, 6)
            ProjectPath = ProjectPath.Replace("""", "").Trim

            ' Flag comparison is case-insensitive.
            LoadTyp = LCase(LoadTyp)
            Select Case LoadTyp

                Case "-load"
                    ' Grab the default DB name
                    AppDB = My.Application.Info.DirectoryPath & "\NSS_v6.mdb"
                    ' The project object comes from a registered library; if it cannot be created,
                    ' there is nothing to list.
                    Try
                        Project = New libStreamstatsDB.nssProject
                    Catch ex As Exception
                        MsgBox("Error: Make sure the StreamStats library DLL (libStreamStatsDB.dll) is registered using regsvr32. This would normally be done in the WMS installation.")
                        Exit Sub
                    End Try

                    Try
                        ' The database is looked for next to the executable first. Only if that
                        ' load fails is it copied into the project folder and loaded from there.
                        Project.LoadNSSdatabase(AppDB)
                    Catch ex As Exception
                        ' Try to get the user to copy the nss_v6.mdb to the project folder
                        Dim separator As Char() = "\/".ToCharArray
                        ' The database is copied beside the project file; for example, C:\proj\basin
                        ' gives C:\proj\NSS_v6.mdb, and basin (no folder) NSS_v6.mdb in the current folder.
                        DefaultDB = ProjectPath.Substring(0, ProjectPath.LastIndexOfAny(separator) + 1)
                        DefaultDB &= "NSS_v6.mdb"
                        Try
                            FileCopy(AppDB, DefaultDB)
                            Project.LoadNSSdatabase(DefaultDB)
                        Catch ex2 As Exception
                            MsgBox("Error: Make sure the NSS database file (NSS_v6.mdb) is located in the same directory as your wmsnss.exe file.")
                            Exit Sub
                        End Try

                        UsingDefaultDB = True
                    End Try


                    Project.XML = "<NSSproject name=""Unnamed"" username="""" state=""01"" metric=""False"" currentrural=""0"" currenturban=""0""></NSSproject>" 'to satisfy Project.xml.set().

                    OutputFile = ProjectPath & ".tmp"
                    FileNum = FreeFile()

                    FileOpen(FileNum, OutputFile, OpenMode.Output)

                    For Index = 0 To Project.DB.States.Count - 1

                        ' WriteLine writes comma-separated fields with strings in quotes, which
                        ' the caller reads back as one record per line.
                        WriteLine(FileNum, "newstate", Project.DB.States(Index).Name, Project.DB.States(Index).Abbrev, Project.DB.States(Index).code)
                        For Each Region In Project.DB.States(Index).Regions

                            WriteLine(FileNum, "newregion", Region.Name, _
                                            VB6.Format(Region.Urban), _
                                            VB6.Format(Region.UrbanNeedsRural))

                            For Each Parameter In Region.Parameters
                                WriteLine(FileNum, "newparam", _
                                         Parameter.NSSName, _
                                         Parameter.Abbrev, _
                                         Parameter.Units.Label(False), _
                                         Parameter.GetMin(False), _
                                         Parameter.GetMax(False), _
                                         Parameter.Units.Label(True), _
                                         Parameter.GetMin(True), _
                                         Parameter.GetMax(True))
                            Next

                            WriteLine(FileNum, "endregion")
                        Next

                        ' The national urban region is appended to every state's block, after that
                        ' state's own regions.
                        WriteLine(FileNum, "newregion", Project.NationalUrban.Name, _
                                            VB6.Format(Project.NationalUrban.Urban), _
                                            VB6.Format(Project.NationalUrban.UrbanNeedsRural))

                        For Each Parameter In Project.NationalUrban.Parameters
                            WriteLine(FileNum, "newparam", _
                                     Parameter.NSSName, _
                                     Parameter.Abbrev, _
                                     Parameter.Units.Label(False), _
                                     Parameter.GetMin(False), _
                                     Parameter.GetMax(False), _
                                     Parameter.Units.Label(True), _
                                     Parameter.GetMin(True), _
                                     Parameter.GetMax(True))
                        Next
                        WriteLine(FileNum, "endregion")

                        WriteLine(FileNum, "endstate")

                    Next

                    FileClose(FileNum)

                Case "-runp"
                    ' Grab the default DB name
                    AppDB = My.Application.Info.DirectoryPath & "\NSS_v6.mdb"
                    Project = New libStreamstatsDB.nssProject


                    Try
                        Project.LoadNSSdatabase(AppDB)
                    Catch ex As Exception
                        ' Try to get the user to copy the nss_v6.mdb to the project folder
                        Dim separator As Char() = "\/".ToCharArray
                        DefaultDB = ProjectPath.Substring(0, ProjectPath.LastIndexOfAny(separator) + 1)
                        DefaultDB &= "NSS_v6.mdb"
                        Try
                            FileCopy(AppDB, DefaultDB)
                            Project.LoadNSSdatabase(DefaultDB)
                        Catch ex2 As Exception
                            MsgBox("Error: Make sure the NSS database file (NSS_v6.mdb) is located in the same directory as your wmsnss.exe file.")
                            Exit Sub
                        End Try

                        UsingDefaultDB = True
                    End Try


                    ' ProduceUrban is still False here, so ProduceRural starts True. Without a newstate
                    ' record, the rural results are written.
                    ProduceRural = Not ProduceUrban
                    ' -1 means no regcrippenbue record was read, and the scenario keeps its own
                    ' value.
                    RegCrippen = -1

                    InputFile = ProjectPath & ".inp" 'inputfile name
                    FileNum = FreeFile()

                    FileOpen(FileNum, InputFile, OpenMode.Input)

                    ' The project XML is built as one string while records arrive. This opening
                    ' tag stays unclosed until newstate adds the state attributes and ">", so
                    ' newstate must be the first record.
                    ProjectXML = "<NSSproject name=""Unnamed"" username="""" " 'changed to hold new project type.

                    While Not EOF(FileNum)

                        Input(FileNum, TypeStr)
                        Select Case TypeStr

                            Case "newstate"
                                Input(FileNum, StateCode)
                                Input(FileNum, RuralStr)
                                Input(FileNum, UrbanStr)
                                Input(FileNum, AreaSQMI)
                                Input(FileNum, MetricStr)
                                ' The first field is the state code, the second turns on rural
                                ' output, the third urban output, the fourth is the area written
                                ' to each scenario, and the fifth sets the metric attribute. Only
                                ' the exact text "True" counts as true.
                                ProduceRural = RuralStr = "True"
                                ProduceUrban = UrbanStr = "True"
                                TakeMetric = MetricStr = "True"
                                ' When both rural and urban are on, the rural scenario opens
                                ' first, and a later newregion whose flag is True closes it and
                                ' opens the urban one. Urban alone opens the urban scenario
                                ' directly. When neither is on, a rural scenario is still opened.
                                If ProduceRural And ProduceUrban Then
                                    ProjectXML = ProjectXML & "state=""" & StateCode & """ metric=""" & VB6.Format(TakeMetric) & """ currentrural=""1"" currenturban=""1"">" & _
                                    "<NSSScenario name=""Rural 1"" urban=""False"" area=""" & VB6.Format(AreaSQMI) & """>"

                                ElseIf ProduceUrban Then
                                    ProjectXML = ProjectXML & "state=""" & StateCode & """ metric=""" & VB6.Format(TakeMetric) & """ currentrural=""0"" currenturban=""1"">" & _
                                    "<NSSScenario name=""Urban 1"" urban=""True"" area=""" & VB6.Format(AreaSQMI) & """>"
                                Else
                                    ProjectXML = ProjectXML & "state=""" & StateCode & """ metric=""" & VB6.Format(TakeMetric) & """ currentrural=""1"" currenturban=""0"">" & _
                                    "<NSSScenario name=""Rural 1"" urban=""False"" area=""" & VB6.Format(AreaSQMI) & """>"
                                End If
                            Case "newregion"
                                Input(FileNum, RegName)
                                Input(FileNum, RegionUrbanStr)
                                TakeUrban = RegionUrbanStr = "True"
                                If TakeUrban Then
                                    ' This closes the open scenario and starts the urban one,
                                    ' linked to "Rural 1" by ruralname. Regions listed before this
                                    ' record belong to the rural scenario, and this one and later
                                    ' ones belong to the urban scenario.
                                    ProjectXML = ProjectXML & "</NSSScenario><NSSScenario name=""Urban 1"" ruralname=""Rural 1"" urban=""True"" area=""" & VB6.Format(AreaSQMI) & """>"
                                End If
                                ' The tag is left open so that newparameter records can append
                                ' attributes; endregion closes it with "/>".
                                ProjectXML = ProjectXML & "<NSSRegion name=""" & RegName & """"
                            Case "newparameter"
                                Input(FileNum, Param)
                                Input(FileNum, ParamValue)
                                ' The parameter code becomes an XML attribute name. For example,
                                ' code DRNAREA with value 12.5 adds DRNAREA="12.5". Parameter
                                ' records in the input file use the keyword "newparameter".
                                ProjectXML = ProjectXML & " " & Param & "=""" & VB6.Format(ParamValue) & """"
                            Case "endregion"
                                ProjectXML = ProjectXML & "/>"
                            Case "endstate"
                                ' This closes both the scenario and the project, so one input file
                                ' holds one state.
                                ProjectXML = ProjectXML & "</NSSScenario></NSSproject>"
                            Case "regcrippenbue"
                                Input(FileNum, RegCrippen)
                            Case "weighteddischarges"
                                ' Record layout: a count, then gaged years shared by every entry,
                                ' then that many pairs of code and discharge.
                                Input(FileNum, NumberOfWeights)
                                Input(FileNum, GagedYears)
                                ' A count of zero or less reads no pairs and leaves weighting off.
                                If NumberOfWeights > 0 Then
                                    ReportWeights = True
                                    ' ReDim gives NumberOfWeights + 1 slots; only slots 0 to
                                    ' NumberOfWeights - 1 are filled and used.
                                    ReDim WeightGage(NumberOfWeights)
                                    ReDim GagedDischarges(NumberOfWeights)

                                    For Index = 0 To NumberOfWeights - 1
                                        Input(FileNum, WeightGage(Index))
                                        ' Each code is stored with a "PK" prefix, so input "100"
                                        ' becomes "PK100". That is the key passed to SetGagedYears
                                        ' and SetGagedValue.
                                        WeightGage(Index) = "PK" & WeightGage(Index)
                                        Input(FileNum, GagedDischarges(Index))

                                    Next Index
                                End If
                            ' The loop keeps going after this message, so the rest of a bad record
                            ' is read as keywords and may raise more messages.
                            Case Else
                                MsgBox("Error in NSS Input File.")
                        End Select
                    End While
                    FileClose(FileNum)
                    '---------------------------------------------------
                    Project.XML = ProjectXML

                    OutputFile = ProjectPath & ".tmp" 'output file name

                    FileNum = FreeFile()

                    FileOpen(FileNum, OutputFile, OpenMode.Output)
                    If ProduceRural Then
                        Scenario = Project.RuralScenarios(0)

                        If RegCrippen <> -1 Then
                            Scenario.RegCrippenBue = RegCrippen
                        End If
                        ' Weights are set before WeightedDischarges is read, so the output
                        ' reflects them. They are applied only to the rural scenario.
                        If ReportWeights Then
                            Scenario.Weight.WeightType = 1
                            For Index = 0 To NumberOfWeights - 1
                                Scenario.Weight.SetGagedYears(WeightGage(Index), GagedYears)
                                Scenario.Weight.SetGagedValue(WeightGage(Index), GagedDischarges(Index))
                            Next Index

                        End If
                        WriteLine(FileNum, "ruralresults")
                        ' Each array is written as a keyword with its element count, followed by
                        ' one value per line. For example, UBound 5 gives a count of 6.
                        WriteLine(FileNum, "discharges", UBound(Scenario.WeightedDischarges(Scenario.AllDepVars)) + 1)

                        For Index = 0 To UBound(Scenario.WeightedDischarges(Scenario.AllDepVars))

                            WriteLine(FileNum, VB6.Format(Scenario.WeightedDischarges(Scenario.AllDepVars)(Index)))

                        Next

                        WriteLine(FileNum, "intervals", UBound(Scenario.Intervals(Scenario.AllDepVars)) + 1)
                        For Index = 0 To UBound(Scenario.Intervals(Scenario.AllDepVars))
                            WriteLine(FileNum, VB6.Format(Scenario.Intervals(Scenario.AllDepVars)(Index)))
                        Next

                        WriteLine(FileNum, "equivalentyears", UBound(Scenario.EquivalentYears(Scenario.AllDepVars)) + 1)

                        For Index = 0 To UBound(Scenario.EquivalentYears(Scenario.AllDepVars))

                            WriteLine(FileNum, VB6.Format(Scenario.EquivalentYears(Scenario.AllDepVars)(Index)))
                        Next

                        ' The estimate string is free text, so marker lines bound it for the
                        ' reader.
                        WriteLine(FileNum, "estimatestring")
                        WriteLine(FileNum, Scenario.EstimateString)
                        WriteLine(FileNum, "endestimatestring")

                    End If
                    If ProduceUrban Then
                        Scenario = Project.UrbanScenarios(0)

                        WriteLine(FileNum, "urbanresults")
                        WriteLine(FileNum, "discharges", UBound(Scenario.WeightedDischarges(Scenario.AllDepVars)) + 1)

                        For Index = 0 To UBound(Scenario.WeightedDischarges(Scenario.AllDepVars))
                            WriteLine(FileNum, VB6.Format(Scenario.WeightedDischarges(Scenario.AllDepVars)(Index)))
                        Next

                        WriteLine(FileNum, "intervals", UBound(Scenario.Intervals(Scenario.AllDepVars)) + 1)
                        For Index = 0 To UBound(Scenario.Intervals(Scenario.AllDepVars))

                            WriteLine(FileNum, VB6.Format(Scenario.Intervals(Scenario.AllDepVars)(Index)))

                        Next

                        WriteLine(FileNum, "equivalentyears", UBound(Scenario.EquivalentYears(Scenario.AllDepVars)) + 1)
                        For Index = 0 To UBound(Scenario.EquivalentYears(Scenario.AllDepVars))
                            WriteLine(FileNum, VB6.Format(Scenario.EquivalentYears(Scenario.AllDepVars)(Index)))
                        Next

                        WriteLine(FileNum, "estimatestring")
                        WriteLine(FileNum, Scenario.EstimateString)
                        WriteLine(FileNum, "endestimatestring")

                    End If

                    FileClose(FileNum)
                Case Else
                    MsgBox("Error: The command line arguments are incorrect.")
            End Select
        End If
    End Sub

End Module
