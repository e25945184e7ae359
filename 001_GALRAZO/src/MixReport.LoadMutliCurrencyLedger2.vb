' Fills a ListView with a multi-currency ledger for one account, showing each voucher's foreign
' amount, its rupee equivalent and a running rupee balance. The caller passes in the labels,
' progress bar and filter list. The opening balance is built first from the account's master row
' and from earlier transactions converted at their voucher rates. Transactions in the date range
' are then read in date order and added to it row by row. When the refresh box is ticked and a
' report is already loaded, the call only sets the abort flags and does not rebuild the report.
Imports System
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports DotNetInvoice30
Imports System.Drawing.Imaging
Imports System.Data.OleDb
Imports GALRAZO.CommonFunctions

Partial Public Class MixReport


    Public Sub LoadMutliCurrencyLedger2(ByRef LableHading As Label, ByRef Lable11 As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData

        Dim myItem As ListViewItem
        ' This path sets reportAbort, which ends the row loop below at its next check without
        ' reloading anything.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Marks a report as loaded, so a later call with RefreshReport ticked takes the abort
            ' path above.
            ReportReload = True

            LableHading.Text = "Mutli Currency Ledger"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            AssignHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Dated", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Currency", 120, HorizontalAlignment.Left)

            MastList.Columns.Add("Debit Amt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Amt", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Debit Amt(Rs)", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Amt(Rs)", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Balance(Rs)", 150, HorizontalAlignment.Right)


            Dim Substr(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim strsql As String
            ' The filters are used by index: 0 is the account name, 1 is "ALL" or "ONE", 3 is the
            ' currency name, and 5 and 6 are the start and end dates.
            Lbl_Header2.Text = "AccountName : " & ReportFilters(0)
            If ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "All Currency"
            Else
                Lbl_Header4.Text = "Currency : " & ReportFilters(3)
            End If


            If Comp_CompanyDateType = LibDateType Then
                Lbl_Header3.Text = "Date From : " & ASLLibDateType(ReportFilters(5)) & " To : " & ASLLibDateType(ReportFilters(6))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            Dim OpnBal As Double = 0
            ' Starts the opening balance from the account's v12 value. If several rows match, the
            ' loop keeps the last one.
            strsql = "Select v12 from master1 where code = " & MasterService.MasterName2Code(ReportFilters(0), 2) & ""
            Dim rsTemp As New ADODB.Recordset
            rsTemp = RunSqlQueryReturn(strsql, 1)
            Do While rsTemp.EOF = False
                OpnBal = rsTemp.Fields("v12").Value
                rsTemp.MoveNext()
            Loop
            rsTemp.Close()
            ' Groups the foreign amounts from before the start date by voucher rate (tran1.v24),
            ' so each group's sum can be converted once. For example, sums of 100 at rate 80 and
            ' -20 at rate 82 add 8000 - 1640 = 6360.
            strsql = "select sum(v3) as opn,currRate from (select v3,(select v24 from tran1 where vchcode=tran2.vchcode) as currRate"
            strsql = strsql & " from tran2 where trantype=0 and mastercode1=" & MasterService.MasterName2Code(ReportFilters(0), 2) & " "
            strsql = strsql & " and dated< " & CDateFmtd(ReportFilters(5)) & " "
            ' The currency filter is applied only for "ONE"; otherwise vouchers in every currency
            ' are counted.
            If ReportFilters(1) = "ONE" Then
                strsql = strsql & " and Vchcode in (select vchcode from tran1 where v23 =" & MasterService.MasterName2Code(ReportFilters(3), 7) & " )"
            End If
            strsql = strsql & " ) as v group by currRate"
            Dim rsTemp2 As New ADODB.Recordset
            rsTemp2 = RunSqlQueryReturn(strsql, 1)
            Do While rsTemp2.EOF = False
                OpnBal = OpnBal + (rsTemp2.Fields("opn").Value * rsTemp2.Fields("currRate").Value)
                rsTemp2.MoveNext()
            Loop
            rsTemp2.Close()
            Lbl_Header5.Text = "Opening Amt. : " & ASLLibMoneyFmt(OpnBal, Lable11)

            ' Set to the opening balance so that a period with no transactions still shows a
            ' closing figure.
            Lbl_Footer4.Text = "Closing Amt. : " & ASLLibMoneyFmt(OpnBal, Lable11)

            strsql = "select seriescode,dated,vchtype,vchcode,vchno,v3,mastercode1 "
            strsql = strsql & ",(select name from master1 where code in(select v23 from tran1 where vchcode=tran2.vchcode)) as curr"
            strsql = strsql & ",(select v24 from tran1 where vchcode=tran2.vchcode) as currRate"
            ' The Account column shows the first other account in the same voucher, taken by srno
            ' from trantype 0 rows, so it shows the other side of the entry.
            strsql = strsql & ",(select name from master1 where code in (select top 1 t.mastercode1 from tran2 as t where t.vchcode=tran2.vchcode and t.mastercode1<>" & MasterService.MasterName2Code(ReportFilters(0), 2) & " and trantype=0 order by srno)) as account"
            strsql = strsql & " from tran2 where trantype=0 and mastercode1=" & MasterService.MasterName2Code(ReportFilters(0), 2) & "" & " and dated >= " & CDateFmtd(ReportFilters(5)) & " and dated <= " & CDateFmtd(ReportFilters(6)) & ""
            If ReportFilters(1) = "ONE" Then
                strsql = strsql & " and Vchcode in (select vchcode from tran1 where v23 =" & MasterService.MasterName2Code(ReportFilters(3), 7) & " )"
            End If

            strsql = strsql & "  order by dated,vchno,vchcode"
            Dim rsTemp3 As New ADODB.Recordset
            rsTemp3 = RunSqlQueryReturn(strsql, 1)

            reccnt = 1
            Dim ClosingAmt As Double = 0
            Dim ClosingAmt3 As Double = 0
            Dim flg As Integer = 1
            If rsTemp3.RecordCount > 0 Then
                Do While rsTemp3.EOF = False
                    If reportAbort = True Then Exit Do
                    ' reccnt starts at 1, so with 4 rows the bar reads 25, 50, 75 and then 100.
                    PrgressBar.Value = reccnt / rsTemp3.RecordCount * 100
                    reccnt = reccnt + 1
                    ' All ten slots are cleared because each row fills only one of the debit and
                    ' credit columns, and the other must be blank, not left over from the previous
                    ' row.
                    Substr(0) = "" : Substr(1) = "" : Substr(2) = "" : Substr(3) = "" : Substr(4) = "" : Substr(5) = "" : Substr(6) = "" : Substr(7) = "" : Substr(8) = "" : Substr(9) = ""


                    ' Converts the row's foreign amount at its voucher's rate. For example, v3 =
                    ' -50 at rate 80 gives -4000.
                    Dim DrCRAmt As Double = rsTemp3.Fields("v3").Value * rsTemp3.Fields("currRate").Value
                    ' The first row builds on the opening balance and later rows on the previous
                    ' running total. With an opening of 1000, a -4000 row gives a balance of
                    ' -3000.
                    If flg = 1 Then
                        ClosingAmt = OpnBal + DrCRAmt
                        ClosingAmt3 = ClosingAmt
                        flg = 2
                    Else
                        ClosingAmt = ClosingAmt3 + DrCRAmt
                        ClosingAmt3 = ClosingAmt
                    End If
                    If Comp_CompanyDateType = LibDateType Then
                        Substr(0) = ASLLibDateType(rsTemp3.Fields("dated").Value)
                    Else
                        Substr(0) = Format(rsTemp3.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Substr(1) = MasterService.Vchtype2ShortName(rsTemp3.Fields("vchtype").Value)

                    Substr(2) = Trim(rsTemp3.Fields("vchno").Value)
                    Substr(3) = If(IsDBNull(rsTemp3.Fields("account").Value), "", CStr(rsTemp3.Fields("account").Value))
                    Substr(4) = If(IsDBNull(rsTemp3.Fields("curr").Value), "", CStr(rsTemp3.Fields("curr").Value))

                    ' Negative amounts go to the debit columns as positive figures, and zero or
                    ' positive amounts go to credit. So -50 shows 50.00 under Debit Amt.
                    If rsTemp3.Fields("v3").Value < 0 Then
                        Substr(5) = ConvDecimal(rsTemp3.Fields("v3").Value * -1, 2)
                    Else
                        Substr(6) = ConvDecimal(rsTemp3.Fields("v3").Value, 2)
                    End If
                    If DrCRAmt < 0.0 Then
                        Substr(7) = ConvDecimal(DrCRAmt * -1, 2)
                    Else
                        Substr(8) = ConvDecimal(DrCRAmt, 2)
                    End If
                    Substr(9) = ASLLibMoneyFmt(ClosingAmt, Lable11)


                    myItem = New ListViewItem(Substr)
                    MastList.Items.Add(myItem)
                    rsTemp3.MoveNext()
                    ' Updated on every row, so once the loop ends the footer holds the last
                    ' running balance.
                    Lbl_Footer4.Text = "Closing Amt." & ASLLibMoneyFmt(ClosingAmt, Lable11)
                Loop
            End If
            rsTemp3.Close()
        End If

        ' Runs on both paths, so the abort flag is set and the progress bar is hidden whether or
        ' not a report was built.
        tmpentercnt = True : reportAbort = True
        PrgressBar.Visible = False : Application.DoEvents()

    End Sub

End Class
