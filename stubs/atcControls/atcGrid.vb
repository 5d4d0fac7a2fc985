' Stand-in for atcControls.atcGrid: shows the cells of its atcGridSource in a read-only grid, the
' source's fixed rows as headings.
Imports System.Drawing
Imports System.Windows.Forms

Namespace atcControls
    Public Class atcGrid
        Inherits UserControl

        Private WithEvents pSource As atcGridSource
        Private pGrid As New DataGridView
        Private pAllowNewValidValues As Boolean
        Private pLineWidth As Single = 1

        Public Sub New()
            pGrid.Dock = DockStyle.Fill
            ' Cells stay read-only whatever the source holds, and no edit events are raised; the
            ' public atcGrid lets the user edit cells that its atcGridSource marks as editable.
            pGrid.ReadOnly = True
            pGrid.AllowUserToAddRows = False
            pGrid.AllowUserToDeleteRows = False
            pGrid.RowHeadersVisible = False
            pGrid.ColumnHeadersVisible = False
            Controls.Add(pGrid)
        End Sub

        Public Property Source() As atcGridSource
            Get
                Return pSource
            End Get
            Set(ByVal value As atcGridSource)
                pSource = value
                ShowSource()
            End Set
        End Property

        Public Property AllowHorizontalScrolling() As Boolean
            Get
                Return pGrid.ScrollBars = ScrollBars.Both
            End Get
            Set(ByVal value As Boolean)
                pGrid.ScrollBars = If(value, ScrollBars.Both, ScrollBars.Vertical)
            End Set
        End Property

        ''' <summary>Kept only: the cells of this grid are not edited.</summary>
        Public Property AllowNewValidValues() As Boolean
            Get
                Return pAllowNewValidValues
            End Get
            Set(ByVal value As Boolean)
                pAllowNewValidValues = value
            End Set
        End Property

        Public Property CellBackColor() As Color
            Get
                Return pGrid.DefaultCellStyle.BackColor
            End Get
            Set(ByVal value As Color)
                pGrid.DefaultCellStyle.BackColor = value
                pGrid.BackgroundColor = value
            End Set
        End Property

        Public Property Fixed3D() As Boolean
            Get
                Return pGrid.BorderStyle = BorderStyle.Fixed3D
            End Get
            Set(ByVal value As Boolean)
                pGrid.BorderStyle = If(value, BorderStyle.Fixed3D, BorderStyle.FixedSingle)
            End Set
        End Property

        Public Property LineColor() As Color
            Get
                Return pGrid.GridColor
            End Get
            Set(ByVal value As Color)
                pGrid.GridColor = value
            End Set
        End Property

        ''' <summary>Kept only: the grid draws lines one pixel wide.</summary>
        Public Property LineWidth() As Single
            Get
                Return pLineWidth
            End Get
            Set(ByVal value As Single)
                ' The width is only stored and never passed to the DataGridView, which keeps its
                ' own one-pixel lines; the public atcGrid draws its cell lines with this width.
                pLineWidth = value
            End Set
        End Property

        ''' <summary>Widens each column to its widest cell. With aTotalWidth above 0 and
        ''' aShrinkToTotalWidth, columns wider together than aTotalWidth are narrowed alike to fit it.</summary>
        Public Sub SizeAllColumnsToContents(Optional ByVal aTotalWidth As Integer = 0, Optional ByVal aShrinkToTotalWidth As Boolean = True)
            pGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            Dim lSum As Integer = 0
            For Each lColumn As DataGridViewColumn In pGrid.Columns
                lSum += lColumn.Width
            Next
            If aTotalWidth > 0 AndAlso aShrinkToTotalWidth AndAlso lSum > aTotalWidth Then
                For Each lColumn As DataGridViewColumn In pGrid.Columns
                    lColumn.Width = Math.Max(lColumn.MinimumWidth, lColumn.Width * aTotalWidth \ lSum)
                Next
            End If
        End Sub

        Private Sub ShowSource()
            pGrid.Rows.Clear()
            pGrid.ColumnCount = 0
            If pSource Is Nothing Then Exit Sub
            pGrid.ColumnCount = pSource.Columns
            pGrid.RowCount = pSource.Rows
            For lRow As Integer = 0 To pSource.Rows - 1
                For lColumn As Integer = 0 To pSource.Columns - 1
                    pGrid(lColumn, lRow).Value = pSource.CellValue(lRow, lColumn)
                Next
            Next
            pSource_FixedRowsChanged()
        End Sub

        Private Sub pSource_CellChanged(ByVal aRow As Integer, ByVal aColumn As Integer) Handles pSource.CellChanged
            If pGrid.ColumnCount <= aColumn Then pGrid.ColumnCount = aColumn + 1
            If pGrid.RowCount <= aRow Then
                pGrid.RowCount = aRow + 1
                pSource_FixedRowsChanged()
            End If
            pGrid(aColumn, aRow).Value = pSource.CellValue(aRow, aColumn)
        End Sub

        ''' <summary>Fixed rows look like headings and stay in view.</summary>
        Private Sub pSource_FixedRowsChanged() Handles pSource.FixedRowsChanged
            For lRow As Integer = 0 To pGrid.RowCount - 1
                Dim lFixed As Boolean = lRow < pSource.FixedRows
                With pGrid.Rows(lRow).DefaultCellStyle
                    .BackColor = If(lFixed, SystemColors.Control, Color.Empty)
                    .SelectionBackColor = If(lFixed, SystemColors.Control, Color.Empty)
                    .SelectionForeColor = If(lFixed, SystemColors.ControlText, Color.Empty)
                End With
                pGrid.Rows(lRow).Frozen = lFixed
            Next
        End Sub
    End Class
End Namespace
