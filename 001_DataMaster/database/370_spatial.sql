-- Spatial reports: a report of type 5 (annual spatial) or 6 (rollup spatial) in
-- XLReports names a Spatial_Report; ReportDefinition.CreateSpatialReport reads it with the six
-- spUISpatial* procedures (DataMaster.GetSpatialReportInfo), the zipped shapefile with
-- spUIShapefileBySpatialReportID, and the map's data with the report's query procedures
-- (XLReportQueries, 360_reports.sql): Spatial_Report.ReportQueryID gives the data the renderer
-- colours (ReportData), Spatial_Popup.PopupQueryID the popup's table (PopupDateFieldName null) or
-- time series. The example reports come with 970_example_spatial.sql; their shapefiles are written
-- at load time from Spatial_Features (scripts/SpatialShapefiles, run by scripts/db.sh).
-- Conventions: stubs/SqlServer/README.md.

-- Colours and sizes a rule draws with. Alphas 0-255 (255 opaque); lines take the border colour and
-- SizeMin as width; points grow from SizeMin at map scale SizeMinScale and above to SizeMax at
-- SizeMaxScale and below.
CREATE TABLE Spatial_Symbology (
    SymbologyID       int PRIMARY KEY,
    SymbologyName     varchar(100) NOT NULL,
    FillRed           int NOT NULL, FillGreen int NOT NULL, FillBlue int NOT NULL, FillAlpha int NOT NULL,
    BorderRed         int NOT NULL, BorderGreen int NOT NULL, BorderBlue int NOT NULL, BorderAlpha int NOT NULL,
    SizeMin           double precision NOT NULL,
    SizeMinScale      double precision NOT NULL,
    SizeMax           double precision NOT NULL,
    SizeMaxScale      double precision NOT NULL,
    DisplayDropShadow boolean NOT NULL DEFAULT false
);

-- RendererTypeID: 1 class (first rule whose criteria all pass), 2 pie chart per point (one slice
-- per rule, sized by its RollupValueFieldname), 3 class by date (TimeControl). Extent in
-- longitude/latitude. The location field names join the report's rows to the shapefile's features.
CREATE TABLE Spatial_Report (
    SpatialReportID                    int PRIMARY KEY,
    ReportQueryID                      int NOT NULL,
    SpatialShapefileName               varchar(100) NOT NULL,
    ShapefileVersion                   int NOT NULL DEFAULT 1,
    RendererTypeID                     int NOT NULL,
    ExtentMinX                         double precision NOT NULL,
    ExtentMinY                         double precision NOT NULL,
    ExtentMaxX                         double precision NOT NULL,
    ExtentMaxY                         double precision NOT NULL,
    BasemapURL                         varchar(400) NOT NULL,
    ReportLocationIDFieldName          varchar(100) NOT NULL DEFAULT 'LocationID',
    SpatialFeaturesLocationIDFieldName varchar(100) NOT NULL DEFAULT 'LocationID',
    Shapefile                          bytea
);

-- The features of each report's shapefile, in longitude/latitude (WKT). LocationIDs are the
-- program's location keys, so the report procedures take their names from here too.
CREATE TABLE Spatial_Features (
    SpatialReportID int NOT NULL REFERENCES Spatial_Report,
    LocationID      int NOT NULL,
    LocationName    varchar(200) NOT NULL,
    Geometry        text NOT NULL,
    PRIMARY KEY (SpatialReportID, LocationID)
);

CREATE TABLE Spatial_SymbologyRules (
    SymbologyRuleID      int PRIMARY KEY,
    SpatialReportID      int NOT NULL REFERENCES Spatial_Report,
    SymbologyID          int NOT NULL REFERENCES Spatial_Symbology,
    RollupValueFieldname varchar(100),
    SortOrder            int NOT NULL DEFAULT 0
);

-- A criterion passes when the row's ReportValueFieldName is at most ComparisonValue.
CREATE TABLE Spatial_SymbologyCriteria (
    SymbologyRuleID     int NOT NULL REFERENCES Spatial_SymbologyRules,
    ReportValueFieldName varchar(100) NOT NULL,
    ComparisonValue     double precision NOT NULL
);

-- PopupType: the chart type of a time series popup's fields (OBSARIA.map.enumChartType: 2 line,
-- 3 scatter).
CREATE TABLE Spatial_Popup (
    PopupID            int PRIMARY KEY,
    SpatialReportID    int NOT NULL REFERENCES Spatial_Report,
    PopupType          int NOT NULL DEFAULT 2,
    PopupDateFieldName varchar(100),
    PopupQueryID       int NOT NULL
);

-- A field labelled 'Location Name:' titles the popup's chart.
CREATE TABLE Spatial_PopupFields (
    PopupID             int NOT NULL REFERENCES Spatial_Popup,
    PopupValueFieldName varchar(100) NOT NULL,
    PopupDataLabel      varchar(100) NOT NULL,
    SortOrder           int NOT NULL DEFAULT 0
);

CREATE FUNCTION spUISpatialReportInfo(InSpatialReportID int)
RETURNS TABLE ("ReportQueryID" int, "SpatialShapefileName" varchar, "ShapefileVersion" int, "RendererTypeID" int,
               "ExtentMinX" double precision, "ExtentMinY" double precision, "ExtentMaxX" double precision,
               "ExtentMaxY" double precision, "BasemapURL" varchar, "ReportLocationIDFieldName" varchar,
               "SpatialFeaturesLocationIDFieldName" varchar)
LANGUAGE sql STABLE AS $$
    SELECT ReportQueryID, SpatialShapefileName, ShapefileVersion, RendererTypeID, ExtentMinX, ExtentMinY,
           ExtentMaxX, ExtentMaxY, BasemapURL, ReportLocationIDFieldName, SpatialFeaturesLocationIDFieldName
    FROM Spatial_Report WHERE SpatialReportID = InSpatialReportID
$$;

CREATE FUNCTION spUISpatialSymbologyRules(InSpatialReportID int)
RETURNS TABLE ("SymbologyRuleID" int, "SymbologyID" int, "RollupValueFieldname" varchar)
LANGUAGE sql STABLE AS $$
    SELECT SymbologyRuleID, SymbologyID, RollupValueFieldname FROM Spatial_SymbologyRules
    WHERE SpatialReportID = InSpatialReportID ORDER BY SortOrder, SymbologyRuleID
$$;

CREATE FUNCTION spUISpatialSymbologyCriteria(InSpatialReportID int)
RETURNS TABLE ("SymbologyRuleID" int, "ReportValueFieldName" varchar, "ComparisonValue" double precision)
LANGUAGE sql STABLE AS $$
    SELECT c.SymbologyRuleID, c.ReportValueFieldName, c.ComparisonValue
    FROM Spatial_SymbologyCriteria c JOIN Spatial_SymbologyRules r ON r.SymbologyRuleID = c.SymbologyRuleID
    WHERE r.SpatialReportID = InSpatialReportID
$$;

CREATE FUNCTION spUISpatialSymbology()
RETURNS TABLE ("SymbologyID" int, "SymbologyName" varchar, "FillRed" int, "FillGreen" int, "FillBlue" int,
               "FillAlpha" int, "BorderRed" int, "BorderGreen" int, "BorderBlue" int, "BorderAlpha" int,
               "SizeMin" double precision, "SizeMinScale" double precision, "SizeMax" double precision,
               "SizeMaxScale" double precision, "DisplayDropShadow" boolean)
LANGUAGE sql STABLE AS $$
    SELECT SymbologyID, SymbologyName, FillRed, FillGreen, FillBlue, FillAlpha, BorderRed, BorderGreen, BorderBlue,
           BorderAlpha, SizeMin, SizeMinScale, SizeMax, SizeMaxScale, DisplayDropShadow
    FROM Spatial_Symbology ORDER BY SymbologyID
$$;

CREATE FUNCTION spUISpatialPopup(InSpatialReportID int)
RETURNS TABLE ("PopupID" int, "PopupType" int, "PopupDateFieldName" varchar, "PopupQueryID" int)
LANGUAGE sql STABLE AS $$
    SELECT PopupID, PopupType, PopupDateFieldName, PopupQueryID FROM Spatial_Popup
    WHERE SpatialReportID = InSpatialReportID ORDER BY PopupID
$$;

CREATE FUNCTION spUISpatialPopupFields(InSpatialReportID int)
RETURNS TABLE ("PopupID" int, "PopupValueFieldName" varchar, "PopupDataLabel" varchar)
LANGUAGE sql STABLE AS $$
    SELECT f.PopupID, f.PopupValueFieldName, f.PopupDataLabel
    FROM Spatial_PopupFields f JOIN Spatial_Popup p ON p.PopupID = f.PopupID
    WHERE p.SpatialReportID = InSpatialReportID ORDER BY f.PopupID, f.SortOrder
$$;

-- The zipped shapefile (one varbinary column, read by a DataReader).
CREATE FUNCTION spUIShapefileBySpatialReportID(SpatialReportID int)
RETURNS TABLE ("Shapefile" bytea)
LANGUAGE sql STABLE AS $$
    SELECT s.Shapefile FROM Spatial_Report s WHERE s.SpatialReportID = spUIShapefileBySpatialReportID.SpatialReportID
$$;

-- ---------------------------------------------------------------------------------------------
-- Report query procedures of the spatial reports (called with @InRunID, @InPMID, @InYearStart,
-- @InYearEnd). One row per location unless a Date column makes a time series. plpgsql, since the
-- model output tables they read are created by later files.
-- ---------------------------------------------------------------------------------------------

CREATE FUNCTION eft_SpatialLocationName(InLocationID int)
RETURNS varchar LANGUAGE sql STABLE AS $$
    SELECT coalesce((SELECT f.LocationName FROM Spatial_Features f WHERE f.LocationID = InLocationID LIMIT 1),
                    (SELECT l.LocationName FROM Locations l WHERE l.LocationID = InLocationID),
                    'Location ' || InLocationID)
$$;

-- The PM's colour per location in the last year of the range (annual reports: the year).
CREATE FUNCTION spRptSpatialAnnualColors(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("LocationID" int, "LocationName" varchar, "Year" int, "AnnualSpatialColorID" int, "Colour" varchar)
LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN QUERY
    SELECT DISTINCT ON (s.LocationID) s.LocationID, eft_SpatialLocationName(s.LocationID), s.Year, s.AnnualSpatialColorID,
           (CASE s.AnnualSpatialColorID WHEN 1 THEN 'Good' WHEN 2 THEN 'Worrisome' WHEN 3 THEN 'Bad' ELSE 'Not rated' END)::varchar
    FROM FSOut_ARollColorSpatial s
    WHERE s.RunID = InRunID AND s.PMID = InPMID AND s.Year BETWEEN InYearStart AND InYearEnd
    ORDER BY s.LocationID, s.Year DESC;
END $$;

-- Years of each colour per location over the range (pie charts).
CREATE FUNCTION spRptSpatialColorSummary(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("LocationID" int, "LocationName" varchar, "GoodYears" int, "WorrisomeYears" int, "BadYears" int,
               "FirstYear" int, "LastYear" int)
LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN QUERY
    SELECT s.LocationID, eft_SpatialLocationName(s.LocationID),
           (count(*) FILTER (WHERE s.AnnualSpatialColorID = 1))::int,
           (count(*) FILTER (WHERE s.AnnualSpatialColorID = 2))::int,
           (count(*) FILTER (WHERE s.AnnualSpatialColorID = 3))::int,
           min(s.Year), max(s.Year)
    FROM FSOut_ARollColorSpatial s
    WHERE s.RunID = InRunID AND s.PMID = InPMID AND s.Year BETWEEN InYearStart AND InYearEnd
    GROUP BY s.LocationID ORDER BY s.LocationID;
END $$;

-- Daily flows of the run's scenario at the locations the PM has colours for, over the water years.
CREATE FUNCTION spRptSpatialDailyFlows(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("LocationID" int, "Date" timestamp, "Discharge" double precision)
LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN QUERY
    SELECT f.LocationID, f.Date, f.Discharge::double precision
    FROM ModelRun_Runs r JOIN ModelRun_Scenario sc ON sc.ScenarioID = r.ScenarioID
    JOIN DataImport_Flow f ON f.DataInstanceID = sc.FlowID
    WHERE r.RunID = InRunID AND f.WaterYear BETWEEN InYearStart AND InYearEnd
      AND f.LocationID IN (SELECT s.LocationID FROM FSOut_ARollColorSpatial s WHERE s.RunID = InRunID AND s.PMID = InPMID)
    ORDER BY f.LocationID, f.Date;
END $$;

-- Green sturgeon egg hazard by day at the spawning sites (FSOut_GreenSturgeon) in the years.
CREATE FUNCTION spRptSpatialSturgeonDaily(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("LocationID" int, "Date" timestamp, "ColorID" int, "WaterTemperature" double precision,
               "DailyMortality" double precision, "CumulativeMortality" double precision)
LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN QUERY
    SELECT g.LocationID, g.Date, g.ColorID, g.WaterTemperature::double precision,
           g.DailyMortality::double precision, g.CumulativeMortality::double precision
    FROM FSOut_GreenSturgeon g
    WHERE g.RunID = InRunID AND extract(year FROM g.Date)::int BETWEEN InYearStart AND InYearEnd
      AND g.WaterTemperature > -9999
    ORDER BY g.LocationID, g.Date;
END $$;

-- The spawning sites with their days of each colour and the hottest day in the years.
CREATE FUNCTION spRptSpatialSturgeonSites(InRunID int, InPMID int, InYearStart int, InYearEnd int)
RETURNS TABLE ("LocationID" int, "LocationName" varchar, "GoodDays" int, "WorrisomeDays" int, "BadDays" int,
               "MaxWaterTemperature" double precision)
LANGUAGE plpgsql STABLE AS $$
BEGIN
    RETURN QUERY
    SELECT d."LocationID", eft_SpatialLocationName(d."LocationID"),
           (count(*) FILTER (WHERE d."ColorID" = 1))::int, (count(*) FILTER (WHERE d."ColorID" = 2))::int,
           (count(*) FILTER (WHERE d."ColorID" = 3))::int, max(d."WaterTemperature")
    FROM spRptSpatialSturgeonDaily(InRunID, InPMID, InYearStart, InYearEnd) d
    GROUP BY d."LocationID" ORDER BY d."LocationID";
END $$;
