' Fills a ListView with a report of open job card opening vouchers dated on or before a chosen
' date, filtered by one party, a party group, all parties or a selected set. It reads header rows
' (trantype 1) from OpenJobCardOpn and shows the quantity and unit columns for the unit kind in
' ReportFilters(4). Each header row can be followed by blue rows listing extra party names and
' green rows listing parameter lines, depending on ReportFilters(6) and ReportFilters(5). Quantity
' totals build up in the caller's Throw_Total_Footer at the same index as their column. The shared
' reportAbort flag stops the loops, and tmpentercnt, reportAbort and the hidden progress bar are
' set whenever the method ends.
Partial Public Class MixReport

    Public Sub LoadOJCOpeningVch(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        Dim EnableManufactureFeatures As Boolean = AppGlobals.InventorySettings.EnableManufactureFeatures
        Dim EnableProcessManagement As Boolean = AppGlobals.InventorySettings.EnableProcessManagement
        Dim MasterDetails As GALRAZO.UserControl.udtMaster = AppGlobals.UserRights.MasterDetails
        Dim udtInvParameterDet As GALRAZO.ConfigurationInfo.udtInvParameter = AppGlobals.InventorySettings.udtInvParameterDet
        ' Compared with Comp_CompanyDateType further down to choose FullDateFormat or the plain
        ' dd-MM-yyyy text for the report date header.
        Const LangFullDate As String = CompanyDateTypeAD
        Dim TmpI As Long
        ' When the refresh box is checked and a load has already run, this call only sets the
        ' abort flag, hides the progress bar and returns. It builds nothing.
        If (RefreshReport.Checked = True) And (ReportReload = True) Then
            tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is set here, so the next call with the refresh box checked takes the early
        ' exit above.
        ReportReload = True : LableHading.Text = "Open job card opening" : MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        LFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' LSet is a running slot counter into F. Each added column moves it on by one, so a row's
        ' values stay lined up with the columns added above.
        Dim LSet As Double = 0
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center) : MastList.Columns.Add("Job Card Number", 100, HorizontalAlignment.Center) : MastList.Columns.Add("Item To Be Produce", 340, HorizontalAlignment.Left) : MastList.Columns.Add("Party Name", 140, HorizontalAlignment.Left)
        ' Only one unit kind gets columns. Any value other than Main, Alternate or Sub adds no
        ' quantity columns, and the row loop then fills no quantity slots either.
        If ReportFilters(4) = "Main" Then
            MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(4) = "Alternate" Then
            MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(4) = "Sub" Then
            MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If
        ' The BOM column needs the manufacture setting and the BOM right together. The process BOM
        ' column below also needs process management to be on.
        If EnableManufactureFeatures = True Then
            If MasterDetails.BOM = True Then MastList.Columns.Add("BOM", 100, HorizontalAlignment.Right)
        End If
        If EnableProcessManagement = True And EnableManufactureFeatures = True Then
            If MasterDetails.ProcessBOM = True Then MastList.Columns.Add("Process BOM", 100, HorizontalAlignment.Left)
        End If

        MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        AlternateRowBackColor("OJCOpeningVch", MastList)
        ' F has 51 slots (0 to 50) and each ListViewItem is built from the whole array. Only slots
        ' 0 to 10 are cleared before each row.
        Dim F(50) As String : MastList.View = View.Details : MastList.GridLines = True : MastList.FullRowSelect = True
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Party Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Party Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Parties"
        Else
            ' Any filter value other than ONE, GROUP or ALL is rewritten to SELECTED in the
            ' caller's list. This makes the SQL branch below match it and use TempSelectedAccount.
            ReportFilters(0) = "SELECTED"
            Lbl_Header2.Text = "Party Selected : " & TempSelectedAccount
        End If
        If Comp_CompanyDateType = LangFullDate Then
            Lbl_Header3.Text = "Report Date As On : " & FullDateFormat(CDate(ReportFilters(3)))
        Else
            Lbl_Header3.Text = "Report Date As On : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        '###################################

        Dim lst As ListViewItem
        ' Each name comes from a correlated subselect on master1. mastercode4 gives the item,
        ' mastercode1 the party, mastercode2 the BOM and mastercode3 the process BOM, and the
        ' three unit codes resolve the same way.
        Dim S As String = "Select vchcode,dated,vchno as jobcard_number,"
        S = S + " (select name from master1 as m where m.code=OpenJobCardOpn.mastercode4) as item_to_produce,"
        S = S + " (select name from master1 as m where m.code=OpenJobCardOpn.mastercode1) as Party_name,"
        S = S + " (select name from master1 as m where m.code=OpenJobCardOpn.mastercode2) as Bom,"
        S = S + " (select name from master1 as m where m.code=OpenJobCardOpn.mastercode3) as process_Bom,"
        S = S + "  MainQty,(select name from master1 where master1.code=OpenJobCardOpn.MainUnit) as MainUnit, "
        S = S + "  AltQty,(select name from master1 where master1.code=OpenJobCardOpn.AltUnit) as AltUnit,"
        S = S + " SubQty,(select name from master1 where master1.code=OpenJobCardOpn.SubUnit) as SubUnit"
        S = S + " from OpenJobCardOpn where trantype=1 "
        If ReportFilters(0) = "ONE" Then
            S = S & "  and Mastercode1 = " & [MasterService].MasterName2Code(ReportFilters(2), 2, 0) & "   "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' Limits parties to type 2 masters whose parent group is in the list from setCodes.
            ' The literal -1 is appended as the final member of that IN list.
            S = S & " and  mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" & setCodes(ReportFilters(1), False) & "-1 )) "
        ElseIf ReportFilters(0) = "ALL" Then
            S = S & " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            S = S & " and Mastercode1 in (" & TempSelectedAccount & ")  "
        End If
        ' Uses <= so vouchers dated on the report date itself are included.
        S = S & " and dated < = " & GetSqlDateFormat(CDate(ReportFilters(3)), 0, False) & ""
        S = S & " order by dated  "
        '###################################
        Dim Rs2 As New ADODB.Recordset
        Rs2 = QueryExecutor.RunSqlQueryReturn(S, 1)
        TmpI = 1
        Do While Not Rs2.EOF
            If reportAbort = True Then Exit Do
            ' Progress is the current row over the record count. For example, with 4 records the
            ' bar shows 25 on the first row and 100 on the last.
            PrgressBar.Value = (TmpI / Rs2.RecordCount) * 100 : TmpI = TmpI + 1
            F(0) = "" : F(1) = "" : F(2) = "" : F(3) = "" : F(4) = "" : F(5) = "" : F(6) = "" : F(7) = "" : F(8) = "" : F(9) = "" : F(10) = ""

            LSet = 0
            F(LSet) = Rs2.Fields("dated").Value : LSet = LSet + 1
            F(LSet) = Trim(Rs2.Fields("jobcard_number").Value) : LSet = LSet + 1
            ' A null item name leaves slot 2 empty, because the slot was cleared just above.
            If IsDBNull(Rs2.Fields("item_to_produce").Value) = False Then F(LSet) = Rs2.Fields("item_to_produce").Value
            LSet = LSet + 1
            F(LSet) = Rs2.Fields("Party_name").Value : LSet = LSet + 1
            If ReportFilters(4) = "Main" Then
                F(LSet) = Rs2.Fields("MainQty").Value
                ' An empty footer slot is first set to "0" so that CDbl does not fail on a blank
                ' string. For example, quantities of 2.5 and 3 in the Main column leave
                ' Throw_Total_Footer(4) at "5.5".
                If Len(Trim(Throw_Total_Footer(LSet))) = 0 Then Throw_Total_Footer(LSet) = CStr(0)
                Throw_Total_Footer(LSet) = FRound(CDbl(Throw_Total_Footer(LSet)) + CDbl(Rs2.Fields("MainQty").Value), 2) : LSet = LSet + 1
                If IsDBNull(Rs2.Fields("MainUnit").Value) = False Then F(LSet) = Rs2.Fields("MainUnit").Value
                LSet = LSet + 1
            End If
            If ReportFilters(4) = "Alternate" Then
                F(LSet) = Rs2.Fields("AltQty").Value
                If Len(Trim(Throw_Total_Footer(LSet))) = 0 Then Throw_Total_Footer(LSet) = CStr(0)
                Throw_Total_Footer(LSet) = FRound(CDbl(Throw_Total_Footer(LSet)) + CDbl(Rs2.Fields("AltQty").Value), 2) : LSet = LSet + 1
                If IsDBNull(Rs2.Fields("AltUnit").Value) = False Then F(LSet) = Rs2.Fields("AltUnit").Value
                LSet = LSet + 1
            End If
            If ReportFilters(4) = "Sub" Then
                F(LSet) = Rs2.Fields("SubQty").Value
                If Len(Trim(Throw_Total_Footer(LSet))) = 0 Then Throw_Total_Footer(LSet) = CStr(0)
                Throw_Total_Footer(LSet) = FRound(CDbl(Throw_Total_Footer(LSet)) + CDbl(Rs2.Fields("SubQty").Value), 2) : LSet = LSet + 1
                If IsDBNull(Rs2.Fields("SubUnit").Value) = False Then F(LSet) = Trim(Rs2.Fields("SubUnit").Value)
                LSet = LSet + 1
            End If

            ' The BOM value takes a slot only when its column was added. The process BOM value is
            ' always placed in F, even when that column was not added. An extra subitem then has no column to show in.
            If EnableManufactureFeatures = True And MasterDetails.BOM = True Then
                If IsDBNull(Rs2.Fields("Bom").Value) = False Then F(LSet) = Rs2.Fields("Bom").Value
                LSet = LSet + 1
            End If
            If IsDBNull(Rs2.Fields("process_Bom").Value) = False Then F(LSet) = Rs2.Fields("process_Bom").Value
            LSet = LSet + 1
            ' Every row for a voucher, including the blue and green follow-up rows, gets the same
            ' Tag "OpenJobCard;<vchcode>;". Any of them can therefore be traced back to the
            ' voucher.
            lst = New ListViewItem(F) : lst.Tag = "OpenJobCard;" & Rs2.Fields("vchcode").Value & ";" : MastList.Items.Add(lst)

            If ReportFilters(6) = "Y" Then
                ' Rows with trantype 2 under the same vchcode hold extra parties. They are listed
                ' in srno order, and each name is placed in column 2 (the item column) with every
                ' other slot blank.
                Dim S7 As String = "Select" : S7 = S7 + " (select name from master1 as m where m.code=OpenJobCardOpn.mastercode1) as Party_name"
                S7 = S7 & " from OpenJobCardOpn where vchcode=" & Rs2.Fields("vchcode").Value & " and trantype=2 order by srno"
                Dim RsPartyName As New ADODB.Recordset
                RsPartyName = QueryExecutor.RunSqlQueryReturn(S7, 1)
                Do While Not RsPartyName.EOF

                    ' On abort, this recordset is closed before jumping to EndReport, and the jump
                    ' skips the rest of both loops. Rs2 is closed at the label.
                    If reportAbort = True Then RsPartyName.Close() : GoTo EndReport
                    F(0) = "" : F(1) = "" : F(2) = RsPartyName.Fields("Party_name").Value : F(3) = "" : F(4) = "" : F(5) = "" : F(6) = "" : F(7) = "" : F(8) = "" : F(9) = "" : F(10) = ""
                    lst = New ListViewItem(F) : lst.Tag = "OpenJobCard;" & Rs2.Fields("vchcode").Value & ";" : lst.ForeColor = Color.Blue
                    MastList.Items.Add(lst)
                    RsPartyName.MoveNext()
                Loop
                RsPartyName.Close()

            End If

            ' Lists the parameter lines stored for this voucher in OpenJobCardOpnParam, in srno
            ' order, as green rows under the voucher row.
            If ReportFilters(5) = "Y" Then  ' For Set Parameter
                Dim S7 As String = "select MainQty,(select name from master1 where master1.code=OpenJobCardOpnParam.MainUnit) as Mu,"
                S7 = S7 + " AltQty,(select name from master1 where master1.code=OpenJobCardOpnParam.AltUnit) as Au,"
                S7 = S7 + " SubQty,(select name from master1 where master1.code=OpenJobCardOpnParam.SubUnit) as Su,"
                S7 = S7 + "   Para1, Para2, Para3, Para4, Para5, LotNo, TrackId"
                S7 = S7 & " from OpenJobCardOpnParam where vchcode=" & Rs2.Fields("vchcode").Value & " order by srno"

                Dim RsPara As New ADODB.Recordset
                RsPara = QueryExecutor.RunSqlQueryReturn(S7, 1)
                Do While Not RsPara.EOF
                    If reportAbort = True Then RsPara.Close() : GoTo EndReport
                    F(0) = "" : F(1) = "" : F(2) = ""

                    ' NumberofParameter from 1 to 4 joins that many parameter names. For example,
                    ' 3 gives "Parameters : A , B , C". Any other value, including 0, falls to the
                    ' Else branch and joins all five.
                    If udtInvParameterDet.NumberofParameter = 1 Then
                        F(2) = "Parameters : " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para1").Value)
                    ElseIf udtInvParameterDet.NumberofParameter = 2 Then
                        F(2) = "Parameters : " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para1").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para2").Value)
                    ElseIf udtInvParameterDet.NumberofParameter = 3 Then
                        F(2) = "Parameters : " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para1").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para2").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para3").Value)
                    ElseIf udtInvParameterDet.NumberofParameter = 4 Then
                        F(2) = "Parameters : " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para1").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para2").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para3").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para4").Value)
                    Else
                        F(2) = "Parameters : " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para1").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para2").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para3").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para4").Value) & " , " & [MasterService].MasterParameterCode2Name(RsPara.Fields("Para5").Value)
                    End If

                    ' A semicolon separates the parameter names from the main, alternate and sub
                    ' quantities. Each quantity is followed by its unit name in parentheses.
                    F(2) = F(2) & ";" & RsPara.Fields("MainQty").Value & " ( " & RsPara.Fields("Mu").Value & " ) "
                    F(2) = F(2) & RsPara.Fields("AltQty").Value & " ( " & RsPara.Fields("Au").Value & " ) "
                    F(2) = F(2) & RsPara.Fields("SubQty").Value & " ( " & RsPara.Fields("Su").Value & " ) "

                    ' LotNo and TrackId always go to slots 6 and 7, whichever columns were
                    ' actually added at those positions.
                    F(3) = "" : F(4) = "" : F(5) = "" : F(6) = RsPara.Fields("LotNo").Value : F(7) = RsPara.Fields("TrackId").Value : F(8) = "" : F(9) = "" : F(10) = ""

                    lst = New ListViewItem(F) : lst.Tag = "OpenJobCard;" & Rs2.Fields("vchcode").Value & ";" : lst.ForeColor = Color.Green
                    MastList.Items.Add(lst)
                    RsPara.MoveNext()
                Loop
                RsPara.Close()
            End If
            ' Move to the next voucher only after its party and parameter rows have been added, so
            ' those rows appear directly under it.
            Rs2.MoveNext()

        Loop
EndReport:
        ' Both a normal finish and an abort jump reach this point, so the flags are set and the
        ' progress bar is hidden either way.
        tmpentercnt = True : reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
        Rs2.Close()
    End Sub

End Class
