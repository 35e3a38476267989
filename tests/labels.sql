DELETE FROM products WHERE ProductID IN (9001, 9002);
DELETE FROM productprice WHERE ProductID IN (9001, 9002);
DELETE FROM barcodedetail WHERE MaterialID IN (9101, 9102);
DELETE FROM barcodesupplierinfo WHERE BarcodeSupplierID = 9201;
DELETE FROM companyprofile WHERE CompanyID = 9301;
INSERT INTO products VALUES (9001, 'PA', 'Product A', 'A2', '400638133393', 0), (9002, 'PB', 'Product B', 'B2', '8850000000019', 0);
INSERT INTO productprice VALUES (9001, 1234.5, 1, NOW() - INTERVAL 1 DAY, NOW() + INTERVAL 1 DAY),
  (9002, 99, 1, NOW() - INTERVAL 1 DAY, NOW() + INTERVAL 1 DAY);
INSERT INTO barcodesupplierinfo VALUES (9201, 'Test Supplier', '');
INSERT INTO companyprofile VALUES (9301, 'Test Company', '1 Road', 'Silom', 'Bangrak', '10500');
INSERT INTO barcodedetail VALUES (9101, 9001, 9201, 9301, 1, 'Retail', 'Each', '1', 'pc', 'REF-A', 'DOC-A', 'LOT-A'),
  (9102, 9002, 9201, 9301, 1, 'Retail', 'Each', '2', 'pc', 'REF-B', 'DOC-B', 'LOT-B');
DROP TABLE IF EXISTS test_labels;
CREATE TABLE test_labels (MaterialID INT, qty INT);
INSERT INTO test_labels VALUES (9101, 3), (9102, 1);
