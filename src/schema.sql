-- Tables and procedures that IxviBex reads a bill through (PostgreSQL).
DROP TABLE IF EXISTS stores, store_options, bill_headers, bill_lines, bill_taxes CASCADE;

CREATE TABLE stores (
    store_code integer PRIMARY KEY,
    store_name text NOT NULL,
    store_brand_name text NOT NULL DEFAULT '',
    address1 text NOT NULL DEFAULT '',
    address2 text NOT NULL DEFAULT '',
    address3 text NOT NULL DEFAULT '',
    city_name text NOT NULL DEFAULT '',
    pincode text NOT NULL DEFAULT '',
    email text NOT NULL DEFAULT '',
    land_line text NOT NULL DEFAULT '',
    fax text NOT NULL DEFAULT '',
    tin_number text NOT NULL DEFAULT '',
    cst_number text NOT NULL DEFAULT ''
);

CREATE TABLE store_options (
    store_code integer NOT NULL REFERENCES stores,
    option_key text NOT NULL,
    option_value text NOT NULL,
    PRIMARY KEY (store_code, option_key)
);

CREATE TABLE bill_headers (
    store_code integer NOT NULL REFERENCES stores,
    bill_date date NOT NULL,
    bill_series text NOT NULL,
    bill_number integer NOT NULL,
    trans_id integer NOT NULL,
    customer_code integer NOT NULL DEFAULT 0,
    gross_amount numeric(14, 2) NOT NULL DEFAULT 0,
    rod numeric(14, 2) NOT NULL DEFAULT 0,
    bill_amount numeric(14, 2) NOT NULL DEFAULT 0,
    total_vat numeric(14, 2) NOT NULL DEFAULT 0,
    PRIMARY KEY (store_code, bill_date, bill_series, bill_number)
);

CREATE TABLE bill_lines (
    store_code integer NOT NULL,
    bill_date date NOT NULL,
    bill_series text NOT NULL,
    bill_number integer NOT NULL,
    sno integer NOT NULL,
    product_code text NOT NULL,
    product_name text NOT NULL,
    quantity numeric(14, 3) NOT NULL,
    units text NOT NULL DEFAULT '',
    tax text NOT NULL DEFAULT '',
    rate numeric(14, 2) NOT NULL,
    gross_amount numeric(14, 2) NOT NULL,
    indent_series text NOT NULL DEFAULT '',
    indent_number integer NOT NULL DEFAULT 0,
    indent_date date,
    PRIMARY KEY (store_code, bill_date, bill_series, bill_number, sno),
    FOREIGN KEY (store_code, bill_date, bill_series, bill_number) REFERENCES bill_headers
);

CREATE TABLE bill_taxes (
    store_code integer NOT NULL,
    bill_date date NOT NULL,
    bill_series text NOT NULL,
    bill_number integer NOT NULL,
    description text NOT NULL,
    tax_amount numeric(14, 2) NOT NULL,
    FOREIGN KEY (store_code, bill_date, bill_series, bill_number) REFERENCES bill_headers
);

-- The bill keys come as named parameters: "BDate", "BSeries", "BNumber", "SCode".
CREATE OR REPLACE FUNCTION ssp_BillCopyHeader4Print("BDate" timestamp, "BSeries" text, "BNumber" integer, "SCode" integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce((
        SELECT xmlelement(name "BillInfo", xmlelement(name "BillHeader", xmlattributes(
            h.trans_id AS "TransId", h.customer_code AS "CustomerCode", to_char(h.bill_date, 'DD/MM/YYYY') AS "BillDate",
            h.gross_amount AS "GrossAmount", h.rod AS "ROD", h.bill_amount AS "BillAmount", h.total_vat AS "TotalVAT")))::text
        FROM bill_headers h
        WHERE h.store_code = "SCode" AND h.bill_date = "BDate"::date AND h.bill_series = "BSeries" AND h.bill_number = "BNumber"),
        'No such bill')
$$;

CREATE OR REPLACE FUNCTION ssp_BillCopyDetail4Print("BDate" timestamp, "BSeries" text, "BNumber" integer, "SCode" integer)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce((
        SELECT xmlelement(name "BillInfo", xmlagg(xmlelement(name "Products", xmlattributes(
            l.sno AS "SNo", l.product_code AS "ProductCode", l.product_name AS "ProductName", l.quantity AS "QuantityPB",
            l.units AS "UnitsPB", l.tax AS "Tax", l.rate AS "Rate", l.gross_amount AS "GrossAmount", l.indent_series AS "IndentSeries",
            l.indent_number AS "IndentNumber", coalesce(to_char(l.indent_date, 'DD/MM/YYYY'), '') AS "IndentDate")) ORDER BY l.sno))::text
        FROM bill_lines l
        WHERE l.store_code = "SCode" AND l.bill_date = "BDate"::date AND l.bill_series = "BSeries" AND l.bill_number = "BNumber"
        HAVING count(*) > 0),
        'No products on the bill')
$$;

CREATE OR REPLACE FUNCTION ssp_GetTaxBreakup4WSBillPrint("BDate" timestamp, "BSeries" text, "BNumber" integer, "SCode" integer)
RETURNS TABLE ("Description" text, "TaxAmount" numeric) LANGUAGE sql STABLE AS $$
    SELECT t.description, t.tax_amount
    FROM bill_taxes t
    WHERE t.store_code = "SCode" AND t.bill_date = "BDate"::date AND t.bill_series = "BSeries" AND t.bill_number = "BNumber"
    ORDER BY t.description
$$;

-- The store code comes as text.
CREATE OR REPLACE FUNCTION ssp_GetStoreDetails4PrintOut(store_code text)
RETURNS text LANGUAGE sql STABLE AS $$
    SELECT coalesce((
        SELECT xmlelement(name "StoreDetails", xmlelement(name "Store", xmlattributes(
            s.store_name AS "StoreName", s.store_brand_name AS "StoreBrandName", s.address1 AS "Address1", s.address2 AS "Address2",
            s.address3 AS "Address3", s.city_name AS "CityName", s.pincode AS "Pincode", s.email AS "Email", s.land_line AS "LandLine",
            s.fax AS "Fax", s.tin_number AS "TINNumber", s.cst_number AS "CSTNumber")))::text
        FROM stores s
        WHERE s.store_code::text = $1),
        'No store with code ' || $1)
$$;
