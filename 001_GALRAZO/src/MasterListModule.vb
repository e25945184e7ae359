' Fills a master-list grid with one of three lists (accounts, items or account groups), read from
' the master1 table and, for account opening balances, MultiCurrency. It also supplies the small
' helpers those loaders call. Each loader follows the same path unless a refresh is being skipped:
' it blanks the heading labels and footer totals, builds the columns, and runs one SQL query
' through QueryExecutor. It then adds one row per record while stepping the progress bar, formats
' the footer totals and sets the shared abort flags. ReportFilters decides which masters are read,
' and ReportReload, passed by reference, carries the reload state from one call to the next.
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class MasterListModule
    ''' <summary>
    ''' Lists the accounts (master type 2) with alias, parent group name and opening balance, split
    ''' into debit and credit columns whose totals go into Throw_Total_Footer(3) and (4).
    ''' </summary>
    Sub LoadAccountListMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                              ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                              ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                              ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                              ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is ticked and a load has already run, the rows stay as they are:
        ' only the flags are set and the bar hidden. The Else path sets ReportReload, so the next
        ' call with the box ticked takes this shortcut.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form repaint with the bar hidden before the closing steps run.
            System.Windows.Forms.Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List Of Accounts"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            ' Passes the eight labels and the footer array on to ClearListHeadings. The array is
            ' cleared in place, so every total starts as an empty string, which is why the loop
            ' seeds a blank total with 0 before adding to it.
            BalanceAccounts(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Name", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Parent Group", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Op. Bal.(Dr)", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Op. Bal.(Cr)", 150, HorizontalAlignment.Right)
            ' SetListviewCol sets the same three view properties as the lines below.
            ' SelectListviewsetting leaves the columns as they are, so they keep the widths given
            ' above.
            SetListviewCol(MastList)
            SelectListviewsetting("AccList", MastList)
            ' Eleven cells (0 to 10), of which only 0 to 4 get values. The rest stay Nothing until
            ' ItemValueColoring blanks them, so each row also carries empty trailing subitems.
            Dim Throw_TempNarration(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            System.Windows.Forms.Application.DoEvents()
            ' The wait cursor stays while the query runs and the rows are added.
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim item As ListViewItem
            Dim Thro_sql As String

            Dim RSet1 As New ADODB.Recordset
            ' ReportFilters(1) picks the scope: "ALL" reads every account, "ONE" the account named
            ' in ReportFilters(3), and any other value the accounts under the groups named in
            ' ReportFilters(2). In every case v12 is the summed opening balance with its sign
            ' flipped, and ParentGrp1 is the name of the type-1 parent.
            If ReportFilters(1) = "ALL" Then
                ' The left join keeps accounts that have no MultiCurrency row; their v12 comes
                ' back NULL and they show blank balances.
                Thro_sql = " SELECT M1.code, M1.Mastertype, M1.Name, M1.Alias, sum(mc.OpBalRs) * -1  as v12,M1.parentgrp, " & _
                "(Select Top 1 name from master1 as H1 where H1.mastertype=1  and H1.Code = M1.ParentGrp) AS ParentGrp1 " & _
                "FROM MASTER1 AS m1 left join MultiCurrency as mc on mc.Code =  m1.code WHERE m1.MASTERTYPE = 2  " & Module_UserAccess_Company_Common_Condition(2, "") & " "
            ElseIf ReportFilters(1) = "ONE" Then
                ' MasterName2Code turns the account name into its code, which goes into the SQL as
                ' an unquoted number.
                Thro_sql = " select  M1.code, M1.Mastertype,M1.name,M1.alias,M1.parentgrp,(Select Top 1 name from master1 as H1 where H1.mastertype=1  and H1.Code = M1.ParentGrp) AS ParentGrp1,sum(mc.OpBalRs) * -1  as v12  from master1 as M1 left join MultiCurrency as mc on mc.Code =  m1.code where M1.mastertype=2 " & Module_UserAccess_Company_Common_Condition(2, "") & " and M1.code = " & MasterData.MasterName2Code(ReportFilters(3), 2, 0) & " "
            Else
                ' GroupCodes2Sql returns each code followed by a comma, and the -1 closes the
                ' list. Groups with codes 5 and 7 give "in(5,7,-1)", and no named group gives
                ' "in(-1)".
                Thro_sql = " select  M1.code, M1.Mastertype,M1.name,M1.alias,M1.parentgrp,(Select Top 1 name from master1 as H1 where H1.mastertype=1  and H1.Code = M1.ParentGrp) AS ParentGrp1,sum(mc.OpBalRs) * -1  as v12  from master1 as M1 left join MultiCurrency as mc on mc.Code =  m1.code where M1.mastertype=2 " & Module_UserAccess_Company_Common_Condition(2, "") & " and M1.parentgrp in(" & GroupCodes2Sql(ReportFilters(2), False) & "-1) "
            End If
            ' The branch filter is added on top of the scope. "ONE" keeps rows whose MultiBranch
            ' is the code of the named type-24 branch. "GROUP" keeps rows whose MultiBranch is any
            ' master under the named type-23 group. Any other ReportBranchGroup adds nothing.
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    Thro_sql = Thro_sql & " and MultiBranch in ( " & MasterData.MasterName2Code(AppGlobals.ReportBranchName, 24, 0) & ") "
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    Thro_sql = Thro_sql & " and MultiBranch in (select m1.code from master1 as m1 where parentgrp in (" & MasterData.MasterName2Code(AppGlobals.ReportBranchName, 23, 0) & "))   "
                End If
            End If
            ' This test sits in WHERE, so it removes zero-balance MultiCurrency rows before
            ' summing. Accounts with no MultiCurrency row drop out too, because NULL <> 0 is not
            ' true. It must come before the GROUP BY appended next.
            If ReportFilters(4) = "Y" Then
                Thro_sql = Thro_sql & " and mc.OpBalRs <> 0 "
            End If
            ' Every plain column in the select list is grouped here, so each account yields one
            ' row with one summed balance; the rows are sorted by name.
            Thro_sql = Thro_sql & " group by m1.code,m1.mastertype,m1.name,m1.Alias,m1.ParentGrp order by M1.name "

            RSet1 = QueryExecutor.RunSqlQueryReturn(Thro_sql, 1)

            ' acccount2 is a class field holding the 1-based number of the row being added; each
            ' loader resets it before its loop.
            acccount2 = 1
            Dim Thro_tempno As Integer = 0
            ' BeginUpdate stops redrawing while rows are added; EndUpdate after the If turns it
            ' back on.
            MastList.BeginUpdate()
            While RSet1.EOF <> True
                ' Share of rows reached: row 3 of 12 gives CInt(3 / 12 * 100) = 25, and the last
                ' row gives 100.
                PrgressBar.Value = CInt(acccount2 / RSet1.RecordCount * 100)
                PrgressBar.Visible = True
                acccount2 = acccount2 + 1
                Throw_TempNarration(0) = ""
                Throw_TempNarration(1) = ""
                Throw_TempNarration(2) = ""
                Throw_TempNarration(3) = ""
                Throw_TempNarration(4) = ""

                If Not IsDBNull(RSet1.Fields("name").Value) Then
                    Throw_TempNarration(0) = RSet1.Fields("name").Value
                Else
                    Throw_TempNarration(0) = ""
                End If
                If Not IsDBNull(RSet1.Fields("alias").Value) Then
                    Throw_TempNarration(1) = RSet1.Fields("alias").Value
                Else
                    Throw_TempNarration(1) = ""
                End If
                If Not IsDBNull(RSet1.Fields("ParentGrp1").Value) Then
                    Throw_TempNarration(2) = RSet1.Fields("ParentGrp1").Value
                Else
                    Throw_TempNarration(2) = ""
                End If
                ' v12 has its sign flipped. A stored sum of 500 gives v12 = -500 and shows 500
                ' under Op. Bal.(Dr). A positive v12 shows under Op. Bal.(Cr), and zero or NULL
                ' leaves both cells blank.
                If Not IsDBNull(RSet1.Fields("v12").Value) Then
                    If RSet1.Fields("v12").Value < 0 Then
                        ' FormatNumberDec shows the amount with the company's currency decimal
                        ' places.
                        Throw_TempNarration(3) = FormatNumberDec(RSet1.Fields("v12").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        ' The footer cell is blank after clearing, so it is set to 0 before CDbl
                        ' reads it. The running total is reformatted with the currency decimals
                        ' after each addition.
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = FormatNumberDec(CDbl(Throw_Total_Footer(3)) + CDbl(RSet1.Fields("v12").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        Throw_TempNarration(4) = ""
                    ElseIf RSet1.Fields("v12").Value > 0 Then
                        Throw_TempNarration(3) = ""
                        Throw_TempNarration(4) = FormatNumberDec(RSet1.Fields("v12").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        ' Same seeding as the debit total, here for the credit total in cell 4.
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = FormatNumberDec(CDbl(Throw_Total_Footer(4)) + CDbl(RSet1.Fields("v12").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        Throw_TempNarration(3) = ""
                        Throw_TempNarration(4) = ""
                    End If
                Else
                    Throw_TempNarration(3) = ""
                    Throw_TempNarration(4) = ""
                End If
                ' Only the second argument, the cell array, is used. Any cell still Nothing
                ' becomes an empty string before the row is built.
                ItemValueColoring(MastList, Throw_TempNarration, 0, 1, 1, 1, 0)

                ' The item takes its text from the strings in the array now, so refilling
                ' Throw_TempNarration for the next record does not alter this row.
                item = New ListViewItem(Throw_TempNarration)
                ' The tag "code;mastertype;" (for example "157;2;") lets the caller find the
                ' master behind a selected row.
                item.Tag = RSet1.Fields("code").Value & ";" & RSet1.Fields("Mastertype").Value & ";"
                MastList.Items.Add(item)
                RSet1.MoveNext()
            End While
            RSet1.Close()
        End If
        MastList.EndUpdate()
        ' Formats the numeric footer totals to two decimals and writes them back to the caller's
        ' array, so the debit and credit totals end with two decimals whatever the currency
        ' setting.
        Throw_Total_Footer = ListFooterCalculation(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        ' Both flags end True on every path through the method.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub
    ''' <summary>
    ''' Lists the items (master type 6) with alias, parent group, an optional tax rate, opening
    ''' stock (v2) and the unit name (the master whose code is in v1). Opening stock is totalled
    ''' into the footer cell under its column.
    ''' </summary>
    Sub LoadItemMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                       ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                       ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                       ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                       ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List Of Items"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            BalanceAccounts(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Name", 300, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Parent Group", 300, HorizontalAlignment.Left)
            ' The row loop tests the same ReportFilters(6) flag, so the columns and the cells stay
            ' aligned.
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Tax Rate", 120, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Op. Stock", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
            SetListviewCol(MastList)
            SelectListviewsetting("ItemList", MastList)
            ' Built once and added to whichever of the three scope queries below runs.
            Dim TempMastercode As String = Module_UserAccess_Company_Common_Condition(6, "")
            Dim Throw_TempNarration(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim item As ListViewItem
            Dim TempTaxCol As String = ""
            ' Tax_rate is the name of the master whose code is in the item's v40; the self-join on
            ' the same code returns that same name.
            TempTaxCol = ",(select  m2.name   from master1 as m left join master1 as m2 on m2.Code = m.Code where m.code=master1.v40 ) as Tax_rate"

            Dim RSet1 As New ADODB.Recordset
            Dim Thro_sql As String = ""
            ' The item query is wrapped as the derived table Rpt so that the computed Tax_rate
            ' alias can be tested in an outer WHERE. SQL Server does not accept a select-list
            ' alias in the WHERE of the same SELECT.
            Thro_sql = " Select * from  ( "
            If ReportFilters(1) = "ALL" Then
                ' Each scope query returns the same columns: OpeningStock from v2, pgrp as the
                ' parent's name, UnitName from v1, plus Tax_rate.
                Thro_sql = Thro_sql & " select Top 99999999   code,mastertype,name,alias,parentgrp,v2 as OpeningStock,(select m1.name from master1 as m1 where m1.code=master1.parentgrp) as pgrp,(select m.name from master1 as m where m.code=master1.v1) as UnitName  " & TempTaxCol & "  from master1 where mastertype=6 " & TempMastercode & "  "
            ElseIf ReportFilters(1) = "ONE" Then
                Thro_sql = Thro_sql & " select Top 99999999   code,mastertype,name,alias,parentgrp,v2 as OpeningStock,(select m1.name from master1 as m1 where m1.code=master1.parentgrp) as pgrp,(select m.name from master1 as m where m.code=master1.v1) as UnitName  " & TempTaxCol & "  from master1 where mastertype=6 " & TempMastercode & " and code = " & MasterData.MasterName2Code(ReportFilters(3), 6, 0) & "  "
            Else
                ' Unlike the account list, this branch matches one item group named in
                ' ReportFilters(2), looked up as master type 5.
                Thro_sql = Thro_sql & " select Top 99999999   code,mastertype,name,alias,parentgrp,v2 as OpeningStock,(select m1.name from master1 as m1 where m1.code=master1.parentgrp) as pgrp,(select m.name from master1 as m where m.code=master1.v1) as UnitName  " & TempTaxCol & "  from master1 where mastertype=6 " & TempMastercode & " and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(2), 5, 0) & ") "
            End If
            ' Closes the derived table; the tax filter and the ordering below work on its rows.
            Thro_sql = Thro_sql & " ) as Rpt "
            If ReportFilters(4) = "Y" Then
                ' ReportFilters(5) is trimmed and its single quotes doubled before it goes inside
                ' the quoted literal, so a'b is sent as 'a''b'.
                Thro_sql = Thro_sql & " Where Trim(Tax_rate) =  '" & Replace(Trim(ReportFilters(5)), "'", "''") & "'"
            End If
            ' Sorting is done by the outer query, after the tax filter.
            Thro_sql = Thro_sql & "  order by name "
            acccount2 = 1
            RSet1 = QueryExecutor.RunSqlQueryReturn(Thro_sql, 1)
            Dim Thro_tempno As Integer = 0
            Dim ColCnt As Integer = 0
            MastList.BeginUpdate()
            While RSet1.EOF <> True
                ' Same percentage as in the account list.
                PrgressBar.Value = CInt(acccount2 / RSet1.RecordCount * 100)
                PrgressBar.Visible = True
                acccount2 = acccount2 + 1
                Throw_TempNarration(0) = ""
                Throw_TempNarration(1) = ""
                Throw_TempNarration(2) = ""
                Throw_TempNarration(3) = ""
                Throw_TempNarration(4) = ""
                Throw_TempNarration(5) = ""

                ' ColCnt is the index of the next cell to fill, so the optional tax column shifts
                ' the later cells. With the tax column, Op. Stock is cell 4 and Unit cell 5;
                ' without it they are cells 3 and 4.
                ColCnt = 0
                If Not IsDBNull(RSet1.Fields("name").Value) Then
                    Throw_TempNarration(ColCnt) = RSet1.Fields("name").Value
                End If
                ColCnt = ColCnt + 1
                If Not IsDBNull(RSet1.Fields("alias").Value) Then
                    Throw_TempNarration(ColCnt) = RSet1.Fields("alias").Value
                End If
                ColCnt = ColCnt + 1
                If Not IsDBNull(RSet1.Fields("pgrp").Value) Then
                    Throw_TempNarration(ColCnt) = RSet1.Fields("pgrp").Value
                End If
                ColCnt = ColCnt + 1

                If ReportFilters(6) = "Y" Then
                    If Not IsDBNull(RSet1.Fields("Tax_rate").Value) Then
                        Throw_TempNarration(ColCnt) = RSet1.Fields("Tax_rate").Value
                    End If
                    ColCnt = ColCnt + 1
                End If
                If Not IsDBNull(RSet1.Fields("OpeningStock").Value) Then
                    Throw_TempNarration(ColCnt) = FormatNumberDec(RSet1.Fields("OpeningStock").Value, 2)
                    ' The total uses the same index as the Op. Stock cell, so it lands under that
                    ' column. It is summed unformatted with Val and only formatted after the loop:
                    ' stocks of 10 and 2.5 give "12.5", shown as 12.50.
                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then Throw_Total_Footer(ColCnt) = 0
                    Throw_Total_Footer(ColCnt) = Val(Throw_Total_Footer(ColCnt)) + CDbl(RSet1.Fields("OpeningStock").Value)
                End If
                ColCnt = ColCnt + 1
                ' Both branches advance ColCnt, and a NULL unit leaves an empty cell.
                If Not IsDBNull(RSet1.Fields("UnitName").Value) Then
                    Throw_TempNarration(ColCnt) = RSet1.Fields("UnitName").Value
                    ColCnt = ColCnt + 1
                Else
                    Throw_TempNarration(ColCnt) = ""
                    ColCnt = ColCnt + 1
                End If

                ItemValueColoring(MastList, Throw_TempNarration, 0, 1, 1, 1, 0)
                item = New ListViewItem(Throw_TempNarration)
                item.Tag = RSet1.Fields("code").Value & ";" & RSet1.Fields("Mastertype").Value & ";"
                MastList.Items.Add(item)
                RSet1.MoveNext()
            End While
        End If
        MastList.EndUpdate()
        ' Formats the opening-stock total to two decimals.
        Throw_Total_Footer = ListFooterCalculation(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub
    ''' <summary>
    ''' Lists the account groups (master type 1) with alias, a Primary flag taken from b1, and the
    ''' name of the parent group.
    ''' </summary>
    Sub LoadAccountGroupMaster(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                               ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                               ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                               ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                               ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List Of Account Groups"
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            BalanceAccounts(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Name", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Alias", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Primary", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Under Group", 400, HorizontalAlignment.Left)
            SetListviewCol(MastList)
            SelectListviewsetting("AccGrpList", MastList)
            Dim TempMastercode As String = Module_UserAccess_Company_Common_Condition(1, "")
            Dim Throw_TempNarration(10) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim item As ListViewItem
            Dim RSet1 As New ADODB.Recordset
            ' Takes every type-1 master, ordered by name, with no scope, branch or tax filter.
            RSet1 = QueryExecutor.RunSqlQueryReturn(" select   code,Mastertype, alias,name,b1,(select m.name from master1 as m where m.code=master1.parentgrp) as UnderGroup,Parentgrp  from master1 where mastertype=1 " & Module_UserAccess_Company_Common_Condition(1, "") & " order by name asc ", 1)
            acccount2 = 1
            MastList.BeginUpdate()
            While RSet1.EOF <> True
                ' Same percentage as in the other two lists.
                PrgressBar.Value = CInt(acccount2 / RSet1.RecordCount * 100)
                PrgressBar.Visible = True
                acccount2 = acccount2 + 1
                Throw_TempNarration(0) = ""
                Throw_TempNarration(1) = ""
                Throw_TempNarration(2) = ""
                Throw_TempNarration(3) = ""
                If Not IsDBNull(RSet1.Fields("name").Value) Then Throw_TempNarration(0) = RSet1.Fields("name").Value
                If Not IsDBNull(RSet1.Fields("alias").Value) Then Throw_TempNarration(1) = RSet1.Fields("alias").Value
                ' When b1 is 0, Primary shows N and Under Group shows the parent's name (blank if
                ' the lookup finds none). Any other b1 shows Y and leaves Under Group blank,
                ' whatever ParentGrp holds.
                If RSet1.Fields("b1").Value = 0 Then
                    Throw_TempNarration(2) = "N"
                    If Not IsDBNull(RSet1.Fields("UnderGroup").Value) Then
                        Throw_TempNarration(3) = RSet1.Fields("UnderGroup").Value
                    End If
                ElseIf RSet1.Fields("b1").Value <> 0 Then
                    Throw_TempNarration(2) = "Y"
                    Throw_TempNarration(3) = ""
                End If
                ItemValueColoring(MastList, Throw_TempNarration, 0, 1, 1, 1, 0)
                item = New ListViewItem(Throw_TempNarration)
                ' Same "code;mastertype;" tag as the other lists.
                item.Tag = RSet1.Fields("code").Value & ";" & RSet1.Fields("Mastertype").Value & ";"

                MastList.Items.Add(item)
                RSet1.MoveNext()
            End While
        End If
        MastList.EndUpdate()
        Throw_Total_Footer = ListFooterCalculation(MastList, Throw_Total_Footer)
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
    End Sub

#Region "List helpers"
    ' What the master lists call around their rows. The files name each step in their own way;
    ' each name below hands on to the one helper that does the step.

    ' The row counters the lists step their progress bar by, one name a file.
    Private acccount2, curDisplayItem, seqno, tmp_i, ReportCount As Integer

    ' The query runner and the company's settings under the names the lists use.
    Private ReadOnly CGblConnection As ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' Like CGblConnection, this field and the next one hold the QueryExecutor captured when the
    ''' instance is created, so a later reassignment of AppGlobals.QueryExecutor is not seen through
    ''' them.
    ''' </summary>
    Private ReadOnly gconMain As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly objExecuteQurey As ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' Unlike the fields above, these properties read AppGlobals on every access. GlobalSettings
    ''' and objDltMst both return the inventory settings, and gcompdec returns the account settings.
    ''' </summary>
    Private ReadOnly Property GlobalSettings As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property objDltMst As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property gcompdec As ConfigurationInfo.udtAccountConfiguration
        Get
            Return AppGlobals.AccountSettings
        End Get
    End Property

    ''' <summary>
    ''' Clears the heading and footer labels and the footer totals before a list is filled: a
    ''' master list carries no filter captions, and its totals start blank.
    ''' </summary>
    Private Sub ClearListHeadings(ByVal Args() As Object)
        ' Labels are emptied, string arrays are cleared element by element in place, and any other
        ' argument is ignored. An array is a reference, so clearing it clears the caller's
        ' Throw_Total_Footer.
        For Each Arg As Object In Args
            If TypeOf Arg Is Label Then
                CType(Arg, Label).Text = ""
            ElseIf TypeOf Arg Is String() Then
                Dim Totals() As String = Arg
                For j As Integer = 0 To Totals.Length - 1
                    Totals(j) = ""
                Next
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each of these eight ParamArray names gathers its arguments into one Object array for
    ''' ClearListHeadings, so a String() passed among other arguments arrives as one element. Passed
    ''' alone, a String() would become the argument array itself, and its strings would be skipped
    ''' rather than cleared.
    ''' </summary>
    Private Sub BalanceAccounts(ByVal ParamArray Args() As Object)
        ClearListHeadings(Args)
    End Sub
    Private Sub ReportLableMaster(ByVal ParamArray Args() As Object)
        ClearListHeadings(Args)
    End Sub
    Private Sub ReportFromToDate(ByVal ParamArray Args() As Object)
        ClearListHeadings(Args)
    End Sub
    Private Sub ExcelStructHead(ByVal ParamArray Args() As Object)
        ClearListHeadings(Args)
    End Sub
    Private Sub FillCompanyDetailsInPrintHeaders(ByVal ParamArray Args() As Object)
        ClearListHeadings(Args)
    End Sub
    Private Sub FillHeaderForByHeadingExactNameWise(ByVal ParamArray Args() As Object)
        ClearListHeadings(Args)
    End Sub
    Private Sub ShowReportCustomHeader(ByVal ParamArray Args() As Object)
        ClearListHeadings(Args)
    End Sub
    Private Sub show_header_footer_label(ByVal ParamArray Args() As Object)
        ClearListHeadings(Args)
    End Sub

    ''' <summary>Shows the list as a grid of whole rows under its column headings.</summary>
    Private Sub SetListView(ByVal MastList As ListView)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
    End Sub
    ''' <summary>
    ''' Each of the eight names from here on sets the same three properties through SetListView;
    ''' none of them changes columns or widths.
    ''' </summary>
    Private Sub SetListviewCol(ByVal MastList As ListView)
        SetListView(MastList)
    End Sub
    Private Sub SetMasterListColumn(ByVal MastList As ListView)
        SetListView(MastList)
    End Sub
    Private Sub ResizeListViewColumns(ByVal MastList As ListView)
        SetListView(MastList)
    End Sub
    Private Sub UnHideListviewColumn(ByVal MastList As ListView)
        SetListView(MastList)
    End Sub
    Private Sub ApplyGridSettings(ByVal MastList As ListView)
        SetListView(MastList)
    End Sub
    Private Sub AutoSizeColum(ByVal MastList As ListView)
        SetListView(MastList)
    End Sub
    Private Sub FillListViewHeadingBold(ByVal MastList As ListView)
        SetListView(MastList)
    End Sub
    Private Sub set_tntree_width(ByVal MastList As ListView)
        SetListView(MastList)
    End Sub

    ''' <summary>
    ''' Applies the saved layout of the list named ListName. The company file keeps no saved
    ''' layout of a master list (CreateCompDB creates no table for one), so the columns stay as the
    ''' list set them.
    ''' </summary>
    Private Sub ApplySavedListLayout(ByVal ListName As String, ByVal MastList As ListView)
    End Sub
    ''' <summary>
    ''' Each of the eight names from here on reaches ApplySavedListLayout, so the list name given
    ''' ("AccList", "ItemList", "AccGrpList") changes nothing.
    ''' </summary>
    Private Sub SelectListviewsetting(ByVal ListName As String, ByVal MastList As ListView)
        ApplySavedListLayout(ListName, MastList)
    End Sub
    Private Sub ExecuteStoreProcedure(ByVal ListName As String, ByVal MastList As ListView)
        ApplySavedListLayout(ListName, MastList)
    End Sub
    Private Sub SaveListView_ColumnsOrder(ByVal ListName As String, ByVal MastList As ListView)
        ApplySavedListLayout(ListName, MastList)
    End Sub
    Private Sub HideListviewColumn(ByVal ListName As String, ByVal MastList As ListView)
        ApplySavedListLayout(ListName, MastList)
    End Sub
    Private Sub CreateFilterStr(ByVal ListName As String, ByVal MastList As ListView)
        ApplySavedListLayout(ListName, MastList)
    End Sub
    Private Sub GetReportFilters(ByVal ListName As String, ByVal MastList As ListView)
        ApplySavedListLayout(ListName, MastList)
    End Sub
    Private Sub Add_Filter_In_ReportHeader(ByVal ListName As String, ByVal MastList As ListView)
        ApplySavedListLayout(ListName, MastList)
    End Sub
    Private Sub SetColumnsList(ByVal ListName As String, ByVal MastList As ListView)
        ApplySavedListLayout(ListName, MastList)
    End Sub

    ''' <summary>Readies a row's cells before it is added: a cell left unset shows blank.</summary>
    Private Sub PrepareListRow(ByVal Args() As Object)
        ' Args(1) must be the row's String() array; it is filled in place, so the caller sees the
        ' blanks. Only Args(1) is read.
        Dim Cells() As String = Args(1)
        For j As Integer = 0 To Cells.Length - 1
            If Cells(j) Is Nothing Then Cells(j) = ""
        Next
    End Sub
    ''' <summary>
    ''' These eight names pass their gathered arguments to PrepareListRow, so each one needs the
    ''' cell array as its second argument.
    ''' </summary>
    Private Sub ItemValueColoring(ByVal ParamArray Args() As Object)
        PrepareListRow(Args)
    End Sub
    Private Sub AddTotals(ByVal ParamArray Args() As Object)
        PrepareListRow(Args)
    End Sub
    Private Sub AddRowIntoGrid(ByVal ParamArray Args() As Object)
        PrepareListRow(Args)
    End Sub
    Private Sub AddItemsInListView(ByVal ParamArray Args() As Object)
        PrepareListRow(Args)
    End Sub
    Private Sub Add_RecordToReport(ByVal ParamArray Args() As Object)
        PrepareListRow(Args)
    End Sub
    Private Sub CreateListView_SL_No(ByVal ParamArray Args() As Object)
        PrepareListRow(Args)
    End Sub
    Private Sub FillArray(ByVal ParamArray Args() As Object)
        PrepareListRow(Args)
    End Sub
    Private Sub TotalListView(ByVal ParamArray Args() As Object)
        PrepareListRow(Args)
    End Sub

    ''' <summary>The footer totals as shown: each amount to two decimals, the blanks left blank.</summary>
    Private Function FormatFooterTotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        ' Blank cells fail IsNumeric and stay blank. A numeric cell is reformatted with
        ' FormatNumber's grouping for the current culture, so "1234.5" becomes "1,234.50" under
        ' en-US. The array is changed in place and also returned.
        For j As Integer = 0 To Totals.Length - 1
            If IsNumeric(Totals(j)) Then Totals(j) = FormatNumber(CDbl(Totals(j)), 2)
        Next
        Return Totals
    End Function
    ''' <summary>
    ''' Each of these eight names returns FormatFooterTotals applied to the same array.
    ''' </summary>
    Private Function ListFooterCalculation(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return FormatFooterTotals(MastList, Totals)
    End Function
    Private Function AddTotalsFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return FormatFooterTotals(MastList, Totals)
    End Function
    Private Function CalculateGridTotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return FormatFooterTotals(MastList, Totals)
    End Function
    Private Function CalculateTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return FormatFooterTotals(MastList, Totals)
    End Function
    Private Function GetSumOfColumns(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return FormatFooterTotals(MastList, Totals)
    End Function
    Private Function ListviewSummary(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return FormatFooterTotals(MastList, Totals)
    End Function
    Private Function Set_Footer_TotalValus(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return FormatFooterTotals(MastList, Totals)
    End Function
    Private Function Total_Column_Report_Footer(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return FormatFooterTotals(MastList, Totals)
    End Function

    ''' <summary>
    ''' The condition a list adds after "mastertype=n" to keep out masters the user may not see.
    ''' The company's lists are not restricted, so it adds nothing.
    ''' </summary>
    Private Function MasterListCondition(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        ' Whatever is returned is pasted right after the mastertype test, so any non-empty
        ' condition must begin with " and ".
        Return ""
    End Function
    ''' <summary>
    ''' All eight names below return that same empty condition, whatever MasterType or TableAlias is
    ''' passed.
    ''' </summary>
    Private Function Module_UserAccess_Company_Common_Condition(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        Return MasterListCondition(MasterType, TableAlias)
    End Function
    Private Function MasterCodeCondition(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        Return MasterListCondition(MasterType, TableAlias)
    End Function
    Private Function Code_dbThermalnk_SQL(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        Return MasterListCondition(MasterType, TableAlias)
    End Function
    Private Function GetCompanyOnMaster(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        Return MasterListCondition(MasterType, TableAlias)
    End Function
    Private Function Set_LiveDB_SaleFilter(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        Return MasterListCondition(MasterType, TableAlias)
    End Function
    Private Function GetAdditionalFilters(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        Return MasterListCondition(MasterType, TableAlias)
    End Function
    Private Function GetOtherDetailCondition(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        Return MasterListCondition(MasterType, TableAlias)
    End Function
    Private Function GetUserRestrictedFilter(ByVal MasterType As Integer, ByVal TableAlias As String) As String
        Return MasterListCondition(MasterType, TableAlias)
    End Function

    ''' <summary>The codes of the account groups named in GroupNames (comma-separated), each followed by a comma.</summary>
    Private Function GroupCodes2Sql(ByVal GroupNames As String, ByVal WithSubGroups As Boolean) As String
        GroupCodes2Sql = ""
        ' Blank pieces between commas are skipped. Each remaining name is looked up as master type
        ' 1 and its code appended with a comma, so "X, ,Y" gives X's code, a comma, Y's code and a
        ' comma.
        For Each GroupName As String In Split(GroupNames, ",")
            If Trim(GroupName) <> "" Then GroupCodes2Sql = GroupCodes2Sql & AppGlobals.MasterData.MasterName2Code(GroupName, 1, 0) & ","
        Next
    End Function

    ''' <summary>A figure rounded to Decimals places, as the lists show it.</summary>
    Private Function RoundForList(ByVal Value As Object, ByVal Decimals As Integer) As String
        ' Val reads the leading number from the value's text (Val("12.5kg") gives 12.5).
        ' Math.Round rounds halves to even by default (2.5 to 0 places gives 2). FormatNumber then
        ' shows exactly Decimals places.
        Return FormatNumber(Math.Round(Val(Value), Decimals), Decimals)
    End Function
    ''' <summary>
    ''' These three names round and format through RoundForList with the same two arguments.
    ''' </summary>
    Private Function GSTRound(ByVal Value As Object, ByVal Decimals As Integer) As String
        Return RoundForList(Value, Decimals)
    End Function
    Private Function Decimal_Points(ByVal Value As Object, ByVal Decimals As Integer) As String
        Return RoundForList(Value, Decimals)
    End Function
    Private Function ConvertQty2Str(ByVal Value As Object, ByVal Decimals As Integer) As String
        Return RoundForList(Value, Decimals)
    End Function
    Private Function format_YorN(ByVal Value As Object) As String
        ' Any value whose Val is non-zero gives "Y"; zero, empty text or text without a leading
        ' number gives "N".
        Return IIf(Val(Value) <> 0, "Y", "N")
    End Function
#End Region
End Class
