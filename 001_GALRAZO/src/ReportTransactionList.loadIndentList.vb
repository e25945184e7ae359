' Builds the indent voucher list report in a ListView from lines of voucher type 31 in tran2, with
' voucher-level approval values read from tran1. Columns are laid out first from the report
' filters and the chosen series configuration. A driving query then yields one row per voucher and
' series, and a second query per voucher returns its item lines. Each line goes into one reusable
' string array that becomes a ListViewItem, optionally followed by serial, batch, parameter and
' MRP sub-rows. Quantity and amount cells add into Throw_Total_Footer at their own column index,
' and ShowValueOnFooterNew turns those totals into the footer at the end; AppGlobals.reportAbort
' must be False on entry for any voucher to load, and the method leaves it True.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by position. Item 0 is the series name or --All Series--. Items 1 and
    ''' 2 are the inclusive from and to dates, and item 3 is a master1 column name spliced into SQL
    ''' for the item name. Item 4 shows amounts, items 5 to 8 turn on serial, batch, parameter and
    ''' MRP sub-rows, item 9 shows optional fields, item 10 picks the requisition type and item 11
    ''' shows unapproved vouchers. The flags are compared with "Y" or "N". Throw_Total_Footer is
    ''' indexed by column and is both accumulated and replaced. ReportReload is written back to the
    ''' caller.
    ''' </summary>
    Public Sub loadIndentList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' These locals are shorthand for shared application objects. MasterService converts series
        ' names, group codes and parameter codes, ExecuteQuery runs every SQL statement below,
        ' MasterConfig loads item group settings, and CompanyConfig supplies the tag series group
        ' switch and code.
        Dim MasterConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim CompanyConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' When the company date type equals this constant, dates go through ChangeDateFormat.
        ' Otherwise they are formatted as dd-MM-yyyy. The same rule applies to the header label
        ' and to the date cell of each voucher row.
        Const ApplicationDateFormat As String = CompanyDateTypeAD
        Dim tmpbackend As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim cntrw As Long
        ' tmpcnt is the column cursor shared by MyArray and Throw_Total_Footer. It is declared
        ' Double but used as an array index, which Option Strict Off allows through implicit
        ' conversion.
        Dim tmpcnt As Double
        Dim tmpcnt1 As Integer
        Dim MyRow As System.Windows.Forms.ListViewItem
        ' TmpVchCode holds the voucher code of the last line written. It starts at 0 and is not
        ' reset between passes of the outer loop. The first-line test compares against it to
        ' decide whether the date, number, From and To cells are filled.
        Dim TmpVchCode As Double
        Dim VchNo As Long
        Dim Seriescode As String
        ' There is one flag per optional field slot. Flag N is set when the series configuration's
        ' OptFld is at least N, and each set flag later adds a column captioned from
        ' udtMasterOptionalFld(N-1).
        Dim bln_MasterOptionalChecked1 As Boolean
        Dim bln_MasterOptionalChecked2 As Boolean
        Dim bln_MasterOptionalChecked3 As Boolean
        Dim bln_MasterOptionalChecked4 As Boolean
        Dim bln_MasterOptionalChecked5 As Boolean
        Dim bln_MasterOptionalChecked6 As Boolean
        Dim bln_MasterOptionalChecked7 As Boolean
        Dim bln_MasterOptionalChecked8 As Boolean
        Dim bln_MasterOptionalChecked9 As Boolean
        Dim bln_MasterOptionalChecked10 As Boolean
        Dim bln_MasterOptionalChecked11 As Boolean
        Dim bln_MasterOptionalChecked12 As Boolean
        Dim bln_MasterOptionalChecked13 As Boolean
        Dim bln_MasterOptionalChecked14 As Boolean
        Dim bln_MasterOptionalChecked15 As Boolean
        Dim bln_MasterOptionalChecked16 As Boolean
        Dim bln_MasterOptionalChecked17 As Boolean
        Dim bln_MasterOptionalChecked18 As Boolean
        Dim bln_MasterOptionalChecked19 As Boolean
        Dim bln_MasterOptionalChecked20 As Boolean
        Dim MastCode As Long
        ' When RefreshReport is checked and a load has already set ReportReload, the method
        ' returns before touching the list or the labels. It sets the same shared flags that a
        ' finished run sets, hides the progress bar, and pumps pending window messages so the hide
        ' is painted.
        If ((RefreshReport.Checked = True) And (ReportReload = True)) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' "-1" is the default kept when the tag series group is off or its master row is missing.
        ' The value is spliced inside an IN ( ) clause later, so any p1 value read below must be
        ' text that is valid in such a list.
        Dim seriesGroupList As String = "-1"
        If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rs As Recordset = New Recordset
            rs.CursorLocation = CursorLocationEnum.adUseClient
            ' Reads p1 from the master1 row whose mastertype is 51 and whose code is the
            ' configured tag series group. The Recordset created just above is replaced by the one
            ' the query returns.
            rs = ExecuteQuery.RunSqlQueryReturn("select top 1 p1 from master1  where mastertype=" & 51 & " and code =" & CompanyConfig.GeneralDetails.TagSeriesGroup & " ", 1)
            If rs.RecordCount > 0 Then
                ' Only reached when a row came back. With an empty result the "-1" default stands
                ' and is later used as the series list.
                seriesGroupList = rs.Fields("p1").Value
            End If
        End If

        'Fetching Header Details for fetching Header Information
        If ReportFilters.Item(0) <> "--All Series--" Then
            ' A single series was chosen, so its voucher series configuration is loaded. The
            ' series name is first converted to a code for voucher type 31. tmpbackend keeps its
            ' default for All Series, and it is read below only under the same single-series
            ' condition.
            tmpbackend = Configuration.LoadVoucherSeriesConfig(MasterService.MasterSeriesName2Code(ReportFilters.Item(0), 31), "OptionalWindow", 0)
            ' The chain turns the count OptFld into the first OptFld flags. For example, OptFld =
            ' 3 sets flags 1 to 3, which gives three optional columns captioned from
            ' udtMasterOptionalFld(0) to (2). Zero or any value outside 1 to 20 sets no flags, so
            ' a single series then shows no optional columns even when filter 9 is Y.
            If tmpbackend.OptFld = 1 Then
                bln_MasterOptionalChecked1 = True
            ElseIf tmpbackend.OptFld = 2 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
            ElseIf tmpbackend.OptFld = 3 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
            ElseIf tmpbackend.OptFld = 4 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
            ElseIf tmpbackend.OptFld = 5 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
            ElseIf tmpbackend.OptFld = 6 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
            ElseIf tmpbackend.OptFld = 7 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
            ElseIf tmpbackend.OptFld = 8 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
            ElseIf tmpbackend.OptFld = 9 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
            ElseIf tmpbackend.OptFld = 10 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
            ElseIf tmpbackend.OptFld = 11 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
            ElseIf tmpbackend.OptFld = 12 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
            ElseIf tmpbackend.OptFld = 13 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
                bln_MasterOptionalChecked13 = True
            ElseIf tmpbackend.OptFld = 14 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
                bln_MasterOptionalChecked13 = True
                bln_MasterOptionalChecked14 = True
            ElseIf tmpbackend.OptFld = 15 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
                bln_MasterOptionalChecked13 = True
                bln_MasterOptionalChecked14 = True
                bln_MasterOptionalChecked15 = True
            ElseIf tmpbackend.OptFld = 16 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
                bln_MasterOptionalChecked13 = True
                bln_MasterOptionalChecked14 = True
                bln_MasterOptionalChecked15 = True
                bln_MasterOptionalChecked16 = True
            ElseIf tmpbackend.OptFld = 17 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
                bln_MasterOptionalChecked13 = True
                bln_MasterOptionalChecked14 = True
                bln_MasterOptionalChecked15 = True
                bln_MasterOptionalChecked16 = True
                bln_MasterOptionalChecked17 = True
            ElseIf tmpbackend.OptFld = 18 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
                bln_MasterOptionalChecked13 = True
                bln_MasterOptionalChecked14 = True
                bln_MasterOptionalChecked15 = True
                bln_MasterOptionalChecked16 = True
                bln_MasterOptionalChecked17 = True
                bln_MasterOptionalChecked18 = True
            ElseIf tmpbackend.OptFld = 19 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
                bln_MasterOptionalChecked13 = True
                bln_MasterOptionalChecked14 = True
                bln_MasterOptionalChecked15 = True
                bln_MasterOptionalChecked16 = True
                bln_MasterOptionalChecked17 = True
                bln_MasterOptionalChecked18 = True
                bln_MasterOptionalChecked19 = True
            ElseIf tmpbackend.OptFld = 20 Then
                bln_MasterOptionalChecked1 = True
                bln_MasterOptionalChecked2 = True
                bln_MasterOptionalChecked3 = True
                bln_MasterOptionalChecked4 = True
                bln_MasterOptionalChecked5 = True
                bln_MasterOptionalChecked6 = True
                bln_MasterOptionalChecked7 = True
                bln_MasterOptionalChecked8 = True
                bln_MasterOptionalChecked9 = True
                bln_MasterOptionalChecked10 = True
                bln_MasterOptionalChecked11 = True
                bln_MasterOptionalChecked12 = True
                bln_MasterOptionalChecked13 = True
                bln_MasterOptionalChecked14 = True
                bln_MasterOptionalChecked15 = True
                bln_MasterOptionalChecked16 = True
                bln_MasterOptionalChecked17 = True
                bln_MasterOptionalChecked18 = True
                bln_MasterOptionalChecked19 = True
                bln_MasterOptionalChecked20 = True
            End If
        End If

        ' Set after the early-exit check, so this call still loads but a later call with
        ' RefreshReport checked returns at the top. The parameter is ByRef, so the caller's
        ' variable changes.
        ReportReload = True
        LableHading.Text = "List of Indent Vouchers"
        ' Both items and columns are cleared before rebuilding. The column set depends on the
        ' filters and must match the cell order each row is built in below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        ' Repaints the emptied list before the header and report queries start.
        MastList.Refresh()
        ClearHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        'Setting the column...
        tmpcnt = 0
        tmpcnt1 = 0

        ' A narrow untitled first column holds the * marker for unapproved vouchers. When it is
        ' present every later cell moves one index right, and the row builder mirrors this by
        ' reserving MyArray(0) under the same filter 11 test.
        If ReportFilters.Item(11) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        End If

        ' Date, Vch. No., From and To are filled only on the first line of each voucher. Later
        ' lines of the same voucher leave them blank, so a voucher's lines read as one group.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("From", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("To", 150, HorizontalAlignment.Left)
        If ReportFilters.Item(5) = "N" And ReportFilters.Item(6) = "N" And ReportFilters.Item(7) = "N" And ReportFilters.Item(8) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        ' The Quantity column's index is where its total builds up in Throw_Total_Footer. That
        ' index is 5 without the marker column and 6 with it.
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        ' The Amount column exists only when filter 4 is Y. The row builder writes an amount cell
        ' under the same test, which keeps cells and columns aligned.
        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' Short Narration is written as an empty cell on every line row.
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)

        ' Optional field columns follow Short Narration. The row builder writes op1 to op20 from
        ' vchotherinfo into the same positions under the same filter 9 test.
        If ReportFilters.Item(9) = "Y" Then
            If ReportFilters.Item(0) <> "--All Series--" Then
                If bln_MasterOptionalChecked1 = True Then
                    ' Captions come from the loaded series configuration, so OptFld = 2 adds only
                    ' two columns while each row still carries twenty optional values. A ListView
                    ' in Details view shows only subitems that have a column, so the extra values
                    ' are not displayed.
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked2 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked3 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked4 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked5 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked6 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked7 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked8 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked9 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked10 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked11 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked12 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked13 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked14 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked15 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked16 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked17 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked18 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked19 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If bln_MasterOptionalChecked20 = True Then
                    MastList.Columns.Add(tmpbackend.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                ' With All Series there is no single series configuration to take captions from.
                ' Twenty generic columns, Op1 to Op20, match the twenty values written per row.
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

        SetColumnSortProperties(MastList)

        ' Sets Details view, grid lines and full-row selection. The same three settings are
        ' applied again after LoadReportHeaderNew.
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' One buffer of 201 strings (indexes 0 to 200) backs every row and sub-row. The widest
        ' layout needs 29 cells: the marker, four voucher cells, item, quantity, amount, narration
        ' and twenty optional fields.
        Dim MyArray(200) As String

        LoadReportHeaderNew("IndentList", MastList)

        'list the records to list view
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim rs1 As Recordset
        Dim que1 As String
        Dim rs2 As Recordset
        Dim que2 As String
        Dim rsOtherInfo As Recordset
        Dim rsSerial As Recordset
        Dim rsBatch As Recordset
        Dim rsParamDetails As Recordset
        Dim rsMrp As Recordset
        ' tmpVchno2 is the voucher count from the first query, and VchCount is the running number
        ' of the current voucher. Both go into every row's Tag.
        Dim tmpVchno2 As Long = 0
        Dim VchCount As Long = 0

        rs1 = New ADODB.Recordset

        ' Counts voucher groups of type 31 with trantype 1 or 1001 in the date range. The inner
        ' select yields one row per vchcode and seriescode pair, and the outer count totals those
        ' pairs. It applies the date and approval filters but not the series or requisition-type
        ' filters used later in the per-voucher query.
        que1 = "select count(vchcode) as entryno from(select vchcode,seriescode,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno<1001) as cmc,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno>=1001) as gmc from tran2 where vchtype=" & 31 & " and trantype in (1 ,1001) "
        If ReportFilters.Item(11) = "N" Then
            ' When unapproved vouchers are not requested, only vouchers whose tran1 row has v40 <>
            ' 0 or approvalstatus = 0 are kept. This is exactly the opposite of the test used for
            ' the * marker and the maroon colour, so in this mode no row is marked or coloured.
            que1 &= " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 31 & " )  "
        End If
        ' Both date bounds are inclusive. The filter strings are converted with CDate and passed
        ' through PV before they are concatenated into the SQL.
        que1 &= " and dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & PV(CDate(ReportFilters.Item(2)), 0, False) & " "
        que1 &= " group by vchcode,seriescode ) as v"
        ' RecordCount is checked before the field is read, so tmpVchno2 stays at 0 if no row comes
        ' back.
        rs1 = ExecuteQuery.RunSqlQueryReturn(que1, 1)
        If rs1.RecordCount > 0 Then
            tmpVchno2 = rs1.Fields("entryno").Value
        End If

        ' The driving query returns one row per vchcode and seriescode, in ascending vchcode
        ' order. cmc is a mastercode2 picked by top 1 from lines with srno below 1001, and gmc one
        ' picked from lines with srno 1001 or more. approvalstatus1 and approvalstatus2 are the
        ' voucher's tran1 v40 and approvalstatus, used for the unapproved test on every line.
        que2 = "select vchcode,seriescode,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode  and v.trantype  in (1 ,1001) and v.srno<1001) as cmc, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus1  ,(select approvalstatus from tran1 where vchcode= tran2.vchcode) as approvalstatus2  ,  (select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.trantype in (1 ,1001) and v.srno>=1001) as gmc from tran2 where vchtype=" & 31 & " and trantype in (1,1001) "
        If ReportFilters.Item(11) = "N" Then
            que2 &= " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 31 & " )  "
        End If

        ' Uses the same inclusive date range and approval filter as the count query, so both
        ' queries see the same voucher groups.
        que2 &= " and dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & PV(CDate(ReportFilters.Item(2)), 0, False) & " "
        que2 &= " group by vchcode,seriescode order by vchcode"
        rs2 = New ADODB.Recordset
        ' rs2 drives the outer loop, and its RecordCount also scales the progress bar.
        rs2 = ExecuteQuery.RunSqlQueryReturn(que2, 1)

        ' cntrw starts at 1 so the bar reaches 100 on the last voucher group rather than one step
        ' before it.
        cntrw = 1

        'Fetching Header Information
        ClearHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' The header labels show the chosen series name and the date range. The date range uses
        ' the same two formats as the row dates.
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

        If AppGlobals.Comp_CompanyDateType = ApplicationDateFormat Then
            ' ChangeDateFormat receives the filter strings directly. The other branch converts
            ' them with CDate and formats them as day-month-year with a four-digit year.
            Lbl_Header5.Text = "From : " & ChangeDateFormat(ReportFilters.Item(1)) & " To : " & ChangeDateFormat((ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        ' The footer legend explains the * marker and uses the same maroon as unapproved rows. It
        ' is shown only when unapproved vouchers can appear.
        If (ReportFilters.Item(11) = "Y") Then
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = System.Drawing.Color.Maroon
        End If

        Seriescode = ""
        ' The outer loop makes one pass per voucher group from que2. Each pass runs its own line
        ' query, so the report makes at least one database call per voucher, plus more per line
        ' when sub-rows or optional fields are on.
        Do While rs2.EOF = False
            ' reportAbort is checked once per voucher group. Returning here skips the footer
            ' totals and leaves the progress bar visible.
            If AppGlobals.reportAbort = True Then Exit Sub
            ' Sets the percentage done. With 4 voucher groups the bar is set to 25, 50, 75 and
            ' 100. With 3 groups the values are 33.33, 66.67 and 100, which become the bar's
            ' Integer value through implicit conversion.
            PrgressBar.Value = (cntrw / rs2.RecordCount) * 100
            cntrw = cntrw + 1

            ' Que1 and que1 are the same variable because Visual Basic identifiers are
            ' case-insensitive, so this overwrites the count query text. The same holds for Que2
            ' and que2.
            Que1 = " select SeriesCode ,dated ,vchcode , vchno , mastercode1,"
            ' ReportFilters item 3 is placed verbatim as the master1 column returned as itemName,
            ' so it must name a real column.
            Que1 = (Que1 & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,")

            ' A missing gmc or cmc becomes the literal text null. The lookups below then read code
            ' in (null), which matches no row, so the From or To name comes back NULL and the SQL
            ' stays valid.
            Dim GmcCode As String = If(IsDBNull(rs2.Fields("gmc").Value), "null", CStr(rs2.Fields("gmc").Value))
            Dim CmcCode As String = If(IsDBNull(rs2.Fields("cmc").Value), "null", CStr(rs2.Fields("cmc").Value))
            ' The GMC and CMC names are looked up once per voucher from rs2's codes. Every line of
            ' the voucher therefore carries the same From and To names, although only the first
            ' line displays them.
            Que1 = (Que1 & " (select name from master1 where code in (" & GmcCode & ")) as GMC,(select name from master1 where code in (" & CmcCode & ")) as CMC,")

            ' gqty sums v145 over tran2 lines of this voucher, item and srno whose mastercode2
            ' equals cmc, within the date range. When cmc is null the test t.mastercode2 = null
            ' matches nothing, so gqty is NULL. The quantity cell then stays blank and adds
            ' nothing to the footer.
            Que1 = (Que1 & " (select sum(v145) from tran2 as t  where t.mastercode2=" & CmcCode & " and t.srno<1000 and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and t.trantype in (1 ,1001)  and t.vchtype=" & 31 & "")
            Que1 = (Que1 & " and t.dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "   and t.dated <=  " & PV(CDate(ReportFilters.Item(2)), 0, False) & " and t.srno = tran2.srno) as gqty, ")

            ' gamt applies the same conditions to v151. It feeds the Amount column when filter 4
            ' is Y.
            Que1 = (Que1 & " (select sum(v151) from tran2 as t  where t.mastercode2=" & CmcCode & " and t.srno<1000 and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode and t.trantype in (1 ,1001)  and t.vchtype=" & 31 & "")
            Que1 = (Que1 & " and t.dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "   and t.dated <=  " & PV(CDate(ReportFilters.Item(2)), 0, False) & "  and t.srno = tran2.srno ) as gamt ")
            Que1 = (Que1 & " from tran2 ")
            ' Only lines of the current voucher code from rs2 are fetched. The code is
            ' concatenated into the SQL as a number.
            Que1 = (Que1 & " where trantype in (1 ,1001)   and vchcode = " & rs2.Fields("vchcode").Value & " and vchtype=" & 31 & " ")


            ' Requisition type filter: Purchase Requisition keeps rectype 38, In-House Requisition
            ' keeps 37 and Production Order keeps 39. Any other text keeps all three.
            If ReportFilters.Item(10) = "Purchase Requisition" Then
                Que1 = (Que1 & " and rectype in (" & 38 & ")")
            ElseIf ReportFilters.Item(10) = "In-House Requisition" Then
                Que1 = (Que1 & " and rectype in (" & 37 & ")")
            ElseIf ReportFilters.Item(10) = "Production Order" Then
                Que1 = (Que1 & " and rectype = 39")
            Else
                Que1 = (Que1 & " and rectype in(39,38,37)")
            End If
            ' With All Series and the tag series group enabled, lines are limited to the series
            ' codes in seriesGroupList, which is "-1" when no group row was found. With the group
            ' disabled, only series code 1488 is excluded.
            If ReportFilters.Item(0) = "--All Series--" Then
                If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                    Que1 = (Que1 & " and seriescode in (" & seriesGroupList & ") ")
                End If
                If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = False Then
                    Que1 = (Que1 & " and seriescode <> 1488  ")
                End If
            Else
                ' A single series is matched by the code its name resolves to for voucher type 31.
                ' This is the same lookup used above to load its configuration.
                Que1 = (Que1 & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters.Item(0), 31) & "  ")
            End If
            ' srno below 1000 limits the fetch to lines numbered under 1000, the same bound used
            ' inside gqty and gamt.
            Que1 = (Que1 & " and dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & PV(CDate(ReportFilters.Item(2)), 0, False) & " and srno < 1000 ")
            ' Grouping includes srno, so each voucher line yields its own row. Ordering by date,
            ' voucher number and code keeps a voucher's lines next to each other, which the
            ' first-line test on TmpVchCode relies on.
            Que1 = (Que1 & "  group by vchcode ,SeriesCode ,dated ,vchcode , vchno,mastercode1,srno  order by dated,vchno,vchcode")

            rs1 = New ADODB.Recordset
            rs1 = ExecuteQuery.RunSqlQueryReturn(Que1, 1)

            ' The inner loop makes one report row per fetched line. Each row may be followed by
            ' its serial, batch, parameter and MRP sub-rows.
            Do While rs1.EOF = False
                ' Every slot of the shared buffer is blanked first so that values from the
                ' previous row or sub-row cannot appear in this row's empty cells.
                MyArray(0) = ""
                MyArray(1) = ""
                MyArray(2) = ""
                MyArray(3) = ""
                MyArray(4) = ""
                MyArray(5) = ""
                MyArray(6) = ""
                MyArray(7) = ""
                MyArray(8) = ""
                MyArray(9) = ""
                MyArray(10) = ""
                MyArray(11) = ""
                MyArray(12) = ""
                MyArray(13) = ""
                MyArray(14) = ""
                MyArray(15) = ""
                MyArray(16) = ""
                For tmpcnt1 = 17 To UBound(MyArray)
                    MyArray(tmpcnt1) = ""
                Next
                ' tmpcnt restarts at 0. It advances by one for each column written or skipped, in
                ' the same order the columns were added.
                tmpcnt = 0


                'if user check to show unapproved in report then * sign is prefix before date
                If ReportFilters.Item(11) = "Y" Then
                    ' The marker uses the voucher-level approval values from rs2, so every line of
                    ' an unapproved voucher carries *. The slot is reserved even for approved
                    ' vouchers so later cells stay under their columns.
                    If rs2.Fields("approvalstatus1").Value = 0 And rs2.Fields("approvalstatus2").Value <> 0 Then
                        MyArray(tmpcnt) = "*"
                    End If
                    tmpcnt = tmpcnt + 1
                End If


                ' A voucher code that differs from the last one means this is the voucher's first
                ' line, so VchCount advances and the voucher cells are filled. For example, lines
                ' with codes 501, 501 and 502 give VchCount 1, 1 and 2, and voucher cells appear
                ' only on the first and third rows.
                If TmpVchCode <> rs1.Fields("vchcode").Value Then
                    VchCount = VchCount + 1
                    'Fetching Details
                    If AppGlobals.Comp_CompanyDateType = ApplicationDateFormat Then
                        ' The row date follows the same company date type rule as the header
                        ' label.
                        MyArray(tmpcnt) = ChangeDateFormat(rs1.Fields("dated").Value)
                    Else
                        MyArray(tmpcnt) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    tmpcnt = tmpcnt + 1
                    If Not IsDBNull(rs1.Fields("vchno").Value) Then
                        ' Trim removes padding from the voucher number. A NULL number leaves the
                        ' cell blank, but the cursor still advances.
                        MyArray(tmpcnt) = Trim(rs1.Fields("vchno").Value)
                    End If
                    tmpcnt = tmpcnt + 1
                    ' From shows the GMC name and To shows the CMC name. A NULL from either lookup
                    ' leaves that cell blank.
                    If Not IsDBNull(rs1.Fields("gmc").Value) Then
                        MyArray(tmpcnt) = (rs1.Fields("gmc").Value)
                    End If
                    tmpcnt = tmpcnt + 1
                    If Not IsDBNull(rs1.Fields("cmc").Value) Then
                        MyArray(tmpcnt) = (rs1.Fields("cmc").Value)
                    End If
                    tmpcnt = tmpcnt + 1
                Else
                    ' Later lines of the same voucher get four blank cells so that item, quantity
                    ' and the rest still land under their columns.
                    MyArray(tmpcnt) = ""
                    tmpcnt = tmpcnt + 1
                    MyArray(tmpcnt) = ""
                    tmpcnt = tmpcnt + 1
                    MyArray(tmpcnt) = ""
                    tmpcnt = tmpcnt + 1
                    MyArray(tmpcnt) = ""
                    tmpcnt = tmpcnt + 1

                End If
                ' Stored after the first-line decision so the next line can tell whether it
                ' belongs to the same voucher.
                TmpVchCode = rs1.Fields("vchcode").Value

                ' A NULL item name leaves the cell blank but still advances the cursor, so
                ' Quantity stays under its column.
                If Not IsDBNull(rs1.Fields("itemName").Value) Then
                    MyArray(tmpcnt) = (rs1.Fields("itemName").Value)
                End If
                tmpcnt = tmpcnt + 1

                ' A NULL quantity skips its cell and adds nothing to the total. Otherwise the
                ' absolute value is shown and added, so a line of -5 followed by a line of 3 sums
                ' to 8 before FV is applied with 2.
                If IsDBNull(rs1.Fields("gqty").Value) Then
                    tmpcnt = tmpcnt + 1
                ElseIf rs1.Fields("gqty").Value >= 0 Then
                    ' The cell uses the inventory quantity decimal setting, while the running
                    ' total passes through FV with 2.
                    MyArray(tmpcnt) = FormatNUmber(rs1.Fields("gqty").Value, InventorySettings.QtyDecimal)
                    ' An empty footer slot is seeded with 0 so that CDbl can read it. Because the
                    ' slot index equals the column index, each total sits under Quantity or
                    ' Amount.
                    If Len(Trim(Throw_Total_Footer(tmpcnt))) = 0 Then
                        Throw_Total_Footer(tmpcnt) = 0
                    End If
                    ' Example: with an empty slot and gqty 2.5, the slot becomes 0 and then FV(0 +
                    ' 2.5, 2). The next line converts that string back with CDbl and adds to it.
                    Throw_Total_Footer(tmpcnt) = FV(CDbl(Throw_Total_Footer(tmpcnt)) + CDbl(rs1.Fields("gqty").Value), 2)
                    tmpcnt = tmpcnt + 1
                Else
                    ' Negative quantities are turned positive both in the cell and in the total.
                    MyArray(tmpcnt) = FormatNUmber(rs1.Fields("gqty").Value * -1, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(tmpcnt))) = 0 Then
                        Throw_Total_Footer(tmpcnt) = 0
                    End If
                    Throw_Total_Footer(tmpcnt) = FV(CDbl(Throw_Total_Footer(tmpcnt)) + CDbl(rs1.Fields("gqty").Value * -1), 2)
                    tmpcnt = tmpcnt + 1
                End If

                ' The amount cell is written only when the Amount column exists, under the same
                ' filter 4 test. A NULL amount skips its cell.
                If ReportFilters.Item(4) = "Y" Then
                    If IsDBNull(rs1.Fields("gamt").Value) Then
                        tmpcnt = tmpcnt + 1
                    ElseIf rs1.Fields("gamt").Value >= 0 Then
                        ' Amounts are shown with the currency decimal place setting and add into
                        ' the same column-indexed footer as quantities, again as absolute values.
                        MyArray(tmpcnt) = FV(rs1.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(tmpcnt))) = 0 Then
                            Throw_Total_Footer(tmpcnt) = 0
                        End If
                        Throw_Total_Footer(tmpcnt) = FV(CDbl(Throw_Total_Footer(tmpcnt)) + CDbl(rs1.Fields("gamt").Value), 2)
                        tmpcnt = tmpcnt + 1
                    Else
                        MyArray(tmpcnt) = FV((rs1.Fields("gamt").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(tmpcnt))) = 0 Then
                            Throw_Total_Footer(tmpcnt) = 0
                        End If
                        Throw_Total_Footer(tmpcnt) = FV(CDbl(Throw_Total_Footer(tmpcnt)) + CDbl((rs1.Fields("gamt").Value) * -1), 2)
                        tmpcnt = tmpcnt + 1
                    End If
                End If


                ' The Short Narration cell is written empty.
                MyArray(tmpcnt) = ""
                tmpcnt = tmpcnt + 1

                If ReportFilters.Item(9) = "Y" Then

                    ' Optional values are read from vchotherinfo for the line's voucher. The query
                    ' runs once per line, even when several lines share a voucher.
                    Que2 = "select * from vchotherinfo where vchcode=" & rs1.Fields("vchcode").Value & ""

                    rsOtherInfo = New ADODB.Recordset
                    rsOtherInfo = ExecuteQuery.RunSqlQueryReturn(Que2, 1)
                    ' With no vchotherinfo row, the twenty optional cells stay blank because they
                    ' were cleared at the start of the row.
                    If rsOtherInfo.RecordCount > 0 Then

                        ' op1 to op20 fill consecutive cells in the order of the optional columns.
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op1").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op2").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op3").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op4").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op5").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op6").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op7").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op8").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op9").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op10").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op11").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op12").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op13").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op14").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op15").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op16").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op17").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op18").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op19").Value
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = rsOtherInfo.Fields("op20").Value
                        tmpcnt = tmpcnt + 1

                    End If
                End If

                Call AddNewRow(MastList, MyArray, rs1.Fields("Vchcode").Value, 1, 1, 1, 0)

                ' ListViewItem(MyArray) uses element 0 as the item text and each later element as
                ' a subitem, so the whole 201-slot buffer becomes one row.
                MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                ' The Tag holds five fields, each followed by a semicolon: voucher code, series
                ' code, voucher type 31, this voucher's running number and the total from the
                ' count query. For example, 1024;7;31;3;12; is the third of twelve vouchers. Every
                ' sub-row below gets the same Tag as its line.
                MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                'unapproved voucher rows are shown in maroon
                If ((rs2.Fields("approvalstatus1").Value = 0 And rs2.Fields("approvalstatus2").Value <> 0)) Then MyRow.ForeColor = System.Drawing.Color.Maroon


                ' The line row is added before its sub-rows so that serial, batch, parameter and
                ' MRP details appear directly beneath it.
                MastList.Items.Add(MyRow)

                'rpt sel --for if user want to print detail serial no and batch no entry in a new line from here
                If ReportFilters.Item(5) = "Y" Then   'serial no
                    ' Serial sub-rows list the serial numbers recorded for this item on this
                    ' voucher within the date range.
                    Que1 = ("select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rs1.Fields("mastercode1").Value & " and vchtype=" & 31 & " and vchcode=" & rs1.Fields("vchcode").Value & " ")
                    Que1 = (Que1 & " and dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & PV(CDate(ReportFilters.Item(2)), 0, False) & " ")
                    rsSerial = New ADODB.Recordset

                    rsSerial = ExecuteQuery.RunSqlQueryReturn(Que1, 1)
                    ' A heading row is added only when serial records exist.
                    If rsSerial.RecordCount > 0 Then
                        MyArray(0) = ""
                        MyArray(1) = ""

                        ' Indexes 0 and 1 were just blanked, so tmpcnt starts at 2. The heading
                        ' text lands at index 4, which is the Item Name column when the marker
                        ' column is absent.
                        tmpcnt = 2
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = "***** serial no. wise details *****"
                        tmpcnt = tmpcnt + 1

                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1

                        MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                        MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                        ' Green marks heading rows and chocolate marks detail rows in each sub-row
                        ' block.
                        MyRow.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(MyRow)
                    End If
                    ' Each serial record becomes one detail row. Records whose vchtype is 0 are
                    ' passed over.
                    Do While rsSerial.EOF = False
                        If rsSerial.Fields("vchtype").Value <> 0 Then
                            MyArray(0) = ""
                            MyArray(1) = ""

                            tmpcnt = 2
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1

                            ' The quantity, and v3 when amounts are shown, are printed as absolute
                            ' values. They are joined to the serial number with seven spaces: a
                            ' space, Space(5) and a space.
                            If rsSerial.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(4) = "Y" Then
                                    MyArray(tmpcnt) = rsSerial.Fields("serialno").Value & " " & Space(5) & " " & FV(rsSerial.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FV(rsSerial.Fields("v3").Value, 2)
                                    tmpcnt = tmpcnt + 1
                                Else
                                    MyArray(tmpcnt) = rsSerial.Fields("serialno").Value & " " & Space(5) & " " & FV(rsSerial.Fields("mainqty").Value, 2)
                                    tmpcnt = tmpcnt + 1
                                End If
                            Else
                                If ReportFilters.Item(4) = "Y" Then
                                    MyArray(tmpcnt) = rsSerial.Fields("serialno").Value & " " & Space(5) & " " & FV(rsSerial.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FV(rsSerial.Fields("v3").Value * -1, 2)
                                    tmpcnt = tmpcnt + 1
                                Else
                                    MyArray(tmpcnt) = rsSerial.Fields("serialno").Value & " " & Space(5) & " " & FV(rsSerial.Fields("mainqty").Value * -1, 2)
                                    tmpcnt = tmpcnt + 1
                                End If
                            End If


                            ' Three blank cells close the detail row, matching the heading row's
                            ' layout.
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1

                            MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                            MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                            MyRow.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(MyRow)

                        End If
                        rsSerial.MoveNext()
                    Loop
                End If

                If ReportFilters.Item(6) = "Y" Then  'Batch no
                    ' Batch sub-rows match the item through batchdetails.mastercode2 and otherwise
                    ' follow the serial layout. There is a heading when any record exists, then
                    ' one row per record with non-zero vchtype.
                    que1 = ("select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rs1.Fields("mastercode1").Value & " and vchtype=" & 31 & " and vchcode=" & rs1.Fields("vchcode").Value & "")
                    que1 = (que1 & " and dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & PV(CDate(ReportFilters.Item(2)), 0, False) & " ")

                    rsBatch = New ADODB.Recordset

                    rsBatch = ExecuteQuery.RunSqlQueryReturn(que1, 1)
                    If rsBatch.RecordCount > 0 Then

                        MyArray(0) = ""
                        MyArray(1) = ""

                        tmpcnt = 2
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = "***** Batch wise details *****"
                        tmpcnt = tmpcnt + 1


                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1

                        MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                        MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                        MyRow.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(MyRow)
                    End If
                    Do While rsBatch.EOF = False
                        If rsBatch.Fields("vchtype").Value <> 0 Then
                            MyArray(0) = ""
                            MyArray(1) = ""

                            tmpcnt = 2
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            If rsBatch.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(4) = "Y" Then
                                    ' Uses the same text shape as the serial rows: the batch
                                    ' number, then the absolute quantity and, with amounts on, the
                                    ' absolute v3.
                                    MyArray(tmpcnt) = rsBatch.Fields("batchno").Value & " " & Space(5) & " " & FV(rsBatch.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FV(rsBatch.Fields("v3").Value, 2)
                                    tmpcnt = tmpcnt + 1
                                Else
                                    MyArray(tmpcnt) = rsBatch.Fields("batchno").Value & " " & Space(5) & " " & FV(rsBatch.Fields("mainqty").Value, 2)
                                    tmpcnt = tmpcnt + 1
                                End If
                            Else
                                If ReportFilters.Item(4) = "Y" Then
                                    MyArray(tmpcnt) = rsBatch.Fields("batchno").Value & " " & Space(5) & " " & FV(rsBatch.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FV(rsBatch.Fields("v3").Value * -1, 2)
                                    tmpcnt = tmpcnt + 1
                                Else
                                    MyArray(tmpcnt) = rsBatch.Fields("batchno").Value & " " & Space(5) & " " & FV(rsBatch.Fields("mainqty").Value * -1, 2)
                                    tmpcnt = tmpcnt + 1
                                End If
                            End If

                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1

                            MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                            MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                            MyRow.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(MyRow)
                        End If
                        rsBatch.MoveNext()
                    Loop
                End If
                If ReportFilters.Item(7) = "Y" Then
                    ' Fetch Item parameters

                    Dim sql As String
                    Dim nos As Object
                    Dim ItemGrp As MasterConfig.udtMasterItemGrp

                    ' The item's parent group code selects the item group master.
                    ' ParameterConfigType 0 reads the parameterconfig rows stored under
                    ' itemgrpcode -1, and any other value reads the rows for the item's parent
                    ' group.
                    ItemGrp = MasterConfig.LoadItemGrpMaster(MasterService.MasterCode2ParGrpCode(rs1.Fields("mastercode1").Value))
                    If ItemGrp.ParameterConfigType = 0 Then
                        sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rs1.Fields("mastercode1").Value & ")"
                    End If
                    Dim rsItemParameters As New Recordset
                    rsItemParameters = ExecuteQuery.RunSqlQueryReturn(sql, 1)
                    ' The loop makes one pass per configuration row. The detail query does not
                    ' depend on the configuration row, so each configuration row lists the same
                    ' detail rows under its own heading.
                    Do While rsItemParameters.EOF = False
                        MyArray(0) = ""
                        MyArray(1) = ""
                        MyArray(2) = ""
                        MyArray(3) = ""
                        MyArray(4) = ""
                        MyArray(5) = ""
                        MyArray(6) = ""
                        MyArray(7) = ""
                        MyArray(8) = ""

                        ' numberofparameter decides how many of the five parameter pairs are
                        ' printed. It is held as Object and compared with 1 to 5 below.
                        nos = rsItemParameters.Fields("numberofparameter").Value
                        ' munit is the name of the master that the item's v1 field points to. It
                        ' is printed in brackets after each quantity.
                        sql = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rs1.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rs1.Fields("mastercode1").Value & ""
                        sql = (sql & " and vchcode=" & rs1.Fields("Vchcode").Value & " and vchtype=" & 31 & " ")
                        sql = (sql & " and dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & PV(CDate(ReportFilters.Item(2)), 0, False) & " ")

                        rsParamDetails = New ADODB.Recordset
                        rsParamDetails = ExecuteQuery.RunSqlQueryReturn(sql, 1)

                        ' The heading appears only when this item has parameter details on this
                        ' voucher within the date range.
                        If rsParamDetails.RecordCount > 0 Then
                            MyArray(0) = ""
                            MyArray(1) = ""

                            tmpcnt = 2
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = "***** Parameters wise details *****"
                            tmpcnt = tmpcnt + 1

                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1

                            MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                            MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                            MyRow.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(MyRow)

                            Do While rsParamDetails.EOF = False
                                MyArray(0) = ""
                                MyArray(1) = ""

                                tmpcnt = 2

                                MyArray(tmpcnt) = ""
                                tmpcnt = tmpcnt + 1
                                MyArray(tmpcnt) = ""
                                tmpcnt = tmpcnt + 1

                                ' Each detail row prints P1 to Pn, where n is numberofparameter.
                                ' Each pair is the configuration caption plus the parameter name
                                ' resolved from its code, followed by the absolute quantity and
                                ' unit. For n = 2 the text reads P1(caption1) : name1 ,
                                ' P2(caption2) : name2 , Qty : quantity(unit). A count outside 1
                                ' to 5 writes no parameter text.
                                If rsParamDetails.Fields("mainqty").Value >= 0 Then
                                    If nos = 1 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    ElseIf nos = 2 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , " & "P2" & "(" & rsItemParameters.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para2").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    ElseIf nos = 3 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , " & "P2" & "(" & rsItemParameters.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para2").Value) & " , " & "P3" & "(" & rsItemParameters.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para3").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    ElseIf nos = 4 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , " & "P2" & "(" & rsItemParameters.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para2").Value) & " , " & "P3" & "(" & rsItemParameters.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para3").Value) & " , " & "P4" & "(" & rsItemParameters.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para4").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    ElseIf nos = 5 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , " & "P2" & "(" & rsItemParameters.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para2").Value) & " , " & "P3" & "(" & rsItemParameters.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para3").Value) & " , " & "P4" & "(" & rsItemParameters.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para4").Value) & " , " & "P5" & "(" & rsItemParameters.Fields("p5").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para5").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    End If
                                Else
                                    ' Negative quantities print as their absolute value, mirroring
                                    ' the branch above.
                                    If nos = 1 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value * -1, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    ElseIf nos = 2 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , " & "P2" & "(" & rsItemParameters.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para2").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value * -1, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    ElseIf nos = 3 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , " & "P2" & "(" & rsItemParameters.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para2").Value) & " , " & "P3" & "(" & rsItemParameters.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para3").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value * -1, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    ElseIf nos = 4 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , " & "P2" & "(" & rsItemParameters.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para2").Value) & " , " & "P3" & "(" & rsItemParameters.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para3").Value) & " , " & "P4" & "(" & rsItemParameters.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para4").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value * -1, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    ElseIf nos = 5 Then
                                        MyArray(tmpcnt) = "P1" & "(" & rsItemParameters.Fields("p1").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para1").Value) & " , " & "P2" & "(" & rsItemParameters.Fields("p2").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para2").Value) & " , " & "P3" & "(" & rsItemParameters.Fields("p3").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para3").Value) & " , " & "P4" & "(" & rsItemParameters.Fields("p4").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para4").Value) & " , " & "P5" & "(" & rsItemParameters.Fields("p5").Value & ")" & " : " & MasterService.MasterParameterCode2Name(rsParamDetails.Fields("para5").Value) & " , Qty : " & FV(rsParamDetails.Fields("mainqty").Value * -1, 2) & "(" & rsParamDetails.Fields("munit").Value & ")"
                                        tmpcnt = tmpcnt + 1
                                    End If

                                End If
                                tmpcnt = tmpcnt + 1
                                MyArray(tmpcnt) = ""
                                tmpcnt = tmpcnt + 1
                                MyArray(tmpcnt) = ""
                                tmpcnt = tmpcnt + 1
                                MyArray(tmpcnt) = ""
                                tmpcnt = tmpcnt + 1

                                ' Each parameter detail row is coloured like the other detail rows
                                ' and tagged like its line.
                                MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                                MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                                MyRow.ForeColor = System.Drawing.Color.Chocolate
                                MastList.Items.Add(MyRow)
                                rsParamDetails.MoveNext()
                            Loop
                        End If
                        ' Moves to the next configuration row. The detail recordset is queried
                        ' again on each pass.
                        rsItemParameters.MoveNext()
                    Loop
                End If
                If ReportFilters.Item(8) = "Y" Then  'MRP
                    ' MRP sub-rows read itemmrpwisedetails for the item and voucher in the date
                    ' range, using the serial layout with an MRP: prefix.
                    que1 = ("select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rs1.Fields("mastercode1").Value & " and vchtype=" & 31 & " and vchcode=" & rs1.Fields("vchcode").Value & " ")
                    que1 = (que1 & " and dated >= " & PV(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & PV(CDate(ReportFilters.Item(2)), 0, False) & " ")

                    rsMrp = New ADODB.Recordset

                    rsMrp = ExecuteQuery.RunSqlQueryReturn(que1, 1)
                    If rsMrp.RecordCount > 0 Then
                        MyArray(0) = ""
                        MyArray(1) = ""

                        tmpcnt = 2
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = "***** MRP wise details *****"
                        tmpcnt = tmpcnt + 1

                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1
                        MyArray(tmpcnt) = ""
                        tmpcnt = tmpcnt + 1

                        MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                        MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                        MyRow.ForeColor = System.Drawing.Color.Green
                        MastList.Items.Add(MyRow)
                    End If
                    Do While rsMrp.EOF = False
                        If rsMrp.Fields("vchtype").Value <> 0 Then
                            MyArray(0) = ""
                            MyArray(1) = ""

                            tmpcnt = 2
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1

                            If rsMrp.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(4) = "Y" Then
                                    ' The text reads MRP:value, then seven spaces and the absolute
                                    ' quantity, and with amounts on, seven more spaces and the
                                    ' absolute v3.
                                    MyArray(tmpcnt) = "MRP" & ":" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & FV(rsMrp.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FV(rsMrp.Fields("v3").Value, 2)
                                    tmpcnt = tmpcnt + 1
                                Else
                                    MyArray(tmpcnt) = "MRP" & ":" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & FV(rsMrp.Fields("mainqty").Value, 2)
                                    tmpcnt = tmpcnt + 1
                                End If
                            Else
                                If ReportFilters.Item(4) = "Y" Then
                                    MyArray(tmpcnt) = "MRP" & ":" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & FV(rsMrp.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FV(rsMrp.Fields("v3").Value * -1, 2)
                                    tmpcnt = tmpcnt + 1
                                Else
                                    MyArray(tmpcnt) = "MRP" & ":" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & FV(rsMrp.Fields("mainqty").Value * -1, 2)
                                    tmpcnt = tmpcnt + 1
                                End If
                            End If

                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1
                            MyArray(tmpcnt) = ""
                            tmpcnt = tmpcnt + 1

                            MyRow = New System.Windows.Forms.ListViewItem(MyArray)
                            MyRow.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & 31 & ";" & VchCount & ";" & tmpVchno2 & ";"
                            MyRow.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(MyRow)
                        End If
                        rsMrp.MoveNext()
                    Loop
                End If

                ' Moves to the next line of this voucher. The buffer is blanked again at the start
                ' of the next pass.
                rs1.MoveNext()

            Loop

            ' Moves to the next voucher group. TmpVchCode keeps its value across this step.
            rs2.MoveNext()

        Loop

        ' The column totals go to ShowValueOnFooterNew, and the array it returns replaces the
        ' caller's Throw_Total_Footer because the parameter is ByRef.
        Throw_Total_Footer = ShowValueOnFooterNew(MastList, Throw_Total_Footer)
        ' A completed load ends with the same flags and progress bar handling as the early exit.
        ' reportAbort is left True, so it must be cleared before another call can fetch rows.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the hidden progress bar and the newly added rows repaint before control
        ' returns.
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
