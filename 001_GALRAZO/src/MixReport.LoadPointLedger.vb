' Builds a loyalty point ledger for one account into a ListView. It first resets the list and
' labels and reads whether point expiry is enabled. It then adds columns that depend on the value
' and expiry options, and queries an opening point balance plus the period's earning and
' redemption rows. Each row is laid out by a moving column cursor, adds to per-column footer
' totals in Throw_Total_Footer, and carries a running balance into the Balance column and the
' Closing Point label. When the refresh box is checked and ReportReload is already True, the build
' is skipped; either way the method ends by setting Company.tmpentercnt and Company.reportAbort
' and hiding the progress bar.
Partial Public Class MixReport



    Public Sub LoadPointLedger(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                              ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim gbInfo As ConfigurationInfo.udtLoyalityPoints = AppGlobals.LoyaltyPointsSettings
        Dim iCounter As Long

        ' When a refresh is requested on a report already loaded, only the abort flags are raised
        ' and the progress bar hidden, and DoEvents lets the form process that before the shared
        ' cleanup at the end runs.
        If RefreshReport.Checked = True And ReportReload = True Then
            Company.tmpentercnt = True
            Company.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' On this path the flag is set so the next call with Refresh checked takes the abort
            ' branch; the whole ledger build below sits inside this Else.
            ReportReload = True

        LableHading.Text = "Point Ledger"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        LablesVisibleAbled(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim _EnableExpiry As Double = 0
        Dim _qrystr As String = "select b1 from LoyalityConfig"
        Dim _Postrs As New ADODB.Recordset
        _Postrs = QueryExecutor.RunSqlQueryReturn(_qrystr, 1)
        iCounter = 1
        ' Expiry is switched on if any LoyalityConfig row has b1 True; otherwise it stays 0, and
        ' neither the Expiry Date column nor duedate in the query is added.
        While _Postrs.EOF = False
            If _Postrs.Fields("b1").Value = True Then _EnableExpiry = 1
            _Postrs.MoveNext()
        End While
        ' Add Columns
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vchtype", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Percentage", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Points In", 100, HorizontalAlignment.Right)
        ' Value In and Value Out exist only when ReportFilters(3) is "Y"; the row loop checks the
        ' same flag so each cell lines up with these headers.
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Value In", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Points Out", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then MastList.Columns.Add("Value Out", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance ", 100, HorizontalAlignment.Right)
        If _EnableExpiry = 1 Then MastList.Columns.Add("Expiry Date", 120, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        RefreshUserGrid("PointLedger", MastList)


        ' Holds one row's cells; 21 slots cover the at most 11 columns built here.
        Dim Ledgcols(20) As String
        Dim Newitem As ListViewItem

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
        If Company.Comp_CompanyDateType = BS Then
            Lbl_Header3.Text = "Date From : " & ConvertDateToBSDate(ReportFilters(1)) & " To : " & ConvertDateToBSDate(ReportFilters(2))
        Else
            Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        Dim l_DrAmount As Double = 0 'Variable used for strong debit amount
        Dim l_CrAmount As Double = 0 'Variable used for strong Credit amount
        Dim l_LinePointAmount As Double = 0
        Dim l_PointAmount As Double = 0
        Dim l_DefAmt As Double = 0
        ' Passed to MasterName2Code as its second argument when turning the account name in
        ' ReportFilters(0) into the code compared with MasterCode1; it becomes 109 when
        ' MaintCustMast is 0.
        Dim Mastercode As Double = 2
        If gbInfo.MaintCustMast = 0 Then Mastercode = 109

        Dim l_LineDrAmt As Double = 0 'Variable used for strong debit amount
        Dim l_LineCrAmt As Double = 0 'Variable used for strong Credit amount
        Dim l_LineCrAmt1 As Double = 0 'Variable used for strong Credit amount
        Dim l_LineCrAmt2 As Double = 0 'Variable used for strong Credit amount
        Dim RunningPoint As Double = 0

        ' V :Vch Code : L : line code : D1 : Amount : D2 in case of GRN quantity
        'As we have to show the records as per the voucher rather than date we make order to be picked in V,L rather than dated,vchcode,linecode
        ' This order is doen to maintain accuracy as some time disc and tax lines are written before..Rather we use the lrecno to track....
        ' However it should be noted that this order is riding heavily on cust cxnt..and if other method are adopted this might give immediate trouble..for eg map oters to show payments made
        ' and can thus be disabled..A better way is to use this order just to fetch all vch which have a custv line and then once individially work on them

        'Get Report Setting before generating
        Dim qrystr As String = "Select Sum(Points) as OpnPoints From VchPoints Where MasterCode1=" & MasterData.MasterName2Code(ReportFilters(0), Mastercode, 0) & " "
        'we will keep this part as optional...Then this report EOP and account EOP may not match
        qrystr = qrystr & " and dated < " & FormatDateForSql(ReportFilters(1), 0, False) & ""
        ' Points from before the start date count toward the opening balance when B1 is 0, or when
        ' B1 is -1 and their DueDate is on or after the start date, so expiring points already due
        ' by then are left out.
        qrystr = qrystr & " and (B1=0 Or (B1=-1 " '' Added point Exipry Condition
        qrystr = qrystr & " and DueDate >= " & FormatDateForSql(ReportFilters(1), 0, False) & " )) "
        Dim ObjHeaderRs As New ADODB.Recordset
        ObjHeaderRs = QueryExecutor.RunSqlQueryReturn(qrystr, 1)

        Dim lHOpBal As Double = 0

        While ObjHeaderRs.EOF = False
            ' The Sum returns one row, which is Null when the account has no earlier points; the
            ' opening then stays 0.
            If IsDBNull(ObjHeaderRs.Fields("OpnPoints").Value) = False Then lHOpBal = ObjHeaderRs.Fields("OpnPoints").Value
            Lbl_Header5.Text = "Opening Point : " & ADDLED(lHOpBal, 2)
            ObjHeaderRs.MoveNext()
        End While


        ' Earning rows (method 1) are grouped per date, voucher, type and percentage d3, summing
        ' amount, points and point value; vchno and series are looked up in tran2 and tran1 by
        ' voucher code.
        Dim StrQuery As String = " Select * from (  Select dated, vchcode, vchtype, mastercode1, d3, method, (select top 1 vchno FROM tran2 WHERE tran2.vchcode = vchpoints.vchcode) AS vchno,"
        If _EnableExpiry = 1 Then StrQuery = StrQuery & " duedate,"
        StrQuery = StrQuery & "  SUM(d1)   AS amount,SUM(points)    AS pointss,SUM(pointsval) AS pointsvals, "
        StrQuery = StrQuery & " (SELECT seriescode   FROM tran1   WHERE tran1.vchcode = vchpoints.vchcode) AS series FROM vchpoints"
        StrQuery = StrQuery & "  WHERE mastercode1 IN (" & MasterData.MasterName2Code(ReportFilters(0), Mastercode, 0) & ") AND method IN (1) AND dated >= " & FormatDateForSql(ReportFilters(1), 0, False) & " AND dated <= " & FormatDateForSql(ReportFilters(2), 0, False) & ""
        StrQuery = StrQuery & " GROUP BY  dated,  vchcode, mastercode1, vchtype, d3, method"
        If _EnableExpiry = 1 Then StrQuery = StrQuery & " ,duedate"
        StrQuery = StrQuery & " Union all "

        ' Redemption rows (method 2) have no amount or percentage, and with expiry on they get an
        ' empty duedate so both halves of the UNION ALL have the same columns.
        StrQuery = StrQuery & " SELECT dated,vchcode,vchtype,mastercode1, NULL as  d3, method,  (Select top 1 vchno  FROM tran2  WHERE tran2.vchcode = vchpoints.vchcode) AS vchno,"
        If _EnableExpiry = 1 Then StrQuery = StrQuery & " '' as duedate, "
        StrQuery = StrQuery & "   NULL  AS amount, SUM(points)   AS pointss, SUM(pointsval) AS pointsvals,"
        StrQuery = StrQuery & "   (SELECT seriescode  FROM tran1  WHERE tran1.vchcode = vchpoints.vchcode) AS series  FROM vchpoints"
        StrQuery = StrQuery & " WHERE mastercode1 IN (" & MasterData.MasterName2Code(ReportFilters(0), Mastercode, 0) & ")"
        StrQuery = StrQuery & "  AND method IN (2) AND dated >= " & FormatDateForSql(ReportFilters(1), 0, False) & " AND dated <= " & FormatDateForSql(ReportFilters(2), 0, False) & " "
        StrQuery = StrQuery & " GROUP BY  dated, vchcode, mastercode1, vchtype, method )"
        StrQuery = StrQuery & " as v"
        ' Ordering by method after voucher puts a voucher's earning row before its redemption row
        ' on the same date, which fixes the order the running balance moves in.
        StrQuery = StrQuery & " order by dated,vchcode , method"


        Dim last_vch_code As Long = -999999 'assuming -999999 as the min value vch code will ever be takne as

        Dim ObjLedgerRs As New ADODB.Recordset
        ObjLedgerRs = QueryExecutor.RunSqlQueryReturn(StrQuery, 1)
        iCounter = 1
        While ObjLedgerRs.EOF = False
            If Company.reportAbort Then Exit While
            ' Progress is the share of rows done; with 4 rows it shows 25, 50, 75 and 100.
            PrgressBar.Value = (iCounter / ObjLedgerRs.RecordCount) * 100
            iCounter = iCounter + 1
            ' Cells 0 to 10 are cleared for each row, covering every column this report can add.
            Ledgcols(0) = "" : Ledgcols(1) = "" : Ledgcols(2) = "" : Ledgcols(3) = "" : Ledgcols(4) = "" : Ledgcols(5) = "" : Ledgcols(6) = "" : Ledgcols(7) = "" : Ledgcols(8) = "" : Ledgcols(9) = "" : Ledgcols(10) = ""
            l_LineDrAmt = 0 : l_LineCrAmt = 0 : l_LineCrAmt1 = 0 : l_LineCrAmt2 = 0
            l_DrAmount = 0 : l_CrAmount = 0 : l_LinePointAmount = 0 : l_PointAmount = 0 : l_DefAmt = 0
            If IsDBNull(ObjLedgerRs.Fields("amount").Value) = False Then l_LineDrAmt = ObjLedgerRs.Fields("amount").Value
            If IsDBNull(ObjLedgerRs.Fields("pointss").Value) = False Then l_LineCrAmt = ObjLedgerRs.Fields("pointss").Value
            If IsDBNull(ObjLedgerRs.Fields("pointsvals").Value) = False Then l_LineCrAmt1 = ObjLedgerRs.Fields("pointsvals").Value
            If IsDBNull(ObjLedgerRs.Fields("D3").Value) = False Then l_LineCrAmt2 = ObjLedgerRs.Fields("D3").Value
            If Company.Comp_CompanyDateType = BS Then
                ' l_CrAmount is reset to 0 above and serves as the column cursor from here rather
                ' than as an amount; each cell write is followed by a step forward.
                Ledgcols(l_CrAmount) = ConvertDateToBSDate(ObjLedgerRs.Fields("dated").Value)
            Else
                Ledgcols(l_CrAmount) = Format(CDate(ObjLedgerRs.Fields("dated").Value), "dd-MM-yyyy")
            End If

            l_CrAmount = l_CrAmount + 1
            'Check if vch no is not null then show that else show -
            If IsDBNull(ObjLedgerRs.Fields("vchno").Value) = False Then
                Ledgcols(l_CrAmount) = Trim(ObjLedgerRs.Fields("vchno").Value)
                l_CrAmount = l_CrAmount + 1
            Else
                ' Rows with no voucher number in tran2 are labelled as manual points.
                Ledgcols(l_CrAmount) = "Manual Points"
                l_CrAmount = l_CrAmount + 1
            End If
            Ledgcols(l_CrAmount) = MasterData.Vchtype2ShortName(ObjLedgerRs.Fields("vchtype").Value)

            l_CrAmount = l_CrAmount + 1
            ' A zero or Null amount leaves the Amount cell blank and that footer total untouched.
            If l_LineDrAmt <> 0 Then
                Ledgcols(l_CrAmount) = ADDLED(l_LineDrAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                ' Footer totals are kept per column position as text; a blank slot is seeded with
                ' 0 before adding, and ADDLED formats the new total.
                If Len(Trim(Throw_Total_Footer(l_CrAmount))) = 0 Then Throw_Total_Footer(l_CrAmount) = 0
                Throw_Total_Footer(l_CrAmount) = ADDLED(Throw_Total_Footer(l_CrAmount) + l_LineDrAmt, DefaultInfoSettings.CurrencyDecimalPlace)
            End If
            l_CrAmount = l_CrAmount + 1
            If l_LineCrAmt2 <> 0 Then Ledgcols(l_CrAmount) = ADDLED(l_LineCrAmt2, 2) & " %"
            l_CrAmount = l_CrAmount + 1
            ' Method 1 fills Points In (and Value In) and leaves blanks in the Out cells, while
            ' method 2 does the reverse, so the cursor advances by the same count either way. With
            ' "Y", an earning row fills cells 5 and 6, blanks 7 and 8, and its balance lands in 9.
            If ObjLedgerRs.Fields("method").Value = 1 Then
                Ledgcols(l_CrAmount) = ADDLED(l_LineCrAmt, 2)
                If Len(Trim(Throw_Total_Footer(l_CrAmount))) = 0 Then Throw_Total_Footer(l_CrAmount) = 0
                Throw_Total_Footer(l_CrAmount) = ADDLED(Throw_Total_Footer(l_CrAmount) + l_LineCrAmt, 2)
                l_CrAmount = l_CrAmount + 1
                If ReportFilters(3) = "Y" Then
                    Ledgcols(l_CrAmount) = ADDLED(l_LineCrAmt1, 2)
                    If Len(Trim(Throw_Total_Footer(l_CrAmount))) = 0 Then Throw_Total_Footer(l_CrAmount) = 0
                    Throw_Total_Footer(l_CrAmount) = ADDLED(Throw_Total_Footer(l_CrAmount) + l_LineCrAmt1, 2)
                    l_CrAmount = l_CrAmount + 1
                End If
                Ledgcols(l_CrAmount) = ""
                l_CrAmount = l_CrAmount + 1
                If ReportFilters(3) = "Y" Then
                    Ledgcols(l_CrAmount) = ""
                    l_CrAmount = l_CrAmount + 1
                End If


            ElseIf ObjLedgerRs.Fields("method").Value = 2 Then
                Ledgcols(l_CrAmount) = ""
                l_CrAmount = l_CrAmount + 1
                If ReportFilters(3) = "Y" Then
                    Ledgcols(l_CrAmount) = ""
                    l_CrAmount = l_CrAmount + 1
                End If
                ' Points Out and Value Out show the stored sum with its sign flipped, and their
                ' footer totals are built from the flipped value too.
                Ledgcols(l_CrAmount) = ADDLED(l_LineCrAmt * -1, 2)
                If Len(Trim(Throw_Total_Footer(l_CrAmount))) = 0 Then Throw_Total_Footer(l_CrAmount) = 0
                Throw_Total_Footer(l_CrAmount) = ADDLED(Throw_Total_Footer(l_CrAmount) + (l_LineCrAmt * -1), 2)
                l_CrAmount = l_CrAmount + 1
                If ReportFilters(3) = "Y" Then
                    Ledgcols(l_CrAmount) = ADDLED(l_LineCrAmt1 * -1, 2)
                    If Len(Trim(Throw_Total_Footer(l_CrAmount))) = 0 Then Throw_Total_Footer(l_CrAmount) = 0
                    Throw_Total_Footer(l_CrAmount) = ADDLED(Throw_Total_Footer(l_CrAmount) + (l_LineCrAmt1 * -1), 2)
                    l_CrAmount = l_CrAmount + 1
                End If
            End If
            ' The raw signed points are added here, so a redemption lowers the balance. The
            ' balance column adds the opening. For example, with opening 100, earning 50
            ' then redeeming 20 shows Balance 150 and 130, and Closing 130.
            RunningPoint = RunningPoint + l_LineCrAmt
            Ledgcols(l_Cramount) = ADDLED(lHOpBal + RunningPoint, 2)
            l_Cramount = l_Cramount + 1
            ' Only earning rows show an expiry date; redemption rows carry an empty duedate, so
            ' their cell stays blank.
            If _EnableExpiry = 1 And ObjLedgerRs.Fields("method").Value = 1 Then
                If Company.Comp_CompanyDateType = BS Then
                    Ledgcols(l_CrAmount) = ConvertDateToBSDate(ObjLedgerRs.Fields("duedate").Value)
                Else
                    Ledgcols(l_CrAmount) = Format(CDate(ObjLedgerRs.Fields("duedate").Value), "dd-MM-yyyy")
                End If
                l_CrAmount = l_CrAmount + 1
            End If
            ' The label is rewritten on each row, so it ends on the last row's balance; with no
            ' rows it keeps whatever text it had.
            Lbl_Footer2.Text = "Closing Point : " & ADDLED(lHOpBal + RunningPoint, 2)
            ' The Tag packs voucher code, voucher type and series separated by semicolons, with a
            ' trailing semicolon.
            Newitem = New ListViewItem(Ledgcols) : Newitem.Tag = ObjLedgerRs.Fields("Vchcode").Value & ";" & ObjLedgerRs.Fields("vchtype").Value & ";" & ObjLedgerRs.Fields("series").Value & ";"
            MastList.Items.Add(Newitem)
            ObjLedgerRs.MoveNext()
        End While

        End If

        ' Runs after both branches, so the abort flag is set and the progress bar hidden whether
        ' the ledger was built or skipped.
        Company.tmpentercnt = True
        Company.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
