-- The maker-checker queue of instrument-ledger groups (TTUnAuthorized): Status "U" waiting, "A"
-- approved, "D" deleted, "M" modified, "R" rejected; and the lists of the ledger screens.
CREATE TABLE FRW_tUnAuthTxn (PKID INTEGER PRIMARY KEY AUTOINCREMENT, ScrID TEXT, OprtnID TEXT, BrID TEXT,
  InsGrpID TEXT, BusnDt TEXT, TxnSrc TEXT, CrtdBy TEXT, CrtdDt TEXT, Status TEXT NOT NULL DEFAULT 'U',
  ApprvdBy TEXT, ApprvdDt TEXT);
INSERT INTO FRW_tListItem (Purpose, SqlText) VALUES
  ('BSOPR', 'SELECT OprID, OprName FROM SAM_tOprtn WHERE MnuID = @p0 AND @p1 = @p1 ORDER BY OprID'),
  ('CSHID', 'SELECT CashierID FROM CSH_tCashierEntity WHERE BrID = @p0 AND Approve = ''Y'' ORDER BY CashierID');
