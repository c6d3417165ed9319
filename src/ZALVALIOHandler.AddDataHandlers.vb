' Prepares a loaded format definition for editing by caching each of its tables in class fields
' and subscribing per-table column, row and load handlers. It also resolves parent relations by
' constraint name and refreshes or narrows lookup tables through the package's database
' connection. Enumerations from the included schemas are read into accuracyUnits and
' err72LocTypes. The handlers defined elsewhere in the class read these fields, so AddDataHandlers
' has to run before rows are edited or loaded. Small helpers record table creation order, drop
' lookup rows carrying a given remark, and raise the isLoading flag before a bulk load.
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Xml.Schema
Imports EarthSoft.EDP
Imports EarthSoft.Common.Data

Imports log4net

Partial Public Class ZALVALIOHandler : Inherits EddCustomHandler
    'Add Data Handlers
    Public Overrides Sub AddDataHandlers(ByRef Efd As EddFormatDefinition)
        ' Every step runs inside one Try, so the first exception ends the whole setup. Fields,
        ' handlers and lookups that come after the failing line stay unset, and the format still
        ' opens.
        Try
            'Datatables
            _formatDefinition = Efd
            ' Each field is filled by table name through the ! dictionary operator, the same as
            ' Efd.Tables("DataProvider_v5"). Some field names differ from their table names, such
            ' as BasicLoc for BasicLocations_v5 and VI_Sample for VI_Samples_v5.
            DataProvider = Efd.Tables!DataProvider_v5
            Subfacility = Efd.Tables!Subfacility_v5
            Location = Efd.Tables!Location_v5
            DrillActivity = Efd.Tables!DrillActivity_v5
            DownholePoint = Efd.Tables!DownholePoint_v5
            Lithology = Efd.Tables!Lithology_v5
            Well = Efd.Tables!Well_v5
            WellConstruction = Efd.Tables!WellConstruction_v5
            WaterTable = Efd.Tables!WaterTable_v5
            GeologySamples = Efd.Tables!GeologySamples_v5
            WaterLevel = Efd.Tables!WaterLevel_v5
            ExtractionInjectionWells = Efd.Tables!ExtractionInjectionWells_v5
            SoilGas = Efd.Tables!SoilGas_v5
            FieldResults = Efd.Tables!FieldResults_v5
            ' Sample is declared as DataTable, so EddTable members need a cast, as at the relation
            ' lookups.
            Sample = Efd.Tables!Sample_v5
            TestResultQC = Efd.Tables!TestResultQC_v5
            Batch = Efd.Tables!Batch_v5
            TreatmentSystem = Efd.Tables!TreatmentSystem_v5
            TreatmentSysComponents = Efd.Tables!TreatmentSysComponents_v5
            TreatmentSysLocations = Efd.Tables!TreatmentSysLocations_v5
            Equipment = Efd.Tables!Equipment_v5
            EquipmentParameter = Efd.Tables!EquipmentParameter_v5
            EquipmentLocations = Efd.Tables!EquipmentLocations_v5
            TreatmentFlowVolume = Efd.Tables!TreatmentFlowVolume_v5
            TreatmentCost = Efd.Tables!TreatmentCost_v5
            CostUnitBreakdown = Efd.Tables!CostUnitBreakdown_v5
            BasicLoc = Efd.Tables!BasicLocations_v5
            BasicWaterLevel = Efd.Tables!BasicWater_Level_v5
            BasicChemistry = Efd.Tables!BasicChemistry_v5
            BasicGeology = Efd.Tables!BasicGeology_v5

            VI_Bldg_Address = Efd.Tables!VI_Bldg_Address_v5
            VI_Building_Inspection = Efd.Tables!VI_Building_Inspection_v5
            VI_Locations = Efd.Tables!VI_Locations_v5
            VI_Outdoor_Locations = Efd.Tables!VI_Outdoor_Locations_v5
            VI_Sample = Efd.Tables!VI_Samples_v5
            VI_TestResultsQC = Efd.Tables!VI_TestResultsQC_v5
            VI_Batches = Efd.Tables!VI_Batches_v5

            ''handlers
            AddHandler Subfacility.ColumnChanged, AddressOf Subfacility_ColumnChanged
            ' GridRefreshRowDeleted is subscribed to RowChanged as well as RowDeleted, so edits
            ' refresh the grid the same way deletions do. Subfacility and Location get it only on
            ' RowChanged, and only Well and WellConstruction also refresh when the table is
            ' cleared.
            AddHandler Subfacility.RowChanged, AddressOf GridRefreshRowDeleted
            AddHandler Location.ColumnChanged, AddressOf Location_ColumnChanged
            AddHandler Location.RowChanged, AddressOf GridRefreshRowDeleted
            AddHandler DrillActivity.ColumnChanged, AddressOf DrillActivity_ColumnChanged
            AddHandler DownholePoint.ColumnChanged, AddressOf DownholePoint_ColumnChanged
            AddHandler Lithology.ColumnChanged, AddressOf Lithology_ColumnChanged
            AddHandler Well.ColumnChanged, AddressOf Well_ColumnChanged
            AddHandler Well.RowDeleted, AddressOf GridRefreshRowDeleted
            AddHandler Well.RowChanged, AddressOf GridRefreshRowDeleted
            AddHandler Well.TableCleared, AddressOf GridRefreshTableCleared
            AddHandler WellConstruction.ColumnChanged, AddressOf WellConstruction_ColumnChanged
            AddHandler WellConstruction.RowDeleted, AddressOf GridRefreshRowDeleted
            AddHandler WellConstruction.RowChanged, AddressOf GridRefreshRowDeleted
            AddHandler WellConstruction.TableCleared, AddressOf GridRefreshTableCleared
            AddHandler GeologySamples.ColumnChanged, AddressOf GeologySamples_ColumnChanged
            AddHandler WaterTable.ColumnChanged, AddressOf WaterTable_ColumnChanged
            AddHandler WaterLevel.ColumnChanged, AddressOf WaterLevel_ColumnChanged
            AddHandler ExtractionInjectionWells.ColumnChanged, AddressOf ExtractionInjectionWells_ColumnChanged
            AddHandler SoilGas.ColumnChanged, AddressOf SoilGas_ColumnChanged
            AddHandler FieldResults.ColumnChanged, AddressOf FieldResults_ColumnChanged
            AddHandler Sample.ColumnChanged, AddressOf Sample_ColumnChanged
            AddHandler TestResultQC.ColumnChanged, AddressOf TestResultQC_ColumnChanged
            AddHandler Batch.ColumnChanged, AddressOf Batch_ColumnChanged
            ' Batch and VI_Batches are the only tables given a dedicated RowChanged handler next
            ' to their column handler. The other data tables react at column level only.
            AddHandler Batch.RowChanged, AddressOf Batch_RowChanged
            AddHandler TreatmentSystem.ColumnChanged, AddressOf TreatmentSystem_ColumnChanged
            AddHandler TreatmentSysComponents.ColumnChanged, AddressOf TreatmentSysComponents_ColumnChanged
            AddHandler TreatmentSysLocations.ColumnChanged, AddressOf TreatmentSysLocations_ColumnChanged
            AddHandler Equipment.ColumnChanged, AddressOf Equipment_ColumnChanged
            AddHandler EquipmentParameter.ColumnChanged, AddressOf EquipmentParameter_ColumnChanged
            AddHandler EquipmentLocations.ColumnChanged, AddressOf EquipmentLocations_ColumnChanged
            AddHandler TreatmentFlowVolume.ColumnChanged, AddressOf TreatmentFlowVolume_ColumnChanged
            AddHandler TreatmentCost.ColumnChanged, AddressOf TreatmentCost_ColumnChanged
            AddHandler CostUnitBreakdown.ColumnChanged, AddressOf CostUnitBreakdown_ColumnChanged
            AddHandler VI_Bldg_Address.ColumnChanged, AddressOf VI_Bldg_Address_ColumnChanged
            AddHandler VI_Building_Inspection.ColumnChanged, AddressOf VI_Building_Inspection_ColumnChanged
            AddHandler VI_Locations.ColumnChanged, AddressOf VI_Locations_ColumnChanged
            AddHandler VI_Outdoor_Locations.ColumnChanged, AddressOf VI_Outdoor_Locations_ColumnChanged
            AddHandler VI_Locations.RowDeleted, AddressOf GridRefreshRowDeleted
            AddHandler VI_Locations.RowChanged, AddressOf GridRefreshRowDeleted
            AddHandler VI_Outdoor_Locations.RowDeleted, AddressOf GridRefreshRowDeleted
            AddHandler VI_Outdoor_Locations.RowChanged, AddressOf GridRefreshRowDeleted
            AddHandler VI_Sample.ColumnChanged, AddressOf VI_Sample_ColumnChanged
            AddHandler VI_TestResultsQC.ColumnChanged, AddressOf VI_TestResultsQC_ColumnChanged
            AddHandler VI_Batches.ColumnChanged, AddressOf VI_Batch_ColumnChanged
            AddHandler VI_Batches.RowChanged, AddressOf VI_Batch_RowChanged
            AddHandler BasicLoc.ColumnChanged, AddressOf BasicLoc_ColumnChanged
            AddHandler BasicWaterLevel.ColumnChanged, AddressOf BasicWaterLevel_ColumnChanged
            AddHandler BasicChemistry.ColumnChanged, AddressOf BasicChemistry_ColumnChanged
            AddHandler BasicGeology.ColumnChanged, AddressOf BasicGeology_ColumnChanged

            ' Eight tables share one BeforeDataLoad/AfterDataLoad pair. BeforeDataLoad ignores
            ' which table raised the event, so isLoading is a single flag for all of them.
            AddHandler Subfacility.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler Subfacility.AfterDataLoad, AddressOf AfterDataLoad
            AddHandler Location.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler Location.AfterDataLoad, AddressOf AfterDataLoad
            AddHandler Lithology.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler Lithology.AfterDataLoad, AddressOf AfterDataLoad
            AddHandler Well.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler Well.AfterDataLoad, AddressOf AfterDataLoad
            AddHandler WellConstruction.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler WellConstruction.AfterDataLoad, AddressOf AfterDataLoad
            AddHandler Equipment.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler Equipment.AfterDataLoad, AddressOf AfterDataLoad
            AddHandler VI_Locations.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler VI_Locations.AfterDataLoad, AddressOf AfterDataLoad
            AddHandler BasicChemistry.BeforeDataLoad, AddressOf BeforeDataLoad
            AddHandler BasicChemistry.AfterDataLoad, AddressOf AfterDataLoad

            ' Sample rows get a second RowChanged subscriber here, and DataProvider rows run the
            ' same check on both change and deletion.
            AddHandler Sample.RowChanged, AddressOf ERR20
            AddHandler DataProvider.RowChanged, AddressOf DRP_CrossCheck
            AddHandler DataProvider.RowDeleted, AddressOf DRP_CrossCheck

            '~~> Relationships
            Sample_TestResultQC = CType(TestResultQC, EddTable).ParentRelations("FK_TestResultQC_Sample")
            VISample_VITestResultsQC = CType(VI_TestResultsQC, EddTable).ParentRelations("FK_VI_TestResultsQC_VI_Samples")

            ' Each relation is found by constraint name in the child table's ParentRelations.
            ' Well, WellConstruction and Subfacility are indexed directly, while the tables held
            ' as DataTable are cast to EddTable first, as noted above.
            Well_Location = Well.ParentRelations("FK_Location_Well")
            Well_WellConstruction = WellConstruction.ParentRelations("FK_Well_WellConstruction")
            WaterLevel_Equipment = CType(WaterLevel, EddTable).ParentRelations("FK_WaterLevel_Equipment")
            Sample_Location = CType(Sample, EddTable).ParentRelations("FK_Location_Sample")
            VISample_VILocation = CType(VI_Sample, EddTable).ParentRelations("FK_VI_Locations_VI_Samples")
            Subfacility_BldgAddress = Subfacility.ParentRelations("FK_Subfacility_VI_Bldg_Address")

            'DECODE LOOKUPS
            Connection = Efd.package.Connection

            ' dt_facility is reloaded only when a connection exists and uses site security. The
            ' table is cleared before Fill so that it ends up holding only the rows just queried.
            If Not Efd.package.Connection Is Nothing Then
                If Efd.package.Connection.SecurityMode = Connection.SecurityModes.siteSecurity Then
                    'Load lookup tables
                    If Efd.package.Tables.Contains("dt_facility") Then
                        Efd.package.Tables("dt_facility").Clear()
                        Dim sql As String = "Select * from dt_facility"
                        Efd.package.Connection.Fill(Efd.package, "dt_facility", New SafeSqlString(sql))
                    End If
                End If
            End If

            If Not Efd.package.Connection Is Nothing Then
                ' Rows whose remark reads "wqx" in any letter case are dropped from the sample
                ' type and matrix lookups, so those codes are not offered for selection. This only
                ' happens when a connection is present.
                If Efd.package.Tables.Contains("rt_sample_type") Then RemoveWqxReferences(Efd.package.Tables("rt_sample_type"), "remark", "wqx")
                If Efd.package.Tables.Contains("rt_matrix") Then RemoveWqxReferences(Efd.package.Tables("rt_matrix"), "remark", "wqx")
            End If

            'Get the accuracy unit and lc types uppercase.
            For Each incl As XmlSchemaInclude In Efd.Schema.Includes
                ' Only included schemas whose location contains "-enum", in any case, are scanned.
                ' Within them, only the accuracy_unit and well_loc_types simple types are read,
                ' and only their enumeration facets count.
                If incl.SchemaLocation.ToLower.Contains("-enum") Then
                    For Each item As XmlSchemaSimpleType In incl.Schema.Items
                        Select Case item.Name
                            Case "accuracy_unit"
                                For Each facet As XmlSchemaObject In CType(item.Content, XmlSchemaSimpleTypeRestriction).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        Dim value As String = CType(facet, XmlSchemaEnumerationFacet).Value
                                        Dim dashPos As Integer = value.IndexOf("-")
                                        ' An empty value, a value without a dash, and a value
                                        ' starting with a dash (dashPos 0) are all skipped. For a
                                        ' value such as "AB - text", dashPos is 3, so the key "AB
                                        ' - text" maps to the trimmed "AB".
                                        If value.Length = 0 OrElse dashPos < 1 Then Continue For
                                        accuracyUnits.Add(value, value.Substring(0, dashPos).Trim)
                                    End If
                                Next
                            Case "well_loc_types"
                                For Each facet As XmlSchemaObject In CType(item.Content, XmlSchemaSimpleTypeRestriction).Facets
                                    If facet.GetType.Name = "XmlSchemaEnumerationFacet" Then
                                        ' Location types are stored upper-cased and trimmed, so
                                        ' any value compared against this list has to be
                                        ' normalised the same way to match.
                                        err72LocTypes.Add(CType(facet, XmlSchemaEnumerationFacet).Value.ToUpperInvariant.Trim)
                                    End If
                                Next
                        End Select
                    Next
                End If
            Next

            'Remove out-of-state geological units from lithology lookups and restrict soil gas lithology to soil and bedrock

            If Not Efd.package.Connection Is Nothing Then
                'get geo units list
                Dim sql As String = "Select a.geo_unit_type, a.geologic_unit_code, g.geologic_unit_desc from at_geo_unit a inner join rt_geologic_unit g on a.geologic_unit_code = g.geologic_unit_code"
                ' The join adds each code's description from rt_geologic_unit, and the result is
                ' loaded into the package as the new table at_geo_unit_2. The two lookups below
                ' filter it by geo_unit_type, so each Lithology column offers only its own subset
                ' of codes and shows geologic_unit_desc. The table is then flagged as a lookup.
                Efd.package.Connection.Fill(Efd.package, "at_geo_unit_2", New SafeSqlString(sql))
                'assign subsets of geo units to appropriate fields
                CType(Lithology.Columns("REG_SCALE_STRTIGRPHY"), EddColumn).Lookup = New EddLookup("geologic_unit_code", "geo_unit_type='REG_SCALE_STRTIGRPHY'", "geologic_unit_desc", Efd.package.Tables("at_geo_unit_2"))
                CType(Lithology.Columns("USGS_GWSI_CODES"), EddColumn).Lookup = New EddLookup("geologic_unit_code", "geo_unit_type='USGS_GWSI_CODES'", "geologic_unit_desc", Efd.package.Tables("at_geo_unit_2"))
                'hide lookup table
                EarthSoft.EDP.EddProperties.IsLookup(Efd.package.Tables("at_geo_unit_2")) = True
                'get list of allowed soil gas lith
                sql = "select a.material_type_code, a.material_name, m.material_desc from at_material a inner join rt_material m on a.material_name = m.material_name"
                ' at_material_2 joins material types to their descriptions. The soil gas
                ' lithology_code column is then limited to names whose type is bedrock, mineral or
                ' soil, with material_desc shown.
                Efd.package.Connection.Fill(Efd.package, "at_material_2", New SafeSqlString(sql))
                'assign allowed soil gas lith subset to field
                CType(SoilGas.Columns("lithology_code"), EddColumn).Lookup = New EddLookup("material_name", "material_type_code IN ('USGS_BEDROCK_TYPE', 'MINERAL', 'USCS_SOIL_TYPE_CODE')", "material_desc", Efd.package.Tables("at_material_2"))
                'hide lookup table
                EarthSoft.EDP.EddProperties.IsLookup(Efd.package.Tables("at_material_2")) = True
            Else
                ' Without a connection, nothing is queried. The three lookups are rebound only if
                ' at_geo_unit_2 is already in the package, and the soil gas lookup is bound to
                ' at_material_2 under that same check.
                If Efd.package.Tables.Contains("at_geo_unit_2") Then
                    CType(Lithology.Columns("REG_SCALE_STRTIGRPHY"), EddColumn).Lookup = New EddLookup("geologic_unit_code", "geo_unit_type='REG_SCALE_STRTIGRPHY'", "geologic_unit_desc", Efd.package.Tables("at_geo_unit_2"))
                    CType(Lithology.Columns("USGS_GWSI_CODES"), EddColumn).Lookup = New EddLookup("geologic_unit_code", "geo_unit_type='USGS_GWSI_CODES'", "geologic_unit_desc", Efd.package.Tables("at_geo_unit_2"))
                    CType(SoilGas.Columns("lithology_code"), EddColumn).Lookup = New EddLookup("material_name", "material_type_code IN ('USGS_BEDROCK_TYPE', 'MINERAL', 'USCS_SOIL_TYPE_CODE')", "material_desc", Efd.package.Tables("at_material_2"))
                End If
            End If
        Catch ex As Exception
            ' The message and the exception go to the log, and the method returns normally without
            ' rethrowing.
            Log.Error("Error setting data handlers.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Stamps the table with a CreateOrder extended property and advances pos only if the table
    ''' exists, so absent tables leave no gaps in the order. For example, pos 3 on a present table
    ''' stores 3 and leaves pos at 4, while a missing table leaves pos at 3. Calling it twice for
    ''' the same table throws, because ExtendedProperties.Add rejects a key that already exists.
    ''' </summary>
    Private Sub MoveToPos(tableName As String, ByRef pos As Integer)
        If _formatDefinition.Tables.Contains(tableName) Then
            _formatDefinition.Tables(tableName).ExtendedProperties.Add("CreateOrder", pos)
            pos += 1
        End If
    End Sub

    Private Sub RemoveWqxReferences(table As DataTable, columnName As String, wqxValue As String)
        ' The loop runs from the last row to the first, so removing row i does not shift any row
        ' still to be visited. With five rows, removing row 3 moves row 4 down, and the loop goes
        ' on to row 2. The comparison lowercases only the cell, so wqxValue must be passed in
        ' lower case to match anything.
        For i As Integer = table.Rows.Count - 1 To 0 Step -1
            If table.Rows(i)(columnName).ToString.ToLower = wqxValue Then table.Rows.Remove(table.Rows(i))
        Next
    End Sub

    ''' <summary>
    ''' Only sets the shared flag; the table argument is not used, so it makes no difference which
    ''' subscribed table starts loading.
    ''' </summary>
    Private Sub BeforeDataLoad(table As EddTable)
        isLoading = True
    End Sub

End Class
