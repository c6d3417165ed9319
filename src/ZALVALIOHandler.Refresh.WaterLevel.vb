' Keeps related cells in a water level grid row consistent: when one column is refreshed, the
' matching cells in the same row are handed back to edp.AfterCellUpdate so their own after-update
' handling runs again. Option Strict Off allows the late-bound calls on e and edp, which are typed
' as Object.
Option Strict Off
Option Explicit On

Imports EarthSoft.EDP
Imports EarthSoft.Common

Partial Public Class ZALVALIOHandler
	Inherits EarthSoft.EDP.EddCustomHandler

#Region " Water Level Table Related Methods "
	Private Sub WaterLevel_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

		' The column key is lowercased, so matching ignores case; any column not listed below does
		' nothing.
		Select Case e.Cell.Column.Key.ToLower
			' corrected_depth
			Case "corrected_depth", "corrected_elev", "measured_depth_of_well", "lnapl_depth", "dnapl_depth"

				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("depth_unit"))
				' Late-bound names ignore case, so AfterCellUpdate reaches the same
				' AfterCellUpdate method.
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("measurement_method"))

			Case "water_level_depth"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("depth_unit"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("water_level_elev"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("measurement_method"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("dry_indicator_yn"))

			' Depth and elevation each refresh the other, so an edit to either re-runs handling
			' for its partner.
			Case "water_level_elev"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("depth_unit"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("water_level_depth"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("measurement_method"))

			Case "dry_indicator_yn"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("water_level_depth"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("measurement_method"))

			' A method change touches nearly every dependent column, ending with depth_unit;
			' water_level_depth is passed twice in this sequence.
			Case "measurement_method"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("dry_indicator_yn"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("water_level_depth"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("remark"))

				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("corrected_depth"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("corrected_elev"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("measured_depth_of_well"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("lnapl_depth"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("dnapl_depth"))

				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("water_level_depth"))
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("water_level_elev"))

				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("depth_unit"))

			' A remark edit refreshes only measurement_method.
			Case "remark"
				edp.AfterCellUpdate(sender, e.Cell.Row.Cells("measurement_method"))
		End Select
	End Sub
#End Region

End Class
