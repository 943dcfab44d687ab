-- Sample company data for the ERP stand-in (company DB, after erp_schema.sql). Location '01' throughout.
--
-- BOMs (BOM_MSTR; QTY_PER per one parent):
--   ASSY-1     Top assembly      0010 PART-A 0.2 EA M                              (host.md's minimal sample)
--   ASSY-100   Pump assembly     0010 MOTOR-10 1 EA M, 0020 HOUSING-20 1 EA M (sub-assembly),
--                                0030 BOLT-M6 8 EA M, 0040 WC-ASSY 0.5 HR L, 0050 OS-PAINT 1 EA O
--   HOUSING-20 Pump housing      0010 CASTING-21 1 EA M, 0020 GASKET-22 2 EA M, 0030 WC-MACH 0.25 HR L
--   ASSY-200   Valve assembly    0010 VALVE-BODY 1 EA M, 0020 SEAL-KIT 1 KT M, 0030 WC-ASSY 0.2 HR L
--   ASSY-300   Bracket assembly  0010 BRACKET-31 2 EA M, 0020 BOLT-M6 4 EA M, 0030 WC-WELD 0.3 HR L (no job)
--   ASSY-400   Frame             0010 BRACKET-31 4 EA M (no BOM_ENG row, so not in the BOM list)
--
-- Open jobs (JOB_HEADER / JOB_OPERATIONS; quantities are totals for the job) against their BOMs:
--   000123/000 ASSY-1 x10 (2 done)  PART-A 2 EA                     = BOM; PO open, not shipped
--   000200/000 ASSY-100 x5          MOTOR-10 5 EA                   = BOM; PO complete (received all)
--                                   BOLT-M6 32 EA                   quantity differs (BOM 40); no PO, not started
--                                   WC-ASSY 2.5 HR (L)              = BOM; in process (JOBS_IN_PROCESS_G)
--                                   OS-PAINT 5 EA (O)               = BOM; PO in process (shipped, 2 of 5 received)
--                                   WASHER-M6 8 EA                  extra part, not in the BOM; PO open
--                                   WC-INSP 0.5 HR at SEQ 995000    not compared (SEQ >= 995000)
--   000200/001 HOUSING-20 x5        CASTING-21 5 EA                 = BOM; PO closed short (4 of 5, FLAG_RECV_CLOSE Y)
--                                   GASKET-22 10 PC                 unit differs (BOM EA)
--                                   (WC-MACH 1.25 HR missing)       part missing from the job
--   000300/000 ASSY-200 x3          VALVE-BODY 3 EA                 = BOM; PO open, not shipped
--                                   SEAL-KIT 3 KT                   = BOM; no PO, in process
--                                   WC-ASSY 1.0 HR (L)              quantity differs (BOM 0.6)
--                                   SEAL-KIT 1 KT at SEQ 000040     a second line of a part the BOM has once
--   000400/000 ASSY-400 x2          (no operations)                 its part has no BOM in the BOM list
-- Not in the job list: 000099 (closed, DATE_CLOSED set) and 000098 (all completed, QTY_OPEN 0).

INSERT INTO BOM_MSTR (PARENT, SEQUENCE_BOM, PART, QTY_PER, UM, LMO, DATE_LAST_CHG, TIME_LAST_CHG) VALUES
    ('ASSY-1',     '0000', '',           0,    '',   '',  '20240101', '12000000'),
    ('ASSY-1',     '0010', 'PART-A',     0.2,  'EA', 'M', '20240101', '12000000'),
    ('ASSY-100',   '0000', '',           0,    '',   '',  '20250310', '09150000'),
    ('ASSY-100',   '0010', 'MOTOR-10',   1,    'EA', 'M', '20250310', '09150000'),
    ('ASSY-100',   '0020', 'HOUSING-20', 1,    'EA', 'M', '20250310', '09150000'),
    ('ASSY-100',   '0030', 'BOLT-M6',    8,    'EA', 'M', '20250310', '09150000'),
    ('ASSY-100',   '0040', 'WC-ASSY',    0.5,  'HR', 'L', '20250310', '09150000'),
    ('ASSY-100',   '0050', 'OS-PAINT',   1,    'EA', 'O', '20250312', '14302500'),
    ('HOUSING-20', '0000', '',           0,    '',   '',  '20250301', '08000000'),
    ('HOUSING-20', '0010', 'CASTING-21', 1,    'EA', 'M', '20250301', '08000000'),
    ('HOUSING-20', '0020', 'GASKET-22',  2,    'EA', 'M', '20250301', '08000000'),
    ('HOUSING-20', '0030', 'WC-MACH',    0.25, 'HR', 'L', '20250301', '08000000'),
    ('ASSY-200',   '0000', '',           0,    '',   '',  '20250420', '10000000'),
    ('ASSY-200',   '0010', 'VALVE-BODY', 1,    'EA', 'M', '20250420', '10000000'),
    ('ASSY-200',   '0020', 'SEAL-KIT',   1,    'KT', 'M', '20250420', '10000000'),
    ('ASSY-200',   '0030', 'WC-ASSY',    0.2,  'HR', 'L', '20250420', '10000000'),
    ('ASSY-300',   '0000', '',           0,    '',   '',  '20250505', '16450000'),
    ('ASSY-300',   '0010', 'BRACKET-31', 2,    'EA', 'M', '20250505', '16450000'),
    ('ASSY-300',   '0020', 'BOLT-M6',    4,    'EA', 'M', '20250505', '16450000'),
    ('ASSY-300',   '0030', 'WC-WELD',    0.3,  'HR', 'L', '20250505', '16450000'),
    ('ASSY-400',   '0000', '',           0,    '',   '',  '20250601', '08000000'),
    ('ASSY-400',   '0010', 'BRACKET-31', 4,    'EA', 'M', '20250601', '08000000');

INSERT INTO BOM_ENG (PART, DESCRIPTION) VALUES
    ('ASSY-1',     'Top assembly'),
    ('ASSY-100',   'Pump assembly'),
    ('HOUSING-20', 'Pump housing'),
    ('ASSY-200',   'Valve assembly'),
    ('ASSY-300',   'Bracket assembly');

INSERT INTO INVENTORY_MSTR (PART, LOCATION, DESCRIPTION, UM_INVENTORY, QTY_ONHAND, BIN) VALUES
    ('ASSY-1',     '01', 'Top assembly',          'EA',    0, 'A1'),
    ('PART-A',     '01', 'Part A',                'EA',    5, 'B2'),
    ('ASSY-100',   '01', 'Pump assembly',         'EA',    1, 'A10'),
    ('MOTOR-10',   '01', 'Motor 1/2 HP',          'EA',    3, 'B10'),
    ('MOTOR-10',   '02', 'Motor 1/2 HP',          'EA',    7, 'Z01'),
    ('HOUSING-20', '01', 'Pump housing',          'EA',    0, 'A11'),
    ('BOLT-M6',    '01', 'Bolt M6x20',            'EA',  500, 'C01'),
    ('WASHER-M6',  '01', 'Washer M6',             'EA', 1000, 'C02'),
    ('WC-ASSY',    '01', 'Assembly labour',       'HR',    0, ''),
    ('WC-MACH',    '01', 'Machining labour',      'HR',    0, ''),
    ('WC-WELD',    '01', 'Welding labour',        'HR',    0, ''),
    ('WC-INSP',    '01', 'Final inspection',      'HR',    0, ''),
    ('OS-PAINT',   '01', 'Powder coat (outside)', 'EA',    0, ''),
    ('CASTING-21', '01', 'Housing casting',       'EA',    2, 'D04'),
    ('GASKET-22',  '01', 'Gasket',                'EA',   40, 'C07'),
    ('ASSY-200',   '01', 'Valve assembly',        'EA',    0, 'A20'),
    ('VALVE-BODY', '01', 'Valve body',            'EA',    4, 'D10'),
    ('SEAL-KIT',   '01', 'Seal kit',              'KT',    2, 'C12'),
    ('ASSY-300',   '01', 'Bracket assembly',      'EA',    0, 'A30'),
    ('BRACKET-31', '01', 'Bracket',               'EA',   10, 'D20');

INSERT INTO INVENTORY_MST2 (PART, LOCATION, CODE_SOURCE) VALUES
    ('ASSY-1',     '01', 'M'),
    ('PART-A',     '01', 'P'),
    ('ASSY-100',   '01', 'M'),
    ('MOTOR-10',   '01', 'P'),
    ('MOTOR-10',   '02', 'P'),
    ('HOUSING-20', '01', 'M'),
    ('BOLT-M6',    '01', 'P'),
    ('WASHER-M6',  '01', 'P'),
    ('CASTING-21', '01', 'P'),
    ('GASKET-22',  '01', 'P'),
    ('ASSY-200',   '01', 'M'),
    ('VALVE-BODY', '01', 'P'),
    ('SEAL-KIT',   '01', 'P'),
    ('ASSY-300',   '01', 'M'),
    ('BRACKET-31', '01', 'P');

INSERT INTO JOB_HEADER (JOB, SUFFIX, PART, DESCRIPTION, LOCATION, QTY_ORDER, QTY_COMPLETED, DATE_DUE, DATE_CLOSED) VALUES
    ('000123', '000', 'ASSY-1',     'Top assembly',   '01', 10, 2, '071524', '000000'),
    ('000200', '000', 'ASSY-100',   'Pump assembly',  '01',  5, 0, '091525', '000000'),
    ('000200', '001', 'HOUSING-20', 'Pump housing',   '01',  5, 0, '090125', '000000'),
    ('000300', '000', 'ASSY-200',   'Valve assembly', '01',  3, 0, '103025', '000000'),
    ('000099', '000', 'ASSY-1',     'Top assembly',   '01',  4, 4, '010224', '010524'),
    ('000098', '000', 'ASSY-200',   'Valve assembly', '01',  2, 2, '020324', '000000'),
    ('000400', '000', 'ASSY-400',   'Frame',          '01',  2, 0, '111525', '000000');

INSERT INTO JOB_OPERATIONS (JOB, SUFFIX, SEQ, PART, DESCRIPTION, LMO, HOURS_ESTIMATED, UM, LOCATION) VALUES
    ('000123', '000', '000010', 'PART-A',     'Part A',                'M',  2,    'EA', '01'),
    ('000200', '000', '000010', 'MOTOR-10',   'Motor 1/2 HP',          'M',  5,    'EA', '01'),
    ('000200', '000', '000030', 'BOLT-M6',    'Bolt M6x20',            'M', 32,    'EA', '01'),
    ('000200', '000', '000040', 'WC-ASSY',    'Assembly labour',       'L',  2.5,  'HR', '01'),
    ('000200', '000', '000050', 'OS-PAINT',   'Powder coat (outside)', 'O',  5,    'EA', '01'),
    ('000200', '000', '000060', 'WASHER-M6',  'Washer M6',             'M',  8,    'EA', '01'),
    ('000200', '000', '995000', 'WC-INSP',    'Final inspection',      'L',  0.5,  'HR', '01'),
    ('000200', '001', '000010', 'CASTING-21', 'Housing casting',       'M',  5,    'EA', '01'),
    ('000200', '001', '000020', 'GASKET-22',  'Gasket',                'M', 10,    'PC', '01'),
    ('000300', '000', '000010', 'VALVE-BODY', 'Valve body',            'M',  3,    'EA', '01'),
    ('000300', '000', '000020', 'SEAL-KIT',   'Seal kit',              'M',  3,    'KT', '01'),
    ('000300', '000', '000030', 'WC-ASSY',    'Assembly labour',       'L',  1,    'HR', '01'),
    ('000300', '000', '000040', 'SEAL-KIT',   'Seal kit',              'M',  1,    'KT', '01'),
    ('000099', '000', '000010', 'PART-A',     'Part A',                'M',  0.8,  'EA', '01'),
    ('000098', '000', '000010', 'VALVE-BODY', 'Valve body',            'M',  2,    'EA', '01');

INSERT INTO JOBS_IN_PROCESS_G (JOB, SUFFIX, SEQ) VALUES
    ('000200', '000', '000040'),
    ('000300', '000', '000020');

-- Status per job line as the program computes it (BOMFields.vb:78-80): 0 no PO and not in process,
-- 1 PO open and nothing shipped, 2 shipped but not fully received, 3 received / closed / in process.
INSERT INTO PO_LINES (PURCHASE_ORDER, RECORD_NO, PART, JOB, SUFFIX, SEQUENCE, SHIP_DATE_L, QTY_ORDER, QTY_RECEIVED, FLAG_RECV_CLOSE) VALUES
    ('P000001', '0001', 'PART-A',     '000123', '000', '000010', '000000',    2,    0, 'N'),  -- 1 open
    ('P000200', '0001', 'MOTOR-10',   '000200', '000', '000010', '081525',    5,    5, 'N'),  -- 3 complete
    ('P000200', '0002', 'OS-PAINT',   '000200', '000', '000050', '082025',    5,    2, 'N'),  -- 2 in process
    ('P000201', '0001', 'WASHER-M6',  '000200', '000', '000060', '000000',    8,    0, 'N'),  -- 1 open
    ('P000202', '0001', 'CASTING-21', '000200', '001', '000010', '081025',    5,    4, 'Y'),  -- 3 closed short
    ('P000300', '0001', 'VALVE-BODY', '000300', '000', '000010', '000000',    3,    0, 'N'),  -- 1 open
    ('P000400', '0001', 'BOLT-M6',    '',       '',    '',       '091025', 1000, 1000, 'N');  -- stock PO, no job
