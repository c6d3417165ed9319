-- Example SQLite facility database (facility_id 1) holding the tables the ZALVALIO handler reads.
CREATE TABLE dt_facility (facility_id INTEGER PRIMARY KEY);
INSERT INTO dt_facility VALUES (1), (2);

CREATE TABLE dt_location (facility_id INTEGER, sys_loc_code TEXT, PRIMARY KEY (facility_id, sys_loc_code));
INSERT INTO dt_location VALUES (1, 'MW-01'), (1, 'MW-02'), (1, 'MW-03'), (1, 'SB-01'), (1, 'SB-02'), (1, 'SS-01');

CREATE TABLE dt_subfacility (facility_id INTEGER, subfacility_code TEXT, subfacility_type TEXT, sys_loc_code TEXT, PRIMARY KEY (facility_id, subfacility_code));
INSERT INTO dt_subfacility VALUES (1, 'BLDG-100', 'BUILDING', 'SS-01'), (1, 'AOC-1', 'AOC', 'SB-01');

CREATE TABLE dt_building (facility_id INTEGER, subfacility_code TEXT, PRIMARY KEY (facility_id, subfacility_code));
INSERT INTO dt_building VALUES (1, 'BLDG-100');

CREATE TABLE dt_equipment (facility_id INTEGER, equipment_code TEXT, PRIMARY KEY (facility_id, equipment_code));
INSERT INTO dt_equipment VALUES (1, 'TRANS-01'), (1, 'PUMP-01');

CREATE TABLE dt_task (facility_id INTEGER, task_code TEXT, PRIMARY KEY (facility_id, task_code));
INSERT INTO dt_task VALUES (1, 'RI-2023'), (1, 'GWM-2024Q1');

CREATE TABLE dt_treatment (facility_id INTEGER, treatment_code TEXT, euid INTEGER, PRIMARY KEY (facility_id, treatment_code));
INSERT INTO dt_treatment VALUES (1, 'SVE-1', 101), (1, 'PT-1', 102);

CREATE TABLE dt_cost (facility_id INTEGER, cost_id INTEGER, object_euid INTEGER, cost_type TEXT, start_date TEXT, PRIMARY KEY (facility_id, cost_id));
INSERT INTO dt_cost VALUES (1, 11, 101, 'CAPITAL', '2023-06-01'), (1, 12, 101, 'O&M', '2024-01-01'), (1, 13, 102, 'O&M', '2024-01-01');

CREATE TABLE rt_sample_type (sample_type_code TEXT PRIMARY KEY, sample_type_class TEXT, needs_parent_sample TEXT, remark TEXT);
INSERT INTO rt_sample_type VALUES
 ('N', 'NF', 'N', NULL), ('FD', 'FQ', 'Y', NULL), ('TB', 'FQ', 'N', NULL), ('EB', 'FQ', 'N', NULL), ('FB', 'FQ', 'N', NULL),
 ('MS', 'LQ', 'Y', NULL), ('MSD', 'LQ', 'Y', NULL), ('LB', 'LQ', 'N', NULL), ('QCX', 'FQ', 'N', 'WQX');

CREATE TABLE rt_matrix (matrix_code TEXT PRIMARY KEY, matrix_class TEXT, remark TEXT);
INSERT INTO rt_matrix VALUES
 ('WG', 'FIELD', NULL), ('WS', 'FIELD', NULL), ('SO', 'FIELD', NULL), ('SS', 'FIELD', NULL), ('SE', 'FIELD', NULL),
 ('AI', 'FIELD', NULL), ('AO', 'FIELD', NULL), ('GS', 'FIELD', NULL), ('WQ', 'LAB', NULL), ('SQ', NULL, NULL), ('WX', 'FIELD', 'WQX');

CREATE TABLE rt_county (county_code TEXT, state_code TEXT);
INSERT INTO rt_county VALUES
 ('001', 'NY'), ('029', 'NY'), ('047', 'NY'), ('055', 'NY'), ('059', 'NY'), ('061', 'NY'), ('067', 'NY'), ('081', 'NY'),
 ('103', 'NY'), ('119', 'NY'), ('001', 'NJ'), ('003', 'NJ');

CREATE TABLE rt_analyte (cas_rn TEXT PRIMARY KEY, chemical_name TEXT);
INSERT INTO rt_analyte VALUES
 ('71-43-2', 'Benzene'), ('108-88-3', 'Toluene'), ('100-41-4', 'Ethylbenzene'), ('1330-20-7', 'Xylenes, Total'),
 ('79-01-6', 'Trichloroethene'), ('127-18-4', 'Tetrachloroethene'), ('156-59-2', 'cis-1,2-Dichloroethene'), ('75-01-4', 'Vinyl chloride');

CREATE TABLE rt_unit_conversion_factor (reported_unit TEXT, target_unit TEXT);
INSERT INTO rt_unit_conversion_factor VALUES
 ('ug/l', 'mg/l'), ('mg/l', 'ug/l'), ('ug/kg', 'mg/kg'), ('mg/kg', 'ug/kg'), ('ng/l', 'ug/l');

CREATE TABLE rt_remap_detail (remap_code TEXT, external_field TEXT, external_value TEXT, internal_value TEXT);
INSERT INTO rt_remap_detail VALUES
 ('ZALVALIO_Lithology', 'MAJOR_DIVISION', 'sand|silty sand|sand with gravel', 'SANDS'),
 ('ZALVALIO_Lithology', 'MAJOR_DIVISION', 'silt|clay|silty clay', 'SILTS & CLAYS'),
 ('ZALVALIO_Lithology', 'MAJOR_DIVISION', 'gravel|sandy gravel', 'GRAVELS'),
 ('ZALVALIO_Lithology', 'MAJOR_DIVISION', 'fill', 'FILL'),
 ('ZALVALIO_Lithology', 'MAJOR_DIVISION', 'shale|dolostone', 'BEDROCK'),
 ('ZALVALIO_Lithology', 'USGS_GWSI_CODES', 'sand|gravel|sandy gravel', '112OTSH'),
 ('ZALVALIO_Lithology', 'USGS_GWSI_CODES', 'silt|clay', '112TILL'),
 ('ZALVALIO_Lithology', 'HIGH_LEVEL_STRATUM', 'sand|silty sand|silt|clay|silty clay|gravel|sandy gravel|fill', 'UNCONSOLIDATED'),
 ('ZALVALIO_Lithology', 'HIGH_LEVEL_STRATUM', 'shale|dolostone', 'BEDROCK'),
 ('ZALVALIO_Lithology', 'REG_SCALE_STRTIGRPHY', 'sand|gravel', 'QGO'),
 ('ZALVALIO_Lithology', 'REG_SCALE_STRTIGRPHY', 'dolostone', 'SLK'),
 ('ZALVALIO_Lithology', 'HYDROGEOLOGIC_UNIT', 'sand|gravel', 'UPPER AQUIFER'),
 ('OTHER_Lithology', 'MAJOR_DIVISION', 'sand', 'SAND');

CREATE TABLE rt_geologic_unit (geologic_unit_code TEXT PRIMARY KEY, geologic_unit_desc TEXT);
INSERT INTO rt_geologic_unit VALUES
 ('QGO', 'Glacial outwash'), ('QGT', 'Glacial till'), ('SLK', 'Lockport Group'),
 ('112OTSH', 'Outwash'), ('112TILL', 'Till'), ('361LCKP', 'Lockport Dolomite');

CREATE TABLE at_geo_unit (geo_unit_type TEXT, geologic_unit_code TEXT);
INSERT INTO at_geo_unit VALUES
 ('REG_SCALE_STRTIGRPHY', 'QGO'), ('REG_SCALE_STRTIGRPHY', 'QGT'), ('REG_SCALE_STRTIGRPHY', 'SLK'),
 ('USGS_GWSI_CODES', '112OTSH'), ('USGS_GWSI_CODES', '112TILL'), ('USGS_GWSI_CODES', '361LCKP');

CREATE TABLE rt_material (material_name TEXT PRIMARY KEY, material_desc TEXT);
INSERT INTO rt_material VALUES
 ('SHALE', 'Shale'), ('DOLOSTONE', 'Dolostone'), ('QUARTZ', 'Quartz'), ('CALCITE', 'Calcite'),
 ('SW', 'Well-graded sand'), ('ML', 'Silt'), ('CL', 'Lean clay'), ('GP', 'Poorly graded gravel'), ('PVC', 'Polyvinyl chloride');

CREATE TABLE at_material (material_type_code TEXT, material_name TEXT);
INSERT INTO at_material VALUES
 ('USGS_BEDROCK_TYPE', 'SHALE'), ('USGS_BEDROCK_TYPE', 'DOLOSTONE'), ('MINERAL', 'QUARTZ'), ('MINERAL', 'CALCITE'),
 ('USCS_SOIL_TYPE_CODE', 'SW'), ('USCS_SOIL_TYPE_CODE', 'ML'), ('USCS_SOIL_TYPE_CODE', 'CL'), ('USCS_SOIL_TYPE_CODE', 'GP'),
 ('WELL_MATERIAL', 'PVC');

CREATE TABLE rt_company (company_code TEXT PRIMARY KEY, company_type TEXT);
INSERT INTO rt_company VALUES
 ('EMPIRE-ENV', 'CONSULTANT'), ('HUDSON-LAB', 'LABORATORY'), ('ADK-DRILL', 'SUBCONTRACTOR'), ('NOTYPE-CO', NULL);

CREATE TABLE st_group_type (group_type TEXT PRIMARY KEY);
INSERT INTO st_group_type VALUES ('location_group'), ('sample_group');

CREATE TABLE st_id_reservation (id_name TEXT, facility_id INTEGER, next_id INTEGER, PRIMARY KEY (id_name, facility_id));
INSERT INTO st_id_reservation VALUES ('euid', 1, 1000), ('cost_id', 1, 1000);
