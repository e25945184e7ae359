' Fills a ListView with one pending purchase-requisition statement for a single item, one machine
' and one reference code within a date range, broken down by the five item parameters. The method
' builds one SQL text from the ReportFilters array, runs it through AppGlobals.QueryExecutor and
' walks the ADODB recordset. Each record becomes a list row, and the quantity and amount columns
' are added into Throw_Total_Footer at the same column index. RefreshReport and ReportReload
' together decide whether a call rebuilds the report or stops one. The shared
' AppGlobals.reportAbort flag is the stop signal between them.
Imports ADODB

Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the item name, 1 the MC name, 5 the reference code,
    ''' 6 and 7 the from and to dates, 8 the unit mode ("All", "Main", "Alternate" or "Sub"), 9 the
    ''' amount flag, and 10 to 14 the parameter names. ReportReload is ByRef, so the caller keeps
    ''' the toggle between calls.
    ''' </summary>
    Public Sub loadIndentwiseStatementReportPurReqParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' This branch is taken only when the report was already loaded and the refresh box is
        ' ticked. It does not rebuild anything. It raises reportAbort so that a running load loop
        ' leaves at its next record, and DoEvents lets the UI repaint the hidden progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so the next call with RefreshReport ticked goes to the
            ' abort branch instead of reloading.
            ReportReload = True
            LableHading.Text = "Pending Indent Wise Statement(Purc. Req.) Parameter Details"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Clears the header and footer labels and the running totals in Throw_Total_Footer
            ' before new totals are added per column below.
            Call ResetAllFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Call ResetAllFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The item name in filter 0 is turned into an item code (master type 6) and then into
            ' its parent group code. The group's ParameterConfigType later decides whether
            ' parameter names are looked up globally (-1) or within that group.
            Dim ItemgrpMaster As MasterConfig.udtMasterItemGrp = AppGlobals.MasterSettings.LoadItemGrpMaster(AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0)))
            Dim tmpCode2 As Long
            Dim Rowcnt As Integer
            Dim TmpStr As String
            Dim nparacode As Integer

            ' The column order set here must match the order in which MastItems is filled in the
            ' record loop, because each MastItems index is shown under the column with the same
            ' position.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Center)

            ' In "All" mode each of the three units gets a unit, a requirement and an adjustment
            ' column, so nine columns. Example: these fill indices 4 to 12, the amount goes to 13
            ' and remarks to 14. Any other mode adds only indices 4 to 6.
            If ReportFilters(8) = "All" Then
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Main Req. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Alt. Req. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Adj. Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Sub. Req. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Adj. Qty", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Pending Req. Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
            End If

            ' The Amount column exists only when filter 9 is "Y". The same test later decides
            ' whether an amount is written, which keeps the remaining columns aligned.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Remarks is always the last column. No MastItems value is written for it, so it stays
            ' as the empty string set at the start of each row.
            MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Right)

            ' Each parameter code from filters 10 to 14 is turned into its display name for the
            ' header. Note that no separator is put between the unit text and "Para 1".
            Lbl_Header2.Text = "Unit : " & ReportFilters(8) & "Para 1 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters(14))

            ' The label is chosen by comparing filter 0 with the literals "ALL", "GROUP", "ONE"
            ' and "CATEGORY". If none of them matches, Lbl_Header4 keeps the value left by
            ' ResetAllFooters.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters(2)
            End If

            Lbl_Header3.Text = "MC Name : " & ReportFilters(1)

            ' The date range is shown with ConvDateDMY_AD when the company uses the AD date type.
            ' Otherwise the stored dates are formatted as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                Lbl_Header5.Text = "From : " & ConvDateDMY_AD(ReportFilters(6)) & " To : " & ConvDateDMY_AD(ReportFilters(7))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            ' Row buffer with 41 slots. Only slots 0 to 15 are blanked for each record, which
            ' covers the widest layout ("All" mode plus amount and remarks).
            Dim MastItems(40) As String
            Dim tmpvchtype As Long = -1
            Dim tmpvchcode As Long = -1
            Dim RecRate As Double = 0
            Dim RecRateA As Double = 0
            Dim RecRateS As Double = 0
            ' TmpAStr collects the parameter conditions built in the two blocks below. It is kept
            ' apart from TmpStr.
            Dim TmpAStr As String = ""
            ' The reference code from filter 5 limits both the outer rows and every sum subquery
            ' to one reference.
            Dim RefCode As Long = CLng(ReportFilters(5))
            ' First half of the union, for method=1 rows. It reads the voucher fields and the five
            ' parameters, and looks up several names through subqueries on master1. mcname and
            ' binname are limited to master types 11 and 130. series comes from tran1 through
            ' vchcode. Iname is the name of the chosen item, so it is the same on every row.
            TmpStr = "select * from(select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,para1,para2,para3,para4,para5" &
            ",(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname" &
            ",(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname" &
            ",partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ")as Iname,"

            ' Each quantity column is a correlated sum over every vchitemref row with rectype 38,
            ' the same item, machine, reference code, date window and method, a non-zero vchtype,
            ' and the same five parameter values as the outer row. So the figure is the net total
            ' for that parameter combination, not for the single voucher. Example: two vouchers
            ' sharing parameters with quantities 10 and -4 both show 6.
            If ReportFilters(8) = "All" Then
                TmpStr = TmpStr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                            "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                            "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recmqty1," & _
                            "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as munit, " & _
                            " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                            "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                            "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recaqty1," & _
                            "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as aunit, " & _
                             " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                            "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                            "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recsqty1," & _
                            "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(8) = "Main" Then
                ' For a single unit mode the sum and unit name are aliased recqty1 and unit, so
                ' the loop can read them the same way whichever unit was chosen. Main uses Mainqty
                ' and the item's v1 unit.
                TmpStr = TmpStr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                           "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                            "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1," & _
                            "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Alternate" Then
                ' Alternate mode sums AltQty and takes the unit name from the item master's v4
                ' field.
                TmpStr = TmpStr & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                            "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                            "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1," & _
                            "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Sub" Then
                ' Sub mode sums SubQty and takes the unit name from the item master's v8 field.
                TmpStr = TmpStr & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                             "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                             "    and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1," & _
                             "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            End If

            ' recamt is built with the same conditions as the quantity sums, so it is the net
            ' amount for the same parameter combination. The loop divides it by the quantity to
            ' get a rate.
            TmpStr = TmpStr & ",(select sum(amount) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & "" &
                            "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " &
                            "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=1  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recamt"
            ' The outer rows use the same item, machine, reference code and date window as the
            ' subqueries, so every row shown also falls inside its own sum. The outer rows are not
            ' filtered on vchtype, so rows with vchtype 0 can appear even though the sums leave
            ' them out.
            TmpStr = TmpStr & "  from vchitemref where method=1 and rectype = " & 38 & " and itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and refcode=" & RefCode & " " &
                            "  and dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " &
                           " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""

            ' A ParameterConfigType of 0 means parameter names are resolved without a group (the
            ' -1 argument). Any other value resolves them inside the item's parent group.
            If ItemgrpMaster.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    ' The second argument picks which of the five parameter slots the name belongs
                    ' to.
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    ' A lookup result of 0 means the name has no code, and the condition compares
                    ' with the raw text. Otherwise the stored form is the "@#@#@#" prefix followed
                    ' by the code. Example: code 17 gives para1 = '@#@#@#17'.
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para1 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para2 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para3 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para4 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para5 = '@#@#@#" & nparacode & "'"
                    End If
                End If

            Else
                ' Group-scoped lookup: the parent group code of the item is passed as the last
                ' argument, so the same parameter name can map to different codes in different
                ' groups.
                tmpCode2 = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0))
                If ReportFilters(10) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para1 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para2 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para3 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para4 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para5 = '@#@#@#" & nparacode & "'"
                    End If
                End If
            End If


            ' The GROUP BY collapses identical voucher, parameter and location combinations into
            ' one row. The sum columns need no grouping because they are correlated subqueries.
            TmpStr = TmpStr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5) as v"
            ' UNION ALL keeps rows from both halves even when they are identical. Both halves must
            ' give the same columns in the same order for the union to work.
            TmpStr = TmpStr & " union all "
            ' Second half, for method=2 rows. It is a copy of the first half with method=1
            ' replaced by method=2 in both the subqueries and the outer WHERE, so method 1 and
            ' method 2 totals are reported on separate rows.
            TmpStr = TmpStr & " select * from(select dated,vchno,vchtype,refcode,refno,duedate,itemcode,bincode,mccode,para1,para2,para3,para4,para5" &
           ",(select name from master1 as m where m.code=vchitemref.mccode and m.mastertype=11) as mcname" &
           ",(select name from master1 as m where m.code=vchitemref.bincode and m.mastertype=130) as binname" &
           ",partycode,vchcode,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.partycode) as pname,(select name from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ")as Iname,"

            ' The same column aliases as in the first half (recmqty1/munit and so on, or
            ' recqty1/unit) are needed so the union lines up.
            If ReportFilters(8) = "All" Then
                TmpStr = TmpStr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & "" & _
                            "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                           "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recmqty1," & _
                           "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as munit, " & _
                           " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                           "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                           "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recaqty1," & _
                           "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as aunit, " & _
                             " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                           "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                           "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recsqty1," & _
                           "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as sunit "
            ElseIf ReportFilters(8) = "Main" Then
                TmpStr = TmpStr & " (select sum(Mainqty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " & _
                            "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                           "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1," & _
                            "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Alternate" Then
                TmpStr = TmpStr & " (select sum(AltQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & "" & _
                             "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                            "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1," & _
                           "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            ElseIf ReportFilters(8) = "Sub" Then
                TmpStr = TmpStr & " (select sum(SubQty) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & "" & _
                            "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " & _
                            "  and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recqty1," & _
                            "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and m.mastertype=6))as unit "
            End If

            ' Net amount for method 2 rows, matched on the same five parameters.
            TmpStr = TmpStr & ",(select sum(amount) from vchitemref as ip where ip.itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and ip.rectype = " & 38 & " " &
                           "  and ip.dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and ip.dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " &
                          "   and ip.mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and ip.vchtype<>0   and ip.method=2  and ip.refcode=" & RefCode & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5)as recamt"
            ' The outer filter of the second half differs from the first only in method=2.
            TmpStr = TmpStr & "  from vchitemref where method=2 and rectype = " & 38 & " and itemcode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " and refcode=" & RefCode & " " &
                           "  and dated>=" & ConvDateDMY(CDate(ReportFilters(6)), 0, False) & " and dated<=" & ConvDateDMY(CDate(ReportFilters(7)), 0, False) & "  " &
                           " and itemcode = " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0) & ""


            ' The parameter conditions are resolved again for the second half and added to the
            ' same TmpAStr, so each condition appears twice in it.
            If ItemgrpMaster.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para1 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para2 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para3 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para4 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para5 = '@#@#@#" & nparacode & "'"
                    End If
                End If

            Else
                ' Same group-scoped lookup as for the first half, using the item's parent group.
                tmpCode2 = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 6, 0))
                If ReportFilters(10) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para1 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(11) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para2 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(12) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para3 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(13) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para4 = '@#@#@#" & nparacode & "'"
                    End If
                End If
                If ReportFilters(14) <> "" Then
                    nparacode = AppGlobals.MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, tmpCode2)
                    If nparacode = 0 Then
                        TmpAStr = TmpAStr & " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        TmpAStr = TmpAStr & " and para5 = '@#@#@#" & nparacode & "'"
                    End If
                End If
            End If


            ' The ORDER BY follows the second derived table, so it sorts the whole union: by item
            ' name, then reference code, then date.
            TmpStr = TmpStr & " group by itemcode,refcode,refno,vchcode,vchno,vchtype,duedate,dated,bincode,mccode,partycode,para1,para2,para3,para4,para5) as v order by Iname,refcode,dated"


            ' The second argument of RunSqlQueryReturn is passed as 1. The returned recordset
            ' replaces the empty one created by New.
            Dim Rsmast As New ADODB.Recordset
            Rsmast = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr, 1)
            Dim rowno As Integer
            rowno = 1
            ' These two trackers are reset but not read again inside the loop.
            tmpvchtype = -1
            tmpvchcode = -1

            ' One list row per record. The loop leaves at once if AppGlobals.reportAbort is
            ' already True when it starts, because this method does not clear the flag itself.
            ' Both exits of the method set it to True.
            While Not Rsmast.EOF
                ' Checked before each record, so an abort raised by another call (through the
                ' DoEvents in the abort branch) stops the load between rows. Rows already added
                ' stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                ' rowno starts at 1, so the bar reaches 100 on the last record. Example: with 4
                ' records it shows 25, 50, 75 and 100.
                PrgressBar.Value = (rowno / Rsmast.RecordCount) * 100
                rowno = rowno + 1
                ' The buffer is reused for every record, so stale text from the previous row must
                ' be blanked before the new values are written.
                MastItems(0) = ""
                MastItems(1) = ""
                MastItems(2) = ""
                MastItems(3) = ""
                MastItems(4) = ""
                MastItems(5) = ""
                MastItems(6) = ""
                MastItems(7) = ""
                MastItems(8) = ""
                MastItems(9) = ""
                MastItems(10) = ""
                MastItems(11) = ""
                MastItems(12) = ""
                MastItems(13) = ""
                MastItems(14) = ""
                MastItems(15) = ""
                ' Rowcnt is the column cursor. Every branch below moves it forward by exactly one
                ' per column, filled or blank, so later values stay under the right header.
                Rowcnt = 0
                If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                    MastItems(Rowcnt) = ConvDateDMY_AD(Rsmast.Fields("dated").Value)
                Else
                    MastItems(Rowcnt) = Format(Rsmast.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Rowcnt = Rowcnt + 1
                MastItems(Rowcnt) = Trim(Rsmast.Fields("vchno").Value)
                Rowcnt = Rowcnt + 1
                ' The numeric voucher type is shown as its short name through the master data
                ' lookup.
                MastItems(Rowcnt) = AppGlobals.MasterData.Vchtype2ShortName(Rsmast.Fields("vchtype").Value)
                Rowcnt = Rowcnt + 1
                ' Iname comes from the query and is the same for every row, because it names the
                ' single filtered item.
                MastItems(Rowcnt) = Rsmast.Fields("Iname").Value
                Rowcnt = Rowcnt + 1
                ' The unit mode chosen here has to match the one used to build the SQL. The "All"
                ' layout reads the three-unit aliases, and other modes read recqty1 and unit.
                If ReportFilters(8) = "All" Then
                    MastItems(Rowcnt) = Rsmast.Fields("munit").Value
                    Rowcnt = Rowcnt + 1
                    ' A non-negative net total goes in the requirement column and a negative one
                    ' in the adjustment column. So for each unit exactly one of the two columns is
                    ' filled and the other is left blank.
                    If Rsmast.Fields("recmqty1").Value >= 0 Then
                        ' The rate is worked out only when the quantity is non-negative. For a
                        ' negative quantity the variable keeps the rate of the most recent earlier
                        ' row, or 0 on the first row.
                        RecRate = Rsmast.Fields("recamt").Value / Rsmast.Fields("recmqty1").Value
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recmqty1").Value, 2)
                        ' An empty footer slot is set to 0 before adding, so the CDbl conversion
                        ' works. Each addition is passed through RoundNumber with 2. Example: 10
                        ' then 5.5 gives a total of 15.5.
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recmqty1").Value), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        MastItems(Rowcnt) = ""
                        Rowcnt = Rowcnt + 1
                    End If
                    ' A negative total is shown as a positive figure in the adjustment column and
                    ' added to that column's footer. Example: -4 shows as 4 and adds 4.
                    If Rsmast.Fields("recmqty1").Value < 0 Then
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recmqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recmqty1").Value * -1), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        MastItems(Rowcnt) = ""
                        Rowcnt = Rowcnt + 1
                    End If
                    ' The alternate unit uses the same requirement/adjustment split, at indices 7
                    ' to 9.
                    MastItems(Rowcnt) = Rsmast.Fields("aunit").Value
                    Rowcnt = Rowcnt + 1
                    If Rsmast.Fields("recaqty1").Value >= 0 Then
                        RecRateA = Rsmast.Fields("recamt").Value / Rsmast.Fields("recaqty1").Value
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recaqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recaqty1").Value), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        MastItems(Rowcnt) = ""
                        Rowcnt = Rowcnt + 1
                    End If
                    If Rsmast.Fields("recaqty1").Value < 0 Then
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recaqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recaqty1").Value * -1), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        MastItems(Rowcnt) = ""
                        Rowcnt = Rowcnt + 1
                    End If
                    ' The sub unit takes indices 10 to 12. After it, Rowcnt is 13, where the
                    ' amount goes if filter 9 is "Y".
                    MastItems(Rowcnt) = Rsmast.Fields("sunit").Value
                    Rowcnt = Rowcnt + 1
                    If Rsmast.Fields("recsqty1").Value >= 0 Then
                        RecRateS = Rsmast.Fields("recamt").Value / Rsmast.Fields("recsqty1").Value
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recsqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recsqty1").Value), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        MastItems(Rowcnt) = ""
                        Rowcnt = Rowcnt + 1
                    End If
                    If Rsmast.Fields("recsqty1").Value < 0 Then
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recsqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recsqty1").Value * -1), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        MastItems(Rowcnt) = ""
                        Rowcnt = Rowcnt + 1
                    End If
                Else
                    ' Single-unit layout: the unit, requirement and adjustment take indices 4 to
                    ' 6, leaving Rowcnt at 7 for the amount.
                    MastItems(Rowcnt) = Rsmast.Fields("unit").Value
                    Rowcnt = Rowcnt + 1
                    If Rsmast.Fields("recqty1").Value >= 0 Then
                        RecRate = Rsmast.Fields("recamt").Value / Rsmast.Fields("recqty1").Value
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recqty1").Value), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        MastItems(Rowcnt) = ""
                        Rowcnt = Rowcnt + 1
                    End If
                    If Rsmast.Fields("recqty1").Value < 0 Then
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recqty1").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recqty1").Value * -1), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        MastItems(Rowcnt) = ""
                        Rowcnt = Rowcnt + 1
                    End If
                End If

                ' The amount branch reads recqty1 for either layout.
                If ReportFilters(9) = "Y" Then
                    ' For a negative quantity the amount is the rate times the positive quantity.
                    ' Example: a rate of 12.5 and a quantity of -4 give 50.
                    If Rsmast.Fields("recqty1").Value < 0 Then
                        MastItems(Rowcnt) = RoundNumber(RecRate * (Rsmast.Fields("recqty1").Value * -1), 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(RecRate * (Rsmast.Fields("recqty1").Value * -1)), 2)
                        Rowcnt = Rowcnt + 1
                    Else
                        ' For a non-negative quantity the net amount from the query is shown and
                        ' totalled as is.
                        MastItems(Rowcnt) = RoundNumber(Rsmast.Fields("recamt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Rowcnt))) = 0 Then Throw_Total_Footer(Rowcnt) = 0
                        Throw_Total_Footer(Rowcnt) = RoundNumber(CDbl(Throw_Total_Footer(Rowcnt)) + CDbl(Rsmast.Fields("recamt").Value), 2)
                        Rowcnt = Rowcnt + 1
                    End If
                End If

                ' Each array element becomes one subitem, in the same order as the columns added
                ' above.
                Dim itmx As New ListViewItem(MastItems)
                ' The tag packs the voucher code, series code and voucher type, each followed by a
                ' semicolon. Code that reads it back must split on ";" in that order.
                itmx.Tag = Rsmast.Fields("vchcode").Value & ";" & Rsmast.Fields("series").Value & ";" & Rsmast.Fields("vchtype").Value & ";"

                MastList.Items.Add(itmx)
                Rsmast.MoveNext()
            End While

        End If

        ' These display settings are applied after either branch, so the list keeps the details
        ' view with grid lines whether the report was rebuilt or stopped.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The flag is set to True on every exit. A later load only reaches its loop body if the
        ' caller has cleared it first.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
