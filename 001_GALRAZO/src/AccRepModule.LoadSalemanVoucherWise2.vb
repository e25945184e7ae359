' Builds a salesman-wise voucher listing with commission figures in a ListView, driven by the
' ReportFilters array and the salesman settings in AccountSettings. A first query picks the rows
' to report on. With ReportFilters(8) = ALL that is one row per salesman code per voucher, taken
' from the three salesman slots of Tran2; otherwise it is the list of masters of type 19. For each
' accepted row, a second query fetches that voucher's or that salesman's transaction rows, with
' bill, taxable, salesman-amount and commission figures. Each result row becomes one ListView
' item, and its numeric cells are also added into the caller's Throw_Total_Footer array at the
' same column index. The shared ReportOptions flags and the ByRef ReportReload flag coordinate
' cancellation and reloads with the caller.
Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Public Class AccRepModule
#Region " Voucher Type Wise Option Report "

    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the salesman scope (ALL, GROUP or ONE) and 1
    ''' is its name. Indexes 2 and 3 are the from and to dates. Index 4 is a Y flag that admits
    ''' voucher type codes 3 and 10. Index 5 is a Y flag for the quantity subquery, and 6 picks
    ''' Main, Sub or the third quantity field. Index 7 is the voucher kind (SALE, PURCHASE, RECEIPT,
    ''' PAYMENT or ALL), and 8 is the salesman slot (ALL, SaleMan 1, SaleMan 2 or SaleMan 3).
    ''' </summary>
    Public Sub LoadSalemanVoucherWise2(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' When the refresh box is checked and a previous call has already set ReportReload, this
        ' call does no work. It only raises the same finish flags as a normal run, hides the
        ' progress bar and returns, so the list already shown stays as it is.
        If RefreshReport.Checked And ReportReload Then
            ReportOptions.tmpEntercnt = True
            ReportOptions.ReportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ' ReportReload is passed ByRef, so setting it here is seen by the caller and arms the
            ' early exit above for the next call made with RefreshReport checked.
            ReportReload = True
        End If

        LableHading.Text = "Salesman Wise"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' This call receives the header and footer labels and the footer totals array before any
        ' column is added to the list.
        call_Condensed_Columns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Fixed columns 0 to 9 must keep this order, because the row loop writes cells by a
        ' running index: salesman, profile, party, date, voucher number, type, bill, taxable,
        ' salesman amount, then commission basis.
        MastList.Columns.Add("Saleman Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Profile", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 240, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("VchType", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Bill Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Taxable Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Comm. Basis", 100, HorizontalAlignment.Right)
        ' The commission columns depend on ReportFilters(7). A single kind adds one column at
        ' index 10. Any other value, ALL included, adds four columns at 10 to 13 in sale,
        ' purchase, receipt, payment order, matching the branches that fill the commission cells
        ' further down.
        If ReportFilters(7) = "SALE" Then
            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
        ElseIf ReportFilters(7) = "PURCHASE" Then
            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
        ElseIf ReportFilters(7) = "RECEIPT" Then
            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
        ElseIf ReportFilters(7) = "PAYMENT" Then
            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Comm. Amount(Sales)", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. Amount(Purc.)", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. Amount(Receipt)", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. Amount(Payment)", 150, HorizontalAlignment.Right)
        End If

        Dim PrgressCnt As Long
        ' RowItmStr has 29 slots (0 to 28), more than the at most 14 columns that get filled. It
        ' is reused for every detail row and cleared before each one.
        Dim RowItmStr(28) As String
        CreateColumn("SalemanVoucherWise", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Header 4 shows the salesman scope. For any other value of ReportFilters(0), the label
        ' keeps whatever text it already had.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Salesman Name : All Salesman "
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Salesman Group :  " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Salesman Name  :  " & ReportFilters(1)
        End If
        ' Dates go through ProperDateFormat when the company date type is CmpDateTypeEngSh.
        ' Otherwise they are parsed with CDate and printed as day-month-year, so the filter
        ' strings must be parseable as dates.
        If ReportOptions.Comp_CompanyDateType = CmpDateTypeEngSh Then
            Lbl_Header5.Text = "From : " & ProperDateFormat(ReportFilters(2)) & " To : " & ProperDateFormat(ReportFilters(3))
        Else
            Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If

        Dim Masterstr As String

        ' Masterstr is the running cell index used for both RowItmStr and Throw_Total_Footer. It
        ' is declared as String and holds numbers that VB converts at each use as an index or in
        ' an addition.
        Masterstr = 0
        ' Vchstr lists the master types a salesman's profile master may have in the ALL query.
        ' Type 117 is always included; 118 is added when two salesmen are configured, and both 118
        ' and 119 when there are three. Any other count leaves only 117.
        Dim Vchstr As String = "117"
        If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then Vchstr = "117,118"
        If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 3 Then Vchstr = "117,118,119"

        Dim VCD As String
        Dim qty As String

        Dim lastcode As Int64
        Dim ExtraCond As String
        Dim CommField As String
        Dim lco As Int32

        Dim Commperc As Double
        Dim Commbasis As Double
        Dim amt As Double
        Dim spamt As Double
        Dim outstanding As Double
        ' lastcode starts at a large negative sentinel, so the first detail row's vchcode differs
        ' from it and that row prints its voucher details. It is updated after every row.
        lastcode = -99999999999999
        qty = ""

        ' ExtraCond is appended to both query levels. With ALL, type codes 12, 13, 26, 27, 31 and
        ' 32 are always excluded, and 3 and 10 are also excluded unless ReportFilters(4) is Y.
        If ReportFilters(7) = "ALL" Then
            If ReportFilters(4) <> "Y" Then
                ExtraCond = " and vchtype not in (12,13,26,27,31,32,3,10)"
            Else
                ExtraCond = " and vchtype not in (12,13,26,27,31,32)"
            End If
        Else
            ' With flag 4 set to Y, SALE takes codes 3 and 9 and PURCHASE takes 10 and 2; without
            ' it, they take only 9 or 2. RECEIPT (14) and PAYMENT (19) are the same either way. If
            ' ReportFilters(7) matches no branch, ExtraCond stays Nothing, which VB concatenates
            ' as an empty string, so no voucher-type test is added.
            If ReportFilters(4) = "Y" Then
                If ReportFilters(7) = "SALE" Then
                    ExtraCond = " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters(7) = "PURCHASE" Then
                    ExtraCond = " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters(7) = "RECEIPT" Then
                    ExtraCond = " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters(7) = "PAYMENT" Then
                    ExtraCond = " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                End If
            Else
                If ReportFilters(7) = "SALE" Then
                    ExtraCond = " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters(7) = "PURCHASE" Then
                    ExtraCond = " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters(7) = "RECEIPT" Then
                    ExtraCond = " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                ElseIf ReportFilters(7) = "PAYMENT" Then
                    ExtraCond = " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                End If
            End If
        End If

        Dim Sql As String
        ' With ReportFilters(8) = ALL, the first query already yields salesman and voucher pairs.
        ' Otherwise it yields salesman masters, and the per-row query later selects each one's
        ' vouchers.
        If ReportFilters(8) = "ALL" Then
            Dim Dsql As String
            ' The three Tran2 salesman slots V84, V85 and V86 are stacked with UNION ALL, keeping
            ' only values above zero. A union takes its column names from the first select, so the
            ' slot value is called V84 from here on. For example, a voucher line with V84=501 and
            ' V86=733 yields two rows, one per salesman code.
            Dsql = "Select  V84,SeriesCode,VchNo,VchCode,vchtype,code,Dated,Name  as pname,v8 from ("
            Dsql &= " Select V84,SeriesCode,VchNo,VchCode,Dated,vchtype From Tran2 where TranType=1 and V84>0"
            Dsql &= " UnIon All"
            Dsql &= " Select V85,SeriesCode,VchNo,VchCode,Dated,vchtype From Tran2 where TranType=1 and V85>0"
            Dsql &= " Union All"
            Dsql &= " Select V86,SeriesCode,VchNo,VchCode,Dated,vchtype From Tran2 where TranType=1 and V86>0"
            ' The slot value is joined to master1 as the salesman. With a left join, a value that
            ' has no master gets null name, code and v8, and the v8 IN test below then drops that
            ' row.
            Dsql &= " ) as rpt left join master1 on master1.code=rpt.v84  "
            Dsql &= " where dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & ExtraCond
            ' Keeps only salesmen whose v8 points at a master whose type is one of those in
            ' Vchstr.
            Dsql &= " and v8 in ( select code from master1 where mastertype in (" & Vchstr & ")) "
            ' Grouping on every selected column removes duplicates, such as the same salesman
            ' appearing on several Tran2 lines of one voucher. Ordering by Dated and then VchCode
            ' keeps each voucher's salesman rows together. Because lastcode carries across outer
            ' rows, a voucher listed for a second salesman shows its voucher details only on the
            ' first of them.
            Dsql &= " Group BY V84,VchNo,VchCode,Dated,vchtype,Name,code,v8,SeriesCode   order by Dated,VchCode,SeriesCode,name"
            Sql = Dsql
        Else
            Dim DsubSql As String
            ' The non-ALL path lists masters of type 19 with their name as pname, their v8, and
            ' the name of the master v8 points at as profile1. Ordering by pname sets the order of
            ' the salesman blocks in the list.
            DsubSql = "select * from(select code,name as pname,v8,(select name from master1 as m where m.code=master1.v8) as profile1 from master1 where mastertype=19 "
            ' ONE narrows the list to the single master whose name is in ReportFilters(1); the
            ' code is spliced in unquoted. GROUP adds no condition here, so it lists every type 19
            ' master.
            If ReportFilters(0) = "ONE" Then DsubSql = DsubSql & " and code=" & MasterData.MasterName2Code(ReportFilters(1), 19, 0) & ""
            DsubSql = DsubSql & " ) as v "
            DsubSql = DsubSql & " order by pname"
            Sql = DsubSql

        End If

        Dim Rs As New Recordset
        Rs = QueryExecutor.RunSqlQueryReturn(Sql, 1)

        PrgressCnt = 1
        Dim isblnok As Boolean = False
        Dim pfilter As String = ""
        Dim qty1 As String
        ' RecordCount serves both as the test for an empty result and as the progress denominator.
        ' An empty first query adds no rows but still runs the finish steps at the end.
        If Rs.RecordCount > 0 Then

            While Not Rs.EOF
                ' ReportAbort is checked once per outer row. On abort, Rs is closed and the method
                ' returns at once, leaving the rows listed so far and the progress bar shown. The
                ' method itself sets ReportAbort to True on both of its other exits, so it must be
                ' False when a run starts, or the loop stops at the first row.
                If ReportOptions.ReportAbort Then
                    Rs.Close()
                    Exit Sub
                End If
                ' This is the percentage done after the current row. With 4 rows, the bar steps
                ' through 25, 50, 75 and 100.
                PrgressBar.Value = (PrgressCnt / Rs.RecordCount) * 100
                PrgressCnt = PrgressCnt + 1
                Dim servicecnt As Integer = 1
                ' The per-row figures are reset before each outer row, so a row with null fields
                ' cannot pick up the previous row's values.
                Commperc = 0
                Commbasis = 0
                spamt = 0
                amt = 0
                outstanding = 0
                isblnok = False
                ' pfilter is the name of the master that v8 points at, shown as the profile
                ' column. A null v8 gives an empty profile, which fails every SaleMan n test
                ' below.
                If Not IsDBNull(Rs.Fields("v8").Value) Then
                    pfilter = MasterData.MasterCode2Name(Rs.Fields("v8").Value)
                Else
                    pfilter = ""
                End If

                ' Only ALL accepts every row. The SaleMan filters compare the profile name with
                ' the fixed texts Salesman1, Salesman2 and Salesman3, so a profile with any other
                ' name is skipped. Any other ReportFilters(8) value skips every row.
                If ReportFilters(8) = "ALL" Then
                    isblnok = True
                ElseIf ReportFilters(8) = "SaleMan 1" Then
                    If pfilter = "Salesman1" Then
                        isblnok = True
                    End If
                ElseIf ReportFilters(8) = "SaleMan 2" Then
                    If pfilter = "Salesman2" Then
                        isblnok = True
                    End If
                ElseIf ReportFilters(8) = "SaleMan 3" Then
                    If pfilter = "Salesman3" Then
                        isblnok = True
                    End If
                End If
                If isblnok = True Then
                    VCD = ""
                    CommField = ""
                    qty1 = ""

                    ' The slot is chosen by comparing the profile name with the names of the
                    ' configured captions. Caption 1 uses salesman field v84, commission field v93
                    ' and rate v90. Caption 2 uses v85, v94 and v91. Anything else, an empty
                    ' profile included, uses v86, v95 and v92. qty1 records the choice for the
                    ' basis column and the extra select columns.
                    If pfilter = MasterData.MasterCode2Name(AccountSettings.udtAccountSalesManConfigDet.SalesManCaption1) Then
                        If Not IsDBNull(Rs.Fields("code").Value) Then
                            VCD = " and t1.v84=" & Rs.Fields("code").Value
                        End If
                        CommField = "v93"
                        qty1 = ",v84,v90"
                    ElseIf pfilter = MasterData.MasterCode2Name(AccountSettings.udtAccountSalesManConfigDet.SalesManCaption2) Then
                        If Not IsDBNull(Rs.Fields("code").Value) Then
                            VCD = " and t1.v85=" & Rs.Fields("code").Value
                        End If
                        CommField = "v94"
                        qty1 = ",v85,v91"
                    Else
                        If Not IsDBNull(Rs.Fields("code").Value) Then
                            VCD = " and t1.v86=" & Rs.Fields("code").Value
                        End If
                        CommField = "v95"
                        qty1 = ",v86,v92"
                    End If
                    ' VCD stays empty only when the row's code is null, and such a row produces no
                    ' list items.
                    If Len(Trim(VCD)) > 0 Then
                        ' When ReportFilters(5) is Y, qty becomes a subquery that sums v145
                        ' (Main), v147 (Sub) or v146 (otherwise) over the voucher's lines for this
                        ' salesman. It ends with a comma because it is spliced into the middle of
                        ' the select list.
                        If ReportFilters(5) = "Y" Then
                            If ReportFilters(6) = "Main" Then
                                qty = "(select sum(v145) from tran2 as t1 where t1.vchcode=tran2.vchcode" & VCD & ") as qty,"
                            ElseIf ReportFilters(6) = "Sub" Then
                                qty = "(select sum(v147) from tran2 as t1 where t1.vchcode=tran2.vchcode" & VCD & ") as qty,"
                            Else
                                qty = "(select sum(v146) from tran2 as t1 where t1.vchcode=tran2.vchcode" & VCD & ") as qty,"
                            End If

                        End If

                        Dim ssql As String
                        ssql = ""

                        ' In ALL mode, the detail query is pinned to the outer row's voucher by
                        ' date, VchCode and SeriesCode. It returns that voucher's TranType 1
                        ' lines, grouped by type and by the salesman and rate fields.
                        If ReportFilters(8) = "ALL" Then
                            Dim vchcodes As Double = 0
                            Dim seriescodes As Integer = 0
                            Dim datevalues As Object
                            vchcodes = Rs.Fields("Vchcode").Value
                            datevalues = Rs.Fields("Dated").Value
                            seriescodes = Rs.Fields("SeriesCode").Value
                            ' Correlated subqueries add per-voucher figures. billamt sums the
                            ' tran1 amounts. taxableval sums v61 within the group. spamt sums v151
                            ' over the voucher's TranType 1 lines on the same date. There is one
                            ' commission sum per type code (9, 2, 14, 19), limited to this
                            ' salesman by VCD. rpamt covers tran1 rows of type 14 or 19, and pname
                            ' is the party code taken from tran1.v1.
                            ssql = "select seriescode,dated,vchcode,vchtype,vchno," & qty & "v84,v85,v86,v90,v91,v92,(select sum(amount) as amt from tran1 as t where t.vchcode=tran2.vchcode) as billamt"
                            ssql &= ",sum(v61) as taxableval,(select sum(v8) from tran2 where vchcode=tran2.vchcode and trantype=0 and v8>0) as taxableval2"
                            ssql &= ",(select sum(v151) from tran2 as t1 where t1.dated = tran2.dated and  t1.vchcode=tran2.vchcode and t1.trantype=1) as spamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated = tran2.dated and t1.vchcode=tran2.vchcode and t1.trantype=1 and t1.vchtype=" & 9 & "" & VCD & ") as s1scamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated = tran2.dated and t1.vchcode=tran2.vchcode and t1.trantype=1 and t1.vchtype=" & 2 & "" & VCD & ") as s1pcamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated = tran2.dated and t1.vchcode=tran2.vchcode and t1.vchtype=" & 14 & "" & VCD & ") as s1rcamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated = tran2.dated and t1.vchcode=tran2.vchcode and t1.vchtype=" & 19 & "" & VCD & ") as s1pycamt"
                            ssql &= ",(select sum(amount) from tran1 as t where t.dated = tran2.dated  and t.vchcode=tran2.vchcode and t.vchtype in(" & 19 & "," & 14 & ")) as rpamt"
                            ssql &= ",(select v1 from tran1 as t where t.vchcode=tran2.vchcode) as pname"

                            ssql &= "  from tran2"
                            ssql &= "  where  trantype = 1 and dated = " & FormatDateLiteral(datevalues, 0, False) & " and vchcode = " & vchcodes & " and SeriesCode = " & seriescodes
                            ssql &= "  group by seriescode,dated,vchcode,vchtype,vchno,v84,v85,v86,v90,v91,v92 order by dated,vchcode"
                            ssql &= ""
                            ssql &= ""
                        ElseIf ReportFilters(8) = "SaleMan 1" Then
                            ' SaleMan 1 mode lists every voucher in the date range whose v84
                            ' equals the salesman code, further limited by ExtraCond. Here the
                            ' commission subqueries are bounded by the report's date range rather
                            ' than the row's own date. qty1 appends the chosen slot and rate
                            ' columns to the select list.
                            ssql = "select seriescode,dated,vchcode,vchtype,vchno," & qty & "v84,v85,v86,v90,v91,v92,(select sum(amount) as amt from tran1 as t where t.vchcode=tran2.vchcode) as billamt"
                            ssql &= ",sum(v61) as taxableval,(select sum(v8) from tran2 where vchcode=tran2.vchcode and trantype=0 and v8>0) as taxableval2"
                            ssql &= ",(select sum(v151) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1) as spamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.trantype=1 and t1.vchtype=" & 9 & "" & VCD & ") as s1scamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.trantype=1 and t1.vchtype=" & 2 & "" & VCD & ") as s1pcamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.vchtype=" & 14 & "" & VCD & ") as s1rcamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.vchtype=" & 19 & "" & VCD & ") as s1pycamt"
                            ssql &= ",(select sum(amount) from tran1 as t where t.vchcode=tran2.vchcode and t.vchtype in(" & 19 & "," & 14 & ")) as rpamt"
                            ssql &= ",(select v1 from tran1 as t where t.vchcode=tran2.vchcode) as pname"
                            ssql &= "" & qty1 & ""
                            ssql &= " from tran2 "
                            ' The outer code is concatenated unquoted as a number. A null code
                            ' cannot reach this line, because VCD would then be empty and the
                            ' block is skipped.
                            ssql &= " where dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " " & " and v84=" & Rs.Fields("code").Value & " " & ExtraCond & ""

                            ssql &= " group by seriescode,dated,vchcode,vchtype,vchno,v84,v85,v86,v90,v91,v92 order by dated,vchcode"

                        ElseIf ReportFilters(8) = "SaleMan 2" Then
                            ' SaleMan 2 builds the same query as SaleMan 1 but matches the
                            ' salesman on v85.
                            ssql = "select seriescode,dated,vchcode,vchtype,vchno," & qty & "v84,v85,v86,v90,v91,v92,(select sum(amount) as amt from tran1 as t where t.vchcode=tran2.vchcode) as billamt"
                            ssql &= ",sum(v61) as taxableval,(select sum(v8) from tran2 where vchcode=tran2.vchcode and trantype=0 and v8>0) as taxableval2"
                            ssql &= ",(select sum(v151) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1) as spamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.trantype=1 and t1.vchtype=" & 9 & "" & VCD & ") as s1scamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.trantype=1 and t1.vchtype=" & 2 & "" & VCD & ") as s1pcamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.vchtype=" & 14 & "" & VCD & ") as s1rcamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.vchtype=" & 19 & "" & VCD & ") as s1pycamt"
                            ssql &= ",(select sum(amount) from tran1 as t where t.vchcode=tran2.vchcode and t.vchtype in(" & 19 & "," & 14 & ")) as rpamt"
                            ssql &= ",(select v1 from tran1 as t where t.vchcode=tran2.vchcode) as pname"
                            ssql &= "" & qty1 & ""
                            ssql &= " from tran2 "
                            ssql &= " where dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " " & " and v85=" & Rs.Fields("code").Value & " " & ExtraCond & ""

                            ssql &= " group by seriescode,dated,vchcode,vchtype,vchno,v84,v85,v86,v90,v91,v92 order by dated,vchcode"
                        ElseIf ReportFilters(8) = "SaleMan 3" Then
                            ' SaleMan 3 builds the same query again but matches the salesman on
                            ' v86.
                            ssql = "select seriescode,dated,vchcode,vchtype,vchno," & qty & "v84,v85,v86,v90,v91,v92,(select sum(amount) as amt from tran1 as t where t.vchcode=tran2.vchcode) as billamt"
                            ssql &= ",sum(v61) as taxableval,(select sum(v8) from tran2 where vchcode=tran2.vchcode and trantype=0 and v8>0) as taxableval2"
                            ssql &= ",(select sum(v151) from tran2 as t1 where t1.vchcode=tran2.vchcode and t1.trantype=1) as spamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.trantype=1 and t1.vchtype=" & 9 & "" & VCD & ") as s1scamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.trantype=1 and t1.vchtype=" & 2 & "" & VCD & ") as s1pcamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.vchtype=" & 14 & "" & VCD & ") as s1rcamt"
                            ssql &= ",(select sum(" & CommField & ") from tran2 as t1 where t1.dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and t1.dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " and t1.vchcode=tran2.vchcode and t1.vchtype=" & 19 & "" & VCD & ") as s1pycamt"
                            ssql &= ",(select sum(amount) from tran1 as t where t.vchcode=tran2.vchcode and t.vchtype in(" & 19 & "," & 14 & ")) as rpamt"
                            ssql &= ",(select v1 from tran1 as t where t.vchcode=tran2.vchcode) as pname"
                            ssql &= "" & qty1 & ""
                            ssql &= " from tran2 "
                            ssql &= " where dated>=" & FormatDateLiteral(ReportFilters(2), 0, False) & " and dated<=" & FormatDateLiteral(ReportFilters(3), 0, False) & " " & " and v86=" & Rs.Fields("code").Value & " " & ExtraCond & ""

                            ssql &= " group by seriescode,dated,vchcode,vchtype,vchno,v84,v85,v86,v90,v91,v92 order by dated,vchcode"

                        End If

                        ' A new detail recordset is opened for each accepted outer row and closed
                        ' after its rows are listed.
                        Dim rs2 As New Recordset
                        rs2 = QueryExecutor.RunSqlQueryReturn(ssql, 1)
                        If rs2.RecordCount > 0 Then
                            While Not rs2.EOF
                                ' Only cells 0 to 27 are cleared. Cell 28 is never written, so it
                                ' stays empty.
                                For lco = 0 To 27
                                    RowItmStr(lco) = ""
                                Next lco
                                Commperc = 0
                                Masterstr = 0
                                ' Commission is spamt / 100 times the chosen slot's rate. For
                                ' example, spamt 5000 at a rate of 2 gives 100. A null spamt or
                                ' rate leaves it at 0.
                                If Not IsDBNull(rs2.Fields("spamt").Value) Then
                                    If pfilter = MasterData.MasterCode2Name(AccountSettings.udtAccountSalesManConfigDet.SalesManCaption1) Then
                                        If Not IsDBNull(rs2.Fields("v90").Value) Then
                                            Commperc = (rs2.Fields("spamt").Value / 100) * rs2.Fields("v90").Value
                                        End If
                                    ElseIf pfilter = MasterData.MasterCode2Name(AccountSettings.udtAccountSalesManConfigDet.SalesManCaption2) Then
                                        If Not IsDBNull(rs2.Fields("v91").Value) Then
                                            Commperc = (rs2.Fields("spamt").Value / 100) * rs2.Fields("v91").Value
                                        End If
                                    Else
                                        If Not IsDBNull(rs2.Fields("v92").Value) Then
                                            Commperc = (rs2.Fields("spamt").Value / 100) * rs2.Fields("v92").Value
                                        End If
                                    End If

                                End If
                                ' Rows of type 3 or 10 show negated amounts in every amount
                                ' column, so they reduce the totals. For example, spamt 5000 at 2
                                ' percent gives a commission of -100.
                                If (rs2.Fields("vchtype").Value = 3) Or (rs2.Fields("vchtype").Value = 10) Then Commperc = Commperc * -1

                                ' Cells 0 and 1 are written on every row. In both query paths, Rs
                                ' pname holds the salesman master's name.
                                RowItmStr(Masterstr) = Rs.Fields("pname").Value
                                Masterstr = Masterstr + 1

                                RowItmStr(Masterstr) = pfilter
                                Masterstr = Masterstr + 1
                                ' Voucher details (cells 2 to 8) are printed only on the first row
                                ' of each voucher code. A following row with the same vchcode gets
                                ' blank cells there and adds nothing to those totals. This holds
                                ' whether the row comes from the same detail query or from the
                                ' next outer row.
                                If lastcode <> rs2.Fields("vchcode").Value Then
                                    ' The party column resolves the tran1.v1 code through the
                                    ' master name lookup.
                                    RowItmStr(Masterstr) = MasterData.MasterCode2Name(rs2.Fields("pname").Value)
                                    Masterstr = Masterstr + 1
                                    If ReportOptions.Comp_CompanyDateType = CmpDateTypeEngSh Then
                                        RowItmStr(Masterstr) = ProperDateFormat(rs2.Fields("dated").Value)
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = VB.Format(rs2.Fields("dated").Value, "dd-MM-yyyy")
                                        Masterstr = Masterstr + 1
                                    End If

                                    RowItmStr(Masterstr) = Trim(rs2.Fields("vchno").Value)
                                    Masterstr = Masterstr + 1

                                    RowItmStr(Masterstr) = MasterData.Vchtype2ShortName(rs2.Fields("VchType").Value)
                                    Masterstr = Masterstr + 1
                                    ' Cell 6 holds the bill amount, shown and totalled with 2
                                    ' decimals.
                                    If (rs2.Fields("vchtype").Value = 3) Or (rs2.Fields("vchtype").Value = 10) Then
                                        RowItmStr(Masterstr) = FormatAmount(rs2.Fields("billamt").Value * -1, 2)
                                        ' Footer totals are kept as text. A blank entry is first
                                        ' set to 0, then the new amount is added and the sum is
                                        ' reformatted, so each footer cell carries the running
                                        ' total of its column index across all rows.
                                        If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                        Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + (rs2.Fields("billamt").Value * -1), 2)
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = FormatAmount(rs2.Fields("billamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                        Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + rs2.Fields("billamt").Value, 2)
                                        Masterstr = Masterstr + 1
                                    End If

                                    If (rs2.Fields("vchtype").Value = 3) Or (rs2.Fields("vchtype").Value = 10) Then
                                        ' Cell 7 shows the taxable amount with the currency's
                                        ' decimal places, but its footer total is always formatted
                                        ' to 2 decimals.
                                        RowItmStr(Masterstr) = FormatAmount(rs2.Fields("taxableval").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                        Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + (rs2.Fields("taxableval").Value * -1), 2)
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = FormatAmount(rs2.Fields("taxableval").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                        Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + rs2.Fields("taxableval").Value, 2)
                                        Masterstr = Masterstr + 1
                                    End If

                                    ' Cell 8 holds the salesman amount. A null spamt leaves the
                                    ' cell blank and leaves its footer total unchanged.
                                    If (rs2.Fields("vchtype").Value = 3) Or (rs2.Fields("vchtype").Value = 10) Then
                                        If Not IsDBNull(rs2.Fields("spamt").Value) Then
                                            RowItmStr(Masterstr) = FormatAmount(rs2.Fields("spamt").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                            Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + (rs2.Fields("spamt").Value * -1), 2)
                                            Masterstr = Masterstr + 1
                                        Else
                                            RowItmStr(Masterstr) = ""
                                            Masterstr = Masterstr + 1
                                        End If
                                    Else
                                        If Not IsDBNull(rs2.Fields("spamt").Value) Then
                                            RowItmStr(Masterstr) = FormatAmount(rs2.Fields("spamt").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                            Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + rs2.Fields("spamt").Value, 2)
                                            Masterstr = Masterstr + 1
                                        Else
                                            RowItmStr(Masterstr) = ""
                                            Masterstr = Masterstr + 1
                                        End If
                                    End If
                                Else
                                    ' For a repeated voucher, the blank cells 2 to 8 keep the
                                    ' running index in step with the columns. Cells 7 and 8 still
                                    ' have their footer entries set to 0 if they are blank, then
                                    ' reformatted with nothing added.
                                    RowItmStr(Masterstr) = ""
                                    Masterstr = Masterstr + 1
                                    If ReportOptions.Comp_CompanyDateType = CmpDateTypeEngSh Then
                                        RowItmStr(Masterstr) = ""
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = ""
                                        Masterstr = Masterstr + 1
                                    End If
                                    RowItmStr(Masterstr) = ""
                                    Masterstr = Masterstr + 1
                                    RowItmStr(Masterstr) = ""
                                    Masterstr = Masterstr + 1
                                    If (rs2.Fields("vchtype").Value = 3) Or (rs2.Fields("vchtype").Value = 10) Then
                                        RowItmStr(Masterstr) = ""
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = ""
                                        Masterstr = Masterstr + 1
                                    End If

                                    RowItmStr(Masterstr) = ""
                                    If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                    Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + 0, 2)
                                    Masterstr = Masterstr + 1
                                    RowItmStr(Masterstr) = ""
                                    If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                    Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + 0, 2)
                                    Masterstr = Masterstr + 1
                                End If
                                ' Cell 9 holds the commission basis: the rate of the slot chosen
                                ' earlier, followed by a percent sign.
                                If qty1 = ",v84,v90" Then
                                    RowItmStr(Masterstr) = FormatAmount(rs2.Fields("v90").Value, 2) & "%"
                                    Masterstr = Masterstr + 1
                                ElseIf qty1 = ",v85,v91" Then
                                    RowItmStr(Masterstr) = FormatAmount(rs2.Fields("v91").Value, 2) & "%"
                                    Masterstr = Masterstr + 1
                                Else
                                    RowItmStr(Masterstr) = FormatAmount(rs2.Fields("v92").Value, 2) & "%"
                                    Masterstr = Masterstr + 1
                                End If
                                ' With a single kind selected, the commission goes into cell 10
                                ' only when the row's type is one that kind covers: 9 or 3 for
                                ' SALE, 2 or 10 for PURCHASE, 14 for RECEIPT and 19 for PAYMENT.
                                ' Every filled commission cell is also added to its footer total.
                                If ReportFilters(7) = "SALE" And (rs2.Fields("VchType").Value = 9 Or rs2.Fields("VchType").Value = 3) Then
                                    If IsDBNull(Commperc) Then
                                        RowItmStr(Masterstr) = ""
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = FormatAmount(Commperc, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                        Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + Commperc, 2)
                                        Masterstr = Masterstr + 1
                                    End If

                                ElseIf ReportFilters(7) = "PURCHASE" And (rs2.Fields("VchType").Value = 2 Or rs2.Fields("VchType").Value = 10) Then
                                    If IsDBNull(Commperc) Then
                                        RowItmStr(Masterstr) = ""
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = FormatAmount(Commperc, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                        Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + Commperc, 2)
                                        Masterstr = Masterstr + 1
                                    End If
                                ElseIf ReportFilters(7) = "RECEIPT" And rs2.Fields("VchType").Value = 14 Then
                                    If IsDBNull(Commperc) Then
                                        RowItmStr(Masterstr) = ""
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = FormatAmount(Commperc, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                        Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + Commperc, 2)
                                        Masterstr = Masterstr + 1
                                    End If
                                ElseIf ReportFilters(7) = "PAYMENT" And rs2.Fields("VchType").Value = 19 Then
                                    If IsDBNull(Commperc) Then
                                        RowItmStr(Masterstr) = ""
                                        Masterstr = Masterstr + 1
                                    Else
                                        RowItmStr(Masterstr) = FormatAmount(Commperc, DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                        Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + Commperc, 2)
                                        Masterstr = Masterstr + 1
                                    End If
                                Else
                                    ' In the four-column layout, the commission goes into cell 10,
                                    ' 11, 12 or 13 according to its type (9 or 3, 2 or 10, 14,
                                    ' 19). The other indices are stepped over without writing, so
                                    ' they stay blank. For example, a type 14 row leaves 10 and 11
                                    ' blank, fills 12 and leaves 13 empty.
                                    If rs2.Fields("VchType").Value = 9 Or rs2.Fields("VchType").Value = 3 Then
                                        If IsDBNull(Commperc) Then
                                            RowItmStr(Masterstr) = ""
                                            Masterstr = Masterstr + 1
                                        Else
                                            RowItmStr(Masterstr) = FormatAmount(Commperc, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                            Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + Commperc, 2)
                                            Masterstr = Masterstr + 1
                                        End If

                                    Else
                                        ' Stepping over the sale column keeps the purchase,
                                        ' receipt and payment commissions at indices 11, 12 and
                                        ' 13.
                                        Masterstr = Masterstr + 1
                                    End If
                                    If rs2.Fields("VchType").Value = 2 Or rs2.Fields("VchType").Value = 10 Then
                                        If IsDBNull(Commperc) Then
                                            RowItmStr(Masterstr) = ""
                                            Masterstr = Masterstr + 1
                                        Else
                                            RowItmStr(Masterstr) = FormatAmount(Commperc, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                            Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + Commperc, 2)
                                            Masterstr = Masterstr + 1
                                        End If
                                    Else
                                        Masterstr = Masterstr + 1
                                    End If
                                    If rs2.Fields("VchType").Value = 14 Then
                                        If IsDBNull(Commperc) Then
                                            RowItmStr(Masterstr) = ""
                                            Masterstr = Masterstr + 1
                                        Else
                                            RowItmStr(Masterstr) = FormatAmount(Commperc, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                            Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + Commperc, 2)
                                            Masterstr = Masterstr + 1
                                        End If
                                    Else
                                        Masterstr = Masterstr + 1
                                    End If
                                    ' The payment column is the last one, so a non-matching type
                                    ' needs no index step here.
                                    If rs2.Fields("VchType").Value = 19 Then
                                        If IsDBNull(Commperc) Then
                                            RowItmStr(Masterstr) = ""
                                            Masterstr = Masterstr + 1
                                        Else
                                            RowItmStr(Masterstr) = FormatAmount(Commperc, DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(Masterstr))) = 0 Then Throw_Total_Footer(Masterstr) = 0
                                            Throw_Total_Footer(Masterstr) = FormatAmount(Throw_Total_Footer(Masterstr) + Commperc, 2)
                                            Masterstr = Masterstr + 1
                                        End If
                                    End If
                                End If

                                ' Recording the voucher code after the row is built is what blanks
                                ' the voucher details on the next row if it belongs to the same
                                ' voucher.
                                lastcode = rs2.Fields("vchcode").Value
                                ' The whole 29-slot array becomes the item, so the cell order
                                ' built above maps directly onto the column order defined at the
                                ' top.
                                Dim LvItm As New Windows.Forms.ListViewItem(RowItmStr)
                                ' The Tag packs vchcode, vchtype and seriescode, each followed by
                                ' a semicolon. For example, voucher 1045 of type 9 in series 2
                                ' gives 1045;9;2;.
                                LvItm.Tag = rs2.Fields("vchcode").Value & ";" & rs2.Fields("vchtype").Value & ";" & rs2.Fields("seriescode").Value & ";"
                                MastList.Items.Add(LvItm)
                                rs2.MoveNext()
                            End While

                        End If
                        ' The detail recordset is closed whether or not it returned rows.
                        rs2.Close()
                    End If
                End If

                ' The outer cursor advances even for skipped rows, so the progress bar still
                ' reaches 100 when some rows are filtered out.
                Rs.MoveNext()

            End While
        End If
        Rs.Close()

        ' Normal completion sets the same two flags as the early exit, hides the progress bar and
        ' lets pending UI messages run before returning.
        ReportOptions.tmpEntercnt = True
        ReportOptions.ReportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

End Class
