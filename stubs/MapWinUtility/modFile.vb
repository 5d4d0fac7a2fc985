' Stand-in for MapWinUtility.modFile. Callers name it in full (MapWinUtility.modFile.FileExists), and
' files importing both MapWinUtility and atcUtility name atcUtility's modFile alone, so here it is a
' namespace whose module members are reached through it.
Namespace MapWinUtility.modFile
    Public Module FileFunctions
        ''' <summary>True when aPath names a file (if aFileOK) or a folder (if aFolderOK).</summary>
        Public Function FileExists(ByVal aPath As String, Optional ByVal aFolderOK As Boolean = False, Optional ByVal aFileOK As Boolean = True) As Boolean
            Return (aFileOK AndAlso IO.File.Exists(aPath)) OrElse (aFolderOK AndAlso IO.Directory.Exists(aPath))
        End Function
    End Module
End Namespace
