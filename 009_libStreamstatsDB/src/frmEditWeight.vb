Option Strict Off
Option Explicit On

''' <summary>
''' Window for editing the weighting of a scenario, opened by nssScenario.EditWeight.
''' </summary>
Public Class frmEditWeight
    Inherits System.Windows.Forms.Form

    Public Property Scenario() As nssScenario
End Class
