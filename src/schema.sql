-- The tables and columns that the barcode page reads.
CREATE TABLE IF NOT EXISTS products (
  ProductID INT NOT NULL PRIMARY KEY,
  ProductCode VARCHAR(50),
  ProductName1 VARCHAR(200),
  ProductName2 VARCHAR(200),
  ProductBarcode VARCHAR(50),
  Deleted TINYINT NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS productprice (
  ProductID INT NOT NULL,
  ProductPrice DECIMAL(18,4),
  SaleMode INT NOT NULL,
  FromDate DATETIME,
  ToDate DATETIME
);

CREATE TABLE IF NOT EXISTS barcodedetail (
  MaterialID INT NOT NULL PRIMARY KEY,
  ProductID INT,
  ProductSupplierID INT,
  CompanyID INT,
  BarcodeProductType INT NOT NULL,
  BarcodeProductTypeName VARCHAR(100),
  ProductTypeText VARCHAR(100),
  BarcodeAmount VARCHAR(50),
  BarcodeUnit VARCHAR(50),
  BarcodeReferenceNumber VARCHAR(50),
  DocumentNumber VARCHAR(50),
  DocumentLOT VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS barcodesupplierinfo (
  BarcodeSupplierID INT NOT NULL PRIMARY KEY,
  SupplierName VARCHAR(200),
  SupplierInfo VARCHAR(500)
);

CREATE TABLE IF NOT EXISTS companyprofile (
  CompanyID INT NOT NULL PRIMARY KEY,
  CompanyName VARCHAR(200),
  CompanyAddress1 VARCHAR(200),
  CompanyAddress2 VARCHAR(200),
  CompanyCity VARCHAR(100),
  CompanyZipcode VARCHAR(10)
);
