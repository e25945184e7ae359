' Builds an item-wise purchase report in a ListView, with one row per item and one column per
' purchase account, plus optional amount columns and totals. It first finds the accounts under the
' chosen account group that appear on purchase vouchers and turns them into column headers. It
' then runs one grouped query over tran2, filtered by item, account, voucher type and MC, and
' ordered by item. Consecutive result rows for the same item are merged into a shared row buffer.
' Each record also gets its own totals query. The module-level flags reportAbort and tmpentercnt
' are read and set here to support cancelling and reloading.
Imports ADODB
Partial Public Class MixReport

    Public Sub loadPurchaseItemWiseColumnar1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim mbApp As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ReportCounter As Long

        ' When the refresh box is ticked and a load has already run, this call only sets
        ' reportAbort, which stops a running loop at its next record, and then jumps to the shared
        ' cleanup without rebuilding anything.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        End If

        ReportReload = True
        LableHading.Text = "Item Wise Purchase Analysis"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Picks the column accounts: type-2 masters whose parent is the group named in
        ' ReportFilters(4) and that occur as v150 on tran2 rows with trantype 1 and vchtype 2.
        Dim strsql3 = "select code,name from master1 as m where m.parentgrp=" & mbApp.MasterName2Code(ReportFilters(4), 1) & " and mastertype=2 and m.code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype=2)"
        Dim rs3 As New Recordset
        rs3 = ExecuteQuery.RunSqlQueryReturn(strsql3)
        Dim masterColumncnt As Integer = 0
        Dim columnIndex As Integer = 0
        Dim MastColumn As Integer
        ' ReportFilters(12) = "Y" turns on amount columns, so each account needs two header slots,
        ' a name followed by "Amount".
        If ReportFilters(12) = "Y" Then
            MastColumn = rs3.RecordCount * 2
        Else
            MastColumn = rs3.RecordCount
        End If
        ' A VB array declared with bound N has N+1 elements, so Mastername always has one unused
        ' slot at the end. For example, three accounts with amounts on give Mastername(6), with
        ' indices 0 to 5 filled.
        Dim Mastername(MastColumn) As String
        Dim Masterallname(rs3.RecordCount) As String

        If rs3.RecordCount > 0 Then
            For a As Integer = 0 To rs3.RecordCount - 1

                If ReportFilters(12) = "Y" Then
                    Mastername(masterColumncnt) = CStr(rs3.Fields("name").Value)
                    Mastername(masterColumncnt + 1) = "Amount"
                    masterColumncnt = masterColumncnt + 2
                Else
                    Mastername(masterColumncnt) = CStr(rs3.Fields("name").Value)
                    masterColumncnt = masterColumncnt + 1
                End If

                rs3.MoveNext()
            Next
        End If

        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

        ' Stopping at Length - 2 adds exactly the filled header slots; in the three-account
        ' example that is indices 0 to 5, which become columns 2 to 7 after Item and Unit.
        For a As Integer = 0 To Mastername.Length - 2

            MastList.Columns.Add(Mastername(a), 100, HorizontalAlignment.Right)

        Next

        ' Total Qty is always the last column, or second to last when Total Amount follows it. The
        ' total-column index worked out later relies on this order.
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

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

        ' The date range is shown in the company's own format when the company date type equals
        ' candt, and as dd-MM-yyyy otherwise.
        If Comp_CompanyDateType = candt Then
            Lbl_Header5.Text = "Date From : " & FormatDate(CDate(ReportFilters(8))) & " To : " & FormatDate(CDate(ReportFilters(9)))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
        End If

        ' One buffer serves as the cells of the current item's row. Its ten extra slots leave room
        ' for Item, Unit and the total columns beyond the account headers.
        Dim SQLRows(Mastername.Length + 10) As String
        Dim ColmnIndex As Integer = 0
        Dim Item1 As ListViewItem
        Item1 = New ListViewItem
        ' Each result row carries the item code and name, the unit name, and the main, alternate
        ' and sub quantity sums with the amount sum for one item and account pair. Vouchers whose
        ' tran1 entry has adjrectype 25 or 8 and vchtype 2 or 9 are left out.
        Dim strsql = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,max(mastercode2) as mc, sum(v145) as mqty,"
        strsql = strsql & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
        strsql = strsql & "sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount,v150 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))"

        If ReportFilters(0) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            strsql = strsql & " and  Mastercode1 in (select code from master1 where parentgrp in (" & GetGroupCodes(ReportFilters(1)) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            strsql = strsql & " and Mastercode1 = " & mbApp.MasterName2Code(ReportFilters(2), 6) & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            strsql = strsql & " and Mastercode1 in ( " & TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            strsql = strsql & " and Mastercode1 in (select mastercode from mastercategory where catecode=" & mbApp.MasterName2Code(ReportFilters(2), 121) & ") "
        End If

        If ReportFilters(3) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters(3) = "GROUP" Then
            strsql = strsql & " and  v150 in (select code from master1 where Parentgrp in (" & GetAccountGroupCodes(ReportFilters(4), False) & "-1))"
        ElseIf ReportFilters(3) = "ONE" Then
            strsql = strsql & " and v150 = " & mbApp.MasterName2Code(ReportFilters(5), 2) & ""
        ElseIf ReportFilters(3) = "SELECTED" Then
            strsql = strsql & " and v150 in ( " & TempSelectedAccount & ") "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            strsql = strsql & " and v150 in (select mastercode from mastercategory where catecode=" & mbApp.MasterName2Code(ReportFilters(5), 101) & ") "
        End If

        ' "Nett Purchase" and "Purchase And Purchase Return" give the same filter, vchtype 2 or
        ' 10, while the other two choices keep just one of those types.
        If ReportFilters(14) = "Nett Purchase" Then
            strsql = strsql & " and vchtype in(2,10)"
        ElseIf ReportFilters(14) = "Purchase And Purchase Return" Then
            strsql = strsql & " and vchtype in(2,10)"
        ElseIf ReportFilters(14) = "Purchase Only" Then
            strsql = strsql & " and vchtype=2"
        ElseIf ReportFilters(14) = "Purchase Return Only" Then
            strsql = strsql & " and vchtype=10"
        End If

        If ReportFilters(6) = "Y" Then
            strsql = strsql & " and mastercode2 in (" & mbApp.MasterName2Code(ReportFilters(7), 11) & ")"
        End If

        ' Grouping by item and account gives one row per pair, and ordering by mastercode1 keeps
        ' an item's rows next to each other, which the row-merging loop below depends on.
        strsql = strsql & "  group by mastercode1,v150"
        ' When ReportFilters(13) = "Y", opening-item rows for the chosen MC are added with zero
        ' quantities and amount, so those items still get a row.
        If ReportFilters(13) = "Y" Then
            strsql = strsql & " union all"

            strsql = strsql & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,mastercode2,0,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & mbApp.MasterName2Code(ReportFilters(7), 11) & ") order by mastercode1"
        Else
            strsql = strsql & " order by mastercode1"
        End If
        ' This large constant marks that no item has been read yet, so the first record neither
        ' adds a row nor counts as a repeat.
        Dim curName As Long = 3333333333333333333
        Dim rs As New Recordset
        rs = ExecuteQuery.RunSqlQueryReturn(strsql)
        ReportCounter = 1
        If rs.RecordCount > 0 Then

            While rs.EOF <> True

                If reportAbort = True Then GoTo ReportEnd

                ' Progress is the share of records read so far; with 50 records, the first gives
                ' CInt(1 / 50 * 100) = 2.
                PrgressBar.Value = CInt(ReportCounter / rs.RecordCount * 100)
                ReportCounter = ReportCounter + 1

                ' A repeat of the current item sets curName to -850 so the fill block below runs
                ' again and writes this account's cells into the same buffer. A new item first
                ' adds the row built so far and clears the buffer.
                If curName <> 3333333333333333333 And curName = rs.Fields("mastercode1").Value Then
                    curName = -850
                Else
                    If curName <> 3333333333333333333 Then
                        MastList.Items.Add(Item1)
                        For columnIndex = 0 To Mastername.Length
                            SQLRows(columnIndex) = ""
                        Next
                    End If
                End If

                ' Because curName was set to either the sentinel or -850, this block runs for
                ' every record, and it leaves curName holding the current item code.
                If curName = 3333333333333333333 Or curName <> rs.Fields("mastercode1").Value Then

                    If ReportFilters(13) = "Y" Then


                        If curName <> rs.Fields("mastercode1").Value Then
                            SQLRows(0) = CStr(rs.Fields("Iname").Value)
                        Else
                            SQLRows(0) = ""
                        End If

                        curName = CLng(rs.Fields("mastercode1").Value)

                    Else
                        curName = CLng(rs.Fields("mastercode1").Value)
                        If Not IsDBNull(rs.Fields("mastercode1").Value) Then
                            SQLRows(0) = CStr(rs.Fields("Iname").Value)
                        Else
                            SQLRows(0) = ""
                        End If

                    End If

                    SQLRows(1) = rs.Fields("unit").Value & ""

                    If ReportFilters(12) = "Y" Then
                        ' Headers are matched by text against the account name of v150. With
                        ' amounts on, the scan stops before the two total columns, and the amount
                        ' goes into the column right after the matched name.
                        For j As Integer = 2 To MastList.Columns.Count - 2
                            If MastList.Columns(j).Text = mbApp.MasterCode2Name(rs.Fields("v150").Value) Then
                                If ReportFilters(11) = "Main" Then
                                    SQLRows(j) = FormatValue(CDbl(rs.Fields("mqty").Value), 2)
                                    SQLRows(j + 1) = FormatValue(CDbl(rs.Fields("amount").Value), 2)
                                ElseIf ReportFilters(11) = "Alternate" Then
                                    SQLRows(j) = FormatValue(CDbl(rs.Fields("aqty").Value), 2)
                                    SQLRows(j + 1) = FormatValue(CDbl(rs.Fields("amount").Value), 2)
                                ElseIf ReportFilters(11) = "Sub" Then
                                    SQLRows(j) = FormatValue(CDbl(rs.Fields("sqty").Value), 2)
                                    SQLRows(j + 1) = FormatValue(CDbl(rs.Fields("amount").Value), 2)
                                End If
                            End If

                        Next
                    Else
                        ' Without amounts there is only one total column, so the scan runs up to
                        ' the last column. Which quantity is shown depends on ReportFilters(11):
                        ' Main, Alternate or Sub.
                        For j As Integer = 2 To MastList.Columns.Count - 1
                            If MastList.Columns(j).Text = mbApp.MasterCode2Name(rs.Fields("v150").Value) Then
                                If ReportFilters(11) = "Main" Then
                                    SQLRows(j) = FormatValue(CDbl(rs.Fields("mqty").Value), 2)
                                ElseIf ReportFilters(11) = "Alternate" Then
                                    SQLRows(j) = FormatValue(CDbl(rs.Fields("aqty").Value), 2)
                                ElseIf ReportFilters(11) = "Sub" Then
                                    SQLRows(j) = FormatValue(CDbl(rs.Fields("sqty").Value), 2)
                                End If
                            End If

                        Next
                    End If

                End If
                Dim tqty As Double, tamount As Double
                ' The item total sums every trantype 1 row for this item outside the excluded
                ' vouchers. Only the item code limits it, so it runs once per record and can
                ' differ from the sum of the account cells.
                Dim strsql2 = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount from tran2"
                strsql2 = strsql2 & " where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and mastercode1=" & rs.Fields("mastercode1").Value & ""

                If ReportFilters(13) = "Y" Then
                    strsql = strsql & " union all "
                    strsql = strsql & "select 0 as mqty,0,0,0 as amount from masteropnitem where mastercode1=" & rs.Fields("mastercode1").Value & ""
                End If
                Dim rs2 As New Recordset
                rs2 = ExecuteQuery.RunSqlQueryReturn(strsql2)
                ' The aggregate returns at most one row. If the quantity or amount sum is null,
                ' both totals become zero, and the chosen unit falls back to the main quantity.
                While rs2.EOF <> True
                    If Not IsDBNull(rs2.Fields("mqty").Value) And Not IsDBNull(rs2.Fields("amount").Value) Then
                        If ReportFilters(11) = "Alternate" Then
                            tqty = rs2.Fields("aqty").Value
                        ElseIf ReportFilters(11) = "Sub" Then
                            tqty = rs2.Fields("sqty").Value
                        Else
                            tqty = rs2.Fields("mqty").Value
                        End If
                        tamount = rs2.Fields("amount").Value
                    Else
                        tqty = 0
                        tamount = 0
                    End If
                    rs2.MoveNext()
                End While
                rs2.Close()
                ' With amounts on, Total Qty sits at Count - 2 and Total Amount at Count - 1;
                ' without them, Total Qty is at Count - 1.
                If ReportFilters(12) = "Y" Then
                    ColmnIndex = MastList.Columns.Count - 2
                Else
                    ColmnIndex = MastList.Columns.Count - 1
                End If

                SQLRows(ColmnIndex) = FormatValue(tqty, 2)

                If ReportFilters(12) = "Y" Then
                    SQLRows(ColmnIndex + 1) = FormatValue(tamount, 2)
                End If

                ' curName was set to this record's item code above, so this branch does not add a
                ' row here; rows are added when the next item starts or after the loop.
                If curName <> rs.Fields("mastercode1").Value Then
                    MastList.Items.Add(Item1)
                    For columnIndex = 0 To Mastername.Length
                        SQLRows(columnIndex) = ""
                    Next
                End If

                ' A new ListViewItem is built from the buffer's current contents after every
                ' record, so the one added later holds all account cells filled for that item.
                Item1 = New ListViewItem(SQLRows)

                rs.MoveNext()
            End While
            ' Rows are only added when a different item turns up, so the last item's row is added
            ' here after the records run out.
            Item1 = New ListViewItem(SQLRows)
            MastList.Items.Add(Item1)
            For columnIndex = 0 To Mastername.Length
                SQLRows(columnIndex) = ""
            Next
        End If

' Normal completion, an abort in the loop and the early reload exit all end here, hiding the
' progress bar and setting tmpentercnt.
ReportEnd:
        tmpentercnt = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
