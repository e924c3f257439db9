-- The branch vault's status per business date: Status "O" open, "C" closed.
CREATE TABLE CSH_tVaultDetls (PKID INTEGER PRIMARY KEY AUTOINCREMENT, BrID TEXT, BusnsDt TEXT, Status TEXT,
  Approve TEXT, Reject TEXT, SendToEdit TEXT, CrtdBy TEXT, CrtdDt TEXT, LstModBy TEXT, LstModDt TEXT,
  LstApprvdBy TEXT, LstApprvdDt TEXT);
-- Each state the vault row of a day has had (opened, updated, closed), by PKID (the screen's HDU_PK_ID).
CREATE TABLE CSH_tVaultStatHis (PKID INTEGER PRIMARY KEY AUTOINCREMENT, VaultPKID INTEGER, BrID TEXT,
  BusnsDt TEXT, Status TEXT, Approve TEXT, Reject TEXT, SendToEdit TEXT, CrtdBy TEXT, CrtdDt TEXT,
  LstModBy TEXT, LstModDt TEXT, LstApprvdBy TEXT, LstApprvdDt TEXT);
