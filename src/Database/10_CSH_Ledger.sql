-- The instrument ledger: one row per posted line (ITEMDET) of a group; InsGrpID is numbered per
-- operating branch (BrID) and business date. AcctID/AcctBrID/PrdID is the account the line moves
-- (the customer's, or the till on HM6/HM7), TxnAcctNo/TxnBrID/TxnPrdID its counter account (the
-- till, or the vault); DrCr "C" adds to AcctID, "D" takes from it. Approve "Y" final (balances
-- moved), "N" waiting for a checker; Reject "Y" rejected. History keeps the final groups.
CREATE TABLE CSH_tInstLdgrHdr (PKID INTEGER PRIMARY KEY AUTOINCREMENT, BrID TEXT, BusnDt TEXT, InsGrpID INTEGER,
  SlNo INTEGER, MnuID TEXT, OprID TEXT, AcctBrID TEXT, PrdID TEXT, AcctID TEXT, TxnBrID TEXT, TxnPrdID TEXT,
  TxnAcctNo TEXT, CyID TEXT, TxnAmount REAL, DrCr TEXT, GLHeadName TEXT, SetGLHeadID TEXT, Narration TEXT,
  CshrID TEXT, InsType TEXT, Approve TEXT, Reject TEXT DEFAULT 'N', Status TEXT, CrtdBy TEXT,
  CrtdDt TEXT, LstModBy TEXT, LstModDt TEXT, LstApprvdBy TEXT, LstApprvdDt TEXT);
CREATE TABLE CSH_tInstLdgrHis AS SELECT * FROM CSH_tInstLdgrHdr WHERE 0;
CREATE TABLE CSH_tCashierDetls (BrID TEXT, BusnsDt TEXT, CshrID TEXT, CyID TEXT, AcctID TEXT, Amount REAL,
  Status TEXT, CrtdBy TEXT, CrtdDt TEXT);
