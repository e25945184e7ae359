' Builds a job card statement in a ListView: one row for each matching main job card, then the
' rows of its referenced cards beneath it, and under each of those its Method 2 rows in red.
' Everything runs in one method that issues nested ADO queries through QueryExecutor. Each level
' reuses the shared TBal row buffer and the FieldCnt column index. Quantities are added into the
' caller's Throw_Total_Footer array. The module-level flags reportAbort and tmpentercnt coordinate
' the method with its caller.
Partial Public Class ProdRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from and to dates, 3 is the main voucher
    ''' code, and 4 is the "Y" switch for the five parameter columns. Every argument is ByRef, so
    ''' ReportReload and the footer totals change in the caller's variables.
    ''' </summary>
    Public Sub loadOpenJobCardSatusReport1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const F2014 As String = CompanyDateTypeAD
        Dim reccount As Long
        Dim criteria As String
        Dim rsPlan As ADODB.Recordset
        Dim FieldCnt As Integer
        ' When the refresh box is ticked and a load has already happened, the method only sets the
        ' finish flags, hides the progress bar and returns, leaving the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' This is set before any work, so the next call made with the refresh box ticked takes the
        ' early exit above.
        ReportReload = True
        ' These hold the voucher code of the previous child row at each nested level. A row whose
        ' vchcode matches the stored value is added with blank cells instead of repeating the
        ' voucher's details.
        Dim tmpvchcode As Double = -9.999999999999
        Dim tmpvchcode1 As Double = -9.999999999999
        LableHading.Text = "Job Card Statement"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Set_Label_Text is given the footer array before any loop adds quantities to it.
        Call Set_Label_Text(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        MastList.Columns.Add("Refno", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
        ' ReportFilters(4) must decide both the columns here and the cells filled in every loop
        ' below. With "Y", Qty sits at index 7, MC Name at 8 and Type at 9. Without it, they sit
        ' at 2, 3 and 4.
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("para2", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("para3", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("para4", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("para5", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Qty.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("MC Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' CustomGrid runs only after all columns exist, so it receives the finished column set
        ' under this report's key.
        Call CustomGrid("OpenJobCardSatusReport1", MastList)

        ' F2014 holds CompanyDateTypeAD. When the company's date type matches it, the range is
        ' shown with FormatCompanyDate; otherwise both dates use the fixed day-month-year pattern
        ' with dashes.
        If Comp_CompanyDateType = F2014 Then
            Lbl_Header5.Text = "Date From : " & FormatCompanyDate(CDate(ReportFilters(0))) & " To : " & FormatCompanyDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If
        ' TBal holds one row's cell texts, indexed the same as the columns. Each new ListViewItem
        ' is built from it, so cells must be cleared before each row is filled.
        Dim TBal(40) As String
        Dim item As System.Windows.Forms.ListViewItem
        ' The derived table gives every field a name, so the row loop can read the lookups by
        ' alias. Each lookup is a scalar subquery against Master1, and a null code gives a null
        ' name.
        criteria = "    select * from(select 0 as vch, dated,vchno,vchcode,vchtype,seriescode,"
        criteria = criteria & " (select name from Master1 where Master1.Code=Tran1.V5) as itemname,"
        criteria = criteria & " (select name from Master1 where Master1.Code=Tran1.V2) as mcname,"
        ' TOP 1 keeps each subquery to a single value when OpenJobCardRef or ItemParameterDetails
        ' holds several rows for the voucher.
        criteria = criteria & "   (select top 1 statustype from OpenJobCardRef as op where op.vchcode=Tran1.vchcode) as statustype1,"
        criteria = criteria & " (select name from Master1 where Master1.Code=Tran1.V8) as mainunit,"
        criteria = criteria & " (select name from Master1 where Master1.Code=Tran1.V11) as altunit,"
        criteria = criteria & " (select name from Master1 where Master1.Code=Tran1.V12) as subunit, "
        criteria = criteria & "  V10 as mainqty,V17 as altqty,V22 as subqty,"
        criteria = criteria & "   (select top 1 para1 from ItemParameterDetails as i where i.vchcode=tran1.vchcode) as parameter1,"
        criteria = criteria & "  (select top 1 para2 from ItemParameterDetails as i where i.vchcode=tran1.vchcode) as parameter2,"
        criteria = criteria & "  (select top 1 para3 from ItemParameterDetails as i where i.vchcode=tran1.vchcode) as parameter3,"
        criteria = criteria & "  (select top 1 para4 from ItemParameterDetails as i where i.vchcode=tran1.vchcode) as parameter4,"
        criteria = criteria & "  (select top 1 para5 from ItemParameterDetails as i where i.vchcode=tran1.vchcode) as parameter5"
        ' The filter and date values are joined straight into the SQL text. Both date bounds are
        ' inclusive, and the rows are sorted by date, voucher number and voucher code.
        criteria = criteria & " from tran1 where vchtype=42 and vchcode=" & ReportFilters(3) & " "
        criteria = criteria & " and dated >= " & FormatDateValue(CDate(ReportFilters(0)), 0, False) & " and dated <= " & FormatDateValue(CDate(ReportFilters(1)), 0, False) & " "
        criteria = criteria & "  ) as v order by Dated,vchno,vchcode"
        'main Job card
        rsPlan = New ADODB.Recordset
        ' The recordset's RecordCount drives the progress percentage below.
        rsPlan = QueryExecutor.RunSqlQueryReturn(criteria, 1)
        reccount = 1
        ' An empty result adds no rows, and control goes straight to the finishing steps.
        Do While Not rsPlan.EOF
            ' When reportAbort is set during the load, the method returns at once and keeps the
            ' rows already added.
            If reportAbort = True Then Exit Sub
            ' Example: with 4 main records, the bar shows 25, 50, 75 and then 100 as reccount
            ' climbs from 1 to 4.
            PrgressBar.Value = CInt((reccount / rsPlan.RecordCount) * 100)
            reccount = reccount + 1

            TBal(0) = ""
            TBal(1) = ""
            TBal(2) = ""
            TBal(3) = ""
            TBal(4) = ""
            TBal(5) = ""
            TBal(6) = ""
            TBal(7) = ""
            TBal(8) = ""
            TBal(9) = ""
            TBal(10) = ""
            TBal(11) = ""
            TBal(12) = ""
            TBal(13) = ""
            TBal(14) = ""
            TBal(15) = ""
            ' FieldCnt moves forward after every column, even when the value is null. This keeps
            ' each later value under its own heading, and a null leaves a blank cell.
            FieldCnt = 0
            If IsDBNull(rsPlan.Fields("vchno").Value) = False Then
                TBal(FieldCnt) = Trim(rsPlan.Fields("vchno").Value)
            End If
            FieldCnt = FieldCnt + 1
            If IsDBNull(rsPlan.Fields("itemname").Value) = False Then
                TBal(FieldCnt) = rsPlan.Fields("itemname").Value
            End If
            FieldCnt = FieldCnt + 1
            If ReportFilters(4) = "Y" Then
                If IsDBNull(rsPlan.Fields("parameter1").Value) = False Then
                    TBal(FieldCnt) = rsPlan.Fields("parameter1").Value
                End If
                FieldCnt = FieldCnt + 1
                If IsDBNull(rsPlan.Fields("parameter2").Value) = False Then
                    TBal(FieldCnt) = rsPlan.Fields("parameter2").Value
                End If
                FieldCnt = FieldCnt + 1
                If IsDBNull(rsPlan.Fields("parameter3").Value) = False Then
                    TBal(FieldCnt) = rsPlan.Fields("parameter3").Value
                End If
                FieldCnt = FieldCnt + 1
                If IsDBNull(rsPlan.Fields("parameter4").Value) = False Then
                    TBal(FieldCnt) = rsPlan.Fields("parameter4").Value
                End If
                FieldCnt = FieldCnt + 1
                If IsDBNull(rsPlan.Fields("parameter5").Value) = False Then
                    TBal(FieldCnt) = rsPlan.Fields("parameter5").Value
                End If
                FieldCnt = FieldCnt + 1
            End If
            ' The quantity is shown with two decimals. The same index in Throw_Total_Footer
            ' collects the running total for the Qty column.
            If IsDBNull(rsPlan.Fields("mainqty").Value) = False Then
                TBal(FieldCnt) = CStr(FormatNumber((rsPlan.Fields("mainqty").Value), 2))
            End If
            ' An empty footer slot is seeded with "0" so CDbl can read it. Example: slot 2 is
            ' empty, so it becomes "0". A mainqty of 12.5 then makes it "12.50", and a later 3
            ' makes it "15.50".
            If Len(Trim(Throw_Total_Footer(FieldCnt))) = 0 Then Throw_Total_Footer(FieldCnt) = CStr(0)
            If IsDBNull(rsPlan.Fields("mainqty").Value) = False Then Throw_Total_Footer(FieldCnt) = FormatNumber(CDbl(Throw_Total_Footer(FieldCnt)) + CDbl(rsPlan.Fields("mainqty").Value), 2)
            FieldCnt = FieldCnt + 1
            If IsDBNull(rsPlan.Fields("mcname").Value) = False Then
                TBal(FieldCnt) = rsPlan.Fields("mcname").Value
            End If
            FieldCnt = FieldCnt + 1
            ' A null status leaves the Type cell blank. A status of 0 shows "Pending", and any
            ' other value shows "Completed".
            If IsDBNull(rsPlan.Fields("statustype1").Value) = False Then
                If rsPlan.Fields("statustype1").Value = 0 Then
                    TBal(FieldCnt) = "Pending"
                Else
                    TBal(FieldCnt) = "Completed"
                End If
            End If
            FieldCnt = FieldCnt + 1
            item = New ListViewItem(TBal)
            ' The tag holds vchcode, vchtype and seriescode, each followed by a semicolon. It lets
            ' the selected row be traced back to its voucher.
            item.Tag = rsPlan.Fields("vchcode").Value & ";" & rsPlan.Fields("vchtype").Value & ";" & rsPlan.Fields("seriescode").Value & ";"
            MastList.Items.Add(item)
            ' The repeat markers are reset for each main card, so the first child row under a new
            ' main card always has its cells filled.
            tmpvchcode = -9.999999999999
            tmpvchcode1 = -9.999999999999
            'internal Job card


            Dim rsolpVchref As ADODB.Recordset
            Dim criteriaolpVchref As String = ""
            Dim rsolpVchref1 As ADODB.Recordset
            Dim criteriaolpVchref1 As String = ""
            Dim rsolpVchref2 As ADODB.Recordset
            ' These are the reference codes recorded against this main voucher, in ascending
            ' order. Each one drives its own query for Method 1 rows.
            criteriaolpVchref = " select refcode from OpenJobCardRef where vchtype=42 and vchcode=" & rsPlan.Fields("vchcode").Value & " order by refcode"
            rsolpVchref = New ADODB.Recordset
            rsolpVchref = QueryExecutor.RunSqlQueryReturn(criteriaolpVchref, 1)

            If rsolpVchref.RecordCount > 0 Then
                Do While Not rsolpVchref.EOF
                    ' The query picks VchItemRef rows with Method 1, taken from vouchers whose
                    ' JCrdVchcode equals the current refcode and whose JCrdRequire is non-zero.
                    ' Quantities are summed within each group of reference, item, parameters,
                    ' machine and voucher.
                    criteriaolpVchref = " select refcode,refno,vchcode,vchno,vchtype,method,(select name from master1 as m where m.code=VchItemRef.itemcode) as itemname,"
                    criteriaolpVchref = criteriaolpVchref & " sum(mainqty) as mq,sum(altqty) as aq,sum(subqty) as sq,para1,para2,para3,para4,para5,"
                    criteriaolpVchref = criteriaolpVchref & " (select name from master1 as m where m.code=VchItemRef.mccode) as mcname,  (select top 1 seriescode from tran1 as t where t.vchcode=VchItemRef.vchcode) as seriescode1,"
                    criteriaolpVchref = criteriaolpVchref & " (select top 1 statustype from OpenJobCardRef as op where op.refcode=VchItemRef.refcode) as statustype1 from VchItemRef  "
                    criteriaolpVchref = criteriaolpVchref & " where vchcode in (select vchcode from tran1 where JCrdRequire <> 0 and JCrdVchcode =" & rsolpVchref.Fields("refcode").Value & ")"
                    ' When two groups differ only in the parameters or the machine, they produce
                    ' separate rows that share one vchcode.
                    criteriaolpVchref = criteriaolpVchref & " and Method =1 group by refcode,refno,itemcode,para1,para2,para3,method,para4,para5,mccode,vchcode,vchno,vchtype"
                    rsolpVchref1 = New ADODB.Recordset
                    rsolpVchref1 = QueryExecutor.RunSqlQueryReturn(criteriaolpVchref, 1)
                    ' reccount starts again at 1, so the progress bar restarts for each set of
                    ' Method 1 rows instead of showing progress through the main cards.
                    reccount = 1
                    If rsolpVchref1.RecordCount > 0 Then
                        Do While Not rsolpVchref1.EOF
                            ' This abort check is repeated at each nesting level, so a cancel
                            ' takes effect inside deep loops without waiting for the outer loop.
                            If reportAbort = True Then Exit Sub
                            ' Example: with 2 rows the bar shows 50 and then 100, and the next
                            ' refcode starts again from 50.
                            PrgressBar.Value = CInt((reccount / rsolpVchref1.RecordCount) * 100)
                            reccount = reccount + 1

                            TBal(0) = ""
                            TBal(1) = ""
                            TBal(2) = ""
                            TBal(3) = ""
                            TBal(4) = ""
                            TBal(5) = ""
                            TBal(6) = ""
                            TBal(7) = ""
                            TBal(8) = ""
                            TBal(9) = ""
                            TBal(10) = ""
                            FieldCnt = 0
                            ' Only cells 0 to 10 are cleared for child rows. This is enough for
                            ' the widest layout, whose last column is at index 9.
                            If tmpvchcode <> rsolpVchref1.Fields("vchcode").Value Then
                                If IsDBNull(rsolpVchref1.Fields("refno").Value) = False Then
                                    TBal(FieldCnt) = Trim(rsolpVchref1.Fields("refno").Value)
                                End If
                                FieldCnt = FieldCnt + 1
                                If IsDBNull(rsolpVchref1.Fields("itemname").Value) = False Then
                                    TBal(FieldCnt) = rsolpVchref1.Fields("itemname").Value
                                End If
                                FieldCnt = FieldCnt + 1
                                ' The column positions match the main row, so child quantities go
                                ' into the same footer slot and add to the same total.
                                If ReportFilters(4) = "Y" Then
                                    If IsDBNull(rsolpVchref1.Fields("para1").Value) = False Then
                                        TBal(FieldCnt) = rsolpVchref1.Fields("para1").Value
                                    End If
                                    FieldCnt = FieldCnt + 1
                                    If IsDBNull(rsolpVchref1.Fields("para2").Value) = False Then
                                        TBal(FieldCnt) = rsolpVchref1.Fields("para2").Value
                                    End If
                                    FieldCnt = FieldCnt + 1
                                    If IsDBNull(rsolpVchref1.Fields("para3").Value) = False Then
                                        TBal(FieldCnt) = rsolpVchref1.Fields("para3").Value
                                    End If
                                    FieldCnt = FieldCnt + 1
                                    If IsDBNull(rsolpVchref1.Fields("para4").Value) = False Then
                                        TBal(FieldCnt) = rsolpVchref1.Fields("para4").Value
                                    End If
                                    FieldCnt = FieldCnt + 1
                                    If IsDBNull(rsolpVchref1.Fields("para5").Value) = False Then
                                        TBal(FieldCnt) = rsolpVchref1.Fields("para5").Value
                                    End If
                                    FieldCnt = FieldCnt + 1
                                End If
                                If IsDBNull(rsolpVchref1.Fields("mq").Value) = False Then
                                    TBal(FieldCnt) = CStr(FormatNumber((rsolpVchref1.Fields("mq").Value), 2))
                                End If
                                ' Quantities of child rows add to the same total as the main job
                                ' cards, so the footer shows the sum of every level.
                                If Len(Trim(Throw_Total_Footer(FieldCnt))) = 0 Then Throw_Total_Footer(FieldCnt) = CStr(0)
                                If IsDBNull(rsolpVchref1.Fields("mq").Value) = False Then Throw_Total_Footer(FieldCnt) = FormatNumber(CDbl(Throw_Total_Footer(FieldCnt)) + CDbl(rsolpVchref1.Fields("mq").Value), 2)
                                FieldCnt = FieldCnt + 1
                                If IsDBNull(rsolpVchref1.Fields("mcname").Value) = False Then
                                    TBal(FieldCnt) = rsolpVchref1.Fields("mcname").Value
                                End If
                                FieldCnt = FieldCnt + 1
                                If IsDBNull(rsolpVchref1.Fields("statustype1").Value) = False Then
                                    If rsolpVchref1.Fields("statustype1").Value = 0 Then
                                        TBal(FieldCnt) = "Pending"
                                    Else
                                        TBal(FieldCnt) = "Completed"
                                    End If
                                End If
                                FieldCnt = FieldCnt + 1
                            End If
                            ' This is stored after the row is built. The next Method 1 row from
                            ' the same voucher then compares equal and shows blank cells.
                            tmpvchcode = rsolpVchref1.Fields("vchcode").Value
                            item = New ListViewItem(TBal)
                            ' Child rows take seriescode from the TOP 1 subquery on tran1, because
                            ' VchItemRef rows have no series of their own.
                            item.Tag = rsolpVchref1.Fields("vchcode").Value & ";" & rsolpVchref1.Fields("vchtype").Value & ";" & rsolpVchref1.Fields("seriescode1").Value & ";"
                            MastList.Items.Add(item)
                            ' For the Method 1 row just added, this fetches the Method 2 rows that
                            ' share its refcode. They are grouped the same way as the Method 1
                            ' query.
                            criteriaolpVchref1 = " select refcode,refno,vchcode,vchno,vchtype,method,(select name from master1 as m where m.code=VchItemRef.itemcode) as itemname,"
                            criteriaolpVchref1 = criteriaolpVchref1 & " sum(mainqty) as mq,sum(altqty) as aq,sum(subqty) as sq,para1,para2,para3,para4,para5,"
                            criteriaolpVchref1 = criteriaolpVchref1 & " (select name from master1 as m where m.code=VchItemRef.mccode) as mcname,  (select top 1 seriescode from tran1 as t where t.vchcode=VchItemRef.vchcode) as seriescode1,"
                            criteriaolpVchref1 = criteriaolpVchref1 & " (select top 1 statustype from OpenJobCardRef as op where op.refcode=VchItemRef.refcode) as statustype1 from VchItemRef  "
                            criteriaolpVchref1 = criteriaolpVchref1 & " where  refcode =" & rsolpVchref1.Fields("refcode").Value & " "
                            criteriaolpVchref1 = criteriaolpVchref1 & " and Method =2 group by refcode,refno,itemcode,para1,method,para2,para3,para4,para5,mccode,vchcode,vchno,vchtype"
                            rsolpVchref2 = New ADODB.Recordset
                            rsolpVchref2 = QueryExecutor.RunSqlQueryReturn(criteriaolpVchref1, 1)
                            ' With no Method 2 rows, control moves on to the next Method 1 row.
                            If rsolpVchref2.RecordCount > 0 Then
                                Do While Not rsolpVchref2.EOF
                                    If reportAbort = True Then Exit Sub
                                    TBal(0) = ""
                                    TBal(1) = ""
                                    TBal(2) = ""
                                    TBal(3) = ""
                                    TBal(4) = ""
                                    TBal(5) = ""
                                    TBal(6) = ""
                                    TBal(7) = ""
                                    TBal(8) = ""
                                    TBal(9) = ""
                                    TBal(10) = ""
                                    FieldCnt = 0
                                    ' tmpvchcode1 is reset only for each main card, not for each
                                    ' Method 1 row. Method 2 rows under different Method 1 rows
                                    ' can therefore blank each other when their vchcode matches.
                                    If tmpvchcode1 <> rsolpVchref2.Fields("vchcode").Value Then
                                        If IsDBNull(rsolpVchref2.Fields("refno").Value) = False Then
                                            TBal(FieldCnt) = Trim(rsolpVchref2.Fields("refno").Value)
                                        End If
                                        FieldCnt = FieldCnt + 1
                                        If IsDBNull(rsolpVchref2.Fields("itemname").Value) = False Then
                                            TBal(FieldCnt) = rsolpVchref2.Fields("itemname").Value
                                        End If
                                        FieldCnt = FieldCnt + 1
                                        If ReportFilters(4) = "Y" Then
                                            If IsDBNull(rsolpVchref2.Fields("para1").Value) = False Then
                                                TBal(FieldCnt) = rsolpVchref2.Fields("para1").Value
                                            End If
                                            FieldCnt = FieldCnt + 1
                                            If IsDBNull(rsolpVchref2.Fields("para2").Value) = False Then
                                                TBal(FieldCnt) = rsolpVchref2.Fields("para2").Value
                                            End If
                                            FieldCnt = FieldCnt + 1
                                            If IsDBNull(rsolpVchref2.Fields("para3").Value) = False Then
                                                TBal(FieldCnt) = rsolpVchref2.Fields("para3").Value
                                            End If
                                            FieldCnt = FieldCnt + 1
                                            If IsDBNull(rsolpVchref2.Fields("para4").Value) = False Then
                                                TBal(FieldCnt) = rsolpVchref2.Fields("para4").Value
                                            End If
                                            FieldCnt = FieldCnt + 1
                                            If IsDBNull(rsolpVchref2.Fields("para5").Value) = False Then
                                                TBal(FieldCnt) = rsolpVchref2.Fields("para5").Value
                                            End If
                                            FieldCnt = FieldCnt + 1
                                        End If
                                        If IsDBNull(rsolpVchref2.Fields("mq").Value) = False Then
                                            TBal(FieldCnt) = CStr(FormatNumber((rsolpVchref2.Fields("mq").Value), 2))
                                        End If
                                        ' Method 2 quantities add into the same footer slot as the
                                        ' rows above them.
                                        If Len(Trim(Throw_Total_Footer(FieldCnt))) = 0 Then Throw_Total_Footer(FieldCnt) = CStr(0)
                                        If IsDBNull(rsolpVchref2.Fields("mq").Value) = False Then Throw_Total_Footer(FieldCnt) = FormatNumber(CDbl(Throw_Total_Footer(FieldCnt)) + CDbl(rsolpVchref2.Fields("mq").Value), 2)
                                        FieldCnt = FieldCnt + 1
                                        If IsDBNull(rsolpVchref2.Fields("mcname").Value) = False Then
                                            TBal(FieldCnt) = rsolpVchref2.Fields("mcname").Value
                                        End If
                                        FieldCnt = FieldCnt + 1
                                        If IsDBNull(rsolpVchref2.Fields("statustype1").Value) = False Then
                                            If rsolpVchref2.Fields("statustype1").Value = 0 Then
                                                TBal(FieldCnt) = "Pending"
                                            Else
                                                TBal(FieldCnt) = "Completed"
                                            End If
                                        End If
                                        FieldCnt = FieldCnt + 1
                                    End If
                                    ' This marks the voucher whose details have now been shown at
                                    ' this level.
                                    tmpvchcode1 = rsolpVchref2.Fields("vchcode").Value
                                    item = New ListViewItem(TBal)
                                    item.Tag = rsolpVchref2.Fields("vchcode").Value & ";" & rsolpVchref2.Fields("vchtype").Value & ";" & rsolpVchref2.Fields("seriescode1").Value & ";"
                                    ' Red text separates Method 2 rows from the Method 1 and main
                                    ' rows around them.
                                    item.ForeColor = Color.Red
                                    MastList.Items.Add(item)
                                    ' Each recordset moves forward only after its own inner
                                    ' queries are done, which keeps the rows in parent-then-child
                                    ' order.
                                    rsolpVchref2.MoveNext()
                                Loop
                            End If
                            rsolpVchref1.MoveNext()
                        Loop
                    End If
                    rsolpVchref.MoveNext()
                Loop
            End If

            ' The next main job card starts only after all of its referenced rows have been listed
            ' below it.
            rsPlan.MoveNext()
        Loop
        ' A finished load sets the same flags as the early exit at the top. It then hides the
        ' progress bar and lets the window redraw with DoEvents.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub


End Class
