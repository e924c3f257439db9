-- The branch vault's status per business date: Status "O" open, "C" closed.
CREATE TABLE CSH_tVaultDetls (PKID INTEGER PRIMARY KEY AUTOINCREMENT, BrID TEXT, BusnsDt TEXT, Status TEXT,
  Approve TEXT, Reject TEXT, SendToEdit TEXT, CrtdBy TEXT, CrtdDt TEXT, LstModBy TEXT, LstModDt TEXT,
  LstApprvdBy TEXT, LstApprvdDt TEXT);
