' Builds the "Party Item Job Ledger(Out-Side)" ListView for one party and one item over a date
' range. It reads filters from ReportFilters by position: 0 is the party name, 1 the item name, 2
' and 3 the from and to dates, and 4 is "Y" to show an item column. One grouped query fetches job
' detail rows per voucher, and a second query gives the opening balance. The loop then adds one
' row per voucher with issued, adjusted and running-balance quantities, adding column totals into
' Throw_Total_Footer. Every path, including the skip at the top and a mid-loop abort through the
' shared AppGlobals.reportAbort flag, ends at EndReport, which closes the recordsets and hides the
' progress bar.
Partial Public Class ChallanRepModule
    Public Sub loadPartyItemJobLeg(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim reportIndex As Long

        ' Acts as a toggle. If the refresh box is checked and a report was already loaded, the
        ' call only raises the abort flags and skips the rebuild. Otherwise ReportReload is set
        ' True, so the next call with the box checked takes the skip path.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo EndReport
        Else
            ReportReload = True
        End If

        LableHading.Text = "Party Item Job Ledger(Out-Side)"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call Window_Caption_change(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Job ID", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vchtype", 70, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 70, HorizontalAlignment.Center)
        ' The optional item column shifts every later column right by one. The grid then has 8
        ' columns instead of 7, and mInd in the loop follows the same shift.
        If ReportFilters.Item(4) = "Y" Then MastList.Columns.Add("Item Name", 130, HorizontalAlignment.Center)
        MastList.Columns.Add("Qty. Issued", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Qty. Adjusted", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance", 120, HorizontalAlignment.Right)

        Call ListViewHead(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Only indexes 0 to 7 are filled. The first four slots are date, job, voucher type and
        ' number, and the quantity columns follow at the positions tracked by mInd.
        Dim FieldArr(30) As String
        Dim mInd As Integer = 0
        Load_SelectedMastersInListView("PartyItemJobLeg", MastList)

        Dim LastNarration As Long = -99999


        Dim rsTmp As New ADODB.Recordset
        Dim QryStr As String
        ' QtyIss sums v3 over Method 1 rows with the same RefCode and voucher. Au sums v5 of tran2
        ' rows with TranType 1 and VchType 4 for the voucher. The left join on voucher and SrNo
        ' supplies the series code, the tran2 item name and v1 quantity, and stays null when there
        ' is no match.
        QryStr = "   Select  vjd.dated As datee,t2.SeriesCode,vjd.VchCode,vjd.JobID As jobidd,vjd.vchtype As vchtypee,vjd.vchno As vchnoo,sum(vjd.v3)  ,(Select sum(v3) from VchJobDetails where RefCode=vjd.RefCode  And Method = 1 And vchcode=vjd.VchCode ) As QtyIss   ,vjd.RefCode "
        ' OtyAdj flips the sign of the Method 2 sum, which also has to match VchNo. For example,
        ' rows with v3 of -5 and -3 give OtyAdj 8.
        QryStr = QryStr + " ,(Select sum(v3)*-1 from VchJobDetails where RefCode=vjd.RefCode  And Method = 2 And vchcode=vjd.vchcode And VchNo = vjd.VchNo) as OtyAdj  "
        QryStr = QryStr + " ,(select name from master1 where code = vjd.mastercode1)AS Itemname,vjd.mastercode1,vjd.mastercode2 "
        QryStr = QryStr + " ,(select name from master1 where code=t2.Mastercode1) as tItemNAme,t2.v1 as tqty,t2.v5 "
        QryStr = QryStr + " ,(select sum(v5) from tran2 where TranType = 1 And VchType = 4 And vchcode = vjd.VchCode) as Au  From vchjobdetails As vjd  "
        QryStr = QryStr + " Left Join tran2 as t2 on t2.vchcode = vjd.vchcode And t2.SrNo = vjd.SrNo "
        ' Party and item names are turned into codes and joined into the SQL text. The date range
        ' uses BETWEEN, so both end dates are included. Ordering by Dated makes the running
        ' balance follow date order.
        QryStr = QryStr + " Where     vjd.mastercode2 in (select code from master1 where code =  " & _
       mobjMasterService.MasterName2Code(ReportFilters(0), 2, 0) & " ) " & _
       " And  vjd.mastercode1 in (select code from master1 where code =  " & _
       mobjMasterService.MasterName2Code(ReportFilters(1), eMasterType.Item, 0) & " ) " & _
       "  And vjd.dated between    " & GetSQLDate(CDate(ReportFilters(2)), 0, False) & _
       "  and  " & GetSQLDate(CDate(ReportFilters(3)), 0, False) & _
       "  group by vjd.dated,t2.SeriesCode,vjd.VchCode,vjd.JobID ,vjd.vchtype,vjd.vchno,vjd.RefCode,t2.v5,t2.v1,vjd.mastercode1,vjd.mastercode2,t2.Mastercode1 " & _
       "order by vjd.Dated "

        rsTmp = mobjExecuteQuery.RunSqlQueryReturn(QryStr, 1)
        reportIndex = 1
        Dim rsfTemp As New ADODB.Recordset
        Dim OP_Bal As Double = 0
        ' The opening balance is the net v3 of all issue and adjustment rows dated before the from
        ' date. It stays 0 when no such row exists.
        rsfTemp = mobjExecuteQuery.RunSqlQueryReturn(" Select sum(v3) as v3 from VchJobDetails where  mastercode2 In (Select code from master1 where code = " & mobjMasterService.MasterName2Code(ReportFilters(0), 2, 0) & " )   And  mastercode1 In (Select code from master1 where code = " & mobjMasterService.MasterName2Code(ReportFilters(1), eMasterType.Item, 0) & " ) And Method In (1,2) And Dated  < " & GetSQLDate(CDate(ReportFilters(2)), 0, False) & " ", 1)
        ' Both checks keep OP_Bal at 0 when nothing matches, because SUM over no rows returns one
        ' row holding NULL.
        If rsfTemp.RecordCount > 0 AndAlso IsDBNull(rsfTemp.Fields("v3").Value) = False Then OP_Bal = CDbl(rsfTemp.Fields("v3").Value)

        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)

        Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        Lbl_Header3.Text = "Item Name : " & ReportFilters(1)
        Lbl_Header5.Text = "Opening Balance : " & AccountDisplay(OP_Bal, 2)

        MastList.BeginUpdate()
        While rsTmp.EOF = False
            If AppGlobals.reportAbort = True Then GoTo EndReport
            ' reportIndex starts at 1, so with 50 rows the bar shows 2% on the first row and 100%
            ' on the last.
            PrgressBar.Value = (reportIndex / rsTmp.RecordCount) * 100
            reportIndex = reportIndex + 1
            ' Index 0 is not cleared because the date always overwrites it next. The cleared slots
            ' leave a quantity cell blank when its value is null.
            FieldArr(1) = "" : FieldArr(2) = "" : FieldArr(3) = "" : FieldArr(4) = "" : FieldArr(5) = "" : FieldArr(6) = "" : FieldArr(7) = ""
            mInd = 0
            FieldArr(mInd) = Format(rsTmp.Fields("Datee").Value, "dd-MM-yyyy")
            mInd = mInd + 1
            FieldArr(mInd) = CStr(rsTmp.Fields("jobidd").Value)
            mInd = mInd + 1
            FieldArr(mInd) = mobjMasterService.Vchtype2ShortName(CLng(rsTmp.Fields("vchtypee").Value))
            mInd = mInd + 1
            FieldArr(mInd) = rsTmp.Fields("vchnoo").Value.trim
            mInd = mInd + 1
            If ReportFilters.Item(4) = "Y" Then
                FieldArr(mInd) = rsTmp.Fields("Itemname").Value.trim
                mInd = mInd + 1
            End If
            If IsDBNull(rsTmp.Fields("QtyIss").Value) = False Then
                FieldArr(mInd) = GetQtyString(CStr(rsTmp.Fields("QtyIss").Value), gProgramSetting.QtyDecimal)
                ' The running balance adds issues and subtracts adjustments. With an opening
                ' balance of 10, an issue of 5 and an adjustment of 3, this row shows 12.
                OP_Bal = OP_Bal + rsTmp.Fields("QtyIss").Value
                ' An empty footer slot is seeded with 0 so that CDbl does not fail on the first
                ' addition.
                If Len(Trim(Throw_Total_Footer(mInd))) = 0 Then Throw_Total_Footer(mInd) = 0
                Throw_Total_Footer(mInd) = AccountDisplay(CDbl(Throw_Total_Footer(mInd)) + CDbl(rsTmp.Fields("QtyIss").Value), DefaultInfoSettings.CurrencyDecimalPlace)
            End If
            mInd = mInd + 1
            If IsDBNull(rsTmp.Fields("OtyAdj").Value) = False Then
                FieldArr(mInd) = GetQtyString(CStr(rsTmp.Fields("OtyAdj").Value), gProgramSetting.QtyDecimal)
                OP_Bal = OP_Bal - rsTmp.Fields("OtyAdj").Value
                If Len(Trim(Throw_Total_Footer(mInd))) = 0 Then Throw_Total_Footer(mInd) = 0
                Throw_Total_Footer(mInd) = AccountDisplay(CDbl(Throw_Total_Footer(mInd)) + CDbl(rsTmp.Fields("OtyAdj").Value), DefaultInfoSettings.CurrencyDecimalPlace)
            End If
            mInd = mInd + 1
            If IsDBNull(OP_Bal) = False Then
                FieldArr(mInd) = GetQtyString(CStr(OP_Bal), gProgramSetting.QtyDecimal)
                If Len(Trim(Throw_Total_Footer(mInd))) = 0 Then Throw_Total_Footer(mInd) = 0
                ' The balance footer is replaced on each row rather than summed, so after the loop
                ' it holds the last running balance.
                Throw_Total_Footer(mInd) = AccountDisplay(OP_Bal, DefaultInfoSettings.CurrencyDecimalPlace)
            End If
            mInd = mInd + 1
            Call addItemInListView(MastList, FieldArr, 0, 1, 1, 1, 0)
            Dim recitem As New ListViewItem(FieldArr)
            ' The Tag packs vchcode, vchtype and SeriesCode, each followed by a semicolon, for
            ' example "123;4;7;".
            recitem.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("vchtypee").Value & ";" & rsTmp.Fields("SeriesCode").Value & ";"
            MastList.Items.Add(recitem)
            '' Same row for AU
            If ReportFilters.Item(4) = "Y" Then
                If IsDBNull(rsTmp.Fields("tItemName").Value) = False Then
                    ' The extra row appears only when the item column is on, the tran2 join found
                    ' an item name, and the voucher type is 4. All eight cells are cleared so that
                    ' only the item column carries text, such as "name : qty & AU : au". The row
                    ' is drawn in green and uses the same Tag as its voucher row.
                    If rsTmp.Fields("vchtypee").Value = 4 Then
                        FieldArr(0) = "" : FieldArr(1) = "" : FieldArr(2) = "" : FieldArr(3) = "" : FieldArr(4) = "" : FieldArr(5) = "" : FieldArr(6) = "" : FieldArr(7) = ""
                        FieldArr(4) = rsTmp.Fields("tItemNAme").Value & " : " & GetQtyString(CStr(rsTmp.Fields("tqty").Value), gProgramSetting.QtyDecimal) & " & AU : " & GetQtyString(CStr(rsTmp.Fields("Au").Value), gProgramSetting.QtyDecimal)
                        Call addItemInListView(MastList, FieldArr, 0, 1, 1, 1, 0)
                        Dim recitemAU As New ListViewItem(FieldArr)
                        recitemAU.ForeColor = Color.Green
                        recitemAU.Tag = rsTmp.Fields("vchcode").Value & ";" & rsTmp.Fields("vchtypee").Value & ";" & rsTmp.Fields("SeriesCode").Value & ";"
                        MastList.Items.Add(recitemAU)
                    End If
                End If

            End If
            rsTmp.MoveNext()
        End While
        ' AddThrowTotalFooter receives the accumulated totals and returns the array that replaces
        ' Throw_Total_Footer.
        Throw_Total_Footer = AddThrowTotalFooter(MastList, Throw_Total_Footer)
EndReport:
        ' Each recordset is closed only if it exists and is open. This matters because this block
        ' is reached from the early skip, from an abort and from normal completion.
        If rsTmp IsNot Nothing AndAlso rsTmp.State <> ADODB.ObjectStateEnum.adStateClosed Then rsTmp.Close()
        If rsfTemp IsNot Nothing AndAlso rsfTemp.State <> ADODB.ObjectStateEnum.adStateClosed Then rsfTemp.Close()
        MastList.EndUpdate()
        ' These flags are set to the same values as on the skip path at the top, so every exit
        ' leaves them in the same state.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
