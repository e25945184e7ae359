' Seeds the ColumnConfig table with default grid layouts for nine Types, one for each pairing of
' Parameter, Batch or SerialNo with Opn, In or Out. Each row is one literal INSERT sent through
' ExecuteOnConnection with 1 as the second argument. Each Type first gets two grid-level rows with
' negative SrNo values. SrNo -1 holds 1035 under a Grid_Width tag, and SrNo -2 holds 23 under a
' Grid_Header_Height tag. Then come that Type's column rows, numbered from SrNo 0 upward without
' gaps. The statements run strictly in order, 324 inserts in all, with no reads, existence checks
' or transaction in between.
Partial Public Class CreateCompDB

    ''' <summary>
    ''' Takes no input and returns nothing; every Type, Width, TagName and SrNo value is fixed in
    ''' the SQL text. Nothing here queries ColumnConfig first, so a second call sends all 324
    ''' inserts again. Whether that adds duplicate rows or is refused depends only on the keys the
    ''' ColumnConfig table itself defines. There is no Try block here, so the way
    ''' ExecuteOnConnection deals with a failing statement decides whether the later inserts still
    ''' run.
    ''' </summary>
    Public Sub InsertDefaultColumnConfig()

        ' Holds each SQL string for the statements written in the two-step style. It is
        ' overwritten before every call, so no text carries from one insert to the next. The
        ' Parameter block further down skips this variable and passes its literals straight to
        ' ExecuteOnConnection, which sends the same kind of statement. The leading space and
        ' doubled spaces in these strings are ignored by the SQL parser.
        Dim strQuery As String

        '====================================================================================================================================================
        '                               TABLE DESCRIPTION   - This table holds Default column width and all values required for column configuration
        '====================================================================================================================================================

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',1035,'Grid_Width_Opn',-1)"
        ' First grid-level row, for Parameter_Opn. SrNo -1 lies below every column number, since
        ' column numbers start at 0. Reading a Type's rows in ascending SrNo order therefore gives
        ' -2, then -1, ahead of column 0. Any code that loops over columns from SrNo 0 upward
        ' never meets these two rows.
        Call ExecuteOnConnection(strQuery, 1)

        ' Same 1035 default as Parameter_Opn. Only the Type and the _In suffix of the TagName
        ' change, and the same pattern repeats for every -1 row in this block.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',1035,'Grid_Width_In',-1)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Completes the three Parameter grid-width rows. The TagName suffix always matches the
        ' Type suffix, so Parameter_Out is paired with Grid_Width_Out.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',1035,'Grid_Width_Out',-1)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Batch_Opn reuses the TagName Grid_Width_Opn, which Parameter_Opn already used and
        ' SerialNo_Opn uses again. Among these inserts, a lookup by TagName alone matches three
        ' rows. Only Type together with TagName picks out exactly one.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',1035,'Grid_Width_Opn',-1)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Second Grid_Width_In row, after Parameter_In; SerialNo_In adds a third further on.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',1035,'Grid_Width_In',-1)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Batch_Out uses the same 1035 value. All nine -1 rows carry one literal, so changing the
        ' default grid width means editing each of the nine statements.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',1035,'Grid_Width_Out',-1)"
        Call ExecuteOnConnection(strQuery, 1)

        ' The SerialNo Types follow the same -1 pattern as Parameter and Batch. Their column rows
        ' further down start at a 240-wide column rather than 150 or 200, but that does not affect
        ' this grid-level value.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',1035,'Grid_Width_Opn',-1)"
        Call ExecuteOnConnection(strQuery, 1)

        ' SerialNo_In grid-width row; it is the third row whose TagName is Grid_Width_In.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',1035,'Grid_Width_In',-1)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Last of the nine -1 rows, one per Type. They are written in the order Parameter, Batch,
        ' SerialNo, each going through Opn, In and Out. The header-height block below repeats that
        ' same order.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',1035,'Grid_Width_Out',-1)"
        Call ExecuteOnConnection(strQuery, 1)

        '---------------------------------------------------------------------------------------------------------------------------------

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',23,'Grid_Header_Height_Opn',-2)"
        ' Header-height block: SrNo -2 with 23 stored in the Width column under a
        ' Grid_Header_Height tag. Despite the column name, this value belongs to the header-height
        ' tag. Code reading ColumnConfig has to tell these rows apart by SrNo or TagName rather
        ' than treat every Width as a column width.
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',23,'Grid_Header_Height_In',-2)"
        ' As with the -1 rows, the TagName Grid_Header_Height_In is shared by three Types.
        ' Parameter_In, Batch_In and SerialNo_In each get one such row, so Type must be part of
        ' any lookup that should return a single row.
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',23,'Grid_Header_Height_Out',-2)"
        ' Parameter_Out header-height row, with the same 23 as every other -2 row in this block.
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',23,'Grid_Header_Height_Opn',-2)"
        ' Batch_Opn header-height row. Each Type ends up with exactly one -1 row and one -2 row
        ' before its columns are written.
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',23,'Grid_Header_Height_In',-2)"
        ' Batch_In header-height row, written only after all nine width rows. The inserts are
        ' grouped by setting, not by Type, so a Type's two grid-level rows are not next to each
        ' other in insert order.
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',23,'Grid_Header_Height_Out',-2)"
        ' Batch_Out header-height row, keyed as SrNo -2 with TagName Grid_Header_Height_Out.
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',23,'Grid_Header_Height_Opn',-2)"
        ' SerialNo_Opn header-height row, the third row with TagName Grid_Header_Height_Opn.
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',23,'Grid_Header_Height_In',-2)"
        ' SerialNo_In header-height row, again 23, so all nine -2 rows share one value.
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',23,'Grid_Header_Height_Out',-2)"
        ' Last grid-level row. From here on every insert is a column row with SrNo 0 or above,
        ' written one Type at a time in the order Parameter, Batch, SerialNo.
        Call ExecuteOnConnection(strQuery, 1)

        '---------------------------------------------------------------------------------------------------------------------------------

        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_BCN_GS1',0)", 1)
        ' Parameter_Opn column rows run from SrNo 0 (the BCN_GS1 tag just above) through 31, one
        ' row per GrdTag_P_Opn tag, in statement order. The numbers are typed by hand with no
        ' gaps. Adding a column in the middle means renumbering every later row of this Type to
        ' keep the sequence unbroken.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_BCN_Manual',1)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Batch_Manual',2)", 1)
        ' Date tags get 100, while the barcode and batch tags before them get 150. Width is a
        ' plain number here, with no unit or bound checked anywhere in this method.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_ManufDate',3)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_ExpDate',4)", 1)
        ' Param1 to Param12 take SrNo 5 through 16, which is twelve rows at 150 each, so 1800 of
        ' this Type's total width.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param1',5)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param2',6)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param3',7)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param4',8)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param5',9)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param6',10)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param7',11)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param8',12)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param9',13)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param10',14)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param11',15)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Param12',16)", 1)
        ' MRP, the three SalePrice tags, the three quantity tags and Amount fill SrNo 17 to 24,
        ' all at 100. Parameter_In and Parameter_Out change this stretch, so the same tag names do
        ' not keep the same SrNo across the three Parameter Types.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_MRP',17)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_SalePrice1',18)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_SalePrice2',19)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_SalePrice3',20)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_MainQty',21)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_AltQty',22)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_SubQty',23)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_Amount',24)", 1)
        ' Supplier, Narration, LOTNo, TrackingNo, BCN and Batch return to 150. In this Type only
        ' HSNNo after them drops back to 100.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Supplier',25)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Narration',26)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_LOTNo',27)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_TrackingNo',28)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_BCN',29)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',150,'GrdTag_P_Opn_Batch',30)", 1)
        ' Last Parameter_Opn row. Worked total: 21 rows at 150 (3150) plus 11 rows at 100 (1100)
        ' make 4250. That is the sum of the column Width values for this Type, against the 1035
        ' stored in its SrNo -1 row.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Opn',100,'GrdTag_P_Opn_HSNNo',31)", 1)

        ' Parameter_In has 36 column rows, SrNo 0 to 35. Up to SubQty at 23 it matches
        ' Parameter_Opn tag for tag and width for width.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_BCN_GS1',0)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_BCN_Manual',1)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Batch_Manual',2)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_ManufDate',3)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_ExpDate',4)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param1',5)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param2',6)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param3',7)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param4',8)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param5',9)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param6',10)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param7',11)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param8',12)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param9',13)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param10',14)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param11',15)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Param12',16)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_MRP',17)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_SalePrice1',18)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_SalePrice2',19)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_SalePrice3',20)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_MainQty',21)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_AltQty',22)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_SubQty',23)", 1)
        ' ListPrice, Discount, Markup and Price appear only in the In and Out Parameter sets, here
        ' at SrNo 24 to 27. Because of them, Amount sits at 28 rather than 24 as in Parameter_Opn,
        ' and every later tag is four higher than its Opn counterpart.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_ListPrice',24)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_Discount',25)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_Markup',26)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_Price',27)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_Amount',28)", 1)
        ' Supplier through TrackingNo keep the 150 width from Parameter_Opn, now at SrNo 29 to 32.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Supplier',29)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_Narration',30)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_LOTNo',31)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',150,'GrdTag_P_In_TrackingNo',32)", 1)
        ' BCN and Batch are set to 100 here, whereas the same tags in Parameter_Opn are set to
        ' 150. Widths are therefore not uniform for a tag name across Types.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_BCN',33)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_Batch',34)", 1)
        ' Last Parameter_In row. Worked total: 19 rows at 150 (2850) plus 17 rows at 100 (1700)
        ' make 4550, against the 1035 in this Type's SrNo -1 row.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_In',100,'GrdTag_P_In_HSNNo',35)", 1)

        ' Parameter_Out has 32 column rows, SrNo 0 to 31. At SrNo 2 its tag is GrdTag_P_Out_Batch,
        ' not a Batch_Manual tag as in the Opn and In sets. No second batch row follows later, so
        ' BCN at 30 and HSNNo at 31 close the list.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_BCN_GS1',0)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_BCN_Manual',1)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Batch',2)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_ManufDate',3)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_ExpDate',4)", 1)
        ' Param1 to Param12 again occupy SrNo 5 to 16 at 150, the same positions as in the other
        ' two Parameter Types.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param1',5)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param2',6)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param3',7)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param4',8)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param5',9)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param6',10)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param7',11)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param8',12)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param9',13)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param10',14)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param11',15)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Param12',16)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_MRP',17)", 1)
        ' There are no SalePrice tags for Parameter_Out. MainQty therefore comes right after MRP
        ' at 18, where both other Parameter Types have SalePrice1.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_MainQty',18)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_AltQty',19)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_SubQty',20)", 1)
        ' ListPrice to Price take SrNo 21 to 24, three lower than in Parameter_In because the
        ' three SalePrice rows are absent.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_ListPrice',21)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_Discount',22)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_Markup',23)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_Price',24)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_Amount',25)", 1)
        ' Supplier to TrackingNo at 150, SrNo 26 to 29, matching the widths used for these tags in
        ' the other Parameter sets.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Supplier',26)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_Narration',27)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_LOTNo',28)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',150,'GrdTag_P_Out_TrackingNo',29)", 1)
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_BCN',30)", 1)
        ' Last Parameter row. Worked total for Parameter_Out: 19 rows at 150 (2850) plus 13 rows
        ' at 100 (1300) make 4150. The Batch Types that follow go back to the two-step strQuery
        ' form of each call.
        ExecuteOnConnection("INSERT INTO ColumnConfig([Type],[Width],[TagName],[SrNo]) VALUES ('Parameter_Out',100,'GrdTag_P_Out_HSNNo',31)", 1)

        ' Batch_Opn has 34 column rows, SrNo 0 to 33. Name takes 200, as do ManufactureName and
        ' SupplierName further on; the other 31 rows take 100. Worked total: 3 × 200 + 31 × 100 =
        ' 3700.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',200,'GrdTag_B_Opn_Name',0)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Batch_Opn has no Reff tag, so its dates start at SrNo 1. Batch_In and Batch_Out both put
        ' Reff at 0, which moves each shared tag up by one.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_ManufDate',1)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_ExpDate',2)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_MRP',3)"
        Call ExecuteOnConnection(strQuery, 1)

        ' SalePrice1 to SalePrice3 at SrNo 4 to 6. Batch_Out omits these three tags, as
        ' Parameter_Out does.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_SalePrice1',4)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_SalePrice2',5)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_SalePrice3',6)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_MainQty',7)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_AltQty',8)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_SubQty',9)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Amount at 10 closes the pricing and quantity stretch for Batch_Opn, which has no
        ' ListPrice, Discount, Markup or Price tags.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Amount',10)"
        Call ExecuteOnConnection(strQuery, 1)

        ' ManufactureName and SupplierName, at 11 and 12, are the only Batch_Opn columns besides
        ' Name that get 200.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',200,'GrdTag_B_Opn_ManufactureName',11)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',200,'GrdTag_B_Opn_SupplierName',12)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Narr takes 100 here, whereas the Narration tags in the Parameter sets take 150.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Narr',13)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Desc1 to Desc20 fill SrNo 14 to 33, twenty rows at 100 each, which is 2000 of this
        ' Type's 3700 total.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc1',14)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc2',15)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc3',16)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc4',17)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc5',18)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc6',19)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc7',20)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc8',21)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc9',22)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc10',23)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc11',24)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc12',25)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc13',26)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc14',27)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc15',28)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc16',29)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc17',30)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc18',31)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc19',32)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Opn',100,'GrdTag_B_Opn_Desc20',33)"
        ' Last Batch_Opn row. Desc20 at 33 is the highest SrNo for this Type, so the count of
        ' column rows is 34.
        Call ExecuteOnConnection(strQuery, 1)

        ' Batch_In has 39 column rows, SrNo 0 to 38, opening with Reff at 100. Widths: Name,
        ' ManufactureName and SupplierName at 200, the other 36 at 100, so 600 + 3600 = 4200.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Reff',0)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',200,'GrdTag_B_In_Name',1)"
        Call ExecuteOnConnection(strQuery, 1)

        ' With Reff at 0, ManufDate sits at 2 here against 1 in Batch_Opn. Each tag shared with
        ' Batch_Opn is one higher up to SubQty, and five higher from Amount onward.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_ManufDate',2)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_ExpDate',3)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_MRP',4)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_SalePrice1',5)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_SalePrice2',6)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_SalePrice3',7)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_MainQty',8)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_AltQty',9)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_SubQty',10)"
        Call ExecuteOnConnection(strQuery, 1)

        ' ListPrice, Discount, Markup and Price at SrNo 11 to 14 exist only in the In and Out
        ' Batch sets. They push Amount to 15, compared with 10 in Batch_Opn.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_ListPrice',11)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Discount',12)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Markup',13)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Price',14)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Amount',15)"
        Call ExecuteOnConnection(strQuery, 1)

        ' ManufactureName and SupplierName at 16 and 17 keep the 200 width they have in Batch_Opn.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',200,'GrdTag_B_In_ManufactureName',16)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',200,'GrdTag_B_In_SupplierName',17)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Narr',18)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Desc1 to Desc20 take SrNo 19 to 38. The twenty descriptive columns therefore start five
        ' places later than in Batch_Opn.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc1',19)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc2',20)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc3',21)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc4',22)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc5',23)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc6',24)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc7',25)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc8',26)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc9',27)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc10',28)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc11',29)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc12',30)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc13',31)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc14',32)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc15',33)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc16',34)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc17',35)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc18',36)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc19',37)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Last Batch_In row, SrNo 38, which gives 39 column rows for this Type.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_In',100,'GrdTag_B_In_Desc20',38)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Batch_Out has 36 column rows, SrNo 0 to 35. It starts with Reff and Name like Batch_In.
        ' Three 200-wide rows plus 33 at 100 give 3900.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Reff',0)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',200,'GrdTag_B_Out_Name',1)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_ManufDate',2)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_ExpDate',3)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_MRP',4)"
        Call ExecuteOnConnection(strQuery, 1)

        ' No SalePrice tags for Batch_Out, so MainQty follows MRP directly at 5, where Batch_In
        ' has SalePrice1.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_MainQty',5)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_AltQty',6)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_SubQty',7)"
        Call ExecuteOnConnection(strQuery, 1)

        ' ListPrice to Price take SrNo 8 to 11 and Amount takes 12. That is three places earlier
        ' than in Batch_In, matching the three absent SalePrice rows.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_ListPrice',8)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Discount',9)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Markup',10)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Price',11)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Amount',12)"
        Call ExecuteOnConnection(strQuery, 1)

        ' ManufactureName and SupplierName at 13 and 14 are the last 200-wide Batch columns; Narr
        ' follows at 15 with 100.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',200,'GrdTag_B_Out_ManufactureName',13)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',200,'GrdTag_B_Out_SupplierName',14)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Narr',15)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Desc1 to Desc20 take SrNo 16 to 35, each 100 wide.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc1',16)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc2',17)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc3',18)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc4',19)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc5',20)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc6',21)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc7',22)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc8',23)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc9',24)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc10',25)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc11',26)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc12',27)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc13',28)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc14',29)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc15',30)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc16',31)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc17',32)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc18',33)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc19',34)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Last Batch row. The SerialNo Types follow, each opening with a 240-wide SerialNum column
        ' at SrNo 0.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('Batch_Out',100,'GrdTag_B_Out_Desc20',35)"
        Call ExecuteOnConnection(strQuery, 1)

        ' SerialNo_Opn has 30 column rows, SrNo 0 to 29. SerialNum is 240, Supplier is 200 and the
        ' other 28 are 100. Worked total: 240 + 200 + 2800 = 3240.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',240,'GrdTag_S_Opn_SerialNum',0)"
        Call ExecuteOnConnection(strQuery, 1)

        ' SerialDate at 1, then MainQty, AltQty and SubQty at 2 to 4. In the SerialNo sets the
        ' quantities come before MRP, whereas the Parameter and Batch sets put MRP first.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_SerialDate',1)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_MainQty',2)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_AltQty',3)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_SubQty',4)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_MRP',5)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_SalePrice1',6)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_SalePrice2',7)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_SalePrice3',8)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Supplier at 9 is the only 200-wide SerialNo_Opn column. No Narr or Narration tag appears
        ' in any SerialNo set, so Desc1 follows directly.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',200,'GrdTag_S_Opn_Supplier',9)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Desc1 to Desc20 take SrNo 10 to 29, twenty rows at 100.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc1',10)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc2',11)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc3',12)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc4',13)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc5',14)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc6',15)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc7',16)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc8',17)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc9',18)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc10',19)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc11',20)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc12',21)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc13',22)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc14',23)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc15',24)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc16',25)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc17',26)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc18',27)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc19',28)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Last SerialNo_Opn row, SrNo 29, giving 30 rows.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Opn',100,'GrdTag_S_Opn_Desc20',29)"
        Call ExecuteOnConnection(strQuery, 1)

        ' SerialNo_In has 35 column rows, SrNo 0 to 34. SerialNum is 240, Supplier is 200 and 33
        ' rows are 100, so the total is 3740.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',240,'GrdTag_S_In_SerialNum',0)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_SerialDate',1)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_MainQty',2)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_AltQty',3)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_SubQty',4)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_MRP',5)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_SalePrice1',6)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_SalePrice2',7)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_SalePrice3',8)"
        Call ExecuteOnConnection(strQuery, 1)

        ' ListPrice, Discount, Markup, Price and Amount at SrNo 9 to 13 appear after SalePrice3.
        ' They push Supplier to 14, against 9 in SerialNo_Opn, which has no Amount tag.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_ListPrice',9)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Discount',10)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Markup',11)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Price',12)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Amount',13)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',200,'GrdTag_S_In_Supplier',14)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Desc1 to Desc20 take SrNo 15 to 34.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc1',15)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc2',16)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc3',17)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc4',18)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc5',19)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc6',20)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc7',21)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc8',22)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc9',23)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc10',24)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc11',25)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc12',26)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc13',27)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc14',28)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc15',29)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc16',30)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc17',31)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc18',32)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc19',33)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Last SerialNo_In row, SrNo 34, giving 35 rows.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_In',100,'GrdTag_S_In_Desc20',34)"
        Call ExecuteOnConnection(strQuery, 1)

        ' SerialNo_Out has 32 column rows, SrNo 0 to 31. SerialNum is 240, Supplier is 200 and 30
        ' rows are 100, for a total of 3440.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',240,'GrdTag_S_Out_SerialNum',0)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_SerialDate',1)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_MainQty',2)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_AltQty',3)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_SubQty',4)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_MRP',5)"
        Call ExecuteOnConnection(strQuery, 1)

        ' No SalePrice tags here, so ListPrice follows MRP directly at 6. Price is at 9 and Amount
        ' at 10, three places earlier than in SerialNo_In.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_ListPrice',6)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Discount',7)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Markup',8)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Price',9)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Amount',10)"
        Call ExecuteOnConnection(strQuery, 1)

        ' Supplier at 11 with 200, then Desc1 to Desc20 at 12 to 31.
        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',200,'GrdTag_S_Out_Supplier',11)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc1',12)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc2',13)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc3',14)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc4',15)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc5',16)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc6',17)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc7',18)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc8',19)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc9',20)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc10',21)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc11',22)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc12',23)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc13',24)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc14',25)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc15',26)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc16',27)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc17',28)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc18',29)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc19',30)"
        Call ExecuteOnConnection(strQuery, 1)

        strQuery = " INSERT INTO ColumnConfig  ([Type],[Width],[TagName],[SrNo]) VALUES ('SerialNo_Out',100,'GrdTag_S_Out_Desc20',31)"
        ' Last of the 324 inserts. The method returns right after it, so ColumnConfig holds the
        ' full default set only once every statement above has run.
        Call ExecuteOnConnection(strQuery, 1)

    End Sub

End Class
