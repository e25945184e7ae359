' Builds the job-work-out adjustment statement in a ListView. It sets the columns and header
' labels from the ReportFilters array, loads the method 1 delivery rows for one reference code,
' and lists each delivery's method 2 clearing rows under it in a second colour. Each row's cells
' are filled column by column with a running index. The same index keys the caller's
' Throw_Total_Footer array, so footer totals stay aligned with the columns whether or not the
' optional Tracking ID and Price/Amount columns are shown. ReportReload, passed by reference, and
' the shared abort flags in AppGlobals decide whether a call rebuilds the report or stops at once.
Partial Public Class MixReport2
    Sub loadJobWorkOutParaStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Cnt As Integer
        ' When refresh is ticked and an earlier call has already built the report (that call sets
        ' ReportReload to True), this call only raises the abort flags and hides the progress bar,
        ' without clearing the list or running any query.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False : Application.DoEvents()
        Else
            ' Set before building so that the next call with refresh ticked takes the early-exit
            ' branch above.
            ReportReload = True

            LableHading.Text = "Job Work Out Statements - Adjustment Details"
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()

            assignHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No./Vch Type", 100, HorizontalAlignment.Center)
            ' ReportFilters(14) = "Y" adds the Tracking ID column; both row loops below test the
            ' same flag so that cell positions and footer indexes stay aligned with these columns.
            If ReportFilters(14) = "Y" Then
                MastList.Columns.Add("Tracking ID", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Delivery Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            ' ReportFilters(7) = "Y" adds Price and Amount; the same test in both row loops adds
            ' the two matching cells and the Amount footer total.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Remarks", 110, HorizontalAlignment.Left)
            MastList.Columns.Add("Narration", 100, HorizontalAlignment.Right)
            Lbl_Header2.Text = "Job Id : " & ReportFilters(8)
            ' Dates appear in MIS form through getMisDate when the company uses that date type,
            ' otherwise as dd-MM-yyyy; both row loops make the same choice for each row.
            If AppGlobals.Comp_CompanyDateType = MIS_DateType Then
                Lbl_Header3.Text = "From : " & getMisDate(ReportFilters(3)) & " To : " & getMisDate(ReportFilters(4))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Process : " & ReportFilters(2)
            Dim CondStr As String = ""
            ' Each non-empty parameter filter from 9 to 13 appends its display name to header 5
            ' and an equality test on Para1 to Para5 to CondStr; embedded single quotes are
            ' doubled so the value stays inside the SQL string literal.
            If Len(Trim(ReportFilters(9))) > 0 Then
                Lbl_Header5.Text = " ; Param1 : " & MasterData.MasterParameterCode2Name(ReportFilters(9))
                CondStr = CondStr + " and Para1 = '" & Replace(ReportFilters(9), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(10))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text + " ; Param2 : " & MasterData.MasterParameterCode2Name(ReportFilters(10))
                CondStr = CondStr + " and Para2 = '" & Replace(ReportFilters(10), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(11))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text + " ; Param3 : " & MasterData.MasterParameterCode2Name(ReportFilters(11))
                CondStr = CondStr + " and Para3 = '" & Replace(ReportFilters(11), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(12))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text + " ; Param4 : " & MasterData.MasterParameterCode2Name(ReportFilters(12))
                CondStr = CondStr + " and Para4 = '" & Replace(ReportFilters(12), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(13))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text + " ; Param5 : " & MasterData.MasterParameterCode2Name(ReportFilters(13))
                CondStr = CondStr + " and Para5 = '" & Replace(ReportFilters(13), "'", "''") & "'"
            End If
            ' SelFields holds one row's cell texts and is reused for every row; its 41 slots
            ' exceed the widest layout of 14 columns.
            Dim SelFields(40) As String, Itm As ListViewItem, SqlStr As String, rsTmp As New ADODB.Recordset
            Dim rsParentTmp As New ADODB.Recordset, Sqlcommon As String
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            ' Looks up the job id for the reference code in ReportFilters(8) and, when a delivery
            ' record exists, replaces the raw filter value shown in header 2; Val turns
            ' non-numeric text into 0.
            SqlStr = "select top 1  refcode,jobid from vchjobdetails where refcode=" & Val(ReportFilters(8)) & " and rectype in (801) and method=1"
            rsTmp = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            Do While rsTmp.EOF = False
                Lbl_Header2.Text = "Job Id : " & rsTmp.Fields("jobid").Value
                rsTmp.MoveNext()
            Loop
            ' Main query: method 1 rows of voucher types 11 or 39 within the date range, for the
            ' given reference code, item (filter 1), party (filter 0) and process (filter 2), with
            ' names turned into codes, plus any parameter conditions. Subqueries fetch the series
            ' code, the master names and the first matching narration.
            SqlStr = "select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid"
            SqlStr = SqlStr & ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
            SqlStr = SqlStr & ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
            SqlStr = SqlStr & ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
            SqlStr = SqlStr & ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName ,V3,V17,v15,"
            SqlStr = SqlStr & " (select top 1 narration from itemparameterdetails as i where i.vchcode=vchjobdetails.vchcode and i.srno=vchjobdetails.srno and i.itemsrno=vchjobdetails.itemsrno) " & " as narr"
            SqlStr = SqlStr & " from vchjobdetails where vchtype in (11,39) and method=1 "
            SqlStr = SqlStr & " and dated>= " & FormatTextForSql(CDate(ReportFilters(3)), 0, False) & " and dated<= " & FormatTextForSql(CDate(ReportFilters(4)), 0, False) & ""
            SqlStr = SqlStr & " and refcode=" & Val(ReportFilters(8)) & " and rectype in (801)  "
            SqlStr = SqlStr & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ""
            SqlStr = SqlStr & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            SqlStr = SqlStr & " and processid=" & MasterData.MasterName2Code(ReportFilters(2), 206, 0) & ""
            SqlStr = SqlStr + " " + CondStr
            SqlStr = SqlStr + " order by dated,vchno,vchcode,refcode"
            rsTmp = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

            Cnt = 1
            Dim Row As Integer = 0
            Dim WastQty As Double = 0
            ' One pass per delivery row: add that row, then fetch every method 2 row sharing its
            ' refcode and add those rows directly beneath it.
            Do While rsTmp.EOF = False
                ' Stops as soon as the shared abort flag is set, keeping the rows already added.
                If AppGlobals.reportAbort Then Exit Do
                ' Progress is the 1-based row count over the recordset's record count, scaled to
                ' 0–100; for example, the 3rd of 12 rows gives 25.
                PrgressBar.Value = (Cnt / rsTmp.RecordCount) * 100 : Cnt = Cnt + 1
                ' Cleared because the array is reused, and a null field leaves its slot untouched,
                ' which would otherwise show the previous row's text.
                For Dcnt As Integer = 0 To 39 : SelFields(Dcnt) = "" : Next
                Row = 0 : WastQty = 0
                If AppGlobals.Comp_CompanyDateType = MIS_DateType Then
                    SelFields(Row) = getMisDate(rsTmp.Fields("dated").Value)
                Else
                    SelFields(Row) = Format(rsTmp.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Row = Row + 1 : SelFields(Row) = Trim(rsTmp.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName(rsTmp.Fields("vchtype").Value) : Row = Row + 1
                If ReportFilters(14) = "Y" Then
                    If IsDBNull(rsTmp.Fields("trackingid").Value) = False Then SelFields(Row) = rsTmp.Fields("trackingid").Value
                    Row = Row + 1
                End If
                If IsDBNull(rsTmp.Fields("PartyName").Value) = False Then SelFields(Row) = rsTmp.Fields("PartyName").Value
                Row = Row + 1
                If IsDBNull(rsTmp.Fields("ItemName").Value) = False Then SelFields(Row) = rsTmp.Fields("ItemName").Value
                Row = Row + 1
                If IsDBNull(rsTmp.Fields("UnitName").Value) = False Then SelFields(Row) = rsTmp.Fields("UnitName").Value
                Row = Row + 1
                SelFields(Row) = formatNumber(rsTmp.Fields("V3").Value, 2)
                ' WastQty starts as the delivered quantity and becomes the running pending balance
                ' that the child rows below adjust.
                WastQty = rsTmp.Fields("V3").Value
                ' Footer entries start empty; an empty entry is seeded with 0 before the row's
                ' value is added, and the running total is stored back as 2-decimal text.
                If Len(Trim(Throw_Total_Footer(Row))) = 0 Then Throw_Total_Footer(Row) = 0
                Throw_Total_Footer(Row) = formatNumber(Throw_Total_Footer(Row) + CDbl(rsTmp.Fields("V3").Value), 2)
                ' On the delivery row, V17 goes in the Cleared Qty column, and Wastage and Pending
                ' stay blank.
                Row = Row + 1 : SelFields(Row) = formatNumber(rsTmp.Fields("V17").Value, 2)
                If Len(Trim(Throw_Total_Footer(Row))) = 0 Then Throw_Total_Footer(Row) = 0
                Throw_Total_Footer(Row) = formatNumber(Throw_Total_Footer(Row) + CDbl(rsTmp.Fields("V17").Value), 2)
                Row = Row + 1 : SelFields(Row) = ""
                Row = Row + 1 : SelFields(Row) = ""
                Row = Row + 1
                If ReportFilters(7) = "Y" Then
                    ' Price is amount over quantity, shown as 0 when the quantity is zero so the
                    ' division is skipped.
                    If rsTmp.Fields("V3").Value <> 0 Then
                        SelFields(Row) = formatNumber(rsTmp.Fields("v15").Value / rsTmp.Fields("V3").Value, 2)
                        Row = Row + 1
                    Else
                        SelFields(Row) = formatNumber(0, 2)
                        Row = Row + 1
                    End If
                    SelFields(Row) = formatNumber(rsTmp.Fields("v15").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Row))) = 0 Then Throw_Total_Footer(Row) = 0
                    Throw_Total_Footer(Row) = formatNumber(Throw_Total_Footer(Row) + CDbl(rsTmp.Fields("v15").Value), 2)
                    Row = Row + 1
                End If
                SelFields(Row) = ""
                Row = Row + 1 : If IsDBNull(rsTmp.Fields("narr").Value) = False Then SelFields(Row) = rsTmp.Fields("narr").Value
                Row = Row + 1
                Itm = New ListViewItem(SelFields)
                ' The tag packs voucher code, voucher type and series code separated by
                ' semicolons, so a handler can locate the voucher behind the row.
                Itm.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("vchtype").Value & ";" & rsTmp.Fields("scode").Value & ";"
                MastList.Items.Add(Itm)
                Sqlcommon = "select refcode,vchcode,vchtype,vchno,dated,jobid,remarks,trackingid"
                Sqlcommon = Sqlcommon + ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
                Sqlcommon = Sqlcommon + ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
                Sqlcommon = Sqlcommon + ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
                Sqlcommon = Sqlcommon + ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName ,V3,V17,v15"
                ' Child query: every method 2 row with the delivery row's refcode and rectype 801,
                ' with no date, party, item or parameter filter applied.
                SqlStr = Sqlcommon + " from vchjobdetails where method=2 and refcode=" & rsTmp.Fields("refcode").Value & ""
                SqlStr = SqlStr + "  and rectype in (801)  "
                SqlStr = SqlStr + " order by dated,vchno,vchcode,refcode"
                rsParentTmp = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                Do While rsParentTmp.EOF = False
                    For Dcnt As Integer = 0 To 39 : SelFields(Dcnt) = "" : Next
                    Row = 0
                    If AppGlobals.Comp_CompanyDateType = MIS_DateType Then
                        SelFields(Row) = getMisDate(rsParentTmp.Fields("dated").Value)
                    Else
                        SelFields(Row) = Format(rsParentTmp.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Row = Row + 1 : SelFields(Row) = Trim(rsParentTmp.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName(rsParentTmp.Fields("vchtype").Value) : Row = Row + 1
                    If ReportFilters(14) = "Y" Then
                        If IsDBNull(rsParentTmp.Fields("trackingid").Value) = False Then SelFields(Row) = rsParentTmp.Fields("trackingid").Value
                        Row = Row + 1
                    End If
                    If IsDBNull(rsParentTmp.Fields("PartyName").Value) = False Then SelFields(Row) = rsParentTmp.Fields("PartyName").Value
                    Row = Row + 1
                    If IsDBNull(rsParentTmp.Fields("ItemName").Value) = False Then SelFields(Row) = rsParentTmp.Fields("ItemName").Value
                    Row = Row + 1
                    If IsDBNull(rsParentTmp.Fields("UnitName").Value) = False Then SelFields(Row) = rsParentTmp.Fields("UnitName").Value
                    Row = Row + 1
                    ' Child rows leave Delivery Qty blank and place V3 and V17 one column further
                    ' right than the delivery row does.
                    SelFields(Row) = ""
                    ' The child's V3 is shown negated as the cleared quantity and added, negated,
                    ' to that column's footer.
                    Row = Row + 1 : SelFields(Row) = formatNumber(rsParentTmp.Fields("V3").Value * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(Row))) = 0 Then Throw_Total_Footer(Row) = 0
                    Throw_Total_Footer(Row) = formatNumber(Throw_Total_Footer(Row) + CDbl(rsParentTmp.Fields("V3").Value * (-1)), 2)
                    Row = Row + 1 : SelFields(Row) = formatNumber(rsParentTmp.Fields("V17").Value, 2)
                    If Len(Trim(Throw_Total_Footer(Row))) = 0 Then Throw_Total_Footer(Row) = 0
                    Throw_Total_Footer(Row) = formatNumber(Throw_Total_Footer(Row) + CDbl(rsParentTmp.Fields("V17").Value), 2)
                    ' Pending is the running balance WastQty plus V3 minus V17. With a delivery of
                    ' 100, a child with V3 -30 and V17 5 shows cleared 30, wastage 5 and pending
                    ' 65; a second child with V3 -20 and V17 0 shows pending 45. Each child's
                    ' balance at that point is added to the footer.
                    Row = Row + 1 : WastQty = WastQty + rsParentTmp.Fields("V3").Value + rsParentTmp.Fields("V17").Value * (-1) : SelFields(Row) = formatNumber(WastQty, 2)
                    If Len(Trim(Throw_Total_Footer(Row))) = 0 Then Throw_Total_Footer(Row) = 0
                    Throw_Total_Footer(Row) = formatNumber(Throw_Total_Footer(Row) + WastQty, 2)
                    Row = Row + 1
                    If ReportFilters(7) = "Y" Then
                        If rsParentTmp.Fields("V3").Value <> 0 Then
                            ' A child's price is amount over quantity, negated, or 0 when the
                            ' quantity is zero; the Amount cell keeps v15's own sign.
                            SelFields(Row) = formatNumber((rsParentTmp.Fields("v15").Value / rsParentTmp.Fields("V3").Value) * (-1), 2)
                            Row = Row + 1
                        Else
                            SelFields(Row) = formatNumber(0, 2)
                            Row = Row + 1
                        End If
                        SelFields(Row) = formatNumber(rsParentTmp.Fields("v15").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Row))) = 0 Then Throw_Total_Footer(Row) = 0
                        Throw_Total_Footer(Row) = formatNumber(Throw_Total_Footer(Row) + CDbl(rsParentTmp.Fields("v15").Value), 2)
                        Row = Row + 1
                    End If
                    ' Child rows fill Remarks from the voucher and leave Narration blank, the
                    ' reverse of the delivery row.
                    If IsDBNull(rsParentTmp.Fields("remarks").Value) = False Then SelFields(Row) = rsParentTmp.Fields("remarks").Value
                    Row = Row + 1
                    SelFields(Row) = ""
                    Row = Row + 1
                    Itm = New ListViewItem(SelFields)
                    Itm.Tag = rsParentTmp.Fields("vchcode").Value & ";" & rsParentTmp.Fields("vchtype").Value & ";" & rsParentTmp.Fields("scode").Value & ";"
                    ' The colour sets clearing rows apart from the delivery row they follow.
                    Itm.ForeColor = Color.Chocolate
                    MastList.Items.Add(Itm)
                    rsParentTmp.MoveNext()
                Loop

                rsTmp.MoveNext()
            Loop
        End If

        ' Reached on both branches: tmpentercnt and reportAbort are left True, and the progress
        ' bar is hidden.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub
End Class
