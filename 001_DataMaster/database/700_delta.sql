-- The Delta models: delta smelt DS1 spawning, DS2 habitat and DS4 entrainment (DeltaSmelt),
-- longfin smelt LS1 abundance (LongfinSmelt), tidal wetlands TW1-TW3 (CTidalWetlands), invasive
-- species deterrence (CInvasiveSpDeterrence), splittail spawning extent SS1
-- (SplittailSpawningExtent) and the Chinook delta smolt measures CH7/CH9/CH10 (CSDeltaSmolt).
-- Settings tables, output tables and one function per procedure those classes call through
-- DataMasterFSModels. Conventions: stubs/SqlServer/README.md. Physical data (flows, EC, stage,
-- X2) come from 200_run_pipeline.sql; the annual colours go through 400_rollup_common.sql.
-- Colours: 1 green, 2 yellow, 3 red, -1111 not applicable, -9999 not analysed.
-- Output tables carry no PMID: a model's delete procedure removes the run's rows and the run's
-- annual and spatial colours of that PM.

-- A run's earlier colours of one PM (every delete procedure below ends with it).
CREATE FUNCTION eft_DeltaColoursDelete(nRunID int, nPMID int) RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_ARollColor a WHERE a.RunID = nRunID AND a.PMID = nPMID;
    DELETE FROM FSOut_ARollColorSpatial s WHERE s.RunID = nRunID AND s.PMID = nPMID;
$$;

-- ---------------------------------------------------------------------------------------------
-- Delta smelt (PMIDs 65 DS1, 66 DS2, 68 DS4), keyed by ModelRun_Scenario.DeltaSmeltID.
-- ---------------------------------------------------------------------------------------------

-- DS1: a day's spawning suitability is TemperatureWeight x (temperature index) + SalinityWeight x
-- (salinity index), each index 0 below the low unsuitable value, rising to 1 at the low suitable
-- value, 1 up to the high suitable value, falling to 0 at the high unsuitable value (deg C, ppt).
-- A year's value is the longest run of fully suitable days, averaged over the DS1 places;
-- green above ARollGoodOkTransValue days, yellow above ARollOkBadTransValue.
CREATE TABLE FS_DSSpawningSettings (
    DeltaSmeltID                    int PRIMARY KEY,
    LowTempThresholdUnsuitable      real NOT NULL,
    LowTempThresholdSuitable        real NOT NULL,
    HighTempThresholdSuitable       real NOT NULL,
    HighTempThresholdUnsuitable     real NOT NULL,
    LowSalinityThresholdUnsuitable  real NOT NULL,
    LowSalinityThresholdSuitable    real NOT NULL,
    HighSalinityThresholdSuitable   real NOT NULL,
    HighSalinityThresholdUnsuitable real NOT NULL,
    SpawningStart                   date NOT NULL,
    SpawningEnd                     date NOT NULL,
    SpawningEndTemperatureThreshold real NOT NULL,
    TemperatureWeight               real NOT NULL,
    SalinityWeight                  real NOT NULL,
    DataInstanceID                  int NOT NULL,
    DS1SpawningThresholdID          int NOT NULL,   -- SummaryOut_PMThresholds.ID (its PMID takes the colours)
    ARollGoodOkTransValue           real NOT NULL,
    ARollOkBadTransValue            real NOT NULL
);

-- DS2: the mean X2 (km) over a window of each year gives a habitat index through the
-- X2/habitat-index pairs (interpolated); higher is better.
CREATE TABLE FS_DS2HabitatSettings (
    DeltaSmeltID                 int PRIMARY KEY,
    DS2HabitatThresholdID        int NOT NULL,
    DataInstanceID               int NOT NULL,
    HabitatFirstDay              int NOT NULL,
    HabitatFirstMonth            int NOT NULL,
    HabitatLastDay               int NOT NULL,
    HabitatLastMonth             int NOT NULL,
    X2HabitatIndexRelationShipDI int NOT NULL,     -- FS_DS2_X2HabitatIndex.DataInstanceID
    ARollGoodOkTransValue        real NOT NULL,
    ARollOkBadTransValue         real NOT NULL
);

CREATE TABLE FS_DS2_X2HabitatIndex (
    DataInstanceID int NOT NULL,
    X2             real NOT NULL,
    HabitatIndex   real NOT NULL,
    PRIMARY KEY (DataInstanceID, X2)
);

-- DS4: Old and Middle River flows (tidally filtered, flow places 305 and 309) weighted by the
-- day's temporal weight give EIRatio = Intercept x exp(Slope x weighted OMR); each particle-
-- tracking place turns that into an entrainment share (logistic B0 + B1 x EIRatio); the year's
-- value is their sum weighted by SpatialWeight; lower is better.
CREATE TABLE FS_DS4EntrainmentSettings (
    DeltaSmeltID                 int PRIMARY KEY,
    DS4HazardThresholdID         int NOT NULL,
    ARollGoodOkTransValue        real NOT NULL,
    ARollOkBadTransValue         real NOT NULL,
    ARollGoodOkTransValueSpatial real NOT NULL,
    ARollOkBadTransValueSpatial  real NOT NULL,
    OMRFlowEIRegressionIntercept real NOT NULL,
    OMRFlowEIRegressionSlope     real NOT NULL,
    DataInstanceID               int NOT NULL
);

CREATE TABLE FS_DS4_PTM (
    DeltaSmeltID         int NOT NULL,
    LocationID           int NOT NULL,
    LogisticRegressionB0 real NOT NULL,
    LogisticRegressionB1 real NOT NULL,
    SpatialWeight        real NOT NULL,
    PRIMARY KEY (DeltaSmeltID, LocationID)
);

-- One year's days (month and day are used for every year); days with weight 0 lie outside.
CREATE TABLE FS_DS4_Temporal_Weights (
    DeltaSmeltID   int NOT NULL,
    Date           date NOT NULL,
    TemporalWeight real NOT NULL,
    PRIMARY KEY (DeltaSmeltID, Date)
);

CREATE TABLE FSOut_DS1Spawning (
    RunID         int NOT NULL,
    LocationID    int NOT NULL,
    Date          timestamp NOT NULL,
    Temperature   real,          -- deg C, -9999 when missing
    Salinity      real,          -- ppt, -9999 when missing
    DailyDS1      real,
    CumulativeDS1 real           -- longest run of suitable days so far this year
);
CREATE INDEX FSOut_DS1Spawning_Run ON FSOut_DS1Spawning (RunID, LocationID, Date);

CREATE TABLE FSOut_DS2Habitat (
    RunID        int NOT NULL,
    WaterYear    int NOT NULL,
    AverageX2    real,
    HabitatIndex real
);

CREATE TABLE FSOut_OMRFlow (
    RunID   int NOT NULL,
    Date    timestamp NOT NULL,
    OMRFlow real
);

CREATE TABLE FSOut_DS4Entrainment (
    RunID           int NOT NULL,
    LocationID      int NOT NULL,
    Date            timestamp NOT NULL,   -- 1 October starting the water year
    WeightedOMRFlow real,
    EIRatio         real,
    Entrainment     real,
    SpatialWeight   real
);

CREATE FUNCTION spFS_GetDS1_SpawningSettings(DS1_SpawningID int)
RETURNS TABLE ("LowTempThresholdUnsuitable" real, "LowTempThresholdSuitable" real, "HighTempThresholdSuitable" real,
               "HighTempThresholdUnsuitable" real, "LowSalinityThresholdUnsuitable" real, "LowSalinityThresholdSuitable" real,
               "HighSalinityThresholdSuitable" real, "HighSalinityThresholdUnsuitable" real, "SpawningStart" timestamp,
               "SpawningEnd" timestamp, "SpawningEndTemperatureThreshold" real, "TemperatureWeight" real, "SalinityWeight" real,
               "DataInstanceID" int, "DS1SpawningThresholdID" int, "ARollGoodOkTransValue" real, "ARollOkBadTransValue" real)
LANGUAGE sql STABLE AS $$
    SELECT LowTempThresholdUnsuitable, LowTempThresholdSuitable, HighTempThresholdSuitable, HighTempThresholdUnsuitable,
           LowSalinityThresholdUnsuitable, LowSalinityThresholdSuitable, HighSalinityThresholdSuitable, HighSalinityThresholdUnsuitable,
           SpawningStart, SpawningEnd, SpawningEndTemperatureThreshold, TemperatureWeight, SalinityWeight,
           DataInstanceID, DS1SpawningThresholdID, ARollGoodOkTransValue, ARollOkBadTransValue
    FROM FS_DSSpawningSettings s WHERE s.DeltaSmeltID = DS1_SpawningID
$$;

CREATE FUNCTION spFS_GetDS2_HabitatSettings(DS_ID int)
RETURNS TABLE ("DS2HabitatThresholdID" int, "DataInstanceID" int, "HabitatFirstDay" int, "HabitatFirstMonth" int,
               "HabitatLastDay" int, "HabitatLastMonth" int, "X2HabitatIndexRelationShipDI" int,
               "ARollGoodOkTransValue" real, "ARollOkBadTransValue" real)
LANGUAGE sql STABLE AS $$
    SELECT DS2HabitatThresholdID, DataInstanceID, HabitatFirstDay, HabitatFirstMonth, HabitatLastDay, HabitatLastMonth,
           X2HabitatIndexRelationShipDI, ARollGoodOkTransValue, ARollOkBadTransValue
    FROM FS_DS2HabitatSettings s WHERE s.DeltaSmeltID = DS_ID
$$;

CREATE FUNCTION spFS_GetDS4_EntrainmentSettings(DS_ID int)
RETURNS TABLE ("DS4HazardThresholdID" int, "ARollGoodOkTransValue" real, "ARollOkBadTransValue" real,
               "ARollGoodOkTransValueSpatial" real, "ARollOkBadTransValueSpatial" real,
               "OMRFlowEIRegressionIntercept" real, "OMRFlowEIRegressionSlope" real, "DataInstanceID" int)
LANGUAGE sql STABLE AS $$
    SELECT DS4HazardThresholdID, ARollGoodOkTransValue, ARollOkBadTransValue, ARollGoodOkTransValueSpatial,
           ARollOkBadTransValueSpatial, OMRFlowEIRegressionIntercept, OMRFlowEIRegressionSlope, DataInstanceID
    FROM FS_DS4EntrainmentSettings s WHERE s.DeltaSmeltID = DS_ID
$$;

CREATE FUNCTION spFS_GetDS4_PTM(DS_ID int)
RETURNS TABLE ("LocationID" int, "LogisticRegressionB0" real, "LogisticRegressionB1" real, "SpatialWeight" real)
LANGUAGE sql STABLE AS $$
    SELECT LocationID, LogisticRegressionB0, LogisticRegressionB1, SpatialWeight
    FROM FS_DS4_PTM p WHERE p.DeltaSmeltID = DS_ID ORDER BY LocationID
$$;

CREATE FUNCTION spFS_GetDS4_Temporal_Weights(DS_ID int)
RETURNS TABLE ("Date" timestamp, "TemporalWeight" real)
LANGUAGE sql STABLE AS $$
    SELECT Date, TemporalWeight FROM FS_DS4_Temporal_Weights w WHERE w.DeltaSmeltID = DS_ID ORDER BY Date
$$;

-- In ascending X2 (the model interpolates between neighbours).
CREATE FUNCTION spFS_GetDS2_X2HabitatIndexRelationship(X2HabitatIndexRelationshipDI int)
RETURNS TABLE ("X2" real, "HabitatIndex" real)
LANGUAGE sql STABLE AS $$
    SELECT X2, HabitatIndex FROM FS_DS2_X2HabitatIndex h WHERE h.DataInstanceID = X2HabitatIndexRelationshipDI ORDER BY X2
$$;

CREATE FUNCTION spFS_CopyFSOut_DS1Spawning()
RETURNS TABLE ("RunID" int, "LocationID" int, "Date" timestamp, "Temperature" real, "Salinity" real,
               "DailyDS1" real, "CumulativeDS1" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, LocationID, Date, Temperature, Salinity, DailyDS1, CumulativeDS1 FROM FSOut_DS1Spawning WHERE false
$$;

CREATE FUNCTION spFS_CopyFSOut_OMRFlow()
RETURNS TABLE ("RunID" int, "Date" timestamp, "OMRFlow" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, Date, OMRFlow FROM FSOut_OMRFlow WHERE false
$$;

CREATE FUNCTION spFS_CopyFSOut_DS2Habitat()
RETURNS TABLE ("RunID" int, "WaterYear" int, "AverageX2" real, "HabitatIndex" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, WaterYear, AverageX2, HabitatIndex FROM FSOut_DS2Habitat WHERE false
$$;

CREATE FUNCTION spFS_CopyFSOut_DS4Entrainment()
RETURNS TABLE ("RunID" int, "LocationID" int, "Date" timestamp, "WeightedOMRFlow" real, "EIRatio" real,
               "Entrainment" real, "SpatialWeight" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, LocationID, Date, WeightedOMRFlow, EIRatio, Entrainment, SpatialWeight FROM FSOut_DS4Entrainment WHERE false
$$;

-- <InsertRows><R><a>RunID</a><b>LocationID</b><c>dd/Mon/yyyy</c><d>Temperature</d><e>Salinity</e>
-- <f>DailyDS1</f><g>CumulativeDS1</g></R>...; f and g are absent when null.
CREATE FUNCTION spFS_XMLBulkSaveDS1SpawningOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_DS1Spawning (RunID, LocationID, Date, Temperature, Salinity, DailyDS1, CumulativeDS1)
    SELECT a, b, to_date(c, 'DD/Mon/YYYY'), d, e, f, g
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c text PATH 'c', d real PATH 'd', e real PATH 'e',
                          f real PATH 'f', g real PATH 'g')
$$;

-- <R><a>RunID</a><b>dd/Mon/yyyy</b><c>OMRFlow</c></R>
CREATE FUNCTION spFS_XMLBulkSaveOMRFlowOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_OMRFlow (RunID, Date, OMRFlow)
    SELECT a, to_date(b, 'DD/Mon/YYYY'), c
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc) COLUMNS a int PATH 'a', b text PATH 'b', c real PATH 'c')
$$;

-- <R><a>RunID</a><b>WaterYear</b><c>AverageX2</c><d>HabitatIndex</d></R>; c, d absent when null.
CREATE FUNCTION spFS_XMLBulkSaveDS2HabitatOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_DS2Habitat (RunID, WaterYear, AverageX2, HabitatIndex)
    SELECT a, b, c, d
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c real PATH 'c', d real PATH 'd')
$$;

-- <R><a>RunID</a><b>LocationID</b><c>dd/Mon/yyyy</c><d>WeightedOMRFlow</d><e>EIRatio</e>
-- <f>Entrainment</f><g>SpatialWeight</g></R>; g absent when null.
CREATE FUNCTION spFS_XMLBulkSaveDS4EntrainmentOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_DS4Entrainment (RunID, LocationID, Date, WeightedOMRFlow, EIRatio, Entrainment, SpatialWeight)
    SELECT a, b, to_date(c, 'DD/Mon/YYYY'), d, e, f, g
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c text PATH 'c', d real PATH 'd', e real PATH 'e',
                          f real PATH 'f', g real PATH 'g')
$$;

CREATE FUNCTION spFSDS1SpawningDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_DS1Spawning o WHERE o.RunID = spFSDS1SpawningDelete.RunID;
    SELECT eft_DeltaColoursDelete(spFSDS1SpawningDelete.RunID, spFSDS1SpawningDelete.PMID);
$$;

CREATE FUNCTION spFSDS2HabitatDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_DS2Habitat o WHERE o.RunID = spFSDS2HabitatDelete.RunID;
    SELECT eft_DeltaColoursDelete(spFSDS2HabitatDelete.RunID, spFSDS2HabitatDelete.PMID);
$$;

CREATE FUNCTION spFSDS4EntrainmentDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_DS4Entrainment o WHERE o.RunID = spFSDS4EntrainmentDelete.RunID;
    DELETE FROM FSOut_OMRFlow o WHERE o.RunID = spFSDS4EntrainmentDelete.RunID;
    SELECT eft_DeltaColoursDelete(spFSDS4EntrainmentDelete.RunID, spFSDS4EntrainmentDelete.PMID);
$$;

-- ---------------------------------------------------------------------------------------------
-- Longfin smelt LS1 (PMID 105), keyed by ModelRun_Scenario.LSID: abundance index
-- 10 ^ (A + B x mean X2 over the window); higher is better.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_LS1_AbundanceIndex (
    LSID                    int PRIMARY KEY,
    DataInstanceID          int NOT NULL,
    StartDay                int NOT NULL,
    StartMonth              int NOT NULL,
    EndDay                  int NOT NULL,
    EndMonth                int NOT NULL,
    AbundanceEquationParamA double precision NOT NULL,
    AbundanceEquationParamB double precision NOT NULL,
    ARollGoodOkTransValue   double precision NOT NULL,
    ARollOkBadTransValue    double precision NOT NULL,
    HazardThresholdID       int NOT NULL
);

CREATE TABLE FSOut_LS1AbundanceIndex (
    RunID          int NOT NULL,
    WaterYear      int NOT NULL,
    AverageX2      real,
    AbundanceIndex real
);

CREATE FUNCTION spFS_GetLS1_AbundanceIndexSettings(LS_ID int)
RETURNS TABLE ("DataInstanceID" int, "StartDay" int, "StartMonth" int, "EndDay" int, "EndMonth" int,
               "AbundanceEquationParamA" double precision, "AbundanceEquationParamB" double precision,
               "ARollGoodOkTransValue" double precision, "ARollOkBadTransValue" double precision, "HazardThresholdID" int)
LANGUAGE sql STABLE AS $$
    SELECT DataInstanceID, StartDay, StartMonth, EndDay, EndMonth, AbundanceEquationParamA, AbundanceEquationParamB,
           ARollGoodOkTransValue, ARollOkBadTransValue, HazardThresholdID
    FROM FS_LS1_AbundanceIndex s WHERE s.LSID = LS_ID
$$;

CREATE FUNCTION spFS_CopyFSOut_LS1AbundanceIndex()
RETURNS TABLE ("RunID" int, "WaterYear" int, "AverageX2" real, "AbundanceIndex" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, WaterYear, AverageX2, AbundanceIndex FROM FSOut_LS1AbundanceIndex WHERE false
$$;

-- <R><a>RunID</a><b>WaterYear</b><c>AverageX2</c><d>AbundanceIndex</d></R>; c, d absent when null.
CREATE FUNCTION spFS_XMLBulkSaveLS1AbundanceIndexOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_LS1AbundanceIndex (RunID, WaterYear, AverageX2, AbundanceIndex)
    SELECT a, b, c, d
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c real PATH 'c', d real PATH 'd')
$$;

CREATE FUNCTION spFSLS1AbundanceIndexDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_LS1AbundanceIndex o WHERE o.RunID = spFSLS1AbundanceIndexDelete.RunID;
    SELECT eft_DeltaColoursDelete(spFSLS1AbundanceIndexDelete.RunID, spFSLS1AbundanceIndexDelete.PMID);
$$;

-- ---------------------------------------------------------------------------------------------
-- Tidal wetlands (PMIDs 71 TW1, 72 TW2, 73 TW3), keyed by ModelRun_Scenario.TWID. Each wetland
-- region (a TW place in FS_Locations) has elevation strata and a nearest stage station (modelled
-- and observed). TW1/TW2: wetland area = strata between mean tide level and extreme high water
-- of the year's stage; TW3: days and readings each stratum is inundated.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_TWSettings (
    TWID                       int PRIMARY KEY,
    DataInstanceID             int NOT NULL,
    StrataHeight               real NOT NULL,     -- m
    WetlandAreaDataInstanceID  int NOT NULL,      -- the strata data set (FS_TWStrata)
    TimePeriodStart_Area       date NOT NULL,     -- month/day in the year before the water year
    TimePeriodEnd_Area         date NOT NULL,     -- month/day in the water year
    TimePeriodStart_Inundation date NOT NULL,
    TimePeriodEnd_Inundation   date NOT NULL,
    TW1ThresholdID             int NOT NULL,      -- SummaryOut_PMThresholds.ID: annual area, m2
    TW2ThresholdID             int NOT NULL,
    TW3ThresholdID             int NOT NULL,
    DEMAdjustment_m            double precision NOT NULL DEFAULT 0
);

CREATE TABLE FS_TWStrata (
    DataInstanceID int NOT NULL,
    LocationID     int NOT NULL,
    StratumNum     int NOT NULL,
    MinElev_m      real NOT NULL,
    MaxElev_m      real NOT NULL,
    Area_m2        real NOT NULL,
    PRIMARY KEY (DataInstanceID, LocationID, StratumNum)
);

-- The stage stations of a wetland region: NearestStationID for modelled stage, HistStageStnID
-- (with the water years it covers) for observed stage; the region's spatial thresholds (m2).
CREATE TABLE FS_TWNearestStation (
    LocationID            int PRIMARY KEY,
    NearestStationID      int NOT NULL,
    HistStageStnID        int NOT NULL,
    HistECStnID           int NOT NULL,
    HistStageStart        int NOT NULL,
    HistStageEnd          int NOT NULL,
    ARollGoodOkTransValue real NOT NULL,
    ARollOkBadTransValue  real NOT NULL
);

CREATE TABLE FSOut_TWArea (
    RunID           int NOT NULL,
    LocationID      int NOT NULL,
    Date            timestamp NOT NULL,
    WetlandArea_m2  real,
    AvgSalinity_ppt real,
    MTL_m           real,
    EHW_m           real
);

CREATE TABLE FSOut_TWInundation (
    RunID            int NOT NULL,
    LocationID       int NOT NULL,
    Date             timestamp NOT NULL,
    StratumNum       int,
    HoursInundated   bigint,
    DaysInundated    bigint,
    PercentInundated real
);

CREATE FUNCTION spFS_GetTWSettings(TWID int)
RETURNS TABLE ("DataInstanceID" int, "StrataHeight" real, "WetlandAreaDataInstanceID" int,
               "TimePeriodStart_Area" timestamp, "TimePeriodEnd_Area" timestamp,
               "TimePeriodStart_Inundation" timestamp, "TimePeriodEnd_Inundation" timestamp,
               "TW1ThresholdID" int, "TW2ThresholdID" int, "TW3ThresholdID" int, "DEMAdjustment_m" double precision)
LANGUAGE sql STABLE AS $$
    SELECT DataInstanceID, StrataHeight, WetlandAreaDataInstanceID, TimePeriodStart_Area, TimePeriodEnd_Area,
           TimePeriodStart_Inundation, TimePeriodEnd_Inundation, TW1ThresholdID, TW2ThresholdID, TW3ThresholdID, DEMAdjustment_m
    FROM FS_TWSettings s WHERE s.TWID = spFS_GetTWSettings.TWID
$$;

-- Whether the run's scenario uses observed data (then the observed stage stations are used).
CREATE FUNCTION spFS_GetTWScenarioType(RunID int)
RETURNS TABLE ("IsUsingObservedData" boolean)
LANGUAGE sql STABLE AS $$
    SELECT s.IsUsingObservedData FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    WHERE r.RunID = spFS_GetTWScenarioType.RunID
$$;

CREATE FUNCTION spFS_GetTWThresholds(ThresholdID int)
RETURNS TABLE ("ARollGoodOKTransValue" real, "ARollOKBadTransValue" real)
LANGUAGE sql STABLE AS $$
    SELECT ARollGoodOkTransValue, ARollOkBadTransValue FROM SummaryOut_PMThresholds t WHERE t.ID = ThresholdID
$$;

CREATE FUNCTION spFS_GetTWStrata(LocationID int)
RETURNS TABLE ("LocationID" int, "MinElev_m" real, "MaxElev_m" real, "Area_m2" real, "StratumNum" int)
LANGUAGE sql STABLE AS $$
    SELECT t.LocationID, t.MinElev_m, t.MaxElev_m, t.Area_m2, t.StratumNum
    FROM FS_TWStrata t WHERE t.LocationID = spFS_GetTWStrata.LocationID ORDER BY t.StratumNum
$$;

CREATE FUNCTION spFS_GetTWNearestStation(LocationID int)
RETURNS TABLE ("NearestStationID" int, "HistStageStnID" int, "HistECStnID" int, "HistStageStart" int,
               "HistStageEnd" int, "ARollGoodOkTransValue" real, "ARollOkBadTransValue" real)
LANGUAGE sql STABLE AS $$
    SELECT NearestStationID, HistStageStnID, HistECStnID, HistStageStart, HistStageEnd, ARollGoodOkTransValue, ARollOkBadTransValue
    FROM FS_TWNearestStation n WHERE n.LocationID = spFS_GetTWNearestStation.LocationID
$$;

-- Days from StartDate to EndDate on which the stage at the station reached StageFeet. The call
-- names no run, so the stage is the data set of the run under way: the latest run not marked
-- completed (RunController marks a run not completed when it starts), else the latest run.
CREATE FUNCTION spFS_GetTWDaysInundated(LocationID int, StageFeet real, StartDate timestamp, EndDate timestamp)
RETURNS TABLE ("DaysInundated" int)
LANGUAGE sql STABLE AS $$
    SELECT count(DISTINCT st.Date::date)::int
    FROM DataImport_Stage st
    WHERE st.DataInstanceID = (SELECT s.StageID FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
                               ORDER BY r.IsCompleted, r.DateCompleted DESC NULLS LAST, r.RunID DESC LIMIT 1)
      AND st.LocationID = spFS_GetTWDaysInundated.LocationID
      AND st.Date >= StartDate AND st.Date <= EndDate AND st.Stage_FT >= StageFeet
$$;

CREATE FUNCTION spFS_CopyFSOut_TWArea()
RETURNS TABLE ("RunID" int, "LocationID" int, "Date" timestamp, "WetlandArea_m2" real, "AvgSalinity_ppt" real,
               "MTL_m" real, "EHW_m" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, LocationID, Date, WetlandArea_m2, AvgSalinity_ppt, MTL_m, EHW_m FROM FSOut_TWArea WHERE false
$$;

CREATE FUNCTION spFS_CopyFSOut_TWInundation()
RETURNS TABLE ("RunID" int, "LocationID" int, "Date" timestamp, "StratumNum" int, "HoursInundated" bigint,
               "DaysInundated" bigint, "PercentInundated" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, LocationID, Date, StratumNum, HoursInundated, DaysInundated, PercentInundated FROM FSOut_TWInundation WHERE false
$$;

-- <R><a>RunID</a><b>LocationID</b><c>dd/Mon/yyyy</c><d>WetlandArea_m2</d><e>AvgSalinity_ppt</e>
-- <f>MTL_m</f><g>EHW_m</g></R>
CREATE FUNCTION spFS_XMLBulkSaveTWAreaOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_TWArea (RunID, LocationID, Date, WetlandArea_m2, AvgSalinity_ppt, MTL_m, EHW_m)
    SELECT a, b, to_date(c, 'DD/Mon/YYYY'), d, e, f, g
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c text PATH 'c', d real PATH 'd', e real PATH 'e',
                          f real PATH 'f', g real PATH 'g')
$$;

-- <R><a>RunID</a><b>LocationID</b><c>dd/Mon/yyyy</c><d>StratumNum</d><e>HoursInundated</e>
-- <f>DaysInundated</f><g>PercentInundated</g></R>
CREATE FUNCTION spFS_XMLBulkSaveTWInundationOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_TWInundation (RunID, LocationID, Date, StratumNum, HoursInundated, DaysInundated, PercentInundated)
    SELECT a, b, to_date(c, 'DD/Mon/YYYY'), d, e, f, g
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c text PATH 'c', d int PATH 'd', e bigint PATH 'e',
                          f bigint PATH 'f', g real PATH 'g')
$$;

CREATE FUNCTION spFSTWDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_TWArea o WHERE o.RunID = spFSTWDelete.RunID;
    DELETE FROM FSOut_TWInundation o WHERE o.RunID = spFSTWDelete.RunID;
    SELECT eft_DeltaColoursDelete(spFSTWDelete.RunID, spFSTWDelete.PMID);
$$;

-- ---------------------------------------------------------------------------------------------
-- Period of interest of a PM (invasive species deterrence, splittail): StartDate/EndDate carry
-- the month and day.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_PeriodOfInterest (
    PMID      int PRIMARY KEY,
    StartDate date NOT NULL,
    EndDate   date NOT NULL
);

CREATE FUNCTION spSynPmPeriodOfInterest(PMID int)
RETURNS TABLE ("StartDate" timestamp, "EndDate" timestamp)
LANGUAGE sql STABLE AS $$
    SELECT StartDate, EndDate FROM FS_PeriodOfInterest p WHERE p.PMID = spSynPmPeriodOfInterest.PMID
$$;

-- ---------------------------------------------------------------------------------------------
-- Invasive species deterrence (PMIDs 263-265): regions of EC places; rule set and region
-- weights per PM and ModelRun_Scenario.InvDetID (the run's scenario).
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_InvasiveRegions (
    PMID             int NOT NULL,
    RegionID         int NOT NULL,
    InsideLocationID int NOT NULL,     -- an EC place of the region
    PRIMARY KEY (PMID, RegionID, InsideLocationID)
);

-- Salinity (ppt) tolerances of the running means over DurationGood / DurationOk days.
CREATE TABLE FS_InvasiveRuleSet (
    InvDetID                int NOT NULL,
    PMID                    int NOT NULL,
    ThresholdID             int NOT NULL,
    DataInstanceID          int NOT NULL,
    ToleranceMinGood        real NOT NULL,
    ToleranceMaxGood        real NOT NULL,
    ToleranceMinOk          real NOT NULL,
    ToleranceMaxOk          real NOT NULL,
    DurationGood            int NOT NULL,
    DurationOk              int NOT NULL,
    MultiYearMinGood        int NOT NULL,
    MultiYearMinOk          int NOT NULL,
    SuddennessOkFromValue   real NOT NULL,
    SuddennessOkToValue     real NOT NULL,
    SuddennessGoodFromValue real NOT NULL,
    SuddennessGoodToValue   real NOT NULL,
    SuddennessOkMaxDays     int NOT NULL,
    SuddennessGoodMaxDays   int NOT NULL,
    PRIMARY KEY (InvDetID, PMID)
);

CREATE TABLE FS_InvasiveLocationWeights (
    InvDetID          int NOT NULL,
    PMID              int NOT NULL,
    SpatialLocationID int NOT NULL,    -- a RegionID
    LocationWeight    real NOT NULL,
    PRIMARY KEY (InvDetID, PMID, SpatialLocationID)
);

CREATE TABLE FSOut_InvasiveDeterrence (
    RunID                  int NOT NULL,
    PmID                   int NOT NULL,
    LocationID             int NOT NULL,    -- the region
    Date                   timestamp NOT NULL,
    SalinityDay            real,
    SalinityRunningAvgOk   real,
    SalinityRunningAvgGood real,
    SuddennessPoorToOk     boolean,
    SuddennessOkToGood     boolean,
    ColorID                int
);
CREATE INDEX FSOut_InvasiveDeterrence_Run ON FSOut_InvasiveDeterrence (RunID, PmID);

CREATE FUNCTION spFS_GetPmRegions(PMID int)
RETURNS TABLE ("RegionID" int)
LANGUAGE sql STABLE AS $$
    SELECT DISTINCT RegionID FROM FS_InvasiveRegions r WHERE r.PMID = spFS_GetPmRegions.PMID ORDER BY RegionID
$$;

CREATE FUNCTION spFS_GetLocationsByRegion(PMID int)
RETURNS TABLE ("RegionID" int, "InsideLocationID" int)
LANGUAGE sql STABLE AS $$
    SELECT RegionID, InsideLocationID FROM FS_InvasiveRegions r WHERE r.PMID = spFS_GetLocationsByRegion.PMID
    ORDER BY RegionID, InsideLocationID
$$;

CREATE FUNCTION spFS_GetInvasiveIdRuleSet(PMID int, RunID int)
RETURNS TABLE ("ThresholdID" int, "DataInstanceID" int, "ToleranceMinGood" real, "ToleranceMaxGood" real,
               "ToleranceMinOk" real, "ToleranceMaxOk" real, "DurationGood" int, "DurationOk" int,
               "MultiYearMinGood" int, "MultiYearMinOk" int, "SuddennessOkFromValue" real, "SuddennessOkToValue" real,
               "SuddennessGoodFromValue" real, "SuddennessGoodToValue" real, "SuddennessOkMaxDays" int, "SuddennessGoodMaxDays" int)
LANGUAGE sql STABLE AS $$
    SELECT g.ThresholdID, g.DataInstanceID, g.ToleranceMinGood, g.ToleranceMaxGood, g.ToleranceMinOk, g.ToleranceMaxOk,
           g.DurationGood, g.DurationOk, g.MultiYearMinGood, g.MultiYearMinOk, g.SuddennessOkFromValue, g.SuddennessOkToValue,
           g.SuddennessGoodFromValue, g.SuddennessGoodToValue, g.SuddennessOkMaxDays, g.SuddennessGoodMaxDays
    FROM FS_InvasiveRuleSet g
    JOIN ModelRun_Scenario s ON s.InvDetID = g.InvDetID
    JOIN ModelRun_Runs r ON r.ScenarioID = s.ScenarioID
    WHERE g.PMID = spFS_GetInvasiveIdRuleSet.PMID AND r.RunID = spFS_GetInvasiveIdRuleSet.RunID
$$;

CREATE FUNCTION spFS_GetInvasiveLocationWeights(PMID int, RunID int)
RETURNS TABLE ("SpatialLocationID" int, "LocationWeight" real)
LANGUAGE sql STABLE AS $$
    SELECT w.SpatialLocationID, w.LocationWeight
    FROM FS_InvasiveLocationWeights w
    JOIN ModelRun_Scenario s ON s.InvDetID = w.InvDetID
    JOIN ModelRun_Runs r ON r.ScenarioID = s.ScenarioID
    WHERE w.PMID = spFS_GetInvasiveLocationWeights.PMID AND r.RunID = spFS_GetInvasiveLocationWeights.RunID
    ORDER BY w.SpatialLocationID
$$;

CREATE FUNCTION spFS_CopyFSOut_InvasiveDeterrence()
RETURNS TABLE ("RunID" int, "PmID" int, "LocationID" int, "Date" timestamp, "SalinityDay" real,
               "SalinityRunningAvgOk" real, "SalinityRunningAvgGood" real, "SuddennessPoorToOk" boolean,
               "SuddennessOkToGood" boolean, "ColorID" int)
LANGUAGE sql STABLE AS $$
    SELECT RunID, PmID, LocationID, Date, SalinityDay, SalinityRunningAvgOk, SalinityRunningAvgGood,
           SuddennessPoorToOk, SuddennessOkToGood, ColorID
    FROM FSOut_InvasiveDeterrence WHERE false
$$;

-- <R><a>RunID</a><b>PmID</b><c>LocationID</c><d>dd/Mon/yyyy</d><e>SalinityDay</e>
-- <f>SalinityRunningAvgOk</f><g>SalinityRunningAvgGood</g><h>SuddennessPoorToOk</h>
-- <i>SuddennessOkToGood</i><j>ColorID</j></R>; e-i absent when null.
CREATE FUNCTION spFS_XMLBulkSaveInvasiveDeterrenceOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_InvasiveDeterrence (RunID, PmID, LocationID, Date, SalinityDay, SalinityRunningAvgOk,
                                          SalinityRunningAvgGood, SuddennessPoorToOk, SuddennessOkToGood, ColorID)
    SELECT a, b, c, to_date(d, 'DD/Mon/YYYY'), e, f, g, h, i, j
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c int PATH 'c', d text PATH 'd', e real PATH 'e',
                          f real PATH 'f', g real PATH 'g', h boolean PATH 'h', i boolean PATH 'i', j int PATH 'j')
$$;

CREATE FUNCTION spInvasiveDeterrenceDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_InvasiveDeterrence o WHERE o.RunID = spInvasiveDeterrenceDelete.RunID AND o.PmID = spInvasiveDeterrenceDelete.PMID;
    SELECT eft_DeltaColoursDelete(spInvasiveDeterrenceDelete.RunID, spInvasiveDeterrenceDelete.PMID);
$$;

-- ---------------------------------------------------------------------------------------------
-- Splittail spawning habitat extent SS1 (PMID 256): Yolo Bypass flow (the model adds the flow
-- places 85 and 316 and writes its rows under 317) -> inundated rearing area (FS_SplittailRearingArea
-- curve, flow X cfs -> area Y); each day's share of spawning (normal around MeanSpawnDate) times
-- the smallest share of the largest area over the next SurvivalPeriod days, summed over the
-- period of interest; higher is better.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_SplittailRuleSet (
    PMID                  int PRIMARY KEY,
    MeanSpawnDate         date NOT NULL,     -- month and day
    SpawnDateSd           real NOT NULL,     -- days
    SurvivalPeriod        int NOT NULL,      -- days
    ARollGoodOkTransValue real NOT NULL,
    ARollOkBadTransValue  real NOT NULL,
    ThresholdId           int NOT NULL,
    DataInstanceID        int NOT NULL
);

CREATE TABLE FS_SplittailRearingArea (
    PMID int NOT NULL,
    X    real NOT NULL,
    Y    real NOT NULL,
    PRIMARY KEY (PMID, X)
);

-- Filled by SqlBulkCopy from the structure below, column by column in this order.
CREATE TABLE FSOut_SS1SpawningHabitatExtent (
    RunID                 int NOT NULL,
    LocationID            int NOT NULL,
    Date                  timestamp NOT NULL,
    Flow                  real,
    ProportionAMax        real,
    MinProportionAMaxS    real,
    SpawnProportion       real,
    MinABySpawnProportion real,
    SS1                   real
);

CREATE FUNCTION spFS_GetSplittailRuleSet(PMID int, RunID int)
RETURNS TABLE ("MeanSpawnDate" timestamp, "SpawnDateSd" real, "SurvivalPeriod" int, "ARollGoodOkTransValue" real,
               "ARollOkBadTransValue" real, "ThresholdId" int, "DataInstanceID" int)
LANGUAGE sql STABLE AS $$
    SELECT MeanSpawnDate, SpawnDateSd, SurvivalPeriod, ARollGoodOkTransValue, ARollOkBadTransValue, ThresholdId, DataInstanceID
    FROM FS_SplittailRuleSet r WHERE r.PMID = spFS_GetSplittailRuleSet.PMID
$$;

-- In ascending flow (the model searches X in order).
CREATE FUNCTION SpFS_GetSplittailRearingArea(PMID int, RunID int)
RETURNS TABLE ("X" real, "Y" real)
LANGUAGE sql STABLE AS $$
    SELECT X, Y FROM FS_SplittailRearingArea a WHERE a.PMID = SpFS_GetSplittailRearingArea.PMID ORDER BY X
$$;

CREATE FUNCTION spFS_CopyFSOut_Splittail()
RETURNS TABLE ("RunID" int, "LocationID" int, "Date" timestamp, "Flow" real, "ProportionAMax" real,
               "MinProportionAMaxS" real, "SpawnProportion" real, "MinABySpawnProportion" real, "SS1" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, LocationID, Date, Flow, ProportionAMax, MinProportionAMaxS, SpawnProportion, MinABySpawnProportion, SS1
    FROM FSOut_SS1SpawningHabitatExtent WHERE false
$$;

CREATE FUNCTION spSplittailDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_SS1SpawningHabitatExtent o WHERE o.RunID = spSplittailDelete.RunID;
    SELECT eft_DeltaColoursDelete(spSplittailDelete.RunID, spSplittailDelete.PMID);
$$;

-- ---------------------------------------------------------------------------------------------
-- Chinook delta smolt (CSDeltaSmolt, PMIDs 270-284): three measures per model PMID, rearing
-- (CH7), predation (CH9) and thermal (CH10), each with a threshold set whose PMID takes its
-- colours; routes through the Delta with their flow and temperature places, rearing data, and
-- per flow place the velocity (152) and warming (252) curves. The smolt timing is the Chinook
-- time definition of life history 4 (spCSTimeDefs, with the Chinook models).
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_CSSmoltDeltaMeasures (
    PMID        int NOT NULL,     -- the model's PMID
    MeasureNum  int NOT NULL,     -- 7 rearing, 9 predation, 10 thermal
    ThresholdID int NOT NULL,     -- SummaryOut_PMThresholds.ID: Day*, ARoll* limits, PMID of the measure
    PRIMARY KEY (PMID, MeasureNum)
);

CREATE TABLE FS_CSSmoltDeltaRoutes (
    PMID           int NOT NULL,
    RouteID        int NOT NULL,
    LocationID     int NOT NULL,   -- flow place (and key of its curves)
    TempLocationID int NOT NULL,   -- water temperature place
    Proportion     real NOT NULL,  -- share of smolts taking the route
    PRIMARY KEY (PMID, RouteID)
);

CREATE TABLE FS_CSSmoltDeltaRearingData (
    PMID               int NOT NULL,
    RouteID            int NOT NULL,
    RearingAcres       real NOT NULL,
    MaxRearingVelocity real NOT NULL,   -- ft/s
    LengthMiles        real NOT NULL,
    PredationRate      real NOT NULL,   -- share lost per day of travel
    ThermalLimitC      real NOT NULL,
    ThermalRate        real NOT NULL,   -- share lost per day and degree above the limit
    PRIMARY KEY (PMID, RouteID)
);

CREATE TABLE Physical_RearingArea (
    DataInstanceID int NOT NULL,    -- 152 velocity (ft/s), 252 warming along the route (deg C)
    LocationID     int NOT NULL,
    Flow           real NOT NULL,   -- cfs
    Value          real NOT NULL,
    PRIMARY KEY (DataInstanceID, LocationID, Flow)
);

-- Filled by SqlBulkCopy from the structure below, column by column in this order.
CREATE TABLE FSOut_CSSmoltDeltaPMs (
    RunID            int NOT NULL,
    PMID             int NOT NULL,
    MeasurePMID      int NOT NULL,
    Date             timestamp NOT NULL,
    WaterYear        int NOT NULL,
    IsLifeHistRollup boolean NOT NULL,
    Weight           double precision,
    Value            double precision,
    ColorID          int
);
CREATE INDEX FSOut_CSSmoltDeltaPMs_Run ON FSOut_CSSmoltDeltaPMs (RunID, PMID);

CREATE FUNCTION eft_SmoltThresholds(nPMID int, nMeasure int)
RETURNS TABLE ("ThresholdID" int, "PMID" int, "DayGoodOk" real, "DayOkBad" real, "AnnualGoodOk" real, "AnnualOkBad" real)
LANGUAGE sql STABLE AS $$
    SELECT t.ID, t.PMID, t.DayGoodOk, t.DayOkBad, t.ARollGoodOkTransValue, t.ARollOkBadTransValue
    FROM FS_CSSmoltDeltaMeasures m JOIN SummaryOut_PMThresholds t ON t.ID = m.ThresholdID
    WHERE m.PMID = nPMID AND m.MeasureNum = nMeasure
$$;

CREATE FUNCTION spCSSmoltDeltaRearingThresholds(RunID int, PMID int)
RETURNS TABLE ("ThresholdID" int, "PMID" int, "DayGoodOk" real, "DayOkBad" real, "AnnualGoodOk" real, "AnnualOkBad" real)
LANGUAGE sql STABLE AS $$ SELECT * FROM eft_SmoltThresholds(spCSSmoltDeltaRearingThresholds.PMID, 7) $$;

CREATE FUNCTION spCSSmoltDeltaPredationThresholds(RunID int, PMID int)
RETURNS TABLE ("ThresholdID" int, "PMID" int, "DayGoodOk" real, "DayOkBad" real, "AnnualGoodOk" real, "AnnualOkBad" real)
LANGUAGE sql STABLE AS $$ SELECT * FROM eft_SmoltThresholds(spCSSmoltDeltaPredationThresholds.PMID, 9) $$;

CREATE FUNCTION spCSSmoltDeltaThermalThresholds(RunID int, PMID int)
RETURNS TABLE ("ThresholdID" int, "PMID" int, "DayGoodOk" real, "DayOkBad" real, "AnnualGoodOk" real, "AnnualOkBad" real)
LANGUAGE sql STABLE AS $$ SELECT * FROM eft_SmoltThresholds(spCSSmoltDeltaThermalThresholds.PMID, 10) $$;

CREATE FUNCTION spCSSmoltDeltaRoutes(RunID int, PMID int)
RETURNS TABLE ("RouteID" int, "LocationID" int, "TempLocationID" int, "Proportion" real)
LANGUAGE sql STABLE AS $$
    SELECT RouteID, LocationID, TempLocationID, Proportion FROM FS_CSSmoltDeltaRoutes r
    WHERE r.PMID = spCSSmoltDeltaRoutes.PMID ORDER BY RouteID
$$;

CREATE FUNCTION spCSSmoltDeltaRearingData(RunID int, PMID int)
RETURNS TABLE ("RouteID" int, "RearingAcres" real, "MaxRearingVelocity" real, "LengthMiles" real, "PredationRate" real,
               "ThermalLimitC" real, "ThermalRate" real)
LANGUAGE sql STABLE AS $$
    SELECT RouteID, RearingAcres, MaxRearingVelocity, LengthMiles, PredationRate, ThermalLimitC, ThermalRate
    FROM FS_CSSmoltDeltaRearingData d WHERE d.PMID = spCSSmoltDeltaRearingData.PMID ORDER BY RouteID
$$;

CREATE FUNCTION spPhysical_LoadRearingArea(DataInstanceID int)
RETURNS TABLE ("LocationID" int, "Flow" real, "Value" real)
LANGUAGE sql STABLE AS $$
    SELECT LocationID, Flow, Value FROM Physical_RearingArea a
    WHERE a.DataInstanceID = spPhysical_LoadRearingArea.DataInstanceID ORDER BY LocationID, Flow
$$;

CREATE FUNCTION spFS_CopyFSOut_CSSmoltDeltaPMs()
RETURNS TABLE ("RunID" int, "PMID" int, "MeasurePMID" int, "Date" timestamp, "WaterYear" int, "IsLifeHistRollup" boolean,
               "Weight" double precision, "Value" double precision, "ColorID" int)
LANGUAGE sql STABLE AS $$
    SELECT RunID, PMID, MeasurePMID, Date, WaterYear, IsLifeHistRollup, Weight, Value, ColorID FROM FSOut_CSSmoltDeltaPMs WHERE false
$$;

-- The run's rows of the model PMID and the annual colours of its measures.
CREATE FUNCTION spCSSmoltDeltaPMsDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_CSSmoltDeltaPMs o WHERE o.RunID = spCSSmoltDeltaPMsDelete.RunID AND o.PMID = spCSSmoltDeltaPMsDelete.PMID;
    SELECT eft_DeltaColoursDelete(spCSSmoltDeltaPMsDelete.RunID, t.PMID)
    FROM FS_CSSmoltDeltaMeasures m JOIN SummaryOut_PMThresholds t ON t.ID = m.ThresholdID
    WHERE m.PMID = spCSSmoltDeltaPMsDelete.PMID;
$$;
