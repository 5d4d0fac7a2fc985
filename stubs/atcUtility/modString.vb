' Stand-in for the number and text helpers of atcUtility.
Namespace atcUtility
    Public Module modString
        ''' <summary>aValue rounded to aDigits significant digits: 1234.5 to 3 digits is 1230, 0.012345
        ''' is 0.0123. Zero, NaN and infinities come back unchanged.</summary>
        Public Function SignificantDigits(ByVal aValue As Double, ByVal aDigits As Integer) As Double
            If aValue = 0 OrElse Double.IsNaN(aValue) OrElse Double.IsInfinity(aValue) Then Return aValue
            Dim lPower As Integer = CInt(Math.Floor(Math.Log10(Math.Abs(aValue)))) - aDigits + 1
            If lPower >= 0 Then
                Dim lStep As Double = 10 ^ lPower
                Return Math.Round(aValue / lStep, MidpointRounding.AwayFromZero) * lStep
            End If
            Dim lScale As Double = 10 ^ -lPower
            Return Math.Round(aValue * lScale, MidpointRounding.AwayFromZero) / lScale
        End Function

        ''' <summary>The shortest text of aValue that fits aMaxWidth characters, dropping digits as
        ''' needed and turning to exponent form when that is not enough.</summary>
        Public Function DoubleToString(ByVal aValue As Double, Optional ByVal aMaxWidth As Integer = 10) As String
            Dim lText As String = CStr(aValue)
            Dim lDigits As Integer = 15
            While lText.Length > aMaxWidth AndAlso lDigits > 1
                lDigits -= 1
                lText = CStr(SignificantDigits(aValue, lDigits))
            End While
            If lText.Length > aMaxWidth Then lText = aValue.ToString("0.#E+0")
            Return lText
        End Function

        ''' <summary>Lines the texts up on their decimal points: aPadLeft right-aligns the parts before
        ''' the point, aPadRight fills the parts after it, and a text without a point has a blank in its
        ''' place. Each result is then padded on the left to at least aWidth. For example "12.5", "300"
        ''' and "" become " 12.5", "300  " and "     ".</summary>
        Public Sub DecimalAlign(ByRef aTexts() As String, Optional ByVal aPadLeft As Boolean = True, _
                                Optional ByVal aPadRight As Boolean = True, Optional ByVal aWidth As Integer = 0)
            Dim lWhole As Integer = 0
            Dim lFraction As Integer = 1 'the point, or the blank in its place, and the digits after it
            For Each lText As String In aTexts
                lText = If(lText, "")
                Dim lPoint As Integer = lText.IndexOf("."c)
                If lPoint < 0 Then lPoint = lText.Length
                lWhole = Math.Max(lWhole, lPoint)
                lFraction = Math.Max(lFraction, lText.Length - lPoint)
            Next
            For i As Integer = 0 To aTexts.Length - 1
                Dim lText As String = If(aTexts(i), "")
                Dim lPoint As Integer = lText.IndexOf("."c)
                If lPoint < 0 Then
                    lPoint = lText.Length
                    lText &= " "
                End If
                If aPadLeft Then
                    lText = Space(lWhole - lPoint) & lText
                    lPoint = lWhole
                End If
                If aPadRight Then lText = lText.PadRight(lPoint + lFraction)
                aTexts(i) = lText.PadLeft(aWidth)
            Next
        End Sub

        Public Function ReplaceString(ByVal aSource As String, ByVal aFind As String, ByVal aReplace As String) As String
            Return aSource.Replace(aFind, aReplace)
        End Function
    End Module
End Namespace
