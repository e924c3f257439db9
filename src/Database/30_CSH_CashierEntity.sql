-- The cashier master: the cashiers of a branch and their till accounts (Approve "Y" once approved).
CREATE TABLE CSH_tCashierEntity (BrID TEXT, CashierID TEXT, CyID TEXT, PrdID TEXT, AcctID TEXT, Approve TEXT,
  Status TEXT, SendToEdit TEXT, CrtdBy TEXT, CrtdDt TEXT, LstModBy TEXT, LstModDt TEXT, LstApprvdBy TEXT,
  LstApprvdDt TEXT, PRIMARY KEY (BrID, CashierID, CyID));
-- Every version of a cashier record as it was written (history, read by its PKID).
CREATE TABLE CSH_tCashierEntityHis (PKID INTEGER PRIMARY KEY AUTOINCREMENT, BrID TEXT, CashierID TEXT, CyID TEXT,
  PrdID TEXT, AcctID TEXT, Approve TEXT, SendToEdit TEXT, CrtdBy TEXT, CrtdDt TEXT, LstModBy TEXT, LstModDt TEXT,
  LstApprvdBy TEXT, LstApprvdDt TEXT);
-- A cashier's till balance by business date, made when a checker approves the cashier.
CREATE TABLE CSH_tCashierBaln (BrID TEXT, PrdID TEXT, AcctID TEXT, BusnDt TEXT, Baln REAL DEFAULT 0, CrtdBy TEXT,
  PRIMARY KEY (BrID, PrdID, AcctID, BusnDt));
