' Builds the "Item Transaction Purchase" report for one item into a ListView. It shows one row per
' voucher, and the filter values come from positions in ReportFilters. A call first decides
' whether to stop or to run; a run rebuilds the columns, writes the filter captions into the
' header labels, then assembles one SQL string from the same filters. It then walks the returned
' recordset, filling row cells and adding running totals into Throw_Total_Footer. Every call ends
' by raising tmpentercnt and reportAbort and hiding the progress bar.
Imports DateProcess

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters positions read here: 0 is the item name and 1 is the account scope. 2 and 3
    ''' are the group and account/category names, 4 is the MC scope and 5 and 6 are MC group and
    ''' name. 7 is the range mode, 8 and 10 are voucher bounds, 9 and 11 are date bounds, 12 is the
    ''' party-name column and 13 is the unit level. 14 and 15 are the price and tax flags.
    ''' </summary>
    Public Sub loadDateVchItemTransPurc(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const FinYearDateType As String = CompanyDateTypeAD
        Dim RecCount As Long
        ' When refresh is ticked and a report is already loaded, this call only stops. It sets
        ' reportAbort, which the row loop checks before each record.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded, so a later call with RefreshReport ticked takes the stop
            ' branch.
            ReportReload = True

            LableHading.Text = "Item Transaction Purchase"

            Dim rs1 As ADODB.Recordset
            Dim MutulaCodeGroup As String = ""
            ' The group code list is fetched before the query is built. It is closed with " -1 )"
            ' later, so even an empty list still gives a valid IN clause.
            If ReportFilters(1) = "GROUP" Then
                MutulaCodeGroup = GetMasterCodeFromGroupName(ReportFilters(2), False)
            End If
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call ClearExecutive(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            rs1 = New ADODB.Recordset
            MastList.Columns.Add("Dated", 150, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 510, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 150, HorizontalAlignment.Right)
            ' Column order must match the DataArr fill order below. Price and Amount take cells 5
            ' and 6, and the tax column follows. With prices off, the tax cell moves to 5.
            If ReportFilters(14) = "Y" Then
                MastList.Columns.Add("Price", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 140, HorizontalAlignment.Right)
            End If

            If ReportFilters(15) = "Y" Then
                If Comp_GSTType <> "VAT" Then
                    MastList.Columns.Add("GST Amt.", 140, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("VAT Amt.", 140, HorizontalAlignment.Right)
                End If
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call UpdateLVSettings("DateVchItemTransPurc", MastList)

            ' Has thirteen slots, but each row clears only 0 to 9; a row fills at most cells 0 to
            ' 7.
            Dim DataArr(12) As String
            Dim CRAmount, DRAmount As Object
            Call ClearExecutive(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim IT As ListViewItem
            Dim DataRowSql As String
            Dim TotalQty As Object
            Dim Indx As Object = 0
            Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
            Dim AccGroupCode As Object
            ' These branches only set caption text; the matching SQL filter is added further down.
            If ReportFilters(1) = "ONE" Then
                Lbl_Header4.Text = "Account Name : " & ReportFilters(3)
                AccGroupCode = " in (select code from master1 where Name ='" & ReportFilters(5) & "' and mastertype = 2)"
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header4.Text = "Account Group : " & ReportFilters(2)
                AccGroupCode = " in (select code from master1 where mastertype=2 and parentgrp in (" & MutulaCodeGroup & " -1 ))"
            ElseIf ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "Account : All Accounts "
                AccGroupCode = " in (select code from master1 where  mastertype = 2)"
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header4.Text = "Account : Selected "
                AccGroupCode = "in (" & TempSelectedAccount & ")"
            ElseIf ReportFilters(1) = "CATEGORY" Then
                Lbl_Header4.Text = "Account Category : " & ReportFilters(3)

            End If

            If ReportFilters(4) = "ONE" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(6)
            ElseIf ReportFilters(4) = "GROUP" Then
                Lbl_Header3.Text = "MC Group : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ALL" Then
                Lbl_Header3.Text = "MC : All MCs "
            ElseIf ReportFilters(4) = "SELECTED" Then
                Lbl_Header3.Text = "MC : Selected "

            End If

            ' In the voucher-number mode, both date-type branches write the same caption.
            If ReportFilters(7) = "Date-Wise" Then
                If Comp_CompanyDateType = FinYearDateType Then
                    Lbl_Header5.Text = "Date From : " & ConvToShowDateFromDBDateStringD(CDate(ReportFilters(9))) & " To : " & ConvToShowDateFromDBDateStringD(CDate(ReportFilters(11)))
                Else
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy")
                End If

            Else
                If Comp_CompanyDateType = FinYearDateType Then
                    Lbl_Header5.Text = "Vch No. From : " & CStr(ReportFilters(8)) & " To : " & CStr(ReportFilters(10))
                Else
                    Lbl_Header5.Text = "Vch No. From : " & CStr(ReportFilters(8)) & " To : " & CStr(ReportFilters(10))
                End If

            End If

            ' Sums per voucher and item: v151 as the amount, v15 to v17 as line tax. The three
            ' subqueries add the GSTSummary tax rows for the same item and voucher.
            DataRowSql = "select vchtype,seriescode,vchno,vchcode,dated,sum(v151) as amt,sum(v15) as igst,sum(v16) as cgst,sum(v17) as sgst ," &
                "(select sum(IGSTAMT)  from  GSTSummary where GSTSummary.Itemcode= tran2.mastercode1 and vchcode =  tran2.vchcode   ) as VIgst," &
                "(select sum(CGSTAMT)  from  GSTSummary where GSTSummary.Itemcode= tran2.mastercode1 and vchcode = tran2.vchcode  ) as VCgst," &
                "(select sum(SGSTAMT)  from  GSTSummary where GSTSummary.Itemcode= tran2.mastercode1 and vchcode = tran2.vchcode ) as VSgst"

            ' ReportFilters(13) picks the quantity column and where the unit name comes from.
            ' "Main" uses v145 with the row's own v4, "Sub" uses v147 with the item's v8 master,
            ' and anything else uses v146 with the item's v4.
            If ReportFilters(13) = "Main" Then
                DataRowSql = DataRowSql & " ,sum(v145) as qty , (select m.name from master1 as m where m.code in(tran2.v4))as unit "
            ElseIf ReportFilters(13) = "Sub" Then
                DataRowSql = DataRowSql & " ,sum(v147) as qty , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1))as unit "
            Else
                DataRowSql = DataRowSql & " ,sum(v146) as qty , (select name from master1 where code in  (select v4 from master1 as m1 where m1.code=tran2.mastercode1)) as unit "
            End If
            ' ReportFilters(12) names a master1 column. Doubling any "]" keeps it a single
            ' bracketed identifier.
            DataRowSql = DataRowSql & " ,(select [" & Replace(CStr(ReportFilters(12)), "]", "]]") & "] from master1 where code in(select v1 from tran1 where vchcode=tran2.vchcode)) as partyname  "



            ' Keeps trantype 1 rows of voucher types 2 and 10. It drops vouchers whose tran1
            ' header has adjrectype 25 or 8 with vchtype 2 or 9.
            DataRowSql = DataRowSql & " from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchtype in (2,10)  "
            If ReportFilters(7) = "Date-Wise" Then
                ' Date mode compares the dated column against both bounds inclusively.
                DataRowSql = DataRowSql & " and dated >= " & ConvToDbDateString(CDate(ReportFilters(9))) & _
                        "  and dated <= " & ConvToDbDateString(CDate(ReportFilters(11))) & " "
            Else
                ' Voucher bounds compare trimmed voucher numbers as text, so the order is by
                ' character: "10" falls before "9". Single quotes are doubled.
                DataRowSql = DataRowSql & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(10)), "'", "''") & "' "
            End If
            ' The item is matched by name or by alias among mastertype 6 records.
            DataRowSql = DataRowSql & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(0)), "'", "''") & "') ) "



            ' The account filter limits vouchers by their tran1 party; "ALL" adds nothing. "ONE"
            ' also requires tran1 vchtype 2, and "CATEGORY" maps the category name to a code
            ' first.
            If ReportFilters(1) = "ONE" Then
                DataRowSql = DataRowSql & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "')) and vchtype=2  )  "
            ElseIf ReportFilters(1) = "GROUP" Then
                DataRowSql = DataRowSql & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MutulaCodeGroup & " -1 ) )) "
            ElseIf ReportFilters(1) = "SELECTED" Then
                DataRowSql = DataRowSql & " and  vchcode in (select vchcode  from tran1 where v1 in (" & TempSelectedAccount & ")) "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                DataRowSql = DataRowSql & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(3), 101, 0) & ")) "

            End If

            ' The MC filter works on mastercode2 against mastertype 11 records; "ALL" leaves the
            ' query unchanged.
            If ReportFilters(4) = "ONE" Then
                DataRowSql = DataRowSql & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(6)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(6)), "'", "''") & "') ) "
            ElseIf ReportFilters(4) = "GROUP" Then
                DataRowSql = DataRowSql & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMasterCodeFromGroupName(ReportFilters(5)) & "-1 )) "
            ElseIf ReportFilters(4) = "ALL" Then
                DataRowSql = DataRowSql & ""
            ElseIf ReportFilters(4) = "SELECTED" Then
                DataRowSql = DataRowSql & "  and mastercode2 in (" & TempSelectedMC & ") "
            End If

            ' v4 is grouped because the "Main" unit subquery reads tran2.v4. So one voucher can
            ' yield several rows if its lines differ in v4.
            DataRowSql = DataRowSql & " group by vchno,vchcode,dated,v4,vchtype,seriescode,Mastercode1  "
            DataRowSql = DataRowSql & " order by dated,vchno,vchcode "
            DataRowSql = DataRowSql & "  "
            DataRowSql = DataRowSql & "  "
            ' The row loop below reads RecordCount, named fields and EOF from this recordset.
            rs1 = QueryExecutor.RunSqlQueryReturn(DataRowSql, 1)
            Dim ReportLine As String
            ReportLine = ""
            RecCount = 1
            Do While Not rs1.EOF
                If reportAbort = True Then Exit Do
                ' Shows progress as a percentage. For example, the 3rd of 12 records gives
                ' 3/12*100 = 25. RecCount starts at 1, so the first row already shows a share.
                PrgressBar.Value = (RecCount / rs1.RecordCount) * 100
                RecCount = RecCount + 1
                DataArr(0) = ""
                DataArr(1) = ""
                DataArr(2) = ""
                DataArr(3) = ""
                DataArr(4) = ""
                DataArr(5) = ""
                DataArr(6) = ""
                DataArr(7) = ""
                DataArr(8) = ""
                DataArr(9) = ""

                If Comp_CompanyDateType = FinYearDateType Then
                    ' In the company date type that equals the AD constant, dates go through the
                    ' shared conversion helper; other types use dd-MM-yyyy.
                    DataArr(0) = ConvToShowDateFromDBDateStringD(rs1.Fields("dated").Value)
                Else
                    DataArr(0) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                End If
                DataArr(1) = rs1.Fields("partyname").Value
                DataArr(2) = Trim(rs1.Fields("vchno").Value)
                DataArr(3) = rs1.Fields("unit").Value
                DataArr(4) = ConvDToSt_ND(rs1.Fields("qty").Value)


                ' Footer cell 4 keeps the quantity total as formatted text, and blank counts as 0.
                ' For example, "" plus 5 gives 5, then plus 2.5 gives 7.5.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = ConvDToSt_ND(CDbl(Throw_Total_Footer(4)) + CDbl(rs1.Fields("qty").Value))
                TotalQty = CDbl(TotalQty) + CDbl(rs1.Fields("qty").Value)
                ' Each row restarts at cell 5, so the optional cells are packed in the same order
                ' as the columns added above.
                Indx = 5
                If ReportFilters(14) = "Y" Then
                    CRAmount = CDbl(CRAmount) + CDbl(rs1.Fields("amt").Value)
                    ' The price is amount divided by quantity; for example, 1200 / 8 gives 150. A
                    ' zero quantity shows 0 instead of dividing.
                    If rs1.Fields("qty").Value <> 0 Then
                        DRAmount = rs1.Fields("amt").Value / rs1.Fields("qty").Value
                        DataArr(Indx) = ConvDToSt_ND(DRAmount)
                        Indx = Indx + 1
                    Else
                        DRAmount = 0
                        DataArr(Indx) = ConvDToSt_ND(DRAmount)
                        Indx = Indx + 1
                    End If

                    ' Only the amount uses CurrencyDecimalPlace. Its footer total sits at the same
                    ' index as its cell.
                    DataArr(Indx) = ConvDToSt_ND(rs1.Fields("amt").Value, CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Indx))) = 0 Then Throw_Total_Footer(Indx) = 0
                    Throw_Total_Footer(Indx) = ConvDToSt_ND(CDbl(Throw_Total_Footer(Indx)) + CDbl(rs1.Fields("amt").Value))
                    Indx = Indx + 1

                End If
                If ReportFilters(15) = "Y" Then
                    Dim RSGettax As Double = 0.0
                    ' Line tax is added to the GSTSummary tax. Val on the text form turns a Null
                    ' subquery result (no summary rows) into 0, while the three summed columns go
                    ' through CDbl directly.
                    RSGettax = CDbl(rs1.Fields("igst").Value) + CDbl(rs1.Fields("cgst").Value) + CDbl(rs1.Fields("sgst").Value) + Val(rs1.Fields("VIgst").Value & "") + Val(rs1.Fields("VCgst").Value & "") + Val(rs1.Fields("VSgst").Value & "")
                    DataArr(Indx) = ConvDToSt_ND(RSGettax)
                    If Len(Trim(Throw_Total_Footer(Indx))) = 0 Then Throw_Total_Footer(Indx) = 0
                    ' The tax footer total is kept at whichever index the tax cell landed on: 5 or
                    ' 7.
                    Throw_Total_Footer(Indx) = ConvDToSt_ND(CDbl(Throw_Total_Footer(Indx)) + RSGettax)
                    Indx = Indx + 1
                End If

                ' Each string in DataArr becomes one cell in column order. The cleared trailing
                ' entries stay empty.
                IT = New ListViewItem(DataArr)
                ' Keeps the voucher code, series code and voucher type with the row as
                ' semicolon-separated text, with a trailing semicolon.
                IT.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & rs1.Fields("vchtype").Value & ";"


                MastList.Items.Add(IT)
                rs1.MoveNext()
            Loop
        End If
        ' Both the stop path and the run path end here. They leave the same flag values and a
        ' hidden progress bar, whether the report finished, was aborted or was only stopped.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
