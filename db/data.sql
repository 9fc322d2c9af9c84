-- Settings, lookups and a small set of sample rows. @@RUNDIR@@ is replaced by the run folder when loading.
INSERT INTO tblINVLookup (LookupCat, LookupKey, Description, DispOrder) VALUES
('AppSettings', 'SKUFORMAT', '{pf}-00000', 1),
('AppSettings', 'MIDFORMAT', '{pf}yyMM-0000', 2),
('AppSettings', 'CHILDSKUFORMAT', '{pf}-00000-000', 3),
('AppSettings', 'LINENOFORMAT', '000', 4),
('AppSettings', 'IMGDIR', '@@RUNDIR@@/images', 5),
('AppSettings', 'LOGDIR', '@@RUNDIR@@/logs', 6),
('AppSettings', 'NOIMAGEFILE', 'NoImage.gif', 7),
('AppSettings', 'NOIMAGEFILEEXT', '.gif', 8),
('AppSettings', 'IMAGEEXTREGEX', '^\.(bmp|jpe?g|gif|png|tiff?)$', 9),
('AppSettings', 'DEFAULTSALESLISTID', '1', 10),
('AppSettings', 'DEFAULTSALESLISTTARGET', '{Everyone}', 11),
('AppSettings', 'DEBUGLEVEL', '1', 12),
('ThumbNailSizes', 'H1', '60', 1), ('ThumbNailSizes', 'W1', '60', 2),
('ThumbNailSizes', 'H2', '120', 3), ('ThumbNailSizes', 'W2', '120', 4),
('ThumbNailSizes', 'H3', '200', 5), ('ThumbNailSizes', 'W3', '200', 6),
('ItemType', 'WN', 'Wine', 1), ('ItemType', 'SP', 'Spirits', 2), ('ItemType', 'BR', 'Beer', 3),
('ItemType', 'FD', 'Food', 4), ('ItemType', 'GN', 'General', 5),
('ItemStatus', 'A', 'Active', 1), ('ItemStatus', 'I', 'Inactive', 2), ('ItemStatus', 'D', 'Discontinued', 3),
('UOM', 'Each', 'Each', 1), ('UOM', '375ml', '375ml', 2), ('UOM', '700ml', '700ml', 3),
('UOM', '750ml', '750ml', 4), ('UOM', '1000ml', '1000ml', 5),
('MovementType', 'I', 'Incoming', 1), ('MovementType', 'O', 'Outgoing', 2),
('MovementType', 'T', 'Transfer', 3), ('MovementType', 'A', 'Adjustment', 4),
('MovementStatus', 'P', 'Pending', 0), ('MovementStatus', 'C', 'Confirmed', 0),
('MovementStatus', 'D', 'Delivered', 1), ('MovementStatus', 'X', 'Cancelled', 2),
('FieldRef', 'Barcode', 'Barcode', 1),
('ItemRelType', 'PC', 'Parent to child', 1), ('ItemRelType', 'CP', 'Child to parent', 2),
('ItemRelActive', '1', 'Active', 1), ('ItemRelActive', '0', 'Inactive', 2),
('ItemRelCP', 'AllowTypes', 'WN|SP|BR|FD|GN', 1),
('ItemRelPC', 'AllowTypes', 'WN|SP|BR|FD|GN', 1),
('InventorySecSetting', 'ADMIN', 'InvAdmin', 1),
('InventorySecSetting', 'ITEMEDIT', 'InvEditor', 2),
('SalesType', 'AC', 'Whole item', 1), ('SalesType', 'HP', 'House pour', 2),
('HousePourSize', '30', '30ml', 1), ('HousePourSize', '60', '60ml', 2), ('HousePourSize', '150', '150ml', 3),
('MoveCat', 'RS', 'Retail sales', 1), ('MoveCat', 'WB', 'Wastage / breakage', 2),
('SalesListType', 'RT', 'Retail', 1), ('SalesListType', 'WS', 'Wholesale', 2),
('LocationType', 'RT', 'Retail outlet', 1), ('LocationType', 'WH', 'Warehouse', 2),
('Currency', 'AUD', 'Australian dollar', 1), ('Currency', 'NZD', 'New Zealand dollar', 2), ('Currency', 'USD', 'US dollar', 3),
('Storage', 'CEL', 'Cellar', 1), ('Storage', 'COL', 'Cool room', 2), ('Storage', 'DRY', 'Dry store', 3),
('ImportSetup', 'SheetName', 'ItemMaster', 1),
('ImportSetup', 'SPToExecute', 'spINV_ImportItemMaster', 2),
('ImportSetup', 'TableColList', 'SKU,Description,Type,UOM,Status,LastCost,RRP,SupplierName,Barcode', 3),
('ImportSetup', 'TableName', 'tblINVItemMasterImport', 4)
GO
-- Lookups page groups: LookupKey = category, DispOrder = the edit page's DO mode (1 = with display order).
INSERT INTO tblINVLookup (LookupCat, LookupKey, Description, DispOrder) VALUES
('LookupEdit', 'LookupEdit', '- Lookup Edit Group -', 1), ('LookupEdit', 'ItemType', 'Item types', 1), ('LookupEdit', 'ItemStatus', 'Item status', 1),
('LookupEdit', 'UOM', 'Units of measure', 1), ('LookupEdit', 'MovementStatus', 'Movement status', 1),
('LookupEdit', 'LocationType', 'Location types', 1), ('LookupEdit', 'SalesListType', 'Sales list types', 1),
('LookupEdit', 'HousePourSize', 'House pour sizes (ml)', 1), ('LookupEdit', 'MoveCat', 'Movement categories', 1),
('LookupEdit', 'Currency', 'Currencies', 1), ('LookupEdit', 'Storage', 'Storage areas', 1)
GO
INSERT INTO tblInvTabs (TabName, TabKey, URL, Disabled, Category, DispOrder) VALUES
('Details', '1', 'ItemMain.aspx', 0, 'ItemMaster', 1),
('Images', '2', 'ItemImages.aspx', 0, 'ItemMaster', 2),
('Locations', '3', 'ItemLocations.aspx', 0, 'ItemMaster', 3),
('Movements', '4', 'ItemMovement.aspx', 0, 'ItemMaster', 4),
('Related items', '5', 'RelatedItems.aspx', 0, 'ItemMaster', 5),
('Relationships', '6', 'ItemRelatedItems.aspx', 0, 'ItemMaster', 6),
('Movement', '1', 'MoveMain.aspx', 0, 'Movement', 1),
('Items', '2', 'ItemMovementOut.aspx', 0, 'Movement', 2)
GO
-- Types: 1 date, 2 integer, 3 currency, 4 text, 5 list ('a|b' or a SELECT giving LookupKey/Description or dvf/dtf), 7 multi-line, 8 check box.
INSERT INTO tblINVFieldMap (RefFieldID, FieldName, FieldNameMask, FieldType, FieldData, DispOrder, Categories, GetUDFList) VALUES
('Size', 'Size', 'Size', 4, '', 1, '|WN|SP|BR|', 1),
('Barcode', 'Barcode', 'Barcode', 4, '', 2, '|WN|SP|BR|FD|GN|', 1),
('UDF0', 'Vintage', 'Vintage', 2, '', 3, '|WN|', 1),
('UDF1', 'Country', 'Country', 5, 'Australia|France|Italy|New Zealand|Scotland', 4, '|WN|SP|BR|', 1),
('UDF2', 'Bottled on', 'Bottled', 1, '', 5, '|WN|', 1),
('UDF3', 'Wholesale price', 'Wholesale', 3, '', 6, '|WN|SP|BR|FD|GN|', 1),
('UDF4', 'Tasting notes', 'Notes', 7, '', 7, '|WN|SP|BR|FD|', 1),
('UDF5', 'Organic', 'Organic', 8, '', 8, '|WN|FD|', 1),
('UDF6', 'Storage', 'Storage', 5, 'SELECT Description AS dvf, Description AS dtf FROM tblINVLookup WHERE LookupCat = ''Storage'' ORDER BY DispOrder', 9, '|WN|SP|BR|FD|', 1)
GO
INSERT INTO tblINVLocations (Type, Name, Address, CreatedBy) VALUES
('RT', 'Main Bar', '1 Harbour St, Sydney NSW 2000', 1),
('WH', 'Cellar Warehouse', '20 Dock Rd, Botany NSW 2019', 1),
('RT', 'Bistro', '3 Harbour St, Sydney NSW 2000', 1)
GO
INSERT INTO tblCtcPRoles (RoleType, DisplayName, FirstName, LastName, Organisation, Phone, Email, Address, Suburb, State, PostCode, Country, ContactGroup) VALUES
('Supplier', 'Vine Imports Pty Ltd', 'Anna', 'Vine', 'Vine Imports Pty Ltd', '02 9000 1000', 'orders@vine.example', '12 Cellar Lane', 'Alexandria', 'NSW', '2015', 'Australia', 'Suppliers'),
('Supplier', 'Harbour Distillers', 'Tom', 'Still', 'Harbour Distillers', '02 9000 2000', 'sales@harbour.example', '5 Still St', 'Marrickville', 'NSW', '2204', 'Australia', 'Suppliers'),
('Customer', 'Jane Citizen', 'Jane', 'Citizen', '', '0400 000 000', 'jane@citizen.example', '8 Park Ave', 'Newtown', 'NSW', '2042', 'Australia', 'Trade')
GO
INSERT INTO tblFinCenters (FinCenter, Description, DispOrder, IsDefault) VALUES ('HQ', 'Head office', 1, 1), ('BAR', 'Bar operations', 2, 0)
GO
INSERT INTO tblSecLoginRoles (LoginID, RoleName) VALUES (1, 'InvAdmin'), (2, 'Staff')
GO
INSERT INTO tblPrintReports (ReportKey, ReportName, SqlText) VALUES ('BarCodeSheet', 'Barcode sheet',
'SELECT IM.SKU, IM.Description, IM.Barcode, ISNULL(SL.Qty, 1) AS Qty FROM tblINVShortlist SL INNER JOIN tblINVItemMaster IM ON SL.SKU = IM.SKU WHERE SL.LoginID = @LoginID AND SL.SearchID = 0 ORDER BY IM.SKU'),
('InvMovementRpt', 'Stock at location',
'SELECT MD.SKU, IM.Description, SUM(MD.Qty) AS Qty FROM tblINVMovementMaster MM INNER JOIN tblINVMovementDetails MD ON MM.MovementID = MD.MovementID INNER JOIN tblINVItemMaster IM ON MD.SKU = IM.SKU WHERE MM.LocationID = CAST(@Params AS int) AND MM.Status <> ''X'' AND MM.Status <> ''P'' GROUP BY MD.SKU, IM.Description ORDER BY MD.SKU')
GO
INSERT INTO tblINVItemMaster (SKU, FinCenter, Description, Type, AverageCost, LowestCost, HighestCost, LastCost, RRP, UOM, SupplierRoleID, SupplierName, Status, BaseCurrency, CreatedBy, CreatedDate, Size, Barcode, UDF0, UDF1, UDF2, UDF3, UDF4, UDF5, UDF6) VALUES
('WN-00001', 'HQ', 'Barossa Shiraz 2019', 'WN', 12.5, 12.5, 12.5, 12.5, 29, '750ml', 1, 'Vine Imports Pty Ltd', 'A', 'AUD', 1, '20240101', '750ml', '9300000000011', '2019', 'Australia', '2020-06-01', '$15.00', 'Dark fruit, pepper', 'False', 'Cellar'),
('SP-00001', 'HQ', 'Harbour Dry Gin', 'SP', 30, 30, 30, 30, 65, '700ml', 2, 'Harbour Distillers', 'A', 'AUD', 1, '20240102', '700ml', '9300000000028', NULL, 'Australia', NULL, '$40.00', 'Citrus, juniper', 'False', 'Dry store'),
('BR-00001', 'BAR', 'Pale Ale 375ml', 'BR', 2.2, 2.2, 2.2, 2.2, 6.5, '375ml', NULL, '', 'A', 'AUD', 1, '20240103', '375ml', '9300000000035', NULL, 'Australia', NULL, '$3.00', '', 'False', 'Cool room'),
('FD-00001', 'BAR', 'Salted Nuts', 'FD', 1.1, 1.1, 1.1, 1.1, 4, 'Each', NULL, '', 'A', 'AUD', 1, '20240104', NULL, '9300000000042', NULL, NULL, NULL, '$1.50', '', 'True', 'Dry store'),
('GN-00001', 'HQ', 'Cocktail Napkins', 'GN', 0.05, 0.05, 0.05, 0.05, 0, 'Each', NULL, '', 'A', 'AUD', 1, '20240105', NULL, '9300000000059', NULL, NULL, NULL, '$0.05', '', 'False', NULL)
GO
INSERT INTO tblINVSalesList (Description, Type, Target) VALUES ('Standard retail prices', 'RT', '{Everyone}'), ('Trade prices', 'WS', '{Everyone}')
GO
INSERT INTO tblINVSalesListFor (SLID, LocationID, ForTagName, ActiveFrom, ActiveTo, Priority) VALUES (1, NULL, NULL, '20240101', NULL, 2), (2, NULL, 'Trade', '20240101', NULL, 1)
GO
INSERT INTO tblINVSalesListDetails (SLID, SKU, UOM, UnitPrice, DiscountAmt, DiscountPct) VALUES
(1, 'WN-00001', '750ml', 29, NULL, NULL), (1, 'SP-00001', '700ml', 65, NULL, NULL), (1, 'BR-00001', '375ml', 6.5, NULL, NULL),
(1, 'FD-00001', 'Each', 4, NULL, NULL), (1, 'GN-00001', 'Each', 0, NULL, NULL),
(2, 'WN-00001', '750ml', 22, NULL, 5), (2, 'SP-00001', '700ml', 50, NULL, NULL)
GO
INSERT INTO tblINVMovementMaster (MovementID, RecDate, LocationID, SubLocation, Type, Status, MovementIDRef, Ref1, Ref2, Remarks, DeliveryRoleID, DeliveryAddress, CreatedBy, MoveMethod) VALUES
('SI2401-0001', '20240115', 1, NULL, 'I', 'C', NULL, 'PO-1001', '', 'Opening stock', 1, '', 1, 'I'),
('SI2401-0002', '20240120', 2, NULL, 'I', 'C', NULL, 'PO-1002', '', 'Cellar delivery', 1, '', 1, 'I'),
('TO2402-0001', '20240205', 2, NULL, 'O', 'C', 'TI2402-0001', '', '', 'To the bar', NULL, '', 1, 'T'),
('TI2402-0001', '20240205', 1, NULL, 'I', 'C', 'TO2402-0001', '', '', 'To the bar', NULL, '', 1, 'T'),
('SO2402-0002', '20240210', 1, NULL, 'O', 'C', NULL, 'INV-501', '', 'Function sale', 3, '8 Park Ave, Newtown NSW 2042', 1, 'O')
GO
INSERT INTO tblINVMovementDetails (MovementID, Line_No, SKU, Qty, Remarks, Cost, ParentLineNo, ParentSKU, Depth) VALUES
('SI2401-0001', 1, 'WN-00001', 24, '', 12.5, 0, '', 0), ('SI2401-0001', 2, 'SP-00001', 12, '', 30, 0, '', 0),
('SI2401-0001', 3, 'BR-00001', 48, '', 2.2, 0, '', 0), ('SI2401-0001', 4, 'FD-00001', 20, '', 1.1, 0, '', 0),
('SI2401-0002', 1, 'WN-00001', 60, '', 12.5, 0, '', 0),
('TO2402-0001', 1, 'WN-00001', -12, '', NULL, 0, '', 0), ('TI2402-0001', 1, 'WN-00001', 12, '', NULL, 0, '', 0),
('SO2402-0002', 1, 'WN-00001', -6, '', NULL, 0, '', 0), ('SO2402-0002', 2, 'BR-00001', -24, '', NULL, 0, '', 0)
GO
INSERT INTO tblINVItemReorder (SKU, LocationID, ReorderQty) VALUES ('WN-00001', 1, 12), ('SP-00001', 1, 4), ('BR-00001', 1, 24)
GO
INSERT INTO tblComDocument (DocName, FileName, FilePath, RefType, RefID, CreatedBy) VALUES ('Supplier price list', 'pricelist.txt', '@@RUNDIR@@/docs', 'Contact', '1', 1)
GO
