Imports System.IO
Imports Xunit

''' <summary>Runs wmsdssnew as its caller does: "mono wmsdssnew.exe -option command-file", paths Windows style.</summary>
Public Class JobTests
    Private ReadOnly Exe As String = Path.Combine(CopyProgram("008_wmsdssnew/src"), "wmsdssnew.exe")
    Private ReadOnly Dir As String = NewTempDir()

    Private Function Win(ByVal name As String) As String
        ' Backslashes imitate a Windows caller, and RunMono sets MONO_IOMAP=all so the program can
        ' still open these paths.
        Return Path.Combine(Dir, name).Replace("/", "\")
    End Function

    ''' <summary>Writes a command file (the DSS file first, then items), runs the option on it; returns the .tmp path.</summary>
    Private Function Run(ByVal opt As String, ByVal name As String, ByVal ParamArray items() As String) As String
        ' Items are written as given, so text items carry their own quotes and numbers do not.
        File.WriteAllLines(Path.Combine(Dir, name), {"""" & Win("a.dss") & """"}.Concat(items))
        Assert.Equal(0, RunMono(Exe, opt & " """ & Win(name) & """", Nothing, 30000))
        ' Results go to the command file's name with ".tmp" appended, in the same folder.
        Return Path.Combine(Dir, name & ".tmp")
    End Function

    Private Sub SaveSeries()
        ' The four values go to hourly steps, so -901 falls at 2:00, which the load below leaves
        ' out.
        Run("-savets", "s.txt", """BASIN""", """OUTLET""", """FLOW""", """01JAN2000""", """1HOUR""", """RUN1""",
            """01/01/2000""", """01/02/2000""", """00:00""", """03:00""", """CFS""", """INST-VAL""", "5", "10.5", "-901", "40")
    End Sub

    <Fact>
    Public Sub SaveTsThenLoadTsGivesBackTheValuesByTimeStep()
        SaveSeries()
        Dim tmp As String = Run("-loadts", "l.txt", """01JAN2000""", """02JAN2000""", """/BASIN/OUTLET/FLOW/01JAN2000/1HOUR/RUN1/""")
        Assert.Equal({"""/January 01, 2000 0:00:00/5/""", """/January 01, 2000 1:00:00/10.5/""", """/January 01, 2000 3:00:00/40/"""},
                     File.ReadAllLines(tmp))
    End Sub

    <Fact>
    Public Sub SavePdThenLoadListsEveryPathname()
        SaveSeries()
        Run("-savepd", "p.txt", """BASIN""", """OUTLET""", """STAGE-FLOW""", """""", """""", """RATING""",
            "3", "1", """FEET""", """UNT""", """CFS""", """UNT""", "1", "2", "3", "100", "200", "300")
        ' The pathnames of both saved records are listed, the time series first.
        Assert.Equal({"""/BASIN/OUTLET/FLOW/01JAN2000/1HOUR/RUN1/""", """/BASIN/OUTLET/STAGE-FLOW///RATING/"""},
                     File.ReadAllLines(Run("-load", "c.txt")))
    End Sub

    <Theory>
    <InlineData("-loadts", "01JAN2000", "Pathname data not read")>
    <InlineData("-loadts", "SOMEDAY", "wmsdssnew")>
    <InlineData("-lodts", "01JAN2000", "wmsdssnew")>
    Public Sub FailureShowsItsBoxAndWritesNoLines(ByVal opt As String, ByVal start As String, ByVal title As String)
        ' The box watcher starts before the program, so a box is dismissed as soon as it shows
        ' instead of blocking the run until its timeout.
        Dim box As Process = DismissBox(title)
        Try
            ' No series has been saved in this fresh folder, so even a well-formed request fails.
            ' The other cases use an unreadable start and a misspelled option.
            Dim tmp As String = Run(opt, "e.txt", """" & start & """", """02JAN2000""", """/BASIN/OUTLET/FLOW/01JAN2000/1HOUR/RUN1/""")
            Assert.True(box.WaitForExit(10000), "no box titled " & title)
            Assert.True(Not File.Exists(tmp) OrElse File.ReadAllText(tmp) = "")
        Finally
            If Not box.HasExited Then box.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub LoadTakesADssFileWithoutFolderAndManyRecords()
        SaveSeries()
        ' A bare file name with Dir as the working directory checks that a DSS file is found
        ' without a folder.
        File.WriteAllLines(Path.Combine(Dir, "c.txt"), {"""a.dss"""})
        Assert.Equal(0, RunMono(Exe, "-load c.txt", Dir, 30000))
        Assert.Equal({"""/BASIN/OUTLET/FLOW/01JAN2000/1HOUR/RUN1/"""}, File.ReadAllLines(Path.Combine(Dir, "c.txt.tmp")))
        ' The file is rewritten as 32768 records, one more than a signed 16-bit count can hold,
        ' and every one must be listed.
        File.WriteAllText(Path.Combine(Dir, "a.dss"), "# DSS stand-in file" & vbLf & String.Concat(
            Enumerable.Range(1, 32768).Select(Function(i) "RTS" & vbLf & "/A/B/C//1HOUR/R" & i & "/" & vbLf & "CFS" & vbLf & "INST-VAL" & vbLf & "0" & vbLf)))
        Assert.Equal(32768, File.ReadAllLines(Run("-load", "m.txt")).Length)
    End Sub
End Class
