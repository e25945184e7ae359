' Builds a report of pending production-order indents in a ListView, one row per matching indent
' followed by its adjustment rows, with running pending quantities and column totals. Filter
' values arrive by position in ReportFilters: account name, item name, date range, unit mode, a
' para-filter switch and para codes. From these it sets the header labels, builds the columns and
' runs a SQL query for the indent rows. For each indent row it runs a second query for rows
' sharing its refcode. Totals build up in Throw_Total_Footer by column index, and the shared
' CompanyInfo.reportAbort flag lets the row loop stop early.
Partial Public Class MixReport2
    ''' <summary>
    ''' Runs in one of two modes chosen by RefreshReport and ReportReload. Because ReportReload is
    ''' ByRef, the True it is set to on a full build is seen by the caller, so the next call with
    ''' RefreshReport checked takes the short branch instead of rebuilding.
    ''' </summary>
    Public Sub loadPendingIndentReportPrdOrdParadet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, _
                                            ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of indent rows read so far, used only to drive the progress bar.
        Dim ReportRowIndex As Integer
        ' In the refresh case nothing is queried; the two shared CompanyInfo flags are raised and
        ' the progress bar is hidden, leaving any rows already in the list in place.
        If RefreshReport.Checked = True And ReportReload = True Then
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' From here on the list, its columns and the labels are rebuilt from scratch, so a
            ' second full build never adds to an earlier one.
            ReportReload = True

            LableHading.Text = "Pending Production Order Report - Item Wise"
            MastList.Items.Clear()

            MastList.Columns.Clear()
            MastList.Refresh()
            ' Clears the header and footer labels and the footer totals array before new totals
            ' are added into it by column index below.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' ReportFilters(0) is the account name and ReportFilters(1) the item name; both are
            ' also turned into codes for the WHERE clause further down.
            Lbl_Header5.Text = "MC Name : " & ReportFilters(0)
            Lbl_Header4.Text = "Item Name : " & ReportFilters(1)

            ' Dates are shown through FormatAltDate when the company uses the alternate date type,
            ' otherwise as dd-MM-yyyy; the row dates below follow the same rule.
            If CompanyInfo.Comp_CompanyDateType = AltDateType Then
                Lbl_Header3.Text = "From : " & FormatAltDate(CDate(ReportFilters(2))) & " To : " & FormatAltDate(CDate(ReportFilters(3)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            Lbl_Header2.Text = "Unit : " & ReportFilters(4)


            'FilterPara
            Dim FilterPara As String = ""
            ' The five para filters apply only when ReportFilters(6) is "Y"; otherwise entries 7
            ' to 11 are ignored for both the header text and the query.
            If ReportFilters(6) = "Y" Then
                ' Len gives the length of the para code, so the test passes only for a non-empty
                ' code; each passing code adds its display name to the Unit header and one AND
                ' condition to FilterPara.
                If Trim(Len(ReportFilters(7))) > 0 Then
                    Lbl_Header2.Text = Lbl_Header2.Text & " ,Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(7))
                    ' Single quotes in the code are doubled so the value stays inside the SQL
                    ' string literal.
                    FilterPara = FilterPara & " and para1='" & Replace(ReportFilters(7), "'", "''") & "'"
                End If
                If Trim(Len(ReportFilters(8))) > 0 Then
                    Lbl_Header2.Text = Lbl_Header2.Text & " ,Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(8))
                    FilterPara = FilterPara & " and para2='" & Replace(ReportFilters(8), "'", "''") & "'"
                End If
                If Trim(Len(ReportFilters(9))) > 0 Then
                    Lbl_Header2.Text = Lbl_Header2.Text & " Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(9))
                    FilterPara = FilterPara & " and para3='" & Replace(ReportFilters(9), "'", "''") & "'"
                End If
                If Trim(Len(ReportFilters(10))) > 0 Then
                    Lbl_Header2.Text = Lbl_Header2.Text & " ,Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(10))
                    FilterPara = FilterPara & " and para4='" & Replace(ReportFilters(10), "'", "''") & "'"
                End If
                If Trim(Len(ReportFilters(11))) > 0 Then
                    Lbl_Header2.Text = Lbl_Header2.Text & " ,Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(11))
                    FilterPara = FilterPara & " and para5='" & Replace(ReportFilters(11), "'", "''") & "'"
                End If
            End If


            '----------List View Column Adding 


            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("VchType", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Center)

            ' ReportFilters(4) picks the quantity layout: "All" gives nine quantity columns (main,
            ' alternate, sub), "Both" gives main plus whichever of alternate and sub
            ' InventorySettings enables, and any other value gives three unlabelled columns. The
            ' row-filling branches below must write values in this same column order.
            If ReportFilters(4) = "All" Then
                MastList.Columns.Add("Indent Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (MU)", 100, HorizontalAlignment.Right)

                MastList.Columns.Add("Indent Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (AU)", 100, HorizontalAlignment.Right)

                MastList.Columns.Add("Indent Qty (SU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (SU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (SU)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(4) = "Both" Then
                MastList.Columns.Add("Indent Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (MU)", 100, HorizontalAlignment.Right)
                ' With AltUnit off and SubUnit on, the sub-unit columns move up to indexes 7 to 9,
                ' and the row code moves them the same way because it increments J only inside the
                ' same conditions.
                If InventorySettings.AltUnit = True Then
                    MastList.Columns.Add("Indent Qty (AU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adjust Qty (AU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty (AU)", 100, HorizontalAlignment.Right)
                End If
                If InventorySettings.SubUnit = True Then
                    MastList.Columns.Add("Indent Qty (SU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adjust Qty (SU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty (SU)", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Used for "Main", "Alternate", "Sub" and any other unit value; which quantity
                ' fills these columns is decided per row.
                MastList.Columns.Add("Indent Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If


            Dim BrkVal() As String

            ' Holds one row's cell texts. Indexes 0 to 3 are date, voucher number, voucher type
            ' and reference, and from index 4 each unit takes three cells: indent, adjust,
            ' pending.
            ReDim BrkVal(40)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' J walks the BrkVal and Throw_Total_Footer indexes together, so the total for a cell
            ' always lands in the footer slot of the same column.
            Dim lvt As ListViewItem, stg As String, J As Integer = 0, Rs As ADODB.Recordset = New ADODB.Recordset

            ' The scalar subqueries add the series code of the voucher from tran1 and a print name
            ' for the voucher type from master1 to each row.
            stg = "select refcode,vchcode,vchno,vchtype,refno,dated,mainqty,AltQty,SubQty"
            stg = stg & ",(select seriescode from tran1 where vchcode=VchItemRef.vchcode) as scode "
            stg = stg & ",(select top 1 printname from master1 where mastertype=21 and v1=VchItemRef.vchtype) as vType"
            ' The fixed vchtype, rectype and method=1 codes select the indent rows; their
            ' adjustment rows are read later with method=2 and the same refcode.
            stg = stg & " from VchItemRef where  vchtype=31 and rectype=39 and method=1 "
            stg = stg & "  and dated>=" & CDateFld(CDate(ReportFilters(2)), 0, False) & "  and dated<=" & CDateFld(CDate(ReportFilters(3)), 0, False)
            ' Item and account names are turned back into codes with MasterName2Code, so the query
            ' matches on codes, not on the text shown in the headers.
            stg = stg & " and itemcode=" & MasterData.MasterName2Code(ReportFilters(1), eMasterType.Item, _
                            0) & " and partycode=" & MasterData.MasterName2Code(ReportFilters(0), eMasterType.Account, 0)

            ' FilterPara is already empty when the switch is off, so this test only mirrors the
            ' one above.
            If ReportFilters(6) = "Y" Then
                stg = stg & FilterPara
            End If
            ' Sorting by date, then voucher number, voucher code and reference fixes the order in
            ' which indents appear in the list.
            stg = stg & " order by dated,vchno,vchcode,refno"

            Rs = QueryExecutor.RunSqlQueryReturn(stg, 1)
            ' The counter starts at 1 so that the first row already shows progress. With 4 records
            ' the bar goes 25, 50, 75 and 100.
            ReportRowIndex = 1
            Dim mainqty As Double = 0
            Dim altqty As Double = 0
            Dim subqty As Double = 0

            ' DoEvents lets the form stay responsive and lets another handler raise
            ' CompanyInfo.reportAbort; when the flag is True the loop ends and Rs is still closed
            ' after it. The flag is only ever set to True in this method, so it has to be False on
            ' entry for any rows to be read.
            While Not Rs.EOF
                Application.DoEvents()
                If CompanyInfo.reportAbort = True Then Exit While

                PrgressBar.Value = ((ReportRowIndex / Rs.RecordCount) * 100)
                ReportRowIndex = ReportRowIndex + 1


                ' Only indexes 0 to 15 are reset, which covers every cell the widest layout writes
                ' (up to index 12), so no value from the previous row carries over.
                BrkVal(0) = "" : BrkVal(1) = "" : BrkVal(2) = "" : BrkVal(3) = "" : BrkVal(4) = "" : BrkVal(5) = "" : BrkVal(6) = "" : BrkVal(7) = "" : BrkVal(8) = ""
                BrkVal(9) = "" : BrkVal(10) = "" : BrkVal(11) = "" : BrkVal(12) = "" : BrkVal(13) = "" : BrkVal(14) = "" : BrkVal(15) = ""

                J = 0
                ' These hold the running pending quantity of the current indent in each unit. They
                ' restart at zero for every indent and are carried on through its adjustment rows.
                ' In "Both" mode a disabled unit keeps its value at 0.
                mainqty = 0
                altqty = 0
                subqty = 0
                ''--header
                If CompanyInfo.Comp_CompanyDateType = AltDateType Then
                    BrkVal(J) = FormatAltDate(CDate(Rs("dated").Value))
                Else
                    BrkVal(J) = Format(Rs("dated").Value, "dd-MM-yyyy")
                End If

                J = J + 1
                BrkVal(J) = Trim(Rs("vchno").Value)
                J = J + 1
                BrkVal(J) = Rs("vType").Value & " (PO) "
                J = J + 1
                BrkVal(J) = Trim(Rs("refno").Value)
                J = J + 1
                ' An indent row fills the indent cell and the pending cell with the indent
                ' quantity and leaves the adjust cell blank, since nothing has been adjusted yet
                ' at this point.
                If ReportFilters(4) = "All" Then
                    BrkVal(J) = New_Fn(Rs("mainqty").Value, 2)
                    mainqty = Rs("mainqty").Value

                    ' An empty footer slot is seeded with 0 before the addition, so the first row
                    ' adds to a number and not to an empty string. The sum is passed through
                    ' New_Fn with 2, the same call used for the cell text.
                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("mainqty").Value), 2) 'MainQty
                    J = J + 1
                    BrkVal(J) = ""
                    J = J + 1
                    ' The pending cell of an indent row repeats the indent quantity; mainqty was
                    ' loaded from the same field just above.
                    BrkVal(J) = New_Fn(mainqty, 2)

                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + mainqty, 2) 'MainQty
                    J = J + 1
                    BrkVal(J) = New_Fn(Rs("AltQty").Value, 2)
                    altqty = Rs("AltQty").Value

                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("AltQty").Value), 2) 'AltQty
                    J = J + 1
                    BrkVal(J) = ""
                    J = J + 1
                    BrkVal(J) = New_Fn(altqty, 2)

                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + altqty, 2) 'AltQty
                    J = J + 1

                    BrkVal(J) = New_Fn(Rs("SubQty").Value, 2)
                    subqty = Rs("SubQty").Value

                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("SubQty").Value), 2) 'SubQty
                    J = J + 1
                    BrkVal(J) = ""
                    J = J + 1
                    BrkVal(J) = New_Fn(subqty, 2)

                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + subqty, 2) 'SubQty
                    J = J + 1

                ElseIf ReportFilters(4) = "Both" Then
                    ' Same cell sequence as the "All" branch, but the alternate and sub groups are
                    ' written only when their setting is on, matching the columns that were added.
                    BrkVal(J) = New_Fn(Rs("mainqty").Value, 2)
                    mainqty = Rs("mainqty").Value

                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("mainqty").Value), 2) 'MainQty
                    J = J + 1
                    BrkVal(J) = ""
                    J = J + 1
                    BrkVal(J) = New_Fn(mainqty, 2)

                    If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                    Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + mainqty, 2) 'MainQty
                    J = J + 1
                    ' Because J is incremented only inside this block, a disabled alternate unit
                    ' leaves no gap and the sub-unit values land in the next three columns.
                    If InventorySettings.AltUnit = True Then
                        BrkVal(J) = New_Fn(Rs("AltQty").Value, 2)
                        altqty = Rs("AltQty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("AltQty").Value), 2) 'AltQty
                        J = J + 1
                        BrkVal(J) = ""
                        J = J + 1
                        BrkVal(J) = New_Fn(altqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + altqty, 2) 'AltQty
                        J = J + 1
                    End If
                    If InventorySettings.SubUnit = True Then
                        BrkVal(J) = New_Fn(Rs("SubQty").Value, 2)
                        subqty = Rs("SubQty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("SubQty").Value), 2) 'SubQty
                        J = J + 1
                        BrkVal(J) = ""
                        J = J + 1
                        BrkVal(J) = New_Fn(subqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + subqty, 2) 'SubQty
                        J = J + 1
                    End If
                Else
                    ' Here ReportFilters(4) chooses the unit for the three quantity columns. If it
                    ' is not Main, Alternate or Sub, those columns stay blank and no footer total
                    ' is added.
                    If ReportFilters(4) = "Main" Then
                        BrkVal(J) = New_Fn(Rs("mainqty").Value, 2)
                        mainqty = Rs("mainqty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("mainqty").Value), 2) 'MainQty
                        J = J + 1
                        BrkVal(J) = ""
                        J = J + 1
                        BrkVal(J) = New_Fn(mainqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + mainqty, 2) 'MainQty
                        J = J + 1
                    ElseIf ReportFilters(4) = "Alternate" Then
                        BrkVal(J) = New_Fn(Rs("AltQty").Value, 2)
                        altqty = Rs("AltQty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("AltQty").Value), 2) 'AltQty
                        J = J + 1
                        BrkVal(J) = ""
                        J = J + 1
                        BrkVal(J) = New_Fn(altqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + altqty, 2) 'AltQty
                        J = J + 1
                    ElseIf ReportFilters(4) = "Sub" Then
                        BrkVal(J) = New_Fn(Rs("SubQty").Value, 2)
                        subqty = Rs("SubQty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs("SubQty").Value), 2) 'SubQty
                        J = J + 1
                        BrkVal(J) = ""
                        J = J + 1
                        BrkVal(J) = New_Fn(subqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + subqty, 2) 'SubQty
                        J = J + 1
                    End If

                End If

                ' Every element of BrkVal becomes a cell of the item, but only as many cells as
                ' there are columns are shown.
                lvt = New ListViewItem(BrkVal)
                ' The tag packs voucher code, series code and voucher type with a semicolon after
                ' each, so code that reads the selected row can find the voucher behind it.
                lvt.Tag = Rs("vchcode").Value & ";" & Rs("scode").Value & ";" & Rs("vchtype").Value & ";"
                MastList.Items.Add(lvt)

                Dim str4 As String
                str4 = "select refcode,vchcode,vchno,vchtype,refno,dated,mainqty,AltQty,SubQty"
                str4 = str4 & ",(select seriescode from tran1 where vchcode=VchItemRef.vchcode) as scode "
                str4 = str4 & ",(select top 1 printname from master1 where mastertype=21 and v1=VchItemRef.vchtype) as vType"
                ' Picks up every method=2 row that shares this indent's refcode; these rows are
                ' listed under the indent, each in date order.
                str4 = str4 & " from VchItemRef where  method=2 and  refcode=" & Rs("refcode").Value & " "
                str4 = str4 & " order by dated,vchno,vchcode,refno"

                Dim Rs4 As ADODB.Recordset = New ADODB.Recordset
                Rs4 = QueryExecutor.RunSqlQueryReturn(str4, 1)

                ' Each adjustment row leaves the indent cell blank, shows its quantity negated in
                ' the adjust cell, and adds its raw quantity to the running pending value. If an
                ' indent has mainqty 10 and one adjustment row holds -4, that row shows 4.00 under
                ' Adjust and 6.00 under Pending.
                While Not Rs4.EOF

                    BrkVal(0) = "" : BrkVal(1) = "" : BrkVal(2) = "" : BrkVal(3) = "" : BrkVal(4) = "" : BrkVal(5) = "" : BrkVal(6) = "" : BrkVal(7) = "" : BrkVal(8) = ""
                    BrkVal(9) = "" : BrkVal(10) = "" : BrkVal(11) = "" : BrkVal(12) = "" : BrkVal(13) = "" : BrkVal(14) = "" : BrkVal(15) = ""

                    ' Indexes 0 to 15 were blanked above and J starts again at 0, so the
                    ' adjustment row is built in the same column layout as its indent row.
                    J = 0

                    ''--header
                    If CompanyInfo.Comp_CompanyDateType = AltDateType Then
                        BrkVal(J) = FormatAltDate(CDate(Rs4("dated").Value))
                    Else
                        BrkVal(J) = Format(Rs4("dated").Value, "dd-MM-yyyy")
                    End If
                    J = J + 1
                    BrkVal(J) = Trim(Rs4("vchno").Value)
                    J = J + 1
                    ' The voucher type is shown without the " (PO) " suffix given to indent rows,
                    ' which helps tell the two kinds of row apart.
                    BrkVal(J) = Rs4("vType").Value
                    J = J + 1
                    BrkVal(J) = Trim(Rs4("refno").Value)
                    J = J + 1

                    ' The unit branches below repeat the indent-row layout, so the column for each
                    ' value matches the header built earlier.
                    If ReportFilters(4) = "All" Then
                        BrkVal(J) = ""
                        J = J + 1
                        ' The adjust cell shows the stored quantity with its sign flipped, and the
                        ' adjust footer adds that same flipped value.
                        BrkVal(J) = New_Fn(Rs4("mainqty").Value * -1, 2)
                        ' Adding the raw quantity to mainqty keeps the pending value running from
                        ' the indent quantity through each adjustment row in turn.
                        mainqty = mainqty + Rs4("mainqty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("mainqty").Value * -1), 2) 'MainQty

                        J = J + 1
                        BrkVal(J) = New_Fn(mainqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        ' The pending footer takes the raw adjustment quantity. Since the indent
                        ' row already added the full indent quantity, the footer ends up as the
                        ' sum of each indent's last pending value: in the 10 and -4 example it
                        ' gets 10, then -4, so 6.
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("mainqty").Value), 2) 'MainQty
                        J = J + 1
                        BrkVal(J) = ""
                        J = J + 1
                        BrkVal(J) = New_Fn(Rs4("AltQty").Value * -1, 2)
                        altqty = altqty + Rs4("AltQty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("AltQty").Value * -1), 2) 'AltQty
                        J = J + 1
                        BrkVal(J) = New_Fn(altqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("AltQty").Value), 2) 'AltQty
                        J = J + 1

                        BrkVal(J) = ""
                        J = J + 1
                        BrkVal(J) = New_Fn(Rs4("SubQty").Value * -1, 2)
                        subqty = subqty + Rs4("SubQty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("SubQty").Value * -1), 2) 'SubQty
                        J = J + 1
                        BrkVal(J) = New_Fn(subqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("SubQty").Value), 2) 'SubQty
                        J = J + 1
                    ElseIf ReportFilters(4) = "Both" Then
                        BrkVal(J) = ""
                        J = J + 1
                        BrkVal(J) = New_Fn(Rs4("mainqty").Value * -1, 2)
                        mainqty = mainqty + Rs4("mainqty").Value

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("mainqty").Value * -1), 2) 'MainQty

                        J = J + 1
                        BrkVal(J) = New_Fn(mainqty, 2)

                        If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                        Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("mainqty").Value), 2) 'MainQty
                        J = J + 1
                        ' altqty and subqty continue only from values set on the indent row; when
                        ' a unit is off they stay at 0 and are never shown.
                        If InventorySettings.AltUnit = True Then
                            BrkVal(J) = ""
                            J = J + 1
                            BrkVal(J) = New_Fn(Rs4("AltQty").Value * -1, 2)
                            altqty = altqty + Rs4("AltQty").Value

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("AltQty").Value * -1), 2) 'AltQty
                            J = J + 1
                            BrkVal(J) = New_Fn(altqty, 2)

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("AltQty").Value), 2) 'AltQty
                            J = J + 1
                        End If
                        If InventorySettings.SubUnit = True Then
                            BrkVal(J) = ""
                            J = J + 1
                            BrkVal(J) = New_Fn(Rs4("SubQty").Value * -1, 2)
                            subqty = subqty + Rs4("SubQty").Value

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("SubQty").Value * -1), 2) 'SubQty
                            J = J + 1
                            BrkVal(J) = New_Fn(subqty, 2)

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("SubQty").Value), 2) 'SubQty
                            J = J + 1
                        End If
                    Else
                        ' As on the indent row, a unit value other than Main, Alternate or Sub
                        ' writes no quantities and adds nothing to any footer.
                        If ReportFilters(4) = "Main" Then
                            BrkVal(J) = ""
                            J = J + 1
                            BrkVal(J) = New_Fn(Rs4("mainqty").Value * -1, 2)
                            mainqty = mainqty + Rs4("mainqty").Value

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("mainqty").Value * -1), 2) 'MainQty

                            J = J + 1
                            BrkVal(J) = New_Fn(mainqty, 2)

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("mainqty").Value), 2) 'MainQty
                            J = J + 1
                        ElseIf ReportFilters(4) = "Alternate" Then
                            BrkVal(J) = ""
                            J = J + 1
                            BrkVal(J) = New_Fn(Rs4("AltQty").Value * -1, 2)
                            altqty = altqty + Rs4("AltQty").Value

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("AltQty").Value * -1), 2) 'AltQty
                            J = J + 1
                            BrkVal(J) = New_Fn(altqty, 2)

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("AltQty").Value), 2) 'AltQty
                            J = J + 1
                        ElseIf ReportFilters(4) = "Sub" Then
                            BrkVal(J) = ""
                            J = J + 1
                            BrkVal(J) = New_Fn(Rs4("SubQty").Value * -1, 2)
                            subqty = subqty + Rs4("SubQty").Value

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("SubQty").Value * -1), 2) 'SubQty
                            J = J + 1
                            BrkVal(J) = New_Fn(subqty, 2)

                            If Len(Trim(Throw_Total_Footer(J))) = 0 Then Throw_Total_Footer(J) = 0
                            Throw_Total_Footer(J) = New_Fn((Throw_Total_Footer(J)) + CDbl(Rs4("SubQty").Value), 2) 'SubQty
                            J = J + 1
                        End If

                    End If



                    lvt = New ListViewItem(BrkVal)
                    ' Adjustment rows are drawn in chocolate so they stand out from the indent row
                    ' above them.
                    lvt.ForeColor = System.Drawing.Color.Chocolate
                    ' The tag uses the same format as indent rows, so the same code can read
                    ' either kind of row.
                    lvt.Tag = Rs4("vchcode").Value & ";" & Rs4("scode").Value & ";" & Rs4("vchtype").Value & ";"
                    MastList.Items.Add(lvt)
                    Rs4.MoveNext()
                End While
                ' Each inner recordset is closed before moving to the next indent, so only one is
                ' open at any time.
                Rs4.Close()
                Rs.MoveNext()
            End While
            Rs.Close()
        End If
        ' Both the refresh and full-build paths end here, raising the abort flag and hiding the
        ' progress bar. This always leaves reportAbort True for the next run.
        CompanyInfo.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
