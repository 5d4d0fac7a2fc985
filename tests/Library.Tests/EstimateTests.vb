Imports System.IO
Imports System.Math
Imports atcUtility
Imports libStreamstatsDB
Imports Xunit

''' <summary>Estimates through nssProject as wmsnss and nss use it, on the sample database the build
''' puts beside the tests. Expected values are worked out by hand from the sample equations.</summary>
Public Class EstimateTests
    ''' <summary>
    ''' Five scenarios in a state whose values are in English units. The four rural ones read back
    ''' as RuralScenarios(0) to (3) in the order written, and Urban 1 takes its rural flows from
    ''' Rural 1 through ruralname. Two regions splits its 100 square miles 60 to 40 between Piedmont
    ''' and Coastal Plain and gives Coastal Plain no PRECIP.
    ''' </summary>
    Private Const East As String = "<NSSproject name=""East"" username=""me"" state=""01"" metric=""False"">" &
        "<NSSScenario name=""Rural 1"" urban=""False"" area=""10""><NSSRegion name=""Piedmont"" DRNAREA=""10"" PRECIP=""45""/></NSSScenario>" &
        "<NSSScenario name=""Two regions"" urban=""False"" area=""100""><NSSRegion name=""Piedmont"" DRNAREA=""60"" PRECIP=""45""/>" &
        "<NSSRegion name=""Coastal Plain"" DRNAREA=""40""/></NSSScenario>" &
        "<NSSScenario name=""Low"" urban=""False"" area=""10""><NSSRegion name=""Eastland Low Flow"" DRNAREA=""10"" PRECIP=""45""/></NSSScenario>" &
        "<NSSScenario name=""Prob"" urban=""False"" area=""10""><NSSRegion name=""Eastland Zero Flow"" DRNAREA=""10"" PRECIP=""45""/></NSSScenario>" &
        "<NSSScenario name=""Urban 1"" urban=""True"" ruralname=""Rural 1"" area=""10""><NSSRegion name=""Eastland Urban"" DRNAREA=""10"" LC11IMP=""20""/></NSSScenario>" &
        "</NSSproject>"
    ''' <summary>
    ''' A second state whose values are metric: DRNAREA 50 is square kilometers and PRECIP 1200 is
    ''' millimeters. crippenbue gives the flood-envelope region of the rural scenario, and the urban
    ''' scenario uses the National Urban region with its own inputs.
    ''' </summary>
    Private Const West As String = "<NSSproject name=""West"" username=""me"" state=""02"" metric=""True"">" &
        "<NSSScenario name=""Rural W"" urban=""False"" area=""50"" crippenbue=""3""><NSSRegion name=""Highlands"" DRNAREA=""50"" PRECIP=""1200""/></NSSScenario>" &
        "<NSSScenario name=""Urban N"" urban=""True"" ruralname=""Rural W"" area=""50""><NSSRegion name=""National Urban"" DRNAREA=""50"" " &
        "CSL10_85=""3.78788"" RI2=""50.8"" PRECIP=""1016"" LC11IMP=""20"" BDF=""6""/></NSSScenario></NSSproject>"
    'Piedmont PK2 at 10 square miles and 45 inches
    Private ReadOnly Q2 As Double = 0.28 * 10 ^ 0.72 * 45 ^ 1.4

    ''' <summary>Loads the project on the sample database, or on a copy of it changed by the SQL given.</summary>
    Friend Shared Function Load(ByVal aXml As String, ByVal ParamArray aSql() As String) As nssProject
        ' Library messages are turned off before every load, so a message raised while loading or
        ' estimating does not wait on a user.
        ssMessageBox("SUPPRESSMESSAGES")
        ' The sample database is expected in the test assembly's own folder.
        Dim lFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NSSv6.mdb")
        ' With SQL to run, the changes go to a copy in a new temporary folder. The shared sample
        ' stays as it is for the other tests, and File.Copy never meets an existing file.
        If aSql.Length > 0 Then
            Dim lCopy As String = Path.Combine(NewTempDir(), "NSSv6.mdb")
            File.Copy(lFile, lCopy)
            lFile = lCopy
            ' The file keeps its .mdb name but is opened as a SQLite database. The statements run
            ' in the order given, so a later one can use rows an earlier one inserted.
            Using lDB As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & lFile)
                lDB.Open()
                For Each lSql As String In aSql
                    Call New Mono.Data.Sqlite.SqliteCommand(lSql, lDB).ExecuteNonQuery()
                Next
            End Using
        End If
        Dim lProject As New nssProject
        ' The database is loaded before the XML is set, because the scenarios in the XML name the
        ' state and the regions it holds.
        lProject.LoadNSSdatabase(lFile)
        lProject.XML = aXml
        Return lProject
    End Function

    <Fact>
    Public Sub RuralAndUrbanEstimatesWithPredictionIntervals()
        Dim lProject As nssProject = Load(East)
        Dim lRural As nssScenario = lProject.RuralScenarios(0)
        ' AllDepVars keys the scenario's statistics by name, in order, with a Boolean for each key
        ' that says whether it is estimated.
        Dim lReturns As atcCollection = lRural.AllDepVars
        Assert.Equal({"PK2", "PK10", "PK100", "PK500"}, lReturns.Keys.Cast(Of String))
        ' Q2 = 0.28 × 10^0.72 × 45^1.4 = 0.28 × 5.248 × 206.3 ≈ 303.15, the figure the report line
        ' and the weighting theory show.
        Assert.Equal(Q2, lRural.Discharges(lReturns)(0), 6)
        ' SE = sqrt(0.022 + x'Mx) with x = (1, log 10, log 45) and the PK2 covariance rows; 10^(1.65 SE) = 1.7693
        Dim lIntervals(,) As Double = lRural.PredInts(lReturns)
        ' Row 0 holds the lower bounds and row 1 the upper, with one column per statistic: 303.15
        ' / 1.7693 ≈ 171.3 and 303.15 × 1.7693 ≈ 536.4.
        Assert.Equal(171.33, lIntervals(0, 0), 1)
        Assert.Equal(536.37, lIntervals(1, 0), 1)
        ' The report line gives the estimate and both bounds rounded to whole numbers, in
        ' fixed-width columns.
        Assert.Contains("PK2                303      171      536        40        4.2", lRural.EstimateString)
        Dim lUrban As nssScenario = lProject.UrbanScenarios(0)
        ' Urban 1 scales the rural PK2 by 1.2^1.8 ≈ 1.388, so 303.15 becomes about 420.9, the 421
        ' the report shows.
        Assert.Equal(Q2 * 1.2 ^ 1.8, lUrban.Discharges(lUrban.AllDepVars)(0), 6)
    End Sub

    <Fact>
    Public Sub LowFlowAndProbabilityEstimates()
        Dim lProject As nssProject = Load(East)
        Dim lLow As nssScenario = lProject.RuralScenarios(2)
        ' Low uses low-flow equations that are not probabilities, and Prob uses low-flow equations
        ' that give a probability.
        Assert.True(lLow.LowFlow And Not lLow.ProbEqtn)
        ' Two low-flow statistics, each from a power equation: 0.0021 × 12.59 × 441.7 ≈ 11.7 and
        ' 0.00052 × 15.14 × 646.6 ≈ 5.09 ft3/s. Each is compared within one part in a million.
        Assert.Equal({0.0021 * 10 ^ 1.1 * 45 ^ 1.6, 0.00052 * 10 ^ 1.18 * 45 ^ 1.7}, lLow.Discharges(lLow.AllDepVars), New Tolerance)
        ' A low-flow row shows three significant digits followed by the units.
        Assert.Contains("M7D10Y            5.09 ft3/s        85", lLow.EstimateString)
        Dim lProb As nssScenario = lProject.RuralScenarios(3)
        Assert.True(lProb.LowFlow And lProb.ProbEqtn)
        ' z = 9.2 − 1.1 × 2.303 − 2.1 × 3.807 ≈ −1.327, and the logistic of z is 0.265 / 1.265 ≈
        ' 0.21, the fraction the report prints.
        Dim z As Double = 9.2 - 1.1 * Log(10) - 2.1 * Log(45)
        Assert.Equal(Exp(z) / (1 + Exp(z)), lProb.Discharges(lProb.AllDepVars)(0), 9)
        Assert.Contains("Percent", lProb.EstimateString)
        Assert.Contains("P7D10Z            0.21 fraction     84", lProb.EstimateString)
    End Sub

    <Fact>
    Public Sub MetricStateExtrapolatesThe500YearFlowAndTakesNationalUrban()
        Dim lProject As nssProject = Load(West)
        Dim lRural As nssScenario = lProject.RuralScenarios(0)
        Dim lQ() As Double = lRural.Discharges(lRural.AllDepVars)
        ' 0.00042 × 22.87 × 2438 ≈ 23.4 m3/s, since the metric state's equation takes DRNAREA and
        ' PRECIP as given.
        Dim lQ2 As Double = 0.00042 * 50 ^ 0.8 * 1200 ^ 1.1
        Assert.Equal(lQ2, lQ(0), 6)
        ' The value at index 7 is the extrapolated 500-year flow. It must equal nss500 applied to
        ' the scenario's flows and recurrence intervals, and it must exceed the value at index 6.
        Assert.Equal(nss500(lQ, lRural.Intervals(lRural.AllDepVars)), lQ(7), 6)
        Assert.True(lQ(7) > lQ(6))
        Dim lText As String = lRural.EstimateString
        Assert.Contains("*Extrapolated value", lText)
        ' The report marks the extrapolation and gives the flood-envelope maximum for region 3,
        ' taken from the crippenbue attribute.
        Assert.Contains("maximum: 1100 (for C&B region 3)", lText)
        ' Given a 500-year equation, the same scenario no longer marks its last value as extrapolated
        lRural.UserRegions(0).Region.DepVarByName("PK500").Equation = "0.0025*DRNAREA^0.8*PRECIP^1.1"
        Assert.DoesNotContain("Extrapolated", lRural.EstimateString)
        ' National urban equations are in English units: 50 km2, 20 ft/mi, 2 in, rural flow in ft3/s
        Dim lUrban As nssScenario = lProject.UrbanScenarios(0)
        ' Among the inputs, 7 is 13 − BDF, and 20 ft/mi corresponds to CSL10_85 at 3.78788 m/km.
        ' The equation yields ft3/s, which is turned into m3/s for the metric project.
        Dim lExpected As Double = 0.5 * (50 / 2.589988) ^ 0.21 * 20 ^ 0.17 * 5 ^ 2.04 * 7 ^ -0.32 * 28 ^ 0.15 * (lQ2 / 0.028317) ^ 0.47
        Assert.Equal(lExpected * 0.028317, lUrban.Discharges(lUrban.AllDepVars)(0), 4)
        ' The same project shown in English units
        lProject = Load(West.Replace("metric=""True""", "metric=""False"""))
        lRural = lProject.RuralScenarios(0)
        Assert.Equal(lQ2 / 0.028317, lRural.Discharges(lRural.AllDepVars)(0), 4)
        Assert.Equal(50 / 2.589988, lRural.GetArea(False), 9)
    End Sub

    <Theory>
    <InlineData(0, 303.1486, 4.2)>
    <InlineData(1, 264.6677, 14.2)>
    <InlineData(2, 263.011, 0)>
    <InlineData(3, 247.7467, 7.267889)>
    Public Sub WeightedDischargesForEachWeightType(ByVal aType As Integer, ByVal aPK2 As Double, ByVal aYears As Double)
        ' Each statistic gets one gaged record: 250 over 10 years with variance 0.01. The gaged
        ' area is 12, against the scenario's 10.
        Dim lWeight As String = "<weight type=""" & aType & """ areagaged=""12"">"
        For Each lInterval As String In {"PK2", "PK10", "PK100", "PK500"}
            lWeight &= "<weightinterval year=""" & lInterval & """ gagedvalue=""250"" gagedyears=""10"" gagedvariance=""0.01""/>"
        Next
        ' Of the five scenarios, only Rural 1 has area 10 followed by a Piedmont region, so the
        ' weight lands on it alone.
        Dim lProject As nssProject = Load(East.Replace("area=""10""><NSSRegion name=""Piedmont""", "area=""10"">" & lWeight & "</weight><NSSRegion name=""Piedmont"""))
        Dim lRural As nssScenario = lProject.RuralScenarios(0)
        Assert.Equal(aType, lRural.Weight.WeightType)
        ' Type 0 leaves the regression value 303.15 unweighted. Type 1 weights the logs by years:
        ' (4.2 × log 303.15 + 10 × log 250) / 14.2 ≈ 2.4227, giving 264.67 at 4.2 + 10 = 14.2
        ' years.
        Assert.Equal(aPK2, lRural.WeightedDischarges(lRural.AllDepVars)(0), 3)
        ' For type 2 only the discharge is checked.
        If aType <> 2 Then Assert.Equal(aYears, lRural.EquivalentYears(lRural.AllDepVars)(0), 5)
        ' The weighting is written with the project and read back
        Dim lAgain As nssScenario = Load(lProject.XML).RuralScenarios(0)
        Assert.Equal(aPK2, lAgain.WeightedDischarges(lAgain.AllDepVars)(0), 3)
    End Sub

    <Fact>
    Public Sub RegionsAreWeightedByAreaAndAReturnMissingFromOneIsBlank()
        Dim lScenario As nssScenario = Load(East).RuralScenarios(1)
        Dim lReturns As atcCollection = lScenario.AllDepVars
        Dim lQ() As Double = lScenario.Discharges(lReturns)
        ' Each region's equation is evaluated at the whole 100 square miles and then weighted by
        ' its share of the area: 0.6 × 1590.9 + 0.4 × 782.1 ≈ 1267.
        Assert.Equal(0.6 * 0.28 * 100 ^ 0.72 * 45 ^ 1.4 + 0.4 * 45 * 100 ^ 0.62, lQ(0), 6)
        Dim l500 As Integer = lReturns.Keys.IndexOf("PK500")
        ' Coastal Plain has no PK500 equation, so AllDepVars marks PK500 False and its flow is
        ' NaN.
        Assert.False(lReturns(l500))
        Assert.True(Double.IsNaN(lQ(l500)))
        ' Each region's interval at the whole area (Piedmont t 1.65, Coastal Plain t 1.68), weighted 0.6 and 0.4
        Assert.Equal(684.2, lScenario.PredInts(lReturns)(0, 0), 1)
        ' Asked for explicitly, a return one region has no equation for is NaN as well
        lReturns(l500) = True
        Assert.True(Double.IsNaN(lScenario.Discharges(lReturns)(l500)))
    End Sub

    <Fact>
    Public Sub ProjectXmlReadsBackToTheSameEstimatesAndReport()
        Dim lProject As nssProject = Load(East)
        ' A project XML that is written, loaded and written again must come out identical.
        Dim lAgain As nssProject = Load(lProject.XML)
        Assert.Equal(lProject.XML, lAgain.XML)
        For i As Integer = 0 To 3
            Assert.Equal(lProject.RuralScenarios(i).EstimateString, lAgain.RuralScenarios(i).EstimateString)
        Next
        Assert.Equal(lProject.UrbanScenarios(0).EstimateString, lAgain.UrbanScenarios(0).EstimateString)
        Dim lReport As String = lAgain.Report
        ' The checks cover the per-region and area-averaged headings of the two-region scenario, a
        ' low-flow row, and the rural scenario the urban one draws on.
        For Each lPart As String In {"Updated by 2025-01-15", "Site: East, Eastland", "developed using English units",
                                     "Rural Estimate: Rural 1", "PK2 = 0.28*DRNAREA^0.72*PRECIP^1.4", "Two regions - Coastal Plain (Sample",
                                     "Two regions - Area-Averaged Estimates", "M7D2Y            11.7  ft3/s", "Urban Estimate: Urban 1",
                                     "   Rural flows from: Rural 1", "PK2                421"}
            Assert.Contains(lPart, lReport)
        Next
        Assert.DoesNotContain("Error:", lReport)
        ' Names with markup characters read back; a current scenario past the end is the last one
        Dim lRename As String = "UPDATE Regions SET RegionName = 'Coastal & Plain' WHERE RegionName = 'Coastal Plain'"
        ' The region is renamed in the copied database, and the XML escapes its ampersand to
        ' match. currentrural 9 lies past four rural scenarios and currenturban 1 past one urban
        ' scenario, so each falls back to the last: 3 and 0.
        lProject = Load(East.Replace("metric=""False"">", "metric=""False"" currentrural=""9"" currenturban=""1"">").Replace("Coastal Plain", "Coastal &amp; Plain"), lRename)
        Assert.Equal({3, 0}, {lProject.CurrentRuralScenario, lProject.CurrentUrbanScenario})
        ' The ampersands, quotes and angle brackets must be escaped when the XML is written, or
        ' the project would not read back.
        lProject.Name = "A & ""B"" <1>"
        lProject.RuralScenarios(0).Name = "Rural & ""one"""
        lAgain = Load(lProject.XML, lRename)
        Assert.Equal(lProject.Name, lAgain.Name)
        ' Both regions of Two regions are matched again, the renamed one included.
        Assert.Equal(2, lAgain.RuralScenarios(1).UserRegions.Count)
        Assert.Equal(4, lAgain.RuralScenarios.Count)
        ' The urban scenario links to the very rural scenario object its ruralname names.
        Assert.Same(lAgain.RuralScenarios(0), lAgain.UrbanScenarios(0).RuralScenario)
        ' The XML written carries the current rural index as clamped, not the 9 given.
        Assert.Contains("currentrural=""3""", lAgain.XML)
    End Sub

    <Fact>
    Public Sub WeightingByAreaRefusesRegionsWhoseAreaExponentsDiffer()
        ' A third region with Piedmont's PK2 area exponent, 0.7, after Coastal Plain's 0.62
        Dim lProject As nssProject = Load(East.Replace("<NSSRegion name=""Coastal Plain"" DRNAREA=""40""/>",
                                                       "<NSSRegion name=""Coastal Plain"" DRNAREA=""20""/><NSSRegion name=""Sandhills"" DRNAREA=""20""/>"),
                                          "INSERT INTO Regions VALUES (7, '01', 'Sandhills', 0, 0, 0, 0, 0, 1)",
                                          "INSERT INTO Parameters VALUES (12, 7, 40, 'Drainage Area', 1, 100, 1)",
                                          "INSERT INTO DepVars (DepVarID, RegionID, StatisticLabelID, EquivYears, ExpDA, Equation, OrderIndex) VALUES (26, 7, 1, 4, 0.7, '50*DRNAREA^0.7', 1)")
        Dim lScenario As nssScenario = lProject.RuralScenarios(1)
        ' Coastal Plain now takes 20 of the 100 square miles and Sandhills the other 20.
        Assert.Equal(3, lScenario.UserRegions.Count)
        lScenario.Weight.XML = "<weight type=""3"" areagaged=""90""><weightinterval year=""PK2"" gagedvalue=""900"" gagedyears=""10""/></weight>"
        Dim lPK2 As New atcCollection
        lPK2.Add("PK2", True)
        ' With PK2 area exponents of 0.7, 0.62 and 0.7, the first and last regions agree, yet
        ' weighting by area still refuses the three with an ApplicationException.
        Assert.Throws(Of ApplicationException)(Function() lScenario.EquivalentYears(lPK2))
    End Sub

    <Fact>
    Public Sub ProbabilityIntervalsComeFromTheCovarianceOnTheLogOdds()
        ' Eastland Zero Flow with intervals on, t 2, and a covariance M of its terms 1, ln(DRNAREA), ln(PRECIP)
        Dim M(,) As Double = {{0.5, -0.01, -0.1}, {-0.01, 0.02, 0.001}, {-0.1, 0.001, 0.03}}
        Dim x() As Double = {1, Log(10), Log(45)}
        ' Region 4 is the one the Prob scenario uses. These statements turn on its prediction
        ' intervals and give DepVar 10 a t of 2 and three terms.
        Dim lSql As New List(Of String) From {"UPDATE Regions SET PredInt = 1 WHERE RegionID = 4",
                                              "UPDATE DepVars SET t = 2, XiVector = '1,ln(DRNAREA),ln(PRECIP)' WHERE DepVarID = 10"}
        Dim lVariance As Double = 0
        For i As Integer = 0 To 2
            For j As Integer = 0 To 2
                ' InvariantCulture keeps a decimal point in the SQL whatever the machine's
                ' culture. Rows and columns are stored from 1, and x'Mx is summed in the same
                ' loop.
                lSql.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "INSERT INTO Covariance VALUES (10, {0}, {1}, {2})", i + 1, j + 1, M(i, j)))
                lVariance += x(i) * M(i, j) * x(j)
            Next
        Next
        Dim lProb As nssScenario = Load(East, lSql.ToArray).RuralScenarios(3)
        Dim lReturns As atcCollection = lProb.AllDepVars
        ' Because p = 1 / (1 + e^z), z = ln(1/p − 1) recovers the negated log-odds from the
        ' estimate.
        Dim z As Double = Log(1 / lProb.Discharges(lReturns)(0) - 1) 'log-odds of the estimate, negated
        Dim SE As Double = Sqrt(lVariance)
        ' The standard error here is sqrt(x'Mx) alone, with no model-error term added as in the
        ' peak-flow case.
        Assert.Equal(SE, lProb.StdError(lReturns)(0), 6)
        ' Each bound moves the log-odds by t × SE = 2 SE and maps back. The lower bound, in row 0,
        ' adds 2 SE to z, which lowers the probability.
        Assert.Equal(1 / (1 + Exp(z + 2 * SE)), lProb.PredInts(lReturns)(0, 0), 6)
        Assert.Equal(1 / (1 + Exp(z - 2 * SE)), lProb.PredInts(lReturns)(1, 0), 6)
    End Sub

    <Fact>
    Public Sub AMissingDatabaseRaises()
        Dim lProject As New nssProject
        ' Loading from a folder that does not exist raises some exception.
        Assert.ThrowsAny(Of Exception)(Sub() lProject.LoadNSSdatabase(Path.Combine(Path.GetTempPath(), "none", "NSSv6.mdb")))
    End Sub

    ''' <summary>
    ''' A relative comparison: two values match when they differ by less than one millionth of the
    ''' first.
    ''' </summary>
    Private Class Tolerance
        Implements IEqualityComparer(Of Double)
        Public Overloads Function Equals(ByVal x As Double, ByVal y As Double) As Boolean Implements IEqualityComparer(Of Double).Equals
            Return Abs(x - y) < 0.000001 * Abs(x)
        End Function
        Public Overloads Function GetHashCode(ByVal obj As Double) As Integer Implements IEqualityComparer(Of Double).GetHashCode
            ' A single hash for all values sends every pair to Equals.
            Return 0
        End Function
    End Class
End Class
