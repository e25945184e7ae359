' Fills the supplied ListView with a voucher listing for vchtype 40 over an inclusive date range.
' It first counts the vouchers and then lists them. For each voucher that is not cancelled, it
' adds one row per summed item line, followed by optional serial, batch, parameter and MRP detail
' rows. Quantity and amount totals build up in Throw_Total_Footer at the same index as their
' column, and the header labels receive the series name and the date range. ReportFilters is read
' by fixed position from 0 to 11, and the shared fields reportAbort, tmpentercnt and recCnt link
' each build to the rest of the class.
Imports ADODB
Partial Public Class ReportTransactionList
  
    ''' <summary>
    ''' Every argument is passed ByRef, so the list, the labels, the footer array and ReportReload
    ''' are changed in the caller's own variables. ReportReload is both tested and set here. Once a
    ''' build begins it becomes True, so a later call made while RefreshReport is checked returns
    ''' through the short branch and does not rebuild.
    ''' </summary>
    Public Sub loadIntChallanOutList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' These two user rights decide how series are limited when all series are selected. With
        ' tag series grouping on, item rows are limited to the series list stored on the group's
        ' master row. With it off, one fixed series code is left out.
        Dim EnableTagSeriesGroup As Boolean = AppGlobals.UserRights.GeneralDetails.EnableTagSeriesGroup
        Dim TagSeriesGroup As Long = AppGlobals.UserRights.GeneralDetails.TagSeriesGroup
        ' Wherever a date is printed, this constant is compared with Comp_CompanyDateType. A match
        ' formats the date through EnableDateOperationFld. Any other value uses the plain
        ' dd-MM-yyyy pattern.
        Const PublicDateFormatID As String = CompanyDateTypeAD
        ' This is loaded only when one named series is selected. Its OptFld count and its
        ' udtMasterOptionalFld captions decide which optional headers are added.
        Dim udtMasterOptionsalFld As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' When RefreshReport is checked and a build has already run, nothing is queried or
        ' cleared. The shared flags are set, the progress bar is hidden and pending window
        ' messages are processed, so the rows already in the list stay as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' This text is placed between the brackets of a seriescode IN condition. It starts as
            ' -1, so when the group lookup finds no row the condition becomes seriescode in (-1).
            Dim tagSeriesMasterCode As String = -1
            If EnableTagSeriesGroup = True Then
                Dim rsTaggedMaster1 As New ADODB.Recordset
                rsTaggedMaster1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' Reads column p1 of the master1 row with mastertype 51 whose code is the user's
                ' tag group. The value is later pasted unchanged inside an SQL IN list.
                Dim strSql1111 As String = "select top 1 p1 from master1  where mastertype=51 and code =" & TagSeriesGroup & " "
                rsTaggedMaster1 = RunSqlQueryReturn(strSql1111, 1)
                ' The field is read only when a row came back, because an empty ADODB recordset
                ' has no current record to read.
                If rsTaggedMaster1.RecordCount > 0 Then
                    tagSeriesMasterCode = rsTaggedMaster1.Fields("p1").Value
                End If
            End If
            ' Each flag opN allows one optional-field header column. All of them start False, so
            ' an OptFld value outside 1 to 20, or the all-series choice, leaves every flag off.
            Dim op1 As Boolean
            Dim op2 As Boolean
            Dim op3 As Boolean
            Dim op4 As Boolean
            Dim op5 As Boolean
            Dim op6 As Boolean
            Dim op7 As Boolean
            Dim op8 As Boolean
            Dim op9 As Boolean
            Dim op10 As Boolean
            Dim op11 As Boolean
            Dim op12 As Boolean
            Dim op13 As Boolean
            Dim op14 As Boolean
            Dim op15 As Boolean
            Dim op16 As Boolean
            Dim op17 As Boolean
            Dim op18 As Boolean
            Dim op19 As Boolean
            Dim op20 As Boolean
            ' Optional captions exist only for one concrete series, so this whole block is skipped
            ' when "--All Series--" is selected.
            If ReportFilters(0) <> "--All Series--" Then
                ' Converts the series name into its code for vchtype 40, then loads that series'
                ' OptionalWindow configuration, which carries the field count and the captions.
                udtMasterOptionsalFld = LoadVoucherSeriesConfig(MasterSeriesName2Code(ReportFilters(0), 40), "OptionalWindow", 0)
                ' An OptFld value of N turns on op1 through opN. For example, OptFld 3 sets op1,
                ' op2 and op3. Later, three header columns take their captions from
                ' udtMasterOptionalFld(0), (1) and (2).
                If udtMasterOptionsalFld.OptFld = 1 Then
                    op1 = True
                ElseIf udtMasterOptionsalFld.OptFld = 2 Then
                    op1 = True
                    op2 = True
                ElseIf udtMasterOptionsalFld.OptFld = 3 Then
                    op1 = True
                    op2 = True
                    op3 = True
                ElseIf udtMasterOptionsalFld.OptFld = 4 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                ElseIf udtMasterOptionsalFld.OptFld = 5 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                ElseIf udtMasterOptionsalFld.OptFld = 6 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                ElseIf udtMasterOptionsalFld.OptFld = 7 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                ElseIf udtMasterOptionsalFld.OptFld = 8 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                ElseIf udtMasterOptionsalFld.OptFld = 9 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                ElseIf udtMasterOptionsalFld.OptFld = 10 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                ElseIf udtMasterOptionsalFld.OptFld = 11 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                ElseIf udtMasterOptionsalFld.OptFld = 12 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                ElseIf udtMasterOptionsalFld.OptFld = 13 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                    op13 = True
                ElseIf udtMasterOptionsalFld.OptFld = 14 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                    op13 = True
                    op14 = True
                ElseIf udtMasterOptionsalFld.OptFld = 15 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                    op13 = True
                    op14 = True
                    op15 = True
                ElseIf udtMasterOptionsalFld.OptFld = 16 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                    op13 = True
                    op14 = True
                    op15 = True
                    op16 = True
                ElseIf udtMasterOptionsalFld.OptFld = 17 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                    op13 = True
                    op14 = True
                    op15 = True
                    op16 = True
                    op17 = True
                ElseIf udtMasterOptionsalFld.OptFld = 18 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                    op13 = True
                    op14 = True
                    op15 = True
                    op16 = True
                    op17 = True
                    op18 = True
                ElseIf udtMasterOptionsalFld.OptFld = 19 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                    op13 = True
                    op14 = True
                    op15 = True
                    op16 = True
                    op17 = True
                    op18 = True
                    op19 = True
                ElseIf udtMasterOptionsalFld.OptFld = 20 Then
                    op1 = True
                    op2 = True
                    op3 = True
                    op4 = True
                    op5 = True
                    op6 = True
                    op7 = True
                    op8 = True
                    op9 = True
                    op10 = True
                    op11 = True
                    op12 = True
                    op13 = True
                    op14 = True
                    op15 = True
                    op16 = True
                    op17 = True
                    op18 = True
                    op19 = True
                    op20 = True
                End If
            End If
            ' Records that a build has started. The next call made while RefreshReport is checked
            ' will take the short branch at the top.
            ReportReload = True
            Dim Val1 As Double
            Dim Val8 As Double
            LableHading.Text = "List of Internal Challan Out Vouchers"
            ' Both items and columns are cleared, because the column set changes with the amount
            ' filter and the optional-field filter.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' ReportConfig receives the header labels, the footer labels and the footer array. It
            ' is called before any column is added and before any total is written into
            ' Throw_Total_Footer.
            ReportConfig(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim SrNo As Integer = 0
            ' Val1 holds the vchcode of the previous item row. Starting it at 0 means the first
            ' item row prints its voucher's date and number, unless that vchcode is itself 0.
            Val1 = 0
            ' The order of the columns fixes the MastStr slot of each value: 0 Date, 1 Vch No, 2
            ' Mode Type, 3 From, 4 To, 5 Item Name, 6 Quantity, then Amount at 7 only when amounts
            ' are shown, then Short Narration, then the optional fields. Adding or moving a column
            ' means shifting every slot written below and every footer index with it.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Mode Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("From", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("To", 150, HorizontalAlignment.Left)
            If ReportFilters(5) = "N" And ReportFilters(6) = "N" And ReportFilters(7) = "N" And ReportFilters(8) = "N" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            ' ReportFilters(4) = "Y" adds the Amount column, which pushes Short Narration and
            ' every optional column one slot to the right. The row-building code tests the same
            ' filter, so values stay under the right headers.
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)
            ' ReportFilters(10) = "Y" adds optional-field columns. A named series takes its
            ' captions from its configuration. All series get twenty generic headers.
            If ReportFilters(10) = "Y" Then
                If ReportFilters(0) <> "--All Series--" Then
                    ' The op flags were set in a row from op1, so the captions added here are
                    ' always the first OptFld entries of udtMasterOptionalFld, in order.
                    If op1 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op2 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op3 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op4 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op5 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op6 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op7 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op8 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op9 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op10 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op11 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op12 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op13 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op14 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op15 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op16 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op17 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op18 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op19 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                    End If

                    If op20 = True Then
                        MastList.Columns.Add(udtMasterOptionsalFld.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                    End If
                Else
                    ' With all series selected there is no single configuration to take captions
                    ' from, so all twenty generic headers Op1 to Op20 are added.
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
            ' One buffer of 201 strings feeds every row that is added. The ListViewItem
            ' constructor copies the values into sub-items, so the buffer can be cleared and
            ' filled again for the next row without changing rows already added.
            Dim MastStr(200) As String
            ' Saved column widths for the IntChallanOutList key are loaded only after every
            ' column, including the optional ones, has been added.
            LoadColumnWidth("IntChallanOutList", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            ' EntryNo receives the number of rows returned by the count query. EntryNo1 counts
            ' vouchers as each one's first item row is added. Both values are written into the Tag
            ' of every main row.
            Dim EntryNo As Long = 0
            Dim EntryNo1 As Long = 0
            Dim SqlQuery As String
            ' Count query. It builds the same union that the listing query uses below, wraps it as
            ' the derived table v and counts vchcode. The first part groups tran2 lines of vchtype
            ' 40 with trantype 1 into one row per voucher. Subqueries take the cancel flag and the
            ' names of the master1 rows referenced by tran1.v1 and v2.
            SqlQuery = "select count(vchcode) as entryno from(select dated,vchcode,vchno,seriescode," _
            & "(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel," _
            & "(select name from master1 where code=(select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as cmc," _
            & "(select name from master1 where code=(select v2 from tran1 where tran1.vchcode=tran2.vchcode)) as gmc from tran2 where vchtype=" & 40 & " and trantype=1 "
            ' With ReportFilters(11) = "N", only vouchers whose tran1 row has v40 <> 0 or
            ' approvalstatus = 0 are kept. With "Y" there is no such limit, and the matching rows
            ' are coloured later.
            If ReportFilters(11) = "N" Then
                SqlQuery &= " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 40 & " )  "
            End If
            ' Both date bounds are inclusive. The EnableDate result for each bound is joined
            ' straight into the SQL text.
            SqlQuery &= " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
            SqlQuery = SqlQuery & " group by dated,vchcode,vchno,seriescode"
            SqlQuery = SqlQuery & " union all "
            ' The second part of the union adds each tran1 header of vchtype 40 with cancelled <>
            ' 0 in the same range. union all keeps the rows of both parts without merging them.
            SqlQuery = SqlQuery & " select dated,vchcode,vchno,seriescode,cancelled as cancel,(select name from master1 where code=tran1.v1) as cmc,(select name from master1 where code=tran1.v2) as gmc from tran1 where vchtype=" & 40 & " and cancelled<>0"
            If ReportFilters(11) = "N" Then
                SqlQuery &= " and (v40 <> 0 or approvalstatus=0) "
            End If
            SqlQuery &= " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
            ' The outer count needs the alias v, because it selects from the bracketed union as a
            ' derived table.
            SqlQuery = SqlQuery & " group by dated,vchcode,vchno,seriescode,cancelled,v1,v2) as v"
            Dim rsTemp8 As New ADODB.Recordset
            rsTemp8 = RunSqlQueryReturn(SqlQuery, 1)
            ' If the count returns no row, EntryNo stays 0 and that value is written into each
            ' Tag.
            If rsTemp8.RecordCount > 0 Then
                EntryNo = rsTemp8.Fields("entryno").Value
            End If
            Dim strSql12 As String
            ' Listing query. It has the same shape and filters as the count query, but it also
            ' returns tran1.v40 under the alias approvalstatus, which the maroon colouring reads.
            ' Each row supplies dated, vchcode, vchno, seriescode, the cancel flag and the two
            ' master names.
            strSql12 = "select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, " _
                 & "(select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus, " _
            & "(select name from master1 where code=(select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as cmc," _
            & "(select name from master1 where code=(select v2 from tran1 where tran1.vchcode=tran2.vchcode)) as gmc from tran2 where vchtype=" & 40 & " and trantype=1 "
            If ReportFilters(11) = "N" Then
                strSql12 &= " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 40 & " )  "
            End If
            strSql12 &= " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
            strSql12 = strSql12 & " group by dated,vchcode,vchno,seriescode"
            strSql12 = strSql12 & " union all "
            strSql12 = strSql12 & " select dated,vchcode,vchno,seriescode,cancelled as cancel, v40 as approvalstatus, (select name from master1 where code=tran1.v1) as cmc,(select name from master1 where code=tran1.v2) as gmc from tran1 where vchtype=" & 40 & " and cancelled<>0 "
            If ReportFilters(11) = "N" Then
                strSql12 &= " and (v40 <> 0 or approvalstatus=0) "
            End If
            strSql12 &= " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
            ' v40 is added to the GROUP BY of this part because it is now one of the selected
            ' columns.
            strSql12 &= " group by dated,vchcode,vchno,seriescode,cancelled,v1,v2 , v40 "
            Dim rsTemp1 As ADODB.Recordset
            rsTemp1 = New ADODB.Recordset
            rsTemp1 = RunSqlQueryReturn(strSql12, 1)
            ' recCnt is a shared counter. It starts at 1 so that the first voucher already moves
            ' the progress bar.
            recCnt = 1
            While rsTemp1.EOF = False
                ' reportAbort is tested before each voucher. If it is True when the method starts,
                ' the method returns before adding any row. An early return also skips the closing
                ' steps that hide the progress bar.
                If reportAbort = True Then Exit Sub
                ' The bar shows the fraction of vouchers handled so far. For example, with 4
                ' voucher rows it shows 25, 50, 75 and 100 as recCnt goes from 1 to 4.
                PrgressBar.Value = (recCnt / rsTemp1.RecordCount) * 100
                recCnt = recCnt + 1
                ' A cancel value of 0 builds the voucher's item rows. Any other value goes to the
                ' cancelled branch at the end of the loop.
                If rsTemp1.Fields("cancel").Value = 0 Then
                    Dim SqlQuery1 As String
                    ' Item query for one voucher. Its tran2 lines with trantype 1 are summed per
                    ' item and per mode type, v145 as gqty and v151 as gamt. For example, two
                    ' lines of the same item with v145 values of 3 and 2 give one row with gqty 5.
                    SqlQuery1 = " select SeriesCode ,dated ,vchcode , vchno ,MatIssRecType, mastercode1,"
                    ' ReportFilters(3) is pasted in as the master1 column that becomes itemName,
                    ' so it must name a valid column. The unit column is selected here as well.
                    SqlQuery1 = SqlQuery1 & " (select " & ReportFilters(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
                    SqlQuery1 = SqlQuery1 & " sum(v145) as gqty, "
                    SqlQuery1 = SqlQuery1 & " sum(v151) as gamt "
                    SqlQuery1 = SqlQuery1 & " from tran2 "
                    SqlQuery1 = SqlQuery1 & " where trantype=1  and vchcode = " & rsTemp1.Fields("vchcode").Value & " and vchtype=" & 40 & ""
                    ' The series limit is applied only in this query, not in the voucher queries
                    ' above. With all series and tag grouping, seriescode must be in the group
                    ' list. With all series and no grouping, one fixed code is excluded. With a
                    ' named series, only that series' code for vchtype 40 is kept.
                    If ReportFilters(0) = "--All Series--" Then
                        If EnableTagSeriesGroup = True Then
                            SqlQuery1 = SqlQuery1 & " and seriescode in (" & tagSeriesMasterCode & ") "
                        End If
                        If EnableTagSeriesGroup = False Then
                            SqlQuery1 = SqlQuery1 & " and seriescode <> 1491  "
                        End If
                    Else
                        SqlQuery1 = SqlQuery1 & " and seriescode = " & MasterSeriesName2Code(ReportFilters(0), 40) & "  "
                    End If
                    SqlQuery1 = SqlQuery1 & " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
                    ' The query is already limited to a single vchcode, so every row it returns
                    ' belongs to the current voucher. The ordering keeps the output stable.
                    SqlQuery1 = SqlQuery1 & "  group by vchcode ,SeriesCode ,dated ,vchcode ,MatIssRecType, vchno,mastercode1 order by dated,vchno,vchcode "
                    Dim rsTemp4 As ADODB.Recordset
                    rsTemp4 = New ADODB.Recordset
                    rsTemp4 = RunSqlQueryReturn(SqlQuery1, 1)
                    Dim NewDate1 As String = ""
                    ' The header labels are rewritten for every voucher that is not cancelled,
                    ' each time with the same values. If every voucher is cancelled or none
                    ' exists, they are not touched here.
                    Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
                    If Comp_CompanyDateType = PublicDateFormatID Then
                        Lbl_Header5.Text = "From : " & EnableDateOperationFld(CDate(ReportFilters(1))) & " To : " & EnableDateOperationFld(CDate(ReportFilters(2)))
                    Else
                        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
                    End If
                    ' Each item row of the voucher becomes one main ListView row. Any detail
                    ' sections requested by ReportFilters(5) to (8) follow it.
                    While rsTemp4.EOF = False
                        ' Every slot of the buffer is cleared: the fixed lines cover 0 to 16 and
                        ' the loop covers 17 to 200. Nothing from a previous, wider row can then
                        ' carry over into this one.
                        MastStr(0) = ""
                        MastStr(1) = ""
                        MastStr(2) = ""
                        MastStr(3) = ""
                        MastStr(4) = ""
                        MastStr(5) = ""
                        MastStr(6) = ""
                        MastStr(7) = ""
                        MastStr(8) = ""
                        MastStr(9) = ""
                        MastStr(10) = ""
                        MastStr(11) = ""
                        MastStr(12) = ""
                        MastStr(13) = ""
                        MastStr(14) = ""
                        MastStr(15) = ""
                        MastStr(16) = ""
                        For ClearIndex As Integer = 17 To UBound(MastStr)
                            MastStr(ClearIndex) = ""
                        Next
                        ' Val8 is the running slot index. Each write is followed by an increment,
                        ' so the slots filled match the column order declared above.
                        Val8 = 0
                        ' The first item row of a voucher fills Date, Vch No and Mode Type. Later
                        ' rows of the same voucher leave those three cells empty. For example, a
                        ' voucher with three items gives one full row and two rows that start with
                        ' three blanks. EntryNo1 counts only the full rows.
                        If Val1 <> rsTemp4.Fields("vchcode").Value Then
                            EntryNo1 = EntryNo1 + 1
                            ' The voucher date follows the same company date-type rule as the
                            ' header labels.
                            If Comp_CompanyDateType = PublicDateFormatID Then
                                MastStr(Val8) = EnableDateOperationFld(CDate(rsTemp4.Fields("dated").Value))
                            Else
                                MastStr(Val8) = Format(rsTemp4.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            Val8 = Val8 + 1
                            MastStr(Val8) = Trim(rsTemp4.Fields("vchno").Value)
                            Val8 = Val8 + 1
                            ' The Mode Type text comes from MatIssRecType: 0 is "Fixed Mode", 19
                            ' is "Consumption" and 18 is "Job Issue". Any other value leaves the
                            ' cell empty but still takes its slot, so later values do not shift.
                            If rsTemp4.Fields("MatIssRecType").Value = 0 Then
                                MastStr(Val8) = "Fixed Mode"
                                Val8 = Val8 + 1
                            ElseIf rsTemp4.Fields("MatIssRecType").Value = 19 Then
                                MastStr(Val8) = "Consumption"
                                Val8 = Val8 + 1
                            ElseIf rsTemp4.Fields("MatIssRecType").Value = 18 Then
                                MastStr(Val8) = "Job Issue"
                                Val8 = Val8 + 1
                            Else
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                            End If
                            ' From is filled with gmc, the name for tran1.v2. To is filled with
                            ' cmc, the name for tran1.v1. Both come from the voucher row in
                            ' rsTemp1, not from the item row.
                            MastStr(Val8) = rsTemp1.Fields("gmc").Value
                            Val8 = Val8 + 1
                            MastStr(Val8) = rsTemp1.Fields("cmc").Value
                            Val8 = Val8 + 1
                            ' The item name is the column chosen through ReportFilters(3).
                            MastStr(Val8) = rsTemp4.Fields("itemName").Value
                            Val8 = Val8 + 1
                            ' A negative quantity is shown and totalled as its absolute value. For
                            ' example, gqty -5 is displayed through CurrencyF as 5 and adds 5 to
                            ' the Quantity total.
                            If rsTemp4.Fields("gqty").Value >= 0 Then
                                MastStr(Val8) = CurrencyF(rsTemp4.Fields("gqty").Value, QtyDecimal)
                                ' Throw_Total_Footer uses the same index as the column. An empty
                                ' entry is set to 0 first, because CDbl on an empty string would
                                ' raise an error.
                                If Len(Trim(Throw_Total_Footer(Val8))) = 0 Then
                                    Throw_Total_Footer(Val8) = 0
                                End If
                                ' The total is rebuilt on each item from the stored text plus this
                                ' quantity, passed through ValueFormatting with 2. For example, a
                                ' stored 10 and a gqty of 2.5 give ValueFormatting(12.5, 2).
                                Throw_Total_Footer(Val8) = ValueFormatting(CDbl(Throw_Total_Footer(Val8)) + CDbl(rsTemp4.Fields("gqty").Value), 2)
                                Val8 = Val8 + 1
                            Else
                                MastStr(Val8) = CurrencyF(rsTemp4.Fields("gqty").Value * -1, QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Val8))) = 0 Then
                                    Throw_Total_Footer(Val8) = 0
                                End If
                                Throw_Total_Footer(Val8) = ValueFormatting(CDbl(Throw_Total_Footer(Val8)) + CDbl(rsTemp4.Fields("gqty").Value * -1), 2)
                                Val8 = Val8 + 1
                            End If
                            ' Amount is filled only when the Amount column exists, which keeps
                            ' every later slot under its header. Its absolute value is shown with
                            ' CurrencyDecimalPlace and totalled in the same way as quantity.
                            If ReportFilters(4) = "Y" Then
                                If rsTemp4.Fields("gamt").Value >= 0 Then
                                    MastStr(Val8) = ValueFormatting(rsTemp4.Fields("gamt").Value, CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Val8))) = 0 Then
                                        Throw_Total_Footer(Val8) = 0
                                    End If
                                    Throw_Total_Footer(Val8) = ValueFormatting(CDbl(Throw_Total_Footer(Val8)) + CDbl(rsTemp4.Fields("gamt").Value), 2)
                                    Val8 = Val8 + 1
                                Else
                                    MastStr(Val8) = ValueFormatting(rsTemp4.Fields("gamt").Value * -1, CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Val8))) = 0 Then
                                        Throw_Total_Footer(Val8) = 0
                                    End If
                                    Throw_Total_Footer(Val8) = ValueFormatting(CDbl(Throw_Total_Footer(Val8)) + CDbl(rsTemp4.Fields("gamt").Value * -1), 2)
                                    Val8 = Val8 + 1
                                End If
                            End If
                            ' The Short Narration slot is always written empty, but it still moves
                            ' the index on to the optional-field slots.
                            MastStr(Val8) = ""
                            Val8 = Val8 + 1
                        Else
                            ' This row continues the same voucher. Slots 0 to 2 stay blank, and
                            ' From, To, item, quantity and amount follow the same rules and the
                            ' same totalling as the voucher's first row.
                            MastStr(Val8) = ""
                            Val8 = Val8 + 1
                            MastStr(Val8) = ""
                            Val8 = Val8 + 1
                            MastStr(Val8) = ""
                            Val8 = Val8 + 1
                            MastStr(Val8) = rsTemp1.Fields("gmc").Value
                            Val8 = Val8 + 1
                            MastStr(Val8) = rsTemp1.Fields("cmc").Value
                            Val8 = Val8 + 1
                            MastStr(Val8) = rsTemp4.Fields("itemName").Value
                            Val8 = Val8 + 1
                            ' Continuation rows add to the same footer slots, so the Quantity and
                            ' Amount totals cover every item row of every voucher that is not
                            ' cancelled.
                            If rsTemp4.Fields("gqty").Value >= 0 Then
                                MastStr(Val8) = CurrencyF(rsTemp4.Fields("gqty").Value, QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Val8))) = 0 Then
                                    Throw_Total_Footer(Val8) = 0
                                End If
                                Throw_Total_Footer(Val8) = ValueFormatting(CDbl(Throw_Total_Footer(Val8)) + CDbl(rsTemp4.Fields("gqty").Value), 2)
                                Val8 = Val8 + 1
                            Else
                                MastStr(Val8) = CurrencyF(rsTemp4.Fields("gqty").Value * -1, QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(Val8))) = 0 Then
                                    Throw_Total_Footer(Val8) = 0
                                End If
                                Throw_Total_Footer(Val8) = ValueFormatting(CDbl(Throw_Total_Footer(Val8)) + CDbl(rsTemp4.Fields("gqty").Value * -1), 2)
                                Val8 = Val8 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                If rsTemp4.Fields("gamt").Value >= 0 Then
                                    MastStr(Val8) = ValueFormatting(rsTemp4.Fields("gamt").Value, CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Val8))) = 0 Then
                                        Throw_Total_Footer(Val8) = 0
                                    End If
                                    Throw_Total_Footer(Val8) = ValueFormatting(CDbl(Throw_Total_Footer(Val8)) + CDbl(rsTemp4.Fields("gamt").Value), 2)
                                    Val8 = Val8 + 1
                                Else
                                    MastStr(Val8) = ValueFormatting(rsTemp4.Fields("gamt").Value * -1, CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(Val8))) = 0 Then
                                        Throw_Total_Footer(Val8) = 0
                                    End If
                                    Throw_Total_Footer(Val8) = ValueFormatting(CDbl(Throw_Total_Footer(Val8)) + CDbl(rsTemp4.Fields("gamt").Value * -1), 2)
                                    Val8 = Val8 + 1
                                End If
                            End If
                            MastStr(Val8) = ""
                            Val8 = Val8 + 1
                        End If
                        ' Val1 is updated after both branches, so the next item row can tell
                        ' whether it belongs to the same voucher.
                        Val1 = rsTemp4.Fields("vchcode").Value
                        ' Optional-field values are read from vchotherinfo for this voucher on
                        ' every item row, and only the first record returned is used.
                        If ReportFilters(10) = "Y" Then
                            Dim sqlOptWin As String
                            sqlOptWin = "select * from vchotherinfo where vchcode=" & rsTemp4.Fields("vchcode").Value & ""
                            Dim rsOptWin As New ADODB.Recordset
                            rsOptWin = RunSqlQueryReturn(sqlOptWin, 1)
                            ' When a record exists, op1 to op20 fill twenty slots in a row
                            ' straight after Short Narration. When there is none, those slots stay
                            ' empty.
                            If rsOptWin.RecordCount > 0 Then
                                MastStr(Val8) = rsOptWin.Fields("op1").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op2").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op3").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op4").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op5").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op6").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op7").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op8").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op9").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op10").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op11").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op12").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op13").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op14").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op15").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op16").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op17").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op18").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op19").Value
                                Val8 = Val8 + 1
                                MastStr(Val8) = rsOptWin.Fields("op20").Value
                                Val8 = Val8 + 1
                            End If
                        End If
                        Dim lvItem As ListViewItem
                        lvItem = New ListViewItem(MastStr)
                        ' The Tag holds vchcode, seriescode, 40, EntryNo1 and EntryNo, each
                        ' followed by a semicolon. This gives every main row its voucher identity,
                        ' its position among the vouchers and the total count.
                        lvItem.Tag = rsTemp4.Fields("vchcode").Value & ";" & rsTemp4.Fields("seriescode").Value & ";" & 40 & ";" & EntryNo1 & ";" & EntryNo & ";"
                        ' Maroon is used only when ReportFilters(11) = "Y" and the voucher's v40,
                        ' returned as approvalstatus, is 0. Detail rows keep their own colours.
                        If ReportFilters(11) = "Y" And rsTemp1.Fields("approvalstatus").Value = 0 Then
                            lvItem.ForeColor = Color.Maroon
                        End If
                        MastList.Items.Add(lvItem)
                        ' The buffer is cleared after the row is added, so detail rows, which
                        ' write only the first few slots, start from empty cells.
                        For clrIdx As Integer = 0 To UBound(MastStr)
                            MastStr(clrIdx) = ""
                        Next
                        ' Serial details come from itemserialnumer for this item, this voucher and
                        ' the date range. A green banner row is added when any record exists.
                        ' After it comes one chocolate row for each record whose vchtype is not 0,
                        ' with its text in slot 4, the To column.
                        If ReportFilters(5) = "Y" Then
                            Dim SqlQuery5 As String
                            SqlQuery5 = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsTemp4.Fields("mastercode1").Value & " and vchtype=" & 40 & " and vchcode=" & rsTemp4.Fields("vchcode").Value & " "
                            SqlQuery5 = SqlQuery5 & " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
                            Dim rsTemp5 As New ADODB.Recordset
                            rsTemp5 = RunSqlQueryReturn(SqlQuery5, 1)
                            Val8 = 0
                            ' The banner's text goes into slot 4, and its other written slots are
                            ' blank, so the banner lines up with the detail text below it.
                            If rsTemp5.RecordCount > 0 Then
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = "***** serial no. wise details *****"
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                Dim Lvitem1 As ListViewItem
                                Lvitem1 = New ListViewItem(MastStr)
                                Lvitem1.ForeColor = Color.Green
                                MastList.Items.Add(Lvitem1)
                            End If
                            While rsTemp5.EOF = False
                                Val8 = 0
                                ' Records whose vchtype is 0 produce no row, but the cursor still
                                ' moves forward at the end of the loop.
                                If rsTemp5.Fields("vchtype").Value <> 0 Then
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    If rsTemp5.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters(4) = "Y" Then
                                            ' The serial number, the quantity and, when amounts
                                            ' are shown, v3 are joined into one cell. A single
                                            ' space, five spaces and another space separate the
                                            ' parts. Negative values are turned positive, as in
                                            ' the main rows, but they are not added to any footer
                                            ' total.
                                            MastStr(Val8) = rsTemp5.Fields("serialno").Value & " " & Space(5) & " " & ValueFormatting(rsTemp5.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ValueFormatting(rsTemp5.Fields("v3").Value, 2)
                                            Val8 = Val8 + 1
                                        Else
                                            MastStr(Val8) = rsTemp5.Fields("serialno").Value & " " & Space(5) & " " & ValueFormatting(rsTemp5.Fields("mainqty").Value, 2)
                                            Val8 = Val8 + 1
                                        End If
                                    Else
                                        If ReportFilters(4) = "Y" Then
                                            MastStr(Val8) = rsTemp5.Fields("serialno").Value & " " & Space(5) & " " & ValueFormatting(rsTemp5.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ValueFormatting(rsTemp5.Fields("v3").Value * -1, 2)
                                            Val8 = Val8 + 1
                                        Else
                                            MastStr(Val8) = rsTemp5.Fields("serialno").Value & " " & Space(5) & " " & ValueFormatting(rsTemp5.Fields("mainqty").Value * -1, 2)
                                            Val8 = Val8 + 1
                                        End If
                                    End If
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    Dim Lvitem1 As ListViewItem
                                    Lvitem1 = New ListViewItem(MastStr)
                                    Lvitem1.ForeColor = Color.Chocolate
                                    MastList.Items.Add(Lvitem1)
                                End If
                                rsTemp5.MoveNext()
                            End While
                        End If
                        ' Batch details follow the serial layout exactly. They read batchdetails,
                        ' matched on mastercode2 as the item code, and print batchno in place of
                        ' the serial number.
                        If ReportFilters(6) = "Y" Then
                            Dim SqlQuery6 As String
                            SqlQuery6 = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsTemp4.Fields("mastercode1").Value & " and vchtype=" & 40 & " and vchcode=" & rsTemp4.Fields("vchcode").Value & " "
                            SqlQuery6 = SqlQuery6 & " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
                            Dim rsTemp6 As New ADODB.Recordset
                            rsTemp6 = RunSqlQueryReturn(SqlQuery6, 1)
                            If rsTemp6.RecordCount > 0 Then
                                ' The banner and detail rows of the batch section reuse the buffer
                                ' slots cleared after the main row. Slots beyond 7 are not written
                                ' in this section.
                                Val8 = 0
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = "***** Batch wise details *****"
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                Dim Lvitem1 As ListViewItem
                                Lvitem1 = New ListViewItem(MastStr)
                                Lvitem1.ForeColor = Color.Green
                                MastList.Items.Add(Lvitem1)
                            End If
                            While rsTemp6.EOF = False
                                If rsTemp6.Fields("vchtype").Value <> 0 Then
                                    Val8 = 0
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    If rsTemp6.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters(4) = "Y" Then
                                            MastStr(Val8) = rsTemp6.Fields("batchno").Value & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("v3").Value, 2)
                                            Val8 = Val8 + 1
                                        Else
                                            MastStr(Val8) = rsTemp6.Fields("batchno").Value & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("mainqty").Value, 2)
                                            Val8 = Val8 + 1
                                        End If
                                    Else
                                        If ReportFilters(4) = "Y" Then
                                            MastStr(Val8) = rsTemp6.Fields("batchno").Value & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("v3").Value * -1, 2)
                                            Val8 = Val8 + 1
                                        Else
                                            MastStr(Val8) = rsTemp6.Fields("batchno").Value & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("mainqty").Value * -1, 2)
                                            Val8 = Val8 + 1
                                        End If
                                    End If
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    Dim Lvitem1 As ListViewItem
                                    Lvitem1 = New ListViewItem(MastStr)
                                    Lvitem1.ForeColor = Color.Chocolate
                                    MastList.Items.Add(Lvitem1)
                                End If
                                rsTemp6.MoveNext()
                            End While
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' The item's parent group code picks a group master, and its
                            ' ParameterConfigType chooses which parameter configuration applies.
                            Dim ParaFlag As Object = LoadItemGrpMaster(MasterCode2ParGrpCode(rsTemp4.Fields("mastercode1").Value)).ParameterConfigType
                            Dim sqlpara As String
                            ' A type of 0 reads the configuration stored under itemgrpcode -1. Any
                            ' other value reads the configuration of the item's parent group in
                            ' master1.
                            If ParaFlag = 0 Then
                                sqlpara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                            Else
                                sqlpara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsTemp4.Fields("mastercode1").Value & ")"
                            End If

                            Dim rsGrp As New ADODB.Recordset
                            rsGrp = RunSqlQueryReturn(sqlpara, 1)
                            ' Each configuration row supplies numberofparameter and the captions
                            ' p1 to p5. The item's parameter details are queried again for each
                            ' configuration row, so two matching configuration rows give the
                            ' section twice.
                            While rsGrp.EOF = False
                                ' Slots 0 to 8 are cleared for each configuration row before the
                                ' banner and the detail lines are written.
                                MastStr(0) = ""
                                MastStr(1) = ""
                                MastStr(2) = ""
                                MastStr(3) = ""
                                MastStr(4) = ""
                                MastStr(5) = ""
                                MastStr(6) = ""
                                MastStr(7) = ""
                                MastStr(8) = ""
                                Dim ParaCnt As Object = rsGrp.Fields("numberofparameter").Value
                                Dim SqlQuery7 As String
                                ' munit is the name of the master1 row referenced by the item's v1
                                ' column, and it is printed after the quantity. The query matches
                                ' this item, this voucher, vchtype 40 and the date range.
                                SqlQuery7 = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsTemp4.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsTemp4.Fields("mastercode1").Value & ""
                                SqlQuery7 = SqlQuery7 & " and vchcode=" & rsTemp4.Fields("Vchcode").Value & " and vchtype=" & 40 & " "
                                SqlQuery7 = SqlQuery7 & " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
                                Dim rsTemp7 As New ADODB.Recordset
                                rsTemp7 = RunSqlQueryReturn(SqlQuery7, 1)
                                ' The banner and the detail rows of this section are added only
                                ' inside this check. Every record is shown, whatever its vchtype.
                                If rsTemp7.RecordCount > 0 Then
                                    Val8 = 0
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = "***** Parameters wise details *****"
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    Dim Lvitem1 As ListViewItem
                                    Lvitem1 = New ListViewItem(MastStr)
                                    Lvitem1.ForeColor = Color.Green
                                    MastList.Items.Add(Lvitem1)
                                    While rsTemp7.EOF = False
                                        Val8 = 0
                                        MastStr(Val8) = ""
                                        Val8 = Val8 + 1
                                        MastStr(Val8) = ""
                                        Val8 = Val8 + 1
                                        MastStr(Val8) = ""
                                        Val8 = Val8 + 1
                                        MastStr(Val8) = ""
                                        Val8 = Val8 + 1
                                        ' As in the other sections, a negative mainqty is printed
                                        ' as its absolute value, and the footer totals are not
                                        ' changed.
                                        If rsTemp7.Fields("mainqty").Value >= 0 Then
                                            ' ParaCnt, from 1 to 5, sets how many caption and
                                            ' value pairs are written into slot 4. Each value is
                                            ' turned into a name through MasterParameterCode2Name.
                                            ' For example, ParaCnt 2 gives P1(caption1) : name1 ,
                                            ' P2(caption2) : name2 , Qty : followed by the
                                            ' formatted quantity and the unit in brackets.
                                            If ParaCnt = 1 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            ElseIf ParaCnt = 2 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , P2(" & rsGrp.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para2").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            ElseIf ParaCnt = 3 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , P2(" & rsGrp.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para2").Value) & " , P3(" & rsGrp.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para3").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            ElseIf ParaCnt = 4 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , P2(" & rsGrp.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para2").Value) & " , P3(" & rsGrp.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para3").Value) & " , P4(" & rsGrp.Fields("p4").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para4").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            ElseIf ParaCnt = 5 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , P2(" & rsGrp.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para2").Value) & " , P3(" & rsGrp.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para3").Value) & " , P4(" & rsGrp.Fields("p4").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para4").Value) & " , P5(" & rsGrp.Fields("p5").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para5").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            End If
                                        Else
                                            If ParaCnt = 1 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value * -1, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            ElseIf ParaCnt = 2 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , P2(" & rsGrp.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para2").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value * -1, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            ElseIf ParaCnt = 3 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , P2(" & rsGrp.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para2").Value) & " , P3(" & rsGrp.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para3").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value * -1, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            ElseIf ParaCnt = 4 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , P2(" & rsGrp.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para2").Value) & " , P3(" & rsGrp.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para3").Value) & " , P4(" & rsGrp.Fields("p4").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para4").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value * -1, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            ElseIf ParaCnt = 5 Then
                                                MastStr(Val8) = "P1(" & rsGrp.Fields("p1").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para1").Value) & " , P2(" & rsGrp.Fields("p2").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para2").Value) & " , P3(" & rsGrp.Fields("p3").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para3").Value) & " , P4(" & rsGrp.Fields("p4").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para4").Value) & " , P5(" & rsGrp.Fields("p5").Value & ")" & " : " & MasterParameterCode2Name(rsTemp7.Fields("para5").Value) & " , Qty : " & ValueFormatting(rsTemp7.Fields("mainqty").Value * -1, 2) & "(" & rsTemp7.Fields("munit").Value & ")"
                                                Val8 = Val8 + 1
                                            End If
                                        End If
                                        Val8 = Val8 + 1
                                        MastStr(Val8) = ""
                                        Val8 = Val8 + 1
                                        MastStr(Val8) = ""
                                        Val8 = Val8 + 1
                                        MastStr(Val8) = ""
                                        Val8 = Val8 + 1
                                        Dim Lvitem2 As ListViewItem
                                        Lvitem2 = New ListViewItem(MastStr)
                                        Lvitem2.ForeColor = Color.Chocolate
                                        MastList.Items.Add(Lvitem2)
                                        rsTemp7.MoveNext()
                                    End While
                                End If
                                rsGrp.MoveNext()
                            End While
                        End If
                        ' MRP details follow the serial and batch pattern using
                        ' itemmrpwisedetails. The MRP value is printed after the prefix MRP: and
                        ' is followed by the quantity and, when amounts are shown, v3.
                        If ReportFilters(8) = "Y" Then
                            Dim SqlQuery6 As String
                            SqlQuery6 = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsTemp4.Fields("mastercode1").Value & " and vchtype=" & 40 & " and vchcode=" & rsTemp4.Fields("vchcode").Value & ""
                            SqlQuery6 = SqlQuery6 & " and dated >= " & EnableDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & EnableDate(CDate(ReportFilters(2)), 0, False) & " "
                            Dim rsTemp6 As New ADODB.Recordset
                            rsTemp6 = RunSqlQueryReturn(SqlQuery6, 1)
                            If rsTemp6.RecordCount > 0 Then
                                Val8 = 0
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = "***** MRP wise details *****"
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                MastStr(Val8) = ""
                                Val8 = Val8 + 1
                                Dim Lvitem1 As ListViewItem
                                Lvitem1 = New ListViewItem(MastStr)
                                Lvitem1.ForeColor = Color.Green
                                MastList.Items.Add(Lvitem1)
                            End If
                            While rsTemp6.EOF = False
                                If rsTemp6.Fields("vchtype").Value <> 0 Then
                                    Val8 = 0
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    ' The sign is handled as in the other sections: both the
                                    ' quantity and v3 are printed as absolute values with
                                    ' ValueFormatting and 2.
                                    If rsTemp6.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters(4) = "Y" Then
                                            MastStr(Val8) = "MRP:" & rsTemp6.Fields("mrp").Value & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("v3").Value, 2)
                                            Val8 = Val8 + 1
                                        Else
                                            MastStr(Val8) = "MRP:" & rsTemp6.Fields("mrp").Value & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("mainqty").Value, 2)
                                            Val8 = Val8 + 1
                                        End If
                                    Else
                                        If ReportFilters(4) = "Y" Then
                                            MastStr(Val8) = "MRP:" & rsTemp6.Fields("mrp").Value & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("v3").Value * -1, 2)
                                            Val8 = Val8 + 1
                                        Else
                                            MastStr(Val8) = "MRP:" & rsTemp6.Fields("mrp").Value & " " & Space(5) & " " & ValueFormatting(rsTemp6.Fields("mainqty").Value * -1, 2)
                                            Val8 = Val8 + 1
                                        End If
                                    End If
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    MastStr(Val8) = ""
                                    Val8 = Val8 + 1
                                    Dim Lvitem1 As ListViewItem
                                    Lvitem1 = New ListViewItem(MastStr)
                                    Lvitem1.ForeColor = Color.Chocolate
                                    MastList.Items.Add(Lvitem1)
                                End If
                                rsTemp6.MoveNext()
                            End While
                        End If
                        ' Moves to the next item of the same voucher. The outer loop goes on to
                        ' the next voucher only after all of this voucher's items and their detail
                        ' rows have been added.
                        rsTemp4.MoveNext()
                    End While
                Else
                    ' A cancelled voucher appears only when ReportFilters(9) = "Y". It is a single
                    ' row with the date, the voucher number and Cancelled in the Mode Type column.
                    ' It adds no Tag, no EntryNo1 count and no footer total.
                    If ReportFilters(9) = "Y" Then
                        Val8 = 0
                        If Comp_CompanyDateType = PublicDateFormatID Then
                            ' The date is taken from the voucher row itself, because a cancelled
                            ' voucher has no item query, and the same company date-type rule
                            ' applies.
                            MastStr(Val8) = EnableDateOperationFld(CDate(rsTemp1.Fields("dated").Value))
                        Else
                            MastStr(Val8) = Format(rsTemp1.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        Val8 = Val8 + 1
                        MastStr(Val8) = Trim(rsTemp1.Fields("vchno").Value)
                        Val8 = Val8 + 1
                        MastStr(Val8) = "Cancelled"
                        Val8 = Val8 + 1
                        MastStr(Val8) = ""
                        Val8 = Val8 + 1
                        MastStr(Val8) = ""
                        Val8 = Val8 + 1
                        MastStr(Val8) = ""
                        Val8 = Val8 + 1
                        MastStr(Val8) = ""
                        Val8 = Val8 + 1
                        MastStr(Val8) = ""
                        Val8 = Val8 + 1
                        Dim lvItem As ListViewItem
                        lvItem = New ListViewItem(MastStr)
                        MastList.Items.Add(lvItem)
                    End If
                End If
                ' Moves to the next voucher row. recCnt has already been advanced for the progress
                ' bar.
                rsTemp1.MoveNext()
            End While
            ' After a full build the same closing steps as the refresh branch run: tmpentercnt and
            ' reportAbort become True, the progress bar is hidden and DoEvents lets the form
            ' repaint with the finished list.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
