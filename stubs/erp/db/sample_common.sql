-- Sample common data for the ERP stand-in (common DB, after common_schema.sql): the program's report
-- BOMWOCOMPARE_4849.rpt registered and active, one other (inactive) report, one earlier report run and log
-- row (so the next BIRUNID is 1001 and the next LOG_ID 501), and the sample company ABC.

INSERT INTO BIR_USER (REPORT_ID, DESCRIPTION, REPORT_FILE) VALUES
    (4849, 'BOM to WO compare', 'BOMWOCOMPARE_4849.rpt'),
    (4850, 'Open jobs list',    'OPENJOBS_4850.rpt');

INSERT INTO BIR_USER_SEQ (REPORT_ID, REPORT_SEQUENCE) VALUES
    (4849, 1),
    (4849, 2),
    (4850, 1);

INSERT INTO BIR_ACTIVE_SEQ (REPORT_ID, ACTIVE) VALUES
    (4849, 1),
    (4850, 0);

INSERT INTO BIR_RUN (BIRUNID, COMPANY, JOB_STREAM_ID, INVOKED, TERMINAL) VALUES
    (1000, 'ABC', 0, '2025-07-01 08:00:00.000', '001');

INSERT INTO BIR_PROC_LOG (LOG_ID, BIRUNID, REPORT_ID, REPORT_SEQUENCE, REPORTNAME, COMPANY_CODE, USER_ID,
                          JOB_STREAM_ID, SESSION_ID, PROC_ID, DCID, PREPROCINVOKED) VALUES
    (500, 1000, 4850, 1, 'Open jobs list', 'ABC', '1', 0, -1, -1, -1, '2025-07-01 08:00:00.000');

-- No stored credentials: the program falls back to its default login (gsDataAccess.vb:409-427).
INSERT INTO COMPANIES (COCODE, NAME, PUSER, PPASS) VALUES
    ('ABC', 'Sample company', NULL, NULL);
