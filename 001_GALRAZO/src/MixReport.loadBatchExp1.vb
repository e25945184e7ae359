' Builds a batch expiry report in the ListView for the single batch number in ReportFilters(8).
' Each batch-detail row becomes one line showing party, voucher, type, date, quantities in and
' out, manufacture date and expiry date, with amount columns added when item 7 is "Y". The grid is
' rebuilt only when Refresh is unticked or ReportReload is False, and ReportReload is then set to
' True. Throw_Total_Footer keeps a running total for each numeric column, indexed by that column's
' position. Both paths end by setting tmpentercnt and reportAbort to True and hiding the progress
' bar.
Imports ADODB

Partial Public Class MixReport
    Public Sub loadBatchExp1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim udtInvJobworkOutDet As GALRAZO.ConfigurationInfo.udtInvJobworkOut = AppGlobals.InventorySettings.udtInvJobworkOutDet
        Const Cd_FinYear As String = CompanyDateTypeAD
        Dim bk_Sno As Long
        Dim MyItems As ListViewItem
        Dim RS As Recordset
        Dim StrQuery As String
        Dim LineData(15) As String
        Dim TempPurQty As Double, TempPurTotal As Double
        Dim KIssTotal As Double, KIssQty As Double
        Dim i As Integer
        Dim StrAdjmentfilerGreaterThan As String = ""
        Dim IdentificaionNo As String
        ' While Refresh is ticked and ReportReload is True, only the closing steps run and the
        ' grid is left as it is.
        If (RefreshReport.Checked = True) And (ReportReload = True) Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Once this is set, a later call with Refresh ticked takes the skip branch above.
            ReportReload = True
            IdentificaionNo = "BatchExp1"

            LableHading.Text = "Batch Expiry"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            StrAdjmentfilerGreaterThan = ""
            Call ReportHeadingSet(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The only difference between the two filters is vchtype 39: rows of that type are
            ' kept when the job-work transfer option is on and dropped when it is off.
            If udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                StrAdjmentfilerGreaterThan = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                StrAdjmentfilerGreaterThan = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch/Bill No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Dated", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty In", 100, HorizontalAlignment.Right)
            ' The amount columns depend on item 7, and the row loop checks the same flag, so the
            ' values stay under the right headings.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Amount In", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty Out", 100, HorizontalAlignment.Right)
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Amount Out", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Mfg. Date", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Expiry Date", 150, HorizontalAlignment.Left)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call ReportHeadingSet(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            If ReportFilters(2) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(4)
            ElseIf ReportFilters(2) = "SELECTED" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(4)
            ElseIf ReportFilters(2) = "CATEGORY" Then
                Lbl_Header2.Text = "Category Name : " & ReportFilters(4)
            ElseIf ReportFilters(2) = "GROUP" Then
                Lbl_Header2.Text = "Group Name : " & ReportFilters(3)
            Else
                Lbl_Header2.Text = "All Items"
            End If
            If ReportFilters(0) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "All MC"
            End If
            If Comp_CompanyDateType = Cd_FinYear Then
                Lbl_Header5.Text = "Date as on Expiry : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            Else
                Lbl_Header5.Text = "Date as on Expiry : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
            End If

            Call CreateHeading1(IdentificaionNo, MastList)

            TempPurQty = 0
            KIssQty = 0
            TempPurTotal = 0
            KIssTotal = 0

            ' The in and out subqueries read the first positive and the first negative mainqty row
            ' of the same voucher. So every row of a voucher shows that voucher's in and out
            ' figures, whichever side the row itself is on. Iname reads the master1 column named
            ' by item 5, which is inserted as is.
            StrQuery = "select * from(Select Batchno, Vchcode,Vchtype, vchno,Dated, SupplierName,Expdated, MfgDated,Mastercode1, Mastercode2,(Select " & ReportFilters(5) & " from master1 where code=batchdetails.mastercode2) as Iname,(select name from master1 where code in (select v1 from master1 where code=Batchdetails.MasterCode2)) as unit,"
            StrQuery = StrQuery & "  (select top 1 v5 from batchdetails as b where b.vchcode=batchdetails.vchcode and mainqty>0) as amtIn,"
            StrQuery = StrQuery & "(select top 1 v5 from batchdetails as b where b.vchcode=batchdetails.vchcode and mainqty<0) as amtOut,"
            StrQuery = StrQuery & "(select top 1 mainqty from batchdetails as b where b.vchcode=batchdetails.vchcode and mainqty>0) as QtyIn,"
            StrQuery = StrQuery & "(select top 1 mainqty from batchdetails as b where b.vchcode=batchdetails.vchcode and mainqty<0) as QtyOut,v5"
            StrQuery = StrQuery & ",(select seriescode from tran1 as t where t.vchcode=batchdetails.vchcode)as series"
            ' Doubling single quotes keeps the batch number inside one SQL string literal.
            StrQuery = StrQuery & ",(select name from master1 as m where code in(select v1 from tran1 as t where t.vchcode=BatchDetails.vchcode )) as pname from batchdetails where Batchno='" & Replace(CStr(ReportFilters(8)), "'", "''") & "' and"
            ' AND binds tighter than OR, so the subquery returns tran2 voucher codes that match
            ' both the adjrectype and vchtype lists, or that match the series-code list.
            StrQuery = StrQuery & "  " & StrAdjmentfilerGreaterThan & " and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) ) "

            If ReportFilters(2) = "ALL" Then
                StrQuery = StrQuery & ""
            ElseIf ReportFilters(2) = "GROUP" Then
                StrQuery = StrQuery & " and  Mastercode2 in (select code from master1 where parentgrp in (" & InsertSingleCode(ReportFilters(3)) & "-1))"
            ElseIf ReportFilters(2) = "ONE" Then
                StrQuery = StrQuery & " and Mastercode2 = " & MasterData.MasterName2Code(ReportFilters(4), 6, 0) & " "
            ElseIf ReportFilters(2) = "SELECTED" Then
                ' TempSelectedItem goes inside IN (...) unchanged, so it must be a non-empty
                ' comma-separated list of item codes.
                StrQuery = StrQuery & " and Mastercode2 in ( " & TempSelectedItem & ") "
            ElseIf ReportFilters(2) = "CATEGORY" Then
                StrQuery = StrQuery & " and mastercode2 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(4), 121, 0) & ")"
            End If
            If ReportFilters(0) = "Y" Then
                StrQuery = StrQuery & " and MasterCode1= " & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & " "
            End If

            ' The filtered select is wrapped so that the order by can use the computed Iname
            ' alias.
            StrQuery = StrQuery & "  ) as v order by Dated,Iname,vchtype,Batchno"

            RS = New Recordset
            RS = QueryExecutor.RunSqlQueryReturn(StrQuery, 1)
            bk_Sno = 1

            Do While RS.EOF = False
                ' Rows added before the shared reportAbort flag is found True stay in the grid.
                If reportAbort = True Then
                    Exit Do
                End If
                ' bk_Sno starts at 1, so with 20 records the bar reads 5 on the first row and 100
                ' on the last.
                PrgressBar.Value = (bk_Sno / (RS.RecordCount)) * 100
                bk_Sno = bk_Sno + 1
                ' These are reset for every row so that a null field shows 0 instead of the
                ' previous row's value.
                TempPurTotal = 0
                TempPurQty = 0
                KIssTotal = 0
                KIssQty = 0

                ' Slots 0 to 10 start as a single space so unfilled cells look blank. A row writes
                ' 8 slots, or 10 when amounts are shown, so at most slots 0 to 9 are used.
                LineData(0) = " "
                LineData(1) = " "
                LineData(2) = " "
                LineData(3) = " "
                LineData(4) = " "
                LineData(5) = " "

                LineData(6) = " "
                LineData(7) = " "
                LineData(8) = " "

                LineData(9) = " "
                LineData(10) = " "

                LineData(11) = ""
                If Not IsDBNull(RS.Fields("QtyIn").Value) Then TempPurQty = RS.Fields("QtyIn").Value
                If Not IsDBNull(RS.Fields("amtIn").Value) Then TempPurTotal = RS.Fields("amtIn").Value
                If Not IsDBNull(RS.Fields("QtyOut").Value) Then KIssQty = RS.Fields("QtyOut").Value
                If Not IsDBNull(RS.Fields("amtOut").Value) Then KIssTotal = RS.Fields("amtOut").Value
                ' i is the running column index. Each step below must add values in the same order
                ' and under the same flags as the columns added above.
                i = 0
                If Not IsDBNull(RS.Fields("PName").Value) Then LineData(i) = RS.Fields("PName").Value
                i = i + 1

                If Not IsDBNull(RS.Fields("vchno").Value) Then LineData(i) = RS.Fields("vchno").Value
                i = i + 1

                ' Type 0 is shown as an opening balance instead of being looked up.
                If RS.Fields("VchType").Value = 0 Then
                    LineData(i) = ("OpnBl")
                    i = i + 1
                Else
                    If Not IsDBNull(RS.Fields("VchType").Value) Then LineData(i) = MasterData.Vchtype2ShortName(RS.Fields("VchType").Value)
                    i = i + 1
                End If

                ' Companies whose date type equals CompanyDateTypeAD have their dates formatted by
                ' FIND_FORMAT_REPORT_DATE_TYPE. All others get dd-MM-yyyy, and the same rule
                ' applies to the two later date columns.
                If Comp_CompanyDateType = Cd_FinYear Then
                    LineData(i) = FIND_FORMAT_REPORT_DATE_TYPE(CDate(RS.Fields("Dated").Value))
                Else
                    LineData(i) = Format(RS.Fields("Dated").Value, "dd-MM-yyyy")
                End If
                i = i + 1

                LineData(i) = formatamountdecimal(TempPurQty, 2)
                ' A blank footer slot starts at 0. The total is stored as formatted text, so it is
                ' converted back on each addition. For example, 10 followed by 2.5 becomes
                ' "12.50".
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = formatamountdecimal(Throw_Total_Footer(i) + TempPurQty, 2)
                i = i + 1

                If ReportFilters(7) = "Y" Then
                    LineData(i) = formatamountdecimal(TempPurTotal, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = formatamountdecimal(Throw_Total_Footer(i) + TempPurTotal, 2)

                    i = i + 1

                End If

                ' QtyOut comes from a negative mainqty, so it is negated for display. For example,
                ' -4 shows as 4.00 and adds 4 to the footer.
                LineData(i) = formatamountdecimal(KIssQty * -1, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = formatamountdecimal(Throw_Total_Footer(i) + KIssQty * -1, 2)

                i = i + 1

                If ReportFilters(7) = "Y" Then
                    ' The outgoing amount is always shown and totalled as a positive number, so
                    ' both -150 and 150 show as 150.00.
                    If (KIssTotal < 0) Then
                        LineData(i) = formatamountdecimal(KIssTotal * -1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = formatamountdecimal(Throw_Total_Footer(i) + KIssTotal * -1, 2)
                        i = i + 1

                    Else
                        LineData(i) = formatamountdecimal(KIssTotal, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = formatamountdecimal(Throw_Total_Footer(i) + KIssTotal, 2)

                        i = i + 1
                    End If
                End If

                If Comp_CompanyDateType = Cd_FinYear Then
                    LineData(i) = FIND_FORMAT_REPORT_DATE_TYPE(CDate(RS.Fields("mfgdated").Value))
                Else
                    LineData(i) = Format(RS.Fields("mfgdated").Value, "dd-MM-yyyy")
                End If
                i = i + 1

                If Comp_CompanyDateType = Cd_FinYear Then
                    LineData(i) = FIND_FORMAT_REPORT_DATE_TYPE(CDate(RS.Fields("Expdated").Value))
                Else
                    LineData(i) = Format(RS.Fields("Expdated").Value, "dd-MM-yyyy")
                End If
                i = i + 1

                MyItems = New ListViewItem(LineData)
                ' The tag packs semicolon-separated drill-down fields. Opening rows carry the item
                ' code and series 0, and all other rows carry the voucher code, type and series.
                If RS.Fields("VchType").Value = 0 Then
                    MyItems.Tag = RS.Fields("MasterCode2").Value & ";" & RS.Fields("VchType").Value & ";" & " 0 ;"
                Else
                    MyItems.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("VchType").Value & ";" & RS.Fields("series").Value & " ;"
                End If
                MastList.Items.Add(MyItems)
                RS.MoveNext()

            Loop
            RS.Close()
        End If

        ' This is reached from both branches, so callers see the same completion flags either way.
        tmpentercnt = True
        reportAbort = True

        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
