' Builds two ListView reports for one report screen: a columnar purchase analysis with one row per
' item and one column, or quantity and amount pair, per account in a chosen account category, and
' a list of web users for a configured ID. Both methods share a guard: when RefreshReport is
' checked and ReportReload is already True, they only reset the shared flags and hide the progress
' bar. Otherwise they rebuild the columns, run ADODB queries through AppGlobals.QueryExecutor and
' fill rows, checking AppGlobals.reportAbort on every record. Each method ends by setting
' AppGlobals.tmpentercnt and reportAbort to True, hiding the progress bar and pumping messages. A
' caller must therefore clear reportAbort before the next run, or the row loop exits at once.
Partial Public Class MixReport

    Public Sub loadPurchaseItemWiseColumnarforCATEGORY(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim g As Integer
        Dim tmp_Progress As Long
        ' Early-exit branch: a report already loaded with RefreshReport checked is left as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload here makes a later call with RefreshReport checked take the
            ' early-exit branch above.
            ReportReload = True
            LableHading.Text = "Item Wise Purchase Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            FillReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            'Fill Columns Accounts Headng2
            Dim sql1 As String
            ' The account columns are the accounts (mastertype 2) in the category named by filter
            ' 5. Filter 5 is read as a category name here whatever account scope filter 3 selects.
            sql1 = "select code,name from master1 as m where m.code in(select mastercode from mastercategory where catecode=" & MasterService.MasterName2Code(CStr(ReportFilters.Item(5)), 101, 0) & ") and mastertype=2"
            Dim Rs1 As New ADODB.Recordset
            Rs1 = ExecuteQuery.RunSqlQueryReturn(sql1, 1)
            Dim acnt As Integer = 0
            Dim mcnt As Integer = 0
            Dim accnts() As String
            Dim mastercode() As String
            If CStr(ReportFilters.Item(12)) = "Y" Then
                ' ReDim sets the upper bound, so the array gets one spare slot. For example, 3
                ' accounts with amounts gives 7 slots, of which 6 are filled and the last stays
                ' empty.
                ReDim accnts(Rs1.RecordCount * 2)
            Else
                ReDim accnts(Rs1.RecordCount)
            End If

            ReDim mastercode(Rs1.RecordCount)
            If Rs1.RecordCount > 0 Then
                For a = 0 To Rs1.RecordCount - 1
                    If CStr(ReportFilters.Item(12)) = "Y" Then
                        ' With amounts on (filter 12 = "Y"), each account name is followed by an
                        ' "Amount" header, giving A, Amount, B, Amount and so on.
                        accnts(acnt) = Rs1.Fields("name").Value
                        accnts(acnt + 1) = "Amount"
                        acnt = acnt + 2
                    Else
                        accnts(acnt) = Rs1.Fields("name").Value
                        acnt = acnt + 1
                    End If
                    Rs1.MoveNext()
                Next
            End If

            FillReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            ' Stopping at Length-2 skips the spare slot, so only the filled headers become
            ' columns. For 3 accounts with amounts, indices 0 to 5 become columns 2 to 7, Total
            ' Qty is column 8 and Total Amount is column 9.
            For i As Integer = 0 To accnts.Length - 2
                MastList.Columns.Add(accnts(i), 100, HorizontalAlignment.Right)
            Next
            MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
            If CStr(ReportFilters.Item(12)) = "Y" Then
                MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            'Report Headings Fill
            If CStr(ReportFilters.Item(0)) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf CStr(ReportFilters.Item(0)) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & CStr(ReportFilters.Item(1))
            ElseIf CStr(ReportFilters.Item(0)) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & CStr(ReportFilters.Item(2))
            ElseIf CStr(ReportFilters.Item(0)) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            ElseIf CStr(ReportFilters.Item(0)) = "CATEGORY" Then
                Lbl_Header2.Text = "Item Category : " & CStr(ReportFilters.Item(2))
            End If
            'Report Heading2
            If CStr(ReportFilters.Item(6)) = "Y" Then
                ' Filter 6 = "Y" means one MC, named in filter 7, is selected; the same pair
                ' restricts mastercode2 in the query below.
                Lbl_Header4.Text = "MC : " & CStr(ReportFilters.Item(7))
            Else
                Lbl_Header4.Text = "All MCs"
            End If

            'Report Heading3
            If AppGlobals.Comp_CompanyDateType = CompListCode_DateType Then
                ' The date range in filters 8 and 9 is shown with the system format when the
                ' company date type matches CompListCode_DateType, and as dd-MM-yyyy otherwise.
                Lbl_Header5.Text = "Date From : " & SystemDateFormat(CDate(ReportFilters.Item(8))) & " To : " & SystemDateFormat(CDate(ReportFilters.Item(9)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(8)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(9)), "dd-MM-yyyy")
            End If

            ' The row buffer is reused for every list row, and its size covers Item, Unit, every
            ' account header and both totals. For example, 3 accounts with amounts gives 18 slots
            ' for 10 columns.
            Dim MainArr(accnts.Length + 10) As String
            Dim CrECnt As Integer = 0

            '*****************Filling Items
            Dim TmpItem As New ListViewItem
            Dim sql As String
            ' Sums are grouped per item and account: mqty, aqty and sqty are the v145, v146 and
            ' v147 quantities that filter 11 chooses between, and amount is v151. Only trantype 1
            ' rows count, and vouchers whose tran1 header has adjrectype 25 or 8 with vchtype 2 or
            ' 9 are left out.
            sql = "select mastercode1,(select name from master1 as m where m.code=tran2.mastercode1) as Iname,max(mastercode2) as mc, sum(v145) as mqty,"
            ' The unit name is looked up in master1 through the v4 codes on the item's tran2 rows.
            sql = sql & "(select name from master1 as ms where ms.code in (select v4 from tran2 as t where t.mastercode1=tran2.mastercode1)) as unit,"
            sql = sql & "sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount,v150 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9))"
            'Filtering CriteriaItems
            If CStr(ReportFilters.Item(0)) = "ALL" Then
                sql = sql & ""
            ElseIf CStr(ReportFilters.Item(0)) = "GROUP" Then
                ' The item scope in filter 0 adds one restriction on mastercode1: a parent group
                ' from filter 1, a single item or item category from filter 2, or the codes in
                ' AppGlobals.TempSelectedItem.
                sql = sql & " and  Mastercode1 in (select code from master1 where parentgrp in (" & AcGroup_StringForInNotInCriteria(CStr(ReportFilters.Item(1))) & "-1))"
            ElseIf CStr(ReportFilters.Item(0)) = "ONE" Then
                sql = sql & " and Mastercode1 = " & MasterService.MasterName2Code(CStr(ReportFilters.Item(2)), 6, 0) & ""
            ElseIf CStr(ReportFilters.Item(0)) = "SELECTED" Then
                sql = sql & " and Mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
            ElseIf CStr(ReportFilters.Item(0)) = "CATEGORY" Then
                sql = sql & " and Mastercode1 in ( select mastercode from mastercategory where catecode=" & MasterService.MasterName2Code(CStr(ReportFilters.Item(2)), 121, 0) & ") "
            End If
            'Filtering CriteriaAccounts
            If CStr(ReportFilters.Item(3)) = "ALL" Then
                sql = sql & ""
            ElseIf CStr(ReportFilters.Item(3)) = "GROUP" Then
                ' The account scope in filter 3 restricts v150 in the same way, using filter 4 for
                ' the group and filter 5 for the name or category.
                sql = sql & " and  v150 in (select code from master1 where Parentgrp in (" & AcGroup_String1ForInNotInCriteria(CStr(ReportFilters.Item(4)), False) & "-1))"
            ElseIf CStr(ReportFilters.Item(3)) = "ONE" Then
                sql = sql & " and v150 = " & MasterService.MasterName2Code(CStr(ReportFilters.Item(5)), 2, 0) & ""
            ElseIf CStr(ReportFilters.Item(3)) = "SELECTED" Then
                sql = sql & " and v150 in ( " & AppGlobals.TempSelectedAccount & ") "
            ElseIf CStr(ReportFilters.Item(3)) = "CATEGORY" Then
                sql = sql & " and v150 in ( select mastercode from mastercategory where catecode=" & MasterService.MasterName2Code(CStr(ReportFilters.Item(5)), 101, 0) & ") "
            End If
            'Vchtype Cri
            If CStr(ReportFilters.Item(14)) = "Nett Purchase" Then
                ' "Nett Purchase" and "Purchase And Purchase Return" add the same vchtype 2 or 10
                ' condition. Any filter 14 value not listed here adds no voucher-type condition.
                sql = sql & " and vchtype in(2,10)"
            ElseIf CStr(ReportFilters.Item(14)) = "Purchase And Purchase Return" Then
                sql = sql & " and vchtype in(2,10)"
            ElseIf CStr(ReportFilters.Item(14)) = "Purchase Only" Then
                sql = sql & " and vchtype=2"
            ElseIf CStr(ReportFilters.Item(14)) = "Purchase Return Only" Then
                sql = sql & " and vchtype=10"
            End If
            'Master1 filter
            If CStr(ReportFilters.Item(6)) = "Y" Then
                sql = sql & " and mastercode2 in (" & MasterService.MasterName2Code(CStr(ReportFilters.Item(7)), 11, 0) & ")"
            End If

            'Output
            sql = sql & "  group by mastercode1,v150"

            ' With filter 13 = "Y", opening rows from masteropnitem for the MC named in filter 7
            ' are appended with zero quantities and amount, so such items still get a row. The
            ' final ORDER BY sorts the whole union by mastercode1, keeping each item's rows
            ' adjacent, and the row-building loop depends on that order.
            If CStr(ReportFilters.Item(13)) = "Y" Then

                sql = sql & " union all"
                sql = sql & " select mastercode1,(select name from master1 as m where m.code=masteropnitem.mastercode1) as Iname,mastercode2,0,(select name from master1 as ms where ms.code in (select v8 from master1 as t where t.code=masteropnitem.mastercode1)) as unit,0,0,0,0 from masteropnitem where mastercode2 in (" & MasterService.MasterName2Code(CStr(ReportFilters.Item(7)), 11, 0) & ") order by mastercode1"

            Else
                sql = sql & " order by mastercode1"
            End If

            ' This value means no item has been read yet; it fits in a Long.
            Dim Tmpmaster1code As Long = 3333333333333333333
            Dim rsRegDet As New ADODB.Recordset
            rsRegDet = ExecuteQuery.RunSqlQueryReturn(sql, 1)
            tmp_Progress = 1
            If rsRegDet.RecordCount > 0 Then
                Do While Not rsRegDet.EOF
                    If AppGlobals.reportAbort = True Then
                        Exit Do
                    End If
                    ' The progress bar shows the share of rows processed; for example, the 3rd of
                    ' 12 rows sets it to 25.
                    PrgressBar.Value = (tmp_Progress / rsRegDet.RecordCount) * 100
                    tmp_Progress = tmp_Progress + 1
                    ' Another row for the same item: the code is set to -850 so the block below
                    ' still runs. That row's account cells are added into the same MainArr without
                    ' starting a new list row.
                    If Tmpmaster1code <> 3333333333333333333 And Tmpmaster1code = rsRegDet.Fields("mastercode1").Value Then
                        Tmpmaster1code = -850
                    Else
                        ' A new item starts here. The previous item's row, captured in TmpItem at
                        ' the end of the last pass, is added to the list, and the item name, unit
                        ' and account cells are blanked for the new item.
                        If Tmpmaster1code <> 3333333333333333333 Then
                            MastList.Items.Add(TmpItem)
                            For mcnt = 0 To accnts.Length Step 1
                                MainArr(mcnt) = ""
                            Next
                        End If
                    End If

                    ' On entry, Tmpmaster1code is updated to the current item code, and the
                    ' following rows of this item are compared against it.
                    If Tmpmaster1code = 3333333333333333333 Or Tmpmaster1code <> rsRegDet.Fields("mastercode1").Value Then
                        If CStr(ReportFilters.Item(13)) = "Y" Then
                            If Tmpmaster1code <> rsRegDet.Fields("mastercode1").Value Then
                                MainArr(0) = rsRegDet.Fields("Iname").Value
                            Else
                                MainArr(0) = ""
                            End If
                            Tmpmaster1code = rsRegDet.Fields("mastercode1").Value
                        Else
                            Tmpmaster1code = rsRegDet.Fields("mastercode1").Value
                            If Not IsDBNull(rsRegDet.Fields("mastercode1").Value) Then
                                MainArr(0) = rsRegDet.Fields("Iname").Value
                            Else
                                MainArr(0) = ""
                            End If
                        End If

                        ' Appending "" turns a DBNull unit into empty text.
                        MainArr(1) = rsRegDet.Fields("unit").Value & ""
                        If CStr(ReportFilters.Item(12)) = "Y" Then
                            ' Cells are matched by comparing each column header with the name of
                            ' the row's account (v150); the quantity goes under the name and the
                            ' amount into the "Amount" column after it. For 2 accounts: 0 Item, 1
                            ' Unit, 2 A, 3 Amount, 4 B, 5 Amount, 6 Total Qty, 7 Total Amount, so
                            ' Count is 8 and g runs from 2 to 6.
                            For g = 2 To MastList.Columns.Count - 2
                                If MastList.Columns.Item(g).Text = MasterService.MasterCode2Name(rsRegDet.Fields("v150").Value) Then
                                    If CStr(ReportFilters.Item(11)) = "Main" Then
                                        MainArr(g) = FormatAmtPreDec(rsRegDet.Fields("mqty").Value, 2)
                                        MainArr(g + 1) = FormatAmtPreDec(rsRegDet.Fields("amount").Value, 2)
                                    ElseIf CStr(ReportFilters.Item(11)) = "Alternate" Then
                                        MainArr(g) = FormatAmtPreDec(rsRegDet.Fields("aqty").Value, 2)
                                        MainArr(g + 1) = FormatAmtPreDec(rsRegDet.Fields("amount").Value, 2)
                                    ElseIf CStr(ReportFilters.Item(11)) = "Sub" Then
                                        MainArr(g) = FormatAmtPreDec(rsRegDet.Fields("sqty").Value, 2)
                                        MainArr(g + 1) = FormatAmtPreDec(rsRegDet.Fields("amount").Value, 2)
                                    End If
                                End If
                            Next
                        Else
                            ' Without amounts the last column is Total Qty. For 2 accounts, Count
                            ' is 5 and g runs from 2 to 4. A filter 11 value other than Main,
                            ' Alternate or Sub leaves the cell empty.
                            For g = 2 To MastList.Columns.Count - 1
                                If MastList.Columns.Item(g).Text = MasterService.MasterCode2Name(rsRegDet.Fields("v150").Value) Then
                                    If CStr(ReportFilters.Item(11)) = "Main" Then
                                        MainArr(g) = FormatAmtPreDec(rsRegDet.Fields("mqty").Value, 2)
                                    ElseIf CStr(ReportFilters.Item(11)) = "Alternate" Then
                                        MainArr(g) = FormatAmtPreDec(rsRegDet.Fields("aqty").Value, 2)
                                    ElseIf CStr(ReportFilters.Item(11)) = "Sub" Then
                                        MainArr(g) = FormatAmtPreDec(rsRegDet.Fields("sqty").Value, 2)
                                    End If
                                End If
                            Next
                        End If
                    End If

                    Dim sql2 As String
                    ' Item totals cover every tran2 row of this item that passes the trantype and
                    ' voucher exclusion. The account, voucher-type and MC conditions of the main
                    ' query do not apply, so Total Qty can differ from the sum of the account
                    ' cells.
                    sql2 = "select sum(v145) as mqty,sum(v146) as aqty,sum(v147) as sqty, sum(v151) as amount from tran2"
                    sql2 = sql2 & " where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and mastercode1=" & rsRegDet.Fields("mastercode1").Value & ""

                    If CStr(ReportFilters.Item(13)) = "Y" Then
                        sql = sql & " union all "
                        sql = sql & "select 0 as mqty,0,0,0 as amount from masteropnitem where mastercode1=" & rsRegDet.Fields("mastercode1").Value & ""
                    End If
                    Dim TRs As New ADODB.Recordset
                    TRs = ExecuteQuery.RunSqlQueryReturn(sql2, 1)
                    Dim tempcrecr As Double, tempdrdr As Double
                    Do Until TRs.EOF
                        ' Sums without GROUP BY return one row; when the item has no matching rows
                        ' they are DBNull and the totals fall back to 0.
                        If Not IsDBNull(TRs.Fields("mqty").Value) And Not IsDBNull(TRs.Fields("amount").Value) Then
                            ' Here any filter 11 value other than Alternate or Sub uses the main
                            ' quantity.
                            If CStr(ReportFilters.Item(11)) = "Alternate" Then
                                tempcrecr = TRs.Fields("aqty").Value
                            ElseIf CStr(ReportFilters.Item(11)) = "Sub" Then
                                tempcrecr = TRs.Fields("sqty").Value
                            Else
                                tempcrecr = TRs.Fields("mqty").Value
                            End If
                            tempdrdr = TRs.Fields("amount").Value
                        Else
                            tempcrecr = 0
                            tempdrdr = 0
                        End If
                        TRs.MoveNext()
                    Loop
                    TRs.Close()
                    If CStr(ReportFilters.Item(12)) = "Y" Then
                        ' CrECnt is the Total Qty column: the one before Total Amount when amounts
                        ' are shown, otherwise the last column.
                        CrECnt = MastList.Columns.Count - 2
                    Else
                        CrECnt = MastList.Columns.Count - 1
                    End If
                    MainArr(CrECnt) = FormatAmtPreDec(tempcrecr, 2)
                    If CStr(ReportFilters.Item(12)) = "Y" Then
                        MainArr(CrECnt + 1) = FormatAmtPreDec(tempdrdr, 2)
                    End If
                    If Tmpmaster1code <> rsRegDet.Fields("mastercode1").Value Then
                        MastList.Items.Add(TmpItem)
                        For mcnt = 0 To accnts.Length Step 1
                            MainArr(mcnt) = ""
                        Next
                    End If
                    ' TmpItem is rebuilt from MainArr on every row, so it holds the item's cells
                    ' so far. The version built after the item's last row is the one added when
                    ' the next item begins.
                    TmpItem = New ListViewItem(MainArr)
                    rsRegDet.MoveNext()
                Loop
                ' The last item has no following row to trigger its addition, so it is added here
                ' unless the run was aborted.
                If AppGlobals.reportAbort = False Then
                    TmpItem = New ListViewItem(MainArr)
                    MastList.Items.Add(TmpItem)
                    For mcnt = 0 To accnts.Length Step 1
                        MainArr(mcnt) = ""
                    Next
                End If
            End If
        End If

        ' Both branches end here, leaving reportAbort True.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists web users for the ID held in Configuration2, leaving out the Super Admin role. Each
    ''' row's Tag keeps the user's ID, LoginId and Rectype.
    ''' </summary>
    Public Sub loadUserList1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim tmp_Progress As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "User List"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            MastList.Columns.Add("DCID", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("UserName", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("LoginId", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("MobileNo", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("EmailId", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("UserRole", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("UserStatus", 180, HorizontalAlignment.Left)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim rs As New ADODB.Recordset
            ' The ID comes from column T4 of the first Configuration2 row with MasterCode 101 and
            ' MasterType 101. If there is no such row, tmpDCID keeps its initial value.
            rs = ExecuteQuery.RunSqlQueryReturn("Select * From Configuration2 Where MasterCode=101 and MasterType=101 ", 1)
            Dim tmpDCID As String = ""
            If rs.RecordCount > 0 Then
                tmpDCID = rs.Fields("T4").Value.ToString
            End If
            Dim MainArr(11) As String
            Dim sql As String
            ' Doubling single quotes keeps the ID inside the SQL string literal.
            sql = "select * from WebUserDetais where ID='" & Replace(tmpDCID, "'", "''") & "' and UserRole <> 'Super Admin'"

            Dim RetrieveDcId As New ADODB.Recordset
            ' This query runs through RunTmpSqlQueryReturn, not the RunSqlQueryReturn used for the
            ' configuration lookup.
            RetrieveDcId = ExecuteQuery.RunTmpSqlQueryReturn(sql, 1)

            tmp_Progress = 1

            Dim TempUserListItem As ListViewItem
            Do While Not RetrieveDcId.EOF
                If AppGlobals.reportAbort = True Then Exit Do

                'Progres of Execution
                PrgressBar.Value = (tmp_Progress / RetrieveDcId.RecordCount) * 100
                tmp_Progress = tmp_Progress + 1

                ' Only slots 0 to 6 receive values below, so the buffer is blanked first and no
                ' text from the previous user carries over.
                For k = 0 To 10
                    MainArr(k) = ""
                Next
                MainArr(0) = RetrieveDcId.Fields("DCID").Value
                MainArr(1) = RetrieveDcId.Fields("UserName").Value
                MainArr(2) = RetrieveDcId.Fields("LoginId").Value
                ' ToString turns a DBNull mobile number or email into empty text. The other fields
                ' are assigned directly.
                MainArr(3) = RetrieveDcId.Fields("MobileNo").Value.ToString
                MainArr(4) = RetrieveDcId.Fields("EmailId").Value.ToString
                MainArr(5) = RetrieveDcId.Fields("UserRole").Value
                MainArr(6) = RetrieveDcId.Fields("UserStatus").Value

                TempUserListItem = New ListViewItem(MainArr)
                ' The Tag stores "ID;LoginId;Rectype;" with a trailing separator, keeping keys for
                ' the row that are not all shown in the columns.
                TempUserListItem.Tag = RetrieveDcId.Fields("ID").Value & ";" & RetrieveDcId.Fields("LoginId").Value & ";" & RetrieveDcId.Fields("Rectype").Value & ";"
                MastList.Items.Add(TempUserListItem)
                RetrieveDcId.MoveNext()
            Loop
        End If

        ' Both branches end by setting tmpentercnt and reportAbort to True and hiding the progress
        ' bar.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
