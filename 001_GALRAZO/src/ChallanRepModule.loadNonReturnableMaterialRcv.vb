' Fills the NRGP (MRN) register with one grid row per tran2 line of vouchers whose tran1 row has
' vchtype 4 and matissrectype 5, within the chosen series and date range. Column building, the
' account selection modes in ReportFilters(0), the header labels and the row loop follow the shape
' of loadNonReturnableMaterialIssue. The differences are vchtype 4, the helpers RptHeader,
' MasterMod, AccountGroupWiseAccountCode and GetDecimalFromString, and quantities written as
' stored. A running index M keeps ArrPrint and Throw_Total_Footer aligned with the ListView
' columns. The closing lines set reportAbort and tmpentercnt on both paths.
Partial Public Class ChallanRepModule
    Public Sub loadNonReturnableMaterialRcv(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const BSDate As String = CompanyDateTypeAD
        Dim ArrPrint() As String
        Dim TmpMItem As System.Windows.Forms.ListViewItem
        Dim tmpCnt As Integer
        Dim DefCnt As Object
        Dim Qrystr As String
        Dim TotAcc As Long
        Dim rs1 As ADODB.Recordset
        Dim Tmp1variable As Long
        Dim tmpdate As Date
        Dim M As Integer
        Dim i3 As Object
        ' A refresh call after a completed load leaves the grid as it is and only resets the
        ' progress state.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Setting the latch here makes the next refresh call take the branch above.
            ReportReload = True
            LableHading.Text = "NRGP (MRN) Register"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            RptHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Date", 150, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            ' These optional columns must match the M increments in the row loop; ReportFilters(7)
            ' adds the tax number and ReportFilters(8) adds the mobile number.
            If ReportFilters(7) = "Y" Then
                If AppGlobals.Comp_GSTType <> "VAT" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                Else
                    MastList.Columns.Add("TIN No.", 100, HorizontalAlignment.Left)
                End If
            End If
            If ReportFilters(8) = "Y" Then MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty. ", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            Call UnHideColumn(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call GetColumnWidth("NonReturnableMaterialRcv", MastList)
            ' One slot more than there are columns; the row loop blanks only the first
            ' Columns.Count slots.
            ReDim ArrPrint(MastList.Columns.Count)
            MastList.BeginUpdate()
            M = 0
            Qrystr = "select dated,vchcode,vchno,mastercode1,v8,v145,v151,seriescode,(select name from master1 where code in(select v1 from tran1 as t where t.vchcode=tran2.vchcode)) as pname"
            Qrystr = Qrystr & ",(select " & ReportFilters(6) & " from master1 where code in (select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as AccountName "
            Qrystr = Qrystr & ",(select name from master1 as m where m.code = tran2.mastercode1) as Iname,(select name from master1 where code =tran2.mastercode2) as mcname"
            ' Here GstNo (t10) and MobileNo (t18) are read from the master1 row of
            ' tran2.mastercode1, the line's own code.
            Qrystr = Qrystr & ",(select t10 from master1 where code=tran2.mastercode1) as GstNo,(select name from master1 as m where m.code=tran2.v4) as unit "
            Qrystr = Qrystr & ",(select matissrectype from tran1 as t where t.vchcode=tran2.vchcode and t.vchtype=4) as mtissrecty,(select t18 from master1 where code=tran2.mastercode1) as MobileNo"
            Qrystr = Qrystr & " from tran2 where trantype=1 and vchcode in(select vchcode from tran1 as t where t.matissrectype=5 and t.vchtype=4)"
            ' The modes build the same account clauses as the delivery register but with vchtype
            ' 4; GROUP places -1 after the AccountGroupWiseAccountCode text inside the IN list.
            If ReportFilters(0) = "ONE" Then
                Qrystr = Qrystr & " and vchcode in (select vchcode from tran1 where vchtype=4 and v1 in (" & MasterMod.MasterName2Code(ReportFilters(2), 2, 0) & ")"
                Qrystr = Qrystr & ")"
            ElseIf ReportFilters(0) = "ALL" Then
                Qrystr = Qrystr & " and vchcode in (select vchcode from tran1 where vchtype=4 "
                Qrystr = Qrystr & ")"
            ElseIf ReportFilters(0) = "GROUP" Then
                Qrystr = Qrystr & " and vchcode in (select vchcode from tran1 where vchtype=4 and  v1 in (" & AccountGroupWiseAccountCode(ReportFilters(2), False) & "-1)"
                Qrystr = Qrystr & ")"
            ElseIf ReportFilters(0) = "SELECTED" Then
                Qrystr = Qrystr & " and vchcode in (select vchcode from tran1 where vchtype=4 and  v1 in (" & AppGlobals.TempSelectedAccount & ")"
                Qrystr = Qrystr & ")"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Qrystr = Qrystr & " and vchcode in (select vchcode from tran1 where vchtype=4 and  v1 in (select mastercode from mastercategory where catecode=" & MasterMod.MasterName2Code(ReportFilters(2), 101, 0) & " )"
                Qrystr = Qrystr & ")"
            End If
            If ReportFilters(3) = "--All Series--" Then
                Qrystr = Qrystr + ""
            Else
                ' The series name is resolved with 4, the same value used in the vchtype filter.
                Qrystr = Qrystr & " and seriescode = " & MasterMod.MasterSeriesName2Code(ReportFilters(3), 4) & "  "
            End If
            Qrystr = Qrystr & " and dated >= " & CDateToString(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & CDateToString(CDate(ReportFilters(5)), 0, False) & "  "
            Qrystr = Qrystr & "  order by dated,vchno,vchcode"
            Call RptHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' GROUP shows ReportFilters(1) in the header, while ONE and CATEGORY show
            ' ReportFilters(2); other modes set no text here.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "Account Name   : All"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "SELECTED" Then
                Lbl_Header2.Text = "Account Name   : " & "Selected"
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
            End If
            Lbl_Header4.Text = "Series Name : " & ReportFilters(3)
            ' BSDate equals CompanyDateTypeAD; when it matches, dates go through GetBSdate,
            ' otherwise through dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = BSDate Then
                Lbl_Header5.Text = "From : " & GetBSdate(CDate(ReportFilters(4))) & " To : " & GetBSdate(CDate(ReportFilters(5)))
            Else
                Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If
            rs1 = New ADODB.Recordset
            rs1 = QueryExecutor.RunSqlQueryReturn(Qrystr, 1)
            ' VB names ignore case, so tmpcnt is the tmpCnt declared above.
            tmpcnt = 1
            Do While rs1.EOF = False
                ' reportAbort must be False on entry for any row to load, since this method leaves
                ' it True.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' For example, row 1 of 4 sets the bar to 25.
                PrgressBar.Value = (tmpcnt / rs1.RecordCount) * 100
                tmpcnt = tmpcnt + 1
                For DefCnt = 0 To MastList.Columns.Count - 1
                    ArrPrint(DefCnt) = ""
                Next
                If AppGlobals.Comp_CompanyDateType = BSDate Then
                    ArrPrint(0) = GetBSdate(CDate(rs1.Fields("dated").Value))
                Else
                    ArrPrint(0) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ArrPrint(1) = Trim(rs1.Fields("vchno").Value)
                ' Convert.ToString turns DBNull into an empty string, so a missing lookup gives a
                ' blank cell.
                ArrPrint(2) = Convert.ToString(rs1.Fields("pname").Value)
                ' M starts after Date, Vch No and Party Name and moves past only the optional
                ' columns that were added.
                M = 3
                If ReportFilters(7) = "Y" Then
                    ArrPrint(M) = Convert.ToString(rs1.Fields("GstNo").Value)
                    M = M + 1
                End If
                If ReportFilters(8) = "Y" Then
                    ArrPrint(M) = Convert.ToString(rs1.Fields("MobileNo").Value)
                    M = M + 1
                End If
                ArrPrint(M) = Convert.ToString(rs1.Fields("Iname").Value)
                M = M + 1
                ArrPrint(M) = Convert.ToString(rs1.Fields("mcname").Value)   'material Centre
                M = M + 1
                ' v145 is written and totalled as stored, so a negative quantity stays negative
                ' and lowers the Qty total.
                ArrPrint(M) = rs1.Fields("v145").Value
                If Len(Trim(Throw_Total_Footer(M))) = 0 Then Throw_Total_Footer(M) = 0
                Throw_Total_Footer(M) = GetDecimalFromString(CDbl(Throw_Total_Footer(M)) + CDbl(rs1.Fields("v145").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                M = M + 1
                ArrPrint(M) = Convert.ToString(rs1.Fields("unit").Value)
                M = M + 1
                ' The price is v151 divided by v145, for example 250 / 5 = 50; with a negative
                ' v145 the price comes out negative too.
                ArrPrint(M) = GetDecimalFromString(rs1.Fields("v151").Value / rs1.Fields("v145").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                M = M + 1
                ArrPrint(M) = GetDecimalFromString(rs1.Fields("v151").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                ' A blank slot becomes 0 first so CDbl can convert it.
                If Len(Trim(Throw_Total_Footer(M))) = 0 Then Throw_Total_Footer(M) = 0
                Throw_Total_Footer(M) = GetDecimalFromString(CDbl(Throw_Total_Footer(M)) + CDbl(rs1.Fields("v151").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                M = M + 1
                Call AddInColumns(MastList, ArrPrint, rs1.Fields("vchcode").Value, 1, 1, 1, rs1.Fields("seriesCode").Value)
                TmpMItem = New System.Windows.Forms.ListViewItem(ArrPrint)
                ' The Tag holds vchcode and seriescode, each followed by a semicolon.
                TmpMItem.Tag = rs1.Fields("Vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";"
                MastList.Items.Add(TmpMItem)
                rs1.MoveNext()
            Loop
            rs1.Close()
        End If
        ' Runs after both branches, so the flags and the progress bar end in the same state after
        ' every call.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
