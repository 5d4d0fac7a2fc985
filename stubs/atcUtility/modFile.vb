' Stand-in for atcUtility.modFile: finding, opening and writing files.
Imports System.IO
Imports System.Windows.Forms

Namespace atcUtility
    Public Module modFile
        Private pHelpFile As String = ""

        ''' <summary>The full path of aDefaultFileName where it is (as given, or beside the program);
        ''' otherwise, or when aUserVerifyFileName asks for it, the file the user picks in an open-file
        ''' dialog titled aDialogTitle. "" when the user cancels.</summary>
        Public Function FindFile(ByVal aDialogTitle As String, Optional ByVal aDefaultFileName As String = "", _
                                 Optional ByVal aDefaultExt As String = "", Optional ByVal aFileFilter As String = "", _
                                 Optional ByVal aUserVerifyFileName As Boolean = False, Optional ByVal aChangeIntoDir As Boolean = False, _
                                 Optional ByRef aFilterIndex As Integer = 1) As String
            Dim lFound As String = ""
            aDefaultFileName = aDefaultFileName.Replace("\"c, Path.DirectorySeparatorChar)
            If aDefaultFileName.Length > 0 Then
                For Each lCandidate As String In {aDefaultFileName, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Path.GetFileName(aDefaultFileName))}
                    If File.Exists(lCandidate) Then
                        lFound = Path.GetFullPath(lCandidate)
                        Exit For
                    End If
                Next
            End If
            If lFound.Length > 0 AndAlso Not aUserVerifyFileName Then Return lFound

            Using lDialog As New OpenFileDialog
                lDialog.Title = aDialogTitle
                lDialog.FileName = Path.GetFileName(If(lFound.Length > 0, lFound, aDefaultFileName))
                If lFound.Length > 0 Then lDialog.InitialDirectory = Path.GetDirectoryName(lFound)
                If aFileFilter.Length > 0 Then
                    lDialog.Filter = aFileFilter
                ElseIf aDefaultExt.Length > 0 Then
                    lDialog.Filter = aDefaultExt & " files (*." & aDefaultExt & ")|*." & aDefaultExt & "|All files (*.*)|*.*"
                Else
                    lDialog.Filter = "All files (*.*)|*.*"
                End If
                lDialog.FilterIndex = aFilterIndex
                lDialog.CheckFileExists = True
                If lDialog.ShowDialog <> DialogResult.OK Then Return ""
                aFilterIndex = lDialog.FilterIndex
                If aChangeIntoDir Then Directory.SetCurrentDirectory(Path.GetDirectoryName(lDialog.FileName))
                Return lDialog.FileName
            End Using
        End Function

        ''' <summary>A file name records the help file; "" opens the help file recorded.</summary>
        Public Sub ShowHelp(ByVal aHelpFile As String)
            If aHelpFile.Length > 0 Then
                pHelpFile = aHelpFile
            ElseIf pHelpFile.Length > 0 Then
                OpenFile(pHelpFile, False)
            End If
        End Sub

        ''' <summary>Opens a file, folder or web address with the desktop's opener; aWait waits until it
        ''' is closed. Where the machine has no program to open it with, that is only traced.</summary>
        Public Sub OpenFile(ByVal aFileOrAddress As String, Optional ByVal aWait As Boolean = False)
            Dim lProcess As Process
            Try
                lProcess = Process.Start(New ProcessStartInfo(aFileOrAddress) With {.UseShellExecute = True})
            Catch ex As System.ComponentModel.Win32Exception When File.Exists(aFileOrAddress) OrElse Directory.Exists(aFileOrAddress) OrElse aFileOrAddress.Contains("://")
                Try 'Mono's shell start runs no opener: the desktop's opener is started itself
                    lProcess = Process.Start(New ProcessStartInfo("xdg-open", """" & aFileOrAddress & """") With {.UseShellExecute = False})
                Catch ex2 As System.ComponentModel.Win32Exception
                    Trace.WriteLine("No program opens " & aFileOrAddress & ": " & ex.Message & "; " & ex2.Message)
                    Return
                End Try
            End Try
            If aWait AndAlso lProcess IsNot Nothing Then lProcess.WaitForExit()
        End Sub

        ''' <summary>Writes aContents as the whole of the file, making its folder when needed.</summary>
        Public Sub SaveFileString(ByVal aFileName As String, ByVal aContents As String)
            Dim lFolder As String = Path.GetDirectoryName(Path.GetFullPath(aFileName))
            If Not Directory.Exists(lFolder) Then Directory.CreateDirectory(lFolder)
            File.WriteAllText(aFileName, aContents)
        End Sub

        Public Function GetNaN() As Double
            Return Double.NaN
        End Function
    End Module
End Namespace
