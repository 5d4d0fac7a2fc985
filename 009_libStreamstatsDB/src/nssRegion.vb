Option Strict Off
Option Explicit On
Imports atcUtility

''' <summary>
''' A region of a state, with its basin parameters (Parameters table) and regression equations
''' (DepVars table), read when first asked for. LowFlowRegnID is not 0 for low-flow equations and
''' below 0 for probability equations; ROIRegnID is not 0 for region-of-influence regions.
''' </summary>
Public Class nssRegion
    Public ID As Integer
    Public Name As String
    Public DB As nssDatabase
    Public State As nssState
    Public Urban As Boolean
    Public UrbanNeedsRural As Boolean 'Urban equations take the flows of a rural scenario
    Public LowFlowRegnID As Integer
    Public ROIRegnID As Integer
    Public PredInt As Boolean 'Prediction intervals can be computed
    Public DataSourceID As Integer

    Private pParameters As atcCollection
    Private pDepVars As atcCollection

    Public ReadOnly Property ROI() As Boolean
        Get
            Return ROIRegnID <> 0
        End Get
    End Property

    ''' <summary>
    ''' nssParameter of each Parameters row of this region, keyed by NSSName, in ParmID order; the
    ''' first is the drainage area. Their region-of-influence flags come from ROIUserParms.
    ''' </summary>
    Public ReadOnly Property Parameters() As atcCollection
        Get
            If pParameters Is Nothing Then
                pParameters = New atcCollection
                Dim rs As DAO.Recordset = DB.DB.OpenRecordset("Parameters")
                Do Until rs.EOF
                    If rs.Fields("RegionID").Value = ID Then
                        Dim lParameter As New nssParameter
                        Dim lLabel As ssStatLabel = DB.StatLabels.ItemByKey(rs.Fields("StatisticLabelID").Value)
                        With lParameter
                            .DB = DB
                            .Region = Me
                            .ID = rs.Fields("ParmID").Value
                            .LabelCode = lLabel.ID
                            .Abbrev = lLabel.Code
                            .NSSName = lLabel.Code
                            .AliasName = lLabel.AliasName
                            .Name = lLabel.Name
                            If Not IsDBNull(rs.Fields("Parameter").Value) Then .Name = rs.Fields("Parameter").Value
                            If Not IsDBNull(rs.Fields("Min").Value) Then .pMin = rs.Fields("Min").Value
                            If Not IsDBNull(rs.Fields("Max").Value) Then .pMax = rs.Fields("Max").Value
                            .ConvFlag = rs.Fields("UnitID").Value
                            .Units = DB.Units(.ConvFlag)
                        End With
                        pParameters.Add(lParameter.NSSName, lParameter)
                    End If
                    rs.MoveNext()
                Loop
                rs.Close()
                ' Region-of-influence flags of the parameters, one ROIUserParms row per label
                rs = DB.DB.OpenRecordset("ROIUserParms")
                Do Until rs.EOF
                    If rs.Fields("RegionID").Value = ID Then
                        For Each lParameter As nssParameter In pParameters
                            If lParameter.LabelCode = rs.Fields("StatisticLabelID").Value Then
                                If Not IsDBNull(rs.Fields("PosNegCorrelation").Value) Then lParameter.CorrelationType = rs.Fields("PosNegCorrelation").Value
                                lParameter.SimulationVar = CBool(rs.Fields("SimVar").Value)
                                lParameter.RegressionVar = CBool(rs.Fields("RegVar").Value)
                            End If
                        Next
                    End If
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
            Return pParameters
        End Get
    End Property

    ''' <summary>
    ''' nssDepVar of each DepVars row of this region, keyed by statistic label, in DepVarID order.
    ''' XiVector holds the comma-separated entries of the XiVector column.
    ''' </summary>
    Public ReadOnly Property DepVars() As atcCollection
        Get
            If pDepVars Is Nothing Then
                pDepVars = New atcCollection
                Dim rs As DAO.Recordset = DB.DB.OpenRecordset("DepVars")
                Do Until rs.EOF
                    If rs.Fields("RegionID").Value = ID Then
                        Dim lDepVar As New nssDepVar
                        Dim lLabel As ssStatLabel = DB.StatLabels.ItemByKey(rs.Fields("StatisticLabelID").Value)
                        With lDepVar
                            .DB = DB
                            .Region = Me
                            .ID = rs.Fields("DepVarID").Value
                            .Name = lLabel.Code
                            .Abbrev = lLabel.Code
                            .AliasName = lLabel.AliasName
                            .Units = lLabel.Units
                            .StdErr = Number(rs, "StdErr", 0)
                            .EstErr = Number(rs, "EstErr", 0)
                            .PreErr = Number(rs, "PreErr", 0)
                            .EquivYears = Number(rs, "EquivYears", 0)
                            .Constant = Number(rs, "Constant", 0)
                            .BCF = Number(rs, "BCF", 1)
                            .tDist = Number(rs, "t", 0)
                            .Variance = Number(rs, "Variance", 0)
                            .ExpDA = Number(rs, "ExpDA", 0)
                            .PercentCorrect = Number(rs, "PercentCorrect", 0)
                            .OrderIndex = Number(rs, "OrderIndex", 0)
                            .Equation = ""
                            If Not IsDBNull(rs.Fields("Equation").Value) Then .Equation = rs.Fields("Equation").Value
                            .XiVectorText = ""
                            If Not IsDBNull(rs.Fields("XiVector").Value) Then .XiVectorText = rs.Fields("XiVector").Value
                            For Each lEntry As String In .XiVectorText.Split(","c)
                                If lEntry.Trim.Length > 0 Then .XiVector.Add(lEntry.Trim)
                            Next
                        End With
                        pDepVars.Add(lDepVar.Name, lDepVar)
                    End If
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
            Return pDepVars
        End Get
    End Property

    ''' <summary>
    ''' The equation for a statistic label, or Nothing when the region has none.
    ''' </summary>
    Public Function DepVarByName(ByVal aName As String) As nssDepVar
        Return DepVars.ItemByKey(aName)
    End Function

    Private Function Number(ByVal rs As DAO.Recordset, ByVal aField As String, ByVal aDefault As Double) As Double
        If IsDBNull(rs.Fields(aField).Value) Then Return aDefault
        Return rs.Fields(aField).Value
    End Function
End Class
