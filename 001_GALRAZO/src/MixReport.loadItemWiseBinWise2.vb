' Builds an item-wise, bin-wise stock list in a ListView for one item as of a report date. It
' fills the header labels from ReportFilters and runs one SQL query that totals bin-item
' quantities per bin. It adds a row for each bin whose main quantity is nonzero. Which columns
' appear depends on the Y/N flags at ReportFilters positions 8 to 11, and the cells of each row
' are written in the same order the columns are added after the loop. Running totals go into
' Throw_Total_Footer at the matching column index.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class MixReport


    ''' <summary>
    ''' ReportFilters is read by position: 0 is the report date, 1 is the item mode with 2 and 3 as
    ''' group and item name, and 4 is the bin mode with 5 and 6 as its names. Positions 8 to 11 are
    ''' flags for main qty, alt qty, sub qty and value. ReportReload is ByRef, so setting it to True
    ''' here is seen by the caller.
    ''' </summary>
    Public Sub loadItemWiseBinWise2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim masterfobj As GALRAZO.MasterService = AppGlobals.MasterData
        Dim delvchtype As Long
        Dim DispNar() As String
        Dim masterunit As String
        Dim masteraltunit As String
        Dim mastersubunit As String

        ' When the refresh box is checked and ReportReload was already True from an earlier build,
        ' the list is not rebuilt. Only the closing flag settings run and the progress bar is
        ' hidden.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Item Wise Bin Wise Stock2"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' ClearReportLabels is given the footer array too, so totals from an earlier run are
            ' reset before rows add to them.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)



            ' A mode not matched here leaves the label as cleared above; the same holds for the
            ' bin mode below.
            If ReportFilters(1) = "ALL" Then
                Lbl_Header2.Text = "All Items "
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header2.Text = "Item Group : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ONE" Then
                Lbl_Header2.Text = "Item Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header2.Text = "Selected Items"
            End If
            If ReportFilters(4) = "ALL" Then
                Lbl_Header4.Text = "All Bin"
            ElseIf ReportFilters(4) = "Under MC" Then
                Lbl_Header4.Text = "Under MC : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ONE" Then
                Lbl_Header4.Text = "Bin Name : " & ReportFilters(6)
            End If
            ' The date display depends on the company date type: the shared formatter for
            ' CmpDaTy1, otherwise a fixed dd-MM-yyyy pattern.
            If AppGlobals.Comp_CompanyDateType = CmpDaTy1 Then
                Lbl_Header5.Text = "Report Date As On : " & FormatDispDate(CDate(ReportFilters(0)))
            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy")
            End If

            ' Fifteen slots cover the most cells a row can use: name, three qty/unit pairs, three
            ' prices and value make eleven. Slots 0 to 13 are blanked for each row and slot 14
            ' stays empty.
            ReDim DispNar(14)
            Call Create_Temp_Table("ItemWiseBinWise2", MastList)
            Dim icode As Double
            Dim vta As String

            ' With the job-work transfer quantity setting on, voucher type 39 is not excluded, so
            ' those rows count toward the bin totals.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                vta = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                vta = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If


            Dim sqlStr As String
            ' The grouped query is wrapped in an outer select so it can be sorted by the IName
            ' alias. The three unit names are looked up from the master row of the item named in
            ' ReportFilters(3) through its v1, v4 and v8 fields, so they are the same on every
            ' row.
            sqlStr = "select * from (select mastercode2"
            sqlStr = sqlStr & ",(select name from master1 as m1 where m1.code=masterbinitem.mastercode2) as IName"
            sqlStr = sqlStr & ",(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=" & masterfobj.MasterName2Code(ReportFilters(3), 6) & " and mastertype=6)) as IMunit"
            sqlStr = sqlStr & ",(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=" & masterfobj.MasterName2Code(ReportFilters(3), 6) & " and mastertype=6)) as IAunit"
            sqlStr = sqlStr & ",(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=" & masterfobj.MasterName2Code(ReportFilters(3), 6) & " and mastertype=6)) as ISunit"

            ' Per bin, v1, v2 and v3 are summed as main, alt and sub quantity, and v6 as value.
            sqlStr = sqlStr & ",sum(v1) as IMqty,sum(v2) as IAqty,sum(v3) as ISqty,"
            sqlStr = sqlStr & "sum(v6) as IVqty"


            ' All three bin modes drop vouchers listed in tran1 under the given adjrectype/vchtype
            ' or SeriesCode sets, keep rows dated on or before the report date and limit
            ' mastercode to the chosen item. "Under MC" also limits mastercode1, and "ONE" limits
            ' mastercode2 to a single bin.
            If ReportFilters(4) = "ALL" Then
                sqlStr = sqlStr & " from masterbinitem where " & vta & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))" & " and dated <=" & DateConvFunc(CDate(ReportFilters(0))) & " " & " and mastercode=" & masterfobj.MasterName2Code(ReportFilters(3), 6) & " "
            ElseIf ReportFilters(4) = "Under MC" Then
                sqlStr = sqlStr & " from masterbinitem where " & vta & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) " & " and dated <=" & DateConvFunc(CDate(ReportFilters(0))) & " " & " and mastercode1 = " & masterfobj.MasterName2Code(ReportFilters(5), 11) & " and mastercode=" & masterfobj.MasterName2Code(ReportFilters(3), 6) & " "
            ElseIf ReportFilters(4) = "ONE" Then
                sqlStr = sqlStr & " from masterbinitem where " & vta & " and mastercode2=" & masterfobj.MasterName2Code(ReportFilters(6), 130) & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and  vchtype in (9,2)  or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) " & " and dated <=" & DateConvFunc(CDate(ReportFilters(0))) & " " & " and mastercode=" & masterfobj.MasterName2Code(ReportFilters(3), 6) & " "
            End If


            ' Item mode conditions are joined with AND on top of the single-item condition already
            ' in the WHERE clause.
            If ReportFilters(1) = "ALL" Then
                sqlStr = sqlStr
            ElseIf ReportFilters(1) = "GROUP" Then
                ' The group code list from GetMaster_GroupCode is written directly before -1
                ' inside the IN list.
                sqlStr = sqlStr & " and  mastercode in (select code from master1 where parentgrp in (" & GetMaster_GroupCode(ReportFilters(2)) & "-1))"
            ElseIf ReportFilters(1) = "ONE" Then
                sqlStr = sqlStr & " and mastercode = " & masterfobj.MasterName2Code(ReportFilters(3), 6) & " "
            ElseIf ReportFilters(1) = "SELECTED" Then
                ' AppGlobals.TempSelectedItem is inserted into the SQL text as it stands, as the
                ' contents of the IN list.
                sqlStr = sqlStr & " and mastercode in ( " & AppGlobals.TempSelectedItem & ") "
            End If


            ' Grouping by mastercode2 yields one result row per bin, and IName is that bin's name.
            sqlStr = sqlStr & " group by mastercode2"
            sqlStr = sqlStr & " ) as v order by Iname"

            Dim rsReport As ADODB.Recordset
            rsReport = New ADODB.Recordset
            rsReport = QueryExecutor.RunSqlQueryReturn(sqlStr, 1)
            delvchtype = 1
            ' icode is the running cell index. It moves forward only for shown columns, so each
            ' value lands under the column added in the same order after the loop.
            Do While (Not rsReport.EOF)
                DispNar(0) = ""
                DispNar(1) = ""
                DispNar(2) = ""
                DispNar(3) = ""
                DispNar(4) = ""
                DispNar(5) = ""
                DispNar(6) = ""
                DispNar(7) = ""
                DispNar(8) = ""
                DispNar(9) = ""
                DispNar(10) = ""
                DispNar(11) = ""
                DispNar(12) = ""
                DispNar(13) = ""
                icode = 0
                ' A bin whose main quantity sums to zero is skipped entirely, even if its alt, sub
                ' or value totals are nonzero.
                If rsReport.Fields("IMqty").Value <> 0 Then
                    DispNar(icode) = rsReport.Fields("IName").Value
                    icode = icode + 1
                    If ReportFilters(8) = "Y" Then
                        DispNar(icode) = FormatDecimals(CDbl(rsReport.Fields("IMqty").Value), 2)
                        ' A blank footer slot is seeded with 0 before adding. The total is stored
                        ' back as a two-decimal string and parsed again on the next row, for
                        ' example "10.50" plus 2.25 gives "12.75".
                        If Len(Trim(Throw_Total_Footer(icode))) = 0 Then
                            Throw_Total_Footer(icode) = 0
                        End If
                        Throw_Total_Footer(icode) = FormatDecimals(CDbl(Throw_Total_Footer(icode)) + CDbl(rsReport.Fields("IMqty").Value), 2)
                        icode = icode + 1
                        DispNar(icode) = If(IsDBNull(rsReport.Fields("IMunit").Value), "", rsReport.Fields("IMunit").Value)
                        icode = icode + 1
                    End If

                    If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                        ' Main price is value divided by main quantity. For example, value 500 and
                        ' quantity 20 give 25.00.
                        DispNar(icode) = FormatDecimals(CDbl(rsReport.Fields("IVqty").Value / rsReport.Fields("IMqty").Value), 2)
                        icode = icode + 1
                    End If

                    If ReportFilters(9) = "Y" Then
                        DispNar(icode) = FormatDecimals(CDbl(rsReport.Fields("IAqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(icode))) = 0 Then
                            Throw_Total_Footer(icode) = 0
                        End If
                        Throw_Total_Footer(icode) = FormatDecimals(CDbl(Throw_Total_Footer(icode)) + CDbl(rsReport.Fields("IAqty").Value), 2)
                        icode = icode + 1
                        DispNar(icode) = If(IsDBNull(rsReport.Fields("IAunit").Value), "", rsReport.Fields("IAunit").Value)
                        icode = icode + 1
                    End If

                    If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                        ' Alt price is value divided by the alt quantity, as with the main price
                        ' above.
                        DispNar(icode) = FormatDecimals(CDbl(rsReport.Fields("IVqty").Value / rsReport.Fields("IAqty").Value), 2)
                        icode = icode + 1
                    End If

                    If ReportFilters(10) = "Y" Then
                        DispNar(icode) = FormatDecimals(CDbl(rsReport.Fields("ISqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(icode))) = 0 Then
                            Throw_Total_Footer(icode) = 0
                        End If
                        Throw_Total_Footer(icode) = FormatDecimals(CDbl(Throw_Total_Footer(icode)) + CDbl(rsReport.Fields("ISqty").Value), 2)
                        icode = icode + 1
                        DispNar(icode) = If(IsDBNull(rsReport.Fields("ISunit").Value), "", rsReport.Fields("ISunit").Value)
                        icode = icode + 1
                    End If

                    If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                        DispNar(icode) = FormatDecimals(CDbl(rsReport.Fields("IVqty").Value / rsReport.Fields("ISqty").Value), 2)
                        icode = icode + 1
                    End If

                    ' The value cell always comes last, after any qty, unit and price cells.
                    If ReportFilters(11) = "Y" Then
                        DispNar(icode) = FormatDecimals(CDbl(rsReport.Fields("IVqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(icode))) = 0 Then
                            Throw_Total_Footer(icode) = 0
                        End If
                        Throw_Total_Footer(icode) = FormatDecimals(CDbl(Throw_Total_Footer(icode)) + CDbl(rsReport.Fields("IVqty").Value), 2)
                        icode = icode + 1

                    End If

                    ' The unit names are kept from the row just read and later used as column
                    ' headers. If no row passes the filter they stay unset and those headers are
                    ' empty.
                    masterunit = If(IsDBNull(rsReport.Fields("IMunit").Value), "", rsReport.Fields("IMunit").Value)
                    masteraltunit = If(IsDBNull(rsReport.Fields("IAunit").Value), "", rsReport.Fields("IAunit").Value)
                    mastersubunit = If(IsDBNull(rsReport.Fields("ISunit").Value), "", rsReport.Fields("ISunit").Value)

                    Dim ListVItem As New ListViewItem(DispNar)
                    ListVItem.ForeColor = System.Drawing.Color.Chocolate
                    ' The Tag holds semicolon-separated context for a stock ledger view of this
                    ' bin: a keyword, the PrepareTag result, the date, the bin name, item filters
                    ' 1 to 3, a literal Y and flags 8 to 11. Its meaning is by position, so
                    ' anything that splits it must follow this order.
                    ListVItem.Tag = "StockLedgerItemWiseBin;" & PrepareTag("") & ";" & ReportFilters(0) & ";" & rsReport.Fields("IName").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Y" & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";"
                    MastList.Items.Add(ListVItem)
                End If
                rsReport.MoveNext()
            Loop
            rsReport.Close()
            ' Columns are added after the loop because the unit headers are known only from the
            ' query. Their order and conditions must match the cell-filling order above, or values
            ' would show under the wrong headings.
            MastList.Columns.Add("Bin Name", 200, HorizontalAlignment.Left)
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Qty", 150, HorizontalAlignment.Right)
                MastList.Columns.Add(masterunit, 80, HorizontalAlignment.Right)
            End If
            If ReportFilters(8) = "Y" And ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Main Price", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Alt. Qty", 150, HorizontalAlignment.Right)
                MastList.Columns.Add(masteraltunit, 80, HorizontalAlignment.Right)
            End If
            If ReportFilters(9) = "Y" And ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Alt. Price", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Sub Qty", 150, HorizontalAlignment.Right)
                MastList.Columns.Add(mastersubunit, 80, HorizontalAlignment.Right)
            End If
            If ReportFilters(10) = "Y" And ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Sub Price", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters(11) = "Y" Then
                MastList.Columns.Add("Value", 150, HorizontalAlignment.Right)
            End If
        End If

        ' Both the rebuild and the skipped-refresh paths finish here, setting the global flags and
        ' hiding the progress bar.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
