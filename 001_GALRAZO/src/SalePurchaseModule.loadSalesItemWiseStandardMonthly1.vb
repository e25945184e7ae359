' Builds a sales transaction listing for one item: each row is one sale voucher line with its
' date, party, voucher number, quantity, optional unit, price and amount, and a GST figure.
' ReportFilters drives everything: it sets the header labels, decides which columns exist, and
' adds the item, account and MC conditions to a single grouped query on tran2. Rows are then
' written to MastList in column order, and running totals are kept in Throw_Total_Footer at the
' same column index. The shared AppGlobals flags reportAbort and tmpentercnt link this routine to
' whatever stops or re-enters the report.
Imports System.Math
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Management
Imports System.Convert
Partial Public Class SalePurchaseModule
    ''' <summary>
    ''' Filter slots: 0–2 item scope, 3–5 account scope, 6–8 MC scope, 9–10 date range, 12 unit
    ''' choice, 13 amount, 14 price, 15 GST, 16 item code. Callers must keep the slots in this
    ''' order.
    ''' </summary>
    Sub loadSalesItemWiseStandardMonthly1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const CompanyDateType_NepaliDate As String = CompanyDateTypeAD
        Dim ReportRowCounter As Long
        ' With Refresh ticked and a report already loaded, the call only sets the abort flags,
        ' hides the progress bar and returns. This is how a second call stops a running load
        ' instead of starting a new one.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Marked as loaded before any work starts, so a later call with Refresh ticked takes the
        ' stop branch above.
        ReportReload = True

        LableHading.Text = "Item Transaction Sale"
        Dim AccountGroupCodes = ""
        ' The group code list is fetched only in GROUP mode because only that account branch of
        ' the query uses it.
        If ReportFilters(3) = "GROUP" Then
            AccountGroupCodes = GetAccountGroupCodes(ReportFilters(4), False)
        End If

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim ItemRs As New ADODB.Recordset
        Dim FromDate As String = ""
        Dim FromDateCond As String
        Dim ToDate As String
        Dim SqlQry As String
        ' FromDate holds the whole range condition, not just a start date, and is spliced directly
        ' into the WHERE clause. The helper is chosen by the company's date type.
        If AppGlobals.Comp_CompanyDateType = CompanyDateType_NepaliDate Then
            FromDate = NepaliDateRangeFilter(ReportFilters(9), ReportFilters(10))
        Else
            FromDate = DateRangeFilter(ReportFilters(9), ReportFilters(10))
        End If

        FromDateCond = "dated >= " & SqlFromDate(ReportFilters(9)) & ""
        ToDate = "dated < " & SqlToDate(ReportFilters(10)) & ""

        ' Columns are added in the same order as the ListVwItm slots filled in the loop. The
        ' optional Unit, Price and Amount columns must stay in step with the filter tests there,
        ' or values land under the wrong heading.
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)

        If ReportFilters(12) = "Main" Then
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(12) = "Alternate" Then
            MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(12) = "Sub" Then
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(14) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(15) = "Y" Then
            MastList.Columns.Add("GST Amt.", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Called after the columns exist, so saved widths can apply to the columns just built.
        LoadColumnWidths("SalesItemWiseStandardMonthly1", MastList)
        ' Holds 21 slots, but only 0–9 are cleared per row. The whole array becomes the
        ' ListViewItem, so unused slots turn into empty subitems.
        Dim ListVwItm(20) As String

        Dim Party As String = ""
        Dim qty As Double = 0
        Dim unit As String = ""
        Dim aunit As String = ""
        Dim sunit As String = ""

        Dim PrdRate As Double = 0
        Dim PrdAmt As Double = 0
        Dim GST As Double = 0
        Dim Dated As Double = 0
        ' The header text follows the account scope in slot 3. Any other value leaves Lbl_Header4
        ' as ClearReportLabels left it.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Account : All Accounts "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Account : Selected"
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(5)
        End If

        Lbl_Header2.Text = "Item Name : " & AppGlobals.MasterData.MasterCode2Name(CLng(ReportFilters(16)))
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected"
        End If
        Lbl_Header5.Text = "From : " & ReportFilters(9) & " To : " & ReportFilters(10)
        ' Each output row is one group of voucher, date, item, MC and unit codes. qty and amt are
        ' the summed v145 and v151 over that group, and party is the name of the tran1 v1 account
        ' on the same voucher.
        SqlQry = " select dated,vchno,vchcode,vchtype,seriescode ,mastercode1,mastercode2,v80,"
        SqlQry = SqlQry & "  (select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as party,"
        SqlQry = SqlQry & "  sum(v145) as qty, sum(v151) as amt,"
        SqlQry = SqlQry & "     (select name from master1 as m where m.code=tran2.v4) as unit,"
        SqlQry = SqlQry & "   (select name from master1 as m where m.code=tran2.v7) as aunit,"
        SqlQry = SqlQry & "   (select name from master1 as m where m.code=tran2.v10) as sunit,"
        ' GST comes from one GSTSummary row for the voucher, as igst+cgst+sgst. It is a
        ' voucher-level figure, not one split per item line.
        SqlQry = SqlQry & "  (select top 1 igstamt + cgstamt + sgstamt from GSTSummary as g where g.vchcode=tran2.vchcode "
        SqlQry = SqlQry & " ) as gst"
        ' Only trantype 1 rows of voucher types 9 and 3 for the single item in slot 16 are read.
        ' The item-scope conditions below can only narrow this further.
        SqlQry = SqlQry & " from tran2 where trantype=1 and " & FromDate & _
          " and vchtype in (9,3) and mastercode1 = " & CLng(ReportFilters(16)) & ""

        If ReportFilters(0) = "ONE" Then
            SqlQry = SqlQry & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(2)), "'", "''") & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The trailing -1 ends the code list the helper returns. If the helper returns
            ' nothing, the clause still reads in (-1), which is valid SQL.
            SqlQry = SqlQry & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & GetItemGroupCodes(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            SqlQry = SqlQry & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            SqlQry = SqlQry & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            SqlQry = SqlQry & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If

        ' ALL adds no account condition. Every other scope keeps only vouchers whose tran1 rows
        ' point at a matching account.
        If ReportFilters(3) = "ONE" Then
            SqlQry = SqlQry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "')) and vchtype in (9,3)  )  "
        ElseIf ReportFilters(3) = "GROUP" Then
            SqlQry = SqlQry & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AccountGroupCodes & " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            SqlQry = SqlQry & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            SqlQry = SqlQry & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) "
        End If
        If ReportFilters(6) = "ONE" Then
            SqlQry = SqlQry & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(8)), "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            SqlQry = SqlQry & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMCGroupCodes(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            SqlQry = SqlQry & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            SqlQry = SqlQry & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If
        SqlQry = SqlQry & " group by  dated,vchno,vchcode,vchtype,seriescode ,v80,mastercode1,mastercode2,v4,v7,v10 order by dated,vchno"

        ' The query is ordered by date, then voucher number, so rows appear in that order.
        ItemRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlQry, 1)
        ReportRowCounter = 1
        ' reportAbort is checked before each row, so a stop request leaves the rows loaded so far
        ' on screen.
        Do While ItemRs.EOF = False
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' Percentage done uses the 1-based row counter. With 50 records, row 1 gives 2 and row
            ' 50 gives 100.
            PrgressBar.Value = ReportRowCounter / ItemRs.RecordCount * 100
            ReportRowCounter = ReportRowCounter + 1

            ListVwItm(0) = ""
            ListVwItm(1) = ""
            ListVwItm(2) = ""
            ListVwItm(3) = ""
            ListVwItm(4) = ""
            ListVwItm(5) = ""
            ListVwItm(6) = ""
            ListVwItm(7) = ""
            ListVwItm(8) = ""
            ListVwItm(9) = ""

            Dated = 0
            Party = ""
            qty = 0
            unit = ""
            PrdRate = 0
            PrdAmt = 0
            GST = 0
            aunit = ""
            sunit = ""

            If IsDBNull(ItemRs.Fields("party").Value) = False Then
                Party = ItemRs.Fields("party").Value
            End If
            ' Both voucher types negate qty. Only the amount below differs by type: type 9 keeps
            ' the sign of the summed v151, and other types negate it.
            If ItemRs.Fields("vchtype").Value = 9 Then
                If IsDBNull(ItemRs.Fields("qty").Value) = False Then
                    qty = ItemRs.Fields("qty").Value * -1
                End If
            Else
                If IsDBNull(ItemRs.Fields("qty").Value) = False Then
                    qty = ItemRs.Fields("qty").Value * -1
                End If
            End If

            If IsDBNull(ItemRs.Fields("unit").Value) = False Then
                unit = ItemRs.Fields("unit").Value
            End If

            If ItemRs.Fields("vchtype").Value = 9 Then
                If IsDBNull(ItemRs.Fields("amt").Value) = False Then
                    PrdAmt = ItemRs.Fields("amt").Value
                End If
            Else
                If IsDBNull(ItemRs.Fields("amt").Value) = False Then
                    PrdAmt = ItemRs.Fields("amt").Value * -1
                End If
            End If

            ' Rate is amount per unit, left at 0 when qty is 0 to avoid dividing by zero. For
            ' example, type 9 with sum(v145)=10 and sum(v151)=500 gives qty -10 and rate -50.
            If qty <> 0 Then
                PrdRate = PrdAmt / qty
            End If

            If ItemRs.Fields("vchtype").Value = 9 Then
                If IsDBNull(ItemRs.Fields("gst").Value) = False Then
                    GST = ItemRs.Fields("gst").Value * -1
                End If
            Else
                If IsDBNull(ItemRs.Fields("gst").Value) = False Then
                    GST = ItemRs.Fields("gst").Value * -1
                End If
            End If

            If IsDBNull(ItemRs.Fields("aunit").Value) = False Then
                aunit = ItemRs.Fields("aunit").Value
            End If

            If IsDBNull(ItemRs.Fields("sunit").Value) = False Then
                sunit = ItemRs.Fields("sunit").Value
            End If

            ' Dated is reused as a running column index starting at 0, not as a date. Each write
            ' advances it, so the slot for each optional column depends on which earlier columns
            ' are switched on.
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_NepaliDate Then
                ListVwItm(CInt(Dated)) = ToNepaliDate(CDate(ItemRs.Fields("dated").Value))
            Else
                ListVwItm(CInt(Dated)) = Format(ItemRs.Fields("dated").Value, "dd-MM-yyyy")
            End If
            Dated = Dated + 1
            ListVwItm(CInt(Dated)) = Party
            Dated = Dated + 1
            ListVwItm(CInt(Dated)) = Trim(ItemRs.Fields("vchno").Value)
            Dated = Dated + 1
            ListVwItm(CInt(Dated)) = FormatAmount(qty, 2)
            ' Footer totals sit at the same index as their column and are kept as text. An empty
            ' slot is seeded with "0", and the sum is re-read with CDbl on every row, so the text
            ' FormatAmount produces must stay readable by CDbl.
            If Len(Trim(Throw_Total_Footer(CInt(Dated)))) = 0 Then
                Throw_Total_Footer(CInt(Dated)) = "0"
            End If
            Throw_Total_Footer(CInt(Dated)) = FormatAmount(CDbl(Throw_Total_Footer(CInt(Dated))) + qty, 2)
            Dated = Dated + 1
            ' Only one unit name is shown, chosen by slot 12. With any other value, no unit slot
            ' is used and later columns shift left by one.
            If ReportFilters(12) = "Main" Then
                ListVwItm(CInt(Dated)) = unit
                Dated = Dated + 1
            ElseIf ReportFilters(12) = "Alternate" Then
                ListVwItm(CInt(Dated)) = aunit
                Dated = Dated + 1
            ElseIf ReportFilters(12) = "Sub" Then
                ListVwItm(CInt(Dated)) = sunit
                Dated = Dated + 1
            End If
            If ReportFilters(14) = "Y" Then
                ' Price is always shown as a positive number. In the example above, -50 is shown
                ' as 50.
                If PrdRate > 0 Then
                    ListVwItm(CInt(Dated)) = FormatAmount(PrdRate, 2)
                    Dated = Dated + 1
                Else
                    ListVwItm(CInt(Dated)) = FormatAmount(PrdRate * -1, 2)
                    Dated = Dated + 1
                End If
            End If
            If ReportFilters(13) = "Y" Then
                ListVwItm(CInt(Dated)) = FormatAmount(PrdAmt, 2)
                If Len(Trim(Throw_Total_Footer(CInt(Dated)))) = 0 Then
                    Throw_Total_Footer(CInt(Dated)) = "0"
                End If
                Throw_Total_Footer(CInt(Dated)) = FormatAmount(CDbl(Throw_Total_Footer(CInt(Dated))) + PrdAmt, 2)
                Dated = Dated + 1
            End If
            ' The GST value and its footer total are written on every row, whatever slot 15 says.
            ListVwItm(CInt(Dated)) = FormatAmount(GST, 2)
            If Len(Trim(Throw_Total_Footer(CInt(Dated)))) = 0 Then
                Throw_Total_Footer(CInt(Dated)) = "0"
            End If
            Throw_Total_Footer(CInt(Dated)) = FormatAmount(CDbl(Throw_Total_Footer(CInt(Dated))) + GST, 2)
            Dated = Dated + 1
            Dim LvItem As New ListViewItem(ListVwItm)
            ' Tag stores vchcode;vchtype;seriescode; so code reading the selected item can find
            ' the voucher behind the row.
            LvItem.Tag = ItemRs.Fields("vchcode").Value & ";" & ItemRs.Fields("vchtype").Value & ";" & ItemRs.Fields("seriescode").Value & ";"
            MastList.Items.Add(LvItem)
            ItemRs.MoveNext()

        Loop
        ' The flags are set the same way as in the stop branch at the top, so a finished load and
        ' a stopped load leave the same shared state behind.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
