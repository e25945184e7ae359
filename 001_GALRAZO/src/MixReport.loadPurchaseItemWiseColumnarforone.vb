' Builds a columnar item-wise purchase analysis in a ListView, with one row per item and one
' quantity column per account returned by the account lookup, plus an Amount column beside each
' when amounts are on, followed by total columns. Columns are laid out first from a master1
' lookup. Then one grouped tran2 query (item by v150) is walked in item order, filling a shared
' string array and adding a ListViewItem snapshot each time the item code changes. Each row also
' runs its own per-item totals query. Options arrive by position in ReportFilters, and
' MDIMain.reportAbort is polled per row so a run can be stopped.
Imports ADODB
Imports System.Windows.Forms.ListView

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 item scope (ALL/GROUP/ONE/SELECTED/CATEGORY), 1 item
    ''' group, 2 item or category name, 3 account scope, 4 account group, 5 account name, 6 MC flag,
    ''' 7 MC name, 8 and 9 dates, 11 quantity kind (Main/Alternate/Sub), 12 amount columns flag, 13
    ''' opening-item union flag, 14 voucher kind.
    ''' </summary>
    Sub loadPurchaseItemWiseColumnarforone(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Module1 is only an alias for this instance, so Module1.MDIMain and
        ' Module1.tmprsrecordcount1 are this object's own members.
        Dim Module1 As MixReport = Me
        Dim query As String
        Dim I, J, K, RsCount As Integer
        Dim ColCaption() As String
        Dim ColData() As String
        Dim ItemTotalArr() As String
        Dim ListItm As ListViewItem
        Dim TempStr As String
        Dim SQty As Double
        Dim SAmount As Double
        Dim ColNo As Integer
        Dim tmp_code As Long

        ' A call made while RefreshReport is checked and a load has already flagged ReportReload
        ' acts as a stop request instead of a rebuild. It raises the abort flags that the row loop
        ' below polls, and then falls through to abc as well.
        If RefreshReport.Checked And ReportReload = True Then
            Module1.MDIMain.tmpentercnt = True
            Module1.MDIMain.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marking the reload here is what makes the next call with RefreshReport checked take
            ' the stop branch above.
            ReportReload = True

            LableHading.Text = "Item Wise Purchase Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ReportHeadingSelected(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The column accounts come from the account name in filter 5 (master type 2), the same
            ' code the ONE account filter uses further down. If nothing matches, no account
            ' columns are made, leaving only Item, Unit and the totals.
            query = "select code,name from master1 as m where m.code = " & MasterData.MasterName2Code(ReportFilters.Item(5), 2) & " and mastertype=2"
            Dim RsTmp As New ADODB.Recordset
            RsTmp = QueryExecutor.RunSqlQueryReturn(query, 1)
            I = 0 : K = 0
            ' With amounts on, each account takes two caption slots (name, then "Amount"), so
            ' RsCount is twice the record count.
            If ReportFilters.Item(12) = "Y" Then
                RsCount = RsTmp.RecordCount * 2
            Else
                RsCount = RsTmp.RecordCount
            End If
            ' ReDim takes an upper bound, so ColCaption gets RsCount + 1 slots and the last one
            ' stays empty. For example, one account with amounts gives ["name", "Amount",
            ' Nothing].
            ReDim ColCaption(RsCount + 0)
            ReDim ColData(RsTmp.RecordCount + 0)
            If RsTmp.RecordCount > 0 Then
                For J = 0 To RsTmp.RecordCount - 1
                    If ReportFilters.Item(12) = "Y" Then
                        ColCaption(I) = RsTmp.Fields("name").Value
                        ColCaption(I + 1) = "Amount"
                        I = I + 2
                    Else
                        ColCaption(I) = RsTmp.Fields("name").Value
                        I = I + 1
                    End If
                    RsTmp.MoveNext()
                Next
            End If

            ReportHeadingSelected(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            ' The loop stops at Length - 2 to skip that trailing empty slot. In the one-account
            ' example it adds two columns, making Item, Unit, name, Amount, Total Qty., Total
            ' Amount (6 columns).
            For J = 0 To ColCaption.Length - 2
                MastList.Columns.Add(ColCaption(J), 100, HorizontalAlignment.Right)
            Next
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
            ' The total columns always sit at the end, and the row loop locates them by counting
            ' back from Columns.Count.
            If ReportFilters.Item(12) = "Y" Then
                MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = System.Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            If ReportFilters.Item(0) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters.Item(1)
            ElseIf ReportFilters.Item(0) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Item Category : " & ReportFilters.Item(2)
            End If

            If ReportFilters.Item(6) = "Y" Then
                Lbl_Header4.Text = "MC : " & ReportFilters.Item(7)
            Else
                Lbl_Header4.Text = "All MCs"
            End If
            ' The date range only feeds the header text. Its format follows the company date type.
            If Module1.MDIMain.Comp_CompanyDateType = DateTypeMild Then
                Lbl_Header5.Text = "Date From : " & DateToMildFormat(CDate(ReportFilters.Item(8))) & " To : " & DateToMildFormat(CDate(ReportFilters.Item(9)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(9)), "dd-MM-yyyy")
            End If

            ' Row cells are addressed by column index, which goes up to ColCaption.Length + 2 when
            ' amounts are on. An upper bound of Length + 10 covers that; the one-account example
            ' gets 14 slots.
            ReDim ItemTotalArr(ColCaption.Length + 10)
            K = 0
            ListItm = New ListViewItem
            ' One row per item (mastercode1) and v150 pair, with summed quantities v145/v146/v147
            ' and amount v151. The unit is looked up through the item's v4 values in tran2. v150
            ' is the value matched against the account column headers.
            query = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,max(mastercode2) as mc, sum(v145) as mqty,"
            query = query & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
            ' Any voucher whose tran1 entry has adjrectype 25 or 8 and vchtype 2 or 9 is left out.
            ' The per-item totals query below applies the same exclusion.
            query = query & "sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount,v150 from tran2 where trantype=1 and vchcode not in" &
                "(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))"
            ' The item scope narrows mastercode1 by group, single item, the
            ' MDIMain.TempSelectedItem list, or category. ALL adds nothing.
            If ReportFilters.Item(0) = "ALL" Then
                query = query & ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                query = query & " and  Mastercode1 in (select code from master1 where parentgrp in (" & TagGroupName(ReportFilters.Item(1)) & "-1))"
            ElseIf ReportFilters.Item(0) = "ONE" Then
                query = query & " and Mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 6) & ""
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                query = query & " and Mastercode1 in ( " & MDIMain.TempSelectedItem & ") "
            ElseIf ReportFilters.Item(0) = "CATEGORY" Then
                query = query & " and Mastercode1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(2), 121) & ") "
            End If
            ' The account scope narrows v150 the same way, using filters 4 and 5 and
            ' MDIMain.TempSelectedAccount.
            If ReportFilters.Item(3) = "ALL" Then
                query = query & ""
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                query = query & " and  v150 in (select code from master1 where Parentgrp in (" & TagGrpName(ReportFilters.Item(4), False) & "-1))"
            ElseIf ReportFilters.Item(3) = "ONE" Then
                query = query & " and v150 = " & MasterData.MasterName2Code(ReportFilters.Item(5), 2) & ""
            ElseIf ReportFilters.Item(3) = "SELECTED" Then
                query = query & " and v150 in ( " & MDIMain.TempSelectedAccount & ") "
            ElseIf ReportFilters.Item(3) = "CATEGORY" Then
                query = query & " and v150 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters.Item(5), 101) & ") "
            End If

            ' "Nett Purchase" and "Purchase And Purchase Return" give the same condition (vchtype
            ' 2 or 10). Unknown text adds no voucher condition.
            If ReportFilters.Item(14) = "Nett Purchase" Then
                query = query & " and vchtype in(2,10)"
            ElseIf ReportFilters.Item(14) = "Purchase And Purchase Return" Then
                query = query & " and vchtype in(2,10)"
            ElseIf ReportFilters.Item(14) = "Purchase Only" Then
                query = query & " and vchtype=2"
            ElseIf ReportFilters.Item(14) = "Purchase Return Only" Then
                query = query & " and vchtype=10"
            End If

            If ReportFilters.Item(6) = "Y" Then
                query = query & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(7), 11) & ")"
            End If
            ' Grouping by v150 as well as the item is what gives one row per account for the same
            ' item, and those rows are merged into one list row below.
            query = query & "  group by mastercode1,v150"
            '=====================================================
            ' Union with output item..only quantity is displayed ...rate and amount is 0
            '=======================================
            If ReportFilters.Item(13) = "Y" Then
                query = query & " union all"
                ' The union rows supply zeros for the quantities, amount and v150, in the same
                ' column order as the main select. They use the MC name in filter 7 whether or not
                ' filter 6 is set.
                query = query & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,mastercode2,0,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & MasterData.MasterName2Code(ReportFilters.Item(7), 11) & ") order by mastercode1"
            Else
                ' Sorting by mastercode1 keeps all rows of an item together, which the
                ' change-of-item logic below depends on.
                query = query & " order by mastercode1"
            End If

            ' This value marks "no row read yet". It fits in a Long and is assumed never to be a
            ' real item code.
            tmp_code = 3333333333333333333
            Dim RsTmp_SUB As New ADODB.Recordset
            RsTmp_SUB = QueryExecutor.RunSqlQueryReturn(query, 1)
            ' The counter is 1-based, so with 4 rows the bar reads 25, 50, 75, 100.
            Module1.tmprsrecordcount1 = 1
            If RsTmp_SUB.RecordCount > 0 Then
                While RsTmp_SUB.EOF <> True
                    ' reportAbort must be False when rows start, or the first row jumps straight
                    ' to abc with nothing listed.
                    If Module1.MDIMain.reportAbort = True Then
                        GoTo abc
                    End If
                    PrgressBar.Value = (Module1.tmprsrecordcount1 / RsTmp_SUB.RecordCount) * 100
                    Module1.tmprsrecordcount1 = Module1.tmprsrecordcount1 + 1

                    ' A repeat of the same item sets a value that differs from the code. That
                    ' forces the fill block below to run again into the same array, so each
                    ' further account adds its cells to the one row.
                    If tmp_code <> 3333333333333333333 And tmp_code = RsTmp_SUB.Fields("mastercode1").Value Then
                        tmp_code = -850 ' Preventing adding total if more than two statement for the same customer

                    ElseIf tmp_code <> 3333333333333333333 Then
                        ' A new item code means the previous item's row is complete. Its snapshot
                        ' in ListItm is added before the array is cleared.
                        MastList.Items.Add(ListItm)
                        ' Clearing 0..ColCaption.Length covers Item, Unit and every account cell,
                        ' which are indexes 2 to RsCount + 1. The total cells are rewritten on
                        ' every row anyway.
                        For ColNo = 0 To ColCaption.Length
                            ItemTotalArr(ColNo) = ""
                        Next
                    End If
                    ' This block runs on the first row, on a repeat of an item (after the -850
                    ' reset), and on a change of item, so tmp_code ends up holding the current
                    ' item code.
                    If tmp_code = 3333333333333333333 Or tmp_code <> RsTmp_SUB.Fields("mastercode1").Value Then
                        If ReportFilters.Item(13) = "Y" Then
                            If tmp_code <> RsTmp_SUB.Fields("mastercode1").Value Then
                                ItemTotalArr(0) = RsTmp_SUB.Fields("Iname").Value
                            Else
                                ItemTotalArr(0) = ""
                            End If
                            tmp_code = RsTmp_SUB.Fields("mastercode1").Value
                        Else
                            tmp_code = RsTmp_SUB.Fields("mastercode1").Value
                            If Not IsDBNull(RsTmp_SUB.Fields("mastercode1").Value) Then

                                ItemTotalArr(0) = RsTmp_SUB.Fields("Iname").Value
                            Else
                                ItemTotalArr(0) = ""
                            End If
                        End If
                        ' A null unit leaves an empty cell instead of failing the string
                        ' assignment.
                        If IsDBNull(RsTmp_SUB.Fields("unit").Value) Then
                            ItemTotalArr(1) = ""
                        Else
                            ItemTotalArr(1) = RsTmp_SUB.Fields("unit").Value
                        End If
                        ' The account cell is found by comparing each header's text with the name
                        ' of this row's v150. With amounts, the amount goes in the next column.
                        ' The upper limit keeps ColNo + 1 inside the columns.
                        If ReportFilters.Item(12) = "Y" Then
                            For ColNo = 2 To MastList.Columns.Count - 2
                                If MastList.Columns(ColNo).Text = MasterData.MasterCode2Name(RsTmp_SUB.Fields("v150").Value) Then
                                    If ReportFilters.Item(11) = "Main" Then
                                        ItemTotalArr(ColNo) = gprdw(RsTmp_SUB.Fields("mqty").Value, 2)
                                        ItemTotalArr(ColNo + 1) = gprdw(RsTmp_SUB.Fields("amount").Value, 2)
                                    ElseIf ReportFilters.Item(11) = "Alternate" Then
                                        ItemTotalArr(ColNo) = gprdw(RsTmp_SUB.Fields("aqty").Value, 2)
                                        ItemTotalArr(ColNo + 1) = gprdw(RsTmp_SUB.Fields("amount").Value, 2)
                                    ElseIf ReportFilters.Item(11) = "Sub" Then
                                        ItemTotalArr(ColNo) = gprdw(RsTmp_SUB.Fields("sqty").Value, 2)
                                        ItemTotalArr(ColNo + 1) = gprdw(RsTmp_SUB.Fields("amount").Value, 2)
                                    End If
                                End If
                            Next
                        Else
                            ' Without amounts, only the quantity of the chosen kind is written
                            ' into the matching account column.
                            For ColNo = 2 To MastList.Columns.Count - 1
                                If MastList.Columns(ColNo).Text = MasterData.MasterCode2Name(RsTmp_SUB.Fields("v150").Value) Then
                                    If ReportFilters.Item(11) = "Main" Then
                                        ItemTotalArr(ColNo) = gprdw(RsTmp_SUB.Fields("mqty").Value, 2)
                                    ElseIf ReportFilters.Item(11) = "Alternate" Then
                                        ItemTotalArr(ColNo) = gprdw(RsTmp_SUB.Fields("aqty").Value, 2)
                                    ElseIf ReportFilters.Item(11) = "Sub" Then
                                        ItemTotalArr(ColNo) = gprdw(RsTmp_SUB.Fields("sqty").Value, 2)
                                    End If
                                End If
                            Next
                        End If

                    End If

                    'closing amount

                    TempStr = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount from tran2"
                    ' Totals are summed over all of tran2 for this item, with only the trantype
                    ' and voucher exclusion applied. The item, account, voucher-kind and MC
                    ' filters above do not narrow them.
                    TempStr = TempStr & " where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and mastercode1=" & RsTmp_SUB.Fields("mastercode1").Value & ""
                    If ReportFilters.Item(13) = "Y" Then
                        query = query & " union all "
                        query = query & "select 0 as mqty,0,0,0 as amount from masteropnitem where mastercode1=" & RsTmp_SUB.Fields("mastercode1").Value & ""
                    End If
                    Dim rsclosing As New ADODB.Recordset
                    ' With no GROUP BY, the sum query yields one row. If it has no matching rows
                    ' the sums are null, and both totals fall back to 0.
                    rsclosing = QueryExecutor.RunSqlQueryReturn(TempStr, 1)
                    While rsclosing.EOF <> True
                        If IsDBNull(rsclosing.Fields("mqty").Value) = False And IsDBNull(rsclosing.Fields("amount").Value) = False Then
                            If ReportFilters.Item(11) = "Alternate" Then
                                SQty = rsclosing.Fields("aqty").Value
                            ElseIf ReportFilters.Item(11) = "Sub" Then
                                SQty = rsclosing.Fields("sqty").Value
                            Else
                                SQty = rsclosing.Fields("mqty").Value
                            End If
                            SAmount = rsclosing.Fields("amount").Value
                        Else
                            SQty = 0
                            SAmount = 0
                        End If
                        rsclosing.MoveNext()
                    End While
                    ' The totals sit in the last columns: Total Qty. at Count - 2 when an amount
                    ' column follows, otherwise at Count - 1. In the 6-column example that is
                    ' index 4, with the amount at index 5.
                    If ReportFilters.Item(12) = "Y" Then
                        ColNo = MastList.Columns.Count - 2
                    Else
                        ColNo = MastList.Columns.Count - 1
                    End If
                    ItemTotalArr(ColNo) = gprdw(SQty, 2)
                    If ReportFilters.Item(12) = "Y" Then
                        ItemTotalArr(ColNo + 1) = gprdw(SAmount, 2)
                    End If
                    '=============================
                    If tmp_code <> RsTmp_SUB.Fields("mastercode1").Value Then
                        MastList.Items.Add(ListItm)
                        For ColNo = 0 To ColCaption.Length
                            ItemTotalArr(ColNo) = ""
                        Next
                    End If
                    ' ListItm is built from the array as it stands after this row. It is added
                    ' only once the next row shows a different item, or after the loop ends.
                    ListItm = New ListViewItem(ItemTotalArr)
                    RsTmp_SUB.MoveNext()
                End While

                ' The last item never sees a change of code, so its row is added here. A run
                ' stopped through abc skips this step.
                ListItm = New ListViewItem(ItemTotalArr)
                MastList.Items.Add(ListItm)
                For ColNo = 0 To ColCaption.Length
                    ItemTotalArr(ColNo) = ""
                Next
            End If
        End If
' Both the normal end and an abort come here. The flags are raised and the progress bar is hidden
' in every case.
abc:    Module1.MDIMain.tmpentercnt = True
        Module1.MDIMain.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
