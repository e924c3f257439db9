-- Reference data of the bank's other modules that the stand-ins and the module's DAL read:
-- branches, currencies, users, products, accounts, the general (vault) account, operations.
CREATE TABLE GEN_tBranch (BrID TEXT PRIMARY KEY, BrName TEXT, CyID TEXT);
CREATE TABLE GEN_tCurrency (CyID TEXT PRIMARY KEY, CyName TEXT);
CREATE TABLE SAM_tUser (UsrID TEXT PRIMARY KEY, UsrName TEXT, Password TEXT, BrID TEXT, IsSupervisor TEXT);
CREATE TABLE SAM_tProduct (PrdID TEXT PRIMARY KEY, PrdName TEXT, PrdType TEXT);
CREATE TABLE SAM_tAcct (BrID TEXT, PrdID TEXT, AcctID TEXT, AcctName TEXT, CusID TEXT, CyID TEXT,
  Status TEXT, Balance REAL DEFAULT 0, PRIMARY KEY (BrID, PrdID, AcctID));
CREATE TABLE SAM_tGenAcct (AcType TEXT PRIMARY KEY, BrID TEXT, PrdID TEXT, AcctID TEXT);
CREATE TABLE SAM_tOprtn (OprID TEXT PRIMARY KEY, MnuID TEXT, OprName TEXT, OprtnType TEXT, PrdID TEXT,
  DrCr TEXT, IsApprop TEXT DEFAULT 'N', SetlmntID TEXT, IsDenmReq TEXT DEFAULT 'N', IsCshEx TEXT DEFAULT 'N',
  EntryAllowed TEXT DEFAULT 'Y');
INSERT INTO GEN_tBranch VALUES ('001', 'Main Branch', 'INR'), ('002', 'City Branch', 'INR');
INSERT INTO GEN_tCurrency VALUES ('INR', 'Indian Rupee');
INSERT INTO SAM_tUser VALUES ('U01', 'Cashier One', 'pw01', '001', 'N'), ('U02', 'Checker Two', 'pw02', '001', 'Y'),
  ('U03', 'Cashier Three', 'pw03', '001', 'N'), ('SUP', 'Branch Supervisor', 'sup123', '001', 'Y');
INSERT INTO SAM_tProduct VALUES ('SB01', 'Savings', 'SB'), ('RD01', 'Recurring Deposit', 'RD'),
  ('LN01', 'Loan', 'LN'), ('CSH01', 'Cashier Till', 'CSH'), ('VLT01', 'Branch Vault', 'VLT');
INSERT INTO SAM_tAcct VALUES
  ('001', 'SB01', 'SB0001', 'Asha Rao', 'CUS01', 'INR', 'A', 10000),
  ('001', 'SB01', 'SB0002', 'Ravi Kumar', 'CUS02', 'INR', 'A', 3000),
  ('001', 'SB01', 'SB0003', 'Meena Das', 'CUS03', 'INR', 'C', 0),
  ('001', 'LN01', 'LN0001', 'Asha Rao', 'CUS01', 'INR', 'A', -50000),
  ('001', 'RD01', 'RD0001', 'Ravi Kumar', 'CUS02', 'INR', 'A', 6000),
  ('002', 'SB01', 'SB2001', 'Kiran Shah', 'CUS04', 'INR', 'A', 8000),
  ('001', 'CSH01', 'TILL01', 'Till of U01', NULL, 'INR', 'A', 0),
  ('001', 'CSH01', 'TILL02', 'Till of U02', NULL, 'INR', 'A', 0),
  ('001', 'CSH01', 'TILL03', 'Till of U03', NULL, 'INR', 'A', 0),
  ('001', 'VLT01', 'VLT001', 'Vault of Main Branch', NULL, 'INR', 'A', 500000);
INSERT INTO SAM_tGenAcct VALUES ('VLT', '001', 'VLT01', 'VLT001');
INSERT INTO SAM_tOprtn (OprID, MnuID, OprName, OprtnType, PrdID, DrCr, IsApprop, SetlmntID, IsDenmReq) VALUES
  ('1', '', 'Cash denominations', 'CASH', '', '', 'N', NULL, 'Y');
