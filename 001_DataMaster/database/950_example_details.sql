-- Example scenario details: what the scenario-details tree shows under the example runs.
-- Each PM row of a run (MetaDataTypeID 1) names the data set that describes the PM; the example
-- runs name ID = PMID, and so does spUIGetScenarioDetails for a PM a run coloured (any PM the
-- models run), so each PM gets its data set here (data kind = the PMID), with metadata.
INSERT INTO DataKinds (DataKindID, Name)
SELECT IndicatorID, IndicatorName FROM Indicators
ON CONFLICT DO NOTHING;

DO $$
DECLARE
    r record;
    md int;
BEGIN
    FOR r IN SELECT i.IndicatorID AS id, i.IndicatorID, i.IndicatorName, i.IndicatorDescription
             FROM Indicators i
             WHERE NOT EXISTS (SELECT 1 FROM DataInstances d WHERE d.DataInstanceID = i.IndicatorID)
             ORDER BY 1
    LOOP
        INSERT INTO MetaData (Title, Abstract, Keywords, IsDraft, StudyPurpose, KeyAssumptions, PrincipalInvestigator,
                              LeadAgency, ContactName, ContactEmail)
        VALUES (r.IndicatorName || ' performance measure', 'Example model settings of ' || r.IndicatorDescription || '.',
                'example, performance measure', 0, 'Annual suitability of the example scenarios for ' || r.IndicatorName || '.',
                'Daily physical data of the scenario stand for the whole reach.', 'Example Analyst',
                'Example agency', 'Example Analyst', 'analyst@example.org')
        RETURNING MetaDataID INTO md;
        INSERT INTO DataInstances (DataInstanceID, DataKindID, IndicatorID, MetaDataID)
        VALUES (r.id, r.IndicatorID, r.IndicatorID, md);
    END LOOP;
END $$;

-- One input assumption (DS1 Delta smelt spawning window) used by both example runs.
INSERT INTO MetaData (Title, Abstract, Keywords, IsDraft, KeyAssumptions, LeadAgency, ContactName)
VALUES ('DS1 spawning temperature window', 'Water temperatures in which Delta smelt spawn (example).',
        'Delta smelt, spawning, temperature', 1, 'Spawning between 15 and 20 degrees C.', 'Example agency', 'Example Analyst');
INSERT INTO DataInstances (DataInstanceID, DataKindID, IndicatorID, MetaDataID, Units)
SELECT 3065, 65, 65, max(MetaDataID), 'C' FROM MetaData;
INSERT INTO DataOut_MetaData_ScenDetails
SELECT RunID, 65, 2, 3065, true, false FROM ModelRun_Runs WHERE RunID IN (1, 2);

-- A second user, who wrote the example reviews (so the user manager can't delete him: error 547).
INSERT INTO User_Users (UserName, FirstName, LastName, Affiliation, Email)
VALUES ('example.reviewer', 'Example', 'Reviewer', 'EFT example data', 'reviewer@example.org');

-- An attached file on the base-case flows, and one review of data and one of thresholds.
INSERT INTO Data_Files (Filename, Comment, FileObject)
VALUES ('flow_gauges.csv', 'Gauges behind the example flows.',
        convert_to(E'LocationID,Name,Gauge\n11,Keswick,KES\n12,Bend Bridge,BND\n13,Red Bluff,RDB\n', 'UTF8'));
INSERT INTO DataInstance_Files (DataInstanceID, FileID) SELECT 101, max(ID) FROM Data_Files;

INSERT INTO Reviews (ReviewerID, ReviewDate, Applicability, Relevance, Rigor, Comments, Subject)
SELECT ID, '2010-03-01 10:30', 1, 2, 2, 'Gauge records complete for water years 2000-2004.', 'Flow record completeness'
FROM User_Users WHERE UserName = 'example.reviewer';
INSERT INTO DataInstance_Reviews (DataInstanceID, ReviewID) SELECT 101, max(ReviewID) FROM Reviews;

INSERT INTO Reviews (ReviewerID, ReviewDate, Applicability, Relevance, Rigor, Comments, Subject)
SELECT ID, '2010-03-02 14:00', 2, 1, 3, 'Transition values taken from the example literature.', 'DS1 threshold basis'
FROM User_Users WHERE UserName = 'example.reviewer';
INSERT INTO Threshold_Reviews (ThresholdID, ReviewID) SELECT 65, max(ReviewID) FROM Reviews;
