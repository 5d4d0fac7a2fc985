' Stand-in for the hydraulics program's main window: a small window showing the project, or a cross-section
' or profile plot. Closing it (Close button, or Enter) closes the stand-in hydraulics program.
Imports System.Drawing
Imports System.Windows.Forms

Friend Class RasWindow
    Inherits Form
    Private m_Lines As New List(Of String)
    Private m_Series As List(Of PointF())

    Public Sub New()
        Text = "Hydraulics stand-in"
        ClientSize = New Size(480, 360)
        BackColor = Color.White
        ResizeRedraw = True
        Dim btn As New Button With {.Text = "Close", .Dock = DockStyle.Bottom}
        AddHandler btn.Click, Sub() Close()
        Controls.Add(btn)
        AcceptButton = btn
    End Sub

    ''' <summary>Shows lines of text and, unless series is Nothing, plots the series below them:
    ''' the first (ground) in brown, the others (water surfaces) in blue.</summary>
    Public Sub ShowView(ByVal caption As String, ByVal lines As List(Of String), ByVal series As List(Of PointF()))
        Text = "Hydraulics stand-in - " & caption
        m_Lines = lines
        m_Series = series
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim y As Single = 4
        For Each line As String In m_Lines
            e.Graphics.DrawString(line, Font, Brushes.Black, 4, y)
            y += Font.Height
        Next
        If m_Series Is Nothing Then Exit Sub
        Dim all As PointF() = m_Series.SelectMany(Function(s) s).ToArray()
        Dim x0 As Single = all.Min(Function(p) p.X), x1 As Single = all.Max(Function(p) p.X)
        Dim y0 As Single = all.Min(Function(p) p.Y), y1 As Single = all.Max(Function(p) p.Y)
        Dim area As New RectangleF(20, y + 10, ClientSize.Width - 40, ClientSize.Height - y - 60)
        For i As Integer = 0 To m_Series.Count - 1
            Dim pts As PointF() = m_Series(i).Select(Function(p) New PointF(
                area.Left + area.Width * (p.X - x0) / Math.Max(x1 - x0, 0.001F),
                area.Bottom - area.Height * (p.Y - y0) / Math.Max(y1 - y0, 0.001F))).ToArray()
            If pts.Length > 1 Then e.Graphics.DrawLines(If(i = 0, New Pen(Color.SaddleBrown, 2), New Pen(Color.Blue, 2)), pts)
        Next
        e.Graphics.DrawString(y1.ToString("0.00"), Font, Brushes.Gray, 2, area.Top - Font.Height)
        e.Graphics.DrawString(y0.ToString("0.00"), Font, Brushes.Gray, 2, area.Bottom)
    End Sub
End Class
