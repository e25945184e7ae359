' Builds a register of voucher type 36 (titled "Physical Stock Taking Register") inside a
' details-view ListView, filtered by series, date range and branch. ReportFilters selects between
' two layouts. With item detail on, it reads one row per tran2 line, with optional-field and
' parameter sub-rows. With item detail off, it reads one row per tran1 voucher. Every row is built
' in the shared PrintArr buffer, passed to AddRecordToListView and then added as a ListViewItem.
' The ExitReport label is the single exit point: it ends the ListView update, closes the recordset
' and resets the shared report flags.
Imports System.Management
Imports System.Data.SqlClient
Imports System.Data.SQLite

Partial Public Class InvRepModule

    ''' <summary>
    ''' Fills MastList in place and returns footer totals through Throw_Total_Footer. ReportFilters
    ''' is read by position: 0 series name or "--All Series--", 1 and 2 the inclusive from/to dates,
    ''' 3 "Y" for item lines, 4 the master1 column used as item name, 5 "Y" for narrations, 8 "Y"
    ''' for parameter sub-rows, 10 "Y" for optional-field columns, 11 "Y" to include rows whose
    ''' vchaproval is 0. ReportReload is both read and set, so the caller's variable carries state
    ''' from one call to the next.
    ''' </summary>
    Public Sub LoadPSTRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                               ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                               ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                               ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                               ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The company's date type is compared with this constant when formatting dates. On a
        ' match, dates go through GetEnglishDate; otherwise they are formatted as dd-MM-yyyy.
        Const EnglishDate As String = CompanyDateTypeAD
        ' One-based count of rows read so far, used only to drive the progress bar.
        Dim ReportProgressCnt As Long
        ' Holds the voucher series configuration. It is loaded only when a single series is chosen
        ' and optional fields are requested; it supplies the optional-field count and captions.
        Dim udtMasterConfig As ConfigurationInfo.udtVoucherSeriesConfig


        ' When refresh is ticked and a previous call already set ReportReload, the list is not
        ' rebuilt. The method sets the end-of-report flags, hides the progress bar and leaves
        ' through ExitReport.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents() : GoTo ExitReport
        End If

        ' Setting this to True means a later call made while RefreshReport stays checked takes the
        ' early exit above.
        ReportReload = True
        LableHading.Text = "Physical Stock Taking Register"

        ' Items and columns are both cleared, because the column set depends on the filters and is
        ' rebuilt from scratch below.
        MastList.Items.Clear() : MastList.Refresh() : MastList.Columns.Clear()
        ' Extra WHERE text for the branch filter. It stays empty when the branch is "ALL", or when
        ' ReportBranchGroup is neither "ONE" nor "GROUP".
        Dim SeriesFltr As String = ""

        ' GetBranchGrpName's result is placed inside "seriescode in ( ... )", so it must produce a
        ' list of series codes usable in SQL. The Boolean passed to it is False for "ONE" and True
        ' for "GROUP". The same text is appended to the queries of both layouts.
        If ReportBranchName <> "ALL" Then
            If ReportBranchGroup = "ONE" Then
                SeriesFltr &= " and seriescode in (" & GetBranchGrpName(ReportBranchName, False) & " ) "
            ElseIf ReportBranchGroup = "GROUP" Then
                SeriesFltr &= " and seriescode in (" & GetBranchGrpName(ReportBranchName, True) & " ) "
            End If
        End If
        ' Column order sets the PrintArr layout every row must follow. Indexes 0 to 3 are fixed as
        ' date, voucher number, location and type. If ReportFilters(3) is "Y", item name, qty and
        ' unit follow at 4 to 6. Narration 1 and 2 come next. The optional fields come last.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center) : 'dated
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Center) : 'vchno
        MastList.Columns.Add("Location", 100, HorizontalAlignment.Left) : 'mastercode2
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
        ' Item columns exist only in the line-level layout. Without them, the narration columns
        ' move down to indexes 4 and 5, which is where the voucher-level branch writes them.
        If (ReportFilters(3) = "Y") Then
            MastList.Columns.Add("Item Name", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        End If
        ' Narration columns are added after the item columns. The row builders must fill them in
        ' the same order, using the running cnt index in the line layout.
        If (ReportFilters(5) = "Y") Then
            MastList.Columns.Add("Narration 1", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Narration 2", 100, HorizontalAlignment.Left)
        End If
        ' Twenty flags, one per optional field, mark which opN values are queried and shown. A
        ' given flag n is only set when every flag below it is also set.
        Dim Contitem1 As Boolean = False
        Dim Contitem2 As Boolean = False
        Dim Contitem3 As Boolean = False
        Dim Contitem4 As Boolean = False
        Dim Contitem5 As Boolean = False
        Dim Contitem6 As Boolean = False
        Dim Contitem7 As Boolean = False
        Dim Contitem8 As Boolean = False
        Dim Contitem9 As Boolean = False
        Dim Contitem10 As Boolean = False
        Dim Contitem11 As Boolean = False
        Dim Contitem12 As Boolean = False
        Dim Contitem13 As Boolean = False
        Dim Contitem14 As Boolean = False
        Dim Contitem15 As Boolean = False
        Dim Contitem16 As Boolean = False
        Dim Contitem17 As Boolean = False
        Dim Contitem18 As Boolean = False
        Dim Contitem19 As Boolean = False
        Dim Contitem20 As Boolean = False
        ' Column captions for the optional fields. They are used only for flags that end up True.
        Dim Contcap1 As String = ""
        Dim Contcap2 As String = ""
        Dim Contcap3 As String = ""
        Dim Contcap4 As String = ""
        Dim Contcap5 As String = ""
        Dim Contcap6 As String = ""
        Dim Contcap7 As String = ""
        Dim Contcap8 As String = ""
        Dim Contcap9 As String = ""
        Dim Contcap10 As String = ""
        Dim Contcap11 As String = ""
        Dim Contcap12 As String = ""
        Dim Contcap13 As String = ""
        Dim Contcap14 As String = ""
        Dim Contcap15 As String = ""
        Dim Contcap16 As String = ""
        Dim Contcap17 As String = ""
        Dim Contcap18 As String = ""
        Dim Contcap19 As String = ""
        Dim Contcap20 As String = ""
        ' Optional-field columns are built only when ReportFilters(10) is "Y". Otherwise every
        ' Contitem flag stays False, no opN subqueries are added, and no optional cells are
        ' filled.
        If (ReportFilters(10) = "Y") Then
            ' With all series selected there is no single series configuration to read. All twenty
            ' fields are switched on and given the generic captions Op1 to Op20.
            If (ReportFilters(0) = "--All Series--") Then
                Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True : Contitem14 = True : Contitem15 = True : Contitem16 = True : Contitem17 = True : Contitem18 = True : Contitem19 = True : Contitem20 = True
                Contcap1 = "Op1" : Contcap2 = "Op2" : Contcap3 = "Op3" : Contcap4 = "Op4" : Contcap5 = "Op5" : Contcap6 = "Op6" : Contcap7 = "Op7" : Contcap8 = "Op8" : Contcap9 = "Op9" : Contcap10 = "Op10" : Contcap11 = "Op11" : Contcap12 = "Op12" : Contcap13 = "Op13" : Contcap14 = "Op14" : Contcap15 = "Op15" : Contcap16 = "Op16" : Contcap17 = "Op17" : Contcap18 = "Op18" : Contcap19 = "Op19" : Contcap20 = "Op20"
            Else
                ' Converts the series name into its code for voucher type 36, then loads that
                ' series' configuration. Its OptFld count and udtMasterOptionalFld captions drive
                ' the columns below.
                udtMasterConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(0), 36), "OptionalWindow", 0)
                ' OptFld is a count, and a count of n switches on flags 1 through n. For example,
                ' OptFld = 3 sets Contitem1 to Contitem3 and leaves 4 to 20 False. A value of 0,
                ' or anything outside 1 to 20, matches no branch, so no optional columns are
                ' added.
                If (udtMasterConfig.OptFld = 1) Then
                    Contitem1 = True
                ElseIf (udtMasterConfig.OptFld = 2) Then
                    Contitem1 = True : Contitem2 = True
                ElseIf (udtMasterConfig.OptFld = 3) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True
                ElseIf (udtMasterConfig.OptFld = 4) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True
                ElseIf (udtMasterConfig.OptFld = 5) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True
                ElseIf (udtMasterConfig.OptFld = 6) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True
                ElseIf (udtMasterConfig.OptFld = 7) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True
                ElseIf (udtMasterConfig.OptFld = 8) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True
                ElseIf (udtMasterConfig.OptFld = 9) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True
                ElseIf (udtMasterConfig.OptFld = 10) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True
                ElseIf (udtMasterConfig.OptFld = 11) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True
                ElseIf (udtMasterConfig.OptFld = 12) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True
                ElseIf (udtMasterConfig.OptFld = 13) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True
                ElseIf (udtMasterConfig.OptFld = 14) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True : Contitem14 = True
                ElseIf (udtMasterConfig.OptFld = 15) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True : Contitem14 = True : Contitem15 = True
                ElseIf (udtMasterConfig.OptFld = 16) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True : Contitem14 = True : Contitem15 = True : Contitem16 = True
                ElseIf (udtMasterConfig.OptFld = 17) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True : Contitem14 = True : Contitem15 = True : Contitem16 = True : Contitem17 = True
                ElseIf (udtMasterConfig.OptFld = 18) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True : Contitem14 = True : Contitem15 = True : Contitem16 = True : Contitem17 = True : Contitem18 = True
                ElseIf (udtMasterConfig.OptFld = 19) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True : Contitem14 = True : Contitem15 = True : Contitem16 = True : Contitem17 = True : Contitem18 = True : Contitem19 = True
                ElseIf (udtMasterConfig.OptFld = 20) Then
                    Contitem1 = True : Contitem2 = True : Contitem3 = True : Contitem4 = True : Contitem5 = True : Contitem6 = True : Contitem7 = True : Contitem8 = True : Contitem9 = True : Contitem10 = True : Contitem11 = True : Contitem12 = True : Contitem13 = True : Contitem14 = True : Contitem15 = True : Contitem16 = True : Contitem17 = True : Contitem18 = True : Contitem19 = True : Contitem20 = True
                End If
                ' Flag n takes its caption from udtMasterOptionalFld(n - 1), because the caption
                ' array is zero-based. With OptFld = 3, captions are read from elements 0, 1 and 2
                ' only.
                If (Contitem1 = True) Then Contcap1 = udtMasterConfig.udtMasterOptionalFld(0).Caption
                If (Contitem2 = True) Then Contcap2 = udtMasterConfig.udtMasterOptionalFld(1).Caption
                If (Contitem3 = True) Then Contcap3 = udtMasterConfig.udtMasterOptionalFld(2).Caption
                If (Contitem4 = True) Then Contcap4 = udtMasterConfig.udtMasterOptionalFld(3).Caption
                If (Contitem5 = True) Then Contcap5 = udtMasterConfig.udtMasterOptionalFld(4).Caption
                If (Contitem6 = True) Then Contcap6 = udtMasterConfig.udtMasterOptionalFld(5).Caption
                If (Contitem7 = True) Then Contcap7 = udtMasterConfig.udtMasterOptionalFld(6).Caption
                If (Contitem8 = True) Then Contcap8 = udtMasterConfig.udtMasterOptionalFld(7).Caption
                If (Contitem9 = True) Then Contcap9 = udtMasterConfig.udtMasterOptionalFld(8).Caption
                If (Contitem10 = True) Then Contcap10 = udtMasterConfig.udtMasterOptionalFld(9).Caption
                If (Contitem11 = True) Then Contcap11 = udtMasterConfig.udtMasterOptionalFld(10).Caption
                If (Contitem12 = True) Then Contcap12 = udtMasterConfig.udtMasterOptionalFld(11).Caption
                If (Contitem13 = True) Then Contcap13 = udtMasterConfig.udtMasterOptionalFld(12).Caption
                If (Contitem14 = True) Then Contcap14 = udtMasterConfig.udtMasterOptionalFld(13).Caption
                If (Contitem15 = True) Then Contcap15 = udtMasterConfig.udtMasterOptionalFld(14).Caption
                If (Contitem16 = True) Then Contcap16 = udtMasterConfig.udtMasterOptionalFld(15).Caption
                If (Contitem17 = True) Then Contcap17 = udtMasterConfig.udtMasterOptionalFld(16).Caption
                If (Contitem18 = True) Then Contcap18 = udtMasterConfig.udtMasterOptionalFld(17).Caption
                If (Contitem19 = True) Then Contcap19 = udtMasterConfig.udtMasterOptionalFld(18).Caption
                If (Contitem20 = True) Then Contcap20 = udtMasterConfig.udtMasterOptionalFld(19).Caption
            End If
            ' Each enabled optional field gets a 100-wide column in flag order. That matches the
            ' order in which the row loop fills opf1 to opf20.
            If (Contitem1 = True) Then MastList.Columns.Add(Contcap1, 100, HorizontalAlignment.Left)
            If (Contitem2 = True) Then MastList.Columns.Add(Contcap2, 100, HorizontalAlignment.Left)
            If (Contitem3 = True) Then MastList.Columns.Add(Contcap3, 100, HorizontalAlignment.Left)
            If (Contitem4 = True) Then MastList.Columns.Add(Contcap4, 100, HorizontalAlignment.Left)
            If (Contitem5 = True) Then MastList.Columns.Add(Contcap5, 100, HorizontalAlignment.Left)
            If (Contitem6 = True) Then MastList.Columns.Add(Contcap6, 100, HorizontalAlignment.Left)
            If (Contitem7 = True) Then MastList.Columns.Add(Contcap7, 100, HorizontalAlignment.Left)
            If (Contitem8 = True) Then MastList.Columns.Add(Contcap8, 100, HorizontalAlignment.Left)
            If (Contitem9 = True) Then MastList.Columns.Add(Contcap9, 100, HorizontalAlignment.Left)
            If (Contitem10 = True) Then MastList.Columns.Add(Contcap10, 100, HorizontalAlignment.Left)
            If (Contitem11 = True) Then MastList.Columns.Add(Contcap11, 100, HorizontalAlignment.Left)
            If (Contitem12 = True) Then MastList.Columns.Add(Contcap12, 100, HorizontalAlignment.Left)
            If (Contitem13 = True) Then MastList.Columns.Add(Contcap13, 100, HorizontalAlignment.Left)
            If (Contitem14 = True) Then MastList.Columns.Add(Contcap14, 100, HorizontalAlignment.Left)
            If (Contitem15 = True) Then MastList.Columns.Add(Contcap15, 100, HorizontalAlignment.Left)
            If (Contitem16 = True) Then MastList.Columns.Add(Contcap16, 100, HorizontalAlignment.Left)
            If (Contitem17 = True) Then MastList.Columns.Add(Contcap17, 100, HorizontalAlignment.Left)
            If (Contitem18 = True) Then MastList.Columns.Add(Contcap18, 100, HorizontalAlignment.Left)
            If (Contitem19 = True) Then MastList.Columns.Add(Contcap19, 100, HorizontalAlignment.Left)
            If (Contitem20 = True) Then MastList.Columns.Add(Contcap20, 100, HorizontalAlignment.Left)
        End If

        ' Called only after every column exists, because it receives the finished ListView.
        SetColumnOrder(MastList)

        ' Details view with full-row and multi-row selection. Grid lines keep the blank cells of
        ' repeated voucher rows visually aligned.
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True : MastList.MultiSelect = True
        SetListViewWidth("PSTRegister", MastList)
        ' A single 31-cell buffer is reused for every row. Each row is cleared up to the current
        ' column count before it is refilled. New ListViewItem(PrintArr) receives all 31 strings,
        ' but only as many as there are columns are displayed.
        Dim PrintArr(0 To 30) As String
        ' Suspends ListView redrawing while rows are added. The matching EndUpdate sits under
        ' ExitReport, so it runs on normal completion and on abort.
        MastList.BeginUpdate()

        ' Header 4 shows the series filter text as chosen, including "--All Series--".
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' The date range header follows the same two-way date format rule used for the row dates.
        If Comp_CompanyDateType = EnglishDate Then
            Lbl_Header5.Text = "From : " & GetEnglishDate(CDate(ReportFilters(1))) & " To : " & GetEnglishDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ' Starts at 1 so the first row already shows a non-zero share of progress.
        ReportProgressCnt = 1
        ' cnt is the next PrintArr index to write in the line layout. It mirrors the column order
        ' built above.
        Dim objItem As ListViewItem : Dim cnt As Integer = 0
        Dim Sql As String

        ' Declared outside both branches so the cleanup under ExitReport can close whichever
        ' recordset was opened.
        Dim rsTran As New ADODB.Recordset

        ' Line-level layout: one source row per tran2 line of a voucher, instead of one per tran1
        ' voucher.
        If (ReportFilters(3) = "Y") Then
            ' Every looked-up name is a correlated subquery, so a line whose code has no match
            ' yields a NULL column rather than losing the row. The loop below skips NULLs with
            ' IsDBNull.
            Sql = "select seriescode,dated,vchtype,vchcode,srno,vchno,[type] as type1"
            Sql &= ",(select narration1 from tran1 where vchcode=tran2.mastercode2) as Narr1"
            Sql &= ",(select narration2 from tran1 where vchcode=tran2.mastercode2) as Narr2"
            ' ReportFilters(4) is placed directly into the SQL as the master1 column that supplies
            ' the item name shown in the Item Name cell.
            Sql &= ",mastercode1,(select " & ReportFilters(4) & " from master1 where code=tran2.mastercode1) as iname"
            Sql &= ",mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname"
            Sql &= ",v4,(select name from master1 where code=tran2.v4) as munit"
            Sql &= ",v1"
            ' v40 of the voucher's tran1 row is returned as vchaproval. It is used both in the
            ' WHERE filter and to colour rows in the loop.
            Sql &= ",(Select v40 from tran1 where vchcode = tran2.vchcode) as vchaproval "
            ' One opN subquery per enabled flag, aliased opf1 to opf20. The loop reads these
            ' aliases only under the same flags, so a flag and its column must always be added
            ' together.
            If Contitem1 = True Then Sql &= ",(select op1 from vchotherinfo where vchcode=tran2.vchcode) as opf1"
            If Contitem2 = True Then Sql &= ",(select op2 from vchotherinfo where vchcode=tran2.vchcode) as opf2"
            If Contitem3 = True Then Sql &= ",(select op3 from vchotherinfo where vchcode=tran2.vchcode) as opf3"
            If Contitem4 = True Then Sql &= ",(select op4 from vchotherinfo where vchcode=tran2.vchcode) as opf4"
            If Contitem5 = True Then Sql &= ",(select op5 from vchotherinfo where vchcode=tran2.vchcode) as opf5"
            If Contitem6 = True Then Sql &= ",(select op6 from vchotherinfo where vchcode=tran2.vchcode) as opf6"
            If Contitem7 = True Then Sql &= ",(select op7 from vchotherinfo where vchcode=tran2.vchcode) as opf7"
            If Contitem8 = True Then Sql &= ",(select op8 from vchotherinfo where vchcode=tran2.vchcode) as opf8"
            If Contitem9 = True Then Sql &= ",(select op9 from vchotherinfo where vchcode=tran2.vchcode) as opf9"
            If Contitem10 = True Then Sql &= ",(select op10 from vchotherinfo where vchcode=tran2.vchcode) as opf10"
            If Contitem11 = True Then Sql &= ",(select op11 from vchotherinfo where vchcode=tran2.vchcode) as opf11"
            If Contitem12 = True Then Sql &= ",(select op12 from vchotherinfo where vchcode=tran2.vchcode) as opf12"
            If Contitem13 = True Then Sql &= ",(select op13 from vchotherinfo where vchcode=tran2.vchcode) as opf13"
            If Contitem14 = True Then Sql &= ",(select op14 from vchotherinfo where vchcode=tran2.vchcode) as opf14"
            If Contitem15 = True Then Sql &= ",(select op15 from vchotherinfo where vchcode=tran2.vchcode) as opf15"
            If Contitem16 = True Then Sql &= ",(select op16 from vchotherinfo where vchcode=tran2.vchcode) as opf16"
            If Contitem17 = True Then Sql &= ",(select op17 from vchotherinfo where vchcode=tran2.vchcode) as opf17"
            If Contitem18 = True Then Sql &= ",(select op18 from vchotherinfo where vchcode=tran2.vchcode) as opf18"
            If Contitem19 = True Then Sql &= ",(select op19 from vchotherinfo where vchcode=tran2.vchcode) as opf19"
            If Contitem20 = True Then Sql &= ",(select op20 from vchotherinfo where vchcode=tran2.vchcode) as opf20"
            ' Only tran2 rows of voucher type 36 with trantype 1 or 1001 are listed.
            Sql &= " from tran2 where vchtype=36 and trantype in (1,1001) "
            ' Unless ReportFilters(11) is "Y", vouchers whose tran1.v40 is 0 are excluded at the
            ' database. With "Y" they are kept and shown in maroon by the loop.
            If (ReportFilters(11) <> "Y") Then Sql &= " and vchcode in (select vchcode from tran1 where v40 <> 0) "
            ' "--All Series--" adds no series condition. Any other name is converted to its code
            ' for voucher type 36.
            If (ReportFilters(0) = "--All Series--") Then
                Sql &= "" ''Series Name & FROM & TO DATE Check
            Else
                Sql &= " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 36) & "  "
            End If
            ' Both date bounds are inclusive. The branch filter text is appended after them.
            Sql &= "  and dated >= " & GetSQLDateTime(CDate(ReportFilters(1)), 0, False) & _
                     "  and dated <= " & GetSQLDateTime(CDate(ReportFilters(2)), 0, False) & "  " & SeriesFltr & ""
            ' Sorting by dated, vchno, vchcode and then srno keeps all lines of a voucher together
            ' in line order. The vcode comparison in the loop depends on this: it prints the
            ' voucher header cells only on the first line of each voucher.
            Sql &= " order by dated,vchno,vchcode,srno"

            ' The second argument is the same value used for every query in this method.
            rsTran = QueryExecutor.RunSqlQueryReturn(Sql, 1)

            ' Starts at a value that differs from real voucher codes, so the first row counts as a
            ' new voucher. Afterwards it holds the vchcode of the previous row.
            Dim vcode As Long = 9999999

            ' Abort and progress are handled once per source line. Any sub-rows added for a line
            ' do not move the progress bar.
            While rsTran.EOF = False

                ' ReportAbort is checked before each row, and it is left True at exit. A new run
                ' only proceeds past the first row if something sets it back to False before
                ' calling.
                If ReportAbort = True Then GoTo ExitReport
                ' Percentage from a one-based counter. For example, with 200 rows the 50th row
                ' sets the bar to 50 / 200 * 100 = 25, and the last row sets it to 100.
                PrgressBar.Value = (ReportProgressCnt / rsTran.RecordCount) * 100 : ReportProgressCnt += 1

                ' Clears only as many cells as there are columns, then restarts cnt at 0 for this
                ' row.
                For i = 0 To MastList.Columns.Count - 1 : PrintArr(i) = "" : Next : cnt = 0
                ' On the first line of a voucher, the date, number, location and type cells are
                ' filled. Later lines of the same voucher leave these four cells blank, so each
                ' voucher shows its header once.
                If vcode <> rsTran.Fields("vchcode").Value Then
                    If IsDBNull(rsTran.Fields("dated").Value) = False Then
                        If Comp_CompanyDateType = EnglishDate Then
                            PrintArr(cnt) = GetEnglishDate(rsTran.Fields("dated").Value)
                        Else
                            PrintArr(cnt) = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy")
                        End If : cnt += 1
                    End If
                    ' Voucher number and location are written at fixed indexes 1 and 2, not
                    ' through cnt. The cnt value is resynchronised to 4 below.
                    If IsDBNull(rsTran.Fields("vchno").Value) = False Then PrintArr(1) = Trim(rsTran.Fields("vchno").Value)
                    If IsDBNull(rsTran.Fields("mcname").Value) = False Then PrintArr(2) = rsTran.Fields("mcname").Value
                    ' type1 codes 0 to 6 map to Item, Parameter, UBC, Parameter Batch, Batch,
                    ' Serial No and MRP. Any other value leaves the Type cell blank.
                    If IsDBNull(rsTran.Fields("type1").Value) = False Then
                        If rsTran.Fields("type1").Value = 0 Then PrintArr(3) = "Item"
                        If rsTran.Fields("type1").Value = 1 Then PrintArr(3) = "Parameter"
                        If rsTran.Fields("type1").Value = 2 Then PrintArr(3) = "UBC"
                        If rsTran.Fields("type1").Value = 3 Then PrintArr(3) = "Parameter Batch"
                        If rsTran.Fields("type1").Value = 4 Then PrintArr(3) = "Batch"
                        If rsTran.Fields("type1").Value = 5 Then PrintArr(3) = "Serial No"
                        If rsTran.Fields("type1").Value = 6 Then PrintArr(3) = "MRP"
                    End If
                    ' Both branches leave cnt at 4, the first item column, whether or not the date
                    ' was NULL.
                    cnt = 4
                Else
                    ' Repeated lines of the same voucher write four blanks and advance cnt from 0
                    ' to 4. This keeps the item cells under the right headers.
                    PrintArr(cnt) = "" : cnt += 1 : PrintArr(cnt) = "" : cnt += 1 : PrintArr(cnt) = "" : cnt += 1 : PrintArr(cnt) = "" : cnt += 1
                End If
                ' Item name, qty and unit take indexes 4, 5 and 6. cnt advances even when a value
                ' is NULL, so later cells keep their positions.
                If IsDBNull(rsTran.Fields("iname").Value) = False Then PrintArr(cnt) = rsTran.Fields("iname").Value
                cnt += 1
                ' Quantity is shown with two decimals here, while the parameter rows below use
                ' DefaultInfoSettings.QtyDecimal.
                If IsDBNull(rsTran.Fields("v1").Value) = False Then PrintArr(cnt) = RoundToString(rsTran.Fields("v1").Value, 2)
                cnt += 1
                ' The unit is written at fixed index 6. This equals cnt at this point because the
                ' item block always starts at 4.
                If IsDBNull(rsTran.Fields("munit").Value) = False Then PrintArr(6) = rsTran.Fields("munit").Value
                cnt += 1

                ' Narrations take the next two indexes after unit. With both blocks on, they land
                ' at 7 and 8.
                If (ReportFilters(5) = "Y") Then
                    ' As with the header cells, narrations are shown only on the first line of a
                    ' voucher and left blank on its later lines.
                    If vcode <> rsTran.Fields("vchcode").Value Then
                        If IsDBNull(rsTran.Fields("Narr1").Value) = False Then PrintArr(cnt) = rsTran.Fields("Narr1").Value
                        cnt += 1
                        If IsDBNull(rsTran.Fields("Narr2").Value) = False Then PrintArr(cnt) = rsTran.Fields("Narr2").Value
                        cnt += 1
                    Else
                        ' Blank narrations still advance cnt by two, so the optional-field cells
                        ' stay aligned.
                        PrintArr(cnt) = "" : cnt += 1 : PrintArr(cnt) = "" : cnt += 1
                    End If
                End If

                ' Each enabled optional field takes the next index, and each stored code is shown
                ' as its name via MasterOptFldCode2Name. For example, with item and narration
                ' columns on and two optional fields, opf1 goes to index 9 and opf2 to index 10.
                If Contitem1 = True Then
                    If IsDBNull(rsTran.Fields("opf1").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf1").Value)
                    cnt += 1
                End If
                If Contitem2 = True Then
                    If IsDBNull(rsTran.Fields("opf2").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf2").Value)
                    cnt += 1
                End If
                If Contitem3 = True Then
                    If IsDBNull(rsTran.Fields("opf3").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf3").Value)
                    cnt += 1
                End If
                If Contitem4 = True Then
                    If IsDBNull(rsTran.Fields("opf4").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf4").Value)
                    cnt += 1
                End If
                If Contitem5 = True Then
                    If IsDBNull(rsTran.Fields("opf5").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf5").Value)
                    cnt += 1
                End If
                If Contitem6 = True Then
                    If IsDBNull(rsTran.Fields("opf6").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf6").Value)
                    cnt += 1
                End If
                If Contitem7 = True Then
                    If IsDBNull(rsTran.Fields("opf7").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf7").Value)
                    cnt += 1
                End If
                If Contitem8 = True Then
                    If IsDBNull(rsTran.Fields("opf8").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf8").Value)
                    cnt += 1
                End If
                If Contitem9 = True Then
                    If IsDBNull(rsTran.Fields("opf9").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf9").Value)
                    cnt += 1
                End If
                If Contitem10 = True Then
                    If IsDBNull(rsTran.Fields("opf10").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf10").Value)
                    cnt += 1
                End If
                If Contitem11 = True Then
                    If IsDBNull(rsTran.Fields("opf11").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf11").Value)
                    cnt += 1
                End If
                If Contitem12 = True Then
                    If IsDBNull(rsTran.Fields("opf12").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf12").Value)
                    cnt += 1
                End If
                If Contitem13 = True Then
                    If IsDBNull(rsTran.Fields("opf13").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf13").Value)
                    cnt += 1
                End If
                If Contitem14 = True Then
                    If IsDBNull(rsTran.Fields("opf14").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf14").Value)
                    cnt += 1
                End If
                If Contitem15 = True Then
                    If IsDBNull(rsTran.Fields("opf15").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf15").Value)
                    cnt += 1
                End If
                If Contitem16 = True Then
                    If IsDBNull(rsTran.Fields("opf16").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf16").Value)
                    cnt += 1
                End If
                If Contitem17 = True Then
                    If IsDBNull(rsTran.Fields("opf17").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf17").Value)
                    cnt += 1
                End If
                If Contitem18 = True Then
                    If IsDBNull(rsTran.Fields("opf18").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf18").Value)
                    cnt += 1
                End If
                If Contitem19 = True Then
                    If IsDBNull(rsTran.Fields("opf19").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf19").Value)
                    cnt += 1
                End If
                If Contitem20 = True Then
                    If IsDBNull(rsTran.Fields("opf20").Value) = False Then PrintArr(cnt) = MasterData.MasterOptFldCode2Name(rsTran.Fields("opf20").Value)
                    cnt += 1
                End If

                ' Updated only after the whole row is built, so the comparisons above saw the
                ' previous row's voucher code.
                vcode = rsTran.Fields("vchcode").Value

                ' The row is the same in every case. It carries a Tag of
                ' "vchcode;vchtype;seriescode;", and only the colour differs.
                If (ReportFilters(11) <> "Y") Then
                    AddRecordToListView(MastList, PrintArr, rsTran.Fields("Vchcode").Value, 1, 1, 1, 0)
                    objItem = New ListViewItem(PrintArr) : objItem.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("vchtype").Value & ";" & rsTran.Fields("seriescode").Value & ";" : MastList.Items.Add(objItem)
                Else
                    ' This branch is reached only when ReportFilters(11) is "Y", so rows with
                    ' vchaproval 0 can appear here. They are marked in maroon; all others use the
                    ' default colour.
                    If (rsTran.Fields("vchaproval").Value = 0) Then
                        AddRecordToListView(MastList, PrintArr, rsTran.Fields("Vchcode").Value, 1, 1, 1, 0)
                        objItem = New ListViewItem(PrintArr) : objItem.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("vchtype").Value & ";" & rsTran.Fields("seriescode").Value & ";"
                        objItem.ForeColor = Color.Maroon : MastList.Items.Add(objItem)
                    Else
                        AddRecordToListView(MastList, PrintArr, rsTran.Fields("Vchcode").Value, 1, 1, 1, 0)
                        objItem = New ListViewItem(PrintArr) : objItem.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("vchtype").Value & ";" & rsTran.Fields("seriescode").Value & ";" : MastList.Items.Add(objItem)
                    End If
                End If
                ' Parameter sub-rows are added only when ReportFilters(8) is "Y" and the line's
                ' type1 is 1 (shown as "Parameter"). They are added right after the line's own
                ' row, so they appear beneath it.
                If (ReportFilters(8) = "Y" And rsTran.Fields("type1").Value = 1) Then
                    ' Loads the item group settings for the item's parameter group. Its
                    ' ParameterConfigType picks where the captions are read from.
                    Dim udtMasterParConfig As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsTran.Fields("mastercode1").Value))
                    Dim SQL5 As String
                    ' Type 0 reads the parameterconfig row stored under item group code -1. Any
                    ' other type reads the row for the parent group of this item in master1.
                    If udtMasterParConfig.ParameterConfigType = 0 Then
                        SQL5 = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        SQL5 = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsTran.Fields("mastercode1").Value & ")"
                    End If
                    ' numberofparameter starts at 0. If no configuration row is found it stays 0,
                    ' and none of the caption or detail branches below match.
                    Dim rsSupport1 As New ADODB.Recordset : Dim numberofparameter As Integer = 0
                    Dim cap1 As String : Dim cap2 As String : Dim cap3 As String : Dim cap4 As String : Dim cap5 As String
                    Dim cap6 As String : Dim cap7 As String : Dim cap8 As String : Dim cap9 As String : Dim cap10 As String
                    Dim cap11 As String : Dim cap12 As String
                    rsSupport1 = QueryExecutor.RunSqlQueryReturn(SQL5, 1)
                    ' If several configuration rows are returned, each overwrites the captions.
                    ' The count and captions of the last row are the ones used.
                    While rsSupport1.EOF = False
                        cap1 = "" : cap2 = "" : cap3 = "" : cap4 = "" : cap5 = ""
                        ' The parameter count chosen here decides how many caption and value cells
                        ' follow, with a limit of 12. For example, a count of 3 uses cells 1 to 3
                        ' for parameters, 4 for Qty and 5 for Unit.
                        numberofparameter = rsSupport1.Fields("numberofparameter").Value
                        If IsDBNull(rsSupport1.Fields("p1").Value) = False Then cap1 = rsSupport1.Fields("p1").Value
                        If IsDBNull(rsSupport1.Fields("p2").Value) = False Then cap2 = rsSupport1.Fields("p2").Value
                        If IsDBNull(rsSupport1.Fields("p3").Value) = False Then cap3 = rsSupport1.Fields("p3").Value
                        If IsDBNull(rsSupport1.Fields("p4").Value) = False Then cap4 = rsSupport1.Fields("p4").Value
                        If IsDBNull(rsSupport1.Fields("p5").Value) = False Then cap5 = rsSupport1.Fields("p5").Value
                        If IsDBNull(rsSupport1.Fields("p6").Value) = False Then cap6 = rsSupport1.Fields("p6").Value
                        If IsDBNull(rsSupport1.Fields("p7").Value) = False Then cap7 = rsSupport1.Fields("p7").Value
                        If IsDBNull(rsSupport1.Fields("p8").Value) = False Then cap8 = rsSupport1.Fields("p8").Value
                        If IsDBNull(rsSupport1.Fields("p9").Value) = False Then cap9 = rsSupport1.Fields("p9").Value
                        If IsDBNull(rsSupport1.Fields("p10").Value) = False Then cap10 = rsSupport1.Fields("p10").Value
                        If IsDBNull(rsSupport1.Fields("p11").Value) = False Then cap11 = rsSupport1.Fields("p11").Value
                        If IsDBNull(rsSupport1.Fields("p12").Value) = False Then cap12 = rsSupport1.Fields("p12").Value
                        rsSupport1.MoveNext()
                    End While
                    ' The configuration recordset is closed here. The detail query below uses its
                    ' own recordset.
                    If rsSupport1.State = ADODB.ObjectStateEnum.adStateOpen Then rsSupport1.Close()
                    ' Clears the row buffer before building the label row, so none of the line's
                    ' cells are repeated.
                    For i = 0 To MastList.Columns.Count - 1 : PrintArr(i) = "" : Next
                    ' A green label row with "Parameters" in the location column. It has no Tag,
                    ' unlike voucher rows.
                    PrintArr(2) = "Parameters" : AddRecordToListView(MastList, PrintArr, rsTran.Fields("Vchcode").Value, 1, 1, 1, 0) : objItem = New ListViewItem(PrintArr) : objItem.ForeColor = Color.Green : MastList.Items.Add(objItem)
                    For i = 0 To MastList.Columns.Count - 1
                        PrintArr(i) = ""
                    Next
                    ' The blue caption row puts "UBC/Batch" in column 0 when barcodes are
                    ' maintained. Parameter captions follow from column 1, then "Qty" and "Unit"
                    ' right after the last caption. The cells used depend only on the parameter
                    ' count.
                    If numberofparameter = 1 Then
                        ' The same barcode setting controls whether each detail row fills column 0
                        ' with bcn. This keeps the header and values aligned.
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = "Qty" : PrintArr(3) = "Unit"
                    ElseIf numberofparameter = 2 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = "Qty" : PrintArr(4) = "Unit"
                    ElseIf numberofparameter = 3 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = "Qty" : PrintArr(5) = "Unit"
                    ElseIf numberofparameter = 4 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = "Qty" : PrintArr(6) = "Unit"
                    ElseIf numberofparameter = 5 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = Cap5 : PrintArr(6) = "Qty" : PrintArr(7) = "Unit"
                    ElseIf numberofparameter = 6 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = Cap5 : PrintArr(6) = Cap6 : PrintArr(7) = "Qty" : PrintArr(8) = "Unit"
                    ElseIf numberofparameter = 7 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = Cap5 : PrintArr(6) = Cap6 : PrintArr(7) = Cap7 : PrintArr(8) = "Qty" : PrintArr(9) = "Unit"
                    ElseIf numberofparameter = 8 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = Cap5 : PrintArr(6) = Cap6 : PrintArr(7) = Cap7 : PrintArr(8) = Cap8 : PrintArr(9) = "Qty" : PrintArr(10) = "Unit"
                    ElseIf numberofparameter = 9 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = Cap5 : PrintArr(6) = Cap6 : PrintArr(7) = Cap7 : PrintArr(8) = Cap8 : PrintArr(9) = Cap9 : PrintArr(10) = "Qty" : PrintArr(11) = "Unit"
                    ElseIf numberofparameter = 10 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = Cap5 : PrintArr(6) = Cap6 : PrintArr(7) = Cap7 : PrintArr(8) = Cap8 : PrintArr(9) = Cap9 : PrintArr(10) = Cap10 : PrintArr(11) = "Qty" : PrintArr(12) = "Unit"
                    ElseIf numberofparameter = 11 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = Cap5 : PrintArr(6) = Cap6 : PrintArr(7) = Cap7 : PrintArr(8) = Cap8 : PrintArr(9) = Cap9 : PrintArr(10) = Cap10 : PrintArr(11) = Cap11 : PrintArr(12) = "Qty" : PrintArr(13) = "Unit"
                    ElseIf numberofparameter = 12 Then
                        If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = "UBC/Batch"
                        PrintArr(1) = Cap1 : PrintArr(2) = Cap2 : PrintArr(3) = Cap3 : PrintArr(4) = Cap4 : PrintArr(5) = Cap5 : PrintArr(6) = Cap6 : PrintArr(7) = Cap7 : PrintArr(8) = Cap8 : PrintArr(9) = Cap9 : PrintArr(10) = Cap10 : PrintArr(11) = Cap11 : PrintArr(12) = Cap12 : PrintArr(13) = "Qty" : PrintArr(14) = "Unit"
                    End If
                    ' Added in blue, with no Tag.
                    AddRecordToListView(MastList, PrintArr, rsTran.Fields("Vchcode").Value, 1, 1, 1, 0) : objItem = New ListViewItem(PrintArr) : objItem.ForeColor = Color.Blue : MastList.Items.Add(objItem)

                    Dim SQL3 As String
                    ' Fetches the stored parameter values for this exact line. The item is matched
                    ' by itemcode, the line by itemsrno from the row's srno, and the voucher by
                    ' vchcode and vchtype 36. The unit name comes from the unit code held in the
                    ' item's master1 v1.
                    SQL3 = "Select bcn,para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsTran.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsTran.Fields("mastercode1").Value & ""
                    ' Because srno is part of the match, two lines of the same item in one voucher
                    ' keep their parameter rows apart.
                    SQL3 = SQL3 & " and itemsrno=" & rsTran.Fields("srno").Value & " and vchcode=" & rsTran.Fields("Vchcode").Value & " and vchtype=" & 36 & " "
                    Dim rsTrans As New ADODB.Recordset
                    rsTrans = QueryExecutor.RunSqlQueryReturn(SQL3, 1)
                    ' Detail rows are written only when the query returns records. Otherwise the
                    ' label and caption rows stand alone.
                    If rsTrans.RecordCount > 0 Then
                        Do While rsTrans.EOF = False
                            If numberofparameter = 1 Then
                                ' Cell positions match the caption row built above for the same
                                ' parameter count. Each para code is shown as its name through
                                ' MasterParameterCode2Name.
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                ' Quantity uses the inventory QtyDecimal setting, unlike the
                                ' two-decimal line quantity above.
                                PrintArr(2) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                ' Negative quantities are shown as their absolute value. For
                                ' example, a mainqty of -4 displays as 4 with QtyDecimal places,
                                ' so the sign is not visible in these rows.
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(2) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                ' The unit always sits one cell after the quantity.
                                PrintArr(3) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 2 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(3) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(4) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 3 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(4) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(5) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 4 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(5) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(6) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 5 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para5").Value)
                                PrintArr(6) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(6) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(7) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 6 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para5").Value)
                                PrintArr(6) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para6").Value)
                                PrintArr(7) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(7) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(8) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 7 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para5").Value)
                                PrintArr(6) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para6").Value)
                                PrintArr(7) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para7").Value)
                                PrintArr(8) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(8) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(9) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 8 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para5").Value)
                                PrintArr(6) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para6").Value)
                                PrintArr(7) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para7").Value)
                                PrintArr(8) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para8").Value)
                                PrintArr(9) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(9) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(10) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 9 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para5").Value)
                                PrintArr(6) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para6").Value)
                                PrintArr(7) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para7").Value)
                                PrintArr(8) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para8").Value)
                                PrintArr(9) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para9").Value)
                                PrintArr(10) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(10) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(11) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 10 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para5").Value)
                                PrintArr(6) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para6").Value)
                                PrintArr(7) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para7").Value)
                                PrintArr(8) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para8").Value)
                                PrintArr(9) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para9").Value)
                                PrintArr(10) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para10").Value)
                                PrintArr(11) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(11) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(12) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 11 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para5").Value)
                                PrintArr(6) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para6").Value)
                                PrintArr(7) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para7").Value)
                                PrintArr(8) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para8").Value)
                                PrintArr(9) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para9").Value)
                                PrintArr(10) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para10").Value)
                                PrintArr(11) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para11").Value)
                                PrintArr(12) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(12) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(13) = rsTrans.Fields("munit").Value
                            ElseIf numberofparameter = 12 Then
                                If AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode = True Then PrintArr(0) = rsTrans.Fields("bcn").Value
                                PrintArr(1) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para1").Value)
                                PrintArr(2) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para2").Value)
                                PrintArr(3) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para3").Value)
                                PrintArr(4) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para4").Value)
                                PrintArr(5) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para5").Value)
                                PrintArr(6) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para6").Value)
                                PrintArr(7) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para7").Value)
                                PrintArr(8) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para8").Value)
                                PrintArr(9) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para9").Value)
                                PrintArr(10) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para10").Value)
                                PrintArr(11) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para11").Value)
                                PrintArr(12) = MasterData.MasterParameterCode2Name(rsTrans.Fields("para12").Value)
                                PrintArr(13) = RoundQtyToString(rsTrans.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                                If rsTrans.Fields("mainqty").Value < 0 Then PrintArr(13) = RoundQtyToString(rsTrans.Fields("mainqty").Value * -1, AppGlobals.InventorySettings.QtyDecimal)
                                PrintArr(14) = rsTrans.Fields("munit").Value
                            End If
                            ' Each parameter detail row is added in chocolate, without a Tag.
                            ' PrintArr is not cleared between detail rows; every row overwrites
                            ' the same cells for the same parameter count.
                            AddRecordToListView(MastList, PrintArr, rsTran.Fields("Vchcode").Value, 1, 1, 1, 0) : objItem = New ListViewItem(PrintArr) : objItem.ForeColor = Color.Chocolate : MastList.Items.Add(objItem)
                            rsTrans.MoveNext()
                        Loop
                    End If
                    ' Closes the detail recordset once this line's parameter rows are done, before
                    ' moving to the next tran2 row.
                    If rsTrans.State = ADODB.ObjectStateEnum.adStateOpen Then rsTrans.Close()
                End If

                ' Moves to the next tran2 line. EOF ends the loop and the method goes on to the
                ' footer calculation.
                rsTran.MoveNext()
            End While

        Else

            ' Voucher-level layout: one row per tran1 voucher of type 36, with narrations taken
            ' from the voucher row itself.
            Sql = "select seriescode,dated,vchtype,vchcode,vchno,[type] as type1,narration1,narration2"
            Sql &= ",v2,(select name from master1 where code=tran1.v2) as mcname"
            ' Unlike the line layout, there is no trantype or v40 condition here, so vouchers are
            ' listed whatever their v40 value.
            Sql &= " from tran1 where vchtype=36  "
            If (ReportFilters(0) = "--All Series--") Then
                Sql &= "" ''Series Name & FROM & TO DATE Check
            Else
                Sql &= " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 36) & "  "
            End If
            Sql &= " and dated >= " & GetSQLDateTime(CDate(ReportFilters(1)), 0, False) & _
                         "  and dated <= " & GetSQLDateTime(CDate(ReportFilters(2)), 0, False) & "  " & SeriesFltr & ""
            ' Ordered by date, then voucher number, then voucher code. No srno is needed because
            ' each voucher appears once.
            Sql &= " order by dated,vchno,vchcode"

            rsTran = QueryExecutor.RunSqlQueryReturn(Sql, 1)

            ' Each voucher yields exactly one ListView row. There is no header blanking or
            ' sub-rows.
            Do While rsTran.EOF = False

                If ReportAbort = True Then GoTo ExitReport
                PrgressBar.Value = (ReportProgressCnt / rsTran.RecordCount) * 100 : ReportProgressCnt += 1
                ' The row buffer is cleared to the column count before each voucher. Cells left
                ' unfilled below stay blank.
                For i = 0 To MastList.Columns.Count - 1 : PrintArr(i) = "" : Next
                If IsDBNull(rsTran.Fields("dated").Value) = False Then
                    If Comp_CompanyDateType = EnglishDate Then
                        PrintArr(0) = GetEnglishDate(rsTran.Fields("dated").Value)
                    Else : PrintArr(0) = Format(rsTran.Fields("dated").Value, "dd-MM-yyyy") : End If
                End If

                If IsDBNull(rsTran.Fields("vchno").Value) = False Then PrintArr(1) = Trim(rsTran.Fields("vchno").Value)
                ' The location name is looked up from tran1.v2, while the line layout looks it up
                ' from tran2.mastercode2.
                If IsDBNull(rsTran.Fields("mcname").Value) = False Then PrintArr(2) = rsTran.Fields("mcname").Value
                If IsDBNull(rsTran.Fields("type1").Value) = False Then
                    If rsTran.Fields("type1").Value = 0 Then PrintArr(3) = "Item"
                    If rsTran.Fields("type1").Value = 1 Then PrintArr(3) = "Parameter"
                    If rsTran.Fields("type1").Value = 2 Then PrintArr(3) = "UBC"
                    If rsTran.Fields("type1").Value = 3 Then PrintArr(3) = "Parameter Batch"
                    If rsTran.Fields("type1").Value = 4 Then PrintArr(3) = "Batch"
                    If rsTran.Fields("type1").Value = 5 Then PrintArr(3) = "Serial No"
                    If rsTran.Fields("type1").Value = 6 Then PrintArr(3) = "MRP"
                End If

                ' Narrations go to indexes 4 and 5 directly. Without the item columns, these are
                ' the two narration columns.
                If (ReportFilters(5) = "Y") Then
                    If IsDBNull(rsTran.Fields("narration1").Value) = False Then PrintArr(4) = rsTran.Fields("narration1").Value
                    If IsDBNull(rsTran.Fields("narration2").Value) = False Then PrintArr(5) = rsTran.Fields("narration2").Value
                End If

                ' As in the line layout, AddRecordToListView receives the buffer and voucher code
                ' just before the item is added.
                AddRecordToListView(MastList, PrintArr, rsTran.Fields("Vchcode").Value, 1, 1, 1, 0)

                ' The Tag uses the same "vchcode;vchtype;seriescode;" format as in the line
                ' layout.
                objItem = New ListViewItem(PrintArr) : objItem.Tag = rsTran.Fields("vchcode").Value & ";" & rsTran.Fields("vchtype").Value & ";" & rsTran.Fields("seriescode").Value & ";" : MastList.Items.Add(objItem)
                rsTran.MoveNext()
            Loop

        End If

        ' Footer totals are computed from the finished list and returned through the ByRef array.
        ' An abort or the early refresh exit jumps past this line, so the caller's array is then
        ' left as it was passed in.
        Throw_Total_Footer = VchwiseFooterCalculation(MastList, Throw_Total_Footer)

' Every path reaches this label: normal completion, the refresh early exit, and an abort from
' either loop. The cleanup below is therefore shared by all of them.
ExitReport:
        MastList.EndUpdate()
        ' Closes the main recordset only if it exists and is still open, since neither loop closes
        ' it.
        If rsTran IsNot Nothing AndAlso rsTran.State = ADODB.ObjectStateEnum.adStateOpen Then rsTran.Close()
        ' These flags are set to True on every exit, including successful ones. The progress bar
        ' is hidden whatever the outcome.
        tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False
        ' Lets pending window messages run so the final list and the hidden progress bar are
        ' painted before control returns.
        Application.DoEvents()
    End Sub

End Class
