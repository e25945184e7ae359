' Builds a BOM-based production variance report in a ListView: it reads production vouchers in a
' date range and, under each voucher, lists the finished item it generated and each BOM line,
' comparing actual quantities with quantities scaled from the BOM. One method does all the work,
' driven by the string flags in ReportFilters, and it writes running column totals into the
' caller's Throw_Total_Footer array. The header labels and columns are set up first. The order of
' the columns fixed there must match the order in which each row's string array is filled, because
' ListViewItem cells map to columns by position. AppGlobals.reportAbort stops the row loops
' whenever it is True, and the method sets it True, with AppGlobals.tmpentercnt, when the report
' ends.
Option Strict Off
Option Explicit On
Partial Public Class ProdRepModule


    ''' <summary>
    ''' All parameters are ByRef, so label text, the list, the footer totals and ReportReload change
    ''' in the caller. ReportFilters is read by index: 0 is "ALL" or "ONE", 1 is the BOM name used
    ''' with "ONE", 2 and 3 are the from and to dates, and 4 is a series name or "--All Series--".
    ''' Indices 5, 6 and 7 are "Y" to add the Variance(%) column, the Price and Amount columns, and
    ''' the optional-field columns.
    ''' </summary>
    Public Sub LoadProductionVariance(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts voucher rows only, to drive the progress bar; it starts at 1 for the first row.
        Dim ReportRowCounter As Long
        Dim udtOptionalWindows As ConfigurationInfo.udtVoucherSeriesConfig
        ' Once an earlier call has set ReportReload True, a call with the refresh box checked only
        ' marks the report as finished and returns, leaving the list as it stands. A first call
        ' goes past this check and sets ReportReload further down.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False : Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Each flag turns on one optional-field column, Op1 to Op20. All twenty stay False unless
        ' filter 7 is "Y".
        Dim i1_, i2_, i3_, i4_, i5_, i6_, i7_, i8_, i9_, i10_, i11_, i12_, i13_, i14_, i15_, i16_, i17_, i18_, i19_, i20_ As Boolean
        If ReportFilters(7) = "Y" Then
            ' With all series selected, no single series configuration applies, so all twenty
            ' columns are shown. Otherwise the configuration of the chosen series decides how many
            ' are shown.
            If ReportFilters(4) = "--All Series--" Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True : i14_ = True : i15_ = True : i16_ = True : i17_ = True : i18_ = True : i19_ = True : i20_ = True
            Else
                ' The series name is turned into its code for the production variance voucher
                ' type, and that series' optional-window configuration is loaded.
                udtOptionalWindows = objSeriesConfigService.LoadVoucherSeriesConfig(objMasterService.MasterSeriesName2Code(CStr(ReportFilters(4)), VoucherType.ProductionVariance), "OptionalWindow", 0)
            End If
            ' An OptFld of N turns on the first N flags; for example, 3 turns on i1_, i2_ and i3_.
            ' Any value outside 1 to 20 leaves every flag off. The chain only ever sets flags
            ' True, so when all series are selected it changes nothing.
            If udtOptionalWindows.OptFld = 1 Then
                i1_ = True
            ElseIf udtOptionalWindows.OptFld = 2 Then
                i1_ = True : i2_ = True
            ElseIf udtOptionalWindows.OptFld = 3 Then
                i1_ = True : i2_ = True : i3_ = True
            ElseIf udtOptionalWindows.OptFld = 4 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True
            ElseIf udtOptionalWindows.OptFld = 5 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True
            ElseIf udtOptionalWindows.OptFld = 6 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True
            ElseIf udtOptionalWindows.OptFld = 7 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True
            ElseIf udtOptionalWindows.OptFld = 8 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True
            ElseIf udtOptionalWindows.OptFld = 9 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True
            ElseIf udtOptionalWindows.OptFld = 10 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True
            ElseIf udtOptionalWindows.OptFld = 11 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True
            ElseIf udtOptionalWindows.OptFld = 12 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True
            ElseIf udtOptionalWindows.OptFld = 13 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True
            ElseIf udtOptionalWindows.OptFld = 14 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True : i14_ = True
            ElseIf udtOptionalWindows.OptFld = 15 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True : i14_ = True : i15_ = True
            ElseIf udtOptionalWindows.OptFld = 16 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True : i14_ = True : i15_ = True : i16_ = True
            ElseIf udtOptionalWindows.OptFld = 17 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True : i14_ = True : i15_ = True : i16_ = True : i17_ = True
            ElseIf udtOptionalWindows.OptFld = 18 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True : i14_ = True : i15_ = True : i16_ = True : i17_ = True : i18_ = True
            ElseIf udtOptionalWindows.OptFld = 19 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True : i14_ = True : i15_ = True : i16_ = True : i17_ = True : i18_ = True : i19_ = True
            ElseIf udtOptionalWindows.OptFld = 20 Then
                i1_ = True : i2_ = True : i3_ = True : i4_ = True : i5_ = True : i6_ = True : i7_ = True : i8_ = True : i9_ = True : i10_ = True : i11_ = True : i12_ = True : i13_ = True : i14_ = True : i15_ = True : i16_ = True : i17_ = True : i18_ = True : i19_ = True : i20_ = True
            End If
        End If
        ' Set before any rows are read, so the next call with the refresh box checked takes the
        ' early return at the top.
        ReportReload = True
        LableHading.Text = "Production Variance (BOM Based)"
        ' Items and columns are cleared first, so a repeated call does not stack a second set of
        ' columns onto the first.
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        Call SetReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Column indexes: 0 Date, 1 VchNo., 2 BOM/Item Name, 3 Unit, 4 BOM Qty., 5 Qty. Generated,
        ' 6 Qty. Consumed, 7 Qty. As Per BOM. Price and Amount take 8 and 9 when filter 6 is "Y",
        ' which puts Variance at 8 or 10. Variance(%) comes next, then the optional fields. Every
        ' strArr fill below walks these same positions with i.
        MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("VchNo.", 100, Windows.Forms.HorizontalAlignment.Center)
        MastList.Columns.Add("BOM/Item Name", 150, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, Windows.Forms.HorizontalAlignment.Left)
        MastList.Columns.Add("BOM Qty.", 100, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Generated", 100, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Consumed", 100, Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. As Per BOM", 100, Windows.Forms.HorizontalAlignment.Right)
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Price", 100, Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, Windows.Forms.HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Variance", 100, Windows.Forms.HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Variance(%)", 100, Windows.Forms.HorizontalAlignment.Right)
        ' With all series selected the headers are generic. Otherwise flag k takes its header from
        ' entry k-1 of the loaded configuration's udtMasterOptionalFld.
        If ReportFilters(4) = "--All Series--" Then
            If i1_ = True Then MastList.Columns.Add("Op1", 100, Windows.Forms.HorizontalAlignment.Left)
            If i2_ = True Then MastList.Columns.Add("Op2", 100, Windows.Forms.HorizontalAlignment.Left)
            If i3_ = True Then MastList.Columns.Add("Op3", 100, Windows.Forms.HorizontalAlignment.Left)
            If i4_ = True Then MastList.Columns.Add("Op4", 100, Windows.Forms.HorizontalAlignment.Left)
            If i5_ = True Then MastList.Columns.Add("Op5", 100, Windows.Forms.HorizontalAlignment.Left)
            If i6_ = True Then MastList.Columns.Add("Op6", 100, Windows.Forms.HorizontalAlignment.Left)
            If i7_ = True Then MastList.Columns.Add("Op7", 100, Windows.Forms.HorizontalAlignment.Left)
            If i8_ = True Then MastList.Columns.Add("Op8", 100, Windows.Forms.HorizontalAlignment.Left)
            If i9_ = True Then MastList.Columns.Add("Op9", 100, Windows.Forms.HorizontalAlignment.Left)
            If i10_ = True Then MastList.Columns.Add("Op10", 100, Windows.Forms.HorizontalAlignment.Left)
            If i11_ = True Then MastList.Columns.Add("Op11", 100, Windows.Forms.HorizontalAlignment.Left)
            If i12_ = True Then MastList.Columns.Add("Op12", 100, Windows.Forms.HorizontalAlignment.Left)
            If i13_ = True Then MastList.Columns.Add("Op13", 100, Windows.Forms.HorizontalAlignment.Left)
            If i14_ = True Then MastList.Columns.Add("Op14", 100, Windows.Forms.HorizontalAlignment.Left)
            If i15_ = True Then MastList.Columns.Add("Op15", 100, Windows.Forms.HorizontalAlignment.Left)
            If i16_ = True Then MastList.Columns.Add("Op16", 100, Windows.Forms.HorizontalAlignment.Left)
            If i17_ = True Then MastList.Columns.Add("Op17", 100, Windows.Forms.HorizontalAlignment.Left)
            If i18_ = True Then MastList.Columns.Add("Op18", 100, Windows.Forms.HorizontalAlignment.Left)
            If i19_ = True Then MastList.Columns.Add("Op19", 100, Windows.Forms.HorizontalAlignment.Left)
            If i20_ = True Then MastList.Columns.Add("Op20", 100, Windows.Forms.HorizontalAlignment.Left)
        Else
            If i1_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(0).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i2_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(1).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i3_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(2).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i4_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(3).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i5_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(4).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i6_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(5).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i7_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(6).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i8_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(7).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i9_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(8).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i10_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(9).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i11_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(10).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i12_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(11).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i13_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(12).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i14_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(13).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i15_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(14).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i16_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(15).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i17_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(16).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i18_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(17).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i19_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(18).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
            If i20_ = True Then MastList.Columns.Add(udtOptionalWindows.udtMasterOptionalFld(19).Caption, 100, Windows.Forms.HorizontalAlignment.Left)
        End If

        ' Details view is what makes the added columns and subitems visible.
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call SetListViewHeaderFont("ProductionVariance", MastList)
        ' If filter 0 is neither "ALL" nor "ONE", Lbl_Header2 keeps whatever SetReportHeader left
        ' in it.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "BOM/Process BOM  :  ALL "
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "BOM/Process BOM : " & ReportFilters(1)
        End If
        Lbl_Header4.Text = "Series Name : " & ReportFilters(4)
        ' Companies on AD dates get GetADDate text. Others get the dates as day-month-year with
        ' two-digit day and month.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
            Lbl_Header5.Text = "Date From : " + GetADDate(ReportFilters(2)) + " To : " + GetADDate(ReportFilters(3))
        Else
            Lbl_Header5.Text = "Date From : " + Format(CDate(ReportFilters(2)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        ' Holds 41 cells, indexes 0 to 40, and is reused for every row. It is fully blanked before
        ' each fill, so no value from the previous row leaks into an unused column. Forty-one
        ' cells cover the twelve fixed columns plus twenty optional ones.
        Dim strArr(40) As String
        Dim Item As System.Windows.Forms.ListViewItem
        Dim i As Double
        Dim Ival_Iname As String = "", Ival_Uname As String = ""
        ' Working values for one component or product row. They are reset at the start of each
        ' inner-loop row.
        Dim Ival_BomQty As Double = 0, Ival_GenQty1 As Double = 0, Ival_GenAmt As Double = 0, Ival_ConsumedQty1 As Double = 0, Ival_ConsumedAmt1 As Double = 0, Ival_ConsumedQty As Double = 0, Ival_GenQty As Double = 0, Ival_VariQty As Double = 0, Ival_VariPer As Double = 0
        Dim IColNo As Integer
        ' Sums the base quantity that each row's variance percentage is divided by. It feeds the
        ' grand-total percentage after the loop.
        Dim Itotalvariance As Double
        Dim Query As String
        ' There are two query shapes. In the multi-BOM one, the BOM code, quantity and unit come
        ' from MultiProdBOM joined on vchcode, with bomcode aliased as v35 so the code below reads
        ' the same field names. Otherwise they come from the tran1 columns v35, v36 and v37. Both
        ' shapes keep only vchtype 6.
        If udtCompanyFeatures.udtInvManufFeatureDet.EnableMultiBomProduction = True Then
            Query = "  select dated,vchno,bomcode as v35,tran1.vchcode,seriescode,vchtype,"
            Query = Query & "  (select name from master1 as m where m.code=MultiProdBOM.bomcode) as bomname,MultiProdBOM.qty as qty,"
            Query = Query & "   (select top 1 v1 from tran2 as t where t.vchcode=tran1.vchcode and trantype=1) as qty1,"
            ' Because this is a left join, a voucher with no MultiProdBOM row still comes back,
            ' with null BOM name, qty and unit. The group by below merges rows that repeat the
            ' same voucher, BOM, quantity and unit.
            Query = Query & "  (select name from master1 as m where m.code=MultiProdBOM.unit) as munit from tran1 left join MultiProdBOM  on (tran1.vchcode= MultiProdBOM.vchcode) where vchtype=6 "
            ' The BOM name is turned into its master code (looked up as the Dept minor type), and
            ' that number is appended to the SQL text.
            If ReportFilters(0) = "ONE" Then Query = Query & " and MultiProdBOM.bomcode = " & objMasterService.MasterName2Code(CStr(ReportFilters(1)), MasterMinorType.Dept, 0)
            ' Both date bounds are inclusive and are formatted for the database by getDateForDB.
            Query = Query & "  and dated >= " & getDateForDB(CDate(ReportFilters(2)), 0, False)
            Query = Query & "  and dated <= " & getDateForDB(CDate(ReportFilters(3)), 0, False)
            Query = Query & "  "
            If ReportFilters(4) = "--All Series--" Then
                Query = Query & " "
            Else
                ' Only vouchers of the chosen series are kept; the name is turned into its code
                ' first.
                Query = Query & " and seriescode = " & objMasterService.MasterSeriesName2Code(CStr(ReportFilters(4)), VoucherType.ProductionVariance) & "  "
            End If
            Query = Query & "     group by tran1.vchcode, bomcode, dated , vchno , seriescode , vchtype, MultiProdBOM.qty , MultiProdBOM.unit"
        Else
            Query = "  select dated,vchno,v35,vchcode,seriescode,vchtype,"
            Query = Query & "  (select name from master1 as m where m.code=tran1.v35) as bomname,v36 as qty,"
            Query = Query & "   (select top 1 v1 from tran2 as t where t.vchcode=tran1.vchcode and trantype=1) as qty1,"
            Query = Query & "  (select name from master1 as m where m.code=tran1.v37) as munit from tran1 where vchtype=6 "
            If ReportFilters(0) = "ONE" Then Query = Query & " and v35 = " & objMasterService.MasterName2Code(CStr(ReportFilters(1)), MasterMinorType.Dept, 0)
            Query = Query & "  and dated >= " & getDateForDB(CDate(ReportFilters(2)), 0, False)
            Query = Query & "  and dated <= " & getDateForDB(CDate(ReportFilters(3)), 0, False)
            Query = Query & "  "
            If ReportFilters(4) = "--All Series--" Then
                Query = Query & " "
            Else
                Query = Query & " and seriescode = " & objMasterService.MasterSeriesName2Code(CStr(ReportFilters(4)), VoucherType.ProductionVariance) & "  "
            End If
        End If
        ' Vouchers come out by date, then by voucher number within a date.
        Query = Query & " order by dated,vchno"
        Dim rs As New ADODB.Recordset
        rs = objExecuteQuery.RunSqlQueryReturn(Query, 1)
        ReportRowCounter = 1
        Dim rs32 As New ADODB.Recordset
        Dim ItotalvarianceDouble As Double = 0.0
        ' A count of zero skips the listing, and so does the -1 that ADO returns when the count is
        ' unknown. In both cases the method goes straight to closing and marking the report
        ' finished.
        If rs.RecordCount > 0 Then
            Do While Not rs.EOF
                ' Checked once per voucher, so setting reportAbort from outside stops the report
                ' between rows. The recordset is closed and the method returns, leaving the
                ' progress bar and flags as they are.
                If AppGlobals.reportAbort = True Then rs.Close() : Exit Sub
                ' Percentage of vouchers reached so far. With 3 vouchers this gives 33.3, 66.7 and
                ' 100, which become 33, 67 and 100 when assigned to the integer Value.
                PrgressBar.Value = ReportRowCounter / rs.RecordCount * 100 : ReportRowCounter = ReportRowCounter + 1
                strArr(0) = "" : strArr(1) = "" : strArr(2) = "" : strArr(3) = "" : strArr(4) = "" : strArr(5) = "" : strArr(6) = "" : strArr(7) = "" : strArr(8) = "" : strArr(9) = "" : strArr(10) = "" : strArr(11) = "" : strArr(12) = "" : strArr(13) = "" : strArr(14) = "" : strArr(15) = ""
                For k As Integer = 16 To 40 : strArr(k) = "" : Next
                i = 0
                If AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD Then
                    strArr(i) = GetADDate(rs.Fields("dated").Value)
                Else
                    strArr(i) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                i = i + 1
                strArr(i) = Trim(rs.Fields("vchno").Value)
                i = i + 1
                ' A null BOM name or unit leaves that cell blank rather than failing.
                If Not IsDBNull(rs.Fields("bomname").Value) Then strArr(i) = rs.Fields("bomname").Value
                i = i + 1
                If Not IsDBNull(rs.Fields("munit").Value) Then strArr(i) = rs.Fields("munit").Value
                i = i + 1
                ' The voucher's production quantity becomes the base for every row below it. It is
                ' reset to 0 so that a null qty leaves a zero base rather than the previous
                ' voucher's value.
                ItotalvarianceDouble = 0
                If Not IsDBNull(rs.Fields("qty").Value) Then
                    strArr(i) = FormatDecimal(rs.Fields("qty").Value, 2)
                    ItotalvarianceDouble = rs.Fields("qty").Value
                    ' Footer pattern used throughout: a blank total is treated as 0, the row's
                    ' value is added, and the sum is stored back as text with two decimals. Here
                    ' it is column 4.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + rs.Fields("qty").Value, 2)
                End If
                ' The voucher row leaves the Generated, Consumed and As Per BOM cells empty; only
                ' the rows beneath it fill those.
                i = i + 1
                strArr(i) = ""
                i = i + 1
                strArr(i) = ""
                i = i + 1
                strArr(i) = ""
                i = i + 1
                If ReportFilters(6) = "Y" Then
                    strArr(i) = ""
                    i = i + 1
                    strArr(i) = ""
                    i = i + 1
                End If
                strArr(i) = ""
                i = i + 1
                If ReportFilters(5) = "Y" Then
                    strArr(i) = ""
                    ' Remembers the Variance(%) index for the grand-total step. It lands on the
                    ' same column that the component rows set.
                    IColNo = i
                    i = i + 1
                End If
                ' Optional-field values come from this voucher's vchotherinfo row. Each flagged
                ' opN code is turned into its display name, in the same order as the columns. If
                ' there is no row, those cells stay blank.
                If ReportFilters(7) = "Y" Then
                    Query = "select * from vchotherinfo where vchcode=" & rs.Fields("vchcode").Value & ""
                    Dim rs_optfld As New ADODB.Recordset
                    rs_optfld = objExecuteQuery.RunSqlQueryReturn(Query, 1)
                    If rs_optfld.RecordCount > 0 Then
                        If i1_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op1").Value) : i = i + 1
                        End If
                        If i2_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op2").Value) : i = i + 1
                        End If
                        If i3_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op3").Value) : i = i + 1
                        End If
                        If i4_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op4").Value) : i = i + 1
                        End If
                        If i5_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op5").Value) : i = i + 1
                        End If
                        If i6_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op6").Value) : i = i + 1
                        End If
                        If i7_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op7").Value) : i = i + 1
                        End If
                        If i8_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op8").Value) : i = i + 1
                        End If
                        If i9_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op9").Value) : i = i + 1
                        End If
                        If i10_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op10").Value) : i = i + 1
                        End If
                        If i11_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op11").Value) : i = i + 1
                        End If
                        If i12_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op12").Value) : i = i + 1
                        End If
                        If i13_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op13").Value) : i = i + 1
                        End If
                        If i14_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op14").Value) : i = i + 1
                        End If
                        If i15_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op15").Value) : i = i + 1
                        End If
                        If i16_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op16").Value) : i = i + 1
                        End If
                        If i17_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op17").Value) : i = i + 1
                        End If
                        If i18_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op18").Value) : i = i + 1
                        End If
                        If i19_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op19").Value) : i = i + 1
                        End If
                        If i20_ = True Then
                            strArr(i) = objMasterService.MasterOptFldCode2Name(rs_optfld.Fields("op20").Value) : i = i + 1
                        End If
                    End If
                    rs_optfld.Close()
                End If
                ' The Tag is "vchcode;seriescode;vchtype;", the same on every row of a voucher's
                ' group, so any row in the group points back to its voucher.
                Item = New System.Windows.Forms.ListViewItem(strArr)
                Item.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                MastList.Items.Add(Item)
                Query = ""
                ' This first sub-query reads the BOM's own master1 row, where v1 is the produced
                ' item and v2 its unit. It sums quantity (v145) and amount (v151) over this
                ' voucher's tran2 lines for that item with srno below 1000.
                Query = " SELECT v1,v2,(select m1.name from master1 as m1 where m1.code=master1.v1) as Iname  "
                Query = Query & " ,(select m1.name from master1 as m1 where m1.code=master1.v2) as Uname  "
                Query = Query & " ,(select sum(v145) from tran2 where mastercode1=master1.v1 and vchcode=" & rs.Fields("vchcode").Value & " and srno<1000) as GenQty "
                Query = Query & " ,(select sum(v151) from tran2 where mastercode1=master1.v1 and vchcode=" & rs.Fields("vchcode").Value & " and srno<1000) as GenAmt "
                Query = Query & " from master1 where   code=" & rs.Fields("v35").Value & ""
                rs32 = objExecuteQuery.RunSqlQueryReturn(Query, 1)
                Do While Not rs32.EOF
                    If AppGlobals.reportAbort = True Then rs32.Close() : rs.Close() : Exit Sub
                    strArr(0) = "" : strArr(1) = "" : strArr(2) = "" : strArr(3) = "" : strArr(4) = "" : strArr(5) = "" : strArr(6) = "" : strArr(7) = "" : strArr(8) = "" : strArr(9) = "" : strArr(10) = "" : strArr(11) = "" : strArr(12) = "" : strArr(13) = "" : strArr(14) = "" : strArr(15) = ""
                    For k As Integer = 16 To 40 : strArr(k) = "" : Next
                    i = 0
                    Ival_Iname = "" : Ival_Uname = "" : Ival_BomQty = 0 : Ival_GenQty1 = 0 : Ival_GenAmt = 0 : Ival_ConsumedQty1 = 0 : Ival_ConsumedQty = 0 : Ival_VariQty = 0 : Ival_VariPer = 0
                    If Not IsDBNull(rs32.Fields("Iname").Value) Then Ival_Iname = rs32.Fields("Iname").Value
                    If Not IsDBNull(rs32.Fields("Uname").Value) Then Ival_Uname = rs32.Fields("Uname").Value
                    If Not IsDBNull(rs32.Fields("GenQty").Value) Then Ival_GenQty1 = rs32.Fields("GenQty").Value
                    If Not IsDBNull(rs32.Fields("GenAmt").Value) Then Ival_GenAmt = rs32.Fields("GenAmt").Value
                    ' Generated minus the voucher's production quantity. For example, 12 generated
                    ' against 10 planned gives a variance of 2.
                    Ival_VariQty = Ival_GenQty1 - ItotalvarianceDouble

                    strArr(i) = ""
                    i = i + 1
                    strArr(i) = ""
                    i = i + 1
                    strArr(i) = Ival_Iname
                    i = i + 1
                    strArr(i) = Ival_Uname
                    i = i + 1
                    strArr(i) = ""
                    i = i + 1
                    ' Actual generated quantity goes in column 5 and is added to that column's
                    ' total.
                    strArr(i) = FormatDecimal(Ival_GenQty1, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Ival_GenQty1, 2)
                    i = i + 1
                    strArr(i) = ""
                    i = i + 1
                    strArr(i) = ""
                    i = i + 1
                    If ReportFilters(6) = "Y" Then
                        ' Unit price is the generated amount divided by the generated quantity.
                        ' Amount is not added to a footer on this row.
                        strArr(i) = FormatDecimal(Ival_GenAmt / Ival_GenQty1, 2)
                        i = i + 1
                        strArr(i) = FormatDecimal(Ival_GenAmt, 2)
                        i = i + 1
                    End If
                    strArr(i) = FormatDecimal(Ival_VariQty, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    ' This total is summed as a number and is not re-formatted to two decimals,
                    ' unlike the other footers.
                    Throw_Total_Footer(i) = CDbl(Throw_Total_Footer(i)) + CDbl(FormatDecimal(Ival_VariQty, 2))
                    i = i + 1
                    If ReportFilters(5) = "Y" Then
                        ' Shown as an absolute percentage of the voucher quantity; in the example
                        ' above, 2 / 10 × 100 = 20%. The voucher quantity is added to the
                        ' percentage base.
                        Ival_VariPer = (Ival_VariQty / ItotalvarianceDouble) * 100
                        If Ival_VariPer < 0 Then Ival_VariPer = Ival_VariPer * -1
                        strArr(i) = FormatDecimal(Ival_VariPer, 2) & "%"
                        Itotalvariance = Itotalvariance + ItotalvarianceDouble
                        i = i + 1
                    End If
                    Item = New System.Windows.Forms.ListViewItem(strArr)
                    ' Over-production shows green and under-production red. An exact match keeps
                    ' the default colour.
                    If Ival_VariQty > 0 Then
                        Item.ForeColor = Drawing.Color.Green
                    ElseIf Ival_VariQty < 0 Then
                        Item.ForeColor = Drawing.Color.Red
                    End If
                    Item.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item)
                    rs32.MoveNext()
                Loop
                rs32.Close()
                ' This second sub-query lists the BOM's lines, leaving out type 3, in
                ' component-code order. bomqty is the BOM's own v5. bomconsumed_qty and
                ' bomgenerted_qty sum the BOM line quantities of type 1 and type 2 for that
                ' component. The actual figures come from this voucher's tran2 lines: srno above
                ' 1000 for consumed, below 1000 for generated.
                Query = " select * from  (select BomCode,ItemProduce,srno,mastercode,type,"
                Query = Query & "  (select v5 from master1 where code=BomMaster.BomCode) as bomqty,"
                Query = Query & "  (select top 1 vchcode from tran1 as t where t.v35=BomMaster.BomCode) as tempcode,"
                Query = Query & "  (select top 1 vchtype from tran1 as t where t.v35=BomMaster.BomCode) as tempvchtype,"
                Query = Query & "  (select top 1 seriescode from tran1 as t where t.v35=BomMaster.BomCode) as tempser,"
                Query = Query & "  (select sum(qty) from BomMaster as b where b.MasterCode=BomMaster.MasterCode and b.type=1 and b.BomCode=BomMaster.BomCode) as bomconsumed_qty,"
                Query = Query & "  (select sum(qty) from BomMaster as b where b.MasterCode=BomMaster.MasterCode and b.type=2 and b.BomCode=BomMaster.BomCode) as bomgenerted_qty,"
                Query = Query & "  (select name from master1 as m where m.code=BomMaster.MasterCode) as itemname,"
                Query = Query & "  (select name from master1 as m where m.code=BomMaster.unit) as bomunit,"
                Query = Query & "  (select sum(v145) from tran2 where vchcode= " & rs.Fields("vchcode").Value & " and mastercode1=BomMaster.mastercode and srno > 1000) as consumed_qty,"
                Query = Query & "  (select sum(v151) from tran2 where vchcode= " & rs.Fields("vchcode").Value & " and mastercode1=BomMaster.mastercode and srno > 1000) as consumed_amt, "
                Query = Query & "  (select sum(v145) from tran2 where vchcode= " & rs.Fields("vchcode").Value & " and mastercode1=BomMaster.mastercode and srno < 1000) as gen_qty "
                Query = Query & "  from BomMaster where not type = 3  and  BomCode=" & rs.Fields("v35").Value & ") as v order by v.MasterCode"
                rs32 = objExecuteQuery.RunSqlQueryReturn(Query, 1)
                Do While Not rs32.EOF
                    If AppGlobals.reportAbort = True Then rs32.Close() : rs.Close() : Exit Sub
                    strArr(0) = "" : strArr(1) = "" : strArr(2) = "" : strArr(3) = "" : strArr(4) = "" : strArr(5) = "" : strArr(6) = "" : strArr(7) = "" : strArr(8) = "" : strArr(9) = "" : strArr(10) = "" : strArr(11) = "" : strArr(12) = "" : strArr(13) = "" : strArr(14) = "" : strArr(15) = ""
                    For k As Integer = 16 To 40 : strArr(k) = "" : Next
                    i = 0
                    Ival_Iname = "" : Ival_Uname = "" : Ival_BomQty = 0 : Ival_GenQty1 = 0 : Ival_ConsumedQty1 = 0 : Ival_ConsumedAmt1 = 0 : Ival_ConsumedQty = 0 : Ival_VariQty = 0 : Ival_GenQty = 0
                    If Not IsDBNull(rs32.Fields("itemname").Value) Then Ival_Iname = rs32.Fields("itemname").Value
                    If Not IsDBNull(rs32.Fields("bomunit").Value) Then Ival_Uname = rs32.Fields("bomunit").Value
                    If Not IsDBNull(rs32.Fields("bomqty").Value) Then Ival_BomQty = rs32.Fields("bomqty").Value
                    If Not IsDBNull(rs32.Fields("gen_qty").Value) Then Ival_GenQty1 = rs32.Fields("gen_qty").Value
                    ' The sign of the summed consumed quantity is flipped before it is shown and
                    ' compared.
                    If Not IsDBNull(rs32.Fields("consumed_qty").Value) Then Ival_ConsumedQty1 = rs32.Fields("consumed_qty").Value * -1
                    If Not IsDBNull(rs32.Fields("consumed_amt").Value) Then Ival_ConsumedAmt1 = rs32.Fields("consumed_amt").Value
                    If Not IsDBNull(rs32.Fields("bomconsumed_qty").Value) Then Ival_ConsumedQty = rs32.Fields("bomconsumed_qty").Value
                    If Not IsDBNull(rs32.Fields("bomgenerted_qty").Value) Then Ival_GenQty = rs32.Fields("bomgenerted_qty").Value
                    ' BOM quantities are scaled from the BOM's batch size to this voucher's
                    ' quantity. For example, a BOM for 5 units that uses 2 of an item, run for 10
                    ' units, gives 2 / 5 × 10 = 4 as per BOM.
                    Ival_GenQty = Ival_GenQty / Ival_BomQty * ItotalvarianceDouble
                    Ival_ConsumedQty = Ival_ConsumedQty / Ival_BomQty * ItotalvarianceDouble
                    ' Type 1 lines compare actual consumed with the scaled consumed quantity. All
                    ' other lines compare actual generated with the scaled generated quantity.
                    ' Consuming 5 against 4 as per BOM gives +1.
                    If rs32.Fields("Type").Value = 1 Then
                        Ival_VariQty = (Ival_ConsumedQty1 + (Ival_ConsumedQty * -1))
                    Else
                        Ival_VariQty = (Ival_GenQty1 + (Ival_GenQty * -1))
                    End If
                    strArr(i) = ""
                    i = i + 1
                    strArr(i) = ""
                    i = i + 1
                    strArr(i) = Ival_Iname
                    i = i + 1
                    strArr(i) = Ival_Uname
                    i = i + 1
                    strArr(i) = ""
                    i = i + 1
                    ' Type 1 fills Consumed (column 6) and As Per BOM (column 7), and both are
                    ' totalled. Other types fill Generated (column 5), which is not totalled, and
                    ' As Per BOM (column 7). So the column 7 total mixes consumed and generated
                    ' figures.
                    If rs32.Fields("Type").Value = 1 Then
                        strArr(i) = ""
                        i = i + 1
                        strArr(i) = FormatDecimal(Ival_ConsumedQty1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Ival_ConsumedQty1, 2)
                        i = i + 1
                        strArr(i) = FormatDecimal(Ival_ConsumedQty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Ival_ConsumedQty, 2)
                        i = i + 1
                    Else
                        strArr(i) = FormatDecimal(Ival_GenQty1, 2)
                        i = i + 1
                        strArr(i) = ""
                        i = i + 1
                        strArr(i) = FormatDecimal(Ival_GenQty, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Ival_GenQty, 2)
                        i = i + 1
                    End If
                    If ReportFilters(6) = "Y" Then
                        ' For both line types, price and amount come from the actual consumed
                        ' amount and the actual consumed quantity.
                        strArr(i) = FormatDecimal(Ival_ConsumedAmt1 / Ival_ConsumedQty1, 2)
                        i = i + 1
                        strArr(i) = FormatDecimal(Ival_ConsumedAmt1, 2)
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                        Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Ival_ConsumedAmt1, 2)
                        i = i + 1
                    End If
                    strArr(i) = FormatDecimal(Ival_VariQty, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatDecimal(CDbl(Throw_Total_Footer(i)) + Ival_VariQty, 2)
                    i = i + 1
                    ' The percentage is taken against the as-per-BOM quantity: +1 against 4 gives
                    ' 25%. That quantity is added to the base used for the grand total.
                    If ReportFilters(5) = "Y" Then
                        If rs32.Fields("Type").Value = 1 Then
                            Ival_VariPer = (Ival_VariQty / Ival_ConsumedQty) * 100
                            Itotalvariance = Itotalvariance + Ival_ConsumedQty
                        Else
                            Ival_VariPer = (Ival_VariQty / Ival_GenQty) * 100
                            Itotalvariance = Itotalvariance + Ival_GenQty
                        End If
                        If Ival_VariPer < 0 Then Ival_VariPer = Ival_VariPer * -1
                        strArr(i) = FormatDecimal(Ival_VariPer, 2) & "%"
                        IColNo = i
                        i = i + 1
                    End If
                    Item = New System.Windows.Forms.ListViewItem(strArr)
                    ' Colours are reversed for consumed lines: using more than the BOM shows red
                    ' and using less shows green. Generated lines follow the product row's
                    ' colours.
                    If rs32.Fields("Type").Value = 1 Then
                        If Ival_VariQty > 0 Then
                            Item.ForeColor = Drawing.Color.Red
                        ElseIf Ival_VariQty < 0 Then
                            Item.ForeColor = Drawing.Color.Green
                        End If
                    Else
                        If Ival_VariQty > 0 Then
                            Item.ForeColor = Drawing.Color.Green
                        ElseIf Ival_VariQty < 0 Then
                            Item.ForeColor = Drawing.Color.Red
                        End If
                    End If
                    Item.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(Item)
                    rs32.MoveNext()
                Loop
                rs32.Close()
                rs.MoveNext()
            Loop
            ' The grand-total percentage is the Variance column total divided by the summed bases.
            ' For example, a variance total of 3 over a base of 14 gives 21.43%. IColNo-1 is the
            ' Variance column, because Variance(%) always sits right after it.
            If ReportFilters(5) = "Y" Then
                If Len(Trim(Throw_Total_Footer(IColNo))) = 0 Then Throw_Total_Footer(IColNo) = 0
                If Len(Trim(Throw_Total_Footer(IColNo - 1))) = 0 Then Throw_Total_Footer(IColNo - 1) = 0
                Throw_Total_Footer(IColNo) = FormatDecimal(CDbl(Throw_Total_Footer(IColNo - 1)) / Itotalvariance * 100, 2) & "%"
            End If
        End If
        rs.Close()
        ' Both flags are set True whether or not rows were found. Because the row loops stop while
        ' reportAbort is True, it has to be False again before the next report reads rows.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        PrgressBar.Visible = False : Windows.Forms.Application.DoEvents()
    End Sub
End Class
