' Stand-in for the hydraulics program and its COM controller "RAS503.HECRASController", which wmsras creates
' late-bound. It holds one project, kept in a plain text project file, and shows a small window (RasWindow)
' that stands for the hydraulics program. Arrays handed back are read by the caller at 1..n: index 0 stays empty.
'
' Project file (an import file holds the same records): one record per line, fields separated by "|",
' numbers with a "." decimal point; other lines are ignored.
'   title|<project title>
'   geometry|<geometry title>
'   profiles|<name of profile 1>|<name of profile 2>...
'   river|<river name>                  starts a river
'   reach|<reach name>                  starts a reach of the last river
'   xs|<river station>                  starts a cross section of the last reach
'   ground|<station>,<elevation>|...    ground points of the last cross section, left to right
'   mann|<start station>,<n>|...        n values of the last cross section, each from its start station rightwards
'   flow|<flow of profile 1>|...        flows of the last cross section
'   wse|<elevation of profile 1>|...    computed water-surface elevations of the last cross section
' Geometery_GISImport takes the profiles, rivers, reaches and cross sections of an import file.
'
' Water-surface rule (Manning's equation for a wide rectangular channel, US units, slope 0.001):
'   W.S. Elev = lowest ground elevation + (n * Q / (1.486 * B * Sqrt(0.001))) ^ 0.6
' with Q the section's flow of the profile, B its width (last ground station - first) and n the n value in
' effect at its lowest ground point (the last one starting at or left of it, else the first; none gives 0).
'
' The hydraulics program keeps its project open between controller connections: the path of the project
' last created or opened is kept in RAS503.cur beside this library, and a new controller opens it.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("RAS503.HECRASController")>
Public Class HECRASController
    Private m_Project As RasProject
    Private m_Window As RasWindow
    Private m_ShowCompute As Boolean = True
    Private m_Status As String = ""

    Public Sub New()
        If File.Exists(CurrentFile()) Then
            Dim prj As String = File.ReadAllText(CurrentFile()).Trim()
            If File.Exists(prj) Then m_Project = RasProject.Load(prj)
        End If
    End Sub

    Private Shared Function CurrentFile() As String
        Return Path.Combine(Path.GetDirectoryName(GetType(HECRASController).Assembly.Location), "RAS503.cur")
    End Function

    Private Sub SetProject(ByVal prj As RasProject)
        m_Project = prj
        File.WriteAllText(CurrentFile(), prj.FileName)
        ShowOverview()
    End Sub

    Public Sub Project_New(ByVal Title As String, ByVal FileName As String)
        SetProject(New RasProject With {.Title = Title, .FileName = FileName})
    End Sub

    Public Sub Project_Open(ByVal FileName As String)
        SetProject(RasProject.Load(FileName))
    End Sub

    Public WriteOnly Property ProjectName() As String
        Set(ByVal value As String)
            Project_Open(value)
        End Set
    End Property

    Public Sub Geometery_GISImport(ByVal Title As String, ByVal ImportFile As String)
        Dim imp As RasProject = RasProject.Load(ImportFile)
        m_Project.GeometryTitle = Title
        m_Project.Profiles = imp.Profiles
        m_Project.Rivers = imp.Rivers
        ShowOverview()
    End Sub

    Public Sub Geometery_Save()
        m_Project.Save()
    End Sub

    Public Sub Project_Save()
        m_Project.Save()
    End Sub

    ''' <summary>Sets the flows of profiles 1.. at a cross section from Flow(1..); False when it is not there.</summary>
    Public Function SteadyFlow_SetFlow(ByVal River As String, ByVal Reach As String, ByVal RS As String, ByVal Flow() As Single) As Boolean
        Dim xs As RasSection = m_Project.Find(River, Reach, RS)
        If xs Is Nothing Then Return False
        For p As Integer = 1 To Math.Min(m_Project.Profiles.Count, UBound(Flow))
            xs.Flows(p - 1) = Flow(p)
        Next
        Return True
    End Function

    ''' <summary>Replaces the n values of a cross section by Mann(1..Count) starting at Station(1..Count);
    ''' False, ErrMsg kept, when it is not there.</summary>
    Public Function Geometry_SetMann(ByVal River As String, ByVal Reach As String, ByVal RS As String, ByVal Count As Integer, ByVal Mann() As Single, ByVal Station() As Single, ByRef ErrMsg As String) As Boolean
        Dim xs As RasSection = m_Project.Find(River, Reach, RS)
        If xs Is Nothing Then Return False
        xs.Mann.Clear()
        For i As Integer = 1 To Count
            xs.Mann.Add(New PointF(Station(i), Mann(i)))
        Next
        ErrMsg = ""
        Return True
    End Function

    Public Sub Compute_ShowComputationWindow()
        m_ShowCompute = True
    End Sub

    Public Sub Compute_HideComputationWindow()
        m_ShowCompute = False
    End Sub

    Public Sub SetComputeWindowToNotShow()
        m_ShowCompute = False
    End Sub

    ''' <summary>Computes and saves; hands back the messages in Msg(1..nMsg).</summary>
    Public Function Compute_CurrentPlan(ByRef nMsg As Integer, ByRef Msg As Object) As Boolean
        Dim m As Array = Array.CreateInstance(GetType(String), New Integer() {1}, New Integer() {1})
        m.SetValue(Compute(), 1)
        nMsg = 1
        Msg = m
        Return True
    End Function

    Public Sub RunSteady()
        Compute()
    End Sub

    Public Sub RunUnSteady()
        Compute()
    End Sub

    Private Function Compute() As String
        Dim n As Integer = 0
        For Each xs As RasSection In m_Project.Sections()
            For p As Integer = 0 To m_Project.Profiles.Count - 1
                xs.Wse(p) = WaterSurface(xs, xs.Flows(p))
            Next
            n += 1
        Next
        m_Project.Save()
        Dim text As String = "Computed " & m_Project.Profiles.Count & " profiles at " & n & " cross sections."
        If m_ShowCompute Then m_Status = text : ShowOverview()
        Return text
    End Function

    ''' <summary>The water-surface rule stated at the top of this file.</summary>
    Private Shared Function WaterSurface(ByVal xs As RasSection, ByVal q As Single) As Single
        Dim low As PointF = xs.Ground(0)
        For Each pt As PointF In xs.Ground
            If pt.Y < low.Y Then low = pt
        Next
        Dim n As Single = 0
        For i As Integer = 0 To xs.Mann.Count - 1
            If i = 0 OrElse xs.Mann(i).X <= low.X Then n = xs.Mann(i).Y
        Next
        Dim width As Double = xs.Ground(xs.Ground.Count - 1).X - xs.Ground(0).X
        Return CSng(low.Y + (n * q / (1.486 * width * Math.Sqrt(0.001))) ^ 0.6)
    End Function

    Public Sub Output_Variables(ByRef nVar As Integer, ByRef VarName As Object, ByRef VarDesc As Object)
        nVar = 1
        VarName = New String() {"", "W.S. Elev"}
        VarDesc = New String() {"", "Calculated water surface elevation"}
    End Sub

    Public Sub Output_GetRivers(ByRef nRiver As Integer, ByRef RiverName As Object)
        nRiver = m_Project.Rivers.Count
        RiverName = FromOne(m_Project.Rivers.Select(Function(r) r.Name))
    End Sub

    Public Sub Output_GetProfiles(ByRef nProfile As Integer, ByRef ProfileName As Object)
        nProfile = m_Project.Profiles.Count
        ProfileName = FromOne(m_Project.Profiles)
    End Sub

    Public Sub Output_GetReaches(ByVal riv As Integer, ByRef nReach As Integer, ByRef ReachName As Object)
        Dim reaches As List(Of RasReach) = m_Project.Rivers(riv - 1).Reaches
        nReach = reaches.Count
        ReachName = FromOne(reaches.Select(Function(r) r.Name))
    End Sub

    ''' <summary>Hands back the cross sections of a reach: river stations RS(1..nRS), ChannelDist(1..nRS) their
    ''' numeric value, Value(1..nRS) variable var (1 = W.S. Elev, the only one) of profile prof.</summary>
    Public Sub Output_ReachOutput(ByVal riv As Integer, ByVal rch As Integer, ByVal prof As Integer, ByVal var As Integer, ByRef nRS As Integer, ByRef RS As Object, ByRef ChannelDist As Object, ByRef Value As Object)
        Dim sections As List(Of RasSection) = m_Project.Rivers(riv - 1).Reaches(rch - 1).Sections
        nRS = sections.Count
        Dim names(nRS) As String, dist(nRS) As Single, v(nRS) As Single
        For i As Integer = 1 To nRS
            names(i) = sections(i - 1).Station
            dist(i) = CSng(Val(sections(i - 1).Station))
            v(i) = sections(i - 1).Wse(prof - 1)
        Next
        RS = names : ChannelDist = dist : Value = v
    End Sub

    Private Shared Function FromOne(ByVal names As IEnumerable(Of String)) As String()
        Return New String() {""}.Concat(names).ToArray()
    End Function

    ''' <summary>Opens the window that stands for the hydraulics program, showing the project.</summary>
    Public Sub ShowRas()
        If m_Window Is Nothing OrElse m_Window.IsDisposed Then m_Window = New RasWindow()
        m_Window.Show()
        ShowOverview()
    End Sub

    Private Sub ShowOverview()
        If m_Window Is Nothing OrElse m_Window.IsDisposed Then Exit Sub
        Dim lines As New List(Of String)
        If m_Project Is Nothing Then
            m_Window.ShowView("no project", lines, Nothing)
            Exit Sub
        End If
        lines.Add(m_Project.Title & " (" & m_Project.FileName & ")")
        lines.Add("Geometry: " & m_Project.GeometryTitle)
        lines.Add("Profiles: " & String.Join(", ", m_Project.Profiles))
        For Each riv As RasRiver In m_Project.Rivers
            For Each rch As RasReach In riv.Reaches
                lines.Add(riv.Name & " / " & rch.Name & ": " & String.Join(", ", rch.Sections.Select(Function(s) s.Station)))
            Next
        Next
        lines.Add(m_Status)
        m_Window.ShowView(Path.GetFileName(m_Project.FileName), lines, Nothing)
    End Sub

    ''' <summary>Plots a cross section: its ground and the water surface of each profile.</summary>
    Public Sub PlotXS(ByVal River As String, ByVal Reach As String, ByVal RS As String)
        Dim xs As RasSection = m_Project.Find(River, Reach, RS)
        Dim series As New List(Of PointF()) From {xs.Ground.ToArray()}
        Dim lines As New List(Of String)
        For p As Integer = 0 To m_Project.Profiles.Count - 1
            series.Add({New PointF(xs.Ground(0).X, xs.Wse(p)), New PointF(xs.Ground(xs.Ground.Count - 1).X, xs.Wse(p))})
            lines.Add(m_Project.Profiles(p) & ": Q " & xs.Flows(p) & ", W.S. Elev " & xs.Wse(p).ToString("0.000"))
        Next
        ShowRas()
        m_Window.ShowView("cross section " & River & " " & Reach & " " & RS, lines, series)
    End Sub

    ''' <summary>Plots a reach's profile: the lowest ground and the water surface of each profile by river station.</summary>
    Public Sub PlotPF(ByVal River As String, ByVal Reach As String)
        Dim sections As List(Of RasSection) = m_Project.FindReach(River, Reach).Sections
        Dim series As New List(Of PointF()) From {sections.Select(Function(s) New PointF(CSng(Val(s.Station)), s.Ground.Min(Function(g) g.Y))).ToArray()}
        For p As Integer = 0 To m_Project.Profiles.Count - 1
            Dim pi As Integer = p
            series.Add(sections.Select(Function(s) New PointF(CSng(Val(s.Station)), s.Wse(pi))).ToArray())
        Next
        ShowRas()
        m_Window.ShowView("profile " & River & " " & Reach, New List(Of String) From {"Profiles: " & String.Join(", ", m_Project.Profiles)}, series)
    End Sub

    ''' <summary>Fails when the window is not open, as the controller does once the hydraulics program is closed.</summary>
    Public Function GetRasVersion() As String
        If m_Window Is Nothing OrElse m_Window.IsDisposed Then Throw New COMException("The hydraulics program is not running.")
        Return "5.0.3"
    End Function
End Class
