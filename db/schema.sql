-- The tables the Sales Position page reads. The rest of the pharmacy system fills items, stock and
-- movements; run.sh applies this file at every start, so each statement may run again.
CREATE TABLE IF NOT EXISTS item (
    it_code varchar(20) PRIMARY KEY,
    itc_desc varchar(100) NOT NULL,
    cat_code varchar(20) NOT NULL
);
CREATE TABLE IF NOT EXISTS store_stock (
    it_code varchar(20) PRIMARY KEY REFERENCES item,
    qty numeric NOT NULL
);
CREATE TABLE IF NOT EXISTS pharmacy_stock (
    it_code varchar(20) PRIMARY KEY REFERENCES item,
    qty numeric NOT NULL
);
CREATE TABLE IF NOT EXISTS store_issue (
    sin_id serial PRIMARY KEY,
    it_code varchar(20) NOT NULL REFERENCES item,
    sin_date date NOT NULL,
    sin_qty numeric NOT NULL
);
CREATE TABLE IF NOT EXISTS pharmacy_sale (
    sal_id serial PRIMARY KEY,
    it_code varchar(20) NOT NULL REFERENCES item,
    sal_date date NOT NULL,
    sal_qty numeric NOT NULL
);
-- The look-back day counts: minimum, medium and maximum.
CREATE TABLE IF NOT EXISTS store_parameter (
    psn_min integer NOT NULL,
    psn_med integer NOT NULL,
    psn_max integer NOT NULL
);
INSERT INTO store_parameter (psn_min, psn_med, psn_max)
SELECT 7, 15, 30 WHERE NOT EXISTS (SELECT 1 FROM store_parameter);
