' Two report loaders fill a caller's ListView from an ADODB recordset whose SQL is built by string
' concatenation over tran1, tran2 and master1. Both follow one sequence: if the refresh box is
' ticked and ReportReload is already True they only reset state. Otherwise they set ReportReload,
' rebuild the columns, call call_Report_Header and call_Report_Width, read ReportFilters by
' position, run the query through QueryExecutor.RunSqlQueryReturn and add one ListViewItem per
' record. Each row loop stops as soon as AppGlobals.reportAbort is True, and both methods finish
' by setting it True, so the caller has to clear it before a load can add rows. Each item's Tag
' packs voucher keys separated by semicolons, in an order that differs between the two methods.
Imports System.Data.SQLite
Imports ADODB
Partial Public Class MixReport


    ''' <summary>
    ''' Builds the party-wise purchase voucher listing. ReportFilters is read by position: 0 party
    ''' name, 1 item mode with 2 group and 3 item, 4 MC mode with 5 group and 6 MC, 7 "Date-Wise" or
    ''' a voucher-number range, 8 and 10 voucher numbers, 9 and 11 dates, 13 the quantity field
    ''' choice and 14 "Y" for item detail columns. Running totals go into Throw_Total_Footer at the
    ''' same index as the list column.
    ''' </summary>
    Public Sub loadDateVchPartyTransPurc(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the company date type equals CompanyDateTypeAD, dates are shown through str_Date;
        ' otherwise they are formatted as dd-MM-yyyy.
        Const Calender As String = CompanyDateTypeAD
        Dim i As Long
        ' A ticked refresh box together with an earlier load skips loading entirely; only the
        ' abort flag and progress bar are reset.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' Setting reportAbort makes any row loop that checks it stop at its next record.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so marking it here makes the next call with the refresh box
            ' ticked take the early branch above.
            ReportReload = True
            LableHading.Text = "Party Transaction Purchase"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            call_Report_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim rs As New ADODB.Recordset
            ' Filter 14 chooses between eight columns and three; the row loop tests the same flag
            ' so Row indexes line up with these columns.
            If ReportFilters.Item(14) = "Y" Then
                MastList.Columns.Add("Dated", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Name", 130, HorizontalAlignment.Left)
                MastList.Columns.Add("Item Alias", 130, HorizontalAlignment.Left)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Dated", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            call_Report_Width("DateVchPartyTransPurc", MastList)
            Dim sql, p_data As String

            Dim Row(12) As String
            call_Report_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim itm As Windows.Forms.ListViewItem
            Dim itmaccgrp As String
            Dim col As Object = 0
            ': get header
            Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(0)

            ' Header text follows the same mode strings the SQL filters use below; a mode outside
            ' ONE, GROUP, ALL and SELECTED leaves the label as call_Report_Header set it.
            If ReportFilters.Item(1) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(3)
            ElseIf ReportFilters.Item(1) = "GROUP" Then
                Lbl_Header4.Text = "Item Group : " & ReportFilters.Item(2)
            ElseIf ReportFilters.Item(1) = "ALL" Then
                Lbl_Header4.Text = "Item : All Items "
            ElseIf ReportFilters.Item(1) = "SELECTED" Then
                Lbl_Header4.Text = "Item : Selected Items "
            End If

            If ReportFilters.Item(4) = "ONE" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters.Item(6)
            ElseIf ReportFilters.Item(4) = "GROUP" Then
                Lbl_Header3.Text = "MC Group : " & ReportFilters.Item(5)
            ElseIf ReportFilters.Item(4) = "ALL" Then
                Lbl_Header3.Text = "MC : All MCs "
            ElseIf ReportFilters.Item(4) = "SELECTED" Then
                Lbl_Header3.Text = "MC : Selected MCs "
            End If

            If ReportFilters.Item(7) = "Date-Wise" Then
                If AppGlobals.Comp_CompanyDateType = Calender Then
                    Lbl_Header5.Text = "Date From : " & str_Date(ReportFilters.Item(9)) & " To : " & str_Date(ReportFilters.Item(11))
                Else
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(9)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(11)), "dd-MM-yyyy")
                End If
            Else
                If AppGlobals.Comp_CompanyDateType = Calender Then
                    Lbl_Header5.Text = "Vch No. From : " & ReportFilters.Item(8) & " To : " & ReportFilters.Item(10)
                Else
                    Lbl_Header5.Text = "Vch No. From : " & ReportFilters.Item(8) & " To : " & ReportFilters.Item(10)
                End If
            End If
            ':end header

            sql = " select dated,vchcode ,vchno,vchtype,seriescode,sum(v151) as amt,(Select name from master1 where code = mastercode1 ) as nname ,(Select alias from master1 where code = mastercode1 ) as Alias_name , "

            ' Filter 13 picks the quantity column that is summed: "Main" uses v145, "Sub" uses
            ' v147 and any other value falls back to v146. The price column later divides by this
            ' figure.
            If ReportFilters.Item(13) = "Main" Then
                sql = sql & " sum(v145) AS qty "
            ElseIf ReportFilters.Item(13) = "Sub" Then
                sql = sql & " sum(v147) AS qty "
            Else
                sql = sql & " sum(v146) AS qty "
            End If
            sql = sql & " , (select name from master1 where code = tran2.v4)as unit"

            sql = sql & " FROM tran2  "

            sql = sql & " where  vchtype in(2,10) and trantype=1  "

            ' The party filter goes through tran1: a line is kept when its voucher's v1 is among
            ' the codes MasterName2Code returns for the name in filter 0 with master type 2.
            sql = sql & " and vchcode in (select vchcode from tran1 where v1 in ( " & _
                MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 2, 0) & ")) "

            If ReportFilters.Item(1) = "ONE" Then         ''Item Filter 
                sql = sql & "  and mastercode1 in (" & _
                   MasterData.MasterName2Code(CStr(ReportFilters.Item(3)), 6, 0) & " ) "
            ElseIf (ReportFilters.Item(1) = "GROUP") Then
                ' gList's text is spliced straight in front of -1 inside the IN list, so it must
                ' come back in a form that still leaves a valid list once -1 follows; the MC group
                ' branch relies on gLList the same way.
                itmaccgrp = gList(ReportFilters.Item(2))
                sql = sql & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & itmaccgrp & " -1))  "
            ElseIf (ReportFilters.Item(1) = "SELECTED") Then
                ' For SELECTED the content of AppGlobals.TempSelectedItem is inserted as raw SQL,
                ' so it has to hold comma-separated codes before this runs; TempSelectedMC is used
                ' the same way for MCs.
                sql = sql & "  and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
            End If

            If ReportFilters.Item(4) = "ONE" Then       ''MC Filter 
                sql = sql & " and  mastercode2 in ( " & _
                                MasterData.MasterName2Code(CStr(ReportFilters.Item(6)), 11, 0) & " ) "

            ElseIf (ReportFilters.Item(4) = "GROUP") Then
                itmaccgrp = gLList(ReportFilters.Item(5))
                sql = sql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & itmaccgrp & "-1)) "
            ElseIf (ReportFilters.Item(4) = "ALL") Then
                sql = sql & ""
            ElseIf (ReportFilters.Item(4) = "SELECTED") Then
                sql = sql & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "

            End If

            If ReportFilters.Item(7) = "Date-Wise" Then
                ' Both date bounds are inclusive; str_Date with 0 and False turns the filter dates
                ' into the literal form placed inside the SQL.
                sql = sql & " and dated >= " & str_Date(CDate(ReportFilters.Item(9)), 0, False) & _
                            "  and dated <= " & str_Date(CDate(ReportFilters.Item(11)), 0, False) & " "
            Else
                ' Voucher numbers are compared as trimmed text, not as numbers: with a range "1"
                ' to "5", voucher "10" is included because "10" sorts after "1" and before "5".
                ' Single quotes are doubled so a quote in the filter cannot end the literal.
                sql = sql & " and ltrim(vchno)>='" & Replace(ReportFilters.Item(8) & "", "'", "''") & "'  and  ltrim(vchno)<='" & Replace(ReportFilters.Item(10) & "", "'", "''") & "' "
            End If

            ' The group by includes srno and the quantity columns, so sum(v151) and the quantity
            ' sum are taken per such group rather than collapsed to one row per voucher.
            sql = sql & "  group by vchcode ,vchno,dated ,mastercode1 , vchtype,seriescode ,srno,v145,v4,v8,v1,v146,v147, v4,mastercode1   order by dated,vchno,vchcode    "

            rs = QueryExecutor.RunSqlQueryReturn(sql, 1)

            p_data = ""

            i = 1
            While Not rs.EOF

                If AppGlobals.reportAbort = True Then Exit While
                ' Progress is the record position as a share of RecordCount: record 3 of 12 sets
                ' 25 and the last record sets 100; i starts at 1, so the first record already
                ' shows progress.
                PrgressBar.Value = ((i / rs.RecordCount) * 100)
                i = i + 1

                ' Row is reused across records, so its slots are blanked first; otherwise a cell
                ' left unset, such as the price on a zero-quantity line, would show the previous
                ' record's value.
                Row(0) = ""
                Row(1) = ""
                Row(2) = ""
                Row(3) = ""
                Row(4) = ""
                Row(5) = ""
                Row(6) = ""
                Row(7) = ""
                Row(8) = ""
                Row(9) = ""

                If AppGlobals.Comp_CompanyDateType = Calender Then
                    Row(0) = str_Date(rs.Fields("dated").Value)
                Else
                    Row(0) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Row(1) = Trim(rs.Fields("vchno").Value)
                ' col tracks the next cell, so Amount lands in Row(7) with item detail and in
                ' Row(2) without, matching the column layouts built above.
                col = 2

                If ReportFilters.Item(14) = "Y" Then
                    Row(col) = rs.Fields("nname").Value & ""
                    col = col + 1
                    Row(col) = rs.Fields("Alias_name").Value & ""
                    col = col + 1
                    Row(col) = rs.Fields("unit").Value & ""
                    col = col + 1
                    Row(col) = Format_Num(rs.Fields("qty").Value, 2)
                    ' An empty footer slot is seeded with 0 before adding; the total is stored
                    ' back as Format_Num's text, so each record adds to the formatted figure left
                    ' by the one before.
                    If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                    Throw_Total_Footer(col) = Format_Num(Throw_Total_Footer(col) + rs.Fields("qty").Value, 2)

                    col = col + 1
                    ' Price is worked out per row as amount over quantity, e.g. 250 / 4 gives
                    ' 62.50; a row whose chosen quantity is zero is left without a price.
                    If CDbl(rs.Fields("qty").Value) <> 0 Then Row(col) = Format_Num(rs.Fields("amt").Value / rs.Fields("qty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                    ' The footer under Price is the sum of per-row prices, not total amount over
                    ' total quantity: rows priced 10 and 20 give 30.
                    If CDbl(rs.Fields("qty").Value) <> 0 Then Throw_Total_Footer(col) = Format_Num(Throw_Total_Footer(col) + rs.Fields("amt").Value / rs.Fields("qty").Value, 2)
                    col = col + 1
                End If
                Row(col) = Format_Num(rs.Fields("amt").Value, 2)
                If Len(Trim(Throw_Total_Footer(col))) = 0 Then Throw_Total_Footer(col) = 0
                Throw_Total_Footer(col) = Format_Num(Throw_Total_Footer(col) + rs.Fields("amt").Value, 2)
                col = col + 1

                itm = New ListViewItem(Row)
                ' The Tag carries vchcode;vchtype;seriescode; with a trailing semicolon, which is
                ' the order code reading it back has to split on.
                itm.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("vchtype").Value & ";" & rs.Fields("seriescode").Value & ";"
                MastList.Items.Add(itm)
                rs.MoveNext()
            End While
        End If
        ' Both branches end here, so reportAbort is left True and the progress bar hidden whenever
        ' the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
   
    ''' <summary>
    ''' Lists sale or purchase vouchers in a date range, one ListView row per tran1 record.
    ''' ReportFilters holds the series name at 0 and the from and to dates at 1 and 2; the
    ''' early-return and reset rules match the purchase report.
    ''' </summary>
    Public Sub loadtempsalereport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const Calender As String = CompanyDateTypeAD
        Dim i As Long
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List of Vouchers"
            Dim oldvchcode As Double
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Dim count As Long = 0
            ' The large starting value makes the first record compare as a new voucher, so its
            ' date, number and party are written.
            oldvchcode = CDbl("99999999999.99")
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item MC", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            call_Report_Width("SalesList", MastList)
            Dim sql As String
            Dim Row(9) As String
            Dim itm As Windows.Forms.ListViewItem
            Dim col As Double
            Dim vchtype As Long

            ' Only the exact text "Sale" selects vchtype 9; every other series name reads vchtype
            ' 2.
            If ReportFilters.Item(0) = "Sale" Then
                vchtype = 9
            Else
                vchtype = 2
            End If


            sql = " select SeriesCode ,dated ,vchcode ,vchtype, vchno ,v2,cancelled as cancel, "
            sql = sql & " (select name from master1 where code in (tran1.v1)) as partyName,"
            ' Each of these subqueries takes the TOP 1 tran2 line with trantype 1 for the voucher
            ' and has no ORDER BY, so one item name and one MC are shown per voucher, and which
            ' line supplies them is left to the database.
            sql = sql & " (select name from master1 where code in (Select top 1 mastercode1 from tran2 as t where t.trantype=1 and t.vchcode=tran1.vchcode)) as itemName ,"
            sql = sql & " (select name from master1 where code in (Select top 1 mastercode2 from tran2 as t where t.trantype=1 and t.vchcode=tran1.vchcode)) as MC,"
            sql = sql & " (select name from master1 where code in (tran1.v2)) as IMC"
            sql = sql & " from tran1 "
            ' Vouchers whose vchcode also appears on a tran1 record with adjrectype 25 or 8 and
            ' vchtype 2 or 9 are left out; both date bounds are inclusive.
            sql = sql & " where vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchtype=" & vchtype & " "
            sql = sql & " and dated >= " & str_Date(CDate(ReportFilters.Item(1)), 0, False) & _
                                " and dated <= " & str_Date(CDate(ReportFilters.Item(2)), 0, False) & " " & ""

            ' Sorting by date then voucher number keeps records with the same vchcode next to each
            ' other, which the oldvchcode comparison in the loop depends on.
            sql = sql & " order by dated,vchno"
            Dim rs As New ADODB.Recordset
            Dim p_data As String
            rs = QueryExecutor.RunSqlQueryReturn(sql, 1)
            p_data = ""
            call_Report_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

            If AppGlobals.Comp_CompanyDateType = Calender Then
                Lbl_Header5.Text = "Date From : " & str_Date(ReportFilters.Item(1)) & " To : " & str_Date(ReportFilters.Item(2))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If

            i = 1
            While Not rs.EOF

                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = ((i / rs.RecordCount) * 100)
                i = i + 1

                Row(0) = ""
                Row(1) = ""
                Row(2) = ""
                Row(3) = ""
                Row(4) = ""
                Row(5) = ""
                Row(6) = ""
                Row(7) = ""
                Row(8) = ""
                Row(9) = ""
                col = 0
                ' A record whose vchcode matches the previous one is a continuation: only the
                ' first record of a voucher fills date, number, party and the two centre columns,
                ' and count rises once per voucher.
                If oldvchcode <> rs.Fields("vchcode").Value Then
                    count = count + 1
                    If AppGlobals.Comp_CompanyDateType = Calender Then
                        Row(0) = str_Date(rs.Fields("dated").Value)
                    Else
                        Row(0) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ' The DBNull checks are needed because converting DBNull.Value to a String
                    ' raises an InvalidCastException; a missing number, party or centre shows as a
                    ' blank cell.
                    If Not (IsDBNull(rs.Fields("vchno").Value)) Then
                        Row(1) = Trim(rs.Fields("vchno").Value)
                    Else
                        Row(1) = ""
                    End If

                    If Not (IsDBNull(rs.Fields("partyName").Value)) Then
                        Row(2) = rs.Fields("partyName").Value
                    Else
                        Row(2) = ""
                    End If
                    col = 3
                    If Not (IsDBNull(rs.Fields("MC").Value)) Then
                        Row(col) = rs.Fields("MC").Value
                        col = col + 1
                    Else
                        Row(col) = ""
                        col = col + 1
                    End If
                    If Not (IsDBNull(rs.Fields("IMC").Value)) Then
                        Row(col) = rs.Fields("IMC").Value
                    Else
                        Row(col) = ""
                    End If
                    ' For a voucher's first record col ends at 5, so the item name goes into the
                    ' Item Name column.
                    col = col + 1
                Else
                    ' Continuation records blank the first three cells and put a single space in
                    ' the next three, advancing col to 6 before the item name is written.
                    Row(0) = ""
                    Row(1) = ""
                    Row(2) = ""
                    col = 3
                    Row(col) = " "
                    col = col + 1
                    Row(col) = " "
                    col = col + 1
                    Row(col) = " "
                    col = col + 1
                End If
                oldvchcode = rs.Fields("vchcode").Value
                If Not (IsDBNull(rs.Fields("itemName").Value)) Then
                    Row(col) = rs.Fields("itemName").Value
                Else
                    Row(col) = ""
                End If

                col = col + 1

                itm = New ListViewItem(Row)
                ' This Tag order is vchcode;SeriesCode;vchtype;, unlike the purchase report's
                ' vchcode;vchtype;seriescode;, so code reading it must know which report produced
                ' the item.
                itm.Tag = rs.Fields("Vchcode").Value & ";" & rs.Fields("SeriesCode").Value & ";" & rs.Fields("Vchtype").Value & ";"
                MastList.Items.Add(itm)
                rs.MoveNext()
            End While
        End If

        ' As in the purchase report, reportAbort is left True and the progress bar hidden on both
        ' paths.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
