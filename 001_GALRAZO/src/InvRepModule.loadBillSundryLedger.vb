' Lists every posting of one bill sundry within a date range, one row per voucher line, with date,
' invoice number, party name, rate, operated-on amount and the unsigned amount under a column for
' its voucher type. Column headers are laid out first, then one query over tran2 runs and each row
' is written to the grid, its amount added to a per-column footer total. The RefreshReport and
' ReportReload pair decides between cancelling a running load and building a new one, and
' reportAbort is polled per row.
Imports ADODB
Imports System.Math

Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System
Imports System.Windows.Forms.SendKeys
Imports Microsoft.VisualBasic
Imports GALRAZO.Report_BL
Partial Public Class InvRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 bill sundry name, 1 and 2 the inclusive date range, 3
    ''' the master1 column used for the party name, 4 whether zero amounts are shown, 5 the voucher
    ''' type or All.
    ''' </summary>
    Public Sub loadBillSundryLedger(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim reccnt As Long
        ' A call while refresh is checked and the report already loaded only raises the abort
        ' flag; the Else branch builds the report.
        If CType(RefreshReport, System.Windows.Forms.CheckBox).Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Bill Sundry Ledger"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call rfilldetails(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim branch As String
            branch = ""
            ' Branch narrowing applies only when a branch other than ALL is chosen; ONE and GROUP
            ' differ in the second argument to fn_singlequotes, and any other group value leaves
            ' the filter empty.
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    branch = branch & " and seriescode in (" & fn_singlequotes(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    branch = branch & " and seriescode in (" & fn_singlequotes(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If

            ' Columns 0 to 4 are fixed; amount columns start at 5, and All adds four so that
            ' indexes 5 to 8 line up with the voucher type mapping in the row loop.
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Invoice No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Account", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("@", 80, HorizontalAlignment.Right)

            MastList.Columns.Add("Operated On", 150, HorizontalAlignment.Right)

            If ReportFilters(5) = "Sales" Then
                MastList.Columns.Add("Sale", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sale Return" Then
                MastList.Columns.Add("Sale Return", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase" Then
                MastList.Columns.Add("Purchase", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return" Then
                MastList.Columns.Add("Purchase Return", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "All" Then
                MastList.Columns.Add("Sale", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Return", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Purchase", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Purchase Return", 150, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add(ReportFilters(5), 150, HorizontalAlignment.Right)
            End If
            FormatListview(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Lbl_Header2.Text = "Bill Sundry : " & ReportFilters(0)
            If AppGlobals.Comp_CompanyDateType = CompanyDateType_AccountingDate Then
                Lbl_Header3.Text = "Date From : " & funcGetCompanyStartDateFY(ReportFilters(1)) & " To : " & funcGetCompanyStartDateFY(ReportFilters(2))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If


            Dim tmp_item(15) As String
            Call prepare_Productpartmast("BillSundryLedger", MastList)
            MastList.BeginUpdate()
            Dim Mastitm As ListViewItem
            Dim rs As Recordset
            Dim Strsql As String

            Strsql = "  select * from ( select Dated,vchtype,seriescode,vchcode,vchno,mastercode1,v6,v7,v3,"
            ' Party name reads the column named by ReportFilters(3) from the master referenced by
            ' v1 of the voucher's tran1 row; type is v1 of the bill sundry master, 0 meaning
            ' additive.
            Strsql = Strsql & " (select " & ReportFilters(3) & " from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode and vchtype=tran2.vchtype)) as partyname,"
            Strsql = Strsql & " (select v1 from master1 where code=tran2.mastercode1) as type from tran2 where "
            Strsql = Strsql & "   dated >= " & CDATEFUNC(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDATEFUNC(CDate(ReportFilters(2)), 0, False)
            Strsql = Strsql & "" & branch & ""
            ' All restricts to voucher types 3, 9, 2 and 10, the four mapped to amount columns
            ' below; any other choice becomes one type code through cmd_ledg_nam.
            If ReportFilters(5) = "All" Then
                Strsql = Strsql & " and vchtype in (3,9,2,10) "
            Else
                Strsql = Strsql & " and vchtype = " & cmd_ledg_nam(ReportFilters(5)) & ""
            End If
            ' The outer filter keeps only vouchers having some tran1 row whose v40 is non-zero.
            Strsql = Strsql & " and mastercode1 = " & AppGlobals.MasterName2Code(ReportFilters(0), 9, 0) & "  ) as v where v.vchcode in (select vchcode  from tran1 where v40 <> 0)"

            Strsql = Strsql & " order by dated,vchcode"
            rs = New Recordset
            rs = AppGlobals.RunSqlQueryReturn(Strsql, 1)

            reccnt = 1
            Dim tmp_amt As Double
            tmp_amt = 0
            While rs.EOF = False
                ' All nine cells are cleared per row, because in All mode only one of cells 5 to 8
                ' is filled and the others would otherwise keep the previous row's amount.
                tmp_item(0) = ""
                tmp_item(1) = ""
                tmp_item(2) = ""
                tmp_item(3) = ""
                tmp_item(4) = ""
                tmp_item(5) = ""
                tmp_item(6) = ""
                tmp_item(7) = ""
                tmp_item(8) = ""
                If AppGlobals.reportAbort Then
                    rs.Close()
                    GoTo ReportEnd
                End If
                ' reccnt starts at 1, so the last record brings the bar to 100.
                PrgressBar.Value = (reccnt / rs.RecordCount) * 100
                reccnt = reccnt + 1
                ' Every row belongs to the one bill sundry, so the header ends showing its nature;
                ' with no rows this method leaves it as it was.
                If rs.Fields("type").Value = 0 Then
                    Lbl_Header4.Text = "Nature : " & "Additive (+)"
                Else
                    Lbl_Header4.Text = "Nature : " & "Subtractive (-)"
                End If

                ' Amounts are shown unsigned with DBNull counted as zero: -150 becomes 150, and
                ' with ReportFilters(4) = "N" a zero row is skipped though it still advances the
                ' progress bar.
                tmp_amt = 0
                If IsDBNull(rs("v3").Value) = False Then tmp_amt = rs("v3").Value
                If tmp_amt < 0 Then
                    tmp_amt = tmp_amt * -1
                End If
                If ReportFilters(4) = "N" And tmp_amt = 0 Then
                    'zero amount, so avoid this rec
                Else
                    If AppGlobals.Comp_CompanyDateType = CompanyDateType_AccountingDate Then
                        tmp_item(0) = funcGetCompanyStartDateFY(rs.Fields("dated").Value)
                    Else
                        tmp_item(0) = Format(rs.Fields("Dated").Value, "dd-MM-yyyy")
                    End If
                    tmp_item(1) = Trim(rs.Fields("vchno").Value)
                    tmp_item(2) = rs.Fields("partyname").Value
                    tmp_item(3) = format_s(rs.Fields("v7").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " %"
                    tmp_item(4) = format_s(rs.Fields("v6").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                    If ReportFilters(5) = "All" Then
                        ' Voucher type picks the cell and footer slot: 9 to 5, 3 to 6, 2 to 7, 10
                        ' to 8; each slot is seeded with 0 when empty before adding.
                        If rs.Fields("vchtype").Value = 9 Then
                            tmp_item(5) = format_s(tmp_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                            Throw_Total_Footer(5) = format_s((Throw_Total_Footer(5) + tmp_amt), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf rs.Fields("vchtype").Value = 3 Then
                            tmp_item(6) = format_s(tmp_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                            Throw_Total_Footer(6) = format_s((Throw_Total_Footer(6) + tmp_amt), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf rs.Fields("vchtype").Value = 2 Then
                            tmp_item(7) = format_s(tmp_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = format_s((Throw_Total_Footer(7) + tmp_amt), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf rs.Fields("vchtype").Value = 10 Then
                            tmp_item(8) = format_s(tmp_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(8))) = 0 Then Throw_Total_Footer(8) = 0
                            Throw_Total_Footer(8) = format_s((Throw_Total_Footer(8) + tmp_amt), DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                    Else
                        tmp_item(5) = format_s(tmp_amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = format_s((Throw_Total_Footer(5) + tmp_amt), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Call Add_RowData(MastList, tmp_item, rs.Fields("Vchcode").Value, 1, 1, 1, rs.Fields("seriescode").Value)
                    Mastitm = New ListViewItem(tmp_item)
                    ' The tag holds voucher code, series code and voucher type, each followed by a
                    ' semicolon.
                    Mastitm.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Mastitm)
                End If
                rs.MoveNext()
            End While
            rs.Close()
            ' WritefooterTotal's result replaces the caller's totals array through ByRef; an abort
            ' jumps past this step.
            Throw_Total_Footer = WritefooterTotal(MastList, Throw_Total_Footer)
        End If
' Reached on completion, on abort and on the cancel path; unlike loadBalanceOnly this exit leaves
' tmpentercnt alone.
ReportEnd:
        MastList.EndUpdate()
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
