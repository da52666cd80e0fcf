-- Sample rows for the SQL Server stand-in's ERP tables (see schema.sql).
INSERT INTO APPLICATION_GLOBAL (DBVERSION) VALUES ('9.0.8');

INSERT INTO PART (ID, DESCRIPTION, STOCK_UM, PRODUCT_CODE, COMMODITY_CODE, UNIT_PRICE, PURCHASED, FABRICATED) VALUES
    ('BRK-100', 'Mounting bracket, steel', 'EA', 'HARDWARE', 'STEEL', 4.25, 'N', 'Y'),
    ('BLT-M8-30', 'Bolt M8 x 30, zinc plated', 'EA', 'HARDWARE', 'FASTENER', 0.12, 'Y', 'N'),
    ('PNL-200', 'Control panel assembly', 'EA', 'ASSEMBLY', 'ELECTRIC', 189.5, 'N', 'Y'),
    ('CBL-3M', 'Cable 3 m, shielded', 'M', 'ELECTRIC', 'CABLE', 2.8, 'Y', 'N');

INSERT INTO LOCATION (WAREHOUSE_ID, ID, DESCRIPTION) VALUES
    ('MAIN', 'A-01', 'Aisle A, shelf 1'),
    ('MAIN', 'A-02', 'Aisle A, shelf 2'),
    ('MAIN', 'SHIP', 'Shipping dock'),
    ('EAST', 'B-01', 'East store, bin 1');

INSERT INTO PART_LOCATION (PART_ID, WAREHOUSE_ID, LOCATION_ID, QTY) VALUES
    ('BRK-100', 'MAIN', 'A-01', 120),
    ('BLT-M8-30', 'MAIN', 'A-02', 2500),
    ('PNL-200', 'MAIN', 'SHIP', 6),
    ('CBL-3M', 'EAST', 'B-01', 340.5);

INSERT INTO INVENTORY_TRANS (TRANSACTION_ID, PART_ID, TYPE, CLASS, QTY, TRANSACTION_DATE, WAREHOUSE_ID, LOCATION_ID,
                             WORKORDER_BASE_ID, CUST_ORDER_ID, DESCRIPTION) VALUES
    (1001, 'BLT-M8-30', 'I', 'R', 3000, '2026-01-12 08:15:00', 'MAIN', 'A-02', NULL, NULL, 'Purchase receipt'),
    (1002, 'BRK-100', 'I', 'R', 150, '2026-01-20 10:30:00', 'MAIN', 'A-01', 'WO-5001', NULL, 'Work order receipt'),
    (1003, 'BLT-M8-30', 'O', 'I', 500, '2026-02-03 13:45:00', 'MAIN', 'A-02', 'WO-5002', NULL, 'Issue to work order'),
    (1004, 'BRK-100', 'O', 'I', 30, '2026-02-03 14:00:00', 'MAIN', 'A-01', 'WO-5002', NULL, 'Issue to work order'),
    (1005, 'PNL-200', 'I', 'R', 8, '2026-02-10 16:20:00', 'MAIN', 'SHIP', 'WO-5002', NULL, 'Work order receipt'),
    (1006, 'PNL-200', 'O', 'I', 2, '2026-02-17 09:05:00', 'MAIN', 'SHIP', NULL, 'CO-7001', 'Shipment'),
    (1007, 'CBL-3M', 'I', 'R', 340.5, '2026-03-02 11:10:00', 'EAST', 'B-01', NULL, NULL, 'Purchase receipt'),
    (1008, 'BRK-100', 'I', 'A', 0.5, '2026-03-09 15:40:00', 'MAIN', 'A-01', NULL, NULL, 'Count adjustment');
