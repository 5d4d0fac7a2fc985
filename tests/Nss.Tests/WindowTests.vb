Imports System.IO
Imports System.Windows.Forms
Imports libStreamstatsDB
Imports Xunit

''' <summary>The main window and the scenario window in the test process, on the sample database. Expected
''' values are worked out by hand from its equations: Piedmont at 25 square miles and 45 inches gives a
''' 2-year peak of 0.28*25^0.72*45^1.4 = 586 ft3/s; Eastland Urban at 10 square miles and 30 percent
''' impervious on that rural scenario gives 586*(10/25)^0.7*1.3^1.8 = 495 ft3/s (14.0 m3/s).</summary>
Public Class WindowTests
    Implements IDisposable

    ''' <summary>
    ''' This is the label in column 1 of the parameter grid, which Fill matches with "name=value"
    ''' entries.
    ''' </summary>
    Private Const Precip As String = "Mean Annual Precipitation"
    ''' <summary>
    ''' Each test instance shows its own main window on a fresh project; Dispose closes it along
    ''' with any helpers still waiting.
    ''' </summary>
    Private ReadOnly Main As Form = ShowMain()

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
    End Sub

    ''' <summary>
    ''' The urban scenario is made second, so it takes the only rural scenario as its rural one. The
    ''' windows name them "Rural 1" and "Urban 1".
    ''' </summary>
    Private Sub RuralAndUrban()
        NewScenario(Main, False, "25", "Piedmont", Precip & "=45")
        NewScenario(Main, True, "10", "Eastland Urban", "Percent Impervious=30")
    End Sub

    <Fact>
    Public Sub ScenariosShowTheirSummariesAndEstimatesInTheUnitsChosenInOptions()
        RuralAndUrban()
        ' Index 0 is the rural side of the main window and 1 the urban side.
        Assert.Contains("Piedmont (100 percent of area)", CType(Ctl(Main, "_txtSummary_0"), TextBox).Text)
        Assert.Contains("PK2                586      331     1040", Estimate(Main, 0))
        Assert.Contains("PK2                495      30", Estimate(Main, 1))
        ' The collection is keyed by the lowercased name, while Name keeps its case.
        Assert.Equal("rural 1", Project.RuralScenarios.Keys(0))
        ' Same checks that the urban scenario holds the rural object itself, not an equal copy.
        Assert.Same(Project.RuralScenarios(0), Project.UrbanScenarios(0).RuralScenario)
        ' Options: metric units; the urban estimate takes the rural flows in the new units too
        CObj(Main).mnuOptions_Click(Nothing, Nothing)
        Dim options As Form = Application.OpenForms("frmStart")
        CType(Ctl(options, "_optUnits_1"), RadioButton).Checked = True
        CType(Ctl(options, "txtUser"), TextBox).Text = "Tester"
        Click(options, "cmdOk")
        Assert.True(Project.Metric)
        Assert.Equal("Tester", Project.UserName)
        ' Metric values are the cubic-foot ones times about 0.0283: 586 gives 16.6, 331 gives 9.38
        ' and 1040 gives 29.4.
        Assert.Contains("PK2                16.6     9.38     29.4", Estimate(Main, 0))
        Assert.Contains("PK2                14       30", Estimate(Main, 1))
    End Sub

    <Fact>
    Public Sub SaveAsReportAndClosingWriteTheFilesChosen()
        RuralAndUrban()
        CType(Ctl(Main, "txtName"), TextBox).Text = "Alder Creek"
        Dim dir As String = NewTempDir(), status As String = Path.Combine(dir, "site.nss"), report As String = Path.Combine(dir, "site.txt")
        ' The answer is queued before the click because the handler blocks in the modal file
        ' dialog until the helper types the name.
        AnswerDialog("Save NSS Report", report)
        CObj(Main).mnuReport_Click(Nothing, Nothing)
        Dim text As String = File.ReadAllText(report)
        ' The site line carries the project name and the name of state 01.
        Assert.Contains("Site: Alder Creek, Eastland", text)
        Assert.Contains("Results for:  Urban 1", text)
        Assert.Contains("PK2                495      30", text)
        ' Cancelled, Save As writes nothing: the report chosen last stays
        AnswerDialog("Save NSS Status File", Nothing)
        CObj(Main).mnuSaveAs_Click(Nothing, Nothing)
        Assert.Equal(text, File.ReadAllText(report))
        AnswerDialog("Save NSS Status File", status)
        CObj(Main).mnuSaveAs_Click(Nothing, Nothing)
        Dim xml As String = File.ReadAllText(status)
        Assert.Contains("<NSSproject name=""Alder Creek""", xml)
        Assert.Contains("<NSSScenario name=""Urban 1"" urban=""True"" ruralname=""Rural 1"" area=""10"">" & vbCrLf & "<NSSRegion name=""Eastland Urban"" DRNAREA=""10"" LC11IMP=""30""/>", xml)
        ' Closing writes the project once more to its file name; the text equals what Save As
        ' wrote.
        Main.Close()
        Assert.Equal(xml, File.ReadAllText(Project.filename))
    End Sub

    <Fact>
    Public Sub OpenReadsAStatusFileAndReportsOneThatIsNot()
        Dim dir As String = NewTempDir(), good As String = Path.Combine(dir, "good.nss"), bad As String = Path.Combine(dir, "bad.nss")
        RuralAndUrban()
        ' The first window's XML is the good file, so the reopen checks a round trip.
        File.WriteAllText(good, Project.XML)
        File.WriteAllText(bad, "not a status file")
        ' A new window on a fresh project means the combo box can list only what the file brought
        ' in.
        CloseAll()
        Dim main As Form = ShowMain()
        AnswerDialog("Open Status File", good)
        CObj(main).mnuOpen_Click(Nothing, Nothing)
        Assert.Equal({"Rural 1"}, CType(Ctl(main, "cboScenarioRural"), ComboBox).Items.Cast(Of String))
        Assert.Contains("PK2                495", Estimate(main, 1))
        AnswerDialog("Open Status File", bad)
        ' The helper starts before the click, since the modal message box blocks mnuOpen_Click
        ' until it is dismissed.
        Dim box As Process = DismissBox("^NSS$")
        CObj(main).mnuOpen_Click(Nothing, Nothing)
        Assert.True(box.WaitForExit(5000), "no message")
    End Sub

    ''' <summary>The File menu's recent status files, entries 1 on of mnuRecent.</summary>
    Private Shared Function RecentFiles(ByVal main As Form) As String()
        ' mnuRecent is a control array indexed by Short; the loop skips entry 0 and reads entries
        ' 1 to Count-1.
        Dim recent As Object = CObj(main).mnuRecent
        Return Enumerable.Range(1, recent.Count() - 1).Select(Function(i) CStr(recent(CShort(i)).Text)).ToArray
    End Function

    <Fact>
    Public Sub StatusFilesSavedAreListedAtTheNextStartReopenedFromTheListAndDroppedWhenGone()
        Dim dir As String = NewTempDir(), first As String = Path.Combine(dir, "first.nss"), second As String = Path.Combine(dir, "second.nss")
        CloseAll()
        ' SaveSetting writes to the VB settings store, which outlives a run; blanking entry 1
        ' clears what an earlier run left there.
        SaveSetting("NSS", "Recent Files", "1", "")
        Dim main As Form = ShowMain()
        AnswerDialog("Save NSS Status File", first)
        ' first.nss holds an empty project, and second.nss holds one with Rural 1.
        CObj(main).mnuSaveAs_Click(Nothing, Nothing)
        NewScenario(main, False, "25", "Piedmont", Precip & "=45")
        AnswerDialog("Save NSS Status File", second)
        CObj(main).mnuSaveAs_Click(Nothing, Nothing)
        CloseAll()
        main = ShowMain()
        ' The file saved last comes first, numbered with & accelerators.
        Assert.Equal({"&1 second.nss", "&2 first.nss"}, RecentFiles(main))
        CObj(main).mnuRecent(1).PerformClick()
        Assert.Equal({"Rural 1"}, CType(Ctl(main, "cboScenarioRural"), ComboBox).Items.Cast(Of String))
        ' A file that is gone is dropped, with a message, and stays dropped at the next start
        File.Delete(first)
        Dim box As Process = DismissBox("^Recent File Error$", "Escape")
        CObj(main).mnuRecent(2).PerformClick()
        Assert.True(box.WaitForExit(5000), "no message")
        Assert.Equal({"&1 second.nss"}, RecentFiles(main))
        CloseAll()
        ' The entry stays dropped in a new window, so the removal was saved to the settings.
        Assert.Equal({"&1 second.nss"}, RecentFiles(ShowMain()))
    End Sub

    <Theory>
    <InlineData(0, False, "Piedmont|Coastal Plain")>
    <InlineData(1, False, "Eastland Zero Flow")>
    <InlineData(2, False, "Eastland Low Flow")>
    <InlineData(0, True, "Eastland Urban|National Urban")>
    Public Sub TheScenarioWindowListsTheRegionsOfTheAnalysisTypeAndSide(ByVal type As Integer, ByVal urban As Boolean, ByVal names As String)
        ' The analysis-type option (index type) and the rural or urban button together decide
        ' which regions the scenario window lists.
        CType(Ctl(Main, "_optAnalysisType_" & type), RadioButton).Checked = True
        Click(Main, If(urban, "cmdNewUrban", "cmdNewRural"))
        Assert.Equal(names.Split("|"c), Regions)
    End Sub

    <Fact>
    Public Sub AProbabilityScenarioTakesTheFlagsOfItsRegionAndKeepsItWhenEdited()
        CType(Ctl(Main, "_optAnalysisType_1"), RadioButton).Checked = True
        NewScenario(Main, False, "20", "Eastland Zero Flow", Precip & "=45")
        Dim scen As nssScenario = Project.RuralScenarios(0)
        ' ProbEqtn and LowFlow come from the Eastland Zero Flow region, and prediction intervals
        ' are off.
        Assert.True(scen.ProbEqtn And scen.LowFlow And Not scen.UsePredInts)
        Assert.Contains("Percent", Estimate(Main, 0))
        Click(Main, "cmdEditRural")
        Assert.Equal({"Eastland Zero Flow"}, Regions)
        ' Editing keeps analysis type 1 rather than resetting it; 1S is the Short the property
        ' holds.
        Assert.Equal(1S, Project.AnalysisType)
    End Sub

    <Fact>
    Public Sub EditingReplacesTheScenarioAndItsUrbanUsersFollowCancelLeavesIt()
        RuralAndUrban()
        Click(Main, "cmdEditRural")
        CType(Ctl(EditForm, "txtName"), TextBox).Text = "Other name"
        Click(EditForm, "cmdCancel")
        Assert.Equal("Rural 1", Project.RuralScenarios(0).Name)
        Click(Main, "cmdEditRural")
        CType(Ctl(EditForm, "txtName"), TextBox).Text = "Rural A"
        ' Row 1 is Mean Annual Precipitation. Column 2 holds the value, so 45 becomes 50.
        CType(Ctl(EditForm, "grdParms"), DataGridView).Rows(1).Cells(2).Value = "50"
        Click(EditForm, "cmdOK")
        ' The old key is removed and the new one added, and the urban scenario follows the
        ' replacement object.
        Assert.Equal({"rural a"}, Project.RuralScenarios.Keys)
        Assert.Same(Project.RuralScenarios(0), Project.UrbanScenarios(0).RuralScenario)
        ' 0.28*25^0.72*50^1.4 = 680; urban 680*(10/25)^0.7*1.3^1.8 = 574
        Assert.Contains("PK2                680", Estimate(Main, 0))
        Assert.Contains("PK2                574", Estimate(Main, 1))
        Click(Main, "cmdDeleteUrban")
        Assert.Equal(0, Project.UrbanScenarios.Count)
        ' Deleting the only urban scenario leaves this text in place of a summary.
        Assert.Equal("No Scenarios Available", CType(Ctl(Main, "_txtSummary_1"), TextBox).Text)
    End Sub

    <Theory>
    <InlineData("Rural 1", "25", "25")>
    <InlineData("Rural 2", "25", "20")>
    <InlineData("Rural 2", "", "")>
    Public Sub TheScenarioWindowRefusesATakenNameAreasThatDisagreeAndMissingValues(ByVal name As String, ByVal area As String, ByVal regionArea As String)
        NewScenario(Main, False, "25", "Piedmont", Precip & "=45")
        Click(Main, "cmdNewRural")
        CType(Ctl(EditForm, "txtName"), TextBox).Text = name
        ' Three cases are refused: the name Rural 1 is taken, an area of 25 disagrees with a
        ' Drainage Area of 20, and both are empty. Each shows an "NSS" box, and the count stays 1.
        Fill(area, "Piedmont", Precip & "=45", "Drainage Area=" & regionArea)
        Dim box As Process = DismissBox("^NSS$")
        Click(EditForm, "cmdOK")
        Assert.True(box.WaitForExit(5000), "no message")
        Assert.Equal(1, Project.RuralScenarios.Count)
    End Sub

    <Fact>
    Public Sub ChangingTheStateAsksBeforeItClearsTheScenarios()
        NewScenario(Main, False, "25", "Piedmont", Precip & "=45")
        Dim states As ComboBox = Ctl(Main, "cboState")
        ' Escape declines the state change: the combo box goes back to index 0 and the scenario
        ' stays.
        AnswerDialog("^nss$", Nothing)
        states.SelectedIndex = 1
        Assert.Equal(0, states.SelectedIndex)
        Assert.Equal(1, Project.RuralScenarios.Count)
        ' With DismissBox's default key the change goes through, to state Westland, and the
        ' scenarios are cleared.
        DismissBox("^nss$")
        states.SelectedIndex = 1
        Assert.Equal("Westland", Project.State.Name)
        Assert.Equal(0, Project.RuralScenarios.Count)
    End Sub
End Class
