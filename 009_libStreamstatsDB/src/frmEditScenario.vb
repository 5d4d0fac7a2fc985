Option Strict Off
Option Explicit On
Imports atcUtility
Imports System.Windows.Forms

''' <summary>
''' Window for editing a scenario, opened by nssScenario.Edit.
''' It lists the current state's regions that fit the analysis type (0 peak, 1 probability, 2 other: the
''' project's for a new scenario, else the scenario's own) and the scenario's side (rural or urban;
''' urban also offers the national urban region and asks for the rural scenario it takes flows from),
''' and the parameters of the regions checked, in the project's units; a region's first parameter is
''' the part of the drainage area lying in it. OK puts the scenario into the project, Cancel leaves
''' the project as it was.
''' </summary>
Public Class frmEditScenario
    Inherits System.Windows.Forms.Form

    Public Property Scenario() As nssScenario

    Private pOriginalKey As String 'key of the scenario in the project's collection when the form opened
    Private pValues As New Dictionary(Of String, String) 'text of each value, keyed by region and parameter

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmEditScenario_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lProject As nssProject = Scenario.Project
        Dim lMetric As Boolean = lProject.Metric
        pOriginalKey = LCase(Scenario.Name)
        If Scenario.Urban Then Text = "Urban Scenario" Else Text = "Rural Scenario"
        txtName.Text = Scenario.Name
        If Scenario.GetArea(lMetric) > 0 Then txtArea.Text = CStr(SignificantDigits(Scenario.GetArea(lMetric), 6))
        lblAreaUnits.Text = lProject.DB.AreaUnits.Label(lMetric)
        cboCrippenBue.Items.Add("none")
        For i As Integer = 1 To 17
            cboCrippenBue.Items.Add(CStr(i))
        Next
        If Scenario.RegCrippenBue > 0 AndAlso Scenario.RegCrippenBue <= 17 Then cboCrippenBue.SelectedIndex = Scenario.RegCrippenBue Else cboCrippenBue.SelectedIndex = 0

        lblRural.Visible = Scenario.Urban
        cboRural.Visible = Scenario.Urban
        If Scenario.Urban Then
            For Each lRural As nssScenario In lProject.RuralScenarios
                If Not lRural.LowFlow Then
                    cboRural.Items.Add(lRural.Name)
                    If lRural Is Scenario.RuralScenario Then cboRural.SelectedIndex = cboRural.Items.Count - 1
                End If
            Next
            If cboRural.SelectedIndex < 0 AndAlso cboRural.Items.Count > 0 Then cboRural.SelectedIndex = 0
        End If

        ' A scenario that has regions keeps to its own kind of equations.
        Dim lAnalysisType As Integer = lProject.AnalysisType
        If Scenario.UserRegions.Count = 0 Then
        ElseIf Scenario.ProbEqtn Then
            lAnalysisType = 1
        ElseIf Scenario.LowFlow Then
            lAnalysisType = 2
        Else
            lAnalysisType = 0
        End If
        Dim lRegions As New List(Of nssRegion)
        For Each lRegion As nssRegion In lProject.State.Regions
            lRegions.Add(lRegion)
        Next
        If Scenario.Urban Then lRegions.Add(lProject.NationalUrban)
        For Each lRegion As nssRegion In lRegions
            If lRegion.Urban = Scenario.Urban AndAlso FitsAnalysisType(lRegion, lAnalysisType) Then
                Dim lUserRegion As userRegion = Scenario.UserRegions.ItemByKey(lRegion.Name)
                If lUserRegion IsNot Nothing Then
                    For Each lUserParm As userParameter In lUserRegion.UserParms
                        pValues(ValueKey(lRegion, lUserParm.Parameter)) = CStr(SignificantDigits(lUserParm.GetValue(lMetric), 6))
                    Next
                End If
                lstRegions.Items.Add(New RegionItem(lRegion), lUserRegion IsNot Nothing)
            End If
        Next
        FillParameters(-1, CheckState.Unchecked)
    End Sub

    Private Shared Function FitsAnalysisType(ByVal aRegion As nssRegion, ByVal aAnalysisType As Integer) As Boolean
        Select Case aAnalysisType
            Case 1 : Return aRegion.LowFlowRegnID < 0
            Case 2 : Return aRegion.LowFlowRegnID > 0
            Case Else : Return aRegion.LowFlowRegnID = 0
        End Select
    End Function

    Private Shared Function ValueKey(ByVal aRegion As nssRegion, ByVal aParameter As nssParameter) As String
        Return aRegion.Name & "|" & aParameter.NSSName
    End Function

    ''' <summary>The regions checked; aChangingIndex is the entry whose check is changing to aNewState.</summary>
    Private Function CheckedRegions(ByVal aChangingIndex As Integer, ByVal aNewState As CheckState) As List(Of nssRegion)
        Dim lRegions As New List(Of nssRegion)
        For i As Integer = 0 To lstRegions.Items.Count - 1
            Dim lChecked As Boolean = lstRegions.GetItemChecked(i)
            If i = aChangingIndex Then lChecked = (aNewState = CheckState.Checked)
            If lChecked Then lRegions.Add(CType(lstRegions.Items(i), RegionItem).Region)
        Next
        Return lRegions
    End Function

    ''' <summary>One row per parameter of each region checked: its value, units and range.</summary>
    Private Sub FillParameters(ByVal aChangingIndex As Integer, ByVal aNewState As CheckState)
        Dim lMetric As Boolean = Scenario.Project.Metric
        Dim lRegions As List(Of nssRegion) = CheckedRegions(aChangingIndex, aNewState)
        grdParms.Rows.Clear()
        For Each lRegion As nssRegion In lRegions
            For Each lParameter As nssParameter In lRegion.Parameters
                Dim lValue As String = ""
                pValues.TryGetValue(ValueKey(lRegion, lParameter), lValue)
                ' A single region's drainage area is the site's.
                If lRegions.Count = 1 AndAlso lParameter Is lRegion.Parameters(0) AndAlso Len(lValue) = 0 Then lValue = Trim(txtArea.Text)
                Dim lRow As Integer = grdParms.Rows.Add(lRegion.Name, lParameter.Name, lValue, lParameter.Units.Label(lMetric), _
                                                         SignificantDigits(lParameter.GetMin(lMetric), 4), SignificantDigits(lParameter.GetMax(lMetric), 4))
                grdParms.Rows(lRow).Tag = ValueKey(lRegion, lParameter)
                MarkRange(lRow)
            Next
        Next
    End Sub

    ''' <summary>Shows a value outside the parameter's range in red.</summary>
    Private Function MarkRange(ByVal aRow As Integer) As Boolean
        With grdParms.Rows(aRow)
            Dim lValue As String = CStr(.Cells(2).Value & "")
            Dim lOut As Boolean = IsNumeric(lValue) AndAlso (CDbl(lValue) < CDbl(.Cells(4).Value) OrElse CDbl(lValue) > CDbl(.Cells(5).Value))
            If lOut Then .Cells(2).Style.ForeColor = Drawing.Color.Red Else .Cells(2).Style.ForeColor = Drawing.Color.Empty
            Return lOut
        End With
    End Function

    Private Sub txtArea_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArea.TextChanged
        If CheckedRegions(-1, CheckState.Unchecked).Count = 1 AndAlso grdParms.Rows.Count > 0 Then grdParms.Rows(0).Cells(2).Value = Trim(txtArea.Text)
    End Sub

    Private Sub lstRegions_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles lstRegions.ItemCheck
        FillParameters(e.Index, e.NewValue)
    End Sub

    Private Sub grdParms_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdParms.CellValueChanged
        If e.RowIndex >= 0 AndAlso e.ColumnIndex = 2 AndAlso grdParms.Rows(e.RowIndex).Tag IsNot Nothing Then
            pValues(grdParms.Rows(e.RowIndex).Tag) = CStr(grdParms.Rows(e.RowIndex).Cells(2).Value & "")
            MarkRange(e.RowIndex)
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Close()
    End Sub

    ''' <summary>
    ''' Checks the entries, stores them in the scenario, sets its flags from its regions as reading a
    ''' project does, puts it into the project's rural or urban scenarios keyed by its lower-case name
    ''' (in the place of the scenario it was copied from), makes it current and raises Edited.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim lProject As nssProject = Scenario.Project
        Dim lMetric As Boolean = lProject.Metric
        Dim lScenarios As atcCollection
        Dim lRegions As List(Of nssRegion) = CheckedRegions(-1, CheckState.Unchecked)
        Dim lName As String = Trim(txtName.Text)
        Dim lArea, lAreaSum As Double
        Dim lNeedsRural As Boolean = False

        If Scenario.Urban Then lScenarios = lProject.UrbanScenarios Else lScenarios = lProject.RuralScenarios
        grdParms.EndEdit()
        For Each lRow As DataGridViewRow In grdParms.Rows
            pValues(lRow.Tag) = Trim(lRow.Cells(2).Value & "")
        Next
        If lName.Length = 0 Then
            ssMessageBox("Enter a name for the scenario.") : Exit Sub
        End If
        If LCase(lName) <> pOriginalKey OrElse lScenarios.Keys.IndexOf(pOriginalKey) < 0 Then
            If lScenarios.Keys.Contains(LCase(lName)) Then
                ssMessageBox("A scenario named '" & lName & "' already exists.") : Exit Sub
            End If
        End If
        If lRegions.Count = 0 Then
            ssMessageBox("Check at least one region.") : Exit Sub
        End If
        For Each lRow As DataGridViewRow In grdParms.Rows
            If Not IsNumeric(lRow.Cells(2).Value) Then
                ssMessageBox("Enter a number for " & lRow.Cells(1).Value & " of " & lRow.Cells(0).Value & ".") : Exit Sub
            End If
        Next
        ' The drainage area of a single region is the site's; several regions share the site's area.
        If IsNumeric(txtArea.Text) Then lArea = CDbl(txtArea.Text)
        For Each lRegion As nssRegion In lRegions
            If lRegion.UrbanNeedsRural Then lNeedsRural = True
            If lRegion.Parameters.Count > 0 Then lAreaSum += CDbl(pValues(ValueKey(lRegion, lRegion.Parameters(0))))
        Next
        If lArea <= 0 Then lArea = lAreaSum
        If lArea <= 0 OrElse Math.Abs(lAreaSum - lArea) > 0.001 * lArea Then
            ssMessageBox("The drainage areas of the regions (" & lAreaSum & ") must add up to the drainage area of the site (" & lArea & ").") : Exit Sub
        End If
        If lNeedsRural AndAlso cboRural.SelectedIndex < 0 Then
            ssMessageBox("The urban equations need the flows of a rural peak-flow scenario: create one first.") : Exit Sub
        End If

        With Scenario
            .Name = lName
            .SetArea(lArea, lMetric)
            .RegCrippenBue = cboCrippenBue.SelectedIndex
            If lNeedsRural Then
                For Each lRural As nssScenario In lProject.RuralScenarios
                    If lRural.Name = cboRural.SelectedItem Then .RuralScenario = lRural
                Next
            End If
            .LowFlow = False
            .ProbEqtn = False
            .UsePredInts = False
            .ROI = False
            .ParmOutOfRange = False
            Dim lUserRegions As New atcCollection
            For Each lRegion As nssRegion In lRegions
                Dim lUserRegion As userRegion = .UserRegions.ItemByKey(lRegion.Name)
                If lUserRegion Is Nothing Then
                    lUserRegion = New userRegion
                    lUserRegion.Region = lRegion
                End If
                For Each lUserParm As userParameter In lUserRegion.UserParms
                    lUserParm.SetValue(CDbl(pValues(ValueKey(lRegion, lUserParm.Parameter))), lMetric)
                Next
                If lRegion.LowFlowRegnID <> 0 Then .LowFlow = True
                If lRegion.LowFlowRegnID < 0 Then .ProbEqtn = True
                If lRegion.PredInt Then .UsePredInts = True
                If lRegion.ROIRegnID <> 0 Then
                    .ROI = True
                    .UsePredInts = True
                End If
                lUserRegions.Add(lRegion.Name, lUserRegion)
            Next
            .UserRegions.Clear()
            For Each lUserRegion As userRegion In lUserRegions
                .UserRegions.Add(lUserRegion.Region.Name, lUserRegion)
            Next
            For lRow As Integer = 0 To grdParms.Rows.Count - 1
                If MarkRange(lRow) Then .ParmOutOfRange = True
            Next
        End With

        Dim lIndex As Integer = lScenarios.Keys.IndexOf(pOriginalKey)
        If lIndex >= 0 Then
            Dim lOld As nssScenario = lScenarios(lIndex)
            lScenarios.RemoveAt(lIndex)
            lScenarios.Insert(lIndex, LCase(Scenario.Name), Scenario)
            ' Urban scenarios that took their flows from the old rural scenario take them from this one.
            For Each lUrban As nssScenario In lProject.UrbanScenarios
                If lUrban.RuralScenario Is lOld Then lUrban.RuralScenario = Scenario
            Next
        Else
            lScenarios.Add(LCase(Scenario.Name), Scenario)
            lIndex = lScenarios.Count - 1
        End If
        If Scenario.Urban Then lProject.CurrentUrbanScenario = lIndex Else lProject.CurrentRuralScenario = lIndex
        lProject.RaiseEdited()
        Close()
    End Sub

    ''' <summary>An entry of the region list: shows the region's name.</summary>
    Private Class RegionItem
        Public ReadOnly Region As nssRegion
        Public Sub New(ByVal aRegion As nssRegion)
            Region = aRegion
        End Sub
        Public Overrides Function ToString() As String
            Return Region.Name
        End Function
    End Class
End Class
