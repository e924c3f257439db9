-- Reference data of the other modules that the instrument-ledger screens (OM_CSHInstLdgr, _can)
-- read: the operations of each menu (type, product, appropriation, settlement, GL heads), the dues
-- of accounts by option (clsDALAppropriation), charges (clsWELNONO, clsDmdChrgCalc), recurring-deposit
-- instalments (penalty) and the excess-interest reversal set-up (modSAM).
INSERT INTO SAM_tOprtn (OprID, MnuID, OprName, OprtnType, PrdID, DrCr, IsApprop, SetlmntID, IsDenmReq, IsCshEx, EntryAllowed) VALUES
  ('11', 'HM4', 'Cash deposit', 'RECEIPTS', 'SB01', 'C', 'N', 'TCSH', 'Y', 'N', 'Y'),
  ('12', 'HM4', 'Loan repayment', 'RECEIPTS', 'LN01', 'C', 'Y', 'TCSH', 'Y', 'N', 'Y'),
  ('13', 'HM4', 'RD instalment', 'RECEIPTS', 'RD01', 'C', 'Y', 'TCSH', 'Y', 'N', 'Y'),
  ('14', 'HM5', 'Cash withdrawal', 'PAYMENTS', 'SB01', 'D', 'N', 'TCSH', 'Y', 'N', 'Y'),
  ('15', 'HM5', 'Account closure', 'CLOSURE', 'SB01', 'D', 'Y', 'TCSH', 'Y', 'N', 'Y'),
  ('21', 'HM4_ABB', 'Cash deposit, other branch', 'RECEIPTS', 'SB01', 'C', 'N', 'TCSH', 'Y', 'N', 'Y'),
  ('24', 'HM5_ABB', 'Cash withdrawal, other branch', 'PAYMENTS', 'SB01', 'D', 'N', 'TCSH', 'Y', 'N', 'Y'),
  ('31', 'HM6', 'Cash opening', 'OPENING', 'VLT01', 'D', 'N', 'TCSH', 'Y', 'N', 'Y'),
  ('32', 'HM7', 'Cash closing', 'CLOSING', 'VLT01', 'C', 'N', 'TCSH', 'Y', 'N', 'Y');
-- The GL heads (options) of each operation: one ITEMDET column each; MainHead "Y" takes the amount.
CREATE TABLE SAM_tOprtnOptn (OprID TEXT, SlNo INTEGER, GLHeadName TEXT, GLHead TEXT, MainHead TEXT DEFAULT 'N',
  PRIMARY KEY (OprID, GLHeadName));
INSERT INTO SAM_tOprtnOptn VALUES
  ('11', 1, 'Principal', '2101', 'Y'), ('12', 1, 'Principal', '1301', 'Y'), ('12', 2, 'Interest', '4101', 'N'),
  ('12', 3, 'Charges', '4201', 'N'), ('13', 1, 'Instalment', '2201', 'Y'), ('13', 2, 'Penalty', '4301', 'N'),
  ('14', 1, 'Principal', '2101', 'Y'), ('15', 1, 'Principal', '2101', 'Y'), ('15', 2, 'IntPaid', '5101', 'N'),
  ('21', 1, 'Principal', '2101', 'Y'), ('24', 1, 'Principal', '2101', 'Y'), ('31', 1, 'Principal', '1001', 'Y'),
  ('32', 1, 'Principal', '1001', 'Y');
-- Dues of an account by option type (1 principal/instalment, 3 interest, 5 charges, 8 penalty);
-- a negative OverDueAmt is an excess paid to the customer.
CREATE TABLE APP_tDues (BrID TEXT, PrdID TEXT, AcctID TEXT, OptnTypeID TEXT, GLHeadName TEXT, OverDueAmt REAL DEFAULT 0,
  PendAmt REAL DEFAULT 0, CurrDueAmt REAL DEFAULT 0, CurrPendingAmt REAL DEFAULT 0, PrevDueAmt REAL DEFAULT 0,
  PrevPendingAmt REAL DEFAULT 0, MainHead TEXT DEFAULT 'N', PRIMARY KEY (BrID, PrdID, AcctID, OptnTypeID));
INSERT INTO APP_tDues VALUES
  ('001', 'LN01', 'LN0001', '1', 'Principal', 2000, 2000, 1000, 1000, 1000, 1000, 'Y'),
  ('001', 'LN01', 'LN0001', '3', 'Interest', 450, 450, 225, 225, 225, 225, 'N'),
  ('001', 'LN01', 'LN0001', '5', 'Charges', 0, 0, 0, 0, 0, 0, 'N'),
  ('001', 'RD01', 'RD0001', '1', 'Instalment', 2000, 2000, 1000, 1000, 1000, 1000, 'Y'),
  ('001', 'RD01', 'RD0001', '8', 'Penalty', 0, 0, 0, 0, 0, 0, 'N'),
  ('001', 'SB01', 'SB0002', '1', 'Principal', 0, 0, 0, 0, 0, 0, 'N'),
  ('001', 'SB01', 'SB0002', '3', 'IntPaid', -125.5, 0, 0, 0, 0, 0, 'Y');
-- Charges of an account running since FrmDt on an amount, and the product's rate per charge
-- (percent a year, or a flat amount where CalcType is 'F'), credited to an option type.
CREATE TABLE SAM_tAcctChrg (BrID TEXT, PrdID TEXT, AcctID TEXT, SetlmntID TEXT, PrdChrgID TEXT, Amt REAL, FrmDt TEXT);
CREATE TABLE SAM_tPrdChrg (PrdID TEXT, PrdChrgID TEXT, ChrgName TEXT, CalcType TEXT, Rate REAL, OptnTypeID TEXT,
  PRIMARY KEY (PrdID, PrdChrgID));
INSERT INTO SAM_tAcctChrg VALUES ('001', 'LN01', 'LN0001', 'TCSH', 'PNL', 2000, '2026-09-16');
INSERT INTO SAM_tPrdChrg VALUES ('LN01', 'PNL', 'Penal interest on overdue', 'P', 24, '5');
-- Instalments of recurring deposits; an unpaid instalment past its due date bears PenalPct percent.
CREATE TABLE DEP_tRDInst (BrID TEXT, PrdID TEXT, AcctID TEXT, InstNo INTEGER, DueDt TEXT, InstAmt REAL, PaidAmt REAL DEFAULT 0,
  PenalPct REAL DEFAULT 0, PRIMARY KEY (BrID, PrdID, AcctID, InstNo));
INSERT INTO DEP_tRDInst VALUES
  ('001', 'RD01', 'RD0001', 1, '2026-10-10', 1000, 1000, 2), ('001', 'RD01', 'RD0001', 2, '2026-11-10', 1000, 0, 2),
  ('001', 'RD01', 'RD0001', 3, '2026-12-10', 1000, 0, 2), ('001', 'RD01', 'RD0001', 4, '2027-01-10', 1000, 0, 2);
-- Where the excess interest of an option is reversed on a closure of a product's account.
CREATE TABLE SAM_tXsIntRev (PrdID TEXT, OptnTypeID TEXT, AOprtnID TEXT, TxnProduct TEXT, TxnACNo TEXT, SetlmntID TEXT,
  HeadName TEXT, GLHeadGrp TEXT, VchType TEXT, GLType TEXT, GLHead TEXT, AutoCr TEXT, IDHID TEXT, PRIMARY KEY (PrdID, OptnTypeID));
INSERT INTO SAM_tXsIntRev VALUES ('SB01', '3', '15', 'SB01', '5101', 'TCSH', 'Excess interest reversal', 'INT', 'JV', 'GL', '5101', 'N', '0');
