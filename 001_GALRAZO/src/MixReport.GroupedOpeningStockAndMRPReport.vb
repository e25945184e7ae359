' Builds two list-view reports for the MixReport form: a group-wise opening stock listing and a
' material requirement summary. Both methods work the same way. If the refresh box is checked and
' ReportReload is already True, they only reset state. Otherwise they set ReportReload, rebuild
' the columns and headers through SetHeadingFooting and SetReportFormat, then add one row per
' record while checking AppGlobals.reportAbort. On every path both methods finish by setting
' AppGlobals.tmpentercnt and reportAbort to True and hiding the progress bar.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class MixReport

    Public Sub loadOpeningStockGrouped(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCount As Long
        ' Both flags True means the report was already built and refresh is on, so nothing is
        ' rebuilt; only the shared flags and the progress bar are reset.
        If (RefreshReport.Checked = True) And (ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here makes the caller's next call with refresh
            ' checked take the reset-only branch above.
            ReportReload = True

            LableHading.Text = "Opening Stock - Group Wise"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call SetHeadingFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ReportFilters is read by position: 0 is the group mode (ALL or GROUP), 1 the group
            ' name, 2 the MC mode (ALL or ONE), 3 the MC name, 4 the as-on date, 6 the amount flag
            ' and 7 the show-zero flag.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "Group : All Groups"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            End If

            If ReportFilters(2) = "ALL" Then
                Lbl_Header3.Text = "MC : All MC"
            ElseIf ReportFilters(2) = "ONE" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(3)
            End If

            ' The as-on date is formatted by as_date when the company uses the DateType_Au
            ' setting, and with the dd-MM-yyyy pattern otherwise.
            If AppGlobals.Comp_CompanyDateType = DateType_Au Then
                Lbl_Header5.Text = "Report Date As On : " & as_date(ReportFilters(4))
            Else
                Lbl_Header5.Text = "Report Date As On : " & VB.Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            MastList.Columns.Add("Group Name/Item Details", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 120, HorizontalAlignment.Right)
            ' The Amount column exists only when filter 6 is "Y". Every later write to itmarr(3)
            ' is guarded by the same flag, so rows never carry more values than there are columns.
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Amount ", 120, HorizontalAlignment.Right)
            End If

            Dim Kq As String
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
                Kq = "vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                Kq = "vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call SetReportFormat("OpeningStockGroupWise", MastList)

            Dim itmarr(5) As String
            Dim ParaSeq As Long
            Dim strqry As String
            Dim rs As New ADODB.Recordset
            strqry = "Select v10 from config where mastercode=1"
            rs = QueryExecutor.RunSqlQueryReturn(strqry, 1)
            If rs.RecordCount > 0 Then
                ParaSeq = rs.Fields("v10").Value
            End If
            Dim stkvaluemethod As Integer
            stkvaluemethod = 0
            ' The company's stock valuation method is passed to every GetOpeningstockvalue call,
            ' so quantities and amounts for groups and children are computed the same way.
            stkvaluemethod = InventorySettings.StkValueMethod

            Dim tmppara() As String
            Dim strquery As String
            If ReportFilters(0) = "ALL" Then
                ' ALL mode lists only top-level groups (parentgrp=0). GROUP mode matches a single
                ' group by exact name, at any level.
                strquery = " select code , name from master1 where mastertype=5 and parentgrp=0 order by name "
            ElseIf ReportFilters(0) = "GROUP" Then
                ' Single quotes are doubled so a name such as Men's Wear becomes 'Men''s Wear' and
                ' stays inside the SQL string literal.
                strquery = " select code , name from master1 where mastertype=5 and name ='" & Replace(Convert.ToString(ReportFilters(1)), "'", "''") & "'"
            End If

            Dim rsGroup As New ADODB.Recordset
            rsGroup = QueryExecutor.RunSqlQueryReturn(strquery, 1)
            Dim ListItemToPrint As ListViewItem
            Dim chkst As String
            ReportRowCount = 1
            While Not rsGroup.EOF
                If AppGlobals.reportAbort = True Then Exit While
                ' Progress counts only top-level groups, not their children. With 4 groups, the
                ' first pass shows 1/4*100 = 25 and the last shows 100.
                PrgressBar.Value = (ReportRowCount / rsGroup.RecordCount) * 100
                ReportRowCount = ReportRowCount + 1
                ' The row buffer is cleared for each group so that values from the previous
                ' group's rows never carry into its row.
                itmarr(0) = "" : itmarr(1) = "" : itmarr(2) = "" : itmarr(3) = ""
                ' GetOpeningstockvalue returns a comma-separated string. Field 0 is used as the
                ' quantity and field 2 as the amount. Flag 0 is passed here for groups and 1 for
                ' child entries below.
                tmppara = Split(GetOpeningstockvalue(rsGroup.Fields("code").Value, stkvaluemethod, 0, ReportFilters), ",")

                ' With show-zero set to "Y", every group gets a row. Otherwise a group with zero
                ' quantity is skipped, but its child loop below still runs, so children with stock
                ' can appear without their parent row.
                If ReportFilters(7) = "Y" Then
                    ' The name is printed only when the code differs from the previous row's code;
                    ' a repeated code gets a blank name cell.
                    If chkst <> rsGroup.Fields("code").Value Then
                        itmarr(0) = rsGroup.Fields("name").Value
                    Else
                        itmarr(0) = ""
                    End If
                    chkst = rsGroup.Fields("code").Value
                    itmarr(1) = FormatDecimal(tmppara(0), 2)
                    itmarr(2) = "Units"
                    If ReportFilters(6) = "Y" Then
                        itmarr(3) = FormatDecimal(tmppara(2), 2)
                    End If

                    ListItemToPrint = New ListViewItem(itmarr)
                    ListItemToPrint.ForeColor = Color.Blue
                    ' The tag stores the report context in this order, separated by semicolons:
                    ' the marker GroupOpnstk, the date, the row name, filter 8, the MC mode, the
                    ' MC name, the show-zero flag and the amount flag.
                    ListItemToPrint.Tag = "GroupOpnstk;" & ReportFilters(4) & ";" & rsGroup.Fields("name").Value & ";" & ReportFilters(8) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(7) & ";" & ReportFilters(6) & ";"
                    MastList.Items.Add(ListItemToPrint)
                Else
                    If tmppara(0) <> 0 Then
                        If chkst <> rsGroup.Fields("code").Value Then
                            itmarr(0) = rsGroup.Fields("name").Value
                        Else
                            itmarr(0) = ""
                        End If
                        chkst = rsGroup.Fields("code").Value
                        itmarr(1) = FormatDecimal(tmppara(0), 2)
                        itmarr(2) = "Units"
                        If ReportFilters(6) = "Y" Then
                            itmarr(3) = FormatDecimal(tmppara(2), 2)
                        End If

                        ListItemToPrint = New ListViewItem(itmarr)
                        ListItemToPrint.ForeColor = Color.Blue
                        ListItemToPrint.Tag = "GroupOpnstk;" & ReportFilters(4) & ";" & rsGroup.Fields("name").Value & ";" & ReportFilters(8) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(7) & ";" & ReportFilters(6) & ";"
                        MastList.Items.Add(ListItemToPrint)
                    End If
                End If

                Dim PrvTotAmt As Double = 0, PrvTotQty As Double = 0

                Dim strsql As String
                ' Only direct children of the current group (parentgrp equal to its code) are
                ' read, so the list goes one level deep under each group.
                strsql = "select code, name, mastertype from master1 where mastertype=5 and parentgrp=" & rsGroup.Fields("code").Value & " order by name"

                Dim rsItem As New ADODB.Recordset
                rsItem = QueryExecutor.RunSqlQueryReturn(strsql, 1)
                Do While Not rsItem.EOF
                    tmppara = Split(GetOpeningstockvalue(rsItem.Fields("code").Value, stkvaluemethod, 1, ReportFilters), ",")

                    If ReportFilters(7) = "Y" Then
                        If chkst <> rsItem.Fields("code").Value Then
                            ' Child names are indented by six spaces and coloured green, while
                            ' groups are blue, so the two levels can be told apart in the single
                            ' name column.
                            itmarr(0) = Space(5) & " " & rsItem.Fields("name").Value
                        Else
                            itmarr(0) = ""
                        End If
                        chkst = rsItem.Fields("code").Value

                        itmarr(1) = FormatDecimal(tmppara(0), 2)
                        itmarr(2) = "Units"
                        If ReportFilters(6) = "Y" Then
                            itmarr(3) = FormatDecimal(tmppara(2), 2)
                        End If

                        ListItemToPrint = New ListViewItem(itmarr)
                        ListItemToPrint.ForeColor = Color.Green
                        ListItemToPrint.Tag = "GroupOpnstk;" & ReportFilters(4) & ";" & rsItem.Fields("name").Value & ";" & ReportFilters(8) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(7) & ";" & ReportFilters(6) & ";"
                        MastList.Items.Add(ListItemToPrint)
                    Else
                        ' Same zero-quantity rule as for groups: without show-zero, a child whose
                        ' quantity field is 0 is left out.
                        If tmppara(0) <> 0 Then
                            If chkst <> rsItem.Fields("code").Value Then
                                itmarr(0) = Space(5) & " " & rsItem.Fields("name").Value
                            Else
                                itmarr(0) = ""
                            End If
                            chkst = rsItem.Fields("code").Value
                            itmarr(1) = FormatDecimal(tmppara(0), 2)
                            itmarr(2) = "Units"
                            If ReportFilters(6) = "Y" Then
                                itmarr(3) = FormatDecimal(tmppara(2), 2)
                            End If

                            ListItemToPrint = New ListViewItem(itmarr)
                            ListItemToPrint.ForeColor = Color.Green
                            ListItemToPrint.Tag = "GroupOpnstk;" & ReportFilters(4) & ";" & rsItem.Fields("name").Value & ";" & ReportFilters(8) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(7) & ";" & ReportFilters(6) & ";"
                            MastList.Items.Add(ListItemToPrint)
                        End If
                    End If
                    rsItem.MoveNext()
                Loop
                rsGroup.MoveNext()
            End While
        End If
        ' This reset runs after both branches, including when the loop exits early because
        ' reportAbort was set.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

    Public Sub LoadMRPReport(ByRef LableHading As Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCount As Long
        ' Same reset-only path as the opening stock report when the report is already loaded and
        ' refresh is checked.
        If (RefreshReport.Checked = True) And (ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            ' From here a failing statement stops the load, a warning is shown and the reset at the
            ' end of the method still runs. The quantities are re-declared with "= 0" on each pass.
            On Error GoTo MRPLoadError
            LableHading.Text = "Material Required Summary"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call SetHeadingFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Item Name", 420, HorizontalAlignment.Left)
            MastList.Columns.Add("Req. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Avl. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Def. Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending P.O. Qty.", 130, HorizontalAlignment.Right)
            MastList.Columns.Add("Final Def. Qty.", 130, HorizontalAlignment.Right)

            Call SetReportFormat("MRPReport", MastList)

            Dim itmarr(20) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' After SetHeadingFooting fills the header labels, headers 2 and 3 are overwritten
            ' with blanks because this summary has no filter lines.
            Lbl_Header2.Text = "   "
            Lbl_Header3.Text = "   "

            Dim Strquery As String
            ' Reads rows with RecType -2100 from the temporary table, grouped by Para1 (shown as
            ' the name), Para2 (shown as the unit) and ItemCode. Required, shortage and pending
            ' order quantities are summed, but available quantity takes the minimum across the
            ' grouped rows.
            Strquery = " Select  ItemCode,Para1,Para2 ,Sum(V1) as ReQty,min(V2) as AvlQty,Sum(V3) as DefQty,Sum(V4) as PenPO From  VchItemRef4 Where RecType=-2100  Group By Para1,Para2,ItemCode  Order   By Para1,Para2"
            Dim Rs As New ADODB.Recordset
            Rs = QueryExecutor.RunTmpSqlQueryReturn(Strquery, 1)
            Dim ListItemToPrint As ListViewItem
            Dim BasePara As String = "" : Dim tmpVol As Object = 0
            Dim TotalSum As Double = 0
            ReportRowCount = 1
            While Not Rs.EOF
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = (ReportRowCount / Rs.RecordCount) * 100
                ReportRowCount = ReportRowCount + 1
                itmarr(0) = "" : itmarr(1) = "" : itmarr(2) = "" : itmarr(3) = ""
                itmarr(4) = "" : itmarr(5) = "" : itmarr(6) = ""
                Dim ReQty As Double = 0
                Dim AvlQty As Double = 0
                Dim PPOQty As Double = 0, FnlQty As Double = 0
                AvlQty = Rs.Fields("AvlQty").Value
                ' ReQty becomes the net shortfall, not the raw requirement. For example, a
                ' required sum of 50 with 20 available gives 30; with 10 pending on order, FnlQty
                ' is 30 - 10 = 20.
                ReQty = Rs.Fields("ReQty").Value - AvlQty
                PPOQty = Rs.Fields("PenPO").Value

                FnlQty = ReQty - PPOQty
                itmarr(0) = Rs.Fields("Para1").Value
                ' The Req. Qty. column shows the raw summed requirement (50 in the example), while
                ' the Def. Qty. column below shows the shortfall.
                itmarr(1) = FormatDecimal(Rs.Fields("ReQty").Value, 2)
                itmarr(2) = Rs.Fields("Para2").Value
                itmarr(3) = FormatDecimal(AvlQty, 2)
                ' A negative shortfall is shown as 0. For example, 50 required with 60 available
                ' gives -10, which is displayed as 0.00.
                If ReQty > 0 Then
                    itmarr(4) = FormatDecimal(Rs.Fields("ReQty").Value - AvlQty, 2)
                Else
                    itmarr(4) = FormatDecimal(0, 2)
                End If

                itmarr(5) = FormatDecimal(PPOQty, 2)

                ' FnlQty is taken from the unclamped shortfall. In the example above, -10 - 10 =
                ' -20, which is also displayed as 0, so surplus stock is never shown as a negative
                ' order.
                If FnlQty > 0 Then
                    itmarr(6) = FormatDecimal(FnlQty, 2)
                Else
                    itmarr(6) = FormatDecimal(0, 2)
                End If

                ListItemToPrint = New ListViewItem(itmarr)
                ' MRP rows carry an empty tag, unlike the opening stock rows, so they hold no
                ' drill-down context.
                ListItemToPrint.Tag = ""
                MastList.Items.Add(ListItemToPrint)
                Rs.MoveNext()

            End While
        End If

        ' This reset runs on both paths, including after an aborted loop or a load error.
MRPLoadDone:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub

MRPLoadError:
        ' Err.Description is shown in the warning. Resume then jumps to the shared reset, so the
        ' flags and the progress bar are restored even after a failed load.
        MessageBox.Show("Material Required Summary could not be loaded completely: " & Err.Description, "Material Required Summary", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Resume MRPLoadDone
    End Sub

End Class
