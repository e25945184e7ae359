' Builds an item-by-customer sales report in a ListView. Each row is one item and each column is
' one customer, optionally paired with an amount column, followed by total quantity and optionally
' total amount. Customer columns are read first from master1 according to the customer filter,
' then the header labels are set. Next, one grouped query over tran2 returns a row per item and
' customer pair, optionally unioned with opening-item rows. Rows are walked in item order: a
' shared Bill array is filled until the item code changes, and then the finished row is added.
' Every path ends at ReportDone, which hides the progress bar and sets the shared abort flags.
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing.Color
Imports System.Drawing.Image
Imports System.Resources
Imports System.ComponentModel


Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters is read by fixed index: 0 to 2 item filter, 3 to 5 customer filter, 6 and 7
    ''' MC, 8 and 9 date range, 11 quantity kind, 12 show amounts, 13 include opening items, 14
    ''' voucher kind. ReportReload is ByRef, so the caller sees it set to True after a build.
    ''' </summary>
    Public Sub loadSalesItemWiseColumnarAutoConfigured(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                             ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                             ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                             ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                             ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim mastMain As GALRAZO.MasterService = AppGlobals.MasterData
        Dim rsCompany As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor

        ' When refresh is ticked and a report has already been built, nothing is rebuilt: the
        ' flags are set and control jumps straight to the shared exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportDone
        Else
            ReportReload = True
        End If

        LableHading.Text = "Item Wise Sales Analysis"

        ' Columns are removed as well as items because the column set depends on the customer
        ' filter and can differ between runs.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ClearMasEntries(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim strSQLQuery1 As String
        ' Customer columns come from the customer filter. Only ALL and GROUP limit them to
        ' customers that have tran2 rows, of vchtype 9 or 3 for ALL and vchtype 9 for GROUP.
        If ReportFilters(3) = "ALL" Then
            strSQLQuery1 = "select code,name from master1 as m where m.code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in(9,3)) and mastertype=2"
        ElseIf ReportFilters(3) = "GROUP" Then
            strSQLQuery1 = "select code,name from master1 as m where m.parentgrp=" & mastMain.MasterName2Code(ReportFilters(4), 1, 0) & " and mastertype=2 and m.code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype=9)"
        ElseIf ReportFilters(3) = "ONE" Then
            strSQLQuery1 = "select code,name from master1 as m where m.code = " & mastMain.MasterName2Code(ReportFilters(5), 2, 0) & " and mastertype=2"
        ElseIf ReportFilters(3) = "SELECTED" Then
            strSQLQuery1 = "select code,name from master1 as m where m.code in(" & AppGlobals.TempSelectedAccount & ") and mastertype=2"
        ElseIf ReportFilters(3) = "CATEGORY" Then
            strSQLQuery1 = "select code,name from master1 as m where m.code in(select mastercode from mastercategory where catecode=" & mastMain.MasterName2Code(ReportFilters(5), 101, 0) & ") and mastertype=2"
        End If

        Dim rssql = New ADODB.Recordset
        rssql = rsCompany.RunSqlQueryReturn(strSQLQuery1, 1)
        Dim ColCnt As Int32 = 0
        Dim cnt As Int32 = 0
        Dim HeaderX() As String
        Dim ColHeadArr() As String
        Dim ColCount As Int32
        ' With amounts on, each customer takes two columns, its name and an Amount column, so 3
        ' customers give ColCount 6.
        If ReportFilters(12) = "Y" Then
            ColCount = (rssql.RecordCount * 2)
        Else
            ColCount = (rssql.RecordCount)
        End If
        ' ReDim takes an upper bound, so HeaderX gets ColCount+1 slots and the last one stays
        ' empty; the column loop below stops at Length-2 to skip it.
        ReDim HeaderX(ColCount)
        ReDim ColHeadArr(CInt(rssql.RecordCount))
        If rssql.RecordCount > 0 Then
            ' Customer columns follow the row order of the recordset, since the query has no order
            ' by.
            For cnt = 0 To CInt(rssql.RecordCount) - 1
                If ReportFilters(12) = "Y" Then
                    HeaderX(ColCnt) = rssql.Fields("name").Value
                    HeaderX(ColCnt + 1) = "Amount"
                    ColCnt = ColCnt + 2
                Else
                    HeaderX(ColCnt) = rssql.Fields("name").Value
                    ColCnt = ColCnt + 1
                End If
                rssql.MoveNext()
            Next
        End If

        ClearMasEntries(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' With two customers A and B and amounts on, the layout is Item, Unit, A, Amount, B,
        ' Amount, Total Qty., Total Amount: eight columns, indices 0 to 7.
        MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        Dim colcntX As Int32
        For colcntX = 0 To HeaderX.Length - 2
            MastList.Columns.Add(HeaderX(colcntX), 100, HorizontalAlignment.Right)
        Next
        MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ''HEADER AREA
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

        ' The MC named in filter 7 is turned into a code again in the queries below, so the label
        ' and the data use the same filter.
        If ReportFilters(6) = "Y" Then
            Lbl_Header4.Text = "MC : " & ReportFilters(7)
        Else
            Lbl_Header4.Text = "All MCs"
        End If

        ' Company date type decides the header format: dateformat for the English type, otherwise
        ' a fixed dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = comp_EngDateType Then
            Lbl_Header5.Text = "Date From : " & dateformat(ReportFilters(8)) & " To : " & dateformat(ReportFilters(9))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy")
        End If

        ' Bill holds the cells of the row being built and is reused for every row; its
        ' HeaderX.Length+11 slots exceed the ColCount+4 columns the list can have.
        Dim Bill(HeaderX.Length + 10) As String
        Dim i As Int32 = 0
        Dim Lvi As ListViewItem = New ListViewItem

        Dim strSQLQuery As String
        ' Returns one row per item and customer (v150) pair: v145, v146 and v147 are summed as the
        ' main, alternate and sub quantities, and v19 as the amount. mastercode2 is wrapped in max
        ' so it can be selected beside the grouping.
        strSQLQuery = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,max(mastercode2) as mc, sum(v145) as mqty,"
        strSQLQuery = strSQLQuery & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
        ' Both date bounds are inclusive.
        strSQLQuery = strSQLQuery & "sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount,v150 from tran2 where trantype=1 " & " and dated>=" & FormatDateField(CDate(ReportFilters(8)), 0, False) & " and dated<=" & FormatDateField(CDate(ReportFilters(9)), 0, False) & " "

        'If All Group One 
        If ReportFilters(0) = "ALL" Then
            strSQLQuery = strSQLQuery & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The -1 written after the helper's text keeps the in-list non-empty when no child
            ' group codes come back.
            strSQLQuery = strSQLQuery & " and  Mastercode1 in (select code from master1 where parentgrp in (" & MasterGroupGetAllChildCSV(CStr(ReportFilters(1))) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            strSQLQuery = strSQLQuery & " and Mastercode1 = " & mastMain.MasterName2Code(ReportFilters(2), 6, 0) & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            strSQLQuery = strSQLQuery & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            strSQLQuery = strSQLQuery & " and Mastercode1 in (select mastercode from mastercategory where catecode=" & mastMain.MasterName2Code(ReportFilters(2), 121, 0) & ") "
        End If

        If ReportFilters(3) = "ALL" Then
            strSQLQuery = strSQLQuery & ""
        ElseIf ReportFilters(3) = "GROUP" Then
            ' As with the item group, the trailing -1 keeps the in-list non-empty.
            strSQLQuery = strSQLQuery & " and  v150 in (select code from master1 where Parentgrp in (" & AccountGroupGetAllChildCSV(CStr(ReportFilters(4)), False) & "-1))"
        ElseIf ReportFilters(3) = "ONE" Then
            strSQLQuery = strSQLQuery & " and v150 = " & mastMain.MasterName2Code(ReportFilters(5), 2, 0)
        ElseIf ReportFilters(3) = "SELECTED" Then
            strSQLQuery = strSQLQuery & " and v150 in ( " & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            strSQLQuery = strSQLQuery & " and v150 in (select mastercode from mastercategory where catecode=" & mastMain.MasterName2Code(ReportFilters(5), 101, 0) & ") "
        End If

        ' Nett Sale and Sales And Sales Return both take voucher types 9 and 3; any other value
        ' adds no voucher type condition.
        If ReportFilters(14) = "Nett Sale" Then
            strSQLQuery = strSQLQuery & " and vchtype in(9,3)"
        ElseIf ReportFilters(14) = "Sales And Sales Return" Then
            strSQLQuery = strSQLQuery & " and vchtype in(9,3)"
        ElseIf ReportFilters(14) = "Sales Only" Then
            strSQLQuery = strSQLQuery & " and vchtype=9"
        ElseIf ReportFilters(14) = "Sales Return Only" Then
            strSQLQuery = strSQLQuery & " and vchtype=3"
        End If
        If ReportFilters(6) = "Y" Then
            strSQLQuery = strSQLQuery & " and mastercode2 in (" & mastMain.MasterName2Code(ReportFilters(7), 11, 0) & ")"
        End If

        strSQLQuery = strSQLQuery & "  group by mastercode1,v150"
        ' With opening items, the single order by is placed after the union, so it sorts both
        ' parts together.
        If ReportFilters(13) <> "Y" Then
            strSQLQuery = strSQLQuery & " order by mastercode1"
        End If

        If ReportFilters(13) = "Y" Then
            strSQLQuery = strSQLQuery & " union all"
            ' Opening rows match the nine columns of the first select: quantities, amount and v150
            ' are zero, and the unit comes from the item's v8 in master1.
            strSQLQuery = strSQLQuery & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,mastercode2,0,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & mastMain.MasterName2Code(ReportFilters(7), 11, 0) & ") order by mastercode1"
        End If

        ' mstcode1 starts at a sentinel meaning no item has been seen yet; after that it holds the
        ' previous row's item code so a change of item can be detected.
        Dim mstcode1 As Int64 = 3333333333333333333
        Dim rs As New ADODB.Recordset
        rs = rsCompany.RunSqlQueryReturn(strSQLQuery, 1)
        reccnt = 1
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                ' reportAbort is checked before each row and is never cleared in this method, so a
                ' caller must reset it to False first or the loop stops at the first row.
                If AppGlobals.reportAbort = True Then
                    GoTo ReportDone
                End If
                ' reccnt counts from 1, so with 50 rows the bar shows 2 on the first row and 100
                ' on the last.
                PrgressBar.Value = reccnt / rs.RecordCount * 100
                reccnt = reccnt + 1
                ' A repeated item code means another customer of the same item. The marker -850
                ' makes the fill block below run again without adding a row, so Bill keeps
                ' gathering that item's customer cells.
                If mstcode1 <> 3333333333333333333 And mstcode1 = rs.Fields("mastercode1").Value Then
                    mstcode1 = -850
                Else
                    ' A new item code finishes the previous item: its ListViewItem is added and
                    ' the customer cells are blanked. The total cells need no clearing, since they
                    ' are rewritten for every row.
                    If mstcode1 <> 3333333333333333333 Then
                        MastList.Items.Add(Lvi)
                        For cnt = 0 To HeaderX.Length
                            Bill(cnt) = ""
                        Next
                    End If
                End If
                ' This holds on every row, because each branch above leaves mstcode1 at the
                ' sentinel, at -850 or at a different previous code.
                If mstcode1 = 3333333333333333333 Or mstcode1 <> rs.Fields("mastercode1").Value Then
                    If ReportFilters(13) = "Y" Then
                        If mstcode1 <> rs.Fields("mastercode1").Value Then
                            Bill(0) = rs.Fields("Iname").Value
                        Else
                            Bill(0) = ""
                        End If
                        mstcode1 = rs.Fields("mastercode1").Value
                    Else
                        mstcode1 = rs.Fields("mastercode1").Value
                        If Not IsDBNull(rs.Fields("mastercode1").Value) Then
                            Bill(0) = rs.Fields("Iname").Value
                        Else
                            Bill(0) = ""
                        End If
                    End If
                    Bill(1) = rs.Fields("unit").Value
                    If ReportFilters(12) = "Y" Then
                        ' Cells are placed by comparing column headers with the customer name from
                        ' v150, so customers sharing a name fill every matching column. The amount
                        ' goes one column to the right: customer B at index 4 puts its amount at
                        ' 5.
                        For ColCmbCnt As Int32 = 2 To (MastList.Columns.Count - 2)
                            If MastList.Columns(ColCmbCnt).Text = mastMain.MasterCode2Name(rs.Fields("v150").Value) Then
                                ' Main, Alternate and Sub pick v145, v146 or v147; any other
                                ' quantity kind leaves the cell empty.
                                If ReportFilters(11) = "Main" Then
                                    Bill(ColCmbCnt) = Val2String(CDbl(rs.Fields("mqty").Value), 2)
                                    Bill(ColCmbCnt + 1) = Val2String(CDbl(rs.Fields("amount").Value), 2)
                                ElseIf ReportFilters(11) = "Alternate" Then
                                    Bill(ColCmbCnt) = Val2String(CDbl(rs.Fields("aqty").Value), 2)
                                    Bill(ColCmbCnt + 1) = Val2String(CDbl(rs.Fields("amount").Value), 2)
                                ElseIf ReportFilters(11) = "Sub" Then
                                    Bill(ColCmbCnt) = Val2String(CDbl(rs.Fields("sqty").Value), 2)
                                    Bill(ColCmbCnt + 1) = Val2String(CDbl(rs.Fields("amount").Value), 2)
                                End If
                            End If
                        Next
                    Else
                        ' Without amounts, the last column is Total Qty., so the range runs up to
                        ' Count-1.
                        For ColCmbCnt As Int32 = 2 To (MastList.Columns.Count - 1)
                            If MastList.Columns(ColCmbCnt).Text = mastMain.MasterCode2Name(rs.Fields("v150").Value) Then
                                If ReportFilters(11) = "Main" Then
                                    Bill(ColCmbCnt) = Val2String(CDbl(rs.Fields("mqty").Value), 2)
                                ElseIf ReportFilters(11) = "Alternate" Then
                                    Bill(ColCmbCnt) = Val2String(CDbl(rs.Fields("aqty").Value), 2)
                                ElseIf ReportFilters(11) = "Sub" Then
                                    Bill(ColCmbCnt) = Val2String(CDbl(rs.Fields("sqty").Value), 2)
                                End If
                            End If
                        Next
                    End If
                End If

                ' The total is summed for the item within the dates, voucher types and the
                ' customer and MC filters. It uses the chosen quantity.
                Dim strSQLQuery4 As String
                ' Runs once for each main recordset row, so an item with several customers
                ' recomputes the same total each time.
                strSQLQuery4 = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v19) as amount from tran2"
                strSQLQuery4 = strSQLQuery4 & " where trantype=1 and mastercode1=" & rs.Fields("mastercode1").Value & " " & " and dated>=" & FormatDateField(CDate(ReportFilters(8)), 0, False) & " and dated<=" & FormatDateField(CDate(ReportFilters(9)), 0, False) & " "

                If ReportFilters(14) = "Nett Sale" Then
                    strSQLQuery4 = strSQLQuery4 & " and vchtype in(9,3)"
                ElseIf ReportFilters(14) = "Sales And Sales Return" Then
                    strSQLQuery4 = strSQLQuery4 & " and vchtype in(9,3)"
                ElseIf ReportFilters(14) = "Sales Only" Then
                    strSQLQuery4 = strSQLQuery4 & " and vchtype=9"
                ElseIf ReportFilters(14) = "Sales Return Only" Then
                    strSQLQuery4 = strSQLQuery4 & " and vchtype=3"
                End If
                If ReportFilters(3) = "GROUP" Then
                    strSQLQuery4 = strSQLQuery4 & " and  v150 in (select code from master1 where Parentgrp in (" & AccountGroupGetAllChildCSV(CStr(ReportFilters(4)), False) & "-1))"
                ElseIf ReportFilters(3) = "ONE" Then
                    strSQLQuery4 = strSQLQuery4 & " and v150 = " & mastMain.MasterName2Code(ReportFilters(5), 2, 0)
                ElseIf ReportFilters(3) = "SELECTED" Then
                    strSQLQuery4 = strSQLQuery4 & " and v150 in ( " & AppGlobals.TempSelectedAccount & ") "
                ElseIf ReportFilters(3) = "CATEGORY" Then
                    strSQLQuery4 = strSQLQuery4 & " and v150 in (select mastercode from mastercategory where catecode=" & mastMain.MasterName2Code(ReportFilters(5), 101, 0) & ") "
                End If
                If ReportFilters(6) = "Y" Then
                    strSQLQuery4 = strSQLQuery4 & " and mastercode2 in (" & mastMain.MasterName2Code(ReportFilters(7), 11, 0) & ")"
                End If

                If ReportFilters(13) = "Y" Then
                    strSQLQuery = strSQLQuery & " union all "
                    strSQLQuery = strSQLQuery & "select 0 as mqty,0,0,0 as amount from masteropnitem where mastercode1=" & rs.Fields("mastercode1").Value & ""
                End If

                Dim rs4 As New ADODB.Recordset
                rs4 = rsCompany.RunSqlQueryReturn(strSQLQuery4, 1)
                Dim inqty, amount As Double
                ' An aggregate without group by gives one row. Its sums are null when no tran2 row
                ' matches, and then both totals become 0. Any quantity kind other than Alternate
                ' or Sub falls back to the main quantity here.
                Do While rs4.EOF = False
                    If Not IsDBNull(rs4.Fields("mqty").Value) And Not IsDBNull(rs4.Fields("amount").Value) Then
                        If ReportFilters(11) = "Alternate" Then
                            inqty = rs4.Fields("aqty").Value
                        ElseIf ReportFilters(11) = "Sub" Then
                            inqty = rs4.Fields("sqty").Value
                        Else
                            inqty = rs4.Fields("mqty").Value
                        End If
                        amount = rs4.Fields("amount").Value
                    Else
                        inqty = 0
                        amount = 0
                    End If
                    rs4.MoveNext()
                Loop
                ' Totals sit after the customer columns: Count-2 for quantity and Count-1 for
                ' amount with amounts on, Count-1 for quantity without.
                If ReportFilters(12) = "Y" Then
                    i = MastList.Columns.Count - 2
                Else
                    i = MastList.Columns.Count - 1
                End If
                Bill(i) = Val2String(inqty, 2)
                If ReportFilters(12) = "Y" Then
                    Bill(i + 1) = Val2String(amount, 2)
                End If
                If mstcode1 <> rs.Fields("mastercode1").Value Then
                    MastList.Items.Add(Lvi)
                    For cnt = 0 To HeaderX.Length
                        Bill(cnt) = ""
                    Next
                End If
                ' ListViewItem copies Bill's strings into its subitems, so later changes to Bill
                ' leave it untouched. It is replaced on each row and added only when the next item
                ' starts.
                Lvi = New ListViewItem(Bill)
                rs.MoveNext()
            Loop
            ' The last item is never followed by a new code, so its row is added here after the
            ' loop.
            Lvi = New ListViewItem(Bill)
            MastList.Items.Add(Lvi)
            For cnt = 0 To HeaderX.Length
                Bill(cnt) = ""
            Next
        End If

' Every path ends here, including the refresh skip and an abort, so the progress bar is hidden and
' both flags are left True.
ReportDone:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
