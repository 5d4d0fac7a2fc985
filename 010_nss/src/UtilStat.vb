Module UtilStat
    ''' <summary>
    ''' Returns the standard normal deviate with upper-tail probability exprob; inputs at or beyond
    ''' 0 and 1 give 10 and -10. Example: exprob 0.01 gives y = 3.035 and about 2.327.
    ''' </summary>
    Function gausex(ByRef exprob As Single) As Single
        'UTILITY TO COMPUTE THE VALUE OF A STANDARD NORMAL VARIATE, USING APPROXIMATION FORMULAS IN *STATISTICAL PROBABILITY TABLES* BY E.S. PEARSON AND H.O. HARTLEY (PUB BY CAMBRIDGE U PRESS), 1966, PAGE 10.  ALL NOTATION SIMILAR TO THAT IN THAT SOURCE
        '
        'EXPROB IS THE PROBABILITY OF A VALUE BIGGER THAN THE RETURNED VARIATE, EXPRESSED AS A FRACTION

        Dim exp As Single

        'SET UP SOME CONSTANTS
        Const EC0 As Single = 2.515517
        Const EC1 As Single = 0.802853
        Const EC2 As Single = 0.010328

        Const ED1 As Single = 1.432788
        Const ED2 As Single = 0.189269
        Const ED3 As Single = 0.001308


        Dim x As Single

        'EXP IS A TEMPORARY FREQUENCY VALUE
        exp = exprob


        'CHECK IF ILLEGAL INPUT
        If (exp >= 1.0) Then
            x = -10.0
        ElseIf (exp <= 0.0) Then
            x = 10.0
        Else

            'ESTIMATE X
            Dim temp As Single = exp
            ' The approximation covers only p <= 0.5, so the upper half uses the mirror
            ' probability and flips the sign afterwards.
            If (exp > 0.5) Then temp = 1.0 - temp

            Dim y As Single

            y = (-2.0 * Math.Log(temp)) ^ 0.5

            Dim numer As Single = EC0 + y * (EC1 + y * EC2)

            Dim denom As Single = 1.0 + y * (ED1 + y * (ED2 + y * ED3))

            x = y - numer / denom

            If (exp > 0.5) Then x = -x

        End If

        Return x
    End Function

End Module
