Option Strict Off
Option Explicit On
Imports atcUtility

''' <summary>
''' The equations database. Setting FileName opens it and reads its states and units; sources,
''' statistic types and labels are read when first asked for. Tables read here: STATES (StateCode,
''' St, StateName, Metric), UNITS (UnitID, EnglishLabel, MetricLabel, EnglishAbbrev, MetricAbbrev,
''' Factor), DATASOURCE, STATTYPE, STATLABEL and DBINFO (LastEdited).
''' </summary>
Public Class nssDatabase
    ''' <summary>UnitID of areas and of flows in the UNITS table.</summary>
    Private Const AreaUnitID As Integer = 1
    Private Const FlowUnitID As Integer = 13

    Public State As nssState 'State whose stations and basins are being worked on
    Public StatType As ssStatType 'Statistic type last looked at

    Private pFileName As String
    Private pDB As DAO.Database
    Private pStates As atcCollection
    Private pUnits As ArrayList
    Private pSources As atcCollection
    Private pStatisticTypes As atcCollection
    Private pStatLabels As atcCollection
    Private pLastEdited As String

    ''' <summary>
    ''' Opens the database file; a file that is missing or holds no equations database raises.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return pFileName
        End Get
        Set(ByVal Value As String)
            pDB = DAODBEngine_definst.OpenDatabase(Value)
            pFileName = Value
            pSources = Nothing
            pStatisticTypes = Nothing
            pStatLabels = Nothing
            PopulateUnits()
            PopulateStates()
            Dim lInfo As DAO.Recordset = pDB.OpenRecordset("DBINFO")
            pLastEdited = ""
            If Not lInfo.EOF Then pLastEdited = lInfo.Fields("LastEdited").Value.ToString
            lInfo.Close()
        End Set
    End Property

    Public ReadOnly Property DB() As DAO.Database
        Get
            Return pDB
        End Get
    End Property

    ''' <summary>
    ''' Keyed by the two-digit state code, in the order of the codes.
    ''' </summary>
    Public ReadOnly Property States() As atcCollection
        Get
            Return pStates
        End Get
    End Property

    ''' <summary>
    ''' Each nssUnits sits at the position of its UnitID.
    ''' </summary>
    Public ReadOnly Property Units() As ArrayList
        Get
            Return pUnits
        End Get
    End Property

    Public ReadOnly Property AreaUnits() As nssUnits
        Get
            Return pUnits(AreaUnitID)
        End Get
    End Property

    Public ReadOnly Property FlowUnits() As nssUnits
        Get
            Return pUnits(FlowUnitID)
        End Get
    End Property

    Public ReadOnly Property LastEdited() As String
        Get
            Return pLastEdited
        End Get
    End Property

    ''' <summary>
    ''' ssSource of each DATASOURCE row, keyed by DataSourceID.
    ''' </summary>
    Public ReadOnly Property Sources() As atcCollection
        Get
            If pSources Is Nothing Then
                pSources = New atcCollection
                Dim rs As DAO.Recordset = pDB.OpenRecordset("DATASOURCE")
                Do Until rs.EOF
                    Dim lSource As New ssSource
                    lSource.DB = Me
                    lSource.ID = rs.Fields("DataSourceID").Value
                    If Not IsDBNull(rs.Fields("Citation").Value) Then lSource.Name = rs.Fields("Citation").Value
                    If Not IsDBNull(rs.Fields("CitationURL").Value) Then lSource.URL = rs.Fields("CitationURL").Value
                    pSources.Add(CInt(lSource.ID), lSource)
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
            Return pSources
        End Get
    End Property

    ''' <summary>
    ''' ssStatType of each STATTYPE row, keyed by StatisticTypeCode, each holding its labels.
    ''' </summary>
    Public ReadOnly Property StatisticTypes() As atcCollection
        Get
            If pStatisticTypes Is Nothing Then
                pStatisticTypes = New atcCollection
                Dim rs As DAO.Recordset = pDB.OpenRecordset("STATTYPE")
                Do Until rs.EOF
                    Dim lType As New ssStatType
                    lType.Code = rs.Fields("StatisticTypeCode").Value
                    pStatisticTypes.Add(lType.Code, lType)
                    rs.MoveNext()
                Loop
                rs.Close()
                For Each lLabel As ssStatLabel In StatLabels
                    Dim lType As ssStatType = pStatisticTypes.ItemByKey(lLabel.StatTypeCode)
                    If lType IsNot Nothing Then lType.StatLabels.Add(lLabel.Code, lLabel)
                Next
            End If
            Return pStatisticTypes
        End Get
    End Property

    ''' <summary>
    ''' ssStatLabel of each STATLABEL row, keyed by StatisticLabelID.
    ''' </summary>
    Friend ReadOnly Property StatLabels() As atcCollection
        Get
            If pStatLabels Is Nothing Then
                pStatLabels = New atcCollection
                Dim rs As DAO.Recordset = pDB.OpenRecordset("STATLABEL")
                Do Until rs.EOF
                    Dim lLabel As New ssStatLabel
                    lLabel.ID = rs.Fields("StatisticLabelID").Value
                    lLabel.Code = rs.Fields("StatLabel").Value
                    lLabel.Name = rs.Fields("StatisticLabel").Value
                    lLabel.AliasName = lLabel.Code
                    If Not IsDBNull(rs.Fields("Alias").Value) Then lLabel.AliasName = rs.Fields("Alias").Value
                    If Not IsDBNull(rs.Fields("StatisticTypeCode").Value) Then lLabel.StatTypeCode = rs.Fields("StatisticTypeCode").Value
                    If Not IsDBNull(rs.Fields("UnitID").Value) Then lLabel.Units = pUnits(CInt(rs.Fields("UnitID").Value))
                    pStatLabels.Add(lLabel.ID, lLabel)
                    rs.MoveNext()
                Loop
                rs.Close()
            End If
            Return pStatLabels
        End Get
    End Property

    Private Sub PopulateUnits()
        pUnits = New ArrayList
        Dim rs As DAO.Recordset = pDB.OpenRecordset("UNITS")
        Do Until rs.EOF
            Dim lUnits As New nssUnits
            lUnits.EnglishLabel = rs.Fields("EnglishLabel").Value
            lUnits.MetricLabel = rs.Fields("MetricLabel").Value
            lUnits.EnglishAbbrev = rs.Fields("EnglishAbbrev").Value
            lUnits.MetricAbbrev = rs.Fields("MetricAbbrev").Value
            lUnits.Factor = rs.Fields("Factor").Value
            Dim lID As Integer = rs.Fields("UnitID").Value
            ' A UnitID missing from the table leaves Nothing at its position.
            While pUnits.Count <= lID
                pUnits.Add(Nothing)
            End While
            pUnits(lID) = lUnits
            rs.MoveNext()
        Loop
        rs.Close()
    End Sub

    Private Sub PopulateStates()
        Dim lStates As New SortedList(Of String, nssState)
        Dim rs As DAO.Recordset = pDB.OpenRecordset("STATES")
        Do Until rs.EOF
            Dim lState As New nssState
            lState.DB = Me
            lState.Code = rs.Fields("StateCode").Value
            lState.Abbrev = rs.Fields("St").Value
            lState.Name = rs.Fields("StateName").Value
            lState.Metric = CBool(rs.Fields("Metric").Value)
            lStates.Add(lState.Code, lState)
            rs.MoveNext()
        Loop
        rs.Close()
        pStates = New atcCollection
        For Each lState As nssState In lStates.Values
            pStates.Add(lState.Code, lState)
        Next
    End Sub
End Class
