' Stand-in for MapWinUtility.Strings: reading a whole file and splitting text.
Namespace MapWinUtility
    Public Module Strings
        ''' <summary>The whole text of a file. While another program holds it, reading is tried again
        ''' for up to aWaitMilliseconds.</summary>
        Public Function WholeFileString(ByVal aFileName As String, Optional ByVal aWaitMilliseconds As Integer = 0) As String
            Dim lGiveUp As Date = Now.AddMilliseconds(aWaitMilliseconds)
            Do
                Try
                    Return IO.File.ReadAllText(aFileName)
                Catch ex As IO.IOException When Now < lGiveUp AndAlso IO.File.Exists(aFileName)
                    Threading.Thread.Sleep(50)
                End Try
            Loop
        End Function

        ''' <summary>Returns the text of aSource before the first aDelimiter and removes it, with the
        ''' delimiter, from aSource, without blanks around it; with no delimiter left the whole rest is
        ''' returned. Text between
        ''' aQuote characters may hold the delimiter, and loses its quotes.</summary>
        Public Function StrSplit(ByRef aSource As String, ByVal aDelimiter As String, ByVal aQuote As String) As String
            Dim lSource As String = aSource.TrimStart
            Dim lPos As Integer
            If aQuote.Length > 0 AndAlso lSource.StartsWith(aQuote) Then
                Dim lEnd As Integer = lSource.IndexOf(aQuote, aQuote.Length)
                If lEnd > 0 Then
                    lPos = lSource.IndexOf(aDelimiter, lEnd + aQuote.Length)
                    aSource = If(lPos < 0, "", lSource.Substring(lPos + aDelimiter.Length))
                    Return lSource.Substring(aQuote.Length, lEnd - aQuote.Length)
                End If
            End If
            lPos = lSource.IndexOf(aDelimiter)
            If lPos < 0 Then
                aSource = ""
                Return lSource.TrimEnd
            End If
            aSource = lSource.Substring(lPos + aDelimiter.Length)
            Return lSource.Substring(0, lPos).TrimEnd
        End Function

        ''' <summary>The file name of a path, without its folder: "c:\a\b.txt" gives "b.txt".</summary>
        Public Function FilenameNoPath(ByVal aPath As String) As String
            Return aPath.Substring(aPath.LastIndexOfAny("\/".ToCharArray) + 1)
        End Function
    End Module
End Namespace
