-- The tests' own data: invoice 7 (no tax point date, an ampersand in the seller's name) with two lines,
-- 357.04 and 1500 net at 19 %, and rows for the lookups.
INSERT INTO HEADERRECH (ID, R_NAME, BT2, BT3, BT5, BT9, BT10, BT20, BT27, BT34, BT40, BT44, BT49, BT58, BT72, BT81)
VALUES (7, 'RE-7', '2025-05-05', '380', 'EUR', '2025-05-26', 'LEIT-7', 'Zahlbar sofort',
    'Verkäufer & Co. GmbH', 'v@example.org', 'DE', 'Käufer AG', 'k@example.org', 'kontakt@example.org', '2025-05-09', '58')
GO
INSERT INTO HEADERRECH_POS (ID, ID_HEADERRECH, BT118, BT129, BT130, BT131, BT146, BT152, BT153, BT154, BT155)
VALUES (1, 7, 'S', 10.1, 'HUR', 357.04, 35.35, 19, 'Eins', 'Erste Zeile', 'A1'),
    (2, 7, 'S', 20, 'HUR', 1500, 75, 19, 'Zwei', 'Zweite Zeile', 'A2')
GO
INSERT INTO strings (ID, string_fix_D, string_cust_D, string_cust_LV_D)
VALUES (1, 'fix', 'kunde', 'kunde LV'), (2, 'fix', 'kunde', NULL), (3, 'fix', NULL, NULL)
GO
INSERT INTO T_KAT_ADRESS (ID, LANG) VALUES (1, 'Lieferant'), (2, NULL), (3, 'alt')
GO
INSERT INTO acl (ID, ID_ACL_0, ID_ACL_1) VALUES (1, NULL, NULL), (4, 1, NULL), (12, 1, 4), (20, 2, NULL)
GO
INSERT INTO users (ID, LANGUAGE) VALUES (1, 'D'), (2, 'EN')
GO
