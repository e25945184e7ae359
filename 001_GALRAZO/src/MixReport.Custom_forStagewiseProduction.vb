' Builds the stage-wise production report in a ListView. It lays out eighteen columns and fills
' the heading labels from the filter list. One joined SQL query then gathers production, job-work,
' packing and sale figures, and each result row becomes one list row. For every row, a second
' query collects the voucher codes and series of that row's lot and packs them into the row's Tag.
' Later rows of a lot blank the figures that repeat the row before them, and the footer totals in
' Throw_Total_Footer add only the figures shown. Progress and stopping are shared through
' AppGlobals.reportAbort and AppGlobals.tmpentercnt, and the region at the end maps the helper
' names the reports use onto shared label, width, format, date and group routines.
Partial Public Class MixReport


    ''' <summary>
    ''' With RefreshReport checked, this builds the report only once: the first call sets
    ''' ReportReload to True, and later calls take the first branch and only stop and hide the
    ''' progress. With the box unchecked, each call clears and rebuilds the list. ReportFilters must
    ''' hold the lot flag at index 0, the lot at 1 and the two dates at 2 and 3. Throw_Total_Footer
    ''' needs at least eighteen slots, because indices 7 and 9 to 17 collect the column totals.
    ''' </summary>
    Public Sub Custom_forStagewiseProduction(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowNo As Integer
        ' Both flags are read before ReportReload is set, so the checkbox only holds the report
        ' back once a build has already run.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting the ByRef flag here is what makes the next call with RefreshReport checked
            ' skip the rebuild.
            ReportReload = True


            LableHading.Text = "STAGE WISE PRODUCTION"
            ' Items and columns are both removed, so no earlier report's layout or rows stay
            ' behind before the columns below are added.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer is passed along with the labels to be blanked, so every total
            ' starts empty; that is why each total below first turns a blank slot into 0 before
            ' adding to it.
            Call Label_header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The eighteen columns are added in the same order as Columner indices 0 to 17, and
            ' each cell is written into the slot of its column.
            MastList.Columns.Add("LOT NO. ", 60, HorizontalAlignment.Left)
            MastList.Columns.Add("DATE. ", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("GREY ITEM NAME ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("QTY CONSUMERD ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("ITEM NAME ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("MAIN UNIT ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("PROGRAMME ", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("BALANCE fOR J/W", 150, HorizontalAlignment.Right)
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

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Only the exact text "Y" counts as a lot filter; any other value shows ALL here and
            ' adds no lot condition to the query.
            If ReportFilters(0) = "Y" Then
                Lbl_Header2.Text = "Lot No : " & ReportFilters(1) & ""
            Else
                Lbl_Header2.Text = "Lot No : ALL"
            End If

            ' Advance is the constant CompanyDateTypeAD, so the myformat display is used only when
            ' the company date type equals that value; every other type prints both dates as
            ' dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType <> Advance Then
                Lbl_Header3.Text = "Date From : " + CDate(ReportFilters(2)).ToString("dd-MM-yyyy") + " To : " + CDate(ReportFilters(3)).ToString("dd-MM-yyyy")
            Else
                Lbl_Header3.Text = " Date From : " + myformat(CDate(ReportFilters(2))) + "To : " + myformat(CDate(ReportFilters(3)))
            End If

            ' The array has 21 slots, but only indices 0 to 17 carry report cells, and the same
            ' array is reused and cleared for every row.
            Dim Columner(20) As String
            ' The saved widths are loaded after the columns exist, so they replace the default
            ' widths given to Columns.Add above.
            Call StagePurcColumner("StagePurcColumner", MastList)
            Dim Cntr As Integer = 0

            Dim query As String = ""

            ' The outer select takes each production row (rpt) and adds job-order, job-receipt,
            ' packing-issue, packing-receipt and sale figures. Most of these figures are stored as
            ' negative quantities and are multiplied by -1 so they read as positive.
            query += "      SELECT   rpt.*,  jw.name AS jobworker,  ipd2.mainqty * -1 AS programme, vj2.v17 AS wastage, vj2.v3 * -1 AS ready,"
            query += "  ipd3.issuejobQty1 * -1 AS issuejobQty, ipd4.mainqty AS jobpackingroom, ipd5.mainqty * -1 AS saleqty"
            ' The rpt subquery lists every production output line in the date range, with its
            ' item, unit, grey item and consumed quantity.
            query += " FROM  (  SELECT   ipd.LotNo, ipd.dated, ipd.para1, m.name AS itemname,ipd.itemcode, ipd.mainqty AS prod_output, gry.name AS Gry_itmname,"
            ' rn numbers the output lines within each lot by itemsrno, so only the first line of a
            ' lot gets rn = 1, and the joins below use that to attach job and sale figures to it
            ' alone.
            query += "  cons.qtyconsumed, u.name AS unit,  ROW_NUMBER()  OVER (  PARTITION BY ipd.LotNo ORDER BY ipd.itemsrno ) AS rn"
            query += "   FROM ItemParameterDetails as ipd"
            query += "  LEFT JOIN master1 as m ON m.code = ipd.itemcode"
            ' Lines with itemsrno above 1000 on a production voucher are treated as consumed
            ' material. g takes the highest item code among them as the grey item, and cons sums
            ' their quantities, turned positive, per voucher.
            query += "    LEFT JOIN ( SELECT vchcode, MAX(itemcode) AS itemcode FROM ItemParameterDetails  WHERE vchtype = 6 AND itemsrno > 1000"
            query += "    GROUP BY vchcode ) g ON g.vchcode = ipd.vchcode"
            query += "  LEFT JOIN master1 gry ON gry.code = g.itemcode"
            query += "   LEFT JOIN (  SELECT vchcode, SUM(mainqty) * -1 AS qtyconsumed  FROM ItemParameterDetails   WHERE vchtype = 6 AND itemsrno > 1000"
            query += "     GROUP BY vchcode  ) cons ON cons.vchcode = ipd.vchcode  LEFT JOIN master1 as  u ON u.code = m.v1"
            ' Only lines numbered 1000 or below become report rows; the consumed lines reach the
            ' report only through g and cons.
            query += "     WHERE ipd.vchtype = 6 And ipd.itemsrno <= 1000"
            If ReportFilters(0) = "Y" Then
                ' The lot number goes through QuoteSqlString so it is quoted as a text literal.
                query = query + " and ipd.lotno = " + QuoteSqlString(CStr(ReportFilters(1)))
            End If
            ' BETWEEN includes both end dates, and the literals come from SqlDate, so their form
            ' depends on that helper.
            query += " and ipd.dated between  " & SqlDate(CDate(ReportFilters(2)), 0, False) & "and" & SqlDate(CDate(ReportFilters(3)), 0, False) & " ) rpt"

            ' Every later join is tied to rn = 1, so for any other output line of a lot all job,
            ' packing and sale columns come back NULL and show blank.
            query += "  LEFT JOIN ItemParameterDetails ipd2"
            query += "  ON rpt.rn = 1 AND ipd2.lotno = rpt.lotno AND ipd2.para1 = rpt.para1 AND ipd2.vchtype = 11"
            query += " LEFT JOIN master1 jw  ON rpt.rn = 1 AND jw.code = ipd2.mastercode2"
            ' vj finds the job of the job-order voucher, and vj2 is the type-4 entry of that same
            ' job, which supplies ready (v3, sign flipped) and wastage (v17).
            query += " LEFT JOIN VchJobDetails vj ON rpt.rn = 1 AND vj.vchcode = ipd2.vchcode"
            query += " LEFT JOIN VchJobDetails vj2 ON rpt.rn = 1 AND vj2.jobid = vj.jobid AND vj2.vchtype = 4"
            ' ipd3 sums the packing-issue lines (type 8, above 1000) per voucher and item for the
            ' lot; if there are several such vouchers, the first output line repeats once per
            ' voucher.
            query += " LEFT JOIN (  SELECT lotno, para1, vchcode,itemcode, SUM(mainqty) AS issuejobQty1  FROM ItemParameterDetails  WHERE vchtype = 8 AND itemsrno > 1000"
            query += "    GROUP BY lotno, para1, vchcode,itemcode) ipd3 ON rpt.rn = 1   AND ipd3.lotno = rpt.lotno  AND ipd3.para1 = rpt.para1 and ipd3.itemcode = rpt.itemcode "
            ' ipd4 is the output line of the same packing voucher, giving the quantity received
            ' from packing, and ipd5 is the type-9 sale line matching its lot and para1.
            query += " LEFT JOIN ItemParameterDetails ipd4  ON rpt.rn = 1  AND ipd4.lotno = ipd3.lotno AND ipd4.vchcode = ipd3.vchcode "
            query += " AND ipd4.itemsrno <= 1000"
            query += " LEFT JOIN ItemParameterDetails ipd5 ON rpt.rn = 1 AND ipd5.lotno = ipd4.lotno AND ipd5.para1 = ipd4.para1 AND ipd5.vchtype = 9"

            Dim lot As String = ""
            ' prevLot starts at a fixed text, so unless the first lot equals that text, the first
            ' row takes the new-lot branch.
            Dim prevLot As String = "-696969"
            ' These three start at fixed odd values so the first comparison in the repeat branch
            ' is not equal by chance. Like the other carried figures, they are not reset when a
            ' new lot starts.
            Dim Gomuddal5 As Double = -99966
            Dim packBalance As Double = -69696
            Dim profinalqty As Double = -99987
            Dim GrtItem As String = ""
            Dim purcrec As String = ""
            Dim jw As String = ""


            Dim rsRow As New ADODB.Recordset
            Dim rsRowdetail As New ADODB.Recordset
            ' The whole report comes from this one recordset; RecordCount is used for the progress
            ' bar, so it must be known before the loop.
            rsRowdetail = QueryExecutor.RunSqlQueryReturn(query, 1)

            ' These codes go into each row's Tag and are set again for each row from its lot.
            Dim prodVchcode, jobOrderVchcode, jobRecVchcode, packIssueVchcode, saleVchcode As Long
            Dim prodSeries, jobOrderSeries, jobRecSeries, packIssueSeries, saleSeries As Long
            Dim totcon As Double
            Dim Gomuddal As Double
            Dim Gomuddal2 As Double
            Dim Gomuddal3 As Double
            Dim Gomuddal4 As Double

            ' These hold the last shown value of each packing and sale figure, which the repeat
            ' branch compares against.
            Dim issuejobQty As Double
            Dim jobpackingroom As Double
            Dim saleqty As Double

            ' Counting from 1 means the first row already shows its share of progress; with 3 rows
            ' the bar goes 33, 67, 100 once the division result is rounded into the Integer Value.
            ReportRowNo = 1
            While rsRowdetail.EOF = False
                ' Nothing here sets reportAbort to False, and the method sets it to True when it
                ' ends, so the caller must clear it before a build or no row will be added.
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = (ReportRowNo / rsRowdetail.RecordCount) * 100
                ReportRowNo += 1
                ' Fill Columns--------
                Columner(0) = ""
                Columner(1) = ""
                Columner(2) = ""
                Columner(3) = ""
                Columner(4) = ""
                Columner(5) = ""
                Columner(6) = ""
                Columner(7) = ""
                Columner(8) = ""
                Columner(9) = ""
                Columner(10) = ""
                Columner(11) = ""
                Columner(12) = ""
                Columner(13) = ""
                Columner(14) = ""
                Columner(15) = ""
                Columner(16) = ""
                Columner(17) = ""
                Columner(18) = ""

                ' A NULL lot keeps the previous row's lot, so such a row is treated as part of
                ' that lot and reuses its voucher lookup.
                If Not IsDBNull(rsRowdetail("LotNo").Value) Then
                    lot = rsRowdetail("LotNo").Value
                End If

                ' This query lists every distinct voucher that carries the lot, with the series of
                ' each voucher read from tran1, and it runs once per report row, not once per lot.
                query = " select  distinct  vchcode , vchtype	,(select seriescode from tran1 where  vchcode = ItemParameterDetails.vchcode) as series  from ItemParameterDetails  "
                query += " where    lotno =  " & QuoteSqlString(lot)

                rsRow = QueryExecutor.RunSqlQueryReturn(query, 1)
                ' The codes are cleared for each row, so a voucher type the lot does not have
                ' stays 0 in the Tag.
                prodVchcode = 0 : jobOrderVchcode = 0 : jobRecVchcode = 0 : packIssueVchcode = 0 : saleVchcode = 0
                prodSeries = 0 : jobOrderSeries = 0 : jobRecSeries = 0 : packIssueSeries = 0 : saleSeries = 0

                ' When a lot has more than one voucher of a type, the one read last is kept.
                For i As Integer = 0 To rsRow.RecordCount - 1
                    If rsRow("vchtype").Value = 6 Then
                        prodVchcode = rsRow(0).Value
                        prodSeries = rsRow(2).Value
                    ElseIf rsRow("vchtype").Value = 11 Then
                        jobOrderVchcode = rsRow(0).Value
                        jobOrderSeries = rsRow(2).Value
                    ElseIf rsRow("vchtype").Value = 4 Then
                        jobRecVchcode = rsRow(0).Value
                        jobRecSeries = rsRow(2).Value
                    ElseIf rsRow("vchtype").Value = 8 Then
                        packIssueVchcode = rsRow(0).Value
                        packIssueSeries = rsRow(2).Value
                    ElseIf rsRow("vchtype").Value = 9 Then
                        saleVchcode = rsRow(0).Value
                        saleSeries = rsRow(2).Value
                    End If
                    rsRow.MoveNext()
                Next
                rsRow.Close()
                ' A row opens a new lot when its lot differs from the row before, so grouping only
                ' works while rows of one lot come back one after another.
                If Not prevLot = lot Then
                    Columner(0) = lot

                    '2nd column date

                    If Not IsDBNull(rsRowdetail("dated").Value) Then
                        Columner(1) = rsRowdetail("dated").Value
                    End If

                    If Not IsDBNull(rsRowdetail("Gry_itmname").Value) Then
                        Columner(2) = rsRowdetail("Gry_itmname").Value
                    End If


                    '3RD COLUMN 
                    If Not IsDBNull(rsRowdetail("qtyconsumed").Value) Then
                        ' The grey item and the consumed quantity are shown only on the first row
                        ' of a lot and are never added to a footer total.
                        Columner(3) = RoundText(rsRowdetail("qtyconsumed").Value, 2)
                    End If

                    '4TH COLUMN 'MAIN ITEM NAME
                    If Not IsDBNull(rsRowdetail("itemname").Value) Then
                        Columner(4) = rsRowdetail("itemname").Value
                    End If

                    '5TH COLUMN MAIN UNIT
                    If Not IsDBNull(rsRowdetail("unit").Value) Then
                        Columner(5) = rsRowdetail("unit").Value
                    End If

                    '6TH COLUMN 'PRODUCTION OTY
                    If Not IsDBNull(rsRowdetail("prod_output").Value) Then
                        Columner(6) = RoundText(rsRowdetail("prod_output").Value, 2)
                    End If

                    '7TH COLUMN 'BALANCE
                    If Not IsDBNull(rsRowdetail("prod_output").Value) And Not IsDBNull(rsRowdetail("programme").Value) Then
                        ' The balance is the production output less the quantity issued for job
                        ' work, for example 500 - 320 = 180.
                        Columner(7) = RoundText(((rsRowdetail("prod_output").Value) - (rsRowdetail("programme").Value)), 2)
                        ' A blank slot becomes 0 so CDbl can read it. Every total is rounded to 2
                        ' places after each addition, so it is a sum of rounded steps.
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                        Throw_Total_Footer(7) = RoundText(CDbl(Throw_Total_Footer(7)) + CDbl((rsRowdetail("prod_output").Value) - (rsRowdetail("programme").Value)), 2)
                        ' This stored figure is what the next row of the same lot is compared with
                        ' before it shows or totals its balance.
                        Gomuddal = ((rsRowdetail("prod_output").Value) - (rsRowdetail("programme").Value))
                    End If

                    '8TH COLUMN  JOBWORKER NAME
                    If Not IsDBNull(rsRowdetail("jobworker").Value) Then
                        Columner(8) = rsRowdetail("jobworker").Value
                        ' jw keeps the last job worker shown, so the next row can blank a repeated
                        ' name.
                        jw = rsRowdetail("jobworker").Value
                    End If

                    ' 9TH COLUMN 'ISSUED FOR J/W
                    If Not IsDBNull(rsRowdetail("programme").Value) Then
                        Columner(9) = RoundText(rsRowdetail("programme").Value, 2)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = RoundText(CDbl(Throw_Total_Footer(9)) + CDbl(rsRowdetail("programme").Value), 2)
                        Gomuddal2 = rsRowdetail("programme").Value
                    End If

                    '10TH COLUMN 'rec after J/w
                    If Not IsDBNull(rsRowdetail("ready").Value) Then
                        Columner(10) = RoundText(rsRowdetail("ready").Value, 2)
                        If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                        Throw_Total_Footer(10) = RoundText(CDbl(Throw_Total_Footer(10)) + CDbl(rsRowdetail("ready").Value), 2)
                        Gomuddal3 = rsRowdetail("ready").Value
                    End If

                    '11TH COLUMN 'WASTAGE QTY
                    If Not IsDBNull(rsRowdetail("wastage").Value) Then
                        Columner(11) = RoundText(rsRowdetail("wastage").Value, 2)
                        If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                        Throw_Total_Footer(11) = RoundText(CDbl(Throw_Total_Footer(11)) + CDbl(rsRowdetail("wastage").Value), 2)
                        Gomuddal4 = rsRowdetail("wastage").Value
                    End If

                    '12TH COLUMN 'pending QTY
                    If Not IsDBNull(rsRowdetail("programme").Value) AndAlso Not IsDBNull(rsRowdetail("ready").Value) AndAlso Not IsDBNull(rsRowdetail("wastage").Value) Then
                        ' Pending is the quantity issued less ready plus wastage, for example 320
                        ' - (300 + 5) = 15. It is shown only when all three are present.
                        Columner(12) = RoundText(CDbl(rsRowdetail("programme").Value) - (CDbl(rsRowdetail("ready").Value) + CDbl(rsRowdetail("wastage").Value)), 2)
                        If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                        Throw_Total_Footer(12) = RoundText(CDbl(Throw_Total_Footer(12)) + CDbl(rsRowdetail("programme").Value) - (CDbl(rsRowdetail("ready").Value) + CDbl(rsRowdetail("wastage").Value)), 2)
                        Gomuddal5 = CDbl(rsRowdetail("programme").Value) - (CDbl(rsRowdetail("ready").Value) + CDbl(rsRowdetail("wastage").Value))

                    End If

                    '13TH COLUMN 'ISSUED FOR PACKING
                    If Not IsDBNull(rsRowdetail("issuejobQty").Value) Then
                        Columner(13) = RoundText(rsRowdetail("issuejobQty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                        Throw_Total_Footer(13) = RoundText(CDbl(Throw_Total_Footer(13)) + CDbl(rsRowdetail("issuejobQty").Value), 2)
                        issuejobQty = rsRowdetail("issuejobQty").Value
                    End If

                    '14TH COLUMN
                    If Not IsDBNull(rsRowdetail("jobpackingroom").Value) Then
                        Columner(14) = RoundText(rsRowdetail("jobpackingroom").Value, 2)
                        If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                        Throw_Total_Footer(14) = RoundText(CDbl(Throw_Total_Footer(14)) + CDbl(rsRowdetail("jobpackingroom").Value), 2)
                        jobpackingroom = rsRowdetail("jobpackingroom").Value
                    End If

                    '15TH COLUMN 'PACKING ROOM BALANCE
                    If Not IsDBNull(rsRowdetail("issuejobQty").Value) AndAlso Not IsDBNull(rsRowdetail("jobpackingroom").Value) Then
                        ' The packing room balance is the quantity issued for packing less the
                        ' quantity received back, for example 200 - 180 = 20.
                        Columner(15) = RoundText(CDbl(rsRowdetail("issuejobQty").Value) - CDbl(rsRowdetail("jobpackingroom").Value), 2)
                        If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                        Throw_Total_Footer(15) = RoundText(CDbl(Throw_Total_Footer(15)) + CDbl(rsRowdetail("issuejobQty").Value) - CDbl(rsRowdetail("jobpackingroom").Value), 2)
                        packBalance = CDbl(rsRowdetail("issuejobQty").Value) - CDbl(rsRowdetail("jobpackingroom").Value)
                    End If

                    '16TH COLUMN
                    If Not IsDBNull(rsRowdetail("saleqty").Value) Then
                        Columner(16) = RoundText(rsRowdetail("saleqty").Value, 2)
                        If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                        Throw_Total_Footer(16) = RoundText(CDbl(Throw_Total_Footer(16)) + CDbl(rsRowdetail("saleqty").Value), 2)
                        saleqty = rsRowdetail("saleqty").Value

                    End If

                    '17TH COLUMN  STOCK BALANCE 
                    If Not IsDBNull(rsRowdetail("jobpackingroom").Value) AndAlso Not IsDBNull(rsRowdetail("saleqty").Value) Then
                        ' The stock balance is the quantity received from packing less the
                        ' quantity sold, for example 180 - 150 = 30.
                        Columner(17) = RoundText(CDbl(rsRowdetail("jobpackingroom").Value) - CDbl(rsRowdetail("saleqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                        Throw_Total_Footer(17) = RoundText(CDbl(Throw_Total_Footer(17)) + CDbl(rsRowdetail("jobpackingroom").Value) - CDbl(rsRowdetail("saleqty").Value), 2)
                        profinalqty = CDbl(rsRowdetail("jobpackingroom").Value) - CDbl(rsRowdetail("saleqty").Value)
                    End If

                Else
                    ' This branch handles further rows of the same lot. The lot, date, grey item
                    ' and consumed quantity stay blank, while the item, unit and output are always
                    ' shown.
                    Columner(0) = ""
                    Columner(1) = ""
                    Columner(2) = ""
                    Columner(3) = ""

                    If Not IsDBNull(rsRowdetail("itemname").Value) Then
                        Columner(4) = rsRowdetail("itemname").Value
                    End If

                    '5TH COLUMN MAIN UNIT
                    If Not IsDBNull(rsRowdetail("unit").Value) Then
                        Columner(5) = rsRowdetail("unit").Value
                    End If

                    '6TH COLUMN 'PRODUCTION OTY
                    If Not IsDBNull(rsRowdetail("prod_output").Value) Then
                        Columner(6) = RoundText(rsRowdetail("prod_output").Value, 2)
                    End If

                    '7TH COLUMN 'BALANCE
                    If Not IsDBNull(rsRowdetail("prod_output").Value) And Not IsDBNull(rsRowdetail("programme").Value) Then
                        ' A figure is shown and added to its total only when it differs from the
                        ' one stored before it. If the rows give 180, 180, 150, the second 180 is
                        ' blank, but 180, 150, 180 shows and adds 180 twice.
                        If Gomuddal <> ((rsRowdetail("prod_output").Value) - (rsRowdetail("programme").Value)) Then
                            Columner(7) = RoundText(((rsRowdetail("prod_output").Value) - (rsRowdetail("programme").Value)), 2)
                            If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                            Throw_Total_Footer(7) = RoundText(CDbl(Throw_Total_Footer(7)) + CDbl((rsRowdetail("prod_output").Value) - (rsRowdetail("programme").Value)), 2)
                        Else
                            Columner(7) = ""
                        End If
                        ' The stored figure is updated even when the cell is blank, so the next
                        ' row is compared with this row, not with the last row that showed a
                        ' value.
                        Gomuddal = ((rsRowdetail("prod_output").Value) - (rsRowdetail("programme").Value))
                    Else
                        Columner(7) = ""
                    End If

                    '8TH COLUMN  JOBWORKER NAME
                    If Not IsDBNull(rsRowdetail("jobworker").Value) Then
                        ' A job worker name equal to the last one stored is left blank. That name
                        ' is not cleared when a new lot starts, and a new lot always shows it.
                        If jw <> rsRowdetail("jobworker").Value Then
                            Columner(8) = rsRowdetail("jobworker").Value
                        Else
                            Columner(8) = ""
                        End If
                        jw = rsRowdetail("jobworker").Value
                    Else
                        Columner(8) = ""
                    End If

                    ' 9TH COLUMN 'ISSUED FOR J/W
                    If Not IsDBNull(rsRowdetail("programme").Value) Then
                        If Gomuddal2 <> rsRowdetail("programme").Value Then
                            Columner(9) = RoundText(rsRowdetail("programme").Value, 2)
                            If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                            Throw_Total_Footer(9) = RoundText(CDbl(Throw_Total_Footer(9)) + CDbl(rsRowdetail("programme").Value), 2)
                        Else
                            Columner(9) = ""
                        End If
                        Gomuddal2 = rsRowdetail("programme").Value
                    Else
                        Columner(9) = ""
                    End If

                    '10TH COLUMN 'rec after J/w
                    If Not IsDBNull(rsRowdetail("ready").Value) Then
                        If Gomuddal3 <> rsRowdetail("ready").Value Then
                            Columner(10) = RoundText(rsRowdetail("ready").Value, 2)
                            If Len(Trim(Throw_Total_Footer(10))) = 0 Then Throw_Total_Footer(10) = 0
                            Throw_Total_Footer(10) = RoundText(CDbl(Throw_Total_Footer(10)) + CDbl(rsRowdetail("ready").Value), 2)
                        Else
                            Columner(10) = ""
                        End If
                        Gomuddal3 = rsRowdetail("ready").Value
                    Else
                        Columner(10) = ""
                    End If

                    '11TH COLUMN 'WASTAGE QTY
                    If Not IsDBNull(rsRowdetail("wastage").Value) Then
                        If Gomuddal4 <> rsRowdetail("wastage").Value Then
                            Columner(11) = RoundText(rsRowdetail("wastage").Value, 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then Throw_Total_Footer(11) = 0
                            Throw_Total_Footer(11) = RoundText(CDbl(Throw_Total_Footer(11)) + CDbl(rsRowdetail("wastage").Value), 2)
                        Else
                            Columner(11) = ""
                        End If
                        Gomuddal4 = rsRowdetail("wastage").Value
                    Else
                        Columner(11) = ""
                    End If

                    '12TH COLUMN 'pending QTY
                    If Not IsDBNull(rsRowdetail("programme").Value) AndAlso Not IsDBNull(rsRowdetail("ready").Value) AndAlso Not IsDBNull(rsRowdetail("wastage").Value) Then
                        ' The pending figure is compared as a whole, so it shows whenever the
                        ' difference changes, even if one of its three parts repeats.
                        If Gomuddal5 <> CDbl(rsRowdetail("programme").Value) - (CDbl(rsRowdetail("ready").Value) + CDbl(rsRowdetail("wastage").Value)) Then
                            Columner(12) = RoundText(CDbl(rsRowdetail("programme").Value) - (CDbl(rsRowdetail("ready").Value) + CDbl(rsRowdetail("wastage").Value)), 2)
                            If Len(Trim(Throw_Total_Footer(12))) = 0 Then Throw_Total_Footer(12) = 0
                            Throw_Total_Footer(12) = RoundText(CDbl(Throw_Total_Footer(12)) + CDbl(rsRowdetail("programme").Value) - (CDbl(rsRowdetail("ready").Value) + CDbl(rsRowdetail("wastage").Value)), 2)
                        Else
                            Columner(12) = ""
                        End If
                        Gomuddal5 = CDbl(rsRowdetail("programme").Value) - (CDbl(rsRowdetail("ready").Value) + CDbl(rsRowdetail("wastage").Value))
                    Else
                        Columner(12) = ""
                    End If

                    '13TH COLUMN 'ISSUED FOR PACKING
                    If Not IsDBNull(rsRowdetail("issuejobQty").Value) Then
                        If issuejobQty <> rsRowdetail("issuejobQty").Value Then
                            Columner(13) = RoundText(rsRowdetail("issuejobQty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(13))) = 0 Then Throw_Total_Footer(13) = 0
                            Throw_Total_Footer(13) = RoundText(CDbl(Throw_Total_Footer(13)) + CDbl(rsRowdetail("issuejobQty").Value), 2)
                        Else
                            Columner(13) = ""
                        End If
                        issuejobQty = rsRowdetail("issuejobQty").Value
                    Else
                        Columner(13) = ""
                    End If

                    '14TH COLUMN
                    If Not IsDBNull(rsRowdetail("jobpackingroom").Value) Then
                        If jobpackingroom <> rsRowdetail("jobpackingroom").Value Then
                            Columner(14) = RoundText(rsRowdetail("jobpackingroom").Value, 2)
                            If Len(Trim(Throw_Total_Footer(14))) = 0 Then Throw_Total_Footer(14) = 0
                            Throw_Total_Footer(14) = RoundText(CDbl(Throw_Total_Footer(14)) + CDbl(rsRowdetail("jobpackingroom").Value), 2)
                        Else
                            Columner(14) = ""
                        End If
                        jobpackingroom = rsRowdetail("jobpackingroom").Value
                    Else
                        Columner(14) = ""
                    End If

                    '15TH COLUMN 'PACKING ROOM BALANCE
                    If Not IsDBNull(rsRowdetail("issuejobQty").Value) AndAlso Not IsDBNull(rsRowdetail("jobpackingroom").Value) Then
                        ' As with pending, the packing balance is compared as a difference and not
                        ' part by part.
                        If packBalance <> CDbl(rsRowdetail("issuejobQty").Value) - CDbl(rsRowdetail("jobpackingroom").Value) Then
                            Columner(15) = RoundText(CDbl(rsRowdetail("issuejobQty").Value) - CDbl(rsRowdetail("jobpackingroom").Value), 2)
                            If Len(Trim(Throw_Total_Footer(15))) = 0 Then Throw_Total_Footer(15) = 0
                            Throw_Total_Footer(15) = RoundText(CDbl(Throw_Total_Footer(15)) + CDbl(rsRowdetail("issuejobQty").Value) - CDbl(rsRowdetail("jobpackingroom").Value), 2)
                        Else
                            Columner(15) = ""
                        End If
                        packBalance = CDbl(rsRowdetail("issuejobQty").Value) - CDbl(rsRowdetail("jobpackingroom").Value)
                    Else
                        Columner(15) = ""
                    End If

                    '16TH COLUMN
                    If Not IsDBNull(rsRowdetail("saleqty").Value) Then
                        If saleqty <> rsRowdetail("saleqty").Value Then
                            Columner(16) = RoundText(rsRowdetail("saleqty").Value, 2)
                            If Len(Trim(Throw_Total_Footer(16))) = 0 Then Throw_Total_Footer(16) = 0
                            Throw_Total_Footer(16) = RoundText(CDbl(Throw_Total_Footer(16)) + CDbl(rsRowdetail("saleqty").Value), 2)
                        Else
                            Columner(16) = ""
                        End If
                        saleqty = rsRowdetail("saleqty").Value
                    Else
                        Columner(16) = ""
                    End If

                    '17TH COLUMN  STOCK BALANCE 
                    If Not IsDBNull(rsRowdetail("jobpackingroom").Value) AndAlso Not IsDBNull(rsRowdetail("saleqty").Value) Then
                        ' profinalqty starts at a fixed odd value, so it only suppresses a stock
                        ' balance after one has been stored.
                        If profinalqty <> CDbl(rsRowdetail("jobpackingroom").Value) - CDbl(rsRowdetail("saleqty").Value) Then
                            Columner(17) = RoundText(CDbl(rsRowdetail("jobpackingroom").Value) - CDbl(rsRowdetail("saleqty").Value), 2)
                            If Len(Trim(Throw_Total_Footer(17))) = 0 Then Throw_Total_Footer(17) = 0
                            Throw_Total_Footer(17) = RoundText(CDbl(Throw_Total_Footer(17)) + CDbl(rsRowdetail("jobpackingroom").Value) - CDbl(rsRowdetail("saleqty").Value), 2)
                        Else
                            Columner(17) = ""
                        End If
                        profinalqty = CDbl(rsRowdetail("jobpackingroom").Value) - CDbl(rsRowdetail("saleqty").Value)
                    Else
                        Columner(17) = ""
                    End If
                End If

                ' prevLot is updated after the row is built, so the next row compares its lot
                ' against this one.
                prevLot = lot
                Dim Itemx As New ListViewItem(Columner)
                ' The Tag packs five voucher codes and then their five series, each between
                ' semicolons, in the order production, job order, job receipt, packing issue,
                ' sale. For example, a lot with only production voucher 120 in series 3 gives
                ' ";120;0;0;0;0;3;0;0;0;0;".
                Itemx.Tag = ";" & prodVchcode & ";" & jobOrderVchcode & ";" & jobRecVchcode & ";" & packIssueVchcode & ";" & saleVchcode & ";" & prodSeries & ";" & jobOrderSeries & ";" & jobRecSeries & ";" & packIssueSeries & ";" & saleSeries & ";"

                ' Each result row adds exactly one list row, even when every figure after the item
                ' columns is blank.
                MastList.Items.Add(Itemx)
                rsRowdetail.MoveNext()
            End While
            rsRowdetail.Close()
        End If
        ' These run on both branches, so a build that finishes, and a refresh that is held back,
        ' both end with the abort flag set and the progress bar hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

#Region "Helpers under the names the MixReports reports call them"
    ' The heading and footer labels and totals, blanked before the report fills them.
    Private Sub Label_header_Footer(ByVal ParamArray Args() As Object)
        ' The argument array is passed on exactly as received, so the labels and the totals array
        ' reach ClearReportLabels in the caller's order.
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setReportFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReloadFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setCaptions(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetDefaultHeadFoot(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub RecreateHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ' The saved column widths of the report named ReportName.
    Private Sub StagePurcColumner(ByVal ReportName As String, ByVal MastList As ListView)
        ' The report name is used as the key for the stored widths; Custom_forStagewiseProduction
        ' passes "StagePurcColumner".
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setListViewColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Write_Report_Data_Header(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub set_Width_Listview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReadReportView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub getSettingsReport(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ' A figure in decimals places as the reports show it.
    Private Function Digit_Format(ByVal amount As Double, ByVal decimals As Double) As String
        ' All three names give the same text for the same amount and number of decimal places.
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundDec(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Rupiya(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ' A date as a literal in the report's SQL.
    Private Function funcDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' The style and time options reach FormatDateLiteral unchanged, so both names build the
        ' same literal for the same arguments.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DateSerial4Sql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ' A date as the company shows it.
    Private Function FormatCalFinDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetFormatedDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ' The company date type the Nepali display is chosen by.
    Private Const CompStr2 As String = CompanyDateTypeAD
    Private Const DisplayDateFormat As String = CompanyDateTypeAD
    Private Const CalFin As String = CompanyDateTypeAD
    ''' <summary>
    ''' All four constants equal CompanyDateTypeAD; Advance is the one compared with the company
    ''' date type when the date range heading is written.
    ''' </summary>
    Private Const Advance As String = CompanyDateTypeAD
    ' The codes of the item or material centre groups named and of the groups under them, each followed by a comma.
    Private Function GroupName2Codes(ByVal GroupNames As String) As String
        ' Both names give the same code list, so item groups and material centre groups are
        ' resolved the same way here.
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ItemGroupName2Codes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ' The list shown as whole-row lines under its column headings.
    Private Sub AddLine(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ' A row's cells readied before the row is added.
    Private Sub ListItemList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ' The footer totals as the report shows them.
    Private Function Add_Footer_Totals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        ' The totals array is passed on to ShowListTotal, and its result is returned as it comes
        ' back.
        Return ShowListTotal(MastList, Totals)
    End Function
    ' The currency settings.
    Private ReadOnly Property CurSettings As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            ' Each read returns the current AppGlobals value, so a change there is seen on the
            ' next read.
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    ' The GST settings.
    Private ReadOnly Property GlobalSetting As ConfigurationInfo.udtGSTInfoConfiguration
        Get
            Return AppGlobals.GstInfoSettings
        End Get
    End Property
#End Region
End Class
