-- Example settings of the Delta models (700_delta.sql) for both example scenarios, on the
-- example physical data of 910_example_physical.sql (water years 2000-2004; flow wetness 1.2,
-- 0.8, 0.9, 1.1, 1.0; the alternative scenario has flows x 0.9, EC x 1.1, water +1 F, stage
-- +0.5 ft). EC there repeats every year, so the EC-driven measures (DS1, DS2, LS1, invasive
-- deterrence) tell the two scenarios apart rather than the years; the flow-driven ones (DS4,
-- splittail) tell the years apart. What this file adds to the shared physical data:
--   water temperatures at Chipps Island (403) and Emmaton (405), as 910's formula with a Delta
--   offset (+6 F, +5 F); the Yolo Bypass inflows 85 and 316 (0.7 and 0.3 of the flow at 317),
--   which the splittail model adds up; and Old River's tidally filtered flow (-0.8 x its
--   discharge), which DS4 needs beside Middle River's.

UPDATE ModelRun_Scenario SET DeltaSmeltID = 1, LSID = 1, TWID = 1, InvDetID = 1 WHERE ScenarioID IN (1, 2);

INSERT INTO Locations (LocationID, LocationName, EcoRegionDisplayID, PointRM, RMStart, RMEnd) VALUES
    (85,  'Fremont Weir spill to the Yolo Bypass', 2, NULL, NULL, NULL),
    (316, 'Yolo Bypass west-side streams',         2, NULL, NULL, NULL);

INSERT INTO DataImport_Flow (DataInstanceID, LocationID, Date, WaterYear, Discharge, QTidallyFiltered)
SELECT f.DataInstanceID, s.LocationID, f.Date, f.WaterYear, round(f.Discharge * s.Share), NULL
FROM DataImport_Flow f CROSS JOIN (VALUES (85, 0.7), (316, 0.3)) AS s(LocationID, Share)
WHERE f.LocationID = 317;

UPDATE DataImport_Flow SET QTidallyFiltered = round(-0.8 * Discharge) WHERE LocationID = 305;

INSERT INTO DataImport_Temperature (DataInstanceID, LocationID, Date, WaterYear, WaterTemperature)
SELECT i.DataInstanceID, l.LocationID, d::timestamp,
       CASE WHEN extract(month FROM d) >= 10 THEN extract(year FROM d)::int + 1 ELSE extract(year FROM d)::int END,
       round((55 - 8 * cos(2 * pi() * (d::date - make_date(CASE WHEN extract(month FROM d) >= 10 THEN extract(year FROM d)::int
                                                                  ELSE extract(year FROM d)::int - 1 END, 10, 1)) / 365 - 2.1)
              + l.TOffset + i.Plus)::numeric, 1)
FROM generate_series(DATE '1999-10-01', DATE '2004-09-30', interval '1 day') AS d
CROSS JOIN (VALUES (403, 6), (405, 5)) AS l(LocationID, TOffset)
CROSS JOIN (VALUES (111, 0), (112, 1)) AS i(DataInstanceID, Plus);

-- Threshold sets (the PMID takes the colours). DS1 (65) and LS1 (105) use 900's sets 65 and 105;
-- their models grade with the limits in their own settings below. TW sets hold areas in m2.
INSERT INTO SummaryOut_PMThresholds (ID, PMID, Name, AlternateName, ARollGoodOkTransValue, ARollOkBadTransValue, Note) VALUES
    (6601, 66, 'DS2 habitat index', 'DS2', 0.6, 0.4, 'Habitat index from the February-June mean X2'),
    (6801, 68, 'DS4 entrainment', 'DS4', 0.2, 0.25, 'Share of delta smelt entrained, March-May'),
    (7101, 71, 'TW1 wetland area', 'TW1', 200000, 150000, 'Wetland area between mean tide and extreme high water, m2'),
    (7201, 72, 'TW2 wetland area', 'TW2', 250000, 180000, 'Wetland area between mean tide and extreme high water, m2'),
    (7301, 73, 'TW3 inundation', 'TW3', 100, 50, 'Days a stratum is inundated'),
    (26301, 263, 'Invasive deterrence', 'CWQMFutureMinRelease8000TAF', NULL, NULL, 'Salinity running means inside the tolerances'),
    (26401, 264, 'Invasive deterrence', 'CWQMFutureSWPDMIN07', NULL, NULL, 'Salinity running means inside the tolerances'),
    (26501, 265, 'Invasive deterrence', 'CWQMFutureSWPDMAX07', NULL, NULL, 'Salinity running means inside the tolerances'),
    (25601, 256, 'SS1 splittail spawning extent', 'SS1', 0.6, 0.4, 'Spawning-weighted share of the largest inundated area');

-- Delta smelt places: DS1 spawning at Chipps Island and Emmaton.
INSERT INTO FS_Locations (PMID, LocationID) VALUES (65, 403), (65, 405);

-- DS1: suitable 12-18 C and up to 2 ppt (0 at 10 C, 20 C and 6 ppt); a year is green above 60
-- days of suitable spawning in a row, yellow above 30.
INSERT INTO FS_DSSpawningSettings VALUES
    (1, 10, 12, 18, 20, -1, 0, 2, 6, '2000-02-01', '2000-06-01', 20, 0.5, 0.5, 6502, 65, 60, 30);
-- DS2: February-June mean X2 against the habitat index; green above 0.6, yellow above 0.4.
INSERT INTO FS_DS2HabitatSettings VALUES (1, 6601, 6602, 1, 2, 30, 6, 6603, 0.6, 0.4);
INSERT INTO FS_DS2_X2HabitatIndex (DataInstanceID, X2, HabitatIndex) VALUES
    (6603, 50, 1.0), (6603, 60, 0.9), (6603, 70, 0.7), (6603, 80, 0.35), (6603, 90, 0.2), (6603, 100, 0.1);
-- DS4: EIRatio = 0.05 exp(-0.0003 x weighted OMR flow, cfs); green below 0.2 entrained, yellow
-- below 0.25 (at a place: 0.2 and 0.35); three particle-tracking places.
INSERT INTO FS_DS4EntrainmentSettings VALUES (1, 6801, 0.2, 0.25, 0.2, 0.35, 0.05, -0.0003, 6802);
INSERT INTO FS_DS4_PTM (DeltaSmeltID, LocationID, LogisticRegressionB0, LogisticRegressionB1, SpatialWeight) VALUES
    (1, 403, -3.0, 3.0, 0.2), (1, 405, -2.5, 3.0, 0.3), (1, 406, -2.0, 3.5, 0.5);
-- Temporal weights: 1 March - 31 May, rising to 15 April and falling after, summing to 1.
INSERT INTO FS_DS4_Temporal_Weights (DeltaSmeltID, Date, TemporalWeight)
SELECT 1, d, w::real / sum(w) OVER ()
FROM (SELECT d::date AS d, 46 - abs(d::date - DATE '2001-04-15') AS w
      FROM generate_series(DATE '2001-03-01', DATE '2001-05-31', interval '1 day') AS d) AS t;

-- Longfin smelt: abundance 10 ^ (6 - 0.05 x January-June mean X2); green above 200, yellow above 100.
INSERT INTO FS_LS1_AbundanceIndex VALUES (1, 10502, 1, 1, 30, 6, 6, -0.05, 200, 100, 105);

-- Tidal wetlands: two wetland regions, 501 (stage at Chipps Island, 403) and 502 (Rio Vista,
-- 406), strata 0.1 m high; area and inundation over each water year.
INSERT INTO FS_TWSettings VALUES (1, 7102, 0.1, 7103, '1999-10-01', '2000-09-30', '1999-10-01', '2000-09-30', 7101, 7201, 7301, 0);
INSERT INTO FS_Locations (PMID, LocationID)
SELECT p, l FROM (VALUES (71), (72), (73)) AS a(p) CROSS JOIN (VALUES (501), (502)) AS b(l);
INSERT INTO FS_TWNearestStation VALUES
    (501, 403, 403, 403, 2000, 2004, 100000, 80000),
    (502, 406, 406, 406, 2000, 2004, 100000, 70000);
INSERT INTO FS_TWStrata (DataInstanceID, LocationID, StratumNum, MinElev_m, MaxElev_m, Area_m2)
SELECT 7103, 501, n, 0.4 + 0.1 * n, 0.5 + 0.1 * n, 20000 + 5000 * (n % 4) FROM generate_series(1, 15) AS n
UNION ALL
SELECT 7103, 502, n, 0.7 + 0.1 * n, 0.8 + 0.1 * n, 15000 + 4000 * (n % 5) FROM generate_series(1, 15) AS n;

-- Invasive species deterrence (PMIDs 263-265): April-September salinity in two regions, 601
-- (Chipps Island and Collinsville) and 602 (Emmaton and Rio Vista). A region is high risk when its
-- 30-day running mean leaves the good tolerances, low risk when its 14-day mean leaves the OK
-- ones; the three PMs differ in how wide the tolerances are.
-- The three PMs join the invasive species group of the model settings dialog (900 lists 80-82 there).
INSERT INTO IndicatorGroupMembers (IndicatorGroupID, IndicatorID, SortOrder) VALUES (8, 263, 126), (8, 264, 127), (8, 265, 128);
INSERT INTO FS_PeriodOfInterest (PMID, StartDate, EndDate) VALUES
    (263, '2000-04-01', '2000-09-30'), (264, '2000-04-01', '2000-09-30'), (265, '2000-04-01', '2000-09-30');
INSERT INTO FS_InvasiveRegions (PMID, RegionID, InsideLocationID)
SELECT p, r, l FROM (VALUES (263), (264), (265)) AS a(p)
CROSS JOIN (VALUES (601, 403), (601, 404), (602, 405), (602, 406)) AS b(r, l);
INSERT INTO FS_InvasiveRuleSet
SELECT 1, p, p * 100 + 1, p * 100 + 2, 0.5, g, 1.0, o, 30, 14, 1, 1, 3, 5, 5, 10, 5, 5
FROM (VALUES (263, 4.5, 3.5), (264, 6.0, 4.5), (265, 3.5, 2.5)) AS t(p, g, o);
INSERT INTO FS_InvasiveLocationWeights (InvDetID, PMID, SpatialLocationID, LocationWeight)
SELECT 1, p, r, w FROM (VALUES (263), (264), (265)) AS a(p) CROSS JOIN (VALUES (601, 0.6), (602, 0.4)) AS b(r, w);

-- Splittail: February-May, spawning around 15 March (sd 15 days), young need the area for 30
-- days; Yolo Bypass flow (cfs) -> inundated area (acres); green above 0.6, yellow above 0.4.
INSERT INTO FS_PeriodOfInterest (PMID, StartDate, EndDate) VALUES (256, '2000-02-01', '2000-05-31');
INSERT INTO FS_SplittailRuleSet VALUES (256, '2000-03-15', 15, 30, 0.6, 0.4, 25601, 25602);
INSERT INTO FS_SplittailRearingArea (PMID, X, Y) VALUES
    (256, 0, 0), (256, 1000, 2000), (256, 1500, 4000), (256, 2000, 6000), (256, 2500, 8000), (256, 3000, 9000), (256, 4000, 10000);

-- Chinook delta smolt (CSDeltaSmolt, PMIDs 270-284): the fall-run measures CH7 (86, rearing acres,
-- green from 1100, yellow from 900), CH9 (91, share lost to predators, green to 0.05, yellow to
-- 0.08) and CH10 (96, share lost to warm water, green to 0.02, yellow to 0.05); day and year
-- use the same limits. Two routes: 70 % down the Sacramento past Freeport (flow and temperature
-- at 16), 30 % through the Yolo Bypass (flow at 317, temperature at Chipps Island 403).
INSERT INTO SummaryOut_PMThresholds (ID, PMID, Name, AlternateName, DayGoodOk, DayOkBad, ARollGoodOkTransValue, ARollOkBadTransValue, Note) VALUES
    (8601, 86, 'CH7 delta rearing', 'CH7', 1100, 900, 1100, 900, 'Suitable rearing acres along the smolt routes'),
    (9101, 91, 'CH9 delta predation', 'CH9', 0.05, 0.08, 0.05, 0.08, 'Share of smolts lost to predators on the way'),
    (9601, 96, 'CH10 delta thermal', 'CH10', 0.02, 0.05, 0.02, 0.05, 'Share of smolts lost to warm water on the way');
-- The same settings serve every smolt PMID (270-284), so the whole Delta Chinook group can be ticked.
INSERT INTO FS_CSSmoltDeltaMeasures (PMID, MeasureNum, ThresholdID)
SELECT p, m, t FROM generate_series(270, 284) AS p CROSS JOIN (VALUES (7, 8601), (9, 9101), (10, 9601)) AS x(m, t);
INSERT INTO FS_CSSmoltDeltaRoutes (PMID, RouteID, LocationID, TempLocationID, Proportion)
SELECT p, r, l, t, s FROM generate_series(270, 284) AS p CROSS JOIN (VALUES (1, 16, 16, 0.7), (2, 317, 403, 0.3)) AS x(r, l, t, s);
INSERT INTO FS_CSSmoltDeltaRearingData (PMID, RouteID, RearingAcres, MaxRearingVelocity, LengthMiles, PredationRate, ThermalLimitC, ThermalRate)
SELECT p, x.* FROM generate_series(270, 284) AS p
CROSS JOIN (VALUES (1, 500, 1.5, 60, 0.02, 18, 0.01), (2, 3000, 1.0, 40, 0.01, 18, 0.01)) AS x;
INSERT INTO Physical_RearingArea (DataInstanceID, LocationID, Flow, Value) VALUES
    (152, 16, 5000, 0.8), (152, 16, 15000, 1.5), (152, 16, 30000, 2.5), (152, 16, 60000, 4.0),
    (152, 317, 500, 0.3), (152, 317, 2000, 0.8), (152, 317, 5000, 1.5), (152, 317, 20000, 3.0),
    (252, 16, 5000, 2.0), (252, 16, 15000, 1.0), (252, 16, 30000, 0.5), (252, 16, 60000, 0.2),
    (252, 317, 500, 3.0), (252, 317, 2000, 2.0), (252, 317, 5000, 1.2), (252, 317, 20000, 0.5);
-- The smolt timing (Chinook time definition 2701, life history 4 smolt, 500_chinook.sql):
-- 60 % of the smolts leave in February-March, 40 % in April-May.
INSERT INTO FS_CSSettings (PMID, SpeciesID, ThresholdID, TimeDefDataInstanceID, ATUDataInstanceID, ATUsToEmergence)
SELECT p, 1, 8601, 2701, 621, 950 FROM generate_series(270, 284) AS p;
INSERT INTO FS_CSTimeDef (DataInstanceID, LifeHistoryID, SortOrder, StartDate, EndDate, Proportion, WaterYearAdd) VALUES
    (2701, 4, 1, '1901-02-01', '1901-03-31', 0.6, 0),
    (2701, 4, 2, '1901-04-01', '1901-05-31', 0.4, 0);

-- The settings data sets above as data instances (a run documents them as its input assumptions,
-- which the scenario-details tree lists and opens by data instance): the PM's data kind, with metadata.
INSERT INTO DataKinds (DataKindID, Name)
SELECT IndicatorID, IndicatorName FROM Indicators WHERE IndicatorID IN (65, 66, 68, 71, 105, 256, 263, 264, 265, 270)
ON CONFLICT DO NOTHING;
DO $$
DECLARE
    r record;
    md int;
BEGIN
    FOR r IN SELECT * FROM (VALUES (6502, 65, 'DS1 spawning settings'), (6602, 66, 'DS2 habitat settings'),
                                   (6802, 68, 'DS4 entrainment settings'), (10502, 105, 'LS1 abundance index settings'),
                                   (7102, 71, 'Tidal wetlands settings'), (7103, 71, 'Tidal wetland strata areas'),
                                   (26302, 263, 'Invasive deterrence rule set'), (26402, 264, 'Invasive deterrence rule set'),
                                   (26502, 265, 'Invasive deterrence rule set'), (25602, 256, 'SS1 splittail rule set'),
                                   (2701, 270, 'Delta smolt timing')) AS d(ID, PMID, Title)
    LOOP
        INSERT INTO MetaData (Title, Abstract, Keywords, IsDraft, LeadAgency, ContactName)
        VALUES (r.Title, 'Example settings of the Delta models (' || r.Title || ').', 'example, model settings', 0,
                'Example agency', 'Example Analyst')
        RETURNING MetaDataID INTO md;
        INSERT INTO DataInstances (DataInstanceID, DataKindID, IndicatorID, MetaDataID) VALUES (r.ID, r.PMID, r.PMID, md);
    END LOOP;
END $$;
