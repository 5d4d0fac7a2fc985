' Reads a three-character switch from the command line and uses it to drive a late-bound
' hydraulics controller held in HecRas. Depending on the switch, it opens or creates projects,
' imports geometry, sets steady flows and Manning's n values from text files, runs computations,
' writes result or cross-section listings, or draws plots. Main first ends other wmsras processes
' and obtains the controller through GetHecRasObject, which tries class names in order and records
' in IsRas40OrLater which API family it found. OpenHecRasProject and ComputeHecRasProject branch
' on that flag so the switch handlers stay the same for both families. Under the newer family,
' most switches end in a message loop that a one-second timer closes once a call to the controller
' throws.
Option Explicit On 

Imports System.Diagnostics
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module RunRasCommand
    ''' <summary>
    ''' Late-bound controller shared by every routine and assigned only by SetRasObject. If no class
    ''' name could be created it stays Nothing, and Main exits before dispatching.
    ''' </summary>
    Private HecRas As Object
    ''' <summary>
    ''' Set only by GetHecRasObject. It picks Project_Open and Compute_CurrentPlan over ProjectName
    ''' and RunSteady/RunUnSteady, and decides whether Main keeps a message loop running.
    ''' </summary>
    Private IsRas40OrLater As Boolean
    ''' <summary>
    ''' Polls the controller while the message loop runs; its Tick handler is attached only in Main.
    ''' </summary>
    Private myTimer As New System.Windows.Forms.Timer()

    ''' <summary>
    ''' The first three characters of the command line are the switch and the trimmed rest is its
    ''' argument. For example, "-sf river" gives switch "-sf" and base name "river", from which
    ''' river.fbc, river.man and river.prj are built. Switches that read files parse them with
    ''' Input, which splits on commas and line ends and unquotes strings.
    ''' </summary>
    Sub Main()
        Dim numbcs As Short
        Dim numflows As Short
        Dim numrivers, i, num_xs, rivcnt, numreaches, rchloop As Integer
        Dim pfcnt, pinfo_vars, xsinfovars, prnum, nvalue As Integer
        Dim numcomputed As Short
        Dim varlist, vardescs, riverinfo, profileinfo As Object
        Dim reachinfo, xsnames, xsdata, datainfo As Object
        Dim varnamelist(), vardesclist(), proflist() As String
        Dim rivlist(), reachlist(), xslist() As String
        Dim flow_boundary_file As String
        Dim flow_mann_file, project_name, lg_file_string As String
        Dim runswitch, rsname As String
        Dim plan_to_set, startrs, tstyle, descr As String
        Dim flowchange, rvchn As String
        Dim lfptr, fileptr, bcptr As Short
        Dim flowtoset(), nset() As Single
        Dim flowarr(), dataarr() As Single
        lg_file_string = Command()
        lg_file_string = Trim(lg_file_string)
        ' An empty command line exits before any controller is created or any process is killed.
        If Len(lg_file_string) = 0 Then Exit Sub
        GetHecRasObject()
        ' This runs before the Nothing check, so other wmsras instances are ended even when no
        ' controller could be created.
        KillExistingWmsRasProcesses()
        If HecRas Is Nothing Then Exit Sub
        ' Mid is 1-based, so this takes characters 1 to 3; LCase below lets "-LP" match "-lp".
        runswitch = Mid(lg_file_string, 1, 3)
        lg_file_string = Mid(lg_file_string, 4)
        lg_file_string = Trim(lg_file_string)
        runswitch = LCase(runswitch)
        project_name = "" : plan_to_set = ""
        flow_boundary_file = "" : startrs = ""
        rvchn = "" : rsname = ""
        tstyle = "" : descr = ""
        flowchange = ""
        ' Each list starts with two elements. Under -wo and -wi these are cloned into Object
        ' variables that the Output_ calls receive, and the results are then indexed from 1.
        ReDim vardesclist(1)
        flow_mann_file = ""
        ReDim proflist(1) : ReDim varnamelist(1)
        ReDim reachlist(1) : ReDim rivlist(1)
        ReDim xslist(1) : ReDim flowarr(1)
        ReDim dataarr(1)
        Select Case runswitch

            ' Opens the named project and shows the window; the message loop at the end keeps the
            ' process alive under the newer API.
            Case "-lp"
                OpenHecRasProject(lg_file_string)          'open RAS
                HecRas.ShowRas()

            ' The file holds two fields, a geometry import file and a new project file. A project
            ' is created, the GIS geometry is imported, both are saved, and the project is
            ' reopened so it is the current one.
            Case "-lg"
                flow_boundary_file = lg_file_string
                lfptr = FreeFile()
                FileOpen(lfptr, flow_boundary_file, OpenMode.Input)
                Input(lfptr, project_name)
                Input(lfptr, plan_to_set)
                FileClose(lfptr)
                HecRas.ShowRas()
                HecRas.Project_New("WMS Project", plan_to_set)
                HecRas.Geometery_GISImport("WMS Project Geometry", project_name)
                HecRas.Geometery_Save()
                HecRas.Project_Save()
                OpenHecRasProject(plan_to_set)

            ' Like -lg, but the file stays open after the header and continues with "setflow"
            ' records. Each record holds a river station, a type, a profile name, a count n and
            ' then n flow values.
            Case "-lf"
                flow_boundary_file = lg_file_string 'Open export file
                lfptr = FreeFile()
                FileOpen(lfptr, flow_boundary_file, OpenMode.Input)
                Input(lfptr, project_name)              'Geometery Import Name
                Input(lfptr, plan_to_set)
                HecRas.ShowRas()
                HecRas.Project_New("WMS Project", plan_to_set)
                HecRas.Geometery_GISImport("WMS Project Geometry", project_name)
                HecRas.Geometery_Save()
                HecRas.Project_Save()
                OpenHecRasProject(plan_to_set)        'Open new project
                ' Reads until end of file. Any tag other than "setflow" shows a message, and
                ' reading continues with the next field as a new tag.
                Do Until EOF(lfptr)
                    Input(lfptr, flowchange)             'No more unsteady
                    Select Case flowchange
                        Case "setflow"
                            Input(lfptr, startrs)         'Input river station
                            Input(lfptr, tstyle)         'Input river type
                            Input(lfptr, descr)           'Input profile name
                            Input(lfptr, numflows)        'Input number of flows
                            ' Values are stored from index 1, so index 0 is never filled; a count
                            ' of 3 fills flowtoset(1) to flowtoset(3).
                            ReDim flowtoset(numflows + 1)
                            For i = 1 To numflows
                                Input(lfptr, flowtoset(i))     'Input flow value
                            Next i
                            HecRas.SteadyFlow_SetFlow(startrs, tstyle, descr, flowtoset)
                        Case Else
                            MsgBox("Error in Flow BC File.")
                    End Select
                Loop
                HecRas.Project_Save()
                FileClose(lfptr)
            ' Applies the same "setflow" records to an existing project named by the file's first
            ' field, with no geometry import.
            Case "-ef"
                flow_boundary_file = lg_file_string 'Open export file
                lfptr = FreeFile()              'Do not Import Geometry
                FileOpen(lfptr, flow_boundary_file, OpenMode.Input)
                Input(lfptr, project_name)
                HecRas.ShowRas()
                OpenHecRasProject(project_name)
                Do Until EOF(lfptr)
                    Input(lfptr, flowchange)             'No more unsteady
                    Select Case flowchange
                        Case "setflow"
                            Input(lfptr, startrs)         'Input river station
                            Input(lfptr, tstyle)         'Input river type
                            Input(lfptr, descr)           'Input profile name
                            Input(lfptr, numflows)        'Input number of flows
                            ReDim flowtoset(numflows)
                            For i = 1 To numflows
                                Input(lfptr, flowtoset(i))     'Input flow value
                            Next i
                            HecRas.SteadyFlow_SetFlow(startrs, tstyle, descr, flowtoset)
                        Case Else
                            MsgBox("Error in Flow BC File.")
                    End Select
                Loop
                HecRas.Project_Save()
                FileClose(lfptr)
            ' The header holds a project name, a plan name and a count. Each of the count records
            ' has four fields, and only flowtoset(1) of the three-element array receives the flow
            ' value.
            Case "-bc"
                ReDim flowtoset(2)
                flow_boundary_file = lg_file_string 'Open export file
                lfptr = FreeFile()
                FileOpen(lfptr, flow_boundary_file, OpenMode.Input)
                Input(lfptr, project_name)
                Input(lfptr, plan_to_set)
                Input(lfptr, numbcs)
                For bcptr = 1 To numbcs
                    Input(lfptr, rsname)
                    Input(lfptr, descr)
                    Input(lfptr, tstyle)
                    Input(lfptr, flowtoset(1))
                    ' The record's second and third fields are passed in that order, after the
                    ' station name.
                    HecRas.SteadyFlow_SetFlow(rsname, descr, tstyle, flowtoset)
                Next bcptr
                HecRas.Project_Save()
                FileClose(lfptr)
            ' The four compute switches differ only in their two flags: -rs is steady and shown,
            ' -ru unsteady and shown, -sw steady and hidden, -uw unsteady and hidden. Under the
            ' newer API the steady flag has no effect.
            Case "-rs"
                OpenHecRasProject(lg_file_string)
                ComputeHecRasProject(True, True)         'run and show the run-window
            Case "-ru"
                OpenHecRasProject(lg_file_string)
                ComputeHecRasProject(False, True)        'run and show the run-window
            Case "-sw"
                OpenHecRasProject(lg_file_string)
                ComputeHecRasProject(True, False)        'run and don't show the run-window
            Case "-uw"
                OpenHecRasProject(lg_file_string)
                ComputeHecRasProject(False, False)       'run and don't show the run-window
            Case "-sh"
                HecRas.ShowRas()
            ' The argument names a file whose first field is a project base name. The same file is
            ' then reopened for output and overwritten with the results.
            Case "-wo"
                flow_boundary_file = lg_file_string
                plan_to_set = flow_boundary_file
                lfptr = FreeFile()
                FileOpen(lfptr, flow_boundary_file, OpenMode.Input)
                Input(lfptr, project_name)
                FileClose(lfptr)
                ' For example, a first field of "river" opens river.prj.
                project_name = project_name + ".prj"
                OpenHecRasProject(project_name)
                lfptr = FreeFile()
                ' Opening for Output truncates the file, so the project name had to be read and
                ' the file closed first.
                FileOpen(lfptr, plan_to_set, OpenMode.Output)
                ' The Object copies are what the late-bound calls receive, and every later read
                ' uses these variables rather than the String arrays.
                varlist = varnamelist.Clone()
                vardescs = vardesclist.Clone()
                riverinfo = rivlist.Clone()
                profileinfo = proflist.Clone()
                reachinfo = reachlist.Clone()
                xsnames = xslist.Clone()
                xsdata = flowarr.Clone()
                datainfo = dataarr.Clone()

                HecRas.Output_Variables(pinfo_vars, varlist, vardescs)   'Read variable list
                ' Only the first 20 output variables are searched for the water surface variable.
                If (pinfo_vars > 20) Then pinfo_vars = 20
                HecRas.Output_GetRivers(numrivers, riverinfo)
                HecRas.Output_GetProfiles(pfcnt, profileinfo)
                ' The first section starts with "xsecs". Each reach then gets a "newreach" line
                ' with its cross-section count, river name and reach name, followed by one name
                ' per line. Profile 1, variable 1 is requested only to obtain those names and the
                ' count.
                WriteLine(lfptr, "xsecs")
                For rivcnt = 1 To numrivers
                    HecRas.Output_GetReaches(rivcnt, numreaches, reachinfo)
                    For rchloop = 1 To numreaches
                        HecRas.Output_ReachOutput(rivcnt, rchloop, 1, 1, num_xs, xsnames, xsdata, datainfo)
                        ' Format without a pattern writes the count as plain digits.
                        WriteLine(lfptr, "newreach", VB6.Format(num_xs), riverinfo(rivcnt), reachinfo(rchloop))
                        For i = 1 To num_xs
                            WriteLine(lfptr, xsnames(i))
                        Next i
                    Next rchloop

                Next rivcnt
                ' For the variable whose name is exactly "W.S. Elev", one "newvar" block is
                ' written per profile. Each block lists the values in the same river and reach
                ' order as the first section, so a reader pairs values with names by position.
                ' Each value has three decimals, so 123.4567 is written as "123.457".
                For xsinfovars = 1 To pinfo_vars
                    If varlist(xsinfovars) = "W.S. Elev" Then
                        For prnum = 1 To pfcnt
                            WriteLine(lfptr, "newvar", varlist(xsinfovars), profileinfo(prnum))
                            numcomputed = 0
                            For rivcnt = 1 To numrivers
                                HecRas.Output_GetReaches(rivcnt, numreaches, reachinfo)
                                For rchloop = 1 To numreaches
                                    HecRas.Output_ReachOutput(rivcnt, rchloop, prnum, xsinfovars, num_xs, xsnames, xsdata, datainfo)
                                    For i = 1 To num_xs
                                        WriteLine(lfptr, VB6.Format(datainfo(i), "0.000"))
                                    Next i
                                    numcomputed = numcomputed + num_xs
                                Next rchloop
                            Next rivcnt
                        Next prnum
                    End If
                Next xsinfovars
                FileClose(lfptr)
            ' Writes base.inf. After "xsecinfo", it nests "newriver", "newreach" and "newxs" lines
            ' in the order the controller returns rivers, reaches and cross-sections.
            Case "-wi"     'Work on NextFile
                plan_to_set = lg_file_string + ".inf"
                project_name = lg_file_string + ".prj"
                OpenHecRasProject(project_name)
                lfptr = FreeFile()
                FileOpen(lfptr, plan_to_set, OpenMode.Output)
                ReDim rivlist(1) : ReDim reachlist(1)
                ReDim xslist(1) : ReDim flowarr(1)
                ReDim dataarr(1)
                ' Fresh two-element arrays are cloned so this switch fills its own Object
                ' variables.
                riverinfo = rivlist.Clone()
                reachinfo = reachlist.Clone()
                xsnames = xslist.Clone()
                xsdata = flowarr.Clone()
                datainfo = dataarr.Clone()
                HecRas.Output_GetRivers(numrivers, riverinfo)
                WriteLine(lfptr, "xsecinfo")
                For rivcnt = 1 To numrivers
                    WriteLine(lfptr, "newriver", riverinfo(rivcnt))
                    HecRas.Output_GetReaches(rivcnt, numreaches, reachinfo)
                    For rchloop = 1 To numreaches
                        WriteLine(lfptr, "newreach", reachinfo(rchloop))
                        ' Profile 1, variable 1 is requested only to obtain the cross-section
                        ' names and count for this reach.
                        HecRas.Output_ReachOutput(rivcnt, rchloop, 1, 1, num_xs, xsnames, xsdata, datainfo)
                        For xsinfovars = 1 To num_xs
                            WriteLine(lfptr, "newxs", xsnames(xsinfovars))
                        Next xsinfovars
                    Next rchloop
                Next rivcnt
                FileClose(lfptr)
            ' Both files are open at once. fileptr is taken from FreeFile after lfptr's file is
            ' already open, so the two numbers differ.
            Case "-sf"
                flow_boundary_file = lg_file_string + ".fbc"
                flow_mann_file = lg_file_string + ".man"
                project_name = lg_file_string + ".prj"
                OpenHecRasProject(project_name)
                lfptr = FreeFile()
                FileOpen(lfptr, flow_boundary_file, OpenMode.Input)
                fileptr = FreeFile()
                FileOpen(fileptr, flow_mann_file, OpenMode.Input)
                ' All flow records are applied before any n records; then the project is saved and
                ' computed steady with the window hidden.
                Do Until EOF(lfptr)
                    Input(lfptr, flowchange)             'No more unsteady
                    Select Case flowchange
                        Case "setflow"
                            Input(lfptr, startrs)         'Input river station
                            Input(lfptr, tstyle)         'Input river type
                            Input(lfptr, descr)           'Input profile name
                            Input(lfptr, numflows)        'Input number of flows
                            ReDim flowtoset(numflows)
                            For i = 1 To numflows
                                Input(lfptr, flowtoset(i))     'Input flow value
                            Next i
                            HecRas.SteadyFlow_SetFlow(startrs, tstyle, descr, flowtoset)
                        Case Else
                            MsgBox("Error in Flow BC File.")
                    End Select
                Loop
                Do Until EOF(fileptr)
                    Input(fileptr, rvchn)             'No more manning's n
                    Select Case rvchn
                        ' After the count, each group has five fields. The three identifier fields
                        ' are reread in every group, so the values from the last group are the
                        ' ones passed. The fourth field of each group goes to flowtoset and the
                        ' fifth to nset, both from index 1.
                        Case "setn"    '                    set manning
                            Input(fileptr, nvalue)          'read number of n's in file
                            ReDim nset(nvalue)
                            ReDim flowtoset(nvalue)
                            For i = 1 To nvalue
                                Input(fileptr, startrs)
                                Input(fileptr, tstyle)
                                Input(fileptr, descr)
                                Input(fileptr, flowtoset(i))
                                Input(fileptr, nset(i))
                            Next i
                            HecRas.Geometry_SetMann(startrs, tstyle, descr, nvalue, nset, flowtoset, "Unable to set N-value for " & startrs & ", " & tstyle & ", " & descr)
                        Case Else
                            MsgBox("Error in Manning's n File.")
                    End Select
                Loop
                ' Changes are saved before the steady computation starts.
                HecRas.Project_Save()
                ComputeHecRasProject(True, False)
                FileClose(lfptr) : FileClose(fileptr)
            ' Same "setn" records as -sf, but with no flow file; the project is saved and then
            ' computed steady with the window hidden.
            Case "-sm"
                flow_mann_file = lg_file_string + ".man"
                project_name = lg_file_string + ".prj"
                OpenHecRasProject(project_name)
                fileptr = FreeFile()
                FileOpen(fileptr, flow_mann_file, OpenMode.Input)
                Do Until EOF(fileptr)
                    Input(fileptr, rvchn)             'No more manning's n
                    Select Case rvchn
                        Case "setn"    '                    set manning
                            Input(fileptr, nvalue)          'read number of n's in file
                            ReDim nset(nvalue)
                            ReDim flowtoset(nvalue)
                            For i = 1 To nvalue
                                Input(fileptr, startrs)
                                Input(fileptr, tstyle)
                                Input(fileptr, descr)
                                Input(fileptr, flowtoset(i))
                                Input(fileptr, nset(i))
                            Next i
                            HecRas.Geometry_SetMann(startrs, tstyle, descr, nvalue, nset, flowtoset, "Unable to set N-value for " & startrs & ", " & tstyle & ", " & descr)
                        Case Else
                            MsgBox("Error in Manning's n File.")
                    End Select
                Loop
                HecRas.Project_Save()
                ComputeHecRasProject(True, False)
                FileClose(fileptr)
            ' The project path is the first field and is opened before the three plot fields are
            ' read and passed to PlotXS.
            Case "-px"                          'send the send project hecras xs plot
                plan_to_set = lg_file_string
                lfptr = FreeFile()
                FileOpen(lfptr, plan_to_set, OpenMode.Input)
                Input(lfptr, project_name)
                OpenHecRasProject(project_name)
                Input(lfptr, startrs)
                Input(lfptr, tstyle)
                Input(lfptr, descr)
                HecRas.PlotXS(startrs, tstyle, descr)
                FileClose(lfptr)
            ' Reads a project path and then two fields for PlotPF.
            Case "-pr"                          'send the send project hecras Profile plot
                plan_to_set = lg_file_string
                lfptr = FreeFile()
                FileOpen(lfptr, plan_to_set, OpenMode.Input)
                Input(lfptr, project_name)
                OpenHecRasProject(project_name)
                Input(lfptr, startrs)
                Input(lfptr, tstyle)
                HecRas.PlotPF(startrs, tstyle)
                FileClose(lfptr)
            ' An unknown switch still reaches the message loop below when the newer API is in use.
            Case Else
                MsgBox("Error: The command line arguments are incorrect.")
        End Select

        ' Only -wo, -sf and -sm end as soon as their work is done. For every other switch, when
        ' IsRas40OrLater is set, a message loop keeps this process alive while the hydraulics program
        ' stays open, and the timer below ends that loop.
        If (runswitch <> "-wo") And (runswitch <> "-sf") And (runswitch <> "-sm") Then
            If IsRas40OrLater = True Then
                ' The handler is attached once, just before the loop starts.
                AddHandler myTimer.Tick, AddressOf TimerEventProcessor

                ' Sets the timer interval to 1 second.
                myTimer.Interval = 1000
                myTimer.Start()

                ' Runs the timer, and raises the event.
                System.Windows.Forms.Application.Run()
            End If
        End If

    End Sub 'Main

    ''' <summary>
    ''' Stopping the timer first prevents another tick during the GetRasVersion call. On success the
    ''' timer is re-enabled, giving a check about once a second. Exiting the application ends
    ''' Application.Run in Main, which then returns.
    ''' </summary>
    Private Sub TimerEventProcessor(ByVal myObject As Object,
                                    ByVal myEventArgs As EventArgs)
        myTimer.Stop()
        Try
            If HecRas Is Nothing Then
                System.Windows.Forms.Application.Exit()
            Else
                HecRas.GetRasVersion()
                myTimer.Enabled = True
            End If
        Catch ex As Exception
            ' Any exception from the call ends the loop rather than reaching the user.
            System.Windows.Forms.Application.Exit()
        End Try
    End Sub 'TimerEventProcessor

    '*****************************************************************************
    '   Function GetHecRasObject
    '   Purpose: get the instance of HecRas 3.1.1 (run executable then close)(no hidden).
    '
    '*****************************************************************************
    Private Sub GetHecRasObject()
        ' Reset first so that a search that creates nothing leaves the older-API path selected.
        IsRas40OrLater = False

        ' Class names are tried in this order and the first one that creates stops the search. The
        ' first five set IsRas40OrLater, which selects Project_Open, Compute_CurrentPlan and the
        ' keep-alive loop. The last three use ProjectName and RunSteady or RunUnSteady instead.
        Dim RasClassName As String = "RAS503.HECRASController"
        If SetRasObject(RasClassName) = True Then
            IsRas40OrLater = True
            Exit Sub
        End If
        RasClassName = "RAS501.HECRASController"
        If SetRasObject(RasClassName) = True Then
            IsRas40OrLater = True
            Exit Sub
        End If
        RasClassName = "RAS41.HECRASController"
        If SetRasObject(RasClassName) = True Then
            IsRas40OrLater = True
            Exit Sub
        End If

        RasClassName = "RAS400.HECRASController"
        If SetRasObject(RasClassName) = True Then
            IsRas40OrLater = True
            Exit Sub
        End If

        RasClassName = "RAS40.HECRASController"
        If SetRasObject(RasClassName) = True Then
            IsRas40OrLater = True
            Exit Sub
        End If

        RasClassName = "Ras313.HECRASController"
        If SetRasObject(RasClassName) = True Then
            Exit Sub
        End If

        RasClassName = "Ras312.HECRASController"
        If SetRasObject(RasClassName) = True Then
            Exit Sub
        End If

        RasClassName = "Ras.HECRASController"
        If SetRasObject(RasClassName) = True Then
            Exit Sub
        End If

        ' When every class name fails, HecRas keeps its initial Nothing and Main exits right after
        ' killing other instances.
        MsgBox("Did not create the RAS server, is HEC-RAS loaded on your machine?")

    End Sub 'GetHecRasObject

    '*****************************************************************************
    '   Function SetRasObject
    '   Purpose: creates a new instance of HecRas 3.1.1 (run executable then close)(no hidden).
    '
    '*****************************************************************************
    Private Function SetRasObject(ByRef classname As String) As Boolean
        ' If CreateObject fails, control jumps to ErrHandler before the assignment, so HecRas
        ' keeps its previous value and the function returns False.
        On Error GoTo ErrHandler
        HecRas = CreateObject(classname)
        SetRasObject = True
        Exit Function
ErrHandler:
        SetRasObject = False
proc_exit:
        Exit Function

    End Function 'SetRasObject

    '*****************************************************************************
    '   Function OpenHecRasProject
    '   Purpose: run executable then close)(no hidden).
    '
    '*****************************************************************************
    Private Function OpenHecRasProject(ByRef prjFileName As String) As Boolean
        ' Always returns True; a failing late-bound call shows up as an exception instead. No
        ' caller uses the result.
        If IsRas40OrLater = True Then
            HecRas.Project_Open(prjFileName)
        Else
            HecRas.ProjectName = prjFileName
        End If
        OpenHecRasProject = True
    End Function 'OpenHecRasProject(

    '*****************************************************************************
    '   Function ComputeHecRasProject
    '   Purpose: run executable then close)(no hidden).
    '
    '*****************************************************************************
    Private Function ComputeHecRasProject(ByRef runSteady As Boolean, ByRef showComputationWindow As Boolean) As Boolean
        ' Under the older API the result is always True; under the newer API it is whatever
        ' Compute_CurrentPlan returns. No caller uses it.
        Dim myresult As Boolean = True

        If IsRas40OrLater = True Then
            ' The newer path runs Compute_CurrentPlan whatever the steady flag says; only the
            ' window flag changes what happens.
            HecRas.ShowRas()
            If showComputationWindow Then
                HecRas.Compute_ShowComputationWindow()
            Else
                HecRas.Compute_HideComputationWindow()
            End If
            Dim cnt As Integer = 100
            Dim plans As Array
            ' Length 100 with lower bound 1 gives indices 1 to 100, matching cnt for the call.
            plans = Array.CreateInstance(GetType(String), New Integer() {100}, New Integer() {1})
            myresult = HecRas.Compute_CurrentPlan(cnt, plans)
        Else
            ' The older API has only a call to hide the window, so showing it is simply left at
            ' the controller's default.
            If Not showComputationWindow Then HecRas.SetComputeWindowToNotShow()
            If runSteady Then
                HecRas.RunSteady()
            Else
                HecRas.RunUnSteady()
            End If
        End If

        ComputeHecRasProject = myresult
    End Function 'ComputeHecRas

    '*****************************************************************************
    '   Function KillExistingWmsRasProcesses
    '   Purpose: Kill existing wmsras.exe executables (not including itself).
    '
    '*****************************************************************************
    Private Sub KillExistingWmsRasProcesses()
        ' GetProcessesByName matches the name without its extension, and the list includes the
        ' current process.
        Dim myProcesses() As Process = Diagnostics.Process.GetProcessesByName("wmsras")
        Dim proc As Process
        For Each proc In myProcesses
            ' The comparison ignores case.
            If UCase(proc.ProcessName) = UCase("wmsras") Then
                ' Excluding this process's own Id keeps the instance that is starting up alive.
                If proc.Id <> Diagnostics.Process.GetCurrentProcess.Id Then
                    proc.Kill()
                End If
            End If
        Next
    End Sub 'KillExistingWmsRasProcesses

End Module 'RunRasCommand
