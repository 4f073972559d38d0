-- Tables of the page; run once in the branch database and once in the head-office database.
CREATE TABLE productlevel (
  productlevelid INT NOT NULL PRIMARY KEY,
  productlevelname VARCHAR(100) NULL,
  isinv TINYINT NOT NULL DEFAULT 0,
  deleted TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE documenttemplate (
  TemplateID INT NOT NULL,
  TemplateShopID INT NOT NULL,
  updatedate DATETIME NULL,
  PRIMARY KEY (TemplateID, TemplateShopID)
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE DocumentTemplateShopLink (
  TemplateID INT NOT NULL,
  TemplateShopID INT NOT NULL,
  InventoryID INT NOT NULL
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE documenttype (
  DocumentTypeID INT NOT NULL PRIMARY KEY,
  OnlineMode TINYINT NOT NULL DEFAULT 0
) DEFAULT CHARSET=utf8mb4;

CREATE TABLE ipconnection (
  ShopID INT NOT NULL,
  IPConnection VARCHAR(100) NOT NULL,
  DatabaseName VARCHAR(100) NOT NULL
) DEFAULT CHARSET=utf8mb4;
