-- Test rows. Store 1 sends IS1 (two products) to store 2, IS2 is a return (TransId 56) with no
-- receiving store, IS5 names a receiving store that does not exist. Store 7 has no heading option,
-- no brand name, its own terms file and three-decimal quantities; store 8's precision is not a number.
INSERT INTO stores VALUES
    (1, 'Central Store', 'Fresh Mart', '1 Main Road', '', 'Old Town', 'Kochi', '682001', 'central@example.com', '0484 111', '', '', 'CST-1'),
    (2, 'North Store', '', 'North Road', '', '', 'Aluva', '683101', '', '', '0484 222', 'TIN-2', ''),
    (7, 'Seven Store', '', '', '', '', 'Kollam', '691001', '', '', '', 'TIN-7', ''),
    (8, 'Eight Store', 'Eight', '', '', '', 'Kottayam', '686001', '', '', '', '', '');

INSERT INTO store_options VALUES
    (1, 'ISPrintHeaderMsg1', 'STOCK TRANSFER'), (1, 'ISRPrintHeaderMsg1', 'STOCK RETURN'),
    (1, 'Precision', '2'), (1, 'Precision4Quantity', '2'),
    (7, 'Precision', '2'), (7, 'Precision4Quantity', '3'),
    (8, 'Precision', '2'), (8, 'Precision4Quantity', 'two');

INSERT INTO bill_headers VALUES
    (1, '2026-12-01', 'IS', 1, 55, 2, 1250.90, 0.40, 1250.50, 59.50),
    (1, '2026-12-01', 'IS', 2, 56, 0, 100.00, 0, 100.00, 0),
    (1, '2026-12-01', 'IS', 5, 55, 99, 100.00, 0, 100.00, 0),
    (7, '2026-12-01', 'IS', 3, 55, 0, 100.00, 0, 100.00, 0);

INSERT INTO bill_lines VALUES
    (1, '2026-12-01', 'IS', 1, 1, 'P1', 'Rice', 2, 'KG', 'VAT 5%', 450, 900, 'IPO', 17, '2026-11-28'),
    (1, '2026-12-01', 'IS', 1, 2, 'P2', 'Soap', 3.5, 'PCS', 'VAT 12.5%', 83.20, 291.20, '', 0, NULL),
    (1, '2026-12-01', 'IS', 2, 1, 'P1', 'Rice', 1, 'KG', 'VAT 5%', 100, 100, '', 0, NULL),
    (1, '2026-12-01', 'IS', 5, 1, 'P1', 'Rice', 1, 'KG', 'VAT 5%', 100, 100, '', 0, NULL),
    (7, '2026-12-01', 'IS', 3, 1, 'P1', 'Rice', 2, 'KG', 'VAT 5%', 50, 100, '', 0, NULL);

INSERT INTO bill_taxes VALUES
    (1, '2026-12-01', 'IS', 1, 'VAT 12.5%', 36.40), (1, '2026-12-01', 'IS', 1, 'VAT 5%', 23.10);
