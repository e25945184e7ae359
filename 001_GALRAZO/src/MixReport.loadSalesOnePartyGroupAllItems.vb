' Builds a sales analysis in a ListView: one row per item for all parties under one account group.
' It reads every item master and runs one aggregate query per item against tran2 and tran1,
' limited to vouchers whose party sits under the chosen group. The values are written into columns
' chosen by the mode at ReportFilters(5) and the flags at 8, 9 and 10. The same mode and flags
' choose both the headers added first and the values written later, so the two sections must add
' columns in the same order. Column totals build up as formatted strings in Throw_Total_Footer, at
' the same index as each column. After the item loop, the average-price total is recalculated as
' total amount over total quantity. When RefreshReport is checked and ReportReload is already
' True, the call only raises the abort flags and hides the progress bar instead of rebuilding the
' list.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Data.SQLite
Partial Public Class MixReport

#Region "Sales Register"
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account group name, and 1 is 'Y' or 'N' for the
    ''' material center filter, with 2 holding its name. 3 and 4 are the from and to dates, 5 is the
    ''' mode text, and 6 is an SQL expression for the item caption. 7 set to 'Y' lists items with no
    ''' movement. 8, 9 and 10 set to 'Y' add the amount, GST and voucher-count columns. 12 and 13
    ''' are only copied into each row's Tag.
    ''' </summary>
    Sub loadSalesOnePartyGroupAllItems(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with Comp_CompanyDateType further down to choose how the date range is printed
        ' in the header.
        Const ad As String = CompanyDateTypeAD
        ' Master lookup that turns the account group name and the material center name into codes
        ' for the SQL IN lists.
        Dim DefMaster As GALRAZO.MasterService = AppGlobals.MasterData
        ' The 1-based position of the current item, used only to work out the progress bar
        ' percentage.
        Dim iCnt As Long
        ' Both conditions true means a refresh was asked for while ReportReload is already True.
        ' This branch leaves the list as it is, and the shared tail at the end of the method
        ' repeats the same flag and progress-bar steps.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the rebuild, so a later call made with the refresh box checked takes the
            ' abort branch above.
            ReportReload = True

            LableHading.Text = "One Party Group - All Items Sale Analysis"
            ' Rows and columns are both cleared because the set of columns depends on the filters
            ' and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer is passed here before any row adds to it. The adding code below
            ' treats a blank slot as zero, so each column's total starts at the first row that
            ' writes to it.
            Call Lbl_HeaderClear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "Account Group  : " & ReportFilters(0)
            ' The material center line appears only when index 1 is 'Y'. This matches the extra
            ' mastercode2 condition that every query below adds in the same case.
            If ReportFilters(1) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(2)

            ' Both branches parse ReportFilters(3) and (4) with CDate, so they must be convertible
            ' dates; the branches differ only in how the date is printed.
            If Comp_CompanyDateType = ad Then
                Lbl_Header3.Text = "Date From : " & DisplayDate(CDate(ReportFilters(3))) & " To : " & DisplayDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' Item name and unit are always columns 0 and 1. Each later header's position equals
            ' the Reportcol value used when the row and footer are filled, so a header added here
            ' without a matching value below shifts every later column.
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            ' The mode text picks the quantity columns: 'Sales And Sales Return' adds three (sale,
            ' return, nett), and each of the other three modes adds one. Text matching none of the
            ' four adds no quantity column.
            If ReportFilters(5) = "Nett Sale" Then
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)

            ElseIf ReportFilters(5) = "Sales Only" Then
                MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)

            ElseIf ReportFilters(5) = "Sales Return Only" Then
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            End If
            ' Each amount group ends with an Avg Price column. The end-of-report average total
            ' depends on that column sitting directly right of the nett or single amount column.
            If ReportFilters(8) = "Y" Then
                If ReportFilters(5) = "Nett Sale" Then
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                    MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If
            End If
            ' GST columns: 'Nett Sale' and the combined mode both show sale GST and return GST as
            ' separate columns; the single modes show only their own one.
            If ReportFilters(9) = "Y" Then
                If ReportFilters(5) = "Nett Sale" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If
            ' Voucher-count columns are always the last group. The value code below does not
            ' advance Reportcol after the last count because nothing follows it.
            If ReportFilters(10) = "Y" Then
                If ReportFilters(5) = "Nett Sale" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)

                ElseIf ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)


                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)

                End If
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called after every column is added, so the settings stored under this report key are
            ' applied to the final set of columns.
            Call LoadMasterListSettings("SalesOnePartyGroupAllItems", MastList)
            Dim itemdet As ListViewItem
            ' Reads one row per item master (mastertype=6). ReportFilters(6) is inserted as raw
            ' SQL, both as the Itemname expression and as the sort key, so it must be a valid
            ' expression on master1. The unit name comes from the master whose code equals this
            ' item's v1, and is null when none matches.
            Dim query As String = "select (" & ReportFilters(6) & ") as Itemname,code,(select m.name from master1 as m where m.code=master1.v1) as unit from master1 where mastertype=6 order by " & ReportFilters(6) & ""

            Dim rsrcdate As New ADODB.Recordset
            rsrcdate = QueryExecutor.RunSqlQueryReturn(query)

            ' Progress example: with 50 items the bar shows 2 on the first item, 50 on the 25th
            ' and 100 on the last.
            iCnt = 1
            Do While rsrcdate.EOF = False
                ' Checked once per item. If reportAbort is already True when the loop starts, no
                ' rows are added; when it becomes True partway through, the rows already added
                ' stay in the list.
                If reportAbort = True Then Exit Do
                ' The Double result is stored in the integer Value property and so is rounded: 1
                ' of 3 items gives 33.33, which becomes 33.
                PrgressBar.Value = (iCnt / rsrcdate.RecordCount) * 100
                iCnt = iCnt + 1

                ' Visual Basic keeps the value of a Dim without an initializer from one loop pass
                ' to the next. The explicit reset on the next line is what stops an item with no
                ' transactions from showing the previous item's figures.
                Dim salevch, srtnvch, saleqty, srtnqty, nettsaleqty, saleamt, srtnamt, nettsaleamt, saleGSTamt, srtnGSTamt As Double
                salevch = 0 : srtnvch = 0 : saleqty = 0 : srtnqty = 0 : nettsaleqty = 0 : saleamt = 0 : srtnamt = 0 : nettsaleamt = 0 : saleGSTamt = 0 : srtnGSTamt = 0

                Dim cndquery As String = ""


                ' Builds a single SELECT for this item. The outer WHERE names only this item code,
                ' so DISTINCT mastercode1 gives at most one row, and each aliased column is its
                ' own scalar subquery. Every subquery repeats the same party filter: vouchers in
                ' tran1 whose v1 is a mastertype=2 master with parentgrp in the chosen group's
                ' code.
                cndquery = "select DISTINCT mastercode1 "

                ' salevch counts distinct vchcode values among this item's tran2 lines of vchtype
                ' 9. A voucher carrying the item on three lines therefore counts once. The date
                ' range is tested on tran1 inside the voucher subquery.
                cndquery = cndquery & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (9)"
                cndquery = cndquery & " and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ") "
                ' With 'Y', a mastercode2 condition on tran2 is added before the derived table and
                ' the count are closed; with 'N', they are only closed. Each subquery's closing
                ' text is added only in these two branches, so index 1 is expected to hold 'Y' or
                ' 'N'.
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as m) as salevch"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as m) as salevch"
                End If
                ' srtnvch is the same distinct-voucher count, but for vchtype 3 in both tran2 and
                ' the tran1 subquery.
                cndquery = cndquery & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in ( select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (3)"
                cndquery = cndquery & "  and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ") "
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as v ) as srtnvch"

                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as v ) as srtnvch"
                End If

                ' saleqty sums v145 over trantype 1 lines of vchtype 9. The date and party-group
                ' tests sit inside the vchcode subquery, and the material center test sits on the
                ' tran2 line itself.
                cndquery = cndquery & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and trantype=1 and vchtype=9"
                cndquery = cndquery & "  and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (9)"
                cndquery = cndquery & "  and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ")"
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as saleqty"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as saleqty"
                End If

                ' srtnqty is the same sum of v145, restricted to vchtype 3.
                cndquery = cndquery & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and trantype=1 and vchtype=3"
                cndquery = cndquery & " and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (3)"
                cndquery = cndquery & " and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ") "
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as srtnqty"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as srtnqty"
                End If

                ' nettsaleqty sums vchtype 9 and 3 lines in one SUM, giving the signed total of
                ' both as stored. It is not saleqty minus srtnqty worked out in code.
                cndquery = cndquery & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and trantype=1"
                cndquery = cndquery & " and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (9,3)"
                cndquery = cndquery & " and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ")"
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as nettsaleqty"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as nettsaleqty"
                End If

                ' saleamt sums v3 with the same filters as saleqty. Amounts keep their stored sign
                ' when read back, unlike the quantities.
                cndquery = cndquery & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (9)"
                cndquery = cndquery & " and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ")"
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as saleamt"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as saleamt"
                End If

                ' srtnamt is the v3 sum over vchtype 3 lines only.
                cndquery = cndquery & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (3)"
                cndquery = cndquery & " and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ")"
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as srtnamt"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as srtnamt"
                End If

                ' nettsaleamt sums v3 over both voucher types in one SUM, the same way nettsaleqty
                ' does for quantity.
                cndquery = cndquery & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (9,3)"
                cndquery = cndquery & " and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ")"
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as nettsaleamt"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as nettsaleamt"
                End If

                ' Sale GST per line is v15+v16+v17, summed over vchtype 9 lines. A line where any
                ' of the three is null adds nothing to the SUM.
                cndquery = cndquery & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (9)"
                cndquery = cndquery & " and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ")"
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as salegstamt"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as salegstamt"
                End If

                ' Return GST is the same three-field sum over vchtype 3 lines.
                cndquery = cndquery & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (" & rsrcdate.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & DefMaster.MasterName2Code(ReportFilters(0), 1) & ")) and  vchtype in (3)"
                cndquery = cndquery & " and dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and dated <= " & rptDate(ReportFilters(4)) & ")"
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")) as srtngstamt"
                ElseIf ReportFilters(1) = "N" Then
                    cndquery = cndquery & ") as srtngstamt"
                End If

                ' The outer FROM decides only whether a row comes back: this item, trantype 1,
                ' vchtype 9 or 3, the date range, and the material center when filtered. It has no
                ' party-group test, so an item sold only to other parties still returns a row, but
                ' its subqueries give null and its figures stay zero.
                cndquery = cndquery & " FROM tran2 as t  WHERE t.mastercode1 in (" & rsrcdate.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (9,3)"
                cndquery = cndquery & "  and t.dated >= " & rptDate(ReportFilters(3))
                cndquery = cndquery & "  and t.dated <= " & rptDate(ReportFilters(4)) & ""
                If ReportFilters(1) = "Y" Then
                    cndquery = cndquery & " and t.mastercode2 in (" & DefMaster.MasterName2Code(ReportFilters(2), 11) & ")"
                End If

                Dim rstmp As New ADODB.Recordset
                rstmp = QueryExecutor.RunSqlQueryReturn(cndquery)
                ' Normally one row or none. If several came back, each field would hold the last
                ' non-null value read.
                Do While rstmp.EOF = False

                    ' A field is copied only when it is not DBNull. A count or SUM over no
                    ' matching rows leaves the zero set by the reset above.
                    If IsDBNull(rstmp.Fields("salevch").Value) = False Then salevch = rstmp.Fields("salevch").Value
                    If IsDBNull(rstmp.Fields("srtnvch").Value) = False Then srtnvch = rstmp.Fields("srtnvch").Value

                    ' Quantities are made non-negative: a stored total of -12.5 becomes 12.5. The
                    ' sign of a stored quantity therefore never reaches the report.
                    If IsDBNull(rstmp.Fields("saleqty").Value) = False Then
                        If rstmp.Fields("saleqty").Value < 0 Then
                            saleqty = rstmp.Fields("saleqty").Value * (-1)
                        Else
                            saleqty = rstmp.Fields("saleqty").Value
                        End If
                    End If

                    If IsDBNull(rstmp.Fields("srtnqty").Value) = False Then
                        If rstmp.Fields("srtnqty").Value < 0 Then
                            srtnqty = rstmp.Fields("srtnqty").Value * (-1)
                        Else
                            srtnqty = rstmp.Fields("srtnqty").Value
                        End If
                    End If

                    ' The absolute value is taken after both voucher types are summed. Stored
                    ' totals of -10 for sales and +3 for returns give a sum of -7, shown as 7.
                    If IsDBNull(rstmp.Fields("nettsaleqty").Value) = False Then
                        If rstmp.Fields("nettsaleqty").Value < 0 Then
                            nettsaleqty = rstmp.Fields("nettsaleqty").Value * (-1)
                        Else
                            nettsaleqty = rstmp.Fields("nettsaleqty").Value
                        End If
                    End If

                    ' Amounts and GST are copied with their stored sign, so they can show as
                    ' negative while the quantities beside them cannot.
                    If IsDBNull(rstmp.Fields("saleamt").Value) = False Then saleamt = rstmp.Fields("saleamt").Value
                    If IsDBNull(rstmp.Fields("srtnamt").Value) = False Then srtnamt = rstmp.Fields("srtnamt").Value
                    If IsDBNull(rstmp.Fields("nettsaleamt").Value) = False Then nettsaleamt = rstmp.Fields("nettsaleamt").Value
                    If IsDBNull(rstmp.Fields("salegstamt").Value) = False Then saleGSTamt = rstmp.Fields("salegstamt").Value
                    If IsDBNull(rstmp.Fields("srtngstamt").Value) = False Then srtnGSTamt = rstmp.Fields("srtngstamt").Value

                    rstmp.MoveNext()
                Loop
                rstmp.Close()


                ' Fourteen slots, 0 to 13. The widest layout, 'Sales And Sales Return' with
                ' amounts, GST and counts, uses 2+3+4+2+2 = 13 of them; the rest stay empty
                ' strings.
                Dim recorddetail(13) As String
                recorddetail(0) = "" : recorddetail(1) = "" : recorddetail(2) = "" : recorddetail(3) = "" : recorddetail(4) = "" : recorddetail(5) = "" : recorddetail(6) = "" : recorddetail(7) = "" : recorddetail(8) = "" : recorddetail(9) = "" : recorddetail(10) = "" : recorddetail(11) = "" : recorddetail(12) = "" : recorddetail(13) = ""
                ' Reportcol moves left to right. It is the shared index into recorddetail,
                ' Throw_Total_Footer and the list columns.
                Dim Reportcol As Integer = 0

                ' 'Y' at index 7 lists every item, including items with no movement in the period.
                ' Otherwise the Else branch keeps only items with a non-zero sale or return
                ' quantity.
                If ReportFilters(7) = "Y" Then

                    ' Convert.ToString turns a DBNull unit into an empty string. The item caption
                    ' is assigned as returned by the query.
                    recorddetail(Reportcol) = rsrcdate.Fields("Itemname").Value : Reportcol = Reportcol + 1 : recorddetail(Reportcol) = Convert.ToString(rsrcdate.Fields("unit").Value) : Reportcol = Reportcol + 1

                    If ReportFilters(5) = "Nett Sale" Then
                        recorddetail(Reportcol) = FormatDecimal(nettsaleqty, 2)
                        ' A blank footer slot is seeded with 0 so CDbl can parse it. The running
                        ' total is then stored back as a two-decimal string and parsed again for
                        ' the next row.
                        If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                        Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleqty, 2) : Reportcol = Reportcol + 1
                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        recorddetail(Reportcol) = FormatDecimal(saleqty, 2)
                        If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                        Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleqty, 2) : Reportcol = Reportcol + 1
                        recorddetail(Reportcol) = FormatDecimal(srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                        Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnqty, 2) : Reportcol = Reportcol + 1
                        recorddetail(Reportcol) = FormatDecimal(nettsaleqty, 2)
                        If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                        Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleqty, 2) : Reportcol = Reportcol + 1

                    ElseIf ReportFilters(5) = "Sales Only" Then
                        recorddetail(Reportcol) = FormatDecimal(saleqty, 2)
                        If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                        Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleqty, 2) : Reportcol = Reportcol + 1

                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        recorddetail(Reportcol) = FormatDecimal(srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                        Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnqty, 2) : Reportcol = Reportcol + 1
                    End If

                    If ReportFilters(8) = "Y" Then


                        ' In 'Nett Sale' the amount is nettsaleamt, and the average divides it by
                        ' the absolute nett quantity.
                        If ReportFilters(5) = "Nett Sale" Then

                            recorddetail(Reportcol) = FormatDecimal(nettsaleamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleamt, 2) : Reportcol = Reportcol + 1

                            ' Average price is amount over quantity, shown as 0 when quantity is
                            ' zero so there is no division by zero. For example, 1250 over 50
                            ' gives 25.00. This footer slot collects the sum of row averages,
                            ' which is replaced after the item loop.
                            If nettsaleqty = 0 Then
                                recorddetail(Reportcol) = FormatDecimal(0, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + 0, 2) : Reportcol = Reportcol + 1
                            Else
                                recorddetail(Reportcol) = FormatDecimal(nettsaleamt / nettsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleamt / nettsaleqty, 2) : Reportcol = Reportcol + 1
                            End If

                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            ' The combined mode writes sale, return and nett amounts in the same
                            ' order as their headers, then an average based on the nett figures.
                            recorddetail(Reportcol) = FormatDecimal(saleamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleamt, 2) : Reportcol = Reportcol + 1
                            recorddetail(Reportcol) = FormatDecimal(srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnamt, 2) : Reportcol = Reportcol + 1
                            recorddetail(Reportcol) = FormatDecimal(nettsaleamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleamt, 2) : Reportcol = Reportcol + 1
                            If nettsaleqty = 0 Then
                                recorddetail(Reportcol) = FormatDecimal(0, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + 0, 2) : Reportcol = Reportcol + 1
                            Else
                                recorddetail(Reportcol) = FormatDecimal(nettsaleamt / nettsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleamt / nettsaleqty, 2) : Reportcol = Reportcol + 1
                            End If

                        ElseIf ReportFilters(5) = "Sales Only" Then
                            recorddetail(Reportcol) = FormatDecimal(saleamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleamt, 2) : Reportcol = Reportcol + 1
                            ' 'Sales Only' divides saleamt by saleqty, so its average ignores
                            ' returns.
                            If saleqty = 0 Then
                                recorddetail(Reportcol) = FormatDecimal(0, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + 0, 2) : Reportcol = Reportcol + 1
                            Else
                                recorddetail(Reportcol) = FormatDecimal(saleamt / saleqty, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleamt / saleqty, 2) : Reportcol = Reportcol + 1
                            End If

                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            recorddetail(Reportcol) = FormatDecimal(srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnamt, 2) : Reportcol = Reportcol + 1
                            ' 'Sales Return Only' divides srtnamt by srtnqty. A return amount with
                            ' zero return quantity shows an average of 0.
                            If srtnqty = 0 Then
                                recorddetail(Reportcol) = FormatDecimal(0, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + 0, 2) : Reportcol = Reportcol + 1
                            Else
                                recorddetail(Reportcol) = FormatDecimal(srtnamt / srtnqty, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnamt / srtnqty, 2) : Reportcol = Reportcol + 1
                            End If

                        End If

                    End If

                    ' GST values follow the same order as the GST headers: sale before return
                    ' wherever both appear.
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            recorddetail(Reportcol) = FormatDecimal(saleGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleGSTamt, 2) : Reportcol = Reportcol + 1
                            recorddetail(Reportcol) = FormatDecimal(srtnGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnGSTamt, 2) : Reportcol = Reportcol + 1
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            recorddetail(Reportcol) = FormatDecimal(saleGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleGSTamt, 2) : Reportcol = Reportcol + 1
                            recorddetail(Reportcol) = FormatDecimal(srtnGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnGSTamt, 2) : Reportcol = Reportcol + 1
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            recorddetail(Reportcol) = FormatDecimal(saleGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleGSTamt, 2) : Reportcol = Reportcol + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            recorddetail(Reportcol) = FormatDecimal(srtnGSTamt, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnGSTamt, 2) : Reportcol = Reportcol + 1

                        End If
                    End If

                    ' Voucher counts are formatted with two decimals like the other figures, so a
                    ' count of 3 shows as 3.00.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            recorddetail(Reportcol) = FormatDecimal(salevch, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + salevch, 2) : Reportcol = Reportcol + 1
                            recorddetail(Reportcol) = FormatDecimal(srtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            ' Reportcol is not advanced after the last column; nothing is written
                            ' after it for this row.
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnvch, 2)
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            recorddetail(Reportcol) = FormatDecimal(salevch, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + salevch, 2) : Reportcol = Reportcol + 1
                            recorddetail(Reportcol) = FormatDecimal(srtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnvch, 2)

                        ElseIf ReportFilters(5) = "Sales Only" Then
                            recorddetail(Reportcol) = FormatDecimal(salevch, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + salevch, 2)

                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            recorddetail(Reportcol) = FormatDecimal(srtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnvch, 2)
                        End If
                    End If

                    ' The ListViewItem takes recorddetail in order, so column i shows
                    ' recorddetail(i), and the empty trailing slots fall beyond the last column.
                    itemdet = New ListViewItem(recorddetail)
                    ' The Tag holds the row's context as semicolon-separated text. It starts with
                    ' the fixed word, the group name and this item's caption. Next come filters 1
                    ' to 6, then two literal 'N' values, then filters 7, 9, 10, 12, 13 and 8 in
                    ' that order, with a closing semicolon. Any code that splits this tag depends
                    ' on these positions.
                    itemdet.Tag = "SalesOneItemGroupofParties;" & ReportFilters(0) & ";" & rsrcdate.Fields("Itemname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(8) & ";"
                    MastList.Items.Add(itemdet)
                Else
                    ' Because quantities are already absolute, any non-zero stored quantity
                    ' passes. An item with amounts or GST but zero quantities is left out. In
                    ' 'Nett Sale' mode, an item whose sales and returns cancel out still appears,
                    ' with a nett of 0.
                    If saleqty <> 0 Or srtnqty <> 0 Then

                        ' From here the row is built just as in the branch above. A column change
                        ' has to be made in both branches and in the header section.
                        recorddetail(Reportcol) = rsrcdate.Fields("Itemname").Value : Reportcol = Reportcol + 1 : recorddetail(Reportcol) = Convert.ToString(rsrcdate.Fields("unit").Value) : Reportcol = Reportcol + 1

                        If ReportFilters(5) = "Nett Sale" Then
                            recorddetail(Reportcol) = FormatDecimal(nettsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleqty, 2) : Reportcol = Reportcol + 1
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            recorddetail(Reportcol) = FormatDecimal(saleqty, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleqty, 2) : Reportcol = Reportcol + 1
                            recorddetail(Reportcol) = FormatDecimal(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnqty, 2) : Reportcol = Reportcol + 1
                            recorddetail(Reportcol) = FormatDecimal(nettsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleqty, 2) : Reportcol = Reportcol + 1

                        ElseIf ReportFilters(5) = "Sales Only" Then
                            recorddetail(Reportcol) = FormatDecimal(saleqty, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleqty, 2) : Reportcol = Reportcol + 1

                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            recorddetail(Reportcol) = FormatDecimal(srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                            Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnqty, 2) : Reportcol = Reportcol + 1

                        End If
                        ' Amount and average columns for kept items; the zero checks before
                        ' dividing match those in the list-all branch.
                        If ReportFilters(8) = "Y" Then
                            If ReportFilters(5) = "Nett Sale" Then

                                recorddetail(Reportcol) = FormatDecimal(nettsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleamt, 2) : Reportcol = Reportcol + 1

                                ' An item can pass the filter above with nettsaleqty zero, for
                                ' example sale 5 and return 5 stored with signs that cancel, so
                                ' this check is still reached.
                                If nettsaleqty = 0 Then
                                    recorddetail(Reportcol) = FormatDecimal(0, 2)
                                    If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                    Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + 0, 2) : Reportcol = Reportcol + 1
                                Else
                                    recorddetail(Reportcol) = FormatDecimal(nettsaleamt / nettsaleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                    Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleamt / nettsaleqty, 2) : Reportcol = Reportcol + 1
                                End If

                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                recorddetail(Reportcol) = FormatDecimal(saleamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleamt, 2) : Reportcol = Reportcol + 1
                                recorddetail(Reportcol) = FormatDecimal(srtnamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnamt, 2) : Reportcol = Reportcol + 1
                                recorddetail(Reportcol) = FormatDecimal(nettsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleamt, 2) : Reportcol = Reportcol + 1
                                If nettsaleqty = 0 Then
                                    recorddetail(Reportcol) = FormatDecimal(0, 2)
                                    If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                    Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + 0, 2) : Reportcol = Reportcol + 1
                                Else
                                    recorddetail(Reportcol) = FormatDecimal(nettsaleamt / nettsaleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                    Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + nettsaleamt / nettsaleqty, 2) : Reportcol = Reportcol + 1
                                End If

                            ElseIf ReportFilters(5) = "Sales Only" Then
                                recorddetail(Reportcol) = FormatDecimal(saleamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleamt, 2) : Reportcol = Reportcol + 1
                                ' Here saleqty can be zero when only returns moved, since the
                                ' filter above also passes on a return quantity.
                                If saleqty = 0 Then
                                    recorddetail(Reportcol) = FormatDecimal(0, 2)
                                    If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                    Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + 0, 2) : Reportcol = Reportcol + 1
                                Else
                                    recorddetail(Reportcol) = FormatDecimal(saleamt / saleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                    Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleamt / saleqty, 2) : Reportcol = Reportcol + 1
                                End If

                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                recorddetail(Reportcol) = FormatDecimal(srtnamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnamt, 2) : Reportcol = Reportcol + 1
                                If srtnqty = 0 Then
                                    recorddetail(Reportcol) = FormatDecimal(0, 2)
                                    If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                    Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + 0, 2) : Reportcol = Reportcol + 1
                                Else
                                    recorddetail(Reportcol) = FormatDecimal(srtnamt / srtnqty, 2)
                                    If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                    Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnamt / srtnqty, 2) : Reportcol = Reportcol + 1
                                End If

                            End If

                        End If

                        ' GST columns for kept items, written in the same order as the headers.
                        If ReportFilters(9) = "Y" Then
                            If ReportFilters(5) = "Nett Sale" Then
                                recorddetail(Reportcol) = FormatDecimal(saleGSTamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleGSTamt, 2) : Reportcol = Reportcol + 1
                                recorddetail(Reportcol) = FormatDecimal(srtnGSTamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnGSTamt, 2) : Reportcol = Reportcol + 1
                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                recorddetail(Reportcol) = FormatDecimal(saleGSTamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleGSTamt, 2) : Reportcol = Reportcol + 1
                                recorddetail(Reportcol) = FormatDecimal(srtnGSTamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnGSTamt, 2) : Reportcol = Reportcol + 1
                            ElseIf ReportFilters(5) = "Sales Only" Then
                                recorddetail(Reportcol) = FormatDecimal(saleGSTamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + saleGSTamt, 2) : Reportcol = Reportcol + 1
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                recorddetail(Reportcol) = FormatDecimal(srtnGSTamt, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnGSTamt, 2) : Reportcol = Reportcol + 1

                            End If
                        End If

                        ' Voucher-count columns for kept items; as above, no advance of Reportcol
                        ' after the final count.
                        If ReportFilters(10) = "Y" Then
                            If ReportFilters(5) = "Nett Sale" Then
                                recorddetail(Reportcol) = FormatDecimal(salevch, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + salevch, 2) : Reportcol = Reportcol + 1
                                recorddetail(Reportcol) = FormatDecimal(srtnvch, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnvch, 2)
                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                recorddetail(Reportcol) = FormatDecimal(salevch, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + salevch, 2) : Reportcol = Reportcol + 1
                                recorddetail(Reportcol) = FormatDecimal(srtnvch, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnvch, 2)

                            ElseIf ReportFilters(5) = "Sales Only" Then
                                recorddetail(Reportcol) = FormatDecimal(salevch, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + salevch, 2)

                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                recorddetail(Reportcol) = FormatDecimal(srtnvch, 2)
                                If Len(Trim(Throw_Total_Footer(Reportcol))) = 0 Then Throw_Total_Footer(Reportcol) = 0
                                Throw_Total_Footer(Reportcol) = FormatDecimal(CDbl(Throw_Total_Footer(Reportcol)) + srtnvch, 2)
                            End If
                        End If
                        itemdet = New ListViewItem(recorddetail)
                        ' Same Tag layout as in the list-all branch, so rows from either branch
                        ' can be read the same way.
                        itemdet.Tag = "SalesOneItemGroupofParties;" & ReportFilters(0) & ";" & rsrcdate.Fields("Itemname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(8) & ";"
                        MastList.Items.Add(itemdet)
                    End If
                End If

                ' Moves to the next item; the per-item recordset was already closed before the row
                ' was built.
                rsrcdate.MoveNext()
            Loop
            rsrcdate.Close()

            ' The per-row adding left the average column's footer holding a sum of averages. It is
            ' replaced here with total amount over total quantity. Example: amounts 100 and 300 on
            ' quantities 10 and 20 give row averages 10.00 and 15.00, summed to 25.00, which
            ' becomes 400/30 = 13.33.
            If ReportFilters(8) = "Y" Then
                Dim avgcol As Integer = 0
                Dim qtycol As Integer = 2
                ' In the combined mode the nett quantity is column 4, the nett amount column 7 and
                ' the average column 8. In the single modes quantity is column 2, amount column 3
                ' and average column 4.
                If ReportFilters(5) = "Sales And Sales Return" Then
                    avgcol = 8 : qtycol = 4
                ElseIf ReportFilters(5) = "Nett Sale" Or ReportFilters(5) = "Sales Only" Or ReportFilters(5) = "Sales Return Only" Then
                    avgcol = 4
                End If
                ' Skipped when the mode text matched none of the four modes, or when the average
                ' slot is blank.
                If avgcol > 0 AndAlso Len(Trim(Throw_Total_Footer(avgcol))) > 0 Then
                    ' A zero total quantity gives a footer average of 0 instead of a division by
                    ' zero.
                    If CDbl(Throw_Total_Footer(qtycol)) = 0 Then
                        Throw_Total_Footer(avgcol) = FormatDecimal(0, 2)
                    Else
                        ' avgcol - 1 is the amount column directly left of the average, so the
                        ' header order above must keep the average right after that amount.
                        Throw_Total_Footer(avgcol) = FormatDecimal(CDbl(Throw_Total_Footer(avgcol - 1)) / CDbl(Throw_Total_Footer(qtycol)), 2)
                    End If
                End If
            End If
        End If

        ' Shared tail for both branches. It leaves reportAbort True after every call, so it must
        ' be cleared again before the next build, or the item loop stops at its first check.
        ' DoEvents lets the form repaint with the progress bar hidden before returning.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

#End Region 'Sales Register

End Class
