' Builds a quality-check status report in a ListView for one voucher kind chosen by
' ReportFilters(8), over a date range and an optional series. LoadQualityCheckStatus first sets up
' the columns according to the filter flags. It then runs one SQL query against either item lines
' (tran2) or voucher headers (tran1) and walks the result, writing one row per record with a Not
' Required, Done or Pending status. When requested, it also shows the linked shortage and
' rejection vouchers, found by a second query per record. The refresh checkbox together with
' ReportReload turns a repeat call into a stop, and AppGlobals.reportAbort is polled in both
' loops; every exit passes through label 1001, which sets the shared flags and hides the progress
' bar.
Partial Public Class AdvInvRepModule

    Public Sub LoadQualityCheckStatus(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Local counter for the progress bar; it is separate from AppGlobals.tmpentercnt, which
        ' this method only ever sets to True.
        Dim tmpentercnt As Long
        ' When the refresh box is checked and ReportReload is already True from an earlier call,
        ' this call stops rather than loads: it raises the abort flag, hides the bar, lets pending
        ' UI events run and jumps to the shared exit. Otherwise ReportReload is set, so the next
        ' such call will act as the stop.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo 1001
        Else
            ReportReload = True
        End If
        ' Items are cleared before the columns so the grid is fully empty and the column set can
        ' be rebuilt to match the current filters.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()

        LableHading.Text = "Quality Check Status"

        Dim TmpHeading() As String
        Dim tmpstr As String
        Dim tmpstr1 As String
        Dim OldVchDate As String
        Dim OLdVchType As Double
        Dim OldVchNo As Double
        Dim OlderVchDate As String
        Dim OlderVchType As Double
        Dim OlderVchNo As Double

        Dim Tmplng1 As Double
        Dim Tmplng1Lng1 As Double

        ' Tmplng1Lng1 and LastTmpVchcode both start at this value so the first record, unless its
        ' vchcode equals it, is treated as the start of a new voucher.
        Tmplng1Lng1 = CDbl("99999999999.99")

        Dim LastTmpVchcode As Double
        LastTmpVchcode = CDbl("99999999999.99")

        ' Column order here must match the order in which each row fills TmpHeading below.
        ' Example: Purchase with filters 5, 6 and 7 all "Y" gives Date 0, Series 1, Vch No 2,
        ' Party Name 3, Material Centre 4, Item Name 5, Qty 6, Unit 7, Status 8, Shortage Vch. 9,
        ' Rejection Vch. 10.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Series", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)

        ' Party Name appears only for Purchase and Material Receipt Note, mirroring the same test
        ' used when rows are built.
        If ReportFilters(8) = "Purchase" Or ReportFilters(8) = "Material Receipt Note" Then
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        End If
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Item Name", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Shortage Vch.", 180, HorizontalAlignment.Left)
            MastList.Columns.Add("Rejection Vch.", 180, HorizontalAlignment.Left)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Called only after every column exists, under the report key QualityCheckStatus.
        Call GetSettingFromFile("QualityCheckStatus", MastList)

        ' Room for 31 cells per row; at most eleven columns are defined above, and each row clears
        ' cells 0 to 16 before filling them.
        ReDim TmpHeading(30)
        Dim Item As ListViewItem

        tmpstr = ""
        tmpstr1 = ""

        Dim SqlStr As String

        ' Filter 6 = "Y" reads tran2, giving one row per item line, ordered by date, voucher and
        ' srno. Otherwise the report reads tran1, giving one row per voucher, ordered by date.
        If ReportFilters(6) = "Y" Then
            ' ReportFilters(3) and ReportFilters(4) are spliced in as the master1 column to show
            ' for the party and the item, with the party reached through the voucher header's v1.
            ' shortvch and rejectedvch are non-null when some tran1 voucher points back through
            ' ExternalVchCode with qctype 1 or 2. penDone is non-null when VchQCItems holds a row
            ' for the voucher, and v145 is the quantity later totalled.
            SqlStr = " select SeriesCode,dated,vchtype,vchcode,vchno,srno"
            SqlStr = SqlStr & ",(select " & ReportFilters(3) & " from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pname"
            SqlStr = SqlStr & ",mastercode1,(select " & ReportFilters(4) & " from master1 where code=tran2.mastercode1) as iname"
            SqlStr = SqlStr & ",mastercode2,(select name from master1 where code=tran2.mastercode2) as mcname"
            SqlStr = SqlStr & ",v4,(select name from master1 where code=tran2.v4) as Unit"

            SqlStr = SqlStr & ",(select top 1 qctype from tran1 as t where ExternalVchCode=tran2.vchcode and qctype=1  ) as shortvch"
            SqlStr = SqlStr & ",(select top 1 qctype from tran1 as t where ExternalVchCode=tran2.vchcode and qctype=2 ) as rejectedvch"
            SqlStr = SqlStr & ",(select b87 from SeriesConfig where code=tran2.SeriesCode) as qcEnable"
            SqlStr = SqlStr & ",(select top 1 vchcode from VchQCItems where vchcode=tran2.vchcode) as penDone"
            SqlStr = SqlStr & ",v145  from tran2 where "

            ' Each voucher kind fixes vchtype and trantype=1. A named series is converted to its
            ' code for that same vchtype, while "--All Series--" adds no series condition.
            If ReportFilters(8) = "Purchase" Then
                SqlStr = SqlStr & " vchtype=" & VchType.Purchase & " and trantype=1"
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.Purchase) & "  "
                End If
            ElseIf ReportFilters(8) = "Material Receipt Note" Then
                SqlStr = SqlStr & "  vchtype=" & VchType.BChallan & " and trantype=1"
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.BChallan) & "  "
                End If
            ElseIf ReportFilters(8) = "Stock Journal" Then
                SqlStr = SqlStr & "   vchtype=" & VchType.StockJournal & " and trantype=1 "
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.StockJournal) & "  "
                End If
            ElseIf ReportFilters(8) = "Stock Transfer" Then
                ' Stock Transfer alone also limits lines to srno below 1000.
                SqlStr = SqlStr & "   vchtype=" & VchType.StockTransfer & " and trantype=1 and srno<1000"
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.StockTransfer) & "  "
                End If
            ElseIf ReportFilters(8) = "Internal Challan Receipt" Then
                SqlStr = SqlStr & "   vchtype = " & VchType.InterStockTransfer & " And trantype = 1"
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.InterStockTransfer) & "  "
                End If
            End If
            ' Both date ends are inclusive. Ordering by vchcode and srno keeps a voucher's item
            ' lines adjacent and in line order, which the blank-repeat logic in the row loop
            ' depends on.
            SqlStr = SqlStr & " and dated >= " & FormatDateSave(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateSave(ReportFilters(2), 0, False) & " "
            SqlStr = SqlStr & " order by dated,vchcode,srno"

        Else

            ' Header mode gives one row per voucher, with the party taken from v1 and the material
            ' centre from v2; the remaining subqueries match those of item mode.
            SqlStr = " select SeriesCode,dated,vchtype,vchcode,vchno"
            SqlStr = SqlStr & ",(select " & ReportFilters(3) & " from master1 where code =tran1.v1) as pname"

            SqlStr = SqlStr & ",(select name from master1 where code =tran1.v2) as mcname"

            SqlStr = SqlStr & ",(select b87 from SeriesConfig where code=tran1.SeriesCode) as qcEnable"
            SqlStr = SqlStr & ",(select top 1 qctype from tran1 as t where ExternalVchCode=tran1.vchcode and qctype=1  ) as shortvch"
            SqlStr = SqlStr & ",(select top 1 qctype from tran1 as t where ExternalVchCode=tran1.vchcode and qctype=2 ) as rejectedvch"
            SqlStr = SqlStr & ",(select top 1 vchcode from VchQCItems where vchcode=tran1.vchcode) as penDone"
            SqlStr = SqlStr & " from tran1 where "

            ' Unlike item mode, no trantype or srno condition is applied here.
            If ReportFilters(8) = "Purchase" Then
                SqlStr = SqlStr & "   vchtype=" & VchType.Purchase & " "
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.Purchase) & "  "
                End If
            ElseIf ReportFilters(8) = "Material Receipt Note" Then
                SqlStr = SqlStr & "   vchtype=" & VchType.BChallan & " "
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.BChallan) & "  "
                End If

            ElseIf ReportFilters(8) = "Stock Journal" Then
                SqlStr = SqlStr & "   vchtype=" & VchType.StockJournal & " "
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.StockJournal) & "  "
                End If
            ElseIf ReportFilters(8) = "Stock Transfer" Then
                SqlStr = SqlStr & "    vchtype=" & VchType.StockTransfer & " "
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.StockTransfer) & "  "
                End If

            ElseIf ReportFilters(8) = "Internal Challan Receipt" Then
                SqlStr = SqlStr & "   vchtype = " & VchType.InterStockTransfer & " "
                If ReportFilters(0) = "--All Series--" Then
                    SqlStr = SqlStr & ""
                Else
                    SqlStr = SqlStr & " and seriescode = " & MasterFunctions.MasterSeriesName2Code(ReportFilters(0), VchType.InterStockTransfer) & "  "
                End If

            End If
            SqlStr = SqlStr & " and dated >= " & FormatDateSave(ReportFilters(1), 0, False) & "  and dated <= " & FormatDateSave(ReportFilters(2), 0, False) & " "
            ' Sorted only by date, so rows for different vouchers on the same date follow no set
            ' order.
            SqlStr = SqlStr & " order by dated"
        End If

        Dim RSec1 As New ADODB.Recordset
        ' The whole result is fetched before the loop, and its RecordCount sizes the progress
        ' percentage.
        RSec1 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

        ' The shared header routine runs first; headers 2 to 4 are then overwritten with the
        ' series, the date range and the voucher kind.
        Call SetHeadingsOfReport(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header2.Text = "Series Name : " & ReportFilters(0)

        ' Dates use the application's own converter when the company date type is CmbValApp, and
        ' otherwise the dd-MM-yyyy format; rows make the same choice.
        If AppGlobals.Comp_CompanyDateType = CmbValApp Then
            Lbl_Header3.Text = "From : " & ConvDateForApp(ReportFilters(1)) & " To : " & ConvDateForApp(ReportFilters(2))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        If ReportFilters(8) = "Purchase" Then
            Lbl_Header4.Text = "QC Status for Purchase"

        ElseIf ReportFilters(8) = "Material Receipt Note" Then
            Lbl_Header4.Text = "QC Status for Material Receipt Note"
        ElseIf ReportFilters(8) = "Stock Journal" Then
            Lbl_Header4.Text = "QC Status for Stock Journal"
        ElseIf ReportFilters(8) = "Stock Transfer" Then
            Lbl_Header4.Text = "QC Status for Stock Transfer"
        ElseIf ReportFilters(8) = "Internal Challan Receipt" Then
            Lbl_Header4.Text = "QC Status for Internal Challan Receipt"
        End If


        ' Progress is the row number over the record count. For example, the 3rd of 12 rows shows
        ' CInt(3/12*100) = 25.
        tmpentercnt = 1
        Do While RSec1.EOF = False

            ' Polled once per record, so a stop raised elsewhere, including by the refresh branch
            ' at the top during DoEvents, takes effect before the next row is added.
            If AppGlobals.reportAbort = True Then Exit Do

            PrgressBar.Value = CInt(tmpentercnt / RSec1.RecordCount * 100)
            tmpentercnt = tmpentercnt + 1


            ' With filter 7 on, a second query runs per record to fetch the first shortage voucher
            ' (qctype 1) and the first rejection voucher (qctype 2) linked back through
            ' ExternalVchCode, each with its date, type and number.
            If ReportFilters(7) = "Y" Then

                'NOTE: SECONDARY SUB QUERY TO GET VCHCODE VCHNO OF OLDERVCHNO
                Dim tmpSelectQuery As String
                tmpSelectQuery = "  select vchcode, (select top 1 dated from tran1 as t where t.ExternalVchCode=tran1.vchcode and qctype=1) as sordated,"
                tmpSelectQuery = tmpSelectQuery & " (select top 1 vchtype from tran1 as t where t.ExternalVchCode=tran1.vchcode and qctype=1)  as sorvchtype,"
                tmpSelectQuery = tmpSelectQuery & "(select top 1 vchno from tran1 as t where t.ExternalVchCode=tran1.vchcode and qctype=1)  as sorvchno,"

                tmpSelectQuery = tmpSelectQuery & "(select top 1 dated from tran1 as t where t.ExternalVchCode=tran1.vchcode and qctype=2) as rejdated,"
                tmpSelectQuery = tmpSelectQuery & " (select top 1 vchtype from tran1 as t where t.ExternalVchCode=tran1.vchcode and qctype=2)  as rejvchtype,"
                tmpSelectQuery = tmpSelectQuery & " (select top 1 vchno from tran1 as t where t.ExternalVchCode=tran1.vchcode and qctype=2)  as rejvchno from tran1 where vchcode=" & RSec1.Fields("Vchcode").Value & "  order by dated"

                Dim rTempSec As New ADODB.Recordset
                rTempSec = QueryExecutor.RunSqlQueryReturn(tmpSelectQuery, 1)

                ' The counter is shared with the outer loop, so it restarts at 1 here and the bar
                ' shows progress through this small result. The outer count then continues from
                ' where this loop left it.
                tmpentercnt = 1
                Do While rTempSec.EOF = False
                    ' An abort here leaves both loops at once by jumping to the shared exit.
                    If AppGlobals.reportAbort = True Then GoTo 1001
                    PrgressBar.Value = CInt(tmpentercnt / rTempSec.RecordCount * 100)
                    tmpentercnt = tmpentercnt + 1

                    ' Values are reset for each row and only overwritten when a field is not null.
                    ' After the loop they therefore hold the last row's values, with 0 meaning no
                    ' linked voucher.
                    Tmplng1 = 0
                    OldVchDate = 0
                    OldVchNo = 0
                    OLdVchType = 0

                    OlderVchDate = 0
                    OlderVchNo = 0
                    OlderVchType = 0

                    If IsDBNull(rTempSec.Fields("sordated").Value) = False Then
                        OldVchDate = rTempSec.Fields("sordated").Value
                    End If
                    If IsDBNull(rTempSec.Fields("sorvchno").Value) = False Then
                        OldVchNo = rTempSec.Fields("sorvchno").Value
                    End If
                    If IsDBNull(rTempSec.Fields("sorvchtype").Value) = False Then
                        OLdVchType = rTempSec.Fields("sorvchtype").Value
                    End If

                    If IsDBNull(rTempSec.Fields("rejdated").Value) = False Then
                        OlderVchDate = rTempSec.Fields("rejdated").Value
                    End If
                    If IsDBNull(rTempSec.Fields("rejvchno").Value) = False Then
                        OlderVchNo = rTempSec.Fields("rejvchno").Value
                    End If
                    If IsDBNull(rTempSec.Fields("rejvchtype").Value) = False Then
                        OlderVchType = rTempSec.Fields("rejvchtype").Value
                    End If

                    rTempSec.MoveNext()
                Loop

            End If

            ' Only cells 0 to 16 are cleared, which covers every position a row can fill.
            TmpHeading(0) = "" : TmpHeading(1) = "" : TmpHeading(2) = "" : TmpHeading(3) = "" : TmpHeading(4) = "" : TmpHeading(5) = ""
            TmpHeading(6) = "" : TmpHeading(7) = "" : TmpHeading(8) = "" : TmpHeading(9) = "" : TmpHeading(10) = "" : TmpHeading(11) = ""
            TmpHeading(12) = "" : TmpHeading(13) = "" : TmpHeading(14) = "" : TmpHeading(15) = "" : TmpHeading(16) = ""

            ' Tmplng1 is the running cell index; each filled cell advances it by one, so the cells
            ' line up with the columns added above.
            Tmplng1 = 0

            ' The first line of a voucher gets its date, series, number and optional party and
            ' material centre; later lines of the same voucher get blanks in those cells. Example:
            ' voucher 501 with three item lines shows its details once, followed by two rows whose
            ' leading cells are empty.
            If LastTmpVchcode <> RSec1.Fields("vchcode").Value Then

                If AppGlobals.Comp_CompanyDateType = CmbValApp Then
                    TmpHeading(Tmplng1) = ConvDateForApp(RSec1.Fields("dated").Value)
                Else
                    TmpHeading(Tmplng1) = Format(RSec1.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Tmplng1 = Tmplng1 + 1
                TmpHeading(Tmplng1) = MasterFunctions.MasterCode2Name(RSec1.Fields("SeriesCode").Value)
                Tmplng1 = Tmplng1 + 1
                TmpHeading(Tmplng1) = Trim(RSec1.Fields("vchno").Value)
                Tmplng1 = Tmplng1 + 1

                If ReportFilters(8) = "Purchase" Or ReportFilters(8) = "Material Receipt Note" Then
                    If IsDBNull(RSec1.Fields("pname").Value) = False Then
                        TmpHeading(Tmplng1) = RSec1.Fields("pname").Value
                        Tmplng1 = Tmplng1 + 1
                    Else
                        TmpHeading(Tmplng1) = ""
                        Tmplng1 = Tmplng1 + 1
                    End If
                End If

                If ReportFilters(5) = "Y" Then
                    ' A null material centre still advances the index, leaving that cell empty.
                    If IsDBNull(RSec1.Fields("mcname").Value) = False Then TmpHeading(Tmplng1) = RSec1.Fields("mcname").Value
                    Tmplng1 = Tmplng1 + 1
                End If
            Else
                ' These blank cells keep the later item cells in their own columns; the material
                ' centre blank is a single space.
                TmpHeading(Tmplng1) = ""
                Tmplng1 = Tmplng1 + 1
                TmpHeading(Tmplng1) = ""
                Tmplng1 = Tmplng1 + 1
                TmpHeading(Tmplng1) = ""
                Tmplng1 = Tmplng1 + 1

                If ReportFilters(8) = "Purchase" Or ReportFilters(8) = "Material Receipt Note" Then
                    TmpHeading(Tmplng1) = ""
                    Tmplng1 = Tmplng1 + 1
                End If

                If ReportFilters(5) = "Y" Then
                    TmpHeading(Tmplng1) = " "
                    Tmplng1 = Tmplng1 + 1
                End If
            End If

            ' Item mode adds the name, quantity and unit. The quantity is summed into
            ' Throw_Total_Footer at the same index as its column, starting from 0 when that slot
            ' is blank. For example, this is index 6 for Purchase with a material centre column.
            If ReportFilters(6) = "Y" Then
                TmpHeading(Tmplng1) = RSec1.Fields("iname").Value
                Tmplng1 = Tmplng1 + 1
                TmpHeading(Tmplng1) = Compress_Qty3(RSec1.Fields("v145").Value, 2)
                If Len(Trim(Throw_Total_Footer(Tmplng1))) = 0 Then Throw_Total_Footer(Tmplng1) = 0
                Throw_Total_Footer(Tmplng1) = Compress_Qty3(CDbl(Throw_Total_Footer(Tmplng1)) + CDbl(RSec1.Fields("v145").Value), 2)
                Tmplng1 = Tmplng1 + 1
                TmpHeading(Tmplng1) = RSec1.Fields("Unit").Value
                Tmplng1 = Tmplng1 + 1
            End If


            ' Status is written only on a voucher's first row: a qcEnable of 0 gives Not Required;
            ' otherwise a VchQCItems row gives Done, and no such row gives Pending.
            If (LastTmpVchcode <> RSec1.Fields("vchcode").Value) Then
                If RSec1.Fields("qcEnable").Value = 0 Then
                    TmpHeading(Tmplng1) = "Not Required"
                    Tmplng1 = Tmplng1 + 1
                ElseIf RSec1.Fields("qcEnable").Value <> 0 Then
                    If IsDBNull(RSec1.Fields("penDone").Value) = False Then
                        TmpHeading(Tmplng1) = "Done"
                        Tmplng1 = Tmplng1 + 1

                    Else
                        TmpHeading(Tmplng1) = "Pending"
                        Tmplng1 = Tmplng1 + 1
                    End If
                End If
            End If

            ' Updated only after the status test, so that test compares against the previous row's
            ' voucher.
            LastTmpVchcode = RSec1.Fields("vchcode").Value

            ' The shortage and rejection cells are also written only on a voucher's first row,
            ' each as date;number;type short name, or empty when the type is 0. With filter 7 off,
            ' the voucher fields keep their zero defaults, so both strings stay empty.
            If Tmplng1Lng1 <> RSec1.Fields("vchcode").Value Then
                tmpstr = ""
                tmpstr1 = ""
                If OLdVchType <> 0 Then
                    tmpstr = tmpstr & OldVchDate
                    tmpstr = tmpstr & ";" & OldVchNo
                    tmpstr = tmpstr & ";" & MasterFunctions.Vchtype2ShortName(OLdVchType)
                End If
                If OlderVchType <> 0 Then
                    tmpstr1 = tmpstr1 & OlderVchDate
                    tmpstr1 = tmpstr1 & ";" & Trim(OlderVchNo)
                    tmpstr1 = tmpstr1 & ";" & MasterFunctions.Vchtype2ShortName(OlderVchType)
                End If

                TmpHeading(Tmplng1) = tmpstr
                Tmplng1 = Tmplng1 + 1
                TmpHeading(Tmplng1) = tmpstr1
                Tmplng1 = Tmplng1 + 1
            Else
                tmpstr = ""
                tmpstr1 = ""
            End If
            ' Tracks the voucher for the next row's shortage and rejection test, independently of
            ' LastTmpVchcode.
            Tmplng1Lng1 = RSec1.Fields("vchcode").Value

            ' The first string becomes the item text and the rest become its sub-items, in column
            ' order.
            Item = New ListViewItem(TmpHeading)

            ' The Tag holds vchcode;seriescode;vchtype;qcEnable; with a trailing semicolon, where
            ' vchtype comes from the chosen voucher kind rather than from the record.
            If ReportFilters(8) = "Purchase" Then
                Item.Tag = RSec1.Fields("Vchcode").Value & ";" & RSec1.Fields("SeriesCode").Value & ";" & VchType.Purchase & ";" & RSec1.Fields("qcEnable").Value & ";"
            ElseIf ReportFilters(8) = "Material Receipt Note" Then
                Item.Tag = RSec1.Fields("Vchcode").Value & ";" & RSec1.Fields("SeriesCode").Value & ";" & VchType.BChallan & ";" & RSec1.Fields("qcEnable").Value & ";"
            ElseIf ReportFilters(8) = "Stock Journal" Then
                Item.Tag = RSec1.Fields("Vchcode").Value & ";" & RSec1.Fields("SeriesCode").Value & ";" & VchType.StockJournal & ";" & RSec1.Fields("qcEnable").Value & ";"
            ElseIf ReportFilters(8) = "Stock Transfer" Then
                Item.Tag = RSec1.Fields("Vchcode").Value & ";" & RSec1.Fields("SeriesCode").Value & ";" & VchType.StockTransfer & ";" & RSec1.Fields("qcEnable").Value & ";"
            ElseIf ReportFilters(8) = "Internal Challan Receipt" Then
                Item.Tag = RSec1.Fields("Vchcode").Value & ";" & RSec1.Fields("SeriesCode").Value & ";" & VchType.InterStockTransfer & ";" & RSec1.Fields("qcEnable").Value & ";"
            End If
            MastList.Items.Add(Item)

            RSec1.MoveNext()

        Loop


1001:
        ' Reached both when the loop ends and by every abort jump, so the flags are set and the
        ' bar hidden on all paths; DoEvents lets the form repaint.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub
End Class
