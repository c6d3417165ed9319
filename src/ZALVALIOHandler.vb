' Holds the state of a custom EDD handler: the submit URL, a program-code DataSet, the tables and
' relations used to fill the driver block, caches of database lookups, and the limits and code
' lists that checks compare against. The constructor fills the coordinate, elevation and code
' lists. The other members only declare fields, which start empty, False or Nothing until other
' code assigns them.
Imports EarthSoft.Common
Imports EarthSoft.EDP
Imports EarthSoft.EDP.Checks
Imports log4net

Partial Public Class ZALVALIOHandler
    Inherits EddCustomHandler

    Private Shared Log As ILog = LogManager.GetLogger(GetType(ZALVALIOHandler))

    Private m_Url As String = ""
    Private m_programCodes As New DataSet
    ''' <summary>
    ''' Returns m_Url unchanged, so it yields an empty string until something assigns the field.
    ''' </summary>
    Public Overrides ReadOnly Property edpSubmit_Url As String
        Get
            Return m_Url
        End Get
    End Property
    Public ReadOnly Property ProgramCodes As System.Data.DataTable
        Get
            ' m_programCodes starts with no tables, so this returns Nothing until a "SignSubmit"
            ' table is added, and callers must check for Nothing before using the result.
            If m_programCodes.Tables.Contains("SignSubmit") Then
                Return m_programCodes.Tables("SignSubmit")
            End If
            Return Nothing
        End Get
    End Property
    ' for populate the driver block
    Private DataProvider As DataTable
    Private Subfacility As EddTable
    Private DrillActivity As DataTable
    Private DownholePoint As DataTable
    Private Lithology As EddTable
    Private Well As EddTable
    Private WellConstruction As EddTable
    Private GeologySamples As DataTable
    Private WaterTable As DataTable
    Private WaterLevel As DataTable
    Private ExtractionInjectionWells As DataTable
    Private SoilGas As DataTable
    Private FieldResults As DataTable
    Private Sample As DataTable
    Private Batch As DataTable
    Private TreatmentSystem As DataTable
    Private TreatmentSysComponents As DataTable
    Private TreatmentSysLocations As DataTable
    Private Equipment As EddTable
    Private EquipmentParameter As DataTable
    Private EquipmentLocations As DataTable
    Private TreatmentFlowVolume As DataTable
    Private TreatmentCost As DataTable
    Private CostUnitBreakdown As DataTable
    Private VI_Bldg_Address As DataTable
    Private VI_Locations As EddTable
    Private VI_Outdoor_Locations As EddTable
    Private VI_TestResultsQC As DataTable
    Private VI_Batches As DataTable
    Private BasicLoc As EddTable
    Private BasicWaterLevel As DataTable
    Private BasicGeology As DataTable
    Private VISample_VITestResultsQC As EddRelation
    Private Well_Location As EddRelation
    Private Well_WellConstruction As EddRelation
    Private WaterLevel_Equipment As EddRelation
    Private Sample_Location As EddRelation
    Private VISample_VILocation As EddRelation
    Private Subfacility_BldgAddress As EddRelation
    ''' <summary>
    ''' The database lookups of ERR190 and ERR191, misses as well as hits. The lists DbLocations and
    ''' DbEquipment below are separate: they hold only the codes that ERR49 and ERR192 confirmed.
    ''' </summary>
    Private dbLocationLookups As New Dictionary(Of String, Boolean)
    Private dbEquipmentLookups As New Dictionary(Of String, Boolean)
    Private resultChecker As Result
    Private isLoading As Boolean = False
    Private _skipUpdate As Boolean = False

    Private CoordBounds As New List(Of BoundingBox)
    Private EastNorthCoordBoundsUTM As New List(Of EastNorthBoundingBoxUTM) 'CAP-112
    Private SurfElevBounds As New List(Of surfElevLimits)
    Private accuracyUnits As New Dictionary(Of String, String)
    Private dbSysLocCodes As New List(Of String)
    Private dbSubfacilities As New List(Of String)
    Private err40LocTypes As New List(Of String)
    Private err54DataProviders As New List(Of String)
    Private err80MatrixCodes As New List(Of String)
    Private err72LocTypes As New List(Of String)
    Private IsEdge As Boolean = False
    ''' <summary>
    ''' A row filter with six String.Format placeholders: sample code, method name, analysis date,
    ''' fraction, test type and column number. Each value goes inside single quotes, so it is
    ''' compared as text. A value that contains a quote would break the filter.
    ''' </summary>
    Private Const TEST_CRITERIA As String = "sys_sample_code = '{0}' AND lab_anl_method_name = '{1}' AND analysis_date = '{2}' AND fraction = '{3}' AND test_type = '{4}' and column_number = '{5}'"
    Private skipStatePopulate As Boolean = False
    Private DbBuildingCodes As New List(Of String)
    Private DbLocations As New List(Of String)
    Private DbEquipment As New List(Of String)
    Private skipAnalytePopulate As Boolean = False
    ''' <summary>
    ''' Two levels of lookup: the outer key selects an inner dictionary, whose keys map to EddLookup
    ''' entries.
    ''' </summary>
    Private DP_Lookup As New Dictionary(Of String, Dictionary(Of String, EddLookup))
    Private DP_HasDataRow As Boolean = False
    Private companyCodes As New Dictionary(Of String, String)
    Private caseLookedUp As Boolean = False
    Private dipOrElevationCase As String = String.Empty
    Private DbTreatmentCodes As New List(Of String)

    Public Sub New()
        ' Adds exactly one box, so CoordBounds holds a single entry after construction.
        CoordBounds.Add(New BoundingBox(40.0, 46.0, -81.0, -71.0))
        ' Adds one surface-elevation range from -500.0 to 5500.0.
        SurfElevBounds.Add(New surfElevLimits(-500.0, 5500.0))
        ' Adds one easting/northing box built from four values.
        EastNorthCoordBoundsUTM.Add(New EastNorthBoundingBoxUTM(500000.0, 345136.427, 4427757.219, 5095992.171))
        ' The Result object is given this handler, so it can reach the handler's state.
        resultChecker = New Result(Me)
        ' Adds seventeen location-type codes, stored upper-case as exact strings.
        err40LocTypes.Add("MW")
        err40LocTypes.Add("EXWELL")
        err40LocTypes.Add("RW")
        err40LocTypes.Add("SVE")
        err40LocTypes.Add("BORING/WELL")
        err40LocTypes.Add("IW")
        err40LocTypes.Add("OB")
        err40LocTypes.Add("SVM")
        err40LocTypes.Add("DIRPUSH")
        err40LocTypes.Add("SOILBORE")
        err40LocTypes.Add("SVP")
        err40LocTypes.Add("WSWELL")
        err40LocTypes.Add("BEDROCK")
        err40LocTypes.Add("GP")
        err40LocTypes.Add("SB")
        err40LocTypes.Add("SED")
        err40LocTypes.Add("PZ")
        ' Adds five data-provider entries. The numeric ones are kept as strings, so they match
        ' only as text.
        err54DataProviders.Add("UNK")
        err54DataProviders.Add("UNKNOWN")
        err54DataProviders.Add("UNKNOWNX")
        err54DataProviders.Add("12543")
        err54DataProviders.Add("12013")
        ' Adds four matrix codes, each two upper-case letters.
        err80MatrixCodes.Add("AS")
        err80MatrixCodes.Add("AO")
        err80MatrixCodes.Add("AI")
        err80MatrixCodes.Add("AT")
    End Sub
End Class
