' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString: a string kept at a fixed length.
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    Public Class FixedLengthString
        Private m_Length As Integer
        Private m_Value As String

        Public Sub New(ByVal MaxChars As Integer)
            m_Length = MaxChars
            m_Value = New String(" "c, MaxChars)
        End Sub

        ''' <summary>Setting pads with spaces or cuts to the fixed length.</summary>
        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal v As String)
                If v Is Nothing Then v = ""
                m_Value = If(v.Length >= m_Length, v.Substring(0, m_Length), v.PadRight(m_Length))
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_Value
        End Function
    End Class
End Namespace
