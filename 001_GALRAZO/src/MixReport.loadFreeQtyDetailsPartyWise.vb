' Builds a party-wise report of billed and free quantities, and optionally amounts, from tran2
' over a date range, and writes it into a caller-supplied list view. A single method runs every
' step in a fixed order. It lays out the columns and header labels from the ReportFilters entries.
' It then assembles one SQL statement whose correlated subqueries sum inward (positive) and
' outward (negative) quantities per party, or per party and item. Finally it walks the recordset,
' turning each row into a ListViewItem and adding each numeric cell into the caller's footer
' array. AppGlobals.reportAbort stops the row loop, and both it and tmpentercnt are left True on
' exit.
Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position. 0 is the party scope (ALL, GROUP, ONE, SELECTED,
    ''' CATEGORY), 1 the account group name, 2 the party or category name, 3 the MC scope, 4 the MC
    ''' group name, 5 the MC name. 6 and 7 are the from and to dates, and 8 is the master1 column
    ''' shown as the party name. 9 is "Y" for item detail, 10 the unit mode (All, Main, Alternate,
    ''' Sub) and 11 "Y" for amount columns. The labels, list, footer array and ReportReload are
    ''' ByRef, so the caller sees every change made here.
    ''' </summary>
    Public Sub loadFreeQtyDetailsPartyWise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' The date header further down compares the company date type with this constant to choose
        ' between gDateToDate and a plain dd-MM-yyyy format.
        Const gDateTypeNepali As String = CompanyDateTypeAD
        ' The settings snapshot supplies the quantity decimal count used when formatting cells and
        ' the jobwork flag that decides which voucher types the queries exclude.
        Dim gCompInfo As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim gPrgBarSize As Long
        ' Every name-to-code lookup in the SQL text goes through MasterName2Code on this object.
        ' The middle argument selects which kind of master the name is searched in.
        Dim goSearch As GALRAZO.MasterService = AppGlobals.MasterData

        Dim TrQry As String, TrQry1 As String
        ' ItemDetail holds one report row, one string per list column, with 41 slots. The widest
        ' layout needs 23: party, item, and three unit groups of unit, four quantities and two
        ' amounts.
        Dim ItemDetail(40) As String, c As System.Windows.Forms.ListViewItem
        Dim colno As Integer, c1 As Integer

        Dim tmppartyc, tmpdatec, tmpitemc, tmpitemc1, tmpmc1, tmpacdelete1, tmpacedit1, tmpacbilled1 As Long
        ' With the refresh box ticked and a previous run already having set ReportReload, nothing
        ' is rebuilt. The abort flag is raised, the bar is hidden and DoEvents lets pending window
        ' messages run. Control then drops to the shared finishing steps after the End If, which
        ' still pass the footer array to btnPrintStatus.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as built, so a later call with the refresh box ticked takes the
            ' short branch above. Because the parameter is ByRef, the caller's variable changes
            ' too.
            ReportReload = True
            LableHading.Text = "Free Quantity Details ( Party - Wise )"
            ' Items and columns are both removed before the new layout is added. The column set
            ' depends on the party scope, unit mode, item detail and amount filters, so the
            ' previous layout cannot be reused.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer array go to clearHeadingFooing before
            ' any header text or footer total is written in this run. Whatever it resets is
            ' therefore done before the totals start accumulating below.
            clearHeadingFooing(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            clearHeadingFooing(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim inqry As String, outqry As String
            ' inqry and outqry carry the same voucher exclusions in two spellings. inqry prefixes
            ' each column with the ip alias used inside the correlated subqueries, while outqry is
            ' unqualified for the outer tran2 query. The jobwork setting only decides whether one
            ' extra vchtype value joins the excluded list; with the setting on, rows of that type
            ' stay in the report.
            If gCompInfo.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                ' Besides the listed vchtype values and rows with type 4, a row is dropped when
                ' its vchcode appears on any tran2 row whose adjrectype and vchtype fall in the
                ' two small lists. The numbers are concatenated as literals, so the SQL text reads
                ' in(25,8) and in(9,2).
                inqry = " and ip.vchtype not in(12,13,26,27,30,31,32,5,36) and ip.type<>4 and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) "
                outqry = " and vchtype not in(12,13,26,27,30,31,32,5,36) and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) "
            Else
                inqry = " and ip.vchtype not in(12,13,26,27,30,31,32,39,5,36) and ip.type<>4 and ip.vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) "
                outqry = " and vchtype not in(12,13,26,27,30,31,32,39,5,36) and type<>4 and vchcode not in(select vchcode from tran2 as t where t.adjrectype in(" & 25 & "," & 8 & ") and t.vchtype in(" & 9 & "," & 2 & ")) "
            End If
            ' Only the subquery filter gets the date range here; the outer query adds the same
            ' bounds later. gCFDate's result is placed straight after >= and <=, so it must be a
            ' complete SQL date literal. ReportFilters(6) and (7) must be strings CDate accepts,
            ' or CDate throws InvalidCastException before any SQL is built.
            inqry += " and ip.dated >= " & gCFDate(CDate(ReportFilters(6)), 0, False) & " and ip.dated <= " & gCFDate(CDate(ReportFilters(7)), 0, False) & " "
            ' The column layout built here and the cells written in the row loop must stay in
            ' step. Each column added corresponds to exactly one ItemDetail slot, in the same
            ' order. Party scopes ALL, GROUP, SELECTED and CATEGORY get a leading 330-pixel Party
            ' Details column. ONE does not, because the header label names the single party.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                MastList.Columns.Add("Party Details", 330, HorizontalAlignment.Left)
                ' The Item column appears only with item detail on. In that case the query groups
                ' by item as well as party, so each row carries an item name.
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Item", 200, HorizontalAlignment.Left)
                End If
                ' In "All" mode the list shows three groups (main, alternate and sub units). Each
                ' group has an optional unit-name column, four quantity columns and an optional
                ' In/Out amount pair. With item detail and amounts both on, the total is 1 party +
                ' 1 item + 3 × (1 + 4 + 2) = 23 columns, indices 0 to 22.
                If ReportFilters(10) = "All" Then
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Units(Main)", 70, HorizontalAlignment.Left)
                    End If
                    ' The row loop fills these four headings in a fixed pairing. For the main
                    ' group, Billed Qty In gets the positive v145 sum, Free Qty In the positive
                    ' v66 sum, and the two Out columns the negated negative sums of the same
                    ' fields. The alternate group uses v146/v69 and the sub group v147/v72.
                    MastList.Columns.Add("Billed Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, HorizontalAlignment.Right)
                    ' When amounts are on, Amt. In receives pamt and Amt. Out receives samt. The
                    ' same two query columns fill the amount pair of every unit group.
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Units(Alt.)", 70, HorizontalAlignment.Left)
                    End If
                    ' The alternate-unit group repeats the main group's headings. The row loop
                    ' fills it from the a-prefixed query aliases (aptqty1, apqty1, astqty1,
                    ' asqty1).
                    MastList.Columns.Add("Billed Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Units(Sub)", 70, HorizontalAlignment.Left)
                    End If
                    ' The sub-unit group closes the All layout and is filled from the s-prefixed
                    ' aliases (sptqty1, spqty1, sstqty1, ssqty1).
                    MastList.Columns.Add("Billed Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                    End If
                Else
                    ' Main, Alternate and Sub modes all use one group with a plain Units heading.
                    ' The query gives that group the generic aliases unit, ptqty1, pqty1, stqty1
                    ' and sqty1, whichever unit fields were chosen.
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                    End If
                    MastList.Columns.Add("Billed Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                    End If
                End If
            Else
                If ReportFilters(9) = "Y" Then
                    MastList.Columns.Add("Item", 200, HorizontalAlignment.Left)
                End If
                If ReportFilters(10) = "All" Then
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Units(Main)", 70, HorizontalAlignment.Left)
                    End If
                    MastList.Columns.Add("Billed Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Units(Alt.)", 70, HorizontalAlignment.Left)
                    End If
                    MastList.Columns.Add("Billed Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                    End If
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Units(Sub)", 70, HorizontalAlignment.Left)
                    End If
                    MastList.Columns.Add("Billed Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                    End If
                Else
                    If ReportFilters(9) = "Y" Then
                        MastList.Columns.Add("Units", 70, HorizontalAlignment.Left)
                    End If
                    MastList.Columns.Add("Billed Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty In", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Billed Qty Out", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Free Qty Out", 100, HorizontalAlignment.Right)
                    If ReportFilters(11) = "Y" Then
                        MastList.Columns.Add("Amt. In", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt. Out", 100, HorizontalAlignment.Right)
                    End If
                End If
            End If
            If AppGlobals.Comp_CompanyDateType = gDateTypeNepali Then
                Lbl_Header2.Text = "Date From : " & gDateToDate(ReportFilters(6)) & " To : " & gDateToDate(ReportFilters(7))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If

            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Parties"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Party Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If

            If ReportFilters(3) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(4)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(5)
            End If

            ' gFSetListViewColProperty is called only after the last column has been added, so it
            ' receives the full column set of the chosen layout.
            gFSetListViewColProperty(MastList)

            ' colno, ItemDetail and tmppartyc are reset before the loop. tmppartyc starts at -1,
            ' so the first row's v150 always differs from it, unless a code equals -1, and its
            ' party name is printed.
            colno = 0
            ItemDetail = New String(40) {}
            tmppartyc = -1
            TrQry = "" : Dim lastpartyc As Long, groupqry As String
            ' With item detail on, groupqry ties every subquery to the outer row's mastercode1 as
            ' well as v150. The sums then cover one party and one item, which matches the group by
            ' mastercode1,v150 added at the end. With detail off, each sum spans all rows of the
            ' party.
            If ReportFilters(9) = "Y" Then
                groupqry = " and ip.mastercode1=tran2.mastercode1"
            Else
                groupqry = ""
            End If
            ' The text in ReportFilters(8) is inserted as the column read from master1 for pname,
            ' so it must name a valid master1 column expression. pname feeds the first cell, the
            ' final order by and the row tag. Iname is the master1 name of the row's mastercode1
            ' and is selected only with item detail, the only case where the loop reads it.
            If ReportFilters(9) = "Y" Then
                TrQry = "select * from(select v150,(select " & ReportFilters(8) & " from master1 as m where m.code=tran2.v150) as pname,(select name from master1 as m where m.code=tran2.mastercode1)as Iname,"
            Else
                TrQry = "select * from(select v150,(select " & ReportFilters(8) & " from master1 as m where m.code=tran2.v150) as pname,"
            End If
            ' The four MC scope branches build the same set of subqueries and differ only in how
            ' ip.mastercode2 is restricted. ONE compares it with a single code from
            ' MasterName2Code, GROUP with codes under groups from gGetMasterGroup, SELECTED with
            ' AppGlobals.TempSelectedMC, and the last case adds no restriction. A change to one
            ' sum has to be copied into all four branches.
            If ReportFilters(3) = "ONE" Then
                If ReportFilters(10) = "All" Then
                    ' Each subquery sums one field over tran2 rows of the same v150 (and
                    ' mastercode1), keeping one sign only. For example, rows with v66 values 10,
                    ' -4 and 6 give mpqty1 16 and msqty1 -4. A sign with no matching rows yields
                    ' NULL, because SQL SUM over no rows is NULL, and the loop shows that as a
                    ' blank cell.
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as msqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as mstqty1,"
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as mpqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as mptqty1,"
                    If ReportFilters(9) = "Y" Then
                        ' The unit name comes from the master1 row whose code equals the v1 field
                        ' of the item's own master1 row with mastertype 6. Like every column
                        ' before samt, the fragment ends with a comma because another select item
                        ' follows.
                        TrQry += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as munit ,"
                    End If

                    ' The alternate group uses the same pattern on v69 and v146 with a-prefixed
                    ' aliases. The unit name comes from the item's v4 field instead of v1.
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as asqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as astqty1,"
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as apqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as aptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as aunit, "
                    End If

                    ' The sub group uses v72 and v147 with s-prefixed aliases, and takes its unit
                    ' name from the item's v8 field.
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as ssqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as sstqty1,"
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as spqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as sptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as sunit, "
                    End If

                ElseIf ReportFilters(10) = "Main" Then
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as sqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as stqty1,"
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as pqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If

                ElseIf ReportFilters(10) = "Alternate" Then
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as sqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146<0 and  ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as stqty1,"
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as pqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146>0 and  ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If

                ElseIf ReportFilters(10) = "Sub" Then
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as sqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as stqty1,"
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as pqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If
                End If
                ' samt sums v151 over rows where any of v145, v146 or v147 is negative; pamt sums
                ' it where any of them is positive. For example, a row with v151 100 and v145 2
                ' plus a row with v151 -30 and v146 -1 give pamt 100 and samt -30. samt is the
                ' last select item without a trailing comma, and pamt brings its own leading
                ' comma.
                TrQry += "(select sum(v151) from tran2 as ip where (ip.v145<0 or ip.v146<0 or ip.v147<0) and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as samt "
                TrQry += ",(select sum(v151) from tran2 as ip where (ip.v145>0 or ip.v146>0 or ip.v147>0) and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2=" & goSearch.MasterName2Code(ReportFilters(5), 11, 0) & ") as pamt "
            ElseIf ReportFilters(3) = "GROUP" Then
                If ReportFilters(10) = "All" Then
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as msqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as mstqty1,"
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as mpqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as mptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as munit ,"
                    End If

                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as asqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as astqty1,"
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as apqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as aptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as aunit, "
                    End If

                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as ssqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as sstqty1,"
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as spqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as sptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as sunit, "
                    End If

                ElseIf ReportFilters(10) = "Main" Then
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as sqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as stqty1,"
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as pqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit ,"
                    End If
                ElseIf ReportFilters(10) = "Alternate" Then
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as sqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146<0 and  ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as stqty1,"
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as pqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146>0 and  ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If
                ElseIf ReportFilters(10) = "Sub" Then
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as sqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as stqty1,"
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as pqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If
                End If
                TrQry += "(select sum(v151) from tran2 as ip where (ip.v145<0 or ip.v146<0 or ip.v147<0) and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as samt "
                TrQry += ",(select sum(v151) from tran2 as ip where (ip.v145>0 or ip.v146>0 or ip.v147>0) and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))) as pamt "
            ElseIf ReportFilters(3) = "SELECTED" Then
                If ReportFilters(10) = "All" Then
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as msqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as mstqty1,"
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as mpqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as mptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as munit ,"
                    End If
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as asqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as astqty1,"
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as apqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as aptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as aunit, "
                    End If
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as ssqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sstqty1,"
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as spqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as sunit, "
                    End If
                ElseIf ReportFilters(10) = "Main" Then
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as stqty1,"
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as pqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If
                ElseIf ReportFilters(10) = "Alternate" Then
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146<0 and  ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as stqty1,"
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as pqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146>0 and  ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If
                ElseIf ReportFilters(10) = "Sub" Then
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as sqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as stqty1,"
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as pqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If
                End If
                TrQry += "(select sum(v151) from tran2 as ip where (ip.v145<0 or ip.v146<0 or ip.v147<0) and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as samt "
                TrQry += ",(select sum(v151) from tran2 as ip where (ip.v145>0 or ip.v146>0 or ip.v147>0) and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & "  and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")) as pamt "
            Else
                If ReportFilters(10) = "All" Then
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as msqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as mstqty1,"
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as mpqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as mptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as munit ,"
                    End If
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as asqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as astqty1,"
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as apqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as aptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as aunit, "
                    End If
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as ssqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as sstqty1,"
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as spqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as sptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as sunit, "
                    End If

                ElseIf ReportFilters(10) = "Main" Then
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as sqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as stqty1,"
                    TrQry += " (select sum(v66) from tran2 as ip where ip.v66>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as pqty1,"
                    TrQry += " (select sum(v145) from tran2 as ip where ip.v145>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v1 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit ,"
                    End If
                ElseIf ReportFilters(10) = "Alternate" Then
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as sqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146<0 and  ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as stqty1,"
                    TrQry += " (select sum(v69) from tran2 as ip where ip.v69>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as pqty1,"
                    TrQry += " (select sum(v146) from tran2 as ip where ip.v146>0 and  ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v4 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If
                ElseIf ReportFilters(10) = "Sub" Then
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as sqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147<0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as stqty1,"
                    TrQry += " (select sum(v72) from tran2 as ip where ip.v72>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as pqty1,"
                    TrQry += " (select sum(v147) from tran2 as ip where ip.v147>0 and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as ptqty1,"
                    If ReportFilters(9) = "Y" Then
                        TrQry += "(select name from master1 as m where m.code in(select v8 from master1 as m where m.code=tran2.mastercode1  and m.mastertype=6))as unit, "
                    End If
                End If
                TrQry += "(select sum(v151) from tran2 as ip where (ip.v145<0 or ip.v146<0 or ip.v147<0) and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as samt "
                TrQry += ",(select sum(v151) from tran2 as ip where (ip.v145>0 or ip.v146>0 or ip.v147>0) and ip.trantype=1 " & inqry & " and ip.v150=tran2.v150" & groupqry & ") as pamt "
            End If
            ' The outer query decides which parties, or party and item pairs, appear at all; the
            ' subqueries only compute their numbers. It applies outqry, trantype 1 and a v150 that
            ' is a master1 code of mastertype 2. A group whose correlated sums all come back NULL
            ' still produces a row of blank cells.
            TrQry += "  from tran2 where trantype=1" & outqry & " and v150 in(select code from master1 as m where m.mastertype=2)  "
            ' The outer date bounds use the same gCFDate calls as the subquery filter, so both
            ' layers see the same period.
            TrQry += "  and dated >= " & gCFDate(CDate(ReportFilters(6)), 0, False) & "  and dated <= " & gCFDate(CDate(ReportFilters(7)), 0, False) & "  "

            ' The party scope filter is applied only to the outer query. The correlated subqueries
            ' match on v150, so they inherit it without repeating it. ALL adds nothing.
            If ReportFilters(0) = "ALL" Then
                TrQry += ""
            ElseIf ReportFilters(0) = "GROUP" Then
                ' GROUP keeps parties whose master1 parentgrp is in the list from
                ' gGetAcGrpNameReports, with the same trailing -1 rule as the MC group list.
                TrQry += "  and  v150 in (select code from master1 where parentgrp in (" & gGetAcGrpNameReports(ReportFilters(1)) & "-1))"
            ElseIf ReportFilters(0) = "ONE" Then
                ' ONE compares v150 with the single code MasterName2Code returns for the name in
                ' ReportFilters(2).
                TrQry += "  and v150 = " & goSearch.MasterName2Code(ReportFilters(2), 2, 0) & ""
            ElseIf ReportFilters(0) = "SELECTED" Then
                ' SELECTED pastes AppGlobals.TempSelectedAccount into the IN list, so it must hold
                ' comma-separated party codes.
                TrQry += "  and v150 in ( " & AppGlobals.TempSelectedAccount & ") "
            ElseIf ReportFilters(0) = "CATEGORY" Then
                ' CATEGORY keeps parties listed in mastercategory under the category code looked
                ' up from ReportFilters(2).
                TrQry += "  and v150 in(select mastercode from mastercategory where catecode in (" & goSearch.MasterName2Code(ReportFilters(2), 101, 0) & "))"
            End If
            ' The MC filter is repeated on the outer query so that the outer groups and the inner
            ' sums cover the same MCs. Without it, a party with no rows for the chosen MC would
            ' still produce a row.
            If ReportFilters(3) = "ALL" Then
                TrQry += ""
            ElseIf ReportFilters(3) = "GROUP" Then
                TrQry += "  and mastercode2 in (select code from master1 where mastertype=11  and parentgrp in (" & gGetMasterGroup(ReportFilters(4)) & "-1))"
            ElseIf ReportFilters(3) = "ONE" Then
                ' Here the single MC is matched by name or alias as text, whereas the subqueries
                ' use a code from MasterName2Code. Apostrophes are doubled first: a name with one
                ' apostrophe appears with two in the SQL text, keeping the quoted literal intact.
                TrQry += "  and mastercode2 in (select code from master1 where  mastertype=11   and (name='" & Replace(ReportFilters(5) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(5) & "", "'", "''") & "') )"
            ElseIf ReportFilters(3) = "SELECTED" Then
                TrQry += "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
            End If

            ' The group by must contain every outer column the correlated subqueries refer to,
            ' which is why mastercode1 is added only when groupqry uses it. The derived table v
            ' exists only so the result can be ordered by pname.
            If ReportFilters(9) = "Y" Then
                TrQry += " group by mastercode1,v150) as v  order by pname"
            Else
                TrQry += " group by v150) as v  order by pname"
            End If

            Dim opnqty1, opnqty2, inwardqty1, inwardqty2 As Double
            opnqty1 = 0 : opnqty2 = 0 : inwardqty1 = 0 : inwardqty2 = 0
            Dim rsDetail As New ADODB.Recordset, vtr As Long, I As Long
            ' The whole statement runs once; every cell and total below is read from this one
            ' recordset.
            rsDetail = QueryExecutor.RunSqlQueryReturn(TrQry, 1)

            Dim amtofgrpaccount As Double
            Dim stritem As String
            Dim strunits As String
            ' gPrgBarSize counts rows from 1 so that the last row's percentage reaches 100.
            gPrgBarSize = 1
            Do While rsDetail.EOF = False
                ' The abort flag is checked before each row. This method sets it True on exit and
                ' in the refresh branch, so the caller must set it back to False before a fresh
                ' run. Otherwise the loop leaves on the first row and the list stays empty.
                If AppGlobals.reportAbort = True Then Exit Do
                ' Percentage equals the row number over RecordCount, times 100. With 4 rows the
                ' bar reads 25, 50, 75 and 100. The division relies on RecordCount returning the
                ' real row count for this recordset.
                PrgressBar.Value = CInt((gPrgBarSize / rsDetail.RecordCount) * 100)
                gPrgBarSize = gPrgBarSize + 1
                ' Slots 0 to 15 are blanked for each row. In the 23-cell layout, slots 16 to 22
                ' are not cleared here, but each path below writes every cell up to its last
                ' column, so they are overwritten in order.
                ItemDetail(0) = ""
                ItemDetail(1) = ""
                ItemDetail(2) = ""
                ItemDetail(3) = ""
                ItemDetail(4) = ""
                ItemDetail(5) = ""
                ItemDetail(6) = ""
                ItemDetail(7) = ""
                ItemDetail(8) = ""
                ItemDetail(9) = ""
                ItemDetail(10) = ""
                ItemDetail(11) = ""
                ItemDetail(12) = ""
                ItemDetail(13) = ""
                ItemDetail(14) = ""
                ItemDetail(15) = ""

                ' colno is the running column index shared by ItemDetail and Throw_Total_Footer.
                ' Every cell written advances it exactly once, blanks included. That keeps each
                ' value under its heading and each footer total under the same column.
                colno = 0
                ' Party scopes that have a Party Details column take this branch. Their first cell
                ' is either the party name or a blank continuation.
                If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then

                    ' Rows arrive ordered by pname, so with item detail on, one party's item rows
                    ' are adjacent. The first row of a party prints the name; the following ones
                    ' take the Else branch with a blank party cell.
                    If tmppartyc <> rsDetail.Fields("v150").Value Then
                        ItemDetail(colno) = rsDetail.Fields("pname").Value : colno = colno + 1

                        If ReportFilters(9) = "Y" Then
                            ItemDetail(colno) = rsDetail.Fields("Iname").Value : colno = colno + 1
                        End If
                        ' In All mode with item detail and amounts on, cells fill as 0 party, 1
                        ' item, 2 main unit, 3 to 6 main quantities, 7 and 8 amounts, 9 alternate
                        ' unit, 10 to 13, 14 and 15, 16 sub unit, 17 to 20, 21 and 22.
                        If ReportFilters(10) = "All" Then
                            If ReportFilters(9) = "Y" Then
                                ItemDetail(colno) = rsDetail.Fields("munit").Value : colno = colno + 1
                            End If

                            ' Quantities are handled in pairs. When the first sum of a pair is
                            ' NULL, both cells are left blank without the second being read. The
                            ' second is examined only when the first has a value.
                            If IsDBNull(rsDetail.Fields("mptqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("mptqty1").Value, gCompInfo.QtyDecimal)
                                ' Footer slots are strings. A blank slot is first set to 0, then
                                ' the row's value is added and the sum is re-formatted and stored.
                                ' For example, 0 + 12 is stored formatted, and a later row's 3 is
                                ' added to that stored text to give 15.
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mptqty1").Value), gCompInfo.QtyDecimal)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("mpqty1").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ' The in-quantity partner is formatted, and totalled, to 2
                                    ' decimal places, while the first quantity of the pair uses
                                    ' the company's QtyDecimal setting.
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("mpqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mpqty1").Value), 2)
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            ' Outward sums come from negative values, so they are multiplied by -1
                            ' before display and totalling. An mstqty1 of -7.5 shows as 7.5 and
                            ' adds 7.5 to its footer slot.
                            If IsDBNull(rsDetail.Fields("mstqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("mstqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mstqty1").Value * (-1)), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("msqty1").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber((rsDetail.Fields("msqty1").Value * (-1)), 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("msqty1").Value * (-1)), 2)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            ' The amounts are shown with their stored sign, unlike the out
                            ' quantities. pamt goes under Amt. In and samt under Amt. Out, rounded
                            ' to the currency decimal setting.
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("pamt").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("samt").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            End If

                            ' The alternate unit name sits at the start of the second group,
                            ' matching the Units(Alt.) heading added only with item detail.
                            If ReportFilters(9) = "Y" Then
                                ItemDetail(colno) = rsDetail.Fields("aunit").Value : colno = colno + 1
                            End If

                            ' The alternate-group quantities follow the same pair, blank and
                            ' negate rules as the main group, but every cell here uses QtyDecimal.
                            If IsDBNull(rsDetail.Fields("aptqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("aptqty1").Value, gCompInfo.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("aptqty1").Value), gCompInfo.QtyDecimal)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("apqty1").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("apqty1").Value, gCompInfo.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("apqty1").Value), gCompInfo.QtyDecimal)
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("astqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("astqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("astqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("asqty1").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber((rsDetail.Fields("asqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("asqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            ' The same pamt and samt values fill the amount pair of each unit
                            ' group, so each group's amount footer slot receives the same per-row
                            ' sums.
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("pamt").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("samt").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            End If

                            ' The sub unit name starts the third group, matching the Units(Sub)
                            ' heading.
                            If ReportFilters(9) = "Y" Then
                                ItemDetail(colno) = rsDetail.Fields("sunit").Value : colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("sptqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("sptqty1").Value, gCompInfo.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sptqty1").Value), gCompInfo.QtyDecimal)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("spqty1").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("spqty1").Value, gCompInfo.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("spqty1").Value), gCompInfo.QtyDecimal)
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                            If IsDBNull(rsDetail.Fields("sstqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("sstqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sstqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("ssqty1").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber((rsDetail.Fields("ssqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("ssqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                            ' For the last amount pair, colno is advanced once after the If/Else
                            ' rather than in each arm. The column movement is the same as in the
                            ' earlier pairs.
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("pamt").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    ItemDetail(colno) = ""
                                End If
                                colno = colno + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("samt").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    ItemDetail(colno) = ""
                                End If
                                colno = colno + 1
                            End If
                        Else
                            ' Main, Alternate and Sub modes read the generic aliases, so this one
                            ' block serves all three. The layout is unit (with item detail), four
                            ' quantities, then the two amounts.
                            If ReportFilters(9) = "Y" Then
                                ItemDetail(colno) = rsDetail.Fields("unit").Value : colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("ptqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("ptqty1").Value, gCompInfo.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("ptqty1").Value), gCompInfo.QtyDecimal)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("pqty1").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pqty1").Value, gCompInfo.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pqty1").Value), gCompInfo.QtyDecimal)
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("stqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("stqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("stqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("sqty1").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber((rsDetail.Fields("sqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sqty1").Value * (-1)), gCompInfo.QtyDecimal)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                            ' Amounts in single-unit mode: a NULL gives a blank cell, otherwise
                            ' the value is shown and added to that column's footer slot.
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("pamt").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                End If
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("samt").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                End If
                            End If
                        End If
                    Else
                        ' Continuation rows of an already printed party leave the party cell
                        ' blank, so the name appears once per block of item rows. Slot 0 is still
                        ' written and colno advanced, keeping the other cells under their
                        ' headings.
                        ItemDetail(colno) = ""
                        colno = colno + 1
                        If ReportFilters(9) = "Y" Then
                            ItemDetail(colno) = rsDetail.Fields("Iname").Value : colno = colno + 1
                        End If
                        If ReportFilters(10) = "All" Then
                            If ReportFilters(9) = "Y" Then
                                ItemDetail(colno) = rsDetail.Fields("munit").Value : colno = colno + 1
                            End If

                            ' In continuation rows every quantity is formatted and totalled to 2
                            ' places. The party's first row uses QtyDecimal for several of the
                            ' same columns.
                            If IsDBNull(rsDetail.Fields("mptqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("mptqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mptqty1").Value), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("mpqty1").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("mpqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mpqty1").Value), 2)
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("mstqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("mstqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mstqty1").Value * (-1)), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("msqty1").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber((rsDetail.Fields("msqty1").Value * (-1)), 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("msqty1").Value * (-1)), 2)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("pamt").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("samt").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            End If

                            If ReportFilters(9) = "Y" Then
                                ItemDetail(colno) = rsDetail.Fields("aunit").Value : colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("aptqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("aptqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("aptqty1").Value), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("apqty1").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("apqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("apqty1").Value), 2)
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("astqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("astqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("astqty1").Value * (-1)), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("asqty1").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber((rsDetail.Fields("asqty1").Value * (-1)), 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("asqty1").Value * (-1)), 2)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("pamt").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                End If
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("samt").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                End If
                            End If
                            If ReportFilters(9) = "Y" Then
                                ItemDetail(colno) = rsDetail.Fields("sunit").Value : colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("sptqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("sptqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sptqty1").Value), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("spqty1").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("spqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("spqty1").Value), 2)
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                            If IsDBNull(rsDetail.Fields("sstqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("sstqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sstqty1").Value * (-1)), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("ssqty1").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber((rsDetail.Fields("ssqty1").Value * (-1)), 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("ssqty1").Value * (-1)), 2)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("pamt").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                End If
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("samt").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                End If
                            End If
                        Else
                            If ReportFilters(9) = "Y" Then
                                ItemDetail(colno) = rsDetail.Fields("unit").Value : colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("ptqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("ptqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("ptqty1").Value), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("pqty1").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pqty1").Value), 2)
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If

                            If IsDBNull(rsDetail.Fields("stqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("stqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("stqty1").Value * (-1)), 2)
                                colno = colno + 1
                                If IsDBNull(rsDetail.Fields("sqty1").Value) = False Then
                                    ItemDetail(colno) = gFormatNumber((rsDetail.Fields("sqty1").Value * (-1)), 2)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sqty1").Value * (-1)), 2)
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                End If
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("pamt").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                End If
                            End If
                            If ReportFilters(11) = "Y" Then
                                If IsDBNull(rsDetail.Fields("samt").Value) Then
                                    ItemDetail(colno) = ""
                                    colno = colno + 1
                                Else
                                    ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                    Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                    colno = colno + 1
                                End If
                            End If
                        End If
                    End If
                    ' btnPrintStatus receives the finished row array and a fixed set of flag
                    ' arguments before the array becomes a list item.
                    btnPrintStatus(MastList, ItemDetail, 0, 1, 1, 1, 0)
                    ' The ListViewItem(String()) constructor takes the first string as the item
                    ' text and builds subitems from the rest. Reusing ItemDetail for the next row
                    ' therefore leaves rows already added unchanged.
                    c = New System.Windows.Forms.ListViewItem(ItemDetail)
                    ' The tag is a semicolon-separated record: a fixed report key, the party name,
                    ' both dates, the display column filter, a fixed mode text and twelve N
                    ' fields. Any code that splits it on semicolons depends on this order.
                    c.Tag = "Rep5026;" & rsDetail.Fields("pname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    MastList.Items.Add(c)

                    ' tmppartyc is updated only after the item is added. The next row with the
                    ' same v150 then takes the continuation branch and leaves the party cell
                    ' blank.
                    tmppartyc = rsDetail.Fields("v150").Value
                Else

                    ' For party scope ONE there is no party cell, so with item detail on the item
                    ' name takes slot 0. With it off, the first quantity does.
                    If ReportFilters(9) = "Y" Then
                        ItemDetail(colno) = rsDetail.Fields("Iname").Value : colno = colno + 1
                    End If

                    ' All mode for a single party uses the same sequence of groups as above, so
                    ' the cell order matches the layout built for this scope.
                    If ReportFilters(10) = "All" Then
                        If ReportFilters(9) = "Y" Then
                            ItemDetail(colno) = rsDetail.Fields("munit").Value : colno = colno + 1
                        End If
                        If IsDBNull(rsDetail.Fields("mptqty1").Value) = False Then
                            ItemDetail(colno) = gFormatNumber(rsDetail.Fields("mptqty1").Value, gCompInfo.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mptqty1").Value), gCompInfo.QtyDecimal)
                            colno = colno + 1
                            If IsDBNull(rsDetail.Fields("mpqty1").Value) Then
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("mpqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mpqty1").Value), 2)
                                colno = colno + 1
                            End If
                        Else
                            ItemDetail(colno) = ""
                            colno = colno + 1
                            ItemDetail(colno) = ""
                            colno = colno + 1
                        End If

                        If IsDBNull(rsDetail.Fields("mstqty1").Value) = False Then
                            ItemDetail(colno) = gFormatNumber((rsDetail.Fields("mstqty1").Value * (-1)), 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("mstqty1").Value * (-1)), 2)
                            colno = colno + 1
                            If IsDBNull(rsDetail.Fields("msqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("msqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("msqty1").Value * (-1)), 2)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        Else
                            ItemDetail(colno) = ""
                            colno = colno + 1
                            ItemDetail(colno) = ""
                            colno = colno + 1
                        End If

                        If ReportFilters(11) = "Y" Then
                            If IsDBNull(rsDetail.Fields("pamt").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        End If
                        If ReportFilters(11) = "Y" Then
                            If IsDBNull(rsDetail.Fields("samt").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        End If

                        ' The alternate group begins with its unit name when item detail is on,
                        ' keeping the cell under the Units(Alt.) heading.
                        If ReportFilters(9) = "Y" Then
                            ItemDetail(colno) = rsDetail.Fields("aunit").Value : colno = colno + 1
                        End If

                        If IsDBNull(rsDetail.Fields("aptqty1").Value) = False Then
                            ItemDetail(colno) = gFormatNumber(rsDetail.Fields("aptqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("aptqty1").Value), 2)
                            colno = colno + 1
                            If IsDBNull(rsDetail.Fields("apqty1").Value) Then
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("apqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("apqty1").Value), 2)
                                colno = colno + 1
                            End If
                        Else
                            ItemDetail(colno) = ""
                            colno = colno + 1
                            ItemDetail(colno) = ""
                            colno = colno + 1
                        End If

                        If IsDBNull(rsDetail.Fields("astqty1").Value) = False Then
                            ItemDetail(colno) = gFormatNumber((rsDetail.Fields("astqty1").Value * (-1)), 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("astqty1").Value * (-1)), 2)
                            colno = colno + 1
                            If IsDBNull(rsDetail.Fields("asqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("asqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("asqty1").Value * (-1)), 2)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        Else
                            ItemDetail(colno) = ""
                            colno = colno + 1
                            ItemDetail(colno) = ""
                            colno = colno + 1
                        End If

                        If ReportFilters(11) = "Y" Then
                            If IsDBNull(rsDetail.Fields("pamt").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        End If
                        If ReportFilters(11) = "Y" Then
                            If IsDBNull(rsDetail.Fields("samt").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        End If
                        ' The sub group begins with its unit name under the Units(Sub) heading
                        ' when item detail is on.
                        If ReportFilters(9) = "Y" Then
                            ItemDetail(colno) = rsDetail.Fields("sunit").Value : colno = colno + 1
                        End If

                        If IsDBNull(rsDetail.Fields("sptqty1").Value) = False Then
                            ItemDetail(colno) = gFormatNumber(rsDetail.Fields("sptqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sptqty1").Value), 2)
                            colno = colno + 1
                            If IsDBNull(rsDetail.Fields("spqty1").Value) Then
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("spqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("spqty1").Value), 2)
                                colno = colno + 1
                            End If
                        Else
                            ItemDetail(colno) = ""
                            colno = colno + 1
                            ItemDetail(colno) = ""
                            colno = colno + 1
                        End If
                        If IsDBNull(rsDetail.Fields("sstqty1").Value) = False Then
                            ItemDetail(colno) = gFormatNumber((rsDetail.Fields("sstqty1").Value * (-1)), 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sstqty1").Value * (-1)), 2)
                            colno = colno + 1
                            If IsDBNull(rsDetail.Fields("ssqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("ssqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("ssqty1").Value * (-1)), 2)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        Else
                            ItemDetail(colno) = ""
                            colno = colno + 1
                            ItemDetail(colno) = ""
                            colno = colno + 1
                        End If
                        If ReportFilters(11) = "Y" Then
                            If IsDBNull(rsDetail.Fields("pamt").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        End If
                        If ReportFilters(11) = "Y" Then
                            If IsDBNull(rsDetail.Fields("samt").Value) = False Then
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        End If
                    Else
                        ' Single-unit modes for one party read the generic aliases, with
                        ' QtyDecimal for the first in-quantity and 2 places elsewhere.
                        If ReportFilters(9) = "Y" Then
                            ItemDetail(colno) = rsDetail.Fields("unit").Value : colno = colno + 1
                        End If

                        If IsDBNull(rsDetail.Fields("ptqty1").Value) = False Then
                            ItemDetail(colno) = gFormatNumber(rsDetail.Fields("ptqty1").Value, gCompInfo.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("ptqty1").Value), gCompInfo.QtyDecimal)
                            colno = colno + 1
                            If IsDBNull(rsDetail.Fields("pqty1").Value) Then
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pqty1").Value), 2)
                                colno = colno + 1
                            End If
                        Else
                            ItemDetail(colno) = ""
                            colno = colno + 1
                            ItemDetail(colno) = ""
                            colno = colno + 1
                        End If

                        If IsDBNull(rsDetail.Fields("stqty1").Value) = False Then
                            ItemDetail(colno) = gFormatNumber((rsDetail.Fields("stqty1").Value * (-1)), 2)
                            If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                            Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("stqty1").Value * (-1)), 2)
                            colno = colno + 1
                            If IsDBNull(rsDetail.Fields("sqty1").Value) = False Then
                                ItemDetail(colno) = gFormatNumber((rsDetail.Fields("sqty1").Value * (-1)), 2)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("sqty1").Value * (-1)), 2)
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            End If
                        Else
                            ItemDetail(colno) = ""
                            colno = colno + 1
                            ItemDetail(colno) = ""
                            colno = colno + 1
                        End If
                        If ReportFilters(11) = "Y" Then
                            If IsDBNull(rsDetail.Fields("pamt").Value) Then
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("pamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("pamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                colno = colno + 1
                            End If
                        End If
                        If ReportFilters(11) = "Y" Then
                            If IsDBNull(rsDetail.Fields("samt").Value) Then
                                ItemDetail(colno) = ""
                                colno = colno + 1
                            Else
                                ItemDetail(colno) = gFormatNumber(rsDetail.Fields("samt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(colno))) = 0 Then Throw_Total_Footer(colno) = 0
                                Throw_Total_Footer(colno) = gFormatNumber(Throw_Total_Footer(colno) + CDbl(rsDetail.Fields("samt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                                colno = colno + 1
                            End If
                        End If
                    End If
                    btnPrintStatus(MastList, ItemDetail, 0, 1, 1, 1, 0)
                    c = New System.Windows.Forms.ListViewItem(ItemDetail)
                    ' The tag uses the same field order as in the multi-party branch. The party
                    ' name still comes from pname even though no party column is shown.
                    c.Tag = "Rep5026;" & rsDetail.Fields("pname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    MastList.Items.Add(c)
                End If
                lastpartyc = rsDetail.Fields("v150").Value
                ' MoveNext is the last step of the loop, so an early abort leaves the remaining
                ' rows unread.
                rsDetail.MoveNext()
            Loop
            ' The recordset is closed whether the loop ran to EOF or left through the abort check.
            rsDetail.Close()
        End If

        ' Runs on both the rebuild and refresh paths. The footer array goes to btnPrintStatus with
        ' the list, and the returned array replaces the caller's through ByRef.
        Throw_Total_Footer = btnPrintStatus(MastList, Throw_Total_Footer)
        ' Details view is required for the columns and subitems built above to appear as a grid;
        ' grid lines and full-row selection are set with it.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' btnLast receives the report's key text and the filled list as its last step on the list.
        btnLast("FreeQtyDetailsPartyWise", MastList)
        ' Both flags are set True on every exit path, so the next full run needs reportAbort set
        ' back to False first.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' The bar is hidden and DoEvents lets the window repaint before control returns to the
        ' caller.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class 'MixReport
