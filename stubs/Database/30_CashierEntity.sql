-- The cashier master's menu (HM1, no checker unless ChkrReq is set to 'Y') and the lists its screen asks for.
INSERT INTO FRW_tApprvMnu (MnuID, ChkrReq) VALUES ('HM1', 'N');
INSERT INTO FRW_tListItem (Purpose, SqlText) VALUES
  ('CSHTillAcct', 'SELECT BrID, PrdID, AcctID, AcctName FROM SAM_tAcct WHERE PrdID = ''CSH01'' AND Status = ''A'''),
  ('CSHCashier', 'SELECT BrID, CashierID, CyID, PrdID, AcctID FROM CSH_tCashierEntity WHERE Approve = ''Y'''),
  ('CSHCashierHis', 'SELECT PKID, BrID, CashierID, CyID, AcctID, LstModBy, LstApprvdBy FROM CSH_tCashierEntityHis'),
  ('CSHCashierUnAuth', 'SELECT PKID, KeyVal, CrtdBy, CrtdDt FROM FRW_tUnAuth WHERE MnuID = ''HM1'' AND Status = ''U''');
