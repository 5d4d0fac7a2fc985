Imports System.Threading
Imports System.Net
Imports System.IO
Imports System.Web.Services.Protocols

Public Class Form1
    Private Delegate Sub DisposeGate()
    Private m_disposeGate As DisposeGate

    Private Delegate Sub Progress(ByVal status As String)
    Private m_setProgress As Progress
    ' auxiliary thread for calling long running functions in web services
    ' so main thread stays active
    Dim workerThread As Thread

    Private Sub ProgressSet(ByVal status As String)
        Label1.Text = status
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' init
        Label1.Text = "Initializing..."
        ' The worker may touch the controls only through these delegates via Invoke, which runs
        ' them on the UI thread.
        m_setProgress = AddressOf ProgressSet
        m_disposeGate = AddressOf MyBase.Dispose

        ' do web services on another thread
        workerThread = New Thread(AddressOf RunWebServices)
        ' Started from Load so the window shows and stays responsive while the downloads run.
        workerThread.Start()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        ' Abort worker thread and wait for it to be killed
        Cancel.Enabled = False
        ' Abort raises ThreadAbortException in the worker, where both download methods catch it
        ' without a message.
        workerThread.Abort()
        MyBase.Dispose()
    End Sub

    ' runs web service functions
    Private Sub RunWebServices()
        ' web service
        GetWebServiceData()

        ' Dispose must run on the thread that owns the form. Closing the main form ends the
        ' application under AfterMainFormCloses.
        Invoke(m_disposeGate)
    End Sub

    Private Sub GetWebServiceData()
        ' Command() returns everything after the executable name, e.g. "-launch C:\params.txt".
        Dim arguments As String = Command()
        arguments = Trim(arguments)

        ' support until we get this all coordinated again
        Dim reader As StreamReader
        ' The switch ends at the first space and the path follows it, so "-launch C:\p.txt"
        ' splits into "-launch" and "C:\p.txt", "-ncdc C:\p.txt" into "-ncdc" and "C:\p.txt".
        Dim wsArgument As String = Split(arguments, " ")(0)
        Dim file As String
        file = Mid(arguments, Len(wsArgument) + 1)
        file = Trim(file).Trim(""""c)
        ' The parameter file is opened before the switch is checked, so a bad path throws here
        ' whichever branch was asked for.
        reader = New StreamReader(file)
        wsArgument = Trim(wsArgument)
        wsArgument = LCase(wsArgument)

        ' read from file
        If wsArgument = "-launch" Then
            Dim webService As String
            Dim catalogSource As String
            Dim north As String
            Dim south As String
            Dim east As String
            Dim west As String
            Dim fileName As String

            Dim errFile As String

            ' The parameter file must list, one per line: catalog source, service name, output
            ' file, north, south, east, west, error file.
            catalogSource = reader.ReadLine
            webService = reader.ReadLine
            fileName = reader.ReadLine
            north = reader.ReadLine
            south = reader.ReadLine
            east = reader.ReadLine
            west = reader.ReadLine

            errFile = reader.ReadLine
            reader.Close()
            Invoke(m_setProgress, "Retrieving data from web services...")

            ' Lowercased to match the lowercased DATATYPE field. The match uses Contains, so the
            ' first DATATYPE entry whose name includes this text wins.
            webService = webService.ToLower()

            ' get dataset and data set name
            GetAndSaveDataFromWiki(north, south, east, west, fileName, webService, catalogSource, errFile)
        ElseIf wsArgument = "-ncdc" Then
            Dim jsonFile As String
            jsonFile = reader.ReadLine

            Dim webAddress As String
            webAddress = reader.ReadLine

            Dim errFile As String
            errFile = reader.ReadLine
            reader.Close()

            Invoke(m_setProgress, "Retrieving data from NCDC...")
            GetJsonFileData(jsonFile, webAddress, errFile)
        End If

        Invoke(m_setProgress, "Done")
    End Sub

    ' fileName is the path to the file that this function will output.
    Private Sub GetAndSaveDataFromWiki(ByVal north As String, ByVal south As String, _
                                       ByVal east As String, ByVal west As String, _
                                       ByVal fileName As String, ByVal webService As String, _
                                       ByVal catalogSource As String, ByVal errFile As String)
        Try
            ' set server
            Dim catalogLines() As String

            ' Any value containing "http" fetches the catalog address of the settings, and the value
            ' itself is ignored. Any other value is read as a local catalog file.
            If catalogSource.Contains("http") Then
                Dim request As WebRequest = WebRequest.Create(My.Settings.WebServiceCatalog)
                Dim response As HttpWebResponse = request.GetResponse()
                Dim stream As Stream = response.GetResponseStream()
                Dim reader As StreamReader = New StreamReader(stream)
                Dim catalogText As String = reader.ReadToEnd()
                ' parse data by line
                catalogLines = catalogText.Split(New String() {vbCrLf}, StringSplitOptions.None)

                reader.Close()
                stream.Close()
                response.Close()
            Else
                ' read from file instead
                catalogLines = System.IO.File.ReadAllLines(catalogSource)
            End If

            Invoke(m_setProgress, "Please wait while your data is being downloaded...")

            ' search for correct data set lines
            Dim fields As String() ' array of wiki parsed data for a given line from web service
            Dim foundWebService As Boolean = False ' assume webservice data is not available until we find it

            ' iterate through each position in lines array
            For iterator As Long = 0 To catalogLines.Length - 1

                ' get line of web service's response  
                Dim line As String = catalogLines(iterator)

                If line.Contains("DATATYPE") Then

                    ' parse data for correct data set type
                    fields = line.Split("|")
                    fields(1) = fields(1).ToLower
                    fields(1) = fields(1).Trim
                    If fields(1).Contains(webService) Then
                        ' found the correct web service
                        foundWebService = True
                        ' if no data sets after header line of contents (last two characters are header info)
                        If iterator + 3 >= catalogLines.Length Then
                            Exit For
                        End If

                        ' check the next line for boundary
                        iterator += 1
                        line = catalogLines(iterator)

                        Dim count As Integer = 1 ' set data number iterator to 1

                        ' flag to determine if data was downloaded
                        Dim dataWasDownloaded = False

                        ' go to next line
                        iterator += 1
                        line = catalogLines(iterator)

                        ' go to next line
                        iterator += 1
                        line = catalogLines(iterator)

                        ' go to data name
                        iterator += 1

                        ' varible for difference between current direction and ns and ew centers
                        Dim ewDifference, nsDifference As Double
                        Dim ewCenter, nsCenter As Double

                        ' loop until next data set has been obtained
                        While iterator < catalogLines.Length And Not line.Contains("DATATYPE")
                            ' get line data
                            line = catalogLines(iterator)
                            fields = line.Split("|")

                            ' Check that this line doesn't contain a tile name.
                            If fields.Length = 5 And Not line.Contains("TILE") Then
                                ' get center point of data
                                ' if data is number, continue
                                nsCenter = fields(1)
                                ewCenter = fields(2)

                                ' get half width of tile
                                ewDifference = fields(3)
                                ' get half height of tile
                                nsDifference = fields(4)

                                ' is coordinate data is in bounds of our viewing window
                                If IsInBox(ewCenter - ewDifference, ewCenter + ewDifference, nsCenter - nsDifference, nsCenter + nsDifference, _
                                           CDbl(west), CDbl(east), CDbl(south), CDbl(north)) Then
                                    ' set progress for gui
                                    Dim strProgress As String = "Downloading "
                                    strProgress += webService
                                    strProgress += " data ("
                                    strProgress += count.ToString + ")..."
                                    Invoke(m_setProgress, strProgress)

                                    ' download file to fileName
                                    ' get configuration data line URL
                                    Dim tileUrl As String = fields(0)
                                    Dim foundURL As Integer = tileUrl.IndexOf("http://")
                                    If foundURL = -1 Then
                                        ' http protocol not included
                                        foundURL = tileUrl.IndexOf("file://")
                                    End If

                                    If foundURL <> -1 Then
                                        tileUrl = tileUrl.Substring(foundURL)

                                        ' remove all
                                        Dim foundSpace As Integer = tileUrl.IndexOf(" ")

                                        ' if found
                                        If foundSpace <> -1 Then
                                            ' get only URL
                                            tileUrl = tileUrl.Substring(0, foundSpace)
                                        End If

                                        ' The first file keeps fileName; later ones get " (n)"
                                        ' before the last dot, e.g. "out.tif", "out (2).tif",
                                        ' "out (3).tif". count rises only on success, so a
                                        ' failed download's number is reused.
                                        Dim outputFile As String = fileName

                                        ' get string ready to be inserted in filename
                                        If count > 1 Then
                                            ' find dot representing file extension
                                            Dim foundDot As Integer = fileName.LastIndexOf(".")

                                            ' found extension
                                            Dim addStr As String = " (" + count.ToString + ")"
                                            If foundDot <> -1 Then
                                                ' extension
                                                outputFile = fileName.Insert(foundDot, addStr)
                                            Else
                                                outputFile = fileName + addStr
                                            End If
                                        End If

                                        Dim webClient As New WebClient()
                                        Try
                                            webClient.DownloadFile(tileUrl, outputFile)
                                            ' increment file count
                                            count += 1
                                            dataWasDownloaded = True
                                        Catch ex As Exception
                                            Dim webClientTitle As String = "An error occured in downloading the "
                                            webClientTitle += webService
                                            webClientTitle += " data. "
                                            ' Mono hands an abort on as a WebException: Cancel shows no message.
                                            If TypeOf ex Is WebException And (Thread.CurrentThread.ThreadState And ThreadState.AbortRequested) = 0 Then
                                                Dim webClientMessage As String = "Unable to download file " + _
                                                   tileUrl + " to " + outputFile + ". Please check your internet connection. If the problem persists, please contact technical support."
                                                webClientMessage += "  More information: " + ex.ToString()
                                                MessageBox.Show(webClientMessage, _
                                                   webClientTitle)
                                            End If
                                        End Try
                                    End If
                                End If
                            End If

                            ' next line
                            iterator += 1
                        End While

                        ' no more data has been found
                        If Not dataWasDownloaded Then
                            Dim noDataMessage As String = "No " + webService + " data is available for the selected area. Make sure the area you selected is within the bounds of the available data." + vbNewLine
                            ' Appended, so messages from earlier runs stay in the error file.
                            My.Computer.FileSystem.WriteAllText(errFile, noDataMessage, True)
                        End If

                        ' break out of the for loop
                        Exit For
                    End If
                End If
            Next

            ' check if file was downloaded
            If Not foundWebService Then
                ' web service not found
                ' display error message
                Dim errMess As String = "No " + webService + " data is available. Make sure " + webService + " data is available on the web service server at " + My.Settings.WebServiceCatalog + "." + vbNewLine
                My.Computer.FileSystem.WriteAllText(errFile, errMess, True)
            End If
        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            ' Mono hands an abort on as a WebException: Cancel shows no message.
            If TypeOf ex Is WebException And (Thread.CurrentThread.ThreadState And ThreadState.AbortRequested) <> 0 Then Exit Sub
            Dim exceptionTitle As String = "An error occured in downloading the "
            exceptionTitle += webService
            exceptionTitle += " data. "
            If TypeOf ex Is WebException Then
                Dim exceptionMessage As String = "Unable to contact server. Please check your internet connection. If the problem persists, please contact technical support."
                exceptionMessage += "  More information: " + ex.ToString()
                MessageBox.Show(exceptionMessage, _
                   exceptionTitle)
            ElseIf TypeOf ex Is SoapException Then
                MessageBox.Show("Unable to get response from server. Please try again. If the problem persists, please contact technical support.", _
                   exceptionTitle)
            Else
                MsgBox(ex.Message, vbOKOnly, exceptionTitle)
            End If
            ' The form is disposed on the UI thread before exiting with code 1, so the caller sees
            ' a failure.
            Invoke(m_disposeGate)
            System.Environment.Exit(1)
        End Try
    End Sub

    ''' <summary>
    ''' True when either box contains the other or an edge of one crosses an edge of the other.
    ''' Example: data X 0..10, Y 0..10 and selection X 5..15, Y 5..15 meet at (10,5). Boxes that
    ''' only share an edge, such as X 0..10 and 10..20, give False.
    ''' </summary>
    Private Function IsInBox(ByVal dataXMin As Double, ByVal dataXMax As Double, _
                             ByVal dataYMin As Double, ByVal dataYMax As Double, _
                             ByVal selectionXMin As Double, ByVal selectionXMax As Double, _
                             ByVal selectionYMin As Double, ByVal selectionYMax As Double) As Boolean

        ' return true if selection box is entirely contained within
        ' data box
        If selectionXMin >= dataXMin And selectionXMax <= dataXMax And _
            selectionYMin >= dataYMin And selectionYMax <= dataYMax Then
            Return True
        End If

        ' return true if data box is entirely contained within
        ' selection box
        If selectionXMin <= dataXMin And selectionXMax >= dataXMax And _
        selectionYMin <= dataYMin And selectionYMax >= dataYMax Then
            Return True
        End If

        ' BL, BR, TL, TR of data
        Dim dTL As PointF, dTR As PointF, dBR As PointF, dBL As PointF
        ' Corners are narrowed to Single for PointF.
        dTL.X = CSng(dataXMin)
        dTL.Y = CSng(dataYMax)

        dTR.X = CSng(dataXMax)
        dTR.Y = CSng(dataYMax)

        dBR.X = CSng(dataXMax)
        dBR.Y = CSng(dataYMin)

        dBL.X = CSng(dataXMin)
        dBL.Y = CSng(dataYMin)

        ' BL, BR, TL, TR of selection
        Dim sTL As PointF, sTR As PointF, sBR As PointF, sBL As PointF
        sTL.X = CSng(selectionXMin)
        sTL.Y = CSng(selectionYMax)

        sTR.X = CSng(selectionXMax)
        sTR.Y = CSng(selectionYMax)

        sBR.X = CSng(selectionXMax)
        sBR.Y = CSng(selectionYMin)

        sBL.X = CSng(selectionXMin)
        sBL.Y = CSng(selectionYMin)

        ' check all possibilities if two lines intersect
        ' left line of data
        If LineSegmentsIntersect(dTL, dBL, sTL, sTR) Then
            Return True
        End If

        If LineSegmentsIntersect(dTL, dBL, sBL, sBR) Then
            Return True
        End If

        ' right line of data
        If LineSegmentsIntersect(dTR, dBR, sTL, sTR) Then
            Return True
        End If

        If LineSegmentsIntersect(dTR, dBR, sBL, sBR) Then
            Return True
        End If

        ' top line of data
        If LineSegmentsIntersect(dTL, dTR, sTL, sBL) Then
            Return True
        End If

        If LineSegmentsIntersect(dTL, dTR, sTR, sBR) Then
            Return True
        End If

        ' bottom line of data
        If LineSegmentsIntersect(dBL, dBR, sTL, sBL) Then
            Return True
        End If

        If LineSegmentsIntersect(dBL, dBR, sTR, sBR) Then
            Return True
        End If

        ' data box and selection box do not intersect
        Return False
    End Function

    Private Function LineSegmentsIntersect(ByVal one1 As PointF, ByVal one2 As PointF, _
                                           ByVal two1 As PointF, ByVal two2 As PointF) As Boolean
        'http://www.geeksforgeeks.org/check-if-two-given-line-segments-intersect/
        If Math.Min(one1.X, one2.X) >= Math.Max(two1.X, two2.X) Then
            Return False
        End If

        If Math.Max(one1.X, one2.X) <= Math.Min(two1.X, two2.X) Then
            Return False
        End If

        If Math.Min(one1.Y, one2.Y) >= Math.Max(two1.Y, two2.Y) Then
            Return False
        End If

        If Math.Max(one1.Y, one2.Y) <= Math.Min(two1.Y, two2.Y) Then
            Return False
        End If

        Dim dx1 As Double = one2.X - one1.X
        Dim dy1 As Double = one2.Y - one1.Y

        Dim dx2 As Double = two2.X - two1.X
        Dim dy2 As Double = two2.Y - two1.Y

        Dim det As Double = dx1 * dy2 - dy1 * dx2

        ' A zero determinant means the segments are parallel, which counts as no intersection.
        If Math.Abs(det) = 0 Then
            Return False
        End If

        ' ua is the crossing's fraction along the first segment. For (0,0)-(2,0) against
        ' (1,-1)-(1,1): det = 4, ua = 0.5.
        Dim ua As Double = (dy2 * (two1.X - one1.X) + dx2 * (one1.Y - two1.Y)) / det
        If ua < 0 Or ua > 1 Then
            Return False
        End If

        Dim ub As Double
        ' Dividing by the larger component of the second segment avoids dividing by zero on
        ' vertical or horizontal edges. In the example dx2 is 0, so ub = (0 - (-1)) / 2 = 0.5.
        If Math.Abs(dx2) > Math.Abs(dy2) Then
            ub = (one1.X + ua * dx1 - two1.X) / dx2
        Else
            ub = (one1.Y + ua * dy1 - two1.Y) / dy2
        End If

        If ub < 0 Or ub > 1 Then
            Return False
        End If
        Return True
    End Function

    Private Sub GetJsonFileData(ByVal jsonFile As String, ByVal webAddress As String, ByVal errFile As String)
        Try
            Dim request As WebRequest = WebRequest.Create(webAddress)
            request.Headers.Add("token", "YOUR_NCDC_API_TOKEN")
            Using response As HttpWebResponse = request.GetResponse()
                Dim readerStream As StreamReader = New StreamReader(response.GetResponseStream())
                Dim jsonData As String = readerStream.ReadToEnd()
                readerStream.Close()
                response.Close()

                ' StreamWriter replaces any existing file and writes UTF-8 by default.
                Dim writerStream As StreamWriter = New StreamWriter(jsonFile)
                writerStream.Write(jsonData)
                writerStream.Close()
            End Using
        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            ' Mono hands an abort on as a WebException: Cancel shows no message.
            If TypeOf ex Is WebException And (Thread.CurrentThread.ThreadState And ThreadState.AbortRequested) <> 0 Then Exit Sub
            Dim exceptionTitle As String = "An error occured in getting the XML file data. "
            If TypeOf ex Is WebException Then
                Dim exceptionMessage As String = "Unable to contact server. Please check your internet connection. If the problem persists, please contact technical support."
                MessageBox.Show(exceptionMessage, exceptionTitle)
            ElseIf TypeOf ex Is SoapException Then
                Dim exceptionMessage As String = "Unable to get response from server. Please try again. If the problem persists, please contact technical support."
                MessageBox.Show(exceptionMessage, exceptionTitle)
            Else
                MsgBox(ex.Message, vbOKOnly, exceptionTitle)
            End If
            Invoke(m_disposeGate)
            System.Environment.Exit(1)
        End Try
    End Sub
End Class
