''' <summary>Dismisses a program's message box under Xvfb, as a user pressing Enter would.</summary>
Public Module Boxes
    ''' <summary>Starts waiting for a window titled title; presses Enter in it once it shows.
    ''' Wait on the process returned, or kill it when no box is expected any more.</summary>
    Public Function DismissBox(ByVal title As String) As Process
        Dim psi As New ProcessStartInfo("xdotool", "search --sync --name """ & title & """ sleep 0.5 key --window %1 Return")
        psi.UseShellExecute = False
        Return Process.Start(psi)
    End Function
End Module
