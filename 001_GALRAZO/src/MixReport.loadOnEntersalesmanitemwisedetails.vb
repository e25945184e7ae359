' Builds a ListView commission report, salesman by item, for one item over a date range, driven by
' the positional values in ReportFilters. A first query returns one grouped row per matching
' voucher, leaving out vouchers collected by a separate lookup on tran1. For each voucher, a
' second query splits the item lines by salesman slot (1 to 3) and commission basis, and each row
' it returns becomes one ListView line. Column totals build up, column by column, in the caller's
' Throw_Total_Footer array as formatted text. When the refresh box is checked and ReportReload is
' already True, the method only raises the abort flag, and both paths end by setting the global
' flags and hiding the progress bar.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Management
Imports System.Data.SQLite
Partial Public Class MixReport

    ''' <summary>
    ''' Every argument is passed ByRef, so the caller sees the changes to ReportReload and
    ''' Throw_Total_Footer. ReportFilters is read by position: 0 is "ONE" for a single salesman,
    ''' whose name is in 1; 2 and 3 are the inclusive date bounds; 4 widens the sale and purchase
    ''' voucher types; 5 "Y" adds quantity columns; 6 picks the unit (Main/Sub/other); 7 is the item
    ''' code; 8 is the voucher class; 9 picks the salesman slot or "ALL".
    ''' </summary>
    Public Sub loadOnEntersalesmanitemwisedetails(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' BS holds the value of CompanyDateTypeAD. The date formatting below compares the company
        ' date type against it to choose between ToBsDate and plain dd-MM-yyyy text.
        Const BS As String = CompanyDateTypeAD
        ' A 1-based counter of voucher rows already reached, used only to drive the progress bar.
        Dim reportReportIndex As Long
        ' This call acts as a stop request when the refresh box is checked and an earlier call has
        ' already set ReportReload. It rebuilds nothing; it sets the flags and hides the bar, and
        ' DoEvents lets the UI process pending messages.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' The flag is set before any work, so a later call made while the box is checked takes
            ' the stop branch above.
            ReportReload = True
            Dim Datarow() As String
            Dim ListItem As ListViewItem
            LableHading.Text = "SalesMan Itemwise Details"
            ' Items and columns are both cleared, because the column set depends on ReportFilters
            ' item 5 and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' ResetReportLabels receives the footer array along with the labels, before any totals
            ' are added to it below.
            ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The order of these columns must match the order in which each row's Datarow is
            ' filled. Date, Type, Vch No, Party Name, Item Name and Total Comm. take positions
            ' 0–5; SalesMan Name, Profile and Amount take 6–8; the last two take 9–10, or 11–12
            ' when Qty and Unit are present.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Total Comm.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("SalesMan Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Profile", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Salesman Sale/Purchase Amount", 150, HorizontalAlignment.Right)
            ' The Qty and Unit columns appear only when item 5 is "Y". The row builder uses the
            ' same test, so cells and headers stay aligned: 11 columns without them, 13 with them.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Comm. Basis %", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Comm. Amount", 150, HorizontalAlignment.Right)

            ' Datarow has 21 slots (indices 0–20), more than the 13 columns at most, and the same
            ' array is reused for every row.
            Datarow = New String(20) {}

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' The header shows the same two filter dates as the queries, shown in BS form through
            ' ToBsDate when the company date type equals BS, and otherwise as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = BS Then
                Lbl_Header4.Text = "Date From : " & ToBsDate(CDate(ReportFilters.Item(2))) & " To : " & ToBsDate(CDate(ReportFilters.Item(3)))
            Else
                Lbl_Header4.Text = "Date From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
            End If

            Dim sqlstring As String
            Dim qsalesman As String
            Dim SqlString3 As String
            Dim rs2 As Recordset

            ' qsalesman supplies the totalcomm column of the voucher query, so that column exists
            ' only when item 9 matches one of the four values tested here. For "ALL", the number
            ' of configured salesmen decides how many commission fields are added: with
            ' NumberOfSaleman = 2 it becomes sum(v93+v94), and any count other than 1 or 2 uses
            ' all three.
            qsalesman = ""
            If ReportFilters.Item(9) = "ALL" Then
                If AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 1 Then
                    qsalesman = "sum(v93) as totalcomm,"
                ElseIf AccountSettings.udtAccountSalesManConfigDet.NumberOfSaleman = 2 Then
                    qsalesman = "sum(v93+v94) as totalcomm,"
                Else
                    qsalesman = "sum(v93+v94+v95) as totalcomm,"
                End If
            ElseIf ReportFilters.Item(9) = "SaleMan 1" Then
                qsalesman = "sum(v93) as totalcomm,"
            ElseIf ReportFilters.Item(9) = "SaleMan 2" Then
                qsalesman = "sum(v94) as totalcomm,"
            ElseIf ReportFilters.Item(9) = "SaleMan 3" Then
                qsalesman = "sum(v95) as totalcomm,"
            End If
            ' strname adds a unit column to the voucher query only when quantities are shown. The
            ' unit name is the mastertype-8 master whose code sits in field v1 (Main), v4 (Sub) or
            ' v8 (any other value) of the item's own master1 record.
            Dim strname As String = ""
            If ReportFilters.Item(5) = "Y" Then
                If ReportFilters.Item(6) = "Main" Then
                    strname = "(select name from master1 as m where m.mastertype=8 and m.code in(select v1 from master1 as t where t.code=tran2.mastercode1)) as unit,"
                ElseIf ReportFilters.Item(6) = "Sub" Then
                    strname = "(select name from master1 as m where m.mastertype=8 and m.code in(select v4 from master1 as t where t.code=tran2.mastercode1)) as unit,"
                Else
                    strname = "(select name from master1 as m where m.mastertype=8 and m.code in(select v8 from master1 as t where t.code=tran2.mastercode1)) as unit,"
                End If
            End If

            ' Voucher starts as "-999" so that the NOT IN list below is never empty, even when the
            ' lookup returns no rows. Every non-null vchcode of a tran1 voucher with adjrectype 25
            ' or 8 and vchtype 2 or 9 is appended after a comma, for example "-999,41,57".
            Dim Voucher As String = "-999"
            Dim SqlVoucher As String = "  select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9) "
            Dim rsvoucher As Recordset
            rsvoucher = New Recordset()
            rsvoucher = QueryExecutor.RunSqlQueryReturn(SqlVoucher, 1)

            If rsvoucher.RecordCount > 0 Then
                While Not rsvoucher.EOF
                    If Not IsDBNull(rsvoucher.Fields("vchcode").Value) Then
                        Voucher = Voucher & "," & rsvoucher.Fields("vchcode").Value
                    End If
                    rsvoucher.MoveNext()
                End While
            End If

            ' This is the outer query: item lines (trantype 1) of the chosen item, grouped so that
            ' each voucher yields one row. It carries the party name taken from tran1.v1, the item
            ' name from its mastertype-6 master, and two taxable sums, v61 as taxableval and v99
            ' as taxableval2, which are picked per salesman further down.
            sqlstring = " select dated,vchcode,vchtype,seriescode,vchno,mastercode1," + qsalesman + strname + "(select name from master1 as m where m.code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as pname,sum(v151) as billamt,sum(v61) as taxableval,sum(v99) as taxableval2 ,(select m.name from master1 as m where m.code=tran2.mastercode1 and m.mastertype=6) as iname from tran2 where trantype=1 and vchcode not in( " + Voucher + ")"
            ' Both date bounds are inclusive, and both are converted with the same DateToSqlString
            ' arguments that the per-voucher queries use.
            sqlstring = sqlstring + " and mastercode1=" & ReportFilters.Item(7) & " and dated >= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & DateToSqlString(CDate(ReportFilters.Item(3)), 0, False) & ""

            ' Voucher types 12, 13, 26, 27, 31 and 32 are excluded in every recognised case. When
            ' item 4 is "Y", SALE takes types 3 and 9 and PURCHASE takes 10 and 2; otherwise they
            ' take only 9 or only 2. RECEIPT (14) and PAYMENT (19) are the same either way. A
            ' value of item 8 that matches none of these adds no voucher-type condition at all.
            If ReportFilters.Item(8) = "ALL" Then
                sqlstring += " and vchtype not in (12,13,26,27,31,32)"
            Else
                If ReportFilters.Item(4) = "Y" Then
                    If ReportFilters.Item(8) = "SALE" Then
                        sqlstring += " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                    ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                        sqlstring += " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                    ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                        sqlstring += " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                    ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                        sqlstring += " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                    End If
                Else
                    If ReportFilters.Item(8) = "SALE" Then
                        sqlstring += " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                    ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                        sqlstring += " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                    ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                        sqlstring += " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                    ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                        sqlstring += " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                    End If
                End If
            End If
            ' For a single salesman, a voucher qualifies when that salesman's code (master type
            ' 19) is in any of the three slots v84, v85 or v86. The code is looked up once for
            ' each slot.
            If ReportFilters.Item(0) = "ONE" Then
                sqlstring = sqlstring & " and (v84= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)) & " or v85= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)) & " or v86= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0)) & ") "
            End If
            ' All non-aggregate columns, including the tran2 columns that the name subqueries
            ' refer to, are in the GROUP BY, so each voucher gives one row.
            sqlstring = sqlstring + " group by dated,vchcode,vchtype,seriescode,vchno,mastercode1"
            rs2 = New Recordset()
            rs2 = QueryExecutor.RunSqlQueryReturn(sqlstring, 1)
            ' The counter starts at 1 and is raised before use, so the bar reaches 100 on the last
            ' voucher. With 50 vouchers, the first row sets 1/50*100 = 2 and the fiftieth sets
            ' 100.
            reportReportIndex = 1
            Dim TotalTaxValue As Double = 0
            Dim taxablevalue As Double = 0
            Dim checkcommappvoucher As Boolean = False
            Dim checkcommappvoucher2 As Boolean = False
            Dim checkcommappvoucher3 As Boolean = False
            ' Each salesman slot has its own commission setting. A slot set to "Voucher Level"
            ' reads its amount from taxableval2 (sum of v99); the others read taxableval (sum of
            ' v61).
            If AccountSettings.udtAccountSalesManConfigDet.CommissionApp1 = "Voucher Level" Then
                checkcommappvoucher = True
            End If
            If AccountSettings.udtAccountSalesManConfigDet.CommissionApp2 = "Voucher Level" Then
                checkcommappvoucher2 = True
            End If
            If AccountSettings.udtAccountSalesManConfigDet.CommissionApp3 = "Voucher Level" Then
                checkcommappvoucher3 = True
            End If
            Dim nofocolumn As Integer = 0
            ' lastvchcode starts as Nothing and keeps its value across vouchers. It tells the
            ' first salesman row of a voucher apart from the rows that follow it.
            Dim lastvchcode As Object
            If rs2.RecordCount > 0 Then
                While Not rs2.EOF
                    ' The flag is checked once per voucher. The end of this method always sets it
                    ' to True, so it must be cleared before the next load, or the loop stops
                    ' before adding any row.
                    If AppGlobals.reportAbort Then
                        Exit While
                    End If
                    ' Value receives a Double that is converted to an integer. With 3 vouchers,
                    ' the first row gives 1/3*100 ≈ 33.
                    PrgressBar.Value = reportReportIndex / rs2.RecordCount * 100
                    reportReportIndex = reportReportIndex + 1
                    Dim vchcode As Object
                    vchcode = rs2.Fields("mastercode1").Value
                    Dim ledv84 As Object
                    ledv84 = 0
                    If ReportFilters.Item(9) = "ALL" Then

                        ' For "ALL", three SELECTs, one per salesman slot, are joined with UNION
                        ' ALL. Each one tags its rows with sm = 1, 2 or 3 and maps that slot's
                        ' fields to common names: salesman code v84/v85/v86, basis v90/v91/v92 as
                        ' value1, and commission v93/v94/v95 as amt. The quantity fields v145 and
                        ' v146 are the same for every slot.
                        SqlString3 = "  select sname,sm,value1 as value3,sum(v145) as mqty,sum(v146) as aqty,sum(v145) as sqty,sum(amt) as amt1 from(select dated,1 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v84) as sname,v145,v146,v147,v87,v90 as value1,v93 as amt,v96 from tran2 "
                        ' Each branch is limited to the current voucher and the same item, and it
                        ' skips lines whose slot has no salesman (code 0). The date and
                        ' voucher-type filters repeat those of the outer query, so only lines that
                        ' the outer row counted are broken down.
                        SqlString3 = SqlString3 & " where v84<>0 and mastercode1=" & ReportFilters.Item(7) & " and vchcode=" & rs2.Fields("vchcode").Value & " and trantype=1 "
                        SqlString3 = SqlString3 & " and dated >= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & DateToSqlString(CDate(ReportFilters.Item(3)), 0, False) & ""
                        If ReportFilters.Item(8) = "ALL" Then
                            SqlString3 = SqlString3 & " and vchtype not in (12,13,26,27,31,32)"
                        Else
                            If ReportFilters.Item(4) = "Y" Then
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            Else
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            End If
                        End If
                        ' In the union, the single-salesman filter is applied to each slot
                        ' separately. A slot holding a different salesman therefore adds no rows,
                        ' even when the voucher passed the outer OR test.
                        If ReportFilters.Item(0) = "ONE" Then
                            SqlString3 = SqlString3 & " and v84= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0))
                        End If

                        ' UNION ALL keeps duplicate line rows, so the outer sums count every tran2
                        ' line.
                        SqlString3 = SqlString3 & " union all "

                        ' This second branch is the same as the first, but reads the salesman 2
                        ' fields: code v85, basis v91, commission v94.
                        SqlString3 = SqlString3 & " select dated,2 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v85) as sname,v145,v146,v147,v88,v91 as value1,v94 as amt,v97 from tran2 "
                        SqlString3 = SqlString3 & " where v85<>0 and mastercode1=" & ReportFilters.Item(7) & " and vchcode=" & rs2.Fields("vchcode").Value & " and trantype=1 "
                        SqlString3 = SqlString3 & " and dated >= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & DateToSqlString(CDate(ReportFilters.Item(3)), 0, False) & ""
                        If ReportFilters.Item(8) = "ALL" Then
                            SqlString3 = SqlString3 & " and vchtype not in (12,13,26,27,31,32)"
                        Else
                            If ReportFilters.Item(4) = "Y" Then
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            Else
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            End If
                        End If
                        If ReportFilters.Item(0) = "ONE" Then
                            SqlString3 = SqlString3 & " and v85= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0))

                        End If

                        SqlString3 = SqlString3 & " union all "
                        ' This third branch reads the salesman 3 fields: code v86, basis v92,
                        ' commission v95.
                        SqlString3 = SqlString3 & " select dated,3 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v86) as sname,v145,v146,v147,v89,v92 as value1,v95 as amt,v98 from tran2 "
                        SqlString3 = SqlString3 & " where v86<>0 and mastercode1=" & ReportFilters.Item(7) & " and vchcode=" & rs2.Fields("vchcode").Value & " and trantype=1 "
                        SqlString3 = SqlString3 & " and dated >= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & DateToSqlString(CDate(ReportFilters.Item(3)), 0, False) & ""
                        If ReportFilters.Item(8) = "ALL" Then
                            SqlString3 = SqlString3 & " and vchtype not in (12,13,26,27,31,32)"
                        Else
                            If ReportFilters.Item(4) = "Y" Then
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            Else
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            End If
                        End If
                        If ReportFilters.Item(0) = "ONE" Then
                            SqlString3 = SqlString3 & " and v86= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0))

                        End If

                        ' The grouping gives one row per salesman, slot and distinct basis value.
                        ' One salesman with two different basis values on the same voucher
                        ' therefore gets two rows, ordered by name. Both mqty and sqty are sums of
                        ' v145; aqty is the sum of v146.
                        SqlString3 = SqlString3 & " ) as v group by value1,sname,sm order by sname"


                    ElseIf ReportFilters.Item(9) = "SaleMan 1" Then
                        ' With a single slot chosen, only that slot's branch of the union above is
                        ' built, with the same filters and the same grouping.
                        SqlString3 = "  select sname,sm,value1 as value3,sum(v145) as mqty,sum(v146) as aqty,sum(v145) as sqty,sum(amt) as amt1 from(select dated,1 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v84) as sname,v145,v146,v147,v87,v90 as value1,v93 as amt,v96 from tran2 "
                        SqlString3 = SqlString3 & " where v84<>0 and mastercode1=" & ReportFilters.Item(7) & " and vchcode=" & rs2.Fields("vchcode").Value & " and trantype=1 "
                        SqlString3 = SqlString3 & " and dated >= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & DateToSqlString(CDate(ReportFilters.Item(3)), 0, False) & ""
                        If ReportFilters.Item(8) = "ALL" Then
                            SqlString3 = SqlString3 & " and vchtype not in (12,13,26,27,31,32)"
                        Else
                            If ReportFilters.Item(4) = "Y" Then
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            Else
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            End If
                        End If
                        If ReportFilters.Item(0) = "ONE" Then
                            SqlString3 = SqlString3 & " and v84= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0))

                        End If


                        SqlString3 = SqlString3 & " ) as v group by value1,sname,sm order by sname"

                    ElseIf ReportFilters.Item(9) = "SaleMan 2" Then
                        ' This branch is for slot 2 alone and reads v85, v91 and v94.
                        SqlString3 = " select sname,sm,value1 as value3,sum(v145) as mqty,sum(v146) as aqty,sum(v145) as sqty,sum(amt) as amt1 from(select dated,2 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v85) as sname,v145,v146,v147,v88,v91 as value1,v94 as amt,v97 from tran2 "
                        SqlString3 = SqlString3 & " where v85<>0 and mastercode1=" & ReportFilters.Item(7) & " and vchcode=" & rs2.Fields("vchcode").Value & " and trantype=1 "
                        SqlString3 = SqlString3 & "  and dated >= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & DateToSqlString(CDate(ReportFilters.Item(3)), 0, False) & ""
                        If ReportFilters.Item(8) = "ALL" Then
                            SqlString3 = SqlString3 & " and vchtype not in (12,13,26,27,31,32)"
                        Else
                            If ReportFilters.Item(4) = "Y" Then
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            Else
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            End If
                        End If
                        If ReportFilters.Item(0) = "ONE" Then
                            SqlString3 = SqlString3 & " and v85= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0))
                        End If


                        SqlString3 = SqlString3 & " ) as v group by value1,sname,sm order by sname"

                    ElseIf ReportFilters.Item(9) = "SaleMan 3" Then
                        ' This branch is for slot 3 alone and reads v86, v92 and v95.
                        SqlString3 = " select sname,sm,value1 as value3,sum(v145) as mqty,sum(v146) as aqty,sum(v145) as sqty,sum(amt) as amt1 from(select dated,3 as sm,(select m1.name from master1 as m1 where m1.code=tran2.v86) as sname,v145,v146,v147,v89,v92 as value1,v95 as amt,v98 from tran2 "
                        SqlString3 = SqlString3 & " where v86<>0 and mastercode1=" & ReportFilters.Item(7) & " and vchcode=" & rs2.Fields("vchcode").Value & " and trantype=1 "
                        SqlString3 = SqlString3 & "  and dated >= " & DateToSqlString(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & DateToSqlString(CDate(ReportFilters.Item(3)), 0, False) & ""
                        If ReportFilters.Item(8) = "ALL" Then
                            SqlString3 = SqlString3 & " and vchtype not in (12,13,26,27,31,32)"
                        Else
                            If ReportFilters.Item(4) = "Y" Then
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(3,9) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype in(10,2) and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            Else
                                If ReportFilters.Item(8) = "SALE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 9 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PURCHASE" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 2 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "RECEIPT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 14 & " and vchtype not in (12,13,26,27,31,32)"
                                ElseIf ReportFilters.Item(8) = "PAYMENT" Then
                                    SqlString3 = SqlString3 & " and vchtype = " & 19 & " and vchtype not in (12,13,26,27,31,32)"
                                End If
                            End If
                        End If
                        If ReportFilters.Item(0) = "ONE" Then
                            SqlString3 = SqlString3 & " and v86= " & (MasterData.MasterName2Code(ReportFilters.Item(1), 19, 0))

                        End If

                        SqlString3 = SqlString3 & " ) as v group by value1,sname,sm order by sname"

                    End If
                    Dim rs As Recordset
                    rs = New Recordset()
                    ' The per-voucher query runs once for each outer row. A voucher with no
                    ' matching salesman lines adds nothing to the list and leaves lastvchcode
                    ' unchanged.
                    rs = QueryExecutor.RunSqlQueryReturn(SqlString3, 1)
                    While Not rs.EOF
                        ' TotalTaxValue is used as a column cursor. It returns to 0 for each row
                        ' and moves up by one after every cell is written, so each cell's position
                        ' depends on how many cells came before it.
                        TotalTaxValue = 0
                        ' Only slots 0–8 are blanked here; the cells after them are written again
                        ' on every row, on the same path that the column set follows.
                        Datarow(0) = ""
                        Datarow(1) = ""
                        Datarow(2) = ""
                        Datarow(3) = ""
                        Datarow(4) = ""
                        Datarow(5) = ""
                        Datarow(6) = ""
                        Datarow(7) = ""
                        Datarow(8) = ""
                        ' Only the first salesman row of a voucher fills date, type, number,
                        ' party, item and total commission. Later rows of the same voucher get
                        ' blanks in positions 0–5, so the voucher's commission is added to the
                        ' footer only once. In both cases the cursor ends at 6.
                        If lastvchcode <> rs2.Fields("vchcode").Value Then
                            If AppGlobals.Comp_CompanyDateType = BS Then
                                Datarow(TotalTaxValue) = ToBsDate(CDate(rs2.Fields("dated").Value))
                                TotalTaxValue = TotalTaxValue + 1
                            Else
                                Datarow(TotalTaxValue) = Format(rs2.Fields("dated").Value, "dd-MM-yyyy")
                                TotalTaxValue = TotalTaxValue + 1
                            End If

                            Datarow(TotalTaxValue) = MasterData.Vchtype2ShortName(rs2.Fields("vchtype").Value)
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = Trim(rs2.Fields("vchno").Value)
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = rs2.Fields("pname").Value
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = rs2.Fields("iname").Value
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = FormatAmount(CDbl(rs2.Fields("totalcomm").Value), 2)

                            ' A blank footer entry is set to "0" before CDbl reads it. The total
                            ' is kept as text, parsed on each addition and formatted again with
                            ' FormatAmount.
                            If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                            Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs2.Fields("totalcomm").Value), 2)

                            TotalTaxValue = TotalTaxValue + 1
                        Else
                            Datarow(TotalTaxValue) = ""
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = ""
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = ""
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = ""
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = ""
                            TotalTaxValue = TotalTaxValue + 1
                            Datarow(TotalTaxValue) = ""
                            TotalTaxValue = TotalTaxValue + 1
                        End If
                        ' This is recorded after the check, so any further rows that this inner
                        ' query returns for the same voucher take the blank branch.
                        lastvchcode = rs2.Fields("vchcode").Value
                        ' A slot code with no matching master gives a null name, which is shown as
                        ' an empty cell.
                        If IsDBNull(rs.Fields("sname").Value) Then
                            Datarow(TotalTaxValue) = ""
                            TotalTaxValue = TotalTaxValue + 1
                        Else
                            Datarow(TotalTaxValue) = rs.Fields("sname").Value
                            TotalTaxValue = TotalTaxValue + 1
                        End If
                        ' The Profile column shows the slot number that the query added as sm, for
                        ' example "Saleman2" for rows from the v85 branch.
                        Datarow(TotalTaxValue) = "Saleman" & rs.Fields("sm").Value
                        TotalTaxValue = TotalTaxValue + 1
                        ' The amount is reset for each row, so a null taxable sum, or an sm
                        ' outside 1–3, shows 0 and not the previous row's value.
                        taxablevalue = 0
                        If rs.Fields("sm").Value = 1 Then
                            If checkcommappvoucher Then
                                If Not IsDBNull(rs2.Fields("taxableval2").Value) Then
                                    taxablevalue = rs2.Fields("taxableval2").Value
                                End If
                            Else
                                If Not IsDBNull(rs2.Fields("taxableval").Value) Then
                                    taxablevalue = rs2.Fields("taxableval").Value
                                End If
                            End If
                        ElseIf rs.Fields("sm").Value = 2 Then
                            If checkcommappvoucher2 Then
                                If Not IsDBNull(rs2.Fields("taxableval2").Value) Then
                                    taxablevalue = rs2.Fields("taxableval2").Value
                                End If
                            Else
                                If Not IsDBNull(rs2.Fields("taxableval").Value) Then
                                    taxablevalue = rs2.Fields("taxableval").Value
                                End If
                            End If
                        ElseIf rs.Fields("sm").Value = 3 Then
                            If checkcommappvoucher3 Then
                                If Not IsDBNull(rs2.Fields("taxableval2").Value) Then
                                    taxablevalue = rs2.Fields("taxableval2").Value
                                End If
                            Else
                                If Not IsDBNull(rs2.Fields("taxableval").Value) Then
                                    taxablevalue = rs2.Fields("taxableval").Value
                                End If
                            End If
                        End If
                        ' Unlike total commission, this amount is written and added to the footer
                        ' on every salesman row. A voucher with taxableval 1000 and two salesman
                        ' rows shows 1000 twice and adds 2000 to the footer total.
                        Datarow(TotalTaxValue) = FormatAmount(taxablevalue, 2)
                        If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                        Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(taxablevalue), 2)
                        TotalTaxValue = TotalTaxValue + 1
                        ' The quantity cells appear only when the Qty/Unit columns were added.
                        ' Item 6 chooses mqty (Main), sqty (Sub) or aqty (any other value), and
                        ' the unit comes from the unit column of the outer row.
                        If ReportFilters.Item(5) = "Y" Then
                            ' A negative quantity sum has its sign flipped before it is shown and
                            ' added to the footer. A sum of -5 shows 5 and adds 5. The test reads
                            ' mqty even when Sub or the other option is chosen.
                            If rs.Fields("mqty").Value < 0 Then
                                If ReportFilters.Item(6) = "Main" Then
                                    Datarow(TotalTaxValue) = FormatAmount(rs.Fields("mqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                                    Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs.Fields("mqty").Value * -1), 2)
                                    TotalTaxValue = TotalTaxValue + 1
                                    Datarow(TotalTaxValue) = rs2.Fields("unit").Value
                                    TotalTaxValue = TotalTaxValue + 1
                                ElseIf ReportFilters.Item(6) = "Sub" Then
                                    Datarow(TotalTaxValue) = FormatAmount(rs.Fields("sqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                                    Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs.Fields("sqty").Value * -1), 2)
                                    TotalTaxValue = TotalTaxValue + 1
                                    Datarow(TotalTaxValue) = rs2.Fields("unit").Value
                                    TotalTaxValue = TotalTaxValue + 1
                                Else

                                    Datarow(TotalTaxValue) = FormatAmount(rs.Fields("aqty").Value * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                                    Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs.Fields("aqty").Value * -1), 2)
                                    TotalTaxValue = TotalTaxValue + 1
                                    Datarow(TotalTaxValue) = rs2.Fields("unit").Value
                                    TotalTaxValue = TotalTaxValue + 1
                                End If
                            Else
                                If ReportFilters.Item(6) = "Main" Then
                                    Datarow(TotalTaxValue) = FormatAmount(rs.Fields("mqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                                    Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs.Fields("mqty").Value), 2)
                                    TotalTaxValue = TotalTaxValue + 1
                                    Datarow(TotalTaxValue) = rs2.Fields("unit").Value
                                    TotalTaxValue = TotalTaxValue + 1
                                ElseIf ReportFilters.Item(6) = "Sub" Then
                                    Datarow(TotalTaxValue) = FormatAmount(rs.Fields("sqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                                    Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs.Fields("sqty").Value), 2)
                                    TotalTaxValue = TotalTaxValue + 1
                                    Datarow(TotalTaxValue) = rs2.Fields("unit").Value
                                    TotalTaxValue = TotalTaxValue + 1
                                Else
                                    Datarow(TotalTaxValue) = FormatAmount(rs.Fields("aqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                                    Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs.Fields("aqty").Value), 2)
                                    TotalTaxValue = TotalTaxValue + 1
                                    Datarow(TotalTaxValue) = rs2.Fields("unit").Value
                                    TotalTaxValue = TotalTaxValue + 1
                                End If
                            End If
                            nofocolumn = 10
                        Else
                            nofocolumn = 8
                        End If

                        ' The Comm. Basis % cell holds value3, the grouped value1 (v90, v91 or v92
                        ' for the slot), and it is summed into the footer like the other number
                        ' columns.
                        Datarow(TotalTaxValue) = FormatAmount(rs.Fields("value3").Value, 2)
                        If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                        Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs.Fields("value3").Value), 2)
                        TotalTaxValue = TotalTaxValue + 1

                        ' Comm. Amount is the slot's summed commission field (v93, v94 or v95) for
                        ' this salesman and basis group.
                        Datarow(TotalTaxValue) = FormatAmount(rs.Fields("amt1").Value, 2)
                        If Len(Trim(Throw_Total_Footer(TotalTaxValue))) = 0 Then Throw_Total_Footer(TotalTaxValue) = "0"
                        Throw_Total_Footer(TotalTaxValue) = FormatAmount(CDbl(Throw_Total_Footer(TotalTaxValue)) + CDbl(rs.Fields("amt1").Value), 2)
                        TotalTaxValue = TotalTaxValue + 1
                        ' The ListViewItem is built from the whole 21-slot array, then the array
                        ' is reused for the next row.
                        ListItem = New ListViewItem(Datarow)
                        ' The tag joins vchcode, vchtype and seriescode with semicolons, ending in
                        ' a trailing semicolon, so the voucher behind a row can be found from the
                        ' list item.
                        ListItem.Tag = rs2.Fields("vchcode").Value & ";" & rs2.Fields("vchtype").Value & ";" & rs2.Fields("seriescode").Value & ";"
                        MastList.Items.Add(ListItem)
                        rs.MoveNext()
                    End While
                    ' The outer cursor moves only after every salesman row of the current voucher
                    ' has been added.
                    rs2.MoveNext()
                End While
            End If
        End If
        ' Both the stop path and the full build end here. reportAbort is left True and the bar is
        ' hidden, which both ends the run and stops any loop that is still reading the flag.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
