' Builds the stage-wise production report into a ListView. One SQL query starts from the
' produced-item lines of voucher type 6 in ItemParameterDetails for the chosen lot and period, and
' left-joins the type 11, 4, 8 and 9 records that share the lot. Each result row then becomes one
' list row, with footer totals kept as text, and a second query per row collects the lot's
' vouchers by type and packs their codes into the row's Tag. The report routine reads and sets
' AppGlobals.reportAbort and its ByRef ReportReload flag, so consecutive calls behave differently.
' The rest of this part of the class is mostly thin aliases that forward to shared formatting,
' date, group-code and list helpers, plus a GSTIN checker, a group stock valuer, and small enums
' and pair classes.
Imports ADODB

Partial Public Class MixReport


    ''' <summary>
    ''' Fills MastList with the stage-wise production report. ReportFilters is read by position: (0)
    ''' is "Y" when a single lot is chosen, (1) is that lot number, and (2) and (3) are the first
    ''' and last dates of the period. Throw_Total_Footer gathers column totals as text, at the same
    ''' index as the list column they belong to. When RefreshReport is checked and ReportReload is
    ''' already True, the call only raises the abort flag and hides the bar. Otherwise it sets
    ''' ReportReload and builds the report from scratch.
    ''' </summary>
    Public Sub Custom_forStagewiseProduction2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose how the period is printed in
        ' Lbl_Header3. When the two differ, the dates are written as dd-MM-yyyy; when they match,
        ' they go through fd instead.
        Const DateType_Financial As String = CompanyDateTypeAD
        ' Counts the rows read so far, starting at 1, so the progress bar can show the share of
        ' lotrun already turned into list rows.
        Dim lotcounter As Long

        ' Cell texts of the row being built; index n becomes list column n, so the array's order
        ' must follow the column order set up below.
        Dim ReportRcds() As String
        Dim lvitem As ListViewItem


        ' The stop path needs both conditions. While the refresh box is checked and a report has
        ' already been loaded, the call raises the abort flag tested at the top of the row loop
        ' and hides the bar, leaving the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages, such as the repaint of the now hidden progress bar,
            ' run before the shared tail below runs.
            Application.DoEvents()
        Else
            ' Set before the build and seen by the caller through ByRef, so the next call made
            ' with RefreshReport checked takes the stop path instead of rebuilding.
            ReportReload = True


            Dim indx As Integer
            Dim strsql As String

            Dim lotno As String
            Dim oldlotno As String
            Dim vchtype As String
            Dim vchcode As String
            Dim vchnumber As String
            Dim dated As String
            Dim pono As String
            Dim supplier As String
            Dim supplierinvno As String
            Dim Stritemgroupcode As String
            Dim remarks As String
            Dim itemremarks As String
            Dim grossweight As String
            Dim tarewt As String
            Dim Pur_count As Double

            LableHading.Text = "STAGE WISE PRODUCTION"
            ' Rows and columns are both removed, so headings or widths from whichever report the
            ' list showed before do not survive into this one.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Header and footer labels and the totals array are reset before this report writes
            ' its own text. The running totals in the row loop build on whatever this leaves, and
            ' a blank slot is seeded with 0 there.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The 17 columns, in this order, match ReportRcds indexes 0 to 16 and
            ' Throw_Total_Footer indexes 8 to 16. Adding, removing or moving a column means
            ' shifting every one of those indexes with it.
            MastList.Columns.Add("LOT NO. ", 60, HorizontalAlignment.Left)
            MastList.Columns.Add("DATE. ", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("GREY ITEM NAME ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("QTY CONSUMERD ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("ITEM NAME ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("MAIN UNIT ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("PROGRAMME ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("JOB WORKER NAME ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("ISSUED FOR J/W ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("REC AFTER J/W ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("WASTAGE ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("PENDING OTY ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("ISSUE FOR PACKING ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("REC FROM PACKING  ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("PACKING ROOM BALANCE ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("SALE QTY ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("STOCK BALANCE", 150, HorizontalAlignment.Right)

            ' Details view is what makes the columns and subitems visible; full-row select and
            ' grid lines only change how rows look and are picked.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' Only the exact text "Y" counts as a chosen lot; any other value prints ALL here, and
            ' the same test below decides whether the query gets a lot condition.
            If ReportFilters(0) = "Y" Then
                Lbl_Header2.Text = "Lot No : " & ReportFilters(1) & ""
            Else
                Lbl_Header2.Text = "Lot No : " & "ALL"
            End If

            If AppGlobals.Comp_CompanyDateType <> DateType_Financial Then
                Lbl_Header3.Text = "Date From : " & Format(CType(ReportFilters(2), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(3), Date), "dd-MM-yyyy")
            Else
                Lbl_Header3.Text = " " & "Date From : " & fd(CType(ReportFilters(2), Date)) & "To : " & fd(CType(ReportFilters(3), Date))
            End If


            ' Gives 21 slots, 0 to 20. Only 0 to 16 have list columns, and each ListViewItem is
            ' built from the whole array.
            ReDim ReportRcds(20)

            ' Applied after the default widths above, so any widths saved under the name
            ' StagePurcColumner replace them.
            ListView_ColInt("StagePurcColumner", MastList)

            ' Reset before the loop; the row loop itself counts with lotcounter.
            indx = 0


            ' The outer select negates several quantities so figures stored with a minus sign
            ' print as positive; a stored -40 programme quantity shows as 40.00. Wastage (vj2.v17)
            ' and the packing-room quantity (ipd4.mainqty) are taken as stored. Every join is
            ' LEFT, so a produced line with no matching record still gives one row with nulls, and
            ' a line matched by several records gives one row per match.
            strsql = " SELECT  rpt.*, jw.name AS jobworker, ipd2.mainqty * -1 AS programme, vj2.v17 AS wastage, vj2.v3  * -1 AS ready, ipd3.mainqty  * -1  AS issuejobQty,"
            strsql = strsql + " ipd4.mainqty AS jobpackingroom, ipd5.mainqty  * -1  AS saleqty FROM "
            ' The inner select rpt takes the type 6 lines with itemsrno up to 1000 as the produced
            ' items. Lines of the same voucher above 1000 are treated as the consumed grey input:
            ' g takes their largest itemcode as the grey item, and cons sums their quantities and
            ' negates the sum.
            strsql = strsql + " (SELECT      ipd.LotNo,  ipd.dated,  ipd.para1,  m.name AS itemname,  ipd.mainqty AS prod_output,  gry.name AS Gry_itmname,  cons.qtyconsumed,"
            strsql = strsql + "  u.name AS unit  FROM ItemParameterDetails ipd"
            strsql = strsql + " LEFT JOIN master1 m   ON m.code = ipd.itemcode"
            ' Grouping by vchcode keeps g and cons to one row per voucher, so joining them cannot
            ' multiply the produced lines; a voucher with no line above 1000 leaves Gry_itmname
            ' and qtyconsumed null.
            strsql = strsql + " LEFT JOIN ( SELECT  vchcode,   MAX(itemcode) AS itemcode"
            strsql = strsql + "  FROM ItemParameterDetails WHERE vchtype = 6 AND itemsrno > 1000 "
            strsql = strsql + " GROUP BY vchcode) g "
            strsql = strsql + "  ON g.vchcode = ipd.vchcode"
            strsql = strsql + " LEFT JOIN master1 gry  ON gry.code = g.itemcode"
            strsql = strsql + " LEFT JOIN ( SELECT   vchcode,  SUM(mainqty) * -1 AS qtyconsumed FROM ItemParameterDetails"
            strsql = strsql + "    WHERE vchtype = 6 And itemsrno > 1000"
            strsql = strsql + " GROUP BY vchcode) cons  ON cons.vchcode = ipd.vchcode"
            ' The unit name comes from the master whose code is stored in the produced item's v1
            ' field, not from the ItemParameterDetails line.
            strsql = strsql + " LEFT JOIN master1 u  ON u.code = m.v1"
            ' The itemsrno boundary of 1000 separates produced lines from consumed lines in this
            ' query; the subqueries above use the opposite side of the same boundary.
            strsql = strsql + "  WHERE ipd.vchtype = 6 AND ipd.itemsrno <= 1000"
            ' With a chosen lot, both the headline label and the query filter use
            ' ReportFilters(1), quoted through mchar before it enters the SQL text.
            If ReportFilters(0) = "Y" Then
                strsql = strsql + " and ipd.lotno = " & mchar(ReportFilters(1))
            End If

            ' BETWEEN includes both ends, so vouchers dated on the first and on the last day of
            ' the period are both reported; ccDt is given style 0 and no time part.
            strsql = strsql + " and ipd.dated between  " & ccDt(CType(ReportFilters(2), Date), 0, False) & "and" & ccDt(CType(ReportFilters(3), Date), 0, False)
            ' Type 11 lines are matched on both lot number and para1, so a lot split over several
            ' para1 values gets only the programme of its own para1. The line's mastercode2 names
            ' the job worker.
            strsql = strsql + " ) rpt LEFT JOIN ItemParameterDetails ipd2   ON ipd2.lotno = rpt.lotno"
            strsql = strsql + "  AND ipd2.para1 = rpt.para1"
            strsql = strsql + "  AND ipd2.vchtype = 11"
            strsql = strsql + " LEFT JOIN master1 jw ON jw.code = ipd2.mastercode2"
            ' Wastage and ready quantities come from the type 4 VchJobDetails row that shares a
            ' jobid with the job row of the type 11 voucher.
            strsql = strsql + " LEFT JOIN VchJobDetails vj ON vj.vchcode = ipd2.vchcode"
            strsql = strsql + " LEFT JOIN VchJobDetails vj2  ON vj2.jobid = vj.jobid AND vj2.vchtype = 4"
            ' ipd3 takes the type 8 lines above 1000 for the lot and para1, giving the quantity
            ' issued for packing, negated. ipd4 takes the lines up to 1000 of that same voucher,
            ' giving the quantity received back.
            strsql = strsql + " LEFT JOIN ItemParameterDetails ipd3  ON ipd3.lotno = rpt.lotno  AND ipd3.para1 = rpt.para1  AND ipd3.vchtype = 8  AND ipd3.itemsrno > 1000"
            strsql = strsql + " LEFT JOIN ItemParameterDetails ipd4 ON ipd4.lotno = ipd3.lotno  AND ipd4.vchcode = ipd3.vchcode  AND ipd4.itemsrno <= 1000"
            ' Sale lines of type 9 are matched to ipd4's lot and para1, so a row has a sale
            ' quantity only when it also has a packing receipt.
            strsql = strsql + " LEFT JOIN ItemParameterDetails ipd5 "
            strsql = strsql + "   ON ipd5.lotno = ipd4.lotno AND ipd5.para1 = ipd4.para1 AND ipd5.vchtype = 9"


            lotno = ""
            ' Starts at a value that the first row's lot number is expected to differ from, so the
            ' first row prints its lot columns.
            oldlotno = "-696969"
            itemremarks = ""
            Pur_count = 0
            vchtype = ""
            vchcode = ""
            vchnumber = ""
            dated = ""
            pono = ""
            supplier = ""
            supplierinvno = ""
            Stritemgroupcode = ""
            remarks = ""

            grossweight = ""
            tarewt = ""
            ' lotsumm holds the per-row voucher list of the current lot; lotrun holds the main
            ' report rows and is walked once.
            Dim lotsumm As Recordset
            Dim lotrun As Recordset

            ' These hold codes read per lot from lotsumm and end up, in a fixed order, in each
            ' row's Tag. They are declared outside the loop and never reset in it, so a lot with
            ' no voucher of some type carries the value left by an earlier lot.
            Dim purchasemcode As Long
            Dim processseguencemcode As Long
            Dim jobid As Long
            Dim lotid As Long
            Dim irnno As Long
            Dim invoiceno As Long

            Dim purchaseitemcode As Long

            lotsumm = New Recordset
            lotrun = New Recordset
            ' Every row of lotrun becomes exactly one list row unless the abort flag stops the
            ' loop early.
            lotrun = QueryExecutor.RunSqlQueryReturn(strsql, 1)


            lotcounter = 1
            Dim tmplotno As Long
            Dim tmpvchtype As Long
            Dim tmpseries As Long
            ' The loop ends when the rows run out or when AppGlobals.reportAbort is found True;
            ' rows already added stay in the list either way.
            While Not lotrun.EOF

                ' The flag must be False when the loop starts, or no row is added at all. This
                ' method sets it True at its end and does not clear it before the loop, so it has
                ' to be reset before the next build.
                If AppGlobals.reportAbort Then
                    Exit While
                End If

                ' Percent of rows reached. With 50 rows, the 25th row sets 50 and the 50th sets
                ' 100; because lotcounter starts at 1, the bar reaches 100 exactly on the final
                ' row.
                PrgressBar.Value = (lotcounter / lotrun.RecordCount) * 100
                lotcounter = lotcounter + 1


                ' Cells 0 to 18 are blanked every row so that a null field never shows the
                ' previous row's text.
                ReportRcds(0) = ""
                ReportRcds(1) = ""
                ReportRcds(2) = ""
                ReportRcds(3) = ""
                ReportRcds(4) = ""
                ReportRcds(5) = ""
                ReportRcds(6) = ""
                ReportRcds(7) = ""
                ReportRcds(8) = ""
                ReportRcds(9) = ""
                ReportRcds(10) = ""
                ReportRcds(11) = ""
                ReportRcds(12) = ""
                ReportRcds(13) = ""
                ReportRcds(14) = ""
                ReportRcds(15) = ""
                ReportRcds(16) = ""
                ReportRcds(17) = ""
                ReportRcds(18) = ""


                ' When LotNo is null, lotno keeps the previous row's lot number, so the row is
                ' grouped with that lot and its vouchers are looked up again.
                If Not IsDBNull(lotrun.Fields("LotNo").Value) Then
                    lotno = lotrun.Fields("LotNo").Value
                End If


                ' Lists every distinct voucher carrying this lot, with its type and the series
                ' code that tran1 holds for it. This runs once per report row, so a lot spread
                ' over several rows is queried each time.
                strsql = " select  distinct  vchcode , vchtype" & vbTab & ",(select seriescode from tran1 where  vchcode = ItemParameterDetails.vchcode) as series  from ItemParameterDetails   where    lotno =  " & mchar(lotno)
                lotsumm = QueryExecutor.RunSqlQueryReturn(strsql, 1)

                ' Steps through the lot's vouchers RecordCount times, moving to the next record
                ' each pass. Field 0 is vchcode and field 2 is the series; when several vouchers
                ' share a type, the last one read wins.
                For indx1 As Integer = 0 To lotsumm.RecordCount - 1
                    ' Each type fills its own pair of variables, whatever their names say. Type 6
                    ' fills purchasemcode (vchcode) and processseguencemcode (series); 11 fills
                    ' jobid and invoiceno; 4 fills irnno and lotid; 8 fills purchaseitemcode and
                    ' tmplotno; 9 fills tmpvchtype and tmpseries. Any other type is ignored.
                    If lotsumm.Fields("vchtype").Value = 6 Then
                        purchasemcode = lotsumm.Fields(0).Value
                        processseguencemcode = lotsumm.Fields(2).Value
                    ElseIf lotsumm.Fields("vchtype").Value = 11 Then
                        jobid = lotsumm.Fields(0).Value
                        invoiceno = lotsumm.Fields(2).Value

                    ElseIf lotsumm.Fields("vchtype").Value = 4 Then
                        irnno = lotsumm.Fields(0).Value
                        lotid = lotsumm.Fields(2).Value

                    ElseIf lotsumm.Fields("vchtype").Value = 8 Then
                        purchaseitemcode = lotsumm.Fields(0).Value
                        tmplotno = lotsumm.Fields(2).Value

                    ElseIf lotsumm.Fields("vchtype").Value = 9 Then
                        tmpvchtype = lotsumm.Fields(0).Value
                        tmpseries = lotsumm.Fields(2).Value

                    End If
                    lotsumm.MoveNext()
                Next

                ' Lot number, date, grey item and consumed quantity print only on the first row of
                ' a run with the same lot, and later rows leave them blank. This relies on rows of
                ' one lot arriving next to each other; the query sets no ORDER BY, so the grouping
                ' depends on the order the database returns.
                If oldlotno <> lotno Then
                    ReportRcds(0) = lotno
                    If Not IsDBNull(lotrun.Fields("dated").Value) Then ReportRcds(1) = lotrun.Fields("dated").Value
                    If Not IsDBNull(lotrun.Fields("Gry_itmname").Value) Then ReportRcds(2) = lotrun.Fields("Gry_itmname").Value
                    ' FormatQty with 2 gives the two-decimal text used in every quantity column; a
                    ' null consumed quantity leaves the cell blank.
                    If Not IsDBNull(lotrun.Fields("qtyconsumed").Value) Then ReportRcds(3) = FormatQty(lotrun.Fields("qtyconsumed").Value, 2)
                Else
                    ReportRcds(0) = ""
                    ReportRcds(1) = ""
                    ReportRcds(2) = ""
                    ReportRcds(3) = ""

                End If

                ' Item name, unit, produced quantity and job worker fill on every row, including
                ' repeat rows of the same lot.
                If Not IsDBNull(lotrun.Fields("itemname").Value) Then ReportRcds(4) = lotrun.Fields("itemname").Value
                If Not IsDBNull(lotrun.Fields("unit").Value) Then ReportRcds(5) = lotrun.Fields("unit").Value
                If Not IsDBNull(lotrun.Fields("prod_output").Value) Then ReportRcds(6) = FormatQty(lotrun.Fields("prod_output").Value, 2)
                If Not IsDBNull(lotrun.Fields("jobworker").Value) Then ReportRcds(7) = lotrun.Fields("jobworker").Value
                ' Each total is kept as text: a blank slot is first seeded with 0, then parsed
                ' with CDbl, added to and reformatted. For example, a blank slot plus programme
                ' 12.5 becomes "12.50", and a later 7.25 makes it "19.75". A null figure leaves
                ' both the cell and the total untouched.
                If Not IsDBNull(lotrun.Fields("programme").Value) Then

                    ReportRcds(8) = FormatQty(lotrun.Fields("programme").Value, 2)
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                        Throw_Total_Footer(8) = 0
                    End If
                    Throw_Total_Footer(8) = FormatQty(CDbl(Throw_Total_Footer(8)) + CDbl(lotrun.Fields("programme").Value), 2)
                End If
                ' Ready quantity from the type 4 job row is summed into slot 9 the same way.
                If Not IsDBNull(lotrun.Fields("ready").Value) Then

                    ReportRcds(9) = FormatQty(lotrun.Fields("ready").Value, 2)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                        Throw_Total_Footer(9) = 0
                    End If
                    Throw_Total_Footer(9) = FormatQty(CDbl(Throw_Total_Footer(9)) + CDbl(lotrun.Fields("ready").Value), 2)
                End If
                ' Wastage is summed into slot 10 in the same way and is also one of the three
                ' inputs of the pending figure below.
                If Not IsDBNull(lotrun.Fields("wastage").Value) Then
                    ReportRcds(10) = FormatQty(lotrun.Fields("wastage").Value, 2)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                        Throw_Total_Footer(10) = 0
                    End If
                    Throw_Total_Footer(10) = FormatQty(CDbl(Throw_Total_Footer(10)) + CDbl(lotrun.Fields("wastage").Value), 2)
                End If
                ' Pending needs all three figures; if any is null, the cell stays blank and the
                ' pending total is unchanged. For example, programme 100, ready 80 and wastage 5
                ' give 15.00.
                If Not IsDBNull(lotrun.Fields("programme").Value) Then
                    If Not IsDBNull(lotrun.Fields("ready").Value) Then
                        If Not IsDBNull(lotrun.Fields("wastage").Value) Then
                            ReportRcds(11) = FormatQty(CDbl(lotrun.Fields("programme").Value) - (CDbl(lotrun.Fields("ready").Value) + CDbl(lotrun.Fields("wastage").Value)), 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                                Throw_Total_Footer(11) = 0
                            End If
                            ' The old total plus programme, less ready and wastage, is the same as
                            ' adding this row's pending figure; with an old total of 15 and the
                            ' row above it becomes 30.00.
                            Throw_Total_Footer(11) = FormatQty(CDbl(Throw_Total_Footer(11)) + CDbl(lotrun.Fields("programme").Value) - (CDbl(lotrun.Fields("ready").Value) + CDbl(lotrun.Fields("wastage").Value)), 2)
                        End If
                    End If
                End If
                ' The quantity issued for packing comes from the type 8 lines above 1000, already
                ' negated by the query.
                If Not IsDBNull(lotrun.Fields("issuejobQty").Value) Then
                    ReportRcds(12) = FormatQty(lotrun.Fields("issuejobQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then
                        Throw_Total_Footer(12) = 0
                    End If
                    Throw_Total_Footer(12) = FormatQty(CDbl(Throw_Total_Footer(12)) + CDbl(lotrun.Fields("issuejobQty").Value), 2)
                End If
                ' The quantity received from packing comes from the lines up to 1000 of that same
                ' type 8 voucher.
                If Not IsDBNull(lotrun.Fields("jobpackingroom").Value) Then
                    ReportRcds(13) = FormatQty(lotrun.Fields("jobpackingroom").Value, 2)
                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then
                        Throw_Total_Footer(13) = 0
                    End If
                    Throw_Total_Footer(13) = FormatQty(CDbl(Throw_Total_Footer(13)) + CDbl(lotrun.Fields("jobpackingroom").Value), 2)
                End If
                ' The packing-room balance is issued less received and needs both figures. For
                ' example, 50 issued and 30 received give 20.00.
                If Not IsDBNull(lotrun.Fields("issuejobQty").Value) Then
                    If Not IsDBNull(lotrun.Fields("jobpackingroom").Value) Then
                        ReportRcds(14) = FormatQty(CDbl(lotrun.Fields("issuejobQty").Value) - CDbl(lotrun.Fields("jobpackingroom").Value), 2)
                        If Len(Trim(Throw_Total_Footer(14))) = 0 Then
                            Throw_Total_Footer(14) = 0
                        End If
                        Throw_Total_Footer(14) = FormatQty(CDbl(Throw_Total_Footer(14)) + CDbl(lotrun.Fields("issuejobQty").Value) - CDbl(lotrun.Fields("jobpackingroom").Value), 2)
                    End If
                End If
                ' The sale quantity is present only when a type 9 line matched the packing
                ' receipt's lot and para1.
                If Not IsDBNull(lotrun.Fields("saleqty").Value) Then
                    ReportRcds(15) = FormatQty(lotrun.Fields("saleqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then
                        Throw_Total_Footer(15) = 0
                    End If
                    Throw_Total_Footer(15) = FormatQty(CDbl(Throw_Total_Footer(15)) + CDbl(lotrun.Fields("saleqty").Value), 2)
                End If
                ' The stock balance is the packing receipt less the sale quantity and needs both
                ' figures. For example, 30 received and 12 sold give 18.00.
                If Not IsDBNull(lotrun.Fields("jobpackingroom").Value) Then
                    If Not IsDBNull(lotrun.Fields("saleqty").Value) Then
                        ReportRcds(16) = FormatQty(CDbl(lotrun.Fields("jobpackingroom").Value) - CDbl(lotrun.Fields("saleqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(16))) = 0 Then
                            Throw_Total_Footer(16) = 0
                        End If
                        Throw_Total_Footer(16) = FormatQty(CDbl(Throw_Total_Footer(16)) + CDbl(lotrun.Fields("jobpackingroom").Value) - CDbl(lotrun.Fields("saleqty").Value), 2)
                    End If
                End If

                ' Updated only after the row is built, so the comparison above always sees the lot
                ' of the previous row.
                oldlotno = lotno
                ' The first array element becomes the item text under LOT NO., and the rest become
                ' its subitems in column order.
                lvitem = New ListViewItem(ReportRcds)
                ' The Tag packs ten codes, each followed by a semicolon, with a semicolon also at
                ' the start. The order is: purchasemcode, jobid, irnno, purchaseitemcode,
                ' tmpvchtype, processseguencemcode, invoiceno, lotid, tmplotno, tmpseries. With
                ' purchasemcode 120 and the rest 0 it reads ";120;0;0;0;0;0;0;0;0;0;". Any code
                ' that splits this Tag depends on that order.
                lvitem.Tag = ";" & purchasemcode & ";" & jobid & ";" & irnno & ";" & purchaseitemcode & ";" & tmpvchtype & ";" & processseguencemcode & ";" & invoiceno & ";" & lotid & ";" & tmplotno & ";" & tmpseries & ";"
                MastList.Items.Add(lvitem)
                ' Without this step the loop would keep reading the same row forever.
                lotrun.MoveNext()

            End While
        End If




        ' Runs after both paths: whether the report was built, cut short or not started, the abort
        ' flag is left True and the bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


#Region "The names this half of the class's report files call the shared helpers by"
    ' A figure shown with the given count of decimals.
    Private Function ConvDotToComma(ByVal amount As Double, ByVal decimals As Double) As String
        ' Every alias in this run passes both arguments unchanged to FormatAmount, so they all
        ' give the same text for the same figure and decimals, whatever rounding, truncating or
        ' currency style their names suggest. decimals is a Double, so callers may pass whole or
        ' fractional counts alike.
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvIntoIndianCurrency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvV(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function DblDisplay(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function dblFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' Like the others, this returns text, not a rounded number; a caller doing arithmetic on it
    ''' has to convert it back.
    ''' </summary>
    Private Function Decimal_Round(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function dFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ERound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function fgNumDisplayFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function fnForFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatA(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function formatamountdecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatNumDec(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FromatCurrancyReport(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funcQtyFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funManageDecimalPlace(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Funround(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function gchange(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function gDisplayWithDigits(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Numberdecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function NumDecimals(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ReformatNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ReturnHigherDecimalPlace(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundDecimalToString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundFigure(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundNumDec(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function toDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToIndianCurrency(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The name says truncate, but the figure goes through FormatAmount exactly as in the rounding
    ''' aliases.
    ''' </summary>
    Private Function TruncateDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function utf_Amt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Val_Report_Format(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvDToSt_ND(ByVal amount As Double, Optional ByVal decimals As Double = 2.0R) As String
        ' This is the only amount alias whose decimals may be left out, and then it is 2.
        ' ConvDToSt_ND(5) is the same as ConvDToSt_ND(5, 2).
        Return FormatAmount(amount, decimals)
    End Function
    ' A date as a literal in the SQL of the company database.
    Private Function AccDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Every alias in this run forwards the date, style and includeTime to FormatDateLiteral.
        ' Style 0 and no time part are the defaults, and these are also the values the stage-wise
        ' query passes through ccDt.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function AccountingDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function aDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function aqf(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function BetDtFms(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function BlankIfNull(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Takes a Date, which cannot be null, and forwards it like the other aliases; no null test
        ' is made here.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ccDt(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' The stage-wise query uses this alias for both ends of its BETWEEN condition.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateDbString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Cdctf(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function cGetInputDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Code_AccountDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvertDate2SqlFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvertDateEntry(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvertDateStringAMPM(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvToDbDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Date2ISO(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DateIconv(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDate2String(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FromDateEng(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FromDateForDataBase(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcCnvDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FuncConvertDateTime(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcDateAdd(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Despite its name, nothing is added to the date; it is turned into a literal like the
        ' rest.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FuncDateSetColumn(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcDateToString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funSqlDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function gCFDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetAcDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetDateFormated(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetDateQryString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetDateQueryString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSqlDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSQLDateNew(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSQLDateNoEnclose(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetStringforDB(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function LeadZeroYear(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function rptDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SetSQLDateFormatReport(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SQLDatePack(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ' A date as a literal in the SQL of the company database; with the date alone, as the company's users read it.
    Private Function str_Date(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        ' The two str_Date overloads are told apart by argument count. With style and includeTime,
        ' the date becomes a SQL literal; with the date alone, it becomes display text. Neither
        ' parameter is optional here, so a two-argument call matches neither overload.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function str_Date(ByVal value As Date) As String
        ' The one-argument form gives the same text as the display-date aliases that follow, not a
        ' literal for the SQL.
        Return FormatCompanyDate(value)
    End Function
    ' A date as the company's users read it.
    Private Function _CYCommonDateFormat(ByVal value As Date) As String
        ' Every alias in this run passes the date unchanged to FormatCompanyDate, so all give the
        ' same text for the same date, whatever calendar, layout or month arithmetic their names
        ' suggest.
        Return FormatCompanyDate(value)
    End Function
    Private Function AD2MyDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function agAD2Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ASD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function BDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function BetDtFmt(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Bikram_Sambhat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function BuildMonthYear(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function cnadate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function CompanyMStartDate2CurrentMonthStartDate(ByVal value As Date) As String
        ' Returns the date as given; no month start is worked out here.
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Convert_AC_DisplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateinDDMMYY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateToDisplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertFromYYYYMMDD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvToShowDateFromDBDateStringD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function cvtdate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Date2Financial(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Date_Format_MixReport(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DateIcon(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DateToStr(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DesignYearFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function EN_FD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FIND_FORMAT_REPORT_DATE_TYPE(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function fnDateTypeDateLocReverse(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateControl(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateEntery(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatDateShort(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatShortDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatYmdDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FromMfgDbDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FullDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function funcFullDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FYUDC2AD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function gDateToDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function getDateSepName(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetEngDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetNepDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetVchDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ISO2Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function MastrMix2PrintFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ShortDateIndianFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ToBsDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ToDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function UKCnvt(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function utf_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Vch_GetProperDatestr(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function vDateAD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Veto(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ' The codes of the named groups and of every group under them, each followed by a comma, for an IN list the caller closes with -1.
    Private Function _getGroupList(ByVal GroupNames As String) As String
        ' Every alias in this run passes GroupNames unchanged to GroupCodeWithUnderGroup. Because
        ' the result ends with a comma, appending "-1)" closes the list, and if the result is
        ' empty the list is just (-1).
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function fGetMasterIN(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Fin_ItemGrp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Fin_MCGrp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function funcMasGrp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function funcMCGrp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function get_Cperparentgrp(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function get_MasterofGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAllChildNew(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAllSubitemGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAllSubMCGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAllUnderGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGroupCode2(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGroupCode3(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGroupsDown(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetQryFilterString(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getSelectedGroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetSubledgerstr(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function gGetAcGrpNameReports(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function gGetMasterGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function gList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function gLList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GroupCodeAll(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GrpCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' Despite the name, this returns the same group code list as the others rather than a single
    ''' code.
    ''' </summary>
    Private Function InsertSingleCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MasterGroupName2Code(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MCGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function qx(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function Fin_SG_Hrc_Grp(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        ' IsGroup is accepted but not forwarded, so these aliases give the same list whether a
        ' caller passes True or False.
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function funcAccGrp(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAllUnderGroup2(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGroupCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getGroupList(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodeFromGroupName(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GroupName2ChildCodes(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MasterGroupChildString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MasterName2GroupCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function setCodes(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = True) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ' The voucher series codes of the report's branch or branch group.
    Private Function BranchSeriesCode(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        ' Both arguments reach GetBranchSeriesCodes unchanged, so IsGroup decides there, not here,
        ' whether BranchName is read as one branch or as a group.
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function ConvertBranchGroup2BranchSelection(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function ListAllBranches(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ' Header and footer labels and the footer totals cleared before a report fills them.
    Private Sub Basic_Filters_OIAP(ByVal ParamArray Args() As Object)
        ' Every alias in this run hands its ParamArray Args to ClearReportLabels as one array, in
        ' the order the caller listed the labels and the totals array, whatever the alias name
        ' says about filling or setting.
        ClearReportLabels(Args)
    End Sub
    Private Sub Blank_Footer_Header_Labels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub call_Report_Header(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub callAtrributesetting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clear_colunm_val(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Clear_Header(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearArray(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearExecutive(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFooterColumns(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearheading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearHeadingFooing(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearHeadingFooting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearheadrfootra(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearLabelText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearLableArray(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearLableValues(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearlbls(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearReportHeadFoot(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Editlblabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub EmptyLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub fillHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillHeadingandFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillReportData(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillReportHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FormatLabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FormatStrFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub funcHideCol(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Header_Footer_Lbl_Caption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub HeaderReportHelp(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub initializeStockHeaderandFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Label_Header(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Lbl_HeaderClear(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LedStateMate_Rev(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadHeadingData(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadLableHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadOneHading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadReportFooterArea(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadReportHeads(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadReportInitialSetting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadReportParameter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Mix001_ResetAllHeaderText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub MixReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub MONTHEND_365(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub MultiLingualColumnHeadingsReportLC6(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reportHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHead1113(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeader2222(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeaderLoad_ThreeColumn(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeadingSet(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetBasicReportSettings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeaderFields(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub resettotalfooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SalesAnalysis_Lbl_Clear(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Set_CompanyHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetFooterCaptionText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setfootervisible(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetLabelValue(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHeadFooterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetTotalArrayNull(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Throw_Foot(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub WriteReportFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ' The saved column widths of report ReportName put back on its list.
    Private Sub add_ExtraColuminList(ByVal ReportName As String, ByVal MastList As ListView)
        ' Every alias in this run forwards to LoadColumnWidths. ListView_ColInt is the alias the
        ' stage-wise report calls, after it has added its default columns.
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddColumnHeading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddLoadTempTable(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddWordFonts(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AlternateRowBackColor(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyListColumnWidths(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyReportSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AutoSizeColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub btnLast(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub buildColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub BuildListViewHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub calculatecolumnwidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub call_Report_Width(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ColumnSorter(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateBatchCurrStock(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateHeading1(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillCategoryWiseMaster(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillColInDB(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub fillistviewcolumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub fillmasterlistview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillMastList_Column(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub fillMastListColoumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillTmp(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub fndColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FormatListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub funcReportTemplateColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetListviewSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetObjectLevel(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub gFun_SetDisplayCurrencyFormats(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GridFormatWithMasterGrid(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub HideAllColumnsExcept(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub IniReportLoadData(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListView_ColInt(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListView_Form_Display(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListViewColumnsSize(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListViewSort(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadHiddenColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadLadgerHeadings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadLay(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadlistview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewColumnSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadLVLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadMasterListSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadReportColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadUserDispCols(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MasterSearchingList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MovLastRecord2(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub prcAssignListViewItemByMaster(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub reportComapny_Heading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportDesign(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportListColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportViewCols_Save(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub RptChangeColors(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SalesQryand(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetColumnDisplayIndex(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setColumnOrderWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetHeading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListColumnProperty(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListItemFontBold(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListLSN(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListViewColumnArray(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetMastFormat(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetMastListProperty(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetReportTypeAndDesc_Header(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Show_List_Intials(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Show_ListView_Columns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Showfilters(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub showMasterTitles(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub TagListview1(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub TitleTextboxCreate(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Trace(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub UpdateLVSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub UpdateReportHistoryIndex(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub WriteSearch_Log(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ' A row's cells readied before the report adds the row.
    Private Sub AddItemToGrid(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        ' Extra Flags are accepted and dropped, so only the list and the cells reach
        ' FillListValues.
        FillListValues(MastList, Cells)
    End Sub
    Private Sub btnPrintStatus(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub ChangeColor(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub PopulateDetailHeadingsInList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ' The footer totals as the report shows them.
    Private Function btnPrintStatus(ByVal MastList As ListView, ByVal Totals() As String) As String()
        ' Hands the list and the totals array to ShowListTotal and returns its array; this
        ' overload is told apart from the Sub of the same name by its String array parameter.
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function FitFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function funcDisplayReportFooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function GetGrandTotalOfEachColumn(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ' The list shown as whole-row lines under its column headings.
    Private Sub FitGrid(ByVal MastList As ListView)
        ' Every alias in this run applies the same style to the list and takes no report name.
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub gFSetListViewColProperty(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ProcessDisplayReport(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetListViewColumns(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ' A balance with its Dr/Cr side.
    Private Function ammounttranslation(ByVal amount As Double, ByVal Caption As Label) As String
        ' The Caption label is passed through with the amount, so the helper receives both the
        ' figure and the label.
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    ' A value as a quoted text literal in the SQL.
    Private Function mchar(ByVal text As String) As String
        ' The stage-wise report passes the lot number through this in both of its queries, for the
        ' ipd.lotno and lotno conditions.
        Return QuoteSqlString(text)
    End Function
    ' The codes of account group GroupCode and of every group under it, each followed by a comma.
    Private Function funcMasterGroup(ByVal GroupCode As Long) As String
        ' Takes a numeric group code, unlike the name-based aliases above that start from group
        ' names.
        Return GetSubGroupCodes(GroupCode)
    End Function
    ' The voucher dates from DateFrom to DateTo, both inclusive, as a condition on the dated column.
    Private Function getVoucherDateCondition(ByVal DateFrom As Date, ByVal DateTo As Date) As String
        ' Written as >= and <= so both end dates are included. The leading and trailing spaces let
        ' the text be joined to other SQL parts. Only a column named dated is tested, and both
        ' dates use FormatDateLiteral's defaults.
        Return " dated >= " & FormatDateLiteral(DateFrom) & " and dated <= " & FormatDateLiteral(DateTo) & " "
    End Function
    Private Function getVoucherDateTimeCondition(ByVal DateFrom As Date, ByVal DateTo As Date) As String
        ' These aliases take the same two dates and return the identical condition; no time part
        ' is added, whatever the first name suggests.
        Return getVoucherDateCondition(DateFrom, DateTo)
    End Function
    Private Function Date_Condition_SQL(ByVal DateFrom As Date, ByVal DateTo As Date) As String
        Return getVoucherDateCondition(DateFrom, DateTo)
    End Function
    Private Function Date_Condition_SQL2(ByVal DateFrom As Date, ByVal DateTo As Date) As String
        Return getVoucherDateCondition(DateFrom, DateTo)
    End Function
    Private Function Period_check1(ByVal DateFrom As Date, ByVal DateTo As Date) As String
        Return getVoucherDateCondition(DateFrom, DateTo)
    End Function
    Private Function Period_check_Vchnum(ByVal DateFrom As Date, ByVal DateTo As Date) As String
        Return getVoucherDateCondition(DateFrom, DateTo)
    End Function
    ' A period filter's date.
    Private Function Period_check(ByVal Period As Date) As Date
        ' Returns the date unchanged; callers get no check, rounding or conversion.
        Return Period
    End Function
    Private Function Period_check_InDateFromat(ByVal Period As Date) As Date
        Return Period
    End Function
    ''' <summary>
    ''' The tag fields the party transaction drill-down reads, as MixReport.loadSalesPartyGroupWiseStandardMonthly2 writes them: the
    ''' master field shown (4: Name, or Alias with ShowAlias) and the unit (3: Main).
    ''' </summary>
    Private Function getMastName(ByVal Field As Integer, ByVal ShowAlias As Boolean) As String
        ' Field 3 wins over ShowAlias: (3, True) gives "Main", (4, True) gives "Alias" and (4,
        ' False) gives "Name". Any field other than 3 is treated like 4.
        If Field = 3 Then Return "Main"
        If ShowAlias Then Return "Alias"
        Return "Name"
    End Function
    ''' <summary>
    ''' Why a party's GSTIN is not valid, for the Party With Invalid GSTIN report; "" when it is. A
    ''' GSTIN is 15 characters: the two-digit code of the party's state, the PAN (five letters,
    ''' four digits, a letter), the entity number, Z and a check character.
    ''' </summary>
    Private Function GSTVAL(ByVal GSTIN As String, ByVal StateName As String, ByVal StateCode As Integer) As String
        ' A character's value is its position in CodeChars less one: "0" to "9" are 0 to 9, and
        ' "A" to "Z" are 10 to 35.
        Const CodeChars As String = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        Dim Sum As Integer, Index As Integer, Product As Integer
        ' Upper-casing and trimming first means lower-case input or surrounding spaces are
        ' accepted, and every later check sees the cleaned text.
        GSTIN = UCase(Trim(GSTIN))
        ' The checks run from cheapest to costliest, and the first one that fails gives the
        ' message; a blank entry never reaches the length test.
        If GSTIN = "" Then Return "GSTIN not entered"
        If Len(GSTIN) <> 15 Then Return "GSTIN must have 15 characters"
        ' The pattern reads as two digits, five letters, four digits, a letter, a letter or digit,
        ' a literal Z, then a letter or digit. Any character outside those classes fails here,
        ' before the state and check-character tests.
        If Not GSTIN Like "##[A-Z][A-Z][A-Z][A-Z][A-Z]####[A-Z][0-9A-Z]Z[0-9A-Z]" Then Return "GSTIN is not in the PAN based format"
        ' Val turns the two leading digits into a number, so "07" matches a StateCode of 7. The
        ' message quotes the two characters as entered.
        If Val(GSTIN.Substring(0, 2)) <> StateCode Then Return "State code " & GSTIN.Substring(0, 2) & " does not match the state " & StateName
        ' Only the first 14 characters are summed; the fifteenth is the check character compared
        ' at the end. Sum starts at 0 on every call because it is a local.
        For Index = 1 To 14
            ' Mid counts from 1, so odd places are weighted 1 and even places 2. For example, "Z"
            ' at an even place gives 35 × 2 = 70.
            Product = (InStr(CodeChars, Mid(GSTIN, Index, 1)) - 1) * IIf(Index Mod 2 = 0, 2, 1)
            ' A product is split into its quotient and remainder by 36 and both are added. For 70
            ' that is 1 + 34 = 35; an "A" at an odd place adds 10.
            Sum = Sum + Product \ 36 + Product Mod 36
        Next
        ' The expected character is at (36 − Sum Mod 36) Mod 36 plus one in CodeChars. A Sum of 10
        ' gives 26, place 27, "Q"; a multiple of 36 gives "0". Substring counts from 0, so
        ' Substring(14, 1) is the fifteenth character.
        If Mid(CodeChars, (36 - Sum Mod 36) Mod 36 + 1, 1) <> GSTIN.Substring(14, 1) Then Return "Check character of GSTIN is wrong"
        Return ""
    End Function
    ''' <summary>
    ''' The stock value, as on Dated, of the items under item group GroupCode at any depth, each
    ''' valued by the company's costing method. MCCode 0 takes every material centre.
    ''' </summary>
    Private Function Mix003_GetStkValueInDateAsOn(ByVal GroupCode As Double, ByVal Dated As Date, ByVal MCCode As Long) As Double
        Dim Total As Double
        ' The group code is turned into a name and then into the list of that group and all groups
        ' under it, closed with "-1)". Only masters of type 6 directly in one of those groups are
        ' valued.
        Dim rs As ADODB.Recordset = QueryExecutor.RunSqlQueryReturn("select code from master1 where mastertype=6 and parentgrp in (" & GroupCodeWithUnderGroup(MasterData.MasterCode2Name(GroupCode)) & "-1)", 1)
        Do Until rs.EOF
            ' The test runs once per item: 0 values each item across all material centres, and any
            ' other code values it in that centre only.
            If MCCode = 0 Then
                Total = Total + MasterData.ItemCostingValueWithoutMC(rs.Fields("code").Value, Dated)
            Else
                Total = Total + MasterData.ItemCostingValue(rs.Fields("code").Value, MCCode, Dated)
            End If
            rs.MoveNext()
        Loop
        ' Returns 0 when the group list holds no item, since the loop then never runs.
        Return Total
    End Function
    ' MixReport.loadPendingStockTransferReportdet reaches BlankIfNull through Math1, another name for this report.
    Private ReadOnly Property Math1 As MixReport
        Get
            ' Returns this same instance, so calls through Math1 reach the members of this class
            ' and no new report object is made.
            Return Me
        End Get
    End Property
    ' The record types the order and work order reports select by.
    Private Enum RecType
        ''' <summary>
        ''' RecType.WorkOrderRec and RecordType.JobWorkChalan carry the same value, 41, so either
        ''' name selects the same records.
        ''' </summary>
        WorkOrderRec = 41
    End Enum
    Private Enum RecordType
        JobWorkChalan = 41
    End Enum
    ' The voucher types of the purchase requisition list: the requisition and its serial numbers
    ' carry the requisition's type; sales challan serial numbers are left out.
    Private Enum enumTranType
        ''' <summary>
        ''' Two members share one value, so a value of this enum cannot tell a requisition print
        ''' from a branch transfer issue; comparing with either name matches both.
        ''' </summary>
        PurchaseRequisitionPrint = GlobalConstant.PURCHASE_REQUISITION
        BranchTransferMaterialIssue = GlobalConstant.PURCHASE_REQUISITION
        SalesChallan = GlobalConstant.MATERIAL_ISSUE
    End Enum
    Private Enum EnumMasterType
        ''' <summary>
        ''' Each member takes its value from MasterConfig.eMasterType, so these names stay in step
        ''' with the shared master types. AccountMachine maps to Material_Center.
        ''' </summary>
        ItemGroup = MasterConfig.eMasterType.ItemGroup
        Item = MasterConfig.eMasterType.Item
        ItemCategory = MasterConfig.eMasterType.ItemCategory
        AccountCategory = MasterConfig.eMasterType.AccountCategory
        AccountMachine = MasterConfig.eMasterType.Material_Center
        Bin = MasterConfig.eMasterType.Bin
    End Enum
    ' An item group whose parameters follow the common configuration (group -1).
    Private Enum EnumParameterConfig
        ''' <summary>
        ''' Takes its value from MasterConfig.EnumGrpCategory.DefaultConfig, so it matches whatever
        ''' value that shared member holds.
        ''' </summary>
        PONone = MasterConfig.EnumGrpCategory.DefaultConfig
    End Enum
    Private Enum CommandTypeValues
        ''' <summary>
        ''' Lets calls that name adCmdText through this enum pass ADODB's own text command type.
        ''' </summary>
        adCmdText = ADODB.CommandTypeEnum.adCmdText
    End Enum
    Private Class UDT
        Public Enum MasterType
            ''' <summary>
            ''' Nested so that names such as UDT.MasterType.Item resolve inside this class to the
            ''' shared item master type.
            ''' </summary>
            Item = MasterConfig.eMasterType.Item
        End Enum
        ' An item group with its own parameter configuration.
        Public Enum MasterParameterConfigType
            ''' <summary>
            ''' The opposite of EnumParameterConfig.PONone, taken from the shared GroupConfig
            ''' category.
            ''' </summary>
            [SINGLE] = MasterConfig.EnumGrpCategory.GroupConfig
        End Enum
    End Class
    ' A text as a quoted literal for a ReportLoadData row.
    Private Function f50(ByVal text As String) As String
        ' Every alias in this run quotes its text through QuoteSqlString, the same helper mchar
        ' uses, so they all give identical SQL text.
        Return QuoteSqlString(text)
    End Function
    Private Function FixG(ByVal text As String) As String
        Return QuoteSqlString(text)
    End Function
    Private Function encodetext(ByVal text As String) As String
        Return QuoteSqlString(text)
    End Function
    Private Function SqlEscapeString(ByVal text As String) As String
        Return QuoteSqlString(text)
    End Function
    ''' <summary>A column of ReportLoadData and the SQL text of its value, for one INSERT.</summary>
    Private Class ListDet
        ''' <summary>
        ''' The fields are public and writable; Key and Value below only read them, so changing
        ''' FieldName also changes Key.
        ''' </summary>
        Public FieldName As String
        Public FieldValue As String
        Public Sub New(ByVal Name As String, ByVal Value As String)
            FieldName = Name
            FieldValue = Value
        End Sub
        ''' <summary>
        ''' Key and Value give read-only names over the same two fields, for callers that read a
        ''' pair by those names.
        ''' </summary>
        Public ReadOnly Property Key As String
            Get
                Return FieldName
            End Get
        End Property
        Public ReadOnly Property Value As String
            Get
                Return FieldValue
            End Get
        End Property
    End Class
    ' The names the stock summary reports give the same pair.
    Private Class kvp
        Inherits ListDet
        ''' <summary>
        ''' The three subclasses below add nothing but a constructor that passes both values to
        ''' ListDet, so each behaves exactly like ListDet under its own name.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal Value As String)
            MyBase.New(Name, Value)
        End Sub
    End Class
    Private Class TagDateClass
        Inherits ListDet
        Public Sub New(ByVal Name As String, ByVal Value As String)
            MyBase.New(Name, Value)
        End Sub
    End Class
    Private Class KeyValuePair
        Inherits ListDet
        Public Sub New(ByVal Name As String, ByVal Value As String)
            MyBase.New(Name, Value)
        End Sub
    End Class
#End Region
End Class
