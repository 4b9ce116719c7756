-- The Sacramento River models other than Chinook salmon: green sturgeon egg hazard (GreenSturgeon),
-- Fremont cottonwood initiation FC1 and scour FC2 (RiparianInitiation), the large woody debris
-- roll-up (Riparian) and bank swallow BASW1/BASW2 (BankSwallow). Settings tables, output tables,
-- and one function per procedure those classes call (DataMasterFSModels). Conventions:
-- stubs/SqlServer/README.md. Flows come from the run's scenario (ModelRun_Runs -> ModelRun_Scenario
-- .FlowID -> DataImport_Flow, 200_run_pipeline.sql); functions reading them are plpgsql.
-- Colours: 1 green, 2 yellow, 3 red, -1111 not applicable.

-- Water year of a day: October to December count to the next calendar year.
CREATE FUNCTION eft_WaterYear(d timestamp) RETURNS int LANGUAGE sql IMMUTABLE AS $$
    SELECT (extract(year FROM d) + CASE WHEN extract(month FROM d) >= 10 THEN 1 ELSE 0 END)::int
$$;

-- Colour of a count against a threshold row's count limits, as DoARoll_Riparian rates its green
-- counts: at least ARollGoodCountAssignGood green, below ARollGoodCountAssignBad red, else yellow.
CREATE FUNCTION eft_CountColor(nCount int, nThresholdID int) RETURNS int LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN nCount IS NULL THEN 3
                WHEN nCount >= t.ARollGoodCountAssignGood THEN 1
                WHEN nCount < t.ARollGoodCountAssignBad THEN 3
                ELSE 2 END
    FROM SummaryOut_PMThresholds t WHERE t.ID = nThresholdID
$$;

-- ---------------------------------------------------------------------------------------------
-- Green sturgeon egg hazard (PMID 13). GreenSturgeonScenarioID = ModelRun_Scenario.GSturgeonID.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_GreenSturgeonSettings (
    GreenSturgeonScenarioID int PRIMARY KEY,
    PMID              int NOT NULL,   -- PM the timing data set is documented under
    ThreshEggHazardID int NOT NULL,   -- SummaryOut_PMThresholds.ID; its PMID takes the annual colours
    LowThreshold      real NOT NULL,  -- deg C: at or below, no egg dies that day
    HighThreshold     real NOT NULL,  -- deg C: above, every egg dies that day (linear between)
    AHighThreshold    real NOT NULL,  -- annual survival above this: green
    ALowThreshold     real NOT NULL   -- annual survival above this: yellow, else red
);

-- Spawning timing: the share of the year's eggs laid in each window, spread evenly over its days.
CREATE TABLE FS_GreenSturgeonTiming (
    GreenSturgeonScenarioID int NOT NULL REFERENCES FS_GreenSturgeonSettings,
    DataInstanceID int NOT NULL,
    StartDate      date NOT NULL,
    EndDate        date NOT NULL,
    Proportion     real NOT NULL
);

-- Spawning sites (river mile, and how far upstream a temperature station may lie and still count).
CREATE TABLE FS_GreenSturgeonLocations (
    GreenSturgeonScenarioID int NOT NULL REFERENCES FS_GreenSturgeonSettings,
    LocationID  smallint NOT NULL,
    Name        varchar(100),
    RM          real NOT NULL,
    RMTolerance real NOT NULL
);

CREATE TABLE FSOut_GreenSturgeon (
    RunID               int NOT NULL,
    LocationID          int NOT NULL,
    Date                timestamp NOT NULL,
    WaterTemperature    real,          -- deg C, -9999 when the day has no temperature
    ColorID             int,
    Weight              real,
    DailyMortality      real,
    CumulativeMortality real
);
CREATE INDEX FSOut_GreenSturgeon_Run ON FSOut_GreenSturgeon (RunID, LocationID, Date);

CREATE FUNCTION spFS_GetGreenSturgeonSettings(GreenSturgeonScenarioID int)
RETURNS TABLE ("PMID" int, "ThreshEggHazardID" int, "LowThreshold" real, "HighThreshold" real,
               "AHighThreshold" real, "ALowThreshold" real)
LANGUAGE sql STABLE AS $$
    SELECT PMID, ThreshEggHazardID, LowThreshold, HighThreshold, AHighThreshold, ALowThreshold
    FROM FS_GreenSturgeonSettings s WHERE s.GreenSturgeonScenarioID = spFS_GetGreenSturgeonSettings.GreenSturgeonScenarioID
$$;

-- In date order: the model takes the first row's StartDate and the last row's EndDate.
CREATE FUNCTION spFS_GetGreenSturgeonTiming(GreenSturgeonScenarioID int)
RETURNS TABLE ("DataInstanceID" int, "StartDate" timestamp, "EndDate" timestamp, "Proportion" real)
LANGUAGE sql STABLE AS $$
    SELECT DataInstanceID, StartDate, EndDate, Proportion
    FROM FS_GreenSturgeonTiming t WHERE t.GreenSturgeonScenarioID = spFS_GetGreenSturgeonTiming.GreenSturgeonScenarioID
    ORDER BY StartDate, EndDate
$$;

CREATE FUNCTION spFS_GetGreenSturgeonLocations(GreenSturgeonScenarioID int)
RETURNS TABLE ("LocationID" smallint, "RM" real, "RMTolerance" real)
LANGUAGE sql STABLE AS $$
    SELECT LocationID, RM, RMTolerance
    FROM FS_GreenSturgeonLocations l WHERE l.GreenSturgeonScenarioID = spFS_GetGreenSturgeonLocations.GreenSturgeonScenarioID
    ORDER BY RM DESC
$$;

CREATE FUNCTION spFS_CopyFSOut_GreenSturgeonEggHazard()
RETURNS TABLE ("RunID" int, "LocationID" int, "Date" timestamp, "WaterTemperature" real, "ColorID" int,
               "Weight" real, "DailyMortality" real, "CumulativeMortality" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, LocationID, Date, WaterTemperature, ColorID, Weight, DailyMortality, CumulativeMortality
    FROM FSOut_GreenSturgeon WHERE false
$$;

-- <InsertRows><R><a>RunID</a><b>LocationID</b><c>dd/Mon/yyyy</c><d>WaterTemperature</d><e>ColorID</e>
-- <f>Weight</f><g>DailyMortality</g><h>CumulativeMortality</h></R>...; g and h are absent when null.
CREATE FUNCTION spFS_XMLBulkSaveGreenSturgeonOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_GreenSturgeon (RunID, LocationID, Date, WaterTemperature, ColorID, Weight, DailyMortality, CumulativeMortality)
    SELECT a, b, to_date(c, 'DD/Mon/YYYY'), d, e, f, g, h
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c text PATH 'c', d real PATH 'd', e int PATH 'e',
                          f real PATH 'f', g real PATH 'g', h real PATH 'h')
$$;

-- The run's earlier daily rows and its annual colours for the PM.
CREATE FUNCTION spFSGSturgeonDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_GreenSturgeon o WHERE o.RunID = spFSGSturgeonDelete.RunID;
    DELETE FROM FSOut_ARollColor a WHERE a.RunID = spFSGSturgeonDelete.RunID AND a.PMID = spFSGSturgeonDelete.PMID;
$$;

-- ---------------------------------------------------------------------------------------------
-- Fremont cottonwood (RiparianInitiation): FC1 seedling initiation (colours under the seedling
-- threshold's PMID, 49) and FC2 scour of established seedlings (PMID 77).
-- DataInstanceID = ModelRun_Scenario.FreemontCottonID.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_Riparian (
    DataInstanceID           int PRIMARY KEY,
    SpeciesName              varchar(100) NOT NULL,
    SpeciesID                int NOT NULL,
    FCRulesID                int NOT NULL,   -- data instance documented for FC1
    SeedDispersalOnset       date NOT NULL,  -- month and day are used
    SeedDispersalEnd         date NOT NULL,
    DailyRootingDepth        real NOT NULL,  -- cm a day
    DroughtTolerance         int,            -- consecutive dry days a shallow-rooted seedling survives
    CapillaryFringeHeight    real,           -- m above the water surface that stays moist
    MinViabilityDate         date NOT NULL,  -- the day a seedling is judged (month and day)
    ViableRootDepth          real NOT NULL,  -- m below ground: deep enough to survive drought or flooding
    FC2ScourQRedThreshold    real,           -- m3/s: peak flow that scours young seedlings (red)
    FC2ScourQYellowThreshold real,           -- m3/s (yellow)
    FC2YrsVulnerable         int,            -- years after initiation seedlings can be scoured
    DataInstanceFC2          int,
    ThreshSeedlingStatusID   int,            -- SummaryOut_PMThresholds.ID for the FC1 green counts
    CrossSectionDataInstance int NOT NULL
);

-- Surveyed cross-sections of a cross-section data set, each with its ground profile and rating table.
CREATE TABLE Physical_XSecSites (
    DataInstanceID int NOT NULL,
    CrossSectionID int NOT NULL,
    Name           varchar(100),
    RM             real NOT NULL,
    PRIMARY KEY (DataInstanceID, CrossSectionID)
);

CREATE TABLE Physical_XSecProfile (
    DataInstanceID int NOT NULL,
    CrossSectionID int NOT NULL,
    Distance       real NOT NULL,      -- m across the section
    Elevation      real NOT NULL,      -- m, ground
    IsHabitable    boolean NOT NULL,   -- cottonwood may establish at this node
    FOREIGN KEY (DataInstanceID, CrossSectionID) REFERENCES Physical_XSecSites
);

CREATE TABLE Physical_XSecRating (
    DataInstanceID int NOT NULL,
    CrossSectionID int NOT NULL,
    Discharge      real NOT NULL,      -- m3/s
    WaterElevation real NOT NULL,      -- m
    FOREIGN KEY (DataInstanceID, CrossSectionID) REFERENCES Physical_XSecSites
);

-- One row per node, cross-section and year of origin: the state on the minimum viability date.
CREATE TABLE FSOut_Riparian (
    RunID                    int NOT NULL,
    CrossSectionID           int NOT NULL,
    Date                     timestamp NOT NULL,
    Distance                 real,
    Q                        real,     -- m3/s
    WaterElevation           real,
    CapillaryFringeElevation real,
    RootElevation            real,     -- 991199 where no seedling
    SeedlingStatusID         int,      -- 1 alive, -1 not present, -9999 dead
    ColorID                  int
);
CREATE INDEX FSOut_Riparian_Run ON FSOut_Riparian (RunID, Date);

CREATE FUNCTION spFS_GetRiparianSettings(DataInstanceID int)
RETURNS TABLE ("SpeciesName" varchar, "SpeciesID" int, "FCRulesID" int, "SeedDispersalOnset" timestamp,
               "SeedDispersalEnd" timestamp, "DailyRootingDepth" real, "DroughtTolerance" int,
               "CapillaryFringeHeight" real, "MinViabilityDate" timestamp, "ViableRootDepth" real,
               "FC2ScourQRedThreshold" real, "FC2ScourQYellowThreshold" real, "FC2YrsVulnerable" int,
               "DataInstanceFC2" int, "ThreshSeedlingStatusID" int, "CrossSectionDataInstance" int)
LANGUAGE sql STABLE AS $$
    SELECT SpeciesName, SpeciesID, FCRulesID, SeedDispersalOnset, SeedDispersalEnd, DailyRootingDepth,
           DroughtTolerance, CapillaryFringeHeight, MinViabilityDate, ViableRootDepth, FC2ScourQRedThreshold,
           FC2ScourQYellowThreshold, FC2YrsVulnerable, DataInstanceFC2, ThreshSeedlingStatusID, CrossSectionDataInstance
    FROM FS_Riparian r WHERE r.DataInstanceID = spFS_GetRiparianSettings.DataInstanceID
$$;

-- Every node of the data set's cross-sections (the model reads only the next table).
CREATE FUNCTION spFS_GetRiparianCrossSections(CrossSectionDataInstance int)
RETURNS TABLE ("CrossSectionID" int, "Name" varchar, "RM" real, "Distance" real, "Elevation" real, "IsHabitable" boolean)
LANGUAGE sql STABLE AS $$
    SELECT s.CrossSectionID, s.Name, s.RM, p.Distance, p.Elevation, p.IsHabitable
    FROM Physical_XSecSites s JOIN Physical_XSecProfile p USING (DataInstanceID, CrossSectionID)
    WHERE s.DataInstanceID = spFS_GetRiparianCrossSections.CrossSectionDataInstance
    ORDER BY s.RM DESC, p.Distance
$$;

CREATE FUNCTION spFS_GetRiparianUniqueCrossSections(CrossSectionDataInstance int)
RETURNS TABLE ("CrossSectionID" int, "RM" real)
LANGUAGE sql STABLE AS $$
    SELECT CrossSectionID, RM FROM Physical_XSecSites s
    WHERE s.DataInstanceID = spFS_GetRiparianUniqueCrossSections.CrossSectionDataInstance
    ORDER BY RM DESC
$$;

-- Two result sets: the ground profile across the section, then its rating table (discharge
-- ascending, as CalculateWaterElevation needs).
CREATE FUNCTION spPhysical_GetXSecSiteInformation(DataInstanceID int, CrossSectionID int)
RETURNS SETOF refcursor LANGUAGE plpgsql AS $$
DECLARE
    curProfile refcursor := 'xsec_profile';
    curRating  refcursor := 'xsec_rating';
BEGIN
    OPEN curProfile FOR
        SELECT p.Distance AS "Distance", p.Elevation AS "Elevation", p.IsHabitable AS "IsHabitable"
        FROM Physical_XSecProfile p
        WHERE p.DataInstanceID = spPhysical_GetXSecSiteInformation.DataInstanceID
          AND p.CrossSectionID = spPhysical_GetXSecSiteInformation.CrossSectionID
        ORDER BY p.Distance;
    RETURN NEXT curProfile;
    OPEN curRating FOR
        SELECT r.Discharge AS "Discharge", r.WaterElevation AS "WaterElevation"
        FROM Physical_XSecRating r
        WHERE r.DataInstanceID = spPhysical_GetXSecSiteInformation.DataInstanceID
          AND r.CrossSectionID = spPhysical_GetXSecSiteInformation.CrossSectionID
        ORDER BY r.Discharge;
    RETURN NEXT curRating;
END $$;

CREATE FUNCTION spFS_CopyFSOut_Riparian()
RETURNS TABLE ("RunID" int, "CrossSectionID" int, "Date" timestamp, "Distance" real, "Q" real,
               "WaterElevation" real, "CapillaryFringeElevation" real, "RootElevation" real,
               "SeedlingStatusID" int, "ColorID" int)
LANGUAGE sql STABLE AS $$
    SELECT RunID, CrossSectionID, Date, Distance, Q, WaterElevation, CapillaryFringeElevation, RootElevation,
           SeedlingStatusID, ColorID
    FROM FSOut_Riparian WHERE false
$$;

-- <R><a>RunID</a><b>CrossSectionID</b><c>dd/Mon/yyyy</c><d>Distance</d><e>Q</e><f>WaterElevation</f>
-- <g>CapillaryFringeElevation</g><h>RootElevation</h><i>SeedlingStatusID</i><j>ColorID</j></R>
CREATE FUNCTION spFS_XMLBulkSaveRiparianOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    INSERT INTO FSOut_Riparian (RunID, CrossSectionID, Date, Distance, Q, WaterElevation, CapillaryFringeElevation,
                                RootElevation, SeedlingStatusID, ColorID)
    SELECT a, b, to_date(c, 'DD/Mon/YYYY'), d, e, f, g, h, i, j
    FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                  COLUMNS a int PATH 'a', b int PATH 'b', c text PATH 'c', d real PATH 'd', e real PATH 'e',
                          f real PATH 'f', g real PATH 'g', h real PATH 'h', i int PATH 'i', j int PATH 'j')
$$;

-- The run's earlier node rows and its FC1 annual colours (PMID passed: the model's own, 49).
CREATE FUNCTION spFSRiparianDelete(RunID int, PMID int)
RETURNS void LANGUAGE sql AS $$
    DELETE FROM FSOut_Riparian o WHERE o.RunID = spFSRiparianDelete.RunID;
    DELETE FROM FSOut_ARollColor a WHERE a.RunID = spFSRiparianDelete.RunID AND a.PMID = spFSRiparianDelete.PMID;
$$;

-- Per water year of the run's output: how many nodes hold a live seedling on the minimum
-- viability date (DoARoll_Riparian rates the count).
CREATE FUNCTION spFSOut_GetRiparianGreenCount(RunID int)
RETURNS TABLE ("GreenCount" int, "WaterYear" int)
LANGUAGE sql STABLE AS $$
    SELECT (count(*) FILTER (WHERE o.SeedlingStatusID = 1))::int, eft_WaterYear(o.Date)
    FROM FSOut_Riparian o WHERE o.RunID = spFSOut_GetRiparianGreenCount.RunID
    GROUP BY eft_WaterYear(o.Date) ORDER BY 2
$$;

-- Years of origin in which at least one seedling was alive on the minimum viability date; FC2
-- rates the scour risk of those cohorts.
CREATE FUNCTION spFSRiparian_SuccessfulInitiationYrs(RunID int)
RETURNS TABLE ("Year" int)
LANGUAGE sql STABLE AS $$
    SELECT g."WaterYear" FROM spFSOut_GetRiparianGreenCount(spFSRiparian_SuccessfulInitiationYrs.RunID) g
    WHERE g."GreenCount" > 0 ORDER BY 1
$$;

-- The flow locations that stand for the run's cross-sections: for each cross-section of the
-- scenario's riparian settings, the scenario's flow location nearest to it by river mile.
CREATE FUNCTION eft_RiparianFlowLocations(nRunID int)
RETURNS TABLE (FlowID int, LocationID int) LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN QUERY
    SELECT DISTINCT s.FlowID, near.LocationID
    FROM ModelRun_Runs r
    JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    JOIN FS_Riparian fr ON fr.DataInstanceID = s.FreemontCottonID
    JOIN Physical_XSecSites x ON x.DataInstanceID = fr.CrossSectionDataInstance
    CROSS JOIN LATERAL (
        SELECT l."LocationID" AS LocationID FROM spPhysical_LoadUniqueFlowLocations(s.FlowID) l
        WHERE l."PointRM" IS NOT NULL
        ORDER BY abs(l."PointRM" - x.RM), l."LocationID" LIMIT 1) near
    WHERE r.RunID = nRunID;
END $$;

-- Peak daily discharge (cfs) at the cross-sections' flow locations between the two dates.
CREATE FUNCTION spFSRiparian_ScourVulnerablePeriodMaxFlow(RunID int, dtDateStart timestamp, dtDateEnd timestamp)
RETURNS TABLE ("Discharge" double precision) LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN QUERY
    SELECT max(f.Discharge)::double precision
    FROM eft_RiparianFlowLocations(spFSRiparian_ScourVulnerablePeriodMaxFlow.RunID) l
    JOIN DataImport_Flow f ON f.DataInstanceID = l.FlowID AND f.LocationID = l.LocationID
    WHERE f.Date BETWEEN dtDateStart AND dtDateEnd;
END $$;

-- ---------------------------------------------------------------------------------------------
-- Large woody debris (Riparian class, PMID 76): no model of its own; the roll-up rates, for each
-- water year of the run, the days on which flows reach the wood-recruiting flow at each of the
-- scenario's LWD locations (the cells, FSOut_ARollColorSpatial), and the reach as a whole from the
-- cells' mean day count (FSOut_ARollColor). LWDID = ModelRun_Scenario.LWDID.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_LWDSettings (
    LWDID           int NOT NULL,
    LocationID      int NOT NULL,   -- flow location of the cell
    RecruitmentFlow real NOT NULL,  -- cfs: flows at or above this erode wooded banks
    ThresholdID     int NOT NULL,   -- SummaryOut_PMThresholds.ID: day-count limits and the PMID
    PRIMARY KEY (LWDID, LocationID)
);

CREATE TABLE FSOut_LWD (
    RunID          int NOT NULL,
    LocationID     int NOT NULL,
    WaterYear      int NOT NULL,
    PeakFlow       real,
    RecruitingDays int NOT NULL,
    ColorID        int NOT NULL
);

CREATE FUNCTION spFSOutLWDRollup(RunID int)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    nRunID int := spFSOutLWDRollup.RunID;
    nPMID  int;
    nThresholdID int;
BEGIN
    SELECT t.PMID, t.ID INTO nPMID, nThresholdID
    FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    JOIN FS_LWDSettings w ON w.LWDID = s.LWDID JOIN SummaryOut_PMThresholds t ON t.ID = w.ThresholdID
    WHERE r.RunID = nRunID LIMIT 1;

    DELETE FROM FSOut_LWD o WHERE o.RunID = nRunID;
    DELETE FROM FSOut_ARollColor a WHERE a.RunID = nRunID AND a.PMID = nPMID;
    DELETE FROM FSOut_ARollColorSpatial a WHERE a.RunID = nRunID AND a.PMID = nPMID;
    IF nPMID IS NULL THEN RETURN; END IF;

    INSERT INTO FSOut_LWD (RunID, LocationID, WaterYear, PeakFlow, RecruitingDays, ColorID)
    SELECT nRunID, w.LocationID, f.WaterYear, max(f.Discharge),
           count(*) FILTER (WHERE f.Discharge >= w.RecruitmentFlow)::int,
           eft_CountColor(count(*) FILTER (WHERE f.Discharge >= w.RecruitmentFlow)::int, w.ThresholdID)
    FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    JOIN FS_LWDSettings w ON w.LWDID = s.LWDID
    JOIN DataImport_Flow f ON f.DataInstanceID = s.FlowID AND f.LocationID = w.LocationID
    WHERE r.RunID = nRunID AND f.Date BETWEEN r.SimStart AND r.SimEnd
    GROUP BY w.LocationID, f.WaterYear, w.ThresholdID;

    INSERT INTO FSOut_ARollColorSpatial (RunID, Year, PMID, LocationID, AnnualSpatialColorID, LocationWeight)
    SELECT nRunID, o.WaterYear, nPMID, o.LocationID, o.ColorID, NULL FROM FSOut_LWD o WHERE o.RunID = nRunID;

    INSERT INTO FSOut_ARollColor (RunID, Year, PMID, AnnualColorID)
    SELECT nRunID, o.WaterYear, nPMID, eft_CountColor(round(avg(o.RecruitingDays))::int, nThresholdID)
    FROM FSOut_LWD o WHERE o.RunID = nRunID GROUP BY o.WaterYear;
END $$;

-- ---------------------------------------------------------------------------------------------
-- Bank swallow (BankSwallow class). BASWID = ModelRun_Scenario.BASWID.
-- BASW1 (PMID 9), nesting habitat renewal: days in the erosion season (before nesting) on which
-- the flow at the reach's flow location reaches the bank-cutting flow; fresh vertical banks need
-- enough of them. BASW2 (PMID 10), nest flooding: each colony's flow during the nesting season;
-- a colony is lost in a year when it reaches the nest-flooding flow on any day; the year is rated
-- on the share of colonies kept.
-- ---------------------------------------------------------------------------------------------
CREATE TABLE FS_BASWSettings (
    BASWID              int PRIMARY KEY,
    BASW1LocationID     int NOT NULL,   -- flow location for BASW1
    ErosionSeasonStart  date NOT NULL,  -- month and day (season may run over the new year)
    ErosionSeasonEnd    date NOT NULL,
    BankErosionFlow     real NOT NULL,  -- cfs
    BASW1ThresholdID    int NOT NULL,   -- day-count limits (ARollGoodCountAssignGood/Bad) and PMID
    NestingSeasonStart  date NOT NULL,
    NestingSeasonEnd    date NOT NULL,
    NestFloodFlow       real NOT NULL,  -- cfs
    BASW2ThresholdID    int NOT NULL    -- share-of-colonies-kept limits (ARollGoodOkTransValue/ARollOkBadTransValue) and PMID
);

CREATE TABLE FS_BASWColonies (
    BASWID      int NOT NULL REFERENCES FS_BASWSettings,
    LocationID  int NOT NULL,   -- the colony
    Name        varchar(100),
    RM          real NOT NULL,
    RMTolerance real NOT NULL,
    PRIMARY KEY (BASWID, LocationID)
);

CREATE TABLE FSOut_BASW1 (
    RunID        int NOT NULL,
    Date         timestamp NOT NULL,
    WaterYear    int NOT NULL,
    Discharge    real,
    IsErosionDay boolean NOT NULL
);

CREATE TABLE FSOut_BASW2 (
    RunID         int NOT NULL,
    LocationID    int NOT NULL,   -- colony
    Date          timestamp NOT NULL,
    WaterYear     int NOT NULL,
    Discharge     real,
    IsFloodingDay boolean NOT NULL
);

-- Month-day window test; a window whose end comes before its start runs over the new year.
CREATE FUNCTION eft_InSeason(d timestamp, dStart date, dEnd date) RETURNS boolean LANGUAGE sql IMMUTABLE AS $$
    SELECT CASE WHEN to_char(dStart, 'MMDD') <= to_char(dEnd, 'MMDD')
                THEN to_char(d, 'MMDD') BETWEEN to_char(dStart, 'MMDD') AND to_char(dEnd, 'MMDD')
                ELSE to_char(d, 'MMDD') >= to_char(dStart, 'MMDD') OR to_char(d, 'MMDD') <= to_char(dEnd, 'MMDD') END
$$;

CREATE FUNCTION eft_BASWSettings(nRunID int)
RETURNS SETOF FS_BASWSettings LANGUAGE sql STABLE AS $$
    SELECT b.* FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    JOIN FS_BASWSettings b ON b.BASWID = s.BASWID WHERE r.RunID = nRunID
$$;

CREATE FUNCTION spFSOutBASW1(RunID int, dtSimStart timestamp, dtSimEnd timestamp)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE nRunID int := spFSOutBASW1.RunID;
BEGIN
    DELETE FROM FSOut_BASW1 o WHERE o.RunID = nRunID;
    INSERT INTO FSOut_BASW1 (RunID, Date, WaterYear, Discharge, IsErosionDay)
    SELECT nRunID, f.Date, f.WaterYear, f.Discharge, f.Discharge >= b.BankErosionFlow
    FROM eft_BASWSettings(nRunID) b
    JOIN ModelRun_Runs r ON r.RunID = nRunID JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    JOIN DataImport_Flow f ON f.DataInstanceID = s.FlowID AND f.LocationID = b.BASW1LocationID
    WHERE f.Date BETWEEN dtSimStart AND dtSimEnd AND eft_InSeason(f.Date, b.ErosionSeasonStart, b.ErosionSeasonEnd);
END $$;

CREATE FUNCTION spFSOutBASW1Rollup(RunID int)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE nRunID int := spFSOutBASW1Rollup.RunID; nThresholdID int; nPMID int;
BEGIN
    SELECT t.ID, t.PMID INTO nThresholdID, nPMID FROM eft_BASWSettings(nRunID) b
    JOIN SummaryOut_PMThresholds t ON t.ID = b.BASW1ThresholdID;
    DELETE FROM FSOut_ARollColor a WHERE a.RunID = nRunID AND a.PMID = nPMID;
    INSERT INTO FSOut_ARollColor (RunID, Year, PMID, AnnualColorID)
    SELECT nRunID, o.WaterYear, nPMID, eft_CountColor((count(*) FILTER (WHERE o.IsErosionDay))::int, nThresholdID)
    FROM FSOut_BASW1 o WHERE o.RunID = nRunID GROUP BY o.WaterYear;
END $$;

-- Colonies of the run's scenario (BankSwallow places each between the flow locations).
CREATE FUNCTION spFSOutBASW2Locations(RunID int)
RETURNS TABLE ("LocationID" int, "RM" real, "RMTolerance" real, "Name" varchar)
LANGUAGE sql STABLE AS $$
    SELECT c.LocationID, c.RM, c.RMTolerance, c.Name
    FROM eft_BASWSettings(spFSOutBASW2Locations.RunID) b JOIN FS_BASWColonies c ON c.BASWID = b.BASWID
    ORDER BY c.RM DESC
$$;

-- Up to four colonies a call; a slot with BASWLocID 0 is empty. A colony's daily flow is
-- Q(up) + PerDiff * (Q(down) - Q(up)).
CREATE FUNCTION spFSOutBASW2(RunID int, dtSimStart timestamp, dtSimEnd timestamp,
    BASWLocID1 int DEFAULT 0, UpLocID1 int DEFAULT 0, DownLocID1 int DEFAULT 0, PerDiff1 real DEFAULT 0,
    BASWLocID2 int DEFAULT 0, UpLocID2 int DEFAULT 0, DownLocID2 int DEFAULT 0, PerDiff2 real DEFAULT 0,
    BASWLocID3 int DEFAULT 0, UpLocID3 int DEFAULT 0, DownLocID3 int DEFAULT 0, PerDiff3 real DEFAULT 0,
    BASWLocID4 int DEFAULT 0, UpLocID4 int DEFAULT 0, DownLocID4 int DEFAULT 0, PerDiff4 real DEFAULT 0)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE
    nRunID int := spFSOutBASW2.RunID;
    aColony int[]  := ARRAY[BASWLocID1, BASWLocID2, BASWLocID3, BASWLocID4];
    aUp     int[]  := ARRAY[UpLocID1, UpLocID2, UpLocID3, UpLocID4];
    aDown   int[]  := ARRAY[DownLocID1, DownLocID2, DownLocID3, DownLocID4];
    aPer    real[] := ARRAY[PerDiff1, PerDiff2, PerDiff3, PerDiff4];
BEGIN
    DELETE FROM FSOut_BASW2 o WHERE o.RunID = nRunID AND o.LocationID = ANY (array_remove(aColony, 0));
    INSERT INTO FSOut_BASW2 (RunID, LocationID, Date, WaterYear, Discharge, IsFloodingDay)
    SELECT nRunID, c.Colony, up.Date, up.WaterYear, q.Discharge, q.Discharge >= b.NestFloodFlow
    FROM unnest(aColony, aUp, aDown, aPer) AS c(Colony, UpLoc, DownLoc, Per)
    CROSS JOIN eft_BASWSettings(nRunID) b
    JOIN ModelRun_Runs r ON r.RunID = nRunID JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    JOIN DataImport_Flow up ON up.DataInstanceID = s.FlowID AND up.LocationID = c.UpLoc
    JOIN DataImport_Flow dn ON dn.DataInstanceID = s.FlowID AND dn.LocationID = c.DownLoc AND dn.Date = up.Date
    CROSS JOIN LATERAL (SELECT (up.Discharge + c.Per * (dn.Discharge - up.Discharge))::real AS Discharge) q
    WHERE c.Colony <> 0 AND up.Date BETWEEN dtSimStart AND dtSimEnd
      AND eft_InSeason(up.Date, b.NestingSeasonStart, b.NestingSeasonEnd);
END $$;

CREATE FUNCTION spFSOutBASW2Rollup(RunID int)
RETURNS void LANGUAGE plpgsql AS $$
DECLARE nRunID int := spFSOutBASW2Rollup.RunID; nPMID int; fGood real; fBad real;
BEGIN
    SELECT t.PMID, t.ARollGoodOkTransValue, t.ARollOkBadTransValue INTO nPMID, fGood, fBad
    FROM eft_BASWSettings(nRunID) b JOIN SummaryOut_PMThresholds t ON t.ID = b.BASW2ThresholdID;
    DELETE FROM FSOut_ARollColor a WHERE a.RunID = nRunID AND a.PMID = nPMID;
    INSERT INTO FSOut_ARollColor (RunID, Year, PMID, AnnualColorID)
    SELECT nRunID, k.WaterYear, nPMID,
           CASE WHEN k.ShareKept >= fGood THEN 1 WHEN k.ShareKept >= fBad THEN 2 ELSE 3 END
    FROM (SELECT c.WaterYear, avg(CASE WHEN c.Flooded THEN 0.0 ELSE 1.0 END) AS ShareKept
          FROM (SELECT o.WaterYear, o.LocationID, bool_or(o.IsFloodingDay) AS Flooded
                FROM FSOut_BASW2 o WHERE o.RunID = nRunID GROUP BY o.WaterYear, o.LocationID) c
          GROUP BY c.WaterYear) k;
END $$;
