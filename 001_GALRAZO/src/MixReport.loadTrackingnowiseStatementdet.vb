' Builds a tracking-number statement in a ListView. Each generating voucher line (method 1) that
' matches the tracking ID, item, process and date range is listed, followed by its adjusting lines
' (method 2) that share its refcode. The adjusting lines are coloured and carry a running pending
' balance. Filter 7 and the inventory settings choose the main, alternate and sub unit column
' groups, and the same three flags then decide which groups each row fills. Throw_Total_Footer
' gathers per-column totals indexed exactly like the row cells, and the shared reportAbort and
' tmpentercnt flags are set True when loading ends.
Imports GALRAZO.CtlMain
Imports GALRAZO.GlobFunctions
Imports GALRAZO.ModuleFunctions
Imports GALRAZO.GlobPicConv
Imports GALRAZO.GlobDocFun
Imports GALRAZO.GlobCryRep
Imports GALRAZO.RepStrDef
Imports GALRAZO.EnumYesNo
Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the tracking ID, 1 the item code, 2 the process code
    ''' and 3 the code matched against v5. 4 and 5 are the from and to dates, 7 the unit mode, 8
    ''' ("Y") switches on the mccode condition and 9 supplies its code.
    ''' </summary>
    Public Sub loadTrackingnowiseStatementdet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                         ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Comparing Comp_CompanyDateType with this constant picks MyDateFormat for the header and
        ' rows; any other value formats dates as dd-MM-yyyy.
        Const CR_Book As String = CompanyDateTypeAD
        ' Only the AltUnit and SubUnit flags are used, and only in "Both" mode.
        Dim cmpy As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim rs As ADODB.Recordset
        ' A second call made while the refresh box is checked, after an earlier load set
        ' ReportReload, ends here without rebuilding the list, and leaves the same end flags a
        ' full load sets.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so setting it here arms the early exit above for the caller's
        ' next call.
        ReportReload = True

        LableHading.Text = "Tracking No. wise Statement Details"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The loops below add into the existing entries of Throw_Total_Footer, so the totals build
        ' on whatever this call leaves there.
        FormatStrFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim MainVar As Boolean = False : Dim AltVar As Boolean = False : Dim SubVar As Boolean = False : Dim BatchVar As Boolean = False

        ' These four fixed columns fill cells 0-3, so the first unit group always starts at cell
        ' 4, matching j after the Ref. No. cell.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)                    'Date
        MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Left)            'VchNo
        MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)                     'Voucher Name
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)            'RefNo

        ' "All" shows all three unit groups whatever the company settings are.
        If ReportFilters(7) = "All" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            MainVar = True
            AltVar = True
            SubVar = True
        ElseIf ReportFilters(7) = "Both" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)                     'Unit
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)           'Qty
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)           'Qty
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)           'Qty
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)        'Balance Qty
            MainVar = True
            If cmpy.AltUnit = True Then
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)                    'AltUnit
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)           'AltQty
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)           'Qty
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)           'Qty
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)          'AltBalQty
                AltVar = True
            End If
            If cmpy.SubUnit = True Then
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)                   'SubUnit
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)        'SubQty
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)           'Qty
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)           'Qty
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
                SubVar = True
            End If
        Else
            ' A single group is headed just "Unit"; which quantity fills it is chosen by the
            ' checks below. If filter 7 is none of Main, Alternate or Sub, no flag is set and rows
            ' fill only the first four cells.
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)                     'Unit
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)           'Qty
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)           'Qty
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)           'Qty
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)        'Balance Qty
        End If

        ' The three flags, not the column headers, drive which cells each row fills, so they must
        ' agree with the groups added above.
        If ReportFilters(7) = "Main" Then MainVar = True
        If ReportFilters(7) = "Alternate" Then AltVar = True
        If ReportFilters(7) = "Sub" Then SubVar = True
        Call loadLadgerHeadings("TrackingnowiseStatementdet", MastList)

        If Comp_CompanyDateType = CR_Book Then
            Lbl_Header2.Text = "Date From : " & MyDateFormat(ReportFilters(4)) & " To : " & MyDateFormat(ReportFilters(5))
        Else
            Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        Lbl_Header3.Text = "Tracking ID : " & ReportFilters(0)
        Lbl_Header4.Text = "Item Name : " & MasterCode2Name(ReportFilters(1))
        Lbl_Header5.Text = "Process Name : " & MasterCode2Name(ReportFilters(2))

        ' 41 slots are more than the widest layout needs (4 + 3×5 = 19 cells). The whole array
        ' goes into each ListViewItem, so the unused empty strings become extra subitems.
        Dim MyEntries(40) As String
        Dim mylistitem As ListViewItem

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Dim MySqlQuery As String
        ' The unit-name subqueries read the item master's v1, v4 and v8 codes and look up their
        ' names, so they return the same value on every row.
        MySqlQuery = "select refcode,dated,vchcode,vchno,refno,vchtype,v6,mainqty,AltQty,SubQty "
        MySqlQuery += ",(select seriescode from tran1 where vchcode=vchitemref.vchcode) as Series"
        MySqlQuery += ",(select m.name from master1 as m where m.code in (select v1 from master1 where code=" & CLng(ReportFilters(1)) & ")) as MainUnit "
        MySqlQuery += ",(select m.name from master1 as m where m.code in (select v4 from master1 where code=" & CLng(ReportFilters(1)) & ")) as AltUnit "
        MySqlQuery += ",(select m.name from master1 as m where m.code in (select v8 from master1 where code=" & CLng(ReportFilters(1)) & ")) as SubUnit "
        ' Single quotes in the tracking ID are doubled for the SQL literal; CLng makes a
        ' non-numeric code filter throw before any query runs.
        MySqlQuery += " from vchitemref where t3<>'1' and method=1 and t1='" & Replace(CStr(ReportFilters(0)), "'", "''") & "' and itemcode=" & CLng(ReportFilters(1)) & ""
        MySqlQuery += " and v4=" & CLng(ReportFilters(2)) & " and v5=" & CLng(ReportFilters(3)) & " "
        ' Both date bounds are inclusive and are passed through LeadZeroYear into the form
        ' compared with dated.
        MySqlQuery += "  and dated >= " & LeadZeroYear(CDate(ReportFilters(4)), 0, False) & ""
        MySqlQuery += "  and dated <= " & LeadZeroYear(CDate(ReportFilters(5)), 0, False) & ""
        MySqlQuery += "  "
        If ReportFilters(8) = "Y" Then MySqlQuery += " and mccode = " & CLng(ReportFilters(9)) & ""

        rs = New ADODB.Recordset
        ' The recordset created above is replaced by the one this call returns.
        rs = RunSqlQueryReturn(MySqlQuery, 1)

        Dim j As Integer = 0
        Dim Count As Integer = 1
        ' reportAbort is never cleared in this method, so if it is already True on entry, no rows
        ' are added.
        Do While Not rs.EOF()
            If reportAbort = True Then Exit Do
            ' Count starts at 1, so with 4 rows the bar shows 25, 50, 75 and then 100.
            PrgressBar.Value = ((Count / rs.RecordCount()) * 100)
            Count += 1

            ' The buffer is reused for every row, so it is blanked first to keep cells from the
            ' previous row out of this one.
            For CLL As Integer = 0 To 39
                MyEntries(CLL) = ""
            Next

            j = 0
            If Comp_CompanyDateType = CR_Book Then
                MyEntries(j) = MyDateFormat(rs.Fields("dated").Value)
            Else
                MyEntries(j) = Format(rs.Fields("dated").Value, "dd-MM-yyyy")
            End If

            j += 1
            MyEntries(j) = Trim(rs.Fields("vchno").Value)
            j += 1
            MyEntries(j) = Vchtype2ShortName(rs.Fields("vchtype").Value)
            j += 1
            MyEntries(j) = rs.Fields("refno").Value

            j += 1

            ' These seed the running pending balance that the adjusting rows below extend.
            Dim tmpMainQty As Double = 0.0 : Dim tmpAltQty As Double = 0.0 : Dim tmpSubQty As Double = 0.0

            If MainVar = True Then
                MyEntries(j) = rs.Fields("MainUnit").Value
                j += 1
                ' The generating quantity is kept whichever column it is shown in, because it is
                ' the starting balance for this refcode's adjusting rows.
                tmpMainQty = rs.Fields("mainqty").Value
                ' With v6 = 1 the quantity goes in the Generated cell; otherwise it goes one cell
                ' later, in Consumed. For example, with the main group at cell 4, a quantity of
                ' 100 lands in cell 5 (or 6), and the footer entry with the same index adds 100.
                If rs.Fields("v6").Value = 1 Then
                    MyEntries(j) = Format(CDbl(rs.Fields("mainqty").Value), "0.00")
                    ' A blank total is first set to "0", because CDbl of an empty string throws.
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mainqty").Value), "0.00")
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                Else
                    MyEntries(j) = ""
                    j += 1
                    MyEntries(j) = Format(CDbl(rs.Fields("mainqty").Value), "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("mainqty").Value), "0.00")
                    j += 1
                End If
                ' Adjusted and Pending stay blank on the generating row; these columns are filled
                ' only by adjusting rows.
                MyEntries(j) = "" 'Adjusted Qty
                j += 1
                MyEntries(j) = "" 'Pending Qty
                j += 1
            End If

            If AltVar = True Then
                ' An item whose master has no matching alternate unit gives DBNull here, which is
                ' shown as an empty cell.
                MyEntries(j) = If(IsDBNull(rs.Fields("AltUnit").Value), "", rs.Fields("AltUnit").Value)
                j += 1
                tmpAltQty = rs.Fields("AltQty").Value
                If rs.Fields("v6").Value = 1 Then
                    MyEntries(j) = Format(CDbl(rs.Fields("AltQty").Value), "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("AltQty").Value), "0.00")
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                Else
                    MyEntries(j) = ""
                    j += 1
                    MyEntries(j) = Format(CDbl(rs.Fields("AltQty").Value), "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("AltQty").Value), "0.00")
                    j += 1
                End If
                MyEntries(j) = "" 'Adjusted Qty
                j += 1
                MyEntries(j) = "" 'Pending Qty
                j += 1
            End If

            ' The sub-unit group follows the same layout and totals rules as the main and
            ' alternate groups above.
            If SubVar = True Then
                MyEntries(j) = If(IsDBNull(rs.Fields("SubUnit").Value), "", rs.Fields("SubUnit").Value)
                j += 1
                tmpSubQty = rs.Fields("SubQty").Value
                If rs.Fields("v6").Value = 1 Then
                    MyEntries(j) = Format(CDbl(rs.Fields("SubQty").Value), "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("SubQty").Value), "0.00")
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                Else
                    MyEntries(j) = ""
                    j += 1
                    MyEntries(j) = Format(CDbl(rs.Fields("SubQty").Value), "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("SubQty").Value), "0.00")
                    j += 1
                End If
                MyEntries(j) = "" 'Adjusted Qty
                j += 1
                MyEntries(j) = "" 'Pending Qty
                j += 1
            End If

            mylistitem = New ListViewItem(MyEntries)
            ' The tag holds vchcode, series and vchtype, separated by semicolons with a trailing
            ' one.
            mylistitem.Tag = rs.Fields("vchcode").Value & ";" & rs.Fields("Series").Value & ";" & rs.Fields("vchtype").Value & ";"
            MastList.Items.Add(mylistitem)


            Dim MySqlQuery1 As String
            ' This inner query takes every method-2 line with the same refcode. The tracking ID,
            ' date range, process and mccode conditions do not apply to it.
            MySqlQuery1 = "select refcode,dated,vchcode,vchno,refno,vchtype,v6,mainqty,AltQty,SubQty "
            MySqlQuery1 += ",(select seriescode from tran1 where vchcode=vchitemref.vchcode) as Series"
            MySqlQuery1 += ",(select m.name from master1 as m where m.code in (select v1 from master1 where code=" & CLng(ReportFilters(1)) & ")) as MainUnit "
            MySqlQuery1 += ",(select m.name from master1 as m where m.code in (select v4 from master1 where code=" & CLng(ReportFilters(1)) & ")) as AltUnit "
            MySqlQuery1 += ",(select m.name from master1 as m where m.code in (select v8 from master1 where code=" & CLng(ReportFilters(1)) & ")) as SubUnit "
            MySqlQuery1 += " from vchitemref where t3<>'1' and method=2 and refcode=" & rs.Fields("refcode").Value & " "

            Dim rs1 As New ADODB.Recordset
            rs1 = RunSqlQueryReturn(MySqlQuery1, 1)

            ' There is no reportAbort check inside this loop, and the query has no ORDER BY, so
            ' the running balance follows the order in which the rows come back.
            Do While Not rs1.EOF = True

                For CLL As Integer = 0 To 39 : MyEntries(CLL) = "" : Next
                ' Each adjusting row is laid out from cell 0 again, so its cells line up with the
                ' same footer indices as the generating row.
                j = 0
                If Comp_CompanyDateType = CR_Book Then
                    MyEntries(j) = MyDateFormat(rs1.Fields("dated").Value)
                Else
                    MyEntries(j) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                End If

                j += 1
                MyEntries(j) = Trim(rs1.Fields("vchno").Value)
                j += 1
                MyEntries(j) = Vchtype2ShortName(rs1.Fields("vchtype").Value)
                j += 1
                MyEntries(j) = rs1.Fields("refno").Value
                j += 1

                ' On an adjusting row the Generated and Consumed cells stay blank, and only
                ' Adjusted and Pending are filled.
                If MainVar = True Then
                    MyEntries(j) = rs1.Fields("MainUnit").Value
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                    ' The sign is flipped for display. A stored -30 shows as 30.00 and adds 30 to
                    ' this column's total.
                    MyEntries(j) = Format(CDbl(rs1.Fields("mainqty").Value * -1), "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs1.Fields("mainqty").Value * -1), "0.00")
                    j += 1
                    ' Pending is a running balance: the generating quantity plus this and the
                    ' earlier consuming rows' quantities. E.g. generated 100 with
                    ' consuming rows of -30 and -20 shows pending 70.00 and then 50.00.
                    tmpMainQty = tmpMainQty + CDbl(rs1.Fields("mainqty").Value)
                    MyEntries(j) = Format(tmpMainQty, "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    ' The Pending total adds each row's running balance, not only the last one.
                    ' With the balances 70 and 50 from the example above, it grows by 120.
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + tmpMainQty, "0.00")
                    j += 1
                End If

                If AltVar = True Then
                    ' The unit name is taken from the outer generating row; both queries compute
                    ' it from the same item code, so it matches.
                    MyEntries(j) = If(IsDBNull(rs.Fields("AltUnit").Value), "", rs.Fields("AltUnit").Value)
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                    MyEntries(j) = Format(CDbl(rs1.Fields("AltQty").Value * -1), "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs1.Fields("AltQty").Value * -1), "0.00")
                    j += 1
                    ' The alternate running balance grows from the generating row's AltQty in the
                    ' same way as the main one.
                    tmpAltQty = tmpAltQty + CDbl(rs1.Fields("AltQty").Value)
                    MyEntries(j) = Format(tmpAltQty, "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + tmpAltQty, "0.00")
                    j += 1
                End If

                If SubVar = True Then
                    MyEntries(j) = If(IsDBNull(rs.Fields("SubUnit").Value), "", rs.Fields("SubUnit").Value)
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                    MyEntries(j) = ""
                    j += 1
                    MyEntries(j) = Format(CDbl(rs1.Fields("SubQty").Value * -1), "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + CDbl(rs1.Fields("SubQty").Value * -1), "0.00")
                    j += 1
                    ' The sub-unit balance works the same way, starting from the generating row's
                    ' SubQty.
                    tmpSubQty = tmpSubQty + CDbl(rs1.Fields("SubQty").Value)
                    MyEntries(j) = Format(tmpSubQty, "0.00")
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = CStr(0)
                    Throw_Total_Footer(j) = Format(CDbl(Throw_Total_Footer(j)) + tmpSubQty, "0.00")
                    j += 1
                End If
                mylistitem = New ListViewItem(MyEntries)
                ' The colour sets adjusting rows apart from the generating row they follow.
                mylistitem.ForeColor = Color.Chocolate
                mylistitem.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("Series").Value & ";" & rs1.Fields("vchtype").Value & ";"
                MastList.Items.Add(mylistitem)

                rs1.MoveNext()
            Loop
            ' Each inner recordset is closed before the outer one moves on, so only one is open
            ' per generating row.
            rs1.Close()
            rs.MoveNext()
        Loop
        rs.Close()
        ' These end-of-load flags match the early-exit path. reportAbort stays True, so the caller
        ' must reset it before the next load or the row loop will stop at once.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
