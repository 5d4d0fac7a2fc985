<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditWeight
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblWeightType = New System.Windows.Forms.Label()
        Me.cboWeightType = New System.Windows.Forms.ComboBox()
        Me.lblAreaGaged = New System.Windows.Forms.Label()
        Me.txtAreaGaged = New System.Windows.Forms.TextBox()
        Me.grdWeight = New System.Windows.Forms.DataGridView()
        Me.colInterval = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGagedValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGagedYears = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colGagedVariance = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        CType(Me.grdWeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblWeightType
        '
        Me.lblWeightType.AutoSize = True
        Me.lblWeightType.Location = New System.Drawing.Point(12, 15)
        Me.lblWeightType.Name = "lblWeightType"
        Me.lblWeightType.Text = "Weight &type:"
        '
        'cboWeightType
        '
        Me.cboWeightType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWeightType.Items.AddRange(New Object() {"None", "Years of record", "Variance", "Drainage-area ratio"})
        Me.cboWeightType.Location = New System.Drawing.Point(175, 12)
        Me.cboWeightType.Name = "cboWeightType"
        Me.cboWeightType.Size = New System.Drawing.Size(180, 21)
        Me.cboWeightType.TabIndex = 0
        '
        'lblAreaGaged
        '
        Me.lblAreaGaged.AutoSize = True
        Me.lblAreaGaged.Location = New System.Drawing.Point(12, 45)
        Me.lblAreaGaged.Name = "lblAreaGaged"
        Me.lblAreaGaged.Text = "Gaged drainage &area:"
        '
        'txtAreaGaged
        '
        Me.txtAreaGaged.Location = New System.Drawing.Point(175, 42)
        Me.txtAreaGaged.Name = "txtAreaGaged"
        Me.txtAreaGaged.Size = New System.Drawing.Size(100, 20)
        Me.txtAreaGaged.TabIndex = 1
        '
        'grdWeight
        '
        Me.grdWeight.AllowUserToAddRows = False
        Me.grdWeight.AllowUserToDeleteRows = False
        Me.grdWeight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdWeight.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colInterval, Me.colGagedValue, Me.colGagedYears, Me.colGagedVariance})
        Me.grdWeight.Location = New System.Drawing.Point(12, 72)
        Me.grdWeight.Name = "grdWeight"
        Me.grdWeight.RowHeadersVisible = False
        Me.grdWeight.Size = New System.Drawing.Size(420, 200)
        Me.grdWeight.TabIndex = 2
        '
        'colInterval
        '
        Me.colInterval.HeaderText = "Interval"
        Me.colInterval.Name = "colInterval"
        Me.colInterval.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.colInterval.ReadOnly = True
        '
        'colGagedValue
        '
        Me.colGagedValue.HeaderText = "Gaged value"
        Me.colGagedValue.Name = "colGagedValue"
        Me.colGagedValue.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colGagedYears
        '
        Me.colGagedYears.HeaderText = "Years of record"
        Me.colGagedYears.Name = "colGagedYears"
        Me.colGagedYears.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'colGagedVariance
        '
        Me.colGagedVariance.HeaderText = "Variance"
        Me.colGagedVariance.Name = "colGagedVariance"
        Me.colGagedVariance.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(276, 282)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 3
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(357, 282)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.Text = "Cancel"
        '
        'frmEditWeight
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(444, 315)
        Me.Controls.Add(Me.lblWeightType)
        Me.Controls.Add(Me.cboWeightType)
        Me.Controls.Add(Me.lblAreaGaged)
        Me.Controls.Add(Me.txtAreaGaged)
        Me.Controls.Add(Me.grdWeight)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Name = "frmEditWeight"
        Me.Text = "Weight Estimate"
        CType(Me.grdWeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblWeightType As System.Windows.Forms.Label
    Friend WithEvents cboWeightType As System.Windows.Forms.ComboBox
    Friend WithEvents lblAreaGaged As System.Windows.Forms.Label
    Friend WithEvents txtAreaGaged As System.Windows.Forms.TextBox
    Friend WithEvents grdWeight As System.Windows.Forms.DataGridView
    Friend WithEvents colInterval As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGagedValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGagedYears As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colGagedVariance As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
