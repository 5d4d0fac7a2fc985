Imports System.IO
Imports Xunit

''' <summary>Runs nss.exe as a user starts it, from a copy of its folder with the sample database: Main
''' asks for the help file (answered with Cancel here), reads current.nss beside the exe and shows the
''' main window, which File, Exit closes, saving the status to current.nss.</summary>
Public Class ProgramTests
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own folder from
    ''' CopyProgram, and deleting or overwriting NSSv6.mdb or current.nss there touches no other
    ''' test.
    ''' </summary>
    Private ReadOnly Dir As String = CopyProgram("010_nss/src")
    Private ReadOnly Status As String = Path.Combine(Dir, "current.nss")
    Private Started As Process

    ''' <summary>
    ''' OwnDisplay asserts that the test display is still up before windows open. The working folder
    ''' is the copy, so the program's relative file names resolve there. MONO_IOMAP=all lets Mono
    ''' match paths whatever their case or separators.
    ''' </summary>
    Private Function Start() As Process
        OwnDisplay()
        Dim psi As New ProcessStartInfo("mono", "nss.exe") With {.UseShellExecute = False, .WorkingDirectory = Dir}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Started = Process.Start(psi)
        Return Started
    End Function

    ''' <summary>
    ''' A program left running, for example after an assertion failed before File, Exit, is killed
    ''' so that its windows do not outlast the test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Started IsNot Nothing AndAlso Not Started.HasExited Then Started.Kill()
    End Sub

    ''' <summary>
    ''' Escape answers Cancel by default. Each answer is a helper process that DismissBox returns,
    ''' and Wait bounds it.
    ''' </summary>
    Private Shared Sub Answer(ByVal title As String, Optional ByVal key As String = "Escape")
        Wait(DismissBox(title, key), title)
    End Sub

    Private Shared Sub Xdotool(ByVal args As String, ByVal what As String)
        Wait(Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False}), what)
    End Sub

    ''' <summary>
    ''' Every helper gets 30 seconds; one that hangs is killed before the assertion fails with the
    ''' step named in what.
    ''' </summary>
    Private Shared Sub Wait(ByVal x As Process, ByVal what As String)
        Dim done As Boolean = x.WaitForExit(30000)
        If Not done Then x.Kill()
        Assert.True(done, what)
    End Sub

    ''' <summary>Closes the main window through File, Exit.</summary>
    Private Shared Sub ExitMain(ByVal nss As Process)
        ' search --sync blocks until a window named "National Streamflow..." exists, and %1 makes
        ' both clicks relative to it: first the File menu, then Exit. The sleeps give the menu
        ' time to open.
        Xdotool("search --sync --name ""^National Streamflow"" sleep 1 mousemove --window %1 30 10 click 1 sleep 1 mousemove --window %1 62 163 click 1", "main window")
        Assert.True(nss.WaitForExit(30000), "nss still running")
    End Sub

    <Fact>
    Public Sub StartsWithTheSavedStatusAndSavesItOnExit()
        File.WriteAllText(Status, "<NSSproject name=""Alder Creek"" username=""Tester"" state=""01"" metric=""False"" currentrural=""0"" currenturban=""0"">" & _
            "<NSSScenario name=""Rural 1"" urban=""False"" area=""25""><NSSRegion name=""Piedmont"" DRNAREA=""25"" PRECIP=""45""/></NSSScenario>" & _
            "<NSSScenario name=""Urban 1"" urban=""True"" ruralname=""Rural 1"" area=""10""><NSSRegion name=""Eastland Urban"" DRNAREA=""10"" LC11IMP=""30""/></NSSScenario></NSSproject>")
        Dim nss As Process = Start()
        Answer("Please locate NSS help file")
        ExitMain(nss)
        Dim xml As String = File.ReadAllText(Status)
        ' The file on exit is written anew from the project, not copied: it gains alias and
        ' analysistype, which the input lacked.
        Assert.StartsWith("<NSSproject name=""Alder Creek"" username=""Tester"" state=""01"" metric=""False"" alias=""False"" analysistype=""0""", xml)
        Assert.Contains("<NSSScenario name=""Urban 1"" urban=""True"" ruralname=""Rural 1"" area=""10"">" & vbCrLf & "<NSSRegion name=""Eastland Urban"" DRNAREA=""10"" LC11IMP=""30""/>", xml)
    End Sub

    <Fact>
    Public Sub AStatusFileThatIsNotOneIsReportedAndAFreshProjectStarts()
        File.WriteAllText(Status, "not a status file")
        Dim nss As Process = Start()
        Answer("Please locate NSS help file")
        ' The box titled exactly "NSS" reports the bad status file; after Return the program goes
        ' on with a fresh, unnamed project.
        Answer("^NSS$", "Return")
        ExitMain(nss)
        Assert.StartsWith("<NSSproject name=""Unnamed"" username="""" state=""01""", File.ReadAllText(Status))
    End Sub

    <Fact>
    Public Sub WithoutTheDatabaseTheMessageOffersAnotherSearch()
        File.Delete(Path.Combine(Dir, "NSSv6.mdb"))
        Dim nss As Process = Start()
        Answer("Please locate NSS or StreamStats database version 5")
        ' Return on the problem box leads to a second search; Escape on the second one ends the
        ' program before the main window opens, so no status is saved.
        Answer("NSS Database Problem", "Return")
        Answer("Please locate NSS or StreamStats database version 5")
        Answer("NSS Database Problem", "Escape")
        Assert.True(nss.WaitForExit(30000), "nss still running")
        Assert.False(File.Exists(Status))
    End Sub

    <Fact>
    Public Sub ADatabaseThatFailsToLoadTwiceIsReportedTwice()
        File.WriteAllText(Path.Combine(Dir, "NSSv6.mdb"), "not a database")
        Dim nss As Process = Start()
        ' Each attempt asks for the help file before reporting the problem; Return retries the
        ' load and Escape quits, with exit code 0.
        For Each key As String In {"Return", "Escape"}
            Answer("Please locate NSS help file")
            Answer("NSS Database Problem", key)
        Next
        Assert.True(nss.WaitForExit(30000), "nss still running")
        Assert.Equal(0, nss.ExitCode)
    End Sub
End Class
