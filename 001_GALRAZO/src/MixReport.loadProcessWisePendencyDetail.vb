' Fills a ListView with a process-wise pendency grid: one row per tracking ID and parameter
' combination, plus three columns (IN, Activity, Out) for each master of type 207. Optional
' filters in ReportFilters narrow voucher item references by tracking ID and by the five
' parameters, either as free text or as predefined codes resolved through the master service, and
' the chosen values are echoed into the header labels. The grouped query returns one record per
' key, process and in/out dates. The read loop merges consecutive records with the same key into
' one row and marks each matching IN column Pending or Done. Shared AppGlobals flags control
' aborting, and both the cancel path and the build path end at the same cleanup label.
Imports ADODB
Imports Microsoft.VisualBasic

Partial Public Class MixReport
    ''' <summary>
    ''' ReportFilters is read by position: 0 and 1 are the date range, 2 and 3 the tracking ID flag
    ''' and value, and 4 to 13 are flag and value pairs for para1 to para5.
    ''' </summary>
    Public Sub loadProcessWisePendencyDetail(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between the BS form and the
        ' dd-MM-yyyy form of the date header.
        Const BSDate As String = CompanyDateTypeAD
        Dim cls_MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim udtCompanyDet As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim cls_DBINTERFACE As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim bgCounter As Long
        Dim newline As ListViewItem
        ' Cancel path: nothing is queried, and control then falls through to ReportEnd, which
        ' repeats the same flag and progress bar cleanup.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
        ' Set before building, so a later call with RefreshReport checked is treated as a cancel
        ' request rather than a rebuild until the caller resets this flag.
        ReportReload = True
        Dim RdrStock As Recordset
        LableHading.Text = "Process Wise Pendency"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        AddHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Columns 0 to 5 are fixed, and the row-building loop relies on the process columns
        ' starting at index 6.
        MastList.Columns.Add("Tracking ID", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Para3", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Para4", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Para5", 100, HorizontalAlignment.Left)

        RdrStock = New Recordset

        Dim RdrLedger As New Recordset
        Dim strQuery As String
        Dim cntcol As Integer
        Dim cntCol2 As Integer = 0
        Dim projectArray() As String
        ' Each master of type 207 becomes three columns in name order; its name plus " IN " is
        ' later matched exactly against the PName returned by the report query, trailing space
        ' included.
        strQuery = " select name from master1 where mastertype=207 order by name"

        RdrLedger = cls_DBINTERFACE.RunSqlQueryReturn(strQuery, 1)
        cntcol = 0
        Do While RdrLedger.EOF = False
            MastList.Columns.Add(RdrLedger.Fields("Name").Value & " IN ", 100, HorizontalAlignment.Center)
            MastList.Columns.Add(RdrLedger.Fields("Name").Value & " Activity ", 100, HorizontalAlignment.Center)
            MastList.Columns.Add(RdrLedger.Fields("Name").Value & " Out ", 100, HorizontalAlignment.Center)
            cntcol = cntcol + 3
            RdrLedger.MoveNext()
        Loop
        RdrLedger.Close()
        cntcol = cntcol + 6
        ' With two such masters, cntcol is 3*2+6 = 12, which equals the final column count; ReDim
        ' to upper bound 12 gives 13 slots, which the clearing loops need because they run to
        ' Columns.Count inclusive.
        ReDim projectArray(cntcol)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim stkFilter As String
        stkFilter = " "
        Lbl_Header3.Text = ""
        Dim p1Grp As Long
        Dim p1ptyName As String
        ' Index 4 says whether to filter on para1 and index 5 holds the value. A zero Predefine1
        ' setting means free text, so single quotes are doubled before the value goes into SQL;
        ' otherwise the value has the form name Æ group and is resolved to a parameter code.
        If ReportFilters(4) = "Y" Then
            If udtCompanyDet.udtInvParameterDet.udtInvParameterSettingDet.Predefine1 = 0 Then
                stkFilter = stkFilter + " and para1 = '" & Replace(ReportFilters(5), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P1 : " & ReportFilters(5) & ","
            Else
                Dim TProjArray() As String
                TProjArray = Split(ReportFilters(5), "Æ")
                ' A group named Default maps to group -1; any other group name is looked up as a
                ' master of type 5 to get its code.
                If Trim(TProjArray(1)) = "Default" Then
                    p1Grp = -1
                Else
                    p1Grp = cls_MasterService.MasterName2Code(Trim(TProjArray(1)), 5, 0)
                End If
                ' The stored para1 value is the resolved code prefixed with "@#@#@#", so the
                ' filter compares against that combined string while the header shows only the
                ' trimmed name.
                p1ptyName = "@#@#@#" & cls_MasterService.MasterParaName2Code(Trim(TProjArray(0)), 1, 0, p1Grp)
                stkFilter = stkFilter + " and para1 = '" + p1ptyName + "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P1 : " + Trim(TProjArray(0)) + ","

            End If
            
        End If
        ' The para2 to para5 blocks repeat the para1 logic, using filter pairs 6/7, 8/9, 10/11 and
        ' 12/13 and passing parameter number 2 to 5 to the lookup.
        Dim p2Grp As Long
        Dim p2ptyName As String
        If ReportFilters(6) = "Y" Then
            If udtCompanyDet.udtInvParameterDet.udtInvParameterSettingDet.Predefine2 = 0 Then
                stkFilter = stkFilter + " and para2 = '" & Replace(ReportFilters(7), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P2 : " & ReportFilters(7) & ","
            Else
                Dim TProjArray() As String
                TProjArray = Split(ReportFilters(7), "Æ")
                If Trim(TProjArray(1)) = "Default" Then
                    p2Grp = -1
                Else
                    p2Grp = cls_MasterService.MasterName2Code(Trim(TProjArray(1)), 5, 0)
                End If
                p2ptyName = "@#@#@#" & cls_MasterService.MasterParaName2Code(Trim(TProjArray(0)), 2, 0, p2Grp)
                stkFilter = stkFilter + " and para2 = '" + p2ptyName + "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P2 : " + Trim(TProjArray(0)) + ","
            End If
            
        End If
        Dim p3Grp As Long
        Dim p3ptyName As String
        If ReportFilters(8) = "Y" Then
            If udtCompanyDet.udtInvParameterDet.udtInvParameterSettingDet.Predefine3 = 0 Then
                stkFilter = stkFilter + " and para3 = '" & Replace(ReportFilters(9), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P3 : " & ReportFilters(9) & ","
            Else
                Dim TProjArray() As String
                TProjArray = Split(ReportFilters(9), "Æ")
                If Trim(TProjArray(1)) = "Default" Then
                    p3Grp = -1
                Else
                    p3Grp = cls_MasterService.MasterName2Code(Trim(TProjArray(1)), 5, 0)
                End If
                p3ptyName = "@#@#@#" & cls_MasterService.MasterParaName2Code(Trim(TProjArray(0)), 3, 0, p3Grp)
                stkFilter = stkFilter + " and para3 = '" + p3ptyName + "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P3 : " + Trim(TProjArray(0)) + ","
            End If
            
        End If

        Dim p4Grp As Long
        Dim p4ptyName As String
        If ReportFilters(10) = "Y" Then
            If udtCompanyDet.udtInvParameterDet.udtInvParameterSettingDet.Predefine4 = 0 Then
                stkFilter = stkFilter + " and para4 = '" & Replace(ReportFilters(11), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P4 : " & ReportFilters(11) & ","
            Else
                Dim TProjArray() As String
                TProjArray = Split(ReportFilters(11), "Æ")
                If Trim(TProjArray(1)) = "Default" Then
                    p4Grp = -1
                Else
                    p4Grp = cls_MasterService.MasterName2Code(Trim(TProjArray(1)), 5, 0)
                End If
                p4ptyName = "@#@#@#" & cls_MasterService.MasterParaName2Code(Trim(TProjArray(0)), 4, 0, p4Grp)
                stkFilter = stkFilter + " and para4 = '" + p4ptyName + "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P4 : " + Trim(TProjArray(0)) + ","

            End If
            
        End If

        Dim p5Grp As Long
        Dim p5ptyName As String
        If ReportFilters(12) = "Y" Then
            If udtCompanyDet.udtInvParameterDet.udtInvParameterSettingDet.Predefine5 = 0 Then
                stkFilter = stkFilter + " and para5 = '" & Replace(ReportFilters(13), "'", "''") & "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P5 : " & ReportFilters(13) & ","
            Else
                Dim TProjArray() As String
                TProjArray = Split(ReportFilters(13), "Æ")
                If Trim(TProjArray(1)) = "Default" Then
                    p5Grp = -1
                Else
                    p5Grp = cls_MasterService.MasterName2Code(Trim(TProjArray(1)), 5, 0)
                End If
                p5ptyName = "@#@#@#" & cls_MasterService.MasterParaName2Code(Trim(TProjArray(0)), 5, 0, p5Grp)
                stkFilter = stkFilter + " and para5 = '" + p5ptyName + "' "
                Lbl_Header3.Text = Lbl_Header3.Text + "P5 : " + Trim(TProjArray(0)) + ","

            End If
            
        End If


        If AppGlobals.Comp_CompanyDateType = BSDate Then
            Lbl_Header2.Text = "Date From : " + ConvertDatetoBSDate(CDate(ReportFilters(0))) + " To : " + ConvertDatetoBSDate(CDate(ReportFilters(1)))
        Else
            Lbl_Header2.Text = "Date From : " + Format(CDate(ReportFilters(0)), "dd-MM-yyyy") + " To : " + Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If
        ' Only the header is set here; the query applies the same tracking ID filter further down
        ' with quotes doubled.
        If ReportFilters(2) = "Y" Then
            Lbl_Header4.Text = " Tracking ID = '" & ReportFilters(3) & "'"
        End If


        ' The inner query yields one row per voucher item reference of type 30 with method 1
        ' inside the date range and filters. For each row it adds PName (the name of the parent
        ' group of the v4 master), the earliest method 1 date and latest method 2 date for the
        ' same refcode, and the total mainqty over all rows of that refcode. The outer query
        ' groups these rows and sums that total into Qty.
        strQuery = "select para1,para2,para3,para4,para5,t1,PName,InDate,OutDate,sum(mQty) as Qty" & vbTab & "from ("
        strQuery = strQuery + "select refcode,para1,para2,para3,para4,para5,t1"
        strQuery = strQuery + ",(select m1.name from master1 as m1 where m1.code in (select parentgrp from master1 where code=vchitemref.v4)) as PName"
        strQuery = strQuery + ",(select top 1 Dated from vchitemref as vir where vir.refcode=vchitemref.refcode and method=1 order by Dated asc) as InDate "
        strQuery = strQuery + ",(select top 1 Dated from vchitemref as vir where vir.refcode=vchitemref.refcode and method=2 order by Dated desc) as OutDate "
        strQuery = strQuery + ",(select sum(vir.mainqty) from vchitemref as vir where vir.refcode=vchitemref.refcode ) as mQty"
        strQuery = strQuery + " from vchitemref where vchtype=30 and method=1  " & stkFilter & ""
        strQuery = strQuery & " and dated>=" & funcFormatDate(CDate(ReportFilters(0)), 0, False) & "  and dated<=" & funcFormatDate(CDate(ReportFilters(1)), 0, False) & ""
        If ReportFilters(2) = "Y" Then
            strQuery = strQuery & " and t1 = '" & Replace(ReportFilters(3), "'", "''") & "'"
        End If
        strQuery = strQuery + " ) as  V "
        ' Ordering by t1 and then para1 to para5 keeps all records of one report row adjacent,
        ' which the merge loop below depends on.
        strQuery = strQuery + " group by para1,para2,para3,para4,para5,t1,PName,InDate,OutDate order by t1,para1,para2,para3,para4,para5,InDate,OutDate"


        Dim CustRdr As Recordset = cls_DBINTERFACE.RunSqlQueryReturn(strQuery, 1)

        Dim cntRow As Integer = 0
        Dim tmpString As String
        Dim tmpTrackingId As String
        bgCounter = 1
        cntRow = 0
        tmpString = ""
        ' Sentinel meaning no record has been read yet; it can never equal a real key, because
        ' every real key ends with the Æ separator.
        tmpTrackingId = "-99999999"

        Do While CustRdr.EOF = False
            ' AppGlobals.reportAbort must be False on entry: this method never clears it and sets
            ' it True at ReportEnd, so if the caller does not reset it the list stays empty.
            If AppGlobals.reportAbort = True Then
                CustRdr.Close()
                GoTo ReportEnd
            Else
                ' Percentage of records read; with 4 records the bar shows 25, 50, 75 and 100.
                PrgressBar.Value = (bgCounter / CustRdr.RecordCount) * 100
                bgCounter = bgCounter + 1
                If tmpTrackingId = "-99999999" Then
                    For cntz As Integer = 0 To MastList.Columns.Count
                        projectArray(cntz) = ""
                    Next
                End If
                ' Key of the report row: t1 and the five raw parameter values, each followed by Æ.
                tmpString = CustRdr.Fields("t1").Value & "Æ" & CustRdr.Fields("para1").Value & "Æ" & CustRdr.Fields("para2").Value & "Æ" & CustRdr.Fields("para3").Value & "Æ" & CustRdr.Fields("para4").Value & "Æ" & CustRdr.Fields("para5").Value & "Æ"



                ' On a key change the item built for the previous key is added and the cell buffer
                ' is cleared; records with the same key keep accumulating into the same buffer.
                If tmpTrackingId <> tmpString And tmpTrackingId <> "-99999999" Then
                    MastList.Items.Add(newline)
                    cntRow = 0
                    For cntz As Integer = 0 To MastList.Columns.Count
                        projectArray(cntz) = ""
                    Next
                End If
                tmpTrackingId = tmpString
                ' A null field leaves its cell unchanged, so an earlier value for the same key, or
                ' an empty string, remains.
                If IsDBNull(CustRdr.Fields("t1").Value) Then
                Else
                    projectArray(0) = CustRdr.Fields("t1").Value
                End If
                If IsDBNull(CustRdr.Fields("para1").Value) Then
                Else
                    ' Parameter codes are shown as names through the master service.
                    projectArray(1) = cls_MasterService.MasterParameterCode2Name(CustRdr.Fields("para1").Value)
                End If
                If IsDBNull(CustRdr.Fields("para2").Value) Then
                Else
                    projectArray(2) = cls_MasterService.MasterParameterCode2Name(CustRdr.Fields("para2").Value)
                End If
                If IsDBNull(CustRdr.Fields("para3").Value) Then
                Else
                    projectArray(3) = cls_MasterService.MasterParameterCode2Name(CustRdr.Fields("para3").Value)
                End If
                If IsDBNull(CustRdr.Fields("para4").Value) Then
                Else
                    projectArray(4) = cls_MasterService.MasterParameterCode2Name(CustRdr.Fields("para4").Value)
                End If
                If IsDBNull(CustRdr.Fields("para5").Value) Then
                Else
                    projectArray(5) = cls_MasterService.MasterParameterCode2Name(CustRdr.Fields("para5").Value)
                End If
                cntCol2 = 6
                ' Only the IN column of this record's process gets Pending (summed quantity above
                ' zero) or Done (zero or below); every other still-empty cell becomes NA. A later
                ' record with the same key can overwrite NA in its own IN column, because that
                ' branch assigns unconditionally.
                For cntz As Integer = cntCol2 To MastList.Columns.Count - 1
                    If MastList.Columns(cntz).Text = CustRdr.Fields("PName").Value & " IN " Then
                        If CustRdr.Fields("Qty").Value > 0 Then
                            projectArray(cntz) = "Pending"
                        End If
                        If CustRdr.Fields("Qty").Value <= 0 Then
                            projectArray(cntz) = "Done"
                        End If
                    Else
                        If Trim(Len(projectArray(cntz))) = 0 Then
                            projectArray(cntz) = "NA"
                        End If
                    End If
                Next
                ' A fresh item is built from the buffer after every record, so once the key
                ' changes the item reflects all records of that key; cntRow flags that an item is
                ' waiting to be added.
                newline = New ListViewItem(projectArray)
                cntRow = 1
                CustRdr.MoveNext()
            End If
        Loop

        CustRdr.Close()
        ' Adds the item for the last key, which no key change followed; with no records cntRow
        ' stays 0 and nothing is added.
        If cntRow = 1 Then
            MastList.Items.Add(newline)
        End If
       
        End If
' Reached by the cancel path, by a normal finish and by an abort: sets both flags, hides the
' progress bar and lets the UI repaint.
ReportEnd:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
