-- The instrument ledger: one header row per operation of a group (InsGrpID, numbered per branch
-- and business date), and each cashier's cash detail for the day (opened on HM6, closed on HM7).
CREATE TABLE CSH_tInstLdgrHdr (BrID TEXT, BusnDt TEXT, InsGrpID INTEGER, SlNo INTEGER, MnuID TEXT, OprID TEXT,
  PrdID TEXT, AcctID TEXT, CyID TEXT, TxnAmount REAL, CshrID TEXT, InsType TEXT, Approve TEXT, Status TEXT,
  CrtdBy TEXT, CrtdDt TEXT, LstApprvdBy TEXT, LstApprvdDt TEXT);
CREATE TABLE CSH_tCashierDetls (BrID TEXT, BusnsDt TEXT, CshrID TEXT, CyID TEXT, AcctID TEXT, Amount REAL,
  Status TEXT, CrtdBy TEXT, CrtdDt TEXT);
