' Builds the open job card reference report into the supplied ListView. It defines the columns
' from the filter choices and parameter settings, and it writes the filter descriptions to the
' header labels. It then queries VchItemRef rows with VchType 1300 and RecType 50, filtered by
' party, item and date range. Each record becomes one grid row, and the quantity and amount totals
' are added into Throw_Total_Footer at the same column index as the grid. Column creation and cell
' filling follow the same branches on ReportFilters(9), ReportFilters(8) and ParaDetails.SrNo, so
' the two must be changed together.
Imports ADODB
Partial Public Class MixReport
    ''' <summary>
    ''' Every argument is ByRef. ReportReload is set to True here and read again on the next call.
    ''' ReportFilters is modified when the party mode is unrecognised. The footer slots that receive
    ''' totals are added to, not reset, inside this method.
    ''' </summary>
    Public Sub LoadOJCOpeningRef(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ParameterDetails As Boolean = AppGlobals.InventorySettings.ParameterDetails
        Const DateType_BS2AD As String = CompanyDateTypeAD
        Dim ParaDetails As GALRAZO.ConfigurationInfo.udtInvParameterSetting
        Dim reportcnt As Long
        Dim SQ4 As String
        Dim RsTemp2 As Recordset
        ' Both tests must hold for the early exit: the refresh box is checked and a report has
        ' already loaded. In that case only the shared flags are set and the progress bar is
        ' hidden, and the grid keeps its previous rows and columns.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded, so a later call with RefreshReport checked takes the early
        ' exit above.
        ReportReload = True
        LableHading.Text = "Open job card Reference"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        LoadReportHeads(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' M is the running column index for each row. It indexes both StArr and
        ' Throw_Total_Footer, which is why a total lands in the footer slot under its own grid
        ' column.
        Dim M As Double = 0
        '#################################Define GRID########################################################
        MastList.Columns.Add("Dated", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("DueDate", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Job Card Number", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Refcode", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("RefNo.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 160, HorizontalAlignment.Left)
        ' The MC column exists only when ReportFilters(9) is "Y". The row loop tests the same
        ' value before writing mcname, so every later cell keeps its position.
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("MC", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Bin", 100, HorizontalAlignment.Left)
        '=========Load Para details if checked
        If ParameterDetails = True Then
            Dim ConParam As Long
            ConParam = -1
            ParaDetails = LoadConfigParameter(ConParam)
            ' SrNo picks how many parameter columns appear, from P1 up to that number. For
            ' example, SrNo 3 adds P1 to P3, each captioned with its ParaCaption. Any value
            ' outside 1 to 5 adds none.
            If ParaDetails.SrNo = 1 Then
                MastList.Columns.Add("P1(" & ParaDetails.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaDetails.SrNo = 2 Then
                MastList.Columns.Add("P1(" & ParaDetails.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaDetails.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaDetails.SrNo = 3 Then
                MastList.Columns.Add("P1(" & ParaDetails.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaDetails.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaDetails.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaDetails.SrNo = 4 Then
                MastList.Columns.Add("P1(" & ParaDetails.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaDetails.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaDetails.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & ParaDetails.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            ElseIf ParaDetails.SrNo = 5 Then
                MastList.Columns.Add("P1(" & ParaDetails.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & ParaDetails.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & ParaDetails.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & ParaDetails.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & ParaDetails.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            End If
        End If
        ' These four text columns follow the optional MC, Bin and parameter columns, in the same
        ' order the row loop writes bcn, lotno and tracking_id.
        MastList.Columns.Add("Process", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("BCN", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("LotNO.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("TrackingID", 100, HorizontalAlignment.Left)
        ' ReportFilters(8) chooses one unit basis and adds a quantity and unit column pair for
        ' "Main", "Alternate" or "Sub". Any other value adds no pair, and the row loop then writes
        ' none either.
        If ReportFilters(8) = "Main" Then
            MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(8) = "Alternate" Then
            MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(8) = "Sub" Then
            MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Center)

        ''===================Format Coloumn
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        GridFormatWithMasterGrid("OJCOpeningRef", MastList)

        ' StArr holds 51 slots. The widest layout is 7 fixed columns, plus MC and Bin, 5
        ' parameters, 4 text columns, a quantity and unit pair and Amount, which makes 21 cells
        ' (indices 0 to 20). Clearing slots 0 to 25 each row therefore covers every used cell.
        Dim StArr(50) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        '#############################LOAD FILTERS REPORT#####################################################################
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Party Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Party Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "All Parties"
        Else
            ReportFilters(0) = "SELECTED"
            Lbl_Header2.Text = "Party Selected : " & TempSelectedAccount
        End If

        ' Item filter mode is read from ReportFilters(3). A value matching none of the five
        ' branches leaves Lbl_Header4 as it was and adds no item condition to the query.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Item Group : " & ReportFilters(4)
        ELSEIf ReportFilters(3)="ALL" Then
    Lbl_Header4.Text = "All Items"
ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Item Selected : " & TempSelectedItem
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Item Category : " & ReportFilters(5)
        End If
        ' When the company date type equals the AD constant, the period bounds are shown through
        ' AD2BS. Otherwise they are shown as dd-MM-yyyy dates.
        If Comp_CompanyDateType = DateType_BS2AD Then
            Lbl_Header5.Text = "Date From : " & AD2BS(ReportFilters(6)) & " To : " & AD2BS(ReportFilters(7))
        Else
            Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
        End If

        ' Party, item, MC, bin and process names come from correlated lookups on master1 by code.
        ' The three unit names take two steps: the item's master1 row supplies v1, v4 or v8, and
        ' that code is then looked up in master1 again. The t5, T1, T2 and T3 columns are aliased
        ' to the names the row loop reads.
        SQ4 = "select  vchcode,vchtype,t5 as jobcard_number,dated,duedate,refcode,refno,srno," &
            "  (select name from master1 where master1.code=VchItemRef.partycode) as Partyname," &
            " (select name from master1 where master1.code=VchItemRef.itemcode) as itemname," &
            " (select name from master1 where master1.code=VchItemRef.MCCode) as mcname," &
            " (select name from master1 where master1.code=VchItemRef.BinCode) as binname," &
            " para1,para2,para3,para4,para5, " &
            " (select name from master1 where master1.code=VchItemRef.v4) as process," &
            " T1 as bcn,T2 as lotno, T3 as tracking_id,MainQty,AltQty,SubQty,Amount," &
            " (select name from master1 where code in(select v1 from master1 as v where v.code=VchItemRef.ItemCode)) as mainunit," &
            " (select name from master1 where code in(select v4 from master1 as v where v.code=VchItemRef.ItemCode)) as Altunit," &
            " (select name from master1 where code in(select v8 from master1 as v where v.code=VchItemRef.ItemCode))  as subunit" &
            " from VchItemRef where VchType=1300 and RecType=50"

        If ReportFilters(0) = "ONE" Then
            ' ONE resolves the party name to its code with MasterName2Code and compares partycode
            ' to it directly.
            SQ4 += "  and partycode = " & MasterName2Code(CStr(ReportFilters(2)), 2, 0) & "   "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' GROUP limits parties to mastertype 2 whose parentgrp is in the list from
            ' MasterName2GroupCode. The literal -1 is appended directly after that list.
            SQ4 += " and  partycode in (select code from master1 where mastertype=2 and parentgrp in (" & MasterName2GroupCode(CStr(ReportFilters(1)), False) & "-1 )) "
        ElseIf ReportFilters(0) = "ALL" Then
            SQ4 += " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedAccount is concatenated as-is into the IN list, so it must already be a
            ' comma-separated list of codes.
            SQ4 += " and partycode in (" & TempSelectedAccount & ")  "
        End If

        If ReportFilters(3) = "ONE" Then
            ' A single item matches on either name or alias among mastertype 6 records. Single
            ' quotes are doubled so a name containing an apostrophe stays inside the SQL literal.
            SQ4 += " and itemcode in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(5)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') ) "
        ElseIf ReportFilters(3) = "GROUP" Then
            SQ4 += " and itemcode in (select code from master1 where mastertype=6 and parentgrp in (" & MasterGroupName2Code(CStr(ReportFilters(4))) & "-1)) "
        ElseIf ReportFilters(3) = "ALL" Then
            SQ4 += "" & ""
        ElseIf ReportFilters(3) = "SELECTED" Then
            SQ4 += " and itemcode in (" & TempSelectedItem & ") "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            ' CATEGORY keeps items whose code appears as partycode in mastercategory under the
            ' category code resolved from ReportFilters(4) with type 121.
            SQ4 += " and itemcode in (select partycode from mastercategory where  catecode = " & MasterName2Code(CStr(ReportFilters(4)), 121, 0) & ")"
        End If

        ' Both date bounds are inclusive, and both go through FuncConvertDateTime before being
        ' appended.
        SQ4 += " and dated >= " & FuncConvertDateTime(CDate(ReportFilters(6)), 0, False) & _
        "  and dated <= " & FuncConvertDateTime(CDate(ReportFilters(7)), 0, False)
        SQ4 += "" & ""

        ' Rows reach the grid in ascending dated order.
        SQ4 += " order by dated  "

        RsTemp2 = New ADODB.Recordset
        RsTemp2 = RunSqlQueryReturn(SQ4, 1)

        reportcnt = 1
        ' The loop ends at end of file or when reportAbort is already True at the start of a row.
        ' Rows added before an abort stay in the grid.
        Do While RsTemp2.EOF = False
            If reportAbort = True Then
                Exit Do
            End If
            ' Progress is the current row over RecordCount times 100. With 4 records, row 1 shows
            ' 25 and row 4 shows 100. reportcnt is raised only after the value is set.
            PrgressBar.Value = reportcnt / RsTemp2.RecordCount * 100
            reportcnt = reportcnt + 1

            StArr(0) = ""
            StArr(1) = ""
            StArr(2) = ""
            StArr(3) = ""
            StArr(4) = ""
            StArr(5) = ""
            StArr(6) = ""
            StArr(7) = ""
            StArr(8) = ""
            StArr(9) = ""
            StArr(10) = ""
            StArr(11) = ""
            StArr(12) = ""
            StArr(13) = ""
            StArr(14) = ""
            StArr(15) = ""
            StArr(16) = ""
            StArr(17) = ""
            StArr(18) = ""
            StArr(19) = ""
            StArr(20) = ""
            StArr(21) = ""
            StArr(22) = ""
            StArr(23) = ""
            StArr(24) = ""
            StArr(25) = ""
            ' M restarts at 0 for each record, so each row is built from the first column again.
            M = 0
            If Comp_CompanyDateType = DateType_BS2AD Then
                StArr(M) = AD2BS(RsTemp2.Fields("dated").Value)
            Else
                StArr(M) = Format(RsTemp2.Fields("dated").Value, "dd-MM-yyyy")
            End If
            M = M + 1
            ' Due date, job card number, ref code and ref number are assigned without a DBNull
            ' check. Party name, by contrast, keeps "" when its lookup returns Null.
            StArr(M) = RsTemp2.Fields("duedate").Value
            M = M + 1
            StArr(M) = RsTemp2.Fields("jobcard_number").Value
            M = M + 1
            StArr(M) = RsTemp2.Fields("refcode").Value
            M = M + 1
            StArr(M) = RsTemp2.Fields("refno").Value
            M = M + 1
            If IsDBNull(RsTemp2.Fields("Partyname").Value) = False Then StArr(M) = RsTemp2.Fields("Partyname").Value
            M = M + 1
            StArr(M) = RsTemp2.Fields("itemname").Value
            M = M + 1
            If ReportFilters(9) = "Y" Then
                If IsDBNull(RsTemp2.Fields("mcname").Value) = False Then StArr(M) = RsTemp2.Fields("mcname").Value
                M = M + 1
            End If
            If IsDBNull(RsTemp2.Fields("binname").Value) = False Then StArr(M) = RsTemp2.Fields("binname").Value
            M = M + 1
            'paramneter
            If ParaDetails.SrNo = 1 Then
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para1").Value)
                M = M + 1
            ElseIf ParaDetails.SrNo = 2 Then
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para1").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para2").Value)
                M = M + 1
            ElseIf ParaDetails.SrNo = 3 Then
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para1").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para2").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para3").Value)
                M = M + 1
            ElseIf ParaDetails.SrNo = 4 Then
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para1").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para2").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para3").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para4").Value)
                M = M + 1
            ElseIf ParaDetails.SrNo = 5 Then
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para1").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para2").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para3").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para4").Value)
                M = M + 1
                StArr(M) = MasterParameterCode2Name(RsTemp2.Fields("para5").Value)
                M = M + 1
            End If
            If IsDBNull(RsTemp2.Fields("process").Value) = False Then StArr(M) = RsTemp2.Fields("process").Value
            M = M + 1
            StArr(M) = RsTemp2.Fields("bcn").Value
            M = M + 1
            StArr(M) = RsTemp2.Fields("lotno").Value
            M = M + 1
            StArr(M) = RsTemp2.Fields("tracking_id").Value
            M = M + 1
            ' Worked example with MC off, no parameter columns and the "Main" basis. Dated through
            ' Item fill indices 0 to 6, Bin is 7, Process through TrackingID fill 8 to 11, Main
            ' Qty is 12, Main Unit is 13 and Amount is 14. The quantity total therefore builds up
            ' in Throw_Total_Footer(12) and the amount total in Throw_Total_Footer(14).
            If ReportFilters(8) = "Main" Then
                StArr(M) = RsTemp2.Fields("MainQty").Value

                ' A blank footer slot is seeded with 0 so CDbl can add to it. The running sum is
                ' rounded to 2 places by Funround after every row, not once at the end.
                If Len(Trim(Throw_Total_Footer(M))) = 0 Then Throw_Total_Footer(M) = 0
                Throw_Total_Footer(M) = Funround(CDbl(Throw_Total_Footer(M)) + CDbl(RsTemp2.Fields("MainQty").Value), 2)
                M = M + 1
                If IsDBNull(RsTemp2.Fields("mainunit").Value) = False Then
                    StArr(M) = RsTemp2.Fields("mainunit").Value
                End If
                M = M + 1
            End If
            If ReportFilters(8) = "Alternate" Then
                StArr(M) = RsTemp2.Fields("AltQty").Value
                If Len(Trim(Throw_Total_Footer(M))) = 0 Then Throw_Total_Footer(M) = 0
                Throw_Total_Footer(M) = Funround(CDbl(Throw_Total_Footer(M)) + CDbl(RsTemp2.Fields("AltQty").Value), 2)
                M = M + 1
                If IsDBNull(RsTemp2.Fields("Altunit").Value) = False Then
                    StArr(M) = RsTemp2.Fields("Altunit").Value
                End If
                M = M + 1
            End If
            If ReportFilters(8) = "Sub" Then
                ' The sub unit branch follows the same pattern as the main and alternate ones.
                ' Only this branch trims the unit name before storing it.
                StArr(M) = RsTemp2.Fields("SubQty").Value
                If Len(Trim(Throw_Total_Footer(M))) = 0 Then Throw_Total_Footer(M) = 0
                Throw_Total_Footer(M) = Funround(CDbl(Throw_Total_Footer(M)) + CDbl(RsTemp2.Fields("SubQty").Value), 2)
                M = M + 1
                If IsDBNull(RsTemp2.Fields("subunit").Value) = False Then
                    StArr(M) = Trim(RsTemp2.Fields("subunit").Value)
                End If
                M = M + 1
            End If

            ' Amount is always the last column whatever the filters are, and its footer total is
            ' kept the same way as the quantity totals.
            StArr(M) = RsTemp2.Fields("Amount").Value
            If Len(Trim(Throw_Total_Footer(M))) = 0 Then Throw_Total_Footer(M) = 0
            Throw_Total_Footer(M) = Funround(CDbl(Throw_Total_Footer(M)) + CDbl(RsTemp2.Fields("Amount").Value), 2)
            M = M + 1

            Dim lvi As New ListViewItem(StArr)
            ' The row tag is "OpenJobCard;" followed by the record's refcode and a closing
            ' semicolon.
            lvi.Tag = "OpenJobCard" & ";" & RsTemp2.Fields("refcode").Value & ";"
            MastList.Items.Add(lvi)
            RsTemp2.MoveNext()
        Loop
        ' This runs after the loop, whether it finished or was aborted: it sets the same flags as
        ' the early exit and hides the progress bar. DoEvents then lets the form process pending
        ' messages before the method returns.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
