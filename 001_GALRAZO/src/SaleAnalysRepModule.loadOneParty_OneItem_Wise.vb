' Builds a sale analysis list for one party and one item, with one row per voucher and columns for
' quantity, optional prices, optional alt and sub quantities, and amount, while adding running
' totals into Throw_Total_Footer. ReportFilters is read by index: 0 is the party, 1 the item, 2
' the MC mode, 3 the MC group, 4 the single MC, 5 and 6 the date range, and 7, 8 and 9 are "Y"
' flags for price, alt and sub columns. The columns are added in a fixed order, and the row loop
' fills MyArr and the footer totals in that same order through the running index mycnt. A second
' call while RefreshReport is checked returns at once, and AppGlobals.reportAbort can stop the row
' loop part way.
Partial Public Class SaleAnalysRepModule

    Public Sub loadOneParty_OneItem_Wise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Const BSDate As String = CompanyDateTypeAD

        ' ReportReload is set to True further down on every full run, so with the box checked each
        ' later call only raises the abort flags, hides the progress bar and leaves the current
        ' list as it is.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Sale Analysis"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        '''''''''''' Header Ans Footer '''''''''''
        Call GenericHederFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ''''' For Adding Columns ''''''''''''''''''
        MastList.Columns.Add("Vch No.", 222, HorizontalAlignment.Right)
        MastList.Columns.Add("Dated", 222, HorizontalAlignment.Center)
        MastList.Columns.Add("Qty", 222, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 222, HorizontalAlignment.Left)
        ' The optional columns are added in the same order the loop fills them. For example, with
        ' flags 7 and 9 set to "Y" and 8 not set, Price is column 4, Sub Qty 5, Sub Unit 6, Sub
        ' Price 7 and Amount 8.
        If ReportFilters(7) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Alt Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Alt Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters(7) = "Y" And ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Alt Price", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("Sub Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 60, HorizontalAlignment.Left)
        End If
        If ReportFilters(7) = "Y" And ReportFilters(9) = "Y" Then
            MastList.Columns.Add("Sub Price", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Amount", 222, HorizontalAlignment.Right)


        ' Put the items in a ListView control.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call AddHeader("OnePartyOneItem", MastList)

        ' With every flag set there are 12 columns, indexes 0 to 11, so index 12 always stays
        ' blank.
        Dim MyArr(12) As String
        Call GenericHederFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim lsvItem As ListViewItem
        Dim Amount As Double
        Dim Qty As Double
        Dim mycnt As Integer
        Lbl_Header2.Text = "Party Name : " & ReportFilters(0)
        Lbl_Header4.Text = "Item Name : " & ReportFilters(1)
        ' The BS branch converts dates with AD2BS; otherwise they are shown as dd-MM-yyyy. Rows
        ' below use the same rule.
        If AppGlobals.Comp_CompanyDateType = BSDate Then
            Lbl_Header5.Text = "From : " & AD2BS(CDate(ReportFilters(5))) & " To : " & AD2BS(CDate(ReportFilters(6)))
        Else : Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy")
        End If

        ' The mode in ReportFilters(2) picks the header text here and the mastercode2 clause in
        ' the query. "ALL" adds no clause, so no MC filtering is applied.
        If ReportFilters(2) = "ONE" Then
            Lbl_Header3.Text = "MC : " & ReportFilters(4)
        ElseIf ReportFilters(2) = "ALL" Then
            Lbl_Header3.Text = "MC : All "
        ElseIf ReportFilters(2) = "GROUP" Then
            Lbl_Header3.Text = "MC Group- " & ReportFilters(3)
        ElseIf ReportFilters(2) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected"
        End If

        ' Each result row sums the tran2 lines of one voucher. Unit names are looked up in
        ' master1: the main unit from the line's v4, and the alt and sub units from the item's v4
        ' and v8.
        Dim Target_Query As String = " select vchcode , vchno,dated, sum(v145) as qty , sum(v146) as altqty , sum(v147) as subqty , sum(v151) as amt , seriescode,vchtype,"
        Target_Query += " (select name from master1 where code=tran2.v4) as mainunit   ,"

        Target_Query += "  (select name from master1 where code in  (select v4 from master1 where code=tran2.mastercode1)) as altunit   ,"

        Target_Query += "  (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1)) as subunit   "

        Target_Query += "   from tran2 where "

        ' Single quotes are doubled so a name containing an apostrophe stays a literal. Appending
        ' "" turns a Nothing filter value into an empty string. Both party and item match on
        ' either name or alias.
        Target_Query += " vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(0) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(0) & "", "'", "''") & "')) and vchtype=9  )  and "
        Target_Query += " mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(1) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(1) & "", "'", "''") & "') ) and "
        If ReportFilters(2) = "ONE" Then Target_Query += "   mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(4) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(4) & "", "'", "''") & "') ) and  "
        If ReportFilters(2) = "GROUP" Then
            Target_Query += "  mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & ConvertToOREquallist$(ReportFilters(3)) & "-1)) and   "
        ElseIf ReportFilters(2) = "SELECTED" Then
            ' AppGlobals.TempSelectedMC is inserted as it is, so it must already be a
            ' comma-separated list of codes.
            Target_Query += "  mastercode2 in (" & AppGlobals.TempSelectedMC & ") and "
        End If
        Target_Query += "  trantype=1  and vchtype in (9,3) "

        ' Both date bounds are inclusive.
        Target_Query += "  and dated >= " & Add_Date_Quote$(CDate(ReportFilters(5)), 0, False) & " and dated <= " & Add_Date_Quote$(CDate(ReportFilters(6)), 0, False)
        ' v4 and mastercode1 are in the group list, so one voucher can yield more than one row
        ' when its lines differ in those columns.
        Target_Query += "  group by vchcode ,vchno,v4,mastercode1,dated, seriescode,vchtype"
        Dim MyTableS As New ADODB.Recordset
        MyTableS = QueryExecutor.RunSqlQueryReturn(Target_Query, 1)
        Dim DnCnNo As String = ""
        ' ProgressCount is not declared in this method. With 4 records the bar shows 25, 50, 75
        ' and then 100.
        ProgressCount = 1
        Do While Not MyTableS.EOF
            ' Exiting here skips the cleanup after the loop, so rows added so far stay in the list
            ' and the progress bar stays visible.
            If AppGlobals.reportAbort = True Then Exit Sub
            PrgressBar.Value = (ProgressCount / MyTableS.RecordCount) * 100
            ProgressCount = ProgressCount + 1

            ' MyArr is reused for every row, so every slot is cleared before a new row is filled.
            MyArr(0) = ""
            MyArr(1) = ""
            MyArr(2) = ""
            MyArr(3) = ""
            MyArr(4) = ""
            MyArr(5) = ""
            MyArr(6) = ""
            MyArr(7) = ""
            MyArr(8) = ""
            MyArr(9) = ""
            MyArr(10) = ""
            MyArr(11) = ""
            MyArr(12) = ""
            Amount = 0
            Qty = 0
            ' Qty is always the negated stored sum, and Amount is negated only when vchtype is not
            ' 9. For example, a vchtype 3 row with qty 4 and amt -200 shows Qty -4 and Amount 200.
            If MyTableS.Fields("vchtype").Value = 9 Then
                Amount = MyTableS.Fields("amt").Value
                Qty = MyTableS.Fields("qty").Value * (-1)
            Else
                Amount = MyTableS.Fields("amt").Value * (-1)
                Qty = MyTableS.Fields("qty").Value * (-1)
            End If
            MyArr(0) = Trim(MyTableS.Fields("vchno").Value)
            If AppGlobals.Comp_CompanyDateType = BSDate Then
                MyArr(1) = AD2BS(CDate(MyTableS.Fields("dated").Value))
            Else : MyArr(1) = Format(MyTableS.Fields("dated").Value, "dd-MM-yyyy")
            End If

            MyArr(2) = FormatDecimal(Qty, 2)
            ' Footer totals are strings at the same index as their column. A blank slot counts as
            ' 0, and the total is rounded to 2 decimals after each addition.
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
            Throw_Total_Footer(2) = FormatDecimal(CDbl(Throw_Total_Footer(2)) + Qty, 2)

            MyArr(3) = MyTableS.Fields("mainunit").Value
            ' mycnt is the next free column index. After the optional blocks it lands on the
            ' Amount column.
            mycnt = 4

            If ReportFilters(7) = "Y" Then
                ' Example for vchtype 9 with stored qty -10 and amt 500: Qty is 10, so the cell
                ' shows 50. Price is a Double, so the quotient keeps its fraction, e.g. 250 / 3
                ' shows 83.33.
                Dim Price As Double = (Amount / Qty)
                MyArr(mycnt) = FormatDecimal(Price, 2)
                mycnt = mycnt + 1
            End If
            If ReportFilters(8) = "Y" Then
                ' Alt quantity is negated like Qty and totalled in the footer slot of its own
                ' column.
                MyArr(mycnt) = FormatDecimal(MyTableS.Fields("altqty").Value * (-1), 2)
                If Len(Trim(Throw_Total_Footer(mycnt))) = 0 Then Throw_Total_Footer(mycnt) = 0
                Throw_Total_Footer(mycnt) = FormatDecimal(CDbl(Throw_Total_Footer(mycnt)) + MyTableS.Fields("altqty").Value * (-1), 2)
                mycnt = mycnt + 1
                ' A unit with no matching name comes back as DBNull and is shown blank.
                MyArr(mycnt) = If(IsDBNull(MyTableS.Fields("altunit").Value), "", CStr(MyTableS.Fields("altunit").Value))
                mycnt = mycnt + 1
            End If
            If ReportFilters(7) = "Y" And ReportFilters(8) = "Y" Then
                ' The division uses the raw altqty, and the result is then negated. This gives the
                ' same value as dividing by the negated quantity: amt 500 with altqty -5 gives
                ' -100, which is shown as 100.
                Dim Price As Double = (Amount / MyTableS.Fields("altqty").Value)
                MyArr(mycnt) = FormatDecimal(Price * -1, 2)
                mycnt = mycnt + 1
            End If
            If ReportFilters(9) = "Y" Then
                MyArr(mycnt) = FormatDecimal(MyTableS.Fields("subqty").Value * (-1), 2)
                If Len(Trim(Throw_Total_Footer(mycnt))) = 0 Then Throw_Total_Footer(mycnt) = 0
                Throw_Total_Footer(mycnt) = FormatDecimal(CDbl(Throw_Total_Footer(mycnt)) + MyTableS.Fields("subqty").Value * (-1), 2)
                mycnt = mycnt + 1
                MyArr(mycnt) = If(IsDBNull(MyTableS.Fields("subunit").Value), "", CStr(MyTableS.Fields("subunit").Value))
                mycnt = mycnt + 1
            End If
            If ReportFilters(7) = "Y" And ReportFilters(9) = "Y" Then
                ' Sub price follows the same rule as alt price, using subqty.
                Dim Price As Double = (Amount / MyTableS.Fields("subqty").Value)
                MyArr(mycnt) = FormatDecimal(Price * -1, 2)
                mycnt = mycnt + 1
            End If

            ' Amount is always the last column, so its footer slot is whatever index mycnt
            ' reached.
            MyArr(mycnt) = FormatDecimal(Amount, 2)
            If Len(Trim(Throw_Total_Footer(mycnt))) = 0 Then Throw_Total_Footer(mycnt) = 0
            Throw_Total_Footer(mycnt) = FormatDecimal(CDbl(Throw_Total_Footer(mycnt)) + Amount, 2)
            lsvItem = New ListViewItem(MyArr)
            ' The tag packs vchcode, seriescode and vchtype with a trailing semicolon, so
            ' splitting it on ';' gives those three values and an empty fourth.
            lsvItem.Tag = MyTableS.Fields("vchcode").Value & ";" & MyTableS.Fields("seriescode").Value & ";" & MyTableS.Fields("vchtype").Value & ";"
            MastList.Items.Add(lsvItem)
            MyTableS.MoveNext()
        Loop
        ' Same end state as the early return at the top: both flags are raised and the progress
        ' bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()


    End Sub


End Class
