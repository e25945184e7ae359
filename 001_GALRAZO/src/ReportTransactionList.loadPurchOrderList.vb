' Builds a purchase-order voucher listing in a ListView from the filters the caller passes in. It
' reads shared configuration from AppGlobals and turns the filters into column headers. It runs a
' count query and a detail query against tran1/tran2 and writes one row per voucher line. Lines of
' the same voucher are grouped under one header row, and cancelled vouchers, per-voucher optional
' fields and item-parameter breakdown rows are added when their filters are "Y". Quantity and
' amount totals are accumulated into the caller's footer array by column position. The shared
' abort flags in AppGlobals let a second request stop or skip the build.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' Fills MastList, the header/footer labels and Throw_Total_Footer in place. The layout of
    ''' ReportFilters is: 0 is the series name or "--All Series--", 1 and 2 are the from/to dates, 3
    ''' and 4 are master1 column names used for party and item names, and 5, 6, 7, 8, 9 and 10 are
    ''' "Y"/other switches for material centre, price/amount, GST/TIN, parameter details, cancelled
    ''' vouchers and optional fields. ReportReload is ByRef so the caller sees it set to True once a
    ''' build has started.
    ''' </summary>
    Public Sub loadPurchOrderList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Local aliases for shared application state. They are read, not changed, by this method.
        Dim VchConfig As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim RsCompany As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim Comp_Version As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim Comp_Decimal As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim Comp_Currency As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Compared against AppGlobals.Comp_CompanyDateType to choose between GetCYrFormatDate and
        ' plain dd-MM-yyyy formatting, both for the header range and for each row's date.
        Const DateCyr As String = CompanyDateTypeAD
        Dim OptionalFields As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' One-based counter of detail rows read so far. It drives the progress bar percentage.
        Dim rowcnt As Long
        ' When the refresh box is checked and a build has already started, no rebuild happens. The
        ' method raises tmpentercnt and reportAbort instead, hides the progress bar and pumps
        ' messages. A loop already running in this method sees reportAbort on its next row and
        ' stops.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True

            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        Dim TagSeries As String
        ' The string "-1" stays in place when tag-series grouping is off or no group row is found.
        ' The value is later spliced into "seriescode in (...)", so whatever p1 holds must read as
        ' a valid SQL IN list.
        TagSeries = -1
        If Comp_Version.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim MasterRecSet As New ADODB.Recordset
            MasterRecSet.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim strQuery As String
            ' Reads the p1 value of the master1 row with mastertype 51 whose code is the
            ' configured tag-series group. Only the first row is used.
            strQuery = "select top 1 p1 from master1  where mastertype=51 and code =" & Comp_Version.GeneralDetails.TagSeriesGroup & " "
            MasterRecSet = RsCompany.RunSqlQueryReturn(strQuery, 1)
            If MasterRecSet.RecordCount > 0 Then
                TagSeries = MasterRecSet("p1").Value
            End If
        End If
        ' One flag per optional-field slot. CrdOPEnbl and OP12Enbl guard slots 0 and 1, and
        ' OP3Enbl through OP20Enbl guard slots 2 to 19. OP12Enbl1 guards slot 11. All start False.
        Dim CrdOPEnbl As Boolean
        Dim OP12Enbl As Boolean
        Dim OP3Enbl As Boolean
        Dim OP4Enbl As Boolean
        Dim OP5Enbl As Boolean
        Dim OP6Enbl As Boolean
        Dim OP7Enbl As Boolean
        Dim OP8Enbl As Boolean
        Dim OP9Enbl As Boolean
        Dim OP10Enbl As Boolean
        Dim OP11Enbl As Boolean
        Dim OP12Enbl1 As Boolean
        Dim OP13Enbl As Boolean
        Dim OP14Enbl As Boolean
        Dim OP15Enbl As Boolean
        Dim OP16Enbl As Boolean
        Dim OP17Enbl As Boolean
        Dim OP18Enbl As Boolean
        Dim OP19Enbl As Boolean
        Dim OP20Enbl As Boolean
        ' Optional-field captions exist only for a specific series, so the series configuration is
        ' loaded only when one series is chosen. With "--All Series--" no flag is set and generic
        ' Op1-Op20 headers are used later.
        If ReportFilters.Item(0) <> "--All Series--" Then
            OptionalFields = VchConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 13), "OptionalWindow", 0)
            ' OptFld = n (1 to 20) turns on the first n slots cumulatively. For example, OptFld =
            ' 3 sets CrdOPEnbl, OP12Enbl and OP3Enbl, which later add the captions of
            ' udtMasterOptionalFld(0), (1) and (2) as columns. Any other value, such as 0 or 21,
            ' turns on none.
            If OptionalFields.OptFld = 1 Then
                CrdOPEnbl = True
            ElseIf OptionalFields.OptFld = 2 Then
                CrdOPEnbl = True
                OP12Enbl = True
            ElseIf OptionalFields.OptFld = 3 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
            ElseIf OptionalFields.OptFld = 4 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
            ElseIf OptionalFields.OptFld = 5 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
            ElseIf OptionalFields.OptFld = 6 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
            ElseIf OptionalFields.OptFld = 7 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
            ElseIf OptionalFields.OptFld = 8 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
            ElseIf OptionalFields.OptFld = 9 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
            ElseIf OptionalFields.OptFld = 10 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
            ElseIf OptionalFields.OptFld = 11 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
            ElseIf OptionalFields.OptFld = 12 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
            ElseIf OptionalFields.OptFld = 13 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
                OP13Enbl = True
            ElseIf OptionalFields.OptFld = 14 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
                OP13Enbl = True
                OP14Enbl = True
            ElseIf OptionalFields.OptFld = 15 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
                OP13Enbl = True
                OP14Enbl = True
                OP15Enbl = True
            ElseIf OptionalFields.OptFld = 16 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
                OP13Enbl = True
                OP14Enbl = True
                OP15Enbl = True
                OP16Enbl = True
            ElseIf OptionalFields.OptFld = 17 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
                OP13Enbl = True
                OP14Enbl = True
                OP15Enbl = True
                OP16Enbl = True
                OP17Enbl = True
            ElseIf OptionalFields.OptFld = 18 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
                OP13Enbl = True
                OP14Enbl = True
                OP15Enbl = True
                OP16Enbl = True
                OP17Enbl = True
                OP18Enbl = True
            ElseIf OptionalFields.OptFld = 19 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
                OP13Enbl = True
                OP14Enbl = True
                OP15Enbl = True
                OP16Enbl = True
                OP17Enbl = True
                OP18Enbl = True
                OP19Enbl = True
            ElseIf OptionalFields.OptFld = 20 Then
                CrdOPEnbl = True
                OP12Enbl = True
                OP3Enbl = True
                OP4Enbl = True
                OP5Enbl = True
                OP6Enbl = True
                OP7Enbl = True
                OP8Enbl = True
                OP9Enbl = True
                OP10Enbl = True
                OP11Enbl = True
                OP12Enbl1 = True
                OP13Enbl = True
                OP14Enbl = True
                OP15Enbl = True
                OP16Enbl = True
                OP17Enbl = True
                OP18Enbl = True
                OP19Enbl = True
                OP20Enbl = True
            End If
        End If

        ' Set here, after the early-exit test, so a later call with the refresh box checked takes
        ' the early exit above.
        ReportReload = True

        LableHading.Text = "List of Purchase Order Vouchers"
        ' Columns and items are cleared together because the column set depends on the current
        ' filters and rows must match the new layout.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()
        Dim lastvchno As Double
        ' The string converts to a Double through late conversion under Option Strict Off. The
        ' value only has to differ from the first row's vchcode so that row starts a new voucher
        ' group.
        lastvchno = "99999999999.99"
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' The tax-number column title depends on Comp_Country. It shows "GST No." for India and
        ' "TIN/ITPAN No." otherwise. Either way it reads the same gstno (t10) field.
        If ReportFilters.Item(7) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        If ReportFilters.Item(5) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        ' The number of optional columns added here must match what rows write. For a single
        ' series, only the enabled slots get columns. With all series, 20 fixed columns are added.
        If ReportFilters.Item(10) = "Y" Then
            If ReportFilters.Item(0) <> "--All Series--" Then
                If CrdOPEnbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP12Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP3Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP4Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP5Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP6Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP7Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP8Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP9Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP10Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP11Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP12Enbl1 = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP13Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP14Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP15Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP16Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP17Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP18Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP19Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If OP20Enbl = True Then
                    MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                ' The generic headers match the op1 to op20 fields that every row with a
                ' vchotherinfo record writes in order.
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
        ' Details view is required for the column headers and subitems above to be shown.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Called only after every column exists, so it sees the final column set under the report
        ' key "PurchOrderList".
        Listctrlwidth("PurchOrderList", MastList)

        ' The row buffer holds 91 cells. The widest layout uses 3 + GST + MC + item + qty + unit +
        ' price + amount + 20 optional = 30 cells. Unused cells stay empty strings.
        Dim MstArr(90) As String
        Dim vchval As Long = 0
        Dim slno As Long = 0
        Dim RepRecSet1 As ADODB.Recordset
        Dim strQuery1 As String
        ' The count query returns one row with entryno. It counts vchcode groups from tran2 lines
        ' and from cancelled tran1 headers, joined by union all, in the same series and date
        ' range. The result is carried into each row's Tag as vchval.
        strQuery1 = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 13 & " "
        ' This series filter is repeated for every sub-query below. With all series, the filter is
        ' either the tag-series IN list or everything except series code 1290. With one series,
        ' the name is mapped to its code for voucher type 13.
        If ReportFilters.Item(0) = "--All Series--" Then
            If Comp_Version.GeneralDetails.EnableTagSeriesGroup = True Then
                strQuery1 = strQuery1 & " and seriescode in (" & TagSeries & ") "
            End If
            If Comp_Version.GeneralDetails.EnableTagSeriesGroup = False Then
                strQuery1 = strQuery1 & " and seriescode <> 1290 "
            End If
        Else
            strQuery1 = strQuery1 & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 13) & "  "
        End If
        ' Both ends of the range are inclusive. Dates are formatted by VariantDate before being
        ' spliced into the SQL text.
        strQuery1 = strQuery1 & " and dated >= " & VariantDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & VariantDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        strQuery1 = strQuery1 & "  group by vchcode "
        strQuery1 = strQuery1 & " union all "
        strQuery1 = strQuery1 & " select vchcode from tran1 where vchtype=" & 13 & " and cancelled<>0"
        If ReportFilters.Item(0) = "--All Series--" Then
            If Comp_Version.GeneralDetails.EnableTagSeriesGroup = True Then
                strQuery1 = strQuery1 & " and seriescode in (" & TagSeries & ") "
            End If
            If Comp_Version.GeneralDetails.EnableTagSeriesGroup = False Then
                strQuery1 = strQuery1 & " and seriescode <> 1290 "
            End If
        Else
            strQuery1 = strQuery1 & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 13) & "  "
        End If
        strQuery1 = strQuery1 & " and dated >= " & VariantDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & VariantDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        strQuery1 = strQuery1 & "  group by vchcode ) as v  "
        RepRecSet1 = New ADODB.Recordset
        RepRecSet1 = RsCompany.RunSqlQueryReturn(strQuery1, 1)
        If RepRecSet1.RecordCount > 0 Then
            ' vchval stays 0 when the count query returns no row.
            vchval = RepRecSet1.Fields("entryno").Value
        End If
        Dim strQuery2 As String
        ' The main query returns one row per tran2 line with trantype 1. The cancel flag comes
        ' from the owning tran1 header, and correlated sub-selects look up party, item, unit,
        ' material centre and tax number from master1 by code.
        strQuery2 = " select SeriesCode ,dated ,vchcode , vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,  "
        ' ReportFilters.Item(3) and Item(4) are spliced in as column names, so they choose which
        ' master1 column is shown as the party and item name.
        strQuery2 = strQuery2 & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.v80)) as partyName,"
        strQuery2 = strQuery2 & " (select " & ReportFilters.Item(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        strQuery2 = strQuery2 & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        strQuery2 = strQuery2 & "    (select t10 from master1 where code = tran2.v80) as gstno,"
        ' v1, v43 and v151 are exposed as qty, price and amount. The loop reads only these
        ' aliases.
        strQuery2 = strQuery2 & " v1  as qty , v43 as price,v151  as amount"
        strQuery2 = strQuery2 & " from tran2 "
        strQuery2 = strQuery2 & " where trantype=1  and vchtype=13"
        If ReportFilters.Item(0) = "--All Series--" Then
            If Comp_Version.GeneralDetails.EnableTagSeriesGroup = True Then
                strQuery2 = strQuery2 & " and seriescode in (" & TagSeries & ") "
            End If
            If Comp_Version.GeneralDetails.EnableTagSeriesGroup = False Then
                strQuery2 = strQuery2 & " and seriescode <> 1290 "
            End If
        Else
            strQuery2 = strQuery2 & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 13) & "  "
        End If
        strQuery2 = strQuery2 & " and dated >= " & VariantDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & VariantDate(CDate(ReportFilters.Item(2)), 0, False) & " "

        ' When cancelled vouchers are requested, tran1 headers with cancelled<>0 are appended.
        ' They have the same column list and zeros or '0' in the line-only fields, so the union
        ' has a matching shape.
        If ReportFilters.Item(9) = "Y" Then
            strQuery2 = strQuery2 & " union all "
            strQuery2 = strQuery2 & " select SeriesCode ,dated ,vchcode , vchno ,0 as mastercode1,cancelled as cancel,   "
            strQuery2 = strQuery2 & " (select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as partyName,"
            strQuery2 = strQuery2 & " '0' as itemName ,0 as unit,"
            strQuery2 = strQuery2 & " (select name from master1 where code=tran1.v2) as MC,"
            strQuery2 = strQuery2 & "   (select t10 from master1 where code = tran1.v1) as gstno,"
            strQuery2 = strQuery2 & " 0 as qty , 0 as price,0  as amount"
            strQuery2 = strQuery2 & " from tran1 "
            strQuery2 = strQuery2 & " where vchtype=" & 13 & "  and cancelled<>0  "
            If ReportFilters.Item(0) = "--All Series--" Then
                If Comp_Version.GeneralDetails.EnableTagSeriesGroup = True Then
                    strQuery2 = strQuery2 & " and seriescode in (" & TagSeries & ") "
                End If
                If Comp_Version.GeneralDetails.EnableTagSeriesGroup = False Then
                    strQuery2 = strQuery2 & " and seriescode <> 1290 "
                End If
            Else
                strQuery2 = strQuery2 & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 13) & "  "
            End If
            strQuery2 = strQuery2 & " and dated >= " & VariantDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & VariantDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        End If

        ' Sorting by date, number and code keeps the lines of one voucher next to each other. The
        ' lastvchno comparison in the loop depends on this to print the voucher header only once.
        strQuery2 = strQuery2 & "  order by dated,vchno,vchcode "
        Dim RepRecSet As ADODB.Recordset
        RepRecSet = New ADODB.Recordset
        RepRecSet = RsCompany.RunSqlQueryReturn(strQuery2, 1)

        Dim strOpQuery As String
        Dim prntrow As String
        prntrow = ""
        ' Runs before any row is added. The totals below add onto whatever Throw_Total_Footer
        ' holds afterwards, treating blank entries as 0.
        Call BlankTotalArr(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        ' The header range uses the same date style as the rows, chosen by the company date type.
        If AppGlobals.Comp_CompanyDateType = DateCyr Then
            Lbl_Header5.Text = "From : " & GetCYrFormatDate(CDate(ReportFilters.Item(1))) & " To : " & GetCYrFormatDate(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If
        ' Starts at 1, so the first row already moves the bar. With 4 records the bar shows 25,
        ' 50, 75 and 100.
        rowcnt = 1
        Do While RepRecSet.EOF = False
            ' Checked once per source row. It exits at once, leaving the rows added so far and
            ' skipping the cleanup at the end of the method.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' When the recordset is empty the loop body never runs, so RecordCount is never 0
            ' here.
            PrgressBar.Value = ((rowcnt / RepRecSet.RecordCount) * 100)
            rowcnt = rowcnt + 1
            ' Every cell is reset for each source row so values from the previous voucher or from
            ' parameter rows never carry into optional or unused columns.
            MstArr(0) = ""
            MstArr(1) = ""
            MstArr(2) = ""
            MstArr(3) = ""
            MstArr(4) = ""
            MstArr(5) = ""
            MstArr(6) = ""
            MstArr(7) = ""
            MstArr(8) = ""
            MstArr(9) = ""
            For opIdx As Integer = 10 To MstArr.Length - 1
                MstArr(opIdx) = ""
            Next
            ' colcnt is the next cell to fill. Each conditional column advances it, so a value's
            ' index always matches the column order built above.
            Dim colcnt As Double
            colcnt = 0

            ' Live lines are shown with full detail. Cancelled ones, either tran2 lines under a
            ' cancelled header or appended tran1 headers, go to the Else branch and appear only
            ' when Item(9) is "Y".
            If RepRecSet.Fields("cancel").Value = 0 Then
                ' A change of vchcode starts a new voucher. The date, number, party and optional
                ' tax/MC cells are filled, and slno counts vouchers, not lines.
                If lastvchno <> RepRecSet.Fields("vchcode").Value Then
                    slno = slno + 1
                    If AppGlobals.Comp_CompanyDateType = DateCyr Then
                        MstArr(0) = GetCYrFormatDate(CDate(RepRecSet.Fields("dated").Value))
                    Else
                        MstArr(0) = VB.Format(RepRecSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    MstArr(1) = VB.Trim(RepRecSet.Fields("vchno").Value)
                    If Not IsDBNull(RepRecSet.Fields("partyName").Value) Then
                        MstArr(2) = RepRecSet.Fields("partyName").Value
                    Else
                        MstArr(2) = ""
                    End If
                    ' Cells are assigned in column order. For example, with GST on, MC off and
                    ' price on, the cells are GST 3, item 4, qty 5, unit 6, price 7 and amount 8.
                    colcnt = 3
                    If ReportFilters.Item(7) = "Y" Then

                        If IsDBNull(RepRecSet!gstno.Value) Then
                            MstArr(colcnt) = ""
                            colcnt = colcnt + 1
                        Else
                            MstArr(colcnt) = RepRecSet!gstno.Value
                            colcnt = colcnt + 1
                        End If
                    End If
                    If ReportFilters.Item(5) = "Y" Then
                        MstArr(colcnt) = If(IsDBNull(RepRecSet.Fields("MC").Value), "", RepRecSet.Fields("MC").Value)
                        colcnt = colcnt + 1
                    End If
                Else
                    ' A further line of the same voucher leaves date, number and party blank.
                    ' Single spaces fill the tax and MC cells so later cells keep their positions.
                    MstArr(0) = ""
                    MstArr(1) = ""
                    MstArr(2) = ""
                    colcnt = 3
                    If ReportFilters.Item(7) = "Y" Then
                        MstArr(colcnt) = " "
                        colcnt = colcnt + 1
                    End If
                    If ReportFilters.Item(5) = "Y" Then
                        MstArr(colcnt) = " "
                        colcnt = colcnt + 1
                    End If
                End If
                ' Updated only for live rows, so a cancelled row in between does not reset
                ' grouping.
                lastvchno = RepRecSet.Fields("vchcode").Value
                ' The item name always lands right after the fixed and optional leading columns.
                MstArr(colcnt) = RepRecSet.Fields("itemName").Value
                colcnt = colcnt + 1
                ' Quantities are shown and totalled as positive magnitudes. A qty of -5 is shown
                ' as 5 and adds 5 to the footer. Zero takes the Else branch and stays 0.
                If RepRecSet.Fields("qty").Value > 0 Then
                    MstArr(colcnt) = FormatQty(RepRecSet.Fields("qty").Value, Comp_Decimal.QtyDecimal)
                    ' A footer cell that is blank is seeded with 0 before its first addition, so
                    ' CDbl never sees an empty string. The running sum is re-formatted to 2
                    ' decimals on each addition.
                    If VB.Len(VB.Trim(Throw_Total_Footer(colcnt))) = 0 Then
                        Throw_Total_Footer(colcnt) = 0
                    End If
                    Throw_Total_Footer(colcnt) = FormatDecimal(CDbl(Throw_Total_Footer(colcnt)) + CDbl(RepRecSet.Fields("qty").Value), 2)
                    colcnt = colcnt + 1
                Else

                    MstArr(colcnt) = FormatQty(RepRecSet.Fields("qty").Value * (-1), Comp_Decimal.QtyDecimal)
                    If VB.Len(VB.Trim(Throw_Total_Footer(colcnt))) = 0 Then
                        Throw_Total_Footer(colcnt) = 0
                    End If
                    Throw_Total_Footer(colcnt) = FormatDecimal(CDbl(Throw_Total_Footer(colcnt)) + CDbl(RepRecSet.Fields("qty").Value * (-1)), 2)
                    colcnt = colcnt + 1
                End If
                ' The unit field holds a master code, which is turned into its name here.
                MstArr(colcnt) = MasterData.MasterCode2Name(RepRecSet.Fields("unit").Value)
                colcnt = colcnt + 1
                ' Price is formatted with the item-price decimals and amount with the currency
                ' decimals. Only the amount column adds into the footer, and unlike qty, negative
                ' amounts are added as they are.
                If ReportFilters.Item(6) = "Y" Then
                    MstArr(colcnt) = FormatDecimal(CDbl(RepRecSet.Fields("price").Value), Comp_Decimal.ItemPriceDecimal)
                    colcnt = colcnt + 1
                    MstArr(colcnt) = FormatDecimal(CDbl(RepRecSet.Fields("amount").Value), Comp_Currency.CurrencyDecimalPlace)
                    If VB.Len(VB.Trim(Throw_Total_Footer(colcnt))) = 0 Then
                        Throw_Total_Footer(colcnt) = 0
                    End If
                    Throw_Total_Footer(colcnt) = FormatDecimal(CDbl(Throw_Total_Footer(colcnt)) + CDbl(RepRecSet.Fields("amount").Value), 2)
                    colcnt = colcnt + 1
                End If
                ' One vchotherinfo query runs per line. When a record exists, op1 to op20 fill the
                ' next 20 cells in order. When none exists, those cells stay empty from the reset
                ' above.
                If ReportFilters.Item(10) = "Y" Then

                    strOpQuery = "select * from vchotherinfo where vchcode=" & RepRecSet.Fields("vchcode").Value & ""
                    Dim RepRecOpset1 As ADODB.Recordset
                    RepRecOpset1 = New ADODB.Recordset
                    RepRecOpset1 = RsCompany.RunSqlQueryReturn(strOpQuery, 1)
                    If RepRecOpset1.RecordCount > 0 Then
                        MstArr(colcnt) = RepRecOpset1.Fields("op1").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op2").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op3").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op4").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op5").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op6").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op7").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op8").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op9").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op10").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op11").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op12").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op13").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op14").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op15").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op16").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op17").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op18").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op19").Value
                        colcnt = colcnt + 1
                        MstArr(colcnt) = RepRecOpset1.Fields("op20").Value
                        colcnt = colcnt + 1
                    End If
                End If

                Dim masterRow As System.Windows.Forms.ListViewItem
                masterRow = New System.Windows.Forms.ListViewItem(MstArr)
                ' The Tag has the form "vchcode;seriescode;13;slno;vchval;". For example,
                ' "812;4;13;3;57;" is the third voucher of 57 counted. Only live rows get a Tag.
                masterRow.Tag = RepRecSet.Fields("Vchcode").Value & ";" & RepRecSet.Fields("SeriesCode").Value & ";" & 13 & ";" & slno & ";" & vchval & ";"
                MastList.Items.Add(masterRow)
                ' Parameter rows follow directly under the line they describe. They reuse MstArr
                ' and masterRow after the line row has been added to the list.
                If ReportFilters.Item(8) = "Y" Then

                    Dim strQuery111 As String
                    Dim tmpcheck As Object
                    Dim ItemGrp As MasterConfig.udtMasterItemGrp
                    Dim REPCODES5 As ADODB.Recordset

                    ' The item's parent group decides which parameter configuration applies.
                    ItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(RepRecSet.Fields("mastercode1").Value))
                    ' ParameterConfigType 0 makes the configuration come from itemgrpcode -1. Any
                    ' other value uses the item's own parent group.
                    If ItemGrp.ParameterConfigType = 0 Then
                        strQuery111 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        strQuery111 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & RepRecSet.Fields("mastercode1").Value & ")"
                    End If
                    REPCODES5 = New ADODB.Recordset
                    REPCODES5 = RsCompany.RunSqlQueryReturn(strQuery111, 1)
                    ' Each parameterconfig row re-runs the detail query and can add its own header
                    ' and detail rows.
                    Do While REPCODES5.EOF = False
                        MstArr(0) = ""
                        MstArr(1) = ""
                        MstArr(2) = ""
                        MstArr(3) = ""
                        MstArr(4) = ""
                        MstArr(5) = ""
                        MstArr(6) = ""
                        MstArr(7) = ""
                        MstArr(8) = ""
                        For parIdx As Integer = 9 To MstArr.Length - 1
                            MstArr(parIdx) = ""
                        Next
                        ' numberofparameter picks how many of P1 to P5 appear in each detail text.
                        ' A value outside 1 to 5 leaves the item cell blank.
                        tmpcheck = REPCODES5.Fields("numberofparameter").Value

                        ' The parameter details are limited to this item and voucher, and to the
                        ' same date range as the report. munit is the name of the item's unit.
                        Dim strParaQuery As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & RepRecSet.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & RepRecSet.Fields("mastercode1").Value & ""
                        strParaQuery = strParaQuery & " and vchcode=" & RepRecSet.Fields("Vchcode").Value & " and vchtype=" & 13 & ""
                        strParaQuery = strParaQuery & " and dated >= " & VariantDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & VariantDate(CDate(ReportFilters.Item(2)), 0, False) & " "
                        Dim REPCODES4 As ADODB.Recordset
                        REPCODES4 = New ADODB.Recordset
                        REPCODES4 = RsCompany.RunSqlQueryReturn(strParaQuery, 1)
                        ' The green header row is added only when at least one parameter detail
                        ' exists. The text goes in the item-name column, found the same way as for
                        ' the line rows.
                        If REPCODES4.RecordCount > 0 Then
                            MstArr(0) = ""
                            MstArr(1) = ""
                            MstArr(2) = ""
                            colcnt = 3
                            If ReportFilters.Item(7) = "Y" Then
                                MstArr(colcnt) = " "
                                colcnt = colcnt + 1
                            End If
                            If ReportFilters.Item(5) = "Y" Then
                                MstArr(colcnt) = " "
                                colcnt = colcnt + 1
                            End If
                            ' Placed in the item-name cell because colcnt has moved past the same
                            ' optional leading columns as a line row.
                            MstArr(colcnt) = "***** Parameters wise details *****"
                            colcnt = colcnt + 1
                            MstArr(colcnt) = ""
                            colcnt = colcnt + 1
                            MstArr(colcnt) = ""
                            colcnt = colcnt + 1
                            If ReportFilters.Item(6) = "Y" Then
                                MstArr(colcnt) = ""
                                colcnt = colcnt + 1
                                MstArr(colcnt) = ""
                                colcnt = colcnt + 1
                            End If
                            masterRow = New System.Windows.Forms.ListViewItem(MstArr)
                            masterRow.ForeColor = Color.Green
                            MastList.Items.Add(masterRow)
                            ' Each detail row is drawn in chocolate in the item-name cell, in the
                            ' form "P1(caption) : value , … , Qty : n(unit)". Captions come from
                            ' parameterconfig and values from MasterParameterCode2Name.
                            Do While REPCODES4.EOF = False
                                MstArr(0) = ""
                                MstArr(1) = ""
                                MstArr(2) = ""
                                colcnt = 3
                                If ReportFilters.Item(7) = "Y" Then
                                    MstArr(colcnt) = " "
                                    colcnt = colcnt + 1
                                End If
                                If ReportFilters.Item(5) = "Y" Then
                                    MstArr(colcnt) = " "
                                    colcnt = colcnt + 1
                                End If
                                ' As for line quantities, a negative mainqty is shown as its
                                ' positive magnitude. These quantities are never added to the
                                ' footer totals.
                                If REPCODES4.Fields("mainqty").Value >= 0 Then
                                    If tmpcheck = 1 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    ElseIf tmpcheck = 2 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , P2(" & REPCODES5!p2.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para2").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    ElseIf tmpcheck = 3 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , P2(" & REPCODES5!p2.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para2").Value) & " , P3(" & REPCODES5!p3.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para3").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    ElseIf tmpcheck = 4 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , P2(" & REPCODES5!p2.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para2").Value) & " , P3(" & REPCODES5!p3.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para3").Value) & " , P4(" & REPCODES5!p4.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para4").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    ElseIf tmpcheck = 5 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , P2(" & REPCODES5!p2.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para2").Value) & " , P3(" & REPCODES5!p3.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para3").Value) & " , P4(" & REPCODES5!p4.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para4").Value) & " , P5(" & REPCODES5!p5.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para5").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    End If
                                Else
                                    If tmpcheck = 1 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value * (-1)), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    ElseIf tmpcheck = 2 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , P2(" & REPCODES5!p2.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para2").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value * (-1)), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    ElseIf tmpcheck = 3 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , P2(" & REPCODES5!p2.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para2").Value) & " , P3(" & REPCODES5!p3.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para3").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value * (-1)), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    ElseIf tmpcheck = 4 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , P2(" & REPCODES5!p2.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para2").Value) & " , P3(" & REPCODES5!p3.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para3").Value) & " , P4(" & REPCODES5!p4.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para4").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value * (-1)), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    ElseIf tmpcheck = 5 Then
                                        MstArr(colcnt) = "P1(" & REPCODES5!p1.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para1").Value) & " , P2(" & REPCODES5!p2.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para2").Value) & " , P3(" & REPCODES5!p3.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para3").Value) & " , P4(" & REPCODES5!p4.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para4").Value) & " , P5(" & REPCODES5!p5.Value & ")" & " : " & MasterData.MasterParameterCode2Name(REPCODES4.Fields("para5").Value) & " , Qty : " & FormatDecimal(CDbl(REPCODES4.Fields("mainqty").Value * (-1)), 2) & "(" & REPCODES4.Fields("munit").Value & ")"
                                        colcnt = colcnt + 1
                                    End If
                                End If

                                ' Blank qty, unit and, when shown, price and amount cells follow.
                                ' Nothing past them is written, and those cells were cleared at
                                ' the top of the loop.
                                MstArr(colcnt) = ""
                                colcnt = colcnt + 1
                                MstArr(colcnt) = ""
                                colcnt = colcnt + 1
                                If ReportFilters.Item(6) = "Y" Then
                                    MstArr(colcnt) = ""
                                    colcnt = colcnt + 1
                                    MstArr(colcnt) = ""
                                    colcnt = colcnt + 1
                                End If

                                ' The ListViewItem is built from the array's current strings, so
                                ' rewriting MstArr for the next row does not change rows already
                                ' added.
                                masterRow = New System.Windows.Forms.ListViewItem(MstArr)
                                masterRow.ForeColor = Color.Chocolate
                                MastList.Items.Add(masterRow)
                                REPCODES4.MoveNext()
                            Loop
                        End If
                        REPCODES5.MoveNext()
                    Loop
                End If
            Else
                ' A cancelled voucher shows only date, number and the word "Cancelled". The cells
                ' after it are blank, the row has no Tag, and it does not add to totals or move
                ' slno or lastvchno.
                If ReportFilters.Item(9) = "Y" Then
                    If AppGlobals.Comp_CompanyDateType = DateCyr Then
                        MstArr(0) = GetCYrFormatDate(CDate(RepRecSet.Fields("dated").Value))
                    Else
                        MstArr(0) = VB.Format(RepRecSet.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    MstArr(1) = VB.Trim(RepRecSet.Fields("vchno").Value)
                    MstArr(2) = "Cancelled"
                    colcnt = 3

                    ' Five blank cells follow whatever the GST and MC switches are. Only the
                    ' price/amount pair is conditional.
                    MstArr(colcnt) = ""
                    colcnt = colcnt + 1
                    MstArr(colcnt) = ""
                    colcnt = colcnt + 1

                    MstArr(colcnt) = ""
                    colcnt = colcnt + 1
                    MstArr(colcnt) = ""
                    colcnt = colcnt + 1
                    MstArr(colcnt) = ""
                    colcnt = colcnt + 1
                    If ReportFilters.Item(6) = "Y" Then
                        MstArr(colcnt) = ""
                        colcnt = colcnt + 1
                        MstArr(colcnt) = ""
                        colcnt = colcnt + 1
                    End If
                    Dim masterRow As System.Windows.Forms.ListViewItem
                    masterRow = New System.Windows.Forms.ListViewItem(MstArr)
                    masterRow.ForeColor = Color.Chocolate
                    MastList.Items.Add(masterRow)
                End If
            End If
            ' Always reached for every source row, including skipped cancelled lines, so the loop
            ' cannot stall.
            RepRecSet.MoveNext()
        Loop
        ' Sets the same flags as the early exit and hides the progress bar. A later call with the
        ' refresh box checked and ReportReload True then takes the early-exit path.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
