-- Company database of the ERP stand-in (the program's daCon: GLOBAL<co>, e.g. GLOBALABC), on PostgreSQL 15.
-- Stands in for the ERP's Pervasive company tables, reduced to the columns BOM_WO_Compare and the GSSTASK/BMJ501
-- stand-in read. Applied by setup.sh to a freshly created database, connected as the program's login "Master".
--
-- Rules this schema keeps (see shared notes host.md 1.4-1.6):
-- * Names are unquoted, so PostgreSQL folds them to lower case; the program's mixed spellings (Job_Operations,
--   PO_Lines, Inventory_Mstr, Inventory_Mst2) fold to the same tables.
-- * A column name that the program's SQL uses unqualified in a join exists in only one of the joined tables:
--   BOM_MSTR has no DESCRIPTION, JOB, SUFFIX, DATE_DUE, QTY_*; INVENTORY_MSTR has no JOB, SUFFIX, DATE_DUE.
-- * JOB_HEADER.QTY_OPEN is a real column (the job list filters on "QTY_OPEN>0" in WHERE, which PostgreSQL cannot
--   resolve to the select-list alias); it is generated as QTY_ORDER - QTY_COMPLETED.
-- * BOM_MSTR.DATE_LAST_CHG / TIME_LAST_CHG are NOT NULL text: BOM.vb:348 concatenates them with +.
-- * Compat objects, so that the program's SQL runs unchanged:
--   - for the ODBC/SQL-Server flavoured date expression of F_Main.Startup.vb (GetJobList) and BOM.vb:1005-1013: operator
--     text + text (concatenation), function Convert(text, SQL_DATE) and the dummy column JOB_HEADER.SQL_DATE
--     that lets the bare word SQL_DATE resolve;
--   - operator character = integer, for "SEQ = 10" in the WHERE clauses of BOMNode.LoadDBValues.

-- ---------------------------------------------------------------------------------------------------------
-- Compat objects
-- ---------------------------------------------------------------------------------------------------------

-- 'a' + 'b' = 'ab' (SQL Server / Pervasive string concatenation). NULL in, NULL out, as there.
CREATE FUNCTION public.gss_text_plus(a text, b text) RETURNS text
    LANGUAGE sql IMMUTABLE AS $$ SELECT a || b $$;

CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = public.gss_text_plus);

-- Convert('2024-07-15', SQL_DATE) -> date 2024-07-15. The second argument is the JOB_HEADER.SQL_DATE dummy
-- column and is ignored. Text that is no valid yyyy-MM-dd date gives NULL instead of failing the whole query.
CREATE FUNCTION public.convert(expr text, sql_type character) RETURNS date
    LANGUAGE plpgsql IMMUTABLE AS $$
BEGIN
    IF expr IS NULL OR expr !~ '^\d{4}-\d{2}-\d{2}$' THEN
        RETURN NULL;
    END IF;
    RETURN make_date(substr(expr, 1, 4)::int, substr(expr, 6, 2)::int, substr(expr, 9, 2)::int);
EXCEPTION WHEN others THEN
    RETURN NULL;
END $$;

-- SEQ = 10 where SEQ is CHAR(6) '000010': BOMNode.GetWhereString (BOMNode.vb:429-458) writes integer-typed
-- values (the Sequence field) unquoted into the WHERE clauses of BOMNode.LoadDBValues; Pervasive compares them,
-- PostgreSQL has no character = integer operator. Compares numerically; non-numeric text is not equal.
CREATE FUNCTION public.gss_char_eq_int(a character, b integer) RETURNS boolean
    LANGUAGE sql IMMUTABLE STRICT AS $$
    SELECT CASE WHEN btrim(a) ~ '^[+-]?[0-9]{1,9}$' THEN btrim(a)::integer = b ELSE false END $$;

CREATE OPERATOR public.= (LEFTARG = character, RIGHTARG = integer, FUNCTION = public.gss_char_eq_int);

-- ---------------------------------------------------------------------------------------------------------
-- Work orders (jobs)
-- ---------------------------------------------------------------------------------------------------------

-- One row per job and suffix: suffix 000 is the top assembly, 001, 002, ... its sub-assemblies.
CREATE TABLE JOB_HEADER (
    JOB            CHAR(6)       NOT NULL,               -- zero-padded job number, e.g. '000200'
    SUFFIX         CHAR(3)       NOT NULL,               -- '000' top assembly, '001'... sub-assemblies
    PART           VARCHAR(20)   NOT NULL,               -- part made (17 chars part + 3 chars revision)
    DESCRIPTION    VARCHAR(30)   NOT NULL DEFAULT '',
    LOCATION       CHAR(2)       NOT NULL DEFAULT '01',
    QTY_ORDER      NUMERIC(12,4) NOT NULL DEFAULT 0,
    QTY_COMPLETED  NUMERIC(12,4) NOT NULL DEFAULT 0,
    QTY_OPEN       NUMERIC(12,4) GENERATED ALWAYS AS (QTY_ORDER - QTY_COMPLETED) STORED,
    DATE_DUE       CHAR(6)       NOT NULL DEFAULT '000000', -- MMDDYY
    DATE_CLOSED    CHAR(6)       NOT NULL DEFAULT '000000', -- MMDDYY, '000000' = open
    SQL_DATE       CHAR(1)       NOT NULL DEFAULT 'D',      -- compat only: Convert(..., SQL_DATE)
    PRIMARY KEY (JOB, SUFFIX)
);

-- The job's lines: material (M), labour (L) and outside processing (O). HOURS_ESTIMATED is the line's total
-- quantity for the job (hours for labour, units for material and outside work).
CREATE TABLE JOB_OPERATIONS (
    JOB             CHAR(6)       NOT NULL,
    SUFFIX          CHAR(3)       NOT NULL,
    SEQ             CHAR(6)       NOT NULL,               -- '000010'; lines at 995000 and above are not compared
    PART            VARCHAR(20)   NOT NULL DEFAULT '',
    DESCRIPTION     VARCHAR(30)   NOT NULL DEFAULT '',
    LMO             CHAR(1)       NOT NULL DEFAULT 'M',
    HOURS_ESTIMATED NUMERIC(12,4) NOT NULL DEFAULT 0,
    UM              CHAR(2)       NOT NULL DEFAULT '',
    LOCATION        CHAR(2)       NOT NULL DEFAULT '01',
    PRIMARY KEY (JOB, SUFFIX, SEQ)
);

-- Job lines that have been started on the shop floor.
CREATE TABLE JOBS_IN_PROCESS_G (
    JOB     CHAR(6) NOT NULL,
    SUFFIX  CHAR(3) NOT NULL,
    SEQ     CHAR(6) NOT NULL,
    PRIMARY KEY (JOB, SUFFIX, SEQ)
);

-- ---------------------------------------------------------------------------------------------------------
-- Bills of material
-- ---------------------------------------------------------------------------------------------------------

-- One '0000' header row per parent (PART = '') makes the parent a BOM; the other rows are its lines.
-- QTY_PER is per ONE unit of PARENT. A line whose PART has a '0000' row of its own is a sub-assembly.
CREATE TABLE BOM_MSTR (
    PARENT         VARCHAR(20)   NOT NULL,
    SEQUENCE_BOM   CHAR(4)       NOT NULL,                -- '0000' header, '0010', '0020', ... lines
    PART           VARCHAR(20)   NOT NULL DEFAULT '',
    QTY_PER        NUMERIC(12,4) NOT NULL DEFAULT 0,
    UM             CHAR(2)       NOT NULL DEFAULT '',
    LMO            CHAR(1)       NOT NULL DEFAULT '',     -- M material, L labour, O outside; '' on '0000'
    DATE_LAST_CHG  CHAR(8)       NOT NULL DEFAULT '',     -- yyyyMMdd
    TIME_LAST_CHG  CHAR(8)       NOT NULL DEFAULT '',     -- HHmmssff
    PRIMARY KEY (PARENT, SEQUENCE_BOM)
);

-- Engineering data of each BOM parent (top assemblies and sub-assemblies).
CREATE TABLE BOM_ENG (
    PART         VARCHAR(20) NOT NULL PRIMARY KEY,
    DESCRIPTION  VARCHAR(30) NOT NULL DEFAULT ''
);

-- ---------------------------------------------------------------------------------------------------------
-- Inventory
-- ---------------------------------------------------------------------------------------------------------

-- Every part the BOMs and jobs use has a row here (labour and outside codes too, with no stock), which is
-- where part descriptions live.
CREATE TABLE INVENTORY_MSTR (
    PART          VARCHAR(20)   NOT NULL,
    LOCATION      CHAR(2)       NOT NULL,
    DESCRIPTION   VARCHAR(30)   NOT NULL DEFAULT '',
    UM_INVENTORY  CHAR(2)       NOT NULL DEFAULT 'EA',
    QTY_ONHAND    NUMERIC(12,4) NOT NULL DEFAULT 0,
    BIN           VARCHAR(6)    NOT NULL DEFAULT '',
    PRIMARY KEY (PART, LOCATION)
);

-- Second inventory record: the part's source code, P purchased / M manufactured (none for labour/outside).
CREATE TABLE INVENTORY_MST2 (
    PART         VARCHAR(20) NOT NULL,
    LOCATION     CHAR(2)     NOT NULL,
    CODE_SOURCE  CHAR(1)     NOT NULL DEFAULT '',
    PRIMARY KEY (PART, LOCATION)
);

-- ---------------------------------------------------------------------------------------------------------
-- Purchasing
-- ---------------------------------------------------------------------------------------------------------

-- PO lines bought for a job line (at most one per job, suffix and sequence, as the status query expects).
CREATE TABLE PO_LINES (
    PURCHASE_ORDER   CHAR(7)       NOT NULL,
    RECORD_NO        CHAR(4)       NOT NULL DEFAULT '0001',
    PART             VARCHAR(20)   NOT NULL DEFAULT '',
    JOB              CHAR(6)       NOT NULL DEFAULT '',
    SUFFIX           CHAR(3)       NOT NULL DEFAULT '',
    SEQUENCE         CHAR(6)       NOT NULL DEFAULT '',
    SHIP_DATE_L      CHAR(6)       NOT NULL DEFAULT '000000', -- MMDDYY of the last shipment, '000000' = none
    QTY_ORDER        NUMERIC(12,4) NOT NULL DEFAULT 0,
    QTY_RECEIVED     NUMERIC(12,4) NOT NULL DEFAULT 0,
    FLAG_RECV_CLOSE  CHAR(1)       NOT NULL DEFAULT 'N',       -- 'Y' = receiving closed
    PRIMARY KEY (PURCHASE_ORDER, RECORD_NO)
);
