' Builds a columnar item-wise purchase analysis in a ListView. Each item gets one row, and each
' account listed in TempSelectedAccount gets a quantity column, plus an optional amount column,
' followed by total columns. The method clears the list and labels, builds headers from the
' selected accounts, and assembles one grouped SQL query from fixed ReportFilters entries. It then
' walks the rows in item order, merging rows of the same item into the shared SubTotal array,
' which becomes a ListViewItem that is added when the item code changes and once more after the
' loop. The shared flags reportAbort and tmpentercnt let a later call with the refresh box checked
' stop a build, and every path ends at Exit_Sub.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Management


Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by fixed index: 0-2 item scope and names, 3-5 account scope and names,
    ''' 6-7 MC flag and name, 8-9 dates, 11 unit kind, 12 amount columns, 13 opening items, 14
    ''' voucher kind. ReportReload is ByRef so the caller sees it change.
    ''' </summary>
    Public Sub loadPurchaseItemWiseColumnarforselected(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RowCount As Long

        ' Amount and qty hold the item's overall totals from the per-item total query and are
        ' written into the last columns of each row.
        Dim Amount As Double
        Dim qty As Double
        ' When the refresh box is checked and a report was already built, the call acts as a stop
        ' request: it only raises reportAbort, which the row loop checks before each record, then
        ' falls through to Exit_Sub.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks a report as loaded, so the next call with the refresh box checked takes the
            ' stop branch above.
            ReportReload = True
            LableHading.Text = "Item Wise Purchase Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            disappearHFlabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            'Selected Master --------------------------------------------------
            Dim sql As String = "select code,name from master1 as m where m.code in(" & TempSelectedAccount & ") and mastertype=2"
            Dim rsSelectedMaster As New ADODB.Recordset
            ' The order of this recordset sets the left-to-right order of the account columns, and
            ' its RecordCount sizes the header arrays.
            rsSelectedMaster = QueryExecutor.RunSqlQueryReturn(sql, 1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer
            ' With amounts shown (filter 12 = "Y"), each account needs two headers. VB arrays are
            ' declared by upper bound, so ColumnHead has k + 1 slots and the last stays empty. For
            ' example, 3 accounts with amounts give k = 6, with slots 0-5 filled and slot 6
            ' unused.
            If ReportFilters(12) = "Y" Then
                k = rsSelectedMaster.RecordCount * 2
            Else
                k = rsSelectedMaster.RecordCount
            End If
            Dim ColumnHead(k) As String
            Dim SelectedRows(rsSelectedMaster.RecordCount) As String
            If rsSelectedMaster.RecordCount > 0 Then
                For s As Integer = 0 To rsSelectedMaster.RecordCount - 1
                    If ReportFilters(12) = "Y" Then
                        ' The amount header sits right after its account's name, which the fill
                        ' loop relies on when it writes the amount to col + 1.
                        ColumnHead(i) = rsSelectedMaster.Fields("name").Value
                        ColumnHead(i + 1) = "Amount"
                        i = i + 2
                    Else
                        ColumnHead(i) = rsSelectedMaster.Fields("name").Value
                        i = i + 1
                    End If
                    rsSelectedMaster.MoveNext()
                Next
            End If
            'Selected Master --------------------------------------------------
            'Throw Selected chang
            disappearHFlabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            'Throw Selected chang

            MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

            ' Stops at Length - 2 to skip the empty last slot, so header columns occupy indices 2
            ' onward after Item and Unit.
            For s As Integer = 0 To ColumnHead.Length - 2
                MastList.Columns.Add(ColumnHead(s), 100, HorizontalAlignment.Right)
            Next

            ' Total Qty lands at Columns.Count - 2 when Total Amount follows, and at Count - 1
            ' otherwise, and SubTotLcntr below depends on this. For example, 3 accounts with
            ' amounts give 2 + 6 + 2 = 10 columns, with Total Qty at index 8.
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
            If ReportFilters(12) = "Y" Then
                MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Header 2 describes the item scope. An unrecognised scope leaves it as cleared by
            ' disappearHFlabels.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
            End If

            If ReportFilters(6) = "Y" Then
                Lbl_Header4.Text = "MC : " & ReportFilters(7)
            Else
                Lbl_Header4.Text = "All MCs"
            End If

            ' The dates from filters 8 and 9 are shown in Hijri form when the company uses Hijri
            ' dates, otherwise as day-month-year.
            If Comp_CompanyDateType = HijriDate Then
                Lbl_Header5.Text = "Date From : " & Hijri_DateAsString(ReportFilters(8)) & " To : " & Hijri_DateAsString(ReportFilters(9))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
            End If


            ' SubTotal holds the cells of the row being built, indexed like the ListView columns.
            ' The spare slots let indices up to Total Amount (2n + 3 for n accounts) fit.
            Dim SubTotal(ColumnHead.Length + 10) As String
            Dim SubTotLcntr As Integer = 0
            Dim tempItem As New ListViewItem
            Dim Sql1 As String
            ' Sums quantity fields v145, v146 and v147 (picked by filter 11 as Main, Alternate or
            ' Sub) and amount v151 per item and account (v150) for tran2 rows with trantype 1.
            ' Vouchers whose tran1 record has the listed adjrectype and vchtype values are left
            ' out.
            Sql1 = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,max(mastercode2) as mc, sum(v145) as mqty,"
            Sql1 = Sql1 & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
            Sql1 = Sql1 & "sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount,v150 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))"
            If ReportFilters(0) = "ALL" Then

                Sql1 = Sql1 & ""

            ElseIf ReportFilters(0) = "GROUP" Then

                ' The helper's text is followed directly by -1, so it must be empty or end in a
                ' comma for the IN list to parse. The -1 also keeps the list from being empty.
                Sql1 = Sql1 & " and  Mastercode1 in (select code from master1 where parentgrp in (" & cmd1(ReportFilters(1)) & "-1))"

            ElseIf ReportFilters(0) = "ONE" Then

                ' Names from the filters are turned into codes by MasterData.MasterName2Code
                ' before they go into the SQL.
                Sql1 = Sql1 & " and Mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""

            ElseIf ReportFilters(0) = "SELECTED" Then

                Sql1 = Sql1 & " and Mastercode1 in ( " & TempSelectedItem & ") "

            ElseIf ReportFilters(0) = "CATEGORY" Then

                Sql1 = Sql1 & " and Mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ") "

            End If

            If ReportFilters(3) = "ALL" Then
                Sql1 = Sql1 & ""
            ElseIf ReportFilters(3) = "GROUP" Then
                ' The account scope filters v150 the same way the item scope filters Mastercode1,
                ' using GetSubGroupCodes for groups.
                Sql1 = Sql1 & " and  v150 in (select code from master1 where Parentgrp in (" & GetSubGroupCodes(ReportFilters(4), False) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                Sql1 = Sql1 & " and v150 = " & MasterData.MasterName2Code(ReportFilters(5), 2, 0) & ""
            ElseIf ReportFilters(3) = "SELECTED" Then
                Sql1 = Sql1 & " and v150 in ( " & TempSelectedAccount & ") "
            ElseIf ReportFilters(3) = "CATEGORY" Then
                Sql1 = Sql1 & " and v150 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(4), 101, 0) & ") "
            End If
            ' Nett Purchase and Purchase And Purchase Return both select vchtype 2 and 10. Only
            ' the two "Only" choices narrow the query to one type, and any other text adds no
            ' voucher-type condition.
            If ReportFilters(14) = "Nett Purchase" Then
                Sql1 = Sql1 & " and vchtype in(2,10)"
            ElseIf ReportFilters(14) = "Purchase And Purchase Return" Then
                Sql1 = Sql1 & " and vchtype in(2,10)"
            ElseIf ReportFilters(14) = "Purchase Only" Then
                Sql1 = Sql1 & " and vchtype=2"
            ElseIf ReportFilters(14) = "Purchase Return Only" Then
                Sql1 = Sql1 & " and vchtype=10"
            End If
            If ReportFilters(6) = "Y" Then
                Sql1 = Sql1 & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(7)), 11, 0) & ")"
            End If
            ' Grouping by item and account gives one row per item-account pair, so each row fills
            ' exactly one account's cells.
            Sql1 = Sql1 & "  group by mastercode1,v150"
            ' With opening items (filter 13), masteropnitem rows for the chosen MC are appended in
            ' the same nine-column order, with zero sums and v150 = 0. The ORDER BY then applies
            ' to the whole union, keeping each item's rows adjacent.
            If ReportFilters(13) = "Y" Then
                Sql1 = Sql1 & " union all"
                Sql1 = Sql1 & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,mastercode2,0,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(7)), 11, 0) & ") order by mastercode1"
            Else
                Sql1 = Sql1 & " order by mastercode1"
            End If

            ' LastCode holds the previous row's item code. The large value means no row has been
            ' read yet, and -850 is a temporary marker set when the next row belongs to the same
            ' item.
            Dim LastCode As Int64 = 3333333333333333333

            Dim rsTemp As New ADODB.Recordset
            rsTemp = QueryExecutor.RunSqlQueryReturn(Sql1, 1)
            RowCount = 1

            If rsTemp.RecordCount > 0 Then
                While rsTemp.EOF = False

                    ' reportAbort must be False on entry, or the first record jumps to Exit_Sub
                    ' and nothing is listed.
                    If reportAbort = True Then
                        GoTo Exit_Sub
                    End If
                    ' With 4 rows the bar shows 25, 50, 75 and 100, because RowCount starts at 1
                    ' and is raised after use.
                    PrgressBar.Value = (RowCount / rsTemp.RecordCount) * 100
                    RowCount = RowCount + 1


                    ' For the same item, SubTotal is kept so this row's account column joins the
                    ' same line, and LastCode becomes -850 so the fill block still runs. For a new
                    ' item, the row built so far is added and SubTotal is cleared first.
                    If LastCode <> 3333333333333333333 And LastCode = rsTemp.Fields("mastercode1").Value Then
                        LastCode = -850
                    ElseIf LastCode <> 3333333333333333333 Then
                        MastList.Items.Add(tempItem)
                        For j = 0 To ColumnHead.Length
                            SubTotal(j) = ""
                        Next
                    End If

                    ' This block runs for every record, since LastCode is then the start value,
                    ' -850 or the previous item's code. It always leaves LastCode set to the
                    ' current item.
                    If LastCode = 3333333333333333333 Or LastCode <> rsTemp.Fields("mastercode1").Value Then
                        If ReportFilters(13) = "Y" Then
                            If LastCode <> rsTemp.Fields("mastercode1").Value Then
                                SubTotal(0) = rsTemp.Fields("Iname").Value
                            Else
                                SubTotal(0) = ""
                            End If
                            LastCode = rsTemp.Fields("mastercode1").Value
                        Else
                            LastCode = rsTemp.Fields("mastercode1").Value
                            If Not IsDBNull(rsTemp.Fields("mastercode1").Value) Then
                                SubTotal(0) = rsTemp.Fields("Iname").Value
                            Else
                                SubTotal(0) = ""
                            End If

                        End If
                        ' Appending an empty string turns a null unit into empty text.
                        SubTotal(1) = rsTemp.Fields("unit").Value & ""
                        If ReportFilters(12) = "Y" Then
                            ' Writes the chosen quantity under every header equal to this row's
                            ' account name, and the amount into the next column. If two selected
                            ' accounts share a name, both get the value. Stopping at Count - 2
                            ' keeps col + 1 within the last column.
                            For col As Integer = 2 To MastList.Columns.Count - 2
                                If MastList.Columns(col).Text = MasterData.MasterCode2Name(rsTemp.Fields("v150").Value) Then
                                    If ReportFilters(11) = "Main" Then
                                        SubTotal(col) = FormatValue(rsTemp.Fields("mqty").Value, 2)
                                        SubTotal(col + 1) = FormatValue(rsTemp.Fields("amount").Value, 2)
                                    ElseIf ReportFilters(11) = "Alternate" Then
                                        SubTotal(col) = FormatValue(rsTemp.Fields("aqty").Value, 2)
                                        SubTotal(col + 1) = FormatValue(rsTemp.Fields("amount").Value, 2)
                                    ElseIf ReportFilters(11) = "Sub" Then
                                        SubTotal(col) = FormatValue(rsTemp.Fields("sqty").Value, 2)
                                        SubTotal(col + 1) = FormatValue(rsTemp.Fields("amount").Value, 2)
                                    End If
                                End If
                            Next
                        Else
                            ' Without amount columns, each matching header gets only the chosen
                            ' quantity.
                            For col As Integer = 2 To MastList.Columns.Count - 1
                                If MastList.Columns(col).Text = MasterData.MasterCode2Name(rsTemp.Fields("v150").Value) Then
                                    If ReportFilters(11) = "Main" Then
                                        SubTotal(col) = FormatValue(rsTemp.Fields("mqty").Value, 2)
                                    ElseIf ReportFilters(11) = "Alternate" Then
                                        SubTotal(col) = FormatValue(rsTemp.Fields("aqty").Value, 2)
                                    ElseIf ReportFilters(11) = "Sub" Then
                                        SubTotal(col) = FormatValue(rsTemp.Fields("sqty").Value, 2)
                                    End If
                                End If
                            Next
                        End If

                    End If

                    Dim sql6 As String
                    ' Totals for the item across all accounts, filtered only by item code,
                    ' trantype and the same voucher exclusion. These feed the Total Qty and Total
                    ' Amount cells.
                    sql6 = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount from tran2"

                    sql6 = sql6 & " where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and mastercode1=" & rsTemp.Fields("mastercode1").Value & ""
                    If ReportFilters(13) = "Y" Then

                        Sql1 = Sql1 & " union all "
                        Sql1 = Sql1 & "select 0 as mqty,0,0,0 as amount from masteropnitem where mastercode1=" & rsTemp.Fields("mastercode1").Value & ""

                    End If

                    Dim rsTempAmount As New ADODB.Recordset
                    rsTempAmount = QueryExecutor.RunSqlQueryReturn(sql6, 1)

                    ' An aggregate without GROUP BY returns a single row. Its sums are null when
                    ' the item has no matching rows, and qty and Amount then fall back to 0.
                    While rsTempAmount.EOF = False
                        If Not IsDBNull(rsTempAmount.Fields("mqty").Value) And Not IsDBNull(rsTempAmount.Fields("amount").Value) Then
                            If ReportFilters(11) = "Alternate" Then
                                qty = rsTempAmount.Fields("aqty").Value
                            ElseIf ReportFilters(11) = "Sub" Then
                                qty = rsTempAmount.Fields("sqty").Value
                            Else
                                qty = rsTempAmount.Fields("mqty").Value
                            End If
                            Amount = rsTempAmount.Fields("amount").Value
                        Else
                            qty = 0
                            Amount = 0
                        End If
                        rsTempAmount.MoveNext()
                    End While

                    ' Picks the Total Qty column index described at the column setup, with Total
                    ' Amount right after it.
                    If ReportFilters(12) = "Y" Then
                        SubTotLcntr = MastList.Columns.Count - 2
                    Else
                        SubTotLcntr = MastList.Columns.Count - 1
                    End If
                    SubTotal(SubTotLcntr) = FormatValue(qty, 2)
                    If ReportFilters(12) = "Y" Then
                        SubTotal(SubTotLcntr + 1) = FormatValue(Amount, 2)
                    End If

                    If LastCode <> rsTemp.Fields("mastercode1").Value Then
                        MastList.Items.Add(tempItem)
                        For j = 0 To ColumnHead.Length
                            SubTotal(j) = ""
                        Next
                    End If

                    ' The row item is rebuilt from SubTotal after each record, so the item added
                    ' at an item change carries all of that item's account columns.
                    tempItem = New ListViewItem(SubTotal)
                    rsTemp.MoveNext()
                End While
                ' The last item never meets an item change inside the loop, so it is added here.
                tempItem = New ListViewItem(SubTotal)
                MastList.Items.Add(tempItem)
                For j = 0 To ColumnHead.Length
                    SubTotal(j) = ""
                Next

            End If
        End If
' Reached on normal finish, on the stop branch and on abort. It raises reportAbort and hides the
' progress bar, so a later build needs reportAbort cleared first.
Exit_Sub:
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
