''' <summary>
''' Declares an assembly-internal window type built on the Windows Forms Form class.
''' </summary>
Friend Class frmList
    Inherits System.Windows.Forms.Form

End Class
