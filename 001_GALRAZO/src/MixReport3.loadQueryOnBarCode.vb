' Lists the stock movements of one bar code number up to a chosen date in a ListView, one row per
' voucher line, with quantities split into in and out columns and a running daily balance. The
' column set comes from the unit mode in ReportFilters(11) and the price flag in
' ReportFilters(13). One SQL query is then built from the other filter slots, and the returned
' recordset is read in date and voucher order. Rows with voucher type 0 are not listed but are
' summed into opening balances, which seed the running balance of the first listed row. Header and
' footer labels are rewritten from every record, and a second call made while RefreshReport is
' ticked and ReportReload is already set acts as a stop request rather than a new run.
Partial Public Class MixReport3

    ''' <summary>
    ''' ReportFilters is read by position: slots 0 to 2 give the item scope and its names, 3 to 5
    ''' the MC scope, 6 to 8 the bin scope, 9 the end date, 10 the master1 column used for the item
    ''' name, 11 the unit mode, 13 the price flag, 14 the bar code and 15 to 19 the parameter
    ''' values. ReportReload is ByRef, so the value set here is what the caller passes back on its
    ''' next call.
    ''' </summary>
    Public Sub loadQueryOnBarCode(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                            ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                            ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                            ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                            ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                            ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim g As New ReportServices, h As New FigureFormat, i As New ReportSteps, f As New SqlDates
        ' With the refresh box ticked, a call made while ReportReload is already True rebuilds
        ' nothing. It raises reportAbort, which the row loop checks before each record, hides the
        ' progress bar and lets pending UI events run before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            i.bkj.tmpentercnt = True
            i.bkj.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks a run as started; nothing in this method sets it back to False, so only the caller
        ' can clear it.
        ReportReload = True

        Dim bll_Para1 As Boolean
        Dim bll_Para2 As Boolean
        Dim bll_Para3 As Boolean
        Dim bll_Para4 As Boolean
        Dim bll_Para5 As Boolean
        ' Holds one row's cell texts. All mode with prices fills 23 cells: 5 fixed cells plus 6
        ' for each of main, alternate and sub. Without prices it fills 14, and the single-unit
        ' modes fill 11 or 8, so 41 slots are enough for every mode.
        Dim LnsList(0 To 40) As String
        Dim LnsItem As ListViewItem
        ' Despite its name, this is the write index into LnsList. It restarts at 0 for each record
        ' and ends equal to the number of cells filled.
        Dim bln_ContainsData As Integer = 0
        Dim lng_LastItemCode As Long = -1
        Dim dbl_OpenBal As Double = 0
        Dim dbl_OpenBalMain As Double = 0
        Dim dbl_OpenBalAlt As Double = 0
        Dim dbl_OpenBalSub As Double = 0
        ' The int_OpenBal* integers serve as 0/1 flags marking whether the matching running
        ' balance has been seeded from its opening total. The int_ClsBal* values hold the running
        ' balances themselves.
        Dim int_ClsBal As Double = 0
        Dim int_OpenBal As Integer = 0
        Dim int_TmpClsBal As Double = 0
        Dim int_ClsBalMain As Double = 0
        Dim int_OpenBalMain As Integer = 0
        Dim int_ClsBalAlt As Double = 0
        Dim int_OpenBalAlt As Integer = 0
        Dim int_ClsBalSub As Double = 0
        Dim int_OpenBalSub As Integer = 0
        Dim str_Sql As String
        Dim rsTemp As ADODB.Recordset
        Dim con_Query As String

        LableHading.Text = "Query On BarCode No."

        ' Both items and columns are cleared because the column set depends on the unit mode and
        ' price flag, which can differ from the previous call.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call i.ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The two exclusion lists stored in i.bkp differ only in 39. It is left out when the
        ' job-work transfer option is on, so those vouchers are then included.
        If g.bc.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
            i.bkp = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            i.bkp = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If

        Call i.ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Sets the first N parameter flags for N from 1 to 5. Any other count leaves all five
        ' False, so no parameter filter is added to the query.
        If g.bc.udtInvParameterDet.NumberofParameter = 1 Then
            bll_Para1 = True
        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 2 Then
            bll_Para1 = True
            bll_Para2 = True
        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 3 Then
            bll_Para1 = True
            bll_Para2 = True
            bll_Para3 = True
        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 4 Then
            bll_Para1 = True
            bll_Para2 = True
            bll_Para3 = True
            bll_Para4 = True
        ElseIf g.bc.udtInvParameterDet.NumberofParameter = 5 Then
            bll_Para1 = True
            bll_Para2 = True
            bll_Para3 = True
            bll_Para4 = True
            bll_Para5 = True
        End If

        ' The column order fixed here must match the order in which the row loop writes cells,
        ' because ListViewItem places the array entries into columns by position.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 150, HorizontalAlignment.Left)

        ' Unit mode is matched as "All", "Main", "Alternate" and "Sub", while the scope filters
        ' use "ALL", "GROUP", "ONE" and "SELECTED", so the strings must match exactly as written.
        ' In All mode each unit gets the same block: price, in, amount in, out, amount out and
        ' daily balance, with price and amount columns only when slot 13 is "Y".
        If ReportFilters(11) = "All" Then
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Trans. Main Price", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Main Qty. In", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Main Amount In", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Main Qty. Out", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Main Amount Out", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Main Daily Bal.", 100, HorizontalAlignment.Right)

            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Trans. Alt. Price", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Alt. Qty. In", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Alt. Amount In", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Alt. Qty. Out", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Alt. Amount Out", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Alt. Daily Bal.", 100, HorizontalAlignment.Right)

            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Trans. Sub Price", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sub Qty. In", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Sub Amount In", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sub Qty. Out", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Sub Amount Out", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Sub Daily Bal.", 100, HorizontalAlignment.Right)
        Else
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Trans. Price", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Amount In", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then
                MastList.Columns.Add("Amount Out", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Daily Bal.", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call i.ai("QueryOnBarCode", MastList)

        Lbl_Header2.Text = "BarCode No. : " & ReportFilters(14)

        ' This MC text stays only when no record is read, because each record read in the loop
        ' overwrites Lbl_Header5 with the opening balance.
        If ReportFilters(3) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
        Else
            Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
        End If

        ' Correlated subqueries on itemcode or vchcode give each record its item name (from the
        ' master1 column named in slot 10), the party name (from the voucher's v1 code in tran1)
        ' and the voucher's series code.
        str_Sql = "select vchdate,itemcode,vchtype,vchcode,vchno,bcn,(select " & ReportFilters(10) & " from master1 as m where " & _
                  "m.code=itemparameterdetails.itemcode)as Iname,(select Name from master1 where code=(select v1 from tran1 where " & _
                  "vchcode=itemparameterdetails.vchcode)) as party,(select seriescode from tran1 as t where t.vchcode=itemparameterdetails.vchcode) as series,"
        ' All mode returns three quantities as mqty1, aqty1 and sqty1, with unit names munit,
        ' aunit and sunit looked up through the item's v1, v4 and v8 codes. The other modes return
        ' one quantity as qty1 and one unit name as unit. The row loop and the labels read
        ' whichever field names belong to the current mode.
        If ReportFilters(11) = "All" Then
            str_Sql = str_Sql & " mainqty" & " as mqty1,(select name from master1 as m where m.code in(select v1 from master1 as m where " & _
                  "m.code=itemparameterdetails.itemcode and m.mastertype=6))as munit, altqty as aqty1,(select name from master1 as m where " & _
                  "m.code in(select v4 from master1 as m where m.code=itemparameterdetails.itemcode and m.mastertype=6))as aunit, subqty as " & _
                  "sqty1,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=itemparameterdetails." & _
                  "itemcode and m.mastertype=6))as sunit"
        ElseIf ReportFilters(11) = "Main" Then
            str_Sql = str_Sql & " mainqty" & " as qty1,(select name from master1 as m where m.code in(select v1 from master1 as m " & _
                   "where m.code=itemparameterdetails.itemcode and m.mastertype=6))as unit"
        ElseIf ReportFilters(11) = "Alternate" Then
            str_Sql = str_Sql & " altqty as qty1,(select name from master1 as m where m.code in(select v4 from master1 as m " & _
                    "where m.code=itemparameterdetails.itemcode and m.mastertype=6))as unit"
        ElseIf ReportFilters(11) = "Sub" Then
            str_Sql = str_Sql & " subqty as qty1,(select name from master1 as m where m.code in(select v8 from master1 as m " & _
                  "where m.code=itemparameterdetails.itemcode and m.mastertype=6))as unit"
        End If

        ' A single amount, v5, is read per record and shared by every unit's price and amount
        ' cells.
        str_Sql = str_Sql & " ,v5 as amt,para1,para2,para3,para4,para5"

        str_Sql = str_Sql & " from itemparameterdetails "

        If ReportFilters(9) = Format(i.bkj.Comp_FYBegin, "dd-MM-yyyy") Then
            ' Rows are limited to the allowed voucher types, the bar code in slot 14 and dates up
            ' to the slot 9 date. There is no lower date bound, so all earlier movements come back
            ' too. In the exclusion subquery SQL evaluates AND before OR, so a voucher is dropped
            ' when it matches both the adjrectype and vchtype lists, or when its series is one of
            ' the listed codes. Single quotes in the bar code are doubled so the value stays one
            ' SQL string literal.
            str_Sql = str_Sql & "  where " & i.bkp & _
            " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)" & _
            "or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)" & _
            ") and bcn = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "' " & _
            " and vchdate<=" & f.b(CDate(ReportFilters(9)), 0, False)
        Else
            str_Sql = str_Sql & "  where " & i.bkp & _
            " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)" & _
            "or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)" & _
            ") and bcn = '" & Replace(CStr(ReportFilters(14)), "'", "''") & "' " & _
            " and vchdate<=" & f.b(CDate(ReportFilters(9)), 0, False)
        End If

        ' Each parameter condition is added only when that parameter is in use and its slot is not
        ' empty. Quotes are doubled here as for the bar code.
        If bll_Para1 = True And ReportFilters(15) <> "" Then
            str_Sql = str_Sql & " and para1 = '" & Replace(CStr(ReportFilters(15)), "'", "''") & "'"
        End If
        If bll_Para2 = True And ReportFilters(16) <> "" Then
            str_Sql = str_Sql & " and para2 = '" & Replace(CStr(ReportFilters(16)), "'", "''") & "'"
        End If
        If bll_Para3 = True And ReportFilters(17) <> "" Then
            str_Sql = str_Sql & " and para3 = '" & Replace(CStr(ReportFilters(17)), "'", "''") & "'"
        End If
        If bll_Para4 = True And ReportFilters(18) <> "" Then
            str_Sql = str_Sql & " and para4 = '" & Replace(CStr(ReportFilters(18)), "'", "''") & "'"
        End If
        If bll_Para5 = True And ReportFilters(19) <> "" Then
            str_Sql = str_Sql & " and para5 = '" & Replace(CStr(ReportFilters(19)), "'", "''") & "'"
        End If

        ' For Items
        If ReportFilters(0) = "ALL" Then
            str_Sql = str_Sql & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The group text from slot 1 is passed through i.bk, and its result is followed by -1
            ' inside the IN list.
            str_Sql = str_Sql & " and " & _
                             " itemcode in (select code from master1 where parentgrp in (" & i.bk(ReportFilters(1)) & "-1))"
        ElseIf ReportFilters(0) = "ONE" Then
            ' ONE and CATEGORY both take the name from slot 2 and turn it into a code, passing a
            ' different master type argument in each case.
            str_Sql = str_Sql & " and itemcode = " & g.[as].MasterName2Code(ReportFilters(2), 6, 0)
        ElseIf ReportFilters(0) = "SELECTED" Then
            str_Sql = str_Sql & " and itemcode in ( " & i.bkj.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            str_Sql = str_Sql & " and" & _
                          " itemcode in(select mastercode from mastercategory where catecode in (" & _
                          g.[as].MasterName2Code(ReportFilters(2), 121, 0) & "))"
        End If

        ' Bin conditions are added only when bins are enabled: slot 7 restricts mastercode1 and
        ' slot 8 restricts Bincode. The MC scope below can add a further condition on mastercode1
        ' in the same query.
        If g.bc.EnableBin Then
            '' MCs
            If ReportFilters(6) = "ALL" Then
                str_Sql = str_Sql & ""
            ElseIf ReportFilters(6) = "Under MC" Then
                str_Sql = str_Sql & " and mastercode1 = " & g.[as].MasterName2Code(ReportFilters(7), 11, 0) & " "
            ElseIf ReportFilters(6) = "ONE" Then
                str_Sql = str_Sql & " and Bincode = " & g.[as].MasterName2Code(ReportFilters(8), 130, 0) & " "
            End If
        End If

        If ReportFilters(3) = "ALL" Then
            str_Sql = str_Sql & ""
        ElseIf ReportFilters(3) = "GROUP" Then
            str_Sql = str_Sql & " and" & _
                             " mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & i.bc(ReportFilters(4)) & "-1))"
        ElseIf ReportFilters(3) = "ONE" Then
            ' A single MC matches on either its name or its alias, with quotes doubled. The
            ' SELECTED cases for items and MCs insert code lists already held on i.bkj.
            str_Sql = str_Sql & " and mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )"
        ElseIf ReportFilters(3) = "SELECTED" Then
            str_Sql = str_Sql & " and mastercode1 in (" & i.bkj.TempSelectedMC & ")"
        End If

        ''Always in last
        str_Sql = str_Sql & " order by vchdate,vchcode"

        rsTemp = New ADODB.Recordset

        ' The query ends ordered by date and then voucher code, and the running balances below
        ' depend on that order to accumulate chronologically. The Recordset created on the
        ' previous line is replaced by the one this call returns.
        rsTemp = g.bq.RunSqlQueryReturn(str_Sql, 1)

        ' i.bki counts records for the progress bar and starts at 1, so the first record already
        ' shows its share. With 4 records the bar reads 25, 50, 75 and 100.
        i.bki = 1

        While rsTemp.EOF <> True

            ' Checked before each record, so a stop raised through reportAbort ends the listing at
            ' a row boundary; rows already added stay in the list.
            If (i.bkj.reportAbort) Then
                Exit While
            End If

            PrgressBar.Value = (i.bki / rsTemp.RecordCount) * 100
            i.bki += 1

            ' Only the first 16 cells are blanked here. The remaining cells a row uses are
            ' rewritten anyway, because every branch below writes the same number of cells for a
            ' given mode.
            LnsList(0) = ""
            LnsList(1) = ""
            LnsList(2) = ""
            LnsList(3) = ""
            LnsList(4) = ""
            LnsList(5) = ""
            LnsList(6) = ""
            LnsList(7) = ""
            LnsList(8) = ""
            LnsList(9) = ""
            LnsList(10) = ""
            LnsList(11) = ""
            LnsList(12) = ""
            LnsList(13) = ""
            LnsList(14) = ""
            LnsList(15) = ""
            bln_ContainsData = 0

            ' Voucher-type 0 rows build no list item. The Else branch adds their quantities to the
            ' opening totals, which the first listed row then uses as the start of its running
            ' balance.
            If rsTemp.Fields("vchtype").Value <> 0 Then
                ' No need to comapare date here as it is already taken cared above

                If i.bkj.Comp_CompanyDateType = i.bkx Then
                    ' When the company date type equals i.bkx the date is passed to i.[as];
                    ' otherwise it is shown as day-month-year.
                    LnsList(bln_ContainsData) = i.[as](CDate(rsTemp.Fields("vchdate").Value))
                Else
                    LnsList(bln_ContainsData) = Format(rsTemp.Fields("vchdate").Value, "dd-MM-yyyy")
                End If

                bln_ContainsData += 1

                lng_LastItemCode = rsTemp.Fields("itemcode").Value

                LnsList(bln_ContainsData) = g.[as].Vchtype2LongName(rsTemp.Fields("vchtype").Value)
                bln_ContainsData += 1

                LnsList(bln_ContainsData) = rsTemp.Fields("vchno").Value
                bln_ContainsData += 1

                LnsList(bln_ContainsData) = rsTemp.Fields("Iname").Value
                bln_ContainsData += 1

                LnsList(bln_ContainsData) = rsTemp.Fields("party").Value
                bln_ContainsData += 1

                ' Each unit block writes price, in, amount in, out, amount out and balance in
                ' column order. A positive quantity fills the In cells, a negative one fills the
                ' Out cells with its sign flipped, and zero leaves both blank. The blank branches
                ' still advance the index so later cells stay under their columns.
                If ReportFilters(11) = "All" Then
                    If ReportFilters(13) = "Y" Then
                        ' Price is the amount divided by this unit's quantity. An out row with
                        ' amount -500 and quantity -20 gives 25, the same as the matching in row.
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value / rsTemp.Fields("mqty1").Value, 2)
                        bln_ContainsData += 1
                    End If
                    If rsTemp.Fields("mqty1").Value > 0 Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("mqty1").Value, 2)
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value, 2)
                            bln_ContainsData += 1
                        End If
                    Else
                        LnsList(bln_ContainsData) = ""
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = ""
                            bln_ContainsData += 1
                        End If
                    End If
                    If rsTemp.Fields("mqty1").Value < 0 Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("mqty1").Value * -1, 2)
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value * -1, 2)
                            bln_ContainsData += 1
                        End If
                    Else
                        LnsList(bln_ContainsData) = ""
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = ""
                            bln_ContainsData += 1
                        End If
                    End If

                    ' The first listed row seeds the main running balance from the summed
                    ' openings, and later rows add to it. With an opening of 10 followed by rows
                    ' of +5 and -3, the balance column shows 15 and then 12.
                    If int_OpenBalMain = 0 Then
                        int_ClsBalMain = dbl_OpenBalMain + rsTemp.Fields("mqty1").Value
                        int_OpenBalMain = 1
                    Else
                        int_TmpClsBal = int_ClsBalMain + rsTemp.Fields("mqty1").Value
                        int_ClsBalMain = int_TmpClsBal
                    End If

                    LnsList(bln_ContainsData) = h.g(int_ClsBalMain, 2)
                    bln_ContainsData += 1

                    ' The alternate and sub prices divide the same shared amount by their own
                    ' quantity. With amount 600, 20 main units and 4 alternate units, the prices
                    ' are 30 and 150.
                    If ReportFilters(13) = "Y" Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value / rsTemp.Fields("aqty1").Value, 2)
                        bln_ContainsData += 1
                    End If
                    If rsTemp.Fields("aqty1").Value > 0 Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("aqty1").Value, 2)
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value, 2)
                            bln_ContainsData += 1
                        End If
                    Else
                        LnsList(bln_ContainsData) = ""
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = ""
                            bln_ContainsData += 1
                        End If
                    End If
                    If rsTemp.Fields("aqty1").Value < 0 Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("aqty1").Value * -1, 2)
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value * -1, 2)
                            bln_ContainsData += 1
                        End If
                    Else
                        LnsList(bln_ContainsData) = ""
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = ""
                            bln_ContainsData += 1
                        End If
                    End If

                    If int_OpenBalAlt = 0 Then
                        int_ClsBalAlt = dbl_OpenBalAlt + rsTemp.Fields("aqty1").Value
                        int_OpenBalAlt = 1
                    Else
                        int_TmpClsBal = int_ClsBalAlt + rsTemp.Fields("aqty1").Value
                        int_ClsBalAlt = int_TmpClsBal
                    End If

                    LnsList(bln_ContainsData) = h.g(int_ClsBalAlt, 2)
                    bln_ContainsData += 1

                    If ReportFilters(13) = "Y" Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value / rsTemp.Fields("sqty1").Value, 2)
                        bln_ContainsData += 1
                    End If
                    If rsTemp.Fields("sqty1").Value > 0 Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("sqty1").Value, 2)
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value, 2)
                            bln_ContainsData += 1
                        End If
                    Else
                        LnsList(bln_ContainsData) = ""
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = ""
                            bln_ContainsData += 1
                        End If
                    End If
                    If rsTemp.Fields("sqty1").Value < 0 Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("sqty1").Value * -1, 2)
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value * -1, 2)
                            bln_ContainsData += 1
                        End If
                    Else
                        LnsList(bln_ContainsData) = ""
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = ""
                            bln_ContainsData += 1
                        End If
                    End If

                    If int_OpenBalSub = 0 Then
                        int_ClsBalSub = dbl_OpenBalSub + rsTemp.Fields("sqty1").Value
                        int_OpenBalSub = 1
                    Else
                        int_TmpClsBal = int_ClsBalSub + rsTemp.Fields("sqty1").Value
                        int_ClsBalSub = int_TmpClsBal
                    End If

                    LnsList(bln_ContainsData) = h.g(int_ClsBalSub, 2)
                    bln_ContainsData += 1
                Else
                    If ReportFilters(13) = "Y" Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value / rsTemp.Fields("qty1").Value, 2)
                        bln_ContainsData += 1
                    End If
                    If rsTemp.Fields("qty1").Value > 0 Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("qty1").Value, 2)
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value, 2)
                            bln_ContainsData += 1
                        End If
                    Else
                        LnsList(bln_ContainsData) = ""
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = ""
                            bln_ContainsData += 1
                        End If
                    End If
                    If rsTemp.Fields("qty1").Value < 0 Then
                        LnsList(bln_ContainsData) = h.g(rsTemp.Fields("qty1").Value * -1, 2)
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = h.g(rsTemp.Fields("amt").Value * -1, 2)
                            bln_ContainsData += 1
                        End If
                    Else
                        LnsList(bln_ContainsData) = ""
                        bln_ContainsData += 1
                        If ReportFilters(13) = "Y" Then
                            LnsList(bln_ContainsData) = ""
                            bln_ContainsData += 1
                        End If
                    End If

                    ' Single-unit mode keeps one running balance, seeded from dbl_OpenBal on the
                    ' first listed row, just as the three All-mode balances are.
                    If int_OpenBal = 0 Then
                        int_ClsBal = dbl_OpenBal + rsTemp.Fields("qty1").Value
                        int_OpenBal = 1
                    Else
                        int_ClsBal = int_ClsBal + rsTemp.Fields("qty1").Value
                    End If

                    LnsList(bln_ContainsData) = h.g(int_ClsBal, 2)
                    bln_ContainsData += 1
                End If

                ' The whole array becomes the item and its subitems; cells past the last column
                ' are not shown.
                LnsItem = New ListViewItem(LnsList)

                If rsTemp.Fields("vchtype").Value <> 0 Then
                    ' The tag joins voucher code, series code and voucher type with semicolons, so
                    ' code reading the selected row can split it back into those three values.
                    LnsItem.Tag = rsTemp.Fields("Vchcode").Value & ";" & rsTemp.Fields("series").Value & ";" & rsTemp.Fields("vchtype").Value
                Else ' for Openings
                    LnsItem.Tag = rsTemp.Fields("Itemcode").Value & ";"

                End If

                MastList.Items.Add(LnsItem)
            Else
                If ReportFilters(11) = "All" Then
                    ' All opening rows returned for the bar code are summed per unit into one
                    ' opening figure for each unit.
                    dbl_OpenBalMain += h.g(rsTemp.Fields("mqty1").Value, 2)
                    dbl_OpenBalAlt += h.g(rsTemp.Fields("aqty1").Value, 2)
                    dbl_OpenBalSub += h.g(rsTemp.Fields("sqty1").Value, 2)
                Else
                    dbl_OpenBal += h.g(rsTemp.Fields("qty1").Value, 2)
                End If
            End If

            ' Runs for every record, opening rows included. The item's parent group decides which
            ' parameterconfig row is read: the row stored under item group -1 when the group uses
            ' the Comp setting, otherwise the group's own row.
            With g.av.LoadItemGrpMaster(g.[as].MasterCode2ParGrpCode(rsTemp.Fields("itemcode").Value))
                If .ParameterConfigType = enuParameterConfig.Comp Then
                    con_Query = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    con_Query = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & g.[as].MasterCode2ParGrpCode(rsTemp.Fields("itemcode").Value) & ")"
                End If
            End With
            Dim rsTemp3 As ADODB.Recordset = New ADODB.Recordset
            rsTemp3 = g.bq.RunSqlQueryReturn(con_Query, 1)
            Do Until rsTemp3.EOF = True

                ' For the ALL and SELECTED item scopes the parameter count comes from the global
                ' setting; for the other scopes it comes from the config row just read. Either
                ' way, the label pairs each caption p1 to p5 with the name of this record's
                ' parameter code. Each pass overwrites the label, so its final text belongs to the
                ' last record read.
                If ReportFilters(0) = "ALL" Or _
                   ReportFilters(0) = "SELECTED" Then

                    'To set Filter values
                    If g.bc.udtInvParameterDet.NumberofParameter = 1 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                    ElseIf g.bc.udtInvParameterDet.NumberofParameter = 2 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value) & " , " & rsTemp3.Fields("p2").Value & "=" & g.[as].MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                    ElseIf g.bc.udtInvParameterDet.NumberofParameter = 3 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value) & " , " & rsTemp3.Fields("p2").Value & "=" & g.[as].MasterParameterCode2Name(rsTemp.Fields("para2").Value) & " , " & rsTemp3.Fields("p3").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para3").Value)
                    ElseIf g.bc.udtInvParameterDet.NumberofParameter = 4 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value) & " , " & rsTemp3.Fields("p2").Value & "=" & g.[as].MasterParameterCode2Name(rsTemp.Fields("para2").Value) & " , " & rsTemp3.Fields("p3").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para3").Value) & " , " & rsTemp3.Fields("p4").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para4").Value)
                    ElseIf g.bc.udtInvParameterDet.NumberofParameter = 5 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value) & " , " & rsTemp3.Fields("p2").Value & "=" & g.[as].MasterParameterCode2Name(rsTemp.Fields("para2").Value) & " , " & rsTemp3.Fields("p3").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para3").Value) & " , " & rsTemp3.Fields("p4").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para4").Value) & " , " & rsTemp3.Fields("p5").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para5").Value)
                    End If
                Else
                    'To set Filter values
                    If rsTemp3.Fields("numberofparameter").Value = 1 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value)
                    ElseIf rsTemp3.Fields("numberofparameter").Value = 2 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value) & " , " & rsTemp3.Fields("p2").Value & "=" & g.[as].MasterParameterCode2Name(rsTemp.Fields("para2").Value)
                    ElseIf rsTemp3.Fields("numberofparameter").Value = 3 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value) & " , " & rsTemp3.Fields("p2").Value & "=" & g.[as].MasterParameterCode2Name(rsTemp.Fields("para2").Value) & " , " & rsTemp3.Fields("p3").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para3").Value)
                    ElseIf rsTemp3.Fields("numberofparameter").Value = 4 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value) & " , " & rsTemp3.Fields("p2").Value & "=" & g.[as].MasterParameterCode2Name(rsTemp.Fields("para2").Value) & " , " & rsTemp3.Fields("p3").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para3").Value) & " , " & rsTemp3.Fields("p4").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para4").Value)
                    ElseIf rsTemp3.Fields("numberofparameter").Value = 5 Then
                        Lbl_Header3.Text = rsTemp3.Fields("p1").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para1").Value) & " , " & rsTemp3.Fields("p2").Value & "=" & g.[as].MasterParameterCode2Name(rsTemp.Fields("para2").Value) & " , " & rsTemp3.Fields("p3").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para3").Value) & " , " & rsTemp3.Fields("p4").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para4").Value) & " , " & rsTemp3.Fields("p5").Value & " = " & g.[as].MasterParameterCode2Name(rsTemp.Fields("para5").Value)
                    End If
                End If

                rsTemp3.MoveNext()

            Loop
            ' Each record opens and closes its own config recordset.
            rsTemp3.Close()

            'To set Header Values

            If ReportFilters(0) = "ALL" Then
                ' Header 4 is rewritten from each record. For ONE it also shows unit names taken
                ' from the current record, so it reflects the last record read. SELECTED has no
                ' branch and leaves the label unchanged.
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then

                If ReportFilters(11) = "All" Then
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(2) & ", M.U(" & rsTemp.Fields("munit").Value & "), A.U(" & rsTemp.Fields("aunit").Value & "), S.U(" & rsTemp.Fields("sunit").Value & ")"
                Else
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(2) & "(" & rsTemp.Fields("unit").Value & ")"
                End If

            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If

            ' Opening and closing texts are rebuilt for each record from the running totals, so
            ' after the loop they show the totals reached at the last record, with that record's
            ' unit names.
            If ReportFilters(11) = "All" Then
                Lbl_Header5.Text = "Opn. Bal. : " & h.g(dbl_OpenBalMain, 2) & "(" & rsTemp.Fields("munit").Value & ")" & ", " & h.g(dbl_OpenBalAlt, 2) & "(" & rsTemp.Fields("aunit").Value & ")" & ", " & h.g(dbl_OpenBalSub, 2) & "(" & rsTemp.Fields("sunit").Value & ")"
                Lbl_Footer4.Text = "Cls. Bal. : " & h.g(int_ClsBalMain, 2) & "(" & rsTemp.Fields("munit").Value & ")," & h.g(int_ClsBalAlt, 2) & "(" & rsTemp.Fields("aunit").Value & ")," & h.g(int_ClsBalSub, 2) & "(" & rsTemp.Fields("sunit").Value & ")"
            Else
                Lbl_Header5.Text = "Opening Balance : " & h.g(dbl_OpenBal, 2) & "(" & rsTemp.Fields("unit").Value & ")"
                Lbl_Footer4.Text = "Closing Balance : " & h.g(int_ClsBal, 2) & "(" & rsTemp.Fields("unit").Value & ")"
            End If

            ' Advancing only after the labels are set lets the label code above still read the
            ' current record's fields.
            rsTemp.MoveNext()

        End While
        rsTemp.Close()

        ' This exit sets the same flags as the early exit, reportAbort and tmpentercnt both True,
        ' and hides the progress bar. DoEvents lets the form repaint before control returns.
        i.bkj.tmpentercnt = True
        i.bkj.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
