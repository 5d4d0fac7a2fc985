Imports ZedGraph

''' <summary>Flood-frequency plot: discharge against recurrence interval of every scenario that is not low flow.</summary>
Public Class frmFreq
    Inherits System.Windows.Forms.Form

    ''' <summary>Formats a graph for the flood-frequency and hydrograph plots.</summary>
    Public Sub InitGraph(ByVal zgc As ZedGraphControl)
    End Sub
End Class
