' Fills a ListView with per-voucher sales rows for one party over a date range, picking one of two
' SQL queries by ReportFilters(4): "Party Master" groups tran2 lines by voucher, while "Separate
' Billing Details" starts from BillSettlement and gathers each voucher's figures through
' subqueries. Both branches write the same five columns, add quantity and amount into running
' totals in Throw_Total_Footer slots 3 and 4, and tag each item with
' "vchcode;vchtype;seriescode;". ReportFilters holds the from and to dates at 0 and 1, the "N" tax
' flag at 2 and the party at 3. AppGlobals.reportAbort is checked on every row, and the method
' sets it True whenever it finishes or stops early.
Partial Public Class SalePurchaseModule

    ''' <summary>
    ''' Throw_Total_Footer is read and added to, not reset here, so totals build on whatever the
    ''' caller left in slots 3 and 4; ReportReload is the caller's flag for spotting a second entry.
    ''' </summary>
    Sub loadPartyWiseSalesDetails2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const fy_year As String = CompanyDateTypeAD
        Dim sno As Long

        ' A second entry while refresh is ticked does not reload: it raises reportAbort, so a load
        ' still looping on its rows stops, hides the bar and leaves; only the first entry goes on
        ' to set ReportReload.
        If RefreshReport.Checked = True And (ReportReload) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Party Wise Last Visit"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        SetMasterListHading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("VchNo.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Party Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        'call to save ColumnWidth
        saveMasterListColumnWidth("PartyWiseSalesDetails2", MastList)

        ' Only indices 0 to 4 receive values, but the whole array is handed to each ListViewItem,
        ' so indices 0 to 15 are blanked per row before reuse.
        Dim RowObj(150) As String
        Dim li As ListViewItem
        Dim ColCnt As Integer = 0

        Dim partyName As String = ""
        Dim Qty As Double = 0
        Dim vchType As String = ""
        Dim amt As Double = 0
        Dim gst As Double = 0

        ' Written after SetMasterListHading, so this range text replaces anything that call put on
        ' this label.
        If AppGlobals.Comp_CompanyDateType = fy_year Then
            Lbl_Header3.Text = "From : " & as400(CDate(ReportFilters(0))) & " To : " & as400(CDate(ReportFilters(1)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' ''special optimized queries for only party master and " separate billing wise "
        Dim SqlStr As String = ""

        ' If ReportFilters(4) matches neither mode string, the list keeps its new columns but gets
        ' no rows, and only the closing block runs.
        If ReportFilters(4) = "Party Master" Then
            ' The grouping includes v4, so one voucher can produce several rows when its lines
            ' differ in v4; pname is looked up from master1 where code equals v80.
            SqlStr = "   select dated,vchno,vchcode,seriescode,pname,v80,qty,amt,vchtype,salegst from("
            SqlStr = SqlStr & "select dated,vchno,vchcode,seriescode, v80,vchtype,"

            SqlStr = SqlStr & " (select name from master1 as m where m.code=tran2.v80) as Pname,"
            SqlStr = SqlStr & " sum(v145) as qty,sum(v151) as amt"
            SqlStr = SqlStr & "   ,(select  sum(igstamt+cgstamt+sgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode "
            SqlStr = SqlStr & "    and dated >= " & SQ(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SQ(CDate(ReportFilters(1)), 0, False) & "  ) as salegst"

            SqlStr = SqlStr & " from tran2 where trantype=1 and vchtype = 9"
            SqlStr = SqlStr & "   and dated >= " & SQ(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SQ(CDate(ReportFilters(1)), 0, False) & "  "
            ' The party filter is the numeric Val of ReportFilters(3), so only a number reaches
            ' the SQL text here.
            SqlStr = SqlStr & " and v80=" & Val(ReportFilters(3)) & " group by dated,vchno,vchcode,seriescode,v80,v4,vchtype ) as v order by dated,vchno"

            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            sno = 1
            While rs.EOF = False
                If AppGlobals.reportAbort = True Then
                    rs.Close()
                    Exit Sub
                End If
                ' The row count is the divisor, so with 4 rows the bar reads 25, 50, 75, then 100
                ' as sno runs from 1 to 4.
                PrgressBar.Value = (sno / rs.RecordCount) * 100
                sno = sno + 1

                'reset rowobject to nullso Erase as it will reduce performance for big arraies
                RowObj(0) = "" : RowObj(1) = "" : RowObj(2) = "" : RowObj(3) = "" : RowObj(4) = "" : RowObj(5) = "" : RowObj(6) = "" : RowObj(7) = "" : RowObj(8) = "" : RowObj(9) = ""
                RowObj(10) = "" : RowObj(11) = "" : RowObj(12) = "" : RowObj(13) = "" : RowObj(14) = "" : RowObj(15) = ""

                ColCnt = 0
                partyName = ""
                Qty = 0
                vchType = ""
                amt = 0
                gst = 0
                If (IsDBNull(rs.Fields("pname").Value) = False) Then
                    partyName = rs.Fields("pname").Value
                End If
                If (IsDBNull(rs.Fields("qty").Value) = False) Then
                    ' Quantity and tax are negated for display, so a summed v145 of -12 shows as
                    ' 12; the amount keeps its stored sign.
                    Qty = rs.Fields("qty").Value * -1
                End If

                If (IsDBNull(rs.Fields("amt").Value) = False) Then
                    amt = rs.Fields("amt").Value
                End If
                If (IsDBNull(rs.Fields("salegst").Value) = False) Then
                    gst = rs.Fields("salegst").Value * -1
                End If
                If AppGlobals.Comp_CompanyDateType = fy_year Then
                    RowObj(ColCnt) = as400(CDate(rs.Fields("dated").Value))
                Else
                    RowObj(ColCnt) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ColCnt = ColCnt + 1
                RowObj(ColCnt) = Trim(rs.Fields("vchno").Value)

                ColCnt = ColCnt + 1
                RowObj(ColCnt) = partyName

                ColCnt = ColCnt + 1
                RowObj(ColCnt) = FormatAmount(Qty, 2)
                ' A blank total slot is seeded with 0 so CDbl gets a number; the sum is then kept
                ' as formatted text and parsed again for the next row.
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                    Throw_Total_Footer(ColCnt) = 0
                End If
                Throw_Total_Footer(ColCnt) = FormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + (Qty), 2)

                ColCnt = ColCnt + 1
                ' "N" shows the amount alone; any other value adds the negated tax, so amt 1000
                ' with salegst -180 shows and totals 1180.
                If ReportFilters(2) = "N" Then
                    RowObj(ColCnt) = FormatAmount(amt, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + (amt), 2)
                    ' ColCnt ends at 5 on either path, one past the last column written.
                    ColCnt = ColCnt + 1
                Else
                    RowObj(ColCnt) = FormatAmount(amt + gst, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + (amt + gst), 2)
                    ColCnt = ColCnt + 1
                End If

                li = New ListViewItem(RowObj)
                ' The tag carries three semicolon-terminated keys in the order vchcode, vchtype,
                ' seriescode, and the Separate Billing branch builds the same shape from its
                ' aliased columns.
                li.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("seriescode").Value & ";"

                MastList.Items.Add(li)
                rs.MoveNext()
            End While
            rs.Close()
        End If

        ' Runs independently of the branch above; the two mode strings differ, so at most one
        ' branch adds rows.
        If ReportFilters(4) = "Separate Billing Details" Then
            'start
            SqlStr = "      select *  from ( select partyname,  vchcode as vchcode1 , "

            ' lastdated is the latest trantype 1 date of the voucher with no range limit, while
            ' quantity, amount and tax below are limited to the range, so a voucher with no lines
            ' in range still lists with zero figures.
            SqlStr = SqlStr & "  (select  max(dated) from tran2 as t where t.vchcode  = BillSettlement.vchcode and trantype = 1) as lastdated, "
            SqlStr = SqlStr & "  (select top 1  v1 from tran1 as t where t.vchcode  = BillSettlement.vchcode) as partycode1 ,  "
            SqlStr = SqlStr & "  (select sum(v145) from tran2 as t where t.vchcode  = BillSettlement.vchcode    and trantype=1  "

            SqlStr = SqlStr & "    and dated >= " & SQ(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SQ(CDate(ReportFilters(1)), 0, False) & "   ) as saleqty, "

            SqlStr = SqlStr & " (select sum(v151) from tran2 as t where t.vchcode  = BillSettlement.vchcode   and trantype=1 "
            SqlStr = SqlStr & "    and dated >= " & SQ(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SQ(CDate(ReportFilters(1)), 0, False) & "   ) as saleAmt, "

            SqlStr = SqlStr & "   (select sum(igstamt) + sum(cgstamt) + sum(sgstamt) from GSTSummary as t where t.vchcode = BillSettlement.vchcode  "
            SqlStr = SqlStr & "    and dated >= " & SQ(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & SQ(CDate(ReportFilters(1)), 0, False) & "   ) as Salegst1,"

            SqlStr = SqlStr & "  (select top 1 vchno from tran2 as t where t.vchcode = BillSettlement.vchcode and trantype=1 ) as vchno1, "
            SqlStr = SqlStr & "    (select  top 1 seriescode from tran2 as t where t.vchcode = BillSettlement.vchcode and trantype =1  ) as scode, "
            SqlStr = SqlStr & "    (select top 1  vchtype from tran2 as t where t.vchcode = BillSettlement.vchcode and  trantype = 1) as vchtype1 "
            ' Vouchers come from BillSettlement only when tran1 holds them with vchtype 9, and
            ' grouping by partyname and vchcode gives one row per voucher per party name.
            SqlStr = SqlStr & " from BillSettlement where vchcode in (select vchcode from tran1 as t where t.vchtype=9) group by partyname  ,vchcode ) as v  "

            ' Here the party is matched by name as text, with each single quote doubled so a name
            ' like O'Brien stays inside the SQL literal.
            SqlStr = SqlStr & " where partyname='" & Replace(ReportFilters(3) & "", "'", "''") & "' "

            Dim rs As New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            sno = 1
            While rs.EOF = False
                If AppGlobals.reportAbort = True Then
                    rs.Close()
                    Exit Sub
                End If
                PrgressBar.Value = (sno / rs.RecordCount) * 100
                sno = sno + 1

                'reset rowobject to nullso Erase as it will reduce performance for big arraies
                RowObj(0) = "" : RowObj(1) = "" : RowObj(2) = "" : RowObj(3) = "" : RowObj(4) = "" : RowObj(5) = "" : RowObj(6) = "" : RowObj(7) = "" : RowObj(8) = "" : RowObj(9) = ""
                RowObj(10) = "" : RowObj(11) = "" : RowObj(12) = "" : RowObj(13) = "" : RowObj(14) = "" : RowObj(15) = ""

                ColCnt = 0
                partyName = ""
                Qty = 0
                vchType = ""
                amt = 0
                gst = 0
                If (IsDBNull(rs.Fields("partyname").Value) = False) Then
                    partyName = rs.Fields("partyname").Value
                End If
                If (IsDBNull(rs.Fields("saleqty").Value) = False) Then
                    Qty = rs.Fields("saleqty").Value * -1
                End If

                If (IsDBNull(rs.Fields("saleAmt").Value) = False) Then
                    amt = rs.Fields("saleAmt").Value
                End If
                If (IsDBNull(rs.Fields("Salegst1").Value) = False) Then
                    gst = rs.Fields("Salegst1").Value * -1
                End If

                ' This date is always formatted dd-MM-yyyy, without the Comp_CompanyDateType
                ' choice used in the Party Master branch.
                RowObj(ColCnt) = Format(rs.Fields("lastdated").Value, "dd-MM-yyyy")
                ColCnt = ColCnt + 1
                RowObj(ColCnt) = Trim(rs.Fields("vchno1").Value)

                ColCnt = ColCnt + 1
                RowObj(ColCnt) = partyName

                ColCnt = ColCnt + 1
                RowObj(ColCnt) = FormatAmount(Qty, 2)
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                    Throw_Total_Footer(ColCnt) = 0
                End If
                Throw_Total_Footer(ColCnt) = FormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + (Qty), 2)

                ColCnt = ColCnt + 1
                If ReportFilters(2) = "N" Then
                    RowObj(ColCnt) = FormatAmount(amt, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + (amt), 2)
                    ColCnt = ColCnt + 1
                Else
                    RowObj(ColCnt) = FormatAmount(amt + gst, 2)
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                        Throw_Total_Footer(ColCnt) = 0
                    End If
                    Throw_Total_Footer(ColCnt) = FormatAmount(CDbl(Throw_Total_Footer(ColCnt)) + (amt + gst), 2)
                    ColCnt = ColCnt + 1
                End If

                li = New ListViewItem(RowObj)
                ' vchcode1, vchtype1 and scode are the aliases from the subqueries, giving the
                ' same tag layout as the other branch.
                li.Tag = rs.Fields("vchcode1").Value & ";" & rs.Fields("vchtype1").Value & ";" & rs.Fields("scode").Value & ";"

                MastList.Items.Add(li)
                rs.MoveNext()
            End While
            rs.Close()
        End If

        ' Reached after either branch or neither; it sets the same flags as the early-exit guard
        ' so a later entry starts clean against a stopped state.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
