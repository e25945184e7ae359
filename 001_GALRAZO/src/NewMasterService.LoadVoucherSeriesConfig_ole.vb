' Builds one voucher-series configuration record by running a fixed sequence of queries, each
' keyed on the series code, over the shared connection held in DatabaseHandles.GenericConnection.
' Single-row settings come first, from Master1, then SeriesVchNoConf for the requested year, then
' SeriesConfig and SeriesConfig2. The repeating details follow: MasterOptional, four AddDesType
' slices of MasterAddFldDesc and three SideWayType slices of SeriesSideWays. Several later tables
' write fields that an earlier table already set, so the order of the blocks decides which value
' wins. Each query has its own Try, so a failing query is written to the console and the method
' moves on, returning whatever was filled up to then.
Imports OleDbJet
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Management
Imports System.Security.Cryptography

Partial Public Class NewMasterService
    ''' <summary>
    ''' Returns the assembled configuration for SeriesCode, and the result is never Nothing because
    ''' it is created before any query runs. CurrentYear is used only in the SeriesVchNoConf filter;
    ''' left at its default of 0, that query looks for rows whose Year1 is 0. Query and mapping
    ''' errors are swallowed block by block. Only an unrecognised or missing connection escapes to
    ''' the caller, as InvalidOperationException, and that can happen before the first query or
    ''' between any two blocks.
    ''' </summary>
    Public Function LoadVoucherSeriesConfig_ole(SeriesCode As Long, Optional SkipTo As String = "", Optional CurrentYear As Integer = 0) As ConfigurationInfo.udtVoucherSeriesConfig
        ' Every block writes into this single instance in turn. A field that no row and no column
        ' supplies keeps whatever the New left in it, and a field written by two blocks ends up
        ' holding the later block's value.
        Dim ReturnVal As New ConfigurationInfo.udtVoucherSeriesConfig
        ' Filled from Master1 column V1 in the first block and consulted only in the SeriesConfig
        ' block, where it chooses which e-invoice and e-way bill flags are forced off. If Master1
        ' returns no row, it stays at its Integer default of zero.
        Dim Vtype As Integer
        Dim Str As String
        ' Str is reused for every query below. SeriesCode is a Long, so it is concatenated as
        ' plain digits: a code of 15 gives "SELECT * FROM Master1 where Code = 15 ".
        Str = "SELECT * FROM Master1 where Code = " & SeriesCode & " "

        ' Declared as the provider-neutral interface so that one ExecuteReader call works for both
        ' providers; it is reassigned to a new command before each query.
        Dim cmd As IDbCommand
        ' The concrete command class must match the runtime type of the shared connection, so an
        ' OleDbCommand is built for an OLE DB connection and a SqlCommand for a SQL Server
        ' connection. The same three-way check is repeated before every query, and any new
        ' provider would have to be added to each copy.
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            ' This check sits outside the Try, so it is not swallowed like query errors are. A
            ' Nothing connection fails both TypeOf tests and also lands here.
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        ' Covers the execution and all of the column mapping. Any exception, including a closed
        ' connection or a missing column, ends this block only, and the queries after it still
        ' run.
        Try

            ' The Using closes the reader before the next command is created. That matters because
            ' all queries share one connection, and a SqlConnection without multiple active result
            ' sets allows only one open reader at a time.
            Using reader As IDataReader = cmd.ExecuteReader()
                ' Each row read overwrites the fields it supplies, so if more than one row
                ' matched, the last one read decides. With no rows, nothing is assigned here and
                ' the later tables alone determine these fields.
                While reader.Read()

                    ' Every mapping follows the same pattern: a DBNull column is skipped, leaving
                    ' the previous value in place, and otherwise the column's text is assigned and
                    ' converted implicitly to the target field's type. A conversion failure, or a
                    ' column name the reader cannot find, throws into this block's Catch. The
                    ' remaining columns of that row are then left unread.
                    If Not IsDBNull(reader.Item("Code")) Then ReturnVal.MasterCode = reader.Item("Code").ToString
                    If Not IsDBNull(reader.Item("Name")) Then ReturnVal.Name = reader.Item("Name").ToString
                    If Not IsDBNull(reader.Item("Alias")) Then ReturnVal.AliasName = reader.Item("Alias").ToString
                    If Not IsDBNull(reader.Item("Printname")) Then ReturnVal.PrintName = reader.Item("Printname").ToString
                    ' T1 to T4 hold the numbering separator, prefix, suffix and warning text.
                    ' SeriesVchNoConf supplies the same four fields from its own T1 to T4 and
                    ' replaces these whenever its row has them.
                    If Not IsDBNull(reader.Item("T1")) Then ReturnVal.Separator = reader.Item("T1").ToString
                    If Not IsDBNull(reader.Item("T2")) Then ReturnVal.Prefix = reader.Item("T2").ToString
                    If Not IsDBNull(reader.Item("T3")) Then ReturnVal.Suffix = reader.Item("T3").ToString
                    If Not IsDBNull(reader.Item("T4")) Then ReturnVal.WarningMsg = reader.Item("T4").ToString

                    ' T30 through T45 feed the additional-field, description-field,
                    ' account-creation and notional sub-records. The formula strings and defaults
                    ' read here sit beside the field arrays that are filled later from
                    ' MasterAddFldDesc.
                    If Not IsDBNull(reader.Item("T30")) Then ReturnVal.ItemAddFldName = reader.Item("T30").ToString
                    If Not IsDBNull(reader.Item("T31")) Then ReturnVal.udtMasterConfigAddFld.FormulaString = reader.Item("T31").ToString
                    If Not IsDBNull(reader.Item("T33")) Then ReturnVal.udtMasterConfigAddFld.FormulaStringThrough = reader.Item("T33").ToString
                    ' PaddingChr is written from T34 here and again from T40 below, so a non-null
                    ' T40 replaces T34. SeriesVchNoConf T5 and T6 can replace both afterwards. For
                    ' example, T34 "0", T40 null and T6 "*" leave "*".
                    If Not IsDBNull(reader.Item("T34")) Then ReturnVal.PaddingChr = reader.Item("T34").ToString
                    If Not IsDBNull(reader.Item("T35")) Then ReturnVal.udtConfigNotationalDetails.NotionalCaption = reader.Item("T35").ToString
                    ' This account-creation formula is provisional. SeriesConfig column T13 writes
                    ' the same field later and wins whenever it is not null.
                    If Not IsDBNull(reader.Item("T36")) Then ReturnVal.udtMConfigAccCreationFld.FormulaString = reader.Item("T36").ToString
                    If Not IsDBNull(reader.Item("T37")) Then ReturnVal.udtMasterConfigDesFld.FormulaString = reader.Item("T37").ToString
                    If Not IsDBNull(reader.Item("T38")) Then ReturnVal.udtMasterConfigAddFld.DefOperatorValue = reader.Item("T38").ToString
                    If Not IsDBNull(reader.Item("T39")) Then ReturnVal.udtMasterConfigDesFld.FormulaStringThrough = reader.Item("T39").ToString
                    If Not IsDBNull(reader.Item("T40")) Then ReturnVal.PaddingChr = reader.Item("T40").ToString
                    If Not IsDBNull(reader.Item("T41")) Then ReturnVal.udtMasterConfigAddFld.SetCountSrNo = reader.Item("T41").ToString
                    If Not IsDBNull(reader.Item("T42")) Then ReturnVal.udtMasterConfigDesFld.FormulaStringThrough2 = reader.Item("T42").ToString
                    If Not IsDBNull(reader.Item("T43")) Then ReturnVal.udtMasterConfigDesFld.FormulaStringThrough3 = reader.Item("T43").ToString
                    If Not IsDBNull(reader.Item("T44")) Then ReturnVal.udtMasterConfigDesFld.FormulaString2 = reader.Item("T44").ToString
                    If Not IsDBNull(reader.Item("T45")) Then ReturnVal.udtMasterConfigDesFld.FormulaString3 = reader.Item("T45").ToString

                    ' These column names are lower case while most are upper case. Lookups by name
                    ' on the SQL Server and OLE DB readers fall back to a case-insensitive match,
                    ' so both spellings resolve.
                    If Not IsDBNull(reader.Item("t46")) Then ReturnVal.udtConfigImageInfo.Image1 = reader.Item("t46").ToString
                    If Not IsDBNull(reader.Item("t47")) Then ReturnVal.udtConfigImageInfo.Image2 = reader.Item("t47").ToString
                    If Not IsDBNull(reader.Item("t48")) Then ReturnVal.udtConfigImageInfo.Image3 = reader.Item("t48").ToString

                    ' Val reads the leading number and stops at the first character it cannot use,
                    ' with no exception. "12" gives 12, "12 rows" gives 12, and an empty string
                    ' gives 0.
                    If Not IsDBNull(reader.Item("T98")) Then ReturnVal.RowsShowItem = Val(reader.Item("T98").ToString)
                    If Not IsDBNull(reader.Item("T99")) Then ReturnVal.RowsShowBSun = Val(reader.Item("T99").ToString)
                    If Not IsDBNull(reader.Item("T100")) Then ReturnVal.VoucherCaption = reader.Item("T100").ToString

                    ' Kept in a local as well as in the record because the e-invoice and e-way
                    ' bill rules in the SeriesConfig block test it after this reader has been
                    ' closed. The text is converted implicitly to Integer.
                    Vtype = reader.Item("V1").ToString
                    ' The same V1 column also becomes SeriesID, so SeriesID and the Vtype used for
                    ' the e-invoice rules hold the same value.
                    If Not IsDBNull(reader.Item("V1")) Then ReturnVal.SeriesID = reader.Item("V1").ToString
                    If Not IsDBNull(reader.Item("V2")) Then ReturnVal.Vchtype = reader.Item("V2").ToString
                    ' V3 to V13 are the Master1 defaults for numbering: number type, duplicate and
                    ' blank handling, renumbering frequency, year embedding, start and end
                    ' numbers, warning threshold, book size and total length. SeriesVchNoConf
                    ' carries the same settings under shifted column numbers (its V1 is
                    ' NumberType, where here it is V3) and replaces these for the requested year.
                    If Not IsDBNull(reader.Item("V3")) Then ReturnVal.NumberType = reader.Item("V3").ToString
                    If Not IsDBNull(reader.Item("V4")) Then ReturnVal.DuplicateVch = reader.Item("V4").ToString
                    If Not IsDBNull(reader.Item("V5")) Then ReturnVal.BlankVch = reader.Item("V5").ToString
                    If Not IsDBNull(reader.Item("V6")) Then ReturnVal.RenumFrequency = reader.Item("V6").ToString
                    If Not IsDBNull(reader.Item("V7")) Then ReturnVal.EmbYear = reader.Item("V7").ToString
                    If Not IsDBNull(reader.Item("V8")) Then ReturnVal.AsPrefix = reader.Item("V8").ToString
                    If Not IsDBNull(reader.Item("V9")) Then ReturnVal.StartingNo = reader.Item("V9").ToString
                    If Not IsDBNull(reader.Item("V10")) Then ReturnVal.EndingNo = reader.Item("V10").ToString
                    If Not IsDBNull(reader.Item("V11")) Then ReturnVal.WarningBefore = reader.Item("V11").ToString
                    If Not IsDBNull(reader.Item("V12")) Then ReturnVal.BookSize = reader.Item("V12").ToString
                    If Not IsDBNull(reader.Item("V13")) Then ReturnVal.TotalLen = reader.Item("V13").ToString
                    ' OptFld is provisional. The MasterOptional block overwrites it from a
                    ' subquery on this same Master1 V14 column, but only when that table returns
                    ' at least one row.
                    If Not IsDBNull(reader.Item("V14")) Then ReturnVal.OptFld = reader.Item("V14").ToString
                    If Not IsDBNull(reader.Item("V15")) Then ReturnVal.ListItemSorting = reader.Item("V15").ToString
                    If Not IsDBNull(reader.Item("v16")) Then ReturnVal.ItmMarkup = reader.Item("v16").ToString
                    If Not IsDBNull(reader.Item("V17")) Then ReturnVal.VchDateSetting = reader.Item("V17").ToString
                    If Not IsDBNull(reader.Item("V18")) Then ReturnVal.ShowSideWayPreBill = reader.Item("V18").ToString
                    If Not IsDBNull(reader.Item("V19")) Then ReturnVal.ShowSideWayParty = reader.Item("V19").ToString
                    If Not IsDBNull(reader.Item("V20")) Then ReturnVal.ShowSideWayItem = reader.Item("V20").ToString
                    If Not IsDBNull(reader.Item("V21")) Then ReturnVal.ShowSideWayTaxSumm = reader.Item("V21").ToString
                    If Not IsDBNull(reader.Item("V22")) Then ReturnVal.ShowSideWaySubDetails = reader.Item("V22").ToString
                    If Not IsDBNull(reader.Item("V23")) Then ReturnVal.ItmDiscMaster = reader.Item("V23").ToString
                    ' V24 is written to both the top-level NotionalEnable and the notional
                    ' sub-record, keeping the two copies equal. Anything that changes one should
                    ' change the other.
                    If Not IsDBNull(reader.Item("V24")) Then ReturnVal.NotionalEnable = reader.Item("V24").ToString
                    If Not IsDBNull(reader.Item("V24")) Then ReturnVal.udtConfigNotationalDetails.NotionalEnable = reader.Item("V24").ToString
                    If Not IsDBNull(reader.Item("V25")) Then ReturnVal.ItemDescFld = reader.Item("V25").ToString
                    ' V26 to V29 fill the round-off sub-record: the mode, then the upper, lower
                    ' and nearest values. The matching ask-before flag comes from B36 further
                    ' down.
                    If Not IsDBNull(reader.Item("V26")) Then ReturnVal.udtVchudtVchRoundOffDetail.RoundedMode = reader.Item("V26").ToString
                    If Not IsDBNull(reader.Item("V27")) Then ReturnVal.udtVchudtVchRoundOffDetail.RoundedUpper = reader.Item("V27").ToString
                    If Not IsDBNull(reader.Item("V28")) Then ReturnVal.udtVchudtVchRoundOffDetail.RoundedLower = reader.Item("V28").ToString
                    If Not IsDBNull(reader.Item("V29")) Then ReturnVal.udtVchudtVchRoundOffDetail.RoundedNearest = reader.Item("V29").ToString
                    If Not IsDBNull(reader.Item("V30")) Then ReturnVal.ItemDesFldChar = reader.Item("V30").ToString
                    If Not IsDBNull(reader.Item("V31")) Then ReturnVal.udtConfigSepBills.ApplicableFor = reader.Item("V31").ToString
                    If Not IsDBNull(reader.Item("V32")) Then ReturnVal.udtConfigSepBills.SpecifyKeyFeild = reader.Item("V32").ToString
                    If Not IsDBNull(reader.Item("V33")) Then ReturnVal.udtConfigSepBills.GSTReportBasis = reader.Item("V33").ToString
                    ' V34 onward fill POS defaults in pairs of default-type and field-type
                    ' settings (cash, date, material centre, narration, party, transport). Other
                    ' POS members come from V44, V47, v50 to v55, V70, several B columns and G15
                    ' to G20.
                    If Not IsDBNull(reader.Item("V34")) Then ReturnVal.udtPOSSetting.CashDefType = reader.Item("V34").ToString
                    If Not IsDBNull(reader.Item("V35")) Then ReturnVal.udtPOSSetting.CashFldType = reader.Item("V35").ToString
                    If Not IsDBNull(reader.Item("V36")) Then ReturnVal.udtPOSSetting.DateDefType = reader.Item("V36").ToString
                    If Not IsDBNull(reader.Item("V37")) Then ReturnVal.udtPOSSetting.DateFldType = reader.Item("V37").ToString
                    If Not IsDBNull(reader.Item("V38")) Then ReturnVal.udtPOSSetting.MCDefType = reader.Item("V38").ToString
                    If Not IsDBNull(reader.Item("V39")) Then ReturnVal.udtPOSSetting.MCFldType = reader.Item("V39").ToString
                    If Not IsDBNull(reader.Item("V40")) Then ReturnVal.udtPOSSetting.NarrationDefType = reader.Item("V40").ToString
                    If Not IsDBNull(reader.Item("V41")) Then ReturnVal.udtPOSSetting.NarrationFldType = reader.Item("V41").ToString
                    If Not IsDBNull(reader.Item("V42")) Then ReturnVal.udtPOSSetting.PartyDefType = reader.Item("V42").ToString
                    If Not IsDBNull(reader.Item("V43")) Then ReturnVal.udtPOSSetting.PartyFldType = reader.Item("V43").ToString
                    If Not IsDBNull(reader.Item("V44")) Then ReturnVal.udtPOSSetting.SaleDefType = reader.Item("V44").ToString
                    If Not IsDBNull(reader.Item("V45")) Then ReturnVal.VoucherEdition = reader.Item("V45").ToString
                    If Not IsDBNull(reader.Item("V46")) Then ReturnVal.EnableImage = reader.Item("V46").ToString
                    If Not IsDBNull(reader.Item("V47")) Then ReturnVal.udtPOSSetting.DefaultQty = reader.Item("V47").ToString
                    If Not IsDBNull(reader.Item("V48")) Then ReturnVal.udtPOSSetting.TranDefType = reader.Item("V48").ToString
                    If Not IsDBNull(reader.Item("V49")) Then ReturnVal.udtPOSSetting.TranFldType = reader.Item("V49").ToString
                    If Not IsDBNull(reader.Item("v50")) Then ReturnVal.udtPOSSetting.NarrationFldType2 = reader.Item("v50").ToString
                    If Not IsDBNull(reader.Item("v51")) Then ReturnVal.udtPOSSetting.Priority1 = reader.Item("v51").ToString
                    If Not IsDBNull(reader.Item("v52")) Then ReturnVal.udtPOSSetting.Priority2 = reader.Item("v52").ToString
                    If Not IsDBNull(reader.Item("v53")) Then ReturnVal.udtPOSSetting.Priority3 = reader.Item("v53").ToString
                    If Not IsDBNull(reader.Item("v54")) Then ReturnVal.udtPOSSetting.Priority4 = reader.Item("v54").ToString
                    If Not IsDBNull(reader.Item("v55")) Then ReturnVal.udtPOSSetting.Priority5 = reader.Item("v55").ToString
                    ' v56 to v59 give the field count and special formula for the additional-field
                    ' and description-field groups. The rows of those groups are loaded afterwards
                    ' from MasterAddFldDesc with AddDesType 0 and 1.
                    If Not IsDBNull(reader.Item("v56")) Then ReturnVal.udtMasterConfigAddFld.NoofAddFld = reader.Item("v56").ToString
                    If Not IsDBNull(reader.Item("v57")) Then ReturnVal.udtMasterConfigAddFld.SpcFormula = reader.Item("v57").ToString
                    If Not IsDBNull(reader.Item("v58")) Then ReturnVal.udtMasterConfigDesFld.NoofAddFld = reader.Item("v58").ToString
                    If Not IsDBNull(reader.Item("v59")) Then ReturnVal.udtMasterConfigDesFld.SpcFormula = reader.Item("v59").ToString
                    If Not IsDBNull(reader.Item("V60")) Then ReturnVal.ItmMarkMaster = reader.Item("V60").ToString
                    If Not IsDBNull(reader.Item("v61")) Then ReturnVal.EnableShortcutAccCreation = reader.Item("v61").ToString
                    If Not IsDBNull(reader.Item("V62")) Then ReturnVal.udtMasterConfigDesFld.NoofFormula = reader.Item("V62").ToString
                    ' v63 to v66 are provisional account-creation settings. SeriesConfig columns
                    ' v31 to v34 write the same four fields later and replace any of them that are
                    ' not null there.
                    If Not IsDBNull(reader.Item("v63")) Then ReturnVal.udtMConfigAccCreationFld.NumberOtherFields = reader.Item("v63").ToString
                    If Not IsDBNull(reader.Item("v64")) Then ReturnVal.udtMConfigAccCreationFld.KeyField = reader.Item("v64").ToString
                    If Not IsDBNull(reader.Item("v65")) Then ReturnVal.udtMConfigAccCreationFld.MasterCreated = reader.Item("v65").ToString
                    If Not IsDBNull(reader.Item("v66")) Then ReturnVal.udtMConfigAccCreationFld.MasterGroup = reader.Item("v66").ToString
                    ' Both blank-default values are provisional. SeriesConfig V16 and V17 write
                    ' the same fields afterwards.
                    If Not IsDBNull(reader.Item("v67")) Then ReturnVal.udtMasterConfigDesFld.BlankDefValue = reader.Item("v67").ToString
                    If Not IsDBNull(reader.Item("V68")) Then ReturnVal.udtMasterConfigAddFld.BlankDefValue = reader.Item("V68").ToString
                    If Not IsDBNull(reader.Item("V69")) Then ReturnVal.ColHeight = reader.Item("V69").ToString
                    If Not IsDBNull(reader.Item("V70")) Then ReturnVal.udtPOSSetting.SaleFldType = reader.Item("V70").ToString

                    ' B columns hold the series switches; their text is converted implicitly to
                    ' each field's type. B1 to B3 are numbering switches, and SeriesVchNoConf can
                    ' replace them for the requested year.
                    If Not IsDBNull(reader.Item("B1")) Then ReturnVal.SpcEndNo = reader.Item("B1").ToString
                    If Not IsDBNull(reader.Item("B2")) Then ReturnVal.MaintainBook = reader.Item("B2").ToString
                    If Not IsDBNull(reader.Item("B3")) Then ReturnVal.Fixlen = reader.Item("B3").ToString
                    If Not IsDBNull(reader.Item("B4")) Then ReturnVal.ItmDescription = reader.Item("B4").ToString
                    If Not IsDBNull(reader.Item("B5")) Then ReturnVal.AddFld = reader.Item("B5").ToString
                    If Not IsDBNull(reader.Item("B6")) Then ReturnVal.SepBillingDet = reader.Item("B6").ToString
                    If Not IsDBNull(reader.Item("B8")) Then ReturnVal.InputItmMRP = reader.Item("B8").ToString
                    If Not IsDBNull(reader.Item("B9")) Then ReturnVal.SendSMS = reader.Item("B9").ToString
                    If Not IsDBNull(reader.Item("B10")) Then ReturnVal.SendEMail = reader.Item("B10").ToString
                    If Not IsDBNull(reader.Item("B11")) Then ReturnVal.EnableTransport = reader.Item("B11").ToString
                    If Not IsDBNull(reader.Item("B12")) Then ReturnVal.EnableItemSorting = reader.Item("B12").ToString
                    If Not IsDBNull(reader.Item("B13")) Then ReturnVal.SkipItmQty = reader.Item("B13").ToString
                    If Not IsDBNull(reader.Item("B14")) Then ReturnVal.AutoRound = reader.Item("B14").ToString
                    If Not IsDBNull(reader.Item("B15")) Then ReturnVal.PrintAccVch = reader.Item("B15").ToString
                    If Not IsDBNull(reader.Item("B16")) Then ReturnVal.PrintInventVch = reader.Item("B16").ToString
                    If Not IsDBNull(reader.Item("B17")) Then ReturnVal.PrintSaleInvVch = reader.Item("B17").ToString
                    If Not IsDBNull(reader.Item("B18")) Then ReturnVal.PrintBarcode = reader.Item("B18").ToString
                    If Not IsDBNull(reader.Item("B19")) Then ReturnVal.EnableSettlement = reader.Item("B19").ToString
                    ' The POS switch and the POS sub-record settings are read independently.
                    ' Nothing here checks that EnablePOS is on before the POS details are filled.
                    If Not IsDBNull(reader.Item("B21")) Then ReturnVal.EnablePOS = reader.Item("B21").ToString
                    If Not IsDBNull(reader.Item("B22")) Then ReturnVal.AutoCalculateQty = reader.Item("B22").ToString
                    If Not IsDBNull(reader.Item("B23")) Then ReturnVal.AskSaveVch = reader.Item("B23").ToString
                    If Not IsDBNull(reader.Item("B24")) Then ReturnVal.udtPOSSetting.DisableBillSundry = reader.Item("B24").ToString
                    ' B25 to B28 switch the weigh-machine features. The serial port details for
                    ' the machine (device, baud rate, parity, port) are read later from
                    ' SeriesConfig.
                    If Not IsDBNull(reader.Item("B25")) Then ReturnVal.EnableWeighMachineConfig = reader.Item("B25").ToString
                    If Not IsDBNull(reader.Item("B26")) Then ReturnVal.udtWeighMachineConfigDet.EnableDTR = reader.Item("B26").ToString
                    If Not IsDBNull(reader.Item("B27")) Then ReturnVal.udtWeighMachineConfigDet.EnableRTS = reader.Item("B27").ToString
                    If Not IsDBNull(reader.Item("B28")) Then ReturnVal.EnableWeighBridgeIntegration = reader.Item("B28").ToString
                    If Not IsDBNull(reader.Item("B33")) Then ReturnVal.ItmDiscount = reader.Item("B33").ToString
                    ' B34 feeds two members of the additional-field sub-record, so both always
                    ' hold the same value after this row.
                    If Not IsDBNull(reader.Item("B34")) Then ReturnVal.udtMasterConfigAddFld.ShowInItmMasterAddField = reader.Item("B34").ToString
                    If Not IsDBNull(reader.Item("B34")) Then ReturnVal.udtMasterConfigAddFld.ShowInItmMaster = reader.Item("B34").ToString

                    ' The description-field group takes its show-in-item-master switch from B35,
                    ' separate from the additional-field group's B34.
                    If Not IsDBNull(reader.Item("B35")) Then ReturnVal.udtMasterConfigDesFld.ShowInItmMaster = reader.Item("B35").ToString

                    If Not IsDBNull(reader.Item("B36")) Then ReturnVal.udtVchudtVchRoundOffDetail.RoundedAskBefore = reader.Item("B36").ToString
                    If Not IsDBNull(reader.Item("B37")) Then ReturnVal.ShowItemGrp = reader.Item("B37").ToString
                    If Not IsDBNull(reader.Item("B38")) Then ReturnVal.udtPOSSetting.NarrationRequire = reader.Item("B38").ToString
                    If Not IsDBNull(reader.Item("B39")) Then ReturnVal.udtPOSSetting.PickBarcode = reader.Item("B39").ToString
                    If Not IsDBNull(reader.Item("B40")) Then ReturnVal.udtPOSSetting.PickBatch = reader.Item("B40").ToString
                    If Not IsDBNull(reader.Item("B41")) Then ReturnVal.udtPOSSetting.PickSerial = reader.Item("B41").ToString
                    If Not IsDBNull(reader.Item("B42")) Then ReturnVal.udtPOSSetting.PickParameter = reader.Item("B42").ToString
                    If Not IsDBNull(reader.Item("B43")) Then ReturnVal.udtPOSSetting.PickSalesMan = reader.Item("B43").ToString
                    If Not IsDBNull(reader.Item("B44")) Then ReturnVal.udtPOSSetting.ConsolidateItem = reader.Item("B44").ToString
                    If Not IsDBNull(reader.Item("B45")) Then ReturnVal.udtPOSSetting.AutoInsertBSun = reader.Item("B45").ToString
                    ' d1 and D2 are the only D columns read, and G15 to G20 give the three
                    ' salesman default-type and field-type pairs.
                    If Not IsDBNull(reader.Item("d1")) Then ReturnVal.udtPOSSetting.NarrationRequire2 = reader.Item("d1").ToString
                    If Not IsDBNull(reader.Item("D2")) Then ReturnVal.udtConfigImageInfo.VchImage = reader.Item("D2").ToString
                    If Not IsDBNull(reader.Item("G15")) Then ReturnVal.udtPOSSetting.SalesManDefType1 = reader.Item("G15").ToString
                    If Not IsDBNull(reader.Item("G16")) Then ReturnVal.udtPOSSetting.SalesManDefType2 = reader.Item("G16").ToString
                    If Not IsDBNull(reader.Item("G17")) Then ReturnVal.udtPOSSetting.SalesManDefType3 = reader.Item("G17").ToString
                    If Not IsDBNull(reader.Item("G18")) Then ReturnVal.udtPOSSetting.SalesManFldType1 = reader.Item("G18").ToString
                    If Not IsDBNull(reader.Item("G19")) Then ReturnVal.udtPOSSetting.SalesManFldType2 = reader.Item("G19").ToString
                    If Not IsDBNull(reader.Item("G20")) Then ReturnVal.udtPOSSetting.SalesManFldType3 = reader.Item("G20").ToString

                End While
            End Using
        Catch ex As Exception
            ' Only the message is written to the console, and the stack trace is dropped. Fields
            ' already assigned from the failing row stay in ReturnVal, and execution continues
            ' with SeriesVchNoConf.
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        ' Numbering can be set per year. This query selects the row for this series and
        ' CurrentYear; for example, SeriesCode 15 and CurrentYear 2 select SeriesCode = 15 and
        ' Year1 = 2. Its values replace the Master1 numbering defaults read above.
        Str = "SELECT *  FROM SeriesVchNoConf where SeriesCode = " & SeriesCode & " and  Year1= " & CurrentYear & ""

        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try
            ' Uses a differently named reader variable, but it shares the same command and
            ' connection pattern and is likewise closed by its Using before the next query runs.
            Using Seriesreader As IDataReader = cmd.ExecuteReader()
                While Seriesreader.Read()
                    ' Each non-null column here overwrites the value Master1 supplied, so a
                    ' per-year setting takes priority over the series default. A null column
                    ' leaves the Master1 value in place, which lets a year row override only some
                    ' settings.
                    If Not IsDBNull(Seriesreader.Item("B1")) Then ReturnVal.SpcEndNo = Seriesreader.Item("B1").ToString
                    If Not IsDBNull(Seriesreader.Item("B2")) Then ReturnVal.MaintainBook = Seriesreader.Item("B2").ToString
                    If Not IsDBNull(Seriesreader.Item("B3")) Then ReturnVal.Fixlen = Seriesreader.Item("B3").ToString
                    If Not IsDBNull(Seriesreader.Item("T1")) Then ReturnVal.Separator = Seriesreader.Item("T1").ToString
                    If Not IsDBNull(Seriesreader.Item("T2")) Then ReturnVal.Prefix = Seriesreader.Item("T2").ToString
                    If Not IsDBNull(Seriesreader.Item("T3")) Then ReturnVal.Suffix = Seriesreader.Item("T3").ToString
                    If Not IsDBNull(Seriesreader.Item("T4")) Then ReturnVal.WarningMsg = Seriesreader.Item("T4").ToString
                    ' T5 and T6 both target PaddingChr, so T6 wins when it is not null. With T5
                    ' "0" and T6 null, the result is "0"; with both set, it is T6.
                    If Not IsDBNull(Seriesreader.Item("T5")) Then ReturnVal.PaddingChr = Seriesreader.Item("T5").ToString
                    If Not IsDBNull(Seriesreader.Item("T6")) Then ReturnVal.PaddingChr = Seriesreader.Item("T6").ToString
                    ' The V numbering is shifted relative to Master1: V1 here corresponds to
                    ' Master1 V3, and so on up to V10 here, which corresponds to Master1 V13
                    ' (TotalLen).
                    If Not IsDBNull(Seriesreader.Item("V1")) Then ReturnVal.NumberType = Seriesreader.Item("V1").ToString
                    If Not IsDBNull(Seriesreader.Item("V2")) Then ReturnVal.DuplicateVch = Seriesreader.Item("V2").ToString
                    If Not IsDBNull(Seriesreader.Item("V3")) Then ReturnVal.BlankVch = Seriesreader.Item("V3").ToString
                    If Not IsDBNull(Seriesreader.Item("V4")) Then ReturnVal.RenumFrequency = Seriesreader.Item("V4").ToString
                    If Not IsDBNull(Seriesreader.Item("V5")) Then ReturnVal.EmbYear = Seriesreader.Item("V5").ToString
                    If Not IsDBNull(Seriesreader.Item("V6")) Then ReturnVal.StartingNo = Seriesreader.Item("V6").ToString
                    If Not IsDBNull(Seriesreader.Item("V7")) Then ReturnVal.EndingNo = Seriesreader.Item("V7").ToString
                    If Not IsDBNull(Seriesreader.Item("V8")) Then ReturnVal.WarningBefore = Seriesreader.Item("V8").ToString
                    If Not IsDBNull(Seriesreader.Item("V9")) Then ReturnVal.BookSize = Seriesreader.Item("V9").ToString
                    If Not IsDBNull(Seriesreader.Item("V10")) Then ReturnVal.TotalLen = Seriesreader.Item("V10").ToString
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        ' SeriesConfig holds the print, settlement, QC, job-card, packing, copy-voucher,
        ' weigh-machine and zero-validation settings. It also overrides a few account-creation and
        ' blank-default fields that Master1 already set.
        Str = "SELECT *  FROM SeriesConfig where Code = " & SeriesCode & " "
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()

                    ' v1 gives how many print formats are in use, v2 to v6 the five format names,
                    ' and V7 to V11 the copy counts for those same five slots.
                    If Not IsDBNull(reader.Item("v1")) Then ReturnVal.udtConfigPrintOpt.NoOfFormat = reader.Item("v1").ToString
                    If Not IsDBNull(reader.Item("v2")) Then ReturnVal.udtConfigPrintOpt.FormatName1 = reader.Item("v2").ToString
                    If Not IsDBNull(reader.Item("v3")) Then ReturnVal.udtConfigPrintOpt.FormatName2 = reader.Item("v3").ToString
                    If Not IsDBNull(reader.Item("v4")) Then ReturnVal.udtConfigPrintOpt.FormatName3 = reader.Item("v4").ToString
                    If Not IsDBNull(reader.Item("v5")) Then ReturnVal.udtConfigPrintOpt.FormatName4 = reader.Item("v5").ToString
                    If Not IsDBNull(reader.Item("v6")) Then ReturnVal.udtConfigPrintOpt.FormatName5 = reader.Item("v6").ToString
                    If Not IsDBNull(reader.Item("V7")) Then ReturnVal.udtConfigPrintOpt.NumberCopies1 = reader.Item("V7").ToString
                    If Not IsDBNull(reader.Item("v8")) Then ReturnVal.udtConfigPrintOpt.NumberCopies2 = reader.Item("v8").ToString
                    If Not IsDBNull(reader.Item("v9")) Then ReturnVal.udtConfigPrintOpt.NumberCopies3 = reader.Item("v9").ToString
                    If Not IsDBNull(reader.Item("v10")) Then ReturnVal.udtConfigPrintOpt.NumberCopies4 = reader.Item("v10").ToString
                    If Not IsDBNull(reader.Item("V11")) Then ReturnVal.udtConfigPrintOpt.NumberCopies5 = reader.Item("V11").ToString
                    If Not IsDBNull(reader.Item("v12")) Then ReturnVal.udtConfigPrtAcc.FormatName = reader.Item("v12").ToString
                    If Not IsDBNull(reader.Item("V13")) Then ReturnVal.udtConfigPrtAcc.NumberCopies = reader.Item("V13").ToString
                    If Not IsDBNull(reader.Item("v14")) Then ReturnVal.udtConfigPrtInv.FormatName = reader.Item("v14").ToString
                    If Not IsDBNull(reader.Item("V15")) Then ReturnVal.udtConfigPrtInv.NumberCopies = reader.Item("V15").ToString
                    ' These replace the blank-default values taken from Master1 v67 and V68
                    ' whenever they are not null here.
                    If Not IsDBNull(reader.Item("V16")) Then ReturnVal.udtMasterConfigDesFld.BlankDefValue = reader.Item("V16").ToString
                    If Not IsDBNull(reader.Item("V17")) Then ReturnVal.udtMasterConfigAddFld.BlankDefValue = reader.Item("V17").ToString
                    ' V18 to V30 give the settlement accounts for cash, ten card slots, cheque and
                    ' cash credit. B35 onward give the matching enable, change-in-voucher and
                    ' narration switches, and T1 to T12 give the captions.
                    If Not IsDBNull(reader.Item("V18")) Then ReturnVal.udtConfigEnaSettle.AccountCash = reader.Item("V18").ToString
                    If Not IsDBNull(reader.Item("V19")) Then ReturnVal.udtConfigEnaSettle.AccountCard1 = reader.Item("V19").ToString
                    If Not IsDBNull(reader.Item("V20")) Then ReturnVal.udtConfigEnaSettle.AccountCard2 = reader.Item("V20").ToString
                    If Not IsDBNull(reader.Item("V21")) Then ReturnVal.udtConfigEnaSettle.AccountCard3 = reader.Item("V21").ToString
                    If Not IsDBNull(reader.Item("V22")) Then ReturnVal.udtConfigEnaSettle.AccountCard4 = reader.Item("V22").ToString
                    If Not IsDBNull(reader.Item("V23")) Then ReturnVal.udtConfigEnaSettle.AccountCard5 = reader.Item("V23").ToString
                    If Not IsDBNull(reader.Item("V24")) Then ReturnVal.udtConfigEnaSettle.AccountCard6 = reader.Item("V24").ToString
                    If Not IsDBNull(reader.Item("V25")) Then ReturnVal.udtConfigEnaSettle.AccountCard7 = reader.Item("V25").ToString
                    If Not IsDBNull(reader.Item("V26")) Then ReturnVal.udtConfigEnaSettle.AccountCard8 = reader.Item("V26").ToString
                    If Not IsDBNull(reader.Item("V27")) Then ReturnVal.udtConfigEnaSettle.AccountCard9 = reader.Item("V27").ToString
                    If Not IsDBNull(reader.Item("V28")) Then ReturnVal.udtConfigEnaSettle.AccountCard10 = reader.Item("V28").ToString
                    If Not IsDBNull(reader.Item("V29")) Then ReturnVal.udtConfigEnaSettle.AccountCheque = reader.Item("V29").ToString
                    If Not IsDBNull(reader.Item("V30")) Then ReturnVal.udtConfigEnaSettle.AccountCashCredit = reader.Item("V30").ToString
                    ' v31 to v34 replace the account-creation settings read from Master1 v63 to
                    ' v66.
                    If Not IsDBNull(reader.Item("v31")) Then ReturnVal.udtMConfigAccCreationFld.NumberOtherFields = reader.Item("v31").ToString
                    If Not IsDBNull(reader.Item("v32")) Then ReturnVal.udtMConfigAccCreationFld.KeyField = reader.Item("v32").ToString
                    If Not IsDBNull(reader.Item("v33")) Then ReturnVal.udtMConfigAccCreationFld.MasterCreated = reader.Item("v33").ToString
                    If Not IsDBNull(reader.Item("v34")) Then ReturnVal.udtMConfigAccCreationFld.MasterGroup = reader.Item("v34").ToString
                    If Not IsDBNull(reader.Item("V36")) Then ReturnVal.udtConfigNotationalDetails.NotionalCalOn = reader.Item("V36").ToString
                    If Not IsDBNull(reader.Item("V37")) Then ReturnVal.udtConfigNotationalDetails.NotionalNature = reader.Item("V37").ToString
                    If Not IsDBNull(reader.Item("V38")) Then ReturnVal.udtMConfigAccCreationFld.FormCreation = reader.Item("V38").ToString
                    If Not IsDBNull(reader.Item("V39")) Then ReturnVal.udtPOSSetting.VchModeDefType = reader.Item("V39").ToString
                    If Not IsDBNull(reader.Item("V40")) Then ReturnVal.udtPOSSetting.VchModeFldType = reader.Item("V40").ToString

                    If Not IsDBNull(reader.Item("V41")) Then ReturnVal.udtPOSSetting.ProcessFldType = reader.Item("V41").ToString
                    If Not IsDBNull(reader.Item("V42")) Then ReturnVal.udtPOSSetting.ProcessDefType = reader.Item("V42").ToString
                    If Not IsDBNull(reader.Item("V43")) Then ReturnVal.udtPOSSetting.TargetMCType = reader.Item("V43").ToString
                    If Not IsDBNull(reader.Item("V44")) Then ReturnVal.udtPOSSetting.TargetMCDefType = reader.Item("V44").ToString
                    ' V45 to V56 give, for rejected, shorted, rework and accepted material, the
                    ' action to take and its material centre, plus the target series where one is
                    ' stored.
                    If Not IsDBNull(reader.Item("V45")) Then ReturnVal.udtConfigVchQCDet.ActionForRejected = reader.Item("V45").ToString
                    If Not IsDBNull(reader.Item("V46")) Then ReturnVal.udtConfigVchQCDet.MCForRejected = reader.Item("V46").ToString
                    If Not IsDBNull(reader.Item("V47")) Then ReturnVal.udtConfigVchQCDet.SeriesForRejected = reader.Item("V47").ToString
                    If Not IsDBNull(reader.Item("V48")) Then ReturnVal.udtConfigVchQCDet.ActionForShorted = reader.Item("V48").ToString
                    If Not IsDBNull(reader.Item("V49")) Then ReturnVal.udtConfigVchQCDet.MCForShorted = reader.Item("V49").ToString
                    If Not IsDBNull(reader.Item("V50")) Then ReturnVal.udtConfigVchQCDet.SeriesForShorted = reader.Item("V50").ToString
                    If Not IsDBNull(reader.Item("V51")) Then ReturnVal.udtConfigVchQCDet.ActionForReWork = reader.Item("V51").ToString
                    If Not IsDBNull(reader.Item("V52")) Then ReturnVal.udtConfigVchQCDet.MCForReWork = reader.Item("V52").ToString
                    If Not IsDBNull(reader.Item("V53")) Then ReturnVal.udtConfigVchQCDet.ActionForAcceptedMaterial = reader.Item("V53").ToString
                    If Not IsDBNull(reader.Item("V54")) Then ReturnVal.udtConfigVchQCDet.MCForAcceptedMaterial = reader.Item("V54").ToString
                    If Not IsDBNull(reader.Item("V55")) Then ReturnVal.udtConfigVchQCDet.SeriesForReWork = reader.Item("V55").ToString
                    If Not IsDBNull(reader.Item("V56")) Then ReturnVal.udtConfigVchQCDet.SeriesForAcceptedMaterial = reader.Item("V56").ToString
                    If Not IsDBNull(reader.Item("V57")) Then ReturnVal.udtPOSSetting.QtyFldType = reader.Item("V57").ToString
                    If Not IsDBNull(reader.Item("V58")) Then ReturnVal.udtConfigVchOpenJobCardDet.AllocationFirstStageRawMaterial = reader.Item("V58").ToString
                    If Not IsDBNull(reader.Item("V59")) Then ReturnVal.udtConfigVchOpenJobCardDet.AllocationFirstStageRawMaterialSeries = reader.Item("V59").ToString
                    If Not IsDBNull(reader.Item("V60")) Then ReturnVal.udtPackGrossWeightDet.PackMaterialUnit = reader.Item("V60").ToString
                    If Not IsDBNull(reader.Item("V61")) Then ReturnVal.udtPackGrossWeightDet.PackQtyUnit = reader.Item("V61").ToString
                    If Not IsDBNull(reader.Item("V62")) Then ReturnVal.udtPackGrossWeightDet.GrossOperator = reader.Item("V62").ToString
                    If Not IsDBNull(reader.Item("V63")) Then ReturnVal.udtConfigCopyVchDataDet.VchType = reader.Item("V63").ToString
                    If Not IsDBNull(reader.Item("V64")) Then ReturnVal.udtConfigCopyVchDataDet.VchSeries = reader.Item("V64").ToString
                    If Not IsDBNull(reader.Item("V65")) Then ReturnVal.udtConfigCopyVchDataDet.VchMode = reader.Item("V65").ToString
                    If Not IsDBNull(reader.Item("V66")) Then ReturnVal.udtConfigCopyVchDataDet.VchModeType = reader.Item("V66").ToString
                    ' V67 to V75 and T37 describe the weigh-machine serial connection: device,
                    ' baud rate, data bits, parity, stop bits, handshake, timeout, post-close
                    ' delay and port. The DTR and RTS switches came from Master1 B26 and B27.
                    If Not IsDBNull(reader.Item("V67")) Then ReturnVal.udtWeighMachineConfigDet.DeviceType = reader.Item("V67").ToString
                    If Not IsDBNull(reader.Item("V68")) Then ReturnVal.udtWeighMachineConfigDet.DeviceName = reader.Item("V68").ToString
                    If Not IsDBNull(reader.Item("V69")) Then ReturnVal.udtWeighMachineConfigDet.BaudRate = reader.Item("V69").ToString

                    If Not IsDBNull(reader.Item("V70")) Then ReturnVal.udtWeighMachineConfigDet.DataBits = reader.Item("V70").ToString
                    If Not IsDBNull(reader.Item("V71")) Then ReturnVal.udtWeighMachineConfigDet.Parity = reader.Item("V71").ToString
                    If Not IsDBNull(reader.Item("V72")) Then ReturnVal.udtWeighMachineConfigDet.StopBits = reader.Item("V72").ToString
                    If Not IsDBNull(reader.Item("V73")) Then ReturnVal.udtWeighMachineConfigDet.HandShake = reader.Item("V73").ToString
                    If Not IsDBNull(reader.Item("V74")) Then ReturnVal.udtWeighMachineConfigDet.TimeOut = reader.Item("V74").ToString
                    If Not IsDBNull(reader.Item("V75")) Then ReturnVal.udtWeighMachineConfigDet.DelayAfterPortClose = reader.Item("V75").ToString
                    ' In this table B1 to B6 mean zero-value validation. They are unrelated to the
                    ' numbering switches that Master1 and SeriesVchNoConf store under the same
                    ' column names.
                    If Not IsDBNull(reader.Item("B1")) Then ReturnVal.udtConfigZeroValid.ZeroItemMainQty = reader.Item("B1").ToString
                    If Not IsDBNull(reader.Item("B2")) Then ReturnVal.udtConfigZeroValid.ZeroItemMainPrice = reader.Item("B2").ToString
                    If Not IsDBNull(reader.Item("B3")) Then ReturnVal.udtConfigZeroValid.ZeroItemMainAmount = reader.Item("B3").ToString
                    If Not IsDBNull(reader.Item("B4")) Then ReturnVal.udtConfigZeroValid.ZeroVchQty = reader.Item("B4").ToString
                    If Not IsDBNull(reader.Item("B5")) Then ReturnVal.udtConfigZeroValid.ZeroVchAmt = reader.Item("B5").ToString
                    If Not IsDBNull(reader.Item("B6")) Then ReturnVal.ConfigZeroValidation = reader.Item("B6").ToString
                    ' B7 to B26 give per-format print behaviour for the five format slots: prompt
                    ' after save, show print option, special default copies and whether copies can
                    ' be changed. B27 to B34 give the same four switches for the accounting and
                    ' inventory print settings.
                    If Not IsDBNull(reader.Item("B7")) Then ReturnVal.udtConfigPrintOpt.PromptAftSave1 = reader.Item("B7").ToString
                    If Not IsDBNull(reader.Item("B8")) Then ReturnVal.udtConfigPrintOpt.PromptAftSave2 = reader.Item("B8").ToString
                    If Not IsDBNull(reader.Item("B9")) Then ReturnVal.udtConfigPrintOpt.PromptAftSave3 = reader.Item("B9").ToString
                    If Not IsDBNull(reader.Item("B10")) Then ReturnVal.udtConfigPrintOpt.PromptAftSave4 = reader.Item("B10").ToString
                    If Not IsDBNull(reader.Item("B11")) Then ReturnVal.udtConfigPrintOpt.PromptAftSave5 = reader.Item("B11").ToString
                    If Not IsDBNull(reader.Item("B12")) Then ReturnVal.udtConfigPrintOpt.ShowPrintOption1 = reader.Item("B12").ToString
                    If Not IsDBNull(reader.Item("B13")) Then ReturnVal.udtConfigPrintOpt.ShowPrintOption2 = reader.Item("B13").ToString
                    If Not IsDBNull(reader.Item("B14")) Then ReturnVal.udtConfigPrintOpt.ShowPrintOption3 = reader.Item("B14").ToString
                    If Not IsDBNull(reader.Item("B15")) Then ReturnVal.udtConfigPrintOpt.ShowPrintOption4 = reader.Item("B15").ToString
                    If Not IsDBNull(reader.Item("B16")) Then ReturnVal.udtConfigPrintOpt.ShowPrintOption5 = reader.Item("B16").ToString
                    If Not IsDBNull(reader.Item("B17")) Then ReturnVal.udtConfigPrintOpt.SpcDefNoofCopies1 = reader.Item("B17").ToString
                    If Not IsDBNull(reader.Item("B18")) Then ReturnVal.udtConfigPrintOpt.SpcDefNoofCopies2 = reader.Item("B18").ToString
                    If Not IsDBNull(reader.Item("B19")) Then ReturnVal.udtConfigPrintOpt.SpcDefNoofCopies3 = reader.Item("B19").ToString
                    If Not IsDBNull(reader.Item("B20")) Then ReturnVal.udtConfigPrintOpt.SpcDefNoofCopies4 = reader.Item("B20").ToString
                    If Not IsDBNull(reader.Item("B21")) Then ReturnVal.udtConfigPrintOpt.SpcDefNoofCopies5 = reader.Item("B21").ToString
                    If Not IsDBNull(reader.Item("B22")) Then ReturnVal.udtConfigPrintOpt.CanChangeCopies1 = reader.Item("B22").ToString
                    If Not IsDBNull(reader.Item("B23")) Then ReturnVal.udtConfigPrintOpt.CanChangeCopies2 = reader.Item("B23").ToString
                    If Not IsDBNull(reader.Item("B24")) Then ReturnVal.udtConfigPrintOpt.CanChangeCopies3 = reader.Item("B24").ToString
                    If Not IsDBNull(reader.Item("B25")) Then ReturnVal.udtConfigPrintOpt.CanChangeCopies4 = reader.Item("B25").ToString
                    If Not IsDBNull(reader.Item("B26")) Then ReturnVal.udtConfigPrintOpt.CanChangeCopies5 = reader.Item("B26").ToString
                    If Not IsDBNull(reader.Item("B27")) Then ReturnVal.udtConfigPrtAcc.PromptAftSave = reader.Item("B27").ToString
                    If Not IsDBNull(reader.Item("B28")) Then ReturnVal.udtConfigPrtAcc.ShowPrintOption = reader.Item("B28").ToString
                    If Not IsDBNull(reader.Item("B29")) Then ReturnVal.udtConfigPrtAcc.SpcDefNoofCopies = reader.Item("B29").ToString
                    If Not IsDBNull(reader.Item("B30")) Then ReturnVal.udtConfigPrtAcc.CanChangeCopies = reader.Item("B30").ToString
                    If Not IsDBNull(reader.Item("B31")) Then ReturnVal.udtConfigPrtInv.PromptAftSave = reader.Item("B31").ToString
                    If Not IsDBNull(reader.Item("B32")) Then ReturnVal.udtConfigPrtInv.ShowPrintOption = reader.Item("B32").ToString
                    If Not IsDBNull(reader.Item("B33")) Then ReturnVal.udtConfigPrtInv.SpcDefNoofCopies = reader.Item("B33").ToString
                    If Not IsDBNull(reader.Item("B34")) Then ReturnVal.udtConfigPrtInv.CanChangeCopies = reader.Item("B34").ToString
                    If Not IsDBNull(reader.Item("B35")) Then ReturnVal.udtConfigEnaSettle.EnableCash = reader.Item("B35").ToString
                    If Not IsDBNull(reader.Item("B36")) Then ReturnVal.udtConfigEnaSettle.EnableCard1 = reader.Item("B36").ToString
                    If Not IsDBNull(reader.Item("B37")) Then ReturnVal.udtConfigEnaSettle.EnableCard2 = reader.Item("B37").ToString
                    If Not IsDBNull(reader.Item("B38")) Then ReturnVal.udtConfigEnaSettle.EnableCard3 = reader.Item("B38").ToString
                    If Not IsDBNull(reader.Item("B39")) Then ReturnVal.udtConfigEnaSettle.EnableCard4 = reader.Item("B39").ToString
                    If Not IsDBNull(reader.Item("B40")) Then ReturnVal.udtConfigEnaSettle.EnableCard5 = reader.Item("B40").ToString
                    If Not IsDBNull(reader.Item("B41")) Then ReturnVal.udtConfigEnaSettle.EnableCard6 = reader.Item("B41").ToString
                    If Not IsDBNull(reader.Item("B42")) Then ReturnVal.udtConfigEnaSettle.EnableCard7 = reader.Item("B42").ToString
                    If Not IsDBNull(reader.Item("B43")) Then ReturnVal.udtConfigEnaSettle.EnableCard8 = reader.Item("B43").ToString
                    If Not IsDBNull(reader.Item("B44")) Then ReturnVal.udtConfigEnaSettle.EnableCard9 = reader.Item("B44").ToString
                    If Not IsDBNull(reader.Item("B45")) Then ReturnVal.udtConfigEnaSettle.EnableCard10 = reader.Item("B45").ToString
                    If Not IsDBNull(reader.Item("B46")) Then ReturnVal.udtConfigEnaSettle.EnableCheque = reader.Item("B46").ToString
                    If Not IsDBNull(reader.Item("B47")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCash = reader.Item("B47").ToString
                    If Not IsDBNull(reader.Item("B48")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard1 = reader.Item("B48").ToString
                    If Not IsDBNull(reader.Item("B49")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard2 = reader.Item("B49").ToString
                    If Not IsDBNull(reader.Item("B50")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard3 = reader.Item("B50").ToString
                    If Not IsDBNull(reader.Item("B51")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard4 = reader.Item("B51").ToString
                    If Not IsDBNull(reader.Item("B52")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard5 = reader.Item("B52").ToString
                    If Not IsDBNull(reader.Item("B53")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard6 = reader.Item("B53").ToString
                    If Not IsDBNull(reader.Item("B54")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard7 = reader.Item("B54").ToString
                    If Not IsDBNull(reader.Item("B55")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard8 = reader.Item("B55").ToString
                    If Not IsDBNull(reader.Item("B56")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard9 = reader.Item("B56").ToString
                    If Not IsDBNull(reader.Item("B57")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCard10 = reader.Item("B57").ToString
                    If Not IsDBNull(reader.Item("B58")) Then ReturnVal.udtConfigEnaSettle.ChangeInVchCheque = reader.Item("B58").ToString
                    If Not IsDBNull(reader.Item("B59")) Then ReturnVal.udtConfigEnaSettle.EnableCashCredit = reader.Item("B59").ToString
                    If Not IsDBNull(reader.Item("B61")) Then ReturnVal.udtMasterConfigAddFld.EnableMultiline = reader.Item("B61").ToString
                    If Not IsDBNull(reader.Item("B62")) Then ReturnVal.EnableCashTender = reader.Item("B62").ToString
                    If Not IsDBNull(reader.Item("B63")) Then ReturnVal.udtMConfigAccCreationFld.EnableSettlementInfo = reader.Item("B63").ToString
                    If Not IsDBNull(reader.Item("B64")) Then ReturnVal.udtMConfigAccCreationFld.EnableCopyAliasMob = reader.Item("B64").ToString
                    If Not IsDBNull(reader.Item("B65")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCash = reader.Item("B65").ToString
                    If Not IsDBNull(reader.Item("B66")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard1 = reader.Item("B66").ToString
                    If Not IsDBNull(reader.Item("B67")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard2 = reader.Item("B67").ToString
                    If Not IsDBNull(reader.Item("B68")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard3 = reader.Item("B68").ToString
                    If Not IsDBNull(reader.Item("B69")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard4 = reader.Item("B69").ToString
                    If Not IsDBNull(reader.Item("B70")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard5 = reader.Item("B70").ToString
                    If Not IsDBNull(reader.Item("B71")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard6 = reader.Item("B71").ToString
                    If Not IsDBNull(reader.Item("B72")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard7 = reader.Item("B72").ToString
                    If Not IsDBNull(reader.Item("B73")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard8 = reader.Item("B73").ToString
                    If Not IsDBNull(reader.Item("B74")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard9 = reader.Item("B74").ToString
                    If Not IsDBNull(reader.Item("B75")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCard10 = reader.Item("B75").ToString
                    If Not IsDBNull(reader.Item("B76")) Then ReturnVal.udtConfigEnaSettle.EnableNarrCheque = reader.Item("B76").ToString
                    If Not IsDBNull(reader.Item("B77")) Then ReturnVal.udtConfigEnaSettle.EnableShowCashSettlement = reader.Item("B77").ToString
                    If Not IsDBNull(reader.Item("B78")) Then ReturnVal.udtConfigEnaSettle.EnableShowCreditSettlement = reader.Item("B78").ToString
                    If Not IsDBNull(reader.Item("B80")) Then ReturnVal.EnableNotes = reader.Item("B80").ToString
                    If Not IsDBNull(reader.Item("B81")) Then ReturnVal.udtConfigNotationalDetails.EffectOfCostInVch = reader.Item("B81").ToString
                    If Not IsDBNull(reader.Item("B82")) Then ReturnVal.EnableBankInstrument = reader.Item("B82").ToString
                    If Not IsDBNull(reader.Item("B83")) Then ReturnVal.udtConfigEnaSettle.EnableSettlementPartyAccount = reader.Item("B83").ToString
                    If Not IsDBNull(reader.Item("B84")) Then ReturnVal.EnableAccountPostForLabourCharge = reader.Item("B84").ToString
                    ' B85 and B86 must be read before the voucher-type check below, which can
                    ' force them off. Reading them after that check would undo the override.
                    If Not IsDBNull(reader.Item("B85")) Then ReturnVal.EnableEInvoice = reader.Item("B85").ToString
                    If Not IsDBNull(reader.Item("B86")) Then ReturnVal.EnableEWayBill = reader.Item("B86").ToString
                    If Not IsDBNull(reader.Item("B87")) Then ReturnVal.EnableQC = reader.Item("B87").ToString
                    If Not IsDBNull(reader.Item("B88")) Then ReturnVal.ConsolidateItemPendingRef = reader.Item("B88").ToString
                    If Not IsDBNull(reader.Item("B89")) Then ReturnVal.EnableJobCardNo = reader.Item("B89").ToString

                    If Not IsDBNull(reader.Item("B90")) Then ReturnVal.EnableAllocationFirstStageRawMaterial = reader.Item("B90").ToString

                    ' Forces e-invoice and e-way bill off for voucher types listed in the
                    ' branches, based on the Vtype read from Master1. For example, if Vtype equals
                    ' SALE_ORDER and B85 was true, EnableEInvoice ends up False. The branch
                    ' containing MATERIAL_ISSUE clears only EnableEInvoice, and the
                    ' DR_NOTE/CR_NOTE branch clears only EnableEWayBill. A type in none of the
                    ' lists keeps the stored values. The check runs once per row, after that row's
                    ' B85 and B86.
                    If Vtype = SALE_QUOTATION Or Vtype = SALE_ORDER Or Vtype = PURCHASE_QUOTATION Or Vtype = PURCHASE_ORDER Or Vtype = 44 Then

                        ReturnVal.EnableEInvoice = False

                        ReturnVal.EnableEWayBill = False

                    ElseIf Vtype = Gate_Pass_Out Or Vtype = Gate_Pass_IN Or Vtype = PStk_Verification Or Vtype = RECEIPT Or Vtype = PAYMENT Then

                        ReturnVal.EnableEInvoice = False

                        ReturnVal.EnableEWayBill = False

                    ElseIf Vtype = JOURNAL Or Vtype = CONTRA Or Vtype = 8 Or Vtype = 6 Or Vtype = 43 Then

                        ReturnVal.EnableEInvoice = False

                        ReturnVal.EnableEWayBill = False

                    ElseIf Vtype = 7 Or Vtype = Indent Or Vtype = 42 Or Vtype = Work_Order Or Vtype = Packing_List Then

                        ReturnVal.EnableEInvoice = False

                        ReturnVal.EnableEWayBill = False

                    ElseIf Vtype = MATERIAL_ISSUE Or Vtype = 4 Or Vtype = 2 Or Vtype = PURCHASE_RETURN Or Vtype = 41 Or Vtype = 40 Or Vtype = 5 Then

                        ' In this group the e-way bill flag keeps the value read from B86, and
                        ' only the e-invoice flag is cleared.
                        ReturnVal.EnableEInvoice = False
                    ElseIf Vtype = DR_NOTE Or Vtype = CR_NOTE Then

                        ' For debit and credit notes it is the reverse: EnableEInvoice keeps the
                        ' value from B85, and only the e-way bill flag is cleared.
                        ReturnVal.EnableEWayBill = False

                    End If
                    ' The T1 to T12 captions match the settlement order used above: cash, cards
                    ' one to ten, then cheque.
                    If Not IsDBNull(reader.Item("T1")) Then ReturnVal.udtConfigEnaSettle.CaptionCash = reader.Item("T1").ToString
                    If Not IsDBNull(reader.Item("T2")) Then ReturnVal.udtConfigEnaSettle.CaptionCard1 = reader.Item("T2").ToString
                    If Not IsDBNull(reader.Item("T3")) Then ReturnVal.udtConfigEnaSettle.CaptionCard2 = reader.Item("T3").ToString
                    If Not IsDBNull(reader.Item("T4")) Then ReturnVal.udtConfigEnaSettle.CaptionCard3 = reader.Item("T4").ToString
                    If Not IsDBNull(reader.Item("T5")) Then ReturnVal.udtConfigEnaSettle.CaptionCard4 = reader.Item("T5").ToString
                    If Not IsDBNull(reader.Item("T6")) Then ReturnVal.udtConfigEnaSettle.CaptionCard5 = reader.Item("T6").ToString
                    If Not IsDBNull(reader.Item("T7")) Then ReturnVal.udtConfigEnaSettle.CaptionCard6 = reader.Item("T7").ToString
                    If Not IsDBNull(reader.Item("T8")) Then ReturnVal.udtConfigEnaSettle.CaptionCard7 = reader.Item("T8").ToString
                    If Not IsDBNull(reader.Item("T9")) Then ReturnVal.udtConfigEnaSettle.CaptionCard8 = reader.Item("T9").ToString
                    If Not IsDBNull(reader.Item("T10")) Then ReturnVal.udtConfigEnaSettle.CaptionCard9 = reader.Item("T10").ToString
                    If Not IsDBNull(reader.Item("T11")) Then ReturnVal.udtConfigEnaSettle.CaptionCard10 = reader.Item("T11").ToString
                    If Not IsDBNull(reader.Item("T12")) Then ReturnVal.udtConfigEnaSettle.CaptionCheque = reader.Item("T12").ToString
                    ' T13 to T15 are the account-creation name, alias and print-name formulas. T13
                    ' replaces the formula read from Master1 T36 when it is not null.
                    If Not IsDBNull(reader.Item("T13")) Then ReturnVal.udtMConfigAccCreationFld.FormulaString = reader.Item("T13").ToString
                    If Not IsDBNull(reader.Item("T14")) Then ReturnVal.udtMConfigAccCreationFld.AliasFormulaString = reader.Item("T14").ToString
                    If Not IsDBNull(reader.Item("T15")) Then ReturnVal.udtMConfigAccCreationFld.PrintFormulaString = reader.Item("T15").ToString
                    ' In this table T36 is the account-creation separator and T37 is the
                    ' weigh-machine port. Master1 T36 and T37 feed different fields.
                    If Not IsDBNull(reader.Item("T36")) Then ReturnVal.udtMConfigAccCreationFld.Seprater = reader.Item("T36").ToString
                    If Not IsDBNull(reader.Item("T37")) Then ReturnVal.udtWeighMachineConfigDet.PortNo = reader.Item("T37").ToString
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        ' SeriesConfig2 holds the SMS and e-mail output formats, split-voucher rules, live-image
        ' connections and a few further POS switches.
        Str = "SELECT *  FROM SeriesConfig2 where Code = " & SeriesCode & " "
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()



                    ' The SMS settings repeat the print layout: v1 gives the number of formats in
                    ' use, v2 to v6 the five names and v7 to v11 the copies. b1 to b20 give the
                    ' same per-slot switches as the print options.
                    If Not IsDBNull(reader.Item("v1")) Then ReturnVal.udtConfigPrtSMS.NoOfFormat = reader.Item("v1").ToString
                    If Not IsDBNull(reader.Item("v2")) Then ReturnVal.udtConfigPrtSMS.FormatName1 = reader.Item("v2").ToString
                    If Not IsDBNull(reader.Item("v3")) Then ReturnVal.udtConfigPrtSMS.FormatName2 = reader.Item("v3").ToString
                    If Not IsDBNull(reader.Item("v4")) Then ReturnVal.udtConfigPrtSMS.FormatName3 = reader.Item("v4").ToString
                    If Not IsDBNull(reader.Item("v5")) Then ReturnVal.udtConfigPrtSMS.FormatName4 = reader.Item("v5").ToString
                    If Not IsDBNull(reader.Item("v6")) Then ReturnVal.udtConfigPrtSMS.FormatName5 = reader.Item("v6").ToString
                    If Not IsDBNull(reader.Item("v7")) Then ReturnVal.udtConfigPrtSMS.NumberCopies1 = reader.Item("v7").ToString
                    If Not IsDBNull(reader.Item("v8")) Then ReturnVal.udtConfigPrtSMS.NumberCopies2 = reader.Item("v8").ToString
                    If Not IsDBNull(reader.Item("v9")) Then ReturnVal.udtConfigPrtSMS.NumberCopies3 = reader.Item("v9").ToString
                    If Not IsDBNull(reader.Item("v10")) Then ReturnVal.udtConfigPrtSMS.NumberCopies4 = reader.Item("v10").ToString
                    If Not IsDBNull(reader.Item("v11")) Then ReturnVal.udtConfigPrtSMS.NumberCopies5 = reader.Item("v11").ToString

                    ' The e-mail settings repeat the same layout one block further on: v12 gives
                    ' the count, v13 to v17 the names and v18 to v22 the copies, with b21 to b40
                    ' for the switches.
                    If Not IsDBNull(reader.Item("v12")) Then ReturnVal.udtConfigPrtEMail.NoOfFormat = reader.Item("v12").ToString
                    If Not IsDBNull(reader.Item("v13")) Then ReturnVal.udtConfigPrtEMail.FormatName1 = reader.Item("v13").ToString
                    If Not IsDBNull(reader.Item("v14")) Then ReturnVal.udtConfigPrtEMail.FormatName2 = reader.Item("v14").ToString
                    If Not IsDBNull(reader.Item("v15")) Then ReturnVal.udtConfigPrtEMail.FormatName3 = reader.Item("v15").ToString
                    If Not IsDBNull(reader.Item("v16")) Then ReturnVal.udtConfigPrtEMail.FormatName4 = reader.Item("v16").ToString
                    If Not IsDBNull(reader.Item("v17")) Then ReturnVal.udtConfigPrtEMail.FormatName5 = reader.Item("v17").ToString
                    If Not IsDBNull(reader.Item("v18")) Then ReturnVal.udtConfigPrtEMail.NumberCopies1 = reader.Item("v18").ToString
                    If Not IsDBNull(reader.Item("v19")) Then ReturnVal.udtConfigPrtEMail.NumberCopies2 = reader.Item("v19").ToString
                    If Not IsDBNull(reader.Item("v20")) Then ReturnVal.udtConfigPrtEMail.NumberCopies3 = reader.Item("v20").ToString
                    If Not IsDBNull(reader.Item("v21")) Then ReturnVal.udtConfigPrtEMail.NumberCopies4 = reader.Item("v21").ToString
                    If Not IsDBNull(reader.Item("v22")) Then ReturnVal.udtConfigPrtEMail.NumberCopies5 = reader.Item("v22").ToString
                    If Not IsDBNull(reader.Item("v24")) Then ReturnVal.udtPOSSetting.JobIdField = reader.Item("v24").ToString
                    ' v25 to v35, B50 to B53 and T1 define voucher splitting: activity type,
                    ' action, basis, item group, tax category, field, target voucher and series,
                    ' account range and the split value itself, plus the prompts and whether the
                    ' source is deleted.
                    If Not IsDBNull(reader.Item("v25")) Then ReturnVal.udtConfigSplitVchDet.EnableSplitActivityType = reader.Item("v25").ToString
                    If Not IsDBNull(reader.Item("v26")) Then ReturnVal.udtConfigSplitVchDet.EnableSplitAction = reader.Item("v26").ToString
                    If Not IsDBNull(reader.Item("v27")) Then ReturnVal.udtConfigSplitVchDet.EnableSplitBasis = reader.Item("v27").ToString
                    If Not IsDBNull(reader.Item("v28")) Then ReturnVal.udtConfigSplitVchDet.ItemGrpCode = reader.Item("v28").ToString
                    If Not IsDBNull(reader.Item("v29")) Then ReturnVal.udtConfigSplitVchDet.TaxCategoryCode = reader.Item("v29").ToString
                    If Not IsDBNull(reader.Item("v30")) Then ReturnVal.udtConfigSplitVchDet.FieldNo = reader.Item("v30").ToString
                    If Not IsDBNull(reader.Item("v31")) Then ReturnVal.udtConfigSplitVchDet.TargetVoucher = reader.Item("v31").ToString
                    If Not IsDBNull(reader.Item("v32")) Then ReturnVal.udtConfigSplitVchDet.TargetSeries = reader.Item("v32").ToString
                    If Not IsDBNull(reader.Item("v33")) Then ReturnVal.udtConfigSplitVchDet.EnableAccountRange = reader.Item("v33").ToString
                    If Not IsDBNull(reader.Item("v34")) Then ReturnVal.udtConfigSplitVchDet.AccountCode = reader.Item("v34").ToString
                    If Not IsDBNull(reader.Item("v35")) Then ReturnVal.udtConfigSplitVchDet.AccountGrpCode = reader.Item("v35").ToString
                    If Not IsDBNull(reader.Item("v36")) Then ReturnVal.SideWaysImageSpecify = reader.Item("v36").ToString
                    If Not IsDBNull(reader.Item("v37")) Then ReturnVal.ParaWindowType = reader.Item("v37").ToString
                    If Not IsDBNull(reader.Item("b1")) Then ReturnVal.udtConfigPrtSMS.PromptAftSave1 = reader.Item("b1").ToString
                    If Not IsDBNull(reader.Item("b2")) Then ReturnVal.udtConfigPrtSMS.PromptAftSave2 = reader.Item("b2").ToString
                    If Not IsDBNull(reader.Item("b3")) Then ReturnVal.udtConfigPrtSMS.PromptAftSave3 = reader.Item("b3").ToString
                    If Not IsDBNull(reader.Item("b4")) Then ReturnVal.udtConfigPrtSMS.PromptAftSave4 = reader.Item("b4").ToString
                    If Not IsDBNull(reader.Item("b5")) Then ReturnVal.udtConfigPrtSMS.PromptAftSave5 = reader.Item("b5").ToString
                    If Not IsDBNull(reader.Item("b6")) Then ReturnVal.udtConfigPrtSMS.ShowPrintOption1 = reader.Item("b6").ToString
                    If Not IsDBNull(reader.Item("b7")) Then ReturnVal.udtConfigPrtSMS.ShowPrintOption2 = reader.Item("b7").ToString
                    If Not IsDBNull(reader.Item("b8")) Then ReturnVal.udtConfigPrtSMS.ShowPrintOption3 = reader.Item("b8").ToString
                    If Not IsDBNull(reader.Item("b9")) Then ReturnVal.udtConfigPrtSMS.ShowPrintOption4 = reader.Item("b9").ToString
                    If Not IsDBNull(reader.Item("b10")) Then ReturnVal.udtConfigPrtSMS.ShowPrintOption5 = reader.Item("b10").ToString
                    If Not IsDBNull(reader.Item("b11")) Then ReturnVal.udtConfigPrtSMS.SpcDefNoofCopies1 = reader.Item("b11").ToString
                    If Not IsDBNull(reader.Item("b12")) Then ReturnVal.udtConfigPrtSMS.SpcDefNoofCopies2 = reader.Item("b12").ToString
                    If Not IsDBNull(reader.Item("b13")) Then ReturnVal.udtConfigPrtSMS.SpcDefNoofCopies3 = reader.Item("b13").ToString
                    If Not IsDBNull(reader.Item("b14")) Then ReturnVal.udtConfigPrtSMS.SpcDefNoofCopies4 = reader.Item("b14").ToString
                    If Not IsDBNull(reader.Item("b15")) Then ReturnVal.udtConfigPrtSMS.SpcDefNoofCopies5 = reader.Item("b15").ToString
                    If Not IsDBNull(reader.Item("b16")) Then ReturnVal.udtConfigPrtSMS.CanChangeCopies1 = reader.Item("b16").ToString
                    If Not IsDBNull(reader.Item("b17")) Then ReturnVal.udtConfigPrtSMS.CanChangeCopies2 = reader.Item("b17").ToString
                    If Not IsDBNull(reader.Item("b18")) Then ReturnVal.udtConfigPrtSMS.CanChangeCopies3 = reader.Item("b18").ToString
                    If Not IsDBNull(reader.Item("b19")) Then ReturnVal.udtConfigPrtSMS.CanChangeCopies4 = reader.Item("b19").ToString
                    If Not IsDBNull(reader.Item("b20")) Then ReturnVal.udtConfigPrtSMS.CanChangeCopies5 = reader.Item("b20").ToString
                    If Not IsDBNull(reader.Item("b21")) Then ReturnVal.udtConfigPrtEMail.PromptAftSave1 = reader.Item("b21").ToString
                    If Not IsDBNull(reader.Item("b22")) Then ReturnVal.udtConfigPrtEMail.PromptAftSave2 = reader.Item("b22").ToString
                    If Not IsDBNull(reader.Item("b23")) Then ReturnVal.udtConfigPrtEMail.PromptAftSave3 = reader.Item("b23").ToString
                    If Not IsDBNull(reader.Item("b24")) Then ReturnVal.udtConfigPrtEMail.PromptAftSave4 = reader.Item("b24").ToString
                    If Not IsDBNull(reader.Item("b25")) Then ReturnVal.udtConfigPrtEMail.PromptAftSave5 = reader.Item("b25").ToString
                    If Not IsDBNull(reader.Item("b26")) Then ReturnVal.udtConfigPrtEMail.ShowPrintOption1 = reader.Item("b26").ToString
                    If Not IsDBNull(reader.Item("b27")) Then ReturnVal.udtConfigPrtEMail.ShowPrintOption2 = reader.Item("b27").ToString
                    If Not IsDBNull(reader.Item("b28")) Then ReturnVal.udtConfigPrtEMail.ShowPrintOption3 = reader.Item("b28").ToString
                    If Not IsDBNull(reader.Item("b29")) Then ReturnVal.udtConfigPrtEMail.ShowPrintOption4 = reader.Item("b29").ToString
                    If Not IsDBNull(reader.Item("b30")) Then ReturnVal.udtConfigPrtEMail.ShowPrintOption5 = reader.Item("b30").ToString
                    If Not IsDBNull(reader.Item("b31")) Then ReturnVal.udtConfigPrtEMail.SpcDefNoofCopies1 = reader.Item("b31").ToString
                    If Not IsDBNull(reader.Item("b32")) Then ReturnVal.udtConfigPrtEMail.SpcDefNoofCopies2 = reader.Item("b32").ToString
                    If Not IsDBNull(reader.Item("b33")) Then ReturnVal.udtConfigPrtEMail.SpcDefNoofCopies3 = reader.Item("b33").ToString
                    If Not IsDBNull(reader.Item("b34")) Then ReturnVal.udtConfigPrtEMail.SpcDefNoofCopies4 = reader.Item("b34").ToString
                    If Not IsDBNull(reader.Item("b35")) Then ReturnVal.udtConfigPrtEMail.SpcDefNoofCopies5 = reader.Item("b35").ToString
                    If Not IsDBNull(reader.Item("b36")) Then ReturnVal.udtConfigPrtEMail.CanChangeCopies1 = reader.Item("b36").ToString
                    If Not IsDBNull(reader.Item("b37")) Then ReturnVal.udtConfigPrtEMail.CanChangeCopies2 = reader.Item("b37").ToString
                    If Not IsDBNull(reader.Item("b38")) Then ReturnVal.udtConfigPrtEMail.CanChangeCopies3 = reader.Item("b38").ToString
                    If Not IsDBNull(reader.Item("b39")) Then ReturnVal.udtConfigPrtEMail.CanChangeCopies4 = reader.Item("b39").ToString
                    If Not IsDBNull(reader.Item("b40")) Then ReturnVal.udtConfigPrtEMail.CanChangeCopies5 = reader.Item("b40").ToString
                    If Not IsDBNull(reader.Item("b41")) Then ReturnVal.udtConfigVchQCDet.EnableQCRemark = reader.Item("b41").ToString
                    ' From B42 on, the upper-case names continue the lower-case b series of the
                    ' same table; name lookup resolves either case.
                    If Not IsDBNull(reader.Item("B42")) Then ReturnVal.EnableElecPaymentMode = reader.Item("B42").ToString
                    If Not IsDBNull(reader.Item("B43")) Then ReturnVal.udtPOSSetting.BarcodeInCompGrid = reader.Item("B43").ToString
                    If Not IsDBNull(reader.Item("B44")) Then ReturnVal.udtPOSSetting.EnableBulkScanVch = reader.Item("B44").ToString
                    If Not IsDBNull(reader.Item("B45")) Then ReturnVal.udtPOSSetting.EnableScanMultiItem = reader.Item("B45").ToString
                    If Not IsDBNull(reader.Item("B46")) Then ReturnVal.udtPOSSetting.EnableQtyWithBarcode = reader.Item("B46").ToString
                    If Not IsDBNull(reader.Item("B47")) Then ReturnVal.udtPOSSetting.PickPendingRefTrackID = reader.Item("B47").ToString
                    If Not IsDBNull(reader.Item("B48")) Then ReturnVal.PromptCopyVoucherAfterSaving = reader.Item("B48").ToString
                    If Not IsDBNull(reader.Item("B49")) Then ReturnVal.PromptSchemeatPartyLevel = reader.Item("B49").ToString
                    If Not IsDBNull(reader.Item("B50")) Then ReturnVal.udtConfigSplitVchDet.EnableSplit = reader.Item("B50").ToString
                    If Not IsDBNull(reader.Item("B51")) Then ReturnVal.udtConfigSplitVchDet.PromptBeforeSplit = reader.Item("B51").ToString
                    If Not IsDBNull(reader.Item("B52")) Then ReturnVal.udtConfigSplitVchDet.DeleteSourceAfterSplit = reader.Item("B52").ToString
                    If Not IsDBNull(reader.Item("B53")) Then ReturnVal.udtConfigSplitVchDet.PromptBeforeDelete = reader.Item("B53").ToString
                    ' B54 to B56 enable three live-image sources. Their connection details come
                    ' from T2 to T13 below, four columns per source in the order address, port,
                    ' user name and password.
                    If Not IsDBNull(reader.Item("B54")) Then ReturnVal.udtConfigImageInfo.EnableLiveImage1 = reader.Item("B54").ToString
                    If Not IsDBNull(reader.Item("B55")) Then ReturnVal.udtConfigImageInfo.EnableLiveImage2 = reader.Item("B55").ToString
                    If Not IsDBNull(reader.Item("B56")) Then ReturnVal.udtConfigImageInfo.EnableLiveImage3 = reader.Item("B56").ToString
                    If Not IsDBNull(reader.Item("B57")) Then ReturnVal.udtMasterConfigAddFld.RepeatAddFieldInNextRow = reader.Item("B57").ToString
                    ' T1 is the split value for the split settings above. The live-image groups
                    ' then start at T2, T6 and T10.
                    If Not IsDBNull(reader.Item("T1")) Then ReturnVal.udtConfigSplitVchDet.SplitValue = reader.Item("T1").ToString
                    If Not IsDBNull(reader.Item("T2")) Then ReturnVal.udtConfigImageInfo.LiveImage1_IPAdress = reader.Item("T2").ToString
                    If Not IsDBNull(reader.Item("T3")) Then ReturnVal.udtConfigImageInfo.LiveImage1_PortNo = reader.Item("T3").ToString
                    If Not IsDBNull(reader.Item("T4")) Then ReturnVal.udtConfigImageInfo.LiveImage1_UserName = reader.Item("T4").ToString
                    If Not IsDBNull(reader.Item("T5")) Then ReturnVal.udtConfigImageInfo.LiveImage1_Password = reader.Item("T5").ToString
                    If Not IsDBNull(reader.Item("T6")) Then ReturnVal.udtConfigImageInfo.LiveImage2_IPAdress = reader.Item("T6").ToString
                    If Not IsDBNull(reader.Item("T7")) Then ReturnVal.udtConfigImageInfo.LiveImage2_PortNo = reader.Item("T7").ToString
                    If Not IsDBNull(reader.Item("T8")) Then ReturnVal.udtConfigImageInfo.LiveImage2_UserName = reader.Item("T8").ToString
                    If Not IsDBNull(reader.Item("T9")) Then ReturnVal.udtConfigImageInfo.LiveImage2_Password = reader.Item("T9").ToString
                    If Not IsDBNull(reader.Item("T10")) Then ReturnVal.udtConfigImageInfo.LiveImage3_IPAdress = reader.Item("T10").ToString
                    If Not IsDBNull(reader.Item("T11")) Then ReturnVal.udtConfigImageInfo.LiveImage3_PortNo = reader.Item("T11").ToString
                    If Not IsDBNull(reader.Item("T12")) Then ReturnVal.udtConfigImageInfo.LiveImage3_UserName = reader.Item("T12").ToString
                    If Not IsDBNull(reader.Item("T13")) Then ReturnVal.udtConfigImageInfo.LiveImage3_Password = reader.Item("T13").ToString


                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        ' Sized before the query with bounds 0 to 100, so callers get 101 slots even when no
        ' optional fields exist, and unfilled slots stay empty. A 102nd row would index past the
        ' bound, throw IndexOutOfRangeException into this block's Catch and end the loading of
        ' optional fields.
        ReDim ReturnVal.udtMasterOptionalFld(100)
        ' The correlated subquery returns Master1 v14 for the same code on every row, so
        ' noofoptfld carries the field count alongside each optional field. This query has no
        ' ORDER BY, so slot order follows the order in which the database returns the rows.
        Str = "SELECT *,(select v14 from master1 where code=MasterOptional.MasterCode) as noofoptfld  FROM MasterOptional where MasterCode = " & SeriesCode & " "
        ' i is the next free slot. It is reset to 0 before each of the array-filling queries that
        ' follow.
        Dim i As Integer = 0
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()

                    ' Every row carries the same count, so repeating this assignment per row has
                    ' no further effect. When MasterOptional has no rows, OptFld keeps the Master1
                    ' V14 value.
                    If Not IsDBNull(reader.Item("noofoptfld")) Then ReturnVal.OptFld = reader.Item("noofoptfld").ToString

                    ' Rows fill slots 0, 1, 2 and so on in reading order; SrNo is copied as data
                    ' and is not used as the index.
                    If Not IsDBNull(reader.Item("SrNo")) Then ReturnVal.udtMasterOptionalFld(i).SrNo = reader.Item("SrNo").ToString
                    If Not IsDBNull(reader.Item("Caption")) Then ReturnVal.udtMasterOptionalFld(i).Caption = reader.Item("Caption").ToString
                    If Not IsDBNull(reader.Item("Type")) Then ReturnVal.udtMasterOptionalFld(i).Type = reader.Item("Type").ToString
                    If Not IsDBNull(reader.Item("Decimal")) Then ReturnVal.udtMasterOptionalFld(i).Decimals = reader.Item("Decimal").ToString
                    If Not IsDBNull(reader.Item("MaintainData")) Then ReturnVal.udtMasterOptionalFld(i).MaintainDatabase = reader.Item("MaintainData").ToString
                    If Not IsDBNull(reader.Item("MasterTypeCode")) Then ReturnVal.udtMasterOptionalFld(i).MasterTypecode = reader.Item("MasterTypeCode").ToString
                    i = i + 1
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try


        ' AddDesType 0 rows are the additional fields, read in srno order so that array position
        ' follows the stored serial numbers.
        Str = "SELECT *  FROM MasterAddFldDesc where AddDesType = 0 and MasterCode = " & SeriesCode & " order by srno"
        i = 0
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ' The array is grown to one more than the current index before each row, so
                    ' after n rows its upper bound is n and the last element is empty. For
                    ' example, three rows fill indices 0 to 2 of a four-element array. With no
                    ' rows, the array is not touched here.
                    ReDim Preserve ReturnVal.udtMasterConfigAddFld.AFields(i + 1)
                    If Not IsDBNull(reader.Item("SrNo")) Then ReturnVal.udtMasterConfigAddFld.AFields(i).SrNo = reader.Item("SrNo").ToString
                    If Not IsDBNull(reader.Item("Caption")) Then ReturnVal.udtMasterConfigAddFld.AFields(i).Caption = reader.Item("Caption").ToString
                    If Not IsDBNull(reader.Item("PickItemInfo")) Then ReturnVal.udtMasterConfigAddFld.AFields(i).PickItemInfo = reader.Item("PickItemInfo").ToString
                    If Not IsDBNull(reader.Item("ChrSize")) Then ReturnVal.udtMasterConfigAddFld.AFields(i).CharSize = reader.Item("ChrSize").ToString
                    If Not IsDBNull(reader.Item("AddDesType")) Then ReturnVal.udtMasterConfigAddFld.AFields(i).AddDesType = reader.Item("AddDesType").ToString
                    ' ValueThrough is read only for the additional fields; the description-field
                    ' and account-creation rows below do not copy it.
                    If Not IsDBNull(reader.Item("ValueThrough")) Then ReturnVal.udtMasterConfigAddFld.AFields(i).ValueThrough = reader.Item("ValueThrough").ToString
                    i = i + 1
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try


        ' AddDesType 1 rows are the description fields, loaded into their own array with the same
        ' grow-then-fill pattern and the same spare trailing element.
        Str = "SELECT *  FROM MasterAddFldDesc where AddDesType = 1 and MasterCode = " & SeriesCode & " order by srno"
        i = 0
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ReDim Preserve ReturnVal.udtMasterConfigDesFld.AFields(i + 1)
                    If Not IsDBNull(reader.Item("SrNo")) Then ReturnVal.udtMasterConfigDesFld.AFields(i).SrNo = reader.Item("SrNo").ToString
                    If Not IsDBNull(reader.Item("Caption")) Then ReturnVal.udtMasterConfigDesFld.AFields(i).Caption = reader.Item("Caption").ToString
                    If Not IsDBNull(reader.Item("PickItemInfo")) Then ReturnVal.udtMasterConfigDesFld.AFields(i).PickItemInfo = reader.Item("PickItemInfo").ToString
                    If Not IsDBNull(reader.Item("ChrSize")) Then ReturnVal.udtMasterConfigDesFld.AFields(i).CharSize = reader.Item("ChrSize").ToString
                    If Not IsDBNull(reader.Item("AddDesType")) Then ReturnVal.udtMasterConfigDesFld.AFields(i).AddDesType = reader.Item("AddDesType").ToString
                    i = i + 1
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try


        ' AddDesType 2 rows are the account-creation fields. They reuse the shared
        ' MasterAddFldDesc columns but read NatureValue and MapWith instead of PickItemInfo.
        Str = "SELECT *  FROM MasterAddFldDesc where AddDesType = 2 and MasterCode = " & SeriesCode & " order by srno"
        i = 0
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ReDim Preserve ReturnVal.udtMConfigAccCreationFld.AccCreationFields(i + 1)
                    If Not IsDBNull(reader.Item("SrNo")) Then ReturnVal.udtMConfigAccCreationFld.AccCreationFields(i).SrNo = reader.Item("SrNo").ToString
                    If Not IsDBNull(reader.Item("Caption")) Then ReturnVal.udtMConfigAccCreationFld.AccCreationFields(i).Caption = reader.Item("Caption").ToString
                    If Not IsDBNull(reader.Item("NatureValue")) Then ReturnVal.udtMConfigAccCreationFld.AccCreationFields(i).NatureValue = reader.Item("NatureValue").ToString
                    If Not IsDBNull(reader.Item("ChrSize")) Then ReturnVal.udtMConfigAccCreationFld.AccCreationFields(i).CharSize = reader.Item("ChrSize").ToString
                    If Not IsDBNull(reader.Item("MapWith")) Then ReturnVal.udtMConfigAccCreationFld.AccCreationFields(i).MapWith = reader.Item("MapWith").ToString
                    i = i + 1
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try


        ' AddDesType 5 rows are the POS bill-sundry entries kept in the same table, so the generic
        ' columns are reinterpreted for them below.
        Str = "SELECT *  FROM MasterAddFldDesc where AddDesType = 5 and MasterCode = " & SeriesCode & " order by srno"
        i = 0
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                ' Runs only if ExecuteReader succeeded. With i at 0, it leaves a one-element array
                ' even when no rows follow, replacing any earlier contents of udtBSundry.
                ReDim ReturnVal.udtPOSSetting.udtBSundry(i)
                While reader.Read()
                    ' Grows the array exactly as the field arrays above do, so after n rows it has
                    ' n filled entries and one empty trailing entry.
                    ReDim Preserve ReturnVal.udtPOSSetting.udtBSundry(i + 1)
                    If Not IsDBNull(reader.Item("SrNo")) Then ReturnVal.udtPOSSetting.udtBSundry(i).SrNo = reader.Item("SrNo").ToString
                    ' Here NatureValue holds the bill-sundry type, ChrSize holds its code and
                    ' MapWith holds what it is applied on; the other AddDesType groups read these
                    ' columns differently.
                    If Not IsDBNull(reader.Item("NatureValue")) Then ReturnVal.udtPOSSetting.udtBSundry(i).BSType = reader.Item("NatureValue").ToString
                    If Not IsDBNull(reader.Item("ChrSize")) Then ReturnVal.udtPOSSetting.udtBSundry(i).BSCode = reader.Item("ChrSize").ToString
                    If Not IsDBNull(reader.Item("MapWith")) Then ReturnVal.udtPOSSetting.udtBSundry(i).BSAppliedOn = reader.Item("MapWith").ToString
                    i = i + 1
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        ' SideWayType 0 rows are the previous-bill side panel. This query and the two below have
        ' no ORDER BY, so entries follow the database's row order.
        Str = "SELECT *  FROM SeriesSideWays where SideWayType = 0 and Code = " & SeriesCode & " "
        i = 0
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ' Uses the same grow-then-fill pattern as the field arrays, so the array ends
                    ' with one spare empty element. If no rows come back, it is left untouched.
                    ReDim Preserve ReturnVal.udtSideWaysPrvBilldetails(i + 1)

                    If Not IsDBNull(reader.Item("SrNo")) Then ReturnVal.udtSideWaysPrvBilldetails(i).Srno = reader.Item("SrNo").ToString
                    If Not IsDBNull(reader.Item("Caption")) Then ReturnVal.udtSideWaysPrvBilldetails(i).Caption = reader.Item("Caption").ToString
                    If Not IsDBNull(reader.Item("Particular")) Then ReturnVal.udtSideWaysPrvBilldetails(i).FeildTagNameID = reader.Item("Particular").ToString

                    ' Type is set explicitly because the column is not read from the table. The
                    ' party and item groups below assign 0 in the same way, whatever their
                    ' SideWayType.
                    ReturnVal.udtSideWaysPrvBilldetails(i).Type = 0 'PreBill SideWays

                    i = i + 1
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try

        ' SideWayType 1 rows are the party side-panel entries, mapped with the same three columns
        ' as the previous-bill panel.
        Str = "SELECT *  FROM SeriesSideWays where SideWayType = 1 and Code = " & SeriesCode & " "
        i = 0
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ReDim Preserve ReturnVal.udtSideWaysGridPartydetails(i + 1)

                    If Not IsDBNull(reader.Item("SrNo")) Then ReturnVal.udtSideWaysGridPartydetails(i).Srno = reader.Item("SrNo").ToString
                    If Not IsDBNull(reader.Item("Caption")) Then ReturnVal.udtSideWaysGridPartydetails(i).Caption = reader.Item("Caption").ToString
                    If Not IsDBNull(reader.Item("Particular")) Then ReturnVal.udtSideWaysGridPartydetails(i).FeildTagNameID = reader.Item("Particular").ToString

                    ' Type is assigned 0 here as well, the same value the previous-bill entries
                    ' receive.
                    ReturnVal.udtSideWaysGridPartydetails(i).Type = 0

                    i = i + 1
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try

        ' SideWayType 2 rows are the item side-panel entries; they use the same mapping and the
        ' same trailing spare element.
        Str = "SELECT *  FROM SeriesSideWays where SideWayType = 2 and Code = " & SeriesCode & " "
        i = 0
        If TypeOf DatabaseHandles.GenericConnection Is OleDbConnection Then
            cmd = New OleDbCommand(Str, CType(DatabaseHandles.GenericConnection, OleDbConnection))
        ElseIf TypeOf DatabaseHandles.GenericConnection Is SqlConnection Then
            cmd = New SqlClient.SqlCommand(Str, CType(DatabaseHandles.GenericConnection, SqlClient.SqlConnection))
        Else
            Throw New InvalidOperationException("Connection is not initialized or of an unknown type.")
        End If
        Try

            Using reader As IDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ReDim Preserve ReturnVal.udtSideWaysGridItemdetails(i + 1)

                    If Not IsDBNull(reader.Item("SrNo")) Then ReturnVal.udtSideWaysGridItemdetails(i).Srno = reader.Item("SrNo").ToString
                    If Not IsDBNull(reader.Item("Caption")) Then ReturnVal.udtSideWaysGridItemdetails(i).Caption = reader.Item("Caption").ToString
                    If Not IsDBNull(reader.Item("Particular")) Then ReturnVal.udtSideWaysGridItemdetails(i).FeildTagNameID = reader.Item("Particular").ToString

                    ReturnVal.udtSideWaysGridItemdetails(i).Type = 0

                    i = i + 1
                End While
            End Using
        Catch ex As Exception
            Console.WriteLine("An error occurred: " & ex.Message)
        End Try
        ' Returns the record even when some blocks failed and were only logged. Callers cannot
        ' tell from the result whether every table was read.
        Return ReturnVal
    End Function

End Class
