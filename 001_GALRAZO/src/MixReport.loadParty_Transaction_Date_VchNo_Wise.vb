' Builds a party-wise sales transaction report in a ListView, with one row per voucher for a
' single account. Positional entries in ReportFilters choose the optional columns, the header
' texts and the SQL conditions. The rows come from tran2, summed per voucher. Column totals build
' up in Throw_Total_Footer at the same index as each column. If the refresh box is ticked and the
' report has already been loaded, the method does not rebuild anything and only sets the abort
' flags and hides the progress bar.
Imports System.Data.SqlClient
Imports System.Drawing.Printing


Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by index. 0 is the account name; 1 is the item mode, with 2 and 3 as
    ''' its group or name; 4 is the MC mode, with 5 and 6 as its group or name; 7 is the range mode;
    ''' 8 and 10 are the voucher limits; 9 and 11 are the date limits; 13 and 14 are "Y" flags for
    ''' the Unit and Qty columns.
    ''' </summary>
    Public Sub loadParty_Transaction_Date_VchNo_Wise(ByRef LableHading As System.Windows.Forms.Label, _
                               ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, _
                               ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef _
                               Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                               ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                               ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, _
                               ByRef ReportReload As Boolean)
        Const Gu_EnglishDate As String = CompanyDateTypeAD
        Dim tmpcnt As Long

        ' Only a call that comes after a load, with refresh ticked, takes this branch. Setting
        ' reportAbort makes the row loop below stop at its next check.
        If RefreshReport.Checked = True And ReportReload Then

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        Else
            ' Marks the report as loaded, so the next call made with refresh ticked takes the
            ' early branch instead of rebuilding.
            ReportReload = True

            LableHading.Text = "Party Transaction Sale"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call Blank_Footer_Header_Labels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim RSReport As New ADODB.Recordset


            '*****
            MastList.Columns.Add("Dated", 150, HorizontalAlignment.Left)
            ' Columns are added in the same order in which Strarr is filled below. If this order
            ' and the TextSerial sequence drift apart, values land under the wrong headings.
            MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Right)
            If ReportFilters(13) = "Y" Then MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)

            If ReportFilters(14) = "Y" Then MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call BuildListViewHeader("DateVchPartyTrans", MastList)

            ' Each row uses at most six slots (date, voucher, unit, qty, price, amount). Only
            ' slots 0 to 9 are reset on each pass.
            Dim Strarr(12) As String
            Dim TmpString As String, SqlStr1 As String
            Dim ItmEntery As ListViewItem
            Dim TextSerial As Object

            '*****
            Call Blank_Footer_Header_Labels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' TextSerial is the next free column index. It starts again at 2 for every row,
            ' because the first two columns are always present.
            TextSerial = 0


            '*****
            Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
            If ReportFilters(1) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header4.Text = "Item Group : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "Item : All Items "
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header4.Text = "Item : Selected Items "
            ElseIf (ReportFilters(1) = "CATEGORY") Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(3)
            End If
            If ReportFilters(4) = "ONE" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(6)
            ElseIf ReportFilters(4) = "GROUP" Then
                Lbl_Header3.Text = "MC Group : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ALL" Then
                Lbl_Header3.Text = "MC : All MCs "
            ElseIf ReportFilters(4) = "SELECTED" Then
                Lbl_Header3.Text = "MC : Selected MCs "
            End If

            ' Date-Wise mode shows entries 9 and 11, and any other mode shows the voucher numbers
            ' in 8 and 10. The voucher header text is the same for both company date types.
            If ReportFilters(7) = "Date-Wise" Then
                If AppGlobals.Comp_CompanyDateType = Gu_EnglishDate Then
                    Lbl_Header5.Text = "Date From : " & DisplayDate(CDate(ReportFilters(9))) _
                                       & " To : " & DisplayDate(CDate(ReportFilters(11)))
                Else
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") _
                                       & " To : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy")
                End If
            Else
                If AppGlobals.Comp_CompanyDateType = Gu_EnglishDate Then
                    Lbl_Header5.Text = "Vch No. From : " & CStr(ReportFilters(8)) _
                                       & " To : " & CStr(ReportFilters(10))
                Else
                    Lbl_Header5.Text = "Vch No. From : " & CStr(ReportFilters(8)) _
                                       & " To : " & CStr(ReportFilters(10))
                End If
            End If

            ' Values are summed per voucher. amt is the sum of v151, and qty is the negated sum of
            ' v145. Grouping by date, voucher code, number, type and series gives one result row
            ' per voucher.
            SqlStr1 = " select dated,vchcode ,vchno,vchtype,seriescode,sum(v151) as amt, "
            SqlStr1 = SqlStr1 & " sum(v145 * -1 ) AS qty "
            SqlStr1 = SqlStr1 & " FROM tran2  "
            SqlStr1 = SqlStr1 & " where  vchtype in (9,3) and trantype=1  "
            ' The party matches a type-2 master by name or alias. Single quotes are doubled so the
            ' name stays inside the SQL string literal.
            SqlStr1 = SqlStr1 & " and vchcode in (select vchcode from tran1 where v1 in  (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(0)), "'", "''") & "'))) "

            If ReportFilters(1) = "ONE" Then
                SqlStr1 = SqlStr1 & "  and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "') ) "
            ElseIf ReportFilters(1) = "GROUP" Then
                ' The trailing -1 closes the IN list, and it keeps the list valid when no groups
                ' are returned. This works only if a non-empty string from GetAllSubitemGroups
                ' ends with a comma, as "5,7," giving "5,7, -1".
                TmpString = GetAllSubitemGroups(ReportFilters(2))
                SqlStr1 = SqlStr1 & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & TmpString & " -1))  "
            ElseIf ReportFilters(1) = "SELECTED" Then
                ' SELECTED mode relies on AppGlobals.TempSelectedItem already holding a
                ' comma-separated list of codes. Item mode ALL has no branch here, so it adds no
                ' item condition.
                SqlStr1 = SqlStr1 & "  and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
            ElseIf (ReportFilters(1) = "CATEGORY") Then
                ' Category mode resolves the category name to its code through MasterName2Code,
                ' then keeps only items linked to that code in mastercategory.
                SqlStr1 = SqlStr1 & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(3), 121, 0) & ")"
            End If


            If ReportFilters(4) = "ONE" Then
                SqlStr1 = SqlStr1 & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(6)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(6)), "'", "''") & "') ) "
            ElseIf ReportFilters(4) = "GROUP" Then
                TmpString = GetAllSubMCGroups(ReportFilters(5))
                SqlStr1 = SqlStr1 & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & TmpString & "-1)) "
            ElseIf ReportFilters(4) = "ALL" Then
                ' ALL leaves the MC side unfiltered.
                SqlStr1 = SqlStr1 & ""
            ElseIf ReportFilters(4) = "SELECTED" Then
                SqlStr1 = SqlStr1 & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
            End If
            If ReportFilters(7) = "Date-Wise" Then
                SqlStr1 = SqlStr1 & " and dated >= " & FormatDateTime(CDate(ReportFilters(9)), 0, False) _
                                & "  and dated <= " & FormatDateTime(CDate(ReportFilters(11)), 0, False) & " "
            Else
                ' Voucher limits are compared as trimmed strings, not as numbers. With From "1"
                ' and To "5", voucher "10" passes, because "10" sorts before "5".
                SqlStr1 = SqlStr1 & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' " _
               & " and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(10)), "'", "''") & "' "
            End If
            ' Rows come out in date order, then voucher number, so rows sharing a date are listed
            ' by voucher number.
            SqlStr1 = SqlStr1 & " group by dated,vchcode ,vchno,vchtype,seriescode order by dated,vchno,vchcode    "

            RSReport = QueryExecutor.RunSqlQueryReturn(SqlStr1, 1)

            TmpString = ""
            tmpcnt = 1
            Do While Not RSReport.EOF
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' tmpcnt starts at 1, so the last row reaches 100. With 3 records the values are
                ' 33, 67 and 100, since the Double is rounded when assigned to Value.
                PrgressBar.Value = (tmpcnt / RSReport.RecordCount) * 100
                tmpcnt = tmpcnt + 1
                '*************

                Strarr(0) = ""
                Strarr(1) = ""
                Strarr(2) = ""
                Strarr(3) = ""
                Strarr(4) = ""
                Strarr(5) = ""
                Strarr(6) = ""
                Strarr(7) = ""
                Strarr(8) = ""
                Strarr(9) = ""

                If AppGlobals.Comp_CompanyDateType = Gu_EnglishDate Then
                    Strarr(0) = DisplayDate(CDate(RSReport.Fields("dated").Value))
                Else
                    Strarr(0) = Format(RSReport.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ' The voucher number is trimmed for display only. The Tag below uses vchcode, not
                ' vchno.
                Strarr(1) = Trim(RSReport.Fields("vchno").Value)
                TextSerial = 2
                If ReportFilters(13) = "Y" Then
                    ' The Unit column gets the fixed text "Unit", not a value read from the
                    ' record.
                    Strarr(CInt(TextSerial)) = "Unit"
                    TextSerial = TextSerial + 1
                End If


                If ReportFilters(14) = "Y" Then
                    ' The running total sits in the footer slot with the same index as the column.
                    ' It is stored as a formatted string and read back with CDbl on each row, and
                    ' an empty slot is first set to 0.
                    Strarr(CInt(TextSerial)) = gDisplayWithDigits(RSReport.Fields("qty").Value, 2)

                    If Len(Trim(Throw_Total_Footer(CInt(TextSerial)))) = 0 Then Throw_Total_Footer(CInt(TextSerial)) = 0
                    Throw_Total_Footer(CInt(TextSerial)) = gDisplayWithDigits(CDbl(Throw_Total_Footer(CInt(TextSerial))) + CDbl(RSReport.Fields("qty").Value), 2)

                    TextSerial = TextSerial + 1

                End If

                ' Price is amt divided by qty, with the sign flipped for vchtype 3. For example,
                ' amt 500 and qty -5 give -100 for vchtype 9 but 100 for vchtype 3.
                If RSReport.Fields("vchtype").Value = 3 Then
                    Strarr(CInt(TextSerial)) = gDisplayWithDigits((RSReport.Fields("amt").Value / RSReport.Fields("qty").Value) * -1, 2)
                    TextSerial = TextSerial + 1
                Else
                    Strarr(CInt(TextSerial)) = gDisplayWithDigits((RSReport.Fields("amt").Value / RSReport.Fields("qty").Value), 2)
                    TextSerial = TextSerial + 1
                End If

                ' Amounts for vchtype 3 are shown and totalled with their sign flipped, so the
                ' footer nets the two types. A vchtype 9 amount of 200 and a vchtype 3 amt of 50
                ' (shown as -50) total 150.
                If RSReport.Fields("vchtype").Value = 3 Then

                    Strarr(CInt(TextSerial)) = gDisplayWithDigits((RSReport.Fields("amt").Value) * -1, 2)

                    If Len(Trim(Throw_Total_Footer(CInt(TextSerial)))) = 0 Then Throw_Total_Footer(CInt(TextSerial)) = 0

                    Throw_Total_Footer(CInt(TextSerial)) = gDisplayWithDigits(CDbl(Throw_Total_Footer(CInt(TextSerial))) + CDbl((RSReport.Fields("amt").Value) * -1), 2)
                    TextSerial = TextSerial + 1
                Else

                    Strarr(CInt(TextSerial)) = gDisplayWithDigits((RSReport.Fields("amt").Value), 2)

                    If Len(Trim(Throw_Total_Footer(CInt(TextSerial)))) = 0 Then Throw_Total_Footer(CInt(TextSerial)) = 0

                    Throw_Total_Footer(CInt(TextSerial)) = gDisplayWithDigits(CDbl(Throw_Total_Footer(CInt(TextSerial))) + CDbl(RSReport.Fields("amt").Value), 2)
                    TextSerial = TextSerial + 1
                End If


                ItmEntery = New ListViewItem(Strarr)
                ' The Tag packs vchcode, seriescode and vchtype, separated by semicolons and
                ' ending with a trailing semicolon, for example "123;4;9;".
                ItmEntery.Tag = RSReport.Fields("vchcode").Value & ";" & RSReport.Fields("seriescode").Value & ";" & RSReport.Fields("vchtype").Value & ";"
                MastList.Items.Add(ItmEntery)
                RSReport.MoveNext()
            Loop
        End If
        ' Both branches finish here. The flags are set, the progress bar is hidden, and DoEvents
        ' lets the form repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
