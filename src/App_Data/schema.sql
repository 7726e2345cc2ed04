-- The central database of the module: every table and column that the pages' SQL uses.
CREATE TABLE IF NOT EXISTS exchangerate_currency (
  CurrencyID INT NOT NULL PRIMARY KEY,
  CurrencyName VARCHAR(100),
  CurrencyShortName VARCHAR(20),
  CountryName VARCHAR(100),
  Ordering INT NOT NULL DEFAULT 0,
  Deleted INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS exchangerate_exchangegroup (
  ExchangeGroupID INT NOT NULL PRIMARY KEY,
  ExchangeGroupName VARCHAR(100),
  MainCurrencyID INT,
  StartDate DATE,
  EndDate DATE,
  InsertDate DATETIME,
  UpdateStaffID INT,
  UpdateDate DATETIME
);
CREATE TABLE IF NOT EXISTS exchangerate_exchangetable (
  ExchangeGroupID INT NOT NULL,
  CurrencyID INT NOT NULL,
  ExchangeRate DECIMAL(18,4),
  MainCurrencyRatio DECIMAL(18,4),
  PRIMARY KEY (ExchangeGroupID, CurrencyID)
);
CREATE TABLE IF NOT EXISTS brand (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  brandcode VARCHAR(50),
  brandname VARCHAR(100),
  ipaddress VARCHAR(50),
  databasename VARCHAR(100),
  activated INT NOT NULL DEFAULT 1,
  deleted INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS materialgroup (
  materialgroupid INT NOT NULL PRIMARY KEY,
  materialgroupname VARCHAR(100),
  deleted INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS materialdept (
  materialdeptid INT NOT NULL PRIMARY KEY,
  materialgroupid INT NOT NULL,
  materialdeptname VARCHAR(100),
  deleted INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS materials (
  materialid INT NOT NULL PRIMARY KEY,
  materialcode VARCHAR(50),
  materialname VARCHAR(100),
  materialdeptid INT NOT NULL,
  deleted INT NOT NULL DEFAULT 0
);
CREATE TABLE IF NOT EXISTS mappingsuppliermaterialcode (
  materialcode VARCHAR(50) NOT NULL PRIMARY KEY,
  SupplierMaterialCode VARCHAR(50)
);
CREATE TABLE IF NOT EXISTS actiondatalog (
  ActionUDID VARCHAR(50) NOT NULL PRIMARY KEY,
  ActionType INT,
  ActionTime DATETIME,
  ActionAtShopID INT,
  ActionNote TEXT,
  ActionStaffID INT
);
-- The master tables that the sync pages copy into each brand's database.
CREATE TABLE IF NOT EXISTS membergroup (membergroupid INT NOT NULL PRIMARY KEY, membergroupname VARCHAR(100));
CREATE TABLE IF NOT EXISTS members (memberid INT NOT NULL PRIMARY KEY, membername VARCHAR(100));
CREATE TABLE IF NOT EXISTS uddprop (uddpropid INT NOT NULL PRIMARY KEY, uddpropname VARCHAR(100));
CREATE TABLE IF NOT EXISTS uddtype (uddtypeid INT NOT NULL PRIMARY KEY, uddtypename VARCHAR(100));
CREATE TABLE IF NOT EXISTS userdefinedata (userdefinedataid INT NOT NULL PRIMARY KEY, userdefinedataname VARCHAR(100));
CREATE TABLE IF NOT EXISTS userdefinedatagroup (userdefinedatagroupid INT NOT NULL PRIMARY KEY, userdefinedatagroupname VARCHAR(100));
CREATE TABLE IF NOT EXISTS userdefineoption (userdefineoptionid INT NOT NULL PRIMARY KEY, userdefineoptionname VARCHAR(100));
CREATE TABLE IF NOT EXISTS userdefinevalue (userdefinevalueid INT NOT NULL PRIMARY KEY, userdefinevaluename VARCHAR(100));
CREATE TABLE IF NOT EXISTS unitsmall (unitsmallid INT NOT NULL PRIMARY KEY, unitsmallname VARCHAR(100));
CREATE TABLE IF NOT EXISTS unitratio (unitratioid INT NOT NULL PRIMARY KEY, unitrationame VARCHAR(100));
CREATE TABLE IF NOT EXISTS unitlarge (unitlargeid INT NOT NULL PRIMARY KEY, unitlargename VARCHAR(100));
CREATE TABLE IF NOT EXISTS vendorgroup (vendorgroupid INT NOT NULL PRIMARY KEY, vendorgroupname VARCHAR(100));
CREATE TABLE IF NOT EXISTS vendors (vendorid INT NOT NULL PRIMARY KEY, vendorname VARCHAR(100));
