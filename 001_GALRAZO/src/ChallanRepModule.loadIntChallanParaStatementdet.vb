' Builds an adjustment-detail statement for internal challans in a ListView. Each delivery row
' from vchjobdetails (method 1) is followed by the adjustment rows (method 2) that share its
' refcode, and those adjustment rows are drawn in a different colour. Columns are added first.
' Each row is then filled slot by slot with a running index, so the optional tracking and price
' columns shift the later positions in step with the headers. Quantity and amount columns are
' summed into Throw_Total_Footer by column index. A pending balance starts at the delivery
' quantity and is reduced by each adjustment row in turn.
Partial Public Class ChallanRepModule
    ''' <summary>
    ''' ReportFilters is read by fixed position: 0 party, 1 item, 2 shown as process and matched to
    ''' mastercode3, 3 process id, 4 refcode, 6 and 7 the date range, 8 job id, 9 price flag, 15
    ''' tracking flag, 18 to 22 optional parameter codes. ReportReload is set True on a build, so a
    ''' later call with RefreshReport checked takes the first branch and does not rebuild.
    ''' </summary>
    Sub loadIntChallanParaStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const CmpType_AD As String = CompanyDateTypeAD
        Dim SrNo As Long
        Dim Jobcndtn As String
        ' On a refresh of an already loaded report nothing is rebuilt; only the abort flags and
        ' the progress bar are touched, the same as at the common exit at the end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Internal Challan Statements - Adjustment Details"
            ' Items and columns are cleared before columns are added, so repeated loads do not
            ' stack duplicate headers.
            MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
            Display_header_footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No./Vch Type", 100, HorizontalAlignment.Center)
            ' The row builders below test this same flag, so cell indexes stay aligned with the
            ' headers whether or not the column exists.
            If ReportFilters(15) = "Y" Then
                MastList.Columns.Add("Tracking ID", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Delivery Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Remarks", 110, HorizontalAlignment.Left)
            MastList.Columns.Add("Narration", 100, HorizontalAlignment.Right)

            Lbl_Header2.Text = "Job Id : " & ReportFilters(8)
            ' Filters 6 and 7 are shown in AD form via ADDate or as dd-MM-yyyy, depending on the
            ' company date type; the same choice is made for every row date below.
            If AppGlobals.Comp_CompanyDateType = CmpType_AD Then
                Lbl_Header3.Text = "From : " & ADDate(CDate(ReportFilters(6))) & " To : " & ADDate(CDate(ReportFilters(7)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Process : " & ReportFilters(2)
            Jobcndtn = ""
            ' Each non-blank parameter code adds a label segment and an "and ParaN = '...'"
            ' clause. Single quotes are doubled so that a code like A'B becomes 'A''B' inside the
            ' SQL literal. The collected clauses are appended verbatim to the main query.
            If Len(Trim(ReportFilters(18))) > 0 Then
                Lbl_Header5.Text = " ; Param1 : " & MasterData.MasterParameterCode2Name(ReportFilters(18))
                Jobcndtn = Jobcndtn & " and Para1 = '" & Replace(CStr(ReportFilters(18)), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(19))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text & " ; Param2 : " & MasterData.MasterParameterCode2Name(ReportFilters(19))
                Jobcndtn = Jobcndtn & " and Para2 = '" & Replace(CStr(ReportFilters(19)), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(20))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text & " ; Param3 : " & MasterData.MasterParameterCode2Name(ReportFilters(20))
                Jobcndtn = Jobcndtn & " and Para3 = '" & Replace(CStr(ReportFilters(20)), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(21))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text & " ; Param4 : " & MasterData.MasterParameterCode2Name(ReportFilters(21))
                Jobcndtn = Jobcndtn & " and Para4 = '" & Replace(CStr(ReportFilters(21)), "'", "''") & "'"
            End If
            If Len(Trim(ReportFilters(22))) > 0 Then
                Lbl_Header5.Text = Lbl_Header5.Text & " ; Param5 : " & MasterData.MasterParameterCode2Name(ReportFilters(22))
                Jobcndtn = Jobcndtn & " and Para5 = '" & Replace(CStr(ReportFilters(22)), "'", "''") & "'"
            End If

            ' Reused buffer for one row. Slots 0 to 39 are blanked before each row, and entries
            ' past the last column have no header, so they do not show.
            Dim MastItem(40) As String
            MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
            Dim lvItem As ListViewItem
            Dim rs, rsChallanDet As New ADODB.Recordset
            Dim Pr_Slno, I As Integer
            Dim sqlstring As String
            Dim GSqty As Double

            ' Looks up a job id for the refcode in filter 4. If a method 1, rectype 801 row
            ' exists, its jobid replaces the filter value shown in the header.
            sqlstring = "select top 1  refcode,jobid from vchjobdetails where refcode=" & Val(ReportFilters(4)) & " and rectype in (" & 801 & ") and method=1"
            rs = DbaseZZCon.RunSqlQueryReturn(sqlstring, 1)
            Do While Not (rs.EOF)
                Lbl_Header2.Text = "Job Id : " & rs.Fields("jobid").Value
                rs.MoveNext()
            Loop

            ' Main query for delivery rows: vchtype 40, method 1, rectype 801, matched on refcode,
            ' date range, item, party, mastercode3 and process. Names are resolved through master1
            ' subselects, and the narration is the first itemparameterdetails row matching
            ' vchcode, srno and itemsrno. Rows are ordered by date and then voucher, so the
            ' statement reads chronologically.
            sqlstring = "select refcode,vchcode,vchtype,vchno,dated,jobid,trackingid"
            sqlstring = sqlstring & ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
            sqlstring = sqlstring & ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
            sqlstring = sqlstring & ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
            sqlstring = sqlstring & ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName ,V3,V17,v15,"
            sqlstring = sqlstring & " (select top 1 narration from itemparameterdetails as i where i.vchcode=vchjobdetails.vchcode and i.srno=vchjobdetails.srno and i.itemsrno=vchjobdetails.itemsrno)  as narr"
            sqlstring = sqlstring & " from vchjobdetails where vchtype in (40) and method=1 "
            sqlstring = sqlstring & " and dated>= " & FormatDate(CDate(ReportFilters(6)), 0, False) & " and dated<= " & FormatDate(CDate(ReportFilters(7)), 0, False) & ""
            sqlstring = sqlstring & " and refcode=" & Val(ReportFilters(4)) & " and rectype in (" & 801 & ")  "
            ' Names are turned into codes by MasterName2Code with a type argument before
            ' comparing: 6 for the item, 11 for party and mastercode3, 206 for the process.
            sqlstring = sqlstring & " and mastercode1=" & MasterData.MasterName2Code(ReportFilters(1), 6, 0) & ""
            sqlstring = sqlstring & " and mastercode2=" & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""
            sqlstring = sqlstring & " and mastercode3=" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""
            sqlstring = sqlstring & " and processid=" & MasterData.MasterName2Code(ReportFilters(3), 206, 0) & ""
            sqlstring = sqlstring & " " & Jobcndtn
            sqlstring = sqlstring & " order by dated,vchno,vchcode,refcode"
            rs = DbaseZZCon.RunSqlQueryReturn(sqlstring, 1)
            ' SrNo counts processed deliveries for the progress bar. GSqty holds the pending
            ' balance of the current delivery.
            SrNo = 1 : Pr_Slno = 0 : GSqty = 0
            While Not (rs.EOF)
                ' Checked once per delivery, so an abort stops before the next delivery and its
                ' adjustments are read.
                If AppGlobals.reportAbort = True Then Exit While
                ' With 4 records the bar reads 25, 50, 75 and 100. The Double quotient is
                ' converted when it is assigned to the integer Value.
                PrgressBar.Value = SrNo / rs.RecordCount * 100 : SrNo = SrNo + 1

                For I = 0 To 39
                    MastItem(I) = ""
                Next I
                ' Pr_Slno is the column cursor. Each cell write is followed by an increment, and
                ' the optional cells advance it only when their flag is on.
                Pr_Slno = 0 : GSqty = 0
                If AppGlobals.Comp_CompanyDateType = CmpType_AD Then
                    MastItem(Pr_Slno) = ADDate(rs.Fields("dated").Value) 'Date
                Else
                    MastItem(Pr_Slno) = Format(rs.Fields("dated").Value, "dd-MM-yyyy") 'Date
                End If
                Pr_Slno = Pr_Slno + 1
                MastItem(Pr_Slno) = Trim(rs.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName(rs.Fields("vchtype").Value)
                Pr_Slno = Pr_Slno + 1
                If ReportFilters(15) = "Y" Then
                    If Not IsDBNull(rs.Fields("trackingid").Value) Then
                        MastItem(Pr_Slno) = rs.Fields("trackingid").Value
                    End If
                    Pr_Slno = Pr_Slno + 1
                End If
                If Not IsDBNull(rs.Fields("PartyName").Value) Then
                    MastItem(Pr_Slno) = rs.Fields("PartyName").Value
                End If
                Pr_Slno = Pr_Slno + 1
                If Not IsDBNull(rs.Fields("ItemName").Value) Then
                    MastItem(Pr_Slno) = rs.Fields("ItemName").Value
                End If
                Pr_Slno = Pr_Slno + 1
                If Not IsDBNull(rs.Fields("UnitName").Value) Then
                    MastItem(Pr_Slno) = rs.Fields("UnitName").Value
                End If
                Pr_Slno = Pr_Slno + 1
                ' Delivery Qty cell. GSqty is seeded with this quantity so the adjustment rows
                ' below can work out the pending balance.
                MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(rs.Fields("V3").Value, 2)
                GSqty = rs.Fields("V3").Value
                ' A blank footer slot is set to 0 first so CDbl does not fail on an empty string.
                ' The running sum is re-formatted to 2 decimals on every row.
                If Len(Trim(Throw_Total_Footer(Pr_Slno))) = 0 Then Throw_Total_Footer(Pr_Slno) = 0
                Throw_Total_Footer(Pr_Slno) = Global_Manipulations.GetStringFromDouble(CDbl(Throw_Total_Footer(Pr_Slno)) + CDbl(rs.Fields("V3").Value), 2)
                Pr_Slno = Pr_Slno + 1
                ' Cleared Qty is left blank on the delivery row; it is filled only on adjustment
                ' rows.
                MastItem(Pr_Slno) = ""
                Pr_Slno = Pr_Slno + 1
                MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(rs.Fields("V17").Value, 2) 'Wastage Qty
                If Len(Trim(Throw_Total_Footer(Pr_Slno))) = 0 Then Throw_Total_Footer(Pr_Slno) = 0
                Throw_Total_Footer(Pr_Slno) = Global_Manipulations.GetStringFromDouble(CDbl(Throw_Total_Footer(Pr_Slno)) + CDbl(rs.Fields("V17").Value), 2)
                Pr_Slno = Pr_Slno + 1
                ' Pending Qty is also blank on the delivery row; the balance first appears on its
                ' adjustment rows.
                MastItem(Pr_Slno) = ""
                Pr_Slno = Pr_Slno + 1
                If ReportFilters(9) = "Y" Then
                    ' Price is the amount divided by the quantity, so v15 500 and V3 20 give
                    ' 25.00. A zero quantity shows 0.00 instead of dividing.
                    If rs.Fields("V3").Value <> 0 Then
                        MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(rs.Fields("v15").Value / rs.Fields("V3").Value, 2) 'Jobrate
                        Pr_Slno = Pr_Slno + 1
                    Else
                        MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(0, 2)
                        Pr_Slno = Pr_Slno + 1
                    End If
                    MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(rs.Fields("v15").Value, 2) 'Item Amount
                    If Len(Trim(Throw_Total_Footer(Pr_Slno))) = 0 Then Throw_Total_Footer(Pr_Slno) = 0
                    Throw_Total_Footer(Pr_Slno) = Global_Manipulations.GetStringFromDouble(CDbl(Throw_Total_Footer(Pr_Slno)) + CDbl(rs.Fields("v15").Value), 2)
                    Pr_Slno = Pr_Slno + 1
                End If

                ' Remarks are blank on delivery rows. Narration comes from the subquery and may be
                ' NULL, hence the check below.
                MastItem(Pr_Slno) = "" 'remarks

                Pr_Slno = Pr_Slno + 1
                If Not IsDBNull(rs.Fields("narr").Value) Then
                    MastItem(Pr_Slno) = rs.Fields("narr").Value
                End If
                Pr_Slno = Pr_Slno + 1

                lvItem = New ListViewItem(MastItem)
                ' Tag packs vchcode, vchtype and series code separated by semicolons, with a
                ' trailing semicolon.
                lvItem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("scode").Value & ";"
                MastList.Items.Add(lvItem)


                ' Adjustment query: method 2, rectype 801 rows whose refcode equals the current
                ' delivery's refcode. They are not filtered by date, party or parameters, and use
                ' the same ordering as the main query. This query selects remarks instead of
                ' narration.
                sqlstring = "select refcode,vchcode,vchtype,vchno,dated,jobid,remarks,trackingid"
                sqlstring = sqlstring & ",(select seriescode from tran1 where vchcode=vchjobdetails.vchcode) as scode "
                sqlstring = sqlstring & ",mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName "
                sqlstring = sqlstring & ",mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName "
                sqlstring = sqlstring & ",v2,(select name from master1 where code=vchjobdetails.v2) as UnitName ,V3,V17,v15"
                sqlstring = sqlstring & " from vchjobdetails where method=2 and refcode=" & rs.Fields("refcode").Value & ""
                sqlstring = sqlstring & "  and rectype in (" & 801 & ")  "
                sqlstring = sqlstring & " order by dated,vchno,vchcode,refcode"
                ' Runs once per delivery row, so the adjustments appear directly beneath the
                ' delivery they belong to.
                rsChallanDet = DbaseZZCon.RunSqlQueryReturn(sqlstring, 1)
                While Not (rsChallanDet.EOF)
                    For I = 0 To 39
                        MastItem(I) = ""
                    Next I
                    ' The layout mirrors the delivery row slot for slot, so the same headers
                    ' apply; here Delivery Qty is the blank cell.
                    Pr_Slno = 0
                    If AppGlobals.Comp_CompanyDateType = CmpType_AD Then
                        MastItem(Pr_Slno) = ADDate(rsChallanDet.Fields("dated").Value) 'Date
                    Else
                        MastItem(Pr_Slno) = Format(rsChallanDet.Fields("dated").Value, "dd-MM-yyyy") 'Date
                    End If
                    Pr_Slno = Pr_Slno + 1
                    MastItem(Pr_Slno) = Trim(rsChallanDet.Fields("vchno").Value) & " ; " & MasterData.Vchtype2ShortName(rsChallanDet.Fields("vchtype").Value)
                    Pr_Slno = Pr_Slno + 1
                    If ReportFilters(15) = "Y" Then
                        If Not IsDBNull(rsChallanDet.Fields("trackingid").Value) Then
                            MastItem(Pr_Slno) = rsChallanDet.Fields("trackingid").Value
                        End If
                        Pr_Slno = Pr_Slno + 1
                    End If
                    If Not IsDBNull(rsChallanDet.Fields("PartyName").Value) Then
                        MastItem(Pr_Slno) = rsChallanDet.Fields("PartyName").Value
                    End If
                    Pr_Slno = Pr_Slno + 1
                    If Not IsDBNull(rsChallanDet.Fields("ItemName").Value) Then
                        MastItem(Pr_Slno) = rsChallanDet.Fields("ItemName").Value
                    End If
                    Pr_Slno = Pr_Slno + 1
                    If Not IsDBNull(rsChallanDet.Fields("UnitName").Value) Then
                        MastItem(Pr_Slno) = rsChallanDet.Fields("UnitName").Value
                    End If
                    Pr_Slno = Pr_Slno + 1
                    MastItem(Pr_Slno) = ""
                    Pr_Slno = Pr_Slno + 1
                    ' Cleared Qty is shown as V3 negated and is added to the footer negated as
                    ' well.
                    MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(rsChallanDet.Fields("V3").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(Pr_Slno))) = 0 Then Throw_Total_Footer(Pr_Slno) = 0
                    Throw_Total_Footer(Pr_Slno) = Global_Manipulations.GetStringFromDouble(CDbl(Throw_Total_Footer(Pr_Slno)) + CDbl(rsChallanDet.Fields("V3").Value * -1), 2)
                    Pr_Slno = Pr_Slno + 1
                    MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(rsChallanDet.Fields("V17").Value, 2) 'Wastage Qty
                    If Len(Trim(Throw_Total_Footer(Pr_Slno))) = 0 Then Throw_Total_Footer(Pr_Slno) = 0
                    Throw_Total_Footer(Pr_Slno) = Global_Manipulations.GetStringFromDouble(CDbl(Throw_Total_Footer(Pr_Slno)) + CDbl(rsChallanDet.Fields("V17").Value), 2)
                    Pr_Slno = Pr_Slno + 1
                    ' Pending is GSqty + V3 − V17. For a delivery of 100, an adjustment with V3
                    ' −30 and V17 5 shows cleared 30, wastage 5 and pending 65; a second one with
                    ' V3 −20 and V17 0 then shows 45. GSqty carries over, so each row's pending
                    ' includes every earlier adjustment of the same delivery.
                    GSqty = GSqty + rsChallanDet.Fields("V3").Value + (rsChallanDet.Fields("V17").Value * -1)
                    MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(GSqty, 2)
                    If Len(Trim(Throw_Total_Footer(Pr_Slno))) = 0 Then Throw_Total_Footer(Pr_Slno) = 0
                    Throw_Total_Footer(Pr_Slno) = Global_Manipulations.GetStringFromDouble(Throw_Total_Footer(Pr_Slno) + GSqty, 2)
                    Pr_Slno = Pr_Slno + 1
                    If ReportFilters(9) = "Y" Then
                        If rsChallanDet.Fields("V3").Value <> 0 Then
                            ' The rate is negated in the same way as the cleared quantity. Zero
                            ' quantity gives 0.00, as on the delivery row.
                            MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble((rsChallanDet.Fields("v15").Value / rsChallanDet.Fields("V3").Value) * -1, 2) 'Jobrate
                            Pr_Slno = Pr_Slno + 1
                        Else
                            MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(0, 2)
                            Pr_Slno = Pr_Slno + 1
                        End If
                        MastItem(Pr_Slno) = Global_Manipulations.GetStringFromDouble(rsChallanDet.Fields("v15").Value, 2) 'Item Amount
                        If Len(Trim(Throw_Total_Footer(Pr_Slno))) = 0 Then Throw_Total_Footer(Pr_Slno) = 0
                        Throw_Total_Footer(Pr_Slno) = Global_Manipulations.GetStringFromDouble(CDbl(Throw_Total_Footer(Pr_Slno)) + CDbl(rsChallanDet.Fields("v15").Value), 2)
                        Pr_Slno = Pr_Slno + 1
                    End If
                    MastItem(Pr_Slno) = rsChallanDet.Fields("remarks").Value
                    Pr_Slno = Pr_Slno + 1
                    ' The Narration column stays blank on adjustment rows.
                    MastItem(Pr_Slno) = ""
                    Pr_Slno = Pr_Slno + 1
                    lvItem = New ListViewItem(MastItem)
                    lvItem.Tag = rsChallanDet.Fields("vchcode").Value & ";" & rsChallanDet.Fields("vchtype").Value & ";" & rsChallanDet.Fields("scode").Value & ";"
                    ' The Chocolate colour sets adjustment rows apart from the delivery row above
                    ' them.
                    lvItem.ForeColor = Color.Chocolate
                    MastList.Items.Add(lvItem)
                    rsChallanDet.MoveNext()
                End While
                rs.MoveNext()
            End While
        End If
        ' Reached after both branches: it sets tmpentercnt and reportAbort True, hides the
        ' progress bar and lets pending window messages run.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
    End Sub
End Class
