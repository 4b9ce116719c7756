-- Example data: enough for the program to start and list runs, PMs and years.
-- PMs: every value of DataMaster.enumPMID except the data-kind values (1-6, 500-504), named
-- after the enum names (the README's enum table gives the callers' names).

INSERT INTO EcoRegions VALUES
    (1, 'Sacramento River', 'Sacramento River from Keswick to Verona', true, 1),
    (2, 'Delta', 'Sacramento-San Joaquin Delta', true, 2),
    (3, 'Sacramento River and Delta', 'Both eco regions', true, 3);

-- Categories are InternalGlobals.IndicatorGroupClass (Species 1, Indicator 2); the scenario-details
-- tree lists a region's groups of category 2, so the per-region groups below are all in it; group 11
-- (category 1, both regions) is the Species tab's (Reports > Select, Models > Run... > Settings).
-- The model settings dialog offers each Chinook salmon model by its base PM (202, 207, 212, 217, 222,
-- 227): the variants (_NSS, _NoESTSafeguards, _Future) have no example settings. The Delta smolt PMs
-- (270-284) are no focal-species PMs: their model stores its colours under CH7/CH9/CH10 (86/91/96),
-- so the viewers list those instead.
INSERT INTO IndicatorGroupCategories VALUES (1, 'Species'), (2, 'Indicators');

INSERT INTO Indicators (IndicatorID, IndicatorName, AlternateName, IndicatorDescription, EcoRegionDisplayID, IndicatorSortOrder, IsFocalSpeciesPM) VALUES
    (9, 'BASW1 bank swallow', 'BASW1', 'BASW1 bank swallow (Sacramento River)', 1, 1, true),
    (10, 'BASW2 bank swallow', 'BASW2', 'BASW2 bank swallow (Sacramento River)', 1, 2, true),
    (13, 'GS1 green sturgeon', 'GS1', 'GS1 green sturgeon (Sacramento River)', 1, 3, true),
    (14, 'CH1 fall-run Chinook', 'CH1', 'CH1 fall-run Chinook (Sacramento River)', 1, 4, true),
    (15, 'CH2 fall-run Chinook', 'CH2', 'CH2 fall-run Chinook (Sacramento River)', 1, 5, true),
    (16, 'CH3 fall-run Chinook', 'CH3', 'CH3 fall-run Chinook (Sacramento River)', 1, 6, true),
    (17, 'CH4 fall-run Chinook', 'CH4', 'CH4 fall-run Chinook (Sacramento River)', 1, 7, true),
    (18, 'CH5 fall-run Chinook', 'CH5', 'CH5 fall-run Chinook (Sacramento River)', 1, 8, true),
    (19, 'CH6 fall-run Chinook', 'CH6', 'CH6 fall-run Chinook (Sacramento River)', 1, 9, true),
    (20, 'CH1 late-fall-run Chinook', 'CH1', 'CH1 late-fall-run Chinook (Sacramento River)', 1, 10, true),
    (21, 'CH2 late-fall-run Chinook', 'CH2', 'CH2 late-fall-run Chinook (Sacramento River)', 1, 11, true),
    (22, 'CH3 late-fall-run Chinook', 'CH3', 'CH3 late-fall-run Chinook (Sacramento River)', 1, 12, true),
    (23, 'CH4 late-fall-run Chinook', 'CH4', 'CH4 late-fall-run Chinook (Sacramento River)', 1, 13, true),
    (24, 'CH5 late-fall-run Chinook', 'CH5', 'CH5 late-fall-run Chinook (Sacramento River)', 1, 14, true),
    (25, 'CH6 late-fall-run Chinook', 'CH6', 'CH6 late-fall-run Chinook (Sacramento River)', 1, 15, true),
    (26, 'CH1 winter-run Chinook', 'CH1', 'CH1 winter-run Chinook (Sacramento River)', 1, 16, true),
    (27, 'CH2 winter-run Chinook', 'CH2', 'CH2 winter-run Chinook (Sacramento River)', 1, 17, true),
    (28, 'CH3 winter-run Chinook', 'CH3', 'CH3 winter-run Chinook (Sacramento River)', 1, 18, true),
    (29, 'CH4 winter-run Chinook', 'CH4', 'CH4 winter-run Chinook (Sacramento River)', 1, 19, true),
    (30, 'CH5 winter-run Chinook', 'CH5', 'CH5 winter-run Chinook (Sacramento River)', 1, 20, true),
    (31, 'CH6 winter-run Chinook', 'CH6', 'CH6 winter-run Chinook (Sacramento River)', 1, 21, true),
    (32, 'CH1 steelhead', 'CH1', 'CH1 steelhead (Sacramento River)', 1, 22, true),
    (33, 'CH2 steelhead', 'CH2', 'CH2 steelhead (Sacramento River)', 1, 23, true),
    (34, 'CH3 steelhead', 'CH3', 'CH3 steelhead (Sacramento River)', 1, 24, true),
    (35, 'CH4 steelhead', 'CH4', 'CH4 steelhead (Sacramento River)', 1, 25, true),
    (36, 'CH5 steelhead', 'CH5', 'CH5 steelhead (Sacramento River)', 1, 26, true),
    (37, 'CH6 steelhead', 'CH6', 'CH6 steelhead (Sacramento River)', 1, 27, true),
    (38, 'CH1 spring-run Chinook', 'CH1', 'CH1 spring-run Chinook (Sacramento River)', 1, 28, true),
    (39, 'CH2 spring-run Chinook', 'CH2', 'CH2 spring-run Chinook (Sacramento River)', 1, 29, true),
    (40, 'CH3 spring-run Chinook', 'CH3', 'CH3 spring-run Chinook (Sacramento River)', 1, 30, true),
    (41, 'CH4 spring-run Chinook', 'CH4', 'CH4 spring-run Chinook (Sacramento River)', 1, 31, true),
    (42, 'CH5 spring-run Chinook', 'CH5', 'CH5 spring-run Chinook (Sacramento River)', 1, 32, true),
    (43, 'CH6 spring-run Chinook', 'CH6', 'CH6 spring-run Chinook (Sacramento River)', 1, 33, true),
    (49, 'FC1 Fremont cottonwood', 'FC1', 'FC1 Fremont cottonwood (Sacramento River)', 1, 34, true),
    (65, 'DS1 Delta smelt', 'DS1', 'DS1 Delta smelt (Delta)', 2, 35, true),
    (66, 'DS2 Delta smelt', 'DS2', 'DS2 Delta smelt (Delta)', 2, 36, true),
    (68, 'DS4 Delta smelt', 'DS4', 'DS4 Delta smelt (Delta)', 2, 37, true),
    (69, 'SS1 Sacramento splittail', 'SS1', 'SS1 Sacramento splittail (Delta)', 2, 38, true),
    (71, 'TW1 tidal wetlands', 'TW1', 'TW1 tidal wetlands (Delta)', 2, 39, true),
    (72, 'TW2 tidal wetlands', 'TW2', 'TW2 tidal wetlands (Delta)', 2, 40, true),
    (73, 'TW3 tidal wetlands', 'TW3', 'TW3 tidal wetlands (Delta)', 2, 41, true),
    (76, 'eSacLWD', 'eSacLWD', 'eSacLWD (Sacramento River)', 1, 42, false),
    (77, 'FC2 Fremont cottonwood', 'FC2', 'FC2 Fremont cottonwood (Sacramento River)', 1, 43, true),
    (80, 'InvD1 invasive species deterrence', 'InvD1', 'InvD1 invasive species deterrence (Delta)', 2, 44, true),
    (81, 'InvD2 invasive species deterrence', 'InvD2', 'InvD2 invasive species deterrence (Delta)', 2, 45, true),
    (82, 'InvD3 invasive species deterrence', 'InvD3', 'InvD3 invasive species deterrence (Delta)', 2, 46, true),
    (85, 'CH7 steelhead', 'CH7', 'CH7 steelhead (Delta)', 2, 47, true),
    (86, 'CH7 fall-run Chinook', 'CH7', 'CH7 fall-run Chinook (Delta)', 2, 48, true),
    (87, 'CH7 late-fall-run Chinook', 'CH7', 'CH7 late-fall-run Chinook (Delta)', 2, 49, true),
    (88, 'CH7 winter-run Chinook', 'CH7', 'CH7 winter-run Chinook (Delta)', 2, 50, true),
    (89, 'CH7 spring-run Chinook', 'CH7', 'CH7 spring-run Chinook (Delta)', 2, 51, true),
    (90, 'CH9 steelhead', 'CH9', 'CH9 steelhead (Delta)', 2, 52, true),
    (91, 'CH9 fall-run Chinook', 'CH9', 'CH9 fall-run Chinook (Delta)', 2, 53, true),
    (92, 'CH9 late-fall-run Chinook', 'CH9', 'CH9 late-fall-run Chinook (Delta)', 2, 54, true),
    (93, 'CH9 winter-run Chinook', 'CH9', 'CH9 winter-run Chinook (Delta)', 2, 55, true),
    (94, 'CH9 spring-run Chinook', 'CH9', 'CH9 spring-run Chinook (Delta)', 2, 56, true),
    (95, 'CH10 steelhead', 'CH10', 'CH10 steelhead (Delta)', 2, 57, true),
    (96, 'CH10 fall-run Chinook', 'CH10', 'CH10 fall-run Chinook (Delta)', 2, 58, true),
    (97, 'CH10 late-fall-run Chinook', 'CH10', 'CH10 late-fall-run Chinook (Delta)', 2, 59, true),
    (98, 'CH10 winter-run Chinook', 'CH10', 'CH10 winter-run Chinook (Delta)', 2, 60, true),
    (99, 'CH10 spring-run Chinook', 'CH10', 'CH10 spring-run Chinook (Delta)', 2, 61, true),
    (105, 'LS1 longfin smelt', 'LS1', 'LS1 longfin smelt (Delta)', 2, 62, true),
    (200, 'DCC Iterative', 'DCC_Iterative', 'DCC Iterative (Delta)', 2, 63, false),
    (201, 'FMWT', 'FMWT', 'FMWT (Delta)', 2, 64, false),
    (202, 'CWUASpawning', 'CWUASpawning', 'CWUASpawning (Sacramento River)', 1, 65, true),
    (203, 'CWUASpawning NSS', 'CWUASpawning_NSS', 'CWUASpawning NSS (Sacramento River)', 1, 66, true),
    (204, 'CWUASpawning NoESTSafeguards', 'CWUASpawning_NoESTSafeguards', 'CWUASpawning NoESTSafeguards (Sacramento River)', 1, 67, true),
    (205, 'CWUASpawning Future', 'CWUASpawning_Future', 'CWUASpawning Future (Sacramento River)', 1, 68, true),
    (206, 'CWUASpawning NoESTSafeguards Future', 'CWUASpawning_NoESTSafeguards_Future', 'CWUASpawning NoESTSafeguards Future (Sacramento River)', 1, 69, true),
    (207, 'CWUARearing', 'CWUARearing', 'CWUARearing (Sacramento River)', 1, 70, true),
    (208, 'CWUARearing NSS', 'CWUARearing_NSS', 'CWUARearing NSS (Sacramento River)', 1, 71, true),
    (209, 'CWUARearing NoESTSafeguards', 'CWUARearing_NoESTSafeguards', 'CWUARearing NoESTSafeguards (Sacramento River)', 1, 72, true),
    (210, 'CWUARearing Future', 'CWUARearing_Future', 'CWUARearing Future (Sacramento River)', 1, 73, true),
    (211, 'CWUARearing NoESTSafeguards Future', 'CWUARearing_NoESTSafeguards_Future', 'CWUARearing NoESTSafeguards Future (Sacramento River)', 1, 74, true),
    (212, 'CEggSurvival', 'CEggSurvival', 'CEggSurvival (Sacramento River)', 1, 75, true),
    (213, 'CEggSurvival NSS', 'CEggSurvival_NSS', 'CEggSurvival NSS (Sacramento River)', 1, 76, true),
    (214, 'CEggSurvival NoESTSafeguards', 'CEggSurvival_NoESTSafeguards', 'CEggSurvival NoESTSafeguards (Sacramento River)', 1, 77, true),
    (215, 'CEggSurvival Future', 'CEggSurvival_Future', 'CEggSurvival Future (Sacramento River)', 1, 78, true),
    (216, 'CEggSurvival NoESTSafeguards Future', 'CEggSurvival_NoESTSafeguards_Future', 'CEggSurvival NoESTSafeguards Future (Sacramento River)', 1, 79, true),
    (217, 'CJuvStranding', 'CJuvStranding', 'CJuvStranding (Sacramento River)', 1, 80, true),
    (218, 'CJuvStranding NSS', 'CJuvStranding_NSS', 'CJuvStranding NSS (Sacramento River)', 1, 81, true),
    (219, 'CJuvStranding NoESTSafeguards', 'CJuvStranding_NoESTSafeguards', 'CJuvStranding NoESTSafeguards (Sacramento River)', 1, 82, true),
    (220, 'CJuvStranding Future', 'CJuvStranding_Future', 'CJuvStranding Future (Sacramento River)', 1, 83, true),
    (221, 'CJuvStranding NoESTSafeguards Future', 'CJuvStranding_NoESTSafeguards_Future', 'CJuvStranding NoESTSafeguards Future (Sacramento River)', 1, 84, true),
    (222, 'CReddScour', 'CReddScour', 'CReddScour (Sacramento River)', 1, 85, true),
    (223, 'CReddScour NSS', 'CReddScour_NSS', 'CReddScour NSS (Sacramento River)', 1, 86, true),
    (224, 'CReddScour NoESTSafeguards', 'CReddScour_NoESTSafeguards', 'CReddScour NoESTSafeguards (Sacramento River)', 1, 87, true),
    (225, 'CReddScour Future', 'CReddScour_Future', 'CReddScour Future (Sacramento River)', 1, 88, true),
    (226, 'CReddScour NoESTSafeguards Future', 'CReddScour_NoESTSafeguards_Future', 'CReddScour NoESTSafeguards Future (Sacramento River)', 1, 89, true),
    (227, 'CReddDewater', 'CReddDewater', 'CReddDewater (Sacramento River)', 1, 90, true),
    (228, 'CReddDewater NSS', 'CReddDewater_NSS', 'CReddDewater NSS (Sacramento River)', 1, 91, true),
    (229, 'CReddDewater NoESTSafeguards', 'CReddDewater_NoESTSafeguards', 'CReddDewater NoESTSafeguards (Sacramento River)', 1, 92, true),
    (230, 'CReddDewater Future', 'CReddDewater_Future', 'CReddDewater Future (Sacramento River)', 1, 93, true),
    (231, 'CReddDewater NoESTSafeguards Future', 'CReddDewater_NoESTSafeguards_Future', 'CReddDewater NoESTSafeguards Future (Sacramento River)', 1, 94, true),
    (232, 'DSM2Hydro', 'DSM2Hydro', 'DSM2Hydro (Delta)', 2, 95, false),
    (233, 'DSM2QUAL', 'DSM2QUAL', 'DSM2QUAL (Delta)', 2, 96, false),
    (234, 'FPTDelta', 'FPTDelta', 'FPTDelta (Delta)', 2, 97, false),
    (235, 'DSM2Particle', 'DSM2Particle', 'DSM2Particle (Delta)', 2, 98, false),
    (236, 'RiparianInitiation', 'RiparianInitiation', 'RiparianInitiation (Sacramento River)', 1, 99, true),
    (237, 'RBDDInitialConditions', 'RBDDInitialConditions', 'RBDDInitialConditions (Sacramento River)', 1, 100, false),
    (238, 'CWQMProjectedDMs', 'CWQMProjectedDMs', 'CWQMProjectedDMs (Sacramento River)', 1, 101, false),
    (239, 'Dayflow', 'Dayflow', 'Dayflow (Delta)', 2, 102, false),
    (240, 'FPTDeltaExpCntrl', 'FPTDeltaExpCntrl', 'FPTDeltaExpCntrl (Delta)', 2, 103, false),
    (241, 'FPTDeltaExpExist', 'FPTDeltaExpExist', 'FPTDeltaExpExist (Delta)', 2, 104, false),
    (242, 'FPTDeltaExpFuture', 'FPTDeltaExpFuture', 'FPTDeltaExpFuture (Delta)', 2, 105, false),
    (243, 'RBDD', 'RBDD', 'RBDD (Sacramento River)', 1, 106, false),
    (244, 'LSJRM', 'LSJRM', 'LSJRM (Delta)', 2, 107, false),
    (245, 'SacRiverRegionalizedAspCurve', 'SacRiverRegionalizedAspCurve', 'SacRiverRegionalizedAspCurve (Sacramento River)', 1, 108, false),
    (246, 'StgIncreaseUnmetDMs', 'StgIncreaseUnmetDMs', 'StgIncreaseUnmetDMs (Sacramento River)', 1, 109, false),
    (247, 'RiparianInitiationHighPulse', 'RiparianInitiationHighPulse', 'RiparianInitiationHighPulse (Sacramento River)', 1, 110, true),
    (248, 'StaticSacFlow', 'StaticSacFlow', 'StaticSacFlow (Sacramento River)', 1, 111, false),
    (249, 'StaticDeltExportFlow', 'StaticDeltExportFlow', 'StaticDeltExportFlow (Delta)', 2, 112, false),
    (250, 'StaticSanJoaquinFlow', 'StaticSanJoaquinFlow', 'StaticSanJoaquinFlow (Delta)', 2, 113, false),
    (251, 'LSJRM MedWY', 'LSJRM_MedWY', 'LSJRM MedWY (Delta)', 2, 114, false),
    (252, 'LSJRM Orig MedWY', 'LSJRM_Orig_MedWY', 'LSJRM Orig MedWY (Delta)', 2, 115, false),
    (253, 'LSJRM OptimApril MedWY', 'LSJRM_OptimApril_MedWY', 'LSJRM OptimApril MedWY (Delta)', 2, 116, false),
    (254, 'LSJRM OptimMay MedWY', 'LSJRM_OptimMay_MedWY', 'LSJRM OptimMay MedWY (Delta)', 2, 117, false),
    (255, 'WBR TJBR Juv DO', 'WBR_TJBR_Juv_DO', 'WBR TJBR Juv DO (Delta)', 2, 118, false),
    (256, 'SplittailSpawningHabExtent', 'SplittailSpawningHabExtent', 'SplittailSpawningHabExtent (Delta)', 2, 119, true),
    (257, 'WBR TJBR SalmonSurv', 'WBR_TJBR_SalmonSurv', 'WBR TJBR SalmonSurv (Delta)', 2, 120, false),
    (258, 'CWQMFuture', 'CWQMFuture', 'CWQMFuture (Sacramento River)', 1, 121, false),
    (259, 'RiparianInitiationMoveSTS', 'RiparianInitiationMoveSTS', 'RiparianInitiationMoveSTS (Sacramento River)', 1, 122, true),
    (260, 'RiparianMoveSTS', 'RiparianMoveSTS', 'RiparianMoveSTS (Sacramento River)', 1, 123, true),
    (261, 'RiparianHighPulse', 'RiparianHighPulse', 'RiparianHighPulse (Sacramento River)', 1, 124, true),
    (262, 'CWQMExist', 'CWQMExist', 'CWQMExist (Sacramento River)', 1, 125, false),
    (263, 'CWQMFutureMinRelease8000TAF', 'CWQMFutureMinRelease8000TAF', 'CWQMFutureMinRelease8000TAF (Sacramento River)', 1, 126, false),
    (264, 'CWQMFutureSWPDMIN07', 'CWQMFutureSWPDMIN07', 'CWQMFutureSWPDMIN07 (Sacramento River)', 1, 127, false),
    (265, 'CWQMFutureSWPDMAX07', 'CWQMFutureSWPDMAX07', 'CWQMFutureSWPDMAX07 (Sacramento River)', 1, 128, false),
    (266, 'CWQMExistCPPMIN07', 'CWQMExistCPPMIN07', 'CWQMExistCPPMIN07 (Sacramento River)', 1, 129, false),
    (267, 'CWQMFutureCPPMIN07 401', 'CWQMFutureCPPMIN07_401', 'CWQMFutureCPPMIN07 401 (Sacramento River)', 1, 130, false),
    (268, 'CWQMFutureCPPMIN07 4011500', 'CWQMFutureCPPMIN07_4011500', 'CWQMFutureCPPMIN07 4011500 (Sacramento River)', 1, 131, false),
    (269, 'CWQMFutureCPPMIN07 8000TAF', 'CWQMFutureCPPMIN07_8000TAF', 'CWQMFutureCPPMIN07 8000TAF (Sacramento River)', 1, 132, false),
    (270, 'CSDeltaSmolt', 'CSDeltaSmolt', 'CSDeltaSmolt (Delta)', 2, 133, false),
    (271, 'CSDeltaSmolt NSS', 'CSDeltaSmolt_NSS', 'CSDeltaSmolt NSS (Delta)', 2, 134, false),
    (272, 'CSDeltaSmolt NoESTSafeguards', 'CSDeltaSmolt_NoESTSafeguards', 'CSDeltaSmolt NoESTSafeguards (Delta)', 2, 135, false),
    (273, 'CSDeltaSmolt Future', 'CSDeltaSmolt_Future', 'CSDeltaSmolt Future (Delta)', 2, 136, false),
    (274, 'CSDeltaSmolt NoESTSafeguards Future', 'CSDeltaSmolt_NoESTSafeguards_Future', 'CSDeltaSmolt NoESTSafeguards Future (Delta)', 2, 137, false),
    (275, 'CSDeltaSmolt Iterative', 'CSDeltaSmolt_Iterative', 'CSDeltaSmolt Iterative (Delta)', 2, 138, false),
    (276, 'CSDeltaSmolt NSS Iterative', 'CSDeltaSmolt_NSS_Iterative', 'CSDeltaSmolt NSS Iterative (Delta)', 2, 139, false),
    (277, 'CSDeltaSmolt NoESTSafeguards Iterative', 'CSDeltaSmolt_NoESTSafeguards_Iterative', 'CSDeltaSmolt NoESTSafeguards Iterative (Delta)', 2, 140, false),
    (278, 'CSDeltaSmolt Future Iterative', 'CSDeltaSmolt_Future_Iterative', 'CSDeltaSmolt Future Iterative (Delta)', 2, 141, false),
    (279, 'CSDeltaSmolt NoESTSafeguards Future Iterative', 'CSDeltaSmolt_NoESTSafeguards_Future_Iterative', 'CSDeltaSmolt NoESTSafeguards Future Iterative (Delta)', 2, 142, false),
    (280, 'CSDeltaSmolt Sens01', 'CSDeltaSmolt_Sens01', 'CSDeltaSmolt Sens01 (Delta)', 2, 143, false),
    (281, 'CSDeltaSmolt Sens02', 'CSDeltaSmolt_Sens02', 'CSDeltaSmolt Sens02 (Delta)', 2, 144, false),
    (282, 'CSDeltaSmolt Sens03', 'CSDeltaSmolt_Sens03', 'CSDeltaSmolt Sens03 (Delta)', 2, 145, false),
    (283, 'CSDeltaSmolt Sens04', 'CSDeltaSmolt_Sens04', 'CSDeltaSmolt Sens04 (Delta)', 2, 146, false),
    (284, 'CSDeltaSmolt Sens05', 'CSDeltaSmolt_Sens05', 'CSDeltaSmolt Sens05 (Delta)', 2, 147, false),
    (285, 'DailyTrucking', 'DailyTrucking', 'DailyTrucking (Sacramento River)', 1, 148, false),
    (286, 'AltWhisperMoS', 'AltWhisperMoS', 'AltWhisperMoS (Sacramento River)', 1, 149, false),
    (287, 'Granular', 'Granular', 'Granular (Sacramento River)', 1, 150, false);

INSERT INTO IndicatorGroups VALUES
    (1, 'Chinook salmon', 2, 1, 1),
    (2, 'Riparian vegetation', 2, 1, 2),
    (3, 'Green sturgeon', 2, 1, 3),
    (4, 'Bank swallow', 2, 1, 4),
    (5, 'Delta smelt', 2, 2, 5),
    (6, 'Longfin smelt', 2, 2, 6),
    (7, 'Tidal wetlands', 2, 2, 7),
    (8, 'Invasive species', 2, 2, 8),
    (9, 'Sacramento splittail', 2, 2, 9),
    (10, 'Chinook salmon (Delta)', 2, 2, 10),
    (11, 'Chinook salmon', 1, 3, 11);

INSERT INTO IndicatorGroupMembers (IndicatorGroupID, IndicatorID, SortOrder)
SELECT CASE
         WHEN IndicatorID BETWEEN 14 AND 43 OR IndicatorID BETWEEN 202 AND 231 THEN 1
         WHEN IndicatorID IN (49, 76, 77) OR AlternateName LIKE 'Riparian%' THEN 2
         WHEN IndicatorID = 13 THEN 3
         WHEN IndicatorID IN (9, 10) THEN 4
         WHEN IndicatorID IN (65, 66, 68) THEN 5
         WHEN IndicatorID = 105 THEN 6
         WHEN IndicatorID IN (71, 72, 73) THEN 7
         WHEN IndicatorID IN (80, 81, 82) THEN 8
         WHEN IndicatorID = 69 OR IndicatorID = 256 THEN 9
         WHEN IndicatorID BETWEEN 85 AND 99 OR IndicatorID BETWEEN 270 AND 284 THEN 10
       END, IndicatorID, IndicatorSortOrder
FROM Indicators
WHERE IndicatorID < 200 OR IndicatorID IN (202, 207, 212, 217, 222, 227, 236, 256) OR IndicatorID BETWEEN 270 AND 284;
INSERT INTO IndicatorGroupMembers (IndicatorGroupID, IndicatorID, SortOrder)
SELECT 11, IndicatorID, SortOrder FROM IndicatorGroupMembers WHERE IndicatorGroupID IN (1, 10);

INSERT INTO DataKinds VALUES
    (1, 'Flow (observed)'), (3, 'Flow (estimated)'),
    (2, 'Water temperature (observed)'), (4, 'Water temperature (estimated)'),
    (500, 'EC (observed)'), (501, 'EC (estimated)'),
    (503, 'Stage (observed)'), (504, 'Stage (estimated)'),
    (6, 'Sediment (CS flows)'), (502, 'Meander migration');

INSERT INTO User_Users (ID, UserName, FirstName, LastName, Affiliation, Email) VALUES
    (1, 'example.analyst', 'Example', 'Analyst', 'EFT example data', 'analyst@example.org');
SELECT setval(pg_get_serial_sequence('user_users', 'id'), 1);

INSERT INTO Review_Applicability VALUES (1, 'High'), (2, 'Medium'), (3, 'Low');
INSERT INTO Review_Relevance     VALUES (1, 'High'), (2, 'Medium'), (3, 'Low');
INSERT INTO Review_Rigor         VALUES (1, 'High'), (2, 'Medium'), (3, 'Low');

-- Physical data sets of the two example scenarios (their time series are in 910_example_physical.sql).
INSERT INTO MetaData (MetaDataID, Title, Abstract, Keywords, IsDraft, LeadAgency, ContactName) VALUES
    (1, 'Example flows, base case', 'Daily flows of the base-case example scenario.', 'flow', 0, 'Example agency', 'Example Analyst'),
    (2, 'Example flows, alternative', 'Daily flows of the alternative example scenario.', 'flow', 0, 'Example agency', 'Example Analyst'),
    (3, 'Example water temperatures, base case', 'Daily water temperatures of the base case.', 'temperature', 0, 'Example agency', 'Example Analyst'),
    (4, 'Example water temperatures, alternative', 'Daily water temperatures of the alternative.', 'temperature', 1, 'Example agency', 'Example Analyst'),
    (5, 'Example sediment (CS flows)', 'Sediment flows shared by both scenarios.', 'sediment', 0, 'Example agency', 'Example Analyst');
SELECT setval(pg_get_serial_sequence('metadata', 'metadataid'), 5);

INSERT INTO DataInstances (DataInstanceID, DataKindID, IndicatorID, MetaDataID, Units) VALUES
    (101, 1, NULL, 1, 'cfs'), (102, 3, NULL, 2, 'cfs'),
    (111, 2, NULL, 3, 'F'),   (112, 4, NULL, 4, 'F'),
    (121, 6, NULL, 5, 'cfs');

INSERT INTO ModelRun_Scenario (ScenarioID, ScenName, ScenDescription, CreatedDate, UserID, EcoRegionDisplayID,
                               IsUsingObservedData, FlowID, WaterTemperatureID, SedimentID) VALUES
    (1, 'Example base case', 'Observed flows and temperatures, water years 2000-2004', '2010-01-15', 1, 3, true, 101, 111, 121),
    (2, 'Example alternative', 'Estimated flows and temperatures, water years 2000-2004', '2010-02-01', 1, 3, false, 102, 112, 121);
SELECT setval(pg_get_serial_sequence('modelrun_scenario', 'scenarioid'), 2);

INSERT INTO ModelRun_Runs (RunID, ScenarioID, RunDate, SimStart, SimEnd, IsCompleted, DateCompleted, IsArchive) VALUES
    (1, 1, '2010-01-16', '1999-10-01', '2004-09-30', true, '2010-01-16 02:00', false),
    (2, 2, '2010-02-02', '1999-10-01', '2004-09-30', true, '2010-02-02 02:00', false);
SELECT setval(pg_get_serial_sequence('modelrun_runs', 'runid'), 2);

-- One threshold set per example PM (ID = PMID).
INSERT INTO SummaryOut_PMThresholds (ID, PMID, Name, AlternateName, DayGoodOk, DayOkBad, GoodOkTransValue, OkBadTransValue,
    TransNumStDev, ARollGoodCountAssignGood, ARollGoodCountAssignOK, ARollGoodCountAssignBad,
    ARollOKCountAssignGood, ARollOKCountAssignOK, ARollOKCountAssignBad,
    ARollBadCountAssignGood, ARollBadCountAssignOK, ARollBadCountAssignBad,
    ARollGoodOkTransValue, ARollOkBadTransValue, ARollNumStDev, Note, PrecedenceDescr, GoodYearsWere, BadYearsWere)
SELECT IndicatorID, IndicatorID, IndicatorName, AlternateName, 0.5, 0.25, 0.75, 0.5, 1, 1, 0, 0, 0, 1, 0, 0, 0, 1,
       0.66, 0.33, 1, 'Example thresholds', 'Bad before OK before good', 'most days good', 'most days bad'
FROM Indicators WHERE IndicatorID IN (13, 14, 26, 49, 65, 71, 80, 105);

-- What defined each run: the PMs (1) with their threshold sets (3), and the physical data (-1000).
INSERT INTO DataOut_MetaData_ScenDetails
SELECT r.RunID, t.PMID, k.Kind, t.ID, false, true
FROM ModelRun_Runs r CROSS JOIN SummaryOut_PMThresholds t CROSS JOIN (VALUES (1), (3)) AS k(Kind);
INSERT INTO DataOut_MetaData_ScenDetails
SELECT r.RunID, d.DataKindID, -1000, d.DataInstanceID, true, false
FROM ModelRun_Runs r JOIN ModelRun_Scenario s ON s.ScenarioID = r.ScenarioID
JOIN DataInstances d ON d.DataInstanceID IN (s.FlowID, s.WaterTemperatureID, s.SedimentID);

-- Annual colours (1 green, 2 yellow, 3 red) for water years 2000-2004.
INSERT INTO FSOut_ARollColor (RunID, Year, PMID, AnnualColorID)
SELECT r.RunID, y, t.PMID, 1 + (r.RunID * 7 + t.PMID + y * 3) % 3
FROM ModelRun_Runs r CROSS JOIN SummaryOut_PMThresholds t CROSS JOIN generate_series(2000, 2004) AS y;
