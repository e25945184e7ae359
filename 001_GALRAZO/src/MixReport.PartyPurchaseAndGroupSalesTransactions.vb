' Builds two ListView reports from voucher rows in tran2: a purchase analysis for one named party,
' filtered by item and MC choices, and a sale analysis for the party code held in v80. Each method
' reads its settings by position from ReportFilters, fills the header labels and builds one
' grouped SQL query. It then walks the ADODB recordset, adding one row per group and keeping
' running totals as strings in Throw_Total_Footer at the same indexes as the columns. Both methods
' share the module flags reportAbort and tmpentercnt: the row loop stops once reportAbort is True,
' and each method sets both flags to True and hides the progress bar on exit. When RefreshReport
' is checked and ReportReload is already True, neither method rebuilds the list.
Imports ADODB
Imports vb = Microsoft.VisualBasic
Imports System.Data.SQLite
Partial Public Class MixReport

    ''' <summary>
    ''' Fills MastList with purchase vouchers of types 2 and 10 for the party in ReportFilters(0).
    ''' Positions read: 1 item mode, with 2 group and 3 item or category name; 4 MC mode, with 5
    ''' group and 6 MC name; 7 and 8 period bounds; 10 quantity field; 12 "Y" for item detail rows.
    ''' ReportReload is set True when a build starts, so a later call with RefreshReport checked
    ''' keeps the current rows.
    ''' </summary>
    Public Sub loadPartyPurchaseTrans(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim GCn As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Const CompDate As String = CompanyDateTypeAD
        Dim PrgressBar_Value As Long


        ' A checked box together with an earlier build leaves the list untouched and only resets
        ' the flags and the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

        Else

        ReportReload = True

        LableHading.Text = "Purchase Analysis"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim whrcls As String = ""
        Dim tmpRset As ADODB.Recordset

        ' The period clause depends on the company date type: the CompanyDateTypeAD setting uses
        ' Period_check1, and any other setting uses Period_check_Vchnum, both given the bounds in
        ' filters 7 and 8.
        If Comp_CompanyDateType = CompDate Then
            whrcls = Period_check1(ReportFilters(7), ReportFilters(8))
        Else
            whrcls = Period_check_Vchnum(ReportFilters(7), ReportFilters(8))
        End If
        tmpRset = New ADODB.Recordset
        ' Column order must match the HD indexes filled in the loop: with detail these are 0 date,
        ' 1 voucher, 2 name, 3 alias, 4 qty, 5 unit and 6 amount.
        If ReportFilters(12) = "Y" Then

            MastList.Columns.Add("Date", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 320, HorizontalAlignment.Center)
            MastList.Columns.Add("Name", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Alias", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Amount", 190, HorizontalAlignment.Right)

        Else

            MastList.Columns.Add("Date", 340, HorizontalAlignment.Left)
            MastList.Columns.Add("Bill/Vch No", 450, HorizontalAlignment.Center)
            MastList.Columns.Add("Amount", 320, HorizontalAlignment.Right)
        End If
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim HD() As String

        Call WriteSearch_Log("PartyPurchaseTrans", MastList)

        Dim itm As ListViewItem
        Dim whr_qry, temp_str As String
        Dim tempMasterCode As Object

        ReDim HD(10)

        Call loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)


        If ReportFilters(1) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(3)

        ElseIf ReportFilters(1) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(2)

        ElseIf ReportFilters(1) = "ALL" Then
            Lbl_Header4.Text = "Item : " & "All Items "
        ElseIf ReportFilters(1) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters(3)
        End If
        If ReportFilters(4) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(6)

        ElseIf ReportFilters(4) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(5)
        ElseIf ReportFilters(4) = "ALL" Then
            Lbl_Header3.Text = "MC : " & "All MCs "
        End If

        ' Equal bounds give a single "As On" line, and different bounds give a From/To range.
        If ReportFilters(7) = ReportFilters(8) Then
            If Comp_CompanyDateType = CompDate Then
                Lbl_Header5.Text = "Report Date As On : " & ToDate(Format(CDate(Period_check(ReportFilters(7))), "dd-MMM-yyyy")) & " Month "

            Else
                Lbl_Header5.Text = "Report Date As On : " & Format(Period_check_InDateFromat(ReportFilters(7)), "dd-MM-yyyy") & " Month "
            End If
        Else

            If Comp_CompanyDateType = CompDate Then
                Lbl_Header5.Text = "Date From : " & ToDate(Format(CDate(Period_check(ReportFilters(7))), "dd-MMM-yyyy")) & " To : " & ToDate(Format(CDate(Period_check(ReportFilters(8))), "dd-MMM-yyyy"))
            Else
                Lbl_Header5.Text = "Date From : " & Format(Period_check_InDateFromat(ReportFilters(7)), "dd-MM-yyyy") & " To : " & Format(Period_check_InDateFromat(ReportFilters(8)), "dd-MM-yyyy")
            End If
        End If


        ' Amount is the sum of v151 per group. Voucher code, series code and type are selected so
        ' that each row can carry them in its Tag.
        whr_qry = " select vchcode ,vchno,dated , sum(v151) as amt ,vchtype,seriescode "
        If ReportFilters(12) = "Y" Then
            whr_qry &= " ,(select name from master1 where code = Mastercode1) as iname,(select Alias from master1 where code = Mastercode1)ianame "
        End If

        ' Filter 10 picks the quantity field: Main sums v145, Alternate v146 and Sub v147. Any
        ' other value adds no qty column to the select.
        If ReportFilters(10) = "Main" Then

            whr_qry &= " ,sum(v145) as qty "
        ElseIf ReportFilters(10) = "Alternate" Then

            whr_qry &= " ,sum(v146) as qty "
        ElseIf ReportFilters(10) = "Sub" Then

            whr_qry &= " ,sum(v147) as qty "
        End If

        whr_qry &= " from tran2  "

        whr_qry = whr_qry & " where vchtype in(2,10) and trantype=1 and " & whrcls & " "

        ' Keeps only vouchers whose tran1 row has v1 equal to a type 2 master matching the party
        ' by name or alias. Single quotes are doubled so that a name containing an apostrophe
        ' stays inside the SQL literal.
        whr_qry &= "  and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(0)), "'", "''") & "')) and vchtype in(2,10)  )  "


        If ReportFilters(1) = "ONE" Then

            whr_qry = whr_qry & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "') ) "

        ElseIf ReportFilters(1) = "GROUP" Then

            ' -1 is appended right after the list from get_MasterofGroup, so an empty result still
            ' yields the valid clause IN (-1).
            whr_qry = whr_qry & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & get_MasterofGroup(ReportFilters(2)) & "-1)) "

        ElseIf ReportFilters(1) = "ALL" Then
            whr_qry = whr_qry & ""
        ElseIf ReportFilters(1) = "SELECTED" Then
            ' TempSelectedItem is inserted as it stands, so it has to be a comma-separated list of
            ' item codes already.
            whr_qry = whr_qry & " and mastercode1 in (" & TempSelectedItem & ")  "
        ElseIf ReportFilters(1) = "CATEGORY" Then
            whr_qry = whr_qry & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(ReportFilters(3), 121, 0) & ")"
        End If

        ' Filter 4 limits mastercode2 to type 11 masters, either by one name or alias (filter 6)
        ' or by a group (filter 5) with the same -1 list ending. ALL, like any unmatched value,
        ' adds no condition.
        If ReportFilters(4) = "ONE" Then

            whr_qry = whr_qry & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(6)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(6)), "'", "''") & "') ) "

        ElseIf ReportFilters(4) = "GROUP" Then

            whr_qry = whr_qry & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & get_Cperparentgrp(ReportFilters(5)) & "-1)) "

        ElseIf ReportFilters(4) = "ALL" Then

            whr_qry = whr_qry & ""

        End If

        ' With item details, Mastercode1 is part of the grouping, so a voucher with several items
        ' gives one row per item. Without item details, each voucher gives one row with its full
        ' amount.
        whr_qry = whr_qry & " group by  vchcode,vchno,dated,vchtype,seriescode "
        If ReportFilters(12) = "Y" Then
            whr_qry = whr_qry & ",Mastercode1 "
        End If
        whr_qry = whr_qry & " order by dated,vchno,vchcode "

        whr_qry = whr_qry & " "

        tmpRset = GCn.RunSqlQueryReturn(whr_qry, 1)

        temp_str = ""
        tempMasterCode = 0


        ' The counter starts at 1 so that the bar reaches 100 on the last row, using RecordCount
        ' as the total. For example, 4 rows give 25, 50, 75 and 100.
        PrgressBar_Value = 1

        While tmpRset.EOF = False
            ' reportAbort is never cleared in this method, so the caller has to set it to False
            ' first; otherwise the loop exits before any row is added.
            If reportAbort = True Then
                Exit While
            End If
            PrgressBar.Value = (PrgressBar_Value / tmpRset.RecordCount) * 100
            PrgressBar_Value = PrgressBar_Value + 1
            ' HD is reused from row to row, and blanking slots 0 to 9 keeps the previous row's
            ' values out of columns that this branch does not write.
            HD(0) = ""
            HD(1) = ""
            HD(2) = ""
            HD(3) = ""
            HD(4) = ""
            HD(5) = ""
            HD(6) = ""
            HD(7) = ""
            HD(8) = ""
            HD(9) = ""


            If ReportFilters(12) = "Y" Then
                HD(0) = Format(tmpRset.Fields("dated").Value, "dd/MM/yyyy")
                HD(1) = Trim(tmpRset.Fields("vchno").Value)
                HD(2) = tmpRset.Fields("iname").Value
                HD(3) = tmpRset.Fields("ianame").Value

                HD(4) = NumDecimals(tmpRset.Fields("qty").Value, 2)
                ' A blank footer slot is seeded with 0 before adding, because adding a number to
                ' empty text would fail conversion. The running sum is passed through NumDecimals
                ' on every row.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = NumDecimals(Throw_Total_Footer(4) + tmpRset.Fields("qty").Value, 2)

                ' The unit column holds the fixed text "Unit " rather than a value from the query.
                HD(5) = "Unit "


                HD(6) = NumDecimals(tmpRset.Fields("amt").Value, 2)

                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                    Throw_Total_Footer(6) = 0
                End If
                Throw_Total_Footer(6) = NumDecimals(Throw_Total_Footer(6) + tmpRset.Fields("amt").Value, 2)

            Else


                ' Without detail, the amount goes to index 2 and its total to footer slot 2,
                ' matching the three-column layout.
                HD(0) = Format(tmpRset.Fields("dated").Value, "dd/MM/yyyy")
                HD(1) = Trim(tmpRset.Fields("vchno").Value)
                HD(2) = NumDecimals(tmpRset.Fields("amt").Value, 2)
                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                    Throw_Total_Footer(2) = 0
                End If
                Throw_Total_Footer(2) = NumDecimals(Throw_Total_Footer(2) + tmpRset.Fields("amt").Value, 2)

            End If

            itm = New ListViewItem(HD)
            ' The Tag joins voucher code, series code and voucher type with ";" plus a trailing
            ' ";", for example 105;3;2;.
            itm.Tag = tmpRset.Fields("vchcode").Value & ";" & tmpRset.Fields("seriescode").Value & ";" & tmpRset.Fields("vchtype").Value & ";"
            MastList.Items.Add(itm)

            tmpRset.MoveNext()
        End While

        End If

        ' Both paths end here, so the next run's loop will stop at once unless the caller clears
        ' reportAbort.
        tmpentercnt = True
        reportAbort = True

        PrgressBar.Visible = False

        System.Windows.Forms.Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Fills MastList with sale vouchers of types 9 and 3 for the party whose code is in
    ''' ReportFilters(4), over the period bounds in filters 0 and 1. Filter 2 equal to "Main" adds a
    ''' Unit column, and filter 3 equal to "Y" adds an Amount column, so the amount's index depends
    ''' on the unit choice.
    ''' </summary>
    Public Sub loadParty_GroupTransaction_Sales(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim GCn As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Const CompDate As String = CompanyDateTypeAD
        Dim PrgressBar_Value As Long


        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()

        Else

        ReportReload = True

        LableHading.Text = "Sale Analysis"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim whrcls As String = ""
        Dim tmpRset As ADODB.Recordset


        ' The period always goes through Period_check_Vchnum here, whatever the company date type.
        whrcls = Period_check_Vchnum(ReportFilters(0), ReportFilters(1))

        tmpRset = New ADODB.Recordset


        MastList.Columns.Add("Date", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No", 320, HorizontalAlignment.Center)
        MastList.Columns.Add("Qty.", 200, HorizontalAlignment.Right)
        If ReportFilters(2) = "Main" Then

            MastList.Columns.Add("Unit", 200, HorizontalAlignment.Left)
        End If


        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Amount", 190, HorizontalAlignment.Right)
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim HD() As String

        Call WriteSearch_Log("Party_GroupTransaction_Sales", MastList)

        Dim itm As ListViewItem
        Dim whr_qry, temp_str As String
        Dim tempMasterCode As Object

        ReDim HD(10)

        Call loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' pname and unit are names looked up in master1 from the codes in v80 and v4.
        whr_qry = " select vchcode ,vchno,dated , sum(v151) as amt ,v80,vchtype,seriescode,(select name from master1 as m where m.code=tran2.v80) as pname "
        ' Quantities are summed with their sign reversed, so a stored -5 is shown as 5. v145 is
        ' used whatever filter 2 holds.
        whr_qry &= " ,sum(v145 * -1 ) as qty "

        whr_qry &= "  ,(select name from master1 as m where m.code=tran2.v4) as unit"

        whr_qry &= " from tran2  "


        ' Val turns the party code text into a number, and text that does not start with digits
        ' gives 0, making the clause v80= 0.
        whr_qry = whr_qry & " where vchtype in(9,3) and trantype=1 " & " and v80= " & Val(ReportFilters(4)) & ""


        ' Grouping by v4 as well as by voucher gives one row for each unit code a voucher holds.
        whr_qry = whr_qry & " group by  vchcode,vchno,dated,vchtype,seriescode,v80,v4 "
        whr_qry = whr_qry & " order by dated,vchno,vchcode "

        whr_qry = whr_qry & " "

        tmpRset = GCn.RunSqlQueryReturn(whr_qry, 1)

        temp_str = ""
        tempMasterCode = 0


        PrgressBar_Value = 1

        While tmpRset.EOF = False
            If reportAbort = True Then
                Exit While
            End If
            PrgressBar.Value = (PrgressBar_Value / tmpRset.RecordCount) * 100
            PrgressBar_Value = PrgressBar_Value + 1
            HD(0) = ""
            HD(1) = ""
            HD(2) = ""
            HD(3) = ""
            HD(4) = ""
            HD(5) = ""
            HD(6) = ""
            HD(7) = ""
            HD(8) = ""
            HD(9) = ""

            ' The date display follows the company date type: ToDate for the AD setting and
            ' dd-MM-yyyy for any other.
            If Comp_CompanyDateType = CompDate Then
                HD(0) = ToDate(tmpRset.Fields("dated").Value)
            Else
                HD(0) = Format(tmpRset.Fields("dated").Value, "dd-MM-yyyy")
            End If

            HD(1) = Trim(tmpRset.Fields("vchno").Value)


            HD(2) = NumDecimals(tmpRset.Fields("qty").Value, 2)
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                Throw_Total_Footer(2) = 0
            End If
            Throw_Total_Footer(2) = NumDecimals(Throw_Total_Footer(2) + tmpRset.Fields("qty").Value, 2)

            If ReportFilters(2) = "Main" Then
                ' Appending an empty string turns a Null unit name into blank text.
                HD(3) = tmpRset.Fields("unit").Value & ""

            End If

            If ReportFilters(3) = "Y" Then
                ' The amount sits after the Unit column when that column exists. With Main it is
                ' index 4 (Date, Vch No, Qty., Unit, Amount), and otherwise index 3.
                Dim amtCol As Integer = 4
                If ReportFilters(2) <> "Main" Then
                    amtCol = 3
                End If

                ' Type 3 amounts are negated before display and totalling, so a sum of -250 is
                ' shown and added as 250.00. Type 9 amounts keep their sign.
                If tmpRset.Fields("vchtype").Value = 3 Then

                    HD(amtCol) = NumDecimals(tmpRset.Fields("amt").Value * -1, 2)

                    If Len(Trim(Throw_Total_Footer(amtCol))) = 0 Then
                        Throw_Total_Footer(amtCol) = 0
                    End If
                    Throw_Total_Footer(amtCol) = NumDecimals(Throw_Total_Footer(amtCol) + tmpRset.Fields("amt").Value * -1, 2)


                Else

                    HD(amtCol) = NumDecimals(tmpRset.Fields("amt").Value, 2)

                    If Len(Trim(Throw_Total_Footer(amtCol))) = 0 Then
                        Throw_Total_Footer(amtCol) = 0
                    End If
                    Throw_Total_Footer(amtCol) = NumDecimals(Throw_Total_Footer(amtCol) + tmpRset.Fields("amt").Value, 2)
                End If

            End If

            itm = New ListViewItem(HD)
            ' The Tag uses the same voucher code;series code;type; format as the purchase report.
            itm.Tag = tmpRset.Fields("vchcode").Value & ";" & tmpRset.Fields("seriescode").Value & ";" & tmpRset.Fields("vchtype").Value & ";"
            MastList.Items.Add(itm)

            tmpRset.MoveNext()
        End While

        End If

        ' The flags are set and the bar hidden on both paths, matching the end of the purchase
        ' report.
        tmpentercnt = True
        reportAbort = True

        PrgressBar.Visible = False

        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
