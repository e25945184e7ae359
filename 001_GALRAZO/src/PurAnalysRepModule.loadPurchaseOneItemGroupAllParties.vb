' Builds a purchase analysis for one item group in a ListView, with one row per party that has
' tran1 vouchers of type 2 or 10, sorted by the party display field. The caller passes the filter
' list, the header and footer labels, and the footer total array by reference. The method writes
' the header text, the columns, the party rows and running footer sums back into them. Control
' runs from a re-entry guard, through header and column setup driven by the filters, to one outer
' query that lists parties. For each party it then runs one query of scalar subqueries for counts,
' quantities, amounts and tax, and fills a 14-slot string array in the same order the columns were
' added. AppGlobals.reportAbort is polled per party so other code can stop the loop, and both it
' and AppGlobals.tmpentercnt are set True when the guard stops a reload and when the report
' finishes.
Partial Public Class PurAnalysRepModule

    ''' <summary>
    ''' ReportFilters is read by index: 0 item group name, 1 the "Y"/"N" material center switch, 2
    ''' the material center name, 3 and 4 the from and to dates, 5 the report mode text, 6 a column
    ''' expression selected from master1 as the party name, 7 address, 8 tax number, 9 list every
    ''' party, 10 tax columns, 11 voucher counts, 14 amount and average columns. Indexes 12 and 13
    ''' are only copied into each row's Tag. SelectedMaster is not read in this method.
    ''' </summary>
    Public Sub loadPurchaseOneItemGroupAllParties(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Holds the 1-based position of the current party row and is used only to drive the
        ' progress bar.
        Dim RecordCounter As Long
        ' If the refresh box is ticked and ReportReload is already True from an earlier call, this
        ' call only stops: it raises both global flags, hides the progress bar, pumps messages and
        ' leaves the list untouched. Otherwise ReportReload is set True through the ByRef
        ' parameter. A later call with the box still ticked then takes the stop path unless
        ' something resets the flag.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Item Group/Party Group Wise Purchase Analysis"
        ' Both items and columns are cleared because the column set depends on the filters and can
        ' differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' This runs before any header text is assigned, so the values written below are not wiped.
        ' It also receives Throw_Total_Footer, which the fill code later adds into slot by slot.
        clear_reportheader_array(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header2.Text = "Item Group  : " & ReportFilters(0)
        ' The same "Y" switch also adds the mastercode2 conditions to every subquery in the
        ' per-party query.
        If ReportFilters(1) = "Y" Then
            Lbl_Header4.Text = "Material Center : " & ReportFilters(2)
        End If
        ' AD companies get changedateformat; all others get a fixed dd-MM-yyyy pattern. Both paths
        ' CDate the filter strings, so indexes 3 and 4 must hold convertible dates or CDate throws
        ' InvalidCastException.
        If AppGlobals.Comp_CompanyDateType = DateType_AD Then
            Lbl_Header3.Text = "From : " & changedateformat(CDate(ReportFilters(3))) & " To : " & changedateformat(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        ' Columns are added in a fixed order: party name, tax number, quantities, amounts with
        ' average price, tax amounts, voucher counts. Both fill branches below write artotal in
        ' the same order under the same conditions, so any column added, removed or reordered here
        ' needs the matching change in both. The largest set is 1 + 1 + 3 + 4 + 2 + 2 = 13
        ' columns, which fits the 14 slots of artotal.
        If ReportFilters(7) = "Y" Then
            ' The name column is narrower when the address is shown. The address text goes into
            ' the same cell, joined to the name with a semicolon.
            MastList.Columns.Add("Party Name & Address", 240, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        End If

        ' Only the header wording depends on Comp_GSTType. The cell value always comes from
        ' master1.T10 in the outer query.
        If ReportFilters(8) = "Y" Then
            If AppGlobals.Comp_GSTType <> "VAT" Then
                MastList.Columns.Add("GSTIN No.", 100, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("TIN No.", 100, HorizontalAlignment.Left)
            End If
        End If

        ' Mode strings are compared exactly. A value matching none of the four adds no quantity
        ' columns, and the fill code then writes none either, so the two stay aligned.
        If ReportFilters(5) = "Nett Purchase" Then
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Purchase Only" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Purchase Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ' Each amount set ends with an Avg Price column. The fill code computes it from the amount
        ' and quantity that match the mode.
        If ReportFilters(14) = "Y" Then
            If ReportFilters(5) = "Nett Purchase" Then
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If

        ' "Purchase Only" and "Purchase Return Only" each get one tax column. Every other mode,
        ' including "Nett Purchase", falls to the Else branch and gets both, and the fill code
        ' uses the same Else split.
        If ReportFilters(10) = "Y" Then
            If AppGlobals.Comp_GSTType <> "VAT" Then
                If ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            Else
                If ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            End If
        End If

        ' The voucher count columns are always the last ones added, and the fill code depends on
        ' that: it does not advance the column index after writing them.
        If ReportFilters(11) = "Y" Then
            If ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            End If
        End If

        ' These calls run only after every column exists, so they see the final column set.
        SetColumnWidth(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The report key passed here is a fixed string for this report.
        GetReportHeight("PurchaseOneItemGroupAllParties", MastList)
        ' Fourteen slots (0 to 13) are reused for every party row. Index n holds the text for
        ' column n.
        Dim artotal(13) As String
        ' Repainting is suspended for the whole fill. EndUpdate is called on both the abort exit
        ' and the normal exit; the guard exit above returns before this point.
        MastList.BeginUpdate()
        Dim itm As ListViewItem
        Dim OpenQuery As String
        ' The outer query lists each distinct v1 in tran1 with vchtype 2 or 10, with its display
        ' name from the master1 column named by ReportFilters(6). It also returns an address built
        ' from T2 to T5 separated by spaces, and T10 as gstin. No date, item group or material
        ' center filter applies here. A party whose vouchers fall only outside the range, or only
        ' on other items, still comes back with all figures 0, and ReportFilters(9) then decides
        ' whether it is shown.
        OpenQuery = "select v1,pname,adress,gstin from (select v1,(select " & ReportFilters(6) & " from master1 where code=tran1.v1) as pname,"
        ' Acc_Model joins strings with the & operator. Other engines use the concat() function,
        ' because string concatenation syntax differs between the database engines.
        If DatabaseEngine = "Acc_Model" Then
            OpenQuery = OpenQuery & "(select T2 & ' ' & T3 & ' ' & T4 & ' ' & T5 from master1 where code=tran1.v1) as adress,"
        Else
            OpenQuery = OpenQuery & "(select concat(T2 , ' ' , T3 , ' ' , T4 , ' ' , T5 ) from master1 where code=tran1.v1) as adress,"
        End If
        OpenQuery = OpenQuery & "(select T10 from master1 where code=tran1.v1) as gstin"
        OpenQuery = OpenQuery & " from tran1 where vchtype in (2,10) group by v1) as v order by pname"
        Dim SelectedMasterRecordset As New ADODB.Recordset
        Dim noofvchsale As Double
        Dim noofvchrtn As Double
        Dim saleqty As Double
        Dim srtnqty As Double
        Dim nettsaleqty As Double
        Dim saleamt As Double
        Dim srtnamt As Double
        Dim nettsaleamt As Double
        Dim salegstamt As Double
        Dim srtngstamt As Double
        Dim no_of_column As Integer
        Dim EntryCheck As String
        ' The outer recordset stays open for the whole loop and is closed on both the abort and
        ' the normal exit.
        SelectedMasterRecordset = QueryExecutor.RunSqlQueryReturn(OpenQuery, 1)
        RecordCounter = 1
        While SelectedMasterRecordset.EOF = False
            ' The abort flag is checked once per party, before any work for that party. This
            ' method never sets it back to False, so it must be False on entry or the loop stops
            ' at the first row.
            If AppGlobals.reportAbort = True Then
                SelectedMasterRecordset.Close()
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' Worked example with 8 parties: row 1 gives 12.5, which CInt rounds to even as 12;
            ' row 3 gives 37.5, rounded to 38; row 8 gives 100. The percentage depends on
            ' RecordCount being the true positive row count.
            PrgressBar.Value = CInt(RecordCounter / SelectedMasterRecordset.RecordCount * 100)
            RecordCounter = RecordCounter + 1
            ' All figures are reset for each party. The NULL checks below leave a variable
            ' untouched when its subquery returns NULL, so without this reset the previous party's
            ' numbers would carry over.
            noofvchsale = 0
            noofvchrtn = 0
            saleqty = 0
            srtnqty = 0
            nettsaleqty = 0
            saleamt = 0
            srtnamt = 0
            nettsaleamt = 0
            salegstamt = 0
            srtngstamt = 0
            no_of_column = 0


            Dim AppendQryWithAnd As String = ""
            AppendQryWithAnd = "select DISTINCT mastercode1 "
            ' salevch counts distinct vchcode values on tran2 lines with vchtype 2 for items whose
            ' master1 row has mastertype 6 and a parentgrp in the code MasterName2Code returns for
            ' the group name. Only vouchers that tran1 records for this party as type 2, dated
            ' inclusively within the range, are counted.
            AppendQryWithAnd = AppendQryWithAnd & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2 " & " WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (2) "
            ' The tran1 date condition is inclusive at both ends, and the same bounds are repeated
            ' in every subquery below.
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " ) "
            ' The material center condition is appended after the tran1 subquery closes, so it
            ' filters tran2.mastercode2. Both branches close the derived table and write the
            ' column alias. ReportFilters(1) must be exactly "Y" or "N"; any other value leaves
            ' the parentheses and the alias unwritten.
            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as m ) as salevch"
            End If

            ' srtnvch mirrors salevch for vchtype 10. Its derived table is named v instead of m so
            ' the two subqueries keep distinct aliases.
            AppendQryWithAnd = AppendQryWithAnd & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2 " & " WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (10)  "
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " ) "
            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as v ) as srtnvch"
            End If

            ' saleqty sums v145 over trantype 1 lines of type 2 vouchers for this party and group.
            ' The sign of the result is dropped when it is read back.
            AppendQryWithAnd = AppendQryWithAnd & ",(select sum(v145) FROM tran2 " & " WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and trantype=1 and vchtype=2 " & " and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (2)  "
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " )"

            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as saleqty"
            End If

            ' srtnqty is the same sum of v145 for type 10 vouchers.
            AppendQryWithAnd = AppendQryWithAnd & ",(select sum(v145) FROM tran2 " & " WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (10) "
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " ) "

            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as srtnqty"
            End If

            ' nettsaleqty has no tran2 vchtype condition, only tran1 vchtype in (2,10), so it is
            ' the signed sum over both voucher types. For instance, sums of -50 and 8 give -42,
            ' which is shown as 42 once the sign is dropped.
            AppendQryWithAnd = AppendQryWithAnd & ",(select sum(v145) FROM tran2 " & " WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (2,10) "
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " )"

            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as nettsaleqty"
            End If

            ' The three amount columns sum v3 the same way as the quantity columns. Unlike
            ' quantities, their sign is kept when read back.
            AppendQryWithAnd = AppendQryWithAnd & ",(select sum(v3) FROM tran2 " & " WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (2) "
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " )"
            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as saleamt"
            End If

            AppendQryWithAnd = AppendQryWithAnd & ",(select sum(v3) FROM tran2 " & " WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (10) "
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " )"
            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as srtnamt"
            End If

            ' nettsaleamt, like nettsaleqty, spans both voucher types through the tran1 condition
            ' alone.
            AppendQryWithAnd = AppendQryWithAnd & ",(select sum(v3) FROM tran2 " & " WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (2,10)"
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " )"
            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as nettsaleamt"
            End If

            ' Tax comes from gstsummary as igstamt + cgstamt + sgstamt. It is matched by itemcode
            ' instead of mastercode1 and has no trantype condition.
            AppendQryWithAnd = AppendQryWithAnd & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary " & " WHERE itemcode in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (2)"
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " )"
            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as salegstamt"
            End If

            ' srtngstamt repeats the tax sum for vchtype 10.
            AppendQryWithAnd = AppendQryWithAnd & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary " & " WHERE itemcode in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & SelectedMasterRecordset.Fields("v1").Value & ") and  vchtype in (10) "
            AppendQryWithAnd = AppendQryWithAnd & " and dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            AppendQryWithAnd = AppendQryWithAnd & " )"
            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(1) = "N" Then
                AppendQryWithAnd = AppendQryWithAnd & ") as srtngstamt"
            End If

            ' The outer FROM returns the distinct mastercode1 of the group's trantype 1 lines in
            ' the range (and center), with no party filter. Each row carries the same scalar
            ' values for this party, so the count of rows does not change the figures. When no
            ' line of the group matches at all, no row comes back and every figure for the party
            ' stays at 0.
            AppendQryWithAnd = AppendQryWithAnd & " FROM tran2 as t " & " WHERE t.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 5, 0) & ")) and t.trantype=1 and t.vchtype in (2,10) " & " "
            AppendQryWithAnd = AppendQryWithAnd & " and t.dated >= " & DateToSqlText(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & DateToSqlText(CDate(ReportFilters(4)), 0, False)
            If ReportFilters(1) = "Y" Then
                AppendQryWithAnd = AppendQryWithAnd & " and t.mastercode2 in (" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & ")"
            End If
            Dim SelectedMasterRecordset1 As New ADODB.Recordset
            SelectedMasterRecordset1 = QueryExecutor.RunSqlQueryReturn(AppendQryWithAnd, 1)
            ' Each row overwrites the same variables with identical values, so the values left
            ' after the last row are the ones used.
            While SelectedMasterRecordset1.EOF = False
                ' A count always returns a number, but the sums return NULL when no lines match. A
                ' NULL leaves the variable at the 0 set above.
                If Not IsDBNull(SelectedMasterRecordset1.Fields("salevch").Value) Then
                    noofvchsale = CDbl(SelectedMasterRecordset1.Fields("salevch").Value)
                End If
                If Not IsDBNull(SelectedMasterRecordset1.Fields("srtnvch").Value) Then
                    noofvchrtn = CDbl(SelectedMasterRecordset1.Fields("srtnvch").Value)
                End If
                ' Quantities are shown as magnitudes, so -40 becomes 40. These magnitudes are also
                ' the divisors for average price and the values EntryCheck tests.
                If Not IsDBNull(SelectedMasterRecordset1.Fields("saleqty").Value) Then
                    If SelectedMasterRecordset1.Fields("saleqty").Value < 0 Then
                        saleqty = SelectedMasterRecordset1.Fields("saleqty").Value * -1
                    Else
                        saleqty = SelectedMasterRecordset1.Fields("saleqty").Value
                    End If
                End If
                If Not IsDBNull(SelectedMasterRecordset1.Fields("srtnqty").Value) Then
                    If SelectedMasterRecordset1.Fields("srtnqty").Value < 0 Then
                        srtnqty = SelectedMasterRecordset1.Fields("srtnqty").Value * -1
                    Else
                        srtnqty = SelectedMasterRecordset1.Fields("srtnqty").Value
                    End If
                End If
                If Not IsDBNull(SelectedMasterRecordset1.Fields("nettsaleqty").Value) Then
                    If SelectedMasterRecordset1.Fields("nettsaleqty").Value < 0 Then
                        nettsaleqty = SelectedMasterRecordset1.Fields("nettsaleqty").Value * -1
                    Else
                        nettsaleqty = SelectedMasterRecordset1.Fields("nettsaleqty").Value
                    End If
                End If
                ' Amounts keep their database sign. An average price therefore takes the sign of
                ' the amount, because it is divided by an unsigned quantity.
                If Not IsDBNull(SelectedMasterRecordset1.Fields("saleamt").Value) Then
                    saleamt = CDbl(SelectedMasterRecordset1.Fields("saleamt").Value)
                End If
                If Not IsDBNull(SelectedMasterRecordset1.Fields("srtnamt").Value) Then
                    srtnamt = CDbl(SelectedMasterRecordset1.Fields("srtnamt").Value)
                End If
                If Not IsDBNull(SelectedMasterRecordset1.Fields("nettsaleamt").Value) Then
                    nettsaleamt = CDbl(SelectedMasterRecordset1.Fields("nettsaleamt").Value)
                End If
                If Not IsDBNull(SelectedMasterRecordset1.Fields("salegstamt").Value) Then
                    salegstamt = CDbl(SelectedMasterRecordset1.Fields("salegstamt").Value)
                End If
                If Not IsDBNull(SelectedMasterRecordset1.Fields("srtngstamt").Value) Then
                    srtngstamt = CDbl(SelectedMasterRecordset1.Fields("srtngstamt").Value)
                End If
                SelectedMasterRecordset1.MoveNext()
            End While
            ' The per-party recordset is closed before the next party's query opens a new one.
            SelectedMasterRecordset1.Close()
            ' Slots from the previous party are blanked first. All 14 strings are passed to the
            ' ListViewItem, so slots beyond the filled columns become empty subitems rather than
            ' stale values.
            artotal(0) = ""
            artotal(1) = ""
            artotal(2) = ""
            artotal(3) = ""
            artotal(4) = ""
            artotal(5) = ""
            artotal(6) = ""
            artotal(7) = ""
            artotal(8) = ""
            artotal(9) = ""
            artotal(10) = ""
            artotal(11) = ""
            artotal(12) = ""
            artotal(13) = ""

            ' With ReportFilters(9) = "Y", every party from the outer query gets a row, even when
            ' all its figures are zero. Otherwise only parties that pass the EntryCheck test in
            ' the Else branch are added.
            If ReportFilters(9) = "Y" Then
                If ReportFilters(7) = "Y" Then
                    ' The name and address share the first cell, separated by ";".
                    artotal(no_of_column) = SelectedMasterRecordset.Fields("pname").Value & ";" & SelectedMasterRecordset.Fields("adress").Value
                    no_of_column = no_of_column + 1
                Else
                    artotal(no_of_column) = SelectedMasterRecordset.Fields("pname").Value
                    no_of_column = no_of_column + 1
                End If

                If ReportFilters(8) = "Y" Then
                    artotal(no_of_column) = SelectedMasterRecordset.Fields("gstin").Value
                    no_of_column = no_of_column + 1
                End If

                ' The quantity cells follow the same mode split as the quantity columns, so cell n
                ' lands under column n.
                If ReportFilters(5) = "Nett Purchase" Then
                    artotal(no_of_column) = ReportinDecimalPoint(nettsaleqty, 2)

                    ' Every footer slot follows this pattern: a blank slot starts at 0, the
                    ' existing text plus the new value is added through implicit conversion, and
                    ' the result goes through ReportinDecimalPoint(…, 2) and is stored back as
                    ' text. For example, "120.50" plus 4.25 stores 124.75. The footer index equals
                    ' the column index, so totals line up under their columns.
                    If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                        Throw_Total_Footer(no_of_column) = 0
                    End If
                    Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleqty), 2)
                    no_of_column = no_of_column + 1
                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    artotal(no_of_column) = ReportinDecimalPoint(saleqty, 2)

                    If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                        Throw_Total_Footer(no_of_column) = 0
                    End If
                    Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleqty), 2)
                    no_of_column = no_of_column + 1

                    artotal(no_of_column) = ReportinDecimalPoint(srtnqty, 2)
                    If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                        Throw_Total_Footer(no_of_column) = 0
                    End If
                    Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnqty), 2)
                    no_of_column = no_of_column + 1

                    artotal(no_of_column) = ReportinDecimalPoint(nettsaleqty, 2)

                    If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                        Throw_Total_Footer(no_of_column) = 0
                    End If
                    Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleqty), 2)
                    no_of_column = no_of_column + 1
                ElseIf ReportFilters(5) = "Purchase Only" Then
                    artotal(no_of_column) = ReportinDecimalPoint(saleqty, 2)

                    If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                        Throw_Total_Footer(no_of_column) = 0
                    End If
                    Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleqty), 2)
                    no_of_column = no_of_column + 1
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    artotal(no_of_column) = ReportinDecimalPoint(srtnqty, 2)
                    If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                        Throw_Total_Footer(no_of_column) = 0
                    End If
                    Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnqty), 2)
                    no_of_column = no_of_column + 1
                End If

                If ReportFilters(14) = "Y" Then
                    If ReportFilters(5) = "Nett Purchase" Then
                        artotal(no_of_column) = ReportinDecimalPoint(nettsaleamt, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleamt), 2)
                        no_of_column = no_of_column + 1
                        ' Average price is the amount divided by the quantity, or 0 when the
                        ' quantity is 0, which avoids a division by zero. For example, 1500 / 12
                        ' gives 125.00. The footer adds each party's average, so parties at 125
                        ' and 80 give 205.
                        If nettsaleqty <> 0 Then
                            artotal(no_of_column) = ReportinDecimalPoint(nettsaleamt / nettsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleamt / nettsaleqty), 2)
                            no_of_column = no_of_column + 1
                        Else
                            ' Even the zero case writes a cell and touches the footer, so the
                            ' column index still advances and later cells stay aligned.
                            artotal(no_of_column) = ReportinDecimalPoint(0, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + 0, 2)
                            no_of_column = no_of_column + 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        artotal(no_of_column) = ReportinDecimalPoint(saleamt, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleamt), 2)
                        no_of_column = no_of_column + 1

                        artotal(no_of_column) = ReportinDecimalPoint(srtnamt, 2)
                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnamt), 2)
                        no_of_column = no_of_column + 1

                        artotal(no_of_column) = ReportinDecimalPoint(nettsaleamt, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleamt), 2)
                        no_of_column = no_of_column + 1
                        ' In the combined mode the average uses the nett amount over the nett
                        ' quantity, not the purchase figures alone.
                        If nettsaleqty <> 0 Then
                            artotal(no_of_column) = ReportinDecimalPoint(nettsaleamt / nettsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleamt / nettsaleqty), 2)
                            no_of_column = no_of_column + 1
                        Else
                            artotal(no_of_column) = ReportinDecimalPoint(0, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + 0, 2)
                            no_of_column = no_of_column + 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        artotal(no_of_column) = ReportinDecimalPoint(saleamt, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleamt), 2)
                        no_of_column = no_of_column + 1
                        ' "Purchase Only" divides saleamt by saleqty; for example, 900 over 30
                        ' gives 30.00.
                        If saleqty <> 0 Then
                            artotal(no_of_column) = ReportinDecimalPoint(saleamt / saleqty, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleamt / saleqty), 2)
                            no_of_column = no_of_column + 1
                        Else
                            artotal(no_of_column) = ReportinDecimalPoint(0, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + 0, 2)
                            no_of_column = no_of_column + 1
                        End If
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        artotal(no_of_column) = ReportinDecimalPoint(srtnamt, 2)
                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnamt), 2)
                        no_of_column = no_of_column + 1
                        ' "Purchase Return Only" divides the return amount by the return quantity,
                        ' with the same zero guard.
                        If srtnqty <> 0 Then
                            artotal(no_of_column) = ReportinDecimalPoint(srtnamt / srtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnamt / srtnqty), 2)
                            no_of_column = no_of_column + 1
                        Else
                            artotal(no_of_column) = ReportinDecimalPoint(0, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + 0, 2)
                            no_of_column = no_of_column + 1
                        End If
                    End If
                End If

                ' The tax cells use the same one-or-two column split as the header code: one for
                ' either single mode, two for every other mode.
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(5) = "Purchase Only" Then
                        artotal(no_of_column) = ReportinDecimalPoint(salegstamt, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(salegstamt), 2)
                        no_of_column = no_of_column + 1
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        artotal(no_of_column) = ReportinDecimalPoint(srtngstamt, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtngstamt), 2)
                        no_of_column = no_of_column + 1
                    Else
                        artotal(no_of_column) = ReportinDecimalPoint(salegstamt, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(salegstamt), 2)
                        no_of_column = no_of_column + 1
                        artotal(no_of_column) = ReportinDecimalPoint(srtngstamt, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtngstamt), 2)
                        no_of_column = no_of_column + 1
                    End If
                End If

                ' Voucher counts are written last, and no_of_column is not advanced after them.
                ' That is harmless only while nothing is written after this block. Counts go
                ' through ReportinDecimalPoint like every other figure.
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(5) = "Purchase Only" Then
                        artotal(no_of_column) = ReportinDecimalPoint(noofvchsale, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(noofvchsale), 2)
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        artotal(no_of_column) = ReportinDecimalPoint(noofvchrtn, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(noofvchrtn), 2)
                    Else
                        artotal(no_of_column) = ReportinDecimalPoint(noofvchsale, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(noofvchsale), 2)
                        no_of_column = no_of_column + 1
                        artotal(no_of_column) = ReportinDecimalPoint(noofvchrtn, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(noofvchrtn), 2)
                    End If
                End If


                ' CalculateStockRate gets the list, the filled row array and this party's code
                ' before the item is built. Whatever it writes into artotal therefore appears in
                ' the row, and CLng requires v1 to be numeric.
                CalculateStockRate(MastList, artotal, 0, 1, 1, 1, CLng(SelectedMasterRecordset.Fields("v1").Value))
                ' The first array element becomes the item text and the rest become subitems in
                ' order.
                itm = New System.Windows.Forms.ListViewItem(artotal)
                ' The Tag is a semicolon-delimited string: a fixed key, filters 0, then the party
                ' name, then filters 1 to 6, 9, 14, 10 and 11, a literal "N", and filters 12 and
                ' 13, ending with a trailing ";". A ";" inside the party name or a filter shifts
                ' every later field for code that splits it.
                itm.Tag = "PurchaseOnePartyGroupofItems" & ";" & ReportFilters(0) & ";" & SelectedMasterRecordset.Fields("pname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(14) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "N" & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"

                MastList.Items.Add(itm)
            Else
                ' EntryCheck holds a Boolean turned into text ("True" or "False"). Both single
                ' modes test only their own quantity. Every other mode shows the party when either
                ' quantity is nonzero; for example, saleqty 0 and srtnqty 5 gives "True". Amounts,
                ' tax and counts are not tested, so a party with amounts but zero quantities is
                ' hidden.
                If ReportFilters(5) = "Purchase Only" Then
                    EntryCheck = CStr(Not saleqty = 0)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    EntryCheck = CStr(Not srtnqty = 0)
                Else
                    EntryCheck = CStr(Not saleqty = 0 Or Not srtnqty = 0)
                End If
                ' The string is compared with the Boolean True through Visual Basic's implicit
                ' conversion, so only "True" passes.
                If EntryCheck = True Then
                    ' From here the fill copies the branch above cell for cell. Any change to the
                    ' columns has to be made in both branches.
                    If ReportFilters(7) = "Y" Then
                        artotal(no_of_column) = SelectedMasterRecordset.Fields("pname").Value & ";" & SelectedMasterRecordset.Fields("adress").Value
                        no_of_column = no_of_column + 1
                    Else
                        artotal(no_of_column) = SelectedMasterRecordset.Fields("pname").Value
                        no_of_column = no_of_column + 1
                    End If

                    If ReportFilters(8) = "Y" Then
                        artotal(no_of_column) = SelectedMasterRecordset.Fields("gstin").Value
                        no_of_column = no_of_column + 1
                    End If

                    ' The quantity cells again follow the column setup's mode split, with the
                    ' footer slot index equal to the cell index.
                    If ReportFilters(5) = "Nett Purchase" Then
                        artotal(no_of_column) = ReportinDecimalPoint(nettsaleqty, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleqty), 2)
                        no_of_column = no_of_column + 1
                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        artotal(no_of_column) = ReportinDecimalPoint(saleqty, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleqty), 2)
                        no_of_column = no_of_column + 1
                        artotal(no_of_column) = ReportinDecimalPoint(srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnqty), 2)
                        no_of_column = no_of_column + 1
                        artotal(no_of_column) = ReportinDecimalPoint(nettsaleqty, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleqty), 2)
                        no_of_column = no_of_column + 1
                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        artotal(no_of_column) = ReportinDecimalPoint(saleqty, 2)

                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleqty), 2)
                        no_of_column = no_of_column + 1
                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        artotal(no_of_column) = ReportinDecimalPoint(srtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                            Throw_Total_Footer(no_of_column) = 0
                        End If
                        Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnqty), 2)
                        no_of_column = no_of_column + 1
                    End If

                    ' The amount and average price cells repeat the zero-quantity guard from the
                    ' branch above.
                    If ReportFilters(14) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            artotal(no_of_column) = ReportinDecimalPoint(nettsaleamt, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleamt), 2)
                            no_of_column = no_of_column + 1
                            If nettsaleqty <> 0 Then
                                artotal(no_of_column) = ReportinDecimalPoint(nettsaleamt / nettsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                    Throw_Total_Footer(no_of_column) = 0
                                End If
                                Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleamt / nettsaleqty), 2)
                                no_of_column = no_of_column + 1
                            Else
                                artotal(no_of_column) = ReportinDecimalPoint(0, 2)
                                If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                    Throw_Total_Footer(no_of_column) = 0
                                End If
                                Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + 0, 2)
                                no_of_column = no_of_column + 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            artotal(no_of_column) = ReportinDecimalPoint(saleamt, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleamt), 2)
                            no_of_column = no_of_column + 1

                            artotal(no_of_column) = ReportinDecimalPoint(srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnamt), 2)
                            no_of_column = no_of_column + 1

                            artotal(no_of_column) = ReportinDecimalPoint(nettsaleamt, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleamt), 2)
                            no_of_column = no_of_column + 1
                            If nettsaleqty <> 0 Then
                                artotal(no_of_column) = ReportinDecimalPoint(nettsaleamt / nettsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                    Throw_Total_Footer(no_of_column) = 0
                                End If
                                Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(nettsaleamt / nettsaleqty), 2)
                                no_of_column = no_of_column + 1
                            Else
                                artotal(no_of_column) = ReportinDecimalPoint(0, 2)
                                If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                    Throw_Total_Footer(no_of_column) = 0
                                End If
                                Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + 0, 2)
                                no_of_column = no_of_column + 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            artotal(no_of_column) = ReportinDecimalPoint(saleamt, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleamt), 2)
                            no_of_column = no_of_column + 1
                            If saleqty <> 0 Then
                                artotal(no_of_column) = ReportinDecimalPoint(saleamt / saleqty, 2)
                                If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                    Throw_Total_Footer(no_of_column) = 0
                                End If
                                Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(saleamt / saleqty), 2)
                                no_of_column = no_of_column + 1
                            Else
                                artotal(no_of_column) = ReportinDecimalPoint(0, 2)
                                If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                    Throw_Total_Footer(no_of_column) = 0
                                End If
                                Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + 0, 2)
                                no_of_column = no_of_column + 1
                            End If
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            artotal(no_of_column) = ReportinDecimalPoint(srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnamt), 2)
                            no_of_column = no_of_column + 1
                            If srtnqty <> 0 Then
                                artotal(no_of_column) = ReportinDecimalPoint(srtnamt / srtnqty, 2)
                                If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                    Throw_Total_Footer(no_of_column) = 0
                                End If
                                Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtnamt / srtnqty), 2)
                                no_of_column = no_of_column + 1
                            Else
                                artotal(no_of_column) = ReportinDecimalPoint(0, 2)
                                If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                    Throw_Total_Footer(no_of_column) = 0
                                End If
                                Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + 0, 2)
                                no_of_column = no_of_column + 1
                            End If
                        End If
                    End If

                    ' The tax cells use the same split as the tax columns.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Purchase Only" Then
                            artotal(no_of_column) = ReportinDecimalPoint(salegstamt, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(salegstamt), 2)
                            no_of_column = no_of_column + 1
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            artotal(no_of_column) = ReportinDecimalPoint(srtngstamt, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtngstamt), 2)
                            no_of_column = no_of_column + 1
                        Else
                            artotal(no_of_column) = ReportinDecimalPoint(salegstamt, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(salegstamt), 2)
                            no_of_column = no_of_column + 1
                            artotal(no_of_column) = ReportinDecimalPoint(srtngstamt, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(srtngstamt), 2)
                            no_of_column = no_of_column + 1
                        End If
                    End If

                    ' The voucher counts are again the final cells, written without advancing the
                    ' index afterwards.
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(5) = "Purchase Only" Then
                            artotal(no_of_column) = ReportinDecimalPoint(noofvchsale, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(noofvchsale), 2)
                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            artotal(no_of_column) = ReportinDecimalPoint(noofvchrtn, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(noofvchrtn), 2)
                        Else
                            artotal(no_of_column) = ReportinDecimalPoint(noofvchsale, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(noofvchsale), 2)
                            no_of_column = no_of_column + 1
                            artotal(no_of_column) = ReportinDecimalPoint(noofvchrtn, 2)

                            If Len(Trim(Throw_Total_Footer(no_of_column))) = 0 Then
                                Throw_Total_Footer(no_of_column) = 0
                            End If
                            Throw_Total_Footer(no_of_column) = ReportinDecimalPoint(Throw_Total_Footer(no_of_column) + CDbl(noofvchrtn), 2)
                        End If
                    End If


                    ' The stock rate call, item creation and Tag layout are identical to the
                    ' branch above, so both paths produce rows that downstream code reads the same
                    ' way.
                    CalculateStockRate(MastList, artotal, 0, 1, 1, 1, CLng(SelectedMasterRecordset.Fields("v1").Value))
                    itm = New System.Windows.Forms.ListViewItem(artotal)
                    itm.Tag = "PurchaseOnePartyGroupofItems" & ";" & ReportFilters(0) & ";" & SelectedMasterRecordset.Fields("pname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(14) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "N" & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"

                    MastList.Items.Add(itm)
                End If
            End If


            ' The cursor advances for both shown and skipped parties, because skipped rows only
            ' bypass the fill.
            SelectedMasterRecordset.MoveNext()
        End While
        ' This is the normal end. The closing steps match the guard exit at the top, so the caller
        ' sees the same flag state either way.
        SelectedMasterRecordset.Close()
        MastList.EndUpdate()
        ' Both flags end True after a full run, and this method never clears them. A later build
        ' therefore stops at its first party unless reportAbort is reset before it starts.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Pumping messages lets the form repaint the finished list and the hidden progress bar
        ' before control returns.
        Application.DoEvents()
    End Sub
End Class
