-- The loan database's tables that the data classes read (SQLite).
CREATE TABLE SAM_tBranch (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
-- Branches an operating branch may work on in a menu, besides its own.
CREATE TABLE SAM_tBrAccess (OprBrID TEXT NOT NULL, MnuID TEXT NOT NULL, BrID TEXT NOT NULL);
CREATE TABLE SAM_tProduct (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL);
CREATE TABLE LON_tAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID));
-- Records waiting for authorisation (framework stand-in TTUnAuthorized).
CREATE TABLE FRW_tUnAuth (MnuID TEXT NOT NULL, KeyVal TEXT NOT NULL, OprBrID TEXT NOT NULL, UsrID TEXT);
CREATE TABLE SAM_tPDC (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, ChqNo TEXT);
-- Letters of credit, mortgage, SARFAESI and suits
-- Letters of credit saved against a loan account, and whether each is approved (Y/N).
CREATE TABLE LON_tLCCreation (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (BrID, PrdID, AcctID));
-- The group of each entry screen (DL, CCR, LOD, JL), which selects its rules.
CREATE TABLE LON_tScrGroup (ScrID TEXT PRIMARY KEY, GroupID TEXT NOT NULL);
-- Products that allow an interest deviation (IsIntDev Y/N) and its spread limits.
CREATE TABLE LON_tPrdIntDev (PrdID TEXT PRIMARY KEY, IsIntDev TEXT NOT NULL, MinIntSpread REAL, MaxIntSpread REAL);
-- Applications, appraisal and documents
-- In-principal / risk assessment records; other banks and their branches.
CREATE TABLE BRS_tInstEnt (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, OBnkID TEXT, OBrID TEXT, PRIMARY KEY (BrID, PrdID, AcctID));
CREATE TABLE SAM_tOBnk (OBnkID TEXT PRIMARY KEY, OBnkName TEXT NOT NULL);
CREATE TABLE SAM_tOBBranches (OBnkID TEXT NOT NULL, OBrID TEXT NOT NULL, OBrName TEXT NOT NULL, PRIMARY KEY (OBnkID, OBrID));
-- Customer master; BrID is the customer's home branch.
CREATE TABLE SAM_tCustomer (CusID TEXT PRIMARY KEY, CusName TEXT, BrID TEXT);
-- Loan application register and the officers who may sanction.
CREATE TABLE LON_tLnApplnReg (LANo TEXT PRIMARY KEY, CusID TEXT, BrID TEXT, PrdID TEXT, SanctionBy TEXT);
CREATE TABLE LON_tSanctAuth (EmpID TEXT PRIMARY KEY, EmpName TEXT);
-- A customer's defaulted loan accounts.
CREATE TABLE LON_tDefaultersList (CusID TEXT NOT NULL, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL);
-- Document types and sector types; HighLevel is the parent's code.
CREATE TABLE LON_tDocumentType (DocCode TEXT PRIMARY KEY, DocName TEXT NOT NULL, HighLevel TEXT);
CREATE TABLE LON_tSectorType (SectorCode TEXT PRIMARY KEY, SectorName TEXT NOT NULL, HighLevel TEXT);
-- Collateral, guarantees, securities and assets
-- Collateral of loan accounts (collateral screen) and the masters of its grid's codes.
CREATE TABLE LON_tCollatDetl (Coll_ID TEXT PRIMARY KEY, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, SecCode TEXT);
CREATE TABLE LON_tVehType (VehicleType TEXT PRIMARY KEY, VehDescr TEXT);
CREATE TABLE LON_tArticle (ArticleCode TEXT PRIMARY KEY, ArticleDescr TEXT);
-- Guarantors and their links to loan accounts.
CREATE TABLE LON_tGuarDetl (GuarID TEXT PRIMARY KEY, GuarName TEXT);
CREATE TABLE LON_tGuarAcctLink (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, GuarID TEXT NOT NULL);
-- Security master (TopLevel: the security it comes under) and valuations of accounts' securities.
CREATE TABLE LON_tSecMaster (SecCode TEXT PRIMARY KEY, SecName TEXT NOT NULL, TopLevel TEXT);
CREATE TABLE LON_tSecValuation (ValuationID TEXT PRIMARY KEY, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL);
-- Asset classes with the range of each, and insurance heads (TopLvl: the head it comes under).
CREATE TABLE LON_tAssetClass (AssetCode TEXT PRIMARY KEY, AssetDesc TEXT NOT NULL, LowBound REAL NOT NULL, UpperBound REAL NOT NULL);
CREATE TABLE LON_tInsHead (InsCode TEXT PRIMARY KEY, InsCatg TEXT NOT NULL, TopLvl TEXT);
-- Demands, charges, rates and account status
CREATE TABLE LON_tDemandHdr (DemandHdrID TEXT NOT NULL, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, BusnDt TEXT);
-- The charges each product levies.
CREATE TABLE LON_tPrdCharge (PrdID TEXT NOT NULL, ChargeId TEXT NOT NULL);
CREATE TABLE SAM_tChargeEntity (ChargeId TEXT PRIMARY KEY, ChargeName TEXT NOT NULL);
CREATE TABLE SAM_tSplRateMst (SplRateID TEXT PRIMARY KEY, SplRateName TEXT NOT NULL, HighLevel TEXT);
CREATE TABLE SAM_tInterestMaster (CODE TEXT PRIMARY KEY, DESCR TEXT NOT NULL, SEQORDER TEXT);
-- NACH mandates registered for the loan accounts of a branch, and the mandate status records.
CREATE TABLE LON_tNachMandateReg (BrID TEXT NOT NULL, AcctID TEXT NOT NULL, Uniqueid TEXT NOT NULL);
CREATE TABLE Lon_tNachmandate (BrID TEXT NOT NULL, PrdID TEXT, AcctID TEXT, Uniqueid TEXT);
CREATE TABLE SAM_tAdvDetl (BrID TEXT NOT NULL, AdvID TEXT NOT NULL, AdvName TEXT);
-- Account creation, schedules and payouts
-- A loan account's record on the account creation screens, its approval state and its dates (ISO yyyy-MM-dd).
CREATE TABLE LON_tInstEnt (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N', ExpiryDt TEXT, OverdueDt TEXT, ClosedDt TEXT, OpeningDt TEXT, PRIMARY KEY (BrID, PrdID, AcctID));
CREATE TABLE SAM_tDesignation (DgnCd TEXT PRIMARY KEY, DgnName TEXT);
CREATE TABLE SAM_tEmployee (BrID TEXT NOT NULL, EmpID TEXT NOT NULL, DgnCd TEXT NOT NULL, PRIMARY KEY (BrID, EmpID));
-- Repayment schedule revisions and special settlements of a loan account.
CREATE TABLE LON_tAcctSchDetl (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, RevID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (BrID, PrdID, AcctID, RevID));
CREATE TABLE LON_tAcctSplSett (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N', PRIMARY KEY (BrID, PrdID, AcctID));
-- Payouts of a loan account, the payout types each loan account allows, and the bank's own accounts a payout may credit.
CREATE TABLE SAM_tAcctPayOuts (PayOutID TEXT PRIMARY KEY, BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, IsApproved TEXT NOT NULL DEFAULT 'N');
CREATE TABLE LON_tAcctPayOutType (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, PayOutType TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID, PayOutType));
CREATE TABLE SAM_tAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, AcctName TEXT NOT NULL, PRIMARY KEY (BrID, PrdID, AcctID));
-- Repayments, cheques, receipts and other loan functions
-- Jewel loan market rates: the rate of each jewel type of a product from its effective date.
CREATE TABLE LON_tJwlMktRt (PrdID TEXT NOT NULL, JwlType TEXT NOT NULL, EffDt TEXT NOT NULL, MktRt TEXT NOT NULL, PRIMARY KEY (PrdID, JwlType, EffDt));
-- Limit-cancellation (ERT) records, one per account.
CREATE TABLE SAM_tERT (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL);
CREATE TABLE Lon_tprdchange (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL);
-- Receipt number modification records.
CREATE TABLE DEP_tDupCertDetl (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL);
