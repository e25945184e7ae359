' Fills a ListView with an item's transactions of one voucher type, using the ReportFilters list
' by position: 0 item name, 1 a "Y" flag with 2 the MC name, 3 and 4 the date range, 5 the voucher
' type and 6 a direction selector. On a fresh load it resets the grid, builds seven columns and
' the header labels, then runs one SQL query on tran2. For each row it adds the date, party,
' voucher number, signed quantity, unit, price and amount. Running totals go into
' Throw_Total_Footer slots 3 and 6. AppGlobals.reportAbort is checked on every row and is set
' True, with tmpentercnt, when the method ends.
Imports ADODB
Imports System.Math
Imports System.Drawing.Printing

Partial Public Class MixReport

    '------------ Item Transaction
    Sub loadItemTransaction(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim LastFoundr As Long
        Dim Listm As ListViewItem
        Dim Query As String = ""
        Dim rsreport As ADODB.Recordset

        ' When the refresh box is ticked and the report has already loaded once, nothing is
        ' rebuilt; only the closing flags are set and the progress bar is hidden.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Marking the report as loaded makes the next call with RefreshReport ticked take the
            ' branch above instead of querying again.
            ReportReload = True

            LableHading.Text = "Item Transaction" & " - " & MasterData.Vchtype2LongName(ReportFilters.Item(5)) & " "
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            clearGridHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Date", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The ListViewItem is built from all 21 slots, but only slots 0 to 6 are filled and
            ' match the seven columns.
            Dim BodyStr(20) As String 'array to hold body strings

            setGridColHeight("ItemTransaction", MastList)

            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(0)

            If AppGlobals.Comp_CompanyDateType = system_DateType Then
                Lbl_Header2.Text = "Date From : " & getSystemDateFormat(CDate(ReportFilters.Item(3))) & " To : " & getSystemDateFormat(CDate(ReportFilters.Item(4)))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            If ReportFilters.Item(1) = "Y" Then
                Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(2)
            Else
                Lbl_Header5.Text = "All MCs"
            End If

            ' The party name comes from master1 through tran1.v1 of the same vchcode, and the unit
            ' name from master1 through tran2.v4. v145 is read as quantity and v151 as amount.
            Query = "select dated,vchcode,vchtype,vchno,seriescode,(select name from master1 where code in (select v1 from tran1 where vchcode=tran2.vchcode)) as pName,v145,(select name from master1 where code=tran2.v4) as unit,v151 from tran2 "
            ' Records with rectype 16 are excluded, and the item name from filter 0 is turned into
            ' a code to match mastercode1.
            Query = Query & " where vchtype=" & Val(ReportFilters.Item(5)) & " and rectype <>16 and mastercode1=" & MasterData.MasterName2Code(CStr(ReportFilters.Item(0)), 6, 0) & " "
            If ReportFilters.Item(1) = "Y" Then
                Query = Query & " And mastercode2 = " & MasterData.MasterName2Code(CStr(ReportFilters.Item(2)), 11, 0) & " "
            End If
            Query = Query & " and dated >= " & Format2Date(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & Format2Date(CDate(ReportFilters.Item(4)), 0, False) & ""

            ' For voucher types 5 to 8, selector 0 keeps srno below 1000 and selector 1 keeps srno
            ' above 1000. srno equal to 1000 is dropped in both cases, and any other selector adds
            ' no srno condition.
            If Val(ReportFilters.Item(5)) = 5 And Val(ReportFilters.Item(6)) = 0 Then Query = Query & " and  srno < 1000"
            If Val(ReportFilters.Item(5)) = 5 And Val(ReportFilters.Item(6)) = 1 Then Query = Query & " and  srno >  1000"
            If Val(ReportFilters.Item(5)) = 8 And Val(ReportFilters.Item(6)) = 0 Then Query = Query & " and  srno < 1000"
            If Val(ReportFilters.Item(5)) = 8 And Val(ReportFilters.Item(6)) = 1 Then Query = Query & " and  srno >  1000"
            If Val(ReportFilters.Item(5)) = 6 And Val(ReportFilters.Item(6)) = 0 Then Query = Query & " and  srno < 1000"
            If Val(ReportFilters.Item(5)) = 6 And Val(ReportFilters.Item(6)) = 1 Then Query = Query & " and  srno >  1000"
            If Val(ReportFilters.Item(5)) = 7 And Val(ReportFilters.Item(6)) = 0 Then Query = Query & " and  srno < 1000"
            If Val(ReportFilters.Item(5)) = 7 And Val(ReportFilters.Item(6)) = 1 Then Query = Query & " and  srno >  1000"


            ' Sorting by date, then voucher number, then vchcode keeps entries from the same day
            ' in voucher order.
            Query = Query & "  order by dated,vchno,vchcode "

            rsreport = New ADODB.Recordset
            rsreport = QueryExecutor.RunSqlQueryReturn(Query, 1)

            LastFoundr = 1
            While rsreport.EOF = False
                If AppGlobals.reportAbort = True Then Exit While
                ' LastFoundr starts at 1, so with 4 records the bar shows 25, 50, 75 and then 100.
                PrgressBar.Value = ((LastFoundr / rsreport.RecordCount) * 100)
                LastFoundr = LastFoundr + 1
                BodyStr(0) = ""
                BodyStr(1) = ""
                BodyStr(2) = ""
                BodyStr(3) = ""
                BodyStr(4) = ""
                BodyStr(5) = ""

                If AppGlobals.Comp_CompanyDateType = system_DateType Then
                    BodyStr(0) = getSystemDateFormat(CDate(rsreport("dated").Value))
                Else
                    BodyStr(0) = Format(rsreport("dated").Value, "dd-MM-yyyy")
                End If
                ' For voucher types 5, 6, 7 and 8 the party column is blanked even when a name was
                ' found.
                If Not IsDBNull(rsreport("pName").Value) Then BodyStr(1) = rsreport("pName").Value
                If Val(ReportFilters.Item(5)) = 5 Then
                    BodyStr(1) = ""
                End If
                If Val(ReportFilters.Item(5)) = 8 Then
                    BodyStr(1) = ""
                End If
                If Val(ReportFilters.Item(5)) = 6 Then
                    BodyStr(1) = ""
                End If
                If Val(ReportFilters.Item(5)) = 7 Then
                    BodyStr(1) = ""
                End If
                BodyStr(2) = Trim(CStr(rsreport("vchno").Value))
                Dim TotalQty As Double = 0
                ' Types 2, 3 and 4 keep v145 as it is, and types 9, 10 and 11 negate it. Types 5
                ' to 8 keep it for selector 0 and negate it for selector 1. Any other type, or a
                ' null v145, leaves the quantity at 0.
                If Not IsDBNull(rsreport("v145").Value) Then

                    If Val(ReportFilters.Item(5)) = 9 Then TotalQty = rsreport("v145").Value * (-1)
                    If Val(ReportFilters.Item(5)) = 3 Then TotalQty = rsreport("v145").Value
                    If Val(ReportFilters.Item(5)) = 2 Then TotalQty = rsreport("v145").Value

                    If Val(ReportFilters.Item(5)) = 10 Then TotalQty = rsreport("v145").Value * (-1)
                    If Val(ReportFilters.Item(5)) = 11 Then TotalQty = rsreport("v145").Value * (-1)
                    If Val(ReportFilters.Item(5)) = 4 Then TotalQty = rsreport("v145").Value

                    If Val(ReportFilters.Item(5)) = 5 And Val(ReportFilters.Item(6)) = 0 Then TotalQty = rsreport("v145").Value
                    If Val(ReportFilters.Item(5)) = 5 And Val(ReportFilters.Item(6)) = 1 Then TotalQty = rsreport("v145").Value * (-1)
                    If Val(ReportFilters.Item(5)) = 8 And Val(ReportFilters.Item(6)) = 0 Then TotalQty = rsreport("v145").Value
                    If Val(ReportFilters.Item(5)) = 8 And Val(ReportFilters.Item(6)) = 1 Then TotalQty = rsreport("v145").Value * (-1)
                    If Val(ReportFilters.Item(5)) = 6 And Val(ReportFilters.Item(6)) = 0 Then TotalQty = rsreport("v145").Value
                    If Val(ReportFilters.Item(5)) = 6 And Val(ReportFilters.Item(6)) = 1 Then TotalQty = rsreport("v145").Value * (-1)
                    If Val(ReportFilters.Item(5)) = 7 And Val(ReportFilters.Item(6)) = 0 Then TotalQty = rsreport("v145").Value
                    If Val(ReportFilters.Item(5)) = 7 And Val(ReportFilters.Item(6)) = 1 Then TotalQty = rsreport("v145").Value * (-1)

                End If

                BodyStr(3) = FormatDecimal(TotalQty, 2)
                ' A blank footer slot counts as zero, and the running sum is rounded to two
                ' decimals again after each row.
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                Throw_Total_Footer(3) = FormatDecimal(CDbl(Throw_Total_Footer(3)) + TotalQty, 2)
                If Not IsDBNull(rsreport("unit").Value) Then BodyStr(4) = rsreport("unit").Value

                ' Price is the amount divided by the signed quantity, e.g. amount 250 with
                ' quantity -5 gives -50.00. A zero quantity shows 0.00 instead of dividing.
                If Not TotalQty = 0 Then
                    BodyStr(5) = FormatDecimal(CDbl(rsreport("v151").Value) / TotalQty, 2)
                Else
                    BodyStr(5) = FormatDecimal(0, 2)
                End If
                ' The amount is shown and totalled as stored, without the sign flip applied to the
                ' quantity.
                BodyStr(6) = FormatDecimal(CDbl(rsreport("v151").Value), 2)
                If Len(Trim(Throw_Total_Footer(6))) = 0 Then Throw_Total_Footer(6) = 0
                Throw_Total_Footer(6) = FormatDecimal(CDbl(Throw_Total_Footer(6)) + CDbl(rsreport("v151").Value), 2)

                Listm = New ListViewItem(BodyStr)
                ' The tag keeps vchcode, seriescode and vchtype joined by semicolons, so each row
                ' carries its voucher's identifiers.
                Listm.Tag = rsreport("vchcode").Value & ";" & rsreport("seriescode").Value & ";" & rsreport("vchtype").Value & ";"
                MastList.Items.Add(Listm)
                rsreport.MoveNext()
            End While
            rsreport.Close()
        End If
        ' Both branches end here; setting reportAbort True stops any loop still checking it, and
        ' DoEvents lets the form repaint with the bar hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub


End Class
