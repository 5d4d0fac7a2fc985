' Stand-in for atcUtility.clsMathParser: parses an expression once, then evaluates it with the values
' given to its variables.
Imports System.Globalization

Namespace atcUtility
    ''' <summary>Expressions hold numbers, named variables, + - * / ^, parentheses and the functions
    ''' ln (natural log), log (base 10) and exp. ^ binds tightest and to the right, so -2^2 is -4 and
    ''' 2^3^2 is 512. Variables are numbered from 1 in the order they first appear.</summary>
    Public Class clsMathParser
        Private Class Node
            Public Op As String 'number "#", variable "v", function name, or operator
            Public Value As Double
            Public Left As Node
            Public Right As Node
        End Class

        Private pText As String
        Private pPos As Integer
        Private pRoot As Node
        Private pNames As New List(Of String)
        Private pValues As New List(Of Double)

        ''' <summary>True when the expression parses; False for an empty or malformed one.</summary>
        Public Function StoreExpression(ByVal aExpression As String) As Boolean
            pText = If(aExpression, "")
            pPos = 0
            pNames.Clear()
            pValues.Clear()
            Try
                pRoot = ParseSum()
                SkipBlanks()
                If pPos < pText.Length Then Throw New FormatException("Unexpected '" & pText.Substring(pPos) & "'")
                Return True
            Catch ex As FormatException
                pRoot = Nothing
                Return False
            End Try
        End Function

        Public ReadOnly Property VarTop() As Integer
            Get
                Return pNames.Count
            End Get
        End Property

        ''' <summary>Name of variable aIndex, from 1.</summary>
        Default Public ReadOnly Property p(ByVal aIndex As Integer) As String
            Get
                Return pNames(aIndex - 1)
            End Get
        End Property

        ''' <summary>Value of a variable given by its number (from 1) or its name in any case. A name the
        ''' expression does not hold is ignored.</summary>
        Public Property Variable(ByVal aVariable As Object) As Double
            Get
                Dim lIndex As Integer = VariableIndex(aVariable)
                If lIndex < 0 Then Return 0
                Return pValues(lIndex)
            End Get
            Set(ByVal aValue As Double)
                Dim lIndex As Integer = VariableIndex(aVariable)
                If lIndex >= 0 Then pValues(lIndex) = aValue
            End Set
        End Property

        Private Function VariableIndex(ByVal aVariable As Object) As Integer
            If TypeOf aVariable Is String Then
                Return pNames.FindIndex(Function(n) String.Equals(n, CStr(aVariable), StringComparison.OrdinalIgnoreCase))
            End If
            Return CInt(aVariable) - 1
        End Function

        Public Function Eval() As Double
            If pRoot Is Nothing Then Return Double.NaN
            Return Evaluate(pRoot)
        End Function

        Private Function Evaluate(ByVal aNode As Node) As Double
            Select Case aNode.Op
                Case "#" : Return aNode.Value
                Case "v" : Return pValues(CInt(aNode.Value))
                Case "neg" : Return -Evaluate(aNode.Left)
                Case "ln" : Return Math.Log(Evaluate(aNode.Left))
                Case "log" : Return Math.Log10(Evaluate(aNode.Left))
                Case "exp" : Return Math.Exp(Evaluate(aNode.Left))
                Case "+" : Return Evaluate(aNode.Left) + Evaluate(aNode.Right)
                Case "-" : Return Evaluate(aNode.Left) - Evaluate(aNode.Right)
                Case "*" : Return Evaluate(aNode.Left) * Evaluate(aNode.Right)
                Case "/" : Return Evaluate(aNode.Left) / Evaluate(aNode.Right)
                Case Else : Return Math.Pow(Evaluate(aNode.Left), Evaluate(aNode.Right))
            End Select
        End Function

        Private Sub SkipBlanks()
            While pPos < pText.Length AndAlso Char.IsWhiteSpace(pText(pPos))
                pPos += 1
            End While
        End Sub

        Private Function NextIs(ByVal aChars As String) As Boolean
            SkipBlanks()
            Return pPos < pText.Length AndAlso aChars.IndexOf(pText(pPos)) >= 0
        End Function

        Private Function Joined(ByVal aOp As String, ByVal aLeft As Node, ByVal aRight As Node) As Node
            Return New Node With {.Op = aOp, .Left = aLeft, .Right = aRight}
        End Function

        Private Function ParseSum() As Node
            Dim lNode As Node = ParseProduct()
            While NextIs("+-")
                pPos += 1
                lNode = Joined(pText(pPos - 1), lNode, ParseProduct())
            End While
            Return lNode
        End Function

        Private Function ParseProduct() As Node
            Dim lNode As Node = ParseSigned()
            While NextIs("*/")
                pPos += 1
                lNode = Joined(pText(pPos - 1), lNode, ParseSigned())
            End While
            Return lNode
        End Function

        Private Function ParseSigned() As Node
            If NextIs("-") Then
                pPos += 1
                Return Joined("neg", ParseSigned(), Nothing)
            ElseIf NextIs("+") Then
                pPos += 1
                Return ParseSigned()
            End If
            Dim lNode As Node = ParseAtom()
            If NextIs("^") Then
                pPos += 1
                lNode = Joined("^", lNode, ParseSigned())
            End If
            Return lNode
        End Function

        Private Function ParseAtom() As Node
            SkipBlanks()
            If pPos >= pText.Length Then Throw New FormatException("Expression ends early")
            Dim lStart As Integer = pPos
            Dim c As Char = pText(pPos)
            If c = "("c Then
                pPos += 1
                Dim lNode As Node = ParseSum()
                If Not NextIs(")") Then Throw New FormatException("Missing )")
                pPos += 1
                Return lNode
            ElseIf Char.IsDigit(c) OrElse c = "."c Then
                While pPos < pText.Length AndAlso (Char.IsDigit(pText(pPos)) OrElse pText(pPos) = "."c)
                    pPos += 1
                End While
                If pPos < pText.Length - 1 AndAlso Char.ToUpper(pText(pPos)) = "E"c AndAlso _
                   (Char.IsDigit(pText(pPos + 1)) OrElse ("+-".IndexOf(pText(pPos + 1)) >= 0 AndAlso pPos < pText.Length - 2 AndAlso Char.IsDigit(pText(pPos + 2)))) Then
                    pPos += 2
                    While pPos < pText.Length AndAlso Char.IsDigit(pText(pPos))
                        pPos += 1
                    End While
                End If
                Dim lValue As Double
                If Not Double.TryParse(pText.Substring(lStart, pPos - lStart), NumberStyles.Float, CultureInfo.InvariantCulture, lValue) Then
                    Throw New FormatException("Bad number")
                End If
                Return New Node With {.Op = "#", .Value = lValue}
            ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                While pPos < pText.Length AndAlso (Char.IsLetterOrDigit(pText(pPos)) OrElse pText(pPos) = "_"c)
                    pPos += 1
                End While
                Dim lName As String = pText.Substring(lStart, pPos - lStart)
                If NextIs("(") Then
                    Dim lFunction As String = lName.ToLower
                    ' Only ln, log and exp are known here, so any other function name makes
                    ' StoreExpression return False; the public clsMathParser accepts many more
                    ' functions, such as sin and cos.
                    If lFunction <> "ln" AndAlso lFunction <> "log" AndAlso lFunction <> "exp" Then Throw New FormatException("Unknown function " & lName)
                    Return Joined(lFunction, ParseAtom(), Nothing)
                End If
                Dim lIndex As Integer = VariableIndex(lName)
                If lIndex < 0 Then
                    pNames.Add(lName)
                    pValues.Add(0)
                    lIndex = pNames.Count - 1
                End If
                Return New Node With {.Op = "v", .Value = lIndex}
            End If
            Throw New FormatException("Unexpected '" & c & "'")
        End Function
    End Class
End Namespace
