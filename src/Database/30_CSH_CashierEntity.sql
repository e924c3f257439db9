-- The cashier master: the cashiers of a branch and their till accounts (Approve "Y" once approved).
CREATE TABLE CSH_tCashierEntity (BrID TEXT, CashierID TEXT, CyID TEXT, PrdID TEXT, AcctID TEXT, Approve TEXT,
  Status TEXT, SendToEdit TEXT, CrtdBy TEXT, CrtdDt TEXT, LstModBy TEXT, LstModDt TEXT, LstApprvdBy TEXT,
  LstApprvdDt TEXT, PRIMARY KEY (BrID, CashierID, CyID));
