Imports Xunit

''' <summary>The rules the jobs rest on, called in dsslib itself.</summary>
Public Class RuleTests
    ''' <summary>
    ''' Calls the public Shared method of that name on wmsdssnew.dsslib through reflection; ByRef
    ''' parameters are copied back into args, which is why the tests read their results from the
    ''' array after the call, and any exception comes back wrapped in TargetInvocationException.
    ''' </summary>
    Private Shared Function CallDss(ByVal name As String, ByVal args() As Object) As Object
        Return Reflection.Assembly.Load("wmsdssnew").GetType("wmsdssnew.dsslib").GetMethod(name).Invoke(Nothing, args)
    End Function

    ''' <summary>
    ''' Case and surrounding spaces are ignored (" 1hour " gives "h"), while an interval outside the
    ''' table, such as 7HOUR, gives an empty code and a count of 0.
    ''' </summary>
    <Theory>
    <InlineData("15MIN", "n", 15.0)>
    <InlineData(" 1hour ", "h", 1.0)>
    <InlineData("1WEEK", "ww", 1.0)>
    <InlineData("1MON", "m", 1.0)>
    <InlineData("1YEAR", "yyyy", 1.0)>
    <InlineData("7HOUR", "", 0.0)>
    Public Sub IntervalMapsToDateAddCode(ByVal e As String, ByVal code As String, ByVal n As Double)
        Dim args() As Object = {e, Nothing, Nothing}
        CallDss("GetDateAddData", args)
        Assert.Equal(code, args(1))
        Assert.Equal(n, args(2))
    End Sub

    ''' <summary>
    ''' The step array is read from index 1, so steps(1) is the start and steps(count) the last;
    ''' 1HOUR from 00:00 to 23:00 counts both ends, giving 24, and 15MIN over one hour gives 5. 1MON
    ''' from 31 January ends at 29 March because each step follows the previous one: 31JAN, 29FEB,
    ''' 29MAR.
    ''' </summary>
    <Theory>
    <InlineData("1HOUR", "2000-01-01 00:00", "2000-01-01 23:00", 24, "2000-01-01 23:00")>
    <InlineData("15MIN", "2000-01-01 00:00", "2000-01-01 01:00", 5, "2000-01-01 01:00")>
    <InlineData("1MON", "2000-01-31 00:00", "2000-03-31 00:00", 3, "2000-03-29 00:00")>
    <InlineData("7HOUR", "2000-01-01 00:00", "2000-01-02 00:00", 0, Nothing)>
    Public Sub TimeStepsCoverTheWindow(ByVal e As String, ByVal start As String, ByVal finish As String, ByVal count As Integer, ByVal last As String)
        ' Slots: start, end, interval, step count (out) and step array (out).
        Dim args() As Object = {Date.Parse(start), Date.Parse(finish), e, 0, Nothing}
        CallDss("GetJulValues", args)
        Assert.Equal(count, args(3))
        If count > 0 Then
            Dim steps() As Double = args(4)
            Assert.Equal(Date.Parse(start), Date.FromOADate(steps(1)))
            Assert.Equal(Date.Parse(last), Date.FromOADate(steps(count)))
        End If
    End Sub

    ''' <summary>
    ''' "2400" becomes midnight of the next day, "930" and "13:00" are both accepted, and a year
    ''' alone gives 1 January. A failure returns False and leaves the date at the OLE automation
    ''' zero date.
    ''' </summary>
    <Theory>
    <InlineData("05JUN2000", "2400", True, "2000-06-06 00:00")>
    <InlineData("05JUN2000", "930", True, "2000-06-05 09:30")>
    <InlineData("05JUN1850", "930", True, "1850-06-05 09:30")>
    <InlineData("05JUN2000", "13:00", True, "2000-06-05 13:00")>
    <InlineData("1990", "", True, "1990-01-01 00:00")>
    <InlineData("05JUN2000", "2500", False, "1899-12-30 00:00")>
    <InlineData("SOMEDAY", "0000", False, "1899-12-30 00:00")>
    Public Sub DssDateAndTimeConvert(ByVal d As String, ByVal t As String, ByVal ok As Boolean, ByVal expected As String)
        Dim args() As Object = {d, t, Nothing, Nothing}
        Assert.Equal(ok, CallDss("ConvDSSDateTimeToJulian", args))
        Assert.Equal(Date.Parse(expected), args(2))
    End Sub

    ''' <summary>
    ''' Labels match in either case, an empty part returns "" with code 0, a label outside A to F
    ''' returns -1, and a path with too few parts returns -2; on failure the part stays Nothing.
    ''' </summary>
    <Theory>
    <InlineData("/A/B/C/D/1HOUR/F/", "E", 0, "1HOUR")>
    <InlineData("/A/B/C/D/1HOUR/F/", "f", 0, "F")>
    <InlineData("/A//C/D/E/F/", "B", 0, "")>
    <InlineData("/A/B/C/D/1HOUR/F/", "G", -1, Nothing)>
    <InlineData("/A/B/", "E", -2, Nothing)>
    Public Sub PathPartIsTheTextBeforeItsSlash(ByVal p As String, ByVal label As String, ByVal rc As Short, ByVal part As String)
        Dim args() As Object = {p, label, Nothing}
        Assert.Equal(rc, CallDss("ExtractPathPart", args))
        Assert.Equal(part, args(2))
    End Sub

    ''' <summary>
    ''' Date and time are updated in place. 31JAN plus 1MON clamps to 29FEB in a leap year. End of
    ''' day keeps the 2400 form: 2300 plus 1HOUR gives 2400 on the same day, and 2400 plus 1HOUR
    ''' gives 0100 on the next day.
    ''' </summary>
    <Theory>
    <InlineData("15JAN2000", "1200", 1, "1MON", "15FEB2000", "1200")>
    <InlineData("31JAN2000", "1200", 1, "1MON", "29FEB2000", "1200")>
    <InlineData("31JAN2000", "2400", 2, "1MON", "31MAR2000", "2400")>
    <InlineData("31DEC1985", "2400", 2, "1YEAR", "31DEC1987", "2400")>
    <InlineData("05JUN2000", "2400", 1, "1HOUR", "06JUN2000", "0100")>
    <InlineData("05JUN2000", "2300", 1, "1HOUR", "05JUN2000", "2400")>
    <InlineData("05JUN2000", "0100", 3, "1HOUR", "05JUN2000", "0400")>
    <InlineData("05JUN1850", "2300", 1, "1HOUR", "05JUN1850", "2400")>
    Public Sub DssTimeAddsIntervals(ByVal d As String, ByVal t As String, ByVal n As Integer, ByVal e As String, ByVal newDate As String, ByVal newTime As String)
        Dim args() As Object = {d, t, n, e}
        CallDss("AddDSSTime", args)
        Assert.Equal({newDate, newTime}, {args(0), args(1)})
        ' DSStoDateTime also reads 2400 as midnight of the following day.
        Assert.Equal(Date.Parse("1990-01-02"), CDate(CallDss("DSStoDateTime", {"01JAN1990", "2400"})))
    End Sub

    ''' <summary>
    ''' When the code is "UND", the number decides the description: 200 maps to paired data, and 0
    ''' stays undefined.
    ''' </summary>
    <Fact>
    Public Sub DataTypeIsDescribedByCodeOrNumber()
        Assert.Equal("Regular-Interval Time Series Data", CallDss("DataTypeDescription", {0, "RTS"}))
        Assert.Equal("Paired Data", CallDss("DataTypeDescription", {200, "UND"}))
        Assert.Equal("Undefined", CallDss("DataTypeDescription", {0, "UND"}))
    End Sub

    ''' <summary>
    ''' A catalog holding only a header line raises "Bad Catalog File". Rewriting the file
    ''' afterwards is the test's check that the catalog was not left open.
    ''' </summary>
    <Fact>
    Public Sub ShortCatalogRaisesAndLeavesTheFileClosed()
        Dim cat As String = IO.Path.Combine(NewTempDir(), "a.dsc")
        IO.File.WriteAllText(cat, "Catalog" & vbCrLf)
        Assert.Equal("Bad Catalog File", Assert.Throws(Of Reflection.TargetInvocationException)(Sub() CallDss("PathnamesInCat", {cat, 0, Nothing})).InnerException.Message)
        IO.File.WriteAllText(cat, "")
    End Sub
End Class
