-- Stored procedures the program calls at start (UserInterface AppState.CreateRequiredDataSets),
-- plus the scenario-details calls that share their tables. One function per procedure, same
-- name (PostgreSQL folds it to lower case; the stand-in does the same with the called name).
-- Result columns are quoted so they keep the spelling the program reads.
-- Conventions: stubs/SqlServer/README.md.

CREATE FUNCTION spUIGetEcoRegions()
RETURNS TABLE ("EcoRegionDisplayID" int, "EcoRegionDisplayName" varchar, "EcoRegionDescription" text,
               "IsImplemented" boolean, "SortOrder" int)
LANGUAGE sql STABLE AS $$
    SELECT EcoRegionDisplayID, EcoRegionDisplayName, EcoRegionDescription, IsImplemented, SortOrder
    FROM EcoRegions ORDER BY SortOrder
$$;

CREATE FUNCTION spUIGetDataInstances()
RETURNS TABLE ("DataInstanceID" int, "MetaDataID" int, "IndicatorID" int)
LANGUAGE sql STABLE AS $$
    SELECT DataInstanceID, MetaDataID, IndicatorID FROM DataInstances ORDER BY DataInstanceID
$$;

-- Run x PM x metadata type: DataKindID is the PMID for model rows; physical-data rows
-- (-1000) carry the data kind's name and the scenario's eco region (the tree lists them under it).
CREATE FUNCTION spUIGetScenarioDetails()
RETURNS TABLE ("RunID" int, "IndicatorID" int, "MetaDataTypeID" int, "EcoRegionDisplayID" int,
               "IndicatorName" varchar, "IndicatorDescription" text, "IndicatorSortOrder" int,
               "DataInst_ThreshID" int)
LANGUAGE sql STABLE AS $$
    SELECT q.RunID, q.DataKindID, q.MetaDataTypeID, q.EcoRegionDisplayID, q.IndicatorName, q.IndicatorDescription,
           q.IndicatorSortOrder, q.DataInst_ThreshID
    FROM (
    SELECT sd.RunID, sd.DataKindID, sd.MetaDataTypeID, coalesce(i.EcoRegionDisplayID, s.EcoRegionDisplayID) AS EcoRegionDisplayID,
           coalesce(i.IndicatorName, k.Name) AS IndicatorName, coalesce(i.IndicatorDescription, k.Name) AS IndicatorDescription,
           coalesce(i.IndicatorSortOrder, 0) AS IndicatorSortOrder, sd.DataInst_ThreshID, i.IndicatorSortOrder AS SortKey
    FROM DataOut_MetaData_ScenDetails sd
    LEFT JOIN Indicators i ON i.IndicatorID = sd.DataKindID
    LEFT JOIN DataKinds k ON k.DataKindID = sd.DataKindID
    LEFT JOIN ModelRun_Runs r ON r.RunID = sd.RunID
    LEFT JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    UNION ALL
    -- A PM the run has annual colours for is one of its indicators (1), documented or not.
    SELECT c.RunID, c.PMID, 1, i.EcoRegionDisplayID, i.IndicatorName, i.IndicatorDescription, i.IndicatorSortOrder, c.PMID,
           i.IndicatorSortOrder
    FROM (SELECT DISTINCT RunID, PMID FROM FSOut_ARollColor) c JOIN Indicators i ON i.IndicatorID = c.PMID
    WHERE NOT EXISTS (SELECT 1 FROM DataOut_MetaData_ScenDetails d
                      WHERE d.RunID = c.RunID AND d.DataKindID = c.PMID AND d.MetaDataTypeID = 1)
    ) q
    ORDER BY q.RunID, q.SortKey, q.DataKindID, q.MetaDataTypeID
$$;

-- The PM list; RunController runs the models in this order.
CREATE FUNCTION spUIGetIndicators()
RETURNS TABLE ("IndicatorID" int, "IndicatorName" varchar, "IndicatorDescription" text,
               "EcoRegionDisplayID" int, "EcoRegionSortOrder" int, "IndicatorSortOrder" int,
               "IsFocalSpeciesPM" boolean)
LANGUAGE sql STABLE AS $$
    SELECT i.IndicatorID, i.IndicatorName, i.IndicatorDescription, i.EcoRegionDisplayID,
           e.SortOrder, i.IndicatorSortOrder, i.IsFocalSpeciesPM
    FROM Indicators i LEFT JOIN EcoRegions e ON e.EcoRegionDisplayID = i.EcoRegionDisplayID
    ORDER BY i.IndicatorSortOrder, i.IndicatorID
$$;

CREATE FUNCTION spUIGetIndicatorGroupInfo()
RETURNS TABLE ("IndicatorGroupID" int, "IndicatorGroupName" varchar, "IndicatorGroupCategoryID" int,
               "EcoRegionDisplayID" int, "SortOrder" int)
LANGUAGE sql STABLE AS $$
    SELECT IndicatorGroupID, IndicatorGroupName, IndicatorGroupCategoryID, EcoRegionDisplayID, SortOrder
    FROM IndicatorGroups ORDER BY SortOrder, IndicatorGroupID
$$;

-- Group membership (AppState) with the PM's names (model settings dialog).
CREATE FUNCTION spUIGetIndicatorGroups()
RETURNS TABLE ("IndicatorGroupID" int, "IndicatorID" int, "EcoRegionDisplayID" int, "SortOrder" int,
               "IndicatorName" varchar, "AlternateName" varchar)
LANGUAGE sql STABLE AS $$
    SELECT m.IndicatorGroupID, m.IndicatorID, g.EcoRegionDisplayID, m.SortOrder, i.IndicatorName, i.AlternateName
    FROM IndicatorGroupMembers m
    JOIN IndicatorGroups g ON g.IndicatorGroupID = m.IndicatorGroupID
    JOIN Indicators i ON i.IndicatorID = m.IndicatorID
    ORDER BY m.IndicatorGroupID, m.SortOrder, m.IndicatorID
$$;

CREATE FUNCTION spUIGetIndicatorReports()
RETURNS TABLE ("XLReportID" int, "XLReportName" varchar, "XLReportDescription" text, "XLReportTypeID" int,
               "IndicatorID" int, "IndicatorGroupID" int, "EcoRegionDisplayID" int, "IndicatorName" varchar)
LANGUAGE sql STABLE AS $$
    SELECT r.XLReportID, r.XLReportName, r.XLReportDescription, r.XLReportTypeID, r.IndicatorID, r.IndicatorGroupID,
           r.EcoRegionDisplayID, i.IndicatorName
    FROM XLReports r LEFT JOIN Indicators i ON i.IndicatorID = r.IndicatorID
    WHERE r.IndicatorID IS NOT NULL OR r.IndicatorGroupID IS NOT NULL
    ORDER BY r.XLReportID
$$;

CREATE FUNCTION spUIGetAllReports()
RETURNS TABLE ("XLReportID" int, "XLReportName" varchar, "XLReportDescription" text, "XLReportTypeID" int,
               "EcoRegionDisplayID" int)
LANGUAGE sql STABLE AS $$
    SELECT XLReportID, XLReportName, XLReportDescription, XLReportTypeID, EcoRegionDisplayID
    FROM XLReports ORDER BY XLReportID
$$;

CREATE FUNCTION spUIGetReviewApplicabilityData()
RETURNS TABLE ("ID" int, "ApplicabilityRating" varchar)
LANGUAGE sql STABLE AS $$ SELECT ID, ApplicabilityRating FROM Review_Applicability ORDER BY ID $$;

CREATE FUNCTION spUIGetReviewRelevanceData()
RETURNS TABLE ("ID" int, "RelevanceRating" varchar)
LANGUAGE sql STABLE AS $$ SELECT ID, RelevanceRating FROM Review_Relevance ORDER BY ID $$;

CREATE FUNCTION spUIGetReviewRigorData()
RETURNS TABLE ("ID" int, "RigorRating" varchar)
LANGUAGE sql STABLE AS $$ SELECT ID, RigorRating FROM Review_Rigor ORDER BY ID $$;

CREATE FUNCTION spUIGetMVScens()
RETURNS TABLE ("MeanderMigrationID" int, "Title" varchar)
LANGUAGE sql STABLE AS $$ SELECT MeanderMigrationID, Title FROM MeanderMigration ORDER BY MeanderMigrationID $$;

CREATE FUNCTION spUIGetAllDataFiles()
RETURNS TABLE ("FileID" int, "Filename" varchar)
LANGUAGE sql STABLE AS $$ SELECT ID, Filename FROM Data_Files ORDER BY ID $$;

CREATE FUNCTION spUIGetDataFileAssociations()
RETURNS TABLE ("DataInstanceID" int, "FileID" int, "FileName" varchar)
LANGUAGE sql STABLE AS $$
    SELECT a.DataInstanceID, a.FileID, f.Filename
    FROM DataInstance_Files a JOIN Data_Files f ON f.ID = a.FileID
    ORDER BY a.DataInstanceID, a.FileID
$$;

CREATE FUNCTION spUIGetAllReviews()
RETURNS TABLE ("ReviewID" int, "Subject" text)
LANGUAGE sql STABLE AS $$ SELECT ReviewID, Subject FROM Reviews ORDER BY ReviewID $$;

CREATE FUNCTION spUIGetDataReviewAssociations()
RETURNS TABLE ("DataInstanceID" int, "ReviewID" int, "Subject" text)
LANGUAGE sql STABLE AS $$
    SELECT a.DataInstanceID, a.ReviewID, r.Subject
    FROM DataInstance_Reviews a JOIN Reviews r ON r.ReviewID = a.ReviewID
    ORDER BY a.DataInstanceID, a.ReviewID
$$;

CREATE FUNCTION spUIGetThresholdReviewAssociations()
RETURNS TABLE ("ThresholdID" int, "ReviewID" int, "Subject" text)
LANGUAGE sql STABLE AS $$
    SELECT a.ThresholdID, a.ReviewID, r.Subject
    FROM Threshold_Reviews a JOIN Reviews r ON r.ReviewID = a.ReviewID
    ORDER BY a.ThresholdID, a.ReviewID
$$;

-- Annual colours of the runs that the program's run list keeps (UIUtils.CreateRunsUIFilter):
-- completed runs with scenario details, in hosted mode (DB_UseHosted) not archived. Every colour
-- row must have its run there, so a cancelled or failed run's colours are left out.
CREATE FUNCTION spUIGetColorData(DB_UseHosted boolean DEFAULT false)
RETURNS TABLE ("RunID" int, "PMID" int, "Year" int, "AnnualColorID" int)
LANGUAGE sql STABLE AS $$
    SELECT c.RunID, c.PMID, c.Year, c.AnnualColorID
    FROM FSOut_ARollColor c JOIN ModelRun_Runs r ON r.RunID = c.RunID
    WHERE r.IsCompleted AND NOT (DB_UseHosted AND r.IsArchive)
      AND r.RunID IN (SELECT "RunID" FROM spUIGetScenarioDetails())
    ORDER BY c.RunID, c.PMID, c.Year
$$;

CREATE FUNCTION spUIGetAllRuns()
RETURNS TABLE ("RunID" int, "ScenarioID" int, "ScenarioName" varchar, "ScenarioDescription" text,
               "EcoRegionDisplayID" int, "EcoRegionSortOrder" int, "SimStart" timestamp, "SimEnd" timestamp,
               "IsCompleted" boolean, "IsArchive" boolean, "UserFirstName" varchar, "UserLastName" varchar,
               "RunDate" timestamp, "CreatedDate" timestamp, "RunDateCompleted" timestamp)
LANGUAGE sql STABLE AS $$
    SELECT r.RunID, s.ScenarioID, s.ScenName, s.ScenDescription, s.EcoRegionDisplayID, e.SortOrder,
           r.SimStart, r.SimEnd, r.IsCompleted, r.IsArchive, u.FirstName, u.LastName,
           r.RunDate, s.CreatedDate, r.DateCompleted
    FROM ModelRun_Runs r
    JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
    LEFT JOIN EcoRegions e ON e.EcoRegionDisplayID = s.EcoRegionDisplayID
    LEFT JOIN User_Users u ON u.ID = s.UserID
    ORDER BY r.RunID
$$;

-- Users; the user manager edits this result through SqlCommandBuilder, so the stand-in
-- reports its base table (comment below) and that table's key.
CREATE FUNCTION spUIGetUsers()
RETURNS TABLE ("ID" int, "FullName" text, "UserName" varchar, "FirstName" varchar, "LastName" varchar,
               "Affiliation" varchar, "PhoneWork" varchar, "PhoneMobile" varchar, "PhoneHome" varchar,
               "Email" varchar, "URL" varchar, "AddressWork" varchar, "Comment" text, "IdentityValue" varchar)
LANGUAGE sql STABLE AS $$
    SELECT ID, trim(coalesce(FirstName, '') || ' ' || coalesce(LastName, '')), UserName, FirstName, LastName,
           Affiliation, PhoneWork, PhoneMobile, PhoneHome, Email, URL, AddressWork, Comment, IdentityValue
    FROM User_Users ORDER BY LastName, FirstName, ID
$$;
COMMENT ON FUNCTION spUIGetUsers() IS 'basetable=User_Users';

CREATE FUNCTION spUIGetHazardThresholdsData(InHazardThresholdsID int)
RETURNS TABLE ("DayGoodOk" real, "DayOkBad" real, "GoodOkTransValue" double precision, "OkBadTransValue" double precision,
               "TransNumStDev" real,
               "ARollGoodCountAssignGood" int, "ARollGoodCountAssignOK" int, "ARollGoodCountAssignBad" int,
               "ARollOKCountAssignGood" int, "ARollOKCountAssignOK" int, "ARollOKCountAssignBad" int,
               "ARollBadCountAssignGood" int, "ARollBadCountAssignOK" int, "ARollBadCountAssignBad" int,
               "ARollGoodOkTransValue" real, "ARollOkBadTransValue" real, "ARollNumStDev" real,
               "Note" text, "PrecedenceDescr" text, "GoodYearsWere" text, "BadYearsWere" text)
LANGUAGE sql STABLE AS $$
    SELECT DayGoodOk, DayOkBad, GoodOkTransValue, OkBadTransValue, TransNumStDev,
           ARollGoodCountAssignGood, ARollGoodCountAssignOK, ARollGoodCountAssignBad,
           ARollOKCountAssignGood, ARollOKCountAssignOK, ARollOKCountAssignBad,
           ARollBadCountAssignGood, ARollBadCountAssignOK, ARollBadCountAssignBad,
           ARollGoodOkTransValue, ARollOkBadTransValue, ARollNumStDev,
           Note, PrecedenceDescr, GoodYearsWere, BadYearsWere
    FROM SummaryOut_PMThresholds WHERE ID = InHazardThresholdsID
$$;

CREATE FUNCTION spUIGetMetaData(InDataInstanceID int)
RETURNS TABLE ("Title" text, "Abstract" text, "Keywords" text, "StudyPurpose" text, "StudyFindings" text,
               "IsDraft" int, "EmbeddedOperations" text, "KeyUncertainties" text, "KeyAssumptions" text,
               "IsReferencedBy" text, "ReferenceURL" text, "HasVersion" text, "PrincipalInvestigator" text,
               "LeadAgency" text, "ContactName" text, "ContactPhone" text, "ContactEmail" text)
LANGUAGE sql STABLE AS $$
    SELECT m.Title, m.Abstract, m.Keywords, m.StudyPurpose, m.StudyFindings, m.IsDraft, m.EmbeddedOperations,
           m.KeyUncertainties, m.KeyAssumptions, m.IsReferencedBy, m.ReferenceURL, m.HasVersion,
           m.PrincipalInvestigator, m.LeadAgency, m.ContactName, m.ContactPhone, m.ContactEmail
    FROM DataInstances d JOIN MetaData m ON m.MetaDataID = d.MetaDataID
    WHERE d.DataInstanceID = InDataInstanceID
$$;

CREATE FUNCTION spUIUpdateScenarioDetails(InScenarioID int, InScenarioName varchar, InScenarioDescription text)
RETURNS void
LANGUAGE sql AS $$
    UPDATE ModelRun_Scenario SET ScenName = InScenarioName, ScenDescription = InScenarioDescription
    WHERE ScenarioID = InScenarioID
$$;
