' Stand-in for atcGraph.atcGraphForm: a window showing one ZedGraph graph, with a File menu (save the
' picture, close) and an Analysis menu. The only caller, frmHyd, takes the Analysis menu and the first
' two File items (Save Data... and its separator) away, so those carry no action here.
Imports System.Windows.Forms
Imports ZedGraph

Namespace atcGraph
    Public Class atcGraphForm
        Inherits Form

        Private pZgc As New ZedGraphControl

        Public Sub New()
            Text = "Graph"
            pZgc.Dock = DockStyle.Fill
            Controls.Add(pZgc)
            Dim lFile As New MenuItem("File")
            lFile.MenuItems.Add("Save Data...")
            lFile.MenuItems.Add("-")
            lFile.MenuItems.Add("Save Image...", AddressOf SaveImage)
            lFile.MenuItems.Add("Close", AddressOf CloseForm)
            Dim lAnalysis As New MenuItem("Analysis")
            Menu = New MainMenu(New MenuItem() {lFile, lAnalysis})
        End Sub

        Public ReadOnly Property ZedGraphCtrl() As ZedGraphControl
            Get
                Return pZgc
            End Get
        End Property

        Private Sub SaveImage(ByVal sender As Object, ByVal e As EventArgs)
            pZgc.SaveAsBitmap()
        End Sub

        Private Sub CloseForm(ByVal sender As Object, ByVal e As EventArgs)
            Close()
        End Sub
    End Class
End Namespace
