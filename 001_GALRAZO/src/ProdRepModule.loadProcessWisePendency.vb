' Builds a process-wise pendency report into a ListView. It clears and re-heads the list, turns
' the parameter, date-range and tracking filters into SQL conditions and header text, runs one
' query over vchitemref and tran1 with master1 name lookups, and adds one row per distinct
' voucher. ReportFilters is read by position: 0 and 1 are the date range, 2 and 3 the tracking
' flag and value, the pairs 4/5 through 12/13 the five parameter flags and values, and 14 is
' copied into each row's Tag. RefreshReport and ReportReload decide whether a call rebuilds the
' report or only ends the progress state.
Imports ADODB
Imports GALRAZO.CompFuncs
Partial Public Class ProdRepModule

    Sub loadProcessWisePendency(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const ADStr As String = CompanyDateTypeAD
        Dim tempCount As Long

        ' If the refresh box is checked and a load has already run, only the shared flags are set
        ' and the bar is hidden. Otherwise ReportReload becomes True, so the next checked call
        ' takes this early exit.
        If RefreshReport.Checked And ReportReload = True Then
            udtCompany.tmpentercnt = True : udtCompany.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
            Exit Sub
        Else : ReportReload = True : End If

        LableHading.Text = "Process Wise Pendency"
        ' Columns are cleared as well as items because the four columns are added again below on
        ' every load.
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        Call reportHeadingFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("WO.No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Process Bom", 300, HorizontalAlignment.Left)
        MastList.Columns.Add("Item To Be Produce", 300, HorizontalAlignment.Left)

        Call columnViewSetting("ProcessWisePendency", MastList)

        ' Only indexes 0 to 3 are filled, one per column; the array is reused and blanked for
        ' every row inside the loop.
        Dim ItemsList(40) As String
        Dim mLI As ListViewItem
        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True

        ' Starts as a space, and each enabled parameter appends " and paraN = '...'" so the string
        ' can follow the fixed vchtype and method conditions directly.
        Dim Filterstring As String = " "
        Lbl_Header3.Text = ""

        ' When Predefine1 is 0 the value is matched as free text with single quotes doubled.
        ' Otherwise it is split on "Æ" into a parameter name and a second name.
        If ReportFilters(4) = "Y" Then
            If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine1 = 0 Then
                Filterstring = Filterstring & " and para1 = '" & Replace(CStr(ReportFilters(5)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P1 : " & ReportFilters(5) & ","
            Else
                ' Example: "Red Æ Default" splits into "Red " and " Default"; after Trim the
                ' second part equals "Default", so para1 is -1. The code found for "Red" under
                ' parameter 1 is then prefixed with "@#@#@#". A value without "Æ" leaves tmpArr(1)
                ' out of range and raises an error.
                Dim tmpArr() As String = Split(ReportFilters(5), "Æ")
                Dim para1 As Long
                If Trim(tmpArr(1)) = "Default" Then
                    para1 = -1
                Else : para1 = objMasterService.MasterName2Code(Trim(tmpArr(1)), 5)
                End If
                Dim para1code As String = "@#@#@#" & objMasterService.MasterParaName2Code(Trim(tmpArr(0)), 1, , para1)
                Filterstring = Filterstring & " and para1 = '" & para1code & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P1 : " & Trim(tmpArr(0)) & ","
            End If
        End If

        ' Parameter 2 follows the same scheme, using indexes 6 and 7 and passing 2 to the lookup.
        If ReportFilters(6) = "Y" Then
            If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine2 = 0 Then
                Filterstring = Filterstring & " and para2 = '" & Replace(CStr(ReportFilters(7)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P2 : " & ReportFilters(7) & ","
            Else
                Dim tmpArr() As String = Split(ReportFilters(7), "Æ")
                Dim para2 As Long
                If Trim(tmpArr(1)) = "Default" Then
                    para2 = -1
                Else : para2 = objMasterService.MasterName2Code(Trim(tmpArr(1)), 5)
                End If
                Dim para2code As String = "@#@#@#" & objMasterService.MasterParaName2Code(Trim(tmpArr(0)), 2, , para2)
                Filterstring = Filterstring & " and para2 = '" & para2code & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P2 : " & Trim(tmpArr(0)) & ","
            End If
        End If

        ' Parameter 3 uses indexes 8 and 9 and passes 3 to the lookup.
        If ReportFilters(8) = "Y" Then
            If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine3 = 0 Then
                Filterstring = Filterstring & " and para3 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P3 : " & ReportFilters(9) & ","
            Else
                Dim tmpArr() As String = Split(ReportFilters(9), "Æ")
                Dim para3 As Long
                If Trim(tmpArr(1)) = "Default" Then
                    para3 = -1
                Else : para3 = objMasterService.MasterName2Code(Trim(tmpArr(1)), 5)
                End If
                Dim para3code As String = "@#@#@#" & objMasterService.MasterParaName2Code(Trim(tmpArr(0)), 3, , para3)
                Filterstring = Filterstring & " and para3 = '" & para3code & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P3 : " & Trim(tmpArr(0)) & ","
            End If
        End If

        ' Parameter 4 uses indexes 10 and 11 and passes 4 to the lookup.
        If ReportFilters(10) = "Y" Then
            If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine4 = 0 Then
                Filterstring = Filterstring & " and para4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P4 : " & ReportFilters(11) & ","
            Else
                Dim tmpArr() As String = Split(ReportFilters(11), "Æ")
                Dim para4 As Long
                If Trim(tmpArr(1)) = "Default" Then
                    para4 = -1
                Else : para4 = objMasterService.MasterName2Code(Trim(tmpArr(1)), 5)
                End If
                Dim para4code As String = "@#@#@#" & objMasterService.MasterParaName2Code(Trim(tmpArr(0)), 4, , para4)
                Filterstring = Filterstring & " and para4 = '" & para4code & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P4 : " & Trim(tmpArr(0)) & ","
            End If
        End If

        ' Parameter 5 uses indexes 12 and 13 and passes 5 to the lookup.
        If ReportFilters(12) = "Y" Then
            If InventorySettings.udtInvParameterDet.udtInvParameterSettingDet.Predefine5 = 0 Then
                Filterstring = Filterstring & " and para5 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P5 : " & ReportFilters(13) & ","
            Else
                Dim tmpArr() As String = Split(ReportFilters(13), "Æ")
                Dim para5 As Long
                If Trim(tmpArr(1)) = "Default" Then
                    para5 = -1
                Else : para5 = objMasterService.MasterName2Code(Trim(tmpArr(1)), 5)
                End If
                Dim para5code As String = "@#@#@#" & objMasterService.MasterParaName2Code(Trim(tmpArr(0)), 5, , para5)
                Filterstring = Filterstring & " and para5 = '" & para5code & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P5 : " & Trim(tmpArr(0)) & ","
            End If
        End If

        ' The header shows dates through ADBSDate when the company date type equals the constant.
        ' Otherwise it uses the dd-MM-yyyy format, matching the row dates below.
        If udtCompany.Comp_CompanyDateType = ADStr Then
            Lbl_Header2.Text = "From : " & ADBSDate(ReportFilters(0)) & " To : " & ADBSDate(ReportFilters(1))
        Else : Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") : End If
        ' This only sets the header; the matching t1 condition is added to the query further down.
        If ReportFilters(2) = "Y" Then
            Lbl_Header4.Text = "Tracking Id = '" & ReportFilters(3) & "'"
        End If

        ' The inner derived table v picks distinct vouchers of vchtype 30 and method 1 with
        ' per-voucher values from tran1. The outer select turns those codes into master1 names.
        ' ItmToProduce is the name of the master whose code appears in v1 of the ItmToProduce1
        ' record.
        Dim sqlQuery As String = "select *,(select name from master1 where code=ProcessBom1) as ProcessBom "
        sqlQuery = sqlQuery & ",(select name from master1 where code=Unit1) as Unit"
        sqlQuery = sqlQuery & ",(select name from master1 as m1 where m1.code in (select v1 from master1 where code=ItmToProduce1)) as ItmToProduce"
        sqlQuery = sqlQuery & " from ( select distinct vchcode,dated,vchno,vchtype"
        ' Qty sums v36 over every tran1 row of the voucher; it is selected but not shown in the
        ' list.
        sqlQuery = sqlQuery & ",(select sum(v36) from tran1 where vchcode=vchitemref.vchcode) as Qty"
        sqlQuery = sqlQuery & ",(select v35 from tran1 where vchcode=vchitemref.vchcode) as ProcessBom1"
        sqlQuery = sqlQuery & ",(select v37 from tran1 where vchcode=vchitemref.vchcode) as Unit1"
        sqlQuery = sqlQuery & ",(select v35 from tran1 where vchcode=vchitemref.vchcode) as ItmToProduce1"
        sqlQuery = sqlQuery & " from vchitemref where vchtype=30 and method=1  " & Filterstring & "  "
        ' Both date bounds are inclusive and are passed through LocalDate before being joined into
        ' the text.
        sqlQuery = sqlQuery & "  and dated >= " & LocalDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & LocalDate(CDate(ReportFilters(1)), 0, False) & "  "
        If ReportFilters(2) = "Y" Then
            ' Restricts the result to the tracking value in column t1, with quotes doubled.
            sqlQuery = sqlQuery & " and t1 = '" & Replace(CStr(ReportFilters(3)), "'", "''") & "'"
        End If
        sqlQuery = sqlQuery & " ) as v "
        ' Sorting by vchno and then vchcode keeps the order of same-day vouchers fixed between
        ' runs.
        sqlQuery = sqlQuery & "  order by dated,vchno,vchcode"
        Dim rs As New Recordset : rs = objExecuteQuery.RunSqlQueryReturn(sqlQuery, 1)
        tempCount = 1
        Do Until rs.EOF
            ' reportAbort is checked on every row so a fill can be stopped. An abort closes the
            ' recordset and returns without the flag reset and bar hiding at the end.
            If udtCompany.reportAbort = True Then rs.Close() : Exit Sub
            ' tempCount starts at 1, so the last row reaches 100. For example, row 3 of 12 gives 3
            ' / 12 * 100 = 25.
            PrgressBar.Value = (tempCount / rs.RecordCount) * 100 : tempCount = tempCount + 1
            For i As Integer = 0 To 39 : ItemsList(i) = "" : Next

            If udtCompany.Comp_CompanyDateType = ADStr Then : ItemsList(0) = ADBSDate(rs("dated").Value)
            Else : ItemsList(0) = Format(rs("dated").Value, "dd-MM-yyyy") : End If
            ' Null columns leave their cell blank rather than failing the string assignment.
            If IsDBNull(rs("vchno").Value) = False Then ItemsList(1) = Trim(rs("vchno").Value)
            If IsDBNull(rs("ProcessBom").Value) = False Then ItemsList(2) = rs("ProcessBom").Value
            If IsDBNull(rs("ItmToProduce").Value) = False Then ItemsList(3) = rs("ItmToProduce").Value

            mLI = New ListViewItem(ItemsList)
            ' The Tag holds semicolon-separated fields ending in a semicolon. For example, vchcode
            ' 57, number WO-12 and filter value X give "ProcessWisePendency2;57;WO-12;X;".
            mLI.Tag = "ProcessWisePendency2;" & rs("Vchcode").Value & ";" & ItemsList(1) & ";" & ReportFilters(14) & ";"
            MastList.Items.Add(mLI)
            rs.MoveNext()
        Loop
        rs.Close()
        ' After a full fill, the same flags are set as on the early-exit path. DoEvents lets the
        ' form repaint with the bar hidden.
        udtCompany.tmpentercnt = True : udtCompany.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
