' Builds a pending job-work report for one item and one job into a ListView. It composes a single
' SQL statement whose first half returns method 1 rows and whose second half returns method 2
' rows, runs it through QueryExecutor, and turns each record into a list row. ReportFilters
' supplies every input by position, and its unit mode decides both which columns are added and
' which fields each row writes, so the column setup and the row-filling loop must stay in step.
' Method 1 rows fill the ordered-quantity columns. Method 2 rows fill the adjusted quantity and a
' running pending balance that starts from the total of method 1 quantities. Column totals build
' up in Throw_Total_Footer at the same index as their column.
Imports ADODB
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by fixed index. Index 0 is resolved as a master of type 2 and matched
    ''' to mastercode2, and 1 is the jobid. Index 2 is the item name, resolved as type 6. Indexes 3
    ''' and 4 are the from and to dates, and 5 chooses due-date or voucher-date filtering. Index 6
    ''' is the unit mode and 7 the price flag. Indexes 8 and 9 are the refcode and rectype, pasted
    ''' into the SQL as they stand, and 10 to 14 are the para1 to para5 filters, where an empty
    ''' string means no filter.
    ''' </summary>
    Sub loadPendingJobWorkOutItemwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose ConvertDate over the fixed
        ' dd-MM-yyyy format, both for the header date range and for every date cell in the rows.
        Const EngDate As String = CompanyDateTypeAD
        Dim StrSTRXS As String
        Dim udt As MasterConfig.udtMasterItemGrp
        Dim Rsd As Integer
        Dim SELECTQUERY1 As String
        Dim PARA1 As Long
        Dim Cnt As Integer
        ' Parameter group code of the selected item, passed to MasterParaName2Code in place of -1
        ' when the item group's ParameterConfigType is not 0.
        Dim PARA1C As Long
        ' Collects the para1 to para5 conditions as text. It starts empty once and is never
        ' cleared between the two halves of the union, so the second half receives the first
        ' half's conditions plus its own copy.
        Dim tmPara1 As String

        ' Sum_qty, Sum_mqty, Sum_aqty and Suniq_rqty1 carry the running pending balance for the
        ' single unit, main, alternate and sub quantities. The matching unique_* flags start at 0
        ' and turn to 1 once a balance has been seeded from the first method 2 row.
        Dim Sum_qty As Double
        Dim unique_qty As Double
        Dim Sum_tqty As Double
        Dim tmpmamt As Double
        Dim tmpsamt As Double
        Dim tmpAmount As Double
        Dim Sum_mqty As Double
        Dim unique_mqty As Double
        Dim Sum_mtqty As Double
        Dim sumamt1 As Double
        Dim Sum_aqty As Double
        Dim unique_aqty As Double
        Dim Sum_atqty As Double
        Dim tmpaamt As Double
        Dim Suniq_rqty1 As Double
        Dim unique_sqty As Double
        Dim tempamount As Double
        Dim tmpsampt As Double
        Dim Daterng As String


        ' Short path: when the report has already been loaded and RefreshReport is checked,
        ' nothing is queried. Only the abort and progress state is reset, and the list keeps its
        ' current rows and columns.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Processes pending window messages so the hidden progress bar is repainted before the
            ' method returns.
            System.Windows.Forms.Application.DoEvents()
        Else

            ' Marks the report as loaded, so a later call with RefreshReport checked takes the
            ' short path above instead of rebuilding.
            ReportReload = True

            ' Voucher type values pasted verbatim into every IN list. They limit the outer method
            ' 1 query and all total subqueries, but the outer method 2 query does not use them.
            StrSTRXS = "11,4,39"

            LableHading.Text = "Pending Job Work Out Item wise Parameters details"
            MastList.Items.Clear()

            ' Columns are cleared as well as items because the column set changes between runs
            ' with the unit mode and the price flag.
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Receives the header and footer labels together with the totals array before any new
            ' totals are added. The loop later treats an empty Throw_Total_Footer entry as zero.
            Call HideHeader_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Call HideHeader_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Loads the item group settings for the group of the selected item. Only
            ' ParameterConfigType is read from udt, and it decides how the parameter filters are
            ' resolved.
            udt = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0)))

            ' The first six columns are the same in every mode and map to row indexes 0 to 5:
            ' jobid, date, due date, voucher number, type short name and particulars.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)

            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)

            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' "All" adds three blocks of unit, ordered, adjusted and pending columns, for main,
            ' alternate and sub units. When item 7 is "Y", each block is followed by Price and the
            ' last block also by Amount. With "Y" that makes 6 + 5 + 5 + 6 = 22 columns, and
            ' without it 18.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Alt Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Alt Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Sub Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Sub Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any unit mode other than "All" gets one block: 10 columns, or 12 when Price and
                ' Amount are added.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)

                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Header line three shows the names of all five selected parameters, looked up from
            ' filter indexes 10 to 14 whether or not they are empty.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(10)) & ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(11)) & _
           ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(12)) & _
           ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(13)) & _
           ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(14))
            If AppGlobals.Comp_CompanyDateType = EngDate Then
                Lbl_Header2.Text = "From : " & ConvertDate(ReportFilters(3)) & " To : " & ConvertDate(ReportFilters(4))
            Else
                ' Non-AD companies get the raw filter dates parsed with CDate and reformatted as
                ' day-month-year.
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)

            ' Daterng is appended inside every correlated subquery. It bounds the ip rows by the
            ' same date column and range as the outer query. It also requires all five para values
            ' to equal the outer row's, so each sum covers one parameter combination rather than
            ' the whole item.
            If ReportFilters.Item(5) = "Due" Then
                Daterng = " and ip.duedated>=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and ip.duedated<=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) _
                & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            Else
                Daterng = " and ip.dated>=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) _
                & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            End If

            ' Row buffer of 41 strings reused for every record. Indexes 0 to 37 are blanked per
            ' row, which covers the widest layout of 22 columns. The ListViewItem is built from
            ' the whole array, and texts beyond the column count are not shown.
            Dim str(40) As String
            Dim lvitem As ListViewItem

            PARA1 = -1
            tmPara1 = ""
            ' First SELECT of the union. It returns method 1 rows with the voucher's series code,
            ' the item name and the name of the mastercode2 master (shown as Particulars), each
            ' looked up through a scalar subquery.
            SELECTQUERY1 = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"

            If ReportFilters.Item(6) = "All" Then
                ' mqty1 sums v3 over every method 1 row of this item, refcode, rectype and voucher
                ' type list that also matches Daterng. The sum is not limited to the outer row's
                ' voucher, jobid or mastercode2, so every method 1 row with the same parameters
                ' shows the same total.
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=1 " & Daterng & ") as mqty1,"
                ' The first half returns literal zeros for the tl* and p* columns so both halves
                ' of the UNION ALL have the same number and order of columns. The loop reads tl*
                ' fields only on method 2 rows.
                SELECTQUERY1 = SELECTQUERY1 & "0 as tlmqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as pmqty1,"
                ' Unit names come from master1 rows whose codes sit in the item master's v1, v4
                ' and v8 fields for main, alternate and sub. When no unit is found the value is
                ' NULL, and the loop leaves that cell empty.
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=1 " & Daterng & ") as aqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as tlaqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as paqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=1 " & Daterng & ") as sqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as tlsqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as psqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters.Item(6) = "Main" Then

                ' The single-unit modes pick v3, v8 or v13 and the unit code from v1, v4 or v8,
                ' but always alias them qty1, tlqty1, pqty1 and unit. The loop's non-All branch
                ' therefore reads the same field names for Main, Alternate and Sub.
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                               "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                               "  and ip.method=1 " & Daterng & ") as qty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as tlqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as pqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Alternate" Then

                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                               "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                               "  and ip.method=1 " & Daterng & ") as qty1,"

                SELECTQUERY1 = SELECTQUERY1 & "0 as tlqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as pqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            ElseIf ReportFilters.Item(6) = "Sub" Then
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=1 " & Daterng & ") as qty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as tlqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "0 as pqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If
            ' amt is the v15 total for the same set of method 1 rows used for the quantities. The
            ' loop shows it as an absolute value and divides it by the quantity to get the price.
            SELECTQUERY1 = SELECTQUERY1 & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                          "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                          "  and ip.method=1 " & Daterng & ") as amt,0 as tlamt"
            If ReportFilters.Item(5) = "Due" Then
                ' Outer filter for method 1 rows. The date column, duedated or dated, follows
                ' filter index 5, the same choice made for Daterng.
                SELECTQUERY1 = SELECTQUERY1 & "  from vchjobdetails where  method=1 and rectype = " & ReportFilters.Item(9) & "  and vchtype in(" & StrSTRXS & ")  and duedated>=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SELECTQUERY1 = SELECTQUERY1 & "  from vchjobdetails where  method=1 and rectype = " & ReportFilters.Item(9) & "  and vchtype in(" & StrSTRXS & ")  and dated>=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
            End If
            ' The item and the second master are matched by code: names are turned into codes with
            ' master types 6 and 2.
            SELECTQUERY1 = SELECTQUERY1 & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            SELECTQUERY1 = SELECTQUERY1 & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            ' Only the jobid is quoted, with single quotes doubled. Refcode and rectype are
            ' inserted unquoted, so the SQL is valid only when they hold numeric text.
            SELECTQUERY1 = SELECTQUERY1 & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & ReportFilters.Item(8) & "  and rectype = " & ReportFilters.Item(9) & ""
            ' Only the method 1 half requires the voucher to have a tran1 row whose matissrectype
            ' is 4 or 3.
            SELECTQUERY1 = SELECTQUERY1 & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3))"

            ' With ParameterConfigType 0, each parameter name is looked up with group -1;
            ' otherwise the item's own parameter group is used. A lookup result of 0 compares the
            ' para column with the typed name itself. Any other code is compared as the literal
            ' prefix followed by the code, so code 12 gives para1 = '@#@#@#12'.
            If udt.ParameterConfigType = 0 Then
                If ReportFilters.Item(10) <> "" Then
                    ' CInt converts the lookup result. Each of the five blocks below repeats the
                    ' same pattern for its own para column and filter index.
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para1 = '" & ReportFilters.Item(10) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para1 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para2 = '" & ReportFilters.Item(11) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para2 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para3 = '" & ReportFilters.Item(12) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para3 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para4 = '" & ReportFilters.Item(13) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para4 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para5 = '" & ReportFilters.Item(14) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para5 = '@#@#@#" & Rsd & "'"
                    End If
                End If
            Else
                ' Same lookup as the branch above, except the item's parameter group code replaces
                ' -1 as the last argument.
                PARA1C = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0))

                If ReportFilters.Item(10) <> "" Then

                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para1 = '" & ReportFilters.Item(10) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para1 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para2 = '" & ReportFilters.Item(11) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para2 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para3 = '" & ReportFilters.Item(12) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para3 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para4 = '" & ReportFilters.Item(13) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para4 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para5 = '" & ReportFilters.Item(14) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para5 = '@#@#@#" & Rsd & "'"
                    End If
                End If

            End If

            ' Grouping by every plain column merges duplicate lines of one voucher and parameter
            ' set into a single row. The correlated subqueries are then evaluated once per group.
            SELECTQUERY1 = SELECTQUERY1 & tmPara1 & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype "

            ' UNION ALL keeps duplicate rows between the halves. Each method 1 and method 2 row is
            ' listed even when their column values coincide.
            SELECTQUERY1 = SELECTQUERY1 & " union all "

            ' Second SELECT of the union, returning method 2 rows. Its column list mirrors the
            ' first half field for field, so the aliases read by the loop exist on every record.
            SELECTQUERY1 = SELECTQUERY1 & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"
            If ReportFilters.Item(6) = "All" Then
                ' mqty1 here sums v3 only over method 2 rows of the same voucher (ip.vchcode =
                ' outer vchcode) within Daterng, and negates the total. A voucher whose v3 lines
                ' add up to -30 returns 30.
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=2 " & Daterng & ") as mqty1,"

                ' tlmqty1 is the same method 1 total that the first half returns as mqty1. It
                ' seeds the running pending balance and divides the total amount to give an
                ' average rate.
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                             "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                             "  and ip.method=1 " & Daterng & ") as tlmqty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v3) from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                           "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                           ") as pmqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                ' The alternate and sub blocks repeat the main block with v8 and v13: a negated
                ' per-voucher method 2 sum, followed by the method 1 total under the tl name.
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=2 " & Daterng & ") as aqty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=1 " & Daterng & ") as tlaqty1,"

                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v8) from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                            "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                            ") as paqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=2 " & Daterng & ") as sqty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                               "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                               "  and ip.method=1 " & Daterng & ") as tlsqty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v13) from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                               "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                               ") as psqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' Single-unit version of the second half, giving qty1 as the negated per-voucher
                ' method 2 sum and tlqty1 as the method 1 total for the chosen unit field.
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=2 " & Daterng & ") as qty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                               "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                               "  and ip.method=1 " & Daterng & ") as tlqty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v3) from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                           "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                           ") as pqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=2 " & Daterng & ") as qty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                               "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                               "  and ip.method=1 " & Daterng & ") as tlqty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v8) from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                           "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                           ") as pqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=2 " & Daterng & ") as qty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                              "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                              "  and ip.method=1 " & Daterng & ") as tlqty1,"
                SELECTQUERY1 = SELECTQUERY1 & " (select sum(v13) from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                           "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                           ") as pqty1,"
                SELECTQUERY1 = SELECTQUERY1 & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If
            ' amt for method 2 rows is the negated per-voucher v15 sum. The loop does not show it;
            ' method 2 rows price from tlamt instead.
            SELECTQUERY1 = SELECTQUERY1 & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype = " & ReportFilters.Item(9) & _
                                          "  and ip.mastercode1=vchjobdetails.mastercode1 and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                    "  and ip.method=2 " & Daterng & ") as amt,"
            ' tlamt is the method 1 amount total. Divided by the method 1 quantity total, it gives
            ' the rate used to value the pending balance.
            SELECTQUERY1 = SELECTQUERY1 & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & StrSTRXS & ")  and ip.rectype = " & ReportFilters.Item(9) & _
                                           "  and ip.mastercode1=vchjobdetails.mastercode1  and ip.vchtype<>0     and ip.refcode=" & ReportFilters.Item(8) & _
                                           "  and ip.method=1 " & Daterng & ") as tlamt"

            If ReportFilters.Item(5) = "Due" Then
                ' Method 2 rows are filtered on method, rectype and date range only. Unlike the
                ' first half, there is no voucher type list and no tran1 matissrectype condition.
                SELECTQUERY1 = SELECTQUERY1 & "  from vchjobdetails where method=2 and rectype = " & ReportFilters.Item(9) & "  and duedated>=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  and duedated<=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SELECTQUERY1 = SELECTQUERY1 & "  from vchjobdetails where method=2 and rectype = " & ReportFilters.Item(9) & " and dated>=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & ""

            End If
            ' The item, second master, jobid, refcode and rectype conditions match the first half,
            ' so both halves describe the same job.
            SELECTQUERY1 = SELECTQUERY1 & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "
            SELECTQUERY1 = SELECTQUERY1 & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            SELECTQUERY1 = SELECTQUERY1 & " and jobid = '" & Replace(CStr(ReportFilters.Item(1)), "'", "''") & "' and refcode = " & ReportFilters.Item(8) & "  and rectype = " & ReportFilters.Item(9) & ""

            ' tmPara1 still holds the conditions built for the first half, and this block appends
            ' the same conditions again. The second half's WHERE therefore carries each para
            ' condition twice; repeated AND terms do not change which rows match.
            If udt.ParameterConfigType = 0 Then
                If ReportFilters.Item(10) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para1 = '" & ReportFilters.Item(10) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para1 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para2 = '" & ReportFilters.Item(11) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para2 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para3 = '" & ReportFilters.Item(12) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para3 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para4 = '" & ReportFilters.Item(13) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para4 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para5 = '" & ReportFilters.Item(14) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para5 = '@#@#@#" & Rsd & "'"
                    End If
                End If
            Else
                ' The item's parameter group code is computed again here exactly as for the first
                ' half.
                PARA1C = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0))

                If ReportFilters.Item(10) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para1 = '" & ReportFilters.Item(10) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para1 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para2 = '" & ReportFilters.Item(11) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para2 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para3 = '" & ReportFilters.Item(12) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para3 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para4 = '" & ReportFilters.Item(13) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para4 = '@#@#@#" & Rsd & "'"
                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    Rsd = CInt(MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, PARA1C))
                    If Rsd = 0 Then
                        tmPara1 = tmPara1 & " and para5 = '" & ReportFilters.Item(14) & "'"
                    Else
                        tmPara1 = tmPara1 & " and para5 = '@#@#@#" & Rsd & "'"
                    End If
                End If
            End If

            ' An ORDER BY after the last SELECT sorts the whole union by date, then jobid, then
            ' method. On a shared date and jobid, method 1 rows come before method 2 rows, and the
            ' running pending balance is accumulated in this order.
            SELECTQUERY1 = SELECTQUERY1 & tmPara1 & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"
            ' Running balances and seed flags are reset once per build. They then carry across all
            ' method 2 rows, which share one item, jobid and second master.
            Sum_qty = 0
            unique_qty = 0
            Sum_tqty = 0
            tmpmamt = 0
            tmpsamt = 0
            tmpAmount = 0
            Sum_mqty = 0
            unique_mqty = 0
            Sum_mtqty = 0
            sumamt1 = 0
            Sum_aqty = 0
            unique_aqty = 0
            Sum_atqty = 0
            tmpaamt = 0
            Suniq_rqty1 = 0
            unique_sqty = 0
            tempamount = 0
            tmpsampt = 0

            Dim Rs1 As New ADODB.Recordset
            ' The finished SQL is executed in one call, and the resulting recordset is read
            ' forward once below.
            Rs1 = QueryExecutor.RunSqlQueryReturn(SELECTQUERY1, 1)

            ' RecCnt is not declared in this method. It is restarted at 1 here and counts the
            ' records read, to drive the progress bar.
            RecCnt = 1
            While Not Rs1.EOF
                ' An abort request stops the loop before the current record is shown. Rows already
                ' added stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If

                ' The percentage needs RecordCount. On the 50th of 200 records the bar is set to
                ' 25. When there are no records the loop body never runs, so no division happens.
                PrgressBar.Value = (RecCnt / Rs1.RecordCount) * 100
                RecCnt = RecCnt + 1

                ' Every slot used by any layout is blanked so a row never shows text left over
                ' from the previous record.
                str(0) = ""
                str(1) = ""
                str(2) = ""
                str(3) = ""
                str(4) = ""
                str(5) = ""
                str(6) = ""
                str(7) = ""
                str(8) = ""
                str(9) = ""
                str(10) = ""
                str(11) = ""
                str(12) = ""
                str(13) = ""
                str(14) = ""
                str(15) = ""
                str(16) = ""
                str(17) = ""
                str(18) = ""
                str(19) = ""
                str(20) = ""
                str(21) = ""
                str(22) = ""
                str(23) = ""
                str(24) = ""
                str(25) = ""
                str(26) = ""
                str(27) = ""
                str(28) = ""
                str(29) = ""
                str(30) = ""
                str(31) = ""
                str(32) = ""
                str(33) = ""
                str(34) = ""
                str(35) = ""
                str(36) = ""
                str(37) = ""

                ' Cnt walks the columns in the same order they were added. Each optional Price or
                ' Amount column advances it only when item 7 is "Y", which keeps the row aligned
                ' with the headers.
                Cnt = 0
                ' The query returns only methods 1 and 2, so any record that is not method 1 is
                ' handled as a method 2 adjustment row.
                If Rs1.Fields("method").Value = 1 Then

                    ' tmpAmount is the absolute method 1 amount total, or 0 when it is NULL. It
                    ' feeds the price and amount cells of this row.
                    If IsDBNull(Rs1.Fields("amt").Value) Then
                        tmpAmount = 0
                    Else
                        If Rs1.Fields("amt").Value < 0 Then
                            tmpAmount = Rs1.Fields("amt").Value * -1
                        Else
                            tmpAmount = Rs1.Fields("amt").Value
                        End If
                    End If
                    ' The jobid fills the first column, headed "Ref. No.".
                    str(Cnt) = Rs1.Fields("jobid").Value
                    Cnt = Cnt + 1
                    If AppGlobals.Comp_CompanyDateType = EngDate Then
                        str(Cnt) = ConvertDate(Rs1.Fields("dated").Value)
                    Else
                        str(Cnt) = Format(Rs1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Cnt = Cnt + 1
                    If AppGlobals.Comp_CompanyDateType = EngDate Then
                        str(Cnt) = ConvertDate(Rs1.Fields("duedated").Value)
                    Else
                        str(Cnt) = Format(Rs1.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    Cnt = Cnt + 1
                    str(Cnt) = Trim(Rs1.Fields("vchno").Value)
                    Cnt = Cnt + 1
                    ' The numeric voucher type is shown through its short name from MasterData.
                    str(Cnt) = MasterData.Vchtype2ShortName(Rs1.Fields("vchtype").Value)
                    Cnt = Cnt + 1
                    ' pname is the name of the mastercode2 master, shown under Particulars.
                    str(Cnt) = Rs1.Fields("pname").Value
                    Cnt = Cnt + 1
                    ' All mode, method 1: each unit block shows unit and ordered quantity, leaves
                    ' adjusted and pending blank, and adds Price when requested.
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(Rs1.Fields("munit").Value) Then
                            str(Cnt) = Rs1.Fields("munit").Value
                        End If
                        Cnt = Cnt + 1
                        ' The ordered main quantity goes to index 7, and the same index in
                        ' Throw_Total_Footer keeps its column total.
                        str(Cnt) = ReverseSignValue(Rs1.Fields("mqty1").Value, 2)
                        ' An empty footer entry is set to 0 first, because the addition below
                        ' works on the stored text and needs it to be numeric.
                        If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                            Throw_Total_Footer(Cnt) = 0
                        End If
                        ' The stored total text is added numerically to this row's quantity. Rows
                        ' of 40 and 60 leave the result for 100 in slot 7.
                        Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("mqty1").Value), 2)
                        Cnt = Cnt + 1
                        ' Adjusted and pending cells stay blank on method 1 rows; only method 2
                        ' rows fill them.
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' Price is the absolute amount over the quantity: an amount of -500
                            ' over a quantity of 50 gives 10.
                            str(Cnt) = ReverseSignValue(tmpAmount / Rs1.Fields("mqty1").Value, 2)
                            Cnt = Cnt + 1
                        End If
                        ' The alternate unit lands at index 11 when a main Price column exists,
                        ' and at 10 otherwise. This is why every Price step advances Cnt only
                        ' inside the same flag test.
                        If Not IsDBNull(Rs1.Fields("aunit").Value) Then
                            str(Cnt) = Rs1.Fields("aunit").Value
                        End If
                        Cnt = Cnt + 1
                        str(Cnt) = ReverseSignValue(Rs1.Fields("aqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                            Throw_Total_Footer(Cnt) = 0
                        End If
                        Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("aqty1").Value), 2)

                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The same total amount is divided by the alternate quantity, so each
                            ' unit block shows its own rate for one amount.
                            str(Cnt) = ReverseSignValue(tmpAmount / Rs1.Fields("aqty1").Value, 2)
                            Cnt = Cnt + 1

                        End If
                        If Not IsDBNull(Rs1.Fields("sunit").Value) Then
                            str(Cnt) = Rs1.Fields("sunit").Value
                        End If
                        Cnt = Cnt + 1
                        str(Cnt) = ReverseSignValue(Rs1.Fields("sqty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                            Throw_Total_Footer(Cnt) = 0
                        End If
                        Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("sqty1").Value), 2)

                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        ' The Amount column exists only after the sub block, so it is filled, and
                        ' its footer total kept, only here.
                        If ReportFilters.Item(7) = "Y" Then
                            str(Cnt) = ReverseSignValue(tmpAmount / Rs1.Fields("sqty1").Value, 2)
                            Cnt = Cnt + 1
                            str(Cnt) = ReverseSignValue(tmpAmount, 2)

                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + tmpAmount, 2)

                            Cnt = Cnt + 1

                        End If

                    Else
                        ' Single-unit mode, method 1: one block of unit, ordered quantity, two
                        ' blank cells, then Price and Amount when requested.
                        If Not IsDBNull(Rs1.Fields("unit").Value) Then
                            str(Cnt) = Rs1.Fields("unit").Value
                        End If
                        Cnt = Cnt + 1
                        str(Cnt) = ReverseSignValue(Rs1.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                            Throw_Total_Footer(Cnt) = 0
                        End If
                        Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("qty1").Value), 2)
                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        str(Cnt) = ""

                        Cnt = Cnt + 1
                        If ReportFilters.Item(7) = "Y" Then

                            ' Price equals amount over quantity, as in All mode. An amount of 300
                            ' over a quantity of 20 gives 15.
                            str(Cnt) = ReverseSignValue(tmpAmount / Rs1.Fields("qty1").Value, 2)
                            Cnt = Cnt + 1
                            str(Cnt) = ReverseSignValue(tmpAmount, 2)

                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + tmpAmount, 2)

                            Cnt = Cnt + 1
                        End If
                    End If

                    lvitem = New ListViewItem(str)
                    ' The Tag joins vchcode, series code and vchtype, each followed by a
                    ' semicolon, for example "105;3;11;".
                    lvitem.Tag = Rs1.Fields("vchcode").Value & ";" & Rs1.Fields("series").Value & ";" & Rs1.Fields("vchtype").Value & ";"

                    MastList.Items.Add(lvitem)
                Else
                    ' tmpsamt is the absolute method 1 amount total (tlamt), or 0 when NULL.
                    ' Divided by the ordered total, it prices the pending balance.
                    If IsDBNull(Rs1.Fields("tlamt").Value) Then
                        tmpsamt = 0
                    Else
                        If Rs1.Fields("tlamt").Value < 0 Then
                            tmpsamt = Rs1.Fields("tlamt").Value * -1
                        Else
                            tmpsamt = Rs1.Fields("tlamt").Value
                        End If
                    End If

                    ' The leading six columns are filled exactly as for method 1 rows.
                    str(Cnt) = Rs1.Fields("jobid").Value
                    Cnt = Cnt + 1
                    If AppGlobals.Comp_CompanyDateType = EngDate Then
                        str(Cnt) = ConvertDate(Rs1.Fields("dated").Value)
                    Else
                        str(Cnt) = Format(Rs1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Cnt = Cnt + 1
                    If AppGlobals.Comp_CompanyDateType = EngDate Then
                        str(Cnt) = ConvertDate(Rs1.Fields("duedated").Value)
                    Else
                        str(Cnt) = Format(Rs1.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    Cnt = Cnt + 1
                    str(Cnt) = Trim(Rs1.Fields("vchno").Value)
                    Cnt = Cnt + 1
                    str(Cnt) = MasterData.Vchtype2ShortName(Rs1.Fields("vchtype").Value)
                    Cnt = Cnt + 1
                    str(Cnt) = Rs1.Fields("pname").Value
                    Cnt = Cnt + 1
                    ' All mode, method 2: each unit block shows unit, a blank ordered cell, the
                    ' adjusted quantity and the running pending balance, plus Price when
                    ' requested.
                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(Rs1.Fields("munit").Value) Then
                            str(Cnt) = Rs1.Fields("munit").Value
                        End If
                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        ' The adjusted quantity is shown and totalled as an absolute value, so a
                        ' field value of -30 or 30 both display 30.
                        If Rs1.Fields("mqty1").Value < 0 Then
                            str(Cnt) = ReverseSignValue(Rs1.Fields("mqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("mqty1").Value * -1), 2)
                            Cnt = Cnt + 1
                        Else
                            str(Cnt) = ReverseSignValue(Rs1.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("mqty1").Value), 2)
                            Cnt = Cnt + 1
                        End If
                        ' sumamt1 is the method 1 main total (tlmqty1), with NULL read as 0. It is
                        ' used only when seeding the balance.
                        If IsDBNull(Rs1.Fields("tlmqty1").Value) Then
                            sumamt1 = 0
                        Else
                            sumamt1 = Rs1.Fields("tlmqty1").Value
                        End If

                        ' The negated value is written back into the recordset field, so the lines
                        ' below read the original signed sum. A query value of 30 becomes -30.
                        Rs1.Fields("mqty1").Value = Rs1.Fields("mqty1").Value * -1


                        ' The first method 2 row seeds the balance from the ordered total; later
                        ' rows ignore their own tlmqty1. Ordered 100 with adjustments of 30 and
                        ' then 20 give pending values of 70 and then 50.
                        If unique_mqty = 0 Then
                            Sum_mqty = sumamt1 + Rs1.Fields("mqty1").Value
                            unique_mqty = 1
                        Else
                            Sum_mtqty = Sum_mqty + Rs1.Fields("mqty1").Value
                            Sum_mqty = Sum_mtqty
                        End If
                        ' The pending balance is displayed without sign, so an over-adjusted
                        ' balance of -10 shows as 10.
                        If Sum_mqty < 0 Then
                            str(Cnt) = ReverseSignValue(Sum_mqty * -1, 2)
                            Cnt = Cnt + 1
                        Else
                            str(Cnt) = ReverseSignValue(Sum_mqty, 2)
                            Cnt = Cnt + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then

                            ' The price is the average ordered rate, the amount total over the
                            ' ordered main total: 500 over 100 gives 5. It is left blank when the
                            ' total is NULL.
                            If Not IsDBNull(Rs1.Fields("tlmqty1").Value) Then str(Cnt) = ReverseSignValue(tmpsamt / Rs1.Fields("tlmqty1").Value, 2)
                            Cnt = Cnt + 1

                        End If

                        If Not IsDBNull(Rs1.Fields("aunit").Value) Then
                            str(Cnt) = Rs1.Fields("aunit").Value
                        End If
                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        ' The alternate block repeats the main logic with aqty1 and tlaqty1: the
                        ' absolute adjusted quantity goes into the cell and its footer total.
                        If Rs1.Fields("aqty1").Value < 0 Then
                            str(Cnt) = ReverseSignValue(Rs1.Fields("aqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("aqty1").Value * -1), 2)
                            Cnt = Cnt + 1
                        Else
                            str(Cnt) = ReverseSignValue(Rs1.Fields("aqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("aqty1").Value), 2)
                            Cnt = Cnt + 1
                        End If
                        If IsDBNull(Rs1.Fields("tlaqty1").Value) Then
                            tmpaamt = 0
                        Else
                            tmpaamt = Rs1.Fields("tlaqty1").Value
                        End If
                        ' As with the main quantity, the field is negated in place before it is
                        ' added to the alternate running balance.
                        Rs1.Fields("aqty1").Value = Rs1.Fields("aqty1").Value * -1
                        ' The alternate balance seeds from tmpaamt (tlaqty1) on the first method 2
                        ' row, then accumulates over later rows.
                        If unique_aqty = 0 Then
                            Sum_aqty = tmpaamt + Rs1.Fields("aqty1").Value
                            unique_aqty = 1
                        Else
                            Sum_atqty = Sum_aqty + Rs1.Fields("aqty1").Value
                            Sum_aqty = Sum_atqty
                        End If
                        If Sum_aqty < 0 Then
                            str(Cnt) = ReverseSignValue(Sum_aqty * -1, 2)
                            Cnt = Cnt + 1
                        Else
                            str(Cnt) = ReverseSignValue(Sum_aqty, 2)
                            Cnt = Cnt + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then

                            ' The alternate price divides the same amount total by the alternate
                            ' ordered total.
                            If Not IsDBNull(Rs1.Fields("tlaqty1").Value) Then str(Cnt) = ReverseSignValue(tmpsamt / Rs1.Fields("tlaqty1").Value, 2)
                            Cnt = Cnt + 1

                        End If

                        If Not IsDBNull(Rs1.Fields("sunit").Value) Then
                            str(Cnt) = Rs1.Fields("sunit").Value
                        End If
                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        ' The sub block follows the same pattern with sqty1, tlsqty1 and the
                        ' Suniq_rqty1 balance.
                        If Rs1.Fields("sqty1").Value < 0 Then
                            str(Cnt) = ReverseSignValue(Rs1.Fields("sqty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("sqty1").Value * -1), 2)
                            Cnt = Cnt + 1
                        Else
                            str(Cnt) = ReverseSignValue(Rs1.Fields("sqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("sqty1").Value), 2)
                            Cnt = Cnt + 1
                        End If
                        If IsDBNull(Rs1.Fields("tlsqty1").Value) Then
                            tmpsampt = 0
                        Else
                            tmpsampt = Rs1.Fields("tlsqty1").Value
                        End If
                        Rs1.Fields("sqty1").Value = Rs1.Fields("sqty1").Value * -1

                        ' The sub balance seeds from tmpsampt (tlsqty1) on the first method 2 row,
                        ' then adds each negated sub quantity.
                        If unique_sqty = 0 Then
                            Suniq_rqty1 = tmpsampt + Rs1.Fields("sqty1").Value
                            unique_sqty = 1
                        Else
                            tempamount = Suniq_rqty1 + Rs1.Fields("sqty1").Value
                            Suniq_rqty1 = tempamount
                        End If
                        If Suniq_rqty1 < 0 Then
                            str(Cnt) = ReverseSignValue(Suniq_rqty1 * -1, 2)
                            Cnt = Cnt + 1
                        Else
                            str(Cnt) = ReverseSignValue(Suniq_rqty1, 2)
                            Cnt = Cnt + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then

                            ' The sub price divides the amount total by the sub ordered total.
                            If Not IsDBNull(Rs1.Fields("tlsqty1").Value) Then str(Cnt) = ReverseSignValue(tmpsamt / Rs1.Fields("tlsqty1").Value, 2)
                            Cnt = Cnt + 1

                            ' The pending amount is the main-unit rate times the main pending
                            ' balance, whatever the alt and sub balances are. A rate of 5 with 70
                            ' pending gives 350.
                            If Not IsDBNull(Rs1.Fields("tlmqty1").Value) Then str(Cnt) = ReverseSignValue(tmpsamt / Rs1.Fields("tlmqty1").Value * Sum_mqty, 2)

                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            ' The Amount footer collects the pending values, so after rows with
                            ' 350 and then 250 pending it holds the result for 600.
                            If Not IsDBNull(Rs1.Fields("tlmqty1").Value) Then Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(tmpsamt / Rs1.Fields("tlmqty1").Value * Sum_mqty), 2)
                            Cnt = Cnt + 1
                        End If

                    Else
                        ' Single-unit mode, method 2: unit, blank ordered cell, absolute adjusted
                        ' quantity, pending balance, and optional Price and Amount.
                        If Not IsDBNull(Rs1.Fields("unit").Value) Then
                            str(Cnt) = Rs1.Fields("unit").Value
                        End If
                        Cnt = Cnt + 1
                        str(Cnt) = ""
                        Cnt = Cnt + 1
                        If Rs1.Fields("qty1").Value < 0 Then
                            str(Cnt) = ReverseSignValue(Rs1.Fields("qty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("qty1").Value * -1), 2)
                            Cnt = Cnt + 1
                        Else
                            str(Cnt) = ReverseSignValue(Rs1.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(Rs1.Fields("qty1").Value), 2)
                            Cnt = Cnt + 1
                        End If
                        ' tmpmamt is the ordered total (tlqty1), or 0 when NULL. It seeds this
                        ' mode's balance.
                        If IsDBNull(Rs1.Fields("tlqty1").Value) Then
                            tmpmamt = 0
                        Else
                            tmpmamt = Rs1.Fields("tlqty1").Value
                        End If
                        ' Here qty1 is subtracted rather than negated and added, which gives the
                        ' same arithmetic: ordered 100 less a qty1 of 30 leaves 70 pending.
                        If unique_qty = 0 Then
                            Sum_qty = tmpmamt - Rs1.Fields("qty1").Value
                            unique_qty = 1
                        Else
                            Sum_tqty = Sum_qty - Rs1.Fields("qty1").Value
                            Sum_qty = Sum_tqty
                        End If
                        If Sum_qty < 0 Then
                            str(Cnt) = ReverseSignValue(Sum_qty * -1, 2)
                            Cnt = Cnt + 1
                        Else
                            str(Cnt) = ReverseSignValue(Sum_qty, 2)
                            Cnt = Cnt + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then

                            ' The price is the amount total over the ordered total, blank when the
                            ' total is NULL.
                            If Not IsDBNull(Rs1.Fields("tlqty1").Value) Then str(Cnt) = ReverseSignValue(tmpsamt / Rs1.Fields("tlqty1").Value, 2)
                            Cnt = Cnt + 1
                            ' The pending amount is the rate times Sum_qty. A rate of 5 with 70
                            ' pending gives 350, and the same value is added to the Amount footer
                            ' below.
                            If Not IsDBNull(Rs1.Fields("tlqty1").Value) Then str(Cnt) = ReverseSignValue(tmpsamt / Rs1.Fields("tlqty1").Value * Sum_qty, 2)

                            If Len(Trim(Throw_Total_Footer(Cnt))) = 0 Then
                                Throw_Total_Footer(Cnt) = 0
                            End If
                            If Not IsDBNull(Rs1.Fields("tlqty1").Value) Then Throw_Total_Footer(Cnt) = ReverseSignValue(Throw_Total_Footer(Cnt) + CDbl(tmpsamt / Rs1.Fields("tlqty1").Value * Sum_qty), 2)

                            Cnt = Cnt + 1

                        End If
                    End If

                    lvitem = New ListViewItem(str)
                    ' The Tag has the same semicolon-joined format as on method 1 rows.
                    lvitem.Tag = Rs1.Fields("vchcode").Value & ";" & Rs1.Fields("series").Value & ";" & Rs1.Fields("vchtype").Value & ";"

                    MastList.Items.Add(lvitem)
                End If
                ' Advances to the next record; without this the loop would reread the same row
                ' forever.
                Rs1.MoveNext()
            End While
            ' The recordset is closed only when the loop ends or is aborted.
            Rs1.Close()
        End If
        ' These view settings run on both paths, so the list shows as a grid with full-row
        ' selection even after the short path.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Both paths finish by setting the shared abort flags and hiding the progress bar, so
        ' after every call reportAbort is True.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
