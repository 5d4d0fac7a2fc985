' Stand-in for MapWinUtility.Logger: debugging messages go to the trace listeners.
Namespace MapWinUtility
    Public Class Logger
        ''' <summary>Records a debugging message; a second part is written after a tab.</summary>
        Public Shared Sub Dbg(ByVal aMessage As String, Optional ByVal aMessage2 As String = "")
            If aMessage2.Length > 0 Then aMessage &= vbTab & aMessage2
            Trace.WriteLine(Now.ToString("HH:mm:ss.fff") & " " & aMessage)
        End Sub
    End Class
End Namespace
