' Builds the party-wise purchase quotation comparison report in a ListView, showing for each party
' the lowest-priced quotation of every item it quoted in the date range. Three nested recordsets
' drive the work: parties from the filtered date range, then that party's item codes, then a top-1
' query per party and item sorted by price. ReportFilters slot 0 picks the party filter, slots 1
' and 2 hold the group or party/category name, and slots 3 and 4 hold the from and to dates used
' in headers and every query. AppGlobals.reportAbort and the ByRef ReportReload flag decide
' whether a run starts and when it stops, and the footer array is rebuilt from the finished list.
Imports ADODB
Partial Public Class QuotationRepModule
    Public Sub loadPartyWisecomparison(ByRef LableHading As Label, _
                                           ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                           ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                           ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                           ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const RepDateBS As String = CompanyDateTypeAD
        ' A repeat call while the refresh box is checked and ReportReload is already True rebuilds
        ' nothing; it only sets the end-of-report flags, hides the progress bar and returns,
        ' leaving the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set here so the next refreshing call takes the early exit above.
        ReportReload = True
        'the heading to the report
        LableHading.Text = "Purchase Quotation Comparison(Party-Wise)"
        ' The same voucher type and rectype 16 filter every query below, so all three levels work
        ' on the same set of rows.
        Dim Vchtype As Long = 27 'get purchase quotation vchtype

        ' clear the list
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call ClearFotter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Call ClearFotter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        'gives the coloumn 
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Best Price", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        Call SetListViewColor(MastList)

        'displays summary information of the report
        'info is stored in an arraylist 
        If ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Party Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Party Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Party Category : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Selected Parties"
        Else
            Lbl_Header2.Text = "All Parties"
        End If


        ' When the company date type equals RepDateBS the range goes through BSDate; otherwise the
        ' filter dates are parsed with CDate and shown as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = RepDateBS Then
            Lbl_Header5.Text = "From : " & BSDate(ReportFilters(3)) & " To : " & BSDate(ReportFilters(4))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        ' Row buffer reused for every list row; only the first six slots are filled, one per
        ' column added above.
        Dim BItems(40) As String

        'to load data into the list
        MastList.BeginUpdate()


        ' Salcode and FITemno hold the party and item of the previous inner row and start at -1,
        ' so the first row is processed unless a code is -1; LastPartyCode starts as Nothing so
        ' the first printed row shows its party name.
        Dim Salcode As Long = -1, FITemno As Long = -1
        Dim LastPartyCode As Object = Nothing
        ' Outer query: parties with matching rows in the date range, with both range ends
        ' inclusive.
        Dim SQuery1 As String = "select Partycode from vchitemref where vchtype=" & Vchtype & " and rectype = " & 16 & ""
        SQuery1 = SQuery1 & "  and dated>=" & RepDateFunctionLocal(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & RepDateFunctionLocal(CDate(ReportFilters(4)), 0, False) & ""
        If ReportFilters(0) = "ALL" Then 'for all
            SQuery1 = SQuery1 & ""

        ElseIf ReportFilters(0) = "GROUP" Then 'for group
            SQuery1 = SQuery1 & " and  partycode in (select code from master1 where parentgrp in (" & MasterData.MasterName2Code(ReportFilters(1), 1, 0) & "))"

        ElseIf ReportFilters(0) = "ONE" Then 'for one account
            SQuery1 = SQuery1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""

        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedAccount is pasted in as it stands, so it must already be a
            ' comma-separated list of party codes.
            SQuery1 = SQuery1 & " and partycode in (" & AppGlobals.TempSelectedAccount & ")"

        ElseIf ReportFilters(0) = "CATEGORY" Then 'for account category

            SQuery1 = SQuery1 & " and partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))"

        End If

        ' Grouping collapses a party's many voucher rows to one code, and the ordering fixes the
        ' party order of the report.
        SQuery1 = SQuery1 + " group by partycode order by partycode"


        Dim RsType As New Recordset

        RsType = QueryExecutor.RunSqlQueryReturn(SQuery1, 1)


        ' Progress is the share of parties done: with 4 parties the bar reads 25, 50, 75 and 100.
        ProgressCounter = 1
        While Not RsType.EOF

            ' reportAbort is checked once per party; if it is already True on entry the loop stops
            ' before the first party, so it must be cleared before this method runs.
            If AppGlobals.reportAbort = True Then
                Exit While
            End If

            PrgressBar.Value = CInt(ProgressCounter / RsType.RecordCount * 100)
            ProgressCounter += 1
            ' Item rows are not grouped, so an item quoted several times appears several times;
            ' ordering by itemcode makes those repeats adjacent, which the check below relies on.
            Dim Squery As String = "select itemcode from vchitemref where partycode=" & RsType.Fields("partycode").Value & " and vchtype=" & Vchtype & " and rectype = " & 16 & " and " _
            & " dated>=" & RepDateFunctionLocal(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & RepDateFunctionLocal(CDate(ReportFilters(4)), 0, False) & " order by itemcode"

            Dim rstype2 As New Recordset

            rstype2 = QueryExecutor.RunSqlQueryReturn(Squery, 1)


            While Not rstype2.EOF
                ' The three OR terms together mean not the same item and party as the previous
                ' row, so only an adjacent repeat is skipped: item codes 10, 10, 12 for one party
                ' run the query for 10 and 12 once each. Because parties are distinct, a new
                ' party's first item always passes.
                If CBool((FITemno <> rstype2.Fields("itemcode").Value And Salcode <> RsType.Fields("partycode").Value) Or (FITemno <> rstype2.Fields("itemcode").Value And Salcode = RsType.Fields("partycode").Value) Or (FITemno = (rstype2.Fields("itemcode").Value) And Salcode <> RsType.Fields("partycode").Value)) Then
                    ' The subquery groups this party's rows for the item per voucher and
                    ' reference, and top 1 with ascending price keeps only the cheapest, so at
                    ' most one row comes back per party and item.
                    Squery1 = "select top 1 * from(select dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype," _
                        & "(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series" _
                        & ",(select name from master1 as m where m.code=vchitemref.itemcode)as Iname,"
                    Squery1 = Squery1 + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
                    ' qty1 sums only method 1 quantities for the same refcode, while pqty1 below
                    ' sums every method; the list shows pqty1.
                    Squery1 = Squery1 + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & Vchtype & ")  and ip.rectype = " & 16 & "  and ip.partycode=" & RsType.Fields("partycode").Value & " and ip.itemcode=" & rstype2.Fields("itemcode").Value & " and  ip.vchtype<>0     and ip.refcode=vchitemref.refcode  and ip.method=1) as qty1,"
                    Squery1 = Squery1 + " (select sum(Mainqty) from vchitemref as ip where ip.vchtype in(" & Vchtype & ")  and ip.rectype = " & 16 & "  and ip.partycode=" & RsType.Fields("partycode").Value & " and ip.itemcode=" & rstype2.Fields("itemcode").Value & " and  ip.vchtype<>0     and ip.refcode=vchitemref.refcode) as pqty1,"
                    Squery1 = Squery1 + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "
                    ' price is the average unit rate over method 1 rows of the same refcode:
                    ' amount 500 over quantity 20 gives 25.
                    Squery1 = Squery1 + " (select (sum(amount)/sum(Mainqty)) from vchitemref as ip where ip.vchtype in(" & Vchtype & ")  and ip.rectype = " & 16 & "  and ip.partycode=" & RsType.Fields("partycode").Value & " and ip.itemcode=" & rstype2.Fields("itemcode").Value & " and  ip.vchtype<>0     and ip.refcode=vchitemref.refcode and ip.method=1) as price,"
                    Squery1 = Squery1 + " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & Vchtype & ")  and ip.rectype = " & 16 & "  and ip.partycode=" & RsType.Fields("partycode").Value & " and ip.itemcode=" & rstype2.Fields("itemcode").Value & " and  ip.vchtype<>0     and ip.refcode=vchitemref.refcode and ip.method=1) as amt "
                    Squery1 = Squery1 + "  from vchitemref where itemcode=" & rstype2.Fields("itemcode").Value & " and partycode=" & RsType.Fields("partycode").Value & " and rectype = " & 16 & "  and vchtype in(" & Vchtype & ") "
                    Squery1 = Squery1 + "   and dated>=" & RepDateFunctionLocal(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & RepDateFunctionLocal(CDate(ReportFilters(4)), 0, False) & ""
                    Squery1 = Squery1 & " group by dated,refcode,refno,duedate,itemcode,bincode,mccode,method,partycode,vchcode,vchno,vchtype  ) as v order by partycode,price asc"
                    Dim RsType1 As New Recordset

                    RsType1 = QueryExecutor.RunSqlQueryReturn(Squery1, 1)

                    While Not RsType1.EOF
                        ' Slots 0 to 20 are blanked for each row so no value from the previous row
                        ' leaks into a column.
                        BItems(0) = ""
                        BItems(1) = ""
                        BItems(2) = ""
                        BItems(3) = ""
                        BItems(4) = ""
                        BItems(5) = ""
                        BItems(6) = ""
                        BItems(7) = ""
                        BItems(8) = ""
                        BItems(9) = ""
                        BItems(10) = ""
                        BItems(11) = ""
                        BItems(12) = ""
                        BItems(13) = ""
                        BItems(14) = ""
                        BItems(15) = ""
                        BItems(16) = ""
                        BItems(17) = ""
                        BItems(18) = ""
                        BItems(19) = ""
                        BItems(20) = ""
                        Dim i As Integer = 0
                        ' Only the first row of a party gets the party name; later rows leave
                        ' column 0 blank so the name reads as a group heading. Quantity and price
                        ' use the currency decimal places in both branches.
                        If LastPartyCode <> RsType1.Fields("partycode").Value Then
                            LastPartyCode = RsType1.Fields("partycode").Value
                            BItems(i) = RsType1.Fields("pname").Value
                            i += 1
                            BItems(i) = RsType1.Fields("iname").Value
                            i += 1
                            BItems(i) = StrRepDecimal(RsType1.Fields("pqty1").Value, ApplationDefault.CurrencyDecimalPlace)
                            i += 1
                            BItems(i) = StrRepDecimal(RsType1.Fields("price").Value, ApplationDefault.CurrencyDecimalPlace)
                            i += 1
                            BItems(i) = Trim(RsType1.Fields("vchno").Value)
                            i += 1
                            If AppGlobals.Comp_CompanyDateType = RepDateBS Then
                                BItems(i) = BSDate(RsType1.Fields("dated").Value)
                            Else
                                BItems(i) = Format(RsType1.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            i += 1
                        Else
                            BItems(i) = ""
                            i += 1
                            BItems(i) = RsType1.Fields("iname").Value

                            i += 1
                            BItems(i) = StrRepDecimal(RsType1.Fields("pqty1").Value, ApplationDefault.CurrencyDecimalPlace)

                            i += 1
                            BItems(i) = StrRepDecimal(RsType1.Fields("price").Value, ApplationDefault.CurrencyDecimalPlace)

                            i += 1
                            BItems(i) = Trim(RsType1.Fields("vchno").Value)

                            i += 1
                            If AppGlobals.Comp_CompanyDateType = RepDateBS Then
                                BItems(i) = BSDate(RsType1.Fields("dated").Value)
                            Else
                                BItems(i) = Format(RsType1.Fields("dated").Value, "dd-MM-yyyy")
                            End If

                            i += 1

                        End If

                        ' Set again after both branches so the next row compares against this
                        ' row's party.
                        LastPartyCode = RsType1.Fields("partycode").Value
                        ' AddListRow receives the buffer with the voucher and party codes;
                        ' separately, a ListViewItem is built from the same buffer and added
                        ' directly.
                        AddListRow(MastList, BItems, RsType1.Fields("Vchcode").Value, 1, 1, 1, RsType1.Fields("PartyCode").Value)
                        Dim ObjItem As New ListViewItem(BItems)
                        ' Tag format is vchcode;series;vchtype; with a trailing semicolon.
                        ObjItem.Tag = RsType1.Fields("vchcode").Value & ";" & RsType1.Fields("series").Value & ";" & RsType1.Fields("vchtype").Value & ";"
                        MastList.Items.Add(ObjItem)
                        RsType1.MoveNext()
                    End While
                    RsType1.Close()


                End If
                ' Recorded after every inner row, skipped ones included, so the repeat check
                ' always compares with the row just read.
                FITemno = CLng(rstype2.Fields("itemcode").Value)
                Salcode = CLng(RsType.Fields("partycode").Value)
                rstype2.MoveNext()
            End While
            rstype2.Close()
            RsType.MoveNext()
        End While
        RsType.Close()

        'function to generate the footer of list box
        Throw_Total_Footer = Calculate_Footer_Values(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        'end of report data generation
        'to display data in listview with a border
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both flags are left True after a normal finish, the same state the early exit sets.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
