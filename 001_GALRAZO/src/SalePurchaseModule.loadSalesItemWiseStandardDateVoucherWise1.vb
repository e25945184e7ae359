' Builds a sales transaction report for one item in a ListView, with one row per voucher and unit
' combination showing the date, party, voucher number, a signed quantity in the chosen unit, an
' optional rate and amount, and a tax amount. Positional entries of ReportFilters drive every
' choice: the header label texts, the columns added, the WHERE clauses of a single SQL query run
' through QueryExecutor, and the sign rules applied to each row. Rows are read from the recordset
' in order, and each numeric column is also added into Throw_Total_Footer at the same index as its
' list column. The method shares state with its caller through ReportReload,
' AppGlobals.reportAbort and AppGlobals.tmpentercnt, which gate whether a call runs at all and
' whether the row loop keeps going.
Partial Public Class SalePurchaseModule


    ''' <summary>
    ''' ReportFilters entries used here are: 0 item name for the header, 1 account mode, 2 account
    ''' group, 3 account name or category, 4 MC mode, 5 MC group, 6 MC name, 7 range mode, 8 and 9
    ''' voucher or load sheet bounds, 10 and 11 dates, 13 unit choice, 14 "Y" to show price and
    ''' amount, 17 voucher type choice, and 18 the item code. Throw_Total_Footer is read and written
    ''' at the same indexes as the list columns.
    ''' </summary>
    Public Sub loadSalesItemWiseStandardDateVoucherWise1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const BRITISHDATE As String = CompanyDateTypeAD
        Dim Report_Count As Long

        ' A call with ReportReload False sets it True and builds the report. A later call made
        ' while RefreshReport is checked and ReportReload is still True only sets the flags, hides
        ' the progress bar and returns, leaving the list as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Item Transaction Sale"

        Dim groupname As String
        groupname = ""
        ' The group list is built only in GROUP mode. It is pasted directly before "-1" inside the
        ' parentgrp IN list of the account filter below.
        If ReportFilters(1) = "GROUP" Then
            groupname = GetAllGroupName(ReportFilters(2), False)
        End If
        ' Columns are rebuilt from scratch so that list column indexes always start with Dated at
        ' 0. The Column counter in the row loop and the Throw_Total_Footer indexes depend on that
        ' order.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ShowHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim RS As New ADODB.Recordset
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)

        ' A unit column is added only for Main, Alternate or Sub. For any other value the row loop
        ' also skips the unit cell and leaves qty at 0, so row cells still line up with the
        ' columns.
        If ReportFilters(13) = "Main" Then
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(13) = "Alternate" Then
            MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters(13) = "Sub" Then
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If
        ' The row loop checks the same "Y" test, so the Price and Amount cells exist only when
        ' these columns do.
        If ReportFilters(14) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' The tax column is always last. Only its caption depends on Comp_GSTType, and it is
        ' filled from the same gst query column either way.
        If AppGlobals.Comp_GSTType <> "VAT" Then
            MastList.Columns.Add("GST amt", 140, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Vat amt ", 140, HorizontalAlignment.Left)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Saved widths are applied only after every column exists, under the key
        ' "SalesItemWiseStandardDateVoucherWise1".
        LoadColumnWidth("SalesItemWiseStandardDateVoucherWise1", MastList)

        Dim Column As Double
        ' A row uses at most eight cells: date, party, voucher, qty, unit, price, amount and tax.
        ' The loop clears slots 0 to 9 before each row.
        Dim ColumnValue(20) As String
        Dim BuyerName As String
        Dim LI As ListViewItem
        BuyerName = ""
        Dim qty As Double
        qty = 0

        Dim unit As String
        unit = ""
        Dim aunit As String
        aunit = ""
        Dim sunit As String
        sunit = ""
        Dim sellrate As Double
        sellrate = 0
        Dim sellamt As Double
        sellamt = 0
        Dim gst As Double
        gst = 0

        Dim Str1 As String

        Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
        If ReportFilters(1) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(3)
        ElseIf ReportFilters(1) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(2)
        ElseIf ReportFilters(1) = "ALL" Then
            Lbl_Header4.Text = "Account : " & "All Accounts "
        ElseIf ReportFilters(1) = "SELECTED" Then
            Lbl_Header4.Text = "Account : " & "Selected "
        ElseIf ReportFilters(1) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(3)
        End If

        If ReportFilters(4) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(6)
        ElseIf ReportFilters(4) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(5)
        ElseIf ReportFilters(4) = "ALL" Then
            Lbl_Header3.Text = "MC : " & "All MCs "
        ElseIf ReportFilters(4) = "SELECTED" Then
            Lbl_Header3.Text = "MC : " & "Selected "
        End If
        ' The header shows the range in the format of the selected mode. Dates follow the company
        ' date type, and voucher numbers are trimmed.
        If ReportFilters(7) = "Date-Wise" Then
            If AppGlobals.Comp_CompanyDateType = BRITISHDATE Then
                Lbl_Header5.Text = "Date From : " & GetDateStringInBritishFormat(ReportFilters(10)) & " To : " & GetDateStringInBritishFormat(ReportFilters(11))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy")
            End If
        ElseIf ReportFilters(7) = "Voucher-Wise" Then
            Lbl_Header5.Text = "Vch No. From : " & Trim(ReportFilters(8)) & " To : " & Trim(ReportFilters(9))
        ElseIf ReportFilters(7) = "Load Sheet-Wise" Then
            If AppGlobals.Comp_CompanyDateType = BRITISHDATE Then
                Lbl_Header5.Text = "Load Sheet From : " & GetDateStringInBritishFormat(ReportFilters(8)) & " To : " & GetDateStringInBritishFormat(ReportFilters(9))
            Else
                Lbl_Header5.Text = "Load Sheet From : " & Format(ReportFilters(8), "") & " To : " & Format(ReportFilters(9), "")
            End If
        End If

        Dim FromVchNo As String
        Dim ToVchNo As String
        FromVchNo = ""
        ToVchNo = ""
        ' In load sheet mode the load sheet range becomes a voucher number range. FromVchNo is the
        ' voucher with the lowest vchcode whose lsno is at least the start, and ToVchNo is the one
        ' with the highest vchcode whose lsno is at most the end. If nothing matches, the bound
        ' stays empty text and is compared as it is.
        If ReportFilters(7) = "Load Sheet-Wise" Then

            Dim TempRS As New ADODB.Recordset
            Str1 = "select top 1 vchno from tran1 where lsno >= " & CLng(ReportFilters(8)) & " order by   vchcode"
            TempRS = QueryExecutor.RunSqlQueryReturn(Str1, 1)
            If TempRS.RecordCount > 0 Then
                ' TOP 1 gives at most one row, so the loop runs at most once and keeps that row's
                ' trimmed vchno.
                While TempRS.EOF = False
                    FromVchNo = Trim(TempRS("vchno").Value)
                    TempRS.MoveNext()
                End While
            End If
            TempRS = New ADODB.Recordset
            Str1 = "select top 1 vchno from tran1 where lsno <= " & CLng(ReportFilters(9)) & " order by   vchcode desc"
            TempRS = QueryExecutor.RunSqlQueryReturn(Str1, 1)
            If TempRS.RecordCount > 0 Then
                While TempRS.EOF = False
                    ToVchNo = Trim(TempRS("vchno").Value)
                    TempRS.MoveNext()
                End While
            End If
        End If

        ' The query sums quantity columns v145, v146 and v147 and amount v151 per voucher and
        ' unit. It takes the party name through tran1.v1 of the same vchcode, the unit names
        ' through v4, v7 and v10, and the tax as igst plus cgst plus sgst from one GSTSummary row
        ' for the voucher and item.
        Str1 = " select dated,vchno,vchcode,vchtype,seriescode ,mastercode1,mastercode2,"
        Str1 = Str1 & "  (select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as party,"
        Str1 = Str1 & "  sum(v145) as qty,sum(v146) as aqty,sum(v147) as sqty,sum(v151) as amt,"
        Str1 = Str1 & "     (select name from master1 as m where m.code=tran2.v4) as unit,"
        Str1 = Str1 & "   (select name from master1 as m where m.code=tran2.v7) as aunit,"
        Str1 = Str1 & "   (select name from master1 as m where m.code=tran2.v10) as sunit,"
        Str1 = Str1 & "  (select top 1 igstamt + cgstamt + sgstamt from GSTSummary as g where g.vchcode=tran2.vchcode and g.itemcode=tran2.mastercode1 "

        Str1 = Str1 & " ) as gst"
        ' Only trantype 1 rows of the selected item are read. CLng raises an error if
        ' ReportFilters(18) is not numeric.
        Str1 = Str1 & " from tran2 where trantype=1  and mastercode1=" & CLng(ReportFilters(18)) & " "

        If ReportFilters(7) = "Date-Wise" Then
            ' Both date bounds are inclusive and are turned into SQL text by GetStringFromDate.
            Str1 = Str1 & " and dated >= " & GetStringFromDate(CDate(ReportFilters(10)), 0, False) & "  and dated <= " & GetStringFromDate(CDate(ReportFilters(11)), 0, False) & " "
        ElseIf ReportFilters(7) = "Load Sheet-Wise" Then
            ' Voucher bounds are compared as text after LTRIM, with quotes doubled. Under text
            ' order, for example, '10' falls between '1' and '5'.
            Str1 = Str1 & " and ltrim(vchno) >='" & Replace(FromVchNo, "'", "''") & "'" & "  and  ltrim(vchno) <='" & Replace(ToVchNo, "'", "''") & "'"
        Else
            Str1 = Str1 & " and ltrim(vchno) >='" & Replace(ReportFilters(8), "'", "''") & "'" & "  and  ltrim(vchno) <='" & Replace(ReportFilters(9), "'", "''") & "'"
        End If

        ' Voucher type 9 and type 3 are the two kinds this report reads. Net Sale and Sales And
        ' Sales Return build the same filter and differ only by name. Any other value adds no type
        ' filter, and the loop then leaves qty, amount and tax at 0 on every row.
        If ReportFilters(17) = "Sales Only" Then
            Str1 = Str1 & "   and vchtype=9"
        ElseIf ReportFilters(17) = "Sales Return Only" Then
            Str1 = Str1 & "   and vchtype=3"
        ElseIf ReportFilters(17) = "Net Sale" Then
            Str1 = Str1 & "   and vchtype in(9,3)"
        ElseIf ReportFilters(17) = "Sales And Sales Return" Then
            Str1 = Str1 & "   and vchtype in(9,3)"
        End If

        ' Account filters match vouchers through tran1.v1. ONE matches a mastertype 2 record by
        ' name or alias and also limits tran1 to types 9 and 3. ALL adds nothing. SELECTED pastes
        ' AppGlobals.TempSelectedAccount as is, so it must already be valid inside IN (...).
        ' CATEGORY looks up the category code with MasterName2Code using 101.
        If ReportFilters(1) = "ONE" Then
            Str1 = Str1 & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(3), "'", "''") & "' or alias='" & Replace(ReportFilters(3), "'", "''") & "')) and vchtype in(9,3)  )  "
        ElseIf ReportFilters(1) = "GROUP" Then
            Str1 = Str1 & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & groupname & " -1 ) )) "
        ElseIf ReportFilters(1) = "SELECTED" Then
            Str1 = Str1 & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
        ElseIf ReportFilters(1) = "CATEGORY" Then
            Str1 = Str1 & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(CStr(ReportFilters(3)), 101, 0) & ")) "
        End If

        ' MC filters test mastercode2 against mastertype 11 records, using the same ONE, GROUP and
        ' SELECTED patterns as the account filter. ALL adds no condition.
        If ReportFilters(4) = "ONE" Then
            Str1 = Str1 & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(6), "'", "''") & "' or alias='" & Replace(ReportFilters(6), "'", "''") & "') ) "
        ElseIf ReportFilters(4) = "GROUP" Then
            Str1 = Str1 & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & GetAllGroupName(ReportFilters(5)) & "-1 )) "
        ElseIf ReportFilters(4) = "ALL" Then
            Str1 = Str1 & ""
        ElseIf ReportFilters(4) = "SELECTED" Then
            Str1 = Str1 & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If
        ' v4, v7 and v10 are in the GROUP BY, so a voucher that holds the item under two unit
        ' settings yields two rows. Rows come out by date, then by voucher number.
        Str1 = Str1 & " group by  dated,vchno,vchcode,vchtype,seriescode ,mastercode1,mastercode2,v4,v7,v10 order by dated,vchno"

        RS = QueryExecutor.RunSqlQueryReturn(Str1, 1)
        ' Report_Count starts at 1, so with 4 records the bar reads 25, 50, 75 and then 100.
        Report_Count = 1
        ' BeginUpdate stops repainting during the fill. Both the abort exit and the normal end
        ' call EndUpdate.
        MastList.BeginUpdate()
        While RS.EOF = False

            ' AppGlobals.reportAbort is set True on every exit of this method, so the caller
            ' must clear it before the next run. Otherwise the loop stops at the first row. Rows
            ' already added stay in the list.
            If AppGlobals.reportAbort Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            PrgressBar.Value = (Report_Count / RS.RecordCount) * 100
            Report_Count = Report_Count + 1

            ' Every row resets the cells and values so that nothing from the previous row shows up
            ' in a cell this row leaves unset.
            ColumnValue(0) = ""
            ColumnValue(1) = ""
            ColumnValue(2) = ""
            ColumnValue(3) = ""
            ColumnValue(4) = ""
            ColumnValue(5) = ""
            ColumnValue(6) = ""
            ColumnValue(7) = ""
            ColumnValue(8) = ""
            ColumnValue(9) = ""

            Column = 0
            BuyerName = ""
            qty = 0
            unit = ""
            sellrate = 0
            sellamt = 0
            gst = 0
            aunit = ""
            sunit = ""

            If Not IsDBNull(RS("party").Value) Then
                BuyerName = RS("party").Value
            End If
            ' Quantity sign rule: in Sales Only, Net Sale and Sales And Sales Return, the stored
            ' sum is negated for both type 9 and type 3, so a stored -10 shows as 10. In Sales
            ' Return Only it is shown as stored. The unit choice picks the qty, aqty or sqty sum,
            ' and NULL leaves 0.
            If ReportFilters(17) = "Sales Only" Then
                If RS("vchtype").Value = 9 Then
                    If ReportFilters(13) = "Main" Then
                        If Not IsDBNull(RS("qty").Value) Then
                            qty = RS("qty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Alternate" Then
                        If Not IsDBNull(RS("aqty").Value) Then
                            qty = RS("aqty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Sub" Then
                        If Not IsDBNull(RS("sqty").Value) Then
                            qty = RS("sqty").Value * -1
                        End If
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If ReportFilters(13) = "Main" Then
                        If Not IsDBNull(RS("qty").Value) Then
                            qty = RS("qty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Alternate" Then
                        If Not IsDBNull(RS("aqty").Value) Then
                            qty = RS("aqty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Sub" Then
                        If Not IsDBNull(RS("sqty").Value) Then
                            qty = RS("sqty").Value * -1
                        End If
                    End If
                End If
            ElseIf ReportFilters(17) = "Sales Return Only" Then
                If ReportFilters(13) = "Main" Then
                    If Not IsDBNull(RS("qty").Value) Then
                        qty = RS("qty").Value
                    End If
                ElseIf ReportFilters(13) = "Alternate" Then
                    If Not IsDBNull(RS("aqty").Value) Then
                        qty = RS("aqty").Value
                    End If
                ElseIf ReportFilters(13) = "Sub" Then
                    If Not IsDBNull(RS("sqty").Value) Then
                        qty = RS("sqty").Value
                    End If
                End If
            ElseIf ReportFilters(17) = "Net Sale" Then
                If RS("vchtype").Value = 9 Then
                    If ReportFilters(13) = "Main" Then
                        If Not IsDBNull(RS("qty").Value) Then
                            qty = RS("qty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Alternate" Then
                        If Not IsDBNull(RS("aqty").Value) Then
                            qty = RS("aqty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Sub" Then
                        If Not IsDBNull(RS("sqty").Value) Then
                            qty = RS("sqty").Value * -1
                        End If
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If ReportFilters(13) = "Main" Then
                        If Not IsDBNull(RS("qty").Value) Then
                            qty = RS("qty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Alternate" Then
                        If Not IsDBNull(RS("aqty").Value) Then
                            qty = RS("aqty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Sub" Then
                        If Not IsDBNull(RS("sqty").Value) Then
                            qty = RS("sqty").Value * -1
                        End If
                    End If
                End If
            ElseIf ReportFilters(17) = "Sales And Sales Return" Then
                If RS("vchtype").Value = 9 Then
                    If ReportFilters(13) = "Main" Then
                        If Not IsDBNull(RS("qty").Value) Then
                            qty = RS("qty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Alternate" Then
                        If Not IsDBNull(RS("aqty").Value) Then
                            qty = RS("aqty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Sub" Then
                        If Not IsDBNull(RS("sqty").Value) Then
                            qty = RS("sqty").Value * -1
                        End If
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If ReportFilters(13) = "Main" Then
                        If Not IsDBNull(RS("qty").Value) Then
                            qty = RS("qty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Alternate" Then
                        If Not IsDBNull(RS("aqty").Value) Then
                            qty = RS("aqty").Value * -1
                        End If
                    ElseIf ReportFilters(13) = "Sub" Then
                        If Not IsDBNull(RS("sqty").Value) Then
                            qty = RS("sqty").Value * -1
                        End If
                    End If
                End If
            End If

            If Not IsDBNull(RS("unit").Value) Then
                unit = RS("unit").Value
            End If

            ' Amount sign rule: in the three mixed modes, type 9 keeps the stored sum and type 3
            ' is negated, so a return amount of 500 shows as -500. In Sales Return Only the amount
            ' is shown as stored.
            If ReportFilters(17) = "Sales Only" Then
                If RS("vchtype").Value = 9 Then
                    If Not IsDBNull(RS("amt").Value) Then
                        sellamt = RS("amt").Value
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If Not IsDBNull(RS("amt").Value) Then
                        sellamt = RS("amt").Value * -1
                    End If
                End If
            ElseIf ReportFilters(17) = "Sales Return Only" Then
                If Not IsDBNull(RS("amt").Value) Then
                    sellamt = RS("amt").Value
                End If
            ElseIf ReportFilters(17) = "Net Sale" Then
                If RS("vchtype").Value = 9 Then
                    If Not IsDBNull(RS("amt").Value) Then
                        sellamt = RS("amt").Value
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If Not IsDBNull(RS("amt").Value) Then
                        sellamt = RS("amt").Value * -1
                    End If
                End If
            ElseIf ReportFilters(17) = "Sales And Sales Return" Then
                If RS("vchtype").Value = 9 Then
                    If Not IsDBNull(RS("amt").Value) Then
                        sellamt = RS("amt").Value
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If Not IsDBNull(RS("amt").Value) Then
                        sellamt = RS("amt").Value * -1
                    End If
                End If
            End If

            ' A qty of 0 leaves the rate at 0. For example, an amount of 1000 over a qty of 8
            ' gives a rate of 125.
            If qty <> 0 Then sellrate = sellamt / qty


            ' Tax follows the quantity rule rather than the amount rule. It is negated for both
            ' types except in Sales Return Only, where it is shown as stored.
            If ReportFilters(17) = "Sales Only" Then
                If RS("vchtype").Value = 9 Then
                    If Not IsDBNull(RS("gst").Value) Then
                        gst = RS("gst").Value * -1
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If Not IsDBNull(RS("gst").Value) Then
                        gst = RS("gst").Value * -1
                    End If
                End If
            ElseIf ReportFilters(17) = "Sales Return Only" Then
                If Not IsDBNull(RS("gst").Value) Then
                    gst = RS("gst").Value
                End If
            ElseIf ReportFilters(17) = "Net Sale" Then
                If RS("vchtype").Value = 9 Then
                    If Not IsDBNull(RS("gst").Value) Then
                        gst = RS("gst").Value * -1
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If Not IsDBNull(RS("gst").Value) Then
                        gst = RS("gst").Value * -1
                    End If
                End If
            ElseIf ReportFilters(17) = "Sales And Sales Return" Then
                If RS("vchtype").Value = 9 Then
                    If Not IsDBNull(RS("gst").Value) Then
                        gst = RS("gst").Value * -1
                    End If
                ElseIf RS("vchtype").Value = 3 Then
                    If Not IsDBNull(RS("gst").Value) Then
                        gst = RS("gst").Value * -1
                    End If
                End If
            End If


            If Not IsDBNull(RS("aunit").Value) Then
                aunit = RS("aunit").Value
            End If
            If Not IsDBNull(RS("sunit").Value) Then
                sunit = RS("sunit").Value
            End If

            ' The date cell follows the company date type, the same way the header does.
            If AppGlobals.Comp_CompanyDateType = BRITISHDATE Then
                ColumnValue(Column) = GetDateStringInBritishFormat(RS("dated").Value)
            Else
                ColumnValue(Column) = Format(RS("dated").Value, "dd-MM-yyyy")
            End If

            Column = Column + 1
            ColumnValue(Column) = BuyerName
            Column = Column + 1
            ColumnValue(Column) = Trim(RS("vchno").Value)
            Column = Column + 1
            ColumnValue(Column) = Trim_PointValue(qty, 2)
            ' A blank footer entry counts as 0 before the row value is added. The running total is
            ' stored back through Trim_PointValue with 2, so Throw_Total_Footer(3) holds the qty
            ' total of list column 3. For example, rows of 10 and 2.5 bring it to 12.5.
            If Len(Trim(Throw_Total_Footer(Column))) = 0 Then Throw_Total_Footer(Column) = 0
            Throw_Total_Footer(Column) = Trim_PointValue(Throw_Total_Footer(Column) + qty, 2)
            Column = Column + 1

            ' Whichever unit name matches the unit column added above goes into the cell, keeping
            ' the row aligned with the columns.
            If ReportFilters(13) = "Main" Then
                ColumnValue(Column) = unit
                Column = Column + 1
            ElseIf ReportFilters(13) = "Alternate" Then
                ColumnValue(Column) = aunit
                Column = Column + 1
            ElseIf ReportFilters(13) = "Sub" Then
                ColumnValue(Column) = sunit
                Column = Column + 1
            End If

            If ReportFilters(14) = "Y" Then
                ' The rate is shown without its sign, so -125 shows as 125. It is written without
                ' Trim_PointValue and is not added to any footer total.
                If sellrate > 0 Then
                    ColumnValue(Column) = sellrate
                    Column = Column + 1
                Else
                    ColumnValue(Column) = sellrate * -1
                    Column = Column + 1
                End If

                ' Unlike the rate, the amount is rounded through Trim_PointValue and added into
                ' the footer total at its column index.
                ColumnValue(Column) = Trim_PointValue(sellamt, 2)
                If Len(Trim(Throw_Total_Footer(Column))) = 0 Then Throw_Total_Footer(Column) = 0
                Throw_Total_Footer(Column) = Trim_PointValue(Throw_Total_Footer(Column) + sellamt, 2)
                Column = Column + 1
            End If

            ' The tax cell is filled and totalled on every row, whatever the unit and price
            ' settings are.
            ColumnValue(Column) = Trim_PointValue(gst, 2)

            If Len(Trim(Throw_Total_Footer(Column))) = 0 Then Throw_Total_Footer(Column) = 0
            Throw_Total_Footer(Column) = Trim_PointValue(Throw_Total_Footer(Column) + gst, 2)
            Column = Column + 1

            LI = New ListViewItem(ColumnValue)
            ' The Tag carries the voucher code, type and series code, each followed by ";", so
            ' code that reads the row can split it on semicolons.
            LI.Tag = RS("vchcode").Value & ";" & RS("vchtype").Value & ";" & RS("seriescode").Value & ";"
            MastList.Items.Add(LI)

            RS.MoveNext()
        End While
        MastList.EndUpdate()
        ' These flags are set at the normal end as well as at the early return. A later run's row
        ' loop reads reportAbort as a stop signal until the caller clears it.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
