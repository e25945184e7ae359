' Lists every tran2 line posted to one material center between two dates, one ListView row per
' line, and shows the voucher date, type, number and party only on the first line of each voucher.
' One SQL query fetches the lines sorted by date and voucher. The loop puts each quantity into an
' IN or OUT column by its sign, can add a unit price and an amount, and keeps running column
' totals in Throw_Total_Footer. ReportReload and the RefreshReport box decide whether a call loads
' the report or only stops it, and AppGlobals.reportAbort, checked on each row, ends a load early.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Windows.Forms
Imports System
Partial Public Class InvRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the material center name, 1 and 2 are the from and
    ''' to dates, 3 and 4 are the master1 column names shown for party and item, and 5 set to Y adds
    ''' the Price and Amount columns. Throw_Total_Footer holds column totals at the same indices as
    ''' the list columns, so footer slot 5 totals Qty IN and slot 7 totals Qty OUT.
    ''' </summary>
    Public Sub loadMCRegister(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RowCounter As Long
        ' When the Refresh box is ticked and a load has already run (ReportReload True), the call
        ' only raises the stop flags and hides the progress bar, and the list is not rebuilt.
        If (RefreshReport.Checked = True And ReportReload = True) = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Setting ReportReload here makes the next call with the Refresh box ticked take the
            ' stop path above. With the box clear, every call reloads.
            ReportReload = True
            Dim Ins As ListViewItem
            Dim code As Double
            Dim Tags(15) As String
            LableHading.Text = "Material Center Register"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Gets all header and footer labels and the totals array before the columns are built,
            ' and gets them again after the query. Header 4 and 5 are written after that second
            ' call, so their text here is the last value set.
            Call LoadFooterHedderText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 90, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Particular", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty IN", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty OUT", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            ' With the price option the list has eleven columns, and the row loop fills Tags 9 and
            ' 10 only under the same test. Without it the rows carry nine visible cells.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 150, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call AutoReadListView("MCRegister", MastList)
            ' Holds the previous row's voucher code. It starts at 99999999999.99 so the first
            ' row's vchcode differs from it and the first row prints its voucher details.
            code = "99999999999.99"
            Dim QRY As String
            Dim adors As Recordset
            QRY = "select dated,vchtype,seriescode, "
            QRY += " (select alias from master1 where code=tran2.seriescode) as type,vchcode,vchno, "
            ' ReportFilters(3) and ReportFilters(4) are inserted as master1 column names, so each
            ' must name an existing column or the query fails.
            QRY += " (select " & ReportFilters(3) & " from master1 where code=tran2.v80) as party, "
            QRY += " (select " & ReportFilters(4) & " from master1 where code=tran2.mastercode1) as item ,v1,v11, "
            QRY += " (select name from master1 where code=tran2.v4) as unit "
            ' Keeps only lines whose mastercode2 equals the code MasterName2Code returns for the
            ' chosen name, and drops type 4 lines.
            QRY += " from tran2 where type<>4 and mastercode2=" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 11, 0) & "  "
            ' Both date bounds are inclusive and formatted by FormatDateForSql.
            QRY += " and dated >= " & FormatDateForSql(CDate(ReportFilters(1)), 0, False) & " and  dated <= " & FormatDateForSql(CDate(ReportFilters(2)), 0, False) & "   "
            ' Sorting by date and then voucher keeps all lines of one voucher next to each other,
            ' and the vchcode comparison in the loop relies on that. Within a voucher, srno fixes
            ' the line order.
            QRY += " order by dated,vchcode,vchno,srno "
            adors = New Recordset
            adors = QueryExecutor.RunSqlQueryReturn(QRY, 1)
            Call LoadFooterHedderText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header4.Text = "Material Center : " & ReportFilters(0)
            If AppGlobals.Comp_CompanyDateType = GNYMD Then
                Lbl_Header5.Text = "From : " & Compdate(CDate(ReportFilters(1))) & " To : " & Compdate(CDate(ReportFilters(2)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If
            RowCounter = 1
            Do While Not adors.EOF
                ' The method sets reportAbort to True on every exit, so the caller must reset it
                ' before a new load or the loop stops before the first row.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' RowCounter starts at 1 and grows after each use. With 400 rows the first row
                ' gives 0.25 and the last gives 100, and the Double is converted to the bar's
                ' integer value on assignment.
                PrgressBar.Value = (RowCounter / adors.RecordCount) * 100
                RowCounter = RowCounter + 1
                Tags(0) = ""
                Tags(1) = ""
                Tags(2) = ""
                Tags(3) = ""
                Tags(4) = ""
                Tags(5) = ""
                Tags(6) = ""
                Tags(7) = ""
                Tags(8) = ""
                Tags(9) = ""
                Tags(10) = ""
                Tags(11) = ""
                Tags(12) = ""
                ' Date, type, voucher number and party are printed only when vchcode changes, so
                ' later lines of the same voucher show blanks in the first four cells.
                If code <> adors.Fields("vchcode").Value Then
                    If AppGlobals.Comp_CompanyDateType = GNYMD Then
                        Tags(0) = Compdate(CDate(adors.Fields("dated").Value))
                    Else
                        Tags(0) = Format(adors.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Tags(1) = adors.Fields("type").Value & ""
                    Tags(2) = Trim(adors.Fields("vchno").Value)
                    Tags(3) = adors.Fields("party").Value & ""
                Else
                    Tags(0) = ""
                    Tags(1) = ""
                    Tags(2) = ""
                    Tags(3) = ""
                End If
                code = adors.Fields("vchcode").Value
                Tags(4) = adors.Fields("item").Value
                ' A positive v1 goes to Qty IN with its unit. A negative v1 goes to Qty OUT as a
                ' positive figure, so -12.5 shows as 12.5 and adds 12.5 to footer slot 7. A zero
                ' v1 fills neither column.
                If adors.Fields("v1").Value > 0 Then
                    Tags(5) = RoundValue(adors.Fields("v1").Value, 2)
                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                    Throw_Total_Footer(5) = RoundValue(CDbl(Throw_Total_Footer(5)) + CDbl(adors.Fields("v1").Value), 2)
                    Tags(6) = adors.Fields("unit").Value
                ElseIf adors.Fields("v1").Value < 0 Then
                    Tags(7) = RoundValue(adors.Fields("v1").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(7))) = 0 Then Throw_Total_Footer(7) = 0
                    Throw_Total_Footer(7) = RoundValue(CDbl(Throw_Total_Footer(7)) + CDbl(adors.Fields("v1").Value * -1), 2)
                    Tags(8) = adors.Fields("unit").Value
                End If
                ' The unit price is v11 divided by v1, and a zero v1 gives 0 so there is no
                ' division by zero. v1 = -5 with v11 = 250 gives -50, which is shown and totalled
                ' as 50 with the item price decimal setting.
                Dim rs1 As Double = If(adors.Fields("v1").Value = 0, 0.0#, adors.Fields("v11").Value / adors.Fields("v1").Value)
                If ReportFilters(5) = "Y" Then
                    If rs1 < 0.0# Then
                        Tags(9) = RoundValue(rs1 * -1, InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = RoundValue(Throw_Total_Footer(9) + (rs1 * -1), 2)
                    Else
                        Tags(9) = RoundValue(rs1, InventorySettings.ItemPriceDecimal)
                        If Len(Trim(Throw_Total_Footer(9))) = 0 Then Throw_Total_Footer(9) = 0
                        Throw_Total_Footer(9) = RoundValue(Throw_Total_Footer(9) + rs1, 2)
                    End If
                    Tags(10) = RoundValue(adors.Fields("v11").Value, 2)
                    ' The amount total is kept unrounded and parsed with Val, which reads a blank
                    ' slot as 0, unlike the other footer slots, which are rounded to two places.
                    Throw_Total_Footer(10) = Val(Throw_Total_Footer(10)) + CDbl(adors.Fields("v11").Value)
                End If

                Ins = New ListViewItem(Tags)
                ' The Tag packs vchcode, seriescode and vchtype, each followed by a semicolon, so
                ' the row can be traced back to its voucher.
                Ins.Tag = adors.Fields("Vchcode").Value & ";" & adors.Fields("seriescode").Value & ";" & adors.Fields("vchtype").Value & ";"
                MastList.Items.Add(Ins)
                adors.MoveNext()
            Loop
            adors.Close()
        End If
        ' This runs after both the load and the stop path and leaves reportAbort and tmpentercnt
        ' True with the progress bar hidden.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        AppGlobals.tmpentercnt = True
        Application.DoEvents()
    End Sub
End Class
