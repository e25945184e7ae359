Imports GALRAZO
''' <summary>
''' The program's start:  TallyToDollar.exe TallyXmlFile CompanyCode Job
''' opens the company CompanyCode (a COMPnnnn folder under the data folder named in the registry
''' value HKEY_CURRENT_USER\DollarERP\SetDataDir) through GALRAZO, sets what the screens read, and
''' runs one job: Masters (import the masters of the Tally export), Vouchers (the import screen),
''' TaxCat (tax category for each GST rate) or SalePurcType (default sale/purchase types).
''' The settings the screens save and the import's summary live in TallyToDollar.dds in the data
''' folder, made on first use.
''' </summary>
Module StartModule
    ' The tag path under which a Tally export holds its masters, each kind under its own tag.
    Const TallyMasterPath As String = "ENVELOPE|BODY|IMPORTDATA|REQUESTDATA|TALLYMESSAGE|"

    Public Sub Main(ByVal Args() As String)
        Application.EnableVisualStyles()
        If Args.Length < 3 Then
            MsgBox("Usage : TallyToDollar TallyXmlFile CompanyCode Masters|Vouchers|TaxCat|SalePurcType", MsgBoxStyle.Information, "Tally To Dollar")
            Exit Sub
        End If
        If OpenDollarCompany(Args(1)) = False Then Exit Sub
        Select Case UCase(Args(2))
            Case "MASTERS"
                ImportMasters(Args(0))
            Case "VOUCHERS"
                FrmImportVouchers.TallyXMlFile = Args(0)
                Application.Run(FrmImportVouchers)
            Case "TAXCAT"
                Application.Run(FrmConfigTaxCat)
            Case "SALEPURCTYPE"
                Application.Run(FrmSTPT)
        End Select
        Call New MasterConfig().DeActivateAddOn()
    End Sub

    ''' <summary>
    ''' Opens the company's year file (DollarConn), company file (DollarDBConn) and the program's
    ''' own file (MyAtConn), activates the company in GALRAZO and reads its name, first date and
    ''' tax kind. Says why and returns False when the company cannot be opened.
    ''' </summary>
    Public Function OpenDollarCompany(ByVal CompanyCode As String) As Boolean
        Dim DataDir As String = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\DollarERP\", "SetDataDir", Nothing)
        Dim CompFolder As String = DataDir & "\" & CompanyCode
        Dim YearFiles() As String = {}
        If System.IO.Directory.Exists(CompFolder) Then YearFiles = System.IO.Directory.GetFiles(CompFolder, "db????.dds")
        If YearFiles.Length = 0 Then
            MsgBox("Company " & CompanyCode & " Not Found In " & DataDir, MsgBoxStyle.Critical, "Can't Open Dollar Company")
            Return False
        End If
        Array.Sort(YearFiles)

        g_Provider = DB_JET
        Dollar_Comp_Dets.DbType = DB_JET
        DollarCompanyCode = CompanyCode
        DollarUserName = "Admin"
        DollarConn_ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & YearFiles(YearFiles.Length - 1)
        DollarDBConn_ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & CompFolder & "\db.dds"
        Dollar_Comp_Dets.MainConnectionString = DollarDBConn_ConnectionString
        Dollar_Comp_Dets.DbConnectionString = DollarConn_ConnectionString

        Dim InValMSG As String = New MasterConfig().ActivateAddOn(DollarConn_ConnectionString, DollarDBConn_ConnectionString, "Acc_Model")
        If InValMSG <> "Sucess" Then
            MsgBox(InValMSG, MsgBoxStyle.Critical, "Can't Open Dollar Company")
            Return False
        End If
        Dim CompInfo As CompanyInfo.udtCompanyInfo = New CompanyInfo().LoadCompanyInfo("")
        DollarCompanyName = CompInfo.Name
        DollarCompanyStartDate = CompInfo.FYBegin
        DollarCountryName = CompInfo.Country
        DollarGSTVat = IIf(CompInfo.EnableGST, "GST", "VAT")
        Dollar_Comp_Dets.LoginCompanyCode = DollarCompanyCode
        Dollar_Comp_Dets.LoginCompanyName = DollarCompanyName
        Dollar_Comp_Dets.FinYrStartDate = DollarCompanyStartDate

        DollarConn = New ADODB.Connection
        DollarConn.Open(DollarConn_ConnectionString)
        DollarDBConn = New ADODB.Connection
        DollarDBConn.Open(DollarDBConn_ConnectionString)
        OpenMyAtConn(DataDir & "\TallyToDollar.dds")

        FormID = Format(Now, "yyyyMMddHHmmss")
        ErrorLogFileName = My.Application.Info.DirectoryPath & "\ErrorLog.txt"
        My.Computer.FileSystem.CreateDirectory(My.Application.Info.DirectoryPath & "\Temp. File")
        Return True
    End Function

    ''' <summary>Opens the program's own file, first making it and its tables when missing.</summary>
    Private Sub OpenMyAtConn(ByVal FilePath As String)
        Dim IsNew As Boolean = Not System.IO.File.Exists(FilePath)
        MyAtConn_ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FilePath
        If IsNew Then
            Dim Catalog As New ADOX.Catalog
            Catalog.Create(MyAtConn_ConnectionString)
            Catalog.ActiveConnection.Close()
        End If
        MyAtConn = New ADODB.Connection
        MyAtConn.Open(MyAtConn_ConnectionString)
        If IsNew Then
            MyAtConn.Execute("CREATE TABLE DollarTbSeriesMast ([SeriesName] varchar(50) DEFAULT '',[SeriesParent] varchar(50) DEFAULT '')")
            MyAtConn.Execute("CREATE TABLE DollarTBConfig ([RecType] float DEFAULT 0,[CompCode] varchar(50) DEFAULT '',[CompName] varchar(50) DEFAULT '',[SrNo] float DEFAULT 0,[C1] varchar(50) DEFAULT '',[C2] varchar(50) DEFAULT '',[C3] varchar(50) DEFAULT '',[C4] varchar(50) DEFAULT '',[C5] varchar(50) DEFAULT '')")
            MyAtConn.Execute("CREATE TABLE DollarTBSummary ([FormID] varchar(50) DEFAULT '',[RecType] float DEFAULT 0,[C1] varchar(50) DEFAULT '',[C2] varchar(100) DEFAULT '',[C3] varchar(50) DEFAULT '',[CStatus] Text DEFAULT '')")
            MyAtConn.Execute("CREATE TABLE DollarTAXSummary ([FormID] varchar(50) DEFAULT '',[GSTType] float DEFAULT 0,[GSTRate] float DEFAULT 0,[GSTAmt] float DEFAULT 0,[D1] float DEFAULT 0)")
        End If
    End Sub

    ''' <summary>
    ''' Creates the masters of a Tally export through MasterCreateModule, kind by kind so that
    ''' parents come before what they hold, writes each outcome line to MasterLog.txt beside the
    ''' program and shows them in FrmErrorList. Returns False when the file could not be read.
    ''' </summary>
    Public Function ImportMasters(ByVal TallyXmlFile As String) As Boolean
        Dim Kinds() As Integer = {MasterConfig.eMasterType.Account_Group, MasterConfig.eMasterType.Item_Unit, MasterConfig.eMasterType.Item_Group, MasterConfig.eMasterType.Material_Center, MasterConfig.eMasterType.Account, MasterConfig.eMasterType.Item, MasterConfig.eMasterType.Voucher_Type}
        Dim Tags() As String = {"GROUP", "UNIT", "STOCKGROUP", "GODOWN", "LEDGER", "STOCKITEM", "VOUCHERTYPE"}
        Dim K As Integer, I As Integer
        ReDim UDT_LogArray(0)
        UDT_Row = 0
        FirsTimeVoucherTypeImport = True
        For K = 0 To Kinds.Length - 1
            If Not InitMasterXml(TallyXmlFile, Tags(K), TallyMasterPath & Tags(K)) Then
                MsgBox("Can't Read Tally XML File " & TallyXmlFile, MsgBoxStyle.Critical, "Import Masters")
                Return False
            End If
            ' Each master logs one line, and an item or account may first create its PRIMARY group.
            ReDim Preserve UDT_LogArray(UDT_Row + 2 * TallyMasterCount + 1)
            For I = 0 To TallyMasterCount - 1
                CurrentRunningPosition = I
                InitMasterUdt(Kinds(K), TallyMasterArary(I), False)
            Next
        Next
        Dim LogFile As System.IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\MasterLog.txt", False)
        For I = 0 To UDT_Row - 1
            LogFile.WriteLine(UDT_LogArray(I))
        Next
        LogFile.Close()
        FrmErrorList.P_Type = 1
        FrmErrorList.ShowDialog()
        Return True
    End Function
End Module
