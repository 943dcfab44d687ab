-- Y_BOM_WO_COMPARE: BOM_WO_Compare's own table in the company database (GLOBAL<co>).
-- Written by BOM.PrepareReportTable (BOM.vb): a marker row (LineID -1) per run, then one row per compared
-- node through the provider's command builder; read by the report BOMWOCOMPARE_4849.rpt for the run's RunID.
-- HasChanges gets 0 and True, so it is an integer type (not a boolean). Plain SQL; PostgreSQL DDL as used by
-- the local stand-in (stubs/erp/db/setup.sh).
CREATE TABLE Y_BOM_WO_COMPARE (
    RUNID        INTEGER       NOT NULL,   -- BIR run id of the report run
    LINEID       INTEGER       NOT NULL,   -- 0, 1, 2, ... in node order; -1 = marker row (deleted at the end)
    HASCHANGES   SMALLINT      NOT NULL DEFAULT 0,   -- 1 = BOM and WO differ on this line
    LMO          CHAR(1),                  -- L labour / M material / O outside
    REQUIREDQTY  NUMERIC(12,4),            -- quantity the BOM requires
    UM           VARCHAR(2),
    SOURCE       CHAR(1),                  -- P purchased / M manufactured
    DESCRIPTION  VARCHAR(30),
    ONHAND       NUMERIC(12,4),            -- INVENTORY_MSTR.QTY_ONHAND
    BIN          VARCHAR(6),               -- INVENTORY_MSTR.BIN
    WOQTY        NUMERIC(12,4),            -- quantity on the work order (0 when only in the BOM)
    WOSFX        INTEGER,                  -- work order suffix
    PO           VARCHAR(7),               -- purchase order of the WO line, '' if none
    SEQUENCE     INTEGER,                  -- work order line sequence
    STATUS       VARCHAR(20),              -- No PO / Not Started / PO Created / Started / PO In Progress / PO Received
    PRIMARY KEY (RUNID, LINEID)
);
