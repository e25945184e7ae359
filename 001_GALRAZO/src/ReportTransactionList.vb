' Fills a shared ListView with two voucher reports: weighbridge vouchers (voucher type 43) and
' production decompose vouchers (voucher type 7). Each loader builds one SQL text from the filter
' ArrayList, runs it through AppGlobals.QueryExecutor and turns each recordset row into a
' ListViewItem. Both loaders share a contract: ReportFilters holds the series name at slot 0 and
' the from and to dates at slots 1 and 2. ReportReload together with the RefreshReport check box
' decides whether a call rebuilds or only marks the report finished, and AppGlobals.reportAbort is
' read before every row and stops the fill. Each row's Tag carries vchcode;vchtype;seriescode; for
' code that reads the selected rows. The rest of the file maps many step names onto single
' helpers, and fnMasterFilter builds a master-code condition from the codes held in AppGlobals.
Imports ADODB
Imports System.Drawing.Graphics
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing


Partial Public Class ReportTransactionList
    ''' <summary>
    ''' Lists weighbridge item lines (tran2 rows with voucher type 43 and trantype 1) dated between
    ''' ReportFilters(1) and (2), optionally with one header line per voucher from tran1. Slot 0 is
    ''' the series name or "--All Series--". Slots 3 and 4 name the master1 columns used for party
    ''' and item names. Slot 5 "Y" adds the tran1 header rows, slot 6 "N" drops unapproved vouchers
    ''' and slot 6 "Y" keeps and colours them. Only MastList, LableHading, Lbl_Header4, Lbl_Header5,
    ''' the progress bar and Throw_Total_Footer(4) are written here.
    ''' </summary>
    Sub LoadWeighBridgeList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The query runner and the company settings both come from AppGlobals, so the SQL and the
        ' series rules follow whichever company is current at the time of the call.
        Dim objLRMS As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim CurrentCompany As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim PROGESS_COUNT As Long
        ' When the refresh box is ticked and an earlier call has already set ReportReload, nothing
        ' is rebuilt. The report is only marked finished (tmpentercnt and reportAbort True), the
        ' bar is hidden and the form gets a chance to repaint. The else branch sets ReportReload
        ' through ByRef, so the first call loads and later calls take this branch while the box
        ' stays ticked and the flag stays True.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any loading starts, so the next call can take the branch above even if
            ' this load is stopped part way.
            ReportReload = True
            LableHading.Text = "List of Weighing Bridge Vouchers"
            ' Columns and items are both cleared, so the six columns added below are the whole
            ' layout for this report.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            ' The cells of Str follow this column order: 0 Date, 1 Vch No., 2 Party Name, 3 Item
            ' Details, 4 Quantity, 5 Unit.
            MastList.Columns.Add("Date", 90, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 280, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True

            Dim RS As New ADODB.Recordset
            ' Str has nine slots (0 to 8). The loop resets slots 0 to 6 and fills only 0 to 5,
            ' matching the six columns.
            Dim Str(8) As String
            Dim Linelst As ListViewItem
            Dim FltrStr As String


            ' Assigning the number -1 to a String stores the text "-1". With tag series groups on
            ' and no group row found, the series condition below becomes seriescode in (-1).
            Dim tmpTagSeriesGrptuple As String = -1
            If CurrentCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                Dim Rs1 As New ADODB.Recordset
                Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                Dim Sqlstr As String
                ' The group's p1 value is placed between the parentheses of an IN list further
                ' down, so it has to be a comma-separated list of series codes. Rows of master
                ' type 51 are looked up by the company's TagSeriesGroup code.
                Sqlstr = "select top 1 p1 from master1  where mastertype=51 and code =" & CurrentCompany.GeneralDetails.TagSeriesGroup & " "
                Rs1 = objLRMS.RunSqlQueryReturn(Sqlstr, 1)
                ' Only the first row counts because of top 1. When no row exists, the "-1" set
                ' above stays.
                If Rs1.RecordCount > 0 Then
                    tmpTagSeriesGrptuple = Rs1.Fields("p1").Value
                End If
                Rs1.Close()
            End If

            ' The item query is wrapped as select * from ( ... ) as v, so the item rows and the
            ' optional union of header rows are sorted together by the single order by at the end.
            FltrStr = "  select * from( select mastercode1, dated , vchno , v1  as qty, vchcode ,SeriesCode, vchtype, srno "
            ' ReportFilters(3) is spliced into the SQL as a master1 column name, and tran2.v80
            ' gives the party master code of each line. The approval value is the voucher's tran1
            ' v40, which later decides the maroon colour.
            FltrStr = FltrStr & " , (select " & ReportFilters.Item(3) & " from master1 where code =tran2.v80) as partyName , (select v40 from tran1 where vchcode = tran2.vchcode) as approval "
            FltrStr = FltrStr & " , (select name from master1 where code in (tran2.mastercode2)) as MC"
            ' ReportFilters(4) likewise names the master1 column shown as the item name, read
            ' through tran2.mastercode1. The unit is the name of the master whose code is in
            ' tran2.v4.
            FltrStr = FltrStr & " , (select " & ReportFilters.Item(4) & " from master1 where code in (tran2.mastercode1)) as itmname "
            FltrStr = FltrStr & " , (Select Name from master1 as m  where m.code=tran2.v4) as unit "
            FltrStr = FltrStr & "   from tran2 where vchtype = 43 and trantype = 1 "
            ' With slot 6 "N", only vouchers whose tran1 v40 is non-zero keep their lines. Lines
            ' with approval 0 then never reach the list, and nothing gets coloured.
            If ReportFilters.Item(6) = "N" Then
                FltrStr = FltrStr & " and vchcode in (select vchcode from tran1 where  V40 <>0 and vchtype = " & 43 & ")"
            End If

            ' "--All Series--" adds no series condition unless tag series groups are on, in which
            ' case it limits the rows to the group's list. Any other series text is turned into a
            ' series code for voucher type 43 by MasterData.MasterSeriesName2Code.
            If ReportFilters.Item(0) = "--All Series--" Then
                If CurrentCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                    FltrStr = FltrStr & " and seriescode in (" & tmpTagSeriesGrptuple & ") "
                End If
            Else
                FltrStr = FltrStr & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 43) & "  "
            End If
            ' Both ends of the range are inclusive. Each filter value goes through CDate and then
            ' CnvDate with style 0 and no time part. CnvDate's text is placed without added
            ' quotes, so it must carry any delimiters the database needs.
            FltrStr = FltrStr & " and dated >= " & CnvDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & CnvDate(CDate(ReportFilters.Item(2)), 0, False) & " "

            ' Slot 5 "Y" appends one row per tran1 voucher header. Its mastercode1, qty and srno
            ' are 0 and its item and unit are empty, so it shows only date, number and party, and
            ' it adds 0 to the quantity total. A UNION takes its column names from the first
            ' select, so the header's itemName value is read back as itmname.
            If ReportFilters.Item(5) = "Y" Then
                FltrStr = FltrStr & "  union all "
                FltrStr = FltrStr & " select 0 as mastercode1 ,dated  , vchno , 0 as qty ,vchcode ,SeriesCode ,vchtype,0 as srno, "
                ' Header rows take the party from tran1.v1 and the location from tran1.v2, where
                ' item rows use tran2.v80 and tran2.mastercode2.
                FltrStr = FltrStr & " (select name from master1 where code=tran1.v1) as partyName, v40 as approval ,  "
                FltrStr = FltrStr & " (select name from master1 where code=tran1.v2) as MC, "
                FltrStr = FltrStr & " '' as itemName ,'' as unit "
                FltrStr = FltrStr & " from tran1 where vchtype = 43 "
                ' For header rows the approval test keeps a voucher when its own v40 is non-zero
                ' or its approvalstatus is 0. The item rows above test only v40 through the
                ' vchcode lookup.
                If ReportFilters.Item(6) = "N" Then
                    FltrStr = FltrStr & " and (v40 <> 0 or approvalstatus=0) "
                End If
                ' The series and date conditions repeat those of the item rows, so both halves of
                ' the union cover the same series and dates.
                If ReportFilters.Item(0) = "--All Series--" Then
                    If CurrentCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                        FltrStr = FltrStr & " and seriescode in (" & tmpTagSeriesGrptuple & ") "
                    End If
                Else
                    FltrStr = FltrStr & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 43) & "  "
                End If
                FltrStr = FltrStr & " and dated >= " & CnvDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & CnvDate(CDate(ReportFilters.Item(2)), 0, False) & " "
            End If


            ' Header rows carry srno 0, so within one voucher a header sorts ahead of every item
            ' line whose srno is above 0.
            FltrStr = FltrStr & " ) as v order by dated,vchno,vchcode,srno "

            ' The whole report comes from this one call. The loop below then walks the returned
            ' rows with MoveNext until EOF.
            RS = objLRMS.RunSqlQueryReturn(FltrStr, 1)
            ' Header 4 shows the series text exactly as chosen, so an unfiltered report reads
            ' "--All Series--".
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

            ' With a BS company date type, the range is shown through CnvAdDateToBsDate, which
            ' returns FormatCompanyDate's text. Otherwise both dates are shown as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = BS_DATE Then
                Lbl_Header5.Text = "From : " & CnvAdDateToBsDate(ReportFilters.Item(1)) & " To : " & CnvAdDateToBsDate(ReportFilters.Item(2))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If

            ' The counter starts at 1, so the first row already moves the bar. With 4 rows the bar
            ' reads 25, 50, 75 and 100.
            PROGESS_COUNT = 1

            While RS.EOF <> True
                ' reportAbort is read before every row, and this method never sets it to False, so
                ' it must already be False when the load starts for any row to appear. On abort
                ' the recordset is closed and the rows added so far stay in the list.
                If AppGlobals.reportAbort = True Then RS.Close() : Exit Sub
                PrgressBar.Value = (PROGESS_COUNT / RS.RecordCount) * 100
                PROGESS_COUNT = PROGESS_COUNT + 1
                ' Cells are reset on every row so the previous row's values never carry over.
                ' Str(4) starts at "0", so a null quantity shows 0 and adds nothing to the total.
                Str(0) = ""
                Str(1) = ""
                Str(2) = ""
                Str(3) = ""
                Str(4) = "0"
                Str(5) = ""
                Str(6) = ""
                ' Row dates are always dd-MM-yyyy, whatever company date type the header uses.
                Str(0) = Format(CDate(RS.Fields("dated").Value), "dd-MM-yyyy")
                Str(1) = Trim(RS.Fields("vchno").Value)
                ' DBNull cannot be assigned to a String cell, so each nullable field is tested
                ' first and left blank when null.
                If IsDBNull(RS.Fields("partyName").Value) = False Then Str(2) = RS.Fields("partyName").Value
                If IsDBNull(RS.Fields("itmname").Value) = False Then Str(3) = RS.Fields("itmname").Value
                If IsDBNull(RS.Fields("qty").Value) = False Then Str(4) = myProperFormat(RS.Fields("qty").Value, 2)
                ' The running total sits in Throw_Total_Footer(4), under the Quantity column, and
                ' starts from whatever that slot already holds; a blank slot counts as 0. Each
                ' row's formatted quantity text is read back with CDbl and added, so
                ' FormatAmount's output has to parse as a number. Example: quantities 2.5 and 1.25
                ' leave totals of 2.5 and then 3.75, each stored as text with 2 decimals.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = myProperFormat(CDbl(Throw_Total_Footer(4)) + CDbl(Str(4)), 2)
                If IsDBNull(RS.Fields("unit").Value) = False Then Str(5) = RS.Fields("unit").Value
                Linelst = New ListViewItem(Str)
                ' The Tag joins vchcode, vchtype and seriescode with a semicolon after each.
                ' Splitting it on ";" gives the three codes and a final empty part.
                Linelst.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("vchtype").Value & ";" & RS.Fields("seriescode").Value & ";"
                ' A row turns maroon only when slot 6 is "Y" (unapproved vouchers kept) and its
                ' approval value is 0. VB's And evaluates both sides, so the approval field is
                ' read on every row even when slot 6 is "N".
                If ReportFilters.Item(6) = "Y" And RS.Fields("approval").Value = 0 Then
                    Linelst.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(Linelst)
                RS.MoveNext()
            End While
            ' On normal completion the same finished state as the refresh branch is set:
            ' tmpentercnt and reportAbort True, and the bar hidden.
            RS.Close()
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Lists production decompose voucher lines (tran2 rows with voucher type 7 and trantype 1) and
    ''' places each line under the consumed or the generated columns according to its srno. Slot 0
    ''' is the series name, slots 1 and 2 are the dates, and slot 3 names the master1 column for
    ''' item names. Slot 4 "Y" adds price and amount columns to both sides, and slot 5 "Y" includes
    ''' unapproved vouchers with a marker column. This method blanks the header and footer labels
    ''' and totals before filling.
    ''' </summary>
    Sub LoadUnassemble(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim objLRMS As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim PROGESS_COUNT As Long
        ' p is the write position in Str. It restarts at 0 for every row and moves cell by cell,
        ' so the optional marker and price cells shift everything after them.
        Dim p As Integer

        ' Same rebuild guard as the weighbridge list: with the box ticked and ReportReload already
        ' True, the report is only marked finished, here through reportAbort alone.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            MastList.Columns.Clear()
            MastList.Refresh()
            ' Passes the eight labels and the totals array, so text left by a previous report is
            ' cleared before this one sets Lbl_Footer3.
            Call ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            LableHading.Text = "List of Production Decompose Vouncher"

            ' The optional first column is 15 wide and has no caption. It holds "*" on lines of
            ' unapproved vouchers.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("", 15, HorizontalAlignment.Center)
            End If
            ' With both options on, the columns are: 0 marker, 1 Date, 2 Vch No., 3 Location, 4
            ' Item Name, 5 Qty Consumed, 6 Unit, 7 Price, 8 Amount, 9 Qty Generated, 10 Unit, 11
            ' Price, 12 Amount. That makes thirteen, the size of Str.
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Location", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty Consumed", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 90, HorizontalAlignment.Left)
            ' Price and Amount appear on the consumed side only with slot 4 "Y". The loop's skip
            ' of 4 or 2 cells for generated lines must stay in step with this choice.
            If ReportFilters.Item(4) = "Y" Then
                MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Qty Generated", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 90, HorizontalAlignment.Left)
            If ReportFilters.Item(4) = "Y" Then
                MastList.Columns.Add("Price", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(5) = "Y" Then
                ' The footer text explains the "*" column and uses the same maroon as the coloured
                ' rows.
                Lbl_Footer3.Text = " * Unapproved Vouchers"
                Lbl_Footer3.ForeColor = Color.Maroon
            End If

            Dim Linelst As ListViewItem
            ' Thirteen slots (0 to 12) match the widest layout the columns above can take.
            Dim Str(12) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Dim FltrStr As String
            ' Location is the name of the master in tran2.mastercode2. ReportFilters(3) is spliced
            ' in as the master1 column holding the item name.
            FltrStr = "select  dated,seriescode,vchtype ,vchcode , vchno ,(select name from master1 where code =Tran2.mastercode2  ) as mc ,"
            FltrStr = FltrStr & " srno ,(select " & ReportFilters.Item(3) & " from master1 where code =tran2.Mastercode1) as itmname ,"
            ' v145 is read as the line quantity and v151 as its amount. The approvalstatus alias
            ' here holds the voucher's tran1 v40, not tran1's own approvalstatus column.
            FltrStr = FltrStr & " v145 as qty , (select name from master1 where code = tran2.v4) as unit  ,v151 as amt , (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus  "
            ' The filter values go to CnvDate straight from the ArrayList, so they are converted
            ' to Date implicitly at the call. The range is inclusive at both ends.
            FltrStr = FltrStr & " from tran2 where vchtype=7 and trantype=1 and dated >= " & CnvDate(ReportFilters.Item(1), 0, False) & " and dated <= " & CnvDate(ReportFilters.Item(2), 0, False) & " "
            ' Without unapproved vouchers, a line stays only when its voucher's tran1 row has v40
            ' non-zero or approvalstatus 0.
            If ReportFilters.Item(5) = "N" Then
                FltrStr = FltrStr & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 7 & " )  "
            End If
            ' "--All Series--" adds no series condition, since no tag series group is applied in
            ' this list. A named series is turned into its code for voucher type 7.
            If ReportFilters.Item(0) = "--All Series--" Then
            Else
                FltrStr = FltrStr & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 7) & "  "
            End If
            ' Rows come out by date, then voucher number, then vchcode, then srno. The loop's
            ' blanking of the voucher columns relies on a voucher's lines arriving one after
            ' another.
            FltrStr = FltrStr & " order by dated,vchno,vchcode,srno"

            Dim rs As New Recordset
            rs = objLRMS.RunSqlQueryReturn(FltrStr, 1)
            MastList.Items.Clear()
            ' Holds the vchcode of the previous row, so only a voucher's first line prints its
            ' date, number and location.
            Dim oldmastervch As Long

            ' The first row prints its voucher columns unless its vchcode equals -999999.
            oldmastervch = -999999
            p = 0
            PROGESS_COUNT = 1
            While rs.EOF <> True
                ' Stops at once and keeps the rows added so far.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                ' Progress works as in the weighbridge list: row n of N sets the bar to n/N of
                ' 100.
                PrgressBar.Value = (PROGESS_COUNT / rs.RecordCount) * 100
                PROGESS_COUNT = PROGESS_COUNT + 1

                ' All thirteen cells are blanked, so any cell a row does not fill, such as the
                ' other side's quantity, stays empty.
                For q As Integer = 0 To 12
                    Str(q) = ""
                Next

                p = 0
                ' The marker cell takes a position whenever slot 5 is "Y", so all later cells move
                ' one column right whether or not this line is unapproved.
                If ReportFilters.Item(5) = "Y" Then
                    If rs.Fields("approvalstatus").Value = 0 Then Str(p) = "*"
                    p = p + 1
                End If

                ' Only the first line of a vchcode fills date, number and location; later lines of
                ' it leave those three cells blank but still advance p by 3. A vchcode that
                ' returns after a different one prints its voucher columns again. The date uses
                ' the default Date-to-String conversion, not dd-MM-yyyy.
                If oldmastervch <> rs.Fields("vchcode").Value Then
                    Str(p) = rs.Fields("dated").Value
                    p = p + 1
                    Str(p) = Trim(rs.Fields("vchno").Value)
                    p = p + 1
                    If IsDBNull(rs.Fields("mc").Value) = False Then Str(p) = rs.Fields("mc").Value
                    p = p + 1
                Else
                    Str(p) = ""
                    p = p + 1
                    Str(p) = ""
                    p = p + 1
                    Str(p) = ""
                    p = p + 1
                End If
                ' Stored after the comparison, so the next row is compared with this one.
                oldmastervch = rs.Fields("vchcode").Value

                If IsDBNull(rs.Fields("itmname").Value) = False Then Str(p) = rs.Fields("itmname").Value
                p = p + 1
                ' srno picks the side: 1000 and above goes under Qty Consumed, below 1000 under
                ' Qty Generated.
                If rs.Fields("srno").Value >= 1000 Then
                    ' Consumed quantities are shown negated, and price is amt divided by that
                    ' negated quantity, skipped when qty is 0. The amount is shown as stored.
                    ' Example: qty -4 and amt 200 give Qty Consumed 4, Price 50 and Amount 200,
                    ' each formatted to 2 decimals.
                    Str(p) = myProperFormat(rs.Fields("qty").Value * (-1), 2)
                    p = p + 1
                    If IsDBNull(rs.Fields("unit").Value) = False Then Str(p) = rs.Fields("unit").Value
                    p = p + 1
                    If ReportFilters.Item(4) = "Y" Then
                        If rs.Fields("qty").Value <> 0 Then Str(p) = myProperFormat((rs.Fields("amt").Value / (rs.Fields("qty").Value * (-1))), 2)
                        p = p + 1
                        Str(p) = myProperFormat(rs.Fields("amt").Value, 2)
                    End If
                ElseIf rs.Fields("srno").Value < 1000 Then
                    If ReportFilters.Item(4) = "Y" Then
                        p = p + 4
                    Else
                        p = p + 2
                    End If
                    Str(p) = myProperFormat(rs.Fields("qty").Value, 2)
                    p = p + 1
                    If IsDBNull(rs.Fields("unit").Value) = False Then Str(p) = rs.Fields("unit").Value
                    p = p + 1
                    If ReportFilters.Item(4) = "Y" Then
                        ' Here the quantity is used as stored, so price is amt divided by qty, and
                        ' it is left blank when qty is 0. Example: qty 5 and amt 150 give a price
                        ' of 30.
                        If rs.Fields("qty").Value <> 0 Then Str(p) = myProperFormat((rs.Fields("amt").Value / rs.Fields("qty").Value), 2)
                        p = p + 1
                        Str(p) = myProperFormat(rs.Fields("amt").Value, 2)
                    End If
                End If

                ' The item always receives thirteen cells whatever the column count. Cells past
                ' the last column exist as subitems but have no column to appear in.
                Linelst = New ListViewItem(Str)
                ' Same Tag layout as the weighbridge list: vchcode;vchtype;seriescode; with a
                ' trailing semicolon.
                Linelst.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("seriescode").Value & ";"
                ' The colour marks exactly the lines that got "*": slot 5 "Y" and approvalstatus
                ' 0.
                If ReportFilters.Item(5) = "Y" And rs.Fields("approvalstatus").Value = 0 Then
                    Linelst.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(Linelst)
                rs.MoveNext()
            End While
            ' Marks the load finished, as in the guard branch, and hides the bar.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub

#Region "Report helpers"
    ' What the transaction lists call around their rows. Each file names a step in its own way;
    ' each name below hands on to the one helper that does the step (AppGlobals, SqlFormatter,
    ' NumberToWords, MasterService, MasterConfig).

    ' A figure to the given decimals, as NumberToWords.FormatAmount shows it.
    Private Function myProperFormat(ByVal amount As Double, ByVal decimals As Double) As String
        ' The loaders call this one with 2 decimals. Recordset values are passed as Object and
        ' converted to Double at the call, and DBNull does not convert, so the weighbridge list
        ' tests IsDBNull before calling it. The decimals parameter is a Double, so the integer 2
        ' widens to 2.0.
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' Every function in this group, down to ShowQtyDecimalPlace, makes the same single
    ''' FormatAmount call with unchanged arguments. Any of them therefore returns exactly what
    ''' myProperFormat returns for the same amount and decimals, and only the name a caller uses
    ''' differs.
    ''' </summary>
    Private Function Curr_Format(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function CalculateAmount(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetQtyDecimalFormated_WithoutComma(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function formatField(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funFormatQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundDoubles(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ReduceDecimals(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function MakeValid(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Conversion(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function asQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function N2Str(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function L2Str(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetFormatedData(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ReflectQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvertDecimals(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvertNum2DisplayForm(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funcrndoff(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function General_Round_New(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function DblVal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Curr2Str(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundCurr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function LocalFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToRoundVal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatIndianNumbers(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function MathRoundLocal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatDoubleValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function CurrFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetRoundDoff(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToDoubleStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function gFormatQuantity(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToDoubleAmt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToDoubleAmtStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Format_Precision(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ModNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function NumDecPoint(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Fn_DecimalPlace_KeepRoundFigure(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Myformatstring(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FV(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatNumber_New(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RetStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function myFormatNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundNumbers(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ValueWithoutExponential(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundData(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ValueFormatting(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function CurrencyF(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function toFixed(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Val2ShortString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Mainformat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function roundNumer(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funcNumberFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' Last of the amount forwarders. Any change to how amounts look belongs in FormatAmount,
    ''' because every name here reaches it unchanged.
    ''' </summary>
    Private Function ShowQtyDecimalPlace(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function

    ' A date as the SQL text compares it, as SqlFormatter.FormatDateLiteral writes it.
    Private Function CnvDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        ' The loaders use CnvDate with style 0 and no time part, for both ends of every date
        ' range. The result is placed into the SQL text as is, so the quoting of the date literal
        ' comes entirely from FormatDateLiteral.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Every function in this group down to DateInPageFormat passes value, style and includeTime
    ''' unchanged to FormatDateLiteral, so each gives CnvDate's result for the same arguments.
    ''' </summary>
    Private Function UFN_GetFyear(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDateForSQLQuery(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funDateQuote(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function VariantDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Cstr_Date_V(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcPutdate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function dbputfield(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FinDateFmt(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function StringConvertDateConcatenated(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FromDate2Str(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CondDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function StrDtIPDBFormat(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateSerpd(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function PV(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function EnableDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcFormatDateQueryWise(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DateInPageFormat(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Uses the one-argument form of FormatDateLiteral, so style and time handling are whatever
    ''' that overload applies, not values chosen here.
    ''' </summary>
    Private Function d(ByVal value As Date) As String
        Return FormatDateLiteral(value)
    End Function

    ' A date as the company shows it (SqlFormatter.FormatCompanyDate).
    Private Function CnvAdDateToBsDate(ByVal value As Date) As String
        ' The weighbridge header calls this one only when the company date type is BS_DATE. The
        ' String filter converts to Date at the call, and the text returned is FormatCompanyDate's
        ' output.
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' Every function in this group down to EnableDateOperationFld returns FormatCompanyDate(value)
    ''' with no other step, so all give the same text for the same date.
    ''' </summary>
    Private Function ConvertorHijritoGregorian(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvDateToBS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetDateInFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function funFormatDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateToExternalRep(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Conversion_Gregorian_to_M_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ChangeDateforDiffFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetCYrFormatDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetCstr_Date_V(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertTodate3(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatCommercialDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateByCompanyType(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function UserDateFromSqlDate_New(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Format_GreToGre(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function MyStr(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Date2StrAD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvDate4Display(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function trnDisplayMwDates(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FromSysDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function PADdate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function gFormatDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DtCommaPunc(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function VoucherDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function EngToOtherDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertTimeStampToLocalDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function MyFormatDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateToNepali(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatBackDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateBS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatTallyDateFinancial(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatApplicationDateEng(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function MonthCloseDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateInternational(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function EnableDateOperationFld(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function

    ' The heading and footer labels and totals blanked before a list fills them.
    Private Sub ShowRepHeaderFooter(ByVal ParamArray Args() As Object)
        ' Every Sub in this group hands its Args array unchanged to ClearReportLabels.
        ' LoadUnassemble calls ClearReportLabels directly with the eight labels and the totals
        ' array instead of going through one of these names.
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Args is typed Object, so nothing checks the count or types of the arguments here, and the
    ''' caller must pass what ClearReportLabels expects.
    ''' </summary>
    Private Sub reportGenerateTotalFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetLabelHeadingsOnReports(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DisplayReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadReportHeadingsFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Report_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AllocateHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadReportHeaderFooterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankTotalArr(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadReportHeadingsNEW(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillTheRepotrFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub UpdateHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ai_TotalColumnCount_Set(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Lbl_Values(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportField_Position(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub PopulateReportFiltersTitle(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Hide_Unwanted_List_Controls(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub grid_report_header_and_footer_lables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub PrintReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LableFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub CommonReportHeadertrn(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetFooterHeaderCaption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setPrintLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadSubHeadingFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportFooterSettings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LebelDisplayHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Ini_ReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub UpdateNameLineSql(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub GenerateReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AssignFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ShowReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportColumnWidth(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearLabelsField(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub repheadfooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearMasterHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub PleaseWait(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setreportheadernames2(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Set_FooterArray_NULL(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ShowReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setReportHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportConfig(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AddHeader(ByVal ParamArray Args() As Object)
        ' Last of the clearing forwarders. Like the others, calling it after a list has set its
        ' labels would blank them again, so it belongs before the fill.
        ClearReportLabels(Args)
    End Sub

    ' The saved column widths of the list named ReportName.
    Private Sub ReloadMastListSetting(ByVal ReportName As String, ByVal MastList As ListView)
        ' Every Sub in this group passes the report name and list to LoadColumnWidths. Both
        ' loaders clear and re-add their columns with fixed widths, so widths loaded before a load
        ' are replaced and must be applied after it to hold.
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListSize(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewFromDB(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ResizeListViewColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyListSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setcol(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetTranListColumnsPreference(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Listctrlwidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CalcHeight(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Fillin_Listview_Column_position(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListViewSortSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MastList_Header_Footer(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Sort_ListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub PopulateHiddenColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetDefaultCompanyFont(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GridCaption(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub EnumRegisteryValue(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub addHighLight(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListViewSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyListColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ResetListViewColumnNo(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub modGetSetUserColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadItemColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub UpdateColPositions(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FitColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetppReportLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub KeepColumnIndex(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FormatReportListLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ShowHeadersInListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewCaptions(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadReportHeaderNew(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub UpdateMasterListItem(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ShowReportColumnHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetLVColumn4Sorting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AdjustColumnOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadLvwColumnOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub DisableListHandler(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub getLvWidths(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetUserColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadApperance(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ShowListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub List_ColumnHdr(ByVal ReportName As String, ByVal MastList As ListView)
        ' Last of the width forwarders. It relies on the columns already existing in MastList when
        ' it is called.
        LoadColumnWidths(ReportName, MastList)
    End Sub

    Private Sub AddExcelColumnHeading(ByVal MastList As ListView)
        ' Each Sub in this group calls ApplyListViewStyle on the list. The loaders set View,
        ' GridLines and FullRowSelect themselves after adding columns.
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setColumnsCollection(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub listview_Heading_Add(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetColumnsInListView(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetColumnsOrder(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetColumnSortProperties(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub EnableColumnSorting(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub

    ' A row's cells readied before the list adds the row.
    Private Sub AddItemRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        ' Each Sub in this group passes the list and the cell values to FillListValues. The
        ' loaders instead build each ListViewItem themselves from Str and add it directly.
        FillListValues(MastList, Cells)
    End Sub
    Private Sub PrintItemtoGrid(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddItemsToList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddNewRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub InsertDataInListNew(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub DrennLevel(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub addMasterListItem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub

    Private Function populateSummaryData(ByVal MastList As ListView, ByVal Totals() As String) As String()
        ' Both names return ShowListTotal's string array for the list and the running totals, such
        ' as the Throw_Total_Footer array the loaders fill.
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function ShowValueOnFooterNew(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function

    ' The series settings, item group settings and parent group the lists read without naming
    ' the instance.
    Private Function LoadVoucherSeriesConfig(ByVal SeriesCode As Long, Optional ByVal SkipTo As String = "", Optional ByVal CurrentYear As Integer = 0) As ConfigurationInfo.udtVoucherSeriesConfig
        ' Forwards to the configuration object held in AppGlobals, keeping the defaults of "" for
        ' SkipTo and 0 for CurrentYear when the caller leaves them out.
        Return AppGlobals.Configuration.LoadVoucherSeriesConfig(SeriesCode, SkipTo, CurrentYear)
    End Function
    Private Function LoadItemGrpMaster(ByVal Master_Code As Long) As MasterConfig.udtMasterItemGrp
        ' Reads the item group settings through AppGlobals.MasterSettings for the given master
        ' code.
        Return AppGlobals.MasterSettings.LoadItemGrpMaster(Master_Code)
    End Function
    Private Function MasterCode2ParGrpCode(ByVal Master_Code As Long) As Long
        ' Resolves the parent group code through AppGlobals.MasterData, the same object the
        ' loaders use to turn series names into codes.
        Return AppGlobals.MasterData.MasterCode2ParGrpCode(Master_Code)
    End Function
    Private Function BranchSeriesList(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        ' Returns GetBranchSeriesCodes' text for the branch name, read as a group when IsGroup is
        ' True.
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function

    ''' <summary>
    ''' The condition that keeps a list to the masters picked for it: with accounts (master type
    ''' 2), items (6) or material centres (11) picked, " and Prefix.code in (codes) " on the
    ''' master1 alias the caller names; "" when none of that type is picked.
    ''' </summary>
    Private Function fnMasterFilter(ByVal MasterType As Integer, ByVal Prefix As String) As String
        Dim Codes As String = ""
        ' The three cases read three different AppGlobals lists; any other master type leaves
        ' Codes empty and so gets "".
        Select Case MasterType
            Case MasterConfig.eMasterType.Account : Codes = AppGlobals.TempSelectedAccount
            Case MasterConfig.eMasterType.Item : Codes = AppGlobals.TempSelectedItem
            Case MasterConfig.eMasterType.Material_Center : Codes = AppGlobals.TempSelectedMC
        End Select
        ' Codes & "" turns Nothing into "", so an unset list counts as nothing picked. Example:
        ' TempSelectedItem "12,15" with Prefix "m." gives " and m.code in (12,15) ". The prefix is
        ' joined directly to "code", so it must carry its own dot.
        If Trim(Codes & "") = "" Then Return ""
        Return " and " & Prefix & "code in (" & Codes & ") "
    End Function
    Private Function cs(ByVal MasterType As Integer, ByVal Prefix As String) As String
        ' Forwards both arguments to fnMasterFilter and returns its condition text unchanged.
        Return fnMasterFilter(MasterType, Prefix)
    End Function

    ' The codes the lists compare voucher fields with: the voucher types of the internal challans
    ' and production, the issue modes of MatIssRecType and the receipt modes of AdjRecType (46 is
    ' the stock transfer mode loadIntChallanInList names; the process transfer mode follows it).
    Private Enum SOURCEFORMTYPE
        ''' <summary>
        ''' These enums are Private, so only members of ReportTransactionList can name them. Two of
        ''' them take their values from GlobalConstant, so those follow any change made there.
        ''' </summary>
        frmintChallanOUT = GlobalConstant.INTERNAL_CHALLAN_OUT
        frmintChallanin = GlobalConstant.INTERNAL_CHALLAN_IN
    End Enum
    Private Enum BillPrefixes
        ProductionVoucher = GlobalConstant.PRODUCTION
    End Enum
    Private Enum MIRECTYPE
        ''' <summary>
        ''' Fixed values that voucher fields are compared with; changing them changes which rows
        ''' match.
        ''' </summary>
        JobIssue = 18
        Consumption = 19
    End Enum
    Private Enum adjrectype
        ''' <summary>
        ''' ProcessTransfer is given its own value, one above StockTransfer, rather than relying on
        ''' automatic numbering.
        ''' </summary>
        StockTransfer = 46
        ProcessTransfer = 47
    End Enum
#End Region

End Class
