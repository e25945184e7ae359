' Builds a job card status report in a ListView from type 42 vouchers dated within a from/to
' range. When filter 7 is "Y" it shows one row per item-parameter line, grouped by voucher number;
' otherwise it shows one row per tran1 row. Each branch first builds columns from the feature
' flags and filters, then runs one main query. For each row it runs further queries for the
' optional status and order/job-work cells, fills a string array cell by cell and adds it as a
' list item. Quantity cells are summed into the caller's footer array, and shared AppGlobals flags
' mark the run as stopped or finished.
Partial Public Class ProdRepModule

    ''' <summary>
    ''' ReportFilters positions read here: 0 and 1 are the from and to dates, and 2 picks the
    ''' quantity set ("Main", "Alternate" or "Sub") and is also looked up as a master name. 3, 4, 5,
    ''' 6, 8 and 9 are "Y" switches for party, BOM, process BOM, narration, order numbers and
    ''' status, and 7 picks the layout. Throw_Total_Footer is indexed by column number, so it must
    ''' reach at least the quantity column's index. ReportReload is passed ByRef and set True so
    ''' later calls can see the report was loaded.
    ''' </summary>
    Public Sub loadOpenJobCardSatusReport(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Each date shown, in the header and in rows, is formatted by ReverseDateString when the
        ' company date type equals this constant, and as dd-MM-yyyy otherwise.
        Const ReverseDateFormat As String = CompanyDateTypeAD
        Dim m_gudtParameterConfig As ConfigurationInfo.udtInvParameterSetting
        Dim udtParaGrp As New MasterConfig.udtMasterItemGrp
        Dim Paravisible As Boolean
        Dim para2visible As Boolean
        Dim para3visible As Boolean
        Dim para4visible As Boolean
        Dim para5visible As Boolean
        Dim para6visible As Boolean
        Dim para7visible As Boolean
        Dim para8visible As Boolean
        Dim para9visible As Boolean
        Dim para10visible As Boolean
        Dim para11visible As Boolean
        Dim para12visible As Boolean
        Dim lparamastcode As Long
        ' Both conditions must hold: with the refresh box ticked and a load already done, the
        ' method only raises the stop and done flags, hides the bar and returns, leaving the
        ' current list as it is. If ReportReload is False the body runs and sets it True below.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending messages so the hidden bar repaints before
            ' returning.
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work, so a later call with the refresh box ticked takes the early exit
        ' above even if this run is stopped part way.
        ReportReload = True
        LableHading.Text = "Job Card Statement"
        ' Both items and columns are cleared because each branch builds its own column set, whose
        ' count depends on the filters and feature flags.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        SetHeaderLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Filter 7 = "Y" selects the parameter-detail layout read from ItemParameterDetails. Any
        ' other value, not only "N", runs the tran1 layout in the Else branch.
        If ReportFilters(7) = "Y" Then
            Dim lvchcode As Long = 0
            lparamastcode = -1
            ' ReportFilters(2) is looked up as a master name with MasterName2Code, and the code is
            ' turned into a parameter group code. That group's settings then decide which code the
            ' parameter configuration is loaded for.
            lparamastcode = objMasterService.MasterCode2ParGrpCode(objMasterService.MasterName2Code(ReportFilters(2), 6, lvchcode))
            udtParaGrp = objMasterConfig.LoadItemGrpMaster(lparamastcode)
            ' A group whose ParameterConfigType is 0 falls back to code -1, so LoadConfigParameter
            ' is called with -1 instead of the group's own code.
            If udtParaGrp.ParameterConfigType = 0 Then
                lparamastcode = -1
            End If
            m_gudtParameterConfig = objConfig.LoadConfigParameter(lparamastcode)
            ' SrNo N turns on the first N slot flags. For example, SrNo 3 shows P1, P2 and P3 and
            ' hides P4 to P12. A value outside 1 to 12 leaves every flag False, so no P columns
            ' are added, while Parameter Qty. still is.
            If m_gudtParameterConfig.SrNo = 1 Then
                Paravisible = True
            ElseIf m_gudtParameterConfig.SrNo = 2 Then
                Paravisible = True
                para2visible = True
            ElseIf m_gudtParameterConfig.SrNo = 3 Then
                Paravisible = True
                para2visible = True
                para3visible = True
            ElseIf m_gudtParameterConfig.SrNo = 4 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
            ElseIf m_gudtParameterConfig.SrNo = 5 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
            ElseIf m_gudtParameterConfig.SrNo = 6 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
            ElseIf m_gudtParameterConfig.SrNo = 7 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
            ElseIf m_gudtParameterConfig.SrNo = 8 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
            ElseIf m_gudtParameterConfig.SrNo = 9 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
                para9visible = True
            ElseIf m_gudtParameterConfig.SrNo = 10 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
                para9visible = True
                para10visible = True
            ElseIf m_gudtParameterConfig.SrNo = 11 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
                para9visible = True
                para10visible = True
                para11visible = True
            ElseIf m_gudtParameterConfig.SrNo = 12 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
                para9visible = True
                para10visible = True
                para11visible = True
                para12visible = True
            End If
            ' Column order here is the cell order used when rows are filled below. Each
            ' conditional column needs the same condition around its cell write and indx step, or
            ' every later cell shifts into the wrong column.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno", 100, HorizontalAlignment.Center)
            ' The party column needs both the TagParty feature and filter 3 = "Y"; the row code
            ' tests the same pair.
            If Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagParty = True Then
                If ReportFilters(3) = "Y" Then
                    MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
                End If
            End If
            MastList.Columns.Add("Item To Be Produced", 160, HorizontalAlignment.Left)
            ' ReportFilters(2) is compared with exact strings, so at most one quantity/unit pair
            ' appears. Any other text adds no quantity or unit column and no footer total.
            If ReportFilters(2) = "Main" Then
                MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(2) = "Alternate" Then
                MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(2) = "Sub" Then
                MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(7) = "Y" Then
                If Paravisible Then
                    ' Each slot's caption from the loaded configuration is wrapped into the
                    ' header, e.g. caption "Size" gives "P1(Size)".
                    MastList.Columns.Add("P1(" & m_gudtParameterConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                End If
                If para2visible Then
                    MastList.Columns.Add("P2(" & m_gudtParameterConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                End If
                If para3visible Then
                    MastList.Columns.Add("P3(" & m_gudtParameterConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                End If
                If para4visible Then
                    MastList.Columns.Add("P4(" & m_gudtParameterConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                End If
                If para5visible Then
                    MastList.Columns.Add("P5(" & m_gudtParameterConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                End If
                If para6visible Then
                    MastList.Columns.Add("P6(" & m_gudtParameterConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                End If
                If para7visible Then
                    MastList.Columns.Add("P7(" & m_gudtParameterConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                End If
                If para8visible Then
                    MastList.Columns.Add("P8(" & m_gudtParameterConfig.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                End If
                If para9visible Then
                    MastList.Columns.Add("P9(" & m_gudtParameterConfig.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                End If
                If para10visible Then
                    MastList.Columns.Add("P10(" & m_gudtParameterConfig.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
                End If
                If para11visible Then
                    MastList.Columns.Add("P11(" & m_gudtParameterConfig.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
                End If
                If para12visible Then
                    MastList.Columns.Add("P12(" & m_gudtParameterConfig.ParaCaption12 & ")", 100, HorizontalAlignment.Left)
                End If
                ' In this layout Parameter Qty. is always added after the P columns and is filled
                ' from each row's paraqty.
                MastList.Columns.Add("Parameter Qty.", 160, HorizontalAlignment.Left)
            End If
            ' Narration, BOM, process BOM and order numbers follow in this fixed order, and the
            ' row code writes their cells in the same order.
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Narration", 100, HorizontalAlignment.Right)
            End If
            If Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagBom = True Then
                If ReportFilters(4) = "Y" Then
                    MastList.Columns.Add("BOM", 100, HorizontalAlignment.Right)
                End If
            End If
            If CommonFeaturePresent.udtInvJobCardDet.TagProcessBom = True Then
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Process BOM", 100, HorizontalAlignment.Right)
                End If
            End If

            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Order/Job Work No.", 100, HorizontalAlignment.Left)
            End If

            ' Tracking and lot columns here depend on ParameterDetails and MaintainLotNumber, and
            ' are filled from the TrackingID and LotNo of each parameter line.
            If CommonFeaturePresent.ParameterDetails = True Then
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Tracking No.", 100, HorizontalAlignment.Left)
                End If
            End If
            If CommonFeaturePresent.udtInvParameterDet.MaintainLotNumber = True Then
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("Lot No.", 100, HorizontalAlignment.Left)
                End If
            End If

            ' Status is the last column when present, matching the last cell written for each row.
            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Status", 100, HorizontalAlignment.Left)
            End If

            ' Details view is needed for the added columns to be shown as a grid.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called once the column set is complete, passing the report key and the list.
            SaveReportPrinterCodename("OpenJobCardSatusReport", MastList)

            ' The range header uses the raw filter strings with ReverseDateString, or parses them
            ' with CDate and formats them as dd-MM-yyyy. Text that CDate cannot parse raises an
            ' InvalidCastException here.
            If AppGlobals.Comp_CompanyDateType = ReverseDateFormat Then
                Lbl_Header5.Text = "Date From : " & ReverseDateString(ReportFilters(0)) & " To : " & ReverseDateString(ReportFilters(1))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If
            Dim dblGTot As Double
            Dim strBill As String = ""
            Dim strBill2 As String = ""
            Dim strBill3 As String = ""
            Dim strBill4 As String = ""
            Dim strBill5 As String = ""
            Dim strBill6 As String = ""
            Dim strBill7 As String = ""
            Dim strBill8 As String = ""
            Dim strBill9 As String = ""
            Dim strBill10 As String = ""
            Dim strBill11 As String = ""
            Dim strBill12 As String = ""
            Dim strBill13 As String = ""
            Dim dblbillqty As Double = 0
            Dim strTrackId As String = ""
            Dim strLotno As String = ""
            Dim strVchno As String = ""
            Dim strstatus As String = ""
            Dim dblremainingqty As Double = -1
            Dim Prntcnt As Integer
            ' Pstr(40) has 41 entries and is reused for every row; indx decides which entry each
            ' cell lands in.
            Dim Pstr(40) As String
            Dim Itm As ListViewItem
            Dim SQLQuery As String = ""
            ' Each ItemParameterDetails line of voucher type 42 in the date range becomes a row.
            ' Party, item, BOM, process BOM, units and narration come from tran1 rows with the
            ' same vchcode, each name taken with top 1 from master1. mainqty, altqty and subqty
            ' sum v10, v17 and v22 over those tran1 rows, while paraqty is the line's own MainQty.
            SQLQuery = "   select MainQty as paraqty,Para1, Para2, Para3, Para4, Para5,para6,para7,para8,para9,para10,para11,para12, LotNo, TrackingID as TrackId ,dated,vchno,vchcode,"
            SQLQuery = SQLQuery & " (select top 1 name from master1 where code in(select v1 from tran1 as t where t.vchcode=ItemParameterDetails.vchcode)) as partyname,"
            SQLQuery = SQLQuery & " (select top 1 name from master1 where code in(select v5 from tran1 as t where t.vchcode=ItemParameterDetails.vchcode)) as itemname,"
            SQLQuery = SQLQuery & " (select top 1 name from master1 where code in(select v2 from tran1 as t where t.vchcode=ItemParameterDetails.vchcode)) as bom,"
            SQLQuery = SQLQuery & " (select top 1 name from master1 where code in(select v3 from tran1 as t where t.vchcode=ItemParameterDetails.vchcode)) as processbom,"
            SQLQuery = SQLQuery & " (select top 1 name from master1 where code in(select v8 from tran1 as t where t.vchcode=ItemParameterDetails.vchcode)) as mainunit,"
            SQLQuery = SQLQuery & " (select top 1 name from master1 where code in(select v11 from tran1 as t where t.vchcode=ItemParameterDetails.vchcode)) as altunit,"
            SQLQuery = SQLQuery & " (select top 1 name from master1 where code in(select v12 from tran1 as t where t.vchcode=ItemParameterDetails.vchcode)) as subunit,"
            SQLQuery = SQLQuery & " (select sum(v10) from tran1 as t where t.vchcode=ItemParameterDetails.vchcode) as mainqty,"
            SQLQuery = SQLQuery & " (select sum(v17) from tran1 as t where t.vchcode=ItemParameterDetails.vchcode) as altqty,"
            SQLQuery = SQLQuery & " (select sum(v22) from tran1 as t where t.vchcode=ItemParameterDetails.vchcode) as subqty,"
            SQLQuery = SQLQuery & "  (select narration1 from tran1 as t where t.vchcode=ItemParameterDetails.vchcode) as narr,"
            SQLQuery = SQLQuery & " (select top 1 statustype from OpenJobCardRef as op where op.vchcode=ItemParameterDetails.vchcode) as statustype1,  "
            ' rcc counts tran1 rows whose JCrdVchcode is any refcode linked to this voucher in
            ' OpenJobCardRef; it decides between Pending and Working below.
            SQLQuery = SQLQuery & " (select count(vchcode) from tran1 as t1 where t1.JCrdVchcode in (select refcode from OpenJobCardRef where vchcode=ItemParameterDetails.vchcode)) as rcc "
            SQLQuery = SQLQuery & "  from ItemParameterDetails where vchtype=42  "
            ' Both date bounds are inclusive (>= and <=) and are passed through FDQ after CDate
            ' parsing.
            SQLQuery = SQLQuery & " and dated >= " & FDQ(CDate(ReportFilters(0)), 0, False) & " and dated <= " & FDQ(CDate(ReportFilters(1)), 0, False) & " "
            ' Sorting by date, voucher number and vchcode keeps the lines of one voucher next to
            ' each other, which the voucher-number grouping further down needs.
            SQLQuery = SQLQuery & "  order by dated,vchno,vchcode"
            Dim Dt2 As New ADODB.Recordset
            Dt2 = objExecuteQuery.RunSqlQueryReturn(SQLQuery, 1)
            ' ProgressCounter is not declared in this method; it is reset to 1 so the bar restarts
            ' for this run.
            ProgressCounter = 1
            Do While Dt2.EOF = False
                ' Checked before each row. Both exits of this method set reportAbort to True and
                ' nothing here sets it False, so the caller must clear it first or no rows are
                ' added. A stop part way keeps the rows already added and returns with the bar
                ' still visible.
                If AppGlobals.reportAbort = True Then Exit Sub
                ' The counter runs from 1, so the last row gives 100. For example, row 3 of 12
                ' gives 3 / 12 * 100 = 25. The Double result is converted for the Value property.
                PrgressBar.Value = (ProgressCounter / Dt2.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                ' Only the first 21 cells are cleared; a null field in those positions then shows
                ' empty instead of the previous row's text.
                Pstr(0) = ""
                Pstr(1) = ""
                Pstr(2) = ""
                Pstr(3) = ""
                Pstr(4) = ""
                Pstr(5) = ""
                Pstr(6) = ""
                Pstr(7) = ""
                Pstr(8) = ""
                Pstr(9) = ""
                Pstr(10) = ""
                Pstr(11) = ""
                Pstr(12) = ""
                Pstr(13) = ""
                Pstr(14) = ""
                Pstr(15) = ""
                Pstr(16) = ""
                Pstr(17) = ""
                Pstr(18) = ""
                Pstr(19) = ""
                Pstr(20) = ""
                ' Status uses two extra queries per row: the refcodes linked in OpenJobCardRef,
                ' then, for each refcode, the tran1 rows that point to it.
                If ReportFilters(9) = "Y" Then
                    strstatus = ""
                    Dim rowval As Integer
                    ' rowval 1 means Complete. A voucher with no OpenJobCardRef rows never enters
                    ' the loop, so it keeps 1 and shows as Complete.
                    rowval = 1
                    Dim strunion = " select refcode  from OpenJobCardRef where   vchcode=" & Dt2.Fields("vchcode").Value & "  "
                    Dim MstDt As New ADODB.Recordset
                    MstDt = objExecuteQuery.RunSqlQueryReturn(strunion, 1)
                    If MstDt.RecordCount > 0 Then
                        Do While MstDt.EOF = False
                            ' For each refcode, this fetches the tran1 rows whose JCrdVchcode
                            ' equals it and whose JCrdRequire is not zero, with the JobCard Status
                            ' of the same vchcode as ss.
                            strunion = " select vchcode,(select Status  from JobCard where vchcode=tran1.vchcode) as ss from tran1  "

                            strunion = strunion & " where JCrdVchcode in (" & MstDt.Fields("refcode").Value & ") and JCrdRequire <> 0 "

                            Dim MstDt2 As New ADODB.Recordset
                            MstDt2 = objExecuteQuery.RunSqlQueryReturn(strunion, 1)
                            If MstDt2.RecordCount > 0 Then
                                While MstDt2.EOF = False
                                    ' Once rowval is 0 it stays 0. The next row read reaches this
                                    ' Exit Do, which leaves the outer Do over refcodes because the
                                    ' inner While is not a Do loop. Later refcodes with no rows
                                    ' also set 0, so none can restore 1.
                                    If rowval = 0 Then
                                        Exit Do
                                    Else
                                        ' An ss equal to False or 0 also fails the <> 0 test,
                                        ' giving rowval 0; any other ss value gives 1.
                                        If MstDt2.Fields("ss").Value = False Then
                                            If MstDt2.Fields("ss").Value <> 0 Then
                                                rowval = 1
                                            Else
                                                rowval = 0
                                            End If
                                        Else
                                            rowval = 1
                                        End If
                                    End If

                                    MstDt2.MoveNext()
                                End While
                            Else
                                ' A refcode with no matching tran1 rows counts as not finished and
                                ' sets rowval 0.
                                rowval = 0
                            End If
                            MstDt.MoveNext()
                        Loop
                    End If
                    ' Worked cases: rowval 0 with rcc 3 gives Working, and rowval 0 with rcc 0 or
                    ' null gives Pending. rowval 1 gives Complete whatever rcc is.
                    If rowval = 0 Then
                        If IsDBNull(Dt2.Fields("rcc").Value) = True Then
                            strstatus = "Pending"
                        Else
                            If Dt2.Fields("rcc").Value = 0 Then
                                strstatus = "Pending"
                            End If
                            If Dt2.Fields("rcc").Value > 0 Then
                                strstatus = "Working"
                            End If
                        End If
                    Else
                        strstatus = "Complete"
                    End If
                End If

                ' The order/job-work cell joins voucher numbers from two tables into one string,
                ' which is reset for each row.
                If ReportFilters(8) = "Y" Then
                    strBill = ""
                    Dim SSQL As String = ""
                    ' For each VchItemRef row of this voucher, the subquery takes the vchno of the
                    ' row with the same refcode and method 1. Each non-null number is trimmed and
                    ' appended with a trailing semicolon, so two hits give e.g. "A1;B7;".
                    SSQL = " select refcode,(select vchno from VchItemRef as vr where vr.refcode=VchItemRef.refcode and method=1) as v"
                    SSQL = SSQL & " from VchItemRef where vchtype=42 and vchcode=" & Dt2.Fields("vchcode").Value & ""
                    Dim MstDt As New ADODB.Recordset
                    MstDt = objExecuteQuery.RunSqlQueryReturn(SSQL, 1)
                    If MstDt.RecordCount > 0 Then
                        Do While Not MstDt.EOF
                            If IsDBNull(MstDt.Fields("v").Value) = False Then
                                strBill = strBill & Trim(MstDt.Fields("v").Value) & ";"

                            End If
                            MstDt.MoveNext()
                        Loop
                    End If

                    ' VchJobDetails is read the same way, and its numbers are appended after the
                    ' VchItemRef numbers in the same string.
                    SSQL = "select refcode,(select vchno from VchJobDetails as vr where vr.refcode=VchJobDetails.refcode and method=1) as v1"
                    SSQL = SSQL & " from VchJobDetails where vchtype=42 and vchcode=" & Dt2.Fields("vchcode").Value & ""
                    Dim MstDt1 As New ADODB.Recordset
                    MstDt1 = objExecuteQuery.RunSqlQueryReturn(SSQL, 1)
                    If MstDt1.RecordCount > 0 Then
                        Do While Not MstDt1.EOF
                            If IsDBNull(MstDt1.Fields("v1").Value) = False Then
                                strBill = strBill & Trim(MstDt1.Fields("v1").Value) & ";"

                            End If
                            MstDt1.MoveNext()
                        Loop
                    End If
                End If


                ' indx is the next cell to write. It starts at 0 for each row and advances once
                ' per column the header section added.
                Dim indx As Integer = 0
                ' Per-row reset, so a null parameter, tracking or lot field leaves its cell blank
                ' instead of keeping the previous line's value.
                strBill2 = ""
                strBill3 = ""
                strBill4 = ""
                strBill5 = ""
                strBill6 = ""
                strBill7 = ""
                strBill8 = ""
                strBill9 = ""
                strBill10 = ""
                strBill11 = ""
                strBill12 = ""
                strBill13 = ""
                dblbillqty = 0
                strTrackId = ""
                strLotno = ""
                ' Parameter codes become names through MasterParameterCode2Name. The numbers are
                ' offset by one: strBill2 holds Para1 and so on up to strBill13 for Para12.
                If IsDBNull(Dt2.Fields("Para1").Value) = False Then
                    strBill2 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para1").Value)
                End If
                If IsDBNull(Dt2.Fields("Para2").Value) = False Then
                    strBill3 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para2").Value)
                End If
                If IsDBNull(Dt2.Fields("Para3").Value) = False Then
                    strBill4 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para3").Value)
                End If
                If IsDBNull(Dt2.Fields("Para4").Value) = False Then
                    strBill5 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para4").Value)
                End If
                If IsDBNull(Dt2.Fields("Para5").Value) = False Then
                    strBill6 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para5").Value)
                End If
                If IsDBNull(Dt2.Fields("Para6").Value) = False Then
                    strBill7 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para6").Value)
                End If
                If IsDBNull(Dt2.Fields("Para7").Value) = False Then
                    strBill8 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para7").Value)
                End If
                If IsDBNull(Dt2.Fields("Para8").Value) = False Then
                    strBill9 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para8").Value)
                End If
                If IsDBNull(Dt2.Fields("Para9").Value) = False Then
                    strBill10 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para9").Value)
                End If
                If IsDBNull(Dt2.Fields("Para10").Value) = False Then
                    strBill11 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para10").Value)
                End If
                If IsDBNull(Dt2.Fields("Para11").Value) = False Then
                    strBill12 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para11").Value)
                End If
                If IsDBNull(Dt2.Fields("Para12").Value) = False Then
                    strBill13 = objMasterService.MasterParameterCode2Name(Dt2.Fields("Para12").Value)
                End If
                ' dblbillqty, like the strBill2 to strBill13 values, is cleared above and set only
                ' when the field is not null.
                If IsDBNull(Dt2.Fields("paraqty").Value) = False Then
                    dblbillqty = Dt2.Fields("paraqty").Value
                End If
                If IsDBNull(Dt2.Fields("TrackId").Value) = False Then
                    ' Tracking ID and lot number come straight from the parameter line with no
                    ' name lookup.
                    strTrackId = Dt2.Fields("TrackId").Value
                End If
                If IsDBNull(Dt2.Fields("LotNo").Value) = False Then
                    strLotno = Dt2.Fields("LotNo").Value
                End If


                ' Only the first line of each voucher number fills the date, number, party, item
                ' and quantity cells; later lines with the same number leave them blank. strVchno
                ' starts empty, so the first row always fills them. Only vchno is compared, not
                ' vchcode.
                If strVchno <> Dt2.Fields("vchno").Value Then

                    If IsDBNull(Dt2.Fields("Dated").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = ReverseDateFormat Then
                            Pstr(indx) = ReverseDateString(Dt2.Fields("Dated").Value)
                        Else
                            Pstr(indx) = Format(Dt2.Fields("Dated").Value, "dd-MM-yyyy")
                        End If

                    End If
                    ' indx advances even when the field is null, so the empty cell still takes up
                    ' its column.
                    indx = indx + 1
                    If IsDBNull(Dt2.Fields("VchNo").Value) = False Then
                        Pstr(indx) = Trim(Dt2.Fields("VchNo").Value)
                    End If
                    indx = indx + 1
                    ' Same two conditions as the party column, tested in the opposite order with
                    ' the same result.
                    If ReportFilters(3) = "Y" Then
                        If Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagParty = True Then
                            If IsDBNull(Dt2.Fields("partyname").Value) = False Then
                                Pstr(indx) = Dt2.Fields("partyname").Value
                            End If
                            indx = indx + 1
                        End If
                    End If
                    If IsDBNull(Dt2.Fields("itemname").Value) = False Then
                        Pstr(indx) = Dt2.Fields("itemname").Value
                    End If
                    indx = indx + 1
                    If ReportFilters(2) = "Main" Then
                        If IsDBNull(Dt2.Fields("mainqty").Value) = False Then
                            Pstr(indx) = FormatQty(Dt2.Fields("mainqty").Value, 2)
                        End If
                        ' A blank footer slot for this column is first set to 0, then the row's
                        ' quantity is added and stored again through FormatQty with 2. For
                        ' example, without the party column this is index 3, and rows of 10 and
                        ' 2.5 leave a total of 12.5 there. Because this runs only on a voucher's
                        ' first line, a voucher with several parameter lines is counted once.
                        If Len(Trim(Throw_Total_Footer(indx))) = 0 Then
                            Throw_Total_Footer(indx) = 0
                        End If
                        If IsDBNull(Dt2.Fields("mainqty").Value) = False Then Throw_Total_Footer(indx) = FormatQty(CDbl(Throw_Total_Footer(indx)) + CDbl(Dt2.Fields("mainqty").Value), 2)
                        indx = indx + 1
                        If IsDBNull(Dt2.Fields("mainunit").Value) = False Then
                            Pstr(indx) = Dt2.Fields("mainunit").Value
                        End If
                        indx = indx + 1
                    End If
                    ' Alternate and Sub follow the same pattern as Main with the altqty/altunit
                    ' and subqty/subunit fields, totalling into the same column index.
                    If ReportFilters(2) = "Alternate" Then
                        If IsDBNull(Dt2.Fields("altqty").Value) = False Then
                            Pstr(indx) = FormatQty(Dt2.Fields("altqty").Value, 2)
                        End If
                        If Len(Trim(Throw_Total_Footer(indx))) = 0 Then
                            Throw_Total_Footer(indx) = 0
                        End If
                        If IsDBNull(Dt2.Fields("altqty").Value) = False Then Throw_Total_Footer(indx) = FormatQty(CDbl(Throw_Total_Footer(indx)) + CDbl(Dt2.Fields("altqty").Value), 2)
                        indx = indx + 1
                        If IsDBNull(Dt2.Fields("altunit").Value) = False Then
                            Pstr(indx) = (Dt2.Fields("altunit").Value)
                        End If
                        indx = indx + 1
                    End If
                    If ReportFilters(2) = "Sub" Then
                        If IsDBNull(Dt2.Fields("subqty").Value) = False Then
                            Pstr(indx) = FormatQty(Dt2.Fields("subqty").Value, 2)
                        End If
                        If Len(Trim(Throw_Total_Footer(indx))) = 0 Then
                            Throw_Total_Footer(indx) = 0
                        End If
                        If IsDBNull(Dt2.Fields("subqty").Value) = False Then Throw_Total_Footer(indx) = FormatQty(CDbl(Throw_Total_Footer(indx)) + CDbl(Dt2.Fields("subqty").Value), 2)
                        indx = indx + 1
                        If IsDBNull(Dt2.Fields("subunit").Value) = False Then
                            Pstr(indx) = Dt2.Fields("subunit").Value
                        End If
                        indx = indx + 1
                    End If

                Else
                    ' The blanked cells follow the same conditional layout as the branch above, so
                    ' the parameter cells that follow start at the same index on every row.
                    Pstr(indx) = ""
                    indx = indx + 1
                    Pstr(indx) = ""
                    indx = indx + 1
                    If ReportFilters(3) = "Y" And Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagParty = True Then
                        Pstr(indx) = ""
                        indx = indx + 1
                    End If
                    Pstr(indx) = ""
                    indx = indx + 1
                    If ReportFilters(2) = "Main" Then
                        Pstr(indx) = ""
                        indx = indx + 1
                        Pstr(indx) = ""
                        indx = indx + 1
                    End If
                    If ReportFilters(2) = "Alternate" Then
                        Pstr(indx) = ""
                        indx = indx + 1
                        Pstr(indx) = ""
                        indx = indx + 1
                    End If
                    If ReportFilters(2) = "Sub" Then
                        Pstr(indx) = ""
                        indx = indx + 1
                        Pstr(indx) = ""
                        indx = indx + 1
                    End If
                End If
                ' Stored after the header cells are decided, so the next row is compared with this
                ' voucher's number.
                strVchno = Dt2.Fields("vchno").Value
                ' Parameter cells follow in slot order. Only flags set from SrNo write a cell,
                ' matching the P columns built earlier.
                If ReportFilters(7) = "Y" Then
                    If Paravisible Then
                        Pstr(indx) = strBill2
                        indx = indx + 1
                    End If
                    If para2visible Then
                        Pstr(indx) = strBill3
                        indx = indx + 1
                    End If
                    If para3visible Then
                        Pstr(indx) = strBill4
                        indx = indx + 1
                    End If
                    If para4visible Then
                        Pstr(indx) = strBill5
                        indx = indx + 1
                    End If
                    If para5visible Then
                        Pstr(indx) = strBill6
                        indx = indx + 1
                    End If
                    If para6visible Then
                        Pstr(indx) = strBill7
                        indx = indx + 1
                    End If
                    If para7visible Then
                        Pstr(indx) = strBill8
                        indx = indx + 1
                    End If
                    If para8visible Then
                        Pstr(indx) = strBill9
                        indx = indx + 1
                    End If
                    If para9visible Then
                        Pstr(indx) = strBill10
                        indx = indx + 1
                    End If
                    If para10visible Then
                        Pstr(indx) = strBill11
                        indx = indx + 1
                    End If
                    If para11visible Then
                        Pstr(indx) = strBill12
                        indx = indx + 1
                    End If
                    If para12visible Then
                        Pstr(indx) = strBill13
                        indx = indx + 1
                    End If
                    ' The Double is stored as text, so a null paraqty shows as "0" because of the
                    ' reset above.
                    Pstr(indx) = dblbillqty
                    indx = indx + 1
                End If
                ' narr comes from the tran1 narration1 of this voucher through the main query's
                ' subquery.
                If ReportFilters(6) = "Y" Then
                    If IsDBNull(Dt2.Fields("narr").Value) = False Then
                        Pstr(indx) = Dt2.Fields("narr").Value
                    End If
                    indx = indx + 1
                End If
                If Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagBom = True Then
                    If ReportFilters(4) = "Y" Then
                        If IsDBNull(Dt2.Fields("bom").Value) = False Then
                            Pstr(indx) = Dt2.Fields("bom").Value
                        End If
                        indx = indx + 1
                    End If
                End If
                If CommonFeaturePresent.udtInvJobCardDet.TagProcessBom = True Then
                    If ReportFilters(5) = "Y" Then
                        If IsDBNull(Dt2.Fields("processbom").Value) = False Then
                            Pstr(indx) = Dt2.Fields("processbom").Value
                        End If
                        indx = indx + 1
                    End If
                End If
                If ReportFilters(8) = "Y" Then
                    ' Trim removes only surrounding spaces, so the trailing semicolon stays in the
                    ' cell.
                    Pstr(indx) = Trim(strBill)
                    indx = indx + 1
                End If
                If CommonFeaturePresent.ParameterDetails = True Then
                    If ReportFilters(7) = "Y" Then
                        Pstr(indx) = strTrackId
                        indx = indx + 1
                    End If
                End If
                If CommonFeaturePresent.udtInvParameterDet.MaintainLotNumber = True Then
                    If ReportFilters(7) = "Y" Then
                        Pstr(indx) = strLotno
                        indx = indx + 1
                    End If
                End If
                ' The status cell takes the value worked out at the start of this row.
                If ReportFilters(9) = "Y" Then
                    Pstr(indx) = strstatus
                    indx = indx + 1
                End If
                ' The whole array becomes the item text and its subitems. In Details view, entries
                ' beyond the built columns have no column to appear in.
                Itm = New ListViewItem(Pstr)
                ' The tag joins the report name and filters with semicolons. Positions 6 and 8 are
                ' written as "N" and position 9 is left out.
                Itm.Tag = "Openingjobcardrefstatus;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "N" & ";" & ReportFilters(7) & ";" & "N" & ";"

                MastList.Items.Add(Itm)

                ' Advances the recordset last; every Exit path above leaves it where it is.
                Dt2.MoveNext()
            Loop

        Else
            ' tran1 layout: the parameter configuration is loaded the same way as above, but only
            ' the P column flags' loop is set up and no P columns are added in this branch.
            Dim lvchcode As Long = 0
            lparamastcode = -1
            lparamastcode = objMasterService.MasterCode2ParGrpCode(objMasterService.MasterName2Code(ReportFilters(2), 6, lvchcode))
            udtParaGrp = objMasterConfig.LoadItemGrpMaster(lparamastcode)
            If udtParaGrp.ParameterConfigType = 0 Then
                lparamastcode = -1
            End If
            m_gudtParameterConfig = objConfig.LoadConfigParameter(lparamastcode)
            If m_gudtParameterConfig.SrNo = 1 Then
                Paravisible = True
            ElseIf m_gudtParameterConfig.SrNo = 2 Then
                Paravisible = True
                para2visible = True
            ElseIf m_gudtParameterConfig.SrNo = 3 Then
                Paravisible = True
                para2visible = True
                para3visible = True
            ElseIf m_gudtParameterConfig.SrNo = 4 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
            ElseIf m_gudtParameterConfig.SrNo = 5 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
            ElseIf m_gudtParameterConfig.SrNo = 6 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
            ElseIf m_gudtParameterConfig.SrNo = 7 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
            ElseIf m_gudtParameterConfig.SrNo = 8 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
            ElseIf m_gudtParameterConfig.SrNo = 9 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
                para9visible = True
            ElseIf m_gudtParameterConfig.SrNo = 10 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
                para9visible = True
                para10visible = True
            ElseIf m_gudtParameterConfig.SrNo = 11 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
                para9visible = True
                para10visible = True
                para11visible = True
            ElseIf m_gudtParameterConfig.SrNo = 12 Then
                Paravisible = True
                para2visible = True
                para3visible = True
                para4visible = True
                para5visible = True
                para6visible = True
                para7visible = True
                para8visible = True
                para9visible = True
                para10visible = True
                para11visible = True
                para12visible = True
            End If
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vchno", 100, HorizontalAlignment.Center)
            If Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagParty = True Then
                If ReportFilters(3) = "Y" Then
                    MastList.Columns.Add("Party Name", 250, HorizontalAlignment.Left)
                End If
            End If
            MastList.Columns.Add("Item To Be Produced", 160, HorizontalAlignment.Left)
            If ReportFilters(2) = "Main" Then
                MastList.Columns.Add("Main Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Main Unit", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(2) = "Alternate" Then
                MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt Unit", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters(2) = "Sub" Then
                MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub Unit", 100, HorizontalAlignment.Left)
            End If
            ' This layout has no P columns and no Parameter Qty.; narration follows directly after
            ' the quantity pair.
            If ReportFilters(6) = "Y" Then
                MastList.Columns.Add("Narration", 100, HorizontalAlignment.Right)
            End If
            If Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagBom = True Then
                If ReportFilters(4) = "Y" Then
                    MastList.Columns.Add("BOM", 100, HorizontalAlignment.Right)
                End If
            End If
            If CommonFeaturePresent.udtInvJobCardDet.TagProcessBom = True Then
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Process BOM", 100, HorizontalAlignment.Right)
                End If
            End If

            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("Order/Job Work No.", 100, HorizontalAlignment.Left)
            End If

            ' The tracking column here depends on ShowItemTrackingNo and needs filter 7 to be
            ' exactly "N". Other non-"Y" values still take this branch but get no tracking column.
            If CommonFeaturePresent.udtInvWorkOrderDet.ShowItemTrackingNo = True Then
                If ReportFilters(7) = "N" Then
                    MastList.Columns.Add("Tracking No.", 100, HorizontalAlignment.Left)
                End If

            End If

            If ReportFilters(9) = "Y" Then
                MastList.Columns.Add("Status", 100, HorizontalAlignment.Left)
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called after the tran1 column set is complete, with the same report key as the other
            ' layout.
            SaveReportPrinterCodename("OpenJobCardSatusReport", MastList)

            If AppGlobals.Comp_CompanyDateType = ReverseDateFormat Then
                Lbl_Header5.Text = "Date From : " & ReverseDateString(ReportFilters(0)) & " To : " & ReverseDateString(ReportFilters(1))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            Dim dblGTot As Double
            Dim strBill As String = ""
            Dim strBill2 As String = ""
            Dim strBill3 As String = ""
            Dim strBill4 As String = ""
            Dim strBill5 As String = ""
            Dim strBill6 As String = ""
            Dim strBill7 As String = ""
            Dim strBill8 As String = ""
            Dim strBill9 As String = ""
            Dim strBill10 As String = ""
            Dim strBill11 As String = ""
            Dim strBill12 As String = ""
            Dim strBill13 As String = ""
            Dim strVchno As String = ""
            Dim strstatus As String = ""
            Dim dblremainingqty As Double = -1
            Dim Prntcnt As Integer
            Dim Pstr(40) As String
            Dim Itm As ListViewItem
            Dim SQLQuery As String = ""
            ' Each tran1 row of type 42 in the date range becomes a row. Names are resolved per
            ' row from Master1 using codes V1, V5, V2, V3, V8, V11 and V12. Quantities V10, V17
            ' and V22 come from the row itself rather than a sum, and t3 is read as trackid. The
            ' outer select only wraps the inner one for ordering.
            SQLQuery = "select * from(select 0 as vch, seriescode,Dated,VchType,vchcode,VchNo,narration1,"
            SQLQuery = SQLQuery & " (select name from Master1 where Master1.Code=Tran1.V1) as partyname,"
            SQLQuery = SQLQuery & " (select name from Master1 where Master1.Code=Tran1.V5) as itemname,"
            SQLQuery = SQLQuery & " (select name from Master1 where Master1.Code=Tran1.V2) as bom,"
            SQLQuery = SQLQuery & " (select name from Master1 where Master1.Code=Tran1.V3) as processbom,"
            SQLQuery = SQLQuery & " (select name from Master1 where Master1.Code=Tran1.V8) as mainunit,"
            SQLQuery = SQLQuery & " (select name from Master1 where Master1.Code=Tran1.V11) as altunit,"
            SQLQuery = SQLQuery & " (select name from Master1 where Master1.Code=Tran1.V12) as subunit,"
            SQLQuery = SQLQuery & " V10 as mainqty,V17 as altqty,V22 as subqty,t3 as trackid,"
            SQLQuery = SQLQuery & " (select top 1 statustype from OpenJobCardRef as op where op.vchcode=Tran1.vchcode) as statustype1,  "
            ' rcc here is counted from tran1 rows pointing at any refcode linked to the current
            ' row's vchcode, and it feeds the same Pending/Working choice as above.
            SQLQuery = SQLQuery & " (select count(vchcode) from tran1 as t1 where t1.JCrdVchcode in (select refcode from OpenJobCardRef where vchcode=tran1.vchcode)) as rcc "
            SQLQuery = SQLQuery & " from tran1 where vchtype=42 "
            SQLQuery = SQLQuery & " and dated >= " & FDQ(CDate(ReportFilters(0)), 0, False) & " and dated <= " & FDQ(CDate(ReportFilters(1)), 0, False) & " "
            SQLQuery = SQLQuery & " ) as v order by Dated,vchno,vchcode"
            Dim Dt2 As New ADODB.Recordset
            Dt2 = objExecuteQuery.RunSqlQueryReturn(SQLQuery, 1)
            ProgressCounter = 1
            ' The same stop check and progress step as the first layout apply for each tran1 row.
            Do While Dt2.EOF = False
                If AppGlobals.reportAbort = True Then Exit Sub
                PrgressBar.Value = (ProgressCounter / Dt2.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                Pstr(0) = ""
                Pstr(1) = ""
                Pstr(2) = ""
                Pstr(3) = ""
                Pstr(4) = ""
                Pstr(5) = ""
                Pstr(6) = ""
                Pstr(7) = ""
                Pstr(8) = ""
                Pstr(9) = ""
                Pstr(10) = ""
                Pstr(11) = ""
                Pstr(12) = ""
                Pstr(13) = ""
                Pstr(14) = ""
                Pstr(15) = ""
                Pstr(16) = ""
                Pstr(17) = ""
                Pstr(18) = ""
                Pstr(19) = ""
                Pstr(20) = ""
                ' Status is worked out exactly as in the parameter layout, with Complete kept when
                ' the voucher has no linked refcodes.
                If ReportFilters(9) = "Y" Then
                    strstatus = ""
                    Dim rowval As Integer
                    rowval = 1
                    Dim strunion = " select refcode  from OpenJobCardRef where   vchcode=" & Dt2.Fields("vchcode").Value & "  "
                    Dim MstDt As New ADODB.Recordset
                    MstDt = objExecuteQuery.RunSqlQueryReturn(strunion, 1)
                    If MstDt.RecordCount > 0 Then
                        Do While MstDt.EOF = False
                            strunion = " select vchcode,(select Status  from JobCard where vchcode=tran1.vchcode) as ss from tran1  "

                            strunion = strunion & " where JCrdVchcode in (" & MstDt.Fields("refcode").Value & ") and JCrdRequire <> 0 "

                            Dim MstDt2 As New ADODB.Recordset
                            MstDt2 = objExecuteQuery.RunSqlQueryReturn(strunion, 1)
                            If MstDt2.RecordCount > 0 Then
                                While MstDt2.EOF = False
                                    If rowval = 0 Then
                                        Exit Do
                                    Else
                                        If MstDt2.Fields("ss").Value = False Then
                                            If MstDt2.Fields("ss").Value <> 0 Then
                                                rowval = 1
                                            Else
                                                rowval = 0
                                            End If
                                        Else
                                            rowval = 1
                                        End If
                                    End If

                                    MstDt2.MoveNext()
                                End While
                            Else
                                rowval = 0
                            End If
                            MstDt.MoveNext()
                        Loop
                    End If
                    If rowval = 0 Then
                        If IsDBNull(Dt2.Fields("rcc").Value) = True Then
                            strstatus = "Pending"
                        Else
                            If Dt2.Fields("rcc").Value = 0 Then
                                strstatus = "Pending"
                            End If
                            If Dt2.Fields("rcc").Value > 0 Then
                                strstatus = "Working"
                            End If
                        End If
                    Else
                        strstatus = "Complete"
                    End If
                End If

                ' Order/job-work numbers are built as above for this row's vchcode. A voucher
                ' appearing on several tran1 rows gets the same string on each.
                If ReportFilters(8) = "Y" Then
                    strBill = ""
                    Dim SSQL As String = ""
                    SSQL = " select refcode,(select vchno from VchItemRef as vr where vr.refcode=VchItemRef.refcode and method=1) as v"
                    SSQL = SSQL & " from VchItemRef where vchtype=42 and vchcode=" & Dt2.Fields("vchcode").Value & ""
                    Dim MstDt As New ADODB.Recordset
                    MstDt = objExecuteQuery.RunSqlQueryReturn(SSQL, 1)
                    If MstDt.RecordCount > 0 Then
                        Do While Not MstDt.EOF
                            If IsDBNull(MstDt.Fields("v").Value) = False Then
                                strBill = strBill & Trim(MstDt.Fields("v").Value) & ";"

                            End If
                            MstDt.MoveNext()
                        Loop
                    End If

                    SSQL = "select refcode,(select vchno from VchJobDetails as vr where vr.refcode=VchJobDetails.refcode and method=1) as v1"
                    SSQL = SSQL & " from VchJobDetails where vchtype=42 and vchcode=" & Dt2.Fields("vchcode").Value & ""
                    Dim MstDt1 As New ADODB.Recordset
                    MstDt1 = objExecuteQuery.RunSqlQueryReturn(SSQL, 1)
                    If MstDt1.RecordCount > 0 Then
                        Do While Not MstDt1.EOF
                            If IsDBNull(MstDt1.Fields("v1").Value) = False Then
                                strBill = strBill & Trim(MstDt1.Fields("v1").Value) & ";"

                            End If
                            MstDt1.MoveNext()
                        Loop
                    End If
                End If

                ' No grouping in this layout: every row fills its own header and quantity cells
                ' and adds its own quantity to the footer total.
                Dim indx As Integer = 0

                If IsDBNull(Dt2.Fields("Dated").Value) = False Then
                    If AppGlobals.Comp_CompanyDateType = ReverseDateFormat Then
                        Pstr(indx) = ReverseDateString(Dt2.Fields("Dated").Value)
                    Else
                        Pstr(indx) = Format(Dt2.Fields("Dated").Value, "dd-MM-yyyy")
                    End If

                End If
                indx = indx + 1
                If IsDBNull(Dt2.Fields("VchNo").Value) = False Then
                    Pstr(indx) = Trim(Dt2.Fields("VchNo").Value)
                End If
                indx = indx + 1
                If ReportFilters(3) = "Y" Then
                    If Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagParty = True Then
                        If IsDBNull(Dt2.Fields("partyname").Value) = False Then
                            Pstr(indx) = Dt2.Fields("partyname").Value
                        End If
                        indx = indx + 1
                    End If
                End If
                If IsDBNull(Dt2.Fields("itemname").Value) = False Then
                    Pstr(indx) = Dt2.Fields("itemname").Value
                End If
                indx = indx + 1
                If ReportFilters(2) = "Main" Then
                    If IsDBNull(Dt2.Fields("mainqty").Value) = False Then
                        Pstr(indx) = FormatQty(Dt2.Fields("mainqty").Value, 2)
                    End If
                    ' The footer total is kept the same way as above, using the row's own V10, V17
                    ' or V22 value.
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then
                        Throw_Total_Footer(indx) = 0
                    End If
                    If IsDBNull(Dt2.Fields("mainqty").Value) = False Then Throw_Total_Footer(indx) = FormatQty(CDbl(Throw_Total_Footer(indx)) + CDbl(Dt2.Fields("mainqty").Value), 2)
                    indx = indx + 1
                    If IsDBNull(Dt2.Fields("mainunit").Value) = False Then
                        Pstr(indx) = Dt2.Fields("mainunit").Value
                    End If
                    indx = indx + 1
                End If
                If ReportFilters(2) = "Alternate" Then
                    If IsDBNull(Dt2.Fields("altqty").Value) = False Then
                        Pstr(indx) = FormatQty(Dt2.Fields("altqty").Value, 2)
                    End If
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then
                        Throw_Total_Footer(indx) = 0
                    End If
                    If IsDBNull(Dt2.Fields("altqty").Value) = False Then Throw_Total_Footer(indx) = FormatQty(CDbl(Throw_Total_Footer(indx)) + CDbl(Dt2.Fields("altqty").Value), 2)
                    indx = indx + 1
                    If IsDBNull(Dt2.Fields("altunit").Value) = False Then
                        Pstr(indx) = (Dt2.Fields("altunit").Value)
                    End If
                    indx = indx + 1
                End If
                If ReportFilters(2) = "Sub" Then
                    If IsDBNull(Dt2.Fields("subqty").Value) = False Then
                        Pstr(indx) = FormatQty(Dt2.Fields("subqty").Value, 2)
                    End If
                    If Len(Trim(Throw_Total_Footer(indx))) = 0 Then
                        Throw_Total_Footer(indx) = 0
                    End If
                    If IsDBNull(Dt2.Fields("subqty").Value) = False Then Throw_Total_Footer(indx) = FormatQty(CDbl(Throw_Total_Footer(indx)) + CDbl(Dt2.Fields("subqty").Value), 2)
                    indx = indx + 1
                    If IsDBNull(Dt2.Fields("subunit").Value) = False Then
                        Pstr(indx) = Dt2.Fields("subunit").Value
                    End If
                    indx = indx + 1
                End If

                If ReportFilters(6) = "Y" Then
                    ' Narration is read from the row's own narration1 column instead of a
                    ' subquery.
                    If IsDBNull(Dt2.Fields("narration1").Value) = False Then
                        Pstr(indx) = Dt2.Fields("narration1").Value
                    End If
                    indx = indx + 1
                End If
                If Common_Procedures.CommonFeaturePresent.udtInvJobCardDet.TagBom = True Then
                    If ReportFilters(4) = "Y" Then
                        If IsDBNull(Dt2.Fields("bom").Value) = False Then
                            Pstr(indx) = Dt2.Fields("bom").Value
                        End If
                        indx = indx + 1
                    End If
                End If
                If CommonFeaturePresent.udtInvJobCardDet.TagProcessBom = True Then
                    If ReportFilters(5) = "Y" Then
                        If IsDBNull(Dt2.Fields("processbom").Value) = False Then
                            Pstr(indx) = Dt2.Fields("processbom").Value
                        End If
                        indx = indx + 1
                    End If
                End If
                If ReportFilters(8) = "Y" Then
                    Pstr(indx) = Trim(strBill)
                    indx = indx + 1
                End If

                ' The tracking cell uses the same two conditions as its column, keeping later
                ' cells aligned.
                If CommonFeaturePresent.udtInvWorkOrderDet.ShowItemTrackingNo = True Then
                    If ReportFilters(7) = "N" Then
                        If IsDBNull(Dt2.Fields("trackid").Value) = False Then
                            Pstr(indx) = Dt2.Fields("trackid").Value
                        End If
                        indx = indx + 1
                    End If

                End If

                If ReportFilters(9) = "Y" Then
                    Pstr(indx) = strstatus
                    indx = indx + 1
                End If
                Itm = New ListViewItem(Pstr)
                ' The tag here writes positions 6, 7 and 8 as "N", where the parameter layout
                ' keeps filter 7's value.
                Itm.Tag = "Openingjobcardrefstatus;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                MastList.Items.Add(Itm)
                Dt2.MoveNext()
            Loop
        End If

        ' After a full run both flags are raised and the bar is hidden. A later call starts only
        ' after the caller clears reportAbort again.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
