' When a cell changes on one of three tabs, these handlers call the edp object's AfterCellUpdate
' on related cells in the same row so that those cells are processed again. Each handler reads the
' changed column's key, matches it against known column names and passes sibling cells by key;
' columns that match nothing do nothing.
Imports System.Data.SqlClient

Partial Public Class ZALVALIOHandler
  Inherits EarthSoft.EDP.EddCustomHandler

#Region "Basic Location tab"

  Private Sub BasicLoc_Refresh(sender As Object, e As Object, edp As Object)
    ' Lower-casing the key lets the comparisons below use lower-case names whatever casing the
    ' grid uses.
    Dim columnName As Object = e.Cell.Column.Key.ToLower
    If columnName = "coord_sys_desc" Then
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("latitude"))
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("longitude"))
    ElseIf columnName = "depth_to_bottom_of_screen" Then
      ' Only bottom-depth edits refresh the top-depth cell; top-depth edits trigger nothing here.
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("depth_to_top_of_screen"))
    ElseIf columnName = "longitude" Then
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("coord_sys_desc"))
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("latitude"))
    ElseIf columnName = "latitude" Then
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("coord_sys_desc"))
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("longitude"))
    End If
  End Sub

#End Region

#Region "Drill Activity tab"
  Private Sub DrillActivity_Refresh(sender As Object, e As Object, edp As Object)
    Dim columnName As Object = e.Cell.Column.Key.ToLower
    If columnName = "diameter" Then
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("diameter_unit"))
    ElseIf columnName = "diameter_unit" Then
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("diameter"))
    ElseIf columnName = "start_depth" OrElse columnName = "end_depth" Then
      ' Editing end_depth also refreshes end_depth itself.
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("end_depth"))
    End If
  End Sub
#End Region

#Region "Extraction Injection Wells tab"
  Private Sub ExtractionInjectionWells_Refresh(sender As Object, e As Object, edp As Object)
    Dim columnName As Object = e.Cell.Column.Key.ToLower
    If columnName = "start_measure_date" Then
      ' Only start-date edits refresh end_measure_date.
      edp.AfterCellUpdate(sender, e.Cell.Row.Cells("end_measure_date"))
    End If
  End Sub
#End Region

End Class
