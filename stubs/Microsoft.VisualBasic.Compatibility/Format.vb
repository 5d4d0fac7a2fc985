' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.Format: VB6 format styles over .NET formatting.
Imports System.Globalization
Imports System.Text

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    Partial Public Module Support
        ''' <summary>VB6 Format: no style gives the plain text of the value; a date style (letters
        ''' d m y h n s) formats a date, or a number read as an OLE date; any other style is numeric.</summary>
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Expression Is Nothing Then Return ""
            If Style = "" Then Return CStr(Expression)
            If IsDateStyle(Style) Then
                Dim dt As Date
                If TypeOf Expression Is Date Then
                    dt = CDate(Expression)
                ElseIf IsNumeric(Expression) Then
                    dt = Date.FromOADate(CDbl(Expression))
                Else
                    dt = CDate(Expression)
                End If
                Return dt.ToString(DotNetDateStyle(Style), CultureInfo.InvariantCulture)
            End If
            Return Strings.Format(Expression, Style)
        End Function

        Private Function IsDateStyle(ByVal Style As String) As Boolean
            For Each c As Char In Style.ToLowerInvariant()
                If "dmyhns".IndexOf(c) >= 0 Then Return True
            Next
            Return False
        End Function

        ''' <summary>VB6 letters are case-blind: m is the month, n the minute, h the 24-hour hour.</summary>
        Private Function DotNetDateStyle(ByVal Style As String) As String
            Dim sb As New StringBuilder
            For Each c As Char In Style
                Select Case Char.ToLowerInvariant(c)
                    Case "m"c : sb.Append("M"c)
                    Case "n"c : sb.Append("m"c)
                    Case "h"c : sb.Append("H"c)
                    Case "d"c, "y"c, "s"c : sb.Append(Char.ToLowerInvariant(c))
                    Case "/"c, ":"c : sb.Append("\"c).Append(c)
                    Case Else : sb.Append(c)
                End Select
            Next
            Return sb.ToString()
        End Function
    End Module
End Namespace
