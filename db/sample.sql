-- Sample data: one branch, accounts (parties, cartage, stock), two stores, items, an open period
-- and inward batches from purchases, so that returns have stock to draw on.

INSERT INTO adbranch (brancode, brandesc) VALUES (1, 'Head Office'), (2, 'City Branch');

INSERT INTO glperiod (perdfrom, perdto, isclosed) VALUES
  ('2020-01-01', '2020-12-31', 1),
  ('2021-01-01', '2099-12-31', 0);

INSERT INTO glaccts (brancode, acctcode, acctdesc, address, telno) VALUES
  (1, '2001', 'Alpha Suppliers', '12 Mill Road', '555-0101'),
  (1, '2002', 'Beta Traders', '7 Harbour Street', '555-0102'),
  (1, '5101', 'Cartage Outward', '', ''),
  (1, '1301', 'Stock in Trade', '', ''),
  (2, '2001', 'Alpha Suppliers (City)', '3 Market Lane', '555-0201');

INSERT INTO icloca (brancode, locacode, locadesc, iscancel, inactive) VALUES
  (1, 1, 'Main Store', 0, 0),
  (1, 2, 'Back Store', 0, 0),
  (1, 3, 'Old Store', 0, 1),
  (2, 1, 'City Store', 0, 0);

INSERT INTO icitems (itemcode, itemdesc, pkngunit, itemexpiry, staxpct, iscancel, inactive) VALUES
  (101, 'Paracetamol 500mg', 'BOX', 'Y', 17, 0, 0),
  (102, 'Cough Syrup 120ml', 'BTL', 'Y', 5, 0, 0),
  (103, 'Bandage Roll', 'PCS', 'N', 0, 0, 0),
  (104, 'Discontinued Item', 'PCS', 'N', 0, 0, 1);

INSERT INTO ictraninw (brancode, vochtype, vochno, vochdate, itemcode, itembatchno, mrprate, expdate, batchid, sysbatchid, costqty, costrate, iscancel) VALUES
  (1, 'PUR', '00000001', '2026-01-10', 101, 'B-101A', 120, '20271231', '101_20271231', '101_20260110090000', 100, 95, 0),
  (1, 'PUR', '00000001', '2026-01-10', 102, 'B-102A', 80, '20270630', '102_20270630', '102_20260110090000', 50, 60, 0),
  (1, 'PUR', '00000002', '2026-03-05', 101, 'B-101B', 125, '20280131', '101_20280131', '101_20260305100000', 40, 98, 0),
  (1, 'PUR', '00000002', '2026-03-05', 103, '', 15, '', '103_', '103_20260305100000', 200, 10, 0);
