' Builds the open job card reference status report in a ListView. Columns are laid out from the
' report filters, the unit flags and the item group's parameter setup. OpenJobCardRef rows in the
' date range are then read, with names looked up from Master1, and one list row is written per
' record. Each cell is placed by a running index I, so the column layout and the row filling must
' test the same conditions in the same order. Throw_Total_Footer gathers quantity totals by column
' index. ReportReload, RefreshReport and AppGlobals.reportAbort decide whether a call rebuilds the
' list or returns at once.
Imports System.Data.SQLite
Imports GALRAZO.CommonModule
Partial Public Class ProdRepModule

    ''' <summary>
    ''' ReportFilters is read by position. 0 and 1 are the from and to dates. 2 is the unit choice
    ''' ("Main", "Alternate" or "Sub") and is also passed to MasterName2Code as an item name. 3
    ''' shows the party name header, 4 the BOM column and 5 the Process BOM column. 6 is the status
    ''' filter and 7 turns on the parameter columns. Every flag is compared with "Y" exactly.
    ''' </summary>
    Public Sub LoadOpeningjobcardrefstatus(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                                    ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                    ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                                    ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                                    ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose funcGetArabicDate or the
        ' dd-MM-yyyy format for every date shown.
        Const ArabicDateType As String = CompanyDateTypeAD
        Dim PrintingSerialNumber As Long
        Dim udtMasterItemParaConfigMain As ConfigurationInfo.udtInvParameterSetting

        ' Once a report has loaded, ReportReload is True. A later call with the refresh box
        ' checked then only raises the abort flags, hides the progress bar and returns, and the
        ' list is left untouched.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so the early return above applies to the next call even if this one
        ' stops partway.
        ReportReload = True

        Dim I As Double

        Dim udtGrpM As udtMasterItemGrp
        Dim ParGrpCode As Long
        Dim tmpquery As String
        Dim Paracannel As Boolean
        Dim paractwo As Boolean
        Dim paracthree As Boolean
        Dim paracfour As Boolean
        Dim paracfive As Boolean

        LableHading.Text = "Open job card Reference Status"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call LoadPrintHeaderDet(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        I = 0

        ParGrpCode = -1

        ' The group code stays -1 unless the lookup chain returns one. It decides which parameter
        ' captions and how many parameter columns are used.
        ParGrpCode = C_STM.MasterCode2ParGrpCode(C_STM.MasterName2Code(CStr(ReportFilters(2)), eMasterType.ItemName, 0))

        udtGrpM = C_MasterITM.LoadItemGrpMaster(ParGrpCode)

        ' A group set up with no parameters is sent to LoadConfigParameter as -1, the same value
        ' used when there is no group.
        If udtGrpM.ParameterConfigType = ItemParameterConfigType.NoParameter Then ParGrpCode = -1
        udtMasterItemParaConfigMain = C_MasterGRP.LoadConfigParameter(ParGrpCode)

        ' SrNo turns on parameter columns cumulatively. For example, SrNo = 3 enables P1, P2 and
        ' P3. Any value outside 1 to 5 enables none of them.
        If udtMasterItemParaConfigMain.SrNo = 1 Then
            Paracannel = True
        ElseIf udtMasterItemParaConfigMain.SrNo = 2 Then
            Paracannel = True
            paractwo = True
        ElseIf udtMasterItemParaConfigMain.SrNo = 3 Then
            Paracannel = True
            paractwo = True
            paracthree = True
        ElseIf udtMasterItemParaConfigMain.SrNo = 4 Then
            Paracannel = True
            paractwo = True
            paracthree = True
            paracfour = True
        ElseIf udtMasterItemParaConfigMain.SrNo = 5 Then
            Paracannel = True
            paractwo = True
            paracthree = True
            paracfour = True
            paracfive = True
        End If


        ' The order of the columns here must match the order in which the loop below fills
        ' dude_row, because cells are placed by position and not by name.
        MastList.Columns.Add("Ref No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Process", 160, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
        ' The BOM and Process BOM columns need both the report flag and the matching RepOrderBy
        ' tag, the same test the loop uses before it advances I.
        If ReportFilters(4) = "Y" And RepOrderBy.udtInvJobCardDet.TagBom Then MastList.Columns.Add("BOM", 150, HorizontalAlignment.Left)
        If ReportFilters(5) = "Y" And RepOrderBy.udtInvJobCardDet.TagProcessBom Then MastList.Columns.Add("Process BOM", 150, HorizontalAlignment.Left)

        ' Only one quantity/unit pair is shown. A value other than the three exact strings adds no
        ' quantity columns. Alternate and Sub also need their unit flag.
        If ReportFilters(2) = "Main" Then
            MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(2) = "Alternate" Then
            If RepOrderBy.AltUnit = True Then MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            If RepOrderBy.AltUnit = True Then MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(2) = "Sub" Then
            If RepOrderBy.SubUnit = True Then MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            If RepOrderBy.SubUnit = True Then MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
        End If

        ' Each parameter column header carries the caption from the group's configuration, for
        ' example "P1(" & ParaCaption1 & ")".
        If ReportFilters(7) = "Y" Then
            If Paracannel = True Then
                MastList.Columns.Add("P1(" & udtMasterItemParaConfigMain.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
            End If
            If paractwo = True Then
                MastList.Columns.Add("P2(" & udtMasterItemParaConfigMain.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
            End If
            If paracthree = True Then
                MastList.Columns.Add("P3(" & udtMasterItemParaConfigMain.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
            End If
            If paracfour = True Then
                MastList.Columns.Add("P4(" & udtMasterItemParaConfigMain.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
            End If
            If paracfive = True Then
                MastList.Columns.Add("P5(" & udtMasterItemParaConfigMain.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
            End If
        End If


        MastList.Columns.Add("Status", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Status Dated", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Remark", 100, HorizontalAlignment.Left)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        Call Show_Coulmn_Report_From_Tag("Openingjobcardrefstatus", MastList)

        ' Only slots 0 to 17 are cleared for each row. The widest layout uses 15 cells (3 fixed, 2
        ' BOM, 2 quantity, 5 parameters, 3 status), so every cell written is cleared first.
        Dim dude_row(50) As String
        Dim fldpara1 As String = ""
        Dim fldpara2 As String = ""
        Dim fldpara3 As String = ""
        Dim fldpara4 As String = ""
        Dim fldpara5 As String = ""
        ' Holds the srno of the previous record. It starts at -1 so the first record always shows
        ' its reference, process and item.
        Dim Srsrno As Double
        Srsrno = -1

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Both footer labels 1 and 3 are coloured red, but only label 1 gets text here.
        Lbl_Footer1.Text = "To Closed Ref (F4)" : Lbl_Footer1.ForeColor = Color.Red : Lbl_Footer3.ForeColor = Color.Red
        Dim dd As String
        dd = " select dated,vchno,statustype,refcode,statusdate,remarks,srno,ProcessCode,para1,para2,para3,para4,para5,"
        dd += " (select name from Master1 as m where Code=OpenJobCardRef.ItemCode) as item_name, "
        dd += " (select name from Master1 as m where Code=OpenJobCardRef.PartyCode) as party_name, "
        dd += " (select name from Master1 as m where Code=OpenJobCardRef.BOMCode) as bom, "
        dd += " (select name from Master1 as m where Code=OpenJobCardRef.ProcessBOMCode) as process_bom, "
        dd += " (select name from Master1 as m where Code=OpenJobCardRef.ProcessCode) as process, "
        dd += " (select name from Master1 as m where Code=OpenJobCardRef.MainUnit) as main_unit,"
        dd += "  MainQty,AltQty,SubQty,(select name from Master1 as m where Code=OpenJobCardRef.AltUnit ) as alt_unit, "
        dd += " (select name from Master1 as m where Code=OpenJobCardRef.SubUnit ) as sub_unit "
        dd += " from OpenJobCardRef where  "
        ' The date range is inclusive at both ends, and each filter date is converted with
        ' funcSaveDate before it goes into the SQL text.
        dd += " dated >= " & funcSaveDate(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & funcSaveDate(CDate(ReportFilters(1)), 0, False)
        ' Any status filter value other than "Pending" or "Completed" adds no condition, so it
        ' acts like "ALL" (statustype 0 is pending, 1 is completed).
        If ReportFilters(6) = "ALL" Then
            dd += " "
        ElseIf ReportFilters(6) = "Pending" Then
            dd += " and statustype=0 "
        ElseIf ReportFilters(6) = "Completed" Then
            dd += " and statustype=1 "
        End If
        ' The srno blanking below compares each record only with the one read just before it, so
        ' it depends on this sort keeping related records next to each other.
        dd += " order by dated,vchno,ProcessCode"
        Dim ds_StatusupReport As New ADODB.Recordset
        ds_StatusupReport = C_Query.RunSqlQueryReturn(dd, 1)

        PrintingSerialNumber = 1
        ' The abort flag is checked before each record. If it is set, the recordset is closed and
        ' the method returns, leaving the rows already added in the list.
        While Not ds_StatusupReport.EOF
            If AppGlobals.reportAbort = True Then
                ds_StatusupReport.Close()
                Exit Sub
            End If

            ' Progress is the share of records reached so far. With 4 records the bar reads 25,
            ' 50, 75 and then 100.
            PrgressBar.Value = ((PrintingSerialNumber) / ds_StatusupReport.RecordCount) * 100
            PrintingSerialNumber += 1

            dude_row(0) = ""
            dude_row(1) = ""
            dude_row(2) = ""
            dude_row(3) = ""
            dude_row(4) = ""
            dude_row(5) = ""
            dude_row(6) = ""
            dude_row(7) = ""
            dude_row(8) = ""
            dude_row(9) = ""
            dude_row(10) = ""
            dude_row(11) = ""
            dude_row(12) = ""
            dude_row(13) = ""
            dude_row(14) = ""
            dude_row(15) = ""
            dude_row(16) = ""
            dude_row(17) = ""
            I = 0
            fldpara1 = "" : fldpara2 = "" : fldpara3 = "" : fldpara4 = "" : fldpara5 = ""

            ' Parameter codes are turned into names. A null code leaves an empty cell.
            If Not IsDBNull(ds_StatusupReport.Fields("para1").Value) Then
                fldpara1 = C_STM.MasterParameterCode2Name(CStr(ds_StatusupReport.Fields("para1").Value))
            End If
            If Not IsDBNull(ds_StatusupReport.Fields("para2").Value) Then
                fldpara2 = C_STM.MasterParameterCode2Name(CStr(ds_StatusupReport.Fields("para2").Value))
            End If
            If Not IsDBNull(ds_StatusupReport.Fields("para3").Value) Then
                fldpara3 = C_STM.MasterParameterCode2Name(CStr(ds_StatusupReport.Fields("para3").Value))
            End If
            If Not IsDBNull(ds_StatusupReport.Fields("para4").Value) Then
                fldpara4 = C_STM.MasterParameterCode2Name(CStr(ds_StatusupReport.Fields("para4").Value))
            End If
            If Not IsDBNull(ds_StatusupReport.Fields("para5").Value) Then
                fldpara5 = C_STM.MasterParameterCode2Name(CStr(ds_StatusupReport.Fields("para5").Value))
            End If

            ' A record with the same srno as the one before gets its first three cells blanked, so
            ' a group of records shows its reference, process and item only once.
            If Srsrno <> ds_StatusupReport.Fields("srno").Value Then
                dude_row(I) = Trim(ds_StatusupReport.Fields("vchno").Value)
                I += 1
                dude_row(I) = ds_StatusupReport.Fields("process").Value
                I += 1
                dude_row(I) = ds_StatusupReport.Fields("item_name").Value
                I += 1
            Else
                dude_row(I) = ""
                I += 1
                dude_row(I) = ""
                I += 1
                dude_row(I) = ""
                I += 1
            End If
            Srsrno = ds_StatusupReport.Fields("srno").Value

            If ReportFilters(4) = "Y" Then
                If RepOrderBy.udtInvJobCardDet.TagBom = True Then
                    If Not IsDBNull(ds_StatusupReport.Fields("bom").Value) Then
                        dude_row(I) = ds_StatusupReport.Fields("bom").Value
                    End If
                    I = I + 1
                End If
            End If
            If ReportFilters(5) = "Y" Then
                If RepOrderBy.udtInvJobCardDet.TagProcessBom = True Then
                    If Not IsDBNull(ds_StatusupReport.Fields("process_bom").Value) Then
                        dude_row(I) = ds_StatusupReport.Fields("process_bom").Value
                    End If
                    I = I + 1
                End If
            End If
            ' The quantity is added into the footer slot with the same index as its column. An
            ' empty slot starts at 0. For example, a slot holding 10.5 plus a MainQty of 2.25
            ' stores r(12.75, 2).
            If ReportFilters(2) = "Main" Then
                dude_row(I) = ds_StatusupReport.Fields("MainQty").Value
                If Len(Trim(Throw_Total_Footer(I))) = 0 Then
                    Throw_Total_Footer(I) = 0
                End If
                Throw_Total_Footer(I) = r(CDbl(Throw_Total_Footer(I)) + CDbl(ds_StatusupReport.Fields("MainQty").Value), 2)
                I += 1
                If Not IsDBNull(ds_StatusupReport.Fields("main_unit").Value) Then
                    dude_row(I) = ds_StatusupReport.Fields("main_unit").Value
                End If
                I += 1
            End If
            If ReportFilters(2) = "Alternate" Then
                ' This follows the Main block but reads AltQty and alt_unit. It runs only when the
                ' alternate unit flag is on, matching the header.
                If RepOrderBy.AltUnit = True Then
                    dude_row(I) = ds_StatusupReport.Fields("AltQty").Value
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then
                        Throw_Total_Footer(I) = 0
                    End If
                    Throw_Total_Footer(I) = r(CDbl(Throw_Total_Footer(I)) + CDbl(ds_StatusupReport.Fields("AltQty").Value), 2)
                    I += 1
                    If Not IsDBNull(ds_StatusupReport.Fields("alt_unit").Value) Then
                        dude_row(I) = ds_StatusupReport.Fields("alt_unit").Value
                    End If
                    I += 1
                End If
            End If
            If ReportFilters(2) = "Sub" Then
                ' This has the same pattern for the sub unit. The unit name is trimmed here, but
                ' the main and alternate unit names are not.
                If RepOrderBy.SubUnit = True Then
                    dude_row(I) = ds_StatusupReport.Fields("SubQty").Value
                    If Len(Trim(Throw_Total_Footer(I))) = 0 Then
                        Throw_Total_Footer(I) = 0
                    End If
                    Throw_Total_Footer(I) = r(CDbl(Throw_Total_Footer(I)) + CDbl(ds_StatusupReport.Fields("SubQty").Value), 2)
                    I += 1
                    If Not IsDBNull(ds_StatusupReport.Fields("sub_unit").Value) Then
                        dude_row(I) = Trim(ds_StatusupReport.Fields("sub_unit").Value)
                    End If
                    I += 1
                End If
            End If

            ' Parameter values are written in the same cumulative order used for their headers, so
            ' P1 to P5 line up with their captions.
            If ReportFilters(7) = "Y" Then
                If Paracannel = True Then
                    dude_row(I) = fldpara1
                    I += 1
                End If
                If paractwo = True Then
                    dude_row(I) = fldpara2
                    I += 1
                End If
                If paracthree = True Then
                    dude_row(I) = fldpara3
                    I += 1
                End If
                If paracfour = True Then
                    dude_row(I) = fldpara4
                    I += 1
                End If
                If paracfive = True Then
                    dude_row(I) = fldpara5
                    I += 1
                End If
            End If
            ' A statustype of 0 shows as Pending, and any other value shows as Completed.
            If ds_StatusupReport.Fields("statustype").Value = 0 Then
                dude_row(I) = "Pending"
            Else
                dude_row(I) = "Completed"
            End If
            I += 1

            ' When a record has no status date, the voucher date is shown in its place, in the
            ' company's date style.
            If Not IsDBNull(ds_StatusupReport.Fields("statusdate").Value) Then
                If AppGlobals.Comp_CompanyDateType = ArabicDateType Then
                    dude_row(I) = funcGetArabicDate(CDate(ds_StatusupReport.Fields("statusdate").Value))
                Else
                    dude_row(I) = Format(ds_StatusupReport.Fields("statusdate").Value, "dd-MM-yyyy")
                End If
            Else
                If AppGlobals.Comp_CompanyDateType = ArabicDateType Then
                    dude_row(I) = funcGetArabicDate(CDate(ds_StatusupReport.Fields("dated").Value))
                Else
                    dude_row(I) = Format(ds_StatusupReport.Fields("dated").Value, "dd-MM-yyyy")
                End If
            End If
            I += 1

            dude_row(I) = Trim(ds_StatusupReport.Fields("remarks").Value)
            I += 1

            ' The header labels are set again on every record. After the loop, the voucher number
            ' and party name show the last record read, and the date range is the same each time.
            If AppGlobals.Comp_CompanyDateType = ArabicDateType Then
                Lbl_Header5.Text = "From : " & funcGetArabicDate(CDate(ReportFilters(0))) & " To : " & funcGetArabicDate(CDate(ReportFilters(1)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            Lbl_Header2.Text = "Vch No : " & Trim(ds_StatusupReport.Fields("vchno").Value) & " "
            If ReportFilters(3) = "Y" Then
                Lbl_Header4.Text = "Party Name : " & ds_StatusupReport.Fields("party_name").Value & " "
            End If
            Dim itmz As New ListViewItem(dude_row)
            ' The tag holds three semicolon-terminated fields. For example, refcode 15 with
            ' statustype 0 gives "OpenJobCard;15;0;".
            itmz.Tag = "OpenJobCard;" & ds_StatusupReport.Fields("refcode").Value & ";" & ds_StatusupReport.Fields("statustype").Value & ";"
            MastList.Items.Add(itmz)

            ds_StatusupReport.MoveNext()
        End While
        ds_StatusupReport.Close()

        ' On a normal finish, the method leaves the same flags and hidden progress bar as the
        ' early-return path at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
