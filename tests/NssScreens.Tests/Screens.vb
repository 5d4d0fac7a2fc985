Imports System.IO
Imports System.Windows.Forms
Imports libStreamstatsDB

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives nss's windows in this process under Xvfb, as the program joins them: the project
''' set in modNss2, the main window's commands and the forms they open.</summary>
Friend Module Screens
    ''' <summary>Eastland: a rural estimate, a low-flow one, an urban one on the rural and a national urban one.</summary>
    Friend Const East As String = "<NSSproject name=""East"" username=""me"" state=""01"" metric=""False"" currentrural=""0"" currenturban=""0"">" &
        "<NSSScenario name=""Rural 1"" urban=""False"" area=""10""><NSSRegion name=""Piedmont"" DRNAREA=""10"" PRECIP=""45""/></NSSScenario>" &
        "<NSSScenario name=""Low"" urban=""False"" area=""10""><NSSRegion name=""Eastland Low Flow"" DRNAREA=""10"" PRECIP=""45""/></NSSScenario>" &
        "<NSSScenario name=""Urban 1"" urban=""True"" ruralname=""Rural 1"" area=""10""><NSSRegion name=""Eastland Urban"" DRNAREA=""10"" LC11IMP=""20""/></NSSScenario>" &
        "<NSSScenario name=""Urban N"" urban=""True"" ruralname=""Rural 1"" area=""10""><NSSRegion name=""National Urban"" DRNAREA=""10"" " &
        "CSL10_85=""20"" RI2=""2"" PRECIP=""40"" LC11IMP=""20"" BDF=""6""/></NSSScenario></NSSproject>"
    ''' <summary>East with Rural 1 weighted by 10 years of a gaged 2-year peak of 250: PK2 264.6677.</summary>
    Friend ReadOnly EastWeighted As String = East.Replace("area=""10""><NSSRegion name=""Piedmont""",
        "area=""10""><weight type=""1""><weightinterval year=""PK2"" gagedvalue=""250"" gagedyears=""10""/><weightinterval year=""PK10""/>" &
        "<weightinterval year=""PK100""/><weightinterval year=""PK500""/></weight><NSSRegion name=""Piedmont""")

    Friend ReadOnly Nss As Reflection.Assembly = GetType(nss.frmAbout).Assembly

    Friend ReadOnly Property Database() As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NSSv6.mdb")
        End Get
    End Property

    ''' <summary>Closes what earlier tests left open and gives modNss2 a new project from aXml, as Main does.</summary>
    Friend Function Start(ByVal aXml As String) As nssProject
        ssMessageBox("SUPPRESSMESSAGES")
        For Each lForm As Form In Application.OpenForms.Cast(Of Form).ToList
            lForm.Dispose()
        Next
        Dim lProject As New nssProject
        lProject.LoadNSSdatabase(Database)
        lProject.XML = aXml
        Dim lModule As Type = Nss.GetType("nss.modNss2")
        lModule.GetField("Project").SetValue(Nothing, lProject)
        lModule.GetField("DefaultSaveFile").SetValue(Nothing, Path.Combine(NewTempDir(), "current.nss"))
        lModule.GetMethod("InitDischRatio").Invoke(Nothing, Nothing)
        Return lProject
    End Function

    ''' <summary>Opens one of nss's forms by its class name.</summary>
    Friend Function ShowForm(ByVal aName As String) As Form
        Dim lForm As Form = Activator.CreateInstance(Nss.GetType("nss." & aName))
        lForm.Show()
        Return lForm
    End Function

    ''' <summary>The form of this class opened last.</summary>
    Friend Function OpenForm(ByVal aClassName As String) As Form
        Return Application.OpenForms.Cast(Of Form).Last(Function(f) f.GetType.Name = aClassName)
    End Function

    Friend Function Ctl(Of T As Control)(ByVal aParent As Control, ByVal aName As String) As T
        Return CType(aParent.Controls.Find(aName, True)(0), T)
    End Function

    ''' <summary>frmHyd's lag boxes, one per scenario, rural ones first.</summary>
    Friend Function LagBoxes(ByVal aHyd As Form) As List(Of atcControls.atcText)
        Return aHyd.Controls.OfType(Of atcControls.atcText).Where(Function(t) t.Name = "").ToList
    End Function
End Module
