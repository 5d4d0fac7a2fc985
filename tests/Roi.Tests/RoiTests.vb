Imports System.IO
Imports atcUtility
Imports libStreamstatsDB
Imports Xunit

''' <summary>Region-of-influence estimates through nssProject on the sample state Riverland
''' (NssRoiSample.sql, RL.rec.txt, RL.rho.txt). Expected values were worked out beforehand, outside
''' the repository, from the same data by the method stated in modROI.</summary>
Public Class RoiTests
    ''' <summary>
    ''' One rural scenario in region "Riverland ROI" with drainage area 25, precipitation 30 and a
    ''' latitude and longitude; state "30" is the state code whose ROI data the database loads for
    ''' it.
    ''' </summary>
    Private Const River As String = "<NSSproject name=""River"" username=""me"" state=""30"" metric=""False"">" &
        "<NSSScenario name=""ROI site"" urban=""False"" area=""25""><NSSRegion name=""Riverland ROI"" DRNAREA=""25"" PRECIP=""30"" LATITUDE=""45.1"" LONGITUDE=""-98.2""/>" &
        "</NSSScenario></NSSproject>"

    Private Shared Function Load(ByVal aXml As String) As nssProject
        ' Message boxes are suppressed before anything loads, so a load problem cannot stop the
        ' test on a dialog.
        ssMessageBox("SUPPRESSMESSAGES")
        Dim lProject As New nssProject
        lProject.LoadNSSdatabase(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NSSv6.mdb"))
        ' The database is loaded before XML is set, the same order Screens.Start uses.
        lProject.XML = aXml
        Return lProject
    End Function

    ''' <summary>Each value within a millionth of the expected one.</summary>
    Private Shared Sub Near(ByVal aExpected() As Double, ByVal aActual() As Double)
        ' The lengths are compared first, so a short result fails here rather than going out of
        ' range in the loop.
        Assert.Equal(aExpected.Length, aActual.Length)
        For i As Integer = 0 To aExpected.Length - 1
            ' The bounds are relative: for 238.069957 the accepted range is about 238.069719 to
            ' 238.070195.
            Assert.InRange(aActual(i), aExpected(i) * 0.999999, aExpected(i) * 1.000001)
        Next
    End Sub

    <Fact>
    Public Sub EstimateOfAnROIScenario()
        ' The project as the XML getter writes it
        Dim lScenario As nssScenario = Load(Load(River).XML).RuralScenarios(0)
        ' The project is written out and read back by the outer Load, and it must still mark the
        ' scenario as ROI.
        Assert.True(lScenario.ROI)
        Dim lReturns As atcCollection = lScenario.AllDepVars
        ' PK100 drops precipitation, whose coefficient comes out negative, and is fitted on area and climate factor
        Near({238.069957, 521.634188, 1305.607663}, lScenario.Discharges(lReturns))
        Near({7.889588, 9.107339, 21.733191}, lScenario.StdError(lReturns))
        Near({8.56536, 10.019884, 27.768081}, lScenario.StdErrorPlus())
        Near({15.26003, 15.248927, 16.101853}, lScenario.EquivalentYears(lReturns))
        ' PredInts is indexed (bound, statistic), with row 0 low and row 1 high, so (0,0) and
        ' (1,0) are PK2's 196 and 289, and (0,2) and (1,2) are PK100's 774 and 2201.
        Dim lIntervals(,) As Double = lScenario.PredInts(lReturns)
        Near({196.20499, 288.867804, 774.348563, 2201.348916}, {lIntervals(0, 0), lIntervals(1, 0), lIntervals(0, 2), lIntervals(1, 2)})
        Dim lText As String = lScenario.EstimateString
        Assert.Contains("Statistic       ft3/s       Low     High     (-%)    (+%)    Years", lText)
        Assert.Contains("PK2                238      196      289", lText)
        ' The table rounds to three significant figures, so 1305.6 prints as 1310 and 2201.3 as
        ' 2200; 22 and 28 are StdError 21.73 and StdErrorPlus 27.77 rounded.
        Assert.Contains("PK100             1310      774     2200     22      28", lText)
        ' Shown in metric units
        lScenario = Load(River.Replace("metric=""False""", "metric=""True""")).RuralScenarios(0)
        ' 0.028317 converts ft3/s to m3/s: 238.069957 × 0.028317 ≈ 6.741427, checked to six
        ' decimals.
        Assert.Equal(238.069957 * 0.028317, lScenario.Discharges(lScenario.AllDepVars)(0), 6)
        Assert.Equal(196.20499 * 0.028317, lScenario.PredInts(lScenario.AllDepVars)(0, 0), 6)
    End Sub

    <Theory>
    <InlineData(False, True, 0, "02 07 03 01 08 05 10")>
    <InlineData(True, True, 0, "02 07 08 03 01 05 09")>
    <InlineData(False, False, 0, "11 12 02 07 03 01 08")>
    <InlineData(False, True, 2, "02 07 03 01 05 10 04")>
    Public Sub StationSelection(ByVal aDistance As Boolean, ByVal aUseRegions As Boolean, ByVal aStatistic As Integer, ByVal aExpected As String)
        ' Station 06 lacks precipitation, 08 the PK100; 11 and 12 are of the other ROI region
        Dim lScenario As nssScenario = Load(River).RuralScenarios(0)
        Dim lROI As nssROI = lScenario.Project.State.ROIPeakData
        ' SimStations is how many stations are picked, and each expected list has seven.
        Assert.Equal(7, lROI.SimStations)
        lROI.Distance = aDistance
        lROI.UseRegions = aUseRegions
        Dim lIDs As New List(Of String)
        ' Between the first and fourth cases, statistic 2 drops 08 and adds 04, since 08 lacks
        ' PK100. Turning UseRegions off lets 11 and 12 lead the list, and turning Distance on
        ' moves 08 ahead of 03.
        For Each lStation As ssStation In SelectROIStations(lScenario, 0, lROI.FlowStats(aStatistic))
            ' IDs are compared by what follows their first six characters.
            lIDs.Add(lStation.ID.Substring(6))
        Next
        Assert.Equal(aExpected, String.Join(" ", lIDs))
    End Sub

    <Fact>
    Public Sub TooFewStationsForTheTermsGiveNoEstimate()
        Dim lScenario As nssScenario = Load(River).RuralScenarios(0)
        lScenario.Project.State.ROIPeakData.SimStations = 4 'as many as the terms
        Dim lQ() As Double = lScenario.Discharges(lScenario.AllDepVars)
        ' Only the first and third statistics are checked, along with the high bound of the first
        ' below.
        Assert.True(Double.IsNaN(lQ(0)) AndAlso Double.IsNaN(lQ(2)))
        Assert.True(Double.IsNaN(lScenario.PredInts(lScenario.AllDepVars)(1, 0)))
    End Sub

    <Fact>
    Public Sub MatrixFilesAreReadWhenTheirCountAndChecksumAgree()
        Dim lScenario As nssScenario = Load(River).RuralScenarios(0)
        Dim lMatrix As Object = lScenario.Matrix
        ' The matrix is 12 by 12 with zero-based bounds, and its checked off-diagonal entries
        ' match across the diagonal: (11,0) and (0,11) are both 20.
        Assert.Equal(11, UBound(lMatrix, 1))
        Assert.Equal(48S, lMatrix(3, 3))
        Assert.Equal(20S, lMatrix(11, 0))
        Assert.Equal(20S, lMatrix(0, 11))
        Assert.Equal(0.45F, lScenario.RHO(0, 1))
        ' A file whose checksum disagrees is reported, and its upper triangle left unset
        Dim lDir As String = NewTempDir()
        Dim lBytes() As Byte = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RL.rec.bin"))
        lBytes(lBytes.Length - 2) = 21 'last value 25 becomes 21
        File.WriteAllBytes(Path.Combine(lDir, "RL.rec.bin"), lBytes)
        ' The load is expected to read RL.rec.bin from the current directory, so the altered copy
        ' is used. Finally restores the directory even if Load throws, because the process is
        ' shared by later tests.
        Dim lWas As String = Directory.GetCurrentDirectory
        Try
            Directory.SetCurrentDirectory(lDir)
            lMatrix = Load(River).RuralScenarios(0).Matrix
        Finally
            Directory.SetCurrentDirectory(lWas)
        End Try
        ' The diagonal and lower triangle still come from the file, including the altered 21,
        ' while (0,1) stays Nothing.
        Assert.Equal(21S, lMatrix(11, 11))
        Assert.Equal(22S, lMatrix(1, 0))
        Assert.Null(lMatrix(0, 1))
    End Sub
End Class
