-- The run pipeline: Models > Run... (RunModelsDialog), the model settings dialog, RunController
-- (scenario, run status) and the physical data the run loads (PhysicalModels Flow,
-- WaterTemperature, EC with X2, Stage). Conventions: stubs/SqlServer/README.md.

-- Places that carry physical data or model results. River miles locate a place on the
-- Sacramento River (PointRM, and the reach RMStart-RMEnd it stands for).
CREATE TABLE Locations (
    LocationID         int PRIMARY KEY,
    LocationName       varchar(200) NOT NULL,
    EcoRegionDisplayID int REFERENCES EcoRegions,
    PointRM            real,
    RMStart            real,
    RMEnd              real
);

-- Daily time series, one row per data set, place and day (stage may hold several readings a day).
-- Values are in the data set's units (DataInstances.Units).
CREATE TABLE DataImport_Flow (
    DataInstanceID   int NOT NULL,
    LocationID       int NOT NULL REFERENCES Locations,
    Date             timestamp NOT NULL,
    WaterYear        int NOT NULL,
    Discharge        real,
    QTidallyFiltered real,
    PRIMARY KEY (DataInstanceID, LocationID, Date)
);

CREATE TABLE DataImport_Temperature (
    DataInstanceID   int NOT NULL,
    LocationID       int NOT NULL REFERENCES Locations,
    Date             timestamp NOT NULL,
    WaterYear        int NOT NULL,
    WaterTemperature real,
    PRIMARY KEY (DataInstanceID, LocationID, Date)
);

CREATE TABLE DataImport_EC (
    DataInstanceID int NOT NULL,
    LocationID     int NOT NULL REFERENCES Locations,
    Date           timestamp NOT NULL,
    WaterYear      int NOT NULL,
    EC_UMHOS_CM    double precision,
    PRIMARY KEY (DataInstanceID, LocationID, Date)
);

CREATE TABLE DataImport_Stage (
    DataInstanceID int NOT NULL,
    LocationID     int NOT NULL REFERENCES Locations,
    Date           timestamp NOT NULL,
    WaterYear      int NOT NULL,
    Stage_FT       real,
    PRIMARY KEY (DataInstanceID, LocationID, Date)
);

-- EC to salinity coefficients per place and water-year type; water-year types; EC regressions
-- between places (EC at Y from EC at X); the stations X2 is interpolated along, seaward first.
CREATE TABLE DataImport_EcToTds (
    LocationID      int NOT NULL,
    WaterYearTypeID int NOT NULL,
    Coefficient     real NOT NULL,
    Intercept       real NOT NULL,
    PRIMARY KEY (LocationID, WaterYearTypeID)
);

CREATE TABLE Data_WaterYearLookup (
    WaterYear     int PRIMARY KEY,
    WaterYrTypeID int NOT NULL          -- 1 wet, 2 above normal, 3 below normal, 4 dry, 5 critical
);

CREATE TABLE DataImport_EcLocationRegressions (
    YLocationID   int NOT NULL,
    XLocationID   int NOT NULL,
    AdjR2         real NOT NULL,
    Intercept     real NOT NULL,
    x1Coefficient real NOT NULL,
    x2Coefficient real NOT NULL,
    PRIMARY KEY (YLocationID, XLocationID)
);

CREATE TABLE Data_X2Route (
    DataKindID int NOT NULL,
    LocationID int NOT NULL REFERENCES Locations,
    RKI        real NOT NULL,           -- river kilometre from the Golden Gate
    SortOrder  int NOT NULL,
    PRIMARY KEY (DataKindID, LocationID)
);

-- Daily X2 of a run (EC.CalculateX2).
CREATE TABLE FSOut_X2 (
    RunID        int NOT NULL,
    Date         timestamp NOT NULL,
    X2           real,
    FromRKI      real,
    FromSalinity real,
    ToRKI        real,
    ToSalinity   real
);
CREATE INDEX FSOut_X2_Run ON FSOut_X2 (RunID, Date);

-- Model settings: the physical data each PM needs per model variant (1 historical = observed
-- data kinds 1, 2, 500, 503; 2 = estimated kinds 3, 4, 501, 504), and PMs that run together.
CREATE TABLE PM_PhysicalNeeds (
    IndicatorID     int NOT NULL,
    ModelVariantID  int NOT NULL,
    NeedsDataKindID int NOT NULL,
    PRIMARY KEY (IndicatorID, ModelVariantID, NeedsDataKindID)
);

CREATE TABLE PM_Dependencies (
    PMID           int PRIMARY KEY,
    PMDependencyID int NOT NULL
);

-- ---------------------------------------------------------------------------------------------
-- Run dialog

-- Runs not archived, with their scenario.
CREATE FUNCTION spUINonArchivedRuns()
RETURNS TABLE ("RunID" int, "ScenarioID" int, "ScenarioName" varchar, "ScenarioDescription" text,
               "SimStartDate" timestamp, "SimEndDate" timestamp)
LANGUAGE sql STABLE AS $$
    SELECT r.RunID, s.ScenarioID, s.ScenName, s.ScenDescription, r.SimStart, r.SimEnd
    FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    WHERE NOT r.IsArchive
    ORDER BY s.ScenName, r.RunID
$$;

-- The first and last day of the scenario's flows (one row; nulls when it has none).
CREATE FUNCTION spUIGetFlowDateRanges(InScenarioID int)
RETURNS TABLE ("FlowDateMin" timestamp, "FlowDateMax" timestamp)
LANGUAGE sql STABLE AS $$
    SELECT min(f.Date), max(f.Date)
    FROM ModelRun_Scenario s JOIN DataImport_Flow f ON f.DataInstanceID = s.FlowID
    WHERE s.ScenarioID = InScenarioID
$$;

CREATE FUNCTION spUIUpdateRunDates(InRunID int, InDateStart timestamp, InDateEnd timestamp)
RETURNS void LANGUAGE sql AS $$
    UPDATE ModelRun_Runs SET SimStart = InDateStart, SimEnd = InDateEnd WHERE RunID = InRunID
$$;

-- ---------------------------------------------------------------------------------------------
-- Model settings dialog

CREATE FUNCTION spUIGetFilterParentMenuData()
RETURNS TABLE ("ID" int, "MenuName" varchar)
LANGUAGE sql STABLE AS $$
    SELECT ID, MenuName FROM IndicatorGroupCategories ORDER BY ID
$$;

CREATE FUNCTION spUIGetPMPhysicalNeeds()
RETURNS TABLE ("IndicatorID" int, "ModelVariantID" int, "NeedsDataKindID" int)
LANGUAGE sql STABLE AS $$
    SELECT IndicatorID, ModelVariantID, NeedsDataKindID FROM PM_PhysicalNeeds
    ORDER BY IndicatorID, ModelVariantID, NeedsDataKindID
$$;

CREATE FUNCTION spUIGetPMDependencies()
RETURNS TABLE ("PMID" int, "PMDepencencyID" int)
LANGUAGE sql STABLE AS $$
    SELECT PMID, PMDependencyID FROM PM_Dependencies ORDER BY PMDependencyID, PMID
$$;

-- PMs the scenario can run: every physical data kind the PM needs (for the scenario's variant:
-- observed data = 1, estimated = 2) is among the scenario's data sets.
CREATE FUNCTION spUIGetPMsAvailable(ScenarioID int)
RETURNS TABLE ("IndicatorID" int)
LANGUAGE sql STABLE AS $$
    WITH scen AS (
        SELECT s.*, CASE WHEN s.IsUsingObservedData THEN 1 ELSE 2 END AS Variant
        FROM ModelRun_Scenario s WHERE s.ScenarioID = spUIGetPMsAvailable.ScenarioID),
    kinds AS (
        SELECT d.DataKindID FROM scen JOIN DataInstances d
            ON d.DataInstanceID IN (scen.FlowID, scen.WaterTemperatureID, scen.SedimentID, scen.ECID, scen.StageID))
    SELECT i.IndicatorID FROM Indicators i, scen
    WHERE NOT EXISTS (SELECT 1 FROM PM_PhysicalNeeds n
                      WHERE n.IndicatorID = i.IndicatorID AND n.ModelVariantID = scen.Variant
                        AND n.NeedsDataKindID NOT IN (SELECT DataKindID FROM kinds))
    ORDER BY i.IndicatorSortOrder, i.IndicatorID
$$;

-- ---------------------------------------------------------------------------------------------
-- RunController

CREATE FUNCTION spRunController_LoadScenario(ScenID int)
RETURNS TABLE ("ScenarioID" int, "ScenName" varchar, "ScenDescription" text, "CreatedDate" timestamp,
               "UserName" varchar, "UserID" int, "IsUsingObservedData" boolean,
               "FlowID" int, "WaterTemperatureID" int, "SedimentID" int, "CSID" int, "MeanderMigrationID" int,
               "ECID" int, "StageID" int, "FreemontCottonID" int, "BASWID" int, "LWDID" int, "GSturgeonID" int,
               "TWID" int, "DeltaSmeltID" int, "InvDetID" int, "LSID" int)
LANGUAGE sql STABLE AS $$
    SELECT s.ScenarioID, s.ScenName, s.ScenDescription, s.CreatedDate, u.UserName, s.UserID, s.IsUsingObservedData,
           s.FlowID, s.WaterTemperatureID, s.SedimentID, s.CSID, s.MeanderMigrationID,
           s.ECID, s.StageID, s.FreemontCottonID, s.BASWID, s.LWDID, s.GSturgeonID,
           s.TWID, s.DeltaSmeltID, s.InvDetID, s.LSID
    FROM ModelRun_Scenario s LEFT JOIN User_Users u ON u.ID = s.UserID
    WHERE s.ScenarioID = ScenID
$$;

-- Empty DataOut_MetaData_ScenDetails, columns in table order (SqlBulkCopy matches by ordinal).
CREATE FUNCTION spUI_CopyDataOutMetaDataScenDetails()
RETURNS TABLE ("RunID" int, "DataKindID" int, "MetaDataTypeID" int, "DataInst_ThreshID" int,
               "IsDefinedByDataInstanceID" boolean, "IsDefinedByThresholdID" boolean)
LANGUAGE sql STABLE AS $$
    SELECT RunID, DataKindID, MetaDataTypeID, DataInst_ThreshID, IsDefinedByDataInstanceID, IsDefinedByThresholdID
    FROM DataOut_MetaData_ScenDetails WHERE false
$$;

CREATE FUNCTION spRunController_UpdateRunStatus(InRunID int, InIsCompleted boolean, InDateCompleted timestamp)
RETURNS void LANGUAGE sql AS $$
    UPDATE ModelRun_Runs SET IsCompleted = InIsCompleted, DateCompleted = InDateCompleted WHERE RunID = InRunID
$$;

-- ---------------------------------------------------------------------------------------------
-- Physical data. Dates are optional: without them the whole data set comes back. Rows come in
-- date order; SortOrder numbers the days (date order within a place).

CREATE FUNCTION spPhysical_LoadFlows(DataInstanceID int, dtStart timestamp DEFAULT NULL, dtEnd timestamp DEFAULT NULL)
RETURNS TABLE ("LocationID" int, "Date" timestamp, "WaterYear" int, "Discharge" real,
               "QTidallyFiltered" real, "SortOrder" int)
LANGUAGE sql STABLE AS $$
    SELECT f.LocationID, f.Date, f.WaterYear, f.Discharge, f.QTidallyFiltered, (f.Date::date - DATE '1900-01-01')
    FROM DataImport_Flow f
    WHERE f.DataInstanceID = spPhysical_LoadFlows.DataInstanceID
      AND (dtStart IS NULL OR f.Date >= dtStart) AND (dtEnd IS NULL OR f.Date <= dtEnd)
    ORDER BY f.Date, f.LocationID
$$;

CREATE FUNCTION spPhysical_LoadUniqueFlowLocations(DataInstanceID int)
RETURNS TABLE ("LocationID" int, "LocationName" varchar, "PointRM" real, "RMStart" real, "RMEnd" real)
LANGUAGE sql STABLE AS $$
    SELECT l.LocationID, l.LocationName, l.PointRM, l.RMStart, l.RMEnd FROM Locations l
    WHERE l.LocationID IN (SELECT LocationID FROM DataImport_Flow f WHERE f.DataInstanceID = spPhysical_LoadUniqueFlowLocations.DataInstanceID)
    ORDER BY l.LocationID
$$;

-- Temperatures in the data set's units (WaterTemperature) and in degrees Celsius (WaterTempC).
CREATE FUNCTION spPhysical_LoadTemperatures(DataInstanceID int, dtStart timestamp DEFAULT NULL, dtEnd timestamp DEFAULT NULL)
RETURNS TABLE ("LocationID" int, "Date" timestamp, "WaterYear" int, "WaterTemperature" real,
               "WaterTempC" real, "SortOrder" int)
LANGUAGE sql STABLE AS $$
    SELECT t.LocationID, t.Date, t.WaterYear, t.WaterTemperature,
           CASE WHEN d.Units LIKE '%F%' THEN ((t.WaterTemperature - 32) * 5 / 9)::real ELSE t.WaterTemperature END,
           (t.Date::date - DATE '1900-01-01')
    FROM DataImport_Temperature t JOIN DataInstances d ON d.DataInstanceID = t.DataInstanceID
    WHERE t.DataInstanceID = spPhysical_LoadTemperatures.DataInstanceID
      AND (dtStart IS NULL OR t.Date >= dtStart) AND (dtEnd IS NULL OR t.Date <= dtEnd)
    ORDER BY t.Date, t.LocationID
$$;

CREATE FUNCTION spPhysical_LoadUniqueTempLocations(DataInstanceID int)
RETURNS TABLE ("LocationID" int, "LocationName" varchar, "PointRM" real, "RMStart" real, "RMEnd" real)
LANGUAGE sql STABLE AS $$
    SELECT l.LocationID, l.LocationName, l.PointRM, l.RMStart, l.RMEnd FROM Locations l
    WHERE l.LocationID IN (SELECT LocationID FROM DataImport_Temperature t WHERE t.DataInstanceID = spPhysical_LoadUniqueTempLocations.DataInstanceID)
    ORDER BY l.LocationID
$$;

CREATE FUNCTION spPhysical_LoadEC(DataInstanceID int, dtStart timestamp DEFAULT NULL, dtEnd timestamp DEFAULT NULL)
RETURNS TABLE ("LocationID" int, "Date" timestamp, "WaterYear" int, "EC_UMHOS_CM" double precision, "SortOrder" int)
LANGUAGE sql STABLE AS $$
    SELECT e.LocationID, e.Date, e.WaterYear, e.EC_UMHOS_CM, (e.Date::date - DATE '1900-01-01')
    FROM DataImport_EC e
    WHERE e.DataInstanceID = spPhysical_LoadEC.DataInstanceID
      AND (dtStart IS NULL OR e.Date >= dtStart) AND (dtEnd IS NULL OR e.Date <= dtEnd)
    ORDER BY e.Date, e.LocationID
$$;

CREATE FUNCTION spPhysical_LoadUniqueECLocations(DataInstanceID int)
RETURNS TABLE ("LocationID" int, "LocationName" varchar, "PointRM" real, "RMStart" real, "RMEnd" real)
LANGUAGE sql STABLE AS $$
    SELECT l.LocationID, l.LocationName, l.PointRM, l.RMStart, l.RMEnd FROM Locations l
    WHERE l.LocationID IN (SELECT LocationID FROM DataImport_EC e WHERE e.DataInstanceID = spPhysical_LoadUniqueECLocations.DataInstanceID)
    ORDER BY l.LocationID
$$;

CREATE FUNCTION spPhysical_LoadStage(DataInstanceID int, dtStart timestamp DEFAULT NULL, dtEnd timestamp DEFAULT NULL)
RETURNS TABLE ("LocationID" int, "Date" timestamp, "WaterYear" int, "Stage_FT" real, "SortOrder" int)
LANGUAGE sql STABLE AS $$
    SELECT s.LocationID, s.Date, s.WaterYear, s.Stage_FT, (s.Date::date - DATE '1900-01-01')
    FROM DataImport_Stage s
    WHERE s.DataInstanceID = spPhysical_LoadStage.DataInstanceID
      AND (dtStart IS NULL OR s.Date >= dtStart) AND (dtEnd IS NULL OR s.Date <= dtEnd)
    ORDER BY s.Date, s.LocationID
$$;

CREATE FUNCTION spPhysical_LoadUniqueStageLocations(DataInstanceID int)
RETURNS TABLE ("LocationID" int, "LocationName" varchar, "PointRM" real, "RMStart" real, "RMEnd" real)
LANGUAGE sql STABLE AS $$
    SELECT l.LocationID, l.LocationName, l.PointRM, l.RMStart, l.RMEnd FROM Locations l
    WHERE l.LocationID IN (SELECT LocationID FROM DataImport_Stage s WHERE s.DataInstanceID = spPhysical_LoadUniqueStageLocations.DataInstanceID)
    ORDER BY l.LocationID
$$;

CREATE FUNCTION spGeneral_DataInstance_UnitsEtc(DataInstanceID int)
RETURNS TABLE ("DataInstanceID" int, "DataKindID" int, "Units" varchar)
LANGUAGE sql STABLE AS $$
    SELECT d.DataInstanceID, d.DataKindID, d.Units FROM DataInstances d
    WHERE d.DataInstanceID = spGeneral_DataInstance_UnitsEtc.DataInstanceID
$$;

CREATE FUNCTION spPhysical_LoadECToTDS()
RETURNS TABLE ("LocationID" int, "WaterYearTypeID" int, "Coefficient" real, "Intercept" real)
LANGUAGE sql STABLE AS $$
    SELECT LocationID, WaterYearTypeID, Coefficient, Intercept FROM DataImport_EcToTds ORDER BY LocationID, WaterYearTypeID
$$;

CREATE FUNCTION spPhysical_LoadWaterYear()
RETURNS TABLE ("WaterYear" int, "WaterYrTypeID" int)
LANGUAGE sql STABLE AS $$
    SELECT WaterYear, WaterYrTypeID FROM Data_WaterYearLookup ORDER BY WaterYear
$$;

CREATE FUNCTION spPhysical_LoadECRegression()
RETURNS TABLE ("YLocationID" int, "XLocationID" int, "AdjR2" real, "Intercept" real,
               "x1Coefficient" real, "x2Coefficient" real)
LANGUAGE sql STABLE AS $$
    SELECT YLocationID, XLocationID, AdjR2, Intercept, x1Coefficient, x2Coefficient
    FROM DataImport_EcLocationRegressions ORDER BY YLocationID, AdjR2 DESC
$$;

-- X2: the route's stations in order, and the run's daily X2.
CREATE FUNCTION spPhysical_GetX2_Route(DataKindID int)
RETURNS TABLE ("LocationID" int, "RKI" real)
LANGUAGE sql STABLE AS $$
    SELECT r.LocationID, r.RKI FROM Data_X2Route r WHERE r.DataKindID = spPhysical_GetX2_Route.DataKindID
    ORDER BY r.SortOrder, r.RKI
$$;

CREATE FUNCTION spFSX2Delete(RunID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_X2 x WHERE x.RunID = spFSX2Delete.RunID
$$;

CREATE FUNCTION spFS_CopyFSOut_X2()
RETURNS TABLE ("RunID" int, "Date" timestamp, "X2" real, "FromRKI" real, "FromSalinity" real,
               "ToRKI" real, "ToSalinity" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, Date, X2, FromRKI, FromSalinity, ToRKI, ToSalinity FROM FSOut_X2 WHERE false
$$;

-- <InsertRows><R><a>RunID</a><b>dd/Mon/yyyy</b><c>X2</c><d>FromRKI</d><e>FromSalinity</e>
-- <f>ToRKI</f><g>ToSalinity</g></R>...</InsertRows>; null values come without their element.
CREATE FUNCTION spFS_XMLBulkSaveX2Output(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_X2 (RunID, Date, X2, FromRKI, FromSalinity, ToRKI, ToSalinity)
    SELECT x.a, to_date(x.b, 'DD/Mon/YYYY'), x.c, x.d, x.e, x.f, x.g
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b text PATH 'b', c real PATH 'c', d real PATH 'd',
                          e real PATH 'e', f real PATH 'f', g real PATH 'g') AS x
$$;
