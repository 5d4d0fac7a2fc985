Option Strict Off
Option Explicit On

''' <summary>
''' Window for editing a scenario, opened by nssScenario.Edit.
''' </summary>
Public Class frmEditScenario
    Inherits System.Windows.Forms.Form

    Public Property Scenario() As nssScenario
End Class
