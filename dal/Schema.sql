-- The loan database's tables that the data classes read (SQLite).
CREATE TABLE SAM_tBranch (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
-- Branches an operating branch may work on in a menu, besides its own.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT NOT NULL, MnuID TEXT NOT NULL, BrID TEXT NOT NULL);
CREATE TABLE SAM_tProduct (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL);
CREATE TABLE LON_tAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID));
-- Records waiting for authorisation (framework stand-in TTUnAuthorized).
CREATE TABLE FRW_tUnAuth (MnuID TEXT NOT NULL, KeyVal TEXT NOT NULL, OprBrID TEXT NOT NULL, UsrID TEXT);
CREATE TABLE SAM_tPDC (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, ChqNo TEXT);
-- Account creation, schedules and payouts
-- A loan account's record on the account creation screens, its approval state and its dates (ISO yyyy-MM-dd).
CREATE TABLE LON_tInstEnt (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N', ExpiryDt TEXT, OverdueDt TEXT, ClosedDt TEXT, PRIMARY KEY (BrID, PrdID, AcctID));
-- The product group (DL, CCR, LOD, JL) of each account screen.
CREATE TABLE LON_tScrGroup (ScrID TEXT PRIMARY KEY, GroupID TEXT NOT NULL);
-- A product's interest deviation: whether a rate may deviate and by how much.
CREATE TABLE LON_tPrdIntDev (PrdID TEXT PRIMARY KEY, IsIntDev TEXT NOT NULL, MinIntSpread TEXT NOT NULL, MaxIntSpread TEXT NOT NULL);
CREATE TABLE SAM_tDesignation (DgnCd TEXT PRIMARY KEY, DgnName TEXT NOT NULL);
CREATE TABLE SAM_tEmployee (BrID TEXT NOT NULL, EmpID TEXT NOT NULL, DgnCd TEXT NOT NULL, PRIMARY KEY (BrID, EmpID));
CREATE TABLE LON_tSectorType (SectorCode TEXT PRIMARY KEY, SectorName TEXT NOT NULL, HighLevel TEXT);
CREATE TABLE SAM_tCustomer (BrID TEXT NOT NULL, CusID TEXT NOT NULL, PRIMARY KEY (BrID, CusID));
CREATE TABLE LON_tLnApplnReg (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, LANo TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, LANo));
-- Repayment schedule revisions and special settlements of a loan account.
CREATE TABLE LON_tAcctSchDetl (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, RevID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (BrID, PrdID, AcctID, RevID));
CREATE TABLE LON_tAcctSplSett (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (BrID, PrdID, AcctID));
-- Payouts of a loan account, the payout types each loan account allows, and the bank's own accounts a payout may credit.
CREATE TABLE SAM_tAcctPayOuts (PayOutID TEXT PRIMARY KEY, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N');
CREATE TABLE LON_tAcctPayOutType (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, PayOutType TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID, PayOutType));
CREATE TABLE SAM_tAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, AcctName TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID));
