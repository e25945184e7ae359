' Builds two detail reports into a shared ListView: an open job card status layout and a work
' order history. Each report method does one of two things. If the refresh box is checked and a
' reload has already happened, it skips the rebuild. Otherwise it clears the list, sets the
' heading and footer labels through Set_CompanyHeading, lays out columns from the filters and
' inventory settings, adds any extra columns, and queries through AppGlobals.QueryExecutor. Filter
' values reach the SQL text only through SqlNumericLiteral. Both methods end by setting the shared
' AppGlobals.tmpentercnt and AppGlobals.reportAbort flags to True and hiding the progress bar, so
' the work order report only yields rows if reportAbort was cleared before it was called.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' Lays out the open job card status list for the voucher code in ReportFilters(0).
    ''' ReportFilters(2) decides which quantity and unit columns appear.
    ''' </summary>
    Public Sub loadOpenJobCardSatusReportDet(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is checked and ReportReload is already True, the list is left as it
        ' is and only the closing flag steps run. The Else branch is the only path that rebuilds.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so the caller now sees True. A later call with the refresh
            ' box checked will then take the first branch unless the caller sets it back to False.
            ReportReload = True
            LableHading.Text = "Open Job Card Satus"
            ' Both items and columns are cleared so that nothing from a report shown earlier in
            ' the same ListView stays behind before the new columns are added.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            '----------------------Heading-------------------------------
            Call Set_CompanyHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            '-----------------------List header--------------------------
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
            ' ReportFilters(2) picks the quantity layout. "All" shows the main, alt and sub pairs
            ' whatever the settings say. "Both" shows the main pair and adds the alt and sub pairs
            ' only where InventorySettings enables them. Any other value gives a single Qty./Unit
            ' pair. Example: "Both" with AltUnit True and SubUnit False gives Date, Vch No., Item
            ' Name, Qty., Main Unit, Qty., Alt Unit.
            If ReportFilters.Item(2) = "All" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            ElseIf ReportFilters.Item(2) = "Both" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                If AppGlobals.InventorySettings.AltUnit = True Then
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
                End If
                If AppGlobals.InventorySettings.SubUnit = True Then
                    MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                End If
            Else
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            End If

            ' The report key is passed so add_ExtraColuminList can add its columns after the fixed
            ' ones. They always sit to the right of the quantity columns.
            Call add_ExtraColuminList("OpenJobCardSatusReport", MastList)

            Dim Pattern(40) As String
            Dim itm As System.Windows.Forms.ListViewItem
            Dim Sq1 As String
            Dim oRs1 As New ADODB.Recordset
            ' Looks up tran1 rows of voucher type 42 whose voucher code is ReportFilters(0).
            ' SqlNumericLiteral turns the filter into an invariant-culture number before it is
            ' joined into the text, and a non-numeric filter throws here.
            Sq1 = "select vchno,vchcode from tran1 " & _
                  " where vchtype=" & 42 & " and vchcode=" & SqlNumericLiteral(ReportFilters.Item(0)) & ""
            oRs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sq1, 1)
            Do While Not oRs1.EOF
                oRs1.MoveNext()
            Loop
        End If
        ' Runs after either branch. It sets the shared flags, hides the progress bar and lets
        ' pending window messages be processed so the change shows at once.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists the item lines of one work order, chosen by the four values in ReportFilters(0) to
    ''' (3). Each line is followed, in red, by the lines that share its refcode. Column layout and
    ''' row filling both follow NumberofParameter.
    ''' </summary>
    Public Sub loadWorkOrderNoWiseStatementDetail(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts parent rows only, and drives the progress bar.
        Dim PgIndex As Long
        ' Same skip rule as the open job card report: a checked refresh box with ReportReload
        ' already True leaves the list untouched.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Work Order No. History."
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            '----------------------Heading-------------------------------
            Call Set_CompanyHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            '-----------------------List header--------------------------
            MastList.Columns.Add("Ref. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 200, HorizontalAlignment.Left)
            ' Adds one Param column per configured parameter, from one to five; any other value
            ' adds none. The row-filling code below uses the same branches. If the two drift
            ' apart, values land under the wrong headings.
            If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                MastList.Columns.Add("Param 1", 150, HorizontalAlignment.Left) '- Param1 
            ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                MastList.Columns.Add("Param 1", 150, HorizontalAlignment.Left) '- Param1 
                MastList.Columns.Add("Param 2", 150, HorizontalAlignment.Left) '- Param2
            ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                MastList.Columns.Add("Param 1", 150, HorizontalAlignment.Left) '- Param1 
                MastList.Columns.Add("Param 2", 150, HorizontalAlignment.Left) '- Param2
                MastList.Columns.Add("Param 3", 150, HorizontalAlignment.Left) '- Param3
            ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                MastList.Columns.Add("Param 1", 150, HorizontalAlignment.Left) '- Param1 
                MastList.Columns.Add("Param 2", 150, HorizontalAlignment.Left) '- Param2
                MastList.Columns.Add("Param 3", 150, HorizontalAlignment.Left) '- Param3
                MastList.Columns.Add("Param 4", 150, HorizontalAlignment.Left) '- Param4
            ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                MastList.Columns.Add("Param 1", 150, HorizontalAlignment.Left) '- Param1 
                MastList.Columns.Add("Param 2", 150, HorizontalAlignment.Left) '- Param2
                MastList.Columns.Add("Param 3", 150, HorizontalAlignment.Left) '- Param3
                MastList.Columns.Add("Param 4", 150, HorizontalAlignment.Left) '- Param4
                MastList.Columns.Add("Param 5", 150, HorizontalAlignment.Left) '- Param5
            End If
            ' Qty. is always the last fixed column. With three parameters it is column 8: columns
            ' 0 to 4 are fixed, 5 to 7 hold parameters, then Qty.
            MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)

            Call add_ExtraColuminList("WorkOrderNoWiseStatementDetail", MastList)

            Dim Pattern(40) As String
            Dim itm As System.Windows.Forms.ListViewItem
            ' Correlated subqueries bring each line's series code from tran1 and its item name
            ' from master1 into the same row. This saves a lookup per row in the loop.
            Dim Sq1 As String = " select refcode,vchcode,(select seriescode from tran1 where vchcode=vchitemref.vchcode) as scode,vchno,vchtype,itemcode,(select Name From master1 where code=vchitemref.itemcode) as Iname"
            Sq1 = Sq1 & ",dated,refno,Para1,para2,para3,para4,para5,MainQty,AltQty,SubQty"
            ' Parent rows must match the voucher code, item serial number, v5 and v6 from the
            ' filters, have t3 blank after left-trimming, and have method 1. They come back in
            ' srno order. All four filters go through SqlNumericLiteral, so each must convert to a
            ' number or the method throws before the query runs, with the columns already built.
            Sq1 = Sq1 & " from vchitemref where vchcode=" & SqlNumericLiteral(ReportFilters.Item(0)) & " and itemsrno=" & SqlNumericLiteral(ReportFilters.Item(1)) & _
                        " and v5=" & SqlNumericLiteral(ReportFilters.Item(2)) & " and v6=" & SqlNumericLiteral(ReportFilters.Item(3)) & " and ltrim(t3)='' and method=1 " & _
                        " order by srno"
            Dim oRsWorkOrder As New ADODB.Recordset
            oRsWorkOrder = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sq1, 1)
            ' Starts at 1 so the first row already moves the bar.
            PgIndex = 1
            Dim Indexer As Integer = 0
            Do While Not oRsWorkOrder.EOF
                ' Checked once per parent row. By the time it is seen, the current parent's child
                ' rows have already been added. Because the method ends by setting reportAbort
                ' True, it must be False on entry or the loop exits before any row.
                If AppGlobals.reportAbort Then Exit Do
                ' Gives the share of parent rows reached as a percentage: with 4 rows the bar
                ' shows 25, 50, 75 and then 100. Child rows don't move it.
                PrgressBar.Value = (PgIndex / oRsWorkOrder.RecordCount) * 100
                PgIndex = PgIndex + 1
                ' Blanks slots 0 to 15 so values from the previous row can't appear in this one.
                ' The widest layout, with five parameters, writes up to index 10.
                Pattern(0) = "" : Pattern(1) = "" : Pattern(2) = "" : Pattern(3) = "" : Pattern(4) = ""
                Pattern(5) = "" : Pattern(6) = "" : Pattern(7) = "" : Pattern(8) = "" : Pattern(9) = ""
                Pattern(10) = "" : Pattern(11) = "" : Pattern(12) = "" : Pattern(13) = "" : Pattern(14) = ""
                Pattern(15) = ""
                Indexer = 0
                ' Indexer walks the slots in column order. Each value must be written in the same
                ' sequence as the columns were added above.
                Pattern(Indexer) = oRsWorkOrder.Fields("refno").Value
                Indexer = Indexer + 1
                ' For companies with the AD date type the date goes through dateAD; any other type
                ' is written as day-month-year with dashes.
                If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                    Pattern(Indexer) = dateAD(oRsWorkOrder.Fields("dated").Value)
                Else
                    Pattern(Indexer) = Format(oRsWorkOrder.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Indexer = Indexer + 1
                Pattern(Indexer) = Trim(oRsWorkOrder.Fields("vchno").Value)
                Indexer = Indexer + 1
                ' Turns the stored voucher type code into its display name through MasterData.
                Pattern(Indexer) = AppGlobals.MasterData.Vchtype2LongName(oRsWorkOrder.Fields("vchtype").Value)
                Indexer = Indexer + 1
                Pattern(Indexer) = oRsWorkOrder.Fields("Iname").Value
                Indexer = Indexer + 1

                ' Parameter codes become names through MasterData, one slot per configured
                ' parameter. This matches the column branches above.
                If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("Para1").Value) : Indexer = Indexer + 1           '- Param1 
                ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("Para1").Value) : Indexer = Indexer + 1           '- Param1 
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para2").Value) : Indexer = Indexer + 1          '- Param2
                ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("Para1").Value) : Indexer = Indexer + 1           '- Param1 
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para2").Value) : Indexer = Indexer + 1          '- Param2
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para3").Value) : Indexer = Indexer + 1          '- Param3
                ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("Para1").Value) : Indexer = Indexer + 1           '- Param1 
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para2").Value) : Indexer = Indexer + 1          '- Param2
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para3").Value) : Indexer = Indexer + 1          '- Param3
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para4").Value) : Indexer = Indexer + 1          '- Param4
                ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("Para1").Value) : Indexer = Indexer + 1          '- Param1 
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para2").Value) : Indexer = Indexer + 1          '- Param2
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para3").Value) : Indexer = Indexer + 1          '- Param3
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para4").Value) : Indexer = Indexer + 1          '- Param4
                    Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWorkOrder.Fields("para5").Value) : Indexer = Indexer + 1          '- Param5
                End If
                ' Only MainQty is shown, passed to DblDisplay with 2. With five parameters it
                ' lands at index 10, the last column.
                Pattern(Indexer) = DblDisplay(oRsWorkOrder.Fields("MainQty").Value, 2) : Indexer = Indexer + 1
                itm = New System.Windows.Forms.ListViewItem(Pattern)
                ' The tag joins the voucher code, voucher type and series code, each followed by a
                ' semicolon. This ties the row back to its voucher without showing those values.
                itm.Tag = oRsWorkOrder.Fields("vchcode").Value & ";" & oRsWorkOrder.Fields("vchtype").Value & ";" & oRsWorkOrder.Fields("scode").Value & ";"
                MastList.Items.Add(itm)

                ' Child rows are every method 2 line with this parent's refcode and a blank t3.
                ' With no ORDER BY, they appear in whatever order the database returns.
                Dim Sq2 As String = " select refcode,vchcode,(select seriescode from tran1 where vchcode=vchitemref.vchcode) as scode,vchno,vchtype,itemcode,(select Name From master1 where code=vchitemref.itemcode) as Iname"
                Sq2 = Sq2 & ",dated,refno,Para1,para2,para3,para4,para5,MainQty,AltQty,SubQty"
                Sq2 = Sq2 & " from vchitemref where refcode=" & SqlNumericLiteral(oRsWorkOrder.Fields("refcode").Value) & _
                            " and ltrim(t3)='' and method=2  "
                Dim oRsWork As New ADODB.Recordset
                oRsWork = AppGlobals.QueryExecutor.RunSqlQueryReturn(Sq2, 1)
                ' Fills Pattern with the same slots and formatting as the parent row. Any column
                ' change has to be made in both blocks.
                Do While Not oRsWork.EOF
                    Pattern(0) = "" : Pattern(1) = "" : Pattern(2) = "" : Pattern(3) = "" : Pattern(4) = ""
                    Pattern(5) = "" : Pattern(6) = "" : Pattern(7) = "" : Pattern(8) = "" : Pattern(9) = ""
                    Pattern(10) = "" : Pattern(11) = "" : Pattern(12) = "" : Pattern(13) = "" : Pattern(14) = ""
                    Pattern(15) = ""
                    Indexer = 0
                    Pattern(Indexer) = oRsWork.Fields("refno").Value
                    Indexer = Indexer + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeAD Then
                        Pattern(Indexer) = dateAD(oRsWork.Fields("dated").Value)
                    Else
                        Pattern(Indexer) = Format(oRsWork.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Indexer = Indexer + 1
                    Pattern(Indexer) = Trim(oRsWork.Fields("vchno").Value)
                    Indexer = Indexer + 1
                    Pattern(Indexer) = AppGlobals.MasterData.Vchtype2LongName(oRsWork.Fields("vchtype").Value)
                    Indexer = Indexer + 1
                    Pattern(Indexer) = oRsWork.Fields("Iname").Value
                    Indexer = Indexer + 1

                    If AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 1 Then
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("Para1").Value) : Indexer = Indexer + 1           '- Param1 
                    ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 2 Then
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("Para1").Value) : Indexer = Indexer + 1           '- Param1 
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para2").Value) : Indexer = Indexer + 1          '- Param2
                    ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 3 Then
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("Para1").Value) : Indexer = Indexer + 1           '- Param1 
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para2").Value) : Indexer = Indexer + 1          '- Param2
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para3").Value) : Indexer = Indexer + 1          '- Param3
                    ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 4 Then
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("Para1").Value) : Indexer = Indexer + 1           '- Param1 
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para2").Value) : Indexer = Indexer + 1          '- Param2
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para3").Value) : Indexer = Indexer + 1          '- Param3
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para4").Value) : Indexer = Indexer + 1          '- Param4
                    ElseIf AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 5 Then
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("Para1").Value) : Indexer = Indexer + 1          '- Param1 
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para2").Value) : Indexer = Indexer + 1          '- Param2
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para3").Value) : Indexer = Indexer + 1          '- Param3
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para4").Value) : Indexer = Indexer + 1          '- Param4
                        Pattern(Indexer) = AppGlobals.MasterData.MasterParameterCode2Name(oRsWork.Fields("para5").Value) : Indexer = Indexer + 1          '- Param5
                    End If
                    Pattern(Indexer) = DblDisplay(oRsWork.Fields("MainQty").Value, 2) : Indexer = Indexer + 1
                    itm = New System.Windows.Forms.ListViewItem(Pattern)
                    ' Red text is the only visual mark that separates a child line from its parent
                    ' work order line.
                    itm.ForeColor = Color.Red
                    itm.Tag = oRsWork.Fields("vchcode").Value & ";" & oRsWork.Fields("vchtype").Value & ";" & oRsWork.Fields("scode").Value & ";"
                    MastList.Items.Add(itm)
                    ' Moves on to the next child. The outer cursor only moves once every child of
                    ' this parent has been added.
                    oRsWork.MoveNext()
                Loop
                oRsWorkOrder.MoveNext()
            Loop
        End If
        ' Always reached, whatever the branch. It leaves reportAbort True, hides the bar and
        ' processes pending messages.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Turns a filter value into number text for joining into SQL. The returned string can only
    ''' hold a number, never other characters from the input.
    ''' </summary>
    Private Function SqlNumericLiteral(ByVal Value As Object) As String
        ' Parses with the current culture. For example, under a culture that writes decimals with
        ' a comma, "12,5" becomes 12.5. Nothing converts to 0, text that is not a number throws a
        ' FormatException, and DBNull throws an InvalidCastException.
        Dim Number As Decimal = Convert.ToDecimal(Value, System.Globalization.CultureInfo.CurrentCulture)
        ' Formats with the invariant culture, so 12.5 is always written "12.5" whatever the
        ' machine settings.
        Return Number.ToString(System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
