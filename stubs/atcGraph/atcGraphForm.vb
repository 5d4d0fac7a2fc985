' Stand-in for atcGraph.atcGraphForm: a window showing one ZedGraph graph, with a File menu (save the
' curves as text, save the picture, close) and an Analysis menu (logarithmic Y axis).
Imports System.IO
Imports System.Windows.Forms
Imports ZedGraph

Namespace atcGraph
    Public Class atcGraphForm
        Inherits Form

        Private pZgc As New ZedGraphControl
        Private pLogY As MenuItem

        Public Sub New()
            Text = "Graph"
            pZgc.Dock = DockStyle.Fill
            Controls.Add(pZgc)
            Dim lFile As New MenuItem("File")
            lFile.MenuItems.Add("Save Data...", AddressOf SaveData)
            lFile.MenuItems.Add("-")
            lFile.MenuItems.Add("Save Image...", AddressOf SaveImage)
            lFile.MenuItems.Add("Close", AddressOf CloseForm)
            Dim lAnalysis As New MenuItem("Analysis")
            pLogY = lAnalysis.MenuItems.Add("Log Y Axis", AddressOf ToggleLogY)
            Menu = New MainMenu(New MenuItem() {lFile, lAnalysis})
        End Sub

        Public ReadOnly Property ZedGraphCtrl() As ZedGraphControl
            Get
                Return pZgc
            End Get
        End Property

        ''' <summary>Writes each curve's points, x and y separated by a tab, under the curve's name.</summary>
        Private Sub SaveData(ByVal sender As Object, ByVal e As EventArgs)
            Using lDialog As New SaveFileDialog
                lDialog.Title = "Save Graph Data"
                lDialog.Filter = "Text files (*.txt)|*.txt|All files (*.*)|*.*"
                If lDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                Using lWriter As New StreamWriter(lDialog.FileName)
                    For Each lPane As GraphPane In pZgc.MasterPane.PaneList
                        For Each lCurve As CurveItem In lPane.CurveList
                            lWriter.WriteLine(lCurve.Label.Text)
                            For lPoint As Integer = 0 To lCurve.Points.Count - 1
                                lWriter.WriteLine(lCurve.Points(lPoint).X & vbTab & lCurve.Points(lPoint).Y)
                            Next
                            lWriter.WriteLine()
                        Next
                    Next
                End Using
            End Using
        End Sub

        Private Sub SaveImage(ByVal sender As Object, ByVal e As EventArgs)
            pZgc.SaveAsBitmap()
        End Sub

        Private Sub CloseForm(ByVal sender As Object, ByVal e As EventArgs)
            Close()
        End Sub

        Private Sub ToggleLogY(ByVal sender As Object, ByVal e As EventArgs)
            pLogY.Checked = Not pLogY.Checked
            For Each lPane As GraphPane In pZgc.MasterPane.PaneList
                lPane.YAxis.Type = If(pLogY.Checked, AxisType.Log, AxisType.Linear)
                lPane.YAxis.Scale.MinAuto = True
                lPane.YAxis.Scale.MaxAuto = True
            Next
            pZgc.AxisChange()
            pZgc.Invalidate()
        End Sub
    End Class
End Namespace
