' Builds a party-wise purchase summary in a ListView from a set of positional report filters. It
' first lays out columns and header labels according to those filters. It then runs one SQL query
' whose inner part sums each voucher's amount and quantity and whose outer part rolls those
' vouchers up per party. Each party then becomes one row, and running column totals are kept in
' Throw_Total_Footer. Column positions in the row array must follow the same order and the same
' flags (ReportFilters items 16, 17 and 18) as the columns added, or values land under the wrong
' headings. The module-level flags reportAbort and tmpentercnt, and the Temp selected code lists,
' are shared with other code.
Imports ADODB

Partial Public Class PurAnalysRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0–2 select the party, 3–5 the item, 6–8 the MC, 9–13 the
    ''' date or voucher-number range, 14 the master1 column shown as the party name, 15 the quantity
    ''' unit, and 16–18 switch the optional columns on.
    ''' </summary>
    Public Sub loadPurchasePartyWiseStandardDateVoucherWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim reportRowCounter As Long

        ' When refresh is ticked and a load has already run, no rebuild happens: the abort flags
        ' are set, the progress bar is hidden, and the call returns.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ReportReload = True

        LableHading.Text = "Party Wise Purchase (Date Range)"

        Dim groupstring As String = ""
        ' Only GROUP mode fills groupstring. The SQL below appends it before " -1 ", so an empty
        ' result still gives the valid list IN (-1), and a non-empty one must end with a
        ' separator.
        If ReportFilters.Item(0) = "GROUP" Then
            groupstring = PSERVICE.GroupName(ReportFilters.Item(1), False)
        End If

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        PSERVICE.ResetHeaderControls(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Dim tmpGstFld As String = ""

        Dim tmprs As Recordset = New Recordset

        MastList.Columns.Add("Party Name", 340, HorizontalAlignment.Left)

        ' tmpGstFld picks which master1 column is shown, based on the company date type and GST
        ' type. When the column is off, the query still selects t10, but the value is never
        ' displayed.
        If ReportFilters.Item(16) = "Y" Then

            If Comp_CompanyDateType = BSEDate Then
                MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Left)
                tmpGstFld = " T12 "
            Else
                If Comp_GSTType <> "VAT" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                    tmpGstFld = " T10 "
                Else
                    MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
                    tmpGstFld = " T15 "
                End If


            End If
        End If

        If ReportFilters.Item(17) = "Y" Then
            MastList.Columns.Add("Qty", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Price", 140, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Amount", 140, HorizontalAlignment.Right)

        If ReportFilters.Item(18) = "Y" Then
            MastList.Columns.Add("No. of Vch ", 140, HorizontalAlignment.Right)
        End If


        frmFmtGrid.setContextMenuStrip(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.BeginUpdate()
        MastList.FullRowSelect = True
        setColumnOrderN("PurchasePartyWiseStandardDateVoucherWise", MastList)


        ' At most six slots are filled (party, tax number, qty, price, amount, count), so the
        ' later entries stay blank or unset.
        Dim tmparr(0 To 12) As String


        PSERVICE.ResetHeaderControls(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim lvwitm As ListViewItem
        Dim sql As String

        Dim tmpcolno As Object
        tmpcolno = 0


        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters.Item(1)
        ElseIf ReportFilters.Item(0) = "ALL" Then
            Lbl_Header2.Text = "Account : All Accounts "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account : Selected "
        End If

        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(5)
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters.Item(4)
        ElseIf ReportFilters.Item(3) = "ALL" Then
            Lbl_Header4.Text = "Item : All Items "
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item : Selected "
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters.Item(5)

        End If

        If ReportFilters.Item(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(8)
        ElseIf ReportFilters.Item(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters.Item(7)
        ElseIf ReportFilters.Item(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters.Item(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If


        If ReportFilters.Item(9) = "Date-Wise" Then
            If Comp_CompanyDateType = BSEDate Then
                Lbl_Header5.Text = "Date From : " & getReportDateFormat(ReportFilters.Item(11)) & " To : " & getReportDateFormat(ReportFilters.Item(13))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(11)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(13)), "dd-MM-yyyy")
            End If
        Else
            If Comp_CompanyDateType = BSEDate Then
                Lbl_Header5.Text = "Vch No. From : " & Format(ReportFilters.Item(10), "") & " To : " & Format(ReportFilters.Item(12), "")
            Else
                Lbl_Header5.Text = "Vch No. From : " & Format(ReportFilters.Item(10), "") & " To : " & Format(ReportFilters.Item(12), "")

            End If

        End If


        ' The inner query groups by party, voucher type and voucher code, so each inner row is one
        ' voucher. For example, a party with voucher A (lines of 100 and 50) and voucher B (200)
        ' gives inner rows of 150 and 200, and the outer row is cnt 2, amt1 350.
        sql = " select count(vchcode) as cnt , sum(amt) as amt1 , partycode, Gstin,party,sum(qty) as qty1   from ("
        sql = sql & " SELECT  (tran2.vchcode) as vchcode,  sum(tran2.v151) AS amt,  tran1.v1 as partycode ,    "

        ' Item 15 chooses the quantity field: Main uses v145, Sub uses v147, and any other value
        ' uses v146.
        If ReportFilters.Item(15) = "Main" Then
            sql = sql & " sum(tran2.v145) AS qty,"
        ElseIf ReportFilters.Item(15) = "Sub" Then
            sql = sql & " sum(tran2.v147) AS qty,"
        Else
            sql = sql & " sum(tran2.v146) AS qty,"
        End If

        ' Item 14 is inserted as a column name, not as a quoted value, so it must name a real
        ' column of master1.
        sql = sql & " (select " & ReportFilters.Item(14) & " from master1 where code = tran1.v1) AS party,  "

        sql = sql & " (select " & If(tmpGstFld = "", " t10 ", tmpGstFld) & " from master1 where code=tran1.v1) AS Gstin "

        sql = sql & " FROM tran2, tran1  "
        sql = sql & " WHERE tran2.vchcode=tran1.vchcode And tran2.vchtype in(2,10) And tran2.trantype=1  "

        If ReportFilters.Item(0) = "ONE" Then
            ' Single quotes are doubled so a name such as O'Neil stays inside the SQL literal, and
            ' a master whose name or alias matches counts as the party.
            sql = sql & " and tran1.v1 in  (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters.Item(2), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(2), "'", "''") & "')) "

        ElseIf ReportFilters.Item(0) = "GROUP" Then
            sql = sql & " and tran1.v1 in (select code from master1 where mastertype=2 and parentgrp in (" & groupstring & " -1 )) "
        ElseIf ReportFilters.Item(0) = "ALL" Then
            sql = sql & " "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' TempSelectedAccount is inserted as is and must already hold a non-empty,
            ' comma-separated list of codes; the same holds for TempSelectedItem and
            ' TempSelectedMC below.
            sql = sql & " and tran1.v1 in (" & TempSelectedAccount & ") "
        End If


        If ReportFilters.Item(3) = "ONE" Then
            sql = sql & "  and tran2.mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters.Item(5), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(5), "'", "''") & "') ) "
        ElseIf ReportFilters.Item(3) = "GROUP" Then
            Dim groupstring2 As String = GroupCode(ReportFilters.Item(4))
            sql = sql & " and tran2.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & groupstring2 & "-1))  "
        ElseIf ReportFilters.Item(3) = "SELECTED" Then
            sql = sql & " and tran2.mastercode1 in (" & TempSelectedItem & ")  "
        ElseIf ReportFilters.Item(3) = "CATEGORY" Then
            Dim tmpMasterCode As Long = 0
            ' The category code is looked up by name with type 121, and every item that category
            ' contains is matched.
            sql = sql & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & masterservice.MasterName2Code(ReportFilters.Item(5), 121, tmpMasterCode) & ")"
        End If


        If ReportFilters.Item(6) = "ONE" Then
            sql = sql & " and  tran2.mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters.Item(8), "'", "''") & "' or alias='" & Replace(ReportFilters.Item(8), "'", "''") & "') ) "
        ElseIf ReportFilters.Item(6) = "GROUP" Then
            Dim groupstring3 As String = MCGroupCode(ReportFilters.Item(7))
            sql = sql & " and tran2.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & groupstring3 & "-1)) "
        ElseIf ReportFilters.Item(6) = "ALL" Then
            sql = sql & ""
        ElseIf ReportFilters.Item(6) = "SELECTED" Then
            sql = sql & " and tran2.mastercode2 in (" & TempSelectedMC & ")"
        End If

        If ReportFilters.Item(9) = "Date-Wise" Then
            ' Both date bounds are inclusive.
            sql = sql & " and tran1.dated >= " & CDTFmtSQ(CDate(ReportFilters.Item(11)), 0, False) & "  and tran1.dated <= " & CDTFmtSQ(CDate(ReportFilters.Item(13)), 0, False) & " "
        Else
            ' Voucher numbers are compared as text after trimming leading spaces. So a range from
            ' '1' to '2' also takes in '10', because '10' sorts between them.
            sql = sql & " and ltrim(tran1.vchno)>='" & Replace(ReportFilters.Item(10), "'", "''") & "'  and  ltrim(tran1.vchno)<='" & Replace(ReportFilters.Item(12), "'", "''") & "' "
        End If

        sql = sql & " GROUP BY tran1.v1 ,tran1.vchtype ,tran2.vchcode ) as v group by v.partycode,v.Gstin,v.party  "

        ' RecordCount from this recordset drives the progress bar below.
        tmprs = queryExecutor.RunSqlQueryReturn(sql, 1)


        Dim alfa As String
        alfa = ""
        reportRowCounter = 1

        Do While tmprs.EOF <> True

            ' reportAbort can be set while DoEvents runs elsewhere, for example by the guard at
            ' the top on a repeat call. The list is then left partly filled and the recordset is
            ' closed.
            If reportAbort = True Then
                MastList.EndUpdate()
                tmprs.Close()
                PrgressBar.Visible = False
                Exit Sub
            End If

            ' Progress is the share of rows done; row 50 of 200 gives 25.
            PrgressBar.Value = (reportRowCounter / tmprs.RecordCount) * 100
            reportRowCounter = reportRowCounter + 1


            tmparr(0) = ""
            tmparr(1) = ""
            tmparr(2) = ""
            tmparr(3) = ""
            tmparr(4) = ""
            tmparr(5) = ""
            tmparr(6) = ""
            tmparr(7) = ""
            tmparr(8) = ""
            tmparr(9) = ""


            ' Column 0 is always the party, and tmpcolno then moves one step past each optional
            ' column so indexes match the headings.
            tmparr(0) = tmprs.Fields("party").Value

            tmpcolno = 1
            If ReportFilters.Item(16) = "Y" Then

                tmparr(tmpcolno) = tmprs.Fields("Gstin").Value
                tmpcolno = tmpcolno + 1


            End If


            If ReportFilters.Item(17) = "Y" Then

                tmparr(tmpcolno) = toIndCurr(tmprs.Fields("qty1").Value, 2)
                ' Footer slots hold formatted strings. A blank slot starts at 0, and each row
                ' parses the running total back with CDbl, adds the new value, and formats it
                ' again to two decimals.
                If Len(Trim(Throw_Total_Footer(tmpcolno))) = 0 Then
                    Throw_Total_Footer(tmpcolno) = 0
                End If
                Throw_Total_Footer(tmpcolno) = toIndCurr(CDbl(Throw_Total_Footer(tmpcolno)) + CDbl(tmprs.Fields("qty1").Value), 2)
                tmpcolno = tmpcolno + 1


                ' Price is amount divided by quantity, so 350 over 7 gives 50, and a zero quantity
                ' gives price 0 instead of dividing by zero. Its footer adds up each party's price
                ' rather than averaging them.
                Dim tmpPrice As Double = 0
                If CDbl(tmprs.Fields("qty1").Value) <> 0 Then
                    tmpPrice = CDbl(tmprs.Fields("amt1").Value) / CDbl(tmprs.Fields("qty1").Value)
                End If
                tmparr(tmpcolno) = toIndCurr(tmpPrice, 2)
                If Len(Trim(Throw_Total_Footer(tmpcolno))) = 0 Then
                    Throw_Total_Footer(tmpcolno) = 0
                End If
                Throw_Total_Footer(tmpcolno) = toIndCurr(CDbl(Throw_Total_Footer(tmpcolno)) + tmpPrice, 2)
                tmpcolno = tmpcolno + 1

            End If


            ' Amount always follows the optional qty and price columns, so with both flags off it
            ' lands at index 1 or 2, depending on item 16.
            tmparr(tmpcolno) = toIndCurr(tmprs.Fields("amt1").Value, 2)
            If Len(Trim(Throw_Total_Footer(tmpcolno))) = 0 Then
                Throw_Total_Footer(tmpcolno) = 0
            End If
            Throw_Total_Footer(tmpcolno) = toIndCurr(CDbl(Throw_Total_Footer(tmpcolno)) + CDbl(tmprs.Fields("amt1").Value), 2)
            tmpcolno = tmpcolno + 1

            If ReportFilters.Item(18) = "Y" Then
                ' cnt is the number of separate vouchers for the party, counted by the outer
                ' query.
                tmparr(tmpcolno) = tmprs.Fields("cnt").Value
                If Len(Trim(Throw_Total_Footer(tmpcolno))) = 0 Then
                    Throw_Total_Footer(tmpcolno) = 0
                End If
                Throw_Total_Footer(tmpcolno) = toIndCurr(CDbl(Throw_Total_Footer(tmpcolno)) + CDbl(tmprs.Fields("cnt").Value), 2)
            End If


            PSERVICE.AddSpaceInItemName(MastList, tmparr, 0, 1, 1, 1, tmprs.Fields("partycode").Value)

            lvwitm = New ListViewItem(tmparr)

            ' The tag holds a fixed prefix, the party's name looked up from its code, and then
            ' every filter from item 3 onward, each ending in ';'. Filters 0–2 are replaced by the
            ' resolved party.
            lvwitm.Tag = "DateVchPartyTransPurc;" & masterservice.MasterCode2Name(tmprs.Fields("partycode").Value) & ";"

            For b As Integer = 3 To ReportFilters.Count - 1
                lvwitm.Tag = lvwitm.Tag & ReportFilters.Item(b) & ";"
            Next


            MastList.Items.Add(lvwitm)
            tmprs.MoveNext()

        Loop

        ' Matches the BeginUpdate above, so the list redraws once with all rows.
        MastList.EndUpdate()

        ' On a normal finish reportAbort is also set, so the next call's loop stops at once unless
        ' other code clears the flag first.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
