' Fills a details ListView with the item lines of voucher type 9 vouchers for one series or for
' all series in a date range. Date, number and party appear only on each voucher's first line, and
' lines may be followed by optional serial, batch, parameter and MRP detail rows, cancelled rows
' and narration rows. Switches arrive as strings at fixed ReportFilters indexes, and the columns
' added first must match the order in which each row fills the reused ArrFieldValues array.
' Quantity and amount totals build up in the caller's Throw_Total_Footer at the indexes of their
' columns.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by index. Slot 0 holds a series name or "--All Series--", and slots 1
    ''' and 2 hold the inclusive date bounds. Slots 3 and 4 are master1 column expressions pasted
    ''' into SQL for the party and item names. The "Y"/"N" switches are 5 material centre, 6 price
    ''' and amount, 7 tax number, 8 serial, 9 batch, 10 parameter and 11 MRP details, 12 cancelled
    ''' vouchers, 13 optional fields and 14 narration. Throw_Total_Footer must be long enough to
    ''' index the Amount column, and a blank slot there is treated as 0.
    ''' </summary>
    Public Sub LoadSalesList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Both settings objects come from AppGlobals and are only read here. VoucherSettings
        ' supplies the per-series optional-field configuration, and GeneralSettings supplies the
        ' tag series group switch and its code.
        Dim VoucherSettings As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim GeneralSettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' Loaded only when a single series is chosen, and its captions are read only under that
        ' same condition.
        Dim SeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim EntryCounter As Long
        ' These twenty flags, Batch through Rate and then v0 through v14, form a ladder. Each one
        ' stands for udtMasterOptionalFld index 0 to 19 in that order, and the OptFld value below
        ' switches on a prefix of them.
        Dim Batch As Boolean
        Dim mfg As Boolean
        Dim Expiry As Boolean
        Dim Mrp As Boolean
        Dim Rate As Boolean
        Dim v0 As Boolean
        Dim v1 As Boolean
        Dim v2 As Boolean
        Dim v3 As Boolean
        Dim v4 As Boolean
        Dim v5 As Boolean
        Dim v6 As Boolean
        Dim v7 As Boolean
        Dim v8 As Boolean
        Dim v9 As Boolean
        Dim v10 As Boolean
        Dim v11 As Boolean
        Dim v12 As Boolean
        Dim v13 As Boolean
        Dim v14 As Boolean
        ' With the refresh box checked and a previous load recorded in ReportReload, nothing is
        ' rebuilt: the list keeps its rows and only the end-of-load state is applied. When
        ' ReportReload is False the else branch runs and sets it True, so a later call with the
        ' box checked takes this branch.
        If (RefreshReport.Checked = True) And (ReportReload = True) Then
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Under Option Strict Off the -1 becomes the string "-1". If tag groups are enabled
            ' but the group lookup returns no row, it stays that way and the series conditions
            ' below read seriescode in (-1).
            Dim ItemStr As String = -1
            Dim ArrFieldValues() As String
            Dim MastList_Item As System.Windows.Forms.ListViewItem
            Dim VchColl As Double
            ' NarrVch holds the vchcode whose narration was last handled. Starting at -1 lets the
            ' first voucher's narration through, unless that vchcode is itself -1.
            Dim NarrVch As Double = -1
            Dim ArrIndex As Double
            Dim SelRecordTag As String
            ' Cancledflg carries over between rows. It is overwritten only when the row's cancel
            ' column is not null, so a null cancel reuses the previous row's value, which is 0
            ' before the first row.
            Dim Cancledflg As Double
            Dim rsMaster As ADODB.Recordset
            ' With tag series groups enabled, the group's p1 value is fetched once. It is then
            ' pasted inside "seriescode in (...)" in the count query, the line query and the
            ' cancelled-voucher query, so p1 must hold a list of values that SQL accepts there.
            If GeneralSettings.GeneralDetails.EnableTagSeriesGroup Then
                rsMaster = New ADODB.Recordset
                rsMaster.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                Dim SeriesQry As String = "select top 1 p1 from master1  where mastertype=51 and code =" & GeneralSettings.GeneralDetails.TagSeriesGroup & " "
                rsMaster = QueryExecutor.RunSqlQueryReturn(SeriesQry, 1)

                If rsMaster.RecordCount > 0 Then
                    ItemStr = rsMaster.Fields("p1").Value
                End If
            End If


            ' For a single series, the configuration is loaded by the code that
            ' MasterSeriesName2Code returns for the name with type 9. The series conditions in the
            ' queries below use the same lookup.
            If ReportFilters.Item(0) <> "--All Series--" Then
                SeriesConfig = VoucherSettings.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 9), "OptionalWindow", 0)
                ' OptFld n turns on the first n flags of the ladder. For example, OptFld 3 sets
                ' Batch, mfg and Expiry, so the captions of udtMasterOptionalFld(0), (1) and (2)
                ' become columns. An OptFld of 0, below 0 or above 20 matches no branch and leaves
                ' every flag False, so the series gets no optional-field columns.
                If SeriesConfig.OptFld = 1 Then
                    Batch = True
                ElseIf SeriesConfig.OptFld = 2 Then
                    Batch = True : mfg = True
                ElseIf SeriesConfig.OptFld = 3 Then
                    Batch = True : mfg = True : Expiry = True
                ElseIf SeriesConfig.OptFld = 4 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True
                ElseIf SeriesConfig.OptFld = 5 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True
                ElseIf SeriesConfig.OptFld = 6 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True
                ElseIf SeriesConfig.OptFld = 7 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True
                ElseIf SeriesConfig.OptFld = 8 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True
                ElseIf SeriesConfig.OptFld = 9 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True
                ElseIf SeriesConfig.OptFld = 10 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True
                ElseIf SeriesConfig.OptFld = 11 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True
                ElseIf SeriesConfig.OptFld = 12 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True
                ElseIf SeriesConfig.OptFld = 13 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True : v7 = True
                ElseIf SeriesConfig.OptFld = 14 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True : v7 = True : v8 = True
                ElseIf SeriesConfig.OptFld = 15 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True : v7 = True : v8 = True : v9 = True
                ElseIf SeriesConfig.OptFld = 16 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True : v7 = True : v8 = True : v9 = True : v10 = True
                ElseIf SeriesConfig.OptFld = 17 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True : v7 = True : v8 = True : v9 = True : v10 = True : v11 = True
                ElseIf SeriesConfig.OptFld = 18 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True : v7 = True : v8 = True : v9 = True : v10 = True : v11 = True : v12 = True
                ElseIf SeriesConfig.OptFld = 19 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True : v7 = True : v8 = True : v9 = True : v10 = True : v11 = True : v12 = True : v13 = True
                ElseIf SeriesConfig.OptFld = 20 Then
                    Batch = True : mfg = True : Expiry = True : Mrp = True : Rate = True : v0 = True : v1 = True : v2 = True : v3 = True : v4 = True : v5 = True : v6 = True : v7 = True : v8 = True : v9 = True : v10 = True : v11 = True : v12 = True : v13 = True : v14 = True
                End If
            End If
            ' Set before any list work, so even a load stopped by reportAbort counts as done for
            ' the refresh check at the top.
            ReportReload = True

            LableHading.Text = "List of Sales Vouchers"
            ' Columns and items are both cleared because the column set depends on the filters and
            ' may differ from the previous load.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            ' VchColl holds the last non-cancelled vchcode seen. This large starting value makes
            ' the first line row count as a new voucher, so that row gets the date, number and
            ' party cells.
            VchColl = CDbl("99999999999.99")

            ' Columns are added in this order: Date, Vch No, Party Name, the optional tax number
            ' and Material Centre, Item Name, Qty, Unit, the optional Price and Amount, then the
            ' optional fields. Each row writes ArrFieldValues in the same order, so moving, adding
            ' or removing a column requires the same change in every row builder below. For
            ' example, with switches 5, 6 and 7 all "Y", Item Name is slot 5, Qty is slot 6 and
            ' Amount is slot 9.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            ' The header text and width depend on the company country, but the cell below is
            ' filled from the party's t10 column either way.
            If (ReportFilters.Item(7) = "Y") Then
                If CompanyInfo.Comp_Country <> "India" Then
                    MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
                Else

                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                End If
            End If
            If (ReportFilters.Item(5) = "Y") Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            ' Item Name gets the same width whatever switches 8 to 11 are, and the heading, detail
            ' and narration rows below put their text in this same slot.
            If (ReportFilters.Item(8) = "N") And (ReportFilters.Item(9) = "N") And (ReportFilters.Item(10) = "N") And (ReportFilters.Item(11) = "N") Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If


            ' Qty and Unit are always present. Their slot indexes shift up by one for each of the
            ' tax number and Material Centre columns that is switched on.
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            If (ReportFilters.Item(6) = "Y") Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' With a single series, only the captions of the switched-on flags become columns, in
            ' ladder order. With "--All Series--", SeriesConfig is not loaded, so twenty fixed
            ' headers Op1 to Op20 are added instead.
            If (ReportFilters.Item(13) = "Y") Then
                If ReportFilters.Item(0) <> "--All Series--" Then
                    If Batch = True Then
                        ' Rows write op1 to op20 in order, and the flags switch on a prefix, so
                        ' the caption at udtMasterOptionalFld(k) heads the op(k+1) cell. Op values
                        ' past the last added column have no header.
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If mfg = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If Expiry = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If Mrp = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If Rate = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v0 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v1 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v2 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v3 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v4 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v5 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v6 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v7 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v8 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v9 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v10 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v11 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v12 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v13 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If v14 = True Then
                        MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                    End If
                Else
                    MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right) : MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
                End If
            End If
            ' The details view, grid lines, full-row selection and multi-selection are set after
            ' the columns exist.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True

            ' Called after the final column is added, so it receives the complete column set under
            ' the "SalesList" key.
            Call ResizeListViewColumn("SalesList", MastList)

            ' The array is reused for every row, and every slot is cleared per result row and
            ' again after each item line is added.
            ReDim ArrFieldValues(90)

            ' VchCount is the total from the count query, and VchArrCount is the running ordinal
            ' of non-cancelled vouchers. Both go into every item row's Tag; for example, the
            ' fourth voucher of 37 carries ";4;37;".
            Dim VchCount As Long = 0
            Dim VchArrCount As Long = 0

            Dim s12 As String

            Dim rsb As ADODB.Recordset

            ' The count query groups the vchcodes of matching tran2 lines (trantype 1, vchtype 9)
            ' in a derived table. Through union all, it adds the grouped vchcodes of cancelled
            ' type 9 vouchers in tran1 under the same series and date conditions. The count
            ' therefore includes cancelled vouchers whether or not switch 12 shows them.
            s12 = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=9 "

            ' The series condition follows a three-way rule, repeated in every query below. One
            ' series uses that series' code. All series with tag groups on uses the tag group
            ' list. All series without tag groups adds no series condition.
            If ReportFilters(0) = "--All Series--" Then
                If GeneralSettings.GeneralDetails.EnableTagSeriesGroup Then
                    s12 = s12 + " and seriescode in (" & ItemStr & ") "
                End If
            Else
                s12 = s12 + " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 9) & "  "
            End If
            ' Both date bounds are inclusive and are formatted by SqlDate, so a from date later
            ' than the to date matches no rows.
            s12 = s12 + " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "
            s12 = s12 + "  group by vchcode"
            s12 = s12 + " union all "

            s12 = s12 + " select vchcode from tran1 where vchtype=9 and cancelled<>0"
            If ReportFilters(0) = "--All Series--" Then
                If GeneralSettings.GeneralDetails.EnableTagSeriesGroup Then
                    s12 = s12 + " and seriescode in (" & ItemStr & ") "
                End If
            Else
                s12 = s12 + " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 9) & "  "
            End If
            s12 = s12 + " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "
            s12 = s12 + "  group by vchcode) as v  "


            rsb = New ADODB.Recordset


            rsb = QueryExecutor.RunSqlQueryReturn(s12, 1)
            ' If the count query returns no row, VchCount stays 0.
            If rsb.RecordCount > 0 Then
                VchCount = rsb.Fields("entryno").Value
            End If

            Dim s As String
            ' The query returns one row per tran2 line and carries the voucher's cancelled flag
            ' from tran1. Party name and tax number come from the master1 row at v80, and the item
            ' name from mastercode1. The unit name comes from v4 and the material centre name from
            ' mastercode2. Qty is v145 with its sign flipped, price is v43 and amount is v151.
            ' ReportFilters(3) and (4) are spliced in as the selected expressions, so they must be
            ' valid for master1.
            s = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
            s = s + " (select " & (ReportFilters.Item(3)) & " from master1 where code =tran2.v80) as partyName,"
            s = s + " (select " & (ReportFilters.Item(4)) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select Name from master1 as m  where m.code=tran2.v4) as unit,"
            s = s + " (select name from master1 where code in (tran2.mastercode2)) as MC,"
            s = s + "   (select t10 from master1 where code=tran2.v80) as gstno,"
            s = s + " v145 * -1 as qty , v43 as price,v151  as amount,(select Narration1  from tran1 where vchcode=tran2.vchcode) as narr1,(select Narration2  from tran1 where vchcode=tran2.vchcode) as narr2 "
            s = s + " from tran2 "
            s = s + " where trantype=1 and vchtype=9 "
            If ReportFilters(0) = "--All Series--" Then
                If GeneralSettings.GeneralDetails.EnableTagSeriesGroup Then
                    s = s + " and seriescode in (" & ItemStr & ") "
                End If
            Else
                s = s + " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 9) & "  "
            End If
            s = s + " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "
            ' With switch 12 on, each cancelled tran1 voucher adds one row with srno 0, cancel 1,
            ' blank item and unit, and zero qty, price and amount. Its party and material centre
            ' come from tran1's v1 and v2. The column list matches the first select in count and
            ' order, as union all requires.
            If ReportFilters.Item(12) = "Y" Then
                s = s + " union all "
                s = s + " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,1 as cancel,   "
                s = s + " (select " & (ReportFilters.Item(3)) & " from master1 where code=tran1.v1) as partyName,"
                s = s + " '' as itemName ,'' as unit,"
                s = s + " (select name from master1 where code=tran1.v2) as MC,"
                s = s + "   (select t10 from master1 where code = tran1.v1) as gstno,"
                s = s + " 0 as qty , 0 as price,0  as amount, '' as narr1, '' as narr2 "
                s = s + " from tran1 "
                s = s + " where vchtype=9 and cancelled<>0"
                If ReportFilters.Item(0) = "--All Series--" Then
                    If GeneralSettings.GeneralDetails.EnableTagSeriesGroup Then
                        s = s + " and seriescode in (" & ItemStr & ") "
                    End If
                Else
                    s = s + " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters.Item(0)), 9) & "  "
                End If
                s = s + " and dated >= " & SqlDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters.Item(2)), 0, False) & " "
            End If
            ' Sorting by dated, vchno, vchcode and srno keeps each voucher's rows adjacent and in
            ' srno order. The new-voucher test on VchColl and the once-per-voucher narration test
            ' on NarrVch each compare with the last value seen, so both depend on this order.
            s = s + " ) as v order by dated,vchno,vchcode,srno "

            Dim rs As ADODB.Recordset
            rs = New ADODB.Recordset

            rs = QueryExecutor.RunSqlQueryReturn(s, 1)

            Cancledflg = 0
            SelRecordTag = ""

            ' Runs before Header4 and Header5 are written, so the series and date texts below are
            ' what those two labels finally show.
            Call LoadReportHeadingsFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

            If CompanyInfo.Comp_CompanyDateType = CustomDateType Then
                ' A company with the custom date type uses FormatCompanyDate, and all others get
                ' dd-MM-yyyy. The same choice is made for each voucher's date cell.
                Lbl_Header5.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(1))) & " To : " & FormatCompanyDate(CDate(ReportFilters(2)))
            Else
                Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            ' Counts result rows from 1 for the progress bar.
            EntryCounter = 1
            While (rs.EOF = False)
                ' Checked before each result row. When set, the method returns at once and keeps
                ' the rows added so far, and the progress bar stays visible because the
                ' end-of-load steps are skipped. Those steps set reportAbort True, so it must be
                ' False on entry, or the first row already exits.
                If CompanyInfo.reportAbort = True Then

                    Exit Sub
                End If

                ' Progress is the row's position over rs.RecordCount as a percentage, converted to
                ' the bar's integer value. With 3 rows the values are 33, 67 and 100.
                PrgressBar.Value = (EntryCounter / rs.RecordCount) * 100 : EntryCounter = EntryCounter + 1
                ' Every slot is cleared here, so a row shows only the values it writes.
                ArrFieldValues(0) = ""
                ArrFieldValues(1) = ""
                ArrFieldValues(2) = ""

                ArrFieldValues(3) = ""
                ArrFieldValues(4) = ""
                ArrFieldValues(5) = ""
                ArrFieldValues(6) = ""
                ArrFieldValues(7) = ""
                ArrFieldValues(8) = ""
                ArrFieldValues(9) = ""
                For ClearIndex As Integer = 10 To UBound(ArrFieldValues)
                    ArrFieldValues(ClearIndex) = ""
                Next

                ' cancel is nonzero for lines of vouchers marked cancelled in tran1 and for the
                ' union rows, so those rows take the cancelled branch. With switch 12 off, they
                ' add no row of their own.
                If Not IsDBNull(rs.Fields("cancel").Value) Then
                    Cancledflg = (rs.Fields("cancel").Value)
                End If
                ArrIndex = 0
                If Cancledflg = 0 Then
                    ' A row opens a new voucher when its vchcode differs from the last
                    ' non-cancelled one. For example, lines of vouchers 501, 501 and 502 give full
                    ' date, number and party on the first and third rows, and blanks on the
                    ' second.
                    If (VchColl <> rs.Fields("vchcode").Value) Then

                        VchArrCount = VchArrCount + 1
                        If CompanyInfo.Comp_CompanyDateType = CustomDateType Then
                            ArrFieldValues(0) = FormatCompanyDate(CDate(rs.Fields("dated").Value))
                        Else
                            ArrFieldValues(0) = VB.Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ArrFieldValues(1) = Trim(CStr(rs.Fields("vchno").Value))
                        If Not IsDBNull(rs.Fields("partyName").Value) Then
                            ArrFieldValues(2) = (rs.Fields("partyName").Value)
                        End If
                        ArrIndex = 3
                        ' ArrIndex steps past the tax-number slot only when that column exists,
                        ' which keeps the cells under their headers. A null gstno leaves the ""
                        ' set at the start of the row.
                        If (ReportFilters.Item(7) = "Y") Then

                            If Not IsDBNull(rs.Fields("gstno").Value) Then
                                ArrFieldValues(ArrIndex) = (rs.Fields("gstno").Value)

                            End If
                            ArrIndex = ArrIndex + 1
                        End If


                        If (ReportFilters.Item(5) = "Y") Then
                            If Not IsDBNull(rs.Fields("MC").Value) Then
                                ArrFieldValues(ArrIndex) = (rs.Fields("MC").Value)
                            End If
                            ArrIndex = ArrIndex + 1
                        End If

                    Else
                        ' Continuation lines of the same voucher leave date, number and party
                        ' empty and put a single space in the tax-number and Material Centre
                        ' slots. ArrIndex therefore reaches the Item Name slot exactly as it does
                        ' on the first line.
                        ArrFieldValues(0) = ""
                        ArrFieldValues(1) = ""
                        ArrFieldValues(2) = ""

                        ArrIndex = 3
                        If (ReportFilters.Item(7) = "Y") Then
                            ArrFieldValues(ArrIndex) = " "
                            ArrIndex = ArrIndex + 1
                        End If
                        If (ReportFilters.Item(5) = "Y") Then
                            ArrFieldValues(ArrIndex) = " "
                            ArrIndex = ArrIndex + 1
                        End If
                    End If
                    ' Updated only for non-cancelled rows, so a cancelled row never changes which
                    ' voucher the next line is compared with.
                    VchColl = rs.Fields("vchcode").Value

                    ' A null item name leaves the slot "". The index advances either way, so Qty
                    ' stays in its column.
                    If Not IsDBNull(rs.Fields("itemName").Value) Then
                        ArrFieldValues(ArrIndex) = (rs.Fields("itemName").Value)
                    End If
                    ArrIndex = ArrIndex + 1

                    ' Qty is shown with InventorySettings.QtyDecimal, while the footer total below
                    ' adds the unformatted field value.
                    ArrFieldValues(ArrIndex) = FormatQty(CStr(rs.Fields("qty").Value), InventorySettings.QtyDecimal)


                    ' The footer slot index equals the Qty column index, so totals line up with
                    ' columns. A blank or whitespace slot is set to 0 before the first addition,
                    ' because CDbl cannot convert an empty string.
                    If Len(Trim(Throw_Total_Footer(ArrIndex))) = 0 Then
                        Throw_Total_Footer(ArrIndex) = 0
                    End If
                    ' The running total is re-rounded to 2 decimals after each addition, whatever
                    ' InventorySettings.QtyDecimal is. For example, "10.50" plus 2.25 is stored as
                    ' "12.75".
                    Throw_Total_Footer(ArrIndex) = FormatDecimal(CDbl(Throw_Total_Footer(ArrIndex)) + CDbl(rs.Fields("qty").Value), 2)
                    ArrIndex = ArrIndex + 1


                    If Not IsDBNull(rs.Fields("unit").Value) Then
                        ArrFieldValues(ArrIndex) = (rs.Fields("unit").Value)
                    End If
                    ArrIndex = ArrIndex + 1

                    If (ReportFilters.Item(6) = "Y") Then
                        ' Price uses ItemPriceDecimal and amount uses the currency decimal places.
                        ' The amount total is re-rounded to 2 decimals after each addition,
                        ' whatever those settings are.
                        ArrFieldValues(ArrIndex) = FormatDecimal(CDbl(rs.Fields("price").Value), InventorySettings.ItemPriceDecimal)
                        ArrIndex = ArrIndex + 1
                        ArrFieldValues(ArrIndex) = FormatDecimal(CDbl(rs.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(ArrIndex))) = 0 Then
                            Throw_Total_Footer(ArrIndex) = 0
                        End If
                        Throw_Total_Footer(ArrIndex) = FormatDecimal(CDbl(Throw_Total_Footer(ArrIndex)) + CDbl(rs.Fields("amount").Value), 2)
                        ArrIndex = ArrIndex + 1
                    End If
                    ' One vchotherinfo query runs per item line, keyed only by vchcode, so every
                    ' line of a voucher shows the same op values. Only the first returned record
                    ' is read. With no record, the twenty slots stay "" and ArrIndex does not
                    ' advance.
                    If (ReportFilters.Item(13) = "Y") Then
                        Dim s123 As String
                        s123 = "select * from vchotherinfo where vchcode=" & ((rs.Fields("vchcode").Value)) & ""

                        Dim rs123 As ADODB.Recordset
                        rs123 = New ADODB.Recordset

                        rs123 = QueryExecutor.RunSqlQueryReturn(s123, 1)
                        If rs123.RecordCount > 0 Then

                            ' op1 to op20 fill consecutive slots after the last standard column,
                            ' matching the optional-field headers position by position.
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op1").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op2").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op3").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op4").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op5").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op6").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op7").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op8").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op9").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op10").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op11").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op12").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op13").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op14").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op15").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op16").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op17").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op18").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op19").Value)
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = (rs123.Fields("op20").Value)
                            ArrIndex = ArrIndex + 1
                        End If
                    End If
                    ' The constructor takes slot 0 as the item text and the remaining strings as
                    ' subitems, building its own subitems. Rewriting ArrFieldValues afterwards
                    ' therefore leaves the added row unchanged.
                    MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)

                    ' The Tag layout is vchcode;seriescode;9;voucher ordinal;voucher total; with a
                    ' trailing semicolon, for example "1205;3;9;4;37;". Continuation lines carry
                    ' their voucher's ordinal because VchArrCount rises only on a new voucher.
                    ' Detail, cancelled and narration rows get no Tag.
                    MastList_Item.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & 9 & ";" & VchArrCount & ";" & VchCount & ";"
                    MastList.Items.Add(MastList_Item)
                    For OptSlot As Integer = 0 To UBound(ArrFieldValues)
                        ArrFieldValues(OptSlot) = ""
                    Next


                    ' Serial details are read for this line's item and voucher, type 9, within the
                    ' report dates. A green heading row is added only when the query returns
                    ' records, followed by one chocolate row per record whose vchtype is nonzero.
                    If (ReportFilters.Item(8) = "Y") Then
                        Dim t7 As String
                        t7 = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rs.Fields("mastercode1").Value & " and vchtype=" & 9 & " and vchcode=" & rs.Fields("vchcode").Value & ""
                        t7 = t7 & " and dated>= " & SqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & SqlDate(CDate(ReportFilters(2)), 0, False) & ""

                        Dim rs7 As ADODB.Recordset
                        rs7 = New ADODB.Recordset
                        rs7 = QueryExecutor.RunSqlQueryReturn(t7, 1)
                        ' The heading depends on RecordCount while the loop below runs to EOF. A
                        ' heading can therefore stand alone when every record has vchtype 0.
                        If rs7.RecordCount > 0 Then
                            ArrFieldValues(0) = ""
                            ArrFieldValues(1) = ""
                            ArrFieldValues(2) = ""

                            ArrIndex = 3
                            If (ReportFilters.Item(7) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "

                                ArrIndex = ArrIndex + 1
                            End If
                            If (ReportFilters.Item(5) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "
                                ArrIndex = ArrIndex + 1
                            End If
                            ' The heading text goes in the Item Name slot. The Qty and Unit slots
                            ' after it, and Price and Amount when shown, are set to "" so those
                            ' cells are empty on the heading row.
                            ArrFieldValues(ArrIndex) = "***** serial no. wise details *****"
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            If (ReportFilters.Item(6) = "Y") Then
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                            End If

                            MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                            MastList_Item.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(MastList_Item)
                        End If
                        While (rs7.EOF = False)
                            ' Records with vchtype 0 are skipped. A negative mainqty flips the
                            ' sign of both mainqty and v3, based on mainqty's sign alone. For
                            ' example, serial "A1" with mainqty -2 and v3 -150 shows "A1", seven
                            ' spaces, "2.00", seven spaces and "150.00". v3 appears only when
                            ' price columns are on.
                            If rs7.Fields("vchtype").Value <> 0 Then
                                ArrFieldValues(0) = ""
                                ArrFieldValues(1) = ""
                                ArrFieldValues(2) = ""
                                ArrIndex = 3
                                If (ReportFilters.Item(7) = "Y") Then
                                    ArrFieldValues(ArrIndex) = " "
                                    ArrIndex = ArrIndex + 1
                                End If
                                If (ReportFilters.Item(5) = "Y") Then
                                    ArrFieldValues(ArrIndex) = " "
                                    ArrIndex = ArrIndex + 1
                                End If
                                If rs7.Fields("mainqty").Value >= 0 Then
                                    If (ReportFilters.Item(6) = "Y") Then
                                        ArrFieldValues(ArrIndex) = "" & rs7.Fields("serialno").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value), 2) & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("v3").Value), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    Else

                                        ArrFieldValues(ArrIndex) = "" & rs7.Fields("serialno").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    End If
                                Else
                                    If (ReportFilters.Item(6) = "Y") Then
                                        ArrFieldValues(ArrIndex) = "" & rs7.Fields("serialno").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("v3").Value * -1), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    Else

                                        ArrFieldValues(ArrIndex) = "" & rs7.Fields("serialno").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value * -1), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    End If
                                End If
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                If (ReportFilters.Item(6) = "Y") Then
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                End If

                                MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                                MastList_Item.ForeColor = System.Drawing.Color.Chocolate
                                MastList.Items.Add(MastList_Item)
                            End If

                            rs7.MoveNext()
                        End While

                    End If

                    ' Batch details follow the serial block step for step. They read batchdetails
                    ' matched on mastercode2 instead of itemcode, use a "Batch no." heading, and
                    ' show batchno with the same sign flipping and seven-space separators.
                    If (ReportFilters.Item(9) = "Y") Then
                        Dim t7 As String
                        t7 = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rs.Fields("mastercode1").Value & " and vchtype=" & 9 & " and vchcode=" & rs.Fields("vchcode").Value & ""
                        t7 = t7 & " and dated>= " & SqlDate(CDate(ReportFilters(1)), 0, False) & " and dated<=" & SqlDate(CDate(ReportFilters(2)), 0, False) & ""

                        Dim rs7 As ADODB.Recordset
                        rs7 = New ADODB.Recordset
                        rs7 = QueryExecutor.RunSqlQueryReturn(t7, 1)
                        If rs7.RecordCount > 0 Then
                            ArrFieldValues(0) = ""
                            ArrFieldValues(1) = ""
                            ArrFieldValues(2) = ""

                            ArrIndex = 3
                            If (ReportFilters.Item(7) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "

                                ArrIndex = ArrIndex + 1
                            End If
                            If (ReportFilters.Item(5) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "
                                ArrIndex = ArrIndex + 1
                            End If
                            ArrFieldValues(ArrIndex) = "***** Batch no. wise details *****"
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            If (ReportFilters.Item(6) = "Y") Then
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                            End If

                            MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                            MastList_Item.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(MastList_Item)
                        End If
                        While (rs7.EOF = False)
                            If rs7.Fields("vchtype").Value <> 0 Then
                                ArrFieldValues(0) = ""
                                ArrFieldValues(1) = ""
                                ArrFieldValues(2) = ""
                                ArrIndex = 3
                                If (ReportFilters.Item(7) = "Y") Then
                                    ArrFieldValues(ArrIndex) = " "
                                    ArrIndex = ArrIndex + 1
                                End If
                                If (ReportFilters.Item(5) = "Y") Then
                                    ArrFieldValues(ArrIndex) = " "
                                    ArrIndex = ArrIndex + 1
                                End If
                                If rs7.Fields("mainqty").Value >= 0 Then
                                    If (ReportFilters.Item(6) = "Y") Then
                                        ArrFieldValues(ArrIndex) = "" & rs7.Fields("batchno").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value), 2) & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("v3").Value), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    Else

                                        ArrFieldValues(ArrIndex) = "" & rs7.Fields("batchno").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    End If
                                Else
                                    If (ReportFilters.Item(6) = "Y") Then
                                        ArrFieldValues(ArrIndex) = "" & rs7.Fields("batchno").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("v3").Value * -1), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    Else

                                        ArrFieldValues(ArrIndex) = "" & rs7.Fields("batchno").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value * -1), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    End If
                                End If
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                If (ReportFilters.Item(6) = "Y") Then
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                End If

                                MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                                MastList_Item.ForeColor = System.Drawing.Color.Chocolate
                                MastList.Items.Add(MastList_Item)
                            End If

                            rs7.MoveNext()
                        End While

                    End If
                    ' The item's parent group decides which parameterconfig rows apply. When the
                    ' group's ParameterConfigType is 0, the rows stored under itemgrpcode -1
                    ' apply; otherwise the rows of the item's own parent group apply. Each config
                    ' row runs its own detail query, so two config rows can produce two
                    ' heading-plus-detail blocks.
                    If (ReportFilters.Item(10) = "Y") Then
                        Dim parastr As String
                        Dim t6 As String
                        Dim paratype As Object
                        Dim rs6 As ADODB.Recordset
                        Dim mgrp As MasterConfig.udtMasterItemGrp

                        mgrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rs.Fields("mastercode1").Value))
                        If mgrp.ParameterConfigType = 0 Then
                            t6 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            t6 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")"
                        End If
                        rs6 = New ADODB.Recordset
                        rs6 = QueryExecutor.RunSqlQueryReturn(t6, 1)
                        While (rs6.EOF = False)

                            ' Slots 0 to 8 are cleared for each config row; the item line's own
                            ' values were already cleared after it was added.
                            ArrFieldValues(0) = ""
                            ArrFieldValues(1) = ""
                            ArrFieldValues(2) = ""
                            ArrFieldValues(3) = ""
                            ArrFieldValues(4) = ""
                            ArrFieldValues(5) = ""
                            ArrFieldValues(6) = ""
                            ArrFieldValues(7) = ""
                            ArrFieldValues(8) = ""

                            ' numberofparameter, held in paratype, decides how many named
                            ' parameters each detail row lists.
                            paratype = rs6.Fields("numberofparameter").Value
                            ' munit is the name of the master1 row that the item's v1 points to,
                            ' shown in parentheses after each quantity. The details are filtered
                            ' by item, voucher, type 9 and the report dates.
                            parastr = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rs.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rs.Fields("mastercode1").Value & ""
                            parastr = parastr & " and vchcode=" & rs.Fields("Vchcode").Value & " and vchtype=" & 9 & " "

                            parastr = parastr & " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "
                            Dim rs8 As ADODB.Recordset
                            rs8 = New ADODB.Recordset
                            rs8 = QueryExecutor.RunSqlQueryReturn(parastr, 1)
                            ' The heading and detail rows for a config row appear only when
                            ' itemparameterdetails returns records. A config row with no matching
                            ' details adds nothing.
                            If rs8.RecordCount > 0 Then

                                ArrFieldValues(0) = ""
                                ArrFieldValues(1) = ""
                                ArrFieldValues(2) = ""

                                ArrIndex = 3
                                If (ReportFilters.Item(7) = "Y") Then
                                    ArrFieldValues(ArrIndex) = " "

                                    ArrIndex = ArrIndex + 1
                                End If
                                If (ReportFilters.Item(5) = "Y") Then
                                    ArrFieldValues(ArrIndex) = " "
                                    ArrIndex = ArrIndex + 1
                                End If
                                ArrFieldValues(ArrIndex) = "***** Parameters wise details *****"
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                If (ReportFilters.Item(6) = "Y") Then
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                End If

                                MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                                MastList_Item.ForeColor = System.Drawing.Color.Green
                                MastList.Items.Add(MastList_Item)

                                While (rs8.EOF = False)

                                    ArrFieldValues(0) = ""
                                    ArrFieldValues(1) = ""
                                    ArrFieldValues(2) = ""
                                    ArrIndex = 3
                                    If (ReportFilters.Item(7) = "Y") Then
                                        ArrFieldValues(ArrIndex) = " "
                                        ArrIndex = ArrIndex + 1
                                    End If
                                    If (ReportFilters.Item(5) = "Y") Then
                                        ArrFieldValues(ArrIndex) = " "
                                        ArrIndex = ArrIndex + 1
                                    End If

                                    ' A paratype of 1 to 5 selects how many "Pn(label) : name"
                                    ' pairs appear. Labels come from the config row's p1 to p5,
                                    ' and names come from MasterParameterCode2Name of para1 to
                                    ' para5. For paratype 2 a row reads like "P1(Colour) : Red ,
                                    ' P2(Size) : Large , Qty : 3.00(Pcs)". A negative mainqty is
                                    ' shown without its sign.
                                    If rs8.Fields("mainqty").Value >= 0 Then
                                        If paratype = 1 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        ElseIf paratype = 2 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , P2(" & rs6.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para2").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        ElseIf paratype = 3 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , P2(" & rs6.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para2").Value)) & " , P3(" & rs6.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para3").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        ElseIf paratype = 4 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , P2(" & rs6.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para2").Value)) & " , P3(" & rs6.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para3").Value)) & " , P4(" & rs6.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para4").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        ElseIf paratype = 5 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , P2(" & rs6.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para2").Value)) & " , P3(" & rs6.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para3").Value)) & " , P4(" & rs6.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para4").Value)) & " , P5(" & rs6.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para5").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        End If

                                    Else

                                        If paratype = 1 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value * -1), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        ElseIf paratype = 2 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , P2(" & rs6.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para2").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value * -1), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        ElseIf paratype = 3 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , P2(" & rs6.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para2").Value)) & " , P3(" & rs6.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para3").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value * -1), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        ElseIf paratype = 4 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , P2(" & rs6.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para2").Value)) & " , P3(" & rs6.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para3").Value)) & " , P4(" & rs6.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para4").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value * -1), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        ElseIf paratype = 5 Then
                                            ArrFieldValues(ArrIndex) = "P1(" & rs6.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para1").Value)) & " , P2(" & rs6.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para2").Value)) & " , P3(" & rs6.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para3").Value)) & " , P4(" & rs6.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para4").Value)) & " , P5(" & rs6.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(CStr(rs8.Fields("para5").Value)) & " , Qty : " & FormatDecimal(CDbl(rs8.Fields("mainqty").Value * -1), 2) & "(" & rs8.Fields("munit").Value & ")"
                                            ArrIndex = ArrIndex + 1
                                        End If

                                    End If
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                    If (ReportFilters.Item(6) = "Y") Then
                                        ArrFieldValues(ArrIndex) = ""
                                        ArrIndex = ArrIndex + 1
                                        ArrFieldValues(ArrIndex) = ""
                                        ArrIndex = ArrIndex + 1
                                    End If

                                    MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                                    MastList_Item.ForeColor = System.Drawing.Color.Chocolate
                                    MastList.Items.Add(MastList_Item)



                                    ' rs8 advances within one config row's details, and rs6 moves
                                    ' on only after all of them are listed, so blocks appear in
                                    ' config-row order.
                                    rs8.MoveNext()


                                End While
                            End If
                            rs6.MoveNext()
                        End While
                    End If
                    ' MRP details mirror the serial block, reading itemmrpwisedetails under a "MRP
                    ' wise" heading. Each row's text starts with "MRP:" and the mrp value, for
                    ' example "MRP:120", followed by the quantity and, with prices on, v3.
                    If (ReportFilters.Item(11) = "Y") Then
                        Dim t7 As String
                        t7 = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rs.Fields("mastercode1").Value & " and vchtype=" & 9 & " and vchcode=" & rs.Fields("vchcode").Value & " "
                        t7 = t7 & " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "

                        Dim rs7 As ADODB.Recordset
                        rs7 = New ADODB.Recordset

                        rs7 = QueryExecutor.RunSqlQueryReturn(t7, 1)
                        If rs7.RecordCount > 0 Then
                            ArrFieldValues(0) = ""
                            ArrFieldValues(1) = ""
                            ArrFieldValues(2) = ""

                            ArrIndex = 3
                            If (ReportFilters.Item(7) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "

                                ArrIndex = ArrIndex + 1
                            End If
                            If (ReportFilters.Item(5) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "
                                ArrIndex = ArrIndex + 1
                            End If
                            ArrFieldValues(ArrIndex) = "***** MRP wise details *****"
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            If (ReportFilters.Item(6) = "Y") Then
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                            End If

                            MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                            MastList_Item.ForeColor = System.Drawing.Color.Green
                            MastList.Items.Add(MastList_Item)
                        End If
                        While (rs7.EOF = False)
                            If rs7.Fields("vchtype").Value <> 0 Then
                                ArrFieldValues(0) = ""
                                ArrFieldValues(1) = ""
                                ArrFieldValues(2) = ""
                                ArrIndex = 3
                                If (ReportFilters.Item(7) = "Y") Then
                                    ArrFieldValues(ArrIndex) = " "
                                    ArrIndex = ArrIndex + 1
                                End If
                                If (ReportFilters.Item(5) = "Y") Then
                                    ArrFieldValues(ArrIndex) = " "
                                    ArrIndex = ArrIndex + 1
                                End If
                                If rs7.Fields("mainqty").Value >= 0 Then
                                    If (ReportFilters.Item(6) = "Y") Then
                                        ArrFieldValues(ArrIndex) = "" & "MRP:" & rs7.Fields("mrp").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value), 2) & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("v3").Value), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    Else

                                        ArrFieldValues(ArrIndex) = "" & "MRP:" & rs7.Fields("mrp").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    End If
                                Else
                                    If (ReportFilters.Item(6) = "Y") Then
                                        ArrFieldValues(ArrIndex) = "" & "MRP:" & rs7.Fields("mrp").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("v3").Value * -1), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    Else

                                        ArrFieldValues(ArrIndex) = "" & "MRP:" & rs7.Fields("mrp").Value & " " & Space(5) & " " & FormatDecimal(CDbl(rs7.Fields("mainqty").Value * -1), 2) & ""
                                        ArrIndex = ArrIndex + 1
                                    End If
                                End If
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1

                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                If (ReportFilters.Item(6) = "Y") Then
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                    ArrFieldValues(ArrIndex) = ""
                                    ArrIndex = ArrIndex + 1
                                End If

                                MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                                MastList_Item.ForeColor = System.Drawing.Color.Chocolate
                                MastList.Items.Add(MastList_Item)
                            End If

                            rs7.MoveNext()
                        End While


                    End If

                Else
                    ' The cancelled branch adds a row only when switch 12 is on. The row has date
                    ' and number as for a normal voucher and "Cancelled" in the party cell. It
                    ' leaves five blank slots from 3, plus two more when prices are shown, and
                    ' gets chocolate colour and no Tag. VchColl and VchArrCount are not changed.
                    If (ReportFilters.Item(12) = "Y") Then
                        If CompanyInfo.Comp_CompanyDateType = CustomDateType Then
                            ArrFieldValues(0) = FormatCompanyDate(CDate(rs.Fields("dated").Value))
                        Else
                            ArrFieldValues(0) = VB.Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ArrFieldValues(1) = Trim(CStr(rs.Fields("vchno").Value))
                        ArrFieldValues(2) = "Cancelled"
                        ArrIndex = 3

                        ArrFieldValues(ArrIndex) = ""
                        ArrIndex = ArrIndex + 1
                        ArrFieldValues(ArrIndex) = ""
                        ArrIndex = ArrIndex + 1
                        ArrFieldValues(ArrIndex) = ""
                        ArrIndex = ArrIndex + 1
                        ArrFieldValues(ArrIndex) = ""
                        ArrIndex = ArrIndex + 1
                        ArrFieldValues(ArrIndex) = ""
                        ArrIndex = ArrIndex + 1
                        If (ReportFilters.Item(6) = "Y") Then
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                        End If
                        MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                        MastList_Item.ForeColor = System.Drawing.Color.Chocolate
                        MastList.Items.Add(MastList_Item)
                    End If
                End If
                ' Narration rows follow a voucher's first result row, an item line or a cancelled
                ' row, once per voucher.
                If (ReportFilters.Item(14) = "Y") And NarrVch <> rs.Fields("vchcode").Value Then
                    ' NarrVch is updated before the query, so a voucher's narration is handled
                    ' once even when it has many lines. This block runs after the voucher's first
                    ' row and that row's detail rows, so for a multi-line voucher the narration
                    ' sits between its first and second lines.
                    NarrVch = rs.Fields("vchcode").Value
                    Dim t7 As String
                    ' The narration is read straight from tran1 by vchcode and type 9, so
                    ' cancelled vouchers get it too, even though their union row carries blank
                    ' narration columns.
                    t7 = " " & " select narration1,narration2 from tran1 where vchcode=" & rs.Fields("vchcode").Value & " and vchtype=" & 9 & " "
                    Dim rs7 As ADODB.Recordset
                    rs7 = New ADODB.Recordset

                    rs7 = QueryExecutor.RunSqlQueryReturn(t7, 1)
                    While (rs7.EOF = False)
                        ArrFieldValues(0) = ""
                        ArrFieldValues(1) = ""
                        ArrFieldValues(2) = ""
                        ArrFieldValues(3) = ""
                        ArrFieldValues(4) = ""
                        ArrFieldValues(5) = ""
                        ArrFieldValues(6) = ""
                        ArrFieldValues(7) = ""
                        ArrFieldValues(8) = ""
                        ArrFieldValues(9) = ""
                        ' Narration rows are added only when narration1 is non-empty. In that case
                        ' a narration2 row follows even if narration2 is empty, so narration2
                        ' never appears on its own. Both texts go in the Item Name slot.
                        If rs7.Fields("narration1").Value <> "" Then
                            ArrFieldValues(0) = ""
                            ArrFieldValues(1) = ""
                            ArrFieldValues(2) = ""
                            ArrIndex = 3
                            If (ReportFilters.Item(7) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "

                                ArrIndex = ArrIndex + 1
                            End If
                            If (ReportFilters.Item(5) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "
                                ArrIndex = ArrIndex + 1
                            End If
                            ArrFieldValues(ArrIndex) = rs7.Fields("narration1").Value
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            If (ReportFilters.Item(6) = "Y") Then
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                            End If

                            MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                            MastList_Item.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(MastList_Item)

                            ' Slots 0 to 9 are cleared again before the narration2 row, so nothing
                            ' from the narration1 row carries over.
                            ArrFieldValues(0) = ""
                            ArrFieldValues(1) = ""
                            ArrFieldValues(2) = ""
                            ArrFieldValues(3) = ""
                            ArrFieldValues(4) = ""
                            ArrFieldValues(5) = ""
                            ArrFieldValues(6) = ""
                            ArrFieldValues(7) = ""
                            ArrFieldValues(8) = ""
                            ArrFieldValues(9) = ""
                            ArrFieldValues(0) = ""
                            ArrFieldValues(1) = ""
                            ArrFieldValues(2) = ""

                            ArrIndex = 3
                            If (ReportFilters.Item(7) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "

                                ArrIndex = ArrIndex + 1
                            End If
                            If (ReportFilters.Item(5) = "Y") Then
                                ArrFieldValues(ArrIndex) = " "
                                ArrIndex = ArrIndex + 1
                            End If
                            ArrFieldValues(ArrIndex) = rs7.Fields("narration2").Value
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            ArrFieldValues(ArrIndex) = ""
                            ArrIndex = ArrIndex + 1
                            If (ReportFilters.Item(6) = "Y") Then
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                                ArrFieldValues(ArrIndex) = ""
                                ArrIndex = ArrIndex + 1
                            End If

                            MastList_Item = New System.Windows.Forms.ListViewItem(ArrFieldValues)
                            MastList_Item.ForeColor = System.Drawing.Color.Chocolate
                            MastList.Items.Add(MastList_Item)
                        End If

                        rs7.MoveNext()
                    End While
                End If

                ' Advances only after the current result row, its detail rows and any narration
                ' rows have all been added.
                rs.MoveNext()
            End While
            ' These are the same end-of-load steps as the refresh branch at the top. reportAbort
            ' is left True here.
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

        End If


    End Sub
End Class
