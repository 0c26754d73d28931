-- The test database's rows: branches 001-003 (001 holds a right over 002 for menu M01 only),
-- products P01, P02 and the payout product PAY, accounts (0000008 under P08, a product not in
-- the product master), a guarantee, instrument types, an AMC and two proposals (PR2 closed).
INSERT INTO SAM_tBrMst VALUES ('001', 'Main'), ('002', 'City'), ('003', 'Rural');
INSERT INTO SAM_tOprBrRights VALUES ('001', 'M01', '002');
INSERT INTO SAM_tPrdMst VALUES ('P01', 'Medical Aid', 0), ('P02', 'Education Loan', 0), ('PAY', 'Payout', 1);
INSERT INTO SAM_tPrdGLHead VALUES ('P01', 'GL100'), ('P02', 'GL200');
INSERT INTO CUS_tCusMst VALUES ('C001', 'A Customer');
INSERT INTO INT_tAcctMst VALUES ('001', 'P01', '0000001', 'GL100', 'C001', '2026-01-01'), ('002', 'P01', '0000002', 'GL100', 'C001', '2026-01-01'),
    ('001', 'P08', '0000008', 'GL100', 'C001', '2026-01-01');
INSERT INTO INT_tBnkGuarntReg VALUES ('001', 'P01', 'BG001', 'C001', 50000, '2027-12-31');
INSERT INTO SAM_tInstrType VALUES ('CHQ', 'Cheque'), ('DD', 'Demand Draft');
INSERT INTO TDS_tVendorMst VALUES ('V1', 'A Vendor', 'CHQ');
INSERT INTO CUS_tAMCForProduct VALUES ('P01', '2026-01-01', '2026-12-31');
INSERT INTO LON_tPayoutProposal VALUES ('001', 'PAY', 'PR1', 'O'), ('001', 'PAY', 'PR2', 'C');
