' Stand-in for Microsoft.VisualBasic.Compatibility.VB6 GetItemData, SetItemData and GetItemString:
' the VB6 ItemData number and the text of a ComboBox entry.
Imports System.Windows.Forms

Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    Partial Public Module Support
        ''' <summary>An entry that carries its ItemData number and shows as its text.</summary>
        Private Class ItemWithData
            Public ReadOnly Text As String
            Public ReadOnly Data As Integer

            Public Sub New(ByVal aText As String, ByVal aData As Integer)
                Text = aText
                Data = aData
            End Sub

            Public Overrides Function ToString() As String
                Return Text
            End Function
        End Class

        ''' <summary>The number set on entry Index, 0 when none was set.</summary>
        Public Function GetItemData(ByVal cbo As ComboBox, ByVal Index As Integer) As Integer
            Dim lItem As ItemWithData = TryCast(cbo.Items(Index), ItemWithData)
            Return If(lItem Is Nothing, 0, lItem.Data)
        End Function

        ''' <summary>Sets the number of entry Index; its text stays.</summary>
        Public Sub SetItemData(ByVal cbo As ComboBox, ByVal Index As Integer, ByVal Value As Integer)
            cbo.Items(Index) = New ItemWithData(cbo.GetItemText(cbo.Items(Index)), Value)
        End Sub

        ''' <summary>The text shown for entry Index.</summary>
        Public Function GetItemString(ByVal cbo As ComboBox, ByVal Index As Integer) As String
            Return cbo.GetItemText(cbo.Items(Index))
        End Function
    End Module
End Namespace
