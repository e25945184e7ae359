' Builds an interstate IGST register in a ListView for one combination of IGST rate, cess rate and
' additional cess rate, with one row per voucher and running column totals kept in
' Throw_Total_Footer. A single SQL string is assembled from three parts: a branch filter, a date
' filter chosen by the report filters, and a UNION ALL of per-voucher-type selects picked by the
' report kind. The recordset is then walked row by row into list items. The shared flags
' AppGlobals.reportAbort and AppGlobals.tmpentercnt control stopping. ReportReload and the
' RefreshReport check box together decide whether a call loads the report or only stops it and
' hides the progress bar. The column layout, the row values and the footer indices all follow the
' same cess settings, so each value lands under its own column.
Imports System.Windows.Forms
Imports System.Drawing.Color
Imports VB = Microsoft.VisualBasic

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position. Entries 0 and 1 are the from and to dates, and 2, 3 and 4
    ''' are the IGST, cess (surcharge) and additional cess rates, each matched exactly after Val.
    ''' Entry 5 is the report kind, 6 is text shown in the headings, 7 is the date basis ("V" for
    ''' voucher date) and 8 is the ITC-claimed switch ("Y"). Only the four kinds tested below build
    ''' a query. ReportReload is ByRef, so its value carries over to the caller between calls.
    ''' </summary>
    Sub loadIGSTSummary2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                    ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                    ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                    ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, _
                    ByRef ReportReload As Boolean)
        Dim G_ExecQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim G_User As GALRAZO.MasterService = AppGlobals.MasterData
        Dim G_Setting As ConfigurationInfo.udtGSTInfoConfiguration = AppGlobals.GstInfoSettings
        ' Counts rows read so far; it feeds only the progress bar.
        Dim ReportProgFileCnt As Long
        Dim ItmX As ListViewItem
        Dim SQLQuery As String, BranchQuery As String, m As Integer
        ' Holds the text of one list row; index m walks it in column order.
        Dim DisplayValue() As String

        ' With the refresh box checked and a report already loaded, this call only raises the
        ' abort flag and hides the progress bar, so a second call acts as a stop. Otherwise the
        ' list is rebuilt and ReportReload is set to True, so the next call with the box checked
        ' takes this stop path.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' Columns are cleared as well as items because their count depends on the current cess
            ' settings.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call CreateFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' "ALL" leaves the branch filter empty. "ONE" and "GROUP" differ only in the flag
            ' passed to GenerateString. Any other group value also leaves rows unrestricted by
            ' seriescode.
            BranchQuery = ""
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    BranchQuery = BranchQuery & " and seriescode in (" & GenerateString(AppGlobals.ReportBranchName, False) & " ) "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    BranchQuery = BranchQuery & " and seriescode in (" & GenerateString(AppGlobals.ReportBranchName, True) & " ) "
                End If
            End If

            ' Column order must match the m index used later. Date is 0, voucher type 1, voucher
            ' number 2, party 3, taxable 4 and IGST 5. Cess is 6 when shown, and additional cess
            ' is 7, or 6 when cess is off.
            MastList.Columns.Add("Date ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 360, HorizontalAlignment.Left)
            MastList.Columns.Add("Taxable Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("IGST Amt", 150, HorizontalAlignment.Right)
            ' Either the company flag or the GST setting turns a cess column on. The row loop
            ' repeats exactly this test, so values and columns stay aligned.
            If AppGlobals.Comp_EnableCess Or G_Setting.EnableCess Then
                MastList.Columns.Add("Cess Amt", 150, HorizontalAlignment.Right)
            End If
            If AppGlobals.Comp_EnableACess Or G_Setting.EnableAddCess Then
                MastList.Columns.Add("Acess Amt", 150, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            m = 0

            ' Gives 11 slots (0 to 10), more than the at most eight columns.
            ReDim DisplayValue(10)
            Call Create_Heading("IGSTSummary2", MastList)

            Dim TransYear As String = ""

            ' "V" filters on GSTSummary.dated. Any other value keeps vouchers whose
            ' tran1.PurcBillDate is in range, so the bill date decides inclusion while the row
            ' still shows dated.
            If ReportFilters(7) = "V" Then
                TransYear = " and dated >= " & FormatDate(CDate(ReportFilters(0)), 0, False) & " and  dated <= " & FormatDate(CDate(ReportFilters(1)), 0, False)
            Else
                TransYear = " and vchcode in (select vchcode from tran1 as g where "
                TransYear &= " g.PurcBillDate >= " & FormatDate(CDate(ReportFilters(0)), 0, False) & " and  g.PurcBillDate <= " & FormatDate(CDate(ReportFilters(1)), 0, False)
                TransYear &= "    )"
            End If

            ' For input reports with filter 8 set to "Y", this replaces the date filter built
            ' above, so the choice made by filter 7 no longer applies. A voucher is kept if it is
            ' dated in range and its ITCClaimedMonth is 0 or its claimed month is inside the month
            ' span. It is also kept if its claimed month alone is inside that span, whatever its
            ' date. Month and year are compared together (year * 100 + month), so April to March holds.
            If ReportFilters(5) = "InputGstSummary" Or ReportFilters(5) = "DRCRInputGstSummary" Then
                If ReportFilters(8) = "Y" Then
                    ' Worked case for a span from April of year Y to March of Y+1. The bounds
                    ' become Y*100+4 and (Y+1)*100+3, so a claim in January of Y+1, which is
                    ' (Y+1)*100+1, falls between them. A voucher dated in range with
                    ' ITCClaimedMonth 0 is kept through the first branch.
                    TransYear = " and ((dated >=  " & FormatDate(CDate(ReportFilters(0)), 0, False) & "  and  dated <=  " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                                " and (ITCClaimedMonth =0 or( ITCClaimedYear * 100 + ITCClaimedMonth between " & VB.Year(ReportFilters(0)) * 100 + VB.Month(ReportFilters(0)) & " and " & VB.Year(ReportFilters(1)) * 100 + VB.Month(ReportFilters(1)) & _
                                ") ) )or (ITCClaimedYear * 100 + ITCClaimedMonth >= " & VB.Year(ReportFilters(0)) * 100 + VB.Month(ReportFilters(0)) & " and ITCClaimedYear * 100 + ITCClaimedMonth <= " & VB.Year(ReportFilters(1)) * 100 + VB.Month(ReportFilters(1)) & "))"
                End If
            End If
            ' The heading shows the range through ShowYrFrom for the TP_FinDate company date type,
            ' otherwise as dd-MM-yyyy. The same choice is made for each row's date below.
            If AppGlobals.Comp_CompanyDateType = TP_FinDate Then
                Lbl_Header3.Text = "Date From : " & ShowYrFrom(ReportFilters(0)) & " To : " & ShowYrFrom(ReportFilters(1))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            SQLQuery = ""

            ' Every kind repeats one select shape: amounts summed per voucher, grouped by date,
            ' type, number, code, series and party, with the party name looked up in master1. The
            ' parts differ only in the voucher-type subquery and in whether amounts are negated.
            ' TransYear and BranchQuery are appended to every part because each SELECT in a UNION
            ' ALL has its own WHERE.
            If ReportFilters(5) = "InputGstSummary" Then
                LableHading.Text = "Central Purchase ( " & ReportFilters(6) & " ) "
                Lbl_Header2.Text = "Central Purchase ( " & ReportFilters(6) & " ) "

                SQLQuery = " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt) as TaxableAmount,sum(igstamt) as IgstAmount,sum(SurchargeAmt) as CessAmount ,sum(ACessAmt) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from GSTSummary where LocalInterState=1 and igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                ' Voucher type 2 is taken with no t1 restriction.
                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 2 & ") "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode"

                SQLQuery = SQLQuery & " union all "

                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt) as TaxableAmount,sum(igstamt) as IgstAmount,sum(SurchargeAmt) as CessAmount ,sum(ACessAmt) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from GSTSummary where LocalInterState=1 and igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                ' Voucher type 16 counts only when its t1 label is one of these four purchase or
                ' expense labels.
                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 16 & " and t1 in ('Registered Expense (B2B)','RCM/Unreg. Expense','Tax Paid Expense (B2C)','Purchase-Interstate')) "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode"

                SQLQuery = SQLQuery & " union all "

                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt) as TaxableAmount,sum(igstamt) as IgstAmount,sum(SurchargeAmt) as CessAmount ,sum(ACessAmt) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from GSTSummary where LocalInterState=1 and igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery
                ' Voucher type 19 counts only for the 'Registered Expense (B2B)' label.
                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 19 & " and t1 in ('Registered Expense (B2B)')) "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode"

            ElseIf ReportFilters(5) = "OutputGstSummary" Then
                LableHading.Text = "Central Sale ( " & ReportFilters(6) & " ) "
                Lbl_Header2.Text = "Central Sale ( " & ReportFilters(6) & " ) "

                ' Both output parts negate every summed amount. A voucher whose rows sum to taxamt
                ' -1000 and igstamt -180 is listed as 1000 and 180, and it adds those positive
                ' values to the totals.
                SQLQuery = " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt*-1) as TaxableAmount,sum(igstamt*-1) as IgstAmount,sum(SurchargeAmt*-1) as CessAmount ,sum(ACessAmt*-1) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from GSTSummary where LocalInterState=1 and igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery
                SQLQuery = SQLQuery & " and  vchcode in (select vchcode from tran1 where vchtype=" & 9 & ") "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode"

                SQLQuery = SQLQuery & " union all"

                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt*-1) as TaxableAmount,sum(igstamt*-1) as IgstAmount,sum(SurchargeAmt*-1) as CessAmount ,sum(ACessAmt*-1) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from GSTSummary where LocalInterState=1 and igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery
                SQLQuery = SQLQuery & " and  vchcode in (select vchcode from tran1 where vchtype=" & 16 & " and t1 in ('Sales-Interstate'))  "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode"
            ElseIf ReportFilters(5) = "DRCRInputGstSummary" Then
                LableHading.Text = "Central Purc. Return ( " & ReportFilters(6) & " ) "
                Lbl_Header2.Text = "Central Purc. Return ( " & ReportFilters(6) & " ) "
                ' Purchase-return signs: voucher types 10 and 18 ('Dr. Note Received against
                ' Purchase') are summed as stored. Types 17 ('Cr. Note Received against Purchase')
                ' and 16 ('Purchase Return-Interstate (Dr. Note)') are negated.
                SQLQuery = " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt) as TaxableAmount,sum(igstamt) as IgstAmount,sum(SurchargeAmt) as CessAmount ,sum(ACessAmt) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from gstsummary " & _
                                        " where LocalInterState=1 and " & _
                                        " igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 10 & " ) "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode "

                SQLQuery = SQLQuery & " union all"
                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt) as TaxableAmount,sum(igstamt) as IgstAmount,sum(SurchargeAmt) as CessAmount ,sum(ACessAmt) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from gstsummary " & _
                                        " where LocalInterState=1 and " & _
                                        " igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                SQLQuery = SQLQuery & " and vchcode in ( select vchcode from tran1 where vchtype=" & 18 & " and t1 in ('Dr. Note Received against Purchase'))  "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode "

                SQLQuery = SQLQuery & " union all"
                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt*-1) as TaxableAmount,sum(igstamt*-1) as IgstAmount,sum(SurchargeAmt*-1) as CessAmount ,sum(ACessAmt*-1) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from gstsummary " & _
                                    " where LocalInterState=1 and " & _
                                    " igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 17 & " and t1 in ('Cr. Note Received against Purchase'))  "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode "

                SQLQuery = SQLQuery & " union all"
                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt*-1) as TaxableAmount,sum(igstamt*-1) as IgstAmount,sum(SurchargeAmt*-1) as CessAmount ,sum(ACessAmt*-1) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from gstsummary " & _
                                    " where LocalInterState=1 and " & _
                                    " igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 16 & " and t1 in ('Purchase Return-Interstate (Dr. Note)'))  "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode "

            ElseIf ReportFilters(5) = "DRCROutputGstSummary" Then
                LableHading.Text = "Central Sales Return ( " & ReportFilters(6) & " ) "
                Lbl_Header2.Text = "Central Sales Return ( " & ReportFilters(6) & " ) "
                ' Sales-return signs: voucher type 3 is negated. Types 18, 17 and 16, each limited
                ' to its own note or return label, are summed as stored.
                SQLQuery = " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt*-1) as TaxableAmount,sum(igstamt*-1) as IgstAmount,sum(SurchargeAmt*-1) as CessAmount ,sum(ACessAmt*-1) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from gstsummary " & _
                                        " where LocalInterState=1 and " & _
                                        " igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 3 & " )  "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode "

                SQLQuery = SQLQuery & " union all"
                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt) as TaxableAmount,sum(igstamt) as IgstAmount,sum(SurchargeAmt) as CessAmount ,sum(ACessAmt) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from gstsummary " & _
                                        " where LocalInterState=1 and " & _
                                        " igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 18 & " and t1 in ('Cr. Note Issued against Sale'))  "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode "

                SQLQuery = SQLQuery & " union all"
                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt) as TaxableAmount,sum(igstamt) as IgstAmount,sum(SurchargeAmt) as CessAmount ,sum(ACessAmt) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from gstsummary " & _
                                        " where LocalInterState=1 and " & _
                                        " igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 17 & " and t1 in ('Dr. Note Issued against Sale'))  "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode "

                SQLQuery = SQLQuery & " union all"
                SQLQuery = SQLQuery & " select dated,vchtype,vchno,vchcode,seriescode,partycode,sum(taxamt) as TaxableAmount,sum(igstamt) as IgstAmount,sum(SurchargeAmt) as CessAmount ,sum(ACessAmt) as AcessAmount,  "
                SQLQuery = SQLQuery & " (select name from master1 where code= GSTSummary.partycode) as pname from gstsummary " & _
                                        " where LocalInterState=1 and " & _
                                        " igstper = " & Val(ReportFilters(2)) & " And surcharge = " & Val(ReportFilters(3)) & " And acessrate = " & Val(ReportFilters(4))
                SQLQuery = SQLQuery & TransYear & BranchQuery

                SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where vchtype=" & 16 & " and t1 in ('Sale Return-Interstate (Cr. Note)'))  "
                SQLQuery = SQLQuery & " group by dated,vchtype,vchno,vchcode,seriescode,partycode "
            End If

            Dim rsResults As New ADODB.Recordset
            ' The whole union is run as one query, and its rows arrive in whatever order the
            ' database returns them.
            rsResults = G_ExecQuery.RunSqlQueryReturn(SQLQuery, 1)


            ' Starting at 1 makes the first row report 1/N. With four rows the bar shows 25, 50,
            ' 75 and 100. An empty result is at EOF at once, so the division never runs.
            ReportProgFileCnt = 1
            ' The flag is reset just before the loop. Anything that sets it True afterwards stops
            ' the loop at the top of the next row, and the rows already added stay in the list.
            AppGlobals.reportAbort = False

            While Not rsResults.EOF


                If AppGlobals.reportAbort Then Exit While
                PrgressBar.Value = (ReportProgFileCnt / rsResults.RecordCount) * 100
                ReportProgFileCnt = ReportProgFileCnt + 1
                ' Slots 0 to 6 are blanked for each row. Slot 7 is written only when both cess
                ' columns are on.
                DisplayValue(0) = ""
                DisplayValue(1) = ""
                DisplayValue(2) = ""
                DisplayValue(3) = ""
                DisplayValue(4) = ""
                DisplayValue(5) = ""
                DisplayValue(6) = ""
                m = 0
                If AppGlobals.Comp_CompanyDateType = TP_FinDate Then
                    ' Same date display choice as the heading, applied to the voucher date column.
                    DisplayValue(m) = ShowYrFrom(rsResults.Fields("dated").Value)
                Else
                    DisplayValue(m) = Format((rsResults.Fields("dated").Value), "dd-MM-yyyy")
                End If
                m = m + 1
                ' The numeric voucher type is shown through MasterService.Vchtype2ShortName.
                DisplayValue(m) = G_User.Vchtype2ShortName(rsResults.Fields("vchtype").Value)
                m = m + 1
                DisplayValue(m) = Trim(rsResults.Fields("vchno").Value)
                m = m + 1
                ' Party name comes from the correlated master1 lookup on partycode in the query.
                DisplayValue(m) = rsResults.Fields("pname").Value
                m = m + 1
                ' Amounts are shown with two decimals through GetFormattedNumber_View.
                DisplayValue(m) = GetFormattedNumber_View((rsResults.Fields("TaxableAmount").Value), 2)
                ' Totals are kept as formatted strings in Throw_Total_Footer at the same index as
                ' the column. A blank becomes 0, and the value is then parsed with CDbl, added to
                ' and reformatted. For example, "" plus 250.5 gives 250.5 in two-decimal form, and
                ' a next row of 100 makes it 350.5.
                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                Throw_Total_Footer(m) = GetFormattedNumber_View(CDbl(Throw_Total_Footer(m)) + CDbl(rsResults.Fields("TaxableAmount").Value), 2)
                m = m + 1
                DisplayValue(m) = GetFormattedNumber_View((rsResults.Fields("IgstAmount").Value), 2)
                If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                Throw_Total_Footer(m) = GetFormattedNumber_View(CDbl(Throw_Total_Footer(m)) + CDbl(rsResults.Fields("IgstAmount").Value), 2)
                m = m + 1
                ' This test matches the column test above, so with cess off the additional cess
                ' value moves to index 6, the same as its column.
                If AppGlobals.Comp_EnableCess Or G_Setting.EnableCess Then
                    DisplayValue(m) = GetFormattedNumber_View((rsResults.Fields("CessAmount").Value), 2)
                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                    Throw_Total_Footer(m) = GetFormattedNumber_View(CDbl(Throw_Total_Footer(m)) + CDbl(rsResults.Fields("CessAmount").Value), 2)
                    m = m + 1
                End If
                If AppGlobals.Comp_EnableACess Or G_Setting.EnableAddCess Then
                    DisplayValue(m) = GetFormattedNumber_View((rsResults.Fields("AcessAmount").Value), 2)
                    If Len(Trim(Throw_Total_Footer(m))) = 0 Then Throw_Total_Footer(m) = 0
                    Throw_Total_Footer(m) = GetFormattedNumber_View(CDbl(Throw_Total_Footer(m)) + CDbl(rsResults.Fields("AcessAmount").Value), 2)
                    m = m + 1
                End If
                ' The row is built from the whole DisplayValue array in index order.
                ItmX = New ListViewItem(DisplayValue)

                ' Tag keeps "vchcode;vchtype;seriescode;" with a trailing semicolon, for example
                ' "15;2;A;". It carries the voucher keys for this row beside the displayed text.
                ItmX.Tag = rsResults.Fields("vchcode").Value & ";" & rsResults.Fields("vchtype").Value & ";" & rsResults.Fields("seriescode").Value & ";"
                MastList.Items.Add(ItmX)
                rsResults.MoveNext()
            End While
            ' The recordset is closed after the last row or after an abort.
            rsResults.Close()
        End If
        ' Both paths end here. The flags are left True, the bar is hidden and DoEvents lets
        ' pending UI work run before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
