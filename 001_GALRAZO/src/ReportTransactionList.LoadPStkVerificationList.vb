' Fills a ListView with voucher type 36 entries from tran1 and tran2 for a date range, optionally
' limited to one series or to a tagged series group. It lists either one row per voucher or, when
' filter 3 is "Y", one row per line item, with optional parameter breakdown rows under each line.
' The method first checks the refresh guard, then resolves the series group and how many
' optional-field columns the chosen series defines. It then builds the columns, writes the header
' labels, composes and runs the SQL, and walks the recordset row by row. One reused string array,
' ColArrayData, carries each row's cells into a new ListViewItem, and a running index keeps the
' cells aligned with the columns that were added. Cancellation and completion go through the
' shared AppGlobals.reportAbort and AppGlobals.tmpentercnt flags, which the method sets at both of
' its normal exits.
Imports ADODB
Imports GALRAZO.ConnectionClass
Imports System.Data.SqlClient
Imports System.Math
Imports System.Data.SQLite

Partial Public Class ReportTransactionList


    ''' <summary>
    ''' Reads its options from ReportFilters by position: 0 is the series name or "--All Series--",
    ''' 1 and 2 are the from and to dates, 3 is line-item detail, 4 is the master1 column shown as
    ''' the item name, 5 is narrations, 8 is the parameter breakdown, 10 is other-info fields and 11
    ''' is approval mode; the flag entries are compared with "Y" or "N". ReportReload is set True
    ''' once the list is built, which lets the guard below skip a later call while RefreshReport is
    ''' ticked.
    ''' </summary>
    Public Sub LoadPStkVerificationList(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Settings snapshots used throughout: the series configuration, the company options for
        ' tag series groups, and the inventory settings for quantity decimals and barcode
        ' handling.
        Dim GetMasterSeries As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim COMPANY As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim Inv As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim RFDET As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Row counter for the progress bar; it starts at 1 so the first row already shows a
        ' non-zero percentage.
        Dim TotReportLineItems As Long
        ' These flags always end up as a prefix of True values, Flag1 through FlagN for OptFld N,
        ' and they decide which optional-field captions become columns.
        Dim Flag1 As Boolean, Flag2 As Boolean, Flag3 As Boolean, Flag4 As Boolean, _
            Flag5 As Boolean, Flag6 As Boolean, Flag7 As Boolean, Flag8 As Boolean, _
            Flag9 As Boolean, Flag10 As Boolean, Flag11 As Boolean, Flag12 As Boolean, _
            Flag13 As Boolean, Flag14 As Boolean, Flag15 As Boolean, Flag16 As Boolean, _
            Flag17 As Boolean, Flag18 As Boolean, Flag19 As Boolean, Flag20 As Boolean
        ' Running cell index into ColArrayData; each field advances it even when the value is
        ' null, so later cells stay under their own columns.
        Dim CountNo As Double
        Dim ColArrayData() As String
        Dim LstItem As ListViewItem
        Dim SqlText As String
        Dim MasterData As ADODB.Recordset
        Dim ObjectData As ADODB.Recordset
        ' Assigning the expression 0 - 1 to a String stores "-1"; that text is spliced into a SQL
        ' IN list, so without a lookup result the series filter becomes seriescode in (-1).
        Dim TagSeriesGroup As String = 0 - 1

        ' Once a previous call has set ReportReload, ticking RefreshReport makes this call leave
        ' the list as it is and only set the shared flags and hide the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        If COMPANY.GeneralDetails.EnableTagSeriesGroup Then
            Dim MasterData1 As New ADODB.Recordset
            MasterData1.CursorLocation = CursorLocationEnum.adUseClient
            ' The configured group code is concatenated into the query; the p1 field of the
            ' matching master1 row is later used verbatim as the contents of an IN (...) list.
            SqlText = " select top 1 p1 from master1  where mastertype=51 and code =" & COMPANY.GeneralDetails.TagSeriesGroup & " "
            MasterData1 = QueryExecutor.RunSqlQueryReturn(SqlText, 1)
            ' When no row matches, TagSeriesGroup keeps "-1".
            If MasterData1.RecordCount > 0 Then
                TagSeriesGroup = MasterData1.Fields("p1").Value
            End If
        End If


        ' Optional-field captions depend on the chosen series, so this block runs only for a
        ' single series; with "--All Series--" all flags stay False and the fixed Op1–Op20
        ' captions are used instead.
        If ReportFilters.Item(0) <> "--All Series--" Then
            ' The series name is turned into its code for voucher type 36 and its configuration is
            ' loaded; RFDET is read again when the captions are added.
            RFDET = GetMasterSeries.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 36), "OptionalWindow", 0)
            ' OptFld N switches on Flag1 through FlagN. For example, OptFld 3 sets Flag1–Flag3,
            ' giving columns for udtMasterOptionalFld(0) to (2); a value outside 1–20 sets none.
            If RFDET.OptFld = 1 Then
                Flag1 = True
            ElseIf RFDET.OptFld = 2 Then
                Flag1 = True
                Flag2 = True
            ElseIf RFDET.OptFld = 3 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
            ElseIf RFDET.OptFld = 4 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
            ElseIf RFDET.OptFld = 5 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
            ElseIf RFDET.OptFld = 6 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
            ElseIf RFDET.OptFld = 7 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
            ElseIf RFDET.OptFld = 8 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
            ElseIf RFDET.OptFld = 9 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
            ElseIf RFDET.OptFld = 10 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
            ElseIf RFDET.OptFld = 11 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
            ElseIf RFDET.OptFld = 12 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
            ElseIf RFDET.OptFld = 13 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
                Flag13 = True
            ElseIf RFDET.OptFld = 14 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
                Flag13 = True
                Flag14 = True
            ElseIf RFDET.OptFld = 15 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
                Flag13 = True
                Flag14 = True
                Flag15 = True
            ElseIf RFDET.OptFld = 16 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
                Flag13 = True
                Flag14 = True
                Flag15 = True
                Flag16 = True
            ElseIf RFDET.OptFld = 17 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
                Flag13 = True
                Flag14 = True
                Flag15 = True
                Flag16 = True
                Flag17 = True
            ElseIf RFDET.OptFld = 18 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
                Flag13 = True
                Flag14 = True
                Flag15 = True
                Flag16 = True
                Flag17 = True
                Flag18 = True
            ElseIf RFDET.OptFld = 19 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
                Flag13 = True
                Flag14 = True
                Flag15 = True
                Flag16 = True
                Flag17 = True
                Flag18 = True
                Flag19 = True
            ElseIf RFDET.OptFld = 20 Then
                Flag1 = True
                Flag2 = True
                Flag3 = True
                Flag4 = True
                Flag5 = True
                Flag6 = True
                Flag7 = True
                Flag8 = True
                Flag9 = True
                Flag10 = True
                Flag11 = True
                Flag12 = True
                Flag13 = True
                Flag14 = True
                Flag15 = True
                Flag16 = True
                Flag17 = True
                Flag18 = True
                Flag19 = True
                Flag20 = True
            End If
        End If

        ' Set before the list is rebuilt, so a run that is aborted part-way still counts as loaded
        ' for the guard above.
        ReportReload = True
        LableHading.Text = "List of Physical Stock Taking"
        ' Items and columns are both cleared so that columns from another report layout do not
        ' remain.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ' Column order defines the cell positions used later: 0 Date, 1 Vch No., 2 Location, 3
        ' Type, then item columns, narrations and optional fields, each only when its filter is
        ' "Y".
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Location", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        ' The detail layout adds the item columns at positions 4–6.
        If ReportFilters.Item(3) = "Y" Then
            MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        End If
        ' Narration columns follow directly, at 7–8 in the detail layout or at 4–5 in the voucher
        ' layout.
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Narration 1", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Narration 2", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(10) = "Y" Then
            If ReportFilters.Item(0) <> "--All Series--" Then
                ' Captions come from the series configuration, one column for each set flag, in
                ' flag order.
                If Flag1 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If Flag2 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If Flag3 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If Flag4 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If Flag5 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If Flag6 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If Flag7 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If Flag8 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If Flag9 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If Flag10 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If Flag11 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If Flag12 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If Flag13 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If Flag14 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If Flag15 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If Flag16 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If Flag17 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If Flag18 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If Flag19 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If Flag20 Then MastList.Columns.Add(RFDET.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
            Else
                ' Without a single series there are no captions to read, so all twenty generic
                ' columns are added.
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

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Runs after every column is in place, so it works on the final column set.
        ShowHeadersInListView("PStkVerificationList", MastList)
        ' Slots 0–90 give room for every layout; the widest, detail with narrations and optional
        ' fields, uses slots 0–28. Each ListViewItem gets all 91 strings, and Details view shows
        ' only those that have a column.
        ReDim ColArrayData(90)

        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        ' The From/To header uses ConvertTimeStampToLocalDate when the company date type equals
        ' CompanyDateTypeAD, and a plain dd-MM-yyyy format otherwise; the row dates below follow
        ' the same rule.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
            Lbl_Header5.Text = "From : " & ConvertTimeStampToLocalDate(CDate(ReportFilters.Item(1))) & " To : " & ConvertTimeStampToLocalDate(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        ' Shared by both layouts, since only one of the two loops runs.
        TotReportLineItems = 1
        MasterData = New ADODB.Recordset
        If ReportFilters.Item(3) = "Y" Then
            ' Detail query: one row per voucher line from tran2, with the voucher-level values
            ' (v40 as approvalstatus, and both narrations) pulled from tran1 by correlated
            ' subqueries on vchcode.
            SqlText = "select seriescode,dated,vchtype,vchcode,srno,vchno,[type] as type1 , (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus   " & _
                      ",(select narration1 from tran1 where vchcode=tran2.vchcode) as Narr1" & _
                      ",(select narration2 from tran1 where vchcode=tran2.vchcode) as Narr2"
            ' The item name column is chosen by filter 4; any ] in it is doubled so the name stays
            ' inside the square-bracket identifier. mastercode2 and v4 are resolved to names for
            ' the Location and Unit cells, and v1 is the quantity.
            SqlText = SqlText & ",mastercode1,(select [" & Replace(CStr(ReportFilters.Item(4)), "]", "]]") & "] from master1 where code=tran2.mastercode1) as iname" & _
                      ",mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname" & _
                      ",v4,(select name from master1 where code=tran2.v4) as munit" & _
                      ",v1"
            ' Only voucher type 36 lines with trantype 1 are listed.
            SqlText = SqlText & " from tran2 where vchtype=36 and trantype=1 "
            ' In approval mode "N" only vouchers whose v40 is non-zero or whose approvalstatus is
            ' 0 are kept; in mode "Y" all vouchers are listed and the unapproved ones are coloured
            ' later.
            If ReportFilters.Item(11) = "N" Then
                SqlText = SqlText & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 36 & " )  "
            End If
            If ReportFilters.Item(0) <> "--All Series--" Then
                SqlText = SqlText & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 36) & "  "
            Else
                ' Without a specific series, the tag series group limits the series when it is
                ' enabled; otherwise every series is included.
                If COMPANY.GeneralDetails.EnableTagSeriesGroup Then
                    SqlText = SqlText & " and seriescode in (" & TagSeriesGroup & ") "
                End If
            End If
            ' Both ends of the date range are inclusive.
            SqlText = SqlText & " and dated >= " & DateToSqlString(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " "
            ' Ordering by vchcode after date and number keeps each voucher's lines together, which
            ' the blanking of repeated header cells relies on; srno keeps the lines in entry
            ' order.
            SqlText = SqlText & " order by dated,vchno,vchcode,srno"
            ' Starts at 9999999, so any first row whose vchcode differs from it prints its voucher
            ' header cells.
            Dim PrevVchcode As Long = 9999999

            MasterData = QueryExecutor.RunSqlQueryReturn(SqlText, 1)
            While MasterData.EOF = False
                ' Checked once per row. This method never sets reportAbort to False, so it must be
                ' False on entry; otherwise the loop returns on the first row, leaving the rows
                ' added so far in the list.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                ' Percentage of rows done: with a RecordCount of 4 the bar reads 25, 50, 75 and
                ' 100.
                PrgressBar.Value = (TotReportLineItems / MasterData.RecordCount) * 100
                TotReportLineItems = TotReportLineItems + 1
                ' Every slot is blanked before each row.
                For SlotNo As Integer = 10 To UBound(ColArrayData)
                    ColArrayData(SlotNo) = ""
                Next
                ColArrayData(0) = ""
                ColArrayData(1) = ""
                ColArrayData(2) = ""
                ColArrayData(3) = ""
                ColArrayData(4) = ""
                ColArrayData(5) = ""
                ColArrayData(6) = ""
                ColArrayData(7) = ""
                ColArrayData(8) = ""
                ColArrayData(9) = ""
                CountNo = 0
                If PrevVchcode <> MasterData.Fields("vchcode").Value Then
                    If IsDBNull(MasterData.Fields("dated").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                            ColArrayData(CountNo) = ConvertTimeStampToLocalDate(CDate(MasterData.Fields("dated").Value))
                        Else
                            ColArrayData(CountNo) = Format(MasterData.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                    End If
                    ' Advanced outside the null check, so a null date leaves slot 0 blank without
                    ' shifting the rest.
                    CountNo = CountNo + 1
                    If IsDBNull(MasterData.Fields("vchno").Value) = False Then ColArrayData(CountNo) = Trim(MasterData.Fields("vchno").Value)
                    CountNo = CountNo + 1
                    If IsDBNull(MasterData.Fields("mcname").Value) = False Then ColArrayData(CountNo) = MasterData.Fields("mcname").Value
                    CountNo = CountNo + 1
                    ' type1 codes 0–6 map to the labels shown; any other value leaves the Type
                    ' cell blank.
                    If IsDBNull(MasterData.Fields("type1").Value) = False Then
                        If MasterData.Fields("type1").Value = 0 Then ColArrayData(CountNo) = "Item"
                        If MasterData.Fields("type1").Value = 1 Then ColArrayData(CountNo) = "Parameter"
                        If MasterData.Fields("type1").Value = 2 Then ColArrayData(CountNo) = "UBC"
                        If MasterData.Fields("type1").Value = 3 Then ColArrayData(CountNo) = "Parameter Batch"
                        If MasterData.Fields("type1").Value = 4 Then ColArrayData(CountNo) = "Batch"
                        If MasterData.Fields("type1").Value = 5 Then ColArrayData(CountNo) = "Serial No"
                        If MasterData.Fields("type1").Value = 6 Then ColArrayData(CountNo) = "MRP"
                    End If
                    CountNo = CountNo + 1
                Else
                    ' Still advances four positions so the item cells land at 4–6 on every line.
                    ColArrayData(CountNo) = "" : CountNo = CountNo + 1
                    ColArrayData(CountNo) = "" : CountNo = CountNo + 1
                    ColArrayData(CountNo) = "" : CountNo = CountNo + 1
                    ColArrayData(CountNo) = "" : CountNo = CountNo + 1
                End If

                If IsDBNull(MasterData.Fields("iname").Value) = False Then ColArrayData(CountNo) = MasterData.Fields("iname").Value
                CountNo = CountNo + 1
                If IsDBNull(MasterData.Fields("v1").Value) = False Then ColArrayData(CountNo) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData.Fields("v1").Value), Inv.QtyDecimal)
                CountNo = CountNo + 1
                If IsDBNull(MasterData.Fields("munit").Value) = False Then ColArrayData(CountNo) = MasterData.Fields("munit").Value
                CountNo = CountNo + 1

                ' Narrations belong to the voucher, so, like the header cells, they appear only on
                ' the voucher's first line.
                If ReportFilters.Item(5) = "Y" Then
                    If PrevVchcode <> MasterData.Fields("vchcode").Value Then
                        If IsDBNull(MasterData.Fields("Narr1").Value) = False Then ColArrayData(CountNo) = MasterData.Fields("Narr1").Value
                        CountNo = CountNo + 1
                        If IsDBNull(MasterData.Fields("Narr2").Value) = False Then ColArrayData(CountNo) = MasterData.Fields("Narr2").Value
                        CountNo = CountNo + 1
                    Else
                        ColArrayData(CountNo) = "" : CountNo = CountNo + 1
                        ColArrayData(CountNo) = "" : CountNo = CountNo + 1
                    End If
                End If


                ' Other-info values are looked up per line, so each line of a voucher repeats the
                ' same op1–op20 values. They start at the current index, which is 7 without
                ' narrations or 9 with them, and end at 26 or 28.
                If ReportFilters.Item(10) = "Y" Then
                    SqlText = "select * from vchotherinfo where vchcode=" & MasterData.Fields("vchcode").Value & ""
                    ObjectData = New ADODB.Recordset
                    ObjectData = QueryExecutor.RunSqlQueryReturn(SqlText, 1)
                    ' When the voucher has no vchotherinfo row, these slots stay blank from the
                    ' reset above.
                    If ObjectData.RecordCount > 0 Then
                        ColArrayData(CountNo) = ObjectData.Fields("op1").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op2").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op3").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op4").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op5").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op6").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op7").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op8").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op9").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op10").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op11").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op12").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op13").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op14").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op15").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op16").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op17").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op18").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op19").Value : CountNo = CountNo + 1
                        ColArrayData(CountNo) = ObjectData.Fields("op20").Value : CountNo = CountNo + 1
                    End If
                End If

                ' Updated before the parameter rows are added, so those rows do not affect the
                ' header grouping.
                PrevVchcode = MasterData.Fields("vchcode").Value
                LstItem = New ListViewItem(ColArrayData)
                ' The tag holds vchcode;vchtype;seriescode with a trailing separator, for example
                ' "120;36;5;", for code that reads the selected row; the parameter rows below get
                ' no tag.
                LstItem.Tag = MasterData.Fields("vchcode").Value & ";" & MasterData.Fields("vchtype").Value & ";" & MasterData.Fields("seriescode").Value & ";"
                ' Here approvalstatus is tran1.v40 from the subquery; a value of 0 in approval
                ' mode "Y" paints the line maroon.
                If ReportFilters.Item(11) = "Y" And MasterData.Fields("approvalstatus").Value = 0 Then LstItem.ForeColor = Color.Maroon
                MastList.Items.Add(LstItem)


                ' A parameter breakdown is added only for lines whose type1 is 1, directly under
                ' that line.
                If ReportFilters.Item(8) = "Y" And MasterData.Fields("type1").Value = 1 Then

                    Dim paramsno As Integer
                    Dim ItemGrp As MasterConfig.udtMasterItemGrp
                    ' The item's parameter group decides where the layout comes from:
                    ' ParameterConfigType 0 reads the parameterconfig row stored under item group
                    ' code -1, and any other value reads the row for the item's parent group in
                    ' master1.
                    ItemGrp = MasterSettings.LoadItemGrpMaster(AppGlobals.MasterData.MasterCode2ParGrpCode(MasterData.Fields("mastercode1").Value))
                    Dim dr As String
                    If ItemGrp.ParameterConfigType = 0 Then
                        dr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        dr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & _
                           "select parentgrp from master1 as m where m.code=" & MasterData.Fields("mastercode1").Value & ")"
                    End If
                    Dim dt As ADODB.Recordset = New ADODB.Recordset
                    dt = QueryExecutor.RunSqlQueryReturn(dr, 1)
                    ' If no configuration row comes back, paramsno stays 0, none of the layout
                    ' branches below fires, and the heading and value rows are added with blank
                    ' cells.
                    paramsno = 0
                    Dim v1, v2, v3, v4, v5 As String
                    ' Each pass overwrites paramsno and v1–v5, so when several rows come back the
                    ' last one is used; a null parameter name becomes an empty string.
                    While dt.EOF = False
                        v1 = ""
                        v2 = ""
                        v3 = ""
                        v4 = ""
                        v5 = ""
                        paramsno = dt.Fields("numberofparameter").Value
                        If Not IsDBNull(dt.Fields("p1").Value) Then v1 = dt.Fields("p1").Value
                        If Not IsDBNull(dt.Fields("p2").Value) Then v2 = dt.Fields("p2").Value
                        If Not IsDBNull(dt.Fields("p3").Value) Then v3 = dt.Fields("p3").Value
                        If Not IsDBNull(dt.Fields("p4").Value) Then v4 = dt.Fields("p4").Value
                        If Not IsDBNull(dt.Fields("p5").Value) Then v5 = dt.Fields("p5").Value
                        dt.MoveNext()
                    End While


                    ' All slots are cleared so the green heading row shows only "Parameters",
                    ' placed in slot 2 under the Location column.
                    ColArrayData(0) = ""
                    ColArrayData(1) = ""
                    ColArrayData(2) = ""
                    ColArrayData(3) = ""
                    ColArrayData(4) = ""
                    ColArrayData(5) = ""
                    ColArrayData(6) = ""
                    ColArrayData(7) = ""
                    ColArrayData(8) = ""
                    ColArrayData(9) = ""
                    For ParSlotNo As Integer = 10 To UBound(ColArrayData)
                        ColArrayData(ParSlotNo) = ""
                    Next
                    ColArrayData(2) = "Parameters"
                    LstItem = New ListViewItem(ColArrayData)
                    LstItem.ForeColor = Color.Green
                    MastList.Items.Add(LstItem)

                    ' Only slots 0–9 need clearing here, because slots from 10 up are still blank
                    ' from the loop above and the widest layout reaches only slot 7.
                    ColArrayData(0) = ""
                    ColArrayData(1) = ""
                    ColArrayData(2) = ""
                    ColArrayData(3) = ""
                    ColArrayData(4) = ""
                    ColArrayData(5) = ""
                    ColArrayData(6) = ""
                    ColArrayData(7) = ""
                    ColArrayData(8) = ""
                    ColArrayData(9) = ""
                    ' Column heading row: "UBC/Batch" at slot 0 when barcodes are kept, then the
                    ' paramsno parameter names, then Qty and Unit. With paramsno 2 the row reads
                    ' UBC/Batch, v1, v2, Qty, Unit.
                    If paramsno = 1 Then
                        If Inv.udtInvParameterDet.MaintainBarcode = True Then
                            ColArrayData(0) = "UBC/Batch"
                        End If
                        ColArrayData(1) = v1
                        ColArrayData(2) = "Qty"
                        ColArrayData(3) = "Unit"
                    ElseIf paramsno = 2 Then
                        If Inv.udtInvParameterDet.MaintainBarcode = True Then
                            ColArrayData(0) = "UBC/Batch"
                        End If
                        ColArrayData(1) = v1
                        ColArrayData(2) = v2
                        ColArrayData(3) = "Qty"
                        ColArrayData(4) = "Unit"
                    ElseIf paramsno = 3 Then
                        If Inv.udtInvParameterDet.MaintainBarcode = True Then
                            ColArrayData(0) = "UBC/Batch"
                        End If
                        ColArrayData(1) = v1
                        ColArrayData(2) = v2
                        ColArrayData(3) = v3
                        ColArrayData(4) = "Qty"
                        ColArrayData(5) = "Unit"
                    ElseIf paramsno = 4 Then
                        If Inv.udtInvParameterDet.MaintainBarcode = True Then
                            ColArrayData(0) = "UBC/Batch"
                        End If
                        ColArrayData(1) = v1
                        ColArrayData(2) = v2
                        ColArrayData(3) = v3
                        ColArrayData(4) = v4
                        ColArrayData(5) = "Qty"
                        ColArrayData(6) = "Unit"
                    ElseIf paramsno = 5 Then
                        If Inv.udtInvParameterDet.MaintainBarcode = True Then
                            ColArrayData(0) = "UBC/Batch"
                        End If
                        ColArrayData(1) = v1
                        ColArrayData(2) = v2
                        ColArrayData(3) = v3
                        ColArrayData(4) = v4
                        ColArrayData(5) = v5
                        ColArrayData(6) = "Qty"
                        ColArrayData(7) = "Unit"
                    End If

                    ' The heading row is blue; the value rows below reuse the same positions.
                    LstItem = New ListViewItem(ColArrayData)
                    LstItem.ForeColor = Color.Blue
                    MastList.Items.Add(LstItem)


                    Dim SqlText1 As String
                    ' Fetches the values for this exact line by item code, line srno, voucher code
                    ' and type 36; munit is the name of the master whose code is the item's own
                    ' v1.
                    SqlText1 = "Select bcn,para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & MasterData.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & MasterData.Fields("mastercode1").Value & ""
                    SqlText1 = SqlText1 & " and itemsrno=" & MasterData.Fields("srno").Value & " and vchcode=" & MasterData.Fields("Vchcode").Value & " and vchtype=" & 36 & " "
                    Dim MasterData1 As New ADODB.Recordset
                    MasterData1 = QueryExecutor.RunSqlQueryReturn(SqlText1, 1)

                    If MasterData1.RecordCount > 0 Then

                        ' Slots are not cleared between value rows; each pass rewrites the same
                        ' positions for the fixed paramsno, so nothing from the previous row
                        ' remains.
                        While MasterData1.EOF = False
                            If paramsno = 1 Then
                                If Inv.udtInvParameterDet.MaintainBarcode = True Then
                                    ColArrayData(0) = MasterData1.Fields("bcn").Value
                                End If
                                ' Parameter codes are converted to names; the quantity sits at
                                ' slot paramsno + 1 and the unit at paramsno + 2.
                                ColArrayData(1) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para1").Value))
                                ColArrayData(2) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value), Inv.QtyDecimal)
                                ' Negative quantities are shown without a sign: a mainqty of -2.5
                                ' is formatted from 2.5.
                                If MasterData1.Fields("mainqty").Value < 0 Then
                                    ColArrayData(2) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value * -1), Inv.QtyDecimal)
                                End If
                                ColArrayData(3) = MasterData1.Fields("munit").Value
                            ElseIf paramsno = 2 Then
                                If Inv.udtInvParameterDet.MaintainBarcode = True Then
                                    ColArrayData(0) = MasterData1.Fields("bcn").Value
                                End If
                                ColArrayData(1) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para1").Value))
                                ColArrayData(2) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para2").Value))
                                ColArrayData(3) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value), Inv.QtyDecimal)
                                If MasterData1.Fields("mainqty").Value < 0 Then
                                    ColArrayData(3) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value * -1), Inv.QtyDecimal)
                                End If
                                ColArrayData(4) = MasterData1.Fields("munit").Value
                            ElseIf paramsno = 3 Then
                                If Inv.udtInvParameterDet.MaintainBarcode = True Then
                                    ColArrayData(0) = MasterData1.Fields("bcn").Value
                                End If
                                ColArrayData(1) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para1").Value))
                                ColArrayData(2) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para2").Value))
                                ColArrayData(3) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para3").Value))
                                ColArrayData(4) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value), Inv.QtyDecimal)
                                If MasterData1.Fields("mainqty").Value < 0 Then
                                    ColArrayData(4) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value * -1), Inv.QtyDecimal)
                                End If
                                ColArrayData(5) = MasterData1.Fields("munit").Value
                            ElseIf paramsno = 4 Then
                                If Inv.udtInvParameterDet.MaintainBarcode = True Then
                                    ColArrayData(0) = MasterData1.Fields("bcn").Value
                                End If
                                ColArrayData(1) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para1").Value))
                                ColArrayData(2) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para2").Value))
                                ColArrayData(3) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para3").Value))
                                ColArrayData(4) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para4").Value))
                                ColArrayData(5) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value), Inv.QtyDecimal)
                                If MasterData1.Fields("mainqty").Value < 0 Then
                                    ColArrayData(5) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value * -1), Inv.QtyDecimal)
                                End If
                                ColArrayData(6) = MasterData1.Fields("munit").Value
                            ElseIf paramsno = 5 Then
                                If Inv.udtInvParameterDet.MaintainBarcode = True Then
                                    ColArrayData(0) = MasterData1.Fields("bcn").Value
                                End If
                                ColArrayData(1) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para1").Value))
                                ColArrayData(2) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para2").Value))
                                ColArrayData(3) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para3").Value))
                                ColArrayData(4) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para4").Value))
                                ColArrayData(5) = AppGlobals.MasterData.MasterParameterCode2Name(CStr(MasterData1.Fields("para5").Value))
                                ColArrayData(6) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value), Inv.QtyDecimal)
                                If MasterData1.Fields("mainqty").Value < 0 Then
                                    ColArrayData(6) = Fn_DecimalPlace_KeepRoundFigure(CStr(MasterData1.Fields("mainqty").Value * -1), Inv.QtyDecimal)
                                End If
                                ColArrayData(7) = MasterData1.Fields("munit").Value
                            End If
                            ' Each value row is added in chocolate colour, after the heading rows
                            ' of its line.
                            LstItem = New ListViewItem(ColArrayData)
                            LstItem.ForeColor = Color.Chocolate
                            MastList.Items.Add(LstItem)
                            MasterData1.MoveNext()
                        End While

                    End If
                End If

                ' Advancing only after the parameter rows keeps them under their own line.
                MasterData.MoveNext()
            End While
        Else
            ' Voucher layout: one row per voucher from tran1, with its narrations, v2 resolved to
            ' the Location name, and v40 returned as approval.
            SqlText = "select seriescode,dated,vchtype,vchcode,vchno,[type] as type1,narration1,narration2"
            SqlText = SqlText & ",v2,(select name from master1 where code=tran1.v2) as mcname , v40 as approval"
            SqlText = SqlText & " from tran1 where vchtype=36  "

            ' Applies the same approval, series and date filters as the detail query, directly on
            ' tran1.
            If ReportFilters.Item(11) = "N" Then
                SqlText = SqlText & " and (v40 <> 0 or approvalstatus=0) "
            End If
            If ReportFilters.Item(0) <> "--All Series--" Then
                SqlText = SqlText & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 36) & "  "
            Else
                If COMPANY.GeneralDetails.EnableTagSeriesGroup Then
                    SqlText = SqlText & " and seriescode in (" & TagSeriesGroup & ") "
                End If
            End If
            SqlText = SqlText & " and dated >= " & DateToSqlString(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " "
            ' No line order is needed here because each voucher is a single row.
            SqlText = SqlText & " order by dated,vchno,vchcode"
            MasterData = QueryExecutor.RunSqlQueryReturn(SqlText, 1)
            While MasterData.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                ' Uses the same progress formula as the detail loop.
                PrgressBar.Value = (TotReportLineItems / MasterData.RecordCount) * 100
                TotReportLineItems = TotReportLineItems + 1
                For SlotNo As Integer = 10 To UBound(ColArrayData)
                    ColArrayData(SlotNo) = ""
                Next
                ColArrayData(0) = ""
                ColArrayData(1) = ""
                ColArrayData(2) = ""
                ColArrayData(3) = ""
                ColArrayData(4) = ""
                ColArrayData(5) = ""
                ColArrayData(6) = ""
                ColArrayData(7) = ""
                ColArrayData(8) = ""
                ColArrayData(9) = ""
                ' Cells are written at fixed positions here because there is no grouping: 0 date,
                ' 1 number, 2 location, 3 type.
                If IsDBNull(MasterData.Fields("dated").Value) = False Then
                    If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                        ColArrayData(0) = ConvertTimeStampToLocalDate(CDate(MasterData.Fields("dated").Value))
                    Else
                        ColArrayData(0) = Format(MasterData.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                End If
                If IsDBNull(MasterData.Fields("vchno").Value) = False Then ColArrayData(1) = Trim(MasterData.Fields("vchno").Value)
                If IsDBNull(MasterData.Fields("mcname").Value) = False Then ColArrayData(2) = MasterData.Fields("mcname").Value
                If IsDBNull(MasterData.Fields("type1").Value) = False Then
                    If MasterData.Fields("type1").Value = 0 Then ColArrayData(3) = "Item"
                    If MasterData.Fields("type1").Value = 1 Then ColArrayData(3) = "Parameter"
                    If MasterData.Fields("type1").Value = 2 Then ColArrayData(3) = "UBC"
                    If MasterData.Fields("type1").Value = 3 Then ColArrayData(3) = "Parameter Batch"
                    If MasterData.Fields("type1").Value = 4 Then ColArrayData(3) = "Batch"
                    If MasterData.Fields("type1").Value = 5 Then ColArrayData(3) = "Serial No"
                    If MasterData.Fields("type1").Value = 6 Then ColArrayData(3) = "MRP"
                End If
                ' Narrations go to slots 4–5, matching the columns added right after Type in this
                ' layout.
                If ReportFilters.Item(5) = "Y" Then
                    If IsDBNull(MasterData.Fields("narration1").Value) = False Then ColArrayData(4) = MasterData.Fields("narration1").Value
                    If IsDBNull(MasterData.Fields("narration2").Value) = False Then ColArrayData(5) = MasterData.Fields("narration2").Value
                End If
                If ReportFilters.Item(10) = "Y" Then
                    ' Other-info values start after the last used column, at 4 without narrations
                    ' or 6 with them, so op1–op20 fill slots 4–23 or 6–25.
                    CountNo = 4
                    If ReportFilters.Item(5) = "Y" Then CountNo = 6
                    SqlText = "select * from vchotherinfo where vchcode=" & MasterData.Fields("vchcode").Value & ""
                    ObjectData = New ADODB.Recordset
                    ObjectData = QueryExecutor.RunSqlQueryReturn(SqlText, 1)
                    If ObjectData.RecordCount > 0 Then
                        For OpNo As Integer = 1 To 20
                            ColArrayData(CountNo) = ObjectData.Fields("op" & OpNo).Value : CountNo = CountNo + 1
                        Next
                    End If
                End If

                LstItem = New ListViewItem(ColArrayData)
                LstItem.Tag = MasterData.Fields("vchcode").Value & ";" & MasterData.Fields("vchtype").Value & ";" & MasterData.Fields("seriescode").Value & ";"
                ' Vouchers with an approval value of 0 turn maroon in approval mode "Y".
                If ReportFilters.Item(11) = "Y" And MasterData.Fields("approval").Value = 0 Then LstItem.ForeColor = Color.Maroon
                MastList.Items.Add(LstItem)
                MasterData.MoveNext()
            End While
        End If
        ' Normal end: sets the same shared flag values as the guard exit. DoEvents lets the form
        ' repaint with the hidden bar and the new rows before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
