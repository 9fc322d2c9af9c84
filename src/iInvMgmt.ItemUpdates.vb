' Builds and runs the SQL that edits inventory item records: the item master row, its user-defined
' columns, its image rows and its per-location reorder rows. Every statement is assembled as text
' through the module's field and quoting helpers, then run with a 240 timeout by ExecSQLNonQuery,
' ExecSQLScalar or ExecSQLDR. Most functions return the affected row count or new ID, where 0
' means failure, and append an HTML message ending in "<br>" to the ByRef strError. Image and SKU
' changes are kept in step across tables: creating or updating an image can call SetDefaultImg,
' deleting one moves the item's default to another image, and renaming a SKU carries the new key
' into the image and relationship tables.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Telerik.Web.UI
Imports System.IO
Imports ClosedXML
Imports ClosedXML.Excel
Imports System.Math
Imports JsonFx

Imports iContact
Imports BizCubeMain
Imports iControls
Imports IGWebAppSecure

Partial Public Module iInvMgmt

#Region " Item Global Variables "
#End Region

	'------------------------------------------------------------------------------
	' Name:		UpdateItemMaster
	' Abstract: Updates an Item Master record.
	'------------------------------------------------------------------------------

	Friend Function UpdateItemMaster(ByVal FinCenter As String, _
																	 ByVal SKU As String, _
																	 Optional ByVal Description As String = Nothing, _
																	 Optional ByVal Type As String = Nothing, _
																	 Optional ByVal AverageCost As String = Nothing, _
																	 Optional ByVal LowestCost As String = Nothing, _
																	 Optional ByVal HighestCost As String = Nothing, _
																	 Optional ByVal LastCost As String = Nothing, _
																	 Optional ByVal RRP As String = Nothing, _
																	 Optional ByVal BaseCur As String = "", _
																	 Optional ByVal UOM As String = Nothing, _
																	 Optional ByVal Status As String = Nothing, _
																	 Optional ByVal SupplierRoleID As String = Nothing, _
																	 Optional ByVal SupplierName As String = Nothing, _
																	 Optional ByVal DefaultImgID As String = Nothing, _
																	 Optional ByRef strError As String = Nothing, _
																	 Optional ByVal bUpdateSalesList As Boolean = True, Optional ByVal OldSKU As String = Nothing) _
																	 As Integer

		' strUpdSQL collects the comma-separated column assignments that go after SET.
		Dim strUpdSQL As String = ""
		Dim strSQL As String = ""
		Dim intResult As Integer
		Dim strSQLCk As String

		' OldSKU is the key the UPDATE matches, so callers must pass the record's current SKU even
		' when it is not being renamed. The values are compared trimmed, so "A100 " and "A100"
		' count as the same SKU and no rename happens.
		If Not Trim(OldSKU) = Trim(SKU) Then
			'-- Check if SKU already exist
			strSQLCk = "SELECT TOP 1 1 FROM tblInvItemMaster WHERE SKU=" & SQLQuotes(SKU, DBType.DBStringN)
			' A rename is refused before anything is written if the new SKU is already used by
			' another row.
			If CBool(ExecSQLScalar(strSQLCk, 240, False, "")) Then
				strError &= "SKU already exists.<br>"
				Return 0
			End If
			' The SKU column is only put in the SET list when it is actually changing.
			AddUpdField(strUpdSQL, SKU, "SKU", DBType.DBStringN, True)
		End If
		AddUpdField(strUpdSQL, FinCenter, "FinCenter", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, Description, "Description", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, Type, "Type", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, AverageCost, "AverageCost", DBType.DBNumeric, False)
		AddUpdField(strUpdSQL, LowestCost, "LowestCost", DBType.DBNumeric, False)
		AddUpdField(strUpdSQL, HighestCost, "HighestCost", DBType.DBNumeric, False)
		AddUpdField(strUpdSQL, LastCost, "LastCost", DBType.DBNumeric, False)
		AddUpdField(strUpdSQL, RRP, "RRP", DBType.DBNumeric, False)
		AddUpdField(strUpdSQL, UOM, "UOM", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, SupplierRoleID, "SupplierRoleID", DBType.DBNumeric, False)
		AddUpdField(strUpdSQL, SupplierName, "SupplierName", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, DefaultImgID, "DefaultImgID", DBType.DBNumeric, False)
		AddUpdField(strUpdSQL, Status, "Status", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, BaseCur, "BaseCurrency", DBType.DBStringN, True)
		' The audit columns are passed on every call, so ModifiedBy and ModifiedDate change even
		' when no optional value is given.
		AddUpdField(strUpdSQL, Main.GetCurrentLoginID(), "ModifiedBy", DBType.DBNumeric, False)
		' DBFunction lets GETDATE() go into the statement as a server function rather than as a
		' quoted string.
		AddUpdField(strUpdSQL, "GETDATE()", "ModifiedDate", DBType.DBFunction, False)

		' The WHERE clause uses OldSKU, so a rename changes the key of the row found under the old
		' value.
		strSQL = "UPDATE tblINVItemMaster SET " & _
						strUpdSQL & " WHERE SKU = " & SQLQuotes(OldSKU, DBType.DBStringN)

		intResult = ExecSQLNonQuery(strSQL, 240, False, "")

		' Zero affected rows means the old SKU was not found or the update failed. In that case no
		' related tables are touched.
		If intResult = 0 Then
			strError &= "Error updating Item Master record.<br>"
		Else

			' After a successful rename, the new SKU is written into the image rows and into both
			' sides of the item relationship rows, so they still point at the renamed item.
			If Not Trim(OldSKU) = Trim(SKU) Then
				Dim strSQLUpd As String
				strSQLUpd = "UPDATE tblINVItemImages SET SKU=" & SQLQuotes(SKU, DBType.DBStringN) & " WHERE SKU=" & SQLQuotes(OldSKU, DBType.DBStringN)
				ExecSQLScalar(strSQLUpd, 240, False, "")
				strSQLUpd = "UPDATE tblINVItemRelationship SET ParentSKU=" & SQLQuotes(SKU, DBType.DBStringN) & " WHERE ParentSKU=" & SQLQuotes(OldSKU, DBType.DBStringN)
				ExecSQLScalar(strSQLUpd, 240, False, "")
				strSQLUpd = "UPDATE tblINVItemRelationship SET ChildSKU=" & SQLQuotes(SKU, DBType.DBStringN) & " WHERE ChildSKU=" & SQLQuotes(OldSKU, DBType.DBStringN)
				ExecSQLScalar(strSQLUpd, 240, False, "")
			End If

			' The default sales list is only refreshed when an RRP was supplied, the module's
			' DefaultSalesListID is positive and the caller did not turn it off with
			' bUpdateSalesList.
			If RRP IsNot Nothing And DefaultSalesListID > 0 And bUpdateSalesList = True Then
				' A zero RRP passes 0 for the two arguments after RRP, and any other RRP passes
				' Nothing. OldSKU is passed along so the sales list entry under the old key can be
				' matched.
				UpdateSalesListDetails(DefaultSalesListID, SKU, UOM, RRP, IIf(RRP = 0, 0, Nothing), IIf(RRP = 0, 0, Nothing), strError, False, OldSKU, Nothing)
			End If

		End If

		' The result is the number of master rows updated, or 0 for a duplicate SKU or a failed
		' update.
		Return intResult

	End Function

	'------------------------------------------------------------------------------
	' Name:		UpdateUserDefineFields
	' Abstract: Updates all user defined fields
	'------------------------------------------------------------------------------

	Friend Function UpdateUserDefineFields(ByVal ItemMasterKey As String, _
																		   ByVal UDFGrid As System.Web.UI.WebControls.DataGrid, _
																		   Optional ByRef strError As String = "") As Integer

		Dim oItem As System.Web.UI.WebControls.DataGridItem
		Dim lblFieldType, lblFieldNameMask, lblCat, lblFieldName, lblRefFieldID As System.Web.UI.WebControls.Label
		Dim divDate As System.Web.UI.HtmlControls.HtmlGenericControl
		Dim dpDate As Telerik.Web.UI.RadDatePicker
		Dim txtText As System.Web.UI.WebControls.TextBox, ddlList As System.Web.UI.WebControls.DropDownList, _
				txtTextM As System.Web.UI.WebControls.TextBox, cbCheck As System.Web.UI.WebControls.CheckBox
		' All visible fields are saved by one UPDATE on the item master row. Each grid row names
		' its own target column.
		Dim strUpdSQL As String = "UPDATE [tblINVItemMaster] SET "
		' strSQL collects the "column=value" pairs. A comma is only added once it is non-empty.
		Dim strSQL As String = String.Empty

		Try

			' Each grid row carries hidden labels: lblFieldType gives the input kind and
			' lblRefFieldID gives the column name written into the SQL.
			For Each oItem In UDFGrid.Items

				lblFieldType = oItem.FindControl("lblFieldType")
				lblFieldNameMask = oItem.FindControl("lblFieldNameMask")
				lblCat = oItem.FindControl("lblCat")
				lblFieldName = oItem.FindControl("lblFieldName")
				lblRefFieldID = oItem.FindControl("lblRefFieldID")

				' Each type code maps to one input control: 1 date, 4 text, 5 list, 7 multi-line
				' text, 8 check box. Other codes fall to the plain text box.
				Select Case NZInt(lblFieldType.Text, 0)

					Case 1		'Date
						dpDate = oItem.FindControl("dpDate")
						divDate = oItem.FindControl("divDate")
						' A date is only saved when its container is visible and a date was
						' actually picked. A cleared picker leaves the column unchanged.
						If divDate.Visible = True Then

							If Not dpDate Is Nothing Then

								If dpDate.DateInput.SelectedDate.HasValue Then
									strSQL = strSQL & IIf(Len(strSQL) > 0, ",", "") & lblRefFieldID.Text & "=" & _
													 SQLQuotes(dpDate.DateInput.SelectedDate, DBType.DBDateTime)
								End If

							End If

						End If

					Case 4 'Freetext    txt()
						txtText = oItem.FindControl("txtText")
						If Not txtText Is Nothing = True And txtText.Visible = True Then
							strSQL = strSQL & IIf(Len(strSQL) > 0, ",", "") & lblRefFieldID.Text & "=" & _
											 SQLQuotes(txtText.Text, DBType.DBStringN)
						End If

					Case 5 'List Box      ddl()
						ddlList = oItem.FindControl("ddlList")
						If Not ddlList Is Nothing = True And ddlList.Visible = True Then
							' With no selection (SelectedIndex -1), the list value is left out
							' rather than blanked.
							If ddlList.SelectedIndex <> -1 Then
								strSQL = strSQL & IIf(Len(strSQL) > 0, ",", "") & lblRefFieldID.Text & "=" & _
												 SQLQuotes(ddlList.SelectedValue, DBType.DBStringN)
							End If
						End If

					Case 7 'Multi Text Box
						txtTextM = oItem.FindControl("txtTextM")
						If Not txtTextM Is Nothing = True And txtTextM.Visible = True Then
							strSQL = strSQL & IIf(Len(strSQL) > 0, ",", "") & lblRefFieldID.Text & "=" & _
											 SQLQuotes(txtTextM.Text, DBType.DBStringN)
						End If

					Case 8  'Check
						cbCheck = oItem.FindControl("cbCheck")
						If Not cbCheck Is Nothing = True And cbCheck.Visible = True Then
							' The check box state is saved as text through NZStr, not as a bit.
							strSQL = strSQL & IIf(Len(strSQL) > 0, ",", "") & lblRefFieldID.Text & "=" & _
											 SQLQuotes(NZStr(cbCheck.Checked, ""), DBType.DBStringN)
						End If

					Case Else
						txtText = oItem.FindControl("txtText") 'default --> Normal Text Box
						If Not txtText Is Nothing = True And txtText.Visible = True Then

							' Only codes 2 and 3 are saved from the plain text box. Any other code
							' skips the row.
							Select Case NZInt(lblFieldType.Text, 0)

								Case 2    'Number
									' Non-numeric input for a Number field skips the row, so the
									' stored value stays as it was.
									If IsNumeric(txtText.Text) Then
										strSQL = strSQL & IIf(Len(strSQL) > 0, ",", "") & lblRefFieldID.Text & "=" & _
														 SQLQuotes(Format(NZInt(txtText.Text, 0), ""), DBType.DBStringN)
									Else
										Continue For
									End If

								Case 3    'Decimal
									If IsNumeric(txtText.Text) Then
										' Decimals are stored as formatted currency text. For
										' example, "1234.5" becomes "$1,234.50".
										strSQL = strSQL & IIf(Len(strSQL) > 0, ",", "") & lblRefFieldID.Text & "=" & _
														SQLQuotes(Format(NZDec(txtText.Text, 0D), "$#,##0.00"), DBType.DBStringN)
									End If

								Case Else
									Continue For

							End Select

						End If
				End Select

			Next

			' If no field produced an assignment, no SQL runs and the function falls through to
			' the Integer default of 0, the same as success.
			If Len(strSQL) > 0 Then

				strUpdSQL &= strSQL & " WHERE SKU=" & SQLQuotes(ItemMasterKey, DBType.DBStringN)

				' The full statement is passed to ModuleLog before it is executed.
				ModuleLog(strUpdSQL, SeverityLvl.ErrorNotify, False, False)

				' Success returns 0, and zero affected rows returns -1 with a list-item message.
				' This is unlike the count-returning functions below.
				If ExecSQLNonQuery(strUpdSQL, 240, False, "") > 0 Then
					Return 0
				Else
					strError = "<li>Error updating user defined fields</li>"
					FileLog2("iInvMgmt>UpdateUserDefineFields()>strSQL:" & strUpdSQL, 0)
					Return -1
				End If

			End If

		Catch ex As Exception
			' Any exception, such as a grid row missing one of the expected controls, is reported
			' as -1 and logged with the partial SQL.
			strError = "<li>Error updating user defined fields</li>"
			FileLog2("iInvMgmt>UpdateUserDefineFields()>ex.Message:" & ex.Message & vbCrLf & "strSQL:" & strUpdSQL & strSQL, 0)
			Return -1

		End Try

	End Function

#Region " Item Images "
	'------------------------------------------------------------------------------
	' Name:		CreateItemImage
	' Abstract: Creates an Item Image record.
	'------------------------------------------------------------------------------

	Friend Function CreateItemImage(ByVal SKU As String, _
																  ByVal FilePath As String, _
																  ByVal FileName As String, _
																  ByVal FileExt As String, _
																  ByVal Description As String, _
																  Optional ByVal IsDefaultImg As Boolean = False, _
																  Optional ByRef strError As String = Nothing) _
																  As Integer

		Dim strInsSQL As String = Nothing
		Dim strInsValSQL As String = Nothing
		Dim strSQL As String
		Dim intItemImageID As Integer

		' AddInsertField builds the column list and the VALUES list in parallel, so both stay in
		' the same order.
		AddInsertField(strInsSQL, strInsValSQL, SKU, "SKU", DBType.DBStringN)
		AddInsertField(strInsSQL, strInsValSQL, FilePath, "FilePath", DBType.DBStringN)
		AddInsertField(strInsSQL, strInsValSQL, FileName, "FileName", DBType.DBStringN)
		AddInsertField(strInsSQL, strInsValSQL, FileExt, "FileExt", DBType.DBStringN)
		AddInsertField(strInsSQL, strInsValSQL, Description, "Description", DBType.DBStringN)
		AddInsertField(strInsSQL, strInsValSQL, Main.GetCurrentLoginID(), "CreatedBy", DBType.DBNumeric)

		' SCOPE_IDENTITY() in the same batch returns the ImgID that this insert generated.
		strSQL = "INSERT INTO tblINVItemImages (" & _
						strInsSQL & ") VALUES(" & _
						strInsValSQL & ");SELECT SCOPE_IDENTITY()"

		' A missing or null identity converts to 0, which is treated as failure.
		intItemImageID = NZInt(ExecSQLScalar(strSQL, 240, False, ""), 0)

		If intItemImageID = 0 Then
			strError &= "Error creating Item Image record.<br>"
		ElseIf IsDefaultImg = True Then
			' The new image only becomes the default after its row exists. A failure here adds to
			' strError but the new ID is still returned.
			SetDefaultImg(intItemImageID, strError)
		End If

		Return intItemImageID

	End Function

	'------------------------------------------------------------------------------
	' Name:		SetDefaultImg
	' Abstract: Updates an Item Image as default
	'------------------------------------------------------------------------------

	Friend Function SetDefaultImg(ByVal ImgID As Integer, _
																Optional ByRef strError As String = Nothing) _
																As Integer

		Dim strUpdSQL As String
		Dim intResult As Integer

		' The join finds the master row whose SKU matches the image's SKU, so only the ImgID is
		' needed. An unknown ImgID matches nothing and updates 0 rows.
		strUpdSQL = "UPDATE tblInvItemMaster SET DefaultImgID = II.ImgID " & _
								"FROM tblInvItemMaster IM INNER JOIN tblInvItemImages II " & _
								"ON IM.SKU = II.SKU AND II.ImgID = " & SQLQuotes(ImgID, DBType.DBNumeric)

		intResult = ExecSQLNonQuery(strUpdSQL, 240, False, "")

		If intResult = 0 Then
			strError &= "Error updating Item Master record for default image.<br>"
		End If

		Return intResult

	End Function

	'------------------------------------------------------------------------------
	' Name:		UpdateItemImage
	' Abstract: Updates an Item Image record.
	'------------------------------------------------------------------------------

	Friend Function UpdateItemImage(ByVal ImgID As Integer, _
																  Optional ByVal FilePath As String = Nothing, _
																  Optional ByVal FileName As String = Nothing, _
																  Optional ByVal FileExt As String = Nothing, _
																  Optional ByVal Description As String = Nothing, _
																  Optional ByVal IsDefaultImg As Boolean = False, _
																  Optional ByRef strError As String = Nothing) _
																  As Integer

		Dim strUpdSQL As String = String.Empty
		Dim strSQL As String = String.Empty
		Dim intResult As Integer

		' Parameters left as Nothing are passed through unchanged like the others, as in
		' UpdateItemMaster.
		AddUpdField(strUpdSQL, FilePath, "FilePath", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, FileName, "FileName", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, FileExt, "FileExt", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, Description, "Description", DBType.DBStringN, True)
		AddUpdField(strUpdSQL, Main.GetCurrentLoginID(), "ModifiedBy", DBType.DBNumeric, False)
		AddUpdField(strUpdSQL, "GETDATE()", "ModifiedDate", DBType.DBFunction, False)

		strSQL = "UPDATE tblINVItemImages SET " & _
						strUpdSQL & " WHERE ImgID = " & SQLQuotes(ImgID, DBType.DBNumeric)

		intResult = ExecSQLNonQuery(strSQL, 240, False, "")

		If intResult = 0 Then
			strError &= "Error updating Item Image record.<br>"
		ElseIf IsDefaultImg = True Then
			' The default is only changed after the image row itself updated successfully.
			SetDefaultImg(ImgID, strError)
		End If

		Return intResult

	End Function

	'------------------------------------------------------------------------------
	' Name:		DeleteItemImage
	' Abstract: Deletes an Item Image record.
	'------------------------------------------------------------------------------

	Friend Function DeleteItemImage(ByVal ImgID As Integer, _
																	Optional ByRef strError As String = Nothing) _
																	As Integer

		Dim strSQL As String
		Dim intResult As Integer

		' Before deleting, if the image is its item's default, DefaultImgID moves to the highest
		' other ImgID with the same SKU. For example, deleting default 12 when 9 and 15 also exist
		' sets the default to 15. With no other image the join is empty and DefaultImgID is left
		' unchanged.
		strSQL = "UPDATE tblInvItemMaster SET DefaultImgID = ImgID " & _
						 "FROM tblInvItemMaster IM INNER JOIN (" & _
						 "SELECT TOP 1 II2.SKU, II2.ImgID FROM tblInvItemImages II INNER JOIN tblInvItemImages II2 " & _
						 "ON II.SKU = II2.SKU AND II2.ImgID <> II.ImgID AND II.ImgID = " & SQLQuotes(ImgID, DBType.DBNumeric) & " ORDER BY II2.ImgID Desc) " & _
						 "EI ON IM.SKU = EI.SKU AND IM.DefaultImgID = " & SQLQuotes(ImgID, DBType.DBNumeric) & ";" & _
						 "DELETE FROM tblINVItemImages WHERE ImgID = " & SQLQuotes(ImgID, DBType.DBNumeric)

		' Both statements run as one batch, and a zero result is reported as a delete error.
		intResult = ExecSQLNonQuery(strSQL, 240, False, "")

		If intResult = 0 Then
			strError &= "Error deleting Item Image record.<br>"
		End If

		Return intResult

	End Function

	'------------------------------------------------------------------------------
	' Name:		GetItemImageFileInfo
	' Abstract: Gets file info from tblInvItemImages record
	'------------------------------------------------------------------------------

	Friend Function GetItemImageFileInfo(ByVal ImgID As Integer, _
																	ByRef FilePath As String, _
																	ByRef FileName As String, _
																	ByRef FileExt As String, _
																	ByRef FileDesc As String, _
																	Optional ByRef strError As String = Nothing) _
																	As Boolean

		Dim strSQL As String
		Dim drImg As DataRow
		Dim dtbImg As DataTable = Nothing
		Dim blnResult As Boolean

		strSQL = "SELECT FilePath, FileName, FileExt, Description FROM tblINVItemImages WHERE ImgID = " & SQLQuotes(ImgID, DBType.DBNumeric)

		' ExecSQLDR fills dtbImg and returns the row count. Only a positive count reads the row.
		blnResult = ExecSQLDR(strSQL, dtbImg, 240, False, "") > 0
		If blnResult = True Then
			' ImgID selects one row, so only the first row is used. Null columns come back as
			' empty strings.
			drImg = dtbImg.Rows(0)
			FilePath = NZStr(drImg("FilePath"), "")
			FileName = NZStr(drImg("FileName"), "")
			FileExt = NZStr(drImg("FileExt"), "")
			FileDesc = NZStr(drImg("Description"), "")
			drImg = Nothing
		Else
			' On failure the ByRef file values are left as the caller passed them.
			strError &= "Error retriving item image info.<br>"
		End If

		Return blnResult

	End Function

	'------------------------------------------------------------------------------
	' Name:		GetItemImageID
	' Abstract: Gets ImgID from tblInvItemImages record
	'------------------------------------------------------------------------------

	Friend Function GetItemImageID(ByVal SKU As String, _
																	ByVal FileName As String) _
																	As Integer

		Dim strSQL As String

		' Images are looked up by the SKU and FileName pair. If several rows match, the scalar
		' takes the ImgID from the first row returned.
		strSQL = "SELECT ImgID FROM tblINVItemImages WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & " AND FileName = " & SQLQuotes(FileName, DBType.DBStringN)
		' 0 is returned when no image matches.
		Return NZInt(ExecSQLScalar(strSQL, 240, False, ""), 0)

	End Function

#End Region

#Region " Item Reorder "
	'------------------------------------------------------------------------------
	' Name:		CreateItemReorder
	' Abstract: Creates an Item Reorder record.
	'------------------------------------------------------------------------------

	Friend Function CreateItemReorder(ByVal SKU As String, _
																  ByVal LocationID As Integer, _
																  ByVal ReorderQty As Double, _
																  Optional ByRef strError As String = Nothing) _
																  As Integer
		Dim strInsSQL As String = String.Empty
		Dim strInsValSQL As String = String.Empty
		Dim strSQL As String
		Dim intResult As Integer

		' Reorder rows are keyed by SKU and LocationID. This insert does not check for an existing
		' pair first.
		AddInsertField(strInsSQL, strInsValSQL, SKU, "SKU", DBType.DBStringN)
		AddInsertField(strInsSQL, strInsValSQL, LocationID, "LocationID", DBType.DBNumeric)
		AddInsertField(strInsSQL, strInsValSQL, ReorderQty, "ReorderQty", DBType.DBNumeric)

		strSQL = "INSERT INTO tblInvItemReorder (" & _
						strInsSQL & ") VALUES(" & _
						strInsValSQL & ")"

		intResult = ExecSQLNonQuery(strSQL, 240, False, "")

		If intResult = 0 Then
			strError &= "Error creating reorder record.<br>"
		End If

		Return intResult

	End Function

	'------------------------------------------------------------------------------
	' Name:		UpdateItemReorder
	' Abstract: Updates an Item Reorder record.
	'------------------------------------------------------------------------------

	Friend Function UpdateItemReorder(ByVal SKU As String, _
																  ByVal LocationID As Integer, _
																  ByVal ReorderQty As Double, _
																  Optional ByRef strError As String = Nothing) _
																  As Integer

		Dim strUpdSQL As String = String.Empty
		Dim strSQL As String = String.Empty
		Dim intResult As Integer

		' Only the quantity changes. SKU and LocationID identify the row and stay as they are.
		AddUpdField(strUpdSQL, ReorderQty, "ReorderQty", DBType.DBNumeric, False)

		strSQL = "UPDATE tblInvItemReorder SET " & _
						 strUpdSQL & " WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & _
						 " AND LocationID = " & SQLQuotes(LocationID, DBType.DBNumeric)

		intResult = ExecSQLNonQuery(strSQL, 240, False, "")

		' Zero affected rows usually means no reorder row exists for that SKU and location, which
		' CreateItemReorder would add.
		If intResult = 0 Then
			strError &= "Error updating reorder record.<br>"
		End If
		Return intResult

	End Function
	'------------------------------------------------------------------------------
	' Name:		DeleteItemReorder
	' Abstract: Deletes an Item Reorder record.
	'------------------------------------------------------------------------------

	Friend Function DeleteItemReorder(ByVal SKU As String, _
																  ByVal LocationID As Integer, _
																  Optional ByRef strError As String = Nothing) _
																  As Integer

		Dim strSQL As String
		Dim intResult As Integer

		strSQL = "DELETE FROM tblInvItemReorder WHERE SKU = " & SQLQuotes(SKU, DBType.DBStringN) & _
						" AND LocationID = " & SQLQuotes(LocationID, DBType.DBNumeric)

		intResult = ExecSQLNonQuery(strSQL, 240, False, "")

		' Deleting a pair that has no row also counts as an error.
		If intResult = 0 Then
			strError &= "Error deleting reorder record.<br>"
		End If
		Return intResult

	End Function
#End Region

End Module
