Imports System.IO
Imports System.Windows.Forms
Imports libStreamstatsDB
Imports Xunit
Imports ZedGraph

Public Class ScreenTests
    ''' <summary>
    ''' This is the PK2 of Rural 1 in the EastWeighted project. It is checked as the first point of
    ''' the frequency plot and as the hydrograph peak.
    ''' </summary>
    Private Const WeightedPK2 As Double = 264.6677

    <Theory>
    <InlineData(1, 265)>
    <InlineData(2, 263)>
    <InlineData(3, 248)>
    Public Sub WeightAddsAWeightedCopyWhoseEstimatesAreShown(ByVal aType As Integer, ByVal aPK2 As Integer)
        Dim lProject As nssProject = Start(East)
        Dim lMain As Object = ShowForm("frmNSS")
        CType(lMain.cmdWeight, Button).PerformClick()
        Dim lWeight As Form = OpenForm("frmEditWeight")
        Ctl(Of ComboBox)(lWeight, "cboWeightType").SelectedIndex = aType
        Ctl(Of TextBox)(lWeight, "txtAreaGaged").Text = "12"
        Dim lGrid As DataGridView = Ctl(Of DataGridView)(lWeight, "grdWeight")
        Assert.Equal("PK2", lGrid.Rows(0).Cells(0).Value)
        lGrid.Rows(0).Cells(1).Value = "250"
        lGrid.Rows(0).Cells(2).Value = "10"
        lGrid.Rows(0).Cells(3).Value = "0.01"
        Ctl(Of Button)(lWeight, "cmdOK").PerformClick()
        ' The weighted copy is added as rural scenario 2 and becomes current; the source, scenario
        ' 0, keeps weight type 0.
        Assert.Equal("Rural 1 (weighted)", lProject.RuralScenarios(2).Name)
        Assert.Equal(2, lProject.CurrentRuralScenario)
        Assert.Equal(0, lProject.RuralScenarios(0).Weight.WeightType)
        ' The regex checks that PK2, some spaces, the peak and a space appear on the rural
        ' estimate line.
        Assert.Matches("PK2 +" & aPK2 & " ", lMain.txtEstimate(0).Text)

        ' Weighting it again edits its weights in place; None takes them off again
        CType(lMain.cmdWeight, Button).PerformClick()
        ' A second click on the current weighted copy opens its own weights, which still hold 250.
        lWeight = OpenForm("frmEditWeight")
        Assert.Equal("250", CStr(Ctl(Of DataGridView)(lWeight, "grdWeight").Rows(0).Cells(1).Value))
        Ctl(Of ComboBox)(lWeight, "cboWeightType").SelectedIndex = 0
        Ctl(Of Button)(lWeight, "cmdOK").PerformClick()
        ' Type 0 takes the weights off the copy in place: the count stays 3 and PK2 goes back to
        ' 303.
        Assert.Equal(3, lProject.RuralScenarios.Count)
        Assert.Matches("PK2 +303 ", lMain.txtEstimate(0).Text)
    End Sub

    <Fact>
    Public Sub AnEntryThatIsNoNumberKeepsTheWeightsOpen()
        Dim lProject As nssProject = Start(East)
        lProject.RuralScenarios(0).EditWeight()
        Dim lWeight As Form = OpenForm("frmEditWeight")
        Ctl(Of ComboBox)(lWeight, "cboWeightType").SelectedIndex = 1
        Ctl(Of DataGridView)(lWeight, "grdWeight").Rows(1).Cells(1).Value = "ten"
        Using lBox As Process = DismissBox("NSS Weight")
            ' Messages are switched back on so that the "NSS Weight" box appears for the helper to
            ' dismiss.
            ssMessageBox("ENABLEMESSAGES")
            Ctl(Of Button)(lWeight, "cmdOK").PerformClick()
            Assert.True(lBox.WaitForExit(10000))
        End Using
        ' The rejected entry leaves the form open and the scenario unweighted.
        Assert.False(lWeight.IsDisposed)
        Assert.Equal(0, lProject.RuralScenarios(0).Weight.WeightType)
    End Sub

    <Fact>
    Public Sub FrequencyPlotDrawsTheNonLowFlowScenariosOnAProbabilityScale()
        Start(EastWeighted)
        Dim lMain As Object = ShowForm("frmNSS")
        CType(lMain.cmdFrequency, Button).PerformClick()
        Dim lPane As GraphPane = Ctl(Of ZedGraphControl)(OpenForm("frmFreq"), "zgcFreq").GraphPane
        ' Only scenarios that are not low-flow get curves.
        Assert.Equal({"Rural 1", "Urban 1", "Urban N"}, lPane.CurveList.Select(Function(c) c.Label.Text))
        Dim lRural As CurveItem = lPane.CurveList("Rural 1")
        ' The four points are the intervals 2, 10, 100 and 500 years.
        Assert.Equal(4, lRural.Points.Count)
        ' The 2-year interval (exceedance 0.5) sits at deviate 0, the 100-year one at 2.33
        Assert.Equal(0, lRural.Points(0).X, 2)
        Assert.Equal(2.33, lRural.Points(2).X, 2)
        Assert.Equal(WeightedPK2, lRural.Points(0).Y, 3)
        Assert.Equal({"2", "10", "100", "500"}, lPane.GraphObjList.OfType(Of TextObj).Select(Function(t) t.Text))
        ' The discharge axis spans 100 to 10000.
        Assert.Equal({100.0, 10000.0}, {lPane.YAxis.Scale.Min, lPane.YAxis.Scale.Max})
    End Sub

    <Fact>
    Public Sub HydrographPlotsAndListsTheWeightedPeakShapedAtTheLagFractions()
        Start(EastWeighted)
        Dim lHyd As Object = ShowForm("frmHyd")
        Dim lLags As List(Of atcControls.atcText) = LagBoxes(lHyd)
        Assert.False(lLags(1).Enabled)
        ' The lags are 2 hours for Rural 1, 3 for Urban 1 and 4 for Urban N.
        lLags(0).ValueDouble = 2
        lLags(2).ValueDouble = 3
        lLags(3).ValueDouble = 4
        lHyd.cboInterval.SelectedIndex = 0
        CType(lHyd._cmdHyd_0, Button).PerformClick()
        Dim lPane As GraphPane = CType(OpenForm("atcGraphForm"), atcGraph.atcGraphForm).ZedGraphCtrl.GraphPane
        Assert.Equal(3, lPane.CurveList.Count)
        Dim lRural As CurveItem = lPane.CurveList("Rural 1")
        Assert.Equal(45, lRural.Points.Count)
        ' Point i lies at (0.25+0.05i) times the lag. With lag 2, point 0 is at 0.5 h with 0.12 of
        ' the peak, point 14 at 1.9 h with the whole peak, and point 44 at 4.9 h with 0.1 of the
        ' peak.
        For Each lStep As Double() In {New Double() {0, 0.12}, New Double() {14, 1.0}, New Double() {44, 0.1}}
            Assert.Equal((0.25 + 0.05 * lStep(0)) * 2, lRural.Points(lStep(0)).X, 6)
            Assert.Equal(lStep(1) * WeightedPK2, lRural.Points(lStep(0)).Y, 2)
        Next
        ' The first points are 0.25 × 3 = 0.75 and 0.25 × 4 = 1.0.
        Assert.Equal(0.75, lPane.CurveList("Urban 1").Points(0).X, 6)
        Assert.Equal(1.0, lPane.CurveList("Urban N").Points(0).X, 6)
        ' The axes run from 0 to the scaled largest discharge and the longest time, also when a shorter lag comes last
        Assert.Equal({0.0, 500.0, 0.0, 10.0}, {lPane.YAxis.Scale.Min, lPane.YAxis.Scale.Max, lPane.XAxis.Scale.Min, lPane.XAxis.Scale.Max})
        ' With Urban N at lag 1 it ends at 2.45, and the longest curve is Urban 1 at 7.35, which
        ' gives an axis maximum of 8.
        lLags(3).ValueDouble = 1
        CType(lHyd._cmdHyd_0, Button).PerformClick()
        Assert.Equal(8.0, CType(OpenForm("atcGraphForm"), atcGraph.atcGraphForm).ZedGraphCtrl.GraphPane.XAxis.Scale.Max)

        CType(lHyd._cmdHyd_1, Button).PerformClick()
        ' The list pairs a time column with a flow column for each scenario. Row 1 is point 0 (0.5
        ' h, 0.12 × 264.67 = 31.8), row 15 is the peak and row 45 is the time 4.9.
        Dim lList As atcControls.atcGridSource = Ctl(Of atcControls.atcGrid)(OpenForm("frmList"), "agdList").Source
        Assert.Equal({"Time (hours)", "Rural 1", "Time (hours)", "Urban 1"}, {0, 1, 2, 3}.Select(Function(c) lList.CellValue(0, c)))
        Assert.Equal("0.5", lList.CellValue(1, 0).Trim)
        Assert.Equal("31.8", lList.CellValue(1, 1).Trim)
        Assert.Equal("265", lList.CellValue(15, 1).Trim)
        Assert.Equal("4.9", lList.CellValue(45, 0).Trim)
    End Sub

    <Fact>
    Public Sub BasinLengthGivesTheLagOfNationalUrbanScenariosOnly()
        Start(East)
        Dim lHyd As Object = ShowForm("frmHyd")
        Dim lLags As List(Of atcControls.atcText) = LagBoxes(lHyd)
        ' Only the national urban scenario, lag box 3, takes a lag from basin length, and the box
        ' is locked while chkBasLen is checked. Box 2 stays 0.
        Ctl(Of atcControls.atcText)(lHyd, "atxBasinLength").Text = "10"
        ' Basin length 10 mi, BDF 6, 20 percent impervious, 40 in precipitation, slope 20 ft/mi, 2 in rainfall
        Dim lLag As Double = 0.003 * 10 ^ 0.71 * 7 ^ 0.34 * 30 ^ 2.53 * 40 ^ -0.44 * 20 ^ -0.2 * 2 ^ -0.14
        Assert.Equal(lLag, lLags(3).ValueDouble, 6)
        Assert.False(lLags(3).Enabled)
        Assert.Equal(0, lLags(2).ValueDouble)
        lHyd.chkBasLen.CheckState = CheckState.Unchecked
        Assert.True(lLags(3).Enabled)
    End Sub

    <Fact>
    Public Sub AllIntervalsAreTheSortedDistinctIntervalsOfTheNonLowFlowScenarios()
        Dim lProject As nssProject = Start(East)
        Dim lWest As New nssProject
        lWest.LoadNSSdatabase(Database)
        lWest.XML = "<NSSproject name=""W"" username="""" state=""02"" metric=""True""><NSSScenario name=""Rural W"" urban=""False"" area=""50"">" &
            "<NSSRegion name=""Highlands"" DRNAREA=""50"" PRECIP=""1200""/></NSSScenario></NSSproject>"
        ' Rural 1 gives 2, 10, 100, 500, Low 7 twice (left out), the Highlands 2, 5, 10, 25, 50, 100, 200, 500
        lProject.UrbanScenarios.Add("rural w", lWest.RuralScenarios(0))
        ' Both parameters are ByRef, so Invoke writes the count and the array back into lArgs.
        Dim lArgs() As Object = {0, Nothing}
        Nss.GetType("nss.modNss2").GetMethod("AllIntervals").Invoke(Nothing, lArgs)
        Assert.Equal(8, lArgs(0))
        Assert.Equal(New Single() {2, 5, 10, 25, 50, 100, 200, 500}, lArgs(1))
        lProject.Clear()
        ' After Clear, the 5 passed in is overwritten with 0, and the array holds a single 0.
        lArgs = {5, Nothing}
        Nss.GetType("nss.modNss2").GetMethod("AllIntervals").Invoke(Nothing, lArgs)
        Assert.Equal(0, lArgs(0))
        Assert.Equal(New Single() {0}, lArgs(1))
    End Sub

    <Fact>
    Public Sub AboutShowsTheDatabaseAndWhenItWasLastEdited()
        Dim lProject As nssProject = Start(East)
        Dim lMain As Object = ShowForm("frmNSS")
        lMain.mnuHelpAbout_Click(Nothing, EventArgs.Empty)
        Dim lText As String = String.Join("|", OpenForm("frmAbout").Controls.OfType(Of System.Windows.Forms.Label).Select(Function(l) l.Text))
        Assert.Contains("Database: " & lProject.DB.FileName, lText)
        Assert.Contains("Last edited: 2025-01-15 (sample database)", lText)
        Assert.Contains("Version ", lText)
    End Sub

    <Fact>
    Public Sub SelectDatabaseLoadsTheFileChosen()
        Dim lProject As nssProject = Start("<NSSproject name=""E"" username="""" state=""01"" metric=""False""></NSSproject>")
        Dim lOther As String = Path.Combine(NewTempDir(), "other.mdb")
        File.Copy(Database, lOther)
        ' The copy gets a new LastEdited and a new PK2 equation, so the checks below can tell
        ' which database was loaded.
        Using lSql As Process = Process.Start("sqlite3", lOther & " ""UPDATE DBINFO SET LastEdited='2025-03-01'; UPDATE DepVars SET Equation='0.56*DRNAREA' WHERE DepVarID=1""")
            lSql.WaitForExit()
        End Using
        Dim lMain As Object = ShowForm("frmNSS")
        ' The user types the file's path in the file dialog and presses Enter
        Using lTypist As Process = DismissBox("Please locate NSS or StreamStats database version 6", text:=lOther)
            lMain.mnuDatabase_Click(Nothing, EventArgs.Empty)
            lTypist.WaitForExit(10000)
        End Using
        Assert.Equal(lOther, lProject.DB.FileName)
        Assert.Equal("2025-03-01", lProject.DB.LastEdited)
        ' New estimates take the equations of the chosen database
        Assert.Equal("0.56*DRNAREA", lProject.State.Regions.ItemByKey("Piedmont").DepVarByName("PK2").Equation)
    End Sub
End Class
