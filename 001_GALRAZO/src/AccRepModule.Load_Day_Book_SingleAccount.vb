' Builds a day-book listing in a ListView for a date range. Each voucher gets one header line with
' its date, series alias, number, party and amount. Optional indented lines can follow it for
' narration, items, masteropening entries and extra info, each taken from its own query per
' voucher. Load_Day_Book_SingleAccount reads its options by position from ReportFilters and from
' the shared ReportOptions flags, runs one main query over tran2, then walks the recordset row by
' row. Running totals of the two amount columns go into Throw_Total_Footer. The reportAbort and
' tmpentercnt flags are set whenever a load ends or is refused.
Imports ADODB

Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters positions used here: 0 and 1 are the from and to dates, 2 is a master1 column
    ''' shown as the party, and 3, 4, 5, 6, 8 and 9 are "Y"/"N" switches for optional lines,
    ''' unapproved vouchers and PDC rows.
    ''' </summary>
    Sub Load_Day_Book_SingleAccount(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' Blocks a repeat load while RefreshReport is ticked. The first call finds ReportReload
        ' False, sets it True and builds the list. A later call with the box ticked only sets the
        ' end flags and hides the bar. With the box unticked the report is always rebuilt.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim branchstr As String = ""
        ' No series restriction for "ALL". Otherwise GetBranchSeriesCodes supplies the IN list,
        ' with its second argument False for a single branch ("ONE") and True for a branch group.
        ' Any other group value leaves branchstr empty.
        If ReportOptions.ReportBranchName <> "ALL" Then
            If ReportOptions.ReportBranchGroup = "ONE" Then
                branchstr = branchstr & " and seriescode in (" & GetBranchSeriesCodes(ReportOptions.ReportBranchName, False) & " ) "
            ElseIf ReportOptions.ReportBranchGroup = "GROUP" Then
                branchstr = branchstr & " and seriescode in (" & GetBranchSeriesCodes(ReportOptions.ReportBranchName, True) & " ) "
            End If
        End If

        Dim s As Integer = 0

        ' With unapproved vouchers included, every column shifts right by one so that column 0 can
        ' hold the "*" marker. With s = 1 the voucher date lands in index 1 instead of 0.
        If ReportFilters.Item(8) = "Y" Then s = 1

        Dim vchcode_tmp As Double
        Dim SQLQUERY As String, SQLQUERY1 As String

        ' Starting value for the voucher-change test below. The first row is treated as a new
        ' voucher unless its vchcode equals this value.
        vchcode_tmp = "99999999999.99"


        InsertHeading2ListView("DayBook", MastList)
        ' Eleven slots, 0 to 10, but only 0 to 6+s are written. With s = 1 the highest index used
        ' is 7.
        Dim BufferArray(10) As String

        Dim accgroupcond As String
        ' Keeps only rows whose mastercode1 belongs to a master1 record of mastertype 2.
        accgroupcond = " in (select code from master1 where mastertype=2) "

        SQLQUERY = " select SeriesCode,dated,vchtype,vchno,vchcode,"
        SQLQUERY = SQLQUERY & " (select trim(Alias) from master1 where code=tran2.SeriesCode) as SeriesCode1,"

        ' ReportFilters(2) is pasted in as a column name, so the party text shown comes from
        ' whichever master1 column the caller chose.
        SQLQUERY = SQLQUERY & " (select " & ReportFilters.Item(2) & " from master1 where code=tran2.mastercode1) as FirstParty ,(select amount from tran1 where vchcode=tran2.vchcode  and Dated = tran2.Dated) as amount,"

        SQLQUERY = SQLQUERY & " v3,v8,(select narration1 from tran1 where vchcode = tran2.vchcode  and Dated = tran2.Dated) as nar1,(select narration2 from tran1 where vchcode = tran2.vchcode  and Dated = tran2.Dated) as nar2,t1 as shortnar  "

        SQLQUERY = SQLQUERY & " ,(select v40 from tran1 where vchcode = Tran2.vchcode and Dated = tran2.Dated) as vchaproval,(select approvalstatus from tran1 where vchcode = Tran2.vchcode and Dated = tran2.Dated) as vchaproval1 "

        SQLQUERY = SQLQUERY & " ,(select v6 from master1 where code=tran2.mastercode1) as DrCr "

        ' Only tran2 rows with trantype 0, 1000 or 2000 and srno = 1 are read. Amount, narrations
        ' and approval values come from the tran1 row with the same vchcode and date.
        SQLQUERY = SQLQUERY & " from tran2 where trantype in (0,1000,2000) and srno=1  " & branchstr
        ' With filter 9 set to "N", rows whose t3 is 'PDC' are dropped. Rows with a null t3 are
        ' kept explicitly, because a bare NOT LIKE would drop them too.
        If ReportFilters(9) = "N" Then
            SQLQUERY = SQLQUERY & "  and  ( t3 not like  'PDC'  or t3 is null )   "
        End If
        SQLQUERY = SQLQUERY & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(0)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " "
        ' Unless filter 8 is "Y", only vouchers with Approvalstatus = 0 or v40 <> 0 in Tran1 are
        ' kept. These are exactly the vouchers that do not get the "*" marker further down.
        If ReportFilters.Item(8) <> "Y" Then
            SQLQUERY = SQLQUERY & " and vchcode in (select vchcode from Tran1 where (Approvalstatus = 0 or v40 <> 0)) "
        End If


        ' The sort by date and then vchcode keeps all rows of one voucher together, which the
        ' vchcode_tmp comparison relies on.
        SQLQUERY = SQLQUERY & " and mastercode1 " & accgroupcond & " order by dated,vchcode,vchno,srno "

        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header2.Text = "From : " & ReportFilters.Item(0) & " To : " & ReportFilters.Item(1)
        ' The header shows the filter dates in the company date style when that tag is set,
        ' otherwise as dd-MM-yyyy.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header2.Text = "From : " & FormatReportDate(CDate(ReportFilters.Item(0))) & " To : " & FormatReportDate(CDate(ReportFilters.Item(1)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If

        Dim rs As ADODB.Recordset : rs = New ADODB.Recordset

        rs = QueryExecutor.RunSqlQueryReturn(SQLQUERY, 1)

        Dim lvitems As ListViewItem
        ' ProgressCounter starts at 1 so the first row already counts toward the bar.
        ProgressCounter = 1
        ' BeginUpdate stops the ListView repainting for every added item until EndUpdate after the
        ' loop.
        MastList.BeginUpdate()
        While rs.EOF = False

            ' Another action can set reportAbort while this loop runs, since the earlier DoEvents
            ' calls let the UI run. The loop checks the flag on every row and leaves the method at
            ' once.
            If ReportOptions.reportAbort = True Then
                Exit Sub
            End If

            ' The bar shows position as a percentage of RecordCount, rounded when assigned to
            ' Value. With 3 records it reads 33, 67 and 100.
            PrgressBar.Value = (ProgressCounter / rs.RecordCount * 100)

            ProgressCounter = ProgressCounter + 1
            ' The same buffer is reused for every line. Clearing it first stops text from the
            ' previous line reappearing. Index 0 is cleared separately because with s = 1 the
            ' shifted range starts at 1.
            BufferArray(0) = ""
            BufferArray(0 + s) = ""
            BufferArray(1 + s) = ""
            BufferArray(2 + s) = ""
            BufferArray(3 + s) = ""
            BufferArray(4 + s) = ""
            BufferArray(5 + s) = ""
            BufferArray(6 + s) = ""
            ' A voucher with v40 = 0 and a non-zero approval status is marked "*" in column 0 and
            ' drawn in maroon. This test is the negation of the approval filter used when filter 8
            ' is not "Y".
            If ReportFilters.Item(8) = "Y" Then
                If rs.Fields("Vchaproval").Value = 0 And rs.Fields("Vchaproval1").Value <> 0 Then
                    BufferArray(0) = "*"
                End If
            End If

            ' Only the first row of a voucher fills in its details and adds to the totals. A
            ' following row with the same vchcode becomes a blank line that still carries the
            ' voucher tag.
            If vchcode_tmp <> rs.Fields("vchcode").Value Then

                BufferArray(0 + s) = FormatReportDate(rs.Fields("dated").Value)
                BufferArray(1 + s) = rs.Fields("SeriesCode1").Value
                BufferArray(2 + s) = Trim(rs.Fields("vchno").Value)
                BufferArray(3 + s) = rs.Fields("FirstParty").Value

                ' The sign of v8 picks the amount column: zero or less goes to column 4+s,
                ' positive goes to 5+s. Each column's footer total is kept separately.
                If rs.Fields("v8").Value <= 0 Then
                    BufferArray(4 + s) = FormatAmount(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' The footer holds its running total as formatted text, seeded with 0 when
                    ' blank and parsed back with CDbl on each row. For example, "" becomes 0, then
                    ' 0 + 1500 is stored as formatted 1500, and a later 250 makes it 1750.
                    If Len(Trim(Throw_Total_Footer(4 + s))) = 0 Then
                        Throw_Total_Footer(4 + s) = CDbl(0)
                    End If
                    Throw_Total_Footer(4 + s) = FormatAmount(CDbl(Throw_Total_Footer(4 + s)) + CDbl(rs.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace) 'amount
                Else
                    BufferArray(5 + s) = FormatAmount(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(5 + s))) = 0 Then
                        Throw_Total_Footer(5 + s) = CDbl(0)
                    End If
                    Throw_Total_Footer(5 + s) = FormatAmount(CDbl(Throw_Total_Footer(5 + s)) + CDbl(rs.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace) 'amount
                End If


                ' A null short narration leaves the column empty instead of failing the string
                ' assignment.
                If IsDBNull(rs.Fields("ShortNar").Value) = False Then BufferArray(6 + s) = rs.Fields("ShortNar").Value

            Else
                BufferArray(0) = ""
                BufferArray(0 + s) = ""
                BufferArray(1 + s) = ""
                BufferArray(2 + s) = ""
                BufferArray(3 + s) = ""
                BufferArray(4 + s) = ""
                BufferArray(5 + s) = ""
                BufferArray(6 + s) = ""


            End If
            ' Remembering this row's vchcode lets the next row tell whether it starts a new
            ' voucher.
            vchcode_tmp = rs.Fields("vchcode").Value
            lvitems = New ListViewItem(BufferArray)
            If ReportFilters.Item(8) = "Y" Then
                If rs.Fields("Vchaproval").Value = 0 And rs.Fields("Vchaproval1").Value <> 0 Then
                    lvitems.ForeColor = Color.Maroon
                End If
            End If
            ' Every line of a voucher, including the detail lines added below, carries the same
            ' "vchcode;SeriesCode;vchtype;" tag. Selecting any of them therefore identifies the
            ' voucher.
            lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"

            MastList.Items.Add(lvitems)

            ' With filter 3 set to "Y", each non-empty narration becomes its own blue line in
            ' column 3+s under the voucher.
            If ReportFilters.Item(3) = "Y" Then

                BufferArray(0) = ""
                BufferArray(0 + s) = ""
                BufferArray(1 + s) = ""
                BufferArray(2 + s) = ""
                BufferArray(3 + s) = ""
                BufferArray(4 + s) = ""
                BufferArray(5 + s) = ""
                BufferArray(6 + s) = ""

                If Len(rs.Fields("nar1").Value) <> 0 Then

                    BufferArray(3 + s) = rs.Fields("nar1").Value
                    lvitems = New ListViewItem(BufferArray)
                    lvitems.ForeColor = Color.Blue
                    lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitems)
                End If
                If Len(rs.Fields("nar2").Value) <> 0 Then

                    BufferArray(3 + s) = rs.Fields("nar2").Value
                    lvitems = New ListViewItem(BufferArray)
                    lvitems.ForeColor = Color.Blue
                    lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitems)
                End If
            End If
            ' With filter 5 set to "Y", the voucher's tran2 rows of trantype 1 and 2 within the
            ' same date range are listed in chocolate. Trantype 1 rows are listed first, then
            ' trantype 2, each in srno order.
            If ReportFilters.Item(5) = "Y" Then
                Dim rsTran1 As ADODB.Recordset : rsTran1 = New Recordset
                SQLQUERY1 = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,v145,  v1, v2, v11,v3,trantype,v7 from tran2 "

                SQLQUERY1 = SQLQUERY1 & " where trantype in (1 , 2) and vchcode=" & rs.Fields("vchcode").Value & "  "

                SQLQUERY1 = SQLQUERY1 & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(0)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " "
                SQLQUERY1 = SQLQUERY1 & " order by trantype,srno"

                rsTran1 = QueryExecutor.RunSqlQueryReturn(SQLQUERY1, 1)
                Do While rsTran1.EOF = False

                    BufferArray(0) = ""
                    BufferArray(0 + s) = ""
                    BufferArray(1 + s) = ""
                    BufferArray(2 + s) = ""
                    BufferArray(3 + s) = ""
                    BufferArray(4 + s) = ""
                    BufferArray(5 + s) = ""
                    BufferArray(6 + s) = ""


                    If rsTran1.Fields("trantype").Value = 1 Then
                        ' Quantity v145 is always shown without its sign. A stored -5 prints as 5,
                        ' followed by the rate v2 and the value v11.
                        If rsTran1.Fields("v145").Value < 0 Then
                            BufferArray(3 + s) = rsTran1.Fields("ItemName").Value & " :       " & FormatAmount(rsTran1.Fields("v145").Value * -1, 2) & "      @        " & FormatAmount(rsTran1.Fields("v2").Value, 2) & "        =    " & FormatAmount(rsTran1.Fields("v11").Value, 2)
                        Else
                            BufferArray(3 + s) = rsTran1.Fields("ItemName").Value & " :       " & FormatAmount(rsTran1.Fields("v145").Value, 2) & "      @        " & FormatAmount(rsTran1.Fields("v2").Value, 2) & "        =    " & FormatAmount(rsTran1.Fields("v11").Value, 2)
                        End If
                    ElseIf rsTran1.Fields("trantype").Value = 2 Then
                        ' For trantype 2, v7 = 0 shows the name and v1 + v2. A non-zero v7 is also
                        ' shown as a percentage. When v1 + v2 is not above zero, v1 + (-v2) is
                        ' shown instead, so v1 = 0 and v2 = -50 prints 50.
                        If rsTran1.Fields("v7").Value = 0 Then
                            BufferArray(3 + s) = rsTran1.Fields("ItemName").Value & "  =  " & FormatAmount(rsTran1.Fields("v1").Value + rsTran1.Fields("v2").Value, 2)
                        ElseIf rsTran1.Fields("v7").Value <> 0 Then
                            If (rsTran1.Fields("v1").Value + rsTran1.Fields("v2").Value) > 0 Then
                                BufferArray(3 + s) = rsTran1.Fields("ItemName").Value & "       @   " & FormatAmount(rsTran1.Fields("v7").Value, 2) & "  %     =  " & FormatAmount(rsTran1.Fields("v1").Value + rsTran1.Fields("v2").Value, 2)
                            Else
                                BufferArray(3 + s) = rsTran1.Fields("ItemName").Value & "       @   " & FormatAmount(rsTran1.Fields("v7").Value, 2) & "  %     =  " & FormatAmount(rsTran1.Fields("v1").Value + (rsTran1.Fields("v2").Value * -1), 2)
                            End If
                        End If

                    End If

                    lvitems = New ListViewItem(BufferArray)
                    lvitems.ForeColor = Color.Chocolate
                    lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitems)
                    rsTran1.MoveNext()
                Loop
                ' One summary line per voucher-and-date group holds the summed trantype 1 quantity
                ' and the tran1 amount. No line appears when the voucher has no trantype 1 rows.
                Dim rsTran1total As ADODB.Recordset : rsTran1total = New Recordset
                SQLQUERY1 = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode  and Dated = tran2.Dated) as amount from tran2 "

                SQLQUERY1 = SQLQUERY1 & " where trantype = 1 and vchcode=" & rs.Fields("vchcode").Value & "  "

                SQLQUERY1 = SQLQUERY1 & " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(0)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & " "
                SQLQUERY1 = SQLQUERY1 & " group by vchcode , Dated "
                rsTran1total = QueryExecutor.RunSqlQueryReturn(SQLQUERY1, 1)
                Do While rsTran1total.EOF = False


                    BufferArray(0) = ""
                    BufferArray(0 + s) = ""
                    BufferArray(1 + s) = ""
                    BufferArray(2 + s) = ""
                    BufferArray(3 + s) = ""
                    BufferArray(4 + s) = ""
                    BufferArray(5 + s) = ""
                    BufferArray(6 + s) = ""

                    ' The total quantity is also shown without sign: a sum of -12 prints as 12.
                    If rsTran1total.Fields("totalqty").Value > 0 Then
                        BufferArray(3 + s) = "**** Total Qty = " & FormatQuantity(rsTran1total.Fields("totalqty").Value, InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(rsTran1total.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    Else
                        BufferArray(3 + s) = "**** Total Qty = " & FormatQuantity(rsTran1total.Fields("totalqty").Value * -1, InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(rsTran1total.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    End If

                    lvitems = New ListViewItem(BufferArray)
                    lvitems.ForeColor = Color.Chocolate
                    lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitems)
                    rsTran1total.MoveNext()
                Loop

            End If


            ' With filter 6 set to "Y", each masteropening row for the voucher becomes a line.
            ' This query has no date limit.
            If ReportFilters.Item(6) = "Y" Then
                Dim rsChq As ADODB.Recordset : rsChq = New Recordset
                Dim amount As Object
                SQLQUERY1 = "select method,refno,amount,duedate,dc from masteropening "

                SQLQUERY1 = SQLQUERY1 & " where  vchcode=" & rs.Fields("vchcode").Value & "  "

                rsChq = QueryExecutor.RunSqlQueryReturn(SQLQUERY1, 1)
                Do While rsChq.EOF = False

                    BufferArray(0) = ""
                    BufferArray(0 + s) = ""
                    BufferArray(1 + s) = ""
                    BufferArray(2 + s) = ""
                    BufferArray(3 + s) = ""
                    BufferArray(4 + s) = ""
                    BufferArray(5 + s) = ""
                    BufferArray(6 + s) = ""

                    ' dc = 1 shows the amount with " Dr.", and dc = 2 shows it negated with "
                    ' Cr.". Any other dc leaves the 0 set here.
                    amount = 0
                    If rsChq.Fields("dc").Value = 1 Then
                        amount = FormatAmount(rsChq.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                    ElseIf rsChq.Fields("dc").Value = 2 Then
                        amount = FormatAmount(rsChq.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                    End If

                    BufferArray(3 + s) = rsChq.Fields("method").Value & " :" & rsChq.Fields("refno").Value & "     Amt. " & amount & "     Due Date : " & Format(rsChq.Fields("duedate").Value, "dd-MM-yyyy")

                    lvitems = New ListViewItem(BufferArray)
                    lvitems.ForeColor = Color.CornflowerBlue
                    lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvitems)

                    rsChq.MoveNext()
                Loop
            End If
            ' With filter 4 set to "Y", each masteroptional row for the voucher's series names a
            ' vchotherinfo column "op" plus its srno. Each value found for the voucher is listed
            ' under that caption in brown.
            If ReportFilters.Item(4) = "Y" Then
                Dim rsOther As ADODB.Recordset : rsOther = New Recordset
                Dim opt As ADODB.Recordset
                Dim optname As String

                SQLQUERY1 = "select srno,caption  from  masteroptional"

                SQLQUERY1 = SQLQUERY1 & " where  mastercode=" & rs.Fields("SeriesCode").Value & "  "

                rsOther = QueryExecutor.RunSqlQueryReturn(SQLQUERY1, 1)
                optname = "aaaaaaaaaa"
                Do While rsOther.EOF = False

                    BufferArray(0) = ""
                    BufferArray(0 + s) = ""
                    BufferArray(1 + s) = ""
                    BufferArray(2 + s) = ""
                    BufferArray(3 + s) = ""
                    BufferArray(4 + s) = ""
                    BufferArray(5 + s) = ""
                    BufferArray(6 + s) = ""

                    ' The column name is built from srno, so srno 3 reads column op3 from
                    ' vchotherinfo.
                    optname = "op" & rsOther.Fields("srno").Value

                    opt = New Recordset
                    SQLQUERY1 = "select " & optname & " as opt from  vchotherinfo"

                    SQLQUERY1 = SQLQUERY1 & " where  vchcode=" & rs.Fields("vchcode").Value & "  "

                    opt = QueryExecutor.RunSqlQueryReturn(SQLQUERY1, 1)

                    Do While opt.EOF = False
                        BufferArray(3 + s) = rsOther.Fields("caption").Value & " : " & opt.Fields("opt").Value

                        lvitems = New ListViewItem(BufferArray)
                        lvitems.ForeColor = Color.Brown
                        lvitems.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvitems)
                        opt.MoveNext()
                    Loop
                    rsOther.MoveNext()
                Loop

            End If

            rs.MoveNext()
        End While
        MastList.EndUpdate()

        ' The footer legend explains the "*" marker only when unapproved vouchers were included.
        If ReportFilters.Item(8) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Voucher"
            Lbl_Footer3.ForeColor = Color.Maroon
        End If

        ' On normal completion the same end flags are set as when a reload is refused, and the
        ' progress bar is hidden.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
