Imports EarthSoft.Common
Imports EarthSoft.EDP

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    ''' <summary>
    ''' Returns the text shown for each rule violation found during import. The returned message,
    ''' not the code's name, states the rule users see, and many names describe something other than
    ''' their text, so find a code by its message before editing it. Only wording is set here:
    ''' changing a message does not change which records get flagged.
    ''' </summary>
    Public Overrides Function ErrorMessage(ByVal err As EddErrors) As String
        ' Select Case runs only the first matching Case, so a code listed twice would leave its
        ' later text unreachable. Each code appears once here.
        Select Case err
            ' The text is symmetric, so it does not say which of the two fields was blank. A row
            ' with a value and no unit, or a unit and no value, gets the same message.
            Case EddErrors.ERR_MINIMUM_VALUE
                Return "If result_value or result_unit is populated then the other is required."
            Case EddErrors.ERR_MAXIMUM_VALUE
                ' This is the converse of ERR_MISSING_RELATED_LIMIT. Here a populated limit
                ' requires the unit; there the unit requires a limit.
                Return "If method_detection_limit, reporting_detection_limit, or quantitation_limit is populated then detection_limit_unit is required."
            ' "Cannot precede" leaves equal dates acceptable by this wording. A measurement taken
            ' one day before its calibration breaks the stated rule, and a measurement on the same
            ' day does not.
            Case EddErrors.ERR_MUST_BE_MANDATORY
                Return "Measurement_date cannot precede calibration_date."
            ' The section name TestResultQC_v5 sits inside this literal. Renaming that section
            ' means editing this string by hand.
            Case EddErrors.ERR_NO_MATCHING_FIELD
                Return "There must be at least one entry in TestResultQC_v5 with the same sys_sample_code as this sample."
            ' Same text as ERR_TIC_REPORTING_DETECTION_LIMIT apart from one comma. Edit both
            ' together so the two codes keep describing the same rule.
            Case EddErrors.ERR_MATCHING_DATA_NOT_SAME
                Return "If detect_flag='N' and result_type_code='SC', 'TRG' or 'TIC', then reporting_detection_limit is required."
            ' This states the C-qualifier exception without the 1-208 range.
            ' ERR_DETECT_FLAG_SHOULD_BE_FALSE and ERR_NO_MATCHING_SAMPLE_TYPE_CODES include the
            ' range, so rewording one of these three leaves the others as they are.
            Case EddErrors.ERR_MATCHING_DATA_IN_MULTIPLE
                Return "If detect_flag='Y' then result_value is required unless lab_qualifiers = C followed by a number."
            ' No field is named in this text. The user learns which column is meant only from
            ' where the error is reported.
            Case EddErrors.ERR_MISMATCHING_RESULT_VALUE
                Return "Cannot be less than the original concentration."
            ' The N/FD pair also appears in ERR_INCOMPLETE_CONTENT and
            ' ERR_SAMPLE_MATRIX_AND_TYPE_CODES_ALERT. Changing the sample types here does not
            ' change those strings.
            Case EddErrors.ERR_NO_MATCHING_SYS_SAMP_CODE
                Return "Sys_loc_code is required where sample_type_code='N' or 'FD'."
            ' This is the generic date message. ERR_PREP_DATE_NOT_VALID and ERR_ANL_DATE_NOT_VALID
            ' name their own date fields against sample_date.
            Case EddErrors.ERR_BEFORE_DATE
                Return "Date cannot precede sample_date."
            ' ERR_DEPENDS_ON_FIELD states the 'N' side. Read together, parent_sample_code is
            ' filled exactly when rt_sample_type.needs_parent_sample is 'Y'.
            Case EddErrors.ERR_MATCHING_SAMPLE_TYPE_CODES
                Return "Parent_sample_code is required where rt_sample_type.needs_parent_sample='Y'"
            ' Only the value 'FI' exempts a row. Any other analysis_location, blank included by
            ' this wording, calls for all five lab fields.
            Case EddErrors.ERR_MISSING_REQUIRED_SAMPLE_FIELD
                Return "If analysis_location does not equal 'FI', then lab_name_code, qc_level, lab_sample_id, lab_matrix_code, and dilution_factor are required."
            Case EddErrors.ERR_MISMATCHED_STATE_CNTY_ID_CODE
                Return "County code does not belong to the selected state code."
            ' The same four radiological fields are listed in ERR_DUPLICATE_AND_PARENT_CODE_DF.
            ' The two lists are separate literals, so keep them matching.
            Case EddErrors.ERR_NEGATIVE_OTHER_RADIOLOGICAL
                Return "Reporting_detection_limit cannot be negative unless one of the radiological fields (minimum_detectable_conc, counting_error, uncertainty, critical_value) is populated."
            ' Both this and ERR_MISMATCHING_SURF_ELEV name the state in their text. A change of
            ' region means editing both strings.
            Case EddErrors.ERR_BAD_NY_LOCATION
                Return "Coordinates must be within bounds of the State of New York."
            Case EddErrors.ERR_MISMATCHING_SURF_ELEV
                Return "Surface elevation should be within the min and max topography elevation range for the State of New York."
            ' ERR_MUST_BE_ONE_OF states the converse. Together they say tic_retention_time is
            ' populated exactly when result_type_code is 'TIC'.
            Case EddErrors.ERR_REQD_FIELD_MISSING
                Return "If result_type_code='TIC', then tic_retention_time is required."
            ' By this wording, either coordinate being blank is enough to call for a remark; both
            ' do not have to be blank.
            Case EddErrors.ERR_FIELD_COMMENT_REQUIRED
                Return "If Longitude or Latitude field is blank, then remark is required."
            ' ERR_UNIT_MISSING_IN_DB states a narrower piece of this rule: only
            ' elev_accuracy_value needing elev_accuracy_unit.
            Case EddErrors.ERR_INCOMPLETE_COORD_REF_SYS_INFO
                Return "If surf_elev is populated, then elev_collect_method_code, elev_accuracy_value, elev_accuracy_unit and elev_datum_code are required."
            Case EddErrors.ERR_INCOMPLETE_CONTENT
                Return "If sample_matrix_code='SO', 'SE', or 'WG' and sample_type_code='N' or 'FD', then start_depth, end_depth and depth_unit are required."
            ' This pairs with ERR_MUST_BE_POSITIVE_VALUE. 'N' needs an empty result_value, and 'Y'
            ' needs one above zero. For example, a result_value of 0 with 'Y' falls under "equal
            ' to or less than zero".
            Case EddErrors.ERR_VALUE_MISSING_FOR_DETECT_FLAG
                Return "If detect_flag='N', then result_value must be blank."
            ' The first sentence quotes 'Yes' with straight quotes and the second with typographic
            ' ones. A text search for reportable_result='Yes' finds only the first. Example: two
            ' rows sharing sys_sample_code, lab_anl_method_name, fraction and cas_rn, both marked
            ' Yes, break the rule. Marking the earlier run No and the reanalysis Yes satisfies it.
            Case EddErrors.ERR_INCOMPLETE_GROUP
                Return "Samples with more than one result with the same cas_rn cannot have more than one reportable_result = 'Yes'.  Test/results with the same combination of sys_sample_code, lab_anl_method_name, fraction, and cas_rn cannot both have reportable_result=’Yes’. When a sample is reanalyzed for a certain chemical by the same analytical method, the final result is reportable but the previous results are not."
            ' This states a one-way rule for inner and outer diameter.
            ' ERR_BOTH_DIMENSION_AND_UNIT_REQUIRED states a two-way rule for the single diameter
            ' field.
            Case EddErrors.ERR_MISSING_DIMENSION_UNIT
                Return "If inner_diameter or outer_diameter is populated then diameter_unit is required."
            ' These seven fields are repeated in ERR_UNEXPECTED_PLACEHOLDER_VALUE_4, which adds
            ' depth_unit. Under 'NM' all of them are blank; otherwise any populated one needs
            ' depth_unit. Keep both lists the same.
            Case EddErrors.ERR_REQD_UNIT_MISSING_IN_DB
                Return "If water_level_depth, water_level_elev, corrected_depth, corrected_elev, measured_depth_of_well, lnapl_depth, or dnapl_depth is populated, then depth_unit is required."
            ' This is a third version of the depth rule. It has no sample_type_code condition and
            ' does not mention depth_unit, unlike ERR_INCOMPLETE_CONTENT.
            Case EddErrors.ERR_MISSING_DEPTHS
                Return "If sample_matrix_code='WG','SO', 'SE', or 'SS', then start and end depth are required."
            Case EddErrors.ERR_MISSING_MEASURE_METHOD
                Return "If depth_of_well is populated, then depth_unit and depth_measure_method are required."
            Case EddErrors.ERR_BAD_LOCATION_CODE
                Return "Sys_loc_code must exist in the VI_Locations section or in the database."
            ' ERR_BAD_BUILDING_REF_BY_SUBFACILITY_CODE adds the other side. A building code must
            ' be known, and it must not also be a subfacility code.
            Case EddErrors.ERR_BAD_BUILDING_CODE
                Return "Building_code must exist in the VI_Bldg_Address section or must already exist in the database for this facility."
            ' The embedded example shows the unique code formed by joining two values with an
            ' underscore. It is part of the literal, so users see it verbatim.
            Case EddErrors.ERR_MISMATCHING_SAMPLE_CODES
                Return "Sys_sample_code must be unique and cannot equal sys_loc_code.  Unique sys_sample_code example: MW-01_20110127 (sys_sample_code + sample_date).  See ZALVALIO EDD Manual for additional examples."
            ' Two bounds share one message. Prep on the sample date fits "cannot precede", but
            ' prep on the analysis date fails "must be before".
            Case EddErrors.ERR_PREP_DATE_NOT_VALID
                Return "Prep_date cannot precede sample_date and must be before analysis_date."
            Case EddErrors.ERR_MUST_BE_POSITIVE_VALUE
                Return "If detect_flag='Y', then result_value cannot be equal to or less than zero."
            ' ERR_VALIDATION_SHOULD_NOT_EXIST is the companion for validator_qualifiers. An
            ' unvalidated row leaves both validation_level and validator_qualifiers empty.
            Case EddErrors.ERR_BAD_VALIDATION_LEVEL
                Return "If validated_yn='N', then validation_level must be blank."
            ' The year bounds exist only as wording. Editing them here changes what users read,
            ' not the range that is tested.
            Case EddErrors.ERR_INVALID_DATE_YEAR
                Return "Date year should be greater than 1/1/1900 and less than 12/31/2100."
            ' This rule covers blank sample types TB, EB and FB. Adding a matrix code to the
            ' forbidden list means editing this literal.
            Case EddErrors.ERR_BAD_SAMPLE_MATRIX_CODE
                Return "If sample_type_code = TB, EB, or FB, then sample_matrix_code cannot be WG, WP, WS, SE or SO."
            Case EddErrors.ERR_MISSING_RELATED_LIMIT
                Return "If detection_limit_unit is populated, then reporting_detection_limit, method_detection_limit, or quantitation_limit is required."
            ' Combined with ERR_PREP_DATE_NOT_VALID, the wording implies sample_date ≤ prep_date <
            ' analysis_date. An analysis on the sample day is allowed by this text.
            Case EddErrors.ERR_ANL_DATE_NOT_VALID
                Return "Analysis date cannot precede sample date."
            ' The rule applies only when both values are present. A blank parent_sample_code never
            ' fits this message.
            Case EddErrors.ERR_SYS_SAMP_CODE_PARENT_SAMP_CODE_MATCH
                Return "If sys_sample_code and parent_sample_code are both populated, then they cannot be the same value."
            ' Same rule as ERR_SAMP_METHOD_REQD, which differs only in quoting FIELD. Keep the two
            ' in step.
            Case EddErrors.ERR_SAMPLE_METHOD_MISSING
                Return "If sample_source = 'FIELD', then sample_method is required."
            ' The wording names the pair 0, 0. Zero in only one coordinate is not what this
            ' message describes.
            Case EddErrors.ERR_NO_0_0_COORDINATES
                Return "Locations with 0, 0 coordinates are not allowed."
            Case EddErrors.ERR_DATUM_VALUE_UNIT_NOT_VALID
                Return "If datum_value is populated, then datum_unit Is required."
            Case EddErrors.ERR_BAD_DUPLICATE_LOCATION_CODE
                Return "Sys_loc_code must exist in the parent table or already exist in the database for this facility."
            Case EddErrors.ERR_DETECT_FLAG_SHOULD_BE_FALSE
                Return "If detect_flag='Y' and lab_qualifiers = C followed by a number from 1-208, then result_value must be left blank."
            ' This is the non-detect side. ERR_DUPLICATE_AND_PARENT_CODE_DF states the detected
            ' side, where 'U' is refused except for radiation data.
            Case EddErrors.ERR_DETECT_FLAG_SHOULD_BE_TRUE
                Return "Non-detect results must contain a 'U' or 'R' in the interpreted_qualifier field unless reported for a flashpoint or coliform result."
            Case EddErrors.ERR_NO_MATCHING_SAMPLE_TYPE_CODES
                ' The 1-208 range and the last-qualifier rule exist only as wording here. Matching
                ' them to the check that raises this code happens outside this method.
                Return "If detect_flag='Y', then result_value is required unless lab_qualifiers = C followed by a number from 1-208.  The co-eluting congener qualifier in the lab_qualifier column must be last qualifier listed."
            Case EddErrors.ERR_DUPLICATE_AND_PARENT_CODE_DF
                Return "Detected results cannot contain a 'U' Interpreted Qualifier, unless reporting Radiation data.  For Radiation data, one of the following fields must be populated: minimum_detectable_conc; counting_error; uncertainty; or critical_value."
            Case EddErrors.ERR_VALIDATION_SHOULD_NOT_EXIST
                Return "If validated_yn is 'N', validator_qualifiers field cannot be populated."
            ' MW, EXWELL, RW and IW also appear in ERR_MISSING_DEPTH_FIELDS' longer list. A well
            ' type added to one list is not added to the other.
            Case EddErrors.ERR_REF_CARD_ENTRY_NOT_EXIST_FOR_WELL_LOC_TYPE
                Return "If the loc_type is EXWELL, IW, MW, or RW, then a record with the same sys_loc_code must exist in the Well and WellConstruction sections."
            ' This is one of several validated_yn='Y' qualifier rules, together with
            ' ERR_DEPENDENT_FIELD_MISSING, ERR_DEPENDENT_FIELD_BLANK, ERR_DEPENDENT_FIELDS,
            ' ERR_VAL_QUAL_MATCH_IQ and ERR_LQ_IQ_MATCH_VQ. ERR_VAL_QUAL_MATCH_IQ is the broader
            ' form, because it drops the lab-qualifier condition.
            Case EddErrors.ERR_VAL_QUALS_SHOULD_MATCH
                Return "If validated_yn = 'Y' and the Laboratory and Validator Qualifiers are both populated, then the Interpreted Qualifier must be the same value as the Validator Qualifier."
            Case EddErrors.ERR_MISSING_DEPTH_FIELDS
                Return "Total_depth is required when loc_type = 'MW', 'EXWELL', 'RW', 'SVE', 'BORING/WELL', 'IW', 'OB', 'SVM', 'DIRPUSH', 'SOILBORE', 'SVP', 'WSWELL', 'BEDROCK', 'GP', 'SB', 'SED', 'PZ'."
            Case EddErrors.ERR_MISSING_DATA_PROVIDER_FIELD
                Return "A valid Data Provider must be entered."
            Case EddErrors.ERR_DATA_CONTAINS_SPECIAL_CHARACTERS
                ' Inside a VB string literal, "" produces one double quote, so users see a single
                ' " between > and ' in the list.
                Return "Value cannot contain any of the following special characters: $ @ & # % ! = + * < > "" ' | / \ ? [ ]"
            Case EddErrors.ERR_UNIT_MISSING_IN_DB
                Return "If elev_accuracy_value is populated, then elev_accuracy_unit is required."
            ' Together with the next case, VI location types belong only in VI_Locations and never
            ' also in the Location section.
            Case EddErrors.ERR_SHOULD_BE_VI_LOC_IN_LOC
                Return "Sample locations with a VI sample location type should be reported in the VI_Locations EDD section."
            Case EddErrors.ERR_SHOULD_NOT_BE_VI_LOC_IN_VI_LOC
                Return "VI Sample locations should not also be reported in the Location EDD section."
            ' Only 'ACTIVE' calls for top_casing_elev. ERR_MISSING_OR_UNEXPECTED_ABANDONMENT_DATE
            ' covers the Abandoned and Decommissioned statuses.
            Case EddErrors.ERR_MISSING_TOP_CASING_ELEV
                Return "If well_status='ACTIVE', then top_casing_elev is required."
            Case EddErrors.ERR_BOTH_DIMENSION_AND_UNIT_REQUIRED
                Return "If diameter or diameter_unit is populated, then the other field is required."
            ' Like the sump, subsample and final_volume messages, this is a two-way pair: either
            ' field being filled alone fits the text.
            Case EddErrors.ERR_MISSING_UNIT_OR_HEIGHT
                Return "If stickup_height or stickup_unit is populated, then the other field is required."
            Case EddErrors.ERR_MISSING_LENGTH_OR_UNIT
                Return "If sump_length or sump_unit is populated, then the other field is required."
            Case EddErrors.ERR_INVALID_MATRIX_TYPE
                Return "If sample_type_code = 'N', then sample_matrix_code must have a value for which rt_matrix.matrix_class is equal to FIELD.  Refer to rt_matrix reference value table in EDP."
            Case EddErrors.ERR_INVALID_SVI_TABLE
                Return "If matrix code = 'AO', 'AI', or 'AS', then SVI data should be entered in the corresponding Vapor Intrusion section."
            ' This pairs with ERR_EXPECTED_LAB_SAMPLE. FIELD maps to type classes 'FQ' or 'NF',
            ' and LAB maps to 'LQ'.
            Case EddErrors.ERR_EXPECTED_FIELD_SAMPLE
                Return "If sample_source = 'FIELD', then sample_type_code must have a value for which rt_sample_type.type_class is equal to 'FQ' or 'NF'.  Refer to rt_sample_type reference value table in EDP."
            Case EddErrors.ERR_EXPECTED_LAB_SAMPLE
                Return "If sample_source = 'LAB', then sample_type_code must have a value for which rt_sample_type.type_class is equal to 'LQ'.  Refer to rt_sample_type table in EDP."
            Case EddErrors.ERR_DEPENDS_ON_FIELD
                Return "If sample_type_code is populated and rt_sample_type.needs_parent_sample = 'N', then parent_sample_code must be blank. Refer to rt_sample_type reference value table in EDP."
            ' MS and MSD are the only sample types in these classes that may keep a sys_loc_code.
            Case EddErrors.ERR_MUST_BE_BLANK
                Return "If rt_sample_type.sample_type_class = 'LQ' or 'FQ' and sample_type_code is not 'MS' or 'MSD', then sys_loc_code must be blank."
            ' Both leachate fields are named. Filling only one of them still fits this message.
            Case EddErrors.ERR_DEPENDENT_MISSING
                Return "If fraction = 'TCLP', then leachate_method and leachate_date are required."
            Case EddErrors.ERR_REQD_UNIT_PRESENT_IN_DB
                Return "If subsample_amount or subsample_amount_unit is populated, then the other field is required."
            Case EddErrors.ERR_MUST_BE_IN_LIST
                Return "If final_volume or final_volume_unit is populated, then the other field is required."
            Case EddErrors.ERR_MUST_BE_ONE_OF
                Return "If tic_retention_time is populated, then result_type_code must be 'TIC'."
            Case EddErrors.ERR_DEPENDENT_FIELD_MISSING
                Return "If validated_yn is 'Y' and the interpreted_qualifiers and lab_qualifiers fields are blank, then validator_qualifiers must be blank."
            Case EddErrors.ERR_DEPENDENT_FIELD_BLANK
                Return "If validated_yn is 'Y' and the Interpreted Qualifier is populated, the Validator Qualifier or the Laboratory Qualifier or both must be populated."
            Case EddErrors.ERR_DEPENDENT_FIELDS
                Return "If validated_yn is 'Y', Laboratory Qualifier is blank, and Validator Qualifier is populated, the Interpreted Qualifier must also be populated."
            Case EddErrors.ERR_DEPTH_MUST_EXIST
                Return "If foundation_depth or foundation_depth_unit is populated, then the other field is required."
            Case EddErrors.ERR_DEPTH_UNIT_MUST_EXIST
                Return "If foundation_wall_thickness or foundation_floor_thickness is populated, then foundation_thickness_unit is required."
            ' This is an all-or-nothing group of four. Filling any one of them calls for the other
            ' three.
            Case EddErrors.ERR_BOTH_ALT_AND_COORD_DEFINITION_REQUIRED
                Return "If alt_x_coord, alt_y_coord, alt_identifier, or alt_coord_type_code is populated, then the other fields are required."
            Case EddErrors.ERR_MUST_EXIST_IN_CHILD_TABLE
                Return "If loc_type = 'OUTDOOR', then an entry for the location must be present in VI_Outdoor_Locations with all required fields populated."
            ' No field is named here. The value refers to the loc_type rule in
            ' ERR_MUST_EXIST_IN_CHILD_TABLE.
            Case EddErrors.ERR_MUST_BE_OUTDOOR
                Return "'OUTDOOR' is the only allowed value."
            ' This chains with the next case. An 'AO' sample needs sample_duration, and that in
            ' turn needs sample_duration_unit, so both must be filled.
            Case EddErrors.ERR_MISSING_EXPECTED
                Return "If sample_matrix_code = 'AS', 'AO', 'AI', or 'AT', then sample_duration is required."
            Case EddErrors.ERR_MISSING_EXPECTED_UNIT
                Return "If sample_duration is populated, then sample_duration_unit is required."
            Case EddErrors.ERR_MISSING_AIR_SEAL_ADEQUATE_INFO
                Return "If tracer_test_conducted_yn = 'Y', then seal_adequate_yn is required."
            Case EddErrors.ERR_MISSING_PID_UNIT
                Return "If purge_pid is populated, then purge_pid_unit is required."
            Case EddErrors.ERR_MISSING_VAC_GAUGE_UNITS
                Return "If vac_gauge_initial or vac_gauge_final is populated, then vac_gauge_unit is required."
            Case EddErrors.ERR_SAMP_METHOD_REQD
                Return "If sample_source = FIELD, then sample_method is required."
            ' This and the next case are converse under validated_yn='N' with a blank validator
            ' qualifier. Lab and interpreted qualifiers are both filled or both blank. Example:
            ' lab 'J' with a blank interpreted qualifier fits the next message.
            Case EddErrors.ERR_BLANK_VALIDATION_LAB_QUAL_MATCH
                Return "If validated_yn is 'N', the Validator Qualifier is blank, and the Interpreted Qualifier is populated, then the Lab Qualifier must be populated."
            Case EddErrors.ERR_BLANK_VALIDATION_MATCH_IQ
                Return "If validated_yn='N', the Validator Qualifier is blank, and the Lab Qualifier is populated, then the Intepreted Qualifier must be populated."
            Case EddErrors.ERR_VAL_QUAL_MATCH_IQ
                Return "If validated_yn='Y' and the Validator Qualifier is populated, the Interpreted Qualifier must equal the Validator Qualifier."
            Case EddErrors.ERR_DRY_INDICATOR_AND_WATER_LEVEL_DEPTH_MISMATCH
                Return "If dry_indicator_yn='N' or is blank, then water_level_depth is required."
            ' Same text as ERR_UNEXPECTED_PLACEHOLDER_VALUE_2 in the VI group. Change both if the
            ' wording changes.
            Case EddErrors.ERR_MEASURE_DATE_ENDS_BEFORE_STARTS
                Return "End_measure_date cannot be before start_measure_date."
            Case EddErrors.ERR_SUBFACILITY_MUST_EXIST_IN_CHILD_TABLE
                Return "Value in subfacility_code must exist as a complete entry in the Subfacility_v5 section of this EDD or in the database for this facility."
            Case EddErrors.ERR_TIC_REPORTING_DETECTION_LIMIT
                Return "If detect_flag='N' and result_type_code='SC', 'TRG', or 'TIC', then reporting_detection_limit is required."
            ' This is ERR_INCOMPLETE_CONTENT's rule with SS added to the matrix list. The two
            ' lists are separate strings and do not follow each other.
            Case EddErrors.ERR_SAMPLE_MATRIX_AND_TYPE_CODES_ALERT
                Return "If sample_matrix_code='SO', 'SS', 'SE', or 'WG' and sample_type_code='N' or 'FD', then start_depth, end_depth and depth_unit are required."
            Case EddErrors.ERR_geologic_unit_INCORRECT_MATERIAL
                Return "The geologic unit selected for this column is not a valid value for the material_type selected."
            ' Example: lab 'J', interpreted 'U' and a blank validator qualifier fits this message.
            ' If the interpreted qualifier equals 'J', the rule does not apply.
            Case EddErrors.ERR_LQ_IQ_MATCH_VQ
                Return "If validated_yn='Y', the Lab Qualifier is populated, and the Interpreted Qualifier is populated with a value different than the Lab Qualifier, then the Validator Qualifier must be populated."
            ' Equal depths pass by this wording. A start of 5 with an end of 5 is allowed, and an
            ' end of 4 is not.
            Case EddErrors.ERR_END_DEPTH_TOO_SHALLOW
                Return "End_depth must be greater than or equal to the start_depth."
            ' 100 itself is allowed by "greater than 100", while 100.5 is not.
            Case EddErrors.ERR_PERCENT_RECOVERY_OR_WET_DRY_RANGE_EXCEEDED
                Return "Percent_Recovery can not be greater than 100."
            ' Users see the six-decimal-place wording. The THREE in this code's name and the next
            ' one's has no effect on what is displayed.
            Case EddErrors.ERR_SHOULD_BE_THREE_PRECISION_LONGITUDE
                Return "Latitude and Longitude must have six decimal place precision"
            ' This is the counterpart of the previous case, one asking for exactly six decimals
            ' and the other for at most six. A value with five decimals fits the previous message,
            ' and one with seven fits this one.
            Case EddErrors.ERR_MUST_BE_BLANK_OR_THREE_PRECISION_LONGITUDE
                Return "Latitude and Longitude must not have more than six decimal place precision"
            ' This is the only message here that begins with "Error:". Rewording it without that
            ' prefix changes how it reads next to the others.
            Case EddErrors.ERR_MISSING_NONSTANDARD_CONVERSION_CODE
                Return "Error: A unit conversion does not exist between the result unit and detection limit unit. If this is a valid unit conversion, submit a reference values request to ZALVALIO."
            ' Only digits, a decimal point and a minus sign are allowed by this wording, so a
            ' value such as "42.5N" fits this message.
            Case EddErrors.ERR_MUST_BE_NUMERIC_BASED_STRING
                Return "Location coordinate fields should not contain non-numeric characters other than a decimal point or negative sign."
            Case EddErrors.ERR_MISSING_OR_UNEXPECTED_ABANDONMENT_DATE
                Return "If well_status = 'Abandoned' or 'Decommissioned', then abandonment_date is required."

            ' Worded from the state side, while ERR_MISMATCHED_STATE_CNTY_ID_CODE states the same
            ' pairing from the county side.
            Case EddErrors.ERR_SHOULD_BE_IN_LIST
                Return "The state must match the county selected."

            'VI EDD messages
            Case EddErrors.ERR_REQD_INFO_AND_DATA_MISMATCH_0
                ' The numeric suffixes in the codes below do not group related rules. For example,
                ' the _1 codes cover OM_system_removal_date, sys_loc_code and water level checks.
                Return "If sys_sample_code contains 'DUP', sample_type_code must be 'FD' and parent_sample_code must be populated."
            Case EddErrors.ERR_MISSING_PLACEHOLDER_VALUE_1
                ' Four codes tie operational_status to OM_system_removal_date from both
                ' directions. This one and ERR_UNEXPECTED_PLACEHOLDER_VALUE_1 state the Active
                ' case, while ERR_MISSING_UNEXPECTED_PLACEHOLDER_VALUE_1 and
                ' ERR_MATCHING_PARENT_MISSING_PLACEHOLDER_VALUE_0 state the not-Active case.
                ' Reword them as a set.
                Return "If operational_status is Active then OM_system_removal_date must be null."

            Case EddErrors.ERR_UNEXPECTED_PLACEHOLDER_VALUE_1
                Return "If OM_system_removal_date is populated then operational_status can't be 'Active'."
            Case EddErrors.ERR_MISSING_UNEXPECTED_PLACEHOLDER_VALUE_1
                Return "If OM_system_removal_date is not populated then operational_status must be 'Active'."
            Case EddErrors.ERR_MATCHING_PARENT_MISSING_PLACEHOLDER_VALUE_0
                Return "If operational_status is not Active then OM_system_removal_date must not be null."
            ' These two codes state the sys_loc_code side of operational_status: populated when
            ' Active, null otherwise.
            Case EddErrors.ERR_MATCHING_PARENT_MISSING_PLACEHOLDER_VALUE_1
                Return "If operational_status is Active then sys_loc_code must be populated."
            Case EddErrors.ERR_MATCHING_PARENT_UNEXPECTED_PLACEHOLDER_VALUE_0
                Return "If operational_status is not Active then sys_loc_code must be null."
            Case EddErrors.ERR_BAD_TREATMENT_CODE
                ' Like the other existence messages, this accepts a code found either in this
                ' submission's section or already stored for the facility.
                Return "Treatment_code must exist in the Treatment section or must already exist in the database for this facility."
            ' Same rule as ERR_DRY_INDICATOR_AND_WATER_LEVEL_DEPTH_MISMATCH, except that message
            ' also treats a blank dry_indicator_yn as 'N'.
            Case EddErrors.ERR_MATCHING_PARENT_UNEXPECTED_PLACEHOLDER_VALUE_1
                Return "If dry_indicator_yn='N' then water_level_depth is required."
            ' The NM rules below work together. NM requires dry_indicator_yn and the water level
            ' fields to be blank and a remark to be filled. Any other method requires
            ' dry_indicator_yn to be Y or N.
            Case EddErrors.ERR_MISSING_PLACEHOLDER_VALUE_2
                Return "If measurement_method does not equal 'NM' for 'Not Measured' then dry_indicator_yn column is required to be populated with a 'Y' or 'N'."
            Case EddErrors.ERR_UNEXPECTED_PLACEHOLDER_VALUE_2
                Return "End_measure_date cannot be before start_measure_date."
            Case EddErrors.ERR_REQD_INFO_AND_DATA_MISMATCH_1
                ' With ERR_MATCHING_PARENT_UNEXPECTED_PLACEHOLDER_VALUE_1, water_level_depth is
                ' required when dry_indicator_yn is 'N' and empty when it is 'Y'. It is also empty
                ' when the method is 'NM', whatever the indicator says.
                Return "If dry_indicator_yn = 'Y' or measurement_method is 'NM' then water_level_depth should be null."
            Case EddErrors.ERR_UNEXPECTED_PLACEHOLDER_VALUE_3
                Return "If measurement_method equals 'NM' for 'Not Measured' then dry_indicator_yn column is required to be blank."
            Case EddErrors.ERR_UNEXPECTED_PLACEHOLDER_VALUE_4
                ' The literal ends with a space that users receive. Any code comparing message
                ' text must include it.
                Return "If Measurement_Method equals 'NM' for 'Not Measured' then water_level_depth, water_level_elev, corrected_depth, corrected_elev, measured_depth_of_well, lnapl_depth, dnapl_depth, and depth_unit are required to be blank. "
            Case EddErrors.ERR_MISSING_PLACEHOLDER_VALUE_3
                Return "If Measurement_Method equals 'NM' For 'Not Measured' Then remark field Is required To be populated With a reason why a water level couldn't be measured."
            ' The calibration/decalibration messages check location, equipment and subfacility
            ' codes against this submission's sections or the database. Unlike the VI messages,
            ' they do not say "for this facility".
            Case EddErrors.ERR_BAD_CAL_DECAL_LOCATION_CODE
                Return "Sys_loc_code must exist in the location section or database."
            Case EddErrors.ERR_BAD_EQUIPMENT_CODE
                Return "Equipment_code must exist in the equipment section or database."
            Case EddErrors.ERR_BAD_CAL_DECAL_SUBFACILITY_CODE
                Return "Subfacility_code must exist in the subfacility section or database."
            ' This is the reverse of ERR_BAD_BUILDING_CODE. A building code must be known, but it
            ' must not collide with a subfacility code.
            Case EddErrors.ERR_BAD_BUILDING_REF_BY_SUBFACILITY_CODE
                Return "Building_code in the VI_Bldg_Address section must not match an existing Subfacility_code in the Subfacility section or database."
            ' Any code not listed keeps the tool's standard message from the base class. Removing
            ' a Case therefore brings back the default text for that code; it does not silence the
            ' error.
            Case Else
                Return MyBase.ErrorMessage(err)
        End Select
    End Function

    ''' <summary>
    ''' Reads come from the base property, but writes assign _Err directly, so any logic in the base
    ''' setter does not run when Err is set through this class.
    ''' </summary>
    Public Overloads Overrides Property Err() As EddError
        Get
            Return MyBase.Err
        End Get
        Set(Value As EddError)
            _Err = Value
        End Set
    End Property

End Class
