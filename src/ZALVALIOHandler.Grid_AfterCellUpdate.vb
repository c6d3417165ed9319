' Reacts to a cell edit in the data grid by finding which table the edited row belongs to and
' running the refresh routines for that table and for tables tied to it. The single override
' receives the grid event and reads the table name from the row's backing DataRowView. That name
' selects one branch of a Select Case. Each branch calls one or more refresh routines with the
' same sender, event and edp arguments, usually the edited table's own routine first and then
' those of related tables. Any exception raised during the lookup or a refresh is caught inside
' the handler and not passed on.
Imports EarthSoft.EDP
Imports System.Drawing
Imports EarthSoft.Common
Imports log4net
Imports System
Imports System.Text.RegularExpressions.Regex
Imports Microsoft.VisualBasic.FileIO

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

#Region " Event Handlers "

    ''' <summary>
    ''' All three parameters are typed Object, so members of e are reached through late binding, and
    ''' e must expose cell.row.listObject for the lookup below to work. The same three arguments are
    ''' passed unchanged to every refresh routine.
    ''' </summary>
    Public Overrides Sub Grid_AfterCellUpdate(sender As Object, e As Object, edp As Object)

        ' Because the Catch block is empty, an exception in one refresh routine skips the
        ' remaining calls in that branch and nothing is reported to the caller.
        Try

            ' The row's list object is cast to DataRowView, and the name of its view's underlying
            ' DataTable becomes the switch key. If listObject is not a DataRowView, the cast
            ' throws and control jumps to the Catch.
            Select Case CType(e.cell.row.listObject, DataRowView).DataView.Table.TableName

                ' A table listed with no calls, such as this one, matches a case but runs nothing,
                ' which has the same outcome as a name that matches no case.
                Case DataProvider.TableName

                Case Subfacility.TableName
                    Call Subfacility_Refresh(sender, e, edp)

                    Call VI_Bldg_Address_Refresh(sender, e, edp)
                ' A Location edit fans out to the tables that depend on locations. It refreshes
                ' treatment-system locations, equipment, equipment parameters, equipment
                ' locations, flow volumes and samples, in that order.
                Case Location.TableName
                    Call Location_Refresh(sender, e, edp)
                    Call TreatmentSysLocations_Refresh(sender, e, edp)
                    Call Equipment_Refresh(sender, e, edp)
                    Call EquipmentParameter_Refresh(sender, e, edp)
                    Call EquipmentLocations_Refresh(sender, e, edp)
                    Call TreatmentFlowVolume_Refresh(sender, e, edp)
                    Call Sample_Refresh(sender, e, edp)
                Case DrillActivity.TableName
                    Call DrillActivity_Refresh(sender, e, edp)

                Case DownholePoint.TableName


                Case Lithology.TableName
                    Call Lithology_Refresh(sender, e, edp)


                ' Well and well-construction edits refresh their own table first and then
                ' Location, so location values are updated after the child row.
                Case Well.TableName
                    Call Well_Refresh(sender, e, edp)
                    Call Location_Refresh(sender, e, edp)


                Case WellConstruction.TableName
                    Call WellConstruction_Refresh(sender, e, edp)
                    Call Location_Refresh(sender, e, edp)

                Case GeologySamples.TableName
                    Call GeologySamples_Refresh(sender, e, edp)


                Case WaterTable.TableName
                    Call WaterTable_Refresh(sender, e, edp)
                Case WaterLevel.TableName
                    Call WaterLevel_Refresh(sender, e, edp)


                Case ExtractionInjectionWells.TableName
                    Call ExtractionInjectionWells_Refresh(sender, e, edp)


                Case FieldResults.TableName
                    Call FieldResults_Refresh(sender, e, edp)


                Case SoilGas.TableName
                    Call SoilGas_Refresh(sender, e, edp)


                Case Sample.TableName
                    Call Sample_Refresh(sender, e, edp)
                    Call Location_Refresh(sender, e, edp)

                Case TestResultQC.TableName
                    Call TestResultQC_Refresh(sender, e, edp)

                Case Batch.TableName

                Case TreatmentSystem.TableName
                    Call TreatmentSystem_Refresh(sender, e, edp)


                Case TreatmentSysComponents.TableName
                    Call TreatmentSysComponents_Refresh(sender, e, edp)


                Case TreatmentSysLocations.TableName
                    Call TreatmentSysLocations_Refresh(sender, e, edp)
                    Call Location_Refresh(sender, e, edp)

                Case Equipment.TableName
                    Call Equipment_Refresh(sender, e, edp)
                    Call Location_Refresh(sender, e, edp)


                ' Equipment child tables cascade upward: the edited table is refreshed first, then
                ' Equipment, then Location.
                Case EquipmentParameter.TableName
                    Call EquipmentParameter_Refresh(sender, e, edp)
                    Call Equipment_Refresh(sender, e, edp)
                    Call Location_Refresh(sender, e, edp)


                Case EquipmentLocations.TableName
                    Call EquipmentLocations_Refresh(sender, e, edp)
                    Call Equipment_Refresh(sender, e, edp)
                    Call Location_Refresh(sender, e, edp)


                Case TreatmentFlowVolume.TableName
                    Call TreatmentFlowVolume_Refresh(sender, e, edp)
                    Call Equipment_Refresh(sender, e, edp)
                    Call Location_Refresh(sender, e, edp)

                Case TreatmentCost.TableName
                    Call TreatmentCost_Refresh(sender, e, edp)

                Case CostUnitBreakdown.TableName
                    Call CostUnitBreakdown_Refresh(sender, e, edp)

                ' Subfacility and VI building address edits each refresh the other table, with the
                ' edited table's own routine running first.
                Case VI_Bldg_Address.TableName
                    Call VI_Bldg_Address_Refresh(sender, e, edp)
                    Call Subfacility_Refresh(sender, e, edp)


                Case VI_Building_Inspection.TableName
                    Call VI_Building_Inspection_Refresh(sender, e, edp)


                ' A VI location edit also refreshes VI samples, while editing a VI sample
                ' refreshes only the sample table.
                Case VI_Locations.TableName
                    Call VI_Locations_Refresh(sender, e, edp)
                    Call VI_Sample_Refresh(sender, e, edp)


                Case VI_Outdoor_Locations.TableName
                    Call VI_Outdoor_Locations_Refresh(sender, e, edp)


                Case VI_Sample.TableName
                    Call VI_Sample_Refresh(sender, e, edp)


                Case VI_TestResultsQC.TableName
                    Call VI_TestResultsQC_Refresh(sender, e, edp)


                Case VI_Batches.TableName

                Case BasicLoc.TableName
                    Call BasicLoc_Refresh(sender, e, edp)


                Case BasicWaterLevel.TableName


                Case BasicChemistry.TableName
                    Call BasicChemistry_Refresh(sender, e, edp)


                ' The last case is empty, so edits to this table end the handler without any
                ' refresh.
                Case BasicGeology.TableName
            End Select

        Catch ex As Exception
        End Try


    End Sub

#End Region


End Class
