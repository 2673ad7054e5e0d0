-- Sample data for the example host and the tests.
INSERT INTO Stores (StoreCode, StoreName, StoreBrandName, Address1, Address2, CityName, Pincode, Email, LandLine, TINNumber, CSTNumber) VALUES
    (1, 'Fennoren Central Store', 'Fennoren Mart', '12 Harbour Road', 'Dock Area', 'Kochi', '682001', 'central@fennoren.example', '0484 220011', '32070011223', 'CST-1122'),
    (2, 'Fennoren Hill Store', '', 'Main Bazaar', '', 'Munnar', '685612', '', '04865 230044', '', ''),
    (3, 'Fennoren Depot', '', '', '', '', '', '', '', '', '');

INSERT INTO TransferOuts VALUES
    (1, 'TO', 45, '2026-12-01', 2, 0, 'Handle glassware with care'),
    (1, 'TO', 46, '2026-12-02', 2, 1, ''),
    (2, 'TO', 7, '2026-12-03', 3, 0, ''),
    (1, 'TO', 47, '2026-12-04', 2, 0, '');

INSERT INTO TransferOutLines VALUES
    (1, 'TO', 45, 1, 'P1001', 'Basmati Rice 5kg', 4, 'Bag', 640.5),
    (1, 'TO', 45, 2, 'P2040', 'Coconut Oil 1L', 12.5, 'Ltr', 210),
    (1, 'TO', 45, 3, 'P3300', 'Glass Tumbler Set', 2, 'Box', 375.25),
    (1, 'TO', 46, 1, 'P1001', 'Basmati Rice 5kg', 1, 'Bag', 640.5),
    (2, 'TO', 7, 1, 'P2040', 'Coconut Oil 1L', 3, 'Ltr', 210);
