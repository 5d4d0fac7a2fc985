''' <summary>Help > About: program name and version, the database and when it was last edited.</summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form
End Class
