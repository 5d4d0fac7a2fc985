Imports System.Globalization
Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

''' <summary>Runs wmsnss as its caller does: "mono wmsnss.exe -load|-runp &lt;project path without extension&gt;",
''' Windows style, with the sample database the build puts beside it. Expected values are worked out by hand
''' from the sample equations of NssDatabase.sql.</summary>
Public Class JobTests
    Private ReadOnly Exe As String = Path.Combine(CopyProgram("001_wmsnss/src"), "wmsnss.exe")
    Private ReadOnly Dir As String = NewTempDir()
    ' Piedmont at 10 square miles and 45 inches
    Private Shared ReadOnly Q() As Double = {0.28 * 10 ^ 0.72 * 45 ^ 1.4, 0.95 * 10 ^ 0.69 * 45 ^ 1.35, 3.1 * 10 ^ 0.66 * 45 ^ 1.3, 5.2 * 10 ^ 0.65 * 45 ^ 1.28}
    ' Input records, written with ' for "
    Private Shared ReadOnly Piedmont() As String = {"'newregion','Piedmont','False'", "'newparameter','DRNAREA',10", "'newparameter','PRECIP',45", "'endregion'"}
    Private Shared ReadOnly EastUrban() As String = {"'newregion','Eastland Urban','True'", "'newparameter','DRNAREA',10", "'newparameter','LC11IMP',20", "'endregion'"}

    ''' <summary>Runs "-runp base" on the records given (or another flag); returns the lines of base.tmp, none when absent.</summary>
    Friend Function Run(ByVal records As IEnumerable(Of String), Optional ByVal flag As String = "-runp") As String()
        File.WriteAllText(Path.Combine(Dir, "base.inp"), String.Join(vbCrLf, records).Replace("'", """") & vbCrLf)
        Assert.Equal(0, RunMono(Exe, flag & " """ & Path.Combine(Dir, "base").Replace("/", "\") & """", Nothing, 30000))
        Dim tmp As String = Path.Combine(Dir, "base.tmp")
        Return If(File.Exists(tmp), File.ReadAllLines(tmp), New String() {})
    End Function

    ''' <summary>The values written after the "key",count line of a results block.</summary>
    Friend Shared Function Values(ByVal lines() As String, ByVal block As String, ByVal key As String) As Double()
        Dim i As Integer = Array.IndexOf(lines, """" & block & """")
        Assert.True(i >= 0, block)
        Do : i += 1 : Loop Until lines(i).StartsWith("""" & key & """,")
        Dim n As Integer = CInt(lines(i).Split(","c)(1))
        Return lines.Skip(i + 1).Take(n).Select(Function(s) Double.Parse(s.Trim(""""c), CultureInfo.InvariantCulture)).ToArray
    End Function

    Friend Shared Sub Near(ByVal expected() As Double, ByVal actual() As Double)
        Assert.Equal(expected.Length, actual.Length)
        For i As Integer = 0 To expected.Length - 1
            Assert.True(Math.Abs(expected(i) - actual(i)) <= 0.0000001 * Math.Abs(expected(i)), expected(i) & " <> " & actual(i))
        Next
    End Sub

    <Fact>
    Public Sub LoadListsEachStatesRegionsWithParametersThenTheNationalUrbanRegion()
        Dim lines() As String = Run({}, "-load")
        Assert.Equal("""newstate"",""Eastland"",""EL"",""01""", lines(0))
        Assert.Equal("""newregion"",""Piedmont"",""False"",""False""", lines(1))
        Assert.Equal("""newparam"",""DRNAREA"",""DRNAREA"",""square miles"",0.5,500,""square kilometers"",1.294994,1294.994", lines(2))
        Assert.Contains("""newregion"",""Eastland Urban"",""True"",""True""", lines)
        ' Westland is metric: its limits are given in square kilometers and turned into square miles
        Dim west As Integer = Array.IndexOf(lines, """newstate"",""Westland"",""WL"",""02""")
        Assert.Equal("""newparam"",""DRNAREA"",""DRNAREA"",""square miles"",0.772204349981544,772.204349981544,""square kilometers"",2,2000", lines(west + 2))
        ' The national urban region closes each state's block, after the state's own regions
        For Each state As Integer In {west, lines.Length}
            Assert.Equal({"""endregion""", """endstate"""}, lines.Skip(state - 2).Take(2))
            Assert.Equal("""newregion"",""National Urban"",""True"",""True""", lines(state - 9))
            Assert.Equal("""newparam"",""BDF"",""BDF"",""dimensionless"",0,12,""dimensionless"",0,12", lines(state - 3))
        Next
    End Sub

    <Fact>
    Public Sub RunpRuralOnlyWritesDischargesIntervalsYearsAndTheEstimateTable()
        Dim lines() As String = Run({"'newstate','01','True','False',10,'False'"}.Concat(Piedmont).Concat({"'endstate'"}))
        Near(Q, Values(lines, "ruralresults", "discharges"))
        Assert.Equal({2.0, 10, 100, 500}, Values(lines, "ruralresults", "intervals"))
        Assert.Equal({4.2, 5.8, 7.9, 8.8}, Values(lines, "ruralresults", "equivalentyears"))
        Dim table As Integer = Array.IndexOf(lines, """estimatestring""")
        Assert.Equal("PK2                303      171      536        40        4.2", lines(table + 3))
        Assert.Equal("PK500             3030     1490     6170        50        8.8""", lines(table + 6))
        Assert.Equal("""endestimatestring""", lines.Last)
        Assert.DoesNotContain("""urbanresults""", lines)
    End Sub

    <Fact>
    Public Sub RunpUrbanOnlyComputesAnUrbanRegionThatNeedsNoRuralFlows()
        ' The sample urban regions all take rural flows; the caller asks for urban results alone only for a
        ' region that does not (-load tells it), so such a region is added to this copy of the database.
        Using db As New SqliteConnection("Data Source=" & Path.Combine(Path.GetDirectoryName(Exe), "NSS_v6.mdb"))
            db.Open()
            Insert(db, "Regions (RegionID, StateCode, RegionName, Urban, UrbanNeedsRural, LowFlowRegnID, ROIRegnID, PredInt, DataSourceID)", 9900, "01", "Eastland Town", 1, 0, 0, 0, 0, 1)
            Insert(db, "Parameters (ParmID, RegionID, StatisticLabelID, Parameter, Min, Max, UnitID)", 9900, 9900, 40, "Drainage Area", 0.2, 100, 1)
            Insert(db, "Parameters (ParmID, RegionID, StatisticLabelID, Parameter, Min, Max, UnitID)", 9901, 9900, 44, "Percent Impervious", 0, 80, 4)
            Insert(db, "DepVars (DepVarID, RegionID, StatisticLabelID, StdErr, BCF, Equation, XiVector, OrderIndex)", 9900, 9900, 1, 33, 1, "2.5*DRNAREA^0.8*(1+LC11IMP/100)^1.6", "", 1)
            Insert(db, "DepVars (DepVarID, RegionID, StatisticLabelID, StdErr, BCF, Equation, XiVector, OrderIndex)", 9901, 9900, 3, 35, 1, "6*DRNAREA^0.78*(1+LC11IMP/100)^1.4", "", 3)
        End Using
        Dim lines() As String = Run({"'newstate','01','False','True',10,'False'", "'newregion','Eastland Town','False'",
                                     "'newparameter','DRNAREA',10", "'newparameter','LC11IMP',20", "'endregion'", "'endstate'"})
        Assert.Equal("""urbanresults""", lines(0))
        Near({2.5 * 10 ^ 0.8 * 1.2 ^ 1.6, 6 * 10 ^ 0.78 * 1.2 ^ 1.4}, Values(lines, "urbanresults", "discharges"))
        Assert.Equal({2.0, 10}, Values(lines, "urbanresults", "intervals"))
        Assert.Contains("PK10               46.7     35 """, lines)
    End Sub

    Private Shared Sub Insert(ByVal db As SqliteConnection, ByVal table As String, ByVal ParamArray values() As Object)
        Using cmd As New SqliteCommand("INSERT INTO " & table & " VALUES (" & String.Join(",", values.Select(Function(v, i) "@p" & i)) & ")", db)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub RunpRuralAndUrbanTheUrbanEquationsTakeTheRuralFlows()
        Dim lines() As String = Run({"'newstate','01','True','True',10,'False'"}.Concat(Piedmont).Concat(EastUrban).Concat({"'endstate'"}))
        Near(Q, Values(lines, "ruralresults", "discharges"))
        ' RURAL_DIS*(DRNAREA/RURAL_DA)^0.7*(1+LC11IMP/100)^1.8, ^1.5, ^1.2 at 20 percent impervious
        Near({Q(0) * 1.2 ^ 1.8, Q(1) * 1.2 ^ 1.5, Q(2) * 1.2 ^ 1.2}, Values(lines, "urbanresults", "discharges"))
        Assert.Equal({2.0, 10, 100}, Values(lines, "urbanresults", "intervals"))
        Assert.Equal(2, lines.Count(Function(s) s = """endestimatestring"""))
    End Sub

    <Fact>
    Public Sub RunpWithCrippenBueRegionReportsTheFloodEnvelopeInAMetricState()
        Dim lines() As String = Run({"'newstate','02','True','False',50,'True'", "'regcrippenbue',3", "'newregion','Highlands','False'",
                                     "'newparameter','DRNAREA',50", "'newparameter','PRECIP',1200", "'endregion'", "'endstate'"})
        ' square kilometers, millimeters and m3/s
        Assert.Equal(0.00042 * 50 ^ 0.8 * 1200 ^ 1.1, Values(lines, "ruralresults", "discharges")(0), 9)
        Assert.Contains("  *Extrapolated value", lines)
        Assert.Contains("maximum: 1100 (for C&B region 3)""", lines)
    End Sub

    <Fact>
    Public Sub RunpWithWeightedDischargesWeighsGagedValuesByYears()
        ' 10 gaged years for every return; a gaged value of 0 means no gaged data
        Dim lines() As String = Run({"'newstate','01','True','False',10,'False'", "'weighteddischarges',4,10,'2',250,'10',0,'100',1500,'500',2500"}.Concat(Piedmont).Concat({"'endstate'"}))
        Dim gaged() As Double = {250, 0, 1500, 2500}
        Dim years() As Double = {4.2, 5.8, 7.9, 8.8}
        Dim expected(3) As Double
        For i As Integer = 0 To 3
            ' log average: gaged years on the gaged value, regression years on the regression flow
            expected(i) = If(gaged(i) = 0, Q(i), 10 ^ ((10 * Math.Log10(gaged(i)) + years(i) * Math.Log10(Q(i))) / (years(i) + 10)))
        Next
        Near(expected, Values(lines, "ruralresults", "discharges"))
        Assert.Equal(years.Select(Function(y) y + 10), Values(lines, "ruralresults", "equivalentyears"))
    End Sub

    <Theory>
    <InlineData("-runp", "'newstate','01','True','False',10,'False'|'note'", True, True)>
    <InlineData("-runx", "'newstate','01','True','False',10,'False'", True, False)>
    <InlineData("-runp", "'newstate','01','True','False',10,'False'", False, False)>
    Public Sub ErrorsShowTheirBox(ByVal flag As String, ByVal head As String, ByVal withDatabase As Boolean, ByVal written As Boolean)
        ' No database beside the exe: the project folder has none to fall back on either
        If Not withDatabase Then File.Delete(Path.Combine(Path.GetDirectoryName(Exe), "NSS_v6.mdb"))
        Dim box As Process = DismissBox("wmsnss")
        Try
            Dim lines() As String = Run(head.Split("|"c).Concat(Piedmont).Concat({"'endstate'"}), flag)
            Assert.True(box.WaitForExit(10000), "no box")
            ' An unknown record keyword is reported and reading goes on
            If written Then Near(Q, Values(lines, "ruralresults", "discharges")) Else Assert.Empty(lines)
        Finally
            If Not box.HasExited Then box.Kill()
        End Try
    End Sub

    <Theory>
    <InlineData("-load")>
    <InlineData("-runp")>
    Public Sub WithoutDatabaseAProjectNamedWithNoFolderIsReportedInABox(ByVal flag As String)
        File.Delete(Path.Combine(Path.GetDirectoryName(Exe), "NSS_v6.mdb"))
        Dim box As Process = DismissBox("wmsnss")
        Try
            Assert.Equal(0, RunMono(Exe, flag & " base", Dir, 30000))
            Assert.True(box.WaitForExit(10000), "no box")
        Finally
            If Not box.HasExited Then box.Kill()
        End Try
    End Sub
End Class
