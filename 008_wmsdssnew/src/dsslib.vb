' Connects a command-line tool to a DSS data file through routines declared from heclib50.dll.
' Main reads its instructions from a text file named on the command line and writes any output to
' that name plus .tmp. For each action it opens the DSS file with DSSOpenfile, runs one catalog,
' read or write routine, and closes the file with DSSCloseFile. The open, close, catalog, read and
' write calls all share the module's IFLTAB table, so the open must come first and the close last.
' DSSOpenfile also moves into the DSS file's drive and folder and saves the old directory for
' DSSCloseFile to restore. The remaining routines convert dates, times and pathnames between DSS
' text, Date values and the output text format.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Module dsslib
    Public Declare Sub DETTAXIS Lib "heclib50.dll" Alias "DETTAXIS" (ByRef JULS As Integer, ByRef ISTime As Integer, ByRef JULE As Integer, ByRef IETime As Integer, ByRef JMinTic As Integer, ByRef ITMinTic As Integer, ByRef NMinTic As Integer, ByRef JMAJTIC As Integer, ByRef ITMAJTIC As Integer, ByRef NMAJTIC As Integer, ByRef J2AXIS As Integer, ByRef IT2AXIS As Integer, ByRef NC2AXISL As Integer, ByVal CoLMAJTIC As String, ByVal L_CoLMAJTIC As Integer, ByVal C2oAXISL As String, ByVal L_C2oAXISL As Integer, ByRef ISTAT As Integer)

    ''' <summary>
    ''' Fortran unit for the catalog file. DSSCloseFile closes unit CATFILENUM - 2, which is 10, the
    ''' same unit DSSOpenfile uses for the message file.
    ''' </summary>
    Private Const CATFILENUM As Integer = 12
    ''' <summary>
    ''' Current directory saved by DSSOpenfile before it changes to the DSS file's folder, so that
    ''' DSSCloseFile can change back to it.
    ''' </summary>
    Private DSSCurDirectory As String
    ''' <summary>
    ''' Message file name: the DSS file's name and extension plus .msg, with no folder, so it lives
    ''' in the DSS folder that DSSOpenfile makes current.
    ''' </summary>
    Private DSSMessageFile As String

    ''' <summary>
    ''' In these declarations each string goes ByVal and is followed by an Integer holding its
    ''' length. Numbers go ByRef. Arrays go as their first element ByRef.
    ''' </summary>
    Public Declare Function FORTRANCLOSEFILE Lib "heclib50.dll" Alias "FORTRANCLOSE_" (ByRef lngUnit As Integer) As Integer
    Public Declare Function FORTRANOPENFILE Lib "heclib50.dll" Alias "FORTRANOPEN_" (ByVal CName As String, ByVal L_CName As Integer, ByRef IUNIT As Integer) As Integer

    Public Declare Sub ZCAT Lib "heclib50.dll" Alias "ZCAT_" (ByRef lngIFLTAB As Integer, ByRef lngICUNIT As Integer, ByRef lngICDUNT As Integer, ByRef lngINUNIT As Integer, ByVal strCINSTR As String, ByVal lngL_CINSTR As Integer, ByRef lngAbbrev As Integer, ByRef lngLDOSRT As Integer, ByRef lngValidCCat As Integer, ByRef lngNORECS As Integer)
    Public Declare Sub ZRDCAT Lib "heclib50.dll" Alias "ZRDCAT_" (ByRef lCUNIT As Integer, ByRef lALL As Integer, ByRef lOUNIT As Integer, ByRef CTAGS As String, ByVal Len_CTAGS As Integer, ByRef lNDIM As Integer, ByRef CPATHS As String, ByVal Len_CPATHS As Integer, ByRef lNPATHS As Integer, ByRef lNFOUND As Integer)
    Public Declare Sub ZCLOSE Lib "heclib50.dll" Alias "ZCLOSE_" (ByRef IFLTAB As Integer)
    Public Declare Sub ZDTYPE Lib "heclib50.dll" Alias "ZDTYPE_" (ByRef lngIFLTAB As Integer, ByVal strPath As String, ByVal lngL_Path As Integer, ByRef lngNSize As Integer, ByRef lngLExist As Integer, ByVal strDType As String, ByVal lngL_DType As Integer, ByRef lngDType As Integer)
    Public Declare Sub ZFNAME Lib "heclib50.dll" Alias "ZFNAME_" (ByVal strCIN As String, ByVal lngL_CIN As Integer, ByVal strCName As String, ByVal lngL_CName As Integer, ByRef lngNName As Integer, ByRef LExist As Integer)
    Public Declare Sub ZINQIR Lib "heclib50.dll" Alias "ZINQIR_" (ByRef lngIFLTAB As Integer, ByVal strCItem As String, ByVal lngL_CItem As Integer, ByVal strCSTR As String, ByVal lngL_CSTR As Integer, ByRef INUMB As Integer)
    Public Declare Sub ZOPEN Lib "heclib50.dll" Alias "ZOPEN_" (ByRef IFLTAB As Integer, ByVal CName As String, ByVal Len_CName As Integer, ByRef ISTAT As Integer)
    Public Declare Sub ZOPNCA Lib "heclib50.dll" Alias "ZOPNCA_" (ByVal strDSSFilename As String, ByVal lngL_CDSSFI As Integer, ByRef lngCatUnit As Integer, ByRef lngGenCat As Integer, ByRef lngOpnCatStatus As Integer, ByRef lngValidCat As Integer, ByRef lngCCatUnit As Integer, ByRef lngCreateCCat As Integer, ByRef lngOpnCCatStatus As Integer, ByRef lngValidCCat As Integer, ByRef lngNRecs As Integer)
    Public Declare Sub ZRITS Lib "heclib50.dll" Alias "ZRITS_" (ByRef lngIFLTAB As Integer, ByVal strCPATH As String, ByVal lngL_CPath As Integer, ByRef JULS As Integer, ByRef ISTime As Integer, ByRef JULE As Integer, ByRef IETime As Integer, ByRef ITimes As Integer, ByRef Values As Single, ByRef KVals As Integer, ByRef NVals As Integer, ByRef IBDate As Integer, ByVal strCUnits As String, ByVal lngL_CUnits As Integer, ByVal strCType As String, ByVal lngL_CType As Integer, ByRef ISTAT As Integer)
    Public Declare Sub ZRPD Lib "heclib50.dll" Alias "ZRPD_" (ByRef lngIFLTAB As Integer, ByVal strPath As String, ByVal lngL_Path As Integer, ByRef lngNORD As Integer, ByRef lngNCURVE As Integer, ByRef lngHoriz As Integer, ByVal str1Unit As String, ByVal lngL_1Unit As Integer, ByVal str1Type As String, ByVal lngL_1Type As Integer, ByVal str2Unit As String, ByVal lngL_2Unit As Integer, ByVal str2Type As String, ByVal lngL_2Type As Integer, ByRef sngValues As Single, ByRef lngKVals As Integer, ByRef lngNVals As Integer, ByVal strLabel As String, ByVal lngL_Label As Integer, ByRef lngKLabel As Integer, ByRef lngLabel As Integer, ByRef lngHEADU As Integer, ByRef lngHKeadU As Integer, ByRef lngNHEADU As Integer, ByRef lngSTAT As Integer)
    Public Declare Sub ZRRTS Lib "heclib50.dll" Alias "ZRRTS_" (ByRef lngIFLTAB As Integer, ByVal strCPATH As String, ByVal lngL_CPath As Integer, ByVal strCDate As String, ByVal lngL_CDate As Integer, ByVal strCTime As String, ByVal lngL_CTime As Integer, ByRef lngNVals As Integer, ByRef sngValues As Single, ByVal strCUnits As String, ByVal lngL_CUnits As Integer, ByVal strCType As String, ByVal lngL_CType As Integer, ByRef lngIOFSET As Integer, ByRef lngISTAT As Integer)
    Public Declare Sub ZSET Lib "heclib50.dll" Alias "ZSET_" (ByVal strSet As String, ByVal lngL_Set As Integer, ByVal strVal As String, ByVal lngL_Val As Integer, ByRef lngVal As Integer)
    Public Declare Sub ZSITS Lib "heclib50.dll" Alias "ZSITS_" (ByRef lngIFLTAB As Integer, ByVal strCPATH As String, ByVal lngL_CPath As Integer, ByRef ITimes As Integer, ByRef Values As Single, ByRef NVals As Integer, ByRef IBDate As Integer, ByVal strCUnits As String, ByVal lngL_CUnits As Integer, ByVal strCType As String, ByVal lngL_CType As Integer, ByRef INFlag As Integer, ByRef ISTAT As Integer)
    Public Declare Sub ZSPD Lib "heclib50.dll" Alias "ZSPD_" (ByRef lngIFLTAB As Integer, ByVal strPath As String, ByVal lngL_Path As Integer, ByRef lngNORD As Integer, ByRef lngNCURVE As Integer, ByRef lngHoriz As Integer, ByVal str1Unit As String, ByVal lngL_1Unit As Integer, ByVal str1Type As String, ByVal lngL_1Type As Integer, ByVal str2Unit As String, ByVal lngL_2Unit As Integer, ByVal str2Type As String, ByVal lngL_2Type As Integer, ByRef sngValues As Single, ByVal strLabel As String, ByVal lngL_Label As Integer, ByRef lngLabel As Integer, ByRef lngHEADU As Integer, ByRef lngNHEADU As Integer, ByRef lngPlan As Integer, ByRef lngSTAT As Integer)
    Public Declare Sub ZSRTS Lib "heclib50.dll" Alias "ZSRTS_" (ByRef lngIFLTAB As Integer, ByVal strCPATH As String, ByVal lngL_CPath As Integer, ByVal strCDate As String, ByVal lngL_CDate As Integer, ByVal strCTime As String, ByVal lngL_CTime As Integer, ByRef lngNVals As Integer, ByRef sngValues As Single, ByVal strCUnits As String, ByVal lngL_CUnits As Integer, ByVal strCType As String, ByVal lngL_CType As Integer, ByRef lngIPLAN As Integer, ByRef lngISTAT As Integer)
    Public Declare Sub ZCHKPN Lib "heclib50.dll" Alias "ZCHKPN_" (ByVal strPath As String, ByVal lngL_CPath As Integer, ByRef nPath As Integer, ByRef ISTAT As Integer)

    ''' <summary>
    ''' File table used by ZOPEN, ZCLOSE, ZCAT and the read and write calls, always as IFLTAB(1).
    ''' With a single table, the module works with one open DSS file at a time.
    ''' </summary>
    Private IFLTAB(600) As Integer

    ''' <summary>
    ''' Runs one action chosen by the first word of the command line. -load lists the catalog's
    ''' pathnames, -loadts writes one time series out as text, and -savets and -savepd store values
    ''' read from the command file. Each branch reads its whole command file first, then opens the
    ''' DSS file, does the work and closes it again. A failed open reports its reason in a message
    ''' box. An empty command line does nothing.
    ''' </summary>
    Public Sub Main()

        Dim g_Cmd As String
        Dim intFileNum As Short
        Dim strDSSFilename As String
        Dim strOption As String
        ' Receives the reason text from DSSOpenfile when the open fails. It starts empty, which
        ' DSSOpenfile's success test needs.
        Dim g_ErrMsg As String


        Dim strPathname As String
        Dim strStartDate As String
        Dim strStartTime As String
        Dim strDataUnits As String
        Dim strDataType As String

        Dim strFinishDate As String
        Dim strFinishTime As String
        Dim strDataUnits2 As String
        Dim strDataType2 As String

        Dim strPathnamePartA As String
        Dim strPathnamePartB As String
        Dim strPathnamePartC As String
        Dim strPathnamePartD As String
        Dim strPathnamePartE As String
        Dim strPathnamePartF As String

        Dim strCmdFilename As String
        Dim strTmpFilename As String
        Dim lngNumOfValues As Integer
        Dim lngNumOfCurves As Integer

        ' Values to store. -savets fills it from index 1 and -savepd from index 0, matching what
        ' DSSWriteTimeSeries and DSSWritePairedData each pass on as the first value.
        Dim flt() As Single
        Dim intFileLine As Integer


        ' Get command line arguments
        g_Cmd = Command()
        g_Cmd = Trim(g_Cmd)


        If Len(g_Cmd) <> 0 Then '----------------------Exit if no data

            ' The option ends at the first space and the file path follows it, so "-load c:\in.txt"
            ' splits into "-load" and "c:\in.txt", as "-loadts c:\in.txt" does into "-loadts".
            strOption = Mid(g_Cmd, 1, InStr(g_Cmd & " ", " ")) 'command-line option
            ' Len(strOption) still counts the trailing space at this point, so the remainder
            ' starts right after it. The option itself is trimmed only afterwards.
            g_Cmd = Mid(g_Cmd, Len(strOption) + 1)

            g_Cmd = Trim(g_Cmd)
            strOption = Trim(strOption)
            ' Options are matched without regard to case, so -LOADTS selects the same branch as
            ' -loadts.
            strOption = LCase(strOption)

            Select Case strOption

                '-------------------------------- Get pathnames--------
                Case "-load"
                    ' For -load the command file holds only the DSS file name.
                    strCmdFilename = g_Cmd
                    intFileNum = FreeFile()
                    FileOpen(intFileNum, strCmdFilename, OpenMode.Input)

                    ' Input reads one comma- or line-delimited field, so a file name containing a
                    ' comma must be quoted in the command file.
                    Input(intFileNum, strDSSFilename)
                    FileClose(intFileNum)

                    ' Output goes to the command file's path with .tmp appended. Opening for
                    ' Output replaces any earlier file of that name.
                    strTmpFilename = g_Cmd & ".tmp"
                    intFileNum = FreeFile()
                    FileOpen(intFileNum, strTmpFilename, OpenMode.Output)

                    ' CreateCatalogFile writes the .dsc catalog that WritePathnames then reads, so
                    ' they must run in this order. Both run while the DSS file is open.
                    If DSSOpenfile(strDSSFilename, g_ErrMsg) Then
                        CreateCatalogFile(strDSSFilename)
                        WritePathnames(strDSSFilename, intFileNum)
                        DSSCloseFile()
                    Else
                        MsgBox("Error: " & g_ErrMsg, , "File Not Opened")
                    End If

                    ' The .tmp file is closed even when the DSS open failed, which leaves it
                    ' empty.
                    FileClose(intFileNum)


                    '-------------------------------- Read time-series data--------
                Case "-loadts"
                    ' For -loadts the command file holds, in order, the DSS file, the start date,
                    ' the finish date and the pathname.
                    strCmdFilename = g_Cmd
                    intFileNum = FreeFile()
                    FileOpen(intFileNum, strCmdFilename, OpenMode.Input)

                    Input(intFileNum, strDSSFilename)
                    Input(intFileNum, strStartDate)
                    Input(intFileNum, strFinishDate)
                    Input(intFileNum, strPathname)

                    FileClose(intFileNum)

                    strTmpFilename = g_Cmd & ".tmp"
                    intFileNum = FreeFile()
                    FileOpen(intFileNum, strTmpFilename, OpenMode.Output)

                    If DSSOpenfile(strDSSFilename, g_ErrMsg) Then
                        ' Writes one line to the .tmp file for each value that is not a
                        ' missing-data flag.
                        LoadPathnameData(intFileNum, strPathname, strStartDate, strFinishDate)
                        DSSCloseFile()
                    Else
                        MsgBox("Error: " & g_ErrMsg, , "File Not Opened")
                    End If

                    FileClose(intFileNum)


                    '-------------------------------- Save time-series data--------
                Case "-savets"
                    strCmdFilename = g_Cmd 'text file
                    intFileNum = FreeFile()
                    FileOpen(intFileNum, strCmdFilename, OpenMode.Input)

                    ' Fields for -savets come in a fixed order: DSS file, pathname parts A to F,
                    ' start date, finish date, start time, finish time, units and type. Every
                    ' field after these is a value.
                    Input(intFileNum, strDSSFilename)
                    Input(intFileNum, strPathnamePartA)
                    Input(intFileNum, strPathnamePartB)
                    Input(intFileNum, strPathnamePartC)
                    Input(intFileNum, strPathnamePartD)
                    Input(intFileNum, strPathnamePartE)
                    Input(intFileNum, strPathnamePartF)
                    Input(intFileNum, strStartDate)
                    Input(intFileNum, strFinishDate)
                    Input(intFileNum, strStartTime)

                    Input(intFileNum, strFinishTime)

                    Input(intFileNum, strDataUnits)

                    Input(intFileNum, strDataType)
                    ' The array grows by one for each value, so values sit at indices 1 to
                    ' lngNumOfValues and index 0 stays unused. Three values fill flt(1) to flt(3)
                    ' and leave the count at 3.
                    lngNumOfValues = 0
                    While Not EOF(intFileNum)
                        lngNumOfValues = lngNumOfValues + 1
                        ReDim Preserve flt(lngNumOfValues)
                        Input(intFileNum, flt(lngNumOfValues))
                    End While

                    FileClose(intFileNum)

                    ' The count of values alone sets how long the stored series is.
                    ' SaveTimeSeriesData receives the start date and start time only.
                    If DSSOpenfile(strDSSFilename, g_ErrMsg) Then
                        SaveTimeSeriesData(strPathnamePartA, strPathnamePartB, strPathnamePartC, strPathnamePartD, strPathnamePartE, strPathnamePartF, strStartDate, strStartTime, strDataUnits, strDataType, lngNumOfValues, flt)
                        DSSCloseFile()
                    Else
                        MsgBox("Error: " & g_ErrMsg, , "File Not Opened")
                    End If


                    '-------------------------------- Save paired data--------
                Case "-savepd"


                    strCmdFilename = g_Cmd
                    intFileNum = FreeFile()
                    FileOpen(intFileNum, strCmdFilename, OpenMode.Input)


                    ' For -savepd the command file holds the DSS file, parts A to F, the value
                    ' count, the curve count, then the first units and type and the second units
                    ' and type, followed by the values.
                    Input(intFileNum, strDSSFilename)

                    Input(intFileNum, strPathnamePartA)
                    Input(intFileNum, strPathnamePartB)
                    Input(intFileNum, strPathnamePartC) 'Location
                    Input(intFileNum, strPathnamePartD) 'Start Date
                    Input(intFileNum, strPathnamePartE) 'Time Interval
                    Input(intFileNum, strPathnamePartF)

                    Input(intFileNum, lngNumOfValues)
                    Input(intFileNum, lngNumOfCurves)
                    Input(intFileNum, strDataUnits)
                    Input(intFileNum, strDataType)
                    Input(intFileNum, strDataUnits2)
                    Input(intFileNum, strDataType2)

                    ' Room for one block of lngNumOfValues entries plus one such block per curve.
                    ' For example, 10 values with 2 curves give 10 + 20 = 30, so indices run 0 to
                    ' 30.
                    ReDim flt(lngNumOfValues + lngNumOfValues * lngNumOfCurves)

                    intFileLine = 0
                    ' Values go into consecutive slots from index 0. A file with more fields than
                    ' the array has slots raises an index error, and Main has no handler for it.
                    While Not EOF(intFileNum)
                        Input(intFileNum, flt(intFileLine))
                        intFileLine = intFileLine + 1
                    End While
                    FileClose(intFileNum)


                    If DSSOpenfile(strDSSFilename, g_ErrMsg) Then
                        SavePairedData(strPathnamePartA, strPathnamePartB, strPathnamePartC, strPathnamePartD, strPathnamePartE, strPathnamePartF, lngNumOfValues, lngNumOfCurves, strDataUnits, strDataType, strDataUnits2, strDataType2, flt)
                        DSSCloseFile()
                    Else
                        MsgBox("Error: " & g_ErrMsg, , "File Not Opened")
                    End If


            ' Any option other than the four above ends here with a message.
            Case Else
                MsgBox("Error: The command line arguments are incorrect.")
        End Select

        End If
    End Sub

    ''' <summary>
    ''' Writes each pathname from the DSS file's catalog into the already open output file, one per
    ''' line. WriteLine puts each pathname in quotes.
    ''' </summary>
    Public Sub WritePathnames(ByRef strDSSFilename As String, ByRef intFileNum As Short)

        Dim strCatFilename As String 'catalog filename
        Dim intPathCount As Integer
        Dim strPathname() As String
        Dim intIndex As Integer

        ' The catalog name replaces the last three characters of the DSS name, so c:\data\run.dss
        ' gives c:\data\run.dsc.
        strCatFilename = Left(strDSSFilename, Len(strDSSFilename) - 3) & "dsc"
        ' intPathCount starts at 0 here, and PathnamesInCat adds to it while filling strPathname
        ' from index 1.
        PathnamesInCat(strCatFilename, intPathCount, strPathname)

        For intIndex = 1 To intPathCount
            WriteLine(intFileNum, strPathname(intIndex))
        Next

    End Sub

    ''' <summary>
    ''' Reads one regular time series between two dates and writes each present value as /date
    ''' time/value/ to the output file. Both dates are turned into Date values, and GetJulValues
    ''' builds the list of step times from the pathname's E part. DSSReadTimeSeries then reads that
    ''' many values from the start date at 0000, and value i is paired with time i.
    ''' </summary>
    Public Sub LoadPathnameData(ByRef intFileNum As Short, ByRef strPathName As String, ByRef strStartDate As String, ByRef strFinishDate As String)

        Dim flgErr As Boolean
        Dim dtValuesDates() As Double
        Dim dtStartDate As System.DateTime
        Dim dtFinishDate As System.DateTime
        Dim dtDataDate As System.DateTime
        Dim intRowCounter As Integer
        Dim intTimeValues As Integer
        Dim sngValues() As Single
        Dim strDSSDate As String
        Dim strDSSTime As String
        ' These fixed-length buffers pad or cut the strings to the widths handed to the library:
        ' 80 for the pathname, 20 for the date, 4 for the time and 8 for units and type.
        Dim CPath As New VB6.FixedLengthString(80)
        Dim CStartDate As New VB6.FixedLengthString(20)
        Dim Ctime As New VB6.FixedLengthString(4)
        Dim DataUnits As New VB6.FixedLengthString(8)
        Dim DataType As New VB6.FixedLengthString(8)
        Dim ErrMsg As String
        Dim g_ErrMsg As String

        'Converts date data to DSS date, 4 digits

        Dim strStartTime As String
        Dim strEpart As String
        ' Both dates are taken at 0000, so the window runs from midnight of the start date to
        ' midnight of the finish date.
        strStartTime = "0000"

        If Not ConvDSSDateTimeToJulian(strStartDate, strStartTime, dtStartDate, g_ErrMsg) Then
            MsgBox(g_ErrMsg)
            Exit Sub
        End If

        If Not ConvDSSDateTimeToJulian(strFinishDate, strStartTime, dtFinishDate, g_ErrMsg) Then
            MsgBox(g_ErrMsg)
            Exit Sub
        End If

        ' The E part names the step, such as 1HOUR. The step and the date window together give the
        ' number of values.
        If ExtractPathPart(strPathName, "E", strEpart) <> 0 Then
            MsgBox("Could not extract path part E: Time Interval")
            Exit Sub
        End If
        ' For 01JAN2000 to 02JAN2000 at 1HOUR, DateDiff gives 24 hours, so there are 24 / 1 + 1 =
        ' 25 times. The first time is the start itself.
        Call GetJulValues(dtStartDate, dtFinishDate, strEpart, intTimeValues, dtValuesDates)


        ' Sized for indices 1 to intTimeValues, although DSSReadTimeSeries sizes the array again
        ' before it reads.
        ReDim sngValues(intTimeValues)

        'Get values for each time
        CPath.Value = strPathName
        CStartDate.Value = strStartDate
        Ctime.Value = "0000"

        ' The result is True for status 0 and for the partial-data statuses 1 to 3, so sngValues
        ' can still hold missing-value flags.
        flgErr = DSSReadTimeSeries(CPath.Value, CStartDate.Value, Ctime.Value, intTimeValues, sngValues, DataUnits.Value, DataType.Value, ErrMsg)


        If Not flgErr Then
            MsgBox("Error: " & ErrMsg & "  Unable to read data for pathname " & strPathName, , "Pathname data not read")
            Exit Sub
        End If

        For intRowCounter = 1 To intTimeValues
            ' Values equal to -901 or -902, the missing flags named in DSSReadTimeSeries's
            ' messages, are skipped, so those times produce no output line.
            If (sngValues(intRowCounter) <> -901) And (sngValues(intRowCounter) <> -902) Then
                dtDataDate = Date.FromOADate(dtValuesDates(intRowCounter))

                ' The date comes out like January 01, 2000 and the time like 1:00:00.
                ' TimeWithColon returns a 7-character time that already has a colon unchanged.
                Call ConvJulianToWMSDateTime(dtDataDate, strDSSDate, strDSSTime)
                strDSSTime = TimeWithColon(strDSSTime)

                ' A written line reads, for example, /January 01, 2000 1:00:00/3.5/, and WriteLine
                ' puts it in quotes.
                WriteLine(intFileNum, "/" & Trim(strDSSDate) & " " & strDSSTime & "/" & sngValues(intRowCounter) & "/")
            End If
        Next intRowCounter
    End Sub

    ''' <summary>
    ''' Builds the catalog file for the open DSS file. OpenCatFile prepares the catalog on unit 12
    ''' through ZOPNCA, and ZCAT then lists the file's contents to that unit using IFLTAB. Finally
    ''' the unit is closed so that PathnamesInCat can read the file by name.
    ''' </summary>
    Public Sub CreateCatalogFile(ByRef strDSSFilename As String)

        '--------------------------- Declare constants for Catalog routine-------------------
        Dim lngCatUnit As Integer 'UNIT ASSIGNED TO CATALOG FILE, DEFAULT 12
        Dim lngOpenCatUnit As Integer 'Set = 0. This is option value.  Do not change
        Dim lngCreateCCat As Integer 'Does not return a value, pass data into subroutine, set = 0
        Dim lngValidCCat As Integer 'Not used for catalog file creation
        Dim lngSortCat As Integer '=0 leave unsorted
        Dim strCinstr As New VB6.FixedLengthString(120) 'directions as to what data is returned.  In this case "A" for abbreviated path
        'name (not used here)
        Dim lngAbbrev As Integer '-1 = return only "A" part of pathname and E & F parts.  Not used here
        Dim lngInUnit As Integer '=1 :number of input units, only one option at this time
        Dim lngNumRecs As Integer 'number of records in catalog

        Call OpenCatFile(strDSSFilename)

        lngCatUnit = CATFILENUM 'Catalog unit = 12
        lngOpenCatUnit = 0
        lngValidCCat = 0
        lngCreateCCat = 0
        strCinstr.Value = " "
        lngAbbrev = 0
        lngSortCat = -1
        lngCreateCCat = 0
        lngInUnit = 0

        ' The instruction string is a single space padded to 120 characters, and it is passed with
        ' its full length of 120.
        ZCAT(IFLTAB(1), lngCatUnit, lngOpenCatUnit, lngInUnit, strCinstr.Value, Len(strCinstr.Value), lngAbbrev, lngSortCat, lngValidCCat, lngNumRecs)

        ' Unit 12 must be closed here, before PathnamesInCat opens the same catalog with VB file
        ' input.
        FORTRANCLOSEFILE(lngCatUnit)

    End Sub

    ''' <summary>
    ''' Opens the catalog for the named DSS file on unit CATFILENUM through ZOPNCA. It passes -1 for
    ''' lngGenCat and 0 for the second catalog unit and its create flag. Only the first catalog's
    ''' status is checked: a status of 0 shows a warning, and the caller still goes on to ZCAT.
    ''' </summary>
    Public Sub OpenCatFile(ByRef strDSSFilename As String)

        Dim lngCatUnit As Integer
        Dim lngGenCat As Integer
        Dim lngOpnCatStatus As Integer
        Dim lngValidCat As Integer
        Dim lngCCatUnit As Integer
        Dim lngCreateCCat As Integer
        Dim lngOpnCCatStatus As Integer
        Dim lngValidCCat As Integer
        Dim lngNRecs As Integer

        lngCatUnit = CATFILENUM
        lngGenCat = -1
        lngCCatUnit = 0
        lngCreateCCat = 0
        ZOPNCA(strDSSFilename, Len(strDSSFilename), lngCatUnit, lngGenCat, lngOpnCatStatus, lngValidCat, lngCCatUnit, lngCreateCCat, lngOpnCCatStatus, lngValidCCat, lngNRecs)

        If lngOpnCatStatus = 0 Then
            MsgBox("Unable to open the catalog file.  Will attempt to read existing catalog")
        End If

    End Sub

    ''' <summary>
    ''' Reads nValues regular-interval values from the pathname in the open file, starting at the
    ''' given DSS date and time, into Values(1) to Values(nValues). It also fills units, type and
    ''' ErrMsg. Status 0 returns True with ErrMsg empty, and statuses 1 to 3 return True with a
    ''' note. Any other status returns False.
    ''' </summary>
    Public Function DSSReadTimeSeries(ByRef Pathname As String, ByRef StartDate As String, ByRef StartTime As String, ByRef nValues As Integer, ByRef Values() As Single, ByRef DataUnits As String, ByRef DataType As String, ByRef ErrMsg As String) As Boolean

        Dim lngIOFSET As Integer
        Dim lngISTAT As Integer

        ' Units and type become eight-space buffers, matching the eight-character lengths passed
        ' to ZRRTS.
        DataUnits = Space(8)
        DataType = Space(8)

        ' When no values are requested, the read is skipped and the function returns True, because
        ' lngISTAT is still 0. ErrMsg and Values are left as they were.
        If nValues = 0 Then

        Else
            ' The caller's array is replaced with indices 0 to nValues, and Values(1) is passed as
            ' the first slot, so index 0 stays unused.
            ReDim Values(nValues)
            ZRRTS(IFLTAB(1), Pathname, Len(Pathname), StartDate, Len(StartDate), StartTime, Len(StartTime), nValues, Values(1), DataUnits, Len(DataUnits), DataType, Len(DataType), lngIOFSET, lngISTAT)

            ErrMsg = ""
            ' A status with no case below still returns False, with ErrMsg empty.
            Select Case lngISTAT
                Case 1
                    ErrMsg = "Some missing data values were detected (-901)."
                    DSSReadTimeSeries = True
                    Exit Function
                Case 2
                    ErrMsg = "Missing record(s) (-902), but some where found."
                    DSSReadTimeSeries = True
                    Exit Function
                Case 3
                    ErrMsg = "Missing records and missing data in the data set, however some data values were found."
                    DSSReadTimeSeries = True
                    Exit Function
                ' Statuses 4 and above do not exit early; they reach the False result at the end.
                Case 4
                    ErrMsg = "There were no data values for this time window, but a record was read."
                Case 5
                    ErrMsg = "No records were found (the data returned all -902's)."
                Case 10
                    ErrMsg = "A fatal error occured."
                Case 11
                    ErrMsg = "The number of values requested was less than one."
                Case 12
                    ErrMsg = "A non-standard time interval was provided in the E part of the pathname."
                Case 15
                    ErrMsg = "The starting date or time was not recognized."
                Case 20
                    ErrMsg = "The data was not recognized as regular-time series."
                Case 24
                    ErrMsg = "The pathname given does not meet the regular time series conventions."
                Case 53
                    ErrMsg = "The data could not be uncompressed."
            End Select
        End If

        If lngISTAT = 0 Then
            DSSReadTimeSeries = True
        Else
            DSSReadTimeSeries = False
        End If


    End Function
    ''' <summary>
    ''' Turns a date string and a time string into a Date in dt and returns True on success. A date
    ''' without slashes is split wherever digits meet letters, so 01JAN2000 becomes 01/JAN/2000
    ''' before conversion. A time may be hhmm, hmm, h or hh:mm. Hour 24 becomes 00 on the next day,
    ''' and any hour above 24 fails. An empty date returns False and leaves dt and msg untouched.
    ''' </summary>
    Public Function ConvDSSDateTimeToJulian(ByRef strDate As String, ByRef strTime As String, ByRef dt As Date, ByRef msg As String) As Boolean

        ' Any conversion error jumps to ErrHandler, which returns False with dt set to OLE day 0
        ' and the inputs quoted in msg.
        On Error GoTo ErrHandler
        Dim ascCode As Integer
        Dim i As Integer
        Dim new_date As String
        Dim lngHour As Integer
        Dim lngDayChange As Integer

        Dim ld As String
        Dim lt As String

        ld = Trim(strDate)
        lt = Trim(strTime)

        If Len(ld) = 0 Then
            Exit Function
        End If


        If InStr(ld, "/") = 0 Then
            ' v marks each digit position with -1 and leaves letters at 0. A slash is inserted
            ' wherever the mark changes between neighbours.
            Dim v(Len(ld)) As Integer

            For i = 1 To Len(ld)
                ascCode = Asc(Mid(ld, i, 1))
                If (ascCode > 47 And ascCode < 58) Then v(i) = -1
            Next
            new_date = Left(ld, 1)
            For i = 2 To Len(ld)
                If v(i) <> v(i - 1) Then new_date = new_date & "/"
                new_date = new_date & Mid(ld, i, 1)
            Next

            ' Only a 4-character result gets the first of January added, so a bare year such as
            ' 2000 becomes 1/1/2000.
            If Len(new_date) = 4 Then new_date = "1/1/" & new_date

            ld = new_date
        End If
        ' With Option Strict Off, the string converts to a Date using the current culture's date
        ' parsing.
        dt = ld

        If Len(lt) <> 0 Then
            'process time
            'test if there is a ":"
            If InStr(lt, ":") = 0 Then
                ' The last two digits are the minutes, so 1300 becomes 13:00 and 900 becomes 9:00.
                ' One or two digits are whole hours, so 7 becomes 7:00.
                If Len(lt) > 2 Then
                    lt = Left(lt, Len(lt) - 2) & ":" & Right(lt, 2)
                Else
                    lt = lt & ":00"
                End If
            End If
            ' The hour is everything before the last three characters, so 24:00 gives 24 and 9:00
            ' gives 9.
            lngHour = Val(Left(lt, Len(lt) - 3))
            ' 24:00 becomes 00:00 of the next day, so 31DEC1999 with 2400 gives 1 Jan 2000 00:00.
            If lngHour = 24 Then
                lngDayChange = lngHour \ 24
                dt = DateAdd(DateInterval.Day, lngDayChange, dt)
                lt = VB6.Format(lngHour - lngDayChange * 24, "00") & Right(lt, 3)
            ElseIf lngHour > 24 Then
                GoTo ErrHandler
            End If

            ' A time-only string converts to a date on OLE day 0, so its OA value is just the day
            ' fraction. For example, 13:00 adds 0.5416667 days to the date.
            dt = dt.AddDays(CType(lt, Date).ToOADate)
        End If
        ConvDSSDateTimeToJulian = True

        Exit Function

ErrHandler:
        msg = "Error resolving date/time : " & strDate & "  " & strTime
        dt = Date.FromOADate(0)
        ConvDSSDateTimeToJulian = False

    End Function

    ''' <summary>
    ''' Formats a Date as DSS-style date and time text, such as 01Jan2000 and 1300. The month keeps
    ''' the case the format gives it and is not upper-cased. With Set0000to2400 set, midnight is
    ''' written as 2400 of the previous day, so 2 Jan 2000 00:00 gives 01Jan2000 and 2400.
    ''' </summary>
    Public Sub ConvJulianToDSSDateTime(ByRef dt As Date, ByRef strDate As String, ByRef strTime As String, ByRef Set0000to2400 As Boolean)

        strTime = VB6.Format(dt, "hhnn")
        strDate = VB6.Format(dt, "ddMMMyyyy")
        If strTime = "0000" And Set0000to2400 Then
            strTime = "2400"
            strDate = VB6.Format(DateAdd(DateInterval.Day, -1, dt), "ddMMMyyyy")
        End If
    End Sub

    ''' <summary>
    ''' Formats a Date for LoadPathnameData's output. The time has no leading zero on the hour, as
    ''' in 9:05:00. The date uses the full month name, a two-digit day and the year, as in January
    ''' 05, 2000.
    ''' </summary>
    Public Sub ConvJulianToWMSDateTime(ByRef dt As Date, ByRef strDate As String, ByRef strTime As String)

        strTime = VB6.Format(dt, "h:nn:ss")
        strDate = VB6.Format(dt, "mmmm dd, yyyy")
    End Sub
    ''' <summary>
    ''' Maps a DSS E-part interval such as 15MIN to a DateAdd/DateDiff interval letter and a step
    ''' count: s for seconds, n for minutes, h for hours, d for days, ww for weeks, m for months and
    ''' yyyy for years. Matching ignores case and surrounding spaces. Any other text gives an empty
    ''' interval and a count of 0, which GetJulValues treats as no values.
    ''' </summary>
    Public Sub GetDateAddData(ByRef DSSInterval As String, ByRef Interval As String, ByRef n As Double)

        Select Case UCase(Trim(DSSInterval))

            Case "1SEC"
                Interval = "s"
                n = 1
            Case "2SEC"
                Interval = "s"
                n = 2
            Case "3SEC"
                Interval = "s"
                n = 3
            Case "4SEC"
                Interval = "s"
                n = 4
            Case "5SEC"
                Interval = "s"
                n = 5
            Case "6SEC"
                Interval = "s"
                n = 6
            Case "10SEC"
                Interval = "s"
                n = 10
            Case "12SEC"
                Interval = "s"
                n = 12
            Case "15SEC"
                Interval = "s"
                n = 15
            Case "20SEC"
                Interval = "s"
                n = 20
            Case "30SEC"
                Interval = "s"
                n = 30
            Case "1MIN"
                Interval = "n"
                n = 1
            Case "2MIN"
                Interval = "n"
                n = 2
            Case "3MIN"
                Interval = "n"
                n = 3
            Case "4MIN"
                Interval = "n"
                n = 4
            Case "5MIN"
                Interval = "n"
                n = 5
            Case "6MIN"
                Interval = "n"
                n = 6
            Case "10MIN"
                Interval = "n"
                n = 10
            Case "12MIN"
                Interval = "n"
                n = 12
            Case "15MIN"
                Interval = "n"
                n = 15
            Case "20MIN"
                Interval = "n"
                n = 20
            Case "30MIN"
                Interval = "n"
                n = 30
            Case "1HOUR"
                Interval = "h"
                n = 1
            Case "2HOUR"
                Interval = "h"
                n = 2
            Case "3HOUR"
                Interval = "h"
                n = 3
            Case "4HOUR"
                Interval = "h"
                n = 4
            Case "6HOUR"
                Interval = "h"
                n = 6
            Case "8HOUR"
                Interval = "h"
                n = 8
            Case "12HOUR"
                Interval = "h"
                n = 12
            Case "1DAY"
                Interval = "d"
                n = 1
            Case "1WEEK"
                Interval = "ww"
                n = 1
            ' 1MON and 1YEAR step by calendar months and years, so the length of a step varies
            ' from one step to the next.
            Case "1MON"
                Interval = "m"
                n = 1
            Case "1YEAR"
                Interval = "yyyy"
                n = 1
            Case Else
                Interval = ""
                n = 0
        End Select
    End Sub

    ''' <summary>
    ''' True only when the file exists and has the read-only attribute. A file that does not exist
    ''' counts as not read-only.
    ''' </summary>
    Public Function FileIsReadOnly(ByRef Filename As String) As Boolean

        If FileExists(Filename) Then
            ' GetAttr returns a bit mask, so the And tests the read-only bit alone.
            If GetAttr(Filename) And FileAttribute.ReadOnly Then
                FileIsReadOnly = True
            Else
                FileIsReadOnly = False
            End If
        Else
            FileIsReadOnly = False
        End If

    End Function

    ''' <summary>
    ''' True when FileLen succeeds and False when it raises any error, such as for a missing file.
    ''' Because the result is an Integer, True is held as -1.
    ''' </summary>
    Public Function FileExists(ByRef Filename As String) As Integer

        On Error GoTo ErrHandler
        Dim lngFileLen As Integer

        FileExists = True
        lngFileLen = FileLen(Filename)

        Exit Function

ErrHandler:
        FileExists = False

    End Function

    ''' <summary>
    ''' Opens the DSS file for the module's later calls and returns True on success. It refuses if
    ''' the .msg file beside the DSS file is read-only. Otherwise it saves the current directory and
    ''' moves to the DSS file's drive and folder. It then opens the message file on unit 10, sets
    ''' MUNIT to that same unit through ZSET, and opens the DSS file by its bare name into IFLTAB.
    ''' Success is judged by msg being empty afterwards, so the caller must pass an empty msg.
    ''' </summary>
    Public Function DSSOpenfile(ByRef Filename As String, ByRef msg As String) As Boolean

        Dim lname As String
        Dim lext As String
        Dim lpath As String
        Dim msgFilename As String
        Dim lngISTAT As Integer

        msgFilename = Filename & ".msg"
        ' The read-only check uses the DSS file's full name plus .msg, so c:\data\run.dss is
        ' checked as c:\data\run.dss.msg.
        If FileIsReadOnly(msgFilename) Then
            msg = "Unable to access the DSS file because the Message" & " File: """ & Filename & ".msg"" has its attributes set to read-only."
            DSSOpenfile = False
            Exit Function
        End If

        DSSCurDirectory = CurDir()
        ' Splits c:\data\run.dss into the path c:\data\, the file run. and the extension dss. The
        ' file part keeps its period, so lname & lext rebuilds run.dss.
        Call Path_File_Ext(Filename, lpath, lname, lext, "", "")
        ' The drive changes only when the first letters differ and the path does not start with a
        ' backslash.
        If Left(CurDir(), 1) <> Left(lpath, 1) And Left(lpath, 1) <> "\" Then
            ChDrive(Left(lpath, 1))
        End If
        ' Path_File_Ext keeps the trailing backslash on lpath, so it is dropped for the
        ' comparison: "c:\data\" is compared as "c:\data". A name without a folder stays in the
        ' current directory.
        If lpath <> "" AndAlso CurDir() <> Left(lpath, Len(lpath) - 1) Then
            ChDir(lpath)
        End If
        DSSMessageFile = lname & lext & ".msg"
        ' Unit 10 stays open until DSSCloseFile closes unit CATFILENUM - 2.
        lngISTAT = FORTRANOPENFILE(DSSMessageFile, Len(DSSMessageFile), 10)
        Call ZSET("MUNIT", 5, " ", 1, 10)
        ' The bare name is enough here because the current folder is now the DSS file's folder.
        Call ZOPEN(IFLTAB(1), lname & lext, Len(lname & lext), lngISTAT)

        ' Each listed status gets its own text, and any other nonzero status gets the general
        ' message.
        Select Case lngISTAT
            Case 0
                'OK
            Case -1
                msg = "Unable to create the DSS file."
            Case -2
                msg = "Unable to connect to the DSS file."
            Case -3
                msg = "Incompatible DSS version."
            Case -10
                msg = "No filename provided."
            Case Else
                msg = "Error opening DSS file."
        End Select


        If Len(msg) = 0 Then
            DSSOpenfile = True
        Else
            DSSOpenfile = False
        End If
    End Function

    ''' <summary>
    ''' Undoes DSSOpenfile. It closes the DSS file held in IFLTAB, closes unit 10 (CATFILENUM - 2)
    ''' holding the message file, and returns to the saved drive and folder. DSSCurDirectory must
    ''' have been set by an earlier DSSOpenfile.
    ''' </summary>
    Public Sub DSSCloseFile()

        Dim lngISTAT As Integer

        Call ZCLOSE(IFLTAB(1))
        lngISTAT = FORTRANCLOSEFILE(CATFILENUM - 2)

        ' The same drive test as in DSSOpenfile, applied in reverse using the saved directory.
        If Left(CurDir(), 1) <> Left(DSSCurDirectory, 1) And Left(DSSCurDirectory, 1) <> "\" Then
            ChDrive(Left(DSSCurDirectory, 1))
        End If
        If CurDir() <> Left(DSSCurDirectory, Len(DSSCurDirectory) - 1) Then
            ChDir(DSSCurDirectory)
        End If

    End Sub

    ''' <summary>
    ''' Builds the pathname /A/B/C/D/E/F/ from the six parts and turns the start date and start time
    ''' into DSS date and time text. It then stores the values through DSSWriteTimeSeries, and a
    ''' nonzero status shows its message.
    ''' </summary>
    Public Sub SaveTimeSeriesData(ByRef strDSSPathpartA As String, ByRef strDSSPathpartB As String, ByRef strDSSPathpartC As String, ByRef strDSSPathpartD As String, ByRef strDSSPathpartE As String, ByRef strDSSPathpartF As String, ByRef strStartDate As String, ByRef strStartTime As String, ByRef strDataUnits As String, ByRef strDataType As String, ByRef lngNumOfValues As Integer, ByRef sglNewValues() As Single)
        Dim lngISTAT As Integer
        Dim ErrMsg As String
        Dim sFirstValueDate As String
        Dim sFirstValueTime As String
        Dim ts24 As Boolean
        ' The pathname is padded or cut to 80 characters, the date to 20 and the time to 4.
        Dim strPathname As New VB6.FixedLengthString(80)
        Dim CStartDate As New VB6.FixedLengthString(20)
        Dim CStartTime As New VB6.FixedLengthString(4)

        strPathname.Value = "/" & strDSSPathpartA & "/" & strDSSPathpartB & "/" & strDSSPathpartC & "/" & strDSSPathpartD & "/" & strDSSPathpartE & "/" & strDSSPathpartF & "/"

        ' The start time is converted on its own, and its DSS time is kept in CStartTime before the
        ' date call on the next line overwrites sFirstValueTime. Midnight comes back as "2400"
        ' with ts24 True.
        ts24 = DateTimetoDSS(strStartTime, sFirstValueDate, sFirstValueTime)
        CStartTime.Value = sFirstValueTime

        ' Only the date text is kept from this call. For a date-only string the time comes back as
        ' 2400 and is not used.
        DateTimetoDSS(strStartDate, sFirstValueDate, sFirstValueTime)

        ' When the start time was midnight, the time stays 2400 and the date moves back one day,
        ' so a start of 1/2/2000 at 00:00 is stored as 01JAN2000 2400.
        If ts24 = True Then sFirstValueDate = SubtractDay(sFirstValueDate)
        CStartDate.Value = sFirstValueDate

        DSSWriteTimeSeries(strPathname.Value, CStartDate.Value, CStartTime.Value, lngNumOfValues, sglNewValues, strDataUnits, strDataType, lngISTAT, ErrMsg)


        If lngISTAT <> 0 Then
            MsgBox(ErrMsg)
        End If
    End Sub

    ''' <summary>
    ''' Stores nValues regular-interval values under Path in the open file, starting at StartDate
    ''' and StartTime, and turns the returned status into msg. A status not listed below leaves msg
    ''' as the caller passed it.
    ''' </summary>
    Public Sub DSSWriteTimeSeries(ByRef Path As String, ByRef StartDate As String, ByRef StartTime As String, ByRef nValues As Integer, ByRef Values() As Single, ByRef DataUnits As String, ByRef DataType As String, ByRef ISTAT As Integer, ByRef msg As String)

        Dim IPLAN As Integer
        Dim CUnits As New VB6.FixedLengthString(8)
        Dim [CType] As New VB6.FixedLengthString(8)

        ' Units and type are each padded or cut to eight characters.
        CUnits.Value = DataUnits
        [CType].Value = DataType

        ' Values(1) is the first value sent, matching the 1-based array built in Main. IPLAN is
        ' 0. Units and type are padded or cut to 8 characters.
        Call ZSRTS(IFLTAB(1), Path, Len(Path), StartDate, Len(StartDate), StartTime, Len(StartTime), nValues, Values(1), CUnits.Value, Len(CUnits.Value), [CType].Value, Len([CType].Value), IPLAN, ISTAT)

        Select Case ISTAT
            Case 0
                msg = "Data successfully stored"
            Case 4
                msg = "All input data provided was missing data (-901)"
            Case 11
                msg = "The number of values to store was less than one"
            Case 12
                msg = "Unregonized time interval (E Part)"
            Case 15
                msg = "The start data or time is invalid"
            Case 24
                msg = "The pathname given does not meet the regular-interval time seires conventions"
            Case 51
                msg = "Unrecognized data compression scheme"
            Case 52
                msg = "Invalid precision exponent specified for the delta data compression method"
        End Select

    End Sub


    Public Sub SavePairedData(ByRef strDSSPathpartA As String, ByRef strDSSPathpartB As String, ByRef strDSSPathpartC As String, ByRef strDSSPathpartD As String, ByRef strDSSPathpartE As String, ByRef strDSSPathpartF As String, ByRef lngNumOfValues As Integer, ByRef lngNumOfCurves As Integer, ByRef strDataUnits As String, ByRef strDataType As String, ByRef strDataUnits2 As String, ByRef strDataType2 As String, ByRef sglNewValues() As Single)
        Dim lngISTAT As Integer
        Dim ErrMsg As String
        Dim strPathname As New VB6.FixedLengthString(80)

        strPathname.Value = "/" & strDSSPathpartA & "/" & strDSSPathpartB & "/" & strDSSPathpartC & "/" & strDSSPathpartD & "/" & strDSSPathpartE & "/" & strDSSPathpartF & "/"
        DSSWritePairedData(strPathname.Value, lngNumOfValues, lngNumOfCurves, sglNewValues, strDataUnits, strDataType, strDataUnits2, strDataType2, lngISTAT, ErrMsg)
        If lngISTAT <> 0 Then
            MsgBox(ErrMsg)
        End If
    End Sub

    ''' <summary>
    ''' Stores a paired-data record: nValues and nCurves, two units-and-type pairs, and the values
    ''' starting at Values(0). This writer therefore reads the array from index 0, unlike the
    ''' time-series writer. No label or header data is sent: the label is empty, and IHORIZ, IPLAN,
    ''' ILABEL, IHEADU and NHEADU are all 0.
    ''' </summary>
    Public Sub DSSWritePairedData(ByRef Path As String, ByRef nValues As Integer, ByRef nCurves As Integer, ByRef Values() As Single, ByRef DataUnits As String, ByRef DataType As String, ByRef DataUnits2 As String, ByRef DataType2 As String, ByRef STAT As Integer, ByRef msg As String)

        Dim IPLAN As Integer
        Dim CLABEL As String
        Dim IHORIZ As Integer

        ' Each units and type string is padded or cut to eight characters before the call.
        Dim CUnits1 As New VB6.FixedLengthString(8)
        Dim CUnits2 As New VB6.FixedLengthString(8)
        Dim CType1 As New VB6.FixedLengthString(8)
        Dim CType2 As New VB6.FixedLengthString(8)
        Dim ILABEL As Integer = 0
        Dim IHEADU As Integer = 0
        Dim NHEADU As Integer = 0


        IPLAN = 0
        CLABEL = ""


        CUnits1.Value = DataUnits
        CUnits2.Value = DataUnits2

        CType1.Value = DataType
        CType2.Value = DataType2

        Call ZSPD(IFLTAB(1), Path, Len(Path), nValues, nCurves, IHORIZ, CUnits1.Value, Len(CUnits1.Value), CType1.Value, Len(CType1.Value), CUnits2.Value, Len(CUnits2.Value), CType2.Value, Len(CType2.Value), Values(0), CLABEL, Len(CLABEL), ILABEL, IHEADU, NHEADU, IPLAN, STAT)


        ' Status texts here are the same as those in DSSWriteTimeSeries.
        Select Case STAT
            Case 0
                msg = "Data successfully stored"
            Case 4
                msg = "All input data provided was missing data (-901)"
            Case 11
                msg = "The number of values to store was less than one"
            Case 12
                msg = "Unregonized time interval (E Part)"
            Case 15
                msg = "The start data or time is invalid"
            Case 24
                msg = "The pathname given does not meet the regular-interval time seires conventions"
            Case 51
                msg = "Unrecognized data compression scheme"
            Case 52
                msg = "Invalid precision exponent specified for the delta data compression method"
        End Select


    End Sub

    ''' <summary>
    ''' Lists the times from dtStart to dtEnd at the DSS interval as OLE date numbers in JulVal(1)
    ''' to JulVal(nJulVal), and sets nJulVal. An unknown interval gives a count of 0 and leaves
    ''' JulVal unchanged.
    ''' </summary>
    Public Sub GetJulValues(ByRef dtStart As Date, ByRef dtEnd As Date, ByRef DSSInterval As String, ByRef nJulVal As Integer, ByRef JulVal() As Double)

        Dim i As Integer
        Dim Interval As String
        Dim n As Double

        GetDateAddData(DSSInterval, Interval, n)
        If Interval = "" Then
            nJulVal = 0
        Else
            ' DateDiff counts whole interval units, which are divided by the step and increased by
            ' one for the start. With 15MIN over one hour, 60 / 15 + 1 = 5. The division is
            ' floating point, and assigning it to an Integer rounds the result.
            nJulVal = DateDiff(Interval, dtStart, dtEnd) / n + 1
            ReDim JulVal(nJulVal)
            ' Slot 0 holds a time one step before the start, so the loop's first step lands
            ' exactly on dtStart.
            JulVal(0) = DateAdd(Interval, -n, dtStart).ToOADate
            For i = 1 To nJulVal
                ' Each time is built from the one before it, so monthly steps from 31 Jan 2000 go
                ' to 29 Feb and then stay on the 29th. The next line passes each value through
                ' text to keep only whole seconds.
                JulVal(i) = DateAdd(Interval, n, Date.FromOADate(JulVal(i - 1))).ToOADate
                'usually remove seconds
                JulVal(i) = CDate(VB6.Format(JulVal(i), "dd/mmm/yyyy hh:nn:ss")).ToOADate
            Next
        End If
    End Sub

    ''' <summary>
    ''' Splits a path into folder, file and extension. The folder keeps its trailing backslash and
    ''' the file keeps its trailing period, so c:\data\run.dss gives c:\data\, run. and dss. A name
    ''' without a backslash gets DefPath as its folder. Because PathandFileName is ByRef, the trim
    ''' also changes the caller's variable.
    ''' </summary>
    Public Sub Path_File_Ext(ByRef PathandFileName As String, ByRef Path As String, ByRef File As String, ByRef Exten As String, ByRef DefPath As String, ByRef DefFile As String)

        Dim lngPeriod As Integer
        Dim lngBackSlash As Integer

        PathandFileName = Trim(PathandFileName)
        ' Any 3-character input, such as dss, is taken as an extension alone, with DefPath and
        ' DefFile as the folder and file.
        If Len(PathandFileName) = 3 Then
            Path = DefPath
            File = DefFile
            Exten = PathandFileName
        ElseIf InStr(PathandFileName, "\") <> 0 Then
            lngBackSlash = InstrLast(PathandFileName, "\")
            lngPeriod = InstrLast(PathandFileName, ".")
            If lngPeriod = 0 Then
                lngPeriod = Len(PathandFileName) + 1
            End If
            Path = Left(PathandFileName, lngBackSlash)
            File = Mid(PathandFileName, lngBackSlash + 1, lngPeriod - lngBackSlash)
            Exten = Right(PathandFileName, Len(PathandFileName) - lngPeriod)
        ElseIf Len(PathandFileName) <> 0 Then
            Path = DefPath
            lngPeriod = InstrLast(PathandFileName, ".")
            If lngPeriod <> 0 Then
                File = Left(PathandFileName, lngPeriod)
                Exten = Right(PathandFileName, Len(PathandFileName) - lngPeriod)
            Else
                File = PathandFileName
                Exten = ""
            End If
        Else
            Path = ""
            File = ""
            Exten = ""
        End If

    End Sub


    ''' <summary>
    ''' Returns the 1-based position of the last occurrence of one character, or 0 when it is absent
    ''' or the string is empty. It compares one character at a time, so a LookForChar longer than
    ''' one character never matches.
    ''' </summary>
    Public Function InstrLast(ByRef strng As String, ByRef LookForChar As String) As Integer
        Dim i As Integer
        For i = Len(strng) To 1 Step -1
            If Mid(strng, i, 1) = LookForChar Then
                InstrLast = i
                Exit Function
            End If
        Next
        InstrLast = 0
    End Function

    ''' <summary>
    ''' Turns a ZOPEN status into text. The listed codes match those in DSSOpenfile; other positive
    ''' values read as a failed open and other negative values as unknown.
    ''' </summary>
    Public Function IOSTATMsgZOPEN(ByRef IOSTAT As Integer) As String

        Select Case IOSTAT
            Case 0
                IOSTATMsgZOPEN = "Successful Open"
            Case -1
                IOSTATMsgZOPEN = "Unable to create DSS file"
            Case -2
                IOSTATMsgZOPEN = "Unable to connect to the file"
            Case -3
                IOSTATMsgZOPEN = "Incompatible DSS versions"
            Case -10
                IOSTATMsgZOPEN = "No file name was provided"
            Case Else
                If IOSTAT > 0 Then
                    IOSTATMsgZOPEN = "Unable to OPEN the file"
                Else
                    IOSTATMsgZOPEN = "Unknown Error"
                End If
        End Select
    End Function

    ''' <summary>
    ''' Turns a ZSRTS status into text. Any status of 10 or more starts with the fatal-error prefix
    ''' and adds a specific reason for 11, 12, 15, 24, 51 and 52. Statuses 1 to 3, 5 to 9 and
    ''' negative values give "Unknown error" alone, because the function value is still empty when
    ''' it is appended.
    ''' </summary>
    Public Function IOSTATMsgZSRTS(ByRef IOSTAT As Integer) As String

        Select Case IOSTAT
            Case 0
                IOSTATMsgZSRTS = "The data was successfully stored"
            Case 4
                IOSTATMsgZSRTS = "All of the input data provided were missing data flags (-901)"
            Case Is >= 10
                IOSTATMsgZSRTS = "A Fatal Error Occurred:  "
                Select Case IOSTAT
                    Case 11
                        IOSTATMsgZSRTS = IOSTATMsgZSRTS & "The number of values to store is less than one"
                    Case 12
                        IOSTATMsgZSRTS = IOSTATMsgZSRTS & "Unrecognized time interval (E part)"
                    Case 15
                        IOSTATMsgZSRTS = IOSTATMsgZSRTS & "The starting date or time is invalid"
                    Case 24
                        IOSTATMsgZSRTS = IOSTATMsgZSRTS & "The pathname given does not meet the regular-interval time series-conventions"
                    Case 51
                        IOSTATMsgZSRTS = IOSTATMsgZSRTS & "Unrecognized data compression scheme.  Valid schemes are 0 to 5"
                    Case 52
                        IOSTATMsgZSRTS = IOSTATMsgZSRTS & "Invalid precision exponent specified for the delta data compression method.  The precision exponent range is -6 to 6"
                    Case Else
                        IOSTATMsgZSRTS = IOSTATMsgZSRTS & "Unknown error"
                End Select
            Case Else
                IOSTATMsgZSRTS = IOSTATMsgZSRTS & "Unknown error"
        End Select

    End Function

    ''' <summary>
    ''' Describes a DSS record type given either as a number (100, 110, 200 or 300) or, when the
    ''' number is 0, as a code (RTS, ITS, PD or TXT). Unknown values give Undefined. With both
    ''' arguments omitted, the defaults 0 and UND also give Undefined.
    ''' </summary>
    Public Function DataTypeDescription(Optional ByRef lDType As Integer = 0, Optional ByRef CDTYPE As String = "UND") As String

        Dim strDescription As String
        strDescription = "Undefined"

        If lDType = 0 Then
            Select Case CDTYPE
                Case "UND"
                    strDescription = "Undefined"
                Case "RTS"
                    strDescription = "Regular-Interval Time Series Data"
                Case "ITS"
                    strDescription = "Irregular-Interval Time Series Data"
                Case "PD"
                    strDescription = "Paired Data"
                Case "TXT"
                    strDescription = "Text Data"
            End Select
        Else
            Select Case lDType
                Case 0
                    strDescription = "Undefined"
                Case 100
                    strDescription = "Regular-Interval Time Series Data"
                Case 110
                    strDescription = "Irregular-Interval Time Series Data"
                Case 200
                    strDescription = "Paired Data"
                Case 300
                    strDescription = "Text Data"
            End Select
        End If

        DataTypeDescription = strDescription

    End Function
    ''' <summary>
    ''' nPath is added to, not reset, so the caller must start it at 0. Pathname is resized to hold
    ''' entries 1 to nPath.
    ''' </summary>
    Public Sub PathnamesInCat(ByRef Filename As String, ByRef nPath As Integer, ByRef Pathname() As String)
        'Returns the number of Paths and the  Pathnames in a catalog file.

        Dim strLine As String
        Dim intFileNum As Short
        Dim i As Integer
        ' Records which step was running, so the handler can choose the error text.
        Dim phase As String
        Dim intPartDelim As Integer

        '------------------------------------------ Open File --------------------------
        On Error GoTo ErrHandler
        intFileNum = FreeFile()
        phase = "Open"
        FileOpen(intFileNum, Filename, OpenMode.Input)

        '------------------------------------- Skip leading lines in the catalog file---------------------
        phase = "File"
        ' The first ten lines are treated as a header. A file with fewer lines raises an
        ' end-of-file error while phase is File.
        For i = 1 To 10 'Skip expected leading lines in catalog file
            strLine = LineInput(intFileNum)
        Next

        '-------------------------------------- Read filename and save -------------------

        ReDim Pathname(1)
        Do While Not EOF(intFileNum)
            strLine = LineInput(intFileNum)

            ' Each entry has its pathname after a fixed-width prefix. A slash in column 19 marks
            ' the short layout and a slash in column 57 the long one. The pathname is everything
            ' from that slash on, so for the short layout the first 18 characters are dropped.
            If Mid(strLine, 19, 1) = "/" Then 'Short catalog entry
                intPartDelim = 18
            ElseIf Mid(strLine, 57, 1) = "/" Then 'long catalog entry
                intPartDelim = 56
            Else 'Someone changed the catalog file
                ' Any other line, including a blank one, stops the read. The file is closed and
                ' control jumps to the handler, with entries read so far still in Pathname.
                phase = "File"
                FileClose(intFileNum)
                GoTo ErrHandler
            End If

            nPath = nPath + 1
            ' Grows by one entry each time, leaving index 0 empty.
            ReDim Preserve Pathname(nPath)
            Pathname(nPath) = Right(strLine, Len(strLine) - intPartDelim)
        Loop
        FileClose(intFileNum)
        Exit Sub


        '------------------------------------- end of read pathnames-----------------------------------
        ' Error handling
ErrHandler:

        ' The catalog file is closed, the error number is kept and only the description is
        ' replaced. Any failure while opening reads "File Not Found", and any later failure reads
        ' "Bad Catalog File".
        FileClose(intFileNum)
        If phase = "Open" Then
            Err.Description = "File Not Found"
        ElseIf phase = "File" Then
            Err.Description = "Bad Catalog File"
        End If
        Err.Raise(Err.Number, , Err.Description)

    End Sub

    ' Returns a Short that represents a positive
    ' or negative value identifying the problem.
    Public Function PathIsValid(ByRef sPath As String) As Short

        ' Checks a whole pathname and returns 0 or the first failing code: -4 under 7 characters,
        ' -5 over 80, -1 or -2 when the first or last character is not a slash, and -3 when there
        ' are not exactly 7 slashes. Otherwise it returns the first nonzero code from
        ' PathPartIsValid for parts A to F in order. /A/B/C/D/E/F/ has 13 characters and 7
        ' slashes, and passes.
        Dim intIndex As Integer
        Dim intNumSlashes As Integer
        Dim intStartPos As Integer
        Dim intPos As Integer
        Dim intRC As Integer
        Dim intPart As Integer

        ' The length checks come first, so a path that is too short reports -4 even if its slashes
        ' are also wrong.
        If Len(sPath) < 7 Then
            PathIsValid = -4
        ElseIf Len(sPath) > 80 Then
            PathIsValid = -5
        ElseIf Mid(sPath, 1, 1) <> "/" Then
            PathIsValid = -1
        ElseIf Mid(sPath, Len(sPath), 1) <> "/" Then
            PathIsValid = -2
        Else
            ' Count the number of slashes.
            intNumSlashes = 0
            For intIndex = 1 To Len(sPath)
                If Mid(sPath, intIndex, 1) = "/" Then
                    intNumSlashes = intNumSlashes + 1
                End If
            Next intIndex

            If intNumSlashes <> 7 Then
                PathIsValid = -3
            Else
                ' Loop through the pathname parts and
                ' validate them.
                intStartPos = 1
                ' Position 2 is just past the leading slash. Each part runs up to the next slash,
                ' and the search resumes one past it.
                intPos = 2
                For intPart = 1 To 6 Step 1

                    intStartPos = intPos

                    ' Find the end of the current part.
                    While Mid(sPath, intPos, 1) <> "/"
                        intPos = intPos + 1
                    End While

                    ' An empty part, as between two adjacent slashes, is checked with length 0 and
                    ' passes.
                    intRC = PathPartIsValid(Mid(sPath, intStartPos, intPos - intStartPos))

                    If intRC <> 0 Then
                        PathIsValid = intRC
                        Exit For
                    Else
                        ' Go to next portion of sPath.
                        intPos = intPos + 1
                    End If

                Next intPart

            End If

        End If

    End Function

    ' Returns an integer that represents a positive
    ' or negative value identifying the problem.
    Public Function PathPartIsValid(ByRef sPart As String) As Short

        ' Scans a part of 32 characters or fewer one character at a time and returns -6 at the
        ' first disallowed character; otherwise the result is 0. Letters, digits, underscore,
        ' interior spaces and the punctuation in the two empty cases pass. So RIVER_1 passes, a
        ' part with a leading space fails, and A=B fails on its equals sign.
        Dim intIndex As Integer
        Dim sChar As String

        If Len(sPart) > 32 Then
            PathPartIsValid = -7
        Else
            For intIndex = 1 To Len(sPart)

                sChar = Mid(sPart, intIndex, 1)

                ' If this is a letter, then skip any tests
                ' to allow either upper or lower case.
                If UCase(sChar) = LCase(sChar) Then

                    Select Case sChar

                        Case "!", "$", "%", "&", "(", ")", "*", "+", "-", ".", ":", ";"
                            ' Empty Select Case does nothing...
                            '  This does nothing except prevent the normal display
                            '  for these characters from setting the function
                            '  return value to -6.

                        Case " "
                            ' Spaces are not allowed at the
                            ' beginning or end of a pathname part
                            ' (unless the part has a length of 0).
                            ' Make sure this isn't the first or last
                            If (intIndex = 1) Or (intIndex = Len(sPart)) Then
                                PathPartIsValid = -6
                                Exit Function
                            End If

                        Case "<", ">", "?", "{", "}", "[", "]", "\", "|", "~"
                            ' Empty Select Case does nothing...
                            '  This does nothing except prevent the normal display
                            '  for these characters from setting the function
                            '  return value to -6.

                        Case Else
                            ' If this is not a number or an underline character
                            ' the return an error value.
                            If Not IsNumeric(sChar) _
                                  And (sChar <> "_") Then
                                PathPartIsValid = -6
                                Exit Function
                            End If

                    End Select

                End If

            Next intIndex

        End If

        PathPartIsValid = 0

    End Function

    ' Compare a given error code with a short
    ' description of the meaning of the code.
    Public Function PathValidError(ByRef ErrCode As Short) As String

        ' Maps codes from PathIsValid and PathPartIsValid to text. Codes outside -7 to 0 give
        ' Unknown Error.
        Select Case ErrCode

            Case 0
                PathValidError = "Pathname is valid"
            Case -1
                PathValidError = "First character in pathname is not a slash"
            Case -2
                PathValidError = "Last character in pathname is not a slash"
            Case -3
                PathValidError = "The number of slashes in the pathname is not 7"
            Case -4
                PathValidError = "There are fewer than 7 characters in the pathname"
            Case -5
                PathValidError = "There are more than 80 characters in the" _
                      & " pathname"
            Case -6
                PathValidError = "Illegal characters were found in the pathname"
            Case -7
                PathValidError = "There are more than 32 characters in a" _
                      & " pathname part"
            Case Else
                PathValidError = "Unknown Error"

        End Select

    End Function

    ' Function to find part A, B, C, D, E, or F
    ' in a pathname.
    Public Function ExtractPathPart(ByRef sPath As String, ByRef sPartLabel As String, ByRef sPartText As String) As Short

        ' Copies one part of a pathname into sPartText and returns 0. It returns -1 for a label
        ' other than A to F, or -2 when the slash ending that part is not found; on failure
        ' sPartText keeps its old value. Counting starts at position 2, so the first character is
        ' skipped unchecked. For /A/B/C/D/1HOUR/F/ with label E, the fifth slash after the first
        ' one closes 1HOUR.
        Dim intPos As Integer
        Dim intPartToFind As Integer
        Dim intSlashCount As Integer
        Dim intStartPos As Integer

        ' Set default return value.
        ExtractPathPart = -2

        ' Lower-case labels work too. Since sPartLabel is ByRef, the caller's variable is
        ' upper-cased as well.
        sPartLabel = UCase(sPartLabel)

        ' This select statement determines the part in the pathname
        ' that is being requested.  Example:  If part
        ' D is being requested, then the fourth slash character must
        ' be found before the part can be extracted, therefore,
        ' the value, 4, is assigned to intPartToFind variable,
        ' and tells the subroutine to find the fourth slash.
        Select Case sPartLabel
            Case "A"
                intPartToFind = 1
            Case "B"
                intPartToFind = 2
            Case "C"
                intPartToFind = 3
            Case "D"
                intPartToFind = 4
            Case "E"
                intPartToFind = 5
            Case "F"
                intPartToFind = 6
            Case Else
                ExtractPathPart = -1
                Exit Function
        End Select

        intStartPos = 2
        intSlashCount = 0
        ' Search through sPath for the part requested
        For intPos = 2 To Len(sPath)
            If Mid(sPath, intPos, 1) = "/" Then
                intSlashCount = intSlashCount + 1
                ' Check to see if this is the slash for the requested pathname part
                If intSlashCount = intPartToFind Then
                    sPartText = Mid(sPath, intStartPos, intPos - intStartPos)
                    ExtractPathPart = 0
                    Exit For
                Else
                    intStartPos = intPos + 1
                End If
            End If
        Next intPos
    End Function

    Public Sub AddDSSTime(ByRef sDate As String, ByRef sTime As String, ByRef lNumIntervals As Integer, ByRef sInterval As String)

        ' ********************************************************************
        '
        '  OBJTIVE:  This routine increments a DSS formatted time.
        '  INPUT:    1.  A date in the form of DateafterSubtractDay in the form:
        '                "31DEC1985"
        '            2.  A time in DSS format: "0100"
        '  OUTPUT:   The same date and time passed into subroutine incremented
        '            by lNumIntervals.
        '   REQUIRES:   sInterval is character string, defined to upper case.
        '  NOTES:   This routine has not been tested for 1YEAR.
        ' ********************************************************************

        Dim dInterval As Double
        ' The timestamp comes back as text from DSStoDateTime and is converted to a Date on
        ' assignment, with 2400 read as 00:00 of the next day.
        Dim newDate As Date
        Dim dtTimeStamp As Date

        dtTimeStamp = DSStoDateTime(sDate, sTime)

        ' Fixed steps become a day fraction times the count. For example, 3 steps of 15MIN give (3
        ' * 15 / 60) / 24 = 0.03125 days, which is 45 minutes. Seconds intervals, 6MIN and 12MIN
        ' are not listed, so they fall to Case Else.
        Select Case UCase(sInterval)

            Case "1MIN"
                dInterval = ((lNumIntervals * 1) / 60) / 24
            Case "2MIN"
                dInterval = ((lNumIntervals * 2) / 60) / 24
            Case "3MIN"
                dInterval = ((lNumIntervals * 3) / 60) / 24
            Case "4MIN"
                dInterval = ((lNumIntervals * 4) / 60) / 24
            Case "5MIN"
                dInterval = ((lNumIntervals * 5) / 60) / 24
            Case "10MIN"
                dInterval = ((lNumIntervals * 10) / 60) / 24
            Case "15MIN"
                dInterval = ((lNumIntervals * 15) / 60) / 24
            Case "20MIN"
                dInterval = ((lNumIntervals * 20) / 60) / 24
            Case "30MIN"
                dInterval = ((lNumIntervals * 30) / 60) / 24
            Case "1HOUR"
                dInterval = ((lNumIntervals * 1)) / 24
            Case "2HOUR"
                dInterval = ((lNumIntervals * 2)) / 24
            Case "3HOUR"
                dInterval = ((lNumIntervals * 3)) / 24
            Case "4HOUR"
                dInterval = ((lNumIntervals * 4)) / 24
            Case "6HOUR"
                dInterval = ((lNumIntervals * 6)) / 24
            Case "8HOUR"
                dInterval = ((lNumIntervals * 8)) / 24
            Case "12HOUR"
                dInterval = ((lNumIntervals * 12)) / 24
            Case "1DAY"
                dInterval = (lNumIntervals * 1)
            Case "1WEEK"
                dInterval = (lNumIntervals * 1) * 7

            Case "1MON"
                Dim month As Short
                Dim day As Short
                Dim year As Short
                Dim yearAdjust As Short
                Dim month2 As Short

                ' Months are added by splitting the step count into whole years and leftover
                ' months. For 15 steps from November 1999, 15 \ 12 gives one year; then 3 + 11 =
                ' 14 passes 12, which adds another year and leaves month 2, giving February 2001.
                ' Only sDate changes, since "" is passed as the time. The day is taken from sDate
                ' itself, so a 2400 time stays on its date, and a day past the new month's end
                ' becomes its last day: 31 January gives 29 February 2000.
                dtTimeStamp = DSStoDateTime(sDate)
                yearAdjust = Fix(lNumIntervals / 12)
                day = Microsoft.VisualBasic.DateAndTime.Day(dtTimeStamp)
                year = Microsoft.VisualBasic.DateAndTime.Year(dtTimeStamp)
                month = Microsoft.VisualBasic.DateAndTime.Month(dtTimeStamp)

                If ((lNumIntervals Mod 12) + month) > 12 Then
                    yearAdjust = yearAdjust + 1
                    month2 = (lNumIntervals Mod 12) + month - 12
                Else
                    month2 = month + (lNumIntervals Mod 12)
                End If
                year = year + yearAdjust
                If day > Date.DaysInMonth(year, month2) Then day = Date.DaysInMonth(year, month2)

                DateTimetoDSS(month2 & "/" & day & "/" & year, sDate, "")

                Exit Sub

            Case "1YEAR"
                ' Adds the count to the four-digit year after the five-character day and month, so
                ' 31DEC1985 plus 2 gives 31DEC1987. Only sDate changes.
                sDate = Mid(sDate, 1, 5) & CShort(Mid(sDate, 6, 4)) + lNumIntervals
                Exit Sub

            Case Else
                ' An unknown interval empties both strings, so the caller can detect it.
                sDate = ""
                sTime = ""
                Exit Sub

        End Select

        ' AddTime adds the day fraction. From 31DEC1985 2300, one 1HOUR step gives 1 Jan 1986
        ' 00:00, which the next line turns into 31DEC1985 2400.
        newDate = AddTime(dtTimeStamp, dInterval)

        ' Midnight comes back as 2400, which belongs to the previous date.
        If DateTimetoDSS(CStr(newDate), sDate, sTime) Then sDate = SubtractDay(sDate)
    End Sub


    ' ******************************************************************
    '
    '  OBJTIVE:  function adds n days to date n.
    '
    '  INPUT:    dStartTime:  date to increment
    '            dDayAfter  :  n to add to dStartTime
    '
    '  OUTPUT:   returns a date "n" days after date dStartTime
    '
    '  Works good for time padded events also
    '
    ' ******************************************************************
    '

    Public Function AddTime(ByRef dtStart As Date, ByRef dAmount As Double) As Date

        Dim dReturnDate As Date

        ' OLE dates before 30 Dec 1899 are negative, but their fraction still counts forward
        ' through the day, so a fractional amount is added to the date itself: from 29 Dec 1899
        ' 18:00 (-1.75), adding 0.5 gives 30 Dec 1899 06:00, across midnight.
        If dtStart.ToOADate < 0 Then
            ' Whole-day amounts use plain OLE addition even for negative dates, because adding
            ' whole days leaves the fraction unchanged.
            If dAmount <> CShort(dAmount) Then
                dReturnDate = dtStart.AddDays(dAmount)
            Else
                dReturnDate = Date.FromOADate(dtStart.ToOADate + dAmount)
            End If
        Else
            dReturnDate = Date.FromOADate(dtStart.ToOADate + dAmount)
        End If
        AddTime = dReturnDate
    End Function

    Public Function DateTimetoDSS(ByRef sDateTime As String, Optional ByRef sDSSDate As String = "", Optional ByRef sDSSTime As String = "") As Boolean

        ' ************************************************************
        '
        '  OBJECTIVE:  This routine processes a given Date/Time and
        '              returns a character date and a character time
        '              that is suitable for passing into a DSS file.
        '
        '  INPUT:    1.  Date/Time (01/01/1990 13:00)
        '
        '  OUTPUT:   Retruns true if time was 2400
        '            1. Date in DSS form (01JAN1990)
        '            2. Time in DSS form (1300)
        '
        ' ************************************************************
        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String
        Dim sHour As String
        Dim sMinute As String
        Dim s2400 As Boolean = False

        ' Each part is read through CDate of the same string, so the input must be a date and time
        ' the current culture can parse.
        sHour = CStr(Hour(CDate(sDateTime)))
        If Len(sHour) < 2 Then sHour = "0" & sHour

        sMinute = CStr(Minute(CDate(sDateTime)))
        If Len(sMinute) < 2 Then sMinute = "0" & sMinute

        sDSSTime = sHour & sMinute

        ' Midnight is returned as 2400 with the same date, so callers such as SaveTimeSeriesData
        ' and AddDSSTime subtract a day. For example, 1/2/2000 00:00 gives 02JAN2000, 2400 and
        ' True.
        If sDSSTime = "0000" Then
            sDSSTime = "2400"
            s2400 = True
        End If

        sDay = CStr(Microsoft.VisualBasic.DateAndTime.Day(CDate(sDateTime)))
        If Len(sDay) < 2 Then sDay = "0" & sDay

        ' The month abbreviation is upper-cased, as in JAN, unlike in ConvJulianToDSSDateTime.
        sMonth = UCase(VB6.Format(CDate(sDateTime), "mmm"))
        sYear = CStr(Year(CDate(sDateTime)))

        sDSSDate = sDay & sMonth & sYear

        DateTimetoDSS = s2400

    End Function

    ''' <summary>
    ''' Moves a DSS date back one day and returns it in upper case, also writing it back into the
    ''' caller's variable, so 02JAN2000 gives 01JAN2000. When the date cannot be parsed, jdate is
    ''' OLE day 0 and the result is 29DEC1899.
    ''' </summary>
    Public Function SubtractDay(ByRef strDSSDate As String) As String

        Dim jdate As Date
        Dim strMsg As String
        Dim strTime As String = "1200"

        ' ConvDSSDateTimeToJulian splits 02JAN2000 into 02/JAN/2000 before parsing. The fixed noon
        ' time means the result depends only on the date.
        ConvDSSDateTimeToJulian(strDSSDate, strTime, jdate, strMsg)

        ' Subtract one day
        strDSSDate = VB6.Format(DateAdd(DateInterval.Day, -1, jdate), "ddMMMyyyy")
        strDSSDate = UCase(strDSSDate)

        Return strDSSDate
    End Function

    Public Function DSStoDateTime(Optional ByRef sDate As String = "", Optional ByRef sTime As String = "") As String

        ' ************************************************************
        '
        '  OBJECTIVE:  This routine processes a given DSS formtted date
        '              and time and returns a Date/Time string.
        '
        '  INPUT:    1.  DSS formatted Date (01JAN1990)
        '            2.  DSS formatted Time (1300)
        '
        '  OUTPUT:   1. Date/Time  (01/01/1990 13:00)
        '
        ' ************************************************************
        Dim d_Time As String
        Dim d_Date As String
        Dim dtDateTime As Date

        ' Both arguments are ByRef, so an empty sTime becomes "0000" in the caller's variable.
        If sTime = "" Then sTime = "0000"

        If sDate <> "" Then
            ' The columns are fixed: day in 1-2, month in 3-5 and year in 6-9, so 01JAN1990
            ' becomes 01 JAN 1990.
            d_Date = Mid(sDate, 1, 2) & " " _
                  & Mid(sDate, 3, 3) & " " _
                  & Mid(sDate, 6, 4)
        End If
        ' 2400 is the end of the date, read as 00:00 of the next day, so "01JAN1990" with "2400"
        ' gives 2 Jan 1990 00:00.
        If sTime = "2400" Then
            If sDate <> "" Then d_Date = CStr(DateAdd(DateInterval.Day, 1, CDate(d_Date)))
            d_Time = "00:00:00"
        ElseIf sTime <> "" Then
            d_Time = Mid(sTime, 1, 2) _
                  & ":" & Mid(sTime, 3, 2) & ":00"
        End If
        ' The Date is converted to text on return, so the result follows the current culture's
        ' date and time format.
        If sTime <> "" And sDate <> "" Then
            dtDateTime = CDate(d_Date & " " & d_Time)
            DSStoDateTime = dtDateTime
        ElseIf sDate <> "" Then
            dtDateTime = CDate(d_Date)
            DSStoDateTime = dtDateTime
        ElseIf sTime <> "" Then
            DSStoDateTime = CDate(d_Time)
        Else
            DSStoDateTime = ""
        End If
    End Function

    ''' <summary>
    ''' Accepts a four-character hhmm time with hours 0 to 24 and minutes 0 to 59, where the whole
    ''' value lies between 0001 and 2400. So 0000 and 2430 fail the range test, 1260 fails the
    ''' minute test, and 2400 passes.
    ''' </summary>
    Public Function IsDSSTime(ByRef sTime As String) As Boolean

        Dim s_Hour As String
        Dim s_Min As String
        Dim v_Char As Short

        IsDSSTime = False

        If Len(sTime) = 4 Then
            If IsNumeric(sTime) Then
                If CShort(sTime) <= 0 Or CShort(sTime) > 2400 Then
                    Exit Function
                End If
            End If
            s_Hour = Mid(sTime, 1, 2)
            s_Min = Mid(sTime, 3, 2)

            If IsNumeric(s_Hour) And IsNumeric(s_Min) Then
                If CShort(s_Hour) = CDbl(s_Hour) And CShort(s_Min) = CDbl(s_Min) Then
                    ' A period is rejected even when the numeric tests pass. In 1.30, for example,
                    ' the hour part "1." reads as 1.
                    For v_Char = 1 To 4
                        If Mid(sTime, v_Char, 1) = "." Then
                            Exit Function
                        End If
                    Next v_Char
                    If CShort(s_Hour) >= 0 And CShort(s_Hour) <= 24 Then
                        If CShort(s_Min) >= 0 And CShort(s_Min) <= 59 Then
                            IsDSSTime = True
                        End If
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Accepts a nine-character DSS date such as 01JAN2000. It needs a numeric day of at most 31 in
    ''' columns 1-2, a non-numeric month in 3-5 and a numeric year in 6-9. No period, slash, space
    ''' or hyphen may appear anywhere, and the day, month and year must parse as a real date. So
    ''' 31FEB2000 fails the final parse, while 29FEB2000 passes.
    ''' </summary>
    Public Function IsDSSDate(ByRef sDate As String) As Boolean

        Dim v_Char As Integer
        Dim s_Day As String
        Dim s_Mon As String
        Dim s_Year As String
        Dim s_Char As String

        IsDSSDate = False

        If Len(sDate) <> 9 Then
            Exit Function
        End If
        For v_Char = 1 To Len(sDate)
            s_Char = Mid(sDate, v_Char, 1)
            If s_Char = "." Or s_Char = "/" Or s_Char = " " Or s_Char = "-" Then
                Exit Function
            End If
        Next v_Char

        s_Day = Mid(sDate, 1, 2)
        s_Mon = Mid(sDate, 3, 3)
        s_Year = Mid(sDate, 6, 4)
        If Not (IsNumeric(s_Day)) Or Not (IsNumeric(s_Year)) Then
            Exit Function
        End If
        If IsNumeric(s_Mon) Then
            Exit Function
        End If
        If CShort(s_Day) > 31 Then
            Exit Function
        End If
        If Microsoft.VisualBasic.IsDate(s_Day & " " & s_Mon & " " & s_Year) Then
            IsDSSDate = True
        Else
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Inserts a colon into an hhmm-style time and pads it toward hh:mm: 1300 gives 13:00, 930
    ''' gives 09:30, 45 gives 00:45 and 5 gives 00:05. A time that already has a colon is padded
    ''' only when it is 3 or 4 characters long. So 1:30 gives 01:30, while 7:30:00 is returned
    ''' unchanged.
    ''' </summary>
    Public Function TimeWithColon(ByRef Tm As String) As String

        Dim ColPos As Short
        Dim LenTime As Short
        TimeWithColon = Tm
        ColPos = InStr(TimeWithColon, ":")
        LenTime = Len(TimeWithColon)


        If ColPos = 0 Then 'No colon
            If LenTime > 3 Then 'Add colon
                TimeWithColon = Left(TimeWithColon, LenTime - 2) & ":" & Right(TimeWithColon, LenTime - 2)
            ElseIf LenTime > 2 Then 'Add colon and 0 in front
                TimeWithColon = "0" & Left(TimeWithColon, LenTime - 2) & ":" & Right(TimeWithColon, LenTime - 1)
            ElseIf LenTime = 2 Then 'Add colon and 0
                TimeWithColon = "00:" & TimeWithColon
            ElseIf LenTime = 1 Then
                TimeWithColon = "00:0" & TimeWithColon
            End If
        Else
            If LenTime = 3 Then 'Colon present add 0
                TimeWithColon = "00" & TimeWithColon
            ElseIf LenTime = 4 Then 'Colon present add 0
                TimeWithColon = "0" & TimeWithColon
            End If
        End If
    End Function
End Module
