' Stand-in for atcControls.atcGridSource: the cells an atcGrid shows, as text by row and column from 0,
' the first FixedRows rows being headings.
Namespace atcControls
    Public Class atcGridSource
        Private pCells As New List(Of List(Of String))
        Private pColumns As Integer
        Private pFixedRows As Integer

        Friend Event CellChanged(ByVal aRow As Integer, ByVal aColumn As Integer)
        Friend Event FixedRowsChanged()

        Public Property FixedRows() As Integer
            Get
                Return pFixedRows
            End Get
            Set(ByVal value As Integer)
                pFixedRows = value
                RaiseEvent FixedRowsChanged()
            End Set
        End Property

        ''' <summary>The text of a cell, "" where none was set; setting one past the end adds rows or columns.</summary>
        Public Property CellValue(ByVal aRow As Integer, ByVal aColumn As Integer) As String
            Get
                If aRow < pCells.Count AndAlso aColumn < pCells(aRow).Count Then Return pCells(aRow)(aColumn)
                Return ""
            End Get
            Set(ByVal value As String)
                While pCells.Count <= aRow
                    pCells.Add(New List(Of String))
                End While
                Dim lRow As List(Of String) = pCells(aRow)
                While lRow.Count <= aColumn
                    lRow.Add("")
                End While
                lRow(aColumn) = value
                If aColumn >= pColumns Then pColumns = aColumn + 1
                RaiseEvent CellChanged(aRow, aColumn)
            End Set
        End Property

        Friend ReadOnly Property Rows() As Integer
            Get
                Return pCells.Count
            End Get
        End Property

        Friend ReadOnly Property Columns() As Integer
            Get
                Return pColumns
            End Get
        End Property
    End Class
End Namespace
