-- Excel reports: the report definitions' query rows, the procedures ReportDefinition
-- calls (spUIReportInfo, spUIQueriesForReport, spUIXLTemplateByID), and the report query
-- procedures that the query rows name in StoredProcName. The reports themselves (XLReports, in
-- 020_tables.sql) and their rows here come with 965_example_reports.sql; the template workbooks
-- are drawn at load time by scripts/ReportTemplates (scripts/db.sh) into XLReports.XLTemplate.

-- One row per query a report runs: the procedure, how it is called, and the cell its result goes
-- to (captions in XLTargetRow, rows below; an empty sheet name means the first sheet).
CREATE TABLE XLReportQueries (
    QueryID              int PRIMARY KEY,
    XLReportID           int NOT NULL REFERENCES XLReports,
    StoredProcName       varchar(128) NOT NULL,
    UsesParameters       boolean NOT NULL DEFAULT true,
    ParameterIsRunIDOnly boolean NOT NULL DEFAULT false,
    XLTargetSheet        varchar(31) NOT NULL DEFAULT '',
    XLTargetCol          int NOT NULL,
    XLTargetRow          int NOT NULL,
    SortOrder            int NOT NULL DEFAULT 0
);

CREATE FUNCTION spUIReportInfo(InReportID int)
RETURNS TABLE ("Name" varchar, "XLMacroToPerform" varchar, "XLTemplateVersion" int, "SpatialReportID" int)
LANGUAGE sql STABLE AS $$
    SELECT XLReportName, XLMacroToPerform, XLTemplateVersion, SpatialReportID
    FROM XLReports WHERE XLReportID = InReportID
$$;

CREATE FUNCTION spUIQueriesForReport(InReportID int)
RETURNS TABLE ("StoredProcName" varchar, "UsesParameters" boolean, "ParameterIsRunIDOnly" boolean,
               "XLTargetSheet" varchar, "XLTargetCol" int, "XLTargetRow" int, "QueryID" int)
LANGUAGE sql STABLE AS $$
    SELECT StoredProcName, UsesParameters, ParameterIsRunIDOnly, XLTargetSheet, XLTargetCol, XLTargetRow, QueryID
    FROM XLReportQueries WHERE XLReportID = InReportID
    ORDER BY SortOrder, QueryID
$$;

-- The report's template workbook (one varbinary column, read by a DataReader).
CREATE FUNCTION spUIXLTemplateByID(ID int)
RETURNS TABLE ("XLTemplate" bytea)
LANGUAGE sql STABLE AS $$
    SELECT XLTemplate FROM XLReports WHERE XLReportID = ID
$$;

-- ---------------------------------------------------------------------------------------------
-- Report query procedures. Their column names are the captions written above the rows.
-- ---------------------------------------------------------------------------------------------

-- The run a report is about (called with @InRunID only).
CREATE FUNCTION spRptRunInfo(InRunID int)
RETURNS TABLE ("Run" int, "Scenario" varchar, "Description" text, "Simulation start" timestamp,
               "Simulation end" timestamp, "Completed" timestamp)
LANGUAGE sql STABLE AS $$
    SELECT r.RunID, s.ScenName, s.ScenDescription, r.SimStart, r.SimEnd, r.DateCompleted
    FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    WHERE r.RunID = InRunID
$$;

-- What the colour codes mean (called without parameters).
CREATE FUNCTION spRptColorLegend()
RETURNS TABLE ("Colour code" int, "Meaning" varchar)
LANGUAGE sql IMMUTABLE AS $$
    VALUES (1, 'Good'::varchar), (2, 'Worrisome'), (3, 'Bad')
$$;

-- One PM's annual colours in the run, for the report's years.
CREATE FUNCTION spRptIndicatorAnnualColors(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("Year" int, "PM" varchar, "Colour code" int, "Colour" varchar)
LANGUAGE sql STABLE AS $$
    SELECT c.Year, i.IndicatorName, c.AnnualColorID,
           CASE c.AnnualColorID WHEN 1 THEN 'Good' WHEN 2 THEN 'Worrisome' WHEN 3 THEN 'Bad' ELSE 'Other' END::varchar
    FROM FSOut_ARollColor c JOIN Indicators i ON i.IndicatorID = c.PMID
    WHERE c.RunID = InRunID AND c.PMID = InPMID AND c.Year BETWEEN InYearStart AND InYearEnd
    ORDER BY c.Year
$$;

-- The threshold set the run used for the PM (hazard thresholds, MetaDataTypeID 3).
CREATE FUNCTION spRptIndicatorThresholds(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("Threshold set" varchar, "Good/OK transition" double precision, "OK/bad transition" double precision,
               "Good years were" text, "Bad years were" text)
LANGUAGE sql STABLE AS $$
    SELECT t.Name, t.GoodOkTransValue, t.OkBadTransValue, t.GoodYearsWere, t.BadYearsWere
    FROM DataOut_MetaData_ScenDetails d JOIN SummaryOut_PMThresholds t ON t.ID = d.DataInst_ThreshID
    WHERE d.RunID = InRunID AND d.DataKindID = InPMID AND d.MetaDataTypeID = 3
$$;

-- Years of each colour per PM of one eco region in the run, for the report's years (InPMID is -1
-- for diagnostic reports: all the region's PMs). The callers below fix the region.
CREATE FUNCTION RptRunColorSummary(InRunID int, InPMID int, InYearStart int, InYearEnd int, InEcoRegionDisplayID int)
RETURNS TABLE ("PM" varchar, "Good years" bigint, "Worrisome years" bigint, "Bad years" bigint, "First year" int, "Last year" int)
LANGUAGE sql STABLE AS $$
    SELECT i.IndicatorName,
           count(*) FILTER (WHERE c.AnnualColorID = 1),
           count(*) FILTER (WHERE c.AnnualColorID = 2),
           count(*) FILTER (WHERE c.AnnualColorID = 3),
           min(c.Year), max(c.Year)
    FROM FSOut_ARollColor c JOIN Indicators i ON i.IndicatorID = c.PMID
    WHERE c.RunID = InRunID AND c.Year BETWEEN InYearStart AND InYearEnd
      AND (InPMID < 0 OR c.PMID = InPMID)
      AND i.EcoRegionDisplayID = InEcoRegionDisplayID
    GROUP BY i.IndicatorName, i.IndicatorSortOrder
    ORDER BY i.IndicatorSortOrder
$$;

CREATE FUNCTION spRptSacramentoColorSummary(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("PM" varchar, "Good years" bigint, "Worrisome years" bigint, "Bad years" bigint, "First year" int, "Last year" int)
LANGUAGE sql STABLE AS $$ SELECT * FROM RptRunColorSummary(InRunID, InPMID, InYearStart, InYearEnd, 1) $$;

CREATE FUNCTION spRptDeltaColorSummary(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("PM" varchar, "Good years" bigint, "Worrisome years" bigint, "Bad years" bigint, "First year" int, "Last year" int)
LANGUAGE sql STABLE AS $$ SELECT * FROM RptRunColorSummary(InRunID, InPMID, InYearStart, InYearEnd, 2) $$;
