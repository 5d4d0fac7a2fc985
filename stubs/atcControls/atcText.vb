' Stand-in for atcControls.atcText: a text box holding a number (or text) of its data type within
' its hard limits; its background shows whether the text is inside the limits.
Imports System.Drawing
Imports System.Windows.Forms

Namespace atcControls
    Public Class atcText
        Inherits TextBox

        Public Enum ATCoDataType
            AnyText = 0
            WholeNumber = 1
            RealNumber = 2
        End Enum

        ''' <summary>A limit of this value is no limit.</summary>
        Private Const NoLimit As Double = -999

        Private pDataType As ATCoDataType = ATCoDataType.AnyText
        Private pDefaultValue As String = ""
        Private pHardMin As Double = NoLimit
        Private pHardMax As Double = NoLimit
        Private pSoftMin As Double = NoLimit
        Private pSoftMax As Double = NoLimit
        Private pInside As Color = SystemColors.Window
        Private pOutsideSoft As Color = Color.Yellow
        Private pOutsideHard As Color = Color.Coral
        Private pNumericFormat As String = "0.#####"
        Private pValue As Double
        Private pSettingValue As Boolean

        ''' <summary>Raised when the text changes to a value of the data type within the hard limits.</summary>
        Public Event Change()

        Public Property Alignment() As HorizontalAlignment
            Get
                Return TextAlign
            End Get
            Set(ByVal value As HorizontalAlignment)
                TextAlign = value
            End Set
        End Property

        Public Property DataType() As ATCoDataType
            Get
                Return pDataType
            End Get
            Set(ByVal value As ATCoDataType)
                pDataType = value
                CheckText()
            End Set
        End Property

        ''' <summary>The value an empty box holds; with none, a number box may not be empty.</summary>
        Public Property DefaultValue() As String
            Get
                Return pDefaultValue
            End Get
            Set(ByVal value As String)
                pDefaultValue = value
            End Set
        End Property

        Public Property HardMin() As Double
            Get
                Return pHardMin
            End Get
            Set(ByVal value As Double)
                pHardMin = value
                CheckText()
            End Set
        End Property

        Public Property HardMax() As Double
            Get
                Return pHardMax
            End Get
            Set(ByVal value As Double)
                pHardMax = value
                CheckText()
            End Set
        End Property

        Public Property SoftMin() As Double
            Get
                Return pSoftMin
            End Get
            Set(ByVal value As Double)
                pSoftMin = value
                CheckText()
            End Set
        End Property

        Public Property SoftMax() As Double
            Get
                Return pSoftMax
            End Get
            Set(ByVal value As Double)
                pSoftMax = value
                CheckText()
            End Set
        End Property

        Public Property InsideLimitsBackground() As Color
            Get
                Return pInside
            End Get
            Set(ByVal value As Color)
                pInside = value
                CheckText()
            End Set
        End Property

        Public Property OutsideSoftLimitBackground() As Color
            Get
                Return pOutsideSoft
            End Get
            Set(ByVal value As Color)
                pOutsideSoft = value
                CheckText()
            End Set
        End Property

        Public Property OutsideHardLimitBackground() As Color
            Get
                Return pOutsideHard
            End Get
            Set(ByVal value As Color)
                pOutsideHard = value
                CheckText()
            End Set
        End Property

        ''' <summary>The most characters the box takes.</summary>
        Public Property MaxWidth() As Integer
            Get
                Return MaxLength
            End Get
            Set(ByVal value As Integer)
                MaxLength = value
            End Set
        End Property

        ''' <summary>The .NET format a value set in ValueDouble is shown with.</summary>
        Public Property NumericFormat() As String
            Get
                Return pNumericFormat
            End Get
            Set(ByVal value As String)
                pNumericFormat = value
            End Set
        End Property

        Public Property SelStart() As Integer
            Get
                Return SelectionStart
            End Get
            Set(ByVal value As Integer)
                SelectionStart = value
            End Set
        End Property

        Public Property SelLength() As Integer
            Get
                Return SelectionLength
            End Get
            Set(ByVal value As Integer)
                SelectionLength = value
            End Set
        End Property

        ''' <summary>The value of the text, or the last valid one while the text is not valid.</summary>
        Public Property ValueDouble() As Double
            Get
                Return pValue
            End Get
            Set(ByVal value As Double)
                pValue = value
                pSettingValue = True
                Try
                    If pDataType = ATCoDataType.WholeNumber Then
                        Text = CStr(Math.Round(value))
                    Else
                        Text = value.ToString(pNumericFormat)
                    End If
                Finally
                    pSettingValue = False
                End Try
            End Set
        End Property

        Public Property ValueInteger() As Integer
            Get
                Return CInt(pValue)
            End Get
            Set(ByVal value As Integer)
                ValueDouble = value
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            If CheckText() Then RaiseEvent Change()
        End Sub

        ''' <summary>On leaving, text that is not valid gives way to the last valid value.</summary>
        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            MyBase.OnLeave(e)
            Dim lValue As Double
            If LimitLevel(lValue) = 2 Then ValueDouble = pValue
        End Sub

        ''' <summary>Colours the box by its text, keeps the text's value when valid, and tells whether it is.</summary>
        Private Function CheckText() As Boolean
            Dim lValue As Double
            Select Case LimitLevel(lValue)
                Case 0 : BackColor = pInside
                Case 1 : BackColor = pOutsideSoft
                Case Else
                    BackColor = pOutsideHard
                    Return False
            End Select
            If Not pSettingValue Then pValue = lValue
            Return True
        End Function

        ''' <summary>0 inside the limits, 1 outside the soft limits, 2 outside the hard limits or not a
        ''' value of the data type; aValue gets the text's value.</summary>
        Private Function LimitLevel(ByRef aValue As Double) As Integer
            Dim lText As String = Text.Trim
            If lText.Length = 0 Then lText = pDefaultValue
            If IsNumeric(lText) Then
                aValue = CDbl(lText)
                If pDataType = ATCoDataType.WholeNumber AndAlso aValue <> Math.Round(aValue) Then Return 2
            ElseIf pDataType = ATCoDataType.AnyText Then
                aValue = 0
                Return 0
            Else
                Return 2
            End If
            If (pHardMin <> NoLimit AndAlso aValue < pHardMin) OrElse (pHardMax <> NoLimit AndAlso aValue > pHardMax) Then Return 2
            If (pSoftMin <> NoLimit AndAlso aValue < pSoftMin) OrElse (pSoftMax <> NoLimit AndAlso aValue > pSoftMax) Then Return 1
            Return 0
        End Function
    End Class
End Namespace
