' When one key cell in a treatment grid row changes, the editor's cell-update processing is run
' again on that row's related key cells, so checks that depend on the combination are refreshed. A
' separate routine re-fires the column-changed handlers across the location, building and sample
' tables after a row delete. The refresh routines use late binding: the event object must expose
' Cell.Column.Key and Cell.Row.Cells, and edp must offer AfterCellUpdate taking the sender and a
' cell. Column keys are lowercased before matching, and columns not listed do nothing.
Imports System
Imports System.Data
Imports EarthSoft.Common
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
  Inherits EarthSoft.EDP.EddCustomHandler

  Private Sub TreatmentFlowVolume_Refresh(sender As Object, e As Object, edp As Object)
    Select Case e.Cell.Column.Key.ToLower
      Case "equipment_code" 'reserved for EDP Support
        Exit Select
      ' Treatment code and location act as a pair, so a change to either one re-checks the other.
      Case "treatment_code"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
      Case "sys_loc_code"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("treatment_code"))
    End Select
  End Sub

  Private Sub TreatmentCost_Refresh(sender As Object, e As Object, edp As Object)
    Select Case e.Cell.Column.Key.ToLower
      ' This is one-way: a sys_loc_code change in this table triggers no refresh.
      Case "treatment_code"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
    End Select
  End Sub

  Private Sub CostUnitBreakdown_Refresh(sender As Object, e As Object, edp As Object)
    Select Case e.Cell.Column.Key.ToLower
      ' The three columns form one key, so changing any one re-checks the other two, in the order
      ' written.
      Case "treatment_code"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("cost_type"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_date"))
      Case "cost_type"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("treatment_code"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("start_date"))
      Case "start_date"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("treatment_code"))
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("cost_type"))
    End Select

  End Sub

  Private Sub TreatmentSystem_Refresh(sender As Object, e As Object, edp As Object)
    Select Case e.Cell.Column.Key.ToLower
      Case "treatment_code"
        ' The changed cell itself is passed, so update processing runs again on the same
        ' treatment_code cell.
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("treatment_code"))
    End Select
  End Sub

  Private Sub TreatmentSysComponents_Refresh(sender As Object, e As Object, edp As Object)
    Select Case e.Cell.Column.Key.ToLower
      Case "treatment_code"
        ' As in the treatment system table, only the changed cell is processed again.
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("treatment_code"))
    End Select
  End Sub

  Private Sub TreatmentSysLocations_Refresh(sender As Object, e As Object, edp As Object)
    Select Case e.Cell.Column.Key.ToLower
      Case "treatment_code"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("sys_loc_code"))
      Case "sys_loc_code"
        edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("treatment_code"))
    End Select
  End Sub

  ''' <summary>
  ''' A delete anywhere re-runs the column-changed checks on every row of each table, passing over
  ''' deleted rows that stay until changes are accepted. Each table must be assigned and hold the
  ''' named column before this runs, or the loop throws.
  ''' </summary>
  Private Sub GridRefreshRowDeleted(sender As Object, e As System.Data.DataRowChangeEventArgs)
    For Each rowD As System.Data.DataRow In Location.Rows
      ' Reading a deleted row's current value throws, so these rows are skipped before Item is
      ' read.
      If rowD.RowState = DataRowState.Deleted Then Continue For
      ' The args carry the row's current value as the proposed value, so the handler re-checks the
      ' row without altering its data.
      Location_ColumnChanged(sender, New System.Data.DataColumnChangeEventArgs(rowD, rowD.Table.Columns("loc_type"), rowD.Item("loc_type")))
    Next
    For Each rowD As System.Data.DataRow In VI_Locations.Rows
      If rowD.RowState = DataRowState.Deleted Then Continue For
      VI_Locations_ColumnChanged(sender, New System.Data.DataColumnChangeEventArgs(rowD, rowD.Table.Columns("loc_type"), rowD.Item("loc_type")))
    Next
    For Each rowD As System.Data.DataRow In VI_Bldg_Address.Rows
      If rowD.RowState = DataRowState.Deleted Then Continue For
      ' Building address rows are re-checked through building_code instead of loc_type.
      VI_Bldg_Address_ColumnChanged(sender, New System.Data.DataColumnChangeEventArgs(rowD, rowD.Table.Columns("building_code"), rowD.Item("building_code")))
    Next
    For Each rowD As System.Data.DataRow In Sample.Rows
      If rowD.RowState = DataRowState.Deleted Then Continue For
      ' Both sample tables are re-checked through sys_loc_code.
      Sample_ColumnChanged(sender, New System.Data.DataColumnChangeEventArgs(rowD, rowD.Table.Columns("sys_loc_code"), rowD.Item("sys_loc_code")))
    Next
    For Each rowD As System.Data.DataRow In VI_Sample.Rows
      If rowD.RowState = DataRowState.Deleted Then Continue For
      VI_Sample_ColumnChanged(sender, New System.Data.DataColumnChangeEventArgs(rowD, rowD.Table.Columns("sys_loc_code"), rowD.Item("sys_loc_code")))
    Next
  End Sub

End Class
