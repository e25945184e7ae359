' Fills the AccItemListConfig table with a fixed catalogue of field-name rows, one INSERT per row,
' and sends each one through ExecuteOnConnection with the same second argument, 1. The only method
' first calls InsertAccItemListMultiConfig. It then writes the rows grouped by the Type column (2,
' then 6) and, within each Type, by the List column (2 first, then 1). SrNo counts rows only
' inside one List and Type pair, so the same SrNo, and even the same FieldName, comes back under
' another pair. The only state shared between statements is the reused Str variable, and nothing
' is read back from the database.
Partial Public Class CreateCompDB
    ''' <summary>
    ''' Issues 318 inserts in a fixed order: 6 rows for Type 2 and List 2, then 147 for Type 2 and
    ''' List 1, then 6 for Type 6 and List 2, then 159 for Type 6 and List 1. It takes no arguments
    ''' and returns nothing. Existing rows are not checked first, so a second call sends every
    ''' statement again, and whether duplicates are refused depends on the table's own keys. There
    ''' is no Try block here, so an exception from any call ends the method and leaves the later
    ''' rows unwritten.
    ''' </summary>
    Public Sub InsertAccItemListConfig()
        ' Runs before the first AccItemListConfig insert. Nothing it returns or sets is read
        ' below, so the only link between its writes and these is the order in which they happen.
        InsertAccItemListMultiConfig()
        ' Str is reused for every statement. Each assignment replaces the whole SQL text before
        ' the next ExecuteOnConnection call, so no statement is built on top of the previous one.
        Dim Str As String = ""
        ' SrNo 1 to 6 with List 2 form the first group for Type 2. Every value is a literal inside
        ' the SQL text rather than a parameter, so a new FieldName that holds an apostrophe must
        ' have it doubled ('') or the statement will not parse.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (1,'Name',2,2)"
        ' Whatever ExecuteOnConnection returns is ignored. A call that reports failure without
        ' throwing does not stop the inserts that follow, so a partial table is possible if one
        ' statement is rejected.
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (2,'Alias',2,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (3,'Print_Name',2,2)"
        ExecuteOnConnection(Str, 1)

        ' Under_Group takes SrNo 4 in List 2. The Type 6 block later reuses this exact FieldName
        ' and SrNo with List 2, so only the Type value tells the two rows apart.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (4,'Under_Group',2,2)"
        ExecuteOnConnection(Str, 1)

        ' Opening_Bal and Previous_Bal close the List 2 group at SrNo 5 and 6. The rows whose
        ' names end in _DrCr sit in List 1 instead, at SrNo 3 and 4, so a reader that pairs them
        ' has to cross between lists.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (5,'Opening_Bal',2,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (6,'Previous_Bal',2,2)"
        ExecuteOnConnection(Str, 1)

        ' List 1 for Type 2 starts at SrNo 3, not 1, so SrNo 3 and 4 appear in both lists of this
        ' Type. For example, SrNo 3 is Print_Name under List 2 but Opening_Bal_DrCr under List 1,
        ' so a lookup must filter on List and Type as well as SrNo.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (3,'Opening_Bal_DrCr',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (4,'Previous_Bal_DrCr',1,2)"
        ExecuteOnConnection(Str, 1)

        ' BillByBill takes SrNo 5, and Category1 and Category2 follow at 6 and 7. The same two
        ' category names come back in Type 6 at SrNo 3 and 4, so these names are not unique across
        ' Types.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (5,'BillByBill',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (6,'Category1',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (7,'Category2',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Each of the next two pairs puts the sale row first and the purchase row second:
        ' Credit_Day_Sale 8 and Credit_Day_Purchase 9, then Tag_Sales_Price_List 10 and
        ' Tag_Purchase_Price_List 11.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (8,'Credit_Day_Sale',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (9,'Credit_Day_Purchase',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (10,'Tag_Sales_Price_List',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (11,'Tag_Purchase_Price_List',1,2)"
        ExecuteOnConnection(Str, 1)

        ' Numbering jumps from 11 to 13, so this List and Type pair has no SrNo 12. SrNo runs from
        ' 3 to 150 with that one gap, which gives 147 rows, so neither the highest SrNo nor SrNo
        ' minus 2 equals the row count.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (13,'TDS_TCS_Account',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (14,'Type_Dealer',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (15,'Transport',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (16,'Station',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Each Enable_ row sits directly before the similarly named Default_ row: 17 and 18 for
        ' the sale type, then 19 and 20 for the purchase type. Inserting a row between them would
        ' shift every later SrNo unless the numbers are set by hand.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (17,'Enable_Def_Sale_Type',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (18,'Default_Sale_Type',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (19,'Enable_Def_Purchase_Type',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (20,'Default_Purchase_Type',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Enable_Contact is at 21 and Contact at 22, in the same flag-then-value order used at 17
        ' to 20.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (21,'Enable_Contact',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (22,'Contact',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Cheque_Format_Name takes 23. It is separate from Cheque_Name at 88, which sits with the
        ' bank rows further down.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (23,'Cheque_Format_Name',1,2)"
        ExecuteOnConnection(Str, 1)
        ' TDS_Applicable and TCS_Applicable take 24 and 25. TDS_TCS_Account was already inserted
        ' earlier at 13, so the related names are not next to each other in SrNo.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (24,'TDS_Applicable',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (25,'TCS_Applicable',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (26,'Party_Payee',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Freeze_Sale_Type and Freeze_Purchase_Type take 27 and 28, keeping the sale-then-purchase
        ' order of the Default_ rows at 17 to 20.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (27,'Freeze_Sale_Type',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (28,'Freeze_Purchase_Type',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Enable_Contact_Ledger, Enable_DateofBirth and Enable_DateOfAnniversry take 29 to 31.
        ' Each has a similarly named row exactly 11 higher: Contact_Ledger 40, DateofBirth 41 and
        ' DateOfAnniversary 42. Names are stored exactly as written here, so any code that matches
        ' on FieldName must use these same spellings.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (29,'Enable_Contact_Ledger',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (30,'Enable_DateofBirth',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (31,'Enable_DateOfAnniversry',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Drug_Expiry_Date1 and Drug_Expiry_Date2 take 32 and 33. The related Drug_License1 and
        ' Drug_License2 rows come much later, at 86 and 87.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (32,'Drug_Expiry_Date1',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (33,'Drug_Expiry_Date2',1,2)"
        ExecuteOnConnection(Str, 1)
        ' The four _SalePrice rows at 34 to 37 run in the order Parameter, Batch, ItemSRNo, MRP.
        ' The Type 6 Enable_..._Wise_Details rows at 156 to 159 use the order Batch, Parameter,
        ' Serial_No, MRP, so matching positions in the two Types do not name the same kind of
        ' detail.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (34,'Parameter_SalePrice',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (35,'Batch_SalePrice',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (36,'ItemSRNo_SalePrice',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (37,'MRP_SalePrice',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Trade_Type and Department take 38 and 39, the last rows before the contact and address
        ' run that begins at 40.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (38,'Trade_Type',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (39,'Department',1,2)"
        ExecuteOnConnection(Str, 1)

        ' Contact_Ledger, DateofBirth and DateOfAnniversary at 40 to 42 are the value rows matched
        ' by the Enable_ rows at 29 to 31. Organisation at 43 comes just before the address lines.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (40,'Contact_Ledger',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (41,'DateofBirth',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (42,'DateOfAnniversary',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (43,'Organisation',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Address_Linen gets SrNo 43 plus n, so Address_Line4 is 47. City, State and Country
        ' follow at 48, 49 and 50.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (44,'Address_Line1',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (45,'Address_Line2',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (46,'Address_Line3',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (47,'Address_Line4',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (48,'City',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (49,'State',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (50,'Country',1,2)"
        ExecuteOnConnection(Str, 1)

        ' The contact rows at 51 to 56 finish the primary group that began at 44. The whole 44 to
        ' 56 range is repeated with an Alt_ prefix right after it.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (51,'Tel_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (52,'Contact_Person',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (53,'Mobile_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (54,'Email_ID',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (55,'Skype_ID',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (56,'Website',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Every Alt_ row at 57 to 69 sits exactly 13 above its primary counterpart at 44 to 56.
        ' For example, City 48 pairs with Alt_City 61, and Email_ID 54 pairs with Alt_EMAil_ID 67.
        ' The Alt_ names keep their own casing, so whether a lookup ignores case depends on the
        ' database collation.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (57,'Alt_Address_Line1',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (58,'Alt_Address_Line2',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (59,'Alt_Address_Line3',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (60,'Alt_Address_Line4',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (61,'Alt_City',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (62,'Alt_State',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (63,'Alt_Country',1,2)"
        ExecuteOnConnection(Str, 1)


        ' The Alt_ contact rows at 64 to 69 continue the same offset of 13: Tel_No 51 pairs with
        ' Alt_Tel_No 64, and Website 56 pairs with Alt_Website 69.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (64,'Alt_Tel_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (65,'Alt_Contact_Person',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (66,'Alt_Mobile_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (67,'Alt_EMAil_ID',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (68,'Alt_Skype_ID',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (69,'Alt_Website',1,2)"
        ExecuteOnConnection(Str, 1)

        ' Fax at 70 has no Alt_ counterpart and follows the mirrored block directly. Adding an
        ' Alt_ row here would break the offset of 13 for every later number unless SrNo values are
        ' shifted by hand.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (70,'Fax',1,2)"
        ExecuteOnConnection(Str, 1)

        ' Enable_Email_Query and Enable_SMS_Query take 71 and 72. Neither has a separate value row
        ' in this method.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (71,'Enable_Email_Query',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (72,'Enable_SMS_Query',1,2)"
        ExecuteOnConnection(Str, 1)

        ' ITPan and Aadhaar_No take 73 and 74, and Ward follows alone at 75.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (73,'ITPan',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (74,'Aadhaar_No',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (75,'Ward',1,2)"
        ExecuteOnConnection(Str, 1)

        ' Seven registration-number rows run from 76 (LST_No) to 82 (IECode), one statement each
        ' and in one unbroken run.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (76,'LST_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (77,'CST_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (78,'TIN',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (79,'LBT_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (80,'GSTIN',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (81,'Service_Tax_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (82,'IECode',1,2)"
        ExecuteOnConnection(Str, 1)
        ' Multi_Currency at 83 comes before the two default-currency rows at 84 and 85. These are
        ' the only FieldNames in this Type that begin with Multi_.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (83,'Multi_Currency',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (84,'Multi_Op_DefCurr',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (85,'Multi_DefCurr',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (86,'Drug_License1',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (87,'Drug_License2',1,2)"
        ExecuteOnConnection(Str, 1)

        ' The five bank rows at 88 to 92 run from Cheque_Name to IFSC_Code, and MaxCrLmt follows
        ' at 93 before the notes begin.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (88,'Cheque_Name',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (89,'Bank_Name',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (90,'Bank_Account_No',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (91,'Branch_Name',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (92,'IFSC_Code',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (93,'MaxCrLmt',1,2)"
        ExecuteOnConnection(Str, 1)

        ' Notesn gets SrNo 93 plus n, so Notes1 is 94 and Notes10 is 103. Here the numbered names
        ' are in numeric order, unlike the numbered names in the Type 6 block.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (94,'Notes1',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (95,'Notes2',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (96,'Notes3',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (97,'Notes4',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (98,'Notes5',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (99,'Notes6',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (100,'Notes7',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (101,'Notes8',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (102,'Notes9',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (103,'Notes10',1,2)"
        ExecuteOnConnection(Str, 1)

        ' Option_Fieldn gets SrNo 103 plus n, from 104 for Option_Field1 to 123 for
        ' Option_Field20. The same twenty names come back under Type 6 with other numbers, such as
        ' Option_Field1 at 35, so a FieldName identifies a row only together with its Type.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (104,'Option_Field1',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (105,'Option_Field2',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (106,'Option_Field3',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (107,'Option_Field4',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (108,'Option_Field5',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (109,'Option_Field6',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (110,'Option_Field7',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (111,'Option_Field8',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (112,'Option_Field9',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (113,'Option_Field10',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (114,'Option_Field11',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (115,'Option_Field12',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (116,'Option_Field13',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (117,'Option_Field14',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (118,'Option_Field15',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (119,'Option_Field16',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (120,'Option_Field17',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (121,'Option_Field18',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (122,'Option_Field19',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (123,'Option_Field20',1,2)"
        ExecuteOnConnection(Str, 1)


        ' TaxType at 124 is followed by the two depreciation-rate rows at 125 and 126 and by
        ' Balance_CompAct at 127. Each is inserted with its own statement and none depends on
        ' another.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (124,'TaxType',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (125,'Annual_DepRate',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (126,'Half_DepRate',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (127,'Balance_CompAct',1,2)"
        ExecuteOnConnection(Str, 1)

        ''For Gst Info
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (128,'GST_Applicaple',1,2)"
        ' The group from 128 to 135 holds eight rows. FieldName text is stored exactly as typed,
        ' so code that reads GST_Applicaple or ITC_Eligibilty must use those same strings.
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (129,'ITC_Eligibilty',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (130,'GST_Category',1,2)"
        ExecuteOnConnection(Str, 1)

        ' Type 2 uses HSN_Code at 131, while Type 6 uses the different name HSN_GST_Code at 22, so
        ' shared lookup code cannot assume one name covers both Types.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (131,'HSN_Code',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (132,'Reverse_Charge',1,2)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (133,'PinCode',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (134,'Distance',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (135,'Mode',1,2)"
        ExecuteOnConnection(Str, 1)
        '''Other Info 
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (136,'Maintain_Cr',1,2)"
        ' Maintain_Cr, Allocate_ItemCost and Enable_Salesman take 136 to 138. The flag row comes
        ' right before the per-salesman rows that follow it.
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (137,'Allocate_ItemCost',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (138,'Enable_Salesman',1,2)"
        ExecuteOnConnection(Str, 1)
        ' The salesman rows come in triples: for salesman k, Name is 136 + 3k, Mode is 137 + 3k
        ' and Commission is 138 + 3k. For k = 2 that gives 142, 143 and 144.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (139,'Salesman1_Name',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (140,'Salesman1_Mode',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (141,'Salesman1_Commission',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (142,'Salesman2_Name',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (143,'Salesman2_Mode',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (144,'Salesman2_Commission',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (145,'Salesman3_Name',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (146,'Salesman3_Mode',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (147,'Salesman3_Commission',1,2)"
        ExecuteOnConnection(Str, 1)
        ' The AppliedOn rows are kept after all three triples rather than inside them, at 147 + k,
        ' so k = 3 gives 150. That is the last and highest SrNo for Type 2.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (148,'Salesman1_AppliedOn',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (149,'Salesman2_AppliedOn',1,2)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (150,'Salesman3_AppliedOn',1,2)"
        ExecuteOnConnection(Str, 1)

        ''' STOCKITEM
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (1,'Name',2,6)"
        ' Type 6 restarts SrNo at 1 with List 2. Its first four FieldNames at 1 to 4 match Type
        ' 2's List 2 rows exactly. Positions 5 and 6 differ: Main_Unit and Opening_Balance_Main
        ' here, against Opening_Bal and Previous_Bal there.
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (2,'Alias',2,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (3,'Print_Name',2,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (4,'Under_Group',2,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (5,'Main_Unit',2,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (6,'Opening_Balance_Main',2,6)"
        ExecuteOnConnection(Str, 1)

        ' Unlike Type 2, List 1 for Type 6 begins at SrNo 1 and has no gaps up to 159. From 1 to
        ' 107 the numbers follow a sorted text order of FieldName (ignoring case), not a numeric
        ' or grouped order.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (1,'Alternate_Unit',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (2,'Applied_On_Sub_Price',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (3,'Category1',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (4,'Category2',1,6)"
        ExecuteOnConnection(Str, 1)

        ' Rows 5 to 9 keep the text-sorted order, so the two names beginning Conversion come
        ' before the three beginning Converstion. The names are stored as written, and lookups
        ' must match them exactly.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (5,'Conversion_Factor_Alternate',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (6,'Conversion_Type_Alternate',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (7,'Converstion_Factor_Packing',1,6)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (8,'Converstion_Factor_Sub',1,6)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (9,'Converstion_Type_Sub',1,6)"
        ExecuteOnConnection(Str, 1)

        ' Because the order is by text, Description10 comes before Description2. Description1 gets
        ' 10, Description10 gets 11, and Descriptionk for k from 2 to 9 gets 10 + k, so
        ' Description9 is 19.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (10,'Description1',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (11,'Description10',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (12,'Description2',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (13,'Description3',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (14,'Description4',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (15,'Description5',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (16,'Description6',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (17,'Description7',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (18,'Description8',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (19,'Description9',1,6)"
        ExecuteOnConnection(Str, 1)
        ' Expiry_Days, Freeze_MC, HSN_GST_Code and MC_Name take 20 to 23, still in sorted text
        ' order. This is why MC_Name ends up far from Freeze_MC even though both names contain MC.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (20,'Expiry_Days',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (21,'Freeze_MC',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (22,'HSN_GST_Code',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (23,'MC_Name',1,6)"
        ExecuteOnConnection(Str, 1)
        ' The minimum-price and MRP rows come in groups of three, ordered Alternate, Main, Sub:
        ' Minimum_ at 24 to 26 and MRP_ at 27 to 29.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (24,'Minimum_Aliternate_Price',1,6)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (25,'Minimum_Main_Price',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (26,'Minimum_Sub_Price',1,6)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (27,'MRP_Alternate',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (28,'MRP_Main',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (29,'MRP_Sub',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (30,'Note1',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (31,'Note2',1,6)"
        ExecuteOnConnection(Str, 1)
        ' Opening_Balance_Alternate and Opening_Balance_Sub are in List 1 at 32 and 33, while
        ' Opening_Balance_Main was placed in List 2 at SrNo 6. Opening_Stock_Value_Main follows at
        ' 34.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (32,'Opening_Balance_Alternate',1,6)"
        ExecuteOnConnection(Str, 1)

        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (33,'Opening_Balance_Sub',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (34,'Opening_Stock_Value_Main',1,6)"
        ExecuteOnConnection(Str, 1)
        ' The text order scatters the option fields: Option_Field1 is 35, Option_Field10 to 19 are
        ' 36 to 45, Option_Field2 is 46 and Option_Field20 is 47. Option_Fieldk for k from 3 to 9
        ' is 45 + k, so Option_Field5 is 50.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (35,'Option_Field1',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (36,'Option_Field10',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (37,'Option_Field11',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (38,'Option_Field12',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (39,'Option_Field13',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (40,'Option_Field14',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (41,'Option_Field15',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (42,'Option_Field16',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (43,'Option_Field17',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (44,'Option_Field18',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (45,'Option_Field19',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (46,'Option_Field2',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (47,'Option_Field20',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (48,'Option_Field3',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (49,'Option_Field4',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (50,'Option_Field5',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (51,'Option_Field6',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (52,'Option_Field7',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (53,'Option_Field8',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (54,'Option_Field9',1,6)"
        ExecuteOnConnection(Str, 1)
        ' Packing_Unit at 55 and Pick_Item_Info at 56 fall between the option fields and the
        ' purchase rows only because of the sorted text order.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (55,'Packing_Unit',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (56,'Pick_Item_Info',1,6)"
        ExecuteOnConnection(Str, 1)
        ' The fourteen Purchase_ rows at 57 to 70 line up with the fourteen Sale_ rows at 71 to
        ' 84, offset by 14, so Purchase_Discount 62 pairs with Sale_Discount 76. The
        ' alternate-price rows at 65 and 79 are not spelled the same after their prefixes, so
        ' stripping Purchase_ or Sale_ does not pair them.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (57,'Purchase_Account_Name',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (58,'Purchase_Applied_On_Price',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (59,'Purchase_Compound_Discount',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (60,'Purchase_Compound_Markup',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (61,'Purchase_Default_Unit',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (62,'Purchase_Discount',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (63,'Purchase_Markup',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (64,'Purchase_Notional_Value',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (65,'Purchase_Price_Allternate',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (66,'Purchase_Price_Main',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (67,'Purchase_Price_Packing',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (68,'Purchase_Price_Sub',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (69,'Purchase_Specify_Discount',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (70,'Purchase_Specify_Markup',1,6)"
        ExecuteOnConnection(Str, 1)
        ' The Sale_ group begins at 71 and keeps the same suffix order as the Purchase_ group.
        ' Sale_Price_Packing at 81 lines up with Purchase_Price_Packing at 67.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (71,'Sale_Account_Name',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (72,'Sale_Applied_On_Price',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (73,'Sale_Compound_Discount',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (74,'Sale_Compound_Markup',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (75,'Sale_Default_Unit',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (76,'Sale_Discount',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (77,'Sale_Markup',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (78,'Sale_Notional_Value',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (79,'Sale_Price_Alternate',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (80,'Sale_Price_Main',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (81,'Sale_Price_Packing',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (82,'Sale_Price_Sub',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (83,'Sale_Specify_Discount',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (84,'Sale_Specify_Markup',1,6)"
        ExecuteOnConnection(Str, 1)
        ' The SaleMan rows run from 85 to 98. Applied_Onk is 84 + k; an unnumbered
        ' SaleMan_Commission at 88 comes before Saleman_Commissionk at 88 + k; SaleMan_Mode at 92
        ' comes before SaleMan_Modek at 92 + k; and SaleMan_Namek is 95 + k. The casing switches
        ' between SaleMan and Saleman, and the stored text keeps it.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (85,'SaleMan_Applied_On1',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (86,'SaleMan_Applied_On2',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (87,'SaleMan_Applied_On3',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (88,'SaleMan_Commission',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (89,'Saleman_Commission1',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (90,'Saleman_Commission2',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (91,'Saleman_Commission3',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (92,'SaleMan_Mode',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (93,'SaleMan_Mode1',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (94,'SaleMan_Mode2',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (95,'SaleMan_Mode3',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (96,'SaleMan_Name1',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (97,'SaleMan_Name2',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (98,'SaleMan_Name3',1,6)"
        ExecuteOnConnection(Str, 1)
        ' Self_Price_ rows at 99 to 101 use the same Alternate, Main, Sub order as the MRP_ and
        ' Minimum_ groups. Stock_Valuation at 102 and Sub_Unit at 103 follow.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (99,'Self_Price_Alternate',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (100,'Self_Price_Main',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (101,'Self_Price_Sub',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (102,'Stock_Valuation',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (103,'Sub_Unit',1,6)"
        ExecuteOnConnection(Str, 1)
        ' Tax_Category, Tax_Type_Name, Type_Of_Item and Vendor_Name take 104 to 107. Vendor_Name
        ' closes the text-sorted stretch; from 108 on, rows are numbered by series.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (104,'Tax_Category',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (105,'Tax_Type_Name',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (106,'Type_Of_Item',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (107,'Vendor_Name',1,6)"
        ExecuteOnConnection(Str, 1)

        ' Sale_Price_nn_Multi uses a two-digit, zero-padded suffix and gets SrNo 107 + n. For
        ' example, Sale_Price_10_Multi is 117 and Sale_Price_24_Multi is 131.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (108,'Sale_Price_01_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (109,'Sale_Price_02_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (110,'Sale_Price_03_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (111,'Sale_Price_04_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (112,'Sale_Price_05_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (113,'Sale_Price_06_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (114,'Sale_Price_07_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (115,'Sale_Price_08_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (116,'Sale_Price_09_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (117,'Sale_Price_10_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (118,'Sale_Price_11_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (119,'Sale_Price_12_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (120,'Sale_Price_13_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (121,'Sale_Price_14_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (122,'Sale_Price_15_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (123,'Sale_Price_16_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (124,'Sale_Price_17_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (125,'Sale_Price_18_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (126,'Sale_Price_19_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (127,'Sale_Price_20_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (128,'Sale_Price_21_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (129,'Sale_Price_22_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (130,'Sale_Price_23_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (131,'Sale_Price_24_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        ' Purc_Price_nn_Multi gets SrNo 131 + n, from 132 to 155. Each purchase slot sits exactly
        ' 24 above the sale slot with the same number, for example 10 at 117 and 141.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (132,'Purc_Price_01_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (133,'Purc_Price_02_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (134,'Purc_Price_03_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (135,'Purc_Price_04_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (136,'Purc_Price_05_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (137,'Purc_Price_06_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (138,'Purc_Price_07_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (139,'Purc_Price_08_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (140,'Purc_Price_09_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (141,'Purc_Price_10_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (142,'Purc_Price_11_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (143,'Purc_Price_12_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (144,'Purc_Price_13_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (145,'Purc_Price_14_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (146,'Purc_Price_15_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (147,'Purc_Price_16_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (148,'Purc_Price_17_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (149,'Purc_Price_18_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (150,'Purc_Price_19_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (151,'Purc_Price_20_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (152,'Purc_Price_21_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (153,'Purc_Price_22_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (154,'Purc_Price_23_Multi',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (155,'Purc_Price_24_Multi',1,6)"
        ExecuteOnConnection(Str, 1)

        ' The four Enable_..._Wise_Details rows take 156 to 159. Because this List and Type pair
        ' has no gaps, 159 is both its highest SrNo and its row count.
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (156,'Enable_Batch_Wise_Details',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (157,'Enable_Parameter_Wise_Details',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (158,'Enable_Serial_No_Wise_Details',1,6)"
        ExecuteOnConnection(Str, 1)
        Str = " INSERT INTO AccItemListConfig  ([SrNo],[FieldName],[List],[Type]) VALUES (159,'Enable_MRP_Wise_Details',1,6)"
        ' This is the last statement. It brings the Type 6 total to 165 rows (6 in List 2 and 159
        ' in List 1), against 153 rows for Type 2.
        ExecuteOnConnection(Str, 1)

    End Sub
End Class
