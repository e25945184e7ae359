' Builds the party-wise pending job-work-in report for one item, party and job id, and fills a
' ListView with it. Columns are added for the chosen unit mode and the header labels are set from
' the filter list. One SQL query then unions order rows (method 1) with adjustment rows (method 2)
' and orders them by date, job id and method. Order rows show ordered quantities, price and
' amount; adjustment rows show the adjusted quantity and a pending balance that is seeded on the
' first adjustment row and carried through every later one. Column sums go into the caller's
' Throw_Total_Footer array, indexed by ListView column, and the helper region forwards many alias
' names to a few shared helpers and AppGlobals instances.
Partial Public Class MixReport2

    ''' <summary>
    ''' ReportFilters is read by position: 0 party name, 1 job id, 2 item name, 3 and 4 the from and
    ''' to dates, 5 "Due" to filter on due date instead of voucher date, 6 the unit mode ("All",
    ''' "Main", "Alternate" or "Sub"), 7 "Y" to add price and amount columns, 8 and 9 the refcode
    ''' and rectype, and 10 to 14 the five parameter filters. Throw_Total_Footer is indexed by
    ''' ListView column, so it needs at least as many slots as the columns added below (22 in the
    ''' widest layout). ReportReload is ByRef so this method can mark the report as loaded for the
    ''' caller.
    ''' </summary>
    Public Sub loadPendingJobWorkInPartywiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                                                   ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label,
                                                   ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                                                   ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                                                   ByRef SelectedMaster() As String,
                                                   ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        '        <variable> Rs1 = Report Recordset

        '** IF THIS FORM IS ALREADY LOADED THEN RETURN **

        If RefreshReport.Checked = True And ReportReload = True Then
            ' Refresh is checked and the report is already loaded, so nothing is rebuilt. This
            ' branch only raises the abort flags and hides the progress bar, and the current rows
            ' stay in the list. The caller has to set ReportReload back to False to force a new
            ' query while Refresh stays checked.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False 'Hide the Progress Bar
            ' Processes pending window messages so the hidden progress bar is repainted before the
            ' method returns.
            Application.DoEvents()
        Else
            ' Marks the report as loaded through the ByRef flag. The next call with Refresh
            ' checked therefore takes the branch above instead of running the query again.
            ReportReload = True

            '** DECLARE AND CREATE THE HEADERS FOR THE REPORT **

            Dim NewItem As ListViewItem
            ' Row buffer of 41 strings, indices 0 to 40. The widest layout (all units with prices)
            ' writes indices 0 to 21. The whole array becomes one ListViewItem, and entries past
            ' the last column are not shown in Details view.
            Dim REPORTHEADERS(40) As String
            Dim col As Integer
            Dim id_of_masterconfig As Integer
            Dim id_of_master6 As Long
            Dim parano As Integer
            Dim opmst6code As Long
            Dim macode As Long
            Dim conditionstring As String
            Dim SQLQuery As String
            Dim vchtype As String
            ' wasulfcqty_sub holds the absolute amt of the current method-1 row. wasulfcqty holds
            ' the absolute tlamt, the total order amount, of the current method-2 row. Both are
            ' used as the numerator of the price and amount cells.
            Dim wasulfcqty, wasulfcqty_sub As Double
            Dim totalulamt As Double
            ' These three act as 0/1 flags that record whether the main, alternate and sub pending
            ' balances have been seeded. They are set to 0 once per run, before the loop, and
            ' never per job id or per date.
            Dim p_grandwasulamt, p_grandwasulfcamt, p_totalulamt As Double

            Dim vchcodemain As Long

            ' Hold the tl total that the current method-2 row read for each unit. In All mode the
            ' main total sits in grandtlrealqty; grandtlrealqtym is used by the single-unit modes.
            Dim grandtlrealqty, grandtlrealqtym, grandtlrealqtya, grandtlrealqtys As Double

            ' The signed running pending balances for the main, single-unit, alternate and sub
            ' figures. Only their displayed values are made positive; the stored sign carries on
            ' to the next row.
            Dim grandpartyrealqty, grandpartyrealqtym, grandpartyrealqtya, grandpartyrealqtys As Double

            Dim conditionstring1 As String
            Dim refcodeFilter As String
            Dim rectypeFilter As String

            LableHading.Text = "Pending Job Work In Party wise Parameters details"

            ' Comma-separated voucher types pasted into every "vchtype in(...)" clause. The order
            ' part filters its rows and all its sums on this list. The adjustment part uses it
            ' only for the tl order totals, not for its own rows or adjusted sums.
            vchtype = "11,4"
            ' Columns are removed as well as rows, because the column set depends on filters 6 and
            ' 7 and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            '** DISPLAY THE FILTERS SELECTED AS SELECTION HEADER **

            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Throw_Total_Footer reaches ClearReportLabels here, before any row adds to it. The
            ' row code treats any blank footer slot as 0 before adding, so totals start from
            ' whatever this call leaves in the array.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            '********* SET THE MASTER PARAMETER CONFIGURATION *********
            Dim Mredr As MasterConfig.udtMasterItemGrp = AppGlobals.MasterSettings.LoadItemGrpMaster(AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0)))

            '********* SET THE COLUMN SETTINGS OF THE LISTVIEW MASTERS *********
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            ' The six fixed columns take indices 0 to 5. The row loop writes cells through a
            ' running index, so its order of writes must match the order in which columns are
            ' added here.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            ' In All mode each unit gets Unit, Ord., Adj. and Pending columns, plus a Price when
            ' filter 7 is "Y", and one Amount closes the row. That gives 22 columns with prices
            ' (Amount at index 21) or 18 without. With prices the main Ord. column is at index 7,
            ' the alternate at 12 and the sub at 17.
            If ReportFilters.Item(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' The Price columns are tied to filter 7 in the same way in the row code. Adding
                ' or removing one here without matching the row loop would shift every later cell.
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
                ' The last unit carries both its Price and the single Amount column of the All
                ' layout.
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

                End If
            Else
                ' Single-unit layout: Unit at 6, Ord. at 7, Adj. at 8 and Pending at 9. With
                ' filter 7 set to "Y", Price follows at 10 and Amount at 11.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters.Item(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

                End If
            End If

            '** SET THE HEADER NAME **

            Lbl_Header3.Text = "Para 1 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters.Item(10)) _
            & ",Para 2 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters.Item(11)) _
            & ",Para 3 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters.Item(12)) _
            & ",Para 4 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters.Item(13)) _
            & ",Para 5 : " & AppGlobals.MasterData.MasterParameterCode2Name(ReportFilters.Item(14))

            '**************SETTING HEADER DATE FROM AND TO DATE  *************
            If AppGlobals.Comp_CompanyDateType = ENGDateType Then
                ' The header date format follows the company date type: ENG2DMY for ENGDateType,
                ' otherwise dd-MM-yyyy. The second branch parses filters 3 and 4 with CDate under
                ' the current culture, so text that does not parse throws InvalidCastException.
                Lbl_Header2.Text = "From : " & ENG2DMY(ReportFilters.Item(3)) & " To : " & ENG2DMY(ReportFilters.Item(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' '*****' SET THE HEADER NAME 
            Lbl_Header4.Text = "Party Name : " & ReportFilters.Item(0)


            '****************** CREATE THE HEADERS FOR EACH ITEM IN THE REPORT ******************
            Dim Rs1 As ADODB.Recordset


            vchcodemain = -1
            ' Starts empty so that, with no parameter filters, nothing extra is added to the order
            ' part's WHERE clause.
            conditionstring1 = ""
            ' The refcode and rectype filters go through CLng and invariant ToString, so they are
            ' pasted into the SQL as plain integer literals with no culture separators. "12" stays
            ' "12". A fractional value is rounded to even, so "2.5" gives "2". Non-numeric text
            ' throws InvalidCastException here, before any query runs.
            refcodeFilter = CLng(ReportFilters.Item(8)).ToString(System.Globalization.CultureInfo.InvariantCulture)
            rectypeFilter = CLng(ReportFilters.Item(9)).ToString(System.Globalization.CultureInfo.InvariantCulture)


            ' Shared predicate for the correlated sums. It limits inner lines (alias ip) to the
            ' date window on due date or voucher date, following filter 5, with the bounds in the
            ' form ENG2INTDate returns. It also requires all five parameters to equal those of the
            ' outer vchjobdetails row. It starts with " and " because it is appended after other
            ' conditions inside each subquery.
            If ReportFilters.Item(5) = "Due" Then
                conditionstring = " and ip.duedated>=" & ENG2INTDate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.duedated<=" & ENG2INTDate(CDate(ReportFilters.Item(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            Else
                conditionstring = " and ip.dated>=" & ENG2INTDate(CDate(ReportFilters.Item(3)), 0, False) & " and ip.dated<=" & ENG2INTDate(CDate(ReportFilters.Item(4)), 0, False) & " and ip.para1=vchjobdetails.para1 and ip.para2=vchjobdetails.para2 and ip.para3=vchjobdetails.para3 and ip.para4=vchjobdetails.para4 and ip.para5=vchjobdetails.para5"
            End If
            'Main Sql

            SQLQuery = "select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            ' Part one of the union returns order lines. Series comes from tran1 by voucher code,
            ' and the item name (Iname) and party name (pname) come from master1 by code.
            SQLQuery = SQLQuery & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"

            ' In the order part the quantity sums are not tied to the row's voucher. Each sums
            ' every method-1 line with the same item, listed voucher types, rectype, refcode and
            ' five parameters within the date window. So every order row with the same parameters
            ' shows the same ordered total. The tl and p columns are constant 0 here so the column
            ' list lines up with the adjustment part.
            If ReportFilters.Item(6) = "All" Then
                SQLQuery = SQLQuery & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as mqty1,0 as tlmqty1,0 as pmqty1,"

                ' Unit names come from the item's own master1 row (mastertype 6): v1 names the
                ' main unit, v4 the alternate and v8 the sub unit. The matching quantities are
                ' vchjobdetails v3, v8 and v13.
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "

                SQLQuery = SQLQuery & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as aqty1,0 as tlaqty1,0 as paqty1,"

                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "

                SQLQuery = SQLQuery & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as sqty1,0 as tlsqty1,0 as psqty1,"

                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' The single-unit modes put the chosen unit's sum under the common names qty1,
                ' tlqty1, pqty1 and unit. The row loop reads these names whenever the mode is not
                ' All, and only Main, Alternate and Sub define them.
                SQLQuery = SQLQuery & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                SQLQuery = SQLQuery & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                SQLQuery = SQLQuery & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as qty1,0 as tlqty1,0 as pqty1,"

                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            End If
            ' amt is the v15 sum over the same method-1 scope as the quantities. tlamt is a
            ' constant 0 and only keeps the two union parts the same width.
            SQLQuery = SQLQuery & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as amt,0 as tlamt"

            If ReportFilters.Item(5) = "Due" Then
                ' Order rows must be method 1 with the given rectype and a listed voucher type,
                ' and fall inside the date window on the same date field that conditionstring
                ' uses.
                SQLQuery = SQLQuery & "  from vchjobdetails where  method=1 and rectype = " & rectypeFilter & "  and vchtype in(" & vchtype & ")  and duedated>=" & ENG2INTDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & ENG2INTDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                SQLQuery = SQLQuery & "  from vchjobdetails where  method=1 and rectype = " & rectypeFilter & "  and vchtype in(" & vchtype & ")  and dated>=" & ENG2INTDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & ENG2INTDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            ' The item and party names are turned into codes with MasterName2Code (master types 6
            ' and 2) and pasted in as numbers. So the whole result always covers a single item and
            ' a single party.
            SQLQuery = SQLQuery & " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            SQLQuery = SQLQuery & " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""

            ' Single quotes in the job id are doubled so the text stays inside its SQL literal;
            ' A'1 becomes 'A''1'.
            SQLQuery = SQLQuery & " and jobid = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and refcode = " & refcodeFilter & "  and rectype = " & rectypeFilter & ""

            ' Order rows are further limited to vouchers whose tran1 row has matissrectype 11. The
            ' adjustment part has no such limit.
            SQLQuery = SQLQuery & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(11))"


            ' Mredr was loaded from the item name (filter 2) through MasterName2Code,
            ' MasterCode2ParGrpCode and LoadItemGrpMaster. When its ParameterConfigType is 0, each
            ' parameter name is looked up with group -1. Otherwise it is looked up with the item's
            ' own parameter group, which is computed again into opmst6code. An empty filter adds
            ' no condition for that parameter.
            If Mredr.ParameterConfigType = 0 Then
                If ReportFilters.Item(10) <> "" Then
                    ' MasterParaName2Code takes the name, the parameter position 1 to 5, 0 and the
                    ' group. A result of 0 means the stored value is compared with the typed text.
                    ' Any other result is compared with the literal prefix followed by the code,
                    ' so a returned 17 gives " and para1 = '@#@#@#17'".
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                    If parano = 0 Then
                        ' Quotes are doubled the same way as for the job id, so a name containing
                        ' an apostrophe still forms a valid literal.
                        conditionstring1 = conditionstring1 & " and para1 = '" & Replace(ReportFilters.Item(10), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para1 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para2 = '" & Replace(ReportFilters.Item(11), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para2 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para3 = '" & Replace(ReportFilters.Item(12), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para3 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para4 = '" & Replace(ReportFilters.Item(13), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para4 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para5 = '" & Replace(ReportFilters.Item(14), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para5 = '@#@#@#" & parano & "'"

                    End If
                End If
            Else
                ' Same chain as the Mredr lookup (item name to code to parameter group). The
                ' result scopes the parameter name lookups to this item's group.
                opmst6code = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0))

                If ReportFilters.Item(10) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, opmst6code)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para1 = '" & Replace(ReportFilters.Item(10), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para1 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, opmst6code)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para2 = '" & Replace(ReportFilters.Item(11), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para2 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, opmst6code)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para3 = '" & Replace(ReportFilters.Item(12), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para3 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, opmst6code)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para4 = '" & Replace(ReportFilters.Item(13), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para4 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, opmst6code)
                    If parano = 0 Then
                        conditionstring1 = conditionstring1 & " and para5 = '" & Replace(ReportFilters.Item(14), "'", "''") & "'"
                    Else
                        conditionstring1 = conditionstring1 & " and para5 = '@#@#@#" & parano & "'"

                    End If
                End If
            End If

            ' The parameter conditions go to the outer WHERE only, not into the correlated sums.
            ' The group by lists every plain selected column, giving one row per distinct date,
            ' job, item, party, voucher and parameter combination.
            SQLQuery = SQLQuery & "" & conditionstring1 & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
            ' union all keeps every row of both parts. Column names come from the first part and
            ' columns are matched by position, so the adjustment part must list the same columns
            ' in the same order. Changing either part means changing the other.
            SQLQuery = SQLQuery & " union all "
            ' Part two returns adjustment lines (method 2) with the same leading columns, series
            ' and names as the order part.
            SQLQuery = SQLQuery & " select dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchjobdetails.vchcode) as series,(select name from master1 as m where m.code=vchjobdetails.mastercode1)as Iname,"
            SQLQuery = SQLQuery & "(select name from master1 as m where m.code=vchjobdetails.mastercode2)as pname,"


            If ReportFilters.Item(6) = "All" Then
                ' The adjusted quantity is the negated v3 sum of the method-2 lines of this row's
                ' own voucher, since ip.vchcode is tied to the outer row. Unlike the order total,
                ' it is not limited to the listed voucher types.
                SQLQuery = SQLQuery & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=2) as mqty1,"

                ' tlmqty1 repeats the order part's total for the same item and parameters. The row
                ' loop uses it as the seed of the pending balance and as the divisor of the
                ' average price.
                SQLQuery = SQLQuery & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as tlmqty1,"

                ' The p column sums v3 over every method of the same voucher, with no method
                ' filter.
                SQLQuery = SQLQuery & " (select sum(v3) from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & ") as pmqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as munit, "
                SQLQuery = SQLQuery & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=2) as aqty1,"

                SQLQuery = SQLQuery & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as tlaqty1,"

                SQLQuery = SQLQuery & " (select sum(v8) from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & ") as paqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as aunit, "
                SQLQuery = SQLQuery & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=2) as sqty1,"

                SQLQuery = SQLQuery & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as tlsqty1,"

                SQLQuery = SQLQuery & " (select sum(v13) from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & ") as psqty1,"

                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters.Item(6) = "Main" Then
                ' Single-unit version of the same three figures, under the common qty1, tlqty1 and
                ' pqty1 names.
                SQLQuery = SQLQuery & " (select sum(v3)*-1 from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=2) as qty1,"

                SQLQuery = SQLQuery & " (select sum(v3) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as tlqty1,"

                SQLQuery = SQLQuery & " (select sum(v3) from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & ") as pqty1,"

                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Alternate" Then
                SQLQuery = SQLQuery & " (select sum(v8)*-1 from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=2) as qty1,"

                SQLQuery = SQLQuery & " (select sum(v8) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as tlqty1,"

                SQLQuery = SQLQuery & " (select sum(v8) from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & ") as pqty1,"
                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "
            ElseIf ReportFilters.Item(6) = "Sub" Then
                SQLQuery = SQLQuery & " (select sum(v13)*-1 from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=2) as qty1,"

                SQLQuery = SQLQuery & " (select sum(v13) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as tlqty1,"

                SQLQuery = SQLQuery & " (select sum(v13) from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & ") as pqty1,"

                SQLQuery = SQLQuery & "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchjobdetails.mastercode1  and m.mastertype=6))as unit, "

            End If
            ' amt is the negated v15 sum of this voucher's method-2 lines. tlamt is the total
            ' order amount of the same scope as the tl quantities, and on adjustment rows it feeds
            ' wasulfcqty.
            SQLQuery = SQLQuery & " (select sum(v15)*-1 from vchjobdetails as ip where ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & " and ip.vchcode=vchjobdetails.vchcode  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=2) as amt,"

            SQLQuery = SQLQuery & " (select sum(v15) from vchjobdetails as ip where ip.vchtype in(" & vchtype & ")  and ip.rectype = " & rectypeFilter & "  and ip.mastercode1=vchjobdetails.mastercode1 " & conditionstring & "  and ip.vchtype<>0     and ip.refcode=" & refcodeFilter & "  and ip.method=1) as tlamt"


            If ReportFilters.Item(5) = "Due" Then
                ' Adjustment rows need method 2, the rectype and the date window. They are not
                ' filtered on voucher type or on the tran1 matissrectype, unlike order rows.
                SQLQuery = SQLQuery & "  from vchjobdetails where method=2 and rectype = " & rectypeFilter & "  and duedated>=" & ENG2INTDate(CDate(ReportFilters.Item(3)), 0, False) & "  and duedated<=" & ENG2INTDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            Else
                SQLQuery = SQLQuery & "  from vchjobdetails where method=2 and rectype = " & rectypeFilter & " and dated>=" & ENG2INTDate(CDate(ReportFilters.Item(3)), 0, False) & "  and dated<=" & ENG2INTDate(CDate(ReportFilters.Item(4)), 0, False) & ""
            End If
            SQLQuery = SQLQuery & " and mastercode1 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0) & "  "
            SQLQuery = SQLQuery & " and mastercode2 = " & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ""
            SQLQuery = SQLQuery & " and jobid = '" & Replace(ReportFilters.Item(1), "'", "''") & "' and refcode = " & refcodeFilter & "  and rectype = " & rectypeFilter & ""


            ' Each union part has its own WHERE clause, so the parameter conditions are built a
            ' second time. Here they are appended straight to the query instead of going through
            ' conditionstring1.
            If Mredr.ParameterConfigType = 0 Then
                If ReportFilters.Item(10) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, -1)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para1 = '" & Replace(ReportFilters.Item(10), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para1 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, -1)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para2 = '" & Replace(ReportFilters.Item(11), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para2 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, -1)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para3 = '" & Replace(ReportFilters.Item(12), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para3 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, -1)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para4 = '" & Replace(ReportFilters.Item(13), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para4 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, -1)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para5 = '" & Replace(ReportFilters.Item(14), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para5 = '@#@#@#" & parano & "'"

                    End If
                End If
            Else
                opmst6code = AppGlobals.MasterData.MasterCode2ParGrpCode(AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 6, 0))

                If ReportFilters.Item(10) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(10), 1, 0, opmst6code)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para1 = '" & Replace(ReportFilters.Item(10), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para1 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(11) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(11), 2, 0, opmst6code)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para2 = '" & Replace(ReportFilters.Item(11), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para2 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(12) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(12), 3, 0, opmst6code)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para3 = '" & Replace(ReportFilters.Item(12), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para3 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(13) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(13), 4, 0, opmst6code)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para4 = '" & Replace(ReportFilters.Item(13), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para4 = '@#@#@#" & parano & "'"

                    End If
                End If
                If ReportFilters.Item(14) <> "" Then
                    parano = AppGlobals.MasterData.MasterParaName2Code(ReportFilters.Item(14), 5, 0, opmst6code)
                    If parano = 0 Then
                        SQLQuery = SQLQuery & " and para5 = '" & Replace(ReportFilters.Item(14), "'", "''") & "'"
                    Else
                        SQLQuery = SQLQuery & " and para5 = '@#@#@#" & parano & "'"

                    End If
                End If
            End If

            ' The ORDER BY applies to the whole union, so rows come by date, then job id, then
            ' method. An order row therefore comes before the adjustments with the same date and
            ' job. The running balances in the loop depend on this order.
            SQLQuery = SQLQuery & " group by dated,refcode,jobid,duedated,mastercode1,method,mastercode2,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,jobid,method"

            ' All accumulators start at zero once per run. The pending balances then carry from
            ' one adjustment row to the next until the loop ends.
            wasulfcqty = 0
            wasulfcqty_sub = 0
            totalulamt = 0
            grandtlrealqty = 0
            grandtlrealqtym = 0
            grandtlrealqtya = 0
            grandtlrealqtys = 0

            grandpartyrealqty = 0
            grandpartyrealqtym = 0
            grandpartyrealqtya = 0
            grandpartyrealqtys = 0

            p_grandwasulamt = 0
            p_grandwasulfcamt = 0
            p_totalulamt = 0

            Rs1 = New ADODB.Recordset
            ' The second argument, 1, is passed through to RunSqlQueryReturn unchanged; the loop
            ' then walks the returned recordset forward with MoveNext.
            Rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SQLQuery, 1)
            Dim count As Integer
            ' count starts at 1 and is raised after each use, so the last record pushes the
            ' progress bar to 100.
            count = 1

            '******************* SCROLL THROUGH THE WHOLE TABLE *******************

            Do While Not Rs1.EOF

                '************************ ABORT THE REPORT GENERATION PROCESS IF NOTHING IS SOWN IN THE BROWSE SCREEN **********************
                If AppGlobals.reportAbort Then
                    ' Leaves the loop and keeps the rows already added. The view settings and flag
                    ' resets after the loop still run.
                    Exit Do

                End If

                ' Percent done of the records read so far; the Double result is converted to the
                ' Integer Value by rounding. With three records the bar shows 33, 67 and 100.
                PrgressBar.Value = count / Rs1.RecordCount * 100
                count = count + 1

                '************************ SET THE FIRST ELEMENT AS THE ITEM NAME FOR EACH ROW *******************
                REPORTHEADERS(0) = ""
                ' Slots 0 to 37 are blanked for each row so the cells a row skips show empty
                ' instead of the previous row's values. These include Adj. and Pending on order
                ' rows, Ord. on adjustment rows, and a null unit name.
                REPORTHEADERS(1) = ""
                REPORTHEADERS(2) = ""
                REPORTHEADERS(3) = ""
                REPORTHEADERS(4) = ""
                REPORTHEADERS(5) = ""
                REPORTHEADERS(6) = ""
                REPORTHEADERS(7) = ""
                REPORTHEADERS(8) = ""
                REPORTHEADERS(9) = ""
                REPORTHEADERS(10) = ""
                REPORTHEADERS(11) = ""
                REPORTHEADERS(12) = ""
                REPORTHEADERS(13) = ""
                REPORTHEADERS(14) = ""
                REPORTHEADERS(15) = ""
                REPORTHEADERS(16) = ""
                REPORTHEADERS(17) = ""
                REPORTHEADERS(18) = ""
                REPORTHEADERS(19) = ""
                REPORTHEADERS(20) = ""
                REPORTHEADERS(21) = ""
                REPORTHEADERS(22) = ""
                REPORTHEADERS(23) = ""
                REPORTHEADERS(24) = ""
                REPORTHEADERS(25) = ""
                REPORTHEADERS(26) = ""
                REPORTHEADERS(27) = ""
                REPORTHEADERS(28) = ""
                REPORTHEADERS(29) = ""
                REPORTHEADERS(30) = ""
                REPORTHEADERS(31) = ""
                REPORTHEADERS(32) = ""
                REPORTHEADERS(33) = ""
                REPORTHEADERS(34) = ""
                REPORTHEADERS(35) = ""
                REPORTHEADERS(36) = ""
                REPORTHEADERS(37) = ""

                ' Running column index. Each written cell is followed by col = col + 1, which
                ' keeps the buffer aligned with the ListView columns.
                col = 0

                '**************** CREATE ITEM THE REPECTIVE DATA INTO THE HEADERS OF THE REPORT *****************
                If Rs1.Fields("method").Value = 1 Then
                    ' Order row: the amount is taken as its absolute value, and a null amt counts
                    ' as 0. It is the numerator of each Price cell and the value of the Amount
                    ' cell.
                    If IsDBNull(Rs1.Fields("amt").Value) Then
                        wasulfcqty_sub = 0
                    Else
                        If Rs1.Fields("amt").Value < 0 Then
                            wasulfcqty_sub = Rs1.Fields("amt").Value * -1
                        Else
                            wasulfcqty_sub = Rs1.Fields("amt").Value
                        End If
                    End If
                    ' The job id fills the "Ref. No." column.
                    REPORTHEADERS(col) = Rs1.Fields("jobid").Value
                    col = col + 1
                    If AppGlobals.Comp_CompanyDateType = ENGDateType Then
                        ' The same company date-type choice as the header dates, applied to the
                        ' voucher date.
                        REPORTHEADERS(col) = ENG2DMY(Rs1.Fields("dated").Value)
                    Else
                        REPORTHEADERS(col) = Format(Rs1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    col = col + 1
                    If AppGlobals.Comp_CompanyDateType = ENGDateType Then
                        REPORTHEADERS(col) = ENG2DMY(Rs1.Fields("duedated").Value)
                    Else
                        REPORTHEADERS(col) = Format(Rs1.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    col = col + 1
                    ' The voucher number is trimmed of surrounding spaces.
                    REPORTHEADERS(col) = Trim(Rs1.Fields("vchno").Value)
                    col = col + 1
                    ' The numeric voucher type is shown as the short name that Vchtype2ShortName
                    ' returns.
                    REPORTHEADERS(col) = AppGlobals.MasterData.Vchtype2ShortName(Rs1.Fields("vchtype").Value)
                    col = col + 1
                    REPORTHEADERS(col) = Rs1.Fields("Iname").Value
                    col = col + 1

                    If ReportFilters.Item(6) = "All" Then

                        ' A null unit name leaves the blanked slot empty; col still advances so
                        ' the quantity stays in its own column.
                        If Not IsDBNull(Rs1.Fields("munit").Value) Then REPORTHEADERS(col) = Rs1.Fields("munit").Value
                        col = col + 1
                        REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("mqty1").Value, 2))
                        ' The footer slot is text. A blank slot is set to 0, then VB converts it
                        ' to a number, adds this row's value and stores the result re-formatted
                        ' through FormatDecimal with 2 decimals. A slot holding "150.00" plus 25.5
                        ' becomes 175.5 before formatting. The same pattern is used for every
                        ' summed column.
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("mqty1").Value), 2)
                        col = col + 1
                        REPORTHEADERS(col) = ""
                        col = col + 1
                        REPORTHEADERS(col) = ""
                        col = col + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The price is the row's amount divided by the quantity in this unit.
                            ' An amt of 500 against an mqty1 of 100 gives 5.00, and against an
                            ' aqty1 of 50 it gives 10.00.
                            REPORTHEADERS(col) = (FormatDecimal(wasulfcqty_sub / Rs1.Fields("mqty1").Value, 2))
                            col = col + 1
                        End If

                        If Not IsDBNull(Rs1.Fields("aunit").Value) Then REPORTHEADERS(col) = Rs1.Fields("aunit").Value
                        col = col + 1
                        REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("aqty1").Value, 2))
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("aqty1").Value), 2)
                        col = col + 1
                        REPORTHEADERS(col) = ""
                        col = col + 1
                        REPORTHEADERS(col) = ""
                        col = col + 1
                        If ReportFilters.Item(7) = "Y" Then
                            ' The same amount divided by the alternate quantity gives the price
                            ' per alternate unit.
                            REPORTHEADERS(col) = (FormatDecimal(wasulfcqty_sub / Rs1.Fields("aqty1").Value, 2))
                            col = col + 1
                        End If

                        If Not IsDBNull(Rs1.Fields("sunit").Value) Then REPORTHEADERS(col) = Rs1.Fields("sunit").Value
                        col = col + 1
                        REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("sqty1").Value, 2))
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("sqty1").Value), 2)
                        col = col + 1


                        REPORTHEADERS(col) = ""
                        col = col + 1
                        REPORTHEADERS(col) = ""
                        col = col + 1
                        If ReportFilters.Item(7) = "Y" Then
                            REPORTHEADERS(col) = (FormatDecimal(wasulfcqty_sub / Rs1.Fields("sqty1").Value, 2))
                            col = col + 1
                            ' The Amount cell holds the absolute order amount, and it is added to
                            ' the footer at the last column index.
                            REPORTHEADERS(col) = (FormatDecimal(wasulfcqty_sub, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + wasulfcqty_sub, 2)
                            col = col + 1
                        End If

                    Else
                        ' Single-unit order row: one set of Unit, Ord., blank Adj. and Pending,
                        ' then optional Price and Amount at the same positions as the header.
                        If Not IsDBNull(Rs1.Fields("unit").Value) Then REPORTHEADERS(col) = Rs1.Fields("unit").Value
                        col = col + 1
                        REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("qty1").Value, 2))
                        If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                        Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("qty1").Value), 2)
                        col = col + 1

                        REPORTHEADERS(col) = ""
                        col = col + 1
                        REPORTHEADERS(col) = ""
                        col = col + 1
                        If ReportFilters.Item(7) = "Y" Then

                            REPORTHEADERS(col) = (FormatDecimal(wasulfcqty_sub / Rs1.Fields("qty1").Value, 2))
                            col = col + 1

                            REPORTHEADERS(col) = (FormatDecimal(wasulfcqty_sub, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + wasulfcqty_sub, 2)
                            col = col + 1
                        End If
                    End If

                    ' The first array entry becomes the item text (Ref. No.) and the rest become
                    ' subitems in column order.
                    NewItem = New ListViewItem(REPORTHEADERS)
                    ' The tag holds the voucher code, series and voucher type, each followed by a
                    ' semicolon; for example, a voucher 1502 of series 3 with type 5 gives
                    ' "1502;3;5;".
                    NewItem.Tag = Rs1.Fields("vchcode").Value & ";" & Rs1.Fields("series").Value & ";" & Rs1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(NewItem)
                Else

                    ' Adjustment row: wasulfcqty takes the absolute total order amount tlamt (0
                    ' when null). It is divided by the tl quantities to get an average ordered
                    ' price.
                    If IsDBNull(Rs1.Fields("tlamt").Value) Then
                        wasulfcqty = 0
                    Else
                        If Rs1.Fields("tlamt").Value < 0 Then
                            wasulfcqty = Rs1.Fields("tlamt").Value * -1
                        Else
                            wasulfcqty = Rs1.Fields("tlamt").Value
                        End If

                    End If

                    ' The same six leading cells as on an order row, filled from this row's
                    ' voucher.
                    REPORTHEADERS(col) = Rs1.Fields("jobid").Value
                    col = col + 1
                    If AppGlobals.Comp_CompanyDateType = ENGDateType Then
                        REPORTHEADERS(col) = ENG2DMY(Rs1.Fields("dated").Value)
                    Else
                        REPORTHEADERS(col) = Format(Rs1.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    col = col + 1
                    If AppGlobals.Comp_CompanyDateType = ENGDateType Then
                        REPORTHEADERS(col) = ENG2DMY(Rs1.Fields("duedated").Value)
                    Else
                        REPORTHEADERS(col) = Format(Rs1.Fields("duedated").Value, "dd-MM-yyyy")
                    End If
                    col = col + 1
                    REPORTHEADERS(col) = Trim(Rs1.Fields("vchno").Value)
                    col = col + 1
                    REPORTHEADERS(col) = AppGlobals.MasterData.Vchtype2ShortName(Rs1.Fields("vchtype").Value)
                    col = col + 1
                    REPORTHEADERS(col) = Rs1.Fields("Iname").Value

                    col = col + 1

                    If ReportFilters.Item(6) = "All" Then
                        If Not IsDBNull(Rs1.Fields("munit").Value) Then REPORTHEADERS(col) = Rs1.Fields("munit").Value
                        col = col + 1

                        ' The Ord. cell stays blank on adjustment rows. Ordered totals appear only
                        ' on order rows, so the Ord. footer does not count them twice.
                        REPORTHEADERS(col) = ""
                        col = col + 1

                        ' Adj. shows the magnitude of the negated method-2 sum whichever its sign,
                        ' and the footer adds that same positive figure.
                        If Rs1.Fields("mqty1").Value < 0 Then
                            REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("mqty1").Value * -1, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("mqty1").Value * -1), 2)
                            col = col + 1
                        Else
                            REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("mqty1").Value, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("mqty1").Value), 2)
                            col = col + 1
                        End If
                        ' A null order total counts as 0 and seeds the balance with nothing.
                        If IsDBNull(Rs1.Fields("tlmqty1").Value) Then
                            grandtlrealqty = 0
                        Else
                            grandtlrealqty = Rs1.Fields("tlmqty1").Value
                        End If

                        ' Writes the sign-flipped value back into the recordset field. The balance
                        ' step below then reads the raw v3 sum of the voucher's method-2 lines.
                        ' The Adj. cell above already used the unflipped value.
                        Rs1.Fields("mqty1").Value = Rs1.Fields("mqty1").Value * -1


                        ' The first adjustment row of the run seeds the main balance with its own
                        ' tlmqty1 plus the flipped sum. Every later row adds only its flipped sum
                        ' to the carried balance and ignores its tlmqty1. With a tlmqty1 of 100
                        ' and method-2 v3 lines summing to -30, the balance is 70; a next voucher
                        ' summing to -20 leaves 50.
                        If p_grandwasulamt = 0 Then
                            grandpartyrealqty = grandtlrealqty + Rs1.Fields("mqty1").Value
                            p_grandwasulamt = 1
                        Else
                            totalulamt = grandpartyrealqty + Rs1.Fields("mqty1").Value
                            grandpartyrealqty = totalulamt
                        End If
                        ' The Pending cell shows the magnitude of the balance, while the signed
                        ' value is kept for the next row and for the Amount cell at the end of
                        ' this row.
                        If grandpartyrealqty < 0 Then
                            REPORTHEADERS(col) = (FormatDecimal(grandpartyrealqty * -1, 2))
                            col = col + 1
                        Else
                            REPORTHEADERS(col) = (FormatDecimal(grandpartyrealqty, 2))
                            col = col + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' The average ordered price per main unit is the total order amount
                            ' over tlmqty1, so 500 over 100 gives 5.00. When tlmqty1 is null the
                            ' cell stays blank, but col still advances so later cells keep their
                            ' columns.
                            If Not IsDBNull(Rs1.Fields("tlmqty1").Value) Then REPORTHEADERS(col) = (FormatDecimal(wasulfcqty / Rs1.Fields("tlmqty1").Value, 2))
                            col = col + 1
                        End If



                        If Not IsDBNull(Rs1.Fields("aunit").Value) Then REPORTHEADERS(col) = Rs1.Fields("aunit").Value
                        col = col + 1

                        REPORTHEADERS(col) = ""
                        col = col + 1
                        ' The alternate Adj. cell follows the same rule as the main one: the
                        ' magnitude is shown and the same magnitude is totalled.
                        If Rs1.Fields("aqty1").Value < 0 Then
                            REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("aqty1").Value * -1, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("aqty1").Value * -1), 2)
                            col = col + 1
                        Else
                            REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("aqty1").Value, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("aqty1").Value), 2)
                            col = col + 1
                        End If
                        If IsDBNull(Rs1.Fields("tlaqty1").Value) Then
                            grandtlrealqtya = 0
                        Else
                            grandtlrealqtya = Rs1.Fields("tlaqty1").Value
                        End If

                        ' Flipped back to the raw v8 sum of the voucher's method-2 lines before it
                        ' joins the alternate balance.
                        Rs1.Fields("aqty1").Value = Rs1.Fields("aqty1").Value * -1

                        ' The alternate balance has its own seeding flag. It is seeded from
                        ' tlaqty1 on the first adjustment row and carried after that, exactly like
                        ' the main balance.
                        If p_grandwasulfcamt = 0 Then
                            grandpartyrealqtya = grandtlrealqtya + Rs1.Fields("aqty1").Value
                            p_grandwasulfcamt = 1
                        Else
                            totalulamt = grandpartyrealqtya + Rs1.Fields("aqty1").Value
                            grandpartyrealqtya = totalulamt
                        End If
                        ' Only the displayed value is made positive, so later alternate-unit
                        ' rows continue from the signed figure.
                        If grandpartyrealqtya < 0 Then
                            REPORTHEADERS(col) = (FormatDecimal(grandpartyrealqtya * -1, 2))
                            col = col + 1
                        Else
                            REPORTHEADERS(col) = (FormatDecimal(grandpartyrealqtya, 2))
                            col = col + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(Rs1.Fields("tlaqty1").Value) Then REPORTHEADERS(col) = (FormatDecimal(wasulfcqty / Rs1.Fields("tlaqty1").Value, 2))
                            col = col + 1
                        End If

                        If Not IsDBNull(Rs1.Fields("sunit").Value) Then REPORTHEADERS(col) = Rs1.Fields("sunit").Value
                        col = col + 1
                        REPORTHEADERS(col) = ""
                        col = col + 1
                        ' The sub-unit Adj. cell shows and totals the magnitude of sqty1.
                        If Rs1.Fields("sqty1").Value < 0 Then
                            REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("sqty1").Value * -1, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("sqty1").Value * -1), 2)

                            col = col + 1
                        Else
                            REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("sqty1").Value, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("sqty1").Value), 2)
                            col = col + 1
                        End If

                        If IsDBNull(Rs1.Fields("tlsqty1").Value) Then
                            grandtlrealqtys = 0
                        Else
                            grandtlrealqtys = Rs1.Fields("tlsqty1").Value
                        End If
                        Rs1.Fields("sqty1").Value = Rs1.Fields("sqty1").Value * -1


                        ' The sub balance is seeded and carried the same way as the others, using
                        ' p_totalulamt as its flag and totalulamt as scratch.
                        If p_totalulamt = 0 Then
                            grandpartyrealqtys = grandtlrealqtys + Rs1.Fields("sqty1").Value
                            p_totalulamt = 1
                        Else
                            totalulamt = grandpartyrealqtys + Rs1.Fields("sqty1").Value
                            grandpartyrealqtys = totalulamt
                        End If
                        ' As with the alternate unit, only the displayed value is made positive.
                        If grandpartyrealqtys < 0 Then
                            REPORTHEADERS(col) = (FormatDecimal(grandpartyrealqtys * -1, 2))
                            col = col + 1
                        Else
                            REPORTHEADERS(col) = (FormatDecimal(grandpartyrealqtys, 2))
                            col = col + 1
                        End If
                        If ReportFilters.Item(7) = "Y" Then
                            If Not IsDBNull(Rs1.Fields("tlsqty1").Value) Then REPORTHEADERS(col) = (FormatDecimal(wasulfcqty / Rs1.Fields("tlsqty1").Value, 2))
                            col = col + 1
                        End If
                        ' Pending amount is the average main price times the signed running main
                        ' pending figure. For example, 500 / 100 × 70 = 350.00. This cell and its
                        ' footer are written only when filter 7 shows the Amount column.
                        If ReportFilters.Item(7) = "Y" AndAlso Not IsDBNull(Rs1.Fields("tlmqty1").Value) Then
                            REPORTHEADERS(col) = (FormatDecimal(wasulfcqty / Rs1.Fields("tlmqty1").Value * grandpartyrealqty, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(wasulfcqty / Rs1.Fields("tlmqty1").Value * grandpartyrealqty), 2)
                        End If
                        ' col advances even when the Amount cell is skipped. Nothing is written
                        ' after it, so this only leaves col one past the last column.
                        col = col + 1

                    Else

                        If Not IsDBNull(Rs1.Fields("unit").Value) Then REPORTHEADERS(col) = Rs1.Fields("unit").Value
                        col = col + 1
                        REPORTHEADERS(col) = ""
                        col = col + 1
                        ' Single-unit Adj. cell: the magnitude of qty1 is shown and added to the
                        ' footer.
                        If Rs1.Fields("qty1").Value < 0 Then
                            REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("qty1").Value * -1, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("qty1").Value * -1), 2)
                            col = col + 1
                        Else
                            REPORTHEADERS(col) = (FormatDecimal(Rs1.Fields("qty1").Value, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(Rs1.Fields("qty1").Value), 2)
                            col = col + 1
                        End If
                        If IsDBNull(Rs1.Fields("tlqty1").Value) Then
                            grandtlrealqtym = 0
                        Else
                            grandtlrealqtym = Rs1.Fields("tlqty1").Value
                        End If
                        ' Flipped back to the raw sum of the chosen unit's method-2 lines before
                        ' it joins the balance.
                        Rs1.Fields("qty1").Value = Rs1.Fields("qty1").Value * -1


                        ' Shares the seeding flag p_grandwasulamt with the All-mode main balance.
                        ' Only one unit mode runs per call, so the two never mix within a run.
                        If p_grandwasulamt = 0 Then
                            grandpartyrealqtym = grandtlrealqtym + Rs1.Fields("qty1").Value
                            p_grandwasulamt = 1
                        Else
                            totalulamt = grandpartyrealqtym + Rs1.Fields("qty1").Value
                            grandpartyrealqtym = totalulamt
                        End If
                        If grandpartyrealqtym < 0 Then

                            REPORTHEADERS(col) = (FormatDecimal(grandpartyrealqtym * -1, 2))
                            col = col + 1
                        Else
                            REPORTHEADERS(col) = (FormatDecimal(grandpartyrealqtym, 2))
                            col = col + 1
                        End If

                        If ReportFilters.Item(7) = "Y" Then
                            ' Average price per chosen unit is the total order amount over tlqty1.
                            ' A null tlqty1 leaves the cell blank.
                            If Not IsDBNull(Rs1.Fields("tlqty1").Value) Then REPORTHEADERS(col) = (FormatDecimal(wasulfcqty / Rs1.Fields("tlqty1").Value, 2))
                            col = col + 1

                            ' The pending amount is the average price times the signed balance, so
                            ' 5.00 times 70 gives 350. The footer slot is set to 0 even when
                            ' tlqty1 is null, but only a non-null total adds to it.
                            If Not IsDBNull(Rs1.Fields("tlqty1").Value) Then REPORTHEADERS(col) = (FormatDecimal(wasulfcqty / Rs1.Fields("tlqty1").Value * grandpartyrealqtym, 2))
                            If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                            If Not IsDBNull(Rs1.Fields("tlqty1").Value) Then Throw_Total_Footer(col) = FormatDecimal(Throw_Total_Footer(col) + CDbl(wasulfcqty / Rs1.Fields("tlqty1").Value * grandpartyrealqtym), 2)
                            col = col + 1
                        End If
                    End If

                    ' Adjustment rows go into the list in query order, right after the order rows
                    ' they follow.
                    NewItem = New ListViewItem(REPORTHEADERS)
                    NewItem.Tag = Rs1.Fields("vchcode").Value & ";" & Rs1.Fields("series").Value & ";" & Rs1.Fields("vchtype").Value & ";"
                    MastList.Items.Add(NewItem)
                End If
                ' Moves on before the next pass. The loop ends at EOF or on the abort flag.
                Rs1.MoveNext()

            Loop
            '**************************** MOVE THE FOR THE NEXT RECORD *******************
        End If

        ' Applied after both branches, so the refresh path also leaves the list in details view
        ' with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' reportAbort is left True when the method ends, and the row loop exits at its first check
        ' whenever the flag is True. So it must be set back to False before the next build for any
        ' rows to be added; this method never does so.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False 'Hide the Progress Bar
        Application.DoEvents()


    End Sub
#Region "Helpers under the names this report class calls them"
    ' Each hands on to the one helper, instance or setting that does the step: AppGlobals'
    ' ClearReportLabels, LoadColumnWidths and FillListValues, SqlFormatter's FormatCompanyDate and
    ' StockValuationReport.GroupCodeWithUnderGroup.
    Private ReadOnly MasterService As GALRAZO.MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' Field initializers run when a MixReport2 instance is created. Each ReadOnly field keeps the
    ''' reference AppGlobals held at that moment, and later replacing the AppGlobals instance does
    ''' not reach these fields.
    ''' </summary>
    Private ReadOnly ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' EngDate and BS both return FormatCompanyDate of the value, so the company date format
    ''' decides the output whatever the name.
    ''' </summary>
    Private Function EngDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function BS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' The ParamArray arrives as one Object array and is passed on as it is, so ClearReportLabels
    ''' receives the caller's arguments in their original order.
    ''' </summary>
    Private Sub clr(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Every MasterService field in this group points at the same AppGlobals.MasterData instance
    ''' captured at construction, so any of them can stand in for another.
    ''' </summary>
    Private ReadOnly AccessToMaster As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly objService As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly BACK As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly asItemmaster As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly MasterNo2 As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly SM As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly MasC As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly GST1 As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly master_one As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly FuncObj As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly master_s As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly gobjMaster As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly vs As GALRAZO.MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' Each of these ExecuteQuery fields captures AppGlobals.QueryExecutor at construction, the
    ''' same executor the report method reads directly.
    ''' </summary>
    Private ReadOnly objGP189 As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly RsQry As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly RsSrvrFilt As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly gdb As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly exS As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly BaseReportsDataBase As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly ExecQuery_S As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly CA1 As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' VB names are case-insensitive, so inside loadPendingJobWorkInPartywiseParadet the local
    ''' String SQLQuery hides this field. Every SQLQuery there refers to the query text, never to
    ''' the executor.
    ''' </summary>
    Private ReadOnly SqlQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly gconCydarel As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' Each of these MasterConfig fields captures AppGlobals.MasterSettings, the object the report
    ''' calls for LoadItemGrpMaster.
    ''' </summary>
    Private ReadOnly gLoadingConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly mGrpMaster_S As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly ItemGroupSrv As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MA As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MasterFileConfig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MFGRPMST As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MC As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MasterConfiguration As GALRAZO.MasterConfig = AppGlobals.MasterSettings
    ''' <summary>
    ''' Both fields capture AppGlobals.Configuration at construction.
    ''' </summary>
    Private ReadOnly gParaConfig As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly ConfigPara_S As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
    ''' <summary>
    ''' Unlike the fields above, these properties read AppGlobals.InventorySettings on every access,
    ''' so they always reflect the current setting rather than the one present when the instance was
    ''' created.
    ''' </summary>
    Private ReadOnly Property CompBinMngTrac As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property SysPrefrence As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property AppConfig As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property CompanyFlags As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property BinService_S As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property SysConfig As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property Depends As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property rsCompany As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property ItemDetail As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property objQtySettings As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property Comp_UnitManagement As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property mbk As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' Both properties return AppGlobals.DefaultInfoSettings on each access.
    ''' </summary>
    Private ReadOnly Property rsCurrency As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property gc_buffer As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    ''' <summary>
    ''' Reads the EnableBin flag from the current inventory settings each time it is used.
    ''' </summary>
    Private ReadOnly Property EnableBin As Boolean
        Get
            Return AppGlobals.InventorySettings.EnableBin
        End Get
    End Property
    ''' <summary>
    ''' Every constant here is a compile-time copy of CompanyDateTypeAD. A comparison against any of
    ''' them is the same as a comparison against CompanyDateTypeAD, and changing that constant
    ''' changes them all.
    ''' </summary>
    Private Const compdatetypeprev As String = CompanyDateTypeAD
    Private Const dts_financial As String = CompanyDateTypeAD
    Private Const chkAD As String = CompanyDateTypeAD
    Private Const CDT_Gre As String = CompanyDateTypeAD
    Private Const gCompTypeGregorian As String = CompanyDateTypeAD
    Private Const Comp_Company_Date_Type_Date As String = CompanyDateTypeAD
    Private Const DtpBs As String = CompanyDateTypeAD
    Private Const CompanyWiseDateType As String = CompanyDateTypeAD
    Private Const cs_Company_Date_Type_AD As String = CompanyDateTypeAD
    Private Const DatedDateType As String = CompanyDateTypeAD
    Private Const ADbasic As String = CompanyDateTypeAD
    Private Const CompanyDateType_YYYYMMDD As String = CompanyDateTypeAD
    Private Const VATDateType As String = CompanyDateTypeAD
    Private Const ADCompDateType As String = CompanyDateTypeAD
    Private Const DateType_AccountingYear As String = CompanyDateTypeAD
    Private Const DateTypeMiladi As String = CompanyDateTypeAD
    Private Const CompDate1 As String = CompanyDateTypeAD
    Private Const CNV As String = CompanyDateTypeAD
    Private Const CDTAF As String = CompanyDateTypeAD
    Private Const DBEngDate As String = CompanyDateTypeAD
    Private Const COMPANYDATE_BIKRAMI As String = CompanyDateTypeAD
    Private Const dtEnglishCaption As String = CompanyDateTypeAD
    Private Const SQL_Financial As String = CompanyDateTypeAD
    Private Const CDT_DE As String = CompanyDateTypeAD
    Private Const CompanyDateType_Gregorian As String = CompanyDateTypeAD
    Private Const DTypeAD As String = CompanyDateTypeAD
    Private Const MixDateType As String = CompanyDateTypeAD
    Private Const DDMMMYY As String = CompanyDateTypeAD
    ''' <summary>
    ''' This Sub and each ParamArray Sub after it down to frmt pass their whole argument array to
    ''' ClearReportLabels. None of them reads or changes the arguments, so they all behave the same.
    ''' </summary>
    Private Sub clearheader_footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub namefooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub cleargrid(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub HideHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SalesOrderParadetHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadAllHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearAllFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clear_reports_heading_footers(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loaddate2grid(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Reset_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadHeadings2(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankHeaderandFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setHeaderFooterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Display_Reportname_onheader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AccountsListExtFormat(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Add_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ad(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub makeHeaderEmpty(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFields(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearheadfootval(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearfooter1details(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Total, like its neighbours, only forwards to ClearReportLabels and computes no sum.
    ''' </summary>
    Private Sub Total(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadHeaderFooterLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub hideall(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Clear_Label_Heading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub resetValues(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Reset_Report(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankReportHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub blankheaderfooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Initialise_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetAllFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub EmptyLabelList(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub MakeHeadingFooting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub fgh(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub frmt(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' This Sub and each one after it taking a report name and a ListView forward both arguments to
    ''' LoadColumnWidths unchanged, so they all behave the same.
    ''' </summary>
    Private Sub setdesig(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AlternateListColor(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub addFooterRow(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ShowFilterParameters(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddSessionVariant(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setColumnOrderAndSize(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub auditp(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub add_item2report(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub vchtype_array(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ExpandableColNoTotalArray(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadGridCustomization(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub BlankListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub check_mdiToolsTrack(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setSavedLvwColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SaveListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FixColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SaveSeqNo(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyListSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' These forwarders pass only the list and the cells to FillListValues; whatever arrives in
    ''' Flags is not passed on.
    ''' </summary>
    Private Sub set_item_w_subtotal(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub vchtype_array_for_optionfield(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub loaditemstoExpandableListview(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub modify_gridstring(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddItemToList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddDatainList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' Each of these functions returns GroupCodeWithUnderGroup of the group names. IsGroup is not
    ''' passed on, so the result is the same whichever value it has.
    ''' </summary>
    Private Function GetAllGroupCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAllGroupMCCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function bc(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function bk(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function bc3(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getGrpCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getAcList(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function SetGroupArr(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMultiSelectedMasterNameQueryString(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ConvertedVchType(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getGroupsOfParent(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' D5, Fn_g and Str all return FormatAmount of the amount and decimals.
    ''' </summary>
    Private Function D5(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Fn_g(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' Because this member is declared in the class, an unqualified Str call inside MixReport2
    ''' binds here, not to the Visual Basic runtime's Str function. Such a call therefore needs two
    ''' arguments.
    ''' </summary>
    Private Function Str(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' These date functions all return FormatDateLiteral; style and includeTime default to 0 and
    ''' False when omitted.
    ''' </summary>
    Private Function rsm(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function adsf(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetDateQueryString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSqlValue(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>The master types the job-work reports pass to MasterName2Code.</summary>
    Private NotInheritable Class AutoEnum
        ''' <summary>
        ''' The members take their values from MasterConfig.eMasterType, so they follow that enum if
        ''' its values change.
        ''' </summary>
        Public Enum MasterTypeEnum
            Party = MasterConfig.eMasterType.Account
            Item = MasterConfig.eMasterType.Item
            MachineItem = MasterConfig.eMasterType.Material_Center
        End Enum
    End Class
    ''' <summary>
    ''' A separate enum type holding the same three eMasterType values as MasterTypeEnum under other
    ''' names. A member of either matches the other only when both are compared as their underlying
    ''' numbers.
    ''' </summary>
    Private Enum FieldType
        PartyName = MasterConfig.eMasterType.Account
        ItemName = MasterConfig.eMasterType.Item
        MachineName = MasterConfig.eMasterType.Material_Center
    End Enum
    ''' <summary>The master types and voucher type of the pending indent (purchase order) report.</summary>
    Private Enum ENTITYTYPE_CODE
        ENTITY_ITEM_TYPE = MasterConfig.eMasterType.Item
        ENTITY_MACHINE = MasterConfig.eMasterType.Material_Center
        ENTITY_BIN = MasterConfig.eMasterType.Bin
        ''' <summary>
        ''' The only member here set to a literal number instead of an eMasterType value.
        ''' </summary>
        ENTITY_VOUCHER = 12
    End Enum
    ''' <summary>Job work in: the order lines (802), the material received against them (803) and
    ''' the purchase lines adjusting them (4).</summary>
    Private Enum vchNatureType
        ''' <summary>
        ''' Enum members must be constant expressions, so Option802 and Option803 are constants of
        ''' StockValuationReport, and these members change whenever those constants do.
        ''' </summary>
        Material_Out = StockValuationReport.Option802
        Material_Issue = StockValuationReport.Option803
        VchPurcExp = 4
    End Enum
    ''' <summary>The rectype of the indent lines a purchase order takes (39).</summary>
    Private Enum VchItemRectype
        _AgainstPurchaseOrder = 39
    End Enum
    ''' <summary>The rectype of an in-house indent line (37).</summary>
    Private Enum VchRecdType
        Item = 37
    End Enum
    ''' <summary>An item group whose parameters follow the common configuration (group -1).</summary>
    Private Enum enumParameterConfigType
        ''' <summary>
        ''' Takes its value from MasterConfig.EnumGrpCategory.DefaultConfig, so it follows that
        ''' constant.
        ''' </summary>
        ParameterConfig = MasterConfig.EnumGrpCategory.DefaultConfig
    End Enum
#End Region
End Class
