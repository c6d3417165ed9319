''' <summary>
''' The handler's own names for the codes it raises, each equal to the code whose message states its rule.
''' </summary>
Public NotInheritable Class SC
    ''' <summary>
    ''' Each name is a Const alias, so it adds no new code. A row flagged under an alias carries the
    ''' target EddErrors value, and PrintFlags prints that value's number and message.
    ''' </summary>
    Public Const DateNearFail As EddErrors = EddErrors.ERR_INVALID_DATE_YEAR
    Public Const DP_MISSING As EddErrors = EddErrors.ERR_MISSING_DATA_PROVIDER_FIELD
    ''' <summary>
    ''' DP_MISSING and DataProvider hold the same value, so once raised they cannot be told apart,
    ''' and a test for either matches both.
    ''' </summary>
    Public Const DataProvider As EddErrors = EddErrors.ERR_MISSING_DATA_PROVIDER_FIELD
    Public Const Depth_Top_Bot_Conflict As EddErrors = EddErrors.ERR_END_DEPTH_TOO_SHALLOW
    Public Const Recovery_Conflict As EddErrors = EddErrors.ERR_PERCENT_RECOVERY_OR_WET_DRY_RANGE_EXCEEDED
    Public Const Lat_Long_Min_Precision As EddErrors = EddErrors.ERR_SHOULD_BE_THREE_PRECISION_LONGITUDE
    Public Const Lat_Long_Max_Precision As EddErrors = EddErrors.ERR_MUST_BE_BLANK_OR_THREE_PRECISION_LONGITUDE
    Public Const State_County_Mismatch As EddErrors = EddErrors.ERR_SHOULD_BE_IN_LIST
    Public Const Dup_SampleType As EddErrors = EddErrors.ERR_REQD_INFO_AND_DATA_MISMATCH_0
    Public Const OM_Remove_Date As EddErrors = EddErrors.ERR_MISSING_PLACEHOLDER_VALUE_1
    Public Const Active_Status As EddErrors = EddErrors.ERR_UNEXPECTED_PLACEHOLDER_VALUE_1
    Public Const Non_Active_Status As EddErrors = EddErrors.ERR_MISSING_UNEXPECTED_PLACEHOLDER_VALUE_1
    Public Const OM_Removal_Date_Missing As EddErrors = EddErrors.ERR_MATCHING_PARENT_MISSING_PLACEHOLDER_VALUE_0
    Public Const Active_Requires_Location As EddErrors = EddErrors.ERR_MATCHING_PARENT_MISSING_PLACEHOLDER_VALUE_1
    Public Const OM_Has_Location As EddErrors = EddErrors.ERR_MATCHING_PARENT_UNEXPECTED_PLACEHOLDER_VALUE_0
    Public Const Treatment_Code_General_Error As EddErrors = EddErrors.ERR_BAD_TREATMENT_CODE
    ''' <summary>
    ''' Require_Depth targets the UNEXPECTED member with suffix 1, while Active_Requires_Location
    ''' targets the MISSING member with the same suffix. Look-alike targets here differ only in
    ''' those words and suffixes, so check the target before reusing a name.
    ''' </summary>
    Public Const Require_Depth As EddErrors = EddErrors.ERR_MATCHING_PARENT_UNEXPECTED_PLACEHOLDER_VALUE_1
    Public Const Depth_For_Nondry As EddErrors = EddErrors.ERR_REQD_INFO_AND_DATA_MISMATCH_1
    Public Const Dry_Condition As EddErrors = EddErrors.ERR_UNEXPECTED_PLACEHOLDER_VALUE_3
    Public Const Depth_For_NonMeasure As EddErrors = EddErrors.ERR_UNEXPECTED_PLACEHOLDER_VALUE_4
    Public Const Remark_For_NonMeasure As EddErrors = EddErrors.ERR_MISSING_PLACEHOLDER_VALUE_3
    Public Const Equipment_Code_Unknown As EddErrors = EddErrors.ERR_BAD_EQUIPMENT_CODE
End Class
