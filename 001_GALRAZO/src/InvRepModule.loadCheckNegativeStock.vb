' Builds the "Check Negative Stock" inventory report. It reads filter values from ReportFilters by
' position, then sets the header labels and list columns. It runs one SQL query over
' TB_StockLedger for ledger rows whose balance in the chosen unit is below zero, and loads the
' results into the ListView. While loading, it adds each shown balance into Throw_Total_Footer at
' the same index as its column. The fields reportAbort and tmpentercnt are not declared in this
' method: reportAbort is checked on every row and stops loading, and both are set True when the
' method finishes.
Imports ADODB
Imports DecimalRoundoff
Partial Public Class InvRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 2 to 4 are the item
    ''' mode, group and name or category, 5 to 7 are the MC mode, group and name, 8 is the column
    ''' used for item names, and 9 is the unit mode ("All", "Main", "Alternate" or "Sub").
    ''' </summary>
    Public Sub loadCheckNegativeStock(ByRef LableHading As System.Windows.Forms.Label, _
                            ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                            ByRef MastList As System.Windows.Forms.ListView, _
                            ByRef ReportFilters As ArrayList, _
                            ByRef Throw_Total_Footer() As String, _
                            ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                            ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                            ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                            ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                            ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                            ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                            ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                            ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                            ByRef SelectedMaster() As String, _
                            ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comp_CompanyDateType is compared with this constant to pick the header date format:
        ' DateFromate when they match, plain dd-MM-yyyy otherwise.
        Const gc As String = CompanyDateTypeAD
        Dim f As MasterService = AppGlobals.MasterData
        Dim Counter As Long

        Dim WithMain As Boolean
        Dim WithAlt As Boolean
        Dim WithSub As Boolean
        Dim rsCheckNegativeStock As ADODB.Recordset
        Dim ItmName As String
        Dim arr() As String
        Dim itm As ListViewItem
        Dim ClDate As String

        Dim Srno As Double
        ' On the first call ReportReload is False, so the report loads and then sets it True. A
        ' later call with RefreshReport checked skips the query and goes straight to the cleanup
        ' at Code.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo Code
        End If

        WithMain = False
        WithAlt = False
        WithSub = False
        ' In "All" mode the main unit is always shown, and the alternate and sub units are shown
        ' only when the inventory settings enable them. The other modes show exactly one unit, and
        ' an unknown value shows none.
        If ReportFilters.Item(9) = "All" Then
            WithMain = True
            If AppGlobals.InventorySettings.AltUnit = True Then
                WithAlt = True
            End If
            If AppGlobals.InventorySettings.SubUnit = True Then
                WithSub = True
            End If
        ElseIf ReportFilters.Item(9) = "Main" Then
            WithMain = True
        ElseIf ReportFilters.Item(9) = "Alternate" Then
            WithAlt = True
        ElseIf ReportFilters.Item(9) = "Sub" Then
            WithSub = True
        End If

        ReportReload = True
        LableHading.Text = "Check Negative Stock"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Clears the header and footer labels and the footer totals before new values are written,
        ' so totals from an earlier run are not added to.
        Call Backend_Call_Footer_Header_Labels_Cursor_Clear(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If Comp_CompanyDateType = gc Then
            Lbl_Header2.Text = "From : " & CType(DateFromate(CDate(ReportFilters.Item(0))), String) & " To : " & CType(DateFromate(CDate(ReportFilters.Item(1))), String)
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If
        'For M Comman
        If ReportFilters.Item(5) = "ONE" Then
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(7)
        ElseIf ReportFilters.Item(5) = "GROUP" Then
            Lbl_Header5.Text = "MC Group : " & ReportFilters.Item(6)
        ElseIf ReportFilters.Item(5) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        ElseIf ReportFilters.Item(5) = "SELECTED" Then
            Lbl_Header5.Text = "MC Selected : " & "Selected"
        End If

        'For Item Comman
        If ReportFilters.Item(2) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(4)
        ElseIf ReportFilters.Item(2) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters.Item(3)
        ElseIf ReportFilters.Item(2) = "ALL" Then
            Lbl_Header4.Text = "All Items"
        ElseIf ReportFilters.Item(2) = "SELECTED" Then
            Lbl_Header4.Text = "Item Selected : " & "Selected"
        ElseIf ReportFilters.Item(2) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters.Item(4)
        End If

        Lbl_Header3.Text = "UNIT : " & ReportFilters.Item(9)


        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 200, HorizontalAlignment.Left)

        ' The column order must match the order in which arr is filled below: name, date, then one
        ' stock and unit pair for each enabled unit.
        If ReportFilters.Item(9) = "All" Then
            MastList.Columns.Add("Main Stock", 170, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 110, HorizontalAlignment.Left)
            If WithAlt = True Then
                MastList.Columns.Add("Alt Stock", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 110, HorizontalAlignment.Left)
            End If
            If WithSub = True Then
                MastList.Columns.Add("Sub Stock", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 110, HorizontalAlignment.Left)
            End If
        Else
            MastList.Columns.Add("Stock", 170, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 110, HorizontalAlignment.Left)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.BeginUpdate()
        ' Runs after every column has been added and before any row is loaded, so it sees the
        ' final column set for this report.
        Call ListView_ColumnPositionHide_Before_Grid_Load("CheckNegativeStock", MastList)

        ' Gives indexes 0 to 15. A row uses at most 8 of them (name, date and three stock/unit
        ' pairs), which is why only 0 to 7 are reset per row.
        ReDim arr(15)
        rsCheckNegativeStock = New ADODB.Recordset
        Dim rsComp As New ADODB.Recordset
        Dim tmpStr As String

        tmpStr = "select itemname,MasterCode1,ParentCode,MasterCode2,mcparentcode,Date,BalQty,BalQtyAlt,BalQtySub,mainunit,altunit,subunit from ("
        tmpStr = tmpStr & "select "
        ' The item display column comes from ReportFilters(8) and is bracket-quoted by
        ' QuoteColumnName, not concatenated raw.
        tmpStr = tmpStr & "(select " & QuoteColumnName(CType(ReportFilters.Item(8), String)) & " from Master1 where Code = t.mastercode1) as itemname,t.MasterCode1,t.ParentCode,t.MasterCode2"

        tmpStr = tmpStr & ",(select ParentGrp from master1 where Code = MasterCode2) as mcparentcode,T.date"

        tmpStr = tmpStr & ", balqty,BalQtyAlt,BalQtySub"

        ' Unit names are found in two steps: the item's v1, v4 and v8 codes give the main,
        ' alternate and sub unit masters, whose names are then read.
        tmpStr = tmpStr & ",(select name from master1 where code = (select v1 from Master1 as m where m.Code = t.MasterCode1)) as mainunit "
        tmpStr = tmpStr & ", (select name from master1 where code = (select v4 from Master1 as m where m.Code = t.MasterCode1)) as altunit "
        tmpStr = tmpStr & ", (select name from master1 where code = (select v8 from Master1 as m where m.Code = t.MasterCode1)) as subunit "

        tmpStr = tmpStr & " from TB_StockLedger as t where  date between " & funEncloseDate(CDate(ReportFilters.Item(0)), 0, False) & "and" & funEncloseDate(CDate(ReportFilters.Item(1)), 0, False) & "  "

        ' In "All" mode only the main balance is tested. A row is listed whenever BalQty is
        ' negative, even if its alternate or sub balance is not, and vice versa.
        If ReportFilters.Item(9) = "All" Or ReportFilters.Item(9) = "Main" Then
            tmpStr = tmpStr & " and BalQty < 0 "
        ElseIf ReportFilters.Item(9) = "Alternate" Then
            tmpStr = tmpStr & " and BalQtyAlt < 0 "
        ElseIf ReportFilters.Item(9) = "Sub" Then
            tmpStr = tmpStr & " and BalQtySub < 0 "
        End If

        'Item Filter Part
        If ReportFilters.Item(2) = "ALL" Then
            'Do nothing
        ElseIf ReportFilters.Item(2) = "GROUP" Then
            tmpStr = tmpStr & " and parentcode in (" & funPrepareSubGroup(ReportFilters.Item(3)) & "-1)"
        ElseIf ReportFilters.Item(2) = "ONE" Then
            tmpStr = tmpStr & " and mastercode1 =" & f.MasterName2Code(ReportFilters.Item(4), 6, 0)
        ElseIf ReportFilters.Item(2) = "SELECTED" Then
            tmpStr = tmpStr & " and mastercode1 in (" & TempSelectedItem & " )"
        ElseIf ReportFilters.Item(2) = "CATEGORY" Then
            tmpStr = tmpStr & " and mastercode1 in (select mastercode from mastercategory where catecode = " & f.MasterName2Code(ReportFilters.Item(4), 121, 0) & ")"
        End If

        'MC Filter Part
        If ReportFilters.Item(5) = "ALL" Then
            ' "ALL" does not mean every MC here: it keeps only ledger rows whose MasterCode2 is 0.
            tmpStr = tmpStr & " and MasterCode2 = 0"
        ElseIf ReportFilters.Item(5) = "ONE" Then
            tmpStr = tmpStr & " and MasterCode2 =" & f.MasterName2Code(ReportFilters.Item(7), 11, 0)
        ElseIf ReportFilters.Item(5) = "SELECTED" Then
            tmpStr = tmpStr & " and MasterCode2 in (" & TempSelectedMC & " )"
        End If
        tmpStr = tmpStr & " ) as n "

        ' The MC group filter is applied to the outer query because mcparentcode is an alias
        ' computed in the inner select, and a WHERE clause cannot use an alias from the same
        ' select level.
        If ReportFilters.Item(5) = "GROUP" Then
            tmpStr = tmpStr & " where mcparentcode in (" & funPrepareMCSubGroup(ReportFilters.Item(6)) & "-1)"
        End If

        ' Rows are sorted by the displayed item name and not by code, with dates in order within
        ' each item.
        tmpStr = tmpStr & "  order by itemname,Date"

        rsCheckNegativeStock = QueryExecutor.RunSqlQueryReturn(tmpStr, 1)
        Counter = 1
        If rsCheckNegativeStock.RecordCount > 0 Then
            Do While rsCheckNegativeStock.EOF = False
                If reportAbort = True Then Exit Do
                ' Counter starts at 1 and is incremented after use. For 50 records the bar shows
                ' 2% on the first row and 100% on the last.
                PrgressBar.Value = CType(((Counter / rsCheckNegativeStock.RecordCount) * 100), Integer)
                Counter = Counter + 1
                arr(0) = ""
                arr(1) = ""
                arr(2) = ""
                arr(3) = ""
                arr(4) = ""
                arr(5) = ""
                arr(6) = ""
                arr(7) = ""

                ' Srno is the index into both arr and Throw_Total_Footer, so each footer total
                ' lines up with its column. For example, in "All" mode with alternate off and sub
                ' on, the main stock goes to index 2, its unit to 3, the sub stock to 4 and its
                ' unit to 5.
                Srno = 0

                arr(CType(Srno, Integer)) = CType(rsCheckNegativeStock.Fields("itemname").Value, String)
                Srno = Srno + 1
                arr(CType(Srno, Integer)) = Format(CDate(rsCheckNegativeStock.Fields("date").Value), "dd-MM-yyyy")
                Srno = Srno + 1

                If WithMain = True Then
                    arr(CType(Srno, Integer)) = NumberFormating(CType(rsCheckNegativeStock.Fields("balqty").Value, String), AppGlobals.InventorySettings.QtyDecimal)
                    ' An empty footer slot is set to 0 first, so that CDbl on the next line does
                    ' not fail on an empty string.
                    If Len(Trim((Throw_Total_Footer(Srno)))) = 0 Then Throw_Total_Footer(Srno) = 0
                    ' The cell is formatted with QtyDecimal places, but the running total is
                    ' rounded to 2 places each time a value is added.
                    Throw_Total_Footer(Srno) = fmtNumber(CDbl(Throw_Total_Footer(Srno)) + CDbl(rsCheckNegativeStock.Fields("balqty").Value), 2)
                    Srno = Srno + 1
                    arr(CType(Srno, Integer)) = CType(rsCheckNegativeStock.Fields("mainunit").Value, String)
                    Srno = Srno + 1
                End If

                If WithAlt = True Then
                    arr(CType(Srno, Integer)) = NumberFormating(CType(rsCheckNegativeStock.Fields("balqtyalt").Value, String), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim((Throw_Total_Footer(Srno)))) = 0 Then Throw_Total_Footer(Srno) = 0
                    Throw_Total_Footer(Srno) = fmtNumber(CDbl(Throw_Total_Footer(Srno)) + CDbl(rsCheckNegativeStock.Fields("balqtyalt").Value), 2)
                    Srno = Srno + 1
                    arr(CType(Srno, Integer)) = CType(rsCheckNegativeStock.Fields("altunit").Value, String)
                    Srno = Srno + 1
                End If


                If WithSub = True Then
                    arr(CType(Srno, Integer)) = NumberFormating(CType(rsCheckNegativeStock.Fields("balqtysub").Value, String), AppGlobals.InventorySettings.QtyDecimal)
                    If Len(Trim((Throw_Total_Footer(Srno)))) = 0 Then Throw_Total_Footer(Srno) = 0
                    Throw_Total_Footer(Srno) = fmtNumber(CDbl(Throw_Total_Footer(Srno)) + CDbl(rsCheckNegativeStock.Fields("balqtysub").Value), 2)
                    Srno = Srno + 1
                    arr(CType(Srno, Integer)) = CType(rsCheckNegativeStock.Fields("subunit").Value, String)
                    Srno = Srno + 1
                End If

                itm = New ListViewItem(arr)
                'For Backend_call() for MC Wise/Item Wise Closing Stock
                itm.Tag = "ClosingStockMCWise;ONE;;" & rsCheckNegativeStock.Fields("itemname").Value & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & rsCheckNegativeStock.Fields("date").Value & ";" & ReportFilters.Item(8) & ";" & "N" & ";"


                ' Three Y/N flags follow, for main, alternate and sub units in that order, taken
                ' from the same With flags that decided the visible columns.
                If WithMain = True Then
                    itm.Tag = itm.Tag & "Y;"
                Else
                    itm.Tag = itm.Tag & "N;"
                End If

                If WithAlt = True Then
                    itm.Tag = itm.Tag & "Y;"
                Else
                    itm.Tag = itm.Tag & "N;"
                End If


                If WithSub = True Then
                    itm.Tag = itm.Tag & "Y;"
                Else
                    itm.Tag = itm.Tag & "N;"
                End If
                itm.Tag = itm.Tag & "N;N;"

                MastList.Items.Add(itm)
                rsCheckNegativeStock.MoveNext()

            Loop
        End If
        ' Reached whether or not any rows came back, and also after an abort, so the recordset is
        ' always closed on the loading path.
        rsCheckNegativeStock.Close()

    ' Reached both after a normal load and by the jump from the refresh check. On the jump path
    ' BeginUpdate was not called in this call.
    Code:

        MastList.EndUpdate()
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Trims the name, doubles every closing bracket and wraps the result in brackets. For example,
    ''' Name]x becomes [Name]]x], so the value stays one column identifier inside the query.
    ''' </summary>
    Private Shared Function QuoteColumnName(ByVal columnName As String) As String
        Return "[" & Trim(columnName).Replace("]", "]]") & "]"
    End Function
End Class
