' Fills a ListView with a per-voucher sales listing for one item over a date range, reading filter
' values from ReportFilters by position: 0 item name, 1 a Y/N flag that adds a second master
' filter, 2 that master's name, 3 and 4 the date bounds, 5 a Y/N flag that adds Price and Amount
' columns. When the refresh checkbox is ticked and a report has already loaded, it only resets the
' shared report flags. Otherwise it builds the columns, runs one grouped SQL query and adds one
' row per result. Footer totals build up in Throw_Total_Footer as formatted strings. The loop can
' be cancelled through AppGlobals.reportAbort, because it pumps messages on every record.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class MixReport

    Public Sub loadonclickItemwiseTransMonthSaleAnalysis(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
    , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim pub_Count_of_Records As Long

        ' Both conditions must hold to skip loading, so the first call (ReportReload False) always
        ' builds the report even with the checkbox ticked.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marks the report as loaded, so a later call with the refresh checkbox ticked takes
            ' the reset-only branch above instead of re-querying.
            ReportReload = True

            Dim lithead As ListViewItem
            Dim strquery As String
            Dim rs1 As Recordset
            Dim Lit(14) As String
            LableHading.Text = "Item Transaction Sales Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            FindControl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' "Y" gives seven columns including Price and Amount, "N" gives five. Any other value
            ' adds no columns, although rows are still added below.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Price", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "N" Then
                MastList.Columns.Add("Date", 150, HorizontalAlignment.Left)
                MastList.Columns.Add("Party Name", 400, HorizontalAlignment.Left)
                MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Right)
                MastList.Columns.Add("Qty.", 205, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 205, HorizontalAlignment.Left)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            CrackListViewFormat("onclickItemwiseTransMonthSaleAnalysis", MastList)

            ' Both queries select tran2 rows with vchtype 3 or 9 and trantype 1 for the item code
            ' looked up with type 6. Dates are inclusive at both ends. The else branch also
            ' restricts mastercode2 to the code looked up with type 11. Grouping on the voucher
            ' fields plus v4 gives one row per voucher per unit, with qty, price and amt summed
            ' inside it. The party name comes from tran1.v1 of the same vchcode.
            If ReportFilters(1) = "N" Then
                strquery = "select seriescode ,dated,vchtype,vchcode,vchno,sum(v145) as qty,sum(v2) as price ,sum(v3) as amt,  "
                strquery = strquery & "(select name from master1 where code=tran2.v4) as unit , "
                strquery = strquery & " (select name from master1 where code= (select v1 from tran1 where vchcode=tran2.vchcode)) as partyname "
                strquery = strquery & " from tran2 where vchtype in (9,3) and trantype=1 and mastercode1= " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & " "
                strquery = strquery & " and dated >= " & funSetDateForDB(CDate(ReportFilters(3)), 0, False) & " and dated <= " & funSetDateForDB(CDate(ReportFilters(4)), 0, False) & " "
                strquery = strquery + " group by seriescode ,dated,vchtype,vchcode,vchno,v4 "
                strquery = strquery + " order by dated,vchno,vchcode "
            Else
                strquery = "select seriescode ,dated,vchtype,vchcode,vchno,sum(v145) as qty,sum(v2) as price ,sum(v3) as amt,  "
                strquery = strquery & "(select name from master1 where code=tran2.v4) as unit , "
                strquery = strquery & " (select name from master1 where code= (select v1 from tran1 where vchcode=tran2.vchcode)) as partyname "
                strquery = strquery & " from tran2 where vchtype in (9,3) and trantype=1 and mastercode1= " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 6, 0) & " and mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 11, 0) & " "
                strquery = strquery & " and dated >= " & funSetDateForDB(CDate(ReportFilters(3)), 0, False) & " and dated <= " & funSetDateForDB(CDate(ReportFilters(4)), 0, False) & " "
                strquery = strquery + " group by seriescode ,dated,vchtype,vchcode,vchno,v4 "
                strquery = strquery + " order by dated,vchno,vchcode "
            End If

            rs1 = New Recordset
            ' The Recordset created on the line above is replaced by the one the executor returns.
            rs1 = QueryExecutor.RunSqlQueryReturn(strquery, 1)

            Lbl_Header2.Text = "Item Name : " & ReportFilters(0)
            If AppGlobals.Comp_CompanyDateType = compShortCalender Then
                Lbl_Header3.Text = "Date From : " & funONLYDateCurrentFormat(ReportFilters(3)) & " To : " & funONLYDateCurrentFormat(ReportFilters(4))
            Else
                Lbl_Header3.Text = "Date From : " & VB.Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' With flag "N" this label keeps whatever FindControl left in it.
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "MC Name : " & ReportFilters(2)
            End If

            ' Starting at 1 means the bar shows the share of rows done after each one. For 4
            ' records it shows 25, 50, 75 and then 100.
            pub_Count_of_Records = 1
            Do While rs1.EOF = False
                System.Windows.Forms.Application.DoEvents()
                ' Messages are pumped first so a cancel click can set this flag. If the flag is
                ' already True on entry, the loop exits before adding any row.
                If AppGlobals.reportAbort = True Then Exit Do
                PrgressBar.Value = pub_Count_of_Records / rs1.RecordCount * 100
                pub_Count_of_Records = pub_Count_of_Records + 1

                ' Lit is reused across rows, so the first seven slots are blanked. In "N" mode the
                ' price and amount slots then stay empty instead of keeping values from an earlier
                ' row.
                Lit(0) = ""
                Lit(1) = ""
                Lit(2) = ""
                Lit(3) = ""
                Lit(4) = ""
                Lit(5) = ""
                Lit(6) = ""
                If AppGlobals.Comp_CompanyDateType = compShortCalender Then
                    Lit(0) = funONLYDateCurrentFormat(rs1.Fields("dated").Value)
                Else
                    Lit(0) = VB.Format((rs1.Fields("dated").Value), "dd-MM-yyyy")
                End If
                Lit(1) = rs1.Fields("partyname").Value
                Lit(2) = Trim(rs1.Fields("vchno").Value)

                ' Negative quantities are shown and totalled as their absolute value, so rows of
                ' -2 and 5 add 7 to the footer. The total is kept as a formatted string: it is
                ' seeded with 0 when blank, converted back with CDbl, incremented and reformatted
                ' on every row.
                If rs1.Fields("qty").Value < 0 Then
                    Lit(3) = funNumberFormat(rs1.Fields("qty").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = funNumberFormat(CDbl(Throw_Total_Footer(3)) + CDbl(rs1.Fields("qty").Value * -1), 2)
                Else
                    Lit(3) = funNumberFormat(rs1.Fields("qty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                    Throw_Total_Footer(3) = funNumberFormat(CDbl(Throw_Total_Footer(3)) + CDbl(rs1.Fields("qty").Value), 2)
                End If

                Lit(4) = rs1.Fields("unit").Value
                ' Price and amount are only formatted and totalled in "Y" mode, matching the extra
                ' columns. They follow the same absolute-value rule as quantity, in footer slots 5
                ' and 6.
                If ReportFilters(5) = "Y" Then
                    If rs1.Fields("price").Value < 0 Then
                        Lit(5) = funNumberFormat(rs1.Fields("price").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = funNumberFormat(CDbl(Throw_Total_Footer(5)) + CDbl(rs1.Fields("price").Value * -1), 2)
                    Else
                        Lit(5) = funNumberFormat(rs1.Fields("price").Value, 2)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                        Throw_Total_Footer(5) = funNumberFormat(CDbl(Throw_Total_Footer(5)) + CDbl(rs1.Fields("price").Value), 2)
                    End If
                    If rs1.Fields("amt").Value < 0 Then
                        Lit(6) = funNumberFormat(rs1.Fields("amt").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = funNumberFormat(CDbl(Throw_Total_Footer(6)) + CDbl(rs1.Fields("amt").Value * -1), 2)
                    Else
                        Lit(6) = funNumberFormat(rs1.Fields("amt").Value, 2)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                        Throw_Total_Footer(6) = funNumberFormat(CDbl(Throw_Total_Footer(6)) + CDbl(rs1.Fields("amt").Value), 2)
                    End If
                End If

                lithead = New ListViewItem(Lit)
                ' The tag packs vchcode, seriescode and vchtype separated by semicolons, with a
                ' trailing semicolon, so code handling the row can find its voucher without
                ' re-querying.
                lithead.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & rs1.Fields("vchtype").Value & ";"

                MastList.Items.Add(lithead)

                rs1.MoveNext()
            Loop
            ' The recordset is closed only on the loading path, after the loop ends normally or is
            ' cancelled.
            rs1.Close()
        End If
        ' Runs after both branches. It sets reportAbort and tmpentercnt to True and hides the
        ' progress bar, leaving the shared flags in the same state whether the report was loaded,
        ' cancelled or only reset.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub


End Class
