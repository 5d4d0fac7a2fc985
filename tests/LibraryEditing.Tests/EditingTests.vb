Imports libStreamstatsDB
Imports Xunit

''' <summary>The calls that edit the equations database and read its stations, each run on a fresh
''' copy of the sample database; what they write is read back through the database opened anew.</summary>
Public Class EditingTests
    <Fact>
    Public Sub ParametersAreAddedEditedAndDeleted()
        Dim lFile As String = NewCopy()
        Dim lDB As nssDatabase = Open(lFile)
        ' GetLabelID accepts either a label's abbreviation or its full name.
        Assert.Equal(41, GetLabelID("PRECIP", lDB))
        Assert.Equal(41, GetLabelID("Mean Annual Precipitation", lDB))
        Dim lRegion As nssRegion = Region(lDB, "Coastal Plain")
        Dim lParm As New nssParameter With {.Region = lRegion}
        ' Coastal Plain's new PRECIP takes ParmID 106 and is stored with its full label name,
        ' minimum 30 and maximum 55.
        Assert.True(lParm.Add(lRegion, "PRECIP", "30", "55", "2"))
        Assert.Equal(106, lParm.ID)
        Assert.Equal({"106|2|41|Mean Annual Precipitation|30|55|2"}, Rows(lFile, "SELECT * FROM Parameters WHERE ParmID=106"))
        ' Edit relabels the parameter to CSL10_85 and sets the minimum to 2. The non-numeric "x"
        ' leaves the maximum at 55, as the read-back shows.
        lParm.Edit("Stream Slope 10 and 85 Percent Points", "2", "x", 3)
        lParm.Edit("NOSUCH", "9", "x", 3) 'a label missing from STATLABEL changes nothing
        ' The values are read through a newly opened database, so they come from the file.
        Dim lRead As atcUtility.atcCollection = Region(Open(lFile), "Coastal Plain").Parameters
        Assert.Equal({"DRNAREA", "CSL10_85"}, lRead.Keys.Cast(Of String))
        Assert.Equal(2, lRead(1).GetMin(False))
        Assert.Equal(55, lRead(1).GetMax(False))
        ' AddROIUserParm adds a label once. A second PRECIP and an unknown label are refused, and
        ' the stored row carries -1 and the flags 1 and 0.
        Assert.True(lParm.AddROIUserParm(lRegion, "PRECIP", "-1", True, False))
        Assert.False(lParm.AddROIUserParm(lRegion, "PRECIP", "1", False, False))
        Assert.False(lParm.AddROIUserParm(lRegion, "NOSUCH", "1", False, False))
        Assert.Equal({"2|41|-1|1|0"}, Rows(lFile, "SELECT * FROM ROIUserParms WHERE RegionID=2"))
        ' Delete gives True when it removed the row and False when there was none.
        Assert.True(lParm.Delete())
        Assert.False(lParm.Delete())
        Assert.Empty(Rows(lFile, "SELECT * FROM Parameters WHERE ParmID=106"))
    End Sub

    <Fact>
    Public Sub EquationsAndTheirMatricesAreAddedEditedAndDeleted()
        Dim lFile As String = NewCopy()
        Dim lDB As nssDatabase = Open(lFile)
        Dim lRegion As nssRegion = Region(lDB, "Coastal Plain")
        Dim lDepVar As New nssDepVar With {.DB = lDB, .Region = lRegion}
        ' Add returns the new ID, 26. The XiVector "1,log(DRNAREA)" gives two terms.
        lDepVar.ID = lDepVar.Add(True, lRegion, "PK5", "46", "", "", "3.5", "0.5", "1", "1.68", "0.037", "0.61",
                                 "80*DRNAREA^0.61", "1,log(DRNAREA)", "2", "x")
        Assert.Equal(26, lDepVar.ID)
        ' The matrix indexes from 1, so a 2×2 covariance sits in a (2, 2) array with row and
        ' column 0 empty.
        Dim lMatrix(2, 2) As String
        lMatrix(1, 1) = "0.004" : lMatrix(1, 2) = "-0.002" : lMatrix(2, 1) = "-0.002" : lMatrix(2, 2) = "0.0017"
        lDepVar.AddMatrix(lRegion, lDepVar.ID, lMatrix)
        Dim lRead As nssDepVar = Region(Open(lFile), "Coastal Plain").DepVarByName("PK5")
        ' XiVector reads back split on commas from index 0, so index 1 is the second term.
        Assert.Equal({"80*DRNAREA^0.61", "log(DRNAREA)"}, {lRead.Equation, lRead.XiVector(1)})
        Dim lReadMatrix(,) As String = lRead.PopulateMatrix
        ' Cast reads the array row by row, so the first three and every third after them are the
        ' unused cells.
        Assert.Equal({Nothing, Nothing, Nothing, Nothing, "0.004", "-0.002", Nothing, "-0.002", "0.0017"}, lReadMatrix.Cast(Of String))
        For Each lName As String In {"PK5", "NOSUCH"} 'a label missing from STATLABEL changes nothing
            ' Empty arguments leave the stored fields as they were, so 3.5, 0.5 and the rest
            ' survive from Add. Filled arguments replace their fields.
            lDepVar.Edit(lName, "44", "", "", "", "", "", "", "", "", "81*DRNAREA^0.6", "1,log(DRNAREA)", "", "75")
            Assert.Equal({"26|2|2|44|||3.5|0.5|1|1.68|0.037|0.61|81*DRNAREA^0.6|1,log(DRNAREA)|2|75"}, Rows(lFile, "SELECT * FROM DepVars WHERE DepVarID=26"))
        Next
        ' ClearOldMatrix gives True when it removed rows and False when none remained.
        Assert.True(lDepVar.ClearOldMatrix)
        Assert.False(lDepVar.ClearOldMatrix)
        Assert.Empty(Rows(lFile, "SELECT * FROM Covariance WHERE DepVarID=26"))
        lDepVar.AddMatrix(lRegion, lDepVar.ID, lMatrix)
        ' Delete removes the equation and its covariance rows. DepVars 5 and 1 keep their 4 and 9
        ' cells.
        lDepVar.Delete()
        Assert.Empty(Rows(lFile, "SELECT * FROM DepVars WHERE DepVarID=26"))
        Assert.Empty(Rows(lFile, "SELECT * FROM Covariance WHERE DepVarID=26"))
        Assert.Equal(4 + 9, Rows(lFile, "SELECT * FROM Covariance WHERE DepVarID IN (5, 1)").Length)
    End Sub

    <Fact>
    Public Sub SourcesAreAddedEditedAndDeletedAndTheReportNamesThem()
        Dim lFile As String = NewCopy()
        Dim lSource As New ssSource With {.DB = Open(lFile)}
        ' A new citation gets 6. An existing citation returns its ID, 2, and adds no row.
        Assert.Equal(6, lSource.Add("A new citation", "new.html"))
        Assert.Equal(2, lSource.Add("Sample peak-flow equations for Westland, made up for this database", ""))
        Assert.Equal({"6|A new citation|new.html"}, Rows(lFile, "SELECT * FROM DATASOURCE WHERE DataSourceID > 5"))
        lSource.ID = 1
        lSource.Edit("Edited Piedmont citation", "p.html")
        ' Sources are keyed by their numeric ID.
        Dim lRead As ssSource = Open(lFile).Sources.ItemByKey(1)
        Assert.Equal({"Edited Piedmont citation", "p.html"}, {lRead.Name, lRead.URL})
        Dim lProject As New nssProject
        lProject.LoadNSSdatabase(lFile)
        lProject.XML = "<NSSproject name=""E"" username="""" state=""01"" metric=""False""><NSSScenario name=""Two"" urban=""False"" area=""100"">" &
            "<NSSRegion name=""Piedmont"" DRNAREA=""60"" PRECIP=""45""/><NSSRegion name=""Coastal Plain"" DRNAREA=""40""/></NSSScenario></NSSproject>"
        ' The report names each region's source by its citation.
        Assert.Contains("Two - Piedmont (Edited Piedmont citation)", lProject.Report)
        lSource.ID = 6
        lSource.Delete()
        ' Deleting 6 leaves five sources.
        Assert.Equal(5, Open(lFile).Sources.Count)
    End Sub

    <Fact>
    Public Sub StateBasinsAreAddedRenamedAndListTheirStations()
        Dim lFile As String = NewCopy()
        Dim lDB As nssDatabase = Open(lFile)
        ' The basin starts with code 1. Add writes Lake Basin under the next free code, 3, and
        ' Edit still renames code 1.
        Dim lBasin As New ssStateBasin With {.DB = lDB, .State = lDB.State, .code = "1"}
        lBasin.Add("Lake Basin")
        lBasin.Edit("Upper North Basin")
        ' Rows come back in the order they were written, so the added basin comes last.
        Assert.Equal({"1|Upper North Basin|01", "2|South Basin|01", "5|Coastal Basin|01", "3|Lake Basin|01"},
                     Rows(lFile, "SELECT * FROM STATEBASIN WHERE StateCode='01'"))
        Assert.Equal({"01010000", "01030000"}, lBasin.Stations.Keys.Cast(Of String))
        Dim lStation As ssStation = lBasin.Stations(1)
        ' A station points back to the very basin object that lists it.
        Assert.Same(lBasin, lStation.Statebasin)
        Assert.Equal({"Cedar River at Carter", "Y", "Regulated by Carter dam", "1", "003", "0301", "Stream"},
                     {lStation.Name, lStation.IsRegulated, lStation.Remarks, lStation.StatebasinCode, lStation.CountyCode, lStation.MCDCode, lStation.StationType.Name})
        ' Latitude is a Single.
        Assert.Equal(40.6F, lStation.Latitude)
        ' Westland lists the border station in its basin 1 as well
        Dim lWest As nssDatabase = Open(lFile, "02")
        ' Opened with "02" for Westland, whose basin 1 lists the border station 01030000 as well
        ' as its own.
        Assert.Equal({"01030000", "02010000"}, New ssStateBasin With {.DB = lWest, .code = "1"}.Stations.Keys.Cast(Of String))
    End Sub

    <Fact>
    Public Sub CountiesHydrologicUnitsAndCivilDivisionsListTheStatesStations()
        Dim lDB As nssDatabase = Open(NewCopy())
        Dim lCounty As New ssCounty With {.DB = lDB, .State = lDB.State, .Code = "001"}
        Assert.Equal({"01010000", "01020000"}, lCounty.Stations.Keys.Cast(Of String))
        Dim lStation As ssStation = lCounty.Stations(1)
        ' A station points back to the county object that lists it.
        Assert.Same(lCounty, lStation.County)
        Assert.Equal({"USGS", "Birch Run at Bellton", "CSG", "02040102", "2", "1961-2015"},
                     {lStation.AgencyCode, lStation.Name, lStation.StationType.Code, lStation.HUCCode, lStation.StatebasinCode, lStation.Period})
        Dim lHUC As New ssHUC With {.DB = lDB, .Code = "02040101"}
        Assert.Equal({"01010000", "01030000"}, lHUC.Stations.Keys.Cast(Of String))
        Dim lMCD As New ssMCD With {.DB = lDB, .Code = "0301"}
        Assert.Equal({"01030000"}, lMCD.Stations.Keys.Cast(Of String))
        ' Stations of another state's list are not shown
        Assert.Empty(New ssCounty With {.DB = lDB, .Code = "005"}.Stations)
        Assert.Single(New ssCounty With {.DB = Open(NewCopy(), "02"), .Code = "005"}.Stations)
    End Sub

    <Fact>
    Public Sub StationsAreAddedEditedAndDeleted()
        Dim lFile As String = NewCopy()
        Dim lDB As nssDatabase = Open(lFile)
        Dim lValues(2, 1, 16) As String
        ' The code 1040000 is stored padded to 01040000, and the type name is stored as its code,
        ' CSG.
        Dim lNew() As String = {"1040000", "USGS", "Elm Brook at Easton", "Crest-stage gage", "N", "1990-2020", "At Easton", "",
                                "40.9", "-75.9", "EL", "01", "003", "02040103", "5", "N", "now"}
        For i As Integer = 0 To 16 : lValues(2, 1, i) = lNew(i) : Next
        Dim lStation As New ssStation With {.DB = lDB, .State = lDB.State}
        lStation.Add(lValues, 1)
        Assert.Equal({"01040000|Elm Brook at Easton|CSG|01|01|003|5|40.9"},
                     Rows(lFile, "SELECT StaID, StationName, StationTypeCode, DistrictCode, StateCode, CountyCode, StatebasinCode, Latitude FROM STATION WHERE Station_md > '2'"))
        Assert.Equal({"01040000|01|0|0"}, Rows(lFile, "SELECT * FROM StationState WHERE StaID='01040000'"))
        ' Edit writes the fields whose old and new values are both given
        lStation.ID = "01040000"
        Dim lEdit(2, 1, 16) As String
        lEdit(0, 1, 2) = "Elm Brook at Easton" : lEdit(2, 1, 2) = "Elm Brook near Easton"
        lEdit(0, 1, 12) = "003" : lEdit(2, 1, 12) = "01007"
        lEdit(0, 1, 14) = "5" : lEdit(2, 1, 14) = "2"
        lEdit(2, 1, 5) = "2000-2020"
        lStation.Edit(lEdit, 1)
        Dim lRead As ssStation = New ssCounty With {.DB = Open(lFile), .Code = "01007"}.Stations(0)
        Assert.Equal({"Elm Brook near Easton", "2", "1990-2020"}, {lRead.Name, lRead.StatebasinCode, lRead.Period})
        ' A station another state lists loses only this state's link; one no other state lists goes with its statistics
        lStation.ID = "01030000"
        lStation.Delete()
        Assert.Equal({"01030000|02|0|0"}, Rows(lFile, "SELECT * FROM StationState WHERE StaID='01030000'"))
        Assert.Single(Rows(lFile, "SELECT * FROM STATISTIC WHERE StaID='01030000'"))
        lStation.ID = "01020000"
        lStation.Delete()
        For Each lTable As String In {"STATION", "StationState", "STATISTIC"}
            Assert.Empty(Rows(lFile, "SELECT * FROM " & lTable & " WHERE StaID='01020000'"))
        Next
        Assert.NotEmpty(Rows(lFile, "SELECT * FROM STATION WHERE StaID='01030000'"))
    End Sub

    <Fact>
    Public Sub StationStatisticsAndThePreferredOne()
        Dim lStations As atcUtility.atcCollection = New ssCounty With {.DB = Open(NewCopy()), .Code = "001"}.Stations
        Dim lAlder As ssStation = lStations.ItemByKey("01010000")
        ' Each statistic key joins the label ID, value, source ID and preferred flag.
        Assert.Equal({"1_850_4_true", "1_830_5_false", "6_3900_4_true", "21_1.2_5_false", "40_12.5_4_true"}, lAlder.Statistics.Keys.Cast(Of String))
        ' Of Alder's two PK2 values, the preferred 850 is taken over 830.
        Dim lPK2 As ssStatistic = lAlder.GetPreferredStatistic("1")
        Assert.Equal({"PK2", "Peak-Flow Statistics", "ft3/s", "eastland-peaks.html", "1950-10-01"},
                     {lPK2.Abbrev, lPK2.StatType, lPK2.Units.Abbrev(False), lPK2.SourceURL, lPK2.StatStartDate})
        Assert.Equal({850, 45, 0.12, 700, 4}, {lPK2.Value, lPK2.YearsRec, lPK2.StdError, lPK2.LowerCI, lPK2.SourceID})
        Assert.StartsWith("Sample peak-flow statistics", lPK2.Source)
        ' One statistic not preferred is taken; of several none preferred, none is
        Assert.Equal(1.2, lAlder.GetPreferredStatistic("21").Value)
        Dim lBirch As ssStation = lStations.ItemByKey("01020000")
        Assert.Null(lBirch.GetPreferredStatistic("1"))
        Assert.Equal(980, lBirch.GetPreferredStatistic("3").Value)
        Assert.Null(lBirch.GetPreferredStatistic("6"))
        ' Source ID 0 gives no source text.
        Dim lUnknown As ssStatistic = lBirch.Statistics.ItemByKey("1_400_0_false")
        Assert.Equal({0, 400}, {lUnknown.SourceID, lUnknown.Value})
        Assert.Null(lUnknown.Source)
    End Sub
End Class
