' Builds a lot-number stock movement report for one item in a Windows Forms ListView, reading rows
' from itemparameterdetails through ADODB and splitting each quantity into In and Out columns. The
' single method works in two ways, chosen by the RefreshReport checkbox and the ByRef ReportReload
' flag. One path stops a load already running by setting the shared ReportVars abort flags. The
' other path rebuilds the columns and headers, runs one SQL query built from the ReportFilters
' positions, and fills a row per record. While it fills rows it adds running per-column totals
' into Throw_Total_Footer, whose index matches the ListView column index.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Windows.Forms
Imports ADODB
Imports System.Runtime.InteropServices.Marshal
Partial Public Class MixReport3
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the as-on date, 1 the lot number, 2 the item code, 3
    ''' the MC code, 4 to 8 the five parameter codes (4 holding "Filter_N" when none apply), and 9
    ''' the unit mode ("All", "Main", "Alternate" or "Sub").
    ''' </summary>
    Public Sub loadLotNoWiseReportDetail(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ClauseDtl As String
        Dim cnt As Integer
        Const Mydate As String = CompanyDateTypeAD
        ' With the refresh box ticked, a call made after an earlier load already set ReportReload
        ' only raises the abort flags and hides the progress bar. The row loop of a running load
        ' checks reportAbort after each DoEvents, so it stops at its next row.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportVars.tmpentercnt = True
            ReportVars.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here means the caller's next call with
            ' RefreshReport ticked takes the abort branch above.
            ReportReload = True
            LableHading.Text = "Lot No. Wise Stock"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()


            ' Throw_Total_Footer goes in here too, and the totals below add onto whatever
            ' non-blank values the array holds after this call.
            Call ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The two exclusion lists differ only in voucher type 39, which is shown when the
            ' jobwork transfer flag is on and excluded when it is off.
            If bc.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                ClauseDtl = "vchtype not in(12,13,26,27,30,31,32,36)"
            End If
            If bc.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = False Then
                ClauseDtl = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)

            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
            ' Column layout must match the order in which cells are written in the loop. "All"
            ' gives twelve columns (0 Date, 1 Vch No, 2 Vch Type, then In, Out, Unit for main at 3
            ' to 5, alternate at 6 to 8 and sub at 9 to 11). Every other mode gives six columns,
            ' with In, Out and Unit at 3 to 5.
            If ReportFilters.Item(9) = "All" Then
                MastList.Columns.Add("Main Qty. In", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Qty. Out", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)

                MastList.Columns.Add("Alt. Qty. In", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Qty. Out", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 100, HorizontalAlignment.Left)

                MastList.Columns.Add("Sub Qty. In", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Qty. Out", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Qty. In", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty. Out", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            End If
            ' The same date-type test is used again for each row, so header and row dates follow
            ' one format: ModDate when the company date type equals the constant, otherwise
            ' dd-MM-yyyy.
            If ReportVars.Comp_CompanyDateType = Mydate Then
                Lbl_Header2.Text = "Report Date As On : " & ModDate(ReportFilters.Item(0)) & " Lot No:" & ReportFilters.Item(1)
            Else
                Lbl_Header2.Text = "Report Date As On : " & (Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " Lot No:") & ReportFilters.Item(1)
            End If

            Lbl_Header3.Text = "Item Name : " & MasterData.MasterCode2Name(ReportFilters.Item(2))
            Lbl_Header5.Text = "MC Name : " & MasterData.MasterCode2Name(ReportFilters.Item(3))
            ' The parameter line is shown only when the filter carries real parameter codes. The
            ' query adds the matching para1 to para5 conditions under the same test.
            If ReportFilters.Item(4) <> "Filter_N" Then
                Lbl_Header4.Text = "P1:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(4))
                Lbl_Header4.Text = Lbl_Header4.Text + ";P2:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(5))
                Lbl_Header4.Text = Lbl_Header4.Text + ";P3:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(6))
                Lbl_Header4.Text = Lbl_Header4.Text + ";P4:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(7))
                Lbl_Header4.Text = Lbl_Header4.Text + ";P5:" + MasterData.MasterParameterCode2Name(ReportFilters.Item(8))
            End If
            ' Thirty-one slots leave room for the widest row, which uses only twelve. Slots past
            ' the last written index stay blank and have no column to show in.
            Dim tmparr(30) As String
            Dim lvi As ListViewItem
            Dim k As Integer = 0

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call mtd_AddSetting("LotNoWiseReportDetail", MastList)
            ' Correlated subqueries pull the voucher number and series code from tran1 for each
            ' detail row. The three unit names come from the master1 rows whose codes are held in
            ' the v1, v4 and v8 columns of the selected item's master1 row.
            Dim Dtl_Str As String = "select * from (select vchcode,(select vchno from tran1 where vchcode=ip1.Vchcode) as vchno,itemsrno,srno"
            Dtl_Str = Dtl_Str & ",(select SeriesCode from tran1 where vchcode=ip1.Vchcode) as scode"
            Dtl_Str = Dtl_Str & ",vchtype,vchdate"
            Dtl_Str = Dtl_Str & ",mainqty,(select name from master1 as m1 where m1.code in (select v1 from master1 where code=" & CLng(ReportFilters.Item(2)) & ")) as mu "
            Dtl_Str = Dtl_Str & ",altqty,(select name from master1 as m1 where m1.code in (select v4 from master1 where code=" & CLng(ReportFilters.Item(2)) & ")) as au "
            Dtl_Str = Dtl_Str & ",SubQty,(select name from master1 as m1 where m1.code in (select v8 from master1 where code=" & CLng(ReportFilters.Item(2)) & ")) as su "
            Dtl_Str = Dtl_Str & " from itemparameterdetails as ip1"
            ' Because AND binds before OR, a voucher is dropped when any tran2 row for it matches
            ' the adjrectype and vchtype pair, or when any matches one of the listed series codes.
            Dtl_Str = Dtl_Str & " where " & ClauseDtl & "  and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(25,8) and t.vchtype in(9,2)or t.SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
            ' Numeric filters go through CLng, so a non-numeric item or MC code raises a cast
            ' error before any query runs. Text filters have their single quotes doubled so they
            ' stay inside the SQL literal.
            Dtl_Str = Dtl_Str & "  and vchdate<=" & SqlDate(CDate(ReportFilters.Item(0)), 0, False) & " and itemcode = " & CLng(ReportFilters.Item(2)) & ""
            Dtl_Str = Dtl_Str & " and mastercode1 = " & CLng(ReportFilters.Item(3)) & ""
            Dtl_Str = Dtl_Str & " and lotno = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "'"
            If ReportFilters.Item(4) <> "Filter_N" Then
                Dtl_Str = Dtl_Str & " and para1 = '" & Replace(CStr(ReportFilters.Item(4)), "'", "''") & "'"
                Dtl_Str = Dtl_Str & " and para2 = '" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "'"
                Dtl_Str = Dtl_Str & " and para3 = '" & Replace(CStr(ReportFilters.Item(6)), "'", "''") & "'"
                Dtl_Str = Dtl_Str & " and para4 = '" & Replace(CStr(ReportFilters.Item(7)), "'", "''") & "'"
                Dtl_Str = Dtl_Str & " and para5 = '" & Replace(CStr(ReportFilters.Item(8)), "'", "''") & "'"
            End If


            ' Wrapping the select in a derived table lets the outer ORDER BY sort on the computed
            ' vchno. Rows come back by date, then voucher number, voucher code, item serial and
            ' line serial.
            Dtl_Str = Dtl_Str & " ) as v order by vchdate,vchno,vchcode,itemsrno,srno"

            Dim MRec As New ADODB.Recordset
            MRec = QueryExecutor.RunSqlQueryReturn(Dtl_Str, 1)
            cnt = 1

            Dim repeatheader As Boolean = False
            Do While MRec.EOF = False
                System.Windows.Forms.Application.DoEvents()
                If ReportVars.reportAbort = True Then
                    Exit Do
                End If
                ' cnt starts at 1, so the bar shows the share of rows reached so far. For example,
                ' with 4 records the first row gives 1/4*100 = 25 and the last gives 100.
                PrgressBar.Value = cnt / MRec.RecordCount * 100
                cnt = cnt + 1
                Dim cntr As Integer = 0
                ' Slots 0 to 29 are cleared each pass. Without this, a cell left empty on this row
                ' (such as Out when the quantity is positive) would show the previous row's value.
                Do While cntr <= 29
                    tmparr(cntr) = ""
                    cntr = cntr + 1
                Loop
                k = 0
                If ReportVars.Comp_CompanyDateType = Mydate Then
                    If Not IsDBNull(MRec.Fields("vchdate").Value) Then tmparr(k) = ModDate(MRec.Fields("vchdate").Value)
                Else
                    If Not IsDBNull(MRec.Fields("vchdate").Value) Then tmparr(k) = Format(MRec.Fields("vchdate").Value, "dd-MM-yyyy")
                End If
                k = k + 1
                If Not IsDBNull(MRec.Fields("vchno").Value) Then tmparr(k) = Trim(MRec.Fields("vchno").Value)
                k = k + 1
                If Not IsDBNull(MRec.Fields("vchtype").Value) Then tmparr(k) = MasterData.Vchtype2ShortName(MRec.Fields("vchtype").Value)
                k = k + 1
                ' Each quantity is split by sign. A positive value fills the In cell at k, and a
                ' negative value is negated into the Out cell at k+1. Zero or Null fills neither
                ' cell and adds nothing to the totals, and k still moves past both.
                If ReportFilters.Item(9) = "All" Then
                    If Not IsDBNull(MRec.Fields("mainqty").Value) Then
                        If MRec.Fields("mainqty").Value > 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("mainqty").Value, 2)
                            ' A blank footer slot is seeded with 0 so CDbl does not fail on an
                            ' empty string. For example, if slot 3 is blank and mainqty is 5, the
                            ' slot becomes RoundFormat(0+5, 2). A later 2.5 brings it to
                            ' RoundFormat(5+2.5, 2).
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("mainqty").Value), 2)
                        End If
                    End If
                    k = k + 1

                    If Not IsDBNull(MRec.Fields("mainqty").Value) Then
                        If MRec.Fields("mainqty").Value < 0 Then
                            ' Out quantities are stored and totalled as positive numbers. A
                            ' mainqty of -3 writes 3 into column 4 and adds 3 to
                            ' Throw_Total_Footer(4).
                            tmparr(k) = RoundFormat(MRec.Fields("mainqty").Value * -1, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("mainqty").Value * -1), 2)
                        End If
                    End If
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("mu").Value) Then tmparr(k) = MRec.Fields("mu").Value
                    k = k + 1

                    If Not IsDBNull(MRec.Fields("altqty").Value) Then
                        If MRec.Fields("altqty").Value > 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("altqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("altqty").Value), 2)
                        End If
                    End If
                    k = k + 1

                    If Not IsDBNull(MRec.Fields("altqty").Value) Then
                        If MRec.Fields("altqty").Value < 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("altqty").Value * -1, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("altqty").Value * -1), 2)
                        End If
                    End If
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("au").Value) Then tmparr(k) = MRec.Fields("au").Value
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("SubQty").Value) Then
                        If MRec.Fields("SubQty").Value > 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("SubQty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("SubQty").Value), 2)
                        End If
                    End If
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("SubQty").Value) Then
                        If MRec.Fields("SubQty").Value < 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("SubQty").Value * -1, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("SubQty").Value * -1), 2)
                        End If
                    End If
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("su").Value) Then tmparr(k) = MRec.Fields("su").Value
                    k = k + 1
                ElseIf ReportFilters.Item(9) = "Main" Then
                    If Not IsDBNull(MRec.Fields("mainqty").Value) Then
                        If MRec.Fields("mainqty").Value > 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("mainqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("mainqty").Value), 2)
                        End If
                    End If
                    k = k + 1

                    If Not IsDBNull(MRec.Fields("mainqty").Value) Then
                        If MRec.Fields("mainqty").Value < 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("mainqty").Value * -1, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("mainqty").Value * -1), 2)
                        End If
                    End If
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("mu").Value) Then tmparr(k) = MRec.Fields("mu").Value
                    k = k + 1
                ElseIf ReportFilters.Item(9) = "Alternate" Then
                    If Not IsDBNull(MRec.Fields("altqty").Value) Then
                        If MRec.Fields("altqty").Value > 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("altqty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("altqty").Value), 2)
                        End If
                    End If
                    k = k + 1

                    If Not IsDBNull(MRec.Fields("altqty").Value) Then
                        If MRec.Fields("altqty").Value < 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("altqty").Value * -1, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("altqty").Value * -1), 2)
                        End If
                    End If
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("au").Value) Then tmparr(k) = MRec.Fields("au").Value
                    k = k + 1
                ElseIf ReportFilters.Item(9) = "Sub" Then
                    If Not IsDBNull(MRec.Fields("SubQty").Value) Then
                        If MRec.Fields("SubQty").Value > 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("SubQty").Value, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("SubQty").Value), 2)
                        End If
                    End If
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("SubQty").Value) Then
                        If MRec.Fields("SubQty").Value < 0 Then
                            tmparr(k) = RoundFormat(MRec.Fields("SubQty").Value * -1, 2)
                            If Len(VB.Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = RoundFormat(CDbl(Throw_Total_Footer(k)) + CDbl(MRec.Fields("SubQty").Value * -1), 2)
                        End If
                    End If
                    k = k + 1
                    If Not IsDBNull(MRec.Fields("su").Value) Then tmparr(k) = MRec.Fields("su").Value
                    k = k + 1
                End If

                ' The whole array becomes the item, its first entry the main text and the rest
                ' subitems, so the order of the tmparr slots is the column order.
                lvi = New ListViewItem(tmparr)

                ' The tag keeps voucher code, voucher type and series code joined by semicolons
                ' with a trailing one, for example "501;4;77;", for code that later reads the
                ' selected row.
                lvi.Tag = MRec.Fields("vchcode").Value & ";" & MRec.Fields("vchtype").Value & ";" & MRec.Fields("scode").Value & ";"
                MastList.Items.Add(lvi)

                MRec.MoveNext()
            Loop
            MRec.Close()

            ' After the loop ends, whether by end of data or by abort, the shared flags and the
            ' progress bar are left as the abort branch leaves them, so the load counts as
            ' finished.
            ReportVars.tmpentercnt = True
            ReportVars.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
End Class
