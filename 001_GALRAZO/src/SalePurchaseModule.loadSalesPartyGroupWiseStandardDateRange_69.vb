' Builds a party-wise sales report for a date range inside a ListView. A first query lists every
' party code (v80) found on trantype 1, vchtype 9 rows of tran2. For each party a second query
' sums quantities, amounts, voucher counts and GST for vchtype 9 and vchtype 3 rows dated inside
' the range. The mode in ReportFilters(7) and the Y switches in ReportFilters(5), (8) and (9)
' decide both the columns created up front and the cells written for each row, so the two parts
' must stay in step. Running column totals collect in Throw_Total_Footer, and the shared flags
' AppGlobals.reportAbort and AppGlobals.tmpentercnt tie the method to its caller.
Imports GALRAZO.CommonModule
Imports GALRAZO.ModuleConstant
Imports GALRAZO.SalePurchaseConstant
Imports ADODB

Partial Public Class SalePurchaseModule

    ''' <summary>
    ''' Fills the passed controls in place. ReportFilters is read by index: 2 and 3 are the from and
    ''' to dates, 7 is the report mode, 5, 8 and 9 switch the amount, voucher-count and GST columns,
    ''' and 0 to 9 are all copied into each row's Tag. ReportReload is set to True by this method so
    ''' the caller can see that a load has started.
    ''' </summary>
    Public Sub loadSalesPartyGroupWiseStandardDateRange_69(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tmpcnt As Long
        ' When the refresh box is checked and ReportReload already says a load happened, the call
        ' only raises the abort and completion flags, hides the progress bar and pumps the message
        ' queue. The same trigger therefore stops the report instead of starting a second listing.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work so the guard above catches the next call.
        ReportReload = True
        LableHading.Text = "Party Wise Sales (Date Range)"
        ' Items and columns are both cleared because the column set differs by mode; stale columns
        ' would shift every cell written below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Throw_Total_Footer is passed along with the labels; the totals below treat any blank
        ' entry as zero, so they do not depend on it being pre-filled.
        ReportHeaderSetting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Column order here is the exact order cells are written into StrArr in the matching
        ' branch further down; adding, removing or reordering a column needs the same change
        ' there.
        MastList.Columns.Add("Account Name", 330, Windows.Forms.HorizontalAlignment.Left)
        ' Sales Only and Sales Return Only show one side, Net Sale shows the two sides combined,
        ' and Sales And Sales Return shows both sides and the net next to each other. Any other
        ' value leaves only the Account Name column and adds no rows later.
        If ReportFilters(7) = "Sales Only" Then
            MastList.Columns.Add("Sale Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Sale Amt", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("GST Amt", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of vch", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters(7) = "Sales Return Only" Then
            MastList.Columns.Add("Sale Return Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Sale Return Amt", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("GST Amt", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of vch", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters(7) = "Net Sale" Then
            MastList.Columns.Add("Nett Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Nett Amt", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("GST Amt", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of vch(Sale)", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters(7) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sale Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Return Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sales Qty", 100, Windows.Forms.HorizontalAlignment.Right)
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Sale Amt", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Return Amt", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sales Amt", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("GST Amt", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("No. of vch(Sale)", 100, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch(Sale Return)", 100, Windows.Forms.HorizontalAlignment.Right)
            End If
        End If
        ' Details view is needed for the columns to show at all.
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' One buffer is reused for every row; only its first sixteen entries are blanked per row,
        ' which covers the ten cells of the widest layout.
        Dim StrArr(150) As String
        Dim mastlistvwItem As ListViewItem
        Dim ctr As Integer = 0, pname As String = "", paddress As String = ""
        Dim sqty As Double = 0, sAmt As Double = 0, sVch As Double = 0, sreturnqty As Double = 0, sReturnAmt As Double = 0, sReturnVch As Double = 0
        Dim Sgst1 As Double = 0, Sgsttot As Double = 0
        Dim SReturngst1 As Double = 0
        Dim nqty As Double = 0, namt As Double = 0, nVch As Double = 0, Nvchtype As String = ""
        Dim zerogst As Integer = 0
        Dim tmprate As Double = 0, HsnOld As Double = -9.9999

        ' The company date setting picks the header format: the English setting goes through
        ' ConvertDateTimeIntoString, otherwise the filter values are parsed with CDate and shown
        ' as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = englishDate Then
            Lbl_Header3.Text = "From : " & ConvertDateTimeIntoString(ReportFilters(2)) & " To : " & ConvertDateTimeIntoString(ReportFilters(3))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If

        Dim strsql As String
        Dim mRs As ADODB.Recordset
        Dim mRs1 As ADODB.Recordset
        ' Lists each distinct party code with any trantype 1, vchtype 9 row, with its name from
        ' master1, sorted by name. No date filter applies here, so a party whose sales all lie
        ' outside the range is still visited and then dropped when the per-party query returns
        ' nothing. A party without such a row is never visited.
        strsql = " select * from(select  v80,(select name from master1 as m where m.code=tran2.v80) as pname from tran2 where trantype=1 and vchtype=9 group by v80) as v  order by pname"
        mRs = New ADODB.Recordset
        mRs = dbExe.RunSqlQueryReturn(strsql, 1)
        tmpcnt = 1
        Do While Not mRs.EOF
            ' Abort is polled once per party, and the recordset is closed before leaving so no
            ' cursor stays open.
            If AppGlobals.reportAbort = True Then
                mRs.Close()
                Exit Sub
            End If
            ' Progress is the share of parties processed so far: with 4 parties tmpcnt runs 1 to 4
            ' and the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = (tmpcnt / mRs.RecordCount) * 100
            tmpcnt = tmpcnt + 1
            StrArr(0) = ""
            StrArr(1) = ""
            StrArr(2) = ""
            StrArr(3) = ""
            StrArr(4) = ""
            StrArr(5) = ""
            StrArr(6) = ""
            StrArr(7) = ""
            StrArr(8) = ""
            StrArr(9) = ""
            StrArr(10) = ""
            StrArr(11) = ""
            StrArr(12) = ""
            StrArr(13) = ""
            StrArr(14) = ""
            StrArr(15) = ""
            '----------------------
            pname = ""
            paddress = ""
            ctr = 0
            ' A party code without a master1 name gets an empty account name.
            If Not IsDBNull(mRs("pname").Value) Then
                pname = mRs("pname").Value
            End If
            'item
            strsql = "  select  "
            strsql = strsql & "  (select  sum(v145) from tran2 where   v80=" & mRs("v80").Value & " and vchtype=9"
            strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
            strsql = strsql & "  ) as saleqty"

            ' Amount, voucher-count and GST subqueries exist only when their switch is Y. The
            ' reads below test the same switches, so no field is requested under an alias the
            ' query did not produce.
            If ReportFilters(5) = "Y" Then
                strsql = strsql & "  ,(select  sum(v151) from tran2 where   v80=" & mRs("v80").Value & " and vchtype=9"
                strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                strsql = strsql & "  ) as saleAmt"
            End If

            strsql = strsql & "  ,(select  sum(v145) from tran2 where v80=" & mRs("v80").Value & " and vchtype=3"
            strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
            strsql = strsql & "  ) as sReturnqty"

            If ReportFilters(5) = "Y" Then
                strsql = strsql & "  ,(select  sum(v151) from tran2 where v80=" & mRs("v80").Value & " and vchtype=3"
                strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                strsql = strsql & "  ) as sReturnAmt"
            End If

            If ReportFilters(8) = "Y" Then
                ' Voucher counts use count(vchcode) over matching tran2 rows, so a voucher spread
                ' over several rows counts once per row.
                strsql = strsql & "  ,(select  count(vchcode) from tran2 where v80=" & mRs("v80").Value & " and vchtype=9"
                strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                strsql = strsql & "  ) as SaleVch"


                strsql = strsql & "  ,(select  count(vchcode) from tran2 where v80=" & mRs("v80").Value & " and vchtype=3"
                strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                strsql = strsql & "  ) as SReturnVch"

            End If

            If ReportFilters(9) = "Y" Then
                ' GST for each side sums igstamt, cgstamt and sgstamt from GSTSummary rows whose
                ' partycode matches this party, split by vchtype 9 and 3 within the same dates.
                strsql = strsql & "  ,(select  sum(igstamt+cgstamt+sgstamt) from GSTSummary as g where g.partycode=tran2.v80 and v80=" & mRs("v80").Value & "  and vchtype=9"
                strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                strsql = strsql & " ) as Salegst1"

                strsql = strsql & " ,(select  sum(igstamt+cgstamt+sgstamt) from GSTSummary as g where g.partycode=tran2.v80 and v80=" & mRs("v80").Value & "  and vchtype=3"
                strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
                strsql = strsql & "  ) as SReturngst1"

            End If


            ' The outer FROM keeps this party's trantype 1 rows in the range and groups by v80.
            ' The result has one row when such rows exist and none otherwise. With none, the inner
            ' loop is skipped and the party gets no line in any mode.
            strsql = strsql & "  from tran2 where trantype=1 and v80=" & mRs("v80").Value & ""
            strsql = strsql & "   and dated >= " & FormatDateTime(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & FormatDateTime(CDate(ReportFilters(3)), 0, False) & ""
            strsql = strsql & "  group by v80"

            mRs1 = New ADODB.Recordset
            mRs1 = dbExe.RunSqlQueryReturn(strsql, 1)
            ' Given the grouping by v80, this loop runs at most once per party.
            Do While Not mRs1.EOF
                If AppGlobals.reportAbort = True Then
                    mRs1.Close()
                    mRs.Close()
                    Exit Sub
                End If
                StrArr(0) = ""
                StrArr(1) = ""
                StrArr(2) = ""
                StrArr(3) = ""
                StrArr(4) = ""
                StrArr(5) = ""
                StrArr(6) = ""
                StrArr(7) = ""
                StrArr(8) = ""
                StrArr(9) = ""
                StrArr(10) = ""
                StrArr(11) = ""
                StrArr(12) = ""
                StrArr(13) = ""
                StrArr(14) = ""
                StrArr(15) = ""
                ctr = 0
                ' Every total is zeroed here so nothing carries over from the previous party, and
                ' values whose switch is off stay at zero.
                sqty = 0 : sAmt = 0 : sVch = 0 : sreturnqty = 0 : sReturnAmt = 0 : sReturnVch = 0 : nqty = 0 : namt = 0 : nVch = 0 : Sgst1 = 0 : SReturngst1 = 0 : Sgsttot = 0
                tmprate = 0
                ' A subquery sum comes back as DBNull when no row matches, so each read falls back
                ' to the zero set above.
                If Not IsDBNull(mRs1("saleqty").Value) Then
                    sqty = mRs1("saleqty").Value

                End If
                If ReportFilters(5) = "Y" Then
                    If Not IsDBNull(mRs1("saleAmt").Value) Then
                        sAmt = mRs1("saleAmt").Value
                    End If
                End If

                If ReportFilters(8) = "Y" Then
                    If Not IsDBNull(mRs1("SaleVch").Value) Then
                        sVch = mRs1("SaleVch").Value
                    End If
                End If
                If Not IsDBNull(mRs1("sReturnqty").Value) Then
                    sreturnqty = mRs1("sReturnqty").Value
                End If
                If ReportFilters(5) = "Y" Then
                    If Not IsDBNull(mRs1("sReturnAmt").Value) Then
                        sReturnAmt = mRs1("sReturnAmt").Value
                    End If
                End If
                If ReportFilters(8) = "Y" Then
                    If Not IsDBNull(mRs1("SReturnVch").Value) Then
                        sReturnVch = mRs1("SReturnVch").Value
                    End If
                End If

                If ReportFilters(9) = "Y" Then
                    If Not IsDBNull(mRs1("Salegst1").Value) Then
                        Sgst1 = mRs1("Salegst1").Value
                    End If
                    If Not IsDBNull(mRs1("SReturngst1").Value) Then
                        SReturngst1 = mRs1("SReturngst1").Value
                    End If
                    ' Combined GST is the plain sum of both sides: for example, sale GST -18 and
                    ' return GST 3.6 give -14.4, and the Net and combined modes then show 14.4
                    ' after flipping the sign.
                    Sgsttot = Sgst1 + SReturngst1
                End If

                ' Quantities are added, not subtracted, and the net is negated for display like
                ' the sale quantity: saleqty -10 and sReturnqty 2 give nqty -8, shown as 8.
                ' Amounts are subtracted instead: saleAmt 1000 and sReturnAmt 200 give namt 800.
                nqty = sqty + sreturnqty
                If ReportFilters(5) = "Y" Then
                    namt = sAmt - sReturnAmt
                End If
                If ReportFilters(8) = "Y" Then
                    nVch = sVch - sReturnVch
                End If

                ' Each branch writes cells left to right with ctr as the column index. The same
                ' index picks the footer total, so each cell and its total stay aligned with the
                ' header columns.
                If ReportFilters(7) = "Sales Only" Then
                    ' A row appears only when both quantity and amount are nonzero. When amounts
                    ' are off, only the quantity is tested.
                    If sqty <> 0 And (sAmt <> 0 Or ReportFilters(5) <> "Y") Then
                        StrArr(ctr) = pname
                        ctr = ctr + 1
                        ' Sale quantity is shown with its sign flipped, and the footer total adds
                        ' up the same flipped value.
                        StrArr(ctr) = convert2decimal(sqty * (-1), 2)
                        ' A blank footer slot is seeded with 0 before the first addition, so the
                        ' running sum starts from zero instead of converting an empty string.
                        If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                            Throw_Total_Footer(ctr) = 0
                        End If
                        ' The running total is rounded to two places after every addition and
                        ' stored back into the array.
                        Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (sqty * (-1)), 2)
                        ctr = ctr + 1
                        If ReportFilters(5) = "Y" Then
                            StrArr(ctr) = convert2decimal(sAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                                Throw_Total_Footer(ctr) = 0
                            End If
                            Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + sAmt, 2)
                            ctr = ctr + 1
                        End If
                        If ReportFilters(9) = "Y" Then
                            StrArr(ctr) = convert2decimal(Sgst1 * (-1), 2)
                            If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                                Throw_Total_Footer(ctr) = 0
                            End If
                            Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (Sgst1 * (-1)), 2)
                            ctr = ctr + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            ' Voucher counts fill a cell but are never added to a footer total.
                            StrArr(ctr) = sVch
                            ctr = ctr + 1
                        End If
                        ' The whole buffer becomes the item: the first entry is the row text and
                        ' the rest become subitems. Entries past the last column are not
                        ' displayed.
                        mastlistvwItem = New ListViewItem(StrArr)
                        ' Tag is a semicolon-separated record: a fixed report key, ReportFilters 0
                        ' through 9, then the party code, with a trailing semicolon. Anything that
                        ' splits it relies on this field order.
                        mastlistvwItem.Tag = "SalesPartyGroupWiseStandardDateRange2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & mRs.Fields("v80").Value & ";"
                        MastList.Items.Add(mastlistvwItem)
                    End If
                ElseIf ReportFilters(7) = "Sales Return Only" Then
                    ' A row appears only when both return quantity and return amount are nonzero.
                    ' When amounts are off, only the return quantity is tested.
                    If sreturnqty <> 0 And (sReturnAmt <> 0 Or ReportFilters(5) <> "Y") Then
                        StrArr(ctr) = pname
                        ctr = ctr + 1
                        ' Return quantity is shown as stored, without the sign flip used for
                        ' sales.
                        StrArr(ctr) = convert2decimal(sreturnqty, 2)
                        If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                            Throw_Total_Footer(ctr) = 0
                        End If
                        Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (sreturnqty), 2)
                        ctr = ctr + 1
                        If ReportFilters(5) = "Y" Then
                            StrArr(ctr) = convert2decimal(sReturnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                                Throw_Total_Footer(ctr) = 0
                            End If
                            Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + sReturnAmt, 2)
                            ctr = ctr + 1
                        End If
                        If ReportFilters(9) = "Y" Then
                            ' Only the return-side GST appears in this mode, with its sign
                            ' unchanged.
                            StrArr(ctr) = convert2decimal(SReturngst1, 2)
                            If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                                Throw_Total_Footer(ctr) = 0
                            End If
                            Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (SReturngst1), 2)
                            ctr = ctr + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            StrArr(ctr) = sReturnVch
                            ctr = ctr + 1

                        End If
                        mastlistvwItem = New ListViewItem(StrArr)
                        mastlistvwItem.Tag = "SalesPartyGroupWiseStandardDateRange2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & mRs.Fields("v80").Value & ";"
                        MastList.Items.Add(mastlistvwItem)
                    End If
                ElseIf ReportFilters(7) = "Net Sale" Then
                    ' Net Sale adds a row for every party that reaches this point, even when all
                    ' values are zero, unlike the two single-side modes.
                    StrArr(ctr) = pname
                    ctr = ctr + 1
                    StrArr(ctr) = convert2decimal(nqty * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                        Throw_Total_Footer(ctr) = 0
                    End If
                    Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (nqty * (-1)), 2)
                    ctr = ctr + 1
                    If ReportFilters(5) = "Y" Then
                        StrArr(ctr) = convert2decimal(namt, 2)
                        If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                            Throw_Total_Footer(ctr) = 0
                        End If
                        Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + namt, 2)
                        ctr = ctr + 1
                    End If
                    If ReportFilters(9) = "Y" Then
                        ' Net and combined modes show both sides' GST together, with the sign
                        ' flipped like the quantities.
                        StrArr(ctr) = convert2decimal(Sgsttot * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                            Throw_Total_Footer(ctr) = 0
                        End If
                        Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (Sgsttot * (-1)), 2)
                        ctr = ctr + 1
                    End If
                    If ReportFilters(8) = "Y" Then
                        ' The voucher cell in Net Sale holds the sale voucher count, matching its
                        ' No. of vch(Sale) header.
                        StrArr(ctr) = sVch
                        ctr = ctr + 1
                    End If
                    mastlistvwItem = New ListViewItem(StrArr)
                    mastlistvwItem.Tag = "SalesPartyGroupWiseStandardDateRange2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & mRs.Fields("v80").Value & ";"
                    MastList.Items.Add(mastlistvwItem)
                ElseIf ReportFilters(7) = "Sales And Sales Return" Then
                    ' Cells follow the header order: three quantities, then three amounts when
                    ' enabled, then combined GST, then the sale and return voucher counts.
                    StrArr(ctr) = pname
                    ctr = ctr + 1
                    StrArr(ctr) = convert2decimal(sqty * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                        Throw_Total_Footer(ctr) = 0
                    End If
                    Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (sqty * (-1)), 2)
                    ctr = ctr + 1
                    StrArr(ctr) = convert2decimal(sreturnqty, 2)
                    If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                        Throw_Total_Footer(ctr) = 0
                    End If
                    Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + sreturnqty, 2)
                    ctr = ctr + 1
                    StrArr(ctr) = convert2decimal(nqty * (-1), 2)
                    If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                        Throw_Total_Footer(ctr) = 0
                    End If
                    Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (nqty * (-1)), 2)
                    ctr = ctr + 1
                    If ReportFilters(5) = "Y" Then
                        StrArr(ctr) = convert2decimal(sAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                            Throw_Total_Footer(ctr) = 0
                        End If
                        Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + sAmt, 2)
                        ctr = ctr + 1
                        StrArr(ctr) = convert2decimal(sReturnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                            Throw_Total_Footer(ctr) = 0
                        End If
                        Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + sReturnAmt, 2)
                        ctr = ctr + 1
                        StrArr(ctr) = convert2decimal(namt, 2)
                        If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                            Throw_Total_Footer(ctr) = 0
                        End If
                        Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + namt, 2)
                        ctr = ctr + 1
                    End If
                    If ReportFilters(9) = "Y" Then
                        StrArr(ctr) = convert2decimal(Sgsttot * (-1), 2)
                        If Len(Trim(Throw_Total_Footer(ctr))) = 0 Then
                            Throw_Total_Footer(ctr) = 0
                        End If
                        Throw_Total_Footer(ctr) = convert2decimal(Throw_Total_Footer(ctr) + (Sgsttot * (-1)), 2)
                        ctr = ctr + 1
                    End If
                    If ReportFilters(8) = "Y" Then
                        StrArr(ctr) = sVch
                        ctr = ctr + 1
                        StrArr(ctr) = sReturnVch
                        ctr = ctr + 1
                    End If
                    mastlistvwItem = New ListViewItem(StrArr)
                    mastlistvwItem.Tag = "SalesPartyGroupWiseStandardDateRange2" & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & mRs.Fields("v80").Value & ";"
                    MastList.Items.Add(mastlistvwItem)
                End If
                mRs1.MoveNext()
            Loop
            ' The per-party recordset is closed on each pass, so only one inner cursor is open at
            ' a time.
            mRs1.Close()

            mRs.MoveNext()
        Loop
        mRs.Close()

        ' On completion the same flags as the stop path are raised and the progress bar is hidden.
        ' Because reportAbort is left True, a later run exits at its first poll unless the flag is
        ' cleared before the call.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()
    End Sub
End Class
