' Seeds the AccItemMultiConfig table with a fixed catalogue of 238 rows, each pairing a display
' FieldName with a GrdTag_ TagName under a numeric List and Type. InsertAccItemListMultiConfig
' builds one literal INSERT per row in ChkStr and passes it straight to ExecuteOnConnection with
' the argument 1, so rows are written one statement at a time in source order. The rows fall into
' four consecutive blocks, (Type 2, List 2), (Type 2, List 1), (Type 6, List 2) and (Type 6, List
' 1), and SrNo restarts at 1 in each block. Every Type 2 TagName begins GrdTag_Acc_ and every Type
' 6 TagName begins GrdTag_Itm_. The method relies on nothing from the rest of the class except
' ExecuteOnConnection.
Partial Public Class CreateCompDB


    ''' <summary>
    ''' Takes no input and returns nothing; its whole effect is the 238 inserts below. It neither
    ''' checks for existing rows nor deletes any first, so running it against a table that already
    ''' holds these rows adds another copy of each unless the table's own keys reject them, which
    ''' makes it a step for a freshly created table. No transaction or error handling appears here,
    ''' so whether a failed insert stops the later ones, and whether earlier rows stay, is decided
    ''' inside ExecuteOnConnection.
    ''' </summary>
    Public Sub InsertAccItemListMultiConfig()
        ' Reused as scratch text for every statement. The empty starting value is overwritten
        ' before it is first used, and each line assigns a complete statement before executing it,
        ' so no row's SQL carries anything over from the row before.
        Dim ChkStr As String = ""

        ' First block: Type 2, List 2, SrNo 1 to 6. Each statement names its five columns
        ' explicitly, so it does not depend on the table's column order, though any other column
        ' the table has must accept a default or null. The brackets quote the column names, which
        ' matters for words such as Type that are also SQL keywords. The colon puts two statements
        ' on one line: ChkStr is assigned, then executed, before the next line replaces it.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 1,'Name','GrdTag_Acc_Name',2,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 2,'Alias','GrdTag_Acc_AliasName',2,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 3,'Print_Name','GrdTag_Acc_PrintName',2,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Group is only a string value inside quotes here, so its being an SQL keyword has no
        ' effect; it would need brackets only if it were used as a column name.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 4,'Group','GrdTag_Acc_UnderGrp',2,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Opening_Bal and Opening_Bal_DrCr sit as an adjacent pair at SrNo 5 and 6; the same
        ' amount-then-DrCr pairing reappears at the end of the List 1 block as Previous_Bal and
        ' Previous_Bal_DrCr at SrNo 126 and 127.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 5,'Opening_Bal','GrdTag_Acc_OpnBal',2,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Last row of the (Type 2, List 2) block, which therefore holds six rows with SrNo 1 to 6
        ' and no gaps.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 6,'Opening_Bal_DrCr','GrdTag_Acc_OpnBalDRCR',2,2 )" : ExecuteOnConnection(ChkStr, 1)

        ' Second block: Type stays 2 but List changes to 1 and SrNo restarts at 1, so SrNo 1 to 6
        ' now occur twice for Type 2 (SrNo 1 is Name in List 2 and Tax_Type here). Within one Type
        ' only the pair of List and SrNo identifies a row; a lookup by Type and SrNo alone returns
        ' two rows for any SrNo from 1 to 6. This block runs without gaps up to SrNo 131.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 1,'Tax_Type','GrdTag_Acc_TaxType',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 2,'Bill_By_Bill','GrdTag_Acc_BillByBill',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Sale and purchase credit days are adjacent, sale first, at SrNo 3 and 4; the later sale
        ' and purchase groups in this block follow the same sale-before-purchase order.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 3,'Sale_Credit_Days','GrdTag_Acc_CreditDaySale',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 4,'Purchase_Credit_Days','GrdTag_Acc_CreditDayPur',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 5,'Multi_Currency','GrdTag_Acc_MultiCurrency',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Start of the primary contact group, SrNo 6 to 18: four address lines at 6 to 9, then
        ' City, State, Country, Tel_No, Contact_Person, Mobile_No, Email, Whatsapp_No and Website.
        ' Its thirteen rows are mirrored one for one by the Alt_ group that starts at SrNo 19.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 6,'Address_Line_1','GrdTag_Acc_Add1',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 7,'Address_Line_2','GrdTag_Acc_Add2',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 8,'Address_Line_3','GrdTag_Acc_Add3',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Values are spliced into the SQL as literal text between single quotes, so any new
        ' FieldName or TagName containing an apostrophe would have to double it to keep the
        ' statement valid; none of the current values contain one.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 9,'Address_Line4','GrdTag_Acc_Add4',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' City, State and Country follow the four address lines at SrNo 10 to 12; their Alt_
        ' counterparts sit at 23 to 25.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 10,'City','GrdTag_Acc_City',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 11,'State','GrdTag_Acc_StateName',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 12,'Country','GrdTag_Acc_CountryName',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 13,'Tel_No','GrdTag_Acc_TelNo',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 14,'Contact_Person','GrdTag_Acc_ContactPerson',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 15,'Mobile_No','GrdTag_Acc_MobileNo',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 16,'Email','GrdTag_Acc_EMAil',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 17,'Whatsapp_No','GrdTag_Acc_Skype',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 18,'Website','GrdTag_Acc_Website',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Alternate contact group, SrNo 19 to 31: it repeats the thirteen fields of SrNo 6 to 18
        ' in the same order, each exactly 13 higher. For example Tel_No at 13 becomes Alt_Tel_No
        ' at 26 and City at 10 becomes Alt_City at 23. The TagName gains Alt, after Add for the
        ' address lines (GrdTag_Acc_Add1 to GrdTag_Acc_AddAlt1) and at the end for the rest
        ' (GrdTag_Acc_TelNo to GrdTag_Acc_TelNoAlt).
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 19,'Alt_Address_Line_1','GrdTag_Acc_AddAlt1',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 20,'Alt_Address_Line_2','GrdTag_Acc_AddAlt2',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 21,'Alt_Address_Line_3','GrdTag_Acc_AddAlt3',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 22,'Alt_Address_Line4','GrdTag_Acc_AddAlt4',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Alt_City at SrNo 23 is City's SrNo 10 plus the group offset of 13; the Alt_ rows after
        ' it keep that offset up to Alt_Website at 31, which mirrors Website at 18.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 23,'Alt_City','GrdTag_Acc_CityAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 24,'Alt_State','GrdTag_Acc_StateNameAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 25,'Alt_Country','GrdTag_Acc_CountryNameAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 26,'Alt_Tel_No','GrdTag_Acc_TelNoAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 27,'Alt_Contact_Person','GrdTag_Acc_ContactPersonAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 28,'Alt_Mobile_No','GrdTag_Acc_MobileNoAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 29,'Alt_Email','GrdTag_Acc_EMAilAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 30,'Alt_Whatsapp_No','GrdTag_Acc_SkypeAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Last row of the alternate contact group; the next row, Transport at SrNo 32, begins a
        ' run of five rows up to Mode at 36 that has no Alt_ counterpart.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 31,'Alt_Website','GrdTag_Acc_WebsiteAlt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Transport, Station, Pincode, Distance and Mode fill SrNo 32 to 36 in one unbroken run.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 32,'Transport','GrdTag_Acc_Transport',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 33,'Station','GrdTag_Acc_Station',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 34,'Pincode','GrdTag_Acc_PinCode',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 35,'Distance','GrdTag_Acc_Distance',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 36,'Mode','GrdTag_Acc_Mode',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Two flag-and-value pairs follow: each Enable_ row sits directly before the row named the
        ' same without the prefix, Birth_Date at 37 and 38 and Anniversary_Date at 39 and 40, and
        ' their TagNames pair the same way with Spc before the value tag.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 37,'Enable_Birth_Date','GrdTag_Acc_SpcDateofBirth',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 38,'Birth_Date','GrdTag_Acc_DateofBirth',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 39,'Enable_Anniversary_Date','GrdTag_Acc_SpcDateOfAnniversry',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 40,'Anniversary_Date','GrdTag_Acc_DateOfAnniversary',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Sale and purchase each get a trio of Specify_Default, Default and Freeze rows: sale at
        ' SrNo 41 to 43, purchase at 44 to 46. Each purchase row is 3 above its sale counterpart,
        ' so Default_Sale_Type at 42 corresponds to Default_Purchase_Type at 45.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 41,'Specify_Default_Sale_Type','GrdTag_Acc_SpcDefSaleType',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 42,'Default_Sale_Type','GrdTag_Acc_DefaultSaleType',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 43,'Freeze_Sale_Type','GrdTag_Acc_FreezeSaleType',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Purchase trio begins at SrNo 44, exactly 3 after Specify_Default_Sale_Type at 41,
        ' keeping the same Specify, Default, Freeze order.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 44,'Specify_Default_Purchase_Type','GrdTag_Acc_SpcDefPurType',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 45,'Default_Purchase_Type','GrdTag_Acc_DefaultPurcType',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 46,'Freeze_Purchase_Type','GrdTag_Acc_FreezePurType',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Registration and tax identification rows run from Type_Dealer at SrNo 47 through Ward at
        ' 58 in one unbroken sequence.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 47,'Type_Dealer','GrdTag_Acc_TypeDealer',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 48,'GSTIN','GrdTag_Acc_GSTIN',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 49,'CST_No','GrdTag_Acc_CSTNo',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 50,'Aadhaar_No','GrdTag_Acc_AadhaarNo',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 51,'IECode','GrdTag_Acc_IECode',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 52,'GST_Applicaple','GrdTag_Acc_GSTApplicaple',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 53,'ITC_Eligibilty','GrdTag_Acc_ITCEligibilty',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 54,'GST_Category','GrdTag_Acc_GSTCate',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 55,'ReverseCharge','GrdTag_Acc_ReverseCharge',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 56,'HSNCode','GrdTag_Acc_HSNCode',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 57,'ITPan','GrdTag_Acc_ITPan',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 58,'Ward','GrdTag_Acc_Ward',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' First TDS and TCS group, SrNo 59 to 62. More TDS and TCS rows appear at the very end of
        ' the block, SrNo 128 to 131, rather than here; rows added at the end leave every existing
        ' SrNo unchanged, whereas inserting beside these would mean renumbering every later row of
        ' the block.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 59,'TDS_Applicable','GrdTag_Acc_TDSApplicable',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 60,'TCS_Applicable','GrdTag_Acc_TCSApplicable',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 61,'TDS_TCS_Account','GrdTag_Acc_TDSTCSAccount',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 62,'Party_Payee','GrdTag_Acc_PartyPayee',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Two licence slots at SrNo 63 to 66, each an Enable_Drug_Licence row directly followed by
        ' its Drug_Licence_Expiry_Date row, so slot n takes SrNo 61 + 2n and 62 + 2n: slot 2 gives
        ' 65 and 66.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 63,'Enable_Drug_Licence_1','GrdTag_Acc_DrugLic1',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 64,'Drug_Licence_Expiry_Date_1','GrdTag_Acc_DrugExpiryDate1',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 65,'Enable_Drug_Licence_2','GrdTag_Acc_DrugLic2',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 66,'Drug_Licence_Expiry_Date_2','GrdTag_Acc_DrugExpiryDate2',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Depreciation and asset rows fill SrNo 67 to 74, from Annual_Dep_Rate through
        ' Scrapped_Value, with Half_Dep_Rate directly after the annual rate.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 67,'Annual_Dep_Rate','GrdTag_Acc_AnnualDepRate',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 68,'Half_Dep_Rate','GrdTag_Acc_HalfDepRate',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 69,'Classification','GrdTag_Acc_Classification',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 70,'Original_Cost','GrdTag_Acc_OriginalCost',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 71,'Life_In_Year','GrdTag_Acc_LifeInYear',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 72,'Purchase_Date','GrdTag_Acc_PurchaseDate',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 73,'Balance_Company_Act','GrdTag_Acc_BalanceCompAct',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 74,'Scrapped_Value','GrdTag_Acc_ScrappedValue',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Credit limit flag and amount take SrNo 75 and 76, following the Enable_-style pattern of
        ' flag before value seen earlier, though named Maintain_ rather than Enable_.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 75,'Maintain_Credit_Limit','GrdTag_Acc_MaintainCr',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 76,'Maximum_Credit_Limit','GrdTag_Acc_MaxCrLmt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Cost centre rows at SrNo 77 to 79 break the one-flag-one-value pattern: two flags come
        ' first, and only the default-account flag at 78 has a value row,
        ' Cost_Center_Default_Account at 79, after it.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 77,'Enable_Cost_Center_Amt','GrdTag_Acc_EnableCostCenterAmt',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 78,'Enable_Cost_Center_Default_Account','GrdTag_Acc_EnableCostCenterDefAccount',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 79,'Cost_Center_Default_Account','GrdTag_Acc_CostCenterDefAcc',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Two price-list tags at SrNo 80 and 81 in sale-then-purchase order, then five _SalePrice
        ' rows at 82 to 86 that have no purchase counterparts in this block.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 80,'Tag_Sales_Price_List','GrdTag_Acc_TagSalesPList',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 81,'Tag_Purchase_Price_List','GrdTag_Acc_TagPurPList',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' ItemSRNo, Batch, Parameter, MRP and Bundle sale-price rows occupy SrNo 82 to 86, each
        ' TagName being GrdTag_Acc_ followed by the FieldName unchanged.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 82,'ItemSRNo_SalePrice','GrdTag_Acc_ItemSRNo_SalePrice',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 83,'Batch_SalePrice','GrdTag_Acc_Batch_SalePrice',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 84,'Parameter_SalePrice','GrdTag_Acc_Parameter_SalePrice',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 85,'MRP_SalePrice','GrdTag_Acc_MRP_SalePrice',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 86,'Bundle_SalePrice','GrdTag_Acc_Bundle_SalePrice',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Specify_Salesman, Enable_Target and Enable_Budget take SrNo 87 to 89; none of these is
        ' followed by a value row in this block.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 87,'Specify_Salesman','GrdTag_Acc_SpcSalesman',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 88,'Enable_Target','GrdTag_Acc_EnableTarget',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 89,'Enable_Budget','GrdTag_Acc_EnableBudget',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Cheque and bank detail rows run from SrNo 90 to 95, ending with IFSC_Code just before
        ' the numbered note fields begin.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 90,'Cheque_Format_Name','GrdTag_Acc_ChequeFormatName',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 91,'Cheque_Name','GrdTag_Acc_ChequeName',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 92,'Bank_Name','GrdTag_Acc_BankName',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 93,'Bank_Account_No','GrdTag_Acc_BankAccNo',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 94,'Branch_Name','GrdTag_Acc_BranchName',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 95,'IFSC_Code','GrdTag_Acc_IFSCCode',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Ten numbered note rows where Notes_n always has SrNo 95 + n: Notes_1 is 96 and Notes_10
        ' is 105. The TagName drops the underscore, as in GrdTag_Acc_Notes1, so a new numbered
        ' field would need both the SrNo rule and the tag spelling kept in step.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 96,'Notes_1','GrdTag_Acc_Notes1',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 97,'Notes_2','GrdTag_Acc_Notes2',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 98,'Notes_3','GrdTag_Acc_Notes3',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 99,'Notes_4','GrdTag_Acc_Notes4',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 100,'Notes_5','GrdTag_Acc_Notes5',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 101,'Notes_6','GrdTag_Acc_Notes6',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 102,'Notes_7','GrdTag_Acc_Notes7',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 103,'Notes_8','GrdTag_Acc_Notes8',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 104,'Notes_9','GrdTag_Acc_Notes9',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Notes_10 at SrNo 105 closes the notes run; the next number, 106, starts the optional
        ' fields.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 105,'Notes_10','GrdTag_Acc_Notes10',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Twenty numbered optional rows where Optional_Field_n has SrNo 105 + n, so
        ' Optional_Field_1 is 106 and Optional_Field_20 is 125. Their TagNames use the short
        ' OptFld form, GrdTag_Acc_OptFld1 to GrdTag_Acc_OptFld20, which differs from the Type 6
        ' option rows further down.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 106,'Optional_Field_1','GrdTag_Acc_OptFld1',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 107,'Optional_Field_2','GrdTag_Acc_OptFld2',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 108,'Optional_Field_3','GrdTag_Acc_OptFld3',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 109,'Optional_Field_4','GrdTag_Acc_OptFld4',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 110,'Optional_Field_5','GrdTag_Acc_OptFld5',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 111,'Optional_Field_6','GrdTag_Acc_OptFld6',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 112,'Optional_Field_7','GrdTag_Acc_OptFld7',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 113,'Optional_Field_8','GrdTag_Acc_OptFld8',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 114,'Optional_Field_9','GrdTag_Acc_OptFld9',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 115,'Optional_Field_10','GrdTag_Acc_OptFld10',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 116,'Optional_Field_11','GrdTag_Acc_OptFld11',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 117,'Optional_Field_12','GrdTag_Acc_OptFld12',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 118,'Optional_Field_13','GrdTag_Acc_OptFld13',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 119,'Optional_Field_14','GrdTag_Acc_OptFld14',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 120,'Optional_Field_15','GrdTag_Acc_OptFld15',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 121,'Optional_Field_16','GrdTag_Acc_OptFld16',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 122,'Optional_Field_17','GrdTag_Acc_OptFld17',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 123,'Optional_Field_18','GrdTag_Acc_OptFld18',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 124,'Optional_Field_19','GrdTag_Acc_OptFld19',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Optional_Field_20 at SrNo 125 is the last of the numbered run; everything after it in
        ' this block is appended in the order shown, not grouped with similar rows earlier.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 125,'Optional_Field_20','GrdTag_Acc_OptFld20',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Previous_Bal and its DrCr companion at SrNo 126 and 127 mirror the Opening_Bal pair that
        ' sits at SrNo 5 and 6 in List 2, with the amount row before the DrCr row in both places.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 126,'Previous_Bal','GrdTag_Acc_PrvBal',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 127,'Previous_Bal_DrCr','GrdTag_Acc_PrvBalDRCR',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Last four rows of the block, SrNo 128 to 131, hold the further TDS, TCS and ITR flags,
        ' placed after every other row rather than next to the TDS and TCS group at 59 to 62.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 128,'Enable_0Amt_TDS_Ref','GrdTag_Acc_Enable_0Amt_TDS_Ref',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 129,'TDS_ON_197Q','GrdTag_Acc_TDS_ON_197Q',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 130,'TCS_ON_206C','GrdTag_Acc_TCS_ON_206C',1,2 )" : ExecuteOnConnection(ChkStr, 1)
        ' Final Type 2 row. Type 2 therefore has 137 rows in all: 6 in List 2 and 131 in List 1,
        ' with SrNo 1 to 6 shared between the two Lists.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 131,'ITR_Not_Filed','GrdTag_Acc_ITR_Not_Filed',1,2 )" : ExecuteOnConnection(ChkStr, 1)

        ' Third block: Type 6, List 2, SrNo 1 to 9. Name, Alias, Print_Name and Group reuse the
        ' Type 2 FieldNames at the same SrNo 1 to 4, yet their TagNames differ, for example
        ' GrdTag_Itm_Alias against GrdTag_Acc_AliasName and GrdTag_Itm_Group against
        ' GrdTag_Acc_UnderGrp. Looking a row up by FieldName and SrNo therefore needs Type as well
        ' to get one row.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 1,'Name','GrdTag_Itm_Name',2,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 2,'Alias','GrdTag_Itm_Alias',2,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 3,'Print_Name','GrdTag_Itm_PrintName',2,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 4,'Group','GrdTag_Itm_Group',2,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Tax_Category and HSN_Code_GST at SrNo 5 and 6 take the place held by the opening balance
        ' rows in the Type 2 List 2 block.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 5,'Tax_Category','GrdTag_Itm_TaxCategory',2,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 6,'HSN_Code_GST','GrdTag_Itm_HSNCodeGST',2,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Main unit rows close this block at SrNo 7 to 9. The MU suffix ties Op_Stock_Qty_MU to
        ' Main_Unit; the matching AU and SU opening quantities are not here but in the List 1
        ' block below, at SrNo 5 and 9.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 7,'Main_Unit','GrdTag_Itm_MainUnit',2,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 8,'Op_Stock_Qty_MU','GrdTag_Itm_OpStockQtyMU',2,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Last (Type 6, List 2) row, making nine rows with SrNo 1 to 9 and no gaps.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 9,'Op_Stock_Value','GrdTag_Itm_OpStockValue',2,6 )" : ExecuteOnConnection(ChkStr, 1)

        ' Fourth and last block: Type 6, List 1, SrNo restarting at 1 and running to 92 without
        ' gaps. As with Type 2, SrNo 1 to 9 now occur in both Lists of Type 6, so List is needed
        ' alongside SrNo.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 1,'Type_Of_Item','GrdTag_Itm_TypeOfItem',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Unit rows come in two runs of four, alternate unit at SrNo 2 to 5 and sub unit at 6 to
        ' 9, each unit row followed by its conversion factor, conversion type and opening
        ' quantity. Every SU row is 4 above its AU counterpart, so Conversion_Factor_AU at 3
        ' corresponds to Conversion_Factor_SU at 7.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 2,'Alt_Unit','GrdTag_Itm_AltUnit',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 3,'Conversion_Factor_AU','GrdTag_Itm_ConversionFactorAU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 4,'Conversion_Type_AU','GrdTag_Itm_ConversionTypeAU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 5,'Op_Stock_Qty_AU','GrdTag_Itm_OpStockQtyAU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Sub unit run begins at SrNo 6, four after Alt_Unit at 2, and repeats its factor, type
        ' and opening quantity order.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 6,'Sub_Unit','GrdTag_Itm_SubUnit',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 7,'Conversion_Factor_SU','GrdTag_Itm_ConversionFactorSU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 8,'Conversion_Type_SU','GrdTag_Itm_ConversionTypeSU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 9,'Op_Stock_Qty_SU','GrdTag_Itm_OpStockQtySU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Default unit rows and price-applied-on rows come as sale-then-purchase pairs at SrNo 10
        ' and 11 and at 12 and 13.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 10,'Default_Unit_For_Sale','GrdTag_Itm_DefaultUnitForSale',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 11,'Default_Unit_For_Purchase','GrdTag_Itm_DefaultUnitForPurchase',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 12,'Sale_Price_Applied_On','GrdTag_Itm_SalePriceAppliedon',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 13,'Purchase_Price_Applied_On','GrdTag_Itm_PurPriceAppliedon',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Price rows are grouped by unit: main unit at SrNo 14 to 18, alternate unit at 19 to 22,
        ' sub unit at 23 to 26. The main unit group has five rows because it alone includes
        ' Self_Valution_Price_MU; the other two have four, so the offset between matching AU and
        ' SU rows is 4 (Sale_Price_AU at 19, Sale_Price_SU at 23) while MU to AU is 5.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 14,'Sale_Price_MU','GrdTag_Itm_SalePriceMU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 15,'Purchase_Price_MU','GrdTag_Itm_PurchasePriceMU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 16,'MRP_MU','GrdTag_Itm_MRPMU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 17,'Min_Sale_Price_MU','GrdTag_Itm_MinSalePriceMU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 18,'Self_Valution_Price_MU','GrdTag_Itm_SelfValutionPriceMU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Alternate unit prices start at SrNo 19, directly after the fifth main-unit row, with no
        ' self valuation row of their own.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 19,'Sale_Price_AU','GrdTag_Itm_SalePriceAU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 20,'Purchase_Price_AU','GrdTag_Itm_PurchasePriceAU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 21,'MRP_AU','GrdTag_Itm_MRPAU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 22,'Min_Sale_Price_AU','GrdTag_Itm_MinSalePriceAU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Sub unit prices start at SrNo 23, four after Sale_Price_AU, and end with
        ' Min_Sale_Price_SU at 26.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 23,'Sale_Price_SU','GrdTag_Itm_SalePriceSU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 24,'Purchase_Price_SU','GrdTag_Itm_PurchasePriceSU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 25,'MRP_SU','GrdTag_Itm_MRPSU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 26,'Min_Sale_Price_SU','GrdTag_Itm_MinSalePriceSU',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Tax-inclusive flags for sale and purchase take SrNo 27 and 28, in the same
        ' sale-then-purchase order used throughout this block.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 27,'Enable_Tax_Inclusive_Price_For_Sale','GrdTag_Itm_EnableTaxInclusivePriceForSale',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 28,'Enable_Tax_Inclusive_Price_For_Purchase','GrdTag_Itm_EnableTaxInclusivePriceForPurchase',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Four trios follow at SrNo 29 to 40, each ordered Compound, Enable_ Structure, Structure:
        ' sale discount starts at 29, purchase discount at 32, sale markup at 35 and purchase
        ' markup at 38, each trio beginning 3 after the one before.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 29,'Sale_Discount_Compound','GrdTag_Itm_SaleDiscountCompound',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 30,'Enable_Sale_Discount_Structure','GrdTag_Itm_EnableSaleDiscountStructure',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 31,'Sale_Discount_Structure','GrdTag_Itm_SaleDiscountStructure',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 32,'Purchase_Discount_Compound','GrdTag_Itm_PurchaseDiscountCompound',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 33,'Enable_Purchase_Discount_Structure','GrdTag_Itm_EnablePurchaseDiscountStructure',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 34,'Purchase_Discount_Structure','GrdTag_Itm_PurchaseDiscountStructure',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Markup trios repeat the discount layout: Sale_Markup_Compound at 35 is 6 above
        ' Sale_Discount_Compound at 29, and the purchase markup trio at 38 is 6 above the purchase
        ' discount trio at 32.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 35,'Sale_Markup_Compound','GrdTag_Itm_SaleMarkupCompound',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 36,'Enable_Sale_Markup_Structure','GrdTag_Itm_EnableSaleMarkupStructure',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 37,'Sale_Markup_Structure','GrdTag_Itm_SaleMarkupStructure',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 38,'Purchase_Markup_Compound','GrdTag_Itm_PurchaseMarkupCompound',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 39,'Enable_Purchase_Markup_Structure','GrdTag_Itm_EnablePurchaseMarkupStructure',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 40,'Purchase_Markup_Structure','GrdTag_Itm_PurchaseMarkupStructure',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Notional value rows for sale and purchase take SrNo 41 and 42.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 41,'Sale_Notional_Value','GrdTag_Itm_SaleNotionalValue',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 42,'Purchase_Notional_Value','GrdTag_Itm_PurchaseNotionalValue',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Detail-tracking rows fill SrNo 43 to 48; Days_For_Expiry at 44 sits directly after the
        ' batch-wise flag rather than with the other Enable_ rows.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 43,'Enable_Batch_Wise_Details','GrdTag_Itm_EnableBatchWiseDetails',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 44,'Days_For_Expiry','GrdTag_Itm_DaysForExpiry',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 45,'Enable_Serial_No_Wise_Detail','GrdTag_Itm_EnableSerialNoWiseDetail',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 46,'Enable_MRP_Wise_Detail','GrdTag_Itm_EnableMRPWiseDetail',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 47,'Enable_Parameter_Wise_Detail','GrdTag_Itm_EnableParameterWiseDetail',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 48,'Pick_Item_Sizing_Info','GrdTag_Itm_PickItemSizingInfo',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Stock rows at SrNo 49 to 51: one balance flag, then an Enable_ flag directly followed by
        ' the valuation method row named the same without the prefix.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 49,'Enable_Maintain_Stock_Balance','GrdTag_Itm_EnableMaintainStockBalance',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 50,'Enable_Separate_Stock_Valuation_Method','GrdTag_Itm_EnableSeparateStockValuationMethod',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 51,'Separate_Stock_Valuation_Method','GrdTag_Itm_SeparateStockValuationMethod',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Four Enable_ and Specify_ pairs run from SrNo 52 to 59, each flag directly before its
        ' Specify_ row: sale account 52 and 53, purchase account 54 and 55, vendor 56 and 57, MC
        ' 58 and 59. The freeze flag at 60 has no Specify_ partner.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 52,'Enable_Sale_Account','GrdTag_Itm_EnableSaleAccount',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 53,'Specify_Sale_Account','GrdTag_Itm_SpecifySaleAccount',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 54,'Enable_Purchase_Account','GrdTag_Itm_EnablePurchaseAccount',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 55,'Specify_Purchase_Account','GrdTag_Itm_SpecifyPurchaseAccount',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 56,'Enable_Deafult_Vendor','GrdTag_Itm_EnableDeafultVendor',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 57,'Specify_Deafult_Vendor','GrdTag_Itm_SpecifyDeafultVendor',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 58,'Enable_Deafult_MC','GrdTag_Itm_EnableDeafultMC',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 59,'Specify_Deafult_MC','GrdTag_Itm_SpecifyDeafultMC',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 60,'Enable_Freeze_MC_For_Item','GrdTag_Itm_EnableFreezeMCForItem',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Ten numbered description rows where Item_Description_n has SrNo 60 + n, so
        ' Item_Description_1 is 61 and Item_Description_10 is 70; the TagName drops the
        ' underscores, as in GrdTag_Itm_ItemDescription1.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 61,'Item_Description_1','GrdTag_Itm_ItemDescription1',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 62,'Item_Description_2','GrdTag_Itm_ItemDescription2',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 63,'Item_Description_3','GrdTag_Itm_ItemDescription3',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 64,'Item_Description_4','GrdTag_Itm_ItemDescription4',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 65,'Item_Description_5','GrdTag_Itm_ItemDescription5',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 66,'Item_Description_6','GrdTag_Itm_ItemDescription6',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 67,'Item_Description_7','GrdTag_Itm_ItemDescription7',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 68,'Item_Description_8','GrdTag_Itm_ItemDescription8',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 69,'Item_Description_9','GrdTag_Itm_ItemDescription9',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 70,'Item_Description_10','GrdTag_Itm_ItemDescription10',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Only two note rows exist for Type 6, Note_1 and Note_2 at SrNo 71 and 72, and their
        ' FieldNames use Note_ where the Type 2 rows use Notes_, so the two Types' note rows
        ' cannot be matched by a shared name.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 71,'Note_1','GrdTag_Itm_Note1',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 72,'Note_2','GrdTag_Itm_Note2',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Twenty numbered option rows where Option_Field_n has SrNo 72 + n, so Option_Field_1 is
        ' 73 and Option_Field_20 is 92. Type 2 names the same kind of rows Optional_Field_ with
        ' OptFld tags, while these use Option_Field_ with OptionField tags, so any code matching
        ' them by name has to handle each spelling.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 73,'Option_Field_1','GrdTag_Itm_OptionField1',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 74,'Option_Field_2','GrdTag_Itm_OptionField2',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 75,'Option_Field_3','GrdTag_Itm_OptionField3',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 76,'Option_Field_4','GrdTag_Itm_OptionField4',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 77,'Option_Field_5','GrdTag_Itm_OptionField5',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 78,'Option_Field_6','GrdTag_Itm_OptionField6',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 79,'Option_Field_7','GrdTag_Itm_OptionField7',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 80,'Option_Field_8','GrdTag_Itm_OptionField8',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 81,'Option_Field_9','GrdTag_Itm_OptionField9',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 82,'Option_Field_10','GrdTag_Itm_OptionField10',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 83,'Option_Field_11','GrdTag_Itm_OptionField11',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 84,'Option_Field_12','GrdTag_Itm_OptionField12',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 85,'Option_Field_13','GrdTag_Itm_OptionField13',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 86,'Option_Field_14','GrdTag_Itm_OptionField14',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 87,'Option_Field_15','GrdTag_Itm_OptionField15',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 88,'Option_Field_16','GrdTag_Itm_OptionField16',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 89,'Option_Field_17','GrdTag_Itm_OptionField17',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 90,'Option_Field_18','GrdTag_Itm_OptionField18',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 91,'Option_Field_19','GrdTag_Itm_OptionField19',1,6 )" : ExecuteOnConnection(ChkStr, 1)
        ' Final row of the method: SrNo 92 closes the (Type 6, List 1) block, giving Type 6 101
        ' rows (9 in List 2, 92 in List 1) and the method 238 inserts in all, one
        ' ExecuteOnConnection call each.
        ChkStr = " INSERT INTO AccItemMultiConfig ([SrNo],[FieldName],[TagName],[List],[Type]) VALUES ( 92,'Option_Field_20','GrdTag_Itm_OptionField20',1,6 )" : ExecuteOnConnection(ChkStr, 1)


    End Sub


End Class
