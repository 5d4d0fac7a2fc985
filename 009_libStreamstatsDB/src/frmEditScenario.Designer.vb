Partial Class frmEditScenario
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents txtArea As System.Windows.Forms.TextBox
    Friend WithEvents lblAreaUnits As System.Windows.Forms.Label
    Friend WithEvents cboCrippenBue As System.Windows.Forms.ComboBox
    Friend WithEvents lblRural As System.Windows.Forms.Label
    Friend WithEvents cboRural As System.Windows.Forms.ComboBox
    Friend WithEvents lstRegions As System.Windows.Forms.CheckedListBox
    Friend WithEvents grdParms As System.Windows.Forms.DataGridView
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        txtName = New System.Windows.Forms.TextBox With {.Name = "txtName", .Location = New System.Drawing.Point(130, 12), .Width = 300}
        txtArea = New System.Windows.Forms.TextBox With {.Name = "txtArea", .Location = New System.Drawing.Point(130, 40), .Width = 90}
        lblAreaUnits = New System.Windows.Forms.Label With {.Name = "lblAreaUnits", .Location = New System.Drawing.Point(225, 43), .AutoSize = True}
        cboCrippenBue = New System.Windows.Forms.ComboBox With {.Name = "cboCrippenBue", .Location = New System.Drawing.Point(520, 40), .Width = 100, .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
        lblRural = New System.Windows.Forms.Label With {.Name = "lblRural", .Text = "Rural scenario:", .Location = New System.Drawing.Point(12, 71), .AutoSize = True}
        cboRural = New System.Windows.Forms.ComboBox With {.Name = "cboRural", .Location = New System.Drawing.Point(130, 68), .Width = 300, .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
        lstRegions = New System.Windows.Forms.CheckedListBox With {.Name = "lstRegions", .Location = New System.Drawing.Point(12, 117), .Size = New System.Drawing.Size(616, 90), .CheckOnClick = True}
        grdParms = New System.Windows.Forms.DataGridView With {.Name = "grdParms", .Location = New System.Drawing.Point(12, 233), .Size = New System.Drawing.Size(616, 190), _
            .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False}
        Dim lWidths() As Integer = {130, 200, 70, 110, 50, 50}
        For Each lHeader As String In New String() {"Region", "Parameter", "Value", "Units", "Min", "Max"}
            With grdParms.Columns(grdParms.Columns.Add(lHeader, lHeader))
                .ReadOnly = (lHeader <> "Value")
                .Width = lWidths(.Index)
            End With
        Next
        cmdOK = New System.Windows.Forms.Button With {.Name = "cmdOK", .Text = "OK", .Location = New System.Drawing.Point(472, 440)}
        cmdCancel = New System.Windows.Forms.Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New System.Drawing.Point(553, 440)}
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Scenario name:", .Location = New System.Drawing.Point(12, 15), .AutoSize = True})
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Drainage area:", .Location = New System.Drawing.Point(12, 43), .AutoSize = True})
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Crippen-Bue region:", .Location = New System.Drawing.Point(400, 43), .AutoSize = True})
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Regions:", .Location = New System.Drawing.Point(12, 99), .AutoSize = True})
        Controls.Add(New System.Windows.Forms.Label With {.Text = "Parameters of the chosen regions:", .Location = New System.Drawing.Point(12, 215), .AutoSize = True})
        Controls.AddRange(New System.Windows.Forms.Control() {txtName, txtArea, lblAreaUnits, cboCrippenBue, lblRural, cboRural, lstRegions, grdParms, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        ClientSize = New System.Drawing.Size(640, 475)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Text = "Edit Scenario"
    End Sub
End Class
