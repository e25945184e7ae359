Imports GALRAZO
Module MasterCreateModule
    ''' <summary>
    ''' Shared MasterConfig instance: every Add* routine that saves calls it, and InitMasterUdt and
    ''' InitMasterGeneralUdt read AfterSaveMasterCode from it once the routine returns.
    ''' </summary>
    Dim C_MC As New MasterConfig
    Public C_EQ As New ExecuteQuery
    Dim InValMSG As String
    ''' <summary>
    ''' Name-to-code lookups through C_MS.MasterName2Code; every call in this module passes 0 as its
    ''' third argument.
    ''' </summary>
    Public C_MS As New MasterService
    Public C_NMS As New NewMasterService
    Public C_Addon As New ExternalVoucherUDT
    ''' <summary>
    ''' Reset to 0 on entry to InitMasterUdt and InitMasterGeneralUdt, then set from
    ''' C_MC.AfterSaveMasterCode; CreateMasterAuto, CreateMasterGeneralAuto and the PRIMARY-group
    ''' fallbacks read it right after those calls.
    ''' </summary>
    Public Last_Master_Created As Long
    ''' <summary>
    ''' When True, most Add* routines write the found code of 5000 or above into the record's
    ''' MasterCode before saving; when False, they use the lookup only to decide whether to skip the
    ''' name.
    ''' </summary>
    Public ModifyExistingMaster As Boolean
    ''' <summary>
    ''' SaveStrInArray writes at index UDT_Row and never resizes, so the caller must dimension this
    ''' array for every log line of a run before any master is added.
    ''' </summary>
    Public UDT_LogArray() As String

    ''' <summary>
    ''' Next free index in UDT_LogArray; SaveStrInArray raises it by one after each write.
    ''' </summary>
    Public UDT_Row As Long
    ''' <summary>
    ''' The only member read in this module is MaintainNonPartyAccBillByBill, in IsDebtorCredtor.
    ''' </summary>
    Public UdtActConfig As New ConfigurationInfo.udtAccountConfiguration
    Public UdtGStConfig As New ConfigurationInfo.udtGSTInfoConfiguration
    Public UdtInvConfig As New ConfigurationInfo.udtInventoryConfiguration

    ''' <summary>
    ''' Status text of the latest SaveLog call, set to "Blank" when the status passed in was empty.
    ''' </summary>
    Public LastMasterStatus As String
    Public CurrentRunningPosition As Long
    Public LastMasterName As String
    ''' <summary>
    ''' InitMasterXml sizes this to 0 To 9999 and fills entries 0 to TallyMasterCount - 1 with the
    ''' matching nodes.
    ''' </summary>
    Public TallyMasterArary() As Chilkat_v9_5_0.ChilkatXml
    Public TallyMasterCount As Long

    ''' <summary>
    ''' Codes of the account groups whose accounts keep bill-by-bill references: those every company
    ''' gives Sundry Debtors and Sundry Creditors, as GALRAZO's reports read them. No Retailer group
    ''' code is named anywhere in GALRAZO, so Retailer matches no group.
    ''' </summary>
    Public Enum CommonMasterCode
        SundryDebtors = 116
        SundryCreditors = 117
        Retailer = -1
    End Enum

    ''' <summary>
    ''' The Master1 types of the general masters InitMasterGeneralUdt saves by name. GALRAZO names no
    ''' type for banks, so Bank stays -1.
    ''' </summary>
    Public Enum MasTerType_General
        Bank = -1
        ''' <summary>
        ''' Reuses MasterConfig's own Transport value, so the Case in InitMasterGeneralUdt and the
        ''' MasterType saved by AddGeneralMaster are the same number.
        ''' </summary>
        Transporter = MasterConfig.eMasterType.Transport
    End Enum

    ''' <summary>
    ''' Turns a source master code into a target code. The code becomes a name through
    ''' BusyMasterCode2Name; if C_MS already knows that name under the type, that code is returned.
    ''' Otherwise the Master1 row is read from BusyConn and built through InitMasterUdt. Example:
    ''' P_MastCode 0 returns 0 with no query, a name already saved as 812 returns 812, and a code
    ''' with no Master1 row returns 0.
    ''' </summary>
    Public Function CreateMasterAuto(ByVal P_MastCode As Long, ByVal P_MasterType As Integer) As Long
        On Error Resume Next
        Dim P_MastName As String
        Dim Match_Code As Long
        If P_MastCode = 0 Then CreateMasterAuto = P_MastCode : Exit Function
        Dim RS As New ADODB.Recordset
        P_MastName = BusyMasterCode2Name(P_MastCode)
        Match_Code = C_MS.MasterName2Code(P_MastName, P_MasterType, 0)
        ' Only a positive code counts as a match; zero or below falls through to creating the
        ' master.
        If Match_Code > 0 Then CreateMasterAuto = Match_Code : Exit Function
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The MasterType filter keeps a code that exists under another type from picking the wrong
        ' row; the client cursor set above makes RecordCount exact for the check that follows.
        RS.Open("Select * From Master1  Where   Code=" & P_MastCode & " and MasterType=" & P_MasterType, BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If RS.RecordCount = 0 Then CreateMasterAuto = 0 : Exit Function
        ' The row's MasterType equals P_MasterType by the query filter; the Recordset goes to
        ' InitMasterUdt as the source object, and Skip_MastOpng is False.
        InitMasterUdt(RS.Fields("MasterType").Value, RS, False)
        ' The code saved by the chain of calls above, published by InitMasterUdt.
        CreateMasterAuto = Last_Master_Created
    End Function
    ''' <summary>
    ''' Same lookup-then-create flow for masters known only by name: an empty name returns 0, a
    ''' positive match returns the existing code, and otherwise InitMasterGeneralUdt saves the
    ''' master and its code is returned.
    ''' </summary>
    Public Function CreateMasterGeneralAuto(ByVal P_MastName As String, ByVal P_MasterType As Integer) As Long
        On Error Resume Next
        Dim Match_Code As Long
        If P_MastName = "" Then CreateMasterGeneralAuto = 0 : Exit Function
        Dim RS As New ADODB.Recordset
        Match_Code = C_MS.MasterName2Code(P_MastName, P_MasterType, 0)
        If Match_Code > 0 Then CreateMasterGeneralAuto = Match_Code : Exit Function
        InitMasterGeneralUdt(P_MastName, P_MasterType)
        CreateMasterGeneralAuto = Last_Master_Created
    End Function
    ''' <summary>
    ''' Calls the Add* routine for P_MasterType with the source object and then publishes
    ''' C_MC.AfterSaveMasterCode in Last_Master_Created. P_MasterType arrives as a String and is
    ''' compared with the eMasterType values; a type with no Case calls no routine. Because the
    ''' handler resumes on error, a failure inside the chosen routine unwinds back here and
    ''' execution carries on after that call.
    ''' </summary>
    Public Sub InitMasterUdt(ByVal P_MasterType As String, ByVal RS As Object, Optional ByVal Skip_MastOpng As Boolean = False)
        On Error Resume Next
        Last_Master_Created = 0
 
        Select Case P_MasterType
            Case MasterConfig.eMasterType.Account_Group
                AddAccountGroup(RS)
            Case MasterConfig.eMasterType.Account
                AddAccountMastrer(RS, Skip_MastOpng)
            Case MasterConfig.eMasterType.Item_Group
                AddItemGroup(RS)
            Case MasterConfig.eMasterType.Item
                AddItemMaster(RS)
            Case MasterConfig.eMasterType.Item_Unit
                AddItemUnit(RS)
            Case MasterConfig.eMasterType.Bill_Sundry
                AddBillSundry(RS)
            Case MasterConfig.eMasterType.Material_Center_Group
                AddMaterialCenterGroup(RS)
            Case MasterConfig.eMasterType.Material_Center
                AddMaterialCenter(RS)
            ' Purchase and sale types share AddSaleType, which picks the save call from the row's
            ' own MasterType.
            Case MasterConfig.eMasterType.Purchase_Type, MasterConfig.eMasterType.Sale_Type
                AddSaleType(RS)
            Case MasterConfig.eMasterType.Item_BOM
                AddBomMaster(RS)
            Case MasterConfig.eMasterType.SalesMan
                AddSalesMan(RS)
            Case MasterConfig.eMasterType.Tax_Category
                AddTaxCategory(RS)
            Case MasterConfig.eMasterType.Voucher_Type
                AddVoucherType(RS)
        End Select

        Last_Master_Created = C_MC.AfterSaveMasterCode
    End Sub

    ''' <summary>
    ''' Dispatch for name-only masters; the third argument to AddGeneralMaster is the category
    ''' written to the log. Bank is -1, so only -1 or the Transport value of P_MasterType reaches a
    ''' routine.
    ''' </summary>
    Public Sub InitMasterGeneralUdt(ByVal P_MastName As String, ByVal P_MasterType As String)
        Dim MasterName As String
        Last_Master_Created = 0
        Select Case P_MasterType
            Case MasTerType_General.Bank
                AddGeneralMaster(P_MastName, P_MasterType, "Bank")
            Case MasTerType_General.Transporter
                AddGeneralMaster(P_MastName, P_MasterType, "Transport")
        End Select
        Last_Master_Created = C_MC.AfterSaveMasterCode
    End Sub
    ''' <summary>
    ''' Builds an account group from an XML group node: the name is the NAME attribute cut to 50
    ''' characters, and the parent is the PARENT child, renamed through a fixed table to the
    ''' target's group names before it is looked up. A parent that does not resolve makes the group
    ''' primary.
    ''' </summary>
    Public Sub AddAccountGroup(ByVal xml As Chilkat_v9_5_0.ChilkatXml)
        On Error Resume Next
        Dim Ack As String
        Dim Parent_GrpCode As Long
        Dim Parent_GrpName As String
        Dim UdtAccGrp As New MasterConfig.udtMasterAccGrp
        ' Existence rule shared by most Add* routines: a found code of 1 to 4999 ends the routine
        ' in either mode. Example: a name found as 120 is never rewritten; found as 6001 with
        ' ModifyExistingMaster True, the save carries MasterCode 6001; with it False, 6001 passes
        ' both checks and the record is saved with MasterCode still 0.
        If ModifyExistingMaster = True Then UdtAccGrp.MasterCode = DollarMasterName2Code(xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Account_Group)
        If UdtAccGrp.MasterCode > 0 And UdtAccGrp.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            Dim MstCode As Long
            MstCode = DollarMasterName2Code(xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Account_Group)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtAccGrp.Name = Left(xml.GetAttrValue("NAME"), 50)
        UdtAccGrp.AliasName = ""
        ' Upper-cased so that it matches the UCase labels below whatever its casing; a parent not
        ' listed goes to the lookup in upper case.
        Parent_GrpName = xml.GetChildContent("PARENT").ToUpper
        Dim swtch As String
        swtch = Parent_GrpName
        ' Maps source parent names that differ from the target's group names; for example "Sales
        ' Accounts" is looked up as "Sale" and "Indirect Expenses" as "Expenses (Indirect/Admn.)".
        Select Case swtch
            Case UCase("Branch / Divisions")
                Parent_GrpName = "Current Assets"
            Case UCase("Deposits (Asset)")
                Parent_GrpName = "Investments"
            Case UCase("Provisions")
                Parent_GrpName = "Current Liabilities"
            Case UCase("Direct Expenses")
                Parent_GrpName = "Expenses (Direct/Mfg.)"
            Case UCase("Direct Incomes")
                Parent_GrpName = "Income (Direct/Opr.)"
            Case UCase("Indirect Expenses")
                Parent_GrpName = "Expenses (Indirect/Admn.)"
            Case UCase("Bank OD A/c")
                Parent_GrpName = "Bank O/D Account"
            Case UCase("Misc. Expenses (ASSET)")
                Parent_GrpName = "Pre-Operative Expenses"
            Case UCase("Purchase Accounts")
                Parent_GrpName = "Purchase"
            Case UCase("Sales Accounts")
                Parent_GrpName = "Sale"
            Case UCase("Suspense A/c")
                Parent_GrpName = "Suspense Account"
        End Select

        Parent_GrpCode = 0
        ' An empty or unknown parent gives 0 here, which makes the group primary with UnderGrp 0.
        Parent_GrpCode = DollarMasterName2Code(Parent_GrpName, MasterConfig.eMasterType.Account_Group)
        If Parent_GrpCode = 0 Then  '---------Primary Account Group
            UdtAccGrp.PrimaryGrp = True
            UdtAccGrp.UnderGrp = 0
        Else
            UdtAccGrp.PrimaryGrp = False
            UdtAccGrp.UnderGrp = Parent_GrpCode
        End If
        Ack = C_MC.SetAccountGrpMaster(UdtAccGrp, DollarUserName)
        SaveLog("Account Group", UdtAccGrp.Name, Ack)
    End Sub
    ''' <summary>
    ''' Saves a name-only master with PrintName equal to the name, an empty alias and the given
    ''' MasterType, using the same 1-to-4999 skip rule. It has no On Error statement of its own.
    ''' </summary>
    Public Sub AddGeneralMaster(ByVal GeneralName As String, ByVal GeneralMasterType As Integer, ByVal MasterName As String)
        Dim UdtGeneral As New MasterConfig.udtMasterGeneral
        Dim Ack As String
        If ModifyExistingMaster = True Then UdtGeneral.MasterCode = DollarMasterName2Code(GeneralName, GeneralMasterType)
        If UdtGeneral.MasterCode > 0 And UdtGeneral.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            Dim MstCode As Long
            MstCode = DollarMasterName2Code(GeneralName, GeneralMasterType)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtGeneral.Name = GeneralName
        UdtGeneral.PrintName = GeneralName
        UdtGeneral.AliasName = ""
        UdtGeneral.MasterType = GeneralMasterType
        Ack = C_MC.SetGeneralMaster(UdtGeneral, DollarUserName)
        SaveLog(MasterName, UdtGeneral.Name, Ack)
    End Sub
    ''' <summary>
    ''' Builds a unit from an XML unit node; the GST return unit is copied from GSTREPUOM, while the
    ''' e-way bill and e-invoice units are left empty.
    ''' </summary>
    Public Sub AddItemUnit(ByVal Xml As Chilkat_v9_5_0.ChilkatXml)
        On Error Resume Next
        Dim UdtGrp As New MasterConfig.udtMasterUnit
        Dim Ack As String
        If ModifyExistingMaster = True Then UdtGrp.MasterCode = DollarMasterName2Code(Xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Item_Unit)
        If UdtGrp.MasterCode > 0 And UdtGrp.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            Dim MstCode As Long
            MstCode = DollarMasterName2Code(Xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Item_Unit)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtGrp.Name = Xml.GetAttrValue("NAME")
        UdtGrp.PrintName = Xml.GetAttrValue("NAME")
        UdtGrp.AliasName = ""
        ' GetChildContent of a missing GSTREPUOM child leaves the GST return unit blank rather
        ' than stopping the save.
        UdtGrp.GSTEReturn = Xml.GetChildContent("GSTREPUOM")
        UdtGrp.EWayBill = ""
        UdtGrp.EInvoice = ""

        Ack = C_MC.SetUnitMaster(UdtGrp, DollarUserName)
        SaveLog("Item Unit", UdtGrp.Name, Ack)
    End Sub
    ''' <summary>
    ''' Builds a bill of material from a Master1 row. The produced item, its unit and the two
    ''' default material centres come from CM1 to CM4 through CreateMasterAuto, so each may be
    ''' created first. The MasterSupport rows with I1=2 fill the raw-material lines and the rows
    ''' with I1=3 fill the by-product lines, each ordered by I2, before one SetBomMaster call. This
    ''' routine has no On Error statement; an error unwinds to the caller's handler.
    ''' </summary>
    Public Sub AddBomMaster(ByVal P_RS As ADODB.Recordset)
        Dim Ack As String
        Dim xc As Integer
        Dim BomOpn As ADODB.Recordset
        Dim Udt_Bom As New MasterConfig.udtMasterBOM
        Dim MstCode As Long
        If ModifyExistingMaster = True Then Udt_Bom.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        If Udt_Bom.MasterCode > 0 And Udt_Bom.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        Udt_Bom.Name = P_RS.Fields("Name").Value
        Udt_Bom.AliasName = P_RS.Fields("Alias").Value
        Udt_Bom.BOMParam1 = ""
        Udt_Bom.BOMParam2 = ""
        Udt_Bom.BOMParam3 = ""
        Udt_Bom.BOMParam4 = ""
        Udt_Bom.BOMParam5 = ""
        ' Each of these calls can create and save the referenced master before the BOM itself is
        ' saved.
        Udt_Bom.ItemProduce = CreateMasterAuto(P_RS.Fields("CM1").Value, MasterConfig.eMasterType.Item)
        Udt_Bom.Unit = CreateMasterAuto(P_RS.Fields("CM2").Value, MasterConfig.eMasterType.Item_Unit)
        Udt_Bom.DefaultMCGenerate = CreateMasterAuto(P_RS.Fields("CM3").Value, MasterConfig.eMasterType.Material_Center)
        ' A material centre that cannot be resolved (CreateMasterAuto returns 0) falls back to
        ' code 201, for both the generating and the consuming centre.
        If Udt_Bom.DefaultMCGenerate = 0 Then Udt_Bom.DefaultMCGenerate = 201
        Udt_Bom.DefaultMCConsume = CreateMasterAuto(P_RS.Fields("CM4").Value, MasterConfig.eMasterType.Material_Center)
        If Udt_Bom.DefaultMCConsume = 0 Then Udt_Bom.DefaultMCConsume = 201
        Udt_Bom.Qty = P_RS.Fields("D1").Value
        Udt_Bom.MarkupStructure = 530
        Udt_Bom.CompoundMarkup = "0+0+0+0+0"
        Udt_Bom.EnableParameter = False
        Udt_Bom.EnableMCGenerate = True
        Udt_Bom.EnableMCConsume = True
        Udt_Bom.ProcessMaster = 1443
        BomOpn = New ADODB.Recordset
        BomOpn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Reads the source's support rows over BusyConn; the client cursor makes RecordCount
        ' usable for the empty check.
        BomOpn.Open("Select   * From  MasterSupport  Where MasterCode=" & P_RS.Fields("Code").Value & " and I1=2  Order By I2", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If BomOpn.RecordCount = 0 Then
        Else
            While BomOpn.EOF = False
                ' ReDim Preserve to xc + 1 keeps one slot past the row being filled; for example,
                ' three rows leave indexes 0 to 3, with index 3 empty.
                ReDim Preserve Udt_Bom.udtMasterBOMRawConsumedDetails(xc + 1)
                ' SrNo is 1-based while the array index is 0-based.
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).SrNo = xc + 1
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Type = 1
                ' Items and units on each line go through CreateMasterAuto, so a line can create
                ' masters of its own.
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).MasterCode = CreateMasterAuto(BomOpn.Fields("CM1").Value, MasterConfig.eMasterType.Item)
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Qty = BomOpn.Fields("D1").Value
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Unit = CreateMasterAuto(BomOpn.Fields("CM2").Value, MasterConfig.eMasterType.Item_Unit)
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).YesNo = False
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).SubBom = 0
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).ParamYesNo = False
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param1 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param2 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param3 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param4 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param5 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).BomType = 0
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param1 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param2 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param3 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param4 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).Param5 = ""
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).WastageQty = 0
                Udt_Bom.udtMasterBOMRawConsumedDetails(xc).WastageUnit = 0
                xc = xc + 1
                BomOpn.MoveNext()
            End While
        End If
        ' The same Recordset object is reused, and ADO refuses to Open a Recordset that is already
        ' open, so it is closed first.
        If BomOpn.State = ADODB.ObjectStateEnum.adStateOpen Then BomOpn.Close()
        BomOpn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        BomOpn.Open("Select   * From  MasterSupport  Where MasterCode=" & P_RS.Fields("Code").Value & " and I1=3  Order By I2", BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If BomOpn.RecordCount = 0 Then
        Else
            ' Reset so that the by-product array starts at index 0, independent of how many
            ' raw-material rows there were.
            xc = 0
            While BomOpn.EOF = False
                ReDim Preserve Udt_Bom.udtMasterBOMByProductDetails(xc + 1)
                Udt_Bom.udtMasterBOMByProductDetails(xc).SrNo = xc + 1
                Udt_Bom.udtMasterBOMByProductDetails(xc).Type = 2
                Udt_Bom.udtMasterBOMByProductDetails(xc).MasterCode = CreateMasterAuto(BomOpn.Fields("CM1").Value, MasterConfig.eMasterType.Item)
                Udt_Bom.udtMasterBOMByProductDetails(xc).Qty = BomOpn.Fields("D1").Value
                Udt_Bom.udtMasterBOMByProductDetails(xc).Unit = CreateMasterAuto(BomOpn.Fields("CM2").Value, MasterConfig.eMasterType.Item_Unit)
                Udt_Bom.udtMasterBOMByProductDetails(xc).YesNo = False
                Udt_Bom.udtMasterBOMByProductDetails(xc).SubBom = 0
                Udt_Bom.udtMasterBOMByProductDetails(xc).ParamYesNo = False
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param1 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param2 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param3 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param4 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param5 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).BomType = 0
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param1 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param2 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param3 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param4 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).Param5 = ""
                Udt_Bom.udtMasterBOMByProductDetails(xc).WastageQty = 0
                Udt_Bom.udtMasterBOMByProductDetails(xc).WastageUnit = 0
                xc = xc + 1
                BomOpn.MoveNext()
            End While
        End If
        ' No bill-sundry lines are imported; this leaves that array with a single empty slot.
        ReDim Preserve Udt_Bom.udtMasterBOMBillSundryDetails(0)

        Ack = C_MC.SetBomMaster(Udt_Bom, DollarUserName)
        SaveLog("Bill of Material", Udt_Bom.Name, Ack)
    End Sub

    ''' <summary>
    ''' Creates an item from an XML stock-item node. The group comes from PARENT, falling back to
    ''' "General" and then to PRIMARY, which is created if missing. Units come from BASEUNITS and
    ''' ADDITIONALUNITS. The tax category is found from the IGST rate of the last GSTDETAILS.LIST
    ''' entry through the DollarTBConfig mapping on MyAtConn. The save happens only when the rate is
    ''' mapped, the category exists and both group and main unit resolve; otherwise the reason is
    ''' logged instead.
    ''' </summary>
    Public Sub AddItemMaster(ByVal XML As Chilkat_v9_5_0.ChilkatXml)
        ' Being True, it makes the lookup below run in both modes.
        Dim DummyItem As Boolean = True
        On Error Resume Next
        Dim i As Integer
        Dim StdGstDetailsXMLObj, StdStateWiseDetailsXMLObj As Chilkat_v9_5_0.ChilkatXml
        Dim Temp_Str, Ack, SQLStr As String
        Dim RS, RsGST, RSTaxCat As ADODB.Recordset
        Dim UdtGrp As New MasterConfig.udtMasterItem
        Dim MstCode As Long
        Dim TxtAnumber, TxtTanumber As String
        Dim MastrCxml As Chilkat_v9_5_0.ChilkatXml
        Dim Str, ScheduleName As String
        Dim TotCount, z As Integer
        RS = New ADODB.Recordset
        RsGST = New ADODB.Recordset


        If ModifyExistingMaster = True Or DummyItem = True Then UdtGrp.MasterCode = DollarMasterName2Code(XML.GetAttrValue("NAME"), MasterConfig.eMasterType.Item)
        If UdtGrp.MasterCode > 0 And UdtGrp.MasterCode < 5000 Then Exit Sub
        ' With ModifyExistingMaster False, any existing item is skipped, whatever its code; with
        ' it True, only codes of 5000 or above reach the save, carrying that code.
        If ModifyExistingMaster = False And UdtGrp.MasterCode > 0 Then Exit Sub
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(XML.GetAttrValue("NAME"), MasterConfig.eMasterType.Item)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtGrp.Name = XML.GetAttrValue("NAME")
        UdtGrp.PrintName = XML.GetAttrValue("NAME")
        UdtGrp.AliasName = ""
        UdtGrp.External = True
        UdtGrp.UnderGrp = DollarMasterName2Code(XML.GetChildContent("PARENT"), MasterConfig.eMasterType.Item_Group)

        ' An unknown or empty PARENT first falls back to the "General" item group.
        If UdtGrp.UnderGrp = 0 Then UdtGrp.UnderGrp = DollarMasterName2Code("General", MasterConfig.eMasterType.Item_Group)
        ' PRIMARY is used only when "General" is missing and PARENT is empty; a non-empty unknown
        ' parent keeps UnderGrp at 0, which later turns the save into an "Item Group Not Found"
        ' log entry.
        If UdtGrp.UnderGrp = 0 Then  '---------Primary Item Group
            Dim SubGrp As String
            SubGrp = ""
            SubGrp = XML.GetChildContent("PARENT")
            If SubGrp.Length = 0 Then  '---------Primary Item Group
                UdtGrp.UnderGrp = DollarMasterName2Code("PRIMARY", MasterConfig.eMasterType.Item_Group)
                If UdtGrp.UnderGrp = 0 Then
                    ' A minimal GROUP node with only a NAME attribute is enough for AddItemGroup,
                    ' which makes PRIMARY a primary group because its empty PARENT resolves to
                    ' nothing.
                    MastrCxml = New Chilkat_v9_5_0.ChilkatXml
                    MastrCxml.Tag = "GROUP"
                    MastrCxml.AddAttribute("NAME", "PRIMARY")
                    InitMasterUdt(MasterConfig.eMasterType.Item_Group, MastrCxml, False)
                    ' Read straight after the nested InitMasterUdt call, which has just
                    ' overwritten Last_Master_Created.
                    UdtGrp.UnderGrp = Last_Master_Created
                End If
            End If
        End If
        UdtGrp.MainUnit = DollarMasterName2Code(XML.GetChildContent("BASEUNITS"), MasterConfig.eMasterType.Item_Unit)
        ' Falls back to the unit named "N.A." when BASEUNITS does not resolve.
        If UdtGrp.MainUnit = 0 Then UdtGrp.MainUnit = DollarMasterName2Code("N.A.", MasterConfig.eMasterType.Item_Unit)
        'SubUnit , AltUnit 
        UdtGrp.AltUnit = DollarMasterName2Code(XML.GetChildContent("ADDITIONALUNITS"), MasterConfig.eMasterType.Item_Unit)
        ' With no usable additional unit, AltUnit and SubUnit both equal the main unit.
        If UdtGrp.AltUnit = 0 Then UdtGrp.AltUnit = UdtGrp.MainUnit
        UdtGrp.SubUnit = UdtGrp.AltUnit
       
        Dim TaxCat As Chilkat_v9_5_0.ChilkatXml
        '------------GST Rate Import-----------------------------
        StdStateWiseDetailsXMLObj = New Chilkat_v9_5_0.ChilkatXml
        StdGstDetailsXMLObj = New Chilkat_v9_5_0.ChilkatXml

        Dim GstRate As String = "0"

        TotCount = XML.NumChildrenHavingTag("GSTDETAILS.LIST")
        ' Uses the last GSTDETAILS.LIST child, so when several entries are present the last one
        ' listed supplies the HSN code and the rates.
        StdGstDetailsXMLObj = XML.GetNthChildWithTag("GSTDETAILS.LIST", TotCount - 1)
        UdtGrp.HSNCodeGST = StdGstDetailsXMLObj.GetChildContent("HSNCODE")

        StdStateWiseDetailsXMLObj = StdGstDetailsXMLObj.GetChildWithTag("STATEWISEDETAILS.LIST")
        ' Looks for the first rate detail whose duty head reads "Integrated Tax" or "IGST" in any
        ' case; its GSTRATE becomes the rate, and when there is none the rate stays "0".
        For i = 1 To StdStateWiseDetailsXMLObj.NumChildrenHavingTag("RATEDETAILS.LIST")
            If StdStateWiseDetailsXMLObj.GetNthChildWithTag("RATEDETAILS.LIST", i - 1).GetChildContent("GSTRATEDUTYHEAD").ToUpper = UCase("Integrated Tax") Or StdStateWiseDetailsXMLObj.GetNthChildWithTag("RATEDETAILS.LIST", i - 1).GetChildContent("GSTRATEDUTYHEAD").ToUpper = UCase("IGST") Then
                GstRate = StdStateWiseDetailsXMLObj.GetNthChildWithTag("RATEDETAILS.LIST", i - 1).GetChildContent("GSTRATE")
                Exit For
            End If
        Next
        ' Val turns the text into a number and the assignment turns it back into text for the SQL
        ' match; for example "18.00" and " 18" both become "18".
        GstRate = Val(GstRate)


        RSTaxCat = New ADODB.Recordset
        RSTaxCat.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Rate-to-category mapping rows are RecType 1 under CompCode and CompName 'Admin'; the
        ' first row's C2 holds the tax-category name.
        RSTaxCat.Open("Select * From  DollarTBConfig  Where  RecType=1 and C1='" & GstRate & "' and CompCode='Admin' and  CompName ='Admin'", MyAtConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If RSTaxCat.RecordCount = 0 Then
            Ack = "Item Tax Category Not Configured , Please Configure Tax rate " & GstRate
        Else
            ' The mapped name must also exist as a tax category in the target, or the item is not
            ' saved.
            UdtGrp.TaxCategory = DollarMasterName2Code(RSTaxCat.Fields("C2").Value, MasterConfig.eMasterType.Tax_Category)
            If UdtGrp.TaxCategory = 0 Then
                Ack = "Item Tax Category Not Found  ( Name : " & RSTaxCat.Fields("C2").Value & " ) "
            Else
                ' OPENINGBALANCE feeds both MainOpnStkValue and AltOpnBal; Val reads only the
                ' leading number, so "10 Nos" gives 10 and an empty value gives 0.
                UdtGrp.MainOpnStkValue = Val(XML.GetChildContent("OPENINGBALANCE"))
                ' The export keeps a debit value below zero, as its ledger balances; the stock's value is a debit.
                UdtGrp.MainOpnBal = Val(XML.GetChildContent("OPENINGVALUE")) * -1

                UdtGrp.AltOpnBal = Val(XML.GetChildContent("OPENINGBALANCE"))
                UdtGrp.AltConFact = XML.GetChildContent("CONVERSION")


                TotCount = XML.NumChildrenHavingTag("STANDARDCOSTLIST.LIST")
                ' Each price is the RATE of the last entry in its list, passed through Val, so a
                ' missing list or rate gives 0.
                UdtGrp.MainSalePrice = Val(XML.GetNthChildWithTag("STANDARDCOSTLIST.LIST", TotCount - 1).GetChildContent("RATE"))

                TotCount = XML.NumChildrenHavingTag("STANDARDPRICELIST.LIST")
                UdtGrp.MainPurPrice = Val(XML.GetNthChildWithTag("STANDARDPRICELIST.LIST", TotCount - 1).GetChildContent("RATE"))

                '-----------------------------------------------------------------------
                UdtGrp.MaintainStk = True

                ' Group and unit are checked only after the tax category, so the first failing
                ' check decides which reason is logged.
                If UdtGrp.UnderGrp = 0 Then
                    Ack = "Item Group Not Found"
                Else
                    If UdtGrp.MainUnit = 0 Then
                        Ack = "Item Main Unit Not Found"
                    Else
                        Ack = C_MC.SetItemMaster(UdtGrp, DollarUserName)

                    End If
                End If
            End If

        End If
        ' Reached on every path past the early exits; Ack holds either the save result or the
        ' reason the save was not attempted.
        SaveLog("Item Master", UdtGrp.Name, Ack)

    End Sub
    ''' <summary>
    ''' Creates a bill sundry from a voucher's ledger entry: the name is LEDGERNAME cut to 50
    ''' characters. Type comes from the sign of AMOUNT and RunningVchType. Nature comes from the V25
    ''' value of the account of the same name, read over DollarConn. Both the sale and the purchase
    ''' side post to that account.
    ''' </summary>
    Public Sub AddBillSundry(ByVal XMLItems As Chilkat_v9_5_0.ChilkatXml)
        On Error Resume Next
        Dim PartyAccCode As Long
        Dim Ack, LedName As String
        Dim RSACC As ADODB.Recordset
        Dim UdtAccGrp As New MasterConfig.udtMasterBillSundry
        LedName = Left(XMLItems.GetChildContent("LEDGERNAME"), 50)
        ' With ModifyExistingMaster True nothing ends this routine early, whatever code is found;
        ' only the False branch below skips names found with a code from 1 to 4999.
        If ModifyExistingMaster = True Then UdtAccGrp.MasterCode = DollarMasterName2Code(LedName, 9)
        Dim MstCode As Long
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(LedName, 9)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtAccGrp.Name = LedName
        UdtAccGrp.PrintName = LedName
        UdtAccGrp.AliasName = ""
        ' The account of the same name, looked up as type 2; it is 0 when no such account exists.
        PartyAccCode = DollarMasterName2Code(LedName, 2)
        ' With RunningVchType 9, a positive AMOUNT gives Type 0 and zero or below gives 1; for any
        ' other voucher type the mapping is reversed. Example: AMOUNT "-250" under type 9 gives
        ' Type 1, and under any other type gives 0.
        If RunningVchType = 9 Then  '---------Sales
            If Val(XMLItems.GetChildContent("AMOUNT")) > 0 Then
                UdtAccGrp.Type = 0
            Else
                UdtAccGrp.Type = 1
            End If
        Else
            If Val(XMLItems.GetChildContent("AMOUNT")) > 0 Then
                UdtAccGrp.Type = 1
            Else
                UdtAccGrp.Type = 0
            End If
        End If


        UdtAccGrp.BSPercentAppliedOn = 0
        UdtAccGrp.DefaultValue = 0
        UdtAccGrp.SubTotalHeading = "Total"
        UdtAccGrp.ConsolidateBSAmt = True
        UdtAccGrp.PrvBSNo = 1
        UdtAccGrp.BSCalAccount = 0

        RSACC = New ADODB.Recordset
        Dim Ischange As Integer


        ' Fetches only V25 of the account found above, over DollarConn.
        RSACC.Open("Select V25 From Master1  Where Code=" & PartyAccCode, DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

        ' V25 values 0, 1, 2, 6 and 7 become 53, 52, 51, 54 and 55; any other value leaves
        ' Ischange at 0.
        Select Case RSACC.Fields("V25").Value
            Case 0
                Ischange = 53
            Case 1
                Ischange = 52
            Case 2
                Ischange = 51
            Case 6
                Ischange = 54
            Case 7
                Ischange = 55
        End Select
        ' Nature follows Ischange; for example V25 1 gives Ischange 52 and Nature 4, V25 7 gives
        ' 55 and Nature 8, and an unmapped V25 leaves Ischange 0 and gives Nature 0.
        Select Case Ischange

            Case 0
                UdtAccGrp.Nature = 0
            Case 1
                UdtAccGrp.Nature = 1
            Case 2
                UdtAccGrp.Nature = 2
            Case 3
                UdtAccGrp.Nature = 3
            Case 4, 5, 6, 7
                UdtAccGrp.Nature = 4
            Case 8, 9
                UdtAccGrp.Nature = 5

            Case 10
                UdtAccGrp.Nature = 6
            Case 52
                UdtAccGrp.Nature = 4
            Case 51
                UdtAccGrp.Nature = 5
            Case 53
                UdtAccGrp.Nature = 6
            Case 54
                UdtAccGrp.Nature = 7
            Case 55
                UdtAccGrp.Nature = 8
            Case 56
                UdtAccGrp.Nature = 20
            Case 57
                UdtAccGrp.Nature = 0

            Case 11
                UdtAccGrp.Nature = 9
            Case 12
                UdtAccGrp.Nature = 10
            Case 13
                UdtAccGrp.Nature = 11
            Case 14
                UdtAccGrp.Nature = 12
            Case 21
                UdtAccGrp.Nature = 13
            Case 24
                UdtAccGrp.Nature = 14
            Case 25
                UdtAccGrp.Nature = 15
            Case 22
                UdtAccGrp.Nature = 16
            Case 23
                UdtAccGrp.Nature = 19
            Case 31
                UdtAccGrp.Nature = 18

            Case 15, 17, 18, 19, 20, 26, 27, 28, 29, 30, 32, 34, 35, 36, 37, 38, 39, 40, 41, 42, 43, 44, 45, 46, 47, 48, 49, 50
                UdtAccGrp.Nature = 0
        End Select
        Select Case Ischange
            Case 15, 16, 17, 18, 19
                UdtAccGrp.BSFedAs = 0
            Case 21, 22, 23, 24
                UdtAccGrp.BSFedAs = 1
            Case 25, 26, 27, 32
                UdtAccGrp.BSFedAs = 2
            Case 28, 29, 30, 31
                UdtAccGrp.BSFedAs = 2
            Case 33, 34, 35, 36, 37
                UdtAccGrp.BSFedAs = 3
        End Select

        Select Case Ischange
            Case 13
                UdtAccGrp.BSPercentAppliedOn = 0
            Case 11
                UdtAccGrp.BSPercentAppliedOn = 1
            Case 12
                UdtAccGrp.BSPercentAppliedOn = 2
            Case 14
                UdtAccGrp.BSPercentAppliedOn = 3
            Case 15
                UdtAccGrp.BSPercentAppliedOn = 4
            Case 16
                UdtAccGrp.BSPercentAppliedOn = 5
                UdtAccGrp.BSCalculatedOn = 0
            Case 17
                UdtAccGrp.BSPercentAppliedOn = 5
                UdtAccGrp.BSCalculatedOn = 1
            Case 18
                UdtAccGrp.BSPercentAppliedOn = 6
        End Select


        ' Both sides affect accounting and post to PartyAccCode with no separate party head, and
        ' none of the goods-related switches are set.
        UdtAccGrp.SaleAffectAccounting = True
        UdtAccGrp.SaleSpcAccHere = True
        UdtAccGrp.SaleAdjustInAmt = False
        UdtAccGrp.SaleSpcPartyHere = False
        UdtAccGrp.SaleAdjustPartyAmt = True


        UdtAccGrp.PurAffectAccounting = True
        UdtAccGrp.PurSpcAccHere = True
        UdtAccGrp.PurAdjustInAmt = False
        UdtAccGrp.PurSpcPartyHere = False
        UdtAccGrp.PurAdjustPartyAmt = True
        UdtAccGrp.SaleAccHeadPost = PartyAccCode
        UdtAccGrp.PurAccHeadPost = PartyAccCode
        UdtAccGrp.SalePartyHeadPost = 0
        UdtAccGrp.PurPartyHeadPost = 0
        UdtAccGrp.AffectGoodsInSale = False
        UdtAccGrp.AffectGoodsInPurchase = False
        UdtAccGrp.AffectGoodsInMatIssue = False
        UdtAccGrp.AffectGoodsInMatReceipt = False
        UdtAccGrp.AffectGoodsInStkTransfer = False
        ' The status returned by the save, empty or not, goes to SaveLog, which turns an empty
        ' status into "Blank".
        Ack = C_MC.SetBillSundryMaster(UdtAccGrp, DollarUserName)
        SaveLog("Bill Sundry", UdtAccGrp.Name, Ack)
    End Sub
    ''' <summary>
    ''' Builds a tax category from a Master1 row. Its MasterSupport rows dated up to the cutoff in
    ''' the query give the base rates and basis settings, read from the first such row only, and
    ''' every row dated from the cutoff on becomes one dated rate entry in Info. A row dated exactly
    ''' on the cutoff matches both queries. There is no On Error statement here.
    ''' </summary>
    Public Sub AddTaxCategory(ByVal P_RS As ADODB.Recordset)
        Dim Ack As String
        Dim x As Integer
        Dim RSTax As ADODB.Recordset
        Dim UdtTaxCat As New MasterConfig.udtMasterTaxCategory
        Dim MstCode As Long
        RSTax = New ADODB.Recordset


        ' Runs before the existence check, so the source is queried even when the category is then
        ' skipped.
        RSTax.Open("Select * From MasterSupport Where " & _
                  "  Date<=#01-01-2000#  and  " & _
                  " MasterCode=" & P_RS.Fields("Code").Value, BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

        If ModifyExistingMaster = True Then UdtTaxCat.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        If UdtTaxCat.MasterCode > 0 And UdtTaxCat.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtTaxCat.Name = P_RS.Fields("Name").Value
        UdtTaxCat.TaxCGST = RSTax.Fields("D1").Value
        UdtTaxCat.TaxSGST = RSTax.Fields("D8").Value
        UdtTaxCat.TaxIGST = RSTax.Fields("D2").Value
        UdtTaxCat.Type = P_RS.Fields("I1").Value
        UdtTaxCat.TaxMRPName = "Inclusive"
        UdtTaxCat.TaxOnMRP = RSTax.Fields("B1").Value
        UdtTaxCat.CalTaxOn = RSTax.Fields("D7").Value
        UdtTaxCat.TaxChange = RSTax.Fields("B3").Value
        UdtTaxCat.BasisAmt = RSTax.Fields("D13").Value
        UdtTaxCat.BasisIGST = RSTax.Fields("D11").Value
        UdtTaxCat.BasisCGST = RSTax.Fields("D9").Value
        UdtTaxCat.BasisSGST = RSTax.Fields("D10").Value
        ' I5 equal to 3 gives basis condition 19 and any other value gives 20; likewise I4 equal
        ' to 0 gives applied-on 16 and any other value gives 18.
        If RSTax.Fields("I5").Value = 3 Then
            UdtTaxCat.BasisCondition = 19
        Else
            UdtTaxCat.BasisCondition = 20
        End If
        If RSTax.Fields("I4").Value = 0 Then
            UdtTaxCat.BasisAppOn = 16
        Else
            UdtTaxCat.BasisAppOn = 18
        End If
        If RSTax.State = ADODB.ObjectStateEnum.adStateOpen Then RSTax.Close()
        ' The client cursor makes RecordCount exact, which the ReDim of Info needs before the
        ' loop.
        RSTax.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RSTax.Open("Select * From MasterSupport Where " & _
                       "  Date>=#01-01-2000#  and  " & _
                       " MasterCode=" & P_RS.Fields("Code").Value, BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' Info is sized 0 To RecordCount, one slot past the rows: two dated rows give indexes 0 to
        ' 2 with slot 2 empty, and no rows give one empty slot with EnableGrid left False.
        ReDim UdtTaxCat.Info(0 To RSTax.RecordCount)
        If RSTax.RecordCount > 0 Then UdtTaxCat.EnableGrid = True
        While RSTax.EOF = False
            ' SrNo is 1-based; each row's date becomes the with-effect-from date of its entry,
            ' alongside the IGST, CGST and SGST percentages.
            UdtTaxCat.Info(x).SrNo = x + 1
            UdtTaxCat.Info(x).WEF = RSTax.Fields("Date").Value
            UdtTaxCat.Info(x).IGSTPer = RSTax.Fields("D2").Value
            UdtTaxCat.Info(x).CGSTPer = RSTax.Fields("D1").Value
            UdtTaxCat.Info(x).SGSTPer = RSTax.Fields("D8").Value
            UdtTaxCat.Info(x).PriceBaseTaxBasis = 0
            UdtTaxCat.Info(x).TaxType = 10
            x = x + 1
            RSTax.MoveNext()
        End While
 
        Dim Str As String
        Str = C_MC.SetTaxCategoryMaster(UdtTaxCat, DollarUserName)
        SaveLog("Tax Category", UdtTaxCat.Name, Str)
    End Sub
    ''' <summary>
    ''' Records a voucher type as a row of DollarTbSeriesMast rather than as a master. On the first
    ''' call while FirsTimeVoucherTypeImport is True, the table is emptied and the flag cleared, so
    ''' a caller that wants a fresh table for a later import must set the flag True again. The NAME
    ''' attribute and the PARENT child are then inserted as the series name and parent.
    ''' </summary>
    Public Sub AddVoucherType(ByVal XML As Chilkat_v9_5_0.ChilkatXml)
        On Error Resume Next
        If FirsTimeVoucherTypeImport = True Then
            MyAtConn.Execute("Delete From DollarTbSeriesMast")
            FirsTimeVoucherTypeImport = False
        End If
        Dim CostCenterName, LedParent, RqdGrpCode, MatchedLedParent As String
        CostCenterName = ""
        LedParent = ""
        On Error Resume Next

        CostCenterName = XML.GetAttrValue("NAME")
        LedParent = XML.GetChildContent("PARENT")
        ' Single quotes are doubled to fit the SQL string literal; for example Owner's Sale is
        ' stored through 'Owner''s Sale'.
        CostCenterName = CostCenterName.Replace("'", "''")
        LedParent = LedParent.Replace("'", "''")
        MyAtConn.Execute("Insert Into DollarTbSeriesMast (SeriesName,SeriesParent) Values ('" & CostCenterName & "','" & LedParent & "')")
        SaveLog("Voucher Type", CostCenterName, "Saved")
    End Sub
    ''' <summary>
    ''' Builds a material-centre group from a Master1 row. A ParentGrp of 0 makes it primary;
    ''' otherwise the parent is resolved or created first through CreateMasterAuto, which comes back
    ''' here for that parent, so a chain of missing groups is saved from the top down before this
    ''' one.
    ''' </summary>
    Public Sub AddMaterialCenterGroup(ByVal P_RS As ADODB.Recordset)
        Dim Ack As String
        Dim UdtMCGrp As New MasterConfig.udtMasterMCGrp
        Dim MstCode As Long

        If ModifyExistingMaster = True Then UdtMCGrp.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        If UdtMCGrp.MasterCode > 0 And UdtMCGrp.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtMCGrp.Name = P_RS.Fields("Name").Value
        UdtMCGrp.AliasName = P_RS.Fields("Alias").Value
        If P_RS.Fields("ParentGrp").Value = 0 Then
            UdtMCGrp.PrimaryGrp = True
            UdtMCGrp.UnderGrp = 0
        Else
            UdtMCGrp.PrimaryGrp = False
            UdtMCGrp.UnderGrp = CreateMasterAuto(P_RS.Fields("ParentGrp").Value, MasterConfig.eMasterType.Material_Center_Group)
        End If
        Ack = C_MC.SetMCGrpMaster(UdtMCGrp, DollarUserName)
        SaveLog("MC Group", UdtMCGrp.Name, Ack)
    End Sub
  
    ''' <summary>
    ''' Builds a material centre from an XML node. StockAccount is the account named "Stock", and
    ''' the group falls back from PARENT to "Stores" and then to "General"; when none resolves, the
    ''' save is skipped and the reason is logged.
    ''' </summary>
    Public Sub AddMaterialCenter(ByVal Xml As Chilkat_v9_5_0.ChilkatXml)
        Dim Ack As String
        Dim RS As ADODB.Recordset
        Dim MstCode As Long
        Dim UdtGrp As New MasterConfig.udtMasterMC
        RS = New ADODB.Recordset
        If ModifyExistingMaster = True Then UdtGrp.MasterCode = DollarMasterName2Code(Xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Material_Center)

        If UdtGrp.MasterCode > 0 And UdtGrp.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(Xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Material_Center)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtGrp.Name = Xml.GetAttrValue("NAME")
        UdtGrp.AliasName = ""
        UdtGrp.PrintName = Xml.GetAttrValue("NAME")
        ' The type passed for this lookup is 2, the same literal used for the party account in
        ' AddBillSundry.
        UdtGrp.StockAccount = DollarMasterName2Code("Stock", 2)
        UdtGrp.Group = DollarMasterName2Code(Xml.GetChildContent("PARENT"), MasterConfig.eMasterType.Material_Center_Group)
        If UdtGrp.Group = 0 Then UdtGrp.Group = DollarMasterName2Code("Stores", MasterConfig.eMasterType.Material_Center_Group)
        If UdtGrp.Group = 0 Then UdtGrp.Group = DollarMasterName2Code("General", MasterConfig.eMasterType.Material_Center_Group)
        If UdtGrp.Group = 0 Then
            Ack = "Parent Group Not Found In Tally / 'General' Group Not Found In Dollar"
            SaveLog("Material Centre", UdtGrp.Name, Ack)
        Else
            UdtGrp.ReflectBSheet = True
            Ack = C_MC.SetMCMaster(UdtGrp, DollarUserName)
            SaveLog("Material Centre", UdtGrp.Name, Ack)
        End If

    End Sub
    ''' <summary>
    ''' Builds a salesman from a Master1 row. The three linked accounts come from CM1, CM2 and CM4
    ''' through CreateMasterAuto, so they may be created first. The salesman type is the master
    ''' named "Salesman1" under type 117, and the address fields come from the first
    ''' MasterAddressInfo row on BusyConn when there is one.
    ''' </summary>
    Public Sub AddSalesMan(ByVal P_RS As ADODB.Recordset)
        Dim Ack As String
        Dim RS As ADODB.Recordset
        Dim UdtSalesMan As New MasterConfig.udtMasterSalesMan
        Dim MstCode As Long
        RS = New ADODB.Recordset
        If ModifyExistingMaster = True Then UdtSalesMan.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        If UdtSalesMan.MasterCode > 0 And UdtSalesMan.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtSalesMan.Name = P_RS.Fields("Name").Value
        UdtSalesMan.AliasName = P_RS.Fields("Alias").Value
        UdtSalesMan.PrintName = P_RS.Fields("PrintName").Value
        UdtSalesMan.SalesManCreditAcc = CreateMasterAuto(P_RS.Fields("CM1").Value, MasterConfig.eMasterType.Account)
        UdtSalesMan.SalesManDebitSaleAmt = CreateMasterAuto(P_RS.Fields("CM2").Value, MasterConfig.eMasterType.Account)
        UdtSalesMan.SalesManDebitPurAmt = CreateMasterAuto(P_RS.Fields("CM4").Value, MasterConfig.eMasterType.Account)
        UdtSalesMan.SalesManType = C_MS.MasterName2Code("Salesman1", 117, 0)
        UdtSalesMan.Commision = P_RS.Fields("D1").Value
        ' I1 0 gives mode 0, 1 and 4 both give 1, 2 gives 2 and 3 gives 3; any other value leaves
        ' CommMode at its default.
        If P_RS.Fields("I1").Value = 0 Then
            UdtSalesMan.CommMode = 0
        ElseIf P_RS.Fields("I1").Value = 4 Then
            UdtSalesMan.CommMode = 1
        ElseIf P_RS.Fields("I1").Value = 1 Then
            UdtSalesMan.CommMode = 1
        ElseIf P_RS.Fields("I1").Value = 2 Then
            UdtSalesMan.CommMode = 2
        ElseIf P_RS.Fields("I1").Value = 3 Then
            UdtSalesMan.CommMode = 3
        End If

        UdtSalesMan.SalesManAppliedOn = 0
        UdtSalesMan.CommDetails = P_RS.Fields("B1").Value
        UdtSalesMan.CommFrz = P_RS.Fields("B2").Value
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RS.Open("Select * From MasterAddressInfo  Where MasterCode=" & P_RS.Fields("Code").Value, BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' With no address row, the address, email and phone fields keep the defaults of a new
        ' record.
        If RS.RecordCount > 0 Then
            UdtSalesMan.Add1 = RS.Fields("Address1").Value
            UdtSalesMan.Add2 = RS.Fields("Address2").Value
            UdtSalesMan.Add3 = RS.Fields("Address3").Value
            UdtSalesMan.Add4 = RS.Fields("Address4").Value
            UdtSalesMan.Email = RS.Fields("Email").Value
            UdtSalesMan.MobNo = RS.Fields("Mobile").Value
            UdtSalesMan.Telno = RS.Fields("TelNo").Value
        End If
        Ack = C_MC.SetSaleManMaster(UdtSalesMan, DollarUserName)
        SaveLog("Sales Man", UdtSalesMan.Name, Ack)
    End Sub
    ''' <summary>
    ''' Creates or updates an account from an XML ledger node and, unlike the other Add routines,
    ''' never skips an existing name. With Skip_MastOpng True and a code found (only looked up when
    ''' ModifyExistingMaster is True), the stored record is loaded first and its opening balance and
    ''' bill references are left alone. Otherwise the opening balance comes from OPENINGBALANCE, and
    ''' for groups accepted by IsDebtorCredtor each BILLALLOCATIONS.LIST entry becomes an opening
    ''' bill reference.
    ''' </summary>
    Public Sub AddAccountMastrer(ByVal Xml As Chilkat_v9_5_0.ChilkatXml, Optional ByVal Skip_MastOpng As Boolean = False)
        On Error Resume Next
        Dim PartyState, MastrState As String
        Dim i, M, AddCnt As Integer
        Dim TempState As String
        Dim Str As String
        Dim RSADD As ADODB.Recordset
        Dim RS As ADODB.Recordset
        '--------------
        Dim UdtGrp As New MasterConfig.udtMasterAcc
        Dim TaxCode1, TaxCode2 As Boolean
        Dim AddrsListXMLObj, AddrsListXMLObj_ShipTo As Chilkat_v9_5_0.ChilkatXml
        Dim MastrCxml As Chilkat_v9_5_0.ChilkatXml
        Dim TaxType, GSTDUTYHEAD As String
        '----------
        Dim BillAllocationDateInDateF, BillAllocationName As String
        Dim BillAllocationAmount As Double
        Dim BillAllocationDateInDate As Date
        Dim kk, TotChild As Integer
        Dim BillAllocationsListXMLObj As Chilkat_v9_5_0.ChilkatXml

        RS = New ADODB.Recordset
        RSADD = New ADODB.Recordset
        Dim MstCode As Long
        Dim MstOpnBal As Boolean = False
        If ModifyExistingMaster = True Then UdtGrp.MasterCode = DollarMasterName2Code(Xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Account)
        ' Loading the stored record means any field not set below keeps its saved value; MstOpnBal
        ' then blocks the opening-balance and bill-reference steps.
        If Skip_MastOpng = True And UdtGrp.MasterCode > 0 Then
            UdtGrp = C_MC.LoadAccMaster(UdtGrp.MasterCode, 0, "")
            MstOpnBal = True
        End If
        UdtGrp.Name = Left(Xml.GetAttrValue("NAME"), 50)
        UdtGrp.AliasName = ""
        UdtGrp.PrintName = Left(Xml.GetAttrValue("NAME"), 50)
        UdtGrp.UnderGrp = DollarMasterName2Code(Xml.GetChildContent("PARENT"), MasterConfig.eMasterType.Account_Group)
        ' An unknown non-empty PARENT leaves UnderGrp 0, which turns the save into an "Account
        ' Group Not Found" log entry; only an empty PARENT falls back to PRIMARY, created through
        ' AddAccountGroup when missing.
        If UdtGrp.UnderGrp = 0 Then  '---------Primary Account Group
            Dim SubGrp As String
            SubGrp = ""
            SubGrp = Xml.GetChildContent("PARENT")
            If SubGrp.Length = 0 Then
                UdtGrp.UnderGrp = DollarMasterName2Code("PRIMARY", MasterConfig.eMasterType.Account_Group)
                If UdtGrp.UnderGrp = 0 Then
                    MastrCxml = New Chilkat_v9_5_0.ChilkatXml
                    MastrCxml.Tag = "GROUP"
                    MastrCxml.AddAttribute("NAME", "PRIMARY")
                    InitMasterUdt(MasterConfig.eMasterType.Account_Group, MastrCxml, False)
                    UdtGrp.UnderGrp = Last_Master_Created
                End If
            End If

        End If
        UdtGrp.GSTIN = Xml.GetChildContent("PARTYGSTIN")
        UdtGrp.External = True

        ' An empty PARTYGSTIN gives dealer type 21 and any GSTIN gives 22.
        If UdtGrp.GSTIN.Length = 0 Then
            UdtGrp.TypeDealer = 21
        Else
            UdtGrp.TypeDealer = 22
        End If
        'Mapping PartyTaxType
        UdtGrp.TaxType = 14
        ' TaxType keeps 14 unless TAXTYPE is exactly "GST" and the duty head is recognised:
        ' central gives 1, state 2 and integrated 0, with case-sensitive matching.
        TaxType = Xml.GetChildContent("TAXTYPE")
        If TaxType = "GST" Then
            GSTDUTYHEAD = Xml.GetChildContent("GSTDUTYHEAD")
            If GSTDUTYHEAD = "Central Tax" Or GSTDUTYHEAD = "CGST" Then
                UdtGrp.TaxType = 1
            ElseIf GSTDUTYHEAD = "State Tax" Or GSTDUTYHEAD = "SGST/UTGST" Then
                UdtGrp.TaxType = 2
            ElseIf GSTDUTYHEAD = "Integrated Tax" Or GSTDUTYHEAD = "IGST" Then
                UdtGrp.TaxType = 0
            End If
        End If
        'End Mapping PartyTaxType

        If MstOpnBal = False Then
            ' A positive OPENINGBALANCE is stored as given with flag 2; zero or below is stored
            ' with its sign flipped and flag 1. Example: "-1500" gives OpnBal 1500 with flag 1,
            ' "2000" gives 2000 with flag 2. The previous-year balance copies both.
            UdtGrp.OpnBal = Xml.GetChildContent("OPENINGBALANCE")
            If UdtGrp.OpnBal > 0 Then
                UdtGrp.OpnBalDRCR = 2
            Else
                UdtGrp.OpnBalDRCR = 1
                UdtGrp.OpnBal = UdtGrp.OpnBal * -1
            End If
            UdtGrp.PrvBalDRCR = UdtGrp.OpnBalDRCR
            UdtGrp.PrvBal = UdtGrp.OpnBal
        End If

        AddrsListXMLObj = Xml.GetChildWithTag("ADDRESS.LIST")
        M = AddrsListXMLObj.NumChildren

        ' The four address lines are the first four children of OLDADDRESS.LIST; under Resume Next
        ' a missing child skips only its own assignment.
        UdtGrp.Add1 = Xml.GetChildWithTag("OLDADDRESS.LIST").GetChild(0).content
        UdtGrp.Add2 = Xml.GetChildWithTag("OLDADDRESS.LIST").GetChild(1).content
        UdtGrp.Add3 = Xml.GetChildWithTag("OLDADDRESS.LIST").GetChild(2).content
        UdtGrp.Add4 = Xml.GetChildWithTag("OLDADDRESS.LIST").GetChild(3).content

        UdtGrp.TelNo = Xml.GetChildContent("LEDGERPHONE")
        ' The "|" path reads PHONENUMBER under CONTACTDETAILS.LIST.
        UdtGrp.MobileNo = Xml.GetChildContent("CONTACTDETAILS.LIST|PHONENUMBER")
        UdtGrp.ITPan = Xml.GetChildContent("INCOMETAXNUMBER") 'Pan

        UdtGrp.CountryName = C_MS.MasterName2Code(Xml.GetChildContent("COUNTRYOFRESIDENCE"), MasterConfig.eMasterType.Countries, 0)
        ' An empty or unknown country falls back to INDIA.
        If UdtGrp.CountryName = 0 Then UdtGrp.CountryName = C_MS.MasterName2Code("INDIA", MasterConfig.eMasterType.Countries, 0)
        TempState = Xml.GetChildContent("PRIORSTATENAME")
        UdtGrp.StateName = C_MS.MasterName2Code(Xml.GetChildContent("PRIORSTATENAME"), MasterConfig.eMasterType.States, 0)

        ' Spelling variants are retried only while no state code has been found; for example
        ' "Orissa" is retried as "Odisha".
        If UdtGrp.StateName = 0 And TempState = "Andaman & Nicobar Islands" Then
            TempState = "Andaman and Nicobar Islands"
            UdtGrp.StateName = C_MS.MasterName2Code(TempState, MasterConfig.eMasterType.States, 0)
        End If
        If UdtGrp.StateName = 0 And TempState = "Dadra & Nagar Haveli" Then
            TempState = "Dadra and Nagar Haveli"
            UdtGrp.StateName = C_MS.MasterName2Code(TempState, MasterConfig.eMasterType.States, 0)
        End If
        If UdtGrp.StateName = 0 And TempState = "Daman & Diu" Then
            TempState = "Daman and Diu"
            UdtGrp.StateName = C_MS.MasterName2Code(TempState, MasterConfig.eMasterType.States, 0)
        End If
        If UdtGrp.StateName = 0 And TempState = "Orissa" Then
            TempState = "Odisha"
            UdtGrp.StateName = C_MS.MasterName2Code(TempState, MasterConfig.eMasterType.States, 0)
        End If
        If UdtGrp.StateName = 0 And TempState = "Jammu & Kashmir" Then
            TempState = "Jammu And Kashmir"
            UdtGrp.StateName = C_MS.MasterName2Code(TempState, MasterConfig.eMasterType.States, 0)
        End If
        ' Any state still unresolved falls back to Delhi.
        If UdtGrp.StateName = 0 Then UdtGrp.StateName = C_MS.MasterName2Code("Delhi", MasterConfig.eMasterType.States, 0)
        UdtGrp.PinCode = Xml.GetChildContent("PINCODE")
        ' The alternate address mirrors the primary one; City, EMAil, ContactPerson and Skype are
        ' copied as the record holds them, since this routine does not set them.
        UdtGrp.AddAlt1 = UdtGrp.Add1
        UdtGrp.AddAlt2 = UdtGrp.Add2
        UdtGrp.AddAlt3 = UdtGrp.Add3
        UdtGrp.AddAlt4 = UdtGrp.Add4
        UdtGrp.CountryNameAlt = UdtGrp.CountryName
        UdtGrp.StateNameAlt = UdtGrp.StateName
        UdtGrp.CityAlt = UdtGrp.City
        UdtGrp.TelNoAlt = UdtGrp.TelNo
        UdtGrp.MobileNoAlt = UdtGrp.MobileNo
        UdtGrp.EMAilAlt = UdtGrp.EMAil
        UdtGrp.ContactPersonAlt = UdtGrp.ContactPerson
        UdtGrp.SkypeAlt = UdtGrp.Skype
        ' From here, errors jump to L0, so a failure while building the first multi-currency slot
        ' skips the rest of that block instead of resuming line by line.
        On Error GoTo L0
        Dim yy As Integer = 0
        ' Slot 0 carries the whole opening balance at code 1391, with the debit/credit flag set
        ' above; ReDim to yy + 1 leaves slot 1 empty.
        ReDim Preserve UdtGrp.OpnInfoMultiCurr(yy + 1)
        UdtGrp.OpnInfoMultiCurr(yy).SrNo = yy
        UdtGrp.OpnInfoMultiCurr(yy).MasterCode = 1391
        UdtGrp.OpnInfoMultiCurr(yy).Currency = 1391
        UdtGrp.OpnInfoMultiCurr(yy).OpBalCurr = UdtGrp.OpnBal
        UdtGrp.OpnInfoMultiCurr(yy).OpBalRs = UdtGrp.OpnBal
        UdtGrp.OpnInfoMultiCurr(yy).DC = UdtGrp.OpnBalDRCR

L0:
        'Opening Balance implementation
        TotChild = Xml.NumChildrenHavingTag("BILLALLOCATIONS.LIST")
        ' From here, errors jump to L2, which goes straight to the save, so a bad bill entry ends
        ' the loop with the references filled so far.
        On Error GoTo L2
        If TotChild = 0 Then
            GoTo L2
        Else
            If MstOpnBal = True Then GoTo L2
            ' Bill references are built only when IsDebtorCredtor accepts the parent group;
            ' otherwise the account is saved with just its total opening balance.
            If IsDebtorCredtor(UdtGrp.UnderGrp) = False Then GoTo L2
            UdtGrp.BillByBill = True
            ' ReDim Preserve keeps slot 0's balance data while setting the array to slots 0 and 1.
            ReDim Preserve UdtGrp.OpnInfoMultiCurr(0 To 1)
            For kk = 0 To TotChild - 1
                BillAllocationsListXMLObj = Xml.GetNthChildWithTag("BILLALLOCATIONS.LIST", kk)
                BillAllocationDateInDateF = BillAllocationsListXMLObj.GetChildContent("BILLDATE")
                ' BILLDATE is read as yyyymmdd: the first four characters give the year, the first
                ' two of the last four give the month, and the last two give the day.
                BillAllocationDateInDate = DateSerial(Left(BillAllocationDateInDateF, 4), Left(Right(BillAllocationDateInDateF, 4), 2), Right(BillAllocationDateInDateF, 2))
                BillAllocationAmount = BillAllocationsListXMLObj.GetChildContent("OPENINGBALANCE")
                ReDim Preserve UdtGrp.OpnInfoMultiCurr(0).AccRef(0 To kk + 1)
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SrNo = kk + 1
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).Method = "New Ref."
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).MasterCode = 0
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).RefNo = BillAllocationsListXMLObj.GetChildContent("NAME")
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).Dated = BillAllocationDateInDate
                ' The sign is flipped, so a source amount below zero becomes a debit (DC_Nature 1)
                ' and one above zero a credit (2), with its size in CreditAmt. Example: -500 gives
                ' Amount 500 and DebitAmt 500; 300 gives Amount -300 and CreditAmt 300.
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).Amount = BillAllocationAmount * -1
                If UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).Amount > 0 Then
                    UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).DC_Nature = 1
                    UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).DebitAmt = UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).Amount
                Else
                    UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).DC_Nature = 2
                    UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).CreditAmt = UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).Amount * -1
                End If
                ' OrgnalBillAmt is the size of the source amount; the two zero checks that follow
                ' fall back to the debit or credit amount, which have the same size.
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).OrgnalBillAmt = BillAllocationAmount
                If UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).OrgnalBillAmt < 0 Then UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).OrgnalBillAmt = UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).OrgnalBillAmt * -1
                If UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).OrgnalBillAmt = 0 And UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).DebitAmt > 0 Then
                    UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).OrgnalBillAmt = UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).DebitAmt
                End If
                If UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).OrgnalBillAmt = 0 And UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).CreditAmt > 0 Then
                    UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).OrgnalBillAmt = UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).CreditAmt
                End If
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).DueDate = UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).Dated
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).MultiCur = 0
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).MiltiCurrAmt = 0
                ' Every reference goes to the bill reference group named "Default".
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).RefGrp = C_MS.MasterName2Code("Default", MasterConfig.eMasterType.Bill_Reference_Group, 0)
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).Narration = ""
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).RefCode = 0
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).AccountRow = 0
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).MultiCurrSrno = 0
                ' DefaultAmtRS and DefCurrencyAmt keep the source sign, unlike Amount, at rate 1
                ' in currency 1391.
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).DefaultAmtRS = BillAllocationAmount
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).CurrencyCode = 1391
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).CurrencyRate = 1
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).DefCurrencyAmt = BillAllocationAmount
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SaleMan1 = 0
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SaleMan2 = 0
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SaleMan3 = 0
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SaleManEnable1 = False
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SaleManEnable2 = False
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SaleManEnable3 = False
                If UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SaleMan1 > 0 Then UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).SaleManEnable1 = True
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).NepaliDate = ""
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).NepaliFY = ""
                UdtGrp.OpnInfoMultiCurr(0).AccRef(kk).RomanDated = BillAllocationDateInDate
            Next
        End If
L2:
        ' Only a missing group stops the save; the log then carries the reason in place of the
        ' save result.
        If UdtGrp.UnderGrp = 0 Then
            Str = "Account Group Not Found"
        Else
            Str = C_MC.SetAccountMaster(UdtGrp, DollarUserName)
        End If
        SaveLog("Account", UdtGrp.Name, Str)
    End Sub
    ''' <summary>
    ''' Decides whether accounts under P_GrpCode keep bill-by-bill references. It returns True at
    ''' once when the configuration keeps non-party accounts bill-by-bill. Otherwise it walks up the
    ''' ParentGrp chain in Master1 over DollarConn: True on reaching a CommonMasterCode value, False
    ''' when a code has no row, and False after 999 levels without a match. Example: group 300 under
    ''' 150 under 116 returns True on the third pass.
    ''' </summary>
    Public Function IsDebtorCredtor(ByVal P_GrpCode As Long) As Boolean
        On Error Resume Next
        Dim rs As New ADODB.Recordset
        Dim z As Integer
        If UdtActConfig.udtAccountBillByBillConfigDet.MaintainNonPartyAccBillByBill = True Then IsDebtorCredtor = True : Exit Function
        For z = 1 To 999
            If P_GrpCode = CommonMasterCode.SundryDebtors Or P_GrpCode = CommonMasterCode.SundryCreditors Or P_GrpCode = CommonMasterCode.Retailer Then
                IsDebtorCredtor = True : Exit Function
            End If
            If rs.State = ADODB.ObjectStateEnum.adStateOpen Then rs.Close()
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            rs.Open("Select ParentGrp From Master1  Where Code=" & P_GrpCode, DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
            If rs.RecordCount = 0 Then IsDebtorCredtor = False : Exit Function
            ' The parent code becomes the group tested on the next pass; the text from ToString
            ' converts back into the Long parameter.
            P_GrpCode = rs.Fields("ParentGrp").Value.ToString
        Next

    End Function
    ''' <summary>
    ''' Same flow as AddAccountGroup without the name remapping: an empty or unknown PARENT makes
    ''' the group primary. AddItemMaster also creates its PRIMARY fallback group through this
    ''' routine.
    ''' </summary>
    Public Sub AddItemGroup(ByVal xml As Chilkat_v9_5_0.ChilkatXml)
        On Error Resume Next
        Dim Ack As String
        Dim ParentGrpCode As Long
        Dim UdtItemGrp As New MasterConfig.udtMasterItemGrp
        Dim MstCode As Long
        If ModifyExistingMaster = True Then UdtItemGrp.MasterCode = DollarMasterName2Code(xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Item_Group)
        If UdtItemGrp.MasterCode > 0 And UdtItemGrp.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(xml.GetAttrValue("NAME"), MasterConfig.eMasterType.Item_Group)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtItemGrp.Name = Left(xml.GetAttrValue("NAME"), 50)
        UdtItemGrp.AliasName = ""
        ParentGrpCode = DollarMasterName2Code(xml.GetChildContent("PARENT"), MasterConfig.eMasterType.Item_Group)
        If ParentGrpCode = 0 Then  '---------Primary Item Group
            UdtItemGrp.PrimaryGrp = True
            UdtItemGrp.UnderGrp = 0
        Else
            UdtItemGrp.PrimaryGrp = False
            UdtItemGrp.UnderGrp = ParentGrpCode
        End If
        Ack = C_MC.SetItemGrpMaster(UdtItemGrp, DollarUserName)
        SaveLog("Item Group", UdtItemGrp.Name, Ack)
    End Sub
    ''' <summary>
    ''' Builds a sale or purchase type from a Master1 row: rates, region and switches come from
    ''' numbered fields, and the goods and tax accounts come from CM fields through
    ''' CreateMasterAuto, so they may be created first. The row's MasterType of 13 sends it to the
    ''' sale save; any other value goes to the purchase save.
    ''' </summary>
    Public Sub AddSaleType(ByVal P_RS As ADODB.Recordset)
        Dim Ack As String
        Dim UdtTyp As New MasterConfig.udtMasterSalePurchaseType
        Dim MstCode As Long
        If ModifyExistingMaster = True Then UdtTyp.MasterCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
        If UdtTyp.MasterCode > 0 And UdtTyp.MasterCode < 5000 Then Exit Sub
        If ModifyExistingMaster = False Then
            MstCode = DollarMasterName2Code(P_RS.Fields("Name").Value, P_RS.Fields("MasterType").Value)
            If MstCode > 0 And MstCode < 5000 Then Exit Sub
        End If
        UdtTyp.Name = P_RS.Fields("Name").Value
        UdtTyp.CGST = P_RS.Fields("D1").Value
        UdtTyp.SGST = P_RS.Fields("D4").Value
        UdtTyp.IGST = P_RS.Fields("D1").Value
        UdtTyp.Region = P_RS.Fields("I1").Value
        UdtTyp.GoodsAcc = CreateMasterAuto(P_RS.Fields("CM1").Value, MasterConfig.eMasterType.Account)
        UdtTyp.TaxAccCGST = CreateMasterAuto(P_RS.Fields("CM7").Value, MasterConfig.eMasterType.Account)
        UdtTyp.TaxAccSGST = CreateMasterAuto(P_RS.Fields("CM8").Value, MasterConfig.eMasterType.Account)
        UdtTyp.TaxAccIGST = CreateMasterAuto(P_RS.Fields("CM10").Value, MasterConfig.eMasterType.Account)
        ' C1 feeds both texts: the heading takes its last 30 characters and the description its
        ' first 50.
        UdtTyp.InvHeading = Right(P_RS.Fields("C1").Value, 30)
        UdtTyp.InvDescription = Left(P_RS.Fields("C1").Value, 50)
        UdtTyp.CalTaxOn = P_RS.Fields("D2").Value
        UdtTyp.TaxInclu = P_RS.Fields("B13").Value
        UdtTyp.CalMRP = P_RS.Fields("B16").Value
        ' AccInfo is 1 when a goods account resolved and 2 when CreateMasterAuto gave 0.
        If UdtTyp.GoodsAcc > 0 Then
            UdtTyp.AccInfo = 1
        Else
            UdtTyp.AccInfo = 2
        End If
        ' Switches are tested in order and the first True wins: B18 gives 0, else B26 gives 3,
        ' else 1.
        If P_RS.Fields("B18").Value = True Then
            UdtTyp.TypeTrans = 0
        ElseIf P_RS.Fields("B26").Value = True Then
            UdtTyp.TypeTrans = 3
        Else
            UdtTyp.TypeTrans = 1
        End If
        ' Same first-match order for tax type: B3 gives 2, then B2 gives 3, B6 gives 6, B28 gives
        ' 7, and none gives 0.
        If P_RS.Fields("B3").Value = True Then
            UdtTyp.TaxType = 2
        ElseIf P_RS.Fields("B2").Value = True Then
            UdtTyp.TaxType = 3
        ElseIf P_RS.Fields("B6").Value = True Then
            UdtTyp.TaxType = 6
        ElseIf P_RS.Fields("B28").Value = True Then
            UdtTyp.TaxType = 7
        ElseIf P_RS.Fields("B28").Value = True Then
            UdtTyp.TaxType = 7
        Else
            UdtTyp.TaxType = 0
        End If

        If P_RS.Fields("MasterType").Value = 13 Then
            Ack = C_MC.SetSaleTypeMaster(UdtTyp, DollarUserName)
            SaveLog("Sale Type", UdtTyp.Name, Ack)
        Else
            Ack = C_MC.SetPurchaseTypeMaster(UdtTyp, DollarUserName)
            SaveLog("Purc. Type", UdtTyp.Name, Ack)
        End If
    End Sub
    ''' <summary>
    ''' Records one master's outcome twice: as a DollarTBSummary row tagged with FormID on MyAtConn,
    ''' and as a fixed-width line in UDT_LogArray. An empty status becomes "Blank" first and is also
    ''' kept in LastMasterStatus. The name and status have single quotes doubled for the SQL; the
    ''' type is inserted as given.
    ''' </summary>
    Public Sub SaveLog(ByVal MasterType As Object, ByVal MasterName As Object, ByVal Status As Object)
        On Error Resume Next
        If Status = "" Then Status = "Blank"
        LastMasterStatus = Status
        Dim M1, M2, Mst1, Mst2 As String
        ' LSet pads with spaces or truncates to the exact width, so the type always takes 20
        ' characters and the name 40, lining up the columns.
        Mst1 = LSet(MasterType, 20)
        Mst2 = LSet(MasterName, 40)
        MyAtConn.Execute("Insert Into DollarTBSummary  (FormID,RecType,C1,C2,CStatus) Values  ('" & FormID & "',1,'" & MasterType & "','" & MasterName.ToString.Replace("'", "''") & "','" & Status.ToString.Replace("'", "''") & "')")
        ' Line shape: type (20) " ! " name (40) " ! " status; for example "Item Unit" is followed
        ' by 11 spaces before the first separator.
        SaveStrInArray(Mst1 & " ! " & Mst2 & " ! " & Status)
    End Sub
    Public Sub SaveStrInArray(ByVal Str As String)
        ' No bounds check: UDT_Row must stay within the array's upper bound.
        UDT_LogArray(UDT_Row) = Str
        UDT_Row = UDT_Row + 1
    End Sub

    ''' <summary>
    ''' Takes the second semicolon-separated part of DollarConn_ConnectionString, strips "Data
    ''' Source=" from it to get the database path, and compacts that database through the passed
    ''' MasterConfig into a file next to the executable. The connection string must list Data Source
    ''' second, or the wrong text becomes the path.
    ''' </summary>
    Public Sub CompactDataBase(ByVal C_MC As MasterConfig)
        On Error Resume Next
        Dim C_tmp() As String = Split(DollarConn_ConnectionString, ";")
        Dim PresentDB, TempDB As String

        PresentDB = C_tmp(1)
        PresentDB = PresentDB.Replace("Data Source=", "")

        TempDB = System.IO.Path.GetDirectoryName(Application.ExecutablePath) & "\tempdb2023.dds"
        C_MC.CompactDatabase(PresentDB, TempDB, "<DATABASE_PASSWORD>")
    End Sub


    ''' <summary>
    ''' Copies the XML file to a timestamped name under "Temp. File" beside the application and
    ''' loads the copy. It then collects every element tagged MasterTagName whose tag path, up to
    ''' any "[", equals MasterParentPath into TallyMasterArary, counting them in TallyMasterCount.
    ''' It returns False only when the copy does not load; there is no On Error here, so a failed
    ''' FileCopy raises to the caller.
    ''' </summary>
    Public Function InitMasterXml(ByVal XMlPath As String, ByVal MasterTagName As String, ByVal MasterParentPath As String) As Boolean
        Dim TmpStr, NewXMLPath As String
        Dim pos, IsTrue As Long
        Dim VouXml, Xml, ChildXml As Chilkat_v9_5_0.ChilkatXml
        Dim ChildTagName As String
        Dim ShellStr As String
        Xml = New Chilkat_v9_5_0.ChilkatXml
        ChildXml = New Chilkat_v9_5_0.ChilkatXml
        ' Reset first so each call fills the array from index 0.
        TallyMasterCount = 0
        ' The timestamp, down to the second, gives each run its own copy under the application
        ' directory.
        NewXMLPath = My.Application.Info.DirectoryPath & "\Temp. File\" & "XML_" & Format(Now, "dd_MM_yyyy hh_mm_ss") & ".xml"
        FileCopy(XMlPath, NewXMLPath)
        IsTrue = Xml.LoadXmlFile(NewXMLPath)
        If IsTrue <> 1 Then
            Return False
        Else
            VouXml = Xml.GetSelf
            ' SearchForTag continues after the element passed as its first argument, so feeding
            ' each match back in walks all matches in document order; LastMethodSuccess 1 means a
            ' match was found.
            ChildXml = Xml.SearchForTag(VouXml, MasterTagName)
 
            pos = Xml.LastMethodSuccess
            ' Room for 10000 matched elements.
            ReDim TallyMasterArary(0 To 9999)
            Do While pos = 1
                ' Only the text before the first "[" of the tag path is compared, so indexed paths
                ' still match MasterParentPath.
                ChildTagName = Split(ChildXml.tagPath, "[")(0)
                ' Only matches under the wanted parent path are stored, but every match moves the
                ' search forward, which keeps the loop advancing until no match remains.
                If MasterParentPath = ChildTagName Then TallyMasterArary(TallyMasterCount) = ChildXml.GetSelf : TallyMasterCount = TallyMasterCount + 1
                VouXml = ChildXml
                ChildXml = Xml.SearchForTag(VouXml, MasterTagName)
                pos = Xml.LastMethodSuccess
            Loop
            Return True
        End If
    End Function
 

End Module
