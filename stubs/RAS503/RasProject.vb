' Stand-in for the hydraulics program's project: read from and written to the project file described in
' HECRASController.vb.
Imports System.Drawing
Imports System.Globalization
Imports System.IO

Friend Class RasSection
    Public Station As String
    Public Ground As New List(Of PointF)
    Public Mann As New List(Of PointF)
    ''' <summary>Flow and computed water-surface elevation of each profile, at its index less 1.</summary>
    Public Flows(), Wse() As Single
End Class

Friend Class RasReach
    Public Name As String
    Public Sections As New List(Of RasSection)
End Class

Friend Class RasRiver
    Public Name As String
    Public Reaches As New List(Of RasReach)
End Class

Friend Class RasProject
    Public FileName As String = ""
    Public Title As String = ""
    Public GeometryTitle As String = ""
    Public Profiles As New List(Of String)
    Public Rivers As New List(Of RasRiver)

    Public Shared Function Load(ByVal fileName As String) As RasProject
        Dim prj As New RasProject With {.FileName = fileName}
        Dim xs As RasSection = Nothing
        For Each line As String In File.ReadAllLines(fileName)
            Dim f() As String = line.Split("|"c)
            Select Case f(0)
                Case "title" : prj.Title = f(1)
                Case "geometry" : prj.GeometryTitle = f(1)
                Case "profiles" : prj.Profiles.AddRange(f.Skip(1))
                Case "river" : prj.Rivers.Add(New RasRiver With {.Name = f(1)})
                Case "reach" : prj.Rivers.Last().Reaches.Add(New RasReach With {.Name = f(1)})
                Case "xs"
                    xs = New RasSection With {.Station = f(1)}
                    prj.Rivers.Last().Reaches.Last().Sections.Add(xs)
                Case "ground" : xs.Ground = f.Skip(1).Select(AddressOf ToPoint).ToList()
                Case "mann" : xs.Mann = f.Skip(1).Select(AddressOf ToPoint).ToList()
                Case "flow" : xs.Flows = f.Skip(1).Select(AddressOf ToNumber).ToArray()
                Case "wse" : xs.Wse = f.Skip(1).Select(AddressOf ToNumber).ToArray()
            End Select
        Next
        For Each s As RasSection In prj.Sections()
            ReDim Preserve s.Flows(prj.Profiles.Count - 1)
            ReDim Preserve s.Wse(prj.Profiles.Count - 1)
        Next
        Return prj
    End Function

    Public Sub Save()
        Using w As New StreamWriter(FileName)
            w.WriteLine("title|" & Title)
            w.WriteLine("geometry|" & GeometryTitle)
            w.WriteLine(String.Join("|", New String() {"profiles"}.Concat(Profiles)))
            For Each riv As RasRiver In Rivers
                w.WriteLine("river|" & riv.Name)
                For Each rch As RasReach In riv.Reaches
                    w.WriteLine("reach|" & rch.Name)
                    For Each s As RasSection In rch.Sections
                        w.WriteLine("xs|" & s.Station)
                        w.WriteLine(Record("ground", s.Ground.Select(Function(p) Text(p.X) & "," & Text(p.Y))))
                        w.WriteLine(Record("mann", s.Mann.Select(Function(p) Text(p.X) & "," & Text(p.Y))))
                        w.WriteLine(Record("flow", s.Flows.Select(AddressOf Text)))
                        w.WriteLine(Record("wse", s.Wse.Select(AddressOf Text)))
                    Next
                Next
            Next
        End Using
    End Sub

    Public Iterator Function Sections() As IEnumerable(Of RasSection)
        For Each riv As RasRiver In Rivers
            For Each rch As RasReach In riv.Reaches
                For Each s As RasSection In rch.Sections
                    Yield s
                Next
            Next
        Next
    End Function

    Public Function FindReach(ByVal river As String, ByVal reach As String) As RasReach
        Return Rivers.Where(Function(r) r.Name = river).SelectMany(Function(r) r.Reaches).FirstOrDefault(Function(r) r.Name = reach)
    End Function

    ''' <summary>The cross section at river station rs of a reach; Nothing when there is none.</summary>
    Public Function Find(ByVal river As String, ByVal reach As String, ByVal rs As String) As RasSection
        Dim rch As RasReach = FindReach(river, reach)
        Return If(rch Is Nothing, Nothing, rch.Sections.FirstOrDefault(Function(s) s.Station = rs))
    End Function

    Private Shared Function Record(ByVal name As String, ByVal fields As IEnumerable(Of String)) As String
        Return String.Join("|", New String() {name}.Concat(fields))
    End Function

    Private Shared Function Text(ByVal v As Single) As String
        Return v.ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToNumber(ByVal s As String) As Single
        Return Single.Parse(s, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function ToPoint(ByVal s As String) As PointF
        Dim xy() As String = s.Split(","c)
        Return New PointF(ToNumber(xy(0)), ToNumber(xy(1)))
    End Function
End Class
