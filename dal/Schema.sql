-- The loan database's tables that the data classes read (SQLite).
CREATE TABLE SAM_tBranch (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
-- Branches an operating branch may work on in a menu, besides its own.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT NOT NULL, MnuID TEXT NOT NULL, BrID TEXT NOT NULL);
CREATE TABLE SAM_tProduct (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL);
CREATE TABLE LON_tAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID));
-- Records waiting for authorisation (framework stand-in TTUnAuthorized).
CREATE TABLE FRW_tUnAuth (MnuID TEXT NOT NULL, KeyVal TEXT NOT NULL, OprBrID TEXT NOT NULL, UsrID TEXT);
CREATE TABLE SAM_tPDC (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, ChqNo TEXT);
