-- Tables that Question_Report.aspx.vb reads, with the columns its SQL uses. The page makes
-- TempQuestionOrderData and TempQuestionData itself.
CREATE TABLE IF NOT EXISTS OrderTransaction (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  ShopID INT NOT NULL,
  SaleDate DATE NOT NULL,
  ReceiptID INT NOT NULL DEFAULT 0,
  TransactionStatusID INT NOT NULL,
  PRIMARY KEY (TransactionID, ComputerID)
);
CREATE TABLE IF NOT EXISTS OrderDetail (
  OrderDetailID INT NOT NULL,
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  ProductID INT NOT NULL,
  Amount DECIMAL(11,4) NOT NULL,
  ProductSetType INT NOT NULL DEFAULT 0,
  PRIMARY KEY (OrderDetailID, TransactionID, ComputerID)
);
CREATE TABLE IF NOT EXISTS OrderDiscountDetail (
  OrderDetailID INT NOT NULL,
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  SalePrice DECIMAL(11,4) NOT NULL,
  PRIMARY KEY (OrderDetailID, TransactionID, ComputerID)
);
CREATE TABLE IF NOT EXISTS ProductGroup (
  ProductGroupID INT NOT NULL PRIMARY KEY,
  ProductGroupCode VARCHAR(50) NOT NULL
);
CREATE TABLE IF NOT EXISTS ProductDept (
  ProductDeptID INT NOT NULL PRIMARY KEY,
  ProductGroupID INT NOT NULL
);
CREATE TABLE IF NOT EXISTS Products (
  ProductID INT NOT NULL PRIMARY KEY,
  ProductDeptID INT NOT NULL
);
CREATE TABLE IF NOT EXISTS QuestionDefineData (
  QDDID INT NOT NULL PRIMARY KEY,
  QDDName VARCHAR(255) NOT NULL,
  QDDDisplayNameInFront VARCHAR(255),
  Deleted TINYINT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS QuestionDefineOption (
  OptionID INT NOT NULL PRIMARY KEY,
  QDDID INT NOT NULL,
  OptionName VARCHAR(255) NOT NULL
);
CREATE TABLE IF NOT EXISTS QuestionDefineDetail (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  QDDID INT NOT NULL,
  OptionID INT NOT NULL
);
CREATE TABLE IF NOT EXISTS Programpropertyvalue (
  ProgramTypeID INT NOT NULL,
  PropertyID INT NOT NULL,
  KeyID INT NOT NULL,
  PropertyValue INT NOT NULL DEFAULT 0,
  PropertyTextValue TEXT
);
CREATE TABLE IF NOT EXISTS Staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffRoleID INT NOT NULL
);
CREATE TABLE IF NOT EXISTS StaffRoleAccessInventory (
  StaffRoleID INT NOT NULL,
  ProductLevelID INT NOT NULL
);
CREATE TABLE IF NOT EXISTS ProductLevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelCode VARCHAR(50) NOT NULL,
  ProductLevelName VARCHAR(255) NOT NULL,
  ProductLevelOrder INT NOT NULL DEFAULT 0
);
