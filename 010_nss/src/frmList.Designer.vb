<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmList
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmList))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.agdList = New atcControls.atcGrid
        Me.lblListHeader = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'agdList
        '
        Me.agdList.AllowHorizontalScrolling = True
        Me.agdList.AllowNewValidValues = False
        Me.agdList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.agdList.CellBackColor = System.Drawing.SystemColors.Window
        Me.agdList.Fixed3D = False
        Me.agdList.LineColor = System.Drawing.SystemColors.Control
        Me.agdList.LineWidth = 1.0!
        Me.agdList.Location = New System.Drawing.Point(7, 39)
        Me.agdList.Name = "agdList"
        Me.agdList.Size = New System.Drawing.Size(536, 183)
        Me.agdList.Source = Nothing
        Me.agdList.TabIndex = 0
        '
        'lblListHeader
        '
        Me.lblListHeader.AutoSize = True
        Me.lblListHeader.Location = New System.Drawing.Point(7, 5)
        Me.lblListHeader.Name = "lblListHeader"
        Me.lblListHeader.Size = New System.Drawing.Size(39, 14)
        Me.lblListHeader.TabIndex = 1
        Me.lblListHeader.Text = "Label1"
        '
        'frmList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(569, 249)
        Me.Controls.Add(Me.lblListHeader)
        Me.Controls.Add(Me.agdList)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.Name = "frmList"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "Data Listing"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
    Friend WithEvents agdList As atcControls.atcGrid
    Friend WithEvents lblListHeader As System.Windows.Forms.Label
End Class
