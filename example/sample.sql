-- Sample data for the example: store 1 sends bill IS125 of 2026-12-01 to store 2.
INSERT INTO stores VALUES
    (1, 'Fennoren Central Store', 'Fennoren Fresh', '12 Market Road', 'Near Bus Stand', '', 'Kochi', '682011',
     'central@fennoren.example', '0484 2345678', '0484 2345679', '32070123456', 'CST 1122'),
    (2, 'Fennoren Thrissur Store', '', 'MG Road', '', '', 'Thrissur', '680001', '', '0487 2223344', '', '', '');

INSERT INTO store_options VALUES
    (1, 'ISPrintHeaderMsg1', 'STOCK TRANSFER INVOICE'),
    (1, 'Precision', '2'),
    (1, 'Precision4Quantity', '2');

INSERT INTO bill_headers VALUES
    (1, '2026-12-01', 'IS', 125, 55, 2, 1815.75, 0.75, 1815.00, 113.75);

INSERT INTO bill_lines VALUES
    (1, '2026-12-01', 'IS', 125, 1, 'P1001', 'Basmati Rice 5 kg', 2, 'PCS', 'VAT 5%', 450.00, 900.00, 'IPO', 17, '2026-11-28'),
    (1, '2026-12-01', 'IS', 125, 2, 'P1002', 'Sunflower Oil 1 L', 3.5, 'LTR', 'VAT 5%', 120.00, 420.00, 'IPO', 17, '2026-11-28'),
    (1, '2026-12-01', 'IS', 125, 3, 'P2001', 'Detergent Powder 1 kg', 4, 'PCS', 'VAT 12.5%', 95.50, 382.00, '', 0, NULL);

INSERT INTO bill_taxes VALUES
    (1, '2026-12-01', 'IS', 125, 'VAT 12.5%', 47.75),
    (1, '2026-12-01', 'IS', 125, 'VAT 5%', 66.00);
