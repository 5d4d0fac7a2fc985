' Reads values from DAO recordsets, routes user messages through a switch that can silence them,
' and computes flood statistics. nss500 drives the statistics chain: it turns recurrence intervals
' into normal deviates with gausex and fits log flow on them with slreg2. It then condenses the
' fit's curvature into one value with hartrg, reshapes every deviate through wilfrt (which takes
' interpolated table coefficients from wilfrs), refits a line with slreg and evaluates it at
' exceedance 0.002. State is shared across calls: mSuppressMessage is switched by special
' ssMessageBox prompts, and CrippenBueMaxFloodEnvelope and wilfrs keep Static coefficient tables
' between calls.
Option Strict Off
Option Explicit On

Imports MapWinUtility
Imports atcUtility

Public Module modNSSLib

    '********************************************************************
    '                                         National Streamflow Statistics
    '                                             StreamStats Project
    '*********************************************************************

    Private mSuppressMessage As Boolean = False

    ''' <summary>
    ''' Designed to pair with FieldIndex, whose -1 for a missing field skips the read entirely.
    ''' Returns True only when the field exists and is not DBNull, and only then is the caller's
    ''' ByRef variable overwritten. Any exception, such as an index past the field count, is
    ''' swallowed and gives False with aSetMe unchanged.
    ''' </summary>
    Public Function ValueFromField(ByVal aStationRecordset As DAO.Recordset, _
                                   ByRef aSetMe As Object, _
                                   ByVal aFieldIndex As Integer) As Boolean
        ValueFromField = False
        If aFieldIndex > -1 Then
            Try
                If Not IsDBNull(aStationRecordset.Fields(aFieldIndex).Value) Then
                    aSetMe = (aStationRecordset.Fields(aFieldIndex).Value)
                    ValueFromField = True
                End If
            Catch
            End Try
        End If
    End Function
    ''' <summary>
    ''' Names are tried in the order given and the first name that matches any field wins. For
    ''' example, FieldIndex(rs, "DA", "DrainageArea") on fields (ID, DrainageArea) returns 1. Fields
    ''' are scanned from last to first, so a duplicated name yields its highest index. An empty name
    ''' list, or no match, returns -1. An exception while scanning is swallowed and the next name is
    ''' tried.
    ''' </summary>
    Public Function FieldIndex(ByVal aStationRecordset As DAO.Recordset, ByVal ParamArray aFieldNames() As String) As Integer
        FieldIndex = -1
        For Each lFieldName As String In aFieldNames
            Try
                For lFieldIndex As Integer = aStationRecordset.Fields.Count - 1 To 0 Step -1
                    If aStationRecordset.Fields(lFieldIndex).Name = lFieldName Then
                        Return lFieldIndex
                    End If
                Next
            Catch
            End Try
        Next
    End Function
    ''' <summary>
    ''' Writes two debug lines, one of field names and one of values, in the same column order, so
    ''' column k of one line pairs with column k of the other. Each line ends with a trailing tab.
    ''' </summary>
    Public Sub RecordValues(ByVal aRecordSet As DAO.Recordset)
        Dim lNames As String = ""
        Dim lValues As String = ""
        For Each lField As DAO.Field In aRecordSet.Fields
            lNames &= lField.Name & vbTab
            lValues &= lField.Value & vbTab
        Next
        Logger.Dbg(lNames)
        Logger.Dbg(lValues)
    End Sub

    ''' <summary>
    ''' Every prompt is logged both before and after handling, the second time with the result code.
    ''' The three control words are matched after UCase, so they are case-insensitive. They never
    ''' show a box and return Ok; "LOGMESSAGES" only logs. While suppressed, the function returns Ok
    ''' even when Buttons asks Yes/No, so callers that test for Yes take the other branch.
    ''' </summary>
    Public Function ssMessageBox(ByRef Prompt As String, Optional ByRef Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByRef Title As String = "NSS") As MsgBoxResult
        Logger.Dbg(Prompt)
        ssMessageBox = MsgBoxResult.Ok
        Select Case UCase(Prompt)
            Case "SUPPRESSMESSAGES" : mSuppressMessage = True
            Case "ENABLEMESSAGES" : mSuppressMessage = False
            Case "LOGMESSAGES"
            Case Else
                If mSuppressMessage Then
                    Logger.Dbg("Suppressed message: " & Prompt)
                    ssMessageBox = MsgBoxResult.Ok
                Else
                    ssMessageBox = MsgBox(Prompt, Buttons, Title)
                End If
        End Select
        Logger.Dbg(Prompt, CStr(ssMessageBox))
    End Function


    '***************************************************** CRIPPEN&BUE FORMULAS *************

    '**********************************************************************************
    '*
    '*  This function calculates the Crippen & Bue maximum flood envelope
    '*  for a drainage area in one of the 17 flood regions:
    '*      Q = cbx * area ^ cby * (5 + area ^ 0.5) ^ cbk
    '*  The equation is based on the square-root transform of drainage area
    '*  including an offset of 5.
    '*  Returns 0 for a flood region outside 1 to 17.
    '*
    '**********************************************************************************
    Public Function CrippenBueMaxFloodEnvelope(ByVal drainage_area As Double, _
                                                ByVal flood_region As Integer) _
                    As Double
        ' The arrays are indexed by flood region 1 to 17, and element 0 is never set. Being
        ' Static, they keep their values between calls.
        Static cbk(17) As Single
        Static cbx(17) As Single
        Static cby(17) As Single
        Dim aprime As Double

        ' Static arrays start at zero, so cbx(1) not yet equal to its coefficient means the tables
        ' are empty. 23200 is exact in Single, so the test succeeds reliably once the tables are
        ' filled.
        If cbx(1) <> 23200.0# Then
            cbx(1) = 23200.0#
            cbx(2) = 28000.0#
            cbx(3) = 54400.0#
            cbx(4) = 42600.0#
            cbx(5) = 121000.0#
            cbx(6) = 70500.0#
            cbx(7) = 49100.0#
            cbx(8) = 43800.0#
            cbx(9) = 75000.0#
            cbx(10) = 62500.0#
            cbx(11) = 40800.0#
            cbx(12) = 89900.0#
            cbx(13) = 64500.0#
            cbx(14) = 10000.0#
            cbx(15) = 116000.0#
            cbx(16) = 98900.0#
            cbx(17) = 80500.0#

            cby(1) = 0.895
            cby(2) = 0.77
            cby(3) = 0.924
            cby(4) = 0.938
            cby(5) = 0.838
            cby(6) = 0.937
            cby(7) = 0.883
            cby(8) = 0.954
            cby(9) = 0.849
            cby(10) = 1.116
            cby(11) = 0.919
            cby(12) = 0.935
            cby(13) = 0.873
            cby(14) = 0.71
            cby(15) = 1.059
            cby(16) = 1.029
            cby(17) = 1.024

            cbk(1) = -1.082
            cbk(2) = -0.897
            cbk(3) = -1.373
            cbk(4) = -1.327
            cbk(5) = -1.354
            cbk(6) = -1.297
            cbk(7) = -1.352
            cbk(8) = -1.357
            cbk(9) = -1.368
            cbk(10) = -1.371
            cbk(11) = -1.352
            cbk(12) = -1.304
            cbk(13) = -1.338
            cbk(14) = -0.844
            cbk(15) = -1.572
            cbk(16) = -1.341
            cbk(17) = -1.461
        End If

        ' For a region outside 1 to 17 nothing is assigned, and the Double result stays 0. Worked
        ' case: region 1 with area 100 gives aprime = 5 + 10 = 15, and Q = 23200 * 100^0.895 *
        ' 15^-1.082, about 23200 * 61.66 * 0.0534, or roughly 76,000. A negative area gives NaN
        ' from the square root.
        If (flood_region >= 1) And (flood_region <= 17) Then
            aprime = 5.0# + drainage_area ^ 0.5
            CrippenBueMaxFloodEnvelope = cbx(flood_region) * drainage_area ^ cby(flood_region) * aprime ^ cbk(flood_region)
        End If

    End Function

    '*****************************************************************************************************
    '*                                                                                                   *
    '*         FUNCTION: nss500                                                                          *
    '*         Input:                                                                                    *
    '*                                   Q - array of Qmax values for regression station,                *
    '*                                   t - array of Recurrence Interval Times,                         *
    '*                                       corresponding to Qmax values in Q                           *
    '*         Outputs: function result in nss500.                                                       *
    '*                   Q(500) estimate of our regression equation                                      *
    '*                                                                                                   *
    '*****************************************************************************************************
    Public Function nss500(ByRef Q() As Double, ByRef t() As Double) As Double
        ' Assigning Nothing to a Double gives 0, which is what callers receive when there are too
        ' few points.
        nss500 = Nothing
        ' nt is the upper bound, so the loops read pairs 0 through nt-1 and the element at UBound
        ' is not read. With two or fewer elements the function returns 0.
        Dim nt As Integer = UBound(Q) : If nt <= 1 Then Exit Function

        Dim intercept As Single = 0
        Dim slope As Single = 0
        Dim quadratic As Single = 0
        Dim errflg As Integer
        Dim y As Single() = New Single(nt - 1) {}
        Dim ProbVals As Single()
        Dim zVals As Single()
        Dim ProbTime As Single

        ReDim ProbVals(nt - 1)
        ReDim zVals(nt - 1)

        ' Each recurrence interval becomes an exceedance probability 1/t and then a normal
        ' deviate. For example, t = 100 gives p = 0.01 and gausex about 2.327. A t of 1 or less
        ' gives p >= 1, which gausex maps to -10.
        For i As Short = 0 To nt - 1
            y(i) = System.Math.Log10(Q(i))
            ProbTime = 1 / t(i)
            ProbVals(i) = gausex(ProbTime)
        Next

        ' Log10 of a zero flow is negative infinity. Only the first position is replaced, by the
        ' log of the second flow, so the fit receives a finite value there.
        If Q(0) = 0 Then y(0) = CSng(System.Math.Log10(Q(1)))

        ' Quadratic fit of log flow on the normal deviate. intercept is the fitted log flow at
        ' deviate 0, the exceedance 0.5 point.
        slreg2(y, ProbVals, nt, intercept, slope, quadratic)
        ' The fitted curve is evaluated at deviate 0 (p 0.5), at gausex(0.1), about 1.28, and at
        ' gausex(0.01), about 2.33. With no curvature (quadratic 0) the ratio passed to hartrg is
        ' (2.33 - 1.28) / 1.28, about 0.815. hartrg maps that to about 0.005, close to the zero
        ' skew of a straight line.
        Dim z0 As Single = intercept
        Dim zeta As Double = gausex(0.1F)
        Dim z1 As Single = CSng(intercept + zeta * (slope + zeta * quadratic))
        zeta = gausex(0.01F)
        Dim z499 As Single = CSng(intercept + zeta * (slope + zeta * quadratic))

        Dim zH As Single
        ' When the fitted rise from p 0.5 to p 0.1 is nearly zero, the ratio cannot be formed. zH
        ' = 0 then makes wilfrt return every deviate unchanged, because its magnitude falls below
        ' 0.0003.
        If Math.Abs(z1 - z0) < 0.0000001 Then
            ssMessageBox("Division by zero in estimating 500-year flow value")
            zH = 0
        Else
            zH = hartrg((z499 - z1) / (z1 - z0))
        End If

        Dim GaussianP As Single
        ' Every deviate is reshaped with the same zH, so the following linear fit runs on a
        ' skew-adjusted scale. errflg is overwritten on each call.
        For i As Short = 0 To nt - 1
            zVals(i) = wilfrt(zH, ProbVals(i), errflg)
        Next

        ' A straight line now replaces the earlier quadratic. Setting quadratic to 0 makes the
        ' evaluation below reduce to intercept + xx * slope.
        slreg(y, zVals, nt, intercept, slope)

        quadratic = 0
        ' An exceedance of 0.002 is 1/500, with a deviate of about 2.88. That deviate goes through
        ' the same wilfrt reshaping as the data before the line is evaluated, and the result is
        ' raised back from log10 to a flow.
        GaussianP = gausex(0.002F)
        Dim xx As Double = wilfrt(zH, GaussianP, errflg)
        Dim zprob As Single = CSng(intercept + xx * (slope + xx * quadratic))
        nss500 = 10 ^ zprob
    End Function

    'Calculates regression constants.
    '       y() = dependent  variable (array)
    '       x() = independent variable (array)
    '       n = number of data pairs
    '       B0, B1, = regression coefficients.

    Private Sub slreg(ByRef y() As Single, ByRef x() As Single, _
                      ByRef n As Integer, ByRef B0 As Single, ByRef B1 As Single)
        Dim i As Integer
        Dim yave As Single = 0
        Dim xave As Single = 0
        Dim sumxy As Single = 0
        Dim sumx2 As Single = 0
        Dim varx As Single

        ' Accumulates the means of x, y, x*y and x^2, then takes slope = covariance / variance and
        ' intercept = mean y - slope * mean x. Example: x = (0,1,2) and y = (1,3,5) give varx =
        ' 0.667 and B1 = (4.333 - 3) / 0.667 = 2, with B0 = 1. When all x are equal, varx is 0,
        ' the slope stays 0 and B0 is the mean of y. An n of 0 divides by zero.
        For i = 0 To n - 1
            yave = yave + y(i)
            xave = xave + x(i)
            sumxy = sumxy + x(i) * y(i)
            sumx2 = sumx2 + x(i) ^ 2
        Next
        yave = yave / n
        xave = xave / n
        sumxy = sumxy / n
        sumx2 = sumx2 / n
        varx = sumx2 - xave ^ 2

        B1 = 0.0#

        If varx > 0.0# Then B1 = (sumxy - xave * yave) / varx
        B0 = yave - B1 * xave


    End Sub

    '********************************************************************************
    '  Performs regression for a data set of pairs (x,y). Calculates best-
    '  fit parameters B0, B1, and b2 of y = B0 + B1*x + b2*x^2. Parameter B0 is a
    '  constant. Parameter B1 is the first derivative at x = 0. Parameter b2 is
    '  one-half the second derivative.
    '  Data used: y() = dependent  variable (array)
    '             x() = independent variable (array)
    '                 n = number of data pairs
    '             B0, B1, b2 = regression parameters explained above
    '
    '********************************************************************************
    Private Sub slreg2(ByRef y() As Single, ByRef x() As Single, _
                       ByRef n As Integer, ByRef B0 As Single, ByRef B1 As Single, ByRef b2 As Single)
        Dim i As Integer
        Dim b As Single
        Dim c As Single
        Dim Sum1 As Double
        Dim Sum2 As Double
        Dim Sum3 As Double
        Dim sum4 As Double
        Dim Sum5 As Double
        Dim z0 As Single
        Dim z1 As Single
        Dim msex As Double
        Sum1 = 0.0#
        Sum2 = 0.0#
        Sum3 = 0.0#
        sum4 = 0.0#
        Sum5 = 0.0#
        z0 = 0.0#
        z1 = 0.0#

        'Find means.

        For i = 0 To n - 1
            z0 = z0 + x(i)
            z1 = z1 + y(i)
        Next i
        z0 = z0 / n
        z1 = z1 / n

        'Get deviations about mean.
        For i = 0 To n - 1
            b = x(i) - z0
            c = y(i) - z1
            Sum1 = Sum1 + b ^ 2
            Sum2 = Sum2 + b ^ 3
            Sum3 = Sum3 + b ^ 4
            sum4 = sum4 + b * c
            Sum5 = Sum5 + c * b ^ 2
        Next i
        ' msex is the spread of the squared deviations about their own mean, which is needed so
        ' that the centred square term does not overlap the constant.
        msex = Sum3 - Sum1 ^ 2 / n

        'Get regression "constants."

        b2 = (Sum5 * Sum1 - Sum2 * sum4) / (Sum1 * msex - Sum2 ^ 2)
        B1 = (sum4 - Sum2 * b2) / Sum1
        ' The centred model is y = z1 + B1c(x - z0) + b2((x - z0)^2 - Sum1/n). Expanding it gives
        ' the constant and first-order terms assigned here. Check: x = (-1,0,1) with y = x^2 gives
        ' b2 = 1, B1 = 0 and B0 = -2/3 + 2/3 = 0. Fewer than three distinct x values make the b2
        ' denominator zero, and the floating division then gives infinity or NaN rather than an
        ' exception.
        B0 = -b2 * Sum1 / n
        B0 = B0 + z1 - B1 * z0 + b2 * z0 ^ 2
        B1 = B1 - b2 * z0 * 2.0#

    End Sub

    '****************************************************************************************************
    '*                                                                                                  *
    '*             FUNCTION: hartrg                                                                     *
    '*              Purpose: find Zeta H, corresponding to given G(Zeta H).                             *
    '*                Input : r = target value (G(zeta h)) of skew regionalization.                     *
    '*              Returns : Function returns corresponding value of Z(H). If r is negative or zero,   *
    '*                        -4.8 is returned. If r is > 1.6 then an analytic approximation is used,   *
    '*                        otherwise a polynomial approximation.                                     *
    '*                Globals Referenced: none                                                          *
    '*                     Called by: nss500                                                            *
    '****************************************************************************************************

    Private Function hartrg(ByRef r As Single) As Single
        Dim r1 As Single

        ' Three ranges apply. Below 0.243, a positive r uses the power form: r = 0.1 gives -6 +
        ' 10^(0.72609 - 0.15397), about -2.27, while zero or negative r gives -4.8. Above 1.6 the
        ' square-root form is used. In between the cubic polynomial applies: r = 0.815 gives about
        ' 0.005.
        If r < 0.243 Then
            If (r > 0) Then
                hartrg = CSng(-6.0# + 10 ^ (0.72609# + 0.15397# * System.Math.Log10(r)))
            Else
                hartrg = -4.8F
            End If
        Else
            If (r > 1.6) Then
                hartrg = CSng(7.1# + 1.6 * (r - 2.4) - 1.4 * ((r - 2.4) ^ 2 + 5.1888) ^ 0.5)
            Else
                r1 = CSng(2.35713# + r * -0.7387)
                hartrg = CSng(-2.51898 + r * (3.82069 + r * (-2.3196 + r * r1)))
            End If
        End If
    End Function


    '****************************************************************************************************
    '*                                                                                                  *
    '*                   FUNCTION: wilfrt                                                               *
    '*                                                                                                  *
    '*      PURPOSE:   Given a value for the regional skewness coeff. and the                           *
    '*                 G(Zeta) associated with a station's skew coeff, this                             *
    '*                 function outputs the skew coeff. to be used.                                     *
    '*                                                                                                  *
    '*      SUBROUTINES WILFRT CALLS: WILFRS                                                            *
    '*                                                                                                  *
    '*      CALLED BY:      NSS500                                                                      *
    '*                                                                                                  *
    '*      USES: WILSON-HILFERTY NORMAL APPRX. TO GAMMA FUNCTION.                                      *
    '*                                                                                                  *
    '*      NOTES:     1. WILFRT IS DROPPED FOR ABS(G(ZETA H))<0.0003                                   *
    '*                    TO AVOID DIVISION BY ZERO.                                                    *
    '*                 2. PARAMETER "0.1666667" IS (1/6).                                               *
    '*                                                                                                  *
    '*      INPUT:                                                                                      *
    '*              SKU   - REGIONAL SKEWNESS COEFF.                                                    *
    '*              ZETA  - (FREQUENCY FACTOR)                                                          *
    '*                                                                                                  *
    '****************************************************************************************************

    Private Function wilfrt(ByRef sku As Single, ByRef zeta As Single, ByRef errflg As Integer) As Single
        Dim x As Single
        Dim y As Single
        Dim z As Single
        Dim G As Single

        Dim gsk As Single

        ' The table holds only non-negative skews. The magnitude is looked up, and the sign is
        ' applied afterwards by negating x and a.
        gsk = Math.Abs(sku)

        'Test for cases when G(zeta_h) is zero.
        If gsk < 0.0003F Then
            'Use zeta_h without correction.
            wilfrt = zeta
            Exit Function
        End If


        Dim a As Single
        Dim h As Single
        Dim b As Single
        ' wilfrs receives the magnitude only and returns the adjusted G, the lower bound h and the
        ' scale terms a and b. It sets errflg to 1 when the magnitude is past its table.
        Call wilfrs(gsk, G, h, a, b, errflg)

        x = G * 0.1666667   ' x is now equal to zh/6, or Wilson-Hilferty's z
        z = CSng(1.0# - x * x)

        ' Negating x and a mirrors the curve, so a negative skew gives the reflected result of the
        ' positive one.
        If (sku < 0.0#) Then
            x = -x
            a = -a
        End If

        ' The clamp at h keeps y^3 - b from falling below the table's lower limit, which bounds
        ' how negative the transformed deviate can go.
        y = z + x * zeta   ' y is equivalent to Wilson-Hilferty's z w/ all scalings
        If (y < h) Then
            y = h          ' y is set equal to the lower limit h
        End If
        ' Worked case: sku = 1 gives G = 0.9913, a = 2.0178, b = 0.99998 and h of about 0.206. A
        ' zeta of 2.326 then gives x = 0.1652 and y = 0.9727 + 0.3843 = 1.357. The result is
        ' 2.0178 * (2.499 - 1.000), about 3.02.
        wilfrt = CSng(a * CSng(y * y * y - b))

    End Function

    '****************************************************************************************************
    '*                                                                                                  *
    '*                 SUBROUTINE: wilfrs                                                               *
    '*                  Called by: wilfrt                                                               *
    '*                      Calls: ssMessageBox                                                         *
    '*                                                                                                  *
    '*      INPUT: SK = SKEW COEF.                                                                      *
    '*     Interpolates from a table of synthetic skew corrections.                                     *
    '*     OUTPUT: G = ADJUSTED SKEW, H, A AND B = PARAMETERS USED BY WILFRT                            *
    '*             ERRFLG = 1 WHEN SK IS BEYOND THE TABLE                                               *
    '*     Storage: the table is filled when its first value is zero.                                   *
    '****************************************************************************************************
    Private Sub wilfrs(ByRef sk As Single, ByRef G As Single, ByRef h As Single, ByRef a As Single, ByRef b As Single, ByRef errflg As Integer)
        Static skewTable(40, 4) As Single
        Dim row As Integer
        Dim found As Integer
        Dim lower As Integer
        Dim coef(4) As Single

        If skewTable(1, 1) = 0 Then
            skewTable(1, 1) = 0
            skewTable(2, 1) = 0.25
            skewTable(3, 1) = 0.5
            skewTable(4, 1) = 0.75
            skewTable(5, 1) = 1
            skewTable(6, 1) = 1.25
            skewTable(7, 1) = 1.5
            skewTable(8, 1) = 1.75
            skewTable(9, 1) = 2
            skewTable(10, 1) = 2.25
            skewTable(11, 1) = 2.5
            skewTable(12, 1) = 2.75
            skewTable(13, 1) = 3
            skewTable(14, 1) = 3.25
            skewTable(15, 1) = 3.5
            skewTable(16, 1) = 3.75
            skewTable(17, 1) = 4
            skewTable(18, 1) = 4.25
            skewTable(19, 1) = 4.5
            skewTable(20, 1) = 4.75
            skewTable(21, 1) = 5
            skewTable(22, 1) = 5.25
            skewTable(23, 1) = 5.5
            skewTable(24, 1) = 5.75
            skewTable(25, 1) = 6
            skewTable(26, 1) = 6.25
            skewTable(27, 1) = 6.5
            skewTable(28, 1) = 6.75
            skewTable(29, 1) = 7
            skewTable(30, 1) = 7.25
            skewTable(31, 1) = 7.5
            skewTable(32, 1) = 7.75
            skewTable(33, 1) = 8
            skewTable(34, 1) = 8.25
            skewTable(35, 1) = 8.5
            skewTable(36, 1) = 8.75
            skewTable(37, 1) = 9
            skewTable(38, 1) = 9.25
            skewTable(39, 1) = 9.5
            skewTable(40, 1) = 9.75

            skewTable(1, 2) = 0
            skewTable(2, 2) = -0.000144
            skewTable(3, 2) = -0.001137
            skewTable(4, 2) = -0.003762
            skewTable(5, 2) = -0.008674
            skewTable(6, 2) = -0.011555
            skewTable(7, 2) = -0.010076
            skewTable(8, 2) = -0.006049
            skewTable(9, 2) = -0.000921
            skewTable(10, 2) = 0.004189
            skewTable(11, 2) = 0.008515
            skewTable(12, 2) = 0.011584
            skewTable(13, 2) = 0.013139
            skewTable(14, 2) = 0.013122
            skewTable(15, 2) = 0.010945
            skewTable(16, 2) = 0.007546
            skewTable(17, 2) = 0.002767
            skewTable(18, 2) = -0.003181
            skewTable(19, 2) = -0.010089
            skewTable(20, 2) = -0.017528
            skewTable(21, 2) = -0.025476
            skewTable(22, 2) = -0.033609
            skewTable(23, 2) = -0.042434
            skewTable(24, 2) = -0.050525
            skewTable(25, 2) = -0.058192
            skewTable(26, 2) = -0.065221
            skewTable(27, 2) = -0.07141
            skewTable(28, 2) = -0.076638
            skewTable(29, 2) = -0.080655
            skewTable(30, 2) = -0.083349
            skewTable(31, 2) = -0.084584
            skewTable(32, 2) = -0.084203
            skewTable(33, 2) = -0.082089
            skewTable(34, 2) = -0.078126
            skewTable(35, 2) = -0.072165
            skewTable(36, 2) = -0.064188
            skewTable(37, 2) = -0.054059
            skewTable(38, 2) = -0.041633
            skewTable(39, 2) = -0.027005
            skewTable(40, 2) = -0.010188

            skewTable(1, 3) = 0
            skewTable(2, 3) = 0.004614
            skewTable(3, 3) = 0.009159
            skewTable(4, 3) = 0.013553
            skewTable(5, 3) = 0.017753
            skewTable(6, 3) = 0.021764
            skewTable(7, 3) = 0.025834
            skewTable(8, 3) = 0.030406
            skewTable(9, 3) = 0.03571
            skewTable(10, 3) = 0.04173
            skewTable(11, 3) = 0.048321
            skewTable(12, 3) = 0.055309
            skewTable(13, 3) = 0.062538
            skewTable(14, 3) = 0.069873
            skewTable(15, 3) = 0.077334
            skewTable(16, 3) = 0.084682
            skewTable(17, 3) = 0.091926
            skewTable(18, 3) = 0.099028
            skewTable(19, 3) = 0.105967
            skewTable(20, 3) = 0.112695
            skewTable(21, 3) = 0.119245
            skewTable(22, 3) = 0.106551
            skewTable(23, 3) = 0.095488
            skewTable(24, 3) = 0.085671
            skewTable(25, 3) = 0.07699
            skewTable(26, 3) = 0.06929
            skewTable(27, 3) = 0.062443
            skewTable(28, 3) = 0.056349
            skewTable(29, 3) = 0.050908
            skewTable(30, 3) = 0.046047
            skewTable(31, 3) = 0.041702
            skewTable(32, 3) = 0.037815
            skewTable(33, 3) = 0.034339
            skewTable(34, 3) = 0.031229
            skewTable(35, 3) = 0.028445
            skewTable(36, 3) = 0.025964
            skewTable(37, 3) = 0.023753
            skewTable(38, 3) = 0.021782
            skewTable(39, 3) = 0.020043
            skewTable(40, 3) = 0.018528

            skewTable(1, 4) = 0
            skewTable(2, 4) = 0
            skewTable(3, 4) = -0.000001
            skewTable(4, 4) = -0.000004
            skewTable(5, 4) = -0.000021
            skewTable(6, 4) = -0.000075
            skewTable(7, 4) = -0.00019
            skewTable(8, 4) = -0.000326
            skewTable(9, 4) = -0.000317
            skewTable(10, 4) = 0.000116
            skewTable(11, 4) = 0.000434
            skewTable(12, 4) = 0.000116
            skewTable(13, 4) = -0.000464
            skewTable(14, 4) = -0.000981
            skewTable(15, 4) = -0.001165
            skewTable(16, 4) = -0.000743
            skewTable(17, 4) = 0.000435
            skewTable(18, 4) = 0.002479
            skewTable(19, 4) = 0.005462
            skewTable(20, 4) = 0.009353
            skewTable(21, 4) = 0.014206
            skewTable(22, 4) = 0.019964
            skewTable(23, 4) = 0.026829
            skewTable(24, 4) = 0.034307
            skewTable(25, 4) = 0.042495
            skewTable(26, 4) = 0.051293
            skewTable(27, 4) = 0.060593
            skewTable(28, 4) = 0.070324
            skewTable(29, 4) = 0.080332
            skewTable(30, 4) = 0.090532
            skewTable(31, 4) = 0.100831
            skewTable(32, 4) = 0.111114
            skewTable(33, 4) = 0.121283
            skewTable(34, 4) = 0.131245
            skewTable(35, 4) = 0.140853
            skewTable(36, 4) = 0.15012
            skewTable(37, 4) = 0.158901
            skewTable(38, 4) = 0.167085
            skewTable(39, 4) = 0.174721
            skewTable(40, 4) = 0.181994
        End If

        Dim weight As Single
        Dim skew As Single = sk
        lower = 1
        found = 0
        errflg = 0
        row = 1
        ' Scans from row 2 for the first tabulated skew greater than the input, and lower is the
        ' row below it. Skew 1 stops at row 6 (1.25) with lower 5. Skew 0.1 stops at row 2 with
        ' lower 1. A skew of 9.75 or more is never found.
        Do
            row = row + 1
            If skewTable(row, 1) > skew Then found = 1
            lower = row - 1
        Loop While row < 40.0F And found = 0

        Dim work As Single
        ' Past the table, errflg becomes 1 and the coefficients are copied unchanged from the last
        ' row rather than extrapolated.
        If found = 0 Then
            errflg = 1
            row = 1
            Do
                coef(row) = skewTable(40, row)
                row = row + 1
            Loop While row <= 4
        Else
            ' The weight falls in [0, 1) and blends the bracketing rows linearly. Skew 0.1 gives
            ' weight 0.4 and coef(2) = 0.4 * -0.000144.
            weight = (skew - skewTable(lower, 1)) / (skewTable(lower + 1, 1) - skewTable(lower, 1))
            work = CSng(1.0# - weight)
            row = 2
            Do
                coef(row) = work * skewTable(lower, row) + weight * skewTable(lower + 1, row)
                row = row + 1
            Loop While row <= 4
        End If

        ' G is the skew plus its table correction. Above skew 1 it is reduced further: skew 2
        ' subtracts 0.063 * 1^1.85 = 0.063.
        G = skew + coef(2)
        If skew > 1.0# Then G = CSng(G - 0.063 * (skew - 1.0#) ^ 1.85)
        ' A skew of zero would divide by zero here. wilfrt returns before calling this routine
        ' when the magnitude is under 0.0003.
        Dim twoOverSkew As Single = CSng(2.0# / skew)
        work = twoOverSkew
        ' 2/skew is floored at 0.4, which applies for skews above 5, before the table term is
        ' added.
        If work < 0.4 Then work = 0.4F
        a = work + coef(3)
        ' The extra squared term enters b only for skews above 2.25. Below that, work is clamped
        ' to 0 and b is 1 plus the table term.
        work = CSng(0.12 * (skew - 2.25))
        If work < 0.0# Then work = 0
        b = CSng(1.0# + work * work + coef(4))
        ' The message does not stop the computation. h is the cube root of this same difference,
        ' so a negative difference gives NaN through the power operator.
        If b - twoOverSkew / a < 0.0# Then
            ssMessageBox("Very serious problem in routine WILFRS.  Contact software distributor", MsgBoxStyle.Critical)
        End If
        h = CSng((b - twoOverSkew / a) ^ 0.3333333)
    End Sub

    'Returns argument xx corresponding to given probability.
    Public Function gausex(ByRef exprob As Single) As Single ' exprob is exceedance probability
        Dim h As Single
        Dim p As Single
        Dim xx As Single
        ' Probabilities of 1 or more give -10 and those of 0 or less give +10. Between them, the
        ' rational approximation works on the smaller tail h = min(p, 1 - p) and flips the sign
        ' when p > 0.5. So a larger exceedance gives a smaller deviate: p = 0.01 gives about
        ' 2.327, and p = 0.5 gives about 0.
        p = exprob
        If (p < 1.0#) Then
            GoTo Label002
        End If
        xx = -10.0
        GoTo Label020
Label002:
        If (p > 0.0#) Then
            GoTo Label005
        End If
        xx = 10.0
        GoTo Label020
Label005:
        h = p
        If (p <= 0.5) Then
            GoTo Label010
        End If
        h = CSng(1.0# - h)
Label010:

        ' xxx is sqrt(-2 ln h). For h = 0.01 it is about 3.035, and the numerator/denominator
        ' ratio of about 0.708 is subtracted from it.
        Dim xxx As Single = CSng((-2.0 * System.Math.Log(h)) ^ 0.5)

        Dim x0 As Single = 2.515517F
        Dim x1 As Single = 0.802853F
        Dim x2 As Single = 0.010328F
        Dim d1 As Single = 1.432788F
        Dim d2 As Single = 0.189269F
        Dim d3 As Single = 0.001308F
        Dim d0 As Single = 1.0F
        Dim numerator As Single = x0 + xxx * (x1 + xxx * x2)
        Dim denominator As Single = d0 + xxx * (d1 + xxx * (d2 + xxx * d3))
        xx = xxx - (numerator / denominator)

        If (p > 0.5) Then
            xx = -xx
        End If

Label020:
        gausex = xx
    End Function

    'Searches DB!STATLABEL table and returns statisticlabelID
    Public Function GetLabelID(ByRef StatLabel As String, ByRef DB As nssDatabase) As Integer
        Dim rs As DAO.Recordset

        ' Returns -1 when neither column matches. Single quotes in the label are doubled so the
        ' criterion stays one string: a label PK'100 becomes StatLabel='PK''100'. The
        ' StatisticLabel column is searched only after StatLabel finds nothing.
        GetLabelID = -1
        rs = DB.DB.OpenRecordset("STATLABEL", DAO.RecordsetTypeEnum.dbOpenSnapshot)
        With rs
            Try
                .FindFirst("StatLabel='" & Replace(StatLabel, "'", "''") & "'")

                If .NoMatch Then
                    .FindFirst("StatisticLabel='" & Replace(StatLabel, "'", "''") & "'")
                End If

                If Not .NoMatch Then
                    ' Finally closes the snapshot even when FindFirst or the conversion throws.
                    ' The exception still reaches the caller, because there is no Catch.
                    GetLabelID = CInt(.Fields("StatisticLabelID").Value)
                End If
            Finally
                .Close()
            End Try
        End With

    End Function

End Module
