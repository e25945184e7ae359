' Searches accounting voucher lines using positional ReportFilters entries and fills MastList with
' one row per matching line, adding the debit and credit amounts into Throw_Total_Footer by column
' position. ReportFilters drives both the header labels and the SQL text. Flags 26 to 31 pick
' voucher types, 40 and 41 set the date range, and 39 decides whether account and amount
' conditions test the listed line or any line of the same voucher. The query runs once, and the
' row loop then reads the recordset in date and voucher order. ReportReload and
' AppGlobals.reportAbort are shared with the caller: once ReportReload is set, a call with
' RefreshReport checked only ends the run, and an abort flag set while the loop runs stops it
' early.
Partial Public Class MixReport3

    'Search on Accounting Voucher
    Public Sub LoadQuickSearchAccountingVch(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        'CheckBox => RefreshReport (flag this report is active) -> RefreshReport_CheckedChanged function
        If RefreshReport.Checked = True And ReportReload = True Then
            ' A refresh request while the report is already loaded only marks the run finished and
            ' aborted and hides the progress bar; the list is left as it is.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded, so a later call with RefreshReport checked takes the early
        ' exit above.
        ReportReload = True
        LableHading.Text = "Search On Accounting Voucher"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Filters 40 and 41 must be convertible to dates; they are also the query's date range,
        ' with both end dates included.
        Lbl_Header4.Text = "Date : " & Format(CDate(ReportFilters(40)), "dd-MM-yyyy") & " To " & Format(CDate(ReportFilters(41)), "dd-MM-yyyy")
        Lbl_Header2.Text = "Search On Account : "
        ' Flags 26 to 31 map in order to voucher types 19, 15, 18, 14, 16 and 17; the type list
        ' and the series list in the query use the same pairing, with series filters 32 to 37.
        If ReportFilters(26) = True Then Lbl_Header2.Text = Lbl_Header2.Text & AppGlobals.Vchtype2ShortName(19) & " ,"
        If ReportFilters(27) = True Then Lbl_Header2.Text = Lbl_Header2.Text & AppGlobals.Vchtype2ShortName(15) & " ,"
        If ReportFilters(28) = True Then Lbl_Header2.Text = Lbl_Header2.Text & AppGlobals.Vchtype2ShortName(18) & " ,"
        If ReportFilters(29) = True Then Lbl_Header2.Text = Lbl_Header2.Text & AppGlobals.Vchtype2ShortName(14) & " ,"
        If ReportFilters(30) = True Then Lbl_Header2.Text = Lbl_Header2.Text & AppGlobals.Vchtype2ShortName(16) & " ,"
        If ReportFilters(31) = True Then Lbl_Header2.Text = Lbl_Header2.Text & AppGlobals.Vchtype2ShortName(17) & " ,"
        ' Drops the last character, which is the comma after the final type name; with no type
        ' flagged it removes the space after the colon instead.
        Lbl_Header2.Text = Lbl_Header2.Text.Substring(0, Lbl_Header2.Text.Length - 1)

        ' The row loop fills cells by position: date 0, type 1, number 2, account 3, debit 4,
        ' credit 5, narration 6. Any change to these columns must keep the same order.
        MastList.Columns.Add("Date", 100)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Account", 230, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit (Rs.)", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit (Rs.)", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 120, HorizontalAlignment.Left)


        ' Rows use only slots 0 to 6, and only those slots are cleared for each row.
        Dim Colwid(0 To 15) As String


        CreateQuickSearchAccountingVch("SearchOnAccVch", MastList)

        Dim Sql As String
        ' Holds the last voucher code written. It starts at a value no voucher code is expected to
        ' have, so the first row always gets its header cells.
        Dim InitialVal As Integer = -99999

        Dim rs As New ADODB.Recordset
        Sql = " select t1.DATED,t1.VchNo,t1.vchcode,t1.VchType,t1.SeriesCode"
        ' Filter 38 names the master1 column shown as the account name. It is used both through
        ' the joined m and in the subquery below.
        Sql = Sql & "," & "m." & ReportFilters(38) & " as Acc_Name "
        ' Acc_Name1 always names the listed line's own account, even when m is joined to another
        ' line of the voucher.
        Sql = Sql & "," & "(SELECT " & ReportFilters(38) & " FROM MASTER1 WHERE CODE = T1.Mastercode1) as Acc_Name1 "
        Sql = Sql & ",t1.Mastercode1,t1.V1 as dramt,t1.V2 as cramt,t1.V3 as amount,t1.t1 as narration from "
        ' Each optional join adds one "(" here and closes it after its own ON clause, and the
        ' master1 and tran1 joins close the two brackets written before tran2. The number of
        ' opening brackets must therefore match the joins added.
        If ReportFilters(39) = "Full Voucher details" Then Sql = Sql & " ("
        If ReportFilters(84) = "Y" Then Sql = Sql & " ("
        Sql = Sql & " ((tran2 as t1 "
        If ReportFilters(39) = "Full Voucher details" Then Sql = Sql & " left join tran2 as t3 on t3.vchcode = t1.vchcode  ) "
        ' With the group filter and full voucher details, m describes the account of each other
        ' line (t3), so the group test applies to any account on the voucher rather than to the
        ' listed line.
        If ReportFilters(1) = "Y" And ReportFilters(39) = "Full Voucher details" Then
            Sql = Sql & " left join master1 as m on m.code =  t3.mastercode1 ) "
        Else
            Sql = Sql & " left join master1 as m on m.code =  t1.mastercode1)  "
        End If
        ' tt1 is the voucher's tran1 record, used only by the narration conditions further down.
        Sql = Sql & " left join tran1 as tt1 on tt1.vchcode = t1.vchcode) "
        If ReportFilters(84) = "Y" Then Sql = Sql & " left join VchOtherInfo as vchInfo on vchInfo.Vchcode = t1.vchcode)"
        ' Only TranType 0 lines are listed.
        Sql = Sql & "  where t1.trantype = 0 and t1.dated between " & FormatDate(CDate(ReportFilters(40)), 0, False) & "and " & FormatDate(CDate(ReportFilters(41)), 0, False) & " and t1.Vchtype in( "
        If ReportFilters(26) = True Then Sql = Sql & " 19, "
        If ReportFilters(27) = True Then Sql = Sql & " 15, "
        If ReportFilters(28) = True Then Sql = Sql & " 18, "
        If ReportFilters(29) = True Then Sql = Sql & " 14, "
        If ReportFilters(30) = True Then Sql = Sql & " 16, "
        If ReportFilters(31) = True Then Sql = Sql & " 17, "
        ' Each selected type is written with a trailing comma, and "-1" closes the list; with no
        ' type flagged the list holds only -1.
        Sql = Sql & "-1)"
        Sql = Sql & " and t1.Seriescode in( "
        ' Each Code_With_Figure result is followed directly by the next one or by the closing
        ' "-1".
        If ReportFilters(26) = True Then Sql = Sql & Code_With_Figure(ReportFilters(32), 19)
        If ReportFilters(27) = True Then Sql = Sql & Code_With_Figure(ReportFilters(33), 15)
        If ReportFilters(28) = True Then Sql = Sql & Code_With_Figure(ReportFilters(34), 18)
        If ReportFilters(29) = True Then Sql = Sql & Code_With_Figure(ReportFilters(35), 14)
        If ReportFilters(30) = True Then Sql = Sql & Code_With_Figure(ReportFilters(36), 16)
        If ReportFilters(31) = True Then Sql = Sql & Code_With_Figure(ReportFilters(37), 17)
        Sql = Sql & "-1)"

        ' vchInfo exists only when the VchOtherInfo join was added under this same flag. Flags 64
        ' to 83 each require op1 to op20 to equal values 44 to 63.
        If ReportFilters(84) = "Y" Then
            If ReportFilters(64) = "Y" Then Sql = Sql & " and  vchInfo.op1 =" & FormatText(ReportFilters(44))
            If ReportFilters(65) = "Y" Then Sql = Sql & " and  vchInfo.op2 =" & FormatText(ReportFilters(45))
            If ReportFilters(66) = "Y" Then Sql = Sql & " and  vchInfo.op3 =" & FormatText(ReportFilters(46))
            If ReportFilters(67) = "Y" Then Sql = Sql & " and  vchInfo.op4 =" & FormatText(ReportFilters(47))
            If ReportFilters(68) = "Y" Then Sql = Sql & " and  vchInfo.op5 =" & FormatText(ReportFilters(48))
            If ReportFilters(69) = "Y" Then Sql = Sql & " and  vchInfo.op6 =" & FormatText(ReportFilters(49))
            If ReportFilters(70) = "Y" Then Sql = Sql & " and  vchInfo.op7 =" & FormatText(ReportFilters(50))
            If ReportFilters(71) = "Y" Then Sql = Sql & " and  vchInfo.op8 =" & FormatText(ReportFilters(51))
            If ReportFilters(72) = "Y" Then Sql = Sql & " and  vchInfo.op9 =" & FormatText(ReportFilters(52))
            If ReportFilters(73) = "Y" Then Sql = Sql & "  and vchInfo.op10 =" & FormatText(ReportFilters(53))
            If ReportFilters(74) = "Y" Then Sql = Sql & "  and vchInfo.op11 =" & FormatText(ReportFilters(54))
            If ReportFilters(75) = "Y" Then Sql = Sql & "  and vchInfo.op12 =" & FormatText(ReportFilters(55))
            If ReportFilters(76) = "Y" Then Sql = Sql & "  and vchInfo.op13 =" & FormatText(ReportFilters(56))
            If ReportFilters(77) = "Y" Then Sql = Sql & "  and vchInfo.op14 =" & FormatText(ReportFilters(57))
            If ReportFilters(78) = "Y" Then Sql = Sql & "  and vchInfo.op15 =" & FormatText(ReportFilters(58))
            If ReportFilters(79) = "Y" Then Sql = Sql & "  and vchInfo.op16 =" & FormatText(ReportFilters(59))
            If ReportFilters(80) = "Y" Then Sql = Sql & "  and vchInfo.op17 =" & FormatText(ReportFilters(60))
            If ReportFilters(81) = "Y" Then Sql = Sql & "  and vchInfo.op18 =" & FormatText(ReportFilters(61))
            If ReportFilters(82) = "Y" Then Sql = Sql & "  and vchInfo.op19 =" & FormatText(ReportFilters(62))
            If ReportFilters(83) = "Y" Then Sql = Sql & "  and vchInfo.op20 =" & FormatText(ReportFilters(63))
        End If


        ' With "Single Account" the conditions test the listed line t1. Otherwise they test t3,
        ' which is joined only under "Full Voucher details", and every line of a voucher that has
        ' a matching line is listed.
        If ReportFilters(39) = "Single Account" Then
            If ReportFilters(0) = "Y" Then Sql = Sql & "and t1.Mastercode1 =" & AppGlobals.MasterName2Code(ReportFilters(10), 2, 0)
            If ReportFilters(2) = "Y" Then Sql = Sql & " and t1.mastercode1 in ( SELECT MasterCode FROM MasterCategory as mc WHERE catecode = " & AppGlobals.MasterName2Code(ReportFilters(12), 101, 0) & ") "
        Else
            If ReportFilters(0) = "Y" Then Sql = Sql & "and t3.Mastercode1 =" & AppGlobals.MasterName2Code(ReportFilters(10), 2, 0)
            If ReportFilters(2) = "Y" Then Sql = Sql & " and t3.mastercode1 in ( SELECT MasterCode FROM MasterCategory as mc WHERE catecode = " & AppGlobals.MasterName2Code(ReportFilters(12), 101, 0) & ") "
        End If

        ' The subgroup list is followed by "-1", which closes it and keeps it valid when empty.
        If ReportFilters(1) = "Y" Then Sql = Sql & "and m.ParentGrp in(" & Get_Group_SubGroup_List(ReportFilters(11), False) & " -1)"
        If ReportFilters(8) = "Y" Then Sql = Sql & "and tt1.Narration1 = " & FormatText(ReportFilters(42))
        If ReportFilters(9) = "Y" Then Sql = Sql & "and tt1.Narration2 = " & FormatText(ReportFilters(43))

        If ReportFilters(39) = "Single Account" Then
            ' Filter 4 tests V2 with operator 14 and bounds 20 and 23, filter 5 tests V1 with 15,
            ' 21 and 24, and filter 6 tests V3 with 16, 22 and 25. The operator text must match
            ' exactly or no condition is added, and "Inbetween" includes both bounds. Str(Val())
            ' keeps only the leading number and writes "." decimals; for example, "12abc" becomes
            ' " 12", and non-numeric text becomes 0.
            If ReportFilters(4) = "Y" Then
                If ReportFilters(14) = "Equal To" Then
                    Sql = Sql & "  and t1.V2  = " & Str(Val(CStr(ReportFilters(20))))
                ElseIf ReportFilters(14) = "Greater Then" Then
                    Sql = Sql & "  and t1.V2  > " & Str(Val(CStr(ReportFilters(20))))
                ElseIf ReportFilters(14) = "Lower Then" Then
                    Sql = Sql & "   and t1.V2  < " & Str(Val(CStr(ReportFilters(20))))
                ElseIf ReportFilters(14) = "Inbetween" Then
                    Sql = Sql & "   and t1.V2  between " & Str(Val(CStr(ReportFilters(20)))) & " and " & Str(Val(CStr(ReportFilters(23))))
                End If
            End If
            If ReportFilters(5) = "Y" Then
                If ReportFilters(15) = "Equal To" Then
                    Sql = Sql & "  and t1.V1  = " & Str(Val(CStr(ReportFilters(21))))
                ElseIf ReportFilters(15) = "Greater Then" Then
                    Sql = Sql & "  and t1.V1  > " & Str(Val(CStr(ReportFilters(21))))
                ElseIf ReportFilters(15) = "Lower Then" Then
                    Sql = Sql & "   and t1.V1  < " & Str(Val(CStr(ReportFilters(21))))
                ElseIf ReportFilters(15) = "Inbetween" Then
                    Sql = Sql & "   and t1.V1  between " & Str(Val(CStr(ReportFilters(21)))) & " and " & Str(Val(CStr(ReportFilters(24))))
                End If
            End If
            If ReportFilters(6) = "Y" Then
                If ReportFilters(16) = "Equal To" Then
                    Sql = Sql & "  and t1.V3  = " & Str(Val(CStr(ReportFilters(22))))
                ElseIf ReportFilters(16) = "Greater Then" Then
                    Sql = Sql & "  and t1.V3 > " & Str(Val(CStr(ReportFilters(22))))
                ElseIf ReportFilters(16) = "Lower Then" Then
                    Sql = Sql & "   and t1.V3  < " & Str(Val(CStr(ReportFilters(22))))
                ElseIf ReportFilters(16) = "Inbetween" Then
                    Sql = Sql & "   and t1.V3 between " & Str(Val(CStr(ReportFilters(22)))) & " and " & Str(Val(CStr(ReportFilters(25))))
                End If
            End If
        Else
            ' Same comparisons as the single-account branch, applied to t3, the other lines of the
            ' voucher.
            If ReportFilters(4) = "Y" Then
                If ReportFilters(14) = "Equal To" Then
                    Sql = Sql & "  and t3.V2  = " & Str(Val(CStr(ReportFilters(20))))
                ElseIf ReportFilters(14) = "Greater Then" Then
                    Sql = Sql & "  and t3.V2  > " & Str(Val(CStr(ReportFilters(20))))
                ElseIf ReportFilters(14) = "Lower Then" Then
                    Sql = Sql & "   and t3.V2  < " & Str(Val(CStr(ReportFilters(20))))
                ElseIf ReportFilters(14) = "Inbetween" Then
                    Sql = Sql & "   and t3.V2  between " & Str(Val(CStr(ReportFilters(20)))) & " and " & Str(Val(CStr(ReportFilters(23))))
                End If
            End If
            If ReportFilters(5) = "Y" Then
                If ReportFilters(15) = "Equal To" Then
                    Sql = Sql & "  and t3.V1  = " & Str(Val(CStr(ReportFilters(21))))
                ElseIf ReportFilters(15) = "Greater Then" Then
                    Sql = Sql & "  and t3.V1  > " & Str(Val(CStr(ReportFilters(21))))
                ElseIf ReportFilters(15) = "Lower Then" Then
                    Sql = Sql & "   and t3.V1  < " & Str(Val(CStr(ReportFilters(21))))
                ElseIf ReportFilters(15) = "Inbetween" Then
                    Sql = Sql & "   and t3.V1  between " & Str(Val(CStr(ReportFilters(21)))) & " and " & Str(Val(CStr(ReportFilters(24))))
                End If
            End If
            If ReportFilters(6) = "Y" Then
                If ReportFilters(16) = "Equal To" Then
                    Sql = Sql & "  and t3.V3  = " & Str(Val(CStr(ReportFilters(22))))
                ElseIf ReportFilters(16) = "Greater Then" Then
                    Sql = Sql & "  and t3.V3 > " & Str(Val(CStr(ReportFilters(22))))
                ElseIf ReportFilters(16) = "Lower Then" Then
                    Sql = Sql & "   and t3.V3  < " & Str(Val(CStr(ReportFilters(22))))
                ElseIf ReportFilters(16) = "Inbetween" Then
                    Sql = Sql & "   and t3.V3 between " & Str(Val(CStr(ReportFilters(22)))) & " and " & Str(Val(CStr(ReportFilters(25))))
                End If
            End If


        End If
        ' Ordering by date and then voucher code keeps each voucher's lines adjacent, which the
        ' header blanking in the row loop relies on.
        Sql = Sql & " order by t1.dated,t1.vchcode "
        rs = QueryExecutor.RunSqlQueryReturn(Sql, 1)

        Dim colCnt As Integer
        Dim tmpentercnt As Long

        Dim lvitem As ListViewItem
        colCnt = 0
        tmpentercnt = 1
        ' BeginUpdate stops the list from redrawing for each added row until EndUpdate.
        MastList.BeginUpdate()
        Do While Not rs.EOF
            ' Checked before each row, so an abort flag set while DoEvents runs elsewhere stops
            ' filling the list.
            If AppGlobals.reportAbort = True Then Exit Do
            ' Percentage of rows read so far. For example, row 50 of 200 sets 25.
            PrgressBar.Value = (tmpentercnt / rs.RecordCount) * 100
            tmpentercnt = tmpentercnt + 1

            Colwid(0) = ""
            Colwid(1) = ""
            Colwid(2) = ""
            Colwid(3) = ""
            Colwid(4) = ""
            Colwid(5) = ""
            Colwid(6) = ""

            colCnt = 0
            ' Date, type and number are shown only on the first line of each voucher; later lines
            ' of the same voucher leave those cells blank.
            If InitialVal <> rs.Fields("vchcode").Value Then
                Colwid(colCnt) = Format(rs.Fields("Dated").Value, "dd-MM-yyyy")
                colCnt = colCnt + 1
                Colwid(colCnt) = AppGlobals.Vchtype2ShortName(rs.Fields("VchType").Value)
                colCnt = colCnt + 1
                Colwid(colCnt) = Trim(rs.Fields("VchNo").Value)
                colCnt = colCnt + 1
            Else
                ' Skips the three header cells so the account still lands in cell 3.
                colCnt = colCnt + 3
            End If
            InitialVal = rs.Fields("vchcode").Value
            ' Under the group filter with voucher-wide matching, m belongs to another line, so the
            ' listed line's own name comes from Acc_Name1.
            If ReportFilters(1) = "Y" And ReportFilters(39) <> "Single Account" Then
                Colwid(colCnt) = rs.Fields("Acc_Name1").Value & ""
            Else
                Colwid(colCnt) = rs.Fields("Acc_Name").Value & ""
            End If
            colCnt = colCnt + 1
            ' A negative amount fills Debit with the sign removed and skips Credit (+2). Zero or a
            ' positive amount fills Credit. For example, -250 shows 250 under Debit and adds 250
            ' to footer 4.
            If rs.Fields("Amount").Value < 0 Then
                Colwid(colCnt) = trimDbl(rs.Fields("Amount").Value * -1, CompanyInfo.CurrencyDecimalPlace)
                ' Footer totals are kept as text by column position. A blank entry is seeded with
                ' 0 before the first addition, and each sum is re-rounded to the currency
                ' decimals.
                If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                Throw_Total_Footer(colCnt) = trimDbl(CDbl(Throw_Total_Footer(colCnt)) + CDbl(rs.Fields("Amount").Value * -1), CompanyInfo.CurrencyDecimalPlace)
                colCnt = colCnt + 2
            Else
                colCnt = colCnt + 1
                Colwid(colCnt) = trimDbl(rs.Fields("Amount").Value, CompanyInfo.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(colCnt))) = 0 Then Throw_Total_Footer(colCnt) = 0
                Throw_Total_Footer(colCnt) = trimDbl(CDbl(Throw_Total_Footer(colCnt)) + CDbl(rs.Fields("Amount").Value), CompanyInfo.CurrencyDecimalPlace)
                colCnt = colCnt + 1
            End If

            Colwid(colCnt) = rs.Fields("narration").Value & ""
            colCnt = colCnt + 1


            lvitem = New ListViewItem(Colwid)
            ' The tag holds "vchcode;vchtype;SeriesCode;" with a trailing semicolon, so readers
            ' split it on ";" in that order.
            lvitem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("SeriesCode").Value & ";"
            MastList.Items.Add(lvitem)

            rs.MoveNext()
        Loop
        MastList.EndUpdate()
        rs.Close()
        ' Leaves the same end state as the early exit, so both paths finish with the report marked
        ' done and the progress bar hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
