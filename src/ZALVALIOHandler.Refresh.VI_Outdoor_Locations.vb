' Reacts to edits of a location's code by re-running the building code cell's update logic and
' refreshing the locations grid when the new code matches an existing location.
Imports EarthSoft.Common
Imports EarthSoft.EDP
Imports System.Data.OleDb

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler
#Region "Form Rules"
#Region "Locations"
    Private Sub VI_Outdoor_Locations_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)
        ' The column key is lower-cased, so any casing of "sys_loc_code" matches.
        If e.Cell.Column.Key.ToLower = "sys_loc_code" Then
            edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("building_code"))
            ' Rows.Find looks up the table's primary key and throws if VI_Locations has none
            ' defined.
            Dim dr As DataRow = VI_Locations.Rows.Find(e.Cell.Text)
            If Not dr Is Nothing Then edp.RefreshGrid(edp.mgrds_EDD.Item(VI_Locations.TableName), False)
        End If
    End Sub

#End Region

#End Region

End Class
