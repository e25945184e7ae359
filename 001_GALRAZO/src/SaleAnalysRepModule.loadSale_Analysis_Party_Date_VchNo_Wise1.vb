' Builds a party-wise sales summary in a ListView for either a date range or a voucher-number
' range, driven by positional entries of ReportFilters. It first lays out the columns and header
' labels from the filters. It then walks every mastertype=1 master record that has a parent, finds
' its mastertype=2 children that appear in sale transactions, and runs one aggregate query per
' child to sum quantities, amounts and voucher counts. Those sums are accumulated per outer record
' and written into one row whose cells line up with the columns added earlier. Each figure is also
' added into the running footer totals in Throw_Total_Footer. AppGlobals.reportAbort is checked
' inside the loop and set True on exit, so the caller must clear it before each run.
Imports BL
Imports ADODB
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Math

Partial Public Class SaleAnalysRepModule


    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 is the account scope, with 1 and 2 holding the
    ''' group and the name. Entries 3 to 5 are the item scope, 6 to 8 the MC scope, and 9 chooses
    ''' "Date-Wise" or voucher numbers. Entries 10 and 12 are the voucher bounds, 11 and 13 the date
    ''' bounds. Entries 15, 16 and 17 toggle the Unit, GSTIN and quantity columns, 18 toggles
    ''' voucher counts, and 19 selects the sale mode.
    ''' </summary>
    Public Sub loadSale_Analysis_Party_Date_VchNo_Wise1(ByRef LableHading As Label,
                                                       ByRef PrgressBar As ProgressBar,
                                                       ByRef MastList As ListView,
                                                       ByRef ReportFilters As ArrayList,
                                                       ByRef Throw_Total_Footer() As String,
                                                       ByRef Lbl_Header2 As Label,
                                                       ByRef Lbl_Header3 As Label,
                                                       ByRef Lbl_Header4 As Label,
                                                       ByRef Lbl_Header5 As Label,
                                                       ByRef Lbl_Footer1 As Label,
                                                       ByRef Lbl_Footer2 As Label,
                                                       ByRef Lbl_Footer3 As Label,
                                                       ByRef Lbl_Footer4 As Label,
                                                       ByRef SelectedMaster() As String,
                                                       ByRef RefreshReport As CheckBox,
                                                       ByRef ReportReload As Boolean)
        ' Serves as the progress-bar numerator for the outer loop. It is reused as a scratch
        ' counter inside the inner loop and restored from GroupCnt afterwards.
        Dim TotalCnt As Long


        Dim Qry As String
        ' Acts as a one-shot guard. When the refresh box is checked and a load has already
        ' happened, the call only resets the abort flags and hides the progress bar. Otherwise
        ' ReportReload is set True, so the next checked call returns here instead of reloading.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Party Wise Sales (Date Range)"
        Dim ItmGrpCode As String = ""
        ' The account-group code list is fetched once, before the loop, and is reused in every
        ' per-party query when the account scope is GROUP.
        If ReportFilters(0) = "GROUP" Then
            ItmGrpCode = GetAccountGroupCodes(ReportFilters(1), False)
        End If
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Fills the header and footer labels and the footer array from the current filters. Header
        ' labels 2 to 5 are overwritten further down with report-specific text.
        Call GetFilterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim rst As New Recordset

        ' Column order here must match the order in which cells are written into Line below. The
        ' party name is always column 0, then the optional GSTIN and Unit, then quantities,
        ' amounts and counts.
        MastList.Columns.Add("Party Name", 340, HorizontalAlignment.Left)

        If ReportFilters(16) = "Y" Then
            MastList.Columns.Add("GSTIN", 140, HorizontalAlignment.Left)
        End If
        If ReportFilters(15) = "Y" Then
            MastList.Columns.Add("Unit", 140, HorizontalAlignment.Left)
        End If
        ' Quantity columns appear only when entry 17 is "Y"; their number (one or three) depends
        ' on the sale mode in entry 19.
        If ReportFilters(17) = "Y" Then
            If ReportFilters(19) = "Nett Sale" Then
                MastList.Columns.Add("Nett Sale. Qty", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters(19) = "Sales Only" Then
                MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Left)
            End If

        End If
        ' Amount columns are added for every recognised sale mode, independent of the quantity
        ' toggle. "Sales And Sales Return" gives three of them: sale, return and net.
        If ReportFilters(19) = "Nett Sale" Then
            MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(19) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(19) = "Sales Only" Then
            MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(19) = "Sales Return Only" Then
            MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Left)
        End If

        ' "Nett Sale" and "Sales And Sales Return" get separate sale and return voucher-count
        ' columns. Every other mode gets a single count column.
        If ReportFilters(18) = "Y" Then
            If ReportFilters(19) = "Nett Sale" Or ReportFilters(19) = "Sales And Sales Return" Then
                MastList.Columns.Add("No. of Vch.(Sale)", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("No. of Vch.(Return)", 100, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("No. of Vch.", 100, HorizontalAlignment.Left)
            End If
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called only after all columns exist, so the stored layout under this key is applied to
        ' the final column set.
        Call LoadDisplayLayout("SalesPartyWiseStandardDateVoucherWise", MastList)
        ' Thirteen cells, which is more than the widest layout needs: 1+1+1+3+3+2 = 11 columns.
        ' Cells past the last column stay as unused subitems.
        Dim Line(12) As String
        Call GetFilterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim itm As ListViewItem

        ' Index for the leading name, GSTIN and Unit cells. Later cells are placed by TotalColumn
        ' instead.
        Dim i As Object = 0
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Account : All Accounts "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account : Selected "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        End If
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Item : All Items "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item : Selected "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(5)
        End If
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If
        ' Date bounds are taken from entries 11 and 13. Voucher bounds come from entries 10 and
        ' 12. With the company date type the dates go through FormatCompanyDate, otherwise they
        ' are shown as dd-MM-yyyy.
        If ReportFilters(9) = "Date-Wise" Then
            If AppGlobals.Comp_CompanyDateType = Mints_DateType Then
                Lbl_Header5.Text = "Date From : " + FormatCompanyDate(ReportFilters(11)) + " To : " + FormatCompanyDate(ReportFilters(13))
            Else
                Lbl_Header5.Text = "Date From : " + Format(CDate(ReportFilters(11)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(13)), "dd-MM-yyyy")
            End If
        Else
            If AppGlobals.Comp_CompanyDateType = Mints_DateType Then
                Lbl_Header5.Text = "Vch No. From : " + Format(ReportFilters(10), "") + " To : " + Format(ReportFilters(12), "")
            Else
                Lbl_Header5.Text = "Vch No. From : " + Format(ReportFilters(10), "") + " To : " + Format(ReportFilters(12), "")
            End If
        End If

        Dim RstPartyWise As New Recordset
        Dim QryPartyWise As String
        ' Each outer record produces exactly one ListView row, in name order, whether or not it
        ' has any sales.
        QryPartyWise = "select code, name from master1 where mastertype=1 and parentgrp<>0 order by name"
        RstPartyWise = QueryExecutor.RunSqlQueryReturn(QryPartyWise, 1)
        TotalCnt = 1
        Dim SaleQty, SrtnQty, SaleAmt, SrtnAmt, SaleVch, SrtnVch, NettSaleQty, NettSaleAmt, PartyCode As Double
        Dim Party, PrevPartyName As String
        Dim PrevPartyCode, CurrentPartyCode As Double
        Dim TotalColumn As Integer

        PrevPartyName = ""
        Party = ""
        ' The starting value differs from the PartyCode of 0 used when nothing is found. This
        ' ensures the first row always receives its name cells.
        PrevPartyCode = CDbl("99999999999.99")
        CurrentPartyCode = 0
        While RstPartyWise.EOF <> True
            ' The caller or the early-exit branch can set this flag to stop the loop between outer
            ' records.
            If AppGlobals.reportAbort = True Then Exit Sub
            ' TotalCnt starts at 1, so with 4 outer records the bar shows 25, 50, 75, then 100 on
            ' the last record.
            PrgressBar.Value = (TotalCnt / RstPartyWise.RecordCount) * 100
            TotalCnt = TotalCnt + 1
            ' Saves the outer counter, because the inner loop resets TotalCnt to 1 and would
            ' otherwise corrupt the progress value.
            Dim GroupCnt As Double = TotalCnt
            ' All accumulators restart for each outer record, so a row shows only the sums of that
            ' record's children.
            SaleQty = 0
            SrtnQty = 0
            SaleAmt = 0
            SrtnAmt = 0
            SaleVch = 0
            SrtnVch = 0
            NettSaleQty = 0
            NettSaleAmt = 0
            TotalColumn = 0

            PrevPartyName = CStr(0)
            Party = ""
            PartyCode = 0
            CurrentPartyCode = 0
            ' Selects the children of the current outer code whose code occurs as v150 in a
            ' trantype 1, vchtype 9 tran2 row. If there are none, the row is still added, with an
            ' empty party name and zero figures.
            Qry = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in(9)) and parentgrp in (" & RstPartyWise.Fields("code").Value & ")"
            Dim PartyRst As New Recordset
            PartyRst = QueryExecutor.RunSqlQueryReturn(Qry, 1)
            If PartyRst.RecordCount > 0 Then
                While PartyRst.EOF <> True
                    ' Each correlated subquery re-reads tran2 for this one v80 and range, summing
                    ' v145 as quantity and v151 as amount. vchtype 9 feeds the sale columns and
                    ' vchtype 3 feeds the return columns. The account, item and MC filters
                    ' appended to the outer WHERE decide only whether a row comes back; they are
                    ' not applied inside these sums.
                    Qry = "     select v80,(select sum(v145) from tran2 as t where t.v80=tran2.v80 and vchtype=9 and v80=" & PartyRst.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        ' Both date bounds are inclusive and go through SqlDate, so the literal
                        ' format matches what the database expects for the dated column.
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        ' Voucher numbers are compared as trimmed text, not numbers. A range "1"
                        ' to "2" therefore also includes "10" and "100", because they sort between
                        ' "1" and "2".
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    Qry = Qry + " ) as saleqty"
                    Qry = Qry + " , (select sum(v145) from tran2 as t where t.v80=tran2.v80 and vchtype=3 and v80=" & PartyRst.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    Qry = Qry + " ) as srtnqty"

                    Qry = Qry + " , (select sum(v151) from tran2 as t where t.v80=tran2.v80 and vchtype=9 and v80=" & PartyRst.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    Qry = Qry + " ) as saleamt"
                    Qry = Qry + " , (select sum(v151) from tran2 as t where t.v80=tran2.v80 and vchtype=3 and v80=" & PartyRst.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    Qry = Qry + " ) as srtnamt"

                    ' Counts tran1 vouchers whose v1 is this party, with the same vchtype split
                    ' and range as the amount columns.
                    Qry = Qry + " ,(select count(vchcode) from tran1 as t where t.v1=tran2.v80 and vchtype=9 and v80=" & PartyRst.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    Qry = Qry + " ) as salevch"
                    Qry = Qry + " ,(select count(vchcode) from tran1 as t where t.v1=tran2.v80 and vchtype=3 and v80=" & PartyRst.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    Qry = Qry + " ) as srtnvch"

                    Qry = Qry + " , (select sum(v145) from tran2 as t where t.v80=tran2.v80 and vchtype in (9,3) and v80=" & PartyRst.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    Qry = Qry + " ) as nettsaleqty"

                    Qry = Qry + " , (select sum(v151) from tran2 as t where t.v80=tran2.v80 and vchtype in (9,3) and v80=" & PartyRst.Fields("code").Value & ""
                    If ReportFilters(9) = "Date-Wise" Then
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    Qry = Qry + " ) as nettsaleamt"
                    ' The party name is looked up per row and later becomes the first cell of the
                    ' ListView row.
                    Qry = Qry + "  ,(select name from master1 as m where m.code=tran2.v80) as party"

                    ' Only trantype 1 rows of vchtype 9 or 3 in the range qualify for the outer
                    ' row, and the scope filters that follow narrow this further.
                    Qry = Qry + "  from tran2 where trantype=1 and vchtype in (9,3) and v80=" & PartyRst.Fields("code").Value & " "
                    If ReportFilters(9) = "Date-Wise" Then
                        Qry = Qry + " and dated >= " & SqlDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(13)), 0, False) & " "
                    Else
                        Qry = Qry + " and ltrim(vchno) >='" & EscapeSqlValue(ReportFilters(10)) & "'  and  ltrim(vchno) <='" & EscapeSqlValue(ReportFilters(12)) & "' "
                    End If
                    If ReportFilters(0) = "ONE" Then
                        Qry = Qry + " and v80 in  (select code from master1 where mastertype=2 and  (name='" & EscapeSqlValue(ReportFilters(2)) & "' or alias='" & EscapeSqlValue(ReportFilters(2)) & "')) "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        ' With an empty ItmGrpCode the list becomes "( -1 )". Otherwise the group
                        ' codes are followed by -1.
                        Qry = Qry + " and v80 in (select code from master1 where mastertype=2 and parentgrp in (" + ItmGrpCode + " -1 )) "
                    ElseIf ReportFilters(0) = "ALL" Then
                        Qry = Qry + " "
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        ' AppGlobals.TempSelectedAccount is pasted straight into the IN list, so
                        ' it must already hold comma-separated numeric codes.
                        Qry = Qry + " and v80 in (" + AppGlobals.TempSelectedAccount + ") "
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        ' The category name is turned into its code with type 101 for accounts.
                        ' Item categories below use 121.
                        Qry = Qry + " and v80 in (select mastercode from mastercategory where catecode = " + CStr(MasterData.MasterName2Code(ReportFilters(2), 101, 0)) + ")"
                    End If

                    ' No branch is needed for ALL, because no item condition means every item
                    ' qualifies.
                    If ReportFilters(3) = "ONE" Then
                        Qry = Qry + "  and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & EscapeSqlValue(ReportFilters(5)) & "' or alias='" & EscapeSqlValue(ReportFilters(5)) & "') ) "
                    ElseIf ReportFilters(3) = "GROUP" Then
                        Dim ItmGrpCode1 As String = GetItemGroupCodes(ReportFilters(4))
                        Qry = Qry + " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" + ItmGrpCode1 + "-1))  "
                    ElseIf ReportFilters(3) = "SELECTED" Then
                        Qry = Qry + " and mastercode1 in (" + AppGlobals.TempSelectedItem + ")  "
                    ElseIf ReportFilters(3) = "CATEGORY" Then
                        Qry = Qry + " and mastercode1 in (select mastercode from mastercategory where catecode = " + CStr(MasterData.MasterName2Code(ReportFilters(5), 121, 0)) + ")"
                    End If

                    ' MC filters compare tran2.mastercode2 against mastertype=11 masters,
                    ' following the same ONE/GROUP/SELECTED pattern as the item filter.
                    If ReportFilters(6) = "ONE" Then
                        Qry = Qry + " and  tran2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & EscapeSqlValue(ReportFilters(8)) & "' or alias='" & EscapeSqlValue(ReportFilters(8)) & "') ) "
                    ElseIf ReportFilters(6) = "GROUP" Then
                        Dim ItmGrpCode1 As String = GetMcGroupCodes(ReportFilters(7))
                        Qry = Qry + " and tran2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ItmGrpCode1 + "-1)) "
                    ElseIf ReportFilters(6) = "ALL" Then
                        Qry = Qry + ""
                    ElseIf ReportFilters(6) = "SELECTED" Then
                        Qry = Qry + " and tran2.mastercode2 in (" + AppGlobals.TempSelectedMC + ")"
                    End If
                    ' Since v80 is pinned to one code, grouping yields at most one row. The loop
                    ' below therefore runs zero or one time per child.
                    Qry = Qry + " group by v80 "
                    Rst = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                    PrevPartyName = ""
                    ' TotalCnt is reused here only as a row counter; its outer value was saved in
                    ' GroupCnt.
                    TotalCnt = 1
                    While Rst.EOF <> True
                        TotalCnt = TotalCnt + 1
                        ' Party and PartyCode are overwritten by every child that returns a row.
                        ' The outer row is therefore labelled and tagged with the last such child.
                        Party = Rst.Fields("Party").Value
                        PartyCode = Rst.Fields("v80").Value
                        ' A SUM or subquery over no matching rows comes back as DBNull, so each
                        ' field is added only when it has a value.
                        If Not IsDBNull(Rst.Fields("salevch").Value) Then
                            SaleVch = SaleVch + Rst.Fields("salevch").Value
                        End If
                        If Not IsDBNull(Rst.Fields("srtnvch").Value) Then
                            SrtnVch = SrtnVch + Rst.Fields("srtnvch").Value
                        End If
                        If Not IsDBNull(Rst.Fields("saleqty").Value) Then
                            ' Negative sums are flipped to positive before adding: a saleqty of -5
                            ' adds 5. Sale and return figures therefore accumulate as magnitudes
                            ' regardless of how they are signed in tran2.
                            If Rst.Fields("saleqty").Value < 0 Then
                                SaleQty = SaleQty + Rst.Fields("saleqty").Value * -1
                            Else
                                SaleQty = SaleQty + Rst.Fields("saleqty").Value
                            End If

                        End If
                        If Not IsDBNull(Rst.Fields("srtnqty").Value) Then
                            If Rst.Fields("srtnqty").Value < 0 Then
                                SrtnQty = SrtnQty + Rst.Fields("srtnqty").Value * -1
                            Else
                                SrtnQty = SrtnQty + Rst.Fields("srtnqty").Value
                            End If
                        End If
                        ' The net figure is recomputed from the accumulated magnitudes after each
                        ' child. For example, a sale of 10 and a return of 3 give 7.
                        NettSaleQty = SaleQty - SrtnQty

                        If Not IsDBNull(Rst.Fields("saleamt").Value) Then
                            If Rst.Fields("saleamt").Value < 0 Then
                                SaleAmt = SaleAmt + Rst.Fields("saleamt").Value * -1
                            Else
                                SaleAmt = SaleAmt + Rst.Fields("saleamt").Value
                            End If

                        End If
                        If Not IsDBNull(Rst.Fields("srtnamt").Value) Then
                            If Rst.Fields("srtnamt").Value < 0 Then
                                SrtnAmt = SrtnAmt + Rst.Fields("srtnamt").Value * -1
                            Else
                                SrtnAmt = SrtnAmt + Rst.Fields("srtnamt").Value
                            End If
                        End If
                        NettSaleAmt = SaleAmt - SrtnAmt
                        Rst.MoveNext()
                    End While
                    PartyRst.MoveNext()
                End While
            End If
            ' Restores the outer progress counter after the inner loops reused TotalCnt.
            TotalCnt = GroupCnt
            ' Clears the cells left over from the previous outer record, because Line is reused
            ' for every row.
            Line(0) = ""
            Line(1) = ""
            Line(2) = ""
            Line(3) = ""
            Line(4) = ""
            Line(5) = ""
            Line(6) = ""
            Line(7) = ""
            Line(8) = ""
            Line(9) = ""
            i = 0
            ' The name, GSTIN and Unit cells are filled only when the code differs from the
            ' previous row's. Two consecutive records with no data, both with PartyCode 0, give
            ' the second row blank leading cells.
            If PrevPartyCode <> PartyCode Then
                Line(i) = Party
                i = i + 1
                If ReportFilters(16) = "Y" Then
                    Line(i) = "gst"
                    i = i + 1
                End If
                If ReportFilters(15) = "Y" Then
                    Line(i) = "Unit"
                    i = i + 1
                End If
            End If
            ' Data cells always start after the leading columns, whether or not they were filled.
            ' With GSTIN "Y" and Unit "N" this gives 1+1+0 = 2, so the first figure goes into
            ' Line(2).
            TotalColumn = 1 + If(CStr(ReportFilters(16)) = "Y", 1, 0) + If(CStr(ReportFilters(15)) = "Y", 1, 0)

            If ReportFilters(17) = "Y" Then
                If ReportFilters(19) = "Nett Sale" Then
                    Line(TotalColumn) = rndamt(NettSaleQty, 2)
                    ' A blank footer slot is seeded with 0 so CDbl does not fail. The slot then
                    ' holds a running total: "150.5" plus 20.25 becomes 170.75. Footer index
                    ' equals the column index.
                    If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                        Throw_Total_Footer(TotalColumn) = 0
                    End If
                    Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + NettSaleQty, 2)
                    TotalColumn = TotalColumn + 1
                ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                    Line(TotalColumn) = rndamt(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                        Throw_Total_Footer(TotalColumn) = 0
                    End If
                    Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + SaleQty, 2)
                    TotalColumn = TotalColumn + 1

                    Line(TotalColumn) = rndamt(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                        Throw_Total_Footer(TotalColumn) = 0
                    End If
                    Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + SrtnQty, 2)
                    TotalColumn = TotalColumn + 1

                    Line(TotalColumn) = rndamt(NettSaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                        Throw_Total_Footer(TotalColumn) = 0
                    End If
                    Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + NettSaleQty, 2)
                    TotalColumn = TotalColumn + 1

                ElseIf ReportFilters(19) = "Sales Only" Then
                    Line(TotalColumn) = rndamt(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                        Throw_Total_Footer(TotalColumn) = 0
                    End If
                    Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + SaleQty, 2)
                    TotalColumn = TotalColumn + 1


                ElseIf ReportFilters(19) = "Sales Return Only" Then
                    Line(TotalColumn) = rndamt(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                        Throw_Total_Footer(TotalColumn) = 0
                    End If
                    Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + SrtnQty, 2)
                    TotalColumn = TotalColumn + 1

                End If

            End If


            ' Amount cells follow the quantity cells, using the TotalColumn value left by the
            ' quantity block. This keeps them aligned with the headers whether or not quantities
            ' are shown.
            If ReportFilters(19) = "Nett Sale" Then
                Line(TotalColumn) = rndamt(NettSaleAmt, 2)
                If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                    Throw_Total_Footer(TotalColumn) = 0
                End If
                Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + NettSaleAmt, 2)
                TotalColumn = TotalColumn + 1
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                Line(TotalColumn) = rndamt(SaleAmt, 2)
                If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                    Throw_Total_Footer(TotalColumn) = 0
                End If
                Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + SaleAmt, 2)
                TotalColumn = TotalColumn + 1

                Line(TotalColumn) = rndamt(SrtnAmt, 2)
                If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                    Throw_Total_Footer(TotalColumn) = 0
                End If
                Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + SrtnAmt, 2)
                TotalColumn = TotalColumn + 1

                Line(TotalColumn) = rndamt(NettSaleAmt, 2)
                If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                    Throw_Total_Footer(TotalColumn) = 0
                End If
                Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + NettSaleAmt, 2)
                TotalColumn = TotalColumn + 1


            ElseIf ReportFilters(19) = "Sales Only" Then
                Line(TotalColumn) = rndamt(SaleAmt, 2)
                If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                    Throw_Total_Footer(TotalColumn) = 0
                End If
                Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + SaleAmt, 2)
                TotalColumn = TotalColumn + 1


            ElseIf ReportFilters(19) = "Sales Return Only" Then
                Line(TotalColumn) = rndamt(SrtnAmt, 2)
                If Len(Trim(Throw_Total_Footer(TotalColumn))) = 0 Then
                    Throw_Total_Footer(TotalColumn) = 0
                End If
                Throw_Total_Footer(TotalColumn) = rndamt(CDbl(Throw_Total_Footer(TotalColumn)) + SrtnAmt, 2)
                TotalColumn = TotalColumn + 1


            End If
            ' Voucher counts are written into the row but are not added into Throw_Total_Footer.
            ' For the two-count modes, TotalColumn advances once between the sale and return
            ' cells.
            If ReportFilters(18) = "Y" Then
                If ReportFilters(19) = "Nett Sale" Then
                    Line(TotalColumn) = rndamt(SaleVch, 2)
                    TotalColumn = TotalColumn + 1
                    Line(TotalColumn) = rndamt(SrtnVch, 2)
                ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                    Line(TotalColumn) = rndamt(SaleVch, 2)
                    TotalColumn = TotalColumn + 1
                    Line(TotalColumn) = rndamt(SrtnVch, 2)

                ElseIf ReportFilters(19) = "Sales Only" Then
                    Line(TotalColumn) = rndamt(SaleVch, 2)

                ElseIf ReportFilters(19) = "Sales Return Only" Then
                    Line(TotalColumn) = rndamt(SrtnVch, 2)

                End If
            End If


            ' Each string in Line becomes a subitem, so Line(0) is the text of the first column.
            itm = New ListViewItem(Line)


            ' The tag takes the form "DateVchPartyTrans;<party name>;" followed by ReportFilters
            ' entries 3 onward, each ending in ";". Drill-down code can read it back by splitting
            ' on ";".
            itm.Tag = "DateVchPartyTrans;" & MasterData.MasterCode2Name(PartyCode) & ";"
            For j As Integer = 3 To ReportFilters.Count - 1

                itm.Tag = itm.Tag & ReportFilters(j) & ";"
            Next
            ' Records this row's code so the next row can decide whether to repeat the leading
            ' name cells.
            PrevPartyCode = PartyCode
            If PrevPartyCode = 1.0E+18 Or PrevPartyCode <> PartyCode Then
                MastList.Items.Add(itm)
            End If


            MastList.Items.Add(itm)
            RstPartyWise.MoveNext()
        End While
        ' Marks the run as finished and hides the progress bar. These flags are left True, so a
        ' later run needs reportAbort reset to False or its loop stops on the first record.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Returns "" for Nothing or DBNull and otherwise doubles each single quote, so a'b becomes
    ''' a''b. The value can then sit inside a quoted SQL literal.
    ''' </summary>
    Private Shared Function EscapeSqlValue(ByVal Value As Object) As String
        If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
        Return CStr(Value).Replace("'", "''")
    End Function

End Class
