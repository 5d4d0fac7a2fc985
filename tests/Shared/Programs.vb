Imports System.IO

''' <summary>Runs the repository's programs as their callers do: the built exe under Mono.</summary>
Public Module Programs
    ''' <summary>The repository root: the folder above the tests that holds Parts.slnx.</summary>
    Public Function RepoRoot() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(d.FullName, "Parts.slnx"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    ''' <summary>The built output folder of a part's project, in this test's configuration.</summary>
    Public Function OutputDir(ByVal projectDir As String) As String
        Dim config As String = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory).Parent.Name
        Return Path.Combine(RepoRoot(), projectDir, "bin", config, "net48")
    End Function

    ''' <summary>A new empty folder for one test's files.</summary>
    Public Function NewTempDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "t" & Guid.NewGuid().ToString("N").Substring(0, 12))
        Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>Copies a program's output folder into a new folder, so a test may change its files.</summary>
    Public Function CopyProgram(ByVal projectDir As String) As String
        Dim dest As String = NewTempDir()
        For Each f As String In Directory.GetFiles(OutputDir(projectDir))
            File.Copy(f, Path.Combine(dest, Path.GetFileName(f)))
        Next
        Return dest
    End Function

    ''' <summary>Runs "mono exe args" in workDir with MONO_IOMAP=all; returns the exit code.</summary>
    Public Function RunMono(ByVal exe As String, ByVal args As String, Optional ByVal workDir As String = Nothing, Optional ByVal timeoutMs As Integer = 60000) As Integer
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & args)
        psi.UseShellExecute = False
        psi.WorkingDirectory = If(workDir, Path.GetDirectoryName(exe))
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(psi)
            If Not p.WaitForExit(timeoutMs) Then
                p.Kill()
                Throw New TimeoutException(exe & " " & args)
            End If
            Return p.ExitCode
        End Using
    End Function
End Module
