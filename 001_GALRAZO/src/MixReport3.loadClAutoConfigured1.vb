' Fills a ListView with a columnar closing-stock report: one chosen item parameter is spread
' across columns, one per distinct value, and the other parameters stay as fixed text columns.
' loadClAutoConfigured1 resets the list and picks parameterconfig rows for their column captions.
' It then adds headers, queries the matching items and, for each item, runs one summed-quantity
' query per combination of the fixed parameters, writing one ListViewItem each. A reused string
' buffer holds each row by column position, and the caller's Throw_Total_Footer gathers column
' totals at the same positions, so header order and row order must agree.
Partial Public Class MixReport3
    ''' <summary>
    ''' There are two paths, chosen by RefreshReport and ReportReload. ReportFilters is read by
    ''' position: 0 is the item scope (ALL, GROUP, ONE, SELECTED or CATEGORY), 1 the item group
    ''' name, 2 the item or category name, 3 the MC scope, 4 the MC group name, 5 the MC name, 6 the
    ''' as-on date, 7 the number of the parameter to spread across columns, and 10 is "Y" to add
    ''' amount columns. Throw_Total_Footer is indexed by list column and summed into as text, so it
    ''' needs a cell for every position the row buffer reaches.
    ''' </summary>
    Sub loadClAutoConfigured1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim vouchertype As String
        ' ReportReload becomes True on the rebuild path below. So once a report has been built, a
        ' call with the refresh box ticked stops here and leaves the list, its headers and the
        ' footer totals as they are. The two flags and the hidden progress bar match the end state
        ' of the rebuild path, so the caller sees the same finished state whichever path ran.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents processes the pending window messages, so the hidden progress bar and any
            ' queued input are handled before control goes back to the caller.
            Application.DoEvents()
        Else
            ' This is set first, through ByRef, so the caller's flag is already True even if a
            ' query or conversion below throws part way. With the refresh box ticked, the next
            ' call then takes the short path above instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Parameterized Closing Stock Status Columnar"
            ' Items and columns are both cleared because every header is re-added below. A column
            ' left over from an earlier report would shift every position that the row buffer,
            ' matchn, splitStart and Throw_Total_Footer rely on, and the quantities would land
            ' under the wrong captions.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            initializefields(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' vouchertype is a bare vchtype test with no table prefix, so the outer item query and
            ' each per-combination query can use it as it is. With "ip." glued in front it also
            ' works inside the clqty subquery. The two lists differ only in 39: with
            ' EnableJobWorkOut_JobTranfQty set, rows of vchtype 39 count toward every quantity,
            ' otherwise they are left out.
            If udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                vouchertype = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                vouchertype = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            Dim f15, mc2 As String
            ' When the MC scope is not ALL, f15 adds mastercode1 to the item query's select and
            ' group by lists, and mc2 ties the clqty subquery to the outer row's mastercode1. Each
            ' item and MC pair then gets its own row and closing quantity. Under ALL both strings
            ' are empty and Itemrs has no mastercode1 field, so every later read of that field
            ' sits behind the same ReportFilters(3) test.
            If ReportFilters(3) <> "ALL" Then
                f15 = ",mastercode1"
                mc2 = " and ip.mastercode1=itemparameterdetails.mastercode1"
            Else
                f15 = ""
                mc2 = ""
            End If
            Dim noofpara, i, itempara1 As Integer
            Dim itempara22 As Long
            Dim stritempara2, p_ As String
            Dim itempara() As String
            Dim udtParamConfig As MasterConfig.udtMasterItemGrp
            ' These counters live for the whole call. itempara22 counts every split header added,
            ' over all parameterconfig rows, and later sizes the row buffer. noofpara and
            ' itempara1 are refilled for each item in whichever row branch runs, from that
            ' branch's distinct-value query.
            noofpara = 0
            itempara1 = 0
            itempara22 = 0
            initializefields(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The config is found by passing ReportFilters(0) through the two ap lookups. Only its
            ' ParameterConfigType is read below. A value of 0 sends the GROUP, ONE and CATEGORY
            ' scopes to the same itemgrpcode -1 query that ALL and SELECTED use.
            udtParamConfig = LoadItemGrpMaster(ap.MasterCode2ParGrpCode(ap.MasterName2Code(ReportFilters(0), 6)))

            ' p_ picks the parameterconfig rows whose p1 to p5 captions name the parameter
            ' columns. Each row it returns drives one full pass of the loop below: headers, item
            ' query and rows. Two matching rows therefore list the items twice under two sets of
            ' headers, while no matching row leaves only the leading columns added before the
            ' loop.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Then
                p_ = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
            ElseIf ReportFilters(0) = "GROUP" Then
                If udtParamConfig.ParameterConfigType = 0 Then
                    p_ = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    ' GROUP repeats the lookup chain used to load udtParamConfig, so the code in
                    ' this IN list is the group whose ParameterConfigType was just tested.
                    p_ = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & ap.MasterCode2ParGrpCode(ap.MasterName2Code(ReportFilters(0), 6)) & ")"
                End If
            ElseIf ReportFilters(0) = "ONE" Then
                If udtParamConfig.ParameterConfigType = 0 Then
                    p_ = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    ' ONE takes the parent group of the single item named in ReportFilters(2),
                    ' master type 6. The extra itemgrpcode column does not move p1 to p5, because
                    ' rs fields are read by name below.
                    p_ = "select itemgrpcode,numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & ap.MasterName2Code(ReportFilters(2), 6) & ")"
                End If
            ElseIf ReportFilters(0) = "CATEGORY" Then
                If udtParamConfig.ParameterConfigType = 0 Then
                    p_ = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                Else
                    ' CATEGORY collects the parent groups of every item in the category named in
                    ' ReportFilters(2), looked up as master type 121. Several groups can each
                    ' return a config row, and each such row runs its own full pass of the loop
                    ' below.
                    p_ = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code in (select mastercode from mastercategory where catecode = " & ap.MasterName2Code(ReportFilters(2), 121) & "))"
                End If
            End If
            Dim rs As New ADODB.Recordset
            ' Argument 1 is passed to every RunSqlQueryReturn call in this method. rs is walked by
            ' the outer loop and closed after it.
            rs = RunSqlQueryReturn(p_, 1)
            ' Item Details is left out only for ONE, where the single item's name is shown in
            ' Lbl_Header4 instead. These leading columns are added once, before the config loop,
            ' while every column after them is added inside the loop for each config row.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            End If
            ' Leading columns come in the order Item Details, Cl.qty, Cl.Amt., Unit, with the
            ' first and third optional. The row code at the iid test writes cells in the same
            ' order under the same two tests, and matchn records how many it wrote. For example,
            ' scope ALL with amounts on gives 4 leading columns, and scope ONE with amounts off
            ' gives 2.
            MastList.Columns.Add("Cl.qty", 100, HorizontalAlignment.Left)
            If ReportFilters(10) = "Y" Then
                MastList.Columns.Add("Cl.Amt.", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            ' Everything from here to rs.MoveNext runs once per parameterconfig row: split and
            ' fixed headers, Total columns, header labels, the item query and every report row. rs
            ' supplies only the captions p1 to p5 used in header text. The parameter values
            ' themselves, and all quantities, come from itemparameterdetails.
            Do While rs.EOF = False
                Dim amt As Double
                Dim itemcolhead() As String

                ' The branch is chosen by the shared udtInvParameterDet.NumberofParameter, not by
                ' the numberofparameter column in rs, and by ReportFilters(7), the parameter to
                ' split. With one parameter there are no fixed columns and every value from 0 to 5
                ' splits para1. For each count, 0 acts like 1, and a split number above the
                ' parameter count falls back to para1: two parameters with filter 4 take the
                ' second branch.
                If udtInvParameterDet.NumberofParameter = 1 And (ReportFilters(7) = 0 Or ReportFilters(7) = 1 Or ReportFilters(7) = 2 Or ReportFilters(7) = 3 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                    Dim strquery, strpara1 As String
                    Dim rs1 As New ADODB.Recordset
                    ' The distinct-value query reads the whole table, with no item, group, MC,
                    ' voucher or date filter. Every item in the report therefore gets the same
                    ' split columns, and a value that an item never uses leaves its cell blank in
                    ' that item's rows.
                    strquery = "select para1 from itemparameterdetails group by para1"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    ' Each row whose value differs from the row just before it adds a column.
                    ' Group by already makes the values distinct, so each returned row adds one
                    ' header and one step to itempara22.
                    strpara1 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara1 <> rs1.Fields("para1").Value) Then
                            itempara22 += 1
                            ' Header text is the config caption followed by the value's name in
                            ' brackets; caption P1 with value name X gives P1(X). The row branches
                            ' later place quantities under these columns by position in the value
                            ' list, not by matching the header text.
                            MastList.Columns.Add(rs.Fields("p1").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara1 = rs1.Fields("para1").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 2 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 3 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                    ' Two parameters, split on para1: one fixed column captioned p2, then one
                    ' column per para1 value. With scope ALL, amounts on and three para1 values,
                    ' columns 0 to 3 are leading, 4 is the p2 column, 5 to 7 hold the split
                    ' values, and Total Qty. sits at 8 and Total Amt. at 9, ten columns in all.
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara2 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para1 from itemparameterdetails group by para1"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara2 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara2 <> rs1.Fields("para1").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p1").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara2 = rs1.Fields("para1").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 2 And ReportFilters(7) = 2 Then
                    ' Two parameters, split on para2: the fixed column is p1 and the split columns
                    ' come from the distinct para2 values. The matching row branch lists one line
                    ' per para1 value that the item has and fills the para2 columns.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara2 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para2 from itemparameterdetails group by para2"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara2 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara2 <> rs1.Fields("para2").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p2").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para2").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara2 = rs1.Fields("para2").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 3 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                    ' Three parameters, split on para1, also reached when ReportFilters(7) is 0, 4
                    ' or 5. Fixed columns p2 then p3 come before the split columns, in the order
                    ' the matching row branch writes the para2 and para3 value names.
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara3 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para1 from itemparameterdetails group by para1"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara3 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara3 <> rs1.Fields("para1").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p1").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara3 = rs1.Fields("para1").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 3 And ReportFilters(7) = 2 Then
                    ' Three parameters, split on para2: the fixed columns are p1 and p3. p2 is
                    ' skipped because its values become the split columns, and the row branch
                    ' writes para1 and para3 names in that order.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara3 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para2 from itemparameterdetails group by para2"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara3 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara3 <> rs1.Fields("para2").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p2").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para2").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara3 = rs1.Fields("para2").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 3 And ReportFilters(7) = 3 Then
                    ' Three parameters, split on para3: the fixed columns are p1 and p2. With
                    ' scope ONE, amounts off and four para3 values, column 0 is Cl.qty, 1 is Unit,
                    ' 2 and 3 are p1 and p2, 4 to 7 hold the split values and 8 is Total Qty.,
                    ' nine in all.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara3 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para3 from itemparameterdetails group by para3"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara3 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara3 <> rs1.Fields("para3").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p3").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para3").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara3 = rs1.Fields("para3").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 4 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 5) Then
                    ' Four parameters, split on para1, also reached when ReportFilters(7) is 0 or
                    ' 5. Three fixed columns p2, p3 and p4 precede the split columns, matching the
                    ' order in which the row branch writes their value names.
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara4 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para1 from itemparameterdetails group by para1"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara4 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara4 <> rs1.Fields("para1").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p1").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara4 = rs1.Fields("para1").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 2 Then
                    ' Four parameters, split on para2: the fixed columns are p1, p3 and p4, then
                    ' one p2 column per distinct para2 value in the table.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara4 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para2 from itemparameterdetails group by para2"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara4 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara4 <> rs1.Fields("para2").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p2").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para2").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara4 = rs1.Fields("para2").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 3 Then
                    ' Four parameters, split on para3: the fixed columns are p1, p2 and p4, and
                    ' the split captions use p3 with each para3 value's name.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara4 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para3 from itemparameterdetails group by para3"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara4 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara4 <> rs1.Fields("para3").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p3").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para3").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara4 = rs1.Fields("para3").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 4 Then
                    ' Four parameters, split on para4: the fixed columns are p1, p2 and p3. With
                    ' scope ALL, amounts on and two para4 values, there are 4 leading columns,
                    ' fixed at 4 to 6, split at 7 and 8, Total Qty. at 9 and Total Amt. at 10.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara4 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para4 from itemparameterdetails group by para4"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara4 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara4 <> rs1.Fields("para4").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p4").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para4").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara4 = rs1.Fields("para4").Value
                        rs1.MoveNext()
                    Loop

                ElseIf (udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 1) Or ReportFilters(7) = 0 Then
                    ' Five parameters, split on para1, with fixed columns p2 to p5. And binds
                    ' tighter than Or, so ReportFilters(7) = 0 selects this branch on its own
                    ' whenever no earlier branch matched, whatever NumberofParameter holds. For
                    ' counts 1 to 4 the earlier branches have already taken 0.
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p5").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara5 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para1 from itemparameterdetails group by para1"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara5 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara5 <> rs1.Fields("para1").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p1").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para1").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara5 = rs1.Fields("para1").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 2 Then
                    ' Five parameters, split on para2: the fixed columns are p1, p3, p4 and p5,
                    ' written in the same order by the matching row branch.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p5").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara5 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para2 from itemparameterdetails group by para2"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara5 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara5 <> rs1.Fields("para2").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p2").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para2").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara5 = rs1.Fields("para2").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 3 Then
                    ' Five parameters, split on para3: the fixed columns are p1, p2, p4 and p5,
                    ' and each split caption pairs p3 with one para3 value name.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p5").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara5 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para3 from itemparameterdetails group by para3"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara5 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara5 <> rs1.Fields("para3").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p3").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para3").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara5 = rs1.Fields("para3").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 4 Then
                    ' Five parameters, split on para4: the fixed columns are p1, p2, p3 and p5,
                    ' followed by one p4 column per distinct para4 value.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p5").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara5 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para4 from itemparameterdetails group by para4"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara5 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara5 <> rs1.Fields("para4").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p4").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para4").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara5 = rs1.Fields("para4").Value
                        rs1.MoveNext()
                    Loop

                ElseIf udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 5 Then
                    ' Five parameters, split on para5: the fixed columns are p1 to p4. With scope
                    ' SELECTED, amounts on and two para5 values, there are 4 leading columns,
                    ' fixed at 4 to 7, split at 8 and 9, Total Qty. at 10 and Total Amt. at 11,
                    ' twelve in all.
                    MastList.Columns.Add(rs.Fields("p1").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p2").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p3").Value, 100, HorizontalAlignment.Left)
                    MastList.Columns.Add(rs.Fields("p4").Value, 100, HorizontalAlignment.Left)
                    Dim strquery, strpara5 As String
                    Dim rs1 As New ADODB.Recordset
                    strquery = "select para5 from itemparameterdetails group by para5"
                    rs1 = RunSqlQueryReturn(strquery, 1)
                    strpara5 = "9999999999999999999999"
                    Do While rs1.EOF = False
                        If (strpara5 <> rs1.Fields("para5").Value) Then
                            itempara22 += 1
                            MastList.Columns.Add(rs.Fields("p5").Value & "(" & ap.MasterParameterCode2Name(rs1.Fields("para5").Value) & ")", 100, HorizontalAlignment.Left)
                        End If
                        strpara5 = rs1.Fields("para5").Value
                        rs1.MoveNext()
                    Loop

                End If
                ' The Total columns follow the split columns. In each row, Total Qty. therefore
                ' sits at splitStart plus the number of split values, and Total Amt. right after
                ' it. Total Amt. is the only right-aligned column and is added only when
                ' ReportFilters(10) is "Y".
                MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Left)
                If ReportFilters(10) = "Y" Then
                    MastList.Columns.Add("Total Amt.", 100, HorizontalAlignment.Right)
                End If
                ' amt holds the Cl.Amt. value for an item row and c22 the costing sum for one
                ' parameter row. Both are set again inside the loops below, so these lines only
                ' give them a start value for the pass.
                amt = 0
                Dim c22 As Double = 0
                Dim itemparameterCount As Long
                ' The row buffer is sized from the split-column count plus 10 slots for every
                ' other column, or from Columns.Count when that is larger. Example with five
                ' parameters, amount on and an Item Details
                ' column: 4 leading + 4 fixed parameter + 6 split + Total Qty + Total Amt = 16
                ' columns, and the bounds are 0..16. The clearing loops run j up to Columns.Count
                ' inclusive, so 16 is reached exactly. Later passes add columns, so the bound then
                ' follows Columns.Count.
                itemparameterCount = Math.Max(itempara22 + 10, MastList.Columns.Count)
                ReDim itemcolhead(itemparameterCount)

                ' The as-on date in ReportFilters(6) goes through attodate when the company date
                ' type is DD_MM_YYYY, and otherwise through CDate with a fixed dd-MM-yyyy format.
                ' Only the label differs; the same raw value is passed to CDate2String in every
                ' query and to the costing calls.
                If Comp_CompanyDateType = DD_MM_YYYY Then
                    Lbl_Header2.Text = "Report Date As On : " & attodate(ReportFilters(6))
                Else
                    Lbl_Header2.Text = "Report Date As On : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
                End If
                ' ONE, SELECTED and CATEGORY all fall to the last case and show ReportFilters(2)
                ' after the Item Name caption.
                If ReportFilters(0) = "ALL" Then
                    Lbl_Header4.Text = "All Items"
                ElseIf ReportFilters(0) = "GROUP" Then
                    Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
                Else
                    Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
                End If
                ' The MC scope label follows the same pattern: ONE and SELECTED both fall to the
                ' last case and show ReportFilters(5).
                If ReportFilters(3) = "ALL" Then
                    Lbl_Header5.Text = "All MCs"
                ElseIf ReportFilters(3) = "GROUP" Then
                    Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
                Else
                    Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
                End If
                Dim cond1, cond2, cond4, cond5, cond6 As String
                ' c is the running quantity of one parameter row. It is reset for each combination
                ' and written under Total Qty.
                Dim c As Double
                Dim strItemQuery As String
                cond1 = ""
                cond2 = ""
                cond4 = ""
                cond5 = ""
                cond6 = ""
                c = 0
                ' The item query returns one row per itemcode, or per itemcode and mastercode1
                ' when f15 is set. Subqueries against master1 and itemparameterdetails supply the
                ' item name, its unit and the closing quantity.
                strItemQuery = "select itemcode,(select name from master1 as m where m.code=itemparameterdetails.itemcode)as Iname" & f15 & ""
                ' The unit takes the first v1 value on the item's master1 row as a master code and
                ' returns the name of that master.
                strItemQuery = strItemQuery & ",(select name from master1 as m where m.code in(select top 1 v1 from master1 as m where m.code=itemparameterdetails.itemcode))as unit,"
                ' clqty is a correlated sum over the item's rows up to the as-on date, with the
                ' same vchtype, adjrectype and rectype exclusions as the outer query. "ip." &
                ' vouchertype yields "ip.vchtype not in(...)", and mc2, when set, limits the sum
                ' to the outer row's MC.
                strItemQuery = strItemQuery & "(select sum(mainqty) from itemparameterdetails as ip where ip." & vouchertype & " " & mc2 & " and  ip.adjrectype not in (25,8)  and ip.rectype <> 16 and ip.itemcode=itemparameterdetails.itemcode "
                strItemQuery = strItemQuery & "and ip.vchdate<=" & CDate2String(ReportFilters(6)) & "" & ")as clqty"
                ' The outer where clause decides which items appear at all. An item with no row
                ' passing these exclusions on or before the date produces no Itemrs row and no
                ' lines in the report.
                strItemQuery = strItemQuery & " from itemparameterdetails where " & vouchertype & " and  adjrectype not in (25,8) and rectype<>16 "
                strItemQuery = strItemQuery & " and vchdate<=" & CDate2String(ReportFilters(6)) & "" & ""

                If ReportFilters(0) = "ALL" Then
                    strItemQuery = strItemQuery & "" & ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' GROUP expands the group name to codes through GetItemGrpCodes. Its text is
                    ' placed directly before -1, so the IN list is valid only if that text is
                    ' empty or ends with a comma; -1 keeps the list from being empty.
                    strItemQuery = strItemQuery & " and  itemcode in (select code from master1 where parentgrp in (" & GetItemGrpCodes(ReportFilters(1)) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    ' ONE keeps a single item code, looked up from the name in ReportFilters(2) as
                    ' master type 6.
                    strItemQuery = strItemQuery & " and itemcode = " & ap.MasterName2Code(ReportFilters(2), 6) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' TempSelectedItem is spliced into the IN list as it stands, so it must
                    ' already be a comma-separated list of item codes.
                    strItemQuery = strItemQuery & " and itemcode in ( " & TempSelectedItem & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' CATEGORY keeps items listed in mastercategory under the category named in
                    ' ReportFilters(2), looked up as master type 121.
                    strItemQuery = strItemQuery & " and itemcode in(select mastercode from mastercategory where catecode in (" & ap.MasterName2Code(ReportFilters(2), 121) & "))"
                End If
                If ReportFilters(3) = "ALL" Then
                    strItemQuery = strItemQuery & "" & ""
                ElseIf ReportFilters(3) = "GROUP" Then
                    ' mastertype=11 limits the MC lookups to that master type. GetMcGrpCodes has
                    ' the same rule as the item group helper: its text must be empty or end with a
                    ' comma before -1.
                    strItemQuery = strItemQuery & " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & GetMcGrpCodes(ReportFilters(4)) & "-1))"
                ElseIf ReportFilters(3) = "ONE" Then
                    ' The MC name is matched against both name and alias. Each single quote is
                    ' doubled, so A'B becomes 'A''B' inside the literal.
                    strItemQuery = "" & strItemQuery & " and mastercode1 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') )"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    ' TempSelectedMC is spliced in as it stands and must already be a
                    ' comma-separated list of MC codes.
                    strItemQuery = strItemQuery & " and  mastercode1 in (" & TempSelectedMC & ")"
                End If
                ' Under ALL, grouping by itemcode alone merges all of an item's MCs into one row.
                ' With f15, an item held in two MCs returns two rows, and the iid test below
                ' treats them as repeats only when they arrive one after the other.
                strItemQuery = strItemQuery & " group by itemcode" & f15 & ""
                Dim matchn As Integer = 0
                Dim Itemrs As New ADODB.Recordset
                Itemrs = RunSqlQueryReturn(strItemQuery, 1)
                ' iid holds the previous row's itemcode. Starting at -1 sends the first row into
                ' the full branch unless an itemcode is itself -1.
                Dim iid As Long = -1

                Do While Itemrs.EOF = False
                    ' Cells 0 to 11 are blanked for each item row. Higher cells are cleared by the
                    ' loops at the start of each parameter row.
                    itemcolhead(0) = ""
                    itemcolhead(1) = ""
                    itemcolhead(2) = ""
                    itemcolhead(3) = ""
                    itemcolhead(4) = ""
                    itemcolhead(5) = ""
                    itemcolhead(6) = ""
                    itemcolhead(7) = ""
                    itemcolhead(8) = ""
                    itemcolhead(9) = ""
                    itemcolhead(10) = ""
                    itemcolhead(11) = ""

                    i = 0
                    c22 = 0
                    ' amt is fetched for every item row, using the MC variant only when
                    ' mastercode1 is in the query, but it is written and totalled only on the
                    ' first row of each itemcode.
                    If ReportFilters(3) <> "ALL" Then
                        amt = ap.ItemCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6))
                    Else
                        amt = ap.ItemCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6))
                    End If
                    ' Only the first row of a run with the same itemcode writes the name, closing
                    ' quantity, amount and unit and adds them to the footer. A following row of
                    ' the same item, for example itemcode 50 under MC 7 straight after itemcode 50
                    ' under MC 3, gets blanks there, so its clqty and amt are neither shown nor
                    ' totalled.
                    If iid <> Itemrs.Fields("itemcode").Value Then
                        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                            ' i walks the buffer left to right in header order, and each optional
                            ' cell is written only under the same test that added its column.
                            itemcolhead(i) = Itemrs.Fields("Iname").Value
                            i = i + 1
                        End If
                        itemcolhead(i) = FormatDecimal(Itemrs.Fields("clqty").Value, 2)
                        ' A blank footer cell starts at 0, and the formatted sum is stored back as
                        ' text. Blank plus 12.5 gives 12.50, and a later 7.25 makes it 19.75.
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + CDbl(Itemrs.Fields("clqty").Value), 2)
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            itemcolhead(i) = FormatDecimal(amt, 2)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + amt, 2)
                            i = i + 1
                        End If
                        itemcolhead(i) = Itemrs.Fields("unit").Value
                        i = i + 1
                        matchn = i
                    Else
                        ' The blank branch steps i over the same cells under the same tests, so
                        ' matchn is equal on both paths and the parameter cells start in the same
                        ' column.
                        If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                            itemcolhead(i) = ""
                            i = i + 1
                        End If
                        itemcolhead(i) = ""
                        i = i + 1
                        If ReportFilters(10) = "Y" Then
                            itemcolhead(i) = ""
                            i = i + 1
                        End If
                        itemcolhead(i) = ""
                        i = i + 1
                        matchn = i
                    End If

                    ' iid is updated only after the test above, so the next item row is compared
                    ' with this one.
                    iid = Itemrs.Fields("itemcode").Value
                    ' One parameter: no fixed cells are written, and each combination of the
                    ' item's para2 to para5 values gets its own line with its quantities spread
                    ' over the para1 columns. Such lines carry no text naming the combination, so
                    ' an item's lines differ only in their numbers.
                    If udtInvParameterDet.NumberofParameter = 1 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 2 Or ReportFilters(7) = 3 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para1 from itemparameterdetails group by para1"
                        ' Only the combination list is limited to this item and is not filtered by
                        ' voucher, MC or date. A combination whose rows are all excluded still
                        ' gets a line, with blank split cells and 0.00 totals.
                        strquery2 = "select para2,para3,para4,para5 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para2,para3,para4,para5"
                        Dim rs2 As New ADODB.Recordset
                        Dim rs3 As New ADODB.Recordset
                        rs2 = RunSqlQueryReturn(strquery1, 1)
                        rs3 = RunSqlQueryReturn(strquery2, 1)
                        ' noofpara relies on RecordCount giving the real number of rows, which
                        ' depends on the cursor that RunSqlQueryReturn opens for argument 1.
                        noofpara = rs2.RecordCount
                        ' ReDim gives noofpara + 1 slots, one more than the distinct values, and
                        ' the last slot stays unset. itempara1 ends as the count actually filled,
                        ' and that count, not the array length, places Total Qty.
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        ' itempara is rebuilt from the same query text as the header columns, so
                        ' slot m names the m-th split column as long as both runs return the
                        ' values in the same order. It is refilled for every item although its
                        ' contents do not depend on the item.
                        Do While rs2.EOF = False
                            If stritempara2 <> rs2.Fields("para1").Value Then
                                itempara(itempara1) = rs2.Fields("para1").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs2.Fields("para1").Value
                            rs2.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        ' Each rs3 row, one combination of the item's non-split values, becomes
                        ' one line in the list.
                        Do While rs3.EOF = False
                            i = matchn
                            j = 0
                            ' The first parameter row of an item keeps the leading cells written
                            ' above and clears only from matchn on. Later rows clear from 0, so
                            ' the item's name, quantity, amount and unit appear once, on its first
                            ' line. For example, with matchn 4, the second line starts with four
                            ' blank cells.
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            strQuery11 = "select  para1,para2,para3,para4,para5,sum(mainqty) as qty1 from itemparameterdetails"
                            ' The combination's values are quoted as text literals and pinned
                            ' together with the item and the same exclusions. Grouping by para1 to
                            ' para5 then returns one row per para1 value within the combination,
                            ' and order by sorts those rows by para1.
                            strQuery11 = "" & strQuery11 & " where para2='" & rs3.Fields("para2").Value & "' and para5='" & rs3.Fields("para5").Value & "' and para3='" & rs3.Fields("para3").Value & "' and para4='" & rs3.Fields("para4").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & " "
                            strQuery11 = strQuery11 & " group by para1,para2,para3,para4,para5 order by para1,para2,para3,para4,para5"
                            c = 0
                            c22 = 0
                            ' splitStart is the column of the first split value. With no fixed
                            ' cells in this branch it equals matchn.
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    If itempara(m) = rs11.Fields("para1").Value Then
                                        ' For example, if itempara holds A, B and C, an rs11 row
                                        ' with para1 B and qty1 12.5 matches at m = 1. Cell
                                        ' splitStart + 1 gets 12.50, c grows by 12.5, and the
                                        ' footer for that column grows by the same amount.
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    ' The costing value is summed per rs11 row, and this branch
                                    ' passes only para1 and para2 although the query returns all
                                    ' five parameters.
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            ' i jumps past every split column, whether filled or not. splitStart 4
                            ' with three distinct values puts Total Qty. at 7 and the costing sum
                            ' at 8.
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                ' c is the sum of every split cell written in this row, so Total
                                ' Qty. equals the row's split cells added together.
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            ' The ListViewItem takes the array's current strings, with the first
                            ' as item text and the rest as subitems. Reusing itemcolhead for the
                            ' next line therefore leaves this one unchanged.
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            ' From here on, later lines of the same item clear the whole buffer,
                            ' leading cells included.
                            n = 1
                            rs3.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 2 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 3 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                        ' Two parameters, split on para1: each para2 value that the item has
                        ' becomes one line, with its name in the single fixed cell and its
                        ' quantities spread over the para1 columns.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para1 from itemparameterdetails group by para1"
                        ' Only the fixed parameter's values are limited to this item. A line
                        ' appears only for para2 values the item uses, while the split columns
                        ' still cover every para1 value in the table.
                        strquery2 = "select para2 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para2"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        ' As in the other branches, the split list is sized from RecordCount and
                        ' filled from the same para1 query that built the headers.
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para1").Value Then
                                itempara(itempara1) = rs1.Fields("para1").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para1").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            ' The fixed cell shows the parameter's name from
                            ' MasterParameterCode2Name, while the query below filters on the raw
                            ' stored value quoted as text.
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,sum(mainqty) as qty1 from itemparameterdetails"
                            ' The where clause pins para2 and the item and repeats the voucher,
                            ' adjrectype and rectype exclusions of the item query, so these
                            ' quantities add up from the same rows as clqty.
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            ' The date limit matches clqty's, so a line's Total Qty. counts only
                            ' movements on or before the as-on date.
                            strQuery11 = "" & strQuery11 & "  and vchdate<=" & CDate2String(ReportFilters(6)) & ""
                            strQuery11 = strQuery11 & "  group by para1,para2 order by para1,para2"
                            c = 0
                            c22 = 0
                            ' splitStart sits one cell after matchn here, past the single fixed
                            ' cell. With matchn 4, the fixed name is at 4 and the split values
                            ' start at 5.
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' itempara holds every distinct split value in header order, so
                                    ' an rs11 row matches at most one of its filled slots. Each
                                    ' match writes its quantity to the cell under that value's
                                    ' header and adds it to this row's total c and to the footer
                                    ' for that cell.
                                    If itempara(m) = rs11.Fields("para1").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value)
                                Else
                                    ' Both costing calls get the item, the as-on date and this
                                    ' row's para1 and para2. The MC variant is used only when
                                    ' mastercode1 is in the item query.
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            ' For example, splitStart 5 with three para1 values puts Total Qty. at
                            ' 8 and the costing sum at 9, matching the ten-column header example
                            ' for this layout.
                            i = splitStart + itempara1
                            ' Both branches write the same two cells, total quantity c and then
                            ' c22, and add both to the footer. c22 is reset for each parameter
                            ' row, so it holds only that row's amount.
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 2 And ReportFilters(7) = 2 Then
                        ' Two parameters, split on para2: each para1 value that the item has
                        ' becomes one line, and quantities are spread over the para2 columns built
                        ' by the matching header branch.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para2 from itemparameterdetails group by para2"
                        ' The item's own para1 values drive the lines here, while the split list
                        ' below comes from every para2 value in the table.
                        strquery2 = "select para1 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        ' The split list comes from para2 here, using the same query text as the
                        ' header branch for this case, so positions line up with those headers.
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para2").Value Then
                                itempara(itempara1) = rs1.Fields("para2").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para2").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            ' The single fixed cell holds the para1 value's name, sitting under
                            ' the p1 header that this case adds before its split columns.
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,sum(mainqty) as qty1 from itemparameterdetails"
                            ' para1 is pinned to this line's value, and group by para1, para2
                            ' returns one row per para2 value for it.
                            strQuery11 = "" & strQuery11 & " where para1='" & rs2.Fields("para1").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & ""
                            strQuery11 = strQuery11 & "  group by para1,para2 order by para1,para2"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching is on para2, the split parameter of this branch, so
                                    ' each quantity lands under its para2 column.
                                    If itempara(m) = rs11.Fields("para2").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    ' The costing calls get both parameter values of the row,
                                    ' para1 and para2, so each row's amount is for exactly one
                                    ' pair.
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 3 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 4 Or ReportFilters(7) = 5) Then
                        ' Three parameters, split on para1: each para2 and para3 combination that
                        ' the item has becomes one line. An item using three such pairs gets three
                        ' lines, whatever the number of para1 columns.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para1 from itemparameterdetails group by para1"
                        ' Only combinations that occur for the item are listed, so two para2
                        ' values and two para3 values give at most four lines, and fewer if some
                        ' pairs never occur.
                        strquery2 = "select para2,para3 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para2,para3"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para1").Value Then
                                itempara(itempara1) = rs1.Fields("para1").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para1").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            ' Two fixed cells are written in header order, para2 then para3, each
                            ' as the name returned by MasterParameterCode2Name.
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,sum(mainqty) as qty1 from itemparameterdetails"
                            ' Both fixed values are pinned, so group by para1, para2, para3 leaves
                            ' one row per para1 value for this pair.
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and para3='" & rs2.Fields("para3").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & " "
                            strQuery11 = strQuery11 & "group by para1,para2,para3 order by para1,para2,para3"
                            c = 0
                            c22 = 0
                            ' splitStart is matchn plus the two fixed cells; with matchn 4 the
                            ' split values start at 6.
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    If itempara(m) = rs11.Fields("para1").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    ' The costing calls get all three parameter values of the row,
                                    ' so the amount matches the same grouping as the quantity.
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 3 And ReportFilters(7) = 2 Then
                        ' Three parameters, split on para2: each para1 and para3 combination of
                        ' the item becomes one line, with para1 and para3 names in the fixed cells
                        ' under the p1 and p3 headers.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para2 from itemparameterdetails group by para2"
                        strquery2 = "select para1,para3 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para3"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para2").Value Then
                                itempara(itempara1) = rs1.Fields("para2").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para2").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            ' Fixed cells follow header order p1 then p3, skipping para2 because
                            ' its values fill the split columns.
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,sum(mainqty) as qty1 from itemparameterdetails"
                            strQuery11 = "" & strQuery11 & " where para1='" & rs2.Fields("para1").Value & "' and para3='" & rs2.Fields("para3").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & " "
                            strQuery11 = strQuery11 & "group by para1,para2,para3 order by para1,para2,para3"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching is on para2, so quantities fall under the para2
                                    ' columns even though rs11 is ordered by para1 first.
                                    If itempara(m) = rs11.Fields("para2").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 3 And ReportFilters(7) = 3 Then
                        ' Three parameters, split on para3: each para1 and para2 combination of
                        ' the item becomes one line, and quantities spread over the para3 columns.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para3 from itemparameterdetails group by para3"
                        strquery2 = "select para1,para2 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para2"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para3").Value Then
                                itempara(itempara1) = rs1.Fields("para3").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para3").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,sum(mainqty) as qty1 from itemparameterdetails"
                            ' Condition order in the where clause has no effect; para1 and para2
                            ' are both pinned, and group by leaves one row per para3 value.
                            strQuery11 = "" & strQuery11 & " where para1='" & rs2.Fields("para1").Value & "' and para2='" & rs2.Fields("para2").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & ""
                            strQuery11 = strQuery11 & "  group by para1,para2,para3 order by para1,para2,para3"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching is on para3, the split parameter here. A row whose
                                    ' para3 is not in the list adds nothing to the cells, to c or
                                    ' to the footer.
                                    If itempara(m) = rs11.Fields("para3").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 4 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0 Or ReportFilters(7) = 5) Then
                        ' Four parameters, split on para1: each combination of para2, para3 and
                        ' para4 that the item has becomes one line, with three fixed name cells
                        ' before the split values.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para1 from itemparameterdetails group by para1"
                        strquery2 = "select para2,para3,para4 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para2,para3,para4"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para1").Value Then
                                itempara(itempara1) = rs1.Fields("para1").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para1").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para4").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,sum(mainqty) as qty1 from itemparameterdetails"
                            ' All three fixed values are pinned as text literals, and group by
                            ' over four columns leaves one row per para1 value.
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and para3='" & rs2.Fields("para3").Value & "' and para4='" & rs2.Fields("para4").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & " "
                            strQuery11 = strQuery11 & " group by para1,para2,para3,para4 order by para1,para2,para3,para4"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    If itempara(m) = rs11.Fields("para1").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    ' The costing calls get all four parameter values, so each
                                    ' added amount belongs to one full combination.
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 2 Then
                        ' Four parameters, split on para2: lines come from the item's para1, para3
                        ' and para4 combinations, and the fixed cells follow header order p1, p3,
                        ' p4.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para2 from itemparameterdetails group by para2"
                        strquery2 = "select para1,para3,para4 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para3,para4"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para2").Value Then
                                itempara(itempara1) = rs1.Fields("para2").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para2").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para4").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,sum(mainqty) as qty1 from itemparameterdetails"
                            strQuery11 = "" & strQuery11 & " where para1='" & rs2.Fields("para1").Value & "' and para3='" & rs2.Fields("para3").Value & "' and para4='" & rs2.Fields("para4").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & " "
                            strQuery11 = strQuery11 & "group by para1,para2,para3,para4 order by para1,para2,para3,para4"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching on para2 places each quantity under its para2
                                    ' column. splitStart is matchn plus three, so with matchn 4
                                    ' the split values start at 7.
                                    If itempara(m) = rs11.Fields("para2").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 3 Then
                        ' Four parameters, split on para3: lines come from the item's para1, para2
                        ' and para4 combinations, and the fixed cells follow header order p1, p2,
                        ' p4.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para3 from itemparameterdetails group by para3"
                        strquery2 = "select para1,para2,para4 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para2,para4"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para3").Value Then
                                itempara(itempara1) = rs1.Fields("para3").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para3").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para4").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,sum(mainqty) as qty1 from itemparameterdetails"
                            ' The conditions list para2 before para1; the order has no effect on
                            ' which rows are summed.
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and para1='" & rs2.Fields("para1").Value & "' and para4='" & rs2.Fields("para4").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & " "
                            strQuery11 = strQuery11 & " group by para1,para2,para3,para4 order by para1,para2,para3,para4"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching is on para3 here, so the third parameter's values
                                    ' decide the column each quantity lands in.
                                    If itempara(m) = rs11.Fields("para3").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 4 And ReportFilters(7) = 4 Then
                        ' Four parameters, split on para4: lines come from the item's para1, para2
                        ' and para3 combinations, and the quantities spread over the para4
                        ' columns.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para4 from itemparameterdetails group by para4"
                        strquery2 = "select para1,para2,para3 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para2,para3"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para4").Value Then
                                itempara(itempara1) = rs1.Fields("para4").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para4").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,sum(mainqty) as qty1 from itemparameterdetails"
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and para3='" & rs2.Fields("para3").Value & "' and para1='" & rs2.Fields("para1").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & ""
                            strQuery11 = strQuery11 & "  group by para1,para2,para3,para4 order by para1,para2,para3,para4"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching on para4 uses the list built from the para4 query
                                    ' above, in the same order as the p4 headers.
                                    If itempara(m) = rs11.Fields("para4").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 5 And (ReportFilters(7) = 1 Or ReportFilters(7) = 0) Then
                        ' Five parameters, split on para1: each combination of para2 to para5 that
                        ' the item has becomes one line, with four fixed name cells before the
                        ' split values.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para1 from itemparameterdetails group by para1"
                        strquery2 = "select para2,para3,para4,para5 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para2,para3,para4,para5"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para1").Value Then
                                itempara(itempara1) = rs1.Fields("para1").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para1").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para4").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para5").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,para5,sum(mainqty) as qty1 from itemparameterdetails"
                            ' Four values are pinned here, so group by over all five columns
                            ' leaves one row per para1 value within the combination.
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and para3='" & rs2.Fields("para3").Value & "' and para4='" & rs2.Fields("para4").Value & "' and para5='" & rs2.Fields("para5").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & ""
                            strQuery11 = strQuery11 & "  group by para1,para2,para3,para4,para5 order by para1,para2,para3,para4,para5"
                            c = 0
                            c22 = 0
                            ' splitStart is matchn plus four fixed cells; with matchn 4 the split
                            ' values start at 8, matching the five-parameter header layout.
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    If itempara(m) = rs11.Fields("para1").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    ' The costing calls get all five parameter values of the row,
                                    ' the widest form used in this method.
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 2 Then
                        ' Five parameters, split on para2: lines come from the item's para1,
                        ' para3, para4 and para5 combinations, and the fixed cells follow header
                        ' order p1, p3, p4, p5.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para2 from itemparameterdetails group by para2"
                        strquery2 = "select para1,para3,para4,para5 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para3,para4,para5"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para2").Value Then
                                itempara(itempara1) = rs1.Fields("para2").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para2").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para4").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para5").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,para5,sum(mainqty) as qty1 from itemparameterdetails"
                            strQuery11 = "" & strQuery11 & " where para1='" & rs2.Fields("para1").Value & "' and para3='" & rs2.Fields("para3").Value & "' and para4='" & rs2.Fields("para4").Value & "' and para5='" & rs2.Fields("para5").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & " "
                            strQuery11 = strQuery11 & " group by para1,para2,para3,para4,para5 order by para1,para2,para3,para4,para5"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching is on para2, the only parameter not pinned in the
                                    ' where clause above.
                                    If itempara(m) = rs11.Fields("para2").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 3 Then
                        ' Five parameters, split on para3: lines come from the item's para1,
                        ' para2, para4 and para5 combinations, and the fixed cells follow header
                        ' order p1, p2, p4, p5.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para3 from itemparameterdetails group by para3"
                        strquery2 = "select para1,para2,para4,para5 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para2,para4,para5"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para3").Value Then
                                itempara(itempara1) = rs1.Fields("para3").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para3").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para4").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para5").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,para5,sum(mainqty) as qty1 from itemparameterdetails"
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and para1='" & rs2.Fields("para1").Value & "' and para4='" & rs2.Fields("para4").Value & "' and para5='" & rs2.Fields("para5").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & ""
                            strQuery11 = strQuery11 & " group by para1,para2,para3,para4,para5 order by para1,para2,para3,para4,para5"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching is on para3, the only parameter left free by the
                                    ' where clause, so each rs11 row feeds exactly one para3
                                    ' column.
                                    If itempara(m) = rs11.Fields("para3").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 4 Then
                        ' Five parameters, split on para4: lines come from the item's para1,
                        ' para2, para3 and para5 combinations, and the fixed cells follow header
                        ' order p1, p2, p3, p5.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para4 from itemparameterdetails group by para4"
                        strquery2 = "select para1,para2,para3,para5 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para2,para3,para5"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para4").Value Then
                                itempara(itempara1) = rs1.Fields("para4").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para4").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para5").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,para5,sum(mainqty) as qty1 from itemparameterdetails"
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and para3='" & rs2.Fields("para3").Value & "' and para1='" & rs2.Fields("para1").Value & "' and para5='" & rs2.Fields("para5").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = "" & strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & ""
                            strQuery11 = strQuery11 & "  group by para1,para2,para3,para4,para5 order by para1,para2,para3,para4,para5"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching is on para4. The list was built from the para4
                                    ' query, so index m lines up with the m-th p4 header.
                                    If itempara(m) = rs11.Fields("para4").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop

                    ElseIf udtInvParameterDet.NumberofParameter = 5 And ReportFilters(7) = 5 Then
                        ' Five parameters, split on para5: lines come from the item's para1 to
                        ' para4 combinations, and quantities spread over the para5 columns after
                        ' four fixed cells.
                        Dim strquery1, strquery2 As String
                        strquery1 = "select para5 from itemparameterdetails group by para5"
                        strquery2 = "select para1,para2,para3,para4 from itemparameterdetails where itemcode=" & Itemrs.Fields("itemcode").Value & " group by para1,para2,para3,para4"
                        Dim rs1 As New ADODB.Recordset
                        Dim rs2 As New ADODB.Recordset
                        rs1 = RunSqlQueryReturn(strquery1, 1)
                        rs2 = RunSqlQueryReturn(strquery2, 1)
                        noofpara = rs1.RecordCount
                        ReDim itempara(noofpara)
                        itempara1 = 0
                        stritempara2 = "9999999999999999999999"
                        Do While rs1.EOF = False
                            If stritempara2 <> rs1.Fields("para5").Value Then
                                itempara(itempara1) = rs1.Fields("para5").Value
                                itempara1 = itempara1 + 1
                            End If
                            stritempara2 = rs1.Fields("para5").Value
                            rs1.MoveNext()
                        Loop

                        Dim j As Integer
                        Dim strQuery11 As String
                        Dim n As Integer = 0
                        Do While rs2.EOF = False
                            i = matchn
                            j = 0
                            If n = 0 Then
                                For j = i To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            Else
                                For j = 0 To MastList.Columns.Count
                                    itemcolhead(j) = ""
                                Next
                            End If
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para1").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para2").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para3").Value)
                            i = i + 1
                            itemcolhead(i) = ap.MasterParameterCode2Name(rs2.Fields("para4").Value)
                            i = i + 1
                            strQuery11 = "select  para1,para2,para3,para4,para5,sum(mainqty) as qty1 from itemparameterdetails"
                            strQuery11 = "" & strQuery11 & " where para2='" & rs2.Fields("para2").Value & "' and para3='" & rs2.Fields("para3").Value & "' and para4='" & rs2.Fields("para4").Value & "' and para1='" & rs2.Fields("para1").Value & "' and itemcode=" & Itemrs.Fields("itemcode").Value & " and " & vouchertype & " and adjrectype not in (25,8) and rectype<>16 "
                            If ReportFilters(3) <> "ALL" Then
                                strQuery11 = strQuery11 & " and mastercode1=" & Itemrs.Fields("mastercode1").Value & " "
                            End If
                            strQuery11 = strQuery11 & " and vchdate<=" & CDate2String(ReportFilters(6)) & " "
                            strQuery11 = strQuery11 & " group by para1,para2,para3,para4,para5 order by para1,para2,para3,para4,para5"
                            c = 0
                            c22 = 0
                            Dim splitStart As Integer = i
                            Dim rs11 As New ADODB.Recordset
                            rs11 = RunSqlQueryReturn(strQuery11, 1)
                            Do While rs11.EOF = False
                                For m As Integer = 0 To itempara.Length - 1
                                    ' Matching is on para5, the last parameter and the only one
                                    ' not pinned here.
                                    If itempara(m) = rs11.Fields("para5").Value Then
                                        itemcolhead(splitStart + m) = FormatDecimal(rs11.Fields("qty1").Value, 2)
                                        c = c + rs11.Fields("qty1").Value
                                        If Len(Trim(Throw_Total_Footer(splitStart + m))) = 0 Then
                                            Throw_Total_Footer(splitStart + m) = 0
                                        End If
                                        Throw_Total_Footer(splitStart + m) = FormatDecimal(Throw_Total_Footer(splitStart + m) + CDbl(rs11.Fields("qty1").Value), 2)
                                    End If
                                Next
                                If ReportFilters(3) <> "ALL" Then
                                    c22 = c22 + ap.ItemParamCostingValue(Itemrs.Fields("itemcode").Value, Itemrs.Fields("mastercode1").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                Else
                                    c22 = c22 + ap.ItemParamCostingValueWithoutMC(Itemrs.Fields("itemcode").Value, ReportFilters(6), 0, rs11.Fields("para1").Value, rs11.Fields("para2").Value, rs11.Fields("para3").Value, rs11.Fields("para4").Value, rs11.Fields("para5").Value)
                                End If
                                rs11.MoveNext()
                            Loop
                            i = splitStart + itempara1
                            If ReportFilters(10) = "Y" Then
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            Else
                                itemcolhead(i) = FormatDecimal(c, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c, 2)
                                i = i + 1
                                itemcolhead(i) = FormatDecimal(c22, 2)
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + c22, 2)
                                i = i + 1
                            End If
                            Dim lvl As New ListViewItem(itemcolhead)
                            MastList.Items.Add(lvl)
                            n = 1
                            rs2.MoveNext()
                        Loop
                    End If
                    ' The next item row is fetched only after every combination line of this one
                    ' has been added, so an item's lines stay together under its first line.
                    Itemrs.MoveNext()
                Loop
                ' Itemrs is closed at the end of each config pass. The next pass builds and runs
                ' the item query again, so a second config row lists every item a second time
                ' under its own headers.
                Itemrs.Close()
                ' The next config row starts another pass that appends more columns after the
                ' Total columns of this one.
                rs.MoveNext()
            Loop
            rs.Close()

            ' Details view is needed for the columns and subitems to show. Grid lines and full-row
            ' selection are display settings applied after all rows are in.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' configlistview gets the report key ClAutoConfigured together with the finished list,
            ' once every column and row exists.
            configlistview("ClAutoConfigured", MastList)
            ' This is the same end state as the refresh path: both flags set, progress bar hidden
            ' and pending messages handled.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
