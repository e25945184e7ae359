' Builds a salesman commission summary in a ListView. It reads the report filters to choose which
' salesman slots (1 to 3) and which voucher types to include, then assembles one SQL statement: a
' per-voucher aggregation for each chosen slot, combined with UNION, wrapped in an outer total per
' slot, salesman name and code. The ADO recordset is walked once, writing a blue heading row
' whenever the slot number changes, one detail row per salesman, and running column totals into
' the caller's footer array, which FillFooterTotal then draws. Column headers, the amount fields
' read and the footer indexes all follow ReportFilters(6), so they must change together.
' ReportFilters is read by position: 0 is the slot choice, 1 the name scope, 2 the name or group,
' 3 and 4 the date range, 5 a "Y" switch that widens the voucher types, and 6 the voucher
' category.
Option Strict Off
Option Explicit On
Partial Public Class AccRepModule

    ''' <summary>
    ''' Throw_Total_Footer is indexed by ListView column and holds formatted strings that the loop
    ''' adds onto. ReportReload is set True by every full run, so a later call with RefreshReport
    ''' checked returns without rebuilding.
    ''' </summary>
    Public Sub LoadSalemanVoucherWise(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When a refresh is requested after a report has already loaded, only the abort and enter
        ' flags are set and the progress bar is hidden, exactly as at the normal end. The list
        ' keeps its current contents.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

            Exit Sub
        Else
            ' Marks that a full build has happened, which arms the early exit above for the next
            ' refresh call.
            ReportReload = True
        End If
        LableHading.Text = "Salesman Wise"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Must run before any totals are added, because the loop below adds each row onto whatever
        ' Throw_Total_Footer already contains.
        ReSetHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim ProgressCount As Long
        Dim saleman1 As Boolean = False
        Dim saleman2 As Boolean = False
        Dim saleman3 As Boolean = False

        Dim OrderByCondstr As String = "117"

        ' "ALL" enables as many slots as NumberOfSaleman says. A value other than 1, 2 or 3 leaves
        ' every slot flag False, so the SQL contains only the placeholder row and the report is
        ' empty.
        If ReportFilters(0) = "ALL" Then
            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then saleman1 = True : OrderByCondstr = "117"
            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then saleman1 = True : saleman2 = True : OrderByCondstr = "117,118"
            If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then saleman1 = True : saleman2 = True : saleman3 = True : OrderByCondstr = "117,118,119"
        Else
            ' A specific slot filter enables only that slot's branch of the UNION, whatever
            ' NumberOfSaleman is.
            If ReportFilters(0) = "SaleMan 1" Then
                saleman1 = True : OrderByCondstr = "117"
            ElseIf ReportFilters(0) = "SaleMan 2" Then
                saleman2 = True : OrderByCondstr = "117,118"
            ElseIf ReportFilters(0) = "SaleMan 3" Then
                saleman3 = True : OrderByCondstr = "117,118,119"

            End If

        End If
        ' Column 0 always holds the slot heading or salesman name. The amount columns that follow
        ' must match, in order, the fields written in the loop for the same ReportFilters(6)
        ' value.
        MastList.Columns.Add("Saleman Name", 100, HorizontalAlignment.Left)
        If ReportFilters(6) = "SALE" Then
            MastList.Columns.Add("Salesman Sale Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "PURCHASE" Then
            MastList.Columns.Add("Salesman Purchase Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "RECEIPT" Then
            MastList.Columns.Add("Salesman Receipt Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "PAYMENT" Then
            MastList.Columns.Add("Salesman Payment Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Salesman Sale Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. On Sale", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Salesman Purc. Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. On Purc.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Salesman Receipt Amount", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. On Receipt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Salesman Payment Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. On Payment", 150, HorizontalAlignment.Right)

        End If
        If ReportFilters(6) = "ALL" Then MastList.Columns.Add("Total Comm.", 150, HorizontalAlignment.Right)

        HideExcessLines(MastList)
        Dim Saleman1AsVoucherLevel As Boolean = False
        Dim Saleman2AsVoucherLevel As Boolean = False
        Dim Saleman3AsVoucherLevel As Boolean = False
        Dim CommnAsVoucherLevel As Boolean = False

        ' A slot set to "Voucher Level" changes both the commission aggregate in SQL (Max instead
        ' of sum) and which non-zero column gates its rows. The flag also travels in each row's
        ' Tag.
        If CType(AccountSettings.udtAccountSalesManConfigDet.CommissionApp1, String) = "Voucher Level" Then Saleman1AsVoucherLevel = True
        If CType(AccountSettings.udtAccountSalesManConfigDet.CommissionApp2, String) = "Voucher Level" Then Saleman2AsVoucherLevel = True
        If CType(AccountSettings.udtAccountSalesManConfigDet.CommissionApp3, String) = "Voucher Level" Then Saleman3AsVoucherLevel = True

        Dim Grp_Saleamt As Double = 0
        Dim Grp_Comision As Double = 0
        Dim Grp_Toamt As Double = 0
        ' Eleven slots (0 to 10). The widest layout, "ALL", fills ten of them: the name, eight
        ' amount/commission pairs and the total.
        Dim Lst_Arry_Str(10) As String

        RecordTitle("SalemanVoucherWise", MastList)
        HideExcessLines(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Only the header text depends on GROUP. The SQL below narrows by name only for "ONE".
        If ReportFilters(1) = "ALL" Then
            Lbl_Header4.Text = "Salesman Name : All Salesman "
        ElseIf ReportFilters(1) = "GROUP" Then
            Lbl_Header4.Text = "Salesman Group :  " & ReportFilters(2)
        ElseIf ReportFilters(1) = "ONE" Then
            Lbl_Header4.Text = "Salesman Name  :  " & ReportFilters(2)
        End If


        ' Both branches print the inclusive range used in the SQL's Between clause, in the
        ' company's chosen date style.
        If ReportOptions.Comp_CompanyDateType = IndianDateType Then
            Lbl_Header5.Text = "From : " & FormatIndianDate(CDate(ReportFilters(3))) & " To : " & FormatIndianDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        Dim atvch As String = 0
        Dim atdate As Long = -99999999999999
        Dim narr As String = ""
        ' The list starts with -1 so the IN clause is never empty. With no SM flags set it becomes
        ' "in (-1)", which matches no voucher type.
        Dim vchtypeslist = "-1"
        Dim FilterVchTypeCondStr As String
        If ReportFilters(6) = "ALL" Then
            ' With "Y", each enabled category also brings its paired type (3 beside 9, 10 beside
            ' 2). The SQL subtracts those paired types below.
            If ReportFilters(5) = "Y" Then
                If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then vchtypeslist &= ",9,3"
                If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then vchtypeslist &= ",2,10"
                If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then vchtypeslist &= ",19"
                If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then vchtypeslist &= ",14"
            Else
                If AccountSettings.udtAccountSalesManConfigDet.SMSale = True Then vchtypeslist &= ",9"
                If AccountSettings.udtAccountSalesManConfigDet.SMPurchase = True Then vchtypeslist &= ",2"
                If AccountSettings.udtAccountSalesManConfigDet.SMPayment = True Then vchtypeslist &= ",19"
                If AccountSettings.udtAccountSalesManConfigDet.SMReceipt = True Then vchtypeslist &= ",14"
            End If
            ' Example: with SMSale and SMReceipt on and "Y", this yields " and t2.vchtype  in
            ' (-1,9,3,14)".
            FilterVchTypeCondStr = " and t2.vchtype " & " in (" & vchtypeslist & ")"


        Else

            ' For a value of ReportFilters(6) that none of these lines match, FilterVchTypeCondStr
            ' stays Nothing, which VB concatenates as an empty string, so the SQL then has no
            ' voucher-type condition.
            If ReportFilters(5) = "Y" Then

                If ReportFilters(6) = "SALE" Then FilterVchTypeCondStr = " and t2.vchtype" & " in(" & "3,9" & ") "
                If ReportFilters(6) = "PURCHASE" Then FilterVchTypeCondStr = " and t2.vchtype" & " in(" & "10,2" & ")  "
                If ReportFilters(6) = "RECEIPT" Then FilterVchTypeCondStr = " and t2.vchtype" & " = " & 14
                If ReportFilters(6) = "PAYMENT" Then FilterVchTypeCondStr = " and t2.vchtype" & " = " & 19
            Else

                If ReportFilters(6) = "SALE" Then FilterVchTypeCondStr = " and t2.vchtype = " & 9
                If ReportFilters(6) = "PURCHASE" Then FilterVchTypeCondStr = " and t2.vchtype = " & 2
                If ReportFilters(6) = "RECEIPT" Then FilterVchTypeCondStr = " and t2.vchtype = " & 14
                If ReportFilters(6) = "PAYMENT" Then FilterVchTypeCondStr = " and t2.vchtype = " & 19
            End If
        End If

        Dim MastCodeRef As Long
        Dim strsql As String
        strsql = ""
        ' The outer query adds the per-voucher rows of the inner UNION into one row per slot,
        ' salesman name and salesman code, producing the four amount and four commission totals
        ' read by the loop.
        strsql = " select "
        strsql = strsql & " saleman, salemanName, smancode"
        strsql = strsql & ",sum(slcom) as salecom,sum(slamt) as saleamt,sum(prcom) as purcom,sum(pramt) as puramt,sum(rscom) as rescom,sum(rsamt) as resamt,sum(pycom) as paycom,sum(pyamt) as payamt "

        strsql = strsql & " from  ("


        ' Placeholder first member of the UNION. It gives each later "union" a preceding select
        ' even when no slot is enabled. Because UNION removes duplicates, its all-zero rows
        ' collapse to one, and the outer "saleman <> 0" drops it.
        strsql = strsql & " select  0 as saleman,'' as salemanName,  0  as smancode,0 as vchcode,0 as vchtype ,0 as slcom ,0  as prcom ,0 as rscom ,0  as pycom,0 as slamt ,0  as pramt,0 as rsamt ,0  as pyamt from tran2 as t2 "

        ' Each slot branch tags its rows with a literal slot number (1, 2, 3). This keeps
        ' identical voucher figures from different slots distinct under UNION and drives the
        ' heading logic in the loop.
        If saleman1 = True Then
            strsql = strsql & " union "
            strsql = strsql & " select "
            strsql = strsql & " 1 as saleman,m1.name as salemanName,  t2.v84 as smancode,t2.vchcode,t2.vchtype  "
            ' At voucher level, the commission per voucher is the largest value among its lines
            ' rather than their sum. Amounts (v151) are summed in both modes.
            If Saleman1AsVoucherLevel = True Then
                ' The iif tests on t2.vchtype are valid because vchtype is a grouping column.
                ' Types 9 and 2 count positive, 3 and 10 negative, 14 and 19 positive. Example: a
                ' type 3 voucher with lines of 100 and 50 gives slamt -150.
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,Max(t2.v93),Max(t2.v93)*-1),0) as slcom,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,Max(t2.v93),Max(t2.v93)*-1),0) as prcom,iif(t2.vchtype in (14),Max(t2.v93),0) as rscom,iif(t2.vchtype in (19),Max(t2.v93),0) as pycom"
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v151),sum(t2.v151)*-1),0) as slamt,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v151),sum(t2.v151)*-1),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
            Else
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v93),sum(t2.v93)*-1),0) as slcom,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v93),sum(t2.v93)*-1),0) as prcom,iif(t2.vchtype in (14),sum(t2.v93),0) as rscom,iif(t2.vchtype in (19),sum(t2.v93),0) as pycom"
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v151),sum(t2.v151)*-1),0) as slamt,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v151),sum(t2.v151)*-1),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
            End If

            ' The inner join to master1 on the slot's code column drops lines whose code has no
            ' master row and supplies the name. The tran1 join supplies the voucher-level gate
            ' column.
            strsql = strsql & " from ((tran2   as t2 inner join master1 as m1 on m1.code = t2.v84) inner join tran1 as t1 on t1.vchcode = t2.vchcode)"
            ' Dates come through FormatDateLiteral and are inclusive at both ends. Lines with a
            ' zero slot code are excluded.
            strsql = strsql & " where   t2.trantype = 1 and  t2.dated Between  " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "   and   " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & FilterVchTypeCondStr & " and t2.v84 <> 0 "

            ' The name in ReportFilters(2) is turned into a code via MasterName2Code with 19, and
            ' only that salesman's lines are kept.
            If ReportFilters(1) = "ONE" Then MastCodeRef = 0 : strsql &= " and t2.v84 = " & MasterData.MasterName2Code(ReportFilters(2), 19, MastCodeRef)
            ' Voucher-level slots require the tran1 column to be non-zero; line-level slots
            ' require the tran2 column instead.
            If Saleman1AsVoucherLevel = True Then
                strsql = strsql & " and t1.v6 <> 0"
            Else
                strsql = strsql & " and t2.v96 <> 0"
            End If
            ' Grouping by voucher as well as salesman yields one row per salesman per voucher,
            ' which the outer query then totals.
            strsql = strsql & "  group by t2.v84,m1.name,t2.vchcode,t2.vchtype  "
        End If
        ' Same shape as slot 1, but using v85 for the code, v94 for commission, t1.v13 or t2.v97
        ' as the gate, and the slot 2 voucher-level flag.
        If saleman2 = True Then
            strsql = strsql & " union"
            strsql = strsql & " select "
            strsql = strsql & " 2 as saleman,m1.name as salemanName,   t2.v85 as smancode,t2.vchcode,t2.vchtype  "
            If Saleman2AsVoucherLevel = True Then
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,Max(t2.v94),Max(t2.v94)*-1),0) as slcom,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,Max(t2.v94),Max(t2.v94)*-1),0) as prcom,iif(t2.vchtype in (14),Max(t2.v94),0) as rscom,iif(t2.vchtype in (19),Max(t2.v94),0) as pycom"
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v151),sum(t2.v151)*-1),0) as slamt,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v151),sum(t2.v151)*-1),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
            Else
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v94),sum(t2.v94)*-1),0) as slcom,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v94),sum(t2.v94)*-1),0) as prcom,iif(t2.vchtype in (14),sum(t2.v94),0) as rscom,iif(t2.vchtype in (19),sum(t2.v94),0) as pycom"
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v151),sum(t2.v151)*-1),0) as slamt,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v151),sum(t2.v151)*-1),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
            End If

            strsql = strsql & " from ((tran2   as t2 inner join master1 as m1 on m1.code = t2.v85) inner join tran1 as t1 on t1.vchcode = t2.vchcode)"
            strsql = strsql & " where   t2.trantype = 1 and  t2.dated Between  " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "   and   " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & FilterVchTypeCondStr & " and t2.v85 <> 0 "

            If ReportFilters(1) = "ONE" Then MastCodeRef = 0 : strsql &= " and t2.v85 = " & MasterData.MasterName2Code(ReportFilters(2), 19, MastCodeRef)
            If Saleman2AsVoucherLevel = True Then
                strsql = strsql & " and t1.v13 <> 0"
            Else
                strsql = strsql & " and t2.v97 <> 0"
            End If

            strsql = strsql & "    group by   t2.v85,m1.name,t2.vchcode,t2.vchtype  "
        End If
        ' Same shape again for slot 3: v86 code, v95 commission, t1.v18 or t2.v98 gate.
        If saleman3 = True Then
            strsql = strsql & " union "
            strsql = strsql & " select "

            strsql = strsql & " 3 as saleman,m1.name as salemanName,   t2.v86 as smancode,t2.vchcode,t2.vchtype "
            If Saleman3AsVoucherLevel = True Then
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,Max(t2.v95),Max(t2.v95)*-1),0) as slcom,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,Max(t2.v95),Max(t2.v95)*-1),0) as prcom,iif(t2.vchtype in (14),Max(t2.v95),0) as rscom,iif(t2.vchtype in (19),Max(t2.v95),0) as pycom"
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v151),sum(t2.v151)*-1),0) as slamt,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v151),sum(t2.v151)*-1),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
            Else
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v95),sum(t2.v95)*-1),0) as slcom,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v95),sum(t2.v95)*-1),0) as prcom,iif(t2.vchtype in (14),sum(t2.v95),0) as rscom,iif(t2.vchtype in (19),sum(t2.v95),0) as pycom"
                strsql = strsql & ",iif(t2.vchtype in (3,9),iif(t2.vchtype = 9,sum(t2.v151),sum(t2.v151)*-1),0) as slamt,iif(t2.vchtype in (2,10),iif(t2.vchtype = 2,sum(t2.v151),sum(t2.v151)*-1),0) as pramt,iif(t2.vchtype in (14),sum(t2.v151),0) as rsamt,iif(t2.vchtype in (19),sum(t2.v151),0) as pyamt"
            End If

            strsql = strsql & " from ((tran2   as t2 inner join master1 as m1 on m1.code = t2.v86) inner join tran1 as t1 on t1.vchcode = t2.vchcode)"

            strsql = strsql & " where  t2.trantype = 1 and  t2.dated Between   " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  and   " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & FilterVchTypeCondStr & " and t2.v86<> 0 "

            If ReportFilters(1) = "ONE" Then MastCodeRef = 0 : strsql &= " and t2.v86 = " & MasterData.MasterName2Code(ReportFilters(2), 19, MastCodeRef)
            If Saleman3AsVoucherLevel = True Then
                strsql = strsql & " and t1.v18 <> 0"
            Else
                strsql = strsql & " and t2.v98 <> 0"
            End If
            strsql = strsql & "   group by  t2.v86,m1.name,t2.vchcode,t2.vchtype  "
        End If
        ' Ordering by slot first keeps each slot's salesmen contiguous, which the heading test in
        ' the loop depends on. Names then sort within a slot.
        strsql = strsql & " ) as vv where saleman <> 0 group by saleman,salemanName,smancode order by saleman,salemanName"

        ProgressCount = 1 'Updating Records

        Dim RecSet As New ADODB.Recordset
        ' The result is held in a fresh recordset read forward with MoveNext.
        RecSet = QueryExecutor.RunSqlQueryReturn(strsql, 1)

        Dim firstrecord As Integer = 0
        Dim colCntr As Integer = 0
        Dim listItem As New ListViewItem
        Dim Tmp_Saleman As String
        Dim TmpGrpTotal As Double = 0

        MastList.BeginUpdate()

        ' ADO reports -1 when the count is unknown, in which case the loop is skipped, just as for
        ' an empty result. The footer is still drawn afterwards.
        If RecSet.RecordCount > 0 Then
            While RecSet.EOF = False
                ' ProgressCount starts at 1, so with 4 records the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (ProgressCount / RecSet.RecordCount) * 100
                ProgressCount = ProgressCount + 1

                colCntr = 0
                TmpGrpTotal = 0
                ' Cleared for each record, because the heading row and the detail row share this
                ' array and a narrower layout must not show stale values.
                Lst_Arry_Str(0) = ""
                Lst_Arry_Str(1) = ""
                Lst_Arry_Str(2) = ""
                Lst_Arry_Str(3) = ""
                Lst_Arry_Str(4) = ""
                Lst_Arry_Str(5) = ""
                Lst_Arry_Str(6) = ""
                Lst_Arry_Str(7) = ""
                Lst_Arry_Str(8) = ""
                Lst_Arry_Str(9) = ""
                Lst_Arry_Str(10) = ""

                ' Picks the slot label and voucher-level flag for this row's Tag. A slot value
                ' outside 1 to 3 would keep the previous record's label.
                CommnAsVoucherLevel = False
                If RecSet.Fields("saleman").Value = 1 Then
                    Tmp_Saleman = "SaleMan 1"
                    CommnAsVoucherLevel = Saleman1AsVoucherLevel
                ElseIf RecSet.Fields("saleman").Value = 2 Then
                    Tmp_Saleman = "SaleMan 2"
                    CommnAsVoucherLevel = Saleman2AsVoucherLevel
                ElseIf RecSet.Fields("saleman").Value = 3 Then
                    Tmp_Saleman = "SaleMan 3"
                    CommnAsVoucherLevel = Saleman3AsVoucherLevel
                End If
                ' firstrecord starts at 0, which no slot equals, so the first record always gets a
                ' heading. After that, a heading appears only when the sorted slot number changes.
                If firstrecord <> RecSet.Fields("saleman").Value Then
                    If RecSet.Fields("saleman").Value = 1 Then
                        Lst_Arry_Str(colCntr) = "SaleMan 1"
                    ElseIf RecSet.Fields("saleman").Value = 2 Then
                        Lst_Arry_Str(colCntr) = "SaleMan 2"
                    ElseIf RecSet.Fields("saleman").Value = 3 Then
                        Lst_Arry_Str(colCntr) = "SaleMan 3"
                    End If
                    listItem = New ListViewItem(Lst_Arry_Str)
                    listItem.ForeColor = Color.Blue
                    MastList.Items.Add(listItem)
                End If

                ' Overwrites the heading label, so the detail row holds only the salesman's name
                ' in column 0.
                Lst_Arry_Str(colCntr) = RecSet.Fields("salemanName").Value

                colCntr = colCntr + 1

                ' Writes the eight figures in the same order as the "ALL" column headers, moving
                ' colCntr after each one, so array index, column and footer index stay aligned.
                If ReportFilters(6) = "ALL" Then
                    Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("saleamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' A blank footer slot is set to 0 first. String plus number is then summed
                    ' numerically under Option Strict Off. Example: "150.00" plus 50 is
                    ' reformatted as 200 to the currency decimal places.
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("saleamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1

                    ' Only the four commission fields feed TmpGrpTotal, which becomes the Total
                    ' Comm. column. Amounts are left out.
                    TmpGrpTotal += RecSet.Fields("salecom").Value
                    Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("salecom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("salecom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1

                    Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("puramt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("puramt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1

                    TmpGrpTotal += RecSet.Fields("purcom").Value
                    Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("purcom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("purcom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1

                    Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("resamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("resamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1

                    TmpGrpTotal += RecSet.Fields("rescom").Value
                    Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("rescom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("rescom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1

                    Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("payamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("payamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1

                    TmpGrpTotal += RecSet.Fields("paycom").Value
                    Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("paycom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("paycom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1

                Else
                    ' Single-category layouts write just an amount and a commission into columns 1
                    ' and 2, matching the two headers added for that category.
                    If ReportFilters(6) = "SALE" Then

                        Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("saleamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                        Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("saleamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        colCntr = colCntr + 1

                        Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("salecom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                        Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("salecom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        colCntr = colCntr + 1

                    ElseIf ReportFilters(6) = "PURCHASE" Then

                        Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("puramt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                        Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("puramt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        colCntr = colCntr + 1

                        Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("purcom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                        Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("purcom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        colCntr = colCntr + 1

                    ElseIf ReportFilters(6) = "RECEIPT" Then

                        Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("resamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                        Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("resamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        colCntr = colCntr + 1

                        Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("rescom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                        Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("rescom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        colCntr = colCntr + 1

                    ElseIf ReportFilters(6) = "PAYMENT" Then

                        Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("payamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                        Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("payamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        colCntr = colCntr + 1

                        Lst_Arry_Str(colCntr) = FormatAmount(RecSet.Fields("paycom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                        Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + RecSet.Fields("paycom").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        colCntr = colCntr + 1

                    End If
                End If

                ' Runs after the four commission fields, so colCntr is 9 here, the last column
                ' added for "ALL".
                If ReportFilters(6) = "ALL" Then

                    Lst_Arry_Str(colCntr) = FormatAmount(TmpGrpTotal, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colCntr))) = 0 Then Throw_Total_Footer(colCntr) = 0
                    Throw_Total_Footer(colCntr) = FormatAmount(Throw_Total_Footer(colCntr) + TmpGrpTotal, DefaultInfoSettings.CurrencyDecimalPlace)
                    colCntr = colCntr + 1
                End If

                ' Remembered after the heading test, so the next record compares against this
                ' slot.
                firstrecord = RecSet.Fields("saleman").Value
                FillListViewData(MastList, Lst_Arry_Str, 0, 1, 1, 1, 0)

                listItem = New ListViewItem(Lst_Arry_Str)
                ' A semicolon list: report key, then the same seven positions this method reads
                ' from ReportFilters, with scope fixed to "ONE" and the salesman's name, followed
                ' by the voucher-level flag.
                listItem.Tag = "SalemanVoucherWise_L2;" & Tmp_Saleman & ";" & "ONE;" & RecSet.Fields("salemanName").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & CommnAsVoucherLevel & ";"

                MastList.Items.Add(listItem)

                RecSet.MoveNext()
            End While
        End If

        ' Draws the totals gathered in Throw_Total_Footer once all rows are in, inside the same
        ' BeginUpdate/EndUpdate pair.
        FillFooterTotal(MastList, Throw_Total_Footer)

        MastList.EndUpdate()
        ' Same closing state as the early exit: the flags are set and the progress bar is hidden.
        ' DoEvents then lets the form repaint.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
