' Builds an on-screen list of open purchase order vouchers (voucher type 13, series code 1290)
' dated between ReportFilters(0) and ReportFilters(1). It fills the supplied ListView, heading
' labels, progress bar and footer totals. A count query first gives the total number of vouchers,
' which is written into each row's Tag. One union query then returns item lines from tran2 plus
' header rows for cancelled tran1 vouchers, sorted so that lines of a voucher stay together, and
' the loop turns each result row into a ListView item. Optional columns are switched by "Y" flags
' in ReportFilters, and a running column index keeps row cells aligned with the headers added at
' the start. The shared flags reportAbort and tmpentercnt are read for early exit and set when the
' load ends.
Imports ADODB
Imports System.Windows.Forms
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' The ReportFilters slots used are: 0 and 1 are the from and to dates, 2 and 3 are the master1
    ''' column expressions for the party name and item name, 4 is the material centre column, 5 is
    ''' the price and amount columns, 6 is the tax number column, 7 is the parameter detail rows and
    ''' 8 is the cancelled voucher rows. Throw_Total_Footer is indexed by column position and
    ''' accumulates the Qty and Amount totals.
    ''' </summary>
    Public Sub loadPurchOrderListOpen(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Shared services and settings are read once into locals and reused for every row of the
        ' loop.
        Dim MasterService1 As GALRAZO.MasterService = AppGlobals.MasterData
        Dim f As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim GeneralDetails As GALRAZO.UserControl.udtGeneral = AppGlobals.UserRights.GeneralDetails
        Dim ItemPriceDecimal As Integer = AppGlobals.InventorySettings.ItemPriceDecimal
        Const CompDateType_AD As String = CompanyDateTypeAD
        Dim st1 As Long
        ' When the refresh box is ticked and a previous call has already set ReportReload, the
        ' method hides the progress bar, sets the end-of-load flags and returns without touching
        ' the list. ReportReload becomes True further down on every full run, so only a second
        ' call while the box is ticked takes this exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' The integer -1 is stored as the string "-1". It stays that way unless the tag series
        ' group setting is on and the master1 lookup returns a row, in which case it takes that
        ' row's p1 value.
        Dim TagSeriesGroup As String = -1
        If GeneralDetails.EnableTagSeriesGroup = True Then
            Dim mClsTagSeriesGroup As New ADODB.Recordset
            mClsTagSeriesGroup.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim mQStrTagSeriesGroup As String
            mQStrTagSeriesGroup = "select top 1 p1 from master1  where mastertype=51 and code =" & GeneralDetails.TagSeriesGroup & " "
            mClsTagSeriesGroup = f.RunSqlQueryReturn(mQStrTagSeriesGroup, 1)
            If mClsTagSeriesGroup.RecordCount > 0 Then
                TagSeriesGroup = mClsTagSeriesGroup.Fields("p1").Value
            End If
        End If
        Dim mQstr As String
        Dim TmpArray() As String
        Dim ParameterDetails As String
        Dim EntryNo As Long
        Dim mQstr10 As String
        ' This is set before any rows are built, so an abort part way through still counts as a
        ' load for the refresh check above.
        ReportReload = True
        LableHading.Text = "List of Purchase Order Vouchers Open"
        ' Columns and items are rebuilt on every call, so the optional columns always match the
        ' current filter flags.
        MastList.Columns.Clear()

        MastList.Items.Clear()
        MastList.Refresh()
        Dim vchName As String
        ' The string is converted to a Double. It is the value the first row's vchcode is compared
        ' against, so the first line normally starts a new voucher group.
        Dim HoldVchCode As Double = "99999999999.99"

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' The header order fixed here is Date, Vch No, Party, then optionally the tax number,
        ' optionally the Material Centre, then Item, Qty and Unit, then optionally Price and
        ' Amount. The cell-filling code in the loop must write cells in exactly this order. The
        ' tax number label depends on Comp_Country.
        If ReportFilters(6) = "Y" Then
            If Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        Call LoadListViewColumn("PurchOrderListOpen", MastList)
        ' One array, indexes 0 to 90, is reused for every row, so each row must reset the cells it
        ' fills. The widest layout needs ten cells (3 fixed, 2 optional, 3 item cells and 2 price
        ' cells), which is why the loop clears indexes 0 to 9.
        ReDim TmpArray(90)

        Dim HoldEntryNo As Long = 0
        EntryNo = 0
        ' This counts distinct vchcodes from tran2 lines in the date range, then adds distinct
        ' vchcodes of cancelled tran1 vouchers in the same range. UNION ALL keeps both sets as
        ' they are before the outer count. The result becomes HoldEntryNo, the total that is
        ' written into every row's Tag.
        mQstr = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1 " & _
                " and vchtype=" & 13 & " "
        mQstr = mQstr & " and seriescode = " & 1290 & "  "
        mQstr = mQstr & " and dated >= " & Cstr_Date_V(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & Cstr_Date_V(CDate(ReportFilters(1)), 0, False) & " "
        mQstr = mQstr & "  group by vchcode "
        mQstr = mQstr & " union all "
        mQstr = mQstr & " select vchcode from tran1 where vchtype=" & 13 & " and cancelled<>0"
        mQstr = mQstr & " and seriescode = " & 1290 & "  "
        mQstr = mQstr & " and dated >= " & Cstr_Date_V(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & Cstr_Date_V(CDate(ReportFilters(1)), 0, False) & " "
        mQstr = mQstr & "  group by vchcode ) as v  "
        Dim mClsCount As New ADODB.Recordset
        mClsCount = f.RunSqlQueryReturn(mQstr, 1)
        ' If the count query returns no row, HoldEntryNo stays at 0.
        If mClsCount.RecordCount > 0 Then
            HoldEntryNo = mClsCount.Fields("entryno").Value
        End If
        ' The first branch returns one row per tran2 line. Correlated subqueries supply the
        ' cancelled flag from tran1, the party name from v80 using the column expression in
        ' ReportFilters(2), the item name using ReportFilters(3), the item's unit code, the
        ' material centre name and the party's t10 as gstno. The second branch returns cancelled
        ' tran1 headers with zeros for the item fields. Both branches must list the same number of
        ' columns in the same order for UNION ALL to work.
        mQstr10 = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,  "
        mQstr10 = mQstr10 & " (select " & ReportFilters(2) & " from master1 where code in (tran2.v80)) as partyName,"
        mQstr10 = mQstr10 & " (select " & ReportFilters(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        mQstr10 = mQstr10 & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        mQstr10 = mQstr10 & "    (select t10 from master1 where code = tran2.v80) as gstno,"
        mQstr10 = mQstr10 & " v1  as qty , v43 as price,v151  as amount"
        mQstr10 = mQstr10 & " from tran2 "
        mQstr10 = mQstr10 & " where trantype=1  and vchtype=13"
        mQstr10 = mQstr10 & " and seriescode = " & 1290 & "  "
        mQstr10 = mQstr10 & " and dated >= " & Cstr_Date_V(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & Cstr_Date_V(CDate(ReportFilters(1)), 0, False) & " "
        mQstr10 = mQstr10 & " union all "
        mQstr10 = mQstr10 & " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,cancelled as cancel,   "
        mQstr10 = mQstr10 & " (select " & ReportFilters(2) & " from master1 where code=tran1.v1) as partyName,"
        mQstr10 = mQstr10 & " '0' as itemName ,0 as unit,"
        mQstr10 = mQstr10 & " (select name from master1 where code=tran1.v2) as MC,"
        mQstr10 = mQstr10 & "   (select t10 from master1 where code = tran1.v1) as gstno,"
        mQstr10 = mQstr10 & " 0 as qty , 0 as price,0  as amount"
        mQstr10 = mQstr10 & " from tran1 "
        mQstr10 = mQstr10 & " where vchtype=" & 13 & "  and cancelled<>0  "
        mQstr10 = mQstr10 & " and seriescode = " & 1290 & "  "
        mQstr10 = mQstr10 & " and dated >= " & Cstr_Date_V(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & Cstr_Date_V(CDate(ReportFilters(1)), 0, False) & " "
        ' ORDER BY applies to the whole union. Sorting by date, voucher number and voucher code
        ' keeps all lines of a voucher next to each other, and the grouping on HoldVchCode below
        ' depends on that.
        mQstr10 = mQstr10 & "  order by dated,vchno,vchcode "
        Dim mClsMaster4 As New ADODB.Recordset
        mClsMaster4 = f.RunSqlQueryReturn(mQstr10, 1)
        vchName = ""
        ' The shared heading routine runs first, and then Header5 is overwritten with the date
        ' range in the company's date style.
        Call LoadReportHeadingsNEW(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        If Comp_CompanyDateType = CompDateType_AD Then
            Lbl_Header5.Text = "From : " & GetCstr_Date_V(ReportFilters(0)) & " To : " & GetCstr_Date_V(ReportFilters(1))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' The counter starts at 1 and is applied before it is incremented, so the bar reaches 100
        ' on the last row. For example, with 4 rows it shows 25, 50, 75 and 100, and with 3 rows
        ' the first value is 33.33, which is stored as 33.
        st1 = 1
        Dim mcnwithqty As Double

        Do Until mClsMaster4.EOF
            ' If reportAbort is found set between rows, the method stops and keeps the rows added
            ' so far. This exit skips the cleanup at the end, so the progress bar stays visible.
            If reportAbort = True Then Exit Sub
            PrgressBar.Value = st1 / mClsMaster4.RecordCount * 100
            st1 = st1 + 1
            TmpArray(0) = ""
            TmpArray(1) = ""
            TmpArray(2) = ""
            TmpArray(3) = ""
            TmpArray(4) = ""
            TmpArray(5) = ""
            TmpArray(6) = ""
            TmpArray(7) = ""
            TmpArray(8) = ""
            TmpArray(9) = ""
            mcnwithqty = 0
            ' Any row with a nonzero cancel value goes to the cancelled branch below, whether it
            ' is a tran2 line of a cancelled voucher or a tran1 header.
            If mClsMaster4.Fields("cancel").Value = 0 Then
                ' A change of vchcode starts a new voucher. EntryNo is increased and the date,
                ' voucher number, party and optional columns are filled. Later lines of the same
                ' voucher leave these cells blank.
                If HoldVchCode <> mClsMaster4.Fields("vchcode").Value Then
                    EntryNo = EntryNo + 1
                    If Comp_CompanyDateType = CompDateType_AD Then
                        TmpArray(0) = GetCstr_Date_V(mClsMaster4.Fields("dated").Value)
                    Else
                        TmpArray(0) = Format(mClsMaster4.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    TmpArray(1) = Trim(mClsMaster4.Fields("vchno").Value)
                    If IsDBNull(mClsMaster4.Fields("partyName").Value) = False Then
                        TmpArray(2) = mClsMaster4.Fields("partyName").Value
                    Else
                        TmpArray(2) = ""
                    End If
                    ' mcnwithqty is the running column index. With flags 6 and 4 both set, the tax
                    ' number goes to 3, the material centre to 4, the item to 5, the quantity to
                    ' 6, the unit to 7, and price and amount to 8 and 9. With both flags off, the
                    ' item goes to 3.
                    mcnwithqty = 3
                    If ReportFilters(6) = "Y" Then
                        If IsDBNull(mClsMaster4.Fields("gstno").Value) Then
                            TmpArray(mcnwithqty) = ""
                            mcnwithqty = mcnwithqty + 1
                        Else
                            TmpArray(mcnwithqty) = (mClsMaster4.Fields("gstno").Value)
                            mcnwithqty = mcnwithqty + 1
                        End If
                    End If
                    If ReportFilters(4) = "Y" Then
                        TmpArray(mcnwithqty) = If(IsDBNull(mClsMaster4.Fields("MC").Value), "", mClsMaster4.Fields("MC").Value)
                        mcnwithqty = mcnwithqty + 1
                    End If
                Else
                    ' On continuation lines the optional cells get a single space rather than an
                    ' empty string, but they still advance the index so later cells stay in their
                    ' columns.
                    TmpArray(0) = ""
                    TmpArray(1) = ""
                    TmpArray(2) = ""
                    mcnwithqty = 3
                    If ReportFilters(6) = "Y" Then
                        TmpArray(mcnwithqty) = " "
                        mcnwithqty = mcnwithqty + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        TmpArray(mcnwithqty) = " "
                        mcnwithqty = mcnwithqty + 1
                    End If
                End If
                ' HoldVchCode is updated only after the comparison above, so the next row is
                ' compared with this row's voucher.
                HoldVchCode = mClsMaster4.Fields("vchcode").Value
                TmpArray(mcnwithqty) = mClsMaster4.Fields("itemName").Value
                mcnwithqty = mcnwithqty + 1
                ' Quantity is shown and totalled as its absolute value, so a stored -5 appears as
                ' 5 and adds 5. The footer slot uses the same index as the cell, so the total
                ' falls under the Qty column. An empty slot is seeded with 0 before CDbl, for
                ' example "" becomes 0, and adding 5 gives GetFormatedData(5, 2).
                If mClsMaster4.Fields("qty").Value > 0 Then
                    TmpArray(mcnwithqty) = ReflectQty(mClsMaster4.Fields("qty").Value, QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(mcnwithqty))) = 0 Then Throw_Total_Footer(mcnwithqty) = 0
                    Throw_Total_Footer(mcnwithqty) = GetFormatedData(CDbl(Throw_Total_Footer(mcnwithqty)) + CDbl(mClsMaster4.Fields("qty").Value), 2)
                    mcnwithqty = mcnwithqty + 1
                Else
                    TmpArray(mcnwithqty) = ReflectQty(mClsMaster4.Fields("qty").Value * -1, QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(mcnwithqty))) = 0 Then Throw_Total_Footer(mcnwithqty) = 0
                    Throw_Total_Footer(mcnwithqty) = GetFormatedData(CDbl(Throw_Total_Footer(mcnwithqty)) + CDbl(mClsMaster4.Fields("qty").Value * -1), 2)
                    mcnwithqty = mcnwithqty + 1
                End If
                ' The query returns the unit as a master code, and it is converted to a name here.
                TmpArray(mcnwithqty) = MasterService1.MasterCode2Name(mClsMaster4.Fields("unit").Value)
                mcnwithqty = mcnwithqty + 1
                ' Price is formatted with ItemPriceDecimal and amount with CurrencyDecimalPlace.
                ' Unlike the quantity, the amount is added to its footer total with its sign
                ' unchanged.
                If ReportFilters(5) = "Y" Then
                    TmpArray(mcnwithqty) = GetFormatedData(mClsMaster4.Fields("price").Value, ItemPriceDecimal)
                    mcnwithqty = mcnwithqty + 1
                    TmpArray(mcnwithqty) = GetFormatedData(mClsMaster4.Fields("amount").Value, CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(mcnwithqty))) = 0 Then Throw_Total_Footer(mcnwithqty) = 0
                    Throw_Total_Footer(mcnwithqty) = GetFormatedData(CDbl(Throw_Total_Footer(mcnwithqty)) + CDbl(mClsMaster4.Fields("amount").Value), 2)
                    mcnwithqty = mcnwithqty + 1
                End If
                Dim mnewrow1 As ListViewItem
                mnewrow1 = New ListViewItem(TmpArray)
                ' The Tag holds "vchcode;seriescode;13;EntryNo;HoldEntryNo;", for example
                ' "501;1290;13;3;12;" for the third of twelve vouchers. Every line of one voucher
                ' carries the same EntryNo. Cancelled rows get no Tag.
                mnewrow1.Tag = mClsMaster4.Fields("Vchcode").Value & ";" & mClsMaster4.Fields("SeriesCode").Value & ";" & 13 & ";" & EntryNo & ";" & HoldEntryNo & ";"
                MastList.Items.Add(mnewrow1)
                ' To show parameter details, the item's parent-group settings are loaded. A
                ' ParameterConfigType of 0 reads the parameterconfig rows stored under itemgrpcode
                ' -1, and any other value reads the rows for the item's own parent group.
                If ReportFilters(7) = "Y" Then
                    Dim mParameterDT As MasterConfig.udtMasterItemGrp
                    Dim mQStr1 As String
                    Dim DTtypeParameter As Object
                    mParameterDT = MasterSettings.LoadItemGrpMaster(MasterService1.MasterCode2ParGrpCode(mClsMaster4.Fields("mastercode1").Value))
                    If mParameterDT.ParameterConfigType = 0 Then
                        mQStr1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        mQStr1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & mClsMaster4.Fields("mastercode1").Value & ")"
                    End If
                    Dim SQLDTParameter As New ADODB.Recordset
                    SQLDTParameter = f.RunSqlQueryReturn(mQStr1, 1)
                    ' For each configuration row, the item's parameter detail records for this
                    ' voucher, voucher type 13 and date range are queried. When any records exist,
                    ' one green heading row is added, followed by one chocolate-coloured row per
                    ' record.
                    While SQLDTParameter.EOF = False
                        TmpArray(0) = ""
                        TmpArray(1) = ""
                        TmpArray(2) = ""
                        TmpArray(3) = ""
                        TmpArray(4) = ""
                        TmpArray(5) = ""
                        TmpArray(6) = ""
                        TmpArray(7) = ""
                        TmpArray(8) = ""
                        ' numberofparameter decides how many labelled parameters, from 1 to 5, go
                        ' into the item column of each detail row.
                        DTtypeParameter = SQLDTParameter.Fields("numberofparameter").Value
                        ParameterDetails = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & mClsMaster4.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & mClsMaster4.Fields("mastercode1").Value & ""
                        ParameterDetails = ParameterDetails & " and vchcode=" & mClsMaster4.Fields("Vchcode").Value & " and vchtype=" & 13 & ""
                        ParameterDetails = ParameterDetails & " and dated >= " & Cstr_Date_V(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & Cstr_Date_V(CDate(ReportFilters(1)), 0, False) & " "
                        Dim CLSParameterDetails As New ADODB.Recordset
                        CLSParameterDetails = f.RunSqlQueryReturn(ParameterDetails, 1)
                        If CLSParameterDetails.RecordCount > 0 Then
                            TmpArray(0) = ""
                            TmpArray(1) = ""
                            TmpArray(2) = ""
                            mcnwithqty = 3
                            If ReportFilters(6) = "Y" Then
                                TmpArray(mcnwithqty) = " "
                                mcnwithqty = mcnwithqty + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                TmpArray(mcnwithqty) = " "
                                mcnwithqty = mcnwithqty + 1
                            End If
                            ' The heading text goes in the Item column. The remaining cells are
                            ' blanked so that values left from the voucher line above do not carry
                            ' into this row.
                            TmpArray(mcnwithqty) = "***** Parameters wise details *****"
                            mcnwithqty = mcnwithqty + 1
                            TmpArray(mcnwithqty) = ""
                            mcnwithqty = mcnwithqty + 1
                            TmpArray(mcnwithqty) = ""
                            mcnwithqty = mcnwithqty + 1
                            If ReportFilters(5) = "Y" Then
                                TmpArray(mcnwithqty) = ""
                                mcnwithqty = mcnwithqty + 1
                                TmpArray(mcnwithqty) = ""
                            End If
                            Dim mnewrow As ListViewItem
                            mnewrow = New ListViewItem(TmpArray)
                            mnewrow.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(mnewrow)
                            While CLSParameterDetails.EOF = False
                                TmpArray(0) = ""
                                TmpArray(1) = ""
                                TmpArray(2) = ""
                                mcnwithqty = 3
                                If ReportFilters(6) = "Y" Then
                                    TmpArray(mcnwithqty) = " "
                                    mcnwithqty = mcnwithqty + 1
                                End If
                                If ReportFilters(4) = "Y" Then
                                    TmpArray(mcnwithqty) = " "
                                    mcnwithqty = mcnwithqty + 1
                                End If

                                ' A negative mainqty is multiplied by -1 before formatting, so
                                ' -2.5 is passed as 2.5. The text has the form "P1(<p1 label>) :
                                ' <para1 name> , ... , Qty : <qty>(<unit>)", with one P entry for
                                ' each configured parameter.
                                If CLSParameterDetails.Fields("mainqty").Value >= 0 Then
                                    If DTtypeParameter = 1 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    ElseIf DTtypeParameter = 2 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , P2(" & SQLDTParameter.Fields("p2").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para2").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    ElseIf DTtypeParameter = 3 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , P2(" & SQLDTParameter.Fields("p2").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para2").Value) & " , P3(" & SQLDTParameter.Fields("p3").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para3").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    ElseIf DTtypeParameter = 4 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , P2(" & SQLDTParameter.Fields("p2").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para2").Value) & " , P3(" & SQLDTParameter.Fields("p3").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para3").Value) & " , P4(" & SQLDTParameter.Fields("p4").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para4").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    ElseIf DTtypeParameter = 5 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , P2(" & SQLDTParameter.Fields("p2").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para2").Value) & " , P3(" & SQLDTParameter.Fields("p3").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para3").Value) & " , P4(" & SQLDTParameter.Fields("p4").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para4").Value) & " , P5(" & SQLDTParameter.Fields("p5").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para5").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    End If
                                Else
                                    If DTtypeParameter = 1 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value * -1, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    ElseIf DTtypeParameter = 2 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , P2(" & SQLDTParameter.Fields("p2").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para2").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value * -1, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    ElseIf DTtypeParameter = 3 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , P2(" & SQLDTParameter.Fields("p2").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para2").Value) & " , P3(" & SQLDTParameter.Fields("p3").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para3").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value * -1, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    ElseIf DTtypeParameter = 4 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , P2(" & SQLDTParameter.Fields("p2").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para2").Value) & " , P3(" & SQLDTParameter.Fields("p3").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para3").Value) & " , P4(" & SQLDTParameter.Fields("p4").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para4").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value * -1, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    ElseIf DTtypeParameter = 5 Then
                                        TmpArray(mcnwithqty) = "P1(" & SQLDTParameter.Fields("p1").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para1").Value) & " , P2(" & SQLDTParameter.Fields("p2").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para2").Value) & " , P3(" & SQLDTParameter.Fields("p3").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para3").Value) & " , P4(" & SQLDTParameter.Fields("p4").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para4").Value) & " , P5(" & SQLDTParameter.Fields("p5").Value & ")" & " : " & MasterService1.MasterParameterCode2Name(CLSParameterDetails.Fields("para5").Value) & " , Qty : " & GetFormatedData(CLSParameterDetails.Fields("mainqty").Value * -1, 2) & "(" & CLSParameterDetails.Fields("munit").Value & ")"
                                        mcnwithqty = mcnwithqty + 1
                                    End If
                                End If
                                ' Blank cells for the Qty, Unit and optional Price and Amount
                                ' columns keep the detail row the same width as the voucher rows
                                ' and overwrite leftovers in the reused array.
                                TmpArray(mcnwithqty) = ""
                                mcnwithqty = mcnwithqty + 1
                                TmpArray(mcnwithqty) = ""
                                mcnwithqty = mcnwithqty + 1
                                If ReportFilters(5) = "Y" Then
                                    TmpArray(mcnwithqty) = ""
                                    mcnwithqty = mcnwithqty + 1
                                    TmpArray(mcnwithqty) = ""
                                    mcnwithqty = mcnwithqty + 1
                                End If
                                Dim mnewrow11 As ListViewItem
                                mnewrow11 = New ListViewItem(TmpArray)
                                mnewrow11.ForeColor = System.Drawing.Color.Chocolate
                                MastList.Items.Add(mnewrow11)
                                CLSParameterDetails.MoveNext()
                            End While
                        End If
                        ' After all detail records for one configuration row, the loop moves to
                        ' the next configuration row. Each configuration row repeats the heading
                        ' and the detail query.
                        SQLDTParameter.MoveNext()
                    End While
                End If
            Else
                ' Cancelled rows are shown only when flag 8 is set. They show the date, the
                ' voucher number and the word Cancelled. Five blanks from index 3 cover the widest
                ' middle span of tax number, material centre, item, quantity and unit. These rows
                ' do not change EntryNo, HoldVchCode or the footer totals.
                If ReportFilters(8) = "Y" Then
                    If Comp_CompanyDateType = CompDateType_AD Then
                        TmpArray(0) = GetCstr_Date_V(mClsMaster4.Fields("dated").Value)
                    Else
                        TmpArray(0) = Format(mClsMaster4.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    TmpArray(1) = Trim(mClsMaster4.Fields("vchno").Value)
                    TmpArray(2) = "Cancelled"
                    mcnwithqty = 3
                    TmpArray(mcnwithqty) = ""
                    mcnwithqty = mcnwithqty + 1
                    TmpArray(mcnwithqty) = ""
                    mcnwithqty = mcnwithqty + 1
                    TmpArray(mcnwithqty) = ""
                    mcnwithqty = mcnwithqty + 1
                    TmpArray(mcnwithqty) = ""
                    mcnwithqty = mcnwithqty + 1
                    TmpArray(mcnwithqty) = ""
                    mcnwithqty = mcnwithqty + 1
                    If ReportFilters(5) = "Y" Then
                        TmpArray(mcnwithqty) = ""
                        mcnwithqty = mcnwithqty + 1
                        TmpArray(mcnwithqty) = ""
                        mcnwithqty = mcnwithqty + 1
                    End If
                    Dim mnewrow1 As ListViewItem
                    mnewrow1 = New ListViewItem(TmpArray)
                    mnewrow1.ForeColor = System.Drawing.Color.Chocolate
                    MastList.Items.Add(mnewrow1)
                End If
            End If
            ' The move to the next row sits outside both branches, so every result row advances
            ' the loop whichever branch ran.
            mClsMaster4.MoveNext()
        Loop
        ' At normal completion the shared flags are set and the progress bar is hidden, and
        ' DoEvents lets the form repaint before control returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
