-- Example settings of the six Chinook salmon models (500_chinook.sql) for both example scenarios,
-- on the example flows and temperatures of 910_example_physical.sql. The reaches are the
-- stations' own reaches: 11 Keswick (RM 302-280), 12 Bend Bridge (280-230), 13 Hamilton City
-- (230-170), so each reach takes its station's flow and temperature. Flows: Base x (1 + 0.5
-- cos(a - 2.3)) x the water year's wetness (2000-2004: 1.2, 0.8, 0.9, 1.1, 1.0), high in winter
-- and falling from February to August; the alternative scenario has 0.9 x the flows and 1 F
-- warmer water.
-- PMs with settings: 202 WUA spawning, 207 WUA rearing, 212 egg survival, 217 juvenile
-- stranding, 222 redd scour (fall-run, species 1) and 227 redd dewatering (late-fall-run,
-- species 2, spawning January to March while flows fall).

-- Threshold sets (ID = PMID). Day* rate a day; ARoll* rate a year (WUA: higher is better;
-- stranding, dewatering: lower is better); egg survival's year uses Good/OkTransValue; redd
-- scour's Good/OkTransValue are the scouring flows (cfs).
INSERT INTO SummaryOut_PMThresholds (ID, PMID, Name, AlternateName, DayGoodOk, DayOkBad, GoodOkTransValue, OkBadTransValue,
                                     ARollGoodOkTransValue, ARollOkBadTransValue, Note) VALUES
    (202, 202, 'CWUASpawning WUA', 'CWUASpawning', 250000, 200000, NULL, NULL, 2700, 2600, 'Spawning WUA (ft2): a day, and the year''s mean of WUA x daily spawning share'),
    (207, 207, 'CWUARearing WUA', 'CWUARearing', 400000, 250000, NULL, NULL, 41000000, 40000000, 'Rearing WUA (ft2) weighted by the juveniles present: a day, and the year''s sum'),
    (212, 212, 'CEggSurvival survival', 'CEggSurvival', 0.85, 0.75, 0.825, 0.8, NULL, NULL, 'Egg-to-fry survival of a spawn day, and the year''s weighted mean'),
    (217, 217, 'CJuvStranding share stranded', 'CJuvStranding', 0.0005, 0.001, NULL, NULL, 0.19, 0.22, 'Share of the juveniles stranded: a day, and the year''s total'),
    (222, 222, 'CReddScour weighted scouring flow', 'CReddScour', 8000, 12000, 14000, 17000, 300000, 600000, 'Weight x flow on days at the scouring flow: a day, and the year''s sum; scouring flows 14 000 / 17 000 cfs'),
    (227, 227, 'CReddDewater share dewatered', 'CReddDewater', 0.004, 0.008, NULL, NULL, 0.38, 0.41, 'Share of the redds left dry: a day, and the year''s total');

INSERT INTO FS_CSSettings (PMID, SpeciesID, ThresholdID, TimeDefDataInstanceID, ATUDataInstanceID, ATUsToEmergence, WUADataInstanceID, DataInstanceID) VALUES
    (202, 1, 202, 601, 621, 950, 611, NULL),
    (207, 1, 207, 601, 621, 950, 611, NULL),
    (212, 1, 212, 601, 621, 950, 611, 631),
    (217, 1, 217, 601, 621, 950, 611, 641),
    (222, 1, 222, 601, 621, 950, 611, 611),
    (227, 2, 227, 602, 622, 850, 611, 651);

-- The reaches of each PM (river miles up and down, no tolerance).
INSERT INTO FS_Locations (PMID, LocationID, RMUp, RMDown, RMPoint, RMTolerance)
SELECT p.PMID, r.LocationID, r.RMUp, r.RMDown, r.RMPoint, 0
FROM (VALUES (202), (207), (212), (217), (222), (227)) AS p(PMID)
CROSS JOIN (VALUES (11, 302, 280, 302), (12, 280, 230, 258), (13, 230, 170, 199)) AS r(LocationID, RMUp, RMDown, RMPoint);

-- Timing 601, fall-run: spawning 1 October - 15 November (60 %) and 16 November - 31 December
-- (40 %); incubation at most 150 days; juveniles rear 90 days. Timing 602, late-fall-run:
-- spawning 1 January - 15 February and 16 February - 31 March (half each); 120 and 60 days.
INSERT INTO FS_CSTimeDef (DataInstanceID, LifeHistoryID, SortOrder, StartDate, EndDate, Proportion, WaterYearAdd) VALUES
    (601, 1, 1, '1900-10-01', '1900-11-15', 0.6, 0),
    (601, 1, 2, '1900-11-16', '1900-12-31', 0.4, 0),
    (602, 1, 1, '1901-01-01', '1901-02-15', 0.5, 0),
    (602, 1, 2, '1901-02-16', '1901-03-31', 0.5, 0);
INSERT INTO FS_CSTimeDefDuration (DataInstanceID, LifeHistoryID, DaysInLifeHistory) VALUES
    (601, 2, 150), (601, 3, 90), (602, 2, 120), (602, 3, 60);

-- WUA curves 611 (ft2 against cfs): spawning (1) best near 9 000 cfs, rearing (3) near 12 000 cfs;
-- Bend Bridge x 1.2, Hamilton City x 0.8.
INSERT INTO FS_CSWUA (DataInstanceID, ReachLocationID, LifeHistoryID, Q, Value)
SELECT 611, r.LocationID, c.LH, c.Q, c.Value * r.Scale
FROM (VALUES (11, 1.0), (12, 1.2), (13, 0.8)) AS r(LocationID, Scale)
CROSS JOIN (VALUES (1, 3000, 150000), (1, 6000, 250000), (1, 9000, 280000), (1, 12000, 240000), (1, 16000, 180000), (1, 25000, 100000),
                   (3, 4000, 300000), (3, 8000, 450000), (3, 12000, 500000), (3, 18000, 420000), (3, 30000, 300000)) AS c(LH, Q, Value);

-- Spawning-gravel scalars of the example sediment data set (121): the gravel thins a little each year.
INSERT INTO FS_CSWUAScalars (DataInstanceID, ReachLocationID, WaterYear, WUAScalar)
SELECT 121, r.LocationID, y.WaterYear, y.Scalar
FROM (VALUES (11), (12), (13)) AS r(LocationID)
CROSS JOIN (VALUES (2000, 1.0), (2001, 0.98), (2002, 0.96), (2003, 0.95), (2004, 0.93)) AS y(WaterYear, Scalar);

-- Egg survival 631 (fall-run): a day's share of eggs surviving by water temperature (C).
INSERT INTO FS_CSEggDef (DataInstanceID, SpeciesID, Temperature, SurvivingProportion) VALUES
    (631, 1, 4, 0.998), (631, 1, 12, 0.999), (631, 1, 13, 0.995), (631, 1, 14, 0.985), (631, 1, 16, 0.95), (631, 1, 20, 0.8);

-- Juvenile stranding: a day-to-day drop of this many cfs strands every juvenile of the reach.
INSERT INTO FS_CSStranding (ReachLocationID, FullStrandingDrop) VALUES (11, 15000), (12, 20000), (13, 25000);

-- Redd dewatering grid 651: spawning flows 4 000 - 20 000 cfs, minimum flows from 2 000 cfs up
-- to the next lower spawning flow; the share dewatered grows with the drop (1 for 8 000 cfs).
INSERT INTO FS_CSReddDewater (DataInstanceID, ReachLocationID, SpawningQ, MinIncubationQ, ProportionLost)
SELECT 651, r.LocationID, s.Q, m.Q, least(1.0, (s.Q - m.Q) / 8000.0)
FROM (VALUES (11), (12), (13)) AS r(LocationID)
CROSS JOIN (VALUES (1, 4000), (2, 6000), (3, 8000), (4, 10000), (5, 12000), (6, 14000), (7, 16000), (8, 20000)) AS s(k, Q)
CROSS JOIN (VALUES (1, 2000), (2, 4000), (3, 6000), (4, 8000), (5, 10000), (6, 12000), (7, 14000), (8, 16000)) AS m(k, Q)
WHERE m.k <= s.k;

-- The settings data sets above as data instances (a run documents them as its input assumptions,
-- which the scenario-details tree lists and opens by data instance): the PM's data kind, with metadata.
INSERT INTO DataKinds (DataKindID, Name)
SELECT IndicatorID, IndicatorName FROM Indicators WHERE IndicatorID IN (202, 212, 217, 227)
ON CONFLICT DO NOTHING;
DO $$
DECLARE
    r record;
    md int;
BEGIN
    FOR r IN SELECT * FROM (VALUES (601, 202, 'Fall-run Chinook timing'), (611, 202, 'Chinook WUA curves'),
                                   (621, 202, 'Fall-run Chinook ATU settings'), (631, 212, 'Fall-run egg survival by temperature'),
                                   (641, 217, 'Juvenile stranding settings'), (651, 227, 'Redd dewatering grid')) AS d(ID, PMID, Title)
    LOOP
        INSERT INTO MetaData (Title, Abstract, Keywords, IsDraft, LeadAgency, ContactName)
        VALUES (r.Title, 'Example settings of the Chinook salmon models (' || r.Title || ').', 'example, model settings', 0,
                'Example agency', 'Example Analyst')
        RETURNING MetaDataID INTO md;
        INSERT INTO DataInstances (DataInstanceID, DataKindID, IndicatorID, MetaDataID) VALUES (r.ID, r.PMID, r.PMID, md);
    END LOOP;
END $$;
