-- The WELNONO database (SQLite). clsWELNONO.FnCreateSchema applies this file; tables that exist are kept.
-- Dates are stored as yyyy-MM-dd text.

-- Branches, and the branches an operator's branch may work on for a menu (FnIsValidBrId).
CREATE TABLE IF NOT EXISTS SAM_tBrMst (BrID TEXT PRIMARY KEY, BrName TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS SAM_tOprBrRights (OprBrID TEXT NOT NULL, MnuID TEXT NOT NULL, BrID TEXT NOT NULL REFERENCES SAM_tBrMst (BrID),
    PRIMARY KEY (OprBrID, MnuID, BrID));

-- Products (PayoutPrd 1: a payout product) and the GL heads each may post to.
CREATE TABLE IF NOT EXISTS SAM_tPrdMst (PrdID TEXT PRIMARY KEY, PrdName TEXT NOT NULL, PayoutPrd INTEGER NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS SAM_tPrdGLHead (PrdID TEXT NOT NULL REFERENCES SAM_tPrdMst (PrdID), GLHeadId TEXT NOT NULL, PRIMARY KEY (PrdID, GLHeadId));

CREATE TABLE IF NOT EXISTS CUS_tCusMst (CusID TEXT PRIMARY KEY, CusName TEXT NOT NULL);

-- Internal accounts.
CREATE TABLE IF NOT EXISTS INT_tAcctMst (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, GLHeadId TEXT, CusID TEXT, AcctOpenDt TEXT,
    PRIMARY KEY (BrID, PrdID, AcctID));

-- Bank guarantee register.
CREATE TABLE IF NOT EXISTS INT_tBnkGuarntReg (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, AcctID TEXT NOT NULL, CusID TEXT, GuarntAmt NUMERIC, ExpiryDt TEXT,
    PRIMARY KEY (BrID, PrdID, AcctID));

-- Instrument types, and the vendors that use them.
CREATE TABLE IF NOT EXISTS SAM_tInstrType (Code TEXT PRIMARY KEY, Descr TEXT NOT NULL);
CREATE TABLE IF NOT EXISTS TDS_tVendorMst (VendorID TEXT PRIMARY KEY, VendorName TEXT NOT NULL, InstrType TEXT REFERENCES SAM_tInstrType (Code));

-- Annual maintenance contracts per product, with their periods.
CREATE TABLE IF NOT EXISTS CUS_tAMCForProduct (ProductCode TEXT NOT NULL, AMCStartDate TEXT NOT NULL, AMCEndDate TEXT NOT NULL);

-- Payout proposals (Status C: closed).
CREATE TABLE IF NOT EXISTS LON_tPayoutProposal (BrID TEXT NOT NULL, PrdID TEXT NOT NULL, ProposalNo TEXT NOT NULL, Status TEXT NOT NULL DEFAULT 'O',
    PRIMARY KEY (BrID, PrdID, ProposalNo));
