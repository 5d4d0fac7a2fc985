Imports System.IO
Imports Xunit

Public Class LaunchTests
    <Fact>
    Public Sub LaunchWithLocalCatalogDownloadsMeetingTiles()
        Dim exeDir As String = CopyProgram("006_WebServices/src")
        Dim d As String = NewTempDir()
        File.WriteAllText(Path.Combine(d, "a.tif"), "A")
        File.WriteAllText(Path.Combine(d, "catalog.txt"), "DATATYPE|Elevation|x" & vbLf & "h" & vbLf & "h" & vbLf & "h" & vbLf & "file://" & d & "/a.tif x|0|10|0|10" & vbLf)
        File.WriteAllLines(Path.Combine(d, "p.txt"), {Path.Combine(d, "catalog.txt"), "elevation", Path.Combine(d, "out.tif"), "12", "8", "12", "8", Path.Combine(d, "err.txt")})
        Assert.Equal(0, RunMono(Path.Combine(exeDir, "WebServices.exe"), "-launch " & Path.Combine(d, "p.txt")))
        Assert.Equal("A", File.ReadAllText(Path.Combine(d, "out.tif")))
    End Sub
End Class
