' Holds one explanatory parameter of a region: its limits, kept in the state's unit system, and
' its rows in the Parameters and ROIUserParms tables, written through DAO. Add and Edit resolve a
' statistic label through GetLabelID and refuse label IDs of zero or below. Add stores the new
' ParmID in ID, which is how later Edit and Delete calls find the row. Numeric values arrive as
' strings and are stored only when IsNumeric accepts them.
Option Strict Off
Option Explicit On
Imports MapWinUtility
Imports atcUtility

Public Class nssParameter

    Public DB As nssDatabase
    Public ID As Integer
    Public LabelCode As Integer
    Public Abbrev As String = "XX"
    Public AliasName As String
    Public Name As String = "Not Assigned"
    Public NSSName As String
    Public Region As nssRegion
    Public pMin As Double   'minimum as an interval variable
    Public pMax As Double   'maximum as an interval variable
    Public ConvFlag As Integer
    Public Units As nssUnits
    Public IsNew As Boolean
    Public StatTypeCode As String
    Public StatType As String
    Public CorrelationType As Single
    Public SimulationVar As Boolean
    Public RegressionVar As Boolean

    ''' <summary>
    ''' pMin and pMax are kept in the unit system given by Region.State.Metric. The getters convert
    ''' from that system to the one wanted, and the setters convert from the given system into it,
    ''' so Region and its State must be set first.
    ''' </summary>
    Function GetMin(ByRef WantMetric As Boolean) As Double
        Return Units.Convert(pMin, Region.State.Metric, WantMetric)
    End Function
    Sub SetMin(ByVal newValue As Double, ByRef IsMetric As Boolean)
        pMin = Units.Convert(newValue, IsMetric, Region.State.Metric)
    End Sub
    Function GetMax(ByRef WantMetric As Boolean) As Double
        Return Units.Convert(pMax, Region.State.Metric, WantMetric)
    End Function
    Sub SetMax(ByVal newValue As Double, ByRef IsMetric As Boolean)
        pMax = Units.Convert(newValue, IsMetric, Region.State.Metric)
    End Sub

    ''' <summary>
    ''' Returns True only after a new row is written. For a missing label, or a label the region
    ''' already has, it shows a message and returns False. The Region argument hides the field, so
    ''' the row gets the argument's ID while Me.Region stays as it was.
    ''' </summary>
    Function Add(ByVal Region As nssRegion, ByVal StatLabel As String, ByVal Min As String, ByVal Max As String, ByVal ConvFlag As String) As Boolean
        Dim Params As dao.Recordset
        Dim Result As dao.Recordset
        Dim ID As Integer
        Dim statID As String = GetLabelID(StatLabel, Region.DB)
        If statID > 0 Then
            Params = Region.DB.DB.OpenRecordset("Parameters", dao.RecordsetTypeEnum.dbOpenDynaset)
            Try
                If Params.RecordCount > 0 Then
                    'find the ID of last parameter in region
                    Params.FindFirst("StatisticLabelID=" & statID & " AND RegionID=" & Region.ID)
                End If
                If Params.NoMatch = True Or Params.RecordCount = 0 Then
                    'Add the pCode to the list of parameters for RG.

                    If Params.RecordCount > 0 Then
                        ' The search starts at the ParmID of the last row in recordset order and
                        ' steps up past taken IDs. If that row holds 7 and 8 is also taken, it
                        ' tries 7, then 8, then 9, which becomes the new ID. An empty table starts
                        ' and ends at 1.
                        Params.MoveLast()
                        ID = Params.Fields("ParmID").Value
                    Else
                        ID = 1
                    End If
                    Params.FindFirst("ParmID=" & ID)
                    Do Until Params.NoMatch = True
                        ID = Params.Fields("ParmID").Value + 1
                        Params.FindFirst("ParmID=" & ID)
                    Loop
                    Me.ID = ID
                    Params.AddNew()
                    Params.Fields("Regionid").Value = Region.ID
                    Params.Fields("ParmID").Value = ID
                    Params.Fields("StatisticLabelID").Value = statID
                    Result = Region.DB.DB.OpenRecordset("STATLABEL", dao.RecordsetTypeEnum.dbOpenDynaset)
                    Try
                        Result.FindFirst("StatisticLabelID=" & statID)
                        ' The Parameter column copies the label text from the STATLABEL row with
                        ' the same label ID.
                        Params.Fields("Parameter").Value = Result.Fields("StatisticLabel").Value
                        If IsNumeric(Min) Then : Params.Fields("Min").Value = Min : End If
                        If IsNumeric(Max) Then : Params.Fields("Max").Value = Max : End If
                        If IsNumeric(ConvFlag) Then : Params.Fields("UnitID").Value = ConvFlag : End If
                        Logger.Dbg("Add:")
                        RecordValues(Params)

                        Params.Update()
                        Return True
                    Finally
                        Result.Close()
                    End Try
                Else
                    ssMessageBox("There is already a parameter in " & Region.Name & " with the name " & StatLabel & "." & vbCrLf & _
                                      "No new parameter was created.", vbOKOnly, "NSS")
                End If
            Finally
                Params.Close()
            End Try
        Else
            ssMessageBox("Parameter " & StatLabel & " not found on the STATLABEL table." & vbCrLf & _
                         "No new parameter was created." & _
                         "Use the StreamStatDB Statistic Management tab to add new Statistics.", _
                         vbExclamation, "NSS")
        End If
    End Function

    ''' <summary>
    ''' Adds a ROIUserParms row for this label unless the region already has one or the label is
    ''' missing from STATLABEL. Returns True only when a row was added, and shows no message
    ''' otherwise. The recordset is opened on Region's database, but rows are filtered and stamped
    ''' with Me.Region's ID.
    ''' </summary>
    Function AddROIUserParm(ByVal Region As nssRegion, ByVal StatLabel As String, ByVal CorrelationType As String, ByVal SimVar As Boolean, ByVal RegVar As Boolean) As Boolean
        Dim statID As String = GetLabelID(StatLabel, Region.DB)
        Dim strQuery As String = "SELECT ROIUserParms.* From ROIUserParms WHERE RegionID=" & Me.Region.ID & ";"
        Dim Params As dao.Recordset
        Params = Region.DB.DB.OpenRecordset(strQuery, dao.RecordsetTypeEnum.dbOpenDynaset)
        Try
            If Params.RecordCount > 0 Then
                'find record with current region and description
                Params.FindFirst("StatisticLabelID=" & statID)
            End If
            ' A row is added only for a label ID above zero. The recordset already holds only
            ' Me.Region's rows, so the search matches on the label alone.
            If statID > 0 And (Params.NoMatch = True Or Params.RecordCount = 0) Then
                'Add the ROIUserParms record if not already there
                Params.AddNew()
                Params.Fields("Regionid").Value = Me.Region.ID
                Params.Fields("StatisticLabelID").Value = statID
                If IsNumeric(CorrelationType) Then : Params.Fields("PosNegCorrelation").Value = CorrelationType : End If
                Params.Fields("SimVar").Value = SimVar
                Params.Fields("RegVar").Value = RegVar
                Logger.Dbg("AddROIUserParm:")
                RecordValues(Params)

                Params.Update()
                AddROIUserParm = True
            End If
        Finally
            Params.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the row with ID is removed and False when no row has that ID. When ID is
    ''' zero or below, nothing is opened and the result is False.
    ''' </summary>
    Function Delete() As Boolean
        If ID > 0 Then
            Dim Params As dao.Recordset
            Params = Region.DB.DB.OpenRecordset("Parameters", dao.RecordsetTypeEnum.dbOpenDynaset)
            Try
                Params.FindFirst("ParmID=" & ID)
                If Params.NoMatch = False Then
                    Logger.Dbg("Delete:")
                    RecordValues(Params)
                    Params.Delete()
                    Delete = True
                Else
                    Delete = False
                End If
            Finally
                Params.Close()
            End Try
        End If
    End Function

    Sub Edit(ByVal StatLabel As String, ByVal Min As String, ByVal Max As String, ByVal ConvFlag As Int16)

        Dim Params As dao.Recordset
        Params = Region.DB.DB.OpenRecordset("Parameters", dao.RecordsetTypeEnum.dbOpenDynaset)
        Try
            ' An empty recordset returns early here, because MoveLast fails on an empty DAO
            ' recordset; the Finally block still closes it.
            If Params.RecordCount = 0 Then Exit Sub
            Params.MoveLast()
            Params.FindFirst("ParmID=" & ID)
            Dim statID As Integer = GetLabelID(StatLabel, Region.DB)
            If statID <= 0 Then
                ssMessageBox("Parameter " & StatLabel & " not found on the STATLABEL table." & vbCrLf & _
                             "The parameter was not changed.", vbExclamation, "NSS")
            ElseIf Params.NoMatch = False Then
                Params.Edit()
                Params.Fields("StatisticLabelID").Value = statID
                If IsNumeric(Min) Then : Params.Fields("Min").Value = Min : End If
                If IsNumeric(Max) Then : Params.Fields("Max").Value = Max : End If
                ' ConvFlag is an Int16, so IsNumeric always accepts it and UnitID is always
                ' written.
                If IsNumeric(ConvFlag) Then : Params.Fields("UnitID").Value = ConvFlag : End If
                Logger.Dbg("Edit:")
                RecordValues(Params)

                Params.Update()
            End If
        Finally
            Params.Close()
        End Try
    End Sub

End Class
