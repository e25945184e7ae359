' Builds two ListView reports for the MixReport class from ADODB recordsets: a per-party point
' summary over a date range, and a list of voucher lines whose item quantity differs from the
' summed parameter quantity. Both methods follow the same path. Unless the refresh box is ticked
' and ReportReload is already set, each clears the list and the header and footer labels, adds
' columns, runs one SQL query built from ReportFilters, and adds one row per record while moving
' the progress bar. Both share AppGlobals.reportAbort, which stops the row loop when True and is
' set True again on every exit.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' Fills MastList with one row per party and voucher type from vchpoints. ReportFilters is read
    ''' by position: 0 is the account mode (ALL, GROUP, ONE or SELECTED), 1 the group name, 2 the
    ''' account name, 3 and 4 the from and to dates, and 5 set to "Y" adds a value column after each
    ''' points column. ReportReload is ByRef, so the caller sees it set True after a full build.
    ''' </summary>
    Public Sub LoadPointSummary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
    ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
    ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
    ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
    ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim cnt As Long

        ' When the refresh box is ticked and a build has already happened, the query is skipped
        ' and only the closing steps run, so the rows already in the list stay.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building, so the next call with the refresh box ticked takes the early
            ' branch above.
            ReportReload = True

            LableHading.Text = "Point Summary"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call clearReportHeader_FooterTitle(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim dblIndex As Double = 0

            ' Column order must match the order Item_Colm is filled below. With filter 5 as "Y"
            ' there are ten columns (indices 0 to 9); otherwise there are six (0 to 5).
            MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Center)
            MastList.Columns.Add("Vchtype", 250, HorizontalAlignment.Center)
            MastList.Columns.Add("Opening Points", 120, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" Then MastList.Columns.Add("Opening Points Value", 160, HorizontalAlignment.Left)
            MastList.Columns.Add("Earned Point", 120, HorizontalAlignment.Left)
            If ReportFilters(5) = "Y" Then MastList.Columns.Add("Earned Point Value", 140, HorizontalAlignment.Left)
            MastList.Columns.Add("Redeem Point", 120, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then MastList.Columns.Add("Redeem Point Value", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Balance Point", 120, HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then MastList.Columns.Add("Balance Point Value", 150, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called only after every column has been added, so it receives the final column set
            ' for this filter choice.
            Call ResetListColumnWidth("PointSummary", MastList)

            ' Holds one row's cell texts. Only indices 0 to 9 are cleared per record, which covers
            ' the widest ten-column layout.
            Dim Item_Colm(20) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim ListVw As ListViewItem
            Dim strQuery1 As String

            ' Each aggregate is a correlated subquery keyed only on mastercode1, so every sum
            ' covers all of the party's vchpoints rows, not just the outer group's vchtype. The
            ' opening sums take rows dated before the from date where B1 is 0, or where B1 is -1
            ' and DueDate is on or after the from date. The closing sums take everything up to the
            ' to date, with no B1 condition.
            strQuery1 = " select mastercode1,(select name from master1 where master1.code=vchpoints.mastercode1) as partyname,vchtype,"
            strQuery1 = strQuery1 & "(Select Sum(Points) from vchpoints as vp1 where vp1.mastercode1=vchpoints.mastercode1"
            strQuery1 = strQuery1 & "  and dated <" & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "" & "and (B1=0  Or (B1=-1 and DueDate >= " & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "))) as opn ,"
            strQuery1 = strQuery1 & "(select sum(pointsval) from vchpoints as vp1 where vp1.mastercode1=vchpoints.mastercode1"
            strQuery1 = strQuery1 & "  and dated <" & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "" & "and (B1=0  Or (B1=-1 and DueDate >= " & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "))) as opnval ,"
            ' Method 1 rows inside the range feed the Earned columns, and method 2 rows feed the
            ' Redeem columns.
            strQuery1 = strQuery1 & " (select sum(points) from vchpoints as vp1 where  vp1.method=1 and vp1.mastercode1=Vchpoints.mastercode1"
            strQuery1 = strQuery1 & " and dated >= " & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & SqlFormatter.DBFormat(CDate(ReportFilters(4)), 0, False) & "  ) as eraned,"
            strQuery1 = strQuery1 & " (select sum(points) from vchpoints as vp1 where vp1.method=2 and vp1.mastercode1=Vchpoints.mastercode1"
            strQuery1 = strQuery1 & " and dated >= " & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & SqlFormatter.DBFormat(CDate(ReportFilters(4)), 0, False) & " ) as redeem,"
            strQuery1 = strQuery1 & "    (select sum(pointsVal) from vchpoints as vp1 where  vp1.method=1 and vp1.mastercode1=Vchpoints.mastercode1"
            strQuery1 = strQuery1 & " and dated >= " & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & SqlFormatter.DBFormat(CDate(ReportFilters(4)), 0, False) & " ) as eranedval,"
            strQuery1 = strQuery1 & "  (select sum(pointsVal) from vchpoints as vp1 where  vp1.method=2 and vp1.mastercode1=Vchpoints.mastercode1"
            strQuery1 = strQuery1 & " and dated >= " & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & SqlFormatter.DBFormat(CDate(ReportFilters(4)), 0, False) & " ) as redeemval, "
            strQuery1 = strQuery1 & "(select sum(points) from vchpoints as vp1 where vp1.mastercode1=vchpoints.mastercode1"
            strQuery1 = strQuery1 & "  and dated <= " & SqlFormatter.DBFormat(CDate(ReportFilters(4)), 0, False) & "" & ") as clopn"
            'Now take  closing Point value 
            strQuery1 = strQuery1 & ",(select sum(pointsval) from vchpoints as vp1 where vp1.mastercode1=vchpoints.mastercode1"
            strQuery1 = strQuery1 & "  and dated <= " & SqlFormatter.DBFormat(CDate(ReportFilters(4)), 0, False) & "" & ") as clopnval"
            strQuery1 = strQuery1 & " from vchpoints"
            ' Only parties with at least one vchtype 9 row inside the range appear. Grouping by
            ' mastercode1 and vchtype gives one row per such pair.
            strQuery1 = strQuery1 & " Where vchtype=9  "
            strQuery1 = strQuery1 & " and dated >= " & SqlFormatter.DBFormat(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & SqlFormatter.DBFormat(CDate(ReportFilters(4)), 0, False) & "  "
            If ReportFilters(0) = "ALL" Then
                strQuery1 = strQuery1 & " "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' GetGroupMaterCode's result is written straight before -1, so the IN list still
                ' holds one value when no codes come back.
                strQuery1 = strQuery1 & " and mastercode1  in (select m1.code from master1 as m1 where m1.parentgrp in (" & GetGroupMaterCode(CStr(ReportFilters(1)), False) & "-1))"

            ElseIf ReportFilters(0) = "ONE" Then
                ' Matches the single code that MasterName2Code returns for the account name in
                ' filter 2.
                strQuery1 = strQuery1 & " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 2, 0)
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' TempSelectedAccount is inserted as it stands inside IN ( ), so it must already
                ' be a comma-separated list of codes.
                strQuery1 = strQuery1 & " and mastercode1 in ( " & AppGlobals.TempSelectedAccount & ") "
            End If

            strQuery1 = strQuery1 & "   group by mastercode1,vchtype"

            Dim rbooksget1 As New ADODB.Recordset
            rbooksget1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery1, 1)

            ' Follows the same four modes as the query filter. An unrecognised mode adds no filter
            ' and leaves Lbl_Header2 as it was cleared above.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "All Account"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Account"
            End If

            If AppGlobals.Comp_CompanyDateType = DateType_Gregg Then
                Lbl_Header3.Text = "Date From : " & FormatGreggDate(CDate(ReportFilters(3))) & " To : " & FormatGreggDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            cnt = 1
            Do While Not rbooksget1.EOF
                If AppGlobals.reportAbort = True Then Exit Do
                ' Progress is cnt over RecordCount as a percentage. cnt starts at 1 and rises
                ' after use, so with 50 records the first row shows 2 and the last shows 100.
                PrgressBar.Value = (cnt / rbooksget1.RecordCount) * 100
                cnt = cnt + 1
                Item_Colm(0) = ""
                Item_Colm(1) = ""
                Item_Colm(2) = ""
                Item_Colm(3) = ""
                Item_Colm(4) = ""
                Item_Colm(5) = ""
                Item_Colm(6) = ""
                Item_Colm(7) = ""
                Item_Colm(8) = ""
                Item_Colm(9) = ""

                ' dblIndex advances once per column that exists and skips the value slots when
                ' filter 5 is not "Y". Earned points therefore land at index 3 with "N" and at
                ' index 4 with "Y".
                dblIndex = 0
                Item_Colm(dblIndex) = rbooksget1.Fields("Partyname").Value
                dblIndex = dblIndex + 1
                If IsDBNull(rbooksget1.Fields("Vchtype").Value) = False Then
                    Item_Colm(dblIndex) = AppGlobals.MasterData.Vchtype2ShortName(rbooksget1.Fields("vchtype").Value)
                End If
                dblIndex = dblIndex + 1
                ' A NULL sum, as when no rows match the subquery, leaves the cell empty rather
                ' than showing zero.
                If IsDBNull(rbooksget1.Fields("opn").Value) = False Then
                    Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("opn").Value, 2)
                End If
                dblIndex = dblIndex + 1
                If ReportFilters(5) = "Y" Then
                    If IsDBNull(rbooksget1.Fields("opnval").Value) = False Then
                        Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("opnval").Value, 2)
                    End If
                    dblIndex = dblIndex + 1
                End If
                If IsDBNull(rbooksget1.Fields("eraned").Value) = False Then
                    Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("eraned").Value, 2)
                End If
                dblIndex = dblIndex + 1
                If ReportFilters(5) = "Y" Then
                    If IsDBNull(rbooksget1.Fields("eranedval").Value) = False Then
                        Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("eranedval").Value, 2)
                    End If
                    dblIndex = dblIndex + 1
                End If
                If IsDBNull(rbooksget1.Fields("redeem").Value) = False Then
                    ' Redeem sums have their sign flipped for display, so a stored total of -40 is
                    ' passed on as 40.
                    Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("redeem").Value * -1, 2)
                End If
                dblIndex = dblIndex + 1
                If ReportFilters(5) = "Y" Then
                    If IsDBNull(rbooksget1.Fields("redeemval").Value) = False Then
                        Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("redeemval").Value * -1, 2)
                    End If
                    dblIndex = dblIndex + 1
                End If
                If IsDBNull(rbooksget1.Fields("clopn").Value) = False Then
                    Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("clopn").Value, 2)
                End If
                dblIndex = dblIndex + 1
                If ReportFilters(5) = "Y" Then
                    If IsDBNull(rbooksget1.Fields("clopnval").Value) = False Then
                        Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("clopnval").Value, 2)
                    End If
                    dblIndex = dblIndex + 1
                End If
                ListVw = New ListViewItem(Item_Colm)
                ' The tag joins "PointLedger", the party name, both dates and the value flag, each
                ' followed by a semicolon.
                ListVw.Tag = "PointLedger;" & rbooksget1.Fields("Partyname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";"
                MastList.Items.Add(ListVw)
                rbooksget1.MoveNext()
            Loop
            rbooksget1.Close()
        End If

        ' These closing steps run on both branches. reportAbort is left True, so a later load adds
        ' rows only if the flag is reset to False before its loop.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Lists voucher lines for one item and MC where the summed v145 quantity differs from the
    ''' parameter quantity recorded for the same line. Here ReportFilters holds the as-on date at 0,
    ''' the item name at 1 and the MC name at 2. Refresh and reload handling matches
    ''' LoadPointSummary.
    ''' </summary>
    Public Sub LoadItemVsParameter2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
    ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
    ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
    ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
    ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim cnt As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Item Vs Parameter2"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call clearReportHeader_FooterTitle(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim dblIndex As Double = 0

            Dim StrNonJobworksale As String = ""
            ' Voucher type 39 is excluded only when the job-work-out transfer-quantity setting is
            ' off; the other eight listed types are excluded in both cases.
            If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                StrNonJobworksale = " vchtype not in(12,13,26,27,30,31,32,36) "
            Else
                StrNonJobworksale = " vchtype not in(12,13,26,27,30,31,32,39,36) "
            End If

            ' Five columns, filled at Item_Colm indices 0 to 4 below.
            MastList.Columns.Add("Dated", 140, HorizontalAlignment.Left)
            MastList.Columns.Add("VchNo.", 160, HorizontalAlignment.Left)
            MastList.Columns.Add("VchType", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Item QTY.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Item Parameter QTY.", 120, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Call ResetListColumnWidth("ItemVsParameter2", MastList)

            Dim Item_Colm(20) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Dim ListVw As ListViewItem
            Dim strQuery1 As String

            Lbl_Header2.Text = "Item Name : " & ReportFilters(1)
            If AppGlobals.Comp_CompanyDateType = DateType_Gregg Then
                Lbl_Header3.Text = "Report Date As On : " & FormatGreggDate(CDate(ReportFilters(0)))
            Else
                Lbl_Header3.Text = "Report Date As On : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "MC Name : " & ReportFilters(2)

            ' Worked cases for the outer filter: item_qty 10 with itempara_qty 8 is listed, 10
            ' with 10 is not, and a NULL itempara_qty with item_qty 0 is not. Results are ordered
            ' by date, then voucher number, then vchcode.
            strQuery1 = "   select * from (select vchcode,vchtype,seriescode,vchno,dated, SUM(v145) as item_qty, "
            strQuery1 = strQuery1 & "  (select sum(mainqty) from ItemParameterDetails as v where v.Vchcode =Tran2.vchcode and v.ItemSrNo=Tran2.SrNo    ) as itempara_qty "
            strQuery1 = strQuery1 & "  from tran2 where " & StrNonJobworksale & " "
            ' mastercode1 must equal the item's code and mastercode2 the MC's code, each from
            ' MasterName2Code with a different type argument. Only the as-on date bounds the
            ' range, so every earlier line is included.
            strQuery1 = strQuery1 & "  and mastercode1=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(1)), 6, 0)
            strQuery1 = strQuery1 & " and mastercode2= " & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0)
            strQuery1 = strQuery1 + "" + " and dated < = " & SqlFormatter.DBFormat(CDate(ReportFilters(0)), 0, False) & ""
            ' Rows are grouped by srno, so each voucher line is compared on its own and one
            ' voucher can appear more than once. A line with no parameter rows has a NULL
            ' itempara_qty, and is listed as well when it has a quantity.
            strQuery1 = strQuery1 & " group by vchcode,VchNo,Dated,VchType,seriescode,srno ) as v where (item_qty<>itempara_qty or (itempara_qty is null and item_qty<>0)) order by Dated,vchno,vchcode"
            Dim rbooksget1 As New ADODB.Recordset
            rbooksget1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery1, 1)
            cnt = 1
            Do While Not rbooksget1.EOF
                If AppGlobals.reportAbort = True Then Exit Do
                ' Same progress formula as the point summary: cnt over RecordCount times 100.
                PrgressBar.Value = (cnt / rbooksget1.RecordCount) * 100
                cnt = cnt + 1
                Item_Colm(0) = ""
                Item_Colm(1) = ""
                Item_Colm(2) = ""
                Item_Colm(3) = ""
                Item_Colm(4) = ""
                Item_Colm(5) = ""
                Item_Colm(6) = ""
                Item_Colm(7) = ""
                Item_Colm(8) = ""
                Item_Colm(9) = ""

                dblIndex = 0
                ' An empty format string gives the date in its general form, and the voucher
                ' number is trimmed of padding.
                Item_Colm(dblIndex) = Format(rbooksget1.Fields("dated").Value, "")
                dblIndex = dblIndex + 1
                Item_Colm(dblIndex) = Trim(rbooksget1.Fields("vchno").Value)
                dblIndex = dblIndex + 1
                Item_Colm(dblIndex) = AppGlobals.MasterData.Vchtype2LongName(rbooksget1.Fields("VchType").Value)
                dblIndex = dblIndex + 1
                Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("item_qty").Value, 2)
                dblIndex = dblIndex + 1
                ' An empty parameter cell marks a line with no ItemParameterDetails rows, because
                ' that sum is then NULL.
                If IsDBNull(rbooksget1.Fields("itempara_qty").Value) = False Then Item_Colm(dblIndex) = NumberToWords.RoundText(rbooksget1.Fields("itempara_qty").Value, 2)
                dblIndex = dblIndex + 1

                ListVw = New ListViewItem(Item_Colm)
                ' The tag joins vchcode, vchtype and seriescode, each followed by a semicolon.
                ListVw.Tag = rbooksget1.Fields("vchcode").Value & ";" & rbooksget1.Fields("vchtype").Value & ";" & rbooksget1.Fields("seriescode").Value & ";"
                MastList.Items.Add(ListVw)
                rbooksget1.MoveNext()
            Loop
            rbooksget1.Close()
        End If

        ' Same closing steps as LoadPointSummary, run on both branches, leaving reportAbort True.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
