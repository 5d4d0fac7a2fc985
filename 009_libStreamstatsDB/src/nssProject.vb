' Holds one project: its display settings, its chosen state, and its rural and urban scenarios,
' each of which refers to regions in the loaded equation database. LoadNSSdatabase must run first,
' because it builds the database and the internal national state that the XML setter uses to
' resolve states and the "National Urban" region. The XML property writes the whole project to
' text and reads it back. Report turns each scenario into the equations and estimates text.
' Setting a setting to a new value raises pChanged, while changing a scenario index raises Edited
' instead.
Option Strict Off
Option Explicit On
Imports atcUtility

Public Class nssProject
    ''' <summary>
    ''' Supplies the state code written to XML, the Metric flag that fixes the units for areas and
    ''' parameter values in XML, and the region lookup by name during loading.
    ''' </summary>
    Public State As nssState

    ''' <summary>
    ''' Replaced by LoadNSSdatabase; the XML setter reads states through it, so it must exist before
    ''' a project is loaded.
    ''' </summary>
    Private pDB As nssDatabase
    ''' <summary>
    ''' An index into the rural collection, with -1 for none; Clear resets it and the XML setter
    ''' stores the saved value unchecked.
    ''' </summary>
    Private pCurrentRuralScenario As Integer = -1
    Private pCurrentUrbanScenario As Integer = -1
    Private pRuralScenarios As atcCollection ' of nssScenario, actually should be collection of userScenario
    Private pUrbanScenarios As atcCollection
    Private pFileName As String

    Private pName As String 'Filename without extension or directory
    Private pUserName As String 'Person who last edited
    Private pMetric As Boolean 'Project displayed (and entered) in metric units
    Private pUseAlias As Boolean
    ''' <summary>
    ''' Clear does not reset this, so a loaded file with no "analysistype" attribute keeps whatever
    ''' value was set before.
    ''' </summary>
    Private pAnalysisType As Int16
    Private PVarLog As Boolean
    Private pChanged As Boolean 'True if an item has changed since last save

    Private pNationalState As nssState 'Internally used state for including national data
    Private pNationalUrban As nssRegion 'Internally used urban region for national urban data

    ''' <summary>
    ''' Raised by RaiseEdited, by a real change of either current scenario index, and once at the
    ''' end of a successful XML load.
    ''' </summary>
    Public Event Edited()
    Public Sub RaiseEdited()
        RaiseEvent Edited()
    End Sub

    ''' <summary>
    ''' Routes prompts through ssMessageBox, defaulting to an OK-only box titled "NSS".
    ''' </summary>
    Public Function UserMessage(ByRef Prompt As String, _
    Optional ByRef Buttons As MsgBoxStyle = vbOKOnly, _
    Optional ByRef Title As String = "NSS") As MsgBoxResult
        Return ssMessageBox(Prompt, Buttons, Title)
    End Function

    'Properties
    Public ReadOnly Property NationalUrban() As nssRegion
        Get
            NationalUrban = pNationalUrban
        End Get
    End Property
    Public ReadOnly Property Changed() As Boolean
        Get
            Changed = pChanged
        End Get
    End Property
    Public WriteOnly Property HelpFile() As String
        Set(ByVal Value As String)
            'Not implemented in DLL
        End Set
    End Property
    ''' <summary>
    ''' Like the other setting setters, this flags pChanged only when the value really differs, and
    ''' it raises no Edited event.
    ''' </summary>
    Public Property Metric() As Boolean
        Get
            Metric = pMetric
        End Get
        Set(ByVal Value As Boolean)
            If Value <> pMetric Then
                pMetric = Value
                pChanged = True
            End If
        End Set
    End Property
    Public Property UseAlias() As Boolean
        Get
            UseAlias = pUseAlias
        End Get
        Set(ByVal Value As Boolean)
            If Value <> pUseAlias Then
                pUseAlias = Value
                pChanged = True
            End If
        End Set
    End Property
    Public Property AnalysisType() As Int16
        Get
            AnalysisType = pAnalysisType
        End Get
        Set(ByVal Value As Int16)
            If Value <> pAnalysisType Then
                pAnalysisType = Value
                pChanged = True
            End If
        End Set
    End Property
    Public Property VarLog() As Boolean
        Get
            VarLog = PVarLog
        End Get
        Set(ByVal Value As Boolean)
            If Value <> PVarLog Then
                PVarLog = Value
                pChanged = True
            End If
        End Set
    End Property
    Public Property Name() As String
        Get
            Name = pName
        End Get
        Set(ByVal Value As String)
            If Value <> pName Then
                pName = Value
                pChanged = True
            End If
        End Set
    End Property
    Public Property UserName() As String
        Get
            UserName = pUserName
        End Get
        Set(ByVal Value As String)
            If Value <> pUserName Then
                pUserName = Value
                pChanged = True
            End If
        End Set
    End Property
    Public Property CurrentRuralScenario() As Integer
        Get
            ' Pulls a stored index down to the last scenario (-1 when none is left) when scenarios
            ' were removed, and writes that back to the field. -1 is returned unchanged.
            If pCurrentRuralScenario >= pRuralScenarios.Count Then pCurrentRuralScenario = pRuralScenarios.Count - 1
            CurrentRuralScenario = pCurrentRuralScenario
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values, including -1, are silently ignored, so a selection cannot be
            ' cleared through here; with 3 rural scenarios, 3 is dropped and 2 is stored. A change
            ' raises Edited but leaves pChanged alone.
            If Value >= 0 And Value < pRuralScenarios.Count Then
                If Value <> pCurrentRuralScenario Then
                    pCurrentRuralScenario = Value
                    RaiseEvent Edited()
                End If
            End If
        End Set
    End Property
    Public Property CurrentUrbanScenario() As Integer
        Get
            ' Clamps a stale index the same way as the rural getter: with 2 urban scenarios a
            ' stored 5 becomes 1, and with none it becomes -1.
            If pCurrentUrbanScenario >= pUrbanScenarios.Count Then pCurrentUrbanScenario = pUrbanScenarios.Count - 1
            CurrentUrbanScenario = pCurrentUrbanScenario
        End Get
        Set(ByVal Value As Integer)
            ' Same range rule as the rural setter: only 0 to Count - 1 is accepted.
            If Value >= 0 And Value < pUrbanScenarios.Count Then
                If Value <> pCurrentUrbanScenario Then
                    pCurrentUrbanScenario = Value
                    RaiseEvent Edited()
                End If
            End If
        End Set
    End Property

    Public Property XML() As String
        Get
            Dim lXml As String
            Dim AScen As nssScenario

            lXml = "<NSSproject"
            ' Free-text names are escaped for XML, while the numeric and Boolean attributes are
            ' written as they convert to strings.
            lXml = lXml & " name=""" & System.Security.SecurityElement.Escape(Name) & """"
            lXml = lXml & " username=""" & System.Security.SecurityElement.Escape(UserName) & """"
            lXml = lXml & " state=""" & State.Code & """"
            ' Booleans concatenate as "True" or "False", which the setter accepts because it
            ' compares the lowercased text to "true".
            lXml = lXml & " metric=""" & Metric & """"
            lXml = lXml & " alias=""" & UseAlias & """"
            lXml = lXml & " analysistype=""" & AnalysisType & """"
            lXml = lXml & " varlog=""" & VarLog & """"
            ' Read through the properties, so a stale index is clamped before it is saved.
            lXml = lXml & " currentrural=""" & CurrentRuralScenario & """"
            lXml = lXml & " currenturban=""" & CurrentUrbanScenario & """"
            lXml = lXml & ">" & vbCrLf

            ' Rural scenarios are written before urban ones because loading resolves an urban
            ' scenario's ruralname only against rural scenarios already read.
            For Each AScen In RuralScenarios
                AddScenario(AScen, lXml)
            Next
            For Each AScen In UrbanScenarios
                AddScenario(AScen, lXml)
            Next

            lXml = lXml & "</NSSproject>"

            XML = lXml
        End Get
        Set(ByVal aXml As String)
            ' Any runtime error below jumps to the handler, which reports it and clears the
            ' scenarios, so a failed load leaves no partial set of scenarios.
            On Error GoTo errorhandler

            Dim xmlparse As New clsXMLelement
            Dim oXmlElement As clsXMLelement
            Dim element As Object
            Dim subElement As Object
            Dim scen As nssScenario
            Dim aUserRegion As userRegion
            Dim ruralname As String
            Dim ruralScen As Object
            Dim attrName As Object

            xmlparse.SetString(aXml)

            ' A wrong root element exits before Clear, so the project already in memory is left
            ' untouched.
            If xmlparse.tag <> "nssproject" Then
                ssMessageBox("Expected XML NSSproject, but did not find it.", MsgBoxStyle.OKOnly, "Failed to read NSS project XML")
                Exit Property
            End If

            ' Empties both scenario collections and resets the indices; name, units, alias and
            ' varlog are overwritten just after.
            Clear()
            pName = xmlparse.fetch("name")
            pUserName = xmlparse.fetch("username")
            If LCase(xmlparse.fetch("metric")) = "true" Then
                pMetric = True
            Else
                pMetric = False
            End If
            If LCase(xmlparse.fetch("alias")) = "true" Then
                pUseAlias = True
            Else
                pUseAlias = False
            End If
            ' Only a non-empty attribute is converted; a non-numeric one makes CShort fail and
            ' sends control to the error handler.
            If Len(xmlparse.fetch("analysistype", "")) Then pAnalysisType = CShort(xmlparse.fetch("analysistype"))
            If LCase(xmlparse.fetch("varlog")) = "true" Then
                PVarLog = True
            Else
                PVarLog = False
            End If
            ' Must come before the scenario loop, because areas, parameter units and region names
            ' below all depend on State.
            State = pDB.States.ItemByKey(xmlparse.fetch("state"))
            ' Stored without checking it against the scenario count; the getters clamp it later.
            pCurrentRuralScenario = xmlparse.fetch("currentrural", -1)
            pCurrentUrbanScenario = xmlparse.fetch("currenturban", -1)
            For Each element In xmlparse.subElements
                If element.tag = "nssscenario" Then
                    oXmlElement = element
                    scen = New nssScenario
                    scen.Project = Me
                    scen.Name = oXmlElement.fetch("name", "Unnamed")
                    scen.RegCrippenBue = oXmlElement.fetch("crippenbue", 0)
                    ' The area is read in the state's own units, matching GetArea(State.Metric) in
                    ' AddScenario.
                    scen.SetArea(oXmlElement.fetch("area", "0"), State.Metric)
                    If LCase(oXmlElement.fetch("urban")) = "true" Then
                        scen.Urban = True
                        pUrbanScenarios.Add(LCase(scen.Name), scen)
                        ruralname = oXmlElement.fetch("ruralname")
                        ' The rural link is found by case-insensitive name; if several rural
                        ' scenarios match, the last one wins, and a missing match is reported but
                        ' the urban scenario is still kept.
                        If Len(ruralname) > 0 Then
                            For Each ruralScen In pRuralScenarios
                                If LCase(ruralScen.Name) = LCase(ruralname) Then
                                    scen.RuralScenario = ruralScen
                                End If
                            Next
                            If scen.RuralScenario Is Nothing Then
                                ssMessageBox("Could not find rural scenario '" & ruralname & "' for urban scenario '" & scen.Name & "'", MsgBoxStyle.Exclamation, "Project Let XML")
                            End If
                        End If
                    Else
                        scen.Urban = False
                        pRuralScenarios.Add(LCase(scen.Name), scen)
                    End If
                    For Each subElement In oXmlElement.subElements
                        If subElement.tag = "nssregion" Then
                            aUserRegion = New userRegion
                            Dim rname As String = subElement.AttributeValue("name")
                            ' This name is mapped to the first region of the internal national
                            ' state, not to a region of State.
                            If rname = "National Urban" Then
                                aUserRegion.Region = pNationalState.Regions(0)
                            Else
                                aUserRegion.Region = State.Regions.itembykey(rname)
                            End If
                            ' A nonzero low-flow ID marks the scenario as low flow, and a negative
                            ' one also marks it as using a probability equation, so -3 sets both
                            ' flags while 5 sets only LowFlow.
                            If aUserRegion.Region.LowFlowRegnID <> 0 Then scen.LowFlow = True
                            If aUserRegion.Region.LowFlowRegnID < 0 Then scen.ProbEqtn = True 'indicates a flood equation
                            If aUserRegion.Region.PredInt Then scen.UsePredInts = True
                            ' Regions with a nonzero ROI ID switch on ROI and also force
                            ' prediction intervals on.
                            If aUserRegion.Region.ROIRegnID <> 0 Then
                                scen.ROI = True
                                scen.UsePredInts = True  'filter for PKFO 10 only, they almost always want predictions limits 
                            End If
                            ' Every attribute except "name" is taken as a user parameter key, with
                            ' a missing value read as 0 and stored in the state's units; an
                            ' unknown key fails and ends the load through the error handler.
                            For Each attrName In subElement.AttributeNames 'might be multiple user parms
                                If LCase(attrName) <> "name" Then 'type and id are handled in the class
                                    aUserRegion.UserParms.ItemByKey(attrName).SetValue(subElement.AttributeValue(attrName, 0), State.Metric)
                                End If
                            Next

                            ' Keyed by the region's own name, so it is the database name and not
                            ' necessarily the text from the file.
                            scen.UserRegions.Add(aUserRegion.Region.Name, aUserRegion)
                            aUserRegion = Nothing
                        ElseIf subElement.tag = "weight" Then
                            ' The weight element's raw text is handed to the scenario's weight
                            ' object to parse.
                            scen.Weight.XML = subElement.GetString
                        End If
                    Next
                    scen = Nothing
                Else
                    ' Elements other than scenarios are reported and skipped; the load goes on.
                    ssMessageBox("Non-scenario '" & element.tag & "' ignored in project.", MsgBoxStyle.OKOnly, "Reading Project")
                End If
            Next

            ' A freshly loaded project counts as unchanged, and Edited lets listeners refresh from
            ' the new contents.
            pChanged = False
            RaiseEdited()

            Exit Property
errorhandler:
            ssMessageBox("Problem Reading Project file " & filename, MsgBoxStyle.OKOnly, "NSS")

            Clear()
        End Set
    End Property

    ''' <summary>
    ''' Appends one scenario element to retval, passed by reference. crippenbue is written only when
    ''' positive, and the reader then defaults it to 0; ruralname is written only when a rural
    ''' scenario is linked, and the weight only when its type is above None. Each user region
    ''' becomes an empty element whose attributes are its parameters, named by NSSName and valued in
    ''' the state's units, which is the form the XML setter reads back.
    ''' </summary>
    Private Sub AddScenario(ByVal aScenario As nssScenario, ByRef retval As String)
        retval = retval & "<NSSScenario"
        retval = retval & " name=""" & System.Security.SecurityElement.Escape(aScenario.Name) & """"
        If aScenario.RegCrippenBue > 0 Then retval = retval & " crippenbue=""" & aScenario.RegCrippenBue & """"
        retval = retval & " urban=""" & aScenario.Urban & """"
        If Not aScenario.RuralScenario Is Nothing Then retval = retval & " ruralname=""" & System.Security.SecurityElement.Escape(aScenario.RuralScenario.Name) & """"
        retval = retval & " area=""" & aScenario.GetArea(State.Metric) & """"
        retval = retval & ">" & vbCrLf
        If aScenario.Weight.WeightType > WeightTypes.None Then
            retval = retval & aScenario.Weight.XML
        End If

        For Each ur As userRegion In aScenario.UserRegions
            retval = retval & "<NSSRegion"
            retval = retval & " name=""" & System.Security.SecurityElement.Escape(ur.Region.Name) & """"
            For Each up As userParameter In ur.UserParms
                retval = retval & " " & up.Parameter.NSSName & "=""" & up.GetValue(State.Metric) & """"
            Next
            retval = retval & "/>" & vbCrLf
        Next
        retval = retval & "</NSSScenario>" & vbCrLf
    End Sub
    Public Property filename() As String
        Get
            filename = pFileName
        End Get
        Set(ByVal Value As String)
            pFileName = Value
        End Set
    End Property
    Public ReadOnly Property RuralScenarios() As atcCollection 'of nssScenario
        Get
            RuralScenarios = pRuralScenarios
        End Get
    End Property
    Public ReadOnly Property UrbanScenarios() As atcCollection 'of nssScenario
        Get
            UrbanScenarios = pUrbanScenarios
        End Get
    End Property

    Public ReadOnly Property DB() As nssDatabase
        Get
            DB = pDB
        End Get
    End Property

    ''' <summary>
    ''' Replaces the database, builds the internal national state with code "00" on it, and clears
    ''' the scenarios, so any scenario built on the old database is dropped.
    ''' </summary>
    Public Sub LoadNSSdatabase(ByRef filename As String)
        pDB = Nothing
        pDB = New nssDatabase
        pDB.FileName = filename

        'Look for a national state
        pNationalState = New nssState
        pNationalState.Name = "Nation"
        pNationalState.Code = "00"
        pNationalState.DB = pDB
        ' The first region of the national state is taken as the national urban region, the same
        ' index the XML setter uses for "National Urban".
        pNationalUrban = pNationalState.Regions(0)

        Clear()
    End Sub

    ''' <summary>
    ''' Resets only the scenarios, the indices and the change flag; name, user, units, State and
    ''' filename are left as they are, and no Edited event is raised.
    ''' </summary>
    Public Sub Clear()
        pRuralScenarios = New atcCollection
        pUrbanScenarios = New atcCollection
        pCurrentRuralScenario = -1
        pCurrentUrbanScenario = -1
        pChanged = False
    End Sub

    ''' <summary>
    ''' Builds a text report: a header, then each rural scenario, then each urban one. On any error
    ''' the handler adds the error text at that point and resumes at the next statement, so the
    ''' report is still returned with the failure noted inside it.
    ''' </summary>
    Public Function Report() As String
        On Error GoTo errorhandler

        Dim retval As String
        Dim aUserRegion As userRegion
        Dim aScenario, lScenario As nssScenario
        Dim lString As String
        Dim lpos As Integer
        Dim lRegionArea As Single

        retval = ""
        retval &= "National Streamflow Statistics Program" & vbCrLf
        retval &= "Version 6.1" & vbCrLf
        retval &= "Based on Techniques and Methods Book 4-A6" & vbCrLf
        retval &= "Equations from database " & pDB.FileName & vbCrLf
        retval &= "Updated by " & pDB.LastEdited & vbCrLf
        retval &= vbCrLf
        retval &= "Site: " & Name & ", " & State.Name & vbCrLf
        retval &= "User: " & UserName & vbCrLf
        retval &= "Date: " & Format(Today, "Long Date") & " " & Format(TimeOfDay, "hh:mm tt") & vbCrLf
        retval &= vbCrLf
        retval &= "Equations for " & State.Name & " developed using "
        If State.Metric Then
            retval &= "Metric units" & vbCrLf
        Else
            retval &= "English units" & vbCrLf
        End If

        For Each aScenario In RuralScenarios
            retval &= vbCrLf & "Rural Estimate: "
            retval = retval & ReplaceString(aScenario.Explanation, vbLf, vbLf & "   ") & vbCrLf
            retval &= aScenario.ErrorDescription
            retval &= vbCrLf & vbCrLf & "Results for:  " & aScenario.Name & vbCrLf & vbCrLf

            ' A scenario spread over several regions gets one sub-report per region from a copy
            ' that keeps only that region, followed by the original scenario's combined estimate.
            If aScenario.UserRegions.Count > 1 Then
                'handle estimates from multiple user regions here - for now we average by area
                'need to do a loop for each region, create a separate estimate, and tally areas
                Dim lStr As String

                For Each aUserRegion In aScenario.UserRegions
                    'The following causes problems with UserParm values.
                    lScenario = aScenario.Copy
                    With lScenario
                        .Name &= " - " & aUserRegion.Region.Name
                        .UserRegions.Clear()
                        ' The region's first user parameter is saved and then set to the
                        ' scenario's total area, so each regional estimate is computed for the
                        ' whole area. For example, a 100-unit basin with 40 units in this region
                        ' is estimated at 100 and then set back to 40 once the estimate string has
                        ' been built.
                        lRegionArea = CSng(aUserRegion.UserParms(0).GetValue(Metric))
                        Call aUserRegion.UserParms(0).SetValue(.GetArea(Metric), Metric)
                        .UserRegions.Add(aUserRegion)

                        ' Region sub-reports name the region's data source, looked up by
                        ' DataSourceID in the database's sources.
                        lStr = "    " & .Name & " (" & lScenario.Project.DB.Sources.itembykey(aUserRegion.Region.DataSourceID).Name & ")" & vbCrLf
                        lStr &= vbCrLf
                        lStr &= BuildEquations(lScenario)
                        lStr &= .EstimateString 'get the scaled values
                        'we are fooling with the area values here, so save some misery and re-set them
                        Call aUserRegion.UserParms(0).SetValue(lRegionArea, Metric)
                        ' Copies the sub-report line by line and indents every line after the
                        ' first by four spaces, so "a" CrLf "b" becomes "a" CrLf "    b".
                        Do While lStr.Length > 0
                            lpos = InStr(lStr, vbCrLf)
                            If lpos > 0 Then
                                retval &= Left(lStr, lpos - 1) & vbCrLf
                                lStr = Mid(lStr, lpos + 2)
                            Else
                                retval &= lStr
                                lStr = ""
                            End If
                            If lStr.Length > 0 Then retval &= "    "
                        Loop
                        retval &= vbCrLf & vbCrLf
                    End With
                Next
                ' After the per-region blocks, this heading introduces the original scenario's
                ' EstimateString, which is the combined estimate.
                retval &= aScenario.Name & " - Area-Averaged Estimates" & vbCrLf
            Else
                ' With one region or none, the equations are listed only for non-ROI scenarios;
                ' the estimate and error text follow either way.
                If Not aScenario.ROI Then retval &= BuildEquations(aScenario)
            End If
            retval &= aScenario.EstimateString & vbCrLf & vbCrLf & vbCrLf
            retval &= aScenario.ErrorDescription
        Next

        ' Urban scenarios follow the same steps as rural ones, except that region sub-reports do
        ' not name a data source.
        For Each aScenario In UrbanScenarios
            retval &= vbCrLf & "Urban Estimate: "
            retval = retval & ReplaceString(aScenario.Explanation, vbLf, vbLf & "   ") & vbCrLf
            retval &= aScenario.ErrorDescription
            retval &= vbCrLf & vbCrLf & "Results for:  " & aScenario.Name & vbCrLf & vbCrLf

            If aScenario.UserRegions.Count > 1 Then
                'handle estimates from multiple user regions here - for now we average by area
                'need to do a loop for each region, create a separate estimate, and tally areas
                For Each aUserRegion In aScenario.UserRegions
                    'The following causes problems with UserParm values.
                    lScenario = aScenario.Copy
                    With lScenario
                        .Name &= " - " & aUserRegion.Region.Name
                        .UserRegions.Clear()
                        lRegionArea = CSng(aUserRegion.UserParms(0).GetValue(Metric))
                        Call aUserRegion.UserParms(0).SetValue(.GetArea(Metric), Metric)
                        .UserRegions.Add(aUserRegion)
                        ' Unlike the rural branch, the heading has no data source and goes
                        ' straight to a blank line.
                        lString = "    " & .Name & vbCrLf & vbCrLf
                        lString &= BuildEquations(lScenario)
                        lString &= .EstimateString 'get the scaled values
                        ' Restores the region's own area value once the scaled estimate has been
                        ' taken.
                        Call aUserRegion.UserParms(0).SetValue(lRegionArea, Metric)

                        Do While lString.Length > 0
                            lpos = InStr(lString, vbCrLf)
                            If lpos > 0 Then
                                retval &= Left(lString, lpos - 1) & vbCrLf
                                lString = Mid(lString, lpos + 2)
                            Else
                                retval &= lString
                                lString = ""
                            End If

                            If lString.Length > 0 Then retval &= "    "
                        Loop
                        retval &= vbCrLf & vbCrLf
                    End With
                Next
                retval &= aScenario.Name & " - Area-Averaged Estimates" & vbCrLf
            Else
                If Not aScenario.ROI Then retval &= BuildEquations(aScenario)
            End If
            retval &= aScenario.EstimateString & vbCrLf & vbCrLf & vbCrLf
            retval &= aScenario.ErrorDescription
        Next

        Report = retval
        Exit Function
errorhandler:
        retval &= "Error: " & Err.Description
        Resume Next
    End Function

    ''' <summary>
    ''' Lists the dependent variables of the scenario's first user region only, each with its alias
    ''' or full name depending on UseAlias. A PK500 with no equation is shown as extrapolated.
    ''' Errors are handled in the same way as in Report.
    ''' </summary>
    Private Function BuildEquations(ByVal aScenario As nssScenario) As String
        On Error GoTo errorhandler

        Dim retval As String
        Dim lDepVar As nssDepVar
        Dim lRegion As nssRegion

        retval = "Equations used:" & vbCrLf
        lRegion = aScenario.UserRegions(0).Region
        For Each lDepVar In lRegion.DepVars
            If UseAlias Then
                retval &= lDepVar.AliasName & " = "
            Else
                retval &= lDepVar.Name & " = "
            End If
            If Len(lDepVar.Equation) > 0 Then
                retval &= lDepVar.Equation & vbCrLf
            ElseIf lDepVar.Name = "PK500" Then
                retval &= "<extrapolated>" & vbCrLf
            End If
        Next
        BuildEquations = retval & vbCrLf
        Exit Function
errorhandler:
        retval &= "Error: " & Err.Description
        Resume Next
    End Function
End Class
