Imports System.IO
Imports System.Windows.Forms
Imports libStreamstatsDB
Imports Xunit

''' <summary>Drives nss's windows in the test process, as the program joins them: the project and status
''' file of modNss2, the main window frmNSS, and the library's frmEditScenario opened by its buttons.</summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Public Module Windows
    ''' <summary>This assembly's own X display, a new Xvfb set before any window opens, so that no other
    ''' program's windows meet its clicks and keys; the programs and xdotool it starts inherit it.</summary>
    Private ReadOnly Display As Process = StartDisplay()
    Public ReadOnly Nss As Reflection.Assembly = Reflection.Assembly.Load("nss")

    Private Function StartDisplay() As Process
        ' A shell watches this process and ends the display when it ends.
        Dim x As Process = Process.Start(New ProcessStartInfo("sh", "-c ""Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp -noreset 3>&1 1>/dev/null 2>&1 & x=$!; " & _
            "while kill -0 " & Process.GetCurrentProcess.Id & " 2>/dev/null; do sleep 1; done; kill $x""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Environment.SetEnvironmentVariable("DISPLAY", ":" & x.StandardOutput.ReadLine())
        Return x
    End Function

    Public Sub OwnDisplay()
        Assert.False(Display.HasExited)
    End Sub

    Public Const Fresh As String = "<NSSproject name=""Unnamed"" username="""" state=""01"" metric=""False"" currentrural=""0"" currenturban=""0""></NSSproject>"

    ''' <summary>Shows the main window on a project of the sample database read from xml, as Main does;
    ''' the status file is current.nss in a new folder.</summary>
    Public Function ShowMain(Optional ByVal xml As String = Fresh) As Form
        Dim dir As String = NewTempDir()
        File.Copy(Path.Combine(OutputDir("010_nss/src"), "NSSv6.mdb"), Path.Combine(dir, "NSSv6.mdb"))
        Dim project As New nssProject
        project.LoadNSSdatabase(Path.Combine(dir, "NSSv6.mdb"))
        project.XML = xml
        project.filename = Path.Combine(dir, "current.nss")
        Dim main As Type = Nss.GetType("nss.modNss2")
        main.GetField("Project").SetValue(Nothing, project)
        main.GetField("DefaultSaveFile").SetValue(Nothing, project.filename)
        Dim f As Form = CType(Activator.CreateInstance(Nss.GetType("nss.frmNSS"), True), Form)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    Public Function Project() As nssProject
        Return Nss.GetType("nss.modNss2").GetField("Project").GetValue(Nothing)
    End Function

    Public Function Ctl(ByVal f As Form, ByVal name As String) As Object
        Return f.Controls.Find(name, True)(0)
    End Function

    Public Sub Click(ByVal f As Form, ByVal button As String)
        CType(Ctl(f, button), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Public Function EditForm() As frmEditScenario
        Return Application.OpenForms.OfType(Of frmEditScenario).Last
    End Function

    ''' <summary>The regions the open scenario window lists.</summary>
    Public Function Regions() As String()
        Return CType(Ctl(EditForm, "lstRegions"), CheckedListBox).Items.Cast(Of Object).Select(Function(o) o.ToString).ToArray
    End Function

    ''' <summary>Fills the open scenario window: the area, the region checked and "parameter=value" entries.</summary>
    Public Sub Fill(ByVal area As String, ByVal region As String, ByVal ParamArray values() As String)
        Dim e As frmEditScenario = EditForm()
        CType(Ctl(e, "txtArea"), TextBox).Text = area
        Dim list As CheckedListBox = Ctl(e, "lstRegions")
        list.SetItemChecked(Array.IndexOf(Regions, region), True)
        For Each v As String In values
            For Each row As DataGridViewRow In CType(Ctl(e, "grdParms"), DataGridView).Rows
                If row.Cells(1).Value = v.Split("="c)(0) Then row.Cells(2).Value = v.Split("="c)(1)
            Next
        Next
    End Sub

    ''' <summary>New rural or urban scenario through its window: Fill, then OK.</summary>
    Public Sub NewScenario(ByVal main As Form, ByVal urban As Boolean, ByVal area As String, ByVal region As String, ByVal ParamArray values() As String)
        Click(main, If(urban, "cmdNewUrban", "cmdNewRural"))
        Fill(area, region, values)
        Click(EditForm, "cmdOK")
    End Sub

    Public Function Estimate(ByVal f As Form, ByVal side As Integer) As String
        Return CType(Ctl(f, "_txtEstimate_" & side), TextBox).Text
    End Function

    ''' <summary>Answers the file dialog (or box) titled title with a file name, as a user typing it
    ''' would (none: Escape).</summary>
    Public Sub AnswerDialog(ByVal title As String, ByVal fileName As String)
        Helpers.Add(DismissBox(title, If(fileName Is Nothing, "Escape", "Return"), text:=fileName))
    End Sub

    ''' <summary>The processes still waiting for a window, for CloseAll to end.</summary>
    Private ReadOnly Helpers As New List(Of Process)

    ''' <summary>Closes every window left open.</summary>
    Public Sub CloseAll()
        For Each f As Form In Application.OpenForms.Cast(Of Form).Reverse.ToArray
            f.Close()
        Next
        Application.DoEvents()
        For Each p As Process In Helpers
            If Not p.HasExited Then p.Kill()
        Next
        Helpers.Clear()
    End Sub
End Module
