' Builds a two-level statement of internal challan issues for one item from trackfinishgoods rows
' with rectype 44. Each issue (Method 1) becomes a parent row showing its referenced quantity.
' Under it come the adjustment rows (Method 2) that share its refcode, each showing the adjusted
' quantity and the pending balance left after it. ReportFilters(5) chooses which unit quantities
' appear, and ReportFilters(8) "Y" adds item-parameter columns taken from parameterconfig for the
' item's parent group. Headings, the slot index k used to fill each row, and the
' Throw_Total_Footer slot totals must stay aligned column by column. Every path, including the
' stop path taken on a second call with Refresh checked, ends at ReportDone, which sets the list
' view style and hides the progress bar.
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters slots read here: 0 item name, 1 process code, 2 and 3 the date range, 4 a
    ''' column expression selected from master1 as iname, 5 the unit mode (All, Both, Main,
    ''' Alternate or Sub), 6 "Due" to compare due dates instead of voucher dates, 7 a voucher
    ''' number, and 8 "Y" for parameter columns. In the parameter path, a filter 7 of "0" means no
    ''' voucher number. ReportReload is ByRef, so the caller sees it become True once a load starts.
    ''' </summary>
    Public Sub loadInternalChallanStatementProcessdet(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Counts parent rows only, starting at 1, to drive the progress bar. Adjustment rows
        ' listed under a parent never advance it.
        Dim ReportCounter As Integer

        ' With Refresh checked and a load already done, this call only raises reportAbort, hides
        ' the bar and returns through ReportDone. The row loops read that flag once per parent
        ' row, so a running load stops at its next parent. Nothing is rebuilt on this path.
        If (RefreshReport.Checked = True And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents handles pending window messages right away, so the hidden bar and any
            ' earlier UI changes are painted before control returns.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' This is set before anything loads, so the next call with Refresh checked takes the
            ' stop path above instead of starting a second load.
            ReportReload = True
            LableHading.Text = "Internal Challan Issue Statement Details"
            MastList.Items.Clear()
            ' Columns are rebuilt from the filters on every load. Clearing them keeps old headings
            ' from staying in front of the new ones and shifting every slot.
            MastList.Columns.Clear()
            MastList.Refresh()


            ' Footer labels and Throw_Total_Footer go to setReportFooter before any row is summed.
            ' The loops below treat a blank footer slot as 0 and add into it, so each slot must
            ' start blank or numeric.
            setReportFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            setReportFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim sql As String, sql2 As String, sql3 As String
            Dim pcode As String, dcode As String, vsr As String
            Dim seriescode As String, vchcode As String
            Dim rs As ADODB.Recordset, k As Integer, n As Integer
            Dim para5 As String, para2 As String, para3 As String, para1 As String, para4 As String, qty1 As String, qty2 As String
            Dim lvititem As ListViewItem
            Dim fcnt As Integer, fld As Long, dum As String
            Dim sql_OM As String, f1 As String, f2 As String, f3 As String, f4 As String
            Dim qty11 As Double, qty22 As Double, qty44 As Double, qty33 As Double, qty55 As Double
            Dim aqty1 As Double, sqty1 As Double, mqty1 As Double, mqty2 As Double, aqty2 As Double, sqty2 As Double
            ' maqty1, masqty1 and mssqty1 carry the pending balance for the main, alternate and
            ' sub unit from a parent row into the adjustment rows listed under it. Each is reset
            ' by the next parent row whose quantity in that unit is not null.
            Dim maqty1 As Double, masqty1 As Double, msqty1 As Double, mmqty1 As Double, maaqty1 As Double, mssqty1 As Double
            Dim r1 As Double, r2 As Double, r3 As Double, a1 As Double, a2 As Double, a3 As Double
            Dim a4 As Double, a5 As Double, a6 As Double, a7 As Double, a8 As Double, a9 As Double
            Dim m_r1 As Double, m_r2 As Double, m_r3 As Double, m_a1 As Double, m_a2 As Double, m_a3 As Double
            Dim m_a4 As Double, m_a5 As Double, m_a6 As Double, m_a7 As Double, m_a8 As Double, m_a9 As Double
            Dim mm As Double, mitem As String
            Dim rs1 As ADODB.Recordset, sql4 As String
            ' Row buffer, resized below to 41 strings. k is its write position, and the same k
            ' indexes Throw_Total_Footer, so a value and its total always share a column.
            Dim array1() As String
            Dim SELECT_Sql_des As String, SELECT_Sql_qry As String, SELECT_Sql_Select As String
            Dim SELECT_Sql_des1 As String, SELECT_Sql_qry1 As String, SELECT_Sql_Select1 As String
            Dim SELECT_Sql_des2 As String, SELECT_Sql_qry2 As String, SELECT_Sql_Select2 As String
            If ReportFilters(8) = "Y" Then                                 '******* Apply Parameterisation (Y/N)
                Dim objIGrpMast As MasterConfig.udtMasterItemGrp
                ' Turns the item name in filter 0 into a code, then into its parent group code,
                ' and loads that group's settings. Only ParameterConfigType is read from the
                ' result. The same name lookup is repeated inside each SQL fragment below.
                objIGrpMast = Company.MasterConfig.LoadItemGrpMaster(Company.MasterService.MasterCode2ParGrpCode(Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0)))
                '-------------------------------------ITEM PARAMETER------------------
                Dim Parameter_Num As Integer, f1_name As String, f2_name As String, f3_name As String, f4_name As String, f5_name As String
                ' A group set to None queries parameterconfig for itemgrpcode -1 instead of its
                ' own group. Any other setting finds the group through the item's parentgrp in
                ' master1.
                If objIGrpMast.ParameterConfigType = MasterConfig.enumItemGrpParameterTypes.None Then
                    sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    sql = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & ")"
                End If
                ' The new Recordset is replaced at once by the one RunSqlQueryReturn gives back.
                rs = New ADODB.Recordset
                rs = Company.ExecuteQuery.RunSqlQueryReturn(sql, 1)
                ' The whole column setup and both row loops sit inside this loop. Each
                ' parameterconfig row returned therefore adds its own headings and loads the data
                ' again into the same list. When no row comes back, the list gets no columns and
                ' no rows.
                While Not rs.EOF
                    ' The four fixed columns take slots 0 to 3: date, Ref. No. (filled from
                    ' jobid), Vch. No. and voucher type.
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
                    ' One to five parameter columns follow, titled with the names stored in p1 to
                    ' p5. A numberofparameter outside 1 to 5 adds none, and the row code makes the
                    ' same test on the same field, so it then writes no parameter slots either.
                    If rs.Fields("numberofparameter").Value = 1 Then
                        MastList.Columns.Add("P1(" & rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf rs.Fields("numberofparameter").Value = 2 Then
                        MastList.Columns.Add("P1(" & rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf rs.Fields("numberofparameter").Value = 3 Then
                        MastList.Columns.Add("P1(" & rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf rs.Fields("numberofparameter").Value = 4 Then
                        MastList.Columns.Add("P1(" & rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & rs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                    ElseIf rs.Fields("numberofparameter").Value = 5 Then
                        MastList.Columns.Add("P1(" & rs.Fields("p1").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & rs.Fields("p2").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & rs.Fields("p3").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & rs.Fields("p4").Value & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & rs.Fields("p5").Value & ")", 100, HorizontalAlignment.Left)
                    End If
                    ' "All" lays out three blocks of four columns (unit, Ref. Qty, Adj. Qty,
                    ' Pending Qty) for the main, alternate and sub units. With two parameters, for
                    ' example, the main block takes slots 6 to 9, the alternate block 10 to 13 and
                    ' the sub block 14 to 17.
                    If ReportFilters(5) = "All" Then
                        MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(5) = "Both" Then
                        If Company.ConfigSettings.AltUnit = True Then
                            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        End If
                        If Company.ConfigSettings.SubUnit = True Then
                            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                            MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        End If
                    Else
                        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    End If
                    setListViewColumns("InternalChallanStatementProcessdet", MastList)
                    ' The header date format follows the company date type, the same test each row
                    ' uses for its date slot.
                    If AppGlobals.Comp_CompanyDateType = DisplayDateFormat Then
                        Lbl_Header2.Text = "Date From : " & DisplayDate(ReportFilters(2)) & " To : " & DisplayDate(ReportFilters(3))
                    Else
                        Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
                    End If
                    ' Shows the item name exactly as entered in filter 0. The queries below use
                    ' the code looked up from that name.
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(0)
                    ' "Due" compares duedate and any other value compares dated. sql holds the
                    ' parent (Method=1) filter and sql2 the adjustment (Method=2) filter. Both
                    ' require rectype 44, the chosen item and the same date range, but only sql
                    ' tests the process code and the voucher number.
                    If ReportFilters(6) = "Due" Then
                        ' A filter 7 of "0" drops the voucher-number test. Otherwise the number is
                        ' quoted with its single quotes doubled, so A'7 becomes 'A''7'. Appending
                        ' "" first turns a Nothing element into an empty string before Replace
                        ' runs. The process code in filter 1 goes in unquoted, just as it is.
                        If ReportFilters(7) <> "0" Then
                            sql = " V1.Method=1" & " and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & " and V1.processcode=" & ReportFilters(1) & " and V1.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 44 & ") and V1.duedate>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V1.duedate<= " & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                        Else
                            sql = " V1.Method=1 " & " and V1.processcode=" & ReportFilters(1) & " and V1.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 44 & ") and V1.duedate>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V1.duedate<= " & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                        End If
                        ' sql2 has no refcode test of its own. The per-parent adjustment query
                        ' adds V2.refcode for the current parent, and that test is what ties
                        ' adjustments to their issue.
                        sql2 = " V2.Method=2 and V2.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 44 & ")  and V2.duedate>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V2.duedate<=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                        sql3 = "  and t.refcode=V1.refcode and t.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 44 & ")  and t.duedate>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and t.duedate<=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                    Else
                        If (ReportFilters(7) <> "0") Then
                            sql = " V1.Method=1" & " and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & " and V1.processcode=" & ReportFilters(1) & "  and V1.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 44 & ") and V1.dated>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V1.dated<= " & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                        Else
                            sql = " V1.Method=1 " & " and V1.processcode=" & ReportFilters(1) & "  and V1.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 44 & ") and V1.dated>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V1.dated<= " & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                        End If
                        sql2 = " V2.Method=2 and V2.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 44 & ")  and V2.dated>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V2.dated<=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                        sql3 = "  and t.refcode=V1.refcode and t.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 44 & ")  and t.dated>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and t.dated<=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                    End If
                    ' f1 picks the per-row quantity columns from V1 (v1 main, v2 alternate, v3
                    ' sub) under aliases. f2 sums those aliases in the outer query and looks up
                    ' unit names from the unit codes v4, v5 and v6. The aliases in f2 must match
                    ' those in f1. The names the row code reads (mqty, aqty, sqty, munit, aunit,
                    ' sunit, or qty and unit) must match f2.
                    If ReportFilters(5) = "All" Then
                        f1 = " ,V1.processcode,V1.v1 as mqty1,V1.v2 as aqty1,V1.v3 as sqty1"
                        f2 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v5))as aunit,(select name from master1 as m where m.code in(v.v6))as sunit"
                    ElseIf ReportFilters(5) = "Both" Then
                        ' The SubUnit test runs second. When both settings are on, it replaces f1
                        ' and f2, so the query then returns mqty and sqty but no aqty.
                        If Company.ConfigSettings.AltUnit = True Then
                            f1 = ",V1.processcode,V1.v1 as mqty1,V1.v2 as aqty1"
                            f2 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v5))as aunit"
                        End If
                        If Company.ConfigSettings.SubUnit = True Then
                            f1 = ",V1.processcode,V1.v1 as mqty1,V1.v3 as sqty1"
                            f2 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v6))as sunit"
                        End If
                    ElseIf ReportFilters(5) = "Main" Then
                        ' Single-unit modes alias the chosen column as qty1, so the row code reads
                        ' qty and unit whichever unit was picked.
                        f1 = ",V1.processcode,V1.v1 as qty1"
                        f2 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(v.v4))as unit"
                    ElseIf ReportFilters(5) = "Alternate" Then
                        f1 = ",V1.processcode,V1.v2 as qty1"
                        f2 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(v.v5))as unit"
                    ElseIf ReportFilters(5) = "Sub" Then
                        f1 = ",V1.processcode,V1.v3 as qty1"
                        f2 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(v.v6))as unit"
                    End If
                    ' f3 and f4 mirror f1 and f2 for the V2 alias used by the adjustment query.
                    ' They leave out processcode.
                    If ReportFilters(5) = "All" Then
                        f3 = ",V2.v1 as mqty1,V2.v2 as aqty1,V2.v3 as sqty1"
                        f4 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v5))as aunit,(select name from master1 as m where m.code in(v.v6))as sunit"
                    ElseIf ReportFilters(5) = "Both" Then
                        If Company.ConfigSettings.AltUnit = True Then
                            f3 = ",V2.v1 as mqty1,V2.v2 as aqty1"
                            f4 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v5))as aunit"
                        End If
                        If Company.ConfigSettings.SubUnit = True Then
                            f3 = ",V2.v1 as mqty1,V2.v3 as sqty1"
                            f4 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v6))as sunit"
                        End If
                    ElseIf ReportFilters(5) = "Main" Then
                        f3 = ",V2.v1 as qty1"
                        f4 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(v.v4))as unit"
                    ElseIf ReportFilters(5) = "Alternate" Then
                        f3 = ",V2.v2 as qty1"
                        f4 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(v.v5))as unit"
                    ElseIf ReportFilters(5) = "Sub" Then
                        f3 = ",V2.v3 as qty1"
                        f4 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(v.v6))as unit"
                    End If
                    ' 41 slots. Each row clears 0 to 37, which covers the widest layout: 4 fixed
                    ' slots, 5 parameter slots and 12 unit slots, plus the extra blank that an
                    ' adjustment row writes for a missing quantity.
                    ReDim array1(40)
                    fld = -1
                    ' The select from trackfinishgoods as V1 is wrapped in a derived table v and
                    ' grouped. V1 rows that share date, parameters, unit codes, item, voucher,
                    ' refcode, jobid, voucher type and party are summed into one parent row. vchno
                    ' comes out as the constant 0, and the series code is fetched from tran1 by
                    ' vchcode.
                    sql_OM = "select dated,0 as vchno,v4,v5,v6,refcode,jobid,Par1,Par2,Par3,Par4,Par5,itemcode ,(select " & ReportFilters(4) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & f2 & ","
                    sql_OM = sql_OM & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                    sql_OM = sql_OM & " select   V1.dated,V1.Par1,V1.Par2,V1.Par3,V1.Par4,V1.Par5, V1.v4, V1.v5,V1.v6,V1.jobid,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & f1 & " from trackfinishgoods as V1 "
                    sql_OM = sql_OM & " where "
                    ' sql is wrapped in parentheses so its chain of "and" tests stays one
                    ' condition after where.
                    sql_OM = sql_OM & " ( " & sql & ")"
                    sql_OM = sql_OM & " ) as v  Group BY dated,Par1,Par2,Par3,Par4,Par5,v4,v5,v6,itemcode,vchcode,refcode,jobid,vchtype,partycode "
                    ' The balances start at 0 for the first parent. After that, each parent row
                    ' with a non-null quantity overwrites its unit's balance before its
                    ' adjustments are read.
                    qty22 = 0 : qty11 = 0
                    m_a1 = 0 : m_a2 = 0 : m_a3 = 0
                    m_r1 = 1 : m_r2 = 1 : m_r3 = 1
                    maqty1 = 0 : masqty1 = 0 : mssqty1 = 0
                    Dim rs111 As ADODB.Recordset
                    rs111 = New ADODB.Recordset
                    rs111 = Company.ExecuteQuery.RunSqlQueryReturn(sql_OM, 1)
                    ' Because the counter starts at 1, the first parent shows 1/N and the last
                    ' shows 100. For example, parent 3 of 8 gives 37.5, which the Integer Value
                    ' rounds to 38.
                    ReportCounter = 1
                    While Not rs111.EOF
                        ' On abort this jumps straight to ReportDone. It skips the remaining
                        ' parents and any further parameterconfig rows, and the rows already added
                        ' stay listed.
                        If AppGlobals.reportAbort = True Then GoTo ReportDone
                        PrgressBar.Value = (ReportCounter / rs111.RecordCount) * 100

                        ReportCounter = ReportCounter + 1
                        ' array1 is reused for every row. Clearing it stops values from a wider
                        ' earlier row from showing under columns this row leaves unset.
                        array1(0) = "" : array1(1) = "" : array1(2) = "" : array1(3) = "" : array1(4) = "" : array1(5) = "" : array1(6) = ""
                        array1(7) = "" : array1(8) = "" : array1(9) = "" : array1(10) = "" : array1(11) = "" : array1(12) = "" : array1(13) = ""
                        array1(14) = "" : array1(15) = "" : array1(16) = "" : array1(17) = "" : array1(18) = "" : array1(19) = "" : array1(20) = ""
                        array1(21) = "" : array1(22) = "" : array1(23) = "" : array1(24) = "" : array1(25) = "" : array1(26) = "" : array1(27) = ""
                        array1(28) = "" : array1(29) = "" : array1(30) = "" : array1(31) = "" : array1(32) = "" : array1(33) = "" : array1(34) = ""
                        array1(35) = "" : array1(36) = "" : array1(37) = ""

                        ' k restarts at 0 and moves on by one for each slot written, so slot k
                        ' lines up with column k and footer slot k.
                        k = 0
                        If AppGlobals.Comp_CompanyDateType = DisplayDateFormat Then
                            array1(k) = DisplayDate(rs111.Fields("dated").Value)
                        Else
                            array1(k) = Format(rs111.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        k = k + 1
                        ' The Ref. No. column shows jobid. The Vch. No. slot gets the constant 0
                        ' the query selected.
                        array1(k) = rs111.Fields("jobid").Value
                        k = k + 1
                        array1(k) = Trim(rs111.Fields("vchno").Value)
                        k = k + 1
                        ' Vchtype2ShortName turns the numeric voucher type into the text shown in
                        ' the Vch. Type column.
                        array1(k) = Company.MasterService.Vchtype2ShortName(rs111.Fields("vchtype").Value)
                        k = k + 1

                        ' The parameter count comes from the current parameterconfig row, the same
                        ' value that added the headings, so the number of slots matches the
                        ' columns. Each stored code is turned into its name before display.
                        If rs.Fields("numberofparameter").Value = 1 Then
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para1").Value)
                            k = k + 1
                        ElseIf rs.Fields("numberofparameter").Value = 2 Then
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para1").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para2").Value)
                            k = k + 1
                        ElseIf rs.Fields("numberofparameter").Value = 3 Then
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para1").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para2").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para3").Value)
                            k = k + 1
                        ElseIf rs.Fields("numberofparameter").Value = 4 Then
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para1").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para2").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para3").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para4").Value)
                            k = k + 1
                        ElseIf rs.Fields("numberofparameter").Value = 5 Then
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para1").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para2").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para3").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para4").Value)
                            k = k + 1
                            array1(k) = Company.MasterService.MasterParameterCode2Name(rs111.Fields("para5").Value)
                            k = k + 1
                        End If


                        ' A parent row fills the unit name and Ref. Qty, then blanks for Adj. Qty
                        ' and Pending Qty. When a unit's sum is null, all four slots stay blank
                        ' and the previous balance for that unit is left unchanged.
                        If ReportFilters(5) = "All" Then
                            If Not IsDBNull(rs111.Fields("mqty").Value) Then
                                array1(k) = rs111.Fields("munit").Value
                                k = k + 1
                                ' The referenced quantity becomes the starting balance that this
                                ' parent's adjustment rows draw down.
                                maqty1 = rs111.Fields("mqty").Value
                                array1(k) = FormatDecimal(rs111.Fields("mqty").Value, 2)
                                ' A blank footer slot is set to 0 first because CDbl of an empty
                                ' string throws. The running total is kept as formatted text and
                                ' parsed back on every row.
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("mqty").Value), 2)

                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = "" : k = k + 1
                            Else
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                            End If
                            ' Same four-slot pattern for the alternate unit. masqty1 takes the
                            ' starting balance the adjustment rows use for that unit.
                            If Not IsDBNull(rs111.Fields("aqty").Value) Then
                                array1(k) = rs111.Fields("aunit").Value
                                k = k + 1
                                masqty1 = rs111.Fields("aqty").Value
                                array1(k) = FormatDecimal(rs111.Fields("aqty").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("aqty").Value), 2)

                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            Else
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                            End If
                            ' Same pattern for the sub unit, seeding mssqty1.
                            If Not IsDBNull(rs111.Fields("sqty").Value) Then
                                array1(k) = rs111.Fields("sunit").Value
                                k = k + 1
                                mssqty1 = rs111.Fields("sqty").Value
                                array1(k) = FormatDecimal(rs111.Fields("sqty").Value, 2)

                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("sqty").Value), 2)


                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            Else
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                            End If
                        ElseIf ReportFilters(5) = "Both" Then
                            ' Blocks are written in the order the columns were added: main then
                            ' alternate when AltUnit is on, and main then sub when SubUnit is on.
                            ' When both blocks run, maqty1 keeps the value from the second one.
                            If Company.ConfigSettings.AltUnit = True Then
                                If Not IsDBNull(rs111.Fields("mqty").Value) Then
                                    array1(k) = rs111.Fields("munit").Value
                                    k = k + 1
                                    maqty1 = rs111.Fields("mqty").Value
                                    array1(k) = FormatDecimal(rs111.Fields("mqty").Value, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("mqty").Value), 2)

                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                Else
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                End If
                                If Not IsDBNull(rs111.Fields("aqty").Value) Then
                                    array1(k) = rs111.Fields("aunit").Value
                                    k = k + 1
                                    masqty1 = rs111.Fields("aqty").Value
                                    array1(k) = FormatDecimal(rs111.Fields("aqty").Value, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("aqty").Value), 2)


                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                Else
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                End If
                            End If
                            If Company.ConfigSettings.SubUnit = True Then
                                If Not IsDBNull(rs111.Fields("mqty").Value) Then
                                    array1(k) = rs111.Fields("munit").Value
                                    k = k + 1
                                    maqty1 = rs111.Fields("mqty").Value
                                    array1(k) = FormatDecimal(rs111.Fields("mqty").Value, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("mqty").Value), 2)

                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                Else
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                End If
                                If Not IsDBNull(rs111.Fields("sqty").Value) Then
                                    array1(k) = rs111.Fields("sunit").Value
                                    k = k + 1
                                    mssqty1 = rs111.Fields("sqty").Value
                                    array1(k) = FormatDecimal(rs111.Fields("sqty").Value, 2)

                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("sqty").Value), 2)

                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                Else
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                    array1(k) = "" : k = k + 1
                                End If
                            End If
                        Else
                            If Not IsDBNull(qty11) Then
                                ' Single-unit modes read qty and unit, the aliases made by the
                                ' Main, Alternate and Sub branches of f2.
                                array1(k) = rs111.Fields("unit").Value
                                k = k + 1
                                maqty1 = rs111.Fields("qty").Value
                                array1(k) = FormatDecimal(rs111.Fields("qty").Value, 2)

                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("qty").Value), 2)

                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            Else
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            End If
                        End If
                        ' The item is built from the whole array, so it carries all 41 strings as
                        ' subitems. In Details view only as many show as there are columns.
                        lvititem = New ListViewItem(array1)
                        ' The tag packs voucher code, series code and voucher type, each followed
                        ' by ";", for example "1045;7;2;". The IGST summary instead puts the type
                        ' before the series.
                        lvititem.Tag = rs111.Fields("vchcode").Value & ";" & rs111.Fields("series").Value & ";" & rs111.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvititem)
                        ' These are reset for each parent. The balances themselves are carried in
                        ' maqty1, masqty1 and mssqty1.
                        m_a1 = 0 : m_a2 = 0 : m_a3 = 0
                        m_r1 = 1 : m_r2 = 1 : m_r3 = 1
                        ' sql4 fetches this parent's adjustments. It uses the Method=2 filter from
                        ' sql2 plus V2.refcode equal to the parent's refcode, and is grouped so
                        ' each voucher gives one summed row.
                        sql4 = "select dated,0 as vchno,v4,v5,v6,refcode,jobid,itemcode,para1,para2,para3,para4,para5 ,(select " & ReportFilters(4) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & f4 & ","
                        sql4 = sql4 & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                        sql4 = sql4 & " select   V2.dated, V2.v4,V2.para1,V2.para2,V2.para3,V2.para4,V2.para5, V2.v5,V2.v6,V2.jobid,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & f3 & " from trackfinishgoods as V2 "
                        sql4 = sql4 & " where "
                        ' The parent's refcode is inserted unquoted into the query.
                        sql4 = sql4 & " ( " & sql2 & " and V2.refcode=" & rs111.Fields("refcode").Value & ")"
                        sql4 = sql4 & " ) as v  Group BY dated,vchno,v4,v5,v6,para1,para2,para3,para4,para5,itemcode,vchcode,refcode,jobid,vchtype,partycode "
                        rs1 = New ADODB.Recordset
                        rs1 = Company.ExecuteQuery.RunSqlQueryReturn(sql4, 1)
                        ' Adjustment rows are listed straight under their parent in the order the
                        ' query returns them. They neither check reportAbort nor move the progress
                        ' bar.
                        Do While rs1.EOF = False
                            array1(0) = "" : array1(1) = "" : array1(2) = "" : array1(3) = "" : array1(4) = "" : array1(5) = "" : array1(6) = ""
                            array1(7) = "" : array1(8) = "" : array1(9) = "" : array1(10) = "" : array1(11) = "" : array1(12) = "" : array1(13) = ""
                            array1(14) = "" : array1(15) = "" : array1(16) = "" : array1(17) = "" : array1(18) = "" : array1(19) = "" : array1(20) = ""
                            array1(21) = "" : array1(22) = "" : array1(23) = "" : array1(24) = "" : array1(25) = "" : array1(26) = "" : array1(27) = ""
                            array1(28) = "" : array1(29) = "" : array1(30) = "" : array1(31) = "" : array1(32) = "" : array1(33) = "" : array1(34) = ""
                            array1(35) = "" : array1(36) = "" : array1(37) = ""
                            k = 0
                            If AppGlobals.Comp_CompanyDateType = DisplayDateFormat Then
                                array1(k) = DisplayDate(rs1.Fields("dated").Value)
                            Else
                                array1(k) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            k = k + 1
                            ' Adjustment rows repeat the date, jobid and voucher type but leave
                            ' Vch. No. blank.
                            array1(k) = rs1.Fields("jobid").Value
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                            array1(k) = Company.MasterService.Vchtype2ShortName(rs1.Fields("vchtype").Value)
                            k = k + 1

                            ' Parameter names come from the adjustment row's own para fields, laid
                            ' out by the same count as the parent row.
                            If rs.Fields("numberofparameter").Value = 1 Then
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para1").Value)
                                k = k + 1
                            ElseIf rs.Fields("numberofparameter").Value = 2 Then
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para1").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para2").Value)
                                k = k + 1
                            ElseIf rs.Fields("numberofparameter").Value = 3 Then
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para1").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para2").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para3").Value)
                                k = k + 1
                            ElseIf rs.Fields("numberofparameter").Value = 4 Then
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para1").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para2").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para3").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para4").Value)
                                k = k + 1
                            ElseIf rs.Fields("numberofparameter").Value = 5 Then
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para1").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para2").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para3").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para4").Value)
                                k = k + 1
                                array1(k) = Company.MasterService.MasterParameterCode2Name(rs1.Fields("para5").Value)
                                k = k + 1
                            End If
                            ' An adjustment row fills the unit name, a blank Ref. Qty, the
                            ' adjusted quantity with its sign flipped, and the pending balance.
                            ' For example, with a parent Ref. Qty of 100, a first adjustment
                            ' stored as -30 shows Adj. 30 and Pending 70. A second one stored as
                            ' -50 shows Adj. 50 and Pending 20.
                            If ReportFilters(5) = "All" Then
                                If Not IsDBNull(rs1.Fields("mqty").Value) Then
                                    array1(k) = rs1.Fields("munit").Value
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    ' The Adj. Qty footer adds the flipped value, so the total
                                    ' matches what is shown.
                                    array1(k) = FormatDecimal(rs1.Fields("mqty").Value * -1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs1.Fields("mqty").Value * -1), 2)
                                    k = k + 1
                                    ' The stored value is added to the carried balance, and the
                                    ' result is carried to the next adjustment of the same parent.
                                    ' When the sum falls below zero, its absolute value is both
                                    ' shown and carried: a balance of 20 with a stored -30 gives
                                    ' 10.
                                    m_a1 = maqty1 + rs1.Fields("mqty").Value
                                    maqty1 = m_a1
                                    If (maqty1 < 0) Then maqty1 = maqty1 * -1
                                    array1(k) = FormatDecimal(maqty1, 2)
                                    ' The Pending footer adds every row's balance, not only the
                                    ' last one per parent. Pending values of 70 and 20 add 90.
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + maqty1, 2)
                                    k = k + 1
                                Else
                                    ' When this unit's sum is null, five blank slots are written
                                    ' here.
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                End If
                                ' Alternate unit: same layout, with the balance carried in
                                ' masqty1.
                                If Not IsDBNull(rs1.Fields("aqty").Value) Then
                                    array1(k) = rs1.Fields("aunit").Value
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = FormatDecimal(rs1.Fields("aqty").Value * -1, 2)

                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs1.Fields("aqty").Value * -1), 2)

                                    k = k + 1
                                    m_a2 = masqty1 + rs1.Fields("aqty").Value
                                    masqty1 = m_a2
                                    If (masqty1 < 0) Then masqty1 = masqty1 * -1
                                    array1(k) = FormatDecimal(masqty1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + masqty1, 2)
                                    k = k + 1
                                Else
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                End If
                                ' Sub unit: same layout, with the balance carried in mssqty1.
                                If Not IsDBNull(rs1.Fields("sqty").Value) Then
                                    array1(k) = rs1.Fields("sunit").Value
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = FormatDecimal(rs1.Fields("sqty").Value * -1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs1.Fields("sqty").Value * -1), 2)
                                    k = k + 1
                                    m_a3 = mssqty1 + rs1.Fields("sqty").Value
                                    mssqty1 = m_a3
                                    If (mssqty1 < 0) Then mssqty1 = mssqty1 * -1
                                    array1(k) = FormatDecimal(mssqty1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + mssqty1, 2)
                                    k = k + 1
                                Else
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                End If
                            ElseIf ReportFilters(5) = "Both" Then
                                ' In "Both", adjustment rows follow the same two blocks as their
                                ' parent row and the headings.
                                If Company.ConfigSettings.AltUnit = True Then
                                    If Not IsDBNull(rs1.Fields("mqty").Value) Then
                                        array1(k) = rs1.Fields("munit").Value
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = FormatDecimal(rs1.Fields("mqty").Value * -1, 2)
                                        If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs1.Fields("mqty").Value * -1), 2)
                                        k = k + 1
                                        m_a1 = maqty1 + rs1.Fields("mqty").Value
                                        maqty1 = m_a1
                                        If (maqty1 < 0) Then maqty1 = maqty1 * -1
                                        array1(k) = FormatDecimal(maqty1, 2)
                                        If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + maqty1, 2)
                                        k = k + 1
                                    Else
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                    End If
                                    If Not IsDBNull(rs1.Fields("aqty").Value) Then
                                        array1(k) = rs1.Fields("aunit").Value
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = FormatDecimal(rs1.Fields("aqty").Value * -1, 2)
                                        If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs1.Fields("aqty").Value * -1), 2)
                                        k = k + 1
                                        m_a2 = masqty1 + rs1.Fields("aqty").Value
                                        masqty1 = m_a2
                                        If (masqty1 < 0) Then masqty1 = masqty1 * -1
                                        array1(k) = FormatDecimal(masqty1, 2)
                                        If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + masqty1, 2)
                                        k = k + 1
                                    Else
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                    End If
                                End If
                                ' With both settings on, this main block starts again from
                                ' whatever maqty1 the block above left.
                                If Company.ConfigSettings.SubUnit = True Then
                                    If Not IsDBNull(rs1.Fields("mqty").Value) Then
                                        array1(k) = rs1.Fields("munit").Value
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = FormatDecimal(rs1.Fields("mqty").Value * -1, 2)
                                        If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs1.Fields("mqty").Value * -1), 2)
                                        k = k + 1
                                        m_a1 = maqty1 + rs1.Fields("mqty").Value
                                        maqty1 = m_a1
                                        If (maqty1 < 0) Then maqty1 = maqty1 * -1
                                        array1(k) = FormatDecimal(maqty1, 2)
                                        If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + maqty1, 2)
                                        k = k + 1
                                    Else
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                    End If
                                    If Not IsDBNull(rs1.Fields("sqty").Value) Then
                                        array1(k) = rs1.Fields("sunit").Value
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = FormatDecimal(rs1.Fields("sqty").Value * -1, 2)
                                        If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs1.Fields("sqty").Value * -1), 2)
                                        k = k + 1
                                        m_a3 = mssqty1 + rs1.Fields("sqty").Value
                                        mssqty1 = m_a3
                                        If (mssqty1 < 0) Then mssqty1 = mssqty1 * -1
                                        array1(k) = FormatDecimal(mssqty1, 2)
                                        If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                        Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + mssqty1, 2)
                                        k = k + 1
                                    Else
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                        array1(k) = ""
                                        k = k + 1
                                    End If
                                End If
                            Else
                                If Not IsDBNull(qty11) Then
                                    ' In single-unit modes the one balance lives in maqty1,
                                    ' whichever unit was chosen.
                                    array1(k) = rs1.Fields("unit").Value
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = FormatDecimal(rs1.Fields("qty").Value * -1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs1.Fields("qty").Value * -1), 2)
                                    k = k + 1
                                    m_a1 = maqty1 + rs1.Fields("qty").Value
                                    maqty1 = m_a1
                                    If (maqty1 < 0) Then maqty1 = maqty1 * -1
                                    array1(k) = FormatDecimal(maqty1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + maqty1, 2)
                                    k = k + 1
                                Else
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                End If
                            End If
                            lvititem = New ListViewItem(array1)
                            ' Same tag layout as the parent rows, so code reading the tag can
                            ' treat both kinds of row alike.
                            lvititem.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("series").Value & ";" & rs1.Fields("vchtype").Value & ";"
                            MastList.Items.Add(lvititem)

                            rs1.MoveNext()
                        Loop
                        ' The parent cursor moves only after all of its adjustments are listed,
                        ' which keeps each group together.
                        rs111.MoveNext()
                    End While
                    ' The next parameterconfig row, if any, repeats the column setup and the row
                    ' loading with its own parameter count. Its columns and rows are appended to
                    ' the same list.
                    rs.MoveNext()
                End While
            Else
                ' Without parameterisation the layout is the same minus the parameter columns, so
                ' unit blocks begin at slot 4. With "All", the main block takes slots 4 to 7, the
                ' alternate block 8 to 11 and the sub block 12 to 15.
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)

                If ReportFilters(5) = "All" Then
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Both" Then
                    If Company.ConfigSettings.AltUnit = True Then
                        MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    End If
                    If Company.ConfigSettings.SubUnit = True Then
                        MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                        MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                    End If
                Else
                    MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Ref. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                End If
                ' Called after the full column set is in place, as in the parameter path.
                setListViewColumns("InternalChallanStatementProcessdet", MastList)
                If AppGlobals.Comp_CompanyDateType = DisplayDateFormat Then
                    Lbl_Header2.Text = "Date From : " & DisplayDate(ReportFilters(2)) & " To : " & DisplayDate(ReportFilters(3))
                Else
                    Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
                End If

                Lbl_Header4.Text = "Item Name : " & ReportFilters(0)
                ' Here the Due branch always tests V1.vchno against filter 7, with no exception
                ' for "0". Neither branch tests the process code.
                If ReportFilters(6) = "Due" Then
                    sql = " V1.Method=1" & " and V1.vchno='" & Replace(ReportFilters(7) & "", "'", "''") & "'" & "  and V1.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 44 & ") and V1.duedate>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V1.duedate<= " & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                    sql2 = " V2.Method=2 and V2.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 44 & ")  and V2.duedate>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V2.duedate<=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                    sql3 = "  and t.refcode=V1.refcode and t.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 44 & ")  and t.duedate>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and t.duedate<=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                Else
                    ' Without "Due", the parent filter compares voucher dates and has no
                    ' voucher-number test at all.
                    sql = " V1.Method=1   and V1.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V1.rectype in (" & 44 & ") and V1.dated>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V1.dated<= " & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                    sql2 = " V2.Method=2 and V2.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and V2.rectype in (" & 44 & ")  and V2.dated>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and V2.dated<=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                    sql3 = "  and t.refcode=V1.refcode and t.itemcode = " & Company.MasterService.MasterName2Code(ReportFilters(0), 6, 0) & " and t.rectype in (" & 44 & ")  and t.dated>=" & DateToSql(CDate(ReportFilters(2)), 0, False) & " and t.dated<=" & DateToSql(CDate(ReportFilters(3)), 0, False) & "  "
                End If
                ' f1 here leaves out processcode. The quantity aliases match the parameter path,
                ' so the row code reads the same field names.
                If ReportFilters(5) = "All" Then
                    f1 = ",V1.v1 as mqty1,V1.v2 as aqty1,V1.v3 as sqty1"
                    f2 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v5))as aunit,(select name from master1 as m where m.code in(v.v6))as sunit"
                ElseIf ReportFilters(5) = "Both" Then
                    If Company.ConfigSettings.AltUnit = True Then
                        f1 = ",V1.v1 as mqty1,V1.v2 as aqty1"
                        f2 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v5))as aunit"
                    End If
                    If Company.ConfigSettings.SubUnit = True Then
                        f1 = ",V1.v1 as mqty1,V1.v3 as sqty1"
                        f2 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v6))as sunit"
                    End If
                ElseIf ReportFilters(5) = "Main" Then
                    f1 = ",V1.v1 as qty1"
                    f2 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(v.v4))as unit"
                ElseIf ReportFilters(5) = "Alternate" Then
                    f1 = ",V1.v2 as qty1"
                    f2 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(v.v5))as unit"
                ElseIf ReportFilters(5) = "Sub" Then
                    f1 = ",V1.v3 as qty1"
                    f2 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(v.v6))as unit"
                End If
                If ReportFilters(5) = "All" Then
                    f3 = ",V2.v1 as mqty1,V2.v2 as aqty1,V2.v3 as sqty1"
                    f4 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty ,sum(sqty1) as sqty,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v5))as aunit,(select name from master1 as m where m.code in(v.v6))as sunit"
                ElseIf ReportFilters(5) = "Both" Then
                    If Company.ConfigSettings.AltUnit = True Then
                        f3 = ",V2.v1 as mqty1,V2.v2 as aqty1"
                        f4 = " ,sum(mqty1) as mqty  ,sum(aqty1) as aqty  ,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v5))as aunit"
                    End If
                    If Company.ConfigSettings.SubUnit = True Then
                        f3 = ",V2.v1 as mqty1,V2.v3 as sqty1"
                        f4 = " ,sum(mqty1) as mqty ,sum(sqty1) as sqty  ,(select name from master1 as m where m.code in(v.v4))as munit,(select name from master1 as m where m.code in(v.v6))as sunit"
                    End If
                ElseIf ReportFilters(5) = "Main" Then
                    f3 = ",V2.v1 as qty1"
                    f4 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(v.v4))as unit"
                ElseIf ReportFilters(5) = "Alternate" Then
                    f3 = ",V2.v2 as qty1"
                    f4 = " ,sum(qty1) as qty,(select name from master1 as m where m.code in(v.v5))as unit"
                ElseIf ReportFilters(5) = "Sub" Then
                    f3 = ",V2.v3 as qty1"
                    f4 = " ,sum(qty1) as qty ,(select name from master1 as m where m.code in(v.v6))as unit"
                End If
                ReDim array1(40)
                fld = -1
                ' Same grouped parent query as the parameter path, without the Par columns in the
                ' select or the group by.
                sql_OM = "select dated,0 as vchno,v4,v5,v6,refcode,jobid,itemcode ,(select " & ReportFilters(4) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & f2 & ","
                sql_OM = sql_OM & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                sql_OM = sql_OM & " select   V1.dated, V1.v4, V1.v5,V1.v6,V1.jobid,V1.refcode,V1.partycode,V1.itemcode,V1.vchcode,V1.vchtype" & f1 & " from trackfinishgoods as V1 "
                sql_OM = sql_OM & " where "
                sql_OM = sql_OM & " ( " & sql & ")"
                sql_OM = sql_OM & " ) as v  Group BY dated,v4,v5,v6,itemcode,vchcode,refcode,jobid,vchtype,partycode "
                qty22 = 0 : qty11 = 0
                m_a1 = 0 : m_a2 = 0 : m_a3 = 0
                m_r1 = 1 : m_r2 = 1 : m_r3 = 1
                maqty1 = 0 : masqty1 = 0 : mssqty1 = 0
                ' Declared inside this branch, so it is separate from the parent recordset of the
                ' parameter path.
                Dim rs111 As ADODB.Recordset = New ADODB.Recordset
                rs111 = Company.ExecuteQuery.RunSqlQueryReturn(sql_OM, 1)
                ReportCounter = 1
                While Not rs111.EOF
                    ' Here an abort leaves through Exit While and then falls through to
                    ' ReportDone, skipping the remaining parents.
                    If AppGlobals.reportAbort = True Then Exit While
                    PrgressBar.Value = (ReportCounter / rs111.RecordCount) * 100
                    ReportCounter = ReportCounter + 1
                    array1(0) = "" : array1(1) = "" : array1(2) = "" : array1(3) = "" : array1(4) = "" : array1(5) = "" : array1(6) = ""
                    array1(7) = "" : array1(8) = "" : array1(9) = "" : array1(10) = "" : array1(11) = "" : array1(12) = "" : array1(13) = ""
                    array1(14) = "" : array1(15) = "" : array1(16) = "" : array1(17) = "" : array1(18) = "" : array1(19) = "" : array1(20) = ""
                    array1(21) = "" : array1(22) = "" : array1(23) = "" : array1(24) = "" : array1(25) = "" : array1(26) = "" : array1(27) = ""
                    array1(28) = "" : array1(29) = "" : array1(30) = "" : array1(31) = "" : array1(32) = "" : array1(33) = "" : array1(34) = ""
                    array1(35) = "" : array1(36) = "" : array1(37) = ""
                    k = 0
                    If AppGlobals.Comp_CompanyDateType = DisplayDateFormat Then
                        array1(k) = DisplayDate(rs111.Fields("dated").Value)
                    Else
                        array1(k) = Format(rs111.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    k = k + 1
                    ' Ref. No. again shows jobid, and the next slot shows the query's constant
                    ' vchno.
                    array1(k) = rs111.Fields("jobid").Value
                    k = k + 1
                    array1(k) = Trim(rs111.Fields("vchno").Value)
                    k = k + 1
                    array1(k) = Company.MasterService.Vchtype2ShortName(rs111.Fields("vchtype").Value)
                    k = k + 1

                    ' Same parent layout as before: unit, Ref. Qty, then blank Adj. Qty and
                    ' Pending Qty, with each non-null sum setting its unit's balance.
                    If ReportFilters(5) = "All" Then
                        If Not IsDBNull(rs111.Fields("mqty").Value) Then
                            array1(k) = rs111.Fields("munit").Value
                            k = k + 1
                            maqty1 = rs111.Fields("mqty").Value
                            array1(k) = FormatDecimal(rs111.Fields("mqty").Value, 2)
                            ' The Ref. Qty footer sits in slot 5 for "All" here, one to the right
                            ' of the main unit name.
                            If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("mqty").Value), 2)
                            k = k + 1
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                        Else
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                        End If
                        If Not IsDBNull(rs111.Fields("aqty").Value) Then
                            array1(k) = rs111.Fields("aunit").Value
                            k = k + 1
                            masqty1 = rs111.Fields("aqty").Value
                            array1(k) = FormatDecimal(rs111.Fields("aqty").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("aqty").Value), 2)
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                        Else
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                        End If
                        If Not IsDBNull(rs111.Fields("sqty").Value) Then
                            array1(k) = rs111.Fields("sunit").Value
                            k = k + 1
                            mssqty1 = rs111.Fields("sqty").Value
                            array1(k) = FormatDecimal(rs111.Fields("sqty").Value, 2)
                            If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("sqty").Value), 2)
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                        Else
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                            array1(k) = "" : k = k + 1
                        End If
                    ElseIf ReportFilters(5) = "Both" Then
                        ' With both settings on, the second main block overwrites maqty1 with the
                        ' same value, so both blocks show the same reference quantity.
                        If Company.ConfigSettings.AltUnit = True Then
                            If Not IsDBNull(rs111.Fields("mqty").Value) Then
                                array1(k) = rs111.Fields("munit").Value
                                k = k + 1
                                maqty1 = rs111.Fields("mqty").Value
                                array1(k) = FormatDecimal(rs111.Fields("mqty").Value, 2)

                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("mqty").Value), 2)
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            Else
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                            End If
                            If Not IsDBNull(rs111.Fields("aqty").Value) Then
                                array1(k) = rs111.Fields("aunit").Value
                                k = k + 1
                                masqty1 = rs111.Fields("aqty").Value
                                array1(k) = FormatDecimal(rs111.Fields("aqty").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("aqty").Value), 2)
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            Else
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                            End If
                        End If
                        If Company.ConfigSettings.SubUnit = True Then
                            If Not IsDBNull(rs111.Fields("mqty").Value) Then
                                array1(k) = rs111.Fields("munit").Value
                                k = k + 1
                                maqty1 = rs111.Fields("mqty").Value
                                array1(k) = FormatDecimal(rs111.Fields("mqty").Value, 2)

                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("mqty").Value), 2)
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            Else
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                            End If
                            If Not IsDBNull(rs111.Fields("sqty").Value) Then
                                array1(k) = rs111.Fields("sunit").Value
                                k = k + 1
                                mssqty1 = rs111.Fields("sqty").Value
                                array1(k) = FormatDecimal(rs111.Fields("sqty").Value, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("sqty").Value), 2)
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            Else
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                                array1(k) = "" : k = k + 1
                            End If
                        End If
                    Else
                        If Not IsDBNull(qty11) Then
                            array1(k) = rs111.Fields("unit").Value
                            k = k + 1
                            ' In single-unit modes maqty1 holds the chosen unit's quantity as the
                            ' starting balance.
                            maqty1 = rs111.Fields("qty").Value
                            array1(k) = FormatDecimal(rs111.Fields("qty").Value, 2)

                            If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs111.Fields("qty").Value), 2)

                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                        Else
                            array1(k) = ""
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                            array1(k) = ""
                            k = k + 1
                        End If
                    End If
                    ' Parent row added. Its adjustments are fetched and listed next, before the
                    ' following parent.
                    lvititem = New ListViewItem(array1)
                    lvititem.Tag = rs111.Fields("vchcode").Value & ";" & rs111.Fields("series").Value & ";" & rs111.Fields("vchtype").Value & ";"
                    MastList.Items.Add(lvititem)
                    ' Reset per parent. The carried balances stay in maqty1, masqty1 and mssqty1.
                    m_a1 = 0 : m_a2 = 0 : m_a3 = 0
                    m_r1 = 1 : m_r2 = 1 : m_r3 = 1
                    ' mitem is the adjustment query for this parent. It is the same as sql4
                    ' without parameter columns and grouped on the same fields as the parent
                    ' query.
                    mitem = "select dated,0 as vchno,v4,v5,v6,refcode,jobid,itemcode ,(select " & ReportFilters(4) & " from master1 as m where m.code=v.itemcode) as iname,(select name from master1 as m where m.code=v.partycode) as pname" & f4 & ","
                    mitem = mitem & " vchcode,(select seriescode from tran1 as t where t.vchcode=v.vchcode) as series,vchtype  from("
                    mitem = mitem & " select   V2.dated, V2.v4, V2.v5,V2.v6,V2.jobid,V2.refcode,V2.partycode,V2.itemcode,V2.vchcode,V2.vchtype" & f3 & " from trackfinishgoods as V2 "
                    mitem = mitem & " where "
                    ' This refcode test is the only link between an adjustment and its parent.
                    ' Without it, every adjustment in the date range would be listed under every
                    ' parent.
                    mitem = mitem & " ( " & sql2 & " and V2.refcode=" & rs111.Fields("refcode").Value & ")"
                    mitem = mitem & " ) as v  Group BY dated,v4,v5,v6,itemcode,vchcode,refcode,jobid,vchtype,partycode "
                    ' A fresh recordset per parent holds only that parent's adjustment rows.
                    Dim rs_item As ADODB.Recordset = New ADODB.Recordset
                    rs_item = Company.ExecuteQuery.RunSqlQueryReturn(mitem, 1)
                    ' These rows skip the abort check and the progress counter, so a long list of
                    ' adjustments under one parent runs to its end.
                    Do While rs_item.EOF = False
                        array1(0) = "" : array1(1) = "" : array1(2) = "" : array1(3) = "" : array1(4) = "" : array1(5) = "" : array1(6) = ""
                        array1(7) = "" : array1(8) = "" : array1(9) = "" : array1(10) = "" : array1(11) = "" : array1(12) = "" : array1(13) = ""
                        array1(14) = "" : array1(15) = "" : array1(16) = "" : array1(17) = "" : array1(18) = "" : array1(19) = "" : array1(20) = ""
                        array1(21) = "" : array1(22) = "" : array1(23) = "" : array1(24) = "" : array1(25) = "" : array1(26) = "" : array1(27) = ""
                        array1(28) = "" : array1(29) = "" : array1(30) = "" : array1(31) = "" : array1(32) = "" : array1(33) = "" : array1(34) = ""
                        array1(35) = "" : array1(36) = "" : array1(37) = ""
                        k = 0
                        If AppGlobals.Comp_CompanyDateType = DisplayDateFormat Then
                            array1(k) = DisplayDate(rs_item.Fields("dated").Value)
                        Else
                            array1(k) = Format(rs_item.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        k = k + 1
                        array1(k) = rs_item.Fields("jobid").Value
                        k = k + 1
                        ' Vch. No. stays blank on adjustment rows, which sets them apart from
                        ' their parent.
                        array1(k) = ""
                        k = k + 1
                        array1(k) = Company.MasterService.Vchtype2ShortName(rs_item.Fields("vchtype").Value)
                        k = k + 1

                        ' Same adjustment layout as in the parameter path: unit, blank Ref. Qty,
                        ' flipped Adj. Qty, then Pending Qty.
                        If ReportFilters(5) = "All" Then
                            If Not IsDBNull(rs_item.Fields("mqty").Value) Then
                                array1(k) = rs_item.Fields("munit").Value
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                ' A stored -30 shows as 30 here and adds 30 to the Adj. Qty
                                ' footer.
                                array1(k) = FormatDecimal(rs_item.Fields("mqty").Value * -1, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs_item.Fields("mqty").Value * -1), 2)

                                k = k + 1
                                ' Running balance: a parent of 100 followed by adjustments stored
                                ' as -30 and -50 shows Pending 70 and then 20.
                                m_a1 = maqty1 + rs_item.Fields("mqty").Value
                                maqty1 = m_a1
                                If (maqty1 < 0) Then maqty1 = maqty1 * -1
                                array1(k) = FormatDecimal(maqty1, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                ' Adds this row's balance to the Pending footer, so the footer is
                                ' the sum of every balance shown.
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + maqty1, 2)
                                k = k + 1
                            Else
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            End If
                            If Not IsDBNull(rs_item.Fields("aqty").Value) Then
                                array1(k) = rs_item.Fields("aunit").Value
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = FormatDecimal(rs_item.Fields("aqty").Value * -1, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs_item.Fields("aqty").Value * -1), 2)
                                k = k + 1
                                ' Alternate balance: a parent of 12 with one adjustment stored as
                                ' -4 shows Pending 8, carried to the next adjustment.
                                m_a2 = masqty1 + rs_item.Fields("aqty").Value
                                masqty1 = m_a2
                                If (masqty1 < 0) Then masqty1 = masqty1 * -1
                                array1(k) = FormatDecimal(masqty1, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + masqty1, 2)
                                k = k + 1
                            Else
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            End If
                            If Not IsDBNull(rs_item.Fields("sqty").Value) Then
                                array1(k) = rs_item.Fields("sunit").Value
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = FormatDecimal(rs_item.Fields("sqty").Value * -1, 2)

                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs_item.Fields("sqty").Value * -1), 2)

                                k = k + 1
                                ' Sub balance: it starts from the parent's sqty and draws down the
                                ' same way, with a negative result shown and carried as its
                                ' absolute value.
                                m_a3 = mssqty1 + rs_item.Fields("sqty").Value
                                mssqty1 = m_a3
                                If (mssqty1 < 0) Then mssqty1 = mssqty1 * -1
                                array1(k) = FormatDecimal(mssqty1, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + mssqty1, 2)
                                k = k + 1
                            Else
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            End If
                        ElseIf ReportFilters(5) = "Both" Then
                            ' "Both" repeats the main block for each enabled setting, matching the
                            ' parent row and the headings.
                            If Company.ConfigSettings.AltUnit = True Then
                                If Not IsDBNull(rs_item.Fields("mqty").Value) Then
                                    array1(k) = rs_item.Fields("munit").Value
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = FormatDecimal(rs_item.Fields("mqty").Value * -1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs_item.Fields("mqty").Value * -1), 2)

                                    k = k + 1
                                    m_a1 = maqty1 + rs_item.Fields("mqty").Value
                                    maqty1 = m_a1
                                    If (maqty1 < 0) Then maqty1 = maqty1 * -1
                                    array1(k) = FormatDecimal(maqty1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + maqty1, 2)
                                    k = k + 1
                                Else
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                End If
                                If Not IsDBNull(rs_item.Fields("aqty").Value) Then
                                    array1(k) = rs_item.Fields("aunit").Value
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = FormatDecimal(rs_item.Fields("aqty").Value * -1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs_item.Fields("aqty").Value * -1), 2)
                                    k = k + 1
                                    m_a2 = masqty1 + rs_item.Fields("aqty").Value
                                    masqty1 = m_a2
                                    If (masqty1 < 0) Then masqty1 = masqty1 * -1
                                    array1(k) = FormatDecimal(masqty1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + masqty1, 2)
                                    k = k + 1
                                Else
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                End If
                            End If
                            ' With both settings on, this second main block continues from the
                            ' balance the first block left in maqty1.
                            If Company.ConfigSettings.SubUnit = True Then
                                If Not IsDBNull(rs_item.Fields("mqty").Value) Then
                                    array1(k) = rs_item.Fields("munit").Value
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = FormatDecimal(rs_item.Fields("mqty").Value * -1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs_item.Fields("mqty").Value * -1), 2)

                                    k = k + 1
                                    m_a1 = maqty1 + rs_item.Fields("mqty").Value
                                    maqty1 = m_a1
                                    If (maqty1 < 0) Then maqty1 = maqty1 * -1
                                    array1(k) = FormatDecimal(maqty1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + maqty1, 2)
                                    k = k + 1
                                Else
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                End If
                                If Not IsDBNull(rs_item.Fields("sqty").Value) Then
                                    array1(k) = rs_item.Fields("sunit").Value
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = FormatDecimal(rs_item.Fields("sqty").Value * -1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs_item.Fields("sqty").Value * -1), 2)
                                    k = k + 1
                                    m_a3 = mssqty1 + rs_item.Fields("sqty").Value
                                    mssqty1 = m_a3
                                    If (mssqty1 < 0) Then mssqty1 = mssqty1 * -1
                                    array1(k) = FormatDecimal(mssqty1, 2)
                                    If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                    Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + mssqty1, 2)
                                    k = k + 1
                                Else
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                    array1(k) = ""
                                    k = k + 1
                                End If
                            End If
                        Else
                            If Not IsDBNull(qty11) Then
                                array1(k) = rs_item.Fields("unit").Value
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                ' Single-unit modes flip the sign of qty the same way as the
                                ' per-unit blocks.
                                array1(k) = FormatDecimal(rs_item.Fields("qty").Value * -1, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + CDbl(rs_item.Fields("qty").Value * -1), 2)
                                k = k + 1
                                ' maqty1 carries the single chosen unit's balance from one
                                ' adjustment to the next.
                                m_a1 = maqty1 + rs_item.Fields("qty").Value
                                maqty1 = m_a1
                                If (maqty1 < 0) Then maqty1 = maqty1 * -1
                                array1(k) = FormatDecimal(maqty1, 2)
                                If (Len(Trim(Throw_Total_Footer(k))) = 0) Then Throw_Total_Footer(k) = 0
                                Throw_Total_Footer(k) = FormatDecimal(CDbl(Throw_Total_Footer(k)) + maqty1, 2)
                                k = k + 1
                            Else
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                                array1(k) = ""
                                k = k + 1
                            End If
                        End If
                        lvititem = New ListViewItem(array1)
                        ' The tag uses the same code, series and type order as the parent rows.
                        lvititem.Tag = rs_item.Fields("vchcode").Value & ";" & rs_item.Fields("series").Value & ";" & rs_item.Fields("vchtype").Value & ";"
                        MastList.Items.Add(lvititem)

                        rs_item.MoveNext()
                    Loop
                    ' The parent cursor moves only after its adjustments are listed.
                    rs111.MoveNext()
                End While
            End If
        End If
' Reached by the stop path, by both load paths and by the abort jump. The list view style is set
' here even when nothing was rebuilt.
ReportDone:
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        ' Left True even after a normal finish, so any row loop that checks the flag afterwards
        ' stops at once. The next load has to clear it again before its rows are read.
        AppGlobals.reportAbort = True
        ' The bar is hidden on every exit, including after an abort.
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
