-- The stock card's tables (MariaDB, utf8mb4). Data goes into them by SQL: the program has no screen that enters it.

-- Inventories, and which of them each staff role may view (IsDefault = 1: the role's default inventory).
CREATE TABLE ProductLevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelName VARCHAR(100) NOT NULL
);
CREATE TABLE StaffRoleInventory (
  StaffRoleID INT NOT NULL,
  ProductLevelID INT NOT NULL,
  IsDefault TINYINT NOT NULL DEFAULT 0,
  PRIMARY KEY (StaffRoleID, ProductLevelID)
);
CREATE TABLE Staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffFirstName VARCHAR(100) NOT NULL,
  StaffLastName VARCHAR(100) NOT NULL
);

-- Settings; a row of LangID 0 holds for every language.
CREATE TABLE ProgramProperty (
  PropertyName VARCHAR(50) NOT NULL,
  LangID INT NOT NULL DEFAULT 0,
  PropertyValue VARCHAR(50) NOT NULL,
  PRIMARY KEY (PropertyName, LangID)
);
INSERT INTO ProgramProperty VALUES
  ('PrintDefaultCystalOrPrintOtherCystal', 0, '0'),
  ('DateFormat', 1, 'MM/dd/yyyy'),
  ('DateFormat', 2, 'dd/MM/yyyy'),
  ('NumberFormat', 0, '#,##0.00');

-- Materials, their groups and departments, and the report's grouping: groupingid 1 (วัตถุดิบ) or 2 (เบเกอรี่),
-- each sub group (subgroupingid, groupingname) holding the material departments mapped to it.
CREATE TABLE MaterialGroup (
  MaterialGroupID INT NOT NULL PRIMARY KEY,
  MaterialGroupName VARCHAR(100) NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE MaterialDept (
  MaterialDeptID INT NOT NULL PRIMARY KEY,
  MaterialGroupID INT NOT NULL,
  MaterialDeptName VARCHAR(100) NOT NULL,
  Deleted TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE Materials (
  MaterialID INT NOT NULL PRIMARY KEY,
  MaterialCode VARCHAR(50) NOT NULL,
  MaterialName VARCHAR(200) NOT NULL,
  UnitName VARCHAR(50) NOT NULL,
  MaterialDeptID INT NOT NULL
);
CREATE TABLE report_material_grouping (
  groupingid INT NOT NULL,
  subgroupingid INT NOT NULL,
  groupingname VARCHAR(100) NOT NULL,
  ordering INT NOT NULL,
  MaterialDeptID INT NOT NULL PRIMARY KEY
);

-- The stock card's columns in display order: the first is the opening stock, the last the closing stock.
CREATE TABLE StockCardColumn (
  ColumnOrder INT NOT NULL PRIMARY KEY,
  ColumnName VARCHAR(50) NOT NULL,
  ColumnGroupName VARCHAR(100) NOT NULL,
  GroupHeader VARCHAR(100) NOT NULL
);
INSERT INTO StockCardColumn VALUES
  (1, 'OpenStock', 'Opening stock', 'ยอดยกมา'),
  (2, 'Receive', 'Received', 'รับเข้า'),
  (3, 'TransferIn', 'Transferred in', 'โอนเข้า'),
  (4, 'TransferOut', 'Transferred out', 'โอนออก'),
  (5, 'Sale', 'Issued or sold', 'เบิก/ขาย'),
  (6, 'Adjust', 'Adjusted', 'ปรับปรุง'),
  (7, 'CloseStock', 'Closing stock', 'คงเหลือ');

-- Each document type names its stock card column and whether it adds (1) or takes (-1) stock;
-- an adjustment adds its amount, which is below 0 when it takes stock.
CREATE TABLE DocumentType (
  DocumentTypeID INT NOT NULL PRIMARY KEY,
  DocumentTypeName VARCHAR(100) NOT NULL,
  ColumnName VARCHAR(50) NOT NULL,
  MovementInStock INT NOT NULL
);
INSERT INTO DocumentType VALUES
  (1, 'รับสินค้า', 'Receive', 1),
  (2, 'รับโอน', 'TransferIn', 1),
  (3, 'โอนออก', 'TransferOut', -1),
  (4, 'เบิก/ขาย', 'Sale', -1),
  (5, 'ปรับปรุงสต็อก', 'Adjust', 1);

-- Documents of an inventory (ProductLevelID) and their lines.
CREATE TABLE Document (
  DocumentID INT NOT NULL PRIMARY KEY,
  ProductLevelID INT NOT NULL,
  DocumentTypeID INT NOT NULL,
  DocumentDate DATE NOT NULL
);
CREATE TABLE DocDetail (
  DocDetailID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  DocumentID INT NOT NULL,
  MaterialID INT NOT NULL,
  Amount DECIMAL(18,2) NOT NULL
);
