' Builds an inventory day book in a ListView from one SQL query over tran2, then adds detail rows
' for each line from further queries. The filter flags first decide which columns exist. The row
' loop must then write cells in that same order, moving the shared index tmpFieldcnt through the
' reused array subitemarr so that each value lands under its own header. Quantity and amount cells
' show absolute values, while Throw_Total_Footer adds up the signed values at the same index; at
' the end those sums go to Display_TotalFooter, whose result replaces the array. The normal end,
' an abort and the early refresh exit all finish at label M1, which ends the list update and
' leaves the abort flag raised.
Imports System.Windows.Forms.Control
Imports System.Windows.Forms
Imports ADODB
Partial Public Class InvRepModule
    ''' <summary>
    ''' Fills MastList with the inventory day book for the dates in ReportFilters(0) and
    ''' ReportFilters(1). It adds one row per item line of tran2, optional detail rows under each,
    ''' and net totals in Throw_Total_Footer. ReportFilters slots read here are: 2 and 3, master1
    ''' column names spliced into the select for party and item name; 4 = "Y" for prices and amount;
    ''' 5 narrations; 6 optional fields and transport; 7 serial, 8 batch, 9 parameter and 10 MRP
    ''' details; 11 the MC column; 12 approval marking; 13 the transfer filter; 14 the unit mode.
    ''' AppGlobals.reportAbort must be False on entry. This method only ever sets it True, and the
    ''' row loop stops at the first row when it is set.
    ''' </summary>
    Public Sub loadInventoryDayBook(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' OptFld on this structure decides how many optional columns Op1 to OpN there are. The
        ' header block adds N columns and the row block reads op1 to opN, so both read this one
        ' field and must agree. A value outside 1 to 20 adds no Op column and fills no Op cell.
        Dim OptFieldConfig As ConfigurationInfo.udtVoucherSeriesConfig
        ' One-based count of the rows handled so far. Each row divides it by the main recordset's
        ' RecordCount to set the progress bar, so it equals RecordCount on the last row and the
        ' bar reaches 100 there.
        Dim tmpPrgBarCnt As Long
        ' Running cell index into subitemarr. Each fill step writes at the current index and then
        ' adds one, so on a main row the Nth value written appears in column N. This holds only
        ' while every optional block in the loop tests the same filter as the matching header
        ' block. The same index also picks the Throw_Total_Footer slot for each running total, so
        ' totals sit under their columns.
        Dim tmpFieldcnt As Integer
        ' Holds 1 when the approval marker column takes column 0, else 0. Detail rows start
        ' writing at 4 plus this value, which is the Item Details column when MC is off and the MC
        ' column when MC is on.
        Dim tmpFieldEndPosition As Integer
        ' vchcode of the main row listed just before. A row whose vchcode equals it is treated as
        ' a further line of the same voucher, so it gets blank date, type and number cells instead
        ' of a new header.
        Dim prevvchcode

        ' Sub-unit rate shown in the Price (Sub) column: amount divided by sub quantity, with the
        ' sign removed.
        Dim sumOfReverse As Double
        Dim SumOfAmount As Double


        ' When the refresh box is ticked and an earlier call already set ReportReload, nothing is
        ' rebuilt. The existing items and columns stay, the abort and enter flags are raised, the
        ' progress bar is hidden and control jumps straight to the cleanup at M1.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo M1
        End If
        ' Set before the build starts, so a later call made while RefreshReport is checked takes
        ' the early exit above, until the caller clears this flag again.
        ReportReload = True

        LableHading.Text = "Inventory Day Book"
        ' Both items and columns are cleared because the column set is rebuilt from the current
        ' filters, and the row code writes cells by position into whatever columns exist.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Runs before any column or total is built, with Throw_Total_Footer passed in. The totals
        ' added later start from whatever this call leaves in the array, and the loop treats a
        ' blank slot as zero.
        Erase_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        'code for branch filter
        Dim CmpCondition As String
        ' Branch clause shared by the main query and the narration query. "ALL" leaves it empty.
        ' For a named branch, group mode "ONE" passes False and "GROUP" passes True to
        ' GetFormatedString to build the seriescode list. Any other group value also leaves the
        ' clause empty, so every series is included.
        CmpCondition = ""
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                CmpCondition = CmpCondition & " and seriescode in (" & GetFormatedString(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                CmpCondition = CmpCondition & " and seriescode in (" & GetFormatedString(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        tmpFieldEndPosition = 0
        ' The narrow unnamed first column holds the "*" marker for vouchers waiting for approval.
        ' Adding it shifts every later column right by one, and tmpFieldEndPosition records that
        ' shift for the detail rows.
        If ReportFilters(12) = "Y" Then
            ' 15 pixels is enough for the single marker character; no title is given.
            MastList.Columns.Add("", 15, HorizontalAlignment.Left)
            tmpFieldEndPosition = 1
        End If

        ' Unit column groups to show. Main is on by default, so "Main" and any unit mode not
        ' handled below give the main group only.
        Dim chkMainUnit As Boolean = True
        Dim chkAltUnit As Boolean = False
        Dim chkSubUnit As Boolean = False

        ' "All" keeps Main and adds Alternate and Sub only when the inventory settings enable
        ' them. Example: AltUnit True and SubUnit False give the Main and Alt groups. "Alternate"
        ' or "Sub" on its own replaces Main with that single group.
        If ReportFilters(14) = "All" Then
            If InventorySettings.AltUnit = True Then chkAltUnit = True
            If InventorySettings.SubUnit = True Then chkSubUnit = True
        ElseIf ReportFilters(14) = "Main" Then
            chkMainUnit = True
        ElseIf ReportFilters(14) = "Alternate" Then
            chkAltUnit = True
            chkMainUnit = False
        ElseIf ReportFilters(14) = "Sub" Then
            chkSubUnit = True
            chkMainUnit = False
        End If

        ' Fixed columns. Their order, plus the optional MC column, must match the order in which
        ' the row loop writes cells: date, type, number, particulars, then MC, then item.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch/Bill No", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Particulars", 330, HorizontalAlignment.Left)
        ' MC sits between Particulars and Item Details. Turning it on moves the item, quantity,
        ' price and amount columns one place to the right, and the row code follows by advancing
        ' its index for the MC cell.
        If ReportFilters(11) = "Y" Then MastList.Columns.Add("MC", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)


        ' Each enabled unit group adds Qty and Unit, plus Price when prices are on, in the order
        ' Main, Alt, Sub. Example: marker off, MC off, Main only and prices on give Date, Type,
        ' Vch/Bill No, Particulars, Item Details, Qty, Unit, Price and Amount at indices 0 to 8.
        ' With the marker and MC both on, the same columns sit at 0 to 10.
        If chkMainUnit = True Then
            MastList.Columns.Add("Qty. (Main)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Main)", 120, HorizontalAlignment.Left)
            If ReportFilters(4) = "Y" Then MastList.Columns.Add("Price (Main)", 100, HorizontalAlignment.Right)
        End If
        If chkAltUnit = True Then
            MastList.Columns.Add("Qty. (Alt)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Alt)", 120, HorizontalAlignment.Left)
            If ReportFilters(4) = "Y" Then MastList.Columns.Add("Price (Alt)", 100, HorizontalAlignment.Right)
        End If
        If chkSubUnit = True Then
            MastList.Columns.Add("Qty. (Sub)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Sub)", 120, HorizontalAlignment.Left)
            If ReportFilters(4) = "Y" Then MastList.Columns.Add("Price (Sub)", 100, HorizontalAlignment.Right)
        End If
        ' One Amount column after all unit groups. The row loop writes an amount cell only when
        ' prices are on, which keeps the two in step.
        If ReportFilters(4) = "Y" Then MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
        't1.v158
        If ReportFilters(6) = "Y" Then
            ' OptFld value N adds Op1 through OpN, right aligned, after Amount. Each branch
            ' repeats the one before it and adds one more column, up to 20.
            If OptFieldConfig.OptFld = 1 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 2 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 3 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 4 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 5 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 6 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 7 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 8 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 9 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 10 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 11 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 12 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 13 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 14 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 15 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 16 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 17 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 18 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 19 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
            ElseIf OptFieldConfig.OptFld = 20 Then
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
            End If
        End If

        ' Called once, after every column for this run exists, so it works on the final column
        ' set.
        MastListViewColumnReDesign(MastList)

        ' The Details view is needed for the columns and subitems to appear as a grid. Grid lines
        ' and full-row selection only affect how the rows look and are picked.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Called again with the same arguments after the columns are set up, and before the period
        ' header is written into Lbl_Header4.
        Erase_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The header shows the filter period. Companies set to BS dates get getDateinStrBS text;
        ' the others get day-month-year separated by dashes.
        If AppGlobals.Comp_CompanyDateType = CompBsDate Then
            Lbl_Header4.Text = "From : " & getDateinStrBS(CDate(ReportFilters(0))) & " To : " & getDateinStrBS(CDate(ReportFilters(1)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        ' Cells of one row, indices 0 to 35. The same array is reused for every main and detail
        ' row, and only the slots that are explicitly written or cleared change from one row to
        ' the next.
        Dim subitemarr(35) As String
        ' Stops repainting while rows are added. The matching EndUpdate is at M1, which the normal
        ' end and each abort jump reach.
        MastList.BeginUpdate()

        SelectListviewForMultipleGridLines("InventoryDayBook", MastList)
        Dim lvi As ListViewItem
        'ReportFilters(13) is for "Without Transfer Transaction Details" Filters
        Dim sqlstr, Tranqry, tmpQueryVatA, AddQuery As String
        ' When filter 13 is "Y", only vchtype -99 is excluded, so the listed types 12, 13, 26 to
        ' 32, 36 and 39 stay in. Otherwise they are all excluded, except that 39 stays in when the
        ' job work transfer quantity setting is on.
        If ReportFilters(13) = "Y" Then
            Tranqry = " vchtype not in(-99) "
        Else

            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                Tranqry = " vchtype not in(12,13,26,27,28,29,30,31,32,36) "
            Else
                Tranqry = " vchtype not in(12,13,26,27,28,29,30,31,32,39,36) "
            End If

        End If
        ' The outer select wraps a derived table so that the approval filter added below can test
        ' v.vchcode. Each tran2 line brings its tran1 approval values, the item, MC and party
        ' names, the unit names and quantities for the three unit levels, the prices and the
        ' amount, all under the names the loop reads.
        sqlstr = " select * from (select srno,seriescode,dated,vchtype,vchcode,vchno, mastercode1,mastercode2,"
        sqlstr = sqlstr & " (select v40 from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype) as vchaproval,"
        sqlstr = sqlstr & " (select ApprovalStatus from tran1 where vchcode = tran2.vchcode and vchtype = tran2.vchtype) as vchaproval1,"
        ' ReportFilters(3) here and ReportFilters(2) below are spliced in as column names of
        ' master1, so they must hold valid column names, not values.
        sqlstr = sqlstr & " (select " & ReportFilters(3) & " from master1 as m where m.code=tran2.mastercode1) as Iname,"
        sqlstr = sqlstr & " (select Name from master1 as m where m.code=tran2.mastercode2) as mcname,  "
        sqlstr = sqlstr & " (select " & ReportFilters(2) & " from master1 as m where m.code=tran2.v80)as party,"
        sqlstr = sqlstr & " (select name from master1 where code=tran2.v4) as unit,(select name from master1 where code=tran2.v7) as aunit,(select name from master1 where code=tran2.v10) as sunit, v145 as qty, v146 as aqty, v147 as sqty,v2 as price,v6 as aprice, v9 as sprice, " & _
        " v151 as amount"

        ' Drops vouchers whose tran1 record matches the exclusion list. In SQL, AND binds tighter
        ' than OR. So a voucher is dropped when it has adjrectype 25, 8 or 10 together with
        ' vchtype 9, 2, 3 or 10, or when its series is one of the listed codes, whatever its type.
        sqlstr = sqlstr & " from tran2 where " & Tranqry & " and " & _
        " vchcode not in (select vchcode from tran1 where adjrectype in (25,8,10) and " & _
        " vchtype in (9,2,3,10) " & _
        " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "
        ' Both date bounds are inclusive. CmpCondition is appended here, so the branch filter
        ' applies to tran2's own seriescode.
        sqlstr = sqlstr + " and dated>= " & getDateString(CDate(ReportFilters(0)), 0, False) & " and dated<=" & getDateString(CDate(ReportFilters(1)), 0, False) & CmpCondition
        ' Only lines with trantype 1 or 1001 are listed. The closing bracket ends the derived
        ' table.
        sqlstr = sqlstr + " and trantype in (1,1001)  ) as v "

        ' Without approval marking, vouchers whose ApprovalStatus is nonzero and whose v40 is zero
        ' are left out. That is the same condition the loop tests for the "*" marker and the
        ' maroon colour when marking is on, so the two modes differ only in those vouchers.
        If ReportFilters(12) <> "Y" Then
            sqlstr = sqlstr + " where v.vchcode in (select vchcode from Tran1 where (Approvalstatus = 0 or v40 <> 0))  "
        End If

        ' Sorting by date, number and code keeps lines with the same three values next to each
        ' other. The prevvchcode test relies on this to print one header per voucher.
        sqlstr = sqlstr & " order by dated,vchno,vchcode"
        Dim rs As Recordset = New Recordset
        rs = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)

        tmpPrgBarCnt = 1
        SumOfAmount = 0
        While rs.EOF = False
            ' Tested before each row. When the flag is set, control jumps to M1 and skips the
            ' footer totals.
            If AppGlobals.reportAbort = True Then
                GoTo M1
            Else
                ' Percent done. Example: with 3 rows the value goes 33, 67, 100 as the count runs
                ' from 1 to 3, since the Double is rounded when it is stored in the integer Value.
                PrgressBar.Value = (tmpPrgBarCnt / rs.RecordCount) * 100
                tmpPrgBarCnt = tmpPrgBarCnt + 1
            End If

            ' Only slots 0 to 9 are cleared for each row. They cover the marker, date, type,
            ' number, particulars and MC positions that the continuation branch skips, or that a
            ' null MC name leaves unset.
            subitemarr(0) = ""
            subitemarr(1) = ""
            subitemarr(2) = ""
            subitemarr(3) = ""
            subitemarr(4) = ""
            subitemarr(5) = ""
            subitemarr(6) = ""
            subitemarr(7) = ""
            subitemarr(8) = ""
            subitemarr(9) = ""

            SumOfAmount = 0
            ' Every main row writes from column 0.
            tmpFieldcnt = 0
            ' The first line of a voucher gets the full header; later lines with the same vchcode
            ' get blanks in the header cells.
            If prevvchcode <> rs.Fields("vchcode").Value Then
                If ReportFilters(12) = "Y" Then 'Approval Document Filters
                    ' The marker is "*" when tran1's v40 is 0 and its ApprovalStatus is nonzero.
                    ' The index moves on in either case, so the date still lands in column 1.
                    If rs.Fields("vchaproval").Value = 0 And rs.Fields("vchaproval1").Value <> 0 Then
                        subitemarr(tmpFieldcnt) = "*"
                    End If
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
                If AppGlobals.Comp_CompanyDateType = CompBsDate Then
                    subitemarr(tmpFieldcnt) = getDateinStrBS(CDate(rs.Fields("dated").Value))
                    tmpFieldcnt = tmpFieldcnt + 1
                Else
                    subitemarr(tmpFieldcnt) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
                ' Lines with vchtype 2 show "PUR"; every other type gets its short name from
                ' Vchtype2ShortName.
                If rs.Fields("vchtype").Value = 2 Then
                    subitemarr(tmpFieldcnt) = "PUR"
                    tmpFieldcnt = tmpFieldcnt + 1
                Else
                    subitemarr(tmpFieldcnt) = MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
                'in special case of item-in-out issue no. consider, 
                subitemarr(tmpFieldcnt) = Trim(rs.Fields("vchno").Value)
                tmpFieldcnt = tmpFieldcnt + 1

                ' With no party name, type 8 lines are labelled by the sign of qty, and zero
                ' counts as generated. Example: qty -5 gives "Item Consumed". Any other type with
                ' no party gives "Unspecified".
                If Not IsDBNull(rs.Fields("party").Value) Then 'display party name id party code is 0 then display zero 
                    subitemarr(tmpFieldcnt) = rs.Fields("party").Value
                    tmpFieldcnt = tmpFieldcnt + 1
                Else
                    If rs.Fields("vchtype").Value = 8 Then 'Create for ItemConversion Item Generated & Item Consumed
                        If rs.Fields("qty").Value >= 0 Then
                            subitemarr(tmpFieldcnt) = "Item Generated"
                            tmpFieldcnt = tmpFieldcnt + 1
                        Else
                            subitemarr(tmpFieldcnt) = "Item Consumed"
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If
                    Else
                        subitemarr(tmpFieldcnt) = "Unspecified"
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If
                End If
            Else

                ' Continuation line. The marker slot is skipped without being written, since it
                ' was cleared above, and date, type and number stay blank, so only the first line
                ' of a voucher carries them.
                If ReportFilters(12) = "Y" Then 'Approval Document Filters
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
                subitemarr(tmpFieldcnt) = ""
                tmpFieldcnt = tmpFieldcnt + 1
                subitemarr(tmpFieldcnt) = ""
                tmpFieldcnt = tmpFieldcnt + 1
                subitemarr(tmpFieldcnt) = ""
                tmpFieldcnt = tmpFieldcnt + 1

                ' Type 8 lines still get their generated or consumed label here, so each line of
                ' one conversion voucher is labelled by its own qty sign. Other types leave
                ' Particulars blank.
                If rs.Fields("vchtype").Value = 8 Then 'Create for ItemConversion Item Generated & Item Consumed
                    If rs.Fields("qty").Value >= 0 Then
                        subitemarr(tmpFieldcnt) = "Item Generated"
                        tmpFieldcnt = tmpFieldcnt + 1
                    Else
                        subitemarr(tmpFieldcnt) = "Item Consumed"
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If
                Else
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                End If

            End If

            ' Updated after both branches, so the next row compares itself against this row's
            ' voucher.
            prevvchcode = rs.Fields("vchcode").Value

            'Master-1 detail 
            If ReportFilters(11) = "Y" Then
                ' A null MC name leaves the cell as it was cleared above. The index still
                ' advances, so Item Details stays in its column.
                If Not IsDBNull(rs.Fields("mcname").Value) Then 'display mcname name id mcname code is 0 then display zero 
                    subitemarr(tmpFieldcnt) = rs.Fields("mcname").Value
                End If
                tmpFieldcnt = tmpFieldcnt + 1
            End If
            ' Item name, taken from whichever master1 column ReportFilters(3) named in the query.
            subitemarr(tmpFieldcnt) = rs.Fields("Iname").Value
            tmpFieldcnt = tmpFieldcnt + 1


            'item-unit caption zero value block
            If chkMainUnit = True Then
                ' The cell shows the quantity without its sign either way, but the footer adds the
                ' signed qty, so the footer shows the net. Example: lines of +10 and -4 display 10
                ' and 4, and the footer total becomes 6.00.
                If rs.Fields("qty").Value >= 0 Then
                    subitemarr(tmpFieldcnt) = QtyToStr(rs.Fields("qty").Value, InventorySettings.QtyDecimal)
                    ' Footer slots use the same column index as subitemarr, and an empty slot
                    ' starts at 0 before the first add. Each running total is stored back as text
                    ' through CurrToStr with 2 places, whatever InventorySettings.QtyDecimal is set to.
                    If Len(Trim(Throw_Total_Footer(tmpFieldcnt))) = 0 Then Throw_Total_Footer(tmpFieldcnt) = 0
                    Throw_Total_Footer(tmpFieldcnt) = CurrToStr(CDbl(Throw_Total_Footer(tmpFieldcnt)) + CDbl(rs.Fields("qty").Value), 2)
                    tmpFieldcnt = tmpFieldcnt + 1
                Else
                    subitemarr(tmpFieldcnt) = QtyToStr((rs.Fields("qty").Value * -1), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmpFieldcnt))) = 0 Then Throw_Total_Footer(tmpFieldcnt) = 0
                    Throw_Total_Footer(tmpFieldcnt) = CurrToStr(CDbl(Throw_Total_Footer(tmpFieldcnt)) + CDbl(rs.Fields("qty").Value), 2)
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
                ' The unit cell is written only when a name is present. The index advances
                ' regardless, so Price stays under its header.
                If Not IsDBNull(rs.Fields("unit").Value) Then
                    subitemarr(tmpFieldcnt) = rs.Fields("unit").Value
                End If
                tmpFieldcnt = tmpFieldcnt + 1

                If ReportFilters(4) = "Y" Then
                    ' Main price, with the number of decimals taken from ItemPriceDecimal.
                    subitemarr(tmpFieldcnt) = CurrToStr(rs.Fields("price").Value, InventorySettings.ItemPriceDecimal)
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
            End If
            If chkAltUnit = True Then
                ' The sign test uses the main qty, not aqty. So aqty is printed as it is when qty
                ' is zero or more, and negated otherwise. The footer adds aqty unchanged.
                If rs.Fields("qty").Value >= 0 Then
                    subitemarr(tmpFieldcnt) = QtyToStr(rs.Fields("aqty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmpFieldcnt))) = 0 Then Throw_Total_Footer(tmpFieldcnt) = 0
                    Throw_Total_Footer(tmpFieldcnt) = CurrToStr(CDbl(Throw_Total_Footer(tmpFieldcnt)) + CDbl(rs.Fields("aqty").Value), 2)
                    tmpFieldcnt = tmpFieldcnt + 1
                Else
                    subitemarr(tmpFieldcnt) = QtyToStr((rs.Fields("aqty").Value * -1), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmpFieldcnt))) = 0 Then Throw_Total_Footer(tmpFieldcnt) = 0
                    Throw_Total_Footer(tmpFieldcnt) = CurrToStr(CDbl(Throw_Total_Footer(tmpFieldcnt)) + CDbl(rs.Fields("aqty").Value), 2)
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
                ' Same rule as the main unit: the name is written only when present, and the index
                ' always advances.
                If Not IsDBNull(rs.Fields("aunit").Value) Then
                    subitemarr(tmpFieldcnt) = rs.Fields("aunit").Value
                End If
                tmpFieldcnt = tmpFieldcnt + 1

                If ReportFilters(4) = "Y" Then
                    ' Alternate price, with the same decimals as the main price.
                    subitemarr(tmpFieldcnt) = CurrToStr(rs.Fields("aprice").Value, InventorySettings.ItemPriceDecimal)
                    tmpFieldcnt = tmpFieldcnt + 1
                End If

            End If

            'sub unit qty
            sumOfReverse = (rs.Fields("amount").Value) / rs.Fields("sqty").Value 'sumOfReverse is the sum of rate of sub-unit
            If sumOfReverse < 0 Then
                sumOfReverse = -1 * sumOfReverse
            End If

            If chkSubUnit = True Then
                ' Unlike the Alt group, the sign test here uses sqty itself. The cell shows sqty
                ' without its sign, while the footer adds the signed value.
                If rs.Fields("sqty").Value >= 0 Then
                    subitemarr(tmpFieldcnt) = QtyToStr(rs.Fields("sqty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmpFieldcnt))) = 0 Then Throw_Total_Footer(tmpFieldcnt) = 0
                    Throw_Total_Footer(tmpFieldcnt) = CurrToStr(CDbl(Throw_Total_Footer(tmpFieldcnt)) + CDbl(rs.Fields("sqty").Value), 2)
                    tmpFieldcnt = tmpFieldcnt + 1
                Else
                    subitemarr(tmpFieldcnt) = QtyToStr((rs.Fields("sqty").Value * -1), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmpFieldcnt))) = 0 Then Throw_Total_Footer(tmpFieldcnt) = 0
                    Throw_Total_Footer(tmpFieldcnt) = CurrToStr(CDbl(Throw_Total_Footer(tmpFieldcnt)) + CDbl(rs.Fields("sqty").Value), 2)
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
                If Not IsDBNull(rs.Fields("sunit").Value) Then
                    subitemarr(tmpFieldcnt) = rs.Fields("sunit").Value
                End If
                tmpFieldcnt = tmpFieldcnt + 1

                If ReportFilters(4) = "Y" Then
                    ' The sub price is the derived rate, not the sprice column from the query.
                    subitemarr(tmpFieldcnt) = CurrToStr(sumOfReverse, InventorySettings.ItemPriceDecimal)
                    tmpFieldcnt = tmpFieldcnt + 1
                End If
            End If

            ' Amount is shown without its sign, using the company's currency decimals, and added
            ' to the footer with its sign. Example: lines of 500 and -200 display 500 and 200, and
            ' the footer holds 300.00. With prices off no amount cell is written, which matches
            ' the missing column.
            If ReportFilters(4) = "Y" And rs.Fields("amount").Value >= 0 Then
                subitemarr(tmpFieldcnt) = CurrToStr(rs.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(tmpFieldcnt))) = 0 Then Throw_Total_Footer(tmpFieldcnt) = 0
                Throw_Total_Footer(tmpFieldcnt) = CurrToStr(CDbl(Throw_Total_Footer(tmpFieldcnt)) + CDbl(rs.Fields("amount").Value), 2)
                tmpFieldcnt = tmpFieldcnt + 1
            ElseIf ReportFilters(4) = "Y" And rs.Fields("amount").Value < 0 Then
                subitemarr(tmpFieldcnt) = CurrToStr(rs.Fields("amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(tmpFieldcnt))) = 0 Then Throw_Total_Footer(tmpFieldcnt) = 0
                Throw_Total_Footer(tmpFieldcnt) = CurrToStr(CDbl(Throw_Total_Footer(tmpFieldcnt)) + CDbl(rs.Fields("amount").Value), 2)
                tmpFieldcnt = tmpFieldcnt + 1
            End If

            'Master-1 Optional programming v.158
            If ReportFilters(6) = "Y" Then
                ' One query runs per tran2 line, so every line of a voucher repeats that voucher's
                ' optional values. When no record comes back, no Op cell is written and the index
                ' does not advance.
                AddQuery = "select * from vchotherinfo where vchcode=" & rs.Fields("vchcode").Value & ""
                Dim rs1 As Recordset = New Recordset
                rs1 = QueryExecutor.RunSqlQueryReturn(AddQuery, 1)

                If rs1.RecordCount > 0 Then
                    ' The branch for OptFld N reads op1 to opN from the first record, in order,
                    ' into the cells after Amount. This matches the N headers added earlier.
                    If OptFieldConfig.OptFld = 1 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 2 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 3 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 4 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 5 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 6 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 7 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 8 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 9 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 10 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 11 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 12 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 13 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op13").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 14 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op13").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op14").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 15 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op13").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op14").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op15").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 16 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op13").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op14").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op15").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op16").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 17 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op13").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op14").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op15").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op16").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op17").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 18 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op13").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op14").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op15").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op16").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op17").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op18").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 19 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op13").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op14").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op15").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op16").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op17").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op18").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op19").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    ElseIf OptFieldConfig.OptFld = 20 Then
                        subitemarr(tmpFieldcnt) = rs1.Fields("op1").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op2").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op3").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op4").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op5").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op6").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op7").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op8").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op9").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op10").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op11").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op12").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op13").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op14").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op15").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op16").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op17").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op18").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op19").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = rs1.Fields("op20").Value
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If
                End If
            End If

            ' Called with the filled array and the voucher code, before the row item is built from
            ' that same array.
            Call AddLvwItemBS(MastList, subitemarr, rs.Fields("Vchcode").Value, 1, 1, 1, 0)
            ' The item takes every slot of subitemarr as a cell, including slots beyond the last
            ' column.
            lvi = New ListViewItem(subitemarr)
            ' The tag reads "vchcode;vchtype;seriescode;" with a trailing semicolon. Transport,
            ' serial, batch, parameter and MRP rows below carry the same tag. Narration rows and
            ' the green section headings carry none.
            lvi.Tag = rs.Fields("VchCode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("seriescode").Value & ";"
            'Approval Document Filters
            If ReportFilters(12) = "Y" And rs.Fields("vchaproval").Value = 0 And rs.Fields("vchaproval1").Value <> 0 Then
                lvi.ForeColor = Color.Maroon
            End If

            MastList.Items.Add(lvi)

            ' Narration rows are added after every item line, not once per voucher, because this
            ' block runs for each tran2 row.
            If ReportFilters(5) = "Y" Then
                'Master-1 narration display ReportFilters(11)
                Dim tmpQueryA1 As String
                ' Reads every tran1 record with this voucher code inside the branch clause. Each
                ' record gives at most one narration row.
                tmpQueryA1 = "select Narration1,Narration2 from tran1 where vchcode=" & rs.Fields("vchcode").Value & " " & CmpCondition
                Dim rs0 As Recordset = New Recordset
                rs0 = QueryExecutor.RunSqlQueryReturn(tmpQueryA1, 1)
                If rs0.RecordCount > 0 Then
                    Do While rs0.EOF = False
                        ' The abort flag is also tested between narration records, and it jumps to
                        ' M1 just as the main loop does.
                        If AppGlobals.reportAbort = True Then
                            GoTo M1
                        End If

                        ' Detail text goes into the Item Details column: index 4 plus the marker
                        ' offset, with an empty MC cell written first when MC is shown. Example:
                        ' marker and MC both on give a blank MC cell at 5 and the text at 6.
                        tmpFieldcnt = 4 + tmpFieldEndPosition

                        ' Clears the marker, date, type, number and particulars positions, so
                        ' detail rows show no voucher header.
                        subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                        If ReportFilters(11) = "Y" Then
                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If
                        ' The two narration fields are joined with one space.
                        subitemarr(tmpFieldcnt) = rs0.Fields("Narration1").Value & " " & rs0.Fields("Narration2").Value
                        tmpFieldcnt = tmpFieldcnt + 1

                        ' Four blank cells follow the text, the same pattern used by every detail
                        ' row below.
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1

                        ' A record whose two narrations are blank after trimming adds no row, so
                        ' vouchers with no narration show nothing extra.
                        If Len(Trim(rs0.Fields("Narration1").Value & rs0.Fields("Narration2").Value)) > 0 Then
                            lvi = New ListViewItem(subitemarr)
                            ' Chocolate marks detail rows; green marks the section headings below.
                            lvi.ForeColor = Color.Chocolate
                            MastList.Items.Add(lvi)
                        End If
                        rs0.MoveNext()
                    Loop
                End If
            End If

            'transport x51
            If ReportFilters(6) = "Y" Then
                ' Transport records with TransactionType 1 for this voucher. This block shares
                ' filter 6 with the optional fields, so both appear or neither does.
                AddQuery = "select grno,transport,Vechile,station,dated,vchno,vchcode from VchTransport where vchcode=" & rs.Fields("vchcode").Value & " and TransactionType=1 "
                Dim rs1 As Recordset = New Recordset
                rs1 = QueryExecutor.RunSqlQueryReturn(AddQuery, 1)

                '***** Transport Details *****
                If rs1.RecordCount > 0 Then

                    ' A green, untagged heading row comes before the records, and only when there
                    ' is at least one.
                    tmpFieldcnt = 4 + tmpFieldEndPosition

                    subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                    If ReportFilters(11) = "Y" Then
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If
                    subitemarr(tmpFieldcnt) = "*****Transport Detail*****"
                    tmpFieldcnt = tmpFieldcnt + 1

                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    lvi = New ListViewItem(subitemarr)
                    lvi.ForeColor = Color.Green
                    MastList.Items.Add(lvi)

                End If

                ' One chocolate row per transport record. The GR number, transport, vehicle and
                ' station each follow their label, with Space(5) padding between fields. When no
                ' record exists, the loop does not run.
                Do While rs1.EOF = False

                    tmpFieldcnt = 4 + tmpFieldEndPosition

                    subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                    If ReportFilters(11) = "Y" Then
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If
                    subitemarr(tmpFieldcnt) = "GR/RRNo. :" & rs1.Fields("grno").Value & " " & Space(5) & " " & "Transport :" & rs1.Fields("transport").Value & " " & Space(5) & " " & "Vehicle No. :" & rs1.Fields("Vechile").Value & " " & Space(5) & " " & "Station :" & rs1.Fields("station").Value
                    tmpFieldcnt = tmpFieldcnt + 1

                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1


                    lvi = New ListViewItem(subitemarr)
                    lvi.ForeColor = Color.Chocolate
                    lvi.Tag = rs.Fields("VchCode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("seriescode").Value & ";"
                    MastList.Items.Add(lvi)

                    rs1.MoveNext()
                Loop
            End If
            'transport x51
            'serial no. Wise details
            If ReportFilters(7) = "Y" Then
                ' Serial details for this item, voucher type and voucher code. The exclusion here
                ' covers adjrectype 25 or 8 with vchtype 9 or 2, or the listed series. That is a
                ' narrower set than the main query's, which also includes adjrectype 10 and
                ' vchtypes 3 and 10.
                tmpQueryVatA = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rs.Fields("mastercode1").Value & " and vchtype=" & rs.Fields("vchtype").Value & " and vchcode=" & rs.Fields("vchcode").Value & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & _
                " vchtype in (9,2) " & _
                " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))  "

                ' Without approval marking, only records whose PostApprovalStatus is nonzero are
                ' shown. The same flag drives the main query's approval filter.
                If ReportFilters(12) <> "Y" Then
                    tmpQueryVatA = tmpQueryVatA & " and PostApprovalStatus <> 0 "
                End If
                ' The same inclusive date bounds as the main query.
                tmpQueryVatA = tmpQueryVatA & " and dated>= " & getDateString(CDate(ReportFilters(0)), 0, False) & " and dated<=" & getDateString(CDate(ReportFilters(1)), 0, False)
                Dim rs0 As Recordset = New Recordset
                rs0 = QueryExecutor.RunSqlQueryReturn(tmpQueryVatA, 1)
                ' The green heading is added only when the query returned records.
                If rs0.RecordCount > 0 Then

                    tmpFieldcnt = 4 + tmpFieldEndPosition

                    subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                    If ReportFilters(11) = "Y" Then
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If
                    subitemarr(tmpFieldcnt) = "***** serial no. wise details *****"
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    lvi = New ListViewItem(subitemarr)
                    lvi.ForeColor = Color.Green
                    MastList.Items.Add(lvi)

                End If

                Do While rs0.EOF = False


                    ' Records with vchtype 0 produce no row, though they still count toward
                    ' whether the heading appears.
                    If rs0.Fields("vchtype").Value <> 0 Then
                        tmpFieldcnt = 4 + tmpFieldEndPosition

                        subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""
                        If ReportFilters(11) = "Y" Then
                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If
                        ' After the serial number come the quantity and, when prices are on, v3,
                        ' both without sign and to 2 decimals. Example: mainqty -3 prints as 3.00.
                        If rs0.Fields("mainqty").Value >= 0 Then
                            If ReportFilters(4) = "Y" Then
                                subitemarr(tmpFieldcnt) = rs0.Fields("serialno").Value & " " & Space(5) & " " & CurrToStr(rs0.Fields("mainqty").Value, 2) & " " & Space(5) & " " & CurrToStr(rs0.Fields("v3").Value, 2)
                            Else
                                subitemarr(tmpFieldcnt) = rs0.Fields("serialno").Value & " " & Space(5) & " " & CurrToStr(rs0.Fields("mainqty").Value, 2)
                            End If
                            tmpFieldcnt = tmpFieldcnt + 1
                        Else
                            If ReportFilters(4) = "Y" Then
                                subitemarr(tmpFieldcnt) = rs0.Fields("serialno").Value & " " & Space(5) & " " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2) & " " & Space(5) & " " & CurrToStr((rs0.Fields("v3").Value) * -1, 2)
                            Else
                                subitemarr(tmpFieldcnt) = rs0.Fields("serialno").Value & " " & Space(5) & " " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2)
                            End If
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1

                        lvi = New ListViewItem(subitemarr)
                        lvi.ForeColor = Color.Chocolate
                        ' Tagged with the parent line's voucher values, like the main row.
                        lvi.Tag = rs.Fields("VchCode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("seriescode").Value & ";"
                        MastList.Items.Add(lvi)
                    End If

                    rs0.MoveNext()

                Loop
            End If
            'serial no. Wise details

            'Batch No. Wise details
            If ReportFilters(8) = "Y" Then
                ' Batch details are matched on mastercode2 equal to this line's item code. They
                ' follow the same narrower exclusion, approval and date rules as the serial block.
                tmpQueryVatA = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rs.Fields("mastercode1").Value & " and vchtype=" & rs.Fields("vchtype").Value & " and vchcode=" & rs.Fields("vchcode").Value & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & _
                " vchtype in (9,2) " & _
                " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
                If ReportFilters(12) <> "Y" Then
                    tmpQueryVatA = tmpQueryVatA & " and PostApprovalStatus <> 0 "
                End If
                tmpQueryVatA = tmpQueryVatA & "   and dated>= " & getDateString(CDate(ReportFilters(0)), 0, False) & " and dated<=" & getDateString(CDate(ReportFilters(1)), 0, False)
                Dim rs0 As Recordset = New Recordset
                rs0 = QueryExecutor.RunSqlQueryReturn(tmpQueryVatA, 1)
                ' Green heading only when batch records exist.
                If rs0.RecordCount > 0 Then

                    tmpFieldcnt = 4 + tmpFieldEndPosition

                    subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""
                    If ReportFilters(11) = "Y" Then
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If
                    subitemarr(tmpFieldcnt) = "***** Batch no. wise details *****"
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    lvi = New ListViewItem(subitemarr)
                    lvi.ForeColor = Color.Green
                    MastList.Items.Add(lvi)

                End If

                Do While rs0.EOF = False

                    ' As in the serial block, records with vchtype 0 are skipped.
                    If rs0.Fields("vchtype").Value <> 0 Then
                        tmpFieldcnt = 4 + tmpFieldEndPosition

                        subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""
                        If ReportFilters(11) = "Y" Then
                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If
                        ' Same layout as the serial rows: batch number, then the quantity and,
                        ' when prices are on, v3, each without sign and to 2 decimals.
                        If rs0.Fields("mainqty").Value >= 0 Then

                            If ReportFilters(4) = "Y" Then
                                subitemarr(tmpFieldcnt) = rs0.Fields("batchno").Value & " " & Space(5) & " " & CurrToStr(rs0.Fields("mainqty").Value, 2) & " " & Space(5) & " " & CurrToStr(rs0.Fields("v3").Value, 2)
                            Else
                                subitemarr(tmpFieldcnt) = rs0.Fields("batchno").Value & " " & Space(5) & " " & CurrToStr(rs0.Fields("mainqty").Value, 2)
                            End If
                            tmpFieldcnt = tmpFieldcnt + 1
                        Else
                            If ReportFilters(4) = "Y" Then
                                subitemarr(tmpFieldcnt) = rs0.Fields("batchno").Value & " " & Space(5) & " " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2) & " " & Space(5) & " " & CurrToStr((rs0.Fields("v3").Value) * -1, 2)
                            Else
                                subitemarr(tmpFieldcnt) = rs0.Fields("batchno").Value & " " & Space(5) & " " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2)
                            End If
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1

                        lvi = New ListViewItem(subitemarr)
                        lvi.ForeColor = Color.Chocolate

                        lvi.Tag = rs.Fields("VchCode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("seriescode").Value & ";"
                        MastList.Items.Add(lvi)
                    End If
                    rs0.MoveNext()
                Loop
            End If
            'Parameter Wise details
            If ReportFilters(9) = "Y" Then
                ' The parameter layout comes from the item's group. ParameterConfigType 0 uses the
                ' configuration stored under itemgrpcode -1; any other type uses the configuration
                ' of the item's parent group.
                Dim tmpVQA As String
                Dim tmpItemGroup As MasterConfig.udtMasterItemGrp
                'v.199 start
                tmpItemGroup = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rs.Fields("mastercode1").Value))
                If tmpItemGroup.ParameterConfigType = 0 Then
                    tmpVQA = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    tmpVQA = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & _
                    "select parentgrp from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")"
                End If
                'v.199 ended

                Dim rs11 As Recordset = New Recordset
                ' Each configuration row found gets its own heading and detail pass. With none, no
                ' parameter rows appear.
                rs11 = QueryExecutor.RunSqlQueryReturn(tmpVQA, 1)

                Dim prm As Object

                While rs11.EOF = False

                    tmpFieldcnt = 4 + tmpFieldEndPosition

                    subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                    If ReportFilters(11) = "Y" Then
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If

                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    ' Number of parameters to print, handled for 1 to 5. Any other value leaves
                    ' the text cell unwritten, while the index still advances.
                    prm = rs11.Fields("numberofparameter").Value


                    ' munit is the name of the master that the item's v1 points to, printed after
                    ' each quantity.
                    tmpQueryVatA = "Select para1,para2,para3,para4,para5, mainqty," & _
                                        "(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")) as munit " & _
                                        "from itemparameterdetails where itemcode=" & rs.Fields("mastercode1").Value & ""

                    ' Matching itemsrno to this line's srno ties the parameter records to this one
                    ' item line, not to every line of the same item in the voucher.
                    tmpQueryVatA = tmpQueryVatA & " and vchcode=" & rs.Fields("Vchcode").Value & " and vchtype=" & rs.Fields("vchtype").Value & " and itemsrno=" & rs.Fields("srno").Value & " and vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & _
                    " vchtype in (9,2) " & _
                    " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   "

                    If ReportFilters(12) <> "Y" Then
                        tmpQueryVatA = tmpQueryVatA & " and PostApprovalStatus <> 0 "
                    End If
                    tmpQueryVatA = tmpQueryVatA & "  and dated >= " & getDateString(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateString(CDate(ReportFilters(1)), 0, False) & " "

                    Dim rs0 As Recordset = New Recordset
                    rs0 = QueryExecutor.RunSqlQueryReturn(tmpQueryVatA, 1)
                    ' The heading and rows are added only when parameter records exist for this
                    ' configuration row.
                    If rs0.RecordCount > 0 Then

                        tmpFieldcnt = 4 + tmpFieldEndPosition

                        subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                        If ReportFilters(11) = "Y" Then
                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If

                        subitemarr(tmpFieldcnt) = "******** Parameter wise details *********"
                        tmpFieldcnt = tmpFieldcnt + 1

                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1

                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1

                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1

                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1

                        lvi = New ListViewItem(subitemarr)
                        lvi.ForeColor = Color.Green
                        MastList.Items.Add(lvi)

                        ' One chocolate row per parameter record, tagged like the main row.
                        Do While rs0.EOF = False

                            tmpFieldcnt = 4 + tmpFieldEndPosition

                            subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                            If ReportFilters(11) = "Y" Then
                                subitemarr(tmpFieldcnt) = ""
                                tmpFieldcnt = tmpFieldcnt + 1
                            End If

                            ' Example with 2 parameters: "P1(<p1>) : <para1 name> , P2(<p2>) :
                            ' <para2 name> , Qty : 12.00(<unit>)". The configuration row's p1 and
                            ' p2 values fill the brackets, and MasterParameterCode2Name turns each
                            ' para code into a name. A negative quantity prints without its sign.
                            If rs0.Fields("mainqty").Value >= 0 Then

                                If prm = 1 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , Qty : " & CurrToStr(rs0.Fields("mainqty").Value, 2) & "(" & rs0.Fields("munit").Value & ")"
                                ElseIf prm = 2 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , P2(" & rs11.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para2").Value) & " , Qty : " & CurrToStr(rs0.Fields("mainqty").Value, 2) & "(" & rs0.Fields("munit").Value & ")"
                                ElseIf prm = 3 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , P2(" & rs11.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para2").Value) & " , P3(" & rs11.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para3").Value) & " , Qty : " & CurrToStr(rs0.Fields("mainqty").Value, 2) & "(" & rs0.Fields("munit").Value & ")"
                                ElseIf prm = 4 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , P2(" & rs11.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para2").Value) & " , P3(" & rs11.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para3").Value) & " , P4(" & rs11.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para4").Value) & " , Qty : " & CurrToStr(rs0.Fields("mainqty").Value, 2) & "(" & rs0.Fields("munit").Value & ")"
                                ElseIf prm = 5 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , P2(" & rs11.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para2").Value) & " , P3(" & rs11.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para3").Value) & " , P4(" & rs11.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para4").Value) & " , P5(" & rs11.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para5").Value) & " , Qty : " & CurrToStr(rs0.Fields("mainqty").Value, 2) & "(" & rs0.Fields("munit").Value & ")"
                                End If
                                tmpFieldcnt = tmpFieldcnt + 1
                            Else
                                If prm = 1 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , Qty : " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2) & "(" & rs0.Fields("munit").Value & ")"
                                ElseIf prm = 2 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , P2(" & rs11.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para2").Value) & " , Qty : " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2) & "(" & rs0.Fields("munit").Value & ")"
                                ElseIf prm = 3 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , P2(" & rs11.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para2").Value) & " , P3(" & rs11.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para3").Value) & " , Qty : " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2) & "(" & rs0.Fields("munit").Value & ")"
                                ElseIf prm = 4 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , P2(" & rs11.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para2").Value) & " , P3(" & rs11.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para3").Value) & " , P4(" & rs11.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para4").Value) & " , Qty : " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2) & "(" & rs0.Fields("munit").Value & ")"
                                ElseIf prm = 5 Then
                                    subitemarr(tmpFieldcnt) = "P1(" & rs11.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para1").Value) & " , P2(" & rs11.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para2").Value) & " , P3(" & rs11.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para3").Value) & " , P4(" & rs11.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para4").Value) & " , P5(" & rs11.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rs0.Fields("para5").Value) & " , Qty : " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2) & "(" & rs0.Fields("munit").Value & ")"
                                End If
                                tmpFieldcnt = tmpFieldcnt + 1
                            End If

                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1
                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1
                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1
                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1

                            lvi = New ListViewItem(subitemarr)
                            lvi.ForeColor = Color.Chocolate
                            lvi.Tag = rs.Fields("VchCode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("seriescode").Value & ";"
                            MastList.Items.Add(lvi)

                            rs0.MoveNext()
                        Loop
                    End If

                    ' Next configuration row. Each one runs the parameter query again for the same
                    ' line.
                    rs11.MoveNext()

                End While
            End If
            'Parameter Wise details

            'MRP Wise details
            If ReportFilters(10) = "Y" Then
                ' MRP details use the same narrower exclusion, approval and date rules as the
                ' serial and batch blocks.
                tmpQueryVatA = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rs.Fields("mastercode1").Value & " and vchtype=" & rs.Fields("vchtype").Value & " and vchcode=" & rs.Fields("vchcode").Value & " and  vchcode not in (select vchcode from tran1 where adjrectype in (25,8) and " & _
                " vchtype in (9,2) " & _
                " or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491))   "
                If ReportFilters(12) <> "Y" Then
                    tmpQueryVatA = tmpQueryVatA & " and PostApprovalStatus <> 0 "
                End If
                tmpQueryVatA = tmpQueryVatA & " and dated>= " & getDateString(CDate(ReportFilters(0)), 0, False) & " and dated<=" & getDateString(CDate(ReportFilters(1)), 0, False)
                tmpQueryVatA = tmpQueryVatA & ""

                Dim rs0 As Recordset = New Recordset
                rs0 = QueryExecutor.RunSqlQueryReturn(tmpQueryVatA, 1)
                ' Green heading only when MRP records exist.
                If rs0.RecordCount > 0 Then

                    tmpFieldcnt = 4 + tmpFieldEndPosition

                    subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                    If ReportFilters(11) = "Y" Then
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                    End If
                    subitemarr(tmpFieldcnt) = "***** MRP wise details *****"
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1
                    subitemarr(tmpFieldcnt) = ""
                    tmpFieldcnt = tmpFieldcnt + 1

                    lvi = New ListViewItem(subitemarr)
                    lvi.ForeColor = Color.Green
                    MastList.Items.Add(lvi)

                End If

                Do While rs0.EOF = False

                    ' Records with vchtype 0 are skipped here too.
                    If rs0.Fields("vchtype").Value <> 0 Then

                        tmpFieldcnt = 4 + tmpFieldEndPosition

                        subitemarr(0) = "" : subitemarr(1) = "" : subitemarr(2) = "" : subitemarr(3) = "" : subitemarr(4) = ""

                        If ReportFilters(11) = "Y" Then
                            subitemarr(tmpFieldcnt) = ""
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If
                        If rs0.Fields("mainqty").Value >= 0 Then
                            If ReportFilters(4) = "Y" Then
                                ' Each row shows "MRP:" and the mrp value, then the quantity and,
                                ' when prices are on, v3, both without sign and to 2 decimals.
                                subitemarr(tmpFieldcnt) = "MRP:" & rs0.Fields("mrp").Value & " " & Space(5) & " " & CurrToStr(rs0.Fields("mainqty").Value, 2) & " " & Space(5) & " " & CurrToStr(rs0.Fields("v3").Value, 2)
                            Else
                                subitemarr(tmpFieldcnt) = "MRP:" & rs0.Fields("mrp").Value & " " & Space(5) & " " & CurrToStr(rs0.Fields("mainqty").Value, 2)
                            End If
                            tmpFieldcnt = tmpFieldcnt + 1
                        Else
                            If ReportFilters(4) = "Y" Then
                                subitemarr(tmpFieldcnt) = "MRP:" & rs0.Fields("mrp").Value & " " & Space(5) & " " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2) & " " & Space(5) & " " & CurrToStr((rs0.Fields("v3").Value) * -1, 2)
                            Else
                                subitemarr(tmpFieldcnt) = "MRP:" & rs0.Fields("mrp").Value & " " & Space(5) & " " & CurrToStr((rs0.Fields("mainqty").Value) * -1, 2)
                            End If
                            tmpFieldcnt = tmpFieldcnt + 1
                        End If
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1
                        subitemarr(tmpFieldcnt) = ""
                        tmpFieldcnt = tmpFieldcnt + 1

                        lvi = New ListViewItem(subitemarr)
                        lvi.ForeColor = Color.Chocolate
                        lvi.Tag = rs.Fields("VchCode").Value & ";" & rs.Fields("VchType").Value & ";" & rs.Fields("seriescode").Value & ";"
                        MastList.Items.Add(lvi)
                    End If
                    rs0.MoveNext()
                Loop
            End If
            'MRP Wise details

            rs.MoveNext()
        End While

        ' Reached only when every row has been processed. An abort skips it and leaves
        ' Throw_Total_Footer holding the raw running sums.
        Throw_Total_Footer = Display_TotalFooter(MastList, Throw_Total_Footer)

M1:
        ' Ends the batch update begun before the query, so the list repaints with every row added.
        MastList.EndUpdate()

        ' Both flags are True after every run, whether it finished or not. reportAbort must be
        ' reset before the next call, or that call stops at its first row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
