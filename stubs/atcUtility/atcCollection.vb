' Stand-in for atcUtility.atcCollection: an ordered list of values, each with an optional key.
Namespace atcUtility
    ''' <summary>Values in the order added, read by position from 0 or by key. For Each gives the
    ''' values. A key may be given once; a key of another type matches when its text is the same.</summary>
    Public Class atcCollection
        Implements IEnumerable
        Private pKeys As New List(Of Object)
        Private pValues As New List(Of Object)

        Public Overloads Function Add(ByVal aKey As Object, ByVal aValue As Object) As Integer
            If IndexFromKey(aKey) >= 0 Then Throw New ArgumentException("Key '" & CStr(aKey) & "' is already in the collection")
            pKeys.Add(aKey)
            pValues.Add(aValue)
            Return pValues.Count - 1
        End Function

        Public Overloads Function Add(ByVal aValue As Object) As Integer
            Return Add(Nothing, aValue)
        End Function

        Public Sub Insert(ByVal aIndex As Integer, ByVal aKey As Object, ByVal aValue As Object)
            If IndexFromKey(aKey) >= 0 Then Throw New ArgumentException("Key '" & CStr(aKey) & "' is already in the collection")
            pKeys.Insert(aIndex, aKey)
            pValues.Insert(aIndex, aValue)
        End Sub

        Default Public Property Item(ByVal aIndex As Integer) As Object
            Get
                Return pValues(aIndex)
            End Get
            Set(ByVal aValue As Object)
                pValues(aIndex) = aValue
            End Set
        End Property

        Public Function ItemByIndex(ByVal aIndex As Integer) As Object
            Return pValues(aIndex)
        End Function

        ''' <summary>The value with this key, or Nothing when no entry has it.</summary>
        Public Function ItemByKey(ByVal aKey As Object) As Object
            Dim lIndex As Integer = IndexFromKey(aKey)
            If lIndex < 0 Then Return Nothing
            Return pValues(lIndex)
        End Function

        ''' <summary>Adds aIncrement to the value of aKey, which starts at 0 when the key is new.</summary>
        Public Sub Increment(ByVal aKey As Object, Optional ByVal aIncrement As Double = 1)
            Dim lIndex As Integer = IndexFromKey(aKey)
            If lIndex < 0 Then
                Add(aKey, aIncrement)
            Else
                pValues(lIndex) = CDbl(pValues(lIndex)) + aIncrement
            End If
        End Sub

        ''' <summary>The keys, in the order of the values.</summary>
        Public ReadOnly Property Keys() As List(Of Object)
            Get
                Return pKeys
            End Get
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return pValues.Count
            End Get
        End Property

        Public Sub Clear()
            pKeys.Clear()
            pValues.Clear()
        End Sub

        Public Sub RemoveAt(ByVal aIndex As Integer)
            pKeys.RemoveAt(aIndex)
            pValues.RemoveAt(aIndex)
        End Sub

        Private Function IndexFromKey(ByVal aKey As Object) As Integer
            If aKey Is Nothing Then Return -1
            For i As Integer = 0 To pKeys.Count - 1
                If pKeys(i) IsNot Nothing AndAlso (pKeys(i).Equals(aKey) OrElse pKeys(i).ToString = aKey.ToString) Then Return i
            Next
            Return -1
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return pValues.GetEnumerator
        End Function
    End Class
End Namespace
