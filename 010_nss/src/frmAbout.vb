''' <summary>Help > About: program name and version, the database and when it was last edited.</summary>
Public Class frmAbout

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString
        lblDatabase.Text = "Database: " & Project.DB.FileName
        lblLastEdited.Text = "Last edited: " & Project.DB.LastEdited
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub
End Class
