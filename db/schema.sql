-- Inventory database: tables, views, procedures and functions (T-SQL). Batches are separated by GO lines.
CREATE TABLE tblINVItemMaster (
  SKU nvarchar(50) NOT NULL PRIMARY KEY,
  FinCenter nvarchar(50) NULL,
  Description nvarchar(255) NULL,
  Type nvarchar(20) NULL,
  AverageCost decimal(19,4) NULL DEFAULT 0,
  LowestCost decimal(19,4) NULL DEFAULT 0,
  HighestCost decimal(19,4) NULL DEFAULT 0,
  LastCost decimal(19,4) NULL DEFAULT 0,
  RRP decimal(19,4) NULL DEFAULT 0,
  UOM nvarchar(50) NULL,
  SupplierRoleID int NULL,
  SupplierName nvarchar(255) NULL,
  DefaultImgID int NULL,
  Status nvarchar(20) NULL,
  BaseCurrency nvarchar(10) NULL,
  CreatedBy int NULL,
  CreatedDate datetime NOT NULL DEFAULT GETDATE(),
  ModifiedBy int NULL,
  ModifiedDate datetime NULL,
  UDF0 nvarchar(500) NULL, UDF1 nvarchar(500) NULL, UDF2 nvarchar(500) NULL, UDF3 nvarchar(500) NULL, UDF4 nvarchar(500) NULL,
  UDF5 nvarchar(500) NULL DEFAULT 'False', UDF6 nvarchar(500) NULL, UDF7 nvarchar(500) NULL, UDF8 nvarchar(500) NULL, UDF9 nvarchar(500) NULL,
  Size nvarchar(50) NULL,
  PLU nvarchar(50) NULL,
  Barcode nvarchar(50) NULL
)
GO
CREATE TABLE tblINVMovementMaster (
  MovementID nvarchar(50) NOT NULL PRIMARY KEY,
  RecDate datetime NOT NULL,
  LocationID int NOT NULL,
  SubLocation nvarchar(50) NULL,
  Type nvarchar(1) NOT NULL,
  Status nvarchar(1) NOT NULL DEFAULT 'P',
  MovementIDRef nvarchar(50) NULL,
  Ref1 nvarchar(100) NULL, Ref2 nvarchar(100) NULL, Ref3 nvarchar(100) NULL, Ref4 nvarchar(100) NULL, Ref5 nvarchar(100) NULL,
  Remarks nvarchar(500) NULL,
  DeliveryRoleID int NULL,
  DeliveryAddress nvarchar(500) NULL,
  AutoPrint int NULL,
  CreatedBy int NULL,
  CreatedDate datetime NULL DEFAULT GETDATE(),
  ModifiedBy int NULL,
  ModifiedDate datetime NULL,
  MoveMethod nvarchar(200) NULL
)
GO
-- Line_No is per movement; inserts that give none get 0 until spINV_ReCalculateLineNo numbers them.
CREATE TABLE tblINVMovementDetails (
  DetailID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  MovementID nvarchar(50) NOT NULL,
  Line_No smallint NOT NULL DEFAULT 0,
  SKU nvarchar(50) NOT NULL,
  Qty decimal(18,4) NOT NULL DEFAULT 0,
  Remarks nvarchar(500) NULL,
  Cost decimal(19,4) NULL,
  ParentLineNo smallint NULL DEFAULT 0,
  ParentSKU nvarchar(50) NULL DEFAULT '',
  Depth int NULL DEFAULT 0,
  RefQty decimal(18,4) NULL
)
GO
CREATE TABLE tblINVItemImages (
  ImgID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  SKU nvarchar(50) NOT NULL,
  FilePath nvarchar(500) NULL,
  FileName nvarchar(255) NULL,
  FileExt nvarchar(10) NULL,
  Description nvarchar(255) NULL,
  CreatedBy int NULL,
  CreatedDate datetime NULL DEFAULT GETDATE(),
  ModifiedBy int NULL,
  ModifiedDate datetime NULL
)
GO
CREATE TABLE tblINVItemRelationship (
  ID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  ParentSKU nvarchar(50) NOT NULL,
  ChildSKU nvarchar(50) NOT NULL,
  Type nvarchar(2) NOT NULL,
  ParentQty decimal(18,4) NULL DEFAULT 1,
  ChildQty decimal(18,4) NULL DEFAULT 1,
  ActiveBit bit NOT NULL DEFAULT 1
)
GO
CREATE TABLE tblINVItemReorder (
  SKU nvarchar(50) NOT NULL,
  LocationID int NOT NULL,
  ReorderQty decimal(18,4) NULL,
  PRIMARY KEY (SKU, LocationID)
)
GO
CREATE TABLE tblINVLocations (
  LocationID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  Type nvarchar(10) NULL,
  Name nvarchar(100) NULL,
  Address nvarchar(500) NULL,
  CreatedBy int NULL,
  CreatedDate datetime NULL DEFAULT GETDATE(),
  ModifiedBy int NULL,
  ModifiedDate datetime NULL
)
GO
CREATE TABLE tblINVLookup (
  LookupCat nvarchar(50) NOT NULL,
  LookupKey nvarchar(50) NOT NULL,
  Description nvarchar(max) NULL,
  DispOrder int NULL,
  PRIMARY KEY (LookupCat, LookupKey)
)
GO
CREATE TABLE tblINVFieldMap (
  RefFieldID nvarchar(50) NOT NULL PRIMARY KEY,
  FieldName nvarchar(100) NULL,
  FieldNameMask nvarchar(100) NULL,
  FieldType int NULL,
  FieldData nvarchar(max) NULL,
  DispOrder int NULL,
  Categories nvarchar(500) NULL,
  GetUDFList bit NOT NULL DEFAULT 1
)
GO
CREATE TABLE tblINVShortlist (
  ShortlistID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  LoginID int NOT NULL,
  SKU nvarchar(50) NOT NULL,
  SearchID int NOT NULL DEFAULT 0,
  Qty int NULL DEFAULT 1
)
GO
CREATE TABLE tblINVSalesList (
  SLID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  Description nvarchar(255) NULL,
  Type nvarchar(20) NULL,
  Target nvarchar(max) NULL
)
GO
CREATE TABLE tblINVSalesListFor (
  SLID int NOT NULL PRIMARY KEY,
  LocationID int NULL,
  ForTagName nvarchar(100) NULL,
  ActiveFrom datetime NOT NULL DEFAULT GETDATE(),
  ActiveTo datetime NULL,
  Priority int NOT NULL DEFAULT 0
)
GO
CREATE TABLE tblINVSalesListDetails (
  SLID int NOT NULL,
  SKU nvarchar(50) NOT NULL,
  UOM nvarchar(50) NULL,
  UnitPrice decimal(19,4) NULL DEFAULT 0,
  DiscountAmt decimal(19,4) NULL,
  DiscountPct decimal(9,4) NULL,
  PRIMARY KEY (SLID, SKU)
)
GO
CREATE TABLE tblInvTabs (
  TabID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  TabName nvarchar(100) NOT NULL,
  TabKey nvarchar(50) NOT NULL,
  URL nvarchar(500) NOT NULL,
  Disabled bit NOT NULL DEFAULT 0,
  Css nvarchar(200) NULL,
  Js nvarchar(max) NULL,
  Category nvarchar(50) NOT NULL,
  DispOrder int NOT NULL DEFAULT 0
)
GO
CREATE TABLE tblINVTempMovementImport (
  RowNo int NOT NULL,
  SKU nvarchar(50) NULL,
  RefID nvarchar(50) NULL,
  Qty decimal(18,4) NULL,
  Remarks nvarchar(500) NULL,
  ImportRemarks nvarchar(100) NULL
)
GO
-- Item master import staging table (named by tblINVLookup ImportSetup/TableName).
CREATE TABLE tblINVItemMasterImport (
  RowNo int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  ImportID int NOT NULL DEFAULT 0,
  SKU nvarchar(50) NULL,
  Description nvarchar(255) NULL,
  Type nvarchar(20) NULL,
  UOM nvarchar(50) NULL,
  Status nvarchar(20) NULL,
  LastCost decimal(19,4) NULL,
  RRP decimal(19,4) NULL,
  SupplierName nvarchar(255) NULL,
  Barcode nvarchar(50) NULL,
  ImportRemarks nvarchar(200) NOT NULL DEFAULT ''
)
GO
-- Tables of the other modules (documents, receipts, contacts, finance centres, sign-in, printing).
CREATE TABLE tblComDocument (
  DocID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  DocName nvarchar(255) NULL,
  FileName nvarchar(255) NULL,
  FilePath nvarchar(500) NULL,
  RefType nvarchar(50) NULL,
  RefID nvarchar(50) NULL,
  CreatedBy int NULL,
  CreatedDate datetime NULL DEFAULT GETDATE()
)
GO
CREATE TABLE tblBPRecMain (
  RecID nvarchar(50) NOT NULL PRIMARY KEY,
  RecType nvarchar(10) NULL,
  RecDate datetime NULL,
  Organisation nvarchar(255) NULL
)
GO
CREATE TABLE tblBPRecItems (
  RecItemID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  RecID nvarchar(50) NOT NULL,
  Line_No smallint NULL,
  MovementID nvarchar(50) NULL,
  RefRecID nvarchar(50) NULL
)
GO
CREATE TABLE tblCtcPRoles (
  RoleID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  RoleType nvarchar(20) NULL,
  DisplayName nvarchar(200) NULL,
  FirstName nvarchar(100) NULL,
  LastName nvarchar(100) NULL,
  Organisation nvarchar(200) NULL,
  Phone nvarchar(50) NULL,
  Email nvarchar(200) NULL,
  Address nvarchar(500) NULL,
  Suburb nvarchar(100) NULL,
  State nvarchar(50) NULL,
  PostCode nvarchar(20) NULL,
  Country nvarchar(100) NULL,
  ContactGroup nvarchar(100) NULL
)
GO
CREATE TABLE tblFinCenters (
  FinCenter nvarchar(50) NOT NULL PRIMARY KEY,
  Description nvarchar(100) NULL,
  DispOrder int NULL,
  IsDefault bit NOT NULL DEFAULT 0
)
GO
CREATE TABLE tblSecLoginRoles (
  LoginID int NOT NULL,
  RoleName nvarchar(50) NOT NULL,
  PRIMARY KEY (LoginID, RoleName)
)
GO
CREATE TABLE tblPrintReports (
  ReportKey nvarchar(50) NOT NULL PRIMARY KEY,
  ReportName nvarchar(200) NULL,
  SqlText nvarchar(max) NULL
)
GO
CREATE TABLE tblPrintJobs (
  PrintJobID int IDENTITY(1,1) NOT NULL PRIMARY KEY,
  ReportKey nvarchar(50) NOT NULL,
  LoginID int NULL,
  Params nvarchar(max) NULL,
  Status nvarchar(20) NOT NULL DEFAULT 'Queued',
  OutputFile nvarchar(500) NULL,
  Message nvarchar(500) NULL,
  CreatedDate datetime NULL DEFAULT GETDATE()
)
GO
CREATE VIEW vwCtcPRoles AS
SELECT RoleID, DisplayName, RoleType, FirstName, LastName, Organisation, Phone, Email, Address, Suburb, State, PostCode, Country, ContactGroup
FROM tblCtcPRoles
GO
CREATE VIEW vwINVItemMaster AS
SELECT SKU, Description AS ItemDesc, Type, Status, UOM, Barcode, RRP, DefaultImgID FROM tblINVItemMaster
GO
CREATE VIEW vwINVItemRelationship AS
SELECT R.ID AS RelID, R.ParentSKU, P.Description AS ParentDesc, R.ParentQty, P.UOM AS PUOM,
  R.ChildSKU, C.Description AS ChildDesc, R.ChildQty, C.UOM AS CUOM,
  ISNULL(LT.Description, R.Type) AS Type, ISNULL(LA.Description, '') AS Status
FROM tblINVItemRelationship R
  LEFT OUTER JOIN tblINVItemMaster P ON P.SKU = R.ParentSKU
  LEFT OUTER JOIN tblINVItemMaster C ON C.SKU = R.ChildSKU
  LEFT OUTER JOIN tblINVLookup LT ON LT.LookupCat = 'ItemRelType' AND LT.LookupKey = R.Type
  LEFT OUTER JOIN tblINVLookup LA ON LA.LookupCat = 'ItemRelActive' AND LA.LookupKey = CASE WHEN R.ActiveBit = 1 THEN '1' ELSE '0' END
GO
-- Next SKU for a prefix: AppSettings SKUFORMAT with {pf} = prefix, {yyyy}/{MM} from the date, and the
-- trailing run of 0s as the counter (one more than the highest numeric counter among SKUs of that form).
CREATE FUNCTION dbo.fnINV_GetNextSKU (@Prefix nvarchar(20), @ThisDate datetime)
RETURNS nvarchar(50)
AS
BEGIN
  DECLARE @f nvarchar(100), @d nvarchar(8), @n int, @pre nvarchar(100), @next int
  SELECT @f = Description FROM tblINVLookup WHERE LookupCat = 'AppSettings' AND LookupKey = 'SKUFORMAT'
  IF ISNULL(@f, '') = '' RETURN ''
  SET @d = CONVERT(nvarchar(8), ISNULL(@ThisDate, GETDATE()), 112)
  SET @f = REPLACE(REPLACE(REPLACE(@f, '{pf}', ISNULL(@Prefix, '')), '{yyyy}', LEFT(@d, 4)), '{MM}', SUBSTRING(@d, 5, 2))
  SET @n = CASE WHEN RIGHT(@f, 8) = '00000000' THEN 8 WHEN RIGHT(@f, 7) = '0000000' THEN 7 WHEN RIGHT(@f, 6) = '000000' THEN 6
    WHEN RIGHT(@f, 5) = '00000' THEN 5 WHEN RIGHT(@f, 4) = '0000' THEN 4 WHEN RIGHT(@f, 3) = '000' THEN 3
    WHEN RIGHT(@f, 2) = '00' THEN 2 WHEN RIGHT(@f, 1) = '0' THEN 1 ELSE 0 END
  IF @n = 0 RETURN ''
  SET @pre = LEFT(@f, LEN(@f) - @n)
  SELECT @next = MAX(CAST(RIGHT(SKU, @n) AS int)) FROM tblINVItemMaster
    WHERE SKU LIKE @pre + '%' AND LEN(SKU) = LEN(@f) AND RIGHT(SKU, @n) NOT LIKE '%[^0-9]%'
  SET @next = ISNULL(@next, 0) + 1
  RETURN @pre + RIGHT(RIGHT(@f, @n) + CAST(@next AS nvarchar(20)), @n)
END
GO
-- Comma list of the item-master columns that user-defined fields are kept in.
CREATE FUNCTION dbo.fnINV_GetUDFList ()
RETURNS nvarchar(max)
AS
BEGIN
  DECLARE @UDFs nvarchar(max)
  SELECT @UDFs = COALESCE(@UDFs + ', ', '') + RefFieldID FROM tblINVFieldMap WHERE GetUDFList = 1 ORDER BY DispOrder
  RETURN ISNULL(@UDFs, '')
END
GO
-- A login may edit items when the InventorySecSetting row ADMIN or ITEMEDIT names it: Description is a
-- '|'-separated list of login IDs, role names (tblSecLoginRoles) or {Everyone}.
CREATE FUNCTION dbo.fnInv_CanEditItemMaster (@LoginID int)
RETURNS int
AS
BEGIN
  IF EXISTS (SELECT 1 FROM tblINVLookup L WHERE L.LookupCat = 'InventorySecSetting' AND L.LookupKey IN ('ADMIN', 'ITEMEDIT')
    AND ('|' + ISNULL(L.Description, '') + '|' LIKE '%|{Everyone}|%'
      OR '|' + ISNULL(L.Description, '') + '|' LIKE '%|' + CAST(@LoginID AS nvarchar(20)) + '|%'
      OR EXISTS (SELECT 1 FROM tblSecLoginRoles R WHERE R.LoginID = @LoginID AND '|' + ISNULL(L.Description, '') + '|' LIKE '%|' + R.RoleName + '|%')))
    RETURN 1
  RETURN 0
END
GO
-- The code of an item may change while nothing but its images, relationships and the default sales
-- list (which the rename carries along) refers to it.
CREATE FUNCTION dbo.fnInv_CanEditSKU (@SKU nvarchar(50))
RETURNS bit
AS
BEGIN
  DECLARE @SLID int
  SELECT @SLID = CAST(Description AS int) FROM tblINVLookup WHERE LookupCat = 'AppSettings' AND LookupKey = 'DEFAULTSALESLISTID'
  IF EXISTS (SELECT 1 FROM tblINVMovementDetails WHERE SKU = @SKU) RETURN 0
  IF EXISTS (SELECT 1 FROM tblINVItemReorder WHERE SKU = @SKU) RETURN 0
  IF EXISTS (SELECT 1 FROM tblINVSalesListDetails WHERE SKU = @SKU AND SLID <> ISNULL(@SLID, 0)) RETURN 0
  RETURN 1
END
GO
-- An item may be deleted only when it exists and nothing refers to it (the delete removes no dependents).
CREATE FUNCTION dbo.fnInv_CanDeleteSKU (@SKU nvarchar(50))
RETURNS bit
AS
BEGIN
  DECLARE @SLID int
  SELECT @SLID = CAST(Description AS int) FROM tblINVLookup WHERE LookupCat = 'AppSettings' AND LookupKey = 'DEFAULTSALESLISTID'
  IF NOT EXISTS (SELECT 1 FROM tblINVItemMaster WHERE SKU = @SKU) RETURN 0
  IF EXISTS (SELECT 1 FROM tblINVMovementDetails WHERE SKU = @SKU) RETURN 0
  IF EXISTS (SELECT 1 FROM tblINVItemRelationship WHERE ParentSKU = @SKU OR ChildSKU = @SKU) RETURN 0
  IF EXISTS (SELECT 1 FROM tblINVItemReorder WHERE SKU = @SKU) RETURN 0
  IF EXISTS (SELECT 1 FROM tblINVSalesListDetails WHERE SKU = @SKU AND SLID <> ISNULL(@SLID, 0)) RETURN 0
  RETURN 1
END
GO
-- Numbers the lines of a movement 1..n in their current order (lines still at 0 go last, in insert
-- order) and moves ParentLineNo of generated lines along with their parent line.
CREATE PROCEDURE dbo.spINV_ReCalculateLineNo @MovementID nvarchar(50), @LineNo int
AS
BEGIN
  UPDATE tblINVMovementDetails SET ParentLineNo = N.NewNo
  FROM tblINVMovementDetails D INNER JOIN (
    SELECT P.Line_No AS OldNo, P.SKU, COUNT(*) AS NewNo
    FROM tblINVMovementDetails P INNER JOIN tblINVMovementDetails B ON B.MovementID = P.MovementID
      AND (CASE WHEN B.Line_No > 0 THEN B.Line_No ELSE 32000 END < CASE WHEN P.Line_No > 0 THEN P.Line_No ELSE 32000 END
        OR (CASE WHEN B.Line_No > 0 THEN B.Line_No ELSE 32000 END = CASE WHEN P.Line_No > 0 THEN P.Line_No ELSE 32000 END AND B.DetailID <= P.DetailID))
    WHERE P.MovementID = @MovementID AND P.Line_No > 0
    GROUP BY P.DetailID, P.Line_No, P.SKU) N ON D.ParentLineNo = N.OldNo AND D.ParentSKU = N.SKU
  WHERE D.MovementID = @MovementID AND D.ParentLineNo > 0
  UPDATE tblINVMovementDetails SET Line_No = N.NewNo
  FROM tblINVMovementDetails D INNER JOIN (
    SELECT P.DetailID, COUNT(*) AS NewNo
    FROM tblINVMovementDetails P INNER JOIN tblINVMovementDetails B ON B.MovementID = P.MovementID
      AND (CASE WHEN B.Line_No > 0 THEN B.Line_No ELSE 32000 END < CASE WHEN P.Line_No > 0 THEN P.Line_No ELSE 32000 END
        OR (CASE WHEN B.Line_No > 0 THEN B.Line_No ELSE 32000 END = CASE WHEN P.Line_No > 0 THEN P.Line_No ELSE 32000 END AND B.DetailID <= P.DetailID))
    WHERE P.MovementID = @MovementID
    GROUP BY P.DetailID) N ON D.DetailID = N.DetailID
END
GO
-- Adds a line with the next line number; with @AddRemoveRelItems = 1 also a line for each active
-- related item (PC: the children, CP: the parents) in proportion. Returns the line number (0 = failed).
CREATE PROCEDURE dbo.spINV_AddSKU @MovementID nvarchar(50), @SKU nvarchar(50), @Qty decimal(18,4), @ParentSKU nvarchar(50),
  @ParentLineNo int, @AddRemoveRelItems int, @Depth int, @Remarks nvarchar(500), @Out_LineNo smallint OUTPUT
AS
BEGIN
  DECLARE @Line int
  SET @Out_LineNo = 0
  IF NOT EXISTS (SELECT 1 FROM tblINVMovementMaster WHERE MovementID = @MovementID) RETURN
  IF NOT EXISTS (SELECT 1 FROM tblINVItemMaster WHERE SKU = @SKU) RETURN
  IF EXISTS (SELECT 1 FROM tblINVMovementDetails WHERE MovementID = @MovementID AND Line_No = 0)
    EXEC dbo.spINV_ReCalculateLineNo @MovementID, 0
  SELECT @Line = ISNULL(MAX(Line_No), 0) + 1 FROM tblINVMovementDetails WHERE MovementID = @MovementID
  INSERT INTO tblINVMovementDetails (MovementID, Line_No, SKU, Qty, Remarks, ParentLineNo, ParentSKU, Depth)
    VALUES (@MovementID, @Line, @SKU, ISNULL(@Qty, 0), ISNULL(@Remarks, ''), ISNULL(@ParentLineNo, 0), ISNULL(@ParentSKU, ''), ISNULL(@Depth, 0))
  SET @Out_LineNo = @Line
  IF ISNULL(@AddRemoveRelItems, 0) <> 0
    INSERT INTO tblINVMovementDetails (MovementID, Line_No, SKU, Qty, Remarks, ParentLineNo, ParentSKU, Depth, RefQty)
    SELECT @MovementID,
      @Line + (SELECT COUNT(*) FROM tblINVItemRelationship R2 WHERE R2.ActiveBit = 1 AND R2.ParentQty <> 0 AND R2.ChildQty <> 0
        AND ((R2.Type = 'PC' AND R2.ParentSKU = @SKU) OR (R2.Type = 'CP' AND R2.ChildSKU = @SKU)) AND R2.ID <= R.ID),
      CASE WHEN R.Type = 'PC' THEN R.ChildSKU ELSE R.ParentSKU END,
      CASE WHEN R.Type = 'PC' THEN ISNULL(@Qty, 0) * R.ChildQty / R.ParentQty ELSE ISNULL(@Qty, 0) * R.ParentQty / R.ChildQty END,
      ISNULL(@Remarks, ''), @Line, @SKU, ISNULL(@Depth, 0) + 1, ISNULL(@Qty, 0)
    FROM tblINVItemRelationship R
    WHERE R.ActiveBit = 1 AND R.ParentQty <> 0 AND R.ChildQty <> 0
      AND ((R.Type = 'PC' AND R.ParentSKU = @SKU) OR (R.Type = 'CP' AND R.ChildSKU = @SKU))
END
GO
-- Reports whether the movement may take @Qty of the SKU: the sign follows the movement type (O takes
-- stock out, I brings it in, A as given); stock at the movement's location (all but cancelled
-- movements) may not go below zero.
CREATE PROCEDURE dbo.spINV_IsAvailableStock @MovementID nvarchar(50), @SKU nvarchar(50), @Qty decimal(18,4),
  @Success bit OUTPUT, @ReturnMsg nvarchar(150) OUTPUT
AS
BEGIN
  DECLARE @Type nvarchar(1), @Loc int, @Q decimal(18,4), @Bal decimal(18,4)
  SET @Success = 0
  SET @ReturnMsg = ''
  SELECT @Type = Type, @Loc = LocationID FROM tblINVMovementMaster WHERE MovementID = @MovementID
  IF @Type IS NULL
  BEGIN
    SET @ReturnMsg = 'Movement ' + ISNULL(@MovementID, '') + ' not found'
    RETURN
  END
  IF NOT EXISTS (SELECT 1 FROM tblINVItemMaster WHERE SKU = @SKU)
  BEGIN
    SET @ReturnMsg = 'SKU ' + ISNULL(@SKU, '') + ' not found'
    RETURN
  END
  SET @Q = CASE WHEN @Type = 'O' THEN -ABS(ISNULL(@Qty, 0)) WHEN @Type = 'I' THEN ABS(ISNULL(@Qty, 0)) ELSE ISNULL(@Qty, 0) END
  IF @Q < 0
  BEGIN
    SELECT @Bal = SUM(MD.Qty) FROM tblINVMovementDetails MD INNER JOIN tblINVMovementMaster MM ON MM.MovementID = MD.MovementID
      WHERE MM.LocationID = @Loc AND MM.Status <> 'X' AND MD.SKU = @SKU
    IF ISNULL(@Bal, 0) + @Q < 0
    BEGIN
      SET @ReturnMsg = 'Not enough stock of ' + @SKU + ' (available: ' + CAST(CAST(ISNULL(@Bal, 0) AS decimal(18,2)) AS nvarchar(30)) + ')'
      RETURN
    END
  END
  SET @Success = 1
END
GO
-- Adds @Qty to the SKU's own line in the movement (@LineNo 0: find it; none: add one through
-- spINV_AddSKU) or replaces it (@AppendQty 0). The sign follows the movement type as in
-- spINV_IsAvailableStock; related lines follow their relationship ratios.
CREATE PROCEDURE dbo.spINV_UpdateSKU @MovementID nvarchar(50), @LineNo int, @SKU nvarchar(50), @Qty decimal(18,4),
  @AppendQty int, @AddRemoveRelItems int, @Remarks nvarchar(500), @Cost nvarchar(50), @outLineNo smallint OUTPUT
AS
BEGIN
  DECLARE @Type nvarchar(1), @Q decimal(18,4), @Line int, @Old decimal(18,4), @New decimal(18,4), @L smallint
  SET @outLineNo = 0
  SELECT @Type = Type FROM tblINVMovementMaster WHERE MovementID = @MovementID
  IF @Type IS NULL RETURN
  SET @Q = CASE WHEN @Type = 'O' THEN -ABS(ISNULL(@Qty, 0)) WHEN @Type = 'I' THEN ABS(ISNULL(@Qty, 0)) ELSE ISNULL(@Qty, 0) END
  IF EXISTS (SELECT 1 FROM tblINVMovementDetails WHERE MovementID = @MovementID AND Line_No = 0)
    EXEC dbo.spINV_ReCalculateLineNo @MovementID, 0
  IF ISNULL(@LineNo, 0) > 0
    SELECT @Line = MIN(Line_No) FROM tblINVMovementDetails WHERE MovementID = @MovementID AND Line_No = @LineNo AND SKU = @SKU
  ELSE
    SELECT @Line = MIN(Line_No) FROM tblINVMovementDetails WHERE MovementID = @MovementID AND SKU = @SKU AND ISNULL(ParentLineNo, 0) = 0
  IF @Line IS NULL
  BEGIN
    EXEC dbo.spINV_AddSKU @MovementID, @SKU, @Q, '', 0, @AddRemoveRelItems, 0, @Remarks, @Out_LineNo = @L OUTPUT
    SET @Line = @L
  END
  ELSE
  BEGIN
    SELECT @Old = Qty FROM tblINVMovementDetails WHERE MovementID = @MovementID AND Line_No = @Line AND SKU = @SKU
    SET @New = CASE WHEN ISNULL(@AppendQty, 0) <> 0 THEN ISNULL(@Old, 0) + @Q ELSE @Q END
    UPDATE tblINVMovementDetails SET Qty = @New, Remarks = CASE WHEN ISNULL(@Remarks, '') = '' THEN Remarks ELSE @Remarks END
      WHERE MovementID = @MovementID AND Line_No = @Line AND SKU = @SKU
    IF ISNULL(@AddRemoveRelItems, 0) <> 0
    BEGIN
      UPDATE tblINVMovementDetails SET Qty = @New * R.ChildQty / R.ParentQty
      FROM tblINVMovementDetails D INNER JOIN tblINVItemRelationship R ON R.Type = 'PC' AND R.ParentSKU = @SKU AND R.ChildSKU = D.SKU AND R.ParentQty <> 0
      WHERE D.MovementID = @MovementID AND D.ParentLineNo = @Line AND D.ParentSKU = @SKU
      UPDATE tblINVMovementDetails SET Qty = @New * R.ParentQty / R.ChildQty
      FROM tblINVMovementDetails D INNER JOIN tblINVItemRelationship R ON R.Type = 'CP' AND R.ChildSKU = @SKU AND R.ParentSKU = D.SKU AND R.ChildQty <> 0
      WHERE D.MovementID = @MovementID AND D.ParentLineNo = @Line AND D.ParentSKU = @SKU
    END
  END
  IF ISNULL(@Line, 0) > 0 AND LEN(ISNULL(@Cost, '')) > 0
    UPDATE tblINVMovementDetails SET Cost = CAST(REPLACE(REPLACE(@Cost, '$', ''), ',', '') AS decimal(19,4))
      WHERE MovementID = @MovementID AND Line_No = @Line AND SKU = @SKU
  SET @outLineNo = ISNULL(@Line, 0)
END
GO
-- Removes a line (@LineNo 0: the SKU's first line) and, with @DeleteRelated = 1, the lines generated from it.
CREATE PROCEDURE dbo.spINV_DeleteSKU @MovementID nvarchar(50), @LineNo int, @SKU nvarchar(50), @DeleteRelated int
AS
BEGIN
  DECLARE @Line int
  SET @Line = @LineNo
  IF ISNULL(@Line, 0) = 0
    SELECT @Line = MIN(Line_No) FROM tblINVMovementDetails WHERE MovementID = @MovementID AND SKU = @SKU
  IF @Line IS NULL RETURN
  IF ISNULL(@DeleteRelated, 0) <> 0 AND @Line > 0
    DELETE FROM tblINVMovementDetails WHERE MovementID = @MovementID AND ParentLineNo = @Line AND ParentSKU = @SKU
  DELETE FROM tblINVMovementDetails WHERE MovementID = @MovementID AND Line_No = @Line AND SKU = @SKU
END
GO
-- Item list for the item picker pages: @Type and @Category (item status) filter when given; @ImgID
-- is the thumbnail size number put into ThumbURL.
CREATE PROCEDURE dbo.spINV_GetItemMasterList @Type nvarchar(20), @Category nvarchar(20), @ImgID nvarchar(10)
AS
BEGIN
  SELECT IM.SKU, IM.Description, IM.Type, ITT.Description AS TypeDesc, IM.Status, ITS.Description AS StatusDesc, IM.UOM,
    IM.LastCost, IM.RRP, IM.DefaultImgID,
    CASE WHEN ISNULL(IM.DefaultImgID, 0) > 0 THEN 'DownloadImage.aspx?ImgID=' + CAST(IM.DefaultImgID AS nvarchar(20))
      + '&ThumbNailID=' + ISNULL(@ImgID, '') ELSE '' END AS ThumbURL
  FROM tblINVItemMaster IM
    LEFT OUTER JOIN tblINVLookup ITT ON ITT.LookupCat = 'ItemType' AND ITT.LookupKey = IM.Type
    LEFT OUTER JOIN tblINVLookup ITS ON ITS.LookupCat = 'ItemStatus' AND ITS.LookupKey = IM.Status
  WHERE (ISNULL(@Type, '') = '' OR IM.Type = @Type) AND (ISNULL(@Category, '') = '' OR IM.Status = @Category)
  ORDER BY IM.Description, IM.SKU
END
GO
-- Stock in hand per SKU at a location (confirmed and delivered movements), in the column layout of
-- the movement upload sheet (LocationID, SKU, Quantity, Remarks). @SKU filters when given.
CREATE PROCEDURE dbo.spINV_GetBalanceAtLocation @LocationID int, @SKU nvarchar(50)
AS
BEGIN
  SELECT MM.LocationID, MD.SKU, IM.Description, IM.UOM, SUM(MD.Qty) AS Balance, 0 AS Quantity, '' AS Remarks
  FROM tblINVMovementMaster MM
    INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID
    INNER JOIN tblINVItemMaster IM ON IM.SKU = MD.SKU
  WHERE MM.LocationID = @LocationID AND MM.Status IN ('C', 'D') AND (ISNULL(@SKU, '') = '' OR MD.SKU = @SKU)
  GROUP BY MM.LocationID, MD.SKU, IM.Description, IM.UOM
  ORDER BY MD.SKU
END
GO
-- Gives a new item (whose SKU is still the GUID of PreCreateItemMaster) its SKU: next number of
-- SKUFORMAT with the item type as prefix. @OUTSKU is '' when it fails.
CREATE PROCEDURE dbo.spINV_UpdateGUID_SKU @GUID nvarchar(50), @OUTSKU nvarchar(50) OUTPUT
AS
BEGIN
  DECLARE @pf nvarchar(20), @New nvarchar(50)
  SET @OUTSKU = ''
  SELECT @pf = ISNULL(Type, '') FROM tblINVItemMaster WHERE SKU = @GUID
  IF @pf IS NULL RETURN
  IF @pf = '' SET @pf = 'IT'
  SET @New = dbo.fnINV_GetNextSKU(@pf, GETDATE())
  IF ISNULL(@New, '') = '' RETURN
  UPDATE tblINVItemMaster SET SKU = @New WHERE SKU = @GUID
  IF @@ROWCOUNT = 0 RETURN
  UPDATE tblINVItemImages SET SKU = @New WHERE SKU = @GUID
  UPDATE tblINVSalesListDetails SET SKU = @New WHERE SKU = @GUID
  SET @OUTSKU = @New
END
GO
-- A new item gets its row in the default sales list (AppSettings DEFAULTSALESLISTID) at its UOM and RRP.
CREATE TRIGGER trINV_ItemMaster_Insert ON tblINVItemMaster AFTER INSERT
AS
INSERT INTO tblINVSalesListDetails (SLID, SKU, UOM, UnitPrice)
SELECT SL.SLID, i.SKU, i.UOM, ISNULL(i.RRP, 0) FROM inserted i
INNER JOIN tblINVLookup L ON L.LookupCat = 'AppSettings' AND L.LookupKey = 'DEFAULTSALESLISTID'
INNER JOIN tblINVSalesList SL ON SL.SLID = CAST(L.Description AS int)
GO
-- After an item is saved: keeps its row in the default sales list (AppSettings DEFAULTSALESLISTID)
-- in step with the item's UOM and RRP, adding the row for a new item.
CREATE PROCEDURE dbo.spInv_PostUpsertItemMaster @SKU nvarchar(50)
AS
BEGIN
  DECLARE @SLID int
  SELECT @SLID = CAST(Description AS int) FROM tblINVLookup WHERE LookupCat = 'AppSettings' AND LookupKey = 'DEFAULTSALESLISTID'
  IF ISNULL(@SLID, 0) <= 0 RETURN
  IF NOT EXISTS (SELECT 1 FROM tblINVSalesList WHERE SLID = @SLID) RETURN
  IF EXISTS (SELECT 1 FROM tblINVSalesListDetails WHERE SLID = @SLID AND SKU = @SKU)
    UPDATE tblINVSalesListDetails SET UOM = IM.UOM, UnitPrice = ISNULL(IM.RRP, 0)
    FROM tblINVSalesListDetails SLD INNER JOIN tblINVItemMaster IM ON IM.SKU = SLD.SKU
    WHERE SLD.SLID = @SLID AND SLD.SKU = @SKU
  ELSE
    INSERT INTO tblINVSalesListDetails (SLID, SKU, UOM, UnitPrice)
    SELECT @SLID, SKU, UOM, ISNULL(RRP, 0) FROM tblINVItemMaster WHERE SKU = @SKU
END
GO
-- ImportSetup/SPToExecute: adds the staged rows of an import as items and marks each row.
CREATE PROCEDURE dbo.spINV_ImportItemMaster @ImportID int, @LoginID int, @OMsg nvarchar(max) OUTPUT
AS
BEGIN
  DECLARE @n int
  UPDATE tblINVItemMasterImport SET ImportRemarks = 'Missing SKU or type'
    WHERE ImportID = @ImportID AND ImportRemarks = '' AND (ISNULL(SKU, '') = '' OR ISNULL(Type, '') = '')
  UPDATE tblINVItemMasterImport SET ImportRemarks = 'SKU already exists'
    WHERE ImportID = @ImportID AND ImportRemarks = '' AND SKU IN (SELECT SKU FROM tblINVItemMaster)
  INSERT INTO tblINVItemMaster (SKU, Description, Type, UOM, Status, LastCost, RRP, SupplierName, Barcode, CreatedBy)
    SELECT SKU, Description, Type, UOM, ISNULL(Status, 'A'), ISNULL(LastCost, 0), ISNULL(RRP, 0), SupplierName, Barcode, @LoginID
    FROM tblINVItemMasterImport WHERE ImportID = @ImportID AND ImportRemarks = ''
  SET @n = @@ROWCOUNT
  UPDATE tblINVItemMasterImport SET ImportRemarks = 'Imported' WHERE ImportID = @ImportID AND ImportRemarks = ''
  UPDATE tblINVLookup SET Description = 'Completed' WHERE LookupCat = 'ImportStatus' AND LookupKey = 'ItemMasterImport'
  SET @OMsg = CAST(@n AS nvarchar(20)) + ' item(s) imported'
END
GO
