-- Shared pieces of the models: the places each model works at (spFSLocations), and the annual
-- roll-up (FSModels.Threshold_RollupMgr and DataMasterFSModels' SummaryOut region): the threshold
-- row, and the yearly colour per run/PM (FSOut_ARollColor, in 020_tables.sql) and per
-- run/PM/location (FSOut_ARollColorSpatial).
-- Colours: DataMaster.MUtilitiesGeneral.enumSummaryOut_ThresholdColors. Conventions: stubs/SqlServer/README.md.

CREATE TABLE FSOut_ARollColorSpatial (
    RunID                int NOT NULL,
    Year                 int NOT NULL,
    PMID                 int NOT NULL,
    LocationID           int NOT NULL,
    AnnualSpatialColorID int NOT NULL,
    LocationWeight       real
);
CREATE INDEX FSOut_ARollColorSpatial_Run ON FSOut_ARollColorSpatial (RunID, PMID);

-- The places each model works at (CFSBase loads them for its PMID; CCSFlowData asks for PMID -1):
-- a river-mile reach RMUp-RMDown with a point and a tolerance. Each model family adds its rows.
CREATE TABLE FS_Locations (
    PMID        int NOT NULL,
    LocationID  int NOT NULL,
    RMUp        real,
    RMDown      real,
    RMPoint     real,
    RMTolerance real,
    PRIMARY KEY (PMID, LocationID)
);

CREATE FUNCTION spFSLocations(PMID int)
RETURNS TABLE ("PMID" int, "LocationID" int, "RMUp" real, "RMDown" real, "RMPoint" real, "RMTolerance" real)
LANGUAGE sql STABLE AS $$
    SELECT l.PMID, l.LocationID, l.RMUp, l.RMDown, l.RMPoint, l.RMTolerance FROM FS_Locations l
    WHERE l.PMID = spFSLocations.PMID ORDER BY l.RMUp DESC, l.LocationID
$$;

-- One threshold set with its PM's flags (Threshold_RollupMgr.New reads Rows(0)).
CREATE FUNCTION spFS_GetPMThresholds(ID int)
RETURNS TABLE ("ID" int, "PMID" int, "Name" varchar, "AlternateName" varchar, "IsFocalSpeciesPM" boolean,
               "IsPositiveDirection" boolean, "InvalidationQ" double precision, "FSOutTableName" varchar,
               "DayGoodOk" real, "DayOkBad" real,
               "GoodOkTransValue" double precision, "OkBadTransValue" double precision, "TransNumStDev" real,
               "ARollGoodOkTransValue" real, "ARollOkBadTransValue" real,
               "ARollGoodCountAssignGood" int, "ARollGoodCountAssignOk" int, "ARollGoodCountAssignBad" int,
               "ARollOkCountAssignGood" int, "ARollOkCountAssignOk" int, "ARollOkCountAssignBad" int,
               "ARollBadCountAssignGood" int, "ARollBadCountAssignOk" int, "ARollBadCountAssignBad" int,
               "ARollNumStDev" real, "PrecedenceDescr" text, "Note" text)
LANGUAGE sql STABLE AS $$
    SELECT t.ID, t.PMID, coalesce(t.Name, i.IndicatorName), coalesce(t.AlternateName, i.AlternateName, i.IndicatorName),
           i.IsFocalSpeciesPM, i.IsPositiveDirection, coalesce(t.InvalidationQ, i.InvalidationQ),
           coalesce(i.FSOutTableName, ''),
           t.DayGoodOk, t.DayOkBad, t.GoodOkTransValue, t.OkBadTransValue, t.TransNumStDev,
           t.ARollGoodOkTransValue, t.ARollOkBadTransValue,
           t.ARollGoodCountAssignGood, t.ARollGoodCountAssignOK, t.ARollGoodCountAssignBad,
           t.ARollOKCountAssignGood, t.ARollOKCountAssignOK, t.ARollOKCountAssignBad,
           t.ARollBadCountAssignGood, t.ARollBadCountAssignOK, t.ARollBadCountAssignBad,
           t.ARollNumStDev, t.PrecedenceDescr, t.Note
    FROM SummaryOut_PMThresholds t JOIN Indicators i ON i.IndicatorID = t.PMID
    WHERE t.ID = spFS_GetPMThresholds.ID
$$;

-- Empty structures the program fills and hands back as XML.
CREATE FUNCTION spFS_CopyFSOut_ARollColor()
RETURNS TABLE ("RunID" int, "Year" int, "PMID" int, "AnnualColorID" int)
LANGUAGE sql STABLE AS $$
    SELECT RunID, Year, PMID, AnnualColorID FROM FSOut_ARollColor WHERE false
$$;

CREATE FUNCTION spFS_CopyFSOut_ARollColorSpatial()
RETURNS TABLE ("RunID" int, "Year" int, "PMID" int, "LocationID" int, "AnnualSpatialColorID" int, "LocationWeight" real)
LANGUAGE sql STABLE AS $$
    SELECT RunID, Year, PMID, LocationID, AnnualSpatialColorID, LocationWeight FROM FSOut_ARollColorSpatial WHERE false
$$;

-- XML bulk saves (<InsertRows><R><a>RunID</a><b>Year</b>...</R></InsertRows>, RowPattern /InsertRows/R).
-- A run's earlier colours for the same PM and year are replaced.
CREATE FUNCTION spFS_XMLBulkSaveFSOut_ARollColorOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    WITH x AS (
        SELECT * FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                               COLUMNS a int PATH 'a', b int PATH 'b', c int PATH 'c', d int PATH 'd')),
    old AS (
        DELETE FROM FSOut_ARollColor f USING x WHERE f.RunID = x.a AND f.Year = x.b AND f.PMID = x.c)
    INSERT INTO FSOut_ARollColor (RunID, Year, PMID, AnnualColorID) SELECT a, b, c, d FROM x
$$;

CREATE FUNCTION spFS_XMLBulkSaveFSOut_ARollColorSpatialOutput(RowPattern varchar, XMLdoc text)
RETURNS void LANGUAGE sql AS $$
    WITH x AS (
        SELECT * FROM xmltable(RowPattern PASSING xmlparse(document XMLdoc)
                               COLUMNS a int PATH 'a', b int PATH 'b', c int PATH 'c', d int PATH 'd',
                                       e int PATH 'e', f real PATH 'f')),
    old AS (
        DELETE FROM FSOut_ARollColorSpatial s USING x
        WHERE s.RunID = x.a AND s.Year = x.b AND s.PMID = x.c AND s.LocationID = x.d)
    INSERT INTO FSOut_ARollColorSpatial (RunID, Year, PMID, LocationID, AnnualSpatialColorID, LocationWeight)
    SELECT a, b, c, d, e, f FROM x
$$;

-- Run dialog (200_run_pipeline.sql): a row when the run already has model results (every model writes its annual roll-up).
CREATE FUNCTION spUIGetFirstFSOutDataRecord(InRunID int)
RETURNS TABLE ("RunID" int)
LANGUAGE sql STABLE AS $$
    SELECT InRunID WHERE EXISTS (SELECT 1 FROM FSOut_ARollColor c WHERE c.RunID = InRunID)
                      OR EXISTS (SELECT 1 FROM FSOut_ARollColorSpatial s WHERE s.RunID = InRunID)
$$;
