' Builds an item-wise commission report in a ListView from the ADODB queries below. It selects
' item masters (mastertype 6) that match the filter mode in ReportFilters(0). For each item it
' totals commission and commissionable amount per salesman code taken from three code/commission
' column pairs in tran2. Rows are grouped under an item heading with a per-item total.
' AppGlobals.reportAbort is polled inside the item loop, and both it and tmpentercnt are set True
' when the method finishes.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports ADODB
Imports DenBase.DenBase
Imports DMEngine.DMEngine
Partial Public Class MixReport


    Public Sub LoadSalemanItemWise(ByRef LableHading As Label, _
                    ByRef PrgressBar As ProgressBar, _
                     ByRef MastList As ListView, _
                     ByRef ReportFilters As ArrayList, _
                     ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                     ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, _
                     ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, _
                     ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                     ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, _
                      ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const EN As String = CompanyDateTypeAD
        Dim ReportRowNo As Long

        ' Once ReportReload has been set True by an earlier run, a call with RefreshReport checked
        ' only raises the abort flags and hides the progress bar, without rebuilding the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ReportReload = True
        LableHading.Text = "Item Wise Commission"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ClearLableArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Particular", 300, HorizontalAlignment.Left)
        MastList.Columns.Add("Commissionable Amount", 300, HorizontalAlignment.Right)
        MastList.Columns.Add("Commission Amount", 300, HorizontalAlignment.Right)
        Dim msgline(4) As String
        ' Runs after the three columns are added, so it works on the finished column set.
        Call GetObjectLevel("SalemanItemWise", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call ClearLableArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' ReportFilters layout as used here: 0 is the mode, 1 a group name, 2 an item or category
        ' name, 3 and 4 the date range, and 5 and 6 "N" flags that exclude voucher types.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Item Name   : All"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Item Name   : Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
        End If

        ' When the company date type equals CompanyDateTypeAD, FormatShortDate is used; any other
        ' type gets a fixed dd-MM-yyyy layout.
        If AppGlobals.Comp_CompanyDateType = EN Then
            Lbl_Header5.Text = "Date From : " & FormatShortDate(CDate(ReportFilters(3))) & " To : " & FormatShortDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If


        Dim MastSql As String = "select code,name from master1  where mastertype=6"
        Dim x As Long
        ' ALL adds no condition, so every item master is listed. CATEGORY matches items whose code
        ' appears in mastercategory for the category code (master type 121).
        If ReportFilters(0) = "ONE" Then
            x = 0
            MastSql = MastSql & " and code = " & MasterData.MasterName2Code(ReportFilters(2), 6, x) & ""
        ElseIf ReportFilters(0) = "GROUP" Then
            MastSql = MastSql & " and parentgrp in (" & GroupCodeAll(ReportFilters(1)) & "-1) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            MastSql = MastSql & " and code in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            x = 0
            MastSql = MastSql & " and code in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, x) & ")"
        End If
        MastSql = MastSql & " order by name"
        Dim mastcnt As Integer = 1
        Dim MastRs As New ADODB.Recordset
        MastRs = QueryExecutor.RunSqlQueryReturn(MastSql, 1)
        ReportRowNo = 1
        Dim comm As Double
        Dim total As Double
        While MastRs.EOF = False
            If AppGlobals.reportAbort = True Then Exit While
            ' ReportRowNo starts at 1 and is bumped after use, so with 4 items the bar shows 25,
            ' 50, 75, then 100.
            PrgressBar.Value = (ReportRowNo / MastRs.RecordCount) * 100
            ReportRowNo = ReportRowNo + 1
            ' Resets per item; mastcnt 1 means the item heading has not been written yet.
            mastcnt = 1
            comm = 0
            total = 0

            ' Each branch of the UNION ALL takes one salesman slot: v84 with commission v93, v85
            ' with v94, and v86 with v95. All three pass v11 as the commissionable amount. Zero
            ' codes are skipped, and vouchers that tran1 marks with adjrectype 25 or 8 on vchtype
            ' 2 or 9 are excluded.
            Dim Sql As String = "  select v84,sname,sum(v93) as commission,sum(v11) as comableamt from "
            Sql = Sql & " (select v84,(select name from master1 where code=tran2.v84) as sname,v93,v11 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v84<>0 and mastercode1=" & MastRs("code").Value & " and dated >= " & SqlDate(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            ' Flag 5 at "N" drops vchtypes 3, 9, 12, 13, 26, 27, 31 and 32. Flag 6 at "N" drops 2,
            ' 10, 12, 13, 26, 27, 31 and 32. The same pair is repeated on every branch so all
            ' three slots are filtered alike.
            If ReportFilters(5) = "N" Then Sql = Sql & " and vchtype<>3 and vchtype not in (3,12,13,26,27,31,32) and vchtype<>9 "
            If ReportFilters(6) = "N" Then Sql = Sql & " and vchtype<>10 and vchtype not in (10,12,13,26,27,31,32) and vchtype<>2 "

            Sql = Sql & " union all"
            Sql = Sql & " select v85,(select name from master1 where code=tran2.v85) as sname,v94,v11 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v85<>0 and mastercode1=" & MastRs("code").Value & " and dated >= " & SqlDate(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            If ReportFilters(5) = "N" Then Sql = Sql & " and vchtype<>3 and vchtype not in (3,12,13,26,27,31,32) and vchtype<>9 "
            If ReportFilters(6) = "N" Then Sql = Sql & " and vchtype<>10 and vchtype not in (10,12,13,26,27,31,32) and vchtype<>2 "

            Sql = Sql & " union all"
            Sql = Sql & " select v86,(select name from master1 where code=tran2.v86) as sname,v95,v11 from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and v86<>0 and mastercode1=" & MastRs("code").Value & " and dated >= " & SqlDate(CDate(ReportFilters(3)), 0, False) & " and dated <= " & SqlDate(CDate(ReportFilters(4)), 0, False) & ""
            If ReportFilters(5) = "N" Then Sql = Sql & " and vchtype<>3 and vchtype not in (3,12,13,26,27,31,32) and vchtype<>9 "
            If ReportFilters(6) = "N" Then Sql = Sql & " and vchtype<>10 and vchtype not in (10,12,13,26,27,31,32) and vchtype<>2 "

            ' Union columns take the first branch's names, so v84 here holds the code from
            ' whichever slot a row came from. A salesman in v84 on one entry and v85 on another is
            ' summed into one row. For example, commissions 5 and 3 give 8, and v11 is counted
            ' once per slot.
            Sql = Sql & " )  as v group by v84,sname order by sname "


            Dim tmp As New ADODB.Recordset
            tmp = QueryExecutor.RunSqlQueryReturn(Sql, 1)
            Do While tmp.EOF = False
                msgline(0) = ""
                msgline(1) = ""
                msgline(2) = ""

                msgline(3) = ""
                ' In ONE mode there is a single item, so no heading or per-item total rows are
                ' written.
                If ReportFilters(0) <> "ONE" Then
                    ' The heading is written only when the first salesman row arrives, so items
                    ' with no commission rows leave nothing in the list.
                    If mastcnt = 1 Then
                        mastcnt = 2
                        msgline(0) = "******* " & MastRs("name").Value & " *******"
                        msgline(1) = ""
                        msgline(2) = ""

                        msgline(3) = ""
                        Dim listitem As New Windows.Forms.ListViewItem(msgline)
                        listitem.ForeColor = Color.Chocolate
                        MastList.Items.Add(listitem)
                    End If
                End If
                msgline(0) = tmp("sname").Value
                msgline(1) = FormatDecimal(tmp("comableamt").Value, 2)
                msgline(2) = FormatDecimal(tmp("commission").Value, 2)

                total = total + tmp("commission").Value
                If ReportFilters(0) = "ONE" Then
                    ' A blank footer cell is seeded with 0 first, because CDbl on an empty string
                    ' would throw.
                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                    Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + CDbl(tmp("commission").Value), 2)
                End If
                Dim listitem1 As New Windows.Forms.ListViewItem(msgline)
                ' Packs a semicolon-separated string: the handler name, the item name, mode ONE,
                ' the salesman name and both dates. It is stored as the row's Tag.
                listitem1.Tag = "OnEnterSalemanComReport;" & MastRs("name").Value & ";" & "ONE" & ";" & tmp("sname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";"
                MastList.Items.Add(listitem1)
                tmp.MoveNext()

            Loop
            tmp.Close()

            If ReportFilters(0) <> "ONE" Then
                ' mastcnt is 2 only if at least one salesman row was added. The total row and the
                ' blank separator therefore appear only for items that produced output.
                If mastcnt = 2 Then
                    msgline(0) = "Total"
                    msgline(1) = ""
                    msgline(2) = FormatDecimal(total, 2)
                    Dim listitem1 As New Windows.Forms.ListViewItem(msgline)
                    listitem1.ForeColor = Color.Chocolate
                    MastList.Items.Add(listitem1)
                End If

                If mastcnt = 2 Then
                    msgline(0) = ""
                    msgline(1) = ""
                    msgline(2) = ""
                    Dim listitem As New Windows.Forms.ListViewItem(msgline)
                    MastList.Items.Add(listitem)
                End If
            End If

            MastRs.MoveNext()
        End While


        ' Completion leaves the same flags as the early exit at the top. Because ReportReload
        ' stays True, a later call with RefreshReport checked takes that early exit.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
