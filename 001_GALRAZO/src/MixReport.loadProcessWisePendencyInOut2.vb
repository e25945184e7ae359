' Fills a ListView with one row per tracking ID (plus the chosen parameter values) and three
' columns per process name, showing when items entered and left each process and whether that step
' is complete. Columns are laid out first, from the parameter filter and from the master1 names of
' type 207. One query over vchitemref then returns a row per tracking ID and parent group, with
' its earliest in-date and latest out-date. Consecutive rows that share a key are merged into one
' string array, which becomes a ListView item when the key changes, and every exit goes through
' the ResetSetting cleanup.
Imports ADODB

Partial Public Class MixReport

    Public Sub loadProcessWisePendencyInOut2(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Const num2dec As String = "dd-MM-yyyy"
        Dim dbC As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim rptCnt As Long

        ' When the refresh box is checked and a report is already loaded, nothing is rebuilt: the
        ' abort flags are raised and control jumps straight to the shared cleanup.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GoTo ResetSetting
        End If

        ' ReportReload is ByRef, so setting it here tells the caller that a report is now loaded,
        ' which arms the early exit above for the next call.
        ReportReload = True
        LableHading.Text = "Process Wise Pendency In/Out"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call Header_Footer_Hide(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim mysql, pgrpfrom, paramet, daywise As String
        pgrpfrom = ""
        paramet = ""
        daywise = ""

        ' ReportFilters(2) selects which parameter columns appear. pgrpfrom carries its own
        ' leading comma so it can be appended directly to the select and order-by lists. paramet
        ' limits the in/out date subqueries to rows with the same parameter values as the outer
        ' row v.
        If ReportFilters.Item(2) = "All Parameter" Then
            pgrpfrom = ",para1,para2,para3,para4,para5"
            daywise = "para1,para2,para3,para4,para5"
            paramet = " and para1=v.para1 and para2=v.para2 and para3=v.para3 and para4=v.para4 and para5=v.para5 "
            MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Para3", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Para4", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Para5", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(2) = "Parameter 1" Then
            pgrpfrom = ",para1"
            daywise = "para1"
            paramet = " and para1=v.para1 "
            MastList.Columns.Add("Para1", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(2) = "Parameter 2" Then
            pgrpfrom = ",para2"
            daywise = "para2"
            paramet = " and para2=v.para2 "
            MastList.Columns.Add("Para2", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(2) = "Parameter 3" Then
            pgrpfrom = ",para3"
            daywise = "para3"
            paramet = " and para3=v.para3 "
            MastList.Columns.Add("Para3", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(2) = "Parameter 4" Then
            pgrpfrom = ",para4"
            daywise = "para4"
            paramet = " and para4=v.para4 "
            MastList.Columns.Add("Para4", 100, HorizontalAlignment.Left)
        ElseIf ReportFilters.Item(2) = "Parameter 5" Then
            pgrpfrom = ",para5"
            daywise = "para5"
            paramet = " and para5=v.para5 "
            MastList.Columns.Add("Para5", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Tracking ID", 150, HorizontalAlignment.Left)

        Dim Rs, Rs1 As Recordset
        Dim ColNo, Cnt1, Cnt2 As Integer
        Rs = New Recordset
        Rs1 = New Recordset
        ColNo = 0

        ' Each process name gets an In, Activity and Out column. The loop below later finds a
        ' process's cells by matching these header texts against pName, so the suffixes must stay
        ' identical in both places.
        mysql = " select name from master1 where mastertype=207 order by name"
        Rs = dbC.RunSqlQueryReturn(mysql, 1)

        While Rs.EOF = False
            MastList.Columns.Add(Rs.Fields("Name").Value & " In", 100, HorizontalAlignment.Left)
            MastList.Columns.Add(Rs.Fields("Name").Value & " Activity", 100, HorizontalAlignment.Left)
            MastList.Columns.Add(Rs.Fields("Name").Value & " Out", 100, HorizontalAlignment.Left)
            ColNo = ColNo + 3
            Rs.MoveNext()
        End While

        ' The extra 7 covers up to five parameter columns and Tracking ID with room to spare. Dim
        ' st(ColNo) creates ColNo+1 slots, so the clearing loops that run to Columns.Count
        ' inclusive stay in bounds. For example, 4 processes give 12 columns, so ColNo is 19 and
        ' st has 20 slots, while "All Parameter" yields 18 columns.
        ColNo = ColNo + 7
        Dim st(ColNo) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' The header shows ReportFilters(1), while the query below filters on ReportFilters(0).
        Lbl_Header4.Text = " Job Card No = '" & ReportFilters.Item(1) & "'"

        mysql = " select t1,pgrp,pName " & pgrpfrom & ""
        ' In-date is the earliest vchitemref date with v6=2 for the same tracking ID, for any item
        ' whose parent group is this row's group, excluding vchtype 30. The out-date subquery uses
        ' v6=1 and takes the latest date instead.
        mysql = mysql & ",(select top 1 dated from vchitemref where t1=v.t1 and v4 in (select code from master1 where parentgrp=v.pgrp) and v6=2 and vchtype<>30 " & paramet & " order by dated asc) as indate1 "
        mysql = mysql & ",(select top 1 dated from vchitemref where t1=v.t1 and v4 in (select code from master1 where parentgrp=v.pgrp) and v6=1 and vchtype<>30 " & paramet & " order by dated desc) as outdate1 "

        mysql = mysql & " from (select t1" & pgrpfrom & ""
        mysql = mysql & ",(select parentgrp from master1 where code=vchitemref.v4)  as pgrp"
        mysql = mysql & ",(select  m1.name from master1  as m1 where m1.code in (select parentgrp from master1 where code=vchitemref.v4)) as pName"
        ' Val turns ReportFilters(0) into a number before it is spliced into the SQL, so
        ' non-numeric text becomes 0 or its leading digits. The order by t1, parameters and group
        ' keeps all rows for one key adjacent, which the merge loop depends on.
        mysql = mysql & " from vchitemref where vchtype=30 and method=1 and vchcode=" & Val(ReportFilters.Item(0)) & "   ) as v  order by t1" & pgrpfrom & ",pgrp,pName"

        ' Rs is still open from the process-name query and must be closed before it is reassigned.
        If Rs.State = ObjectStateEnum.adStateOpen Then Rs.Close()
        Rs = dbC.RunSqlQueryReturn(mysql, 1)
        Dim prnt As System.Windows.Forms.ListViewItem

        rptCnt = 1
        Cnt2 = 0
        Dim key1 As String = ""
        ' The sentinel means that no record has been read yet. It suppresses adding an empty item
        ' on the first pass and triggers the first clearing of st.
        Dim key As String = "-99999999"
        While Rs.EOF = False
            ' The abort flag is checked once per record. Leaving here skips adding the row still
            ' being built in prnt.
            If AppGlobals.reportAbort = True Then
                GoTo ResetSetting
            End If

            ' rptCnt starts at 1, so with 4 records the bar shows 25, 50, 75, then 100.
            PrgressBar.Value = rptCnt / Rs.RecordCount * 100
            rptCnt = rptCnt + 1

            If key = "-99999999" Then
                For Cnt1 = 0 To MastList.Columns.Count
                    st(Cnt1) = ""
                Next
            End If

            ' The Æ separator keeps keys unambiguous. For example, t1 "12" with para1 "3" gives
            ' "12Æ3Æ", which stays distinct from t1 "1" with para1 "23", which gives "1Æ23Æ".
            If ReportFilters.Item(2) = "All Parameter" Then
                key1 = Rs.Fields("t1").Value & "Æ" & Rs.Fields("para1").Value & "Æ" & Rs.Fields("para2").Value & "Æ" & Rs.Fields("para3").Value & "Æ" & Rs.Fields("para4").Value & "Æ" & Rs.Fields("para5").Value & "Æ"
            ElseIf ReportFilters.Item(2) = "Parameter 1" Then
                key1 = Rs.Fields("t1").Value & "Æ" & Rs.Fields("para1").Value & "Æ"
            ElseIf ReportFilters.Item(2) = "Parameter 2" Then
                key1 = Rs.Fields("t1").Value & "Æ" & Rs.Fields("para2").Value & "Æ"
            ElseIf ReportFilters.Item(2) = "Parameter 3" Then
                key1 = Rs.Fields("t1").Value & "Æ" & Rs.Fields("para3").Value & "Æ"
            ElseIf ReportFilters.Item(2) = "Parameter 4" Then
                key1 = Rs.Fields("t1").Value & "Æ" & Rs.Fields("para4").Value & "Æ"
            ElseIf ReportFilters.Item(2) = "Parameter 5" Then
                key1 = Rs.Fields("t1").Value & "Æ" & Rs.Fields("para5").Value & "Æ"
            End If

            ' On a key change, the item built from the previous key's accumulated cells is
            ' flushed, and st is cleared so the new key's process columns start empty.
            If key <> key1 And key <> "-99999999" Then
                MastList.Items.Add(prnt)
                Cnt2 = 0
                For Cnt1 = 0 To MastList.Columns.Count
                    st(Cnt1) = ""
                Next
            End If
            key = key1
            ColNo = 0

            ' Parameter codes are converted to names. Appending "" turns a DBNull into an empty
            ' string before the lookup.
            If ReportFilters.Item(2) = "All Parameter" Then
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para1").Value & "")
                ColNo = ColNo + 1
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para2").Value & "")
                ColNo = ColNo + 1
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para3").Value & "")
                ColNo = ColNo + 1
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para4").Value & "")
                ColNo = ColNo + 1
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para5").Value & "")
                ColNo = ColNo + 1
            ElseIf ReportFilters.Item(2) = "Parameter 1" Then
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para1").Value & "")
                ColNo = ColNo + 1
            ElseIf ReportFilters.Item(2) = "Parameter 2" Then
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para2").Value & "")
                ColNo = ColNo + 1
            ElseIf ReportFilters.Item(2) = "Parameter 3" Then
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para3").Value & "")
                ColNo = ColNo + 1
            ElseIf ReportFilters.Item(2) = "Parameter 4" Then
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para4").Value & "")
                ColNo = ColNo + 1
            ElseIf ReportFilters.Item(2) = "Parameter 5" Then
                st(ColNo) = MasterData.MasterParameterCode2Name(Rs.Fields("para5").Value & "")
                ColNo = ColNo + 1
            End If

            If IsDBNull(Rs.Fields("t1").Value) = False Then st(ColNo) = Rs.Fields("t1").Value
            ColNo = ColNo + 1

            ' The scan starts after the fixed columns and fills only the three cells whose headers
            ' match this row's process name. Cells for other processes keep whatever earlier rows
            ' with the same key put there.
            For Cnt1 = ColNo To MastList.Columns.Count - 1

                If MastList.Columns.Item(Cnt1).Text = Rs.Fields("pName").Value & " In" Then
                    If IsDBNull(Rs.Fields("indate1").Value) = False Then
                        ' For date type A_D the raw value is stored. Otherwise it is formatted as
                        ' two-digit day, month and four-digit year.
                        If AppGlobals.Comp_CompanyDateType = A_D Then
                            st(Cnt1) = Rs.Fields("indate1").Value
                        Else
                            st(Cnt1) = Format(Rs.Fields("indate1").Value, num2dec)
                        End If
                    End If
                ElseIf MastList.Columns.Item(Cnt1).Text = Rs.Fields("pName").Value & " Activity" Then
                    ' A process counts as Done only when both an in-date and an out-date exist. If
                    ' either is missing it shows Pending.
                    If IsDBNull(Rs.Fields("indate1").Value) = False And IsDBNull(Rs.Fields("outdate1").Value) = False Then
                        st(Cnt1) = "Done"
                    Else
                        st(Cnt1) = "Pending"
                    End If
                ElseIf MastList.Columns.Item(Cnt1).Text = Rs.Fields("pName").Value & " Out" Then
                    If IsDBNull(Rs.Fields("outdate1").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = A_D Then
                            st(Cnt1) = Rs.Fields("outdate1").Value
                        Else
                            st(Cnt1) = Format(Rs.Fields("outdate1").Value, num2dec)
                        End If
                    End If
                End If

            Next

            ' The item is rebuilt from st after every record, so when the key changes, prnt
            ' already holds every process column gathered for that key.
            prnt = New System.Windows.Forms.ListViewItem(st)
            Cnt2 = 1
            Rs.MoveNext()
        End While
        ' The last key's row is never flushed inside the loop and is added here. Cnt2 stays 0 only
        ' when the query returned no records, so an empty result adds nothing.
        If Cnt2 = 1 Then
            MastList.Items.Add(prnt)
        End If
' Every path ends here: the normal finish, the refresh shortcut and a mid-loop abort. The
' recordset is closed only if it is open, the flags are raised and the progress bar is hidden.
ResetSetting:
        If Rs IsNot Nothing AndAlso Rs.State = ObjectStateEnum.adStateOpen Then Rs.Close()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form repaint so the hidden progress bar and the new rows show at once.
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
