' Fills a caller-supplied ListView with a keyboard shortcut reference, either from the
' ShortcutKeys table or from a list written into the code. Both methods run the same sequence:
' return early when a refresh is asked for on a report that is already loaded, mark it loaded,
' clear the list and the header and footer labels, add columns, add rows, then switch to details
' view and size the columns through SetColumnSizeToViewPort. ReportReload is passed by reference,
' so the caller's variable carries the loaded state from one call to the next. The shared
' reportAbort flag is read while rows are fetched from the database, and it is set to True once
' either method has finished.
Imports System.Data.OleDb
Imports ADODB
Imports Microsoft.VisualBasic
Imports System.Math
Imports excel = Microsoft.Office.Interop.Excel


Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.ComponentModel
Imports System.Data.Odbc


Partial Public Class AccRepModule
    ''' <summary>
    ''' Loads the shortcut rows stored in the database. Columns are created before any rows so every
    ''' item has somewhere to show its subitems. Several parameters, including ReportFilters and
    ''' SelectedMaster, are accepted but not used by this method.
    ''' </summary>
    Public Sub LoadShortcutKeys(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' With "refresh" checked and the report already loaded once, nothing is rebuilt. The abort
        ' flag is raised and the progress bar hidden so the caller sees a finished state, and
        ' DoEvents lets the hidden bar repaint before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work starts, so a second call with RefreshReport checked leaves through
        ' the guard above, even if this load stops early.
        ReportReload = True
        LableHading.Text = "Shortcut Keys"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Blanks the extra header and footer labels and the footer totals that other reports may
        ' have filled, so none of their text stays on screen above this list.
        ResetAllLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Three columns are created. The loop below puts the key combination in the first column
        ' ("Particular"), the menu text in the second and the basis text in the third.
        MastList.Columns.Add("Particular", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Action", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("BasisOf", 400, HorizontalAlignment.Left)
        ' mastrows has four slots (0 to 3), but only the first three are filled for each row. itmx
        ' is rebuilt on every pass, and ctr counts rows for the progress bar.
        Dim mastrows(3) As String : Dim itmx As ListViewItem : Dim ctr As Integer
        ' Ordering by keycombination makes rows with the same key combination appear next to each
        ' other in the list.
        Dim S As String = " select menuinfo,keycombination,basis from ShortcutKeys order by keycombination "
        Dim rs As ADODB.Recordset = New ADODB.Recordset
        ' The Recordset created on the line above is replaced by the one the query returns. The
        ' loop then reads it forward, one row at a time, with MoveNext.
        rs = QueryExecutor.RunSqlQueryReturn(S, 1)
        ' ctr starts at 1, so the progress for the current row counts that row. The last row then
        ' gives exactly 100.
        ctr = 1
        Do Until rs.EOF
            ' The flag is checked once per row. If it is True, the recordset is closed and the
            ' method returns with only the rows added so far, and the view settings and
            ' progress-bar hiding below are skipped. The flag is not cleared in this method, so
            ' the caller must set it to False before calling, or the method returns on the first
            ' row.
            If reportAbort = True Then rs.Close() : Exit Sub
            ' Progress is the share of rows handled so far, scaled to 0 to 100. With 40 records,
            ' the 10th row gives Round(10 / 40 * 100) = 25. With 8 records, the first row gives
            ' 12.5, which Math.Round rounds to the even 12.
            PrgressBar.Value = Round((ctr / rs.RecordCount) * 100)
            ctr = ctr + 1
            ' Clears the slots before filling them, so no text from the previous row is carried
            ' over.
            mastrows(0) = "" : mastrows(1) = "" : mastrows(2) = ""
            ' Each field value is assigned to a String slot, which converts it implicitly. The key
            ' combination goes in slot 0, the first column.
            mastrows(0) = rs.Fields("keycombination").Value
            mastrows(1) = rs.Fields("menuinfo").Value
            mastrows(2) = rs.Fields("basis").Value
            ' The ListViewItem constructor creates one subitem per array element, taking the
            ' strings the array holds at this moment. Refilling mastrows on the next pass
            ' therefore leaves items already added unchanged.
            itmx = New ListViewItem(mastrows)
            MastList.Items.Add(itmx)
            rs.MoveNext()

        Loop
        ' The recordset is closed once all rows have been read. The early-exit path above closes
        ' it on its own before returning.
        rs.Close()
        ' Details view is required to show the columns and subitems added above. Full-row
        ' selection highlights the whole shortcut line rather than only its first cell.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Column widths are set through the shared helper, keyed by the report name
        ' "ShortcutKeys". It may replace the widths of 200 and 400 given when the columns were
        ' created.
        SetColumnSizeToViewPort("ShortcutKeys", MastList)
        ' Setting reportAbort to True marks the load as finished for any code that polls it.
        ' DoEvents processes pending window messages so the hidden progress bar and the filled
        ' list repaint at once.
        reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Shows the same kind of reference, but from a fixed list written into the code, so no
    ''' database query is made. Each action gets up to one Alt, one Ctrl and one plain-key binding,
    ''' and an empty string means no binding of that kind. The early-return guard, the label reset
    ''' and the final view setup work exactly as in LoadShortcutKeys.
    ''' </summary>
    Public Sub LoadShortcutKeys2(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Same guard as in LoadShortcutKeys: when a refresh is asked for on a report that is
        ' already loaded, the list is not rebuilt.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded before the list is filled, so a later refresh call is stopped
        ' by the guard.
        ReportReload = True
        LableHading.Text = "Shortcut Keys"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetAllLable(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Four columns: the action name in a wide column, then one narrow column each for its Alt,
        ' Ctrl and plain-key binding.
        MastList.Columns.Add("Particular", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Alt Action", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Ctrl Action", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Key Action", 100, HorizontalAlignment.Left)
        ' mastrows has six slots (0 to 5), but only the first four are set for each row. Slots 4
        ' and 5 are never assigned, so every item carries them unset.
        Dim mastrows(5) As String : Dim itmx As ListViewItem

        ' Every row below follows the same three steps: overwrite all four slots, build an item
        ' from the array, and add it. All four slots are reassigned each time, so nothing from the
        ' previous row leaks into the next. Rows show in the order they are added, and the list is
        ' never sorted.
        mastrows(0) = "Account Ledger" : mastrows(1) = "Alt + L" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Add Master" : mastrows(1) = "Alt + C" : mastrows(2) = "" : mastrows(3) = "F3"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Administration Menu" : mastrows(1) = "Alt + A" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        ' Rows that use only a plain key, such as F1 here, leave both modifier columns empty.
        mastrows(0) = "Backtab" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F1"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Balance Sheet" : mastrows(1) = "" : mastrows(2) = "Ctrl + B" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Bulk Printng Menu" : mastrows(1) = "Alt + B" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Calculator" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F10"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Cancel Voucher" : mastrows(1) = "Alt + X" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Change Date In Report" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F2"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Change Financial Year" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F2"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Change Inv" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F6"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Change Item Qty In Inv Vch" : mastrows(1) = "Alt + Q" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Change Series In Vch" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F5"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Clear Reference" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F4"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Company Menu" : mastrows(1) = "Alt + C" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Contra" : mastrows(1) = "Alt + F4" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Configuration" : mastrows(1) = "Alt + F" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Copy / Duplicate" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F12"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Create Financial Year" : mastrows(1) = "Alt + F2" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Create New Master" : mastrows(1) = "Alt + C" : mastrows(2) = "" : mastrows(3) = "F3"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        ' An action can have bindings in all three columns. Here Delete has Alt + D, Ctrl + D and
        ' F8.
        mastrows(0) = "Delete" : mastrows(1) = "Alt + D" : mastrows(2) = "Ctrl + D" : mastrows(3) = "F8"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Duplicate Row In Vch" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F7"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Email In Vch" : mastrows(1) = "Alt + E" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Export Report " : mastrows(1) = "Alt + E" : mastrows(2) = "Ctrl + E" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Filter In Report" : mastrows(1) = "Alt + F" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "For Help" : mastrows(1) = "Alt + F1" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "GST Validate" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F4"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Inventory Vch Item Group" : mastrows(1) = "Alt + G" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Item Ledger" : mastrows(1) = "Alt + I" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Journal" : mastrows(1) = "Alt + F7" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Master Menu" : mastrows(1) = "Alt + M" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Modify Master" : mastrows(1) = "Alt + M" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Nexttab" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F2"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Paste" : mastrows(1) = "Alt + V" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Paste Vch" : mastrows(1) = "Alt + F12" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Payment" : mastrows(1) = "Alt + F5" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Print Invoice In Vch" : mastrows(1) = "Alt + P" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Purchase" : mastrows(1) = "Alt + F9" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Quit" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "Esc"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Receipt" : mastrows(1) = "Alt + F6" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Refresh Report" : mastrows(1) = "Alt + R" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Remove Row In Vch" : mastrows(1) = "" : mastrows(2) = "Ctrl + R" : mastrows(3) = "F9"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Reports Menu" : mastrows(1) = "Alt + R" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Sales" : mastrows(1) = "Alt + F8" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        ' The same combination may be listed for several actions, for example F2 for Save, Nexttab
        ' and the date and year changes. No check for duplicates is made, so each listed pair is
        ' shown exactly as written.
        mastrows(0) = "Save" : mastrows(1) = "Alt + S" : mastrows(2) = "" : mastrows(3) = "F2"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Search In Report" : mastrows(1) = "Alt + S" : mastrows(2) = "Ctrl + S" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Select BOM In Inv Vch" : mastrows(1) = "" : mastrows(2) = "Ctrl + S" : mastrows(3) = "F11"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "SMS In Vch " : mastrows(1) = "Alt + S" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Standard Narration Vch" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F4"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Summary Report" : mastrows(1) = "" : mastrows(2) = "" : mastrows(3) = "F5"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Transaction Menu" : mastrows(1) = "Alt + T" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Trial Balance" : mastrows(1) = "" : mastrows(2) = "Ctrl + T" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)

        ' From this point the rows no longer continue the alphabetical run above. They are grouped
        ' by screen instead, such as configuration, barcode or cheque, and voucher series setup.
        mastrows(0) = "Config Master Default" : mastrows(1) = "Alt + F" : mastrows(2) = "Ctrl + F" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Config Vch Group Format" : mastrows(1) = "Alt + A" : mastrows(2) = "Ctrl + A" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Grid Paste Value" : mastrows(1) = "" : mastrows(2) = "Ctrl + V" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)

        mastrows(0) = "Preview" : mastrows(1) = "Alt + P" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Parameter Columnar Config" : mastrows(1) = "Alt + H" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)

        ' Company-level actions reuse letters already shown for other screens, such as Alt + D and
        ' Alt + C. The action name in the first column is what tells these entries apart.
        mastrows(0) = "Delete Company" : mastrows(1) = "Alt + D" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Create Company" : mastrows(1) = "Alt + C" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Select Model" : mastrows(1) = "Alt + M" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Select Path" : mastrows(1) = "Alt + S" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "License Registration" : mastrows(1) = "Alt + L" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "UBC Ledger" : mastrows(1) = "Alt + U" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Transaction List" : mastrows(1) = "Alt + F3" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Config Bundle Sale Bom List" : mastrows(1) = "Alt + B" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Select / Unselect Pending Ref." : mastrows(1) = "Alt + A" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Quit In Inv Vch" : mastrows(1) = "Alt + F4" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Update Discount In Vch" : mastrows(1) = "Alt + U" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Stock Journal Vch Item Consumed To Generate In Vch" : mastrows(1) = "Alt + R" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Salesman-Broker In Vch" : mastrows(1) = "Alt + A" : mastrows(2) = "Ctrl + A" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Item Group In Vch" : mastrows(1) = "Alt + G" : mastrows(2) = "Ctrl + G" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Vch Print In Vch" : mastrows(1) = "Alt + P" : mastrows(2) = "Ctrl + P" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Vch Email In Vch" : mastrows(1) = "Alt + E" : mastrows(2) = "Ctrl + E" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Alternate Item Change In Vch" : mastrows(1) = "Alt + K" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Quantity Change In Vch" : mastrows(1) = "Alt + Q" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Filter On Parameter" : mastrows(1) = "Alt + F4" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "For Focus" : mastrows(1) = "Alt + O" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Pending Job Work Reference" : mastrows(1) = "Alt + J" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Repeat Data From Main Screen" : mastrows(1) = "Alt + R" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Fetch Purchase Or Sale In Return Vch" : mastrows(1) = "Alt + F" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Barcode Printing" : mastrows(1) = "Alt + B" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Manual Item Serial No. Generation" : mastrows(1) = "Alt + G" : mastrows(2) = "Ctrl + G" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Add in Barcode / Cheque" : mastrows(1) = "Alt + A" : mastrows(2) = "Ctrl + A" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Modify In Barcode / Cheque" : mastrows(1) = "Alt + M" : mastrows(2) = "Ctrl + M" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Configure In Barcode / Cheque" : mastrows(1) = "Alt + C" : mastrows(2) = "Ctrl + C" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Delete In Barcode / Cheque" : mastrows(1) = "Alt + D" : mastrows(2) = "Ctrl + D" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Backup in Barcode / Cheque" : mastrows(1) = "Alt + B" : mastrows(2) = "Ctrl + B" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Restore In Barcode / Cheque" : mastrows(1) = "Alt + R" : mastrows(2) = "Ctrl + R" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        ' This row fills all three binding columns, including Esc as the plain key.
        mastrows(0) = "Quit In Barcode / Cheque" : mastrows(1) = "Alt + E" : mastrows(2) = "Ctrl + E" : mastrows(3) = "Esc"
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Vch Numbering Tab In Vch Series Config" : mastrows(1) = "Alt + N" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Vch Config Tab In Vch Series Config" : mastrows(1) = "Alt + C" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        mastrows(0) = "Side Ways Information Tab In Vch Series Config" : mastrows(1) = "Alt + W" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)
        ' A combination of several modifiers is kept as one string in the Alt column, and the Ctrl
        ' column stays empty.
        mastrows(0) = "Split Vch" : mastrows(1) = "Alt + Ctrl + Shift + X" : mastrows(2) = "" : mastrows(3) = ""
        itmx = New ListViewItem(mastrows)
        MastList.Items.Add(itmx)

        ' The view settings are applied only after every row has been added. Nothing in this
        ' method can stop the load partway, because reportAbort is not checked here.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The same "ShortcutKeys" key is passed as in the database version, so both layouts are
        ' sized by the one helper entry.
        SetColumnSizeToViewPort("ShortcutKeys", MastList)
        ' No progress is reported while the fixed rows are added. The bar is only hidden at the
        ' end, and reportAbort is set to True to mark the load as finished.
        reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
