<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHyd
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
	Public WithEvents _cmdHyd_0 As System.Windows.Forms.Button
	Public WithEvents _cmdHyd_1 As System.Windows.Forms.Button
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents fraButtons As System.Windows.Forms.Panel
	Public WithEvents chkBasLen As System.Windows.Forms.CheckBox
	Public WithEvents cboInterval As System.Windows.Forms.ComboBox
	Public WithEvents lblBasinLength As System.Windows.Forms.Label
	Public WithEvents lblInterval As System.Windows.Forms.Label
	Public WithEvents lblLagtime As System.Windows.Forms.Label
	Friend WithEvents atxBasinLength As atcControls.atcText
	Public WithEvents cmdHyd As Microsoft.VisualBasic.Compatibility.VB6.ButtonArray
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHyd))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblBasinLength = New System.Windows.Forms.Label()
        Me.fraButtons = New System.Windows.Forms.Panel()
        Me._cmdHyd_0 = New System.Windows.Forms.Button()
        Me._cmdHyd_1 = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.chkBasLen = New System.Windows.Forms.CheckBox()
        Me.cboInterval = New System.Windows.Forms.ComboBox()
        Me.lblInterval = New System.Windows.Forms.Label()
        Me.lblLagtime = New System.Windows.Forms.Label()
        Me.cmdHyd = New Microsoft.VisualBasic.Compatibility.VB6.ButtonArray(Me.components)
        Me.atxBasinLength = New atcControls.atcText()
        Me.fraButtons.SuspendLayout()
        CType(Me.cmdHyd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblBasinLength
        '
        Me.lblBasinLength.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBasinLength.AutoSize = True
        Me.lblBasinLength.BackColor = System.Drawing.Color.Transparent
        Me.lblBasinLength.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBasinLength.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBasinLength.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblBasinLength.Location = New System.Drawing.Point(376, 18)
        Me.lblBasinLength.Name = "lblBasinLength"
        Me.lblBasinLength.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBasinLength.Size = New System.Drawing.Size(94, 14)
        Me.lblBasinLength.TabIndex = 1
        Me.lblBasinLength.Text = "&Basin Length (mi):"
        Me.lblBasinLength.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ToolTip1.SetToolTip(Me.lblBasinLength, "Units are miles even when metric is used for calculations")
        '
        'fraButtons
        '
        Me.fraButtons.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraButtons.BackColor = System.Drawing.SystemColors.Control
        Me.fraButtons.Controls.Add(Me._cmdHyd_0)
        Me.fraButtons.Controls.Add(Me._cmdHyd_1)
        Me.fraButtons.Controls.Add(Me.cmdClose)
        Me.fraButtons.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraButtons.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraButtons.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraButtons.Location = New System.Drawing.Point(12, 215)
        Me.fraButtons.Name = "fraButtons"
        Me.fraButtons.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraButtons.Size = New System.Drawing.Size(527, 25)
        Me.fraButtons.TabIndex = 8
        '
        '_cmdHyd_0
        '
        Me._cmdHyd_0.AutoSize = True
        Me._cmdHyd_0.BackColor = System.Drawing.SystemColors.Control
        Me._cmdHyd_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdHyd_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdHyd_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHyd.SetIndex(Me._cmdHyd_0, CType(0, Short))
        Me._cmdHyd_0.Location = New System.Drawing.Point(0, 0)
        Me._cmdHyd_0.Name = "_cmdHyd_0"
        Me._cmdHyd_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdHyd_0.Size = New System.Drawing.Size(81, 25)
        Me._cmdHyd_0.TabIndex = 11
        Me._cmdHyd_0.Text = "&Plot"
        Me._cmdHyd_0.UseVisualStyleBackColor = False
        '
        '_cmdHyd_1
        '
        Me._cmdHyd_1.AutoSize = True
        Me._cmdHyd_1.BackColor = System.Drawing.SystemColors.Control
        Me._cmdHyd_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._cmdHyd_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._cmdHyd_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHyd.SetIndex(Me._cmdHyd_1, CType(1, Short))
        Me._cmdHyd_1.Location = New System.Drawing.Point(104, 0)
        Me._cmdHyd_1.Name = "_cmdHyd_1"
        Me._cmdHyd_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._cmdHyd_1.Size = New System.Drawing.Size(81, 25)
        Me._cmdHyd_1.TabIndex = 10
        Me._cmdHyd_1.Text = "&List"
        Me._cmdHyd_1.UseVisualStyleBackColor = False
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.AutoSize = True
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(446, 0)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(81, 25)
        Me.cmdClose.TabIndex = 9
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'chkBasLen
        '
        Me.chkBasLen.AutoSize = True
        Me.chkBasLen.BackColor = System.Drawing.SystemColors.Control
        Me.chkBasLen.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkBasLen.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBasLen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkBasLen.Location = New System.Drawing.Point(8, 16)
        Me.chkBasLen.Name = "chkBasLen"
        Me.chkBasLen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkBasLen.Size = New System.Drawing.Size(314, 18)
        Me.chkBasLen.TabIndex = 0
        Me.chkBasLen.Text = "&Estimate Lag Time using Basin Length  (National Urban only)"
        Me.chkBasLen.UseVisualStyleBackColor = False
        '
        'cboInterval
        '
        Me.cboInterval.BackColor = System.Drawing.SystemColors.Window
        Me.cboInterval.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboInterval.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInterval.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboInterval.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboInterval.Location = New System.Drawing.Point(136, 40)
        Me.cboInterval.Name = "cboInterval"
        Me.cboInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboInterval.Size = New System.Drawing.Size(57, 22)
        Me.cboInterval.TabIndex = 4
        '
        'lblInterval
        '
        Me.lblInterval.BackColor = System.Drawing.Color.Transparent
        Me.lblInterval.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInterval.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInterval.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblInterval.Location = New System.Drawing.Point(9, 43)
        Me.lblInterval.Name = "lblInterval"
        Me.lblInterval.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInterval.Size = New System.Drawing.Size(121, 17)
        Me.lblInterval.TabIndex = 3
        Me.lblInterval.Text = "&Recurrence Interval:"
        '
        'lblLagtime
        '
        Me.lblLagtime.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLagtime.AutoSize = True
        Me.lblLagtime.BackColor = System.Drawing.Color.Transparent
        Me.lblLagtime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLagtime.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLagtime.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblLagtime.Location = New System.Drawing.Point(456, 43)
        Me.lblLagtime.Name = "lblLagtime"
        Me.lblLagtime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLagtime.Size = New System.Drawing.Size(77, 14)
        Me.lblLagtime.TabIndex = 5
        Me.lblLagtime.Text = "Lag Time (hrs)"
        '
        'atxBasinLength
        '
        Me.atxBasinLength.Alignment = System.Windows.Forms.HorizontalAlignment.Left
        Me.atxBasinLength.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.atxBasinLength.DataType = CType(0, atcControls.atcText.ATCoDataType)
        Me.atxBasinLength.DefaultValue = ""
        Me.atxBasinLength.HardMax = -999
        Me.atxBasinLength.HardMin = -999
        Me.atxBasinLength.InsideLimitsBackground = System.Drawing.Color.White
        Me.atxBasinLength.Location = New System.Drawing.Point(479, 13)
        Me.atxBasinLength.MaxWidth = 20
        Me.atxBasinLength.Name = "atxBasinLength"
        Me.atxBasinLength.NumericFormat = "0.#####"
        Me.atxBasinLength.OutsideHardLimitBackground = System.Drawing.Color.Coral
        Me.atxBasinLength.OutsideSoftLimitBackground = System.Drawing.Color.Yellow
        Me.atxBasinLength.SelLength = 0
        Me.atxBasinLength.SelStart = 0
        Me.atxBasinLength.Size = New System.Drawing.Size(48, 21)
        Me.atxBasinLength.SoftMax = -999
        Me.atxBasinLength.SoftMin = -999
        Me.atxBasinLength.TabIndex = 9
        Me.atxBasinLength.ValueDouble = 0
        Me.atxBasinLength.ValueInteger = 0
        '
        'frmHyd
        '
        Me.AcceptButton = Me._cmdHyd_0
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(551, 252)
        Me.Controls.Add(Me.atxBasinLength)
        Me.Controls.Add(Me.fraButtons)
        Me.Controls.Add(Me.chkBasLen)
        Me.Controls.Add(Me.cboInterval)
        Me.Controls.Add(Me.lblBasinLength)
        Me.Controls.Add(Me.lblInterval)
        Me.Controls.Add(Me.lblLagtime)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(211, 138)
        Me.MinimizeBox = False
        Me.Name = "frmHyd"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Hydrograph"
        Me.fraButtons.ResumeLayout(False)
        Me.fraButtons.PerformLayout()
        CType(Me.cmdHyd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
