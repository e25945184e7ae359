' Builds an "On Account Batch Enteries" list view. For each item master picked by the report
' filters, it queries opening stock and in-range stock transactions that have no matching
' batchdetails quantity, and shows one row per entry. ReportFilters carries the from/to dates (0,
' 1), the item selection mode (2), group codes (3), the selected name (4) and a "Y" location flag
' (5). Column totals build up in Throw_Total_Footer, indexed by list column, so the optional
' Location column moves the quantity totals one slot right. ReportReload is set on each full run,
' and a later call with RefreshReport checked returns before touching the list.
Partial Public Class BatchRepModule

    Public Sub loadOnAccBatchEntry(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim Tvch As String

        ' When a refresh is asked for and the report is already loaded, the list is left as it is.
        ' Only the flags and the progress bar are reset, the same as at the normal end of the
        ' method.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        Dim L1 As ListViewItem
        Dim Cnt1 As Integer
        Dim Cnt2 As Integer
        Dim MRD3 As ADODB.Recordset
        Dim TempStr1 As String

        ' Marks the report as loaded, so the guard above skips the reload on the next call with
        ' RefreshReport checked.
        ReportReload = True


        LableHading.Text = "On Account Batch Enteries"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        FF3(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Both filters exclude the same voucher types, except that 39 is excluded only when the
        ' job-work-out transfer setting is off. Tvch is spliced into the tran2 query below.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
            Tvch = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            Tvch = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch/Bill No", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Party", 300, HorizontalAlignment.Left)
        MastList.Columns.Add("Item", 100, HorizontalAlignment.Left)
        ' The Location column exists only when ReportFilters(5) is "Y". The row builder adds the
        ' location cell under the same test, so cells and column headers stay aligned.
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Difference", 100, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        FF3(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters(2) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(4)
        ElseIf ReportFilters(2) = "SELECTED" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(4)
        ElseIf ReportFilters(2) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(4)
        Else
            Lbl_Header2.Text = "All Items"
        End If
        ' ReportFilters(0) and (1) must be strings that CDate can parse, or this line throws
        ' before any query runs.
        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")

        Dim D(20) As String
        Call DrAdo("OnAccBatchEntry", MastList)

        Dim MRD As ADODB.Recordset
        MRD = New ADODB.Recordset


        ' Every item query starts from masters with mastertype 6 and b5 = -1. The selection mode
        ' only narrows this set, and a mode not listed below leaves it unfiltered, like ALL.
        Dim MR As String = "select code,name from master1 as m where m.mastertype=6 and m.b5=-1"

        If ReportFilters(2) = "ALL" Then ' For All Items
            MR = MR & ""
        ElseIf ReportFilters(2) = "GROUP" Then ' For Group
            ' Group codes from ReportFilters(3) pass through ToaddCommasInReport and are followed
            ' by -1 in the IN list, so items are matched by their parentgrp.
            MR = MR & " and  code in (select code from master1 where parentgrp in (" & ToaddCommasInReport(CStr(ReportFilters(3))) & "-1))"
        ElseIf ReportFilters(2) = "ONE" Then
            MR = MR & " and code = " & MasterData.MasterName2Code(ReportFilters(4), 6, 0) & " "
        ElseIf ReportFilters(2) = "SELECTED" Then
            ' SELECTED takes its code list from AppGlobals.TempSelectedItem rather than from
            ' ReportFilters, so that global must already hold the codes before this runs.
            MR = MR & " and code in ( " & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(2) = "CATEGORY" Then
            MR = MR & " and code in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(4), 121, 0) & ")"
        End If

        MRD = QueryExecutor.RunSqlQueryReturn(MR, 1)
        Cnt2 = 1
        If MRD.RecordCount > 0 Then
            While Not MRD.EOF

                ' Progress is set before Cnt2 advances, so with 4 items the bar shows 25, 50, 75
                ' and 100.
                PrgressBar.Value = (Cnt2 / MRD.RecordCount) * 100
                Cnt2 = Cnt2 + 1

                ' The inner query unions opening-stock rows from masteropnitem, which carry zero
                ' for date, voucher type and voucher code, with trantype 1 tran2 rows in the date
                ' range. The outer filter keeps only rows whose refqty subquery found no
                ' batchdetails quantity.
                TempStr1 = "select * from ( select  1 as Rectype, 0 as dated,0 as seriescode,0 as vchtype,'' as vchno,0 as vchcode,mastercode1,'' as mcname,(select name from master1 where code = masteropnitem.mastercode1) as Iname,srno, '' as party,"
                TempStr1 = TempStr1 & " sum(v1) as qty,(select sum(mainqty) from batchdetails as isn where isn.vchcode=0 and isn.mastercode2=" & MRD.Fields("code").Value & ") as refqty,"
                TempStr1 = TempStr1 & "sum(v4) as amt from masteropnitem where mastercode1 = " & MRD.Fields("code").Value & ""
                TempStr1 = TempStr1 & " group by srno,v4,mastercode1 "
                TempStr1 = TempStr1 & " union all "
                TempStr1 = TempStr1 & "select  1 as Rectype, dated,seriescode,vchtype,vchno,vchcode,mastercode1,(select name from master1 where code=tran2.mastercode2) as mcname,(select name from master1 where code = tran2.mastercode1) as Iname,srno,"
                TempStr1 = TempStr1 & "(select name from master1 as m where m.code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode))as party, "
                TempStr1 = TempStr1 & " sum(v145) as qty,(select sum(mainqty) from batchdetails as isn where isn.vchcode=tran2.vchcode and isn.mastercode2=" & MRD.Fields("code").Value & ") as refqty,"
                ' tran2 rows are dropped when their voucher matches the adjrectype/vchtype pair or
                ' one of the listed series codes.
                TempStr1 = TempStr1 & " sum(v151) as amt from tran2 where " & Tvch & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2) or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1   "
                TempStr1 = TempStr1 & " and dated >=" & DateToSqlString(CDate(ReportFilters(0)), 0, False) & "  and dated <=" & DateToSqlString(CDate(ReportFilters(1)), 0, False) & ""
                TempStr1 = TempStr1 & " and mastercode1 = " & MRD.Fields("code").Value & ""
                TempStr1 = TempStr1 & " group by dated,seriescode,vchtype,vchno,mastercode1,srno,v151,mastercode2,vchcode ) as v where v.refqty is  null"

                MRD3 = New ADODB.Recordset
                MRD3 = QueryExecutor.RunSqlQueryReturn(TempStr1, 1)
                While Not MRD3.EOF
                    ' Each row fills cells 0 to 8, or 0 to 9 with Location, so these resets cover
                    ' every cell shown.
                    D(0) = ""
                    D(1) = ""
                    D(2) = ""
                    D(3) = ""
                    D(4) = ""
                    D(5) = ""
                    D(6) = ""
                    D(7) = ""
                    D(8) = ""
                    D(9) = ""
                    Cnt1 = 0
                    Dim MORE As Double
                    ' MORE is the Difference value. With a refqty, the quantity is taken as
                    ' positive and refqty is subtracted: qty -5 and refqty 2 give 3. Without one,
                    ' MORE is the rounded signed quantity, so qty -5 gives -5.
                    If Not IsDBNull(MRD3.Fields("refqty").Value) Then
                        If MRD3.Fields("qty").Value < 0 Then
                            MORE = CDbl(ar((MRD3.Fields("qty").Value) * (-1), CompanyInfo.QtyDecimal)) - CDbl(ar(MRD3.Fields("refqty").Value, CompanyInfo.QtyDecimal))
                        Else
                            MORE = CDbl(ar(MRD3.Fields("qty").Value, CompanyInfo.QtyDecimal)) - CDbl(ar(MRD3.Fields("refqty").Value, CompanyInfo.QtyDecimal))
                        End If

                    Else
                        MORE = ar(MRD3.Fields("qty").Value, CompanyInfo.QtyDecimal)
                    End If
                    ' Rows whose difference is zero are skipped entirely, so they add nothing to
                    ' the footer totals.
                    If MORE <> 0 Then
                        If Not MRD3.Fields("Rectype").Value = 0 Then
                            ' Opening rows have dated 0, whose text length is 1, so their Date
                            ' cell is blank.
                            If Len(MRD3.Fields("dated").Value) = 1 Then
                                D(Cnt1) = ""
                                Cnt1 = Cnt1 + 1
                            Else
                                D(Cnt1) = Format(CDate(MRD3.Fields("dated").Value), "dd-MM-yyyy")
                                Cnt1 = Cnt1 + 1
                            End If
                        Else
                            ' Rows with Rectype 0 are dated from the company's books-from date.
                            D(Cnt1) = Format(AppGlobals.Comp_BooksFrom_Roman, "dd-MM-yyyy")
                            Cnt1 = Cnt1 + 1
                        End If

                        D(Cnt1) = MasterData.Vchtype2ShortName(MRD3.Fields("VchType").Value)
                        Cnt1 = Cnt1 + 1

                        If Len(Trim(MRD3.Fields("VchNo").Value)) = 0 Then
                            D(Cnt1) = ""
                            Cnt1 = Cnt1 + 1
                        Else
                            D(Cnt1) = Trim(MRD3.Fields("VchNo").Value)
                            Cnt1 = Cnt1 + 1
                        End If

                        ' A party or location subquery that yields "0" is shown as a blank cell.
                        If MRD3.Fields("party").Value = "0" Then
                            D(Cnt1) = ""
                            Cnt1 = Cnt1 + 1
                        Else
                            D(Cnt1) = MRD3.Fields("party").Value
                            Cnt1 = Cnt1 + 1
                        End If
                        D(Cnt1) = MRD3.Fields("Iname").Value
                        Cnt1 = Cnt1 + 1

                        If ReportFilters(5) = "Y" Then
                            If MRD3.Fields("mcname").Value = "0" Then
                                D(Cnt1) = ""
                                Cnt1 = Cnt1 + 1
                            Else
                                D(Cnt1) = MRD3.Fields("mcname").Value
                                Cnt1 = Cnt1 + 1
                            End If
                        End If

                        ' A positive quantity goes to Qty. In and a negative one to Qty. Out,
                        ' while zero fills neither. Footer slots that are still blank count as 0
                        ' before adding. The slot index follows Cnt1, so with Location on, the
                        ' Qty. In total lands in slot 6 instead of 5.
                        If MRD3.Fields("qty").Value > 0 Then
                            D(Cnt1) = ar(MRD3.Fields("qty").Value, CompanyInfo.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Cnt1))) = 0 Then Throw_Total_Footer(Cnt1) = 0
                            Throw_Total_Footer(Cnt1) = CommaCut(CDbl(Throw_Total_Footer(Cnt1)) + CDbl(MRD3.Fields("qty").Value), 2)
                            Cnt1 = Cnt1 + 1
                        Else
                            D(Cnt1) = ""
                            Cnt1 = Cnt1 + 1
                        End If

                        If MRD3.Fields("qty").Value < 0 Then
                            ' The cell shows the quantity as positive, and the footer adds the
                            ' same positive value, so the Qty. Out total matches its cells.
                            D(Cnt1) = ar((MRD3.Fields("qty").Value) * (-1), CompanyInfo.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(Cnt1))) = 0 Then Throw_Total_Footer(Cnt1) = 0
                            Throw_Total_Footer(Cnt1) = CommaCut(CDbl(Throw_Total_Footer(Cnt1)) + CDbl(MRD3.Fields("qty").Value) * (-1), 2)
                            Cnt1 = Cnt1 + 1
                        Else
                            D(Cnt1) = ""
                            Cnt1 = Cnt1 + 1
                        End If

                        ' Difference is totalled with its sign, so rows can offset each other: 3
                        ' and -5 give -2.
                        D(Cnt1) = CommaCut(MORE, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt1))) = 0 Then Throw_Total_Footer(Cnt1) = 0
                        Throw_Total_Footer(Cnt1) = CommaCut(CDbl(Throw_Total_Footer(Cnt1)) + MORE, 2)
                        Cnt1 = Cnt1 + 1

                        ' D has 21 elements, and cells past the last column are empty strings.
                        L1 = New ListViewItem(D)
                        ' For voucher rows the tag holds vchcode;vchtype;seriescode followed by "
                        ' ;". Opening rows, whose voucher type is 0, hold the item code in place
                        ' of vchcode.
                        If Not MRD3.Fields("vchtype").Value = 0 Then
                            L1.Tag = MRD3.Fields("vchcode").Value & ";" & MRD3.Fields("VchType").Value & ";" & MRD3.Fields("seriescode").Value & " ;"
                        Else
                            L1.Tag = MRD3.Fields("mastercode1").Value & ";" & MRD3.Fields("VchType").Value & ";" & MRD3.Fields("seriescode").Value & " ;"
                        End If
                        MastList.Items.Add(L1)
                    End If


                    MRD3.MoveNext()
                End While

                MRD.MoveNext()
            End While

        End If


        ' Same end state as the early exit: the flags are set, the progress bar is hidden, and
        ' DoEvents lets the form repaint before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
