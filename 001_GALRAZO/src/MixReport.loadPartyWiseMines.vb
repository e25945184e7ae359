' Fills a ListView with a report of the voucher lines of one account over a date range, read from
' tran2 through an ADODB recordset. One query returns every item line of the account's vouchers,
' with each voucher's charge amounts pulled in by subqueries, and orders the result so that all
' lines of a voucher sit next to each other. The loop reads the recordset once. It shows a
' voucher's identity only on its first line, and its charges and total only on its last line. It
' also adds each totalled column into the caller's Throw_Total_Footer array by column index.
' AppGlobals.reportAbort and the ReportReload flag let the work be stopped or skipped.
Imports System.Math
Imports System.Data.SQLite

Partial Public Class MixReport
    ''' <summary>
    ''' All controls are filled in place. ReportFilters must hold the account name at index 0, and
    ''' the from and to dates at indexes 1 and 2. Throw_Total_Footer needs at least 16 slots,
    ''' because totals are written at column indexes 4, 7 and 9 through 15.
    ''' </summary>
    Public Sub loadPartyWiseMines(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                              ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                              ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowNo As Long

        ' The first call sets ReportReload to True. Any later call made while RefreshReport is
        ' checked takes this exit instead. It sets the same end flags as a normal finish and
        ' returns without rebuilding the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        Dim MasterHead As ListViewItem

        LableHading.Text = "Party Wise Mines"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call ResetFooterPosition(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' These are sixteen columns, indexes 0 to 15. Every later Values1 and Throw_Total_Footer
        ' index refers to these positions, so adding or moving a column means shifting every
        ' MainIndex step after it.
        MastList.Columns.Add("Sr. No.", 60, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 70, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 90, HorizontalAlignment.Left)
        MastList.Columns.Add("Vehicle No.", 110, HorizontalAlignment.Left)

        MastList.Columns.Add("Pcs", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Width", 80, HorizontalAlignment.Right)
        MastList.Columns.Add("Length", 80, HorizontalAlignment.Right)
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

        MastList.Columns.Add("Loading", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Royalty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Freight", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Toll Kanta", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Tax", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Total Amt", 100, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Values1 has 21 slots, but each row writes only indexes 0 to 15. MainIndex steps through
        ' them in column order.
        Dim Values1(20) As String
        Dim MainIndex As Integer
        Dim Loadcount As Integer
        Dim qty, amount As Double
        Dim tot As Double

        MainIndex = 0
        Loadcount = 0

        Dim vchcodetmp, tagvchcodetmp As Long
        Dim vchcodestr, vchtypetmp As String
        Dim seriescodetmp As String
        Dim loading, royalty, freight, toll, tax As Double

        Dim dec1 As Double

        ' This sentinel makes the first row count as the start of a voucher, unless a real voucher
        ' code equals -999999.
        vchcodetmp = -999999
        tagvchcodetmp = -999999

        ' This flag is set when the current row is the last line of its voucher, so that row
        ' carries the charges and the total.
        Dim flg_lastrecord As Boolean

        flg_lastrecord = False

        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
        ' With English dates the range goes through BetDateToFyYear. Otherwise both filter dates
        ' are shown as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CONS_englishDate Then
            Lbl_Header3.Text = "Date From : " & BetDateToFyYear(ReportFilters(1)) & " To : " & BetDateToFyYear(ReportFilters(2))
        Else
            Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        Dim sql As String

        ' Each result row is one trantype 1 line. The correlated subqueries take v3 from the same
        ' voucher's trantype 2 lines for each listed mastercode1. They repeat that same charge on
        ' every row of the voucher, which is why the loop prints each charge only once.
        sql = " select  srno, vchno, vchtype, vchcode, dated, seriescode, mastercode1 , v80 as partycode "
        sql &= " , ( select Name from master1 where code = tran2.v80) as  partyname "
        sql &= " ,  v1  as qty , v151 as amt , t1 as dec1 , t2 as dec2 , t3 as dec3 "
        sql &= " , (select op1 from vchotherinfo where vchcode = tran2.vchcode) as vehicle "
        sql &= " , ( select v3 from tran2 as t where vchcode = tran2.vchcode and mastercode1= 5004 and trantype= 2) as royalty "
        sql &= " , ( select v3 from tran2 as t where vchcode = tran2.vchcode and mastercode1= 5006 and trantype= 2) as tax "
        sql &= " , ( select v3 from tran2 as t where vchcode = tran2.vchcode and mastercode1= 5008 and trantype= 2) as loading "
        sql &= " , ( select v3 from tran2 as t where vchcode = tran2.vchcode and mastercode1= 5012 and trantype= 2) as toll "
        sql &= " , ( select v3 from tran2 as t where vchcode = tran2.vchcode and mastercode1= 1160 and trantype= 2) as freight "

        sql &= "  from tran2 where trantype = 1 "

        ' ALL Filters
        sql &= " and v80 = " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0)

        ' Applying Report Date Filter

        sql &= " and Dated >= " & FormatDateTime(CDate(ReportFilters(1)), 0, False) & " and  Dated <=" & FormatDateTime(CDate(ReportFilters(2)), 0, False)

        ' This order keeps all lines of one voucher together. The first-line and last-line checks
        ' below compare only neighbouring vchcode values, so interleaved rows would split a
        ' voucher.
        sql &= "  order by vchno , vchcode , srno "

        Dim rsEntry1 As New ADODB.Recordset

        rsEntry1 = QueryExecutor.RunSqlQueryReturn(sql, 1)

        ReportRowNo = 1

        ' An empty result leaves only the column headers and goes straight to the end flags.
        If rsEntry1.RecordCount > 0 Then

            ' tagvchcodetmp always holds the voucher code of the row being processed. The
            ' look-ahead check after MoveNext compares against it.
            tagvchcodetmp = rsEntry1.Fields("vchcode").Value

            Do While rsEntry1.EOF = False

                ' reportAbort is never cleared in this method. It must be False on entry, or the
                ' loop stops before adding its first row.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' ReportRowNo starts at 1, so with 4 rows the bar reads 25, 50, 75 and 100.
                PrgressBar.Value = (ReportRowNo / rsEntry1.RecordCount) * 100
                ReportRowNo = ReportRowNo + 1

                Values1(0) = ""
                Values1(1) = ""
                Values1(2) = ""
                Values1(3) = "" ' vehicle no

                Values1(4) = ""
                Values1(5) = ""
                Values1(6) = ""
                Values1(7) = ""
                Values1(8) = ""
                Values1(9) = ""

                Values1(10) = ""
                Values1(11) = ""
                Values1(12) = ""

                MainIndex = 0
                qty = 0
                amount = 0
                freight = 0
                royalty = 0
                loading = 0
                toll = 0
                tax = 0
                dec1 = 0

                ' Loadcount counts vouchers, not rows. A voucher with three lines gets serial 1 on
                ' its first line and blank identity columns on the other two.
                If vchcodetmp <> rsEntry1.Fields("vchcode").Value Then

                    Loadcount = Loadcount + 1
                    Values1(MainIndex) = Loadcount
                    MainIndex = MainIndex + 1

                    If IsDBNull(rsEntry1.Fields("vchno").Value) = False Then
                        Values1(MainIndex) = Trim(rsEntry1.Fields("vchno").Value)
                    End If
                    MainIndex = MainIndex + 1


                    If IsDBNull(rsEntry1.Fields("dated").Value) = False Then
                        Values1(MainIndex) = Format(CDate(rsEntry1.Fields("dated").Value), "dd-MM-yyyy")
                    End If
                    MainIndex = MainIndex + 1


                    If IsDBNull(rsEntry1.Fields("vehicle").Value) = False Then
                        ' The vehicle field holds a code, which is converted to its display name
                        ' here.
                        Values1(MainIndex) = Trim(MasterData.MasterOptFldCode2Name(rsEntry1.Fields("vehicle").Value))
                    End If
                    MainIndex = MainIndex + 1


                Else
                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1


                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1


                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1


                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1

                End If

                ' This is updated after the comparison, so the next row is tested against this
                ' row's voucher.
                vchcodetmp = rsEntry1.Fields("vchcode").Value

                ' The first numeric column goes under the Pcs header at index 4, and a missing or
                ' empty value counts as 0.
                If IsDBNull(rsEntry1.Fields("dec1").Value) = False Then
                    If Len(rsEntry1.Fields("dec1").Value) > 0 Then
                        dec1 = Trim(rsEntry1.Fields("dec1").Value)
                    End If
                End If
                Values1(MainIndex) = NumberFormat(dec1, 2)
                If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                    Throw_Total_Footer(MainIndex) = 0
                End If

                ' Footer totals are kept as formatted strings and parsed again with CDbl on each
                ' add. Each running total is therefore rounded to two decimals at every step.
                Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + dec1, 2)

                MainIndex = MainIndex + 1

                ' The Width and Length values are shown as stored, with no formatting and no
                ' footer total.
                If IsDBNull(rsEntry1.Fields("dec2").Value) = False Then
                    Values1(MainIndex) = rsEntry1.Fields("dec2").Value
                End If
                MainIndex = MainIndex + 1

                If IsDBNull(rsEntry1.Fields("dec3").Value) = False Then
                    Values1(MainIndex) = rsEntry1.Fields("dec3").Value
                End If
                MainIndex = MainIndex + 1


                If IsDBNull(rsEntry1.Fields("qty").Value) = False Then
                    ' The stored quantity has its sign flipped for display, so a stored -12.5
                    ' appears as 12.50.
                    qty = rsEntry1.Fields("qty").Value * -1
                End If

                If IsDBNull(rsEntry1.Fields("amt").Value) = False Then
                    amount = rsEntry1.Fields("amt").Value
                End If

                Values1(MainIndex) = NumberFormat(qty, 2)
                If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                    Throw_Total_Footer(MainIndex) = 0
                End If

                ' The total adds the rounded display value, not the raw qty.
                Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + CDbl(Values1(MainIndex)), 2)
                MainIndex = MainIndex + 1

                ' Price is derived, not stored: an amount of 1250 over a quantity of 12.5 gives
                ' 100.00. A zero or missing quantity makes this a Double division by zero, which
                ' gives infinity or NaN instead of an error. This column gets no footer total.
                Values1(MainIndex) = NumberFormat(amount / qty, 2)
                MainIndex = MainIndex + 1

                Values1(MainIndex) = NumberFormat(amount, 2)
                If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                    Throw_Total_Footer(MainIndex) = 0
                End If

                Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + CDbl(Values1(MainIndex)), 2)
                ' tot gathers the amount of every line in the voucher. It is emptied only after
                ' the voucher's last line is written.
                tot = tot + amount

                MainIndex = MainIndex + 1

                ' Charges are read on every row, but only the last row's values are used. They are
                ' the same on every row of a voucher.
                If IsDBNull(rsEntry1.Fields("loading").Value) = False Then
                    loading = rsEntry1.Fields("loading").Value
                End If

                If IsDBNull(rsEntry1.Fields("royalty").Value) = False Then
                    royalty = rsEntry1.Fields("royalty").Value
                End If

                If IsDBNull(rsEntry1.Fields("freight").Value) = False Then
                    freight = rsEntry1.Fields("freight").Value
                End If

                If IsDBNull(rsEntry1.Fields("toll").Value) = False Then
                    toll = rsEntry1.Fields("toll").Value
                End If

                If IsDBNull(rsEntry1.Fields("tax").Value) = False Then
                    tax = rsEntry1.Fields("tax").Value
                End If

                ' These values are saved before MoveNext, because the fields point to the next row
                ' afterwards. They feed the item Tag.
                vchcodestr = rsEntry1.Fields("vchcode").Value
                vchtypetmp = rsEntry1.Fields("vchtype").Value
                seriescodetmp = rsEntry1.Fields("seriescode").Value

                ' Moving ahead before this row is added is what lets the code see whether the next
                ' row starts a new voucher.
                rsEntry1.MoveNext()

                If rsEntry1.EOF = True Then
                    flg_lastrecord = True
                Else
                    ' A different code on the next row means the current row ends its voucher. The
                    ' end of data means the same.
                    If tagvchcodetmp <> rsEntry1.Fields("vchcode").Value Then
                        flg_lastrecord = True
                    Else
                        flg_lastrecord = False
                    End If
                End If

                ' Example: a voucher with lines of amount 1000 and 500, loading 100 and royalty 50
                ' shows Total Amt 1650.00 on its second line. Its charges go into the footers only
                ' once.
                If flg_lastrecord = True Then

                    Values1(MainIndex) = NumberFormat(loading, 2)
                    If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                        Throw_Total_Footer(MainIndex) = 0
                    End If

                    Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + CDbl(Values1(MainIndex)), 2)
                    tot = tot + loading
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = NumberFormat(royalty, 2)
                    If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                        Throw_Total_Footer(MainIndex) = 0
                    End If

                    Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + CDbl(Values1(MainIndex)), 2)
                    tot = tot + royalty
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = NumberFormat(freight, 2)
                    If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                        Throw_Total_Footer(MainIndex) = 0
                    End If

                    Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + CDbl(Values1(MainIndex)), 2)
                    tot = tot + freight
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = NumberFormat(toll, 2)
                    If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                        Throw_Total_Footer(MainIndex) = 0
                    End If

                    Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + CDbl(Values1(MainIndex)), 2)
                    tot = tot + toll
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = NumberFormat(tax, 2)
                    If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                        Throw_Total_Footer(MainIndex) = 0
                    End If

                    Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + CDbl(Values1(MainIndex)), 2)
                    tot = tot + tax
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = NumberFormat(tot, 2)
                    If Len(Trim(Throw_Total_Footer(MainIndex))) = 0 Then
                        Throw_Total_Footer(MainIndex) = 0
                    End If

                    Throw_Total_Footer(MainIndex) = NumberFormat(CDbl(Throw_Total_Footer(MainIndex)) + CDbl(Values1(MainIndex)), 2)
                    MainIndex = MainIndex + 1
                    tot = 0
                Else
                    ' Lines that are not last leave the five charge columns and the total blank,
                    ' keeping Values1 aligned to index 15.
                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1

                    Values1(MainIndex) = ""
                    MainIndex = MainIndex + 1

                End If

                ' At the end of data the old code is kept, and the loop then ends on its EOF test.
                If rsEntry1.EOF = False Then
                    tagvchcodetmp = rsEntry1.Fields("vchcode").Value
                End If

                MasterHead = New ListViewItem(Values1)
                ' The Tag holds vchcode, vchtype and seriescode, each followed by a semicolon, for
                ' code that acts on a selected row.
                MasterHead.Tag = vchcodestr & ";" & vchtypetmp & ";" & seriescodetmp & ";"
                MastList.Items.Add(MasterHead)

            Loop

        End If

        ' These flags are set after a full run and after an abort alike, and they match the
        ' early-exit path at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
