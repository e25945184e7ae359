' Builds a job card statement in a ListView: one row for each voucher of type 42 dated within the
' filter range, each optionally followed by parameter sub-rows and blue process-status rows.
' ReportFilters is read by position: 0 and 1 are the dates, 2 picks the quantity set ("Main",
' "Alternate" or "Sub"), and 3 to 9 are "Y" switches for party, BOM, process BOM, narration,
' process status, parameters and order numbers. Columns are added in the same conditional order in
' which each row's cells are filled, so the running index cnt stays aligned with the headers. The
' chosen quantity is totalled into Throw_Total_Footer at its column index. The shared flags
' AppGlobals.reportAbort and tmpentercnt, together with the ByRef ReportReload, control early exit
' and completion.
Option Strict Off
Option Explicit On

Partial Public Class ProdRepModule
    Public Sub loadOpenJobCardSatusReport12(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When the company date type equals this constant, dates are shown through indFromFormat.
        ' Otherwise they are shown as dd-MM-yyyy, both in the header and in each row.
        Const IndianFiscalDateType As String = CompanyDateTypeAD
        Dim ReportRowCount As Long
        ' A repeat call with the refresh box ticked, after ReportReload has already been set, does
        ' not rebuild anything. It only sets the finishing flags, hides the progress bar and
        ' returns.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded, so the next call with refresh ticked takes the early-exit
        ' branch above.
        ReportReload = True
        Dim cnt As Integer
        LableHading.Text = "Job Card Statement"
        ' Both items and columns are cleared, because the set of columns depends on the filters
        ' and can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call LoadReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vchno", 100, HorizontalAlignment.Center)
        ' The party column needs both the job card setting and filter 3. The row-filling code
        ' checks the same pair, and the two must stay in step or every later cell shifts one
        ' column.
        If gst.udtInvJobCardDet.TagParty = True Then
            If ReportFilters(3) = "Y" Then
                MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
            End If
        End If
        MastList.Columns.Add("Item To Be Produced", 160, HorizontalAlignment.Left)
        ' At most one quantity/unit pair is added. If filter 2 matches none of the three words, no
        ' quantity columns appear and no footer total is kept.
        If ReportFilters(2) = "Main" Then
            MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(2) = "Alternate" Then
            MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(2) = "Sub" Then
            MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Narration", 100, HorizontalAlignment.Right)
        End If
        If gst.udtInvJobCardDet.TagBom = True Then
            If ReportFilters(4) = "Y" Then
                MastList.Columns.Add("BOM", 100, HorizontalAlignment.Right)
            End If
        End If
        ' This single combined test has the same effect as the nested form used for party and BOM.
        ' It matches the check made when filling the process BOM cell.
        If gst.udtInvJobCardDet.TagProcessBom = True And ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Process BOM", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("Order/Job Work No.", 100, HorizontalAlignment.Left)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The saved layout is applied only after every column exists, under the report key
        ' "OpenJobCardSatusReport".
        Call LoadColumnLayout("OpenJobCardSatusReport", MastList)

        ' Header 5 shows the date range, formatted by the same company date-type rule that is used
        ' for the rows.
        If AppGlobals.Comp_CompanyDateType = IndianFiscalDateType Then Lbl_Header5.Text = "Date From : " & indFromFormat(CDate(ReportFilters(0))) & " To : " & indFromFormat(CDate(ReportFilters(1))) Else Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        ' LItems is reused for every row: voucher rows, parameter rows and process rows all write
        ' into it before a ListViewItem is built from the whole array.
        Dim LItems(40) As String
        Dim Item As System.Windows.Forms.ListViewItem
        Dim sSql As String
        ' The inner select resolves the Master1 names for the party, item, BOM, process BOM and
        ' the three unit codes in one pass. It returns the raw quantities and tracking id next to
        ' them, and the outer select orders the rows by date, voucher number and voucher code.
        sSql = "select * from(select 0 as vch, seriescode,Dated,VchType,vchcode,VchNo,narration1,"
        sSql = sSql & " (select name from Master1 where Master1.Code=Tran1.V1) as partyname,"
        sSql = sSql & " (select name from Master1 where Master1.Code=Tran1.V5) as itemname,"
        sSql = sSql & " (select name from Master1 where Master1.Code=Tran1.V2) as bom,"
        sSql = sSql & " (select name from Master1 where Master1.Code=Tran1.V3) as processbom,"
        sSql = sSql & " (select name from Master1 where Master1.Code=Tran1.V8) as mainunit,"
        sSql = sSql & " (select name from Master1 where Master1.Code=Tran1.V11) as altunit,"
        sSql = sSql & " (select name from Master1 where Master1.Code=Tran1.V12) as subunit,"
        sSql = sSql & " V10 as mainqty,V17 as altqty,V22 as subqty,T3 as trackingid"
        sSql = sSql & " from tran1 where vchtype=42 "
        ' Both date bounds are inclusive. The text from FinYearSplitAsString is joined directly
        ' into the SQL, so it must be a valid SQL literal.
        sSql = sSql & " and dated >= " & FinYearSplitAsString(CDate(ReportFilters(0)), 0, False)
        sSql = sSql & " and dated <= " & FinYearSplitAsString(CDate(ReportFilters(1)), 0, False) & " "
        sSql = sSql & " ) as v order by Dated,vchno,vchcode"
        Dim rsLst As New ADODB.Recordset
        rsLst = QueryExecutor.RunSqlQueryReturn(sSql, 1)
        ' The counter starts at 1 so the bar reaches 100 on the last record. With 4 records the
        ' values are 25, 50, 75 and 100.
        ReportRowCount = 1
        Do While rsLst.EOF = False
            ' Checked once per voucher. Setting the shared abort flag elsewhere stops the build at
            ' once, leaving the rows added so far.
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = ReportRowCount / rsLst.RecordCount * 100
            ReportRowCount = ReportRowCount + 1
            ' Slots 0 to 15 are blanked because a null field leaves its slot untouched. Without
            ' this, values from the previous voucher or its sub-rows would show through.
            LItems(0) = ""
            LItems(1) = ""
            LItems(2) = ""
            LItems(3) = ""
            LItems(4) = ""
            LItems(5) = ""
            LItems(6) = ""
            LItems(7) = ""
            LItems(8) = ""
            LItems(9) = ""
            LItems(10) = ""
            LItems(11) = ""
            LItems(12) = ""
            LItems(13) = ""
            LItems(14) = ""
            LItems(15) = ""
            Dim TmpOrderNo As String
            TmpOrderNo = ""
            If ReportFilters(9) = "Y" Then
                ' For each reference row of this voucher, the correlated subquery takes the vchno
                ' of the row with the same refcode and method=1. Each non-null number is appended
                ' with a trailing semicolon, for example "SO1;SO2;".
                sSql = " select refcode,(select vchno from VchItemRef as vr where vr.refcode=VchItemRef.refcode and method=1) as v"
                sSql = sSql & " from VchItemRef where vchtype=42 and vchcode=" & rsLst.Fields("vchcode").Value & ""
                Dim rsOrd As New ADODB.Recordset
                rsOrd = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                ' The RecordCount test skips the loop for vouchers with no references. The EOF
                ' test alone would give the same outcome.
                If rsOrd.RecordCount > 0 Then
                    Do While rsOrd.EOF = False
                        If Not IsDBNull(rsOrd.Fields("v").Value) Then
                            TmpOrderNo = TmpOrderNo & Trim(rsOrd.Fields("v").Value) & ";"
                        End If
                        rsOrd.MoveNext()
                    Loop
                End If
                ' Job-work numbers come from VchJobDetails by the same refcode rule. They are
                ' appended after the order numbers in the same string.
                sSql = "select refcode,(select vchno from VchJobDetails as vr where vr.refcode=VchJobDetails.refcode and method=1) as v1"
                sSql = sSql & " from VchJobDetails where vchtype=42 and vchcode=" & rsLst.Fields("vchcode").Value & ""
                rsOrd = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                If rsOrd.RecordCount > 0 Then
                    Do While rsOrd.EOF = False
                        If Not IsDBNull(rsOrd.Fields("v1").Value) Then
                            TmpOrderNo = TmpOrderNo & Trim(rsOrd.Fields("v1").Value) & ";"
                        End If
                        rsOrd.MoveNext()
                    Loop
                End If

            End If

            ' cnt points at the next column to fill. It is advanced only where the matching column
            ' was added above, keeping cells and headers aligned.
            cnt = 0

            If Not IsDBNull(rsLst.Fields("Dated").Value) Then
                If AppGlobals.Comp_CompanyDateType = IndianFiscalDateType Then LItems(cnt) = indFromFormat(CDate(rsLst.Fields("Dated").Value)) Else LItems(cnt) = Format(rsLst.Fields("Dated").Value, "dd-MM-yyyy")
            End If

            cnt = cnt + 1
            If Not IsDBNull(rsLst.Fields("VchNo").Value) Then
                LItems(cnt) = Trim(rsLst.Fields("VchNo").Value)
            End If
            cnt = cnt + 1
            If ReportFilters(3) = "Y" Then
                If gst.udtInvJobCardDet.TagParty = True Then
                    ' cnt advances whenever the party column exists, even when the name is null,
                    ' so the cell simply stays blank.
                    If Not IsDBNull(rsLst.Fields("partyname").Value) Then LItems(cnt) = rsLst.Fields("partyname").Value
                    cnt = cnt + 1
                End If
            End If
            If Not IsDBNull(rsLst.Fields("itemname").Value) Then
                LItems(cnt) = rsLst.Fields("itemname").Value
            End If
            cnt = cnt + 1
            ' Example with the party column shown: date 0, vchno 1, party 2, item 3, main qty 4,
            ' main unit 5. The quantity total therefore accumulates in Throw_Total_Footer(4).
            If ReportFilters(2) = "Main" Then
                If Not IsDBNull(rsLst.Fields("mainqty").Value) Then
                    LItems(cnt) = RoundToDecimalPlace(CDbl(rsLst.Fields("mainqty").Value), 2)
                End If
                ' A blank footer slot is seeded with "0" before the first addition. After each
                ' addition the running total is rounded to two places, so "3.5" plus 1.25 becomes
                ' "4.75". Throw_Total_Footer must be long enough to hold index cnt.
                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = CStr(0)
                If Not IsDBNull(rsLst.Fields("mainqty").Value) Then Throw_Total_Footer(cnt) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsLst.Fields("mainqty").Value), 2)
                cnt = cnt + 1
                If Not IsDBNull(rsLst.Fields("mainunit").Value) Then
                    LItems(cnt) = rsLst.Fields("mainunit").Value
                End If
                cnt = cnt + 1
            End If
            If ReportFilters(2) = "Alternate" Then
                If Not IsDBNull(rsLst.Fields("altqty").Value) Then
                    LItems(cnt) = RoundToDecimalPlace(CDbl(rsLst.Fields("altqty").Value), 2)
                End If
                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = CStr(0)
                If Not IsDBNull(rsLst.Fields("altqty").Value) Then Throw_Total_Footer(cnt) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsLst.Fields("altqty").Value), 2)
                cnt = cnt + 1
                If Not IsDBNull(rsLst.Fields("altunit").Value) Then
                    LItems(cnt) = rsLst.Fields("altunit").Value
                End If
                cnt = cnt + 1
            End If
            If ReportFilters(2) = "Sub" Then
                If Not IsDBNull(rsLst.Fields("subqty").Value) Then
                    LItems(cnt) = RoundToDecimalPlace(CDbl(rsLst.Fields("subqty").Value), 2)
                End If
                If Len(Trim(Throw_Total_Footer(cnt))) = 0 Then Throw_Total_Footer(cnt) = CStr(0)
                If Not IsDBNull(rsLst.Fields("subqty").Value) Then Throw_Total_Footer(cnt) = RoundToDecimalPlace(CDbl(Throw_Total_Footer(cnt)) + CDbl(rsLst.Fields("subqty").Value), 2)
                cnt = cnt + 1
                If Not IsDBNull(rsLst.Fields("subunit").Value) Then
                    LItems(cnt) = rsLst.Fields("subunit").Value
                End If
                cnt = cnt + 1
            End If
            ' Narration follows the quantity pair, matching the order in which its column was
            ' added.
            If ReportFilters(6) = "Y" Then
                If Not IsDBNull(rsLst.Fields("narration1").Value) Then
                    LItems(cnt) = rsLst.Fields("narration1").Value
                End If
                cnt = cnt + 1
            End If

            If ReportFilters(4) = "Y" Then
                If gst.udtInvJobCardDet.TagBom = True Then
                    If Not IsDBNull(rsLst.Fields("bom").Value) Then LItems(cnt) = rsLst.Fields("bom").Value
                    cnt = cnt + 1
                End If
            End If
            If ReportFilters(5) = "Y" Then
                If gst.udtInvJobCardDet.TagProcessBom = True Then
                    If Not IsDBNull(rsLst.Fields("processbom").Value) Then LItems(cnt) = rsLst.Fields("processbom").Value
                    cnt = cnt + 1
                End If
            End If
            If ReportFilters(9) = "Y" Then
                ' Trim removes only spaces, so the trailing semicolon of the last number stays in
                ' the cell.
                LItems(cnt) = Trim(TmpOrderNo)
                cnt = cnt + 1
            End If
            Item = New System.Windows.Forms.ListViewItem(LItems)
            ' The tag joins a report key, both dates, filter 8 twice and the voucher code with
            ' semicolons. Every sub-row below gets the same tag, so any row of a voucher carries
            ' that voucher's code.
            Item.Tag = "OpenJobCardSatusReport1;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(8) & ";" & rsLst.Fields("vchcode").Value & ";" & ReportFilters(8) & ";"
            MastList.Items.Add(Item)
            ' Parameter rows are added directly under their voucher row, one per
            ' ItemParameterDetails record of that voucher.
            If ReportFilters(8) = "Y" Then
                ' Each unit name is found in two steps: the item's own Master1 row supplies the
                ' unit code (v1, v4 or v8), and that code is looked up again for its name.
                sSql = " select MainQty,(select name from master1 where code in(select v1 from master1 as v where v.code=ItemParameterDetails.ItemCode))  as Mu,"
                sSql = sSql & "  AltQty,(select name from master1 where code in(select v4 from master1 as v where v.code=ItemParameterDetails.ItemCode)) as Au,"
                sSql = sSql & " SubQty,(select name from master1 where code in(select v8 from master1 as v where v.code=ItemParameterDetails.ItemCode))  as Su,"
                sSql = sSql & " Para1, Para2, Para3, Para4, Para5, LotNo, TrackingID as TrackId  from ItemParameterDetails where vchcode=" & rsLst.Fields("vchcode").Value & "  "
                Dim rsPara As New ADODB.Recordset
                rsPara = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                Do While rsPara.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    LItems(0) = ""
                    LItems(1) = ""
                    LItems(2) = ""
                    ' NumberofParameter values 1 to 4 show that many parameter names. Any other
                    ' value, including 0, shows all five.
                    If gst.udtInvParameterDet.NumberofParameter = 1 Then
                        LItems(2) = "Parameters : " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para1").Value)
                    ElseIf gst.udtInvParameterDet.NumberofParameter = 2 Then
                        LItems(2) = "Parameters : " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para1").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para2").Value)
                    ElseIf gst.udtInvParameterDet.NumberofParameter = 3 Then
                        LItems(2) = "Parameters : " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para1").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para2").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para3").Value)
                    ElseIf gst.udtInvParameterDet.NumberofParameter = 4 Then
                        LItems(2) = "Parameters : " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para1").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para2").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para3").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para4").Value)
                    Else
                        LItems(2) = "Parameters : " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para1").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para2").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para3").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para4").Value) & " , " & MasterData.MasterParameterCode2Name(rsPara.Fields("Para5").Value)
                    End If
                    ' The three checks test the same flag. Only the first adds a semicolon, so
                    ' main, alternate and sub quantities follow it as "qty ( unit ) " groups in
                    ' that order.
                    If gst.ParameterDetails = True Then
                        LItems(2) = LItems(2) & ";" & rsPara.Fields("MainQty").Value & " ( " & rsPara.Fields("Mu").Value & " ) "
                    End If
                    If gst.ParameterDetails = True Then
                        LItems(2) = LItems(2) & "" & rsPara.Fields("AltQty").Value & " ( " & rsPara.Fields("Au").Value & " ) "
                    End If
                    If gst.ParameterDetails = True Then
                        LItems(2) = LItems(2) & "" & rsPara.Fields("SubQty").Value & " ( " & rsPara.Fields("Su").Value & " ) "
                    End If
                    ' Lot number and tracking id go to fixed slots 6 and 7, whichever columns are
                    ' shown. Slots 3 to 5 and 8 to 15 are blanked.
                    LItems(3) = ""
                    LItems(4) = ""
                    LItems(5) = ""
                    If Not IsDBNull(rsPara.Fields("LotNo").Value) Then LItems(6) = rsPara.Fields("LotNo").Value Else LItems(6) = ""
                    If Not IsDBNull(rsPara.Fields("TrackId").Value) Then LItems(7) = rsPara.Fields("TrackId").Value Else LItems(7) = ""
                    LItems(8) = ""
                    LItems(9) = ""
                    LItems(10) = ""
                    LItems(11) = ""
                    LItems(12) = ""
                    LItems(13) = ""
                    LItems(14) = ""
                    LItems(15) = ""
                    Item = New System.Windows.Forms.ListViewItem(LItems)
                    Item.Tag = "OpenJobCardSatusReport1;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(8) & ";" & rsLst.Fields("vchcode").Value & ";" & ReportFilters(8) & ";"
                    MastList.Items.Add(Item)
                    rsPara.MoveNext()
                Loop
            End If

            ' Process rows list each tran2 line of the voucher, ordered by mastercode1. The status
            ' date, type and remarks are each taken as a top 1 from openjobcardref matched by
            ' voucher code only, not by process.
            If ReportFilters(7) = "Y" Then
                sSql = "  select vchcode,mastercode1, (select top 1 statusdate from openjobcardref as o where o.vchcode=tran2.vchcode) as statusdate1,"
                sSql = sSql & "(select top 1 statustype from openjobcardref as o where o.vchcode=tran2.vchcode) as statustype1,"
                sSql = sSql & " (select top 1 remarks from openjobcardref as o where o.vchcode=tran2.vchcode) as remarks1,"
                sSql = sSql & "(select name from master1 where code=tran2.mastercode1) as process_name from tran2 where vchcode=" & rsLst.Fields("vchcode").Value & " order by mastercode1"
                Dim rsPro As New ADODB.Recordset
                rsPro = QueryExecutor.RunSqlQueryReturn(sSql, 1)
                Do While rsPro.EOF = False
                    If AppGlobals.reportAbort = True Then Exit Sub
                    If Not IsDBNull(rsPro.Fields("statusdate1").Value) Then
                        LItems(0) = rsPro.Fields("statusdate1").Value
                    End If

                    LItems(1) = ""
                    LItems(2) = rsPro.Fields("process_name").Value
                    LItems(3) = ""
                    If Not IsDBNull(rsPro.Fields("statustype1").Value) Then
                        ' A status type of 0 shows "Pending", and any other non-null value shows
                        ' "Completed". A null status leaves the cell blank.
                        If rsPro.Fields("statustype1").Value = 0 Then LItems(3) = "Pending" Else LItems(3) = "Completed"
                    End If
                    If Not IsDBNull(rsPro.Fields("remarks1").Value) Then LItems(4) = rsPro.Fields("remarks1").Value Else LItems(4) = ""
                    LItems(5) = ""
                    LItems(6) = ""
                    LItems(7) = ""
                    LItems(8) = ""

                    LItems(9) = ""
                    LItems(10) = ""
                    LItems(11) = ""
                    LItems(12) = ""
                    LItems(13) = ""
                    LItems(14) = ""
                    LItems(15) = ""
                    Item = New System.Windows.Forms.ListViewItem(LItems)
                    Item.Tag = "OpenJobCardSatusReport1;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(8) & ";" & rsLst.Fields("vchcode").Value & ";" & ReportFilters(8) & ";"
                    ' Blue text marks process-status rows apart from voucher and parameter rows.
                    Item.ForeColor = System.Drawing.Color.Blue
                    MastList.Items.Add(Item)
                    rsPro.MoveNext()
                Loop
            End If

            rsLst.MoveNext()
        Loop
        ' These are the same finishing flags as in the early-exit branch, so callers see the same
        ' shared state whether the build completes or is skipped.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
