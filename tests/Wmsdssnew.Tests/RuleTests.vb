Imports Xunit

''' <summary>The rules the jobs rest on, called in dsslib itself.</summary>
Public Class RuleTests
    Private Shared Function CallDss(ByVal name As String, ByVal args() As Object) As Object
        Return Reflection.Assembly.Load("wmsdssnew").GetType("wmsdssnew.dsslib").GetMethod(name).Invoke(Nothing, args)
    End Function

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

    <Theory>
    <InlineData("1HOUR", "2000-01-01 00:00", "2000-01-01 23:00", 24, "2000-01-01 23:00")>
    <InlineData("15MIN", "2000-01-01 00:00", "2000-01-01 01:00", 5, "2000-01-01 01:00")>
    <InlineData("1MON", "2000-01-31 00:00", "2000-03-31 00:00", 3, "2000-03-29 00:00")>
    <InlineData("7HOUR", "2000-01-01 00:00", "2000-01-02 00:00", 0, Nothing)>
    Public Sub TimeStepsCoverTheWindow(ByVal e As String, ByVal start As String, ByVal finish As String, ByVal count As Integer, ByVal last As String)
        Dim args() As Object = {Date.Parse(start), Date.Parse(finish), e, 0, Nothing}
        CallDss("GetJulValues", args)
        Assert.Equal(count, args(3))
        If count > 0 Then
            Dim steps() As Double = args(4)
            Assert.Equal(Date.Parse(start), Date.FromOADate(steps(1)))
            Assert.Equal(Date.Parse(last), Date.FromOADate(steps(count)))
        End If
    End Sub

    <Theory>
    <InlineData("05JUN2000", "2400", True, "2000-06-06 00:00")>
    <InlineData("05JUN2000", "930", True, "2000-06-05 09:30")>
    <InlineData("05JUN2000", "13:00", True, "2000-06-05 13:00")>
    <InlineData("1990", "", True, "1990-01-01 00:00")>
    <InlineData("05JUN2000", "2500", False, "1899-12-30 00:00")>
    <InlineData("SOMEDAY", "0000", False, "1899-12-30 00:00")>
    Public Sub DssDateAndTimeConvert(ByVal d As String, ByVal t As String, ByVal ok As Boolean, ByVal expected As String)
        Dim args() As Object = {d, t, Nothing, Nothing}
        Assert.Equal(ok, CallDss("ConvDSSDateTimeToJulian", args))
        Assert.Equal(Date.Parse(expected), args(2))
    End Sub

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
End Class
