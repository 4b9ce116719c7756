-- Example settings of the Sacramento River models other than Chinook salmon (600_sacramento.sql)
-- for both example scenarios, on the example flows and temperatures of 910_example_physical.sql
-- (flow locations 12 Bend Bridge RM 258, 13 Hamilton City RM 199, 14 Wilkins Slough RM 118;
-- temperatures in F at the same places). The flows' yearly wetness (water years 2000-2004:
-- 1.2, 0.8, 0.9, 1.1, 1.0; the alternative x 0.9) is what the models tell apart.

UPDATE ModelRun_Scenario SET GSturgeonID = 1301, FreemontCottonID = 4901, LWDID = 107, BASWID = 901
WHERE ScenarioID IN (1, 2);

-- Threshold sets of these models (SummaryOut_PMThresholds.ID; the PMID takes the colours).
--   4901 FC1: live seedlings on the minimum viability date, green at 6 or more, red below 4.
--   7601 LWD: days at the wood-recruiting flow, green at 30 or more, red below 5.
--   901 BASW1: days at the bank-cutting flow, green at 30 or more, red below 10.
--   1001 BASW2: share of colonies not flooded while nesting, green at 0.75, red below 0.4.
INSERT INTO SummaryOut_PMThresholds (ID, PMID, Name, AlternateName, ARollGoodCountAssignGood, ARollGoodCountAssignBad,
                                     ARollGoodOkTransValue, ARollOkBadTransValue, Note) VALUES
    (4901, 49, 'FC1 live seedlings', 'FC1', 6, 4, NULL, NULL, 'Count of nodes with a live seedling on the minimum viability date'),
    (7601, 76, 'eSacLWD recruiting days', 'eSacLWD', 30, 5, NULL, NULL, 'Days with flow at the wood-recruiting flow'),
    (901, 9, 'BASW1 bank-cutting days', 'BASW1', 30, 10, NULL, NULL, 'Days in October-March with flow at the bank-cutting flow'),
    (1001, 10, 'BASW2 colonies kept', 'BASW2', NULL, NULL, 0.75, 0.4, 'Share of colonies not flooded in April-July');

-- Green sturgeon: eggs at Red Bluff (RM 243, between Bend Bridge and Hamilton City, so the
-- temperatures are interpolated) and Hamilton City (RM 199); laid April to June; a day's eggs
-- all survive at 15.5 C or below, all die above 18.5 C; a year is green above 95 % survival,
-- yellow above 90 %.
INSERT INTO FS_GreenSturgeonSettings VALUES (1301, 13, 13, 15.5, 18.5, 0.95, 0.90);
INSERT INTO FS_GreenSturgeonTiming (GreenSturgeonScenarioID, DataInstanceID, StartDate, EndDate, Proportion) VALUES
    (1301, 1302, '2000-04-01', '2000-04-30', 0.3),
    (1301, 1302, '2000-05-01', '2000-05-31', 0.5),
    (1301, 1302, '2000-06-01', '2000-06-30', 0.2);
INSERT INTO FS_GreenSturgeonLocations (GreenSturgeonScenarioID, LocationID, Name, RM, RMTolerance) VALUES
    (1301, 21, 'Red Bluff spawning reach', 243, 5),
    (1301, 22, 'Hamilton City spawning reach', 199, 5);

-- Fremont cottonwood: seeds fall 15 April - 30 June; roots grow 2 cm a day; a shallow seedling
-- dies after 7 dry days in a row (water plus a 0.1 m capillary fringe below its root); roots
-- 0.5 m deep survive anything; judged on 15 September. Scour of a cohort in its next two years:
-- red at a peak of 500 m3/s (17 657 cfs), yellow at 420 m3/s.
INSERT INTO FS_Riparian VALUES
    (4901, 'Fremont cottonwood', 1, 4901, '2000-04-15', '2000-06-30', 2.0, 7, 0.1, '2000-09-15', 0.5,
     500, 420, 2, 7701, 4901, 4902);

-- Cross-section data set 4902: two surveyed sections, ground profile across each (m) and a
-- rating table (m3/s -> water surface, m; about 1 cm a m3/s over the spring flows).
INSERT INTO Physical_XSecSites (DataInstanceID, CrossSectionID, Name, RM) VALUES
    (4902, 1, 'Hamilton City bar', 199),
    (4902, 2, 'Princeton bar', 150);
INSERT INTO Physical_XSecProfile (DataInstanceID, CrossSectionID, Distance, Elevation, IsHabitable)
SELECT 4902, x.CrossSectionID, p.Distance, p.Elevation - x.Datum, p.IsHabitable
FROM (VALUES (1, 0.0), (2, 5.0)) AS x(CrossSectionID, Datum)
CROSS JOIN (VALUES (0, 19.0, false), (10, 20.5, true), (20, 21.2, true), (30, 21.8, true), (40, 22.3, true),
                   (50, 22.8, true), (60, 23.3, true), (70, 23.9, true), (80, 24.6, true), (90, 25.5, false),
                   (100, 27.0, true)) AS p(Distance, Elevation, IsHabitable);
INSERT INTO Physical_XSecRating (DataInstanceID, CrossSectionID, Discharge, WaterElevation)
SELECT 4902, x.CrossSectionID, r.Discharge, r.WaterElevation - x.Datum
FROM (VALUES (1, 0.0), (2, 5.0)) AS x(CrossSectionID, Datum)
CROSS JOIN (VALUES (50, 20.4), (100, 20.9), (200, 21.9), (300, 22.9), (400, 23.9), (500, 24.9),
                   (700, 26.5), (1000, 28.0)) AS r(Discharge, WaterElevation);

-- Large woody debris: banks recruit wood at 15 000 cfs at Bend Bridge, Hamilton City and
-- Wilkins Slough.
INSERT INTO FS_LWDSettings (LWDID, LocationID, RecruitmentFlow, ThresholdID) VALUES
    (107, 12, 15000, 7601), (107, 13, 15000, 7601), (107, 14, 15000, 7601);

-- Bank swallow: BASW1 at Hamilton City, October-March, banks cut at 16 000 cfs; BASW2 nests
-- April-July, flooded at 14 000 cfs, four colonies between Bend Bridge and Wilkins Slough.
INSERT INTO FS_BASWSettings VALUES
    (901, 13, '2000-10-01', '2000-03-31', 16000, 901, '2000-04-01', '2000-07-31', 14000, 1001);
INSERT INTO FS_BASWColonies (BASWID, LocationID, Name, RM, RMTolerance) VALUES
    (901, 31, 'Colony near Red Bluff', 243, 1),
    (901, 32, 'Colony at Hamilton City', 199.2, 1),
    (901, 33, 'Colony near Ord Ferry', 184, 1),
    (901, 34, 'Colony near Princeton', 160, 1);

-- The settings data sets above as data instances (a run documents them in its scenario details,
-- which the scenario-details tree lists and opens by data instance): the PM's data kind, with metadata.
INSERT INTO DataKinds (DataKindID, Name)
SELECT IndicatorID, IndicatorName FROM Indicators WHERE IndicatorID IN (13, 49, 76, 77)
ON CONFLICT DO NOTHING;
DO $$
DECLARE
    r record;
    md int;
BEGIN
    FOR r IN SELECT * FROM (VALUES (1302, 13, 'Green sturgeon spawning timing'), (4901, 49, 'Fremont cottonwood settings'),
                                   (4902, 49, 'Riparian cross sections'), (7701, 77, 'FC2 Fremont cottonwood settings'),
                                   (107, 76, 'Large woody debris settings')) AS d(ID, PMID, Title)
    LOOP
        INSERT INTO MetaData (Title, Abstract, Keywords, IsDraft, LeadAgency, ContactName)
        VALUES (r.Title, 'Example settings of the Sacramento River models (' || r.Title || ').', 'example, model settings', 0,
                'Example agency', 'Example Analyst')
        RETURNING MetaDataID INTO md;
        INSERT INTO DataInstances (DataInstanceID, DataKindID, IndicatorID, MetaDataID) VALUES (r.ID, r.PMID, r.PMID, md);
    END LOOP;
END $$;
