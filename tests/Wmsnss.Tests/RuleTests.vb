Imports Xunit

''' <summary>The record parsing rules of -runp: the newstate flags, and which scenario each region joins.</summary>
Public Class RuleTests
    Private ReadOnly Job As New JobTests

    ' newstate: state code, rural, urban, area, metric; only the exact text True is true
    <Theory>
    <InlineData("'True','False',10,'False'", 1.0)>
    <InlineData("'True','False',10,'True'", 0.028317)>
    <InlineData("'true','False',10,'False'", 0.0)>
    Public Sub NewstateFlagsChooseTheResultsAndTheirUnits(ByVal flags As String, ByVal factor As Double)
        Dim lines() As String = Job.Run({"'newstate','01'," & flags, "'newregion','Piedmont','False'", "'newparameter','DRNAREA',10",
                                         "'newparameter','PRECIP',45", "'endregion'", "'endstate'"})
        If factor = 0 Then
            Assert.Empty(lines)
        Else
            Assert.Equal(0.28 * 10 ^ 0.72 * 45 ^ 1.4 * factor, JobTests.Values(lines, "ruralresults", "discharges")(0), 9)
            Assert.DoesNotContain("""urbanresults""", lines)
        End If
    End Sub

    <Fact>
    Public Sub RegionsBeforeTheUrbanSwitchAreRuralAndItAndLaterOnesUrban()
        Dim lines() As String = Job.Run({"'newstate','01','True','True',10,'False'",
            "'newregion','Piedmont','False'", "'newparameter','DRNAREA',6", "'newparameter','PRECIP',45", "'endregion'",
            "'newregion','Coastal Plain','False'", "'newparameter','DRNAREA',4", "'endregion'",
            "'newregion','Eastland Urban','True'", "'newparameter','DRNAREA',5", "'newparameter','LC11IMP',20", "'endregion'",
            "'newregion','National Urban','False'", "'newparameter','DRNAREA',5", "'newparameter','CSL10_85',20", "'newparameter','RI2',2",
            "'newparameter','PRECIP',40", "'newparameter','LC11IMP',20", "'newparameter','BDF',6", "'endregion'", "'endstate'"})
        ' Each region's equation at the whole area, weighted by its share of it; Coastal Plain has no PK500
        Dim rural As Double = 0.6 * 0.28 * 10 ^ 0.72 * 45 ^ 1.4 + 0.4 * 45 * 10 ^ 0.62
        Dim q() As Double = JobTests.Values(lines, "ruralresults", "discharges")
        Assert.Equal(rural, q(0), 9)
        Assert.True(Double.IsNaN(q(3)))
        Assert.Equal({3.72, 5.28, 7.14}, JobTests.Values(lines, "ruralresults", "equivalentyears").Take(3).Select(Function(y) Math.Round(y, 9)))
        ' Both urban regions take the weighted rural flow; returns stay in order with the 500-year one last
        Dim urban As Double = 0.5 * rural * 1.2 ^ 1.8 + 0.5 * 0.5 * 10 ^ 0.21 * 20 ^ 0.17 * 5 ^ 2.04 * 7 ^ -0.32 * 28 ^ 0.15 * rural ^ 0.47
        Assert.Equal(urban, JobTests.Values(lines, "urbanresults", "discharges")(0), 9)
        Assert.Equal({2.0, 10, 100, 500}, JobTests.Values(lines, "urbanresults", "intervals"))
        Assert.Equal({2.0, 10, 100, 500}, JobTests.Values(lines, "ruralresults", "intervals"))
    End Sub
End Class
