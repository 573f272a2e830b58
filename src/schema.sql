CREATE TABLE documenttype (DocumentTypeID INT, ShopID INT, LangID INT, DocumentTypeName VARCHAR(100), CalculateStandardProfitLoss INT, MovementInStock INT);
CREATE TABLE document (DocumentID INT, ShopID INT, DocumentTypeID INT, ProductLevelID INT, ToInvID INT, DocumentStatus INT, DocumentDate DATE, DocumentMonth INT, DocumentYear INT, DocumentNumber INT, VendorID INT, VendorGroupID INT, VendorShopID INT, ApproveBy INT, InputBy INT);
CREATE TABLE docdetail (DocumentID INT, ShopID INT, ProductID INT, ProductUnit INT);
CREATE TABLE materials (MaterialID INT, MaterialName VARCHAR(100));
CREATE TABLE UnitSmall (UnitSmallID INT, UnitSmallName VARCHAR(100));
CREATE TABLE Vendors (VendorID INT, VendorGroupID INT, ShopID INT, VendorName VARCHAR(100));
CREATE TABLE Staffs (StaffID INT, StaffFirstName VARCHAR(100), StaffLastName VARCHAR(100));
