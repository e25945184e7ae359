' Builds the Receipt Register grid: one row per ledger line of voucher type 14 in a date range,
' plus optional vouchers that have only a header record, with Debit and Credit totals kept in
' Throw_Total_Footer. Each call either only raises the abort flags, when RefreshReport is checked
' and ReportReload is already set, or rebuilds the columns, runs one SQL query and fills the
' ListView. ReportFilters is read by position (series, date bounds, account-name column, column
' switches, GST nature, PDC and approval choices), so callers must keep that order.
' AppGlobals.reportAbort is tested on every row, so raising it stops the fill part-way.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class AccRepModule
#Region "Receipt Register Report"


    ''' <summary>
    ''' ReportReload is passed ByRef and set True when a load starts, so the caller's flag records
    ''' that a load has begun. With RefreshReport checked, the next call takes the abort-only
    ''' branch.
    ''' </summary>
    Public Sub loadRecReg(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, _
ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                    ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim masterrs As ADODB.Recordset
        Dim cnt As Integer
        Dim SrLine As String
        Dim footercount As Integer
        Dim strData() As String
        Dim itmX As System.Windows.Forms.ListViewItem
        Dim NewSearchArea As Long
        Dim NewLetter As String
        Dim Col1 As Double
        Dim SqlStr As String
        Dim clamt As Double

        ' Abort-only branch: it clears no rows, so whatever the grid already holds stays on
        ' screen.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Set before anything else so the caller's flag is raised even if the load is aborted
            ' later.
            ReportReload = True
            LableHading.Text = "Receipt Register"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call fillemptyrecord(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            NewSearchArea = 0
            cnt = 0

            ' The column order fixes the strData slots filled below: Date, Vch No, optional GST
            ' Nature, optional Mobile No., Account, Debit, Credit, Short Narration. The loop's
            ' clamt counter must follow the same optional-column switches.
            MastList.Columns.Add("Date", 157, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 157, HorizontalAlignment.Center)
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("GST Nature", 100)
            End If
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Mobile No.", 100)
            End If
            MastList.Columns.Add("Account", 297, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit", 157, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 157, HorizontalAlignment.Right)
            MastList.Columns.Add("Short Narration", 297)
            Call makeDisplayGrid(MastList)
            Do_Log_tbl("ReceiptRegister", MastList)

            ' Thirteen slots (0 to 12), more than the widest layout of eight columns needs.
            ReDim strData(12)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.BeginUpdate()
            Dim oldvchcode As Long

            ' Detail rows come from tran2 and carry cc = 0. Voucher-level fields (cancelled flag,
            ' approval values, GST nature, narrations) are pulled from tran1 by vchcode for each
            ' line.
            SqlStr = "select seriescode,dated,vchcode,vchno,mastercode1,srno,0 as cc,"

            SqlStr = SqlStr + "(select Cancelled from tran1 where vchcode=tran2.vchcode) as Cancelled,"
            SqlStr = SqlStr + "(select v40 from tran1 where vchcode = tran2.vchcode) as vchaproval,"
            SqlStr = SqlStr + "(select ApprovalStatus from tran1 where vchcode = tran2.vchcode) as vchaproval1,"
            SqlStr = SqlStr + "(select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,"
            SqlStr = SqlStr + "(select narration1 from tran1 where vchcode=tran2.vchcode) as Narr1,"
            SqlStr = SqlStr + "(select narration2 from tran1 where vchcode=tran2.vchcode) as Narr2,"
            ' ReportFilters(3) is pasted in as a column name of master1, so it chooses which
            ' master field is shown as the account name.
            SqlStr = SqlStr & "(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as AccName ,  "
            SqlStr = SqlStr + "(select t18 from master1 where code=tran2.mastercode1) as mobileno,  "
            SqlStr = SqlStr + " v8 as Amt"
            SqlStr = SqlStr + " from tran2  where vchtype=" & 14 & ""
            ' Both date bounds are inclusive.
            SqlStr = SqlStr & "   and dated >= " & Date2String(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & Date2String(CDate(ReportFilters(2)), 0, False) & ""

            ' A value of "N" drops lines whose t3 is 'PDC'. Any other value keeps them.
            If ReportFilters(9) = "N" Then
                SqlStr = SqlStr & " and t3 <>'PDC' "
            End If
            If ReportFilters(0) <> "--All Series--" Then
                SqlStr = SqlStr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 14) & "  "
            End If
            ' The GST nature filter and the approval filter share one tran1 subquery. Embedded
            ' quotes are doubled, so O'Neil becomes O''Neil in the literal.
            If ReportFilters(5) <> "All" Then
                SqlStr = SqlStr & "  and vchcode in (select vchcode from Tran1 where  t1= '" & Replace(CStr(ReportFilters(5)), "'", "''") & "'"
                If ReportFilters(10) = "N" Then
                    SqlStr = SqlStr & " and (Approvalstatus = 0 or v40 <> 0) "
                End If
                SqlStr = SqlStr & " ) "
            ElseIf ReportFilters(10) = "N" Then
                SqlStr = SqlStr & "  and vchcode in (select vchcode from Tran1 where (Approvalstatus = 0 or v40 <> 0)) "
            End If

            ' Optional second half: tran1 headers of type 14 that have no tran2 lines at all. They
            ' use v1 as the account and Amount as the value, with srno 0 and cc = 1 to mark them.
            If ReportFilters(8) = "Y" Then
                SqlStr = SqlStr & "  union all "
                SqlStr = SqlStr & "  select seriescode,dated,vchcode,vchno,v1 as mastercode1,0 as srno,1 as cc,Cancelled, v40 as vchaproval,ApprovalStatus as vchaproval1,t1 as gstNature,narration1 as Narr1,narration2 as Narr2,  "
                SqlStr = SqlStr & " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as AccName ,  "
                SqlStr = SqlStr & " (select t18 from master1 where code=tran1.v1) as mobileno ,Amount "
                SqlStr = SqlStr & " from tran1 where vchtype=" & 14 & " "
                SqlStr = SqlStr & "   and dated >= " & Date2String(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & Date2String(CDate(ReportFilters(2)), 0, False) & ""
                If ReportFilters(10) = "N" Then
                    SqlStr = SqlStr & " and (ApprovalStatus = 0 or v40 <> 0 ) "
                End If
                If ReportFilters(0) <> "--All Series--" Then
                    SqlStr = SqlStr & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 14) & "  "
                End If
                If ReportFilters(5) <> "All" Then
                    SqlStr = SqlStr & " and t1='" & Replace(CStr(ReportFilters(5)), "'", "''") & "'"
                End If
                ' This exclusion keeps a voucher from appearing both as detail lines and as a
                ' header row.
                SqlStr = SqlStr & " and vchcode not in (select distinct vchcode from tran2 where vchtype=" & 14 & ")"
            End If
            ' Sorting by date, number and then vchcode keeps all lines of one voucher next to each
            ' other, which the oldvchcode grouping in the loop depends on.
            SqlStr = SqlStr & "  order by dated,vchno,vchcode,srno "

            masterrs = New ADODB.Recordset
            masterrs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

            ' The period is printed in financial-year format or as dd-MM-yyyy, matching the
            ' company date setting, and the Date column uses the same choice.
            If AppGlobals.Comp_CompanyDateType = DatePeriod_Financial Then
                Lbl_Header5.Text = "From : " & FinYearDateFormat(ReportFilters(1)) & " To : " & FinYearDateFormat(ReportFilters(2))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            Col1 = CDbl("99999999999.99")

            ' A value no real vchcode should match, so the first row is always treated as the
            ' start of a voucher.
            oldvchcode = -9999999999999

            ProgressCounter = 1

            Do While masterrs.EOF = False
                ' Leaves early without computing footer totals or resetting the abort flag, so the
                ' grid holds only the rows added so far.
                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    masterrs.Close()
                    Exit Sub
                End If
                ' Percent is computed before the counter moves on. With 200 records, row 1 gives
                ' CInt(0.5) = 0 and row 200 gives 100.
                PrgressBar.Value = CInt(ProgressCounter / masterrs.RecordCount * 100)
                ProgressCounter = ProgressCounter + 1
                ' Clears slots 0 to 11 so values from the previous row do not carry over. clamt
                ' then walks the columns left to right.
                strData(0) = ""
                strData(1) = ""
                strData(2) = ""
                strData(3) = ""
                strData(4) = ""
                strData(5) = ""
                strData(6) = ""
                strData(7) = ""
                strData(8) = ""
                strData(9) = ""
                strData(10) = ""
                strData(11) = ""
                clamt = 0
                ' Only the first line of a voucher shows its date, number, GST nature and mobile
                ' number. Later lines of the same voucher leave these blank.
                If oldvchcode <> masterrs.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = DatePeriod_Financial Then
                        strData(CDbl(clamt)) = FinYearDateFormat(masterrs.Fields("dated").Value)
                        clamt = clamt + 1
                    Else
                        strData(CDbl(clamt)) = Format(masterrs.Fields("dated").Value, "dd-MM-yyyy")
                        clamt = clamt + 1
                    End If
                    strData(CDbl(clamt)) = Trim(masterrs.Fields("vchno").Value)
                    clamt = clamt + 1
                    If ReportFilters(6) = "Y" Then
                        If Not IsDBNull(masterrs.Fields("gstNature").Value) Then
                            strData(CDbl(clamt)) = masterrs.Fields("gstNature").Value
                        End If
                        clamt = clamt + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        If Not IsDBNull(masterrs.Fields("mobileno").Value) Then
                            strData(CDbl(clamt)) = masterrs.Fields("mobileno").Value
                        End If
                        clamt = clamt + 1
                    End If

                Else
                    ' Blanks are still written so that clamt reaches the Account slot at the same
                    ' index as on a first line.
                    strData(CDbl(clamt)) = ""
                    clamt = clamt + 1
                    strData(CDbl(clamt)) = ""
                    clamt = clamt + 1
                    If ReportFilters(6) = "Y" Then
                        strData(CDbl(clamt)) = ""
                        clamt = clamt + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        strData(CDbl(clamt)) = ""
                        clamt = clamt + 1
                    End If

                End If



                ' Account goes at the current index. With no optional columns this is slot 2, so
                ' Debit is 3, Credit is 4 and Narration is 5.
                strData(CDbl(clamt)) = masterrs.Fields("AccName").Value
                clamt = clamt + 1

                Dim narrstr As String
                narrstr = ""
                Dim narrstr2 As String
                narrstr2 = ""
                ' Narrations join as "Narr1,Narr2". If only the first is present, a trailing comma
                ' remains, e.g. "Cash recd,".
                If Not IsDBNull(masterrs.Fields("Narr1").Value) AndAlso Len(Trim(masterrs.Fields("Narr1").Value)) > 0 Then
                    narrstr = Trim(masterrs.Fields("Narr1").Value) & ","
                End If
                If Not IsDBNull(masterrs.Fields("Narr2").Value) AndAlso Len(Trim(masterrs.Fields("Narr2").Value)) > 0 Then
                    narrstr2 = Trim(masterrs.Fields("Narr2").Value)
                End If

                ' Cancelled and live vouchers place and total their amounts the same way. Only
                ' live vouchers get the narration text.
                If masterrs.Fields("Cancelled").Value = 0 Then
                    ' Zero or positive amounts skip the Debit slot and go to Credit. Example with
                    ' no optional columns: Amt 500 moves clamt from 3 to 4, so strData(4) and
                    ' Throw_Total_Footer(4) get 500.
                    If masterrs.Fields("Amt").Value >= 0 Then
                        clamt = clamt + 1
                        strData(CDbl(clamt)) = CurrencyFormat(masterrs.Fields("Amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        ' The running total is stored as formatted text. A blank slot is first set
                        ' to 0 so that CDbl can read it.
                        If Len(Trim(Throw_Total_Footer(CDbl(clamt)))) = 0 Then
                            Throw_Total_Footer(CDbl(clamt)) = 0
                        End If
                        Throw_Total_Footer(CDbl(clamt)) = CurrencyFormat(CDbl(Throw_Total_Footer(CDbl(clamt))) + CDbl(masterrs.Fields("amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf masterrs.Fields("Amt").Value < 0 Then
                        strData(CDbl(clamt)) = CurrencyFormat(masterrs.Fields("Amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(CDbl(clamt)))) = 0 Then
                            Throw_Total_Footer(CDbl(clamt)) = 0
                        End If
                        Throw_Total_Footer(CDbl(clamt)) = CurrencyFormat(CDbl(Throw_Total_Footer(CDbl(clamt))) + CDbl(masterrs.Fields("Amt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        clamt = clamt + 1
                    End If
                    ' Both amount paths land here at the Narration slot, e.g. slot 5 with no
                    ' optional columns.
                    clamt = clamt + 1
                    If oldvchcode <> masterrs.Fields("vchcode").Value Then
                        strData(CDbl(clamt)) = narrstr & narrstr2
                        clamt = clamt + 1
                    Else
                        strData(CDbl(clamt)) = ""
                        clamt = clamt + 1
                    End If

                Else  '---------------cancelled
                    ' No narration index is advanced here, so the Narration slot keeps the blank
                    ' set at the top of the loop.
                    If masterrs.Fields("Amt").Value >= 0 Then
                        clamt = clamt + 1
                        strData(CDbl(clamt)) = CurrencyFormat(masterrs.Fields("Amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(CDbl(clamt)))) = 0 Then
                            Throw_Total_Footer(CDbl(clamt)) = 0
                        End If
                        Throw_Total_Footer(CDbl(clamt)) = CurrencyFormat(CDbl(Throw_Total_Footer(CDbl(clamt))) + CDbl(masterrs.Fields("Amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf masterrs.Fields("Amt").Value < 0 Then
                        strData(CDbl(clamt)) = CurrencyFormat(masterrs.Fields("Amt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(CDbl(clamt)))) = 0 Then
                            Throw_Total_Footer(CDbl(clamt)) = 0
                        End If
                        Throw_Total_Footer(CDbl(clamt)) = CurrencyFormat(CDbl(Throw_Total_Footer(CDbl(clamt))) + CDbl(masterrs.Fields("Amt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        clamt = clamt + 1
                    End If

                End If


                ' The row is passed to addLinestoGrid2 with vchcode before the ListViewItem is
                ' built from the same array.
                Call addLinestoGrid2(MastList, strData, masterrs.Fields("Vchcode").Value, 1, 1, 1, 0)
                itmX = New System.Windows.Forms.ListViewItem(strData)
                ' Chocolate marks header-only rows from the union half (cc = 1).
                If masterrs.Fields("cc").Value <> 0 Then
                    itmX.ForeColor = Drawing.Color.Chocolate
                End If
                ' The tag holds "vchcode;seriescode;14;" so the row can be traced back to its
                ' voucher.
                itmX.Tag = masterrs.Fields("vchcode").Value & ";" & masterrs.Fields("seriescode").Value & ";" & 14 & ";"
                ' Maroon marks vouchers with a zero v40 and a non-zero ApprovalStatus when the
                ' approval switch is "Y". It is set after Chocolate, so it wins when both apply.
                If ReportFilters(10) = "Y" And masterrs.Fields("vchaproval").Value = 0 And masterrs.Fields("vchaproval1").Value <> 0 Then
                    itmX.ForeColor = Drawing.Color.Maroon
                End If
                MastList.Items.Add(itmX)

                ' Remembered for the next row's first-line test.
                oldvchcode = masterrs.Fields("vchcode").Value
                masterrs.MoveNext()
            Loop
            ' The returned array replaces the totals gathered in the loop.
            Throw_Total_Footer = Total_Lable_footer_Sum1(MastList, Throw_Total_Footer)
            MastList.EndUpdate()
            masterrs.Close()
            ' Both flags are left True after a full load, the same state the abort-only branch
            ' sets.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()


        End If
    End Sub


#End Region


End Class
