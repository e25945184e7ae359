' Builds a report for one work order in a ListView. It reads the process names, lays out columns
' from the report filters, runs one grouped query over vchitemref lines joined to their
' counterpart lines, and writes each record as a row with its quantity under its process, plus
' adjusted and pending quantities and optional wastage, machine and stock cells. ReportFilters(10)
' chooses a layout with parameter columns, built once per parameterconfig row, or one without
' them. The row fill finds cells by header text and by counting back from the last column, so
' layout and fill must change together. Every exit passes through CloseReport.
Imports ADODB
Imports GALRAZO.Cls_ReportGraph
Partial Public Class MixReport
    ''' <summary>
    ''' Fills MastList for one work order. ReportFilters is read by index: 0 item scope (ALL, GROUP,
    ''' ONE, SELECTED, CATEGORY), 1 group name, 2 item or category name, 3 series name or empty, 4
    ''' work order number, 5 report date, 6 copied only into row Tags, 7 unit mode (Main, Alternate,
    ''' Sub, All, Both), 8 "Due" or another date mode, 9 goods kind, then 10 parameter layout, 11
    ''' wastage column, 13 work area column and 14 MC columns, these four switched on by "Y".
    ''' </summary>
    Sub loadOneWorkOrderReport(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Holds the stock balance for the current record's item and machine code; it is assigned
        ' only inside the row loops when ReportFilters(14) is "Y", the same case in which the MC
        ' Stock cell reads it.
        Dim gStkBalance As GALRAZO.MasterService.udtStkBalance
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between UKCnvt and a dd-MM-yyyy
        ' format for the date shown in the heading.
        Const UK As String = CompanyDateTypeAD
        Dim M2M As GALRAZO.MasterService = AppGlobals.MasterData
        Dim gCompInfo As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Counts records from 1 upward so that the progress bar reaches 100 on the last record.
        Dim tmn As Long
        ' When the refresh box is ticked and ReportReload is already True from an earlier build,
        ' nothing is built: reportAbort and tmpentercnt are raised, the progress bar is hidden and
        ' pending window messages run. The row loops below stop at their next record once
        ' reportAbort is True. Execution then falls through to CloseReport, which applies the same
        ' settings again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here tells the caller a build has started; the
            ' next call with the refresh box ticked takes the branch above instead of building
            ' again.
            ReportReload = True
            Dim rs As ADODB.Recordset
            Dim sSql As String
            Dim Calprocess() As String
            Dim MasterHead() As String
            Dim LastRow As Integer
            LableHading.Text = "Work Order Report"
            ' Items and columns are both removed before any column is added, because the row fill
            ' locates cells by header text and by counting back from the last column; leftover
            ' columns would shift those positions.
            MastList.Items.Clear()
            'Generate header Columns
            MastList.Columns.Clear()
            MastList.Refresh()
            Dim txt1 As Integer
            ' ClearReportLabels also receives the Throw_Total_Footer array; the per-column totals
            ' accumulated below treat any entry left blank as 0.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' ReportFilters(10) = "Y" selects the layout with parameter columns P1 to P5 fed by
            ' parameterconfig; any other value takes the Else branch, which builds the same report
            ' without them. The two branches carry their own copies of the query and row-fill
            ' code, so a change in one is not seen by the other.
            If ReportFilters(10) = "Y" Then
                ' Reads every master1 row of mastertype 206, ordered by name then code; each name
                ' becomes one right-aligned quantity column, and rows later place their quantity
                ' by matching MasterCode2Name of their process code against these headers, so the
                ' names must match exactly.
                sSql = " select code,name as process from master1 where mastertype = 206 order by name,code"
                rs = New ADODB.Recordset
                rs = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                Dim i As Integer
                Dim cnt As Integer = 0
                Dim clno As Integer = 0
                Dim pr As Integer = rs.RecordCount
                ' ReDim Calprocess(pr) makes pr + 1 slots, indexes 0 to pr, and the loop fills
                ' only 0 to pr - 1, leaving the last slot Nothing. That is why the column loop
                ' stops at Calprocess.Length - 2: with 3 process rows, Length is 4 and columns are
                ' added for indexes 0, 1 and 2.
                ReDim Calprocess(pr)
                ReDim MasterHead(rs.RecordCount)
                Dim j As Integer = 0
                If rs.RecordCount > 0 Then
                    ' The loop runs RecordCount times and moves with MoveNext, so it relies on
                    ' RecordCount giving the real row count of this recordset.
                    For i = 0 To rs.RecordCount - 1
                        Calprocess(cnt) = rs.Fields("process").Value
                        cnt = cnt + 1
                        rs.MoveNext()
                    Next
                End If
                rs.Close()
                ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                Dim rs_Para As ADODB.Recordset
                Dim sSql_Para As String
                ' Reads the parameter names for item group code -1; the row's p1 to p5 fields
                ' become the text inside the P1( ) to P5( ) headers, while the number of parameter
                ' columns comes from gCompInfo.udtInvParameterDet.NumberofParameter, not from the
                ' numberofparameter field read here.
                sSql_Para = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode=-1"
                rs_Para = New ADODB.Recordset
                rs_Para = QueryExecutor.RunSqlQueryReturn(sSql_Para, 1)
                ' The whole pass below, column layout, query and row fill, runs once for each
                ' parameterconfig row returned; with no row, this branch adds no columns or rows
                ' and only the closing steps run.
                Do While Not rs_Para.EOF
                    ' Work Order and Item Detail are always columns 0 and 1; the row fill writes
                    ' MasterCols(0) and MasterCols(1) directly and starts its unit scan at index
                    ' 2.
                    MastList.Columns.Add("Work Order", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Item Detail", 100, HorizontalAlignment.Left)
                    ' Rows fill each unit column with that unit of the item, by its header. With
                    ' "Both", if both AltUnit and SubUnit are on, "Main Unit" is added twice.
                    If ReportFilters(7) = "All" Then
                        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)

                    ElseIf ReportFilters(7) = "Both" Then
                        If gCompInfo.AltUnit = True Then
                            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                        End If
                        If gCompInfo.SubUnit = True Then
                            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                        End If
                    Else
                        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                    End If
                    ' Adds exactly NumberofParameter parameter columns, from 1 up to 5, in order;
                    ' any other count adds none. Example: with a count of 2 and p1 and p2 holding
                    ' Size and Shade, the headers are P1(Size) and P2(Shade). The row fill uses
                    ' the same count, which keeps its cells under these headers.
                    If gCompInfo.udtInvParameterDet.NumberofParameter = 1 Then
                        MastList.Columns.Add("P1(" & rs_Para.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf gCompInfo.udtInvParameterDet.NumberofParameter = 2 Then
                        MastList.Columns.Add("P1(" & rs_Para.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rs_Para.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf gCompInfo.udtInvParameterDet.NumberofParameter = 3 Then
                        MastList.Columns.Add("P1(" & rs_Para.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rs_Para.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rs_Para.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf gCompInfo.udtInvParameterDet.NumberofParameter = 4 Then
                        MastList.Columns.Add("P1(" & rs_Para.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rs_Para.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rs_Para.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & rs_Para.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf gCompInfo.udtInvParameterDet.NumberofParameter = 5 Then
                        MastList.Columns.Add("P1(" & rs_Para.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rs_Para.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rs_Para.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & rs_Para.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & rs_Para.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    End If
                    ' The Workarea column follows the parameter columns when ReportFilters(13) is
                    ' "Y"; the query then also selects v5, the field that fills it.
                    If ReportFilters(13) = "Y" Then
                        MastList.Columns.Add("Workarea", 150, HorizontalAlignment.Left)
                    End If
                    ' Process columns sit between the fixed left columns and Adj. Qty, in
                    ' Calprocess order, which is master1 name order.
                    For txt1 = 0 To Calprocess.Length - 2 'total process column
                        MastList.Columns.Add(Calprocess(txt1), 100, HorizontalAlignment.Right)
                    Next
                    ' Adj. Qty, the optional Wastage(%), Pending. Qty, the optional MC and MC
                    ' Stock, and Type close the column list in this fixed order; pend_Col in the
                    ' row fill finds Adj. Qty by counting these trailing columns back from the
                    ' end, so adding, removing or reordering any of them means changing those
                    ' counts.
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Wastage(%)", 100, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Pending. Qty", 100, HorizontalAlignment.Right)
                    If ReportFilters(14) = "Y" Then
                        MastList.Columns.Add("MC", 150, HorizontalAlignment.Left)
                        MastList.Columns.Add("MC Stock", 150, HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
                    ' Called only after every column has been added, passing the key
                    ' "OneWorkOrderReport" together with the list.
                    FillMastList_Column("OneWorkOrderReport", MastList)
                    MastList.View = View.Details
                    MastList.GridLines = True
                    MastList.FullRowSelect = True
                    ' This layout writes the date and work order number into Lbl_Header5 under
                    ' "Date From", while the layout without parameters uses Lbl_Header2 and
                    ' "Date". ReportFilters(5) must convert with CDate; a company date type equal
                    ' to the UK constant formats it through UKCnvt, any other through dd-MM-yyyy.
                    If AppGlobals.Comp_CompanyDateType = UK Then
                        Lbl_Header5.Text = "Date From : " & UKCnvt(CDate(ReportFilters(5))) & " , Work Order No. : " & ReportFilters(4)
                    Else
                        Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " , Work Order No. : " & ReportFilters(4)
                    End If
                    ' Describes the item scope from ReportFilters(0); ONE and CATEGORY read the
                    ' name from ReportFilters(2) and GROUP from ReportFilters(1), the same indexes
                    ' the query filter uses. An unmatched scope leaves the label as
                    ' ClearReportLabels left it.
                    If ReportFilters(0) = "ALL" Then
                        Lbl_Header4.Text = "All Items "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        Lbl_Header4.Text = "Item Group : " & ReportFilters(1)
                    ElseIf ReportFilters(0) = "ONE" Then
                        Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        Lbl_Header4.Text = "Selected Items"
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
                    End If
                    ' Example: a unit mode of "Alternate" gives the heading "Alternate Unit ".
                    Lbl_Header3.Text = ReportFilters(7) & " Unit "
                    Dim Exc1 As String
                    If gCompInfo.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                        Exc1 = "vchtype not in(12,13,26,27,30,31,32,36)"
                    Else
                        Exc1 = "vchtype not in(12,13,26,27,30,31,32,39,36)"
                    End If
                    Dim totalmaster1 As Integer
                    Dim MasterCols() As String
                    Dim sql_string As String
                    Dim sql_group As String
                    ' MasterCols holds one row's cell texts by column index. Calprocess.Length +
                    ' 30 gives process count + 31 slots, enough for the left columns, up to five
                    ' parameters, the work area, the process columns and the trailing columns. The
                    ' same array is reused for every record, and each New ListViewItem(MasterCols)
                    ' builds its subitems from the array's strings when it is constructed.
                    ReDim MasterCols(Calprocess.Length + 30)
                    totalmaster1 = 0
                    Dim T6Sql222, sql8111 As String
                    Dim T5Sql222, sql8222 As String
                    Dim pqtySql_222 As String

                    ' qty1 is the quantity of the V1 line and recqty1 is the quantity of the V2
                    ' line paired with it. All and Both count in the main unit and name all three
                    ' units. The unit name comes from the item's v1, v4 or v8 code. pqty
                    ' is qty plus aqty. If no V2 row matched, aqty is Null, the length test fails
                    ' and pqty falls back to qty. Example: qty 100 and aqty -30 give pqty 70.
                    If ReportFilters(7) = "Main" Then
                        T5Sql222 = ",V1.MainQty as qty1,V2.MainQty as recqty1"
                        pqtySql_222 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(aqty)<>0,(qty+aqty),qty) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    ElseIf ReportFilters(7) = "Alternate" Then
                        T5Sql222 = ",V1.AltQty as qty1,V2.AltQty as recqty1"
                        pqtySql_222 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(aqty)<>0,(qty+aqty),qty) as pqty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    ElseIf ReportFilters(7) = "Sub" Then
                        T5Sql222 = ",V1.SubQty as qty1,V2.SubQty as recqty1"
                        pqtySql_222 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(aqty)<>0,(qty+aqty),qty) as pqty,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                    ElseIf ReportFilters(7) = "All" Or ReportFilters(7) = "Both" Then
                        ' Here pqty repeats the Sum expressions instead of naming qty and aqty,
                        ' and aunit and sunit are the fields the row fill reads under the Alt.
                        ' Unit and Sub Unit headers.
                        T5Sql222 = ",V1.MainQty as qty1,V2.MainQty as recqty1"
                        pqtySql_222 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                    End If
                    Dim sql_222, sql22111 As String
                    Dim swhere_222, where_222 As String
                    ' sql_222 names the extra columns of the outer select and GROUP BY, and
                    ' where_222 the same columns taken from V1 in the inner select; both must list
                    ' the same columns in the same order and end with a comma, since vchcode or
                    ' V1.vchcode is appended straight after. para1 to para5 are carried in every
                    ' case, mccode only with the MC columns and v5 only with the work area, the
                    ' same conditions under which the row fill reads them.
                    If ReportFilters(14) = "Y" Then
                        If ReportFilters(13) = "Y" Then
                            swhere_222 = ""
                            sql_222 = "para1,para2,para3,para4,para5,mccode,v5,"
                            where_222 = "V1.para1,V1.para2,V1.para3,V1.para4,V1.para5,V1.mccode,V1.v5,"
                        Else
                            swhere_222 = ""
                            sql_222 = "para1,para2,para3,para4,para5,mccode,"
                            where_222 = "V1.para1,V1.para2,V1.para3,V1.para4,V1.para5,V1.mccode,"
                        End If
                    Else
                        If ReportFilters(13) = "Y" Then
                            swhere_222 = ""
                            sql_222 = "para1,para2,para3,para4,para5,v5,"
                            where_222 = "V1.para1,V1.para2,V1.para3,V1.para4,V1.para5,V1.v5,"
                        Else
                            swhere_222 = ""
                            sql_222 = "para1,para2,para3,para4,para5,"
                            where_222 = "V1.para1,V1.para2,V1.para3,V1.para4,V1.para5,"
                        End If
                    End If
                    ' ReportFilters(9) picks the goods kind and ReportFilters(8) the date field.
                    ' Output Goods, Input Goods, Issued and Received require v6 = 1, 2, 3 and 4
                    ' respectively, and "Due" compares duedate with the report date while any
                    ' other mode compares dated. sql8222 collects the V1 conditions and T6Sql222
                    ' the V2 conditions that the query uses.
                    If ReportFilters(9) = "Output Goods" Then
                        If ReportFilters(8) = "Due" Then
                            sql8111 = " and v.t3<>'1' "
                            sql8111 = sql8111 & "  and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            sql8111 = sql8111 & "   and v.v6=1 and v.refcode=vchitemref.refcode "

                            sql22111 = " and t3<>'1' "
                            sql22111 = sql22111 & "  and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql22111 = sql22111 & "  and v6=1 "

                            ' The V1 alternative accepts only Method 1 lines with rectype 41 whose
                            ' t3 is not '1'.
                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            sql8222 = sql8222 & "  and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            ' The work order number is trimmed, left-padded with spaces to 20
                            ' characters and has each quote doubled before it is quoted, so it
                            ' equals only vchno values stored in that padded form. Example:
                            ' "WO-15" becomes 15 spaces followed by WO-15.
                            sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 1 "

                            ' T6Sql222 starts as Nothing on the first pass, and & treats Nothing
                            ' as an empty string, so this append opens the V2 condition text.
                            T6Sql222 = T6Sql222 & "  V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            ' The V2 alternative accepts Method 2 lines with rectype 41 and t3 not
                            ' '1', here with v6 = 1.
                            T6Sql222 = T6Sql222 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 1 "
                        Else
                            sql8111 = " and v.t3<>'1' "
                            sql8111 = sql8111 & "  and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8111 = sql8111 & "  and v.v6=1 and v.refcode=vchitemref.refcode "

                            sql22111 = " and t3<>'1'"
                            sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql22111 = sql22111 & "    and v6=1 "

                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8222 = sql8222 & "   and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 1 "

                            T6Sql222 = T6Sql222 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            T6Sql222 = T6Sql222 & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 1 "
                        End If
                    ElseIf ReportFilters(9) = "Input Goods" Then
                        If ReportFilters(8) = "Due" Then
                            sql8111 = " and v.t3<>'1' "
                            sql8111 = sql8111 & "  and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8111 = sql8111 & "   and v.v6=2 and v.refcode=vchitemref.refcode "

                            sql22111 = " and t3<>'1' "
                            sql22111 = sql22111 & "  and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql22111 = sql22111 & "  and v6=2 "

                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            sql8222 = sql8222 & "  and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 2 "

                            T6Sql222 = T6Sql222 & "   V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            T6Sql222 = T6Sql222 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 2 "

                        Else
                            sql8111 = " and v.t3<>'1'"
                            sql8111 = sql8111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8111 = sql8111 & "  and v.v6=2 and v.refcode=vchitemref.refcode "
                            sql22111 = " and t3<>'1' "
                            sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql22111 = sql22111 & "    and v6=2 "

                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                            sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 2 "

                            T6Sql222 = T6Sql222 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            T6Sql222 = T6Sql222 & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 2 "

                        End If
                    ElseIf ReportFilters(9) = "Issued" Then
                        If ReportFilters(8) = "Due" Then
                            sql8111 = " and v.t3<>'1' "
                            sql8111 = sql8111 & "   and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8111 = sql8111 & "   and v.v6=3 and v.refcode=vchitemref.refcode "

                            sql22111 = " and t3<>'1' "
                            sql22111 = sql22111 & "   and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql22111 = sql22111 & "   and v6=3 "

                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                            sql8222 = sql8222 & "   and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 3 "

                            T6Sql222 = T6Sql222 & "   V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            T6Sql222 = T6Sql222 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 3 "
                        Else
                            sql8111 = " and v.t3<>'1' "
                            sql8111 = sql8111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            sql8111 = sql8111 & "    and v.v6=3 and v.refcode=vchitemref.refcode "
                            sql22111 = " and t3<>'1'"
                            sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            sql22111 = sql22111 & "    and v6=3 "

                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                            sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8222 = sql8222 & "   and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 3 "

                            T6Sql222 = T6Sql222 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            T6Sql222 = T6Sql222 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 3 "

                        End If
                    ElseIf ReportFilters(9) = "Received" Then
                        If ReportFilters(8) = "Due" Then
                            sql8111 = " and v.t3<>'1' "
                            sql8111 = sql8111 & "   and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8111 = sql8111 & "     and v.v6=4 and v.refcode=vchitemref.refcode "

                            sql22111 = " and t3<>'1'"
                            sql22111 = sql22111 & "   and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql22111 = sql22111 & "   and v6=4 "

                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            sql8222 = sql8222 & "   and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8222 = sql8222 & "    and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 4 "

                            T6Sql222 = T6Sql222 & "   V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            T6Sql222 = T6Sql222 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 4 "
                        Else
                            sql8111 = " and v.t3<>'1' "
                            sql8111 = sql8111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            sql8111 = sql8111 & "    and v.v6=4 and v.refcode=vchitemref.refcode "

                            sql22111 = " and t3<>'1' "
                            sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            sql22111 = sql22111 & "    and v6=4 "


                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8222 = sql8222 & "    and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 4 "

                            T6Sql222 = T6Sql222 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            T6Sql222 = T6Sql222 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 4 "
                        End If
                    Else
                        ' With no goods kind chosen, neither alternative tests v6, so lines of
                        ' every v6 value are included and the Type column labels each one by its
                        ' own v6.
                        If ReportFilters(8) = "Due" Then
                            sql8111 = " and v.t3<>'1' "
                            sql8111 = sql8111 & "   and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8111 = sql8111 & "    and v.refcode=vchitemref.refcode "

                            sql22111 = " and t3<>'1' "
                            sql22111 = sql22111 & "   and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & "  "
                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                            sql8222 = sql8222 & "    and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            sql8222 = sql8222 & "   and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' "

                            T6Sql222 = T6Sql222 & "   V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            T6Sql222 = T6Sql222 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                        Else
                            sql8111 = " and v.t3<>'1'"
                            sql8111 = sql8111 & "    and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            sql8111 = sql8111 & "     and v.refcode=vchitemref.refcode "

                            sql22111 = " and t3<>'1'"
                            sql22111 = sql22111 & "    and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & "  "
                            sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                            sql8222 = sql8222 & "    and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                            sql8222 = sql8222 & "    and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' "

                            T6Sql222 = T6Sql222 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                            T6Sql222 = T6Sql222 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "

                        End If
                    End If
                    Dim lv As ListViewItem
                    lv = New ListViewItem
                    ' The outer query reads the derived table v and returns per group the date,
                    ' voucher number, process code (v4), v6, v1 as wqty for the wastage cell, item
                    ' code and name, the quantity and unit fields from pqtySql_222, vchcode, the
                    ' extra columns, the series code and vchtype. The names given here (process,
                    ' qty, aqty, pqty, wqty, iname, unit, aunit, sunit) are the ones the row fill
                    ' looks up in Fields, so renaming one means renaming its lookup too.
                    sql_string = " select dated,vchno,v4 as process,v6,v1 as wqty,itemcode,(select name from master1 as m where m.code=v.itemcode) as iname" & pqtySql_222 & ",vchcode," & sql_222 & "(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype "
                    sql_string = sql_string & " from("
                    ' The inner select takes every column from V1 and only the recqty1 quantity
                    ' from V2, chosen by T5Sql222; V2 otherwise serves only as a filter.
                    sql_string = sql_string & " select   V1.dated, V1.vchno,V1.v1, V1.v4, V1.v5,V1.v6,V1.itemcode," & where_222 & "V1.vchcode,V1.vchtype" & T5Sql222 & ""
                    sql_string = sql_string & " from vchitemref as V1"
                    sql_string = sql_string & "   left   Join  "
                    ' Each V1 line is paired with the vchitemref lines sharing its RefCode and T3
                    ' but having another Method. Because the join is LEFT, a V1 line without such
                    ' a partner is still returned with recqty1 Null, which leaves aqty Null for
                    ' its group.
                    sql_string = sql_string & " vchitemref as V2  On V1.RefCode=v2.refcode  and V2.T3=V1.T3  and V2.Method<>V1.Method "
                    sql_string = sql_string & " where "
                    ' The WHERE is two bracketed alternatives joined by OR. The first accepts a
                    ' pair when the V2 line meets the date, v6 and Method 2 conditions and the
                    ' item filter on V2.itemcode; as V2.Method must be 2 and the join needs a
                    ' different method, V1 is then never a Method 2 line. This alternative does
                    ' not test the voucher number; the outer WHERE does.
                    sql_string = sql_string & " (" & T6Sql222 & ""
                    ' ReportFilters(0) narrows items: ONE resolves the item name in
                    ' ReportFilters(2) and GROUP the group name in ReportFilters(1) through
                    ' MasterName2Code, CATEGORY takes the items listed in mastercategory under the
                    ' code of the name in ReportFilters(2), SELECTED uses
                    ' AppGlobals.TempSelectedItem, and ALL adds nothing. Resolved codes go into IN
                    ' ( ) exactly as returned.
                    If ReportFilters(0) = "ONE" Then
                        sql_string = sql_string & " and V2.itemcode in (" & M2M.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                    ElseIf ReportFilters(0) = "ALL" Then
                        sql_string = sql_string & " "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        sql_string = sql_string & " and V2.itemcode in (" & M2M.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        ' TempSelectedItem is placed inside IN ( ) unchanged, so it has to hold a
                        ' list of item codes that is valid SQL there, filled before this call.
                        sql_string = sql_string & " and V2.itemcode in (" & AppGlobals.TempSelectedItem & ")"
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        sql_string = sql_string & " and V2.itemcode in (select mastercode from mastercategory where catecode=" & M2M.MasterName2Code(ReportFilters(2), 121, 0) & " )"
                    End If
                    sql_string = sql_string & ")"
                    sql_string = sql_string & "  or "
                    ' The second alternative accepts a pair when the V1 line itself is a Method 1
                    ' line of the requested work order on the report date, with the v6 test of the
                    ' chosen goods kind, the same item filter on V1.itemcode and, when given, the
                    ' series filter; the V2 side may then be absent.
                    sql_string = sql_string & " (" & sql8222 & ""
                    If ReportFilters(0) = "ONE" Then
                        sql_string = sql_string & " and V1.itemcode in (" & M2M.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                    ElseIf ReportFilters(0) = "ALL" Then
                        sql_string = sql_string & " "
                    ElseIf ReportFilters(0) = "GROUP" Then
                        sql_string = sql_string & " and V1.itemcode in (" & M2M.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                    ElseIf ReportFilters(0) = "SELECTED" Then
                        sql_string = sql_string & " and V1.itemcode in (" & AppGlobals.TempSelectedItem & ")"
                    ElseIf ReportFilters(0) = "CATEGORY" Then
                        sql_string = sql_string & " and V1.itemcode in (select mastercode from mastercategory where catecode=" & M2M.MasterName2Code(ReportFilters(2), 121, 0) & " )"
                    End If
                    ' An empty ReportFilters(3) means any series. Otherwise V1 must belong to a
                    ' tran1 voucher whose series code is the code of the master1 row with that
                    ' name, mastertype 21 and v1 = 30, with quotes in the name doubled; the =
                    ' compares against a single subquery value, so the name is expected to match
                    ' one such row.
                    If ReportFilters(3) = "" Then
                        sql_string = sql_string & ""
                    Else
                        sql_string = sql_string & " and V1.vchcode in(select vchcode from tran1 as t where t.seriescode = (select code from master1 as m where m.name='" & Replace(ReportFilters(3), "'", "''") & "' and m.mastertype=21 and m.v1=" & 30 & "))"
                    End If
                    sql_string = sql_string & ")"
                    ' The outer WHERE keeps only rows whose V1 voucher number equals the padded
                    ' work order number, which also confines the first OR alternative to this work
                    ' order. Grouping by date, voucher, process, v6, v1, item, the extra columns,
                    ' vchcode and vchtype makes each distinct combination one record, with qty and
                    ' aqty summed over its lines.
                    sql_string = sql_string & " ) as v where v.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' Group BY dated,vchno,v4,v6,v1,itemcode," & sql_222 & "vchcode,vchtype   "
                    Dim TColumn As Integer = 0
                    ' Lastvchno starts at -1 so the first record shows its work order number.
                    Dim Lastvchno As Long = -1
                    ' Lastitem starts at the sentinel 999999999999999999, which the checks below
                    ' read as no record seen yet; it fits in a Long, whose maximum is about 9.2 ×
                    ' 10^18.
                    Dim Lastitem As Long = 999999999999999999
                    Dim rs23111 As New ADODB.Recordset
                    rs23111 = QueryExecutor.RunSqlQueryReturn(sql_string, 1)
                    tmn = 1
                    Dim TotAQty, TotPQty As Double
                    Dim itemqty1, itemqty2 As Double
                    Dim aqty1, aqty2, pqty1, pqty2 As Double
                    TotAQty = 0
                    TotPQty = 0
                    itemqty1 = 0
                    itemqty2 = 0
                    aqty1 = 0
                    aqty2 = 0
                    ' With no matching record the loop is skipped, the list keeps only its headers
                    ' and the recordset is closed below.
                    If rs23111.RecordCount > 0 Then
                        Dim iCnt As Integer
                        While Not rs23111.EOF
                            ' AppGlobals.reportAbort is checked before each record; when True,
                            ' this pass closes both open recordsets and jumps to CloseReport,
                            ' leaving the rows already added in the list. The refresh branch at
                            ' the top and CloseReport both set the flag True, so rows are listed
                            ' only when it is False as the loop starts.
                            If AppGlobals.reportAbort = True Then
                                rs23111.Close()
                                rs_Para.Close()
                                GoTo CloseReport
                            End If
                            ' Progress is the share of records handled so far, as tmn starts at 1
                            ' and rises after each use. Example: with 4 records the bar shows 25,
                            ' 50, 75 and 100; the Double is rounded when assigned to the Integer
                            ' Value, so 1 of 3 gives 33.
                            PrgressBar.Value = (tmn / rs23111.RecordCount) * 100
                            tmn = tmn + 1
                            ' gStkBalance is refreshed for every record while the MC columns are
                            ' shown.
                            If ReportFilters(14) = "Y" Then
                                gStkBalance = M2M.GetStk_Balance(rs23111.Fields("itemcode").Value, rs23111.Fields("mccode").Value, ReportFilters(8), 0, 0, 0, False, 0)
                            End If
                            ' Tracks the previous record's item. For a repeat of the same item
                            ' code Lastitem becomes -850, so the next test still treats the record
                            ' as new; for a different item after the first record, the per-item
                            ' totals and the first Calprocess.Length + 1 cells are cleared and a
                            ' fresh list item is made. On the first record neither branch runs.
                            If Lastitem <> 999999999999999999 And Lastitem = rs23111.Fields("itemcode").Value Then
                                Lastitem = -850
                            ElseIf Lastitem <> 999999999999999999 Then
                                TotPQty = 0
                                TotAQty = 0
                                itemqty1 = 0
                                itemqty2 = 0
                                aqty1 = 0
                                aqty2 = 0
                                For iCnt = 0 To Calprocess.Length Step 1
                                    MasterCols(iCnt) = ""
                                Next iCnt
                                lv = New ListViewItem(MasterCols)
                            End If
                            ' As the block above turns a repeated item into -850 and leaves a
                            ' changed item unequal, this test passes for every record whose item
                            ' code is not -850, so each record's cells are rewritten below;
                            ' Lastitem then takes the current item code.
                            If Lastitem = 999999999999999999 Or Lastitem <> rs23111.Fields("itemcode").Value Then
                                Lastitem = rs23111.Fields("itemcode").Value
                                ' The Work Order cell is filled only when the record's vchcode
                                ' differs from the previous record's, so consecutive records of
                                ' one voucher show the number once. Example: vchcodes 5, 5, 8 show
                                ' it on the first and third rows. Trim removes the padding added
                                ' for the query.
                                If Lastvchno <> rs23111.Fields("vchcode").Value Then
                                    If IsDBNull(rs23111.Fields("vchcode").Value) = False Then
                                        MasterCols(0) = Trim(rs23111.Fields("vchno").Value)
                                    Else
                                        MasterCols(0) = ""
                                    End If
                                Else
                                    MasterCols(0) = ""
                                End If
                                Lastvchno = rs23111.Fields("vchcode").Value
                                MasterCols(1) = rs23111.Fields("Iname").Value
                                TColumn = 2
                                ' From column 2, each consecutive column headed Unit, Main Unit,
                                ' Alt. Unit or Sub Unit is filled: Alt. Unit reads aunit, Sub Unit
                                ' reads sunit and the other two read unit, and & "" turns a Null
                                ' name into an empty string. The scan stops at the first other
                                ' header, leaving TColumn on the column after the unit columns.
                                Do While Array.IndexOf({"Unit", "Main Unit", "Alt. Unit", "Sub Unit"}, MastList.Columns(TColumn).Text) >= 0
                                    MasterCols(TColumn) = rs23111.Fields(If(MastList.Columns(TColumn).Text = "Alt. Unit", "aunit", If(MastList.Columns(TColumn).Text = "Sub Unit", "sunit", "unit"))).Value & ""
                                    TColumn = TColumn + 1
                                Loop
                                ' Writes the names of the first NumberofParameter parameter codes,
                                ' converted by MasterParameterCode2Name, using the same count as
                                ' the header loop so TColumn ends on the column after the last
                                ' parameter.
                                If gCompInfo.udtInvParameterDet.NumberofParameter = 1 Then
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para1").Value)
                                    TColumn = TColumn + 1
                                ElseIf gCompInfo.udtInvParameterDet.NumberofParameter = 2 Then
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para1").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para2").Value)
                                    TColumn = TColumn + 1
                                ElseIf gCompInfo.udtInvParameterDet.NumberofParameter = 3 Then
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para1").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para2").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para3").Value)
                                    TColumn = TColumn + 1
                                ElseIf gCompInfo.udtInvParameterDet.NumberofParameter = 4 Then
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para1").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para2").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para3").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para4").Value)
                                    TColumn = TColumn + 1
                                ElseIf gCompInfo.udtInvParameterDet.NumberofParameter = 5 Then
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para1").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para2").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para3").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para4").Value)
                                    TColumn = TColumn + 1
                                    MasterCols(TColumn) = M2M.MasterParameterCode2Name(rs23111.Fields("para5").Value)
                                    TColumn = TColumn + 1
                                End If
                                ' v5 = 1 shows In-house, 2 shows Out-House and any other value
                                ' shows Open Area.
                                If ReportFilters(13) = "Y" Then
                                    If rs23111.Fields("v5").Value = 1 Then
                                        MasterCols(TColumn) = "In-house"
                                        TColumn = TColumn + 1
                                    ElseIf rs23111.Fields("v5").Value = 2 Then
                                        MasterCols(TColumn) = "Out-House"
                                        TColumn = TColumn + 1
                                    Else
                                        MasterCols(TColumn) = "Open Area"
                                        TColumn = TColumn + 1
                                    End If
                                End If
                                ' Every column from TEnd to the last is visited: the one whose
                                ' header equals the name of the record's process code gets the
                                ' quantity and every other is set empty. The trailing columns are
                                ' blanked here too and refilled from pend_Col below; a process
                                ' name matching no header leaves the record with no quantity cell.
                                Dim TEnd As Integer = TColumn
                                For LastRow = TEnd To MastList.Columns.Count - 1
                                    If MastList.Columns(LastRow).Text = M2M.MasterCode2Name(rs23111.Fields("process").Value) Then
                                        ' The cell shows the absolute quantity, as a plain number
                                        ' for Output Goods (v6 = 1) and in parentheses for every
                                        ' other v6. Example: qty -12.5 on an input line shows
                                        ' FormatNum of 12.5 inside parentheses.
                                        If rs23111.Fields("v6").Value = 1 Then
                                            If rs23111.Fields("qty").Value > 0 Then
                                                MasterCols(LastRow) = FormatNum((rs23111.Fields("qty").Value), 2)
                                                ' Throw_Total_Footer keeps one running total per
                                                ' column index as a formatted string, so the
                                                ' caller's array needs an entry at every process
                                                ' column index. A blank entry is first set to 0,
                                                ' then the absolute quantity is added and the sum
                                                ' formatted again. Example: a blank total followed
                                                ' by quantities 12.5 and -7.5 gives 12.5 and then
                                                ' 20.
                                                If Trim(Throw_Total_Footer(LastRow)) = "" Then
                                                    Throw_Total_Footer(LastRow) = 0
                                                End If
                                                Throw_Total_Footer(LastRow) = FormatNum(CDbl(Throw_Total_Footer(LastRow)) + CDbl(rs23111.Fields("qty").Value), 2)
                                            Else
                                                MasterCols(LastRow) = FormatNum((rs23111.Fields("qty").Value * (-1)), 2)
                                                If Trim(Throw_Total_Footer(LastRow)) = "" Then
                                                    Throw_Total_Footer(LastRow) = 0
                                                End If
                                                Throw_Total_Footer(LastRow) = FormatNum(CDbl(Throw_Total_Footer(LastRow)) + CDbl(rs23111.Fields("qty").Value * (-1)), 2)
                                            End If
                                        Else
                                            If rs23111.Fields("qty").Value > 0 Then
                                                MasterCols(LastRow) = "(" & FormatNum((rs23111.Fields("qty").Value), 2) & ")"
                                                If Trim(Throw_Total_Footer(LastRow)) = "" Then
                                                    Throw_Total_Footer(LastRow) = 0
                                                End If
                                                Throw_Total_Footer(LastRow) = FormatNum(CDbl(Throw_Total_Footer(LastRow)) + CDbl(rs23111.Fields("qty").Value), 2)
                                            Else
                                                MasterCols(LastRow) = "(" & FormatNum((rs23111.Fields("qty").Value * (-1)), 2) & ")"
                                                If Trim(Throw_Total_Footer(LastRow)) = "" Then
                                                    Throw_Total_Footer(LastRow) = 0
                                                End If
                                                Throw_Total_Footer(LastRow) = FormatNum(CDbl(Throw_Total_Footer(LastRow)) + CDbl(rs23111.Fields("qty").Value * (-1)), 2)
                                            End If
                                        End If
                                    Else
                                        MasterCols(LastRow) = ""
                                    End If
                                Next
                                ' pend_Col is the index of Adj. Qty, found by counting the
                                ' trailing columns back from the last. Example: 12 columns with
                                ' neither wastage nor MC gives 12 - 3 = 9, so Adj. Qty is 9,
                                ' Pending. Qty 10 and Type 11; with both, six trailing columns
                                ' give Count - 6. Each cell written below moves pend_Col one step
                                ' right.
                                Dim pend_Col As Integer = 0
                                If ReportFilters(14) = "Y" Then
                                    If ReportFilters(11) = "Y" Then
                                        pend_Col = MastList.Columns.Count - 6
                                    Else
                                        pend_Col = MastList.Columns.Count - 5
                                    End If
                                Else
                                    If ReportFilters(11) = "Y" Then
                                        pend_Col = MastList.Columns.Count - 4
                                    Else
                                        pend_Col = MastList.Columns.Count - 3
                                    End If
                                End If
                                ' aqty is the summed quantity of the paired lines, shown with its
                                ' sign reversed, so -30 shows as 30. A Null aqty, meaning no
                                ' paired line, leaves the cell empty but still advances pend_Col
                                ' so the later cells stay under their headers.
                                If IsDBNull(rs23111.Fields("aqty").Value) = False Then
                                    MasterCols(pend_Col) = FormatNum(rs23111.Fields("aqty").Value * (-1), 2)
                                    pend_Col = pend_Col + 1
                                Else
                                    MasterCols(pend_Col) = ""
                                    pend_Col = pend_Col + 1
                                End If
                                ' The wastage cell shows wqty, the line's v1 value, followed by a
                                ' percent sign.
                                If ReportFilters(11) = "Y" Then
                                    MasterCols(pend_Col) = FormatNum(rs23111.Fields("wqty").Value, 2) & "%"
                                    pend_Col = pend_Col + 1
                                End If
                                ' pqty from the query is shown unchanged, and the cell stays empty
                                ' when it is Null.
                                If IsDBNull(rs23111.Fields("pqty").Value) = False Then
                                    MasterCols(pend_Col) = FormatNum(rs23111.Fields("pqty").Value, 2)
                                    pend_Col = pend_Col + 1
                                Else
                                    MasterCols(pend_Col) = ""
                                    pend_Col = pend_Col + 1
                                End If
                                ' The MC cell shows the name of mccode, and MC Stock shows the
                                ' StkBalance fetched for this record at the top of the loop.
                                If ReportFilters(14) = "Y" Then
                                    MasterCols(pend_Col) = M2M.MasterCode2Name(rs23111.Fields("mccode").Value)
                                    pend_Col = pend_Col + 1
                                    MasterCols(pend_Col) = FormatNum(gStkBalance.StkBalance, 2)
                                    pend_Col = pend_Col + 1

                                End If
                                ' Type reads Output Goods only for v6 = 1; every other v6,
                                ' including 3 and 4 from the Issued and Received filters, reads
                                ' Input Goods.
                                If rs23111.Fields("v6").Value = 1 Then
                                    MasterCols(pend_Col) = "Output Goods"
                                    pend_Col = pend_Col + 1
                                Else
                                    MasterCols(pend_Col) = "Input Goods"
                                    pend_Col = pend_Col + 1
                                End If
                            End If
                            If Lastitem <> rs23111.Fields("itemcode").Value Then
                                For iCnt = 0 To Calprocess.Length Step 1
                                    MasterCols(iCnt) = ""
                                Next iCnt
                                MastList.Items.Add(lv)
                            End If
                            ' A new list item is built from the current cells for each record; the
                            ' one made in the item-change branch above is replaced here before it
                            ' is added.
                            lv = New ListViewItem(MasterCols)
                            ' Red marks Output Goods rows and green every other row, matching the
                            ' Type cell.
                            If rs23111.Fields("v6").Value = 1 Then
                                lv.ForeColor = Color.Red
                                ' The Tag packs the row's context into semicolon-separated fields
                                ' in a fixed order: WorkOrderReportdet, item name, the padded
                                ' vchno, Date-Wise, an empty field, the report date, another empty
                                ' field, the report date again, ReportFilters(6), (7) and (8),
                                ' Output Goods, ReportFilters(10) and (11), and the process name,
                                ' ending with a semicolon. Splitting on ";" yields these at fixed
                                ' indexes, so each field must keep its position.
                                lv.Tag = "WorkOrderReportdet;" & rs23111.Fields("Iname").Value & ";" & rs23111.Fields("vchno").Value & ";" & "Date-Wise" & ";" & "" & ";" & ReportFilters(5) & ";" & "" & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Output Goods" & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & M2M.MasterCode2Name(rs23111.Fields("process").Value) & ";"
                            Else
                                lv.ForeColor = Color.Green
                                ' Same field layout, with Input Goods in the goods field.
                                lv.Tag = "WorkOrderReportdet;" & rs23111.Fields("Iname").Value & ";" & rs23111.Fields("vchno").Value & ";" & "Date-Wise" & ";" & "" & ";" & ReportFilters(5) & ";" & "" & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Input Goods" & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & M2M.MasterCode2Name(rs23111.Fields("process").Value) & ";"
                            End If
                            ' Each record's row is added here, in query order.
                            MastList.Items.Add(lv)
                            rs23111.MoveNext()
                        End While
                        ' Clears the first Calprocess.Length + 1 cells so that a following
                        ' parameterconfig pass does not start with this pass's texts in those
                        ' slots.
                        For iCnt = 0 To Calprocess.Length Step 1
                            MasterCols(iCnt) = ""
                        Next iCnt

                    End If
                    rs23111.Close()
                    ' Moves to the next parameterconfig row; the loop then adds its column set and
                    ' runs the query again.
                    rs_Para.MoveNext()
                Loop
                rs_Para.Close()
            Else
                ' Without parameter columns the process names are read the same way, and the same
                ' sizing applies: Calprocess.Length - 2 is the last filled index.
                sSql = " select code,name as process from master1 where mastertype = 206 order by name,code"
                rs = New ADODB.Recordset
                rs = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                Dim i As Integer
                Dim cnt As Integer = 0
                Dim clno As Integer = 0
                Dim pr As Integer = rs.RecordCount
                ReDim Calprocess(pr)
                ReDim MasterHead(rs.RecordCount)
                Dim j As Integer = 0
                If rs.RecordCount > 0 Then
                    For i = 0 To rs.RecordCount - 1
                        Calprocess(cnt) = rs.Fields("process").Value
                        cnt = cnt + 1
                        rs.MoveNext()
                    Next
                End If
                rs.Close()
                ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
                ' The column order must match the parameter path minus the parameter columns. The
                ' row fill finds the unit columns by their headers; the work area follows them.
                MastList.Columns.Add("Work Order", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Detail", 100, HorizontalAlignment.Left)
                If ReportFilters(7) = "All" Then
                    MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)

                ElseIf ReportFilters(7) = "Both" Then
                    If gCompInfo.AltUnit = True Then
                        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)
                    End If
                    If gCompInfo.SubUnit = True Then
                        MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
                    End If
                Else
                    MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                End If
                If ReportFilters(13) = "Y" Then
                    MastList.Columns.Add("Workarea", 150, HorizontalAlignment.Left)
                End If
                For txt1 = 0 To Calprocess.Length - 2 'total process column
                    MastList.Columns.Add(Calprocess(txt1), 100, HorizontalAlignment.Right)
                Next
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(11) = "Y" Then
                    MastList.Columns.Add("Wastage(%)", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Pending. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters(14) = "Y" Then
                    MastList.Columns.Add("MC", 150, HorizontalAlignment.Left)
                    MastList.Columns.Add("MC Stock", 150, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
                FillMastList_Column("OneWorkOrderReport", MastList)
                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' Same date formatting rule as the parameter layout, written to Lbl_Header2.
                If AppGlobals.Comp_CompanyDateType = UK Then
                    Lbl_Header2.Text = "Date : " & UKCnvt(CDate(ReportFilters(5))) & " , Work Order No. : " & ReportFilters(4)
                Else
                    Lbl_Header2.Text = "Date : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " , Work Order No. : " & ReportFilters(4)
                End If
                If ReportFilters(0) = "ALL" Then
                    Lbl_Header4.Text = "All Items "
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header4.Text = "Item Group : " & ReportFilters(1)
                ElseIf ReportFilters(0) = "ONE" Then
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Lbl_Header4.Text = "Selected Items"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
                End If
                Lbl_Header3.Text = ReportFilters(7) & " Unit "
                Dim Exc1 As String
                If gCompInfo.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                    Exc1 = "vchtype not in(12,13,26,27,30,31,32,36)"
                Else
                    Exc1 = "vchtype not in(12,13,26,27,30,31,32,39,36)"
                End If
                Dim totalmaster1 As Integer
                Dim MasterCols() As String
                Dim sql_string As String
                Dim sql_group As String
                ' Same sizing as the parameter layout, process count + 31 cells, which here leaves
                ' more spare slots since there are no parameter cells.
                ReDim MasterCols(Calprocess.Length + 30)
                totalmaster1 = 0
                Dim T6Sql111, sql8111 As String
                Dim T5Sql111, sql8222 As String
                Dim pqtySql_111 As String

                ' Same quantity and unit select parts as the parameter path.
                If ReportFilters(7) = "Main" Then
                    T5Sql111 = ",V1.MainQty as qty1,V2.MainQty as recqty1"
                    pqtySql_111 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(aqty)<>0,(qty+aqty),qty) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"

                ElseIf ReportFilters(7) = "Alternate" Then
                    T5Sql111 = ",V1.AltQty as qty1,V2.AltQty as recqty1"
                    pqtySql_111 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(aqty)<>0,(qty+aqty),qty) as pqty,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(7) = "Sub" Then
                    T5Sql111 = ",V1.SubQty as qty1,V2.SubQty as recqty1"
                    pqtySql_111 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(aqty)<>0,(qty+aqty),qty) as pqty,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit"
                ElseIf ReportFilters(7) = "All" Or ReportFilters(7) = "Both" Then
                    T5Sql111 = ",V1.MainQty as qty1,V2.MainQty as recqty1"
                    pqtySql_111 = " ,sum(qty1) as qty  ,Sum(recqty1) as aqty ,iIF(len(Sum(recqty1))<>0,(sum(qty1)+Sum(recqty1)),sum(qty1)) as pqty,(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=v.itemcode and m.mastertype=6))as unit,(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=v.itemcode and m.mastertype=6))as aunit,(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=v.itemcode and m.mastertype=6))as sunit"
                End If
                Dim sql_111, sql22111 As String
                Dim swhere_111, where_111 As String
                ' sql_111 and where_111 carry only mccode and v5, under the same filters as
                ' before; when neither is shown both are empty and the GROUP BY goes straight from
                ' itemcode to vchcode. The comma-ending rule is the same as in the parameter
                ' layout.
                If ReportFilters(14) = "Y" Then
                    If ReportFilters(13) = "Y" Then
                        swhere_111 = ""
                        sql_111 = "mccode,v5,"
                        where_111 = "V1.mccode,V1.v5,"
                    Else
                        swhere_111 = ""
                        sql_111 = "mccode,"
                        where_111 = "V1.mccode,"
                    End If
                Else
                    If ReportFilters(13) = "Y" Then
                        swhere_111 = ""
                        sql_111 = "v5,"
                        where_111 = "V1.v5,"
                    Else
                        swhere_111 = ""
                        sql_111 = ""
                        where_111 = ""
                    End If
                End If

                ' The goods-kind and date-field choice matches the parameter layout, with T6Sql111
                ' holding the V2 conditions and sql8222 the V1 conditions.
                If ReportFilters(9) = "Output Goods" Then
                    If ReportFilters(8) = "Due" Then
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        sql8111 = sql8111 & "  and v.v6=1 and v.refcode=vchitemref.refcode "

                        sql22111 = " and t3<>'1' "
                        sql22111 = sql22111 & "  and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "  and v6=1 "

                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                        sql8222 = sql8222 & "  and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 1 "

                        T6Sql111 = T6Sql111 & "  V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        T6Sql111 = T6Sql111 & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 1 "
                    Else
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8111 = sql8111 & "  and v.v6=1 and v.refcode=vchitemref.refcode "

                        sql22111 = " and t3<>'1'"
                        sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "   and v6=1 "

                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                        sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "    and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 1 "

                        T6Sql111 = T6Sql111 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        T6Sql111 = T6Sql111 & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 1 "
                    End If
                ElseIf ReportFilters(9) = "Input Goods" Then
                    If ReportFilters(8) = "Due" Then
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        sql8111 = sql8111 & "   and v.v6=2 and v.refcode=vchitemref.refcode "

                        sql22111 = " and t3<>'1' "
                        sql22111 = sql22111 & "  and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "   and v6=2 "

                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                        sql8222 = sql8222 & "  and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 2 "

                        T6Sql111 = T6Sql111 & "  V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        T6Sql111 = T6Sql111 & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 2 "

                    Else
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8111 = sql8111 & "   and v.v6=2 and v.refcode=vchitemref.refcode "
                        sql22111 = " and t3<>'1' "
                        sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "    and v6=2 "

                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                        sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "    and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 2 "

                        T6Sql111 = T6Sql111 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        T6Sql111 = T6Sql111 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 2 "

                    End If
                ElseIf ReportFilters(9) = "Issued" Then
                    If ReportFilters(8) = "Due" Then
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        sql8111 = sql8111 & "   and v.v6=3 and v.refcode=vchitemref.refcode "

                        sql22111 = " and t3<>'1' "
                        sql22111 = sql22111 & "  and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "  and v6=3 "

                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                        sql8222 = sql8222 & "  and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 3 "

                        T6Sql111 = T6Sql111 & "  V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        T6Sql111 = T6Sql111 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 3 "
                    Else
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8111 = sql8111 & "  and v.v6=3 and v.refcode=vchitemref.refcode "
                        sql22111 = " and t3<>'1'"
                        sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "    and v6=3 "

                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1'"
                        sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "    and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 3 "

                        T6Sql111 = T6Sql111 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        T6Sql111 = T6Sql111 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 3 "

                    End If
                ElseIf ReportFilters(9) = "Received" Then
                    If ReportFilters(8) = "Due" Then
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        sql8111 = sql8111 & "   and v.v6=4 and v.refcode=vchitemref.refcode "

                        sql22111 = " and t3<>'1'"
                        sql22111 = sql22111 & "  and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "   and v6=4 "

                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                        sql8222 = sql8222 & "  and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 4 "

                        T6Sql111 = T6Sql111 & "  V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        T6Sql111 = T6Sql111 & "  and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 4 "
                    Else
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8111 = sql8111 & "   and v.v6=4 and v.refcode=vchitemref.refcode "

                        sql22111 = " and t3<>'1'"
                        sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "    and v6=4 "


                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                        sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "    and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' and V1.v6 = 4 "

                        T6Sql111 = T6Sql111 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        T6Sql111 = T6Sql111 & "    and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' and V2.v6 = 4 "
                    End If
                Else
                    ' With no goods kind chosen, no v6 test is added to either alternative.
                    If ReportFilters(8) = "Due" Then
                        sql8111 = " and v.t3<>'1'"
                        sql8111 = sql8111 & "  and v.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        sql8111 = sql8111 & "  and v.refcode=vchitemref.refcode "

                        sql22111 = " and t3<>'1'"
                        sql22111 = sql22111 & "  and duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                        sql8222 = sql8222 & "  and V1.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = sql8222 & "  and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' "

                        T6Sql111 = T6Sql111 & "  V2.duedate=" & funcDate(CDate(ReportFilters(5)), 0, False) & ""
                        T6Sql111 = T6Sql111 & " and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "
                    Else
                        sql8111 = " and v.t3<>'1' "
                        sql8111 = sql8111 & "  and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8111 = sql8111 & "   and v.refcode=vchitemref.refcode "

                        sql22111 = " and t3<>'1' "
                        sql22111 = sql22111 & "   and dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql8222 = " V1.method=1 and V1.rectype in (" & 41 & ") and V1.t3<>'1' "
                        sql8222 = sql8222 & "   and V1.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        sql22111 = sql22111 & "   and V1.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' "

                        T6Sql111 = T6Sql111 & "   V2.dated=" & funcDate(CDate(ReportFilters(5)), 0, False) & " "
                        T6Sql111 = T6Sql111 & "   and V2.rectype in (" & 41 & ")  and V2.Method=2  and V2.T3<>'1' "

                    End If
                End If
                Dim lv111 As ListViewItem
                lv111 = New ListViewItem
                ' Same query shape as in the parameter layout but without para1 to para5, so the
                ' row fill below must not read those fields.
                sql_string = " select dated,vchno,v4 as process,v6,v1 as wqty,itemcode,(select name from master1 as m where m.code=v.itemcode) as iname" & pqtySql_111 & ",vchcode," & sql_111 & "(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype "
                sql_string = sql_string & " from("
                sql_string = sql_string & " select   V1.dated, V1.vchno,V1.v1, V1.v4, V1.v5,V1.v6,V1.itemcode," & where_111 & "V1.vchcode,V1.vchtype" & T5Sql111 & ""
                sql_string = sql_string & " from vchitemref as V1"
                sql_string = sql_string & "   left   Join  "
                sql_string = sql_string & " vchitemref as V2  On V1.RefCode=v2.refcode  and V2.T3=V1.T3  and V2.Method<>V1.Method "
                sql_string = sql_string & " where "
                sql_string = sql_string & " (" & T6Sql111 & ""
                If ReportFilters(0) = "ONE" Then
                    sql_string = sql_string & " and V2.itemcode in (" & M2M.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                ElseIf ReportFilters(0) = "ALL" Then
                    sql_string = sql_string & " "
                ElseIf ReportFilters(0) = "GROUP" Then
                    sql_string = sql_string & " and V2.itemcode in (" & M2M.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    sql_string = sql_string & " and V2.itemcode in (" & AppGlobals.TempSelectedItem & ")"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    sql_string = sql_string & " and V2.itemcode in (select mastercode from mastercategory where catecode=" & M2M.MasterName2Code(ReportFilters(2), 121, 0) & " )"
                End If
                sql_string = sql_string & ")"
                sql_string = sql_string & "  or "
                sql_string = sql_string & " (" & sql8222 & ""
                If ReportFilters(0) = "ONE" Then
                    sql_string = sql_string & " and V1.itemcode in (" & M2M.MasterName2Code(ReportFilters(2), 6, 0) & ")"
                ElseIf ReportFilters(0) = "ALL" Then
                    sql_string = sql_string & " "
                ElseIf ReportFilters(0) = "GROUP" Then
                    sql_string = sql_string & " and V1.itemcode in (" & M2M.MasterName2Code(ReportFilters(1), 5, 0) & ")"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    sql_string = sql_string & " and V1.itemcode in (" & AppGlobals.TempSelectedItem & ")"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    sql_string = sql_string & " and V1.itemcode in (select mastercode from mastercategory where catecode=" & M2M.MasterName2Code(ReportFilters(2), 121, 0) & " )"
                End If
                If ReportFilters(3) = "" Then
                    sql_string = sql_string & ""
                Else
                    sql_string = sql_string & " and V1.vchcode in(select vchcode from tran1 as t where t.seriescode = (select code from master1 as m where m.name='" & Replace(ReportFilters(3), "'", "''") & "' and m.mastertype=21 and m.v1=" & 30 & "))"
                End If
                sql_string = sql_string & ")"
                sql_string = sql_string & " ) as v  where v.vchno='" & Trim(ReportFilters(4)).PadLeft(20, " ").Replace("'", "''") & "' Group BY dated,vchno,v4,v6,v1,itemcode," & sql_111 & "vchcode,vchtype   "
                Dim TColumn As Integer = 0
                Dim Lastvchno As Long = -1
                Dim Lastitem As Long = 999999999999999999
                Dim WorkOrderDetailReportRS111 As New ADODB.Recordset

                WorkOrderDetailReportRS111 = QueryExecutor.RunSqlQueryReturn(sql_string, 1)
                tmn = 1
                Dim TotAQty, TotPQty As Double
                Dim itemqty1, itemqty2 As Double
                Dim aqty1, aqty2, pqty1, pqty2 As Double
                TotAQty = 0
                TotPQty = 0
                itemqty1 = 0
                itemqty2 = 0
                aqty1 = 0
                aqty2 = 0
                ' The record loop mirrors the parameter layout, minus the parameter cells.
                If WorkOrderDetailReportRS111.RecordCount > 0 Then
                    Dim iCnt As Integer
                    While Not WorkOrderDetailReportRS111.EOF
                        ' Only this recordset is open at this point, so it alone is closed before
                        ' the jump.
                        If AppGlobals.reportAbort = True Then
                            WorkOrderDetailReportRS111.Close()
                            GoTo CloseReport
                        End If
                        PrgressBar.Value = (tmn / WorkOrderDetailReportRS111.RecordCount) * 100
                        tmn = tmn + 1
                        ' As in the parameter layout, the balance is fetched for each record while
                        ' the MC columns are shown, from the record's item and mccode and the date
                        ' mode in ReportFilters(8).
                        If ReportFilters(14) = "Y" Then
                            gStkBalance = M2M.GetStk_Balance(WorkOrderDetailReportRS111.Fields("itemcode").Value, WorkOrderDetailReportRS111.Fields("mccode").Value, ReportFilters(8), 0, 0, 0, False, 0)
                        End If
                        ' Same item tracking as the parameter layout: a repeated item becomes
                        ' -850, and a changed one clears the totals and the first cells.
                        If Lastitem <> 999999999999999999 And Lastitem = WorkOrderDetailReportRS111.Fields("itemcode").Value Then
                            Lastitem = -850
                        ElseIf Lastitem <> 999999999999999999 Then
                            TotPQty = 0
                            TotAQty = 0
                            itemqty1 = 0
                            itemqty2 = 0
                            aqty1 = 0
                            aqty2 = 0
                            For iCnt = 0 To Calprocess.Length Step 1
                                MasterCols(iCnt) = ""
                            Next iCnt
                            lv111 = New ListViewItem(MasterCols)
                        End If
                        If Lastitem = 999999999999999999 Or Lastitem <> WorkOrderDetailReportRS111.Fields("itemcode").Value Then
                            Lastitem = WorkOrderDetailReportRS111.Fields("itemcode").Value
                            If Lastvchno <> WorkOrderDetailReportRS111.Fields("vchcode").Value Then
                                If IsDBNull(WorkOrderDetailReportRS111.Fields("vchcode").Value) = False Then
                                    MasterCols(0) = Trim(WorkOrderDetailReportRS111.Fields("vchno").Value)
                                Else
                                    MasterCols(0) = ""
                                End If
                            Else
                                MasterCols(0) = ""
                            End If
                            Lastvchno = WorkOrderDetailReportRS111.Fields("vchcode").Value
                            MasterCols(1) = WorkOrderDetailReportRS111.Fields("Iname").Value
                            ' The unit scan again starts at column 2 and stops at the first header
                            ' that is not a unit header.
                            TColumn = 2
                            Do While Array.IndexOf({"Unit", "Main Unit", "Alt. Unit", "Sub Unit"}, MastList.Columns(TColumn).Text) >= 0
                                MasterCols(TColumn) = WorkOrderDetailReportRS111.Fields(If(MastList.Columns(TColumn).Text = "Alt. Unit", "aunit", If(MastList.Columns(TColumn).Text = "Sub Unit", "sunit", "unit"))).Value & ""
                                TColumn = TColumn + 1
                            Loop
                            ' With no parameter columns, the work area, when shown, follows the unit
                            ' columns, and the process columns follow it.
                            If ReportFilters(13) = "Y" Then
                                If WorkOrderDetailReportRS111.Fields("v5").Value = 1 Then
                                    MasterCols(TColumn) = "In-house"
                                ElseIf WorkOrderDetailReportRS111.Fields("v5").Value = 2 Then
                                    MasterCols(TColumn) = "Out-House"
                                Else
                                    MasterCols(TColumn) = "Open Area"
                                End If
                                TColumn = TColumn + 1
                            End If
                            ' TEnd is the first process column; the quantity, trailing-cell and
                            ' footer handling that follows is the same as in the parameter layout.
                            Dim TEnd As Integer = TColumn
                            For LastRow = TEnd To MastList.Columns.Count - 1
                                If MastList.Columns(LastRow).Text = M2M.MasterCode2Name(WorkOrderDetailReportRS111.Fields("process").Value) Then
                                    If WorkOrderDetailReportRS111.Fields("v6").Value = 1 Then
                                        If WorkOrderDetailReportRS111.Fields("qty").Value > 0 Then
                                            MasterCols(LastRow) = FormatNum((WorkOrderDetailReportRS111.Fields("qty").Value), 2)
                                            If Trim(Throw_Total_Footer(LastRow)) = "" Then
                                                Throw_Total_Footer(LastRow) = 0
                                            End If
                                            Throw_Total_Footer(LastRow) = FormatNum(CDbl(Throw_Total_Footer(LastRow)) + CDbl(WorkOrderDetailReportRS111.Fields("qty").Value), 2)
                                        Else
                                            MasterCols(LastRow) = FormatNum((WorkOrderDetailReportRS111.Fields("qty").Value * (-1)), 2)
                                            If Trim(Throw_Total_Footer(LastRow)) = "" Then
                                                Throw_Total_Footer(LastRow) = 0
                                            End If
                                            Throw_Total_Footer(LastRow) = FormatNum(CDbl(Throw_Total_Footer(LastRow)) + CDbl(WorkOrderDetailReportRS111.Fields("qty").Value * (-1)), 2)
                                        End If
                                    Else
                                        If WorkOrderDetailReportRS111.Fields("qty").Value > 0 Then
                                            MasterCols(LastRow) = "(" & FormatNum((WorkOrderDetailReportRS111.Fields("qty").Value), 2) & ")"
                                            If Trim(Throw_Total_Footer(LastRow)) = "" Then
                                                Throw_Total_Footer(LastRow) = 0
                                            End If
                                            Throw_Total_Footer(LastRow) = FormatNum(CDbl(Throw_Total_Footer(LastRow)) + CDbl(WorkOrderDetailReportRS111.Fields("qty").Value), 2)
                                        Else
                                            MasterCols(LastRow) = "(" & FormatNum((WorkOrderDetailReportRS111.Fields("qty").Value * (-1)), 2) & ")"
                                            If Trim(Throw_Total_Footer(LastRow)) = "" Then
                                                Throw_Total_Footer(LastRow) = 0
                                            End If
                                            Throw_Total_Footer(LastRow) = FormatNum(CDbl(Throw_Total_Footer(LastRow)) + CDbl(WorkOrderDetailReportRS111.Fields("qty").Value * (-1)), 2)
                                        End If
                                    End If
                                Else
                                    MasterCols(LastRow) = ""
                                End If
                            Next
                            ' Same count back from the last column to reach Adj. Qty.
                            Dim pend_Col As Integer = 0
                            If ReportFilters(14) = "Y" Then
                                If ReportFilters(11) = "Y" Then
                                    pend_Col = MastList.Columns.Count - 6
                                Else
                                    pend_Col = MastList.Columns.Count - 5
                                End If
                            Else
                                If ReportFilters(11) = "Y" Then
                                    pend_Col = MastList.Columns.Count - 4
                                Else
                                    pend_Col = MastList.Columns.Count - 3
                                End If
                            End If
                            If IsDBNull(WorkOrderDetailReportRS111.Fields("aqty").Value) = False Then
                                MasterCols(pend_Col) = FormatNum(WorkOrderDetailReportRS111.Fields("aqty").Value * (-1), 2)
                                pend_Col = pend_Col + 1
                            Else
                                MasterCols(pend_Col) = ""
                                pend_Col = pend_Col + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                MasterCols(pend_Col) = FormatNum(WorkOrderDetailReportRS111.Fields("wqty").Value, 2) & "%"
                                pend_Col = pend_Col + 1
                            End If
                            If IsDBNull(WorkOrderDetailReportRS111.Fields("pqty").Value) = False Then
                                MasterCols(pend_Col) = FormatNum(WorkOrderDetailReportRS111.Fields("pqty").Value, 2)
                                pend_Col = pend_Col + 1
                            Else
                                MasterCols(pend_Col) = ""
                                pend_Col = pend_Col + 1
                            End If
                            If ReportFilters(14) = "Y" Then
                                MasterCols(pend_Col) = M2M.MasterCode2Name(WorkOrderDetailReportRS111.Fields("mccode").Value)
                                pend_Col = pend_Col + 1
                                MasterCols(pend_Col) = FormatNum(gStkBalance.StkBalance, 2)
                                pend_Col = pend_Col + 1

                            End If
                            If WorkOrderDetailReportRS111.Fields("v6").Value = 1 Then
                                MasterCols(pend_Col) = "Output Goods"
                                pend_Col = pend_Col + 1
                            Else
                                MasterCols(pend_Col) = "Input Goods"
                                pend_Col = pend_Col + 1
                            End If
                        End If
                        If Lastitem <> WorkOrderDetailReportRS111.Fields("itemcode").Value Then
                            For iCnt = 0 To Calprocess.Length Step 1
                                MasterCols(iCnt) = ""
                            Next iCnt
                            MastList.Items.Add(lv111)
                        End If
                        lv111 = New ListViewItem(MasterCols)
                        ' Same Tag layout and colours as in the parameter layout.
                        If WorkOrderDetailReportRS111.Fields("v6").Value = 1 Then
                            lv111.ForeColor = Color.Red
                            lv111.Tag = "WorkOrderReportdet;" & WorkOrderDetailReportRS111.Fields("Iname").Value & ";" & WorkOrderDetailReportRS111.Fields("vchno").Value & ";" & "Date-Wise" & ";" & "" & ";" & ReportFilters(5) & ";" & "" & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Output Goods" & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & M2M.MasterCode2Name(WorkOrderDetailReportRS111.Fields("process").Value) & ";"
                        Else
                            lv111.ForeColor = Color.Green
                            lv111.Tag = "WorkOrderReportdet;" & WorkOrderDetailReportRS111.Fields("Iname").Value & ";" & WorkOrderDetailReportRS111.Fields("vchno").Value & ";" & "Date-Wise" & ";" & "" & ";" & ReportFilters(5) & ";" & "" & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Input Goods" & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & M2M.MasterCode2Name(WorkOrderDetailReportRS111.Fields("process").Value) & ";"
                        End If
                        MastList.Items.Add(lv111)
                        WorkOrderDetailReportRS111.MoveNext()
                    End While
                    ' Clears the first cells once the last record is written.
                    For iCnt = 0 To Calprocess.Length Step 1
                        MasterCols(iCnt) = ""
                    Next iCnt

                End If
                ' Closed after the loop whether or not it held records.
                WorkOrderDetailReportRS111.Close()
            End If
        End If
' Both layouts end here, after a full run or an abort through GoTo, and so does the refresh branch
' at the top: tmpentercnt and reportAbort are set True, the progress bar is hidden and DoEvents
' lets pending window messages, such as repaints, run.
CloseReport:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
