-- A small hospital to try every job on. Sign in at outlet OU1 as NURSE1 (all rights) or NURSE2 (none);
-- OU2 has no issue counter. Patients: PT000001 admitted, uninsured (IP000001); PT000002 admitted, insured
-- with a scheme and a credit limit (IP000002); PT000003 admitted under OU2 (IP000003); PT000004
-- discharged; PT000005 admitted with a discount limit (IP000005). A patient number can be typed in
-- short: 1 for PT000001.
INSERT INTO tax VALUES ('T0', 'Nil', 0, 0), ('G5', 'GST 5%', 5, 0), ('G12', 'GST 12% + cess 1%', 12, 1), ('G18', 'GST 18%', 18, 0);
INSERT INTO hospital VALUES ('H01', 2, 'Y', 'Y', 'T0', 'Y', 'Y', 'N');
INSERT INTO outlet VALUES ('OU1', 'Ward Pharmacy', 1, true), ('OU2', 'Theatre Pharmacy', 0, false);
INSERT INTO issue_counter VALUES ('OU1', 'PC1', 'IS', 0);
INSERT INTO user_menu VALUES ('H01', 'NURSE1', 'NS', 'ISSUETOPATLOGINCHK'), ('H01', 'NURSE1', 'NS', 'NSPHBILLCANCEL'),
    ('H01', 'NURSE1', 'NS', 'TAXCHANGE');
INSERT INTO doctor VALUES ('D01', 'Dr. Ravi Menon'), ('D02', 'Dr. Sara Thomas');
INSERT INTO surgery VALUES ('S01', 'Appendectomy'), ('S02', 'Knee Replacement');
INSERT INTO dis_authority VALUES ('DA1', 'Medical Director'), ('DA2', 'Pharmacy Head');
INSERT INTO dis_category VALUES ('DC1', 'Staff'), ('DC2', 'Senior Citizen');
INSERT INTO disc_limit VALUES ('CL001', 100, 0, '2099-12-31');
INSERT INTO patient VALUES
    ('PT000001', 'MR', 'John', 'John Mathew', 'M', 45, 0, 0, '12 Hill Road', 'Kochi', 'N', 'GEN', NULL),
    ('PT000002', 'MRS', 'Mary', 'Mary George', 'F', 60, 2, 0, '3 Lake View', 'Kochi', 'N', 'GEN', NULL),
    ('PT000003', 'MR', 'Peter', 'Peter Paul', 'M', 30, 0, 0, '8 Main Street', 'Aluva', 'N', 'GEN', NULL),
    ('PT000004', 'MS', 'Lucy', 'Lucy Varghese', 'F', 0, 3, 12, '5 Church Lane', 'Kochi', 'N', 'GEN', NULL),
    ('PT000005', 'MR', 'Thomas', 'Thomas Kurian', 'M', 52, 0, 0, '21 Park Avenue', 'Kochi', 'Y', 'STF', 'CL001');
INSERT INTO admission VALUES
    ('IP000001', 'PT000001', 'OU1', '2026-12-01 09:30', NULL, 'D01', 'NS-2 West', 'Semi Private', 'Room 204', 'BD204A', 'B1', 'Y', NULL),
    ('IP000002', 'PT000002', 'OU1', '2026-12-02 11:15', NULL, 'D02', 'NS-2 West', 'Private', 'Room 210', 'BD210', 'B1', 'Y', NULL),
    ('IP000003', 'PT000003', 'OU2', '2026-12-03 08:00', NULL, 'D01', 'NS-1 East', 'General', NULL, 'BD101C', 'C', 'N', NULL),
    ('IP000004', 'PT000004', 'OU1', '2026-11-20 10:00', '2026-11-25 16:00', 'D02', 'NS-3 Kids', 'General', 'Ward 3', 'BD301', '4', 'N', NULL),
    ('IP000005', 'PT000005', 'OU1', '2026-12-04 14:45', NULL, 'D02', 'NS-2 West', 'Semi Private', 'Room 205', 'BD205B', 'B2', 'Y', NULL);
INSERT INTO customer VALUES ('CU1', 'Star Health Insurance');
INSERT INTO scheme VALUES ('SC1', 'Gold Scheme', 'DA1', 'DC1');
INSERT INTO insurance VALUES ('INS001', 'IP000002', 'Star Health', 'CU1', 'SC1', 'N', 10, 5000);
-- M001 by number (N), M002 by box (B), M003 by pack of strips (P), M004 breakable into 10 loose units,
-- M005 only expired stock, M006 a zero rate, M007 no stock; M008 and M009 as M001 and M004, for trying saves on.
INSERT INTO medicine VALUES
    ('M001', 'Paracetamol 500 Tablet', 'Y', 'Y', 'N', 0, 50, 50),
    ('M002', 'Amoxicillin 250 Capsule', 'Y', 'Y', 'N', 0, 50, 50),
    ('M003', 'Cetirizine 10 Tablet', 'Y', 'Y', 'N', 0, 50, 50),
    ('M004', 'Multivitamin Strip', 'Y', 'Y', 'Y', 10, 50, 50),
    ('M005', 'Old Cough Syrup', 'Y', 'Y', 'N', 0, 50, 50),
    ('M006', 'Sample Gel', 'Y', 'Y', 'N', 0, 50, 50),
    ('M007', 'Vitamin D3 Drops', 'Y', 'Y', 'N', 0, 50, 50),
    ('M008', 'Ibuprofen 400 Tablet', 'Y', 'Y', 'N', 0, 50, 50),
    ('M009', 'Calcium Strip', 'Y', 'Y', 'Y', 10, 50, 50);
INSERT INTO scheme_medicine VALUES ('SC1', 'M001', 'Y', 10, 5), ('SC1', 'M002', 'N', 0, NULL), ('SC1', 'M008', 'Y', 10, 0);
INSERT INTO stock VALUES
    ('OU1', 'M001', 'P1', '2027-06-30', 2.00, 1.50, 'N', 'N', 1, 1, 'SU1', 'G12', '2026-11-01', 'GRN001', 'GRN', '1', 3, 0),
    ('OU1', 'M001', 'P2', '2028-01-31', 2.00, 1.50, 'N', 'N', 1, 1, 'SU1', 'G12', '2026-11-01', 'GRN001', 'GRN', '2', 4, 0),
    ('OU1', 'M002', 'A1', '2027-09-30', 100.00, 80.00, 'N', 'B', 10, 2, 'SU1', 'G5', '2026-11-02', 'GRN002', 'GRN', '1', 50, 0),
    ('OU1', 'M002', 'A2', '2028-03-31', 100.00, 80.00, 'N', 'B', 10, 2, 'SU1', 'G5', '2026-11-02', 'GRN002', 'GRN', '2', 30, 0),
    ('OU1', 'M003', 'C1', '2027-12-31', 30.00, 20.00, 'N', 'P', 10, 1, 'SU1', 'G18', '2026-11-03', 'GRN003', 'GRN', '1', 40, 0),
    ('OU1', 'M004', 'V1', '2027-08-31', 50.00, 40.00, 'N', 'N', 1, 1, 'SU1', 'G12', '2026-11-04', 'GRN004', 'GRN', '1', 5, 2),
    ('OU1', 'M004', 'V2', '2028-02-29', 50.00, 40.00, 'N', 'N', 1, 1, 'SU1', 'G12', '2026-11-04', 'GRN004', 'GRN', '2', 3, 0),
    ('OU1', 'M005', 'E1', '2025-01-31', 60.00, 45.00, 'N', 'N', 1, 1, 'SU1', 'G12', '2024-06-01', 'GRN000', 'GRN', '1', 10, 0),
    ('OU1', 'M006', 'Z1', '2027-12-31', 0.00, 0.00, 'N', 'N', 1, 1, 'SU1', 'G5', '2026-11-05', 'GRN005', 'GRN', '1', 5, 0),
    ('OU1', 'M008', 'I1', '2027-05-31', 3.00, 2.00, 'N', 'N', 1, 1, 'SU1', 'G12', '2026-11-07', 'GRN007', 'GRN', '1', 3, 0),
    ('OU1', 'M008', 'I2', '2028-05-31', 3.00, 2.00, 'N', 'N', 1, 1, 'SU1', 'G12', '2026-11-07', 'GRN007', 'GRN', '2', 20, 0),
    ('OU1', 'M009', 'K1', '2027-11-30', 40.00, 30.00, 'N', 'N', 1, 1, 'SU1', 'G12', '2026-11-08', 'GRN008', 'GRN', '1', 5, 2),
    ('OU2', 'M001', 'P3', '2027-10-31', 2.00, 1.50, 'N', 'N', 1, 1, 'SU1', 'G12', '2026-11-06', 'GRN006', 'GRN', '1', 20, 0);
