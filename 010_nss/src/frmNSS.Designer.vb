<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNSS
    Inherits System.Windows.Forms.Form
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
	Public WithEvents _mnuTop_0 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuSaveAs As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuReport As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuRecent_0 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileSep1_0 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mnuDatabase As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuFileSep_1 As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuTop_1 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuGraphFrequency As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuGraphHydrograph As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents _mnuTop_5 As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuHelpManual As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuWeb As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
	Public WithEvents _optAnalysisType_0 As System.Windows.Forms.RadioButton
	Public WithEvents _optAnalysisType_1 As System.Windows.Forms.RadioButton
	Public WithEvents _optAnalysisType_2 As System.Windows.Forms.RadioButton
	Public cdlgOpen As System.Windows.Forms.OpenFileDialog
	Public cdlgSave As System.Windows.Forms.SaveFileDialog
	Public WithEvents cmdFrequency As System.Windows.Forms.Button
	Public WithEvents cmdWeight As System.Windows.Forms.Button
	Public WithEvents cmdHydrograph As System.Windows.Forms.Button
	Public WithEvents fraBottom As System.Windows.Forms.Panel
	Public WithEvents _txtEstimate_1 As System.Windows.Forms.TextBox
	Public WithEvents _txtSummary_1 As System.Windows.Forms.TextBox
	Public WithEvents cboScenarioUrban As System.Windows.Forms.ComboBox
	Public WithEvents _fraManageEstimate_1 As System.Windows.Forms.GroupBox
	Public WithEvents cmdEditRural As System.Windows.Forms.Button
	Public WithEvents cmdNewRural As System.Windows.Forms.Button
	Public WithEvents cmdDeleteRural As System.Windows.Forms.Button
	Public WithEvents _txtEstimate_0 As System.Windows.Forms.TextBox
	Public WithEvents _txtSummary_0 As System.Windows.Forms.TextBox
	Public WithEvents cboScenarioRural As System.Windows.Forms.ComboBox
	Public WithEvents _fraManageEstimate_0 As System.Windows.Forms.GroupBox
	Public WithEvents txtName As System.Windows.Forms.TextBox
	Public WithEvents cboState As System.Windows.Forms.ComboBox
	Public WithEvents lblAnalysisType As System.Windows.Forms.Label
	Public WithEvents lblBasinName As System.Windows.Forms.Label
	Public WithEvents lblState As System.Windows.Forms.Label
	Public WithEvents fraManageEstimate As Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray
	Public WithEvents fraNewEditDel As Microsoft.VisualBasic.Compatibility.VB6.PanelArray
	Public WithEvents mnuFileSep As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
	Public WithEvents mnuFileSep1 As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
	Public WithEvents mnuRecent As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
	Public WithEvents mnuTop As Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray
	Public WithEvents optAnalysisType As Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray
	Public WithEvents txtEstimate As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	Public WithEvents txtSummary As Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNSS))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip
        Me._mnuTop_0 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuReport = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuRecent_0 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuFileSep1_0 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuDatabase = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuFileSep_1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuTop_1 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuGraphFrequency = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuGraphHydrograph = New System.Windows.Forms.ToolStripMenuItem
        Me._mnuTop_5 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpManual = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuWeb = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
        Me._optAnalysisType_0 = New System.Windows.Forms.RadioButton
        Me._optAnalysisType_1 = New System.Windows.Forms.RadioButton
        Me._optAnalysisType_2 = New System.Windows.Forms.RadioButton
        Me.cdlgOpen = New System.Windows.Forms.OpenFileDialog
        Me.cdlgSave = New System.Windows.Forms.SaveFileDialog
        Me.fraBottom = New System.Windows.Forms.Panel
        Me.cmdFrequency = New System.Windows.Forms.Button
        Me.cmdWeight = New System.Windows.Forms.Button
        Me.cmdHydrograph = New System.Windows.Forms.Button
        Me._fraManageEstimate_1 = New System.Windows.Forms.GroupBox
        Me.cmdNewUrban = New System.Windows.Forms.Button
        Me.cmdDeleteUrban = New System.Windows.Forms.Button
        Me.cmdEditUrban = New System.Windows.Forms.Button
        Me.cboScenarioUrban = New System.Windows.Forms.ComboBox
        Me.SplitUrban = New System.Windows.Forms.SplitContainer
        Me._txtSummary_1 = New System.Windows.Forms.TextBox
        Me._txtEstimate_1 = New System.Windows.Forms.TextBox
        Me._fraManageEstimate_0 = New System.Windows.Forms.GroupBox
        Me.cmdEditRural = New System.Windows.Forms.Button
        Me.cmdNewRural = New System.Windows.Forms.Button
        Me.cmdDeleteRural = New System.Windows.Forms.Button
        Me.cboScenarioRural = New System.Windows.Forms.ComboBox
        Me.SplitRural = New System.Windows.Forms.SplitContainer
        Me._txtSummary_0 = New System.Windows.Forms.TextBox
        Me._txtEstimate_0 = New System.Windows.Forms.TextBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.cboState = New System.Windows.Forms.ComboBox
        Me.lblAnalysisType = New System.Windows.Forms.Label
        Me.lblBasinName = New System.Windows.Forms.Label
        Me.lblState = New System.Windows.Forms.Label
        Me.fraManageEstimate = New Microsoft.VisualBasic.Compatibility.VB6.GroupBoxArray(Me.components)
        Me.fraNewEditDel = New Microsoft.VisualBasic.Compatibility.VB6.PanelArray(Me.components)
        Me.mnuFileSep = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
        Me.mnuFileSep1 = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
        Me.mnuRecent = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
        Me.mnuTop = New Microsoft.VisualBasic.Compatibility.VB6.ToolStripMenuItemArray(Me.components)
        Me.optAnalysisType = New Microsoft.VisualBasic.Compatibility.VB6.RadioButtonArray(Me.components)
        Me.txtEstimate = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.txtSummary = New Microsoft.VisualBasic.Compatibility.VB6.TextBoxArray(Me.components)
        Me.SplitRuralUrban = New System.Windows.Forms.SplitContainer
        Me.MainMenu1.SuspendLayout()
        Me.fraBottom.SuspendLayout()
        Me._fraManageEstimate_1.SuspendLayout()
        CType(Me.SplitUrban, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitUrban.Panel1.SuspendLayout()
        Me.SplitUrban.Panel2.SuspendLayout()
        Me.SplitUrban.SuspendLayout()
        Me._fraManageEstimate_0.SuspendLayout()
        CType(Me.SplitRural, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitRural.Panel1.SuspendLayout()
        Me.SplitRural.Panel2.SuspendLayout()
        Me.SplitRural.SuspendLayout()
        CType(Me.fraManageEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fraNewEditDel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuFileSep, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuFileSep1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuRecent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.mnuTop, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.optAnalysisType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitRuralUrban, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitRuralUrban.Panel1.SuspendLayout()
        Me.SplitRuralUrban.Panel2.SuspendLayout()
        Me.SplitRuralUrban.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me._mnuTop_0, Me._mnuTop_1, Me._mnuTop_5})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(708, 24)
        Me.MainMenu1.TabIndex = 31
        '
        '_mnuTop_0
        '
        Me._mnuTop_0.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpen, Me.mnuSaveAs, Me.mnuReport, Me._mnuRecent_0, Me.mnuOptions, Me._mnuFileSep1_0, Me.mnuDatabase, Me._mnuFileSep_1, Me.mnuExit})
        Me.mnuTop.SetIndex(Me._mnuTop_0, CType(0, Short))
        Me._mnuTop_0.Name = "_mnuTop_0"
        Me._mnuTop_0.Size = New System.Drawing.Size(37, 20)
        Me._mnuTop_0.Text = "&File"
        '
        'mnuOpen
        '
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Size = New System.Drawing.Size(156, 22)
        Me.mnuOpen.Text = "&Open"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Name = "mnuSaveAs"
        Me.mnuSaveAs.Size = New System.Drawing.Size(156, 22)
        Me.mnuSaveAs.Text = "&Save As..."
        '
        'mnuReport
        '
        Me.mnuReport.Name = "mnuReport"
        Me.mnuReport.Size = New System.Drawing.Size(156, 22)
        Me.mnuReport.Text = "&Report"
        '
        '_mnuRecent_0
        '
        Me.mnuRecent.SetIndex(Me._mnuRecent_0, CType(0, Short))
        Me._mnuRecent_0.Name = "_mnuRecent_0"
        Me._mnuRecent_0.Size = New System.Drawing.Size(153, 6)
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(156, 22)
        Me.mnuOptions.Text = "O&ptions"
        '
        '_mnuFileSep1_0
        '
        Me._mnuFileSep1_0.Name = "_mnuFileSep1_0"
        Me._mnuFileSep1_0.Size = New System.Drawing.Size(153, 6)
        '
        'mnuDatabase
        '
        Me.mnuDatabase.Name = "mnuDatabase"
        Me.mnuDatabase.Size = New System.Drawing.Size(156, 22)
        Me.mnuDatabase.Text = "Select &Database"
        '
        '_mnuFileSep_1
        '
        Me._mnuFileSep_1.Name = "_mnuFileSep_1"
        Me._mnuFileSep_1.Size = New System.Drawing.Size(153, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(156, 22)
        Me.mnuExit.Text = "E&xit"
        '
        '_mnuTop_1
        '
        Me._mnuTop_1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuGraphFrequency, Me.mnuGraphHydrograph})
        Me.mnuTop.SetIndex(Me._mnuTop_1, CType(1, Short))
        Me._mnuTop_1.Name = "_mnuTop_1"
        Me._mnuTop_1.Size = New System.Drawing.Size(51, 20)
        Me._mnuTop_1.Text = "&Graph"
        '
        'mnuGraphFrequency
        '
        Me.mnuGraphFrequency.Name = "mnuGraphFrequency"
        Me.mnuGraphFrequency.Size = New System.Drawing.Size(138, 22)
        Me.mnuGraphFrequency.Text = "Fre&quency"
        '
        'mnuGraphHydrograph
        '
        Me.mnuGraphHydrograph.Name = "mnuGraphHydrograph"
        Me.mnuGraphHydrograph.Size = New System.Drawing.Size(138, 22)
        Me.mnuGraphHydrograph.Text = "H&ydrograph"
        '
        '_mnuTop_5
        '
        Me._mnuTop_5.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpManual, Me.mnuWeb, Me.mnuHelpAbout})
        Me.mnuTop.SetIndex(Me._mnuTop_5, CType(5, Short))
        Me._mnuTop_5.Name = "_mnuTop_5"
        Me._mnuTop_5.Size = New System.Drawing.Size(44, 20)
        Me._mnuTop_5.Text = "&Help"
        '
        'mnuHelpManual
        '
        Me.mnuHelpManual.Name = "mnuHelpManual"
        Me.mnuHelpManual.Size = New System.Drawing.Size(140, 22)
        Me.mnuHelpManual.Text = "&User Manual"
        '
        'mnuWeb
        '
        Me.mnuWeb.Name = "mnuWeb"
        Me.mnuWeb.Size = New System.Drawing.Size(140, 22)
        Me.mnuWeb.Text = "&Web Site"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(140, 22)
        Me.mnuHelpAbout.Text = "&About"
        '
        '_optAnalysisType_0
        '
        Me._optAnalysisType_0.AutoSize = True
        Me._optAnalysisType_0.BackColor = System.Drawing.SystemColors.Control
        Me._optAnalysisType_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._optAnalysisType_0.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optAnalysisType_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAnalysisType.SetIndex(Me._optAnalysisType_0, CType(0, Short))
        Me._optAnalysisType_0.Location = New System.Drawing.Point(112, 32)
        Me._optAnalysisType_0.Name = "_optAnalysisType_0"
        Me._optAnalysisType_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optAnalysisType_0.Size = New System.Drawing.Size(52, 18)
        Me._optAnalysisType_0.TabIndex = 1
        Me._optAnalysisType_0.TabStop = True
        Me._optAnalysisType_0.Text = "Peak"
        Me._optAnalysisType_0.UseVisualStyleBackColor = False
        '
        '_optAnalysisType_1
        '
        Me._optAnalysisType_1.AutoSize = True
        Me._optAnalysisType_1.BackColor = System.Drawing.SystemColors.Control
        Me._optAnalysisType_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._optAnalysisType_1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optAnalysisType_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAnalysisType.SetIndex(Me._optAnalysisType_1, CType(1, Short))
        Me._optAnalysisType_1.Location = New System.Drawing.Point(192, 32)
        Me._optAnalysisType_1.Name = "_optAnalysisType_1"
        Me._optAnalysisType_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optAnalysisType_1.Size = New System.Drawing.Size(83, 18)
        Me._optAnalysisType_1.TabIndex = 2
        Me._optAnalysisType_1.TabStop = True
        Me._optAnalysisType_1.Text = "Probability"
        Me._optAnalysisType_1.UseVisualStyleBackColor = False
        '
        '_optAnalysisType_2
        '
        Me._optAnalysisType_2.AutoSize = True
        Me._optAnalysisType_2.BackColor = System.Drawing.SystemColors.Control
        Me._optAnalysisType_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._optAnalysisType_2.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._optAnalysisType_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optAnalysisType.SetIndex(Me._optAnalysisType_2, CType(2, Short))
        Me._optAnalysisType_2.Location = New System.Drawing.Point(301, 32)
        Me._optAnalysisType_2.Name = "_optAnalysisType_2"
        Me._optAnalysisType_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._optAnalysisType_2.Size = New System.Drawing.Size(56, 18)
        Me._optAnalysisType_2.TabIndex = 3
        Me._optAnalysisType_2.TabStop = True
        Me._optAnalysisType_2.Text = "Other"
        Me._optAnalysisType_2.UseVisualStyleBackColor = False
        '
        'fraBottom
        '
        Me.fraBottom.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.fraBottom.BackColor = System.Drawing.SystemColors.Control
        Me.fraBottom.Controls.Add(Me.cmdFrequency)
        Me.fraBottom.Controls.Add(Me.cmdWeight)
        Me.fraBottom.Controls.Add(Me.cmdHydrograph)
        Me.fraBottom.Cursor = System.Windows.Forms.Cursors.Default
        Me.fraBottom.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraBottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraBottom.Location = New System.Drawing.Point(19, 488)
        Me.fraBottom.Name = "fraBottom"
        Me.fraBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraBottom.Size = New System.Drawing.Size(313, 25)
        Me.fraBottom.TabIndex = 25
        Me.fraBottom.Text = "Frame1"
        '
        'cmdFrequency
        '
        Me.cmdFrequency.AutoSize = True
        Me.cmdFrequency.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFrequency.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdFrequency.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFrequency.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdFrequency.Location = New System.Drawing.Point(0, 0)
        Me.cmdFrequency.Name = "cmdFrequency"
        Me.cmdFrequency.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdFrequency.Size = New System.Drawing.Size(113, 25)
        Me.cmdFrequency.TabIndex = 22
        Me.cmdFrequency.Text = "Fre&quency Plot"
        Me.cmdFrequency.UseVisualStyleBackColor = False
        '
        'cmdWeight
        '
        Me.cmdWeight.AutoSize = True
        Me.cmdWeight.BackColor = System.Drawing.SystemColors.Control
        Me.cmdWeight.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdWeight.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdWeight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdWeight.Location = New System.Drawing.Point(240, 0)
        Me.cmdWeight.Name = "cmdWeight"
        Me.cmdWeight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdWeight.Size = New System.Drawing.Size(73, 25)
        Me.cmdWeight.TabIndex = 24
        Me.cmdWeight.Text = "&Weight"
        Me.cmdWeight.UseVisualStyleBackColor = False
        '
        'cmdHydrograph
        '
        Me.cmdHydrograph.AutoSize = True
        Me.cmdHydrograph.BackColor = System.Drawing.SystemColors.Control
        Me.cmdHydrograph.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdHydrograph.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdHydrograph.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdHydrograph.Location = New System.Drawing.Point(120, 0)
        Me.cmdHydrograph.Name = "cmdHydrograph"
        Me.cmdHydrograph.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdHydrograph.Size = New System.Drawing.Size(113, 25)
        Me.cmdHydrograph.TabIndex = 23
        Me.cmdHydrograph.Text = "H&ydrograph"
        Me.cmdHydrograph.UseVisualStyleBackColor = False
        '
        '_fraManageEstimate_1
        '
        Me._fraManageEstimate_1.BackColor = System.Drawing.SystemColors.Control
        Me._fraManageEstimate_1.Controls.Add(Me.cmdNewUrban)
        Me._fraManageEstimate_1.Controls.Add(Me.cmdDeleteUrban)
        Me._fraManageEstimate_1.Controls.Add(Me.cmdEditUrban)
        Me._fraManageEstimate_1.Controls.Add(Me.cboScenarioUrban)
        Me._fraManageEstimate_1.Controls.Add(Me.SplitUrban)
        Me._fraManageEstimate_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me._fraManageEstimate_1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._fraManageEstimate_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraManageEstimate.SetIndex(Me._fraManageEstimate_1, CType(1, Short))
        Me._fraManageEstimate_1.Location = New System.Drawing.Point(0, 0)
        Me._fraManageEstimate_1.Name = "_fraManageEstimate_1"
        Me._fraManageEstimate_1.Padding = New System.Windows.Forms.Padding(0)
        Me._fraManageEstimate_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._fraManageEstimate_1.Size = New System.Drawing.Size(312, 398)
        Me._fraManageEstimate_1.TabIndex = 15
        Me._fraManageEstimate_1.TabStop = False
        Me._fraManageEstimate_1.Text = "&Urban"
        '
        'cmdNewUrban
        '
        Me.cmdNewUrban.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewUrban.AutoSize = True
        Me.cmdNewUrban.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNewUrban.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNewUrban.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNewUrban.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNewUrban.Location = New System.Drawing.Point(162, 16)
        Me.cmdNewUrban.Name = "cmdNewUrban"
        Me.cmdNewUrban.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNewUrban.Size = New System.Drawing.Size(42, 24)
        Me.cmdNewUrban.TabIndex = 17
        Me.cmdNewUrban.Text = "New"
        Me.cmdNewUrban.UseVisualStyleBackColor = False
        '
        'cmdDeleteUrban
        '
        Me.cmdDeleteUrban.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteUrban.AutoSize = True
        Me.cmdDeleteUrban.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDeleteUrban.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDeleteUrban.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeleteUrban.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDeleteUrban.Location = New System.Drawing.Point(258, 16)
        Me.cmdDeleteUrban.Name = "cmdDeleteUrban"
        Me.cmdDeleteUrban.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDeleteUrban.Size = New System.Drawing.Size(51, 24)
        Me.cmdDeleteUrban.TabIndex = 19
        Me.cmdDeleteUrban.Text = "Delete"
        Me.cmdDeleteUrban.UseVisualStyleBackColor = False
        '
        'cmdEditUrban
        '
        Me.cmdEditUrban.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditUrban.AutoSize = True
        Me.cmdEditUrban.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditUrban.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditUrban.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditUrban.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditUrban.Location = New System.Drawing.Point(210, 16)
        Me.cmdEditUrban.Name = "cmdEditUrban"
        Me.cmdEditUrban.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditUrban.Size = New System.Drawing.Size(42, 24)
        Me.cmdEditUrban.TabIndex = 18
        Me.cmdEditUrban.Text = "Edit"
        Me.cmdEditUrban.UseVisualStyleBackColor = False
        '
        'cboScenarioUrban
        '
        Me.cboScenarioUrban.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboScenarioUrban.BackColor = System.Drawing.SystemColors.Window
        Me.cboScenarioUrban.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScenarioUrban.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScenarioUrban.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboScenarioUrban.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScenarioUrban.Location = New System.Drawing.Point(8, 16)
        Me.cboScenarioUrban.Name = "cboScenarioUrban"
        Me.cboScenarioUrban.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScenarioUrban.Size = New System.Drawing.Size(148, 22)
        Me.cboScenarioUrban.TabIndex = 16
        '
        'SplitUrban
        '
        Me.SplitUrban.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitUrban.Location = New System.Drawing.Point(8, 44)
        Me.SplitUrban.Name = "SplitUrban"
        Me.SplitUrban.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitUrban.Panel1
        '
        Me.SplitUrban.Panel1.Controls.Add(Me._txtSummary_1)
        '
        'SplitUrban.Panel2
        '
        Me.SplitUrban.Panel2.Controls.Add(Me._txtEstimate_1)
        Me.SplitUrban.Size = New System.Drawing.Size(300, 351)
        Me.SplitUrban.SplitterDistance = 129
        Me.SplitUrban.TabIndex = 27
        '
        '_txtSummary_1
        '
        Me._txtSummary_1.AcceptsReturn = True
        Me._txtSummary_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me._txtSummary_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtSummary_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtSummary_1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtSummary_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSummary.SetIndex(Me._txtSummary_1, CType(1, Short))
        Me._txtSummary_1.Location = New System.Drawing.Point(0, 0)
        Me._txtSummary_1.MaxLength = 0
        Me._txtSummary_1.Multiline = True
        Me._txtSummary_1.Name = "_txtSummary_1"
        Me._txtSummary_1.ReadOnly = True
        Me._txtSummary_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtSummary_1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me._txtSummary_1.Size = New System.Drawing.Size(300, 129)
        Me._txtSummary_1.TabIndex = 20
        Me._txtSummary_1.Text = "txtSummary(1)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        '_txtEstimate_1
        '
        Me._txtEstimate_1.AcceptsReturn = True
        Me._txtEstimate_1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me._txtEstimate_1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtEstimate_1.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtEstimate_1.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtEstimate_1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEstimate.SetIndex(Me._txtEstimate_1, CType(1, Short))
        Me._txtEstimate_1.Location = New System.Drawing.Point(0, 0)
        Me._txtEstimate_1.MaxLength = 0
        Me._txtEstimate_1.Multiline = True
        Me._txtEstimate_1.Name = "_txtEstimate_1"
        Me._txtEstimate_1.ReadOnly = True
        Me._txtEstimate_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtEstimate_1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me._txtEstimate_1.Size = New System.Drawing.Size(300, 218)
        Me._txtEstimate_1.TabIndex = 21
        Me._txtEstimate_1.Text = "txtEstimate(1)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        '_fraManageEstimate_0
        '
        Me._fraManageEstimate_0.BackColor = System.Drawing.SystemColors.Control
        Me._fraManageEstimate_0.Controls.Add(Me.cmdEditRural)
        Me._fraManageEstimate_0.Controls.Add(Me.cmdNewRural)
        Me._fraManageEstimate_0.Controls.Add(Me.cmdDeleteRural)
        Me._fraManageEstimate_0.Controls.Add(Me.cboScenarioRural)
        Me._fraManageEstimate_0.Controls.Add(Me.SplitRural)
        Me._fraManageEstimate_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._fraManageEstimate_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._fraManageEstimate_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraManageEstimate.SetIndex(Me._fraManageEstimate_0, CType(0, Short))
        Me._fraManageEstimate_0.Location = New System.Drawing.Point(0, 0)
        Me._fraManageEstimate_0.Name = "_fraManageEstimate_0"
        Me._fraManageEstimate_0.Padding = New System.Windows.Forms.Padding(0)
        Me._fraManageEstimate_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._fraManageEstimate_0.Size = New System.Drawing.Size(373, 398)
        Me._fraManageEstimate_0.TabIndex = 8
        Me._fraManageEstimate_0.TabStop = False
        Me._fraManageEstimate_0.Text = "&Rural"
        '
        'cmdEditRural
        '
        Me.cmdEditRural.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdEditRural.AutoSize = True
        Me.cmdEditRural.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEditRural.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdEditRural.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEditRural.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdEditRural.Location = New System.Drawing.Point(274, 16)
        Me.cmdEditRural.Name = "cmdEditRural"
        Me.cmdEditRural.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdEditRural.Size = New System.Drawing.Size(43, 24)
        Me.cmdEditRural.TabIndex = 11
        Me.cmdEditRural.Text = "Edit"
        Me.cmdEditRural.UseVisualStyleBackColor = False
        '
        'cmdNewRural
        '
        Me.cmdNewRural.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdNewRural.AutoSize = True
        Me.cmdNewRural.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNewRural.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdNewRural.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNewRural.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdNewRural.Location = New System.Drawing.Point(219, 16)
        Me.cmdNewRural.Name = "cmdNewRural"
        Me.cmdNewRural.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdNewRural.Size = New System.Drawing.Size(49, 24)
        Me.cmdNewRural.TabIndex = 10
        Me.cmdNewRural.Text = "New"
        Me.cmdNewRural.UseVisualStyleBackColor = False
        '
        'cmdDeleteRural
        '
        Me.cmdDeleteRural.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDeleteRural.AutoSize = True
        Me.cmdDeleteRural.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDeleteRural.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDeleteRural.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeleteRural.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDeleteRural.Location = New System.Drawing.Point(323, 16)
        Me.cmdDeleteRural.Name = "cmdDeleteRural"
        Me.cmdDeleteRural.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDeleteRural.Size = New System.Drawing.Size(47, 24)
        Me.cmdDeleteRural.TabIndex = 12
        Me.cmdDeleteRural.Text = "Delete"
        Me.cmdDeleteRural.UseVisualStyleBackColor = False
        '
        'cboScenarioRural
        '
        Me.cboScenarioRural.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboScenarioRural.BackColor = System.Drawing.SystemColors.Window
        Me.cboScenarioRural.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboScenarioRural.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboScenarioRural.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboScenarioRural.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboScenarioRural.Location = New System.Drawing.Point(8, 16)
        Me.cboScenarioRural.Name = "cboScenarioRural"
        Me.cboScenarioRural.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboScenarioRural.Size = New System.Drawing.Size(205, 22)
        Me.cboScenarioRural.TabIndex = 9
        '
        'SplitRural
        '
        Me.SplitRural.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitRural.Location = New System.Drawing.Point(8, 44)
        Me.SplitRural.Name = "SplitRural"
        Me.SplitRural.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitRural.Panel1
        '
        Me.SplitRural.Panel1.Controls.Add(Me._txtSummary_0)
        '
        'SplitRural.Panel2
        '
        Me.SplitRural.Panel2.Controls.Add(Me._txtEstimate_0)
        Me.SplitRural.Size = New System.Drawing.Size(362, 351)
        Me.SplitRural.SplitterDistance = 152
        Me.SplitRural.TabIndex = 26
        '
        '_txtSummary_0
        '
        Me._txtSummary_0.AcceptsReturn = True
        Me._txtSummary_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me._txtSummary_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtSummary_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtSummary_0.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtSummary_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSummary.SetIndex(Me._txtSummary_0, CType(0, Short))
        Me._txtSummary_0.Location = New System.Drawing.Point(0, 0)
        Me._txtSummary_0.MaxLength = 0
        Me._txtSummary_0.Multiline = True
        Me._txtSummary_0.Name = "_txtSummary_0"
        Me._txtSummary_0.ReadOnly = True
        Me._txtSummary_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtSummary_0.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me._txtSummary_0.Size = New System.Drawing.Size(362, 152)
        Me._txtSummary_0.TabIndex = 13
        Me._txtSummary_0.Text = "txtSummary(0)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        '_txtEstimate_0
        '
        Me._txtEstimate_0.AcceptsReturn = True
        Me._txtEstimate_0.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me._txtEstimate_0.Cursor = System.Windows.Forms.Cursors.IBeam
        Me._txtEstimate_0.Dock = System.Windows.Forms.DockStyle.Fill
        Me._txtEstimate_0.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._txtEstimate_0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtEstimate.SetIndex(Me._txtEstimate_0, CType(0, Short))
        Me._txtEstimate_0.Location = New System.Drawing.Point(0, 0)
        Me._txtEstimate_0.MaxLength = 0
        Me._txtEstimate_0.Multiline = True
        Me._txtEstimate_0.Name = "_txtEstimate_0"
        Me._txtEstimate_0.ReadOnly = True
        Me._txtEstimate_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._txtEstimate_0.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me._txtEstimate_0.Size = New System.Drawing.Size(362, 195)
        Me._txtEstimate_0.TabIndex = 14
        Me._txtEstimate_0.Text = "txtEstimate(0)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me._txtEstimate_0.WordWrap = False
        '
        'txtName
        '
        Me.txtName.AcceptsReturn = True
        Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtName.BackColor = System.Drawing.SystemColors.Window
        Me.txtName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtName.Location = New System.Drawing.Point(256, 56)
        Me.txtName.MaxLength = 0
        Me.txtName.Name = "txtName"
        Me.txtName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtName.Size = New System.Drawing.Size(444, 20)
        Me.txtName.TabIndex = 7
        Me.txtName.Text = "unnamed"
        '
        'cboState
        '
        Me.cboState.BackColor = System.Drawing.SystemColors.Window
        Me.cboState.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboState.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboState.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboState.Location = New System.Drawing.Point(62, 56)
        Me.cboState.Name = "cboState"
        Me.cboState.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboState.Size = New System.Drawing.Size(121, 22)
        Me.cboState.TabIndex = 5
        Me.cboState.Tag = "-999"
        '
        'lblAnalysisType
        '
        Me.lblAnalysisType.AutoSize = True
        Me.lblAnalysisType.BackColor = System.Drawing.Color.Transparent
        Me.lblAnalysisType.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAnalysisType.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnalysisType.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAnalysisType.Location = New System.Drawing.Point(16, 34)
        Me.lblAnalysisType.Name = "lblAnalysisType"
        Me.lblAnalysisType.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAnalysisType.Size = New System.Drawing.Size(86, 14)
        Me.lblAnalysisType.TabIndex = 0
        Me.lblAnalysisType.Text = "Analysis Type:"
        '
        'lblBasinName
        '
        Me.lblBasinName.AutoSize = True
        Me.lblBasinName.BackColor = System.Drawing.Color.Transparent
        Me.lblBasinName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBasinName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBasinName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblBasinName.Location = New System.Drawing.Point(189, 59)
        Me.lblBasinName.Name = "lblBasinName"
        Me.lblBasinName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBasinName.Size = New System.Drawing.Size(58, 14)
        Me.lblBasinName.TabIndex = 6
        Me.lblBasinName.Text = "Site &Name:"
        Me.lblBasinName.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.BackColor = System.Drawing.Color.Transparent
        Me.lblState.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblState.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblState.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblState.Location = New System.Drawing.Point(16, 59)
        Me.lblState.Name = "lblState"
        Me.lblState.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblState.Size = New System.Drawing.Size(35, 14)
        Me.lblState.TabIndex = 4
        Me.lblState.Text = "&State:"
        Me.lblState.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'SplitRuralUrban
        '
        Me.SplitRuralUrban.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitRuralUrban.Location = New System.Drawing.Point(11, 84)
        Me.SplitRuralUrban.Name = "SplitRuralUrban"
        '
        'SplitRuralUrban.Panel1
        '
        Me.SplitRuralUrban.Panel1.Controls.Add(Me._fraManageEstimate_0)
        '
        'SplitRuralUrban.Panel2
        '
        Me.SplitRuralUrban.Panel2.Controls.Add(Me._fraManageEstimate_1)
        Me.SplitRuralUrban.Size = New System.Drawing.Size(689, 398)
        Me.SplitRuralUrban.SplitterDistance = 373
        Me.SplitRuralUrban.TabIndex = 32
        '
        'frmNSS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(708, 520)
        Me.Controls.Add(Me._optAnalysisType_0)
        Me.Controls.Add(Me._optAnalysisType_1)
        Me.Controls.Add(Me._optAnalysisType_2)
        Me.Controls.Add(Me.fraBottom)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.cboState)
        Me.Controls.Add(Me.lblAnalysisType)
        Me.Controls.Add(Me.lblBasinName)
        Me.Controls.Add(Me.lblState)
        Me.Controls.Add(Me.MainMenu1)
        Me.Controls.Add(Me.SplitRuralUrban)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(11, 57)
        Me.Name = "frmNSS"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "National Streamflow Statistics (NSS)"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.fraBottom.ResumeLayout(False)
        Me.fraBottom.PerformLayout()
        Me._fraManageEstimate_1.ResumeLayout(False)
        Me._fraManageEstimate_1.PerformLayout()
        Me.SplitUrban.Panel1.ResumeLayout(False)
        Me.SplitUrban.Panel1.PerformLayout()
        Me.SplitUrban.Panel2.ResumeLayout(False)
        Me.SplitUrban.Panel2.PerformLayout()
        CType(Me.SplitUrban, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitUrban.ResumeLayout(False)
        Me._fraManageEstimate_0.ResumeLayout(False)
        Me._fraManageEstimate_0.PerformLayout()
        Me.SplitRural.Panel1.ResumeLayout(False)
        Me.SplitRural.Panel1.PerformLayout()
        Me.SplitRural.Panel2.ResumeLayout(False)
        Me.SplitRural.Panel2.PerformLayout()
        CType(Me.SplitRural, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitRural.ResumeLayout(False)
        CType(Me.fraManageEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fraNewEditDel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuFileSep, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuFileSep1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuRecent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.mnuTop, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.optAnalysisType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSummary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitRuralUrban.Panel1.ResumeLayout(False)
        Me.SplitRuralUrban.Panel2.ResumeLayout(False)
        CType(Me.SplitRuralUrban, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitRuralUrban.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SplitRuralUrban As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitRural As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitUrban As System.Windows.Forms.SplitContainer
    Public WithEvents cmdNewUrban As System.Windows.Forms.Button
    Public WithEvents cmdDeleteUrban As System.Windows.Forms.Button
    Public WithEvents cmdEditUrban As System.Windows.Forms.Button
#End Region
End Class
