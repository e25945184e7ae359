' Builds the tracking-number statement report in a ListView. It shows one row per parent voucher
' line (method 1) matching a tracking ID, item, process and date range, and each parent is
' followed by its adjustment lines (method 2) in a different colour. Columns are laid out first
' from the unit filter, and the same three flags then decide which unit groups each row fills,
' which keeps header and cells aligned by position. Per-column totals build up in
' Throw_Total_Footer, at the same index as the cell. TrackingSqlNumber turns codes into digit
' strings before they are joined into the SQL text.
Imports ADODB
Imports System.Globalization

Partial Public Class MixReport

    ''' <summary>
    ''' Filters are read by position from ReportFilters: 0 tracking ID, 1 item code, 2 process code,
    ''' 3 the value matched to v5, 4 and 5 the date range, 7 the unit mode, 8 and 9 the optional
    ''' mccode filter, and 11 to 15 Para1 to Para5. AppGlobals.reportAbort must be False on entry,
    ''' or the row loop stops before the first row.
    ''' </summary>
    Sub loadTrackingnowiseStatementParadet(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const agAD As String = CompanyDateTypeAD
        ' Counts parent rows read so far and drives the progress bar.
        Dim lastJobProgDisplay As Long
        Dim rsCompany As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        ' After a full load, a later call with RefreshReport ticked only resets the busy flags and
        ' hides the bar, and the list keeps its earlier rows. Every full load sets ReportReload to
        ' True below, so the caller must reset it to force a rebuild.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ReportReload = True
        LableHading.Text = "Tracking No. wise Statement Details"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Label_Header(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' These flags decide which unit groups each row fills. They must agree with the column
        ' groups added below, because cells are written by position and not by column name.
        Dim MainUnitFlg As Boolean = False
        Dim AltUnitFlg As Boolean = False
        Dim SubUnitFlg As Boolean = False
        Dim NoUnitFlg As Boolean = False
        ' The four voucher columns take cell positions 0 to 3. Each unit group after them takes
        ' five positions: unit name, Generated, Consumed, Adjusted and Pending.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 80, HorizontalAlignment.Left)

        MastList.Columns.Add("Vch. Type", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)

        ' "All" adds the three groups whatever the inventory settings say, so the cells run to
        ' position 18.
        If ReportFilters.Item(7) = "All" Then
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
            MainUnitFlg = True
            AltUnitFlg = True
            SubUnitFlg = True
        ElseIf ReportFilters.Item(7) = "Both" Then
            MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            MainUnitFlg = True
            If InventorySettings.AltUnit Then
                MastList.Columns.Add("Alt Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                AltUnitFlg = True
            End If
            If InventorySettings.SubUnit Then
                MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

                SubUnitFlg = True
            End If
        Else
            ' Any other mode gets one five-column group labelled Unit, and the checks below pick
            ' which quantity fills it. A mode other than Main, Alternate or Sub sets no flag, so
            ' its rows fill only the first four cells.
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Generated Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Consumed Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Adjusted Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

        End If
        ' Each single-unit mode sets exactly one flag, so the lone Unit group receives main,
        ' alternate or sub quantities at positions 4 to 8.
        If ReportFilters.Item(7) = "Main" Then
            MainUnitFlg = True
        End If

        If ReportFilters.Item(7) = "Alternate" Then
            AltUnitFlg = True
        End If

        If ReportFilters.Item(7) = "Sub" Then
            SubUnitFlg = True
        End If

        Call MasterSearchingList("TrackingnowiseStatementParadet", MastList)

        If AppGlobals.Comp_CompanyDateType = agAD Then
            Lbl_Header2.Text = "Date From : " & agAD2Date(ReportFilters.Item(4)) & " To : " & agAD2Date(ReportFilters.Item(5))
        Else
            Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
        End If
        Lbl_Header3.Text = "Tracking ID : " & ReportFilters.Item(0)
        Lbl_Header4.Text = "Item Name : " & MasterData.MasterCode2Name(ReportFilters.Item(1))
        Lbl_Header5.Text = "Process Name : " & MasterData.MasterCode2Name(ReportFilters.Item(2))
        ' The same array is reused for every row, and cells past the last written position are
        ' left empty.
        Dim arr(40) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim ListItem As ListViewItem

        ' The item code is converted once and reused in the parent query and in every child query
        ' built inside the loop.
        Dim ItemCodeSql As String = TrackingSqlNumber(ReportFilters.Item(1))
        ' The unit-name columns come from subqueries on the item's master1 record (v1 main, v4
        ' alternate, v8 sub), so they hold the same names on every row. Series is read from tran1
        ' for the row's own voucher.
        Dim Sql As String = "select refcode,dated,vchcode,vchno,refno,vchtype,v6,mainqty,AltQty,SubQty "
        Sql = Sql & ",(select seriescode from tran1 where vchcode=vchitemref.vchcode) as Series"
        Sql = Sql & ",(select m.name from master1 as m where m.code in (select v1 from master1 where code=" & ItemCodeSql & ")) as MainUnit "
        Sql = Sql & ",(select m.name from master1 as m where m.code in (select v4 from master1 where code=" & ItemCodeSql & ")) as AltUnit "
        Sql = Sql & ",(select m.name from master1 as m where m.code in (select v8 from master1 where code=" & ItemCodeSql & ")) as SubUnit "
        ' Rows with t3 equal to '1' are excluded, and method 1 selects the parent lines. Text
        ' filters have each single quote doubled, so AB'C is sent as 'AB''C', and appending ""
        ' turns Nothing into an empty string.
        Sql = Sql & " from vchitemref where t3<>'1' and  method=1 and t1='" & Replace(ReportFilters.Item(0) & "", "'", "''") & "' and itemcode=" & ItemCodeSql & ""
        Sql = Sql & " and v4=" & TrackingSqlNumber(ReportFilters.Item(2)) & " and v5=" & TrackingSqlNumber(ReportFilters.Item(3)) & " "
        ' Both ends of the date range are inclusive.
        Sql = Sql & "  and dated >= " & ConvertDateForSql(CDate(ReportFilters.Item(4)), 0, False) & ""
        Sql = Sql & "  and dated <= " & ConvertDateForSql(CDate(ReportFilters.Item(5)), 0, False) & "  "
        ' All five Para values must match exactly as text for a row to be included.
        Sql = Sql & " and Para1='" & Replace(ReportFilters(11) & "", "'", "''") & "' and Para2='" & Replace(ReportFilters(12) & "", "'", "''") & "' and Para3='" & Replace(ReportFilters(13) & "", "'", "''") & "' and Para4='" & Replace(ReportFilters(14) & "", "'", "''") & "' and Para5='" & Replace(ReportFilters(15) & "", "'", "''") & "' "

        ' The mccode condition is added only when filter 8 is "Y".
        If ReportFilters.Item(8) = "Y" Then Sql = Sql & " and mccode = " & TrackingSqlNumber(ReportFilters.Item(9)) & ""

        Dim Rsmin As ADODB.Recordset = New ADODB.Recordset
        Rsmin = rsCompany.RunSqlQueryReturn(Sql, 1)

        ' Starting at 1 means the first row already shows its share. With 4 parent rows the bar
        ' reads 25, 50, 75 and then 100.
        lastJobProgDisplay = 1
        Dim SNo As Integer
        Dim mainitemqty As Double
        Dim altitemqty As Double
        Dim subitemqty As Double

        Do While Not Rsmin.EOF

            ' Lets another part of the program stop a long load between parent rows; the rows
            ' already added stay in the list.
            If AppGlobals.reportAbort Then Exit Do
            PrgressBar.Value = CInt(((lastJobProgDisplay) / Rsmin.RecordCount) * 100)
            lastJobProgDisplay = lastJobProgDisplay + 1
            ' Clears the cells left over from the previous row so that a group that is not shown
            ' stays blank.
            For i = 0 To 39
                arr(i) = ""
            Next
            SNo = 0

            If AppGlobals.Comp_CompanyDateType = agAD Then
                arr(SNo) = agAD2Date(Rsmin.Fields("dated").Value)
            Else
                arr(SNo) = Format(Rsmin.Fields("dated").Value, "dd-MM-yyyy")
            End If
            SNo = SNo + 1
            arr(SNo) = Trim(Rsmin.Fields("vchno").Value)
            SNo = SNo + 1
            arr(SNo) = MasterData.Vchtype2ShortName(Rsmin.Fields("vchtype").Value)
            SNo = SNo + 1
            arr(SNo) = Rsmin.Fields("refno").Value
            SNo = SNo + 1
            ' The running balances restart at zero for each parent and then take the parent's own
            ' quantity for each unit group shown. The child rows below add to them.
            mainitemqty = 0
            altitemqty = 0
            subitemqty = 0
            If MainUnitFlg Then
                arr(SNo) = Rsmin.Fields("MainUnit").Value
                SNo = SNo + 1
                mainitemqty = Rsmin.Fields("mainqty").Value
                ' A v6 value of 1 puts the quantity under Generated, and any other value puts it
                ' under Consumed. The footer entry at that position is set to 0 when blank and
                ' then increased, so parents of 100 and 40 generated leave 140 under Generated.
                If Rsmin.Fields("v6").Value = 1 Then

                    arr(SNo) = FormatDecimal(Rsmin.Fields("mainqty").Value, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Rsmin.Fields("mainqty").Value), 2)

                    SNo = SNo + 1

                    arr(SNo) = ""
                    SNo = SNo + 1
                Else
                    arr(SNo) = ""
                    SNo = SNo + 1

                    arr(SNo) = FormatDecimal(Rsmin.Fields("mainqty").Value, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Rsmin.Fields("mainqty").Value), 2)

                    SNo = SNo + 1
                End If
                ' Adjusted and Pending stay blank on a parent row, but SNo still moves past them
                ' so the next group starts five positions later.
                arr(SNo) = ""
                SNo = SNo + 1
                arr(SNo) = ""
                SNo = SNo + 1

            End If


            ' Same layout and totalling as the main group, using AltQty and the alternate unit
            ' name.
            If AltUnitFlg Then
                arr(SNo) = Rsmin.Fields("AltUnit").Value
                SNo = SNo + 1
                altitemqty = Rsmin.Fields("AltQty").Value

                If Rsmin.Fields("v6").Value = 1 Then
                    arr(SNo) = FormatDecimal(Rsmin.Fields("AltQty").Value, 2)


                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Rsmin.Fields("AltQty").Value), 2)

                    SNo = SNo + 1

                    arr(SNo) = ""
                    SNo = SNo + 1
                Else
                    arr(SNo) = ""
                    SNo = SNo + 1
                    arr(SNo) = FormatDecimal(Rsmin.Fields("AltQty").Value, 2)


                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Rsmin.Fields("AltQty").Value), 2)

                    SNo = SNo + 1
                End If
                arr(SNo) = ""
                SNo = SNo + 1
                arr(SNo) = ""
                SNo = SNo + 1
            End If


            ' Same layout and totalling as the main group, using SubQty and the sub unit name.
            If SubUnitFlg Then
                arr(SNo) = Rsmin.Fields("SubUnit").Value
                SNo = SNo + 1

                subitemqty = Rsmin.Fields("SubQty").Value


                If Rsmin.Fields("v6").Value = 1 Then
                    arr(SNo) = FormatDecimal(Rsmin.Fields("SubQty").Value, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Rsmin.Fields("SubQty").Value), 2)

                    SNo = SNo + 1

                    arr(SNo) = ""
                    SNo = SNo + 1
                Else
                    arr(SNo) = ""
                    SNo = SNo + 1
                    arr(SNo) = FormatDecimal(Rsmin.Fields("SubQty").Value, 2)


                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Rsmin.Fields("SubQty").Value), 2)

                    SNo = SNo + 1
                End If
                arr(SNo) = ""
                SNo = SNo + 1
                arr(SNo) = ""
                SNo = SNo + 1
            End If

            ' The tag holds the voucher code, series and voucher type, each followed by a
            ' semicolon. Child rows below use the same form.
            ListItem = New ListViewItem(arr)
            ListItem.Tag = Rsmin.Fields("vchcode").Value & ";" & Rsmin.Fields("Series").Value & ";" & Rsmin.Fields("vchtype").Value & ";"


            MastList.Items.Add(ListItem)


            ' Children are the method 2 lines whose refcode equals the parent's refcode. No date,
            ' Para or tracking filter applies to them, so an adjustment dated outside the range
            ' still appears under its parent.
            Sql = "select refcode,dated,vchcode,vchno,refno,vchtype,v6,mainqty,AltQty,SubQty "
            Sql = Sql & ",(select seriescode from tran1 where vchcode=vchitemref.vchcode) as Series"
            Sql = Sql & ",(select m.name from master1 as m where m.code in (select v1 from master1 where code=" & ItemCodeSql & ")) as MainUnit "
            Sql = Sql & ",(select m.name from master1 as m where m.code in (select v4 from master1 where code=" & ItemCodeSql & ")) as AltUnit "
            Sql = Sql & ",(select m.name from master1 as m where m.code in (select v8 from master1 where code=" & ItemCodeSql & ")) as SubUnit "
            Sql = Sql & " from vchitemref where t3<>'1' and  method=2 and refcode=" & Rsmin.Fields("refcode").Value & " "

            ' A separate query runs for each parent row, so a report with n parents runs n + 1
            ' queries.
            Dim Tpm As ADODB.Recordset = New ADODB.Recordset
            Tpm = rsCompany.RunSqlQueryReturn(Sql, 1)

            Do While Not Tpm.EOF

                For i = 0 To 39
                    arr(i) = ""
                Next

                SNo = 0


                If AppGlobals.Comp_CompanyDateType = agAD Then
                    arr(SNo) = agAD2Date(Tpm.Fields("dated").Value)
                Else
                    arr(SNo) = Format(Tpm.Fields("dated").Value, "dd-MM-yyyy")
                End If
                SNo = SNo + 1
                arr(SNo) = Trim(Tpm.Fields("vchno").Value)
                SNo = SNo + 1
                arr(SNo) = MasterData.Vchtype2ShortName(Tpm.Fields("vchtype").Value)
                SNo = SNo + 1
                arr(SNo) = Tpm.Fields("refno").Value

                SNo = SNo + 1
                ' Child rows leave Generated and Consumed blank and show the negated quantity
                ' under Adjusted. A stored -30 therefore appears as 30 and lowers Pending by 30.
                If MainUnitFlg Then
                    arr(SNo) = Tpm.Fields("MainUnit").Value

                    SNo = SNo + 1
                    arr(SNo) = ""
                    SNo = SNo + 1
                    arr(SNo) = ""
                    SNo = SNo + 1
                    arr(SNo) = FormatDecimal(Tpm.Fields("mainqty").Value * -1, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    ' The Adjusted footer adds the same negated value that the cell shows.
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Tpm.Fields("mainqty").Value * -1), 2)

                    SNo = SNo + 1

                    ' Pending is a running balance: the parent quantity plus this and the earlier
                    ' children's quantities. A parent of 100 with children -30 and -20 shows 70,
                    ' then 50. The footer adds each of these values.
                    mainitemqty = mainitemqty + CDbl(Tpm.Fields("mainqty").Value)
                    arr(SNo) = FormatDecimal(mainitemqty, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + mainitemqty, 2)

                    SNo = SNo + 1

                End If

                If AltUnitFlg Then
                    ' The unit name is read from the parent recordset. Both recordsets give the
                    ' same name here, because the subquery depends only on the item code.
                    arr(SNo) = Rsmin.Fields("AltUnit").Value
                    SNo = SNo + 1
                    arr(SNo) = ""
                    SNo = SNo + 1
                    arr(SNo) = ""
                    SNo = SNo + 1

                    arr(SNo) = FormatDecimal(Tpm.Fields("AltQty").Value * -1, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Tpm.Fields("AltQty").Value * -1), 2)

                    SNo = SNo + 1

                    ' Same running balance as the main unit, kept separately in altitemqty for
                    ' this parent.
                    altitemqty = altitemqty + CDbl(Tpm.Fields("AltQty").Value)
                    arr(SNo) = FormatDecimal(altitemqty, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + altitemqty, 2)

                    SNo = SNo + 1
                End If


                If SubUnitFlg Then
                    ' The sub-unit group repeats the alternate-unit steps with SubQty and
                    ' subitemqty.
                    arr(SNo) = Rsmin.Fields("SubUnit").Value
                    SNo = SNo + 1
                    arr(SNo) = ""
                    SNo = SNo + 1
                    arr(SNo) = ""
                    SNo = SNo + 1
                    arr(SNo) = FormatDecimal(Tpm.Fields("SubQty").Value * -1, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + CDbl(Tpm.Fields("SubQty").Value * -1), 2)

                    SNo = SNo + 1

                    subitemqty = subitemqty + CDbl(Tpm.Fields("SubQty").Value)
                    arr(SNo) = FormatDecimal(subitemqty, 2)

                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatDecimal(CDbl(Throw_Total_Footer(SNo)) + subitemqty, 2)

                    SNo = SNo + 1
                End If

                ListItem = New ListViewItem(arr)
                ' The colour sets adjustment rows apart from their parent row, which keeps the
                ' default colour.
                ListItem.ForeColor = Color.Chocolate
                ListItem.Tag = Tpm.Fields("vchcode").Value & ";" & Tpm.Fields("Series").Value & ";" & Tpm.Fields("vchtype").Value & ";"


                MastList.Items.Add(ListItem)


                Tpm.MoveNext()
            Loop
            ' Each child recordset is closed before the next parent's query opens a new one.
            Tpm.Close()

            Rsmin.MoveNext()

        Loop
        Rsmin.Close()

        ' The same end state follows a full load or an abort, and the early exit at the top sets
        ' it as well. reportAbort is left True, so the caller must clear it before rows can be
        ' read again.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        ' Lets the form repaint the list and the hidden progress bar before control returns.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' CLng rounds fractional values to the nearest whole number, with halves going to even (2.5
    ''' gives 2), and throws on text that is not a number. InvariantCulture keeps the result to
    ''' plain digits and an optional minus sign, so it can be placed in the SQL text without quotes.
    ''' </summary>
    Private Function TrackingSqlNumber(ByVal value As Object) As String
        Return Convert.ToString(CLng(value), CultureInfo.InvariantCulture)
    End Function
End Class
