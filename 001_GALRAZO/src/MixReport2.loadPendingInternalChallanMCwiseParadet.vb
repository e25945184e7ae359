' Builds a ListView report titled "Pending Internal Challan MC wise Parameters details" for one
' item, party and reference number. It lists ordered rows (method 1) and adjusting rows (method 2)
' from vchitemref, with a running pending quantity for each unit. When the refresh box is checked
' and ReportReload is already set, the call only raises the abort flags. Otherwise it rebuilds the
' columns and header labels from ReportFilters, composes one UNION ALL query whose two halves
' return the same column list, and walks the result in date, reference and method order. Cell
' texts go into a reused string array, and totals build up in Throw_Total_Footer by column
' position.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class MixReport2

    Public Sub loadPendingInternalChallanMCwiseParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, _
                                        ByRef MastList As ListView, ByRef ReportFilters As ArrayList, _
                                        ByRef Throw_Total_Footer() As String, _
                                        ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                                        ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                        ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, _
                                        ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                        ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' Nothing is built only when both conditions hold: the refresh box is checked and
        ' ReportReload is already True, as the else branch leaves it after a build. With the box
        ' unchecked every call rebuilds, because the And is False whenever either side is False.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These are the same flag and progress-bar steps that the shared tail after End If
            ' repeats, so this branch differs from a build only in skipping the list work.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form handle its pending messages, so the hidden progress bar
            ' disappears before control returns to the caller.
            Application.DoEvents()
        Else

            ' ReportReload is ByRef, so this sets the caller's variable; while the refresh box
            ' stays checked, the caller's next call with that variable takes the skip branch
            ' above.
            ReportReload = True

            ' ReportFilters is read by position: 0 is the name shown as MC Name and passed to
            ' MasterName2Code with 11 for the partycode condition, 1 the reference number, 2 the
            ' name passed with 6 for the itemcode, 3 and 4 the from and to dates, 5 the date
            ' basis, 6 the unit mode, 7 the price switch, 8 and 9 the refcode and rectype numbers,
            ' and 10 to 14 the five parameter names.
            Dim VoucherFilterValue As String = ""
            Dim ItemGrpConfig As MasterConfig.udtMasterItemGrp

            ' This voucher-type list is used only in the WHERE clause of the first, ordered half
            ' of the query; the adjusting half has no vchtype list.
            VoucherFilterValue = "11,4,39"
            LableHading.Text = "Pending Internal Challan MC wise Parameters details"

            ' Items and columns are both cleared, so an earlier run in another unit mode cannot
            ' leave columns behind; the column set added below must match, index for index, the
            ' cells the row loop writes into PItemArr.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Throw_Total_Footer needs a slot for every column index the loop totals, up to 21 in
            ' All mode with prices, because the loop reads and writes it by column position.
            Call Report_Footer_Settings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2 _
                                        , Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Call Report_Footer_Settings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2 _
                                        , Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' ItemGrpConfig is consulted only for ParameterConfigType, which decides whether the
            ' parameter-name lookups below pass -1 or the item's parameter group code.
            ItemGrpConfig = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0)))

            ' The six leading columns, indexes 0 to 5, are the same in every mode and match the
            ' first six cells filled for both kinds of row in the loop.
            MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            ' All mode gives each of three units a block of unit, ordered, adjusted and pending
            ' columns: 6 + 4 × 3 = 18 columns, or 22 when ReportFilters(7) is "Y" (a Price per
            ' unit plus a final Amount). The test is an exact string comparison with "All".
            If ReportFilters(6) = "All" Then
                MastList.Columns.Add("Main Unit", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Main Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Pending Qty", 80, HorizontalAlignment.Right)
                ' A Price column sits after each unit block, so with prices on the alternate block
                ' starts at index 11 instead of 10; the loop advances its column index under the
                ' same "Y" test to stay aligned.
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
                ' Only the sub-unit block carries the Amount column, which makes Amount the last
                ' column, index 21, in All mode with prices.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            Else
                ' Any mode other than All shows one unit block: 10 columns, or 12 with Price and
                ' Amount at indexes 10 and 11.
                MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                MastList.Columns.Add("Ord. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Adj. Qty", 80, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 80, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Price", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
                End If
            End If

            ' The parameter filters are passed through MasterParameterCode2Name only for this
            ' label; the SQL conditions below use the ReportFilters values as they stand.
            Lbl_Header3.Text = "Para 1 : " & MasterData.MasterParameterCode2Name(ReportFilters(10)) & _
                                                ",Para 2 : " & MasterData.MasterParameterCode2Name(ReportFilters(11)) & _
                                                ",Para 3 : " & MasterData.MasterParameterCode2Name(ReportFilters(12)) & _
                                                ",Para 4 : " & MasterData.MasterParameterCode2Name(ReportFilters(13)) & _
                                                ",Para 5 : " & MasterData.MasterParameterCode2Name(ReportFilters(14))

            ' Both branches show the dates from ReportFilters(3) and (4). The second branch
            ' converts them with CDate first, because the ArrayList returns Objects and Format
            ' needs a date to apply the dd-MM-yyyy pattern.
            If AppGlobals.Comp_CompanyDateType = DDMMYYYY Then
                Lbl_Header2.Text = "From : " & DisplayDate(ReportFilters(3)) & " To : " & DisplayDate(ReportFilters(4))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' The same ReportFilters(0) value is later passed to MasterName2Code with 11 to build
            ' the partycode condition.
            Lbl_Header4.Text = "MC Name : " & ReportFilters(0)


            Dim filterstring As String
            ' filterstring is appended only inside the correlated subqueries aliased ip, never to
            ' the outer WHERE. It keeps every summed row in the same date window as the outer
            ' rows, and on the same five parameter values as the outer row, so each sum covers one
            ' parameter combination. Any value other than "Due" selects the voucher date.
            If ReportFilters(5) = "Due" Then
                ' CDate runs before SqlDate, so a filter that is not a valid date raises a cast
                ' error here, before any SQL is sent.
                filterstring = " and ip.duedate>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & " and ip.duedate<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
            Else
                filterstring = " and ip.dated>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & " and ip.dated<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & " and ip.para1=vchitemref.para1 and ip.para2=vchitemref.para2 and ip.para3=vchitemref.para3 and ip.para4=vchitemref.para4 and ip.para5=vchitemref.para5"
            End If

            ' PItemArr holds one row's cell texts by column index; its 41 slots leave room beyond
            ' the 22 columns that All mode with prices can use.
            Dim PItem As ListViewItem
            Dim NoofColumn, ParaType As Integer
            Dim ParaGroupCode1 As Long
            Dim PItemArr(40) As String
            Dim SqlString, ParaFilter As String
            ' Each unit keeps a signed running pending total: ForCols1 in single-unit mode, and
            ' ForColsp1, ForColss1 and ForColss2 for main, alternate and sub in All mode. Each
            ' total has a 0/1 flag (OqQty, PcsQty, SubQty, SbQty) that records whether it has been
            ' seeded from the ordered quantity yet.
            Dim ForCols1, OqQty, TmpCol1, lastcols1, lastcolamt1, TotalColamt1 As Double
            Dim ForColsp1, PcsQty, TmpColsp1, lastcolsp1 As Double
            Dim ForColss1, SubQty, TmpColss1, lastcolss1 As Double
            Dim ForColss2, SbQty, TmpColss2, lastcolss2 As Double

            Dim TmpRs As ADODB.Recordset
            Dim LstRecOfVch As Long
            LstRecOfVch = -1

            ' CStr(CLng(...)) turns both filters into whole-number text before it is put into the
            ' SQL; text that is not numeric throws a cast error here, and a fractional value is
            ' rounded, so 7.6 becomes "8".
            Dim RefCodeValue As String = CStr(CLng(ReportFilters(8)))
            Dim RecTypeValue As String = CStr(CLng(ReportFilters(9)))

            ' ParaFilter starts empty and is only ever appended to, across both halves of the
            ' query; blank parameter filters add nothing to it.
            ParaFilter = ""

            ' The first half of the UNION ALL returns the ordered (method=1) rows. Series, item
            ' name and party name come from scalar subqueries keyed on the row's vchcode, mccode
            ' and partycode. UNION ALL pairs columns by position, so this column list must keep
            ' the same count and order as the second half.
            SqlString = "select dated,refcode,refno,duedate,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.mccode)as Iname,"
            SqlString = SqlString + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' The ordered quantity is summed over all method-1 rows with the same mccode,
                ' refcode and rectype inside the filterstring window, with no vchcode condition,
                ' so every ordered row of one mccode and parameter set shows the same total. The
                ' constant zeros for tlmqty1 and pmqty1 keep the column count equal to the second
                ' half.
                SqlString = SqlString + " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as mqty1,0 as tlmqty1,0 as pmqty1,"
                ' The unit name is the name of the master whose code is held in the mc master's v1
                ' field (v4 for the alternate unit, v8 for the sub unit); when that lookup finds
                ' nothing the column is NULL and the loop leaves the cell blank.
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as munit, "

                SqlString = SqlString + " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as aqty1,0 as tlaqty1,0 as paqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as aunit, "

                SqlString = SqlString + " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as sqty1,0 as tlsqty1,0 as psqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as sunit, "
            ElseIf ReportFilters(6) = "Main" Then

                ' The single-unit modes use the generic aliases qty1, tlqty1, pqty1 and unit,
                ' which the loop reads in its non-All branches; Main, Alternate and Sub differ
                ' only in the summed field (mainqty, altqty, subqty) and the unit field (v1, v4,
                ' v8).
                SqlString = SqlString + " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then

                SqlString = SqlString + " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "


            ElseIf ReportFilters(6) = "Sub" Then
                SqlString = SqlString + " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as qty1,0 as tlqty1,0 as pqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "

            End If
            ' The amount sum uses the same conditions as the ordered-quantity sum, so the price on
            ' an ordered row is this amount over that quantity; for example 500 over 100 gives 5.
            ' tlamt is a zero placeholder that matches the second half.
            SqlString = SqlString + " (select sum(amount) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as amt,0 as tlamt"

            ' The outer date window uses the same field as the one inside filterstring, so each
            ' row and its subquery sums are filtered on the same date.
            If ReportFilters(5) = "Due" Then
                SqlString = SqlString + "  from vchitemref where  method=1 and rectype = " & RecTypeValue & "  and vchtype in(" & VoucherFilterValue & ")  and duedate>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SqlString = SqlString + "  from vchitemref where  method=1 and rectype = " & RecTypeValue & "  and vchtype in(" & VoucherFilterValue & ")  and dated>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            End If


            ' MasterName2Code is called again for each half rather than reused, always with the
            ' same arguments, so both halves filter on the same item and party codes.
            SqlString = SqlString & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "


            SqlString = SqlString & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""

            ' Single quotes in the reference number are doubled, so A'1 is sent as 'A''1'. The
            ' rectype condition here repeats one already in the WHERE, and a repeated AND
            ' condition selects the same rows.
            SqlString = SqlString & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & RefCodeValue & "  and rectype = " & RecTypeValue & ""

            ' Ordered rows are kept only when their voucher has a tran1 row with matissrectype 3
            ' or 4; the adjusting half has no such condition.
            SqlString = SqlString & " and vchcode in(select vchcode from tran1 as t where t.matissrectype in(4,3))"


            ' When ParameterConfigType is 0, each name is looked up with -1 as the last argument;
            ' otherwise the item's parameter group code is passed. Either way, a lookup result of
            ' 0 compares the column with the typed text, and any other result compares it with the
            ' fixed prefix plus the number, so a result of 12 gives para1 = '@#@#@#12'.
            If ItemGrpConfig.ParameterConfigType = 0 Then
                ' A blank filter adds no condition. An ArrayList slot holding Nothing also counts
                ' as blank, because VB treats Nothing as equal to an empty string.
                If ReportFilters(10) <> "" Then
                    ' The second argument, 1 to 5, follows the column being filtered, para1 to
                    ' para5, in each of the five blocks.
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para1 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para2 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(12) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para3 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(13) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para4 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(14) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para5 = '@#@#@#" & ParaType & "'"
                    End If
                End If
            Else
                ' ParaGroupCode1 is worked out the same way as the group passed to
                ' LoadItemGrpMaster above, from the item named in ReportFilters(2).
                ParaGroupCode1 = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para1 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para2 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(12) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para3 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(13) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para4 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(14) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para5 = '@#@#@#" & ParaType & "'"
                    End If
                End If
            End If

            ' The GROUP BY folds vchitemref rows that share all the listed fields into one report
            ' row; every scalar subquery depends only on grouped fields, so it has one value per
            ' group.
            SqlString = SqlString & ParaFilter & " group by dated,refcode,refno,duedate,mccode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype"
            SqlString = SqlString + " union all "


            ' The second half returns the adjusting (method=2) rows, with the same column order as
            ' the first. For each unit it gives the voucher's own method-2 sum with its sign
            ' reversed, the mccode-wide ordered total, and a per-voucher sum over all methods.
            SqlString = SqlString + " select dated,refcode,refno,duedate,mccode,method,partycode,vchcode,vchno,para1,para2,para3,para4,para5,vchtype,(select seriescode from tran1 as t where t.vchcode=vchitemref.vchcode) as series,(select name from master1 as m where m.code=vchitemref.mccode)as Iname,"
            SqlString = SqlString + "(select name from master1 as m where m.code=vchitemref.partycode)as pname,"
            If ReportFilters(6) = "All" Then
                ' Unlike the first half, these sums add ip.vchcode = vchitemref.vchcode, so each
                ' adjusting row carries only its own voucher's quantity; *-1 reverses the sign of
                ' that sum.
                SqlString = SqlString + " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & filterstring & ") as mqty1,"

                ' tlmqty1 repeats the first half's ordered-quantity sum, so an adjusting row
                ' carries the ordered total that the pending column starts from.
                SqlString = SqlString + " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as tlmqty1,"

                ' This per-voucher sum has neither the method nor the filterstring condition, so
                ' it covers every method and date of the voucher.
                SqlString = SqlString + " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & ") as pmqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as munit, "


                ' The alternate and sub trios repeat the main-unit pattern with altqty and subqty,
                ' and with v4 and v8 for their unit names.
                SqlString = SqlString + " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & filterstring & ") as aqty1,"

                SqlString = SqlString + " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as tlaqty1,"

                SqlString = SqlString + " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & ") as paqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as aunit, "

                SqlString = SqlString + " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & filterstring & ") as sqty1,"

                SqlString = SqlString + " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as tlsqty1,"

                SqlString = SqlString + " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & ") as psqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as sunit, "

            ElseIf ReportFilters(6) = "Main" Then
                SqlString = SqlString + " (select sum(mainqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & filterstring & ") as qty1,"

                SqlString = SqlString + " (select sum(mainqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as tlqty1,"

                SqlString = SqlString + " (select sum(mainqty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & ") as pqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Alternate" Then
                SqlString = SqlString + " (select sum(altqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & filterstring & ") as qty1,"
                SqlString = SqlString + " (select sum(altqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as tlqty1,"
                SqlString = SqlString + " (select sum(altqty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & ") as pqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "

            ElseIf ReportFilters(6) = "Sub" Then
                SqlString = SqlString + " (select sum(subqty)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & filterstring & ") as qty1,"

                SqlString = SqlString + " (select sum(subqty) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as tlqty1,"
                SqlString = SqlString + " (select sum(subqty) from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & ") as pqty1,"
                SqlString = SqlString + "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=vchitemref.mccode  and m.mastertype=6))as unit, "

            End If


            ' amt is the voucher's own adjusting amount with its sign reversed; tlamt is the
            ' ordered amount total, whose absolute value the loop uses to price adjusting rows.
            SqlString = SqlString + " (select sum(amount)*-1 from vchitemref as ip where ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode and ip.vchcode=vchitemref.vchcode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=2 " & filterstring & ") as amt,"
            SqlString = SqlString + " (select sum(amount) from vchitemref as ip where  ip.rectype = " & RecTypeValue & "  and ip.mccode=vchitemref.mccode  and ip.vchtype<>0     and ip.refcode=" & RefCodeValue & "  and ip.method=1 " & filterstring & ") as tlamt"


            ' This half filters on method=2 and the date window, with no vchtype list and no tran1
            ' condition, so adjustments from any voucher type are included when the remaining
            ' conditions match.
            If ReportFilters(5) = "Due" Then
                SqlString = SqlString + "  from vchitemref where method=2 and rectype = " & RecTypeValue & "  and duedate>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and duedate<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            Else
                SqlString = SqlString + "  from vchitemref where method=2 and rectype = " & RecTypeValue & " and dated>=" & SqlDate(CDate(ReportFilters(3)), 0, False) & "  and dated<=" & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            End If

            SqlString = SqlString & " and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & "  "


            SqlString = SqlString & " and partycode = " & MasterData.MasterName2Code(ReportFilters(0), 11, 0) & ""

            ' Item, party, reference, refcode and rectype are matched exactly as in the first
            ' half, so both halves describe the same reference.
            SqlString = SqlString & " and refno = '" & Replace(CStr(ReportFilters(1)), "'", "''") & "' and refcode = " & RefCodeValue & "  and rectype = " & RecTypeValue & ""

            ' ParaFilter still holds the conditions built for the first half, so this block
            ' appends them again and the second half gets each parameter condition twice, which
            ' selects the same rows as once.
            If ItemGrpConfig.ParameterConfigType = 0 Then
                If ReportFilters(10) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para1 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para2 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(12) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para3 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(13) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para4 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(14) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, -1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para5 = '@#@#@#" & ParaType & "'"
                    End If
                End If
            Else
                ParaGroupCode1 = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
                If ReportFilters(10) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(10), 1, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para1 = '" & ReportFilters(10) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para1 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(11) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(11), 2, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para2 = '" & ReportFilters(11) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para2 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(12) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(12), 3, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para3 = '" & ReportFilters(12) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para3 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(13) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(13), 4, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para4 = '" & ReportFilters(13) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para4 = '@#@#@#" & ParaType & "'"
                    End If
                End If

                If ReportFilters(14) <> "" Then
                    ParaType = MasterData.MasterParaName2Code(ReportFilters(14), 5, 0, ParaGroupCode1)
                    If ParaType = 0 Then
                        ParaFilter = ParaFilter + " and para5 = '" & ReportFilters(14) & "'"
                    Else
                        ParaFilter = ParaFilter + " and para5 = '@#@#@#" & ParaType & "'"
                    End If
                End If
            End If

            ' The final ORDER BY applies to the whole UNION ALL: rows sort by date, then reference
            ' number, then method, so on any date ordered rows come before adjusting rows. The
            ' running pending cells in the loop follow this order.
            SqlString = SqlString & ParaFilter & " group by dated,refcode,refno,duedate,mccode,method,partycode,vchcode,para1,para2,para3,para4,para5,vchno,vchtype order by dated,refno,method"

            ' All running totals and seed flags are zeroed once, here, and never inside the loop,
            ' so each pending column runs as one chain through every adjusting row of the result.
            ForCols1 = 0
            OqQty = 0
            TmpCol1 = 0
            lastcols1 = 0
            lastcolamt1 = 0
            TotalColamt1 = 0
            ForColsp1 = 0
            PcsQty = 0
            TmpColsp1 = 0
            lastcolsp1 = 0
            ForColss1 = 0
            SubQty = 0
            TmpColss1 = 0
            lastcolss1 = 0
            ForColss2 = 0
            SbQty = 0
            TmpColss2 = 0
            lastcolss2 = 0

            TmpRs = New ADODB.Recordset

            ' The result of RunSqlQueryReturn takes the place of the recordset just created; the
            ' loop reads its RecordCount, and the adjusting branch writes back into its Fields
            ' values.
            TmpRs = QueryExecutor.RunSqlQueryReturn(SqlString, 1)

            ' RecCnt starts at 1 and is used before it is incremented, so with 4 rows the bar
            ' shows 25, 50, 75 and then 100.
            RecCnt = 1

            ' An empty result ends the loop at once, adding no rows and no footer totals.
            Do While TmpRs.EOF = False
                ' The loop only adds rows while AppGlobals.reportAbort is False. This method only
                ' ever sets the flag to True, in both branches, so it has to be cleared before the
                ' call for any row to appear. When it is raised mid-run, the rows added so far
                ' stay in the list.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' Under Option Strict Off the Double quotient is converted to the bar's Integer
                ' Value; when RecordCount equals the number of rows, the last row gives exactly
                ' 100.
                PrgressBar.Value = (RecCnt / TmpRs.RecordCount) * 100
                RecCnt = RecCnt + 1
                ' Clearing the array on each row matters: unit cells are written only when the
                ' unit is not NULL, and price cells only when the ordered total is not NULL, so
                ' otherwise an earlier row's text would show. Slots 38 to 40 are never cleared,
                ' and no path writes past index 21.
                PItemArr(0) = ""
                PItemArr(1) = ""
                PItemArr(2) = ""
                PItemArr(3) = ""
                PItemArr(4) = ""
                PItemArr(5) = ""
                PItemArr(6) = ""
                PItemArr(7) = ""
                PItemArr(8) = ""
                PItemArr(9) = ""
                PItemArr(10) = ""
                PItemArr(11) = ""
                PItemArr(12) = ""
                PItemArr(13) = ""
                PItemArr(14) = ""
                PItemArr(15) = ""
                PItemArr(16) = ""
                PItemArr(17) = ""
                PItemArr(18) = ""
                PItemArr(19) = ""
                PItemArr(20) = ""
                PItemArr(21) = ""
                PItemArr(22) = ""
                PItemArr(23) = ""
                PItemArr(24) = ""
                PItemArr(25) = ""
                PItemArr(26) = ""
                PItemArr(27) = ""
                PItemArr(28) = ""
                PItemArr(29) = ""
                PItemArr(30) = ""
                PItemArr(31) = ""
                PItemArr(32) = ""
                PItemArr(33) = ""
                PItemArr(34) = ""
                PItemArr(35) = ""
                PItemArr(36) = ""
                PItemArr(37) = ""
                ' NoofColumn is the write cursor for both PItemArr and Throw_Total_Footer; every
                ' cell write is followed by an increment, and optional cells advance it only under
                ' the same test that added their column.
                NoofColumn = 0
                ' Rows with method 1 come from the ordered half and leave Adjusted and Pending
                ' blank; any other method is handled as an adjusting row. Under Option Strict Off
                ' any numeric field type holding 1 passes this test.
                If TmpRs.Fields("method").Value = 1 Then
                    ' TotalColamt1 is the absolute ordered amount: NULL, which a SUM over no rows
                    ' returns, becomes 0, and -500 becomes 500.
                    If IsDBNull(TmpRs.Fields("amt").Value) = True Then
                        TotalColamt1 = 0
                    Else
                        If TmpRs.Fields("amt").Value < 0 Then
                            TotalColamt1 = TmpRs.Fields("amt").Value * -1
                        Else
                            TotalColamt1 = TmpRs.Fields("amt").Value
                        End If
                    End If

                    ' refno is used without a NULL check; the query selects only rows whose refno
                    ' equals ReportFilters(1).
                    PItemArr(NoofColumn) = TmpRs.Fields("refno").Value
                    NoofColumn = NoofColumn + 1
                    ' Date cells follow the same company date setting as the header: DisplayDate
                    ' for DDMMYYYY, otherwise the dd-MM-yyyy pattern.
                    If AppGlobals.Comp_CompanyDateType = DDMMYYYY Then
                        PItemArr(NoofColumn) = DisplayDate(TmpRs.Fields("dated").Value)
                    Else
                        PItemArr(NoofColumn) = Format(TmpRs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    NoofColumn = NoofColumn + 1
                    If AppGlobals.Comp_CompanyDateType = DDMMYYYY Then
                        PItemArr(NoofColumn) = DisplayDate(TmpRs.Fields("duedate").Value)
                    Else
                        PItemArr(NoofColumn) = Format(TmpRs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    NoofColumn = NoofColumn + 1
                    PItemArr(NoofColumn) = Trim(TmpRs.Fields("vchno").Value)
                    NoofColumn = NoofColumn + 1
                    ' Vchtype2ShortName turns the numeric vchtype into the Type text, and pname is
                    ' the party name from the query's scalar subquery.
                    PItemArr(NoofColumn) = MasterData.Vchtype2ShortName(TmpRs.Fields("vchtype").Value)
                    NoofColumn = NoofColumn + 1
                    PItemArr(NoofColumn) = TmpRs.Fields("pname").Value
                    NoofColumn = NoofColumn + 1

                    ' Each unit-mode test in the loop must stay in step with the column layout and
                    ' the query aliases: All reads munit, mqty1, aunit, aqty1, sunit and sqty1,
                    ' and every other mode reads unit and qty1.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(TmpRs.Fields("munit").Value) Then PItemArr(NoofColumn) = TmpRs.Fields("munit").Value

                        NoofColumn = NoofColumn + 1
                        ' mqty1 on an ordered row is the mccode-wide ordered total, so it fills
                        ' the Ord. Qty cell and is also added to that column's footer once for
                        ' each ordered row in the result.
                        PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("mqty1").Value, 2)

                        ' Footer slots hold text. A slot that is empty or only spaces is set to 0
                        ' first, so CDbl has something to parse, and each new total is stored back
                        ' through GetQtyDecimalFormat_Challan; for example, "" becomes 0, a row of
                        ' 100 makes it 100, and a second row of 50 makes it 150.
                        If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                            Throw_Total_Footer(NoofColumn) = 0
                        End If
                        Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("mqty1").Value), 2)

                        ' Adjusted and Pending stay empty on ordered rows, but the index still
                        ' moves past them so later cells stay under their headers.
                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        If ReportFilters(7) = "Y" Then
                            ' Price is the absolute ordered amount over this unit's ordered total,
                            ' for example 500 over 100 gives 5; each unit divides the same amount
                            ' by its own quantity.
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TotalColamt1 / TmpRs.Fields("mqty1").Value, 2)

                            NoofColumn = NoofColumn + 1
                        End If

                        If Not IsDBNull(TmpRs.Fields("aunit").Value) Then PItemArr(NoofColumn) = TmpRs.Fields("aunit").Value

                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("aqty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                            Throw_Total_Footer(NoofColumn) = 0
                        End If
                        Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("aqty1").Value), 2)

                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        If ReportFilters(7) = "Y" Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TotalColamt1 / TmpRs.Fields("aqty1").Value, 2)

                            NoofColumn = NoofColumn + 1
                        End If
                        If Not IsDBNull(TmpRs.Fields("sunit").Value) Then PItemArr(NoofColumn) = TmpRs.Fields("sunit").Value

                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("sqty1").Value, 2)

                        If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                            Throw_Total_Footer(NoofColumn) = 0
                        End If

                        Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("sqty1").Value), 2)
                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        If ReportFilters(7) = "Y" Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TotalColamt1 / TmpRs.Fields("sqty1").Value, 2)

                            NoofColumn = NoofColumn + 1

                            ' On an ordered row, Amount is the absolute ordered amount, and it is
                            ' added to the last column's footer once for each ordered row.
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TotalColamt1, 2)

                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If

                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + TotalColamt1, 2)

                            NoofColumn = NoofColumn + 1
                        End If
                    Else
                        ' Single-unit ordered rows use one block: unit at index 6, the
                        ' footer-totalled ordered quantity at 7, blanks at 8 and 9, then price and
                        ' amount at 10 and 11 when prices are shown.
                        If Not IsDBNull(TmpRs.Fields("unit").Value) Then PItemArr(NoofColumn) = TmpRs.Fields("unit").Value
                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("qty1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                            Throw_Total_Footer(NoofColumn) = 0
                        End If
                        Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("qty1").Value), 2)

                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        If ReportFilters(7) = "Y" Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TotalColamt1 / TmpRs.Fields("qty1").Value, 2)

                            NoofColumn = NoofColumn + 1
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TotalColamt1, 2)

                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If

                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + TotalColamt1, 2)

                            NoofColumn = NoofColumn + 1
                        End If
                    End If
                    ' The whole array goes to the ListViewItem constructor, so the row gets one
                    ' subitem per slot; details view shows only those that have a column.
                    PItem = New ListViewItem(PItemArr)
                    ' Tag holds vchcode, series and vchtype joined by semicolons with a trailing
                    ' one, so voucher 57, series 3 and type 9 give "57;3;9;", and splitting on ';'
                    ' leaves an empty last part.
                    PItem.Tag = TmpRs.Fields("vchcode").Value & ";" & TmpRs.Fields("series").Value & ";" & TmpRs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(PItem)
                Else
                    ' lastcolamt1 is the absolute ordered amount total, read again on every
                    ' adjusting row; prices and amounts for adjusting rows are worked out from it.
                    If IsDBNull(TmpRs.Fields("tlamt").Value) = True Then
                        lastcolamt1 = 0
                    Else
                        If TmpRs.Fields("tlamt").Value < 0 Then
                            lastcolamt1 = TmpRs.Fields("tlamt").Value * -1
                        Else
                            lastcolamt1 = TmpRs.Fields("tlamt").Value
                        End If
                    End If

                    ' The six leading cells are filled exactly as for ordered rows.
                    PItemArr(NoofColumn) = TmpRs.Fields("refno").Value
                    NoofColumn = NoofColumn + 1
                    If AppGlobals.Comp_CompanyDateType = DDMMYYYY Then
                        PItemArr(NoofColumn) = DisplayDate(TmpRs.Fields("dated").Value)
                    Else
                        PItemArr(NoofColumn) = Format(TmpRs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    NoofColumn = NoofColumn + 1

                    If AppGlobals.Comp_CompanyDateType = DDMMYYYY Then
                        PItemArr(NoofColumn) = DisplayDate(TmpRs.Fields("duedate").Value)
                    Else
                        PItemArr(NoofColumn) = Format(TmpRs.Fields("duedate").Value, "dd-MM-yyyy")
                    End If
                    NoofColumn = NoofColumn + 1
                    PItemArr(NoofColumn) = Trim(TmpRs.Fields("vchno").Value)
                    NoofColumn = NoofColumn + 1
                    PItemArr(NoofColumn) = MasterData.Vchtype2ShortName(TmpRs.Fields("vchtype").Value)
                    NoofColumn = NoofColumn + 1
                    PItemArr(NoofColumn) = TmpRs.Fields("pname").Value
                    NoofColumn = NoofColumn + 1

                    ' For each unit in All mode, an adjusting row writes the unit, leaves Ord. Qty
                    ' blank, shows the adjustment as a positive number in Adj. Qty and adds it to
                    ' that footer, then shows the running pending, which has no footer total.
                    If ReportFilters(6) = "All" Then
                        If Not IsDBNull(TmpRs.Fields("munit").Value) Then PItemArr(NoofColumn) = TmpRs.Fields("munit").Value

                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        ' Both branches display and total the magnitude, so -30 and 30 each show
                        ' 30 and add 30 to the footer; only the pending arithmetic below sees the
                        ' sign.
                        If TmpRs.Fields("mqty1").Value < 0 Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("mqty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If
                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("mqty1").Value * -1), 2)

                            NoofColumn = NoofColumn + 1
                        Else
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("mqty1").Value, 2)
                            'Footer Qty Total
                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If

                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("mqty1").Value), 2)

                            NoofColumn = NoofColumn + 1
                        End If

                        'column pending
                        If IsDBNull(TmpRs.Fields("tlmqty1").Value) = True Then
                            ' A NULL ordered total, which a SUM over no ordered rows returns,
                            ' seeds the pending from 0.
                            lastcolsp1 = 0
                        Else
                            lastcolsp1 = TmpRs.Fields("tlmqty1").Value
                        End If


                        ' The adjustment is negated in the recordset field itself, and the pending
                        ' arithmetic below reads it back from the field rather than from a local,
                        ' so any later read of mqty1 for this row sees the negated value.
                        TmpRs.Fields("mqty1").Value = TmpRs.Fields("mqty1").Value * -1

                        ' PcsQty records whether ForColsp1 has been seeded. The first adjusting
                        ' row sets pending to the ordered total plus its negated adjustment; later
                        ' rows add their own negated adjustment and ignore their tlmqty1. With
                        ' tlmqty1 = 100 and query values 30 then 20, pending goes 100 - 30 = 70,
                        ' then 70 - 20 = 50.
                        If PcsQty = 0 Then
                            ForColsp1 = lastcolsp1 + TmpRs.Fields("mqty1").Value
                            PcsQty = 1
                        Else
                            TmpColsp1 = ForColsp1 + TmpRs.Fields("mqty1").Value
                            ForColsp1 = TmpColsp1
                        End If
                        ' The cell shows only the magnitude, so a pending of -15 displays as 15;
                        ' ForColsp1 keeps its sign for the next row and for the Amount cell.
                        If ForColsp1 < 0 Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(ForColsp1 * -1, 2)
                            NoofColumn = NoofColumn + 1
                        Else
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(ForColsp1, 2)
                            NoofColumn = NoofColumn + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' Price on an adjusting row is the ordered amount over this unit's
                            ' ordered total; when tlmqty1 is NULL the cell stays blank, but its
                            ' index still advances.
                            If IsDBNull(TmpRs.Fields("tlmqty1").Value) = False Then PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(lastcolamt1 / TmpRs.Fields("tlmqty1").Value, 2)

                            NoofColumn = NoofColumn + 1
                        End If

                        ' The alternate block repeats the main-unit steps with aqty1, tlaqty1,
                        ' ForColss1 and its own seed flag SubQty, so its pending runs separately
                        ' from the main unit's.
                        If Not IsDBNull(TmpRs.Fields("aunit").Value) Then PItemArr(NoofColumn) = TmpRs.Fields("aunit").Value

                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        If TmpRs.Fields("aqty1").Value < 0 Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("aqty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If
                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("aqty1").Value * -1), 2)

                            NoofColumn = NoofColumn + 1
                        Else
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("aqty1").Value, 2)

                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If

                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("aqty1").Value), 2)
                            NoofColumn = NoofColumn + 1
                        End If

                        If IsDBNull(TmpRs.Fields("tlaqty1").Value) = True Then
                            lastcolss1 = 0
                        Else
                            lastcolss1 = TmpRs.Fields("tlaqty1").Value
                        End If

                        TmpRs.Fields("aqty1").Value = TmpRs.Fields("aqty1").Value * -1

                        If SubQty = 0 Then
                            ForColss1 = lastcolss1 + TmpRs.Fields("aqty1").Value
                            SubQty = 1
                        Else
                            TmpColss1 = ForColss1 + TmpRs.Fields("aqty1").Value
                            ForColss1 = TmpColss1
                        End If
                        If ForColss1 < 0 Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan((ForColss1 * -1), 2)
                            NoofColumn = NoofColumn + 1
                        Else
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(ForColss1, 2)
                            NoofColumn = NoofColumn + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(TmpRs.Fields("tlaqty1").Value) = False Then PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(lastcolamt1 / TmpRs.Fields("tlaqty1").Value, 2)

                            NoofColumn = NoofColumn + 1
                        End If
                        ' The sub-unit block does the same with sqty1, tlsqty1, ForColss2 and
                        ' SbQty.
                        If Not IsDBNull(TmpRs.Fields("sunit").Value) Then PItemArr(NoofColumn) = TmpRs.Fields("sunit").Value

                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""
                        NoofColumn = NoofColumn + 1
                        If TmpRs.Fields("sqty1").Value < 0 Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("sqty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If

                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("sqty1").Value * -1), 2)

                            NoofColumn = NoofColumn + 1
                        Else
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("sqty1").Value, 2)

                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If
                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("sqty1").Value), 2)

                            NoofColumn = NoofColumn + 1
                        End If

                        If IsDBNull(TmpRs.Fields("tlsqty1").Value) = True Then
                            lastcolss2 = 0
                        Else
                            lastcolss2 = TmpRs.Fields("tlsqty1").Value
                        End If

                        TmpRs.Fields("sqty1").Value = TmpRs.Fields("sqty1").Value * -1

                        If SbQty = 0 Then
                            ForColss2 = lastcolss2 + TmpRs.Fields("sqty1").Value
                            SbQty = 1
                        Else
                            TmpColss2 = ForColss2 + TmpRs.Fields("sqty1").Value
                            ForColss2 = TmpColss2
                        End If
                        If ForColss2 < 0 Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan((ForColss2 * -1), 2)
                            NoofColumn = NoofColumn + 1
                        Else
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(ForColss2, 2)
                            NoofColumn = NoofColumn + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(TmpRs.Fields("tlsqty1").Value) = False Then PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(lastcolamt1 / TmpRs.Fields("tlsqty1").Value, 2)

                            NoofColumn = NoofColumn + 1
                        End If


                        ' In All mode the Amount cell is priced from the main unit only: ordered
                        ' amount over tlmqty1 times the signed main pending, so 600 / 200 * 50
                        ' gives 150, and the same value goes into the Amount footer. The alternate
                        ' and sub pendings play no part.
                        If ReportFilters(7) = "Y" Then
                            If IsDBNull(TmpRs.Fields("tlmqty1").Value) = False Then PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan((lastcolamt1 / TmpRs.Fields("tlmqty1").Value) * ForColsp1, 2)

                            ' The footer slot is set to 0 when blank even if tlmqty1 is NULL, so
                            ' the Amount slot holds a number after any adjusting row has passed
                            ' here.
                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If
                            If IsDBNull(TmpRs.Fields("tlmqty1").Value) = False Then Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl((lastcolamt1 / TmpRs.Fields("tlmqty1").Value) * ForColsp1), 2)

                            NoofColumn = NoofColumn + 1
                        End If
                    Else
                        ' Single-unit adjusting rows follow the same pattern with qty1, tlqty1,
                        ' ForCols1 and OqQty: unit, blank Ord. Qty, the adjustment's magnitude,
                        ' the pending, then price and amount when prices are shown.
                        If Not IsDBNull(TmpRs.Fields("unit").Value) Then PItemArr(NoofColumn) = TmpRs.Fields("unit").Value

                        NoofColumn = NoofColumn + 1
                        PItemArr(NoofColumn) = ""

                        NoofColumn = NoofColumn + 1
                        If TmpRs.Fields("qty1").Value < 0 Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("qty1").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If
                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("qty1").Value * -1), 2)

                            NoofColumn = NoofColumn + 1
                        Else
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(TmpRs.Fields("qty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If

                            Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl(TmpRs.Fields("qty1").Value), 2)
                            NoofColumn = NoofColumn + 1
                        End If


                        ' lastcols1 is read on every row but used only while OqQty is 0, that is,
                        ' for the first adjusting row that seeds ForCols1.
                        If IsDBNull(TmpRs.Fields("tlqty1").Value) = True Then
                            lastcols1 = 0
                        Else
                            lastcols1 = TmpRs.Fields("tlqty1").Value
                        End If


                        TmpRs.Fields("qty1").Value = TmpRs.Fields("qty1").Value * -1

                        ' The seeding works as in All mode: with tlqty1 = 80 and query values 10
                        ' then 25, pending goes 80 - 10 = 70, then 70 - 25 = 45.
                        If OqQty = 0 Then
                            ForCols1 = lastcols1 + TmpRs.Fields("qty1").Value
                            OqQty = 1
                        Else
                            TmpCol1 = ForCols1 + TmpRs.Fields("qty1").Value
                            ForCols1 = TmpCol1
                        End If
                        If ForCols1 < 0 Then
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan((ForCols1 * -1), 2)
                            NoofColumn = NoofColumn + 1
                        Else
                            PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan((ForCols1), 2)
                            NoofColumn = NoofColumn + 1
                        End If
                        If ReportFilters(7) = "Y" Then
                            ' Price comes from the ordered amount and the ordered total, not from
                            ' this row's own adjustment, so it is the same on every adjusting row
                            ' with the same tlqty1 and tlamt.
                            If IsDBNull(TmpRs.Fields("tlqty1").Value) = False Then PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan(lastcolamt1 / TmpRs.Fields("tlqty1").Value, 2)

                            NoofColumn = NoofColumn + 1

                            ' Pending amount is the ordered amount over the ordered quantity times
                            ' the signed pending: 500 / 100 * 70 gives 350.
                            If IsDBNull(TmpRs.Fields("tlqty1").Value) = False Then PItemArr(NoofColumn) = GetQtyDecimalFormat_Challan((lastcolamt1 / TmpRs.Fields("tlqty1").Value) * ForCols1, 2)

                            ' As in All mode, a blank footer slot is zeroed before the NULL test,
                            ' and the amount added is signed, so a negative pending lowers the
                            ' Amount total.
                            If Len(Trim(Throw_Total_Footer(NoofColumn))) = 0 Then
                                Throw_Total_Footer(NoofColumn) = 0
                            End If

                            If IsDBNull(TmpRs.Fields("tlqty1").Value) = False Then Throw_Total_Footer(NoofColumn) = GetQtyDecimalFormat_Challan(CDbl(Throw_Total_Footer(NoofColumn)) + CDbl((lastcolamt1 / TmpRs.Fields("tlqty1").Value) * ForCols1), 2)

                            NoofColumn = NoofColumn + 1
                        End If
                    End If

                    ' Adjusting rows are added in query order after the ordered rows of the same
                    ' date, so the pending column reads as a running balance down the list.
                    PItem = New ListViewItem(PItemArr)
                    PItem.Tag = TmpRs.Fields("vchcode").Value & ";" & TmpRs.Fields("series").Value & ";" & TmpRs.Fields("vchtype").Value & ";"
                    MastList.Items.Add(PItem)

                End If
                ' MoveNext follows both branches; an abort leaves the loop through Exit Do before
                ' this point, and the Close below runs on both exits.
                TmpRs.MoveNext()
            Loop
            TmpRs.Close()

        End If

        ' These settings run after both the build and the skip branch, so the list always ends in
        ' details view with grid lines and full-row selection.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' Hiding the bar and calling DoEvents here mirrors the skip branch, so the form repaints
        ' before the method returns.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
