-- Example meander migration data: one scenario with images for two Sacramento River
-- locations (Bend Bridge and Hamilton City, 910_example_physical.sql): a reference image (the channel
-- now) and one frame a year for five years, each simulated year replaying a water year of the
-- example flows (AlternateWaterYr). The images themselves are drawn
-- at load time by scripts/MeanderImages (scripts/db.sh), which fills Image where it is NULL.
INSERT INTO MeanderMigration (MeanderMigrationID, Title) VALUES (131, 'Example meander migration, base case');

INSERT INTO MeanderImage (DataInstanceID, LocationID, Date, IsReferenceImage, AlternateWaterYr)
SELECT 131, loc, '2004-09-30', true, NULL FROM (VALUES (12), (13)) AS l(loc)
UNION ALL
SELECT 131, loc, make_date(2004 + n, 9, 30), false, 1999 + n
FROM (VALUES (12), (13)) AS l(loc) CROSS JOIN generate_series(1, 5) AS n;
