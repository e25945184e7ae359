' Builds the "Production Variance - Summary" report for one BOM into a ListView, comparing the
' quantities generated and consumed on production vouchers with what the BOM calls for at the
' produced quantity. A header query returns the BOM's rows, one per series when multi-BOM
' production is off. For each header row, a second query adds the produced item with its generated
' total. A third query then lists each BOM component line with its consumed or generated total,
' its expected quantity and the variance. Column totals build up in Throw_Total_Footer by column
' index, and the shared flags AppGlobals.reportAbort and AppGlobals.tmpentercnt stop the load and
' mark it finished.
Imports System.Drawing.Printing
Imports EasyReport.Reportdb
Imports ADODB

Partial Public Class ProdRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 the BOM name, 1 and 2 the from and to dates, 3 the
    ''' series name, 4 a "Y" flag that adds the Variance(%) column and 5 a "Y" flag that adds the
    ''' Price and Amount columns. ReportReload is set here and tested on the next call, and
    ''' Throw_Total_Footer receives the footer totals, indexed by the same column positions as the
    ''' list.
    ''' </summary>
    Public Sub LoadProductionVariance_Summary(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType below to choose how the date range in the
        ' heading is formatted.
        Const AD As String = CompanyDateTypeAD
        Dim nextrow As Long
        ' When the refresh box is checked and a load has already started, this call acts as a
        ' stop. It raises the abort flag that the row loops poll, hides the progress bar and
        ' returns without rebuilding. Otherwise the flag is set, so a later call with refresh
        ' checked takes this path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        '-------HEADING-------

        LableHading.Text = "Production Variance - Summary"
        ' Both items and columns are cleared because the column set depends on flags 4 and 5 and
        ' may differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()

        MastList.Refresh()

        ' Runs before any totals build up; the code below treats a blank Throw_Total_Footer slot
        ' as zero.
        Call Blank_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Extra seriescode filter for the voucher queries, added unless the branch setting is
        ' "ALL". The ONE and GROUP settings differ only in the Boolean passed to
        ' Multi_CodeNameCollection, and any other group value leaves the filter empty.
        Dim SeriesSTR As String = ""
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                SeriesSTR = SeriesSTR & " and seriescode in (" & Multi_CodeNameCollection(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                SeriesSTR = SeriesSTR & " and seriescode in (" & Multi_CodeNameCollection(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If
        ' Column order fixes the slot indexes used for Values and Throw_Total_Footer: 0 name, 1
        ' unit, 2 BOM Qty., 3 Qty. Generated, 4 Qty. Consumed, 5 Qty. As Per BOM. Price and Amount
        ' follow at 6 and 7 when flag 5 is "Y", then Variance and, when flag 4 is "Y",
        ' Variance(%). With both flags on, Variance is slot 8 and Variance(%) slot 9; with both
        ' off they are 6 and 7.
        MastList.Columns.Add("BOM/Item Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("BOM Qty.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Generated", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Consumed", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. As Per BOM", 100, HorizontalAlignment.Right)

        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Variance", 100, HorizontalAlignment.Right)

        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Variance(%)", 100, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Called after all columns exist, so alignment applies to the final column set.
        Call SetColumnAlignment("ProductionVariance", MastList)


        Lbl_Header2.Text = "BOM/Process BOM : " & ReportFilters(0)
        Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
        ' AD-type companies use the shared company date formatter; every other type gets a fixed
        ' day-month-year pattern.
        If AppGlobals.Comp_CompanyDateType = AD Then
            Lbl_Header5.Text = "Date From : " & FormatCompanyDate(CDate(ReportFilters(1))) & " To : " & FormatCompanyDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' One reusable buffer for every list row. Only slots 0 to 15 are reset per row, which
        ' covers the widest layout of ten columns.
        Dim Values(40) As String

        Dim tsrno As Double


        Dim LvwItm As ListViewItem

        Dim tStr As String = ""
        Dim bomitem As String = ""
        Dim processcode As String = ""
        Dim produceditem As String = ""

        Dim bomqty As Double = 0
        Dim genqty As Double = 0
        Dim genamt As Double = 0
        Dim consumedqty As Double = 0
        Dim consumedamt As Double = 0
        Dim bomconsumed_qty As Double = 0
        Dim bomgenerted_qty As Double = 0
        Dim totalbomgenerted_qty As Double = 0
        Dim perunitvar As Double = 0
        Dim perunitvarper As Double = 0
        Dim TotalgenQty As Double = 0
        Dim Vartotgen As Double
        Dim tmpCompStr As Integer
        ' Starts as the index of the last column, which is Variance(%) when that column exists. It
        ' is reassigned to the same slot on each component row and later names the footer slot for
        ' the overall percentage.
        If ReportFilters(4) = "Y" Then tmpCompStr = MastList.Columns.Count - 1
        ' Date range clause reused inside the per-row subqueries; the header queries build the
        ' same range inline.
        Dim DateSTR As String = " and dated >= " & SetDateFormatForSql(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SetDateFormatForSql(CDate(ReportFilters(2)), 0, False) & " "

        ' With multi-BOM production, the header reads MultiProdBOM and sums qty over distinct
        ' (bomcode, vchcode, qty) rows, giving one grouped row for the chosen BOM.
        If CompanySetup.udtInvManufFeatureDet.EnableMultiBomProduction Then
            tStr = "  select  bomcode as v35  , bomname , sum(qty) as qty , munit from ("
            tStr = tStr & " select distinct  bomcode  ,  vchcode,  qty ,"
            tStr = tStr & " (select name from master1 as m where m.code=MultiProdBOM.bomcode) as bomname,"
            tStr = tStr & " (select name from master1 as m where m.code=MultiProdBOM.unit) as munit"
            tStr = tStr & " from MultiProdBOM  where bomcode = " & MasterData.MasterName2Code(ReportFilters(0), 15, 0) & " and  vchcode in (select vchcode from tran1 where vchtype=6 " & " and dated >= " & SetDateFormatForSql(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SetDateFormatForSql(CDate(ReportFilters(2)), 0, False) & "  )" & SeriesSTR
            tStr = tStr & " ) as rpt group by BOMCode,bomname ,munit"
        Else
            ' Without multi-BOM production, the header sums v36 from tran1 grouped by v35,
            ' seriescode, vchtype and v37. The BOM can therefore appear once per series, and each
            ' header row gets its own nested detail rows.
            tStr = "  select v35,seriescode,vchtype, "
            tStr = tStr & " (select max(vchcode) from tran1 as t1 where v35 = tran1.v35 )as vchcode1,"
            tStr = tStr & " (select name from master1 as m where m.code=tran1.v35) as bomname,sum(v36) as qty,"
            tStr = tStr & " (select name from master1 as m where m.code=tran1.v37) as munit "
            tStr = tStr & "from tran1 where vchtype=6  and v35 = " & MasterData.MasterName2Code(ReportFilters(0), 15, 0) & " and dated >= " & SetDateFormatForSql(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SetDateFormatForSql(CDate(ReportFilters(2)), 0, False) & "  " & SeriesSTR
            ' The series filter applies only in this branch; "--All Series--" adds nothing.
            If ReportFilters(3) = "--All Series--" Then
                tStr &= " "
            Else
                tStr &= " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(3), 6) & "  "
            End If

            tStr &= "  group by v35 , seriescode , vchtype  ,v37  "
        End If

        Dim Mastrs As New Recordset
        ' The header recordset's qty becomes namt, the produced quantity that scales every BOM
        ' figure in the rows nested under it.
        Mastrs = RsQuery.RunSqlQueryReturn(tStr, 1)
        nextrow = 1

        Dim Mastrs1 As New Recordset
        Dim namt As Double = 0
        ' An empty result leaves only the headings and skips the footer percentage, but still runs
        ' the completion steps at the end.
        If Mastrs.RecordCount > 0 Then
            Do Until Mastrs.EOF
                ' Abort is checked before any row is drawn, so reportAbort must be False on entry
                ' for anything to load. Leaving here skips the completion steps at the end, so the
                ' progress bar stays as it is.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                Else
                    ' Progress is reported per header row only: with 4 header rows the bar reads
                    ' 25, 50, 75 and 100.
                    PrgressBar.Value = CInt(nextrow / Mastrs.RecordCount * 100)
                    nextrow = nextrow + 1
                End If
                Values(0) = ""
                Values(1) = ""
                Values(2) = ""
                Values(3) = ""
                Values(4) = ""
                Values(5) = ""
                Values(6) = ""
                Values(7) = ""
                Values(8) = ""
                Values(9) = ""
                Values(10) = ""
                Values(11) = ""
                Values(12) = ""
                Values(13) = ""
                Values(14) = ""
                Values(15) = ""
                tsrno = 0
                ' tsrno walks the column slots in step with the column order above. The header row
                ' fills only the name, the unit and BOM Qty., which takes the summed quantity.
                If Not IsDBNull(Mastrs.Fields("bomname").Value) Then Values(tsrno) = Mastrs.Fields("bomname").Value
                tsrno = tsrno + 1
                If Not IsDBNull(Mastrs.Fields("munit").Value) Then Values(tsrno) = Mastrs.Fields("munit").Value
                tsrno = tsrno + 1
                namt = 0
                If Not IsDBNull(Mastrs.Fields("qty").Value) Then
                    Values(tsrno) = FormatFigure(Mastrs.Fields("qty").Value, 2)
                    ' Each footer slot holds formatted text. It is seeded with zero when blank,
                    ' converted back to a number, increased and reformatted to two decimals.
                    If Len(Trim(Throw_Total_Footer(tsrno))) = 0 Then Throw_Total_Footer(tsrno) = 0
                    Throw_Total_Footer(tsrno) = FormatFigure(CDbl(Throw_Total_Footer(tsrno)) + Mastrs.Fields("qty").Value, 2)
                    ' namt keeps the header quantity for the nested rows; it stays 0 when qty is
                    ' null.
                    namt = Mastrs.Fields("qty").Value
                End If
                tsrno = tsrno + 1

                ' The remaining columns of the header row, including the optional Price, Amount
                ' and Variance(%) slots, are left blank so the slot count still matches the column
                ' layout.
                Values(tsrno) = ""
                tsrno = tsrno + 1

                Values(tsrno) = ""
                tsrno = tsrno + 1

                Values(tsrno) = ""
                tsrno = tsrno + 1

                If ReportFilters(5) = "Y" Then
                    Values(tsrno) = ""
                    tsrno = tsrno + 1
                    Values(tsrno) = ""
                    tsrno = tsrno + 1
                End If

                Values(tsrno) = ""
                tsrno = tsrno + 1
                If ReportFilters(4) = "Y" Then
                    Values(tsrno) = ""
                    tsrno = tsrno + 1
                End If

                LvwItm = New ListViewItem(Values)
                ' Every row carries the same tag: the six filters joined with semicolons, ending
                ' in a semicolon.
                LvwItm.Tag = ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";"
                MastList.Items.Add(LvwItm)

                Dim tstr1 As String = ""
                tstr1 = ""
                ' Second query: the master1 row of this BOM gives the names behind its v1 and v2
                ' codes. It also sums v145 and v151 over tran2 lines with srno below 1000 on
                ' matching vouchers in the date range.
                tstr1 = " SELECT v1,v2,(select m1.name from master1 as m1 where m1.code=master1.v1) as Iname  "
                tstr1 = tstr1 & " ,(select m1.name from master1 as m1 where m1.code=master1.v2) as Uname  "
                If CompanySetup.udtInvManufFeatureDet.EnableMultiBomProduction Then
                    ' Multi-BOM vouchers are matched through MultiProdBOM by bomcode and filtered
                    ' by date and branch series.
                    tstr1 = tstr1 & " ,(select sum(v145) from tran2 where mastercode1=master1.v1 and srno<1000 " & " and vchtype = 6 and trantype = 1 and vchcode in (select vchcode from MultiProdBOM where bomcode = master1.code and vchcode in (select vchcode from tran1 where vchtype = 6 " & DateSTR & SeriesSTR & "))) as GenQty "
                    tstr1 = tstr1 & " ,(select sum(v151) from tran2 where mastercode1=master1.v1 and srno<1000 " & " and vchtype = 6 and trantype = 1 and vchcode in (select vchcode from MultiProdBOM where bomcode = master1.code and vchcode in (select vchcode from tran1 where vchtype = 6 " & DateSTR & SeriesSTR & "))) as GenAmt "
                Else
                    ' Single-BOM vouchers are matched by v35 and limited to the series of the
                    ' current header row, so each series gets its own totals.
                    tstr1 = tstr1 & " ,(select sum(v145) from tran2 where mastercode1=master1.v1 and srno<1000 " & " and vchcode in (select vchcode from tran1 where v35 = master1.code and vchtype = 6" & DateSTR & " and seriescode = " & Mastrs.Fields("seriescode").Value & ")) as GenQty "
                    tstr1 = tstr1 & " ,(select sum(v151) from tran2 where mastercode1=master1.v1 and srno<1000 " & " and vchcode in (select vchcode from tran1 where v35 = master1.code and vchtype = 6" & DateSTR & " and seriescode = " & Mastrs.Fields("seriescode").Value & ")) as GenAmt "
                End If

                ' The BOM code from the header row selects a single master1 row.
                tstr1 = tstr1 & " from master1 where   code=" & Mastrs.Fields("v35").Value & ""

                Mastrs1 = RsQuery.RunSqlQueryReturn(tstr1, 1)
                Do Until Mastrs1.EOF
                    If AppGlobals.reportAbort = True Then
                        Exit Sub
                    End If

                    Values(0) = ""
                    Values(1) = ""
                    Values(2) = ""
                    Values(3) = ""
                    Values(4) = ""
                    Values(5) = ""
                    Values(6) = ""
                    Values(7) = ""
                    Values(8) = ""
                    Values(9) = ""
                    Values(10) = ""
                    Values(11) = ""
                    Values(12) = ""
                    Values(13) = ""
                    Values(14) = ""
                    Values(15) = ""

                    tsrno = 0

                    bomitem = ""
                    processcode = ""
                    produceditem = ""

                    bomqty = 0
                    genqty = 0
                    genamt = 0
                    consumedqty = 0
                    consumedamt = 0
                    bomconsumed_qty = 0
                    bomgenerted_qty = 0
                    totalbomgenerted_qty = 0
                    perunitvar = 0
                    perunitvarper = 0

                    ' Iname fills the name column and Uname fills the unit column.
                    If Not IsDBNull(Mastrs1.Fields("Iname").Value) Then produceditem = Mastrs1.Fields("Iname").Value
                    If Not IsDBNull(Mastrs1.Fields("Uname").Value) Then bomitem = Mastrs1.Fields("Uname").Value

                    If Not IsDBNull(Mastrs1.Fields("GenQty").Value) Then genqty = Mastrs1.Fields("GenQty").Value
                    If Not IsDBNull(Mastrs1.Fields("GenAmt").Value) Then genamt = Mastrs1.Fields("GenAmt").Value

                    ' The produced item's variance is its generated total minus the header
                    ' quantity: generating 105 against a header quantity of 100 gives 5.
                    TotalgenQty = genqty - namt

                    Values(tsrno) = produceditem
                    tsrno = tsrno + 1
                    Values(tsrno) = bomitem
                    tsrno = tsrno + 1
                    Values(tsrno) = ""
                    tsrno = tsrno + 1


                    ' The generated total goes under Qty. Generated (slot 3) and into that
                    ' column's footer.
                    Values(tsrno) = FormatFigure(genqty, 2)
                    If Len(Trim(Throw_Total_Footer(tsrno))) = 0 Then Throw_Total_Footer(tsrno) = 0
                    Throw_Total_Footer(tsrno) = FormatFigure(Throw_Total_Footer(tsrno) + genqty, 2)
                    tsrno = tsrno + 1
                    Values(tsrno) = ""
                    tsrno = tsrno + 1

                    Values(tsrno) = ""
                    tsrno = tsrno + 1

                    ' Price is amount divided by quantity, so 250 over 50 units shows 5.00.
                    If ReportFilters(5) = "Y" Then
                        Values(tsrno) = FormatFigure(genamt / genqty, 2)
                        tsrno = tsrno + 1
                        Values(tsrno) = FormatFigure(genamt, 2)
                        tsrno = tsrno + 1
                    End If

                    ' The variance is added into the Variance footer slot.
                    Values(tsrno) = FormatFigure(TotalgenQty, 2)
                    If Len(Trim(Throw_Total_Footer(tsrno))) = 0 Then Throw_Total_Footer(tsrno) = 0

                    Throw_Total_Footer(tsrno) = Throw_Total_Footer(tsrno) + CDbl(FormatFigure(TotalgenQty, 2))

                    tsrno = tsrno + 1
                    If ReportFilters(4) = "Y" Then
                        ' The percentage is relative to the header quantity and shown without
                        ' sign: 5 over 100 gives 5.00%, and -5 also gives 5.00%. namt is added to
                        ' Vartotgen, the denominator of the footer percentage.
                        perunitvarper = (TotalgenQty / namt) * 100
                        If perunitvarper < 0 Then perunitvarper = perunitvarper * -1

                        Values(tsrno) = FormatFigure(perunitvarper, 2) & "%"
                        Vartotgen = Vartotgen + namt
                        tsrno = tsrno + 1
                    End If

                    LvwItm = New ListViewItem(Values)
                    ' Produced-item rows are drawn in chocolate to set them apart from component
                    ' rows.
                    LvwItm.ForeColor = System.Drawing.Color.Chocolate
                    LvwItm.Tag = ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";"
                    MastList.Items.Add(LvwItm)

                    Mastrs1.MoveNext()
                Loop

                ' Third query: every BomMaster line of this BOM except type 3, ordered by master
                ' code. Each line carries the BOM quantity (v5 of the BOM's master1 row), its
                ' per-BOM type 1 and type 2 quantities, and its item and unit names. It also
                ' carries sums of v145 and v151 from matching tran2 lines: srno above 1000 gives
                ' consumed_qty and consumed_amt, and srno below 1000 gives gen_qty.
                If CompanySetup.udtInvManufFeatureDet.EnableMultiBomProduction Then
                    tstr1 = " select * from  (select BomCode,ItemProduce,srno,mastercode,type,"
                    tstr1 = tstr1 & "  (select v5 from master1 where code=BomMaster.BomCode) as bomqty,"
                    tstr1 = tstr1 & "  (select max(vchcode) from MultiProdBOM where bomcode = BomMaster.BomCode) as tempcode,"
                    tstr1 = tstr1 & "  (select top 1 vchtype from tran1 as t where t.v35=BomMaster.BomCode) as tempvchtype,"
                    tstr1 = tstr1 & "  (select top 1 seriescode from tran1 as t where t.v35=BomMaster.BomCode) as tempser,"
                    tstr1 = tstr1 & "  (select sum(qty) from BomMaster as b where b.MasterCode=BomMaster.MasterCode and b.type=1 and b.BomCode=BomMaster.BomCode) as bomconsumed_qty,"
                    tstr1 = tstr1 & "  (select sum(qty) from BomMaster as b where b.MasterCode=BomMaster.MasterCode and b.type=2 and b.BomCode=BomMaster.BomCode) as bomgenerted_qty,"
                    tstr1 = tstr1 & "  (select name from master1 as m where m.code=BomMaster.MasterCode) as itemname,"
                    tstr1 = tstr1 & "  (select name from master1 as m where m.code=BomMaster.unit) as bomunit,"
                    ' Voucher matching follows the same multi-BOM rule as the second query.
                    tstr1 = tstr1 & "  (select sum(v145) from tran2 where mastercode1=BomMaster.mastercode and srno > 1000 and vchcode in (select vchcode from MultiProdBOM where bomcode = bommaster.bomcode and vchcode in (select vchcode from tran1 where vchtype = 6 " & DateSTR & SeriesSTR & "))) as consumed_qty,"
                    tstr1 = tstr1 & "  (select sum(v151) from tran2 where mastercode1=BomMaster.mastercode and srno > 1000 and vchcode in (select vchcode from MultiProdBOM where bomcode = bommaster.bomcode and vchcode in (select vchcode from tran1 where vchtype = 6 " & DateSTR & SeriesSTR & "))) as consumed_amt, "
                    tstr1 = tstr1 & "  (select sum(v145) from tran2 where mastercode1=BomMaster.mastercode and srno < 1000 and vchcode in (select vchcode from MultiProdBOM where bomcode = bommaster.bomcode and vchcode in (select vchcode from tran1 where vchtype = 6 " & DateSTR & SeriesSTR & "))) as gen_qty "
                    tstr1 = tstr1 & "  from BomMaster where not type = 3  and  BomCode=" & Mastrs.Fields("v35").Value & ") as v order by v.MasterCode"
                Else
                    tstr1 = " select * from  (select BomCode,ItemProduce,srno,mastercode,type,"
                    tstr1 = tstr1 & "  (select v5 from master1 where code=BomMaster.BomCode) as bomqty,"
                    tstr1 = tstr1 & "  (select max(vchcode) from tran1 as t where t.v35=BomMaster.BomCode) as tempcode,"
                    tstr1 = tstr1 & "  (select top 1 vchtype from tran1 as t where t.v35=BomMaster.BomCode) as tempvchtype,"
                    tstr1 = tstr1 & "  (select top 1 seriescode from tran1 as t where t.v35=BomMaster.BomCode) as tempser,"
                    tstr1 = tstr1 & "  (select sum(qty) from BomMaster as b where b.MasterCode=BomMaster.MasterCode and b.type=1 and b.BomCode=BomMaster.BomCode) as bomconsumed_qty,"
                    tstr1 = tstr1 & "  (select sum(qty) from BomMaster as b where b.MasterCode=BomMaster.MasterCode and b.type=2 and b.BomCode=BomMaster.BomCode) as bomgenerted_qty,"
                    tstr1 = tstr1 & "  (select name from master1 as m where m.code=BomMaster.MasterCode) as itemname,"
                    tstr1 = tstr1 & "  (select name from master1 as m where m.code=BomMaster.unit) as bomunit,"
                    ' In the single-BOM branch, matching is again limited to the series of the
                    ' current header row.
                    tstr1 = tstr1 & "  (select sum(v145) from tran2 where mastercode1=BomMaster.mastercode and srno > 1000 and vchcode in (select vchcode from tran1 where v35 = bommaster.bomcode and vchtype = 6" & DateSTR & " and seriescode = " & Mastrs.Fields("seriescode").Value & ")) as consumed_qty,"
                    tstr1 = tstr1 & "  (select sum(v151) from tran2 where mastercode1=BomMaster.mastercode and srno > 1000 and vchcode in (select vchcode from tran1 where v35 = bommaster.bomcode and vchtype = 6" & DateSTR & " and seriescode = " & Mastrs.Fields("seriescode").Value & ")) as consumed_amt, "
                    tstr1 = tstr1 & "  (select sum(v145) from tran2 where mastercode1=BomMaster.mastercode and srno < 1000 and vchcode in (select vchcode from tran1 where v35 = bommaster.bomcode and vchtype = 6" & DateSTR & " and seriescode = " & Mastrs.Fields("seriescode").Value & ")) as gen_qty "
                    tstr1 = tstr1 & "  from BomMaster where not type = 3  and  BomCode=" & Mastrs.Fields("v35").Value & ") as v order by v.MasterCode"
                End If
                Mastrs1 = RsQuery.RunSqlQueryReturn(tstr1, 1)
                Do Until Mastrs1.EOF
                    If AppGlobals.reportAbort = True Then
                        Exit Sub
                    End If

                    Values(0) = ""
                    Values(1) = ""
                    Values(2) = ""
                    Values(3) = ""
                    Values(4) = ""
                    Values(5) = ""
                    Values(6) = ""
                    Values(7) = ""
                    Values(8) = ""
                    Values(9) = ""
                    Values(10) = ""
                    Values(11) = ""
                    Values(12) = ""
                    Values(13) = ""
                    Values(14) = ""
                    Values(15) = ""

                    tsrno = 0

                    bomitem = ""
                    processcode = ""
                    produceditem = ""

                    bomqty = 0
                    genqty = 0
                    genamt = 0
                    consumedqty = 0
                    consumedamt = 0
                    bomconsumed_qty = 0
                    bomgenerted_qty = 0
                    totalbomgenerted_qty = 0
                    perunitvar = 0
                    perunitvarper = 0

                    ' Item name and unit name of the component line; processcode holds the unit
                    ' name here.
                    If Not IsDBNull(Mastrs1.Fields("itemname").Value) Then bomitem = Mastrs1.Fields("itemname").Value
                    If Not IsDBNull(Mastrs1.Fields("bomunit").Value) Then processcode = Mastrs1.Fields("bomunit").Value
                    If Not IsDBNull(Mastrs1.Fields("bomqty").Value) Then bomqty = Mastrs1.Fields("bomqty").Value
                    If Not IsDBNull(Mastrs1.Fields("gen_qty").Value) Then genqty = Mastrs1.Fields("gen_qty").Value
                    ' The sign of the summed consumed quantity is flipped so it compares with the
                    ' positive BOM quantity; a sum of -48 becomes 48.
                    If Not IsDBNull(Mastrs1.Fields("consumed_qty").Value) Then consumedqty = Mastrs1.Fields("consumed_qty").Value * (-1)
                    If Not IsDBNull(Mastrs1.Fields("consumed_amt").Value) Then consumedamt = Mastrs1.Fields("consumed_amt").Value
                    If Not IsDBNull(Mastrs1.Fields("bomconsumed_qty").Value) Then bomconsumed_qty = Mastrs1.Fields("bomconsumed_qty").Value
                    If Not IsDBNull(Mastrs1.Fields("bomgenerted_qty").Value) Then bomgenerted_qty = Mastrs1.Fields("bomgenerted_qty").Value
                    ' Per-BOM quantities are scaled to the produced quantity: a line of 5 on a BOM
                    ' of 10, with 100 produced, expects 50.
                    totalbomgenerted_qty = bomgenerted_qty / bomqty * namt
                    bomconsumed_qty = bomconsumed_qty / bomqty * namt

                    ' Type 1 lines compare consumed against expected consumption, and all other
                    ' lines compare generated against expected generation. Consuming 48 where 50
                    ' is expected gives -2.
                    If Mastrs1.Fields("Type").Value = 1 Then
                        perunitvar = consumedqty + (bomconsumed_qty * (-1))
                    Else
                        perunitvar = genqty + (totalbomgenerted_qty * (-1))
                    End If

                    Values(tsrno) = bomitem
                    tsrno = tsrno + 1
                    Values(tsrno) = processcode
                    tsrno = tsrno + 1
                    Values(tsrno) = ""
                    tsrno = tsrno + 1

                    ' Type 1 fills Qty. Consumed and Qty. As Per BOM and leaves Qty. Generated
                    ' blank. Other lines fill Qty. Generated, with no footer total, and Qty. As
                    ' Per BOM, leaving Qty. Consumed blank. Both branches advance tsrno by 3,
                    ' keeping the later slots aligned.
                    If Mastrs1.Fields("Type").Value = 1 Then
                        Values(tsrno) = ""
                        tsrno = tsrno + 1
                        Values(tsrno) = FormatFigure(consumedqty, 2)
                        If Len(Trim(Throw_Total_Footer(tsrno))) = 0 Then Throw_Total_Footer(tsrno) = 0
                        Throw_Total_Footer(tsrno) = FormatFigure(Throw_Total_Footer(tsrno) + consumedqty, 2)
                        tsrno = tsrno + 1
                        Values(tsrno) = FormatFigure(bomconsumed_qty, 2)
                        If Len(Trim(Throw_Total_Footer(tsrno))) = 0 Then Throw_Total_Footer(tsrno) = 0
                        Throw_Total_Footer(tsrno) = FormatFigure(Throw_Total_Footer(tsrno) + bomconsumed_qty, 2)
                        tsrno = tsrno + 1
                    Else
                        Values(tsrno) = FormatFigure(genqty, 2)
                        tsrno = tsrno + 1
                        Values(tsrno) = ""
                        tsrno = tsrno + 1
                        Values(tsrno) = FormatFigure(totalbomgenerted_qty, 2)
                        If Len(Trim(Throw_Total_Footer(tsrno))) = 0 Then Throw_Total_Footer(tsrno) = 0
                        Throw_Total_Footer(tsrno) = FormatFigure(Throw_Total_Footer(tsrno) + totalbomgenerted_qty, 2)
                        tsrno = tsrno + 1
                    End If

                    ' Price and Amount come from the consumed figures for every line type; the
                    ' amount is totalled in the footer.
                    If ReportFilters(5) = "Y" Then
                        Values(tsrno) = FormatFigure(consumedamt / consumedqty, 2)
                        tsrno = tsrno + 1
                        Values(tsrno) = FormatFigure(consumedamt, 2)
                        If Len(Trim(Throw_Total_Footer(tsrno))) = 0 Then Throw_Total_Footer(tsrno) = 0
                        Throw_Total_Footer(tsrno) = FormatFigure(Throw_Total_Footer(tsrno) + consumedamt, 2)
                        tsrno = tsrno + 1
                    End If

                    ' The variance adds into its footer slot, which the footer percentage reads at
                    ' the end.
                    Values(tsrno) = FormatFigure(perunitvar, 2)
                    If Len(Trim(Throw_Total_Footer(tsrno))) = 0 Then Throw_Total_Footer(tsrno) = 0
                    Throw_Total_Footer(tsrno) = FormatFigure(Throw_Total_Footer(tsrno) + perunitvar, 2)

                    tsrno = tsrno + 1
                    ' The percentage is relative to the expected quantity and shown unsigned: -2
                    ' against 50 gives 4.00%. The expected quantity is added to Vartotgen.
                    If ReportFilters(4) = "Y" Then
                        If Mastrs1.Fields("Type").Value = 1 Then
                            perunitvarper = perunitvar / bomconsumed_qty * 100
                            Vartotgen = Vartotgen + bomconsumed_qty
                        Else
                            perunitvarper = perunitvar / totalbomgenerted_qty * 100
                            Vartotgen = Vartotgen + totalbomgenerted_qty
                        End If
                        If perunitvarper < 0 Then perunitvarper = perunitvarper * -1

                        Values(tsrno) = FormatFigure(perunitvarper, 2) & "%"
                        ' Records the Variance(%) slot for the footer.
                        tmpCompStr = tsrno
                        tsrno = tsrno + 1
                    End If

                    LvwItm = New ListViewItem(Values)
                    LvwItm.Tag = ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";"
                    MastList.Items.Add(LvwItm)

                    Mastrs1.MoveNext()
                Loop

                Mastrs.MoveNext()
            Loop

            ' The footer percentage is the Variance footer total (the slot just before) divided by
            ' the summed denominators, keeping its sign: a total of -10 over 200 gives -5.00%.
            If ReportFilters(4) = "Y" Then
                If Len(Trim(Throw_Total_Footer(tmpCompStr))) = 0 Then Throw_Total_Footer(tmpCompStr) = 0
                Throw_Total_Footer(tmpCompStr) = FormatFigure((Throw_Total_Footer(tmpCompStr - 1) / Vartotgen * 100), 2) & "%"
            End If
        End If

        ' Completion sets both flags and hides the progress bar, as the stop path at the top does.
        ' Because ReportReload is now True, the next call with refresh checked is treated as a
        ' stop.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False


        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
