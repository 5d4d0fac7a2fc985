Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports Xunit

Public Class WebServicesTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test runs its own copy of the program in
    ''' its own folder d. One test edits that copy's .config.
    ''' </summary>
    Private ReadOnly exe As String = Path.Combine(CopyProgram("006_WebServices/src"), "WebServices.exe")
    Private ReadOnly d As String = NewTempDir()

    ''' <summary>A catalog with one DATATYPE block: its three header lines, then a tile line per box (url |ns center|ew center|ew half-size|ns half-size).</summary>
    Private Function Catalog(ByVal name As String, ByVal tileUrls As String(), ByVal boxes As String()) As String
        ' A DATATYPE line names the block and is followed by three header lines before any tile
        ' line.
        Dim lines As New List(Of String)({"DATATYPE|" & name & "|x", "h1", "h2", "h3"})
        For i As Integer = 0 To tileUrls.Length - 1
            ' For example, "10|20|1|5" is north-south center 10 and east-west center 20, which
            ' gives x 19..21 and y 5..15.
            lines.Add(tileUrls(i) & " tile|" & boxes(i))
        Next
        ' A second DATATYPE line closes the block, so the last tile line is not the file's last
        ' line.
        lines.Add("DATATYPE|Other|x")
        Return String.Join(vbCrLf, lines) & vbCrLf
    End Function

    ''' <summary>Writes the -launch parameter file for the box x 18..22, y 8..12 and runs the program.</summary>
    Private Function Launch(ByVal source As String, ByVal service As String) As Integer
        ' The four numbers give the selection x 18..22, y 8..12 named in the summary.
        File.WriteAllLines(Path.Combine(d, "p.txt"), {source, service, Path.Combine(d, "out.tif"), "12", "8", "22", "18", Path.Combine(d, "err.txt")})
        Return RunMono(exe, "-launch " & Path.Combine(d, "p.txt"))
    End Function

    <Fact>
    Public Sub LaunchWithLocalCatalogDownloadsMeetingTilesUnderNumberedNames()
        For Each t As String In {"a", "b", "c"}
            ' Each tile holds its own letter, so an output file shows which tile it came from.
            File.WriteAllText(Path.Combine(d, t & ".tif"), t)
        Next
        ' Tile a (x 19..21, y 5..15) and tile c (x 20..22, y 10..12) meet the selection, and b at
        ' x 39..41 does not. Line c also loses its " tile" suffix and still downloads.
        File.WriteAllText(Path.Combine(d, "catalog.txt"), Catalog("Elevation NED",
            {"file://" & d & "/a.tif", "file://" & d & "/b.tif", "file://" & d & "/c.tif"}, {"10|20|1|5", "10|40|1|5", "11|21|1|1"}).Replace("c.tif tile|", "c.tif|"))
        Assert.Equal(0, Launch(Path.Combine(d, "catalog.txt"), "NED"))
        Assert.Equal("a", File.ReadAllText(Path.Combine(d, "out.tif")))
        ' The first match is saved under the given name and the second gets " (2)".
        Assert.Equal("c", File.ReadAllText(Path.Combine(d, "out (2).tif")))
        Assert.False(File.Exists(Path.Combine(d, "out (3).tif")))
        Assert.False(File.Exists(Path.Combine(d, "err.txt")))
    End Sub

    ''' <summary>Serves paths to texts on 127.0.0.1 and records each request's "token" header.</summary>
    Private Class Server
        Implements IDisposable
        Public ReadOnly Url As String
        Public ReadOnly Tokens As New List(Of String)
        ''' <summary>
        ''' Port 0 lets the system pick a free port, which is read back after Start.
        ''' </summary>
        Private ReadOnly listener As New Sockets.TcpListener(IPAddress.Loopback, 0)

        Public Sub New(ByVal pages As Dictionary(Of String, String))
            listener.Start()
            Url = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "/"
            ' Connections are served one at a time. The second field of the request line is looked
            ' up in pages, and a missing path throws, which the Catch takes as the end of serving,
            ' just as Stop does when it breaks the blocked accept.
            Dim t As New Thread(Sub()
                                    Try
                                        While True
                                            Using c As Sockets.TcpClient = listener.AcceptTcpClient(), s As Stream = c.GetStream()
                                                Dim r As New StreamReader(s)
                                                Dim page As String = pages(r.ReadLine().Split(" "c)(1))
                                                Dim h As String = r.ReadLine()
                                                ' Headers are read up to the blank line that ends
                                                ' them.
                                                While h <> ""
                                                    If h.StartsWith("token:", StringComparison.OrdinalIgnoreCase) Then Tokens.Add(h.Substring(6).Trim())
                                                    h = r.ReadLine()
                                                End While
                                                ' Content-Length counts UTF-8 bytes, not characters,
                                                ' and the connection closes after each reply.
                                                Dim b As Byte() = Text.Encoding.UTF8.GetBytes("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: " & Text.Encoding.UTF8.GetByteCount(page) & vbCrLf & vbCrLf & page)
                                                s.Write(b, 0, b.Length)
                                            End Using
                                        End While
                                    Catch
                                    End Try
                                End Sub)
            ' As a background thread, it cannot keep the test process alive.
            t.IsBackground = True
            t.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            listener.Stop()
        End Sub
    End Class

    <Fact>
    Public Sub LaunchWithServedCatalogUsesTheSettingsAddress()
        Dim pages As New Dictionary(Of String, String) From {{"/tile1.tif", "served"}}
        Using srv As New Server(pages)
            ' The catalog is added after the server exists because it needs srv.Url. The
            ' dictionary is the same one the server thread reads.
            pages("/catalog") = Catalog("Land Use", {srv.Url & "tile1.tif"}, {"10|20|1|1"})
            Dim config As String = exe & ".config"
            ' The catalog address in the copied program's .config is pointed at the local server.
            File.WriteAllText(config, File.ReadAllText(config).Replace("http://webservices.gisdata.example/WebServiceCatalog", srv.Url & "catalog"))
            ' The catalog names the type "Land Use", and the test expects "land use" to match it.
            Assert.Equal(0, Launch("http", "land use"))
        End Using
        Assert.Equal("served", File.ReadAllText(Path.Combine(d, "out.tif")))
    End Sub

    <Fact>
    Public Sub NcdcWritesTheAnswerToATokenRequest()
        Using srv As New Server(New Dictionary(Of String, String) From {{"/data", "{""results"":[1]}"}})
            ' A folder name with a space checks that a quoted path argument is read whole.
            Dim p As String = Directory.CreateDirectory(Path.Combine(d, "a b")).FullName & "/p.txt" ' given quoted, as it holds a space
            File.WriteAllLines(p, {Path.Combine(d, "out.json"), srv.Url & "data", Path.Combine(d, "err.txt")})
            Assert.Equal(0, RunMono(exe, "-ncdc """ & p & """"))
            Assert.Equal({"YOUR_NCDC_API_TOKEN"}, srv.Tokens)
        End Using
        Assert.Equal("{""results"":[1]}", File.ReadAllText(Path.Combine(d, "out.json")))
    End Sub

    <Theory>
    <InlineData("Elevation", "No elevation data is available for the selected area.")>
    <InlineData("Soils", "No soils data is available. Make sure soils data is available on the web service server at http://webservices.gisdata.example/WebServiceCatalog.")>
    Public Sub NoTileOrUnknownServiceAppendsToTheErrorFile(ByVal service As String, ByVal message As String)
        ' The existing line must survive, which shows the message is appended.
        File.WriteAllText(Path.Combine(d, "err.txt"), "earlier" & vbNewLine)
        ' The only tile lies at x 39..41, outside the selection, and "Soils" has no block at all.
        ' Both still exit with 0.
        File.WriteAllText(Path.Combine(d, "catalog.txt"), Catalog("Elevation", {"file://" & d & "/a.tif"}, {"10|40|1|1"}))
        Assert.Equal(0, Launch(Path.Combine(d, "catalog.txt"), service))
        Dim lines As String() = File.ReadAllLines(Path.Combine(d, "err.txt"))
        Assert.Equal("earlier", lines(0))
        Assert.StartsWith(message, lines(1))
        Assert.False(File.Exists(Path.Combine(d, "out.tif")))
    End Sub

    ''' <summary>Cancel while a tile (-launch) or the JSON (-ncdc) is being downloaded from a server that never answers.</summary>
    <Theory>
    <InlineData("-launch")>
    <InlineData("-ncdc")>
    Public Sub CancelAbortsTheDownloadAndClosesTheWindow(ByVal switch As String)
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        ' No connection is ever accepted from the backlog, so the client's request waits with no
        ' answer.
        listener.Start() ' takes the connection and never answers
        Dim url As String = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "/"
        File.WriteAllText(Path.Combine(d, "catalog.txt"), Catalog("Elevation", {url & "slow.tif"}, {"10|10|5|5"}))
        File.WriteAllLines(Path.Combine(d, "p.txt"), If(switch = "-ncdc", {Path.Combine(d, "out.json"), url & "data", Path.Combine(d, "err.txt")},
            {Path.Combine(d, "catalog.txt"), "elevation", Path.Combine(d, "out.tif"), "12", "8", "12", "8", Path.Combine(d, "err.txt")}))
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & switch & " " & Path.Combine(d, "p.txt"))
        psi.UseShellExecute = False
        Using p As Process = Process.Start(psi)
            Thread.Sleep(3000)
            ' Poll waits up to 20 seconds (the value is in microseconds) for the program's
            ' connection to arrive.
            listener.Server.Poll(20000000, Sockets.SelectMode.SelectRead) ' the download has begun
            ' Under /proc, the process's open descriptors that still point at p.txt are listed,
            ' and none is expected.
            Dim fds As Process = Process.Start(New ProcessStartInfo("find", "/proc/" & p.Id & "/fd -lname " & Path.Combine(d, "p.txt")) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim held As String = fds.StandardOutput.ReadToEnd()
            ' xdotool finds the program's window and presses space on it, standing in for clicking
            ' Cancel.
            Dim click As Process = Process.Start("xdotool", "search --sync --name ""Web Services"" key --window %1 space")
            click.WaitForExit(20000)
            Assert.True(p.WaitForExit(20000), "the window stayed open")
            Assert.Equal("", held) ' the parameter file was closed once read
        End Using
        listener.Stop()
        ' Only the two input files remain: no output and no error file were written.
        Assert.Equal({"catalog.txt", "p.txt"}, Directory.GetFiles(d).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    ''' <summary>Form1.IsInBox(data x min, x max, y min, y max, selection x min, x max, y min, y max).</summary>
    <Theory>
    <InlineData(0, 10, 0, 10, 2, 8, 2, 8, True)>
    <InlineData(2, 8, 2, 8, 0, 10, 0, 10, True)>
    <InlineData(0, 10, 0, 10, 5, 15, 5, 15, True)>
    <InlineData(0, 10, 0, 10, 10, 20, 0, 10, False)>
    <InlineData(0, 10, 0, 10, 10, 20, 10, 20, False)>
    <InlineData(0, 10, 0, 10, 20, 30, 20, 30, False)>
    Public Sub BoxesMeetWhenOneHoldsTheOtherOrEdgesCross(ByVal dx1 As Double, ByVal dx2 As Double, ByVal dy1 As Double, ByVal dy2 As Double,
                                                        ByVal sx1 As Double, ByVal sx2 As Double, ByVal sy1 As Double, ByVal sy2 As Double, ByVal expected As Boolean)
        ' IsInBox is private, so it is reached through reflection.
        Dim isInBox As MethodInfo = GetType(WebServices.Form1).GetMethod("IsInBox", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' An uninitialized object skips Form1's constructor, so no window is built for a pure
        ' calculation.
        Dim form As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(WebServices.Form1))
        ' Edges that only touch, such as x 0..10 against 10..20, count as not meeting.
        Assert.Equal(expected, isInBox.Invoke(form, New Object() {dx1, dx2, dy1, dy2, sx1, sx2, sy1, sy2}))
    End Sub
End Class
