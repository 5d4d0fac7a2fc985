<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFreq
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
        Me.components = New System.ComponentModel.Container()
        Me.zgcFreq = New ZedGraph.ZedGraphControl()
        Me.SuspendLayout()
        '
        'zgcFreq
        '
        Me.zgcFreq.Dock = System.Windows.Forms.DockStyle.Fill
        Me.zgcFreq.Name = "zgcFreq"
        Me.zgcFreq.TabIndex = 0
        '
        'frmFreq
        '
        Me.ClientSize = New System.Drawing.Size(860, 580)
        Me.Controls.Add(Me.zgcFreq)
        Me.Name = "frmFreq"
        Me.Text = "Flood Frequency"
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents zgcFreq As ZedGraph.ZedGraphControl
End Class
