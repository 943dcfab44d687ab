-- Common database of the ERP stand-in (the program's daConC: env COMMONDB, else GlobalCommon), on PostgreSQL 15.
-- Stands in for the ERP's Pervasive GLOBALCOMMON tables that BOM_WO_Compare uses: the report registry
-- (BIR_USER, BIR_USER_SEQ, BIR_ACTIVE_SEQ), the report run/log tables it writes (BIR_RUN, BIR_PROC_LOG) and
-- COMPANIES. Applied by setup.sh to a freshly created database, connected as the program's login "Master";
-- the sample rows are in sample_common.sql.
--
-- Rules this schema keeps (see shared notes host.md 1.4-1.6):
-- * REPORT_FILE and ACTIVE appear unqualified in M_BIR.vb:47 (three-table join): each lives in one table only.
-- * BIR_PROC_LOG.USER_ID and PREPROCINVOKED are text: M_BIR.vb:87-88 inserts '' and 0 into them, and the loop
--   around that insert (M_BIR.vb:82-93) only ends when the insert succeeds.
-- * BIR_RUN.INVOKED and BIR_PROC_LOG.PREPROCINVOKED receive 'yyyy-MM-dd HH:mm:ss.fff' strings.

-- Registered reports.
CREATE TABLE BIR_USER (
    REPORT_ID    INTEGER     NOT NULL PRIMARY KEY,
    DESCRIPTION  VARCHAR(60) NOT NULL DEFAULT '',
    REPORT_FILE  VARCHAR(60) NOT NULL DEFAULT ''     -- e.g. BOMWOCOMPARE_4849.rpt (matched upper-cased)
);

-- Sequences (variants) of each report; the lowest one is run.
CREATE TABLE BIR_USER_SEQ (
    REPORT_ID        INTEGER NOT NULL,
    REPORT_SEQUENCE  INTEGER NOT NULL,
    PRIMARY KEY (REPORT_ID, REPORT_SEQUENCE)
);

-- Whether a report is active (1) or not (0).
CREATE TABLE BIR_ACTIVE_SEQ (
    REPORT_ID  INTEGER NOT NULL PRIMARY KEY,
    ACTIVE     INTEGER NOT NULL DEFAULT 1
);

-- One row per report run; BIRUNID is taken as max + 1 by the program.
CREATE TABLE BIR_RUN (
    BIRUNID        INTEGER     NOT NULL PRIMARY KEY,
    COMPANY        VARCHAR(3)  NOT NULL DEFAULT '',
    JOB_STREAM_ID  INTEGER     NOT NULL DEFAULT 0,
    INVOKED        VARCHAR(23) NOT NULL DEFAULT '',   -- yyyy-MM-dd HH:mm:ss.fff
    TERMINAL       VARCHAR(3)  NOT NULL DEFAULT ''
);

-- One row per report process; LOG_ID is reserved by inserting a placeholder row, then filled by an UPDATE.
CREATE TABLE BIR_PROC_LOG (
    LOG_ID           INTEGER     NOT NULL PRIMARY KEY,
    BIRUNID          INTEGER     NOT NULL DEFAULT 0,
    REPORT_ID        INTEGER     NOT NULL DEFAULT 0,
    REPORT_SEQUENCE  INTEGER     NOT NULL DEFAULT 0,
    REPORTNAME       VARCHAR(60) NOT NULL DEFAULT '',
    COMPANY_CODE     VARCHAR(3)  NOT NULL DEFAULT '',
    USER_ID          VARCHAR(12) NOT NULL DEFAULT '',  -- text on purpose: gets '' and later a number
    JOB_STREAM_ID    INTEGER     NOT NULL DEFAULT 0,
    SESSION_ID       INTEGER     NOT NULL DEFAULT 0,
    PROC_ID          INTEGER     NOT NULL DEFAULT 0,
    DCID             INTEGER     NOT NULL DEFAULT 0,
    PREPROCINVOKED   VARCHAR(23) NOT NULL DEFAULT ''   -- text on purpose: gets 0 and later a timestamp string
);

-- Companies and their (encrypted) database credentials; only read by an unreachable path of gsDataAccess.
CREATE TABLE COMPANIES (
    COCODE  CHAR(3)      NOT NULL PRIMARY KEY,
    NAME    VARCHAR(40)  NOT NULL DEFAULT '',
    PUSER   VARCHAR(200),
    PPASS   VARCHAR(200)
);
