-- The editors behind the scenario-details tree (UserInterface ScenarioDetailsForm and its controls):
-- metadata, hazard thresholds, data files (chunked upload through UPDATE ... .WRITE, download),
-- reviews and their associations, new reviewers. Their read-only lookups and spUIGetUsers
-- (edited by the user manager through SqlCommandBuilder) are in 100_ui_startup.sql.
-- Conventions: stubs/SqlServer/README.md.

-- MetaDataControl.SaveData: all 18 values, text as typed (empty boxes are empty strings).
CREATE FUNCTION spUIUpdateMetaData(InMetaDataID int, InTitle text, InAbstract text, InKeywords text, InIsDraft int,
    InStudyPurpose text, InStudyFindings text, InPrincipalInvestigator text, InEmbeddedOperations text,
    InKeyAssumptions text, InKeyUncertainties text, InIsReferencedBy text, InReferenceURL text, InHasVersion text,
    InLeadAgency text, InContactName text, InContactPhone text, InContactEmail text)
RETURNS void
LANGUAGE sql AS $$
    UPDATE MetaData SET Title = InTitle, Abstract = InAbstract, Keywords = InKeywords, IsDraft = InIsDraft,
           StudyPurpose = InStudyPurpose, StudyFindings = InStudyFindings, PrincipalInvestigator = InPrincipalInvestigator,
           EmbeddedOperations = InEmbeddedOperations, KeyAssumptions = InKeyAssumptions, KeyUncertainties = InKeyUncertainties,
           IsReferencedBy = InIsReferencedBy, ReferenceURL = InReferenceURL, HasVersion = InHasVersion,
           LeadAgency = InLeadAgency, ContactName = InContactName, ContactPhone = InContactPhone, ContactEmail = InContactEmail
    WHERE MetaDataID = InMetaDataID
$$;

-- HazardThresholdControl.SaveData: grid values arrive as text or NULL (blank cell). The control
-- accepts a count such as "3.0" as an integer, so the counts come in as numeric.
CREATE FUNCTION spUIUpdateHazardThresholds(InHazardThresholdsID int,
    InDayGoodOk real, InDayOkBad real, InGoodOkTransValue double precision, InOkBadTransValue double precision,
    InTransNumStDev real,
    InARollGoodCountAssignGood numeric, InARollGoodCountAssignOK numeric, InARollGoodCountAssignBad numeric,
    InARollOKCountAssignGood numeric, InARollOKCountAssignOK numeric, InARollOKCountAssignBad numeric,
    InARollBadCountAssignGood numeric, InARollBadCountAssignOK numeric, InARollBadCountAssignBad numeric,
    InARollGoodOkTransValue real, InARollOkBadTransValue real, InARollNumStDev real,
    InPrecedenceDescr text, InGoodYearsWere text, InBadYearsWere text, InNote text)
RETURNS void
LANGUAGE sql AS $$
    UPDATE SummaryOut_PMThresholds SET
           DayGoodOk = InDayGoodOk, DayOkBad = InDayOkBad, GoodOkTransValue = InGoodOkTransValue,
           OkBadTransValue = InOkBadTransValue, TransNumStDev = InTransNumStDev,
           ARollGoodCountAssignGood = InARollGoodCountAssignGood, ARollGoodCountAssignOK = InARollGoodCountAssignOK,
           ARollGoodCountAssignBad = InARollGoodCountAssignBad, ARollOKCountAssignGood = InARollOKCountAssignGood,
           ARollOKCountAssignOK = InARollOKCountAssignOK, ARollOKCountAssignBad = InARollOKCountAssignBad,
           ARollBadCountAssignGood = InARollBadCountAssignGood, ARollBadCountAssignOK = InARollBadCountAssignOK,
           ARollBadCountAssignBad = InARollBadCountAssignBad,
           ARollGoodOkTransValue = InARollGoodOkTransValue, ARollOkBadTransValue = InARollOkBadTransValue,
           ARollNumStDev = InARollNumStDev,
           PrecedenceDescr = InPrecedenceDescr, GoodYearsWere = InGoodYearsWere, BadYearsWere = InBadYearsWere, Note = InNote
    WHERE ID = InHazardThresholdsID
$$;

-- Data files. A new file has a name (the tree shows it) and no data until it is uploaded.
CREATE FUNCTION spUICreateDataFile()
RETURNS int
LANGUAGE sql AS $$
    INSERT INTO Data_Files (Filename) VALUES ('New data file') RETURNING ID
$$;

CREATE FUNCTION spUIAddDataFileAssociation(InDataInstanceID int, InFileID int)
RETURNS void
LANGUAGE sql AS $$
    INSERT INTO DataInstance_Files (DataInstanceID, FileID) VALUES (InDataInstanceID, InFileID) ON CONFLICT DO NOTHING
$$;

CREATE FUNCTION spUIRemoveDataFileAssociations(InDataInstanceID int)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM DataInstance_Files WHERE DataInstanceID = InDataInstanceID
$$;

-- The file goes for every data set that shares it.
CREATE FUNCTION spUIDeleteDataInstanceFile(InFileID int)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM DataInstance_Files WHERE FileID = InFileID;
    DELETE FROM Data_Files WHERE ID = InFileID
$$;

CREATE FUNCTION spUIGetDataFileInfo(InFileID int)
RETURNS TABLE ("Filename" varchar, "Comment" text, "FileSize" bigint)
LANGUAGE sql STABLE AS $$
    SELECT Filename, Comment, octet_length(FileObject)::bigint FROM Data_Files WHERE ID = InFileID
$$;

CREATE FUNCTION spUISaveDataFileInfo(InFileID int, InFileName varchar, InComment text)
RETURNS void
LANGUAGE sql AS $$
    UPDATE Data_Files SET Filename = InFileName, Comment = InComment WHERE ID = InFileID
$$;

-- Before an upload: empty data, so each chunk's .WRITE appends at its offset.
CREATE FUNCTION spUISetDataFileZero(InFileID int)
RETURNS void
LANGUAGE sql AS $$
    UPDATE Data_Files SET FileObject = ''::bytea WHERE ID = InFileID
$$;

-- A cancelled upload leaves no data.
CREATE FUNCTION spUISetDataFileNull(InFileID int)
RETURNS void
LANGUAGE sql AS $$
    UPDATE Data_Files SET FileObject = NULL WHERE ID = InFileID
$$;

-- DataFileControl streams column 0 with GetBytes (the parameter is sent as "ID").
CREATE FUNCTION spUIFileDownloadByID(ID int)
RETURNS TABLE ("FileObject" bytea)
LANGUAGE sql STABLE AS $$
    SELECT f.FileObject FROM Data_Files f WHERE f.ID = spUIFileDownloadByID.ID
$$;

-- New reviewer (DataReviewControl): returns the new user's ID. User names are unique (the table's key).
CREATE FUNCTION spUIAddUser(InUserName varchar, InFirstName varchar, InLastName varchar, InAffiliation varchar,
    InPhoneWork varchar, InPhoneMobile varchar, InPhoneHome varchar, InEmail varchar, InURL varchar,
    InAddressWork varchar, InComment text, InIdentityValue varchar)
RETURNS int
LANGUAGE sql AS $$
    INSERT INTO User_Users (UserName, FirstName, LastName, Affiliation, PhoneWork, PhoneMobile, PhoneHome, Email, URL,
                            AddressWork, Comment, IdentityValue)
    VALUES (InUserName, InFirstName, InLastName, InAffiliation, InPhoneWork, InPhoneMobile, InPhoneHome, InEmail, InURL,
            InAddressWork, InComment, InIdentityValue)
    RETURNING ID
$$;

-- Reviews: a review may be shared by several data sets and threshold sets.
CREATE FUNCTION spUICreateDataReview(InReviewerID int, InReviewDate timestamp, InApplicability int, InRelevance int,
    InRigor int, InComments text, InSubject text)
RETURNS int
LANGUAGE sql AS $$
    INSERT INTO Reviews (ReviewerID, ReviewDate, Applicability, Relevance, Rigor, Comments, Subject)
    VALUES (InReviewerID, InReviewDate, InApplicability, InRelevance, InRigor, InComments, InSubject)
    RETURNING ReviewID
$$;

CREATE FUNCTION spUIAddDataReviewAssociation(InDataInstanceID int, InReviewID int)
RETURNS void
LANGUAGE sql AS $$
    INSERT INTO DataInstance_Reviews (DataInstanceID, ReviewID) VALUES (InDataInstanceID, InReviewID) ON CONFLICT DO NOTHING
$$;

CREATE FUNCTION spUIRemoveDataReviewAssociations(InDataInstanceID int)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM DataInstance_Reviews WHERE DataInstanceID = InDataInstanceID
$$;

-- ThresholdID is the threshold set's ID (the thresholds node's DataInst_ThreshID).
CREATE FUNCTION spUIAddThresholdReviewAssociation(InThresholdID int, InReviewID int)
RETURNS void
LANGUAGE sql AS $$
    INSERT INTO Threshold_Reviews (ThresholdID, ReviewID) VALUES (InThresholdID, InReviewID) ON CONFLICT DO NOTHING
$$;

CREATE FUNCTION spUIRemoveThresholdReviewAssociations(InThresholdID int)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM Threshold_Reviews WHERE ThresholdID = InThresholdID
$$;

CREATE FUNCTION spUIDeleteReview(InReviewID int)
RETURNS void
LANGUAGE sql AS $$
    DELETE FROM DataInstance_Reviews WHERE ReviewID = InReviewID;
    DELETE FROM Threshold_Reviews WHERE ReviewID = InReviewID;
    DELETE FROM Reviews WHERE ReviewID = InReviewID
$$;

CREATE FUNCTION spUIGetReviewInfo(InReviewID int)
RETURNS TABLE ("Subject" text, "Comments" text, "Applicability" int, "Relevance" int, "Rigor" int,
               "ReviewerID" int, "ReviewDate" timestamp)
LANGUAGE sql STABLE AS $$
    SELECT Subject, Comments, Applicability, Relevance, Rigor, ReviewerID, ReviewDate FROM Reviews WHERE ReviewID = InReviewID
$$;

CREATE FUNCTION spUIUpdateReview(InReviewID int, InReviewerID int, InReviewDate timestamp, InApplicability int,
    InRelevance int, InRigor int, InComments text, InSubject text)
RETURNS void
LANGUAGE sql AS $$
    UPDATE Reviews SET ReviewerID = InReviewerID, ReviewDate = InReviewDate, Applicability = InApplicability,
           Relevance = InRelevance, Rigor = InRigor, Comments = InComments, Subject = InSubject
    WHERE ReviewID = InReviewID
$$;
