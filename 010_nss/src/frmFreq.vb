Imports ZedGraph
Imports atcGraph.modGraph

''' <summary>Flood-frequency plot: discharge against recurrence interval of every scenario that is not low flow.
''' Intervals are placed on a probability scale, at the standard normal deviate of their exceedance
''' probability (1 / interval), and marked with the intervals of all these scenarios.</summary>
Public Class frmFreq

    ''' <summary>
    ''' The colors are taken in turn by curve count, so a seventh curve (lCurves = 6) takes 6 Mod 6
    ''' = 0 and is blue again.
    ''' </summary>
    Private Shared ReadOnly CurveColors() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Red, _
        System.Drawing.Color.Green, System.Drawing.Color.DarkOrange, System.Drawing.Color.Purple, System.Drawing.Color.Brown}

    ''' <summary>Formats a graph for the flood-frequency and hydrograph plots. The axes keep the limits
    ''' the callers give them (modGraph.Scalit) rather than scaling themselves.</summary>
    Public Sub InitGraph(ByVal zgc As ZedGraphControl)
        Dim lPane As GraphPane = zgc.MasterPane.PaneList(0)
        With lPane
            .CurveList.Clear()
            .GraphObjList.Clear()
            .Title.IsVisible = False
            .Border.IsVisible = False
            .Fill = New Fill(System.Drawing.Color.White)
            .Chart.Fill = New Fill(System.Drawing.Color.White)
            .Legend.Position = LegendPos.InsideTopLeft
            .Legend.FontSpec.Size = 11
            For Each lAxis As Axis In New Axis() {.XAxis, .YAxis}
                lAxis.Title.FontSpec.Size = 12
                lAxis.Title.FontSpec.IsBold = False
                lAxis.Scale.FontSpec.Size = 11
                lAxis.MajorGrid.IsVisible = True
                lAxis.MajorGrid.Color = System.Drawing.Color.LightGray
                lAxis.MajorTic.IsOpposite = False
                lAxis.MinorTic.IsOpposite = False
                ' With automatic limits off, AxisChange keeps whatever Min and Max the caller has
                ' set on each axis.
                lAxis.Scale.MinAuto = False
                lAxis.Scale.MaxAuto = False
            Next
        End With
        ' Shows the values of the point under the mouse pointer.
        zgc.IsShowPointValues = True
    End Sub

    Private Sub frmFreq_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim lPane As GraphPane = zgcFreq.MasterPane.PaneList(0)
        ' lCurves picks each curve's color. lMin and lMax gather the range of the plotted
        ' discharges, and the first kept point replaces both starting values.
        Dim lCurves As Integer = 0
        Dim lMin As Double = Double.MaxValue
        Dim lMax As Double = 0

        InitGraph(zgcFreq)
        ' Rural scenarios come before urban ones, so they are given colors first. Cast(Of Object)
        ' is what lets the two collections be joined with Concat.
        For Each lScenario As libStreamstatsDB.nssScenario In Project.RuralScenarios.Cast(Of Object).Concat(Project.UrbanScenarios.Cast(Of Object))
            If Not lScenario.LowFlow Then
                Dim lReturns As atcUtility.atcCollection = lScenario.AllDepVars
                Dim lIntervals() As Double = lScenario.Intervals(lReturns)
                Dim lDischarges() As Double = lScenario.WeightedDischarges(lReturns)
                Dim lPoints As New PointPairList
                For i As Integer = 0 To lIntervals.Length - 1
                    ' An interval of 1 or less gives an exceedance probability of 1 or more, and a
                    ' discharge of 0 or less has no place on the log axis. Such points are left
                    ' out; for example, an interval of 100 is kept and plotted at the deviate of
                    ' 0.01.
                    If lIntervals(i) > 1 AndAlso lDischarges(i) > 0 Then
                        lPoints.Add(gausex(CSng(1 / lIntervals(i))), lDischarges(i))
                        lMin = Math.Min(lMin, lDischarges(i))
                        lMax = Math.Max(lMax, lDischarges(i))
                    End If
                Next
                ' A curve is added even when none of its points passed, so it still takes the next
                ' color in turn.
                Dim lCurve As LineItem = lPane.AddCurve(lScenario.Name, lPoints, CurveColors(lCurves Mod CurveColors.Length), SymbolType.Circle)
                lCurve.Line.Width = 2
                lCurves += 1
            End If
        Next

        Dim nAllInt As Integer
        Dim allint() As Single = Nothing
        ' nAllInt and allint are filled by AllIntervals. The X range then runs 0.25 beyond the
        ' deviates of its first and last entries.
        AllIntervals(nAllInt, allint)
        With lPane
            .YAxis.Type = AxisType.Log
            .YAxis.Scale.IsUseTenPower = False
            .YAxis.Scale.Format = "#,##0.###"
            .YAxis.Title.Text = "Discharge, in " & Project.DB.FlowUnits.Label(Project.Metric)
            ' If no point was plotted, lMax stays 0, Scalit is not called, and the Y limits stay
            ' as they were.
            If lMax > 0 Then Scalit(lMin, lMax, True, .YAxis.Scale.Min, .YAxis.Scale.Max)
            .XAxis.Type = AxisType.Linear
            .XAxis.Title.Text = "Recurrence interval, in years"
            ' The probability scale has no even steps: its own labels and grid give way to one line
            ' and label per interval.
            .XAxis.MajorGrid.IsVisible = False
            .XAxis.MajorTic.IsAllTics = False
            .XAxis.MinorTic.IsAllTics = False
            ' NoLabel gives a blank for every scale label.
            AddHandler .XAxis.ScaleFormatEvent, AddressOf NoLabel
            If nAllInt > 0 Then
                .XAxis.Scale.Min = gausex(CSng(1 / allint(0))) - 0.25
                .XAxis.Scale.Max = gausex(CSng(1 / allint(nAllInt - 1))) + 0.25
            End If
            For i As Integer = 0 To nAllInt - 1
                ' This uses the same rule as for curve points: an interval of 1 or less has no
                ' deviate to mark.
                If allint(i) > 1 Then
                    Dim lX As Double = gausex(CSng(1 / allint(i)))
                    Dim lLine As New LineObj(System.Drawing.Color.LightGray, lX, 0, lX, 1)
                    ' X is in scale units and Y is a fraction of the chart height from the top, so
                    ' 0 to 1 spans the full chart. A label at 1.01, aligned at its top, sits just
                    ' below the axis.
                    lLine.Location.CoordinateFrame = CoordType.XScaleYChartFraction
                    lLine.IsClippedToChartRect = True
                    lLine.ZOrder = ZOrder.E_BehindCurves
                    .GraphObjList.Add(lLine)
                    Dim lLabel As New TextObj(CStr(allint(i)), lX, 1.01, CoordType.XScaleYChartFraction, AlignH.Center, AlignV.Top)
                    lLabel.FontSpec.Size = 11
                    lLabel.FontSpec.Border.IsVisible = False
                    lLabel.FontSpec.Fill.IsVisible = False
                    .GraphObjList.Add(lLabel)
                End If
            Next
        End With
        ' AxisChange is needed to lay out the pane again after the axis changes above, before
        ' Invalidate redraws it.
        zgcFreq.AxisChange()
        zgcFreq.Invalidate()
    End Sub

    ''' <summary>Keeps the room of the scale labels below the axis for the interval labels.</summary>
    Private Function NoLabel(ByVal pane As GraphPane, ByVal axis As Axis, ByVal val As Double, ByVal index As Integer) As String
        Return " "
    End Function
End Class
