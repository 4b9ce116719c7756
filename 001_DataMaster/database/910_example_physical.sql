-- Example physical data for the two example scenarios (900_example_data.sql), water years
-- 2000-2004 (1 Oct 1999 - 30 Sep 2004): daily flows, water temperatures, EC and stage, made by
-- plain formulas so a value on any day can be worked out by hand:
--   day angle  a = 2 pi (Date - 1 Oct of the water year) / 365 (0 on 1 October)
--   flow       Discharge = round(Base * (1 + 0.5 cos(a - 2.3)) * WetFactor), alternative x 0.9
--              WetFactor by water year 2000..2004: 1.2, 0.8, 0.9, 1.1, 1.0
--   temp (F)   WaterTemperature = round(55 - 8 cos(a - 2.1) + TOffset, 1), alternative + 1
--   EC         EC_UMHOS_CM = (140 + 60 cos a) * (110 - RKI), alternative x 1.1
--              (so on 1 October EC = 200 * (110 - RKI); salinity = 0.00064 EC)
--   stage (ft) Stage_FT = round(Datum + 1.5 sin a, 2), alternative + 0.5
-- Also the model-settings reference rows: what physical data each PM needs, and PMs run together.

INSERT INTO Locations (LocationID, LocationName, EcoRegionDisplayID, PointRM, RMStart, RMEnd) VALUES
    (11, 'Sacramento River at Keswick',         1, 302, 302, 280),
    (12, 'Sacramento River at Bend Bridge',     1, 258, 280, 230),
    (13, 'Sacramento River at Hamilton City',   1, 199, 230, 170),
    (14, 'Sacramento River at Wilkins Slough',  1, 118, 170, 90),
    (15, 'Sacramento River at Verona',          1, 80,  90,  60),
    (16, 'Sacramento River at Freeport',        1, 46,  60,  0),
    (305, 'Old River',                          2, NULL, NULL, NULL),
    (309, 'Middle River',                       2, NULL, NULL, NULL),
    (317, 'Yolo Bypass',                        2, NULL, NULL, NULL),
    (401, 'Martinez',                           2, NULL, NULL, NULL),
    (402, 'Port Chicago',                       2, NULL, NULL, NULL),
    (403, 'Chipps Island',                      2, NULL, NULL, NULL),
    (404, 'Collinsville',                       2, NULL, NULL, NULL),
    (405, 'Emmaton',                            2, NULL, NULL, NULL),
    (406, 'Rio Vista',                          2, NULL, NULL, NULL);

-- Data kind 102: the X2 route (DataMasterPhysicalModels asks for it by that number).
INSERT INTO Data_X2Route (DataKindID, LocationID, RKI, SortOrder) VALUES
    (102, 401, 54, 1), (102, 402, 64, 2), (102, 403, 74, 3),
    (102, 404, 81, 4), (102, 405, 92, 5), (102, 406, 101, 6);

-- The new data sets: EC and stage, observed (base case) and estimated (alternative).
INSERT INTO MetaData (MetaDataID, Title, Abstract, Keywords, IsDraft, LeadAgency, ContactName) VALUES
    (911, 'Example EC, base case', 'Daily electrical conductivity along the X2 route, base case.', 'EC', 0, 'Example agency', 'Example Analyst'),
    (912, 'Example EC, alternative', 'Daily electrical conductivity along the X2 route, alternative.', 'EC', 0, 'Example agency', 'Example Analyst'),
    (913, 'Example stage, base case', 'Daily Delta stage, base case.', 'stage', 0, 'Example agency', 'Example Analyst'),
    (914, 'Example stage, alternative', 'Daily Delta stage, alternative.', 'stage', 0, 'Example agency', 'Example Analyst');
SELECT setval(pg_get_serial_sequence('metadata', 'metadataid'), (SELECT max(MetaDataID) FROM MetaData));

INSERT INTO DataInstances (DataInstanceID, DataKindID, IndicatorID, MetaDataID, Units) VALUES
    (131, 500, NULL, 911, 'umhos/cm'), (132, 501, NULL, 912, 'umhos/cm'),
    (141, 503, NULL, 913, 'ft'),       (142, 504, NULL, 914, 'ft');

UPDATE ModelRun_Scenario SET ECID = 131, StageID = 141 WHERE ScenarioID = 1;
UPDATE ModelRun_Scenario SET ECID = 132, StageID = 142 WHERE ScenarioID = 2;

-- The days of the example, with the water year and the day angle.
CREATE TEMP TABLE ex_days AS
SELECT d::timestamp AS Date,
       CASE WHEN extract(month FROM d) >= 10 THEN extract(year FROM d)::int + 1 ELSE extract(year FROM d)::int END AS WaterYear,
       2 * pi() * (d::date - make_date(CASE WHEN extract(month FROM d) >= 10 THEN extract(year FROM d)::int
                                            ELSE extract(year FROM d)::int - 1 END, 10, 1)) / 365 AS a
FROM generate_series(DATE '1999-10-01', DATE '2004-09-30', interval '1 day') AS d;

-- Flows (cfs): instance 101 base case, 102 alternative (x 0.9). Middle River also has a
-- tidally filtered flow (negative: towards the pumps).
INSERT INTO DataImport_Flow (DataInstanceID, LocationID, Date, WaterYear, Discharge, QTidallyFiltered)
SELECT i.DataInstanceID, l.LocationID, x.Date, x.WaterYear,
       round(l.Base * (1 + 0.5 * cos(x.a - 2.3)) * w.WetFactor * i.Factor),
       CASE WHEN l.LocationID = 309 THEN round(-2500 * (1 + 0.5 * cos(x.a - 2.3)) * w.WetFactor * i.Factor) END
FROM ex_days x
CROSS JOIN (VALUES (11, 8000), (12, 10000), (13, 11000), (14, 9000), (15, 14000), (16, 18000),
                   (305, 3000), (309, 3500), (317, 2000)) AS l(LocationID, Base)
CROSS JOIN (VALUES (101, 1.0), (102, 0.9)) AS i(DataInstanceID, Factor)
JOIN (VALUES (2000, 1.2), (2001, 0.8), (2002, 0.9), (2003, 1.1), (2004, 1.0)) AS w(WaterYear, WetFactor)
  ON w.WaterYear = x.WaterYear;

-- Water temperatures (F): instance 111 base case, 112 alternative (+1 F); warmer downstream.
INSERT INTO DataImport_Temperature (DataInstanceID, LocationID, Date, WaterYear, WaterTemperature)
SELECT i.DataInstanceID, l.LocationID, x.Date, x.WaterYear,
       round((55 - 8 * cos(x.a - 2.1) + l.TOffset + i.Plus)::numeric, 1)
FROM ex_days x
CROSS JOIN (VALUES (11, -4), (12, -2), (13, 0), (14, 2), (15, 3), (16, 4)) AS l(LocationID, TOffset)
CROSS JOIN (VALUES (111, 0), (112, 1)) AS i(DataInstanceID, Plus);

-- EC (umhos/cm) along the X2 route: instance 131 base case, 132 alternative (x 1.1).
INSERT INTO DataImport_EC (DataInstanceID, LocationID, Date, WaterYear, EC_UMHOS_CM)
SELECT i.DataInstanceID, r.LocationID, x.Date, x.WaterYear,
       round(((140 + 60 * cos(x.a)) * (110 - r.RKI) * i.Factor)::numeric, 1)
FROM ex_days x
CROSS JOIN Data_X2Route r
CROSS JOIN (VALUES (131, 1.0), (132, 1.1)) AS i(DataInstanceID, Factor)
WHERE r.DataKindID = 102;

-- Stage (ft): instance 141 base case, 142 alternative (+0.5 ft).
INSERT INTO DataImport_Stage (DataInstanceID, LocationID, Date, WaterYear, Stage_FT)
SELECT i.DataInstanceID, l.LocationID, x.Date, x.WaterYear, round((l.Datum + 1.5 * sin(x.a) + i.Plus)::numeric, 2)
FROM ex_days x
CROSS JOIN (VALUES (401, 3.0), (403, 3.5), (406, 4.5)) AS l(LocationID, Datum)
CROSS JOIN (VALUES (141, 0.0), (142, 0.5)) AS i(DataInstanceID, Plus);

DROP TABLE ex_days;

-- Water-year types 1990-2010 (1 wet .. 5 critical), EC-to-salinity coefficients for two
-- stations, and EC regressions between neighbouring route stations (ln-quadratic).
INSERT INTO Data_WaterYearLookup (WaterYear, WaterYrTypeID)
SELECT y, 1 + (y * 7) % 5 FROM generate_series(1990, 2010) AS y;

INSERT INTO DataImport_EcToTds (LocationID, WaterYearTypeID, Coefficient, Intercept)
SELECT l, t, 0.64, 0 FROM (VALUES (403), (405)) AS s(l) CROSS JOIN generate_series(2, 4) AS t;

INSERT INTO DataImport_EcLocationRegressions (YLocationID, XLocationID, AdjR2, Intercept, x1Coefficient, x2Coefficient) VALUES
    (402, 401, 0.95, -0.2, 1.0, 0), (403, 402, 0.93, -0.25, 1.0, 0), (404, 403, 0.9, -0.2, 1.0, 0),
    (405, 404, 0.88, -0.48, 1.0, 0), (406, 405, 0.85, -0.69, 1.0, 0);

-- Physical data each PM needs (model variant 1 = observed kinds; variant 2 = the estimated
-- kinds of the same data), from the data each model class is given in SubmodelFactory.
CREATE TEMP TABLE ex_needs (IndicatorID int, Kind int);
INSERT INTO ex_needs
SELECT i.IndicatorID, k.Kind FROM Indicators i
JOIN (VALUES ('F'), ('T'), ('E'), ('S')) AS n(Need) ON
     (n.Need = 'F' AND (i.IndicatorID IN (9, 10, 65, 66, 68, 236, 256) OR i.IndicatorID BETWEEN 202 AND 231 OR i.IndicatorID BETWEEN 270 AND 284))
  OR (n.Need = 'T' AND (i.IndicatorID IN (13, 65, 66, 68) OR i.IndicatorID BETWEEN 202 AND 231 OR i.IndicatorID BETWEEN 270 AND 284))
  OR (n.Need = 'E' AND i.IndicatorID IN (65, 66, 68, 71, 72, 73, 105, 263, 264, 265))
  OR (n.Need = 'S' AND i.IndicatorID IN (71, 72, 73))
JOIN (VALUES ('F', 1), ('T', 2), ('E', 500), ('S', 503)) AS k(Need, Kind) ON k.Need = n.Need;
INSERT INTO PM_PhysicalNeeds (IndicatorID, ModelVariantID, NeedsDataKindID)
SELECT IndicatorID, 1, Kind FROM ex_needs
UNION ALL
SELECT IndicatorID, 2, CASE Kind WHEN 1 THEN 3 WHEN 2 THEN 4 WHEN 500 THEN 501 WHEN 503 THEN 504 END FROM ex_needs;
DROP TABLE ex_needs;

-- PMs computed by one model run together (delta smelt DS1/DS2/DS4; tidal wetlands TW1-TW3).
INSERT INTO PM_Dependencies (PMID, PMDependencyID) VALUES
    (65, 1), (66, 1), (68, 1), (71, 2), (72, 2), (73, 2);
