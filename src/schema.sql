-- Tables and columns that IdCodeGenerator reads and writes.
CREATE TABLE IDRange (IDRangeTypeID INT, ProductLevelID INT, MinID INT, MaxID INT);
CREATE TABLE ProductGroup (ProductGroupID INT);
CREATE TABLE ProductDept (ProductDeptID INT);
CREATE TABLE Products (ProductID INT);
CREATE TABLE Members (MemberID INT);
CREATE TABLE StaffRole (StaffRoleID INT);
CREATE TABLE Staffs (StaffID INT);
CREATE TABLE ComputerName (ComputerID INT);
CREATE TABLE MaterialGroup (MaterialGroupID INT);
CREATE TABLE MaterialDept (MaterialDeptID INT);
CREATE TABLE Materials (MaterialID INT);
CREATE TABLE UnitLarge (UnitLargeID INT);
CREATE TABLE UnitSmall (UnitSmallID INT);
CREATE TABLE UnitRatio (UnitID INT);
CREATE TABLE Vendors (VendorID INT);
CREATE TABLE ProductPrice (ProductPriceID INT);
CREATE TABLE MemberGroup (MemberGroupID INT, MemberGroupCode VARCHAR(50) NULL);
CREATE TABLE ProductLevel (ProductLevelID INT, ProductLevelCode VARCHAR(50) NULL);
CREATE TABLE Property (MemberCodeSettingType INT, MemberCodeDigit INT, MemberCodeResetType INT,
  MemberCodeYearSetting INT);
CREATE TABLE MaxMemberCode (MemberGroupID INT, MemberMonth INT, MemberYear INT, MaxCodeNumber INT);
CREATE TABLE CodeSettingType (CodeSettingTypeID INT, CodeSettingTypeName VARCHAR(50));
INSERT INTO CodeSettingType VALUES (0, 'Manual'), (1, 'YearMonth'), (2, 'MonthYear'), (3, 'YearOnly'),
  (4, 'NoYearMonth'), (5, 'ShopCode'), (6, 'ManualAllInteger');
CREATE TABLE CodeResetType (CodeResetTypeID INT, CodeResetTypeName VARCHAR(50));
INSERT INTO CodeResetType VALUES (0, 'NoReset'), (1, 'ResetEveryMonth'), (2, 'ResetEveryYear');
CREATE TABLE MemberFrontAddData (ID INT, Required INT);
CREATE TABLE MemberFrontUDD (UDDID INT, Ordering INT, Required INT);
CREATE TABLE UserDefineData (UDDID INT, UDDName VARCHAR(50) NULL, UDDTypeID INT, Deleted INT);
CREATE TABLE UserDefineOption (OptionID INT, UDDID INT, OptionName VARCHAR(50));
