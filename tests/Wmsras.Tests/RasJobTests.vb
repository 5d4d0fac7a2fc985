Imports System.Globalization
Imports System.IO
Imports System.Threading.Tasks
Imports Xunit

''' <summary>wmsras.exe run as its caller runs it, against the stand-in hydraulics controller beside it.</summary>
Public Class RasJobTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own fresh copy of the
    ''' program folder, and every project and record file lives beside the exe.
    ''' </summary>
    Private ReadOnly m_Dir As String = CopyProgram("003_wmsras/src")
    ''' <summary>
    ''' Title prefix of the hydraulics window; the test appends the project file name or view name
    ''' to make the title it waits for.
    ''' </summary>
    Private Const Ras As String = "Hydraulics stand-in - "
    ''' <summary>A project in the stand-in's format: reach R / A, two cross sections, two profiles.</summary>
    Private Const Geometry As String = "profiles|PF 1|PF 2" & vbLf & "river|R" & vbLf & "reach|A" & vbLf &
        "xs|2000" & vbLf & "ground|0,110|10,100|90,100|100,110" & vbLf & "mann|0,0.06|10,0.04" & vbLf & "flow|500|1000" & vbLf &
        "xs|1000" & vbLf & "ground|0,108|50,98|100,108" & vbLf & "mann|0,0.04" & vbLf & "flow|300|600" & vbLf

    Private Function F(ByVal name As String) As String
        Return Path.Combine(m_Dir, name)
    End Function

    ''' <summary>One record as Write # writes it: strings quoted, numbers plain.</summary>
    Private Shared Function Rec(ByVal ParamArray fields() As Object) As String
        ' Numbers use the invariant culture, so 300.5 is always written with a dot; strings are
        ' quoted without escaping any quotes inside them.
        Return String.Join(",", fields.Select(Function(x) If(TypeOf x Is String, """" & CStr(x) & """", Convert.ToString(x, CultureInfo.InvariantCulture))))
    End Function

    ''' <summary>A project file's lines, joined by vbLf.</summary>
    Private Function Prj(ByVal name As String) As String
        ' Joining with vbLf makes the Contains checks independent of the line endings the program
        ' writes.
        Return String.Join(vbLf, File.ReadAllLines(F(name)))
    End Function

    Private Sub Write(ByVal name As String, ByVal ParamArray lines() As String)
        File.WriteAllText(F(name), String.Join(vbCrLf, lines) & vbCrLf)
    End Sub

    ''' <summary>Runs wmsras.exe args and answers each window named, in turn: "wmsras" is a message box (Enter),
    ''' the others the stand-in's window (its Close button), whose closing ends the keep-alive loop. Fails when one never shows.</summary>
    Private Function Run(ByVal args As String, ByVal ParamArray windows() As String) As Integer
        ' The program runs on a background task because it blocks until its windows are dismissed.
        ' The windows must be listed in the order the program shows them, and job.Result then
        ' waits for the exit code.
        Dim job As Task(Of Integer) = Task.Run(Function() RunMono(F("wmsras.exe"), args, m_Dir))
        For Each title As String In windows
            Using p As Process = If(title = "wmsras", DismissBox("^wmsras$"), DismissBox(title, click:="240 350"))
                ' A window that never appears leaves the dismisser running, so it is killed before
                ' the assert fails, and no stray process is left behind.
                Dim shown As Boolean = p.WaitForExit(30000)
                If Not shown Then p.Kill()
                Assert.True(shown, "no window " & title)
            End Using
        Next
        Return job.Result
    End Function

    ''' <summary>
    ''' -sf and -wo act on the project that -lf created, found by its base name "p". Only -lf shows
    ''' a window here. -wo replaces its input record with the results: for each profile, one
    ''' elevation per cross section, in file order.
    ''' </summary>
    <Fact>
    Public Sub LfSfWo_ElevationsFollowTheFlowsGiven()
        File.WriteAllText(F("geo.txt"), Geometry)
        Write("lf.txt", Rec(F("geo.txt"), F("p.prj")), Rec("setflow", "R", "A", "2000", 2, 1000, 2000), Rec("setflow", "R", "A", "1000", 2, 10, 20))
        Assert.Equal(0, Run("-lf " & F("lf.txt"), Ras & "p.prj"))
        Write("p.fbc", Rec("setflow", "R", "A", "1000", 2, 1200, 2400))
        Write("p.man", Rec("setn", 2, "R", "A", "1000", 0, 0.08, "R", "A", "1000", 40, 0.05))
        Assert.Equal(0, Run("-sf " & F("p")))
        Write("wo.txt", Rec(F("p")))
        Assert.Equal(0, Run("-wo " & F("wo.txt")))
        Assert.Equal({Rec("xsecs"), Rec("newreach", "2", "R", "A"), Rec("2000"), Rec("1000"),
                      Rec("newvar", "W.S. Elev", "PF 1"), Rec("103.614"), Rec("102.610"),
                      Rec("newvar", "W.S. Elev", "PF 2"), Rec("105.478"), Rec("104.987")}, File.ReadAllLines(F("wo.txt")))
    End Sub

    <Fact>
    Public Sub LgBcSh_FlowsAreSetOnTheProjectTheProgramHoldsOpen()
        File.WriteAllText(F("geo.txt"), Geometry)
        Write("lg.txt", Rec(F("geo.txt"), F("g.prj")))
        ' -lg loads the geometry only. The -bc record names the source project, the target project
        ' and the count of flow records that follow. Afterwards, -sh shows the project the program
        ' holds open.
        Assert.Equal(0, Run("-lg " & F("lg.txt"), Ras & "g.prj"))
        Write("bc.txt", Rec(F("g.prj"), F("g.prj"), 2), Rec("R", "A", "2000", 700), Rec("R", "A", "1000", 800))
        Assert.Equal(0, Run("-bc " & F("bc.txt")))
        Dim text As String = Prj("g.prj")
        ' The given flow goes into the first profile, and the second profile's flow becomes 0.
        Assert.Contains("xs|2000" & vbLf & "ground|0,110|10,100|90,100|100,110" & vbLf & "mann|0,0.06|10,0.04" & vbLf & "flow|700|0", text)
        Assert.Contains("xs|1000" & vbLf & "ground|0,108|50,98|100,108" & vbLf & "mann|0,0.04" & vbLf & "flow|800|0", text)
        Assert.Equal(0, Run("-sh", Ras & "g.prj"))
    End Sub

    <Fact>
    Public Sub Ef_BadFlowRecordIsReportedAndReadingGoesOn()
        File.WriteAllText(F("p.prj"), Geometry)
        Write("ef.txt", Rec(F("p.prj")), Rec("setflow", "R", "A", "2000", 2, 100, 200), Rec("bogus"), Rec("setflow", "R", "A", "1000", 2, 300.5, 400))
        ' The bad record first raises a wmsras message box and then the project window; the
        ' setflow records on both sides of it are still applied.
        Assert.Equal(0, Run("-ef " & F("ef.txt"), "wmsras", Ras & "p.prj"))
        Dim text As String = Prj("p.prj")
        Assert.Contains("flow|100|200", text)
        Assert.Contains("flow|300.5|400", text)
    End Sub

    <Fact>
    Public Sub Sm_BadNValueRecordIsReportedAndReadingGoesOn()
        File.WriteAllText(F("p.prj"), Geometry)
        Write("p.man", Rec("setn", 1, "R", "A", "2000", 0, 0.08), Rec("junk"), Rec("setn", 2, "R", "A", "1000", 0, 0.03, "R", "A", "1000", 60, 0.07))
        Assert.Equal(0, Run("-sm " & F("p"), "wmsras"))
        Dim text As String = Prj("p.prj")
        ' After the n values are set, the project is computed, so a wse line follows each cross
        ' section's flow line.
        Assert.Contains("mann|0,0.08" & vbLf & "flow|500|1000" & vbLf & "wse|103.6143|105.4783", text)
        Assert.Contains("mann|0,0.03|60,0.07" & vbLf & "flow|300|600" & vbLf & "wse|99.47684|100.2385", text)
    End Sub

    <Theory>
    <InlineData("-rs")>
    <InlineData("-ru")>
    <InlineData("-sw")>
    <InlineData("-uw")>
    Public Sub ComputeSwitchesComputeAndSaveTheProject(ByVal sw As String)
        File.WriteAllText(F("p.prj"), Geometry)
        ' Each compute switch takes the .prj path itself rather than a base name.
        Assert.Equal(0, Run(sw & " " & F("p.prj"), Ras & "p.prj"))
        Assert.Contains("wse|102.3846|103.6143", Prj("p.prj"))
    End Sub

    <Fact>
    Public Sub Wi_WritesTheRiverReachCrossSectionTree()
        File.WriteAllText(F("p.prj"), Geometry)
        ' -wi writes p.inf as a tree of river, reach and cross sections in file order, and shows
        ' no window.
        Assert.Equal(0, Run("-wi " & F("p")))
        Assert.Equal({Rec("xsecinfo"), Rec("newriver", "R"), Rec("newreach", "A"), Rec("newxs", "2000"), Rec("newxs", "1000")}, File.ReadAllLines(F("p.inf")))
    End Sub

    <Theory>
    <InlineData("-lp", Nothing, "p.prj")>
    <InlineData("-px", """R"",""A"",""2000""", "cross section R A 2000")>
    <InlineData("-pr", """R"",""A""", "profile R A")>
    Public Sub WindowSwitchesShowTheirViewUntilItCloses(ByVal sw As String, ByVal target As String, ByVal view As String)
        File.WriteAllText(F("p.prj"), Geometry)
        ' The target is appended as ready-quoted record text. For -lp, the .prj is passed directly
        ' and plot.txt goes unused.
        Write("plot.txt", Rec(F("p.prj")) & "," & target)
        Assert.Equal(0, Run(sw & " " & F(If(target Is Nothing, "p.prj", "plot.txt")), Ras & view))
    End Sub

    <Fact>
    Public Sub UnknownSwitchIsReported()
        ' An unknown switch only shows the message box, and the exit code is still 0.
        Assert.Equal(0, Run("-zz " & F("p"), "wmsras"))
    End Sub
End Class
