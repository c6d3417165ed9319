' Stands in for the host's data grid and window, which the handler reaches late bound: a cell event with
' its Cell, a cell with Column.Key, Text and Row, a row with Cells and ListObject, and the window's
' AfterCellUpdate, RefreshGrid and mgrds_EDD.
Namespace EarthSoft.EDP
    Public Class GridColumn
        Public ReadOnly Key As String

        Public Sub New(key As String)
            Me.Key = key
        End Sub
    End Class

    Public Class GridRow
        Public ReadOnly ListObject As DataRowView
        Public ReadOnly Cells As GridCells

        Public Sub New(row As DataRow)
            ListObject = row.Table.DefaultView.Cast(Of DataRowView)().First(Function(v) v.Row Is row)
            Cells = New GridCells(Me)
        End Sub
    End Class

    Public Class GridCells
        Private ReadOnly _row As GridRow

        Public Sub New(row As GridRow)
            _row = row
        End Sub

        Default Public ReadOnly Property Item(key As String) As GridCell
            Get
                Return New GridCell(_row, key)
            End Get
        End Property
    End Class

    Public Class GridCell
        Public ReadOnly Row As GridRow
        Public ReadOnly Column As GridColumn

        Public Sub New(row As GridRow, key As String)
            Me.Row = row
            Column = New GridColumn(key)
        End Sub

        Public ReadOnly Property Text As String
            Get
                Return Row.ListObject.Row(Column.Key).ToString
            End Get
        End Property
    End Class

    Public Class CellEventArgs
        Public ReadOnly Cell As GridCell

        Public Sub New(cell As GridCell)
            Me.Cell = cell
        End Sub
    End Class

    ''' <summary>The host's window: one grid a section, each showing its section's rows.</summary>
    Public Class HostWindow
        Public ReadOnly mgrds_EDD As New Dictionary(Of String, DataTable)
        ''' <summary>The cells checked again since the window opened, in order.</summary>
        Public ReadOnly CheckedCells As New List(Of GridCell)
        Public ReadOnly RefreshedGrids As New List(Of DataTable)

        Public Sub New(efd As EddFormatDefinition)
            For Each table As DataTable In efd.Tables
                mgrds_EDD.Add(table.TableName, table)
            Next
        End Sub

        ''' <summary>A user's edit: sets the cell, then lets the handler check the cells that depend on it.</summary>
        Public Function EditCell(handler As EddCustomHandler, row As DataRow, key As String, value As Object) As GridCell
            row(key) = value
            Dim cell As New GridCell(New GridRow(row), key)
            handler.Grid_AfterCellUpdate(mgrds_EDD(row.Table.TableName), New CellEventArgs(cell), Me)
            Return cell
        End Function

        ''' <summary>Checks a cell again: its value is set anew, so its section's checks run on it.</summary>
        Public Sub AfterCellUpdate(sender As Object, cell As GridCell)
            CheckedCells.Add(cell)
            Dim row As DataRow = cell.Row.ListObject.Row
            row(cell.Column.Key) = row(cell.Column.Key)
        End Sub

        Public Sub RefreshGrid(grid As DataTable, force As Boolean)
            RefreshedGrids.Add(grid)
        End Sub
    End Class
End Namespace
