' Builds the pending job work out report for one party, one item and one job reference, and fills
' the passed ListView with one row per query record. The column layout depends on the unit mode in
' ReportFilters(6) and on the price switch in ReportFilters(7). The SQL is a UNION ALL of two
' SELECTs: the first returns method 1 records, which fill the Ord. columns, and the second returns
' method 2 records, which fill the Adj. and Pending columns. The source table is vchjobdetails
' when ReportFilters(15) is "Raw Material" and vchitemref otherwise, and aliases give both sources
' the same field names for the row loop. Column totals go into the caller's Throw_Total_Footer at
' the column's own index, and AppGlobals.reportAbort both cancels and ends a run.
Imports ADODB
Partial Public Class MixReport2


    ''' <summary>
    ''' ReportFilters is read by position: 0 is the party name, 1 the job reference, 2 the item
    ''' name, 3 and 4 the date range, 5 chooses "Due" date filtering or voucher date filtering, 6
    ''' the unit mode ("All", "Main", "Alternate", "Sub"), 7 "Y" to add price and amount columns, 8
    ''' the numeric reference code, 10 to 14 the five parameter filters and 15 the source selector.
    ''' ReportReload is passed by reference and, together with RefreshReport, decides whether this
    ''' call loads or cancels.
    ''' </summary>
    Public Sub loadPendingJobWorkOutPartywiseOrderParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' VchType is a fixed comma list pasted into SQL IN clauses. It limits which voucher types
        ' the first SELECT returns and which records feed every ordered-total subquery, including
        ' the tl* columns of the second SELECT, so editing it changes both halves at once.
        Dim VchType As String = ""
        ' BldCls receives the configuration of the selected item's parameter group. Only its
        ' ParameterConfigType is read, and that value decides whether parameter names are looked
        ' up with -1 as the group argument or with the item's own group code.
        Dim BldCls As MasterConfig.udtMasterItemGrp
        Dim ParameterCode1 As Long
        Dim Sql1 As String
        Dim PCode As Integer
        ' PCodefoot holds the parameter group code of the selected item and is passed to
        ' MasterParaName2Code only when ParameterConfigType is not 0. It is recomputed from the
        ' item name inside each of the four parameter-filter blocks below.
        Dim PCodefoot As Long
        Dim itm As ListViewItem

        ' With RefreshReport checked and ReportReload already True, this call runs no query. It
        ' raises reportAbort so that a row loop still in progress stops at its next record check,
        ' hides the progress bar and lets pending window messages run. The shared code after the
        ' outer End If then sets the same flags again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload before building means that, while RefreshReport stays checked,
            ' the next call takes the cancel branch above instead of starting a second load.
            ReportReload = True
            VchType = "11,4,13,39"
            LableHading.Text = "Pending Job Work Out Party wise Order Parameter details"
            ' Items and columns are both cleared because the layout is rebuilt from index 0 below.
            ' The cell arrays and the footer indexes used in the row loop assume exactly this
            ' fresh layout.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' loadHeadings2 receives the header and footer labels together with
            ' Throw_Total_Footer. This method never clears the footer array itself; a footer cell
            ' is only set to 0 when it is blank just before a value is added to it.
            loadHeadings2(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Call loadHeadings2(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The item name in ReportFilters(2) is turned into a master code of type 6, then into
            ' its parameter group code, and that group's configuration is loaded. The same
            ' name-to-code lookup is repeated later for the SQL item filter and for PCodefoot.
            BldCls = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0)))

            ' Indexes 0 to 5 are shared by every layout and are filled in this same order by both
            ' branches of the row loop: reference number, date, due date, voucher number, voucher
            ' short type and item name.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' In "All" mode the main, alternate and sub units each get a block of unit, ordered,
            ' adjusted and pending columns, each block followed by a price column when
            ' ReportFilters(7) is "Y", plus one Amount column at the end. With prices that is 6 +
            ' 3 × 5 + 1 = 22 columns, indexes 0 to 21; without prices it is 6 + 3 × 4 = 18. The
            ' row loop advances tmpsel in exactly this order, so any change here must be mirrored
            ' there and in the footer indexes.
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any other unit mode gets a single block: unit, ordered, adjusted and pending at
                ' indexes 6 to 9, plus price at 10 and amount at 11 when prices are on. That gives
                ' 10 or 12 columns.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Header3 shows the five parameter filter values from ReportFilters(10) to (14) as
            ' turned into names by MasterParameterCode2Name. The same five values are matched
            ' later against para1 to para5 in the SQL.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & _
                        MasterData.MasterParameterCode2Name(ReportFilters(11)) & ",Para 3 : " & _
                        MasterData.MasterParameterCode2Name(ReportFilters(12)) & ",Para 4 : " & _
                        MasterData.MasterParameterCode2Name(ReportFilters(13)) & ",Para 5 : " & _
                        MasterData.MasterParameterCode2Name(ReportFilters(14))

            ' The period heading and every date shown in the loop follow one rule: ConvDatecToM
            ' when the company date type equals cs_Company_Date_Type_AD, otherwise a dd-MM-yyyy
            ' format. Changing one place without the others makes headings and rows disagree.
            If AppGlobals.Comp_CompanyDateType = cs_Company_Date_Type_AD Then
                Lbl_Header2.Text = "From : " & ConvDatecToM(CDate(ReportFilters(3))) & " To : " & ConvDatecToM(CDate(ReportFilters(4)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            Lbl_Header4.Text = "Party Name : " & ReportFilters(0)

            ' ThroughtQty holds one list row as strings, one cell per column index. Its 41 slots
            ' cover the widest layout of 22 columns, and the whole array, unused tail included, is
            ' handed to the ListViewItem constructor.
            Dim ThroughtQty(40) As String
            Dim tmpsel As Integer
            Dim VchSql, ParaSql As String
            ' RefCode goes through CLng before it is pasted into SQL, so a non-numeric
            ' ReportFilters(8) raises a conversion error here instead of reaching the query. JobId
            ' is used as a quoted literal, so its single quotes are doubled to keep the literal
            ' closed.
            Dim RefCode As Long = CLng(ReportFilters(8))
            Dim JobId As String = Replace(ReportFilters(1), "'", "''")
            ParameterCode1 = -1
            ParaSql = ""
            ' VchSql is a fragment appended inside the total subqueries aliased ip. It limits them
            ' to the same inclusive date window as the outer query, on due date or voucher date
            ' according to ReportFilters(5), and ties them to the outer row's five parameter
            ' values. Because it names vchjobdetails directly, the vchitemref path has to rewrite
            ' that prefix and the due-date column before reusing it.
            If ReportFilters(5) = "Due" Then
                VchSql = " and ip.duedated>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            Else
                VchSql = " and ip.dated>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            End If
            '==================================================================================================
            If ReportFilters(15) = "Raw Material" Then

                'Job work Issue get voucher
                Sql1 = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname," & _
                "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"


                ' First SELECT, method 1 records. Each quantity total sums all method 1 records
                ' with the same item, parameters, reference code, date window and voucher types,
                ' and it is not tied to the outer vchcode. Two method 1 vouchers for the same item
                ' and parameter set therefore both show the combined figure. The tl* and p*
                ' columns are emitted as 0 only so that this half has the same columns in the same
                ' positions as the second SELECT, which UNION ALL requires.
                If ReportFilters(6) = "All" Then
                    Sql1 = Sql1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"

                    ' Unit names come from the item's master record with mastertype 6. Its v1, v4
                    ' and v8 fields hold master codes whose names become the main, alternate and
                    ' sub unit labels. When no name is found the field is NULL, and the loop then
                    ' leaves that cell blank.
                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                    ' In this source the fields map as follows: v3 gives the main quantity, v8 the
                    ' alternate, v13 the sub quantity and v15 the amount. The single-unit branches
                    ' reuse this mapping under the generic aliases qty1, tlqty1, pqty1 and unit.
                    Sql1 = Sql1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"

                    ' The alternate unit label follows the item master's v4 field, the same way
                    ' the main unit follows v1.
                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                    Sql1 = Sql1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters(6) = "Main" Then

                    ' For a single unit mode only one quantity triple and one unit name are
                    ' selected, under generic aliases. The row loop can then read qty1 and unit
                    ' whichever unit was chosen.
                    Sql1 = Sql1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                ElseIf ReportFilters(6) = "Alternate" Then

                    Sql1 = Sql1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                ElseIf ReportFilters(6) = "Sub" Then

                    Sql1 = Sql1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                End If

                ' amt feeds the price and Amount cells of method 1 rows and is summed like the
                ' quantities, across vouchers. tlamt is a 0 placeholder here and only carries a
                ' value in the second SELECT.
                Sql1 = Sql1 & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                " " & VchSql & " " & _
                " and ip.vchtype<>0    " & _
                " and ip.refcode=" & RefCode & " " & _
                " and ip.method=1) as amt,0 as tlamt"


                ' The outer filter of this half keeps method 1 records of the listed voucher types
                ' whose due date or voucher date, according to ReportFilters(5), lies inside the
                ' inclusive range. The range dates go through ConvDateMtoC before they are
                ' inlined.
                If ReportFilters(5) = "Due" Then
                    Sql1 = Sql1 & "  from vchjobdetails where  method=1 and rectype in(" & 801 & "," & 800 & ")  and vchtype in(" & VchType & ")  and duedated>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & ""
                    Sql1 = Sql1 & "  and duedated<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & ""
                    Sql1 = Sql1 & ""
                Else
                    Sql1 = Sql1 & "  from vchjobdetails where  method=1 and rectype in(" & 801 & "," & 800 & ")  and vchtype in(" & VchType & ")  and dated>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & ""
                    Sql1 = Sql1 & "  and dated<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & ""
                    Sql1 = Sql1 & ""
                End If
                ' The item and party names are turned into master codes (type 6 for the item, type
                ' 2 for the party) while the query is built, and those codes are inlined as
                ' numbers.
                Sql1 = Sql1 & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
                Sql1 = Sql1 & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""

                ' The job reference and the reference code pin the records to one job. The rectype
                ' condition repeats the one already in the outer filter.
                Sql1 = Sql1 & " and jobid = '" & JobId & "' and refcode = " & RefCode & "  and rectype in(" & 801 & "," & 800 & ")"

                ' The tran1 condition narrows only this first SELECT: its vouchers must have
                ' matissrectype 4 or 3, or 12 together with type 11. The second SELECT has no such
                ' condition.
                Sql1 = Sql1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3) or (t.matissrectype=12 and t.type=11))"
                ' Each non-empty parameter filter is looked up with MasterParaName2Code, using -1
                ' as the group argument when ParameterConfigType is 0. A result of 0 compares the
                ' para column with the typed text, with its quotes doubled. Any other result
                ' compares the column with the text "@#@#@#" followed by the code. Empty filters
                ' add no condition, so with all five empty ParaSql stays empty.
                If BldCls.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para1 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para2 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(12) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para3 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para4 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(14) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para5 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                Else
                    ' These are the same five lookups, but with PCodefoot, the selected item's
                    ' parameter group code, as the group argument. For example, if
                    ' ReportFilters(11) is "Red" and resolves to 57, the block adds " and para2 =
                    ' '@#@#@#57'"; if it returns 0, the block adds " and para2 = 'Red'".
                    PCodefoot = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                    If ReportFilters(10) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para1 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para2 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(12) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, PCodefoot)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para3 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, PCodefoot)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para4 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(14) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para5 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                End If
                ' ParaSql is appended before GROUP BY so that the parameter conditions filter the
                ' outer records. Grouping leaves one row for each distinct combination of voucher,
                ' dates, job, item, party and parameter set. The subqueries still work per group
                ' because they are correlated only on item and parameter columns that are in the
                ' GROUP BY.
                Sql1 = Sql1 & ParaSql & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
                ' UNION ALL keeps both halves without removing duplicates. The ORDER BY written
                ' after the second half sorts the combined result, and that is what places method
                ' 1 rows before method 2 rows for the same date and job.
                Sql1 = Sql1 & " union all "
                ' Second SELECT, method 2 records. Its leading columns match the first half's list
                ' position for position.
                Sql1 = Sql1 & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname," & _
                "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"

                ' For each unit, method 2 rows get three figures. The first is the negated sum of
                ' method 2 quantities on this same voucher, which the loop shows as the adjusted
                ' quantity. The second is the total of method 1 quantities for the whole job,
                ' which seeds the pending balance and divides the rate. The third sums this
                ' voucher over every method.
                If ReportFilters(6) = "All" Then
                    Sql1 = Sql1 & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as mqty1,"

                    ' tlmqty1 uses the same conditions as mqty1 in the first half, so every method
                    ' 2 row carries the full method 1 quantity for the item, parameters and job,
                    ' whichever voucher it comes from.
                    Sql1 = Sql1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlmqty1,"

                    ' This total has no method condition, so it adds method 1 and method 2 records
                    ' of this voucher together.
                    Sql1 = Sql1 & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as pmqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                    ' The alternate unit uses the same three totals over v8, in the same order, so
                    ' that positions stay aligned with the first half.
                    Sql1 = Sql1 & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as aqty1,"

                    Sql1 = Sql1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlaqty1,"

                    Sql1 = Sql1 & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as paqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                    Sql1 = Sql1 & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as sqty1,"

                    Sql1 = Sql1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlsqty1,"

                    Sql1 = Sql1 & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as psqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters(6) = "Main" Then

                    ' In a single unit mode the same three figures come back as qty1, tlqty1 and
                    ' pqty1 for whichever quantity field matches the chosen unit.
                    Sql1 = Sql1 & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as qty1,"

                    Sql1 = Sql1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlqty1,"

                    Sql1 = Sql1 & " (select sum(v3) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                ElseIf ReportFilters(6) = "Alternate" Then

                    Sql1 = Sql1 & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as qty1,"

                    Sql1 = Sql1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlqty1,"

                    Sql1 = Sql1 & " (select sum(v8) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                ElseIf ReportFilters(6) = "Sub" Then

                    Sql1 = Sql1 & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as qty1,"

                    Sql1 = Sql1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                    " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlqty1,"

                    Sql1 = Sql1 & " (select sum(v13) from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

                End If

                ' amt here is the negated method 2 amount of this voucher, and tlamt is the method
                ' 1 amount total for the job. For method 2 rows the loop reads only tlamt, which
                ' it divides by the ordered quantity total to get a rate.
                Sql1 = Sql1 & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype in(" & 801 & "," & 800 & ")  and ip.mastercode1=vchjobdetails.mastercode1  " & VchSql & " and ip.vchcode=vchjobdetails.vchcode " & _
                " and ip.vchtype<>0    " & _
                " and ip.refcode=" & RefCode & " " & _
                " and ip.method=2) as amt,"

                Sql1 = Sql1 & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & VchType & ") " & _
                " and ip.rectype in(" & 801 & "," & 800 & ") " & _
                " and ip.mastercode1=vchjobdetails.mastercode1 " & _
                " " & VchSql & " " & _
                " and ip.vchtype<>0    " & _
                " and ip.refcode=" & RefCode & " " & _
                " and ip.method=1) as tlamt"

                ' Unlike the first half, this outer filter has no voucher type list and no tran1
                ' condition. Method 2 records of any voucher type in the date range are included
                ' as long as the item, party, job, reference code and parameters match.
                If ReportFilters(5) = "Due" Then
                    Sql1 = Sql1 & "  from vchjobdetails where method=2 and rectype in(" & 801 & "," & 800 & ")  and duedated>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & ""
                    Sql1 = Sql1 & "  and duedated<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & ""
                    Sql1 = Sql1 & ""
                Else
                    Sql1 = Sql1 & "  from vchjobdetails where method=2 and rectype in(" & 801 & "," & 800 & ") and dated>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & ""
                    Sql1 = Sql1 & "  and dated<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & ""
                    Sql1 = Sql1 & ""
                End If
                Sql1 = Sql1 & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
                Sql1 = Sql1 & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""

                ' The job reference, the reference code and the item and party codes are the same
                ' values used by the first SELECT, so both halves describe the same job.
                Sql1 = Sql1 & " and jobid = '" & JobId & "' and refcode = " & RefCode & "  and rectype in(" & 801 & "," & 800 & ")"

                ' ParaSql still holds the clauses built for the first SELECT. This block appends
                ' them again, so the second half receives each parameter condition twice; the same
                ' AND condition written twice matches the same rows as once.
                If BldCls.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para1 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para2 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(12) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para3 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para4 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(14) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para5 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                Else
                    PCodefoot = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                    If ReportFilters(10) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para1 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para2 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(12) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, PCodefoot)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para3 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, PCodefoot)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para4 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(14) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para5 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                End If
                ' ORDER BY dated, jobid, method sorts the whole union. The running pending balance
                ' in the loop depends on this order, because it is accumulated over method 2 rows
                ' in the sequence they arrive.
                Sql1 = Sql1 & ParaSql & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"

            Else

                'Job work Issue get voucher
                VchSql = Replace(Replace(VchSql, "ip.duedated", "ip.duedate"), "vchjobdetails.", "vchitemref.")
                ' VchSql was rewritten just above to use duedate and vchitemref in place of
                ' duedated and vchjobdetails. Here refno, duedate, itemcode and partycode are
                ' aliased to jobid, duedated, mastercode1 and mastercode2, so the row loop reads
                ' the same names for both sources.
                Sql1 = "select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname," & _
                "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"


                ' The totals follow the raw material path, with mainqty, altqty, subqty and amount
                ' in place of v3, v8, v13 and v15, and with rectype 20 in place of 800 in every IN
                ' list. Each method 1 total is again summed across vouchers, not per voucher.
                If ReportFilters(6) = "All" Then
                    Sql1 = Sql1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                    Sql1 = Sql1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                    Sql1 = Sql1 & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "
                ElseIf ReportFilters(6) = "Main" Then

                    Sql1 = Sql1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                ElseIf ReportFilters(6) = "Alternate" Then

                    Sql1 = Sql1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                ElseIf ReportFilters(6) = "Sub" Then

                    Sql1 = Sql1 & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                End If

                ' The method 1 amount for vchitemref comes from its amount column, summed over the
                ' same matching records as the quantities.
                Sql1 = Sql1 & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                " and ip.itemcode=vchitemref.itemcode " & _
                " " & VchSql & " " & _
                " and ip.vchtype<>0    " & _
                " and ip.refcode=" & RefCode & " " & _
                " and ip.method=1) as amt,0 as tlamt"


                ' The outer date filter uses vchitemref's duedate or dated column with the same
                ' inclusive bounds as the raw material path.
                If ReportFilters(5) = "Due" Then
                    Sql1 = Sql1 & "  from vchitemref where  method=1 and rectype in(" & 801 & "," & 20 & ")  and vchtype in(" & VchType & ")  and duedate>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & ""
                    Sql1 = Sql1 & "  and duedate<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & ""
                    Sql1 = Sql1 & ""
                Else
                    Sql1 = Sql1 & "  from vchitemref where  method=1 and rectype in(" & 801 & "," & 20 & ")  and vchtype in(" & VchType & ")  and dated>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & ""
                    Sql1 = Sql1 & "  and dated<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & ""
                    Sql1 = Sql1 & ""
                End If
                Sql1 = Sql1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
                Sql1 = Sql1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""

                ' In this source refno carries the job reference, and itemcode and partycode carry
                ' the item and party codes. The next line applies the same tran1 voucher condition
                ' as the raw material first SELECT.
                Sql1 = Sql1 & " and refno = '" & JobId & "' and refcode = " & RefCode & "  and rectype in(" & 801 & "," & 20 & ")"
                Sql1 = Sql1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3) or (t.matissrectype=12 and t.type=11))"

                ' Parameter filtering is identical to the raw material path: the para columns of
                ' vchitemref are compared with either the typed text or the "@#@#@#" code text.
                If BldCls.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para1 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para2 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(12) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para3 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para4 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(14) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para5 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                Else
                    PCodefoot = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                    If ReportFilters(10) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para1 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para2 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(12) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, PCodefoot)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para3 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, PCodefoot)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para4 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(14) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para5 = '@#@#@#" & PCode & "'"
                        End If
                    End If

                End If
                ' GROUP BY lists the underlying vchitemref columns rather than the select-list
                ' aliases.
                Sql1 = Sql1 & ParaSql & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
                Sql1 = Sql1 & " union all "
                ' Second SELECT for vchitemref. Its column list must stay position-aligned with
                ' the first half above, so aliases and column order repeat exactly.
                Sql1 = Sql1 & " select dated,refcode,refno as jobid,duedate as duedated,itemcode as mastercode1,method,partycode as mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.itemcode)as Iname," & _
                "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"

                If ReportFilters(6) = "All" Then
                    ' These are the same three figures per unit as in the raw material second
                    ' half: the negated method 2 total on this voucher, the job-wide method 1
                    ' total and the voucher total over all methods.
                    Sql1 = Sql1 & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as mqty1,"

                    Sql1 = Sql1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlmqty1,"

                    Sql1 = Sql1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as pmqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as munit, "

                    Sql1 = Sql1 & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as aqty1,"

                    Sql1 = Sql1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlaqty1,"

                    Sql1 = Sql1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as paqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as aunit, "

                    Sql1 = Sql1 & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as sqty1,"

                    Sql1 = Sql1 & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlsqty1,"

                    Sql1 = Sql1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as psqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as sunit, "

                ElseIf ReportFilters(6) = "Main" Then
                    Sql1 = Sql1 & " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as qty1,"

                    Sql1 = Sql1 & " (select sum(mainqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlqty1,"

                    Sql1 = Sql1 & " (select sum(mainqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                ElseIf ReportFilters(6) = "Alternate" Then
                    Sql1 = Sql1 & " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as qty1,"

                    Sql1 = Sql1 & " (select sum(altqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlqty1,"

                    Sql1 = Sql1 & " (select sum(altqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                ElseIf ReportFilters(6) = "Sub" Then
                    Sql1 = Sql1 & " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=2) as qty1,"

                    Sql1 = Sql1 & " (select sum(subqty) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                    " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                    " and ip.itemcode=vchitemref.itemcode " & _
                    " " & VchSql & " " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & " " & _
                    " and ip.method=1) as tlqty1,"

                    Sql1 = Sql1 & " (select sum(subqty) from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                    " and ip.vchtype<>0    " & _
                    " and ip.refcode=" & RefCode & _
                    ") as pqty1,"

                    Sql1 = Sql1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.itemcode  and m.mastertype=6))as unit, "

                End If

                ' The negated method 2 amount is selected only to keep the columns aligned. tlamt,
                ' the method 1 amount total, is what the loop uses for method 2 rows.
                Sql1 = Sql1 & " (select sum(amount)*-1 from vchitemref as ip where ip.rectype in(" & 801 & "," & 20 & ")  and ip.itemcode=vchitemref.itemcode  " & VchSql & " and ip.vchcode=vchitemref.vchcode " & _
                " and ip.vchtype<>0    " & _
                " and ip.refcode=" & RefCode & " " & _
                " and ip.method=2) as amt,"

                Sql1 = Sql1 & " (select sum(amount) from vchitemref as ip where ip.vchtype in(" & VchType & ") " & _
                " and ip.rectype in(" & 801 & "," & 20 & ") " & _
                " and ip.itemcode=vchitemref.itemcode " & _
                " " & VchSql & " " & _
                " and ip.vchtype<>0    " & _
                " and ip.refcode=" & RefCode & " " & _
                " and ip.method=1) as tlamt"

                ' The outer filter of this half has no voucher type list and no tran1 condition,
                ' matching the raw material second half.
                If ReportFilters(5) = "Due" Then
                    Sql1 = Sql1 & "  from vchitemref where method=2 and rectype in(" & 801 & "," & 20 & ")  and duedate>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & ""
                    Sql1 = Sql1 & "  and duedate<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & ""
                    Sql1 = Sql1 & ""
                Else
                    Sql1 = Sql1 & "  from vchitemref where method=2 and rectype in(" & 801 & "," & 20 & ") and dated>=" & ConvDateMtoC(CDate(ReportFilters(3)), 0, False) & ""
                    Sql1 = Sql1 & "  and dated<=" & ConvDateMtoC(CDate(ReportFilters(4)), 0, False) & ""
                    Sql1 = Sql1 & ""
                End If
                Sql1 = Sql1 & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
                Sql1 = Sql1 & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""

                Sql1 = Sql1 & " and refno = '" & JobId & "' and refcode = " & RefCode & "  and rectype in(" & 801 & "," & 20 & ")"

                ' ParaSql again still holds the first half's clauses, so the parameter conditions
                ' appear twice in this SELECT without changing which rows match.
                If BldCls.ParameterConfigType = 0 Then
                    If ReportFilters(10) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para1 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para2 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(12) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para3 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para4 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(14) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para5 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                Else
                    PCodefoot = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                    If ReportFilters(10) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para1 = '" & Replace(ReportFilters(10), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para1 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(11) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para2 = '" & Replace(ReportFilters(11), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para2 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(12) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, PCodefoot)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para3 = '" & Replace(ReportFilters(12), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para3 = '@#@#@#" & PCode & "'"
                        End If
                    End If
                    If ReportFilters(13) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, PCodefoot)

                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para4 = '" & Replace(ReportFilters(13), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para4 = '@#@#@#" & PCode & "'"
                        End If

                    End If
                    If ReportFilters(14) <> "" Then
                        PCode = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, PCodefoot)
                        If PCode = 0 Then
                            ParaSql = ParaSql & " and para5 = '" & Replace(ReportFilters(14), "'", "''") & "'"
                        Else
                            ParaSql = ParaSql & " and para5 = '@#@#@#" & PCode & "'"
                        End If
                    End If

                End If
                ' The combined result is sorted by date, job reference and method, which sets the
                ' order in which the loop builds the running pending balance.
                Sql1 = Sql1 & ParaSql & " group by dated,refcode,refno,duedate,itemcode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,refno,method"
            End If
            '==================================================pend by job======================================
            Dim tlmqty, tlpmqty, tlaqty, tlpaqty, tlsqty, tlpsqty, tpmqty, tpaqty, tpsqty As Double
            ' tlpqty, tlpmqty, tlpaqty and tlpsqty hold running pending balances, and tpqty,
            ' tpmqty, tpaqty and tpsqty are 0/1 flags that mark whether each balance has been
            ' seeded. They are zeroed only here, once per load, so each balance carries across all
            ' method 2 rows of the result.
            Dim tamt, tlamt, tlqty, tlpqty, tpqty1, tpqty As Double
            tlpqty = 0
            tpqty = 0
            tpqty1 = 0
            tlqty = 0
            tlamt = 0
            tamt = 0
            tlpmqty = 0
            tpmqty = 0
            tlmqty = 0
            tlpaqty = 0
            tpaqty = 0
            tlaqty = 0
            tlpsqty = 0
            tpsqty = 0
            tlsqty = 0
            ' The query runs through QueryExecutor.RunSqlQueryReturn with 1 as its second
            ' argument. The recordset is read forward with MoveNext, and its RecordCount is used
            ' for the progress calculation.
            Dim rsitem As New ADODB.Recordset
            rsitem = QueryExecutor.RunSqlQueryReturn(Sql1, 1)
            Dim tmpcnt As Integer
            tmpcnt = 1
            ' reportAbort is checked before each record. This method sets it to True both in the
            ' cancel branch and at the end, so a new load stops at its first record unless the
            ' flag is False when the loop starts.
            While rsitem.EOF = False
                If AppGlobals.reportAbort Then
                    Exit While
                End If
                ' Progress is the share of records reached so far: at record 3 of 12 it is 3 / 12
                ' × 100 = 25. The result is a Double assigned to an Integer property, so it is
                ' converted on assignment.
                PrgressBar.Value = tmpcnt / rsitem.RecordCount * 100
                tmpcnt = tmpcnt + 1
                ' Cells 0 to 37 are blanked for each record because some cells, such as the unit
                ' names, are written only when their field is not NULL. Without this, those cells
                ' would keep the previous row's text.
                ThroughtQty(0) = ""
                ThroughtQty(1) = ""
                ThroughtQty(2) = ""
                ThroughtQty(3) = ""
                ThroughtQty(4) = ""
                ThroughtQty(5) = ""
                ThroughtQty(6) = ""
                ThroughtQty(7) = ""
                ThroughtQty(8) = ""
                ThroughtQty(9) = ""
                ThroughtQty(10) = ""
                ThroughtQty(11) = ""
                ThroughtQty(12) = ""
                ThroughtQty(13) = ""
                ThroughtQty(14) = ""
                ThroughtQty(15) = ""
                ThroughtQty(16) = ""
                ThroughtQty(17) = ""
                ThroughtQty(18) = ""
                ThroughtQty(19) = ""
                ThroughtQty(20) = ""
                ThroughtQty(21) = ""
                ThroughtQty(22) = ""
                ThroughtQty(23) = ""
                ThroughtQty(24) = ""
                ThroughtQty(25) = ""
                ThroughtQty(26) = ""
                ThroughtQty(27) = ""
                ThroughtQty(28) = ""
                ThroughtQty(29) = ""
                ThroughtQty(30) = ""
                ThroughtQty(31) = ""
                ThroughtQty(32) = ""
                ThroughtQty(33) = ""
                ThroughtQty(34) = ""
                ThroughtQty(35) = ""
                ThroughtQty(36) = ""
                ThroughtQty(37) = ""
                ' tmpsel is the column cursor: each write goes to ThroughtQty(tmpsel) and is
                ' followed by an increment. It therefore equals the column index of the next cell
                ' and also serves as the Throw_Total_Footer index.
                tmpsel = 0

                ' Method 1 rows fill the ordered quantity cells and leave adjusted and pending
                ' blank. Method 2 rows leave ordered blank and fill adjusted and pending, so every
                ' cell lines up with the headers for both kinds of row.
                If rsitem!method = 1 Then
                    ' tamt is the absolute value of amt, and 0 when amt is NULL; an amount of -250
                    ' becomes 250.
                    If IsDBNull(rsitem!amt) Then
                        tamt = 0
                    Else
                        If rsitem!amt < 0 Then
                            tamt = rsitem!amt * -1
                        Else
                            tamt = rsitem!amt
                        End If
                    End If

                    ' The base cells come first, so tmpsel reaches 6 once the item name is
                    ' written.
                    ThroughtQty(tmpsel) = rsitem!jobid
                    tmpsel = tmpsel + 1

                    If AppGlobals.Comp_CompanyDateType = cs_Company_Date_Type_AD Then
                        ThroughtQty(tmpsel) = ConvDatecToM(rsitem!dated)
                    Else
                        ThroughtQty(tmpsel) = Format(rsitem!dated, "dd-MM-yyyy")
                    End If

                    tmpsel = tmpsel + 1

                    If AppGlobals.Comp_CompanyDateType = cs_Company_Date_Type_AD Then
                        ThroughtQty(tmpsel) = ConvDatecToM(rsitem!duedated)
                    Else
                        ThroughtQty(tmpsel) = Format(rsitem!duedated, "dd-MM-yyyy")
                    End If

                    tmpsel = tmpsel + 1
                    ThroughtQty(tmpsel) = Trim(rsitem!vchno)
                    tmpsel = tmpsel + 1
                    ' Vchtype2ShortName turns the numeric voucher type into the short label shown
                    ' in the Type column.
                    ThroughtQty(tmpsel) = MasterData.Vchtype2ShortName(rsitem!vchtype)
                    tmpsel = tmpsel + 1
                    ThroughtQty(tmpsel) = rsitem!Iname
                    tmpsel = tmpsel + 1
                    ' "All" mode writes the three unit blocks at indexes 6 to 21 with prices on,
                    ' or 6 to 17 without, in the same order as the headers. The two blank cells
                    ' after each ordered quantity are that unit's adjusted and pending cells.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rsitem!munit) Then
                            ThroughtQty(tmpsel) = rsitem!munit
                        End If

                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = Val2Str(rsitem!mqty1, 2)
                        ' A footer cell starts blank and is seeded with 0 before its first
                        ' addition. The sum is stored back as text by Val2Str and parsed again
                        ' with CDbl on the next record, so two rows with main ordered quantities
                        ' 40 and 60 leave Throw_Total_Footer(7) holding the text for 100.
                        If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                            Throw_Total_Footer(tmpsel) = 0
                        End If
                        Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!mqty1), 2)
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        ' The price is the method 1 amount divided by that unit's ordered
                        ' quantity: 500 / 40 = 12.5 for the main unit. The alternate and sub
                        ' prices divide the same tamt by their own quantities.
                        If ReportFilters(7) = "Y" Then
                            ThroughtQty(tmpsel) = Val2Str((tamt / rsitem!mqty1), 2)
                            tmpsel = tmpsel + 1
                        End If

                        ' The alternate block starts at index 11 with prices on and at 10 without;
                        ' its ordered quantity is totalled at that block's own footer index.
                        If Not IsDBNull(rsitem!aunit) Then
                            ThroughtQty(tmpsel) = rsitem!aunit
                        End If
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = Val2Str(rsitem!aqty1, 2)
                        If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                            Throw_Total_Footer(tmpsel) = 0
                        End If
                        Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!aqty1), 2)
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        If ReportFilters(7) = "Y" Then
                            ThroughtQty(tmpsel) = Val2Str((tamt / rsitem!aqty1), 2)
                            tmpsel = tmpsel + 1
                        End If

                        If Not IsDBNull(rsitem!sunit) Then
                            ThroughtQty(tmpsel) = rsitem!sunit
                        End If
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = Val2Str(rsitem!sqty1, 2)
                        If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                            Throw_Total_Footer(tmpsel) = 0
                        End If
                        Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!sqty1), 2)
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        ' After the sub price, the Amount cell shows tamt and adds it to the
                        ' footer at the last index, which is 21 with prices on.
                        If ReportFilters(7) = "Y" Then
                            ThroughtQty(tmpsel) = Val2Str((tamt / rsitem!sqty1), 2)
                            tmpsel = tmpsel + 1
                            ThroughtQty(tmpsel) = Val2Str(tamt, 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + tamt, 2)
                            tmpsel = tmpsel + 1
                        End If
                    Else
                        ' Single unit mode fills indexes 6 to 9, plus 10 and 11 with prices on,
                        ' from the generic unit and qty1 fields.
                        If Not IsDBNull(rsitem!unit) Then
                            ThroughtQty(tmpsel) = rsitem!unit
                        End If
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = Val2Str(rsitem!qty1, 2)
                        If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                            Throw_Total_Footer(tmpsel) = 0
                        End If
                        Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!qty1), 2)
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        If ReportFilters(7) = "Y" Then
                            ThroughtQty(tmpsel) = Val2Str((tamt / rsitem!qty1), 2)
                            tmpsel = tmpsel + 1
                            ThroughtQty(tmpsel) = Val2Str(tamt, 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + tamt, 2)
                            tmpsel = tmpsel + 1
                        End If
                    End If
                    ' The whole 41-slot array becomes the list item. Cells beyond the column count
                    ' are carried as subitems but have no column to appear in.
                    itm = New ListViewItem(ThroughtQty)

                    ' The tag packs vchcode, series and vchtype separated by semicolons with a
                    ' trailing separator, for example "1045;3;11;", identifying the voucher behind
                    ' the row.
                    itm.Tag = rsitem!vchcode & ";" & rsitem!series & ";" & rsitem!vchtype & ";"
                    MastList.Items.Add(itm)
                Else
                    ' For method 2 rows tlamt, the job's method 1 amount total, is made
                    ' non-negative and set to 0 when NULL. It is used only as the numerator of the
                    ' rate.
                    If IsDBNull(rsitem!tlamt.Value) Then
                        tlamt = 0
                    Else
                        If rsitem!tlamt < 0 Then
                            tlamt = rsitem!tlamt * -1
                        Else
                            tlamt = rsitem!tlamt
                        End If
                    End If

                    ' The base cells are filled exactly as for method 1 rows, so both kinds of row
                    ' share indexes 0 to 5.
                    ThroughtQty(tmpsel) = rsitem!jobid
                    tmpsel = tmpsel + 1

                    If AppGlobals.Comp_CompanyDateType = cs_Company_Date_Type_AD Then
                        ThroughtQty(tmpsel) = ConvDatecToM(rsitem!dated)
                    Else
                        ThroughtQty(tmpsel) = Format(rsitem!dated, "dd-MM-yyyy")
                    End If

                    tmpsel = tmpsel + 1
                    If AppGlobals.Comp_CompanyDateType = cs_Company_Date_Type_AD Then
                        ThroughtQty(tmpsel) = ConvDatecToM(rsitem!duedated)
                    Else
                        ThroughtQty(tmpsel) = Format(rsitem!duedated, "dd-MM-yyyy")
                    End If

                    tmpsel = tmpsel + 1
                    ThroughtQty(tmpsel) = Trim(rsitem!vchno)
                    tmpsel = tmpsel + 1
                    ThroughtQty(tmpsel) = MasterData.Vchtype2ShortName(rsitem!vchtype)
                    tmpsel = tmpsel + 1
                    ThroughtQty(tmpsel) = rsitem!Iname
                    tmpsel = tmpsel + 1
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(rsitem!munit) Then
                            ThroughtQty(tmpsel) = rsitem!munit
                        End If

                        ' The ordered cell stays blank. The adjusted cell shows mqty1 without its
                        ' sign, so -30 from the negated subquery is shown as 30 and added to the
                        ' footer as 30.
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        If rsitem!mqty1 < 0 Then
                            ThroughtQty(tmpsel) = Val2Str((rsitem!mqty1 * -1), 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!mqty1 * -1), 2)
                            tmpsel = tmpsel + 1
                        Else
                            ThroughtQty(tmpsel) = Val2Str(rsitem!mqty1, 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!mqty1), 2)
                            tmpsel = tmpsel + 1
                        End If

                        ' tlmqty is the job's main ordered total, 0 when NULL. It seeds the
                        ' running balance on the first method 2 row and is not used after that.
                        If IsDBNull(rsitem!tlmqty1.Value) Then
                            tlmqty = 0
                        Else
                            tlmqty = rsitem!tlmqty1
                        End If
                        ' The field is negated in place in the current record and read on the next
                        ' lines. From here on, mqty1 has the opposite sign of the value the query
                        ' returned.
                        rsitem!mqty1 = rsitem!mqty1 * -1
                        ' On the first method 2 row the balance is the ordered total plus the
                        ' negated field. Later rows add their negated field to the previous
                        ' balance, whichever voucher they belong to. With an ordered total of 100,
                        ' a first row returning 30 gives 100 + (-30) = 70, and a next row
                        ' returning 20 gives 70 - 20 = 50.
                        If tpmqty = 0 Then
                            tlpmqty = tlmqty + rsitem!mqty1
                            tpmqty = 1
                        Else
                            tpqty1 = tlpmqty + rsitem!mqty1
                            tlpmqty = tpqty1
                        End If
                        ' Only the size of the balance is shown, so -15 appears as 15. The pending
                        ' cell is not added to any footer.
                        If tlpmqty < 0 Then
                            ThroughtQty(tmpsel) = Val2Str(tlpmqty * -1, 2)
                            tmpsel = tmpsel + 1
                        Else
                            ThroughtQty(tmpsel) = Val2Str(tlpmqty, 2)
                            tmpsel = tmpsel + 1
                        End If
                        ' The method 2 rate is the method 1 amount total over the method 1
                        ' quantity total, for example 1000 / 100 = 10. The cell stays blank when
                        ' the quantity total is NULL.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsitem!tlmqty1.Value) Then ThroughtQty(tmpsel) = Val2Str((tlamt / rsitem!tlmqty1), 2)
                            tmpsel = tmpsel + 1
                        End If

                        ' The alternate block repeats the main block's steps with its own total
                        ' tlaqty, balance tlpaqty and flag tpaqty, so its balance runs
                        ' independently of the main one.
                        If Not IsDBNull(rsitem!aunit) Then
                            ThroughtQty(tmpsel) = rsitem!aunit
                        End If
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        If rsitem!aqty1 < 0 Then
                            ThroughtQty(tmpsel) = Val2Str((rsitem!aqty1 * -1), 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!aqty1 * -1), 2)
                            tmpsel = tmpsel + 1
                        Else
                            ThroughtQty(tmpsel) = Val2Str(rsitem!aqty1, 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!aqty1), 2)
                            tmpsel = tmpsel + 1
                        End If

                        If IsDBNull(rsitem!tlaqty1.Value) Then
                            tlaqty = 0
                        Else
                            tlaqty = rsitem!tlaqty1
                        End If
                        ' The same in-place negation as for the main quantity, this time applied
                        ' to the alternate field.
                        rsitem!aqty1 = rsitem!aqty1 * -1
                        If tpaqty = 0 Then
                            tlpaqty = tlaqty + rsitem!aqty1
                            tpaqty = 1
                        Else
                            tpqty1 = tlpaqty + rsitem!aqty1
                            tlpaqty = tpqty1
                        End If
                        If tlpaqty < 0 Then
                            ThroughtQty(tmpsel) = Val2Str(tlpaqty * -1, 2)
                            tmpsel = tmpsel + 1
                        Else
                            ThroughtQty(tmpsel) = Val2Str(tlpaqty, 2)
                            tmpsel = tmpsel + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsitem!tlaqty1.Value) Then ThroughtQty(tmpsel) = Val2Str((tlamt / rsitem!tlaqty1), 2)
                            tmpsel = tmpsel + 1
                        End If

                        ' The sub block repeats the same steps with tlsqty, tlpsqty and tpsqty.
                        If Not IsDBNull(rsitem!sunit) Then
                            ThroughtQty(tmpsel) = rsitem!sunit
                        End If
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        If rsitem!sqty1 < 0 Then
                            ThroughtQty(tmpsel) = Val2Str((rsitem!sqty1 * -1), 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!sqty1 * -1), 2)
                            tmpsel = tmpsel + 1
                        Else
                            ThroughtQty(tmpsel) = Val2Str(rsitem!sqty1, 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!sqty1), 2)
                            tmpsel = tmpsel + 1
                        End If
                        If IsDBNull(rsitem!tlsqty1.Value) Then
                            tlsqty = 0
                        Else
                            tlsqty = rsitem!tlsqty1
                        End If
                        rsitem!sqty1 = rsitem!sqty1 * -1
                        If tpsqty = 0 Then
                            tlpsqty = tlsqty + rsitem!sqty1
                            tpsqty = 1
                        Else
                            tpqty1 = tlpsqty + rsitem!sqty1
                            tlpsqty = tpqty1
                        End If
                        If tlpsqty < 0 Then
                            ThroughtQty(tmpsel) = Val2Str(tlpsqty * -1, 2)
                            tmpsel = tmpsel + 1
                        Else
                            ThroughtQty(tmpsel) = Val2Str(tlpsqty, 2)
                            tmpsel = tmpsel + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsitem!tlsqty1.Value) Then ThroughtQty(tmpsel) = Val2Str((tlamt / rsitem!tlsqty1), 2)
                            tmpsel = tmpsel + 1
                        End If
                        ' The Amount cell values the main pending balance at the main unit rate,
                        ' whatever the alternate and sub balances are. It uses the signed balance:
                        ' with rate 10 and balance 50 it shows 500 and adds 500 to the footer at
                        ' index 21, while a balance of -5 would give -50.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsitem!tlmqty1.Value) Then ThroughtQty(tmpsel) = Val2Str(((tlamt / rsitem!tlmqty1) * tlpmqty), 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            If Not IsDBNull(rsitem!tlmqty1.Value) Then Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl((tlamt / rsitem!tlmqty1) * tlpmqty), 2)
                            tmpsel = tmpsel + 1
                        End If

                    Else
                        ' Single unit mode for method 2 rows follows the main block of "All" mode,
                        ' using unit, qty1 and tlqty1 with balance tlpqty.
                        If Not IsDBNull(rsitem!unit) Then
                            ThroughtQty(tmpsel) = rsitem!unit
                        End If
                        tmpsel = tmpsel + 1
                        ThroughtQty(tmpsel) = ""
                        tmpsel = tmpsel + 1
                        If rsitem!qty1 < 0 Then
                            ThroughtQty(tmpsel) = Val2Str((rsitem!qty1 * -1), 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!qty1 * -1), 2)
                            tmpsel = tmpsel + 1
                        Else
                            ThroughtQty(tmpsel) = Val2Str(rsitem!qty1, 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl(rsitem!qty1), 2)
                            tmpsel = tmpsel + 1
                        End If

                        If IsDBNull(rsitem!tlqty1.Value) Then
                            tlqty = 0
                        Else
                            tlqty = rsitem!tlqty1
                        End If
                        ' As in "All" mode, qty1 is negated in place before it is added to the
                        ' balance.
                        rsitem!qty1 = rsitem!qty1 * -1
                        ' The first method 2 row seeds tlpqty from the ordered total, and each
                        ' later row adds its negated quantity. For example 80 ordered and rows
                        ' returning 30 and 10 give balances 50 and 40.
                        If tpqty = 0 Then
                            tlpqty = tlqty + rsitem!qty1
                            tpqty = 1
                        Else
                            tpqty1 = tlpqty + rsitem!qty1
                            tlpqty = tpqty1
                        End If
                        If tlpqty < 0 Then
                            ThroughtQty(tmpsel) = Val2Str(tlpqty * -1, 2)
                            tmpsel = tmpsel + 1
                        Else
                            ThroughtQty(tmpsel) = Val2Str(tlpqty, 2)
                            tmpsel = tmpsel + 1
                        End If
                        ' The price is tlamt over tlqty1, and the next cell is that rate times the
                        ' signed pending balance: 800 / 80 = 10, and 10 × 40 = 400, which is also
                        ' added to the footer at index 11.
                        If ReportFilters(7) = "Y" Then
                            If Not IsDBNull(rsitem!tlqty1.Value) Then ThroughtQty(tmpsel) = Val2Str((tlamt / rsitem!tlqty1), 2)
                            tmpsel = tmpsel + 1
                            If Not IsDBNull(rsitem!tlqty1.Value) Then ThroughtQty(tmpsel) = Val2Str(((tlamt / rsitem!tlqty1) * tlpqty), 2)
                            If Len(Trim(Throw_Total_Footer(tmpsel))) = 0 Then
                                Throw_Total_Footer(tmpsel) = 0
                            End If
                            If Not IsDBNull(rsitem!tlqty1.Value) Then Throw_Total_Footer(tmpsel) = Val2Str(CDbl(Throw_Total_Footer(tmpsel)) + CDbl((tlamt / rsitem!tlqty1) * tlpqty), 2)
                            tmpsel = tmpsel + 1
                        End If
                    End If
                    ' The finished row is added with the same semicolon-separated tag layout as
                    ' method 1 rows.
                    itm = New ListViewItem(ThroughtQty)

                    itm.Tag = rsitem!vchcode & ";" & rsitem!series & ";" & rsitem!vchtype & ";"
                    MastList.Items.Add(itm)

                End If
                ' MoveNext must stay at the end of the loop body, after both branches; the abort
                ' check at the top is the only other way out of the loop.
                rsitem.MoveNext()
            End While
            ' The recordset is closed after the loop, whether it ended at EOF or through the abort
            ' check.
            rsitem.Close()
        End If


        ' This tail runs after both the cancel branch and a full load. It sets Details view with
        ' grid lines and full-row selection, then sets both global flags to True and hides the
        ' progress bar.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Leaving reportAbort True means a later row loop stops at its first record unless the
        ' flag is cleared before that run. tmpentercnt is set True here and in the cancel branch.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
