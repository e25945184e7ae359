' Fills a ListView with a day-book report built from tran2 rows in a date range, showing the
' voucher's date, series and number only on the first line of each voucher. Each voucher may be
' followed by optional detail lines taken from tran1, tran2, masteropening and vchotherinfo. A
' single query drives the main loop. Each time the voucher code changes, the detail blocks for the
' voucher just finished are emitted, and after the loop the same blocks are emitted for the last
' voucher. Column totals go back to the caller through Throw_Total_Footer, and the
' RefreshReport/ReportReload pair and the ReportOptions flags decide whether the work runs at all.
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Items 0 and 1 are the date bounds. Item 2 is the master1
    ''' column shown as the account. Items 3, 4, 5 and 6 turn on the narration, other-information,
    ''' item and masteropening blocks when "Y". Item 8 turns on approval marking. Item 9 set to "N"
    ''' drops rows whose t3 is PDC.
    ''' </summary>
    Public Sub Load_Day_Book_FullVoucher_Old(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, _
                                         ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                                         ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                                         ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                                         ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                                         ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                                         ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                                         ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' This starts False and is set True once the first voucher's header line has been built.
        ' Every detail block checks it, so nothing is emitted for the sentinel voucher before the
        ' first record. The blocks after the loop run only if at least one voucher was read.
        Dim Throw_BoldHead As Boolean


        ' This row buffer is reused for every ListView line, so each block blanks the cells it
        ' does not set before building an item. With the offset applied, the highest index written
        ' is 7.
        Dim List_View_Item_String(10) As String
        Dim lvi As ListViewItem

        Dim Qrystr As String
        Dim rs1 As ADODB.Recordset

        Dim rs As ADODB.Recordset
        Dim Qrystr1, Qrystr2 As String

        Dim compareaccount As String
        ' This is a column offset of 0 or 1. When approval marking is on, every data column shifts
        ' right by one so that column 0 can hold the "*" marker.
        Dim Throw_IsDr As Integer

        Dim ItemHead As ADODB.Recordset
        Dim tmpFlexi As String
        Dim rsTmp1 As ADODB.Recordset


        Dim ReportRefreshered As Boolean

        ' The method runs only when it is not both asked to refresh and already loaded. Otherwise
        ' it sets the same closing flags as a normal finish and returns without touching the list.
        ReportRefreshered = RefreshReport.Checked And ReportReload
        If ReportRefreshered Then

            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ' ReportReload is ByRef, so the caller sees True. A later call with RefreshReport
            ' ticked then takes the early exit above.
            ReportReload = True
        End If

        Call Generate_Report_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim Vouchervalue As Double
        ' The string is converted to Double. This starting value makes the first record compare as
        ' a new voucher, which starts the header logic.
        Vouchervalue = "99999999999.99"


        Throw_IsDr = 0

        ' Example: with item 8 = "Y", the date lands in column 1, the account in column 4 and the
        ' narration in column 7, while column 0 is left for "*".
        If ReportFilters(8) = "Y" Then  'if acctoapproval is checked
            Throw_IsDr = 1

        End If
        Call MASTER_ListView_ColumnHeader_Generate("DayBook", MastList)


        ' Both branches render the inclusive bounds ReportFilters(0) and ReportFilters(1). The
        ' branch only changes the date format used in the header.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header2.Text = "From : " & Format_Financial_Year(ReportFilters(0)) & " To : " & Format_Financial_Year(ReportFilters(1))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If


        Lbl_Footer1.Text = "Note: If You Found Any Red Coloured Vouchers Then Use 'Regenerate Vouchers' Option From Housekeeping."
        Lbl_Footer1.Width = MastList.Width

        ' The grouping below includes mastercode1 and srno, so each tran2 row stays its own result
        ' row, and val is that row's v8. ReportFilters(2) is spliced into the SQL as the master1
        ' column read for the account.
        Qrystr = "select dated,vchcode,vchno,sum(v8) as val,(select " & ReportFilters(2) & " from master1 where code=tran2.mastercode1) as Account,seriescode ,vchtype "


        Qrystr = Qrystr & ",(select Alias from master1 where code=tran2.seriescode) as seriescode1"
        ' v40 and approvalstatus from the voucher's tran1 row come back as vchaproval and
        ' vchaproval1. The star and the maroon colour are both decided from this pair.
        Qrystr = Qrystr & ",(select v40 from tran1 where vchcode = Tran2.vchcode and SeriesCode = tran2.SeriesCode  and Dated = tran2.Dated) as vchaproval,(select approvalstatus from tran1 where vchcode = Tran2.vchcode and SeriesCode = tran2.SeriesCode  and Dated = tran2.Dated) as vchaproval1"
        Qrystr = Qrystr & ",(select narration1 from tran1 where vchcode = tran2.vchcode  and Dated = tran2.Dated) as nar1 "
        Qrystr = Qrystr & " from tran2 "
        ' Only trantype 0 and 1000 rows form the main lines. Item lines of trantype 1 and 2 are
        ' fetched separately, per voucher, in the item block.
        Qrystr = Qrystr & " where trantype in (0,1000)"

        If ReportFilters(9) = "N" Then
            Qrystr = Qrystr & "  and  ( t3 not like  'PDC'  or t3 is null )   "
        End If


        ' Both bounds are inclusive. The dates go through FormatDateLiteral before being placed in
        ' the SQL text.
        Qrystr = Qrystr & " and dated >= " & CStr(FormatDateLiteral(CDate(ReportFilters(0)), 0, False)) & " and dated <= " & CStr(FormatDateLiteral(CDate(ReportFilters(1)), 0, False)) & "  "
        If ReportFilters(8) <> "Y" Then  'if acctoapproval is not checked    
            ' Without approval marking, only vouchers whose tran1 row has approvalstatus 0 or a
            ' nonzero v40 are kept. This is exactly the complement of the star condition used when
            ' marking is on.
            Qrystr = Qrystr & " and vchcode in (select vchcode from Tran1 where (Approvalstatus = 0 or v40 <> 0)) "

        End If
        Qrystr = Qrystr & " group by dated,vchcode,vchno,seriescode ,vchtype,mastercode1,srno "
        ' Ordering by dated then vchcode keeps a voucher's rows adjacent. The change test on
        ' vchcode in the loop relies on this to emit each voucher's header and detail blocks once.
        Qrystr = Qrystr & " order by dated,vchcode,vchno,srno"

        rs1 = New ADODB.Recordset
        rs1 = QueryExecutor.RunSqlQueryReturn(Qrystr, 1)


        compareaccount = ""

        Dim vchSercode, vchtype As Integer
        ' These start values are replaced from the first record before any detail block can read
        ' them, because those blocks wait for Throw_BoldHead.
        vchSercode = 9999999
        vchtype = 9999999

        ProgressCounter = 1
        MastList.BeginUpdate()
        ' Per record: mark approval, flush the previous voucher's detail blocks on a voucher
        ' change, fill the account and amount columns, then add the line only if the amount is
        ' nonzero.
        Do While Not rs1.EOF


            ' If ReportOptions.reportAbort is already True on entry, the loop stops at its first
            ' record. The method itself sets the flag True when it finishes, so something else
            ' must clear it before another run can reach this point.
            If ReportOptions.reportAbort Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If

            ' The percentage is cast to the bar's integer Value. Example: with 200 records, the
            ' 50th pass sets 50 / 200 * 100 = 25.
            PrgressBar.Value = ProgressCounter / rs1.RecordCount * 100
            ProgressCounter = ProgressCounter + 1


            ' Clears the cells of the previous line. When Throw_IsDr is 0, index 0 is simply
            ' cleared twice.
            List_View_Item_String(0) = ""
            List_View_Item_String(0 + Throw_IsDr) = ""
            List_View_Item_String(1 + Throw_IsDr) = ""
            List_View_Item_String(2 + Throw_IsDr) = ""
            List_View_Item_String(3 + Throw_IsDr) = ""
            List_View_Item_String(4 + Throw_IsDr) = ""
            List_View_Item_String(5 + Throw_IsDr) = ""
            List_View_Item_String(6 + Throw_IsDr) = ""


            ' Only the first row of a voucher can get the star: v40 = 0 together with a nonzero
            ' approvalstatus means unapproved.
            If ReportFilters(8) = "Y" Then  'if acctoapproval is checked
                List_View_Item_String(0) = ""

                If Vouchervalue <> rs1("vchcode").Value Then
                    If rs1("Vchaproval").Value = 0 And rs1("Vchaproval1").Value <> 0 Then
                        List_View_Item_String(0) = "*"

                    End If


                End If
            End If


            ' At this point Vouchervalue, vchSercode and vchtype still hold the previous voucher.
            ' The blocks inside therefore describe the voucher that just ended, before the new
            ' voucher's header is written.
            If Vouchervalue <> rs1("vchcode").Value Then

                ' The star belongs to the new voucher's header line. It is parked here so the
                ' previous voucher's detail lines do not show it, and it is restored after the
                ' blocks.
                Dim vchStar As String = List_View_Item_String(0)
                List_View_Item_String(0) = ""
                If ReportFilters(3) = "Y" Then 'narration1 of tran1 not for master


                    ' Adds the previous voucher's non-empty narration2 text in blue, one line per
                    ' matching tran1 row.
                    If Throw_BoldHead Then
                        rs = New ADODB.Recordset
                        Qrystr1 = "select narration1,narration2 from tran1"
                        Qrystr1 = Qrystr1 & " where  vchcode=" & CStr(Vouchervalue) & "  "


                        rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                        Do While Not rs.EOF

                            List_View_Item_String(0 + Throw_IsDr) = ""
                            List_View_Item_String(1 + Throw_IsDr) = ""
                            List_View_Item_String(2 + Throw_IsDr) = ""
                            List_View_Item_String(3 + Throw_IsDr) = ""
                            List_View_Item_String(4 + Throw_IsDr) = ""
                            List_View_Item_String(5 + Throw_IsDr) = ""
                            List_View_Item_String(6 + Throw_IsDr) = ""

                            If Len(rs("narration2").Value) <> 0 Then
                                List_View_Item_String(3 + Throw_IsDr) = rs("narration2").Value
                                lvi = New ListViewItem(List_View_Item_String)
                                lvi.ForeColor = Color.Blue
                                lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype) & ";"

                                MastList.Items.Add(lvi)

                            End If
                            rs.MoveNext()


                        Loop

                    End If

                End If
                ' The item block lists the trantype 1 rows first and then the trantype 2 rows,
                ' each in srno order, in chocolate.
                If ReportFilters(5) = "Y" Then


                    If Throw_BoldHead Then
                        rs = New ADODB.Recordset
                        Qrystr1 = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,v145,  v1, v2, v11,v3,trantype,v7 from tran2 "
                        Qrystr1 = Qrystr1 & " where trantype in (1 , 2) and vchcode=" & CStr(Vouchervalue) & "  "
                        Qrystr1 = Qrystr1 & " order by trantype,srno"

                        rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                        Do While Not rs.EOF

                            List_View_Item_String(0 + Throw_IsDr) = ""
                            List_View_Item_String(1 + Throw_IsDr) = ""
                            List_View_Item_String(2 + Throw_IsDr) = ""
                            List_View_Item_String(3 + Throw_IsDr) = ""
                            List_View_Item_String(4 + Throw_IsDr) = ""
                            List_View_Item_String(5 + Throw_IsDr) = ""
                            List_View_Item_String(6 + Throw_IsDr) = ""


                            ' For trantype 1, a negative v145 is shown as its absolute value.
                            ' Example: v145 = -4 shows 4.00, followed by v2 after "@" and v11
                            ' after "=".
                            If rs.Fields("trantype").Value = 1 Then

                                If rs.Fields("v145").Value < 0 Then

                                    List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & " :       " & CStr(FormatAmount(rs.Fields("v145").Value * -1, 2)) & "      @        " & CStr(FormatAmount(rs.Fields("v2").Value, 2)) & "        =    " & CStr(FormatAmount(rs.Fields("v11").Value, 2))
                                Else
                                    List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & " :       " & CStr(FormatAmount(rs.Fields("v145").Value, 2)) & "      @        " & CStr(FormatAmount(rs.Fields("v2").Value, 2)) & "        =    " & CStr(FormatAmount(rs.Fields("v11").Value, 2))

                                End If

                            ElseIf rs.Fields("trantype").Value = 2 Then

                                ' For trantype 2 with v7 = 0, the line shows only v1 + v2. With a
                                ' nonzero v7, that value is shown as a percentage before the
                                ' total.
                                If rs.Fields("v7").Value = 0 Then

                                    List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & "  =  " & CStr(FormatAmount(rs.Fields("v1").Value + rs.Fields("v2").Value, 2))

                                ElseIf rs.Fields("v7").Value <> 0 Then

                                    ' Example: v1 = 0 and v2 = -18 gives a sum that is not above
                                    ' zero, so the line shows 0 + 18 = 18.00.
                                    If rs.Fields("v1").Value + rs.Fields("v2").Value > 0 Then
                                        List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & "       @   " & CStr(FormatAmount(rs.Fields("v7").Value, 2)) & "  %     =  " & CStr(FormatAmount(rs.Fields("v1").Value + rs.Fields("v2").Value, 2))
                                    Else
                                        List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & "       @   " & CStr(FormatAmount(rs.Fields("v7").Value, 2)) & "  %     =  " & CStr(FormatAmount(rs.Fields("v1").Value + (rs.Fields("v2").Value * -1), 2))
                                    End If

                                End If

                            End If


                            lvi = New ListViewItem(List_View_Item_String)
                            lvi.ForeColor = Color.Chocolate
                            lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype) & ";"

                            MastList.Items.Add(lvi)
                            rs.MoveNext()

                        Loop


                    End If

                    'summary of quantity
                    If Throw_BoldHead Then
                        rs = New ADODB.Recordset
                        Qrystr1 = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode  and Dated = tran2.Dated) as amount from tran2 "
                        Qrystr1 = Qrystr1 & " where trantype = 1 and vchcode=" & CStr(Vouchervalue) & "  "
                        Qrystr1 = Qrystr1 & " group by vchcode"

                        rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                        Do While Not rs.EOF

                            List_View_Item_String(0 + Throw_IsDr) = ""
                            List_View_Item_String(1 + Throw_IsDr) = ""
                            List_View_Item_String(2 + Throw_IsDr) = ""
                            List_View_Item_String(3 + Throw_IsDr) = ""
                            List_View_Item_String(4 + Throw_IsDr) = ""
                            List_View_Item_String(5 + Throw_IsDr) = ""
                            List_View_Item_String(6 + Throw_IsDr) = ""
                            If rs.Fields("totalqty").Value > 0 Then
                                List_View_Item_String(3 + Throw_IsDr) = "**** Total Qty = " & Format_Unknown_Unit_To_String(CStr(rs.Fields("totalqty").Value), InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                            Else
                                List_View_Item_String(3 + Throw_IsDr) = "**** Total Qty = " & Format_Unknown_Unit_To_String(CStr(rs.Fields("totalqty").Value * -1), InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                            End If

                            lvi = New ListViewItem(List_View_Item_String)
                            lvi.ForeColor = Color.Chocolate
                            lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype) & ";"

                            MastList.Items.Add(lvi)
                            rs.MoveNext()

                        Loop


                    End If


                End If


                'mastiropening
                If ReportFilters(6) = "Y" Then

                    ' masteropening rows linked to the voucher are listed in cornflower blue,
                    ' showing method, refno, a signed amount and the due date.
                    If Throw_BoldHead Then
                        rs = New ADODB.Recordset
                        Qrystr1 = "select method,refno,amount,duedate,dc from masteropening "
                        Qrystr1 = Qrystr1 & " where  vchcode=" & CStr(Vouchervalue) & "  "


                        rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                        Do While Not rs.EOF

                            List_View_Item_String(0 + Throw_IsDr) = ""
                            List_View_Item_String(1 + Throw_IsDr) = ""
                            List_View_Item_String(2 + Throw_IsDr) = ""
                            List_View_Item_String(3 + Throw_IsDr) = ""
                            List_View_Item_String(4 + Throw_IsDr) = ""
                            List_View_Item_String(5 + Throw_IsDr) = ""
                            List_View_Item_String(6 + Throw_IsDr) = ""

                            Dim Closeing_Amt_Dr_Cr
                            Closeing_Amt_Dr_Cr = 0

                            ' dc 1 shows the amount with " Dr.", and dc 2 shows the amount times
                            ' -1 with " Cr.". Any other dc leaves the value at 0.
                            If rs.Fields("dc").Value = 1 Then
                                Closeing_Amt_Dr_Cr = FormatAmount(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            ElseIf rs.Fields("dc").Value = 2 Then
                                Closeing_Amt_Dr_Cr = FormatAmount(rs.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            End If


                            List_View_Item_String(3 + Throw_IsDr) = rs.Fields("method").Value & " :" & rs.Fields("refno").Value & "     Amt. " & Closeing_Amt_Dr_Cr & "     Due Date : " & rs.Fields("duedate").Value


                            lvi = New ListViewItem(List_View_Item_String)
                            lvi.ForeColor = Color.CornflowerBlue
                            lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype) & ";"

                            MastList.Items.Add(lvi)
                            rs.MoveNext()

                        Loop


                    End If

                End If

                ' The captions come from masteroptional rows of the voucher's series code. The
                ' values come from vchotherinfo for the voucher.
                If ReportFilters(4) = "Y" Then 'othe information   
                    If Throw_BoldHead Then

                        ItemHead = New ADODB.Recordset
                        Qrystr1 = "select srno,caption  from  masteroptional"
                        Qrystr1 = Qrystr1 & " where  mastercode=" & CStr(vchSercode) & "  "


                        ItemHead = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                        tmpFlexi = "aaaaaaaaaa"
                        Do While Not ItemHead.EOF

                            List_View_Item_String(0 + Throw_IsDr) = ""
                            List_View_Item_String(1 + Throw_IsDr) = ""
                            List_View_Item_String(2 + Throw_IsDr) = ""
                            List_View_Item_String(3 + Throw_IsDr) = ""
                            List_View_Item_String(4 + Throw_IsDr) = ""
                            List_View_Item_String(5 + Throw_IsDr) = ""
                            List_View_Item_String(6 + Throw_IsDr) = ""


                            ' The column name is built from srno. Example: srno 3 reads column op3
                            ' of vchotherinfo, and the value is passed through
                            ' MasterOptFldCode2Name.
                            tmpFlexi = "op" & ItemHead.Fields("srno").Value
                            rsTmp1 = New ADODB.Recordset
                            Qrystr2 = "select " & tmpFlexi & " as opt from  vchotherinfo"
                            Qrystr2 = Qrystr2 & " where  vchcode=" & CStr(Vouchervalue) & "  "

                            rsTmp1 = QueryExecutor.RunSqlQueryReturn(Qrystr2, 1)

                            Do While Not rsTmp1.EOF

                                List_View_Item_String(3 + Throw_IsDr) = ItemHead.Fields("caption").Value & " : " & MasterData.MasterOptFldCode2Name(CStr(rsTmp1.Fields("opt").Value))


                                lvi = New ListViewItem(List_View_Item_String)
                                lvi.ForeColor = Color.Brown
                                lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype) & ";"

                                MastList.Items.Add(lvi)

                                rsTmp1.MoveNext()
                            Loop
                            ItemHead.MoveNext()

                        Loop

                    End If
                End If
                ' From here on, detail blocks are allowed to run. The new voucher's header cells
                ' are filled: date, series alias and trimmed voucher number.
                Throw_BoldHead = True
                List_View_Item_String(0) = vchStar
                vchSercode = rs1("seriescode").Value
                ' vchtype is captured only on a voucher change, so the tags of later detail lines
                ' carry the type of the voucher's first row.
                vchtype = rs1("vchtype").Value


                List_View_Item_String(0 + Throw_IsDr) = Format_Financial_Year(rs1("dated").Value)
                List_View_Item_String(1 + Throw_IsDr) = rs1("seriescode1").Value
                List_View_Item_String(2 + Throw_IsDr) = Trim(rs1("vchno").Value)
            Else

                ' On continuation rows of the same voucher, the date, series and number cells are
                ' left blank so that only the first line shows them.
                List_View_Item_String(0 + Throw_IsDr) = ""
                List_View_Item_String(1 + Throw_IsDr) = ""
                List_View_Item_String(2 + Throw_IsDr) = ""

            End If
            ' vchSercode is refreshed on every row. When the next voucher starts, it therefore
            ' holds the series code of the voucher's last row.
            Vouchervalue = rs1("vchcode").Value
            vchSercode = rs1("seriescode").Value

            If IsDBNull(rs1("account").Value) Then

                List_View_Item_String(3 + Throw_IsDr) = " "
            Else
                List_View_Item_String(3 + Throw_IsDr) = rs1("account").Value
            End If


            ' Zero or negative values go to column 4 as positives, and positive values go to
            ' column 5. A zero lands in column 4 but adds nothing and is dropped by the nonzero
            ' test below.
            If rs1("val").Value <= 0 Then

                List_View_Item_String(4 + Throw_IsDr) = CStr(FormatAmount(rs1("val").Value * -1, 2))

                ' A blank footer cell is seeded with 0 so that CDbl has a number to add to.
                If Len(Trim(Throw_Total_Footer(4 + Throw_IsDr))) = 0 Then
                    Throw_Total_Footer(4 + Throw_IsDr) = 0
                End If

                ' Example: with a footer of "100.00" and val = -25.5, the cell shows 25.50 and the
                ' footer becomes 125.50. The total is stored back as formatted text.
                Throw_Total_Footer(4 + Throw_IsDr) = CStr(FormatAmount((CDbl(Throw_Total_Footer(4 + Throw_IsDr))) + rs1("val").Value * -1, 2))
            Else

                List_View_Item_String(5 + Throw_IsDr) = CStr(FormatAmount(rs1("val").Value, 2))
                If Len(Trim(Throw_Total_Footer(5 + Throw_IsDr))) = 0 Then
                    Throw_Total_Footer(5 + Throw_IsDr) = 0
                End If
                Throw_Total_Footer(5 + Throw_IsDr) = CStr(FormatAmount(CDbl(Throw_Total_Footer(5 + Throw_IsDr)) + rs1("val").Value, 2))
            End If

            If Not IsDBNull(rs1("nar1").Value) Then

                List_View_Item_String(6 + Throw_IsDr) = rs1("nar1").Value


            End If


            '*********************************************************Audit *********************************************************                    

            Qrystr1 = "select sum(v1) as valu, sum(v2) as valu1 from tran2 where vchcode=" & rs1("vchcode").Value & " and dated=" & FormatDateLiteral(CDate(rs1("dated").Value), 0, False) & " and trantype=0 "
            rs = New ADODB.Recordset
            rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)
            ' This checks the voucher by comparing sum(v1) with sum(v2) over its trantype 0 rows
            ' on that date. The current line is added only when this query returns records.
            If rs.RecordCount > 0 Then

                Dim tmpamt As Double
                tmpamt = 0D

                ' A null v1 sum leaves tmpamt at 0, so such a voucher is treated as balanced.
                If Not IsDBNull(rs.Fields("valu").Value) Then
                    tmpamt = (CDbl(FormatAmount(rs.Fields("valu").Value, 2)) - (CDbl(FormatAmount(rs.Fields("valu1").Value, 2))))
                End If


                ' When the rounded difference is nonzero, the line is drawn red, matching the
                ' footer note about red vouchers. Lines with a zero value are skipped in both
                ' branches.
                If CDbl(FormatAmount(tmpamt, 2)) <> 0 Then
                    If CDbl(rs1("val").Value) <> 0 Then
                        lvi = New ListViewItem(List_View_Item_String)
                        lvi.ForeColor = Color.Red
                        lvi.Tag = rs1("vchcode").Value & ";" & rs1("seriescode").Value & ";" & rs1("vchtype").Value & ";"

                        MastList.Items.Add(lvi)

                    End If

                Else

                    If CDbl(rs1("val").Value) <> 0 Then

                        lvi = New ListViewItem(List_View_Item_String)

                        If ReportFilters(8) = "Y" Then  'if acctoapproval is checked
                            ' With approval marking on, an unapproved voucher's line is coloured
                            ' maroon. The legend for this is set at the end of the method.
                            If rs1("Vchaproval").Value = 0 And rs1("Vchaproval1").Value <> 0 Then
                                lvi.ForeColor = Color.Maroon

                            End If
                        End If

                        lvi.Tag = rs1("vchcode").Value & ";" & rs1("seriescode").Value & ";" & rs1("vchtype").Value & ";"

                        MastList.Items.Add(lvi)
                    End If
                End If


            End If
            '*********************************************************Audit *********************************************************                    

            rs1.MoveNext()

        Loop
        ' The loop only flushes a voucher when the next one starts. The blocks below repeat the
        ' same work for the final voucher, which is still held in Vouchervalue.
        MastList.EndUpdate()


        '*******************************************************************"
        If ReportFilters(3) = "Y" Then 'narration1 of tran1 not for master


            If Throw_BoldHead Then
                rs = New ADODB.Recordset
                ' Only narration2 is read here. The lines are still added only when the text is
                ' non-empty, in blue.
                Qrystr1 = "select narration2 from tran1"
                Qrystr1 = Qrystr1 & " where  vchcode=" & CStr(Vouchervalue) & "  "
                rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                Do While Not rs.EOF

                    List_View_Item_String(0 + Throw_IsDr) = ""
                    List_View_Item_String(1 + Throw_IsDr) = ""
                    List_View_Item_String(2 + Throw_IsDr) = ""
                    List_View_Item_String(3 + Throw_IsDr) = ""
                    List_View_Item_String(4 + Throw_IsDr) = ""
                    List_View_Item_String(5 + Throw_IsDr) = ""
                    List_View_Item_String(6 + Throw_IsDr) = ""

                    If Len(rs("narration2").Value) <> 0 Then
                        List_View_Item_String(3 + Throw_IsDr) = rs("narration2").Value
                        lvi = New ListViewItem(List_View_Item_String)
                        lvi.ForeColor = Color.Blue
                        ' Tags on the lines after the loop end with the voucher type and lack the
                        ' trailing semicolon that the in-loop tags have.
                        lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype)

                        MastList.Items.Add(lvi)

                    End If
                    rs.MoveNext()


                Loop

            End If

        End If


        ' This is the item block for the final voucher, with the same trantype 1 and 2 formats as
        ' inside the loop.
        If ReportFilters(5) = "Y" Then


            If Throw_BoldHead Then
                rs = New ADODB.Recordset
                Qrystr1 = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,v145,  v1, v2, v11,v3,trantype,v7 from tran2 "
                Qrystr1 = Qrystr1 & " where trantype in (1 , 2) and vchcode=" & CStr(Vouchervalue) & "  "
                Qrystr1 = Qrystr1 & " order by trantype,srno"

                rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                Do While Not rs.EOF

                    List_View_Item_String(0 + Throw_IsDr) = ""
                    List_View_Item_String(1 + Throw_IsDr) = ""
                    List_View_Item_String(2 + Throw_IsDr) = ""
                    List_View_Item_String(3 + Throw_IsDr) = ""
                    List_View_Item_String(4 + Throw_IsDr) = ""
                    List_View_Item_String(5 + Throw_IsDr) = ""
                    List_View_Item_String(6 + Throw_IsDr) = ""


                    If rs.Fields("trantype").Value = 1 Then

                        If rs.Fields("v145").Value < 0 Then

                            List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & " :       " & CStr(FormatAmount(rs.Fields("v145").Value * -1, 2)) & "      @        " & CStr(FormatAmount(rs.Fields("v2").Value, 2)) & "        =    " & CStr(FormatAmount(rs.Fields("v11").Value, 2))
                        Else
                            List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & " :       " & CStr(FormatAmount(rs.Fields("v145").Value, 2)) & "      @        " & CStr(FormatAmount(rs.Fields("v2").Value, 2)) & "        =    " & CStr(FormatAmount(rs.Fields("v11").Value, 2))

                        End If

                    ElseIf rs.Fields("trantype").Value = 2 Then

                        If rs.Fields("v7").Value = 0 Then

                            List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & "  =  " & CStr(FormatAmount(rs.Fields("v1").Value + rs.Fields("v2").Value, 2))

                        ElseIf rs.Fields("v7").Value <> 0 Then

                            If rs.Fields("v1").Value + rs.Fields("v2").Value > 0 Then
                                List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & "       @   " & CStr(FormatAmount(rs.Fields("v7").Value, 2)) & "  %     =  " & CStr(FormatAmount(rs.Fields("v1").Value + rs.Fields("v2").Value, 2))
                            Else
                                List_View_Item_String(3 + Throw_IsDr) = rs.Fields("ItemName").Value & "       @   " & CStr(FormatAmount(rs.Fields("v7").Value, 2)) & "  %     =  " & CStr(FormatAmount(rs.Fields("v1").Value + (rs.Fields("v2").Value * -1), 2))
                            End If

                        End If

                    End If


                    lvi = New ListViewItem(List_View_Item_String)
                    lvi.ForeColor = Color.Chocolate
                    lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype)

                    MastList.Items.Add(lvi)
                    rs.MoveNext()

                Loop


            End If
            'summary of quantity
            If Throw_BoldHead Then
                ' This is the quantity and amount summary for the final voucher. It stays inside
                ' the ReportFilters(5) test, just like its in-loop copy.
                rs = New ADODB.Recordset
                Qrystr1 = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode  and Dated = tran2.Dated) as amount from tran2 "
                Qrystr1 = Qrystr1 & " where trantype = 1 and vchcode=" & CStr(Vouchervalue) & "  "
                Qrystr1 = Qrystr1 & " group by vchcode"

                rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                Do While Not rs.EOF

                    List_View_Item_String(0 + Throw_IsDr) = ""
                    List_View_Item_String(1 + Throw_IsDr) = ""
                    List_View_Item_String(2 + Throw_IsDr) = ""
                    List_View_Item_String(3 + Throw_IsDr) = ""
                    List_View_Item_String(4 + Throw_IsDr) = ""
                    List_View_Item_String(5 + Throw_IsDr) = ""
                    List_View_Item_String(6 + Throw_IsDr) = ""
                    If rs.Fields("totalqty").Value > 0 Then
                        List_View_Item_String(3 + Throw_IsDr) = "**** Total Qty = " & Format_Unknown_Unit_To_String(CStr(rs.Fields("totalqty").Value), InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    Else
                        List_View_Item_String(3 + Throw_IsDr) = "**** Total Qty = " & Format_Unknown_Unit_To_String(CStr(rs.Fields("totalqty").Value * -1), InventorySettings.QtyDecimal) & " Unit : Amt. = " & FormatAmount(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                    End If

                    lvi = New ListViewItem(List_View_Item_String)
                    lvi.ForeColor = Color.Chocolate
                    lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype)

                    MastList.Items.Add(lvi)
                    rs.MoveNext()

                Loop


            End If



        End If


        'mastiropening
        If ReportFilters(6) = "Y" Then

            ' This lists the final voucher's masteropening rows, using the same dc signs as inside
            ' the loop.
            If Throw_BoldHead Then
                rs = New ADODB.Recordset
                Qrystr1 = "select method,refno,amount,duedate,dc from masteropening "
                Qrystr1 = Qrystr1 & " where  vchcode=" & CStr(Vouchervalue) & "  "


                rs = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                Do While Not rs.EOF

                    List_View_Item_String(0 + Throw_IsDr) = ""
                    List_View_Item_String(1 + Throw_IsDr) = ""
                    List_View_Item_String(2 + Throw_IsDr) = ""
                    List_View_Item_String(3 + Throw_IsDr) = ""
                    List_View_Item_String(4 + Throw_IsDr) = ""
                    List_View_Item_String(5 + Throw_IsDr) = ""
                    List_View_Item_String(6 + Throw_IsDr) = ""

                    Dim Closeing_Amt_Dr_Cr
                    Closeing_Amt_Dr_Cr = 0

                    If rs.Fields("dc").Value = 1 Then
                        Closeing_Amt_Dr_Cr = FormatAmount(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                    ElseIf rs.Fields("dc").Value = 2 Then
                        Closeing_Amt_Dr_Cr = FormatAmount(rs.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                    End If


                    List_View_Item_String(3 + Throw_IsDr) = rs.Fields("method").Value & " :" & rs.Fields("refno").Value & "     Amt. " & Closeing_Amt_Dr_Cr & "     Due Date : " & rs.Fields("duedate").Value


                    lvi = New ListViewItem(List_View_Item_String)
                    lvi.ForeColor = Color.CornflowerBlue
                    lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype)

                    MastList.Items.Add(lvi)
                    rs.MoveNext()

                Loop


            End If

        End If

        ' This lists the other-information lines for the final voucher. The captions are looked up
        ' by the last series code read.
        If ReportFilters(4) = "Y" Then 'othe information   
            If Throw_BoldHead Then

                ItemHead = New ADODB.Recordset
                Qrystr1 = "select srno,caption  from  masteroptional"
                Qrystr1 = Qrystr1 & " where  mastercode=" & CStr(vchSercode) & "  "


                ItemHead = QueryExecutor.RunSqlQueryReturn(Qrystr1, 1)

                tmpFlexi = "aaaaaaaaaa"
                Do While Not ItemHead.EOF

                    List_View_Item_String(0 + Throw_IsDr) = ""
                    List_View_Item_String(1 + Throw_IsDr) = ""
                    List_View_Item_String(2 + Throw_IsDr) = ""
                    List_View_Item_String(3 + Throw_IsDr) = ""
                    List_View_Item_String(4 + Throw_IsDr) = ""
                    List_View_Item_String(5 + Throw_IsDr) = ""
                    List_View_Item_String(6 + Throw_IsDr) = ""


                    tmpFlexi = "op" & ItemHead.Fields("srno").Value
                    rsTmp1 = New ADODB.Recordset
                    Qrystr2 = "select " & tmpFlexi & " as opt from  vchotherinfo"
                    Qrystr2 = Qrystr2 & " where  vchcode=" & CStr(Vouchervalue) & "  "

                    rsTmp1 = QueryExecutor.RunSqlQueryReturn(Qrystr2, 1)

                    Do While Not rsTmp1.EOF

                        List_View_Item_String(3 + Throw_IsDr) = ItemHead.Fields("caption").Value & " : " & MasterData.MasterOptFldCode2Name(CStr(rsTmp1.Fields("opt").Value))


                        lvi = New ListViewItem(List_View_Item_String)
                        lvi.ForeColor = Color.Brown
                        lvi.Tag = CStr(Vouchervalue) & ";" & CStr(vchSercode) & ";" & CStr(vchtype)

                        MastList.Items.Add(lvi)

                        rsTmp1.MoveNext()
                    Loop
                    ItemHead.MoveNext()

                Loop

            End If
        End If

        ' The legend explains the star and the maroon colour applied to unapproved vouchers.
        If ReportFilters(8) = "Y" Then  'if acctoapproval is checked

            Lbl_Footer3.Text = " * Unapproved Voucher"
            Lbl_Footer3.ForeColor = Color.Maroon

        End If

        ' The same closing flags as the early exit are set. reportAbort left True makes the loop's
        ' abort check fire on the next run unless it is cleared first.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub

    End Sub


End Class
