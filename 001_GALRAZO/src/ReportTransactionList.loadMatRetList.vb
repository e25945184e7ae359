' Builds a list of material receipt vouchers (voucher type 4) for one series or for all series
' over a date range, and fills a ListView with the results. The single method first lays out the
' columns according to the report filter flags. It then runs one count query and one line query
' through QueryExecutor and walks the line rows, writing one main row per voucher line. Under each
' main row it can add coloured serial, batch, parameter or MRP detail rows. A fixed slot array is
' filled in the same order the columns were added, and quantity and amount totals go into the
' caller's footer array at the matching column index. The AppGlobals abort flag is checked for
' each row, and the same flags are set again when the list is complete.
Imports ADODB

Partial Public Class ReportTransactionList
    ''' <summary>
    ''' Reads the report settings from ReportFilters by position. Item 0 is the series name or
    ''' "--All Series--", items 1 and 2 are the from and to dates, and items 3 and 4 are master1
    ''' column names used for the party and item names. Items 5 to 15 are "Y"/"N" switches: material
    ''' centre, price/amount, tax number, serial, batch, parameter, MRP, W.O./process group,
    ''' cancelled vouchers, party order and optional fields. The labels, progress bar and footer
    ''' array are written in place for the caller.
    ''' </summary>
    Public Sub loadMatRetList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, _
                                                                     ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                                                     ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                                                                     ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim objothers As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim objgeneral As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim objcurrencyconfig As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between UserDateFromSqlDate_New
        ' and a plain dd-MM-yyyy format, both for the header range and for each voucher date.
        Const UserDateType As String = CompanyDateTypeAD
        Dim tmpvoucherseriesconfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim vchlastentryno As Long

        ' When the refresh box is checked and an earlier call has already set ReportReload, the
        ' list is left as it is. The method only sets the same end-of-run flags and hides the
        ' progress bar.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Holds the vchcode of the previous row, so a change marks the first line of a new
        ' voucher. A voucher's heading columns are written only on that first line.
        Dim lastvchcode As Double
        Dim li As ListViewItem
        Dim lmode As Integer

        Dim strSelecTagedSeries As String
        ' VB converts the integer to the string "-1". If tag grouping is on but no group row is
        ' found, the series filter therefore becomes "seriescode in (-1)".
        strSelecTagedSeries = -1

        ' With tag-series grouping enabled, the p1 value of the configured group row is read once
        ' and spliced unchanged into every "seriescode in (...)" clause below. It must already be
        ' a comma-separated list of codes that is valid inside IN.
        If objgeneral.GeneralDetails.EnableTagSeriesGroup Then
            Dim rsGrpSeries As New Recordset
            Dim strGrpSql As String

            rsGrpSeries.CursorLocation = CursorLocationEnum.adUseClient
            strGrpSql = "select top 1 p1 from master1 " & _
                   " where mastertype=51" & _
                   " and code =" & objgeneral.GeneralDetails.TagSeriesGroup & " "

            lmode = 1
            rsGrpSeries = QueryExecutor.RunSqlQueryReturn(strGrpSql, lmode)

            If rsGrpSeries.RecordCount > 0 Then

                strSelecTagedSeries = rsGrpSeries("p1").Value

            End If
        End If

        ' Op1..OpN mark how many optional-field captions from the series configuration become
        ' columns. They stay False when all series are listed.
        Dim Op1 As Boolean = False
        Dim Op2 As Boolean = False
        Dim Op3 As Boolean = False
        Dim Op4 As Boolean = False
        Dim Op5 As Boolean = False
        Dim Op6 As Boolean = False
        Dim Op7 As Boolean = False
        Dim Op8 As Boolean = False
        Dim Op9 As Boolean = False
        Dim Op10 As Boolean = False
        Dim Op11 As Boolean = False
        Dim Op12 As Boolean = False
        Dim Op13 As Boolean = False
        Dim Op14 As Boolean = False
        Dim Op15 As Boolean = False
        Dim Op16 As Boolean = False
        Dim Op17 As Boolean = False
        Dim Op18 As Boolean = False
        Dim Op19 As Boolean = False
        Dim Op20 As Boolean = False

        ' Only a single named series has an optional-field configuration. Its code comes from
        ' MasterSeriesName2Code with type 4, the same lookup the series filters below use.
        If ReportFilters.Item(0) <> "--All Series--" Then
            tmpvoucherseriesconfig = objothers.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 4), "OptionalWindow", 0)

            ' OptFld acts as a count: a value of N turns on Op1 through OpN. For example, OptFld =
            ' 3 sets Op1, Op2 and Op3, giving three caption columns later. A value outside 1 to 20
            ' leaves every flag False.
            If tmpvoucherseriesconfig.OptFld = 1 Then
                Op1 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 2 Then
                Op1 = True
                Op2 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 3 Then
                Op1 = True
                Op2 = True
                Op3 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 4 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 5 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 6 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 7 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True

            ElseIf tmpvoucherseriesconfig.OptFld = 8 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True

            ElseIf tmpvoucherseriesconfig.OptFld = 9 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 10 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True

            ElseIf tmpvoucherseriesconfig.OptFld = 11 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True

            ElseIf tmpvoucherseriesconfig.OptFld = 12 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True

            ElseIf tmpvoucherseriesconfig.OptFld = 13 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True

            ElseIf tmpvoucherseriesconfig.OptFld = 14 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 15 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True

            ElseIf tmpvoucherseriesconfig.OptFld = 16 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 17 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
                Op17 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 18 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
                Op17 = True
                Op18 = True
            ElseIf tmpvoucherseriesconfig.OptFld = 19 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
                Op17 = True
                Op18 = True
                Op19 = True

            ElseIf tmpvoucherseriesconfig.OptFld = 20 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
                Op17 = True
                Op18 = True
                Op19 = True
                Op20 = True
            End If
        End If

        ' Marks that a load has started. A later call made with the refresh box checked then takes
        ' the early exit at the top.
        ReportReload = True

        LableHading.Text = "List of Material Receipt Vouchers"
        ' Columns and items are both cleared, because the column set depends on the current filter
        ' switches and must be rebuilt from nothing each time.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()

        ' The starting comparison value for vchcode, so the first row is treated as a new voucher
        ' unless a vchcode happens to equal it.
        lastvchcode = CDbl("99999999999.99")

        Dim newColumn As ColumnHeader
        ' The order of these Columns.Add calls is the layout contract. Every ThrowFieldsValue slot
        ' written in the row loop must follow the same order and the same conditions, or values
        ' land under the wrong heading.
        newColumn = MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        newColumn = MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)

        ' W.O. No and Process Group take slots 2 and 3 and push Party Name to slot 4. That is why
        ' detail rows later start at slot 5 instead of 3.
        If ReportFilters.Item(12) = "Y" Then
            newColumn = MastList.Columns.Add("W.O. No", 100, HorizontalAlignment.Left)
            newColumn = MastList.Columns.Add("Process Group", 100, HorizontalAlignment.Left)
        End If

        newColumn = MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

        ' Only the caption depends on the company country. Both captions show the same party field
        ' (master1.t10, read as gstno).
        If ReportFilters.Item(7) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                newColumn = MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                newColumn = MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If

        If ReportFilters.Item(5) = "Y" Then
            newColumn = MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If


        If ReportFilters.Item(8) = "N" And ReportFilters.Item(9) = "N" And ReportFilters.Item(10) = "N" And ReportFilters.Item(11) = "N" Then
            newColumn = MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            newColumn = MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If

        newColumn = MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        newColumn = MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

        ' Price and Amount are added as a pair, so the row loop always writes two slots for them
        ' when switch 6 is on.
        If ReportFilters.Item(6) = "Y" Then
            newColumn = MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            newColumn = MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        If ReportFilters.Item(14) = "Y" Then
            newColumn = MastList.Columns.Add("Party Order No.", 100, HorizontalAlignment.Right)
            newColumn = MastList.Columns.Add("Party Order Date", 100, HorizontalAlignment.Right)
            newColumn = MastList.Columns.Add("Desc. Of Goods", 100, HorizontalAlignment.Right)
        End If

        ' For a named series, each enabled flag adds the caption of the optional field at index
        ' k-1. For example, Op3 uses udtMasterOptionalFld(2). For all series there is no single
        ' configuration, so twenty generic captions Op1 to Op20 are used.
        If ReportFilters.Item(15) = "Y" Then
            If ReportFilters.Item(0) <> "--All Series--" Then
                If Op1 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op2 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op3 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op4 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op5 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op6 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op7 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op8 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op9 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op10 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op11 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op12 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op13 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op14 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op15 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op16 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op17 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op18 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op19 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op20 = True Then
                    newColumn = MastList.Columns.Add(tmpvoucherseriesconfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                'added on 18/08/2010---------------start

                newColumn = MastList.Columns.Add("Op" & 1, 100, HorizontalAlignment.Right)
                ' These generic headings continue the Op1 column added just above, giving twenty
                ' columns in all for the twenty op values read per row.
                newColumn = MastList.Columns.Add("Op" & 2, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 3, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 4, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 5, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 6, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 7, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 8, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 9, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 10, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 11, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 12, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 13, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 14, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 15, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 16, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 17, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 18, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 19, 100, HorizontalAlignment.Right)
                newColumn = MastList.Columns.Add("Op" & 20, 100, HorizontalAlignment.Right)


                'added on 18/08/2010---------------end

            End If
        End If
        ' Details view is needed for the column headers and subitems to show, and FullRowSelect
        ' and MultiSelect let whole rows be picked.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        ' Called once the columns and view mode are final, with the report key "MatRetList" and
        ' the list.
        Call MastList_Header_Footer("MatRetList", MastList)

        Dim ThrowFields As Double

        ' Bounds 0 to 200 give 201 slots. The whole array is passed to each new ListViewItem, so
        ' slots past the last column are empty strings rather than leftovers.
        Dim ThrowFieldsValue(200) As String
        ' The total voucher count from the count query, and a running ordinal of vouchers met so
        ' far. Both are written into each row's Tag.
        Dim lvwlastentryno As Long = 0
        Dim lvwvchcount As Long = 0
        Dim rsentry As Recordset

        Dim strQuery As String
        Dim mastername1, mastername2 As String
        Dim ssql As String

        Dim rstmpreceipt As Recordset
        Dim tmpbilldate As String

        ' Counts vouchers, not lines. The first branch yields one row per vchcode with type-1
        ' lines. The second yields one row per cancelled voucher header. The outer count adds the
        ' two groups together.
        ssql = " select count(vchcode) as entryno from("
        ssql = ssql & "select vchcode from tran2 where trantype=1 " & _
               " and vchtype=" & 4 & " "

        ' The series rule is repeated in each query so all of them cover the same vouchers. All
        ' series uses the tag list when grouping is on, or excludes series code 1374 when it is
        ' off. A named series matches its single code.
        If ReportFilters.Item(0) = "--All Series--" Then
            If objgeneral.GeneralDetails.EnableTagSeriesGroup Then
                ssql = ssql & " and seriescode in (" & strSelecTagedSeries & ") "
            Else
                ssql = ssql & " and seriescode <> 1374 "
            End If
        Else
            ssql = ssql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 4) & "  "
        End If
        ' Both ends of the range are inclusive. The dates from filters 1 and 2 are formatted by
        ' FinDateFmt before being concatenated into the SQL.
        ssql = ssql & " and dated >= " & FinDateFmt(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FinDateFmt(CDate(ReportFilters.Item(2)), 0, False) & " "
        ssql = ssql & "  group by vchcode "

        ssql = ssql & " union all "

        ' Cancelled vouchers are counted from the tran1 headers (cancelled <> 0) under the same
        ' series and date rules.
        ssql = ssql & " select vchcode from tran1 where vchtype=" & 4 & " and cancelled<>0"
        If ReportFilters.Item(0) = "--All Series--" Then
            If objgeneral.GeneralDetails.EnableTagSeriesGroup Then
                ssql = ssql & " and seriescode in (" & strSelecTagedSeries & ") "
            Else
                ssql = ssql & " and seriescode <> 1374 "
            End If
        Else
            ssql = ssql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 4) & "  "
        End If
        ssql = ssql & " and dated >= " & FinDateFmt(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FinDateFmt(CDate(ReportFilters.Item(2)), 0, False) & " "
        ssql = ssql & "  group by vchcode) as v  "

        rsentry = New Recordset

        lmode = 1
        rsentry = QueryExecutor.RunSqlQueryReturn(ssql, lmode)

        ' When the count query returns no row, the total stays 0.
        If rsentry.RecordCount > 0 Then
            lvwlastentryno = rsentry("entryno").Value
        End If


        ' Each tran2 line is one row: the cancelled flag, names, unit, material centre and tax
        ' number come from correlated subqueries on the voucher header and master1. The result is
        ' wrapped as derived table v so the optional union can be sorted as a whole.
        strQuery = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        ' Filter items 3 and 4 are inserted as column names. They choose which master1 column is
        ' shown as the party name (looked up through tran2.v80) and the item name (through
        ' mastercode1).
        strQuery = strQuery & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.v80)) as partyName,"
        strQuery = strQuery & " (select " & ReportFilters.Item(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        strQuery = strQuery & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        strQuery = strQuery & "   (select t10 from master1 where code = tran2.v80) as gstno,"
        ' Quantity, price and amount come straight from tran2 fields v1, v43 and v151. The row
        ' loop uses qty and amount and works the displayed price out again as amount divided by
        ' qty.
        strQuery = strQuery & " v1  as qty , v43 as price,v151  as amount,"
        ' Party order number, date and description come from the voucher header (tran1) for every
        ' line of that voucher.
        strQuery = strQuery & "   (select purcbillno from tran1 as t where t.vchcode=tran2.vchcode) as ordernumber,"
        strQuery = strQuery & " (select purcbilldate from tran1 as t where t.vchcode=tran2.vchcode) as orderdate,"
        strQuery = strQuery & " (select PurcDesofGoods from tran1 as t where t.vchcode=tran2.vchcode) as desgoods"

        strQuery = strQuery & " from tran2 "
        strQuery = strQuery & " where trantype=1  and vchtype=4"

        If ReportFilters.Item(0) = "--All Series--" Then
            If objgeneral.GeneralDetails.EnableTagSeriesGroup Then
                strQuery = strQuery & " and seriescode in (" & strSelecTagedSeries & ") "
            Else
                strQuery = strQuery & " and seriescode <> 1374 "
            End If
        Else
            strQuery = strQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 4) & "  "
        End If
        strQuery = strQuery & " and dated >= " & FinDateFmt(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FinDateFmt(CDate(ReportFilters.Item(2)), 0, False) & " "

        'For Cancelled Voucher ---- START

        If ReportFilters.Item(13) = "Y" Then
            ' With switch 13 on, each cancelled voucher adds one placeholder row. The shape and
            ' column order match the line query, which UNION ALL needs.
            strQuery = strQuery & " union all "
            ' The placeholder uses srno 0, mastercode1 0, item name '0' and zero quantity, price
            ' and amount. Party and material centre are read from tran1.v1 and v2 instead of the
            ' line fields.
            strQuery = strQuery & " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,cancelled as cancel,   "
            strQuery = strQuery & " (select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as partyName,"
            strQuery = strQuery & " '0' as itemName ,0 as unit,"
            strQuery = strQuery & " (select name from master1 where code=tran1.v2) as MC,"
            strQuery = strQuery & "   (select t10 from master1 where code = tran1.v1) as gstno,"
            strQuery = strQuery & " 0 as qty , 0 as price,0  as amount,purcbillno,purcbilldate,PurcDesofGoods"
            strQuery = strQuery & " from tran1 "
            strQuery = strQuery & " where vchtype=" & 4 & " and cancelled<>0 "
            If ReportFilters.Item(0) = "--All Series--" Then
                If objgeneral.GeneralDetails.EnableTagSeriesGroup Then
                    strQuery = strQuery & " and seriescode in (" & strSelecTagedSeries & ") "
                Else
                    strQuery = strQuery & " and seriescode <> 1374 "
                End If
            Else
                strQuery = strQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 4) & "  "
            End If
            strQuery = strQuery & " and dated >= " & FinDateFmt(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FinDateFmt(CDate(ReportFilters.Item(2)), 0, False) & " "

        End If
        'For Cancelled Voucher ---- END
        strQuery = strQuery & "  ) as v order by dated,vchno,vchcode,srno "

        ' The main query sorts by dated, vchno, vchcode and srno. Lines of one voucher are
        ' therefore adjacent, which the first-line test in the loop depends on, and a placeholder
        ' with srno 0 sorts ahead of any lines of its voucher.
        rstmpreceipt = New Recordset
        lmode = 1
        rstmpreceipt = QueryExecutor.RunSqlQueryReturn(strQuery, lmode)

        tmpbilldate = ""

        ' Lbl_Values receives the header and footer labels and the footer totals array before any
        ' rows are added. The series and date-range headers are then set here.
        Call Lbl_Values(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        ' The from and to dates use the same formatter choice as the voucher dates in the rows.
        If AppGlobals.Comp_CompanyDateType = UserDateType Then
            Lbl_Header5.Text = "From : " & UserDateFromSqlDate_New(CDate(ReportFilters.Item(1))) & " To : " & UserDateFromSqlDate_New(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        ' A 1-based counter of processed line rows, used only for the progress bar.
        vchlastentryno = 1
        Dim rsprocessgrp As Recordset
        rsprocessgrp = New Recordset

        ' One pass per line row from the main query. Detail rows for that line are added straight
        ' after its main row, so they sit directly under it in the list.
        While rstmpreceipt.EOF = False
            ' An abort exits at once, leaving the list partly filled and skipping the end-of-run
            ' steps below.
            If AppGlobals.reportAbort = True Then Exit Sub

            ' Progress is based on line rows, not vouchers. With 4 rows the bar reads 25, 50, 75
            ' and then 100.
            PrgressBar.Value = (CInt(vchlastentryno) / CInt(rstmpreceipt.RecordCount)) * 100
            vchlastentryno = vchlastentryno + 1


            ' Reset for every row, so W.O. and process group text never carries over from the
            ' previous voucher.
            mastername1 = ""
            mastername2 = ""
            If ReportFilters.Item(12) = "Y" Then

                lmode = 1
                ' Takes the refcodes this voucher uses in vchitemref with method 2, then lists the
                ' method-1 rows that share those refcodes. Each gives its vchno and the parent
                ' group of master v4 (type 206) as the process group.
                rsprocessgrp = QueryExecutor.RunSqlQueryReturn("select distinct vchno,(select parentgrp from master1 as m where m.mastertype=206 and m.code= v.v4) as processgrp from vchitemref as v where v.method=1 and v.refcode in(Select refcode from vchitemref where method=2 and vchtype=" & 4 & " and vchcode=" & rstmpreceipt("vchcode").Value & ")", lmode)

                If rsprocessgrp.RecordCount > 0 Then
                    Do While rsprocessgrp.EOF = False

                        ' Entries are joined with " ; ". Two refs W1 and W2 give " W1 ;  W2 ; ".
                        mastername1 = mastername1 & " " & Trim(rsprocessgrp("vchno").Value) & " ; "

                        ' A null process group adds no name, so mastername2 can hold fewer entries
                        ' than mastername1.
                        If IsDBNull(rsprocessgrp("processgrp").Value) <> True Then
                            mastername2 = mastername2 & " " & MasterData.MasterCode2Name(rsprocessgrp("processgrp").Value) & " ; "

                        End If
                        rsprocessgrp.MoveNext()
                    Loop
                End If

            End If


            ' Slots 0 to 19 are blanked here for each row. Every slot is also cleared after each
            ' main row is added.
            ThrowFieldsValue(0) = ""
            ThrowFieldsValue(1) = ""
            ThrowFieldsValue(2) = ""
            ThrowFieldsValue(3) = ""
            ThrowFieldsValue(4) = ""
            ThrowFieldsValue(5) = ""
            ThrowFieldsValue(6) = ""
            ThrowFieldsValue(7) = ""
            ThrowFieldsValue(8) = ""
            ThrowFieldsValue(9) = ""
            ThrowFieldsValue(10) = ""
            ThrowFieldsValue(11) = ""
            ThrowFieldsValue(12) = ""
            ThrowFieldsValue(13) = ""
            ThrowFieldsValue(14) = ""
            ThrowFieldsValue(15) = ""
            ThrowFieldsValue(16) = ""
            ThrowFieldsValue(17) = ""
            ThrowFieldsValue(18) = ""
            ThrowFieldsValue(19) = ""


            ' ThrowFields is the write cursor. Each value written moves it one slot forward,
            ' keeping it in step with the column order.
            ThrowFields = 0
            ' On a voucher's first line, the date, number, W.O./process group, party, tax number
            ' and material centre are filled. Later lines of the same voucher write blanks into
            ' the same slots, so the item columns stay aligned.
            If lastvchcode <> rstmpreceipt.Fields("vchcode").Value Then
                lvwvchcount = lvwvchcount + 1
                If AppGlobals.Comp_CompanyDateType = UserDateType Then
                    ' The date comes from the dated field and is shown in the company's chosen
                    ' date style.
                    ThrowFieldsValue(ThrowFields) = UserDateFromSqlDate_New((rstmpreceipt.Fields("dated").Value))
                Else
                    ThrowFieldsValue(ThrowFields) = Format(rstmpreceipt.Fields("dated").Value, "dd-MM-yyyy")
                End If

                ThrowFields = ThrowFields + 1
                'Vch No
                ThrowFieldsValue(ThrowFields) = Trim(rstmpreceipt.Fields("vchno").Value)
                ThrowFields = ThrowFields + 1

                If ReportFilters.Item(12) = "Y" Then
                    ThrowFieldsValue(ThrowFields) = mastername1
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = mastername2
                    ThrowFields = ThrowFields + 1
                End If
                'Party Name
                If IsDBNull(rstmpreceipt.Fields("partyName").Value) <> True Then
                    ' A null party name becomes an empty string, but the slot is used either way
                    ' so later columns keep their positions.
                    ThrowFieldsValue(ThrowFields) = rstmpreceipt("partyName").Value
                    ThrowFields = ThrowFields + 1
                Else
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                End If

                If ReportFilters.Item(7) = "Y" Then
                    'Gl Number
                    If IsDBNull(rstmpreceipt.Fields("gstno").Value) Then
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                    Else
                        ThrowFieldsValue(ThrowFields) = rstmpreceipt("gstno").Value

                        ThrowFields = ThrowFields + 1
                    End If
                End If

                If ReportFilters.Item(5) = "Y" Then
                    ' Appending "" turns a null material centre into an empty string.
                    ThrowFieldsValue(ThrowFields) = rstmpreceipt.Fields("MC").Value & ""

                    ThrowFields = ThrowFields + 1
                End If

            Else
                ' The blanks here mirror the first-line branch exactly: two for date and number,
                ' two more with switch 12, one for party, then tax number and material centre when
                ' enabled.
                ThrowFieldsValue(ThrowFields) = ""
                ThrowFields = ThrowFields + 1
                ThrowFieldsValue(ThrowFields) = ""
                ThrowFields = ThrowFields + 1

                If ReportFilters.Item(12) = "Y" Then
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                End If

                ThrowFieldsValue(ThrowFields) = ""
                ThrowFields = ThrowFields + 1

                If ReportFilters.Item(7) = "Y" Then

                    'Gl Number

                    ThrowFieldsValue(ThrowFields) = " "
                    ThrowFields = ThrowFields + 1

                End If
                If ReportFilters.Item(5) = "Y" Then
                    ThrowFieldsValue(ThrowFields) = " "
                    ThrowFields = ThrowFields + 1

                End If

            End If

            ' Updated after both branches, so the next row compares against this row's voucher.
            lastvchcode = rstmpreceipt.Fields("vchcode").Value

            ' The item name slot directly follows whichever heading columns were enabled.
            ThrowFieldsValue(ThrowFields) = rstmpreceipt.Fields("itemName").Value
            ThrowFields = ThrowFields + 1

            'Qty
            If rstmpreceipt.Fields("qty").Value > 0 Then
                ' Quantities are shown and totalled as absolute values. A qty of -5 shows as 5 in
                ' QtyDecimal places and adds 5 to the footer.
                ThrowFieldsValue(ThrowFields) = FormatDecimalValue(CStr(rstmpreceipt.Fields("qty").Value), InventorySettings.QtyDecimal)
                ' Footer totals are kept as strings at the same index as the column. A blank entry
                ' starts at "0", and each running total is rounded to 2 places.
                If Len(Trim(Throw_Total_Footer(ThrowFields))) = 0 Then Throw_Total_Footer(ThrowFields) = CStr(0)
                Throw_Total_Footer(ThrowFields) = General_Round_New(CDbl(Throw_Total_Footer(ThrowFields)) + CDbl(rstmpreceipt.Fields("qty").Value), 2)
                ThrowFields = ThrowFields + 1
            Else
                ThrowFieldsValue(ThrowFields) = FormatDecimalValue(CStr(rstmpreceipt.Fields("qty").Value * -1), InventorySettings.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(ThrowFields))) = 0 Then Throw_Total_Footer(ThrowFields) = CStr(0)
                Throw_Total_Footer(ThrowFields) = General_Round_New(CDbl(Throw_Total_Footer(ThrowFields)) + CDbl(rstmpreceipt.Fields("qty").Value * -1), 2)
                ThrowFields = ThrowFields + 1
            End If


            ' The unit field holds a master code, so MasterCode2Name turns it into the unit name.
            ThrowFieldsValue(ThrowFields) = MasterData.MasterCode2Name(rstmpreceipt.Fields("unit").Value)
            ThrowFields = ThrowFields + 1

            If ReportFilters.Item(6) = "Y" Then

                ' Price is worked out again as amount divided by qty and rounded to
                ' ItemPriceDecimal. For example, amount 250 and qty 10 give 25.
                ThrowFieldsValue(ThrowFields) = General_Round_New(CDbl(rstmpreceipt.Fields("amount").Value / rstmpreceipt.Fields("qty").Value), InventorySettings.ItemPriceDecimal)
                ThrowFields = ThrowFields + 1

                ' Amount is shown in the currency decimal places, and its footer total is still
                ' rounded to 2.
                ThrowFieldsValue(ThrowFields) = General_Round_New(CDbl(rstmpreceipt.Fields("amount").Value), objcurrencyconfig.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ThrowFields))) = 0 Then Throw_Total_Footer(ThrowFields) = CStr(0)
                Throw_Total_Footer(ThrowFields) = General_Round_New(CDbl(Throw_Total_Footer(ThrowFields)) + CDbl(rstmpreceipt.Fields("amount").Value), 2)
                ThrowFields = ThrowFields + 1
            End If
            If ReportFilters.Item(14) = "Y" Then
                ' Appending "" turns null order fields into empty strings before CStr.
                ThrowFieldsValue(ThrowFields) = CStr(rstmpreceipt.Fields("ordernumber").Value & "")
                ThrowFields = ThrowFields + 1
                ThrowFieldsValue(ThrowFields) = CStr(rstmpreceipt.Fields("orderdate").Value & "")
                ThrowFields = ThrowFields + 1
                ThrowFieldsValue(ThrowFields) = CStr(rstmpreceipt.Fields("desgoods").Value & "")
                ThrowFields = ThrowFields + 1
            End If

            If ReportFilters.Item(15) = "Y" Then

                Dim Sstr1 As String
                Dim opfldrs1 As Recordset

                ' The optional-field values are read per line from vchotherinfo by the voucher
                ' code, so every line of a voucher shows the same values.
                Sstr1 = "select * from vchotherinfo where vchcode=" & rstmpreceipt.Fields("vchcode").Value & ""
                opfldrs1 = New Recordset
                lmode = 1
                opfldrs1 = QueryExecutor.RunSqlQueryReturn(Sstr1, lmode)

                If opfldrs1.RecordCount > 0 Then
                    ' All twenty op values are written in order from the current cursor, whatever
                    ' number of optional columns was added. If no vchotherinfo row is found, these
                    ' slots stay blank.
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op1").Value)

                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op2").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op3").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op4").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op5").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op6").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op7").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op8").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op9").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op10").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op11").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op12").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op13").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op14").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op15").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op16").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op17").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op18").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op19").Value)
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = CStr(opfldrs1.Fields("op20").Value)
                    ThrowFields = ThrowFields + 1
                End If
            End If

            ' The ListViewItem(String()) constructor uses slot 0 as the item text and each further
            ' slot as a subitem.
            li = New ListViewItem(ThrowFieldsValue)
            ' Tag layout is "vchcode;seriescode;4;voucher ordinal;total vouchers;". For example,
            ' the third voucher out of 12 gets its own code, its series, 4, 3 and 12.
            li.Tag = rstmpreceipt.Fields("Vchcode").Value & ";" & rstmpreceipt.Fields("SeriesCode").Value & ";" & 4 & ";" & lvwvchcount & ";" & lvwlastentryno & ";"
            MastList.Items.Add(li)
            For clearIdx As Integer = 0 To ThrowFieldsValue.Length - 1
                ThrowFieldsValue(clearIdx) = ""
            Next

            ' Serial details are matched on item code, the line's srno (VchItemSN), voucher type 4
            ' and the voucher code, so each line shows only its own serial numbers.
            If ReportFilters.Item(8) = "Y" Then
                Dim strSql As String
                Dim rsbatchserial As Recordset

                strSql = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rstmpreceipt.Fields("mastercode1").Value & " " & _
                 " and VchItemSN=" & rstmpreceipt.Fields("srno").Value & " and vchtype=" & 4 & " and vchcode=" & rstmpreceipt.Fields("vchcode").Value & " "

                rsbatchserial = New Recordset
                lmode = 1
                rsbatchserial = QueryExecutor.RunSqlQueryReturn(strSql, lmode)

                ' A green caption row is added only when there is at least one serial row. The
                ' caption is placed in the slot after the optional tax and material-centre blanks.
                If rsbatchserial.RecordCount > 0 Then

                    ' Detail rows start at slot 3, or 5 with filter 12 on, and add one slot for
                    ' each of the tax and material-centre columns. With filter 12 off, the caption
                    ' lands under Item Name.
                    ThrowFieldsValue(0) = ""
                    ThrowFieldsValue(1) = ""
                    ThrowFieldsValue(2) = ""
                    ThrowFields = If(CStr(ReportFilters.Item(12)) = "Y", 5, 3)

                    If ReportFilters.Item(7) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = " "

                        ThrowFields = ThrowFields + 1
                    End If

                    If ReportFilters.Item(5) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = " "
                        ThrowFields = ThrowFields + 1
                    End If

                    ThrowFieldsValue(ThrowFields) = "***** serial no. wise details *****"
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                    If ReportFilters.Item(6) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                    End If
                    li = New ListViewItem(ThrowFieldsValue)
                    li.ForeColor = Color.Green

                    MastList.Items.Add(li)
                End If

                ' Each serial entry becomes its own chocolate-coloured row, built with the same
                ' slot offsets as the caption row.
                While rsbatchserial.EOF = False

                    ' Entries with vchtype 0 are skipped, so they count toward RecordCount for the
                    ' caption but add no row.
                    If rsbatchserial.Fields("vchtype").Value <> 0 Then
                        ThrowFieldsValue(0) = ""
                        ThrowFieldsValue(1) = ""
                        ThrowFieldsValue(2) = ""
                        ThrowFields = If(CStr(ReportFilters.Item(12)) = "Y", 5, 3)

                        If ReportFilters.Item(7) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = " "
                            ThrowFields = ThrowFields + 1
                        End If
                        If ReportFilters.Item(5) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = " "
                            ThrowFields = ThrowFields + 1
                        End If

                        ' Negative quantities and v3 values are flipped before display, matching
                        ' the absolute-value display of the main quantity.
                        If rsbatchserial.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(6) = "Y" Then
                                ' The serial number, quantity and (with switch 6) v3 are joined
                                ' into one cell with seven spaces between them. Serial A1 with
                                ' mainqty -3 and switch 6 off shows "A1" followed by seven spaces
                                ' and 3.
                                ThrowFieldsValue(ThrowFields) = CStr(CStr(rsbatchserial.Fields("serialno").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchserial.Fields("mainqty").Value), 2) & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchserial.Fields("v3").Value), 2)))
                                ThrowFields = ThrowFields + 1
                            Else
                                ThrowFieldsValue(ThrowFields) = CStr(CStr(rsbatchserial.Fields("serialno").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchserial.Fields("mainqty").Value), 2)))
                                ThrowFields = ThrowFields + 1
                            End If


                        Else
                            If ReportFilters.Item(6) = "Y" Then
                                ThrowFieldsValue(ThrowFields) = CStr(CStr(rsbatchserial.Fields("serialno").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchserial.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchserial.Fields("v3").Value * -1), 2)))
                                ThrowFields = ThrowFields + 1
                            Else
                                ThrowFieldsValue(ThrowFields) = CStr(CStr(rsbatchserial.Fields("serialno").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchserial.Fields("mainqty").Value * -1), 2)))
                                ThrowFields = ThrowFields + 1
                            End If

                        End If
                        ' Blank cells fill the slots after the detail text, two more when
                        ' price/amount is on. This clears whatever the previous row left in those
                        ' positions.
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1

                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                        If ReportFilters.Item(6) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1
                        End If
                        li = New ListViewItem(ThrowFieldsValue)
                        li.ForeColor = Color.Chocolate

                        MastList.Items.Add(li)
                    End If
                    rsbatchserial.MoveNext()
                End While

            End If

            ' Batch details are matched the same way as serials. Here the item code is compared
            ' against batchdetails.mastercode2 and the line number against itemsrno.
            If ReportFilters.Item(9) = "Y" Then
                Dim strSqlbatchno As String
                Dim rsbatchlno As Recordset

                strSqlbatchno = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rstmpreceipt.Fields("mastercode1").Value & " and itemsrno=" & rstmpreceipt.Fields("srno").Value & " and vchtype=" & 4 & " and vchcode=" & rstmpreceipt.Fields("vchcode").Value & " "

                rsbatchlno = New Recordset
                lmode = 1
                rsbatchlno = QueryExecutor.RunSqlQueryReturn(strSqlbatchno, lmode)

                ' A green caption row is added only when batch rows exist, using the same slot
                ' offsets as the serial caption.
                If rsbatchlno.RecordCount > 0 Then

                    ThrowFieldsValue(0) = ""
                    ThrowFieldsValue(1) = ""
                    ThrowFieldsValue(2) = ""
                    ThrowFields = If(CStr(ReportFilters.Item(12)) = "Y", 5, 3)

                    If ReportFilters.Item(7) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = " "

                        ThrowFields = ThrowFields + 1
                    End If

                    If ReportFilters.Item(5) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = " "
                        ThrowFields = ThrowFields + 1
                    End If

                    ThrowFieldsValue(ThrowFields) = "***** Batch no. wise details *****"
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                    If ReportFilters.Item(6) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                        ThrowFieldsValue(ThrowFields) = ""
                    End If
                    li = New ListViewItem(ThrowFieldsValue)
                    li.ForeColor = Color.Green

                    MastList.Items.Add(li)
                End If

                ' Each batch row with non-zero vchtype is shown in chocolate, with the batch
                ' number, absolute quantity and (with switch 6) v3 in a single cell.
                While rsbatchlno.EOF = False

                    If rsbatchlno.Fields("vchtype").Value <> 0 Then
                        ThrowFieldsValue(0) = ""
                        ThrowFieldsValue(1) = ""
                        ThrowFieldsValue(2) = ""
                        ThrowFields = If(CStr(ReportFilters.Item(12)) = "Y", 5, 3)

                        If ReportFilters.Item(7) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = " "
                            ThrowFields = ThrowFields + 1
                        End If
                        If ReportFilters.Item(5) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = " "
                            ThrowFields = ThrowFields + 1
                        End If

                        ' Sign handling matches the serial rows: a negative mainqty and v3 are
                        ' multiplied by -1 before rounding to 2 places.
                        If rsbatchlno.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(6) = "Y" Then
                                ThrowFieldsValue(ThrowFields) = CStr(CStr(rsbatchlno.Fields("batchno").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchlno.Fields("mainqty").Value), 2) & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchlno.Fields("v3").Value), 2)))
                                ThrowFields = ThrowFields + 1
                            Else
                                ThrowFieldsValue(ThrowFields) = CStr(CStr(rsbatchlno.Fields("batchno").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchlno.Fields("mainqty").Value), 2)))
                                ThrowFields = ThrowFields + 1
                            End If
                        Else
                            If ReportFilters.Item(6) = "Y" Then
                                ThrowFieldsValue(ThrowFields) = CStr(CStr(rsbatchlno.Fields("batchno").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchlno.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchlno.Fields("v3").Value * -1), 2)))
                                ThrowFields = ThrowFields + 1
                            Else
                                ThrowFieldsValue(ThrowFields) = CStr(CStr(rsbatchlno.Fields("batchno").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsbatchlno.Fields("mainqty").Value * -1), 2)))
                                ThrowFields = ThrowFields + 1
                            End If

                        End If

                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1

                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                        If ReportFilters.Item(6) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1

                        End If

                        li = New ListViewItem(ThrowFieldsValue)
                        li.ForeColor = Color.Chocolate

                        MastList.Items.Add(li)

                    End If

                    rsbatchlno.MoveNext()
                End While

            End If


            ' Parameter details depend on the item's group configuration. The parameter names come
            ' from parameterconfig, and the values for this line come from itemparameterdetails.
            If ReportFilters.Item(10) = "Y" Then
                Dim strSqlitemproc As String
                Dim paracnt As Object
                Dim rsparacnt As Recordset
                Dim rspara As Recordset

                Dim itemgrpconfig As MasterConfig.udtMasterItemGrp
                Dim lngRetCode As Long = 0

                ' The group configuration is loaded from the parent group of the line's item.
                itemgrpconfig = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rstmpreceipt.Fields("mastercode1").Value))

                ' ParameterConfigType 0 reads the parameterconfig rows stored under group code -1.
                ' Any other value reads the rows for the item's parent group.
                If itemgrpconfig.ParameterConfigType = 0 Then
                    strSqlitemproc = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    lngRetCode = 0
                    strSqlitemproc = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rstmpreceipt.Fields("mastercode1").Value & ")"
                End If

                rsparacnt = New Recordset
                lmode = 1
                rsparacnt = QueryExecutor.RunSqlQueryReturn(strSqlitemproc, lmode)

                ' Each matching parameterconfig row produces its own caption and value rows, using
                ' that row's parameter count and captions.
                While rsparacnt.EOF = False

                    ' Slots 0 to 19 are blanked so parameter rows start empty even after serial or
                    ' batch rows have used the array.
                    ThrowFieldsValue(0) = ""
                    ThrowFieldsValue(1) = ""
                    ThrowFieldsValue(2) = ""
                    ThrowFieldsValue(3) = ""
                    ThrowFieldsValue(4) = ""
                    ThrowFieldsValue(5) = ""
                    ThrowFieldsValue(6) = ""
                    ThrowFieldsValue(7) = ""
                    ThrowFieldsValue(8) = ""
                    ThrowFieldsValue(9) = ""
                    ThrowFieldsValue(10) = ""
                    ThrowFieldsValue(11) = ""
                    ThrowFieldsValue(12) = ""
                    ThrowFieldsValue(13) = ""
                    ThrowFieldsValue(14) = ""
                    ThrowFieldsValue(15) = ""
                    ThrowFieldsValue(16) = ""
                    ThrowFieldsValue(17) = ""
                    ThrowFieldsValue(18) = ""
                    ThrowFieldsValue(19) = ""

                    ' numberofparameter (1 to 5) decides how many P captions and values appear in
                    ' each value row.
                    paracnt = rsparacnt.Fields("numberofparameter").Value

                    ' munit is the name of the item's unit, found through master1.v1, and is shown
                    ' after each quantity.
                    strSqlitemproc = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rstmpreceipt.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rstmpreceipt.Fields("mastercode1").Value & ""

                    ' The values are matched to this exact line by item code, line number, voucher
                    ' code and voucher type 4.
                    strSqlitemproc = strSqlitemproc & " and itemsrno=" & rstmpreceipt.Fields("srno").Value & " and vchcode=" & rstmpreceipt.Fields("Vchcode").Value & " and vchtype=" & 4 & "   "

                    rspara = New Recordset

                    lmode = 1
                    rspara = QueryExecutor.RunSqlQueryReturn(strSqlitemproc, lmode)

                    ' The green caption row and the value rows appear only when this line has
                    ' parameter values stored.
                    If rspara.RecordCount > 0 Then

                        ThrowFieldsValue(0) = ""
                        ThrowFieldsValue(1) = ""
                        ThrowFieldsValue(2) = ""

                        ThrowFields = If(CStr(ReportFilters.Item(12)) = "Y", 5, 3)

                        If ReportFilters.Item(7) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = " "

                            ThrowFields = ThrowFields + 1
                        End If

                        If ReportFilters.Item(5) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = " "
                            ThrowFields = ThrowFields + 1
                        End If

                        ThrowFieldsValue(ThrowFields) = "***** Parameters wise details *****"
                        ThrowFields = ThrowFields + 1
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                        If ReportFilters.Item(6) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1
                        End If

                        li = New ListViewItem(ThrowFieldsValue)
                        li.ForeColor = Color.Green

                        MastList.Items.Add(li)

                        ' Each itemparameterdetails row becomes one chocolate row describing its
                        ' parameter values and quantity.
                        While rspara.EOF = False

                            ThrowFieldsValue(0) = ""
                            ThrowFieldsValue(1) = ""
                            ThrowFieldsValue(2) = ""

                            ThrowFields = If(CStr(ReportFilters.Item(12)) = "Y", 5, 3)

                            If ReportFilters.Item(7) = "Y" Then
                                ThrowFieldsValue(ThrowFields) = " "

                                ThrowFields = ThrowFields + 1
                            End If

                            If ReportFilters.Item(5) = "Y" Then
                                ThrowFieldsValue(ThrowFields) = " "
                                ThrowFields = ThrowFields + 1
                            End If

                            ' Only the sign of the quantity differs between the two branches.
                            ' Negative quantities are shown as positive.
                            If rspara.Fields("mainqty").Value >= 0 Then

                                ' With a parameter count of 2, a row reads "P1(<caption p1>) :
                                ' <name of para1> , P2(<caption p2>) : <name of para2> , Qty :
                                ' 4(<unit>)". The parameter values are turned into names through
                                ' MasterParameterCode2Name.
                                If paracnt = 1 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                ElseIf paracnt = 2 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , P2(" & rsparacnt.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para2").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                ElseIf paracnt = 3 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , P2(" & rsparacnt.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para2").Value) & " , P3(" & rsparacnt.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para3").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                ElseIf paracnt = 4 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , P2(" & rsparacnt.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para2").Value) & " , P3(" & rsparacnt.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para3").Value) & " , P4(" & rsparacnt.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para4").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                ElseIf paracnt = 5 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , P2(" & rsparacnt.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para2").Value) & " , P3(" & rsparacnt.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para3").Value) & " , P4(" & rsparacnt.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para4").Value) & " , P5(" & rsparacnt.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para5").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                End If
                            Else
                                ' This branch mirrors the one above for negative quantities, with
                                ' mainqty multiplied by -1 before rounding.
                                If paracnt = 1 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value * -1), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                ElseIf paracnt = 2 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , P2(" & rsparacnt.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para2").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value * -1), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                ElseIf paracnt = 3 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , P2(" & rsparacnt.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para2").Value) & " , P3(" & rsparacnt.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para3").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value * -1), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                ElseIf paracnt = 4 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , P2(" & rsparacnt.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para2").Value) & " , P3(" & rsparacnt.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para3").Value) & " , P4(" & rsparacnt.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para4").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value * -1), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1
                                ElseIf paracnt = 5 Then
                                    ThrowFieldsValue(ThrowFields) = CStr("P1(" & rsparacnt.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para1").Value) & " , P2(" & rsparacnt.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para2").Value) & " , P3(" & rsparacnt.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para3").Value) & " , P4(" & rsparacnt.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para4").Value) & " , P5(" & rsparacnt.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rspara.Fields("para5").Value) & " , Qty : " & General_Round_New(CDbl(rspara.Fields("mainqty").Value * -1), 2) & "(" & rspara.Fields("munit").Value & ")")
                                    ThrowFields = ThrowFields + 1

                                End If

                            End If


                            ' The trailing blanks match those in the serial and batch rows, two
                            ' more when price and amount are shown.
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1

                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1
                            If ReportFilters.Item(6) = "Y" Then
                                ThrowFieldsValue(ThrowFields) = ""
                                ThrowFields = ThrowFields + 1
                                ThrowFieldsValue(ThrowFields) = ""
                                ThrowFields = ThrowFields + 1
                            End If

                            li = New ListViewItem(ThrowFieldsValue)
                            li.ForeColor = Color.Chocolate

                            MastList.Items.Add(li)

                            rspara.MoveNext()
                        End While
                    End If
                    ' Moves to the next parameter configuration row. The loop ends when the group
                    ' has none left, which can be after none, one or several.
                    rsparacnt.MoveNext()
                End While
            End If


            ' MRP details follow the same caption-plus-rows pattern, read from itemmrpwisedetails
            ' for this item, line, voucher type 4 and voucher code.
            If ReportFilters.Item(11) = "Y" Then
                Dim rsmrpwise As Recordset
                Dim Strmrpwise As String


                Strmrpwise = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rstmpreceipt.Fields("mastercode1").Value & " and itemsrno=" & rstmpreceipt.Fields("srno").Value & " and vchtype=" & 4 & " and vchcode=" & rstmpreceipt.Fields("vchcode").Value & " "

                rsmrpwise = New Recordset
                lmode = 1
                rsmrpwise = QueryExecutor.RunSqlQueryReturn(Strmrpwise, lmode)

                ' The green MRP caption row is added only when at least one MRP row exists.
                If rsmrpwise.RecordCount > 0 Then

                    ThrowFieldsValue(0) = ""
                    ThrowFieldsValue(1) = ""
                    ThrowFieldsValue(2) = ""
                    ThrowFields = If(CStr(ReportFilters.Item(12)) = "Y", 5, 3)

                    If ReportFilters.Item(7) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = " "

                        ThrowFields = ThrowFields + 1
                    End If

                    If ReportFilters.Item(5) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = " "
                        ThrowFields = ThrowFields + 1
                    End If

                    ThrowFieldsValue(ThrowFields) = "***** MRP wise details *****"
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                    ThrowFieldsValue(ThrowFields) = ""
                    ThrowFields = ThrowFields + 1
                    If ReportFilters.Item(6) = "Y" Then
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                    End If

                    li = New ListViewItem(ThrowFieldsValue)
                    li.ForeColor = Color.Green

                    MastList.Items.Add(li)

                End If

                While rsmrpwise.EOF = False

                    ' Rows with vchtype 0 are skipped, as in the serial and batch sections.
                    If rsmrpwise.Fields("vchtype").Value <> 0 Then
                        ThrowFieldsValue(0) = ""
                        ThrowFieldsValue(1) = ""
                        ThrowFieldsValue(2) = ""
                        ThrowFields = If(CStr(ReportFilters.Item(12)) = "Y", 5, 3)

                        If ReportFilters.Item(7) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = " "
                            ThrowFields = ThrowFields + 1
                        End If

                        If ReportFilters.Item(5) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = " "
                            ThrowFields = ThrowFields + 1
                        End If

                        If rsmrpwise.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(6) = "Y" Then
                                ' The cell reads "MRP:" then the MRP, seven spaces, the absolute
                                ' quantity rounded to 2 and, with switch 6, v3. MRP 120 with qty 2
                                ' shows "MRP:120", seven spaces, then 2.
                                ThrowFieldsValue(ThrowFields) = CStr(CStr("MRP:" & rsmrpwise.Fields("mrp").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsmrpwise.Fields("mainqty").Value), 2) & " " & Space(5) & " " & General_Round_New(CDbl(rsmrpwise.Fields("v3").Value), 2)))
                                ThrowFields = ThrowFields + 1
                            Else
                                ThrowFieldsValue(ThrowFields) = CStr(CStr("MRP:" & rsmrpwise.Fields("mrp").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsmrpwise.Fields("mainqty").Value), 2)))
                                ThrowFields = ThrowFields + 1
                            End If


                        Else
                            If ReportFilters.Item(6) = "Y" Then
                                ThrowFieldsValue(ThrowFields) = CStr(CStr("MRP:" & rsmrpwise.Fields("mrp").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsmrpwise.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & General_Round_New(CDbl(rsmrpwise.Fields("v3").Value * -1), 2)))
                                ThrowFields = ThrowFields + 1
                            Else
                                ThrowFieldsValue(ThrowFields) = CStr(CStr("MRP:" & rsmrpwise.Fields("mrp").Value & " " & Space(5) & " " & General_Round_New(CDbl(rsmrpwise.Fields("mainqty").Value * -1), 2)))
                                ThrowFields = ThrowFields + 1
                            End If

                        End If
                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1

                        ThrowFieldsValue(ThrowFields) = ""
                        ThrowFields = ThrowFields + 1
                        If ReportFilters.Item(6) = "Y" Then
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1
                            ThrowFieldsValue(ThrowFields) = ""
                            ThrowFields = ThrowFields + 1
                        End If
                        li = New ListViewItem(ThrowFieldsValue)
                        li.ForeColor = Color.Chocolate

                        MastList.Items.Add(li)

                    End If


                    rsmrpwise.MoveNext()
                End While

            End If

            ' Moves to the next line row only after all four detail sections for this line are
            ' written.
            rstmpreceipt.MoveNext()
        End While

        ' The run ends by setting the same global flags and hiding the progress bar as the
        ' early-exit path does. DoEvents lets the interface catch up.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
