-- Example Excel reports, one or more of each tab of the Select Reports dialog: Species tab
-- (indicator groups of category 1: report 2, group 11 of both regions), Indicator tab (category 2),
-- Diagnostic tab (no indicator, by eco region). Their templates are drawn at load time (scripts/ReportTemplates).
-- XLReportTypeID: 1 rollup indicator, 2 annual indicator, 3 rollup diagnostic, 4 annual diagnostic.

INSERT INTO XLReports (XLReportID, XLReportName, XLReportDescription, XLReportTypeID, IndicatorID, IndicatorGroupID,
                       EcoRegionDisplayID, XLMacroToPerform, XLTemplateVersion, SpatialReportID) VALUES
    (1, 'CH1 fall-run Chinook annual colours', 'The year''s colour of CH1 fall-run Chinook, with its thresholds', 2, 14, 1, 1, 'FormatReport', 2, NULL),
    (2, 'CH1 fall-run Chinook rollup', 'Colours of CH1 fall-run Chinook over the chosen years', 1, 14, 11, 3, NULL, 1, NULL),
    (3, 'DS1 Delta smelt annual colours', 'The year''s colour of DS1 Delta smelt, with its thresholds', 2, 65, 5, 2, NULL, 1, NULL),
    (4, 'Sacramento River run summary', 'Years of each colour per Sacramento River PM in the year', 4, NULL, NULL, 1, 'FormatReport', 1, NULL),
    (5, 'Delta run summary', 'Years of each colour per Delta PM over the chosen years', 3, NULL, NULL, 2, NULL, 1, NULL);

INSERT INTO XLReportQueries (QueryID, XLReportID, StoredProcName, UsesParameters, ParameterIsRunIDOnly,
                             XLTargetSheet, XLTargetCol, XLTargetRow, SortOrder) VALUES
    (101, 1, 'spRptRunInfo',                true,  true,  'Report', 1, 3, 1),
    (102, 1, 'spRptIndicatorAnnualColors',  true,  false, 'Report', 1, 6, 2),
    (103, 1, 'spRptIndicatorThresholds',    true,  false, 'Report', 1, 9, 3),
    (104, 1, 'spRptColorLegend',            false, false, 'Report', 7, 6, 4),
    (201, 2, 'spRptRunInfo',                true,  true,  'Report', 1, 3, 1),
    (202, 2, 'spRptIndicatorAnnualColors',  true,  false, 'Report', 1, 6, 2),
    (203, 2, 'spRptSacramentoColorSummary', true,  false, 'Report', 6, 6, 3),
    (204, 2, 'spRptColorLegend',            false, false, 'Report', 6, 9, 4),
    (301, 3, 'spRptRunInfo',                true,  true,  'Report', 1, 3, 1),
    (302, 3, 'spRptIndicatorAnnualColors',  true,  false, 'Report', 1, 6, 2),
    (303, 3, 'spRptIndicatorThresholds',    true,  false, 'Report', 1, 9, 3),
    (304, 3, 'spRptColorLegend',            false, false, 'Report', 7, 6, 4),
    (401, 4, 'spRptRunInfo',                true,  true,  'Report', 1, 3, 1),
    (402, 4, 'spRptSacramentoColorSummary', true,  false, 'Summary', 1, 1, 2),
    (403, 4, 'spRptColorLegend',            false, false, 'Report', 1, 6, 3),
    (501, 5, 'spRptRunInfo',                true,  true,  'Report', 1, 3, 1),
    (502, 5, 'spRptDeltaColorSummary',      true,  false, 'Report', 1, 6, 2),
    (503, 5, 'spRptColorLegend',            false, false, 'Report', 8, 6, 3);
