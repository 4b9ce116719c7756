-- Example spatial reports, one of each shape and renderer, made-up features in the
-- example area (WGS 84 longitude/latitude):
--   1 CH1 fall-run Chinook (PM 14) on the Sacramento River reaches: lines, class renderer, annual; popup table
--     and the scenario's daily flows as a chart.
--   2 InvD1 (PM 80) on Delta regions: polygons, class renderer, annual; popup table.
--   3 GS1 (PM 13) at the green sturgeon spawning sites: points, class renderer by date (TimeControl),
--     annual; popup table and daily water temperature / cumulative mortality charts.
--   4 DS1 (PM 65) at the X2 stations: points, pie charts of the years of each colour, rollup.
-- The zipped shapefiles are written at load time from Spatial_Features (scripts/SpatialShapefiles).

INSERT INTO Spatial_Symbology (SymbologyID, SymbologyName, FillRed, FillGreen, FillBlue, FillAlpha,
                               BorderRed, BorderGreen, BorderBlue, BorderAlpha, SizeMin, SizeMinScale, SizeMax, SizeMaxScale, DisplayDropShadow) VALUES
    (1,  'Good (line)',        0, 160, 0, 255,    0, 160, 0, 255,     6, 2000000, 6, 100000, false),
    (2,  'Worrisome (line)',   240, 200, 0, 255,  240, 200, 0, 255,   6, 2000000, 6, 100000, false),
    (3,  'Bad (line)',         210, 0, 0, 255,    210, 0, 0, 255,     6, 2000000, 6, 100000, false),
    (4,  'Not rated (line)',   128, 128, 128, 255, 128, 128, 128, 255, 3, 2000000, 3, 100000, false),
    (5,  'Good (area)',        0, 170, 0, 150,    0, 90, 0, 255,      2, 2000000, 2, 100000, false),
    (6,  'Worrisome (area)',   250, 210, 0, 150,  150, 120, 0, 255,   2, 2000000, 2, 100000, false),
    (7,  'Bad (area)',         220, 0, 0, 150,    120, 0, 0, 255,     2, 2000000, 2, 100000, false),
    (8,  'Not rated (area)',   160, 160, 160, 120, 90, 90, 90, 255,   1, 2000000, 1, 100000, false),
    (9,  'Good (point)',       0, 170, 0, 230,    0, 0, 0, 255,       14, 2000000, 30, 100000, true),
    (10, 'Worrisome (point)',  250, 210, 0, 230,  0, 0, 0, 255,       14, 2000000, 30, 100000, true),
    (11, 'Bad (point)',        220, 0, 0, 230,    0, 0, 0, 255,       14, 2000000, 30, 100000, true),
    (12, 'Not rated (point)',  160, 160, 160, 230, 0, 0, 0, 255,      10, 2000000, 20, 100000, true);

INSERT INTO Spatial_Report (SpatialReportID, ReportQueryID, SpatialShapefileName, ShapefileVersion, RendererTypeID,
                            ExtentMinX, ExtentMinY, ExtentMaxX, ExtentMaxY, BasemapURL) VALUES
    (1, 1101, 'EFT_SacramentoReaches', 1, 1, -122.9, 38.0, -121.0, 40.8, 'http://services.arcgisonline.com/ArcGIS/rest/services/'),
    (2, 1201, 'EFT_DeltaRegions',      1, 1, -122.2, 37.7, -121.2, 38.45, 'http://services.arcgisonline.com/ArcGIS/rest/services/'),
    (3, 1301, 'EFT_SturgeonSites',     1, 3, -122.6, 39.5, -121.6, 40.4, 'http://services.arcgisonline.com/ArcGIS/rest/services/'),
    (4, 1401, 'EFT_DeltaStations',     1, 2, -122.3, 37.9, -121.5, 38.3, 'http://services.arcgisonline.com/ArcGIS/rest/services/');

INSERT INTO Spatial_Features (SpatialReportID, LocationID, LocationName, Geometry) VALUES
    (1, 11, 'Keswick to Anderson (RM 302-280)',       'LINESTRING(-122.446 40.611, -122.38 40.52, -122.30 40.45)'),
    (1, 12, 'Anderson to Woodson Bridge (RM 280-230)', 'LINESTRING(-122.30 40.45, -122.19 40.29, -122.10 40.10, -122.07 39.93)'),
    (1, 13, 'Woodson Bridge to Butte City (RM 230-170)', 'LINESTRING(-122.07 39.93, -121.99 39.75, -122.00 39.60, -121.99 39.46)'),
    (1, 14, 'Butte City to Knights Landing (RM 170-90)', 'LINESTRING(-121.99 39.46, -121.90 39.20, -121.82 39.01, -121.72 38.80)'),
    (1, 15, 'Knights Landing to Sacramento (RM 90-60)', 'LINESTRING(-121.72 38.80, -121.60 38.78, -121.51 38.58)'),
    (1, 16, 'Sacramento to Collinsville (RM 60-0)',    'LINESTRING(-121.51 38.58, -121.50 38.46, -121.58 38.24, -121.69 38.16, -121.85 38.07)'),
    (2, 501, 'Suisun Bay',    'POLYGON((-122.12 38.02, -121.92 38.02, -121.92 38.13, -122.12 38.13, -122.12 38.02))'),
    (2, 502, 'Western Delta', 'POLYGON((-121.92 38.00, -121.70 38.00, -121.70 38.13, -121.92 38.13, -121.92 38.00))'),
    (2, 503, 'Central Delta', 'POLYGON((-121.70 37.95, -121.50 37.95, -121.50 38.15, -121.70 38.15, -121.70 37.95))'),
    (2, 504, 'South Delta',   'POLYGON((-121.70 37.75, -121.30 37.75, -121.30 37.95, -121.70 37.95, -121.70 37.75))'),
    (2, 505, 'North Delta',   'POLYGON((-121.70 38.15, -121.45 38.15, -121.45 38.40, -121.70 38.40, -121.70 38.15))'),
    (3, 21, 'Red Bluff spawning reach',     'POINT(-122.235 40.176)'),
    (3, 22, 'Hamilton City spawning reach', 'POINT(-121.99 39.75)'),
    (4, 401, 'Martinez',      'POINT(-122.13 38.03)'),
    (4, 402, 'Port Chicago',  'POINT(-122.03 38.06)'),
    (4, 403, 'Chipps Island', 'POINT(-121.92 38.05)'),
    (4, 404, 'Collinsville',  'POINT(-121.85 38.07)'),
    (4, 405, 'Emmaton',       'POINT(-121.74 38.08)'),
    (4, 406, 'Rio Vista',     'POINT(-121.69 38.16)');

-- Class rules, tried in order: colour code at most 0 (not rated: -1111, -9999) grey, at most 1
-- green, 2 yellow, 3 red, and anything else grey (the last rule has no criteria).
INSERT INTO Spatial_SymbologyRules (SymbologyRuleID, SpatialReportID, SymbologyID, RollupValueFieldname, SortOrder)
SELECT r.SpatialReportID * 10 + k.n, r.SpatialReportID,
       r.FirstSymbology + CASE WHEN k.n BETWEEN 1 AND 3 THEN k.n - 1 ELSE 3 END, NULL, k.n
FROM (VALUES (1, 1), (2, 5), (3, 9)) AS r(SpatialReportID, FirstSymbology)
CROSS JOIN generate_series(0, 4) AS k(n);
INSERT INTO Spatial_SymbologyCriteria (SymbologyRuleID, ReportValueFieldName, ComparisonValue)
SELECT r.SpatialReportID * 10 + k.n, r.ValueField, k.n
FROM (VALUES (1, 'AnnualSpatialColorID'), (2, 'AnnualSpatialColorID'), (3, 'ColorID')) AS r(SpatialReportID, ValueField)
CROSS JOIN generate_series(0, 3) AS k(n);
-- Pie slices: one rule per colour, sized by its count of years.
INSERT INTO Spatial_SymbologyRules (SymbologyRuleID, SpatialReportID, SymbologyID, RollupValueFieldname, SortOrder) VALUES
    (41, 4, 9, 'GoodYears', 1), (42, 4, 10, 'WorrisomeYears', 2), (43, 4, 11, 'BadYears', 3);

-- Popups: a table (no date field) and, where there is one, a time series chart.
INSERT INTO Spatial_Popup (PopupID, SpatialReportID, PopupType, PopupDateFieldName, PopupQueryID) VALUES
    (11, 1, 2, NULL, 1101), (12, 1, 2, 'Date', 1102),
    (21, 2, 2, NULL, 1201),
    (31, 3, 2, NULL, 1302), (32, 3, 2, 'Date', 1301),
    (41, 4, 2, NULL, 1401);
INSERT INTO Spatial_PopupFields (PopupID, PopupValueFieldName, PopupDataLabel, SortOrder) VALUES
    (11, 'LocationName', 'Location Name:', 1), (11, 'Year', 'Water year', 2), (11, 'Colour', 'Fall-run Chinook', 3),
    (12, 'Discharge', 'Daily flow (cfs)', 1),
    (21, 'LocationName', 'Location Name:', 1), (21, 'Year', 'Water year', 2), (21, 'Colour', 'Invasive species deterrence', 3),
    (31, 'LocationName', 'Location Name:', 1), (31, 'GoodDays', 'Good days', 2), (31, 'WorrisomeDays', 'Worrisome days', 3),
    (31, 'BadDays', 'Bad days', 4), (31, 'MaxWaterTemperature', 'Warmest day (C)', 5),
    (32, 'WaterTemperature', 'Water temperature (C)', 1), (32, 'CumulativeMortality', 'Cumulative egg mortality', 2),
    (41, 'LocationName', 'Location Name:', 1), (41, 'GoodYears', 'Good years', 2), (41, 'WorrisomeYears', 'Worrisome years', 3),
    (41, 'BadYears', 'Bad years', 4);

-- The reports (XLReportTypeID 5 annual spatial, 6 rollup spatial) and their queries.
INSERT INTO XLReports (XLReportID, XLReportName, XLReportDescription, XLReportTypeID, IndicatorID, IndicatorGroupID,
                       EcoRegionDisplayID, XLMacroToPerform, XLTemplateVersion, SpatialReportID) VALUES
    (11, 'CH1 reach map', 'The year''s fall-run Chinook colour of each Sacramento River reach', 5, 14, 1, 1, NULL, NULL, 1),
    (12, 'InvD1 map', 'The year''s invasive species deterrence colour of each Delta region', 5, 80, 8, 2, NULL, NULL, 2),
    (13, 'GS1 daily map', 'Green sturgeon egg hazard day by day at the spawning sites', 5, 13, 3, 1, NULL, NULL, 3),
    (14, 'DS1 station map', 'Years of each Delta smelt spawning colour at the X2 stations', 6, 65, 5, 2, NULL, NULL, 4);
INSERT INTO XLReportQueries (QueryID, XLReportID, StoredProcName, UsesParameters, ParameterIsRunIDOnly,
                             XLTargetSheet, XLTargetCol, XLTargetRow, SortOrder) VALUES
    (1101, 11, 'spRptSpatialAnnualColors',  true, false, '', 1, 1, 1),
    (1102, 11, 'spRptSpatialDailyFlows',    true, false, '', 1, 1, 2),
    (1201, 12, 'spRptSpatialAnnualColors',  true, false, '', 1, 1, 1),
    (1301, 13, 'spRptSpatialSturgeonDaily', true, false, '', 1, 1, 1),
    (1302, 13, 'spRptSpatialSturgeonSites', true, false, '', 1, 1, 2),
    (1401, 14, 'spRptSpatialColorSummary',  true, false, '', 1, 1, 1);

-- Example results where the models have not stored any (the models replace them when run):
-- colours per location for CH1 fall-run Chinook per reach, InvD1 per region and DS1 per station,
-- water years 2000-2004.
INSERT INTO FSOut_ARollColorSpatial (RunID, Year, PMID, LocationID, AnnualSpatialColorID, LocationWeight)
SELECT r.RunID, y, p.PMID, l, 1 + (r.RunID * 5 + l + y * 2 + p.PMID) % 3, NULL
FROM ModelRun_Runs r
CROSS JOIN generate_series(2000, 2004) AS y
CROSS JOIN (VALUES (14, ARRAY[11, 12, 13, 14, 15, 16]), (80, ARRAY[501, 502, 503, 504, 505]), (65, ARRAY[401, 402, 403, 404, 405, 406])) AS p(PMID, Locs)
CROSS JOIN LATERAL unnest(p.Locs) AS l
WHERE r.RunID IN (1, 2)
  AND NOT EXISTS (SELECT 1 FROM FSOut_ARollColorSpatial s WHERE s.RunID = r.RunID AND s.PMID = p.PMID);

-- Green sturgeon by day, April-June, at the two spawning sites: the water temperature of the
-- nearest station upstream (Bend Bridge for Red Bluff, Hamilton City) in C plus 2 C of warming
-- in the spawning reach; the day's hazard green at most 15.5 C, yellow at most 18.5 C, else red;
-- mortality rising linearly between the two, summed over the season.
DO $$
BEGIN
    IF to_regclass('fsout_greensturgeon') IS NULL THEN RETURN; END IF;
    INSERT INTO FSOut_GreenSturgeon (RunID, LocationID, Date, WaterTemperature, ColorID, Weight, DailyMortality, CumulativeMortality)
    SELECT x.RunID, x.Site, x.Date, x.T,
           CASE WHEN x.T <= 15.5 THEN 1 WHEN x.T <= 18.5 THEN 2 ELSE 3 END,
           1.0 / 91, x.M / 91,
           sum(x.M / 91) OVER (PARTITION BY x.RunID, x.Site, extract(year FROM x.Date) ORDER BY x.Date)
    FROM (SELECT r.RunID, s.Site, t.Date, round(((t.WaterTemperature - 32) * 5 / 9 + 2)::numeric, 1)::real AS T,
                 least(greatest(((t.WaterTemperature - 32) * 5 / 9 + 2 - 15.5) / 3, 0), 1) AS M
          FROM ModelRun_Runs r JOIN ModelRun_Scenario sc ON sc.ScenarioID = r.ScenarioID
          CROSS JOIN (VALUES (21, 12), (22, 13)) AS s(Site, Station)
          JOIN DataImport_Temperature t ON t.DataInstanceID = sc.WaterTemperatureID AND t.LocationID = s.Station
          WHERE r.RunID IN (1, 2) AND extract(month FROM t.Date) BETWEEN 4 AND 6
            AND NOT EXISTS (SELECT 1 FROM FSOut_GreenSturgeon g WHERE g.RunID = r.RunID)) AS x;
END $$;
