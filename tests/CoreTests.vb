' Builds a company file and a year file from scratch with ADOX for each test, creates only the
' tables the tests touch, and opens them through AppGlobals.Company.ActiveDatase so the GALRAZO
' globals point at them. Tests then go through AppGlobals.QueryExecutor, LoadCompanyInfo and
' UserPermissions, which use the connections ActiveDatase opened. Dispose closes those connections
' and writes back the registry model value that the constructor deletes. CompanyOpenTests instead
' opens a CreateCompDB company through MasterConfig.ActivateAddOn and checks the globals and
' settings that fills. The message box test answers each modal form by clicking a button from the
' form's own Shown event.
Imports GALRAZO
Imports Microsoft.Win32

''' <summary>The GALRAZO core: queries on the company and year files, the company record, a user's
''' rights and the message boxes.</summary>
Public Class CoreTests
    Implements IDisposable

    ''' <summary>
    ''' Field initialisers run before the constructor, so each test gets a new empty folder, and
    ''' these two paths point inside it.
    ''' </summary>
    Private ReadOnly Folder As String = CompanyFile.NewFolder()
    Private ReadOnly CompanyPath As String = IO.Path.Combine(Folder, "db.dds")
    Private ReadOnly YearPath As String = IO.Path.Combine(Folder, "db2024.dds")
    ''' <summary>
    ''' Read before the constructor deletes the value, so Dispose can put it back. Nothing means
    ''' there was no value to restore.
    ''' </summary>
    Private ReadOnly SavedModel As Object = Registry.GetValue("HKEY_CURRENT_USER\DollarERP", "StringModel", Nothing)

    ''' <summary>A company's two files with the tables CreateCompDB gives them (CompanyInfo and
    ''' UserControl on db.dds, GSTUnit on the year file), opened the way the program opens them.
    ''' StringModel is left unset, so ActiveDatase opens no OleDb connection here; CompanyOpenTests
    ''' opens a company under Acc_Model.</summary>
    Public Sub New()
        ' Catalog.Create makes an empty Jet file. Its connection is closed at once so the ADODB
        ' connection opened next can use the file.
        For Each file As String In {CompanyPath, YearPath}
            Dim catalog As New ADOX.Catalog
            catalog.Create(CompanyFile.JetString(file))
            catalog.ActiveConnection.Close()
        Next
        Dim cn As New ADODB.Connection
        cn.Open(CompanyFile.JetString(CompanyPath))
        cn.Execute("CREATE TABLE CompanyInfo ([Name] varchar(50) DEFAULT '',[PrintName] varchar(50) DEFAULT '',[ShortName] Varchar(50) DEFAULT '',[LockUser] varchar(50) DEFAULT '',[Country] Varchar(50) DEFAULT '',[State] Varchar(50) DEFAULT '',[FYBegin] DateTime,[BooksFrom] DateTime ,[CurrSymbol] Varchar(5) DEFAULT '',[CurrString] varchar(15)  DEFAULT '',[CurrSubString] varchar(15)  DEFAULT '',[CurrFont]    varchar(50)  DEFAULT '',[CurrChar] varchar(1) DEFAULT '',[Add1] Varchar(50) DEFAULT '',[Add2] Varchar(50) DEFAULT '',[Add3] Varchar(50) DEFAULT '',[Add4] Varchar(50) DEFAULT '' ,[CIN] Varchar(25) DEFAULT '' ,[PAN] varchar (25) DEFAULT '',[TelNo] varchar(50) DEFAULT '',[Email] Varchar (80) DEFAULT '',[Fax] Varchar(50) DEFAULT '',[EnableGST] bit DEFAULT 0,[EnableCess] Bit DEFAULT 0,[EnableACess] Bit DEFAULT 0,[GSTIN] Varchar(25) DEFAULT '',[GSTType]  Varchar(25) DEFAULT '',[CessCaption] Varchar(50) DEFAULT '',[ACessCaption] Varchar(50) DEFAULT '',[TypeDealer] varchar(25) DEFAULT '' ,[TaxRate1] Float DEFAULT 0 ,[TaxRate2]  Float DEFAULT 0 ,[EnableTDS] Bit DEFAULT 0,[EnableTCS] Bit DEFAULT 0,[EnableTANNo] Bit DEFAULT 0,[EnableTTDSTCS] Bit DEFAULT 0 ,[EnableSHE] Bit DEFAULT 0 ,[PayCategory] Varchar(30) DEFAULT '' ,[CurrFormat] Varchar(50) DEFAULT '' ,[TANNo] Varchar(30) DEFAULT '',[TDSCircle] Varchar(30) DEFAULT '',[UTState] Bit DEFAULT 0,[BackupDate] DateTime,[FyNo] Varchar(30) DEFAULT '',[SrNo] float DEFAULT 0,[DateType] Varchar(30) DEFAULT '',[NepaliFyDate] Varchar(30) DEFAULT '',[NepaliBooksDate] Varchar(30) DEFAULT '' ,[TIN] Varchar(30) DEFAULT '')")
        ' UserControl exists only in db.dds and GSTUnit only in the year file. The tests that pick
        ' a file by DB number, and the error-log test, depend on this split.
        cn.Execute("CREATE TABLE UserControl ([Name] varchar(50) DEFAULT '',[SuperUser] Bit DEFAULT 0,[Password] Varchar(50) DEFAULT '',[C1]  ntext DEFAULT '',[PromptBackup] Bit DEFAULT 0,[EnforceBackup] Bit DEFAULT 0,[MondayBackup] Varchar(250) DEFAULT '',[TuesdayBackup] Varchar(250) DEFAULT '',[WednesdayBackup] Varchar(250) DEFAULT '',[ThrusdayBackup] Varchar(250) DEFAULT '',[FridayBackup] Varchar(250) DEFAULT '',[SaturdayBackup] Varchar(250) DEFAULT '',[SundayBackup] Varchar(250) DEFAULT '',[PersonName] Varchar(250) DEFAULT '',[ImagePath] Text DEFAULT '',[UT] FLOAT DEFAULT 0,[UnderUser] varchar(50) DEFAULT '',[DefaultSalePrice] varchar(50) DEFAULT '',[DefaultPurPrice] varchar(50) DEFAULT '',[B1] Bit DEFAULT 0,[VchSeriesGrp] float DEFAULT 0,[MasterGrp] float DEFAULT 0,[SrNo] float DEFAULT 0,[FYNo] Varchar(30) DEFAULT '',[FYSrNo] float DEFAULT 0,[MultiBranch] float DEFAULT 0 )")
        cn.Close()
        cn.Open(CompanyFile.JetString(YearPath))
        cn.Execute("CREATE TABLE GSTUnit ([Code] float DEFAULT 0,[Name] varchar(50) DEFAULT '' )")
        cn.Close()
        ' With the False argument, DeleteValue does not throw if the value is already absent.
        Registry.CurrentUser.CreateSubKey("DollarERP").DeleteValue("StringModel", False)
        ' Called with the two connection strings and no model argument, so only the ADODB side is
        ' opened.
        Assert.True(AppGlobals.Company.ActiveDatase(CompanyFile.JetString(CompanyPath), CompanyFile.JetString(YearPath)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes what ActiveDatase opened. The company test checks the same thing through the
        ' connection states.
        AppGlobals.Company.DeActiveDatase()
        If SavedModel IsNot Nothing Then Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "StringModel", SavedModel)
    End Sub

    <Fact>
    Public Sub StatementsRunOnTheFileTheirDBNamesAndRowsComeBack()
        ' With no DB argument, the statement runs on the year file, since GSTUnit exists only
        ' there. DB number 1 names the year file and 0 the company file.
        AppGlobals.QueryExecutor.RunSqlQuery("INSERT INTO GSTUnit (Code, Name) VALUES (2, 'Box')")
        AppGlobals.QueryExecutor.RunSqlQuery("INSERT INTO GSTUnit (Code, Name) VALUES (1, 'Pcs')", 1)
        AppGlobals.QueryExecutor.RunSqlQuery("INSERT INTO UserControl (Name, SuperUser) VALUES ('Ravi', False)", 0)

        ' RecordCount gives 2, so the returned recordset supports counting and does not report -1
        ' the way a forward-only ADO cursor does.
        Dim rs As ADODB.Recordset = AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT Code, Name FROM GSTUnit ORDER BY Code", 1)
        Assert.Equal(2, rs.RecordCount)
        Assert.Equal("Pcs", rs.Fields("Name").Value)
        rs.MoveNext()
        Assert.Equal("Box", rs.Fields("Name").Value)
        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT Name FROM UserControl", 0)
        Assert.Equal("Ravi", rs.Fields("Name").Value)

        ' The arguments are the DB number, the error number and error text (both ByRef), and two
        ' flags, passed False here. An UPDATE returns no rows, so the result is overwritten
        ' straight away.
        rs = AppGlobals.QueryExecutor.RunSqlQueryExecute("UPDATE GSTUnit SET Name = 'Carton' WHERE Code = 2", 1, 0, "", False, False)
        rs = AppGlobals.QueryExecutor.RunSqlQueryExecute("SELECT Name FROM GSTUnit WHERE Code = 2", 1, 0, "", False, False)
        Assert.Equal("Carton", rs.Fields(0).Value)
    End Sub

    <Fact>
    Public Sub RunSqlQueryWritesTrueAndFalseAsMinusOneAndZero()
        ' True and False in the SQL text are stored as -1 and 0, so the Float column UT reads back
        ' 0.0 and the Bit column reads True.
        AppGlobals.QueryExecutor.RunSqlQuery("INSERT INTO UserControl (Name, SuperUser, UT) VALUES ('Asha', True, False)", 0)
        Dim rs As ADODB.Recordset = AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT SuperUser, UT FROM UserControl WHERE Name = 'Asha'", 0)
        Assert.True(CBool(rs.Fields("SuperUser").Value))
        Assert.Equal(0.0, CDbl(rs.Fields("UT").Value))
    End Sub

    <Fact>
    Public Sub AFailedStatementIsWrittenToErrorsFYOfTheYearFile()
        Dim ErrNo As Integer
        Dim ErrDesc As String = ""
        ' UserControl exists only in db.dds, so the statement fails on the year file (1). The call
        ' returns Nothing rather than throwing.
        Assert.Null(AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT TOP 1 Name FROM UserControl", 1))
        ' ErrNo and ErrDesc are filled ByRef from the provider's error, whose text names the
        ' missing table.
        Assert.Null(AppGlobals.QueryExecutor.RunSqlQueryExecute("SELECT Name FROM NoSuchTable", 0, ErrNo, ErrDesc, False, False))
        Assert.NotEqual(0, ErrNo)
        Assert.Contains("NoSuchTable", ErrDesc)

        ' Reads the first row logged in ErrorsFY on the year file. It is expected to hold the
        ' statement that failed on that file and the provider's message.
        Dim rs As ADODB.Recordset = AppGlobals.QueryExecutor.RunSqlQueryReturn("SELECT SqlQuery, ErrorDescrption FROM ErrorsFY", 1)
        ' logged as it was sent: the TOP 1 inside the logged text stays as written
        Assert.Equal("SELECT TOP 1 Name FROM UserControl", rs.Fields("SqlQuery").Value)
        Assert.Contains("UserControl", CStr(rs.Fields("ErrorDescrption").Value))
    End Sub

    <Fact>
    Public Sub ACompanyOpensLoadsItsRecordAndCloses()
        ' ADODB state 1 means open. ActiveDatase opens the backup and cache connections and sets
        ' TextValue9 even though the registry model value was deleted.
        Assert.Equal(1, DatabaseHandles.BackupConnection.State)
        Assert.Equal(1, DatabaseHandles.CacheConnection.State)
        Assert.Equal("Acc_Model", DatabaseHandles.TextValue9)
        ' DateType "Nepali Date" is what makes LoadCompanyInfo report NepaliCompany, and SrNo is
        ' loaded as FYSrNo.
        AppGlobals.QueryExecutor.RunSqlQuery("INSERT INTO CompanyInfo (Name, Country, FYBegin, BooksFrom, EnableGST, EnableCess, TaxRate1, DateType, SrNo) VALUES ('Galaxy Traders', 'Nepal', #16-Jul-2024#, #01-Aug-2024#, True, False, 13, 'Nepali Date', 3)", 0)

        ' The empty argument loads the open company's record. Columns left at their defaults come
        ' back as empty strings, as the GSTIN check shows.
        Dim Info As CompanyInfo.udtCompanyInfo = AppGlobals.Company.LoadCompanyInfo("")
        Assert.Equal("Galaxy Traders", Info.Name)
        Assert.Equal("Nepal", Info.Country)
        Assert.Equal(CDate("16-Jul-2024"), Info.FYBegin)
        Assert.Equal(CDate("01-Aug-2024"), Info.BooksFrom_Roman)
        Assert.True(Info.EnableGST)
        Assert.False(Info.EnableCess)
        Assert.Equal(13.0, Info.TaxRate1)
        Assert.True(Info.NepaliCompany)
        Assert.Equal(3, Info.FYSrNo)
        Assert.Equal("", Info.GSTIN)

        ' After DeActiveDatase, both connections report state 0 (closed).
        AppGlobals.Company.DeActiveDatase()
        Assert.Equal(0, DatabaseHandles.BackupConnection.State)
        Assert.Equal(0, DatabaseHandles.CacheConnection.State)
    End Sub

    <Fact>
    Public Sub AUserGetsTheRightsC1NamesAndTheGroupsOfItsRow()
        ' C1 holds a comma-separated list of Group.Right names, and each named right is set True.
        ' A space after a comma still matches, and loading succeeds despite an unknown right and a
        ' bare name with no group. VchSeriesGrp and MultiBranch become TagSeriesGroup and
        ' TagMultiBranch.
        AppGlobals.QueryExecutor.RunSqlQuery("INSERT INTO UserControl (Name, SuperUser, C1, VchSeriesGrp, MultiBranch) VALUES ('Ravi', 0, 'MasterDetails.Account, TransactionDetails.Sale_Quotation_Add,GeneralDetails.EnableTagMultiBranch,MasterDetails.NoSuchRight,Account', 4, 7)", 0)
        AppGlobals.QueryExecutor.RunSqlQuery("INSERT INTO UserControl (Name, SuperUser) VALUES ('Admin', -1)", 0)

        Dim Rights As UserControl.udtUserControl = AppGlobals.UserPermissions.loadUserControlSetting("Ravi")
        Assert.True(Rights.MasterDetails.Account)
        Assert.False(Rights.MasterDetails.Item)
        Assert.True(Rights.TransactionDetails.Sale_Quotation_Add)
        Assert.False(Rights.TransactionDetails.Sale_Quotation_Delete)
        Assert.True(Rights.GeneralDetails.EnableTagMultiBranch)
        Assert.Equal(7L, Rights.GeneralDetails.TagMultiBranch)
        Assert.Equal(4L, Rights.GeneralDetails.TagSeriesGroup)
        Assert.False(Rights.GeneralDetails.SuperUser)

        ' SuperUser -1 sets the flag but grants no listed right, because this row's C1 is empty. A
        ' name with no row loads with every right False.
        Rights = AppGlobals.UserPermissions.loadUserControlSetting("Admin")
        Assert.True(Rights.GeneralDetails.SuperUser)
        Assert.False(Rights.MasterDetails.Account)
        Assert.False(AppGlobals.UserPermissions.loadUserControlSetting("Nobody").MasterDetails.Account)
    End Sub

    <Fact>
    Public Sub TheMessageBoxesShowTheirMessageAndHandBackTheAnswer()
        Dim Shown As String = ""
        Dim Ok As New frmMsgOk
        Ok.TitleLabel.Text = "Data not Found !"
        Ok.MessageLabel.Text = "No Mismatched Vouchers Found."
        ' Records the label as the form shows it, then queues the OK click with BeginInvoke so
        ' that it runs after Shown returns, inside ShowDialog's message loop.
        AddHandler Ok.Shown, Sub()
                                 Shown = Ok.MessageLabel.Text & "|" & Ok.MessageLabel.Visible
                                 Ok.BeginInvoke(New Action(AddressOf Ok.OkButton.PerformClick))
                             End Sub
        ' Index34 starts at a value other than the expected one, so the assertion proves the OK
        ' click wrote 1.
        AppGlobals.Index34 = 0
        Ok.ShowDialog()
        Assert.Equal("No Mismatched Vouchers Found.|True", Shown)
        Assert.Equal(1, AppGlobals.Index34)

        ' An answer of 1 clicks OK and 0 clicks Cancel. Index34 starts at the opposite value, so
        ' each pass checks that the button set it.
        For Each Answer As Integer In {0, 1}
            Dim YesNo As New frmMsgYesNo
            YesNo.MessageLabel.Text = "Delete this voucher?"
            AddHandler YesNo.Shown, Sub()
                                        Shown = YesNo.MessageLabel.Text & "|" & YesNo.MessageLabel.Visible
                                        ' The lambda captures Answer. Visual Basic gives each For
                                        ' Each pass its own copy, so each form clicks the button
                                        ' for its own pass.
                                        YesNo.BeginInvoke(New Action(AddressOf If(Answer = 1, YesNo.OkButton, YesNo.CancelButton).PerformClick))
                                    End Sub
            AppGlobals.Index34 = 1 - Answer
            YesNo.ShowDialog()
            Assert.Equal("Delete this voucher?|True", Shown)
            Assert.Equal(Answer, AppGlobals.Index34)
        Next
    End Sub
End Class

''' <summary>Opening a company made by CreateCompDB the way TallyToDollar opens one (MasterConfig.ActivateAddOn,
''' year file first, under Acc_Model with its OleDb connection) loads its record and settings.</summary>
Public Class CompanyOpenTests
    <Fact>
    Public Sub OpeningACompanyLoadsItsRecordAndSettings()
        Dim DataDir As String = CompanyFile.NewFolder()
        Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "SetDataDir", DataDir)
        ' CreateCompDB and ActivateAddOn read the data folder and the model from the current
        ' user's registry, so both are written before the company is made.
        Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "StringModel", "Acc_Model")
        Dim Creator As New CreateCompDB
        Assert.True(Creator.ACCDatabase("2024"))
        ' Configuration2 is seeded explicitly so that the settings loaded on opening have rows to
        ' read.
        Creator.InsertDefaultMaster_Configuration2()
        ' The three-decimal CurrFormat drives CurrencyDecimalPlace 3 and two-digit grouping above
        ' the thousands. DateType "Nepali Date" makes NepaliCompany True.
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, EnableGST, EnableTDS, DateType) VALUES ('Himal Traders', 'Nepal', 'Bagmati', #16-Jul-2024#, #01-Aug-2024#, 'Rs.', '##,##,##0.000', -1, -1, 'Nepali Date')")
        Dim Folder As String = DataDir & "\" & Creator.CompanyCode
        Dim Config As New MasterConfig

        ' Takes the year file's connection string first and the company file's second. On success
        ' it returns the exact string asserted here.
        Assert.Equal("Sucess", Config.ActivateAddOn(CompanyFile.JetString(Folder & "\db2024.dds"), CompanyFile.JetString(Folder & "\db.dds"), "Acc_Model"))
        Assert.Equal(ConnectionState.Open, DatabaseHandles.cnxx.State)
        ' The year file db2024.dds opens as the year 2024-25.
        Assert.Equal("2024-25", DatabaseHandles.gstrFYEAR)
        Assert.Equal("Himal Traders", AppGlobals.Comp_Name)
        Assert.Equal("Bagmati", AppGlobals.Comp_State)
        Assert.Equal(#8/1/2024#, AppGlobals.Comp_BooksFrom_Roman)
        ' The date type and NepaliCompany are separate globals: here the date type is the AD
        ' constant while NepaliCompany is True.
        Assert.Equal(AppGlobals.CompanyDateTypeAD, AppGlobals.Comp_CompanyDateType)
        Assert.True(AppGlobals.Comp_NepaliCompany)
        Assert.True(AppGlobals.GstInfoSettings.EnableGST)
        Assert.True(AppGlobals.TdsTcsSettings.EnableTDS)
        Assert.False(AppGlobals.TdsTcsSettings.EnableTCS)
        Assert.Equal(2, AppGlobals.InventorySettings.QtyDecimal)
        Assert.Equal(1387L, AppGlobals.AccountSettings.udtAccountSalesManConfigDet.SalesManCaption1)
        Assert.Equal(65, AppGlobals.HardwareSettings.LinesPerPage_Normal)
        Assert.Equal("Rs.", CompanyInfo.CurrencySymbol)
        Assert.Equal(3, CompanyInfo.CurrencyDecimalPlace)
        ' At 3 places, with the format's grouping, 1234567.891 prints as 12,34,567.891.
        Assert.Equal("12,34,567.891", NumberToWords.FormatAmount(1234567.891, CompanyInfo.CurrencyDecimalPlace))

        ' A company keeping British amounts in two decimals, reopened, shows them so.
        DatabaseHandles.CompanyConnection.Execute("UPDATE CompanyInfo SET CurrFormat = '###,###,##0.00', DateType = '', EnableTDS = 0, EnableTCS = -1")
        ' The company must be closed before it is reopened. Afterwards the ADODB company
        ' connection reports state 0 and the OleDb connection is Closed.
        Config.DeActivateAddOn()
        Assert.Equal(0, DatabaseHandles.CompanyConnection.State)
        Assert.Equal(ConnectionState.Closed, DatabaseHandles.cnxx.State)
        Assert.Equal("Sucess", Config.ActivateAddOn(CompanyFile.JetString(Folder & "\db2024.dds"), CompanyFile.JetString(Folder & "\db.dds"), "Acc_Model"))
        Assert.False(AppGlobals.Comp_NepaliCompany)
        Assert.False(AppGlobals.TdsTcsSettings.EnableTDS)
        Assert.True(AppGlobals.TdsTcsSettings.EnableTCS)
        ' The reopened record uses two decimals and three-digit grouping, so 1234567.891 rounds to
        ' 1,234,567.89. The empty DateType also clears NepaliCompany.
        Assert.Equal("1,234,567.89", NumberToWords.FormatAmount(1234567.891, CompanyInfo.CurrencyDecimalPlace))
        Config.DeActivateAddOn()
    End Sub
End Class
