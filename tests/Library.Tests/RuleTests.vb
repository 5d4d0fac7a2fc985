Imports atcUtility
Imports libStreamstatsDB
Imports Xunit

''' <summary>The rules the estimates rest on: units, the equation parser, the keyed collection and the
''' flood envelope and 500-year extrapolation.</summary>
Public Class RuleTests
    <Fact>
    Public Sub UnitsConvertAndValuesKeepTheirStatesUnits()
        ' An empty Westland project, loaded only to reach its database and state.
        Dim lProject As nssProject = EstimateTests.Load("<NSSproject name=""x"" username="""" state=""02"" metric=""True""></NSSproject>")
        Dim lDB As nssDatabase = lProject.DB
        ' Convert takes a value, whether it is metric now and whether metric is wanted. 10 mi2 ×
        ' 2.589988 = 25.89988 km2, and 0.028317 m3/s is 1 ft3/s.
        Assert.Equal(25.89988, lDB.AreaUnits.Convert(10, False, True), 9)
        Assert.Equal(10, lDB.AreaUnits.Convert(25.89988, True, False), 9)
        Assert.Equal(7, lDB.FlowUnits.Convert(7, True, True))
        Assert.Equal(1, lDB.FlowUnits.Convert(0.028317, True, False), 9)
        Assert.Equal("ft3/s", lDB.FlowUnits.Abbrev(False))
        Assert.Equal("square kilometers", lDB.AreaUnits.Label(True))
        ' Westland is metric: a value entered in square miles is kept in square kilometers
        Dim lRegion As nssRegion = lProject.State.Regions.ItemByKey("Highlands")
        Dim lValue As New userParameter With {.Parameter = lRegion.Parameters(0)}
        ' SetValue(10, False) takes square miles, and the value is held in the state's units, so
        ' GetValue(True) returns square kilometers.
        lValue.SetValue(10, False)
        Assert.Equal(25.89988, lValue.GetValue(True), 9)
        ' The stored maximum, 2000 km2, read back in square miles.
        Assert.Equal(2000 / 2.589988, lRegion.Parameters(0).GetMax(False), 9)
        Assert.Equal("National Urban", lProject.NationalUrban.Name)
        ' National Urban keeps English units even within a metric state.
        Assert.False(lProject.NationalUrban.State.Metric)
    End Sub

    ''' <summary>
    ''' ^ binds tighter than unary minus and groups right to left (2^3^2 = 2^9). - and / group left
    ''' to right, log is base 10 and ln is natural. Variable names match whatever their case, so (13
    ''' − 9)^−0.5 × 5 = 2.5.
    ''' </summary>
    <Theory>
    <InlineData("2+3*4", 14)>
    <InlineData("10-4-3", 3)>
    <InlineData("8/4/2", 1)>
    <InlineData("-2^2", -4)>
    <InlineData("2^3^2", 512)>
    <InlineData("2^-1", 0.5)>
    <InlineData("(1+2)*3", 9)>
    <InlineData("1.5E2/3", 50)>
    <InlineData("log(1000)+ln(exp(2))", 5)>
    <InlineData("(13-BDF)^-0.5*RURAL_DIS", 2.5)>
    Public Sub ParserEvaluatesEquationForms(ByVal aExpression As String, ByVal aExpected As Double)
        Dim lParser As New clsMathParser
        Assert.True(lParser.StoreExpression(aExpression))
        lParser.Variable("BDF") = 9
        lParser.Variable("rural_dis") = 5
        Assert.Equal(aExpected, lParser.Eval, 12)
    End Sub

    <Fact>
    Public Sub ParserNumbersVariablesAndRefusesWhatItCannotRead()
        Dim lParser As New clsMathParser
        Assert.True(lParser.StoreExpression("0.28*DRNAREA^0.72*PRECIP^1.4/DRNAREA"))
        ' Variables are numbered from 1 in order of first appearance, and a repeated name is
        ' counted once. A variable can be read and set by its number.
        Assert.Equal(2, lParser.VarTop)
        Assert.Equal("DRNAREA", lParser(1))
        Assert.Equal("PRECIP", lParser(2))
        lParser.Variable(1) = 10
        lParser.Variable(2) = 45
        Assert.Equal(0.28 * 10 ^ 0.72 * 45 ^ 1.4 / 10, lParser.Eval, 9)
        ' Refused: empty text, an unclosed parenthesis, two numbers with no operator between them,
        ' an unknown function and a trailing operator.
        For Each lBad As String In {"", "2*(3", "2 3", "sqr(4)", "4*"}
            Assert.False(lParser.StoreExpression(lBad), lBad)
        Next
    End Sub

    <Fact>
    Public Sub CollectionKeepsOrderAndKeys()
        Dim c As New atcCollection
        c.Add("b", 2)
        c.Add("a", 1)
        c.Add(3)
        ' Insert puts the item at the given position and shifts the later ones, giving 2, 9, 1, 3.
        c.Insert(1, "x", 9)
        Assert.Equal({2, 9, 1, 3}, c.Cast(Of Integer))
        Assert.Equal("x", c.Keys(1))
        Assert.Equal(1, c.ItemByKey("a"))
        ' An unknown key gives Nothing, and a duplicate key throws.
        Assert.Null(c.ItemByKey("z"))
        Assert.Throws(Of ArgumentException)(Function() c.Add("a", 5))
        ' Increment adds to a key's value (1 + 4 = 5, as a Double). A missing key is added at the
        ' end, index 4, with value 1.
        c.Increment("a", 4)
        c.Increment("n")
        Assert.Equal(5.0, c.ItemByKey("a"))
        Assert.Equal(1.0, c(4))
        ' Removing index 0 shifts the rest down, leaving four items.
        c.RemoveAt(0)
        Assert.Equal(9, c(0))
        Assert.Equal(4, c.Count)
        ' A key of another type is found by its text
        c.Add(7, "seven")
        Assert.Equal("seven", c.ItemByKey(7L))
        Assert.Equal("seven", c.ItemByKey("7"))
    End Sub

    <Fact>
    Public Sub FloodEnvelopeAnd500YearExtrapolation()
        ' 23200 * 100^0.895 * (5 + 10)^-1.082
        Assert.Equal(23200 * 100 ^ 0.895 * 15 ^ -1.082, CrippenBueMaxFloodEnvelope(100, 1), 0)
        ' Region code 18 gives an envelope of 0.
        Assert.Equal(0, CrippenBueMaxFloodEnvelope(100, 18))
        ' A log-normal series, log Q = 2 + 0.3 z, extrapolates to its own 500-year value
        Dim t() As Double = {2, 10, 25, 100, 500}
        Dim q(4) As Double
        For i As Integer = 0 To 3
            q(i) = 10 ^ (2 + 0.3 * gausex(CSng(1 / t(i))))
        Next
        Assert.InRange(nss500(q, t) / 10 ^ (2 + 0.3 * gausex(0.002F)), 0.995, 1.005)
        ' With only 2- and 10-year flows, nss500 returns 0.
        Assert.Equal(0, nss500({100, 200}, {2, 10}))
    End Sub

    <Fact>
    Public Sub WeightXmlReplacesTheIntervalsHeldAndAWeightWithoutIntervalsTakesNewOnes()
        Dim lWeight As New nssWeight
        lWeight.XML = "<weight type=""1""><weightinterval year=""PK2"" gagedvalue=""250"" gagedyears=""10""/>" &
            "<weightinterval year=""PK10"" gagedvalue=""600"" gagedyears=""10""/><weightinterval year=""PK100"" gagedvalue=""1500"" gagedyears=""10""/></weight>"
        ' Setting the XML replaces the intervals held, so three become one, and "weightinterval"
        ' splits the text into two parts.
        lWeight.XML = "<weight type=""1""><weightinterval year=""PK500"" gagedvalue=""2500"" gagedyears=""12""/></weight>"
        Assert.Equal(2500, lWeight.GetGagedValue("PK500"))
        Assert.Equal(2, Split(lWeight.XML, "weightinterval").Length)
        lWeight.XML = "<weight type=""1""></weight>"
        ' A weight with no intervals takes new ones through SetGagedValue.
        lWeight.SetGagedValue("PK2", 250)
        lWeight.SetGagedValue("PK10", 600)
        Assert.Equal(600, lWeight.GetGagedValue("PK10"))
    End Sub
End Class
