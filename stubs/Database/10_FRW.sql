-- Tables of the framework stand-ins: the maker-checker rule and queue (TTUnAuthorized), the lists
-- by purpose (clsWELNONO), drafts (DAL_Draft) and the denomination register (clsDenomination).
CREATE TABLE FRW_tApprvMnu (MnuID TEXT PRIMARY KEY, ChkrReq TEXT NOT NULL DEFAULT 'N');
CREATE TABLE FRW_tUnAuth (PKID INTEGER PRIMARY KEY AUTOINCREMENT, MnuID TEXT, KeyVal TEXT, BrID TEXT,
  Remarks TEXT, ScrXml TEXT, CrtdBy TEXT, CrtdDt TEXT, Status TEXT NOT NULL DEFAULT 'U');
CREATE TABLE FRW_tListItem (Purpose TEXT PRIMARY KEY, SqlText TEXT);
CREATE TABLE FRW_tDraft (PKID INTEGER PRIMARY KEY AUTOINCREMENT, MnuID TEXT, KeyVal TEXT, BrID TEXT,
  Remarks TEXT, ScrXml TEXT, CrtdBy TEXT, CrtdDt TEXT);
CREATE TABLE FRW_tDenomDetl (DenType TEXT, ID TEXT, BrID TEXT, BusnsDt TEXT, CyID TEXT, DenAmt REAL,
  RecdCnt INTEGER DEFAULT 0, RecdAmt REAL DEFAULT 0, IssdCnt INTEGER DEFAULT 0, IssdAmt REAL DEFAULT 0,
  TxnAmount REAL DEFAULT 0, CrtdBy TEXT, CrtdDt TEXT);
INSERT INTO FRW_tApprvMnu (MnuID, ChkrReq) VALUES ('HM4', 'N'), ('HM5', 'N'), ('HM4_ABB', 'N'), ('HM5_ABB', 'N'),
  ('HM6', 'N'), ('HM7', 'N');
