-- Stand-in for the host's database: the tables and functions that the bill print reads, with a
-- few sample rows. Loading it again starts the database afresh.
SET client_min_messages = warning;
DROP TABLE IF EXISTS store_options, gift_vouchers, payments, bill_lines, bills, customers, stores;
CREATE TABLE stores (store_code int PRIMARY KEY, precision int, brand_name text, store_name text, address1 text, address2 text,
  address3 text, city_name text, pincode text, landline text, mobile text, gst_number text);
CREATE TABLE customers (customer_code text PRIMARY KEY, customer_name text, address1 text, address2 text, address3 text);
CREATE TABLE bills (id int PRIMARY KEY, store_code int REFERENCES stores, bill_date date, bill_series text, bill_number int,
  customer_code text, bill_time timestamp, rod numeric, bill_amount numeric, balance_paid numeric,
  UNIQUE (store_code, bill_date, bill_series, bill_number));
CREATE TABLE bill_lines (bill_id int REFERENCES bills, line_no int, product_name text, quantity numeric, price numeric,
  pdiscount_amt numeric, discount numeric, amount numeric, tax_description text, tax_amount numeric);
CREATE TABLE payments (bill_id int REFERENCES bills, payment_mode text, amount numeric);
CREATE TABLE gift_vouchers (bill_id int REFERENCES bills, batch_description text, gv_value numeric, validity_date date);
CREATE TABLE store_options (store_code int REFERENCES stores, param_key text, n1 int, n2 int, option_value text);

CREATE OR REPLACE FUNCTION ssp_GetStoreDetails4PrintOut(code text) RETURNS text LANGUAGE sql AS $$
  SELECT xmlelement(name "StoreDetails", xmlagg(xmlelement(name "Store", xmlattributes(coalesce(precision::text, '') AS "Precision",
    coalesce(brand_name, '') AS "StoreBrandName", coalesce(store_name, '') AS "StoreName", coalesce(address1, '') AS "Address1",
    coalesce(address2, '') AS "Address2", coalesce(address3, '') AS "Address3", coalesce(city_name, '') AS "CityName",
    coalesce(pincode, '') AS "Pincode", coalesce(landline, '') AS "LandLine", coalesce(mobile, '') AS "Mobile",
    coalesce(gst_number, '') AS "GSTNumber"))))::text
  FROM stores WHERE store_code = code::int $$;

CREATE OR REPLACE FUNCTION ssp_GetCustomerDetails4PrintOut(code text) RETURNS text LANGUAGE sql AS $$
  SELECT xmlelement(name "CustomerDetails", xmlagg(xmlelement(name "Customer", xmlattributes(coalesce(customer_name, '') AS "CustomerName",
    customer_code AS "CustomerCode"))))::text
  FROM customers WHERE customer_code = code $$;

-- The gift vouchers issued on the bill.
CREATE OR REPLACE FUNCTION ssp_GetGiftVoucherCode(BillDate timestamp, BillSeries text, BillNumber int, StoreCode int,
  TerminalNumber int, CustomerCode text, Mode text) RETURNS TABLE (BatchDescription text, GVValue numeric, ValidityDate text)
LANGUAGE sql AS $$
  SELECT g.batch_description, g.gv_value, to_char(g.validity_date, 'DD/MM/YYYY') FROM gift_vouchers g JOIN bills b ON b.id = g.bill_id
  WHERE b.bill_date = BillDate::date AND b.bill_series = BillSeries AND b.bill_number = BillNumber AND b.store_code = StoreCode $$;

INSERT INTO stores VALUES
  (1, 2, 'SOLRO REN', 'Solro Ren Central', '12 Harbour Road', 'Dock Square', 'Near Fish Market', 'Port Town', '600001',
   '044-2345678', '9876543210', 'GSTIN:33ABCDE1234F1Z5'),
  (2, NULL, NULL, 'Solro Ren Express', 'Lane 4', 'Hill Street', NULL, NULL, NULL, '044-7654321', '9123456780', NULL);
INSERT INTO store_options VALUES (1, 'Precision4Quantity', NULL, NULL, '3'), (1, NULL, 2, 88, '1'), (2, NULL, 2, 88, '0');
INSERT INTO customers VALUES ('M1001', 'Asha Varma', '7 Lake View', 'Block B', NULL);
INSERT INTO bills VALUES
  (1, 1, '2026-12-01', 'A', 101, 'M1001', '2026-12-01 14:35:20', 0.30, 360.00, 40.00),
  (2, 2, '2026-12-02', 'B', 7, NULL, '2026-12-02 09:05:00', NULL, 150.00, 0),
  (3, 1, '2026-12-01', 'A', 102, 'M9999', '2026-12-01 15:10:00', 0, 80.00, 0);
INSERT INTO bill_lines VALUES
  (1, 1, 'Masala Tea 250g Pack', 2, 120.00, 10.30, 0, 229.70, 'GST 5%', 10.94),
  (1, 2, 'Butter Cookies', 3, 45.50, 0, 6.50, 130.00, 'GST 18%', 19.83),
  (2, 1, 'Green Apples', 1, 150.00, 0, 0, 150.00, 'GST 0%', 0),
  (3, 1, 'Rice 1kg', 1, 80.00, 0, 0, 80.00, 'GST 0%', 0);
INSERT INTO payments VALUES (1, 'Cash', 200.00), (1, 'Card', 200.00), (2, 'Cash', 150.00), (3, 'Cash', 80.00);
INSERT INTO gift_vouchers VALUES (1, 'GV-2026-0042', 100.00, '2027-03-31');
