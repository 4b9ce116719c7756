-- The six Chinook salmon models (FSModels CCSBase family): WUA spawning (PMIDs 202-206), WUA
-- rearing (207-211), egg-to-fry survival (212-216), juvenile stranding (217-221), redd scour
-- (222-226) and redd dewatering (227-231). Settings tables, output tables and one function per
-- procedure DataMasterFSModels calls for them. Conventions: stubs/SqlServer/README.md.
-- A model's reaches are its FS_Locations rows (400_rollup_common.sql). A reach's daily flow and
-- water temperature come from the run's scenario (ModelRun_Runs -> ModelRun_Scenario .FlowID /
-- .WaterTemperatureID, 200_run_pipeline.sql): the mean over the stations (Locations.PointRM)
-- inside the reach's river miles widened by its tolerance, or the nearest station when none lies
-- inside, over the run's simulation period.
-- Colours: 1 green, 2 yellow, 3 red, -1111 not applicable, -9999 not set.
-- Species: 1 fall-run, 2 late-fall-run, 3 winter-run, 4 spring-run.

-- ---------------------------------------------------------------------------------------------
-- Settings
-- ---------------------------------------------------------------------------------------------

-- One row per Chinook PM: its species, threshold set (SummaryOut_PMThresholds.ID; Day* rate a
-- day, ARoll*/Trans* a year), timing set (FS_CSTimeDef), the ATU set (thermal units to
-- emergence), WUA curves (FS_CSWUA) and the model's own table (egg survival curve, stranding
-- relation or dewatering grid).
CREATE TABLE FS_CSSettings (
    PMID                  int PRIMARY KEY,
    SpeciesID             int NOT NULL,
    ThresholdID           int NOT NULL,
    TimeDefDataInstanceID int NOT NULL,
    ATUDataInstanceID     int NOT NULL,
    ATUsToEmergence       real NOT NULL,      -- degree-C days from spawning to emergence
    WUADataInstanceID     int,
    DataInstanceID        int
);

-- Timing per life history (1 spawning, 2 incubation, 3 rearing): periods given by month and
-- day (the year is a reference year; a period running past 31 December ends in the next year),
-- the share of the life history in each, and the water-year step of days before October.
CREATE TABLE FS_CSTimeDef (
    DataInstanceID int NOT NULL,
    LifeHistoryID  int NOT NULL,
    SortOrder      int NOT NULL,
    StartDate      timestamp NOT NULL,
    EndDate        timestamp NOT NULL,
    Proportion     real NOT NULL,
    WaterYearAdd   int NOT NULL DEFAULT 0,
    PRIMARY KEY (DataInstanceID, LifeHistoryID, SortOrder)
);

-- Longest stay in a life history (2: incubation, 3: rearing), in days.
CREATE TABLE FS_CSTimeDefDuration (
    DataInstanceID    int NOT NULL,
    LifeHistoryID     int NOT NULL,
    DaysInLifeHistory int NOT NULL,
    PRIMARY KEY (DataInstanceID, LifeHistoryID)
);

-- Weighted usable area (ft2) of a reach against flow (cfs), per life history (1 spawning, 3 rearing).
CREATE TABLE FS_CSWUA (
    DataInstanceID  int NOT NULL,
    ReachLocationID int NOT NULL,
    LifeHistoryID   int NOT NULL,
    Q               real NOT NULL,
    Value           real NOT NULL,
    PRIMARY KEY (DataInstanceID, ReachLocationID, LifeHistoryID, Q)
);

-- Spawning-gravel scalars of a sediment data set (ModelRun_Scenario.SedimentID) per reach and
-- water year (the share of the spawning WUA left that year).
CREATE TABLE FS_CSWUAScalars (
    DataInstanceID  int NOT NULL,
    ReachLocationID int NOT NULL,
    WaterYear       int NOT NULL,
    WUAScalar       real NOT NULL,
    PRIMARY KEY (DataInstanceID, ReachLocationID, WaterYear)
);

-- Daily egg survival by water temperature (C), per species.
CREATE TABLE FS_CSEggDef (
    DataInstanceID      int NOT NULL,
    SpeciesID           int NOT NULL,
    Temperature         real NOT NULL,
    SurvivingProportion real NOT NULL,
    PRIMARY KEY (DataInstanceID, Temperature)
);

-- Juvenile stranding per reach: the day-to-day flow drop (cfs) that strands every juvenile in
-- the reach; a smaller drop strands its share of them.
CREATE TABLE FS_CSStranding (
    ReachLocationID int PRIMARY KEY,
    FullStrandingDrop real NOT NULL
);

-- Redd dewatering grid per reach: share of the redds made at SpawningQ left dry when the flow
-- falls to MinIncubationQ (a triangle: for each spawning flow, the minimum flows up to the next
-- lower spawning flow).
CREATE TABLE FS_CSReddDewater (
    DataInstanceID  int NOT NULL,
    ReachLocationID int NOT NULL,
    SpawningQ       int NOT NULL,
    MinIncubationQ  int NOT NULL,
    ProportionLost  double precision NOT NULL,
    PRIMARY KEY (DataInstanceID, ReachLocationID, SpawningQ, MinIncubationQ)
);

-- ---------------------------------------------------------------------------------------------
-- Outputs (daily rows, and one IsLifeHistRollup row per reach and water year)
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FSOut_CSWUASpawning (
    RunID int NOT NULL, LocationID int NOT NULL, SpeciesID int NOT NULL, Date timestamp NOT NULL,
    IsLifeHistRollup boolean NOT NULL, WaterYear int, Flow real, Weight real, WUA_SqFt real, ColorID int);
CREATE INDEX FSOut_CSWUASpawning_Run ON FSOut_CSWUASpawning (RunID, SpeciesID);

CREATE TABLE FSOut_CSWUARearing (
    RunID int NOT NULL, LocationID int NOT NULL, SpeciesID int NOT NULL, Date timestamp NOT NULL,
    IsLifeHistRollup boolean NOT NULL, WaterYear int, Flow real, Weight real, WUA_SqFt double precision,
    CumulativePM double precision, ColorID int);
CREATE INDEX FSOut_CSWUARearing_Run ON FSOut_CSWUARearing (RunID, SpeciesID);

CREATE TABLE FSOut_CSEggSurvival (
    RunID int NOT NULL, LocationID int NOT NULL, SpeciesID int NOT NULL, Date timestamp NOT NULL,
    WaterYear int, IsLifeHistRollup boolean NOT NULL, Weight real, WaterTempC real, EggToFrySurvival real,
    ColorID int, EmergenceDate timestamp);
CREATE INDEX FSOut_CSEggSurvival_Run ON FSOut_CSEggSurvival (RunID, SpeciesID);

CREATE TABLE FSOut_CSJuvStranding (
    RunID int NOT NULL, LocationID int NOT NULL, SpeciesID int NOT NULL, Date timestamp NOT NULL,
    IsLifeHistRollup boolean NOT NULL, WaterYear int, Flow double precision, Weight double precision,
    PotentialLost double precision, CumulativePM double precision, ColorID int);
CREATE INDEX FSOut_CSJuvStranding_Run ON FSOut_CSJuvStranding (RunID, SpeciesID);

CREATE TABLE FSOut_ReddScour (
    RunID int NOT NULL, LocationID int NOT NULL, SpeciesID int NOT NULL, Date timestamp NOT NULL,
    Flow real, WaterYear int, IsLifeHistRollup boolean NOT NULL, Weight real, CumulativePM real, ColorID int);
CREATE INDEX FSOut_ReddScour_Run ON FSOut_ReddScour (RunID, SpeciesID);

CREATE TABLE FSOut_CSReddDewater (
    RunID int NOT NULL, LocationID int NOT NULL, SpeciesID int NOT NULL, Date timestamp NOT NULL,
    IsLifeHistRollup boolean NOT NULL, WaterYear int, Flow double precision, Weight double precision,
    ProportionLost double precision, CumulativePM double precision, ColorID int);
CREATE INDEX FSOut_CSReddDewater_Run ON FSOut_CSReddDewater (RunID, SpeciesID);

-- ---------------------------------------------------------------------------------------------
-- Helpers
-- ---------------------------------------------------------------------------------------------

-- Water year of a day: October to December count to the next calendar year.
CREATE FUNCTION cs_WaterYear(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
    SELECT extract(year FROM d)::int + CASE WHEN extract(month FROM d) >= 10 THEN 1 ELSE 0 END
$$;

-- Colour of a value against two limits: higher is better when bHigherIsBetter (green at or
-- above nGoodOk, yellow at or above nOkBad), else lower is better (green at or below nGoodOk,
-- yellow at or below nOkBad); red otherwise.
CREATE FUNCTION cs_Color(fValue double precision, fGoodOk double precision, fOkBad double precision, bHigherIsBetter boolean)
RETURNS int LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN fValue IS NULL THEN -9999
                WHEN bHigherIsBetter AND fValue >= fGoodOk THEN 1
                WHEN bHigherIsBetter AND fValue >= fOkBad THEN 2
                WHEN bHigherIsBetter THEN 3
                WHEN fValue <= fGoodOk THEN 1
                WHEN fValue <= fOkBad THEN 2
                ELSE 3 END
$$;

-- River miles of a reach: its model row (any PM), else its Locations row.
CREATE FUNCTION cs_ReachRange(nReach int)
RETURNS TABLE (RMDown real, RMUp real) LANGUAGE sql STABLE AS $$
    SELECT least(x.a, x.b), greatest(x.a, x.b) FROM (
        SELECT f.RMUp AS a, f.RMDown AS b, 0 AS k FROM FS_Locations f WHERE f.LocationID = nReach
        UNION ALL
        SELECT l.RMStart, l.RMEnd, 1 FROM Locations l WHERE l.LocationID = nReach) x
    WHERE x.a IS NOT NULL AND x.b IS NOT NULL
    ORDER BY x.k LIMIT 1
$$;

-- Stations of a reach among those that have data (pnStations): the ones inside the reach's
-- river miles widened by the tolerance, or the nearest one when none lies inside.
CREATE FUNCTION cs_ReachStations(nReach int, fTol real, pnStations int[])
RETURNS SETOF int LANGUAGE sql STABLE AS $$
    SELECT x.LocationID FROM (
        SELECT l.LocationID,
               l.PointRM BETWEEN r.RMDown - coalesce(fTol, 0) AND r.RMUp + coalesce(fTol, 0) AS inside,
               bool_or(l.PointRM BETWEEN r.RMDown - coalesce(fTol, 0) AND r.RMUp + coalesce(fTol, 0)) OVER () AS anyinside,
               rank() OVER (ORDER BY abs(l.PointRM - (r.RMDown + r.RMUp) / 2), l.LocationID) AS rk
        FROM Locations l, cs_ReachRange(nReach) r
        WHERE l.PointRM IS NOT NULL AND l.LocationID = ANY (pnStations)) x
    WHERE x.inside OR (NOT x.anyinside AND x.rk = 1)
$$;

-- The run's data sets and period.
CREATE FUNCTION cs_Run(nRunID int)
RETURNS TABLE (FlowID int, WaterTemperatureID int, SedimentID int, SimStart timestamp, SimEnd timestamp)
LANGUAGE sql STABLE AS $$
    SELECT s.FlowID, s.WaterTemperatureID, s.SedimentID, coalesce(r.SimStart, '-infinity'), coalesce(r.SimEnd, 'infinity')
    FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID WHERE r.RunID = nRunID
$$;

-- Daily reach flow (cfs) of the run.
CREATE FUNCTION cs_ReachFlow(nRunID int, nReach int, fTol real)
RETURNS TABLE (Date timestamp, FlowAvg double precision) LANGUAGE sql STABLE AS $$
    WITH r AS (SELECT * FROM cs_Run(nRunID)),
    st AS (SELECT cs_ReachStations(nReach, fTol,
                  ARRAY(SELECT DISTINCT f.LocationID FROM DataImport_Flow f, r WHERE f.DataInstanceID = r.FlowID)) AS LocationID)
    SELECT f.Date, avg(f.Discharge)::double precision
    FROM DataImport_Flow f, r
    WHERE f.DataInstanceID = r.FlowID AND f.LocationID IN (SELECT LocationID FROM st)
      AND f.Date BETWEEN r.SimStart AND r.SimEnd AND f.Discharge IS NOT NULL
    GROUP BY f.Date ORDER BY f.Date
$$;

-- Daily reach water temperature (C) of the run (data sets in F are converted).
CREATE FUNCTION cs_ReachTempC(nRunID int, nReach int, fTol real)
RETURNS TABLE (Date timestamp, TempC double precision) LANGUAGE sql STABLE AS $$
    WITH r AS (SELECT * FROM cs_Run(nRunID)),
    u AS (SELECT coalesce(d.Units, 'C') LIKE '%F%' AS isF FROM r LEFT JOIN DataInstances d ON d.DataInstanceID = r.WaterTemperatureID),
    st AS (SELECT cs_ReachStations(nReach, fTol,
                  ARRAY(SELECT DISTINCT t.LocationID FROM DataImport_Temperature t, r WHERE t.DataInstanceID = r.WaterTemperatureID)) AS LocationID)
    SELECT t.Date, avg(CASE WHEN u.isF THEN (t.WaterTemperature - 32) * 5 / 9 ELSE t.WaterTemperature END)::double precision
    FROM DataImport_Temperature t, r, u
    WHERE t.DataInstanceID = r.WaterTemperatureID AND t.LocationID IN (SELECT LocationID FROM st)
      AND t.Date BETWEEN r.SimStart AND r.SimEnd AND t.WaterTemperature IS NOT NULL
    GROUP BY t.Date ORDER BY t.Date
$$;

-- WUA of a reach's curve at a flow: linear between the curve's points, from (0, 0) below the
-- first point, the last point's value above the last.
CREATE FUNCTION cs_WUAAt(nDI int, nReach int, nLH int, fFlow double precision)
RETURNS double precision LANGUAGE sql STABLE AS $$
    WITH c AS (SELECT w.Q::double precision AS x, w.Value::double precision AS y FROM FS_CSWUA w
               WHERE w.DataInstanceID = nDI AND w.ReachLocationID = nReach AND w.LifeHistoryID = nLH),
    lo AS (SELECT x, y FROM (SELECT x, y FROM c WHERE x <= fFlow UNION ALL SELECT 0, 0) z ORDER BY x DESC LIMIT 1),
    hi AS (SELECT x, y FROM c WHERE x >= fFlow ORDER BY x LIMIT 1)
    SELECT CASE WHEN fFlow IS NULL OR NOT EXISTS (SELECT 1 FROM c) THEN NULL
                WHEN NOT EXISTS (SELECT 1 FROM hi) THEN (SELECT y FROM c ORDER BY x DESC LIMIT 1)
                ELSE (SELECT CASE WHEN hi.x = lo.x THEN hi.y ELSE lo.y + (hi.y - lo.y) * (fFlow - lo.x) / (hi.x - lo.x) END FROM lo, hi) END
$$;

-- Is a day inside a period given by month and day (a period may run over the new year)?
CREATE FUNCTION cs_InPeriod(d timestamp, dStart timestamp, dEnd timestamp) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN to_char(dStart, 'MMDD') <= to_char(dEnd, 'MMDD')
                THEN to_char(d, 'MMDD') BETWEEN to_char(dStart, 'MMDD') AND to_char(dEnd, 'MMDD')
                ELSE to_char(d, 'MMDD') >= to_char(dStart, 'MMDD') OR to_char(d, 'MMDD') <= to_char(dEnd, 'MMDD') END
$$;

-- Species of a PM (its settings row).
CREATE FUNCTION cs_Species(nPMID int) RETURNS int LANGUAGE sql STABLE AS $$
    SELECT SpeciesID FROM FS_CSSettings WHERE PMID = nPMID
$$;

-- Writes a PM's annual colours of a run (replacing earlier ones) from (year, colour) pairs.
CREATE FUNCTION cs_SaveAnnualColors(nRunID int, nPMID int, pnYears int[], pnColors int[]) RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_ARollColor WHERE RunID = nRunID AND PMID = nPMID;
    INSERT INTO FSOut_ARollColor (RunID, Year, PMID, AnnualColorID)
    SELECT nRunID, y, nPMID, c FROM unnest(pnYears, pnColors) AS u(y, c) WHERE y IS NOT NULL ORDER BY y;
$$;

-- ---------------------------------------------------------------------------------------------
-- Shared by the six models (CCSBase, CCSFlowData)
-- ---------------------------------------------------------------------------------------------

-- Timing of a life history. PropDaily spreads a period's Proportion evenly over its days.
CREATE FUNCTION spCSTimeDefs(RunID int, PMID int, LifeHistoryID int)
RETURNS TABLE ("SpeciesID" int, "StartDate" timestamp, "EndDate" timestamp, "Proportion" real,
               "PropDaily" real, "WaterYearAdd" int, "DataInstanceID" int)
LANGUAGE sql STABLE AS $$
    SELECT s.SpeciesID, t.StartDate, t.EndDate, t.Proportion,
           (t.Proportion / (t.EndDate::date - t.StartDate::date + 1))::real, t.WaterYearAdd, t.DataInstanceID
    FROM FS_CSSettings s JOIN FS_CSTimeDef t ON t.DataInstanceID = s.TimeDefDataInstanceID
    WHERE s.PMID = spCSTimeDefs.PMID AND t.LifeHistoryID = spCSTimeDefs.LifeHistoryID
    ORDER BY t.SortOrder
$$;

CREATE FUNCTION spCSTimeDefDuration(RunID int, PMID int, LifeHistoryID int)
RETURNS TABLE ("DaysInLifeHistory" int)
LANGUAGE sql STABLE AS $$
    SELECT d.DaysInLifeHistory
    FROM FS_CSSettings s JOIN FS_CSTimeDefDuration d ON d.DataInstanceID = s.TimeDefDataInstanceID
    WHERE s.PMID = spCSTimeDefDuration.PMID AND d.LifeHistoryID = spCSTimeDefDuration.LifeHistoryID
$$;

-- Every day of the run at each of the PM's reaches, in reach and date order:
--   Weight        the spawning period's PropDaily on spawning days (null on other days)
--   DevProp       the day's share of development to emergence: water temperature (C) over the
--                 thermal units to emergence
--   WUAProp       spawning WUA at the day's flow over the curve's largest WUA (1 when the reach
--                 has no spawning curve; null without a flow)
--   WaterYear     the day's water year, plus the spawning period's WaterYearAdd before October
--   WaterTempCAvg the reach's water temperature (C)
CREATE FUNCTION spCSATUDailyWeight(RunID int, PMID int)
RETURNS TABLE ("ReachLocationID" int, "SpawnDate" timestamp, "WaterYear" int, "Weight" double precision,
               "DevProp" double precision, "WUAProp" double precision, "WaterTempCAvg" double precision)
LANGUAGE sql STABLE AS $$
    WITH s AS (SELECT * FROM FS_CSSettings c WHERE c.PMID = spCSATUDailyWeight.PMID),
    td AS (SELECT * FROM spCSTimeDefs(spCSATUDailyWeight.RunID, spCSATUDailyWeight.PMID, 1)),
    reach AS (SELECT l.LocationID, l.RMTolerance,
                     (SELECT max(w.Value) FROM FS_CSWUA w, s WHERE w.DataInstanceID = s.WUADataInstanceID
                        AND w.ReachLocationID = l.LocationID AND w.LifeHistoryID = 1)::double precision AS MaxWUA
              FROM FS_Locations l WHERE l.PMID = spCSATUDailyWeight.PMID),
    t AS (SELECT reach.LocationID, reach.MaxWUA, x.Date, x.TempC
          FROM reach, cs_ReachTempC(spCSATUDailyWeight.RunID, reach.LocationID, reach.RMTolerance) x),
    q AS (SELECT reach.LocationID, x.Date, x.FlowAvg
          FROM reach, cs_ReachFlow(spCSATUDailyWeight.RunID, reach.LocationID, reach.RMTolerance) x)
    SELECT t.LocationID, t.Date,
           cs_WaterYear(t.Date) + CASE WHEN extract(month FROM t.Date) < 10 THEN coalesce(p."WaterYearAdd", 0) ELSE 0 END,
           p."PropDaily"::double precision,
           greatest(t.TempC, 0) / s.ATUsToEmergence,
           CASE WHEN t.MaxWUA IS NULL OR t.MaxWUA <= 0 THEN 1.0
                ELSE cs_WUAAt(s.WUADataInstanceID, t.LocationID, 1, q.FlowAvg) / t.MaxWUA END,
           t.TempC
    FROM t CROSS JOIN s
    LEFT JOIN q ON q.LocationID = t.LocationID AND q.Date = t.Date
    LEFT JOIN LATERAL (SELECT td."PropDaily", td."WaterYearAdd" FROM td
                       WHERE cs_InPeriod(t.Date, td."StartDate", td."EndDate") LIMIT 1) p ON true
    ORDER BY t.LocationID, t.Date
$$;

-- A reach's daily flow and the share of its juveniles stranded that day: the drop from the
-- day before over the reach's full-stranding drop (0 when the flow holds or rises, at most 1).
-- The reach's ID comes along (CReddScour filters the rows by it).
CREATE FUNCTION spCSJuvStrandingPropLost(RunID int, ReachLocationID int, ReachRMTolerance real DEFAULT 0)
RETURNS TABLE ("ReachLocationID" int, "Date" timestamp, "FlowAvg" double precision, "ProportionLost" double precision)
LANGUAGE sql STABLE AS $$
    SELECT spCSJuvStrandingPropLost.ReachLocationID, x.Date, x.FlowAvg,
           CASE WHEN st.FullStrandingDrop IS NULL OR st.FullStrandingDrop <= 0 THEN 0.0
                ELSE least(1.0, greatest(0.0, coalesce(lag(x.FlowAvg) OVER (ORDER BY x.Date), x.FlowAvg) - x.FlowAvg)
                                / st.FullStrandingDrop) END
    FROM cs_ReachFlow(spCSJuvStrandingPropLost.RunID, spCSJuvStrandingPropLost.ReachLocationID, ReachRMTolerance) x
    LEFT JOIN FS_CSStranding st ON st.ReachLocationID = spCSJuvStrandingPropLost.ReachLocationID
    ORDER BY x.Date
$$;

-- ---------------------------------------------------------------------------------------------
-- WUA spawning (CWUASpawning)
-- ---------------------------------------------------------------------------------------------

-- The PM's reaches that have a WUA curve for the life history.
CREATE FUNCTION spCSWUALocationMap(RunID int, PMID int, LifeHistoryID int DEFAULT 1)
RETURNS TABLE ("ReachLocationID" int, "ReachRMUp" real, "ReachRMDown" real, "ReachRMTolerance" real)
LANGUAGE sql STABLE AS $$
    SELECT l.LocationID, l.RMUp, l.RMDown, coalesce(l.RMTolerance, 0)
    FROM FS_Locations l JOIN FS_CSSettings s ON s.PMID = l.PMID
    WHERE l.PMID = spCSWUALocationMap.PMID
      AND EXISTS (SELECT 1 FROM FS_CSWUA w WHERE w.DataInstanceID = s.WUADataInstanceID
                  AND w.ReachLocationID = l.LocationID AND w.LifeHistoryID = spCSWUALocationMap.LifeHistoryID)
    ORDER BY l.RMUp DESC, l.LocationID
$$;

-- The water years the run's sediment data set gives spawning-gravel scalars for (no row without).
CREATE FUNCTION spCSTUGSWaterYears(RunID int)
RETURNS TABLE ("WaterYearMin" int, "WaterYearMax" int)
LANGUAGE sql STABLE AS $$
    SELECT min(c.WaterYear), max(c.WaterYear)
    FROM cs_Run(spCSTUGSWaterYears.RunID) r JOIN FS_CSWUAScalars c ON c.DataInstanceID = r.SedimentID
    HAVING count(*) > 0
$$;

CREATE FUNCTION spCSWUASpawningThresholds(RunID int, PMID int)
RETURNS TABLE ("ThresholdID" int, "WUADataInstanceID" int, "ATUDataInstanceID" int, "SpeciesID" int,
               "AnnualGoodOk" real, "AnnualOkBad" real, "DayGoodOk" real, "DayOkBad" real)
LANGUAGE sql STABLE AS $$
    SELECT t.ID, s.WUADataInstanceID, s.ATUDataInstanceID, s.SpeciesID,
           t.ARollGoodOkTransValue, t.ARollOkBadTransValue, t.DayGoodOk, t.DayOkBad
    FROM FS_CSSettings s JOIN SummaryOut_PMThresholds t ON t.ID = s.ThresholdID
    WHERE s.PMID = spCSWUASpawningThresholds.PMID
$$;

CREATE FUNCTION spCSWUADataAtLocation(RunID int, PMID int, ReachLocationID int, LifeHistoryID int DEFAULT 1)
RETURNS TABLE ("Q" real, "Value" real)
LANGUAGE sql STABLE AS $$
    SELECT w.Q, w.Value FROM FS_CSSettings s JOIN FS_CSWUA w ON w.DataInstanceID = s.WUADataInstanceID
    WHERE s.PMID = spCSWUADataAtLocation.PMID AND w.ReachLocationID = spCSWUADataAtLocation.ReachLocationID
      AND w.LifeHistoryID = spCSWUADataAtLocation.LifeHistoryID
    ORDER BY w.Q
$$;

CREATE FUNCTION spCSWUASpawningScalars(RunID int, PMID int, ReachLocationID int)
RETURNS TABLE ("WaterYear" int, "WUAScalar" real)
LANGUAGE sql STABLE AS $$
    SELECT c.WaterYear, c.WUAScalar
    FROM cs_Run(spCSWUASpawningScalars.RunID) r JOIN FS_CSWUAScalars c ON c.DataInstanceID = r.SedimentID
    WHERE c.ReachLocationID = spCSWUASpawningScalars.ReachLocationID
    ORDER BY c.WaterYear
$$;

CREATE FUNCTION spCSWUASpawningDelete(RunID int, SpeciesID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_CSWUASpawning o WHERE o.RunID = spCSWUASpawningDelete.RunID AND o.SpeciesID = spCSWUASpawningDelete.SpeciesID
$$;

-- <InsertRows><R><a>Date</a><b>IsLifeHistRollup</b><c>WaterYear</c><d>Flow</d><e>Weight</e>
-- <f>WUA_SqFt</f><g>ColorID</g></R>...</InsertRows> for one reach; null values come without their element.
CREATE FUNCTION spCSWUASpawningXMLSave(RunID int, LocationID int, SpeciesID int, RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_CSWUASpawning (RunID, LocationID, SpeciesID, Date, IsLifeHistRollup, WaterYear, Flow, Weight, WUA_SqFt, ColorID)
    SELECT spCSWUASpawningXMLSave.RunID, spCSWUASpawningXMLSave.LocationID, spCSWUASpawningXMLSave.SpeciesID, x.a, x.b, x.c, x.d, x.e, x.f, x.g
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a timestamp PATH 'a', b boolean PATH 'b', c int PATH 'c', d real PATH 'd',
                          e real PATH 'e', f real PATH 'f', g int PATH 'g') x
$$;

-- A year's colour: the mean of the reaches' yearly WUA (the model's rollup rows) against the
-- annual limits, higher being better.
CREATE FUNCTION spCSWUASpawningRollup(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    WITH y AS (
        SELECT o.WaterYear, avg(o.WUA_SqFt) AS v FROM FSOut_CSWUASpawning o
        WHERE o.RunID = spCSWUASpawningRollup.RunID AND o.SpeciesID = cs_Species(spCSWUASpawningRollup.PMID) AND o.IsLifeHistRollup
        GROUP BY o.WaterYear),
    t AS (SELECT * FROM spCSWUASpawningThresholds(spCSWUASpawningRollup.RunID, spCSWUASpawningRollup.PMID))
    SELECT cs_SaveAnnualColors(spCSWUASpawningRollup.RunID, spCSWUASpawningRollup.PMID,
                               coalesce(array_agg(y.WaterYear ORDER BY y.WaterYear), '{}'),
                               coalesce(array_agg(cs_Color(y.v, t."AnnualGoodOk", t."AnnualOkBad", true) ORDER BY y.WaterYear), '{}'))
    FROM t LEFT JOIN y ON true
$$;

-- ---------------------------------------------------------------------------------------------
-- WUA rearing (CWUARearing)
-- ---------------------------------------------------------------------------------------------
CREATE FUNCTION spCSWUARearingThresholds(RunID int, PMID int)
RETURNS TABLE ("DataInstanceID" int, "ThresholdID" int, "DayGoodOk" real, "DayOkBad" real, "AnnualGoodOk" real, "AnnualOkBad" real)
LANGUAGE sql STABLE AS $$
    SELECT s.WUADataInstanceID, t.ID, t.DayGoodOk, t.DayOkBad, t.ARollGoodOkTransValue, t.ARollOkBadTransValue
    FROM FS_CSSettings s JOIN SummaryOut_PMThresholds t ON t.ID = s.ThresholdID
    WHERE s.PMID = spCSWUARearingThresholds.PMID
$$;

-- Every day of the run at each of the PM's reaches with a curve for the life history: the
-- reach's flow and the curve's WUA at it.
CREATE FUNCTION spCSWUACalculated(RunID int, PMID int, LifeHistoryID int DEFAULT 3)
RETURNS TABLE ("ReachLocationID" int, "Date" timestamp, "ValInterp" double precision, "FlowAvg" double precision)
LANGUAGE sql STABLE AS $$
    SELECT m."ReachLocationID", q.Date,
           cs_WUAAt(s.WUADataInstanceID, m."ReachLocationID", spCSWUACalculated.LifeHistoryID, q.FlowAvg), q.FlowAvg
    FROM spCSWUALocationMap(spCSWUACalculated.RunID, spCSWUACalculated.PMID, spCSWUACalculated.LifeHistoryID) m
    JOIN FS_CSSettings s ON s.PMID = spCSWUACalculated.PMID
    CROSS JOIN LATERAL cs_ReachFlow(spCSWUACalculated.RunID, m."ReachLocationID", m."ReachRMTolerance") q
    ORDER BY m."ReachLocationID", q.Date
$$;

CREATE FUNCTION spCSWUARearingDelete(RunID int, SpeciesID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_CSWUARearing o WHERE o.RunID = spCSWUARearingDelete.RunID AND o.SpeciesID = spCSWUARearingDelete.SpeciesID
$$;

-- <R><a>LocationID</a><b>Date</b><c>IsLifeHistRollup</c><d>WaterYear</d><e>Flow</e><f>Weight</f>
-- <g>WUA_SqFt</g><h>CumulativePM</h><i>ColorID</i></R>
CREATE FUNCTION spCSWUARearingXMLSave(RunID int, SpeciesID int, RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_CSWUARearing (RunID, LocationID, SpeciesID, Date, IsLifeHistRollup, WaterYear, Flow, Weight, WUA_SqFt, CumulativePM, ColorID)
    SELECT spCSWUARearingXMLSave.RunID, x.a, spCSWUARearingXMLSave.SpeciesID, x.b, x.c, x.d, x.e, x.f, x.g, x.h, x.i
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b timestamp PATH 'b', c boolean PATH 'c', d int PATH 'd', e real PATH 'e',
                          f real PATH 'f', g double precision PATH 'g', h double precision PATH 'h', i int PATH 'i') x
$$;

-- A year's colour: the mean of the reaches' yearly weighted WUA against the annual limits,
-- higher being better.
CREATE FUNCTION spCSWUARearingRollup(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    WITH y AS (
        SELECT o.WaterYear, avg(o.WUA_SqFt) AS v FROM FSOut_CSWUARearing o
        WHERE o.RunID = spCSWUARearingRollup.RunID AND o.SpeciesID = cs_Species(spCSWUARearingRollup.PMID) AND o.IsLifeHistRollup
        GROUP BY o.WaterYear),
    t AS (SELECT * FROM spCSWUARearingThresholds(spCSWUARearingRollup.RunID, spCSWUARearingRollup.PMID))
    SELECT cs_SaveAnnualColors(spCSWUARearingRollup.RunID, spCSWUARearingRollup.PMID,
                               coalesce(array_agg(y.WaterYear ORDER BY y.WaterYear), '{}'),
                               coalesce(array_agg(cs_Color(y.v, t."AnnualGoodOk", t."AnnualOkBad", true) ORDER BY y.WaterYear), '{}'))
    FROM t LEFT JOIN y ON true
$$;

-- ---------------------------------------------------------------------------------------------
-- Egg-to-fry survival (CEggSurvival)
-- ---------------------------------------------------------------------------------------------
CREATE FUNCTION spCSEggDef(SpeciesID int)
RETURNS TABLE ("DataInstanceID" int, "Temperature" real, "SurvivingProportion" real)
LANGUAGE sql STABLE AS $$
    SELECT e.DataInstanceID, e.Temperature, e.SurvivingProportion FROM FS_CSEggDef e
    WHERE e.SpeciesID = spCSEggDef.SpeciesID
      AND e.DataInstanceID = (SELECT min(x.DataInstanceID) FROM FS_CSEggDef x WHERE x.SpeciesID = spCSEggDef.SpeciesID)
    ORDER BY e.Temperature
$$;

-- Day limits on a spawn day's survival, season limits (Trans values) on the year's.
CREATE FUNCTION spCSEggSurvivalThresholds(RunID int, PMID int)
RETURNS TABLE ("DayOKBad" real, "DayGoodOK" real, "OKBadTransValue" double precision, "GoodOKTransValue" double precision,
               "ThreshEggSurvivalID" int)
LANGUAGE sql STABLE AS $$
    SELECT t.DayOkBad, t.DayGoodOk, t.OkBadTransValue, t.GoodOkTransValue, t.ID
    FROM FS_CSSettings s JOIN SummaryOut_PMThresholds t ON t.ID = s.ThresholdID
    WHERE s.PMID = spCSEggSurvivalThresholds.PMID
$$;

CREATE FUNCTION spCSCopyFSOutEggSurvival()
RETURNS TABLE ("RunID" int, "LocationID" int, "SpeciesID" int, "Date" timestamp, "WaterYear" int, "IsLifeHistRollup" boolean,
               "Weight" real, "WaterTempC" real, "EggToFrySurvival" real, "ColorID" int, "EmergenceDate" timestamp)
LANGUAGE sql STABLE AS $$
    SELECT RunID, LocationID, SpeciesID, Date, WaterYear, IsLifeHistRollup, Weight, WaterTempC, EggToFrySurvival, ColorID, EmergenceDate
    FROM FSOut_CSEggSurvival WHERE false
$$;

-- <R><a>RunID</a><b>LocationID</b><c>SpeciesID</c><d>Date</d><e>WaterYear</e><f>IsLifeHistRollup</f>
-- <g>Weight</g><h>WaterTempC</h><i>EggToFrySurvival</i><j>ColorID</j><k>EmergenceDate</k></R>
CREATE FUNCTION spCSEggToFrySurvivalXMLSave(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_CSEggSurvival (RunID, LocationID, SpeciesID, Date, WaterYear, IsLifeHistRollup, Weight, WaterTempC,
                                     EggToFrySurvival, ColorID, EmergenceDate)
    SELECT x.a, x.b, x.c, x.d, x.e, x.f, x.g, x.h, x.i, x.j, x.k
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c int PATH 'c', d timestamp PATH 'd', e int PATH 'e',
                          f boolean PATH 'f', g real PATH 'g', h real PATH 'h', i real PATH 'i', j int PATH 'j',
                          k timestamp PATH 'k') x
$$;

CREATE FUNCTION spCSEggToFrySurvivalDelete(RunID int, PMID int, SpeciesID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_CSEggSurvival o WHERE o.RunID = spCSEggToFrySurvivalDelete.RunID AND o.SpeciesID = spCSEggToFrySurvivalDelete.SpeciesID;
    DELETE FROM FSOut_ARollColor c WHERE c.RunID = spCSEggToFrySurvivalDelete.RunID AND c.PMID = spCSEggToFrySurvivalDelete.PMID;
$$;

-- A year's colour: per reach, the spawn days' survival averaged by their spawning weight; the
-- mean over the reaches against the season limits (green above GoodOK, yellow above OKBad).
CREATE FUNCTION spCSEggSurvivalRollup(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    WITH r AS (
        SELECT o.LocationID, o.WaterYear, sum(o.EggToFrySurvival * o.Weight) / sum(o.Weight) AS v
        FROM FSOut_CSEggSurvival o
        WHERE o.RunID = spCSEggSurvivalRollup.RunID AND o.SpeciesID = cs_Species(spCSEggSurvivalRollup.PMID)
          AND NOT o.IsLifeHistRollup AND o.Weight > 0 AND o.EggToFrySurvival IS NOT NULL
        GROUP BY o.LocationID, o.WaterYear),
    y AS (SELECT r.WaterYear, avg(r.v) AS v FROM r GROUP BY r.WaterYear),
    t AS (SELECT * FROM spCSEggSurvivalThresholds(spCSEggSurvivalRollup.RunID, spCSEggSurvivalRollup.PMID))
    SELECT cs_SaveAnnualColors(spCSEggSurvivalRollup.RunID, spCSEggSurvivalRollup.PMID,
                               coalesce(array_agg(y.WaterYear ORDER BY y.WaterYear), '{}'),
                               coalesce(array_agg(CASE WHEN y.v > t."GoodOKTransValue" THEN 1 WHEN y.v > t."OKBadTransValue" THEN 2 ELSE 3 END
                                                  ORDER BY y.WaterYear), '{}'))
    FROM t LEFT JOIN y ON true
$$;

-- ---------------------------------------------------------------------------------------------
-- Redd dewatering (CReddDewater)
-- ---------------------------------------------------------------------------------------------
CREATE FUNCTION spCSReddDewaterThresholds(RunID int, PMID int)
RETURNS TABLE ("ThresholdID" int, "DataInstanceID" int, "DayGoodOk" real, "DayOkBad" real, "AnnualGoodOk" real, "AnnualOkBad" real)
LANGUAGE sql STABLE AS $$
    SELECT t.ID, s.DataInstanceID, t.DayGoodOk, t.DayOkBad, t.ARollGoodOkTransValue, t.ARollOkBadTransValue
    FROM FS_CSSettings s JOIN SummaryOut_PMThresholds t ON t.ID = s.ThresholdID
    WHERE s.PMID = spCSReddDewaterThresholds.PMID
$$;

-- The PM's dewatering grid, by reach, spawning flow (high first) and minimum flow.
CREATE FUNCTION spCSReddDewaterData(RunID int, PMID int)
RETURNS TABLE ("ReachLocationID" int, "SpawningQ" int, "MinIncubationQ" int, "ProportionLost" double precision)
LANGUAGE sql STABLE AS $$
    SELECT g.ReachLocationID, g.SpawningQ, g.MinIncubationQ, g.ProportionLost
    FROM FS_CSSettings s JOIN FS_CSReddDewater g ON g.DataInstanceID = s.DataInstanceID
    WHERE s.PMID = spCSReddDewaterData.PMID
    ORDER BY g.ReachLocationID, g.SpawningQ DESC, g.MinIncubationQ
$$;

CREATE FUNCTION spCSReddDewaterDistinctSpawningQ(RunID int, PMID int)
RETURNS TABLE ("SpawningQ" int)
LANGUAGE sql STABLE AS $$
    SELECT DISTINCT g.SpawningQ FROM FS_CSSettings s JOIN FS_CSReddDewater g ON g.DataInstanceID = s.DataInstanceID
    WHERE s.PMID = spCSReddDewaterDistinctSpawningQ.PMID ORDER BY 1
$$;

CREATE FUNCTION spCSReddDewaterDistinctMinIncubationQ(RunID int, PMID int)
RETURNS TABLE ("MinIncubationQ" int)
LANGUAGE sql STABLE AS $$
    SELECT DISTINCT g.MinIncubationQ FROM FS_CSSettings s JOIN FS_CSReddDewater g ON g.DataInstanceID = s.DataInstanceID
    WHERE s.PMID = spCSReddDewaterDistinctMinIncubationQ.PMID ORDER BY 1
$$;

CREATE FUNCTION spCSReddDewaterDelete(RunID int, SpeciesID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_CSReddDewater o WHERE o.RunID = spCSReddDewaterDelete.RunID AND o.SpeciesID = spCSReddDewaterDelete.SpeciesID
$$;

-- <R><a>LocationID</a><b>Date</b><c>IsLifeHistRollup</c><d>WaterYear</d><e>Flow</e><f>Weight</f>
-- <g>ProportionLost</g><h>CumulativePM</h><i>ColorID</i></R>
CREATE FUNCTION spCSReddDewaterXMLSave(RunID int, SpeciesID int, RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_CSReddDewater (RunID, LocationID, SpeciesID, Date, IsLifeHistRollup, WaterYear, Flow, Weight, ProportionLost, CumulativePM, ColorID)
    SELECT spCSReddDewaterXMLSave.RunID, x.a, spCSReddDewaterXMLSave.SpeciesID, x.b, x.c, x.d, x.e, x.f, x.g, x.h, x.i
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b timestamp PATH 'b', c boolean PATH 'c', d int PATH 'd', e double precision PATH 'e',
                          f double precision PATH 'f', g double precision PATH 'g', h double precision PATH 'h', i int PATH 'i') x
$$;

-- A year's colour: the mean of the reaches' yearly share of redds dewatered against the annual
-- limits, lower being better.
CREATE FUNCTION spCSReddDewaterRollup(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    WITH y AS (
        SELECT o.WaterYear, avg(o.CumulativePM) AS v FROM FSOut_CSReddDewater o
        WHERE o.RunID = spCSReddDewaterRollup.RunID AND o.SpeciesID = cs_Species(spCSReddDewaterRollup.PMID) AND o.IsLifeHistRollup
        GROUP BY o.WaterYear),
    t AS (SELECT * FROM spCSReddDewaterThresholds(spCSReddDewaterRollup.RunID, spCSReddDewaterRollup.PMID))
    SELECT cs_SaveAnnualColors(spCSReddDewaterRollup.RunID, spCSReddDewaterRollup.PMID,
                               coalesce(array_agg(y.WaterYear ORDER BY y.WaterYear), '{}'),
                               coalesce(array_agg(cs_Color(y.v, t."AnnualGoodOk", t."AnnualOkBad", false) ORDER BY y.WaterYear), '{}'))
    FROM t LEFT JOIN y ON true
$$;

-- ---------------------------------------------------------------------------------------------
-- Redd scour (CReddScour)
-- ---------------------------------------------------------------------------------------------
-- Day limits on a day's weighted flow, ARoll limits on a year's summed weighted flow, Trans
-- values the scouring flows (cfs).
CREATE FUNCTION spCSReddScourThresholds(RunID int, PMID int)
RETURNS TABLE ("DayGoodOk" real, "DayOkBad" real, "ARollGoodOKTransValue" real, "ARollOKBadTransValue" real,
               "GoodOKTransValue" double precision, "OKBadTransValue" double precision, "ThreshReddScourID" int,
               "DataInstanceID" int, "SpeciesID" int)
LANGUAGE sql STABLE AS $$
    SELECT t.DayGoodOk, t.DayOkBad, t.ARollGoodOkTransValue, t.ARollOkBadTransValue, t.GoodOkTransValue, t.OkBadTransValue,
           t.ID, s.DataInstanceID, s.SpeciesID
    FROM FS_CSSettings s JOIN SummaryOut_PMThresholds t ON t.ID = s.ThresholdID
    WHERE s.PMID = spCSReddScourThresholds.PMID
$$;

CREATE FUNCTION spCSCopyFSOutReddScour()
RETURNS TABLE ("RunID" int, "LocationID" int, "SpeciesID" int, "Date" timestamp, "Flow" real, "WaterYear" int,
               "IsLifeHistRollup" boolean, "Weight" real, "CumulativePM" real, "ColorID" int)
LANGUAGE sql STABLE AS $$
    SELECT RunID, LocationID, SpeciesID, Date, Flow, WaterYear, IsLifeHistRollup, Weight, CumulativePM, ColorID
    FROM FSOut_ReddScour WHERE false
$$;

-- <R><a>RunID</a><b>LocationID</b><c>SpeciesID</c><d>Date</d><e>WaterYear</e><f>Flow</f>
-- <g>IsLifeHistRollup</g><h>Weight</h><i>CumulativePM</i><j>ColorID</j></R>
CREATE FUNCTION spCSReddScourXMLSave(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_ReddScour (RunID, LocationID, SpeciesID, Date, Flow, WaterYear, IsLifeHistRollup, Weight, CumulativePM, ColorID)
    SELECT x.a, x.b, x.c, x.d, x.f, x.e, x.g, x.h, x.i, x.j
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c int PATH 'c', d timestamp PATH 'd', e int PATH 'e',
                          f real PATH 'f', g boolean PATH 'g', h real PATH 'h', i real PATH 'i', j int PATH 'j') x
$$;

CREATE FUNCTION spCSReddScourDelete(RunID int, PMID int, SpeciesID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_ReddScour o WHERE o.RunID = spCSReddScourDelete.RunID AND o.SpeciesID = spCSReddScourDelete.SpeciesID;
    DELETE FROM FSOut_ARollColor c WHERE c.RunID = spCSReddScourDelete.RunID AND c.PMID = spCSReddScourDelete.PMID;
$$;

-- A year's colour from the daily incubation rows: per reach, the weight-times-flow summed over
-- the days at or above the scouring flow GoodOKFlow, and the peak flow; over the reaches the
-- mean sum and the highest peak. Red when the sum reaches the ARoll OK/Bad limit and the peak
-- OKBadFlow, yellow when the sum reaches the ARoll Good/OK limit and the peak GoodOKFlow, else
-- green (the model's own yearly rating).
CREATE FUNCTION spCSReddScourRollup(RunID int, PMID int, GoodOKFlow real, OKBadFlow real)
RETURNS void LANGUAGE sql AS $$
    WITH r AS (
        SELECT o.LocationID, o.WaterYear,
               coalesce(sum(o.Flow * o.Weight) FILTER (WHERE o.Flow >= GoodOKFlow), 0) AS cum, max(o.Flow) AS peak
        FROM FSOut_ReddScour o
        WHERE o.RunID = spCSReddScourRollup.RunID AND o.SpeciesID = cs_Species(spCSReddScourRollup.PMID)
          AND NOT o.IsLifeHistRollup AND o.Weight > 0
        GROUP BY o.LocationID, o.WaterYear),
    y AS (SELECT r.WaterYear, avg(r.cum) AS cum, max(r.peak) AS peak FROM r GROUP BY r.WaterYear),
    t AS (SELECT * FROM spCSReddScourThresholds(spCSReddScourRollup.RunID, spCSReddScourRollup.PMID))
    SELECT cs_SaveAnnualColors(spCSReddScourRollup.RunID, spCSReddScourRollup.PMID,
                               coalesce(array_agg(y.WaterYear ORDER BY y.WaterYear), '{}'),
                               coalesce(array_agg(CASE WHEN y.cum >= t."ARollOKBadTransValue" AND y.peak >= OKBadFlow THEN 3
                                                       WHEN y.cum >= t."ARollGoodOKTransValue" AND y.peak >= GoodOKFlow THEN 2
                                                       ELSE 1 END ORDER BY y.WaterYear), '{}'))
    FROM t LEFT JOIN y ON true
$$;

-- ---------------------------------------------------------------------------------------------
-- Juvenile stranding (CJuvStranding)
-- ---------------------------------------------------------------------------------------------
CREATE FUNCTION spCSJuvStrandingThresholds(RunID int, PMID int)
RETURNS TABLE ("ThresholdID" int, "DataInstanceID" int, "DayGoodOk" real, "DayOkBad" real, "AnnualGoodOk" real, "AnnualOkBad" real)
LANGUAGE sql STABLE AS $$
    SELECT t.ID, s.DataInstanceID, t.DayGoodOk, t.DayOkBad, t.ARollGoodOkTransValue, t.ARollOkBadTransValue
    FROM FS_CSSettings s JOIN SummaryOut_PMThresholds t ON t.ID = s.ThresholdID
    WHERE s.PMID = spCSJuvStrandingThresholds.PMID
$$;

CREATE FUNCTION spCSJuvStrandingDelete(RunID int, SpeciesID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_CSJuvStranding o WHERE o.RunID = spCSJuvStrandingDelete.RunID AND o.SpeciesID = spCSJuvStrandingDelete.SpeciesID
$$;

-- <R><a>LocationID</a><b>Date</b><c>IsLifeHistRollup</c><d>WaterYear</d><e>Flow</e><f>Weight</f>
-- <g>PotentialLost</g><h>CumulativePM</h><i>ColorID</i></R>; CJuvStranding.RunByCohort sends its
-- window loss as <ProportionStranded> instead of g and h (kept as PotentialLost).
CREATE FUNCTION spCSJuvStrandingXMLSave(RunID int, SpeciesID int, RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_CSJuvStranding (RunID, LocationID, SpeciesID, Date, IsLifeHistRollup, WaterYear, Flow, Weight, PotentialLost, CumulativePM, ColorID)
    SELECT spCSJuvStrandingXMLSave.RunID, x.a, spCSJuvStrandingXMLSave.SpeciesID, x.b, x.c, x.d, x.e, x.f, coalesce(x.g, x.ps), x.h, x.i
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b timestamp PATH 'b', c boolean PATH 'c', d int PATH 'd', e double precision PATH 'e',
                          f double precision PATH 'f', g double precision PATH 'g', h double precision PATH 'h', i int PATH 'i',
                          ps double precision PATH 'ProportionStranded') x
$$;

-- A year's colour: the mean of the reaches' yearly share of juveniles stranded (the rollup rows'
-- CumulativePM, or their window loss from RunByCohort) against the annual limits, lower being better.
CREATE FUNCTION spCSJuvStrandingRollup(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    WITH y AS (
        SELECT o.WaterYear, avg(coalesce(o.CumulativePM, o.PotentialLost)) AS v FROM FSOut_CSJuvStranding o
        WHERE o.RunID = spCSJuvStrandingRollup.RunID AND o.SpeciesID = cs_Species(spCSJuvStrandingRollup.PMID) AND o.IsLifeHistRollup
        GROUP BY o.WaterYear),
    t AS (SELECT * FROM spCSJuvStrandingThresholds(spCSJuvStrandingRollup.RunID, spCSJuvStrandingRollup.PMID))
    SELECT cs_SaveAnnualColors(spCSJuvStrandingRollup.RunID, spCSJuvStrandingRollup.PMID,
                               coalesce(array_agg(y.WaterYear ORDER BY y.WaterYear), '{}'),
                               coalesce(array_agg(cs_Color(y.v, t."AnnualGoodOk", t."AnnualOkBad", false) ORDER BY y.WaterYear), '{}'))
    FROM t LEFT JOIN y ON true
$$;
