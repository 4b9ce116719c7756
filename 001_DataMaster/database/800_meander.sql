-- Meander migration visualization: the stored images MeanderMovieMaker plays.
-- Scenarios come from spUIGetMVScens (100_ui_startup.sql, table MeanderMigration in 020_tables.sql).

-- One image per scenario (DataInstanceID = MeanderMigrationID), location and date: the frames of the
-- movie, and the reference image shown beside them. The example images are drawn at load time
-- (scripts/db.sh, scripts/MeanderImages).
CREATE TABLE MeanderImage (
    DataInstanceID   int NOT NULL,
    LocationID       int NOT NULL,
    Date             timestamp NOT NULL,
    IsReferenceImage boolean NOT NULL DEFAULT false,
    AlternateWaterYr int,
    Image            bytea,
    PRIMARY KEY (DataInstanceID, LocationID, Date)
);

-- The locations (segments; Locations in 200_run_pipeline.sql) that have images in a scenario.
CREATE FUNCTION spUIGetMSLocations(InDataInstanceID int)
RETURNS TABLE ("LocationID" int, "Name" varchar)
LANGUAGE sql STABLE AS $$
    SELECT LocationID, LocationName FROM Locations
    WHERE LocationID IN (SELECT LocationID FROM MeanderImage WHERE DataInstanceID = InDataInstanceID)
    ORDER BY LocationID
$$;

-- The movie's rows for a scenario and location, in date order.
CREATE FUNCTION spUIGetMeanderVisualizationData(InDataInstanceID int, InLocationID int)
RETURNS TABLE ("Date" timestamp, "IsReferenceImage" boolean, "DataInstanceID" int, "LocationID" int, "AlternateWaterYr" int)
LANGUAGE sql STABLE AS $$
    SELECT Date, IsReferenceImage, DataInstanceID, LocationID, AlternateWaterYr FROM MeanderImage
    WHERE DataInstanceID = InDataInstanceID AND LocationID = InLocationID
    ORDER BY Date
$$;

-- One row, one column: the JPEG of one image; no bytes when there is none (the form then shows
-- its "no image available" picture).
CREATE FUNCTION spUIQueryForMovieImage(InDataInstanceID int, InLocationID int, InDate timestamp)
RETURNS TABLE ("Image" bytea)
LANGUAGE sql STABLE AS $$
    SELECT COALESCE((SELECT Image FROM MeanderImage
                     WHERE DataInstanceID = InDataInstanceID AND LocationID = InLocationID AND Date = InDate), ''::bytea)
$$;
