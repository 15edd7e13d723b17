-- The loan database's tables that the data classes read (SQLite).
CREATE TABLE SAM_tBranch (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
-- Branches an operating branch may work on in a menu, besides its own.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT NOT NULL, MnuID TEXT NOT NULL, BrID TEXT NOT NULL);
CREATE TABLE SAM_tProduct (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL);
CREATE TABLE LON_tAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID));
-- Records waiting for authorisation (framework stand-in TTUnAuthorized).
CREATE TABLE FRW_tUnAuth (MnuID TEXT NOT NULL, KeyVal TEXT NOT NULL, OprBrID TEXT NOT NULL, UsrID TEXT);
CREATE TABLE SAM_tPDC (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, ChqNo TEXT);
-- Collateral, guarantees, securities and assets
-- Collateral of loan accounts (collateral screen) and the masters of its grid's codes.
CREATE TABLE LON_tCollatDetl (Coll_ID TEXT PRIMARY KEY, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, SecCode TEXT);
CREATE TABLE LON_tVehType (VehicleType TEXT PRIMARY KEY, VehDescr TEXT);
CREATE TABLE LON_tArticle (ArticleCode TEXT PRIMARY KEY, ArticleDescr TEXT);
-- Masters that other screens keep too (advocates, customers): created here only when missing.
CREATE TABLE IF NOT EXISTS SAM_tAdvDetl (BrID TEXT NOT NULL, AdvID TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS SAM_tCustomer (CusID TEXT PRIMARY KEY, CusName TEXT);
-- Guarantors and their links to loan accounts.
CREATE TABLE LON_tGuarDetl (GuarID TEXT PRIMARY KEY, GuarName TEXT);
CREATE TABLE LON_tGuarAcctLink (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, GuarID TEXT NOT NULL);
-- Security master (TopLevel: the security it comes under) and valuations of accounts' securities.
CREATE TABLE LON_tSecMaster (SecCode TEXT PRIMARY KEY, SecName TEXT NOT NULL, TopLevel TEXT);
CREATE TABLE LON_tSecValuation (ValuationID TEXT PRIMARY KEY, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL);
-- Asset classes with the range of each, and insurance heads (TopLvl: the head it comes under).
CREATE TABLE LON_tAssetClass (AssetCode TEXT PRIMARY KEY, AssetDesc TEXT NOT NULL, LowBound REAL NOT NULL, UpperBound REAL NOT NULL);
CREATE TABLE LON_tInsHead (InsCode TEXT PRIMARY KEY, InsCatg TEXT NOT NULL, TopLvl TEXT);
