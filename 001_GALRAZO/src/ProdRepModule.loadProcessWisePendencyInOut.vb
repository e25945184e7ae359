' Builds the "Process Wise Pendency In/Out" report in a ListView. It resets the list and header
' labels and adds four columns. It then turns the optional parameter and tracking-id choices in
' ReportFilters into a WHERE fragment plus header text, runs one query over type-30, method-1
' vouchers in the date range, and adds one row per record. ReportVars.reportAbort and tmpentercnt
' are shared with the caller: the row loop quits when reportAbort is set, and both flags are set
' on finish. ReportReload lets a repeat call with the refresh box checked end the run instead of
' rebuilding it.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class ProdRepModule
    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the from/to dates, 2 and 3 are the tracking
    ''' flag and value, 4 to 13 are flag/value pairs for para1 to para5, and 14 is copied into each
    ''' row's Tag.
    ''' </summary>
    Sub loadProcessWisePendencyInOut(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim sn As Long
        ' A second call while ReportReload is already True only raises the stop flags and pumps
        ' messages, so the row loop of the running call sees reportAbort and leaves.
        If RefreshReport.Checked And ReportReload Then
            ReportVars.tmpentercnt = True
            ReportVars.reportAbort = True
            PrgressBar.Visible = False
            Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work so that the next call with refresh checked takes the early exit
        ' above.
        ReportReload = True
        LableHading.Text = "Process Wise Pendency In/Out"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call ReportSetting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Job Card No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Process Bom", 300, HorizontalAlignment.Left)
        MastList.Columns.Add("Item To Be Produce", 300, HorizontalAlignment.Left)
        Call ProcessWisePendency("ProcessWisePendency", MastList)
        Dim LvItm As ListViewItem
        ' Only slots 0 to 3 get values, one per column; the rest stay empty strings.
        Dim Vchfld(40) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Starts as a space and grows only by " and paraN = '...'" pieces, so it can be appended
        ' straight after the fixed WHERE conditions, or add nothing when no filter is on.
        Dim fltstr As String = " "
        Dim SpltStr() As String
        Dim sqlstr As String
        Dim Rs As ADODB.Recordset
        Lbl_Header3.Text = ""
        ' When Predefine1 is 0 the value is free text, matched after doubling single quotes.
        ' Otherwise it is "name Æ group": group "Default" maps to -1, any other group is looked
        ' up, and the name's code is matched with an "@#@#@#" prefix. For example, "Red Æ Default"
        ' gives a para1 filter on the code of "Red" under group -1.
        If ReportFilters(4) = "Y" Then
            If g.CompanySetup.udtInvParameterDet.udtInvParameterSettingDet.Predefine1 = 0 Then
                fltstr = fltstr & " and para1 = '" & Replace(CStr(ReportFilters(5)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P1 : " & ReportFilters(5) & ","
            Else
                SpltStr = VB.Split(ReportFilters(5), "Æ")
                Dim Mas5Code As Long
                If Trim(SpltStr(1)) = "Default" Then
                    Mas5Code = -1
                Else
                    Mas5Code = g.MasterSvc.MasterName2Code(Trim(SpltStr(1)), 5, 0)
                End If
                Dim SelectedPara1 As String = "@#@#@#" & g.MasterSvc.MasterParaName2Code(Trim(SpltStr(0)), 1, 0, Mas5Code)
                fltstr = fltstr & " and para1 = '" & SelectedPara1 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P1 : " & Trim(SpltStr(0)) & ","
            End If
        End If
        ' Same scheme as para1, using flag 6, value 7 and parameter number 2.
        If ReportFilters(6) = "Y" Then
            If g.CompanySetup.udtInvParameterDet.udtInvParameterSettingDet.Predefine2 = 0 Then
                fltstr = fltstr & " and para2 = '" & Replace(CStr(ReportFilters(7)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P2 : " & ReportFilters(7) & ","
            Else
                SpltStr = VB.Split(ReportFilters(7), "Æ")
                Dim Mas5Code As Long
                If Trim(SpltStr(1)) = "Default" Then
                    Mas5Code = -1
                Else
                    Mas5Code = g.MasterSvc.MasterName2Code(Trim(SpltStr(1)), 5, 0)
                End If
                Dim SelectedPara1 As String = "@#@#@#" & g.MasterSvc.MasterParaName2Code(Trim(SpltStr(0)), 2, 0, Mas5Code)
                fltstr = fltstr & " and para2 = '" & SelectedPara1 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P2 : " & Trim(SpltStr(0)) & ","
            End If
        End If
        ' Same scheme, using flag 8, value 9 and parameter number 3.
        If ReportFilters(8) = "Y" Then
            If g.CompanySetup.udtInvParameterDet.udtInvParameterSettingDet.Predefine3 = 0 Then
                fltstr = fltstr & " and para3 = '" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P3 : " & ReportFilters(9) & ","
            Else
                SpltStr = VB.Split(ReportFilters(9), "Æ")
                Dim Mas5Code As Long
                If Trim(SpltStr(1)) = "Default" Then
                    Mas5Code = -1
                Else
                    Mas5Code = g.MasterSvc.MasterName2Code(Trim(SpltStr(1)), 5, 0)
                End If
                Dim SelectedPara1 As String = "@#@#@#" & g.MasterSvc.MasterParaName2Code(Trim(SpltStr(0)), 3, 0, Mas5Code)
                fltstr = fltstr & " and para3 = '" & SelectedPara1 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P3 : " & Trim(SpltStr(0)) & ","
            End If
        End If
        ' Same scheme, using flag 10, value 11 and parameter number 4.
        If ReportFilters(10) = "Y" Then
            If g.CompanySetup.udtInvParameterDet.udtInvParameterSettingDet.Predefine4 = 0 Then
                fltstr = fltstr & " and para4 = '" & Replace(CStr(ReportFilters(11)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P4 : " & ReportFilters(11) & ","
            Else
                SpltStr = VB.Split(ReportFilters(11), "Æ")
                Dim Mas5Code As Long
                If Trim(SpltStr(1)) = "Default" Then
                    Mas5Code = -1
                Else
                    Mas5Code = g.MasterSvc.MasterName2Code(Trim(SpltStr(1)), 5, 0)
                End If
                Dim SelectedPara1 As String = "@#@#@#" & g.MasterSvc.MasterParaName2Code(Trim(SpltStr(0)), 4, 0, Mas5Code)
                fltstr = fltstr & " and para4 = '" & SelectedPara1 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P4 : " & Trim(SpltStr(0)) & ","
            End If
        End If
        ' Same scheme, using flag 12, value 13 and parameter number 5.
        If ReportFilters(12) = "Y" Then
            If g.CompanySetup.udtInvParameterDet.udtInvParameterSettingDet.Predefine5 = 0 Then
                fltstr = fltstr & " and para5 = '" & Replace(CStr(ReportFilters(13)), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P5 : " & ReportFilters(13) & ","
            Else
                SpltStr = VB.Split(ReportFilters(13), "Æ")
                Dim Mas5Code As Long
                If Trim(SpltStr(1)) = "Default" Then
                    Mas5Code = -1
                Else
                    Mas5Code = g.MasterSvc.MasterName2Code(Trim(SpltStr(1)), 5, 0)
                End If
                Dim SelectedPara1 As String = "@#@#@#" & g.MasterSvc.MasterParaName2Code(Trim(SpltStr(0)), 5, 0, Mas5Code)
                fltstr = fltstr & " and para5 = '" & SelectedPara1 & "' "
                Lbl_Header3.Text = Lbl_Header3.Text & "P5 : " & Trim(SpltStr(0)) & ","
            End If
        End If
        ' The header dates use the same company date style as the row dates written in the loop,
        ' so both always match.
        If ReportVars.Comp_CompanyDateType = CustomDateType Then
            Lbl_Header2.Text = "From : " & ProgramCDate(CDate(ReportFilters(0))) & " To : " & ProgramCDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' Only the header text is set here; the matching SQL condition on v.t1 is added after the
        ' date bounds.
        If ReportFilters(2) = "Y" Then
            Lbl_Header4.Text = "Tracking Id = '" & ReportFilters(3) & "'"
        End If
        sqlstr = ""
        '' pending
        sqlstr = " Select distinct "
        sqlstr = sqlstr & " v.vchcode, v.dated, v.vchno, v.vchtype, m1_1.name AS ProcessBom, t1_1.v36 AS Qty, "
        sqlstr = sqlstr & " m1_2.name AS Unit, m1_3.name AS ItmToProduce "
        sqlstr = sqlstr & " FROM (((( vchitemref AS v "
        sqlstr = sqlstr & " LEFT JOIN  tran1 AS t1_1 ON v.vchcode = t1_1.vchcode ) "
        sqlstr = sqlstr & " LEFT JOIN  master1 AS m1_1 ON m1_1.code = t1_1.v35 ) "
        sqlstr = sqlstr & " LEFT JOIN  master1 AS m1_2 ON m1_2.code = t1_1.v37 ) "
        sqlstr = sqlstr & " LEFT JOIN  tran1 AS t1_2 ON t1_2.vchcode = v.vchcode ) "
        ' The item to produce is the master whose code is in v1 of the process BOM (m1_1).
        sqlstr = sqlstr & " LEFT JOIN  master1 AS m1_3 ON m1_3.code = m1_1.v1 "
        sqlstr = sqlstr & " WHERE  v.vchtype = 30   AND v.method = 1 " & fltstr
        ' Both bounds are inclusive; aStr renders each date in the form the query text expects.
        sqlstr = sqlstr & " AND v.dated >= " & aStr(CDate(ReportFilters(0)), 0, False) & "  AND v.dated <= " & aStr(CDate(ReportFilters(1)), 0, False)
        If ReportFilters(2) = "Y" Then sqlstr = sqlstr & " and v.t1 = '" & Replace(CStr(ReportFilters(3)), "'", "''") & "'"
        ' Rows come out by date, then voucher number, then voucher code, so rows with the same
        ' date and number still keep a fixed order.
        sqlstr = sqlstr & " ORDER BY   v.dated, v.vchno, v.vchcode; "
        Rs = New ADODB.Recordset
        Rs = g.QueryExec.RunSqlQueryReturn(sqlstr, 1)
        sn = 1
        ' reportAbort is checked before each row. On abort the recordset is closed and the method
        ' returns, leaving the progress bar shown and tmpentercnt untouched.
        Do While Not Rs.EOF
            If ReportVars.reportAbort Then
                Rs.Close()
                Exit Sub
            End If
            ' Percent of records done, rounded by CInt. For example, with 3 records the values are
            ' 33, 67 and 100.
            PrgressBar.Value = CInt(sn / Rs.RecordCount * 100) : sn = sn + 1
            For i As Integer = 0 To 39
                Vchfld(i) = ""
            Next i
            If ReportVars.Comp_CompanyDateType = CustomDateType Then
                Vchfld(0) = ProgramCDate(CDate(Rs.Fields("dated").Value))
            Else
                Vchfld(0) = Format(Rs.Fields("dated").Value, "dd-MM-yyyy")
            End If
            ' Null columns keep the empty string set by the clearing loop, so the cell shows
            ' blank.
            If Not IsDBNull(Rs.Fields("vchno").Value) Then Vchfld(1) = Trim(Rs.Fields("vchno").Value)
            If Not IsDBNull(Rs.Fields("ProcessBom").Value) Then Vchfld(2) = Rs.Fields("ProcessBom").Value
            If Not IsDBNull(Rs.Fields("ItmToProduce").Value) Then Vchfld(3) = Rs.Fields("ItmToProduce").Value
            LvItm = New ListViewItem(Vchfld)
            ' A semicolon-separated key for later use of the row. For example, vchcode 57, number
            ' "JC-3" and filter 14 "X" give "ProcessWisePendencyInOut2;57;JC-3;X;".
            LvItm.Tag = "ProcessWisePendencyInOut2" & ";" & Rs.Fields("Vchcode").Value & ";" & Vchfld(1) & ";" & ReportFilters(14) & ";"
            MastList.Items.Add(LvItm)
            Rs.MoveNext()
        Loop
        Rs.Close()
        ' Finishes with the same flag state as the early-exit branch, and ReportReload stays True.
        ReportVars.tmpentercnt = True : ReportVars.reportAbort = True
        PrgressBar.Visible = False
        Windows.Forms.Application.DoEvents()
    End Sub
End Class
