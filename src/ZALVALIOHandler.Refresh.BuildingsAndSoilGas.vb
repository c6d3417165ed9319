' Each routine takes a cell-change event, matches the changed column's key without regard to case,
' and passes one or two cells from the same row to edp.AfterCellUpdate. Columns that are not
' listed make no call. The parameters are typed Object, so e.Cell and edp.AfterCellUpdate are
' resolved at run time.
Imports System.Data.SqlClient
Imports EarthSoft.Common
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EarthSoft.EDP.EddCustomHandler

    ''' <summary>
    ''' A building_code edit passes building_code itself and then subfacility_code. State and county
    ''' each pass the other, so editing either one re-processes its partner.
    ''' </summary>
    Private Sub VI_Bldg_Address_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

        Select Case e.Cell.Column.Key.ToLower
            Case "building_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("building_code"))
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("subfacility_code"))
            Case "state"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("county"))
            Case "county"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("state"))
        End Select

    End Sub

    ''' <summary>
    ''' Both a parent_subfacility_code edit and a subfacility_code edit pass
    ''' parent_subfacility_code. A county edit passes state.
    ''' </summary>
    Private Sub Subfacility_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

        Select Case e.Cell.Column.Key.ToLower
            Case "county"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("state"))
            Case "parent_subfacility_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("parent_subfacility_code"))
            Case "subfacility_code"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("parent_subfacility_code"))
        End Select

    End Sub

    ''' <summary>
    ''' East and north pass each other, and the secondary pair does the same, so each coordinate
    ''' pair is handled together whichever half is edited.
    ''' </summary>
    Private Sub SoilGas_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

        Select Case e.Cell.Column.Key.ToLower
            Case "east"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("north"))
            Case "north"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("east"))
            Case "secondary_east"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("secondary_north"))
            Case "secondary_north"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("secondary_east"))
        End Select

    End Sub

    ''' <summary>
    ''' Depth and its unit pass each other. Either thickness column passes the shared
    ''' foundation_thickness_unit cell.
    ''' </summary>
    Private Sub VI_Building_Inspection_Refresh(ByVal sender As Object, ByVal e As Object, ByVal edp As Object)

        Select Case e.Cell.Column.Key.ToLower
            Case "foundation_depth"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("foundation_depth_unit"))
            Case "foundation_depth_unit"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("foundation_depth"))
            Case "foundation_wall_thickness", "foundation_floor_thickness"
                edp.AfterCellUpdate(sender, e.Cell.Row.Cells.Item("foundation_thickness_unit"))
        End Select

    End Sub

End Class
