Imports ADODB

Partial Public Class MixReport


    Public Sub Custom_forStagewiseProduction2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        Dim ReportRcds() As String
        Dim lvitem As ListViewItem


        ' When called again with RefreshReport checked after a build, nothing is rebuilt. The
        ' method only raises reportAbort, the flag the row loop tests before each row.
        If RefreshReport.Checked = True And ReportReload = True Then
            global1.tmpentercnt = True
            global1.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks that a build has run, so the next checked-refresh call takes the abort branch
            ' above.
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
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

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

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' ReportFilters layout: 0 is "Y" to filter by one lot, 1 is that lot number, 2 and 3
            ' are the date range.
            If ReportFilters(0) = "Y" Then
                Lbl_Header2.Text = "Lot No : " & ReportFilters(1) & ""
            Else
                Lbl_Header2.Text = "Lot No : " & "ALL"
            End If

            If global1.Comp_CompanyDateType <> DateType_Financial Then
                Lbl_Header3.Text = "Date From : " & Format(CType(ReportFilters(2), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(3), Date), "dd-MM-yyyy")
            Else
                Lbl_Header3.Text = " " & "Date From : " & fd(CType(ReportFilters(2), Date)) & "To : " & fd(CType(ReportFilters(3), Date))
            End If


            ReDim ReportRcds(20)

            ListView_ColInt("StagePurcColumner", MastList)

            indx = 0


            ' Every LEFT JOIN after rpt can match more than one row, so one production line can
            ' produce several report rows. The "* -1" columns show issue-side quantities with the
            ' opposite of their stored sign.
            strsql = " SELECT  rpt.*, jw.name AS jobworker, ipd2.mainqty * -1 AS programme, vj2.v17 AS wastage, vj2.v3  * -1 AS ready, ipd3.mainqty  * -1  AS issuejobQty,"
            strsql = strsql + " ipd4.mainqty AS jobpackingroom, ipd5.mainqty  * -1  AS saleqty FROM "
            strsql = strsql + " (SELECT      ipd.LotNo,  ipd.dated,  ipd.para1,  m.name AS itemname,  ipd.mainqty AS prod_output,  gry.name AS Gry_itmname,  cons.qtyconsumed,"
            strsql = strsql + "  u.name AS unit  FROM ItemParameterDetails ipd"
            strsql = strsql + " LEFT JOIN master1 m   ON m.code = ipd.itemcode"
            ' The grey item is MAX(itemcode) over the consumed lines (itemsrno > 1000) of the same
            ' voucher. With several consumed items, only one is named, while qtyconsumed sums all
            ' of them.
            strsql = strsql + " LEFT JOIN ( SELECT  vchcode,   MAX(itemcode) AS itemcode"
            strsql = strsql + "  FROM ItemParameterDetails WHERE vchtype = 6 AND itemsrno > 1000 "
            strsql = strsql + " GROUP BY vchcode) g "
            strsql = strsql + "  ON g.vchcode = ipd.vchcode"
            strsql = strsql + " LEFT JOIN master1 gry  ON gry.code = g.itemcode"
            strsql = strsql + " LEFT JOIN ( SELECT   vchcode,  SUM(mainqty) * -1 AS qtyconsumed FROM ItemParameterDetails"
            strsql = strsql + "    WHERE vchtype = 6 And itemsrno > 1000"
            strsql = strsql + " GROUP BY vchcode) cons  ON cons.vchcode = ipd.vchcode"
            strsql = strsql + " LEFT JOIN master1 u  ON u.code = m.v1"
            ' Only output lines (itemsrno <= 1000) of vchtype 6 vouchers become report rows.
            strsql = strsql + "  WHERE ipd.vchtype = 6 AND ipd.itemsrno <= 1000"
            If ReportFilters(0) = "Y" Then
                strsql = strsql + " and ipd.lotno = " & mchar(ReportFilters(1))
            End If

            ' BETWEEN includes both the from and the to dates.
            strsql = strsql + " and ipd.dated between  " & ccDt(CType(ReportFilters(2), Date), 0, False) & "and" & ccDt(CType(ReportFilters(3), Date), 0, False)
            strsql = strsql + " ) rpt LEFT JOIN ItemParameterDetails ipd2   ON ipd2.lotno = rpt.lotno"
            strsql = strsql + "  AND ipd2.para1 = rpt.para1"
            strsql = strsql + "  AND ipd2.vchtype = 11"
            strsql = strsql + " LEFT JOIN master1 jw ON jw.code = ipd2.mastercode2"
            strsql = strsql + " LEFT JOIN VchJobDetails vj ON vj.vchcode = ipd2.vchcode"
            strsql = strsql + " LEFT JOIN VchJobDetails vj2  ON vj2.jobid = vj.jobid AND vj2.vchtype = 4"
            strsql = strsql + " LEFT JOIN ItemParameterDetails ipd3  ON ipd3.lotno = rpt.lotno  AND ipd3.para1 = rpt.para1  AND ipd3.vchtype = 8  AND ipd3.itemsrno > 1000"
            strsql = strsql + " LEFT JOIN ItemParameterDetails ipd4 ON ipd4.lotno = ipd3.lotno  AND ipd4.vchcode = ipd3.vchcode  AND ipd4.itemsrno <= 1000"
            strsql = strsql + " LEFT JOIN ItemParameterDetails ipd5 "
            strsql = strsql + "   ON ipd5.lotno = ipd4.lotno AND ipd5.para1 = ipd4.para1 AND ipd5.vchtype = 9"


            lotno = ""
            ' The sentinel makes the first row always count as a new lot. Lot columns are blanked
            ' only for consecutive rows with the same lot, and the query has no ORDER BY.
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
            Dim lotsumm As Recordset
            Dim lotrun As Recordset

            Dim purchasemcode As Long
            Dim processseguencemcode As Long
            Dim jobid As Long
            Dim lotid As Long
            Dim irnno As Long
            Dim invoiceno As Long

            Dim purchaseitemcode As Long

            lotsumm = New Recordset
            lotrun = New Recordset
            lotrun = objExecuteQuery.RunSqlQueryReturn(strsql, 1)


            lotcounter = 1
            Dim tmplotno As Long
            Dim tmpvchtype As Long
            Dim tmpseries As Long
            While Not lotrun.EOF

                ' Rows added before the abort stay in the list.
                If global1.reportAbort Then
                    Exit While
                End If

                ' Progress is a percentage of rows read. For example, the 3rd row of 12 gives 3 /
                ' 12 * 100 = 25.
                PrgressBar.Value = (lotcounter / lotrun.RecordCount) * 100
                lotcounter = lotcounter + 1


                ' Clears indices 0 to 18 so values from the previous row do not carry into this
                ' one.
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


                ' A null LotNo keeps the previous row's lot number.
                If Not IsDBNull(lotrun.Fields("LotNo").Value) Then
                    lotno = lotrun.Fields("LotNo").Value
                End If


                ' This runs once per report row, including repeated rows of the same lot.
                strsql = " select  distinct  vchcode , vchtype" & vbTab & ",(select seriescode from tran1 where  vchcode = ItemParameterDetails.vchcode) as series  from ItemParameterDetails   where    lotno =  " & mchar(lotno)
                lotsumm = objExecuteQuery.RunSqlQueryReturn(strsql, 1)

                ' These variables are not reset between rows. A voucher type missing for this lot
                ' keeps the value from an earlier row, and when a lot has several vouchers of one
                ' type, the last one read wins.
                For indx1 As Integer = 0 To lotsumm.RecordCount - 1
                    If lotsumm.Fields("vchtype").Value = 6 Then
                        ' Field 0 is vchcode and field 2 is the series code from tran1, whatever
                        ' the receiving variable names suggest.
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

                If oldlotno <> lotno Then
                    ReportRcds(0) = lotno
                    If Not IsDBNull(lotrun.Fields("dated").Value) Then ReportRcds(1) = lotrun.Fields("dated").Value
                    If Not IsDBNull(lotrun.Fields("Gry_itmname").Value) Then ReportRcds(2) = lotrun.Fields("Gry_itmname").Value
                    If Not IsDBNull(lotrun.Fields("qtyconsumed").Value) Then ReportRcds(3) = FormatQty(lotrun.Fields("qtyconsumed").Value, 2)
                Else
                    ReportRcds(0) = ""
                    ReportRcds(1) = ""
                    ReportRcds(2) = ""
                    ReportRcds(3) = ""

                End If

                If Not IsDBNull(lotrun.Fields("itemname").Value) Then ReportRcds(4) = lotrun.Fields("itemname").Value
                If Not IsDBNull(lotrun.Fields("unit").Value) Then ReportRcds(5) = lotrun.Fields("unit").Value
                If Not IsDBNull(lotrun.Fields("prod_output").Value) Then ReportRcds(6) = FormatQty(lotrun.Fields("prod_output").Value, 2)
                If Not IsDBNull(lotrun.Fields("jobworker").Value) Then ReportRcds(7) = lotrun.Fields("jobworker").Value
                If Not IsDBNull(lotrun.Fields("programme").Value) Then

                    ReportRcds(8) = FormatQty(lotrun.Fields("programme").Value, 2)
                    ' Footer totals are kept as formatted text. An empty slot counts as 0, and the
                    ' text is parsed back with CDbl on every row.
                    If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                        Throw_Total_Footer(8) = 0
                    End If
                    Throw_Total_Footer(8) = FormatQty(CDbl(Throw_Total_Footer(8)) + CDbl(lotrun.Fields("programme").Value), 2)
                End If
                If Not IsDBNull(lotrun.Fields("ready").Value) Then

                    ReportRcds(9) = FormatQty(lotrun.Fields("ready").Value, 2)
                    If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                        Throw_Total_Footer(9) = 0
                    End If
                    Throw_Total_Footer(9) = FormatQty(CDbl(Throw_Total_Footer(9)) + CDbl(lotrun.Fields("ready").Value), 2)
                End If
                If Not IsDBNull(lotrun.Fields("wastage").Value) Then
                    ReportRcds(10) = FormatQty(lotrun.Fields("wastage").Value, 2)
                    If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                        Throw_Total_Footer(10) = 0
                    End If
                    Throw_Total_Footer(10) = FormatQty(CDbl(Throw_Total_Footer(10)) + CDbl(lotrun.Fields("wastage").Value), 2)
                End If
                If Not IsDBNull(lotrun.Fields("programme").Value) Then
                    If Not IsDBNull(lotrun.Fields("ready").Value) Then
                        If Not IsDBNull(lotrun.Fields("wastage").Value) Then
                            ' Pending = programme - (ready + wastage). For example, 100 - (80 + 5)
                            ' = 15. If any of the three is null, the cell stays blank and the row
                            ' adds nothing to the footer.
                            ReportRcds(11) = FormatQty(CDbl(lotrun.Fields("programme").Value) - (CDbl(lotrun.Fields("ready").Value) + CDbl(lotrun.Fields("wastage").Value)), 2)
                            If Len(Trim(Throw_Total_Footer(11))) = 0 Then
                                Throw_Total_Footer(11) = 0
                            End If
                            Throw_Total_Footer(11) = FormatQty(CDbl(Throw_Total_Footer(11)) + CDbl(lotrun.Fields("programme").Value) - (CDbl(lotrun.Fields("ready").Value) + CDbl(lotrun.Fields("wastage").Value)), 2)
                        End If
                    End If
                End If
                If Not IsDBNull(lotrun.Fields("issuejobQty").Value) Then
                    ReportRcds(12) = FormatQty(lotrun.Fields("issuejobQty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(12))) = 0 Then
                        Throw_Total_Footer(12) = 0
                    End If
                    Throw_Total_Footer(12) = FormatQty(CDbl(Throw_Total_Footer(12)) + CDbl(lotrun.Fields("issuejobQty").Value), 2)
                End If
                If Not IsDBNull(lotrun.Fields("jobpackingroom").Value) Then
                    ReportRcds(13) = FormatQty(lotrun.Fields("jobpackingroom").Value, 2)
                    If Len(Trim(Throw_Total_Footer(13))) = 0 Then
                        Throw_Total_Footer(13) = 0
                    End If
                    Throw_Total_Footer(13) = FormatQty(CDbl(Throw_Total_Footer(13)) + CDbl(lotrun.Fields("jobpackingroom").Value), 2)
                End If
                If Not IsDBNull(lotrun.Fields("issuejobQty").Value) Then
                    If Not IsDBNull(lotrun.Fields("jobpackingroom").Value) Then
                        ' Packing room balance = issued for packing - received from packing. For
                        ' example, 50 - 30 = 20. It is filled only when both values are present.
                        ReportRcds(14) = FormatQty(CDbl(lotrun.Fields("issuejobQty").Value) - CDbl(lotrun.Fields("jobpackingroom").Value), 2)
                        If Len(Trim(Throw_Total_Footer(14))) = 0 Then
                            Throw_Total_Footer(14) = 0
                        End If
                        Throw_Total_Footer(14) = FormatQty(CDbl(Throw_Total_Footer(14)) + CDbl(lotrun.Fields("issuejobQty").Value) - CDbl(lotrun.Fields("jobpackingroom").Value), 2)
                    End If
                End If
                If Not IsDBNull(lotrun.Fields("saleqty").Value) Then
                    ReportRcds(15) = FormatQty(lotrun.Fields("saleqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(15))) = 0 Then
                        Throw_Total_Footer(15) = 0
                    End If
                    Throw_Total_Footer(15) = FormatQty(CDbl(Throw_Total_Footer(15)) + CDbl(lotrun.Fields("saleqty").Value), 2)
                End If
                If Not IsDBNull(lotrun.Fields("jobpackingroom").Value) Then
                    If Not IsDBNull(lotrun.Fields("saleqty").Value) Then
                        ' Stock balance = received from packing - sale quantity. For example, 30 -
                        ' 12 = 18. It is filled only when both values are present.
                        ReportRcds(16) = FormatQty(CDbl(lotrun.Fields("jobpackingroom").Value) - CDbl(lotrun.Fields("saleqty").Value), 2)
                        If Len(Trim(Throw_Total_Footer(16))) = 0 Then
                            Throw_Total_Footer(16) = 0
                        End If
                        Throw_Total_Footer(16) = FormatQty(CDbl(Throw_Total_Footer(16)) + CDbl(lotrun.Fields("jobpackingroom").Value) - CDbl(lotrun.Fields("saleqty").Value), 2)
                    End If
                End If

                oldlotno = lotno
                lvitem = New ListViewItem(ReportRcds)
                ' The Tag holds ten semicolon-separated codes with a leading and trailing ";", in
                ' this fixed order. Anything that splits the Tag relies on these positions.
                lvitem.Tag = ";" & purchasemcode & ";" & jobid & ";" & irnno & ";" & purchaseitemcode & ";" & tmpvchtype & ";" & processseguencemcode & ";" & invoiceno & ";" & lotid & ";" & tmplotno & ";" & tmpseries & ";"
                MastList.Items.Add(lvitem)
                lotrun.MoveNext()

            End While
        End If




        ' reportAbort is left True on both paths. This method never sets it to False, so on the
        ' next build the row loop exits at once unless a caller clears the flag first.
        global1.tmpentercnt = True
        global1.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
