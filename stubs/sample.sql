-- Sample data for the README's start: invoice 42 with two lines, 357.04 and 1500 net at 19 %.
INSERT INTO HEADERRECH (ID, R_NAME, BT2, BT3, BT5, BT7, BT9, BT10, BT20, BT22, BT27, BT29, BT31, BT32,
    BT34, BT35, BT37, BT38, BT40, BT41, BT42, BT43, BT44, BT45, BT46, BT48, BT49, BT50, BT52, BT53,
    BT55, BT56, BT58, BT72, BT81, BT83, BT84, BT85, BT86)
VALUES (42, 'RE-2025-0042', '2025-05-05', '380', 'EUR', '2025-05-05', '2025-05-26', '04011000-12345-03',
    'Zahlbar innerhalb von 21 Tagen ohne Abzug.', 'Danke für Ihren Auftrag.', 'Muster Forst GmbH',
    'L-1001', 'DE123456789', '123/456/78901', 'rechnung@muster-forst.example', 'Waldweg 1', 'Musterstadt',
    '12345', 'DE', 'Erika Muster', '+49 1234 5678', 'kontakt@muster-forst.example', 'Stadt Beispielhausen',
    'K-2002', '98/765/43210', 'DE987654321', 'einkauf@beispielhausen.example', 'Rathausplatz 2',
    'Beispielhausen', '54321', 'DE', 'Max Kunde', 'max.kunde@beispielhausen.example', '2025-05-09', '58',
    'RE-2025-0042', 'DE02120300000000202051', 'Muster Forst GmbH', 'BYLADEM1001')
GO
INSERT INTO HEADERRECH_POS (ID, ID_HEADERRECH, BT118, BT129, BT130, BT131, BT136, BT138, BT139, BT146, BT152, BT153, BT154, BT155)
VALUES (1, 42, 'S', 10.1, 'HUR', 357.04, 0, '', 0, 35.35, 19, 'Durchforstung', 'Durchforstung Abteilung 12', 'DL-01'),
    (2, 42, 'S', 20, 'HUR', 1500, 0, '', 0, 75, 19, 'Holzrückung', 'Holzrückung mit Forwarder', 'DL-02')
GO
INSERT INTO strings (ID, string_fix_D, string_cust_D, string_cust_LV_D) VALUES (418, 'X-Rechnung', NULL, NULL)
GO
INSERT INTO acl (ID, ID_ACL_0, ID_ACL_1) VALUES (1, NULL, NULL), (4, 1, NULL), (12, 1, 4)
GO
INSERT INTO users (ID, LANGUAGE) VALUES (1, 'D')
GO
