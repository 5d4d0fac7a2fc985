<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStart
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStart))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.fraVarLabel = New System.Windows.Forms.Panel()
        Me._optVarianceType_0 = New System.Windows.Forms.RadioButton()
        Me._optVarianceType_1 = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.fraStatLabel = New System.Windows.Forms.Panel()
        Me._optLabelType_0 = New System.Windows.Forms.RadioButton()
        Me._optLabelType_1 = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.fraUnits = New System.Windows.Forms.Panel()
        Me._optUnits_1 = New System.Windows.Forms.RadioButton()
        Me._optUnits_0 = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtProject = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.cdlgOpen = New System.Windows.Forms.OpenFileDialog()
        Me.fraButtons = New System.Windows.Forms.Panel()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblUserID = New System.Windows.Forms.Label()
        Me.fraVarLabel.SuspendLayout()
        Me.fraStatLabel.SuspendLayout()
        Me.fraUnits.SuspendLayout()
        Me.fraButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdBrowse.AutoSize = True
        Me.cmdBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowse.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdBrowse.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdBrowse.Location = New System.Drawing.Point(449, 134)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdBrowse.Size = New System.Drawing.Size(60, 24)
        Me.cmdBrowse.TabIndex = 11
        Me.cmdBrowse.Text = "&Browse"
        Me.ToolTip1.SetToolTip(Me.cmdBrowse, "Open a different project")
        Me.cmdBrowse.UseVisualStyleBackColor = False
        '
        'fraVarLabel
        '
        Me.fraVarLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraVarLabel.BackColor = System.Drawing.SystemColors.Control
        Me.fraVarLabel.Controls.Add(Me._optVarianceType_0)
        Me.fraVarLabel.Controls.Add(Me._optVarianceType_1)
        Me.fraVarLabel.Controls.Add(Me.Label4)
        Me.fraVarLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraVarLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraVarLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraVarLabel.Location = New System.Drawing.Point(12, 64)
        Me.fraVarLabel.Name = "fraVarLabel"
        Me.fraVarLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraVarLabel.Size = New System.Drawing.Size(497, 25)
        Me.fraVarLabel.TabIndex = 16
        Me.fraVarLabel.Text = "Frame1"
        '
        '_optVarianceType_0
        '
        Me._optVarianceType_0.AutoSize = True
        Me._optVarianceType_0.BackColor = System.Drawing.SystemColors.Control
        Me._optVarianceType_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optVarianceType_0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optVarianceType_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optVarianceType_0.Location = New System.Drawing.Point(136, 0)
        Me._optVarianceType_0.Name = "_optVarianceType_0"
        Me._optVarianceType_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optVarianceType_0.Size = New System.Drawing.Size(58, 18)
        Me._optVarianceType_0.TabIndex = 5
        Me._optVarianceType_0.TabStop = True
        Me._optVarianceType_0.Text = "Log10"
        Me._optVarianceType_0.UseVisualStyleBackColor = False
        '
        '_optVarianceType_1
        '
        Me._optVarianceType_1.AutoSize = True
        Me._optVarianceType_1.BackColor = System.Drawing.SystemColors.Control
        Me._optVarianceType_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optVarianceType_1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optVarianceType_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optVarianceType_1.Location = New System.Drawing.Point(300, 0)
        Me._optVarianceType_1.Name = "_optVarianceType_1"
        Me._optVarianceType_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optVarianceType_1.Size = New System.Drawing.Size(68, 18)
        Me._optVarianceType_1.TabIndex = 6
        Me._optVarianceType_1.TabStop = True
        Me._optVarianceType_1.Text = "Percent"
        Me._optVarianceType_1.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(0, 2)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(119, 14)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "Variance Label Type:"
        '
        'fraStatLabel
        '
        Me.fraStatLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraStatLabel.BackColor = System.Drawing.SystemColors.Control
        Me.fraStatLabel.Controls.Add(Me._optLabelType_0)
        Me.fraStatLabel.Controls.Add(Me._optLabelType_1)
        Me.fraStatLabel.Controls.Add(Me.Label3)
        Me.fraStatLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraStatLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraStatLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraStatLabel.Location = New System.Drawing.Point(12, 40)
        Me.fraStatLabel.Name = "fraStatLabel"
        Me.fraStatLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraStatLabel.Size = New System.Drawing.Size(497, 25)
        Me.fraStatLabel.TabIndex = 12
        Me.fraStatLabel.Text = "Frame1"
        '
        '_optLabelType_0
        '
        Me._optLabelType_0.AutoSize = True
        Me._optLabelType_0.BackColor = System.Drawing.SystemColors.Control
        Me._optLabelType_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optLabelType_0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optLabelType_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optLabelType_0.Location = New System.Drawing.Point(136, 0)
        Me._optLabelType_0.Name = "_optLabelType_0"
        Me._optLabelType_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optLabelType_0.Size = New System.Drawing.Size(106, 18)
        Me._optLabelType_0.TabIndex = 3
        Me._optLabelType_0.TabStop = True
        Me._optLabelType_0.Text = "Return Interval"
        Me._optLabelType_0.UseVisualStyleBackColor = False
        '
        '_optLabelType_1
        '
        Me._optLabelType_1.AutoSize = True
        Me._optLabelType_1.BackColor = System.Drawing.SystemColors.Control
        Me._optLabelType_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optLabelType_1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optLabelType_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optLabelType_1.Location = New System.Drawing.Point(300, 0)
        Me._optLabelType_1.Name = "_optLabelType_1"
        Me._optLabelType_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optLabelType_1.Size = New System.Drawing.Size(112, 18)
        Me._optLabelType_1.TabIndex = 4
        Me._optLabelType_1.TabStop = True
        Me._optLabelType_1.Text = "Percent Chance"
        Me._optLabelType_1.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(0, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(116, 14)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Statistic Label Type:"
        '
        'fraUnits
        '
        Me.fraUnits.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraUnits.BackColor = System.Drawing.SystemColors.Control
        Me.fraUnits.Controls.Add(Me._optUnits_1)
        Me.fraUnits.Controls.Add(Me._optUnits_0)
        Me.fraUnits.Controls.Add(Me.Label1)
        Me.fraUnits.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraUnits.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraUnits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraUnits.Location = New System.Drawing.Point(12, 16)
        Me.fraUnits.Name = "fraUnits"
        Me.fraUnits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraUnits.Size = New System.Drawing.Size(497, 25)
        Me.fraUnits.TabIndex = 8
        Me.fraUnits.Text = "Frame1"
        '
        '_optUnits_1
        '
        Me._optUnits_1.AutoSize = True
        Me._optUnits_1.BackColor = System.Drawing.SystemColors.Control
        Me._optUnits_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optUnits_1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optUnits_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optUnits_1.Location = New System.Drawing.Point(300, 0)
        Me._optUnits_1.Name = "_optUnits_1"
        Me._optUnits_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optUnits_1.Size = New System.Drawing.Size(60, 18)
        Me._optUnits_1.TabIndex = 2
        Me._optUnits_1.TabStop = True
        Me._optUnits_1.Text = "&Metric"
        Me._optUnits_1.UseVisualStyleBackColor = False
        '
        '_optUnits_0
        '
        Me._optUnits_0.AutoSize = True
        Me._optUnits_0.BackColor = System.Drawing.SystemColors.Control
        Me._optUnits_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optUnits_0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optUnits_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._optUnits_0.Location = New System.Drawing.Point(136, 0)
        Me._optUnits_0.Name = "_optUnits_0"
        Me._optUnits_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optUnits_0.Size = New System.Drawing.Size(65, 18)
        Me._optUnits_0.TabIndex = 1
        Me._optUnits_0.TabStop = True
        Me._optUnits_0.Text = "&English"
        Me._optUnits_0.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(0, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(99, 14)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Units for display:"
        '
        'txtProject
        '
        Me.txtProject.AcceptsReturn = True
        Me.txtProject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtProject.BackColor = System.Drawing.SystemColors.Window
        Me.txtProject.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtProject.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtProject.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtProject.Location = New System.Drawing.Point(72, 136)
        Me.txtProject.MaxLength = 0
        Me.txtProject.Name = "txtProject"
        Me.txtProject.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtProject.Size = New System.Drawing.Size(371, 20)
        Me.txtProject.TabIndex = 10
        '
        'txtUser
        '
        Me.txtUser.AcceptsReturn = True
        Me.txtUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUser.BackColor = System.Drawing.SystemColors.Window
        Me.txtUser.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUser.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUser.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUser.Location = New System.Drawing.Point(72, 112)
        Me.txtUser.MaxLength = 0
        Me.txtUser.Name = "txtUser"
        Me.txtUser.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUser.Size = New System.Drawing.Size(371, 20)
        Me.txtUser.TabIndex = 8
        '
        'fraButtons
        '
        Me.fraButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)), System.Windows.Forms.AnchorStyles)
        Me.fraButtons.BackColor = System.Drawing.SystemColors.Control
        Me.fraButtons.Controls.Add(Me.cmdOk)
        Me.fraButtons.Controls.Add(Me.cmdCancel)
        Me.fraButtons.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraButtons.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraButtons.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraButtons.Location = New System.Drawing.Point(12, 175)
        Me.fraButtons.Name = "fraButtons"
        Me.fraButtons.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraButtons.Size = New System.Drawing.Size(137, 25)
        Me.fraButtons.TabIndex = 4
        Me.fraButtons.Text = "Frame1"
        '
        'cmdOk
        '
        Me.cmdOk.AutoSize = True
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(0, 0)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(49, 25)
        Me.cmdOk.TabIndex = 12
        Me.cmdOk.Text = "&OK"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.AutoSize = True
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(80, 0)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(57, 25)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(16, 139)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(49, 14)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "&Project:"
        '
        'lblUserID
        '
        Me.lblUserID.AutoSize = True
        Me.lblUserID.BackColor = System.Drawing.Color.Transparent
        Me.lblUserID.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserID.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserID.Location = New System.Drawing.Point(16, 112)
        Me.lblUserID.Name = "lblUserID"
        Me.lblUserID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserID.Size = New System.Drawing.Size(36, 14)
        Me.lblUserID.TabIndex = 7
        Me.lblUserID.Text = "&User:"
        '
        'frmStart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(521, 212)
        Me.Controls.Add(Me.fraVarLabel)
        Me.Controls.Add(Me.fraStatLabel)
        Me.Controls.Add(Me.fraUnits)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.txtProject)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.fraButtons)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblUserID)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(178, 219)
        Me.Name = "frmStart"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "NSS Options"
        Me.fraVarLabel.ResumeLayout(False)
        Me.fraVarLabel.PerformLayout()
        Me.fraStatLabel.ResumeLayout(False)
        Me.fraStatLabel.PerformLayout()
        Me.fraUnits.ResumeLayout(False)
        Me.fraUnits.PerformLayout()
        Me.fraButtons.ResumeLayout(False)
        Me.fraButtons.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

End Sub
	Public WithEvents _optVarianceType_0 As System.Windows.Forms.RadioButton
	Public WithEvents _optVarianceType_1 As System.Windows.Forms.RadioButton
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents fraVarLabel As System.Windows.Forms.Panel
	Public WithEvents _optLabelType_0 As System.Windows.Forms.RadioButton
	Public WithEvents _optLabelType_1 As System.Windows.Forms.RadioButton
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents fraStatLabel As System.Windows.Forms.Panel
	Public WithEvents _optUnits_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optUnits_0 As System.Windows.Forms.RadioButton
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents fraUnits As System.Windows.Forms.Panel
	Public WithEvents cmdBrowse As System.Windows.Forms.Button
	Public WithEvents txtProject As System.Windows.Forms.TextBox
	Public WithEvents txtUser As System.Windows.Forms.TextBox
	Public cdlgOpen As System.Windows.Forms.OpenFileDialog
	Public WithEvents cmdOk As System.Windows.Forms.Button
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents fraButtons As System.Windows.Forms.Panel
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents lblUserID As System.Windows.Forms.Label
#End Region
End Class
