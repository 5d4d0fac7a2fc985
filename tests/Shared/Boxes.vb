''' <summary>Dismisses a program's message box under Xvfb, as a user pressing Enter would.</summary>
Public Module Boxes
    ''' <summary>Starts waiting for a window titled title; once it shows, types text in it (if any), then presses key
    ''' (Enter) in it, or clicks it at click ("x y"), each half second until it is hidden, as a program may not take
    ''' keys yet when its window first shows. A search is repeated (five times) when it fails, as xdotool ends when a
    ''' window closes while it looks. Wait on the process returned, or kill it when no box is expected any more.</summary>
    Public Function DismissBox(ByVal title As String, Optional ByVal key As String = "Return", Optional ByVal text As String = Nothing,
                               Optional ByVal click As String = Nothing) As Process
        Dim press As String = If(click Is Nothing, "xdotool key --window $w " & key, "xdotool mousemove --window $w " & click & " click 1")
        Dim psi As New ProcessStartInfo("sh", "-c ""for i in 1 2 3 4 5; do w=$(xdotool search --sync --onlyvisible --name '" & title & "' 2>/dev/null | head -1); test $w && break; done; " &
            If(text Is Nothing, "", "sleep 1; xdotool type --window $w '" & text & "'; ") &
            "while xwininfo -id $w 2>/dev/null | grep -q IsViewable; do sleep 0.5; " & press & " 2>/dev/null; done""")
        psi.UseShellExecute = False
        Return Process.Start(psi)
    End Function
End Module
