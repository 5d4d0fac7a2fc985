' Holds one estimation scenario: the regions a user picked, each with its parameter values, plus
' flags that select urban, ROI, low-flow or probability equations, and turns them into flow
' statistics and a formatted text table. Discharges drives the chain. It evaluates each region's
' equation for every selected return and blends the regions by the area share held in each
' region's first user parameter. It also converts units and leaves per-region discharges and ROI
' or probability results in private fields, which PredInts, EquivalentYears, StdError and
' Variances read back afterwards. EstimateString calls these in turn and lays the results out in
' aligned columns. Urban equations pull matching values from a linked RuralScenario, and the ROI
' matrices are read lazily from binary files.
Option Explicit On
Imports atcUtility
Imports System.IO
Imports System.Windows.Forms
Imports System.Math
Imports MapWinUtility

Public Class nssScenario
    Public Name As String
    Public RegCrippenBue As Integer 'Crippen-Bue flood envelope region #
    Public Urban As Boolean 'True if urban scenario
    Public ROI As Boolean 'true if reigon of influence scenario
    Public LowFlow As Boolean
    ''' <summary>
    ''' When set, Discharges fills the saved standard errors and logistic prediction intervals
    ''' itself, PercentCorrect produces values, and EstimateString shows a percent-correct column
    ''' instead of standard error.
    ''' </summary>
    Public ProbEqtn As Boolean
    Public UsePredInts As Boolean
    Public Project As nssProject
    Public Weight As nssWeight
    ''' <summary>
    ''' When True, EstimateString leaves out the prediction-interval, error and equivalent-years
    ''' cells, showing only statistic and value.
    ''' </summary>
    Public ParmOutOfRange As Boolean
    ''' <summary>
    ''' Kept in the units given by Project.State.Metric. Read and write it through GetArea and
    ''' SetArea, which convert to and from the caller's units.
    ''' </summary>
    Private pArea As Double
    Private pUserRegions As atcCollection
    Private pRuralScenario As nssScenario 'Rural scenario for use in computing discharge of an urban scenario
    ''' <summary>
    ''' Written into every result slot whose return is not selected, and tested with Double.IsNaN by
    ''' the formatting code.
    ''' </summary>
    Private pNaN As Double = modFile.GetNaN()
    ''' <summary>
    ''' EquivalentYears returns this array unchanged when ROI is set, so its entries only mean
    ''' something after Discharges has run for the same selection.
    ''' </summary>
    Private pSaveEquivYears(0) As Double 'Result from last ROI discharge calcultaions
    ''' <summary>
    ''' Also resized and filled by Discharges for probability equations with prediction intervals;
    ''' StdError returns it as-is in those modes.
    ''' </summary>
    Private pSaveStdError(0) As Double 'Catch last ROI discharge calcultaions
    Private pSaveStdErrorPlus() As Double 'Result from last ROI discharge calcultaions
    ''' <summary>
    ''' Row 0 holds lower bounds and row 1 upper bounds, one column per return in the collection
    ''' passed to Discharges.
    ''' </summary>
    Private pSavePredInts(,) As Double 'Result from last ROI discharge calcultaions
    ''' <summary>
    ''' Loaded on first read of Matrix from the state's .rec.bin file; untyped so it can hold the
    ''' two-dimensional array GetMatrixBinary builds.
    ''' </summary>
    Private pMatrix 'VARIANT
    Private pRHO 'VARIANT
    Private pCF 'VARIANT
    Private pErrorDescription As String
    Private pExtrapolated As Boolean = False
    ''' <summary>
    ''' Handed to ComputeROIdischarge together with the other saved arrays on each ROI run.
    ''' </summary>
    Private pZeroAdjusted(0) As Boolean
    ''' <summary>
    ''' PredInts stores each selected return's standard error here, and Variances may return this
    ''' array directly instead of recomputing.
    ''' </summary>
    Private pSiteVariance(0) As Double

    ''' <summary>
    ''' Read-and-clear: the accumulated text is returned once and then emptied, so a second call
    ''' returns an empty string until new errors are appended.
    ''' </summary>
    Public Function ErrorDescription() As String
        ErrorDescription = pErrorDescription
        pErrorDescription = ""
    End Function

    ''' <summary>
    ''' Builds a new scenario with the same settings, regions and per-region parameter values;
    ''' cached discharges and saved ROI results are not carried over.
    ''' </summary>
    Public Function Copy() As nssScenario
        Dim ret As New nssScenario
        With ret
            .Name = Name
            .Project = Project
            ' SetArea converts through Project, which is why Project is assigned on the line
            ' before; the area is passed in the source's state units so no real conversion
            ' happens.
            .SetArea(pArea, Project.State.Metric)
            .RegCrippenBue = RegCrippenBue
            .Urban = Urban
            .ROI = ROI
            .LowFlow = LowFlow
            .ProbEqtn = ProbEqtn
            .UsePredInts = UsePredInts
            .ParmOutOfRange = ParmOutOfRange
            ' The backing fields are tested rather than the properties, because reading RHO or Cf
            ' on an unloaded scenario would trigger a file or database load.
            If Not IsNothing(pRHO) Then .RHO = pRHO
            If Not IsNothing(pCF) Then .Cf = pCF
            .Project = Project
            .Weight = Weight
            If Not pRuralScenario Is Nothing Then .RuralScenario = pRuralScenario

            'Copy UserRegions and UserParms
            Dim nur As userRegion
            ' Each region gets a new userRegion with copied parameters, keyed by region name, so
            ' editing the copy's parameter values does not go through the original's userRegion
            ' objects.
            For Each ur As userRegion In UserRegions
                nur = New userRegion
                nur.Region = ur.Region
                nur.UserParms = ur.CopyUserParms
                .UserRegions.Add(nur.Region.Name, nur)
                nur = Nothing
            Next
        End With
        Return ret
    End Function

    Public Sub New()
        Name = "Unnamed Scenario"
        Urban = False
        ' Weight starts as a fresh object, so weighting code can read WeightType without a Nothing
        ' check.
        Weight = New nssWeight
    End Sub

    Public ReadOnly Property UserRegions() As atcCollection
        Get
            ' Created on first access. Several methods read pUserRegions directly rather than this
            ' property, so it must have been read at least once before they run.
            If pUserRegions Is Nothing Then pUserRegions = New atcCollection
            Return pUserRegions
        End Get
    End Property

    Public Property RuralScenario() As nssScenario
        Get
            Return pRuralScenario
        End Get
        Set(ByVal NewVal As nssScenario)
            pRuralScenario = NewVal
            ' Fills the area from the rural scenario only when none has been set, converting
            ' through the rural scenario's GetArea into this project's state units; Project must
            ' already be assigned.
            If pArea = 0 Then pArea = pRuralScenario.GetArea(Project.State.Metric)
        End Set
    End Property

    Public ReadOnly Property Matrix() 'VARIANT
        Get
            ' MatType 2 selects the .rec.bin file in GetMatrixBinary; the result is symmetric
            ' after a successful read.
            If pMatrix Is Nothing Then GetMatrixBinary(2, pMatrix)
            Return pMatrix
        End Get
    End Property

    Public Property RHO() 'VARIANT
        Get
            ' MatType 1 selects the .rho.bin file; an assigned value (for example from Copy) skips
            ' the file read.
            If pRHO Is Nothing Then GetMatrixBinary(1, pRHO)
            Return pRHO
        End Get
        Set(ByVal vNewValue) 'VARIANT
            pRHO = vNewValue
        End Set
    End Property

    Public Property Cf() 'VARIANT
        Get
            ' Loaded once from the ClimateFactor table by SetCF; an N-by-5 array of x, y and three
            ' coefficient columns.
            If IsNothing(pCF) Then SetCF()
            Return pCF
        End Get
        Set(ByVal vNewValue) 'VARIANT
            pCF = vNewValue
        End Set
    End Property

    Public Function GetArea(ByVal WantMetric As Boolean) As Double
        ' Converts from the stored state units to the requested ones; asking in state units
        ' returns pArea unchanged.
        Return Project.DB.AreaUnits.Convert(pArea, Project.State.Metric, WantMetric)
    End Function

    Public Sub SetArea(ByVal newValue As Double, ByVal IsMetric As Boolean)
        ' Stores the value in state units; for example a value given in the opposite unit system
        ' is converted once here and never again on read.
        pArea = Project.DB.AreaUnits.Convert(newValue, IsMetric, Project.State.Metric)
    End Sub

    Public Sub Edit()
        Dim EditForm As New frmEditScenario
        EditForm.Scenario = Me
        ' The form is shown modelessly, so this returns at once and edits land on this scenario
        ' while the form stays open.
        EditForm.Show()
    End Sub

    Public Sub EditWeight()
        Dim EditForm As New frmEditWeight
        EditForm.Scenario = Me
        EditForm.Show()
    End Sub

    ''' <summary>
    ''' Returns one value per return in aAllReturns. In ROI mode it returns the saved array from the
    ''' last Discharges run. Otherwise it area-weights each region's equivalent years and then
    ''' applies the weight type. With no regions, it returns a single zero.
    ''' </summary>
    Public Function EquivalentYears(ByVal aAllReturns As atcCollection) As Double()
        Dim i As Integer
        Dim DepVarName As String
        Dim GagedYears As Double
        Dim ExpDA As Double
        Dim GagedYearsDiffer As Boolean
        Dim ExpDAdiffer As Boolean
        Dim CurDepVar As nssDepVar
        Dim EquivYr(0) As Double

        If ROI Then
            EquivYr = pSaveEquivYears
        ElseIf pUserRegions.Count > 0 Then
            ReDim EquivYr(aAllReturns.Count - 1)
            For i = 0 To aAllReturns.Count - 1
                ' Unselected returns get NaN; selected ones start at zero so regions lacking that
                ' equation add nothing.
                If aAllReturns.ItemByIndex(i) Then
                    DepVarName = aAllReturns.Keys(i)
                    EquivYr(i) = 0
                    GagedYears = GetNaN()
                    ExpDA = GetNaN()
                    GagedYearsDiffer = False
                    ExpDAdiffer = False
                    For Each CurRegion As userRegion In pUserRegions
                        CurDepVar = CurRegion.Region.DepVarByName(DepVarName)
                        If Not CurDepVar Is Nothing Then
                            ' NaN means "not yet seen". Later regions are compared only against
                            ' the first region's value, and one difference is kept.
                            If Double.IsNaN(GagedYears) Then
                                GagedYears = Weight.GetGagedYears(CurDepVar.Name)
                            Else
                                GagedYearsDiffer = GagedYearsDiffer OrElse Abs(GagedYears - Weight.GetGagedYears(CurDepVar.Name)) > 0.0000000001
                            End If
                            If Double.IsNaN(ExpDA) Then
                                ExpDA = CurDepVar.ExpDA
                            Else
                                ExpDAdiffer = ExpDAdiffer OrElse (Abs(ExpDA - CurDepVar.ExpDA) > 0.0000000001)
                            End If
                            ' The first user parameter acts as the region's area. For example,
                            ' regions of 30 and 70 with 20 and 10 years give (600 + 700) / 100 =
                            ' 13 once divided by the total area.
                            EquivYr(i) += CurDepVar.EquivYears * CurRegion.UserParms.Item(0).GetValue(Project.Metric)
                        End If
                    Next
                    ' A zero total (no region has the equation) skips weighting, so the slot stays
                    ' 0 rather than becoming pure gaged years.
                    If EquivYr(i) > 0 Then
                        EquivYr(i) /= GetArea(Project.Metric)
                        Select Case Weight.WeightType
                            ' Weight type 1 adds the gaged record length, which needs every region
                            ' to report the same gaged years.
                            Case 1
                                If GagedYearsDiffer Then
                                    Throw New ApplicationException("Different weights found for different regions")
                                End If
                                EquivYr(i) += GagedYears
                            Case 3
                                If GagedYearsDiffer Then
                                    Throw New ApplicationException("Different weights found for different regions, unable to weight")
                                End If
                                If ExpDAdiffer Then
                                    Throw New ApplicationException("Different ExpDA found for different regions, unable to weight")
                                End If
                                ' For example, with a gaged area of 100 and a site area of 80,
                                ' weighta is 2 * 20 / 100 = 0.4, so the result is 0.4 times the
                                ' regional years plus 0.6 * 0.8^ExpDA * GagedYears.
                                Dim weighta As Double = 2 * Abs(Weight.AreaGaged - GetArea(Project.Metric)) / Weight.AreaGaged
                                EquivYr(i) *= weighta
                                EquivYr(i) += (1 - weighta) * Pow(GetArea(Project.Metric) / Weight.AreaGaged, ExpDA) * GagedYears
                        End Select
                    End If
                Else
                    EquivYr(i) = pNaN
                End If
            Next
        End If
        EquivalentYears = EquivYr
    End Function

    ''' <summary>
    ''' Area-weighted percent-correct per selected return, only for probability equations with at
    ''' least one region; otherwise a single zero is returned.
    ''' </summary>
    Public Function PercentCorrect(ByVal aAllReturns As atcCollection) As Double()
        Dim i As Integer
        Dim PercentCor(0) As Double
        Dim CurDepVar As nssDepVar

        If ProbEqtn AndAlso pUserRegions.Count > 0 Then
            ReDim PercentCor(aAllReturns.Count - 1)
            For i = 0 To aAllReturns.Count - 1
                If aAllReturns.ItemByIndex(i) Then
                    PercentCor(i) = 0
                    For Each CurRegion As userRegion In pUserRegions
                        CurDepVar = CurRegion.Region.DepVarByName(aAllReturns.Keys(i))
                        If Not CurDepVar Is Nothing Then
                            PercentCor(i) += CurDepVar.PercentCorrect * CurRegion.UserParms.Item(0).GetValue(Project.Metric)
                        End If
                    Next
                    ' Divides by the total area even when no region carries the equation, which
                    ' leaves 0 for that return.
                    PercentCor(i) /= GetArea(Project.Metric)
                Else
                    PercentCor(i) = pNaN
                End If
            Next
        End If
        PercentCorrect = PercentCor
    End Function

    ''' <summary>
    ''' And binds tighter than Or, so the saved array is used when ROI is set, or when both ProbEqtn
    ''' and UsePredInts are set.
    ''' </summary>
    Public Function StdError(ByVal aAllReturns As atcCollection) As Double()
        Dim i As Integer
        Dim CurDepVar As nssDepVar
        Dim lStdError() As Double

        If ROI Or ProbEqtn And UsePredInts Then
            lStdError = pSaveStdError
        ElseIf pUserRegions.Count = 0 Then
            ReDim lStdError(0)
        Else
            ' For any weighting, the array is sized but left at zeros; EstimateString then either
            ' takes errors from Weight or drops the column.
            If Weight.WeightType > WeightTypes.None Then
                ReDim lStdError(aAllReturns.Count - 1)
            Else
                ReDim lStdError(aAllReturns.Count - 1)
                For i = 0 To aAllReturns.Count - 1
                    If aAllReturns.ItemByIndex(i) Then
                        'reset error to zero at start of new interval
                        lStdError(i) = 0
                        For Each CurRegion As userRegion In pUserRegions
                            CurDepVar = CurRegion.Region.DepVarByName(aAllReturns.Keys(i))
                            If Not CurDepVar Is Nothing Then
                                ' Same area-weighted average as the other per-return statistics:
                                ' each region's StdErr times its area share, divided by the total
                                ' area.
                                lStdError(i) += CurDepVar.StdErr * CurRegion.UserParms.Item(0).GetValue(Project.Metric)
                            End If
                        Next
                        lStdError(i) /= GetArea(Project.Metric)
                    Else
                        lStdError(i) = pNaN
                    End If
                Next
            End If
        End If
        Return lStdError
    End Function

    Public Function StdErrorPlus() As Double()
        ' Only filled through ComputeROIdischarge, so outside ROI mode this is whatever the last
        ' ROI run left, or Nothing.
        Return pSaveStdErrorPlus
    End Function

    Public Function SiteVariance() As Double()
        Return pSiteVariance
    End Function

    ''' <summary>
    ''' Area-weighted prediction error per selected return, only without weighting; ValidValues
    ''' comes back True when any selected value is positive, which tells EstimateString to show this
    ''' column.
    ''' </summary>
    Public Function PredictionError(ByRef ValidValues As Boolean, ByVal aAllReturns As atcCollection) As Double()
        Dim i As Integer
        Dim lPredErr() As Double
        Dim CurDepVar As nssDepVar
        ValidValues = False

        If ROI Or pUserRegions.Count = 0 Then
            ReDim lPredErr(0)
        Else
            ReDim lPredErr(aAllReturns.Count - 1)

            If Weight.WeightType = WeightTypes.None Then
                For i = 0 To aAllReturns.Count - 1
                    If aAllReturns.ItemByIndex(i) Then
                        lPredErr(i) = 0
                        For Each CurRegion As userRegion In pUserRegions
                            CurDepVar = CurRegion.Region.DepVarByName(aAllReturns.Keys(i))
                            If Not CurDepVar Is Nothing Then
                                lPredErr(i) = lPredErr(i) + CurDepVar.PreErr * CurRegion.UserParms.Item(0).GetValue(Project.Metric)
                            End If
                        Next
                        lPredErr(i) /= GetArea(Project.Metric)
                        ' One positive value is enough to flag the whole array as usable.
                        If lPredErr(i) > 0 Then ValidValues = True
                    Else
                        lPredErr(i) = pNaN
                    End If
                Next
            End If
        End If
        Return lPredErr
    End Function

    ''' <summary>
    ''' Mirrors PredictionError but uses EstErr; EstimateString uses it only when no prediction
    ''' error was found.
    ''' </summary>
    Public Function EstimateError(ByRef ValidValues As Boolean, ByVal aAllReturns As atcCollection) As Double()
        Dim i As Integer
        Dim lEstErr() As Double
        Dim CurDepVar As nssDepVar
        ValidValues = False

        If ROI Or pUserRegions.Count = 0 Then
            ReDim lEstErr(0)
        Else
            ReDim lEstErr(aAllReturns.Count - 1)

            If Weight.WeightType = WeightTypes.None Then
                For i = 0 To aAllReturns.Count - 1
                    If aAllReturns.ItemByIndex(i) Then
                        lEstErr(i) = 0
                        For Each CurRegion As userRegion In pUserRegions
                            CurDepVar = CurRegion.Region.DepVarByName(aAllReturns.Keys(i))
                            If Not CurDepVar Is Nothing Then
                                lEstErr(i) = lEstErr(i) + CurDepVar.EstErr * CurRegion.UserParms.Item(0).GetValue(Project.Metric)
                            End If
                        Next
                        lEstErr(i) /= GetArea(Project.Metric)
                        If lEstErr(i) > 0 Then ValidValues = True
                    Else
                        lEstErr(i) = pNaN
                    End If
                Next
            End If
        End If
        Return lEstErr
    End Function

    ''' <summary>
    ''' Returns a 2-by-N array of lower and upper bounds. For ordinary equations it reads the
    ''' per-region discharges stored by Discharges, so Discharges must have run first for the same
    ''' returns. ROI and probability cases return the saved bounds.
    ''' </summary>
    Public Function PredInts(ByVal aAllReturns As atcCollection) As Double(,)
        Dim lReturnIndex As Integer
        Dim CurDepVar As nssDepVar
        Dim k As Integer
        Dim j As Integer
        Dim i As Integer
        Dim SE As Single
        Dim SEqo As Single
        Dim Sx(,) As Single
        Dim SW(1, 1) As Single
        Dim Xvec(,) As Single
        Dim XVEC0(,) As Single
        Dim XMATRIX As Object
        Dim XMATRNC(,) As Single
        Dim xPredinterval(,) As Double = New Double(,) {}
        Dim StateMetric As Boolean
        Dim lModelParser As clsMathParser
        Dim lParameter As nssParameter

        If pUserRegions.Count = 0 Then
            Return New Double(0, 0) {}
        Else
            If ROI Or ProbEqtn Then
                xPredinterval = pSavePredInts
            Else
                ' Parameter values are read in the national urban state's units when the first
                ' region is that region, matching the units Discharges used for the equations.
                If pUserRegions.Item(0).Region.Name = Project.NationalUrban.Name Then
                    StateMetric = Project.NationalUrban.State.Metric
                Else
                    StateMetric = Project.State.Metric
                End If
                ReDim xPredinterval(1, aAllReturns.Count - 1)
                ' Resized here so Variances can later pick up the standard errors computed below.
                ReDim pSiteVariance(aAllReturns.Count - 1)
                For lReturnIndex = 0 To aAllReturns.Count - 1
                    If aAllReturns.ItemByIndex(lReturnIndex) Then
                        xPredinterval(0, lReturnIndex) = 0
                        xPredinterval(1, lReturnIndex) = 0
                        For Each lCurRegion As userRegion In pUserRegions
                            CurDepVar = lCurRegion.Region.DepVarByName(aAllReturns.Keys(lReturnIndex))
                            If Not CurDepVar Is Nothing Then
                                'set up X matrix
                                j = CurDepVar.XiVector.Count
                                ' One-based column vector x (and its transpose XVEC0) whose first
                                ' entry is 1 for the intercept; the remaining entries come from
                                ' the XiVector expressions.
                                ReDim Xvec(j, 1)
                                ReDim XVEC0(1, j)
                                Xvec(1, 1) = 1
                                XVEC0(1, 1) = Xvec(1, 1)
                                For i = 2 To CurDepVar.XiVector.Count 'Start with second entry in xivector
                                    lModelParser = New clsMathParser
                                    ' Each expression is evaluated with the site's area and
                                    ' parameter values; an expression that fails to parse leaves
                                    ' its entry at 0.
                                    If lModelParser.StoreExpression(CurDepVar.XiVector.ItemByIndex(i - 1)) Then
                                        For k = 1 To lModelParser.VarTop
                                            If lModelParser(k) = "CONTDA" Or lModelParser(k) = "DRNAREA" Then
                                                lModelParser.Variable(lModelParser(k)) = GetArea(StateMetric)
                                            Else
                                                For Each lParameter In lCurRegion.Region.Parameters
                                                    If lParameter.Abbrev = lModelParser(k) Then
                                                        lModelParser.Variable(lParameter.Abbrev) = lCurRegion.UserParms.ItemByKey(lParameter.NSSName).GetValue(StateMetric)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        Next k
                                        Xvec(i, 1) = lModelParser.Eval
                                        XVEC0(1, i) = Xvec(i, 1)
                                    End If
                                Next i
                                ' The matrix is copied element by element into a Single array so
                                ' mltply can take it with fixed types.
                                XMATRIX = CurDepVar.PopulateMatrix 'MATRIX
                                'ISolate and expand population of matrix into vector xmatrix
                                ReDim XMATRNC(j, j)
                                For i = 1 To j
                                    For k = 1 To j
                                        XMATRNC(i, k) = XMATRIX(i, k)
                                    Next k
                                Next i

                                ReDim Sx(j, 1)
                                ' First Sx = M·x, then SW = xᵀ·Sx, giving the scalar quadratic
                                ' form used with the model variance.
                                Call mltply(Sx, XMATRNC, Xvec, j, j, 1, 1, 1, 1)
                                Call mltply(SW, XVEC0, Sx, 1, j, 1, 1, 1, 1)
                                ' If Variance plus the quadratic form is negative the square root
                                ' is NaN, and that return's bounds and site variance become NaN.
                                SE = Sqrt(CurDepVar.Variance + SW(1, 1))
                                If Double.IsNaN(SE) Then
                                    pSiteVariance(lReturnIndex) = pNaN
                                    xPredinterval(0, lReturnIndex) = pNaN
                                    xPredinterval(1, lReturnIndex) = pNaN
                                Else
                                    pSiteVariance(lReturnIndex) = SE
                                    ' For example, tDist 2 and SE 0.1 give SEqo = 10^0.2 ≈ 1.585;
                                    ' a region discharge of 1000 with BCF 1 gives bounds of about
                                    ' 631 and 1585 before area weighting.
                                    SEqo = 10 ^ (CurDepVar.tDist * SE)
                                    xPredinterval(0, lReturnIndex) += (1 / SEqo) * (lCurRegion.Discharges.ItemByKey(lReturnIndex) / CurDepVar.BCF) * lCurRegion.UserParms.Item(0).GetValue(Project.Metric)
                                    xPredinterval(1, lReturnIndex) += SEqo * (lCurRegion.Discharges.ItemByKey(lReturnIndex) / CurDepVar.BCF) * lCurRegion.UserParms.Item(0).GetValue(Project.Metric)
                                End If
                            End If
                        Next
                        ' Bounds are area-weighted like the discharges, using each region's first
                        ' parameter divided by the total area.
                        xPredinterval(0, lReturnIndex) /= GetArea(Project.Metric)
                        xPredinterval(1, lReturnIndex) /= GetArea(Project.Metric)
                    Else
                        xPredinterval(0, lReturnIndex) = pNaN
                        xPredinterval(1, lReturnIndex) = pNaN
                    End If
                Next
            End If
            Return xPredinterval
        End If
    End Function

    Public Function AllDepVars() As atcCollection
        'Return collection of all depvar names used in this scenario, with values
        'True if every region includes that equation
        Dim NumRegionsWithVar As Integer
        ' Counts, per equation name, how many regions (and linked rural regions) carry it.
        Dim DepVarNames As New atcCollection
        ' Keeps the OrderIndex from the first region that supplied each name; later duplicates do
        ' not overwrite it.
        Dim DepVarIndex As New atcCollection
        Dim SortedDepVars As atcCollection
        ' Starts at the number of regions; urban regions needing rural values add one for each
        ' rural region below.
        NumRegionsWithVar = pUserRegions.Count

        For Each CurRegion As userRegion In pUserRegions
            For Each CurDepVar As nssDepVar In CurRegion.Region.DepVars
                DepVarNames.Increment(CurDepVar.Name)
                If Not DepVarIndex.Keys.Contains(CurDepVar.Name) Then DepVarIndex.Add(CurDepVar.Name, CurDepVar.OrderIndex)
            Next
            ' Rural equations are counted only when the name already appears, so rural-only
            ' equations never enter the list.
            If Urban AndAlso CurRegion.Region.UrbanNeedsRural Then
                For Each CurRuralRegion As userRegion In RuralScenario.pUserRegions
                    For Each CurDepVar As nssDepVar In CurRuralRegion.Region.DepVars
                        If DepVarNames.Keys.Contains(CurDepVar.Name) Then
                            DepVarNames.Increment(CurDepVar.Name)
                        End If
                    Next
                    NumRegionsWithVar += 1
                Next
            End If
        Next
        'now rearrange the dependent variable names to follow
        'the dependent variable index
        SortedDepVars = New atcCollection
        ' Insertion sort by OrderIndex: each name goes before the first entry whose index is not
        ' lower, so equal indexes put the later name first.
        For I As Integer = 0 To DepVarNames.Count - 1
            Dim lName As String = DepVarNames.Keys(I)
            Dim lIndex As Integer = DepVarIndex.ItemByKey(lName)
            Dim lScan As Integer = 0
            Do While lScan < SortedDepVars.Count AndAlso DepVarIndex.ItemByKey(SortedDepVars.Keys(lScan)) < lIndex
                lScan += 1
            Loop
            ' True only when every counted region has the equation. For example, with regions A
            ' (Q2, Q10) and B (Q2), Q2 counts 2 of 2 and is True, while Q10 counts 1 of 2 and is
            ' False.
            Dim lHas As Boolean = (DepVarNames.ItemByIndex(I) = NumRegionsWithVar)
            If lScan = SortedDepVars.Count Then 'Append at end of list
                SortedDepVars.Add(lName, lHas)
            ElseIf SortedDepVars.Keys(lScan) <> lName Then 'Insert in list
                SortedDepVars.Insert(lScan, lName, lHas)
            End If
        Next
        Return SortedDepVars
    End Function

    Public Overloads Function Intervals(ByVal aAllReturns As atcCollection) As Double()
        Dim lIntervals(aAllReturns.Count - 1) As Double

        For lReturnIndex As Integer = 0 To aAllReturns.Count - 1
            ' Each key is turned into a number through nssDepVar.GetNumericInterval;
            ' findRuralValue matches against these.
            lIntervals(lReturnIndex) = nssDepVar.GetNumericInterval(aAllReturns.Keys(lReturnIndex))
        Next
        Return lIntervals
    End Function

    ''' <summary>
    ''' Holds the Discharges result for the whole collection given on the first call; reset only
    ''' when Project.Metric changes.
    ''' </summary>
    Dim pDischargeCache As List(Of Double)
    Dim pDischargeCacheMetric As Boolean
    ''' <summary>
    ''' The first call computes and caches all discharges, in the project's units. Later calls read
    ''' that cache, whatever collection they pass, until the project's units change.
    ''' </summary>
    Public Function Discharge(ByVal IntervalIndex As Integer, ByVal aAllReturns As atcCollection) As Double

        If pDischargeCache Is Nothing OrElse pDischargeCacheMetric <> Project.Metric Then
            pDischargeCacheMetric = Project.Metric
            pDischargeCache = New List(Of Double)
            pDischargeCache.AddRange(Discharges(aAllReturns))
        End If

        ' Any index outside the cached list, including negative ones, gives NaN instead of
        ' raising.
        If IntervalIndex < 0 OrElse Not IntervalIndex < pDischargeCache.Count Then Return pNaN

        Return pDischargeCache(IntervalIndex)
    End Function

    'Urban scenario no longer accesses current user parms to locate rural scenario
    '           rural scenario doesn't compute discharge on same units as specific urban discharge 
    Private Function findRuralValue(ByVal ReturnPeriod As String, ByVal WantMetric As Boolean) As Object 'Variant
        ' Finds the rural discharge whose numeric interval matches this return name and converts
        ' it from the project's units to WantMetric. Returns NaN and appends to the error text
        ' when no rural scenario is linked.
        Dim i As Integer
        Dim Value As Single
        Dim lIntervals() As Double
        Dim lDischarge As Double
        Dim lAllReturns As atcCollection

        If RuralScenario Is Nothing Then 'No rural scenario assigned
            pErrorDescription &= "No rural flow value available for urban computation" & vbCrLf
            Return pNaN
        End If

        ' A "PK" prefix is stripped, so "PK100" is compared as 100; other names are converted to a
        ' number directly.
        If Left(ReturnPeriod, 2) = "PK" Then
            Value = Mid(ReturnPeriod, 3)
        Else
            Value = ReturnPeriod
        End If

        ' The rural scenario's own full equation list is used, so its cached discharges cover all
        ' of its returns.
        lAllReturns = RuralScenario.AllDepVars
        lIntervals = RuralScenario.Intervals(lAllReturns)

        For i = LBound(lIntervals) To UBound(lIntervals)
            ' Matches within 0.001, so a rural interval of 100.0004 still pairs with 100.
            If Math.Abs(lIntervals(i) - Value) < 0.001 Then
                lDischarge = RuralScenario.Discharge(i, lAllReturns)
                Return Project.DB.FlowUnits.Convert(lDischarge, Project.Metric, WantMetric)
            End If
        Next
        Return pNaN
    End Function

    ''' <summary>
    ''' Applies the scenario's weighting to the unweighted discharges, one return at a time. ROI
    ''' scenarios get an array of zeros.
    ''' </summary>
    Public Function WeightedDischarges(ByVal aAllReturns As atcCollection) As Double()
        Dim lDischarges() As Double 'unweighted discharges, in the project's units
        Dim lEquivYears() As Double 'equivalent years
        Dim i As Integer
        Dim DepVarName As String
        Dim lWeightedDischarges(aAllReturns.Count - 1) As Double

        lDischarges = Me.Discharges(aAllReturns)
        lEquivYears = Me.EquivalentYears(aAllReturns)
        If Not ROI Then
            For i = 0 To lWeightedDischarges.Length - 1 'Loop through all discharge values
                DepVarName = aAllReturns.Keys.Item(i)
                For Each CurRegion As userRegion In UserRegions
                    Dim CurDepVar As nssDepVar = CurRegion.Region.DepVarByName(DepVarName)
                    If Not CurDepVar Is Nothing Then
                        ' Uses the first region that has the equation, with that region's state
                        ' units for the area, and that return's entry from Variances.
                        lWeightedDischarges(i) = Weight.WeightedEstimate(CurDepVar.Name, lDischarges(i), _
                                                                            lEquivYears(i), GetArea(CurRegion.Region.State.Metric), CurDepVar.ExpDA, Variances(aAllReturns)(i))
                        Exit For 'all regions should yield the same answer
                    End If
                Next
            Next
        End If
        Return lWeightedDischarges
    End Function

    ''' <summary>
    ''' Reads the ClimateFactor table into pCF, one row per record with columns x, y, C2, C25 and
    ''' C100.
    ''' </summary>
    Private Sub SetCF()
        Dim rsClimateFactor As dao.Recordset

        rsClimateFactor = Project.DB.DB.OpenRecordset("ClimateFactor", dao.RecordsetTypeEnum.dbOpenDynaset)
        With rsClimateFactor
            Try
                ' Moving to the last record makes the DAO dynaset report its full RecordCount,
                ' which sizes the array.
                .MoveLast()
                ReDim pCF(.RecordCount - 1, 4)
                .MoveFirst()
                Do Until .EOF = True
                    ' AbsolutePosition is the zero-based record number, used directly as the row
                    ' index.
                    pCF(.AbsolutePosition, 0) = .Fields("x").Value
                    pCF(.AbsolutePosition, 1) = .Fields("y").Value
                    pCF(.AbsolutePosition, 2) = .Fields("C2").Value
                    pCF(.AbsolutePosition, 3) = .Fields("C25").Value
                    pCF(.AbsolutePosition, 4) = .Fields("C100").Value
                    .MoveNext()
                Loop
            Finally
                ' The recordset is closed even if reading a field throws.
                .Close()
            End Try
        End With
    End Sub

    Public Function MaxFloodEnvelope(ByVal WantMetric As Boolean) As Double
        ' Only regions 1 through 17 with a positive area produce a value; otherwise the function
        ' returns 0.
        If pArea > 0 And RegCrippenBue >= 1 And RegCrippenBue <= 17 Then

            ' The envelope is computed from the area in English units and then converted with unit
            ' entry "13" into the requested system.
            MaxFloodEnvelope = Project.DB.Units.Item("13").Convert(CrippenBueMaxFloodEnvelope(GetArea(False), RegCrippenBue), False, WantMetric)

        End If
    End Function

    ''' <summary>
    ''' Multiplies two one-based Single matrices: Prod(i, n) is the sum over k of Xmat(i, k) *
    ''' Ymat(k, n) for i up to k1, n up to k3 and k up to k2.
    ''' </summary>
    Private Sub mltply(ByRef Prod As Single(,), ByRef Xmat As Single(,), ByRef Ymat As Single(,), ByRef k1 As Integer, ByRef k2 As Integer, ByRef k3 As Integer, ByRef N1 As Integer, ByRef N2 As Integer, ByRef N3 As Integer)
        Dim i, k, N As Integer
        Dim Sum As Single
        For i = 1 To k1
            For N = 1 To k3
                Sum = 0
                For k = 1 To k2
                    Sum += Xmat(i, k) * Ymat(k, N)
                Next k
                Prod(i, N) = Sum 'must redim Prod in calling module
            Next N
        Next i
    End Sub

    ''' <summary>
    ''' Builds the multi-line table: a header chosen by mode, then one aligned row per shown return,
    ''' then optional notes. The number of rows follows the discharges array.
    ''' </summary>
    Public Function EstimateString() As String
        'return an estimate string to use as the tool-tip/watermark fields
        Dim lDepVars As atcCollection = AllDepVars()
        Dim lDischarges() As Double
        Dim lPredictionIntervals(,) As Double = New Double(,) {}
        Dim lPredErr() As Double
        Dim lEstErr() As Double
        Dim lStdErr() As Double
        Dim lStdErrPlus() As Double
        Dim lEquivYears() As Double
        Dim i As Short
        Dim lIntervalString() As String
        Dim lDisString() As String
        Dim lErrorString() As String
        Dim lEquivYearsString() As String
        Dim lPredIntsLo() As String = New String() {}
        Dim lPredIntsHi() As String = New String() {}
        Dim lPercentCorrect() As Double = New Double() {}
        Dim lNumIntervals As Short
        Dim TempString As String
        Dim UnitsString As String
        Dim DescriptorString As String
        Dim TempLen As Short
        Dim lAllDataCodes As Boolean
        Dim lSomeEquivYears As Boolean
        Dim lPredErrOut As Boolean
        Dim lEstErrOut As Boolean
        Dim OutputMetric As Boolean = Project.Metric

        ' The unit label comes from the first region's first equation and is fitted to 9
        ' characters; for example "cfs" becomes five spaces, "cfs" and one space.
        UnitsString = CStr(UserRegions.Item(0).Region.DepVars(0).Units.Abbrev(OutputMetric))
        TempLen = CShort(Len(UnitsString))
        If TempLen > 9 Then
            UnitsString = Left(UnitsString, 9)
        ElseIf TempLen < 9 Then
            UnitsString = Space(8 - TempLen) & UnitsString & " "
        End If

        lAllDataCodes = True
        ' ROI tables always include prediction intervals; low-flow tables for state code "47" omit
        ' the standard-error columns.
        If ROI Then
            If LowFlow AndAlso Project.State.Code = "47" Then
                DescriptorString = "                Value,   Pred. Intervals   Equivalent" & vbCrLf & _
                    "Statistic    " & UnitsString & "      Low     High     Years"
            Else
                DescriptorString = "                Value,   Pred. Intervals   Standard Error    Equivalent" & vbCrLf & _
                    "Statistic    " & UnitsString & "      Low     High     (-%)    (+%)    Years"
            End If
            lDischarges = Discharges(lDepVars)
            lStdErrPlus = StdErrorPlus()
            lStdErr = StdError(lDepVars)
            lEquivYears = EquivalentYears(lDepVars)
            lPredictionIntervals = PredInts(lDepVars)
        Else
            ' Low-flow and probability equations show raw discharges; other cases show weighted
            ' ones.
            If LowFlow Or ProbEqtn Then
                lDischarges = Discharges(lDepVars)
            Else
                lDischarges = WeightedDischarges(lDepVars)
            End If
            lStdErrPlus = Nothing
            lEquivYears = EquivalentYears(lDepVars)
            ' Weight type 2 supplies its own standard errors, replacing the regional ones.
            If Weight.WeightType = 2 Then
                lStdErr = Weight.StandardError
            Else
                lStdErr = StdError(lDepVars)
            End If
            If ProbEqtn Then
                lPercentCorrect = PercentCorrect(lDepVars)
            End If
            lPredErr = PredictionError(lPredErrOut, lDepVars)
            lEstErr = EstimateError(lEstErrOut, lDepVars)
            ' Prediction error takes priority over estimate error; either one overwrites the
            ' standard-error values shown in the column.
            If lPredErrOut Then
                For i = 0 To UBound(lStdErr)
                    lStdErr(i) = lPredErr(i)
                Next
            ElseIf lEstErrOut Then
                For i = 0 To UBound(lStdErr)
                    lStdErr(i) = lEstErr(i)
                Next
            End If
            If LowFlow Then
                TempString = "                                "
                DescriptorString = "Statistic        Value Units    "
            Else
                TempString = "                 Value,"
                DescriptorString = "Statistic"
                ' Centres the unit label in a 19-character field after "Statistic".
                DescriptorString &= Space((19 - Len(UnitsString)) / 2) & UnitsString
            End If
            ' Prediction intervals are only computed and shown without weighting and with all
            ' parameters in range.
            If UsePredInts And Weight.WeightType = WeightTypes.None And Not ParmOutOfRange Then
                lPredictionIntervals = PredInts(lDepVars)
                DescriptorString = TempString & "  Pred. Intervals   Standard  Equivalent" & vbCrLf & _
                    DescriptorString & "     Low     High   Error, %  Years"
            Else 'no prediction intervals
                If Not ParmOutOfRange Then
                    DescriptorString = TempString & "  Standard  Equivalent" & vbCrLf & _
                    DescriptorString & "  Error, %  Years"
                Else
                    DescriptorString = TempString & vbCrLf & DescriptorString
                End If

            End If
        End If

        ' Weighting other than type 2 leaves no error values, so the "Standard Error" heading
        ' words are removed.
        If Weight.WeightType > WeightTypes.None And Not Weight.WeightType = 2 Then
            DescriptorString = ReplaceString(DescriptorString, "Standard  ", "")
            DescriptorString = ReplaceString(DescriptorString, "Error, %  ", "")
        End If

        ' Weight types above 1 drop the equivalent-years heading.
        If Weight.WeightType > 1 Then
            DescriptorString = ReplaceString(DescriptorString, "Equivalent", "")
            DescriptorString = ReplaceString(DescriptorString, "Years", "")
        End If

        If lPredErrOut Then
            ' Relabels the error heading to match whichever error array filled the column.
            DescriptorString = ReplaceString(DescriptorString, "   Standard ", "  Prediction ")
            DescriptorString = ReplaceString(DescriptorString, "Years", " Years")
        ElseIf lEstErrOut Then
            DescriptorString = ReplaceString(DescriptorString, "Standard", "Estimate")
        End If

        If ProbEqtn Then
            ' Probability equations show percent correct in the error column, so the heading words
            ' are swapped.
            DescriptorString = ReplaceString(DescriptorString, "Standard", "Percent")
            DescriptorString = ReplaceString(DescriptorString, "Error, %", "Correct")
        End If

        lNumIntervals = lDischarges.Length
        ReDim lIntervalString(lNumIntervals - 1)
        ReDim lDisString(lNumIntervals - 1)
        ReDim lErrorString(lNumIntervals - 1)
        If UsePredInts AndAlso Weight.WeightType = WeightTypes.None Then
            ReDim lPredIntsLo(lNumIntervals - 1)
            ReDim lPredIntsHi(lNumIntervals - 1)
        End If
        ReDim lEquivYearsString(lNumIntervals - 1)

        lSomeEquivYears = False
        For i = 0 To lNumIntervals - 1
            ' Rows are kept for values above -1 and for NaN; anything else gets an empty label and
            ' is skipped when the output is assembled.
            If lDischarges(i) > -1 OrElse Double.IsNaN(lDischarges(i)) Then

                If ROI Then
                    If LowFlow Then
                        ' ROI labels come from the state's ROI flow statistic codes by position.
                        lIntervalString(i) = UserRegions.Item(0).Region.State.ROILowData.FlowStats(i).code
                    Else
                        lIntervalString(i) = UserRegions.Item(0).Region.State.ROIPeakData.FlowStats(i).code
                    End If
                Else
                    ' With aliases on, the first region carrying the equation supplies the label;
                    ' otherwise the equation name is used.
                    If Project.UseAlias Then
                        For Each CurRegion As userRegion In UserRegions
                            Dim CurDepVar As nssDepVar = CurRegion.Region.DepVarByName(lDepVars.Keys(i))
                            If Not CurDepVar Is Nothing Then
                                lIntervalString(i) = CurDepVar.AliasName
                                Exit For
                            End If
                        Next
                    Else
                        lIntervalString(i) = lDepVars.Keys(i)
                    End If
                End If
                If IsNumeric(lIntervalString(i)) Then
                    ' Numeric labels are rounded to 3 significant digits; other labels are padded
                    ' to 11 characters.
                    lIntervalString(i) = CStr(SignificantDigits(CDbl(lIntervalString(i)), 3)).Replace("NaN", "")
                ElseIf Len(lIntervalString(i)) < 11 Then
                    lIntervalString(i) &= Space(11 - Len(lIntervalString(i)))
                End If
                ' Decimal alignment of labels is done only when every label is numeric.
                If Not IsNumeric(lIntervalString(i)) Then lAllDataCodes = False

                'set discharges
                lDisString(i) = CStr(SignificantDigits(lDischarges(i), 3)).Replace("NaN", "")
                If ParmOutOfRange = False Then
                    If UsePredInts AndAlso Weight.WeightType = WeightTypes.None Then
                        lPredIntsLo(i) = CStr(SignificantDigits(lPredictionIntervals(0, i), 3)).Replace("NaN", "")
                        lPredIntsHi(i) = CStr(SignificantDigits(lPredictionIntervals(1, i), 3)).Replace("NaN", "")
                    End If

                    'If StdErr > 4, use 2 sig digits
                    If ProbEqtn Then
                        lErrorString(i) = CStr(SignificantDigits(lPercentCorrect(i), 3)).Replace("NaN", "")
                    Else
                        If lStdErr(i) <= 0 And Not ROI Then
                            lErrorString(i) = ""
                        Else
                            ' Values under 5 are taken as log-unit errors: they keep 3 significant
                            ' digits and the heading becomes "Err, log". Larger values, ROI and
                            ' probability cases use 2 digits.
                            If lStdErr(i) < 5 And Not (ROI Or ProbEqtn) Then
                                lErrorString(i) = CStr(SignificantDigits(lStdErr(i), 3)).Replace("NaN", "")
                                DescriptorString = ReplaceString(DescriptorString, "Error, %", "Err, log")
                            Else 'std err > 5 or ROI or ProbEqtn
                                lErrorString(i) = CStr(SignificantDigits(lStdErr(i), 2)).Replace("NaN", "")
                                If ROI Then
                                    If lStdErrPlus(i) > 0 Then
                                        ' In ROI mode, a positive plus-side error is appended
                                        ' after the minus-side value, making two columns.
                                        lErrorString(i) = "  " & lErrorString(i) & "      " & SignificantDigits(lStdErrPlus(i), 2).ToString.Replace("NaN", "")
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'fill eqv. years string
                    If lEquivYears(i) = 0 OrElse Double.IsNaN(lEquivYears(i)) OrElse Weight.WeightType = 2 Then
                        ' Zero, NaN or weight type 2 leaves the cell blank; one filled cell keeps
                        ' the heading.
                        lEquivYearsString(i) = ""
                    Else
                        lEquivYearsString(i) = SignificantDigits(lEquivYears(i), 2)
                        lSomeEquivYears = True
                    End If
                End If
            Else
                lIntervalString(i) = ""
            End If
        Next

        ' With no equivalent years anywhere, the heading words are removed and the column is left
        ' off each row.
        If Not lSomeEquivYears Then
            DescriptorString = ReplaceString(DescriptorString, "Equivalent", "")
            DescriptorString = ReplaceString(DescriptorString, "Years", "")
        End If

        If lAllDataCodes Then DecimalAlign(lIntervalString, True, True, 7)
        If LowFlow Then
            ' Field widths differ for low-flow and peak tables so values line up under their
            ' headings.
            DecimalAlign(lDisString, True, True, 11)
        Else
            DecimalAlign(lDisString, True, True, 12)
        End If
        If pExtrapolated Then 'add * next to interval Value
            ' Replaces the last character of the last discharge with an asterisk, which the
            ' footnote below explains.
            TempLen = CShort(Len(lDisString(lNumIntervals - 1)) - 1)
            lDisString(lNumIntervals - 1) = Left(lDisString(lNumIntervals - 1), TempLen) & "*"
        End If
        DecimalAlign(lEquivYearsString, True, True, 10)
        If UsePredInts AndAlso Weight.WeightType = WeightTypes.None Then
            DecimalAlign(lPredIntsLo, True, True, 9)
            DecimalAlign(lPredIntsHi, True, True, 9)
        End If
        If Weight.WeightType = WeightTypes.None Or Weight.WeightType = 2 Then
            ' Error strings are aligned only when they exist: without weighting, or with weight
            ' type 2.
            DecimalAlign(lErrorString, True, True, 8)
        End If

        EstimateString = DescriptorString
        For i = 0 To lNumIntervals - 1
            If Not (lIntervalString(i).Length = 0) Then
                EstimateString &= vbCrLf & lIntervalString(i)
                ' Only equations present in every region print their values; others show just the
                ' label.
                If AllDepVars.ItemByIndex(i) Then 'print out all values
                    If LowFlow And Not ROI Then
                        Dim lDepVar As nssDepVar = UserRegions.Item(0).Region.DepVarByName(AllDepVars.Keys(i))
                        If lDepVar IsNot Nothing Then
                            UnitsString = lDepVar.Units.Abbrev(OutputMetric)
                        Else
                            UnitsString = ""
                        End If
                        TempLen = CShort(Len(UnitsString))
                        If TempLen > 9 Then
                            UnitsString = Left(UnitsString, 9)
                        ElseIf TempLen < 9 Then
                            ' Low-flow rows carry their own unit label, padded to 9 characters
                            ' with one leading space.
                            UnitsString = " " & UnitsString & Space(8 - TempLen)
                        End If
                    Else
                        UnitsString = ""
                    End If
                    If UsePredInts AndAlso Weight.WeightType = WeightTypes.None Then
                        If LowFlow AndAlso Project.State.Code = "47" Then
                            ' For state code "47" low-flow rows the error column is left out,
                            ' matching that header.
                            EstimateString &= lDisString(i) & UnitsString & lPredIntsLo(i) & lPredIntsHi(i)
                        Else
                            EstimateString &= lDisString(i) & UnitsString & lPredIntsLo(i) & lPredIntsHi(i) & Space(2) & lErrorString(i)
                        End If
                    Else
                        EstimateString &= lDisString(i) & UnitsString & lErrorString(i)
                    End If
                    If lSomeEquivYears Then
                        EstimateString &= lEquivYearsString(i)
                    End If
                End If
            End If
        Next
        If pExtrapolated Then
            EstimateString &= vbCrLf & vbCrLf & "  *Extrapolated value"
        End If

        If RegCrippenBue > 0 Then
            ' Adds the Crippen-Bue maximum in output units; NaN is shown as "N/A".
            EstimateString &= vbCrLf & "maximum: " & SignificantDigits(MaxFloodEnvelope(OutputMetric), 3).ToString.Replace("NaN", "N/A") & " (for C&B region " & CStr(RegCrippenBue) & ")"
        End If

        If Len(pErrorDescription) > 0 Then
            ' Going through ErrorDescription clears the accumulated text once it is shown.
            EstimateString &= vbCrLf & Me.ErrorDescription
        End If
    End Function

    ''' <summary>
    ''' Reads a lower-triangular matrix from a binary file holding a type flag, a value count and a
    ''' checksum total, then mirrors it into a full symmetric array.
    ''' </summary>
    Private Sub GetMatrixBinary(ByVal MatType As Short, ByRef MatVar As Object) '  VARIANT
        Dim FileNum As Integer
        Dim i, j As Integer
        Dim lValueCount As Integer
        Dim lValuesRead As Integer
        Dim lMatrixType As Short
        Dim filename As String 'file name with path
        Dim dimension As Integer 'dimension of matrix
        Dim tempshrt As Short 'short integer in file
        Dim tempsng As Single
        Dim total As Single
        Dim TestTotal As Single

        If MatType = 1 Then
            filename = FindFile("Please locate ROI RHO binary file", Project.State.Abbrev & ".rho.bin", "", "", False, False, 1)
        Else
            filename = FindFile("Please locate ROI REC binary file", Project.State.Abbrev & ".rec.bin", "", "", False, False, 1)
        End If
        ' FreeFile gives an unused file number for the legacy FileOpen and FileGet calls.
        FileNum = FreeFile ' next file number

        FileOpen(FileNum, filename, OpenMode.Binary)
        FileGet(FileNum, lMatrixType) 'is matrix single or integer?
        FileGet(FileNum, lValueCount) 'how many sngs are there?
        FileGet(FileNum, total) 'sum of sngs in file
        ' The value count is a triangle number; for example 10 values give Fix(Sqrt(20)) - 1 = 3,
        ' so a 4-by-4 array takes rows of 1, 2, 3 and 4 values.
        dimension = CInt(Fix(Sqrt(2 * lValueCount)) - 1) 'so dimension = i(i+1)/2 = integer(i + (1/2)^2 - 1/2)
        ReDim MatVar(dimension, dimension) 'return uninitialized at this point

        ' Type 1 stores Singles; any other type stores Shorts. Both are read row by row up to the
        ' diagonal.
        If lMatrixType = 1 Then 'single precision matrix
            For i = 0 To UBound(MatVar)
                For j = 0 To i
                    FileGet(FileNum, tempsng)
                    MatVar(i, j) = tempsng 'single to double
                    lValuesRead += 1
                    TestTotal += tempsng
                Next
            Next
        Else 'integer precision matrix
            For i = 0 To UBound(MatVar)
                For j = 0 To i
                    FileGet(FileNum, tempshrt)
                    MatVar(i, j) = tempshrt 'integer to double
                    lValuesRead += 1
                    TestTotal += tempshrt
                Next
            Next
        End If
        FileClose(FileNum)
        ' The count and a running sum must both match the header; on a mismatch a message is shown
        ' and the upper triangle is left unfilled.
        If lValueCount <> lValuesRead Or Abs(total - TestTotal) > 0.001 Then
            Call ssMessageBox("PROBLEM: read different count or total of values than expected from binary matrix file!", MsgBoxStyle.Exclamation, "NSS")
        Else 'if all read correctly, copy low triangle into upper
            For i = 0 To UBound(MatVar)
                For j = 0 To i
                    MatVar(j, i) = MatVar(i, j)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Computes the area-weighted discharge for each selected return, in the project's units. It
    ''' also saves per-region discharges and the ROI or probability side results for the other
    ''' methods. Errors are caught, appended to the error text and shown, and whatever was computed
    ''' so far is returned.
    ''' </summary>
    Public Function Discharges(ByVal aAllReturns As atcCollection) As Double()
        Dim RegionIndex As Integer = -1
        Dim ReturnIndex As Integer = -1
        Dim OutputMetric As Boolean
        Dim lEquationValue As Double
        Dim lRegionDischarge As Double
        Dim msg As String
        ' Records the current step so the error message can say where a failure happened.
        Dim Stat As String = "Init"
        Dim xMatrix 'VARIANT returned from PopulateMatrix
        Dim lVariance As Double
        Dim IntervalDischarge(0) As Double
        Dim lRegionROIDischarges() As Double
        Dim lX() As Double = New Double() {}
        Dim ModelParser As clsMathParser
        Dim p As nssParameter
        Dim CurUserVal As Double
        Try
            ' Cleared on every run so a previous extrapolation is not reported for new results.
            pExtrapolated = False 'set again below when this run extrapolates the 500-year value
            If ROI Then
                ReDim IntervalDischarge(aAllReturns.Count - 1)
                ReDim lRegionROIDischarges(aAllReturns.Count - 1)
                OutputMetric = Project.State.Metric
                RegionIndex = 0
                For Each CurRegion As userRegion In pUserRegions
                    ' The first parameter is temporarily set to the whole scenario area for the
                    ' ROI computation and restored afterwards, because it is also used as the
                    ' region's weight.
                    CurUserVal = CurRegion.UserParms.Item(0).Getvalue(OutputMetric)
                    CurRegion.UserParms.Item(0).Setvalue(GetArea(OutputMetric), OutputMetric) 'set drainage area in output units
                    Try
                        ' These saved arrays are the ones EquivalentYears, StdError, StdErrorPlus
                        ' and PredInts return in ROI mode.
                        lRegionROIDischarges = ComputeROIdischarge(Me, RegionIndex, pSaveEquivYears, pSaveStdError, pSaveStdErrorPlus, pSavePredInts, pZeroAdjusted)
                    Catch e As Exception
                        msg = e.Message
                        Call ssMessageBox(msg, MsgBoxStyle.OkOnly, "NSS")
                    End Try
                    CurRegion.UserParms.Item(0).Setvalue(CurUserVal, OutputMetric)
                    For ReturnIndex = 0 To aAllReturns.Count - 1
                        If aAllReturns.Item(ReturnIndex) Then
                            ' ROI results come in state units, so results and saved bounds are
                            ' converted when the project differs; for example 100 becomes 2.8317
                            ' when converting to metric.
                            IntervalDischarge(ReturnIndex) += lRegionROIDischarges(ReturnIndex) * CurRegion.UserParms.Item(0).GetValue(OutputMetric) / GetArea(OutputMetric)
                            If OutputMetric <> Project.Metric Then 'If not same, convert from English to Metric
                                If Project.Metric Then 'need to convert English to Metric
                                    IntervalDischarge(ReturnIndex) *= 0.028317
                                    pSavePredInts(0, ReturnIndex) *= 0.028317
                                    pSavePredInts(1, ReturnIndex) *= 0.028317
                                Else 'need to convert Metric to English
                                    IntervalDischarge(ReturnIndex) /= 0.028317
                                    pSavePredInts(0, ReturnIndex) /= 0.028317
                                    pSavePredInts(1, ReturnIndex) /= 0.028317
                                End If
                            End If
                        Else
                            IntervalDischarge(ReturnIndex) = pNaN
                            pSavePredInts(0, ReturnIndex) = pNaN
                            pSavePredInts(1, ReturnIndex) = pNaN
                        End If
                    Next
                    RegionIndex += 1
                Next
            ElseIf pUserRegions.Count > 0 Then
                ReDim IntervalDischarge(aAllReturns.Count - 1)

                ' The national urban region's state sets the units in which parameter values are
                ' read and equations evaluated.
                If pUserRegions.Item(0).Region.Name = Project.NationalUrban.Name Then
                    OutputMetric = Project.NationalUrban.State.Metric
                Else
                    OutputMetric = Project.State.Metric
                End If

                ' Resized before the loop so each return can store its standard error and logistic
                ' bounds.
                If ProbEqtn Then
                    ReDim pSaveStdError(aAllReturns.Count - 1)
                    ReDim pSavePredInts(1, aAllReturns.Count - 1)
                End If

                Stat = "For ReturnIndex = 0 To FirstReturns.Count-1"
                For ReturnIndex = 0 To aAllReturns.Count - 1
                    If aAllReturns.Item(ReturnIndex) Then
                        Stat = "IntervalDischarge(ReturnIndex) = 0"
                        IntervalDischarge(ReturnIndex) = 0
                        Dim lCurTDist As Double = GetNaN()
                        Dim lTDistsDiffer As Boolean = False
                        Stat = "For Each CurRegion In pUserRegions"
                        For Each CurRegion As userRegion In pUserRegions
                            Stat = "Set CurRegion = pUserRegions(RegionIndex)"
                            ' Per-region discharges are cleared while processing return 0, so
                            ' PredInts later sees only this run's values; this happens only when
                            ' return 0 is selected.
                            If ReturnIndex = 0 Then CurRegion.Discharges.Clear()

                            Stat = "DepVarByName(lAllReturns.Keys(ReturnIndex))"
                            Dim CurDepVar As nssDepVar = CurRegion.Region.DepVarByName(aAllReturns.Keys(ReturnIndex))
                            If CurDepVar Is Nothing Then
                                IntervalDischarge(ReturnIndex) = pNaN
                            Else
                                ModelParser = New clsMathParser
                                lEquationValue = 0 'an equation that can't be parsed gives 0, so a missing 500-year value is extrapolated
                                If ModelParser.StoreExpression(CurDepVar.Equation) Then 'Equation could be parsed
                                    ' For probability equations with intervals, lX collects each
                                    ' variable's value for the variance formula below.
                                    If ProbEqtn AndAlso UsePredInts Then
                                        ReDim lX(ModelParser.VarTop)
                                    End If
                                    For VarIndex As Integer = 1 To ModelParser.VarTop
                                        If ModelParser(VarIndex) = "CONTDA" Or ModelParser(VarIndex) = "DRNAREA" Then
                                            ModelParser.Variable(VarIndex) = GetArea(OutputMetric)
                                        ElseIf UCase(ModelParser(VarIndex)) = "RURAL_DIS" Then
                                            ' Urban equations use the matching rural discharge; a
                                            ' -999 or NaN result makes this return NaN and skips
                                            ' its remaining regions.
                                            ModelParser.Variable(VarIndex) = findRuralValue(aAllReturns.Keys(ReturnIndex), OutputMetric)
                                            If ModelParser.Variable(VarIndex) = -999 OrElse Double.IsNaN(ModelParser.Variable(VarIndex)) Then
                                                IntervalDischarge(ReturnIndex) = pNaN
                                                GoTo Next_Return
                                            End If
                                        ElseIf UCase(ModelParser(VarIndex)) = "RURAL_DA" Then
                                            ModelParser.Variable(VarIndex) = RuralScenario.GetArea(OutputMetric)
                                        Else
                                            For Each p In CurRegion.Region.Parameters
                                                If p.Abbrev = ModelParser(VarIndex) Then
                                                    ModelParser.Variable(p.Abbrev) = CurRegion.UserParms.ItemByKey(p.NSSName).GetValue(OutputMetric)
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                        If ProbEqtn AndAlso UsePredInts Then
                                            lX(VarIndex) = ModelParser.Variable(VarIndex)
                                            'If x = ln(y/(1-y)) then x was computed before this conversion
                                            'revert to y for prediction interval computations
                                            Dim TempInt As Integer = InStr(CurDepVar.Equation, ModelParser(VarIndex))
                                            ' The variable is log-transformed when "ln(" appears
                                            ' in the four characters before its first occurrence
                                            ' in the equation text.
                                            If TempInt > 4 Then
                                                If InStr(Mid(CurDepVar.Equation, TempInt - 4, 4), "ln(") > 0 Then
                                                    lX(VarIndex) = Log(lX(VarIndex))
                                                End If
                                            End If
                                        End If
                                    Next VarIndex
                                    lEquationValue = ModelParser.Eval
                                ElseIf Len(CurDepVar.Equation) > 0 And InStr(CurDepVar.Name, "500") = 0 Then
                                    'try to get 500 yr value later if not specified
                                    MsgBox("Could not parse: " & CurDepVar.Equation, MsgBoxStyle.OkOnly, "NSS Problem")
                                End If
                                lRegionDischarge = lEquationValue
                                If ProbEqtn AndAlso UsePredInts Then
                                    ' Builds the variance as the quadratic form of (1, lX(1),
                                    ' lX(2), ...) with the model matrix: the diagonal terms plus
                                    ' twice each off-diagonal product.
                                    xMatrix = CurDepVar.PopulateMatrix
                                    lVariance = xMatrix(1, 1)
                                    For VarIndex As Integer = 1 To ModelParser.VarTop
                                        lVariance += xMatrix(VarIndex + 1, VarIndex + 1) * lX(VarIndex) ^ 2 + 2 * lX(VarIndex) * xMatrix(VarIndex + 1, 1)
                                        For j As Integer = VarIndex To 2 Step -1
                                            lVariance += 2 * lX(VarIndex) * lX(j - 1) * xMatrix(j, VarIndex + 1)
                                        Next j
                                    Next
                                End If

                                Stat = "IntervalDischarge(ReturnIndex) = ..."
                                ' Adds this region's share: its discharge times its area
                                ' parameter, divided by the total area.
                                IntervalDischarge(ReturnIndex) += (lRegionDischarge * CurRegion.UserParms.Item(0).GetValue(OutputMetric)) / GetArea(OutputMetric)
                                'temporarily compute flows and intervals in original units (metric if metric state)
                                'thus convert at end of subroutine
                                If OutputMetric <> Project.Metric And Not ProbEqtn Then
                                    If Project.Metric Then 'need to convert English to Metric
                                        lRegionDischarge *= 0.028317
                                    Else 'need to convert Metric to English
                                        lRegionDischarge /= 0.028317
                                    End If
                                End If
                                ' The region's own discharge is stored in project units
                                ' (probability values unconverted) keyed by return index, for
                                ' PredInts.
                                CurRegion.Discharges.Add(ReturnIndex, lRegionDischarge)

                                ' All regions must share one tDist for the bounds; the first value
                                ' is kept and any later difference raises an error below.
                                If Double.IsNaN(lCurTDist) Then
                                    lCurTDist = CurDepVar.tDist 'for intervals
                                Else
                                    lTDistsDiffer = lTDistsDiffer OrElse Abs(lCurTDist - CurDepVar.tDist) > 0.0000000001
                                End If
                            End If
                        Next
                        If ProbEqtn Then
                            If UsePredInts Then
                                Stat = "Compute Probability - e^Value/(1 + e^Value)"
                                If lTDistsDiffer Then
                                    Throw New ApplicationException("Found different tDist values")
                                End If
                                ' The saved standard error uses the variance from the last region
                                ' processed.
                                pSaveStdError(ReturnIndex) = Sqrt(lVariance)
                                ' Logistic transform of the value's log-odds ± tDist·SE. For example,
                                ' value 0.5 (log-odds 0), tDist 2 and SE 0.5 give 0.269 to 0.731.
                                Dim lLogOdds As Double = Log(IntervalDischarge(ReturnIndex) / (1 - IntervalDischarge(ReturnIndex)))
                                pSavePredInts(0, ReturnIndex) = Exp(lLogOdds - lCurTDist * pSaveStdError(ReturnIndex) _
                                                                   ) / (1 + Exp(lLogOdds - lCurTDist * pSaveStdError(ReturnIndex)))
                                pSavePredInts(1, ReturnIndex) = Exp(lLogOdds + lCurTDist * pSaveStdError(ReturnIndex) _
                                                                    ) / (1 + Exp(lLogOdds + lCurTDist * pSaveStdError(ReturnIndex)))
                            End If
                        Else
                            Stat = "If StateMetric <> Me.Project.Metric"
                            ' Converts the blended discharge from state units to the project's
                            ' units, the same factor as the ROI branch.
                            If OutputMetric <> Project.Metric Then 'If not same, convert from English to Metric
                                If Project.Metric Then 'need to convert English to Metric
                                    IntervalDischarge(ReturnIndex) *= 0.028317
                                Else 'need to convert Metric to English
                                    IntervalDischarge(ReturnIndex) /= 0.028317
                                End If
                            End If
                        End If
                    Else
                        IntervalDischarge(ReturnIndex) = pNaN
                        If ProbEqtn AndAlso UsePredInts Then
                            pSavePredInts(0, ReturnIndex) = pNaN
                            pSavePredInts(1, ReturnIndex) = pNaN
                        End If
                    End If
Next_Return:
                Next
                ' When the last return is a 500-year equation that came out below 0.001, nss500
                ' estimates it from the other discharges and their numeric intervals, and the
                ' asterisk note is enabled.
                If InStr(aAllReturns.Keys.Item(aAllReturns.Count - 1), "500") > 0 AndAlso IntervalDischarge(aAllReturns.Count - 1) < 0.001 Then 'estimate 500 flow
                    Stat = "nss500"
                    IntervalDischarge(aAllReturns.Count - 1) = nss500(IntervalDischarge, Intervals(aAllReturns))
                    pExtrapolated = True
                End If
            End If
        Catch ex As Exception
            msg = "Error: " & ex.Message & vbNewLine & vbNewLine _
                            & Stat & vbNewLine _
                            & "ReturnIndex = " & ReturnIndex & vbNewLine _
                            & "RegionIndex = " & RegionIndex
            ' The message is both kept for EstimateString and shown at once.
            pErrorDescription &= msg
            Call ssMessageBox(msg, MsgBoxStyle.Exclamation, "Error computing discharges")
        End Try
        Return IntervalDischarge
    End Function

    ''' <summary>
    ''' Area-weighted site variance per selected return, taken from prediction error, else estimate
    ''' error, else standard error.
    ''' </summary>
    Public Function Variances(ByVal aAllReturns As atcCollection) As Double()
        'Returns the site variance at this location for the regression equations used to estimate flow and that flow

        Dim lVariance(aAllReturns.Count - 1) As Double
        Dim lReturnIndex As Integer

        'return precomputed values during prediction interval calculations
        If UBound(pSiteVariance) = aAllReturns.Count Then Return pSiteVariance

        For lReturnIndex = 0 To aAllReturns.Count - 1
            If aAllReturns.Item(lReturnIndex) Then
                lVariance(lReturnIndex) = 0
                For Each CurRegion As userRegion In pUserRegions
                    Dim CurDepVar As nssDepVar = CurRegion.Region.DepVarByName(aAllReturns.Keys(lReturnIndex))
                    If Not CurDepVar Is Nothing Then
                        Dim lError As Double = CurDepVar.PreErr
                        ' A non-positive prediction error falls back to the estimate error, and
                        ' then to the standard error.
                        If lError <= 0 Then
                            If CurDepVar.EstErr > 0 Then
                                lError = CurDepVar.EstErr
                            Else
                                lError = CurDepVar.StdErr
                            End If
                        End If
                        ' Turns a percent error into a log variance; for example 50 gives 0.4343 *
                        ' Log10(1.25) ≈ 0.0421.
                        lError = 0.4343 * Log10((lError / 100.0) ^ 2 + 1)
                        lVariance(lReturnIndex) = lVariance(lReturnIndex) + lError * CurRegion.UserParms.Item(0).GetValue(Project.Metric)
                    End If
                Next
                ' Divides by the total area, so regions without the equation simply lower the
                ' weighted value.
                lVariance(lReturnIndex) = lVariance(lReturnIndex) / GetArea(Project.Metric)
            Else
                lVariance(lReturnIndex) = pNaN
            End If
        Next
        Return lVariance
    End Function
End Class
