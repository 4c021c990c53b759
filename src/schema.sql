-- The tables that ClsSaleReports reads and writes, with the columns its SQL names.
CREATE TABLE IF NOT EXISTS productlevel (
    ProductLevelID INT NOT NULL PRIMARY KEY,
    ProductLevelCode VARCHAR(50) NOT NULL,
    ProductLevelName VARCHAR(200) NOT NULL,
    ProductLevelOrder INT NOT NULL DEFAULT 0,
    IsShop TINYINT NOT NULL DEFAULT 1,
    Deleted TINYINT NOT NULL DEFAULT 0,
    ShowInReport TINYINT NOT NULL DEFAULT 1
);

CREATE TABLE IF NOT EXISTS summarysalebydate (
    ProductLevelID INT NOT NULL,
    SaleDate DATE NOT NULL,
    SalePrice DECIMAL(18,4) NOT NULL DEFAULT 0,
    ExcludeVAT DECIMAL(18,4) NOT NULL DEFAULT 0,
    ServiceCharge DECIMAL(18,4) NOT NULL DEFAULT 0,
    ServiceChargeVAT DECIMAL(18,4) NOT NULL DEFAULT 0,
    OtherIncome DECIMAL(18,4) NOT NULL DEFAULT 0,
    OtherIncomeVAT DECIMAL(18,4) NOT NULL DEFAULT 0,
    UpdateDate DATETIME NULL
);

CREATE TABLE IF NOT EXISTS producttargetshop (
    ProductLevelID INT NOT NULL,
    TargetDate DATE NOT NULL,
    Target DECIMAL(18,4) NOT NULL DEFAULT 0
);

CREATE TABLE IF NOT EXISTS ProgramPropertyValue (
    ProgramTypeID INT NOT NULL,
    PropertyID INT NOT NULL,
    KeyID INT NOT NULL,
    PropertyValue INT NOT NULL DEFAULT 0,
    PropertyTextValue VARCHAR(200) NULL
);
