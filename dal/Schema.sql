-- The loan database's tables that the data classes read (SQLite).
CREATE TABLE SAM_tBranch (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
-- Branches an operating branch may work on in a menu, besides its own.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT NOT NULL, MnuID TEXT NOT NULL, BrID TEXT NOT NULL);
CREATE TABLE SAM_tProduct (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL);
CREATE TABLE LON_tAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID));
-- Records waiting for authorisation (framework stand-in TTUnAuthorized).
CREATE TABLE FRW_tUnAuth (MnuID TEXT NOT NULL, KeyVal TEXT NOT NULL, OprBrID TEXT NOT NULL, UsrID TEXT);
CREATE TABLE SAM_tPDC (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, ChqNo TEXT);
-- Demands, charges, rates and account status
CREATE TABLE LON_tDemandHdr (DemandHdrID TEXT NOT NULL, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, BusnDt TEXT);
-- The charges each product levies.
CREATE TABLE LON_tPrdCharge (PrdID TEXT NOT NULL, ChargeId TEXT NOT NULL);
-- The account entry record; the account creation screens may define it too.
CREATE TABLE IF NOT EXISTS LON_tInstEnt (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, OpeningDt TEXT);
CREATE TABLE SAM_tChargeEntity (ChargeId TEXT PRIMARY KEY, ChargeName TEXT NOT NULL);
CREATE TABLE SAM_tSplRateMst (SplRateID TEXT PRIMARY KEY, SplRateName TEXT NOT NULL, HighLevel TEXT);
CREATE TABLE SAM_tInterestMaster (CODE TEXT PRIMARY KEY, DESCR TEXT NOT NULL, SEQORDER TEXT);
-- NACH mandates registered for the loan accounts of a branch, and the mandate status records.
CREATE TABLE LON_tNachMandateReg (BrID TEXT NOT NULL, AcctID TEXT NOT NULL, Uniqueid TEXT NOT NULL);
CREATE TABLE Lon_tNachmandate (BrID TEXT NOT NULL, PrdID TEXT, AcctID TEXT, Uniqueid TEXT);
CREATE TABLE SAM_tAdvDetl (BrID TEXT NOT NULL, AdvID TEXT NOT NULL, AdvName TEXT);
