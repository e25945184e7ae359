' Creates the empty tables and indexes of a new company database. It sends one DDL statement after
' another, in a fixed order, through three paths: ExecuteOnConnection for most statements,
' AppGlobals.QueryExecutor.RunSqlQueryExecute for TB_CustomColumns and Master3, and
' DatabaseHandles.Connection2.Execute for seven tables. A registry value read first is stored in
' DatabaseHandles.ActiveModel. Where the SQL dialects differ, it picks between MEMO/Varchar column
' types and Text/NVarchar/NVARCHAR(MAX) ones. Each index statement runs after the CREATE TABLE of
' its table, and only the last three groups of statements are wrapped in Try blocks.
Imports Microsoft.Win32

Partial Public Class CreateCompDB

    ''' <summary>
    ''' Takes no arguments and returns nothing. Its effects are the ActiveModel assignment and the
    ''' schema it creates; it inserts no rows. No statement first checks whether its table or index
    ''' already exists. Running it against a database that already holds, say, Tran1 therefore makes
    ''' that CREATE TABLE fail. Outside the final Try blocks, an exception at that point ends the
    ''' method, and every later table and index is left uncreated.
    ''' </summary>
    Private Sub CreateSchema()
        ' One string buffer serves every statement. A block replaces the previous text with = and
        ' then extends it with +=. A new block that began with += instead of = would therefore
        ' glue its SQL onto the end of the statement just executed.
        Dim strSqlQuery As String
        ' Holds the registry setting. Each dialect-dependent table tests it only against Nothing
        ' and the literal Acc_Model, so any other text selects the Text/NVarchar/NVARCHAR(MAX)
        ' branch.
        Dim Model As String
        ' Registry.GetValue returns Nothing when the key under HKEY_CURRENT_USER is absent, and
        ' the supplied default, also Nothing, when the key exists but has no StringModel value.
        ' Either way Model ends up Nothing and the Acc_Model type choices are taken. The value is
        ' read once, so the dialect choice stays fixed for the whole run even if the registry
        ' changes meanwhile.
        Model = Registry.GetValue("HKEY_CURRENT_USER\DollarERP\", "StringModel", Nothing)
        strSqlQuery = ""
        ' ActiveModel is assigned before the first statement is executed. Code reached from the
        ' execution calls below that reads DatabaseHandles.ActiveModel therefore sees the same
        ' value that drives the type choices in this method.
        DatabaseHandles.ActiveModel = Model

        ' Apart from FYBegin, BooksFrom and BackupDate, every column here carries a DEFAULT. A row
        ' inserted with only Name therefore gets '' or 0 everywhere else but NULL in those three
        ' date columns. CurrChar is varchar(1) and CurrSymbol varchar(5), so a currency symbol
        ' longer than five characters does not fit.
        strSqlQuery = "CREATE TABLE CompanyInfo ([Name] varchar(50) DEFAULT '',[PrintName] varchar(50) DEFAULT '',[ShortName] Varchar(50) DEFAULT '',[LockUser] varchar(50) DEFAULT '',[Country] Varchar(50) DEFAULT '',[State] Varchar(50) DEFAULT '',[FYBegin] DateTime,[BooksFrom] DateTime ,[CurrSymbol] Varchar(5) DEFAULT '',[CurrString] varchar(15)  DEFAULT '',[CurrSubString] varchar(15)  DEFAULT '',[CurrFont]    varchar(50)  DEFAULT '',[CurrChar] varchar(1) DEFAULT '',[Add1] Varchar(50) DEFAULT '',[Add2] Varchar(50) DEFAULT '',[Add3] Varchar(50) DEFAULT '',[Add4] Varchar(50) DEFAULT '' ,[CIN] Varchar(25) DEFAULT '' ,[PAN] varchar (25) DEFAULT '',[TelNo] varchar(50) DEFAULT '',[Email] Varchar (80) DEFAULT '',[Fax] Varchar(50) DEFAULT '',[EnableGST] bit DEFAULT 0,[EnableCess] Bit DEFAULT 0,[EnableACess] Bit DEFAULT 0,[GSTIN] Varchar(25) DEFAULT '',[GSTType]  Varchar(25) DEFAULT '',[CessCaption] Varchar(50) DEFAULT '',[ACessCaption] Varchar(50) DEFAULT '',[TypeDealer] varchar(25) DEFAULT '' ,[TaxRate1] Float DEFAULT 0 ,[TaxRate2]  Float DEFAULT 0 ,[EnableTDS] Bit DEFAULT 0,[EnableTCS] Bit DEFAULT 0,[EnableTANNo] Bit DEFAULT 0,[EnableTTDSTCS] Bit DEFAULT 0 ,[EnableSHE] Bit DEFAULT 0 ,[PayCategory] Varchar(30) DEFAULT '' ,[CurrFormat] Varchar(50) DEFAULT '' ,[TANNo] Varchar(30) DEFAULT '',[TDSCircle] Varchar(30) DEFAULT '',[UTState] Bit DEFAULT 0,[BackupDate] DateTime,[FyNo] Varchar(30) DEFAULT '',[SrNo] float DEFAULT 0,[DateType] Varchar(30) DEFAULT '',[NepaliFyDate] Varchar(30) DEFAULT '',[NepaliBooksDate] Varchar(30) DEFAULT '' ,[TIN] Varchar(30) DEFAULT '')"
        ' The first thirteen statements, up to ColorScreenTheme, pass 0 as the second argument of
        ' ExecuteOnConnection; from UserDasBoardConfig onward the calls pass 1. A statement added
        ' to either group should follow the value used by its neighbours.
        ExecuteOnConnection(strSqlQuery, 0)

        ' No column here has a DEFAULT, so an insert that leaves a column out stores NULL there.
        ' NepaliDate is varchar(12), the same width the TB_StockLedger and TB_AccountLedger tables
        ' at the end of this method use. Many other tables declare their NepaliDate column as
        ' varchar(50).
        strSqlQuery = "CREATE TABLE Nepalidate ([NepaliDate] varchar(12), [RomanDate] Datetime, [NepaliDay] float, [NepaliMonth] float, [NepaliYear] float, [NepaliDaysInMonth] float)"
        ExecuteOnConnection(strSqlQuery, 0)

        ' C1 is ntext and ImagePath is Text, both with DEFAULT ''. The seven weekday backup
        ' columns are Varchar(250). SuperUser and the other Bit columns default to 0, so a user
        ' row inserted with only Name and Password gets 0 in every flag and 0 in UT, VchSeriesGrp,
        ' MasterGrp, SrNo, FYSrNo and MultiBranch.
        strSqlQuery = "CREATE TABLE UserControl ([Name] varchar(50) DEFAULT '',[SuperUser] Bit DEFAULT 0,[Password] Varchar(50) DEFAULT '',[C1]  ntext DEFAULT '',[PromptBackup] Bit DEFAULT 0,[EnforceBackup] Bit DEFAULT 0,[MondayBackup] Varchar(250) DEFAULT '',[TuesdayBackup] Varchar(250) DEFAULT '',[WednesdayBackup] Varchar(250) DEFAULT '',[ThrusdayBackup] Varchar(250) DEFAULT '',[FridayBackup] Varchar(250) DEFAULT '',[SaturdayBackup] Varchar(250) DEFAULT '',[SundayBackup] Varchar(250) DEFAULT '',[PersonName] Varchar(250) DEFAULT '',[ImagePath] Text DEFAULT '',[UT] FLOAT DEFAULT 0,[UnderUser] varchar(50) DEFAULT '',[DefaultSalePrice] varchar(50) DEFAULT '',[DefaultPurPrice] varchar(50) DEFAULT '',[B1] Bit DEFAULT 0,[VchSeriesGrp] float DEFAULT 0,[MasterGrp] float DEFAULT 0,[SrNo] float DEFAULT 0,[FYNo] Varchar(30) DEFAULT '',[FYSrNo] float DEFAULT 0,[MultiBranch] float DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 0)

        ' TagName is Varchar(30) here but Varchar(50) in the Setting table created next. A TagName
        ' copied from Setting into EditionSetting can therefore exceed this column's width.
        strSqlQuery = "CREATE TABLE EditionSetting ([ID] float DEFAULT 0,[SrNo] float DEFAULT 0,[Type] float DEFAULT 0,[Grp] float DEFAULT 0,[PrntGrp] Varchar(50) DEFAULT '',[SubGrp] Varchar(50) DEFAULT '',[Name] Varchar(50) DEFAULT '',[TagName] Varchar(30) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 0)

        ' Extends the EditionSetting layout with NodeID, EditionType, Caption and SubGrp1 to
        ' SubGrp5, and widens TagName to 50. Every column has a DEFAULT, so a row inserted with
        ' only Name and TagName gets 0 or '' elsewhere.
        strSqlQuery = "CREATE TABLE Setting ([NodeID] float DEFAULT 0,[SrNo] float DEFAULT 0,[EditionType] float DEFAULT 0,[Grp] float DEFAULT 0,[Caption] Varchar(100) DEFAULT '',[PrntGrp] Varchar(50) DEFAULT '',[SubGrp] Varchar(50) DEFAULT '',[SubGrp1] Varchar(50) DEFAULT '',[SubGrp2] Varchar(50) DEFAULT '',[SubGrp3] Varchar(50) DEFAULT '',[SubGrp4] Varchar(50) DEFAULT '',[SubGrp5] Varchar(50) DEFAULT '',[Name] Varchar(50) DEFAULT '',[TagName] Varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 0)

        ' CompDiscount and CompMarkup are Varchar(100), not float, so they hold text. Dated has no
        ' DEFAULT and is NULL unless supplied. Parameter1 to Parameter12 are twelve Varchar(50)
        ' columns that follow the same numbering as the Para1 to Para12 columns of later tables.
        strSqlQuery = "CREATE TABLE PartyPriceStracture ([VchType] float DEFAULT 0,[Type] float DEFAULT 0,[PartyCode] float DEFAULT 0,[PartyGrp] float DEFAULT 0,[ItemCode] float DEFAULT 0,[ItemGrp] float DEFAULT 0,[Dated] DateTime,[MRP] float DEFAULT 0,[SalePrice] float DEFAULT 0,[AltPrice] float DEFAULT 0,[SubPrice] float DEFAULT 0,[CompDiscount] Varchar(100) DEFAULT '',[CompMarkup] Varchar(100) DEFAULT '',[Notional] Float DEFAULT 0 ,[Parameter1] Varchar(50) DEFAULT '',[Parameter2] Varchar(50) DEFAULT '',[Parameter3] Varchar(50) DEFAULT '',[Parameter4] Varchar(50) DEFAULT '',[Parameter5] Varchar(50) DEFAULT '',[Parameter6] Varchar(50) DEFAULT '',[Parameter7] Varchar(50) DEFAULT '',[Parameter8] Varchar(50) DEFAULT '',[Parameter9] Varchar(50) DEFAULT '',[Parameter10] Varchar(50) DEFAULT '',[Parameter11] Varchar(50) DEFAULT '',[Parameter12] Varchar(50) DEFAULT '',[ApplyOn] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 0)

        ' V1 to V20 are written out literally rather than built in a loop. The result is the same
        ' float DEFAULT 0 pattern the loops further down produce, so either style gives an
        ' identical column definition when the table is extended.
        strSqlQuery = "CREATE TABLE PartyWiseDiscInterestSlab ([Type] float DEFAULT 0,[MasterCode] float DEFAULT 0,[MasterType] float DEFAULT 0,[V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0,[V4] float DEFAULT 0,[V5] float DEFAULT 0,[V6] float DEFAULT 0,[V7] float DEFAULT 0,[V8] Float DEFAULT 0,[V9] Float DEFAULT 0,[V10] Float DEFAULT 0 ,[V11] Float DEFAULT 0,[V12] Float DEFAULT 0,[V13] Float DEFAULT 0,[V14] Float DEFAULT 0,[V15] float DEFAULT 0,[V16] float DEFAULT 0,[V17] float DEFAULT 0,[V18] float DEFAULT 0,[V19] float DEFAULT 0,[V20] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 0)

        ' Shares Parameter1 to Parameter12, CompDiscount, CompMarkup and Notional with
        ' PartyPriceStracture, and adds ten unbracketed float columns v1 to v10 plus
        ' CompCommission and UBCBatch. Code that copies rows between the two price tables has to
        ' list columns explicitly, because the layouts differ.
        strSqlQuery = "CREATE TABLE DateWisePriceStracture ([Type] float DEFAULT 0,[ItemCode] float DEFAULT 0,[ItemGrp] float DEFAULT 0,[Dated] DateTime,[VchType] float DEFAULT 0,[PriceListType] float DEFAULT 0 ,v1 float DEFAULT 0,v2 float DEFAULT 0,v3 float DEFAULT 0,v4 float DEFAULT 0,v5 float DEFAULT 0,v6 float DEFAULT 0,v7 float DEFAULT 0,v8 float DEFAULT 0,v9 float DEFAULT 0,v10 float DEFAULT 0,[CompDiscount] Varchar(100) DEFAULT '',[CompMarkup] Varchar(100) DEFAULT '',[Notional] Float DEFAULT 0 ,[Parameter1] Varchar(50) DEFAULT '',[Parameter2] Varchar(50) DEFAULT '',[Parameter3] Varchar(50) DEFAULT '',[Parameter4] Varchar(50) DEFAULT '',[Parameter5] Varchar(50) DEFAULT '',[Parameter6] Varchar(50) DEFAULT '',[Parameter7] Varchar(50) DEFAULT '',[Parameter8] Varchar(50) DEFAULT '',[Parameter9] Varchar(50) DEFAULT '',[Parameter10] Varchar(50) DEFAULT '',[Parameter11] Varchar(50) DEFAULT '',[Parameter12] Varchar(50) DEFAULT '',[CompCommission] Varchar(100) DEFAULT '',[UBCBatch] Varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 0)

        ' Every table this method creates starts empty, because no INSERT is issued here. A reader
        ' of the four version parts therefore finds no row at all until something else writes one;
        ' it does not see zeros.
        strSqlQuery = "CREATE TABLE Release ([CurrentMajor] float DEFAULT 0,[CurrentMinnor] float DEFAULT 0,[CurrentBuild] float DEFAULT 0,[CurrentRevision] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 0)

        ' ApplyOn is Varchar(100) here, whereas PartyPriceStracture declares a column of the same
        ' name as float. Values moved between the two are text on one side and numbers on the
        ' other.
        strSqlQuery = "CREATE TABLE LabourChargesStracture ([Srno] float DEFAULT 0 ,[Type] float DEFAULT 0,[WorkerCode] float DEFAULT 0,[ItemCode] float DEFAULT 0,[ProcessCode] float DEFAULT 0,[Dated] DateTime,[Price] float DEFAULT 0,[ApplyOn] Varchar(100) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 0)

        ' Twenty float columns V1 to V20 and twenty Text columns T1 to T20, forty in all.
        ' UserApproval, created next, repeats exactly this layout, so rows can be copied between
        ' the two with SELECT * when both are unchanged.
        strSqlQuery = "CREATE TABLE UserApprovalConfig ([V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0,[V4] float DEFAULT 0,[V5] float DEFAULT 0,[V6] float DEFAULT 0,[V7] float DEFAULT 0,[V8] float DEFAULT 0,[V9] float DEFAULT 0,[V10] float DEFAULT 0,[V11] float DEFAULT 0,[V12] float DEFAULT 0,[V13] float DEFAULT 0,[V14] float DEFAULT 0,[V15] float DEFAULT 0,[V16] float DEFAULT 0,[V17] float DEFAULT 0,[V18] float DEFAULT 0,[V19] float DEFAULT 0,[V20] float DEFAULT 0,[T1] text DEFAULT '',[T2] text DEFAULT '',[T3] text DEFAULT '',[T4] text DEFAULT '',[T5] text DEFAULT '',[T6] text DEFAULT '',[T7] text DEFAULT '',[T8] text DEFAULT '',[T9] text DEFAULT '',[T10] text DEFAULT '',[T11] text DEFAULT '',[T12] text DEFAULT '',[T13] text DEFAULT '',[T14] text DEFAULT '',[T15] text DEFAULT '',[T16] text DEFAULT '',[T17] text DEFAULT '',[T18] text DEFAULT '',[T19] text DEFAULT '',[T20] text DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 0)

        strSqlQuery = "CREATE TABLE UserApproval ([V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0,[V4] float DEFAULT 0,[V5] float DEFAULT 0,[V6] float DEFAULT 0,[V7] float DEFAULT 0,[V8] float DEFAULT 0,[V9] float DEFAULT 0,[V10] float DEFAULT 0,[V11] float DEFAULT 0,[V12] float DEFAULT 0,[V13] float DEFAULT 0,[V14] float DEFAULT 0,[V15] float DEFAULT 0,[V16] float DEFAULT 0,[V17] float DEFAULT 0,[V18] float DEFAULT 0,[V19] float DEFAULT 0,[V20] float DEFAULT 0,[T1] text DEFAULT '',[T2] text DEFAULT '',[T3] text DEFAULT '',[T4] text DEFAULT '',[T5] text DEFAULT '',[T6] text DEFAULT '',[T7] text DEFAULT '',[T8] text DEFAULT '',[T9] text DEFAULT '',[T10] text DEFAULT '',[T11] text DEFAULT '',[T12] text DEFAULT '',[T13] text DEFAULT '',[T14] text DEFAULT '',[T15] text DEFAULT '',[T16] text DEFAULT '',[T17] text DEFAULT '',[T18] text DEFAULT '',[T19] text DEFAULT '',[T20] text DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 0)

        ' ScreenName is followed by eighteen float columns, each DEFAULT 0, nineteen columns in
        ' all.
        strSqlQuery = "CREATE TABLE ColorScreenTheme ([ScreenName] varchar(255) DEFAULT '',[TR] float DEFAULT 0,[TG] float DEFAULT 0,[TB] float DEFAULT 0,[RR] float DEFAULT 0,[RG] float DEFAULT 0,[RB] float DEFAULT 0,[BR] float DEFAULT 0,[BG] float DEFAULT 0,[BB] float DEFAULT 0,[TBR] float DEFAULT 0,[TBG] float DEFAULT 0,[TBB] float DEFAULT 0,[LFR] float DEFAULT 0,[LFG] float DEFAULT 0,[LFB] float DEFAULT 0,[GR] float DEFAULT 0,[GG] float DEFAULT 0,[GB] float DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 0)

        ' The column list is opened with UserName and deliberately left unclosed. The three loops
        ' that follow each add one column per pass, and the closing parenthesis is appended only
        ' after the last loop. The finished table has 1 + 100 + 50 + 100 = 251 columns.
        strSqlQuery = "CREATE TABLE UserDasBoardConfig ([UserName] varchar(50) DEFAULT ''"
        ' Each pass appends a leading comma and one column. With i = 7 the fragment is " ,[V7]
        ' FLOAT DEFAULT 0 ", because & turns the Integer into its decimal text. The leading comma
        ' is valid only because UserName precedes the first generated column.
        For i As Integer = 1 To 100 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next

        ' T1 to T50 are Varchar(50), so a dashboard text value longer than 50 characters does not
        ' fit.
        For i As Integer = 1 To 50 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next

        ' The B columns are FLOAT here, not Bit. Several other tables declare B columns as Bit, so
        ' each table's own declaration decides whether code writes 0/1 flags or arbitrary numbers.
        For i As Integer = 1 To 100 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        ' Closes the column list opened with UserName; without it the statement would be
        ' incomplete.
        strSqlQuery += " ) "
        ' First call that passes 1 as the second argument; every later ExecuteOnConnection call in
        ' this method does the same.
        ExecuteOnConnection(strSqlQuery, 1)

        ' The twelve month columns are declared in the order Apr, May, June … Jan, Feb, March.
        ' SELECT * returns them in that order, not January to December, so positional reads must
        ' follow it.
        strSqlQuery = "CREATE TABLE AccBudgetTarget ([Mastercode] float DEFAULT 0,[Type] float DEFAULT 0,[Amount] float DEFAULT 0,[Apr] float DEFAULT 0,[May] float DEFAULT 0,[June] float DEFAULT 0,[July] float DEFAULT 0,[Aug] float DEFAULT 0,[Sept] float DEFAULT 0,[Oct] float DEFAULT 0,[Nov] float DEFAULT 0,[Dec] float DEFAULT 0,[Jan] float DEFAULT 0,[Feb] float DEFAULT 0,[March] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Dated has no DEFAULT. The NepaliDate and NepaliFY pair appended here recurs on many
        ' later tables as varchar(50) DEFAULT ''.
        strSqlQuery = "CREATE TABLE QCINOUT ([Dated] datetime,[SeriesCode] float DEFAULT 0,[VchType] float DEFAULT 0,[Vchcode] float DEFAULT 0,[SrNo] float DEFAULT 0,[VchNo] varchar(20) DEFAULT '',[Mastercode1] float DEFAULT 0,[Mastercode2] float DEFAULT 0,[Narration1] varchar(80) DEFAULT '',[QCType] float DEFAULT 0,[V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0,[V4] float DEFAULT 0,[V5] float DEFAULT 0,[CreatedBy] varchar(80) DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE CostCenterDetails ([Mastercode] float DEFAULT 0,[SrNo] float DEFAULT 0,[Mastercode2] float DEFAULT 0,[Amount] float DEFAULT 0,[DrCr] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' City, State and Country are float, so they store numeric codes rather than names, while
        ' Pincode, MobileNo and WhatsappNo are varchar(100). The three date columns have no
        ' DEFAULT and stay NULL until set.
        strSqlQuery = "CREATE TABLE ItemSrNoInstalDetail ([Serial] varchar(255) DEFAULT '',[SaleDate] datetime,[InstallDate] datetime,[WarrantyTill] datetime,[DealerCode] float DEFAULT 0,[ItemCode] float DEFAULT 0,[UnitCode] float DEFAULT 0,[CustomerName] varchar(100) DEFAULT '',[Add1] varchar(100) DEFAULT '',[Add2] varchar(100) DEFAULT '',[Add3] varchar(100) DEFAULT '',[Add4] varchar(100) DEFAULT '',[City] float DEFAULT 0,[State] float DEFAULT 0,[Country] float DEFAULT 0,[Pincode] varchar(100) DEFAULT '',[MobileNo] varchar(100) DEFAULT '',[WhatsappNo] varchar(100) DEFAULT '',[EmailID] varchar(100) DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' AccItemMultiConfig, created next, repeats this layout with an extra TagName Text column
        ' between FieldName and List.
        strSqlQuery = "CREATE TABLE AccItemListConfig ([SrNo] float DEFAULT 0,[FieldName] text DEFAULT '',[List] float DEFAULT 0,[Type] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE AccItemMultiConfig ([SrNo] float DEFAULT 0,[FieldName] text DEFAULT '',[TagName] text DEFAULT '',[List] float DEFAULT 0,[Type] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Date1 to Date4 have no DEFAULT, so a row keyed only by Code holds four NULL dates.
        strSqlQuery = "CREATE TABLE MasterMiscInfo ([Code] float DEFAULT 0,[Date1] datetime,[Date2] datetime,[Date3] datetime,[Date4] datetime,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE LockUser ([UserLock] Varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' No column here has a DEFAULT, unlike most neighbouring tables, so each omitted value is
        ' NULL rather than 0 or ''.
        strSqlQuery = "CREATE TABLE VchRepTemplate ([VchCode] float,[Vchtype] float,[TempName] varchar(50),[TempType] float)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' B1 to B5 are Bit with no DEFAULT. An omitted flag is NULL, a third state besides 0 and 1
        ' that comparisons such as B1 = 0 do not match.
        strSqlQuery = "CREATE TABLE VchTemplateTagging ([Mastertype] float,[Mastercode] float,[Vchtype] float,[Vchcode] float,[B1] Bit,[B2] Bit,[B3] Bit,[B4] Bit,[B5] Bit)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE DC_MobileUser (Srno float DEFAULT 0,WarpId Varchar(100) DEFAULT '',MobileNo Varchar(100) DEFAULT '',UserName Varchar(100) DEFAULT '',UserPwd Varchar(100) DEFAULT '',ActiveStatus float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' The statement is assembled over four lines. The first fragment ends without a closing
        ' parenthesis, and each += begins with a comma so that the pieces join into one column
        ' list.
        strSqlQuery = "CREATE TABLE RepAddDetails ([T1] Varchar(50) DEFAULT '',[T2] Varchar(50) DEFAULT '',[T3] Varchar(50) DEFAULT '',[T4] Varchar(50) DEFAULT '',[T5] Varchar(50) DEFAULT '',[T6] Varchar(50) DEFAULT ''"
        ' B1 to B15 are Bit without DEFAULT and start as NULL when omitted, while the T and BT
        ' text columns default to ''.
        strSqlQuery += ",[B1] Bit,[B2] Bit,[B3] Bit,[B4] Bit,[B5] Bit,[B6] Bit,[B7] Bit,[B8] Bit,[B9] Bit,[B10] Bit,[B11] Bit,[B12] Bit,[B13] Bit,[B14] Bit,[B15] Bit "
        strSqlQuery += ",[BT1] Varchar(50) DEFAULT '',[BT2] Varchar(50) DEFAULT '',[BT3] Varchar(50) DEFAULT '',[BT4] Varchar(50) DEFAULT '',[BT5] Varchar(50) DEFAULT '' "
        strSqlQuery += ",[RepName] varchar(100) DEFAULT '' )"

        ExecuteOnConnection(strSqlQuery, 1)

        ' ItemCode and SrNo have no DEFAULT. HSNCode is varchar(20) here, whereas HSNCodeDesc
        ' declares its HSNCode as varchar(100).
        strSqlQuery = "CREATE TABLE DateWiseItemHSN ([ItemCode] float,[SrNo] float ,[Dated] DateTime, [HSNCode] varchar(20) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE TradeAppUser ([MasterCode] float DEFAULT 0,[SrNo] float DEFAULT 0,[Name] varchar(100) DEFAULT '', [UserID] varchar(100) DEFAULT '',[Status] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Dated has no DEFAULT. The remaining numeric columns default to 0, including
        ' ThreasHoldLimit, TDSWithPAN and TDSWithoutPAN.
        strSqlQuery = "CREATE TABLE MasterTDSConfig ([MasterCode] float DEFAULT 0,[Dated] DateTime,[SNo] float DEFAULT 0,[PayeeCategory] float DEFAULT 0,[ThreasHoldLimit] float DEFAULT 0, [TDSWithPAN] Float DEFAULT 0,[TDSWithoutPAN] Float DEFAULT 0,[Surcharge] Float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Model = Nothing compares a String, and Nothing also matches an empty string in Visual
        ' Basic. A missing or empty registry value therefore takes this branch together with
        ' Acc_Model. Unless the project sets Option Compare Text, the match against Acc_Model is
        ' case-sensitive. The only difference between the branches is Varchar against NVarchar for
        ' SecLang.
        If Model = Nothing Or Model = "Acc_Model" Then
            strSqlQuery = "CREATE TABLE SecondLangConfig ([FieldName] Varchar(150) DEFAULT '',[SecLang] Varchar(200) DEFAULT '')"
            ExecuteOnConnection(strSqlQuery, 1)
        Else
            ' NVarchar stores Unicode text, so this branch can hold second-language captions that
            ' a plain Varchar column may not represent.
            strSqlQuery = "CREATE TABLE SecondLangConfig ([FieldName] Varchar(150) DEFAULT '',[SecLang] NVarchar(200) DEFAULT '')"
            ExecuteOnConnection(strSqlQuery, 1)
        End If

        ' This statement runs through AppGlobals.QueryExecutor rather than ExecuteOnConnection,
        ' so whatever ExecuteOnConnection does around a statement does not apply here.
        ' TB_CustomColumns declares no defaults, so omitted columns are NULL.
        AppGlobals.QueryExecutor.RunSqlQueryExecute("  Create Table TB_CustomColumns ([RepID] Varchar(40),[FormatName] Varchar(40),[C1] Varchar(40),[C2] Varchar(40),[C3] Varchar(40),[C4] Varchar(40),[C5] Varchar(40),[D1] Float,[D2] Float,[D3] Float,[D4] Float,[D5] Float,[D6] Float,[D7] Float,[D8] Float,[D9] Float,[D10] Float  )", 1, 0, "", False, False)

        ' Both branches build Mastercode, MasterType and twenty text columns T1 to T20, twenty-two
        ' columns in all, each T column 200 characters wide. Only the type differs: Varchar here,
        ' NVarchar in the other branch.
        If Model = Nothing Or Model = "Acc_Model" Then
            strSqlQuery = "CREATE TABLE MasterSecondLang (Mastercode float DEFAULT 0,MasterType float DEFAULT 0"
            ' i = 1 appends " ,[T1] Varchar(200) DEFAULT '' ". The comma works because MasterType
            ' is already in the list.
            For i As Integer = 1 To 20 Step 1
                strSqlQuery += " ,[T" & i & "] Varchar(200) DEFAULT '' "
            Next
            strSqlQuery += ")"

            ExecuteOnConnection(strSqlQuery, 1)
        Else
            strSqlQuery = "CREATE TABLE MasterSecondLang (Mastercode float DEFAULT 0,MasterType float DEFAULT 0"
            For i As Integer = 1 To 20 Step 1
                strSqlQuery += " ,[T" & i & "] NVarchar(200) DEFAULT '' "
            Next
            strSqlQuery += ")"

            ExecuteOnConnection(strSqlQuery, 1)
        End If


        ' Ten CompType/CompWidth pairs follow StucCode and FldReq, and four trailing columns end
        ' the list, twenty-six columns in all. Adding an eleventh pair means adding both names so
        ' the pairing stays aligned.
        strSqlQuery = "CREATE TABLE CompositeBarcodeStucConfig ([StucCode] float DEFAULT 0,[FldReq] float DEFAULT 0"
        strSqlQuery += ",[CompType1] float DEFAULT 0,[CompWidth1] float DEFAULT 0"
        strSqlQuery += ",[CompType2] float DEFAULT 0,[CompWidth2] float DEFAULT 0"
        strSqlQuery += ",[CompType3] float DEFAULT 0,[CompWidth3] float DEFAULT 0"
        strSqlQuery += ",[CompType4] float DEFAULT 0,[CompWidth4] float DEFAULT 0"
        strSqlQuery += ",[CompType5] float DEFAULT 0,[CompWidth5] float DEFAULT 0"
        strSqlQuery += ",[CompType6] float DEFAULT 0,[CompWidth6] float DEFAULT 0"
        strSqlQuery += ",[CompType7] float DEFAULT 0,[CompWidth7] float DEFAULT 0"
        strSqlQuery += ",[CompType8] float DEFAULT 0,[CompWidth8] float DEFAULT 0"
        strSqlQuery += ",[CompType9] float DEFAULT 0,[CompWidth9] float DEFAULT 0"
        strSqlQuery += ",[CompType10] float DEFAULT 0,[CompWidth10] float DEFAULT 0"
        ' SepChr is varchar(1) with no DEFAULT, so at most one separator character fits and an
        ' omitted separator is NULL.
        strSqlQuery += ",[StrType] float DEFAULT 0,[SepChr] varchar(1),[QtyCalculate] float DEFAULT 0,[QtyValue] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE CompositeBarcodeGrpConfig ([GrpCode] float DEFAULT 0,[StucCode] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' This statement is passed as a literal instead of through strSqlQuery, so the buffer
        ' still holds the CompositeBarcodeGrpConfig text afterwards. The next block replaces it
        ' with =, so nothing is affected. Both columns are Text without DEFAULT.
        ExecuteOnConnection("CREATE TABLE Errors ([SqlQuery] Text ,[ErrorDescrption] Text) ", 1)

        ' Dated and Duedate use the Date type rather than DateTime. D1 to D5, C1 to C4 and
        ' OriginalVchCode have no DEFAULT and are NULL when omitted, while B1 to B3 default to 0.
        strSqlQuery = "Create Table VchPoints ([VchCode] Float,[VchType] Float,[Dated] Date,[Duedate] date,[RefNo] Varchar(60),[Method] Float,[MasterCode1] Float,[MasterCode2] Float,[Points] Float,[PerPts] Float,[PointsVal] Float,[D1] Float,[D2] Float,[D3] Float,[D4] Float,[D5] Float,[C1] Varchar(40),[C2] Varchar(40),[C3] Varchar(40),[C4] Varchar(40),[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[OriginalVchCode] Float)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE ColumnConfig ([Type] Varchar(150) DEFAULT '',[Width] float DEFAULT 0,[TagName] Varchar(150) DEFAULT '',[SrNo] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Extends the ColumnConfig layout with Code, GridNo and Name. Type and TagName are
        ' Varchar(150) in both tables.
        strSqlQuery = "CREATE TABLE ParamColumnConfig ([Code] float DEFAULT 0,[SrNo] float DEFAULT 0,[Width] float DEFAULT 0,[GridNo] float DEFAULT 0,[Type] Varchar(150) DEFAULT '',[Name] Varchar(150) DEFAULT '',[TagName] Varchar(150) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE VchRefFilter ([VchType] float DEFAULT 0,[RecType] float DEFAULT 0,[F1] Varchar(255) DEFAULT '',[F2] Varchar(255) DEFAULT '',[F3] Varchar(255) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE ItemCriticalLevel ([SNo] float DEFAULT 0,[Code] float DEFAULT 0,[MCCode] float DEFAULT 0, [MinQty] Float DEFAULT 0,[MinDays] Float DEFAULT 0,[MaxQty] Float DEFAULT 0,[MaxDays] Float DEFAULT 0,[ReOrdQty] Float DEFAULT 0,[ReOrdDays] Float DEFAULT 0  )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE MultiCurrency ([SNo] float DEFAULT 0,[Code] float DEFAULT 0, [Currency] Float DEFAULT 0,[OpBal] Float DEFAULT 0,[DC] Float DEFAULT 0,[OpBalRs] Float DEFAULT 0,[MultiBranch] float DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' HSNCode is varchar(100) here, wider than the varchar(20) HSNCode columns of
        ' DateWiseItemHSN and GSTSummary. A code that fits this table can therefore be too long
        ' for those.
        strSqlQuery = "CREATE TABLE HSNCodeDesc ([HSNCode] varchar(100) DEFAULT '', [Unit] Float DEFAULT 0,[Description] varchar(255) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' The four description columns are each varchar(225).
        strSqlQuery = "CREATE TABLE PartyItemCode ([MasterCode] float DEFAULT 0,[SrNo] float DEFAULT 0,[ItemCode] float DEFAULT 0,[Description] varchar(225) DEFAULT '' ,[Description1] varchar(225) DEFAULT '' ,[Description2] varchar(225) DEFAULT '' ,[Description3] varchar(225) DEFAULT ''  )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Param1 to Param12 are Varchar(100), wider than the Varchar(50) Para1 to Para12 columns
        ' of the voucher parameter tables further down.
        strSqlQuery = "CREATE TABLE ParamCriticalLevel ([ItemCode] float DEFAULT 0, [SrNo] float DEFAULT 0,[MCCode] float DEFAULT 0, Param1 Varchar(100) DEFAULT '', Param2 Varchar(100) DEFAULT '', Param3 Varchar(100) DEFAULT '', Param4 Varchar(100) DEFAULT '', Param5 Varchar(100) DEFAULT '', Param6 Varchar(100) DEFAULT '', Param7 Varchar(100) DEFAULT '', Param8 Varchar(100) DEFAULT '', Param9 Varchar(100) DEFAULT '', Param10 Varchar(100) DEFAULT '', Param11 Varchar(100) DEFAULT '', Param12 Varchar(100) DEFAULT '',[MinLevel] float DEFAULT 0,[ReOrderLevel] float DEFAULT 0,[MaxLevel] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' OtherConfig declares B1 to B25 as Bit DEFAULT 0, so its B columns hold 0/1 flags, unlike
        ' the FLOAT B columns of UserDasBoardConfig.
        strSqlQuery = "CREATE TABLE OtherConfig ([Type] Float DEFAULT 0,[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0,[B6] Bit DEFAULT 0,[B7] Bit DEFAULT 0,[B8] Bit DEFAULT 0,[B9] Bit DEFAULT 0,[B10] Bit DEFAULT 0,[B11] Bit DEFAULT 0,[B12] Bit DEFAULT 0,[B13] Bit DEFAULT 0,[B14] Bit DEFAULT 0,[B15] Bit DEFAULT 0,[B16] Bit DEFAULT 0,[B17] Bit DEFAULT 0,[B18] Bit DEFAULT 0,[B19] Bit DEFAULT 0,[B20] Bit DEFAULT 0,[B21] Bit DEFAULT 0,[B22] Bit DEFAULT 0,[B23] Bit DEFAULT 0,[B24] Bit DEFAULT 0,[B25] Bit DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE ItemSerialConfigDes ([Captions] varchar(100) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "CREATE TABLE SerialAutoGenrate ([Component]  varchar(50) DEFAULT '', WidthChr varchar(50) DEFAULT '',Padchar Varchar(1) DEFAULT '',Aligments varchar(50)  DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE OtherFunctionInfo ([Title] varchar(100) DEFAULT '', [FieldName] Varchar(100) DEFAULT '',[Type] Float DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Status and ProcessRefStatus are Bit DEFAULT 0; the other code columns are Float and the
        ' two identifiers are Varchar.
        strSqlQuery = "CREATE TABLE JobCard ([Vchcode] Float DEFAULT 0, [VchNo] Varchar(50) DEFAULT '',[ItemSrNo] Float DEFAULT 0,[ItemCode] Float DEFAULT 0,[Type] Float DEFAULT 0,[JobCardType] Float DEFAULT 0,[JobCardNo] Varchar(100) DEFAULT '',[Status] Bit DEFAULT 0 ,[JobCardProcess] Float DEFAULT 0,[ProcessRefStatus] Bit DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' StartingRow and EndingRow are numeric, but SheetNo is Varchar(255) and can hold a name
        ' as well as a number. ExcelField is limited to 25 characters.
        strSqlQuery = "CREATE TABLE ImportExcelFormat ([MasterCode] Float DEFAULT 0,[Type] Float DEFAULT 0,[SrNo] Float DEFAULT 0,[Caption] Varchar(100) DEFAULT '',[ExcelField] Varchar(25) DEFAULT '',[Path] Varchar(255) DEFAULT '',[StartingRow] Float DEFAULT 0,[EndingRow] Float DEFAULT 0,[SheetNo] Varchar(255) DEFAULT '',[ParentGroup] Varchar(100) DEFAULT '',[T1] Varchar(100) DEFAULT '',[T2] Varchar(100) DEFAULT '',[T3] Varchar(100) DEFAULT '',[T4] Varchar(100) DEFAULT '',[T5] Varchar(100) DEFAULT '',[T6] Varchar(100) DEFAULT '',[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0,[B6] Bit DEFAULT 0,[B7] Bit DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' The list opens with MasterCode, SrNo and Dated, then appends T1 to T15 as Varchar(100)
        ' and V1 to V60 as FLOAT, seventy-eight columns in all. Dated has no DEFAULT.
        strSqlQuery = "CREATE TABLE Costingsheet ([MasterCode] Float DEFAULT 0,[SrNo] Float DEFAULT 0,[Dated] DateTime"
        For i As Integer = 1 To 15 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(100) DEFAULT '' "
        Next
        For i As Integer = 1 To 60 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' 2 + 15 + 10 + 5 = 32 columns. The five B columns here are bit.
        strSqlQuery = "CREATE TABLE PartyItemGPRatioConfig ([AccCode] float DEFAULT 0,[ItemCode] float DEFAULT 0"
        For i As Integer = 1 To 15 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 10 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(150) DEFAULT '' "
        Next
        For i As Integer = 1 To 5 Step 1
            strSqlQuery += " ,[B" & i & "] bit DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Uses the same 15 V / 10 T / 5 B pattern as PartyItemGPRatioConfig, but its B columns are
        ' FLOAT and its T columns Varchar(50) rather than Varchar(150).
        strSqlQuery = "CREATE TABLE DCVchConfig ([DCType] FLOAT DEFAULT 0 "
        For i As Integer = 1 To 15 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 10 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        For i As Integer = 1 To 5 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' No column carries a DEFAULT, and both date columns use Date rather than DateTime. M1 is
        ' Text for free-form content, and C5 is the only Varchar(255).
        strSqlQuery = "Create Table FollowUp ([VchCode] Float,[VchNo] Varchar(25),[AutoNo] Float,[Date1] Date,[Date2] Date,[Cm1] Float,[C1] Varchar(20),[C2] Varchar(40),[C3] Varchar(40),[C4] Varchar(40),[C5] Varchar(255),[M1] Text)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Builds MasterCode plus T1 to T50 Varchar(50) and B1 to B50 FLOAT, 101 columns in all.
        strSqlQuery = "CREATE TABLE ImportExcelDefaultValue ([MasterCode] Float DEFAULT 0"
        For i As Integer = 1 To 50 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        For i As Integer = 1 To 50 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Price, MRP, CompDis, CompMark and Notional are Varchar(50) in this table, so prices are
        ' stored as text here. PartyPriceStracture keeps MRP and Notional as float, so moving
        ' values between the two tables needs conversion.
        strSqlQuery = "CREATE TABLE MutiPriceList ([GrdID] FLOAT DEFAULT 0,[MasterCode] FLOAT DEFAULT 0, [AppDate] DateTime ,[SalePurType] FLOAT DEFAULT 0, [PriceListCode] Varchar(50) DEFAULT '' ,[Price] Varchar(50) DEFAULT '',[MRP] Varchar(50) DEFAULT '',[CompDis] Varchar(50) DEFAULT '',[CompMark] Varchar(50) DEFAULT '',[Notional] Varchar(50) DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '' ) "
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE DailyMassage ([Date] datetime,[ValidUpDate] datetime,[Vchtype] FLOAT DEFAULT 0,[VchSeries] FLOAT DEFAULT 0,[Msg1] Varchar(100) DEFAULT '',[Msg2] Varchar(100) DEFAULT '',[ValidDays] FLOAT DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)
        ' ClosingStockValuenew and ClosingStockValue, created next, have identical layouts. DC is
        ' Varchar(1), so only a single character fits.
        strSqlQuery = "CREATE TABLE ClosingStockValuenew ([Dated] datetime,[Amount] FLOAT DEFAULT 0,[DC] Varchar(1) DEFAULT '',[Freeze] FLOAT DEFAULT 0,[Mastercode] float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "CREATE TABLE ClosingStockValue ([Dated] datetime,[Amount] FLOAT DEFAULT 0,[DC] Varchar(1) DEFAULT '',[Freeze] FLOAT DEFAULT 0,[Mastercode] float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)
        ' Date has no DEFAULT; the three rates and srno default to 0.
        strSqlQuery = "CREATE TABLE CurrencyConver ([Date] datetime,[MasterCode] Float DEFAULT 0,[srno] float DEFAULT 0,[StdRate] FLOAT DEFAULT 0,[SellRate] FLOAT DEFAULT 0,[BuyRate] FLOAT DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE SeriesSideWays ([Code] float DEFAULT 0, [SideWayType] float DEFAULT 0 ,[Srno] float DEFAULT 0 ,[Particular] Varchar(100) DEFAULT '',[Caption] Varchar(100) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' WEF is Datetime without DEFAULT. The tax columns mix bracketed names, such as [IGSTTax],
        ' with unbracketed ones, such as CessReq; both forms define ordinary columns.
        strSqlQuery = "CREATE TABLE TaxCateChangeTax ([MasterCode] Float DEFAULT 0,[SrNo] Float DEFAULT 0,[WEF] Datetime,[IGSTTax] float DEFAULT 0,[CGSTTax] float DEFAULT 0,[SGSTTax] float DEFAULT 0,[TaxType] float DEFAULT 0, CessReq Float DEFAULT 0,CessPer Float DEFAULT 0,CessBasis Float DEFAULT 0,ACessReq Float DEFAULT 0,ACessPer Float DEFAULT 0,ACessBasis Float DEFAULT 0,PriceBaseTaxReq Float DEFAULT 0,PriceBaseTaxBasis Float DEFAULT 0,PriceBaseTaxOperator Float DEFAULT 0, PriceBaseTaxPrice Float DEFAULT 0, PriceBaseTaxIGST Float DEFAULT 0, PriceBaseTaxCGST Float DEFAULT 0,PriceBaseTaxSGST Float DEFAULT 0 ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Nine Bit columns from Header to Footer, plus AccFormat and InvFormat, all default to 0.
        ' A row inserted with only Title and FieldName therefore has every flag cleared.
        strSqlQuery = "CREATE TABLE PrintCategory ([Title] varchar(100) DEFAULT '', [FieldName] Varchar(100) DEFAULT '',[Header] Bit DEFAULT 0,[SubHeader] Bit DEFAULT 0,[ItemDetails] Bit DEFAULT 0,[SubTotal] Bit DEFAULT 0,[BillSundry] Bit DEFAULT 0,[GrandTotal] Bit DEFAULT 0,[CarryOver] Bit DEFAULT 0,[BroughtDown] Bit DEFAULT 0,[Footer] Bit DEFAULT 0,[DefaultValue] Varchar(100) DEFAULT '',[AccFormat] Bit DEFAULT 0,[InvFormat] Bit DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' StateCode is Varchar(2), so only two characters fit, while StateName is float. The index
        ' on vchcode is created further down, after this table already exists.
        strSqlQuery = "CREATE TABLE BillSettlement ( [vchcode] float DEFAULT 0,[GSTReport] float DEFAULT 0, [DealerType] Float DEFAULT 0,[PartyName] Varchar(100) DEFAULT '',[Add1] Varchar(100) DEFAULT '',[Add2] Varchar(100) DEFAULT '',[Add3] Varchar(100) DEFAULT '',[Add4] Varchar(100) DEFAULT '',[StateName] float DEFAULT 0,[StateCode] Varchar(2) DEFAULT '',[MobileNo] Varchar(20) DEFAULT '',[EmailID] Varchar(50) DEFAULT '',[ITPAN] Varchar(20) DEFAULT '',[GSTTIN] Varchar(20) DEFAULT '',[AadharNo] Varchar(25) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' MasterOpening is assembled over several += lines. PostApprovalStatus defaults to 1,
        ' whereas the other numeric columns default to 0. A row inserted without
        ' PostApprovalStatus therefore stores 1 there.
        strSqlQuery = "CREATE TABLE MasterOpening ([MasterCode] float DEFAULT 0,[Method] Varchar(15) DEFAULT '',[MasterType] float DEFAULT 0,[VchCode] float DEFAULT 0"
        strSqlQuery += ",[RefCode] float DEFAULT 0,[VchType] float DEFAULT 0,[SrNo] float DEFAULT 0,[ItemSrNo] Float DEFAULT 0,[Refno] Varchar(50) DEFAULT ''"
        strSqlQuery += ",[Dated] DateTime,[DebitAmt] float DEFAULT 0,[CreditAmount] float DEFAULT 0,[Amount] float DEFAULT 0,[DC] float DEFAULT 0,[DueDate] DateTime"
        strSqlQuery += ",[MultiAmount] float DEFAULT 0,[Narration]  Varchar(100) DEFAULT '' ,[RefGrp] float DEFAULT 0 ,[Saleman1] float DEFAULT 0,[Saleman2] float DEFAULT 0"
        strSqlQuery += ",[Saleman3] float DEFAULT 0 ,[MultiCurSymbol] float DEFAULT 0,[OrginalBillAmt] float DEFAULT 0,[EnableSaleman1] Bit DEFAULT 0"
        strSqlQuery += ",[EnableSaleman2] Bit DEFAULT 0,[EnableSaleman3] Bit DEFAULT 0,[DefCurrAmt] float DEFAULT 0,[CurrCode] float DEFAULT 0"
        ' The & _ continuation joins two literals into the one string appended by +=, so this line
        ' and the next form a single fragment that ends the column list.
        strSqlQuery += ",[CurrRate] float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1,[MultiBranch] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Para1 to Para12 are varchar(50). Narration here is only Varchar(30), narrower than the
        ' Narration columns of several reference tables.
        strSqlQuery = "CREATE TABLE PreDefineGS1Master (ItemCode float DEFAULT 0,SrNo float DEFAULT 0"
        strSqlQuery += ",Para1  Varchar(50) DEFAULT '',Para2  Varchar(50) DEFAULT '',Para3  Varchar(50) DEFAULT '',Para4  Varchar(50) DEFAULT '',Para5  Varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT ''"
        strSqlQuery += ",MRP float DEFAULT 0,SalePrice1 float DEFAULT 0,SalePrice2 float DEFAULT 0,SalePrice3 float DEFAULT 0"
        strSqlQuery += ",BCN  Varchar(50) DEFAULT '',LotNo Varchar(50) DEFAULT '',Supplier float DEFAULT 0,Narration Varchar(30) DEFAULT '',TrackingID Varchar(50) DEFAULT '',HSNNo Varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Tab characters inside this literal are whitespace to the SQL parser, so they do not
        ' alter the column definitions. This table repeats the VchItemRef column list but lacks
        ' its BCN and three External columns.
        strSqlQuery = "CREATE TABLE VchItemRef_GatePass ([RefCode] float DEFAULT 0,[RecType] float DEFAULT 0 ,[AdjRecType] float DEFAULT 0,	ItemSrNo float DEFAULT 0"
        strSqlQuery += ",	[Method] float DEFAULT 0,	[VchCode] float DEFAULT 0,[VchNo] varchar(50) DEFAULT '',	[VchType] float DEFAULT 0 "
        strSqlQuery += ",[PartyCode] float DEFAULT 0, [ItemCode] float DEFAULT 0 , [MCCode] float DEFAULT 0, [BinCode] float DEFAULT 0,	[RefGrp] float DEFAULT 0"
        strSqlQuery += ",	[SrNo] float DEFAULT 0,	[Dated] DateTime,	[DueDate] DateTime, 	[RefNo] varchar(50) DEFAULT '' ,[Para1] varchar(50) DEFAULT ''  "
        strSqlQuery += ",[Para2] varchar(50) DEFAULT '' ,[Para3] varchar(50) DEFAULT '' ,[Para4] varchar(50) DEFAULT '' ,[Para5] varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT ''"
        strSqlQuery += ", MainQty float DEFAULT 0, AltQty float DEFAULT 0, SubQty float DEFAULT 0, [Amount] float DEFAULT 0,	MfgDate	datetime "
        strSqlQuery += ",	Narration varchar(50) DEFAULT '' , OpenVch float DEFAULT 0  , MinMainQty float DEFAULT 0, MaxMainQty float DEFAULT 0"
        strSqlQuery += ", MinAltQty float DEFAULT 0, MaxAltQty float DEFAULT 0, MinSubQty float DEFAULT 0, MaxSubQty float DEFAULT 0 , OpenPartyType float DEFAULT 0"
        strSqlQuery += ", OpenPartyAppOn float DEFAULT 0, OpenPartyGrp float DEFAULT 0, OpenItemType float DEFAULT 0, OpenItemAppOn float DEFAULT 0"
        strSqlQuery += ", OpenItemGrp float DEFAULT 0, MinMainPrice float DEFAULT 0, MaxMainPrice float DEFAULT 0, MinAltPrice float DEFAULT 0, MaxAltPrice float DEFAULT 0"
        strSqlQuery += ", MinSubPrice float DEFAULT 0, MaxSubPrice float DEFAULT 0,[OpnDated] DateTime ,ParaItemSrno float DEFAULT 0,MarkupPrice float DEFAULT 0"
        strSqlQuery += ",QtyType float DEFAULT 0,AppliedOn float DEFAULT 0,PercentValue float DEFAULT 0,V1 float DEFAULT 0,v2 float DEFAULT 0,v3 float DEFAULT 0"
        strSqlQuery += ",v4 float DEFAULT 0, v5 float DEFAULT 0, v6 float DEFAULT 0,	T1 varchar(150) DEFAULT '',T2 varchar(150) DEFAULT ''"
        strSqlQuery += ",T3 varchar(150) DEFAULT '',T4 varchar(150) DEFAULT '',T5 varchar(150) DEFAULT ''"
        strSqlQuery += ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '',PostApprovalStatus float DEFAULT 1)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Four price groups, SP, PP, MRP and MSP, each have an MU, AU and SU column, twelve float
        ' columns in all. The discount and markup values are text.
        strSqlQuery = "CREATE TABLE BranchItemPrice (SrNo float DEFAULT 0,ItemCode float DEFAULT 0,BranchCode float DEFAULT 0"
        strSqlQuery += ",SPMU float DEFAULT 0,SPAU float DEFAULT 0,SPSU float DEFAULT 0"
        strSqlQuery += ",PPMU float DEFAULT 0,PPAU float DEFAULT 0,PPSU float DEFAULT 0"
        strSqlQuery += ",MRPMU float DEFAULT 0,MRPAU float DEFAULT 0,MRPSU float DEFAULT 0"
        strSqlQuery += ",MSPMU float DEFAULT 0,MSPAU float DEFAULT 0,MSPSU float DEFAULT 0"
        strSqlQuery += ",SelfVal float DEFAULT 0,DiscSale varchar(100) DEFAULT '',DiscPurc varchar(100) DEFAULT ''"
        strSqlQuery += ",MarkSale varchar(100) DEFAULT '',MarkPurc varchar(100) DEFAULT '',NotionalSale float DEFAULT 0,NotionalPurc float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Index names in this method are usually the column name, so ItemCode recurs on several
        ' tables. Each name needs to be unique only within its own table.
        strSqlQuery = "create index ItemCode on BranchItemPrice (ItemCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index BranchCode on BranchItemPrice (BranchCode)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' RepName and Repfield are NOT NULL with no DEFAULT, so any insert that omits either is
        ' rejected. RepValue and RepClmShow are NULL when omitted.
        strSqlQuery = "CREATE TABLE TMPPrintColVal ([RepName] varchar(100) NOT NULL,[Repfield] varchar(40) NOT NULL,[RepValue] float,[RepClmShow] Bit)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' These nine indexes belong to MasterOpening, which was created further up; the
        ' TMPPrintColVal statement in between does not affect them.
        strSqlQuery = "create index MasterCode on MasterOpening (MasterCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index RefCode on MasterOpening (RefCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterType on MasterOpening (MasterType)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index VchType on MasterOpening (VchType)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index CurrCode on MasterOpening (CurrCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index RefGrp on MasterOpening (RefGrp)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Saleman1 on MasterOpening (Saleman1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Saleman2 on MasterOpening (Saleman2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Saleman3 on MasterOpening (Saleman3)"
        ExecuteOnConnection(strSqlQuery, 1)
        ' Runs after BillSettlement exists. Moving it above that CREATE TABLE would make the
        ' statement fail.
        strSqlQuery = "create index vchcode on BillSettlement (vchcode)"
        ExecuteOnConnection(strSqlQuery, 1)
        ' The two index statements below cover MasterCode1 and MasterCode2 on this table.
        strSqlQuery = "CREATE TABLE MasterOpnItem ([SrNo] float DEFAULT 0,[MasterCode1] float DEFAULT 0,[MasterCode2] float DEFAULT 0,[V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0,[V4] float DEFAULT 0,[BranchCode] float DEFAULT 0,[Rectype] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode1 on MasterOpnItem (MasterCode1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode2 on MasterOpnItem (MasterCode2)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' 2 + 15 + 10 + 5 = 32 columns, with B as bit as in PartyItemGPRatioConfig.
        strSqlQuery = "CREATE TABLE SeriesVchNoConf ([SeriesCode] float DEFAULT 0,[Year1] float DEFAULT 0"
        For i As Integer = 1 To 15 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 10 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(150) DEFAULT '' "
        Next
        For i As Integer = 1 To 5 Step 1
            strSqlQuery += " ,[B" & i & "] bit DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Ends with V65 next to V1 to V6. ItemParameterDetails carries a V65 column too, and Tran2
        ' is indexed on its V65.
        strSqlQuery = "CREATE TABLE MasterBinItem ([VchCode] float DEFAULT 0, VchType float DEFAULT 0, VchNo Varchar(50) DEFAULT '',[Dated] datetime"
        strSqlQuery += ",[MasterCode] float DEFAULT 0,[MCSrNo] float DEFAULT 0,[SrNo] float DEFAULT 0,[MasterCode1] float DEFAULT 0"
        strSqlQuery += ",[MasterCode2] float DEFAULT 0,[TargetBin] float DEFAULT 0,[V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0"
        strSqlQuery += ",[V4] float DEFAULT 0,[V5] float DEFAULT 0,[V6] float DEFAULT 0,[BranchCode] float DEFAULT 0,[Rectype] float DEFAULT 0"
        strSqlQuery += ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1,[V65] float  DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Eight single-column indexes follow, all on MasterBinItem.
        strSqlQuery = "create index VchCode on MasterBinItem (VchCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index VchType on MasterBinItem (VchType)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode on MasterBinItem (MasterCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MCSrNo on MasterBinItem (MCSrNo)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index SrNo on MasterBinItem (SrNo)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode1 on MasterBinItem (MasterCode1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode2 on MasterBinItem (MasterCode2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index TargetBin on MasterBinItem (TargetBin)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' TDS and TCS name their parallel columns differently: DateOfCr against DateOfCredit,
        ' SurRate against SurchargeRate, ChalanNo against ChallanNo, Quater against Quarter. RefNo
        ' is varchar(80) here but Varchar(25) in TCS, so shared code cannot use one column list
        ' for both.
        strSqlQuery = "CREATE TABLE TDS ([Method] float DEFAULT 0,[RefNo] varchar(80) DEFAULT '',[RefCode] float DEFAULT 0,[SrNo] float DEFAULT 0,[VchCode] float DEFAULT 0,[VchType] float DEFAULT 0,[MasterCode1] float DEFAULT 0,[Mastercode2] float DEFAULT 0,[EntryDate] datetime,[DateOfCr] datetime,[VchAmt] float DEFAULT 0,[TDSRate] float DEFAULT 0,[TDSAmt] float DEFAULT 0,[SurRate] float DEFAULT 0,[SurAmt] float DEFAULT 0,[CessRate] float DEFAULT 0,[CessAmt] float DEFAULT 0,[SHECessRate] float DEFAULT 0,[SHECessAmt] float DEFAULT 0,[Interest] float DEFAULT 0,[OtherAmt] float DEFAULT 0,[LowerRate] Bit DEFAULT 0,[Reason] varchar(80) DEFAULT '',[CertificateNo] varchar(80) DEFAULT '',[ChalanNo] varchar(80) DEFAULT '',[ChequeNo] varchar(80) DEFAULT '',[ChequeDate] datetime,[Quater] float DEFAULT 0,[Rectype] float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Every column has a DEFAULT; TrackingID is limited to 40 characters.
        strSqlQuery = "CREATE TABLE  WorkOrderMultiBom  ([VchCode] Float DEFAULT 0,[Srno] Float DEFAULT 0,[ItemCode] Float DEFAULT 0,[ProcessBomCode] Float DEFAULT 0,[UnitCode] Float DEFAULT 0,[Qty] Float DEFAULT 0,[QtyAlt] Float DEFAULT 0,[QtySub] Float DEFAULT 0,[TrackingID] Varchar(40)  DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' DecimalNo is Varchar(1), so only a single character fits.
        strSqlQuery = "CREATE TABLE  TestCertificateMaster ([Mastercode] Float DEFAULT 0,[Srno] Float DEFAULT 0,[Particular] Varchar(100) DEFAULT '',[PerType] Varchar(50) DEFAULT '',[StdValue] Varchar(100) DEFAULT '',[StdValue2] Varchar(100) DEFAULT '',[Method] Varchar(100) DEFAULT '',[DecimalNo] Varchar(1) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE  TestCertificateItemConf ([Srno] Float DEFAULT 0,[QCType] Float DEFAULT 0,[ItemCode] Float DEFAULT 0,[Vchtype] Float DEFAULT 0,[VchSeries] Float DEFAULT 0,[TCCode] Float DEFAULT 0,[SType] Float DEFAULT 0,[AccType] Float DEFAULT 0,[AccCode] Float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Uses Date for VchDate and no DEFAULT on any column, so omitted values are NULL.
        strSqlQuery = "Create Table TestCertVch ([VchCode] Float,[VchNo] Varchar(40),[VchDate] Date,[ItemSrNo] Float,[ItemCode] Float,[VchType] Float,[VchSeries] Float,[TCCode] Float,[Status] Float,[Value1] Float,[Value2] Float,[Value3] Float,[D1] Float,[D2] Float,[D3] Float,[T1] Varchar(40),[T2] Varchar(40),[T3] Varchar(40))"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Adds CategoryCode, SubCategoryCode and BSRCode, which TDS lacks. It lacks TDS's cess
        ' columns, CertificateNo and the NepaliDate/NepaliFY pair. Reason, ChallanNo and ChequeNo
        ' are only varchar(20).
        strSqlQuery = "CREATE TABLE TCS ([Method] float DEFAULT 0,[RefNo] Varchar (25) DEFAULT '' ,[RefCode] float DEFAULT 0,[SrNo] float DEFAULT 0, [VchCode] float DEFAULT 0,[VchType] float DEFAULT 0,[MasterCode1] float DEFAULT 0,[MasterCode2] float DEFAULT 0,[EntryDate] datetime ,[DateOfCredit] datetime,[VchAmt] float DEFAULT 0 ,[TCSRate] float DEFAULT 0,[TCSAmt] float DEFAULT 0 ,[SurchargeRate] float DEFAULT 0 ,[SurchargeAmt] float DEFAULT 0 ,[Interest] float DEFAULT 0,[OtherAmt] float DEFAULT 0,[LowerRate] Bit DEFAULT 0 ,[Reason] varchar(20) DEFAULT '' ,[ChallanNo] varchar(20)  DEFAULT '',[ChequeNo] varchar(20) DEFAULT '' ,[ChequeDate] datetime,[Quarter] float DEFAULT 0,[RecType] float DEFAULT 0 ,[CategoryCode] varchar(20)  DEFAULT '', [SubCategoryCode] varchar(20) DEFAULT '' , [BSRCode] varchar (255) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' EntryDate is Varchar(100) text, while EntryDate1 is datetime. Code must pick the column
        ' that matches the type it writes.
        strSqlQuery = "CREATE TABLE CheckList ([Type] float DEFAULT 0,[TranMastType] float DEFAULT 0,[Vchcode] float DEFAULT 0,[Vchno] Varchar (50) DEFAULT '',[Method] float DEFAULT 0,[VchDate] datetime,[EntryDate] Varchar (100) DEFAULT '',[UserName] varchar(50) DEFAULT '',[ComputerName] varchar(250) DEFAULT '',[VchAmount] float DEFAULT 0,EntryDate1 datetime,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' MasterSerialNumer gives every column a DEFAULT. MasterBatch, created next, declares its
        ' five columns without DEFAULT, so they are NULL when omitted.
        strSqlQuery = "CREATE TABLE MasterSerialNumer (ItemCode float DEFAULT 0, ItemSerialType float DEFAULT 0 , startingNumber float DEFAULT 0,RenumberFrequency float DEFAULT 0, structureName float DEFAULT 0, PurchaseMonth float DEFAULT 0,SaleMonth float DEFAULT 0,InstallationMonth float DEFAULT 0, TrackPurchase Bit DEFAULT 0, TrackSale Bit DEFAULT 0,TrackInstallation Bit DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "CREATE TABLE MasterBatch (ItemCode float, ItemBatchType float , startingNumber float,RenumberFrequency float, structureName float)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' SerialNumerStructure and BatchStructure, created next, have identical layouts. PadChr is
        ' Varchar(1) and Alignment Varchar(10).
        strSqlQuery = "CREATE TABLE SerialNumerStructure (ItemCode float DEFAULT 0,Srno float DEFAULT 0, Component Varchar(50) DEFAULT '' , ChrWidth float DEFAULT 0,PadChr Varchar(1) DEFAULT '', Alignment Varchar(10) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "CREATE TABLE BatchStructure (ItemCode float DEFAULT 0,Srno float DEFAULT 0, Component Varchar(50) DEFAULT '' , ChrWidth float DEFAULT 0,PadChr Varchar(1) DEFAULT '', Alignment Varchar(10) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' ItemSerialNumer is built over several lines. It carries price columns, v5, Supplier and
        ' PostApprovalStatus DEFAULT 1, none of which VchItemSerialNumer has.
        strSqlQuery = "CREATE TABLE ItemSerialNumer (VchCode float DEFAULT 0, VchType float DEFAULT 0, VchNo Varchar(50) DEFAULT '',VchItemSN float DEFAULT 0 "
        strSqlQuery += ",[Dated] datetime , ItemCode float DEFAULT 0,MCCode float DEFAULT 0,BinCode float DEFAULT 0, GridSN float DEFAULT 0, SerialNo Varchar(50) DEFAULT ''"
        strSqlQuery += ", AutoSrNo float DEFAULT 0, MonthVal float DEFAULT 0,WarrantyMonth float DEFAULT 0, MainQty float DEFAULT 0 ,MainPrice Float DEFAULT 0 "
        strSqlQuery += ", AltQty float DEFAULT 0,AltPrice Float DEFAULT 0  ,SubQty float DEFAULT 0,SubPrice float DEFAULT 0, MRP float DEFAULT 0"
        strSqlQuery += ", SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0,SalePrice3 float DEFAULT 0, Des1 Varchar(50) DEFAULT ''"
        strSqlQuery += ", Des2 Varchar(50) DEFAULT '', Des3 Varchar(50) DEFAULT '', Des4 Varchar(50) DEFAULT '', Des5 Varchar(50) DEFAULT ''"
        strSqlQuery += ", Des6 Varchar(50) DEFAULT '', Des7 Varchar(50) DEFAULT '', Des8 Varchar(50) DEFAULT '', Des9 Varchar(50) DEFAULT ''"
        strSqlQuery += ", Des10 Varchar(50) DEFAULT '', Des11 Varchar(50) DEFAULT '', Des12 Varchar(50) DEFAULT '', Des13 Varchar(50) DEFAULT ''"
        strSqlQuery += ", Des14 Varchar(50) DEFAULT '', Des15 Varchar(50) DEFAULT '', Des16 Varchar(50) DEFAULT '', Des17 Varchar(50) DEFAULT ''"
        strSqlQuery += ", Des18 Varchar(50) DEFAULT '', Des19 Varchar(50) DEFAULT '', Des20 Varchar(50) DEFAULT '', V1 float DEFAULT 0"
        strSqlQuery += ", V2 float DEFAULT 0, V3 float DEFAULT 0, v4 float DEFAULT 0, v5 float DEFAULT 0,[Supplier] float DEFAULT 0" & _
            ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1 ,[WarDated] datetime)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' Seven single-column indexes follow, including Supplier and SerialNo.
        strSqlQuery = "create index VchCode on ItemSerialNumer (VchCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index VchType on ItemSerialNumer (VchType)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ItemCode on ItemSerialNumer (ItemCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MCCode on ItemSerialNumer (MCCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index BinCode on ItemSerialNumer (BinCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Supplier on ItemSerialNumer (Supplier)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index SerialNo on ItemSerialNumer (SerialNo)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' TillDate has no DEFAULT.
        strSqlQuery = "CREATE TABLE DataFeezeConfig ([Type] Float DEFAULT 0,[SrNo] Float DEFAULT 0,[Vchtype] Float DEFAULT 0,[SeriesCode] Float DEFAULT 0,[TillDate] DateTime )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Compared with ItemSerialNumer, this table lacks MainPrice, AltPrice, SubPrice, v5,
        ' Supplier and PostApprovalStatus, so INSERT … SELECT between them needs explicit column
        ' lists.
        strSqlQuery = "CREATE TABLE VchItemSerialNumer (VchCode float DEFAULT 0, VchType float DEFAULT 0, VchNo Varchar(50) DEFAULT '',VchItemSN float DEFAULT 0 ,[Dated] datetime , ItemCode float DEFAULT 0,MCCode float DEFAULT 0,BinCode float DEFAULT 0, GridSN float DEFAULT 0, SerialNo Varchar(50) DEFAULT '', AutoSrNo float DEFAULT 0, MonthVal float DEFAULT 0,WarrantyMonth float DEFAULT 0, MainQty float DEFAULT 0, AltQty float DEFAULT 0 ,SubQty float DEFAULT 0, MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0,SalePrice3 float DEFAULT 0, Des1 Varchar(50) DEFAULT '', Des2 Varchar(50) DEFAULT '', Des3 Varchar(50) DEFAULT '', Des4 Varchar(50) DEFAULT '', Des5 Varchar(50) DEFAULT '', Des6 Varchar(50) DEFAULT '', Des7 Varchar(50) DEFAULT '', Des8 Varchar(50) DEFAULT '', Des9 Varchar(50) DEFAULT '', Des10 Varchar(50) DEFAULT '', Des11 Varchar(50) DEFAULT '', Des12 Varchar(50) DEFAULT '', Des13 Varchar(50) DEFAULT '', Des14 Varchar(50) DEFAULT '', Des15 Varchar(50) DEFAULT '', Des16 Varchar(50) DEFAULT '', Des17 Varchar(50) DEFAULT '', Des18 Varchar(50) DEFAULT '', Des19 Varchar(50) DEFAULT '', Des20 Varchar(50) DEFAULT '', V1 float DEFAULT 0, V2 float DEFAULT 0, V3 float DEFAULT 0, v4 float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '',[WarDated] datetime)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Four columns, each with a DEFAULT.
        strSqlQuery = "CREATE TABLE TmpCheckItemSerialNumer ( SerialNo Varchar(50) DEFAULT '', GridSN float DEFAULT 0, ItemCode float DEFAULT 0, ItemGrdSrno float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' PostApprovalStatus again defaults to 1. The ConF, ListPrice and Amount-style columns are
        ' float with DEFAULT 0, and LotUID is Varchar(50).
        strSqlQuery = "CREATE TABLE MasterBundle (VchCode float DEFAULT 0, VchType float DEFAULT 0, VchNo Varchar(50) DEFAULT '',VchItemSrno float DEFAULT 0"
        strSqlQuery += ",GridSN float DEFAULT 0 ,[Dated] datetime , ItemCode float DEFAULT 0,MCCode float DEFAULT 0,BinCode float DEFAULT 0, SrNo float DEFAULT 0"
        strSqlQuery += ",GridItemCode float DEFAULT 0,GrdTag_MRP float DEFAULT 0, MainQty float DEFAULT 0, AltQty float DEFAULT 0 ,SubQty float DEFAULT 0"
        strSqlQuery += ", MainUnit float DEFAULT 0, AltUnit float DEFAULT 0, SubUnit float DEFAULT 0, MainPrice float DEFAULT 0,AltPrice float DEFAULT 0"
        strSqlQuery += ",SubPrice float DEFAULT 0, ConFAU float DEFAULT 0, ConFSU float DEFAULT 0, ConFTypeAU float DEFAULT 0, ConFTypeSU float DEFAULT 0"
        strSqlQuery += ", ListPriceMU float DEFAULT 0, ListPriceAU float DEFAULT 0, ListPriceSU float DEFAULT 0 , Discount float DEFAULT 0 , Markup float DEFAULT 0 "
        strSqlQuery += ", LotUID Varchar(50)  DEFAULT '', NotionalPer float DEFAULT 0 , NotionalAmt float DEFAULT 0 , GrdTag_GrdPrice float DEFAULT 0 "
        strSqlQuery += ", GrdTag_GrdAmount float DEFAULT 0 , v1 float DEFAULT 0, V2 float DEFAULT 0, V3 float DEFAULT 0,  GrdTag_Narration Varchar(50) DEFAULT ''" & _
            ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' HSNCode has no DEFAULT and is NULL when omitted. The unique index on MasterCode created
        ' at the end of this method allows only one row per MasterCode value, whatever its
        ' ParameterSrno.
        strSqlQuery = "CREATE TABLE PreDefineParameter (MasterCode float DEFAULT 0, ParameterSrno float DEFAULT 0, ItemGrpCode float DEFAULT 0,Name Varchar(50) DEFAULT '' ,[Alias] Varchar(50) DEFAULT '' , SpcAltConFac Bit DEFAULT 0,AltConFac float DEFAULT 0, SpcSubConFac Bit DEFAULT 0, SubConFac float DEFAULT 0,[HSNCode] Varchar(50))"
        ExecuteOnConnection(strSqlQuery, 1)

        ' ItemGrpCode and NumberOfParameter come first, followed by P1–P12, V1–V48, B1–B29 as Bit
        ' and T1–T10. That gives 2 + 12 + 48 + 29 + 10 = 101 columns.
        strSqlQuery = "CREATE TABLE ParameterConfig (ItemGrpCode float DEFAULT 0, NumberOfParameter float DEFAULT 0, P1 Varchar(50) DEFAULT '', P2 Varchar(50) DEFAULT '', P3 Varchar(50) DEFAULT '', P4 Varchar(50) DEFAULT '', P5 Varchar(50) DEFAULT '', P6 Varchar(50) DEFAULT '', P7 Varchar(50) DEFAULT '', P8 Varchar(50) DEFAULT '', P9 Varchar(50) DEFAULT '', P10 Varchar(50) DEFAULT '', P11 Varchar(50) DEFAULT '', P12 Varchar(50) DEFAULT '' ,V1 float DEFAULT 0,V2 float DEFAULT 0,V3 float DEFAULT 0,V4 float DEFAULT 0,V5 float DEFAULT 0 ,V6 float DEFAULT 0,V7 float DEFAULT 0,V8 float DEFAULT 0,V9 float DEFAULT 0,V10 float DEFAULT 0,V11 float DEFAULT 0,V12 float DEFAULT 0,V13 float DEFAULT 0,V14 float DEFAULT 0,V15 float DEFAULT 0,V16 float DEFAULT 0,V17 float DEFAULT 0,V18 float DEFAULT 0,V19 float DEFAULT 0,V20 float DEFAULT 0,V21 float DEFAULT 0,V22 float DEFAULT 0,V23 float DEFAULT 0,V24 float DEFAULT 0,V25 float DEFAULT 0,V26 float DEFAULT 0,V27 float DEFAULT 0,V28 float DEFAULT 0,V29 float DEFAULT 0,V30 float DEFAULT 0,V31 float DEFAULT 0,V32 float DEFAULT 0,V33 float DEFAULT 0,V34 float DEFAULT 0,V35 float DEFAULT 0,V36 float DEFAULT 0,V37 float DEFAULT 0,V38 float DEFAULT 0,V39 float DEFAULT 0,V40 float DEFAULT 0,V41 float DEFAULT 0,V42 float DEFAULT 0,V43 float DEFAULT 0,V44 float DEFAULT 0,V45 float DEFAULT 0,V46 float DEFAULT 0,V47 float DEFAULT 0,V48 float DEFAULT 0,B1 Bit DEFAULT 0,B2 Bit DEFAULT 0,B3 Bit DEFAULT 0,B4 Bit DEFAULT 0,B5 Bit DEFAULT 0,B6 Bit DEFAULT 0,B7 Bit DEFAULT 0,B8 Bit DEFAULT 0,B9 Bit DEFAULT 0,B10 Bit DEFAULT 0,B11 Bit DEFAULT 0,B12 Bit DEFAULT 0,B13 Bit DEFAULT 0,B14 Bit DEFAULT 0,B15 Bit DEFAULT 0,B16 Bit DEFAULT 0,B17 Bit DEFAULT 0,B18 Bit DEFAULT 0,B19 Bit DEFAULT 0,B20 Bit DEFAULT 0,B21 Bit DEFAULT 0,B22 Bit DEFAULT 0,B23 Bit DEFAULT 0,B24 Bit DEFAULT 0,B25 Bit DEFAULT 0,B26 Bit DEFAULT 0,B27 Bit DEFAULT 0,B28 Bit DEFAULT 0,B29 Bit DEFAULT 0,T1 Varchar(100) DEFAULT '',T2 Varchar(100) DEFAULT '',T3 Varchar(100) DEFAULT '',T4 Varchar(100) DEFAULT '',T5 Varchar(100) DEFAULT '',T6 Varchar(100) DEFAULT '',T7 Varchar(100) DEFAULT '',T8 Varchar(100) DEFAULT '',T9 Varchar(100) DEFAULT '',T10 Varchar(100) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Compared with VchBatchDetails further down, this table adds AutoNo and
        ' PostApprovalStatus DEFAULT 1. Dated, ExpDated and MfgDated have no DEFAULT.
        strSqlQuery = "CREATE TABLE BatchDetails (Vchcode float DEFAULT 0, Vchtype float DEFAULT 0, Method Varchar(30) DEFAULT ''"
        strSqlQuery += ",VchNo Varchar(30) DEFAULT '', Dated  Datetime , ExpDated  Datetime, MfgDated Datetime , BatchNo Varchar(30) DEFAULT ''"
        strSqlQuery += ",MasterCode1 float DEFAULT 0,MasterCode2 float DEFAULT 0,BinCode float DEFAULT 0,ItemSrno float DEFAULT 0,Srno float DEFAULT 0"
        strSqlQuery += ", MainQty float DEFAULT 0,MainPrice float DEFAULT 0,AltQty float DEFAULT 0,AltPrice float DEFAULT 0,SubQty float DEFAULT 0"
        strSqlQuery += ",SubPrice float DEFAULT 0,MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0, SalePrice3 float DEFAULT 0"
        strSqlQuery += ", Narration Varchar(30) DEFAULT '', DrugLic1  Varchar(30) DEFAULT '', DrugLic2  Varchar(30) DEFAULT '',ManufactureName float DEFAULT 0"
        strSqlQuery += ",SupplierName Float DEFAULT 0 , Desc1  Varchar(50) DEFAULT '', Desc2  Varchar(50) DEFAULT '', Desc3  Varchar(50) DEFAULT ''"
        strSqlQuery += ", Desc4  Varchar(50) DEFAULT '', Desc5  Varchar(50) DEFAULT '', Desc6  Varchar(50) DEFAULT '', Desc7  Varchar(50) DEFAULT ''"
        strSqlQuery += ", Desc8  Varchar(50) DEFAULT '', Desc9  Varchar(50) DEFAULT '', Desc10  Varchar(50) DEFAULT '', Desc11  Varchar(50) DEFAULT ''"
        strSqlQuery += ", Desc12  Varchar(50) DEFAULT '', Desc13  Varchar(50) DEFAULT '', Desc14  Varchar(50) DEFAULT '', Desc15  Varchar(50) DEFAULT ''"
        strSqlQuery += ", Desc16  Varchar(50) DEFAULT '', Desc17  Varchar(50) DEFAULT '', Desc18  Varchar(50) DEFAULT '', Desc19  Varchar(50) DEFAULT ''"
        strSqlQuery += ", Desc20  Varchar(50) DEFAULT '' ,V1 float DEFAULT 0,V2 float DEFAULT 0,V3 float DEFAULT 0,V4 float DEFAULT 0,V5 float DEFAULT 0"
        strSqlQuery += ",ListPrice float DEFAULT 0,Discount float DEFAULT 0,Markup float DEFAULT 0,GrdPrice float DEFAULT 0,GrdAmount float DEFAULT 0 " & _
            ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            " ,AutoNo float DEFAULT 0" & _
            ",PostApprovalStatus float DEFAULT 1)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' Eight single-column indexes follow, all on BatchDetails.
        strSqlQuery = "create index VchCode on BatchDetails (VchCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index VchType on BatchDetails (VchType)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode1 on BatchDetails (MasterCode1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode2 on BatchDetails (MasterCode2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index BinCode on BatchDetails (BinCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ManufactureName on BatchDetails (ManufactureName)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index SupplierName on BatchDetails (SupplierName)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index BatchNo on BatchDetails (BatchNo)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' V1 to V10 are float and T1 to T5 are Varchar(50), all with defaults.
        strSqlQuery = "CREATE TABLE BlendMaster (Code float DEFAULT 0, Type float DEFAULT 0, Name Varchar(50) DEFAULT '',Alias Varchar(50) DEFAULT '',V1 float DEFAULT 0,V2 float DEFAULT 0,V3 float DEFAULT 0,V4 float DEFAULT 0,V5 float DEFAULT 0,V6 float DEFAULT 0,V7 float DEFAULT 0,V8 float DEFAULT 0,V9 float DEFAULT 0,V10 float DEFAULT 0, T1 Varchar(50) DEFAULT '', T2 Varchar(50) DEFAULT '', T3 Varchar(50) DEFAULT '', T4 Varchar(50) DEFAULT '', T5 Varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)
        ' DateTime1 is Varchar(55) text despite its name, alongside the real datetime column
        ' Dated.
        strSqlQuery = "CREATE TABLE MergeMaster (SourceCode float DEFAULT 0, TargetCode float DEFAULT 0,MType float DEFAULT 0, SName Varchar(55) DEFAULT '',TName Varchar(55) DEFAULT '', Dated  Datetime , DateTime1 Varchar(55) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "CREATE TABLE MultiProdBOM (Vchcode float DEFAULT 0, SrNo float DEFAULT 0,BOMCode float DEFAULT 0,ProcessCode float DEFAULT 0,Qty float DEFAULT 0,Unit float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Written as one literal. It lacks the AutoNo and PostApprovalStatus columns of
        ' BatchDetails.
        strSqlQuery = "CREATE TABLE VchBatchDetails (Vchcode float DEFAULT 0, Vchtype float DEFAULT 0, Method Varchar(30) DEFAULT '',VchNo Varchar(30) DEFAULT '', Dated  Datetime , ExpDated  Datetime, MfgDated Datetime , BatchNo Varchar(30) DEFAULT '',MasterCode1 float DEFAULT 0,MasterCode2 float DEFAULT 0,BinCode float DEFAULT 0,ItemSrno float DEFAULT 0,Srno float DEFAULT 0, MainQty float DEFAULT 0,MainPrice float DEFAULT 0,AltQty float DEFAULT 0,AltPrice float DEFAULT 0,SubQty float DEFAULT 0,SubPrice float DEFAULT 0,MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0, SalePrice3 float DEFAULT 0, Narration Varchar(30) DEFAULT '', DrugLic1  Varchar(30) DEFAULT '', DrugLic2  Varchar(30) DEFAULT '',ManufactureName float DEFAULT 0,SupplierName Float DEFAULT 0 , Desc1  Varchar(50) DEFAULT '', Desc2  Varchar(50) DEFAULT '', Desc3  Varchar(50) DEFAULT '', Desc4  Varchar(50) DEFAULT '', Desc5  Varchar(50) DEFAULT '', Desc6  Varchar(50) DEFAULT '', Desc7  Varchar(50) DEFAULT '', Desc8  Varchar(50) DEFAULT '', Desc9  Varchar(50) DEFAULT '', Desc10  Varchar(50) DEFAULT '', Desc11  Varchar(50) DEFAULT '', Desc12  Varchar(50) DEFAULT '', Desc13  Varchar(50) DEFAULT '', Desc14  Varchar(50) DEFAULT '', Desc15  Varchar(50) DEFAULT '', Desc16  Varchar(50) DEFAULT '', Desc17  Varchar(50) DEFAULT '', Desc18  Varchar(50) DEFAULT '', Desc19  Varchar(50) DEFAULT '', Desc20  Varchar(50) DEFAULT '' ,V1 float DEFAULT 0,V2 float DEFAULT 0,V3 float DEFAULT 0,V4 float DEFAULT 0,V5 float DEFAULT 0,ListPrice float DEFAULT 0,Discount float DEFAULT 0,Markup float DEFAULT 0,GrdPrice float DEFAULT 0,GrdAmount float DEFAULT 0 ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)
        ' Para1 to Para12, LotNo and BatchNo are text. The table ends with PostApprovalStatus
        ' DEFAULT 1 and V65. The composite unique index at the end of this method constrains
        ' Vchcode, ItemSrno, Srno and ItemCode together.
        strSqlQuery = "CREATE TABLE ItemParameterDetails (Vchcode float DEFAULT 0, Vchtype float DEFAULT 0,Rectype float DEFAULT 0,AdjRecType float DEFAULT 0"
        strSqlQuery += ",VchNo Varchar(30) DEFAULT '',VchDate Datetime , Dated  Datetime , ItemCode float DEFAULT 0 , MasterCode1 float DEFAULT 0"
        strSqlQuery += ",MasterCode2 float DEFAULT 0 ,BinCode float DEFAULT 0,ItemSrno float DEFAULT 0,Srno float DEFAULT 0, MainQty float DEFAULT 0"
        strSqlQuery += ",MainPrice float DEFAULT 0,AltQty float DEFAULT 0,AltPrice float DEFAULT 0,SubQty float DEFAULT 0,SubPrice float DEFAULT 0"
        strSqlQuery += ",MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0, SalePrice3 float DEFAULT 0, Narration Varchar(30) DEFAULT ''"
        strSqlQuery += ", Para1  Varchar(50) DEFAULT '',  Para2  Varchar(50) DEFAULT '', Para3  Varchar(50) DEFAULT '', Para4  Varchar(50)  DEFAULT '' "
        strSqlQuery += ", Para5  Varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '', ListPrice  float DEFAULT 0, Discount  Float DEFAULT 0, Markup  Float DEFAULT 0, Amount float DEFAULT 0"
        strSqlQuery += ", BCN  Varchar(50) DEFAULT '', AutoBCN float DEFAULT 0 , LotNo Varchar(50) DEFAULT '' , Supplier float DEFAULT 0,V1 float DEFAULT 0"
        strSqlQuery += ",V2 float DEFAULT 0,V3 float DEFAULT 0,V4 float DEFAULT 0,V5 float DEFAULT 0, ExpDated  Datetime, MfgDated Datetime "
        strSqlQuery += ", BatchNo Varchar(30) DEFAULT '',[ProcessCode] float DEFAULT 0  ,[WorkingArea] float DEFAULT 0 ,[ModeType] float DEFAULT 0 "
        strSqlQuery += ",[TargetMC] float DEFAULT 0 ,[TargetBin] float DEFAULT 0, [TrackingID] Varchar(50) DEFAULT '',[NepaliDate] varchar(50) DEFAULT ''"
        strSqlQuery += ",[NepaliFY] varchar(50) DEFAULT '',HSNNo Varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1,[V65] float  DEFAULT 0)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' The twenty-six single-column indexes below cover codes, Para1 to Para12, LotNo,
        ' Supplier, BatchNo, TrackingID, ProcessCode and WorkingArea. Each one is maintained on
        ' every insert into the table.
        strSqlQuery = "create index Vchcode on ItemParameterDetails (Vchcode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Vchtype on ItemParameterDetails (Vchtype)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Rectype on ItemParameterDetails (Rectype)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index AdjRecType on ItemParameterDetails (AdjRecType)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ItemCode on ItemParameterDetails (ItemCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode1 on ItemParameterDetails (MasterCode1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode2 on ItemParameterDetails (MasterCode2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index BinCode on ItemParameterDetails (BinCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para1 on ItemParameterDetails (Para1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para2 on ItemParameterDetails (Para2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para3 on ItemParameterDetails (Para3)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para4 on ItemParameterDetails (Para4)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para5 on ItemParameterDetails (Para5)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para6 on ItemParameterDetails (Para6)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para7 on ItemParameterDetails (Para7)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para8 on ItemParameterDetails (Para8)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para9 on ItemParameterDetails (Para9)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para10 on ItemParameterDetails (Para10)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para11 on ItemParameterDetails (Para11)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para12 on ItemParameterDetails (Para12)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index LotNo on ItemParameterDetails (LotNo)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Supplier on ItemParameterDetails (Supplier)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index BatchNo on ItemParameterDetails (BatchNo)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index TrackingID on ItemParameterDetails (TrackingID)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ProcessCode on ItemParameterDetails (ProcessCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index WorkingArea on ItemParameterDetails (WorkingArea)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Like the other parameter tables it ends with PostApprovalStatus DEFAULT 1, but it has no
        ' VchNo, dates or price columns.
        strSqlQuery = "CREATE TABLE FGParameterDetails (Vchcode float DEFAULT 0,Vchtype float DEFAULT 0,ItemCode float DEFAULT 0 ,ItemSrno float DEFAULT 0"
        strSqlQuery += ",Srno float DEFAULT 0,MainQty float DEFAULT 0,AltQty float DEFAULT 0,SubQty float DEFAULT 0,MRP float DEFAULT 0,SalePrice1 float DEFAULT 0"
        strSqlQuery += ", SalePrice2 float DEFAULT 0,SalePrice3 float DEFAULT 0,Narration Varchar(30) DEFAULT '',Para1  Varchar(50) DEFAULT '',Para2  Varchar(50) DEFAULT ''"
        strSqlQuery += ",Para3  Varchar(50) DEFAULT '',Para4  Varchar(50)  DEFAULT '' ,Para5  Varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '',TrackingID  Varchar(50) DEFAULT ''"
        strSqlQuery += ",LotNo Varchar(50) DEFAULT '' , Supplier float DEFAULT 0, AutoNo float DEFAULT 0" & _
            ",PostApprovalStatus float DEFAULT 1)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' Eighteen single-column indexes follow, including Para1 to Para12.
        strSqlQuery = "create index Vchcode on FGParameterDetails (Vchcode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Vchtype on FGParameterDetails (Vchtype)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ItemCode on FGParameterDetails (ItemCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para1 on FGParameterDetails (Para1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para2 on FGParameterDetails (Para2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para3 on FGParameterDetails (Para3)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para4 on FGParameterDetails (Para4)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para5 on FGParameterDetails (Para5)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para6 on FGParameterDetails (Para6)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para7 on FGParameterDetails (Para7)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para8 on FGParameterDetails (Para8)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para9 on FGParameterDetails (Para9)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para10 on FGParameterDetails (Para10)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para11 on FGParameterDetails (Para11)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para12 on FGParameterDetails (Para12)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index TrackingID on FGParameterDetails (TrackingID)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index LotNo on FGParameterDetails (LotNo)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Supplier on FGParameterDetails (Supplier)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Repeats most of ItemParameterDetails but lacks TrackingID, PostApprovalStatus and V65.
        strSqlQuery = "CREATE TABLE VchItemParameterDetails (Vchcode float DEFAULT 0, Vchtype float DEFAULT 0,Rectype float DEFAULT 0,AdjRecType float DEFAULT 0,VchNo Varchar(30) DEFAULT '',VchDate Datetime , Dated  Datetime , ItemCode float DEFAULT 0 , MasterCode1 float DEFAULT 0,MasterCode2 float DEFAULT 0 ,BinCode float DEFAULT 0,ItemSrno float DEFAULT 0,Srno float DEFAULT 0, MainQty float DEFAULT 0,MainPrice float DEFAULT 0,AltQty float DEFAULT 0,AltPrice float DEFAULT 0,SubQty float DEFAULT 0,SubPrice float DEFAULT 0,MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0, SalePrice3 float DEFAULT 0, Narration Varchar(30) DEFAULT '', Para1  Varchar(50) DEFAULT '',  Para2  Varchar(50) DEFAULT '', Para3  Varchar(50) DEFAULT '', Para4  Varchar(50) DEFAULT ''  , Para5  Varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '', ListPrice  float DEFAULT 0, Discount  Float DEFAULT 0, Markup  Float DEFAULT 0, Amount float DEFAULT 0, BCN  Varchar(50) DEFAULT '', AutoBCN float DEFAULT 0 , LotNo Varchar(50)  DEFAULT '', Supplier float DEFAULT 0,V1 float DEFAULT 0,V2 float DEFAULT 0,V3 float DEFAULT 0,V4 float DEFAULT 0,V5 float DEFAULT 0, ExpDated  Datetime, MfgDated Datetime , BatchNo Varchar(30) DEFAULT '',[ProcessCode] float DEFAULT 0  ,[WorkingArea] float DEFAULT 0 ,[ModeType] float DEFAULT 0,[TargetMC] float DEFAULT 0 ,[TargetBin] float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '',HSNNo Varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Has no AdjRecType, ProcessCode, WorkingArea, ModeType, TargetMC or TargetBin, and adds
        ' LotGridSrno.
        strSqlQuery = "CREATE TABLE VchBundleParameterDetails (Vchcode float DEFAULT 0, Vchtype float DEFAULT 0,Rectype float DEFAULT 0,VchNo Varchar(30) DEFAULT ''"
        strSqlQuery += ",VchDate Datetime , Dated  Datetime , ItemCode float DEFAULT 0 , MasterCode1 float DEFAULT 0,MasterCode2 float DEFAULT 0 ,BinCode float DEFAULT 0"
        strSqlQuery += ",ItemSrno float DEFAULT 0,Srno float DEFAULT 0, MainQty float DEFAULT 0,MainPrice float DEFAULT 0,AltQty float DEFAULT 0,AltPrice float DEFAULT 0"
        strSqlQuery += ",SubQty float DEFAULT 0,SubPrice float DEFAULT 0,MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0, SalePrice3 float DEFAULT 0"
        strSqlQuery += ", Narration Varchar(30) DEFAULT '', Para1  Varchar(50) DEFAULT '',  Para2  Varchar(50) DEFAULT '', Para3  Varchar(50) DEFAULT '', Para4  Varchar(50) DEFAULT ''  "
        strSqlQuery += ", Para5  Varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '', ListPrice  float DEFAULT 0, Discount  Float DEFAULT 0, Markup  Float DEFAULT 0, Amount float DEFAULT 0"
        strSqlQuery += ", BCN  Varchar(50) DEFAULT '', AutoBCN float DEFAULT 0 , LotNo Varchar(50) DEFAULT '' , Supplier float DEFAULT 0,V1 float DEFAULT 0,V2 float DEFAULT 0"
        strSqlQuery += ",V3 float DEFAULT 0,V4 float DEFAULT 0,V5 float DEFAULT 0, ExpDated  Datetime, MfgDated Datetime , BatchNo Varchar(30) DEFAULT ''"
        strSqlQuery += ", LotGridSrno float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' V1 to V20 are written out, and the Para1 to Para12 columns follow. The indexes for this
        ' table come after the UserLog table below, which makes no difference because each index
        ' only needs its own table to exist.
        strSqlQuery = "CREATE TABLE VchJobDetails ([RefCode] float DEFAULT 0,[VchCode] float DEFAULT 0,VchType float DEFAULT 0, VchNo Varchar(50) DEFAULT ''"
        strSqlQuery += ",[Dated] datetime,[DueDated] datetime,[ProcessID] float DEFAULT 0,[MasterCode] float DEFAULT 0,[ItemSrNo] float DEFAULT 0 "
        strSqlQuery += ",[Method] float DEFAULT 0, [JobID] Varchar(50) DEFAULT '',[SrNo] float DEFAULT 0,[MasterCode1] float DEFAULT 0,[MasterCode2] float DEFAULT 0"
        strSqlQuery += ",[MasterCode3] float DEFAULT 0,[V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0,[V4] float DEFAULT 0,[V5] float DEFAULT 0"
        strSqlQuery += ",[V6] float DEFAULT 0,[V7] float DEFAULT 0,[V8] float DEFAULT 0,[V9] float DEFAULT 0,[V10] float DEFAULT 0,[V11] float DEFAULT 0"
        strSqlQuery += ",[V12] float DEFAULT 0,[V13] float DEFAULT 0,[V14] float DEFAULT 0,[V15] float DEFAULT 0,[V16] float DEFAULT 0,[V17] float DEFAULT 0"
        strSqlQuery += ",[V18] float DEFAULT 0,[V19] float DEFAULT 0,[V20] float DEFAULT 0, Remarks Varchar(80) DEFAULT '', RecType float DEFAULT 0"
        strSqlQuery += ", EnableParaBom Bit DEFAULT 0,Para1 Varchar(50) DEFAULT '',Para2 Varchar(50) DEFAULT '',Para3 Varchar(50) DEFAULT ''"
        strSqlQuery += ",Para4 Varchar(50) DEFAULT '',Para5 Varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '',[GridSrNo] float DEFAULT 0,TrackingID varchar(50) DEFAULT '' "
        strSqlQuery += ",OpnJobID varchar(50) DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' No column has a DEFAULT, and Dated uses Date rather than DateTime.
        strSqlQuery = "Create Table UserLog ([UserName] Varchar(80),[Dated] Date,[C1] varchar(20),[C2] varchar(200),[C3] varchar(200),[C4] varchar(200),[C5] varchar(200) )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Twenty-one single-column indexes follow. A refcode index is added near the end of this
        ' method, giving twenty-two in all.
        strSqlQuery = "create index VchCode on VchJobDetails (VchCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index VchType on VchJobDetails (VchType)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ProcessID on VchJobDetails (ProcessID)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode on VchJobDetails (MasterCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index JobID on VchJobDetails (JobID)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode1 on VchJobDetails (MasterCode1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode2 on VchJobDetails (MasterCode2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MasterCode3 on VchJobDetails (MasterCode3)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "create index Para1 on VchJobDetails (Para1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para2 on VchJobDetails (Para2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para3 on VchJobDetails (Para3)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para4 on VchJobDetails (Para4)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para5 on VchJobDetails (Para5)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para6 on VchJobDetails (Para6)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para7 on VchJobDetails (Para7)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para8 on VchJobDetails (Para8)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para9 on VchJobDetails (Para9)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para10 on VchJobDetails (Para10)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para11 on VchJobDetails (Para11)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para12 on VchJobDetails (Para12)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index TrackingID on VchJobDetails (TrackingID)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' V4 and V5 have no DEFAULT, so an insert that omits them stores NULL, while V1 to V3
        ' become 0. Sums over V4 or V5 therefore skip such rows.
        strSqlQuery = "CREATE TABLE ItemMRPWiseDetails (Vchcode float DEFAULT 0, Vchtype float DEFAULT 0,Rectype float DEFAULT 0,VchNo Varchar(30) DEFAULT '',VchDate Datetime "
        strSqlQuery += ", Dated  Datetime , ItemCode float DEFAULT 0 , MasterCode1 float DEFAULT 0,BinCode float DEFAULT 0,ItemSrno float DEFAULT 0,Srno float DEFAULT 0"
        strSqlQuery += ", MainQty float DEFAULT 0, MainPrice float DEFAULT 0,AltQty float DEFAULT 0, AltPrice float DEFAULT 0,SubQty float DEFAULT 0, SubPrice float DEFAULT 0"
        strSqlQuery += ",MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0, SalePrice3 float DEFAULT 0 , V1 float DEFAULT 0 ,V2 float DEFAULT 0 "
        strSqlQuery += ", V3 float DEFAULT 0, V4 float, V5 float,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1,BCN  Varchar(50) DEFAULT '', AutoBCN float DEFAULT 0)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' Lacks the price columns, V4, V5, the Nepali pair, PostApprovalStatus, BCN and AutoBCN of
        ' ItemMRPWiseDetails.
        strSqlQuery = "CREATE TABLE VchItemMRPWiseDetails (Vchcode float DEFAULT 0, Vchtype float DEFAULT 0,Rectype float DEFAULT 0,VchNo Varchar(30) DEFAULT '',VchDate Datetime , Dated  Datetime , ItemCode float DEFAULT 0 , MasterCode1 float DEFAULT 0,BinCode float DEFAULT 0,ItemSrno float DEFAULT 0,Srno float DEFAULT 0, MainQty float DEFAULT 0,AltQty float DEFAULT 0,SubQty float DEFAULT 0,MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0, SalePrice3 float DEFAULT 0 , V1 float DEFAULT 0 ,V2 float DEFAULT 0 , V3 float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE MasterProcess ([MasterCode] float DEFAULT 0,[SNo] float DEFAULT 0,[ProcessCode] float DEFAULT 0)  "
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "CREATE TABLE MasterCategory ([MasterCode] float DEFAULT 0,[SNo] float DEFAULT 0,[CateCode] float DEFAULT 0)  "
        ExecuteOnConnection(strSqlQuery, 1)

        ' LotUID is Varchar(30) here but Varchar(50) in MasterBundle.
        strSqlQuery = "CREATE TABLE BundleUID (Vchcode float DEFAULT 0, Vchtype float DEFAULT 0, Method Varchar(30) DEFAULT '',VchNo Varchar(30) DEFAULT ''"
        strSqlQuery += ", Dated  Datetime ,MasterCode1 float DEFAULT 0,MasterCode2 float DEFAULT 0,BinCode float DEFAULT 0,ItemSrno float DEFAULT 0,Srno float DEFAULT 0"
        strSqlQuery += ", MainQty float DEFAULT 0,AltQty float DEFAULT 0,SubQty float DEFAULT 0,MRP float DEFAULT 0, SalePrice1 float DEFAULT 0, SalePrice2 float DEFAULT 0"
        strSqlQuery += ", SalePrice3 float DEFAULT 0, Narration Varchar(30) DEFAULT '', LotUID  Varchar(30) DEFAULT '', LotAutoNo  float DEFAULT 0 ,ConFAU float DEFAULT 0 "
        strSqlQuery += ",ConFSU float DEFAULT 0,ConFTypeAU float DEFAULT 0 ,ConFTypeSU float DEFAULT 0,ListPriceMU float DEFAULT 0, ListPriceAU float DEFAULT 0"
        strSqlQuery += ",ListPriceSU float DEFAULT 0,AmountMU float DEFAULT 0, AmountAU float DEFAULT 0,AmountSU float DEFAULT 0 ,[NepaliDate] varchar(50) DEFAULT ''" & _
            ",[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1)"

        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE VchMasterCaption (Vchtype float DEFAULT 0, MasterType float DEFAULT 0,SrNo float DEFAULT 0, DefaultName Varchar(80) DEFAULT '',B1 float DEFAULT 0,FullName Varchar(80) DEFAULT '', ShortName Varchar(80) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' MaintainDatabase is Bit DEFAULT 0; DecimalPlaces is Float.
        strSqlQuery = "CREATE TABLE ConfigDescription (ConfigDesType float DEFAULT 0,Srno float DEFAULT 0 ,Caption Varchar(50) DEFAULT '', DesType float DEFAULT 0 ,DecimalPlaces Float DEFAULT 0 ,MaintainDatabase Bit DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)
        ' MC1 is Text DEFAULT ''. BlockVchType is a Varchar(255) text column, not a number.
        strSqlQuery = "CREATE TABLE MasterHelp ([Mastercode] float DEFAULT 0,[Mastertype] float DEFAULT 0,[MC1] Text DEFAULT '',[BlockMaster] float DEFAULT 0,[BlockNotes] Varchar(255) DEFAULT '',[BlockVchType] Varchar(255) DEFAULT '',[DeactivateMaster] float DEFAULT 0,[DeactivateNotes] Varchar(255) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "CREATE TABLE MasterVchApproval ([Code] float DEFAULT 0,[Dated] datetime,[V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0,[V4] float DEFAULT 0,[V5] float DEFAULT 0,[V6] float DEFAULT 0,[V7] float DEFAULT 0,[V8] float DEFAULT 0,[V9] float DEFAULT 0,[V10] float DEFAULT 0,[T1] Text DEFAULT '',[T2] Text DEFAULT '',[T3] Text DEFAULT '',[T4] Text DEFAULT '',[T5] Text DEFAULT '',[T6] Text DEFAULT '',[T7] Text DEFAULT '',[T8] Text DEFAULT '',[T9] Text DEFAULT '',[T10] Text DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Twelve P columns of Varchar(50) and three float V columns. The nineteen indexes below
        ' cover the seven code columns and P1 to P12.
        strSqlQuery = "CREATE TABLE ProcessBomParameter (Mastercode float DEFAULT 0,GridSrNo float DEFAULT 0,ProcessCode float DEFAULT 0,ItemCode float DEFAULT 0,MCCode float DEFAULT 0,BinCode float DEFAULT 0,SrNo float DEFAULT 0,P1 Varchar(50) DEFAULT '', P2 Varchar(50) DEFAULT '', P3 Varchar(50) DEFAULT '', P4 Varchar(50) DEFAULT '', P5 Varchar(50) DEFAULT '', P6 Varchar(50) DEFAULT '', P7 Varchar(50) DEFAULT '', P8 Varchar(50) DEFAULT '', P9 Varchar(50) DEFAULT '', P10 Varchar(50) DEFAULT '', P11 Varchar(50) DEFAULT '', P12 Varchar(50) DEFAULT '' ,V1 float DEFAULT 0,V2 float DEFAULT 0,V3 float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "create index Mastercode on ProcessBomParameter (Mastercode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index GridSrNo on ProcessBomParameter (GridSrNo)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ProcessCode on ProcessBomParameter (ProcessCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ItemCode on ProcessBomParameter (ItemCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MCCode on ProcessBomParameter (MCCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index BinCode on ProcessBomParameter (BinCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index SrNo on ProcessBomParameter (SrNo)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P1 on ProcessBomParameter (P1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P2 on ProcessBomParameter (P2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P3 on ProcessBomParameter (P3)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P4 on ProcessBomParameter (P4)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P5 on ProcessBomParameter (P5)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P6 on ProcessBomParameter (P6)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P7 on ProcessBomParameter (P7)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P8 on ProcessBomParameter (P8)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P9 on ProcessBomParameter (P9)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P10 on ProcessBomParameter (P10)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P11 on ProcessBomParameter (P11)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index P12 on ProcessBomParameter (P12)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Adds Vchcode, LotNo and TrackingID to the ProcessBomParameter layout and keeps only V1
        ' and V2. No indexes are created for this table here.
        strSqlQuery = "CREATE TABLE WorkOrderProcessParameter (Vchcode float DEFAULT 0 ,Mastercode float DEFAULT 0,GridSrNo float DEFAULT 0,ProcessCode float DEFAULT 0,ItemCode float DEFAULT 0,MCCode float DEFAULT 0,BinCode float DEFAULT 0,SrNo float DEFAULT 0,P1 Varchar(50) DEFAULT '', P2 Varchar(50) DEFAULT '', P3 Varchar(50) DEFAULT '', P4 Varchar(50) DEFAULT '', P5 Varchar(50) DEFAULT '', P6 Varchar(50) DEFAULT '', P7 Varchar(50) DEFAULT '', P8 Varchar(50) DEFAULT '', P9 Varchar(50) DEFAULT '', P10 Varchar(50) DEFAULT '', P11 Varchar(50) DEFAULT '', P12 Varchar(50) DEFAULT '' ,V1 float DEFAULT 0,V2 float DEFAULT 0,LotNo  Varchar(50) DEFAULT '',TrackingID varchar(50) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "Create Table atComposite ( [FCode] Float DEFAULT 0,[D1] Float DEFAULT 0,[D2] Float DEFAULT 0,[D3] Float DEFAULT 0,[D4] Float DEFAULT 0,[D5] Float DEFAULT 0,[C1] Varchar(200) DEFAULT '',[C2] Varchar(200) DEFAULT '',[C3] Varchar(200) DEFAULT '',[C4] Varchar(200) DEFAULT '',[C5] Varchar(200) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "Create Table atEvents ([EventID] Float DEFAULT 0,[Name] Varchar(80) DEFAULT '',[Date1] datetime,[Date2] datetime,[Date3] datetime,[D1] Float DEFAULT 0,[D2] Float DEFAULT 0,[C1] Varchar(10) DEFAULT '',[C2] Varchar(10) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' RepID is Varchar(255); C1 to C10 are Varchar(80) and D1 to D5 Float.
        strSqlQuery = "Create Table RepRcd ( [RepID] Varchar(255) DEFAULT '',[RecType] Float DEFAULT 0,[SrNo] Float DEFAULT 0,[D1] Float DEFAULT 0,[D2] Float DEFAULT 0,[D3] Float DEFAULT 0,[D4] Float DEFAULT 0,[D5] Float DEFAULT 0,[C1] Varchar(80) DEFAULT '' ,[C2] Varchar(80) DEFAULT '',[C3] Varchar(80) DEFAULT '',[C4] Varchar(80) DEFAULT '',[C5] Varchar(80) DEFAULT '',[C6] Varchar(80) DEFAULT '',[C7] Varchar(80) DEFAULT '',[C8] Varchar(80) DEFAULT '',[C9] Varchar(80) DEFAULT '',[C10] Varchar(80) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' EWayBillNo and EInvAckNo are varchar(40) and EInvIRN varchar(70) here, narrower than the
        ' varchar(100) columns of the same names in VchEwayEInvoice.
        strSqlQuery = "CREATE TABLE VchTransport ([Vchcode] float DEFAULT 0 ,[VchType] float DEFAULT 0,[VchNo] varchar(40) DEFAULT '',Transport varchar(40) DEFAULT '',TransportCode float DEFAULT 0,TransportID varchar(40) DEFAULT '',GRNo varchar(40) DEFAULT '',Station varchar(40) DEFAULT '',Dated datetime,Vechile varchar(40) DEFAULT '',PinNo varchar(40) DEFAULT '',EwayRequire Bit DEFAULT 0,EwayInvRequire Bit DEFAULT 0,GenEWayEInv Bit DEFAULT 0,DisInKm float DEFAULT 0,ModeTransport varchar(40) DEFAULT '',SubWayType float DEFAULT 0,TransactionType float DEFAULT 0,DispatchReq Bit DEFAULT 0,T1 varchar(40) DEFAULT '',T2 varchar(40) DEFAULT '',T3 varchar(40) DEFAULT '',T4 varchar(40) DEFAULT '',T5 varchar(40) DEFAULT '',T6 varchar(40) DEFAULT '',T7 varchar(40) DEFAULT '',T8 varchar(40) DEFAULT '',DispatchState float DEFAULT 0,EWayBillNo varchar(40) DEFAULT '',EWayBillDate datetime,EInvAckNo varchar(40) DEFAULT '',EInvAckDate datetime,EInvIRN varchar(70) DEFAULT '' ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE LoadSheetDetail ([Vchcode] float DEFAULT 0,[AutoNo] float DEFAULT 0,Dated datetime,[VchType] float DEFAULT 0,[VchNo] varchar(40) DEFAULT '',Transport varchar(40) DEFAULT '',TransportCode float DEFAULT 0,TransportID varchar(40) DEFAULT '',GRNo varchar(40) DEFAULT '',GRDate datetime,DriverName varchar(40) DEFAULT '',Vechile varchar(40) DEFAULT '',Remark varchar(40) DEFAULT '',Remark2 varchar(50) DEFAULT '',[CancelVch] float DEFAULT 0,T1 varchar(50) DEFAULT '',T2 varchar(50) DEFAULT '',T3 varchar(50) DEFAULT '',T4 varchar(50) DEFAULT '',T5 varchar(50) DEFAULT '',V1 float DEFAULT 0,V2 float DEFAULT 0,V3 float DEFAULT 0,V4 float DEFAULT 0,V5 float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' The branches differ only in the type of SignInvoice and SignQR: Memo when Model is
        ' missing or Acc_Model, Text otherwise.
        If Model = Nothing Or Model = "Acc_Model" Then
            strSqlQuery = "CREATE TABLE VchEwayEInvoice ([Vchcode] float DEFAULT 0 ,EWayBillNo varchar(100) DEFAULT '',EWayBillDate datetime,EInvAckNo varchar(100) DEFAULT '',EInvAckDate datetime,EInvIRN varchar(100) DEFAULT '',SignInvoice Memo DEFAULT '',SignQR Memo DEFAULT '' ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '' )"
            ExecuteOnConnection(strSqlQuery, 1)
        Else
            strSqlQuery = "CREATE TABLE VchEwayEInvoice ([Vchcode] float DEFAULT 0 ,EWayBillNo varchar(100) DEFAULT '',EWayBillDate datetime,EInvAckNo varchar(100) DEFAULT '',EInvAckDate datetime,EInvIRN varchar(100) DEFAULT '',SignInvoice Text DEFAULT '',SignQR Text DEFAULT '' ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '' )"
            ExecuteOnConnection(strSqlQuery, 1)
        End If

        ' Op1 to Op20 are twenty varchar(40) columns, each DEFAULT ''.
        strSqlQuery = "CREATE TABLE VchOtherInfo ([Vchcode] float DEFAULT 0 ,Op1 varchar(40) DEFAULT '',Op2 varchar(40) DEFAULT '',Op3 varchar(40) DEFAULT '',Op4 varchar(40) DEFAULT '',Op5 varchar(40) DEFAULT '',Op6 varchar(40) DEFAULT '',Op7 varchar(40) DEFAULT '',Op8 varchar(40) DEFAULT '',Op9 varchar(40) DEFAULT '',Op10 varchar(40) DEFAULT '',Op11 varchar(40) DEFAULT '',Op12 varchar(40) DEFAULT '',Op13 varchar(40) DEFAULT '',Op14 varchar(40) DEFAULT '',Op15 varchar(40) DEFAULT '',Op16 varchar(40) DEFAULT '',Op17 varchar(40) DEFAULT '',Op18 varchar(40) DEFAULT '',Op19 varchar(40) DEFAULT '',Op20 varchar(40) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE DisStructure ([Srno] float DEFAULT 0 ,MasterCode float DEFAULT 0,[DisCaption] varchar(40) DEFAULT '' ,[NatureDisc] float DEFAULT 0,[ValueCalOn] float DEFAULT 0 ,AccPost float DEFAULT 0,AccHeadPost float DEFAULT 0,AffectCostGoods float DEFAULT 0,PartyPost float DEFAULT 0,PartyAccHeadPost float DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE GridSetting ([SrNo] float DEFAULT 0,[Caption] Varchar(50) DEFAULT '',[width] float DEFAULT 0,[GridID] Varchar(50) DEFAULT '',[SeriesCode] float DEFAULT 0,[Visible] Bit DEFAULT 0 ,[DefaultValue] Bit DEFAULT 0,[Defwidth] float DEFAULT 0,[FldType] float DEFAULT 0,[DefSeq] float DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' PostApprovalStatus defaults to 1 and GridSrNo to 0.
        strSqlQuery = "CREATE TABLE TranCostCenter ([VchCode] float DEFAULT 0,[MasterCode1] float DEFAULT 0,[MasterCode2] float DEFAULT 0,[SrNo] float DEFAULT 0"
        strSqlQuery += ", [VchType] float DEFAULT 0,[Vchno] Varchar(20) DEFAULT '',[Dated] DateTime,[SeriesCode] float DEFAULT 0,[Value1] float DEFAULT 0"
        strSqlQuery += ",[Narration] varchar(40) DEFAULT '' ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1 ,GridSrNo float DEFAULT 0)"

        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE GSTUnit ([Code] float DEFAULT 0,[Name] varchar(50) DEFAULT '' )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE BankRCOpn ([SrNo] float DEFAULT 0,[MasterCode1] float DEFAULT 0,[MasterCode2] float DEFAULT 0,[V1] float DEFAULT 0,[Type] float DEFAULT 0,[Narration] Varchar(80) DEFAULT '',[Vchcode] float DEFAULT 0,[Vchno] Varchar(30) DEFAULT '',[EntryDate] DateTime,[ClearDate] DateTime,InstType Varchar(30) DEFAULT '' ,InstNo Varchar(30) DEFAULT '',Status float DEFAULT 0 ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE MasterSTPTMultiTax ([MasterCode] float DEFAULT 0,[SrNo] float DEFAULT 0,[Taxtype] float DEFAULT 0,[TaxPer] float DEFAULT 0,[CGSTPer] float DEFAULT 0,[SGSTPer] float DEFAULT 0,[IGSTPer] float DEFAULT 0,[Type] float DEFAULT 0,[SaleAcc] float DEFAULT 0,[CGSTAcc] float DEFAULT 0,[SGSTAcc] float DEFAULT 0,[IGSTAcc] float DEFAULT 0,[CessPer] float DEFAULT 0,[ACessPer] float DEFAULT 0,[CessAcc] float DEFAULT 0,[AcessAcc] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Decimal is a reserved word in SQL, so the brackets around [Decimal] are required here
        ' and in any query that names the column.
        strSqlQuery = "CREATE TABLE MasterOptional ([MasterCode] float DEFAULT 0,[SrNo] float DEFAULT 0,[Caption] Varchar(25) DEFAULT '',[Type] float DEFAULT 0,[Decimal] Varchar(2) DEFAULT '',[MaintainData] float DEFAULT 0,[MasterTypeCode] float DEFAULT 0)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' [GSTInfo] and [GSTInfoOther] have identical layouts, and their date column is named
        ' [Date], so queries must bracket it. D1 to D15 are spelt out by hand.
        strSqlQuery = "CREATE TABLE [GSTInfo] ([Date] datetime ,[Amount] Float DEFAULT 0 ,[RecType] Float DEFAULT 0 ,[Type] Float DEFAULT 0 ,[SrNo] Float DEFAULT 0 ,[Description] varchar(255) DEFAULT '' ,[VchCode] Float DEFAULT 0 ,[I1] Float DEFAULT 0 ,[ChallanNo] varchar(255) DEFAULT '' ,[ChallanDate] datetime ,[ChequeNo]  varchar(255) DEFAULT '' ,[ChequeDate] datetime ,[BankName]  varchar(255) DEFAULT '' ,[BankCode] varchar(255) DEFAULT '' ,[Interest] Float DEFAULT 0 ,[Penalty] Float DEFAULT 0 ,[BankAcType] varchar(255) DEFAULT '' ,[BankAcNo] varchar(255) DEFAULT '' ,[CGSTPercent] Float DEFAULT 0 ,[SGSTPercent] Float DEFAULT 0 ,[IGSTPercent] Float DEFAULT 0 ,[CessPercent] Float DEFAULT 0 ,[ACessPercent] Float DEFAULT 0 ,[CGSTAmt] Float DEFAULT 0 ,[SGSTAmt] Float DEFAULT 0 ,[IGSTAmt] Float DEFAULT 0 ,[CessAmt] Float DEFAULT 0 ,[ACessAmt] Float DEFAULT 0 ,[D1] Float DEFAULT 0 ,[D2] Float DEFAULT 0 ,[D3] Float DEFAULT 0 ,[D4] Float DEFAULT 0 ,[D5] Float DEFAULT 0 ,[D6] Float DEFAULT 0 ,[D7] Float DEFAULT 0 ,[D8] Float DEFAULT 0 ,[D9] Float DEFAULT 0 ,[D10] Float DEFAULT 0 ,[D11] Float DEFAULT 0 ,[D12] Float DEFAULT 0 ,[D13] Float DEFAULT 0 ,[D14] Float DEFAULT 0 ,[D15] Float DEFAULT 0 ,[LateFee] Float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE [GSTInfoOther] ([Date] datetime ,[Amount] Float DEFAULT 0 ,[RecType] Float DEFAULT 0 ,[Type] Float DEFAULT 0 ,[SrNo] Float DEFAULT 0 ,[Description] varchar(255) DEFAULT '' ,[VchCode] Float DEFAULT 0 ,[I1] Float DEFAULT 0 ,[ChallanNo] varchar(255) DEFAULT '' ,[ChallanDate] datetime ,[ChequeNo]  varchar(255) DEFAULT '' ,[ChequeDate] datetime ,[BankName]  varchar(255) DEFAULT '' ,[BankCode] varchar(255) DEFAULT '' ,[Interest] Float DEFAULT 0 ,[Penalty] Float DEFAULT 0 ,[BankAcType] varchar(255) DEFAULT '' ,[BankAcNo] varchar(255) DEFAULT '' ,[CGSTPercent] Float DEFAULT 0 ,[SGSTPercent] Float DEFAULT 0 ,[IGSTPercent] Float DEFAULT 0 ,[CessPercent] Float DEFAULT 0 ,[ACessPercent] Float DEFAULT 0 ,[CGSTAmt] Float DEFAULT 0 ,[SGSTAmt] Float DEFAULT 0 ,[IGSTAmt] Float DEFAULT 0 ,[CessAmt] Float DEFAULT 0 ,[ACessAmt] Float DEFAULT 0 ,[D1] Float DEFAULT 0 ,[D2] Float DEFAULT 0 ,[D3] Float DEFAULT 0 ,[D4] Float DEFAULT 0 ,[D5] Float DEFAULT 0 ,[D6] Float DEFAULT 0 ,[D7] Float DEFAULT 0 ,[D8] Float DEFAULT 0 ,[D9] Float DEFAULT 0 ,[D10] Float DEFAULT 0 ,[D11] Float DEFAULT 0 ,[D12] Float DEFAULT 0 ,[D13] Float DEFAULT 0 ,[D14] Float DEFAULT 0 ,[D15] Float DEFAULT 0 ,[LateFee] Float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Para1 to Para12 are varchar(50), and the Nepali pair is varchar(50).
        strSqlQuery = "CREATE TABLE VchMatIssRecRef ([Vchcode] Float DEFAULT 0,[VchType] Float DEFAULT 0,[SeriesCode] Float DEFAULT 0,[MIRecType] Float DEFAULT 0,[VchNo] varchar(50) DEFAULT '',[Dated] DateTime, [RefNo] varchar(50) DEFAULT '', [Srno] float DEFAULT 0 ,[PartyCode] float DEFAULT 0, [ItemCode] float DEFAULT 0 , [MCCode] float DEFAULT 0, [BinCode] float DEFAULT 0,MainQty float DEFAULT 0,AltQty float DEFAULT 0,[SubQty]  float DEFAULT 0,[Para1] varchar(50) DEFAULT ''  ,[Para2] varchar(50) DEFAULT '' ,[Para3] varchar(50) DEFAULT '' ,[Para4] varchar(50) DEFAULT '' ,[Para5] varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '' ,[Price] Float DEFAULT 0,[Amount] Float DEFAULT 0 ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Param1 to Param5 are varchar(50), while Param6 to Param12 are Varchar(100), so the same
        ' parameter slot has different widths depending on its number.
        strSqlQuery = "CREATE TABLE BomMaster ([BomCode] float DEFAULT 0,[ItemProduce] Float DEFAULT 0,[Srno] Float DEFAULT 0,[Type] Float DEFAULT 0,[MasterCode] Float DEFAULT 0,[Qty] float DEFAULT 0,[unit] float DEFAULT 0, [B1] Bit DEFAULT 0, [SubBom] float DEFAULT 0, [BSFedOn] varchar(50) DEFAULT '', [B2] Bit DEFAULT 0, [Param1] varchar(50) DEFAULT '', [Param2] varchar(50) DEFAULT '', [Param3] varchar(50) DEFAULT '', [Param4] varchar(50) DEFAULT '', [Param5] varchar(50) DEFAULT '', Param6 Varchar(100) DEFAULT '', Param7 Varchar(100) DEFAULT '', Param8 Varchar(100) DEFAULT '', Param9 Varchar(100) DEFAULT '', Param10 Varchar(100) DEFAULT '', Param11 Varchar(100) DEFAULT '', Param12 Varchar(100) DEFAULT '', [BomType] float DEFAULT 0,[WastageQty] float DEFAULT 0, [WastageUnit] float DEFAULT 0,[MainQty] float DEFAULT 0, [MainUnit] float DEFAULT 0,[AltQty] float DEFAULT 0, [AltUnit] float DEFAULT 0,[SubQty] float DEFAULT 0, [SubUnit] float DEFAULT 0,[BOMYN] bit DEFAULT 0, [TagBom] float DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE ProcessBomMaster ([MasterCode] float DEFAULT 0,[Srno] Float DEFAULT 0,[ProcessCode] Float DEFAULT 0,[WorkArea] varchar(255) DEFAULT '',[ModeType] varchar(255) DEFAULT '',[ItemCode] float DEFAULT 0,[MC] float DEFAULT 0,[Bin] float DEFAULT 0,[Unit] float DEFAULT 0,[Qty] float DEFAULT 0,[AltQty] float DEFAULT 0,[SubQty] float DEFAULT 0,[ParamYesNo] Bit DEFAULT 0,[Worker] float DEFAULT 0,[Machine] float DEFAULT 0,[WastageUnit] float DEFAULT 0,[Wastage] float DEFAULT 0,[ProcessMC] float DEFAULT 0,[V1] float DEFAULT 0,[Price] float DEFAULT 0,[Amount] float DEFAULT 0,[ItemType] float DEFAULT 0,[BaseItem] Bit DEFAULT 0,[WastageType] float DEFAULT 0,[CostCal] float DEFAULT 0 ,[Remark] varchar(255) DEFAULT '',[Remark1] varchar(255) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Seven single-column indexes follow, including MC, Bin and Unit.
        strSqlQuery = "create index MasterCode on ProcessBomMaster (MasterCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Srno on ProcessBomMaster (Srno)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ProcessCode on ProcessBomMaster (ProcessCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ItemCode on ProcessBomMaster (ItemCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MC on ProcessBomMaster (MC)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Bin on ProcessBomMaster (Bin)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Unit on ProcessBomMaster (Unit)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Adds BCN and ExternalVchCode, ExternalVchType and ExternalRefCode after
        ' PostApprovalStatus. VchItemRef_GatePass and VchWeighBridgeRef lack these four columns.
        strSqlQuery = "CREATE TABLE VchItemRef ([RefCode] float DEFAULT 0,[RecType] float DEFAULT 0 ,[AdjRecType] float DEFAULT 0,	ItemSrNo float DEFAULT 0"
        strSqlQuery += ",	[Method] float DEFAULT 0,	[VchCode] float DEFAULT 0,[VchNo] varchar(50) DEFAULT '',	[VchType] float DEFAULT 0 "
        strSqlQuery += ",[PartyCode] float DEFAULT 0, [ItemCode] float DEFAULT 0 , [MCCode] float DEFAULT 0, [BinCode] float DEFAULT 0,	[RefGrp] float DEFAULT 0"
        strSqlQuery += ",	[SrNo] float DEFAULT 0,	[Dated] DateTime,	[DueDate] DateTime, 	[RefNo] varchar(50) DEFAULT '' ,[Para1] varchar(50) DEFAULT ''  "
        strSqlQuery += ",[Para2] varchar(50) DEFAULT '' ,[Para3] varchar(50) DEFAULT '' ,[Para4] varchar(50) DEFAULT '' ,[Para5] varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT ''"
        strSqlQuery += ", MainQty float DEFAULT 0, AltQty float DEFAULT 0, SubQty float DEFAULT 0, [Amount] float DEFAULT 0,	MfgDate	datetime "
        strSqlQuery += ",	Narration varchar(50) DEFAULT '' , OpenVch float DEFAULT 0  , MinMainQty float DEFAULT 0, MaxMainQty float DEFAULT 0"
        strSqlQuery += ", MinAltQty float DEFAULT 0, MaxAltQty float DEFAULT 0, MinSubQty float DEFAULT 0, MaxSubQty float DEFAULT 0 , OpenPartyType float DEFAULT 0"
        strSqlQuery += ", OpenPartyAppOn float DEFAULT 0, OpenPartyGrp float DEFAULT 0, OpenItemType float DEFAULT 0, OpenItemAppOn float DEFAULT 0"
        strSqlQuery += ", OpenItemGrp float DEFAULT 0, MinMainPrice float DEFAULT 0, MaxMainPrice float DEFAULT 0, MinAltPrice float DEFAULT 0, MaxAltPrice float DEFAULT 0"
        strSqlQuery += ", MinSubPrice float DEFAULT 0, MaxSubPrice float DEFAULT 0,[OpnDated] DateTime ,ParaItemSrno float DEFAULT 0,MarkupPrice float DEFAULT 0"
        strSqlQuery += ",QtyType float DEFAULT 0,AppliedOn float DEFAULT 0,PercentValue float DEFAULT 0,V1 float DEFAULT 0,v2 float DEFAULT 0,v3 float DEFAULT 0"
        strSqlQuery += ",v4 float DEFAULT 0, v5 float DEFAULT 0, v6 float DEFAULT 0,	T1 varchar(150) DEFAULT '',T2 varchar(150) DEFAULT ''"
        strSqlQuery += ",T3 varchar(150) DEFAULT '',T4 varchar(150) DEFAULT '',T5 varchar(150) DEFAULT ''"
        strSqlQuery += ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1,[BCN] varchar(50) DEFAULT '',[ExternalVchCode] float DEFAULT 0,[ExternalVchType] float DEFAULT 0,[ExternalRefCode] float DEFAULT 0)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' Same column list as VchItemRef_GatePass, split over different line breaks.
        strSqlQuery = "CREATE TABLE VchWeighBridgeRef ([RefCode] float DEFAULT 0,[RecType] float DEFAULT 0 ,[AdjRecType] float DEFAULT 0,	ItemSrNo float DEFAULT 0"
        strSqlQuery += ",	[Method] float DEFAULT 0,	[VchCode] float DEFAULT 0,[VchNo] varchar(50) DEFAULT '',	[VchType] float DEFAULT 0 ,[PartyCode] float DEFAULT 0"
        strSqlQuery += ", [ItemCode] float DEFAULT 0 , [MCCode] float DEFAULT 0, [BinCode] float DEFAULT 0,	[RefGrp] float DEFAULT 0,	[SrNo] float DEFAULT 0"
        strSqlQuery += ",	[Dated] DateTime,	[DueDate] DateTime, 	[RefNo] varchar(50) DEFAULT '' ,[Para1] varchar(50) DEFAULT ''  ,[Para2] varchar(50) DEFAULT '' "
        strSqlQuery += ",[Para3] varchar(50) DEFAULT '' ,[Para4] varchar(50) DEFAULT '' ,[Para5] varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '', MainQty float DEFAULT 0, AltQty float DEFAULT 0"
        strSqlQuery += ", SubQty float DEFAULT 0, [Amount] float DEFAULT 0,	MfgDate	datetime ,	Narration varchar(50) DEFAULT '' , OpenVch float DEFAULT 0  "
        strSqlQuery += ", MinMainQty float DEFAULT 0, MaxMainQty float DEFAULT 0, MinAltQty float DEFAULT 0, MaxAltQty float DEFAULT 0, MinSubQty float DEFAULT 0"
        strSqlQuery += ", MaxSubQty float DEFAULT 0 , OpenPartyType float DEFAULT 0, OpenPartyAppOn float DEFAULT 0, OpenPartyGrp float DEFAULT 0, OpenItemType float DEFAULT 0"
        strSqlQuery += ", OpenItemAppOn float DEFAULT 0, OpenItemGrp float DEFAULT 0, MinMainPrice float DEFAULT 0, MaxMainPrice float DEFAULT 0, MinAltPrice float DEFAULT 0"
        strSqlQuery += ", MaxAltPrice float DEFAULT 0, MinSubPrice float DEFAULT 0, MaxSubPrice float DEFAULT 0,[OpnDated] DateTime ,ParaItemSrno float DEFAULT 0"
        strSqlQuery += ",MarkupPrice float DEFAULT 0,QtyType float DEFAULT 0,AppliedOn float DEFAULT 0,PercentValue float DEFAULT 0,V1 float DEFAULT 0"
        strSqlQuery += ",v2 float DEFAULT 0,v3 float DEFAULT 0,v4 float DEFAULT 0, v5 float DEFAULT 0, v6 float DEFAULT 0,	T1 varchar(150) DEFAULT ''"
        strSqlQuery += ",T2 varchar(150) DEFAULT '',T3 varchar(150) DEFAULT '',T4 varchar(150) DEFAULT '',T5 varchar(150) DEFAULT ''"
        strSqlQuery += ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' Eighteen indexes on VchItemRef follow. A refcode index is added near the end of this
        ' method.
        strSqlQuery = "create index VchCode on VchItemRef (VchCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index PartyCode on VchItemRef (PartyCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index ItemCode on VchItemRef (ItemCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index MCCode on VchItemRef (MCCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index BinCode on VchItemRef (BinCode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index RefNo on VchItemRef (RefNo)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para1 on VchItemRef (Para1)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para2 on VchItemRef (Para2)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para3 on VchItemRef (Para3)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para4 on VchItemRef (Para4)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para5 on VchItemRef (Para5)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para6 on VchItemRef (Para6)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para7 on VchItemRef (Para7)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para8 on VchItemRef (Para8)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para9 on VchItemRef (Para9)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para10 on VchItemRef (Para10)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para11 on VchItemRef (Para11)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index Para12 on VchItemRef (Para12)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' The leading space before CREATE is insignificant whitespace.
        strSqlQuery = " CREATE TABLE VchGatePassRef ([Vchcode] float DEFAULT 0,[RefCode] float DEFAULT 0,[RefNo] varchar(50) DEFAULT '',[VchNo] varchar(50) DEFAULT '',[VchType] float DEFAULT 0	,[RecType] float DEFAULT 0 ,[AdjRecType] float DEFAULT 0,	ItemSrNo float DEFAULT 0,	[Method] float DEFAULT 0,[PartyCode] float DEFAULT 0, [MCCode] float DEFAULT 0, [Dated] DateTime,	[PartyDocDate] DateTime,[PartyDocNo] varchar(50) DEFAULT '',	Narration1 varchar(80) DEFAULT '' ,	Narration2 varchar(80) DEFAULT '' , ItemDesc varchar(80) DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' PendingQty and ItemName are part of this layout; v6, t1 and mccode are lower-cased names
        ' that match their mixed-case counterparts only where the engine compares identifiers
        ' case-insensitively.
        strSqlQuery = "CREATE TABLE tempPendingRefDet ([Dated] DateTime, [RefNo] varchar(50) DEFAULT '',[RefCode] float DEFAULT 0, [ItemCode] float DEFAULT 0,[RecType] float  DEFAULT 0,[VchCode] float DEFAULT 0,[Para1] varchar(50) DEFAULT '' ,[Para2] varchar(50) DEFAULT '' ,[Para3] varchar(50) DEFAULT '' ,[Para4] varchar(50) DEFAULT '' ,[Para5] varchar(50) DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '', PendingQty float DEFAULT 0,[DueDate] DateTime,[ItemName] Varchar(50) DEFAULT '',ItemSrNo float  DEFAULT 0,[SrNo] float DEFAULT 0 , [v6] float DEFAULT 0,[t1] varchar(50) DEFAULT '',[mccode] float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE VchOpenRefSetting ([Vchcode] float	 DEFAULT 0,[Particular] float DEFAULT 0 ,Type float DEFAULT 0,[Appliedon] float DEFAULT 0,	[ValueOn] float DEFAULT 0,	[UnitApplied] float DEFAULT 0 )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' This table names its parameter columns Par1 to Par12, not Para1 to Para12 as most other
        ' tables do, so code shared with those tables must map the names.
        strSqlQuery = "Create table TrackFinishGoods ([Srno] float DEFAULT 0,[vchcode] float DEFAULT 0,[JobId] varchar(50) DEFAULT '',[Method] float DEFAULT 0"
        strSqlQuery += ",[DueDated] DateTime,[Dated] DateTime,[RecType] float DEFAULT 0,[AdjRecType] float DEFAULT 0,[SeriesCode] float DEFAULT 0,[vchtype] float DEFAULT 0"
        strSqlQuery += ",[PartyCode] float DEFAULT 0,[ItemCode] float DEFAULT 0,[ProcessCode] float DEFAULT 0,v1 float DEFAULT 0,v2 float DEFAULT 0, v3 float DEFAULT 0"
        strSqlQuery += ", v4 float DEFAULT 0, v5 float DEFAULT 0, v6 float DEFAULT 0, v7 float DEFAULT 0, v8 float DEFAULT 0, v9 float DEFAULT 0, v10 float DEFAULT 0 "
        strSqlQuery += ", v11 float DEFAULT 0, v12 float DEFAULT 0 ,[Par1] varchar(50) DEFAULT '',[Par2] varchar(50) DEFAULT '',[Par3] varchar(50) DEFAULT ''"
        strSqlQuery += ",[Par4] varchar(50) DEFAULT '',[Par5] varchar(50) DEFAULT '',[Par6] varchar(50) DEFAULT '',[Par7] varchar(50) DEFAULT '',[Par8] varchar(50) DEFAULT '',[Par9] varchar(50) DEFAULT '',[Par10] varchar(50) DEFAULT '',[Par11] varchar(50) DEFAULT '',[Par12] varchar(50) DEFAULT ''"
        strSqlQuery += ", RefCode float DEFAULT 0,[LotNo] varchar(50) DEFAULT '',[TrackID] varchar(50) DEFAULT ''"
        strSqlQuery += ",[MCCode] Float DEFAULT 0,[TrackJobCard] varchar(100) DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1)"

        ExecuteOnConnection(strSqlQuery, 1)

        ' VchCode and Srno both default to 0, and both receive unique indexes below. Two rows
        ' inserted without Srno would both get 0, and the second insert would be rejected.
        strSqlQuery = "CREATE TABLE ActiveVch ([VchCode] float DEFAULT 0,[BreakUpTo] DateTime,[Srno] float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Fifteen float, fifteen varchar(50), ten Bit and two DateTime columns.
        strSqlQuery = "CREATE TABLE LoyalityConfig ([V1] float DEFAULT 0,[V2] float DEFAULT 0,[V3] float DEFAULT 0,[V4] float DEFAULT 0,[V5] float DEFAULT 0,[V6] float DEFAULT 0,[V7] float DEFAULT 0,[V8] float DEFAULT 0,[V9] float DEFAULT 0,[V10] float DEFAULT 0,[V11] float DEFAULT 0,[V12] float DEFAULT 0,[V13] float DEFAULT 0,[V14] float DEFAULT 0,[V15] float DEFAULT 0,[T1] varchar(50) DEFAULT '',[T2] varchar(50) DEFAULT '',[T3] varchar(50) DEFAULT '',[T4] varchar(50) DEFAULT '',[T5] varchar(50) DEFAULT '',[T6] varchar(50) DEFAULT '',[T7] varchar(50) DEFAULT '',[T8] varchar(50) DEFAULT '',[T9] varchar(50) DEFAULT '',[T10] varchar(50) DEFAULT '',[T11] varchar(50) DEFAULT '',[T12] varchar(50) DEFAULT '',[T13] varchar(50) DEFAULT '',[T14] varchar(50) DEFAULT '',[T15] varchar(50) DEFAULT '',[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0,[B6] Bit DEFAULT 0,[B7] Bit DEFAULT 0,[B8] Bit DEFAULT 0,[B9] Bit DEFAULT 0,[B10] Bit DEFAULT 0,[Date1] DateTime,[Date2] DateTime) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' These indexes are created on an empty table, so they succeed here. After this, any
        ' duplicate vchcode or Srno is refused on insert.
        strSqlQuery = "create unique index vchcode on ActiveVch (vchcode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create unique index Srno on ActiveVch (Srno)"
        ExecuteOnConnection(strSqlQuery, 1)


        ' Placed here rather than beside the tables, which is valid because VchItemRef and
        ' VchJobDetails were created further up. Moving these statements above those CREATE TABLE
        ' statements would make them fail.
        strSqlQuery = "create index refcode on vchitemref (refcode)"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index refcode on VchJobDetails (refcode)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE LabourCharges ([VchCode] float DEFAULT 0,[VchType] float DEFAULT 0,[VchNo] varchar(20) DEFAULT '',[RecType] float DEFAULT 0,[AdjRecType] float DEFAULT 0,[ItemSrno] FLOAT DEFAULT 0,[SrNo] FLOAT DEFAULT 0,[MasterCode] FLOAT DEFAULT 0, [Dated] DateTime ,[v1] FLOAT DEFAULT 0, [v2] FLOAT DEFAULT 0 ,[v3] FLOAT DEFAULT 0,[v4] FLOAT DEFAULT 0,[v5] FLOAT DEFAULT 0,[v6] FLOAT DEFAULT 0,[v7] FLOAT DEFAULT 0,[v8] FLOAT DEFAULT 0,[v9] FLOAT DEFAULT 0,[v10] FLOAT DEFAULT 0,[v11] FLOAT DEFAULT 0,[v12] FLOAT DEFAULT 0,[v13] FLOAT DEFAULT 0,[v14] FLOAT DEFAULT 0,[v15] FLOAT DEFAULT 0 ,TrackingID varchar(50) DEFAULT '',Remarks varchar(100) DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Despite the letters, C1 to C4 and DC1 to DC5 are float. D1 to D4 are float as well.
        strSqlQuery = "create table dailysummary (dated datetime ,Mastercode1 float DEFAULT 0,Mastercode2 float DEFAULT 0,Mastertype float DEFAULT 0,D1 float DEFAULT 0,D2 float DEFAULT 0,D3 float DEFAULT 0,D4 float DEFAULT 0,C1 float DEFAULT 0,C2 float DEFAULT 0,C3 float DEFAULT 0,C4 float DEFAULT 0,DC1 float DEFAULT 0,DC2 float DEFAULT 0,DC3 float DEFAULT 0,DC4 float DEFAULT 0,DC5 float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE DailySumVchDetail ([VchCode] Float DEFAULT 0,[ItemCode] Float DEFAULT 0,[MCCode] Float DEFAULT 0,[Dated] datetime,[FormId] Varchar(100) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Master3 goes through AppGlobals.QueryExecutor in both branches. Only AddInfo1 changes:
        ' MEMO with no DEFAULT, or NVARCHAR(MAX) DEFAULT ''. No other column has a DEFAULT.
        If Model = Nothing Or Model = "Acc_Model" Then
            AppGlobals.QueryExecutor.RunSqlQueryExecute("CREATE TABLE Master3 ([code] float,[Name] varchar(50),[MasterType] float,[GrpName] varchar(50),[AddInfo] varchar(255),[AddInfo1] MEMO,[D1] float,[D2] float,[D3] Float,[Type] float,[L1] varchar(250),[L2] varchar(250),[L3] varchar(250),[MU] varchar(50),[AU] varchar(50),[SU] varchar(50))", 1, 0, "", False, False)
        Else
            AppGlobals.QueryExecutor.RunSqlQueryExecute("Create Table Master3([code] float,[Name] Varchar(50),[MasterType] float,[GrpName] Varchar(50),[AddInfo] Varchar(255),[AddInfo1] NVARCHAR(MAX) DEFAULT '',[D1] float,[D2] float,[D3] float,[Type] float,[L1] varchar(250),[L2] varchar(250),[L3] varchar(250),[MU] varchar(50),[AU] varchar(50),[SU] varchar(50))", 1, 0, "", False, False)
        End If

        ' UserName is float here, so it holds a numeric code rather than text.
        strSqlQuery = "Create table Notification ([Dated] DateTime,[UserName] float DEFAULT 0,[Message] varchar(100) DEFAULT '',[Pending] float DEFAULT 0,[v1] float DEFAULT 0,[v2] float DEFAULT 0,[v3] float DEFAULT 0,[v4] float DEFAULT 0,v5 float DEFAULT 0,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' The branches differ only in M1, which is Memo or Text.
        If Model = Nothing Or Model = "Acc_Model" Then
            strSqlQuery = "Create Table  atBarcodeDesign   ([FCode] Float DEFAULT 0,[D1] Float DEFAULT 0,[D2] Float DEFAULT 0,[D3] Float DEFAULT 0,[D4] Float DEFAULT 0,[D5] Float DEFAULT 0,[D6] Float DEFAULT 0,[D7] Float DEFAULT 0,[D8] Float DEFAULT 0,[D9] Float DEFAULT 0,[D10] Float DEFAULT 0,[D11] Float DEFAULT 0,[D12] Float DEFAULT 0,[C1] Varchar(40) DEFAULT '',[C2] Varchar(40) DEFAULT '',[C3] Varchar(40) DEFAULT '',[C4] Varchar(40) DEFAULT '',[C5] Varchar(40) DEFAULT '',[C6] Varchar(40) DEFAULT '',[C7] Varchar(40) DEFAULT '',[C8] Varchar(40) DEFAULT '',[C9] Varchar(40) DEFAULT '',[C10] Varchar(40) DEFAULT '',[M1] Memo DEFAULT '')"
            ExecuteOnConnection(strSqlQuery, 1)
        Else
            strSqlQuery = "Create Table  atBarcodeDesign   ([FCode] Float DEFAULT 0,[D1] Float DEFAULT 0,[D2] Float DEFAULT 0,[D3] Float DEFAULT 0,[D4] Float DEFAULT 0,[D5] Float DEFAULT 0,[D6] Float DEFAULT 0,[D7] Float DEFAULT 0,[D8] Float DEFAULT 0,[D9] Float DEFAULT 0,[D10] Float DEFAULT 0,[D11] Float DEFAULT 0,[D12] Float DEFAULT 0,[C1] Varchar(40) DEFAULT '',[C2] Varchar(40) DEFAULT '',[C3] Varchar(40) DEFAULT '',[C4] Varchar(40) DEFAULT '',[C5] Varchar(40) DEFAULT '',[C6] Varchar(40) DEFAULT '',[C7] Varchar(40) DEFAULT '',[C8] Varchar(40) DEFAULT '',[C9] Varchar(40) DEFAULT '',[C10] Varchar(40) DEFAULT '',[M1] Text DEFAULT '')"
            ExecuteOnConnection(strSqlQuery, 1)
        End If

        ' The first fragment ends with a comma and the next starts with PartyCode, unlike most
        ' blocks, which put the comma at the start of the following fragment. Moving fragments
        ' must keep exactly one comma between columns.
        strSqlQuery = "CREATE TABLE GSTSummary ([VchCode] float DEFAULT 0 ,[Dated] DateTime,[SeriesCode] float DEFAULT 0,[VchType] float DEFAULT 0,[RecType] float DEFAULT 0,[SrNo] float DEFAULT 0,[VchNo] varchar(20) DEFAULT '',[ItemCode] float DEFAULT 0,[HSNCode] varchar(20) DEFAULT '',[SENo] varchar(20) DEFAULT '',[TaxCat] float DEFAULT 0,[STPTCode] float DEFAULT 0,[TaxOnMrp] float DEFAULT 0,[ItmMainQty] float DEFAULT 0,[ItmAltQty] float DEFAULT 0,[ItmSubQty] float DEFAULT 0,"
        strSqlQuery += " [PartyCode] float DEFAULT 0 ,[PartyState] float DEFAULT 0 ,[PartyStateCode] float DEFAULT 0 ,[LocalInterstate] float DEFAULT 0 ,[ZeroTaxType] float DEFAULT 0  ,[CompState] float DEFAULT 0 ,[CompStateCode] float DEFAULT 0 ,[GSTRepBasis] float DEFAULT 0 ,[TypeOfDealear] float DEFAULT 0 ,[ActualAmt] float DEFAULT 0 ,[TaxAmt] float DEFAULT 0 ,[TaxRate] float DEFAULT 0 ,[RefNo] Varchar(50) DEFAULT '' ,[IGSTPer] float DEFAULT 0 ,[CGSTPer] float DEFAULT 0 ,[SGSTPer] float DEFAULT 0 ,[IGSTAmt] float DEFAULT 0 ,[CGSTAmt] float DEFAULT 0 ,[SGSTAmt] float DEFAULT 0 ,[Surcharge] float DEFAULT 0 ,[SurchargeAmt] float DEFAULT 0 ,[ACessRate] float DEFAULT 0 ,[ACessAmt] float DEFAULT 0 ,[CM1] Float DEFAULT 0,[CM2] Float DEFAULT 0,[CM3] Float DEFAULT 0,[TaxationType] float DEFAULT 0,[TransactionType] float DEFAULT 0"
        strSqlQuery += " ,[orgvchno] varchar(100) DEFAULT '',[orgvchDate] DateTime,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1,ITCClaimedStatus float DEFAULT 0,ITCClaimedMonth float DEFAULT 0,ITCClaimedYear float DEFAULT 0 ,[PartyGSTIN] varchar(30) DEFAULT '',[GSTR2ABStatus] float DEFAULT 0,[GSTR2ABMonth] float DEFAULT 0,[GSTR2ABYear] float DEFAULT 0 ) "

        ExecuteOnConnection(strSqlQuery, 1)

        ' Same columns as GSTSummary, so rows can be exchanged positionally while both layouts
        ' stay identical.
        strSqlQuery = "CREATE TABLE GSTSummaryOtherVch ([VchCode] float DEFAULT 0 ,[Dated] DateTime,[SeriesCode] float DEFAULT 0,[VchType] float DEFAULT 0,[RecType] float DEFAULT 0,[SrNo] float DEFAULT 0,[VchNo] varchar(20) DEFAULT '',[ItemCode] float DEFAULT 0,[HSNCode] varchar(20) DEFAULT '',[SENo] varchar(20) DEFAULT '',[TaxCat] float DEFAULT 0,[STPTCode] float DEFAULT 0,[TaxOnMrp] float DEFAULT 0,[ItmMainQty] float DEFAULT 0,[ItmAltQty] float DEFAULT 0,[ItmSubQty] float DEFAULT 0,"
        strSqlQuery += " [PartyCode] float DEFAULT 0 ,[PartyState] float DEFAULT 0 ,[PartyStateCode] float DEFAULT 0 ,[LocalInterstate] float DEFAULT 0 ,[ZeroTaxType] float DEFAULT 0  ,[CompState] float DEFAULT 0 ,[CompStateCode] float DEFAULT 0 ,[GSTRepBasis] float DEFAULT 0 ,[TypeOfDealear] float DEFAULT 0 ,[ActualAmt] float DEFAULT 0 ,[TaxAmt] float DEFAULT 0 ,[TaxRate] float DEFAULT 0 ,[RefNo] Varchar(50) DEFAULT '' ,[IGSTPer] float DEFAULT 0 ,[CGSTPer] float DEFAULT 0 ,[SGSTPer] float DEFAULT 0 ,[IGSTAmt] float DEFAULT 0 ,[CGSTAmt] float DEFAULT 0 ,[SGSTAmt] float DEFAULT 0 ,[Surcharge] float DEFAULT 0 ,[SurchargeAmt] float DEFAULT 0 ,[ACessRate] float DEFAULT 0 ,[ACessAmt] float DEFAULT 0 ,[CM1] Float DEFAULT 0,[CM2] Float DEFAULT 0,[CM3] Float DEFAULT 0,[TaxationType] float DEFAULT 0,[TransactionType] float DEFAULT 0"
        strSqlQuery += " ,[orgvchno] varchar(100) DEFAULT '',[orgvchDate] DateTime,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT ''" & _
            ",PostApprovalStatus float DEFAULT 1,ITCClaimedStatus float DEFAULT 0,ITCClaimedMonth float DEFAULT 0,ITCClaimedYear float DEFAULT 0 ,[PartyGSTIN] varchar(30) DEFAULT '',[GSTR2ABStatus] float DEFAULT 0,[GSTR2ABMonth] float DEFAULT 0,[GSTR2ABYear] float DEFAULT 0) "

        ExecuteOnConnection(strSqlQuery, 1)

        ' Cash, ten cards, Cheque and Party each get an Acc, Amt and Narr column, thirty-nine in
        ' all. With the four leading columns and the Nepali pair, the table has forty-five.
        strSqlQuery = "CREATE TABLE Settlement ([SeriesCode] float DEFAULT 0,[Dated] DateTime,[VchType] float DEFAULT 0,[vchcode] float DEFAULT 0 "
        strSqlQuery += " ,[CashAcc] float DEFAULT 0 ,[Card1Acc] float DEFAULT 0 ,[Card2Acc] float DEFAULT 0 ,[Card3Acc] float DEFAULT 0,[Card4Acc] float DEFAULT 0,[Card5Acc] float DEFAULT 0,[Card6Acc] float DEFAULT 0,[Card7Acc] float DEFAULT 0,[Card8Acc] float DEFAULT 0,[Card9Acc] float DEFAULT 0,[Card10Acc] float DEFAULT 0 ,[ChequeAcc] float DEFAULT 0 ,[PartyAcc] float DEFAULT 0"
        strSqlQuery += " ,[CashAmt] float DEFAULT 0 ,[Card1Amt] float DEFAULT 0 ,[Card2Amt] float DEFAULT 0 ,[Card3Amt] float DEFAULT 0,[Card4Amt] float DEFAULT 0,[Card5Amt] float DEFAULT 0,[Card6Amt] float DEFAULT 0,[Card7Amt] float DEFAULT 0,[Card8Amt] float DEFAULT 0,[Card9Amt] float DEFAULT 0,[Card10Amt] float DEFAULT 0 ,[ChequeAmt] float DEFAULT 0 ,[PartyAmt] float DEFAULT 0"
        strSqlQuery += " ,[CashNarr]  Varchar(50) DEFAULT '' ,[Card1Narr]  Varchar(50) DEFAULT '' ,[Card2Narr]  Varchar(50) DEFAULT '' ,[Card3Narr]  Varchar(50) DEFAULT '',[Card4Narr]  Varchar(50) DEFAULT '',[Card5Narr]  Varchar(50) DEFAULT '',[Card6Narr]  Varchar(50) DEFAULT '',[Card7Narr]  Varchar(50) DEFAULT '',[Card8Narr]  Varchar(50) DEFAULT '',[Card9Narr]  Varchar(50) DEFAULT '',[Card10Narr]  Varchar(50) DEFAULT '' ,[ChequeNarr]  Varchar(50) DEFAULT '' ,[PartyNarr]  Varchar(50) DEFAULT ''"
        strSqlQuery += " ,[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)

        ' The branches differ for NatureValue, MapWith and ValueThrough: String with no DEFAULT in
        ' the first, Text DEFAULT '' in the second.
        If Model = Nothing Or Model = "Acc_Model" Then
            strSqlQuery = "CREATE TABLE MasterAddFldDesc ([MasterCode] float DEFAULT 0,[SrNo] float DEFAULT 0,[Caption] Varchar(25) DEFAULT '',[ChrSize] float DEFAULT 0,[PickItemInfo] Bit DEFAULT 0,[AddDesType] float DEFAULT 0,[NatureValue] String,[MapWith] String,[ValueThrough] String)"
            ExecuteOnConnection(strSqlQuery, 1)
        Else
            strSqlQuery = "CREATE TABLE MasterAddFldDesc ([MasterCode] float DEFAULT 0,[SrNo] float DEFAULT 0,[Caption] Varchar(25) DEFAULT '',[ChrSize] float DEFAULT 0,[PickItemInfo] Bit DEFAULT 0,[AddDesType] float DEFAULT 0,[NatureValue] Text DEFAULT '',[MapWith] Text DEFAULT '',[ValueThrough] Text DEFAULT '')"
            ExecuteOnConnection(strSqlQuery, 1)
        End If

        ' Seven fixed columns open the list. The loops below add V1–V70, T1–T100 at mixed widths,
        ' D1–D2, B1–B45, G1–G20 and P1–P10, 254 columns in all. An engine that caps a table at 255
        ' columns leaves room for one more.
        strSqlQuery = "CREATE TABLE Master1 ([Code] float DEFAULT 0,[MasterType] float DEFAULT 0,[Name] varchar(50) DEFAULT '',[Alias] varchar(50) DEFAULT '',[PrintName] varchar(150) DEFAULT '',[ParentGrp] float DEFAULT 0 ,[DefGrp] float DEFAULT 0 "
        For i As Integer = 1 To 70 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        ' T1 to T36 are Varchar(50). The widths then change: T37 150, T38 to T43 40, T44 and T45
        ' 150, T46 to T100 100. A value that fits T37 can therefore overflow T38.
        For i As Integer = 1 To 36 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        ' Written outside the loops so that T37 alone gets 150 characters between the 50-wide and
        ' 40-wide runs.
        strSqlQuery += " ,[T37] Varchar(150) DEFAULT '' "
        For i As Integer = 38 To 43 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(40) DEFAULT '' "
        Next
        strSqlQuery += " ,[T44] Varchar(150) DEFAULT '' "
        strSqlQuery += " ,[T45] Varchar(150) DEFAULT '' "
        ' i runs from 46 to 100, so the T columns end at T100 with no gap after T45.
        For i As Integer = 46 To 100 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(100) DEFAULT '' "
        Next
        For i As Integer = 1 To 2 Step 1
            strSqlQuery += " ,[D" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 45 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 20 Step 1
            strSqlQuery += " ,[G" & i & "] FLOAT DEFAULT 0 "
        Next
        ' Model is tested on each of the ten passes, giving ten MEMO or ten NVARCHAR(MAX) columns,
        ' P1 to P10. The value cannot change inside the loop, so all ten always get the same type.
        For i As Integer = 1 To 10 Step 1
            If Model = Nothing Or Model = "Acc_Model" Then
                strSqlQuery += " ,[P" & i & "] MEMO DEFAULT '' "
            Else
                strSqlQuery += " ,[P" & i & "] NVARCHAR(MAX) DEFAULT '' "
            End If

        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Code defaults to 0 and is unique, so only one row may leave Code unset; a second such
        ' insert is rejected.
        strSqlQuery = "create unique index code on master1 (code)"
        ExecuteOnConnection(strSqlQuery, 1)
        ' Alias is bracketed both as index name and column name.
        strSqlQuery = "create index [Alias] on master1 ([Alias])"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index [MasterType] on master1 ([MasterType])"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index [Name] on master1 ([Name])"
        ExecuteOnConnection(strSqlQuery, 1)

        ' 2 + 100 + 100 + 50 = 252 columns. T1 to T100 are Varchar(150) throughout, unlike
        ' Master1's mixed widths.
        strSqlQuery = "CREATE TABLE Master2 ([Code] float DEFAULT 0,[MasterType] float DEFAULT 0"
        For i As Integer = 1 To 100 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 100 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(150) DEFAULT '' "
        Next
        For i As Integer = 1 To 50 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Four fixed columns and V1 to V10, fourteen in all.
        strSqlQuery = "CREATE TABLE MasterMultiAlias ([MasterCode] float DEFAULT 0,[AliasCode] float DEFAULT 0,[MasterType] float DEFAULT 0,[Name] varchar(50) DEFAULT ''  "
        For i As Integer = 1 To 10 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' V1 to V83, T1 to T83 and B1 to B83 as bit, plus three fixed columns, give 252 columns.
        strSqlQuery = "CREATE TABLE StandardPrintSetting ([Code] float DEFAULT 0,[Vchtype] float DEFAULT 0,[Type] float DEFAULT 0  "
        For i As Integer = 1 To 83 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 83 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(150) DEFAULT '' "
        Next
        For i As Integer = 1 To 83 Step 1
            strSqlQuery += " ,[B" & i & "] bit  DEFAULT 0"
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)


        ' Three fixed columns and T1 to T10 Varchar(50), thirteen in all.
        strSqlQuery = "CREATE TABLE MultiVchOtherInfo ([VchCode] FLOAT DEFAULT 0,[ItemSrno] FLOAT DEFAULT 0,[Srno] float DEFAULT 0 "
        For i As Integer = 1 To 10 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        strSqlQuery += " )"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Code plus V1–V75, T1–T60 and B1–B90 as FLOAT gives 226 columns. SeriesConfig2, created
        ' next, has the identical layout.
        strSqlQuery = "CREATE TABLE SeriesConfig ([Code] float DEFAULT 0  "
        For i As Integer = 1 To 75 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 60 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        For i As Integer = 1 To 90 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE SeriesConfig2 ([Code] float DEFAULT 0  "
        For i As Integer = 1 To 75 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 60 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        For i As Integer = 1 To 90 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Code columns plus V1–V99, T1–T50 and B1–B101 give 253 columns. T9 and T10 are
        ' Varchar(100) where the neighbouring T columns are 50 wide.
        strSqlQuery = "CREATE TABLE Config ([MasterCode] float DEFAULT 0,[MasterType] float DEFAULT 0,[Name] varchar(50) DEFAULT '' "
        For i As Integer = 1 To 99 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next

        For i As Integer = 1 To 8 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        ' Overrides the width only for T9 and T10. The loops before and after cover T1 to T8 and
        ' T11 to T50, so the numbering stays contiguous.
        For i As Integer = 9 To 10 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(100) DEFAULT '' "
        Next

        For i As Integer = 11 To 50 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next

        For i As Integer = 1 To 101 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Same V and B ranges as Config, but T1 to T50 are all Varchar(50) and ListFormat Text is
        ' added, 254 columns. T9 and T10 are narrower here than in Config.
        strSqlQuery = "CREATE TABLE Configuration2 ([MasterCode] float DEFAULT 0,[MasterType] float DEFAULT 0,[Name] varchar(50) DEFAULT '' "
        For i As Integer = 1 To 99 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next

        For i As Integer = 1 To 50 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        For i As Integer = 1 To 101 Step 1
            strSqlQuery += " ,[B" & i & "] FLOAT DEFAULT 0 "
        Next
        strSqlQuery += " ,[ListFormat] Text DEFAULT '' "
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' B1 to B5 are Bit DEFAULT 0; Dated has no DEFAULT.
        strSqlQuery = "CREATE TABLE  OpenJobCardOpn  ([Dated] DateTime,[VchType] Float DEFAULT 0,[VchCode] Float DEFAULT 0,[TranType] Float DEFAULT 0,[Srno] Float DEFAULT 0"
        strSqlQuery += ",[VchNo] Varchar(40)  DEFAULT '',[MasterCode1] Float DEFAULT 0,[MasterCode2] Float DEFAULT 0,[MasterCode3] Float DEFAULT 0,[MasterCode4] Float DEFAULT 0"
        strSqlQuery += ",[MasterCode5] Float DEFAULT 0,[RecType] Float DEFAULT 0,[AdjRectype] Float DEFAULT 0,[MainQty] Float DEFAULT 0,[MainUnit] Float DEFAULT 0"
        strSqlQuery += ",[AltQty] Float DEFAULT 0,[AltUnit] Float DEFAULT 0,[SubQty] Float DEFAULT 0,[SubUnit] Float DEFAULT 0,[V1] Float DEFAULT 0,[V2] Float DEFAULT 0"
        strSqlQuery += ",[V3] Float DEFAULT 0,[V4] Float DEFAULT 0,[V5] Float DEFAULT 0,[T1] Varchar(100)  DEFAULT '',[T2] Varchar(100)  DEFAULT '',[T3] Varchar(100)  DEFAULT ''"
        strSqlQuery += ",[T4] Varchar(100)  DEFAULT '',[T5] Varchar(100)  DEFAULT '',[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0"
        strSqlQuery += ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)
        ' Para1 to Para5 are Varchar(100) while Para6 to Para12 are varchar(50). StatusDate has no
        ' DEFAULT.
        strSqlQuery = "CREATE TABLE  OpenJobCardRef  ([Dated] DateTime,[RefCode] Float DEFAULT 0,[VchNo] Varchar(40) DEFAULT '',[VchCode] Float DEFAULT 0,[VchType] Float DEFAULT 0,[TranType] Float DEFAULT 0,[Srno] Float DEFAULT 0"
        strSqlQuery += ",[RecType] Float DEFAULT 0,[AdjRectype] Float DEFAULT 0,[ItemCode] Float DEFAULT 0,[PartyCode] Float DEFAULT 0,[BOMCode] Float DEFAULT 0,[ProcessBOMCode] Float DEFAULT 0"
        strSqlQuery += ",[ProcessCode] Float DEFAULT 0,[MainQty] Float DEFAULT 0,[MainUnit] Float DEFAULT 0,[AltQty] Float DEFAULT 0,[AltUnit] Float DEFAULT 0,[SubQty] Float DEFAULT 0,[SubUnit] Float DEFAULT 0"
        strSqlQuery += ",[TrackingID] Varchar(100)  DEFAULT '',[Status1] Bit DEFAULT 0,[Status2] Bit DEFAULT 0" & _
            ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '',[StatusDate] DateTime,[StatusType] Float DEFAULT 0,[Remarks] Varchar(100) DEFAULT '' ,[Para1] Varchar(100)  DEFAULT '',[Para2] Varchar(100)  DEFAULT '',[Para3] Varchar(100)  DEFAULT '',[Para4] Varchar(100)  DEFAULT '',[Para5] Varchar(100)  DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '',[LotNo] Varchar(100)  DEFAULT '')"

        ExecuteOnConnection(strSqlQuery, 1)

        ' As in OpenJobCardRef, Para1 to Para5 are Varchar(100) and Para6 to Para12 varchar(50).
        strSqlQuery = "CREATE TABLE  OpenJobCardOpnParam  ([Dated] DateTime,[VchType] Float DEFAULT 0,[VchCode] Float DEFAULT 0,[ItemSrno] Float DEFAULT 0,[Srno] Float DEFAULT 0"
        strSqlQuery += ",[VchNo] Varchar(40)  DEFAULT '',[ItemCode] Float DEFAULT 0,[MCCode] Float DEFAULT 0,[PartyCode] Float DEFAULT 0,[Bincode] Float DEFAULT 0"
        strSqlQuery += ",[RecType] Float DEFAULT 0,[AdjRectype] Float DEFAULT 0,[MainQty] Float DEFAULT 0,[MainUnit] Float DEFAULT 0"
        strSqlQuery += ",[AltQty] Float DEFAULT 0,[AltUnit] Float DEFAULT 0,[SubQty] Float DEFAULT 0,[SubUnit] Float DEFAULT 0,[MRP] Float DEFAULT 0,[SP1] Float DEFAULT 0"
        strSqlQuery += ",[SP2] Float DEFAULT 0,[SP3] Float DEFAULT 0,[Price] Float DEFAULT 0,[Amount] Float DEFAULT 0,[Narr] Varchar(100)  DEFAULT '',[Para1] Varchar(100)  DEFAULT '',[Para2] Varchar(100)  DEFAULT ''"
        strSqlQuery += ",[Para3] Varchar(100)  DEFAULT '',[Para4] Varchar(100)  DEFAULT '',[Para5] Varchar(100)  DEFAULT '',[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '',[BCN] Varchar(100)  DEFAULT '',[LotNo] Varchar(100)  DEFAULT '',[TrackId] Varchar(100)  DEFAULT '',[HSNNo] Varchar(100)  DEFAULT ''"
        strSqlQuery += ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '')"
        ExecuteOnConnection(strSqlQuery, 1)

        ' No column has a DEFAULT, and NotesTerms is text; MasterNotesTerms, created next, follows
        ' the same pattern.
        strSqlQuery = "CREATE TABLE VchNotesTerms (vchcode float ,[SrNo] float ,[Mastercode] float,[NotesTerms] text)"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE MasterNotesTerms (Mastercode float ,[SrNo] float ,[TermsMaster] float,[NotesTerms] text)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Discount side: four leading columns, ten groups of four, ten DiscountAmount columns,
        ' TotalDiscount and AfterDisPrice, 56 columns. No column has a DEFAULT. The first fragment
        ' stops without a closing parenthesis so that the markup part can be appended.
        strSqlQuery = "CREATE TABLE DiscountMarkup (vchcode float,ItemSrno float,listPrice float,DiscountStructure float, " & _
                    " Discount1 float, DisAmt1 float, DisAccSalePur1 float, DisAccParty1 float, " & _
                    " Discount2 float, DisAmt2 float, DisAccSalePur2 float, DisAccParty2 float, " & _
                    " Discount3 float, DisAmt3 float, DisAccSalePur3 float, DisAccParty3 float, " & _
                    " Discount4 float, DisAmt4 float, DisAccSalePur4 float, DisAccParty4 float, " & _
                    " Discount5 float, DisAmt5 float, DisAccSalePur5 float, DisAccParty5 float, " & _
                    " Discount6 float, DisAmt6 float, DisAccSalePur6 float, DisAccParty6 float, " & _
                    " Discount7 float, DisAmt7 float, DisAccSalePur7 float, DisAccParty7 float, " & _
                    " Discount8 float, DisAmt8 float, DisAccSalePur8 float, DisAccParty8 float, " & _
                    " Discount9 float, DisAmt9 float, DisAccSalePur9 float, DisAccParty9 float, " & _
                    " Discount10 float, DisAmt10 float, DisAccSalePur10 float, DisAccParty10 float ," & _
                    " DiscountAmount1 float, DiscountAmount2 float, DiscountAmount3 float, DiscountAmount4 float," & _
                    " DiscountAmount5 float, DiscountAmount6 float, DiscountAmount7 float, DiscountAmount8 float," & _
                    " DiscountAmount9 float, DiscountAmount10 float, TotalDiscount float,AfterDisPrice float"

        ' Markup side: MarkupStructure, ten groups of four, ten MarkupAmount columns, TotalMarkup
        ' and AfterMarkupPrice, 53 columns. That gives the table 109 columns in all, every one
        ' NULL unless supplied.
        strSqlQuery += ",MarkupStructure float, " & _
                    " Markup1 float, MarkupAmt1 float, MarkupAccSalePur1 float, MarkupAccParty1 float, " & _
                     " Markup2 float, MarkupAmt2 float, MarkupAccSalePur2 float, MarkupAccParty2 float, " & _
                     " Markup3 float, MarkupAmt3 float, MarkupAccSalePur3 float, MarkupAccParty3 float, " & _
                     " Markup4 float, MarkupAmt4 float, MarkupAccSalePur4 float, MarkupAccParty4 float, " & _
                     " Markup5 float, MarkupAmt5 float, MarkupAccSalePur5 float, MarkupAccParty5 float , " & _
                     " Markup6 float, MarkupAmt6 float, MarkupAccSalePur6 float, MarkupAccParty6 float, " & _
                     " Markup7 float, MarkupAmt7 float, MarkupAccSalePur7 float, MarkupAccParty7 float, " & _
                     " Markup8 float, MarkupAmt8 float, MarkupAccSalePur8 float, MarkupAccParty8 float, " & _
                     " Markup9 float, MarkupAmt9 float, MarkupAccSalePur9 float, MarkupAccParty9 float, " & _
                     " Markup10 float, MarkupAmt10 float, MarkupAccSalePur10 float, MarkupAccParty10 float," & _
                     " MarkupAmount1 float, MarkupAmount2 float, MarkupAmount3 float, MarkupAmount4 float," & _
                     " MarkupAmount5 float, MarkupAmount6 float, MarkupAmount7 float, MarkupAmount8 float," & _
                    " MarkupAmount9 float, MarkupAmount10 float, TotalMarkup float,AfterMarkupPrice float)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Extends the Errors layout with a leading Dated column that has no DEFAULT.
        strSqlQuery = "CREATE TABLE ErrorsFY ([Dated] DateTime, [SqlQuery] Text ,[ErrorDescrption] Text) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Twelve fixed columns open the list. The V1–V50 and T1–T25 loops and four long fragments
        ' follow, 173 columns in all.
        strSqlQuery = "CREATE TABLE Tran1 ([SeriesCode] float DEFAULT 0,[Dated] DateTime,[StkUpdateDated] DateTime,[Dated2] DateTime,[VchType] float DEFAULT 0,[vchcode] float DEFAULT 0,[AutoVchNo] float DEFAULT 0,[VchNo] varchar(20) DEFAULT '',Narration1 varchar(80) DEFAULT '',Narration2 varchar(80) DEFAULT '',QCApproval float DEFAULT 0,[Amount] float DEFAULT 0 "
        For i As Integer = 1 To 50 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 25 Step 1
            strSqlQuery += " ,[T" & i & "] Varchar(50) DEFAULT '' "
        Next
        ' Creation Time, Printing Time, Creation Date, Printing Date, Approved By and Audit By
        ' contain spaces. Every query that names them must use the brackets.
        strSqlQuery += " ,[UserName] Varchar(50) DEFAULT '',[Creation Time] Varchar(50) DEFAULT '',[Printing Time] Varchar(50) DEFAULT '',[Creation Date] datetime,[Printing Date]  datetime,[Approved By] varchar(50) DEFAULT '',[Audit By] varchar(50) DEFAULT '',[Currency] float DEFAULT 0,[CurrencyFact]  float DEFAULT 0,[CurrencySymbol] float DEFAULT 0 "
        strSqlQuery += ", [TEApplicable] Bit DEFAULT 0,[TDSApplicable] Bit DEFAULT 0,[ChallanStatus] float DEFAULT 0,[STApplicable] Bit DEFAULT 0,[STType] float DEFAULT 0,[DocPrinted] Bit DEFAULT 0,[External] Bit DEFAULT 0,[ModifiedBy] varchar(20) DEFAULT '',[ModificationTime] datetime,[PriceCategory] float DEFAULT 0,[POSEnabled] Bit DEFAULT 0,[AutoGeneratedType] float DEFAULT 0,[VchCancelled] Bit DEFAULT 0,[BrokerageMode] float DEFAULT 0,[Brokerage] float DEFAULT 0,[BrokerageAmt] float DEFAULT 0,[Cancelled] Bit DEFAULT 0,[ApprovalStatus] float DEFAULT 0,[SyncStatus] Bit DEFAULT 0,[Source] float DEFAULT 0,[AuditStatus] float DEFAULT 0,[ExtraExpense] float DEFAULT 0,[ExtraExpenseNar1] varchar(40) DEFAULT '',[ExtraExpenseNar2] varchar(40) DEFAULT '',[RejectionStatus] float DEFAULT 0,[SourceDet] varchar(255) DEFAULT '',[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '',[TCSApplicable] Bit DEFAULT 0,[ReturnStatus] float DEFAULT 0,[ReturnStatusAnnual] float DEFAULT 0,[GSTInfo] Bit DEFAULT 0,[GSTRectype] float DEFAULT 0,[InputType] float DEFAULT 0,[GSTRepBasis] float DEFAULT 0,[GSTR2Status] float DEFAULT 0,[CheckSum] varchar(255) DEFAULT '',[SyncWithIRD] Bit DEFAULT 0,[IsRealtime] Bit DEFAULT 0,[ConsignmentType] float DEFAULT 0,[AppSync] Bit DEFAULT 0,[OldIdentity] varchar(255) DEFAULT ''"
        strSqlQuery += ", [PurcBillNo] Varchar(50) DEFAULT '', [PurcBillDate] DateTime, [PurcDesofGoods] Varchar(50) DEFAULT ''"
        strSqlQuery += ", [VchWiseMC] Bit DEFAULT 0, [OrginalPurVchNo] Varchar(50) DEFAULT '', [OrginalPurVchDate] DateTime, [OrginalPurVchAmt] float DEFAULT 0, [OrginalPurIGSTAmt] float DEFAULT 0, [OrginalPurCGSTAmt] float DEFAULT 0, [OrginalPurSGSTAmt] float DEFAULT 0 ,[OrginalPurPickInvDet] Bit DEFAULT 0, [OrginalPickLastPurPrice] Bit DEFAULT 0,[MatIssRecType] float DEFAULT 0,[Type] float DEFAULT 0,[RecType] float DEFAULT 0,[AdjRecType] float DEFAULT 0,[VchID] float DEFAULT 0 ,[JCrdVchcode] float DEFAULT 0,[JCrdStatus] float DEFAULT 0,[JCrdRequire] float DEFAULT 0,[JCrdNo] Varchar(50) DEFAULT '',Stamp float DEFAULT 0"
        strSqlQuery += ", ShippingBillNo varchar(25),ShippingBillDate datetime,PortCode float  DEFAULT 0,ExternalVchCode float  DEFAULT 0,[QCType] float DEFAULT 0,[PackStatus] float  DEFAULT 0,[ContactCode] float  DEFAULT 0,[VchPrintNo] float  DEFAULT 0,[LSNo] float  DEFAULT 0,[LSStatus] float  DEFAULT 0,[ExternalVchId] varchar(255) DEFAULT '',[DocPrintNo] float DEFAULT 0 "
        strSqlQuery += " ) "
        ExecuteOnConnection(strSqlQuery, 1)

        ' vchcode defaults to 0 and the index is unique, so each voucher row needs its own
        ' vchcode; a second row left at 0 is rejected.
        strSqlQuery = "create unique index vchcode on Tran1 (vchcode)"
        ExecuteOnConnection(strSqlQuery, 1)


        ' These statements go directly to DatabaseHandles.Connection2.Execute, outside both
        ' ExecuteOnConnection and the QueryExecutor. Nothing in this method catches an exception
        ' from them, so a failure here ends CreateSchema.
        DatabaseHandles.Connection2.Execute("CREATE TABLE SchemeDetails([SrNo] float , MasterCode Float , GrdMasterCode Float ,[SchCondition] float ,[GrdValue] float,GrdToQty float,GrdResult varchar(20) DEFAULT '',GrdItemOther float,GrdDisEffect float,Status Bit DEFAULT 0,[StartDate] DateTime,[EndDate] DateTime,[StartTime] varchar(20) DEFAULT '',[EndTime] varchar(20) DEFAULT '',[T1] varchar(20) DEFAULT '',[T2] varchar(20) DEFAULT '',[T3] varchar(20) DEFAULT '',[T4] varchar(20) DEFAULT '',[T5] varchar(20) DEFAULT '',v1 float,v2 float,v3 float,v4 float,v5 float,v6 float,v7 float)")

        ' V1 to V22 are float with no DEFAULT, and the ten description and narration columns are
        ' varchar(100).
        DatabaseHandles.Connection2.Execute("CREATE TABLE VchQCItems([SrNo] float , ItemCode Float ,[MCCode] float ,[Vchcode] float,V1 float,V2 float,V3 float,V4 float,V5 float,V6 float,[V7] float,[V8] float,[V9] float ,[V10] float,[V11] float,[V12] float,[V13] float,[V14] float,[V15] float,[V16] float,[V17] float,[V18] float,[V19] float,[V20] float,[V21] float,[V22] float,[Narration1] varchar(100),[Narration2] varchar(100),[DesShort1] varchar(100),[DesShort2] varchar(100),[DesReject1] varchar(100),[DesReject2] varchar(100),[DesRework1] varchar(100),[DesRework2] varchar(100),[DesAccMat1] varchar(100),[DesAccMat2] varchar(100))")

        ' Para1 to Para5 are varchar(100) with no DEFAULT, while Para6 to Para12 are varchar(50)
        ' DEFAULT ''.
        DatabaseHandles.Connection2.Execute("CREATE TABLE VchQCItems_Parameter([ItemSrno] float,[SrNo] float , ItemCode Float ,[MCCode] float ,[Vchcode] float,V1 float,V2 float,V3 float,V4 float,V5 float,V6 float,[V7] float,[V8] float,[V9] float ,[V10] float,[V11] float,[V12] float,[V13] float,[V14] float,[V15] float,[V16] float,[V17] float,[V18] float,[V19] float,[Para1] varchar(100),[Para2] varchar(100),[Para3] varchar(100),[Para4] varchar(100),[Para5] varchar(100),[Para6] varchar(50) DEFAULT '',[Para7] varchar(50) DEFAULT '',[Para8] varchar(50) DEFAULT '',[Para9] varchar(50) DEFAULT '',[Para10] varchar(50) DEFAULT '',[Para11] varchar(50) DEFAULT '',[Para12] varchar(50) DEFAULT '',[BCN] varchar(100))")

        ' Altkey, Ctrlkey and Shiftkey are Bit DEFAULT 0; DefaultKey is float with no DEFAULT.
        DatabaseHandles.Connection2.Execute("CREATE TABLE ShortcutKeys ([DefaultKey] float,[NodeKey] varchar(150) DEFAULT '',[NodeType] varchar(150) DEFAULT '',[Menuinfo] varchar(150) DEFAULT '',[CharKey] varchar(5) DEFAULT '' ,[KeyCombination] varchar(30) DEFAULT '',[Altkey] Bit DEFAULT 0,[Ctrlkey] Bit DEFAULT 0,[Shiftkey] Bit DEFAULT 0 ,[Basis] varchar(80) DEFAULT '')")

        DatabaseHandles.Connection2.Execute("CREATE TABLE FavourtMenu ([NodeKey] varchar(150) DEFAULT '',[NodeType] varchar(150) DEFAULT '',[Menuinfo] varchar(150) DEFAULT '',[MenuCaption] varchar(150) DEFAULT ''  )")

        strSqlQuery = "CREATE TABLE Tran2 ([SeriesCode] float DEFAULT 0,[Dated] DateTime,[StkUpdateDated] DateTime,[ClrVch] Bit DEFAULT 0, [ClrDated] DateTime,[VchType] float DEFAULT 0,[vchcode] float DEFAULT 0,[TranType] float DEFAULT 0,[SrNo] float DEFAULT 0,[VchNo] varchar(20) DEFAULT '',[Mastercode1] float DEFAULT 0,[Mastercode2] float DEFAULT 0,Narration1 varchar(80) DEFAULT '' "
        ' Tran2 has 13 fixed columns, V1–V170, T1–T50 and the 9 columns appended below, for
        ' 242 columns in all.
        For i As Integer = 1 To 42 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        ' The three ranges, 1–42, 43–128 and 129–170, meet without gap or overlap, so together
        ' they produce V1 to V170 just as one loop would. A further range must start at 171.
        For i As Integer = 43 To 128 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 129 To 170 Step 1
            strSqlQuery += " ,[V" & i & "] FLOAT DEFAULT 0 "
        Next
        For i As Integer = 1 To 50 Step 1
            ' T1 to T50 are Varchar(80) here, wider than the Varchar(50) T columns of Tran1.
            strSqlQuery += " ,[T" & i & "] Varchar(80) DEFAULT '' "
        Next
        strSqlQuery += ",[MatIssRecType] float DEFAULT 0,[Type] float DEFAULT 0,[RecType] float DEFAULT 0,[AdjRecType] float DEFAULT 0,[JCrdVchcode] float DEFAULT 0,[JCrdStatus] float DEFAULT 0 , [TrackID] varchar(60) DEFAULT '' " & _
            ",[NepaliDate] varchar(50) DEFAULT '',[NepaliFY] varchar(50) DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "create index [vchcode] on tran2 ([vchcode])"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index [Mastercode1] on tran2 ([Mastercode1])"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index [Mastercode2] on tran2 ([Mastercode2])"
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "create index [VchType] on tran2 ([VchType])"
        ExecuteOnConnection(strSqlQuery, 1)
        strSqlQuery = "create index [TranType] on tran2 ([TranType])"
        ExecuteOnConnection(strSqlQuery, 1)
        ' V65 exists because the 43–128 loop generated it; the index would fail if that range no
        ' longer covered 65.
        strSqlQuery = "create index [V65] on tran2 ([V65]) "
        ExecuteOnConnection(strSqlQuery, 1)
        ' The index is named [date] but covers the dated column. The name differs from the column
        ' here, unlike the other indexes.
        strSqlQuery = "create index [date] on tran2 ([dated])"
        ExecuteOnConnection(strSqlQuery, 1)

        ' [Filter-Size] contains a hyphen and [User] is a reserved word, so both must stay
        ' bracketed in queries. V1 to V60 are varchar(255) text here, not float as in most tables.
        strSqlQuery = "CREATE TABLE ReportConfig ([ReportCode] varchar(255) DEFAULT '' ,[Filter-Size] varchar(255) DEFAULT '' "
        For i As Integer = 1 To 60 Step 1
            strSqlQuery += " ,[V" & i & "] varchar(255) DEFAULT '' "
        Next
        For i As Integer = 1 To 60 Step 1
            strSqlQuery += " ,[B" & i & "] float DEFAULT 0 "
        Next
        ' M1 and M2 are ntext DEFAULT ''; SuperUser is float, not Bit.
        strSqlQuery += " ,[M1] ntext DEFAULT '',[User] varchar(255) DEFAULT '',[SuperUser] float DEFAULT 0,[M2] ntext DEFAULT '') "
        ExecuteOnConnection(strSqlQuery, 1)

        ' GST2ASummary and GST2BSummary, created next, have identical layouts. POS is float in
        ' both, but varchar(255) in GST3BSummary, GSTR1Summary and GstIMSSummary.
        strSqlQuery = "CREATE TABLE GST2ASummary ([RecType] float DEFAULT 0,[TranType] float DEFAULT 0,[Month] float DEFAULT 0,[Year] varchar(255) DEFAULT '' "
        strSqlQuery += ",[SrNo] float DEFAULT 0,[GSTIN] varchar(255) DEFAULT '',[CompGSTIN] varchar(255) DEFAULT '',[Dated] DateTime,[VchNo] varchar(25) DEFAULT '' "
        strSqlQuery += ",[OrgDated] DateTime,[OrgVchNo] varchar(25) DEFAULT '',[InvType] varchar(255) DEFAULT '',[UpdBy] varchar(255) DEFAULT '',[CheckSum] varchar(255) DEFAULT '' "
        strSqlQuery += ",[TotalAmt] float DEFAULT 0,[TaxableAmt] float DEFAULT 0,[TaxRate] float DEFAULT 0,[CGST] float DEFAULT 0,[SGST] float DEFAULT 0,[IGST] float DEFAULT 0,[Cess] float DEFAULT 0"
        strSqlQuery += ",[ITCCGST] float DEFAULT 0,[ITCSGST] float DEFAULT 0,[ITCIGST] float DEFAULT 0,[ITCCess] float DEFAULT 0,[ITCElg] varchar(25) DEFAULT '',[I1] float DEFAULT 0,[I2] float DEFAULT 0,[POS] float DEFAULT 0"
        strSqlQuery += ",[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0,[CFS] Bit DEFAULT 0"
        strSqlQuery += ",[CM1] float DEFAULT 0,[CM2] float DEFAULT 0,[CM3] float DEFAULT 0,[CM4] float DEFAULT 0,[CM5] float DEFAULT 0"
        strSqlQuery += ",[Dated1] DateTime,[Dated2] DateTime,[C1] varchar(255) DEFAULT '',[C2] varchar(255) DEFAULT '',[Reason] varchar(255) DEFAULT '',[Type] varchar(25) DEFAULT '',[NoteNo] varchar(255) DEFAULT '' "
        strSqlQuery += ",[NoteDated] DateTime,[DiffPer] float DEFAULT 0,[ITCAvl] Bit DEFAULT 0,[TradeName] varchar(255) DEFAULT '',[SupplierFilDate] DateTime,[SupplierPrd] varchar(25) DEFAULT '',[M1] ntext DEFAULT ''"
        strSqlQuery += ") "
        ExecuteOnConnection(strSqlQuery, 1)

        strSqlQuery = "CREATE TABLE GST2BSummary ([RecType] float DEFAULT 0,[TranType] float DEFAULT 0,[Month] float DEFAULT 0,[Year] varchar(255) DEFAULT '' "
        strSqlQuery += ",[SrNo] float DEFAULT 0,[GSTIN] varchar(255) DEFAULT '',[CompGSTIN] varchar(255) DEFAULT '',[Dated] DateTime,[VchNo] varchar(25) DEFAULT '' "
        strSqlQuery += ",[OrgDated] DateTime,[OrgVchNo] varchar(25) DEFAULT '',[InvType] varchar(255) DEFAULT '',[UpdBy] varchar(255) DEFAULT '',[CheckSum] varchar(255) DEFAULT '' "
        strSqlQuery += ",[TotalAmt] float DEFAULT 0,[TaxableAmt] float DEFAULT 0,[TaxRate] float DEFAULT 0,[CGST] float DEFAULT 0,[SGST] float DEFAULT 0,[IGST] float DEFAULT 0,[Cess] float DEFAULT 0"
        strSqlQuery += ",[ITCCGST] float DEFAULT 0,[ITCSGST] float DEFAULT 0,[ITCIGST] float DEFAULT 0,[ITCCess] float DEFAULT 0,[ITCElg] varchar(25) DEFAULT '',[I1] float DEFAULT 0,[I2] float DEFAULT 0,[POS] float DEFAULT 0"
        strSqlQuery += ",[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0,[CFS] Bit DEFAULT 0"
        strSqlQuery += ",[CM1] float DEFAULT 0,[CM2] float DEFAULT 0,[CM3] float DEFAULT 0,[CM4] float DEFAULT 0,[CM5] float DEFAULT 0"
        strSqlQuery += ",[Dated1] DateTime,[Dated2] DateTime,[C1] varchar(255) DEFAULT '',[C2] varchar(255) DEFAULT '',[Reason] varchar(255) DEFAULT '',[Type] varchar(25) DEFAULT '',[NoteNo] varchar(255) DEFAULT '' "
        strSqlQuery += ",[NoteDated] DateTime,[DiffPer] float DEFAULT 0,[ITCAvl] Bit DEFAULT 0,[TradeName] varchar(255) DEFAULT '',[SupplierFilDate] DateTime,[SupplierPrd] varchar(25) DEFAULT '',[M1] ntext DEFAULT ''"
        strSqlQuery += ") "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Has no SrNo, VchNo or dates beyond Dated1. Fee, Inter and Intera are float, and POS is
        ' varchar(255).
        strSqlQuery = "CREATE TABLE GST3BSummary ([RecType] float DEFAULT 0,[TranType] float DEFAULT 0,[Month] float DEFAULT 0,[Year] varchar(255) DEFAULT '' "
        strSqlQuery += ",[GSTIN] varchar(255) DEFAULT '',[Type] varchar(25) DEFAULT ''"
        strSqlQuery += ",[TaxableAmt] float DEFAULT 0,[TaxRate] float DEFAULT 0,[CGST] float DEFAULT 0,[SGST] float DEFAULT 0,[IGST] float DEFAULT 0,[Cess] float DEFAULT 0"
        strSqlQuery += ",[Fee] float DEFAULT 0,[Inter] float DEFAULT 0,[Intera] float DEFAULT 0,[I1] float DEFAULT 0,[I2] float DEFAULT 0,[POS] varchar(255) DEFAULT ''"
        strSqlQuery += ",[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0"
        strSqlQuery += ",[ldgID] float DEFAULT 0,[CM1] float DEFAULT 0,[CM2] float DEFAULT 0,[CM3] float DEFAULT 0,[CM4] float DEFAULT 0,[CM5] float DEFAULT 0"
        strSqlQuery += ",[C1] varchar(255) DEFAULT '',[C2] varchar(255) DEFAULT ''"
        strSqlQuery += ",[Dated1] DateTime,[M1] ntext DEFAULT ''"
        strSqlQuery += ") "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Uses CrDated and CrVchNo where the 2A/2B tables use OrgDated and OrgVchNo. Desc is a
        ' reserved word, so [Desc] must stay bracketed.
        strSqlQuery = "CREATE TABLE GSTR1Summary ([RecType] float DEFAULT 0,[TranType] float DEFAULT 0,[Month] float DEFAULT 0,[Year] varchar(255) DEFAULT '' "
        strSqlQuery += ",[SrNo] float DEFAULT 0,[GSTIN] varchar(255) DEFAULT '',[CompGSTIN] varchar(255) DEFAULT '',[Dated] DateTime,[VchNo] varchar(25) DEFAULT '' "
        strSqlQuery += ",[CrDated] DateTime,[CrVchNo] varchar(25) DEFAULT '',[InvType] varchar(255) DEFAULT '',[UpdBy] varchar(255) DEFAULT '',[CheckSum] varchar(255) DEFAULT '' "
        strSqlQuery += ",[TotalAmt] float DEFAULT 0,[TaxableAmt] float DEFAULT 0,[TaxRate] float DEFAULT 0,[CGST] float DEFAULT 0,[SGST] float DEFAULT 0,[IGST] float DEFAULT 0,[Cess] float DEFAULT 0"
        strSqlQuery += ",[POS] varchar(255) DEFAULT '',[CFS] Bit DEFAULT 0,[CName] varchar(255) DEFAULT '',[Flag] varchar(255) DEFAULT '',[RChrg] Bit DEFAULT 0,[CFlag] Bit DEFAULT 0,[UQC] varchar(255) DEFAULT ''"
        strSqlQuery += ",[Qty] float DEFAULT 0,[HSNSAC] varchar(255) DEFAULT '',[Desc] varchar(255) DEFAULT '',[PGST] Bit DEFAULT 0,[SupplyType] varchar(255) DEFAULT '',[Type] varchar(255) DEFAULT '',[Cancel] float DEFAULT 0"
        strSqlQuery += ",[Num] float DEFAULT 0,[TotalNum] float DEFAULT 0,[DocFrom] varchar(255) DEFAULT '',[DocTo] varchar(255) DEFAULT '',[NetIssue] float DEFAULT 0,[DocNum] float DEFAULT 0,[FillDate] DateTime,[FillType] varchar(255) DEFAULT ''"
        strSqlQuery += ",[I1] float DEFAULT 0,[I2] float DEFAULT 0"
        strSqlQuery += ",[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0"
        strSqlQuery += ",[CM1] float DEFAULT 0,[CM2] float DEFAULT 0,[CM3] float DEFAULT 0,[CM4] float DEFAULT 0,[CM5] float DEFAULT 0"
        strSqlQuery += ",[Dated1] DateTime,[Dated2] DateTime,[C1] varchar(255) DEFAULT '',[C2] varchar(255) DEFAULT '',[M1] ntext DEFAULT ''"
        strSqlQuery += ") "
        ExecuteOnConnection(strSqlQuery, 1)

        ' Action, IsPending and Period are text columns; [Desc] again needs brackets in queries.
        strSqlQuery = "CREATE TABLE GstIMSSummary ([RecType] float DEFAULT 0,[TranType] float DEFAULT 0,[Month] float DEFAULT 0,[Year] varchar(255) DEFAULT '' "
        strSqlQuery += ",[SrNo] float DEFAULT 0,[GSTIN] varchar(255) DEFAULT '',[CompGSTIN] varchar(255) DEFAULT '',[Dated] DateTime,[VchNo] varchar(25) DEFAULT '' "
        strSqlQuery += ",[InvType] varchar(255) DEFAULT '',[SrcForm] varchar(255) DEFAULT '',[SrcStatus] varchar(255) DEFAULT '',[CheckSum] varchar(255) DEFAULT '' "
        strSqlQuery += ",[TotalAmt] float DEFAULT 0,[TaxableAmt] float DEFAULT 0,[TaxRate] float DEFAULT 0,[CGST] float DEFAULT 0,[SGST] float DEFAULT 0,[IGST] float DEFAULT 0,[Cess] float DEFAULT 0"
        strSqlQuery += ",[POS] varchar(255) DEFAULT '',[Action] varchar(255) DEFAULT '',[IsPending] varchar(255) DEFAULT '',[Period] varchar(20) DEFAULT '' ,[Type] varchar(255) DEFAULT '' ,[Desc] varchar(255) DEFAULT '' "
        strSqlQuery += ",[B1] Bit DEFAULT 0,[B2] Bit DEFAULT 0,[B3] Bit DEFAULT 0,[B4] Bit DEFAULT 0,[B5] Bit DEFAULT 0"
        strSqlQuery += ",[CM1] float DEFAULT 0,[CM2] float DEFAULT 0,[CM3] float DEFAULT 0,[CM4] float DEFAULT 0,[CM5] float DEFAULT 0"
        strSqlQuery += ",[Dated1] DateTime,[Dated2] DateTime,[C1] varchar(255) DEFAULT '',[C2] varchar(255) DEFAULT '',[C3] varchar(255) DEFAULT '',[C4] varchar(255) DEFAULT '',[M1] ntext DEFAULT ''"
        strSqlQuery += ") "
        ExecuteOnConnection(strSqlQuery, 1)

        ' No column has a DEFAULT, so every omitted value is NULL.
        strSqlQuery = "CREATE TABLE VchSchemeInfo ([SrNo] float ,[vchcode] float ,[ItemCode] Float,[SchemeApplied] Float,[MainQty] Float,[AltQty] Float,[SubQty] Float,[MainUnit] Float,[AltUnit] Float,[SubUnit] Float ,[ListPrice] Float , [V1] Float , [V2] Float , [V3] Float , [V4] Float , [V5] Float , [V6] Float , [V7] Float, [V8] Float , [V9] Float, [V10] Float)"
        ExecuteOnConnection(strSqlQuery, 1)

        ' Another direct Connection2.Execute; IdleTime and DownTime are varchar(20) text, not
        ' numbers.
        DatabaseHandles.Connection2.Execute("CREATE TABLE VchMachineDetails ([Vchcode] float ,[Dated] DateTime, [VchNo] varchar(20) DEFAULT '', [SrNo] float , MachineCode Float , OperatorCode Float , ReasonCode Float , ReasonYN Float,[StartDate] DateTime,[EndDate] DateTime,[StartTime] varchar(20) DEFAULT '',[EndTime] varchar(20) DEFAULT '',[IdleTime] varchar(20) DEFAULT '',[DownTime] varchar(20) DEFAULT '',[Remarks] varchar(100))")

        DatabaseHandles.Connection2.Execute("CREATE TABLE CameraDetails ( [CameraName] varchar(100) DEFAULT '', [CameraSize] varchar(100) DEFAULT '')")

        ' A failure in any statement of this block skips the rest of the block. For example, if
        ' TB_AccountLedger already exists, its indexes are not created. The empty Catch hides the
        ' failure and control moves on to the next Try block.
        Try
            ' NepaliDate is Varchar(12) here, matching the Nepalidate table rather than the
            ' varchar(50) used elsewhere. No column has a DEFAULT.
            strSqlQuery = "Create Table TB_StockLedger ([Date] datetime,[NepaliDate] Varchar(12),[MonthID] Float,[MasterType] Float,[MasterCode1] Float,[MasterCode2] Float,[ParentCode] Float,[InQty] Float,[InQtyAlt] Float,[InQtySub] Float,[InAmt] Float,[OutQty] Float,[OutQtyAlt] Float,[OutQtySub] Float,[OutAmt] Float,[BalQty] Float,[BalQtyAlt] Float,[BalQtySub] Float,[BalAmt] Float,[Price] Float  ) "
            ExecuteOnConnection(strSqlQuery, 1)

            strSqlQuery = "Create Table TB_AccountLedger ([Date] datetime,[NepaliDate] Varchar(12),[MonthID] Float,[MasterType] Float,[MasterCode1] Float,[MasterCode2] Float,[ParentCode] Float,[InAmt] Float ,[InAmt2] Float,  [OutAmt] Float,[OutAmt2] Float,[BalAmt] Float,[BalAmt2] Float,PrimaryGrp Float,SubLedType Float,SubLedAcc Float ) "
            ExecuteOnConnection(strSqlQuery, 1)

            ' The same index names, MasterCode1, Date and MasterType, are used on both ledger
            ' tables; that is allowed because each name only needs to be unique within its own
            ' table.
            strSqlQuery = "create index [MasterCode1] on TB_StockLedger ([MasterCode1]) "
            ExecuteOnConnection(strSqlQuery, 1)

            strSqlQuery = "create index [Date] on TB_StockLedger ([Date]) "
            ExecuteOnConnection(strSqlQuery, 1)

            strSqlQuery = "create index [MasterType] on TB_StockLedger ([MasterType]) "
            ExecuteOnConnection(strSqlQuery, 1)

            strSqlQuery = "create index [MasterCode1] on TB_AccountLedger ([MasterCode1]) "
            ExecuteOnConnection(strSqlQuery, 1)

            strSqlQuery = "create index [Date] on TB_AccountLedger ([Date]) "
            ExecuteOnConnection(strSqlQuery, 1)

            strSqlQuery = "create index [MasterType] on TB_AccountLedger ([MasterType]) "
            ExecuteOnConnection(strSqlQuery, 1)

            strSqlQuery = "create index [PrimaryGrp] on TB_AccountLedger ([PrimaryGrp])  "
            ExecuteOnConnection(strSqlQuery, 1)


        Catch ex As Exception

        End Try

        ' In its own Try block, so a failure creating this unique index does not stop the
        ' ItemParameterDetails index that follows.
        Try
            strSqlQuery = "create unique index MasterCode on PreDefineParameter (MasterCode)"
            ExecuteOnConnection(strSqlQuery, 1)

        Catch ex As Exception

        End Try

        Try
            ' The composite key allows rows such as (5, 1, 1, 10) and (5, 1, 2, 10), which differ
            ' in Srno. A second (5, 1, 1, 10) is rejected. If existing rows already contain such a
            ' duplicate, creating the index fails and the empty Catch leaves the table without it.
            strSqlQuery = "CREATE UNIQUE INDEX [ItemParameter] ON [ItemParameterDetails] (	[Vchcode] ASC,[ItemSrno] ASC,[Srno] Asc,[ItemCode] ASC)"
            ExecuteOnConnection(strSqlQuery, 1)
        Catch ex As Exception

        End Try


    End Sub
End Class
