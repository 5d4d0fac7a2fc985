' Runs the main window, where the user picks a state and creates, edits, weights and deletes rural
' and urban scenarios, then views their summaries and estimates. Most updates go through the
' project's Edited event: ProjectEvents_Edited rebuilds both scenario lists and calls
' UpdateLabels. UpdateLabels re-selects the combos and, when the rural selection moved or no rural
' scenarios exist, calls UpdateEstimates. Load must run first, because it hooks ProjectEvents,
' restores the recent-file menu from saved settings, fills the state list and selects the
' project's state. On close, the project XML goes to the default save file and the recent-file
' list to the settings store. Menu commands open and save status files, write reports, switch the
' database and batch-test every equation at its parameter minimums and maximums.
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports atcUtility.modFile
Imports libStreamstatsDB
Imports MapWinUtility.Strings

Friend Class frmNSS

    ''' <summary>
    ''' Used both as the application key for saved settings and as the title of message boxes.
    ''' </summary>
    Private Const appName As String = "NSS"
    Private Const SectionMainWin As String = "Main Window"
    Private Const SectionRecentFiles As String = "Recent Files"
    ''' <summary>
    ''' Caps recent-file entries at six: AddRecentFile loads a new menu item only while Count is at
    ''' most 6, so slot 0 plus slots 1 to 6 is the largest list.
    ''' </summary>
    Private Const MaxRecentFiles As Short = 6

    ''' <summary>
    ''' Declared WithEvents so ProjectEvents_Edited receives the project's Edited event; it is
    ''' assigned in frmNSS_Load before anything else.
    ''' </summary>
    Private WithEvents ProjectEvents As nssProject

    Private SashDraggingUpDown As Boolean
    Private SashDraggingUpDownY As Integer
    Private SashDraggingLeftRight As Boolean
    Private SashDraggingLeftRightX As Integer
    Private LeftWidthFraction As Single

    ''' <summary>
    ''' Makes the chosen rural scenario current and syncs the analysis-type radio: 1 for a
    ''' probability equation, 2 for low flow, 0 otherwise, with ProbEqtn checked first. Checking a
    ''' radio fires optAnalysisType_CheckedChanged, which writes Project.AnalysisType. UpdateLabels
    ''' then refreshes the summaries.
    ''' </summary>
    Private Sub cboScenarioRural_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScenarioRural.SelectedIndexChanged

        Project.CurrentRuralScenario = cboScenarioRural.SelectedIndex
        If Project.RuralScenarios(Project.CurrentRuralScenario).ProbEqtn Then
            optAnalysisType(1).Checked = True
        ElseIf Project.RuralScenarios(Project.CurrentRuralScenario).lowflow Then
            optAnalysisType(2).Checked = True
        Else
            optAnalysisType(0).Checked = True
        End If
        UpdateLabels()

    End Sub

    ''' <summary>
    ''' Urban counterpart of the rural handler, with the same radio mapping and the same
    ''' UpdateLabels refresh.
    ''' </summary>
    Private Sub cboScenarioUrban_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboScenarioUrban.SelectedIndexChanged

        Project.CurrentUrbanScenario = cboScenarioUrban.SelectedIndex
        If Project.UrbanScenarios(Project.CurrentUrbanScenario).ProbEqtn Then
            optAnalysisType(1).Checked = True
        ElseIf Project.UrbanScenarios(Project.CurrentUrbanScenario).lowflow Then
            optAnalysisType(2).Checked = True
        Else
            optAnalysisType(0).Checked = True
        End If
        UpdateLabels()

    End Sub

    ''' <summary>
    ''' Ok means clear the project and adopt the newly selected state; Cancel means keep the current
    ''' state. Item data holds the numeric state code, and formatting with "00" turns it back into
    ''' the two-digit code string, so item data 8 compares as "08".
    ''' </summary>
    Private Sub cboState_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboState.SelectedIndexChanged
        Dim response As MsgBoxResult = MsgBoxResult.Ok 'Used to determine whether to Cancel, proceed and Clear, or proceed and not clear

        If Project.State Is Nothing Then
            'No existing estimates, not necessary to clear estimates
            response = MsgBoxResult.Ok
        ElseIf Project.State.Code = VB6.Format(VB6.GetItemData(cboState, cboState.SelectedIndex), "00") Then
            'The state was unchanged, proceed without clearing anything
            response = MsgBoxResult.Cancel
        ElseIf cboState.SelectedIndex >= 0 Then
            'Changing the state, clear current estimates?
            If (Project.RuralScenarios.Count + Project.UrbanScenarios.Count) > 0 Then
                ' Asked only when estimates exist; with no scenarios the response stays Ok and the
                ' state changes silently.
                response = MsgBox("Changing the state will clear any existing estimates." & vbCr & "Are you sure you want to change the selected state?", MsgBoxStyle.OkCancel)
            End If
        Else
            response = MsgBoxResult.Cancel
        End If

        If response = MsgBoxResult.Ok Then
            Project.Clear()
            Clear()
            ' The states collection is keyed by the two-digit code string built from the item
            ' data.
            Project.State = Project.DB.States.ItemByKey(VB6.Format(VB6.GetItemData(cboState, cboState.SelectedIndex), "00"))
        ElseIf Project.State.Code <> VB6.Format(VB6.GetItemData(cboState, cboState.SelectedIndex), "00") Then
            Dim i As Integer = 0
            ' Scans item data from index 0 for the current state's numeric code, so code "08"
            ' matches item data 8.
            Do While VB6.GetItemData(cboState, i) <> CInt(Project.State.Code)
                i += 1
            Loop
            cboState.SelectedIndex = i
        End If

    End Sub

    ''' <summary>
    ''' Both edit buttons share this handler, and the sender decides which list is read. Editing
    ''' works on a Copy of the current scenario after the analysis-type radio is synced to it.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditRural.Click, cmdEditUrban.Click
        Dim TempScen As nssScenario = Nothing
        If eventSender.Equals(cmdEditRural) Then 'Editing rural scenario
            If Project.RuralScenarios.Count > 0 AndAlso Project.CurrentRuralScenario >= 0 Then
                TempScen = Project.RuralScenarios(Project.CurrentRuralScenario).Copy
            End If
        Else 'Editing urban scenario
            If Project.UrbanScenarios.Count > 0 AndAlso Project.CurrentUrbanScenario >= 0 Then
                TempScen = Project.UrbanScenarios(Project.CurrentUrbanScenario).Copy
            End If
        End If
        ' Nothing here means the chosen list is empty or has no current index. In that case a new
        ' scenario is started through the rural new-scenario handler.
        If TempScen Is Nothing Then
            'No existing estimates, define new ones
            cmdNewRural_Click(cmdNewRural, New System.EventArgs())
        Else
            ' ProbEqtn is tested before LowFlow, so a scenario with both flags selects Probability.
            If TempScen.ProbEqtn Then
                optAnalysisType(1).Checked = True
            ElseIf TempScen.LowFlow Then
                optAnalysisType(2).Checked = True
            Else
                optAnalysisType(0).Checked = True
            End If
            TempScen.Edit()
        End If

    End Sub

    Private Sub cmdFrequency_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdFrequency.Click

        GenerateFreqencyGraph()

    End Sub

    Private Sub cmdHydrograph_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHydrograph.Click

        GenerateHydrographs()

    End Sub

    ''' <summary>
    ''' Counts non-low-flow scenarios across both lists. The frequency graph form opens only when at
    ''' least one exists.
    ''' </summary>
    Private Sub GenerateFreqencyGraph()
        Dim GraphCount As Integer = 0
        For Each scen As nssScenario In Project.RuralScenarios
            If Not scen.LowFlow Then GraphCount += 1
        Next
        For Each scen As nssScenario In Project.UrbanScenarios
            If Not scen.LowFlow Then GraphCount += 1
        Next
        If GraphCount > 0 Then
            frmFreq.Show()
        Else
            MsgBox("No Flood Frequency scenarios available to graph", MsgBoxStyle.OkOnly, appName)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same non-low-flow count rule as the frequency graph, but opens the hydrograph form.
    ''' </summary>
    Private Sub GenerateHydrographs()
        Dim GraphCount As Integer = 0
        For Each scen As nssScenario In Project.RuralScenarios
            If Not scen.LowFlow Then GraphCount += 1
        Next
        For Each scen As nssScenario In Project.UrbanScenarios
            If Not scen.LowFlow Then GraphCount += 1
        Next
        If GraphCount > 0 Then
            frmHyd.Show()
        Else
            MsgBox("No Flood Frequency scenarios available to graph", MsgBoxStyle.OkOnly, appName)
        End If
    End Sub

    ''' <summary>
    ''' Builds the first unused name "Urban n" from n = 1, using an exact, case-sensitive compare.
    ''' With "Urban 1" and "Urban 2" present it picks "Urban 3"; with only "Urban 2" it reuses
    ''' "Urban 1". The scenario is given to Edit and is not added to any list here.
    ''' </summary>
    Private Sub cmdNewUrban_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewUrban.Click

        Dim lScen As New nssScenario
        Dim NewName As String
        Dim Renum As Integer = 0
        Dim Repeat As Boolean = True

        lScen.Project = Project
        lScen.Urban = True
        NewName = "Urban"

        Do While Repeat
            Renum += 1
            NewName = "Urban " & Renum
            Repeat = False
            ' Items are typed Object, so Name is resolved late under Option Strict Off.
            For Each scen As Object In Project.UrbanScenarios
                If scen.Name = NewName Then
                    Repeat = True
                    Exit For
                End If
            Next
        Loop

        lScen.Name = NewName
        lScen.Edit()

    End Sub

    ''' <summary>
    ''' Same naming search as the urban handler over the rural list, so "Rural 1" and "Rural 3"
    ''' present yields "Rural 2".
    ''' </summary>
    Private Sub cmdNewRural_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNewRural.Click

        Dim lScen As New nssScenario
        Dim NewName As String
        Dim Renum As Integer = 0
        Dim Repeat As Boolean = True

        lScen.Project = Project
        lScen.Urban = False
        NewName = "Rural"

        Do While Repeat
            Renum += 1
            NewName = "Rural " & Renum
            Repeat = False
            For Each scen As Object In Project.RuralScenarios 'Ensure that no other scenarios use the new name
                If scen.Name = NewName Then
                    Repeat = True
                    Exit For
                End If
            Next
        Loop

        lScen.Name = NewName
        lScen.Edit()

    End Sub

    ''' <summary>
    ''' Removes the current rural scenario, then clamps the index. Deleting index 2 of three leaves
    ''' the current index at 1, and deleting the only scenario leaves it at -1. ProjectEvents_Edited
    ''' is called directly to rebuild the combos and labels.
    ''' </summary>
    Private Sub cmdDeleteRural_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteRural.Click
        If Project.CurrentRuralScenario >= 0 Then
            Project.RuralScenarios.RemoveAt(Project.CurrentRuralScenario)
            If Project.CurrentRuralScenario >= Project.RuralScenarios.Count Then Project.CurrentRuralScenario = Project.RuralScenarios.Count - 1
            ProjectEvents_Edited()
        End If
    End Sub

    ''' <summary>
    ''' Urban counterpart of the rural delete, with the same clamp to Count - 1.
    ''' </summary>
    Private Sub cmdDeleteUrban_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteUrban.Click
        If Project.CurrentUrbanScenario >= 0 Then
            Project.UrbanScenarios.RemoveAt(Project.CurrentUrbanScenario)
            If Project.CurrentUrbanScenario >= Project.UrbanScenarios.Count Then Project.CurrentUrbanScenario = Project.UrbanScenarios.Count - 1
            ProjectEvents_Edited()
        End If
    End Sub

    ''' <summary>
    ''' Acts only on the current rural scenario and refuses low-flow scenarios. A scenario already
    ''' weighted (WeightType above None) has its weights edited in place. Otherwise a copy gets a
    ''' unique suffix, is added to the rural list, has its weights edited and raises Edited so the
    ''' form refreshes.
    ''' </summary>
    Private Sub cmdWeight_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWeight.Click
        Dim scen As nssScenario
        Dim OtherScen As Object
        Dim WeightedName As String
        Dim i As Integer
        Dim AlreadyUsed As Boolean

        If Project.CurrentRuralScenario >= 0 Then
            scen = Project.RuralScenarios(Project.CurrentRuralScenario)
            If scen.LowFlow Then
                MsgBox("Weighting not available for Low Flow scenarios.", MsgBoxStyle.Information, "NSS Weight")
            Else
                If scen.Weight.WeightType > WeightTypes.None Then
                    scen.EditWeight()
                Else
                    'Copy scenario and edit weights
                    scen = scen.Copy
                    scen.Name = scen.Name
                    i = 1
                    ' i starts at 1 so the first try is " (weighted)"; later tries are " (weighted
                    ' 2)", " (weighted 3)" and so on, until no rural scenario has that name.
                    Do
                        If i > 1 Then
                            WeightedName = scen.Name & " (weighted " & i & ")"
                        Else
                            WeightedName = scen.Name & " (weighted)"
                        End If

                        AlreadyUsed = False
                        For Each OtherScen In Project.RuralScenarios
                            If OtherScen.Name = WeightedName Then
                                AlreadyUsed = True
                                Exit For
                            End If
                        Next
                        i = i + 1
                    Loop While AlreadyUsed
                    scen.Name = WeightedName
                    ' The key is the lower-cased name, the same convention AddRegionScenario uses.
                    Project.RuralScenarios.Add(LCase(scen.Name), scen)
                    scen.EditWeight()
                    scen.Project.RaiseEdited()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' TestState collects a note before each step, so the error message shows how far loading got
    ''' before the failure.
    ''' </summary>
    Private Sub frmNSS_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim TestState As String = ""
        Dim InitialState As Integer
        On Error GoTo ErrHand

        TestState &= vbCr & "Setting ProjectEvents"
        ' Hooked first so that edits raised during the rest of loading reach ProjectEvents_Edited.
        ProjectEvents = Project

        TestState &= vbCr & "RetrieveWindowSettings"
        RetrieveWindowSettings()

        TestState &= vbCr & "InitDischRatio"
        InitDischRatio()

        TestState &= vbCr & "Clear"
        Clear()

        TestState &= vbCr & "cboState.Clear"
        cboState.Items.Clear()

        TestState &= vbCr & "Adding states to cboState"
        Dim i As Integer = 0
        Dim aState As nssState
        ' Lists only states whose code is numeric and below 99. Item data stores the code as an
        ' integer, which the other handlers format back to "00".
        For Each aState In Project.DB.States
            If IsNumeric(aState.Code) Then
                If CShort(aState.Code) < 99 Then
                    TestState &= vbCr & "Adding " & aState.Name
                    cboState.Items.Add(aState.Name)
                    VB6.SetItemData(cboState, i, CInt(aState.Code))
                    i += 1
                    ' InitialState is set after i is incremented, so it is one-based and 0 means
                    ' no match. Project.State must already be set here; an exception goes to
                    ' ErrHand.
                    If aState.Name = Project.State.Name Then InitialState = i
                End If
            End If
        Next
        TestState &= vbCr & "cboState.ListIndex = " & InitialState - 1
        ' Subtracting 1 converts to a zero-based index, and no match gives -1. The change event
        ' then sees the same state and clears nothing.
        cboState.SelectedIndex = InitialState - 1

        TestState &= vbCr & "ProjectEvents_Edited"
        ' Checking the stored type's radio fires its handler, which writes the same value back to
        ' the project.
        optAnalysisType.Item(Project.AnalysisType).Checked = True
        ProjectEvents_Edited()
        Exit Sub
ErrHand:
        MsgBox(TestState & vbCr & Err().Description, MsgBoxStyle.Exclamation, "Error loading NSS main form")

    End Sub

    ''' <summary>
    ''' Saves the whole project as XML to the default save file first, then persists the recent-file
    ''' list.
    ''' </summary>
    Private Sub frmNSS_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        SaveFileString(DefaultSaveFile, Project.XML)
        SaveWindowSettings()
    End Sub

    ''' <summary>
    ''' Resets only the form's fields and scenario lists, not the project; callers pair it with
    ''' Project.Clear.
    ''' </summary>
    Private Sub Clear()

        txtName.Text = Project.Name
        txtSummary(0).Text = ""
        txtSummary(1).Text = ""
        txtEstimate(0).Text = ""
        txtEstimate(1).Text = ""
        cboScenarioRural.Items.Clear()
        cboScenarioUrban.Items.Clear()

    End Sub

    ''' <summary>
    ''' Re-selects the state by name and syncs the scenario combos to the project's current indices.
    ''' Setting a combo index re-enters that combo's handler, which calls UpdateLabels again with
    ''' the index already matching. Estimates are recomputed only when the rural selection moved or
    ''' no rural scenarios exist; an urban-only change does not set Estimate.
    ''' </summary>
    Private Sub UpdateLabels()

        Dim i As Integer
        Dim Estimate As Boolean

        Estimate = False
        With Project
            For i = 0 To cboState.Items.Count - 1
                If VB6.GetItemString(cboState, i) = .State.Name Then
                    cboState.SelectedIndex = i
                    Exit For
                End If
            Next
            txtName.Text = .Name
            If Project.RuralScenarios.Count > 0 Then
                If cboScenarioRural.SelectedIndex <> .CurrentRuralScenario Then
                    cboScenarioRural.SelectedIndex = .CurrentRuralScenario
                    Estimate = True
                End If
                If .CurrentRuralScenario >= 0 Then txtSummary(0).Text = .RuralScenarios(.CurrentRuralScenario).Summary
            Else
                txtSummary(0).Text = "No Scenarios Available"
                Estimate = True
            End If
            If Project.UrbanScenarios.Count > 0 Then
                cboScenarioUrban.SelectedIndex = .CurrentUrbanScenario
                If .CurrentUrbanScenario >= 0 Then txtSummary(1).Text = .UrbanScenarios(.CurrentUrbanScenario).Summary
            Else
                txtSummary(1).Text = "No Scenarios Available"
            End If
        End With
        If Estimate Then UpdateEstimates()

    End Sub

    ''' <summary>
    ''' An index is used only if it is non-negative and below Count; current index 2 needs at least
    ''' three scenarios. Otherwise the estimate box is blanked. The wait cursor covers the
    ''' EstimateString calls.
    ''' </summary>
    Private Sub UpdateEstimates()
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        With Project
            If (.CurrentRuralScenario >= 0) And (.RuralScenarios.Count >= .CurrentRuralScenario + 1) Then
                txtEstimate(0).Text = .RuralScenarios(.CurrentRuralScenario).EstimateString
            Else
                txtEstimate(0).Text = ""
            End If
            If (.CurrentUrbanScenario >= 0) And (.UrbanScenarios.Count >= .CurrentUrbanScenario + 1) Then
                txtEstimate(1).Text = .UrbanScenarios(.CurrentUrbanScenario).EstimateString
            Else
                txtEstimate(1).Text = ""
            End If
        End With
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' An empty path from FindFile means the user cancelled. If the file cannot be opened, the
    ''' stored default is reset to the bare file name and the search restarts; declining ends the
    ''' application.
    ''' </summary>
    Public Sub mnuDatabase_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuDatabase.Click
        Dim Response As MsgBoxResult
        Dim I As Integer
        Dim DatabasePath As String

StartChooseDB:

        I = 1
        DatabasePath = atcUtility.modFile.FindFile("Please locate NSS or StreamStats database version 6", "NSSv6.mdb", "mdb", "", True, False, I)
        If Not Len(DatabasePath) > 0 Then
            Exit Sub
        End If

        If Not MapWinUtility.modFile.FileExists(DatabasePath, False, True) Then
            If MsgBox("Could not open database or project" & vbCr & vbCr & Err().Description & vbCr & vbCr & "Search for current database?", MsgBoxStyle.OkCancel, "NSS Database Problem") = MsgBoxResult.Ok Then
                SaveSetting("StreamStatsDB", "Defaults", "nssDatabaseV6", "NSSv6.mdb")
                GoTo StartChooseDB
            Else
                End
            End If
        Else
            ' Switching databases clears the project and form, so confirmation is asked only when
            ' scenarios exist.
            If (Project.RuralScenarios.Count + Project.UrbanScenarios.Count) > 0 Then
                Response = MsgBox("Changing the database will clear any existing estimates." & vbCr & "Are you sure you want to change the database?", MsgBoxStyle.OkCancel)
            Else
                Response = MsgBoxResult.Ok
            End If
            If Response = MsgBoxResult.Ok Then
                Project.Clear()
                Clear()
                Project.LoadNSSdatabase(DatabasePath)
                ' The state (and so its regions and equations) is taken again from the new database.
                Project.State = Project.DB.States.ItemByKey(Project.State.Code)

                ' The chosen path becomes the stored default only after a successful switch.
                SaveSetting("StreamStatsDB", "Defaults", "nssDatabaseV6", DatabasePath)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Close fires FormClosed, which saves the project and settings. DoEvents lets pending messages
    ''' run before End stops the process.
    ''' </summary>
    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()
        Application.DoEvents()
        End
    End Sub

    Public Sub mnuGraphFrequency_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGraphFrequency.Click
        GenerateFreqencyGraph()
    End Sub

    Public Sub mnuGraphHydrograph_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuGraphHydrograph.Click
        GenerateHydrographs()
    End Sub

    Public Sub mnuHelpAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelpAbout.Click
        frmAbout.Show()
    End Sub

    Public Sub mnuHelpManual_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelpManual.Click
        atcUtility.modFile.ShowHelp("")
    End Sub

    ''' <summary>
    ''' Error 32755 is treated as a cancelled dialog and stays silent. The file name is stored on
    ''' the project before the existence check, so a missing file loads nothing. Assigning XML
    ''' replaces the project's content.
    ''' </summary>
    Public Sub mnuOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOpen.Click

        On Error GoTo ErrHand

        With cdlgOpen
            .Title = "Open Status File"
            .Filter = "NSS Status Files (*.nss)|*.nss|All Files|*.*"
            .FilterIndex = 0
            If .ShowDialog() <> DialogResult.OK Then Exit Sub
            Project.FileName = .FileName

            If Len(Dir(Project.FileName)) > 0 Then
                Project.XML = WholeFileString(Project.FileName, 1000)
                AddRecentFile(Project.FileName)
            End If
        End With
        Exit Sub
ErrHand:
        If Not Err().Number = 32755 Then 'User clicked cancel, do nothing
            MsgBox("Error opening NSS Status File '" & cdlgOpen.FileName & "'" & vbCr & Err().Description, MsgBoxStyle.Critical, appName)
        End If
    End Sub

    Public Sub mnuOptions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuOptions.Click
        frmStart.Show()
    End Sub

    ''' <summary>
    ''' Item 0 is not a file entry and is ignored. For a missing file, later entries shift up one
    ''' slot and are relabelled, and the last item is unloaded. With entries at 1 to 3 and entry 2
    ''' missing, slot 2 takes slot 3's path and slot 3 is unloaded. The user is then offered the
    ''' Open dialog.
    ''' </summary>
    Public Sub mnuRecent_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRecent.Click
        Dim index As Short = mnuRecent.GetIndex(eventSender)
        Dim ff As String
        If index > 0 Then
            ff = CStr(mnuRecent(index).Tag)
            If Len(Dir(ff)) > 0 Then
                Project.FileName = ff
                Project.XML = WholeFileString(ff, 1000)
                AddRecentFile(ff)
            Else
                Do While index < mnuRecent.Count() - 1
                    Dim anextItem As String = CStr(mnuRecent(index + 1).Tag)
                    mnuRecent(index).Text = "&" & CStr(index) & " " & FilenameNoPath(anextItem)
                    mnuRecent(index).Tag = anextItem
                    index += 1
                Loop
                mnuRecent.Unload(index)
                If MsgBox("Project " & ff & " not found. Look for it?", MsgBoxStyle.OkCancel, "Recent File Error") = MsgBoxResult.Ok Then
                    mnuOpen_Click(mnuOpen, New System.EventArgs())
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the project report to the chosen text file and opens it. A cancelled dialog is
    ''' recognised by its error description.
    ''' </summary>
    Public Sub mnuReport_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuReport.Click

        On Error GoTo ErrHand

        With cdlgSave
            .Title = "Save NSS Report"
            .Filter = "NSS Report (*.txt)|*.txt|All Files|*.*"
            .FilterIndex = 0
            If .ShowDialog() <> DialogResult.OK Then Exit Sub
            SaveFileString(.FileName, Project.Report)
            OpenFile(.FileName, False)
        End With
        Exit Sub

ErrHand:
        If Err.Description <> "Cancel was selected." Then
            MsgBox("Error saving report" & vbCr & Err.Description, MsgBoxStyle.Critical, appName)
        End If
    End Sub

    ''' <summary>
    ''' Writes the project XML to the chosen file and puts that path at the top of the recent list.
    ''' </summary>
    Public Sub mnuSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSaveAs.Click

        On Error GoTo ErrHand
        With cdlgSave
            .Title = "Save NSS Status File"
            .Filter = "NSS Status Files (*.nss)|*.nss|All Files|*.*"
            .FilterIndex = 0
            If .ShowDialog() <> DialogResult.OK Then Exit Sub
            SaveFileString(.FileName, Project.XML)
            AddRecentFile(.FileName)
        End With
        Exit Sub
ErrHand:
        If Not Err().Number = 32755 Then 'User clicked cancel, do nothing
            MsgBox("Error saving NSS Status File '" & cdlgSave.FileName & "'" & vbCr & Err().Description, MsgBoxStyle.Critical, appName)
        End If
    End Sub

    ''' <summary>
    ''' For each state, this builds scenarios for every non-ROI region plus NationalUrban, once at
    ''' parameter minimums and once at maximums. It writes the report and collected errors to
    ''' NSStest_&lt;abbrev&gt;.txt under PathName. PathName is ByRef, so the caller's string gains
    ''' the trailing backslash.
    ''' </summary>
    Public Sub TestAllEquations(Optional ByRef PathName As String = "")
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Dim DoMax As Boolean

        If Len(PathName) > 0 Then
            If Microsoft.VisualBasic.Right(PathName, 1) <> "\" Then PathName &= "\"
        End If

        With Project
            For StateIndex As Integer = 0 To cboState.Items.Count - 1
                .Clear()
                Clear()
                .State = Project.DB.States(StateIndex)
                cboState.SelectedIndex = StateIndex
                ' Holds the latest non-low-flow rural scenario. It persists across the Min and Max
                ' passes of one state, and urban regions that need a rural scenario link to it.
                Dim lastRural As nssScenario = Nothing
                Dim StateErrs As String = ""
                Dim aRegion As nssRegion
                ' Lets the window repaint between states during the long batch run.
                System.Windows.Forms.Application.DoEvents()
                ' False gives the "_Min" pass and True gives the "_Max" pass.
                DoMax = False
                For Each aRegion In .State.Regions
                    If Not aRegion.ROI Then
                        AddRegionScenario(Project, aRegion, lastRural, DoMax, StateErrs)
                    End If
                Next
                aRegion = .NationalUrban
                AddRegionScenario(Project, aRegion, lastRural, DoMax, StateErrs)
                DoMax = True
                For Each aRegion In .State.Regions
                    If Not aRegion.ROI Then
                        AddRegionScenario(Project, aRegion, lastRural, DoMax, StateErrs)
                    End If
                Next
                aRegion = .NationalUrban
                AddRegionScenario(Project, aRegion, lastRural, DoMax, StateErrs)
                SaveFileString(PathName & "NSStest_" & .State.Abbrev & ".txt", .Report & StateErrs)
                .Clear()
            Next
        End With
        If MsgBox("Finished testing min and max values for all equations." & vbCr & "Open results folder '" & PathName & "' now?", MsgBoxStyle.YesNo, "NSS Test") = MsgBoxResult.Yes Then
            OpenFile(PathName, False)
        End If
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' A nonzero LowFlowRegnID marks low flow, and a negative one also marks a probability
    ''' equation. So -3 sets both flags, 5 sets LowFlow only, and 0 sets neither. Names follow
    ''' "&lt;abbrev&gt;_&lt;region&gt;_Min" or "_Max", and list keys are the lower-cased names.
    ''' </summary>
    Private Sub AddRegionScenario(ByRef aProj As nssProject, ByRef aRegion As nssRegion, ByRef lastRural As nssScenario, ByVal doMax As Boolean, ByRef aStateErrors As String)
        'Add scenario for the specified region
        Dim userReg As userRegion
        Dim aScen As New nssScenario
        With aScen
            .Project = aProj
            .Urban = aRegion.Urban
            .UsePredInts = aRegion.PredInt
            If System.Math.Abs(CInt(aRegion.LowFlowRegnID)) > 0 Then .LowFlow = True
            If CInt(aRegion.LowFlowRegnID) < 0 Then .ProbEqtn = True

            If doMax Then
                .Name = aRegion.State.Abbrev & "_" & aRegion.Name & "_Max"
            Else
                .Name = aRegion.State.Abbrev & "_" & aRegion.Name & "_Min"
            End If

            If aRegion.Urban Then
                ' Without an earlier rural scenario the error is appended and the urban scenario
                ' is not added. With one, the scenario is linked and its area starts at zero for
                ' the parameter loop below.
                If aRegion.UrbanNeedsRural Then
                    If lastRural Is Nothing Then
                        aStateErrors &= vbCrLf & "Error: No Rural scenario found for urban needing rural region " & aScen.Name
                        Exit Sub
                    Else
                        aScen.RuralScenario = lastRural
                        aScen.SetArea(0, aProj.Metric)
                    End If
                End If

                aProj.UrbanScenarios.Add(aScen.Name.ToLower, aScen)
            Else
                ' Only non-low-flow rural scenarios become candidates for later urban regions.
                If Not aScen.LowFlow Then lastRural = aScen
                aProj.RuralScenarios.Add(aScen.Name.ToLower, aScen)
            End If
        End With
        userReg = New userRegion
        With userReg
            .Region = aRegion
        End With

        ' Each user parameter is set to the parameter's maximum or minimum in the project's units.
        ' The first parameter whose name contains "area" (case-insensitive) sets the scenario area
        ' while that area is still zero.
        aScen.UserRegions.Add(aRegion.Name, userReg)
        For Each uvParm As Object In userReg.UserParms
            If doMax Then
                uvParm.setValue(uvParm.Parameter.GetMax(aProj.Metric), aProj.Metric)
            Else
                uvParm.setValue(uvParm.Parameter.GetMin(aProj.Metric), aProj.Metric)
            End If

            If InStr(LCase(uvParm.Parameter.Name), "area") > 0 Then
                If aScen.GetArea(aProj.Metric) = 0 Then
                    aScen.SetArea(uvParm.getValue(aProj.Metric), aProj.Metric)
                End If
            End If
        Next uvParm
    End Sub

    Public Sub mnuWeb_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuWeb.Click
        atcUtility.modFile.OpenFile("http://software.example/nss.html", False)
    End Sub

    ''' <summary>
    ''' Unchecking also raises CheckedChanged, so only the newly checked radio writes its
    ''' control-array index (0, 1 or 2) to the project.
    ''' </summary>
    Private Sub optAnalysisType_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAnalysisType.CheckedChanged
        If eventSender.Checked Then
            Dim index As Short = optAnalysisType.GetIndex(eventSender)
            Project.AnalysisType = index
        End If
    End Sub

    ''' <summary>
    ''' Lists are rebuilt in collection order, so a combo index equals the collection index that
    ''' CurrentRuralScenario and CurrentUrbanScenario refer to.
    ''' </summary>
    Private Sub ProjectEvents_Edited() Handles ProjectEvents.Edited

        Dim TempScen As nssScenario

        cboScenarioRural.Items.Clear()
        For Each TempScen In Project.RuralScenarios
            cboScenarioRural.Items.Add(TempScen.Name)
        Next TempScen
        cboScenarioUrban.Items.Clear()
        For Each TempScen In Project.UrbanScenarios
            cboScenarioUrban.Items.Add(TempScen.Name)
        Next TempScen
        UpdateLabels()

    End Sub

    Private Sub txtName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtName.TextChanged
        ' Every keystroke writes through to Project.Name. The designer's text, set before the form
        ' is created, is not the project's name.
        If Not Created Then Exit Sub
        Project.Name = txtName.Text
    End Sub

    ''' <summary>
    ''' Searches slots 1 to Count-1, ignoring case. A path found at slot i has slots 1 to i-1 moved
    ''' down one before it returns to slot 1. A new path grows the list up to six entries, and when
    ''' full the oldest entry falls off. Adding C to A, B, C gives C, A, B.
    ''' </summary>
    Private Sub AddRecentFile(ByRef FilePath As String)

        Dim index As Integer
        Dim AlreadyInList As Boolean
        Dim i As Integer

        i = 0
        ' i is incremented before the compare, so the test against Count - 2 still reaches the
        ' last slot.
        Do While Not AlreadyInList And i <= mnuRecent.Count() - 2
            i += 1
            If UCase(mnuRecent.Item(i).Tag) = UCase(FilePath) Then
                AlreadyInList = True
            End If
        Loop

        If AlreadyInList Then
            For index = i To 2 Step -1
                mnuRecent.Item(index).Tag = mnuRecent.Item(index - 1).Tag
                mnuRecent.Item(index).Text = "&" & index & " " & FilenameNoPath(mnuRecent.Item(index).Tag)
            Next index
        Else
            mnuRecent.Item(0).Visible = True
            ' At Count 7 (slot 0 plus six) no item is loaded, and the shift below overwrites the
            ' last entry.
            If mnuRecent.Count() <= MaxRecentFiles Then
                mnuRecent.Load(mnuRecent.Count())
            End If
            For index = mnuRecent.Count() - 1 To 2 Step -1
                mnuRecent.Item(index).Tag = mnuRecent.Item(index - 1).Tag
                mnuRecent.Item(index).Text = "&" & index & " " & FilenameNoPath(mnuRecent.Item(index).Tag)
            Next index
        End If
        mnuRecent.Item(1).Visible = True
        mnuRecent.Item(1).Tag = FilePath
        mnuRecent.Item(1).Text = "&1 " & FilenameNoPath(mnuRecent.Item(index).Tag)

    End Sub

    ''' <summary>
    ''' Slots are written under keys "1" to "n" in slot order. Reading them back from the last key
    ''' to the first restores the same order.
    ''' </summary>
    Private Sub SaveWindowSettings()
        Dim i As Integer

        For i = mnuRecent.Count() - 1 To 1 Step -1
            SaveSetting(appName, SectionRecentFiles, CStr(i), CStr(mnuRecent.Item(i).Tag))
        Next i
        ' Keys from Count on, left from a longer list, are emptied.
        i = mnuRecent.Count()
        While GetSetting(appName, SectionRecentFiles, CStr(i), "") <> ""
            SaveSetting(appName, SectionRecentFiles, CStr(i), "")
            i += 1
        End While
    End Sub

    Private Sub RetrieveWindowSettings()
        Dim i As Integer = 1

        ' The saved keys are added from the last to "1", so that "1" ends at the top.
        While GetSetting(appName, SectionRecentFiles, CStr(i), "") <> ""
            i += 1
        End While
        ' With keys "1" to "3" set, i ends at 4 and the loop adds entries 3, 2, then 1.
        For i = i - 1 To 1 Step -1
            AddRecentFile(GetSetting(appName, SectionRecentFiles, CStr(i), ""))
        Next i
    End Sub
End Class
