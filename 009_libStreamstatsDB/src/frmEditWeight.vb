Option Strict Off
Option Explicit On

''' <summary>
''' Window for editing the weighting of a scenario, opened by nssScenario.EditWeight: the weight type
''' (as nssWeight.WeightType), the gaged drainage area for the area ratio, and per interval of the
''' scenario the gaged value with its years of record or variance. OK stores them as the scenario's
''' Weight, makes it the current rural scenario and raises Edited.
''' </summary>
Public Class frmEditWeight

    Public Property Scenario() As nssScenario

    Private Sub frmEditWeight_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Scenario
            Me.Text = "Weight Estimate - " & .Name
            lblAreaGaged.Text = "Gaged drainage area (" & .Project.DB.AreaUnits.Abbrev(.Project.Metric) & "):"
            txtAreaGaged.Text = .Weight.AreaGaged
            grdWeight.Rows.Clear()
            For Each lInterval As String In .AllDepVars.Keys
                grdWeight.Rows.Add(lInterval, .Weight.GetGagedValue(lInterval), .Weight.GetGagedYears(lInterval), .Weight.GetGagedVariance(lInterval))
            Next
            cboWeightType.SelectedIndex = .Weight.WeightType
        End With
    End Sub

    ''' <summary>Only the entries the chosen type uses can be edited.</summary>
    Private Sub cboWeightType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboWeightType.SelectedIndexChanged
        Dim lType As Integer = cboWeightType.SelectedIndex
        txtAreaGaged.Enabled = (lType = 3)
        colGagedValue.ReadOnly = (lType = 0)
        colGagedYears.ReadOnly = Not (lType = 1 Or lType = 3)
        colGagedVariance.ReadOnly = Not (lType = 2)
        For Each lColumn As System.Windows.Forms.DataGridViewColumn In New System.Windows.Forms.DataGridViewColumn() {colGagedValue, colGagedYears, colGagedVariance}
            lColumn.DefaultCellStyle.BackColor = IIf(lColumn.ReadOnly, System.Drawing.SystemColors.Control, System.Drawing.SystemColors.Window)
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim lWeight As New nssWeight
        grdWeight.EndEdit()
        Try
            lWeight.WeightType = cboWeightType.SelectedIndex
            If lWeight.WeightType = 3 Then lWeight.AreaGaged = CellNumber(txtAreaGaged.Text, lblAreaGaged.Text)
            For Each lRow As System.Windows.Forms.DataGridViewRow In grdWeight.Rows
                Dim lInterval As String = lRow.Cells(0).Value
                lWeight.SetGagedValue(lInterval, CellNumber(lRow.Cells(1).Value, lInterval & " " & colGagedValue.HeaderText))
                lWeight.SetGagedYears(lInterval, CellNumber(lRow.Cells(2).Value, lInterval & " " & colGagedYears.HeaderText))
                lWeight.SetGagedVariance(lInterval, CellNumber(lRow.Cells(3).Value, lInterval & " " & colGagedVariance.HeaderText))
            Next
        Catch ex As FormatException
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "NSS Weight")
            Exit Sub
        End Try

        ' A scenario's copy shares its Weight, so a new one is stored rather than the old one changed.
        Scenario.Weight = lWeight
        With Scenario.Project
            For i As Integer = 0 To .RuralScenarios.Count - 1
                If .RuralScenarios(i) Is Scenario Then .CurrentRuralScenario = i
            Next
            .RaiseEdited()
        End With
        Me.Close()
    End Sub

    ''' <summary>The number in a box, 0 when it is blank.</summary>
    Private Function CellNumber(ByVal aValue As Object, ByVal aName As String) As Double
        Dim lText As String = ""
        If Not IsDBNull(aValue) AndAlso aValue IsNot Nothing Then lText = Trim(CStr(aValue))
        If lText.Length = 0 Then Return 0
        If Not IsNumeric(lText) Then Throw New FormatException(aName & " '" & lText & "' is not a number")
        Return CDbl(lText)
    End Function

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
