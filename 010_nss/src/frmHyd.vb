' Builds a flood hydrograph for each selected rural and urban scenario at one recurrence interval,
' and shows the results either as a graph or as a grid listing. frmHyd_Load creates one checkbox
' and one lag-time box per scenario, rural scenarios first and then urban ones, in the parallel
' lists chkScen and atxLagTime. Index s in either list therefore refers to the same scenario.
' EstimateLag fills in lag times for national urban scenarios from the basin length whenever that
' length or its checkbox changes. cmdHyd_Click checks that every selected scenario has a positive
' lag, then calls CalcHyd in graph mode or list mode. CalcHyd scales the disch_ratio table by each
' scenario's discharge for the chosen interval and places it on a time axis stretched by that
' scenario's lag.
Option Strict Off
Option Explicit On

Imports atcUtility
Imports MapWinUtility
Imports ZedGraph
Imports atcGraph.modGraph
Friend Class frmHyd
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Last basin length read by EstimateLag; frmHyd_Load writes it back into the text box when it
    ''' is positive, so the value reappears if this form instance is loaded again.
    ''' </summary>
    Dim basin_length As Double
    ''' <summary>
    ''' One lag-time box per scenario: an index below RuralScenarios.Count is a rural scenario, and
    ''' any other index s is urban scenario s - RuralScenarios.Count.
    ''' </summary>
    Dim atxLagTime As New List(Of atcControls.atcText)
    ''' <summary>
    ''' Checked boxes mark the scenarios that get a curve; a scenario with a disabled box is never
    ''' checked.
    ''' </summary>
    Dim chkScen As New List(Of System.Windows.Forms.CheckBox)

    ''' <summary>
    ''' Computes lag from basin length L only for urban scenarios whose first user region has state
    ''' code "00", as a product of power terms:
    ''' 0.003*L^0.71*(13-p5)^0.34*(p4+10)^2.53*p3^-0.44*p1^-0.2*p2^-0.14, where pN is UserParms(N).
    ''' For example, L = 10 gives 0.003*5.13 ≈ 0.0154 before the other factors are applied.
    ''' </summary>
    Private Sub EstimateLag()
        basin_length = atxBasinLength.ValueDouble
        Dim LagTime As Double
        Dim urbanStats As libStreamstatsDB.userRegion
        If chkBasLen.CheckState = CheckState.Checked And basin_length > 0 Then
            For s As Integer = Project.RuralScenarios.Count To chkScen.Count - 1
                ' The scenario is found by the lowercased checkbox text, which frmHyd_Load set to
                ' the scenario name; only the first user region supplies the parameters.
                urbanStats = Project.UrbanScenarios.ItemByKey(LCase(chkScen(s).Text)).UserRegions(0)
                If urbanStats.region.State.Code = "00" Then 'NATIONAL
                    LagTime = 0.003 * (basin_length ^ 0.71)
                    LagTime = LagTime * ((13.0 - urbanStats.UserParms(5).getValue(False)) ^ 0.34)
                    LagTime = LagTime * (urbanStats.UserParms(4).getValue(False) + 10.0) ^ 2.53
                    LagTime = LagTime * urbanStats.UserParms(3).getValue(False) ^ -0.44
                    LagTime = LagTime * urbanStats.UserParms(1).getValue(False) ^ -0.2
                    LagTime = LagTime * urbanStats.UserParms(2).getValue(False) ^ -0.14
                    atxLagTime(s).ValueDouble = LagTime
                    ' The estimated box is locked and its scenario is selected, so the computed
                    ' lag is used as is; unchecking chkBasLen unlocks it again.
                    atxLagTime(s).Enabled = False
                    chkScen(s).CheckState = CheckState.Checked
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' hydro_time and actual_hydro are Static, so they keep their contents between calls and are
    ''' overwritten curve by curve. Each loop pass refills actual_hydro before that scenario's curve
    ''' or columns are produced.
    ''' </summary>
    Private Sub CalcHyd(ByRef useGraph As Boolean)
        Static hydro_time(HYDRO_SIZE - 1) As Double
        Static actual_hydro(HYDRO_SIZE - 1) As Double
        ' Starts far below any real discharge, so the first ordinate always replaces it.
        Dim maxcfs As Double = -100000.0#
        ' The longest time over all curves, for the shared X scale.
        Dim maxhrs As Double = 0
        Dim i As Integer
        Dim x As Integer
        Dim errno As String
        Dim LagTime As Double
        Dim LagFraction As Double
        Dim Scenario As libStreamstatsDB.nssScenario
        Dim zgcHyd As ZedGraphControl
        Dim axis As Axis
        Dim atcHyd As atcGraph.atcGraphForm
        Dim col As Integer
        Dim AddedPeaks As Double
        Dim AllDepVars As atcCollection
        Dim key As String
        Dim ListForm As frmList
        Dim GraphPane As ZedGraph.GraphPane

        col = 0
        ' Each step stores a label in errno before it runs, so the error message can name the step
        ' that failed.
        On Error GoTo ErrHandler
        If Not IsNumeric(cboInterval.Text) Then
            MsgBox("Must select a return interval before plotting", , "NSS Hydrograph")
            Exit Sub
        End If

        Dim T As String
        Dim yLbl As String

        T = "Time (hours)"
        If Project.Metric Then
            yLbl = "Discharge (cubic meters per second)"
        Else
            yLbl = "Discharge (cubic feet per second)"
        End If
        errno = "CSng(cboInterval.Text)"
        ' The interval passes through Single, which is why the match against dependent-variable
        ' intervals below uses a 0.001 tolerance instead of equality.
        Dim rInt As Double = CSng(cboInterval.Text)
        ' Lag of the previous curve. Because cmdHyd_Click rejects lags of 0 or less, the first
        ' curve always computes its time steps.
        Dim lLagTime As Double = 0
        Dim lCurve As LineItem = Nothing
        If useGraph Then
            errno = "Set agrform = New atcGraph"
            atcHyd = New atcGraph.atcGraphForm
            atcHyd.Height = 630
            atcHyd.Width = 880
            zgcHyd = atcHyd.ZedGraphCtrl
            frmFreq.InitGraph(zgcHyd)
            GraphPane = zgcHyd.MasterPane.PaneList(0)
            axis = GraphPane.YAxis
            axis.IsVisible = True
            axis.Scale.IsVisible = True
        Else
            ListForm = New frmList
            ListForm.agdList.Source = New atcControls.atcGridSource
            ListForm.agdList.Source.FixedRows = 1
        End If

        'calculate times for each scenario once
        For s As Integer = 0 To chkScen.Count - 1
            ' Zero means "interval not found"; it is reset for each scenario so one scenario's
            ' peak cannot carry over to the next.
            AddedPeaks = 0.0#

            errno = "If chkEstimate(" & s & ").Value = vbChecked"


            If chkScen(s).CheckState = CheckState.Checked Then
                If s < Project.RuralScenarios.Count Then
                    errno = "Scenario = Project.RuralScenarios(" & s & ")"
                    Scenario = Project.RuralScenarios(s)
                Else 'new R4, 2010 urban scenarios
                    x = s - Project.RuralScenarios.Count
                    errno = "Set Scenario = Project.UrbanScenarios(" & x & ")"
                    Scenario = Project.UrbanScenarios(x)
                End If


                AllDepVars = Scenario.AllDepVars()

                LagTime = atxLagTime(s).ValueDouble

                Dim weightedDischarges() As Double
                ' The weighted discharges come in the same order as AllDepVars.Keys, so KeyIndex
                ' counts keys to find the position of the matching interval.
                weightedDischarges = Scenario.WeightedDischarges(AllDepVars)
                Dim KeyIndex As Integer
                KeyIndex = 0
                For Each key In AllDepVars.Keys
                    ' The key matches when its numeric interval equals the chosen one within
                    ' 0.001, for example a key that gives 100 when the user picks 100.
                    If Math.Abs(libStreamstatsDB.nssDepVar.GetNumericInterval(key) - rInt) < 0.001 Then
                        AddedPeaks = weightedDischarges(KeyIndex)
                        Exit For
                    End If
                    KeyIndex = KeyIndex + 1
                Next

                ' A discharge that is found but equals exactly 0 is also reported as unavailable.
                If AddedPeaks = 0 Then
                    MsgBox("Unable to generate hydrograph for " & Scenario.Name & vbCr & "The specified interval is not available for this estimate.", MsgBoxStyle.Information, "Hydrograph")
                Else

                    ' Times are recomputed only when the lag differs from the previous curve's
                    ' lag; scenarios that share a lag reuse hydro_time.
                    If LagTime <> lLagTime Then
                        errno = "calculating time values"
                        LagFraction = 0.25

                        'time steps, calculate for each scenario since lag could be different
                        For i = 0 To HYDRO_SIZE - 1
                            ' Time i is (0.25 + 0.05*i) times the lag; with a lag of 2 hours the
                            ' steps are 0.5, 0.6, 0.7 hours and so on.
                            hydro_time(i) = LagFraction * LagTime
                            LagFraction = LagFraction + 0.05
                        Next
                    End If

                    lLagTime = LagTime

                    errno = "For i = 0 To HYDRO_SIZE - 1"
                    For i = 0 To HYDRO_SIZE - 1
                        ' The ordinate is the ratio table times the peak. maxcfs and maxhrs keep
                        ' growing across all scenarios so both axes fit every curve.
                        actual_hydro(i) = disch_ratio(i) * AddedPeaks
                        If actual_hydro(i) > maxcfs Then maxcfs = actual_hydro(i)
                        If hydro_time(i) > maxhrs Then maxhrs = hydro_time(i)
                    Next
                    If useGraph Then
                        errno = "Set curve data for Scenario " & Scenario.Name
                        ' Each colour component is 124 plus a rounded random 0..128, giving
                        ' 124..252, which keeps lines light but visible.
                        Dim curveColor As System.Drawing.Color = System.Drawing.Color.FromArgb(255, 124 + CInt(Rnd() * 128), 124 + CInt(Rnd() * 128), 124 + CInt(Rnd() * 128))
                        lCurve = GraphPane.AddCurve(Scenario.Name, hydro_time, actual_hydro, curveColor, SymbolType.None)
                        lCurve.Line.Width = 2
                    Else
                        ' Each listed scenario takes two columns, its time and then its discharge.
                        ' Row 0 holds headers and rows 1..HYDRO_SIZE hold the values, so col
                        ' advances by two per listed scenario.
                        With ListForm.agdList.Source
                            .CellValue(0, col) = T
                            col = col + 1
                            .CellValue(0, col) = Scenario.Name
                            For i = 1 To HYDRO_SIZE
                                .CellValue(i, col - 1) = DoubleToString(hydro_time(i - 1), 5)
                                .CellValue(i, col) = DoubleToString(SignificantDigits(actual_hydro(i - 1), 3), 11)
                            Next
                        End With
                        col = col + 1
                    End If
                End If
            End If
        Next
        If useGraph Then
            With GraphPane
                ' Both axes are scaled from 0 up to the largest value seen over all curves.
                Scalit(0, maxcfs, False, .YAxis.Scale.Min, .YAxis.Scale.Max)
                .YAxis.Type = AxisType.Linear
                .XAxis.Type = AxisType.Linear

                'Scale the axes
                Scalit(0, maxhrs, False, .XAxis.Scale.Min, .XAxis.Scale.Max)

                'Set axis labels
                .XAxis.Title.Text = "Time (hours)" & vbCrLf & "Hydrograph for " & cboInterval.Text & "-yr interval" & vbCrLf & "NOTE:  May not represent actual hydrograph"
                .YAxis.Title.Text = yLbl

            End With
            ' AxisChange recomputes the layout after the scale edits; Invalidate and Refresh then
            ' repaint with it.
            zgcHyd.AxisChange()
            zgcHyd.Invalidate()
            zgcHyd.Refresh()
            'for some reason the graph doesn't get the correct scaling until it is refresh outside of the intial call
            Dim menuitems As Windows.Forms.Menu.MenuItemCollection = atcHyd.Menu.MenuItems
            Dim mi As Integer
            ' The loop walks backward so that removing an item does not shift the indices still to
            ' be visited. It removes the whole Analysis menu and the first two File items; index 1
            ' goes before index 0 so both removals hit the original items.
            For mi = menuitems.Count - 1 To 0 Step -1
                Select Case menuitems(mi).Text
                    Case "Analysis"
                        menuitems.RemoveAt(mi)
                    Case "File"
                        menuitems(mi).MenuItems.RemoveAt(1)
                        menuitems(mi).MenuItems.RemoveAt(0)
                End Select
            Next
            atcHyd.Icon = Me.Icon
            atcHyd.Show()
        Else
            ListForm.agdList.SizeAllColumnsToContents(0, True)
            ListForm.lblListHeader.Text = yLbl
            ListForm.Text = "Hydrograph listing for " & cboInterval.Text & "-year interval"
            ListForm.Show()
        End If
        Exit Sub
ErrHandler:
        ' The window this call made is not shown after an error, so it is released here.
        If atcHyd IsNot Nothing Then atcHyd.Dispose()
        If ListForm IsNot Nothing Then ListForm.Dispose()
        MsgBox("Error Calculating Hydrograph" & vbCr & Err.Description & vbCr & errno, MsgBoxStyle.Critical, "NSS")
    End Sub

    ''' <summary>
    ''' Checking the box enables basin-length entry and estimates lags at once. Unchecking it
    ''' unlocks every urban lag box but keeps any values already estimated in them.
    ''' </summary>
    Private Sub chkBasLen_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBasLen.CheckStateChanged
        Dim i As Integer
        If chkBasLen.CheckState = CheckState.Checked Then
            lblBasinLength.Enabled = True
            atxBasinLength.Enabled = True
            EstimateLag()
        Else
            Dim rCount As Integer = Project.RuralScenarios.Count
            Dim uCount As Integer = Project.UrbanScenarios.Count
            For i = rCount To rCount + uCount - 1
                atxLagTime(i).Enabled = True
            Next
            lblBasinLength.Enabled = False
            atxBasinLength.Enabled = False
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdHyd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdHyd.Click
        ' cmdHyd is a control array: index 0 draws the graph and index 1 produces the listing.
        Dim Index As Short = cmdHyd.GetIndex(eventSender)
        Dim i As Integer
        On Error GoTo ErrHandl
        Dim errorstring As String

        Dim zeroLagFound As Boolean = False
        i = 0
        errorstring = "Checking for zero lag times in selected curves"
        ' The scan stops at the first selected scenario with a lag of 0 or less. Unselected rows,
        ' including disabled low-flow ones left at 0, are ignored.
        While i < chkScen.Count And Not zeroLagFound
            If chkScen(i).CheckState = CheckState.Checked Then
                If atxLagTime(i).ValueDouble <= 0.0 Then
                    zeroLagFound = True
                End If
            End If
            i = i + 1
        End While
        If zeroLagFound Then
            MsgBox("A valid Lag Time value (> 0) must be entered" & vbCr & _
                   "for each estimate to generate the hydrograph.", MsgBoxStyle.Exclamation, "NSS Hydrograph")
        Else
            Select Case Index
                Case 0
                    errorstring = "CalcHyd(True)"
                    CalcHyd(True) 'use graph
                Case 1
                    errorstring = "CalcHyd(False)"
                    CalcHyd(False) 'use list
            End Select
        End If
        Exit Sub
ErrHandl:
        MsgBox("Error Generating Hydrograph" & vbCr & Err.Description & vbCr & errorstring, MsgBoxStyle.Critical, "NSS")
    End Sub

    ''' <summary>
    ''' The lists are cleared first so that a repeated load does not keep controls from an earlier
    ''' load, which would break the index pairing with the scenarios.
    ''' </summary>
    Private Sub frmHyd_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim intervalCount As Integer
        Dim intervalValues() As Single
        Dim s As Integer = 0
        chkScen.Clear()
        atxLagTime.Clear()

        If basin_length > 0 Then
            atxBasinLength.ValueDouble = basin_length
        End If

        Dim NationalUrban As Boolean = False
        For Each scen As libStreamstatsDB.nssScenario In Project.UrbanScenarios
            ' With Option Strict Off the code string is compared numerically, so "00" equals 0
            ' here, the same national case that EstimateLag tests with "00".
            If scen.UserRegions(0).region.State.code = 0 Then 'NATIONAL
                NationalUrban = True
            End If
        Next
        If NationalUrban Then
            chkBasLen.Enabled = True
        Else
            ' Without a national urban scenario the basin-length inputs stay disabled, since
            ' EstimateLag would have nothing to fill.
            chkBasLen.CheckState = CheckState.Unchecked
            chkBasLen.Enabled = False
            lblBasinLength.Enabled = False
            atxBasinLength.Enabled = False
        End If
        ' AllIntervals returns the count and the values; the combo defaults to the first interval,
        ' so CalcHyd's numeric check normally passes.
        AllIntervals(intervalCount, intervalValues)
        cboInterval.Items.Clear()
        For i As Integer = 0 To intervalCount - 1
            cboInterval.Items.Add(CStr(intervalValues(i)))
        Next i
        cboInterval.SelectedIndex = 0

        Dim chkBox As System.Windows.Forms.CheckBox
        Dim txtBox As atcControls.atcText
        Dim Scenario As libStreamstatsDB.nssScenario

        ' Rows are stacked: the first sits just below lblInterval, and each later one sits below
        ' the previous checkbox. Lag boxes line up under lblLagtime.
        For Each Scenario In Project.RuralScenarios
            chkBox = New System.Windows.Forms.CheckBox
            txtBox = New atcControls.atcText
            If s = 0 Then
                'set location
                chkBox.Top = lblInterval.Top + lblInterval.Height
                chkBox.Left = lblInterval.Left
                txtBox.Top = chkBox.Top
                txtBox.Left = lblLagtime.Left
            Else
                chkBox.Top = chkScen(s - 1).Top + chkScen(s - 1).Height
                chkBox.Left = chkScen(s - 1).Left
                txtBox.Top = chkBox.Top
                txtBox.Left = atxLagTime(s - 1).Left
            End If
            chkBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            chkBox.Text = Scenario.Name
            chkBox.AutoSize = True
            txtBox.Width = lblLagtime.Width
            txtBox.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            txtBox.ValueDouble = 0.0

            ' Low-flow scenarios still get a disabled, unchecked row, so the list indices stay
            ' aligned with the scenario positions.
            If Scenario.LowFlow Then
                'scen dont have a hydrograph option
                chkBox.CheckState = CheckState.Unchecked
                chkBox.Enabled = False
                txtBox.Enabled = False
            Else
                chkBox.CheckState = CheckState.Checked
                chkBox.Enabled = True
                txtBox.Enabled = True
                txtBox.DataType = atcControls.atcText.ATCoDataType.RealNumber
            End If

            Me.Controls.Add(chkBox)
            chkScen.Add(chkBox)
            Me.Controls.Add(txtBox)
            atxLagTime.Add(txtBox)
            s = s + 1

        Next

        ' s carries on from the rural loop, so urban rows follow the rural ones and their index is
        ' offset by RuralScenarios.Count.
        For Each Scenario In Project.UrbanScenarios
            chkBox = New System.Windows.Forms.CheckBox
            txtBox = New atcControls.atcText
            If s = 0 Then
                chkBox.Top = lblInterval.Top + lblInterval.Height
                chkBox.Left = lblInterval.Left
                txtBox.Top = chkBox.Top
                txtBox.Left = lblLagtime.Left
            Else
                chkBox.Top = chkScen(s - 1).Top + chkScen(s - 1).Height
                chkBox.Left = chkScen(s - 1).Left
                txtBox.Top = chkBox.Top
                txtBox.Left = atxLagTime(s - 1).Left
            End If
            chkBox.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            chkBox.Text = Scenario.Name
            chkBox.AutoSize = True
            txtBox.Width = lblLagtime.Width
            txtBox.Anchor = AnchorStyles.Top Or AnchorStyles.Right
            txtBox.ValueDouble = 0.0
            If Scenario.LowFlow Then
                'scen dont have a hydrograph option
                chkBox.CheckState = CheckState.Unchecked
                chkBox.Enabled = False
                txtBox.Enabled = False
            Else
                chkBox.CheckState = CheckState.Checked
                chkBox.Enabled = True
                txtBox.Enabled = True
                txtBox.DataType = atcControls.atcText.ATCoDataType.RealNumber
            End If

            Me.Controls.Add(chkBox)
            chkScen.Add(chkBox)
            Me.Controls.Add(txtBox)
            atxLagTime.Add(txtBox)
            s = s + 1
        Next
        ' The height covers the last row's bottom, the button frame, the border and title bar
        ' (Me.Height - ClientSize.Height), and a 20-pixel margin. This assumes at least one
        ' scenario row exists.
        Me.Height = chkScen(s - 1).Top + chkScen(s - 1).Height + fraButtons.Height + (Me.Height - ClientSize.Height) + 20
    End Sub

    ''' <summary>
    ''' A positive length selects chkBasLen. If that changes its state, the CheckStateChanged
    ''' handler also runs EstimateLag, so the estimate runs twice with the same result.
    ''' </summary>
    Private Sub atxBasinLength_Change() Handles atxBasinLength.Change
        If atxBasinLength.ValueDouble > 0 Then
            chkBasLen.CheckState = CheckState.Checked
            EstimateLag()
        End If
    End Sub
End Class
